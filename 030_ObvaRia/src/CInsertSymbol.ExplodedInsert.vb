Imports System.IO
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports HyDrawCAD2024_Utility
Imports HyDrawCAD2024_Utility.Settings
Imports TalvaBex.CGlobals
Imports System.Text

Partial Public Class CInsertSymbol
    'Drawing file path



    ''' <summary>
    ''' Reads the symbol drawing into a side database and copies its model-space entities into the
    ''' current model space at the chosen point. ID is the block record from Database.Insert, used
    ''' only for the preview and then erased. Returns False with strMsg set when validation fails;
    ''' otherwise returns True, even when the point prompt is cancelled and nothing is copied.
    ''' </summary>
    Private Function InsertExplodedSymbolIntoDrawing(ByRef SymbolID As ObjectId, ByRef strMsg As String, IsSymbol As Boolean) As Boolean


        Dim ThisEditor As Autodesk.AutoCAD.EditorInput.Editor
        Dim drwfilename As String
        Dim ObjSettings As HyDrawCAD2024_Utility.Settings
        Dim drawingUnit As HyDrawCAD2024_Utility.Settings.EnumUnitType
        Dim oCurDB As Database
        Dim ID As ObjectId
        Dim IsItemAttributeTobeDelete As Boolean
        Dim idmap As Autodesk.AutoCAD.DatabaseServices.IdMapping
        Dim Scr_ObjIdCOl As ObjectIdCollection
        Dim blkInsPoint As Point3d
        Dim bDrawingLockersNeeded As Boolean
        Dim PromptPoint As Point3d


        ThisEditor = MInsertSymbol.oDocument.Editor
        ' Each early Exit Function leaves the Boolean result at its default of False, so callers
        ' must read strMsg to learn why.
        If Trim(mvarDataLibrary) = "" Then
            strMsg = oResManager.GetString("DataLibraryNameNotBeEmpty")
            Exit Function
        ElseIf Trim(mvarDrawingName) = "" Then
            strMsg = oResManager.GetString("DrawingNameNotBeEmpty")
            Exit Function
        ElseIf Trim(mvarDrawingFolderPath) = "" Then
            strMsg = oResManager.GetString("DrawingFolderNotExist")
            Exit Function
        End If

        mvarDrawingFolderPath = ObjCutility.UnqualifyPath(mvarDrawingFolderPath)
        drwfilename = mvarDrawingFolderPath + "\" + mvarDrawingName
        If Not ObjCutility.IsFileExist(drwfilename) Then
            strMsg = oResManager.GetString("DrawingFileNotExistOrUsingDemoVersion")
            Exit Function
        End If

        ObjSettings = ObjSettingsutility
        ScaleFactor = 1

        ' Outside sub-system mode an imperial setting always scales by 1/25.4 rounded to six places
        ' (0.03937), whatever unit the symbol uses. A length of 25.4 becomes about 0.999998.
        If Not IsSubSystem Then
            If ObjSettings.DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.Imperial Then
                ScaleFactor = Math.Round(1 / 25.4, 6)
            End If
        End If

        ' Starts as Imperial and is replaced by the unit read from the symbol file once that file
        ' is open.
        drawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.Imperial

        oCurDB = MInsertSymbol.oDocument.Database


        bDrawingLockersNeeded = False
        ' When this returns True, ITEM# attribute definitions are left out of the copy so the
        ' drawing keeps a single item-number attribute.
        If IsItemAlreadyExists(MInsertSymbol.oDocument) Then
            bDrawingLockersNeeded = True
        End If

        idmap = New Autodesk.AutoCAD.DatabaseServices.IdMapping()
        Scr_ObjIdCOl = New ObjectIdCollection


        ' Built empty with no document attached; it stays open until the Finally block, because
        ' WblockCloneObjects later reads from it.
        Dim extDB As New Database(False, True)

        Try


            extDB.ReadDwgFile(drwfilename, IO.FileShare.Read, True, "")
            ' The returned block record id goes to the preview and is erased inside the write
            ' transaction.
            ID = MInsertSymbol.oDocument.Database.Insert(String.Empty, extDB, True)


            drawingUnit = ReadSymbolDrawingUnit(extDB)


            ' In sub-system mode the scale depends on both units. An imperial drawing with a
            ' metric symbol gives 0.03937, and a metric drawing with an imperial symbol gives
            ' 25.4. Matching units keep 1.
            If Me.IsSubSystem Then
                If ObjSettings.DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.Imperial Then
                    If drawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.Metric Then
                        ScaleFactor = Math.Round(1 / 25.4, 6)
                    End If
                Else
                    If drawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.Imperial Then
                        ScaleFactor = 25.4
                    End If
                End If
            End If

            Using objTrans As Transaction = extDB.TransactionManager.StartTransaction
                Dim blkTable As BlockTable
                blkTable = objTrans.GetObject(extDB.BlockTableId, OpenMode.ForRead)
                Dim msBtr As BlockTableRecord = objTrans.GetObject(blkTable(BlockTableRecord.ModelSpace), OpenMode.ForRead)

                Dim ThisObj As Autodesk.AutoCAD.DatabaseServices.Entity
                Dim entEnumerator As BlockTableRecordEnumerator = msBtr.GetEnumerator
                Dim entEnumerator2 As BlockTableRecordEnumerator = msBtr.GetEnumerator


                Dim IsSkip As Boolean


                ' Collects every model-space entity of the symbol file except skipped ITEM#
                ' definitions; only the ids are kept, and the objects are opened read-only.
                Do While entEnumerator.MoveNext
                    IsSkip = False
                    ThisObj = objTrans.GetObject(entEnumerator.Current, OpenMode.ForRead)

                    If TypeOf ThisObj Is AttributeDefinition Then
                        Dim textAttDef As AttributeDefinition
                        textAttDef = ThisObj
                        If textAttDef.Tag.ToUpperInvariant() = ItemIDTag Then
                            If bDrawingLockersNeeded Then
                                IsSkip = True
                            End If
                        End If
                    End If


                    If IsSkip = False Then
                        Scr_ObjIdCOl.Add(ThisObj.ObjectId)
                    End If
                Loop
                ' Nothing was changed, so the commit only ends the read transaction; the collected
                ' ids stay valid while extDB is open.
                objTrans.Commit()


                ' The symbol's base point and the target point are both passed to
                ' UpdateEntityMaping after cloning.
                blkInsPoint = extDB.Insbase
                IsItemAttributeTobeDelete = False
                PromptPoint = New Point3d

                ' If DoGetPoint returns False, the flag below stops the cloning, but the temporary
                ' block record is still erased and the transaction still commits.
                If Me.AskInsertionPoint Then
                    Dim oPreview As New SymbolPreview(mvarInsertedBlockName, ScaleFactor, False, True, False, False)
                    If oPreview.DoGetPoint(ID) = False Then
                        IsItemAttributeTobeDelete = True
                    End If
                    PromptPoint = oPreview.InSertionPoint
                    oPreview = Nothing
                Else
                    PromptPoint = New Point3d(Me.InsertPointX, Me.InsertPointY, 0)
                End If


                ' The current document is locked for the writes below, because they change its
                ' database.
                Using oDocumentLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = oDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
                    Using tr As Transaction = oDocument.Database.TransactionManager.StartTransaction
                        Dim oModelBTR As BlockTable
                        Dim oModelSpaceBtr As BlockTableRecord
                        Dim oBtr As BlockTableRecord

                        oModelBTR = tr.GetObject(oDocument.Database.BlockTableId, OpenMode.ForRead)
                        oModelSpaceBtr = tr.GetObject(oModelBTR(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                        ' The block record made by Database.Insert is only needed for the preview,
                        ' so it is erased here and not left in the block table.
                        oBtr = tr.GetObject(ID, OpenMode.ForWrite)

                        oBtr.Erase()

                        oBtr.DowngradeOpen()
                        oBtr = Nothing

                        If IsItemAttributeTobeDelete = False Then
                            ' Copies the collected entities straight into model space, so no block
                            ' reference is created. DuplicateRecordCloning.Ignore keeps the
                            ' current drawing's version of any same-named layer, style or other
                            ' symbol-table record.
                            oDocument.Database.WblockCloneObjects(Scr_ObjIdCOl, oModelSpaceBtr.ObjectId, idmap, Autodesk.AutoCAD.DatabaseServices.DuplicateRecordCloning.Ignore, False)
                            Dim _
                                ObjIdCol As ObjectIdCollection =
                                    New Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection()

                            ' Turns each source id into the id of its clone through idmap; ids
                            ' with no mapping are skipped, so ObjIdCol holds only entities that
                            ' now exist in the drawing.
                            For Each idx As ObjectId In Scr_ObjIdCOl
                                If idmap.Contains(idx) Then
                                    ObjIdCol.Add(idmap(idx).Value)
                                End If
                            Next

                            UpdateExplodedChildEntitiesNewHAndle(ObjIdCol)
                            UpdateEntityMaping(tr, Scr_ObjIdCOl, idmap, blkInsPoint, PromptPoint)
                            ' Solenoid renaming and text height changes run only for symbols, and
                            ' only on the newly cloned entities.
                            If IsSymbol = True Then

                                ChangeSolenoidNameAndFunction(ObjIdCol, MInsertSymbol.oDocument)

                                ChangeSolenoidTextHeightAccToExistingSolenoid(oModelSpaceBtr, ObjIdCol, tr)
                            End If

                        End If

                        tr.Commit()
                    End Using
                End Using


            End Using

        Finally
            extDB.Dispose()
        End Try

        Return True

    End Function


    ''' <summary>
    ''' Sorts the new DBText entities into solenoid labels and function labels by their first XData
    ''' value. Each solenoid label's digits are then carried onto its matching function label. This
    ''' runs while the caller's transaction is still open, so its transaction nests inside it.
    ''' </summary>
    Private Sub ChangeSolenoidNameAndFunction(ObjidCol As ObjectIdCollection, oDoc As Document)
        Dim LSTrans As Transaction
        LSTrans = oDoc.TransactionManager.StartTransaction()
        Dim solenoidTexts As New ObjectIdCollection()
        Dim functionTexts As New ObjectIdCollection()
        Dim text As DBText
        Dim i As ObjectId
        Try
            For Each i In ObjidCol
                Dim objEnt = CType(LSTrans.GetObject(i, OpenMode.ForRead), Entity)
                If TypeOf objEnt Is DBText Then
                    text = CType(objEnt, DBText)

                    ' An error while reading one text's XData is ignored, so the remaining texts
                    ' are still sorted.
                    Try
                        Dim x As ResultBuffer = text.XData
                        If x IsNot Nothing Then
                            ' The first XData value is tested after upper-casing: containing
                            ' SOLENOID makes it a candidate, and also containing FUNCTION makes it
                            ' a function label.
                            If x.AsArray(0).Value.ToString().ToUpperInvariant().Contains("SOLENOID") Then
                                If x.AsArray(0).Value.ToString().ToUpperInvariant().Contains("FUNCTION") Then
                                    functionTexts.Add(text.ObjectId)
                                Else
                                    solenoidTexts.Add(text.ObjectId)

                                End If

                            End If
                        End If
                    Catch ex As System.Exception
                    End Try

                End If
            Next
            For Each i In solenoidTexts
                Dim solenoidText = CType(LSTrans.GetObject(i, OpenMode.ForRead), DBText)
                Dim x As ResultBuffer = solenoidText.XData
                Dim solenoidName = x.AsArray(0).Value.ToString()
                Dim solenoidNameChars() As Char = CType(solenoidText.TextString, Char())
                Dim newText() As Char = CType(solenoidName, Char())
                Dim existingpoint = solenoidText.Position
                Dim existingNumbers As String = ""
                Dim newNumbers As String = ""
                ' existingNumbers holds the digits of the shown text and newNumbers the digits of
                ' the XData value. For example, a text "S12" whose XData value is "SOLENOID3"
                ' gives "12" and "3".
                For Each existingChar As Char In solenoidNameChars
                    If Char.IsDigit(existingChar) Then
                        existingNumbers &= existingChar
                    End If
                Next
                For Each newChar As Char In newText
                    If Char.IsDigit(newChar) Then
                        newNumbers &= newChar
                    End If
                Next
                ' The first function label whose text contains newNumbers is moved to the
                ' solenoid's X, keeping its own Y with Z set to 0, and is rewritten as
                ' "S12Function" for the example above. An empty newNumbers matches the first
                ' function label, because Contains("") is True.
                For Each j As ObjectId In functionTexts
                    Dim functionText = CType(LSTrans.GetObject(j, OpenMode.ForRead), DBText)
                    If functionText.TextString.Contains(newNumbers) Then
                        ' The text was opened for read, so it must be upgraded before its position
                        ' and string can be set, unless an earlier solenoid already upgraded it.
                        If Not functionText.IsWriteEnabled Then
                            functionText.UpgradeOpen()
                        End If
                        functionText.Position = New Point3d(existingpoint.X, functionText.Position.Y, 0)
                        functionText.TextString = "S" & existingNumbers & "Function"

                        Exit For
                    End If
                Next
            Next

            LSTrans.Commit()
        Catch ex As Exception
            LSTrans.Abort()
        Finally
            LSTrans.Dispose()
        End Try




    End Sub

    ''' <summary>
    ''' Takes the height of the first pre-existing solenoid text in the block record and gives that
    ''' height to every new solenoid text. NewEntities marks which entities are new, and acTrans
    ''' must be the open transaction that owns BlkTblRec.
    ''' </summary>
    Public Sub ChangeSolenoidTextHeightAccToExistingSolenoid(BlkTblRec As BlockTableRecord, NewEntities As ObjectIdCollection, acTrans As Transaction)


        Try


            Dim RecText As DBText
            Dim ThisObj As Autodesk.AutoCAD.DatabaseServices.Entity

            Dim existingTextHright As Double = 0

            Dim entEnumerator As BlockTableRecordEnumerator = BlkTblRec.GetEnumerator
            Do While entEnumerator.MoveNext
                ' Entities just cloned are skipped, so the reference height comes only from
                ' solenoid text that was already in the drawing.
                If Not NewEntities.Contains(entEnumerator.Current) Then
                    ThisObj = acTrans.GetObject(entEnumerator.Current, OpenMode.ForRead)
                    If TypeOf (ThisObj) Is DBText Then
                        RecText = ThisObj
                        Dim x As ResultBuffer = RecText.XData
                        If x IsNot Nothing Then
                            Dim y As ResultBufferEnumerator = x.GetEnumerator
                            Do While y.MoveNext
                                ' Every XData value is tested, not only the first, so SOLENOID in
                                ' any value marks the text.
                                If y.Current.Value.ToString().ToUpperInvariant().Contains("SOLENOID") Then
                                    existingTextHright = RecText.Height
                                    ' Leaves both loops as soon as the first matching text is
                                    ' found; later solenoid texts are not considered.
                                    GoTo Line4

                                End If
                            Loop
                        End If


                    End If

                End If
            Loop
Line4:

            For Each recently As ObjectId In NewEntities
                ThisObj = acTrans.GetObject(recently, OpenMode.ForRead)
                If TypeOf (ThisObj) Is DBText Then
                    RecText = ThisObj
                    Dim x As ResultBuffer = RecText.XData
                    If x IsNot Nothing Then
                        Dim y As ResultBufferEnumerator = x.GetEnumerator
                        Do While y.MoveNext
                            If y.Current.Value.ToString().ToUpperInvariant().Contains("SOLENOID") Then
                                ' A height of 0 means no existing solenoid text was found, and the
                                ' new texts keep their own height.
                                If Not existingTextHright = 0 Then
                                    If Not RecText.IsWriteEnabled Then
                                        RecText.UpgradeOpen()
                                    End If
                                    RecText.Height = existingTextHright
                                End If

                            End If
                        Loop
                    End If


                End If
            Next
        Catch ex As System.Exception

        End Try



    End Sub


    ''' <summary>
    ''' Tags oEnt with XData under the application name TempXData. The data is an XML element
    ''' holding the entity's handle, stored as a binary chunk. oEnt must be open for write in
    ''' acTrans, and onewDB must be the database that owns it.
    ''' </summary>
    Public Sub TempXDataToExplodedComp(oEnt As Entity, acTrans As Transaction, onewDB As Database)

        Try
            Dim oRegTable As RegAppTable
            oRegTable = acTrans.GetObject(onewDB.RegAppTableId, OpenMode.ForWrite)

            ' XData can only be attached under a registered application name, so the name is added
            ' to the RegAppTable the first time it is needed.
            If Not oRegTable.Has("TempXData") Then
                Dim oRegAppRecord As New RegAppTableRecord

                oRegAppRecord.Name = "TempXData"
                oRegTable.Add(oRegAppRecord)
                acTrans.AddNewlyCreatedDBObject(oRegAppRecord, True)
            End If

            Dim doc As System.Xml.Linq.XDocument = New System.Xml.Linq.XDocument()
            ' The handle's numeric value becomes the element text. For example, a handle value of
            ' 42 gives "<DwgReadHandle>42</DwgReadHandle>".
            Dim el As System.Xml.Linq.XElement = New System.Xml.Linq.XElement("DwgReadHandle", CObj(oEnt.Handle.Value))
            doc.Add(el)

            Dim rawString As String = doc.ToString
            Dim rb As New ResultBuffer()
            ' Group code 1001 names the application and 1004 holds the UTF-8 bytes of the XML.
            ' Assigning XData replaces this entity's data for that application.
            rb.Add(New TypedValue(1001, "TempXData"))
            Dim encoding As New UTF8Encoding
            Dim nowstringasArray() As Byte = encoding.GetBytes(rawString)
            rb.Add(New TypedValue(1004, nowstringasArray))
            oEnt.XData = rb

        Catch ex As System.Exception

        End Try



    End Sub

End Class
