Imports System.Drawing
Imports System.Windows.Forms
Imports VestLocalization
Imports HyDrawCAD2024_Utility
Imports ObvaRia
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports System.Runtime.InteropServices
Imports System.IO
Imports Exception = Autodesk.AutoCAD.Runtime.Exception
Partial Public Class ManagePort
    Inherits System.Windows.Forms.UserControl

    Sub AddSymbolDragDrop()

        ' The document events are detached while a temporary drawing is created, made current and
        ' closed, so those handlers do not see it; they are attached again once the run finishes.
        RemoveHandler oDocsManager.DocumentCreated, AddressOf oDocsManager_DocumentToBeActivated
        RemoveHandler oDocsManager.DocumentToBeActivated, AddressOf oDocsManager_DocumentToBeActivated
        RemoveHandler oDocsManager.DocumentBecameCurrent, AddressOf oDocsManager_BecameCurrent
        oActiveDocument = Core.Application.DocumentManager.MdiActiveDocument
        ' Keeps the drawing the user selected from, so it can be made current and maximized again
        ' after the temporary drawing has been used.
        Dim ActiveDoc As Document = oActiveDocument
        Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView()
        oActiveDocument.Window.Focus()

        ' Clearing the implied selection makes GetSelection prompt for a fresh pick instead of
        ' taking objects that were already highlighted.
        oActiveDocument.Editor.SetImpliedSelection(CType(Nothing, ObjectId()))


        Dim StTime As Boolean = False
        Dim PromptResult As PromptSelectionResult

        Dim PromptSelOptions As New PromptSelectionOptions
        PromptSelOptions.MessageForAdding = resManager.GetString("SelectExternalPortToAdd")
        PromptSelOptions.AllowDuplicates = False
        PromptSelOptions.SingleOnly = False
        PromptResult = oActiveDocument.Editor.GetSelection(PromptSelOptions)


        SelectedEntities = Nothing

        ' A cancelled or failed pick ends the command quietly; an empty pick gets a message
        ' instead.
        If PromptResult.Status = PromptStatus.OK Then
            SelectedEntities = PromptResult.Value.GetObjectIds()
        Else
            ReattachDocumentEvents()
            Exit Sub
        End If

        If SelectedEntities.Length = 0 Then
            MsgBox(resManager.GetString("SelectPortToAddIntoLibrary"), MsgBoxStyle.OkOnly, MsgCaption)
            ReattachDocumentEvents()
            Exit Sub
        End If
        Dim oEditor As Editor = oActiveDocument.Editor
        Dim Plugged As Boolean = False

        Dim opPortType As New PromptKeywordOptions(vbCrLf & resManager.GetString("PortType"))
        opPortType.Keywords.Add(resManager.GetString("Plugged"))
        opPortType.Keywords.Add(resManager.GetString("Open"))
        opPortType.Keywords.Default = resManager.GetString("Open")

        Dim kResult1 As PromptResult
        ' The point is taken before the open/plugged prompt and is later used as the Wblock base
        ' point and as the centre for rescaling.
        Dim InsertionPoint As Point3d = GetInsertionPoint()
        kResult1 = oActiveDocument.Editor.GetKeywords(opPortType)
        If kResult1.Status = PromptStatus.OK Then
            Dim PortType As String = kResult1.StringResult
            ' Only the localized Plugged keyword selects a plugged port; any other accepted keyword,
            ' including the default, leaves the port open.
            If PortType.Equals(resManager.GetString("Plugged")) Then Plugged = True
        Else
            ReattachDocumentEvents()
            Exit Sub
        End If
        ''select port
        Dim strMinExtent(1), strMaxExtent(1) As Double
        Dim oObjectIdCol As New ObjectIdCollection
        For Each objId As ObjectId In SelectedEntities
            oObjectIdCol.Add(objId)
        Next

        ' Nothing is written to the library unless the selection passes CheckConnectionPoint.
        If CheckConnectionPoint(oObjectIdCol) = False Then
            MsgBox(resManager.GetString("SymbolsDoNotHaveAConnectionPointAddAConnectionPoint"), MsgBoxStyle.OkOnly, MsgCaption)
            ReattachDocumentEvents()
            Exit Sub
        End If

        Dim savepath, strPortName As String
        Dim pathOpen, savepath1 As String
        ' Library layout is <library>\Miscellaneous Symbols\custom with dwg and gif subfolders,
        ' each created on first use.
        savepath = (oUtility.SymbolLibraryPath) & "\Miscellaneous Symbols\custom"
        savepath1 = savepath
        If Not (System.IO.Directory.Exists(savepath1)) Then
            System.IO.Directory.CreateDirectory(savepath1)
        End If
        pathOpen = savepath1 & "\gif\"
        savepath = savepath1 & "\dwg\"
        If Not (System.IO.Directory.Exists(pathOpen)) Then
            System.IO.Directory.CreateDirectory(pathOpen)
        End If
        If Not (System.IO.Directory.Exists(savepath)) Then
            System.IO.Directory.CreateDirectory(savepath)
        End If
        ' The counters scan the files in the order GetFiles returns them and advance only when a
        ' file holds the next expected number. For example, files ending _Open1 and then _Open2
        ' give 3, but if _Open2 is listed before _Open1 the result is 2.
        Dim str() As String = System.IO.Directory.GetFiles(savepath)
        Dim OpenPort As Integer = 1
        Dim PluggedPort As Integer = 1
        For Each a As String In str
            If a.Contains("Open" & OpenPort) Then
                OpenPort += 1
            End If
            If a.Contains("Plugged" & PluggedPort) Then
                PluggedPort += 1
            End If
        Next
        If Plugged Then
            ' The GUID keeps the name unique and the counter only adds a readable suffix, so a
            ' name looks like Custom_<GUID>_Plugged3.
            strDwgName = "Custom_" & System.Guid.NewGuid().ToString().ToUpper(resManager.GetEnCurrentCulture()) & "_Plugged" & PluggedPort
        Else
            strDwgName = "Custom_" & System.Guid.NewGuid().ToString().ToUpper(resManager.GetEnCurrentCulture()) & "_Open" & OpenPort
        End If
        IsOpenForEdit = True

        Dim SoldeletePort As Boolean = False
        pathOpen = pathOpen & strDwgName & ".gif"
        strGifFilename = pathOpen
        savepath = savepath & strDwgName & ".dwg"
        Dim SkipImage As Boolean = False
        Dim strBlockScale As Double = 1

        Try
            ' The selection is copied into a new drawing made from the metric template, and all
            ' edits below happen in that drawing and not in the user's one.
            Dim tmpDwgDocument As Document = oDocsManager.Add("HyDraw Metric.dwt")
            oSymbolProperty = New SymbolProperty(tmpDwgDocument)
            Dim db As Database = tmpDwgDocument.Database
            Dim oTrans As Transaction = tmpDwgDocument.Database.TransactionManager.StartTransaction()
            ' The new drawing is not the one the editor is working in, so it is locked for writing
            ' while the transaction changes it.
            Dim oDB As DocumentLock = tmpDwgDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            Try
                oActiveDocument.Database.Wblock(db, oObjectIdCol, InsertionPoint, DuplicateRecordCloning.Ignore)

                AddExtensionData(tmpDwgDocument)
                Dim bt As BlockTable = oTrans.GetObject(db.BlockTableId, OpenMode.ForRead)
                Dim btr As BlockTableRecord = oTrans.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                Dim btr1 As BlockTableRecordEnumerator = btr.GetEnumerator()
                Dim flag As Integer = 0
                Dim DeleteSolenoidID As Boolean = False
                Dim SolenoidResult As Integer
                ' Scans model space for text whose extended data mentions SOLENOID or FUNCTION in
                ' any letter case, because such ids may not be carried into a port symbol.
                While btr1.MoveNext()
                    Dim ent As Entity = oTrans.GetObject(btr1.Current, OpenMode.ForRead)
                    If TypeOf ent Is DBText Then
                        Dim AddText As DBText = ent
                        Dim rb As ResultBuffer = AddText.XData
                        If Not rb Is Nothing Then
                            Dim rbItem As TypedValue
                            Dim rb1 As ResultBufferEnumerator = rb.GetEnumerator()
                            While rb1.MoveNext()
                                rbItem = rb1.Current
                                If rbItem.Value.ToString.ToUpper.Contains("SOLENOID") Or rbItem.Value.ToString.ToUpper.Contains("FUNCTION") Then
                                    If flag = 0 Then
                                        ' The OK/Cancel question is asked only for the first
                                        ' match; later matches reuse that answer.
                                        SolenoidResult = MessageBox.Show(resManager.GetString("SolenoidCanOnlyBeAddedToAComponent") & vbNewLine _
                                                                & resManager.GetString("ClickOKToContinueTheCommandSolenoidIDWillNotBeAdded") & vbNewLine _
                                                                & resManager.GetString("ClickCancelToCancelTheCommand"), resManager.GetString("ManagePorts"), _
                                                                MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation)
                                        flag = 1
                                    End If
                                    ' A result of 1 is OK, so the text is erased. Cancel sets
                                    ' SkipImage, which skips every later step, so no drawing or
                                    ' preview is saved.
                                    If SolenoidResult = 1 Or DeleteSolenoidID Then
                                        DeleteSolenoidID = True
                                        AddText.UpgradeOpen()
                                        AddText.Erase()
                                    Else
                                        SkipImage = True
                                    End If
                                    ' Only the inner xdata loop ends here; the outer loop goes on
                                    ' to the next entity unless SkipImage is set.
                                    Exit While
                                End If
                            End While
                            If SkipImage Then Exit While
                        End If
                    End If

                End While
                If Not SkipImage Then
                    btr1 = btr.GetEnumerator()
                    ' For a block reference that is a valid symbol, its display text is removed,
                    ' it is set to unit scale and exploded into model space, and the original
                    ' reference is erased. PORT_NAME text is then cleared through HidePortText.
                    ' The loop leaves after its first pass.
                    While btr1.MoveNext()
                        Dim ent As Entity = oTrans.GetObject(btr1.Current, OpenMode.ForWrite)
                        If TypeOf ent Is BlockReference Then
                            Dim InsertSymbol As BlockReference = ent
                            If oSymbolProperty.IsValidSymbol(InsertSymbol) Then
                                DeleteDisplayText(oTrans, InsertSymbol)
                                InsertSymbol.ScaleFactors = New Scale3d(strBlockScale)
                                InsertSymbol.ExplodeToOwnerSpace()
                                InsertSymbol.Erase()
                            End If
                        End If
                        HidePortText(ent.ObjectId)
                        ent.DowngradeOpen()
                        Exit While
                    End While
                    btr1 = btr.GetEnumerator()
                    ' The X scale of the first reference named PORT, in any letter case, is taken
                    ' as the scale of the whole selection.
                    While btr1.MoveNext()
                        Dim ent As Entity = oTrans.GetObject(btr1.Current, OpenMode.ForRead)

                        If TypeOf ent Is BlockReference Then
                            Dim InsertSymbol As BlockReference = ent
                            If InsertSymbol.Name.ToUpper = "PORT" Then
                                strBlockScale = InsertSymbol.ScaleFactors.X
                                Exit While
                            End If
                        End If

                    End While
                    If strBlockScale.Equals(1) = False Then
                        ' Everything is scaled about the insertion point by 1/scale, which
                        ' returns the port to unit scale.
                        Dim BlkScaleMatrix As Matrix3d = Matrix3d.Scaling(1 / strBlockScale, InsertionPoint)
                        btr1 = btr.GetEnumerator()
                        While btr1.MoveNext()
                            Dim ent As Entity = oTrans.GetObject(btr1.Current, OpenMode.ForWrite)
                            ent.TransformBy(BlkScaleMatrix)
                            ent.DowngradeOpen()
                        End While

                    End If

                    ' The first visible entity seeds the box. After that, each visible entity
                    ' other than an attribute definition widens the XY bounding box that sets the
                    ' tag position and the preview size.
                    Dim index As Boolean = True
                    btr1 = btr.GetEnumerator()
                    Dim EntSymbId As ObjectId
                    While btr1.MoveNext()
                        Dim ent As Entity = oTrans.GetObject(btr1.Current, OpenMode.ForRead)
                        ' An attribute definition tagged ITEM# marks the symbol's item number.
                        ' Attribute definitions are left out of the bounding box.
                        If (TypeOf (ent) Is AttributeDefinition) Then
                            Dim objAttr As AttributeDefinition = ent
                            If objAttr.Tag = "ITEM#" Then
                                EntSymbId = objAttr.ObjectId
                            End If
                        Else
                            If ent.Visible = True Then
                                Dim oExtent As Extents3d = ent.GeometricExtents
                                If index Then
                                    strMinExtent(0) = oExtent.MinPoint.X
                                    strMinExtent(1) = oExtent.MinPoint.Y

                                    strMaxExtent(0) = oExtent.MaxPoint.X
                                    strMaxExtent(1) = oExtent.MaxPoint.Y
                                    index = False
                                Else
                                    If oExtent.MinPoint.X <= strMinExtent(0) Then strMinExtent(0) = oExtent.MinPoint.X
                                    If oExtent.MinPoint.Y <= strMinExtent(1) Then strMinExtent(1) = oExtent.MinPoint.Y

                                    If oExtent.MaxPoint.X >= strMaxExtent(0) Then strMaxExtent(0) = oExtent.MaxPoint.X
                                    If oExtent.MaxPoint.Y >= strMaxExtent(1) Then strMaxExtent(1) = oExtent.MaxPoint.Y
                                End If
                            End If
                        End If

                    End While

                    ' With no ITEM# tag, InsertItemID is asked to place one at the bottom-right
                    ' corner (max X, min Y) of the box.
                    If EntSymbId.IsNull Then
                        Dim ItemIDPosition As New Point3d(strMaxExtent(0), strMinExtent(1), 0)
                        If InsertItemID(oTrans, tmpDwgDocument, ItemIDPosition) Then
                            btr1 = btr.GetEnumerator()
                            While btr1.MoveNext()
                                Dim ent As Entity = oTrans.GetObject(btr1.Current, OpenMode.ForRead)
                                If (TypeOf (ent) Is AttributeDefinition) Then
                                    Dim objAttr As AttributeDefinition = ent
                                    If objAttr.Tag = "ITEM#" Then
                                        EntSymbId = objAttr.ObjectId
                                        objAttr.UpgradeOpen()
                                        ' The tag is moved so its lower-left extent sits one text
                                        ' height right of and above that corner. With max X 10,
                                        ' min Y 0 and height 2.5, it lands at (12.5, 2.5).
                                        objAttr.TransformBy(Matrix3d.Displacement(objAttr.GeometricExtents.MinPoint.GetVectorTo(New Point3d(strMaxExtent(0) + objAttr.Height, strMinExtent(1) + objAttr.Height, 0))))
                                        objAttr.DowngradeOpen()
                                        Exit While
                                    End If
                                End If
                            End While
                        End If
                    End If

                    ' The drawing is written only when an ITEM# tag exists, so a failed
                    ' InsertItemID leaves no file and no preview.
                    If Not EntSymbId.IsNull Then
                        tmpDwgDocument.Database.SaveAs(savepath, DwgVersion.Current)
                        If Not SoldeletePort Then

                            ' The tag is erased after the drawing has been written, so it is
                            ' missing from the preview capture that follows.
                            Dim ent As Entity = oTrans.GetObject(EntSymbId, OpenMode.ForWrite)
                            ent.Erase()
                            Dim objColor As UInteger
                            Try
                                ' The model background is set to white for the capture and
                                ' restored afterwards. A failure here is ignored and does not stop
                                ' the image step.
                                objColor = Autodesk.AutoCAD.ApplicationServices.Application.Preferences.Display.GraphicsWinModelBackgrndColor
                                Autodesk.AutoCAD.ApplicationServices.Application.Preferences.Display.GraphicsWinModelBackgrndColor = Convert.ToUInt32(System.Drawing.ColorTranslator.ToOle(Color.White))
                            Catch
                            End Try
                            Dim uiWidth, uiHeight As UInt32
                            Try

                                ' Both extents are drawing units and are rounded to whole numbers
                                ' on assignment to UInt32.
                                uiWidth = Math.Abs(strMaxExtent(0) - strMinExtent(0))
                                uiHeight = Math.Abs(strMaxExtent(1) - strMinExtent(1))
                                SaveImage(oTrans, tmpDwgDocument, uiWidth, uiHeight)
                            Catch
                            End Try
                            Try
                                ' The user's drawing is made current and maximized again and the
                                ' background colour is restored, whether or not the capture
                                ' worked.
                                oActiveDocument = ActiveDoc
                                oActiveDocument.Window.WindowState = Window.State.Maximized
                                Autodesk.AutoCAD.ApplicationServices.Application.Preferences.Display.GraphicsWinModelBackgrndColor = objColor
                                oDocsManager.CurrentDocument = oActiveDocument
                            Catch
                            End Try
                        End If
                    End If

                End If
                oTrans.Commit()
            Catch ex As Exception
                oTrans.Abort()
            Finally
                oDB.Dispose()
                oTrans.Dispose()
            End Try
            ' The temporary drawing is discarded without saving. The library copy on disk is the
            ' one written by SaveAs.
            tmpDwgDocument.CloseAndDiscard()
        Catch
        End Try
        ' The gallery is refreshed even when the run was cancelled or failed inside the Try,
        ' because strDwgName is already set by then.
        PopulatePortImages(True, strDwgName)
        AddHandler oDocsManager.DocumentCreated, AddressOf oDocsManager_DocumentToBeActivated
        AddHandler oDocsManager.DocumentToBeActivated, AddressOf oDocsManager_DocumentToBeActivated
        AddHandler oDocsManager.DocumentBecameCurrent, AddressOf oDocsManager_BecameCurrent
        SelectedEntities = Nothing
        IsOpenForEdit = False
    End Sub
    Private Sub ReattachDocumentEvents()
        AddHandler oDocsManager.DocumentCreated, AddressOf oDocsManager_DocumentToBeActivated
        AddHandler oDocsManager.DocumentToBeActivated, AddressOf oDocsManager_DocumentToBeActivated
        AddHandler oDocsManager.DocumentBecameCurrent, AddressOf oDocsManager_BecameCurrent
    End Sub
    ''' <summary>
    ''' SaveImage strips attribute definitions from the temporary drawing, turns the drawing size
    ''' into pixel bounds and captures the view with line smoothing turned off.
    ''' </summary>
    Private Sub SaveImage(oTrans As Transaction, acTempDoc As Document, owidth As UInt32, oheight As UInt32)
        ChangeSymbolToNonColor(acTempDoc)
        ' The regen makes the display show the changes from ChangeSymbolToNonColor before the
        ' capture.
        acTempDoc.Editor.Regen()

        Dim acBlkTbl As BlockTable
        acBlkTbl = oTrans.GetObject(acTempDoc.Database.BlockTableId, OpenMode.ForRead)

        ' Get the Model Space block table record

        Dim acBlkTblRec As BlockTableRecord = oTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
        Dim btr As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator()
        Try
            While btr.MoveNext()
                Dim ent As Entity = oTrans.GetObject(btr.Current, OpenMode.ForRead)
                If (TypeOf (ent) Is AttributeDefinition) Then
                    ent.UpgradeOpen()
                    ent.Erase()
                End If
            End While
            acBlkTbl.Dispose()
            acBlkTblRec.DowngradeOpen()
            acBlkTblRec.Dispose()
            ' Sizes are converted at 3.9 pixels per drawing unit and rounded back to whole
            ' numbers. A width of 20 units gives 78, which is raised to the 116 minimum, while 30
            ' units gives 117 and is kept.
            owidth *= 3.9
            oheight *= 3.9
            ' A width over 256 is capped at 256 and the height is multiplied by 256 divided by
            ' the old width. Height then has a floor of 40.
            If owidth > 256 Then
                oheight = CType(oheight * 256 / owidth, UInt32)
                owidth = 256
            ElseIf owidth < 116 Then
                owidth = 116
            End If
            If oheight < 40 Then
                oheight = 40
            End If
            ' LINESMOOTHING is set to 0 for the capture and its earlier value is written back
            ' afterwards. An exception thrown from the capture skips that write-back, because the
            ' Catch swallows it.
            Dim CurrentLineSmooth = Core.Application.GetSystemVariable("LINESMOOTHING")
            Core.Application.SetSystemVariable("LINESMOOTHING", 0)
            CaptureImage(CInt(owidth), CInt(oheight))
            Core.Application.SetSystemVariable("LINESMOOTHING", CurrentLineSmooth)
        Catch ex As System.Exception
        End Try
    End Sub
    ''' <summary>
    ''' HidePortText looks inside the definition of the given block reference for nested PORT
    ''' references and blanks their PORT_NAME attribute text. It uses its own transaction and lock
    ''' on the document that owns the object.
    ''' </summary>
    Sub HidePortText(oSymObjectID As ObjectId)
        Dim oOwnerDoc As Document = Core.Application.DocumentManager.GetDocument(oSymObjectID.Database)
        Dim oTrans As Transaction = oSymObjectID.Database.TransactionManager.StartTransaction()
        Dim oDB As DocumentLock = oOwnerDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Try
            Dim oEnt As Entity = oTrans.GetObject(oSymObjectID, OpenMode.ForRead)
            ' Ids that are not block references change nothing; the transaction is simply
            ' committed.
            If TypeOf oEnt Is BlockReference Then
                Dim oBlkRef As BlockReference = oEnt
                Dim oBlockTableRecord As BlockTableRecord = oTrans.GetObject(oBlkRef.BlockTableRecord, OpenMode.ForRead)
                Dim btr As BlockTableRecordEnumerator = oBlockTableRecord.GetEnumerator()
                While btr.MoveNext()
                    Dim ent As DBObject = oTrans.GetObject(btr.Current, OpenMode.ForRead)
                    If (TypeOf ent Is BlockReference) Then
                        Dim InsertSymbol As BlockReference = ent
                        If InsertSymbol.Name.ToUpper = "PORT" Then
                            Dim oCollection As New Collection
                            Dim oAttcollection As AttributeCollection = InsertSymbol.AttributeCollection
                            For Each objAttID As ObjectId In oAttcollection
                                Dim oAttr As AttributeReference = oTrans.GetObject(objAttID, OpenMode.ForWrite)
                                ' Tag and block name comparisons are upper-cased, so any letter
                                ' case of PORT and PORT_NAME matches.
                                If oAttr.Tag.ToUpper = "PORT_NAME" Then
                                    oAttr.TextString = ""
                                End If
                            Next

                        End If
                    End If

                End While
            End If
            oTrans.Commit()

        Catch ex As Exception
            oTrans.Abort()
        Finally
            oDB.Dispose()
            oTrans.Dispose()
        End Try
    End Sub
End Class
