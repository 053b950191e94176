Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Colors
Imports DrawingColor = System.Drawing.Color
Imports System.IO

Public Class FRmCreateImage

    Private minBoundryExt As Double() = New Double(1) {}
    Private maxBoundryExt As Double() = New Double(1) {}

    <CommandMethod("CreateImage")> _
    Shared Sub CreateImage()
        Dim FmModules As FRmCreateImage = Nothing
        FmModules = New FRmCreateImage()
        If FmModules Is Nothing Then
            Exit Sub
        End If

        Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(FmModules)
        FmModules = Nothing
    End Sub


    Private Sub Browse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Browse.Click
        FolderBrowserDialog1.SelectedPath = TextBox1.Text
        If FolderBrowserDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            TextBox1.Text = FolderBrowserDialog1.SelectedPath
            CheckForFiles()
        End If

    End Sub

    Private Sub CheckForFiles()
        Dim info As DirectoryInfo = New DirectoryInfo(TextBox1.Text)
        Dim files As FileInfo() = info.GetFiles("*.gif", SearchOption.AllDirectories)
        Label1.Text = Label1.Text & files.Length
        Label1.Visible = True
        files = Nothing
    End Sub

    Private Sub OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK.Click
        Dim FolderPath As String = TextBox1.Text
        Dim Dirinfo As DirectoryInfo
        Dirinfo = New DirectoryInfo(FolderPath)
        Dim fileentries As String
        Dim Foldername As String
        For Each dir As DirectoryInfo In Dirinfo.GetDirectories
            If dir.GetDirectories.Length = 0 Then
                fileentries = dir.FullName
                Foldername = dir.Name
                FileInfo(dir)
            Else
                For Each subdir As DirectoryInfo In Dirinfo.GetDirectories
                    fileentries = subdir.FullName
                    Foldername = subdir.Name
                    FileInfo(Dirinfo)
                Next
            End If

        Next
    End Sub



    Private Sub MoveAllEntitytoOrigin(ByVal DrawingFilePath As String)

        Dim acDoc As Document = Core.Application.DocumentManager.Open(DrawingFilePath, False)
        Dim acCurDb As Database
        acCurDb = acDoc.Database

        Dim ed As Editor = acDoc.Editor

        Dim selResText As PromptSelectionResult = ed.SelectAll()
        Dim basePt As Point3d = Core.Application.GetSystemVariable("INSBASE")
        Dim destPt As New Point3d(0, 0, 0)

        Dim selRes As PromptSelectionResult = ed.SelectAll()

        If selRes.Status = PromptStatus.OK Then
            Dim ss As SelectionSet = selRes.Value


            Dim ObjIds As ObjectId() = selRes.Value.GetObjectIds()
            If ObjIds.Length > 0 Then
                Dim mt As Matrix3d = Matrix3d.Displacement(basePt.GetVectorTo(destPt))

                Dim ts As Transaction = acDoc.Database.TransactionManager.StartTransaction()

                Dim docLock As DocumentLock = _
                        acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, _
                                           Nothing, _
                                           Nothing, _
                                           False)

                Try


                    For Each ObjId As ObjectId In ObjIds
                        Dim ent As Entity = ts.GetObject(ObjId, OpenMode.ForWrite)
                        If basePt.IsEqualTo(Point3d.Origin) = False Then
                            ent.TransformBy(mt)
                        End If
                        ent.DowngradeOpen()
                        ent.Dispose()
                    Next
                    ts.Commit()

                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    ts.Abort()
                Finally
                    ts.Dispose()
                    docLock.Dispose()
                    acDoc.CloseAndSave(DrawingFilePath)
                End Try

            End If

        End If
        Core.Application.SetSystemVariable("INSBASE", destPt)

    End Sub



    Private Sub ConvertToBlock(ByVal DrawingFilePath As String, ByVal FileName As String)

        Dim acDocMgr As DocumentCollection = Core.Application.DocumentManager
        Dim acDoc As Document = acDocMgr.Open(DrawingFilePath, False)
        Dim docLock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)

        Dim acCurDb As Database
        acCurDb = acDoc.Database

        Dim blkId As ObjectId

        Dim ed As Editor = acDoc.Editor


        Dim selRes As PromptSelectionResult = ed.SelectAll()

        If selRes.Status <> PromptStatus.OK Then
            Exit Sub
        Else
            Dim idArray As ObjectId() = selRes.Value.GetObjectIds()

            Dim objects As New ObjectIdCollection()

            For Each idvar As ObjectId In idArray
                objects.Add(idvar)
            Next
            blkId = ObjectId.Null
            Dim guid1 As Guid = Guid.NewGuid()
            Dim blkName As String = guid1.ToString
            Dim btr As New BlockTableRecord
            Using tr As Transaction = acCurDb.TransactionManager.StartTransaction()
                ' Check the block name, to see whether it's
                ' already in use

                Dim acBlkTbl As BlockTable
                acBlkTbl = tr.GetObject(acCurDb.BlockTableId, _
                                            OpenMode.ForRead)

                ' Open Model space for write

                Dim acBlkTblRec As BlockTableRecord
                acBlkTblRec = tr.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), _
                                                OpenMode.ForWrite, True, True)

                If Not acBlkTbl.Has(blkName) Then
                    acBlkTbl.UpgradeOpen()
                    btr.Name = blkName
                    acBlkTbl.Add(btr)
                    btr.AssumeOwnershipOf(objects)
                    tr.AddNewlyCreatedDBObject(btr, True)
                End If

                blkId = acBlkTbl(blkName)
                Dim acBlkRef As New BlockReference( _
                        New Point3d(0, 0, 0), _
                            blkId)
                Dim acBlkTblRecId As ObjectId = acBlkTblRec.AppendEntity(acBlkRef)
                ' Add the block reference to the transaction
                tr.AddNewlyCreatedDBObject(acBlkRef, True)
                ' Commit the transaction
                tr.Commit()

            End Using
            docLock.Dispose()
            acDoc.CloseAndSave(DrawingFilePath)
        End If

    End Sub
    Private Sub GetBoundingBox(ByVal acDoc As Document)
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Dim docLock As DocumentLock = _
                acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, _
                                   Nothing, _
                                   Nothing, _
                                   False)
        Try

            Dim acBlkTbl As BlockTable
            acBlkTbl = acTrans.GetObject(acDoc.Database.BlockTableId, _
                                         OpenMode.ForRead)

            ' Open the Block table record Model space for write
            Dim acBlkTblRec As BlockTableRecord
            acBlkTblRec = acTrans.GetObject( _
                acBlkTbl(BlockTableRecord.ModelSpace), _
                OpenMode.ForWrite)

            Dim acEnt As Entity
            Dim boundingBox As New Extents3d
            Dim blkEnumerator As BlockTableRecordEnumerator
            blkEnumerator = acBlkTblRec.GetEnumerator
            Dim first As Boolean = True
            ' Step through each object in Model space
            Do While blkEnumerator.MoveNext()
                acEnt = acTrans.GetObject(blkEnumerator.Current, _
                                             OpenMode.ForRead)
                If (acEnt.Visible = True) Then
                    boundingBox = acEnt.GeometricExtents
                    If (first = True) Then
                        minBoundryExt(0) = boundingBox.MinPoint.X
                        minBoundryExt(1) = boundingBox.MinPoint.Y
                        maxBoundryExt(0) = boundingBox.MaxPoint.X
                        maxBoundryExt(1) = boundingBox.MaxPoint.Y
                        first = False
                    Else
                        If (boundingBox.MinPoint.X <= minBoundryExt(0)) Then
                            minBoundryExt(0) = boundingBox.MinPoint.X
                        End If
                        If (boundingBox.MinPoint.Y <= minBoundryExt(1)) Then
                            minBoundryExt(1) = boundingBox.MinPoint.Y
                        End If
                        If (boundingBox.MaxPoint.X >= maxBoundryExt(0)) Then
                            maxBoundryExt(0) = boundingBox.MaxPoint.X
                        End If
                        If (boundingBox.MaxPoint.Y >= maxBoundryExt(1)) Then
                            maxBoundryExt(1) = boundingBox.MaxPoint.Y
                        End If
                    End If

                End If
            Loop

            acBlkTblRec.DowngradeOpen()
            acBlkTblRec.Dispose()
            acTrans.Commit()


        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            acTrans.Abort()
        Finally
            acDoc.Editor.UpdateScreen()
            docLock.Dispose()
            acTrans.Dispose()
        End Try
    End Sub

    Private Sub FileInfo(ByVal SubDir As DirectoryInfo)
        Dim dirinfo As DirectoryInfo
        dirinfo = SubDir
        Dim CurrentDocs As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim acDocMgr As DocumentCollection = Core.Application.DocumentManager
        Dim fileentries As String
        Dim eachfile As FileInfo
        For Each eachfile In dirinfo.GetFiles()
            fileentries = dirinfo.FullName & "\" & eachfile.Name
            If fileentries.Contains(".dwg") Then

                Try

                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    MsgBox("Unable to open the drawing!")
                End Try
            End If
        Next
        eachfile = Nothing
        dirinfo = Nothing
    End Sub

#Region "Method for Change Symbol to non-color Symbol"

    Friend Sub ChangeSymbolToNonColor(ByVal CurrentDocs As Document)

        Using acTrans As Transaction = CurrentDocs.Database.TransactionManager.StartTransaction()
            Dim Blkref As Entity
            Dim acLyrTbl As LayerTable
            Dim acLyrTblRec As LayerTableRecord
            Dim mentenum As BlockTableRecordEnumerator
            Dim acBlkTbl As BlockTable

            acBlkTbl = acTrans.GetObject(CurrentDocs.Database.BlockTableId, _
                                               OpenMode.ForRead)
            Dim docLock As DocumentLock = CurrentDocs.LockDocument(DocumentLockMode.ProtectedAutoWrite, _
                               Nothing, _
                               Nothing, _
                               False)

            Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

            mentenum = acBlkTblRec.GetEnumerator
            Do While mentenum.MoveNext
                Blkref = acTrans.GetObject(mentenum.Current, OpenMode.ForWrite)
                Blkref.Color = Color.FromColorIndex(ColorMethod.None, 7)

                If (TypeOf Blkref Is BlockReference) Then
                    ChangeBlockEnityColorToMonoChrome(acTrans, Blkref)

                End If
            Loop
            Blkref.Dispose()

            acLyrTbl = acTrans.GetObject(CurrentDocs.Database.LayerTableId, _
                                       OpenMode.ForRead)

            Dim objId As ObjectId
            For Each objId In acLyrTbl
                acLyrTblRec = acTrans.GetObject(objId, OpenMode.ForRead)
                If acLyrTblRec.Name = "PORT_SYM" Then
                    acLyrTblRec.UpgradeOpen()
                    acLyrTblRec.IsOff = True 'Turn layer off
                    acLyrTblRec.DowngradeOpen()
                End If
                acLyrTblRec.Dispose()
            Next
            acTrans.Commit()
        End Using

    End Sub

    Private Sub ChangeBlockEnityColorToMonoChrome(ByVal acTrans As Transaction, ByVal Blkref As BlockReference)
        Blkref.Color = Color.FromColorIndex(ColorMethod.None, 7)
        Dim attcoll As AttributeCollection = Blkref.AttributeCollection

        For indAttRef As Integer = 0 To attcoll.Count - 1
            Dim attref As AttributeReference
            attref = acTrans.GetObject(attcoll(indAttRef), OpenMode.ForWrite)
            attref.Color = Color.FromColorIndex(ColorMethod.None, 7)
            attref.DowngradeOpen()
            attref.Dispose()
        Next
        Dim Blockdef As BlockTableRecord
        Blockdef = acTrans.GetObject(Blkref.BlockTableRecord, OpenMode.ForWrite)
        Dim defEnum As BlockTableRecordEnumerator = Blockdef.GetEnumerator
        Dim blkEntity As Entity
        While defEnum.MoveNext()
            blkEntity = acTrans.GetObject(defEnum.Current, OpenMode.ForWrite)
            blkEntity.Color = Color.FromColorIndex(ColorMethod.None, 7)
            If (TypeOf blkEntity Is BlockReference) Then
                ChangeBlockEnityColorToMonoChrome(acTrans, blkEntity)
            End If
            blkEntity.DowngradeOpen()
            blkEntity.Dispose()
        End While
        Blockdef.DowngradeOpen()
        Blockdef.Dispose()
    End Sub
#End Region

    Private Sub RemoveAttriDef(ByVal acDoc As Document)
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Dim docLock As DocumentLock = _
                acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, _
                                   Nothing, _
                                   Nothing, _
                                   False)
        Try

            Dim acBlkTbl As BlockTable
            acBlkTbl = acTrans.GetObject(acDoc.Database.BlockTableId, _
                                         OpenMode.ForRead)

            ' Open the Block table record Model space for write
            Dim acBlkTblRec As BlockTableRecord
            acBlkTblRec = acTrans.GetObject( _
                acBlkTbl(BlockTableRecord.ModelSpace), _
                OpenMode.ForWrite)

            Dim acEnt As Entity
            Dim boundingBox As New Extents3d
            Dim first As Boolean = True
            Dim blkEnumerator As BlockTableRecordEnumerator
            blkEnumerator = acBlkTblRec.GetEnumerator
            ' Step through each object in Model space and
            ' erase attribute definitions and texts
            Do While blkEnumerator.MoveNext()
                acEnt = acTrans.GetObject(blkEnumerator.Current, OpenMode.ForWrite)
                If TypeOf acEnt Is AttributeDefinition Then
                    Dim secAttributeDefinition As AttributeDefinition = DirectCast(acEnt, AttributeDefinition)
                    secAttributeDefinition.Erase()

                End If
                If TypeOf acEnt Is DBText Then
                    Dim secDBtext As DBText = DirectCast(acEnt, DBText)
                    secDBtext.Erase()
                End If
            Loop


            acTrans.Commit()


        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            acTrans.Abort()
        Finally
            docLock.Dispose()
            acTrans.Dispose()

        End Try
    End Sub
    Private Function GetBoundingBoxScale(ByVal acDoc As Document) As Double()
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Dim docLock As DocumentLock = _
                acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, _
                                   Nothing, _
                                   Nothing, _
                                   False)
        Try
            ' Get the Block table for read
            Dim acBlkTbl As BlockTable
            acBlkTbl = acTrans.GetObject(acDoc.Database.BlockTableId, _
                                         OpenMode.ForRead)

            ' Open the Block table record Model space for write
            Dim acBlkTblRec As BlockTableRecord
            acBlkTblRec = acTrans.GetObject( _
                acBlkTbl(BlockTableRecord.ModelSpace), _
                OpenMode.ForWrite)
            Dim acEnt As Entity
            Dim boundingBox As New Extents3d
            Dim first As Boolean = True
            Dim blkEnumerator As BlockTableRecordEnumerator
            blkEnumerator = acBlkTblRec.GetEnumerator
            Dim pointMinXArr As Double() = New Double(50) {}
            Dim pointMinYArr As Double() = New Double(50) {}
            Dim pointMaxXArr As Double() = New Double(50) {}
            Dim pointMaxYArr As Double() = New Double(50) {}
            Dim index As Integer = 0
            Do While blkEnumerator.MoveNext()
                acEnt = acTrans.GetObject(blkEnumerator.Current, OpenMode.ForWrite)
                If (acEnt.Visible = True) Then
                    boundingBox = acEnt.GeometricExtents
                    If index > pointMinXArr.Length - 1 Then
                        ReDim Preserve pointMinXArr(index * 2)
                        ReDim Preserve pointMinYArr(index * 2)
                        ReDim Preserve pointMaxXArr(index * 2)
                        ReDim Preserve pointMaxYArr(index * 2)
                    End If
                    pointMinXArr(index) = boundingBox.MinPoint.X
                    pointMinYArr(index) = boundingBox.MinPoint.Y
                    pointMaxXArr(index) = boundingBox.MaxPoint.X
                    pointMaxYArr(index) = boundingBox.MaxPoint.Y
                End If
                index = index + 1

            Loop
            ReDim Preserve pointMinXArr(index - 1)
            ReDim Preserve pointMinYArr(index - 1)
            ReDim Preserve pointMaxXArr(index - 1)
            ReDim Preserve pointMaxYArr(index - 1)
            Dim retrunArrary As Double() = New Double(3) {}
            retrunArrary(0) = MaxBoundX(pointMaxXArr) - MinBoundX(pointMinXArr)
            retrunArrary(1) = MaxBoundY(pointMaxYArr) - MinBoundY(pointMinYArr)
            Return retrunArrary


        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            acTrans.Abort()
        Finally

            docLock.Dispose()
            acTrans.Dispose()

        End Try

    End Function
    Private Function MinBoundX(ByVal MinXBounds As Double()) As Double
        Dim i As Integer
        Dim myMinValue As Double = MinXBounds(0)
        If (MinXBounds.Length > 1) Then
            For i = 1 To MinXBounds.Length - 1
                If (myMinValue > MinXBounds(i)) Then
                    myMinValue = MinXBounds(i)
                End If
            Next
        End If
        Return myMinValue
    End Function
    Private Function MinBoundY(ByVal MinYBounds As Double()) As Double
        Dim i As Integer
        Dim myMinValue As Double = MinYBounds(0)
        If (MinYBounds.Length > 1) Then
            For i = 1 To MinYBounds.Length - 1
                If (myMinValue > MinYBounds(i)) Then
                    myMinValue = MinYBounds(i)
                End If
            Next
        End If
        Return myMinValue
    End Function
    Private Function MaxBoundX(ByVal MaxXBounds As Double()) As Double
        Dim i As Integer
        Dim myMaxValue As Double = MaxXBounds(0)
        If (MaxXBounds.Length > 1) Then
            For i = 1 To MaxXBounds.Length - 1
                If (myMaxValue < MaxXBounds(i)) Then
                    myMaxValue = MaxXBounds(i)
                End If
            Next
        End If
        Return myMaxValue
    End Function
    Private Function MaxBoundY(ByVal MaxYBounds As Double()) As Double
        Dim i As Integer
        Dim myMaxValue As Double = MaxYBounds(0)
        If (MaxYBounds.Length > 1) Then
            For i = 1 To MaxYBounds.Length - 1
                If (myMaxValue < MaxYBounds(i)) Then
                    myMaxValue = MaxYBounds(i)
                End If
            Next
        End If
        Return myMaxValue
    End Function

    Friend Function RemoveWhiteSpaceFromImage(ByVal myImage As System.Drawing.Image) As System.Drawing.Bitmap
        Dim bmp As Bitmap = New Bitmap(myImage)

        'get Rectangle width and height whith margins based on white pixels
        Dim first As Integer = GetNonWhitePixel(bmp, 3)
        Dim left As Integer = GetNonWhitePixel(bmp, 2)
        Dim top As Integer = GetNonWhitePixel(bmp, 1)
        Dim last As Integer = GetNonWhitePixel(bmp, 4)

        'Create new Image without margins
        Try
            Dim rect As Rectangle = New Rectangle(left, top, (last - left), (first - top))

            If rect.Width Or rect.Height <> 0 Then
                Return bmp.Clone(rect, bmp.PixelFormat)
            Else
                Return bmp
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Return bmp
        End Try
    End Function

    Private Function GetNonWhitePixel(ByVal objBmp As Bitmap, ByVal SideIndex As Integer) As Integer
        Dim i As Integer
        Dim j As Integer

        Dim objColor As DrawingColor

        Select Case SideIndex
            Case 1 'top
                For i = 0 To objBmp.Height - 1
                    For j = 0 To objBmp.Width - 1
                        objColor = objBmp.GetPixel(j, i)

                        If Hex(objColor.R) & Hex(objColor.G) & Hex(objColor.B) <> "FFFFFF" Then
                            If i = 0 Then Return i
                            Return i - 1
                        End If
                    Next
                Next
            Case 2 'left
                For i = 0 To objBmp.Width - 1
                    For j = 0 To objBmp.Height - 1
                        objColor = objBmp.GetPixel(i, j)

                        If Hex(objColor.R) & Hex(objColor.G) & Hex(objColor.B) <> "FFFFFF" Then
                            If i = 0 Then Return i
                            Return i - 1
                        End If
                    Next
                Next
            Case 3 'bottom
                For i = objBmp.Height - 1 To 0 Step -1
                    For j = 0 To objBmp.Width - 1
                        objColor = objBmp.GetPixel(j, i)

                        If Hex(objColor.R) & Hex(objColor.G) & Hex(objColor.B) <> "FFFFFF" Then
                            If i = objBmp.Height - 1 Then Return objBmp.Height
                            Return i + 1
                        End If
                    Next
                Next
            Case 4 'right
                For i = objBmp.Width - 1 To 0 Step -1
                    For j = 0 To objBmp.Height - 1
                        objColor = objBmp.GetPixel(i, j)

                        If Hex(objColor.R) & Hex(objColor.G) & Hex(objColor.B) <> "FFFFFF" Then
                            If i = objBmp.Width - 1 Then Return objBmp.Width
                            Return i + 1
                        End If
                    Next
                Next
        End Select

        Return 0 'no non-white pixel found
    End Function
End Class
