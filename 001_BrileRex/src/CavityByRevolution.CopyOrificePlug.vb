' Copies orifice plug cavities into a parent cavity of a SolidWorks part and ties each copy to the
' parent. CopyOrificePlugWithCavity walks the plug structures whose Free1 matches the source
' cavity. It builds each one as a virtual footprint or as a real feature, makes the new cavity's
' selection point coincident with the parent's, and optionally engraves it. The other routines
' find sketch points related to a named sketch and dimension them from a datum point, suppress and
' mark unconnected cavities with circles, and find the face that passes through a point. The
' real-feature path uses shared document, view, selection and undo state, and wraps its work in
' settings that hold back display and feature-tree updates.
Option Strict Off
Option Explicit On
Imports VESTReadCavityData985
Imports VESTReadCavityData985.Extensions.classes
Imports VESTCavityStructure985
Imports VESTEmbossText985
Imports VESTVirtualFeature985
Imports VestLocalization
Partial Public Class CavityByRevolution
    ''' <summary>
    ''' Returns the name of another sketch that holds a point linked to this sketch's first point by
    ''' a relation of type 9. It returns Nothing when the sketch has no points, the point has no
    ''' such relation, or every linked entity sits in the same sketch.
    ''' </summary>
    Private Function GetAttachedSketch(ByVal oSketch As SolidWorks.Interop.sldworks.Sketch) As String
        Dim vSketchData As Object
        ' GetSketchPoints2 gives Nothing for a sketch without points. Only the first point, index
        ' 0, is examined.
        vSketchData = oSketch.GetSketchPoints2
        If Not vSketchData Is Nothing Then
            Dim oPt As SolidWorks.Interop.sldworks.SketchPoint
            oPt = vSketchData(0)
            If oPt.GetRelationsCount > 0 Then
                For ind = 1 To oPt.GetRelationsCount
                    Dim swSketchRel As SolidWorks.Interop.sldworks.SketchRelation
                    swSketchRel = oPt.GetRelations(ind - 1)
                    ' Relations of any other type are skipped.
                    If swSketchRel.GetRelationType = 9 Then
                        Dim vSketchData1 As Object, oTempPt1 As SolidWorks.Interop.sldworks.SketchPoint
                        vSketchData1 = swSketchRel.GetDefinitionEntities
                        If Not vSketchData1 Is Nothing Then
                            For Each vEntArr As Object In vSketchData1
                                ' An entity that is not a sketch point fails the cast and is
                                ' silently skipped.
                                Try
                                    oTempPt1 = vEntArr
                                    If oTempPt1.GetSketch.Name <> oPt.GetSketch.Name Then
                                        GetAttachedSketch = oTempPt1.GetSketch.Name
                                        ' This leaves only the inner entity loop. The outer
                                        ' relation loop keeps running, so a later type 9 relation
                                        ' that points to another sketch overwrites the name found
                                        ' here.
                                        Exit For
                                    End If
                                Catch ex As Exception
                                End Try
                            Next
                        End If
                    End If
                Next
            End If
        End If
    End Function
    ''' <summary>
    ''' Dimensions the emboss points of the named sketch against the cavity's datum sketch. For a
    ''' footprint the footprint selection sketch is used, otherwise the cavity selection sketch.
    ''' DatumSkt is handed back to the caller.
    ''' </summary>
    Private Sub CreateConstrain(ByVal swApp As SolidWorks.Interop.sldworks.SldWorks, ByVal oSketchName As String, ByVal oCavData As CavityData, ByRef DatumSkt As SolidWorks.Interop.sldworks.Sketch)

        Dim ConLnPt1 As SolidWorks.Interop.sldworks.SketchPoint, ConLnPt2 As SolidWorks.Interop.sldworks.SketchPoint
        ' ConLnPt1 and ConLnPt2 stay Nothing if the named sketch or its points cannot be found.
        GetEmbossPointToConst(swApp.ActiveDoc, oSketchName, ConLnPt1, ConLnPt2)
        Dim DispDim As SolidWorks.Interop.sldworks.DisplayDimension
        If oCavData.IsFootPrint Then

            ' The call fills DatumSkt by reference. When it returns False no dimensions are added.
            If oCavData.GetFootPrintSelectionSketch(DatumSkt) Then

                attachTextToCavityCenterPoint(swApp.ActiveDoc, DatumSkt, ConLnPt1, ConLnPt2, DispDim)
            End If
        Else

            If oCavData.GetCavitySelectionSketch(DatumSkt) Then

                attachTextToCavityCenterPoint(swApp.ActiveDoc, DatumSkt, ConLnPt1, ConLnPt2, DispDim)

            End If
        End If
        oCavData = Nothing
    End Sub
    ''' <summary>
    ''' Finds the named sketch and follows its first point back to that point's sketch. It then
    ''' returns that sketch's first two points through the ByRef arguments. Any failed lookup leaves
    ''' both arguments unchanged.
    ''' </summary>
    Private Sub GetEmbossPointToConst(ByVal oPartDoc As SolidWorks.Interop.sldworks.ModelDoc2, ByVal oSketchName As String, ByRef ConLnPt1 As SolidWorks.Interop.sldworks.SketchPoint, ByRef ConLnPt2 As SolidWorks.Interop.sldworks.SketchPoint)
        Dim oSkt As SolidWorks.Interop.sldworks.Sketch
        oSkt = GetSketchByName(oPartDoc, oSketchName)
        If Not oSkt Is Nothing Then
            Dim oSktPt As SolidWorks.Interop.sldworks.SketchPoint
            oSktPt = GetAttachedPoint(oSkt)
            If Not oSktPt Is Nothing Then
                Dim oSktAttch As SolidWorks.Interop.sldworks.Sketch
                oSktAttch = GetSketchByName(oPartDoc, oSktPt.GetSketch.Name)
                If Not oSktAttch Is Nothing Then
                    Dim vSktData As Object()
                    ' The sketch must hold at least two points, because indexes 0 and 1 are read
                    ' without a count check.
                    vSktData = oSktAttch.GetSketchPoints
                    If Not vSktData Is Nothing Then
                        ConLnPt1 = vSktData(0)
                        ConLnPt2 = vSktData(1)
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns the first point of the sketch when it has any. It returns Nothing when
    ''' GetSketchPoints2 yields no array.
    ''' </summary>
    Private Function GetAttachedPoint(ByVal oSketch As SolidWorks.Interop.sldworks.Sketch) As SolidWorks.Interop.sldworks.SketchPoint

        Dim vSketchData As Object
        vSketchData = oSketch.GetSketchPoints2
        If Not vSketchData Is Nothing Then
            Dim oPt As SolidWorks.Interop.sldworks.SketchPoint
            oPt = vSketchData(0)
            If oPt.GetSketch.Name = oPt.GetSketch.Name Then
                Return oPt
            Else
                If oPt.GetRelationsCount > 0 Then
                    For ind = 1 To oPt.GetRelationsCount
                        Dim swSketchRel As SolidWorks.Interop.sldworks.SketchRelation
                        swSketchRel = oPt.GetRelations(ind - 1)
                        If swSketchRel.GetRelationType = 9 Then
                            Dim vSketchData1 As Object, oTempPt1 As SolidWorks.Interop.sldworks.SketchPoint
                            vSketchData1 = swSketchRel.GetDefinitionEntities
                            If Not vSketchData1 Is Nothing Then
                                For Each vEntArr As Object In vSketchData1
                                    Try
                                        oTempPt1 = vEntArr
                                        If oTempPt1.GetSketch.Name <> oPt.GetSketch.Name Then
                                            GetAttachedPoint = vEntArr
                                            Exit For
                                        End If
                                    Catch ex As Exception
                                    End Try
                                Next
                            End If
                        End If
                    Next
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Adds four dimensions from the first point of the datum sketch. A vertical and a horizontal
    ''' dimension go to ConLnPt1, then the same pair goes to ConLnPt2. This fixes both points
    ''' relative to the datum point.
    ''' </summary>
    Private Sub attachTextToCavityCenterPoint(ByRef oPartDoc As SolidWorks.Interop.sldworks.ModelDoc2, ByRef DatumSkt As SolidWorks.Interop.sldworks.Sketch, ByRef ConLnPt1 As SolidWorks.Interop.sldworks.SketchPoint, ByRef ConLnPt2 As SolidWorks.Interop.sldworks.SketchPoint, ByRef DispDim As SolidWorks.Interop.sldworks.DisplayDimension)
        Dim bRet As Boolean
        Dim vSketchPts As Object, oSketchPoint As SolidWorks.Interop.sldworks.SketchPoint
        vSketchPts = DatumSkt.GetSketchPoints
        oSketchPoint = vSketchPts(0)
        ' Each dimension needs exactly two selected points. The selection is cleared first, the
        ' datum point replaces any selection (append False), and the target point is appended
        ' (append True).
        oPartDoc.ClearSelection2(True)
        bRet = oSketchPoint.Select4(False, Nothing)
        bRet = ConLnPt1.Select4(True, Nothing)
        ' The three numbers give the placement of the dimension text, not the dimension value.
        DispDim = oPartDoc.AddVerticalDimension2(0.015, 0.015, 0.015)
        oPartDoc.ClearSelection2(True)
        bRet = oSketchPoint.Select4(False, Nothing)
        bRet = ConLnPt1.Select4(True, Nothing)
        DispDim = oPartDoc.AddHorizontalDimension2(0.007, 0.007, 0.007)
        oPartDoc.ClearSelection2(True)
        bRet = oSketchPoint.Select4(False, Nothing)
        bRet = ConLnPt2.Select4(True, Nothing)
        DispDim = oPartDoc.AddVerticalDimension2(0.015, 0.015, 0.015)
        oPartDoc.ClearSelection2(True)
        bRet = oSketchPoint.Select4(False, Nothing)
        bRet = ConLnPt2.Select4(True, Nothing)
        ' DispDim is overwritten by each call, so the caller receives only this last horizontal
        ' dimension.
        DispDim = oPartDoc.AddHorizontalDimension2(0.007, 0.007, 0.007)
        oPartDoc.ClearSelection2(True)
    End Sub

    ''' <summary>
    ''' Copies each plug in OrificeVM whose Free1 equals SourceCavID (ignoring case and surrounding
    ''' spaces) into the parent cavity, as a virtual feature when the parent is virtual and as a
    ''' real one otherwise, and engraves it when EngravingColl is not empty.
    ''' </summary>
    Public Sub CopyOrificePlugWithCavity(ByVal SourceCavID As String, ByVal ParentCavityData As CavityData, ByVal OrificeVM As Collection, ByVal EngravingColl As Collection)
        ' Plugs are matched against SourceCavID. Each matching plug is processed in turn, unless a
        ' failed real-feature creation ends the whole Sub early.
        Dim oCavity As CCavityStructure
        For Each oCavity In OrificeVM
            ' Both sides are upper-cased and trimmed, so " ab1 " matches "AB1".
            If SourceCavID.ToUpperInvariant.Trim = oCavity.Free1.ToUpperInvariant.Trim Then
                Dim oCtStruct As New CCavityStructs
                Dim vtPt1 As SolidWorks.Interop.sldworks.SketchPoint = Nothing
                Dim vtPt2 As SolidWorks.Interop.sldworks.SketchPoint
                Dim CavitySkt As SolidWorks.Interop.sldworks.Sketch = Nothing
                Dim oTempSkt As SolidWorks.Interop.sldworks.Sketch = Nothing

                Dim vSelCavCortArr As Object
                Dim vMathPtArr As SolidWorks.Interop.sldworks.MathPoint
                Dim oCavityface As SolidWorks.Interop.sldworks.Face2
                ' The parent's center point and face are read fresh for each matching plug. They
                ' are the insertion location for both the virtual and the real path.
                ParentCavityData.CavityCenterModelCord(vMathPtArr)
                ParentCavityData.GetCavityFace2(oCavityface)
                Dim iCon As Short
                Dim oFeat As SolidWorks.Interop.sldworks.Feature
                Dim CavityCompID As String = oCavity.ComponentID

                ' Everything up to the matching FinishRecordingUndoObject call is grouped as one
                ' undo step named InsertOrificePlug.
                partDoc.Extension.StartRecordingUndoObject()
                If ParentCavityData.IsVirtual Then
                    Dim oVirtualCavity As New VirtualFootprint(swApp, partDoc, LengthUnit, oCavity, Nothing)
                    oVirtualCavity.ComponetID = CavityCompID
                    oVirtualCavity.InsertCavity(oCavityface, vMathPtArr, 0, True, True)
                    Dim VirtualDuplicateCavity As SolidWorks.Interop.sldworks.Feature = oVirtualCavity.GetFeature
                    ' The parent feature ID is stored as an attribute on the new virtual feature.
                    ' The parent is also told the child's ID, so the link exists in both
                    ' directions.
                    SetVirtualCavAttribute(swApp, partDoc, VirtualDuplicateCavity, "VirtualParentFeatureID", ParentCavityData.swFeature.GetID)
                    oVirtualCavity.UpdateChildInfoInParent(ParentCavityData.swFeature.GetID, VirtualDuplicateCavity.GetID)

                    If EngravingColl.Count > 0 Then
                        ' Engraving needs a CavityData built on the new virtual feature, and is
                        ' applied only if that feature reads successfully.
                        Dim CavityDataVirtual As CavityData = New CavityData(swApp, VirtualDuplicateCavity, partDoc, LengthUnit)
                        If CavityDataVirtual.PrepareCavityForRead Then
                            InsertEngraving(EngravingColl, oCavityface, CavityDataVirtual)
                        End If
                        CavityDataVirtual = Nothing
                    End If
                    partDoc.Extension.FinishRecordingUndoObject2(resManager.GetString("InsertOrificePlug"), True)

                    ' After the record is closed, the document's undo list is cleared.
                    partDoc.ClearUndoList()
                    oVirtualCavity = Nothing
                Else
                    ' These settings turn off display of new items, feature-tree refresh and
                    ' graphics updates while features are built. Every exit from this branch sets
                    ' them back.
                    oModelView.SuppressWaitCursorDuringRedraw = False
                    partDoc.SetAddToDB(True)
                    partDoc.SetDisplayWhenAdded(False)
                    partDoc.FeatureManager.EnableFeatureTree = False
                    partDoc.FeatureManager.EnableFeatureTreeWindow = False
                    oModelView.EnableGraphicsUpdate = False
                    CreateAxisPlanes()
                    Dim bSlots As Boolean = False
                    ' A parent AngleBeta above zero selects the slot path for non-footprint plugs.
                    ' Zero or a negative value selects the hole path.
                    If ParentCavityData.AngleBeta > 0 Then
                        bSlots = True
                    End If
                    Dim ActName As String, bHasCrv As Boolean, vCrvArr As Object, TempCavName As String
                    ' The CavityVersion value picks the build routine: slot or hole above 5.0,
                    ' cavity above 2.0. For any other value no feature is created, and the later
                    ' name lookup decides what happens next.
                    If CavityVersion > "5.0" Then
                        If bSlots And Not oCavity.IsFootPrint Then
                            'Create Slots start
                            ActName = "Att" + CavityCompID + "-" + oCavity.PortApplicationName
                            bHasCrv = False
                            vCrvArr = Nothing
                            TempCavName = ""
                            ' On failure the UI settings and the undo record are closed, then the
                            ' whole Sub exits. Remaining matching plugs are not processed.
                            If Not CreateCavityFromStructureData(oCavityface, vMathPtArr, oCavity, CavityCompID, ActName, oCtStruct, bHasCrv, vCrvArr, TempCavName, False) Then
                                partDoc.FeatureManager.EnableFeatureTree = True
                                partDoc.FeatureManager.EnableFeatureTreeWindow = True
                                oModelView.EnableGraphicsUpdate = True
                                partDoc.SetDisplayWhenAdded(True)
                                partDoc.SetAddToDB(False)
                                oModelView.SuppressWaitCursorDuringRedraw = True
                                partDoc.Extension.FinishRecordingUndoObject(resManager.GetString("InsertOrificePlug"))
                                oCavity = Nothing
                                oCtStruct = Nothing
                                Exit Sub
                            End If
                        Else
                            ' IsOffsetHole is a shared flag that is set for the hole path and not
                            ' reset in this routine.
                            IsOffsetHole = True
                            'Create Hole
                            TempCavName = "Att" + CavityCompID + "-" + oCavity.PortApplicationName
                            bHasCrv = False
                            vCrvArr = Nothing
                            ActName = ""
                            If Not CreateCavityFromStructureDataHole(oCavityface, vMathPtArr, oCavity, CavityCompID, TempCavName, oCtStruct, bHasCrv, vCrvArr, ActName, False, False) Then
                                partDoc.FeatureManager.EnableFeatureTree = True
                                partDoc.FeatureManager.EnableFeatureTreeWindow = True
                                oModelView.EnableGraphicsUpdate = True
                                partDoc.SetDisplayWhenAdded(True)
                                partDoc.SetAddToDB(False)
                                oModelView.SuppressWaitCursorDuringRedraw = True
                                partDoc.Extension.FinishRecordingUndoObject(resManager.GetString("InsertOrificePlug"))
                                oCavity = Nothing
                                oCtStruct = Nothing
                                Exit Sub
                            End If
                        End If
                    ElseIf CavityVersion > "2.0" Then
                        'Create Cavities
                        ActName = "Att" + CavityCompID + "-" + oCavity.PortApplicationName
                        bHasCrv = False
                        vCrvArr = Nothing
                        TempCavName = ""
                        If Not CreateCavityFromStructureData(oCavityface, vMathPtArr, oCavity, CavityCompID, ActName, oCtStruct, bHasCrv, vCrvArr, TempCavName, False) Then
                            partDoc.FeatureManager.EnableFeatureTree = True
                            partDoc.FeatureManager.EnableFeatureTreeWindow = True
                            oModelView.EnableGraphicsUpdate = True
                            partDoc.SetDisplayWhenAdded(True)
                            partDoc.SetAddToDB(False)
                            oModelView.SuppressWaitCursorDuringRedraw = True
                            partDoc.Extension.FinishRecordingUndoObject(resManager.GetString("InsertOrificePlug"))
                            oCavity = Nothing
                            oCtStruct = Nothing
                            Exit Sub
                        End If
                    End If
                    ' The UI settings are restored once here and then suppressed again below,
                    ' around the sketch constraint work.
                    partDoc.FeatureManager.EnableFeatureTree = True
                    partDoc.FeatureManager.EnableFeatureTreeWindow = True
                    oModelView.EnableGraphicsUpdate = True
                    partDoc.SetDisplayWhenAdded(True)
                    partDoc.SetAddToDB(False)
                    oModelView.SuppressWaitCursorDuringRedraw = True

                    ' The current value of preference toggle 196 is saved so it can be restored
                    ' after the constraint work.
                    Dim bGraphicsUpdate As Boolean = swApp.GetUserPreferenceToggle(196)
                    swApp.SetUserPreferenceToggle(196, False)

                    oModelView.SuppressWaitCursorDuringRedraw = False
                    partDoc.SetAddToDB(True)
                    partDoc.SetDisplayWhenAdded(False)
                    partDoc.FeatureManager.EnableFeatureTree = False
                    partDoc.FeatureManager.EnableFeatureTreeWindow = False
                    oModelView.EnableGraphicsUpdate = False

                    ' The new feature is found by the name component ID, dash, port application
                    ' name. If no feature has that name, the constraint and engraving steps are
                    ' skipped.
                    oFeat = CObj(partDoc).FeatureByName(CavityCompID & "-" & oCavity.PortApplicationName)
                    If Not oFeat Is Nothing Then

                        Dim oCavData As CavityData = New CavityData(swApp, oFeat, partDoc, LengthUnit)
                        If oCavData.PrepareCavityForRead Then
                        End If
                        ' The new cavity's Free1 is set to the parent's CavityID, which records
                        ' which parent it belongs to.
                        oCavData.Free1 = ParentCavityData.CavityID

                        ' A footprint parent whose CavityID differs from its FootPrintID has many
                        ' points in one footprint sketch. The point at the parent's center must
                        ' therefore be searched for.
                        If ParentCavityData.IsFootPrint = True And ParentCavityData.CavityID <> ParentCavityData.FootPrintID Then

                            ParentCavityData.GetFootPrintSelectionSketch(oTempSkt)

                            'transfer the coordinates in the cavity sketch
                            Dim VMtrxTransfrom As SolidWorks.Interop.sldworks.MathTransform
                            VMtrxTransfrom = oTempSkt.ModelToSketchTransform

                            ' The center is converted from model space into the footprint sketch's
                            ' space, so it can be compared with the sketch point coordinates.
                            vMathPtArr = vMathPtArr.MultiplyTransform(VMtrxTransfrom)

                            VSelCavCortArr = oTempSkt.GetSketchPoints
                            ' The search stops at the first point within tolerance by pushing iCon
                            ' past the upper bound. For example, a match at index 2 of points 0 to
                            ' 4 sets iCon to 5, leaving vtPt1 at point 2. With no match, vtPt1
                            ' keeps the last point.
                            For iCon = 0 To UBound(VSelCavCortArr, 1)
                                vtPt1 = VSelCavCortArr(CObj(iCon))
                                If MOrificePlug.IsTendsToZero(vMathPtArr.ArrayData(0) - vtPt1.X) And MOrificePlug.IsTendsToZero(vMathPtArr.ArrayData(1) - vtPt1.Y) And MOrificePlug.IsTendsToZero(vMathPtArr.ArrayData(2) - vtPt1.Z) Then
                                    iCon = UBound(VSelCavCortArr, 1) + 1
                                End If
                            Next
                            VMtrxTransfrom = Nothing

                            oCavData.GetCavitySelectionSketch(CavitySkt)
                            VSelCavCortArr = CavitySkt.GetSketchPoints
                            vtPt2 = VSelCavCortArr(0)
                            ' The new cavity's selection sketch is opened for editing, because a
                            ' sketch relation can only be added while a sketch is in edit mode.
                            otempFeat = CavitySkt
                            otempFeat.Select2(False, 0)
                            partDoc.EditSketch()
                            swSelData = swSelMgr.CreateSelectData
                            ' The new cavity's point is selected first and the parent point
                            ' appended, so both are selected when the coincident relation is
                            ' added.
                            vtPt2.Select4(False, swSelData)
                            vtPt1.Select4(True, swSelData)
                            partDoc.SketchAddConstraints("sgCOINCIDENT")

                            ' InsertSketch2(True) leaves sketch edit mode with a rebuild.
                            partDoc.InsertSketch2(True)

                        Else
                            ' In every other case the parent's selection sketch holds a single
                            ' relevant point, and its first point is used.
                            ParentCavityData.GetCavitySelectionSketch(oTempSkt)
                            VSelCavCortArr = oTempSkt.GetSketchPoints
                            vtPt1 = VSelCavCortArr(0)

                            oCavData.GetCavitySelectionSketch(CavitySkt)
                            VSelCavCortArr = CavitySkt.GetSketchPoints
                            vtPt2 = VSelCavCortArr(0)
                            otempFeat = CavitySkt
                            otempFeat.Select2(False, 0)
                            partDoc.EditSketch()
                            swSelData = swSelMgr.CreateSelectData
                            vtPt2.Select4(False, swSelData)
                            vtPt1.Select4(True, swSelData)
                            partDoc.SketchAddConstraints("sgCOINCIDENT")

                            partDoc.InsertSketch2(True)
                        End If
                        ' Engraving is applied only when the new feature was found, and only for a
                        ' non-empty engraving collection.
                        If EngravingColl.Count > 0 Then
                            InsertEngraving(EngravingColl, oCavityface, oCavData)
                        End If
                    End If


                    partDoc.SetDisplayWhenAdded(True)
                    partDoc.SetAddToDB(False)
                    partDoc.FeatureManager.EnableFeatureTree = True
                    partDoc.FeatureManager.EnableFeatureTreeWindow = True
                    oModelView.EnableGraphicsUpdate = True
                    oModelView.SuppressWaitCursorDuringRedraw = True

                    ' The toggle goes back to the value saved before the constraint work.
                    swApp.SetUserPreferenceToggle(196, bGraphicsUpdate)

                    vtPt2 = Nothing
                    vtPt1 = Nothing
                    CavitySkt = Nothing
                    oTempSkt = Nothing

                    swSelData = Nothing
                    ' This closes the undo record started at the top of this plug's iteration.
                    partDoc.Extension.FinishRecordingUndoObject(resManager.GetString("InsertOrificePlug"))
                End If

            End If
        Next
    End Sub
    ''' <summary>
    ''' Handles only footprint parents. The parent and each child are processed when they have at
    ''' least one port, a blank Port1NetName and a non-blank CavityID. IsDrawCricleOnly chooses
    ''' between only drawing the circle and suppressing the cavity as well.
    ''' </summary>
    Private Sub SuppressCavityAndDrawCircle(ByVal ParentCavityStruct As CCavityStructure, ByVal ChildCavitiesStruct As CCavityStructs, ByVal IsDrawCricleOnly As Boolean, ByVal LengthUnit As SolidWorks.Interop.swconst.swLengthUnit_e)
        Dim i As Integer
        If ParentCavityStruct.IsFootPrint = True Then
            If ParentCavityStruct.NumberofPorts > 0 Then
                If ParentCavityStruct.Port1NetName.Trim = "" Then
                    If ParentCavityStruct.CavityID.Trim <> "" Then
                        If IsDrawCricleOnly = True Then
                            Call DrawSuppressedCircle(swApp, partDoc, ParentCavityStruct.CavityID, LengthUnit)
                        Else
                            Call SupressCavityAndDrawSuppressedCircle(swApp, partDoc, ParentCavityStruct.CavityID)
                        End If
                    End If
                End If
            End If
            ' The child collection is indexed from 1 up to Count.
            For i = 1 To ChildCavitiesStruct.Count
                If ChildCavitiesStruct(i).NumberofPorts > 0 Then
                    If ChildCavitiesStruct(i).Port1NetName.Trim = "" Then
                        If ChildCavitiesStruct(i).CavityID.Trim <> "" Then
                            If IsDrawCricleOnly = True Then
                                Call DrawSuppressedCircle(swApp, partDoc, ChildCavitiesStruct(i).CavityID, LengthUnit)
                            Else
                                Call SupressCavityAndDrawSuppressedCircle(swApp, partDoc, ChildCavitiesStruct(i).CavityID)
                            End If
                        End If
                    End If
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Virtual counterpart of the routine above. It processes only footprint parents and suppresses
    ''' those entries whose Free8 converts to False.
    ''' </summary>
    Private Sub SuppressCavityAndDrawCircleVirtual(ByVal ParentCavityStruct As CCavityStructure, ByVal ChildCavitiesStruct As CCavityStructs, ByVal LengthUnit As SolidWorks.Interop.swconst.swLengthUnit_e)
        Dim i As Integer
        If ParentCavityStruct.IsFootPrint = True Then
            ' Free8 must hold text that CBool accepts, such as True, False or a number; otherwise
            ' the conversion throws. A value of 0 or False leads to suppression.
            If CBool(ParentCavityStruct.Free8.Trim) = False Then

                If ParentCavityStruct.CavityID.Trim <> "" Then
                    Call SupressCavityAndDrawSuppressedCircle(swApp, partDoc, ParentCavityStruct.CavityID)
                End If

            End If
            For i = 1 To ChildCavitiesStruct.Count
                If CBool(ChildCavitiesStruct(i).Free8.Trim) = False Then
                    If ChildCavitiesStruct(i).CavityID.Trim <> "" Then
                        Call SupressCavityAndDrawSuppressedCircle(swApp, partDoc, ChildCavitiesStruct(i).CavityID)
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns True and sets oSelFace to the first face in vFaceArr whose closest point to oPt
    ''' matches oPt in all three coordinates within tolerance. If no face matches, it returns False
    ''' and oSelFace is left unchanged.
    ''' </summary>
    Private Function GetFaceForPointOnBlock(ByRef vFaceArr As Object, ByRef oPt As SolidWorks.Interop.sldworks.MathPoint, ByRef oSelFace As SolidWorks.Interop.sldworks.Face2) As Boolean
        Dim oUtility As New Extensions.classes.Utility
        Dim ipoint As Short
        ipoint = 0
        Dim vRetPt As Object
        Dim bContinu As Boolean = True
        Dim oFace As SolidWorks.Interop.sldworks.Face2
        ' Any exception ends the search quietly, and the result then depends only on whether a
        ' face was already found.
        Try
            ' bContinu turns False on the first match, so later faces are not tested.
            While bContinu And ipoint <= UBound(vFaceArr, 1)
                oFace = vFaceArr(CObj(ipoint))
                vRetPt = oFace.GetClosestPointOn(oPt.ArrayData(0), oPt.ArrayData(1), oPt.ArrayData(2))
                ' IsTendsToZero gives a tolerance check on each coordinate difference, so a point
                ' lying on the face counts as a match despite rounding.
                If oUtility.IsTendsToZero(vRetPt(0) - oPt.ArrayData(0)) = True And oUtility.IsTendsToZero(vRetPt(1) - oPt.ArrayData(1)) = True And oUtility.IsTendsToZero(vRetPt(2) - oPt.ArrayData(2)) = True Then
                    oSelFace = oFace
                    bContinu = False
                End If
                ipoint = ipoint + 1
            End While
        Catch ex As Exception

        End Try
        oFace = Nothing
        oUtility = Nothing
        If bContinu = True Then
            Return False
        Else
            Return True
        End If
    End Function
End Class
