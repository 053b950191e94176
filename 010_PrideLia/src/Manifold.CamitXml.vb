' Serializes a manifold's block size, active cavities, embossed texts and cutout features into an
' XML file, and writes a comma-separated drill chart of each cavity's machining operations.
' WriteToCamitXML builds the tree in a fixed order: root attributes, Size, MfgOrigin faces, one
' CAVITY per active cavity, Embossed_Text elements, and finally the cutouts from AddCutoutNodes.
' Only then does it save. CreateDrillChart walks CavityCollection and resolves "$"-prefixed
' diameter and depth references through GetResolvedDia and GetResolvedDepth. GetCuttingDia picks a
' step diameter for a given depth. GetCuttingDepth and GetCuttingDepthFrmHashTable parse
' intersection strings whose records are separated by "VESTFIELDSEPERATORVEST" and whose fields
' are separated by "|CUTTINGDEPTH|".
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Math
Imports System.Xml
Imports Scripting

Partial Public Class Manifold


    ''' <summary>
    ''' Returns False only for an empty path. Otherwise it builds the whole document, saves it and
    ''' returns True. There is no error handler, so a failing conversion, lookup or Save raises to
    ''' the caller. IntersectionDetails is passed through unchanged to AddIntersectionDetail for
    ''' each active cavity.
    ''' </summary>
    Public Function WriteToCamitXML(ByVal FilePath As String, Optional ByVal IntersectionDetails As Scripting.Dictionary = Nothing) As Boolean
        Dim xmlDoc As XmlDocument
        Dim xmlRootEl, TempEl As XmlElement
        Dim intCtr As Short
        Dim stepCtr As Short
        Dim oCCavity As Cavity
        Dim EmbossNode As XmlElement, CircularNodes As XmlElement
        Dim oEmbossText As EmbossText
        Dim TempXPos, TempYPos, TempZPos As Double

        ' In VB a Nothing string also compares equal to "", so a missing path returns False as
        ' well.
        If FilePath = "" Then Return False

        xmlDoc = New XmlDocument
        xmlRootEl = xmlDoc.CreateElement("MANIFOLD")
        xmlRootEl.SetAttribute("Name", Me.ManifoldName)
        xmlRootEl.SetAttribute("Unit", Me.LengthUnit)
        ' A blank material is written as "Aluminum" so the attribute is never empty.
        If Me.BlockMaterial = "" Then
            xmlRootEl.SetAttribute("BlockMaterial", "Aluminum")
        Else
            xmlRootEl.SetAttribute("BlockMaterial", Me.BlockMaterial)
        End If

        xmlRootEl.SetAttribute("Machine", "")
        xmlDoc.AppendChild(xmlRootEl)

        ' Under Option Strict Off, the non-string block dimensions are converted implicitly to
        ' strings when passed to SetAttribute. EmbossNode is reused here as a general element
        ' variable and does not hold embossing data.
        EmbossNode = xmlDoc.CreateElement("Size")
        EmbossNode.SetAttribute("Length", Me.BlockLength)
        EmbossNode.SetAttribute("Width", Me.BlockWidth)
        EmbossNode.SetAttribute("Height", Me.BlockHeight)
        xmlRootEl.AppendChild(EmbossNode)

        ' MfgOrigin gets six Face children, A to F, all with XOrientation 1. FaceVertex is 1 for
        ' A, B and D, 5 for C, 2 for E and 4 for F.
        EmbossNode = xmlDoc.CreateElement("MfgOrigin")
        xmlRootEl.AppendChild(EmbossNode)

        TempEl = xmlDoc.CreateElement("Face")
        TempEl.SetAttribute("Name", "A")
        TempEl.SetAttribute("FaceVertex", "1")
        TempEl.SetAttribute("XOrientation", "1")
        EmbossNode.AppendChild(TempEl)

        TempEl = xmlDoc.CreateElement("Face")
        TempEl.SetAttribute("Name", "B")
        TempEl.SetAttribute("FaceVertex", "1")
        TempEl.SetAttribute("XOrientation", "1")
        EmbossNode.AppendChild(TempEl)

        TempEl = xmlDoc.CreateElement("Face")
        TempEl.SetAttribute("Name", "C")
        TempEl.SetAttribute("FaceVertex", "5")
        TempEl.SetAttribute("XOrientation", "1")
        EmbossNode.AppendChild(TempEl)

        TempEl = xmlDoc.CreateElement("Face")
        TempEl.SetAttribute("Name", "D")
        TempEl.SetAttribute("FaceVertex", "1")
        TempEl.SetAttribute("XOrientation", "1")
        EmbossNode.AppendChild(TempEl)

        TempEl = xmlDoc.CreateElement("Face")
        TempEl.SetAttribute("Name", "E")
        TempEl.SetAttribute("FaceVertex", "2")
        TempEl.SetAttribute("XOrientation", "1")
        EmbossNode.AppendChild(TempEl)

        TempEl = xmlDoc.CreateElement("Face")
        TempEl.SetAttribute("Name", "F")
        TempEl.SetAttribute("FaceVertex", "4")
        TempEl.SetAttribute("XOrientation", "1")
        EmbossNode.AppendChild(TempEl)


        ' Cavities are 1-based through GetCavity. An inactive cavity is skipped completely: it
        ' gets no CAVITY element and no intersection details.
        For intCtr = 1 To Me.NumberOfCavities
            oCCavity = Me.GetCavity(intCtr)

            If oCCavity.IsActiveCavity = True Then
                TempEl = xmlDoc.CreateElement("CAVITY")
                xmlRootEl.AppendChild(TempEl)

                ' ID and CavityID both carry CavityFeatureName, while Name carries CavityName.
                TempEl.SetAttribute("ID", oCCavity.CavityFeatureName)
                TempEl.SetAttribute("Name", oCCavity.CavityName)
                TempEl.SetAttribute("CavityID", oCCavity.CavityFeatureName)
                TempEl.SetAttribute("StepCount", CStr(oCCavity.NumberOfSteps))
                TempEl.SetAttribute("Plane", oCCavity.FaceLocation)
                TempEl.SetAttribute("CavityType", oCCavity.CavityType)
                If oCCavity.IsFootPrint = True Then
                    TempEl.SetAttribute("IsFootPrint", "True")
                Else
                    TempEl.SetAttribute("IsFootPrint", "False")
                End If
                TempEl.SetAttribute("PortApplicationName", oCCavity.PortApplicationName)
                If oCCavity.IsSunCavity = True Then
                    TempEl.SetAttribute("IsSunCavity", "True")
                Else
                    TempEl.SetAttribute("IsSunCavity", "False")
                End If
                TempEl.SetAttribute("LSCircleNumber", oCCavity.LSCircleNumber)
                TempEl.SetAttribute("LSDepth", oCCavity.LSDepth)

                CircularNodes = xmlDoc.CreateElement("ANGLE")
                CircularNodes.SetAttribute("Alpha", oCCavity.AngleAlpha)
                CircularNodes.SetAttribute("Beta", oCCavity.AngleBeta)
                TempEl.AppendChild(CircularNodes)

                ' The center is copied into the Temp locals and handed to
                ' GetTransfermationAlong_YZ_Plane. The attributes are then written from the
                ' locals, so they reflect whatever that call leaves in them rather than the values
                ' read from CavityCenterBlockCord.
                CircularNodes = xmlDoc.CreateElement("CENTER")
                TempXPos = oCCavity.CavityCenterBlockCord.X
                TempYPos = oCCavity.CavityCenterBlockCord.Y
                TempZPos = oCCavity.CavityCenterBlockCord.Z
                Call GetTransfermationAlong_YZ_Plane(TempXPos, TempYPos, TempZPos)

                CircularNodes.SetAttribute("X", (TempXPos))
                CircularNodes.SetAttribute("Y", (TempYPos))
                CircularNodes.SetAttribute("Z", (TempZPos))
                TempEl.AppendChild(CircularNodes)

                ' Steps are indexed from 0 to NumberOfSteps - 1; a cavity with zero steps gets no
                ' STEP elements.
                For stepCtr = 0 To oCCavity.NumberOfSteps - 1
                    CircularNodes = xmlDoc.CreateElement("STEP")

                    ' Step 0 is always written from its own slot. A later step whose diameter
                    ' evaluates to 0 or less is written from slot 12 instead and labelled Index
                    ' 12. For example, with NumberOfSteps = 3 and a diameter of "0" in slot 2, the
                    ' third STEP element carries slot 12's data. Or does not short-circuit, so
                    ' GetCircleDia is evaluated for step 0 too.
                    If stepCtr = 0 Or EvaluateToDouble(oCCavity.GetCircleDia(stepCtr)) > 0 Then
                        CircularNodes.SetAttribute("Index", CStr(stepCtr))
                        CircularNodes.SetAttribute("Diameter", oCCavity.GetCircleDia(stepCtr))
                        CircularNodes.SetAttribute("Depth", oCCavity.GetCircleDepth(stepCtr))

                        ' A non-empty angle is converted with CDbl and rounded to 6 decimals, so
                        ' non-numeric text raises here. An empty angle is written as empty. The
                        ' slot-12 branch below writes its angle unrounded.
                        If oCCavity.GetCircleAngle(stepCtr) <> "" Then
                            CircularNodes.SetAttribute("Angle", CStr(Math.Round(CDbl(oCCavity.GetCircleAngle(stepCtr)), 6)))
                        Else
                            CircularNodes.SetAttribute("Angle", oCCavity.GetCircleAngle(stepCtr))
                        End If
                    Else
                        CircularNodes.SetAttribute("Index", CStr(12))
                        CircularNodes.SetAttribute("Diameter", oCCavity.GetCircleDia(12))
                        CircularNodes.SetAttribute("Depth", oCCavity.GetCircleDepth(12))
                        CircularNodes.SetAttribute("Angle", oCCavity.GetCircleAngle(12))
                    End If

                    TempEl.AppendChild(CircularNodes)
                Next

                ' Called after the STEP loop, so any intersection children appear after the STEP
                ' elements inside the CAVITY element.
                Call AddIntersectionDetail(xmlDoc, IntersectionDetails, oCCavity, TempEl)
            End If

        Next

        '###############################################################
        'Add the EmbossText Nodes to the XmlDocument created
        '###############################################################
        For intCtr = 1 To Me.NoOfEmbossTexts
            ' Embossed texts are 1-based. Each origin goes through CDbl and the same
            ' GetTransfermationAlong_YZ_Plane call as cavity centers. The normal vector is written
            ' exactly as stored, without that call.
            oEmbossText = Me.GetEmbossText(intCtr)

            TempEl = xmlDoc.CreateElement("Embossed_Text")
            xmlRootEl.AppendChild(TempEl)

            TempEl.SetAttribute("Text", oEmbossText.Text)
            TempEl.SetAttribute("Font", oEmbossText.Font)
            TempEl.SetAttribute("Text_Height", oEmbossText.TextHeight)
            TempEl.SetAttribute("Rotation", oEmbossText.Rotation)
            TempEl.SetAttribute("DepthOfCut", oEmbossText.DepthOfCut)

            TempXPos = CDbl(oEmbossText.OriginX)
            TempYPos = CDbl(oEmbossText.OriginY)
            TempZPos = CDbl(oEmbossText.OriginZ)
            Call GetTransfermationAlong_YZ_Plane(TempXPos, TempYPos, TempZPos)

            CircularNodes = xmlDoc.CreateElement("Origin")
            CircularNodes.SetAttribute("X", (TempXPos))
            CircularNodes.SetAttribute("Y", (TempYPos))
            CircularNodes.SetAttribute("Z", (TempZPos))
            TempEl.AppendChild(CircularNodes)

            CircularNodes = xmlDoc.CreateElement("Normal_Vector")
            CircularNodes.SetAttribute("X", (oEmbossText.NormalVector.X))
            CircularNodes.SetAttribute("Y", (oEmbossText.NormalVector.Y))
            CircularNodes.SetAttribute("Z", (oEmbossText.NormalVector.Z))
            TempEl.AppendChild(CircularNodes)

        Next

        ' Cutouts are appended after every CAVITY and Embossed_Text element, so Manifold_Cutouts
        ' is the last child of MANIFOLD.
        Call AddCutoutNodes(xmlDoc, xmlRootEl)

        ' Inserted before ChildNodes(0), the MANIFOLD root, so the version instruction is the
        ' first node in the saved file.
        xmlDoc.InsertBefore(xmlDoc.CreateProcessingInstruction("xml", "version='1.0'"), xmlDoc.ChildNodes(0))
        xmlDoc.Save(FilePath)
        WriteToCamitXML = True

        ' Clearing these references after Save has no effect on the file already written.
        xmlDoc = Nothing
        xmlRootEl = Nothing
        CircularNodes = Nothing
        TempEl = Nothing
    End Function

    ''' <summary>
    ''' Always appends Manifold_Cutouts containing both Rectangular_Cutouts and Chamfer_Features,
    ''' even when CutoutCollection is Nothing or empty. Readers therefore always find both
    ''' containers.
    ''' </summary>
    Private Sub AddCutoutNodes(ByRef xmlDoc As XmlDocument, ByRef rootEl As XmlElement)
        Dim allCutOutsEl As XmlElement
        Dim rectangularCutoutsEl As XmlElement
        Dim chamferCuteoutEl As XmlElement
        Dim cutOutDetailEl As XmlElement
        Dim oChamferFeature As Chamfer
        Dim oRectCutout As RectangularCutOut
        Dim oVestCutOutFeat As MDToolsCutoutFeature

        allCutOutsEl = xmlDoc.CreateElement("Manifold_Cutouts")
        rootEl.AppendChild(allCutOutsEl)

        rectangularCutoutsEl = xmlDoc.CreateElement("Rectangular_Cutouts")
        allCutOutsEl.AppendChild(rectangularCutoutsEl)

        chamferCuteoutEl = xmlDoc.CreateElement("Chamfer_Features")
        allCutOutsEl.AppendChild(chamferCuteoutEl)

        If Not CutoutCollection Is Nothing Then

            If CutoutCollection.Count > 0 Then

                For Each oVestCutOutFeat In CutoutCollection
                    ' Only the Rectangular type goes to Rectangular_Cutouts. Every other
                    ' FeatureType is treated as a Chamfer and its Feature is assigned to a Chamfer
                    ' variable.
                    If oVestCutOutFeat.FeatureType = vmCutoutType.Rectangular Then
                        oRectCutout = oVestCutOutFeat.Feature
                        cutOutDetailEl = xmlDoc.CreateElement("Rectangular_Cutout")

                        cutOutDetailEl.SetAttribute("FaceName", oRectCutout.FaceName)

                        ' For rectangles the Normal attributes come from ExtDirection. For
                        ' chamfers they come from NormalVector.
                        cutOutDetailEl.SetAttribute("NormalX", oRectCutout.ExtDirection.X)
                        cutOutDetailEl.SetAttribute("NormalY", oRectCutout.ExtDirection.Y)
                        cutOutDetailEl.SetAttribute("NormalZ", oRectCutout.ExtDirection.Z)
                        cutOutDetailEl.SetAttribute("bbMinX", oRectCutout.BoundingBoxMinPoint.X)
                        cutOutDetailEl.SetAttribute("bbMinY", oRectCutout.BoundingBoxMinPoint.Y)
                        cutOutDetailEl.SetAttribute("bbMinZ", oRectCutout.BoundingBoxMinPoint.Z)

                        cutOutDetailEl.SetAttribute("bbMaxX", oRectCutout.BoundingBoxMaxPoint.X)
                        cutOutDetailEl.SetAttribute("bbMaxY", oRectCutout.BoundingBoxMaxPoint.Y)
                        cutOutDetailEl.SetAttribute("bbMaxZ", oRectCutout.BoundingBoxMaxPoint.Z)
                        cutOutDetailEl.SetAttribute("CornerRadius", oRectCutout.CornerRadius)

                        cutOutDetailEl.SetAttribute("ExtrusionDepth", oRectCutout.ExtrusionDepth)
                        rectangularCutoutsEl.AppendChild(cutOutDetailEl)
                    Else
                        oChamferFeature = oVestCutOutFeat.Feature

                        cutOutDetailEl = xmlDoc.CreateElement("Chamfer_Feature")
                        cutOutDetailEl.SetAttribute("FaceName", oChamferFeature.FaceName)

                        cutOutDetailEl.SetAttribute("NormalX", oChamferFeature.NormalVector.X)
                        cutOutDetailEl.SetAttribute("NormalY", oChamferFeature.NormalVector.Y)
                        cutOutDetailEl.SetAttribute("NormalZ", oChamferFeature.NormalVector.Z)
                        cutOutDetailEl.SetAttribute("bbMinX", oChamferFeature.BoundingBoxMinPoint.X)
                        cutOutDetailEl.SetAttribute("bbMinY", oChamferFeature.BoundingBoxMinPoint.Y)
                        cutOutDetailEl.SetAttribute("bbMinZ", oChamferFeature.BoundingBoxMinPoint.Z)

                        cutOutDetailEl.SetAttribute("bbMaxX", oChamferFeature.BoundingBoxMaxPoint.X)
                        cutOutDetailEl.SetAttribute("bbMaxY", oChamferFeature.BoundingBoxMaxPoint.Y)
                        cutOutDetailEl.SetAttribute("bbMaxZ", oChamferFeature.BoundingBoxMaxPoint.Z)
                        ' ChamferType is written as its integer code through CInt, not as a name.
                        cutOutDetailEl.SetAttribute("ChamferType", CStr(CInt(oChamferFeature.ChamferType)))

                        cutOutDetailEl.SetAttribute("Distance1", oChamferFeature.Distance1)
                        cutOutDetailEl.SetAttribute("DirectionVector1X", oChamferFeature.DirectionVector1.X)
                        cutOutDetailEl.SetAttribute("DirectionVector1Y", oChamferFeature.DirectionVector1.Y)
                        cutOutDetailEl.SetAttribute("DirectionVector1Z", oChamferFeature.DirectionVector1.Z)

                        cutOutDetailEl.SetAttribute("Distance2", oChamferFeature.Distance2)
                        cutOutDetailEl.SetAttribute("DirectionVector2X", oChamferFeature.DirectionVector2.X)
                        cutOutDetailEl.SetAttribute("DirectionVector2Y", oChamferFeature.DirectionVector2.Y)
                        cutOutDetailEl.SetAttribute("DirectionVector2Z", oChamferFeature.DirectionVector2.Z)

                        cutOutDetailEl.SetAttribute("Angle", oChamferFeature.Angle)
                        chamferCuteoutEl.AppendChild(cutOutDetailEl)
                    End If

                Next
            End If
        End If

        rectangularCutoutsEl = Nothing
        chamferCuteoutEl = Nothing
        cutOutDetailEl = Nothing
        allCutOutsEl = Nothing
    End Sub

    ''' <summary>
    ''' Returns the diameter of the first circle slot whose depth reaches InputDepth, checking slots
    ''' 0 to 12 in order. If no slot matches, the function ends without assigning a result, so it
    ''' returns Nothing.
    ''' </summary>
    Private Function GetCuttingDia(ByVal oCCavity As Cavity, ByVal InputDepth As Double) As String
        Dim ctrLoc As Short
        Dim tempCircleDepth As Double, currentCircleDepth As Double
        Dim previousCircleDepth As Double

        If oCCavity.IsSunCavity = True Then
            ' For a sun cavity the depth to reach is pushed down by OffsetDistance. For example,
            ' an input of 8 with an offset of 2 is compared as 10.
            InputDepth = InputDepth + EvaluateToDouble(oCCavity.OffsetDistance)
        End If

        ' Slot 0 uses its own depth. Slots 1 to 11 add only slot 0's depth to their own, not a
        ' running total. Slot 12 uses its raw depth.
        For ctrLoc = 0 To 12
            If ctrLoc = 0 Then
                tempCircleDepth = EvaluateToDouble(oCCavity.GetCircleDepth(ctrLoc))
                currentCircleDepth = tempCircleDepth
            ElseIf ctrLoc < 12 Then
                currentCircleDepth = EvaluateToDouble(oCCavity.GetCircleDepth(ctrLoc)) + tempCircleDepth
            Else
                currentCircleDepth = EvaluateToDouble(oCCavity.GetCircleDepth(ctrLoc))
            End If

            Dim tempCircleAngle As Double = EvaluateToDouble(oCCavity.GetCircleAngle(ctrLoc))

            ' Slot 0 wins as soon as its depth is at least InputDepth. Otherwise the search moves
            ' on to the steppers.
            If ctrLoc = 0 Then
                If currentCircleDepth < InputDepth Then
                    '#########################################################################################
                    'As there is no stepper before the main shaft depth is the criteria
                    '#########################################################################################
                Else
                    Return oCCavity.GetCircleDia(ctrLoc)
                End If
            ElseIf ctrLoc = 12 Then
                If currentCircleDepth >= InputDepth And previousCircleDepth < InputDepth Or _
                    currentCircleDepth < InputDepth And previousCircleDepth < InputDepth Then
                    Return oCCavity.GetCircleDia(ctrLoc)
                End If
            Else
                If Not ctrLoc = 0 And Not ctrLoc = 12 Then
                    ' A stepper matches when its depth plus slot 0's depth reaches the input and
                    ' the previous slot's raw depth is below it. For example, with slot 0 at 10,
                    ' slot 1 at 5 and an input of 12: slot 0 fails because 10 < 12, and slot 1
                    ' gives 15 >= 12 with 10 < 12, so slot 1's diameter is returned.
                    If currentCircleDepth >= InputDepth And EvaluateToDouble(oCCavity.GetCircleDepth(ctrLoc - 1)) < InputDepth Then
                        '#########################################################################################
                        'Check if the subsequent stepper's depth is greater than the input depth prism depth
                        'and if so, use the current stepper's dia according to design theory
                        '#########################################################################################
                        Return oCCavity.GetCircleDia(ctrLoc)
                    End If
                Else
                    'Check if the subsequent stepper's depth is greater than the input depth prism depth
                    'and if so, use the current stepper's dia according to design theory
                    If currentCircleDepth >= InputDepth And _
                        EvaluateToDouble(oCCavity.GetCircleDepth(ctrLoc - 1)) + tempCircleDepth < InputDepth Then
                        Return oCCavity.GetCircleDia(ctrLoc)
                    End If
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Reads only the first record of strInt, because of Exit For. Its four fields fill CavityName2
    ''' and, through implicit conversion, the three Double outputs. A record with fewer than four
    ''' fields raises an index error, and non-numeric fields raise a conversion error.
    ''' </summary>
    Private Sub GetCuttingDepth(ByVal strInt As String, ByRef CavityName2 As String, ByRef valDepth1 As Double, ByRef valDepth2 As Double, ByRef valMDist As Double)
        Dim aryInt As Object, aryIntI As Object
        Dim strIntI As Short

        aryInt = Split(strInt, "VESTFIELDSEPERATORVEST")
        For strIntI = 0 To UBound(aryInt)
            aryIntI = Split(aryInt(strIntI), "|CUTTINGDEPTH|")

            CavityName2 = aryIntI(0)
            valDepth1 = aryIntI(1)
            valDepth2 = aryIntI(2)
            valMDist = aryIntI(3)
            Exit For
        Next
    End Sub

    ''' <summary>
    ''' Scans the dictionary by position for the key equal to CavityName1, then searches that item's
    ''' records for one whose first field equals CavityName2. On a match it fills the three outputs
    ''' and returns True. Otherwise it returns False and leaves the outputs unchanged.
    ''' </summary>
    Private Function GetCuttingDepthFrmHashTable(ByVal oHashTable As Scripting.Dictionary, ByVal CavityName1 As String, _
    ByVal CavityName2 As String, ByRef valDepth1 As Double, ByRef valDepth2 As Double, ByRef valMDist As Double) As Boolean
        Dim aryInt As Object, aryIntI As Object
        Dim strIntI As Short

        GetCuttingDepthFrmHashTable = False

        ' Keys() and Items() are read again on every pass. The same index is used into both
        ' arrays, so a key and its item stay paired.
        For strIntI = 0 To oHashTable.Count - 1
            If CavityName1 = oHashTable.Keys()(strIntI) Then
                ' Empty items are skipped, so a key with no intersection data never matches.
                If oHashTable.Items()(strIntI) <> "" Then
                    aryInt = Split(oHashTable.Items()(strIntI), "VESTFIELDSEPERATORVEST")
                    For strInt1 As Short = 0 To UBound(aryInt)
                        ' For example, the item
                        ' "C2|CUTTINGDEPTH|5|CUTTINGDEPTH|7|CUTTINGDEPTH|1.5", looked up with
                        ' CavityName2 "C2", gives 5, 7 and 1.5.
                        aryIntI = Split(aryInt(strInt1), "|CUTTINGDEPTH|")
                        If CavityName2 = aryIntI(0) Then
                            valDepth1 = aryIntI(1)
                            valDepth2 = aryIntI(2)
                            valMDist = aryIntI(3)
                            Return True
                        End If
                    Next
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' With On Error Resume Next, a failing statement is skipped and writing continues. Err is
    ''' inspected only once, after Close. When it is set, the message goes into StrErrorMessage and
    ''' the function returns False, though the file may hold partial output.
    ''' </summary>
    Public Function CreateDrillChart(ByRef fileName As String) As Boolean
        On Error Resume Next
        Dim Alpha As String, Beta As String
        Dim Dia As String, Depth As String
        Dim CurrentCavity As Cavity
        Dim rCtr As Short, lenUnit As Short
        Dim strSeparator As String
        Dim StrOperation As String

        CreateDrillChart = False
        Dim oStreamWriter As New StreamWriter(fileName)

        ' Rounding precision depends on the unit: INCH gives 3 decimals and MM gives 2. Any other
        ' unit leaves lenUnit at 0, so values are rounded to whole numbers.
        If UCase(mvarLengthUnit) = "INCH" Then
            lenUnit = 3
        ElseIf UCase(mvarLengthUnit) = "MM" Then
            lenUnit = 2
        End If

        strSeparator = ","
        oStreamWriter.WriteLine("NAME" & strSeparator & "FACE" _
                & strSeparator & "QUANTITY" & strSeparator & "OPERATION" _
                & strSeparator & "DIAMETER" & strSeparator & "DEPTH" & strSeparator _
                & "REMARKS" & strSeparator & "ALPHA" & strSeparator _
                & "BETA" & strSeparator & "MEETLIST")
        ' Each cavity produces one row per machine operation, from 1 to 7. It stops at the first
        ' empty operation, so later operations are never written.
        For Each CurrentCavity In CavityCollection
            For rCtr = 1 To 7
                StrOperation = CurrentCavity.GetMachineOperation(rCtr)
                If StrOperation = "" Then Exit For

                Alpha = CStr(Math.Round(CDbl(CurrentCavity.AngleAlpha), lenUnit))
                Beta = CStr(Math.Round(CDbl(CurrentCavity.AngleBeta), lenUnit))
                ' An angle that rounds to zero is written as an empty column rather than "0".
                If CDbl(Alpha) = 0 Then
                    Alpha = ""
                End If

                If CDbl(Beta) = 0 Then
                    Beta = ""
                End If

                ' References are resolved first. Rounding is applied only when the resolved text
                ' is numeric, so non-numeric values are written as they are.
                Dia = Me.GetResolvedDia(CurrentCavity.GetMachineDia(rCtr), CurrentCavity)
                Depth = Me.GetResolvedDepth(CurrentCavity.GetMachineDepth(rCtr), CurrentCavity)

                If IsNumeric(Dia) Then
                    Dia = CStr(Math.Round(CDbl(Dia), lenUnit))
                End If

                If IsNumeric(Depth) Then
                    Depth = CStr(Math.Round(CDbl(Depth), lenUnit))
                End If

                ' Quantity is always "1" and MEETLIST is always "MEETS ?". The REMARKS column
                ' carries the operation's machine tool.
                oStreamWriter.WriteLine(CurrentCavity.CavityName & strSeparator & _
                    CurrentCavity.FaceLocation & strSeparator & _
                    "1" & strSeparator & StrOperation & strSeparator & Dia & _
                    strSeparator & Depth & strSeparator & CurrentCavity.GetMachineTool(rCtr) & _
                    strSeparator & Alpha & strSeparator & Beta & _
                    strSeparator & "MEETS ?")
            Next
        Next
        oStreamWriter.Close()

        If Err.Number Then
            If StrErrorMessage <> "" Then StrErrorMessage = StrErrorMessage & vbCrLf & "Error occurred while creating drill chart"
            If StrErrorMessage = "" Then StrErrorMessage = "Error occurred while creating drill chart"
            Err.Clear()
            CreateDrillChart = False : Exit Function
        End If

        CreateDrillChart = True
    End Function

    ''' <summary>
    ''' A value starting with "$" is a reference: everything after its first five characters is
    ''' passed to GetCircleDepth as the slot index. For example, a 7-character "$abcd12" passes
    ''' "12". Any other value is returned unchanged.
    ''' </summary>
    Private Function GetResolvedDepth(ByRef depth As String, ByRef cav As Cavity) As String
        If Left(depth, 1) = "$" Then
            GetResolvedDepth = cav.GetCircleDepth(Right(depth, Len(depth) - 5))
        Else
            GetResolvedDepth = depth
        End If
    End Function

    ''' <summary>
    ''' Uses the same "$" reference rule as GetResolvedDepth, but looks the slot up through
    ''' GetCircleDia.
    ''' </summary>
    Private Function GetResolvedDia(ByRef dia As String, ByRef cav As Cavity) As String
        If Left(dia, 1) = "$" Then
            GetResolvedDia = cav.GetCircleDia(Right(dia, Len(dia) - 5))
        Else
            GetResolvedDia = dia
        End If
    End Function

End Class
