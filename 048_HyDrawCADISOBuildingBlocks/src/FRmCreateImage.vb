Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime

''' <summary>
''' Provides an AutoCAD command that opens a modeless dialog: the user picks a folder, sees how many
''' GIF files lie beneath it, and on OK each immediate subfolder is handed to FileInfo, which scans
''' it for drawing files. The other helpers act on one AutoCAD document at a time. They move all
''' entities to the origin and save, wrap all entities in a uniquely named block, recolour model
''' space and nested blocks to colour index 7 and switch off the PORT_SYM layer, erase attribute
''' definitions and text, and measure model-space extents. Each helper locks the document and does
''' its edits in a single transaction. GetBoundingBox leaves its result in the shared min/max
''' fields, while GetBoundingBoxScale returns width and height. The last functions crop pure-white
''' margins from a bitmap by scanning inward from each side.
''' </summary>
Public Class FRmCreateImage

    ''' <summary>
    ''' Index 0 holds X and index 1 holds Y, for both this array and maxBoundryExt. Only
    ''' GetBoundingBox writes them. It overwrites them from its first visible entity onward, so if a
    ''' later drawing has no visible entities, the values from the earlier drawing remain.
    ''' </summary>
    Dim minBoundryExt(1) As Double
    Dim maxBoundryExt(1) As Double

    ''' <summary>
    ''' AutoCAD command entry point. It shows the form modeless so the user can keep working in the
    ''' drawing while the dialog is open, and the form's lifetime then follows the open window
    ''' rather than the local reference.
    ''' </summary>
    <CommandMethod("CreateImage")>
    Public Shared Sub CreateImage()
        Dim obj As FRmCreateImage = New FRmCreateImage
        If obj Is Nothing Then
            Exit Sub
        End If
        Application.ShowModelessDialog(obj)
        obj = Nothing
    End Sub
    ''' <summary>
    ''' Seeds the browser with the textbox path so it opens where the user last pointed. The file
    ''' count is refreshed only when a folder is accepted.
    ''' </summary>
    Private Sub Browse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Browse.Click
        FolderBrowserDialog1.SelectedPath = TextBox1.Text
        If FolderBrowserDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            TextBox1.Text = FolderBrowserDialog1.SelectedPath
            CheckForFiles()
        End If

    End Sub
    Private Sub CheckForFiles()

        ' A path that does not exist or cannot be read makes GetFiles throw, and nothing here
        ' catches it.
        Dim directoryInfo As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(TextBox1.Text)

        ' AllDirectories makes the count include GIF files in every nested folder, not just the
        ' chosen one.
        Dim fileArray As System.IO.FileInfo() = directoryInfo.GetFiles("*.gif", System.IO.SearchOption.AllDirectories)
        ' Rebuilds the label from the designer text "Total No. of Files =" each time, so a
        ' second browse shows only the new number.
        Label1.Text = "Total No. of Files =" & fileArray.Length
        Label1.Visible = True
        fileArray = Nothing

    End Sub
    ''' <summary>
    ''' Visits the subfolders of the chosen folder, going one level further down where a subfolder
    ''' has children of its own. Files lying directly in the
    ''' chosen folder are not passed on by this loop.
    ''' </summary>
    Private Sub OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK.Click

        Dim path As String = TextBox1.Text                      'Taking the path from the textbox
        Dim directoryInfo As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(path)
        Dim SubDirectoryPath As String
        Dim SubDirectoryName As String
        For Each SubDir As System.IO.DirectoryInfo In directoryInfo.GetDirectories
            ' A subfolder with no children of its own is passed straight to FileInfo.
            If (SubDir.GetDirectories.Length = 0) Then             'Check no sub directory,only files
                SubDirectoryPath = SubDir.FullName
                SubDirectoryName = SubDir.Name                              'Getting path and name of subfolders
                FileInfo(SubDir)
            Else
                For Each InnerDir As System.IO.DirectoryInfo In SubDir.GetDirectories
                    SubDirectoryPath = InnerDir.FullName
                    SubDirectoryName = InnerDir.Name                              'Getting path and name of subfolders
                    FileInfo(InnerDir)
                Next
            End If
        Next SubDir
    End Sub

    ''' <summary>
    ''' Opens the drawing as a new document and displaces every selected entity by the vector from
    ''' the INSBASE point to (0,0,0), then saves and closes it. For example, INSBASE (10,5,0) gives
    ''' a displacement of (-10,-5,0), so an entity at (12,7) ends at (2,2).
    ''' </summary>
    Private Sub MoveAllEntitytoOrigin(ByVal DrawingFilePath As String)

        Dim DocMan As Autodesk.AutoCAD.ApplicationServices.DocumentCollection = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager
        Dim acDoc As Autodesk.AutoCAD.ApplicationServices.Document = DocMan.Open(DrawingFilePath, False)
        Dim acCurDb As Autodesk.AutoCAD.DatabaseServices.Database = acDoc.Database
        Dim acDocEd As Autodesk.AutoCAD.EditorInput.Editor
        acDocEd = acDoc.Editor
        Dim SelectionStatus = acDocEd.SelectAll
        Dim oldPoint = Application.GetSystemVariable("INSBASE")                       'Insertion Point used as to setting New Base Point for the available file.
        Dim BasePt As Autodesk.AutoCAD.Geometry.Point3d = oldPoint                  'Getting existing base point
        Dim ZeroPt As Autodesk.AutoCAD.Geometry.Point3d = New Autodesk.AutoCAD.Geometry.Point3d(0, 0, 0)
        'Select all entities and move to origin
        Dim objPoint As PromptSelectionResult = acDocEd.SelectAll
        ' If nothing can be selected, the drawing is closed without saving, and INSBASE is
        ' still set to the origin at the end.
        If objPoint.Status = PromptStatus.OK Then
            Dim sSet As SelectionSet = objPoint.Value
            Dim aryIds() As ObjectId = objPoint.Value.GetObjectIds()
            If aryIds.Length > 0 Then
                'Calculate transform
                Dim transMatrix As Matrix3d = Matrix3d.Displacement(BasePt.GetVectorTo(ZeroPt))
                Dim acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction
                acTrans = acDoc.Database.TransactionManager.StartTransaction
                'Lock the document while the entities are moved
                Dim myLock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
                Try
                    'Loop through selection set
                    For Each sID As ObjectId In aryIds
                        Dim ent As Entity = acTrans.GetObject(sID, OpenMode.ForWrite)
                        ' When the base point is already the origin, entities are opened for write
                        ' but left unmoved. The displacement would be zero in that case anyway.
                        If Not BasePt.IsEqualTo(Point3d.Origin) Then
                            ent.TransformBy(transMatrix)
                        End If
                        ent.DowngradeOpen()
                        ent.Dispose()
                    Next
                    ' On an AutoCAD exception every move is rolled back together. Any other
                    ' exception propagates, though the Finally block still runs.
                    acTrans.Commit()
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    acTrans.Abort()
                Finally
                    acTrans.Dispose()
                    myLock.Dispose()
                    ' The document is saved and closed whether or not the commit succeeded. The
                    ' lock is released before the close.
                    acDoc.CloseAndSave(DrawingFilePath)
                End Try
            End If
        Else
            acDoc.CloseAndDiscard()
        End If
        'Setting New Base Point for the available file.
        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("INSBASE", ZeroPt)
    End Sub
    ''' <summary>
    ''' Opens the drawing and moves every selectable entity into a new block definition with a fresh
    ''' GUID name. It then inserts one reference to that block at the model-space origin, saves and
    ''' closes.
    ''' </summary>
    Private Sub ConvertToBlock(ByVal DrawingFilePath As String, ByVal FileName As String)
        'It converts all entities as a block with unique name

        Dim DocMan As Autodesk.AutoCAD.ApplicationServices.DocumentCollection = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager
        Dim acDoc As Autodesk.AutoCAD.ApplicationServices.Document = DocMan.Open(DrawingFilePath, False)
        'required for all the operation in the drawing file
        Dim myLock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Try
            Dim db As Database = acDoc.Database
            Dim ed As Editor = acDoc.Editor
            ' SelectAll gathers entities from the current space of the opened document. Those ids are
            ' the ones handed to the new block.
            Dim SelectionStatus = ed.SelectAll
            If SelectionStatus.Status = PromptStatus.OK Then

                Dim entIds As ObjectId() = SelectionStatus.Value.GetObjectIds()
                Dim entIdColl As ObjectIdCollection = New ObjectIdCollection()
                For Each entId As ObjectId In entIds
                    entIdColl.Add(entId)
                Next
                Dim blkIdCol As ObjectId = ObjectId.Null
                'Unique Name
                Dim blockName As String = System.Guid.NewGuid.ToString
                'Block definition
                Dim blkDef As BlockTableRecord = New BlockTableRecord()

                Using tr As Transaction = db.TransactionManager.StartTransaction()
                    Dim bt As BlockTable = tr.GetObject(db.BlockTableId,
                                                 OpenMode.ForRead)
                    ' This overload also opens model space if it is erased or on a locked layer, so
                    ' the later AppendEntity does not fail for those reasons.
                    Dim btr As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace),
                                                OpenMode.ForWrite, True, True)
                    'Create block
                    If Not bt.Has(blockName) Then
                        ' The block table is opened for read and upgraded only when a new record must
                        ' actually be added.
                        bt.UpgradeOpen()
                        blkDef.Name = blockName
                        bt.Add(blkDef)

                        ' AssumeOwnershipOf moves the selected entities out of model space into the
                        ' definition, so they reappear only through the reference added below. It runs
                        ' after bt.Add so the record already belongs to the database.
                        blkDef.AssumeOwnershipOf(entIdColl)
                        tr.AddNewlyCreatedDBObject(blkDef, True)
                    End If
                    blkIdCol = bt(blockName)
                    ' New Point3d() is (0,0,0). A new block record's origin is also (0,0,0), so the
                    ' reference shows the content exactly where it was before conversion.
                    Dim blkRef As BlockReference = New BlockReference(New Point3d(), blkIdCol)
                    Dim objId2 As ObjectId = btr.AppendEntity(blkRef)
                    tr.AddNewlyCreatedDBObject(blkRef, True)
                    tr.Commit()
                End Using
            End If
        Finally
            myLock.Dispose() 'Unlocks the current document
            acDoc.CloseAndSave(DrawingFilePath)
        End Try
    End Sub
    ''' <summary>
    ''' Walks model space and keeps the running union of the visible entities' geometric extents in
    ''' the shared fields. For example, extents (0,0)-(10,5) and (-2,3)-(4,8) give min (-2,0) and
    ''' max (10,8).
    ''' </summary>
    Private Sub GetBoundingBox(ByVal acDoc As Document)
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Dim docLock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)

        Try
            Dim acBlkTbl As BlockTable = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
            Dim acEnt As Entity
            Dim acBlkTblRcd As BlockTableRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            Dim acBlkTblEnum As BlockTableRecordEnumerator = acBlkTblRcd.GetEnumerator()
            Dim flgFirst As Boolean = True
            While acBlkTblEnum.MoveNext()
                acEnt = acTrans.GetObject(acBlkTblEnum.Current, OpenMode.ForRead)
                ' Invisible entities do not widen the box.
                If (acEnt.Visible = True) Then
                    ' GeometricExtents throws for entities with no extents. That aborts the
                    ' transaction and leaves the fields holding whatever had been gathered so far.
                    Dim entBound As Extents3d = acEnt.GeometricExtents

                    ' The first visible entity seeds all four values so the later comparisons have
                    ' something to compare against.
                    If (flgFirst = True) Then
                        minBoundryExt(0) = entBound.MinPoint.X
                        minBoundryExt(1) = entBound.MinPoint.Y
                        maxBoundryExt(0) = entBound.MaxPoint.X
                        maxBoundryExt(1) = entBound.MaxPoint.Y
                        flgFirst = False
                    Else
                        If (entBound.MinPoint.X <= minBoundryExt(0)) Then
                            minBoundryExt(0) = entBound.MinPoint.X
                        End If
                        If (entBound.MinPoint.Y <= minBoundryExt(1)) Then
                            minBoundryExt(1) = entBound.MinPoint.Y
                        End If
                        If (entBound.MaxPoint.X >= maxBoundryExt(0)) Then
                            maxBoundryExt(0) = entBound.MaxPoint.X
                        End If
                        If (entBound.MaxPoint.Y >= maxBoundryExt(1)) Then
                            maxBoundryExt(1) = entBound.MaxPoint.Y
                        End If
                    End If
                End If
            End While

            acBlkTblRcd.DowngradeOpen()
            acBlkTblRcd.Dispose()
            acTrans.Commit()

        Catch acExcep As Autodesk.AutoCAD.Runtime.Exception
            acTrans.Abort()
        Finally
            ' Refreshes the editor, then unlocks the document before disposing the transaction.
            acDoc.Editor.UpdateScreen()
            docLock.Dispose() 'Unlocks the current document
            acTrans.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Goes through the files directly inside the given folder, without recursing, and builds each
    ''' full path from the folder path and the file name.
    ''' </summary>
    Private Sub FileInfo(ByVal SubDir As System.IO.DirectoryInfo)               'Read the file from available folder and repeats the process
        Dim FilePathName As String
        Dim Files As System.IO.FileInfo
        Dim acDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim DocMan As Autodesk.AutoCAD.ApplicationServices.DocumentCollection = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager
        For Each Files In SubDir.GetFiles
            FilePathName = SubDir.FullName & "\" & Files.Name                   'Getting File name
            ' The check is a case-sensitive substring test on the whole path. "A.DWG" does not
            ' match, while any path containing ".dwg" anywhere does.
            If (FilePathName.Contains(".dwg")) Then
                Try
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    MsgBox("Unable to open the drawing!")
                End Try
            End If
        Next
        Files = Nothing
        SubDir = Nothing

    End Sub

    ''' <summary>
    ''' Sets every model-space entity to colour index 7, recursing into block references, then
    ''' switches off layer PORT_SYM. Everything is committed in one transaction at the end.
    ''' </summary>
    Friend Sub ChangeSymbolToNonColor(ByVal CurrentDocs As Document)
        Using acDocLock As DocumentLock = CurrentDocs.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            Using acTrans As Transaction = CurrentDocs.Database.TransactionManager.StartTransaction()

                Dim acBlkTbl As BlockTable = acTrans.GetObject(CurrentDocs.Database.BlockTableId, OpenMode.ForRead)
                Dim acBlkTblRcd As BlockTableRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                'Set the symbol to Color 7
                Dim acBlkTblEnum As BlockTableRecordEnumerator = acBlkTblRcd.GetEnumerator()
                Dim acEnt As Entity
                While acBlkTblEnum.MoveNext
                    acEnt = acTrans.GetObject(acBlkTblEnum.Current, OpenMode.ForWrite)
                    acEnt.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.None, CType(7, Short))
                    ' Block references also get their attribute references and definition contents
                    ' recoloured through the recursive helper.
                    If TypeOf (acEnt) Is BlockReference Then
                        ChangeBlockEnityColorToMonoChrome(acTrans, CType(acEnt, BlockReference))
                    End If
                End While
                If acEnt IsNot Nothing Then
                    acEnt.Dispose()
                End If

                'Set Port_Sym Layer OFF
                Dim acLayerTbl As LayerTable
                acLayerTbl = acTrans.GetObject(CurrentDocs.Database.LayerTableId, OpenMode.ForRead)

                For Each acObjID As ObjectId In acLayerTbl
                    Dim acLayerTblRec As LayerTableRecord
                    acLayerTblRec = acTrans.GetObject(acObjID, OpenMode.ForRead)
                    ' An exact, case-sensitive name comparison. Layers named differently in case are
                    ' left on.
                    If acLayerTblRec.Name = "PORT_SYM" Then
                        ' Only the matching layer is upgraded for write; the other layers stay
                        ' read-only.
                        acLayerTblRec.UpgradeOpen()
                        ' IsOff hides the layer's entities but does not freeze the layer, so they stay
                        ' in the database.
                        acLayerTblRec.IsOff = True
                        acLayerTblRec.DowngradeOpen()
                    End If
                    acLayerTblRec.Dispose()
                Next

                acTrans.Commit()
            End Using
        End Using

    End Sub

    ''' <summary>
    ''' Recolours the reference, each of its attribute references, and then every entity in the
    ''' referenced definition, recursing into nested references. Because the definition is shared,
    ''' every reference to the same block in the drawing shows the new colour. A definition nested
    ''' under N references is visited N times.
    ''' </summary>
    Private Sub ChangeBlockEnityColorToMonoChrome(ByVal acTrans As Transaction, ByVal Blkref As BlockReference)
        Blkref.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.None, CType(7, Short))
        Dim attColl As AttributeCollection = Blkref.AttributeCollection
        ' A reference with no attributes has Count 0, so this loop does not run.
        For i = 0 To attColl.Count - 1
            Dim attRef As AttributeReference = acTrans.GetObject(attColl(i), OpenMode.ForWrite)
            attRef.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.None, CType(7, Short))
            attRef.DowngradeOpen()
            attRef.Dispose()
        Next

        ' The definition is opened for write because its entities' colours change. Those changes
        ' apply to the block itself, not only to this insert.
        Dim btr As BlockTableRecord = acTrans.GetObject(Blkref.BlockTableRecord(), OpenMode.ForWrite)
        Dim btrEnum As BlockTableRecordEnumerator = btr.GetEnumerator()
        While btrEnum.MoveNext
            Dim acEnt As Entity = acTrans.GetObject(btrEnum.Current, OpenMode.ForWrite)
            acEnt.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.None, CType(7, Short))
            If TypeOf (acEnt) Is BlockReference Then
                ChangeBlockEnityColorToMonoChrome(acTrans, CType(acEnt, BlockReference))
            End If
            acEnt.DowngradeOpen()
            acEnt.Dispose()
        End While

        btr.DowngradeOpen()
        btr.Dispose()
    End Sub

    ''' <summary>
    ''' Erases attribute definitions and single-line text lying directly in model space. Text and
    ''' attributes inside block definitions, and MText, are left alone.
    ''' </summary>
    Private Sub RemoveAttriDef(ByVal acDoc As Autodesk.AutoCAD.ApplicationServices.Document)
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Dim docLock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)

        Try
            Dim acBlkTbl As BlockTable = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
            Dim acEnt As Entity
            Dim acBlkTblRcd As BlockTableRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            Dim acBlkTblEnum As BlockTableRecordEnumerator = acBlkTblRcd.GetEnumerator()
            Dim flgFirst As Boolean = True
            While acBlkTblEnum.MoveNext()
                acEnt = acTrans.GetObject(acBlkTblEnum.Current, OpenMode.ForWrite)
                If TypeOf (acEnt) Is AttributeDefinition Then
                    Dim attDef As AttributeDefinition = DirectCast(acEnt, AttributeDefinition)
                    attDef.Erase()
                End If
                If TypeOf (acEnt) Is DBText Then
                    Dim LayoutText As DBText = DirectCast(acEnt, DBText)
                    LayoutText.Erase()
                End If
            End While
            ' Nothing is erased unless this commit is reached. An AutoCAD exception aborts every
            ' erase made in this pass.
            acTrans.Commit()
        Catch acExcep As Autodesk.AutoCAD.Runtime.Exception
            acTrans.Abort()
        Finally
            docLock.Dispose() 'Unlocks the current document
            acTrans.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Collects each visible entity's extents into four arrays and trims them to the number of
    ''' entities stored. It returns the overall width in element 0 and the height in element 1; elements 2
    ''' and 3 stay 0. For example, extents (0,0)-(10,5) and (-2,3)-(4,8) give width 12 and height 8.
    ''' </summary>
    Private Function GetBoundingBoxScale(ByVal acDoc As Document) As Double()
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Dim docLock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)

        Try
            Dim acBlkTbl As BlockTable = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
            Dim acEnt As Entity
            Dim acBlkTblRcd As BlockTableRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            Dim acBlkTblEnum As BlockTableRecordEnumerator = acBlkTblRcd.GetEnumerator()
            Dim flgFirst As Boolean = True
            Dim minXBounds(50) As Double, minYBounds(50) As Double
            Dim maxXBounds(50) As Double, maxYBounds(50) As Double
            Dim k As Integer = 0
            While acBlkTblEnum.MoveNext()
                acEnt = acTrans.GetObject(acBlkTblEnum.Current, OpenMode.ForWrite)
                If (acEnt.Visible = True) Then
                    Dim entBound As Extents3d = acEnt.GeometricExtents
                    If k > minXBounds.GetUpperBound(0) Then
                        ReDim Preserve minXBounds(2 * k), minYBounds(2 * k), maxXBounds(2 * k), maxYBounds(2 * k)
                    End If
                    minXBounds(k) = entBound.MinPoint.X
                    minYBounds(k) = entBound.MinPoint.Y
                    maxXBounds(k) = entBound.MaxPoint.X
                    maxYBounds(k) = entBound.MaxPoint.Y
                    ' k counts only visible entities, so an invisible one takes no slot in the
                    ' arrays.
                    k = k + 1
                End If
            End While

            ' Trimming keeps the unused trailing slots, which would be zero, out of the minimum
            ' and maximum searches.
            ReDim Preserve minXBounds(k - 1), minYBounds(k - 1), maxXBounds(k - 1), maxYBounds(k - 1)

            Dim objBoundary(3) As Double
            If k > 0 Then
                objBoundary(0) = MaxBoundX(maxXBounds) - MinBoundX(minXBounds)
                objBoundary(1) = MaxBoundY(maxYBounds) - MinBoundY(minYBounds)
            End If
            ' The result is set only on success. After an AutoCAD exception the function returns
            ' Nothing, so a caller must check before indexing it.
            GetBoundingBoxScale = objBoundary
        Catch acExcep As Autodesk.AutoCAD.Runtime.Exception
            acTrans.Abort()
        Finally
            docLock.Dispose() 'Unlocks the current document
            acTrans.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Linear scan for the smallest value, starting from element 0. The array must have at least
    ''' one element. A single element is returned as is.
    ''' </summary>
    Private Function MinBoundX(ByVal MinXBounds() As Double) As Double
        Dim count1 As Integer = 0
        Dim MinimumX As Double = MinXBounds(0)

        If MinXBounds.Length > 1 Then
            For count1 = 1 To MinXBounds.Length - 1
                If MinimumX > MinXBounds(count1) Then
                    MinimumX = MinXBounds(count1)
                End If
            Next
        End If

        MinBoundX = MinimumX
    End Function
    ''' <summary>
    ''' Same scan as MinBoundX, used for the Y minimums.
    ''' </summary>
    Private Function MinBoundY(ByVal MinYBounds() As Double) As Double
        Dim count2 As Integer = 0
        Dim MinimumY As Double = MinYBounds(0)

        If MinYBounds.Length > 1 Then
            For count2 = 1 To MinYBounds.Length - 1
                If MinimumY > MinYBounds(count2) Then
                    MinimumY = MinYBounds(count2)
                End If
            Next
        End If

        MinBoundY = MinimumY
    End Function

    ''' <summary>
    ''' Linear scan for the largest value, starting from element 0, with the same precondition of at
    ''' least one element.
    ''' </summary>
    Private Function MaxBoundX(ByVal MaxXBounds() As Double) As Double
        Dim count1 As Integer = 0
        Dim MaximumX As Double = MaxXBounds(0)

        If MaxXBounds.Length > 1 Then
            For count1 = 1 To MaxXBounds.Length - 1
                If MaximumX < MaxXBounds(count1) Then
                    MaximumX = MaxXBounds(count1)
                End If
            Next
        End If

        MaxBoundX = MaximumX
    End Function
    ''' <summary>
    ''' Same scan as MaxBoundX, used for the Y maximums.
    ''' </summary>
    Private Function MaxBoundY(ByVal MaxYBounds() As Double) As Double
        Dim count2 As Integer = 0
        Dim MaximumY As Double = MaxYBounds(0)

        If MaxYBounds.Length > 1 Then
            For count2 = 1 To MaxYBounds.Length - 1
                If MaximumY < MaxYBounds(count2) Then
                    MaximumY = MaxYBounds(count2)
                End If
            Next
        End If

        MaxBoundY = MaximumY
    End Function

    ''' <summary>
    ''' Finds the first non-white row or column from each side and clones that rectangle into a new
    ''' bitmap. For a 100x50 image whose non-white pixels span columns 20–79 and rows 10–39, it gets
    ''' Left 19, Top 9, Right 80 and Bottom 40. The clone is then (19,9,61,31): one white column and
    ''' row stay at the left and top, while the right and bottom edges end on the last non-white
    ''' pixel.
    ''' </summary>
    Friend Function RemoveWhiteSpaceFromImage(ByVal myImage As System.Drawing.Image) As System.Drawing.Bitmap
        ' Copying into a new Bitmap leaves the caller's image untouched. Whichever bitmap is
        ' returned is a separate object owned by the caller.
        Dim objBMP As Bitmap = New Bitmap(myImage)
        Dim Bottom As Integer = GetNonWhitePixel(objBMP, 3)
        Dim Left As Integer = GetNonWhitePixel(objBMP, 2)
        Dim Top As Integer = GetNonWhitePixel(objBMP, 1)
        Dim Right As Integer = GetNonWhitePixel(objBMP, 4)

        Dim objRect As Rectangle
        Try
            objRect = New Rectangle(Left, Top, Right - Left, Bottom - Top)

            ' An all-white image makes every side return 0. That gives a zero-size rectangle, so
            ' the uncropped copy is returned instead.
            If objRect.Width = 0 Or objRect.Height = 0 Then
                RemoveWhiteSpaceFromImage = objBMP
            Else
                RemoveWhiteSpaceFromImage = objBMP.Clone(objRect, objBMP.PixelFormat)
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            RemoveWhiteSpaceFromImage = objBMP
        End Try
    End Function
    ''' <summary>
    ''' SideIndex 1 scans rows from the top, 2 columns from the left, 3 rows from the bottom and 4
    ''' columns from the right. It reads every pixel with GetPixel until the first non-white one, so
    ''' the cost grows with the size of the white margin.
    ''' </summary>
    Private Function GetNonWhitePixel(ByVal objBmp As Bitmap, ByVal SideIndex As Integer) As Integer
        Dim intX As Integer
        Dim intY As Integer
        Dim objColor As Color

        Select Case SideIndex

            Case 1
                For intY = 0 To objBmp.Height - 1
                    For intX = 0 To objBmp.Width - 1
                        objColor = objBmp.GetPixel(intX, intY)
                        ' Hex gives no leading zeros and at most two digits per channel, so the
                        ' joined string is "FFFFFF" only when R, G and B are all 255. Alpha is
                        ' ignored. For example, (255,255,254) gives "FFFFFE" and counts as
                        ' non-white.
                        If (Hex(objColor.R) + Hex(objColor.G) + Hex(objColor.B)) <> "FFFFFF" Then
                            ' Returns the row just before the hit, clamped at 0, so one white row
                            ' stays above the content.
                            If intY = 0 Then Return intY
                            Return intY - 1
                        End If
                    Next
                Next

            Case 2
                For intX = 0 To objBmp.Width - 1
                    For intY = 0 To objBmp.Height - 1
                        objColor = objBmp.GetPixel(intX, intY)
                        If (Hex(objColor.R) + Hex(objColor.G) + Hex(objColor.B)) <> "FFFFFF" Then
                            If intX = 0 Then Return intX
                            Return intX - 1
                        End If
                    Next
                Next

            Case 3
                For intY = objBmp.Height - 1 To 0 Step -1
                    For intX = 0 To objBmp.Width - 1
                        objColor = objBmp.GetPixel(intX, intY)
                        If (Hex(objColor.R) + Hex(objColor.G) + Hex(objColor.B)) <> "FFFFFF" Then
                            ' Returns the row after the hit, which is an exclusive bound for the
                            ' rectangle height. A hit on the last row gives Height.
                            If intY = objBmp.Height - 1 Then Return objBmp.Height
                            Return intY + 1
                        End If
                    Next
                Next

            Case 4
                For intX = objBmp.Width - 1 To 0 Step -1
                    For intY = 0 To objBmp.Height - 1
                        objColor = objBmp.GetPixel(intX, intY)
                        If (Hex(objColor.R) + Hex(objColor.G) + Hex(objColor.B)) <> "FFFFFF" Then
                            ' A hit on the last column gives Width. Otherwise the result is the
                            ' column after the hit, as the exclusive right edge.
                            If intX = objBmp.Width - 1 Then Return objBmp.Width
                            Return intX + 1
                        End If
                    Next
                Next

        End Select
        ' Reached when the bitmap is entirely white or SideIndex is not 1 to 4.
        Return 0
    End Function

End Class
