Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Runtime
Imports HyDrawCAD2024_Utility.CUtility

Partial Public Class ManagePort
    Inherits UserControl


    ''' <summary>
    ''' Works out the drawing path from the selected list item's tag, then opens that drawing, moves
    ''' its contents to the origin, makes it unitless and tags it with the symbol name. Each of
    ''' these steps acts on oActiveDocument, so the order matters: oActiveDocument must point at the
    ''' opened drawing before MoveAllEntitytoOrigin and AddExtensionData run.
    ''' </summary>
    Public Sub EditPort()

        Dim strCaption As String = resManager.GetString("EditSymbol")

        ' Starts as the current document and is replaced by the opened symbol drawing further
        ' down.
        oActiveDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        oWindow = oActiveDocument.Window

        Try

            ' This turns off the Windows Forms cross-thread check for every control in the
            ' process, not only this one, so later control access from a non-UI thread will not
            ' throw.
            Control.CheckForIllegalCrossThreadCalls = False

            ' SelectedItems(0) throws when nothing is selected; the outer Catch then exits without
            ' any message.
            If ListViewPort.SelectedItems(0).Tag Is Nothing Then Exit Sub


            ' The tag is split on "@": part 1 is the symbol name and part 2 is the folder under
            ' the library. For example "0@Flange@Valves" gives TopLevelLibraryPath &
            ' "Valves\dwg\Flange.dwg". A tag with fewer than three parts throws, and the outer
            ' Catch ends the method.
            Dim strTag() As String = ListViewPort.SelectedItems(0).Tag.ToString.Split(CType("@", Char))

            strTag = ListViewPort.SelectedItems(0).Tag.ToString.Split(CType("@", Char))
            Dim strDrawingName As String

            ' TopLevelLibraryPath is joined without a separator, so it must already end with a
            ' backslash.
            strDrawingName = TopLevelLibraryPath & strTag(2).Trim & "\dwg\" & strTag(1) & ".dwg"
            StrSymbolName = strTag(1)

            mvrDrawingName = strDrawingName
            ' The preview has the same layout: "...\Valves\dwg\Flange.dwg" pairs with
            ' "...\Valves\gif\Flange.gif".
            strGifFilename = TopLevelLibraryPath & strTag(2).Trim & "\gif\" & strTag(1) & ".gif"

            If Not File.Exists(strDrawingName) Then
                MsgBox(resManager.GetString("DrawingFileNotExistOrUsingEvalVersion"), MsgBoxStyle.OkOnly, strCaption)
                Exit Sub
            End If

            ' This is set before the open is attempted.
            IsOpenForEdit = True

            Try
                oDocsManager = Application.DocumentManager
                ' The drawing is opened for writing, and from here on oActiveDocument is the
                ' symbol drawing.
                oActiveDocument = Autodesk.AutoCAD.ApplicationServices.DocumentCollectionExtension.Open(oDocsManager, strDrawingName, False)

                BaseDoc = oActiveDocument


                ' SendStringToExecute only queues the zoom. It runs after this method returns, so
                ' it runs after the move and the tagging below, and ahead of the cc1 command
                ' queued later.
                oActiveDocument.SendStringToExecute("_Zoom" + vbCr + "_E" + vbCr, True, False, False)
                MoveAllEntitytoOrigin()


                ' The settings are read from the opened drawing, the unit is forced to Unitless,
                ' and they are written back to the same drawing.
                DrawingSettings = ReadData(oActiveDocument)

                DrawingSettings.DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.Unitless
                SaveData(DrawingSettings, oActiveDocument)

                ' The parameterless overload is used, so the xrecord stores StrSymbolName with
                ' "Ports".
                AddExtensionData()

                ' This goes to whichever document is active at this moment, not explicitly to
                ' oActiveDocument.
                Application.DocumentManager.MdiActiveDocument.SendStringToExecute("cc1 ", True, False, False)

            Catch ex As Exception
                ' Each earlier step commits its own transaction, so work that completed before a
                ' failure stays in the drawing.
                MsgBox(resManager.GetString("UnableToOpenDrawing"), MsgBoxStyle.OkOnly, strCaption)
                Exit Sub
            End Try

        Catch ex As Exception
            ' Failures before the open (no selection, a short tag) end the method silently.
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' The lock is taken after the transaction starts and is released before the transaction is
    ''' disposed. Only AutoCAD runtime exceptions abort here; any other exception reaches EditPort's
    ''' inner Catch.
    ''' </summary>
    Private Sub AddExtensionData()


        ' Routine demonstrating the ability to add xrecord data to
        ' a DBObject's extension dictionary.

        ' Method: this routine adds an xrecord to the drawing's named objects dictionary's extension dictionary.
        '         the xrecord will contain a ResultBuffer of data tied to the name "ManageLibrary". If the
        '         xrecord is already there, the function just overwrites it with a new ResultBuffer.


        Dim xrecName As String = "ManageLibrary"

        Dim rb As ResultBuffer = Nothing

        Dim acTrans As Transaction = oActiveDocument.TransactionManager.StartTransaction()

        Using acTrans
            ' Writing to a document from outside a command needs a document lock, because this
            ' document was opened from the application context.
            Using acDocLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = oActiveDocument.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
                ' Open up the drawing's named objects dictionary.
                Try
                    Dim daDesignerDict As DBObject = acTrans.GetObject(oActiveDocument.Database.NamedObjectsDictionaryId, OpenMode.ForRead)

                    ' Use the current ExtensionDictionary - or create a new one.
                    If daDesignerDict.ExtensionDictionary.IsNull Then
                        ' The object is raised to write only long enough to create the dictionary,
                        ' so the rest of the work keeps it open for read.
                        daDesignerDict.UpgradeOpen()
                        daDesignerDict.CreateExtensionDictionary()
                        daDesignerDict.DowngradeOpen()
                    End If

                    Dim extensionDict As DBDictionary = acTrans.GetObject(daDesignerDict.ExtensionDictionary, OpenMode.ForRead)

                    Dim xRec As Xrecord

                    ' Now, create a Xrecord, and dump some data in it.

                    Dim newLoadData As New ResultBuffer

                    ' Entry order is fixed: the symbol name comes first, then the category string.
                    newLoadData.Add(New TypedValue(1000, StrSymbolName))

                    newLoadData.Add(New TypedValue(1002, "Ports"))

                    ' Be prepared - the xrecord may already exist.
                    Try
                        ' GetAt throws when the key is absent, so the Catch block below is the
                        ' "create new" branch.
                        Dim daDesignerXRecId As ObjectId = extensionDict.GetAt(xrecName)

                        ' If we got to this point, the xrecord is there, so update it.
                        xRec = acTrans.GetObject(daDesignerXRecId, OpenMode.ForRead)
                        xRec.UpgradeOpen()
                        xRec.Data = newLoadData
                        xRec.DowngradeOpen()
                        xRec.Dispose()

                    Catch
                        ' Sure enough - the xrecord isn't there so 
                        ' add it.
                        xRec = New Xrecord

                        ' Add data to the buffer
                        xRec.Data = newLoadData
                        ' Add the newly created xrecord to the dictionary
                        extensionDict.UpgradeOpen()
                        ' The xrecord has to be in the dictionary before it is handed to the
                        ' transaction.
                        extensionDict.SetAt(xrecName, xRec)
                        extensionDict.DowngradeOpen()

                        ' Add the newly created xrecord to the transaction.
                        acTrans.AddNewlyCreatedDBObject(xRec, True)

                        xRec.Dispose()
                    End Try

                    ' If got this far, we must have stored the xrecord
                    ' successfully.
                    acTrans.Commit()

                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    ' The abort discards a newly created extension dictionary along with the
                    ' xrecord.
                    acTrans.Abort()
                    Exit Sub
                End Try
            End Using
        End Using


    End Sub
    ''' <summary>
    ''' Same logic as the other overload, but it stores strDwgName with "Components" and takes no
    ''' document lock. The caller must already be able to write to odoc.
    ''' </summary>
    Private Sub AddExtensionData(ByVal odoc As Autodesk.AutoCAD.ApplicationServices.Document)


        ' Routine demonstrating the ability to add xrecord data to
        ' a DBObject's extension dictionary.

        ' Method: this routine adds an xrecord to the drawing's named objects dictionary's extension dictionary.
        '         the xrecord will contain a ResultBuffer of data tied to the name "ManageLibrary". If the
        '         xrecord is already there, the function just overwrites it with a new ResultBuffer.


        Dim xrecName As String = "ManageLibrary"

        Dim rb As ResultBuffer = Nothing

        Dim acTrans As Transaction = odoc.TransactionManager.StartTransaction()

        Using acTrans
            ' Open up the drawing's named objects dictionary.
            Try
                Dim daDesignerDict As DBObject = acTrans.GetObject(odoc.Database.NamedObjectsDictionaryId, OpenMode.ForRead)

                ' Use the current ExtensionDictionary - or create a new one.
                If daDesignerDict.ExtensionDictionary.IsNull Then
                    daDesignerDict.UpgradeOpen()
                    daDesignerDict.CreateExtensionDictionary()
                    daDesignerDict.DowngradeOpen()
                End If

                Dim extensionDict As DBDictionary = acTrans.GetObject(daDesignerDict.ExtensionDictionary, OpenMode.ForRead)

                Dim xRec As Xrecord

                ' Now, create a Xrecord, and dump some data in it.

                Dim newLoadData As New ResultBuffer

                ' The value stored here is whatever strDwgName holds when this is called.
                newLoadData.Add(New TypedValue(1000, strDwgName))

                newLoadData.Add(New TypedValue(1002, "Components"))

                ' Be prepared - the xrecord may already exist.
                Try
                    Dim daDesignerXRecId As ObjectId = extensionDict.GetAt(xrecName)

                    ' If we got to this point, the xrecord is there, so update it.
                    xRec = acTrans.GetObject(daDesignerXRecId, OpenMode.ForRead)
                    xRec.UpgradeOpen()
                    xRec.Data = newLoadData
                    xRec.DowngradeOpen()

                Catch
                    ' Sure enough - the xrecord isn't there so 
                    ' add it.
                    xRec = New Xrecord

                    ' Add data to the buffer
                    xRec.Data = newLoadData
                    ' Add the newly created xrecord to the dictionary
                    extensionDict.UpgradeOpen()
                    extensionDict.SetAt(xrecName, xRec)
                    extensionDict.DowngradeOpen()

                    ' Add the newly created xrecord to the transaction.
                    acTrans.AddNewlyCreatedDBObject(xRec, True)
                End Try

                ' If got this far, we must have stored the xrecord
                ' successfully.
                acTrans.Commit()


            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                acTrans.Abort()
                Exit Sub
            End Try
        End Using


    End Sub

    Private Sub MoveAllEntitytoOrigin()
        Dim ed As Editor = oActiveDocument.Editor

        ' INSBASE is read through Application, that is from the document current at this moment.
        ' Moving every entity by the vector from INSBASE to the origin puts the base point at
        ' 0,0,0. For example, INSBASE (10,5,0) gives a vector of (-10,-5,0), so an entity at
        ' (12,7,0) ends at (2,2,0).
        Dim insBase As Point3d = CType(Application.GetSystemVariable("INSBASE"), Point3d)
        Dim insBaseOrigin As Point3d = New Point3d(0, 0, 0)
        ' An empty drawing gives a non-OK status, and only the INSBASE reset at the end runs.
        Dim selectionres As PromptSelectionResult = ed.SelectAll()

        If selectionres.Status = PromptStatus.OK Then

            Dim selectionSet As SelectionSet = selectionres.Value
            Dim idArray As ObjectId() = selectionres.Value.GetObjectIds()

            If idArray.Length > 0 Then
                Dim mt As Matrix3d = Matrix3d.Displacement(insBase.GetVectorTo(insBaseOrigin))
                Dim acTrans As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction()
                Dim acDocLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = oActiveDocument.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
                Using acDocLock
                    Using acTrans
                        Try
                            For Each blkId As ObjectId In idArray
                                Dim acEnt As Entity = CType(acTrans.GetObject(blkId, OpenMode.ForWrite), Entity)
                                ' When INSBASE is already the origin, entities are still opened
                                ' for write but are not transformed.
                                If Not insBase.IsEqualTo(Point3d.Origin) Then
                                    acEnt.TransformBy(mt)
                                End If
                                acEnt.DowngradeOpen()
                                acEnt.Dispose()
                            Next

                            acTrans.Commit()

                        Catch ex As Exception
                            ' Any failure aborts the whole transaction, so either every entity
                            ' moves or none does.
                            acTrans.Abort()
                            Throw
                        End Try
                    End Using
                End Using
            End If
        End If

        ' This runs on every path except an aborted move, including an empty drawing.
        Using insBaseLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = oActiveDocument.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            Application.SetSystemVariable("INSBASE", insBaseOrigin)
        End Using

    End Sub

    ''' <summary>
    ''' Uses COM to size the active document window, zoom to extents, and export all model-space
    ''' entities as a BMP. It then trims the image and writes it to strGifFilename, so EditPort must
    ''' have set that name first.
    ''' </summary>
    Public Shared Sub CaptureImage(ByVal width As Integer, ByVal height As Integer)

        Try
            Dim Size As Size = New Size(width + 20, height + 58)

            Dim acaddoc As AcadDocument
            acaddoc = CType(Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication, AcadApplication).ActiveDocument

            ' Example: width 200 gives a window width of 175, while width 150 falls under 180 and
            ' gives 170. Height always gets 40 added.
            acaddoc.Height = height + 40
            acaddoc.Width = width - 25

            If width < 180 Then
                acaddoc.Width = width + 20
            End If


            acaddoc.Regen(Common.AcRegenType.acActiveViewport)


            ' LTSCALE is changed in the drawing itself and is not restored afterwards.
            Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("LTSCALE", 4)

            ' SendCommand is synchronous, unlike SendStringToExecute, so the zoom completes before
            ' the regen and export.
            acaddoc.SendCommand("_ZOOM" & Chr(13) & "_E" & Chr(13))
            acaddoc.Regen(Common.AcRegenType.acActiveViewport)
            Dim acSSet As AcadSelectionSet
            If Not acaddoc.SelectionSets Is Nothing Then
                ' A leftover "EXportImage" set is removed first because Add fails on a duplicate
                ' name.
                For Each acSSet In acaddoc.SelectionSets
                    If acSSet.Name = "EXportImage" Then
                        acSSet.Delete()
                        Exit For
                    End If
                Next acSSet
            End If

            Dim ssetObj As AcadSelectionSet
            ssetObj = acaddoc.SelectionSets.Add("EXportImage")

            ' The array holds exactly one slot per model-space entity; an empty model space gives
            ' an array of length zero.
            Dim g(acaddoc.ModelSpace.Count - 1) As Common.AcadEntity

            For i As Integer = 0 To acaddoc.ModelSpace.Count - 1
                g(i) = acaddoc.ModelSpace.Item(i)
            Next

            ssetObj.AddItems(g)

            Dim strFname As String

            ' The ".gif" is stripped because Export adds the extension itself:
            ' "...\gif\Flange.gif" becomes "...\gif\Flange" and is written as
            ' "...\gif\Flange.bmp".
            strFname = strGifFilename.Replace(".gif", String.Empty)

            acaddoc.Export(strFname, "BMP", ssetObj)
            ssetObj.Delete()
            ssetObj = Nothing
            acaddoc = Nothing

            Dim fsSource As FileStream


            fsSource = New FileStream(strFname & ".bmp", FileMode.Open, FileAccess.Read)

            Dim bmp As Bitmap
            Try
                Using imgEntityFile As System.Drawing.Image = Image.FromStream(fsSource)


                    ' Trimming happens before the stream is closed, because GDI+ may read image data from
                    ' the stream while it is still in use.
                    bmp = RemoveWhiteSpaceFromImage(imgEntityFile)
                End Using

            Finally
                fsSource.Close()
                fsSource.Dispose()
            End Try

            ' The temporary BMP can only be deleted once the stream no longer holds it open.
            File.Delete(strFname & ".bmp")

            bmp.Save(strGifFilename, System.Drawing.Imaging.ImageFormat.Gif)

            bmp.Dispose()


        Catch
            ' Any failure, such as strGifFilename being Nothing or the export failing, ends the
            ' method silently with no image written.
            Exit Sub
        End Try



    End Sub

    ''' <summary>
    ''' Erases every attribute definition from the block definition behind BlkRef, using the
    ''' caller's transaction. Nothing is saved until the caller commits. Attribute references
    ''' already on inserted blocks are not touched by this loop.
    ''' </summary>
    Private Sub DeleteDisplayText(ByVal acTrans As Transaction, ByRef BlkRef As BlockReference)
        Dim blockDef As BlockTableRecord = acTrans.GetObject(BlkRef.BlockTableRecord, OpenMode.ForWrite)
        For Each id As ObjectId In blockDef
            ' Every entity in the definition is opened for write, even when it turns out not to be
            ' an attribute definition.
            Dim bdEnt As DBObject = acTrans.GetObject(id, OpenMode.ForWrite)
            If TypeOf (bdEnt) Is AttributeDefinition Then

                bdEnt.Erase()

                bdEnt.Dispose()
            End If
        Next id
    End Sub

End Class
