' Holds the shared state and helper routines for placing and updating cavities in a SolidWorks
' part. The Cavity1/Cavity2 fields must be filled before UpdateConnectingCavities runs, because it
' reads them to deepen and net-name the two connected cavities. The PopulateFPData routines walk
' features and copy each matching cavity of one footprint into a CCavityStructs collection.
' PopulateDataForSlotOfCavity does the same for the slots of one cavity. Geometry helpers build a
' temporary port body and compare axes, and DisableGraphics and EnableGraphics are meant to
' bracket bulk edits to a document.
Option Strict Off
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports VelviNex

Module mdlInsertCavity
    Public objMDToolsBrowser As VESTCavityBrowser985.CavityBrowser
    Public XDrillIndex As Integer
    ''' <summary>
    ''' The first cavity for UpdateConnectingCavities; when Nothing, that cavity is skipped.
    ''' Cavity1Depth is increased in place for sun cavities, so each run of UpdateConnectingCavities
    ''' adds the offset again unless the depth is reset first. Cavity1NetName is applied only when
    ''' it is non-empty, to the port numbered Cavity1PortNum.
    ''' </summary>
    Public Cavity1toUpdate As Feature
    Public Cavity1Depth As Double
    Public Cavity1NetName As String
    Public Cavity1PortNum As Short
    ''' <summary>
    ''' The same four inputs for the second cavity, handled by an identical block in
    ''' UpdateConnectingCavities.
    ''' </summary>
    Public Cavity2ToUpdate As Feature
    Public Cavity2Depth As Double
    Public Cavity2NetName As String
    Public Cavity2PortNum As Short
    Public oFaceToInsert As Face2
    Public oPointToInsert As MathPoint
    Public FootPrintRotation As Double = 0
    Public NewCavityDepth As Double = 0
    Public NewCavityDia As String = ""
    Public NewCavityNetname As String = ""
    Public IsMDToolsLite As Boolean = False
    Friend BottomPortFlowForChangeFace As Double
    Friend BottomPortTypeForChangeface As String

    ''' <summary>
    ''' Builds a temporary body for a bottom port by joining a cylinder and a cone along oAxis. The
    ''' cylinder has radius dia/2 and runs depth1 from strpt. The cone starts where the cylinder
    ''' ends and tapers from dia/2 to a point over depth2. The cone base is placed at strpt + depth1
    ''' * oAxis, so oAxis must be unit length for the two solids to meet. Example: strpt (0,0,0),
    ''' axis (0,0,1), depth1 0.01 puts the cone base at (0,0,0.01).
    ''' </summary>
    Public Function CreateBodyForBottomPort(ByRef oModeler As Modeler, ByRef strpt As MathPoint, ByVal dia As Double, ByVal depth1 As Double, ByVal depth2 As Double, ByRef oAxis As MathVector) As Body2
        Const cnProcName As String = "CreateBodyForBottomPort"
        ' CreateBodyFromCyl reads center xyz, axis xyz, radius and height. CreateBodyFromCone
        ' reads center xyz, axis xyz, base radius, top radius and height, hence one more slot.
        Dim myCylParams(0 To 7) As Double
        Dim myConeParams(0 To 8) As Double
        Dim myCylBody As Body2
        Dim myConeBody As Body2
        Dim myResBody As Body2
        Dim myResult As Object
        Dim myError As Integer

        myCylParams(0) = strpt.ArrayData(0)
        myCylParams(1) = strpt.ArrayData(1)
        myCylParams(2) = strpt.ArrayData(2)
        myCylParams(3) = oAxis.ArrayData(0)
        myCylParams(4) = oAxis.ArrayData(1)
        myCylParams(5) = oAxis.ArrayData(2)
        myCylParams(6) = dia / 2
        myCylParams(7) = depth1
        myCylBody = oModeler.CreateBodyFromCyl(myCylParams)


        ' The cone centre is moved along the axis by depth1 so it sits on the cylinder's far face.
        myConeParams(0) = strpt.ArrayData(0) + (depth1 * oAxis.ArrayData(0))
        myConeParams(1) = strpt.ArrayData(1) + (depth1 * oAxis.ArrayData(1))
        myConeParams(2) = strpt.ArrayData(2) + (depth1 * oAxis.ArrayData(2))
        myConeParams(3) = oAxis.ArrayData(0)
        myConeParams(4) = oAxis.ArrayData(1)
        myConeParams(5) = oAxis.ArrayData(2)
        myConeParams(6) = dia / 2
        ' A top radius of 0 makes the cone close to a tip.
        myConeParams(7) = 0
        myConeParams(8) = depth2
        myConeBody = oModeler.CreateBodyFromCone(myConeParams)

        ' The union is attempted only when both solids were created. Otherwise whichever one
        ' exists is returned, and the result is Nothing when neither was built.
        If (myConeBody IsNot Nothing) And (myCylBody IsNot Nothing) Then

            ' Operations2 returns an array of result bodies; the last element is taken as the
            ' united body. If the union returns Nothing, the cone alone is returned.
            myResult = myCylBody.Operations2(swBodyOperationType_e.SWBODYADD, myConeBody, myError)
            If Not IsNothing(myResult) Then
                myResBody = myResult(UBound(myResult))
            Else
                myResBody = myConeBody
            End If
        Else

            If (myCylBody IsNot Nothing) Then
                myResBody = myCylBody
            Else
                myResBody = myConeBody
            End If
        End If

        myCylBody = Nothing
        myConeBody = Nothing
        CreateBodyForBottomPort = myResBody
    End Function

    ''' <summary>
    ''' Returns True when the two axes point the same way or exactly opposite, within the tolerance
    ''' of IsTendsToZero, and False when either is Nothing. The vectors are ByRef and are replaced
    ''' by their normalised forms, so the caller's variables change too. Example: (0,0,2) and
    ''' (0,0,-1) become (0,0,1) and (0,0,-1); every component sum is zero, so the result is True.
    ''' </summary>
    Public Function AreCavitiesParallel(ByRef oCav1Axis As MathVector, ByRef oCav2Axis As MathVector) As Boolean
        AreCavitiesParallel = False

        If ((oCav1Axis IsNot Nothing) And (oCav2Axis IsNot Nothing)) = True Then
            oCav1Axis = oCav1Axis.Normalise
            oCav2Axis = oCav2Axis.Normalise

            ' VB gives And higher precedence than Or, so this reads as (all three differences near
            ' zero) Or (all three sums near zero). The first group means same direction and the
            ' second means opposite direction.
            If ((MOrificePlug.IsTendsToZero(oCav1Axis.ArrayData(0) - oCav2Axis.ArrayData(0))) = True And (MOrificePlug.IsTendsToZero(oCav1Axis.ArrayData(1) - oCav2Axis.ArrayData(1)) = True) _
            And (MOrificePlug.IsTendsToZero(oCav1Axis.ArrayData(2) - oCav2Axis.ArrayData(2)) = True) Or (MOrificePlug.IsTendsToZero(oCav1Axis.ArrayData(0) + oCav2Axis.ArrayData(0)) = True) _
            And (MOrificePlug.IsTendsToZero(oCav1Axis.ArrayData(1) + oCav2Axis.ArrayData(1)) = True) And (MOrificePlug.IsTendsToZero(oCav1Axis.ArrayData(2) + oCav2Axis.ArrayData(2)) = True)) Then
                AreCavitiesParallel = True
            Else
                AreCavitiesParallel = False
            End If
        End If

    End Function

    ''' <summary>
    ''' Splits the vector from P1 to P2 into a part along AxisP1 (Dep) and a part across it
    ''' (Offset), using only X and Y; Z coordinates and the axis Z component are ignored. Dep is
    ''' signed and Offset is never negative. Both results are returned through the ByRef arguments.
    ''' Example: P1 (0,0), P2 (3,4), axis (1,0) gives d = 5, Dep = 3 and Offset = sqrt(25 - 9) = 4.
    ''' </summary>
    Public Sub CalCulateOffSetAndDepth(ByRef P1 As MathPoint, ByRef P2 As MathPoint, ByRef AxisP1 As MathVector, ByRef Dep As Double, ByRef Offset As Double)
        Const cnProcName As String = "CalCulateOffSetAndDepth"
        Dim d As Double

        Dim dx As Double = Math.Abs(P2.ArrayData(0) - P1.ArrayData(0))
        Dim dy As Double = Math.Abs(P2.ArrayData(1) - P1.ArrayData(1))

        d = Math.Sqrt((Math.Pow(dx, 2) + Math.Pow(dy, 2)))
        ' Dep is the dot product of the XY part of the axis with P2 - P1, so it equals the
        ' distance along the axis only when that XY part has unit length.
        Dep = AxisP1.ArrayData(0) * (P2.ArrayData(0) - P1.ArrayData(0)) + AxisP1.ArrayData(1) * (P2.ArrayData(1) - P1.ArrayData(1))
        ' Abs keeps the square root defined when rounding leaves Dep² slightly above d².
        Offset = Math.Sqrt(Math.Abs(Math.Pow(d, 2) - Math.Pow(Dep, 2)))
    End Sub

    ''' <summary>
    ''' Makes each of the two connecting cavities deep enough to reach the depth stored in
    ''' Cavity1Depth/Cavity2Depth, and writes the net name to the given port. Each cavity is read
    ''' through CavityData, and only cavities that PrepareCavityForRead accepts are changed. Depth
    ''' is only ever raised by this routine, never reduced.
    ''' </summary>
    Public Sub UpdateConnectingCavities(ByRef swApp As SldWorks, ByRef partDoc As ModelDoc2, ByVal LengthUnit As swLengthUnit_e)
        Dim oCav1Data As VESTReadCavityData985.Extensions.classes.CavityData
        Dim oCav2Data As VESTReadCavityData985.Extensions.classes.CavityData
        Dim MaxDepth As Double
        Dim i As Short
        Dim offsetForFootPrintCalculation As Double
        Dim OffsetDecimal As Double

        ' Divisor for converting a sun cavity's OffsetDistance by length unit. For any unit other
        ' than inches or millimetres it stays 0.
        If LengthUnit = swLengthUnit_e.swINCHES Then
            offsetForFootPrintCalculation = 2.54
        ElseIf LengthUnit = swLengthUnit_e.swMM Then
            offsetForFootPrintCalculation = 0.1
        End If

        ' From here, any runtime error moves on to the next statement instead of aborting, and the
        ' error is cleared at the end. A failure in one step therefore does not stop the remaining
        ' updates, and the caller never sees it.
        On Error Resume Next

        If Cavity1toUpdate IsNot Nothing Then
            oCav1Data = New VESTReadCavityData985.Extensions.classes.CavityData(swApp, Cavity1toUpdate, partDoc, LengthUnit)
            If oCav1Data.PrepareCavityForRead = True Then
                ' For a sun cavity, the required depth is extended by the converted offset,
                ' rounded to 4 decimals. Example in inches: an OffsetDistance of 5.08 gives 5.08 /
                ' 2.54 = 2, so a Cavity1Depth of 1.5 becomes 3.5.
                If oCav1Data.IsSunCavity Then
                    OffsetDecimal = oCav1Data.OffsetDistance / offsetForFootPrintCalculation
                    Cavity1Depth = Cavity1Depth + System.Math.Round(OffsetDecimal, 4)
                    OffsetDecimal = Nothing
                End If
                ' CV and PORT cavities are scanned from circle 11 down to 1. The deepest defined
                ' step's depth, plus circle 0's depth, is the existing reach. Circle 12 is set to
                ' the required depth only when both that reach and the current circle 12 depth
                ' fall short.
                If CommonFunctions.UCaseN(oCav1Data.CavityType) = "CV" Or CommonFunctions.UCaseN(oCav1Data.CavityType) = "PORT" Then
                    For i = 11 To 1 Step -1
                        If oCav1Data.GetCircleDepth(i) <> "" Then
                            MaxDepth = CDbl(oCav1Data.GetCircleDepth(i)) + CDbl(oCav1Data.GetCircleDepth(0))
                            Exit For
                        End If
                    Next
                    If (MaxDepth < Cavity1Depth And MOrificePlug.evaluateCircleDia(oCav1Data.Circle12Depth) < Cavity1Depth) Then
                        oCav1Data.Circle12Depth = CStr(Cavity1Depth)
                    End If
                ElseIf CommonFunctions.UCaseN(oCav1Data.CavityType) = "DH" Then
                    If MOrificePlug.evaluateCircleDia(oCav1Data.Circle0Depth) < Cavity1Depth And MOrificePlug.evaluateCircleDia(oCav1Data.Circle12Depth) = 0 Then
                        oCav1Data.Circle0Depth = Cavity1Depth
                    ElseIf MOrificePlug.evaluateCircleDia(oCav1Data.Circle12Depth) < Cavity1Depth Then
                        oCav1Data.Circle12Depth = CStr(Cavity1Depth)
                    End If
                End If

                If Cavity1NetName <> "" Then
                    oCav1Data.SetPortNetName(Cavity1PortNum, Cavity1NetName)
                End If
            End If
        End If

        If Cavity2ToUpdate IsNot Nothing Then
            oCav2Data = New VESTReadCavityData985.Extensions.classes.CavityData(swApp, Cavity2ToUpdate, partDoc, LengthUnit)
            If oCav2Data.PrepareCavityForRead = True Then
                If oCav2Data.IsSunCavity Then
                    OffsetDecimal = oCav2Data.OffsetDistance / offsetForFootPrintCalculation
                    Cavity2Depth = Cavity2Depth + System.Math.Round(OffsetDecimal, 4)
                    OffsetDecimal = Nothing
                End If
                If CommonFunctions.UCaseN(oCav2Data.CavityType) = "CV" Or CommonFunctions.UCaseN(oCav2Data.CavityType) = "PORT" Then
                    ' MaxDepth is reset here because the first cavity's loop may have left it set.
                    ' Without the reset, a second cavity with no defined steps would be compared
                    ' against the first cavity's depth.
                    MaxDepth = 0
                    For i = 11 To 1 Step -1
                        If oCav2Data.GetCircleDepth(i) <> "" Then
                            MaxDepth = CDbl(oCav2Data.GetCircleDepth(i)) + CDbl(oCav2Data.GetCircleDepth(0))
                            Exit For
                        End If
                    Next
                    If (MaxDepth < Cavity2Depth And MOrificePlug.evaluateCircleDia(oCav2Data.Circle12Depth) < Cavity2Depth) Then
                        oCav2Data.Circle12Depth = CStr(Cavity2Depth)
                    End If
                ElseIf CommonFunctions.UCaseN(oCav2Data.CavityType) = "DH" Then
                    If MOrificePlug.evaluateCircleDia(oCav2Data.Circle0Depth) < Cavity2Depth And MOrificePlug.evaluateCircleDia(oCav2Data.Circle12Depth) = 0 Then
                        oCav2Data.Circle0Depth = Cavity2Depth
                    ElseIf MOrificePlug.evaluateCircleDia(oCav2Data.Circle12Depth) < Cavity2Depth Then
                        oCav2Data.Circle12Depth = CStr(Cavity2Depth)
                    End If
                End If

                If Cavity2NetName <> "" Then
                    oCav2Data.SetPortNetName(Cavity2PortNum, Cavity2NetName)
                End If
            End If
        End If

        If Err.Number <> 0 Then Err.Clear()
        oCav1Data = Nothing
        oCav2Data = Nothing
    End Sub

    ''' <summary>
    ''' Copies the geometric and port data of one cavity into a CCavityStructure. This covers 13
    ''' circles (0 to 12), 6 ports (1 to 6), flags and counts. With bFpData True it also copies
    ''' footprint dimensions; otherwise it copies the LS depth and circle number.
    ''' </summary>
    Public Sub CopyCircleDataInStructure(ByRef oCavData As VESTReadCavityData985.Extensions.classes.CavityData, ByRef oCavityStruct As VESTCavityStructure985.CCavityStructure, Optional ByRef bFpData As Boolean = False)
        Dim i As Short
        For i = 0 To 12
            oCavityStruct.SetCircleDia(i, oCavData.GetCircleDia(i))
            oCavityStruct.SetCircleDepth(i, oCavData.GetCircleDepth(i))
            oCavityStruct.SetCircleAngle(i, oCavData.GetCircleAngle(i))
        Next
        oCavityStruct.CavityType = oCavData.CavityType

        i = 0
        For i = 1 To 6
            oCavityStruct.SetPortNetName(i, oCavData.GetPortNetName(i))
            oCavityStruct.SetPortDepth(i, oCavData.GetPortDepth(i))
            oCavityStruct.SetPortDiameter(i, oCavData.GetPortDiameter(i))
        Next
        oCavityStruct.IsFootPrint = oCavData.IsFootPrint
        oCavityStruct.IsSunCavity = oCavData.IsSunCavity
        oCavityStruct.MaxCircle12Dia = oCavData.MaxCircle12Dia
        oCavityStruct.Free3 = oCavData.Free3
        oCavityStruct.NumberofPorts = oCavData.NumberOfPorts
        ' FPEnvelopeAngle holds a dimension name. The angle is read from that dimension in the
        ' cavity's offset sketch, and the name is replaced with the value converted for radian
        ' units. If the sketch cannot be found, the property is left unset.
        If oCavData.FPEnvelopeAngle <> "" Then
            Dim SketchFP As Sketch
            If (oCavData.GetCavityOffsetSketch(SketchFP) = True) Then
                Dim ObjFeat As Feature
                Dim oDimension As Dimension
                Dim AngleValue As Object
                Dim oUtility As New VESTReadCavityData985.Extensions.classes.Utility
                ' The sketch is used through its Feature interface so that Parameter can look up
                ' the dimension by name. GetSystemValue3 returns an array, and its first element
                ' is taken.
                ObjFeat = SketchFP
                oDimension = ObjFeat.Parameter(oCavData.FPEnvelopeAngle)
                AngleValue = oDimension.GetSystemValue3(1, "")
                oCavityStruct.FPEnvelopeAngle = oUtility.GetValueFromInternalUnitAngle(AngleValue(0), swAngleUnit_e.swRADIANS)
                ObjFeat = Nothing
                oDimension = Nothing
                oUtility = Nothing
            End If
            SketchFP = Nothing
        End If

        If bFpData = True Then
            oCavityStruct.CavityXDim = oCavData.CavityXDim
            oCavityStruct.CavityYDim = oCavData.CavityYDim
            oCavityStruct.EnvelopDimensions = oCavData.EnvelopDimensions
        Else
            oCavityStruct.LSDepth = oCavData.LSDepth
            ' The value is converted only when non-empty, because CShort of an empty string would
            ' throw.
            If oCavData.LSCircleNumber <> "" Then
                oCavityStruct.LSCircleNumber = CShort(oCavData.LSCircleNumber)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Scans the whole feature tree for RevCut features whose first sub-feature is a ProfileFeature
    ''' and whose second is an Attribute. Each one is read as a cavity. Those belonging to footprint
    ''' StrID, other than the footprint's own cavity (CavityID = StrID), are appended to
    ''' oCavityStructColl. Unlike the PopulateFPDataNew variants, the collection is not cleared
    ''' first, so repeated calls accumulate entries.
    ''' </summary>
    Public Sub PopulateFPData(ByRef swApp As SldWorks, ByRef partDoc As ModelDoc2, ByRef StrID As String, ByRef oCavityStructColl As VESTCavityStructure985.CCavityStructs, ByVal LengthUnit As swLengthUnit_e, Optional ByVal RetainID As Boolean = False)

        Dim oCavData As VESTReadCavityData985.Extensions.classes.CavityData
        Dim oCavityStruct As VESTCavityStructure985.CCavityStructure
        Dim ObjFeature As Feature = partDoc.FirstFeature
        Dim oProfFeat As Feature

        While Not (ObjFeature Is Nothing)
            If ObjFeature.GetTypeName = "RevCut" Then
                oProfFeat = ObjFeature.GetFirstSubFeature
                If oProfFeat IsNot Nothing Then
                    If oProfFeat.GetTypeName = "ProfileFeature" Then
                        oProfFeat = oProfFeat.GetNextSubFeature
                        If oProfFeat IsNot Nothing Then
                            If oProfFeat.GetTypeName = "Attribute" Then
                                oCavData = (New VESTReadCavityData985.Extensions.classes.CavityData(swApp, ObjFeature, partDoc, LengthUnit))
                                If oCavData.PrepareCavityForRead() = True Then
                                    If oCavData.FootPrintID = StrID And oCavData.CavityID <> StrID Then
                                        oCavityStruct = New VESTCavityStructure985.CCavityStructure
                                        Call CopyDataInStructureFromCavity(oCavData, oCavityStruct, True, True)

                                        ' The cavity's own ID is copied only when RetainID is set.
                                        ' Otherwise CavityID keeps whatever
                                        ' CopyDataInStructureFromCavity put there.
                                        If RetainID Then
                                            oCavityStruct.CavityID = oCavData.CavityID
                                        End If
                                        oCavityStructColl.Add(oCavityStruct)
                                        oCavityStruct = Nothing
                                    End If
                                End If
                                oCavData = Nothing
                            End If
                        End If
                    End If
                End If

            End If
            ' The feature is advanced outside every condition, so non-matching features are also
            ' passed over and the loop ends when GetNextFeature returns Nothing.
            ObjFeature = ObjFeature.GetNextFeature()
        End While
        oCavData = Nothing
        oCavityStruct = Nothing
        ObjFeature = Nothing
        oProfFeat = Nothing
    End Sub

    ''' <summary>
    ''' Replaces the caller's collection with a new one holding every cavity of oCavity's footprint,
    ''' taken from GetAllCavitiesOfFootprint instead of a full tree scan. A feature whose name
    ''' contains "BHGroup" is expanded into one CavityData per unique face when
    ''' GetUniqueCavitiesFaceFromGroupBHFeature returns faces. When it returns Nothing, the feature
    ''' is read as a single cavity.
    ''' </summary>
    Public Sub PopulateFPDataNew(ByVal swApp As SldWorks, ByVal partDoc As ModelDoc2, ByVal oCavity As VESTReadCavityData985.Extensions.classes.CavityData, ByRef oCavityStructColl As VESTCavityStructure985.CCavityStructs, ByVal LengthUnit As swLengthUnit_e, Optional ByVal IncludeParent As Boolean = True, Optional ByVal IsChangeGuid As Boolean = False)
        oCavityStructColl = Nothing
        oCavityStructColl = New VESTCavityStructure985.CCavityStructs
        Dim oCavData As VESTReadCavityData985.Extensions.classes.CavityData
        Dim oCavityStruct As VESTCavityStructure985.CCavityStructure
        Dim StrID As String = oCavity.FootPrintID
        Dim oCavColl As Microsoft.VisualBasic.Collection = New Microsoft.VisualBasic.Collection()
        oCavity.GetAllCavitiesOfFootprint(oCavColl)
        For Each cavityFeature As Feature In oCavColl
            If cavityFeature.Name.Contains("BHGroup") Then
                Dim AllFacesOfGroupBH = New Microsoft.VisualBasic.Collection()
                AllFacesOfGroupBH = CommonFunctions.GetUniqueCavitiesFaceFromGroupBHFeature(swApp, cavityFeature)
                If AllFacesOfGroupBH Is Nothing Then
                    oCavData = (New VESTReadCavityData985.Extensions.classes.CavityData(swApp, cavityFeature, partDoc, LengthUnit))
                    If oCavData.PrepareCavityForRead() = True Then
                        ' A cavity is kept when it belongs to footprint StrID and is either not
                        ' the parent (CavityID differs from StrID) or IncludeParent is True.
                        If oCavData.FootPrintID = StrID And (oCavData.CavityID <> StrID Or IncludeParent = True) Then
                            oCavityStruct = New VESTCavityStructure985.CCavityStructure
                            Call oCavData.CopyDataInStructure(oCavityStruct, True)
                            ' With IsChangeGuid each copy gets a fresh GUID, so the structures can
                            ' be inserted as new cavities instead of matching the existing ones.
                            If IsChangeGuid Then
                                oCavityStruct.CavityID = EnumAndConst.GetGUID
                            End If
                            ' FootPrintID is forced to StrID. Free7 carries the active flag as the
                            ' text "True" or "False" for whoever reads the structure.
                            oCavityStruct.FootPrintID = StrID
                            oCavityStruct.Free7 = oCavData.IsActiveCavity.ToString()
                            oCavityStructColl.Add(oCavityStruct)
                            oCavityStruct = Nothing
                        End If
                    End If

                Else
                    For Each oFace2 As Face2 In AllFacesOfGroupBH
                        oCavData = (New VESTReadCavityData985.Extensions.classes.CavityData(oFace2, swApp, LengthUnit, partDoc))

                        If oCavData.PrepareCavityForRead() = True Then
                            If oCavData.FootPrintID = StrID And (oCavData.CavityID <> StrID Or IncludeParent = True) Then
                                oCavityStruct = New VESTCavityStructure985.CCavityStructure
                                Call oCavData.CopyDataInStructure(oCavityStruct, True)
                                If IsChangeGuid Then
                                    oCavityStruct.CavityID = EnumAndConst.GetGUID
                                End If
                                oCavityStruct.FootPrintID = StrID
                                oCavityStruct.Free7 = oCavData.IsActiveCavity.ToString()
                                oCavityStructColl.Add(oCavityStruct)
                                oCavityStruct = Nothing

                            End If
                        End If
                        oCavData = Nothing
                    Next
                End If

            Else

                oCavData = (New VESTReadCavityData985.Extensions.classes.CavityData(swApp, cavityFeature, partDoc, LengthUnit))
                If oCavData.PrepareCavityForRead() = True Then
                    If oCavData.FootPrintID = StrID And (oCavData.CavityID <> StrID Or IncludeParent = True) Then
                        oCavityStruct = New VESTCavityStructure985.CCavityStructure
                        Call oCavData.CopyDataInStructure(oCavityStruct, True)
                        If IsChangeGuid Then
                            oCavityStruct.CavityID = EnumAndConst.GetGUID
                        End If
                        oCavityStruct.FootPrintID = StrID
                        oCavityStruct.Free7 = oCavData.IsActiveCavity.ToString()
                        oCavityStructColl.Add(oCavityStruct)
                        oCavityStruct = Nothing

                    End If
                End If
                oCavData = Nothing

            End If

        Next
        oCavData = Nothing
        oCavityStruct = Nothing
    End Sub
    ''' <summary>
    ''' Works like PopulateFPDataNew. It also appends to oSupprresedFeatColl every footprint
    ''' feature, BHGroup or not, that reports suppressed in the last configuration checked. The
    ''' caller must pass a collection, since Add is called on it.
    ''' </summary>
    Public Sub PopulateFPDataNewV2(ByVal swApp As SldWorks, ByVal partDoc As ModelDoc2, ByVal oCavity As VESTReadCavityData985.Extensions.classes.CavityData, ByRef oCavityStructColl As VESTCavityStructure985.CCavityStructs, ByVal LengthUnit As swLengthUnit_e, ByRef oSupprresedFeatColl As Microsoft.VisualBasic.Collection, Optional ByVal IncludeParent As Boolean = True, Optional ByVal IsChangeGuid As Boolean = False)
        oCavityStructColl = Nothing
        oCavityStructColl = New VESTCavityStructure985.CCavityStructs
        Dim oCavData As VESTReadCavityData985.Extensions.classes.CavityData
        Dim oCavityStruct As VESTCavityStructure985.CCavityStructure
        Dim StrID As String = oCavity.FootPrintID
        Dim oCavColl As Microsoft.VisualBasic.Collection = New Microsoft.VisualBasic.Collection()
        oCavity.GetAllCavitiesOfFootprint(oCavColl)
        Dim oTempFeat As Object
        For Each cavityFeature As Feature In oCavColl
            If cavityFeature.Name.Contains("BHGroup") Then
                Dim AllFacesOfGroupBH = New Microsoft.VisualBasic.Collection()
                AllFacesOfGroupBH = CommonFunctions.GetUniqueCavitiesFaceFromGroupBHFeature(swApp, cavityFeature)
                ' IsSuppressed2 returns one flag per configuration name, and only the last flag in
                ' the array decides. The names come from swApp.ActiveDoc, not from partDoc.
                oTempFeat = cavityFeature.IsSuppressed2(1, swApp.ActiveDoc.GetConfigurationNames)
                If oTempFeat(UBound(oTempFeat)) = True Then
                    oSupprresedFeatColl.Add(cavityFeature)
                End If
                If AllFacesOfGroupBH Is Nothing Then
                    oCavData = (New VESTReadCavityData985.Extensions.classes.CavityData(swApp, cavityFeature, partDoc, LengthUnit))
                    If oCavData.PrepareCavityForRead() = True Then
                        If oCavData.FootPrintID = StrID And (oCavData.CavityID <> StrID Or IncludeParent = True) Then
                            oCavityStruct = New VESTCavityStructure985.CCavityStructure
                            Call oCavData.CopyDataInStructure(oCavityStruct, True)
                            If IsChangeGuid Then
                                oCavityStruct.CavityID = EnumAndConst.GetGUID
                            End If
                            oCavityStruct.FootPrintID = StrID
                            oCavityStruct.Free7 = oCavData.IsActiveCavity.ToString()
                            oCavityStructColl.Add(oCavityStruct)
                            oCavityStruct = Nothing
                        End If
                    End If

                Else
                    For Each oFace2 As Face2 In AllFacesOfGroupBH
                        oCavData = (New VESTReadCavityData985.Extensions.classes.CavityData(oFace2, swApp, LengthUnit, partDoc))

                        If oCavData.PrepareCavityForRead() = True Then
                            If oCavData.FootPrintID = StrID And (oCavData.CavityID <> StrID Or IncludeParent = True) Then
                                oCavityStruct = New VESTCavityStructure985.CCavityStructure
                                Call oCavData.CopyDataInStructure(oCavityStruct, True)
                                If IsChangeGuid Then
                                    oCavityStruct.CavityID = EnumAndConst.GetGUID
                                End If
                                oCavityStruct.FootPrintID = StrID
                                oCavityStruct.Free7 = oCavData.IsActiveCavity.ToString()
                                oCavityStructColl.Add(oCavityStruct)
                                oCavityStruct = Nothing
                            End If
                        End If
                        oCavData = Nothing
                    Next
                End If

            Else

                oTempFeat = cavityFeature.IsSuppressed2(1, swApp.ActiveDoc.GetConfigurationNames)
                If oTempFeat(UBound(oTempFeat)) = True Then
                    oSupprresedFeatColl.Add(cavityFeature)
                End If

                oCavData = (New VESTReadCavityData985.Extensions.classes.CavityData(swApp, cavityFeature, partDoc, LengthUnit))
                If oCavData.PrepareCavityForRead() = True Then
                    If oCavData.FootPrintID = StrID And (oCavData.CavityID <> StrID Or IncludeParent = True) Then
                        oCavityStruct = New VESTCavityStructure985.CCavityStructure
                        Call oCavData.CopyDataInStructure(oCavityStruct, True)
                        If IsChangeGuid Then
                            oCavityStruct.CavityID = EnumAndConst.GetGUID
                        End If
                        oCavityStruct.FootPrintID = StrID
                        oCavityStruct.Free7 = oCavData.IsActiveCavity.ToString()
                        oCavityStructColl.Add(oCavityStruct)
                        oCavityStruct = Nothing
                    End If
                End If
                oCavData = Nothing

            End If

        Next
        oCavData = Nothing
        oCavityStruct = Nothing
    End Sub

    ''' <summary>
    ''' Works like PopulateFPDataNew, except that a suppressed BHGroup feature is passed to
    ''' SuppressUnSuppressCavityOrFP with False before its faces are collected. Its name, not the
    ''' Feature, is recorded in oSupprresedFeatColl. Other footprint features are not checked for
    ''' suppression here. The optional collection must be supplied whenever a suppressed BHGroup
    ''' feature can occur, since Add is called on it.
    ''' </summary>
    Public Sub PopulateFPDataNewV3(ByVal swApp As SldWorks, ByVal partDoc As ModelDoc2, ByVal oCavity As VESTReadCavityData985.Extensions.classes.CavityData, ByRef oCavityStructColl As VESTCavityStructure985.CCavityStructs, ByVal LengthUnit As swLengthUnit_e, Optional ByVal IncludeParent As Boolean = True, Optional ByVal IsChangeGuid As Boolean = False, Optional ByRef oSupprresedFeatColl As Microsoft.VisualBasic.Collection = Nothing)
        oCavityStructColl = Nothing
        oCavityStructColl = New VESTCavityStructure985.CCavityStructs
        Dim oCavData As VESTReadCavityData985.Extensions.classes.CavityData
        Dim oCavityStruct As VESTCavityStructure985.CCavityStructure
        Dim StrID As String = oCavity.FootPrintID
        Dim oCavColl As Microsoft.VisualBasic.Collection = New Microsoft.VisualBasic.Collection()
        Dim oLayoutVariables As New VESTReadCavityData985.Extensions.classes.LayoutVariables(swApp, partDoc)
        oCavity.GetAllCavitiesOfFootprint(oCavColl)
        For Each cavityFeature As Feature In oCavColl
            If cavityFeature.Name.Contains("BHGroup") Then
                Dim AllFacesOfGroupBH = New Microsoft.VisualBasic.Collection()
                Dim oTempFeat2 = cavityFeature.IsSuppressed2(1, swApp.ActiveDoc.GetConfigurationNames)
                If oTempFeat2(UBound(oTempFeat2)) = True Then
                    oLayoutVariables.SuppressUnSuppressCavityOrFP(swApp, cavityFeature, False)
                    oSupprresedFeatColl.Add(cavityFeature.Name)
                End If
                ' Faces are collected only after the suppression check, so they reflect the
                ' feature's state after SuppressUnSuppressCavityOrFP.
                AllFacesOfGroupBH = CommonFunctions.GetUniqueCavitiesFaceFromGroupBHFeature(swApp, cavityFeature)
                If AllFacesOfGroupBH Is Nothing Then

                    oCavData = (New VESTReadCavityData985.Extensions.classes.CavityData(swApp, cavityFeature, partDoc, LengthUnit))
                    If oCavData.PrepareCavityForRead() = True Then
                        If oCavData.FootPrintID = StrID And (oCavData.CavityID <> StrID Or IncludeParent = True) Then
                            oCavityStruct = New VESTCavityStructure985.CCavityStructure
                            Call oCavData.CopyDataInStructure(oCavityStruct, True)
                            If IsChangeGuid Then
                                oCavityStruct.CavityID = EnumAndConst.GetGUID
                            End If
                            oCavityStruct.FootPrintID = StrID
                            oCavityStruct.Free7 = oCavData.IsActiveCavity.ToString()
                            oCavityStructColl.Add(oCavityStruct)
                            oCavityStruct = Nothing
                        End If
                    End If

                Else
                    For Each oFace2 As Face2 In AllFacesOfGroupBH
                        oCavData = (New VESTReadCavityData985.Extensions.classes.CavityData(oFace2, swApp, LengthUnit, partDoc))

                        If oCavData.PrepareCavityForRead() = True Then
                            If oCavData.FootPrintID = StrID And (oCavData.CavityID <> StrID Or IncludeParent = True) Then
                                oCavityStruct = New VESTCavityStructure985.CCavityStructure
                                Call oCavData.CopyDataInStructure(oCavityStruct, True)
                                If IsChangeGuid Then
                                    oCavityStruct.CavityID = EnumAndConst.GetGUID
                                End If
                                oCavityStruct.FootPrintID = StrID
                                oCavityStruct.Free7 = oCavData.IsActiveCavity.ToString()
                                oCavityStructColl.Add(oCavityStruct)
                                oCavityStruct = Nothing

                            End If
                        End If
                        oCavData = Nothing
                    Next
                End If



            Else

                oCavData = (New VESTReadCavityData985.Extensions.classes.CavityData(swApp, cavityFeature, partDoc, LengthUnit))
                If oCavData.PrepareCavityForRead() = True Then
                    If oCavData.FootPrintID = StrID And (oCavData.CavityID <> StrID Or IncludeParent = True) Then
                        oCavityStruct = New VESTCavityStructure985.CCavityStructure
                        Call oCavData.CopyDataInStructure(oCavityStruct, True)
                        If IsChangeGuid Then
                            oCavityStruct.CavityID = EnumAndConst.GetGUID
                        End If
                        oCavityStruct.FootPrintID = StrID
                        oCavityStruct.Free7 = oCavData.IsActiveCavity.ToString()
                        oCavityStructColl.Add(oCavityStruct)
                        oCavityStruct = Nothing

                    End If
                End If
                oCavData = Nothing

            End If

        Next
        oCavData = Nothing
        oCavityStruct = Nothing
    End Sub
    ''' <summary>
    ''' Scans RevCut, BaseBody and Cut features, compared case-insensitively, for SLOT cavities
    ''' whose trimmed Free1 equals oCavData.CavityID. Each match is copied, flagged with its
    ''' built-in undercut state, and added to oSlotCollection. The return value is the last match
    ''' found, or Nothing when there is none.
    ''' </summary>
    Public Function PopulateDataForSlotOfCavity(ByVal swApp As SldWorks, ByVal partDoc As ModelDoc2, ByVal oSlotCollection As VESTCavityStructure985.CCavityStructs, ByVal oCavData As VESTReadCavityData985.Extensions.classes.CavityData, ByVal LengthUnit As swLengthUnit_e, Optional ByVal CutAndPaste As Boolean = False) As VESTCavityStructure985.CCavityStructure
        Dim ObjFeature As Feature
        Dim oSlotStructure As VESTCavityStructure985.CCavityStructure
        Dim oLayoutVariables As VESTReadCavityData985.Extensions.classes.LayoutVariables
        oLayoutVariables = New VESTReadCavityData985.Extensions.classes.LayoutVariables(Nothing, Nothing)

        ' With no document given, the active document is used to find the first feature.
        If partDoc Is Nothing Then
            partDoc = swApp.ActiveDoc
        End If
        ObjFeature = partDoc.FirstFeature
        partDoc = Nothing

        Dim keepRunning As Boolean = True
        Try
            While keepRunning And ObjFeature IsNot Nothing
                If ObjFeature.GetTypeName.ToLowerInvariant = "RevCut".ToLowerInvariant Or ObjFeature.GetTypeName.ToLowerInvariant = "BaseBody".ToLowerInvariant Or ObjFeature.GetTypeName.ToLowerInvariant = "Cut".ToLowerInvariant Then
                    Dim oSlotData As New VESTReadCavityData985.Extensions.classes.CavityData(swApp, ObjFeature, partDoc, LengthUnit)
                    If oSlotData.PrepareCavityForRead() = True Then
                        ' Free1 of a slot holds the ID of the cavity it belongs to. The type check
                        ' uses UCase, so "slot" and "Slot" also match.
                        If Trim(oSlotData.Free1) = oCavData.CavityID And UCase(oSlotData.CavityType) = "SLOT" Then

                            oSlotStructure = New VESTCavityStructure985.CCavityStructure
                            CopyDataInStructureFromCavity(oSlotData, oSlotStructure, False, True)
                            oSlotStructure.IsBuiltInUC = oSlotData.IsBulitInUC
                            oSlotCollection.Add(oSlotStructure)
                            PopulateDataForSlotOfCavity = oSlotStructure

                            oSlotStructure = Nothing

                        End If
                        oSlotData = Nothing
                    End If

                End If
                If keepRunning Then ObjFeature = ObjFeature.GetNextFeature
            End While


        Catch ex As Exception
            MsgBox("Error in Populating O-Ring and Undercut information. " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Removes one trailing backslash. For example, "C:\dir\" becomes "C:\dir", and "C:\dir\\"
    ''' becomes "C:\dir\". An empty string is returned unchanged.
    ''' </summary>
    Public Function UnqualifyPath(ByVal spath As String) As String
        If Len(spath) > 0 Then
            If Right(spath, 1) = "\" Then UnqualifyPath = Left(spath, Len(spath) - 1) Else UnqualifyPath = spath
        Else
            UnqualifyPath = spath
        End If
    End Function
    ''' <summary>
    ''' Replaces any triad held in objCSystem with a new one placed on swFace at oCenteP. The old
    ''' one is cleaned up first so that only one remains. The variable is ByRef, so the caller keeps
    ''' the new object. Any exception is swallowed, and if construction fails the caller's variable
    ''' is left Nothing.
    ''' </summary>
    Public Sub ShowCoordinateSystemAtPoint(ByVal objSWApp As SldWorks, objSWModel As ModelDoc2, ByVal swFace As Face2, ByVal oCenteP As MathPoint, ByRef objCSystem As VESTCavityGraphics985.CoordinateSystem)
        Try
            If objCSystem IsNot Nothing Then objCSystem.CleanUP()
            objCSystem = Nothing
            objCSystem = New VESTCavityGraphics985.CoordinateSystem(objSWApp, objSWModel)
            objCSystem.GetCoordinateSystemFromFace(swFace, oCenteP, False)
            ' The origin is set explicitly to oCenteP after the system is derived from the face.
            objCSystem.Origin = oCenteP
            objCSystem.DoNotShow(1017)
            objCSystem.showTriad()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Concatenates both thread specifications of a structure. The result is empty when every
    ''' thread field is empty or when the structure is Nothing, which isThroughBoltHolesPresent
    ''' treats as having no thread.
    ''' </summary>
    Public Function GetThreadInfo(ByVal oCavityStruc As VESTCavityStructure985.CCavityStructure) As String
        If (oCavityStruc IsNot Nothing) Then Return oCavityStruc.ThreadClass & oCavityStruc.ThreadPitch & oCavityStruc.ThreadSize & oCavityStruc.ThreadCircle & oCavityStruc.ThreadClass1 & oCavityStruc.ThreadPitch1 & oCavityStruc.ThreadSize1 & oCavityStruc.ThreadCircle1
        Return ""
    End Function

    ''' <summary>
    ''' The same concatenation for a Cavity object, which is the overload isThroughBoltHolesPresent
    ''' uses.
    ''' </summary>
    Public Function GetThreadInfo(ByVal oMcavity As Cavity) As String
        If (oMcavity IsNot Nothing) Then Return oMcavity.ThreadClass1 & oMcavity.ThreadPitch1 & oMcavity.ThreadSize1 & oMcavity.ThreadCircle1 & oMcavity.ThreadClass2 & oMcavity.ThreadPitch2 & oMcavity.ThreadSize2 & oMcavity.ThreadCircle2
        Return ""
    End Function
    ''' <summary>
    ''' Two structures match when they have the same NumberOfSteps and equal diameter, depth and
    ''' angle for circles 0 through NumberOfSteps inclusive. Example: with 2 steps, circles 0, 1 and
    ''' 2 are compared. The first difference returns False.
    ''' </summary>
    Public Function IsSameCavity(ByVal CavityStructure1 As VESTCavityStructure985.CCavityStructure, ByVal CavityStructure2 As VESTCavityStructure985.CCavityStructure) As Boolean
        Dim i As Short
        If CavityStructure1.NumberOfSteps = CavityStructure2.NumberOfSteps Then
            For i = 0 To CavityStructure1.NumberOfSteps
                If CavityStructure1.GetCircleDia(i) <> CavityStructure2.GetCircleDia(i) Then Return False
                If CavityStructure1.GetCircleDepth(i) <> CavityStructure2.GetCircleDepth(i) Then Return False
                If CavityStructure1.GetCircleAngle(i) <> CavityStructure2.GetCircleAngle(i) Then Return False
            Next
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns True when any non-Nothing cavity is of type "BH" (in any letter case) and has no
    ''' thread information, meaning it is a plain through hole. A Nothing array, or any exception
    ''' while checking, gives False.
    ''' </summary>
    Public Function isThroughBoltHolesPresent(ByVal SelectedCavityColl() As VelviNex.Cavity) As Boolean
        Try
            If SelectedCavityColl IsNot Nothing Then
                Return SelectedCavityColl.Any(Function(cav) cav IsNot Nothing AndAlso cav.CavityType.Equals("BH", StringComparison.OrdinalIgnoreCase) AndAlso String.IsNullOrEmpty(GetThreadInfo(cav)))
            End If
        Catch ex As Exception

        End Try

        Return False
    End Function

    ''' <summary>
    ''' Freezes the document for bulk edits by locking it, hiding the feature tree and stopping
    ''' graphics updates. SetAddToDB(True) and SetDisplayWhenAdded(False) make new sketch entities
    ''' go straight to the database without being drawn. Errors are swallowed, so a failure partway
    ''' leaves the remaining settings untouched.
    ''' </summary>
    Public Sub DisableGraphics(ByVal partDoc As ModelDoc2)

        Try
            partDoc.Lock()
            partDoc.ActiveView.SuppressWaitCursorDuringRedraw = False
            partDoc.FeatureManager.EnableFeatureTree = False
            partDoc.FeatureManager.EnableFeatureTreeWindow = False
            partDoc.ActiveView.EnableGraphicsUpdate = False
            partDoc.SetAddToDB(True)
            partDoc.SetDisplayWhenAdded(False)

        Catch ex As Exception


        End Try

    End Sub

    ''' <summary>
    ''' Reverses DisableGraphics and must follow it, or the document stays locked and the tree
    ''' hidden. It sets fixed values rather than restoring the earlier state, so
    ''' SuppressWaitCursorDuringRedraw ends True whatever it was before. Errors are swallowed, as in
    ''' DisableGraphics.
    ''' </summary>
    Public Sub EnableGraphics(ByVal partDoc As ModelDoc2)

        Try
            partDoc.UnLock()
            partDoc.SetDisplayWhenAdded(True)
            partDoc.SetAddToDB(False)
            partDoc.FeatureManager.EnableFeatureTree = True
            partDoc.FeatureManager.EnableFeatureTreeWindow = True
            partDoc.ActiveView.EnableGraphicsUpdate = True
            partDoc.ActiveView.SuppressWaitCursorDuringRedraw = True

        Catch ex As Exception

        End Try
    End Sub
End Module
