Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Colors
Imports System.Math
Imports System.IO

Imports HyDrawCAD_Connections
Imports System.Runtime.InteropServices.Marshal
Imports VestLocalization
Imports HyDrawCAD2024_Utility
Imports HydrawAutoCAD
Imports HyDrawSystem
Imports System.Xml.Serialization
Imports CalvaTec
Imports Autodesk.AutoCAD.Internal

Partial Public Class CInsertSymbol

#Region "Variable Declaration"

    'Resource manager
    'Utility functions
    'Settings 


#End Region

#Region "Functions"


    ''' <summary>
    ''' Returns False only when the drawing file is missing. Otherwise it returns True, including
    ''' when the user cancels the point pick, because the erase of the temporary record is still
    ''' committed.
    ''' </summary>
    Public Function InsertStack_1(ByVal drawingPath As String) As Boolean
        Dim oEditor As Editor = oDocument.Editor
        Dim sError As String

        ' The existence check comes before any database or lock work, so a bad path leaves the
        ' open drawing untouched.
        With ObjCutility
            If Not System.IO.File.Exists(drawingPath) Then sError = oResManager.GetString("DrawingFileNotExistOrUsingAHyDrawEvalVersion.") : GoTo err
        End With

        With ObjSettingsutility
            ' Only DrawingUnit 1 triggers the millimetre-to-inch factor; any other value keeps
            ' coordinates unchanged.
            If .DrawingUnit = Settings.EnumUnitType.kImperial Then
                ScaleFactor = Round((1 / 25.4), 6)
            Else
                ScaleFactor = 1
            End If
        End With

        'Provide a unique name to the drawing with block being inserted.
        mvarInsertedBlockName = System.Guid.NewGuid.ToString

        Dim oDb As Database = oDocument.Database


        ' The document is locked before the transaction starts, so both Using blocks release in
        ' reverse order, with the transaction ending before the lock.
        Using oDocumentLock As DocumentLock = oDocument.LockDocument()
            Using oTransaction As Transaction = oDocument.Database.TransactionManager.StartTransaction()

                'Open the Block table for read
                Dim acBlkTbl As BlockTable
                acBlkTbl = oTransaction.GetObject(oDocument.Database.BlockTableId, _
                                             OpenMode.ForRead)

                'Open theModel space Block table record for write
                Dim acBlkTblRec As BlockTableRecord
                acBlkTblRec = DirectCast(oTransaction.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), _
                                                         OpenMode.ForWrite), BlockTableRecord)

                'first create Blockref
                Using oDatabase As New Autodesk.AutoCAD.DatabaseServices.Database(False, True)
                    Dim oBlkref As BlockTableRecord
                    Dim ObjId As ObjectId
                    Dim oExistingSymbolInsertionPoint As Point3d
                    ' The side database is created without a default drawing and read with shared
                    ' read access, so the source file is not held exclusively while it is read.
                    oDatabase.ReadDwgFile(drawingPath, FileShare.Read, True, "")

                    ' Copies the source model space into the current drawing as a new block table
                    ' record and returns that record's id. The record exists only so the preview
                    ' has something to show, and it is erased further down.
                    ObjId = oDocument.Database.Insert(String.Empty, oDatabase, True)
                    ' Gathers the ids of every entity in the source model space. These are the
                    ' objects later cloned one by one into the current model space.
                    Dim oObjColl As New Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection
                    Using oTrans As Transaction = oDatabase.TransactionManager.StartTransaction

                        Dim acBlkTbl1 As BlockTable
                        acBlkTbl1 = oTrans.GetObject(oDatabase.BlockTableId, _
                                                     OpenMode.ForRead)

                        'Open theModel space Block table record for read
                        Dim acblkTblRec1 As BlockTableRecord
                        acblkTblRec1 = DirectCast(oTrans.GetObject(acBlkTbl1(BlockTableRecord.ModelSpace), _
                                                                 OpenMode.ForRead), BlockTableRecord)
                        Dim ParentEnum As BlockTableRecordEnumerator
                        ParentEnum = acblkTblRec1.GetEnumerator
                        Dim ent As Entity

                        While (ParentEnum.MoveNext)
                            ent = oTrans.GetObject(ParentEnum.Current, OpenMode.ForRead)
                            oObjColl.Add(ent.ObjectId)
                        End While

                        ' The source transaction only read objects, so committing it just closes
                        ' them; the gathered ids stay valid while the side database lives.
                        oTrans.Commit()

                        ' The source drawing's base point is the reference that gets moved onto
                        ' the chosen insertion point.
                        oExistingSymbolInsertionPoint = oDatabase.Insbase
                        Dim oIsCancelButtonPressed As Boolean = False
                        Dim oInsertionPoint As New Point3d
                        ' With AskInsertionPoint set, the user picks the point while the preview
                        ' follows the cursor. DoGetPoint returns False when the pick is cancelled.
                        If AskInsertionPoint Then
                            'Display Image while picking insertion point
                            Dim oSymbolPreview As New SymbolPreview(mvarInsertedBlockName, ScaleFactor, False, False, False, False)
                            Dim oResult As Boolean = oSymbolPreview.DoGetPoint(ObjId)
                            If oResult = False Then
                                oIsCancelButtonPressed = True
                            End If
                            oInsertionPoint = oSymbolPreview.InSertionPoint
                            oSymbolPreview = Nothing
                        Else
                            ' Without a pick, the point comes from InsertPointX and InsertPointY,
                            ' and Z is forced to 0.
                            oInsertionPoint = New Point3d(InsertPointX, InsertPointY, 0)
                        End If
                        ' The temporary preview record is erased whether or not the pick was
                        ' cancelled, so no leftover block definition remains in the drawing.
                        oBlkref = oTransaction.GetObject(ObjId, OpenMode.ForWrite)
                        oBlkref.Erase()
                        oBlkref.DowngradeOpen()
                        oBlkref = Nothing


                        ' Entities are cloned only after a confirmed point. A cancelled pick
                        ' leaves just the erased preview record, committed below.
                        If Not oIsCancelButtonPressed Then 'If escape key prerssed during insertion point
                            'Insert the new block into the current drawing
                            'Clone the objects from existing block
                            Dim oIdMap As New IdMapping
                            ' Deep-clones the source entities into the current model space.
                            ' DuplicateRecordCloning.Ignore keeps existing layers, styles and
                            ' other named records rather than overwriting them from the symbol
                            ' file. oIdMap records each source id against its new id.
                            oDb.WblockCloneObjects(oObjColl, acBlkTblRec.ObjectId, oIdMap, DuplicateRecordCloning.Ignore, False)
                            ' Hands the source ids, the id map, the source base point and the
                            ' chosen point to UpdateEntityMaping, which does the placement for
                            ' this path.
                            UpdateEntityMaping(oTransaction, oObjColl, oIdMap, oExistingSymbolInsertionPoint, oInsertionPoint)

                        End If
                    End Using
                End Using

                ' The outer transaction is committed only here, so the erase and the clones become
                ' part of the drawing together.
                oTransaction.Commit()
                Return True

            End Using
        End Using
err:
        Return False
    End Function


    ''' <summary>
    ''' Does the same insert as InsertStack_1 but places the entities itself. It also reconnects
    ''' balloons to their symbols and labels to their connection lines after cloning, because
    ''' cloning gives every entity a new handle.
    ''' </summary>
    Public Function InsertStack_O(ByVal drawingPath As String) As Boolean
        Dim oEditor As Editor = oDocument.Editor
        Dim sError As String

        With ObjCutility
            If Not System.IO.File.Exists(drawingPath) Then sError = oResManager.GetString("DrawingFileNotExistOrUsingAHyDrawEvalVersion.") : GoTo err
        End With

        With ObjSettingsutility
            If .DrawingUnit = Settings.EnumUnitType.kImperial Then
                ScaleFactor = Round((1 / 25.4), 6)
            Else
                ScaleFactor = 1
            End If
        End With
        ' The side database is created without a default drawing so that ReadDwgFile can fill it.
        ' It is disposed explicitly after the inner block instead of through Using.
        Dim oDatabase As New Autodesk.AutoCAD.DatabaseServices.Database(False, True)
        Dim oDB As Database = oDocument.Database
        Dim oDocumentLock As DocumentLock = oDocument.LockDocument()
        Dim Trans As Transaction = oDB.TransactionManager.StartTransaction()
        Try
            'Open the Block table for read
            Dim acBlkTbl As BlockTable
            acBlkTbl = Trans.GetObject(oDB.BlockTableId, _
                                         OpenMode.ForRead)

            'Open theModel space Block table record for write
            Dim acBlkTblRec As BlockTableRecord
            acBlkTblRec = DirectCast(Trans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), _
                                                     OpenMode.ForWrite), BlockTableRecord)

            'Provide a unique name to the drawing with block being inserted.
            mvarInsertedBlockName = System.Guid.NewGuid.ToString

            ' Reads the symbol file with shared read access. The temporary block name is set just
            ' before this call, so the preview below gets this call's name.
            oDatabase.ReadDwgFile(drawingPath, FileShare.Read, True, "")

            Dim oExistingSymbolInsertionPoint As Point3d

            ' The base point of the source drawing becomes the start of the move vector computed
            ' after cloning.
            oExistingSymbolInsertionPoint = oDatabase.Insbase
            ' Creates the temporary record used by the preview. It is erased again before any
            ' cloning happens.
            Dim ObjId As ObjectId = oDB.Insert(String.Empty, oDatabase, True)
            Dim oObjColl As New Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection
            Dim oTrans As Transaction = oDatabase.TransactionManager.StartTransaction

            Dim acBlkTbl1 As BlockTable
            acBlkTbl1 = oTrans.GetObject(oDatabase.BlockTableId, _
                                         OpenMode.ForRead)

            'Open theModel space Block table record for read
            Dim acblkTblRec1 As BlockTableRecord
            acblkTblRec1 = DirectCast(oTrans.GetObject(acBlkTbl1(BlockTableRecord.ModelSpace), _
                                                     OpenMode.ForRead), BlockTableRecord)
            Dim ParentEnum As BlockTableRecordEnumerator
            ParentEnum = acblkTblRec1.GetEnumerator
            Dim ent As Entity

            Try
                Dim oSymbolProperty As New SymbolProperty(oDocument)
                Dim oConnectionProperty As New ConnectionProperties(oDocument)

                ' Every model space entity of the source drawing is collected, whatever its kind.
                ' Classification happens later, on the cloned copies.
                While (ParentEnum.MoveNext)
                    ent = oTrans.GetObject(ParentEnum.Current, OpenMode.ForRead)
                    oObjColl.Add(ent.ObjectId)
                End While

                ' Stays False when the point is given by InsertPointX and InsertPointY, so that
                ' path always continues to cloning.
                Dim isCancelButtonPressed As Boolean = False
                Dim oInsertionPoint As Point3d

                ' The preview pick returns False on cancel. The preview's InSertionPoint is still
                ' read afterwards, but it is ignored once cancel is flagged.
                If AskInsertionPoint Then
                    'Display Image while picking insertion point
                    Dim oSymbolPreview As New SymbolPreview(mvarInsertedBlockName, ScaleFactor, False, False, False, False)
                    Dim oResult As Boolean = oSymbolPreview.DoGetPoint(ObjId)
                    If oResult = False Then
                        isCancelButtonPressed = True
                    End If
                    oInsertionPoint = oSymbolPreview.InSertionPoint
                    oSymbolPreview = Nothing
                Else
                    oInsertionPoint = New Point3d(InsertPointX, InsertPointY, 0)
                End If
                ' The temporary record is erased on both cancel and success, so the drawing keeps
                ' no extra block definition from the preview.
                Dim oBlkref As BlockTableRecord
                oBlkref = Trans.GetObject(ObjId, OpenMode.ForWrite)

                oBlkref.Erase()
                oBlkref.DowngradeOpen()
                oBlkref = Nothing


                ' Cloning, moving, scaling and relinking run only after a confirmed insertion
                ' point.
                If Not isCancelButtonPressed Then 'If escape key prerssed during insertion point
                    'Insert the new block into the current drawing
                    'Clone the objects from existing block
                    Dim oIdMap As New IdMapping
                    ' Duplicate named records such as layers and styles keep their current
                    ' definitions in this drawing. oIdMap pairs each source id with the id of its
                    ' copy.
                    oDB.WblockCloneObjects(oObjColl, acBlkTblRec.ObjectId, oIdMap, DuplicateRecordCloning.Ignore, False)

                    ' Each map holds source-id to clone-id pairs for one kind of entity: symbols,
                    ' connection lines and connection display texts. The relinking steps below
                    ' need both sides of each pair.
                    Dim oSymbolIdColl As New IdMapping
                    Dim oConnectionLineIdColl As New IdMapping
                    Dim oDisplayTextIdColl As New IdMapping
                    ' The displacement carries the source base point onto the chosen point.
                    ' Scaling then runs about that same point, so the base point stays where the
                    ' user picked it. Example with base (0,0,0), pick (100,50,0) and factor
                    ' 0.03937: a point at (254,0) moves to (354,50), then scales to about
                    ' (110,50).
                    Dim oVector As Vector3d = oExistingSymbolInsertionPoint.GetVectorTo(oInsertionPoint)
                    Dim oMatrix3d As Matrix3d = Matrix3d.Displacement(oVector)
                    ' When the factor is 1 the scaling matrix is the identity, so non-metric
                    ' drawings are only moved.
                    Dim oMatrixScale As Matrix3d = Matrix3d.Scaling(ScaleFactor, oInsertionPoint)
                    For Each oSourceId As ObjectId In oObjColl
                        Dim oIdPair As IdPair = oIdMap.Item(oSourceId)
                        Dim oEntity As Entity = Trans.GetObject(oIdPair.Value, OpenMode.ForWrite)
                        ' Each clone falls into at most one group, checked in this order: symbol,
                        ' then connection line, then display text. Other entities are moved and
                        ' scaled but not relinked.
                        If oSymbolProperty.IsValidSymbol(oEntity) Then
                            oSymbolIdColl.Add(oIdMap.Item(oSourceId))
                        ElseIf oConnectionProperty.IsValidConnectionLine(oEntity) Then
                            oConnectionLineIdColl.Add(oIdMap.Item(oSourceId))
                        ElseIf oConnectionProperty.IsValidConnectionDisplayText(oEntity) Then
                            oDisplayTextIdColl.Add(oIdMap.Item(oSourceId))
                        End If
                        ' The move must come before the scale. Scaling about the insertion point
                        ' first would shrink the offsets from the wrong origin and misplace the
                        ' symbol.
                        oEntity.TransformBy(oMatrix3d)
                        oEntity.TransformBy(oMatrixScale)
                        ' Each clone is downgraded and disposed as soon as it is transformed, so
                        ' no entity stays open for write during the relinking loops.
                        oEntity.DowngradeOpen()
                        oEntity.Dispose()
                    Next

                    ' Balloons still hold the symbol handle from the source file. Each one is
                    ' rewritten to the handle of the cloned symbol so that it follows its new
                    ' owner.
                    For Each oIdPair2 As Autodesk.AutoCAD.DatabaseServices.IdPair In oSymbolIdColl
                        Dim oBalloonIDs As Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection
                        ' The lookup uses the Key side of the pair, the source symbol's handle,
                        ' because that is the value the balloons were saved with.
                        oBalloonIDs = oSymbolProperty.GetSymbolBalloonIDs(Trans, oIdPair2.Key.Handle)
                        For Each strBalloonID As ObjectId In oBalloonIDs
                            ' Writes the clone's handle, taken from the Value side of the pair,
                            ' into the balloon's xdata.
                            oSymbolProperty.ChangeXdataToBalloon(strBalloonID, oIdPair2.Value.Handle)
                        Next
                    Next
                    ' Connection lines and their display texts are relinked as groups, using the
                    ' source-to-clone pairs collected in the classification loop.
                    oConnectionProperty.ChangeDisplayTextHandleOfConnectionLines(oConnectionLineIdColl, oDisplayTextIdColl)
                    oConnectionProperty = Nothing
                End If
                oTrans.Commit()
            Catch ex As Exception
                oTrans.Abort()
                ' Handed on, so the outer Catch aborts the partial insert and returns False.
                Throw
            Finally
                oTrans.Dispose()
            End Try
            oDatabase.Dispose()
            Trans.Commit()
            Return True
        Catch

            Trans.Abort()

            Return False
        Finally
            oDocumentLock.Dispose()
            Trans.Dispose()
        End Try
err:
        Return False

    End Function

    ''' <summary>
    ''' Reads the display settings XML on every call and returns the CheckStatus of the first entry
    ''' whose InternalName matches. It returns False when the file is missing, cannot be parsed, or
    ''' has no matching entry.
    ''' </summary>
    Private Function CheckVisiblity(ByVal intrnlName As String, ByVal type As Boolean) As Boolean
        Dim oDisSettings As New DisplaySettings
        Try
            ' Deserializes the whole DisplaySettings object from the file named by
            ' DispSettingsFile.
            Dim oSerializer As New XmlSerializer(GetType(DisplaySettings))
            Dim oFilePath As String = ObjCutility.DispSettingsFile
            Dim oReader As StreamReader = Nothing
            Dim oDisplaySettingProperty() As oProperty
            Dim oDisplayBalloonProperty() As oProperty

            oReader = New StreamReader(oFilePath)
            oDisSettings = oSerializer.Deserialize(oReader)
            oReader.Close()
            ' Properties(0) holds the general display entries and Properties(1) holds the balloon
            ' entries.
            If oDisSettings.Properties IsNot Nothing Then
                ' If the file has only one Properties entry, the index error is swallowed here.
                ' The balloon array stays Nothing, so balloon lookups return False.
                Try
                    oDisplaySettingProperty = oDisSettings.Properties(0).DisplayProperty
                    oDisplayBalloonProperty = oDisSettings.Properties(1).DisplayProperty
                Catch
                End Try

                ' When type is True the balloon list is searched; otherwise the general display
                ' list is searched.
                If type = True Then
                    If Not IsNothing(oDisplayBalloonProperty) Then
                        For i As Integer = 0 To oDisplayBalloonProperty.Length - 1
                            If oDisplayBalloonProperty(i).InternalName = intrnlName Then
                                Return oDisplayBalloonProperty(i).CheckStatus
                            End If
                        Next
                    End If
                Else
                    If Not IsNothing(oDisplaySettingProperty) Then
                        For i As Integer = 0 To oDisplaySettingProperty.Length - 1
                            If oDisplaySettingProperty(i).InternalName = intrnlName Then
                                Return oDisplaySettingProperty(i).CheckStatus
                            End If
                        Next
                    End If
                End If

            End If

        Catch ex As Exception
        End Try
        ' Reached on any exception as well as on no match, so callers cannot tell a hidden item
        ' from an unreadable settings file.
        Return False
    End Function

    ''' <summary>
    ''' For each port block reference, reads the EnvelopeData xdata and rewrites it so that it
    ''' points at the envelope through that envelope's handle. The port's position and alignment
    ''' values are carried over.
    ''' </summary>
    Private Sub UpdatePortInformation(ByVal oTrans As Transaction, ByVal acDoc As Document, ByVal EnvelopeIDMapping As Dictionary(Of String, ObjectId), ByVal PortIdMapping As Dictionary(Of String, ObjectId))
        Dim oObjID As ObjectId
        Dim oPortBlkRef As BlockReference
        Dim envelopeName As String = String.Empty
        Dim distFromLeft As Integer = 0
        Dim oResultBuffer As ResultBuffer
        Dim PortAlignment As Boolean
        ' Ports are visited in dictionary order. Each one is opened for read in the caller's
        ' transaction and upgraded later, in UpdateEnvInfoInPort.
        For index As Integer = 0 To PortIdMapping.Count - 1
            oObjID = PortIdMapping.Values(index)
            oPortBlkRef = oTrans.GetObject(oObjID, OpenMode.ForRead)
            ' Null when the port has no EnvelopeData xdata; the xdata loop is then skipped.
            oResultBuffer = oPortBlkRef.GetXDataForApplication("EnvelopeData")
            If (oResultBuffer IsNot Nothing) Then
                ' These are standard DXF xdata group codes: 1000 is a string, 1040 a real and 1041
                ' a distance. They carry the envelope name, the distance from the left and the
                ' alignment.
                For Each oRB As Autodesk.AutoCAD.DatabaseServices.TypedValue In oResultBuffer
                    If oRB.TypeCode = 1000 Then
                        envelopeName = oRB.Value.ToString
                    End If
                    If oRB.TypeCode = 1040 Then
                        distFromLeft = oRB.Value
                    End If
                    If oRB.TypeCode = 1041 Then
                        PortAlignment = oRB.Value
                    End If
                Next
            End If
            ' Every port is linked to the first id in EnvelopeIDMapping, whatever envelope name
            ' its own xdata held.
            UpdateEnvInfoInPort(acDoc, oPortBlkRef, EnvelopeIDMapping.Values(0), distFromLeft, PortAlignment)
        Next
    End Sub

    ''' <summary>
    ''' Replaces the port's EnvelopeData xdata with four items: the app name, the envelope handle
    ''' value, the position and the alignment flag. The work runs in its own transaction.
    ''' </summary>
    Private Sub UpdateEnvInfoInPort(ByVal acDoc As Document, ByVal SymbolBlockRef As BlockReference, ByVal oEnvelopeID As ObjectId, ByVal Positon As String, ByVal PortAlignment As Boolean)

        Dim oTransaction As Transaction
        ' This transaction is the top one while it is open, so the RegAppTableId.GetObject call
        ' below opens the table through it.
        oTransaction = acDoc.Database.TransactionManager.StartTransaction()
        Try

            ' The first item must be the registered app name, because AutoCAD groups xdata by app.
            ' The RegApp check below reads that first item.
            Dim oResultBuffer As New ResultBuffer
            oResultBuffer.Add(New TypedValue(Autodesk.AutoCAD.DatabaseServices.DxfCode.ExtendedDataRegAppName, "EnvelopeData"))
            oResultBuffer.Add(New TypedValue(Autodesk.AutoCAD.DatabaseServices.DxfCode.ExtendedDataAsciiString, oEnvelopeID.Handle.Value.ToString()))
            oResultBuffer.Add(New TypedValue(Autodesk.AutoCAD.DatabaseServices.DxfCode.ExtendedDataReal, CDbl(Positon)))
            oResultBuffer.Add(New TypedValue(Autodesk.AutoCAD.DatabaseServices.DxfCode.ExtendedDataDist, If(PortAlignment, 1.0, 0.0)))

            ' AutoCAD rejects xdata for an app name missing from the RegApp table, so the name is
            ' added here the first time.
            Dim oRegAppTable As RegAppTable = CType(acDoc.Database.RegAppTableId.GetObject(OpenMode.ForWrite), RegAppTable)
            If oRegAppTable.Has(oResultBuffer.AsArray()(0).Value) = False Then
                Dim oRegAppTableRecord As New RegAppTableRecord
                oRegAppTableRecord.Name = CType(oResultBuffer.AsArray()(0).Value, String)

                oRegAppTable.Add(oRegAppTableRecord)
                oTransaction.AddNewlyCreatedDBObject(oRegAppTableRecord, True)
            End If


            ' The caller opened the port for read, so it must be upgraded before its XData can be
            ' set.
            SymbolBlockRef.UpgradeOpen()
            SymbolBlockRef.XData = oResultBuffer

            ' On any error the transaction is aborted, and the screen is still refreshed in
            ' Finally.
            oTransaction.Commit()
        Catch ex As Exception
            oTransaction.Abort()
        Finally
            oTransaction.Dispose()
            acDoc.Editor.UpdateScreen()
        End Try
    End Sub


    ''' <summary>
    ''' Gives every accessory of a symbol an item ID, then saves the accessories back onto the
    ''' entity. The ID is either drawn from the drawing-wide counters or derived from the parent
    ''' symbol's own item ID. Any exception is swallowed, and in that case the accessories are not
    ''' saved.
    ''' </summary>
    Private Sub AssignAccessoryItemID(ByVal acTrans As Transaction, ByVal oEntity As Entity, ByVal drgSetting As Settings, ByVal oSymbolProp As SymbolProperty)

        Try

            Dim oAccessories As HyDrawSystem.Accessories
            ' Symbols without accessories skip all numbering and saving.
            oAccessories = oSymbolProp.ReadAccessory(oEntity)
            If oAccessories.Count > 0 Then
                ' When DisplayAccessoryItemIDAsPerComponent is False, each accessory gets its own
                ' new ID. Otherwise IDs are built from the parent's ID in the Else branch.
                If drgSetting.DisplayAccessoryItemIDAsPerComponent = False Then
                    For i As Integer = 0 To oAccessories.Count - 1
                        ' With grouping by component code, the ID is the component code followed
                        ' by the next number that CUtility gives for that component type and code.
                        If drgSetting.GroupByComponentCode = True Then
                            Dim oComponentCode As String = oAccessories.Item(i).ComponentCode
                            ' The counter is read from the document each time. Two accessories
                            ' with the same code get distinct numbers only if the last-used value
                            ' is saved between them.
                            Dim oNewItemIDComponentCode As String = CUtility.GetNewItemIDComponentCode(oDocument, oAccessories.Item(i).ComponentType, oComponentCode)
                            oAccessories.Item(i).ItemID.Value = oComponentCode & oNewItemIDComponentCode
                            If drgSetting.DisplayAccessoryItemID = True Then
                                oSymbolProp.AddAccessoryItemIDText(oEntity.Id, i, oComponentCode & oNewItemIDComponentCode, drgSetting.ItemIDTextSize, True)
                                oSymbolProp.DrawAccssryBalloon(acTrans, oEntity, oAccessories.Item(i).NameID, drgSetting.AccessoryBalloonType)

                                CUtility.SaveLastComponentCodeItemIDUsed(oDocument, oAccessories.Item(i).ComponentType, oComponentCode, oNewItemIDComponentCode)
                            End If
                        Else
                            ' Without grouping, the next drawing-wide item ID is used as it is.
                            Dim oNewItemID As String = CUtility.GetNewItemID(oDocument)
                            oAccessories.Item(i).ItemID.Value = oNewItemID
                            If drgSetting.DisplayAccessoryItemID = True Then
                                oSymbolProp.AddAccessoryItemIDText(oEntity.Id, i, oNewItemID, drgSetting.ItemIDTextSize, True)
                                oSymbolProp.DrawAccssryBalloon(acTrans, oEntity, oAccessories.Item(i).NameID, drgSetting.AccessoryBalloonType)

                                ' The last-used ID is saved only inside the display branch, so
                                ' with DisplayAccessoryItemID off the counter in the document is
                                ' not advanced.
                                CUtility.SaveLastItemIDUsed(oNewItemID, oDocument)
                            End If
                        End If
                    Next
                Else
                    ' The parent symbol's ID is the prefix for every accessory in this mode.
                    Dim OItemID As String = oSymbolProp.GetItemID(oEntity.Id)
                    For i As Integer = 0 To oAccessories.Count - 1
                        Dim oNewItemID As String = String.Empty
                        ' In Once mode the accessory's one-based position is appended, for example
                        ' parent P12 gives P12-1 and P12-2, or P12.1 and P12.2.
                        If drgSetting.AccessoryItemIDCount = Settings.EnumItemIDCount.Once Then
                            If drgSetting.ItemIDSeparator = Settings.EnumItemIDSeparator.kDash Then
                                oNewItemID = OItemID & "-" & CStr(i + 1)

                            ElseIf drgSetting.ItemIDSeparator = Settings.EnumItemIDSeparator.kDot Then
                                oNewItemID = OItemID & "." & CStr(i + 1)
                            End If
                        ElseIf drgSetting.AccessoryItemIDCount = Settings.EnumItemIDCount.Alternating Then
                            ' In Alternating mode a letter suffix is appended instead, for example
                            ' P12-A or P12.B.
                            If drgSetting.ItemIDSeparator = Settings.EnumItemIDSeparator.kDash Then
                                oNewItemID = OItemID & "-" & GetSuffixChar(i + 1)

                            ElseIf drgSetting.ItemIDSeparator = Settings.EnumItemIDSeparator.kDot Then
                                oNewItemID = OItemID & "." & CStr(GetSuffixChar(i + 1))
                            Else
                                ' For any other separator the letter is appended directly, as in
                                ' P12A.
                                oNewItemID = OItemID & CStr(GetSuffixChar(i + 1))
                            End If
                        ElseIf drgSetting.AccessoryItemIDCount = Settings.EnumItemIDCount.Multiple Then
                            ' In Multiple mode every accessory reuses the parent's ID unchanged.
                            oNewItemID = OItemID
                        End If

                        ' The ID is trimmed before it is stored and displayed.
                        oAccessories.Item(i).ItemID.Value = oNewItemID.Trim
                        If drgSetting.DisplayAccessoryItemID = True Then
                            oSymbolProp.AddAccessoryItemIDText(oEntity.Id, i, oNewItemID.Trim, drgSetting.ItemIDTextSize, True)
                            oSymbolProp.DrawAccssryBalloon(acTrans, oEntity, oAccessories.Item(i).NameID, drgSetting.AccessoryBalloonType)
                        End If
                    Next

                End If

                ' Saving comes after the loop, so the entity is updated once with all the new IDs.
                oSymbolProp.SaveAccessories(oEntity, oAccessories)
            End If
        Catch
        End Try

        oSymbolProp = Nothing
        drgSetting = Nothing
    End Sub

    ''' <summary>
    ''' Turns a one-based index into a letter suffix. Here 1 gives A, 26 gives Z, 27 gives AA, 28
    ''' gives AB and 53 gives AAA.
    ''' </summary>
    Private Function GetSuffixChar(ByVal Index As Integer) As String
        ' Chr(64 + Index) maps 1 to 26 onto A to Z. Callers pass i + 1, so Index is never below 1.
        If Index <= 26 Then
            Return Chr(64 + Index).ToString
        Else
            ' Each step of 26 adds one leading A and recurses on the remainder. The prefix is
            ' always A, so the sequence does not run on to BA.
            Return "A" & GetSuffixChar(Index - 26)
        End If
    End Function


    ''' <summary>
    ''' Gives a clean DrawingTempFolder beside the application directory. Anything already inside it
    ''' is deleted together with its subfolders, then the empty folder is created again.
    ''' </summary>
    Private Function ClearDrawingTempDir() As Boolean
        Dim oTempFolderPath As String
        oTempFolderPath = My.Application.Info.DirectoryPath
        oTempFolderPath = ObjCutility.UnqualifyPath(oTempFolderPath)
        oTempFolderPath = oTempFolderPath + "\" + "DrawingTempFolder"
        If System.IO.Directory.Exists(oTempFolderPath) Then
            ' The recursive delete throws if any file inside is locked, and that exception reaches
            ' the caller.
            Directory.Delete(oTempFolderPath, True)
        End If
        'create DrawingTempFolder
        Directory.CreateDirectory(oTempFolderPath)
        Return True
    End Function

    ''' <summary>
    ''' Builds the temp path from the same folder rule as ClearDrawingTempDir, returns it through
    ''' TempDrawingFilePath, and copies the drawing there.
    ''' </summary>
    Private Function CopyDrawingToTempDir(ByVal DrawingFilePath As String, ByVal DrawingName As String, ByRef TempDrawingFilePath As String) As Boolean
        Dim oTempFolderPath As String
        oTempFolderPath = My.Application.Info.DirectoryPath
        oTempFolderPath = ObjCutility.UnqualifyPath(oTempFolderPath)
        oTempFolderPath = oTempFolderPath + "\" + "DrawingTempFolder"
        TempDrawingFilePath = oTempFolderPath + "\" + DrawingName + ".dwg"
        ' Overwrites any earlier copy with the same name. File.Copy throws
        ' DirectoryNotFoundException if DrawingTempFolder does not exist yet, so
        ' ClearDrawingTempDir must have run first.
        System.IO.File.Copy(DrawingFilePath, TempDrawingFilePath, True)
        Return True
    End Function

    ''' <summary>
    ''' Sets the defaults: origin insert point, zero symbol size, unit scale on all axes, and no
    ''' bounding-box calculation.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()

        mvarInsertPointX = 0
        mvarInsertPointY = 0
        mvarInsertPointZ = 0
        mvarSymbolWidth = 0
        mvarSymbolHeight = 0
        mvarScaleX = 1
        mvarScaleY = 1
        mvarScaleZ = 1
        mvarCalculateBoundingBox = False

    End Sub

#End Region

End Class
