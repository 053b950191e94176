Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Colors
Imports HyDrawCAD2024_Utility
Imports ObvaRia.ObjectUpdateJsonContent
Imports HyDrawCAD_ObjectsManager
Imports HyDrawCAD_PropertyManager
Imports TalvaBex
Imports HyDrawCAD_Connections
Imports HyDrawCAD_DesignNote
Imports VestLocalization
Imports ObvaRia
Namespace Global.HyDrawCAD_CommonFunction

Partial Public Class CCommand

#Region " Rotate Symbol "
    ''' <summary>
    ''' Jumping references are left untouched. The design note, the orifice disc and the disc's
    ''' offset from its port are captured before any geometry moves, because the parent's port
    ''' position changes once the parent is rotated. After the subsystem or symbol branch, the
    ''' terminator, the orifice disc and the design note are updated in that order.
    ''' </summary>
    Private Sub RotateSingleSymbol(ByVal acTrans As Transaction, ByVal Parentblkref As BlockReference, ByVal DrawingSettings As Settings, ByVal RotationAngle As Double, ByVal IsStack As Boolean)
        If Not oSymbolProperty.IsHyDrawJumpingReference(Parentblkref) = True Then
            Dim blnItemId As Boolean = True
            Dim oDesignNoteBlk As BlockReference = Nothing
            Dim blnNote As Boolean = GetDesignNote(acTrans, Parentblkref, oDesignNoteBlk)
            Dim oOrificeDisk As BlockReference = GetOrificeDiskBlock(acDoc, acTrans, Parentblkref)
            ' The same PortAlignment variable is given to GetPortPosition here and to
            ' UpdateOrificeDisc later, so the disc is put back using the value held after this
            ' measurement.
            Dim PortAlignment As String = "TOP"
            Dim oToleranceDisp As Double = 0.0
            If Not oOrificeDisk Is Nothing Then
                Dim MaxPt As Point3d = oOrificeDisk.GeometryExtentsBestFit.MaxPoint
                Dim minPt As Point3d = oOrificeDisk.GeometryExtentsBestFit.MinPoint
                Dim RectCntr As New Point3d(minPt.X + (MaxPt.X - minPt.X) / 2, minPt.Y + (MaxPt.Y - minPt.Y) / 2, 0.0)
                Dim PortPos As Point3d = GetPortPosition(acTrans, Parentblkref, oOrificeDisk, PortAlignment)
                ' The origin is read as "no port found", so the tolerance stays 0 and the disc is
                ' later placed exactly on the port.
                If Not PortPos.IsEqualTo(Point3d.Origin) Then
                    oToleranceDisp = GetTolerance(PortPos, oOrificeDisk.Position, PortAlignment)
                End If
            End If
            ' For a subsystem the entities inside the block definition are rotated about the
            ' definition origin, and the reference itself is then re-centred.
            If oSymbolProperty.IsValidSubSystem(Parentblkref) Then
                'Rotate Sub System
                Dim ChilBlockCol As New ObjectIdCollection
                Dim oBtr As BlockTableRecord = acTrans.GetObject(Parentblkref.BlockTableRecord, OpenMode.ForWrite)
                Dim MaxPt As Point3d = Parentblkref.GeometryExtentsBestFit.MaxPoint
                Dim minPt As Point3d = Parentblkref.GeometryExtentsBestFit.MinPoint
                ' This is the centre of the extents before rotation, for example min (0,0) and max
                ' (40,20) give (20,10). The rotated part is later shifted so that its new centre
                ' lands back here.
                Dim RectCntr As New Point3d(minPt.X + (MaxPt.X - minPt.X) / 2, minPt.Y + (MaxPt.Y - minPt.Y) / 2, 0.0)
                Dim oSystemDisplayProp As New Dictionary(Of ObjectId, Boolean)
                ' Display text is collected into oSystemDisplayProp before anything rotates.
                ' blnItemId, which starts as True, is passed in here and later given to the
                ' relocator as ItemIDPresent.
                DisplayTextRotation(Parentblkref, acTrans, oSystemDisplayProp, blnItemId)
                Dim oGroupProp As New GroupProperties(oSystemDisplayProp)
                ' Groups are built from the pre-rotation display properties, so they must be
                ' computed before the loop below moves the text.
                Dim dCollection As Dictionary(Of ObjectId, HashSet(Of ObjectId)) = oGroupProp.GetGroupedDisplayProperties(acTrans)
                Dim Is90Degrees As Boolean = False
                ' Only an angle of exactly 90 sets the flag; 180, 270 and negative angles all
                ' count as not 90.
                If RotationAngle = 90 Then
                    Is90Degrees = True
                Else
                    Is90Degrees = False
                End If
                Dim BlkRefToRevSeqenceCol As New ObjectIdCollection
                ' When the definition has references, it is copied through Wblock and Insert into
                ' a new definition with a GUID name, and the reference is repointed to it. The
                ' edits below therefore change that copy.
                If oBtr.GetBlockReferenceIds(True, False).Count > 0 Then
                    Dim wblk As Database = acDoc.Database.Wblock(oBtr.ObjectId)
                    Dim ObjID As ObjectId = acDoc.Database.Insert(String.Empty, wblk, True)
                    Parentblkref.BlockTableRecord = ObjID
                    oBtr = acTrans.GetObject(ObjID, OpenMode.ForWrite)
                    oBtr.Name = Guid.NewGuid.ToString
                    ' The temporary database is released once its contents have been inserted.
                    wblk.Dispose()
                End If
                If oBtr.IsWriteEnabled = False Then oBtr.UpgradeOpen()
                ' The definition is reopened through the reference so the loop walks the copy it
                ' now points at.
                Dim oBtrRead As BlockTableRecord = acTrans.GetObject(Parentblkref.BlockTableRecord, OpenMode.ForRead)
                ' Degrees are converted to radians, so 90 gives π/2, and the rotation is about the
                ' definition origin.
                Dim mat As Matrix3d = Matrix3d.Rotation(RotationAngle * ((2 * Math.PI) / 360), Vector3d.ZAxis, Point3d.Origin)
                For Each oObjID As ObjectId In oBtrRead
                    Dim oEnt As Entity = acTrans.GetObject(oObjID, OpenMode.ForWrite)
                    ' A child reference is turned about its own insertion point by RotateSubSystem
                    ' and then translated to where its position lands under mat. For example, a
                    ' child at (10,0) rotated by 90 ends at (0,10) through a shift of (-10,10).
                    If TypeOf oEnt Is BlockReference Then
                        ChilBlockCol.Add(oEnt.ObjectId)
                        'Retrieves the child blockrefence object which are placed in the substemm
                        Dim oBlockRef As BlockReference = oEnt
                        ' The target is worked out from the original position, before
                        ' RotateSubSystem changes the child.
                        Dim NewPosition As Point3d = oBlockRef.Position.TransformBy(mat)
                        RotateSubSystem(acTrans, oBlockRef, RotationAngle, oBlockRef.Position)
                        Dim lnTranslation As Vector3d = oBlockRef.Position.GetVectorTo(NewPosition)
                        oBlockRef.TransformBy(Matrix3d.Displacement(lnTranslation))
                        ' Balloon links are refreshed after the child has its final place in the
                        ' definition.
                        oSymbolProperty.UpdateChildBalloonsWithNewHandle(acTrans, oBlockRef)
                    ElseIf TypeOf oEnt Is AttributeDefinition Then
                        Dim oAttDef As AttributeDefinition = oEnt
                        ' Attribute definitions follow the rotation but are always reset to
                        ' horizontal.
                        oAttDef.TransformBy(mat)
                        oAttDef.Rotation = 0.0
                    ElseIf TypeOf oEnt Is DBText Then
                        Dim oTxt As DBText = oEnt
                        ' Blank text is skipped and keeps its original place and angle.
                        If oTxt.TextString.Trim = String.Empty Then Continue For

                        oEnt.TransformBy(mat)

                        ' The extents are read after the rotation but before the angle is reset,
                        ' and GetLocationAfterReset uses the before and after extents to re-anchor
                        ' the text.
                        Dim oOrgExtents As Extents3d

                        Try
                            oOrgExtents = oEnt.GeometricExtents
                            ' Item IDs and accessory IDs are always made horizontal. ITEMID is
                            ' matched without regard to case, while AccessoryID is a
                            ' case-sensitive substring match.
                            If GetENVtextPropertyName(oTxt).ToString.ToUpperInvariant = "ITEMID" Or GetENVtextPropertyName(oTxt).ToString.Contains("AccessoryID") Then
                                oTxt.Rotation = 0.0
                            ElseIf Math.Round(oTxt.Rotation, 10) = Math.Round(Math.PI, 10) Then
                                oTxt.Rotation = 0.0
                            ElseIf Math.Round(oTxt.Rotation, 10) = Math.Round(1.5 * Math.PI, 10) Then
                                oTxt.Rotation = (Math.PI / 2)
                            End If
                            oTxt.Position = GetLocationAfterReset(oTxt.Position, oOrgExtents, oEnt.GeometricExtents)
                        Catch ex As System.Exception

                        End Try

                    ElseIf TypeOf oEnt Is MText Then
                        Dim oTxt As MText = oEnt
                        ' Only connection MText is rotated; other MText keeps its original place
                        ' and angle inside the definition.
                        If isConnectionText(oTxt) = False Then
                            Continue For
                        End If
                        oEnt.TransformBy(mat)
                        Dim oOrgExtents As Extents3d

                        Try
                            oOrgExtents = GetMTextExtents(oTxt)
                            ' MText uses a looser 2-decimal comparison with π than DBText uses.
                            If Math.Round(oTxt.Rotation, 2) = Math.Round(Math.PI, 2) Then
                                oTxt.Rotation = 0.0
                            ElseIf Math.Round(oTxt.Rotation, 10) = Math.Round(1.5 * Math.PI, 10) Then
                                oTxt.Rotation = (Math.PI / 2)
                            End If

                            oTxt.Location = GetLocationAfterReset(oTxt.Location, oOrgExtents, GetMTextExtents(oTxt))
                        Catch ex As System.Exception

                        End Try
                    Else
                        ' All other entity types are simply rotated with the definition.
                        oEnt.TransformBy(mat)
                    End If

                Next

                'Fitting symbol inside Extents rectangle
                mat = Matrix3d.Rotation(RotationAngle * ((2 * Math.PI) / 360), Vector3d.ZAxis, Parentblkref.Position)


                ' The relocator receives the 90-degree flag, the world rotation and the
                ' pre-rotation centre, so it can place the text relative to the old box.
                Dim oRelocationPrpertiesAfterRotation As New RelocateDisplayPropertiesAfterRotation(Is90Degrees, mat, RectCntr)
                oRelocationPrpertiesAfterRotation.ItemIDPresent = blnItemId
                oRelocationPrpertiesAfterRotation.RelocateDisplayProperties(oSystemDisplayProp, acTrans, dCollection)


                ' Orifice discs are not re-centred. Otherwise, if the old centre was (20,10) and
                ' the new extents centre is (25,5), the reference is shifted by (-5,5).
                If Not oSymbolProperty.ISOrificeDisc(Parentblkref) Then
                    MaxPt = Parentblkref.GeometryExtentsBestFit.MaxPoint
                    minPt = Parentblkref.GeometryExtentsBestFit.MinPoint
                    Dim PartCentroid As New Point3d(minPt.X + (MaxPt.X - minPt.X) / 2, minPt.Y + (MaxPt.Y - minPt.Y) / 2, 0.0)
                    Parentblkref.TransformBy(Matrix3d.Displacement(PartCentroid.GetVectorTo(RectCntr)))
                End If

                'Relocate the subsystem after restoring position
                Try
                    ' Grid snapping runs after re-centring. Any exception from it is caught, so
                    ' the balloon steps still run.
                    MoveToGrid(acTrans, Parentblkref)
                Catch ex As System.Exception

                End Try


                ' Balloons are handled only after the part has its final position and grid snap.
                RotateBalloonsForSubSystem(acDoc, Parentblkref)

                ' The children collected in the loop have their extra balloons spread out so they
                ' don't overlap.
                AlignChildBalloonsAfterRotation(ChilBlockCol, acTrans)


                ' A regen is needed so that every reference shows the edited definition.
                acDoc.Editor.Regen()


            Else
                'Rotate Symbol
                If IsStack Then
                    ' Stacked and single symbols use separate rotation routines, but both are then
                    ' grid-snapped and have their balloons relocated.
                    MyRotateStackedSymbol(acTrans, Parentblkref, RotationAngle, blnItemId)
                Else
                    MyRotateSymbol(acTrans, Parentblkref, RotationAngle, blnItemId)
                End If

                'Relocate the subsystem after restoring position
                Try
                    MoveToGrid(acTrans, Parentblkref)
                Catch ex As System.Exception

                End Try
                ' Balloons are relocated after the snap so they follow the final position.
                oSymbolProperty.ReLocateSymbolsBalloons(acTrans, Parentblkref)
            End If
            'Align symbol terminate
            UpdateSymbolTerminater(acDoc, acTrans, Parentblkref)


            ' The disc is updated after the parent is final, so its port is read from the rotated
            ' parent.
            If Not oOrificeDisk Is Nothing Then
                UpdateOrificeDisc(oOrificeDisk, Parentblkref, acTrans, RotationAngle, PortAlignment, oToleranceDisp)
            End If

            ' The note is moved only when GetDesignNote reported one and also returned a block.
            If blnNote Then
                If Not oDesignNoteBlk Is Nothing Then
                    UpdateDesignNote(acTrans, Parentblkref, oDesignNoteBlk)
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' For each child, the ITEM# balloon is taken as the fixed anchor and removed from the list,
    ''' and the remaining balloons are chained outward from it. The whole loop shares one Try, so an
    ''' exception stops the remaining children as well.
    ''' </summary>
    Public Sub AlignChildBalloonsAfterRotation(ByVal ChilBlockCol As ObjectIdCollection, ByVal acTrans As Transaction)
        'Seperate the balloon for child block referencesd wich is inside stack if has 2 or more child bolloons

        Try
            For Each oBlockID As ObjectId In ChilBlockCol
                Dim oDBTextCol As New Dictionary(Of ObjectId, String)
                Dim oTxtRef As BlockReference = acTrans.GetObject(oBlockID, OpenMode.ForRead)
                Dim TagNameCol As Collection = Nothing
                ' The call fills TagNameCol, whose keys are "k" followed by the balloon id's
                ' string.
                Dim objBalloonCol As ObjectIdCollection = oSymbolProperty.GetSymbolBalloonIDs(acTrans, oBlockID.Handle, TagNameCol, True)
                Dim oPrimaryBallojnId As New ObjectId
                For Each objId As ObjectId In objBalloonCol
                    Dim strTagname As String = TagNameCol("k" & objId.ToString)
                    If strTagname.ToUpperInvariant = "ITEM#" Then
                        oPrimaryBallojnId = objId
                        objBalloonCol.Remove(objId)
                        Exit For
                    End If
                Next
                ' Gap filling runs only when at least one balloon besides ITEM# remains.
                If objBalloonCol.Count > 0 Then
                    ChildBalloonGapFilling(acTrans, oTxtRef, TagNameCol, objBalloonCol, oPrimaryBallojnId)
                End If
            Next
        Catch ex As System.Exception

        End Try
    End Sub

    ''' <summary>
    ''' The balloon nearest the anchor is found, its side relative to the anchor is recorded, and it
    ''' is moved so the facing edges touch. The method then recurses with that balloon as the new
    ''' anchor, which lines the balloons up in a chain.
    ''' </summary>
    Private Sub ChildBalloonGapFilling(ByVal acTrans As Transaction, ByVal BlkRef As BlockReference, ByVal TagNameCol As Collection, ByVal BalloonObjIds As ObjectIdCollection, ByVal BalloonID As ObjectId)
        Dim MoveBalloonDICT As New Dictionary(Of ObjectId, String)
        Try
            Dim LeaderDirect As String = ""
            ' Balloons 100000 units or farther from the anchor centre are never chosen.
            Dim nearPointVec As Double = 100000.0
            Dim oBalloonExis As Entity = acTrans.GetObject(BalloonID, OpenMode.ForRead)
            Dim oNearBalloonOBjId As New ObjectId
            Dim aMaxPt As Point3d = oBalloonExis.GeometricExtents.MaxPoint
            Dim aMinPt As Point3d = oBalloonExis.GeometricExtents.MinPoint
            Dim aWidth As Double = aMaxPt.X - aMinPt.X
            Dim aHeight As Double = aMaxPt.Y - aMinPt.Y
            Dim oNewWidth As Double = 0.0
            Dim oNewHeight As Double = 0.0
            Dim aRectCntr As New Point3d(aMinPt.X + (aMaxPt.X - aMinPt.X) / 2, aMinPt.Y + (aMaxPt.Y - aMinPt.Y) / 2, 0.0)
            Dim rectCntr As New Point3d
            Dim MaxPt As Point3d
            Dim minPt As Point3d
            For Each oId As ObjectId In BalloonObjIds
                Dim oBalloon As Entity = acTrans.GetObject(oId, OpenMode.ForRead)
                MaxPt = oBalloon.GeometricExtents.MaxPoint
                minPt = oBalloon.GeometricExtents.MinPoint
                oNewWidth = MaxPt.X - minPt.X
                oNewHeight = MaxPt.Y - minPt.Y
                rectCntr = New Point3d(minPt.X + (MaxPt.X - minPt.X) / 2, minPt.Y + (MaxPt.Y - minPt.Y) / 2, 0.0)
                If rectCntr.DistanceTo(aRectCntr) < nearPointVec Then
                    nearPointVec = rectCntr.DistanceTo(aRectCntr)
                    oNearBalloonOBjId = oId
                    ' X is compared first at 4 decimals, so any horizontal offset decides the
                    ' side; Y is used only when the X centres are equal. For example, an anchor at
                    ' (0,0) and a balloon at (3,5) gives "R".
                    If Math.Round(rectCntr.X, 4) > Math.Round(aRectCntr.X, 4) Then
                        LeaderDirect = "R"
                    ElseIf Math.Round(rectCntr.X, 4) < Math.Round(aRectCntr.X, 4) Then
                        LeaderDirect = "L"
                    ElseIf Math.Round(rectCntr.Y, 4) > Math.Round(aRectCntr.Y, 4) Then
                        LeaderDirect = "T"
                    ElseIf Math.Round(rectCntr.Y, 4) < Math.Round(aRectCntr.Y, 4) Then
                        LeaderDirect = "B"
                    End If

                End If
            Next
            'Calculate the coordinate for the balloon which has to moved and move that
            Dim RefPt As New Point3d
            Dim LeadStartPt As New Point3d
            Dim oNewBalloon As Entity = acTrans.GetObject(oNearBalloonOBjId, OpenMode.ForRead)
            MaxPt = oNewBalloon.GeometricExtents.MaxPoint
            minPt = oNewBalloon.GeometricExtents.MinPoint
            rectCntr = New Point3d(minPt.X + (MaxPt.X - minPt.X) / 2, minPt.Y + (MaxPt.Y - minPt.Y) / 2, 0.0)
            ' RefPt lies at the middle of the anchor's facing edge, and LeadStartPt at the middle
            ' of the moved balloon's opposite edge. For "R", an anchor with max X 10 and centre Y
            ' 0 and a balloon with min X 14 and centre Y 2 give a shift of (-4,-2).
            If LeaderDirect = "R" Then
                'The symbol to be moved is on right side of balloon
                RefPt = New Point3d(oBalloonExis.GeometricExtents.MaxPoint.X, aRectCntr.Y, 0.0)

                LeadStartPt = New Point3d(minPt.X, rectCntr.Y, 0.0)
            ElseIf LeaderDirect = "L" Then
                'The symbol to be moved is on left side of balloon
                RefPt = New Point3d(oBalloonExis.GeometricExtents.MinPoint.X, aRectCntr.Y, 0.0)
                LeadStartPt = New Point3d(MaxPt.X, rectCntr.Y, 0.0)

            ElseIf LeaderDirect = "T" Then
                'The symbol to be moved is on top side of balloon
                RefPt = New Point3d(aRectCntr.X, oBalloonExis.GeometricExtents.MaxPoint.Y, 0.0)
                LeadStartPt = New Point3d(rectCntr.X, minPt.Y, 0.0)
            ElseIf LeaderDirect = "B" Then
                'The symbol to be moved is on bottom side of balloon
                RefPt = New Point3d(aRectCntr.X, oBalloonExis.GeometricExtents.MinPoint.Y, 0.0)
                LeadStartPt = New Point3d(rectCntr.X, MaxPt.Y, 0.0)
            End If
            ' The same displacement is applied to the balloon here and to its attribute reference
            ' below, so the two stay aligned.
            Dim mat As Matrix3d = Matrix3d.Displacement(LeadStartPt.GetVectorTo(RefPt))
            oNewBalloon.UpgradeOpen()
            oNewBalloon.TransformBy(mat)
            oNewBalloon.DowngradeOpen()

            Dim oTagname As String = TagNameCol("k" & oNearBalloonOBjId.ToString)
            ' The tag is looked up with the same "k" key to find the child's attribute reference
            ' to move.
            oSymbolProperty.MoveAttributeReference(acTrans, BlkRef, oTagname, mat, LeadStartPt)
            ' Removing the balloon keeps it from being picked again in the next call.
            BalloonObjIds.Remove(oNearBalloonOBjId)


            ChildBalloonGapFilling(acTrans, BlkRef, TagNameCol, BalloonObjIds, oNearBalloonOBjId)
        Catch ex As System.Exception

        End Try
    End Sub

    ''' <summary>
    ''' The item ID position is recorded, the disc is rotated, and it is moved onto the rotated
    ''' parent's port plus the re-derived tolerance. Its balloons are then shifted by however far
    ''' the item ID moved.
    ''' </summary>
    Private Sub UpdateOrificeDisc(ByVal oOrificeDisk As BlockReference, ByVal Parentblkref As BlockReference, ByVal acTrans As Transaction, ByVal RotationAngle As Double, ByVal PortAlignment As String, ByVal oToleranceDisp As Double)
        oOrificeDisk.UpgradeOpen()
        Dim oItemPos As Point3d = ItemIDBefPos(oOrificeDisk, acTrans)
        RotateSymbol(acTrans, oOrificeDisk, RotationAngle)
        Dim PortPos As Point3d = GetOnlyPortPosition(acTrans, Parentblkref)

        ' The tolerance is recalculated for the new angle. An origin result means no port was
        ' found, and the disc stays where RotateSymbol left it.
        PortPos = GetUpdatedTolerance(PortPos, PortAlignment, RotationAngle, oToleranceDisp)
        If Not PortPos.IsEqualTo(Point3d.Origin) Then
            oOrificeDisk.TransformBy(Matrix3d.Displacement(oOrificeDisk.Position.GetVectorTo(PortPos)))
        End If
        Dim oNewItemPos As Point3d = ItemIDBefPos(oOrificeDisk, acTrans)
        Dim oBlk As Entity = acTrans.GetObject(oOrificeDisk.ObjectId, OpenMode.ForRead)
        ' If the item ID moved from (5,5) to (8,2), the balloons are shifted by (3,-3).
        Dim oMat As Matrix3d = Matrix3d.Displacement(oItemPos.GetVectorTo(oNewItemPos))
        oSymbolProperty.RelocateBalloons(oBlk, oMat, acTrans, False)
    End Sub
#End Region

End Class
End Namespace
