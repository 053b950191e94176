Imports System.Windows.Forms
Imports System.IO
Imports HyDrawCAD2024_Utility
Imports VestLocalization
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports System.Threading
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Internal
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application

Partial Public Class AddSymbol
    Inherits System.Windows.Forms.Form

    'For checking changes in the drawinges

    ''' <summary>
    ''' In build mode the whole drawing is taken without prompting and the source drawing is closed
    ''' afterwards; otherwise the user picks objects. The port is then copied into a new template
    ''' drawing and scaled by the inverse of the PORT block's X scale. The drawing and preview are
    ''' saved under the custom miscellaneous folder, and the library browser is notified.
    ''' </summary>
    Public Sub AddPort(Optional isBuildMode As Boolean = False)
        IsProcessing = True
        LibraryType = "PORT"
        Dim strFileName As String = ""
        oActiveDocument = Application.DocumentManager.MdiActiveDocument
        ' UserData is a hashtable, so Add would throw on a second call for the same document. The
        ' key is therefore added only when it is missing.
        If oActiveDocument.UserData.ContainsKey("PrevDoc") = False Then
            oActiveDocument.UserData.Add("PrevDoc", True)
        End If
        With oActiveDocument
            Dim io As Editor
            Dim PromptRes As PromptResult
            Dim objIDCol As ObjectIdCollection
            Dim InsPoint As Point3d
            Dim InsPoint1 As Point3d
            Dim startPt As Double()
            Dim endPt As Double()
            Dim strStampText1 As String
            Dim strLETextHt As String
            Dim oAcApp As CUtility

            Dim strSymbolLibraryPath As String
            Dim strImageFolder As String
            Dim strDwgFolder As String
            Application.MainWindow.Focus()
            Utils.SetFocusToDwgView()
            oActiveDocument.Window.Focus()
            Dim filesCountOpen As Integer
            Dim filesCountPlugged As Integer

            Dim emptySelection As ObjectId() = Nothing
            ' Clears any pick-first selection, so the prompt below starts empty instead of reusing
            ' objects that were already highlighted.
            oActiveDocument.Editor.SetImpliedSelection(emptySelection)
            Dim resMan As New ResManager
            Dim selOptions As New PromptSelectionOptions
            selOptions.MessageForAdding = resMan.GetString("SelectExternalPortToAdd")
            selOptions.AllowDuplicates = False
            selOptions.SingleOnly = False
            Dim selRes As PromptSelectionResult
            If Not isBuildMode Then
                selRes = oActiveDocument.Editor.GetSelection(selOptions)
            Else
                ' Build mode takes every object in the drawing, so the pick rules below must still
                ' hold for the whole drawing.
                selRes = oActiveDocument.Editor.SelectAll()
            End If

            Dim entList() As ObjectId
            ' A cancelled or failed selection ends the command quietly, without a message or the
            ' library event.
            If selRes.Status = PromptStatus.OK Then
                entList = selRes.Value.GetObjectIds()
            Else
                IsProcessing = False
                Exit Sub
            End If
            If entList.Length = 0 Then
                MsgBox(resMan.GetString("SelectPortToAddIntoLibrary"), MsgBoxStyle.ApplicationModal + MsgBoxStyle.OkOnly, resMan.GetString("AddPort"))
                IsProcessing = False
                Exit Sub
            End If

            'Check for multiple ports
            Dim portCount As Integer = 0
            ' Counts port symbols and stops at the second one. A selection with no port symbol
            ' passes this check and is left to the connection-point test later.
            For Each ent As ObjectId In entList
                If oSymbolProperty.IsPortSymbol(ent) Then
                    portCount += 1
                    If portCount > 1 Then
                        MsgBox(resMan.GetString("OnlyASingleValidExternalPortCanBeAddedToTheLibraryAtATime"), MsgBoxStyle.Exclamation, MsgHeading)
                        IsProcessing = False
                        Exit Sub
                    End If
                End If
            Next

            io = oActiveDocument.Editor

            Dim isPortPlugged As Boolean = False
            Dim KWOptions As New PromptKeywordOptions(vbCrLf + resMan.GetString("PortType"))
            KWOptions.Keywords.Add(resMan.GetString("Plugged"))
            KWOptions.Keywords.Add(resMan.GetString("Open"))
            KWOptions.Keywords.Default = resMan.GetString("Open")
            ' The default keyword is Open, so pressing Enter returns that. Escape or any other
            ' non-OK status ends the command.
            PromptRes = oActiveDocument.Editor.GetKeywords(KWOptions)
            If PromptRes.Status = PromptStatus.OK Then
                Dim ResValue As String
                ResValue = PromptRes.StringResult
                ' Only the localized Plugged keyword marks the port plugged. Any
                ' other keyword leaves it open.
                If ResValue.Equals(resMan.GetString("Plugged")) Then
                    isPortPlugged = True
                End If
            Else
                IsProcessing = False
                Exit Sub
            End If
            IsProcessing = False
            objIDCol = New ObjectIdCollection
            For Each objId As ObjectId In entList
                objIDCol.Add(objId)
            Next

            'Insert Point on database. 
            InsPoint = New Point3d()

            ' The insertion point found here becomes InsPoint1. InsPoint is then reset to the
            ' origin and used as the Wblock base point and as the scaling centre.
            If Not isBuildMode Then
                InsPoint = GetPortInsertionPoint(entList)
            Else
                InsPoint = GetInsertionPointFromDBPoint(oActiveDocument, 0, entList)
            End If

            InsPoint1 = InsPoint
            InsPoint = New Point3d()
            startPt = New Double(1) {}
            endPt = New Double(1) {}

            'Check whether selection set has solenoid
            If IsSolenoidPresent(objIDCol) Then
                IsProcessing = False
                Exit Sub
            Else
                If Not CheckConnectionPoint(objIDCol) Then
                    MsgBox(resMan.GetString("SymbolsDoNotHaveAConnectionPointAddAConnectionPoint"), MsgBoxStyle.ApplicationModal + MsgBoxStyle.OkOnly, resMan.GetString("AddPort"))
                    IsProcessing = False
                    Exit Sub
                End If
            End If

            strStampText1 = "PORT"
            strLETextHt = "PORT"
            oAcApp = New CUtility

            ' Custom ports live in a fixed "Miscellaneous Symbols\custom" folder under the symbol
            ' library root, with "gif" and "dwg" subfolders created on demand.
            strSymbolLibraryPath = (oAcApp.SymbolLibraryPath + "\Miscellaneous Symbols\") + "custom"
            strImageFolder = strSymbolLibraryPath
            If Not Directory.Exists(strImageFolder) Then
                Directory.CreateDirectory(strImageFolder)
            End If
            strImageFolder = strImageFolder & "\gif\"
            strDwgFolder = strSymbolLibraryPath & "\dwg\"

            If Not Directory.Exists(strImageFolder) Then
                Directory.CreateDirectory(strImageFolder)
            End If
            If Not Directory.Exists(strDwgFolder) Then
                Directory.CreateDirectory(strDwgFolder)
            End If

            Dim files As String() = Directory.GetFiles(strDwgFolder, "*.dwg")

            filesCountOpen = 1
            filesCountPlugged = 1

            ' The counter advances only when a file contains the next expected suffix in the order
            ' GetFiles returns them. For example, files ending _Open1 then _Open2 give 3, but if
            ' _Open2 comes first only _Open1 matches and the count is 2.
            For Each filea In files
                If filea.Contains("Open" & filesCountOpen) Then
                    filesCountOpen += 1
                End If
                If filea.Contains("Plugged" & filesCountPlugged) Then
                    filesCountPlugged += 1
                End If
            Next

            If isPortPlugged Then
                ' The name looks like Custom_<GUID>_Plugged3. The upper-case GUID keeps names
                ' unique even when the numeric suffix repeats.
                strFileName = "Custom_" & System.Guid.NewGuid().ToString().ToUpper(resMan.GetEnCurrentCulture()) & "_Plugged" & filesCountPlugged
            Else
                strFileName = "Custom_" & System.Guid.NewGuid().ToString().ToUpper(resMan.GetEnCurrentCulture()) & "_Open" & filesCountOpen
            End If
            strImageFolder = strImageFolder & strFileName & ".gif"
            strGifFilename = strImageFolder

            ' store dwg folder path
            strDwgFolder = strDwgFolder & strFileName & ".dwg"
            Dim isEntityScaleUp As Boolean = False
            Dim OutPortLength As Double = 1
            Dim ItemIdofAddSymbol As ObjectId = Nothing
            Dim oSrcDoc As Document = Nothing
            Dim isPortAdded As Boolean = False

            Try
                'Create a new document to store the selected objects to insert
                oDocsManager = Application.DocumentManager
                ' A fresh drawing from the named template receives the copied port. oSymProperty
                ' is bound to this new document, not to the active one.
                oSrcDoc = oDocsManager.Add("JalnoVik Metric.dwt")
                Dim oSymProperty As New ObvaRia.SymbolProperty(oSrcDoc)

                With oSrcDoc.Database
                    ' Start a transaction in the temp drawing.
                    Using oSrcTrans As Transaction = oSrcDoc.Database.TransactionManager.StartTransaction()
                        'Lock the document
                        Using oSrcLock As DocumentLock = oSrcDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
                            Try
                                ' Copies the selected objects into the template database with the
                                ' origin as base point. Ignore keeps the template's own records
                                ' when names clash.
                                oActiveDocument.Database.Wblock(oSrcDoc.Database, objIDCol, InsPoint, DuplicateRecordCloning.Ignore)

                                Dim oSrcBlockTbl As BlockTable = oSrcTrans.GetObject(oSrcDoc.Database.BlockTableId, OpenMode.ForRead)
                                Dim oSrcBlockTblRcd As BlockTableRecord = oSrcTrans.GetObject(oSrcBlockTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                                Dim oSrcEntEnum As BlockTableRecordEnumerator
                                Dim oSrcEnt As Entity
                                oSrcEntEnum = oSrcBlockTblRcd.GetEnumerator()
                                'Erase all blockrefrence symbol in src doc.
                                If Not isEntityScaleUp Then 'if entity is scale up means already done this steps, here checks not do again
                                    ' Valid symbol blocks have their display text removed and are
                                    ' exploded into model space before being erased. HidePortText
                                    ' is applied to every entity visited, exploded or not.
                                    While (oSrcEntEnum.MoveNext())
                                        oSrcEnt = oSrcTrans.GetObject(oSrcEntEnum.Current, OpenMode.ForWrite)
                                        If TypeOf oSrcEnt Is BlockReference Then
                                            Dim oSrcBlkRef As BlockReference = DirectCast(oSrcEnt, BlockReference)
                                            If oSymProperty.IsValidSymbol(oSrcBlkRef) Then
                                                ' Explode the block reference - Additional code added to remove the Tag attributes
                                                DeleteDisplayText(oSrcTrans, oSrcBlkRef)
                                                oSrcBlkRef.ExplodeToOwnerSpace()
                                                oSrcBlkRef.Erase()

                                            End If
                                        End If
                                        HidePortText(oSrcEnt.ObjectId, oSrcDoc)
                                        oSrcEnt.DowngradeOpen()
                                    End While

                                    'To get the scale factor of PORT entity.
                                    oSrcEntEnum = oSrcBlockTblRcd.GetEnumerator()
                                    ' The X scale of the first block reference named PORT,
                                    ' compared case-insensitively, becomes the normalising factor.
                                    ' If there is none, the factor stays 1.
                                    While (oSrcEntEnum.MoveNext())
                                        oSrcEnt = oSrcTrans.GetObject(oSrcEntEnum.Current, OpenMode.ForRead)
                                        If TypeOf oSrcEnt Is BlockReference Then
                                            Dim oSymbolBlkRef As BlockReference = DirectCast(oSrcEnt, BlockReference)

                                            If oSymbolBlkRef.Name.ToUpperInvariant() = "PORT" Then
                                                Dim PortScale As Double = oSymbolBlkRef.ScaleFactors.X
                                                OutPortLength = PortScale
                                                Exit While
                                            End If
                                        End If
                                    End While
                                    ' Moves the picked insertion point to the origin. Scaling
                                    ' about the origin by 1/scale follows, rounded to one decimal
                                    ' only for scales below 1. A PORT at scale 2 gives 0.5; scale 4
                                    ' gives 0.25.
                                    Dim mtNew As Matrix3d = Matrix3d.Displacement(InsPoint1.GetVectorTo(InsPoint))
                                    Dim mtScaleNew As Matrix3d = Matrix3d.Scaling(If(OutPortLength > 1.0, 1.0 / OutPortLength, Math.Round(1.0 / OutPortLength, 1)), InsPoint)

                                    ' Now move and scale every item in the temp drawing.
                                    oSrcEntEnum = oSrcBlockTblRcd.GetEnumerator()
                                    ' Both matrices are applied to every entity in model space, so
                                    ' the whole copy keeps its relative layout.
                                    While (oSrcEntEnum.MoveNext())
                                        oSrcEnt = oSrcTrans.GetObject(oSrcEntEnum.Current, OpenMode.ForWrite)
                                        oSrcEnt.TransformBy(mtNew)
                                        oSrcEnt.TransformBy(mtScaleNew)
                                        oSrcEnt.DowngradeOpen()
                                    End While

                                    Dim bFirst As Boolean = True

                                    oSrcEntEnum = oSrcBlockTblRcd.GetEnumerator()
                                    'start point for GIF file creation
                                    While (oSrcEntEnum.MoveNext())
                                        oSrcEnt = oSrcTrans.GetObject(oSrcEntEnum.Current, OpenMode.ForRead)
                                        If TypeOf oSrcEnt Is AttributeDefinition Then
                                            Dim oAttdef As AttributeDefinition = CType(oSrcEnt, AttributeDefinition)
                                            If (oAttdef.Tag = "ITEM#") Then
                                                ItemIdofAddSymbol = oAttdef.ObjectId()
                                            End If
                                        Else
                                            If oSrcEnt.Visible Then
                                                Dim enExtents As Extents3d = oSrcEnt.GeometricExtents
                                                ' The first visible entity seeds the box; later ones
                                                ' only widen it. For example, extents (0,0)-(4,2)
                                                ' then (1,-1)-(6,1) give the box (0,-1)-(6,2).
                                                If bFirst Then
                                                    startPt(0) = enExtents.MinPoint.X
                                                    startPt(1) = enExtents.MinPoint.Y
                                                    endPt(0) = enExtents.MaxPoint.X
                                                    endPt(1) = enExtents.MaxPoint.Y
                                                    bFirst = False
                                                Else
                                                    If enExtents.MinPoint.X <= startPt(0) Then
                                                        startPt(0) = enExtents.MinPoint.X
                                                    End If
                                                    If enExtents.MinPoint.Y <= startPt(1) Then
                                                        startPt(1) = enExtents.MinPoint.Y
                                                    End If
                                                    If enExtents.MaxPoint.X >= endPt(0) Then
                                                        endPt(0) = enExtents.MaxPoint.X
                                                    End If
                                                    If enExtents.MaxPoint.Y >= endPt(1) Then
                                                        endPt(1) = enExtents.MaxPoint.Y
                                                    End If
                                                End If
                                            End If
                                        End If

                                    End While
                                    ' Without an existing ITEM# attribute, one is inserted at the
                                    ' box's bottom-right corner. When that insertion reports
                                    ' success, model space is searched again so the new definition
                                    ' can be positioned.
                                    If ItemIdofAddSymbol.IsNull Then
                                        Dim ItemIdInsPoint As Point3d = New Point3d(endPt(0), startPt(1), 0)
                                        If PublicModule.InsertItemID(oSrcTrans, oSrcDoc, ItemIdInsPoint, "AddPort", False) Then
                                            Dim oSrcEntEnum1 As BlockTableRecordEnumerator = oSrcBlockTblRcd.GetEnumerator()
                                            Dim oSrcEnt1 As Entity
                                            While (oSrcEntEnum1.MoveNext())
                                                oSrcEnt1 = oSrcTrans.GetObject(oSrcEntEnum1.Current, OpenMode.ForRead)
                                                If TypeOf oSrcEnt1 Is AttributeDefinition Then
                                                    Dim oAttdef As AttributeDefinition = CType(oSrcEnt1, AttributeDefinition)
                                                    If (oAttdef.Tag = "ITEM#") Then
                                                        ItemIdofAddSymbol = oAttdef.ObjectId()
                                                        oAttdef.UpgradeOpen()
                                                        ' Moves the attribute's lower-left corner to half a
                                                        ' text height left of the box's right edge and two
                                                        ' heights above its bottom. With box (0,0)-(10,5)
                                                        ' and height 1, that corner lands at (9.5, 2).
                                                        oAttdef.TransformBy(Matrix3d.Displacement(oAttdef.GeometricExtents.MinPoint.GetVectorTo(New Point3d(endPt(0) - oAttdef.Height / 2, startPt(1) + 2 * oAttdef.Height, 0))))
                                                        oAttdef.DowngradeOpen()
                                                        Exit While
                                                    End If
                                                End If
                                            End While
                                        End If
                                    End If
                                End If
                                ' The drawing is written before the ITEM# attribute is erased
                                ' below. The saved library file therefore keeps the attribute.
                                oSrcDoc.Database.SaveAs(strDwgFolder, DwgVersion.Newest)

                                Dim oEnt As Entity
                                ' The erase runs only after SaveAs. The template document loses
                                ' the attribute, but the file on disk does not, and this happens
                                ' before the preview image is produced.
                                If ItemIdofAddSymbol.IsNull = False Then
                                    oEnt = oSrcTrans.GetObject(ItemIdofAddSymbol, OpenMode.ForWrite)
                                    oEnt.Erase()
                                End If

                                oSrcTrans.Commit()
                            Catch ex As System.Exception
                                ' Any failure inside the copy, transform or save steps rolls back
                                ' the template changes and is reported below. A file already
                                ' written by SaveAs stays on disk.
                                oSrcTrans.Abort()
                                Throw

                            End Try
                        End Using
                    End Using
                End With

                Try
                    ' The preview uses the bounding box gathered above. If the loop never ran,
                    ' both arrays stay at zero.
                    SavePortImage(oSrcDoc, startPt, endPt)
                    ' Focus returns to the earlier document before the template copy is discarded,
                    ' so closing it does not leave the template current.
                    PublicModule.MakePreviousDocumentCurrent()

                    oSrcDoc.CloseAndDiscard()
                    oSrcDoc = Nothing
                    isPortAdded = True

                    ' In build mode the source drawing is discarded too, because the whole drawing
                    ' was consumed as the port.
                    If isBuildMode Then
                        oActiveDocument.CloseAndDiscard()
                    End If

                    oActiveDocument = oDocsManager.CurrentDocument
                    oActiveDocument.Window.WindowState = Autodesk.AutoCAD.Windows.Window.State.Maximized

                Catch
                    Throw
                End Try
            Catch ex As System.Exception
                ' The template copy is closed and the error reported; the library is not told of
                ' a port that was not written.
                If oSrcDoc IsNot Nothing Then
                    Try
                        PublicModule.MakePreviousDocumentCurrent()
                        oSrcDoc.CloseAndDiscard()
                    Catch exClose As System.Exception
                        writeLog("AddPort close exception: " & exClose.ToString)
                    End Try
                End If
                MsgBox(ex.Message, MsgBoxStyle.Exclamation, MsgHeading)
            End Try
            ' Reached after success and also after an error reported by the catch above. The
            ' event is raised only once the port drawing and preview were written.
            IsProcessing = False
            entList = Nothing
            If isPortAdded Then
                RaiseEvent UpdateImageinLE(True, strFileName, LibraryType, False)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Returns the centre of the union of best-fit extents of all selected block references. When
    ''' an envelope is present, the result is snapped to port positions instead. If no block
    ''' reference is selected, indexing the empty lists throws, the catch aborts, and the origin is
    ''' returned.
    ''' </summary>
    Private Function GetSubSystemInsertionPoint(ByVal ValidSymbolCount As Integer, ByVal SelectedEntities As ObjectId()) As Point3d
        Dim objIDCol As New ObjectIdCollection

        Dim oPoint As New Point3d()

        Dim Pt1 As New Point3d()
        Dim ListPointX As New List(Of Double)
        Dim ListPointY As New List(Of Double)
        Dim DicResult As New Dictionary(Of String, Point3d)
        Dim DicResult1 As New Dictionary(Of String, Point3d)
        Dim MaxPoint As New Point3d()
        Dim MinPoint As New Point3d()
        Dim HasEnvelope As Boolean = False
        Using objTrans As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction
            Try
                For i As Integer = 0 To SelectedEntities.Length - 1
                    Dim oEnt As Entity = objTrans.GetObject(SelectedEntities(i), Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                    If TypeOf oEnt Is BlockReference Then
                        Dim oBlock As BlockReference = CType(oEnt, BlockReference)
                        ' Check whether selected blockref symbol is Envelope block
                        If oSymbolProperty.IsEnvelope(oEnt) Then
                            HasEnvelope = True
                        End If

                        MaxPoint = oBlock.GeometryExtentsBestFit.MaxPoint
                        MinPoint = oBlock.GeometryExtentsBestFit.MinPoint
                        ListPointX.Add(MaxPoint.X)
                        ListPointX.Add(MinPoint.X)

                        ListPointY.Add(MaxPoint.Y)
                        ListPointY.Add(MinPoint.Y)
                        ' PORT blocks are collected directly. With more than one valid symbol,
                        ' blocks carrying EnvelopeData XData also contribute the PORT references
                        ' nested in their definition, and their port sides are classified.
                        If oBlock.Name.ToUpperInvariant = "PORT" Then
                            objIDCol.Add(oBlock.ObjectId)
                        Else
                            If ValidSymbolCount > 1 Then
                                Dim obj As ResultBuffer = oBlock.GetXDataForApplication("EnvelopeData")
                                If Not obj Is Nothing Then
                                    MaxPoint = oBlock.GeometryExtentsBestFit.MaxPoint
                                    MinPoint = oBlock.GeometryExtentsBestFit.MinPoint
                                    Pt1 = New Point3d((MaxPoint.X + MinPoint.X) / 2, (MaxPoint.Y + MinPoint.Y) / 2, 0)

                                    Dim oBTR As BlockTableRecord = objTrans.GetObject(oBlock.BlockTableRecord, OpenMode.ForRead)
                                    Dim iter1 As BlockTableRecordEnumerator = oBTR.GetEnumerator()
                                    While iter1.MoveNext()
                                        Dim oEnt1 As DBObject = objTrans.GetObject(iter1.Current, OpenMode.ForRead)
                                        If TypeOf oEnt1 Is BlockReference Then
                                            Dim br1 As BlockReference = CType(oEnt1, BlockReference)
                                            If br1.Name.ToUpperInvariant = "PORT" Then
                                                objIDCol.Add(br1.ObjectId)
                                            End If
                                        End If
                                    End While

                                    CheckPortPositionForBlockReference(oBlock, objIDCol, objTrans)
                                End If
                            End If
                        End If
                    End If
                Next

                ' After sorting, the first and last entries give the overall minimum and maximum.
                ' For example, X values 2, 8, 3, 5 give MinX 2 and MaxX 8, so the centre X is 5.
                ListPointX.Sort()
                ListPointY.Sort()

                Dim MaxX As Double = ListPointX(ListPointX.Count - 1)
                Dim MaxY As Double = ListPointY(ListPointY.Count - 1)

                Dim MinX As Double = ListPointX(0)
                Dim MinY As Double = ListPointY(0)

                MaxPoint = New Point3d(MaxX, MaxY, 0)
                MinPoint = New Point3d(MinX, MinY, 0)
                Pt1 = New Point3d((MaxPoint.X + MinPoint.X) / 2, (MaxPoint.Y + MinPoint.Y) / 2, 0)
                If Not HasEnvelope Then
                    oPoint = Pt1
                Else
                    ' Exploded-block classification runs only when ports were found and no side
                    ' was filled yet. Either way the same priority applies: bottom, then top,
                    ' left, right, and finally the plain centre.
                    If objIDCol.Count > 0 And BottomPortsDictionary.Count = 0 And TopPortsDictionary.Count = 0 And LeftPortsDictionary.Count = 0 And RightPortsDictionary.Count = 0 Then
                        CheckPortPositionForExplodedBlock(objIDCol, objTrans, SelectedEntities)

                        If BottomPortsDictionary.Count > 0 Then
                            oPoint = FindInsertionPointBottomAndTop(BottomPortsDictionary, Pt1)
                        ElseIf TopPortsDictionary.Count > 0 Then
                            oPoint = FindInsertionPointBottomAndTop(TopPortsDictionary, Pt1)
                        ElseIf LeftPortsDictionary.Count > 0 Then
                            oPoint = FindInsertionPointLeftAndRight(LeftPortsDictionary, Pt1)
                        ElseIf RightPortsDictionary.Count > 0 Then
                            oPoint = FindInsertionPointLeftAndRight(RightPortsDictionary, Pt1)
                        Else
                            oPoint = Pt1
                        End If
                    Else
                        If BottomPortsDictionary.Count > 0 Then
                            oPoint = FindInsertionPointBottomAndTop(BottomPortsDictionary, Pt1)
                        ElseIf TopPortsDictionary.Count > 0 Then
                            oPoint = FindInsertionPointBottomAndTop(TopPortsDictionary, Pt1)
                        ElseIf LeftPortsDictionary.Count > 0 Then
                            oPoint = FindInsertionPointLeftAndRight(LeftPortsDictionary, Pt1)
                        ElseIf RightPortsDictionary.Count > 0 Then
                            oPoint = FindInsertionPointLeftAndRight(RightPortsDictionary, Pt1)
                        Else
                            oPoint = Pt1
                        End If
                    End If
                End If
                objTrans.Commit()

            Catch ex As System.Exception
                ' On failure the port lookups are lost and oPoint keeps whatever was assigned
                ' before the exception, which may be the origin.
                objTrans.Abort()
            End Try
        End Using


        ' Fresh dictionaries are created on every return path, including after an exception. Each
        ' call therefore starts with all four sides empty.
        TopPortsDictionary = New Dictionary(Of Point3d, String)
        BottomPortsDictionary = New Dictionary(Of Point3d, String)
        RightPortsDictionary = New Dictionary(Of Point3d, String)
        LeftPortsDictionary = New Dictionary(Of Point3d, String)
        Return oPoint
    End Function

    ''' <summary>
    ''' Resolves the library's symbol and data paths from its database row and picks a year folder
    ''' with under 1000 files. It creates gif and dwg subfolders, sets a GUID drawing name and the
    ''' GIF path, and returns the folder name.
    ''' </summary>
    Private Function GetSymbolFileName() As String
        Dim oAcApp As New CUtility
        Dim strSymbolLibraryPath As String = oAcApp.SymbolLibraryPath
        Dim strImageFolder As String
        Dim oData As New TalvaBex.HyDrawGenData()
        Dim rsLibraryData As System.Data.DataTable = oData.GetLibraryDetail(LibraryID)
        oData.Dispose()
        oData = Nothing
        ' Row 0 of the library detail table is required. An empty table throws here.
        strSymbolLibraryPath = strSymbolLibraryPath & "\" & rsLibraryData.Rows(0)("SymbolLibraryPath") & "\Symbols"
        strDataPath = oAcApp.SymbolLibraryPath & "\" & rsLibraryData.Rows(0)("LibraryName") & "\MenuData\" & rsLibraryData.Rows(0)("DataBaseName")
        Dim counter As Integer
        Dim NewFolder As String
        'Check whether Symbols folderpath is present or not

        NewFolder = DateTime.Now.Year.ToString()
        Dim symbolPath As String = strSymbolLibraryPath
        If Not Directory.Exists(symbolPath) Then
            Directory.CreateDirectory(symbolPath)
        End If
        symbolPath = symbolPath & "\" & NewFolder
        If Not Directory.Exists(symbolPath) Then
            Directory.CreateDirectory(symbolPath)
        Else
            counter = 0
            ' The first pass checks the plain year folder. Each retry names a folder
            ' "<year>-<counter>", places it under the symbols root and creates it if needed.
            ' The loop stops at the first folder with fewer than 1000 files, or after counter 20,
            ' keeping the last path.
            Do
                If Not counter = 0 Then
                    NewFolder = DateTime.Now.Year.ToString() & "-" & counter
                    symbolPath = strSymbolLibraryPath & "\" & NewFolder
                    If Not Directory.Exists(symbolPath) Then
                        Directory.CreateDirectory(symbolPath)
                    End If
                End If

                If Directory.GetFiles(symbolPath).Length < 1000 Then
                    Exit Do
                End If
                ' New year folder has to be created
                counter = counter + 1
            Loop Until counter > 20
        End If
        'end of symbol code
        strImageFolder = symbolPath & "\" & NewFolder & "gif\"
        DwgFilepath = symbolPath & "\" & NewFolder & "dwg\"
        If Not Directory.Exists(strImageFolder) Then
            Directory.CreateDirectory(strImageFolder)
        End If
        If Not Directory.Exists(DwgFilepath) Then
            Directory.CreateDirectory(DwgFilepath)
        End If

        ' Only the GUID forms the drawing name. The GIF path is built from it, while DwgFilepath
        ' holds just the folder.
        strDwgName = System.Guid.NewGuid().ToString().ToUpper(resManager.GetEnCurrentCulture())
        strGifFilename = strImageFolder & strDwgName & ".gif"
        Return NewFolder
    End Function
    ''' <summary>
    ''' Same layout as GetSymbolFileName, but for the library looked up by the name "Subsystems".
    ''' The year folder is always used, with no file-count limit.
    ''' </summary>
    Private Sub GetSubsystemFileName()
        Dim oAcApp As New CUtility

        Dim strImageFolder As String
        Dim strSymbolPath As String
        strSymbolPath = oAcApp.SubSystemDataPath
        Dim oData As New TalvaBex.HyDrawGenData()

        Dim SubsystemLibid As Integer = oData.GetLibraryID("Subsystems")
        Dim rsLibraryData As System.Data.DataTable = oData.GetLibraryDetail(SubsystemLibid)
        oData.Dispose()
        oData = Nothing
        strSymbolPath = strSymbolPath & "\Symbols"
        ' The data path takes its database name from row 0 of the Subsystems library detail, which
        ' must exist.
        strDataPath = oAcApp.SubSystemDataPath & "\MenuData\" & rsLibraryData.Rows(0)("DataBaseName")

        Dim symbolPath As String = strSymbolPath
        If Not Directory.Exists(symbolPath) Then
            Directory.CreateDirectory(symbolPath)
        End If
        symbolPath = symbolPath + "\" + DateTime.Now.Year.ToString()
        If Not Directory.Exists(symbolPath) Then
            Directory.CreateDirectory(symbolPath)
        End If

        ' Subfolders are "<year>gif" and "<year>dwg" inside the year folder, both created when
        ' missing.
        strImageFolder = symbolPath + "\" + DateTime.Now.Year.ToString() + "gif\"
        DwgFilepath = (symbolPath & "\") + DateTime.Now.Year.ToString() + "dwg\"
        If Not (Directory.Exists(strImageFolder)) Then
            Directory.CreateDirectory(strImageFolder)
        End If

        If Not (Directory.Exists(DwgFilepath)) Then
            Directory.CreateDirectory(DwgFilepath)
        End If

        ' A new GUID per call gives the drawing name. The GIF path combines it with the image
        ' folder just created.
        strDwgName = System.Guid.NewGuid().ToString().ToUpper(resManager.GetEnCurrentCulture())
        strGifFilename = strImageFolder & strDwgName & ".gif"

    End Sub
End Class
