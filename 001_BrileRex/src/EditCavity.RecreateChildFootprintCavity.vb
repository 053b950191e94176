' Rebuilds one cavity feature of a SolidWorks part from its own stored data, either as a footprint
' parent or as a child cavity. It first reads everything that hangs off the old feature
' (undercuts, O-ring grooves, slots and emboss text) into collections and a CCavityStructure
' snapshot, because the old feature is deleted before the new one is built. The face and centre
' point are then re-resolved, the new cavity is created, library O-rings and undercuts are
' inserted, and the saved add-ons are copied onto the feature found by its rebuilt name.
' Feature-tree display and graphics updates are switched off for the whole rebuild and switched
' back on at the end.
Imports System.Object
Imports System.Runtime.InteropServices
Imports System.Math
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.swcommands
Imports SolidWorks.Interop.swpublished
Imports VESTReadCavityData985.Extensions.classes
Imports VESTCavityStructure985
Imports FenleVio
Imports IxmeMex
Imports VESTDRC985
Imports VESTCavityBrowser985.CCavityBrowser
Imports VelviNex
Imports VESTReadCavityData985
Imports CavityXSectionControl985.My
Imports VESTMDToolsSettings985

Partial Public Class EditCavity

    ''' <summary>
    ''' oCavityData is late-bound, so its members are resolved at run time; oParentFeat is used only
    ''' to look up the footprint parent of a child cavity, and IsFailedFeature is passed on to the
    ''' creation routines.
    ''' </summary>
    Public Sub ReCreateChildFpCavityToRev(ByVal swApp As SldWorks, ByVal oPartDoc As ModelDoc2, ByVal oCavityData As Object, ByVal oLengthUnit As swLengthUnit_e, Optional ByVal oParentFeat As Feature = Nothing, Optional ByVal IsFailedFeature As Boolean = False)
        Dim vFacePos As Face, vPointPosition As MathPoint, vAllUnderCuts As Collection, vAllORings As Collection, _
            vAllSlots As Collection, vAllEmbossTexts As Collection, _
            vAllUnderCuts2 As Collection, vAllORings2 As Collection, vAllSlots2 As Collection, vAllOrificePlugs As Collection, _
            vActiveUCObject As CUnderCut, vActiveORObject As CORing, vActiveSlot As CSlot, _
            vFootPrintCavityData As CavityData, _
            vCavityByRevolution As CavityByRevolution, vCavityStructure As CCavityStructure, vAttachedUCName As String, _
            ImportedComponentID As String, oLayoutVar As LayoutVariables, oFeatureObj As Feature, oCavityData2 As CavityData, _
            vEnvelopeDims As String, skPlane As Sketch, skTmp As Sketch, oCavityFeat As Object, vAllCavities As Collection, _
            vNewCavityData As CavityData
        Dim vSlotCP As MathPoint
        Dim oUCData As CavityData, oSlotData As CavityData
        vFacePos = Nothing
        vPointPosition = Nothing
        vAllUnderCuts = New Collection
        vAllORings = New Collection
        vAllSlots = New Collection
        vAllEmbossTexts = New Collection
        vAllUnderCuts2 = New Collection
        vAllORings2 = New Collection
        vAllSlots2 = New Collection
        vAllOrificePlugs = New Collection
        vFootPrintCavityData = Nothing
        vCavityByRevolution = New CavityByRevolution(swApp, oPartDoc, oLengthUnit)
        vCavityStructure = Nothing
        vAttachedUCName = Nothing
        ' The component id is captured before deletion because the new features are named from it
        ' and later looked up by those names.
        ImportedComponentID = oCavityData.ComponentID
        oLayoutVar = New LayoutVariables(swApp, oPartDoc)
        oFeatureObj = Nothing
        vEnvelopeDims = Nothing
        vAllCavities = New Collection
        ' A cavity whose CavityID equals its FootPrintID is its own footprint. For a child, the
        ' parent is searched for only when no parent feature was passed in, and
        ' vFootPrintCavityData stays Nothing if the parent cannot be found, cannot be read, or is
        ' not itself a footprint.
        If oCavityData.CavityID = oCavityData.FootPrintID Then
            vFootPrintCavityData = oCavityData
        Else
            If oParentFeat Is Nothing Then
                ' oParentFeat is handed to the lookup to receive the parent feature, which is then
                ' wrapped in a new CavityData and read.
                If oCavityData.GetFootPrintParentCavity(oParentFeat) Then
                    Dim vParent As New CavityData(swApp, oParentFeat)
                    If vParent.PrepareCavityForRead Then
                        If vParent.FootPrintID = vParent.CavityID Then
                            vFootPrintCavityData = vParent
                        End If
                    End If
                End If
            End If
        End If
        ' Read all under cuts
        vAllUnderCuts = oCavityData.GetAllUnderCutsAttachedToCavity
        ' Read all ORings
        vAllORings = oCavityData.GetAllORingGroovesAttachedToCavity
        'Read all slots
        vAllSlots = oCavityData.GetAllSlotSketchesAttachedToCavity
        'read all text
        vCavityByRevolution.ReadEmbossText(swApp, vAllEmbossTexts, CType(oCavityData, CavityData), oPartDoc)

        ' The face and centre point place the new cavity; if either cannot be resolved the method
        ' returns before any display setting is changed or anything is deleted.
        oCavityData.GetCavityFace2(vFacePos)
        oCavityData.CavityCenterModelCord(vPointPosition)
        If vFacePos Is Nothing Or vPointPosition Is Nothing Then Exit Sub

        ' create the structure of the under cuts
        For Each oFeat As Feature In vAllUnderCuts
            ' The class's LengthUnit, not the oLengthUnit argument, is used to read each undercut.
            oUCData = New CavityData(swApp, oFeat, oPartDoc, LengthUnit)
            vActiveUCObject = New CUnderCut
            oUCData.PopulateCavityObject(vActiveUCObject)
            ' Inactive undercuts are read but dropped, so only active ones reach vAllUnderCuts2.
            If oUCData.IsActiveCavity Then
                'keep the cavity id in free9
                vActiveUCObject.Free9 = oUCData.CavityID
                '
                vActiveUCObject.Rotation = CType(oUCData.AngleAlpha, Double)
                vAllUnderCuts2.Add(vActiveUCObject)
            End If
        Next
        ' O-ring grooves are kept without an active check, and each carries its built-in flag
        ' over.
        For Each oORData As CavityData In vAllORings
            vActiveORObject = New CORing
            oORData.PopulateCavityObject(vActiveORObject)
            vActiveORObject.IsBuiltInOR = oORData.IsBulitInOR
            vAllORings2.Add(vActiveORObject)
        Next
        For Each oFeat As Feature In vAllSlots
            oSlotData = New CavityData(swApp, oFeat, oPartDoc, LengthUnit)
            vActiveSlot = New CSlot
            oSlotData.PopulateCavityObject(vActiveSlot)
            If oSlotData.IsActiveCavity Then
                'keep the cavity id in free9
                vActiveSlot.Free9 = oSlotData.CavityID
                '
                vActiveSlot.Rotation = CType(oSlotData.AngleAlpha, Double)
                ' Each active slot's centre point is adjusted against the footprint data and the
                ' cavity centre before it is stored; for a child whose parent was passed in, the
                ' footprint data here is Nothing.
                vCavityByRevolution.ChangeSlotCPAccordingToOffset(vFootPrintCavityData, vActiveSlot, vPointPosition)
                vAllSlots2.Add(vActiveSlot)
            End If
        Next

        ' Create Cavity structure for cavity ;
        If vCavityStructure Is Nothing Then
            vCavityStructure = New CCavityStructure
            CopyDataInStructureFromCavity(oCavityData, vCavityStructure, True, False)
            vCavityStructure.FootPrintID = oCavityData.FootPrintID
            vCavityStructure.FPEnvelopeAngle = oCavityData.FPEnvelopeAngle
            vCavityStructure.FaceLocation = oCavityData.FaceLocation
            vCavityStructure.CavityIDMachining = oCavityData.CavityIDMachining
            '
        End If
        ' From here on, features go straight into the database without display and with tree and
        ' graphics updates off; the same settings are restored in reverse order at the end of the
        ' method.
        vCavityByRevolution.oModelView.SuppressWaitCursorDuringRedraw = False
        oPartDoc.SetAddToDB(True)
        oPartDoc.SetDisplayWhenAdded(False)
        oPartDoc.FeatureManager.EnableFeatureTree = False
        oPartDoc.FeatureManager.EnableFeatureTreeWindow = False
        vCavityByRevolution.oModelView.EnableGraphicsUpdate = False
        ' The single entry is keyed "k-" plus the port application name.
        vAllCavities.Add(oCavityData.CavityID, "k-" & oCavityData.PortApplicationName)
        ' And (not AndAlso) evaluates both sides; this branch handles a footprint that is its own
        ' footprint, and all other cavities take the child branch.
        If oCavityData.IsFootPrint And oCavityData.CavityID = oCavityData.FootPrintID Then
            Dim vFootPrintCavities As Collection
            Dim vFacePos2 As Entity
            Dim DBHandle As LayoutVariables
            Dim oLibHandle As CavityLibrary
            Dim oAddOnLibrary As CavityAddOns
            ' The footprint's member features are scanned for a BHGroup whose port name is BH1,
            ' compared case-insensitively; the first match supplies the envelope dimensions and
            ' ends the loop, and if none matches vEnvelopeDims stays Nothing.
            oCavityData.GetAllCavitiesOfFootprint(vFootPrintCavities)
            If vFootPrintCavities IsNot Nothing AndAlso vFootPrintCavities.Count <> 0 Then
                For Each oFeat2 As Feature In vFootPrintCavities
                    If oFeat2.Name.Contains("BHGroup") Then
                        oCavityData2 = New CavityData(swApp, oFeat2)
                        ' if BH1 Group then copy top boss dimensions
                        If oCavityData2.PrepareCavityForRead Then
                            If oCavityData2.PortApplicationName.ToUpperInvariant = "BH1".ToUpperInvariant Then
                                vEnvelopeDims = oCavityData2.EnvelopDimensions
                                Exit For
                            End If
                        End If

                    End If
                Next
            End If

            ' skPlane stays Nothing when the footprint has no selection sketch.
            If oCavityData.GetFootPrintSelectionSketch(skTmp) Then
                skPlane = skTmp
            End If
            '
            swApp.ActiveDoc.EditRebuild()
            ' A safe entity keeps a usable reference to the face across rebuilds, and vFacePos is
            ' swapped to it only when the deletion reports success.
            vFacePos2 = vFacePos
            vFacePos2 = vFacePos2.GetSafeEntity
            If oLayoutVar.DeleteCavity(swApp, swApp.ActiveDoc, oCavityData.swFeature, True, True, oCavityData, True) Then
                vFacePos = vFacePos2
            End If

            ' For example, component id "C12" and port name "P1" give the name "AttC12-P1".
            vAttachedUCName = "Att" & ImportedComponentID & "-" & vCavityStructure.PortApplicationName
            ' The result is ignored; oFeatureObj filled here is what the O-ring and undercut
            ' insertion below works on.
            If CreateParentInclinedCavityFromStructureDataHole(swApp, oPartDoc, oLengthUnit, vFacePos, vPointPosition, vCavityStructure, ImportedComponentID, vAttachedUCName, skPlane, vEnvelopeDims, oFeatureObj, vSlotCP, IsFailedFeature) Then
            End If

            '
            DBHandle = New LayoutVariables(Nothing, Nothing)
            ' Any failure while opening the libraries or inserting is swallowed, and Finally
            ' closes whichever of the two connections was opened.
            Try
                oLibHandle = New CavityLibrary(DBHandle.LibraryPath, DBHandle.GetDatabaseUnit(swApp, Nothing, True))
                oAddOnLibrary = New CavityAddOns(DBHandle.LibraryPath, DBHandle.GetDatabaseUnit(swApp, Nothing, True))
                vCavityByRevolution.CheckAndInsertORingForCavityStructure(vCavityStructure, oFeatureObj, oLibHandle, oAddOnLibrary)
                vCavityByRevolution.CheckAndInsertUnderCutForCavity(vCavityStructure, oFeatureObj, oLibHandle, oAddOnLibrary)
            Catch ex As Exception
            Finally
                If oLibHandle IsNot Nothing Then oLibHandle.CloseConn()
                oLibHandle = Nothing
                If oAddOnLibrary IsNot Nothing Then oAddOnLibrary.CloseConn()
                oAddOnLibrary = Nothing
            End Try
            '

            If vCavityStructure.IsFootPrint Then
                ' The new feature is found by name from most to least specific: id-port (footprint
                ' only), then id-cavity type, then the bare id; for id "C12", port "P1" and type
                ' "T" the tries are "C12-P1", "C12-T", "C12".
                oCavityFeat = CObj(oPartDoc).FeatureByName(ImportedComponentID & "-" & vCavityStructure.PortApplicationName)
            End If
            If oCavityFeat Is Nothing Then
                oCavityFeat = CObj(oPartDoc).FeatureByName(ImportedComponentID & "-" & vCavityStructure.CavityType)
            End If
            If oCavityFeat Is Nothing Then
                oCavityFeat = CObj(oPartDoc).FeatureByName(ImportedComponentID)
                If oCavityFeat IsNot Nothing Then vNewCavityData = New CavityData(swApp, oCavityFeat)
            Else
                vNewCavityData = New CavityData(swApp, oCavityFeat)
            End If
            ' Add-ons are copied only when the new feature can be read; a failure in the
            ' undercut/O-ring/slot copy is shown to the user but does not stop the orifice plug
            ' copy, which has its own Try.
            If vNewCavityData IsNot Nothing AndAlso vNewCavityData.PrepareCavityForRead Then
                Try
                    vCavityByRevolution.CopyUCOringIfExistsForCavity(vNewCavityData.CavityID, vNewCavityData, vAllUnderCuts2, vAllORings2, False, True)

                    vCavityByRevolution.CopySlotIfExistsForCavity(vNewCavityData.CavityID, vNewCavityData, vAllSlots2, True, vPointPosition)
                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Critical, "MDTools")
                End Try
                'copy Orifice Plug
                Try
                    vCavityByRevolution.CopyOrificePlugWithCavity(vNewCavityData.CavityID, vNewCavityData, vAllOrificePlugs, vAllEmbossTexts)
                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Critical, "MDTools")
                End Try

            End If
        Else
            ' Child branch: the delete uses oPartDoc directly and there is no rebuild before
            ' taking the safe face entity.
            Dim vFacePos2 As Entity
            Dim DBHandle As LayoutVariables
            Dim oLibHandle As CavityLibrary
            Dim oAddOnLibrary As CavityAddOns
            vFacePos2 = vFacePos
            vFacePos2 = vFacePos2.GetSafeEntity
            If oLayoutVar.DeleteCavityOrFootPrint(swApp, oPartDoc, oCavityData.swFeature, False, True, True) Then
                vFacePos = vFacePos2
            End If
            ' The class-level failed flag is set only for the duration of the child creation call
            ' and cleared straight after it.
            IsFeatureFailedCutOrCopy = IsFailedFeature
            vAttachedUCName = "Att" & ImportedComponentID & "-" & vCavityStructure.PortApplicationName
            ' A child is built against the footprint data instead of a selection sketch and
            ' envelope dimensions.
            If CreateChildInclinedCavityFromStructureDataHole(swApp, oPartDoc, oLengthUnit, vFacePos, vPointPosition, vCavityStructure, ImportedComponentID, vAttachedUCName, vFootPrintCavityData, oFeatureObj, vSlotCP) Then
            End If
            IsFeatureFailedCutOrCopy = False

            '
            DBHandle = New LayoutVariables(Nothing, Nothing)
            ' Same library step as the footprint branch: errors are swallowed and both connections
            ' are closed in Finally.
            Try
                oLibHandle = New CavityLibrary(DBHandle.LibraryPath, DBHandle.GetDatabaseUnit(swApp, Nothing, True))
                oAddOnLibrary = New CavityAddOns(DBHandle.LibraryPath, DBHandle.GetDatabaseUnit(swApp, Nothing, True))
                vCavityByRevolution.CheckAndInsertORingForCavityStructure(vCavityStructure, oFeatureObj, oLibHandle, oAddOnLibrary)
                vCavityByRevolution.CheckAndInsertUnderCutForCavity(vCavityStructure, oFeatureObj, oLibHandle, oAddOnLibrary)
            Catch ex As Exception
            Finally
                If oLibHandle IsNot Nothing Then oLibHandle.CloseConn()
                oLibHandle = Nothing
                If oAddOnLibrary IsNot Nothing Then oAddOnLibrary.CloseConn()
                oAddOnLibrary = Nothing
            End Try
            '

            If vCavityStructure.IsFootPrint Then
                ' Same name lookup order as the footprint branch.
                oCavityFeat = CObj(oPartDoc).FeatureByName(ImportedComponentID & "-" & vCavityStructure.PortApplicationName)
            End If
            If oCavityFeat Is Nothing Then
                oCavityFeat = CObj(oPartDoc).FeatureByName(ImportedComponentID & "-" & vCavityStructure.CavityType)
            End If
            If oCavityFeat Is Nothing Then
                oCavityFeat = CObj(oPartDoc).FeatureByName(ImportedComponentID)
                If oCavityFeat IsNot Nothing Then vNewCavityData = New CavityData(swApp, oCavityFeat)
            Else
                vNewCavityData = New CavityData(swApp, oCavityFeat)
            End If
            ' Same copy rules as the footprint branch: each Try reports its own error and the next
            ' copy still runs.
            If vNewCavityData IsNot Nothing AndAlso vNewCavityData.PrepareCavityForRead Then
                Try
                    vCavityByRevolution.CopyUCOringIfExistsForCavity(vNewCavityData.CavityID, vNewCavityData, vAllUnderCuts2, vAllORings2, False, True)

                    vCavityByRevolution.CopySlotIfExistsForCavity(vNewCavityData.CavityID, vNewCavityData, vAllSlots2, True, vPointPosition)
                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Critical, "MDTools")
                End Try
                'copy Orifice Plug
                Try
                    vCavityByRevolution.CopyOrificePlugWithCavity(vNewCavityData.CavityID, vNewCavityData, vAllOrificePlugs, vAllEmbossTexts)
                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Critical, "MDTools")
                End Try

            End If
        End If
        ' Restores the settings switched off before the rebuild, then unlocks the document and
        ' rebuilds so the new features appear.
        oPartDoc.FeatureManager.EnableFeatureTree = True
        oPartDoc.FeatureManager.EnableFeatureTreeWindow = True
        vCavityByRevolution.oModelView.EnableGraphicsUpdate = True
        oPartDoc.SetDisplayWhenAdded(True)
        oPartDoc.SetAddToDB(False)
        vCavityByRevolution.oModelView.SuppressWaitCursorDuringRedraw = True
        oPartDoc.UnLock()
        oPartDoc.EditRebuild3()

    End Sub
End Class
