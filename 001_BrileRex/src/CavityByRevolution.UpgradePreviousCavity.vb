' Rebuilds a stored cavity on a given face and point. In virtual design mode it goes through a
' VirtualFootprint; otherwise it creates real part features through the class's
' CreateCavityFromStructureData family. Both functions first set the shared fields
' strComponentFootprintID and Attname, which the builders read. They then run
' changePortInformation on each port structure before the main structure. UpgradePrvCavity wraps
' the work in suspended feature-tree and graphics updates. UpgradePrvCavityForConvert adds builder
' selection by CavityVersion, cleanup of failed features, repeated center-point shifts for
' features in error, tracking of failed BH cavities, envelope creation and constraining of DH
' child footprints.
Imports System.Runtime.InteropServices
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.swcommands
Imports VESTCavityStructure985
Imports VESTReadCavityData985.Extensions
Imports VESTDRC985
Imports IxmeMex
Imports VESTAssyEnvelope985
Imports VESTReadCavityData985.EnumAndConst
Imports System.Runtime.InteropServices.Marshal
Imports Microsoft.VisualBasic.FileIO
Partial Public Class CavityByRevolution

    ''' <summary>
    ''' Returns True unless the non-virtual path's CreateCavityFromStructureData returns False. The
    ''' virtual path has no failure result.
    ''' </summary>
    Public Function UpgradePrvCavity(ByRef oCaviyCompID As String, _
                                     ByRef oface As Face2, _
                                     ByRef oPoint As MathPoint, _
                                     ByRef oCavityStruct As CCavityStructure, _
                                     Optional ByRef oCavityStructColl As CCavityStructs = Nothing, _
                                     Optional ByRef oParentCavCPoint As MathPoint = Nothing, _
                                     Optional ByRef FPRotation As Double = Nothing, _
                                     Optional ByVal IsVirtualDesignMode As Boolean = False) As Boolean

        UpgradePrvCavity = True

        ' The ID goes into class fields so the builders called below can read it. Attname is the
        ' ID with "ATT" appended, so "C12" gives "C12ATT".
        strComponentFootprintID = oCaviyCompID
        Attname = strComponentFootprintID & "ATT"

        ' Feature-tree, graphics and add-to-database settings are suspended for the whole build.
        ' Both exit paths below must put them back, or the model view stays frozen after the call.
        oModelView.SuppressWaitCursorDuringRedraw = False
        partDoc.SetAddToDB(True)
        partDoc.SetDisplayWhenAdded(False)
        swfeatmngr.EnableFeatureTree = False
        swfeatmngr.EnableFeatureTreeWindow = False
        oModelView.EnableGraphicsUpdate = False

        If IsVirtualDesignMode Then

            Dim ocavstructPrvFeature As CCavityStructure()

            'need to reset port information here
            If Not oCavityStructColl Is Nothing And oCavityStruct.IsFootPrint = True Then
                Dim oPortCavityStruct As CCavityStructure

                ' The collection is 1-based and the array is 0-based, so item 1 goes to slot 0.
                ' Each port gets the main cavity's CavityID as FootPrintID before
                ' changePortInformation runs on it. If the collection is Nothing or the main
                ' structure is not a footprint, the array stays Nothing and is passed that way to
                ' VirtualFootprint.
                For counter As Integer = 1 To oCavityStructColl.Count
                    oPortCavityStruct = New CCavityStructure
                    oPortCavityStruct = oCavityStructColl.Item(counter)
                    ReDim Preserve ocavstructPrvFeature(counter - 1)
                    oPortCavityStruct.FootPrintID = oCavityStruct.CavityID
                    changePortInformation(oPortCavityStruct)
                    ocavstructPrvFeature(counter - 1) = oPortCavityStruct
                Next
            End If
            ' The main structure is processed after its ports, whether or not any ports were
            ' handled.
            changePortInformation(oCavityStruct)

            ' Here FootPrintID is overwritten even for non-footprint cavities; the convert variant
            ' only does it when IsFootPrint is True.
            oCavityStruct.FootPrintID = oCavityStruct.CavityID
            oCavityStruct.ComponentID = strComponentFootprintID

            ' The port array built above travels with the main structure, so the virtual footprint
            ' is created together with its ports.
            Dim oVirtualFootPrint As VESTVirtualFeature985.VirtualFootprint = New VESTVirtualFeature985.VirtualFootprint(swApp, partDoc, LengthUnit, oCavityStruct, ocavstructPrvFeature)

            If Not oVirtualFootPrint Is Nothing Then
                oVirtualFootPrint.ComponetID = strComponentFootprintID

                ' The rotation passed here is the class field FootPrintRotation, not the
                ' FPRotation argument.
                oVirtualFootPrint.InsertCavity(oface, oPoint, FootPrintRotation, True, True)
            End If
            oVirtualFootPrint = Nothing

        Else

            ' Axis planes are created before any feature is built from the structure data.
            CreateAxisPlanes()

            ' The call passes True, no port-name array and an empty feature ID. On failure the
            ' function returns False right away.
            If CreateCavityFromStructureData(oface, oPoint, oCavityStruct, strComponentFootprintID, Attname, oCavityStructColl, True, Nothing, "", False) = False Then
                UpgradePrvCavity = False
                ' The failure exit restores the same settings as the normal exit, so the document
                ' is left editable either way.
                swfeatmngr.EnableFeatureTree = True
                swfeatmngr.EnableFeatureTreeWindow = True
                oModelView.EnableGraphicsUpdate = True
                partDoc.SetDisplayWhenAdded(True)
                partDoc.SetAddToDB(False)
                oModelView.SuppressWaitCursorDuringRedraw = True
                Exit Function
            End If
        End If

        ' This restores what was suspended at the start, reaching here after either mode succeeds.
        partDoc.SetDisplayWhenAdded(True)
        partDoc.SetAddToDB(False)
        swfeatmngr.EnableFeatureTree = True
        swfeatmngr.EnableFeatureTreeWindow = True
        oModelView.EnableGraphicsUpdate = True

        oModelView.SuppressWaitCursorDuringRedraw = True

    End Function

    ''' <summary>
    ''' Conversion variant that leaves feature-tree and graphics settings untouched. In the
    ''' non-virtual path it returns False only when cavity creation fails. The DH block at the end
    ''' applies to both modes. Every return resets SkipColoringOnInsert and IsCallFromConvert.
    ''' </summary>
    Public Function UpgradePrvCavityForConvert(ByRef oCaviyCompID As String, _
                                 ByRef oface As Face2, _
                                 ByRef oPoint As MathPoint, _
                                 ByRef oCavityStruct As CCavityStructure, _
                                 Optional ByRef oCavityStructColl As CCavityStructs = Nothing, _
                                 Optional ByRef oParentCavCPoint As MathPoint = Nothing, _
                                 Optional ByRef FPRotation As Double = Nothing, _
                                 Optional ByVal IsVirtualDesignMode As Boolean = False, _
                                 Optional ByVal SuppressCavityFailureMsg As Boolean = False) As Boolean

        UpgradePrvCavityForConvert = True

        strComponentFootprintID = oCaviyCompID
        Attname = strComponentFootprintID & "ATT"

        If IsVirtualDesignMode Then

            Dim ocavstructPrvFeature As CCavityStructure()

            'need to reset port information here
            If Not oCavityStructColl Is Nothing And oCavityStruct.IsFootPrint = True Then
                Dim oPortCavityStruct As CCavityStructure

                For counter As Integer = 1 To oCavityStructColl.Count
                    oPortCavityStruct = New CCavityStructure
                    oPortCavityStruct = oCavityStructColl.Item(counter)
                    ReDim Preserve ocavstructPrvFeature(counter - 1)
                    oPortCavityStruct.FootPrintID = oCavityStruct.CavityID
                    changePortInformation(oPortCavityStruct)
                    ocavstructPrvFeature(counter - 1) = oPortCavityStruct
                Next
            End If
            changePortInformation(oCavityStruct)

            ' Only footprints take their own CavityID as FootPrintID; the ports were given it in
            ' the loop above.
            If oCavityStruct.IsFootPrint Then
                oCavityStruct.FootPrintID = oCavityStruct.CavityID
            End If
            oCavityStruct.ComponentID = strComponentFootprintID

            Dim oVirtualFootPrint As VESTVirtualFeature985.VirtualFootprint = New VESTVirtualFeature985.VirtualFootprint(swApp, partDoc, LengthUnit, oCavityStruct, ocavstructPrvFeature)

            If Not oVirtualFootPrint Is Nothing Then
                oVirtualFootPrint.ComponetID = strComponentFootprintID

                ' Unlike UpgradePrvCavity, this uses the FPRotation argument and passes False as
                ' the last flag.
                oVirtualFootPrint.InsertCavity(oface, oPoint, FPRotation, True, False)
            End If
            oVirtualFootPrint = Nothing

            ' A footprint feature is named ID-PortApplicationName, so "C12" with "P1" looks up
            ' "C12-P1". Other cavities use the bare ID. A lookup exception leaves swfeat as
            ' Nothing.
            Dim swfeat As Object
            Try
                If oCavityStruct.IsFootPrint Then
                    swfeat = partDoc.FeatureByName(strComponentFootprintID & "-" & oCavityStruct.PortApplicationName)
                Else
                    swfeat = partDoc.FeatureByName(strComponentFootprintID)
                End If
            Catch ex As Exception

            End Try

            ' An envelope is built only when the feature exists and Free9 is neither Nothing nor
            ' empty.
            If Not swfeat Is Nothing Then
                If Not oCavityStruct.Free9 Is Nothing Then
                    If oCavityStruct.Free9 <> String.Empty Then
                        Dim oCreateEnvelope As New CreateEnvelope(swApp, partDoc, LengthUnit)
                        oCreateEnvelope.CreateEnvelope(swfeat, oCavityStruct.Free9, False, True)
                        oCreateEnvelope = Nothing
                    End If
                End If
            End If

        Else
            ' This flag stays True for the whole feature build and is reset to False on every exit
            ' below.
            IsCallFromConvert = True
            CreateAxisPlanes()

            Dim strPortArray As String()

            If Not oCavityStructColl Is Nothing And oCavityStruct.IsFootPrint = True Then

                Dim oPortCavityStruct As CCavityStructure
                ' Each port gets the footprint's CavityID and then changePortInformation. Its
                ' feature name is read afterwards, so it reflects any ComponentID change made by
                ' that call. The name array grows one slot per port and stays Nothing when no
                ' ports are processed.
                For counter As Integer = 1 To oCavityStructColl.Count
                    oPortCavityStruct = New CCavityStructure
                    oPortCavityStruct = oCavityStructColl.Item(counter)
                    ReDim Preserve strPortArray(counter - 1)

                    oPortCavityStruct.FootPrintID = oCavityStruct.CavityID

                    changePortInformation(oPortCavityStruct)

                    strPortArray(counter - 1) = oPortCavityStruct.ComponentID & "-" & oPortCavityStruct.PortApplicationName
                Next
            End If

            ' If Cavity with angle beta or footprint cavity with ports is failed to convert then
            '                      ports will be reordered for all cavity having angle beta or footprint with ports

            SkipColoringOnInsert = False
            ' The rotation is stored as text, so 90.0 becomes "90".
            oCavityStruct.FPEnvelopeAngle = CStr(FPRotation)
            Dim CavFeatureID As String = ""
            Dim CreateCavitySuccess As Boolean = False
            ' This becomes True if the main structure or any item in the collection has AngleBeta
            ' above 0. The port scan stops at the first match.
            Dim bFootPrintWithPort As Boolean = False
            'Check for Footprint with ports
            If oCavityStruct.AngleBeta > 0 Then
                bFootPrintWithPort = True
            End If
            If bFootPrintWithPort = False Then
                If Not oCavityStructColl Is Nothing Then
                    ' The count is narrowed to Int16, so a collection above 32767 items would
                    ' overflow here.
                    Dim TotalPortcount As Int16 = CInt(oCavityStructColl.Count)
                    Dim CBIndx As Int16
                    For CBIndx = 1 To TotalPortcount
                        If oCavityStructColl.Item(CBIndx).AngleBeta > 0 Then
                            bFootPrintWithPort = True
                            Exit For
                        End If
                    Next
                End If
            End If
            ' Above "5.0", a non-footprint with a positive angle uses
            ' CreateCavityFromStructureData, and everything else uses the Hole variant. Above
            ' "2.0" and up to "5.0", CreateCavityFromStructureData is used. For any other version
            ' nothing is built, CreateCavitySuccess stays False and the failure path runs.
            If CavityVersion > "5.0" Then
                If bFootPrintWithPort = True And oCavityStruct.IsFootPrint = False Then
                    CreateCavitySuccess = CreateCavityFromStructureData(oface, oPoint, oCavityStruct, strComponentFootprintID, Attname, oCavityStructColl, False, strPortArray, CavFeatureID, SuppressCavityFailureMsg)
                Else
                    CreateCavitySuccess = CreateCavityFromStructureDataHole(oface, oPoint, oCavityStruct, strComponentFootprintID, Attname, oCavityStructColl, False, strPortArray, CavFeatureID, SuppressCavityFailureMsg, False)
                End If
            ElseIf CavityVersion > "2.0" Then
                CreateCavitySuccess = CreateCavityFromStructureData(oface, oPoint, oCavityStruct, strComponentFootprintID, Attname, oCavityStructColl, False, strPortArray, CavFeatureID, SuppressCavityFailureMsg)
            End If

            ' On failure the model is rebuilt and the feature named by CavFeatureID is deleted
            ' along with absorbed and child features. If no feature has that name, nothing is
            ' deleted. The function still returns False after resetting both flags.
            If CreateCavitySuccess = False Then
                partDoc.EditRebuild3()
                Dim oFailedFeat As Feature = partDoc.FeatureByName(CavFeatureID)
                If oFailedFeat Is Nothing Then
                Else
                    oFailedFeat.Select2(False, 0)
                    partDoc.Extension.DeleteSelection2(swDeleteSelectionOptions_e.swDelete_Absorbed Or swDeleteSelectionOptions_e.swDelete_Children)
                End If
                SkipColoringOnInsert = False
                IsCallFromConvert = False
                UpgradePrvCavityForConvert = False
                Exit Function
            End If

            'Check for Cavity with Empty features and if empty features are present then call Shift_Cav_Center_Point and
            'color the cavity with x face color

            Dim oCavFeat As Object
            Dim oCavFeature As Feature
            Dim IsCavityWithEmptyFeatures As Boolean
            Try
                oCavFeat = partDoc.FeatureByName(strComponentFootprintID & "-" & oCavityStruct.PortApplicationName)
            Catch ex As Exception

            End Try
            ' The flag starts True and receives GetErrorCode2's warning output. A non-zero code
            ' with the flag False means an error rather than a warning. Only that case triggers a
            ' shift and recolor.
            IsCavityWithEmptyFeatures = True
            ' This is the first of four escalating attempts, each running only if the feature
            ' still reports an error. The attempts are the on-convert shift, a shift with
            ' multiplier 10, one with 100, and finally a return to the original position.
            If oCavFeat IsNot Nothing AndAlso oCavFeat.GetErrorCode2(IsCavityWithEmptyFeatures) <> 0 Then
                If IsCavityWithEmptyFeatures = False Then
                    Dim oVESTLayoutVar As VESTReadCavityData985.Extensions.classes.LayoutVariables = New VESTReadCavityData985.Extensions.classes.LayoutVariables(swApp, partDoc)
                    oVESTLayoutVar.ShiftCavityCenterPointToResolveFeatureErrorOnConvert(oCavFeat, LengthUnit)
                    oVESTLayoutVar = Nothing

                    Dim oCavColor As VESTColorCavity985.Coloring = New VESTColorCavity985.Coloring(swApp, partDoc, LengthUnit)
                    oCavColor.ColorCavityWithCavityObject(oCavFeat, "", Nothing, Nothing, True)
                    oCavColor = Nothing
                End If
            End If
            ' The feature is fetched again by name because the shift may have rebuilt it, so its
            ' error state must be read fresh.
            Try
                oCavFeat = partDoc.FeatureByName(strComponentFootprintID & "-" & oCavityStruct.PortApplicationName)
                oCavFeature = partDoc.FeatureByName(strComponentFootprintID & "-" & oCavityStruct.PortApplicationName)
            Catch ex As Exception

            End Try

            If oCavFeat IsNot Nothing AndAlso oCavFeat.GetErrorCode2(IsCavityWithEmptyFeatures) <> 0 Then
                If IsCavityWithEmptyFeatures = False Then
                    Dim oVESTLayoutVar As VESTReadCavityData985.Extensions.classes.LayoutVariables = New VESTReadCavityData985.Extensions.classes.LayoutVariables(swApp, partDoc)
                    oVESTLayoutVar.ShiftCavityCenterPointToResolveFeatureErrorByMultipler(oCavFeat, LengthUnit, 10)
                    oVESTLayoutVar = Nothing

                    Dim oCavColor As VESTColorCavity985.Coloring = New VESTColorCavity985.Coloring(swApp, partDoc, LengthUnit)
                    oCavColor.ColorCavityWithCavityObject(oCavFeat, "", Nothing, Nothing, True)
                    oCavColor = Nothing
                End If
            End If

            Try
                oCavFeat = partDoc.FeatureByName(strComponentFootprintID & "-" & oCavityStruct.PortApplicationName)
                oCavFeature = partDoc.FeatureByName(strComponentFootprintID & "-" & oCavityStruct.PortApplicationName)
            Catch ex As Exception

            End Try

            If oCavFeat IsNot Nothing AndAlso oCavFeat.GetErrorCode2(IsCavityWithEmptyFeatures) <> 0 Then
                If IsCavityWithEmptyFeatures = False Then
                    Dim oVESTLayoutVar As VESTReadCavityData985.Extensions.classes.LayoutVariables = New VESTReadCavityData985.Extensions.classes.LayoutVariables(swApp, partDoc)
                    oVESTLayoutVar.ShiftCavityCenterPointToResolveFeatureErrorByMultipler(oCavFeat, LengthUnit, 100)
                    oVESTLayoutVar = Nothing

                    Dim oCavColor As VESTColorCavity985.Coloring = New VESTColorCavity985.Coloring(swApp, partDoc, LengthUnit)
                    oCavColor.ColorCavityWithCavityObject(oCavFeat, "", Nothing, Nothing, True)
                    oCavColor = Nothing
                End If
            End If

            ' This last check reuses the feature fetched just before the multiplier-100 attempt,
            ' without fetching it again.
            If oCavFeat IsNot Nothing AndAlso oCavFeat.GetErrorCode2(IsCavityWithEmptyFeatures) <> 0 Then
                If IsCavityWithEmptyFeatures = False Then
                    Dim oVESTLayoutVar As VESTReadCavityData985.Extensions.classes.LayoutVariables = New VESTReadCavityData985.Extensions.classes.LayoutVariables(swApp, partDoc)
                    oVESTLayoutVar.ShiftCavityCenterPointToResolveFeatureErrorToOriginalPosition(oCavFeat, LengthUnit, 111)
                    oVESTLayoutVar = Nothing

                    Dim oCavColor As VESTColorCavity985.Coloring = New VESTColorCavity985.Coloring(swApp, partDoc, LengthUnit)
                    oCavColor.ColorCavityWithCavityObject(oCavFeat, "", Nothing, Nothing, True)
                    oCavColor = Nothing
                End If
            End If

            'Checking for Bh error after creating cavity, if error occurs during bh cavity creation then storing it 
            'in _listOfBHsFailedOnConvert list
            Dim checkBH As Boolean = True
            Try
                If oCavityStruct.CavityType.ToUpperInvariant = "BH".ToUpperInvariant Then
                    Dim oBHFeat As Feature = partDoc.FeatureByName(strComponentFootprintID & "-" & oCavityStruct.PortApplicationName)
                    If oBHFeat.GetErrorCode2(checkBH) <> 0 Then
                        If checkBH = False Then
                            If _listOfBHsFailedOnConvert Is Nothing Then
                                _listOfBHsFailedOnConvert = New List(Of String)
                                _listOfBHsFailedOnConvert.Add(strComponentFootprintID & "-" & oCavityStruct.PortApplicationName)
                            Else
                                If _listOfBHsFailedOnConvert.Contains(strComponentFootprintID & "-" & oCavityStruct.PortApplicationName) = False Then
                                    _listOfBHsFailedOnConvert.Add(strComponentFootprintID & "-" & oCavityStruct.PortApplicationName)
                                End If
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception

            End Try
            Try
                Dim oBHFeat As Feature = Nothing
                ' checkBH is reset to True for each item so one port's result does not carry into
                ' the next. A missing feature counts as not failed. If the collection is Nothing,
                ' the loop throws and the catch skips the whole scan.
                For Each oCavStruct As CCavityStructure In oCavityStructColl
                    If oCavStruct.CavityType.ToUpperInvariant = "BH".ToUpperInvariant Then
                        checkBH = True
                        oBHFeat = partDoc.FeatureByName(strComponentFootprintID & "-" & oCavStruct.PortApplicationName)
                        Dim isFailed As Boolean = (If(oBHFeat Is Nothing, False, oBHFeat.GetErrorCode2(checkBH) <> 0))
                        If isFailed Then
                            If checkBH = False Then
                                If _listOfBHsFailedOnConvert Is Nothing Then
                                    _listOfBHsFailedOnConvert = New List(Of String)
                                    _listOfBHsFailedOnConvert.Add(strComponentFootprintID & "-" & oCavStruct.PortApplicationName)
                                Else
                                    If _listOfBHsFailedOnConvert.Contains(strComponentFootprintID & "-" & oCavStruct.PortApplicationName) = False Then
                                        _listOfBHsFailedOnConvert.Add(strComponentFootprintID & "-" & oCavStruct.PortApplicationName)
                                    End If
                                End If
                            End If
                        End If
                    End If
                    oCavStruct = Nothing
                    oBHFeat = Nothing
                Next

            Catch ex As Exception

            End Try
            ' ComponentID is set back to the footprint ID before the envelope is created from
            ' Free9.
            oCavityStruct.ComponentID = strComponentFootprintID
            If Not oCavFeat Is Nothing Then
                If Not oCavityStruct.Free9 Is Nothing Then
                    If oCavityStruct.Free9 <> String.Empty Then
                        Dim oCreateEnvelope As New CreateEnvelope(swApp, partDoc, LengthUnit)
                        ' The two trailing flags are the reverse of those used in the virtual
                        ' path.
                        oCreateEnvelope.CreateEnvelope(oCavFeat, oCavityStruct.Free9, True, False)
                        oCreateEnvelope = Nothing
                    End If
                End If
            End If

            If oCavFeat Is Nothing Then
                oCavFeat = partDoc.FeatureByName(strComponentFootprintID & "-" & oCavityStruct.PortApplicationName)
                oCavFeature = partDoc.FeatureByName(strComponentFootprintID & "-" & oCavityStruct.PortApplicationName)
            End If

            oCavFeat = Nothing
        End If

        ' This runs for both modes. When Free1 is set on a DH cavity, it holds the ID of the
        ' cavity this footprint belongs to.
        If oCavityStruct.CavityType.ToUpperInvariant = "DH".ToUpperInvariant And oCavityStruct.Free1 <> "" Then

            'This is Child Footprint of Conformal FP, reference of which is stored in Free1
            Dim oCavDatalocal As classes.CavityData = Nothing

            ' The referenced cavity's data replaces the shared ID and selectedCavityData, so
            ' ConstrainCavity works against it. If the data is not found, the function returns
            ' True without constraining.
            GetCavityDataByID(oCavityStruct.Free1, swApp, oCavDatalocal)

            If Not oCavDatalocal Is Nothing Then
                strComponentFootprintID = oCavDatalocal.ComponentID
                selectedCavityData = oCavDatalocal
            Else
                UpgradePrvCavityForConvert = True
                SkipColoringOnInsert = False
                IsCallFromConvert = False
                Exit Function
            End If

            ' The constrained feature name uses the trimmed ComponentID, so " C12 " with "P1"
            ' gives "C12-P1".
            ConstrainCavity(Trim(oCavityStruct.ComponentID) & "-" & oCavityStruct.PortApplicationName)

            ' The rebuild applies the new constraint before the function returns.
            partDoc.EditRebuild3()
        End If
        ' Every path reaching this line returns True, including virtual mode and non-DH cavities.
        UpgradePrvCavityForConvert = True
        SkipColoringOnInsert = False
        IsCallFromConvert = False

    End Function

End Class
