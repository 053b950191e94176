Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD_ObjectsManager


Partial Public Class CInsertSymbol
    ''' <summary>
    ''' Returns True as soon as the text carries xdata under any one of the four solenoid
    ''' application names; text with none of them returns False.
    ''' </summary>
    Private Function IsSolenoidTextEntity(ByVal blkEntity As DBText) As Boolean
        If Not blkEntity.GetXDataForApplication("Solenoid1ID") Is Nothing Then Return True
        If Not blkEntity.GetXDataForApplication("Solenoid2ID") Is Nothing Then Return True
        If Not blkEntity.GetXDataForApplication("Solenoid1Function") Is Nothing Then Return True
        If Not blkEntity.GetXDataForApplication("Solenoid2Function") Is Nothing Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Collects the ObjectIds of every entity in the model space of the given database, in
    ''' enumeration order; the transaction only reads, so its commit changes nothing, and an empty
    ''' model space gives an empty collection.
    ''' </summary>
    Private Function ReadEntity(ByVal NewDb As Database) As ObjectIdCollection
        ReadEntity = New ObjectIdCollection

        Using MyTrans As Transaction = NewDb.TransactionManager.StartTransaction
            Dim acBlkTbl As BlockTable = DirectCast(MyTrans.GetObject(NewDb.BlockTableId, OpenMode.ForRead), BlockTable)
            Dim acBlkTblRec As BlockTableRecord = DirectCast(MyTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead), BlockTableRecord)
            Dim entList As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator()
            Dim tempEnt As Entity
            While entList.MoveNext()
                tempEnt = MyTrans.GetObject(entList.Current, OpenMode.ForRead)
                ReadEntity.Add(tempEnt.ObjectId)
            End While
            MyTrans.Commit()
        End Using
    End Function
    ''' <summary>
    ''' Takes the clones that WblockCloneObjects already placed in the current model space, sorts
    ''' each into a dictionary keyed by the handle value of its source entity, moves and scales it,
    ''' and then relinks balloons, ports, display texts and item IDs. Keying by source handles lets
    ''' the later relinking calls match a line or envelope to its display text by the handles the
    ''' source drawing stored.
    ''' </summary>
    Private Sub UpdateEntityMaping(ByVal oDocTrans As Transaction, ByVal EntitiesIDColl As ObjectIdCollection, ByVal acIdMap As IdMapping, ByVal DrawingBasePoint As Point3d, ByVal ptInsert As Point3d)
        Dim SymbolObjects As New SymbolProperty(oDocument)
        Dim BlockObjects As New HyDrawCAD_Connections.ConnectionProperties(oDocument)
        Dim SymbolColl As New Dictionary(Of String, ObjectId)
        Dim ConnectionLineColl As New Dictionary(Of String, ObjectId)
        Dim ConnectionLineDisplayTextColl As New Dictionary(Of String, ObjectId)
        Dim PortColl As New Dictionary(Of String, ObjectId)
        Dim EnvelopeColl As New Dictionary(Of String, ObjectId)
        Dim EnvelopeDisplayTextColl As New Dictionary(Of String, ObjectId)
        Dim tempEnt As Entity, acIdPair As IdPair, ObjectId As ObjectId
        ' Displacement first brings the drawing's base point onto ptInsert, then scaling about
        ' ptInsert keeps that point fixed: with base (10,0), insert (100,50) and factor 0.03937, a
        ' point at (20,0) goes to (110,50) and then to about (100.394,50).
        Dim MatrixA As Matrix3d = Matrix3d.Displacement(DrawingBasePoint.GetVectorTo(ptInsert))
        Dim MatrixB As Matrix3d = Matrix3d.Scaling(ScaleFactor, ptInsert)
        Dim PortIDColl As New ObjectIdCollection

        For Each ObjectId In EntitiesIDColl
            ' Every id in EntitiesIDColl was passed to WblockCloneObjects, so each has a pair;
            ' Value is the clone in the current drawing, Key the source entity.
            acIdPair = acIdMap.Item(ObjectId)
            tempEnt = oDocTrans.GetObject(acIdPair.Value, OpenMode.ForWrite)
            ' The tests run in order and the first match wins, so an entity lands in at most one
            ' dictionary; Dictionary.Add would throw on a repeated key.
            If SymbolObjects.IsEnvelope(tempEnt) Then
                EnvelopeColl.Add(acIdPair.Key.Handle.Value.ToString, acIdPair.Value)
            ElseIf SymbolObjects.IsPortSymbol(tempEnt) Then
                PortColl.Add(acIdPair.Key.Handle.Value.ToString, acIdPair.Value)
                ' Ports and connection lines both go into PortIDColl, which feeds the single bulk
                ' system update at the end.
                PortIDColl.Add(acIdPair.Value)
            ElseIf SymbolObjects.IsValidSymbol(tempEnt) Then
                SymbolColl.Add(acIdPair.Key.Handle.Value.ToString, acIdPair.Value)
            ElseIf BlockObjects.IsValidConnectionLine(tempEnt) Then
                ConnectionLineColl.Add(acIdPair.Key.Handle.Value.ToString, acIdPair.Value)
                PortIDColl.Add(acIdPair.Value)
            ElseIf SymbolObjects.IsValidEnvelopeDisplayText(tempEnt) Then
                EnvelopeDisplayTextColl.Add(acIdPair.Key.Handle.Value.ToString, acIdPair.Value)
            ElseIf BlockObjects.IsValidConnectionDisplayText(tempEnt) Then
                ConnectionLineDisplayTextColl.Add(acIdPair.Key.Handle.Value.ToString, acIdPair.Value)
            End If

            ' Every cloned entity gets both transforms in this order, whether or not it was
            ' classified above.
            tempEnt.TransformBy(MatrixA)
            tempEnt.TransformBy(MatrixB)

            tempEnt.DowngradeOpen()
            tempEnt.Dispose()
        Next
        Dim cntloop As Integer
        For cntloop = 0 To SymbolColl.Count - 1
            ObjectId = SymbolColl.Values(cntloop)
            ' For each placed symbol, balloons found by its handle have their xdata pointed at
            ' that handle, then the symbol gets a fresh item ID and is added to the active system.
            Dim IDBalloonColl As ObjectIdCollection = SymbolObjects.GetSymbolBalloonIDs(oDocTrans, ObjectId.Handle)
            If IDBalloonColl.Count > 0 Then
                For Each tempID As Object In IDBalloonColl
                    SymbolObjects.ChangeXdataToBalloon(tempID, ObjectId.Handle)
                Next
            End If
            HyDrawObjectsManager.AssignItemID(ObjectId, "", "")
            HyDrawObjectsManager.UpdateActiveHyDrawSystem(ObjectId, Nothing, Nothing)
        Next
        ' Runs only after every symbol has relinked its balloons, so the cleanup sees the final
        ' links.
        SymbolObjects.DeleteAllUnUsedBalloons()
        SymbolObjects.DeletemultipleItemIDBallonOfEnvelopeForExplodedSubsystem()

        ' The port, connection-text and envelope-text relinking all work from the source-handle
        ' keys gathered above, and run before the envelope balloons are redrawn.
        UpdatePortInformation(oDocTrans, oDocument, EnvelopeColl, PortColl)
        BlockObjects.ChangeDisplayTextHandleOfConnectionLines_New(ConnectionLineColl, ConnectionLineDisplayTextColl)
        SymbolObjects.ChangeDisplayTextHandleOfEnvelopes(EnvelopeColl, EnvelopeDisplayTextColl)

        ' Envelopes are finished last: balloons redrawn, then a new item ID and an update of the
        ' active system.
        For cntloop = 0 To EnvelopeColl.Count - 1
            tempEnt = oDocTrans.GetObject(EnvelopeColl.Values(cntloop), OpenMode.ForWrite)
            SymbolObjects.ReDrawEnvelopeBalloons(oDocTrans, tempEnt, False)
            tempEnt.Dispose()
            HyDrawObjectsManager.AssignItemID(EnvelopeColl.Values(cntloop), "", "")
            HyDrawObjectsManager.UpdateActiveHyDrawSystem(EnvelopeColl.Values(cntloop), Nothing, Nothing)
        Next
        If PortIDColl.Count > 0 Then
            HyDrawObjectsManager.UpdateActiveHyDrawSystem(PortIDColl, False)
        End If
    End Sub
    ''' <summary>
    ''' Rotates the geometry inside the reference's block definition about the definition origin,
    ''' keeps text and attributes at their previous angle, and re-centres each text on the spot its
    ''' rotated box would have occupied. The reference's own attributes are swung about the
    ''' reference's centre instead. The transaction must be writable and blkRef must be open for
    ''' write, since its definition id, attributes and position are changed.
    ''' </summary>
    Public Sub RotateSymbol(ByVal acTrans As Transaction, ByVal blkRef As BlockReference, ByVal RotationAngle As Double)
        Dim acBlkTblRec As BlockTableRecord = DirectCast(acTrans.GetObject(blkRef.BlockTableRecord, OpenMode.ForRead), BlockTableRecord)
        Dim oDoc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim maxPt As Point3d = blkRef.GeometryExtentsBestFit.MaxPoint
        Dim minPt As Point3d = blkRef.GeometryExtentsBestFit.MinPoint
        ' Midpoint of the best-fit extents, taken before anything changes; it is the pivot for the
        ' reference's own attributes. Example: min (0,0), max (10,4) gives (5,2).
        Dim center As Point3d = New Point3d(minPt.X + ((maxPt.X - minPt.X) / 2), minPt.Y + ((maxPt.Y - minPt.Y) / 2), 0)
        ' When more than one reference uses this definition, a copy is made, given a GUID name and
        ' assigned to blkRef alone, so the other references keep their geometry.
        If acBlkTblRec.GetBlockReferenceIds(True, False).Count > 1 Then
            Dim DB As Database = oDoc.Database.Wblock(acBlkTblRec.ObjectId)
            Dim newID As ObjectId = oDoc.Database.Insert(String.Empty, DB, True)
            blkRef.BlockTableRecord = newID
            acBlkTblRec = DirectCast(acTrans.GetObject(newID, OpenMode.ForWrite), BlockTableRecord)
            acBlkTblRec.Name = Guid.NewGuid.ToString
            DB.Dispose()
        End If

        If acBlkTblRec.IsWriteEnabled = False Then acBlkTblRec.UpgradeOpen()
        Dim RotationPoint As Point3d
        RotationPoint = New Point3d(0, 0, 0)
        RotationAngle = RotationAngle
        ' Rotation about the Z axis through the definition origin, which is where the block's
        ' insertion point lies in block space.
        Dim oMatrix3d As Matrix3d = Matrix3d.Rotation(RotationAngle, New Vector3d(0, 0, 1), RotationPoint)

        'Loop through all symbol entities and rotate everything by the rotation angle
        Dim EntCollEnum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator()
        While EntCollEnum.MoveNext
            Dim TempEnt As Entity, acAttRef As AttributeReference
            TempEnt = acTrans.GetObject(EntCollEnum.Current, OpenMode.ForWrite)
            ' Everything except attribute references is rotated whole; among text, only a DBText
            ' whose string is exactly "?" is then set back to rotation 0 so it reads horizontally.
            If Not (TypeOf (TempEnt) Is AttributeReference) Then
                TempEnt.TransformBy(oMatrix3d)
                If TypeOf (TempEnt) Is BlockReference Then
                    Dim blkrefObj As BlockReference = DirectCast(TempEnt, BlockReference)
                    Dim attags As New Collection
                    For Each ObjID As ObjectId In blkrefObj.AttributeCollection
                        acAttRef = acTrans.GetObject(ObjID, OpenMode.ForWrite)
                        If acAttRef.TextString.Trim() <> String.Empty Then

                        End If
                    Next
                ElseIf TypeOf (TempEnt) Is MText Then
                    Dim mTextObj As MText = DirectCast(TempEnt, MText)
                    If mTextObj.Text.Trim() <> String.Empty Then
                        Try
                        Catch ex As Exception

                        End Try
                    End If
                ElseIf TypeOf (TempEnt) Is DBText Then
                    Dim dbTextObj As DBText = DirectCast(TempEnt, DBText)
                    If dbTextObj.TextString.Trim() <> String.Empty Then
                        Try
                            If dbTextObj.TextString = "?" Then
                                dbTextObj.Rotation = 0
                            End If
                        Catch ex As Exception
                        End Try
                    End If
                End If
            Else
                Dim acAttRef2 As AttributeReference = DirectCast(TempEnt, AttributeReference)
                ' Example: an attribute at rotation 0 rotated by pi/2 ends at pi/2 after the
                ' transform, and subtracting the angle brings it back to 0; the box-centre shift
                ' then puts the upright text where the rotated text was centred.
                If acAttRef2.Tag.ToUpperInvariant() <> ItemIDTag Then
                    acAttRef2.TransformBy(oMatrix3d)
                    If acAttRef2.TextString.Trim() <> String.Empty Then
                        Dim beforext As Extents3d = acAttRef2.GeometricExtents
                        acAttRef2.Rotation -= RotationAngle
                        acAttRef2.Position = GetLocationAfterReset(acAttRef2.Position, beforext, acAttRef2.GeometricExtents)
                    End If
                End If
            End If
        End While

        Dim ocs As Matrix3d = oDoc.Editor.CurrentUserCoordinateSystem
        Dim cs As CoordinateSystem3d = ocs.CoordinateSystem3d

        ' Attributes of the reference are orbited about the reference centre in the current UCS Z
        ' axis, then given back their old rotation and re-centred; empty ones and the ITEM# tag
        ' (compared after Trim, case-sensitive) are skipped.
        For Each acObjAttID As ObjectId In blkRef.AttributeCollection
            Dim acAttRef As AttributeReference = acTrans.GetObject(acObjAttID, OpenMode.ForWrite)
            If acAttRef.TextString <> "" And acAttRef.Tag.Trim <> ItemIDTag Then
                Dim beforertn As Double = acAttRef.Rotation
                acAttRef.TransformBy(Matrix3d.Rotation(RotationAngle, cs.Zaxis, center))
                Dim beforext As Extents3d = acAttRef.GeometricExtents
                acAttRef.Rotation = beforertn
                acAttRef.Position = GetLocationAfterReset(acAttRef.Position, beforext, acAttRef.GeometricExtents)
            End If
        Next
        ' Points the reference at the record that was edited, which is the GUID-named copy when
        ' one was made.
        blkRef.BlockTableRecord = acBlkTblRec.ObjectId
        acBlkTblRec.Dispose()


        Dim maxPt2 As Point3d = blkRef.GeometryExtentsBestFit.MaxPoint
        Dim minPt2 As Point3d = blkRef.GeometryExtentsBestFit.MinPoint
        Dim blkrefext As Extents3d = blkRef.GeometricExtents
        blkRef.Position = GetLocationAfterReset(blkRef.Position, blkrefext, blkRef.GeometricExtents)
    End Sub

    ''' <summary>
    ''' Finds the centre of each extents box (midpoint of min and max, Z set to 0) and returns
    ''' LocationPoint moved by the vector from the after-centre to the before-centre. Example:
    ''' before (0,0)-(4,2) has centre (2,1), after (1,1)-(3,5) has centre (2,3), so (5,5) becomes
    ''' (5,3); Z is never changed.
    ''' </summary>
    Private Function GetLocationAfterReset(ByVal LocationPoint As Point3d, ByVal ExtentsBefore As Extents3d, ByVal ExtentsAfter As Extents3d) As Point3d
        Dim maxPt2 As Point3d = ExtentsBefore.MinPoint
        Dim minPt2 As Point3d = ExtentsBefore.MaxPoint
        Dim center2 As Point3d = New Point3d(maxPt2.X + ((minPt2.X - maxPt2.X) / 2), maxPt2.Y + ((minPt2.Y - maxPt2.Y) / 2), 0)

        maxPt2 = ExtentsAfter.MinPoint
        minPt2 = ExtentsAfter.MaxPoint
        Dim center3 As Point3d = New Point3d(maxPt2.X + ((minPt2.X - maxPt2.X) / 2), maxPt2.Y + ((minPt2.Y - maxPt2.Y) / 2), 0)

        Dim VectorMoved As Vector3d = center3.GetVectorTo(center2)
        Dim MatrixA As Matrix3d = Matrix3d.Displacement(VectorMoved)
        GetLocationAfterReset = LocationPoint.TransformBy(MatrixA)
    End Function

    ''' <summary>
    ''' Reads the symbol drawing into a side database and inserts it as a temporary block definition
    ''' so the preview can show it. It collects the model-space ids, gets the insertion point, and
    ''' then erases the temporary definition inside a locked document transaction. If not cancelled,
    ''' it clones the entities into model space and relinks them there. A missing file exits with
    ''' the default False; otherwise True is returned, including after a cancelled pick.
    ''' </summary>
    Public Function InsertStack(ByVal drawingPath As String) As Boolean
        Dim msResultString As String
        Dim ResultBoolean As Boolean
        With ObjCutility

            'Check if file exist
            If IO.File.Exists(drawingPath) = False Then
                msResultString = oResManager.GetString("DrawingFileNotExistOrUsingAHyDrawEvalVersion.")
                Exit Function
            End If
            'Apply the scale factor
            With ObjSettingsutility
                If .DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.kImperial Then
                    ScaleFactor = Math.Round((1 / 25.4), 6)
                Else
                    ScaleFactor = 1
                End If
            End With

            'Generate the New BlockName when stamping Symbol
            mvarInsertedBlockName = Guid.NewGuid.ToString()

            Dim NewBlkDefId As ObjectId, DrawingBasePoint As Point3d
            Dim ptInsert As Point3d
            Dim acIdMap As New IdMapping
            Dim EntitiesIDColl As New ObjectIdCollection
            ' Database(False, True) starts with no default content and no document; ReadDwgFile
            ' fills it from the file with shared read access.
            Using NewSymbolDB As New Database(False, True)
                NewSymbolDB.ReadDwgFile(drawingPath, IO.FileShare.Read, True, "")
                ' This definition only serves the preview and is erased again in the document
                ' transaction below, whether or not the user cancels.
                NewBlkDefId = oDocument.Database.Insert(String.Empty, NewSymbolDB, True)

                '1.Get the entity's Id from the symbol drawing
                Using Mytrans As Transaction = NewSymbolDB.TransactionManager.StartTransaction
                    Dim acBlkTbl As BlockTable = DirectCast(Mytrans.GetObject(NewSymbolDB.BlockTableId, OpenMode.ForRead), BlockTable)
                    Dim acBlkTblRec As BlockTableRecord = DirectCast(Mytrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead), BlockTableRecord)
                    Dim entList As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator()
                    Dim tempEnt As Entity
                    While entList.MoveNext()
                        tempEnt = Mytrans.GetObject(entList.Current, OpenMode.ForRead)
                        EntitiesIDColl.Add(tempEnt.ObjectId)
                    End While
                    Mytrans.Commit()
                    ' The source drawing's base point; UpdateEntityMaping moves it onto ptInsert.
                    DrawingBasePoint = NewSymbolDB.Insbase
                    Dim bCancel As Boolean = False
                    ptInsert = New Point3d(0, 0, 0)
                    ' When the preview pick fails, bCancel skips the cloning; the point read
                    ' afterwards is then never used.
                    If AskInsertionPoint Then
                        Dim SymbolPreview As New SymbolPreview(mvarInsertedBlockName, ScaleFactor, False, False, False, False)
                        If SymbolPreview.DoGetPoint(NewBlkDefId) = False Then
                            bCancel = True
                        End If
                        ptInsert = SymbolPreview.InSertionPoint
                        SymbolPreview = Nothing
                    Else
                        ptInsert = New Point3d(InsertPointX, InsertPointY, 0)
                    End If

                    ' The document is locked for writing so the erase and cloning can modify its
                    ' database from the add-in.
                    Using Docklock As DocumentLock = oDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
                        Using trans As Transaction = oDocument.Database.TransactionManager.StartTransaction()
                            Dim acBlkTbl2 As BlockTable = trans.GetObject(oDocument.Database.BlockTableId, OpenMode.ForRead)
                            Dim acBlkTblRec2 As BlockTableRecord = trans.GetObject(acBlkTbl2(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                            Dim NewBlkDefRec As BlockTableRecord = DirectCast(trans.GetObject(NewBlkDefId, OpenMode.ForWrite), BlockTableRecord)
                            NewBlkDefRec.Erase()
                            NewBlkDefRec.DowngradeOpen()
                            NewBlkDefRec = Nothing
                            If bCancel = False Then
                                'Clone entities to Model and get Id map
                                oDocument.Database.WblockCloneObjects(EntitiesIDColl, acBlkTblRec2.ObjectId, acIdMap, DuplicateRecordCloning.Ignore, False)
                                UpdateEntityMaping(trans, EntitiesIDColl, acIdMap, DrawingBasePoint, ptInsert)
                            End If
                            ' Committed even on cancel, so the erase of the temporary definition
                            ' is always kept.
                            trans.Commit()
                        End Using
                    End Using
                End Using
            End Using
            ResultBoolean = True
        End With
        Return ResultBoolean
    End Function

End Class
