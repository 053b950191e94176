' Inserts a cavity into the active SolidWorks part, then adds the undercuts and O-ring grooves
' that the cavity library marks as required for it. InsertCavityNew first applies the pending
' depth, diameter and net-name overrides to the cavity structure. It then freezes the feature tree
' and graphics inside one undo record and builds the cavity through CreateCavityFromStructureData.
' After that it may rotate a footprint, calls the O-ring and undercut routines while the document
' is still locked, and finally restores the display state. Each add-on routine opens a
' cavity-library and an add-on-library connection, walks either the footprint's member cavities or
' a single named feature, and hands each matching cavity to a per-cavity check that looks up
' library codes and draws the listed features. Class state such as partDoc, oModelView,
' featureColl, parentFeature, strComponentFootprintID and the New* override fields is shared
' across these methods.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.swcommands
Imports Microsoft.VisualBasic
Imports VESTReadCavityData985
Imports VESTReadCavityData985.Extensions.classes
Imports VESTCavityStructure985
Imports IxmeMex
Imports VESTEmbossText985
Imports VESTColorCavity985
Imports System.Threading
Imports Microsoft.Win32
Imports VelviNex
Imports VESTORingGroove985
Imports FenleVio
Imports System.Math


Partial Public Class CavityByRevolution
    'config variables
    Public Function InsertCavityNew(ByVal oCavityStruct As CCavityStructure, ByVal oFootPrintStructure As CCavityStructs, ByVal strCavityName As String, Optional ByVal dAngleBeta As Double = 0, Optional ByVal dAngleAlpha As Double = 0) As Boolean
        ' Any failing call is skipped and execution continues. The function returns False by
        ' default and becomes True only when it reaches the end of the success branch.
        On Error Resume Next
        Dim ii As Integer, bRetVal As Boolean
        Dim oFace As SolidWorks.Interop.sldworks.Face2
        Dim oPoint As SolidWorks.Interop.sldworks.MathPoint
        Dim myFeature As Object
        Dim bRet As Boolean
        Dim swFeatMgr As SolidWorks.Interop.sldworks.FeatureManager
        Dim errCode As Object
        ' Clears the per-port name and net-name fields held by the class, so that values from an
        ' earlier insertion do not carry into this one.
        strP1Name = ""
        strP1NetName = ""
        strP2Name = ""
        strP2NetName = ""
        strP3Name = ""
        strP3NetName = ""
        strP4Name = ""
        strP4NetName = ""
        strP5Name = ""
        strP5Netname = ""
        strP6Name = ""
        strP6NetName = ""


        ' Kept in class fields because later steps read them. For example, the non-footprint
        ' branches of the add-on routines build feature names from strComponentFootprintID.
        strComponentFootprintID = oCavityStruct.ComponentID
        strCavName = strCavityName

        ' A positive NewCavityDepth overrides the geometry. When both Circle1Dia and Circle12Dia
        ' are empty, the override goes to circle 0. Otherwise only circle 12 receives it, and only
        ' if it has a diameter, so a cavity with Circle1Dia set and Circle12Dia empty keeps its
        ' dimensions.
        If NewCavityDepth > 0 Then
            If oCavityStruct.Circle1Dia = "" And oCavityStruct.Circle12Dia = "" Then
                oCavityStruct.Circle0Depth = NewCavityDepth
                oCavityStruct.Circle0Dia = NewCavityDia
            Else

                If oCavityStruct.Circle12Dia <> "" Then
                    oCavityStruct.Circle12Depth = NewCavityDepth
                    oCavityStruct.Circle12Dia = NewCavityDia
                End If
            End If

        End If

        ' DH and PORT cavities take the net-name override on port 1. CV cavities take it on every
        ' port whose diameter evaluates to 0 while its depth does not, so Port2Diameter 0 with
        ' Port2Depth 5 renames port 2. Other cavity types ignore the override.
        If NewCavityNetname <> "" Then
            If oCavityStruct.CavityType.ToUpperInvariant = "DH" Then
                oCavityStruct.Port1NetName = NewCavityNetname
            ElseIf oCavityStruct.CavityType.ToUpperInvariant = "PORT" Then
                oCavityStruct.Port1NetName = NewCavityNetname
            ElseIf oCavityStruct.CavityType.ToUpperInvariant = "CV" Then
                If (MOrificePlug.evaluateCircleDia(oCavityStruct.Port1Diameter) = 0 And MOrificePlug.evaluateCircleDia(oCavityStruct.Port1Depth) <> 0) Then
                    oCavityStruct.Port1NetName = NewCavityNetname
                End If
                If (MOrificePlug.evaluateCircleDia(oCavityStruct.Port2Diameter) = 0 And MOrificePlug.evaluateCircleDia(oCavityStruct.Port2Depth) <> 0) Then
                    oCavityStruct.Port2NetName = NewCavityNetname
                End If
                If (MOrificePlug.evaluateCircleDia(oCavityStruct.Port3Diameter) = 0 And MOrificePlug.evaluateCircleDia(oCavityStruct.Port3Depth) <> 0) Then
                    oCavityStruct.Port3NetName = NewCavityNetname
                End If
                If (MOrificePlug.evaluateCircleDia(oCavityStruct.Port4Diameter) = 0 And MOrificePlug.evaluateCircleDia(oCavityStruct.Port4Depth) <> 0) Then
                    oCavityStruct.Port4NetName = NewCavityNetname
                End If
                If (MOrificePlug.evaluateCircleDia(oCavityStruct.Port5Diameter) = 0 And MOrificePlug.evaluateCircleDia(oCavityStruct.Port5Depth) <> 0) Then
                    oCavityStruct.Port5NetName = NewCavityNetname
                End If
                If (MOrificePlug.evaluateCircleDia(oCavityStruct.Port6Diameter) = 0 And MOrificePlug.evaluateCircleDia(oCavityStruct.Port6Depth) <> 0) Then
                    oCavityStruct.Port6NetName = NewCavityNetname
                End If
            End If
        End If

        ' Stamps each footprint member with the parent's CavityName. The loop is 1-based, and an
        ' empty collection skips it.
        For ii = 1 To oFootPrintStructure.Count
            oFootPrintStructure(ii).CavityName = oCavityStruct.CavityName
        Next

        ' Face and point come from class fields set before this call. Without a face the function
        ' returns False silently; without a point the user is told and it returns False.
        oFace = oFaceToInsert
        oPoint = oPointToInsert

        If oFace Is Nothing Then
            Exit Function
        End If

        Application.DoEvents()

        If oPoint Is Nothing Then
            MsgBox(resManager.GetString("NoPointSelected"), vbCritical, "MDTools")
            Exit Function
        End If

        ' Locks the document and turns off tree updates, graphics updates and display-when-added,
        ' so that the many features created next are added without redraws. Every setting is
        ' restored on both the failure and the success branch, and the undo recording groups all
        ' the work into one undo step.
        partDoc.Lock()

        swFeatMgr = partDoc.FeatureManager()

        partDoc.Extension.StartRecordingUndoObject()
        oModelView.SuppressWaitCursorDuringRedraw = False
        partDoc.SetAddToDB(True)
        partDoc.SetDisplayWhenAdded(False)
        swFeatMgr.EnableFeatureTree = False
        swFeatMgr.EnableFeatureTreeWindow = False
        oModelView.EnableGraphicsUpdate = False

        ' differUpdate holds off browser refreshes until insertion ends. Both exit paths clear it
        ' and then call UpdateBrowser.
        If objMDToolsBrowser IsNot Nothing Then
            objMDToolsBrowser.differUpdate = True
        End If

        Application.DoEvents()

        CreateAxisPlanes()
        Application.DoEvents()
        ' The attribute name and the feature name looked up later share one pattern. Footprint ID
        ' F12 with application CV gives attribute AttF12-CV and feature F12-CV.
        Attname = "Att" & strComponentFootprintID & "-" & oCavityStruct.PortApplicationName
        Application.DoEvents()
        bRet = CreateCavityFromStructureData(oFace, oPoint, oCavityStruct, strComponentFootprintID, Attname, oFootPrintStructure, False, Nothing, "", False)
        ' On failure the settings are restored and the undo record is closed before returning
        ' False.
        If bRet = False Then
            swFeatMgr.EnableFeatureTree = True
            swFeatMgr.EnableFeatureTreeWindow = True
            oModelView.EnableGraphicsUpdate = True
            partDoc.SetDisplayWhenAdded(True)
            partDoc.SetAddToDB(False)
            oModelView.SuppressWaitCursorDuringRedraw = True
            partDoc.Extension.FinishRecordingUndoObject(resManager.GetString("InsertCavity"))
            partDoc.UnLock()
            If objMDToolsBrowser IsNot Nothing Then
                objMDToolsBrowser.differUpdate = False
            End If
            If objMDToolsBrowser IsNot Nothing Then
                objMDToolsBrowser.UpdateBrowser()
            End If
            Exit Function
        Else
            ' FeatureByName is called late-bound through CObj and finds the feature just created,
            ' using the name pattern built for Attname.
            myFeature = CObj(partDoc).FeatureByName(strComponentFootprintID & "-" & oCavityStruct.PortApplicationName)
            oCavityStruct.ComponentID = strComponentFootprintID


            If oCavityStruct.IsFootPrint = True Then
                If Not myFeature Is Nothing Then
                    ' Rotation is applied only for footprints whose feature was found and whose
                    ' FootPrintRotation is non-zero. The rebuild makes later steps see the rotated
                    ' geometry.
                    If FootPrintRotation <> 0 Then
                        EnumAndConst.RotateFootprintByAngle(swApp, partDoc, myFeature, FootPrintRotation)
                        partDoc.EditRebuild3()
                    End If
                End If
            End If

            Application.DoEvents()

            ' O-ring grooves are added first, then undercuts. Both run while the document is still
            ' locked and recording undo, so their features join the same undo step.
            InsertMandatoryORingIfExistForCavity(oCavityStruct, oFootPrintStructure)
            InsertMandatoryUnderCutIfExistForCavity(oCavityStruct, oFootPrintStructure)

            partDoc.UnLock()
            partDoc.SetDisplayWhenAdded(True)
            partDoc.SetAddToDB(False)
            swFeatMgr.EnableFeatureTree = True
            swFeatMgr.EnableFeatureTreeWindow = True
            oModelView.EnableGraphicsUpdate = True
            ' Rebuilt after graphics updates are re-enabled, so the finished cavity and its
            ' add-ons are regenerated and shown.
            partDoc.EditRebuild3()
            oModelView.SuppressWaitCursorDuringRedraw = True

            partDoc.Extension.FinishRecordingUndoObject(resManager.GetString("InsertCavity"))
            swFeatMgr = Nothing
            oFace = Nothing
            oPoint = Nothing
            ' GetErrorCode2 returns the feature's error code and fills the flag by reference. Only
            ' when there is an error and the flag comes back False is the center point shifted to
            ' clear the error and the cavity recolored.
            Dim bValidFaceInLegacyMode As Boolean = True
            errCode = myFeature.GetErrorCode2(bValidFaceInLegacyMode)
            If errCode <> 0 Then
                If bValidFaceInLegacyMode = False Then
                    Dim oLayOut As New LayoutVariables(swApp, partDoc)
                    oLayOut.ShiftCavityCenterPointToResolveFeatureError(myFeature, LengthUnit)
                    oLayOut = Nothing
                    Dim Coloring As New Coloring(swApp, partDoc, LengthUnit)
                    Coloring.ColorCavityWithCavityObject(myFeature, "", Nothing, Nothing, True)
                    Coloring = Nothing

                End If
            End If
            If objMDToolsBrowser IsNot Nothing Then
                objMDToolsBrowser.differUpdate = False
            End If
            If objMDToolsBrowser IsNot Nothing Then
                objMDToolsBrowser.UpdateBrowser()
            End If
            myFeature = Nothing
            bRetVal = True
            InsertCavityNew = bRetVal
        End If
    End Function
    ''' <summary>
    ''' Adds the library-defined undercuts to CV cavities. For a footprint it walks featureColl and
    ''' processes each CV member, either located by CavityID or paired with features by position. If
    ''' no member's CavityID equals its FootPrintID, the parent structure itself is processed
    ''' against parentFeature. A non-footprint cavity is handled only outside virtual mode, through
    ''' the feature named by footprint ID, hyphen and cavity type. Errors are shown in a message
    ''' box, and both library connections are closed in Finally.
    ''' </summary>
    Public Sub InsertMandatoryUnderCutIfExistForCavity(ByVal oCavityStruct As CCavityStructure, Optional ByVal oCavityStructColl As CCavityStructs = Nothing)
        Dim bUnderCutExist As Boolean = False
        Dim oCavityLibrary As CavityLibrary
        Dim oCavityAddon As CavityAddOns

        Try


            ' Built with Nothing only to read the library path and the database unit for the two
            ' library connections.
            Dim oLayOut As New LayoutVariables(Nothing, Nothing)

            oCavityLibrary = New CavityLibrary(oLayOut.LibraryPath, oLayOut.GetDatabaseUnit(swApp, Nothing, True))
            oCavityAddon = New CavityAddOns(oLayOut.LibraryPath, oLayOut.GetDatabaseUnit(swApp, Nothing, True))

            If oCavityStruct.IsFootPrint = True Then

                ' Revolve-cut cavities are found by their CavityID. When the first feature is a
                ' hole-wizard feature, "BH" entries have no matching feature, so a separate counter
                ' skips over them.
                If featureColl IsNot Nothing Then


                    If featureColl(1).GetTypeName2.ToUpperInvariant() <> "AdvHoleWzd".ToUpperInvariant Then


                        ' Reads oCavityStructColl directly, so footprint callers pass the member
                        ' collection here.
                        For i As Int16 = 1 To oCavityStructColl.Count
                            ' A member whose CavityID equals FootPrintID stands for the footprint
                            ' itself. Setting the flag suppresses the parent fallback after the
                            ' loop.
                            If (oCavityStructColl(i).CavityID = oCavityStructColl(i).FootPrintID) Then
                                bUnderCutExist = True
                            End If
                            If oCavityStructColl(i).CavityType.ToLowerInvariant = "CV".ToLowerInvariant Then
                                CheckAndInsertUnderCutForCavity(oCavityStructColl(i), oLayOut.GetCavityDataWithGUID(swApp, partDoc, oCavityStructColl(i).CavityID).swFeature, oCavityLibrary, oCavityAddon)
                            End If
                        Next

                    Else
                        Try
                            Dim counter As Int16 = 1
                            For i As Int16 = 1 To featureColl.Count
                                ' Skips BH entries so that structures stay paired with features.
                                ' With structures BH, CV, BH, DH and two features, feature 1 pairs
                                ' with structure 2 and feature 2 with structure 4. Stepping past
                                ' the end raises an error, which the empty Catch absorbs, ending
                                ' the pass.
                                Do While oCavityStructColl(counter).CavityType.ToUpperInvariant = "BH".ToUpperInvariant
                                    counter += 1
                                Loop
                                If (oCavityStructColl(counter).CavityID = oCavityStructColl(counter).FootPrintID) Then
                                    bUnderCutExist = True
                                End If
                                If oCavityStructColl(counter).CavityType.ToLowerInvariant = "CV".ToLowerInvariant Then
                                    CheckAndInsertUnderCutForCavity(oCavityStructColl(counter), featureColl(i), oCavityLibrary, oCavityAddon)
                                End If
                                counter += 1
                            Next
                        Catch
                        End Try
                    End If

                End If

                ' Fallback used when no member matched its footprint ID: the parent structure is
                ' processed against parentFeature, but only for CV cavities.
                If bUnderCutExist = False Then
                    If oCavityStruct.CavityType.ToLowerInvariant = "CV".ToLowerInvariant Then
                        CheckAndInsertUnderCutForCavity(oCavityStruct, parentFeature, oCavityLibrary, oCavityAddon)
                    End If
                End If
            Else
                ' In virtual mode no feature lookup or undercut drawing happens for a
                ' non-footprint cavity.
                If LayoutVariables.IsVirtualMode(swApp, partDoc, False) = False Then
                    Dim myFeature As Feature
                    ' Non-footprint features are found by footprint ID, a hyphen and the cavity
                    ' type, for example F12-CV.
                    myFeature = CObj(partDoc).FeatureByName(strComponentFootprintID & "-" & oCavityStruct.CavityType)
                    If Not myFeature Is Nothing Then
                        If oCavityStruct.CavityType.ToLowerInvariant = "CV".ToLowerInvariant Then
                            CheckAndInsertUnderCutForCavity(oCavityStruct, myFeature, oCavityLibrary, oCavityAddon)
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            ' Any error in the walk is reported to the user; Finally still closes the connections.
            MsgBox(ex.Message)
        Finally
            ' Both library connections are opened at the start of the Try block and closed here on
            ' every path where they were opened.
            If oCavityLibrary IsNot Nothing Then
                oCavityLibrary.CloseConn()
            End If
            oCavityLibrary = Nothing
            If oCavityAddon IsNot Nothing Then
                oCavityAddon.CloseConn()
            End If
            oCavityAddon = Nothing


        End Try

    End Sub
    ''' <summary>
    ''' Looks up the cavity's library code, cavity index and footprint index. Only when the
    ''' footprint index is -1 and the add-on library lists undercuts for the cavity does it draw
    ''' each one on oCavity. Errors during drawing are reported in a message box, and the lookup
    ''' failing simply does nothing.
    ''' </summary>
    Public Sub CheckAndInsertUnderCutForCavity(ByVal oCavityStruct As CCavityStructure, ByRef oCavity As Object, ByVal oCavityLibrary As IxmeMex.CavityLibrary, ByVal oCavityAddon As CavityAddOns)
        Dim oLayOut As New LayoutVariables(Nothing, Nothing)
        Dim cavityUnderCutProp As New CavityUnderCutProperty
        Dim PortApplicationName As String = oCavityStruct.PortApplicationName
        If oCavityStruct.IsFootPrint = True Then
            ' For footprint BH cavities the lookup key becomes BH whenever the port application
            ' name differs from the cavity type.
            If oCavityStruct.CavityType.ToUpperInvariant = "BH".ToUpperInvariant Then
                If oCavityStruct.PortApplicationName.ToUpperInvariant <> oCavityStruct.CavityType.ToUpperInvariant Then
                    PortApplicationName = oCavityStruct.CavityType.ToUpperInvariant
                End If
            End If
        End If

        Dim bRet As Boolean
        Dim bFixture As Boolean = True
        Dim oColSketches As Collection

        bRet = FindInformationNeededForThisCavity(oCavityStruct.CavityName, oCavityStruct.LibraryName, PortApplicationName, cavityUnderCutProp, oCavityLibrary)
        If bRet Then
            ' CDbl means the footprint index must be numeric text. Any value other than -1 skips
            ' undercut insertion entirely.
            If CDbl(cavityUnderCutProp.FootprintIndex) = -1 Then
                Try
                    If oCavityAddon.IsUnderCutExistForCavity(cavityUnderCutProp.LibraryCode, CInt(cavityUnderCutProp.CavityIndex), True) = True Then
                        Dim arrIndex() As String
                        ' arrIndex is filled by reference. It stays Nothing when the library
                        ' returns no indices, and the loop is then skipped.
                        oCavityAddon.GetCavityUnderCutIndices(arrIndex, cavityUnderCutProp.LibraryCode, CInt(cavityUnderCutProp.CavityIndex), True)
                        If Not arrIndex Is Nothing Then
                            For i As Short = 0 To arrIndex.Length - 1
                                cavityUnderCutProp.UnderCutIndex = arrIndex(i)

                                Dim udcProp As New UnderCutProperty
                                udcProp = oCavityAddon.GetUnderCutInfo(cavityUnderCutProp.UnderCutIndex)

                                Dim CenterOffset As Double = udcProp.UnderCutCenterOffset
                                Dim UdcHeight As Double = udcProp.UnderCutHeight
                                Dim UdcDepth As Double = udcProp.UnderCutDepth
                                Dim UdcDia As Double = udcProp.UnderCutDiameter
                                Dim UdcRotation As Double = udcProp.UnderCutRotationAngle


                                ' Undercuts are numbered from 1 per cavity, giving names such as
                                ' F12_UC_1 and F12_UC_2. Each one gets a fresh GUID.
                                Dim udcName As String = oCavityStruct.ComponentID & "_UC_" & (i + 1).ToString
                                Dim guid As String = EnumAndConst.GetGUID


                                Dim util_c As New Utility
                                CenterOffset = util_c.ChangeValueInInternalUnit(CenterOffset, LengthUnit)
                                ' Offset and height are converted to internal units here. Depth is
                                ' converted only after the port is chosen, so SelectUCPortNumber
                                ' sees the depth in library units.
                                UdcHeight = util_c.ChangeValueInInternalUnit(UdcHeight, LengthUnit)

                                Dim portNumber As Int16 = SelectUCPortNumber(oCavityStruct, UdcDepth)
                                Dim netName As String = ""
                                ' A port number of -1 leaves the undercut without a net name.
                                If portNumber <> -1 Then
                                    netName = oCavityStruct.GetPortNetName(portNumber)
                                End If

                                UdcDepth = util_c.ChangeValueInInternalUnit(UdcDepth, LengthUnit)
                                UdcDia = util_c.ChangeValueInInternalUnit(UdcDia, LengthUnit)

                                util_c = Nothing

                                Dim obj As New FenleVio.Slots(swApp, swApp.ActiveDoc, "1000")
                                ' The radius passed is half the converted diameter, so a diameter
                                ' of 10 gives 5 in the same unit.
                                obj.DrawUndercutFeature(oCavity, udcName, CenterOffset, UdcHeight, UdcDepth, UdcDia / 2, UdcRotation, netName, guid, "", False, Nothing, bFixture, True)
                                obj = Nothing

                            Next
                        End If
                    End If


                Catch ex As Exception
                    MsgBox(Me.resManager.GetString("TheFollowingErrorOccuredWhileInsertingTheCavityUndercut") & vbNewLine & ex.Message, MsgBoxStyle.OkOnly, "MDTools")
                End Try
            End If

        End If

    End Sub
    ''' <summary>
    ''' Splits the library answer, which has the form code;cavityIndex;footprintIndex (for example
    ''' L1;42;-1), into the three late-bound fields of CavityInfo. Both tests in the condition
    ''' compare against the empty string, so any non-empty answer is split. A missing part raises an
    ''' error that is caught here, and the function then returns False. An empty answer also returns
    ''' False.
    ''' </summary>
    Private Function FindInformationNeededForThisCavity(ByVal CavityName As String, ByVal LibraryName As String, ByVal PortApplicationName As String, ByRef CavityInfo As Object, ByVal oCavityLibrary As CavityLibrary) As Boolean
        Dim RetVal = False
        Try


            'Retrieve information needed from cavity library so we know how to create the cavity - is it a FootPrint? CavityIndex? etc.

            Dim strRet As String = oCavityLibrary.GetLibraryCodeCavityIndexAndFootPrintIndex(LibraryName, CavityName, PortApplicationName)

            If strRet <> "" Or strRet <> String.Empty Then
                Dim Arr() As String = Split(strRet, ";")
                CavityInfo.LibraryCode = Arr(0)
                CavityInfo.CavityIndex = Arr(1)
                CavityInfo.FootprintIndex = Arr(2)

                RetVal = True
            End If


        Catch ex As Exception
            MsgBox(Me.resManager.GetString("TheFollowingErrorOccuredWhileInsertingTheCavityOringGroove") & vbNewLine & Err.Description, MsgBoxStyle.OkOnly, "MDTools")

        End Try
        Return RetVal

    End Function

    ''' <summary>
    ''' Adds library-defined O-ring grooves to DH cavities by the same walk as the undercut routine.
    ''' It differs in two ways: the parent fallback also requires parentFeature to be set, and
    ''' exceptions are swallowed without a message. Both library connections are still closed in
    ''' Finally.
    ''' </summary>
    Public Sub InsertMandatoryORingIfExistForCavity(ByVal oCavityStruct As CCavityStructure, Optional ByVal oCavityStructColl As CCavityStructs = Nothing)
        Dim bOringExist As Boolean = False
        Dim oCavityLibrary As CavityLibrary
        Dim oCavityAddon As CavityAddOns
        Try
            Dim oLayOut As New LayoutVariables(Nothing, Nothing)
            oCavityLibrary = New CavityLibrary(oLayOut.LibraryPath, oLayOut.GetDatabaseUnit(swApp, Nothing, True))
            oCavityAddon = New CavityAddOns(oLayOut.LibraryPath, oLayOut.GetDatabaseUnit(swApp, Nothing, True))
            If oCavityStruct.IsFootPrint = True Then
                If featureColl IsNot Nothing Then
                    If featureColl(1).GetTypeName2.ToUpperInvariant() <> "AdvHoleWzd".ToUpperInvariant Then


                        For i As Int16 = 1 To oCavityStructColl.Count
                            If (oCavityStructColl(i).CavityID = oCavityStructColl(i).FootPrintID) Then
                                bOringExist = True
                            End If
                            If oCavityStructColl(i).CavityType.ToLowerInvariant = "DH".ToLowerInvariant Then
                                CheckAndInsertORingForCavityStructure(oCavityStructColl(i), oLayOut.GetCavityDataWithGUID(swApp, partDoc, oCavityStructColl(i).CavityID).swFeature, oCavityLibrary, oCavityAddon)
                            End If
                        Next
                    Else
                        Try
                            Dim counter As Int16 = 1
                            For i As Int16 = 1 To featureColl.Count
                                ' Same BH skip and positional pairing as in the undercut routine.
                                ' Overrunning the collection ends the pass through the empty
                                ' Catch.
                                Do While oCavityStructColl(counter).CavityType.ToUpperInvariant = "BH".ToUpperInvariant
                                    counter += 1
                                Loop
                                If (oCavityStructColl(counter).CavityID = oCavityStructColl(counter).FootPrintID) Then
                                    bOringExist = True
                                End If
                                If oCavityStructColl(counter).CavityType.ToLowerInvariant = "DH".ToLowerInvariant Then
                                    CheckAndInsertORingForCavityStructure(oCavityStructColl(counter), featureColl(i), oCavityLibrary, oCavityAddon)
                                End If
                                counter += 1
                            Next
                        Catch
                        End Try


                    End If
                End If

                ' The parent is processed only when no member matched its footprint ID and
                ' parentFeature exists.
                If bOringExist = False Then
                    If Not parentFeature Is Nothing Then
                        If oCavityStruct.CavityType.ToLowerInvariant = "DH".ToLowerInvariant Then
                            CheckAndInsertORingForCavityStructure(oCavityStruct, parentFeature, oCavityLibrary, oCavityAddon)
                        End If

                    End If
                End If

            Else
                If LayoutVariables.IsVirtualMode(swApp, partDoc, False) = False Then
                    Dim myFeature As Feature
                    ' Uses the same footprint-ID-and-cavity-type name as the undercut routine, so
                    ' both routines find the same feature for a non-footprint cavity.
                    myFeature = CObj(partDoc).FeatureByName(strComponentFootprintID & "-" & oCavityStruct.CavityType)
                    If Not myFeature Is Nothing Then
                        If oCavityStruct.CavityType.ToLowerInvariant = "DH".ToLowerInvariant Then
                            CheckAndInsertORingForCavityStructure(oCavityStruct, myFeature, oCavityLibrary, oCavityAddon)
                        End If
                    End If
                End If

            End If

        Catch ex As Exception

        Finally
            ' Closes each connection that was opened, including when the Try block failed partway
            ' through.
            If oCavityLibrary IsNot Nothing Then
                oCavityLibrary.CloseConn()
            End If
            oCavityLibrary = Nothing


            If oCavityAddon IsNot Nothing Then
                oCavityAddon.CloseConn()
            End If
            oCavityAddon = Nothing
        End Try
    End Sub

End Class
