' Writes a manifold block out as an XML file and, separately, as a comma-separated drill chart.
' WriteToCamitXML builds the XML from the top down: block size and fixed face origins, then one
' CAVITY element for each active cavity with its steps and intersecting cavities, then embossed
' texts and cutouts, and finally saves the file. Intersection data arrives as a dictionary keyed
' by cavity feature name. Each value joins records with a separator string, and each record splits
' on a second marker into partner name, start depth, end depth and offset. AddIntersectionDetail
' parses these through GetCuttingDepth and GetCuttingDepthFrmHashTable, and GetCuttingDia turns a
' depth into a step diameter.
Option Strict Off
Option Explicit On

Imports PrideLia
Imports System.Xml
Partial Public Class Manifold
    ''' <summary>
    ''' Returns False without touching the disk when FilePath is empty, and True once the document
    ''' is saved. IntersectionDetails may be Nothing, in which case cavities get no
    ''' IntersectingCavities element.
    ''' </summary>
    Public Function WriteToCamitXML(ByVal FilePath As String, Optional ByVal IntersectionDetails As Scripting.Dictionary = Nothing) As Boolean
        If FilePath = "" Then
            WriteToCamitXML = False
            Exit Function
        End If

        Dim xmlDoc As XmlDocument = New XmlDocument()
        Dim rootEl As XmlElement = xmlDoc.CreateElement("MANIFOLD")
        rootEl.SetAttribute("Name", Me.ManifoldName)
        rootEl.SetAttribute("Unit", Me.LengthUnit)

        ' An empty block material is written as Aluminum, so the attribute is never blank.
        If Me.BlockMaterial = "" Then
            rootEl.SetAttribute("BlockMaterial", "Aluminum")
        Else
            rootEl.SetAttribute("BlockMaterial", Me.BlockMaterial)
        End If

        rootEl.SetAttribute("Machine", "")
        xmlDoc.AppendChild(rootEl)

        Dim blockEl As XmlElement
        Dim oSubEl As XmlElement

        blockEl = xmlDoc.CreateElement("Size")
        blockEl.SetAttribute("Length", Me.BlockLength)
        blockEl.SetAttribute("Width", Me.BlockWidth)
        blockEl.SetAttribute("Height", Me.BlockHeight)
        rootEl.AppendChild(blockEl)

        ' The six faces under MfgOrigin carry fixed vertex and orientation values and are not read
        ' from the manifold.
        blockEl = xmlDoc.CreateElement("MfgOrigin")
        rootEl.AppendChild(blockEl)

        oSubEl = xmlDoc.CreateElement("Face")
        oSubEl.SetAttribute("Name", "A")
        oSubEl.SetAttribute("FaceVertex", "1")
        oSubEl.SetAttribute("XOrientation", "1")
        blockEl.AppendChild(oSubEl)

        oSubEl = xmlDoc.CreateElement("Face")
        oSubEl.SetAttribute("Name", "B")
        oSubEl.SetAttribute("FaceVertex", "1")
        oSubEl.SetAttribute("XOrientation", "1")
        blockEl.AppendChild(oSubEl)

        oSubEl = xmlDoc.CreateElement("Face")
        oSubEl.SetAttribute("Name", "C")
        oSubEl.SetAttribute("FaceVertex", "5")
        oSubEl.SetAttribute("XOrientation", "1")
        blockEl.AppendChild(oSubEl)

        oSubEl = xmlDoc.CreateElement("Face")
        oSubEl.SetAttribute("Name", "D")
        oSubEl.SetAttribute("FaceVertex", "1")
        oSubEl.SetAttribute("XOrientation", "1")
        blockEl.AppendChild(oSubEl)

        oSubEl = xmlDoc.CreateElement("Face")
        oSubEl.SetAttribute("Name", "E")
        oSubEl.SetAttribute("FaceVertex", "2")
        oSubEl.SetAttribute("XOrientation", "1")
        blockEl.AppendChild(oSubEl)

        oSubEl = xmlDoc.CreateElement("Face")
        oSubEl.SetAttribute("Name", "F")
        oSubEl.SetAttribute("FaceVertex", "4")
        oSubEl.SetAttribute("XOrientation", "1")
        blockEl.AppendChild(oSubEl)


        Dim oCav As Cavity

        Dim Index As Short
        Dim idx As Short

        Dim X As Double
        Dim Y As Double
        Dim Z As Double


        ' Cavities are fetched by a 1-based index, and inactive ones are skipped entirely, so the
        ' XML holds only active cavities.
        For idx = 1 To Me.NumberOfCavities
            oCav = Me.GetCavity(idx)

            If oCav.IsActiveCavity = False Then
                Continue For
            End If

            blockEl = xmlDoc.CreateElement("CAVITY")
            rootEl.AppendChild(blockEl)
            ' ID must be set before AddIntersectionDetail runs, because that method reads the
            ' cavity name back from this attribute to look up the dictionary.
            blockEl.SetAttribute("ID", oCav.CavityFeatureName)
            blockEl.SetAttribute("Name", oCav.CavityName)
            blockEl.SetAttribute("CavityID", oCav.CavityFeatureName)
            blockEl.SetAttribute("StepCount", CStr(oCav.NumberOfSteps))
            blockEl.SetAttribute("Plane", oCav.FaceLocation)
            blockEl.SetAttribute("CavityType", oCav.CavityType)
            If (oCav.IsFootPrint) Then
                blockEl.SetAttribute("IsFootPrint", "True")
            Else
                blockEl.SetAttribute("IsFootPrint", "False")
            End If
            blockEl.SetAttribute("PortApplicationName", oCav.PortApplicationName)
            If (oCav.IsSunCavity) Then
                blockEl.SetAttribute("IsSunCavity", "True")
            Else
                blockEl.SetAttribute("IsSunCavity", "False")
            End If


            blockEl.SetAttribute("LSCircleNumber", oCav.LSCircleNumber)
            blockEl.SetAttribute("LSDepth", oCav.LSDepth)
            oSubEl = xmlDoc.CreateElement("ANGLE")
            oSubEl.SetAttribute("Alpha", oCav.AngleAlpha)
            oSubEl.SetAttribute("Beta", oCav.AngleBeta)
            blockEl.AppendChild(oSubEl)


            oSubEl = xmlDoc.CreateElement("CENTER")

            ' The centre is copied into locals because GetTransfermationAlong_YZ_Plane changes X,
            ' Y and Z in place. The stored cavity point is left unchanged.
            X = oCav.CavityCenterBlockCord.X
            Y = oCav.CavityCenterBlockCord.Y
            Z = oCav.CavityCenterBlockCord.Z

            GetTransfermationAlong_YZ_Plane(X, Y, Z)

            oSubEl.SetAttribute("X", CStr(X))
            oSubEl.SetAttribute("Y", CStr(Y))
            oSubEl.SetAttribute("Z", CStr(Z))
            blockEl.AppendChild(oSubEl)

            ' Writes one STEP for each counted step. Step 0 is always written as itself. A later
            ' step whose diameter evaluates to zero or less is written from slot 12 instead, with
            ' Index "12". For example, with three steps where step 2 has diameter "0", the third
            ' STEP element carries slot 12's diameter, depth and angle.
            For Index = 0 To oCav.NumberOfSteps - 1
                oSubEl = xmlDoc.CreateElement("STEP")
                If Index = 0 Or EvaluateToDouble(oCav.GetCircleDia(Index)) > 0 Then
                    oSubEl.SetAttribute("Index", CStr(Index))
                    oSubEl.SetAttribute("Diameter", oCav.GetCircleDia(Index))
                    oSubEl.SetAttribute("Depth", oCav.GetCircleDepth(Index))
                    ' A non-empty angle is parsed and rounded to six decimals, so "45.0000001"
                    ' becomes "45". An empty angle is written empty, because CDbl would fail on
                    ' it.
                    If oCav.GetCircleAngle(Index) <> "" Then
                        oSubEl.SetAttribute("Angle", CStr(Math.Round(CDbl(oCav.GetCircleAngle(Index)), 6)))
                    Else
                        oSubEl.SetAttribute("Angle", oCav.GetCircleAngle(Index))
                    End If

                Else
                    oSubEl.SetAttribute("Index", CStr(12))
                    oSubEl.SetAttribute("Diameter", oCav.GetCircleDia(12))
                    oSubEl.SetAttribute("Depth", oCav.GetCircleDepth(12))
                    oSubEl.SetAttribute("Angle", oCav.GetCircleAngle(12))
                End If
                blockEl.AppendChild(oSubEl)
            Next
            ' Runs after the STEP elements are added, so IntersectingCavities comes last inside
            ' each CAVITY.
            AddIntersectionDetail(xmlDoc, IntersectionDetails, oCav, blockEl)
        Next idx

        Dim oETxt As EmbossText
        For idx = 1 To Me.NoOfEmbossTexts
            oETxt = Me.GetEmbossText(idx)
            blockEl = xmlDoc.CreateElement("Embossed_Text")
            rootEl.AppendChild(blockEl)

            blockEl.SetAttribute("Text", oETxt.Text)
            blockEl.SetAttribute("Font", oETxt.Font)
            blockEl.SetAttribute("Text_Height", oETxt.TextHeight)
            blockEl.SetAttribute("Rotation", oETxt.Rotation)
            blockEl.SetAttribute("DepthOfCut", oETxt.DepthOfCut)
            ' Embossed text origins go through the same in-place plane transformation as cavity
            ' centres. Normal vectors are written as stored.
            X = oETxt.OriginX
            Y = oETxt.OriginY
            Z = oETxt.OriginZ
            GetTransfermationAlong_YZ_Plane(X, Y, Z)
            oSubEl = xmlDoc.CreateElement("Origin")
            oSubEl.SetAttribute("X", CStr(X))
            oSubEl.SetAttribute("Y", CStr(Y))
            oSubEl.SetAttribute("Z", CStr(Z))
            blockEl.AppendChild(oSubEl)


            oSubEl = xmlDoc.CreateElement("Normal_Vector")
            oSubEl.SetAttribute("X", CStr(oETxt.NormalVector.X))
            oSubEl.SetAttribute("Y", CStr(oETxt.NormalVector.Y))
            oSubEl.SetAttribute("Z", CStr(oETxt.NormalVector.Z))
            blockEl.AppendChild(oSubEl)

        Next idx

        ' Cutouts are added after every cavity and text element, so Manifold_Cutouts is the last
        ' child of the root.
        AddCutoutNodes(xmlDoc, rootEl)
        ' Inserted only after the root exists, and placed before ChildNodes(0) so that it comes
        ' ahead of the MANIFOLD element in the saved file.
        xmlDoc.InsertBefore(xmlDoc.CreateProcessingInstruction("xml", "version='1.0'"), xmlDoc.ChildNodes(0))

        xmlDoc.Save(FilePath)
        WriteToCamitXML = True

        xmlDoc = Nothing
        rootEl = Nothing
        blockEl = Nothing
        oSubEl = Nothing


    End Function

    ''' <summary>
    ''' Always adds the Manifold_Cutouts element with both container children, even when there are
    ''' no cutouts, so the XML layout stays fixed. Any feature type other than Rectangular is
    ''' written as a chamfer.
    ''' </summary>
    Private Sub AddCutoutNodes(ByRef xmlDoc As XmlDocument, ByRef rootEl As XmlElement)
        Dim oRCNode As XmlElement
        Dim oChamferNode As XmlElement

        Dim oCutoutsNode As XmlElement

        oCutoutsNode = xmlDoc.CreateElement("Manifold_Cutouts")
        rootEl.AppendChild(oCutoutsNode)

        oRCNode = xmlDoc.CreateElement("Rectangular_Cutouts")
        oCutoutsNode.AppendChild(oRCNode)

        oChamferNode = xmlDoc.CreateElement("Chamfer_Features")
        oCutoutsNode.AppendChild(oChamferNode)

        Dim oRC As RectangularCutOut
        Dim oChamfer As Chamfer

        If Not CutoutCollection Is Nothing Then
            If CutoutCollection.Count > 0 Then
                For Each vitem As Object In CutoutCollection
                    ' Items come out of the collection as Object and are converted implicitly.
                    ' This relies on Option Strict Off, as do the numeric values passed to
                    ' SetAttribute.
                    Dim oCutOutFeature As MDToolsCutoutFeature = vitem
                    If oCutOutFeature.FeatureType = vmCutoutType.Rectangular Then
                        oRC = oCutOutFeature.Feature
                        Dim rcEl As XmlElement = xmlDoc.CreateElement("Rectangular_Cutout")
                        rcEl.SetAttribute("FaceName", oRC.FaceName)
                        rcEl.SetAttribute("NormalX", oRC.ExtDirection.X)
                        rcEl.SetAttribute("NormalY", oRC.ExtDirection.Y)
                        rcEl.SetAttribute("NormalZ", oRC.ExtDirection.Z)


                        rcEl.SetAttribute("bbMinX", oRC.BoundingBoxMinPoint.X)
                        rcEl.SetAttribute("bbMinY", oRC.BoundingBoxMinPoint.Y)
                        rcEl.SetAttribute("bbMinZ", oRC.BoundingBoxMinPoint.Z)
                        rcEl.SetAttribute("bbMaxX", oRC.BoundingBoxMaxPoint.X)
                        rcEl.SetAttribute("bbMaxY", oRC.BoundingBoxMaxPoint.Y)
                        rcEl.SetAttribute("bbMaxZ", oRC.BoundingBoxMaxPoint.Z)

                        rcEl.SetAttribute("CornerRadius", oRC.CornerRadius)
                        rcEl.SetAttribute("ExtrusionDepth", oRC.ExtrusionDepth)
                        oRCNode.AppendChild(rcEl)
                    Else
                        oChamfer = oCutOutFeature.Feature
                        Dim chamferEl As XmlElement = xmlDoc.CreateElement("Chamfer_Feature")
                        chamferEl.SetAttribute("FaceName", oChamfer.FaceName)
                        chamferEl.SetAttribute("NormalX", oChamfer.NormalVector.X)
                        chamferEl.SetAttribute("NormalY", oChamfer.NormalVector.Y)
                        chamferEl.SetAttribute("NormalZ", oChamfer.NormalVector.Z)

                        chamferEl.SetAttribute("bbMinX", oChamfer.BoundingBoxMinPoint.X)
                        chamferEl.SetAttribute("bbMinY", oChamfer.BoundingBoxMinPoint.Y)
                        chamferEl.SetAttribute("bbMinZ", oChamfer.BoundingBoxMinPoint.Z)
                        chamferEl.SetAttribute("bbMaxX", oChamfer.BoundingBoxMaxPoint.X)
                        chamferEl.SetAttribute("bbMaxY", oChamfer.BoundingBoxMaxPoint.Y)
                        chamferEl.SetAttribute("bbMaxZ", oChamfer.BoundingBoxMaxPoint.Z)

                        chamferEl.SetAttribute("ChamferType", oChamfer.ChamferType)
                        chamferEl.SetAttribute("Distance1", oChamfer.Distance1)
                        chamferEl.SetAttribute("DirectionVector1X", oChamfer.DirectionVector1.X)
                        chamferEl.SetAttribute("DirectionVector1Y", oChamfer.DirectionVector1.Y)
                        chamferEl.SetAttribute("DirectionVector1Z", oChamfer.DirectionVector1.Z)

                        chamferEl.SetAttribute("Distance2", oChamfer.Distance2)
                        chamferEl.SetAttribute("DirectionVector2X", oChamfer.DirectionVector2.X)
                        chamferEl.SetAttribute("DirectionVector2Y", oChamfer.DirectionVector2.Y)
                        chamferEl.SetAttribute("DirectionVector2Z", oChamfer.DirectionVector2.Z)

                        chamferEl.SetAttribute("Angle", oChamfer.Angle)
                        oChamferNode.AppendChild(chamferEl)
                    End If

                Next

            End If
        End If
        oRCNode = Nothing
        oChamferNode = Nothing
        oCutoutsNode = Nothing
    End Sub
    ''' <summary>
    ''' Adds an IntersectingCavities element to every cavity whenever a table is given, even if the
    ''' table has no entry for that cavity. Any runtime error, such as a record with fewer than four
    ''' fields, jumps to Exit_Sub and leaves the elements already appended in place.
    ''' </summary>
    Private Sub AddIntersectionDetail(ByVal xmlDoc As XmlDocument, ByVal oIntersectionTable As Scripting.Dictionary, ByVal oCCavity As Cavity, ByRef cavityNode As XmlElement)
        Dim strCavName As String
        Dim strTmpCav As String = String.Empty
        Dim valDepth1 As Double
        Dim valDepth2 As Double
        Dim valDia1 As String
        Dim valDia2 As String
        Dim valOffset As Double
        Dim rootEl As XmlElement
        Dim oSubEl As XmlElement
        If Not (oIntersectionTable Is Nothing) Then
            On Error GoTo Exit_Sub
            strCavName = cavityNode.Attributes("ID").Value
            rootEl = xmlDoc.CreateElement("IntersectingCavities")
            cavityNode.AppendChild(rootEl)

            If oIntersectionTable.Exists(strCavName) Then
                ' The dictionary value for this cavity holds one record for each partner cavity,
                ' joined by the separator string.
                Dim arrIntData() As String = Split((oIntersectionTable.Item(strCavName)), "VESTFIELDSEPERATORVEST")
                For k As Integer = LBound(arrIntData) To UBound(arrIntData)
                    strTmpCav = String.Empty
                    valDia2 = Nothing
                    GetCuttingDepth(CStr(arrIntData(k)), strTmpCav, valDepth1, valDepth2, valOffset)
                    ' Diameter1 comes from this cavity at the start depth parsed from its own
                    ' record. The lookup on the next line then overwrites the depths and offset.
                    valDia1 = GetCuttingDia(oCCavity, valDepth1)
                    ' Searches the partner's own entry for a record that points back to this
                    ' cavity. If one is found, its depths and offset replace the parsed ones, and
                    ' Diameter2 is the partner's diameter at that new start depth. Otherwise
                    ' Diameter2 stays Nothing.
                    If (GetCuttingDepthFrmHashTable(oIntersectionTable, strTmpCav, strCavName, valDepth1, valDepth2, valOffset) = True) Then
                        valDia2 = GetCuttingDia(GetCavityByComponentID(strTmpCav), valDepth1)
                    End If
                    Dim valEdgeOffset As Double

                    ' Edge offset is the centre offset minus half the partner diameter. For
                    ' example, an offset of 10 with Diameter2 "6" gives 7. A zero offset always
                    ' gives an edge offset of 0.
                    If valOffset <> 0 Then
                        valEdgeOffset = valOffset - EvaluateToDouble(valDia2) / 2
                    Else
                        valEdgeOffset = 0
                    End If
                    oSubEl = xmlDoc.CreateElement("IntersectingCavity")

                    oSubEl.SetAttribute("CavityName", strTmpCav)
                    oSubEl.SetAttribute("Diameter1", valDia1)
                    oSubEl.SetAttribute("Diameter2", valDia2)

                    oSubEl.SetAttribute("StartDepth", CStr(valDepth1))
                    oSubEl.SetAttribute("EndDepth", CStr(valDepth2))
                    oSubEl.SetAttribute("EdgeOffset", CStr(valEdgeOffset))
                    oSubEl.SetAttribute("CenterOffset", CStr(valOffset))

                    rootEl.AppendChild(oSubEl)
                Next


            End If

        End If

Exit_Sub:

    End Sub

    ''' <summary>
    ''' Scans the 13 step slots, 0 to 12, and returns the diameter of the first slot whose depth
    ''' reaches InputDepth. If no slot matches, it returns Nothing.
    ''' </summary>
    Private Function GetCuttingDia(ByVal oCCavity As Cavity, ByVal InputDepth As Double) As String
        Dim strCutDia As String
        Dim iIndex As Short
        Dim PrevDepth As Double
        Dim ActDepth As Double
        Dim CumDepth As Double
        Dim strAngle As String
        Dim NOOFSTEPS As Short
        NOOFSTEPS = 12
        ' A sun cavity's depths are measured past its offset distance. With an OffsetDistance of
        ' "2", an input depth of 4 is matched as 6.
        If oCCavity.IsSunCavity = True Then
            InputDepth = InputDepth + EvaluateToDouble(oCCavity.OffsetDistance)
        End If
        For iIndex = 0 To NOOFSTEPS

            ' CumDepth is set only at slot 0, so every slot from 1 to 11 is measured as its own
            ' depth plus step 0's depth. Slot 12 uses its own depth alone.
            If iIndex = 0 Then
                CumDepth = EvaluateToDouble(oCCavity.GetCircleDepth(iIndex))
                ActDepth = CumDepth
            ElseIf iIndex < 12 Then
                ActDepth = EvaluateToDouble(oCCavity.GetCircleDepth(iIndex)) + CumDepth
            Else
                ActDepth = EvaluateToDouble(oCCavity.GetCircleDepth(iIndex))
            End If
            strAngle = EvaluateToDouble(oCCavity.GetCircleAngle(iIndex))
            If iIndex = 0 Then
                ' Slot 0 matches whenever its depth already reaches the input. With depth "5" and
                ' an input of 4, slot 0's diameter is returned.
                If ActDepth >= InputDepth = True Then
                    strCutDia = oCCavity.GetCircleDia(iIndex)
                    Exit For
                End If

            ElseIf iIndex = 12 Then
                ' The two clauses together cover both outcomes of comparing ActDepth with
                ' InputDepth, so slot 12 is chosen whenever PrevDepth is below InputDepth.
                If ((ActDepth >= InputDepth = True) And (PrevDepth < InputDepth = True)) Or ((ActDepth < InputDepth = True) And (PrevDepth < InputDepth = True)) Then

                    strCutDia = oCCavity.GetCircleDia(iIndex)
                    Exit For
                End If

            Else
                If iIndex <> 0 And iIndex <> 12 Then
                    ' This compares against the previous slot's raw depth. For example, with
                    ' depths "5" and "8" and an input of 6, slot 0 gives 5, which is less than 6.
                    ' Slot 1 then gives 8 + 5 = 13, which is at least 6, and the previous depth of
                    ' 5 is below 6, so slot 1's diameter is returned.
                    If ActDepth >= InputDepth = True And EvaluateToDouble(oCCavity.GetCircleDepth(iIndex - 1)) < InputDepth = True Then
                        strCutDia = oCCavity.GetCircleDia(iIndex)
                        Exit For
                    End If
                Else
                    If ActDepth >= InputDepth = True And EvaluateToDouble(oCCavity.GetCircleDepth(iIndex - 1)) + CumDepth < InputDepth = True Then
                        strCutDia = oCCavity.GetCircleDia(iIndex)
                        Exit For
                    End If
                End If
            End If
        Next
        Return strCutDia
    End Function


    ''' <summary>
    ''' Reads only the first record of strInt, because the loop exits after one pass. The four
    ''' fields are converted to Double implicitly, and a non-numeric field raises an error that the
    ''' caller's handler catches.
    ''' </summary>
    Private Sub GetCuttingDepth(ByVal strInt As String, ByRef CavityName2 As String, ByRef valDepth1 As Double, ByRef valDepth2 As Double, ByRef valMDist As Double)
        Dim arr() As String
        Dim arr1
        Dim i As Short
        arr = Split(strInt, "VESTFIELDSEPERATORVEST")
        For i = 0 To UBound(arr)
            arr1 = Split(arr(i), "|CUTTINGDEPTH|")
            CavityName2 = (arr1(0))
            valDepth1 = (arr1(1))
            valDepth2 = (arr1(2))
            valMDist = (arr1(3))
            Exit For
        Next
    End Sub
    ''' <summary>
    ''' Walks the dictionary by position rather than by key lookup. It returns True for the first
    ''' record under key CavityName1 whose name equals CavityName2, and fills the ByRef values from
    ''' that record. It returns False and leaves them untouched when there is no match.
    ''' </summary>
    Private Function GetCuttingDepthFrmHashTable(ByVal oHashTable As Scripting.Dictionary, ByVal CavityName1 As String, ByVal CavityName2 As String, ByRef valDepth1 As Double, ByRef valDepth2 As Double, ByRef valMDist As Double) As Boolean
        Dim i As Short
        Dim j As Short
        Dim arr() As String
        Dim arr1
        With oHashTable
            For i = 0 To .Count - 1
                If CavityName1 = .Keys(i) = True Then
                    If .Items(i) <> "" Then
                        arr = Split((.Items(i)), "VESTFIELDSEPERATORVEST")
                        For j = 0 To UBound(arr)
                            arr1 = Split(arr(j), "|CUTTINGDEPTH|")
                            If CavityName2 = (arr1(0)) = True Then
                                valDepth1 = (arr1(1))
                                valDepth2 = (arr1(2))
                                valMDist = (arr1(3))
                                Return True
                            End If
                        Next

                    End If
                End If
            Next
        End With

        Return False
    End Function
    ''' <summary>
    ''' Writes the chart to fileName and returns True only if no error was raised. With On Error
    ''' Resume Next, a failing line is skipped and output continues, and afterwards a message is
    ''' appended to StrErrorMessage.
    ''' </summary>
    Public Function CreateDrillChart(ByRef fileName As String) As Boolean
        'This method will create drill chart and export it to desired format

        On Error Resume Next

        CreateDrillChart = False

        Dim objStreamWriter As New System.IO.StreamWriter(fileName)

        'Find out precision to be used
        Dim pres As Short
        ' Units other than INCH or MM leave pres at 0, so values are rounded to whole numbers.
        If UCase(mvarLengthUnit) = "INCH" Then
            pres = 3
        ElseIf UCase(mvarLengthUnit) = "MM" Then
            pres = 2
        End If

        Dim coma As String = ","

        objStreamWriter.WriteLine("NAME" + coma + "FACE" + coma + "QUANTITY" + coma + "OPERATION" + coma + "DIAMETER" + coma + "DEPTH" + coma + "REMARKS" + coma + "ALPHA" + coma + "BETA" + coma + "MEETLIST")


        Dim currCav As Cavity
        Dim opr As String
        Dim idx As Short

        Dim alpha As String
        Dim beta As String
        Dim dia As String
        Dim depth As String

        ' Unlike the XML export, this loop covers every cavity in the collection, active or not.
        For Each currCav In Me.CavityCollection

            ' Reads up to seven machining operations for each cavity and stops at the first empty
            ' one. Each remaining operation becomes one CSV row with quantity 1.
            For idx = 1 To 7
                opr = currCav.GetMachineOperation(idx)
                If opr = "" Then Exit For

                alpha = CStr(Math.Round(CDbl(currCav.AngleAlpha), pres))
                beta = CStr(Math.Round(CDbl(currCav.AngleBeta), pres))
                ' A zero angle, after rounding, is written as an empty cell rather than 0.
                If (CDbl(alpha) = 0) Then
                    alpha = ""
                End If
                If (CDbl(beta) = 0) Then
                    beta = ""
                End If
                dia = GetResolvedDia(currCav.GetMachineDia(idx), currCav)
                depth = GetResolvedDepth(currCav.GetMachineDepth(idx), currCav)
                ' Diameters and depths that resolve to non-numeric text are written as they are,
                ' without rounding.
                If IsNumeric(dia) Then
                    dia = CStr(Math.Round(CDbl(dia), pres))
                End If
                If IsNumeric(depth) Then
                    depth = CStr(Math.Round(CDbl(depth), pres))

                End If
                objStreamWriter.WriteLine(currCav.CavityName + coma + currCav.FaceLocation + coma + _
                                          "1" + coma + opr + coma + dia + coma + depth + coma + currCav.GetMachineTool(idx) + coma + _
                                          alpha + coma + beta + coma + "MEETS ?")
            Next idx
        Next
        objStreamWriter.Close()
        If Err.Number Then
            ' an error occurred
            If StrErrorMessage <> "" Then
                ' A new message is appended on a new line after any earlier message rather than
                ' replacing it.
                StrErrorMessage = StrErrorMessage + Chr(13) + Chr(10)
                StrErrorMessage = StrErrorMessage + "Error occurred while creating drill chart"
            Else
                StrErrorMessage = "Error occurred while creating drill chart" ' add the error message to the list
            End If

            Err.Clear()
        Else
            CreateDrillChart = True
        End If

        Return CreateDrillChart

    End Function
    ''' <summary>
    ''' A value starting with "$" refers to a step. The first five characters are dropped and the
    ''' rest is used as the step index, so "$abcd3" returns step 3's depth. Other values are
    ''' returned unchanged.
    ''' </summary>
    Private Function GetResolvedDepth(ByRef depth As String, ByRef cav As Cavity) As String
        If Left(depth, 1) = "$" Then
            Return cav.GetCircleDepth(Right(depth, Len(depth) - 5))
        Else
            Return depth
        End If
    End Function
    ''' <summary>
    ''' Resolves a "$" reference the same way as GetResolvedDepth, but returns the step's diameter.
    ''' </summary>
    Private Function GetResolvedDia(ByRef dia As String, ByRef cav As Cavity) As String
        If Left(dia, 1) = "$" Then
            Return cav.GetCircleDia(Right(dia, Len(dia) - 5))
        Else
            Return dia
        End If
    End Function
End Class
