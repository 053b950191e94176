Imports System.Collections.ObjectModel
Imports System.Windows.Forms
Imports System.Xml.Linq
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports HyDrawCAD2024_Utility.BusinessLogic
Imports HyDrawCAD2024_Utility.BusinessLogic.AutoCAD
Imports HyDrawCAD2024_Utility.Settings
Imports HyDrawCAD2024_Utility.Utility
Imports HyDrawCAD2024_Utility
Imports VestLocalization

Partial Public Class SymbolProperty

    ''' <summary>
    ''' Reads the DisplayText XData of an envelope and draws a balloon for each Accessory ID found in it.
    ''' </summary>
    Public Function GetEnvAccessoryID(ByVal acEnt As Autodesk.AutoCAD.DatabaseServices.Polyline, ByVal acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction) As String
        Try
            Dim StrUnit As String = String.Empty
            ' The envelope's settings live in XData under "VESTHyDrawEnv". If the polyline has
            ' none, nothing is drawn and the empty string is returned.
            Dim rb As ResultBuffer = acEnt.GetXDataForApplication("VESTHyDrawEnv")
            If Not rb Is Nothing Then
                Dim stroutput As String = GetStrFromBuffer(rb)
                Dim XmlDoc As XDocument = XDocument.Parse(stroutput)
                ' Visual Basic indexes the query with ElementAtOrDefault, so a document without a
                ' DisplayText element gives Nothing here rather than an error. The next check
                ' relies on that.
                Dim Node As XElement = XmlDoc.Descendants(strDisplayText)(0)
                If Node Is Nothing Then
                    Return String.Empty
                End If
                ' One balloon is drawn per matching attribute. The attribute's full local name,
                ' not just the "AccessoryID" part, is passed as the balloon's tag, so each
                ' accessory gets its own balloon.
                For i As Integer = 0 To Node.Attributes().Count - 1
                    Dim nodeAttribute As XAttribute = Node.Attributes().ElementAt(i)
                    If nodeAttribute.Name.LocalName.Contains(strAccessoryID) Then
                        DrawEnvelopeAccssryBalloonForChild(acEnt.ObjectId, nodeAttribute.Name.LocalName)
                    End If
                Next

            End If
        Catch
            Throw
        End Try
        ' A normal run ends here with an empty string. Callers learn nothing from the return value,
        ' and any parse or drawing error is passed on to the caller by the Catch.
        Return String.Empty
    End Function

    Private Function IsOpenINBE() As Boolean

        Dim iBE As Integer
        ' BLOCKEDITOR is read as an integer, and the function reports True only when it equals 1.
        iBE = CInt(Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("BLOCKEDITOR"))
        If iBE = "1" Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' The document lock is taken before the transaction so the drawing can be written from outside
    ''' a command. All balloons drawn in one call share the single transaction, so they are
    ''' committed or discarded together.
    ''' </summary>
    Public Sub DrawBalloon(ByVal SymbolID As ObjectId, ByVal BalloonType As EnumBalloonType, ByVal UpdateChild As Boolean)

        Using DocumentLocker As DocumentLock = acDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            Using myTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
                Try
                    ' The 0 open mode is OpenMode.ForRead. Any upgrade needed for writing is left
                    ' to the called drawing methods.
                    Dim EntityObject As Entity = myTrans.GetObject(SymbolID, 0)
                    ' Only live entities owned directly by model space get balloons, compared
                    ' case-insensitively against "*Model_Space". Symbols sitting inside a block
                    ' definition, such as sub-system children, are skipped by this entry point.
                    If EntityObject.IsErased = False And EntityObject.BlockName.ToLowerInvariant.Equals("*Model_Space".ToLowerInvariant) Then
                        If IsEnvelope(EntityObject) Then
                            DrawEnvelopeBalloon(myTrans, EntityObject, BalloonType)
                        Else
                            DrawBalloon(myTrans, EntityObject, BalloonType)
                        End If
                        ' Child balloons are redrawn only for valid sub-systems. The
                        ' unused-balloon cleanup on the next lines runs for every model-space
                        ' entity whenever UpdateChild is set.
                        If UpdateChild Then
                            If IsValidSubSystem(EntityObject) Then
                                DrawBalloonForSubSystem(EntityObject, BalloonType)
                            End If
                            DeleteAllUnUsedBalloonsforSubSystem(EntityObject)
                        End If
                    End If
                    ' The transaction is committed even when the entity was skipped. Any exception
                    ' aborts it, dropping every balloon drawn in this call, and the exception is
                    ' not passed on.
                    myTrans.Commit()
                Catch ex As System.Exception
                    myTrans.Abort()
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' The balloon type is derived from the symbol itself by GetBalloonType. UpdateChild defaults
    ''' to False, so child components are left untouched unless asked for.
    ''' </summary>
    Public Sub DrawBalloon(ByVal SymbolID As ObjectId, Optional ByVal UpdateChild As Boolean = False)
        Dim BalloonType As EnumBalloonType
        BalloonType = GetBalloonType(SymbolID, False, False)
        DrawBalloon(SymbolID, BalloonType, UpdateChild)
    End Sub


    ''' <summary>
    ''' This method opens its own transaction, separate from any caller's. On any failure it returns
    ''' the IDs gathered so far.
    ''' </summary>
    Private Function GetBalloonObjectIDs(ByVal SymbolID As Handle, ByVal TagName As String, ByVal IsChild As Boolean) As ObjectIdCollection
        Dim ObjectIDList As New ObjectIdCollection
        Using myTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
            Try
                Dim ModelSpace As BlockTableRecord
                If IsChild = True Then
                    ' The handle's numeric value is turned into a decimal string for
                    ' GetObjectIDFromHandle.
                    Dim objId As ObjectId = GetObjectIDFromHandle(SymbolID.Value.ToString)
                    Dim entity1 As Entity = myTrans.GetObject(objId, 0)
                    Dim btr As BlockTableRecord = myTrans.GetObject(entity1.OwnerId(), 0)
                    ' For a child, the scan target is the block definition that owns it, reached
                    ' through that definition's first direct reference. If the definition has no
                    ' references, Item(0) throws and the empty list is returned.
                    Dim idCollection As ObjectIdCollection = btr.GetBlockReferenceIds(True, False)
                    Dim bref As BlockReference = myTrans.GetObject(idCollection.Item(0), 0)
                    Dim btrSubSystem As BlockTableRecord = myTrans.GetObject(bref.BlockTableRecord, 0)
                    ModelSpace = btrSubSystem
                Else
                    Dim blkTbl As BlockTable = myTrans.GetObject(acDocument.Database.BlockTableId, 0) 'BlockTable
                    ModelSpace = myTrans.GetObject(blkTbl(BlockTableRecord.ModelSpace), 0) 'BlockTableRecord
                End If
                Dim ModelSpaceEnumerator As BlockTableRecordEnumerator = ModelSpace.GetEnumerator()
                Do While ModelSpaceEnumerator.MoveNext 'Reading Symbol List
                    Dim Ent As Entity = myTrans.GetObject(ModelSpaceEnumerator.Current, 0) 'Entity
                    ' Entities without balloon XData pass Nothing to the ownership check. That
                    ' check alone decides whether the entity belongs to the symbol and tag.
                    Dim XData As ResultBuffer = Ent.GetXDataForApplication(BalloonXdataAppName) 'Getting Symbol Xdata
                    If isBalloonBelongsToSymbol(SymbolID, TagName, XData) Then
                        ObjectIDList.Add(Ent.ObjectId)
                    End If
                Loop
                myTrans.Commit()
            Catch ex As System.Exception
                myTrans.Abort()
            End Try
        End Using
        Return ObjectIDList
    End Function

    ''' <summary>
    ''' This uses the caller's transaction and never commits or aborts it, leaving that to the
    ''' caller. Only model space is scanned. Ownership is tested against the symbol's handle string,
    ''' and the tag name found is discarded.
    ''' </summary>
    Public Function GetSymbolBalloonIDsForExplodedSubSys(ByVal acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction, ByVal SymbolHandleStr As String) As ObjectIdCollection
        Dim ObjectIDList As New ObjectIdCollection
        Try
            Dim blkTbl As BlockTable = acTrans.GetObject(acDocument.Database.BlockTableId, 0) 'BlockTable
            Dim ModelSpace As BlockTableRecord = acTrans.GetObject(blkTbl(BlockTableRecord.ModelSpace), 0) 'BlockTableRecord
            Dim ModelSpaceEnumerator As BlockTableRecordEnumerator = ModelSpace.GetEnumerator()
            Do While ModelSpaceEnumerator.MoveNext 'Reading Symbol List
                Dim Ent As Entity = acTrans.GetObject(ModelSpaceEnumerator.Current, 0) 'Entity
                Dim XData As ResultBuffer = Ent.GetXDataForApplication(BalloonXdataAppName) 'Getting Symbol Xdata
                ' Entities without balloon XData are skipped before the ownership check, so only
                ' candidate balloons are tested.
                If Not XData Is Nothing Then
                    Dim TagName As String = String.Empty
                    If isBalloonBelongsToSymbolNew(SymbolHandleStr, XData, TagName) Then
                        ObjectIDList.Add(Ent.ObjectId)
                    End If
                End If
            Loop
        Catch ex As System.Exception
        End Try
        ' An exception ends the scan early and returns the partial list; it is never reported.
        Return ObjectIDList
    End Function


    ''' <summary>
    ''' This is the Handle-based twin of the exploded-sub-system lookup. It uses the
    ''' isBalloonBelongsToSymbol overload that also returns a tag name, which is ignored here.
    ''' </summary>
    Public Function GetSymbolBalloonIDs(ByVal acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction, ByVal SymbolHandle As Handle) As ObjectIdCollection
        Dim ObjectIDList As New ObjectIdCollection
        Try
            Dim blkTbl As BlockTable = acTrans.GetObject(acDocument.Database.BlockTableId, 0) 'BlockTable
            Dim ModelSpace As BlockTableRecord = acTrans.GetObject(blkTbl(BlockTableRecord.ModelSpace), 0) 'BlockTableRecord
            Dim ModelSpaceEnumerator As BlockTableRecordEnumerator = ModelSpace.GetEnumerator()
            Do While ModelSpaceEnumerator.MoveNext 'Reading Symbol List
                Dim Ent As Entity = acTrans.GetObject(ModelSpaceEnumerator.Current, 0) 'Entity
                Dim XData As ResultBuffer = Ent.GetXDataForApplication(BalloonXdataAppName) 'Getting Symbol Xdata
                If Not XData Is Nothing Then
                    Dim TagName As String = String.Empty
                    If isBalloonBelongsToSymbol(SymbolHandle, XData, TagName) Then
                        ObjectIDList.Add(Ent.ObjectId)
                    End If
                End If
            Loop
        Catch ex As System.Exception
        End Try
        Return ObjectIDList
    End Function


    Public Function IsBalloonsBelongsToSymbols(ByVal SymbolHandle As Handle, ByVal BalloonIDCollection As ObjectIdCollection) As Boolean
        ' An empty collection returns False without opening a transaction.
        If BalloonIDCollection.Count > 0 Then
            Using myTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
                Try
                    Dim XRecr As ResultBuffer
                    Dim Ent As Entity
                    Dim TagName As String = String.Empty
                    ' The first balloon whose XData matches the handle returns True immediately.
                    ' The one TagName variable is reused across iterations.
                    For Each ObjId As ObjectId In BalloonIDCollection
                        Ent = myTrans.GetObject(ObjId, 0) 'Entity
                        XRecr = Ent.GetXDataForApplication(BalloonXdataAppName) 'Getting Symbol Xdata
                        If isBalloonBelongsToSymbol(SymbolHandle, XRecr, TagName) Then
                            Return True
                        End If
                    Next
                    myTrans.Commit()
                Catch ex As System.Exception
                    myTrans.Abort()
                End Try
            End Using
        End If
        Return False
    End Function

    ''' <summary>
    ''' Any XData under the balloon application name is enough to return True, whichever symbol it
    ''' points to. An invalid or failing ID gives False.
    ''' </summary>
    Public Function IsHyDrawBalloon(ByVal BalloonID As ObjectId) As Boolean
        Using myTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
            Try
                Dim Ent As Entity = myTrans.GetObject(BalloonID, 0) 'Entity
                Dim XRecr As ResultBuffer = Ent.GetXDataForApplication(BalloonXdataAppName) 'Getting Symbol Xdata
                If Not XRecr Is Nothing Then
                    Return True
                End If
                myTrans.Commit()
            Catch ex As System.Exception
                myTrans.Abort()
            End Try
        End Using
        Return False
    End Function

    ''' <summary>
    ''' Balloons of a child component are found through its parent. The parent's SymbolID is read
    ''' from XML stored in the child's "ComponentHandleStr" XData, and model-space balloons are then
    ''' matched against that ID.
    ''' </summary>
    Private Function GetSymbolBalloonIDsForChildComponets(ByVal acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction, ByVal ChSymbol As Entity, ByRef TagNamesCol As Collection) As ObjectIdCollection
        Dim ObjectIDList As New ObjectIdCollection
        ' TagNamesCol is always replaced with a fresh Collection before any work. Callers get an
        ' empty collection rather than Nothing when nothing matches or an error occurs.
        TagNamesCol = New Collection
        Try


            Dim blkTbl As BlockTable = acTrans.GetObject(acDocument.Database.BlockTableId, 0) 'BlockTable
            Dim ModelSpace As BlockTableRecord = acTrans.GetObject(blkTbl(BlockTableRecord.ModelSpace), 0) 'BlockTableRecord
            Dim ModelSpaceEnumerator As BlockTableRecordEnumerator = ModelSpace.GetEnumerator()

            ' ParentSymbolID stays Nothing when the child has no such XData or no chunk parses,
            ' and that value is then handed to the ownership check.
            Dim ParentSymbolID As String
            Dim XDataSymbolID As ResultBuffer = ChSymbol.GetXDataForApplication("ComponentHandleStr")
            If Not XDataSymbolID Is Nothing Then
                Dim ToverinXdata As ResultBufferEnumerator = XDataSymbolID.GetEnumerator()
                Do While ToverinXdata.MoveNext()
                    Dim typedVal As TypedValue = ToverinXdata.Current
                    Try
                        ' Only values with type code 1004 are converted and parsed, and a chunk
                        ' that fails to parse is skipped. If several chunks parse, the last one's
                        ' SymbolID wins.
                        If typedVal.TypeCode = 1004 Then
                            Dim stroutput As String = ByteArrayToStr(typedVal.Value)
                            Dim XmlDoc As XDocument = XDocument.Parse(stroutput)
                            ParentSymbolID = XmlDoc.Descendants("SymbolID")(0).Value
                        End If
                    Catch ex As System.Exception

                    End Try
                Loop
            End If

            Do While ModelSpaceEnumerator.MoveNext 'Reading Symbol List
                Dim Ent As Entity = acTrans.GetObject(ModelSpaceEnumerator.Current, 0) 'Entity
                Dim XData As ResultBuffer = Ent.GetXDataForApplication(BalloonXdataAppName) 'Getting Symbol Xdata
                Dim TagName As String = String.Empty
                If isBalloonBelongsToSymbolNew(ParentSymbolID, XData, TagName) Then
                    ObjectIDList.Add(Ent.ObjectId)
                    ' Each tag name is keyed by "k" plus the balloon's ObjectId text, so
                    ' TagNamesCol can be looked up per balloon. Collection.Add throws on a
                    ' duplicate key, which would end the scan through the outer Catch.
                    TagNamesCol.Add(TagName, "k" + Ent.ObjectId.ToString)
                End If
            Loop


        Catch
        End Try
        Return ObjectIDList
    End Function

    ''' <summary>
    ''' Unlike the other lookups, this scans the model space of the database passed in, not
    ''' acDocument's. The objects are opened through the given transaction.
    ''' </summary>
    Private Function GetSymbolBalloonIDsNew(ByVal acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction, ByVal SymbolHandle As Handle, ByRef TagNamesCol As Collection, ByVal IsSubSystem As Boolean, ByVal oNewDb As Database) As ObjectIdCollection
        Dim ObjectIDList As New ObjectIdCollection
        TagNamesCol = New Collection
        Try
            Dim blkTbl As BlockTable = acTrans.GetObject(oNewDb.BlockTableId, 0) 'BlockTable
            Dim ModelSpace As BlockTableRecord = acTrans.GetObject(blkTbl(BlockTableRecord.ModelSpace), 0) 'BlockTableRecord
            Dim ModelSpaceEnumerator As BlockTableRecordEnumerator = ModelSpace.GetEnumerator()
            Do While ModelSpaceEnumerator.MoveNext 'Reading Symbol List
                Dim Ent As Entity = acTrans.GetObject(ModelSpaceEnumerator.Current, 0) 'Entity

                Dim XData As ResultBuffer = Ent.GetXDataForApplication(BalloonXdataAppName) 'Getting Symbol Xdata
                Dim TagName As String = String.Empty

                If isBalloonBelongsToSymbol(SymbolHandle, XData, TagName) Then
                    ObjectIDList.Add(Ent.ObjectId)
                    TagNamesCol.Add(TagName, "k" + Ent.ObjectId.ToString)
                End If
            Loop
        Catch
        End Try
        Return ObjectIDList
    End Function

    ''' <summary>
    ''' With IsSubSystem the handle is resolved in the active document's database, and the child's
    ''' owning block definition is scanned instead of model space. Otherwise model space of
    ''' acDocument is scanned. In both cases the tag names are collected into TagNamesCol keyed per
    ''' balloon.
    ''' </summary>
    Public Function GetSymbolBalloonIDs(ByVal acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction, ByVal SymbolHandle As Handle, ByRef TagNamesCol As Collection, ByVal IsSubSystem As Boolean) As ObjectIdCollection
        Dim ObjectIDList As New ObjectIdCollection
        TagNamesCol = New Collection
        Try
            If IsSubSystem Then
                Dim ObjID As ObjectId
                Dim ind As Integer
                Try
                    ' The handle round-trips through its decimal string back into a Handle with
                    ' the same value. If the lookup fails, ObjID becomes the null ID, the
                    ' GetObject call below throws, and the outer Catch returns an empty list.
                    ObjID = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database.GetObjectId(False, New Handle(CLng(SymbolHandle.Value.ToString)), ind)
                Catch
                    ObjID = Nothing
                End Try
                Dim ChSymbol As Entity = acTrans.GetObject(ObjID, 0)
                Dim BtrSubSystem As BlockTableRecord = acTrans.GetObject(ChSymbol.OwnerId, 0)
                Dim IdCollectionSub As ObjectIdCollection = BtrSubSystem.GetBlockReferenceIds(True, False)
                ' A block definition with no direct references has nothing to scan, so the empty
                ' list is returned.
                If IdCollectionSub.Count = 0 Then
                    Return ObjectIDList
                End If
                Dim Bref As BlockReference = acTrans.GetObject(IdCollectionSub.Item(0), 0)
                ' Bref.BlockTableRecord is the definition the first reference points at, which is
                ' the definition that owns the child symbol.
                Dim ModelSpaceSubSys As BlockTableRecord = acTrans.GetObject(Bref.BlockTableRecord, 0)
                Dim ModelSpaceEnumerator As BlockTableRecordEnumerator = ModelSpaceSubSys.GetEnumerator()


                Do While ModelSpaceEnumerator.MoveNext 'Reading Symbol List
                    Dim Ent As Entity = acTrans.GetObject(ModelSpaceEnumerator.Current, 0) 'Entity
                    Dim XData As ResultBuffer = Ent.GetXDataForApplication(BalloonXdataAppName) 'Getting Symbol Xdata
                    Dim TagName As String = String.Empty

                    If isBalloonBelongsToSymbol(SymbolHandle, XData, TagName) Then
                        ObjectIDList.Add(Ent.ObjectId)
                        TagNamesCol.Add(TagName, "k" + Ent.ObjectId.ToString)
                    End If
                Loop

            Else
                Dim blkTbl As BlockTable = acTrans.GetObject(acDocument.Database.BlockTableId, 0) 'BlockTable
                Dim ModelSpace As BlockTableRecord = acTrans.GetObject(blkTbl(BlockTableRecord.ModelSpace), 0) 'BlockTableRecord
                Dim ModelSpaceEnumerator As BlockTableRecordEnumerator = ModelSpace.GetEnumerator()
                Do While ModelSpaceEnumerator.MoveNext 'Reading Symbol List
                    Dim Ent As Entity = acTrans.GetObject(ModelSpaceEnumerator.Current, 0) 'Entity

                    Dim XData As ResultBuffer = Ent.GetXDataForApplication(BalloonXdataAppName) 'Getting Symbol Xdata
                    Dim TagName As String = String.Empty

                    If isBalloonBelongsToSymbol(SymbolHandle, XData, TagName) Then
                        ObjectIDList.Add(Ent.ObjectId)
                        TagNamesCol.Add(TagName, "k" + Ent.ObjectId.ToString)
                    End If
                Loop
            End If
        Catch
        End Try
        Return ObjectIDList
    End Function

    ''' <summary>
    ''' AttRefObjId is set only when a tag matches. The attributes are opened through the caller's
    ''' transaction, so it must still be active.
    ''' </summary>
    Public Function GetAttributePosion(ByVal blkRef As Autodesk.AutoCAD.DatabaseServices.BlockReference, ByVal myTrans As Autodesk.AutoCAD.DatabaseServices.Transaction, ByVal TagName As String, Optional ByRef AttRefObjId As ObjectId = Nothing) As Point3d
        Dim AttCol As AttributeCollection = blkRef.AttributeCollection
        Dim AttributeRef As AttributeReference
        For Each AttObjId As ObjectId In AttCol
            AttributeRef = myTrans.GetObject(AttObjId, 0)
            ' Tags are compared case-insensitively, and only the first matching attribute is used
            ' because of Exit For. If none matches, the function returns the default Point3d at
            ' the origin.
            If AttributeRef.Tag.ToUpperInvariant = TagName.ToUpperInvariant Then
                Dim PtMax As Point3d = AttributeRef.GeometricExtents.MaxPoint
                Dim PtMin As Point3d = AttributeRef.GeometricExtents.MinPoint
                Dim Width As Double = PtMax.X - PtMin.X
                Dim Height As Double = PtMax.Y - PtMin.Y
                ' The result is the centre of the attribute's geometric extents with Z forced to
                ' 0. For example, extents from (10, 4) to (16, 6) give (10 + 6/2, 4 + 2/2, 0) =
                ' (13, 5, 0).
                GetAttributePosion = New Point3d(PtMin.X + (PtMax.X - PtMin.X) / 2, PtMin.Y + ((PtMax.Y - PtMin.Y) / 2), 0)
                AttRefObjId = AttributeRef.ObjectId
                AttributeRef.Dispose()
                Exit For
            End If
        Next

    End Function
End Class
