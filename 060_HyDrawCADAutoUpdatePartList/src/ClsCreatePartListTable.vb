Imports System.Xml.Serialization
Imports System.IO
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices


''' <summary>
''' Add-in entry point and command host. AutoCAD creates one instance when the assembly loads and
''' calls Initialize, and calls Terminate when the application shuts down. The instance owns the
''' drawable overrules that paint warning markers on flagged table rows. It follows the current
''' document through document-manager events. It also serves the UpdatePartList command, which reads
''' the cached pick-first selection from ImpliedSelection, rewrites the selected tables in one
''' transaction and then clears that cache.
''' </summary>
Public Class ClsCreatePartListTable
    Implements IExtensionApplication

    ''' <summary>
    ''' Registered xdata application name that marks a table as a parts list. It filters both the
    ''' interactive table prompt and the overrule. UpdatePartList writes it back as the first xdata
    ''' item after every run, so an updated table keeps qualifying for selection and for marker
    ''' drawing.
    ''' </summary>
    Public Const ConXdataAppName As String = "VESTHyDrawPartsList"

    ''' <summary>
    ''' One resource manager is shared by every FPartsList this class creates. Each helper hands it
    ''' to FPartsList.SetResourceManager right before constructing the list builder, so that call
    ''' has to stay ahead of the constructor.
    ''' </summary>
    Dim oResManager As New VestLocalization.ResManager
    ''' <summary>
    ''' The document the settings handlers act on. It is replaced whenever a drawing is created or
    ''' becomes current, and UpdateSetting always reads from it. It therefore tracks the most recent
    ''' of those events, not the document that raised a particular command.
    ''' </summary>
    Dim acDocument As Document
    ''' <summary>
    ''' The overrule instances are kept in fields so that the objects registered in Initialize can
    ''' later be reached again in Terminate.
    ''' </summary>
    Private myDrawPartList As DrawPartList
    Private myDrawPortList As DrawPortList
    Private myDrawHoseList As DrawHoseList
    Private myDrawConnectorList As DrawConnectorList
    Public Shared IsPartListUpdated As Boolean
    ''' <summary>
    ''' Commands after which the drawing-unit setting is reloaded. CommandEndedHandler tests with
    ''' String.Contains on this whole text, so a command matches when its name appears anywhere
    ''' inside it. For example OPTIONS or CONFIG would also trigger a reload, not only the three
    ''' full names.
    ''' </summary>
    Private Const OptionCommands As String = "HYDRAWOPTIONS|CONFIGCON|INTERNETSETTINGS"

    ''' <summary>
    ''' Called by AutoCAD once when the assembly loads. The overrules are created and registered,
    ''' the global Overruling switch is turned on, and the document-manager events are hooked last.
    ''' Drawings opened afterwards get their per-document handlers through DocsManager_BecameCurrent
    ''' and DocsManager_Documentcreated, not here.
    ''' </summary>
    Public Sub Initialize() Implements IExtensionApplication.Initialize
        ' A drawing that is already open at load time raised its DocumentCreated event before any
        ' handler existed. It is therefore captured here, and further down it is given the same
        ' CommandEnded and quiescent-state handlers that the document events attach to later
        ' drawings.
        If Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument IsNot Nothing Then
            acDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            acDocument.PushDbmod()
            acDocument.PopDbmod()
        End If
        myDrawPartList = New DrawPartList
        myDrawPartList.SetXDataFilter(ConXdataAppName)
        ' Registers the overrule for every Table entity. Together with the xdata filter set on the
        ' line above, only tables that carry that application's xdata reach WorldDraw; untagged
        ' tables are drawn without entering the overrule.
        Overrule.AddOverrule(RXObject.GetClass(GetType(Autodesk.AutoCAD.DatabaseServices.Table)), myDrawPartList, False)
        ' Overruling is a process-wide switch. No registered overrule runs until it is True, so
        ' this must follow the AddOverrule calls for the markers to appear.
        Overrule.Overruling = True
        myDrawPortList = New DrawPortList
        myDrawPortList.SetXDataFilter("VESTHyDrawPortsList")
        Overrule.AddOverrule(RXObject.GetClass(GetType(Autodesk.AutoCAD.DatabaseServices.Table)), myDrawPortList, False)
        Overrule.Overruling = True
        myDrawHoseList = New DrawHoseList
        myDrawHoseList.SetXDataFilter("VESTHyDrawHoseList")
        Overrule.AddOverrule(RXObject.GetClass(GetType(Autodesk.AutoCAD.DatabaseServices.Table)), myDrawHoseList, False)
        Overrule.Overruling = True
        myDrawConnectorList = New DrawConnectorList
        myDrawConnectorList.SetXDataFilter("VESTHyDrawConnectorList")
        Overrule.AddOverrule(RXObject.GetClass(GetType(Autodesk.AutoCAD.DatabaseServices.Table)), myDrawConnectorList, False)
        Overrule.Overruling = True
        ' These three events keep acDocument, the drawing-unit setting and the per-document
        ' handlers in step as the user creates, switches between and closes drawings.
        AddHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.DocumentBecameCurrent, AddressOf DocsManager_BecameCurrent
        AddHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.DocumentCreated, AddressOf DocsManager_Documentcreated
        AddHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.DocumentToBeDestroyed, AddressOf DocsManager_DocumentTobeDestroyed
        If acDocument IsNot Nothing Then
            ' Editor idle time is when the pick-first set is captured into ImpliedSelection, ready
            ' for UpdatePartList to use as its input.
            AddHandler acDocument.Editor.EnteringQuiescentState, AddressOf onEnteringQuiescentState
            AddHandler acDocument.CommandEnded, AddressOf CommandEndedHandler
        End If
    End Sub

    ''' <summary>
    ''' Runs once when AutoCAD unloads the application. Setting Overruling to False turns off every
    ''' overrule in the session, not only the ones registered by this class.
    ''' </summary>
    Public Sub Terminate() Implements IExtensionApplication.Terminate
        Overrule.RemoveOverrule(RXObject.GetClass(GetType(Autodesk.AutoCAD.DatabaseServices.Table)), myDrawPartList)
        Overrule.Overruling = False
        myDrawPartList.Dispose()
    End Sub

    ''' <summary>
    ''' Raised when the user switches to another drawing. acDocument is pointed at the new drawing
    ''' before UpdateSetting runs, because UpdateSetting reads the settings of acDocument; reversing
    ''' these two steps would load the previous drawing's unit into the shared setting.
    ''' </summary>
    Private Sub DocsManager_BecameCurrent(ByVal sender As Object, ByVal e As DocumentCollectionEventArgs)
        If e.Document Is Nothing Then Exit Sub
        acDocument = e.Document
        UpdateSetting()
        RemoveHandler acDocument.CommandEnded, AddressOf CommandEndedHandler
        RemoveHandler acDocument.Editor.EnteringQuiescentState, AddressOf onEnteringQuiescentState
        AddHandler acDocument.CommandEnded, AddressOf CommandEndedHandler
        AddHandler acDocument.Editor.EnteringQuiescentState, AddressOf onEnteringQuiescentState
    End Sub

    ''' <summary>
    ''' Same steps as DocsManager_BecameCurrent, for a newly created or opened drawing: remember it,
    ''' load its drawing unit, and hook command-end and idle-time handling.
    ''' </summary>
    Private Sub DocsManager_Documentcreated(ByVal sender As Object, ByVal e As DocumentCollectionEventArgs)
        If e.Document Is Nothing Then Exit Sub
        acDocument = e.Document
        UpdateSetting()
        AddHandler acDocument.CommandEnded, AddressOf CommandEndedHandler
        AddHandler acDocument.Editor.EnteringQuiescentState, AddressOf onEnteringQuiescentState
    End Sub

    ''' <summary>
    ''' Detaches the handlers when a drawing is about to close. A NullReferenceException, for
    ''' example when e.Document is Nothing, is swallowed so that closing the drawing is never
    ''' interrupted by this handler.
    ''' </summary>
    Private Sub DocsManager_DocumentTobeDestroyed(ByVal sender As Object, ByVal e As DocumentCollectionEventArgs)
        Try
            RemoveHandler e.Document.CommandEnded, AddressOf CommandEndedHandler
            RemoveHandler e.Document.Editor.EnteringQuiescentState, AddressOf onEnteringQuiescentState
        Catch ex As NullReferenceException
        End Try
    End Sub

    ''' <summary>
    ''' Edits the main customization file in memory. It builds a menu macro for the UpdatePartList
    ''' command and then takes it back out of the macro group. It also removes any item named Update
    ''' PartList from the shortcut menu used for tables. No save call follows, so the file on disk
    ''' is not changed by this method.
    ''' </summary>
    Public Sub RegisterContextMenu()
        MsgBox("RegisterContextMenu")
        ' MENUNAME holds the main customization file path without its extension, hence the
        ' appended .cuix.
        Dim strMenuFile As String = CStr(Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("MENUNAME") + ".cuix")
        Dim oCustomSection As New Autodesk.AutoCAD.Customization.CustomizationSection(strMenuFile)
        Dim oMenuGroup As Autodesk.AutoCAD.Customization.MenuGroup = oCustomSection.MenuGroup
        Dim oMacroGroup As Autodesk.AutoCAD.Customization.MacroGroup = Nothing
        Dim strMacroGroupName As String = "UpdatePartList"
        ' oMacroGroup stays Nothing unless a macro group named UpdatePartList already exists in
        ' the main menu group.
        If oCustomSection.MenuGroup.MacroGroups.Contains(strMacroGroupName) Then oMacroGroup = oCustomSection.MenuGroup.FindMacroGroup(strMacroGroupName)
        ' The trailing space in the macro text acts as Enter, so choosing the item would start
        ' UpdatePartList at once. The two resource names supply the small and large images for the
        ' item.
        Dim oMenuMacro As Autodesk.AutoCAD.Customization.MenuMacro = oMacroGroup.CreateMenuMacro("Update PartList", "UpdatePartList ", "", "Update the part list table", Autodesk.AutoCAD.Customization.MacroType.Menu, "tableexp.bmp", "RCDATA_PartsList_16", "RCDATA_PartsList_32")
        Dim oTablePopMenu As Autodesk.AutoCAD.Customization.PopMenu
        Dim IsMenuFound As Boolean
        Try
            ' The macro is removed from the group again straight after it is created; any failure
            ' while doing so is ignored.
            oMacroGroup.MenuMacros.Remove(oMenuMacro)
        Catch ex As Exception
        End Try
        oTablePopMenu = Nothing
        Dim oPopMenu As Autodesk.AutoCAD.Customization.PopMenu
        ' The table shortcut menu is the pop menu whose alias list contains OBJECT_ACAD_TABLE. The
        ' first such menu found is the one edited.
        For Each oPopMenu In oMenuGroup.PopMenus
            If oPopMenu.Aliases.Contains("OBJECT_ACAD_TABLE") Then
                oTablePopMenu = oPopMenu
                Exit For
            End If
        Next
        IsMenuFound = False
        ' Every item named exactly Update PartList is removed from that menu. The Deleted message
        ' box appears once for each item visited, not only for the ones removed.
        For Each oPopMenuItem As Autodesk.AutoCAD.Customization.PopMenuItem In oTablePopMenu.PopMenuItems
            If oPopMenuItem.Name = "Update PartList" Then
                IsMenuFound = True
                oTablePopMenu.PopMenuItems.Remove(oPopMenuItem)
            End If
            MsgBox("Deleted")
        Next
    End Sub

    ''' <summary>
    ''' Copies the drawing unit stored for acDocument into the shared ImpliedSelection.oDrawingUnit.
    ''' All four overrules read that value on every redraw to choose marker sizes and offsets, so a
    ''' unit change made through the option commands only affects the markers after this has run.
    ''' </summary>
    Public Sub UpdateSetting()
        Dim oSettings As HyDrawCAD2024_Utility.Settings = HyDrawCAD2024_Utility.CUtility.ReadData(acDocument)
        ImpliedSelection.oDrawingUnit = oSettings.DrawingUnit
        oSettings = Nothing
    End Sub

    Private Sub CommandEndedHandler(ByVal sender As Object, ByVal e As CommandEventArgs)
        ' GlobalCommandName is the command name independent of the user's language; upper-casing
        ' it lets the comparison ignore how the command was typed.
        If OptionCommands.Contains(e.GlobalCommandName.ToUpperInvariant) Then
            UpdateSetting()
        End If
    End Sub

    ''' <summary>
    ''' Fires whenever the editor goes idle. The cache is cleared first, so a selection from an
    ''' earlier idle period never survives, and it is refilled only when a pick-first set exists.
    ''' UpdatePartList carries no pick-set flag on its CommandMethod, so this cache is how it learns
    ''' which objects the user had selected beforehand. Any failure leaves the cache empty.
    ''' </summary>
    Private Sub onEnteringQuiescentState(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ImpliedSelection.ImpliedSelectedObjIDs = Nothing
            Dim acEditor As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
            Dim acTypValAr(0) As Autodesk.AutoCAD.DatabaseServices.TypedValue
            acTypValAr.SetValue(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1001, ConXdataAppName), 0)
            Dim acSelFtr As Autodesk.AutoCAD.EditorInput.SelectionFilter = New Autodesk.AutoCAD.EditorInput.SelectionFilter(acTypValAr)
            ' SelectImplied returns the current pick-first set without prompting. Any status other
            ' than OK leaves the cache as Nothing.
            Dim PromptSelresult As Autodesk.AutoCAD.EditorInput.PromptSelectionResult = acEditor.SelectImplied()
            If PromptSelresult.Status = PromptStatus.OK Then
                Dim oSelectionSet As SelectionSet = PromptSelresult.Value
                ' Only the first entry's selection method is checked. A set built by code rather
                ' than picked on screen reports NonGraphical and is not cached. The ids are stored
                ' whatever their type; SelectPartlistTable and UpdatePartList look for tables
                ' later.
                If oSelectionSet(0).SelectionMethod <> SelectionMethod.NonGraphical Then ImpliedSelection.ImpliedSelectedObjIDs = oSelectionSet.GetObjectIds
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Finds the parts-list format that is marked as default in the lists settings file. The XML is
    ''' deserialized into ListSettings, the PartsList entry is taken, and its Format array is
    ''' scanned for the item whose trimmed Name equals the trimmed DefaultFormat; a DefaultFormat of
    ''' " Standard " matches a format named "Standard". Nothing is returned when the XML cannot be
    ''' deserialized, when the entry has no formats, or when no name matches.
    ''' </summary>
    Public Function ReadPartListFormat() As CalvaTec.Formats
        Dim oListSettings As CalvaTec.ListSettings
        Dim oSerializer As New XmlSerializer(GetType(CalvaTec.ListSettings))
        Dim strSettingsFile As String
        Dim oUtility As New HyDrawCAD2024_Utility.CUtility
        strSettingsFile = oUtility.ListsSettingsFile
        oUtility = Nothing
        ' The reader is opened outside the Try, so a missing or locked settings file throws to the
        ' caller instead of returning Nothing. In UpdatePartList this call sits before the
        ' document lock and its Try, so the command stops at that point.
        Dim oReader As New StreamReader(strSettingsFile)
        Dim strDefaultFormat As String
        Dim oFormats() As CalvaTec.Formats
        Try
            oListSettings = CType(oSerializer.Deserialize(oReader), CalvaTec.ListSettings)
        Catch ex As Exception
            Return Nothing
        Finally
            oReader.Close()
        End Try
        If oListSettings.Lists.Formats("PartsList").Format Is Nothing Then
            Return Nothing
        Else
            strDefaultFormat = oListSettings.Lists.Formats("PartsList").DefaultFormat
            oFormats = oListSettings.Lists.Formats("PartsList").Format
            For i As Integer = 0 To oFormats.Length - 1
                If oFormats(i).Name.Trim = strDefaultFormat.Trim Then
                    Return oFormats(i)
                End If
            Next
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Command that brings the selected part-list tables up to date. It loads the default format,
    ''' write-locks the drawing and, in one transaction, walks each selected table from its last row
    ''' to its first. Rows flagged IsChanged get their cells rewritten from values stored in each
    ''' cell's custom data. Rows flagged IsErased are rebuilt from the drawing objects by
    ''' CheckForGrouping or by one of the accessory helpers. Clearing these flags is what removes
    ''' the markers the overrules draw.
    ''' </summary>
    <CommandMethod("UpdatePartList")> _
    Public Sub UpdatePartList()
        Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument

        Dim oPartListFormats As CalvaTec.Formats

        oPartListFormats = ReadPartListFormat()

        ' ProtectedAutoWrite gives the command write access to the database for the length of this
        ' Using block. The transaction is nested inside, so it always ends before the lock is
        ' released.
        Using acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction

                Try
                    ' Fills ImpliedSelection.ImpliedSelectedObjIDs, either by keeping a cached
                    ' pick-first set that contains a table or by prompting. If the prompt is
                    ' cancelled and nothing was cached, the list is Nothing, the For Each below
                    ' throws, and the Catch aborts the transaction, so nothing in the drawing
                    ' changes.
                    SelectPartlistTable(acDoc)
                    For Each ObjID As ObjectId In ImpliedSelection.ImpliedSelectedObjIDs

                        ' Each entry is opened for write. Entries that are not tables, which a
                        ' cached pick-first set may include, are passed over by the type test.
                        Dim ent As Entity = TryCast(acTrans.GetObject(ObjID, OpenMode.ForWrite), Entity)
                        If TypeOf ent Is Autodesk.AutoCAD.DatabaseServices.Table Then
                            Dim myTable As Autodesk.AutoCAD.DatabaseServices.Table = DirectCast(ent, Autodesk.AutoCAD.DatabaseServices.Table)
                            Dim myTableResBuff As ResultBuffer = myTable.GetXDataForApplication(ConXdataAppName)
                            ' A selected table without part-list xdata is skipped, and the
                            ' remaining tables are still processed.
                            If myTableResBuff Is Nothing Then Continue For
                            Try
                                Dim IsDeletedRow As Boolean = False
                                Dim IsSystemAccessoriesUpdate As Boolean = False
                                ' Rows are visited from the bottom up because the helpers delete
                                ' and insert rows at or near index i. Changes at or below the
                                ' current row then never shift the indexes of rows still to be
                                ' visited; in a six-row table, deleting row 4 while i = 4 leaves
                                ' rows 0 to 3 in place.
                                For i As Integer = myTable.Rows.Count - 1 To 0 Step -1
                                    Dim RowIsUpdate As Boolean = False
                                    Try
                                        ' GetCustomData fails for a row that never had IsChanged
                                        ' stored. The flag turns that failure into "not a changed
                                        ' row", and the row moves straight on to the erased check.
                                        Dim IschgFlag As Boolean = True
                                        Dim qtychanged As String
                                        Try
                                            qtychanged = CStr(myTable.Rows(i).GetCustomData("IsChanged"))
                                        Catch ex As Exception
                                            IschgFlag = False
                                        End Try

                                        If IschgFlag Then
                                            If myTable.Rows(i).GetCustomData("IsChanged").ToString.ToUpperInvariant = "TRUE" Then
                                                'chg for Qty
                                                Dim intQTY As Integer = 0
                                                Dim strColumnname As String
                                                ' The row quantity comes from the first column whose
                                                ' ColumnName custom data is qty or quantity, in any
                                                ' letter case. A cell holding 4 gives intQTY = 4.
                                                ' With no such column intQTY stays 0, which sends
                                                ' the row down the direct-write path below and turns
                                                ' every scaled numeric value into 0.
                                                For j As Integer = 0 To myTable.Columns.Count - 1 Step 1
                                                    Try
                                                        strColumnname = CStr(myTable.Columns(j).GetCustomData("ColumnName"))
                                                    Catch
                                                    End Try
                                                    ' If the first column has no ColumnName data,
                                                    ' strColumnname is still Nothing here and this call
                                                    ' throws; the Catch further out then leaves the row
                                                    ' flagged as changed and lets the erased check run.
                                                    If strColumnname.ToLowerInvariant = "qty" Or strColumnname.ToLowerInvariant = "quantity" Then
                                                        intQTY = CInt(myTable.Cells(i, j).Value)
                                                        Exit For
                                                    End If
                                                Next
                                                ' Second pass over the columns. Each column that has
                                                ' a ColumnName gets a candidate value from the
                                                ' cell's own custom data, stored under that name in
                                                ' upper case, so column Pressure reads key PRESSURE.
                                                ' Failures are caught per cell, so one bad cell does
                                                ' not stop the others in the row.
                                                For j As Integer = 0 To myTable.Columns.Count - 1 Step 1
                                                    Dim IsColumnfound As Boolean = True
                                                    Dim Colname As String
                                                    Try
                                                        Colname = CStr(myTable.Columns(j).GetCustomData("ColumnName"))
                                                    Catch
                                                        IsColumnfound = False
                                                    End Try
                                                    If IsColumnfound Then
                                                        Dim strNewValue As String = String.Empty

                                                        Try
                                                            strNewValue = CStr(myTable.Cells(i, j).GetCustomData(Colname.ToUpperInvariant))

                                                            ' Cells whose DATATYPE custom data equals 3 hold a
                                                            ' per-unit number that is multiplied by the row
                                                            ' quantity: a stored "2.5" with intQTY 4 becomes 10.
                                                            ' Empty values stay empty instead of being
                                                            ' converted.
                                                            If myTable.Cells(i, j).GetCustomData("DATATYPE") = 3 Then

                                                                If strNewValue.Trim <> "" Then
                                                                    strNewValue = CDbl(strNewValue) * intQTY
                                                                End If

                                                            End If

                                                            ' When the format keeps units in the cells rather
                                                            ' than in the header, the unit suffix of the old
                                                            ' text is carried over, taken from the last "(" to
                                                            ' the end: old "250 (bar)" and stored "300" give
                                                            ' "300 (bar)". With no format the text is kept as
                                                            ' stored.
                                                            If oPartListFormats IsNot Nothing AndAlso oPartListFormats.HeaderUnit = False Then
                                                                If myTable.Cells(i, j).Value.ToString.Contains("(") Then
                                                                    strNewValue = strNewValue & " " & myTable.Cells(i, j).Value.ToString.Remove(0, myTable.Cells(i, j).Value.ToString.LastIndexOf("("))
                                                                End If
                                                            End If
                                                            ' The comparison ignores letter case, so a value
                                                            ' that differs from the cell only in case leaves the
                                                            ' cell, its colour and the column alignment
                                                            ' untouched.
                                                            Dim strOldValue As String = myTable.Cells(i, j).Value.ToString()

                                                            If strOldValue.ToUpperInvariant <> strNewValue.ToUpperInvariant Then
                                                                ' Upper-casing is applied only after the comparison,
                                                                ' so on its own it never causes a rewrite.
                                                                If oPartListFormats IsNot Nothing Then
                                                                    If oPartListFormats.UpperCase = True Then
                                                                        strNewValue = strNewValue.ToUpperInvariant
                                                                    End If
                                                                End If

                                                                Dim intOldBgColor As Integer
                                                                Try
                                                                    intOldBgColor = CInt(myTable.Cells(i, j).GetCustomData("CellColor"))
                                                                Catch ex As Exception
                                                                End Try
                                                                Dim NewRowCount As Integer
                                                                ' With more than one item behind the row, the row is
                                                                ' regenerated from the drawing objects by
                                                                ' CheckForGrouping instead of receiving this single
                                                                ' value. That may split it into several rows and
                                                                ' deletes the original, which IsDeletedRow reports.
                                                                ' A row for a single item receives the value
                                                                ' directly.
                                                                If intQTY > 1 Then
                                                                    NewRowCount = CheckForGrouping(acDoc, myTable, i, oPartListFormats, IsDeletedRow)
                                                                Else
                                                                    myTable.Cells(i, j).Value = strNewValue
                                                                End If
                                                                myTable.Cells(i, j).ContentColor = Autodesk.AutoCAD.Colors.Color.FromColorIndex(ColorMethod.ByAci, 0)
                                                                ' After a rewrite the column alignment from the
                                                                ' format is applied again to every body row, so rows
                                                                ' inserted by CheckForGrouping follow the same rule
                                                                ' as the rest.
                                                                SetAlignmentForAllCell(myTable, GetAlignment(oPartListFormats, Colname), j)
                                                            End If
                                                        Catch ex As Exception

                                                        End Try

                                                    End If
                                                Next
                                                ' Clearing IsChanged removes the row's marker on the
                                                ' next redraw. Together with RowIsUpdate it also
                                                ' keeps this row out of the erased branch below in
                                                ' the same pass.
                                                myTable.Rows(i).SetCustomData("IsChanged", "False")
                                                RowIsUpdate = True
                                            End If
                                        End If
                                    Catch ex As Exception
                                    End Try
                                    Try
                                        ' A row takes the erased path only when the change path
                                        ' did not complete for it, and only when its IsErased
                                        ' custom data reads TRUE.
                                        If RowIsUpdate = False Then
                                            If myTable.Rows(i).GetCustomData("IsErased") IsNot Nothing Then
                                                If myTable.Rows(i).GetCustomData("IsErased").ToString.ToUpperInvariant = "TRUE" Then
                                                    ' The Exit For at the end of this body means it runs
                                                    ' once, for column 0; the loop only supplies j for
                                                    ' the alignment call.
                                                    For j As Integer = 0 To myTable.Columns.Count - 1 Step 1
                                                        Dim CellcolorNo As Integer
                                                        Dim cellColor As Integer = 0
                                                        Try
                                                            cellColor = CInt(myTable.Cells(i, j).GetCustomData("CellColor"))
                                                        Catch ex As Exception
                                                        End Try


                                                        ' SYSACCESSORY is tested before ACCESSORY because
                                                        ' the second text is contained in the first.
                                                        ' Swapping the tests would send system-accessory
                                                        ' rows to the component-accessory helper.
                                                        If myTable.Rows(i).GetCustomData("Handle").ToString.ToUpperInvariant.Contains("SYSACCESSORY") Then
                                                            ' System-accessory rows are rebuilt all at once for
                                                            ' the whole table, so this flag makes sure the
                                                            ' rebuild happens at most once per table in a run,
                                                            ' however many erased system-accessory rows are met.
                                                            If IsSystemAccessoriesUpdate = False Then
                                                                UpdateSystemAccessoriesForErased(myTable, oPartListFormats)
                                                                IsSystemAccessoriesUpdate = True
                                                                IsDeletedRow = True
                                                            End If

                                                        ElseIf myTable.Rows(i).GetCustomData("Handle").ToString.ToUpperInvariant.Contains("ACCESSORY") Then
                                                            ' i is passed by reference: the helper lowers it for
                                                            ' each row it deletes and raises it for each row it
                                                            ' inserts. Adding 1 here cancels the loop's Step -1,
                                                            ' so the next pass visits exactly the index the
                                                            ' helper left. A helper result of 6 becomes 7 here
                                                            ' and 6 again at Next.
                                                            UpdateCompAccessoriesForErased(myTable, oPartListFormats, acDoc, i, IsDeletedRow)
                                                            i += 1
                                                        Else
                                                            ' Ordinary component rows are regenerated from their
                                                            ' drawing objects, or deleted when none of those
                                                            ' objects can be found any more.
                                                            CellcolorNo = CheckForGrouping(acDoc, myTable, i, oPartListFormats, IsDeletedRow)
                                                        End If
                                                        Dim IsColfound As Boolean = True
                                                        Dim strColName As String
                                                        Try
                                                            strColName = CStr(myTable.Columns(j).GetCustomData("ColumnName"))
                                                        Catch
                                                            IsColfound = False
                                                        End Try
                                                        If IsColfound Then SetAlignmentForAllCell(myTable, GetAlignment(oPartListFormats, strColName), j)
                                                        Exit For
                                                    Next
                                                    ' When a helper deleted rows, index i may now hold a
                                                    ' different row, so IsErased is cleared only when
                                                    ' nothing was deleted. That removes the marker from
                                                    ' a row that stayed in place.
                                                    If IsDeletedRow = False Then
                                                        Try
                                                            myTable.Rows(i).SetCustomData("IsErased", "False")
                                                        Catch ex As Exception
                                                        End Try
                                                    End If

                                                End If
                                            End If
                                        End If
                                    Catch ex As Exception
                                    End Try
                                Next
                                ' The table's xdata is replaced by a new buffer that starts with
                                ' the same application name, so the table still passes the xdata
                                ' filter used by the selection prompt and by the overrule.
                                Dim myTableResBuff1 As Autodesk.AutoCAD.DatabaseServices.ResultBuffer = New Autodesk.AutoCAD.DatabaseServices.ResultBuffer()
                                myTableResBuff1.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1001, ConXdataAppName))
                                myTableResBuff1.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1040, True))
                                myTable.XData = myTableResBuff1
                            Catch ex As System.Exception
                            End Try
                        End If
                    Next
                    ' Reached only when no exception escaped. Per-row and per-cell failures were
                    ' already swallowed inside the loops, so a run commits whatever rows it
                    ' managed to update.
                    acTrans.Commit()
                Catch
                    ' Any escaping exception, including the one raised when no table was selected,
                    ' rolls back every table processed in this run.
                    acTrans.Abort()
                End Try
            End Using
        End Using 'locking document
        ' Clearing the cache after the run means the next UpdatePartList either uses a fresh
        ' pick-first set or prompts again.
        ImpliedSelection.ImpliedSelectedObjIDs = Nothing
    End Sub
    ''' <summary>
    ''' Decides which objects UpdatePartList processes and leaves their ids in
    ''' ImpliedSelection.ImpliedSelectedObjIDs. If the cached pick-first set holds at least one
    ''' Table, the whole cached set is kept, non-tables included. Otherwise the user is asked to
    ''' select objects that carry part-list xdata, until a selection is made or Esc is pressed. The
    ''' transaction only reads objects; any failure aborts it and leaves the cache as it was.
    ''' </summary>
    Private Sub SelectPartlistTable(ByVal acdoc As Document)
        Using oTx As Autodesk.AutoCAD.DatabaseServices.Transaction = acdoc.Database.TransactionManager.StartTransaction()
            Dim IsProcessSelectedTable As Boolean = False
            Try
                If ImpliedSelection.ImpliedSelectedObjIDs IsNot Nothing Then
                    If ImpliedSelection.ImpliedSelectedObjIDs.Length > 0 Then
                        For Each oID As Autodesk.AutoCAD.DatabaseServices.ObjectId In ImpliedSelection.ImpliedSelectedObjIDs
                            Dim oEntity As Autodesk.AutoCAD.DatabaseServices.Entity = oTx.GetObject(oID, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                            If TypeOf oEntity Is Autodesk.AutoCAD.DatabaseServices.Table Then
                                IsProcessSelectedTable = True
                                Exit For
                            End If
                        Next
                    End If
                End If
                If IsProcessSelectedTable = False Then
                    Dim IsEscapePress As Boolean = False
                    Dim IsSelected As Boolean = False
                    Dim ostrMsg As VestLocalization.ResManager = New VestLocalization.ResManager
                    ' Statuses other than OK and Cancel repeat the prompt. Only Esc leaves the
                    ' loop without a selection, and the cache then keeps whatever it held before,
                    ' which may be Nothing.
                    While IsSelected = False And IsEscapePress = False
                        Dim acTypValAr(0) As Autodesk.AutoCAD.DatabaseServices.TypedValue
                        acTypValAr.SetValue(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1001, ConXdataAppName), 0)
                        Dim acSelFtr As Autodesk.AutoCAD.EditorInput.SelectionFilter = New Autodesk.AutoCAD.EditorInput.SelectionFilter(acTypValAr)
                        Dim oPromptOption As New PromptEntityOptions(vbCrLf & ostrMsg.GetString("SelectPartListTable"))
                        oPromptOption.SetRejectMessage(ostrMsg.GetString("InvalidSelection"))
                        oPromptOption.AddAllowedClass(GetType(Autodesk.AutoCAD.DatabaseServices.Table), True)
                        ' The filter passes only objects whose xdata includes the part-list
                        ' application name, so untagged tables cannot be picked at this prompt.
                        Dim PromptSelresult As Autodesk.AutoCAD.EditorInput.PromptSelectionResult = acdoc.Editor.GetSelection(acSelFtr)
                        If PromptSelresult.Status = PromptStatus.OK Then
                            ImpliedSelection.ImpliedSelectedObjIDs = PromptSelresult.Value.GetObjectIds
                            IsSelected = True

                        ElseIf PromptSelresult.Status = PromptStatus.Cancel Then
                            IsEscapePress = True
                        End If
                    End While
                    ostrMsg = Nothing
                End If
                oTx.Commit()
            Catch ex As Exception
                oTx.Abort()
            End Try
        End Using
    End Sub
    ''' <summary>
    ''' Applies one alignment to a column's body cells. The header row is recognised by its row
    ''' style _HEADER. With the header at the top, rows 1 to the last are set; with it at the
    ''' bottom, rows 0 to the second last are set; with no header at either end the column-level
    ''' alignment is used. A six-row table with its header at row 0 gets rows 1 to 5. Errors are
    ''' shown in a message box, not raised.
    ''' </summary>
    Private Sub SetAlignmentForAllCell(ByRef partsListTable As Autodesk.AutoCAD.DatabaseServices.Table, ByVal oAlignment As Autodesk.AutoCAD.DatabaseServices.CellAlignment, ByVal ColumnNumber As Integer)
        Try
            If partsListTable.Rows.Item(0).Style = "_HEADER" Then
                For rownumber As Integer = 1 To partsListTable.Rows.Count - 1 Step 1
                    partsListTable.Cells(rownumber, ColumnNumber).Alignment = oAlignment
                Next
            ElseIf partsListTable.Rows.Item(partsListTable.Rows.Count - 1).Style = "_HEADER" Then
                For rownumber As Integer = 0 To partsListTable.Rows.Count - 2 Step 1
                    partsListTable.Cells(rownumber, ColumnNumber).Alignment = oAlignment
                Next
            Else
                partsListTable.Columns.Item(ColumnNumber).Alignment = oAlignment
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Maps a column's configured alignment to a vertically centred cell alignment. The format
    ''' column is found by InternalName, ignoring case, and Left, Center and Right give MiddleLeft,
    ''' MiddleCenter and MiddleRight. Any other text, an empty value, or no matching column falls
    ''' back to MiddleLeft, so unknown columns are left-aligned instead of causing an error.
    ''' </summary>
    Private Function GetAlignment(ByVal Format As CalvaTec.Formats, ByVal ColName As String) As Autodesk.AutoCAD.DatabaseServices.CellAlignment
        Dim strAlignment As String = String.Empty
        For i As Integer = 0 To Format.Columns.Length - 1 Step 1
            If Format.Columns(i).InternalName.ToUpperInvariant = ColName.ToUpperInvariant Then
                strAlignment = Format.Columns(i).ColAlignment
                Exit For
            End If
        Next
        Select Case strAlignment
            Case "Left"
                Return Autodesk.AutoCAD.DatabaseServices.CellAlignment.MiddleLeft
            Case "Center"
                Return Autodesk.AutoCAD.DatabaseServices.CellAlignment.MiddleCenter
            Case "Right"
                Return Autodesk.AutoCAD.DatabaseServices.CellAlignment.MiddleRight
            Case Else
                Return Autodesk.AutoCAD.DatabaseServices.CellAlignment.MiddleLeft
        End Select


    End Function
    ''' <summary>
    ''' Rebuilds every system-accessory row of the table. FPartsList builds a new list with no
    ''' object ids and only its system-accessory option on. All rows whose Handle mentions
    ''' SYSACCESSORY are then deleted from the bottom up, and the new rows are appended after the
    ''' last row. With ten rows of which 8 and 9 are system accessories, both go and the new rows
    ''' are inserted at 8, 9 and onward. Any failure after the list is built ends the rebuild
    ''' silently, possibly after rows were already deleted.
    ''' </summary>
    Private Sub UpdateSystemAccessoriesForErased(ByRef mPartListTable As Autodesk.AutoCAD.DatabaseServices.Table, ByVal oFormat As CalvaTec.Formats)
        Dim newtable As New System.Data.DataTable
        Dim oFPartsList As HyDrawCAD_PartsList.FPartsList
        ' The resource manager has to be set before the FPartsList is constructed.
        HyDrawCAD_PartsList.FPartsList.SetResourceManager(oResManager)
        oFPartsList = New HyDrawCAD_PartsList.FPartsList(Nothing)
        newtable = oFPartsList.CreatePartsListForSelectedItems(False, False, True)
        oFPartsList = Nothing
        Dim intRownumber As Integer
        Try

            ' Deleting from the bottom up keeps the indexes of rows not yet checked valid; a
            ' failing row is skipped by the inner Catch.
            For i As Integer = mPartListTable.Rows.Count - 1 To 0 Step -1
                Try
                    If mPartListTable.Rows(i).GetCustomData("Handle").ToString.ToUpperInvariant.Contains("SYSACCESSORY") Then
                        mPartListTable.DeleteRows(i, 1)
                    End If
                Catch ex As Exception
                End Try
            Next
            ' New rows always go in at the end, so rebuilt system accessories collect after every
            ' other row, wherever the old ones were.
            intRownumber = mPartListTable.Rows.Count
            For Each oRow As System.Data.DataRow In newtable.Rows
                mPartListTable.InsertRows(intRownumber, 0.25, 1)
                ' The last DataTable column is never copied, because the loop stops at Count - 2.
                ' The Name column does not go into a cell: it becomes the row's Handle custom data
                ' in upper case, and the row is marked unchanged so that no marker is drawn for
                ' it.
                For i As Integer = 0 To newtable.Columns.Count - 2 Step 1
                    If newtable.Columns(i).ColumnName.ToUpperInvariant <> "Name".ToUpperInvariant Then
                        'add new Columns
                        Dim NewColIndex As Integer = GetpartListColIndex(newtable.Columns(i).ColumnName, mPartListTable)
                        ' Values for columns the table does not have, and empty values, are
                        ' skipped, so those cells keep the content of a freshly inserted row.
                        If NewColIndex <> -1 Then
                            If oRow(i).ToString <> "" Then
                                If oFormat.UpperCase = True Then
                                    mPartListTable.Cells(intRownumber, NewColIndex).Value = oRow(i).ToString.ToUpperInvariant
                                Else 'not uppercase                                    
                                    mPartListTable.Cells(intRownumber, NewColIndex).Value = oRow(i)
                                End If
                                mPartListTable.Cells(intRownumber, NewColIndex).Alignment = GetAlignment(oFormat, newtable.Columns(i).ColumnName)
                            End If
                        End If
                    Else
                        mPartListTable.Rows(intRownumber).SetCustomData("Handle", oRow(i).ToString.ToUpperInvariant)
                        mPartListTable.Rows(intRownumber).SetCustomData("IsChanged", "False")
                    End If
                Next i
                intRownumber += 1
            Next
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds component-accessory rows when one of them was erased. Each ";"-separated entry of
    ''' the row's Handle is cut at "_", KEY is removed from the first part and the rest is parsed as
    ''' a decimal handle, so KEY1234_X gives handle 1234. For each distinct object found, every
    ''' accessory row whose Handle holds a KEY1234_ entry is deleted. FPartsList then builds accessory
    ''' rows for those objects, and they are inserted at oRowNo. oRowNo and IsErasedRow go back to
    ''' the caller by reference.
    ''' </summary>
    Private Sub UpdateCompAccessoriesForErased(ByRef mPartListTable As Autodesk.AutoCAD.DatabaseServices.Table, ByVal oFormat As CalvaTec.Formats, ByVal acdoc As Document, ByRef oRowNo As Integer, ByRef IsErasedRow As Boolean)
        Dim strSymbolloop As Integer = 0
        Dim oRow As Autodesk.AutoCAD.DatabaseServices.Row = mPartListTable.Rows(oRowNo)

        Dim oHandleList() As String = oRow.GetCustomData("Handle").ToString.Split(CChar(";"))

        Dim oObjectIDCollections As New ObjectIdCollection
        Dim oNewPartsList As New System.Data.DataTable
        IsErasedRow = False
        Dim oFPartsList As HyDrawCAD_PartsList.FPartsList

        For i As Integer = 0 To oHandleList.Length - 1 Step 1
            Dim HdlsPart() As String = oHandleList(i).Split(CChar("_"))
            Dim strHdl As String = HdlsPart(0).ToUpperInvariant.Replace("KEY", "")

            Dim ObjID As ObjectId
            Try
                ' Any exception while parsing the number or looking up the handle leaves ObjID
                ' null, so that entry is dropped without stopping the others.
                ObjID = acdoc.Database.GetObjectId(False, New Handle(CLng(strHdl)), strSymbolloop)
            Catch ex As System.Exception
            End Try
            If ObjID.IsNull = False Then
                If oObjectIDCollections.Contains(ObjID) = False Then
                    oObjectIDCollections.Add(ObjID)

                    ' Rows are matched on the whole KEY<number>_ entry, so KEY12_ does not
                    ' match KEY123_. oRowNo drops by one for each deleted row at or above it:
                    ' starting at 7 with matches at rows 7 and 5, it ends at 5, which is where the
                    ' new rows will be inserted.
                    For j As Integer = mPartListTable.Rows.Count - 1 To 0 Step -1
                        Try
                            If (mPartListTable.Rows(j).GetCustomData("Handle").ToString.ToUpperInvariant.Contains("ACCESSORY")) And (mPartListTable.Rows(j).GetCustomData("Handle").ToString.ToUpperInvariant.Contains("KEY" & strHdl & "_")) Then
                                mPartListTable.DeleteRows(j, 1)
                                IsErasedRow = True
                                If j <= oRowNo Then oRowNo = oRowNo - 1
                            End If
                        Catch ex As Exception
                        End Try
                    Next
                End If
            End If
        Next

        ' If no entry resolved to an object, the row itself is deleted. FPartsList is still called
        ' below with the empty collection, and whatever it returns is inserted.
        If oObjectIDCollections.Count = 0 Then
            mPartListTable.DeleteRows(oRowNo, 1)
            IsErasedRow = True
        End If
        HyDrawCAD_PartsList.FPartsList.SetResourceManager(oResManager)
        oFPartsList = New HyDrawCAD_PartsList.FPartsList(oObjectIDCollections)
        oNewPartsList = oFPartsList.CreatePartsListForSelectedItems(False, True, False)
        oFPartsList = Nothing

        Try
            For Each oRow1 As System.Data.DataRow In oNewPartsList.Rows
                ' Each new row goes in at oRowNo, which then advances, so the rows keep the order
                ' FPartsList returned them in and the caller sees the position after the last
                ' inserted row. Rows are created 0.25 drawing units high.
                mPartListTable.InsertRows(oRowNo, 0.25, 1)
                For i As Integer = 0 To oNewPartsList.Columns.Count - 2 Step 1
                    If oNewPartsList.Columns(i).ColumnName.ToUpperInvariant <> "Name".ToUpperInvariant Then
                        'add new Columns
                        Dim NewColIndex As Integer = GetpartListColIndex(oNewPartsList.Columns(i).ColumnName, mPartListTable)
                        If NewColIndex <> -1 Then
                            If oRow1(i).ToString <> "" Then
                                If oFormat.UpperCase = True Then
                                    mPartListTable.Cells(oRowNo, NewColIndex).Value = oRow1(i).ToString.ToUpperInvariant
                                Else 'not uppercase
                                    mPartListTable.Cells(oRowNo, NewColIndex).Value = oRow1(i)
                                End If
                                mPartListTable.Cells(oRowNo, NewColIndex).Alignment = GetAlignment(oFormat, oNewPartsList.Columns(i).ColumnName)
                            End If
                        End If
                    Else
                        mPartListTable.Rows(oRowNo).SetCustomData("Handle", oRow1(i).ToString.ToUpperInvariant)
                        mPartListTable.Rows(oRowNo).SetCustomData("IsChanged", "False")
                    End If
                Next i
                oRowNo += 1
            Next
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Regenerates one table row from the drawing objects it lists and returns how many rows it
    ''' inserted. Handle entries are parsed as in UpdateCompAccessoriesForErased, and the text after
    ''' "_" in the last entry decides the kind of row: COMP for components, text containing
    ''' SYSACCESSORY for system accessories, and other text containing ACCESSORY for component
    ''' accessories. New rows are inserted at the original row's index; the original row, pushed
    ''' down by the inserts, is then deleted. IsErasedRow tells the caller that the row at the given
    ''' index was removed.
    ''' </summary>
    Private Function CheckForGrouping(ByVal acdoc As Document, ByRef mPartListTable As Autodesk.AutoCAD.DatabaseServices.Table, ByVal oRowNo As Integer, ByVal oFormat As CalvaTec.Formats, ByRef IsErasedRow As Boolean) As Integer
        Dim oRow As Autodesk.AutoCAD.DatabaseServices.Row = mPartListTable.Rows(oRowNo)
        Dim oHandleList() As String = oRow.GetCustomData("Handle").ToString.Split(CChar(";"))

        Dim oNewPartsList As New System.Data.DataTable

        Dim oObjectIDCollections As New ObjectIdCollection

        Dim ItemID As String = String.Empty
        Dim SymbolLoop As Integer = 0
        For i As Integer = 0 To oHandleList.Length - 1 Step 1
            Dim HdlsPart() As String = oHandleList(i).Split(CChar("_"))
            Dim strHdl As String = HdlsPart(0).ToUpperInvariant.Replace("KEY", "")
            ' Every entry must contain "_"; otherwise HdlsPart(1) raises out of this function, and
            ' the caller's Catch leaves the row unchanged. Only the last entry's item id is kept
            ' for the decision below.
            ItemID = HdlsPart(1)
            Dim ObjID As ObjectId
            Try
                ObjID = acdoc.Database.GetObjectId(False, New Handle(CLng(strHdl)), SymbolLoop)
            Catch ex As System.Exception
            End Try
            If ObjID.IsNull = False Then
                If oObjectIDCollections.Contains(ObjID) = False Then
                    oObjectIDCollections.Add(ObjID)
                End If
            End If
        Next
        Dim IntSplitRow As Integer = 0
        IsErasedRow = False

        Dim IsActualComponents As Boolean = False
        Dim ISAccessories As Boolean = False
        Dim IsSystemAccessories As Boolean = False
        If ItemID.ToUpperInvariant = "COMP" Then
            IsActualComponents = True
        ElseIf ItemID.ToUpperInvariant.Contains("SYSACCESSORY") Then
            IsSystemAccessories = True
        ElseIf ItemID.ToUpperInvariant.Contains("ACCESSORY") Then
            ISAccessories = True
        End If
        ' With no object left the row is simply deleted and 0 is returned. System accessories are
        ' exempt because they are rebuilt from their own handle list below rather than from the
        ' looked-up objects.
        If oObjectIDCollections.Count = 0 And IsSystemAccessories = False Then
            mPartListTable.DeleteRows(oRowNo, 1)
            IsErasedRow = True
            Return IntSplitRow
        Else
            Dim oFPartsList As HyDrawCAD_PartsList.FPartsList
            HyDrawCAD_PartsList.FPartsList.SetResourceManager(oResManager)
            oFPartsList = New HyDrawCAD_PartsList.FPartsList(oObjectIDCollections)

            If IsSystemAccessories Then
                ' For system accessories the stored Handle text is passed on with every _SYS and
                ' KEY removed and split at ";": KEY12_SYSACCESSORY becomes 12ACCESSORY.
                Dim strHdlList As String = oRow.GetCustomData("Handle").ToString
                strHdlList = strHdlList.Replace("_SYS", "")
                strHdlList = strHdlList.Replace("KEY", "")

                Dim ArrayHdlList() As String = strHdlList.Split(CChar(";")).ToArray
                oFPartsList.SelectedSystemAccessories = ArrayHdlList

            End If

            ' The three flags choose which kind of rows FPartsList builds. At most one is True,
            ' and all three are False when the item id matched none of the three kinds.
            oNewPartsList = oFPartsList.CreatePartsListForSelectedItems(IsActualComponents, ISAccessories, IsSystemAccessories)
            oFPartsList = Nothing
            ' Component accessories are checked against the whole table. A new row is inserted
            ' only if no existing row has the same item id in the table's itemid column, compared
            ' in lower case. The item id of each new row is read from the list's ItemID column, or
            ' from its first column when there is no ItemID column.
            If ISAccessories Then
                Try
                    Dim intitemIDcol As Integer = oNewPartsList.Columns.IndexOf("ItemID")
                    Try
                        If intitemIDcol = -1 Then intitemIDcol = 0
                    Catch ex As Exception
                    End Try

                    For Each oRow1 As System.Data.DataRow In oNewPartsList.Rows
                        Dim strNewItemID As String = oRow1(intitemIDcol).ToString.ToLowerInvariant
                        Dim blcheckrowexists As Boolean = False
                        For PartslistRowNo As Integer = 0 To mPartListTable.Rows.Count - 1 Step 1
                            Dim strPLItemID As String = mPartListTable.Cells(PartslistRowNo, GetpartListColIndex("itemid", mPartListTable)).Value.ToString.ToLowerInvariant
                            If strPLItemID = strNewItemID Then
                                blcheckrowexists = True
                                Exit For
                            End If
                        Next
                        If blcheckrowexists = False Then
                            ' New rows copy the original row's height. Their Handle is the list's
                            ' name value in lower case; every reader upper-cases Handle text
                            ' before comparing, so the case difference has no effect there.
                            mPartListTable.InsertRows(oRowNo, oRow.Height, 1)
                            mPartListTable.Rows(oRowNo).SetCustomData("Handle", oRow1("name").ToString.ToLowerInvariant)
                            mPartListTable.Rows(oRowNo).SetCustomData("IsChanged", "False")
                            IntSplitRow += 1
                            For i As Integer = 0 To oNewPartsList.Columns.Count - 2 Step 1
                                If oNewPartsList.Columns(i).ColumnName.ToLowerInvariant <> "name".ToLowerInvariant Then
                                    'add new Columns
                                    Dim NewColIndex As Integer = GetpartListColIndex(oNewPartsList.Columns(i).ColumnName, mPartListTable)
                                    If NewColIndex <> -1 Then
                                        If oRow1(i).ToString <> "" Then
                                            If oFormat.UpperCase = True Then
                                                mPartListTable.Cells(oRowNo, NewColIndex).Value = oRow1(i).ToString.ToUpperInvariant
                                            Else 'not uppercase
                                                mPartListTable.Cells(oRowNo, NewColIndex).Value = oRow1(i)
                                            End If
                                            SetAlignmentForAllCell(mPartListTable, GetAlignment(oFormat, oNewPartsList.Columns(i).ColumnName), NewColIndex)
                                        End If
                                    End If
                                End If
                            Next i
                            oRowNo += 1
                        End If
                    Next
                    ' After the inserts the original row sits at oRowNo, so this deletes it. This
                    ' branch then runs on to End Function, so it returns 0 rather than the insert
                    ' count.
                    mPartListTable.DeleteRows(oRowNo, 1)
                    IsErasedRow = True
                Catch ex As Exception
                End Try

            Else
                Try
                    ' Example: the row at index 4 now yields two rows. The first insert at 4
                    ' pushes the original to 5 and oRowNo becomes 5; the second insert at 5 pushes
                    ' it to 6 and oRowNo becomes 6. The delete at 6 then removes the original, and
                    ' 2 is returned.
                    For Each oRow1 As System.Data.DataRow In oNewPartsList.Rows
                        mPartListTable.InsertRows(oRowNo, oRow.Height, 1)
                        mPartListTable.Rows(oRowNo).SetCustomData("Handle", oRow1("name").ToString.ToLowerInvariant)
                        mPartListTable.Rows(oRowNo).SetCustomData("IsChanged", "False")
                        IntSplitRow += 1
                        For i As Integer = 0 To oNewPartsList.Columns.Count - 2 Step 1
                            If oNewPartsList.Columns(i).ColumnName.ToLowerInvariant <> "name".ToLowerInvariant Then
                                'add new Columns
                                Dim NewColIndex As Integer = GetpartListColIndex(oNewPartsList.Columns(i).ColumnName, mPartListTable)
                                If NewColIndex <> -1 Then
                                    If oRow1(i).ToString <> "" Then
                                        If oFormat.UpperCase = True Then
                                            mPartListTable.Cells(oRowNo, NewColIndex).Value = oRow1(i).ToString.ToUpperInvariant
                                        Else 'not uppercase
                                            mPartListTable.Cells(oRowNo, NewColIndex).Value = oRow1(i)
                                        End If
                                        SetAlignmentForAllCell(mPartListTable, GetAlignment(oFormat, oNewPartsList.Columns(i).ColumnName), NewColIndex)
                                    End If
                                End If
                            End If
                        Next i
                        oRowNo += 1
                    Next
                    mPartListTable.DeleteRows(oRowNo, 1)
                    IsErasedRow = True
                Catch ex As Exception
                End Try
                ' A failure during the inserts is swallowed, and the count of rows inserted before
                ' it is still returned.
                Return IntSplitRow
            End If
        End If
    End Function
    ''' <summary>
    ''' Finds a table column by the ColumnName custom data stored on each column, ignoring case, so
    ''' ItemID finds a column stored as ITEMID. Returns -1 when nothing matches; callers treat that
    ''' as "not in this table" and skip the value.
    ''' </summary>
    Private Function GetpartListColIndex(ByVal ColName As String, ByVal mPartListTable As Autodesk.AutoCAD.DatabaseServices.Table) As Integer
        For i As Integer = 0 To mPartListTable.Columns.Count - 1
            Dim ColumnName As String = CStr(mPartListTable.Columns(i).GetCustomData("ColumnName"))
            If ColName.ToUpperInvariant = ColumnName.ToUpperInvariant Then
                Return i
            End If
        Next
        Return -1
    End Function

    Private Sub CheckgroupWithOtherEntity(ByVal acdoc As Document, ByVal oblk As BlockReference, ByVal acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction, ByVal oHandles() As String, ByVal mPartListTable As Autodesk.AutoCAD.DatabaseServices.Table, ByVal oSymProp As ObvaRia.SymbolProperty, ByRef oSplitRows As System.Data.DataTable, ByRef ProcessObjectID As ObjectIdCollection)
        Dim SymbolLoop As Integer
        For i As Integer = 0 To oHandles.Length - 1 Step 1
            Dim HdlsPart() As String = oHandles(i).Split(CChar("_"))
            Dim strHdl As String = HdlsPart(0).Replace("KEY", "")
            Dim ItemID As String = HdlsPart(1)
            Dim ObjID As ObjectId = acdoc.Database.GetObjectId(False, New Handle(CLng(strHdl)), SymbolLoop)


            If ProcessObjectID.Contains(ObjID) = False Then
                If Object.Equals((CType(oblk, DBObject)).ObjectId, ObjID) = False Then
                    ProcessObjectID.Add(ObjID)
                    Dim oblk1 As BlockReference = acTrans.GetObject(ObjID, OpenMode.ForRead)

                    Dim added As Integer = 0
                    If IsIdenticalItems(mPartListTable, oblk, oblk1, oSymProp) = False Then
                        Dim newRow As System.Data.DataRow = oSplitRows.NewRow
                        Dim newRow1 As System.Data.DataRow = oSplitRows.NewRow
                        For j As Integer = 0 To mPartListTable.Columns.Count - 1 Step 1

                            Dim strColname As String = CStr(mPartListTable.Cells(0, j).Value)
                            If oSplitRows.Columns.Contains(strColname) = False Then oSplitRows.Columns.Add(strColname)
                            If strColname.ToUpperInvariant <> "ITEM ID" And strColname.ToUpperInvariant <> "QTY" Then
                                Dim strOldValue As String = oSymProp.GetPropertyValueFromDisplayName(CType(oblk, Entity), strColname, "ModelData")
                                Dim strNewValue As String = oSymProp.GetPropertyValueFromDisplayName(CType(oblk1, Entity), strColname, "ModelData")

                                newRow(strColname) = strOldValue
                                newRow1(strColname) = strNewValue
                            End If
                        Next
                        newRow("ITEM ID") = oSymProp.GetItemID((CType(oblk, DBObject)).ObjectId)
                        newRow1("ITEM ID") = oSymProp.GetItemID((CType(oblk1, DBObject)).ObjectId)
                        newRow("QTY") = 1
                        newRow1("QTY") = 1
                        oSplitRows.Rows.Add(newRow)
                        oSplitRows.Rows.Add(newRow1)
                    Else
                        For j As Integer = 0 To mPartListTable.Columns.Count - 1 Step 1
                            Dim strColname As String = CStr(mPartListTable.Cells(0, j).Value)
                            If oSplitRows.Columns.Contains(strColname) = False Then oSplitRows.Columns.Add(strColname)
                            If strColname.ToUpperInvariant <> "ITEM ID" And strColname.ToUpperInvariant <> "QTY" Then
                                Dim strOldValue As String = oSymProp.GetPropertyValueFromDisplayName(CType(oblk, Entity), strColname, "ModelData")

                            End If
                        Next
                    End If

                    oblk1.Dispose()
                End If
            End If

        Next
    End Sub
    ''' <summary>
    ''' Compares two block references column by column, using the text of row 0 as property display
    ''' names and skipping ITEM ID and QTY. Values are read through SymbolProperty from its
    ''' ModelData category, and the first difference returns False. A table whose only columns are
    ''' ITEM ID and QTY makes any two items compare as identical.
    ''' </summary>
    Private Function IsIdenticalItems(ByVal mPartListTable As Autodesk.AutoCAD.DatabaseServices.Table, ByVal oblk1 As BlockReference, ByVal oblk2 As BlockReference, ByVal oSymProp As ObvaRia.SymbolProperty) As Boolean
        For j As Integer = 0 To mPartListTable.Columns.Count - 1 Step 1
            Dim strColname As String = CStr(mPartListTable.Cells(0, j).Value)
            If strColname.ToUpperInvariant <> "ITEM ID" And strColname.ToUpperInvariant <> "QTY" Then
                Dim strValue1 As String = oSymProp.GetPropertyValueFromDisplayName(CType(oblk1, Entity), strColname, "ModelData")
                Dim strValue2 As String = oSymProp.GetPropertyValueFromDisplayName(CType(oblk2, Entity), strColname, "ModelData")
                If strValue1 <> strValue2 Then
                    Return False
                End If
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Packs a string into an xdata buffer: the 1001 group carries the application name, followed
    ''' by the UTF-8 bytes in 1004 binary groups of at most 127 bytes each. An empty string produces
    ''' a buffer holding only the application name.
    ''' </summary>
    Friend Shared Function GetBufferFromString(ByVal Str As String, ByVal AppName As String) As Autodesk.AutoCAD.DatabaseServices.ResultBuffer
        Dim oResultBuffer As New Autodesk.AutoCAD.DatabaseServices.ResultBuffer()
        oResultBuffer.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1001, AppName))
        Dim acEncoding As New System.Text.UTF8Encoding()
        Dim arrBytes(126) As Byte
        Dim ld_Lenght As Integer = 0
        Dim mBytes() As Byte
        mBytes = acEncoding.GetBytes(Str)
        ' The bound uses floating division and is rounded to an Integer. For 300 bytes, 299 / 127
        ' = 2.35 rounds to 2, giving three passes that add chunks of 127, 127 and 46 bytes. For
        ' exactly 127 bytes the bound rounds to 1, and the second pass adds nothing because the
        ' whole text was already copied.
        For i As Integer = 0 To (mBytes.Length - 1) / 127
            If ld_Lenght < mBytes.Length - 127 Then
                System.Array.Copy(mBytes, ld_Lenght, arrBytes, 0, 127)
                oResultBuffer.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1004, arrBytes))
                ld_Lenght = ld_Lenght + 127
            Else
                If ld_Lenght < mBytes.Length Then
                    Dim SizeNeeded As Integer = mBytes.Length - ld_Lenght
                    ReDim arrBytes(SizeNeeded - 1)
                    System.Array.Copy(mBytes, ld_Lenght, arrBytes, 0, SizeNeeded)
                    oResultBuffer.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1004, arrBytes))

                    ld_Lenght = ld_Lenght + 127
                End If
            End If
        Next
        Return oResultBuffer
    End Function
    ''' <summary>
    ''' Reassembles a string from an xdata buffer. Every 1004 group is appended in order and all
    ''' other groups, such as the application name, are ignored. A missing buffer or a buffer with
    ''' no 1004 group gives an empty string.
    ''' </summary>
    Public Function GetStrFromBuffer(ByVal myResBuffer As Autodesk.AutoCAD.DatabaseServices.ResultBuffer) As String
        If myResBuffer Is Nothing Then Return String.Empty
        Dim AppendFlag, mStartIndex, mEndIndex As Integer
        AppendFlag = 1
        Dim rbArray As Autodesk.AutoCAD.DatabaseServices.ResultBufferEnumerator
        Dim mCodeBytes() As Byte
        Dim mBytes() As Byte
        Dim mStr As String = String.Empty
        rbArray = myResBuffer.GetEnumerator
        While (rbArray.MoveNext())
            Dim tv As Autodesk.AutoCAD.DatabaseServices.TypedValue
            tv = rbArray.Current
            Try
                If tv.TypeCode = 1004 Then
                    mCodeBytes = CType(tv.Value, Byte())
                    ' AppendFlag marks whether a chunk is the first one: the first is copied to
                    ' offset 0, each later one to the current end. Chunks of 127 and 46 bytes fill
                    ' offsets 0 to 126 and then 127 to 172, 173 bytes in all.
                    If AppendFlag = 1 Then
                        mStartIndex = 0
                        AppendFlag = 2
                    Else
                        mStartIndex = mBytes.Length
                        AppendFlag = AppendFlag + 1
                    End If
                    mEndIndex = mStartIndex + mCodeBytes.Length - 1
                    ReDim Preserve mBytes(mEndIndex)
                    mCodeBytes.CopyTo(mBytes, mStartIndex)
                End If
            Catch ex As Exception

            End Try
        End While
        If Not IsNothing(mBytes) Then
            mStr = ByteArrayToStr(mBytes)
        End If
        Return mStr
    End Function
    ''' <summary>
    ''' Turns the concatenated chunk bytes back into text with UTF-8 decoding; being Shared, it is
    ''' the decoder used by the outer GetStrFromBuffer.
    ''' </summary>
    Public Shared Function ByteArrayToStr(ByVal dBytes() As Byte) As String
        Dim StrContent As String
        Dim utf As New System.Text.UTF8Encoding()
        StrContent = utf.GetString(dBytes)
        Return StrContent
    End Function
    ''' <summary>
    ''' Drawable overrule for part-list tables. For every row flagged IsErased or IsChanged it draws
    ''' a warning marker over column 0 and then lets the table draw itself as usual. Marker sizes
    ''' depend on the shared ImpliedSelection.oDrawingUnit set by UpdateSetting, and UpdatePartList
    ''' removes the markers by clearing the flags.
    ''' </summary>
    Friend Class DrawPartList
        Inherits Autodesk.AutoCAD.GraphicsInterface.DrawableOverrule
        Private PortOnHorzLine As Boolean = True

        Public Const ConXdataAppName As String = "VESTHyDrawPartsList"

        Public Overrides Function WorldDraw(drawable As Autodesk.AutoCAD.GraphicsInterface.Drawable, wd As Autodesk.AutoCAD.GraphicsInterface.WorldDraw) As Boolean
            ' Each guard hands the object back to the default drawing: no active document, an
            ' object that is not a table, or a table not yet in a database, whose Id is null.
            If Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument Is Nothing Then Return MyBase.WorldDraw(drawable, wd)
            If TypeOf drawable Is Autodesk.AutoCAD.DatabaseServices.Table = False Then Return MyBase.WorldDraw(drawable, wd)
            If drawable.Id.IsNull Then Return MyBase.WorldDraw(drawable, wd)
            Try
                Dim mPartListTable As Autodesk.AutoCAD.DatabaseServices.Table = DirectCast(drawable, Autodesk.AutoCAD.DatabaseServices.Table)
                Dim mDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.GetDocument(mPartListTable.Database)
                Try


                    ' A row whose IsErased reads TRUE gets one marker, and its IsChanged flag is
                    ' then not consulted, so a row never gets two markers. Reading custom data can
                    ' fail on rows that have none, so each check has its own Catch and one row
                    ' cannot stop the others.
                    For i As Integer = 0 To mPartListTable.Rows.Count - 1 Step 1
                        Dim IsErasedRow As Boolean = False
                        Try
                            If mPartListTable.Rows(i).GetCustomData("IsErased") IsNot Nothing Then

                                If mPartListTable.Rows(i).GetCustomData("IsErased").ToString.ToUpperInvariant = "TRUE" Then
                                    DrawCircle(wd, mPartListTable, i)
                                    IsErasedRow = True
                                End If
                            End If
                        Catch ex As Exception
                        End Try
                        If IsErasedRow = False Then


                            Try
                                If mPartListTable.Rows(i).GetCustomData("IsChanged") IsNot Nothing Then
                                    If mPartListTable.Rows(i).GetCustomData("IsChanged").ToString.ToUpperInvariant = "TRUE" Then
                                        DrawCircle(wd, mPartListTable, i)
                                    End If
                                End If
                            Catch ex As Exception
                            End Try
                        End If
                    Next
                    ' The markers are emitted before the table's own geometry within the same
                    ' WorldDraw call. The base result, which tells AutoCAD whether
                    ' viewport-dependent drawing is still needed, is returned unchanged.
                    Return MyBase.WorldDraw(CType(mPartListTable, Autodesk.AutoCAD.GraphicsInterface.Drawable), wd)

                Catch ex As Exception
                End Try
                ' Reached when something failed after some markers may already have been drawn;
                ' the table is still drawn normally, so a failed marker never hides the table.
                Return MyBase.WorldDraw(CType(mPartListTable, Autodesk.AutoCAD.GraphicsInterface.Drawable), wd)
            Catch ex As System.Exception
            End Try
            Return MyBase.WorldDraw(drawable, wd)
        End Function
        Private Function DrawIcon(ByVal wd As Autodesk.AutoCAD.GraphicsInterface.WorldDraw, ByVal mPartListTable As Autodesk.AutoCAD.DatabaseServices.Table, ByVal index As Integer)
            Dim oHkCell As Autodesk.AutoCAD.DatabaseServices.Cell = mPartListTable.Cells(index, 0)


            Dim fontheight As Double = CDbl(oHkCell.TextHeight / 2)
            Dim oExtPoints As Point3dCollection = oHkCell.GetExtents()
            wd.SubEntityTraits.Color = 1

            Dim CircleRadIus As Double
            Dim rectHeight As Double
            Dim CircleCenter As Point3d
            Dim TopCenter As Point3d
            Dim BottomCenter As Point3d
            If ImpliedSelection.oDrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.kImperial Then
                fontheight = fontheight * 2
                CircleRadIus = fontheight + 0.02
                rectHeight = (oExtPoints(0).Y - oExtPoints(2).Y) / 2
                CircleCenter = New Point3d(oExtPoints(0).X + fontheight, oExtPoints(0).Y - rectHeight, 0.0)
                TopCenter = New Point3d(CircleCenter.X, CircleCenter.Y + 0.05, CircleCenter.Z)
                BottomCenter = New Point3d(CircleCenter.X, CircleCenter.Y - 0.05, CircleCenter.Z)
            Else
                CircleRadIus = fontheight + 0.5
                rectHeight = (oExtPoints(0).Y - oExtPoints(2).Y) / 2
                CircleCenter = New Point3d(oExtPoints(0).X + fontheight, oExtPoints(0).Y - rectHeight, 0.0)
                TopCenter = New Point3d(CircleCenter.X, CircleCenter.Y + 0.5, CircleCenter.Z)
                BottomCenter = New Point3d(CircleCenter.X, CircleCenter.Y - 0.5, CircleCenter.Z)

            End If
            wd.SubEntityTraits.FillType = Autodesk.AutoCAD.GraphicsInterface.FillType.FillAlways
            Dim PL_TopStartPt As Point3d = New Point3d(TopCenter.X + CircleRadIus, TopCenter.Y, TopCenter.Z)
            Dim PL_TopEndPt As Point3d = New Point3d(TopCenter.X - CircleRadIus, TopCenter.Y, TopCenter.Z)
            Dim PL_TopBulgePoints As Point3d = New Point3d((PL_TopStartPt.X + PL_TopEndPt.X) / 2, PL_TopStartPt.Y + CircleRadIus / 2, PL_TopStartPt.Z)
            Dim PL_OuterCircleCenter As Point3d = New Point3d(TopCenter.X + fontheight, TopCenter.Y, TopCenter.Z)
            Dim PL_InnerCircleCenter As Point3d = New Point3d(TopCenter.X - fontheight, TopCenter.Y, TopCenter.Z)
            Dim PL_InnerBulgePoints As Point3d = New Point3d((PL_OuterCircleCenter.X + PL_InnerCircleCenter.X) / 2, PL_OuterCircleCenter.Y + fontheight / 2, PL_OuterCircleCenter.Z)
            Dim Plstartpt As Point3d = New Point3d(PL_TopEndPt.X - 0.2, PL_TopEndPt.Y, PL_TopEndPt.Z)
            Dim Plendpt As Point3d = New Point3d(PL_InnerCircleCenter.X + 0.2, PL_InnerCircleCenter.Y, PL_InnerCircleCenter.Z)
            Dim ArrowPoint As Point3d = New Point3d((PL_TopEndPt.X + PL_InnerCircleCenter.X) / 2, PL_InnerCircleCenter.Y - 0.4, PL_InnerCircleCenter.Z)
            wd.SubEntityTraits.FillType = Autodesk.AutoCAD.GraphicsInterface.FillType.FillAlways
            wd.SubEntityTraits.Color = 2
            Dim PL1 As New Autodesk.AutoCAD.DatabaseServices.Polyline
            PL1.AddVertexAt(0, New Point2d(PL_TopStartPt.X, PL_TopStartPt.Y), 0, 0, 0)
            PL1.AddVertexAt(1, New Point2d(PL_TopEndPt.X, PL_TopEndPt.Y), 0, 0, 0)
            PL1.SetBulgeAt(0, 1)

            PL1.AddVertexAt(2, New Point2d(Plstartpt.X, Plstartpt.Y), 0, 0, 0)
            PL1.AddVertexAt(3, New Point2d(ArrowPoint.X, ArrowPoint.Y), 0, 0, 0)
            PL1.AddVertexAt(4, New Point2d(Plendpt.X, Plendpt.Y), 0, 0, 0)
            PL1.AddVertexAt(5, New Point2d(PL_InnerCircleCenter.X, PL_InnerCircleCenter.Y), 0, 0, 0)
            PL1.AddVertexAt(6, New Point2d(PL_OuterCircleCenter.X, PL_OuterCircleCenter.Y), 0, 0, 0)
            PL1.SetBulgeAt(5, -1)
            PL1.Closed = True
            wd.Geometry.Polyline(PL1, 0, 6)

            Dim PL_TopStartPt1 As Point3d = New Point3d(BottomCenter.X + CircleRadIus, BottomCenter.Y, BottomCenter.Z)
            Dim PL_TopEndPt1 As Point3d = New Point3d(BottomCenter.X - CircleRadIus, BottomCenter.Y, BottomCenter.Z)
            Dim PL_OuterCircleCenter1 As Point3d = New Point3d(BottomCenter.X + fontheight, BottomCenter.Y, BottomCenter.Z)
            Dim PL_InnerCircleCenter1 As Point3d = New Point3d(BottomCenter.X - fontheight, BottomCenter.Y, BottomCenter.Z)
            Dim Plstartpt1 As Point3d = New Point3d(PL_TopStartPt1.X + 0.2, PL_TopStartPt1.Y, PL_TopEndPt1.Z)
            Dim Plendpt1 As Point3d = New Point3d(PL_OuterCircleCenter1.X - 0.2, PL_OuterCircleCenter1.Y, PL_OuterCircleCenter1.Z)
            Dim ArrowPoint1 As Point3d = New Point3d((PL_TopStartPt1.X + PL_OuterCircleCenter1.X) / 2, PL_OuterCircleCenter1.Y + 0.4, PL_OuterCircleCenter1.Z)
            wd.SubEntityTraits.FillType = Autodesk.AutoCAD.GraphicsInterface.FillType.FillAlways
            wd.SubEntityTraits.Color = 2
            Dim PL As New Autodesk.AutoCAD.DatabaseServices.Polyline
            PL.AddVertexAt(0, New Point2d(PL_TopEndPt1.X, PL_TopEndPt1.Y), 0, 0, 0)
            PL.AddVertexAt(1, New Point2d(PL_TopStartPt1.X, PL_TopStartPt1.Y), 0, 0, 0)
            PL.SetBulgeAt(0, 1)

            PL.AddVertexAt(2, New Point2d(Plstartpt1.X, Plstartpt1.Y), 0, 0, 0)
            PL.AddVertexAt(3, New Point2d(ArrowPoint1.X, ArrowPoint1.Y), 0, 0, 0)
            PL.AddVertexAt(4, New Point2d(Plendpt1.X, Plendpt1.Y), 0, 0, 0)
            PL.AddVertexAt(5, New Point2d(PL_OuterCircleCenter1.X, PL_OuterCircleCenter1.Y), 0, 0, 0)
            PL.AddVertexAt(6, New Point2d(PL_InnerCircleCenter1.X, PL_InnerCircleCenter1.Y), 0, 0, 0)
            PL.SetBulgeAt(5, -1)
            PL.Closed = True
            wd.Geometry.Polyline(PL, 0, 6)

            wd.SubEntityTraits.Color = mPartListTable.ColorIndex
            Return Nothing
        End Function
        ''' <summary>
        ''' Collects a polyline's segments into two parallel collections: the curve goes into
        ''' plCurves and its hatch edge type into edgeTypes at the same index. Segments that are
        ''' neither arcs nor lines add to neither collection, so the two stay aligned.
        ''' </summary>
        Sub GetEdgeInformation(ByVal pline As Polyline, ByRef plCurves As Curve2dCollection, ByRef edgeTypes As IntegerCollection)
            Dim numVerts As Integer = pline.NumberOfVertices

            ' Start the loop for retrieval of data on each pline segment.
            For i As Integer = 0 To numVerts - 1

                Dim extrudedArcSegment As CircularArc2d

                Dim linearSegment As LineSegment2d
                ' Retrieve the vertex at the start of the selected segment.
                Dim selType As SegmentType = pline.GetSegmentType(i)

                Select Case selType
                    ' Copy the extruded arc segments of pline to extrudedArcSegment.
                    Case SegmentType.Arc
                        extrudedArcSegment = pline.GetArcSegment2dAt(i)
                        ' Add the retrieved circular arc to plCurves.
                        plCurves.Add(extrudedArcSegment)
                        ' Specify edgeType as 2 for circular arc segments.
                        edgeTypes.Add(CInt(System.Enum.Parse(GetType(Autodesk.AutoCAD.DatabaseServices.HatchEdgeType), HatchEdgeType.CircularArc.ToString())))
                    Case SegmentType.Line
                        linearSegment = pline.GetLineSegment2dAt(i)
                        ' Add the retrieved line segment to plCurves.
                        plCurves.Add(linearSegment)
                        ' Specify edgeType as 1 for linear segments.
                        edgeTypes.Add(CInt(System.Enum.Parse(GetType(Autodesk.AutoCAD.DatabaseServices.HatchEdgeType), HatchEdgeType.Line.ToString())))
                    Case SegmentType.Coincident
                        ' Label error for coincident segment.
                    Case SegmentType.Point
                        ' Label error for point segment.
                    Case SegmentType.Empty
                        ' Label error for empty segment.
                End Select

            Next
        End Sub
        ''' <summary>
        ''' Draws the marker for one row over its column-0 cell. The centre sits fontheight to the
        ''' right of the first extent point and halfway down between extent points 0 and 2. With
        ''' text height 2.5 and a unit other than 1, fontheight is 1.25 and the outer radius 1.45; a
        ''' cell spanning Y 10 to 6 puts the centre at Y 8. A filled outer circle in colour index 1,
        ''' a filled inner circle of radius fontheight in colour index 2, and a diagonal band in
        ''' colour index 1 are drawn.
        ''' </summary>
        Private Function DrawCircle(ByVal wd As Autodesk.AutoCAD.GraphicsInterface.WorldDraw, ByVal mPartListTable As Autodesk.AutoCAD.DatabaseServices.Table, ByVal index As Integer)

            Dim oHkCell As Autodesk.AutoCAD.DatabaseServices.Cell = mPartListTable.Cells(index, 0)


            Dim fontheight As Double = CDbl(oHkCell.TextHeight / 2)
            Dim oExtPoints As Point3dCollection = oHkCell.GetExtents()
            wd.SubEntityTraits.Color = 1

            Dim CircleRadIus As Double
            Dim rectHeight As Double
            Dim CircleCenter As Point3d
            ' When the drawing unit setting equals 1, fontheight is doubled back to the full text
            ' height and the fixed margins shrink (0.01 on the radius, 0.007 on the band), so a
            ' 0.1 text height gives an inner radius of 0.1 and an outer radius of 0.11.
            If ImpliedSelection.oDrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.kImperial Then
                fontheight = fontheight * 2
                CircleRadIus = fontheight + 0.01
                rectHeight = (oExtPoints(0).Y - oExtPoints(2).Y) / 2
                CircleCenter = New Point3d(oExtPoints(0).X + fontheight, oExtPoints(0).Y - rectHeight, 0.0)
            Else
                CircleRadIus = fontheight + 0.2
                rectHeight = (oExtPoints(0).Y - oExtPoints(2).Y) / 2
                CircleCenter = New Point3d(oExtPoints(0).X + fontheight, oExtPoints(0).Y - rectHeight, 0.0)

            End If
            wd.SubEntityTraits.FillType = Autodesk.AutoCAD.GraphicsInterface.FillType.FillAlways

            ' Both circles share the table's normal, so the marker lies in the table's plane even
            ' when the table is rotated out of the world XY plane.
            wd.Geometry.Circle(CircleCenter, CircleRadIus, mPartListTable.Normal)
            wd.SubEntityTraits.Color = 2
            wd.Geometry.Circle(CircleCenter, fontheight, mPartListTable.Normal)
            Dim myPoints As Point3dCollection = New Point3dCollection
            ' The band ends are found on the outer circle at 60 and 240 degrees. PolarPoint
            ' measures angles clockwise from +Y, so with radius 1.45 the ends lie about 1.26 right
            ' and 0.73 up, and 1.26 left and 0.73 down, from the centre.
            Dim MyPoint1 As Point3d = PolarPoint(CircleCenter, 60 * Math.PI / 180, CircleRadIus)
            Dim MyPoint2 As Point3d = PolarPoint(CircleCenter, 240 * Math.PI / 180, CircleRadIus)
            Dim Mypoint3 As Point3d
            Dim Mypoint4 As Point3d
            Dim Mypoint5 As Point3d
            If ImpliedSelection.oDrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.kImperial Then

                Mypoint3 = New Point3d(MyPoint1.X, MyPoint1.Y - 0.007, 0.0)
                Mypoint4 = New Point3d(MyPoint2.X + 0.007, MyPoint2.Y - 0.007, 0.0)
                Mypoint5 = New Point3d(MyPoint1.X - 0.007, MyPoint1.Y, 0.0)
            Else
                Mypoint3 = New Point3d(MyPoint1.X, MyPoint1.Y - 0.1, 0.0)
                Mypoint4 = New Point3d(MyPoint2.X + 0.1, MyPoint2.Y - 0.1, 0.0)
                Mypoint5 = New Point3d(MyPoint1.X - 0.1, MyPoint1.Y, 0.0)

            End If
            ' The four corners are added in this order so the polygon runs around the band without
            ' crossing itself: the upper end shifted left, the lower end, the lower end shifted
            ' right and down, and the upper end shifted down, by 0.1 or 0.007 depending on the
            ' unit.
            myPoints.Add(Mypoint5)
            myPoints.Add(MyPoint2)
            myPoints.Add(Mypoint4)
            myPoints.Add(Mypoint3)
            wd.SubEntityTraits.Color = 1
            wd.Geometry.Polygon(myPoints)

            ' The table's own colour index is restored so the base drawing that follows is not
            ' painted in the marker colours.
            wd.SubEntityTraits.Color = mPartListTable.ColorIndex
            Return Nothing
        End Function
        ''' <summary>
        ''' Point at the given distance and angle from centre, with the angle measured clockwise
        ''' from the +Y axis because sine feeds X and cosine feeds Y: 90 degrees gives (X + radius,
        ''' Y). Z is always 0, whatever the centre's Z.
        ''' </summary>
        Private Function PolarPoint(ByVal center As Point3d, ByVal angle As Double, ByVal radius As Double) As Point3d
            Return New Point3d(center.X + (radius * Math.Sin(angle)), center.Y + (radius * Math.Cos(angle)), 0.0)
        End Function
        ''' <summary>
        ''' Same 127-byte chunking into 1004 groups as the outer GetBufferFromString, kept as a
        ''' Shared member of this overrule class.
        ''' </summary>
        Friend Shared Function GetBufferFromString(ByVal Str As String, ByVal AppName As String) As Autodesk.AutoCAD.DatabaseServices.ResultBuffer
            Dim oResultBuffer As New Autodesk.AutoCAD.DatabaseServices.ResultBuffer()
            oResultBuffer.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1001, AppName))
            Dim acEncoding As New System.Text.UTF8Encoding()
            Dim arrBytes(126) As Byte
            Dim ld_Lenght As Integer = 0
            Dim mBytes() As Byte
            mBytes = acEncoding.GetBytes(Str)
            For i As Integer = 0 To (mBytes.Length - 1) / 127
                If ld_Lenght < mBytes.Length - 127 Then
                    System.Array.Copy(mBytes, ld_Lenght, arrBytes, 0, 127)
                    oResultBuffer.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1004, arrBytes))
                    ld_Lenght = ld_Lenght + 127
                Else
                    If ld_Lenght < mBytes.Length Then
                        Dim SizeNeeded As Integer = mBytes.Length - ld_Lenght
                        ReDim arrBytes(SizeNeeded - 1)
                        System.Array.Copy(mBytes, ld_Lenght, arrBytes, 0, SizeNeeded)
                        oResultBuffer.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1004, arrBytes))

                        ld_Lenght = ld_Lenght + 127
                    End If
                End If
            Next
            Return oResultBuffer
        End Function
        ''' <summary>
        ''' Same chunk reassembly as the outer GetStrFromBuffer, but it calls this class's own
        ''' ByteArrayToStr.
        ''' </summary>
        Public Function GetStrFromBuffer(ByVal myResBuffer As Autodesk.AutoCAD.DatabaseServices.ResultBuffer) As String
            If myResBuffer Is Nothing Then Return String.Empty
            Dim AppendFlag, mStartIndex, mEndIndex As Integer
            AppendFlag = 1
            Dim rbArray As Autodesk.AutoCAD.DatabaseServices.ResultBufferEnumerator
            Dim mCodeBytes() As Byte
            Dim mBytes() As Byte
            Dim mStr As String = String.Empty
            rbArray = myResBuffer.GetEnumerator
            While (rbArray.MoveNext())
                Dim tv As Autodesk.AutoCAD.DatabaseServices.TypedValue
                tv = rbArray.Current
                Try
                    If tv.TypeCode = 1004 Then
                        mCodeBytes = CType(tv.Value, Byte())
                        If AppendFlag = 1 Then
                            mStartIndex = 0
                            AppendFlag = 2
                        Else
                            mStartIndex = mBytes.Length
                            AppendFlag = AppendFlag + 1
                        End If
                        mEndIndex = mStartIndex + mCodeBytes.Length - 1
                        ReDim Preserve mBytes(mEndIndex)
                        mCodeBytes.CopyTo(mBytes, mStartIndex)
                    End If
                Catch ex As Exception

                End Try
            End While
            If Not IsNothing(mBytes) Then
                mStr = ByteArrayToStr(mBytes)
            End If
            Return mStr
        End Function
        ''' <summary>
        ''' Decodes the reassembled bytes as UTF-8, the same encoding GetBufferFromString uses to
        ''' produce them.
        ''' </summary>
        Public Function ByteArrayToStr(ByVal dBytes() As Byte) As String
            Dim StrContent As String
            Dim utf As New System.Text.UTF8Encoding()
            StrContent = utf.GetString(dBytes)
            Return StrContent
        End Function
    End Class
    ''' <summary>
    ''' Drawable overrule with the same behaviour as DrawPartList: a warning marker over column 0 of
    ''' every row flagged IsErased or IsChanged, followed by the table's normal drawing, with sizes
    ''' taken from the shared ImpliedSelection.oDrawingUnit.
    ''' </summary>
    Friend Class DrawPortList
        Inherits Autodesk.AutoCAD.GraphicsInterface.DrawableOverrule
        Private PortOnHorzLine As Boolean = True

        Public Const ConXdataAppName As String = "VESTHyDrawPortsList"

        ''' <summary>
        ''' The guards send anything other than a table with a database Id in an active session back
        ''' to the default drawing.
        ''' </summary>
        Public Overrides Function WorldDraw(drawable As Autodesk.AutoCAD.GraphicsInterface.Drawable, wd As Autodesk.AutoCAD.GraphicsInterface.WorldDraw) As Boolean
            If Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument Is Nothing Then Return MyBase.WorldDraw(drawable, wd)
            If TypeOf drawable Is Autodesk.AutoCAD.DatabaseServices.Table = False Then Return MyBase.WorldDraw(drawable, wd)
            If drawable.Id.IsNull Then Return MyBase.WorldDraw(drawable, wd)
            Try
                Dim mPortListTable As Autodesk.AutoCAD.DatabaseServices.Table = DirectCast(drawable, Autodesk.AutoCAD.DatabaseServices.Table)
                Dim mDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.GetDocument(mPortListTable.Database)
                Try


                    ' IsErased is checked first; IsChanged is consulted only when the row is not
                    ' erased, so each flagged row gets exactly one marker.
                    For i As Integer = 0 To mPortListTable.Rows.Count - 1 Step 1
                        Dim IsErasedRow As Boolean = False
                        Try
                            If mPortListTable.Rows(i).GetCustomData("IsErased") IsNot Nothing Then

                                If mPortListTable.Rows(i).GetCustomData("IsErased").ToString.ToUpperInvariant = "TRUE" Then
                                    DrawCircle(wd, mPortListTable, i)
                                    IsErasedRow = True
                                End If
                            End If
                        Catch ex As Exception
                        End Try
                        If IsErasedRow = False Then


                            Try
                                If mPortListTable.Rows(i).GetCustomData("IsChanged") IsNot Nothing Then
                                    If mPortListTable.Rows(i).GetCustomData("IsChanged").ToString.ToUpperInvariant = "TRUE" Then
                                        DrawCircle(wd, mPortListTable, i)
                                    End If
                                End If
                            Catch ex As Exception
                            End Try
                        End If
                    Next
                    ' Markers are drawn before the table's own geometry, and the base result is
                    ' returned as is.
                    Return MyBase.WorldDraw(CType(mPortListTable, Autodesk.AutoCAD.GraphicsInterface.Drawable), wd)

                Catch ex As Exception
                End Try
                ' Fallback after a failure partway through the rows: the table still draws itself
                ' normally.
                Return MyBase.WorldDraw(CType(mPortListTable, Autodesk.AutoCAD.GraphicsInterface.Drawable), wd)
            Catch ex As System.Exception
            End Try
            Return MyBase.WorldDraw(drawable, wd)
        End Function
        Private Function DrawIcon(ByVal wd As Autodesk.AutoCAD.GraphicsInterface.WorldDraw, ByVal mPortListTable As Autodesk.AutoCAD.DatabaseServices.Table, ByVal index As Integer)
            Dim oHkCell As Autodesk.AutoCAD.DatabaseServices.Cell = mPortListTable.Cells(index, 0)


            Dim fontheight As Double = CDbl(oHkCell.TextHeight / 2)
            Dim oExtPoints As Point3dCollection = oHkCell.GetExtents()
            wd.SubEntityTraits.Color = 1

            Dim CircleRadIus As Double
            Dim rectHeight As Double
            Dim CircleCenter As Point3d
            Dim TopCenter As Point3d
            Dim BottomCenter As Point3d
            If ImpliedSelection.oDrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.kImperial Then
                fontheight = fontheight * 2
                CircleRadIus = fontheight + 0.02
                rectHeight = (oExtPoints(0).Y - oExtPoints(2).Y) / 2
                CircleCenter = New Point3d(oExtPoints(0).X + fontheight, oExtPoints(0).Y - rectHeight, 0.0)
                TopCenter = New Point3d(CircleCenter.X, CircleCenter.Y + 0.05, CircleCenter.Z)
                BottomCenter = New Point3d(CircleCenter.X, CircleCenter.Y - 0.05, CircleCenter.Z)
            Else
                CircleRadIus = fontheight + 0.5
                rectHeight = (oExtPoints(0).Y - oExtPoints(2).Y) / 2
                CircleCenter = New Point3d(oExtPoints(0).X + fontheight, oExtPoints(0).Y - rectHeight, 0.0)
                TopCenter = New Point3d(CircleCenter.X, CircleCenter.Y + 0.5, CircleCenter.Z)
                BottomCenter = New Point3d(CircleCenter.X, CircleCenter.Y - 0.5, CircleCenter.Z)

            End If
            wd.SubEntityTraits.FillType = Autodesk.AutoCAD.GraphicsInterface.FillType.FillAlways
            Dim PL_TopStartPt As Point3d = New Point3d(TopCenter.X + CircleRadIus, TopCenter.Y, TopCenter.Z)
            Dim PL_TopEndPt As Point3d = New Point3d(TopCenter.X - CircleRadIus, TopCenter.Y, TopCenter.Z)
            Dim PL_TopBulgePoints As Point3d = New Point3d((PL_TopStartPt.X + PL_TopEndPt.X) / 2, PL_TopStartPt.Y + CircleRadIus / 2, PL_TopStartPt.Z)
            Dim PL_OuterCircleCenter As Point3d = New Point3d(TopCenter.X + fontheight, TopCenter.Y, TopCenter.Z)
            Dim PL_InnerCircleCenter As Point3d = New Point3d(TopCenter.X - fontheight, TopCenter.Y, TopCenter.Z)
            Dim PL_InnerBulgePoints As Point3d = New Point3d((PL_OuterCircleCenter.X + PL_InnerCircleCenter.X) / 2, PL_OuterCircleCenter.Y + fontheight / 2, PL_OuterCircleCenter.Z)
            Dim Plstartpt As Point3d = New Point3d(PL_TopEndPt.X - 0.2, PL_TopEndPt.Y, PL_TopEndPt.Z)
            Dim Plendpt As Point3d = New Point3d(PL_InnerCircleCenter.X + 0.2, PL_InnerCircleCenter.Y, PL_InnerCircleCenter.Z)
            Dim ArrowPoint As Point3d = New Point3d((PL_TopEndPt.X + PL_InnerCircleCenter.X) / 2, PL_InnerCircleCenter.Y - 0.4, PL_InnerCircleCenter.Z)
            wd.SubEntityTraits.FillType = Autodesk.AutoCAD.GraphicsInterface.FillType.FillAlways
            wd.SubEntityTraits.Color = 2
            Dim PL1 As New Autodesk.AutoCAD.DatabaseServices.Polyline
            PL1.AddVertexAt(0, New Point2d(PL_TopStartPt.X, PL_TopStartPt.Y), 0, 0, 0)
            PL1.AddVertexAt(1, New Point2d(PL_TopEndPt.X, PL_TopEndPt.Y), 0, 0, 0)
            PL1.SetBulgeAt(0, 1)

            PL1.AddVertexAt(2, New Point2d(Plstartpt.X, Plstartpt.Y), 0, 0, 0)
            PL1.AddVertexAt(3, New Point2d(ArrowPoint.X, ArrowPoint.Y), 0, 0, 0)
            PL1.AddVertexAt(4, New Point2d(Plendpt.X, Plendpt.Y), 0, 0, 0)
            PL1.AddVertexAt(5, New Point2d(PL_InnerCircleCenter.X, PL_InnerCircleCenter.Y), 0, 0, 0)
            PL1.AddVertexAt(6, New Point2d(PL_OuterCircleCenter.X, PL_OuterCircleCenter.Y), 0, 0, 0)
            PL1.SetBulgeAt(5, -1)
            PL1.Closed = True
            wd.Geometry.Polyline(PL1, 0, 6)

            Dim PL_TopStartPt1 As Point3d = New Point3d(BottomCenter.X + CircleRadIus, BottomCenter.Y, BottomCenter.Z)
            Dim PL_TopEndPt1 As Point3d = New Point3d(BottomCenter.X - CircleRadIus, BottomCenter.Y, BottomCenter.Z)
            Dim PL_OuterCircleCenter1 As Point3d = New Point3d(BottomCenter.X + fontheight, BottomCenter.Y, BottomCenter.Z)
            Dim PL_InnerCircleCenter1 As Point3d = New Point3d(BottomCenter.X - fontheight, BottomCenter.Y, BottomCenter.Z)
            Dim Plstartpt1 As Point3d = New Point3d(PL_TopStartPt1.X + 0.2, PL_TopStartPt1.Y, PL_TopEndPt1.Z)
            Dim Plendpt1 As Point3d = New Point3d(PL_OuterCircleCenter1.X - 0.2, PL_OuterCircleCenter1.Y, PL_OuterCircleCenter1.Z)
            Dim ArrowPoint1 As Point3d = New Point3d((PL_TopStartPt1.X + PL_OuterCircleCenter1.X) / 2, PL_OuterCircleCenter1.Y + 0.4, PL_OuterCircleCenter1.Z)
            wd.SubEntityTraits.FillType = Autodesk.AutoCAD.GraphicsInterface.FillType.FillAlways
            wd.SubEntityTraits.Color = 2
            Dim PL As New Autodesk.AutoCAD.DatabaseServices.Polyline
            PL.AddVertexAt(0, New Point2d(PL_TopEndPt1.X, PL_TopEndPt1.Y), 0, 0, 0)
            PL.AddVertexAt(1, New Point2d(PL_TopStartPt1.X, PL_TopStartPt1.Y), 0, 0, 0)
            PL.SetBulgeAt(0, 1)

            PL.AddVertexAt(2, New Point2d(Plstartpt1.X, Plstartpt1.Y), 0, 0, 0)
            PL.AddVertexAt(3, New Point2d(ArrowPoint1.X, ArrowPoint1.Y), 0, 0, 0)
            PL.AddVertexAt(4, New Point2d(Plendpt1.X, Plendpt1.Y), 0, 0, 0)
            PL.AddVertexAt(5, New Point2d(PL_OuterCircleCenter1.X, PL_OuterCircleCenter1.Y), 0, 0, 0)
            PL.AddVertexAt(6, New Point2d(PL_InnerCircleCenter1.X, PL_InnerCircleCenter1.Y), 0, 0, 0)
            PL.SetBulgeAt(5, -1)
            PL.Closed = True
            wd.Geometry.Polyline(PL, 0, 6)

            wd.SubEntityTraits.Color = mPortListTable.ColorIndex
            Return Nothing
        End Function
        ''' <summary>
        ''' Fills plCurves and edgeTypes in step, one entry each per arc or line segment;
        ''' coincident, point and empty segments add nothing, so both collections always have the
        ''' same count.
        ''' </summary>
        Sub GetEdgeInformation(ByVal pline As Polyline, ByRef plCurves As Curve2dCollection, ByRef edgeTypes As IntegerCollection)
            Dim numVerts As Integer = pline.NumberOfVertices

            ' Start the loop for retrieval of data on each pline segment.
            For i As Integer = 0 To numVerts - 1

                Dim extrudedArcSegment As CircularArc2d

                Dim linearSegment As LineSegment2d
                ' Retrieve the vertex at the start of the selected segment.
                Dim selType As SegmentType = pline.GetSegmentType(i)

                Select Case selType
                    ' Copy the extruded arc segments of pline to extrudedArcSegment.
                    Case SegmentType.Arc
                        extrudedArcSegment = pline.GetArcSegment2dAt(i)
                        ' Add the retrieved circular arc to plCurves.
                        plCurves.Add(extrudedArcSegment)
                        ' Specify edgeType as 2 for circular arc segments.
                        edgeTypes.Add(CInt(System.Enum.Parse(GetType(Autodesk.AutoCAD.DatabaseServices.HatchEdgeType), HatchEdgeType.CircularArc.ToString())))
                    Case SegmentType.Line
                        linearSegment = pline.GetLineSegment2dAt(i)
                        ' Add the retrieved line segment to plCurves.
                        plCurves.Add(linearSegment)
                        ' Specify edgeType as 1 for linear segments.
                        edgeTypes.Add(CInt(System.Enum.Parse(GetType(Autodesk.AutoCAD.DatabaseServices.HatchEdgeType), HatchEdgeType.Line.ToString())))
                    Case SegmentType.Coincident
                        ' Label error for coincident segment.
                    Case SegmentType.Point
                        ' Label error for point segment.
                    Case SegmentType.Empty
                        ' Label error for empty segment.
                End Select

            Next
        End Sub
        ''' <summary>
        ''' Marker for one row, placed and sized exactly as in DrawPartList.DrawCircle: an outer
        ''' filled circle, an inner filled circle of radius fontheight, and a diagonal band across
        ''' both, all centred on the left part of the column-0 cell.
        ''' </summary>
        Private Function DrawCircle(ByVal wd As Autodesk.AutoCAD.GraphicsInterface.WorldDraw, ByVal mPortListTable As Autodesk.AutoCAD.DatabaseServices.Table, ByVal index As Integer)

            Dim oHkCell As Autodesk.AutoCAD.DatabaseServices.Cell = mPortListTable.Cells(index, 0)


            Dim fontheight As Double = CDbl(oHkCell.TextHeight / 2)
            Dim oExtPoints As Point3dCollection = oHkCell.GetExtents()
            wd.SubEntityTraits.Color = 1

            Dim CircleRadIus As Double
            Dim rectHeight As Double
            Dim CircleCenter As Point3d
            ' Drawing unit 1 switches to the small margins (0.01 and 0.007) and doubles fontheight
            ' to the full text height; any other value keeps half the text height with 0.2 and 0.1
            ' margins.
            If ImpliedSelection.oDrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.kImperial Then
                fontheight = fontheight * 2
                CircleRadIus = fontheight + 0.01
                rectHeight = (oExtPoints(0).Y - oExtPoints(2).Y) / 2
                CircleCenter = New Point3d(oExtPoints(0).X + fontheight, oExtPoints(0).Y - rectHeight, 0.0)
            Else
                CircleRadIus = fontheight + 0.2
                rectHeight = (oExtPoints(0).Y - oExtPoints(2).Y) / 2
                CircleCenter = New Point3d(oExtPoints(0).X + fontheight, oExtPoints(0).Y - rectHeight, 0.0)

            End If
            wd.SubEntityTraits.FillType = Autodesk.AutoCAD.GraphicsInterface.FillType.FillAlways

            wd.Geometry.Circle(CircleCenter, CircleRadIus, mPortListTable.Normal)
            wd.SubEntityTraits.Color = 2
            wd.Geometry.Circle(CircleCenter, fontheight, mPortListTable.Normal)
            Dim myPoints As Point3dCollection = New Point3dCollection
            ' Band ends at 60 and 240 degrees on the outer circle, diametrically opposite, so the
            ' band crosses the marker through its centre.
            Dim MyPoint1 As Point3d = PolarPoint(CircleCenter, 60 * Math.PI / 180, CircleRadIus)
            Dim MyPoint2 As Point3d = PolarPoint(CircleCenter, 240 * Math.PI / 180, CircleRadIus)
            Dim Mypoint3 As Point3d
            Dim Mypoint4 As Point3d
            Dim Mypoint5 As Point3d
            If ImpliedSelection.oDrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.kImperial Then

                Mypoint3 = New Point3d(MyPoint1.X, MyPoint1.Y - 0.007, 0.0)
                Mypoint4 = New Point3d(MyPoint2.X + 0.007, MyPoint2.Y - 0.007, 0.0)
                Mypoint5 = New Point3d(MyPoint1.X - 0.007, MyPoint1.Y, 0.0)
            Else
                Mypoint3 = New Point3d(MyPoint1.X, MyPoint1.Y - 0.1, 0.0)
                Mypoint4 = New Point3d(MyPoint2.X + 0.1, MyPoint2.Y - 0.1, 0.0)
                Mypoint5 = New Point3d(MyPoint1.X - 0.1, MyPoint1.Y, 0.0)

            End If
            myPoints.Add(Mypoint5)
            myPoints.Add(MyPoint2)
            myPoints.Add(Mypoint4)
            myPoints.Add(Mypoint3)
            wd.SubEntityTraits.Color = 1
            wd.Geometry.Polygon(myPoints)

            ' Restoring the table colour keeps the following base drawing in the table's own
            ' colour.
            wd.SubEntityTraits.Color = mPortListTable.ColorIndex
            Return Nothing
        End Function
        ''' <summary>
        ''' Clockwise-from-+Y polar point: 0 degrees gives (X, Y + radius) and 180 degrees gives (X,
        ''' Y - radius); the result is always at Z 0.
        ''' </summary>
        Private Function PolarPoint(ByVal center As Point3d, ByVal angle As Double, ByVal radius As Double) As Point3d
            Return New Point3d(center.X + (radius * Math.Sin(angle)), center.Y + (radius * Math.Cos(angle)), 0.0)
        End Function
        ''' <summary>
        ''' Splits the UTF-8 bytes into 1004 chunks of 127 bytes plus one shorter tail chunk, behind
        ''' a 1001 group naming the application; 254 bytes give exactly two full chunks and no tail.
        ''' </summary>
        Friend Shared Function GetBufferFromString(ByVal Str As String, ByVal AppName As String) As Autodesk.AutoCAD.DatabaseServices.ResultBuffer
            Dim oResultBuffer As New Autodesk.AutoCAD.DatabaseServices.ResultBuffer()
            oResultBuffer.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1001, AppName))
            Dim acEncoding As New System.Text.UTF8Encoding()
            Dim arrBytes(126) As Byte
            Dim ld_Lenght As Integer = 0
            Dim mBytes() As Byte
            mBytes = acEncoding.GetBytes(Str)
            For i As Integer = 0 To (mBytes.Length - 1) / 127
                If ld_Lenght < mBytes.Length - 127 Then
                    System.Array.Copy(mBytes, ld_Lenght, arrBytes, 0, 127)
                    oResultBuffer.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1004, arrBytes))
                    ld_Lenght = ld_Lenght + 127
                Else
                    If ld_Lenght < mBytes.Length Then
                        Dim SizeNeeded As Integer = mBytes.Length - ld_Lenght
                        ReDim arrBytes(SizeNeeded - 1)
                        System.Array.Copy(mBytes, ld_Lenght, arrBytes, 0, SizeNeeded)
                        oResultBuffer.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1004, arrBytes))

                        ld_Lenght = ld_Lenght + 127
                    End If
                End If
            Next
            Return oResultBuffer
        End Function
        ''' <summary>
        ''' Concatenates the 1004 chunks in the order they appear and decodes them; with no chunks
        ''' the result is an empty string.
        ''' </summary>
        Public Function GetStrFromBuffer(ByVal myResBuffer As Autodesk.AutoCAD.DatabaseServices.ResultBuffer) As String
            If myResBuffer Is Nothing Then Return String.Empty
            Dim AppendFlag, mStartIndex, mEndIndex As Integer
            AppendFlag = 1
            Dim rbArray As Autodesk.AutoCAD.DatabaseServices.ResultBufferEnumerator
            Dim mCodeBytes() As Byte
            Dim mBytes() As Byte
            Dim mStr As String = String.Empty
            rbArray = myResBuffer.GetEnumerator
            While (rbArray.MoveNext())
                Dim tv As Autodesk.AutoCAD.DatabaseServices.TypedValue
                tv = rbArray.Current
                Try
                    If tv.TypeCode = 1004 Then
                        mCodeBytes = CType(tv.Value, Byte())
                        If AppendFlag = 1 Then
                            mStartIndex = 0
                            AppendFlag = 2
                        Else
                            mStartIndex = mBytes.Length
                            AppendFlag = AppendFlag + 1
                        End If
                        mEndIndex = mStartIndex + mCodeBytes.Length - 1
                        ReDim Preserve mBytes(mEndIndex)
                        mCodeBytes.CopyTo(mBytes, mStartIndex)
                    End If
                Catch ex As Exception

                End Try
            End While
            If Not IsNothing(mBytes) Then
                mStr = ByteArrayToStr(mBytes)
            End If
            Return mStr
        End Function
        ''' <summary>
        ''' UTF-8 decoder matching the encoding used when the chunks were written.
        ''' </summary>
        Public Function ByteArrayToStr(ByVal dBytes() As Byte) As String
            Dim StrContent As String
            Dim utf As New System.Text.UTF8Encoding()
            StrContent = utf.GetString(dBytes)
            Return StrContent
        End Function
    End Class
    ''' <summary>
    ''' Drawable overrule with the same behaviour as DrawPartList, for another kind of list table:
    ''' one marker per row flagged IsErased or IsChanged, drawn over column 0 before the table's
    ''' normal graphics.
    ''' </summary>
    Friend Class DrawHoseList
        Inherits Autodesk.AutoCAD.GraphicsInterface.DrawableOverrule
        Private PortOnHorzLine As Boolean = True

        Public Const ConXdataAppName As String = "VESTHyDrawHoseList"

        ''' <summary>
        ''' Non-table objects, tables without a database Id, and calls made with no active document
        ''' are drawn without any marker.
        ''' </summary>
        Public Overrides Function WorldDraw(drawable As Autodesk.AutoCAD.GraphicsInterface.Drawable, wd As Autodesk.AutoCAD.GraphicsInterface.WorldDraw) As Boolean
            If Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument Is Nothing Then Return MyBase.WorldDraw(drawable, wd)
            If TypeOf drawable Is Autodesk.AutoCAD.DatabaseServices.Table = False Then Return MyBase.WorldDraw(drawable, wd)
            If drawable.Id.IsNull Then Return MyBase.WorldDraw(drawable, wd)
            Try
                Dim mPortListTable As Autodesk.AutoCAD.DatabaseServices.Table = DirectCast(drawable, Autodesk.AutoCAD.DatabaseServices.Table)
                Dim mDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.GetDocument(mPortListTable.Database)
                Try


                    ' Each row's flags are read in their own Try, so a row without custom data
                    ' simply gets no marker; an erased row never also gets a changed-row marker.
                    For i As Integer = 0 To mPortListTable.Rows.Count - 1 Step 1
                        Dim IsErasedRow As Boolean = False
                        Try
                            If mPortListTable.Rows(i).GetCustomData("IsErased") IsNot Nothing Then

                                If mPortListTable.Rows(i).GetCustomData("IsErased").ToString.ToUpperInvariant = "TRUE" Then
                                    DrawCircle(wd, mPortListTable, i)
                                    IsErasedRow = True
                                End If
                            End If
                        Catch ex As Exception
                        End Try
                        If IsErasedRow = False Then


                            Try
                                If mPortListTable.Rows(i).GetCustomData("IsChanged") IsNot Nothing Then
                                    If mPortListTable.Rows(i).GetCustomData("IsChanged").ToString.ToUpperInvariant = "TRUE" Then
                                        DrawCircle(wd, mPortListTable, i)
                                    End If
                                End If
                            Catch ex As Exception
                            End Try
                        End If
                    Next
                    ' After the markers, the table draws itself through the base overrule, and its
                    ' result is returned unchanged.
                    Return MyBase.WorldDraw(CType(mPortListTable, Autodesk.AutoCAD.GraphicsInterface.Drawable), wd)

                Catch ex As Exception
                End Try
                ' If the row scan fails, the base drawing still runs so the table stays visible.
                Return MyBase.WorldDraw(CType(mPortListTable, Autodesk.AutoCAD.GraphicsInterface.Drawable), wd)
            Catch ex As System.Exception
            End Try
            Return MyBase.WorldDraw(drawable, wd)
        End Function
        Private Function DrawIcon(ByVal wd As Autodesk.AutoCAD.GraphicsInterface.WorldDraw, ByVal mPortListTable As Autodesk.AutoCAD.DatabaseServices.Table, ByVal index As Integer)
            Dim oHkCell As Autodesk.AutoCAD.DatabaseServices.Cell = mPortListTable.Cells(index, 0)


            Dim fontheight As Double = CDbl(oHkCell.TextHeight / 2)
            Dim oExtPoints As Point3dCollection = oHkCell.GetExtents()
            wd.SubEntityTraits.Color = 1

            Dim CircleRadIus As Double
            Dim rectHeight As Double
            Dim CircleCenter As Point3d
            Dim TopCenter As Point3d
            Dim BottomCenter As Point3d
            If ImpliedSelection.oDrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.kImperial Then
                fontheight = fontheight * 2
                CircleRadIus = fontheight + 0.02
                rectHeight = (oExtPoints(0).Y - oExtPoints(2).Y) / 2
                CircleCenter = New Point3d(oExtPoints(0).X + fontheight, oExtPoints(0).Y - rectHeight, 0.0)
                TopCenter = New Point3d(CircleCenter.X, CircleCenter.Y + 0.05, CircleCenter.Z)
                BottomCenter = New Point3d(CircleCenter.X, CircleCenter.Y - 0.05, CircleCenter.Z)
            Else
                CircleRadIus = fontheight + 0.5
                rectHeight = (oExtPoints(0).Y - oExtPoints(2).Y) / 2
                CircleCenter = New Point3d(oExtPoints(0).X + fontheight, oExtPoints(0).Y - rectHeight, 0.0)
                TopCenter = New Point3d(CircleCenter.X, CircleCenter.Y + 0.5, CircleCenter.Z)
                BottomCenter = New Point3d(CircleCenter.X, CircleCenter.Y - 0.5, CircleCenter.Z)

            End If
            wd.SubEntityTraits.FillType = Autodesk.AutoCAD.GraphicsInterface.FillType.FillAlways
            Dim PL_TopStartPt As Point3d = New Point3d(TopCenter.X + CircleRadIus, TopCenter.Y, TopCenter.Z)
            Dim PL_TopEndPt As Point3d = New Point3d(TopCenter.X - CircleRadIus, TopCenter.Y, TopCenter.Z)
            Dim PL_TopBulgePoints As Point3d = New Point3d((PL_TopStartPt.X + PL_TopEndPt.X) / 2, PL_TopStartPt.Y + CircleRadIus / 2, PL_TopStartPt.Z)
            Dim PL_OuterCircleCenter As Point3d = New Point3d(TopCenter.X + fontheight, TopCenter.Y, TopCenter.Z)
            Dim PL_InnerCircleCenter As Point3d = New Point3d(TopCenter.X - fontheight, TopCenter.Y, TopCenter.Z)
            Dim PL_InnerBulgePoints As Point3d = New Point3d((PL_OuterCircleCenter.X + PL_InnerCircleCenter.X) / 2, PL_OuterCircleCenter.Y + fontheight / 2, PL_OuterCircleCenter.Z)
            Dim Plstartpt As Point3d = New Point3d(PL_TopEndPt.X - 0.2, PL_TopEndPt.Y, PL_TopEndPt.Z)
            Dim Plendpt As Point3d = New Point3d(PL_InnerCircleCenter.X + 0.2, PL_InnerCircleCenter.Y, PL_InnerCircleCenter.Z)
            Dim ArrowPoint As Point3d = New Point3d((PL_TopEndPt.X + PL_InnerCircleCenter.X) / 2, PL_InnerCircleCenter.Y - 0.4, PL_InnerCircleCenter.Z)
            wd.SubEntityTraits.FillType = Autodesk.AutoCAD.GraphicsInterface.FillType.FillAlways
            wd.SubEntityTraits.Color = 2
            Dim PL1 As New Autodesk.AutoCAD.DatabaseServices.Polyline
            PL1.AddVertexAt(0, New Point2d(PL_TopStartPt.X, PL_TopStartPt.Y), 0, 0, 0)
            PL1.AddVertexAt(1, New Point2d(PL_TopEndPt.X, PL_TopEndPt.Y), 0, 0, 0)
            PL1.SetBulgeAt(0, 1)

            PL1.AddVertexAt(2, New Point2d(Plstartpt.X, Plstartpt.Y), 0, 0, 0)
            PL1.AddVertexAt(3, New Point2d(ArrowPoint.X, ArrowPoint.Y), 0, 0, 0)
            PL1.AddVertexAt(4, New Point2d(Plendpt.X, Plendpt.Y), 0, 0, 0)
            PL1.AddVertexAt(5, New Point2d(PL_InnerCircleCenter.X, PL_InnerCircleCenter.Y), 0, 0, 0)
            PL1.AddVertexAt(6, New Point2d(PL_OuterCircleCenter.X, PL_OuterCircleCenter.Y), 0, 0, 0)
            PL1.SetBulgeAt(5, -1)
            PL1.Closed = True
            wd.Geometry.Polyline(PL1, 0, 6)

            Dim PL_TopStartPt1 As Point3d = New Point3d(BottomCenter.X + CircleRadIus, BottomCenter.Y, BottomCenter.Z)
            Dim PL_TopEndPt1 As Point3d = New Point3d(BottomCenter.X - CircleRadIus, BottomCenter.Y, BottomCenter.Z)
            Dim PL_OuterCircleCenter1 As Point3d = New Point3d(BottomCenter.X + fontheight, BottomCenter.Y, BottomCenter.Z)
            Dim PL_InnerCircleCenter1 As Point3d = New Point3d(BottomCenter.X - fontheight, BottomCenter.Y, BottomCenter.Z)
            Dim Plstartpt1 As Point3d = New Point3d(PL_TopStartPt1.X + 0.2, PL_TopStartPt1.Y, PL_TopEndPt1.Z)
            Dim Plendpt1 As Point3d = New Point3d(PL_OuterCircleCenter1.X - 0.2, PL_OuterCircleCenter1.Y, PL_OuterCircleCenter1.Z)
            Dim ArrowPoint1 As Point3d = New Point3d((PL_TopStartPt1.X + PL_OuterCircleCenter1.X) / 2, PL_OuterCircleCenter1.Y + 0.4, PL_OuterCircleCenter1.Z)
            wd.SubEntityTraits.FillType = Autodesk.AutoCAD.GraphicsInterface.FillType.FillAlways
            wd.SubEntityTraits.Color = 2
            Dim PL As New Autodesk.AutoCAD.DatabaseServices.Polyline
            PL.AddVertexAt(0, New Point2d(PL_TopEndPt1.X, PL_TopEndPt1.Y), 0, 0, 0)
            PL.AddVertexAt(1, New Point2d(PL_TopStartPt1.X, PL_TopStartPt1.Y), 0, 0, 0)
            PL.SetBulgeAt(0, 1)

            PL.AddVertexAt(2, New Point2d(Plstartpt1.X, Plstartpt1.Y), 0, 0, 0)
            PL.AddVertexAt(3, New Point2d(ArrowPoint1.X, ArrowPoint1.Y), 0, 0, 0)
            PL.AddVertexAt(4, New Point2d(Plendpt1.X, Plendpt1.Y), 0, 0, 0)
            PL.AddVertexAt(5, New Point2d(PL_OuterCircleCenter1.X, PL_OuterCircleCenter1.Y), 0, 0, 0)
            PL.AddVertexAt(6, New Point2d(PL_InnerCircleCenter1.X, PL_InnerCircleCenter1.Y), 0, 0, 0)
            PL.SetBulgeAt(5, -1)
            PL.Closed = True
            wd.Geometry.Polyline(PL, 0, 6)

            wd.SubEntityTraits.Color = mPortListTable.ColorIndex
            Return Nothing
        End Function
        ''' <summary>
        ''' Gathers each arc or line segment of the polyline together with its hatch edge type at
        ''' matching indexes of plCurves and edgeTypes; other segment kinds are skipped in both.
        ''' </summary>
        Sub GetEdgeInformation(ByVal pline As Polyline, ByRef plCurves As Curve2dCollection, ByRef edgeTypes As IntegerCollection)
            Dim numVerts As Integer = pline.NumberOfVertices

            ' Start the loop for retrieval of data on each pline segment.
            For i As Integer = 0 To numVerts - 1

                Dim extrudedArcSegment As CircularArc2d

                Dim linearSegment As LineSegment2d
                ' Retrieve the vertex at the start of the selected segment.
                Dim selType As SegmentType = pline.GetSegmentType(i)

                Select Case selType
                    ' Copy the extruded arc segments of pline to extrudedArcSegment.
                    Case SegmentType.Arc
                        extrudedArcSegment = pline.GetArcSegment2dAt(i)
                        ' Add the retrieved circular arc to plCurves.
                        plCurves.Add(extrudedArcSegment)
                        ' Specify edgeType as 2 for circular arc segments.
                        edgeTypes.Add(CInt(System.Enum.Parse(GetType(Autodesk.AutoCAD.DatabaseServices.HatchEdgeType), HatchEdgeType.CircularArc.ToString())))
                    Case SegmentType.Line
                        linearSegment = pline.GetLineSegment2dAt(i)
                        ' Add the retrieved line segment to plCurves.
                        plCurves.Add(linearSegment)
                        ' Specify edgeType as 1 for linear segments.
                        edgeTypes.Add(CInt(System.Enum.Parse(GetType(Autodesk.AutoCAD.DatabaseServices.HatchEdgeType), HatchEdgeType.Line.ToString())))
                    Case SegmentType.Coincident
                        ' Label error for coincident segment.
                    Case SegmentType.Point
                        ' Label error for point segment.
                    Case SegmentType.Empty
                        ' Label error for empty segment.
                End Select

            Next
        End Sub
        ''' <summary>
        ''' Same marker as in the other overrules: two filled concentric circles over the left of
        ''' the column-0 cell and a diagonal band, sized from half the cell's text height and the
        ''' shared drawing unit.
        ''' </summary>
        Private Function DrawCircle(ByVal wd As Autodesk.AutoCAD.GraphicsInterface.WorldDraw, ByVal mPortListTable As Autodesk.AutoCAD.DatabaseServices.Table, ByVal index As Integer)

            Dim oHkCell As Autodesk.AutoCAD.DatabaseServices.Cell = mPortListTable.Cells(index, 0)


            Dim fontheight As Double = CDbl(oHkCell.TextHeight / 2)
            Dim oExtPoints As Point3dCollection = oHkCell.GetExtents()
            wd.SubEntityTraits.Color = 1

            Dim CircleRadIus As Double
            Dim rectHeight As Double
            Dim CircleCenter As Point3d
            ' With drawing unit 1 the marker uses the full text height and the small 0.01 and
            ' 0.007 margins; otherwise half the text height with 0.2 and 0.1.
            If ImpliedSelection.oDrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.kImperial Then
                fontheight = fontheight * 2
                CircleRadIus = fontheight + 0.01
                rectHeight = (oExtPoints(0).Y - oExtPoints(2).Y) / 2
                CircleCenter = New Point3d(oExtPoints(0).X + fontheight, oExtPoints(0).Y - rectHeight, 0.0)
            Else
                CircleRadIus = fontheight + 0.2
                rectHeight = (oExtPoints(0).Y - oExtPoints(2).Y) / 2
                CircleCenter = New Point3d(oExtPoints(0).X + fontheight, oExtPoints(0).Y - rectHeight, 0.0)

            End If
            wd.SubEntityTraits.FillType = Autodesk.AutoCAD.GraphicsInterface.FillType.FillAlways

            wd.Geometry.Circle(CircleCenter, CircleRadIus, mPortListTable.Normal)
            wd.SubEntityTraits.Color = 2
            wd.Geometry.Circle(CircleCenter, fontheight, mPortListTable.Normal)
            Dim myPoints As Point3dCollection = New Point3dCollection
            ' For radius r, the upper band end lies at (centre.X + 0.866 r, centre.Y + 0.5 r) and
            ' the lower one at (centre.X - 0.866 r, centre.Y - 0.5 r).
            Dim MyPoint1 As Point3d = PolarPoint(CircleCenter, 60 * Math.PI / 180, CircleRadIus)
            Dim MyPoint2 As Point3d = PolarPoint(CircleCenter, 240 * Math.PI / 180, CircleRadIus)
            Dim Mypoint3 As Point3d
            Dim Mypoint4 As Point3d
            Dim Mypoint5 As Point3d
            If ImpliedSelection.oDrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.kImperial Then

                Mypoint3 = New Point3d(MyPoint1.X, MyPoint1.Y - 0.007, 0.0)
                Mypoint4 = New Point3d(MyPoint2.X + 0.007, MyPoint2.Y - 0.007, 0.0)
                Mypoint5 = New Point3d(MyPoint1.X - 0.007, MyPoint1.Y, 0.0)
            Else
                Mypoint3 = New Point3d(MyPoint1.X, MyPoint1.Y - 0.1, 0.0)
                Mypoint4 = New Point3d(MyPoint2.X + 0.1, MyPoint2.Y - 0.1, 0.0)
                Mypoint5 = New Point3d(MyPoint1.X - 0.1, MyPoint1.Y, 0.0)

            End If
            myPoints.Add(Mypoint5)
            myPoints.Add(MyPoint2)
            myPoints.Add(Mypoint4)
            myPoints.Add(Mypoint3)
            wd.SubEntityTraits.Color = 1
            wd.Geometry.Polygon(myPoints)

            ' Colour goes back to the table's colour index before the base drawing runs.
            wd.SubEntityTraits.Color = mPortListTable.ColorIndex
            Return Nothing
        End Function
        ''' <summary>
        ''' Angle is measured clockwise from +Y: sine gives the X offset and cosine the Y offset; Z
        ''' is fixed at 0.
        ''' </summary>
        Private Function PolarPoint(ByVal center As Point3d, ByVal angle As Double, ByVal radius As Double) As Point3d
            Return New Point3d(center.X + (radius * Math.Sin(angle)), center.Y + (radius * Math.Cos(angle)), 0.0)
        End Function
        ''' <summary>
        ''' Same chunking as the other GetBufferFromString members: application name first, then
        ''' 1004 groups of at most 127 bytes; 128 bytes give one chunk of 127 and one of 1.
        ''' </summary>
        Friend Shared Function GetBufferFromString(ByVal Str As String, ByVal AppName As String) As Autodesk.AutoCAD.DatabaseServices.ResultBuffer
            Dim oResultBuffer As New Autodesk.AutoCAD.DatabaseServices.ResultBuffer()
            oResultBuffer.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1001, AppName))
            Dim acEncoding As New System.Text.UTF8Encoding()
            Dim arrBytes(126) As Byte
            Dim ld_Lenght As Integer = 0
            Dim mBytes() As Byte
            mBytes = acEncoding.GetBytes(Str)
            For i As Integer = 0 To (mBytes.Length - 1) / 127
                If ld_Lenght < mBytes.Length - 127 Then
                    System.Array.Copy(mBytes, ld_Lenght, arrBytes, 0, 127)
                    oResultBuffer.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1004, arrBytes))
                    ld_Lenght = ld_Lenght + 127
                Else
                    If ld_Lenght < mBytes.Length Then
                        Dim SizeNeeded As Integer = mBytes.Length - ld_Lenght
                        ReDim arrBytes(SizeNeeded - 1)
                        System.Array.Copy(mBytes, ld_Lenght, arrBytes, 0, SizeNeeded)
                        oResultBuffer.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1004, arrBytes))

                        ld_Lenght = ld_Lenght + 127
                    End If
                End If
            Next
            Return oResultBuffer
        End Function
        ''' <summary>
        ''' Rebuilds the byte array by growing it with ReDim Preserve for each 1004 chunk, then
        ''' decodes it; buffers with no chunks give an empty string.
        ''' </summary>
        Public Function GetStrFromBuffer(ByVal myResBuffer As Autodesk.AutoCAD.DatabaseServices.ResultBuffer) As String
            If myResBuffer Is Nothing Then Return String.Empty
            Dim AppendFlag, mStartIndex, mEndIndex As Integer
            AppendFlag = 1
            Dim rbArray As Autodesk.AutoCAD.DatabaseServices.ResultBufferEnumerator
            Dim mCodeBytes() As Byte
            Dim mBytes() As Byte
            Dim mStr As String = String.Empty
            rbArray = myResBuffer.GetEnumerator
            While (rbArray.MoveNext())
                Dim tv As Autodesk.AutoCAD.DatabaseServices.TypedValue
                tv = rbArray.Current
                Try
                    If tv.TypeCode = 1004 Then
                        mCodeBytes = CType(tv.Value, Byte())
                        If AppendFlag = 1 Then
                            mStartIndex = 0
                            AppendFlag = 2
                        Else
                            mStartIndex = mBytes.Length
                            AppendFlag = AppendFlag + 1
                        End If
                        mEndIndex = mStartIndex + mCodeBytes.Length - 1
                        ReDim Preserve mBytes(mEndIndex)
                        mCodeBytes.CopyTo(mBytes, mStartIndex)
                    End If
                Catch ex As Exception

                End Try
            End While
            If Not IsNothing(mBytes) Then
                mStr = ByteArrayToStr(mBytes)
            End If
            Return mStr
        End Function
        ''' <summary>
        ''' UTF-8 decoder for the reassembled bytes.
        ''' </summary>
        Public Function ByteArrayToStr(ByVal dBytes() As Byte) As String
            Dim StrContent As String
            Dim utf As New System.Text.UTF8Encoding()
            StrContent = utf.GetString(dBytes)
            Return StrContent
        End Function
    End Class

    ''' <summary>
    ''' Drawable overrule with the same behaviour as DrawPartList, for connector-list tables: one
    ''' warning marker for each row flagged IsErased or IsChanged, then the table's usual drawing.
    ''' </summary>
    Friend Class DrawConnectorList
        Inherits Autodesk.AutoCAD.GraphicsInterface.DrawableOverrule
        Private PortOnHorzLine As Boolean = True

        Public Const ConXdataAppName As String = "VESTHyDrawConnectorList"

        ''' <summary>
        ''' Guards pass non-tables, tables without a database Id, and calls made without an active
        ''' document straight to the default drawing.
        ''' </summary>
        Public Overrides Function WorldDraw(drawable As Autodesk.AutoCAD.GraphicsInterface.Drawable, wd As Autodesk.AutoCAD.GraphicsInterface.WorldDraw) As Boolean
            If Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument Is Nothing Then Return MyBase.WorldDraw(drawable, wd)
            If TypeOf drawable Is Autodesk.AutoCAD.DatabaseServices.Table = False Then Return MyBase.WorldDraw(drawable, wd)
            If drawable.Id.IsNull Then Return MyBase.WorldDraw(drawable, wd)
            Try
                Dim mPortListTable As Autodesk.AutoCAD.DatabaseServices.Table = DirectCast(drawable, Autodesk.AutoCAD.DatabaseServices.Table)
                Dim mDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.GetDocument(mPortListTable.Database)
                Try


                    ' Erased rows take precedence; the changed flag is read only for rows not
                    ' flagged as erased, and per-row failures are swallowed so the remaining rows
                    ' still get their markers.
                    For i As Integer = 0 To mPortListTable.Rows.Count - 1 Step 1
                        Dim IsErasedRow As Boolean = False
                        Try
                            If mPortListTable.Rows(i).GetCustomData("IsErased") IsNot Nothing Then

                                If mPortListTable.Rows(i).GetCustomData("IsErased").ToString.ToUpperInvariant = "TRUE" Then
                                    DrawCircle(wd, mPortListTable, i)
                                    IsErasedRow = True
                                End If
                            End If
                        Catch ex As Exception
                        End Try
                        If IsErasedRow = False Then


                            Try
                                If mPortListTable.Rows(i).GetCustomData("IsChanged") IsNot Nothing Then
                                    If mPortListTable.Rows(i).GetCustomData("IsChanged").ToString.ToUpperInvariant = "TRUE" Then
                                        DrawCircle(wd, mPortListTable, i)
                                    End If
                                End If
                            Catch ex As Exception
                            End Try
                        End If
                    Next
                    ' Markers come first, then the table's own geometry through the base call,
                    ' whose result is returned.
                    Return MyBase.WorldDraw(CType(mPortListTable, Autodesk.AutoCAD.GraphicsInterface.Drawable), wd)

                Catch ex As Exception
                End Try
                ' Failure fallback: the table is still drawn by the base overrule.
                Return MyBase.WorldDraw(CType(mPortListTable, Autodesk.AutoCAD.GraphicsInterface.Drawable), wd)
            Catch ex As System.Exception
            End Try
            Return MyBase.WorldDraw(drawable, wd)
        End Function
        Private Function DrawIcon(ByVal wd As Autodesk.AutoCAD.GraphicsInterface.WorldDraw, ByVal mPortListTable As Autodesk.AutoCAD.DatabaseServices.Table, ByVal index As Integer)
            Dim oHkCell As Autodesk.AutoCAD.DatabaseServices.Cell = mPortListTable.Cells(index, 0)


            Dim fontheight As Double = CDbl(oHkCell.TextHeight / 2)
            Dim oExtPoints As Point3dCollection = oHkCell.GetExtents()
            wd.SubEntityTraits.Color = 1

            Dim CircleRadIus As Double
            Dim rectHeight As Double
            Dim CircleCenter As Point3d
            Dim TopCenter As Point3d
            Dim BottomCenter As Point3d
            If ImpliedSelection.oDrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.kImperial Then
                fontheight = fontheight * 2
                CircleRadIus = fontheight + 0.02
                rectHeight = (oExtPoints(0).Y - oExtPoints(2).Y) / 2
                CircleCenter = New Point3d(oExtPoints(0).X + fontheight, oExtPoints(0).Y - rectHeight, 0.0)
                TopCenter = New Point3d(CircleCenter.X, CircleCenter.Y + 0.05, CircleCenter.Z)
                BottomCenter = New Point3d(CircleCenter.X, CircleCenter.Y - 0.05, CircleCenter.Z)
            Else
                CircleRadIus = fontheight + 0.5
                rectHeight = (oExtPoints(0).Y - oExtPoints(2).Y) / 2
                CircleCenter = New Point3d(oExtPoints(0).X + fontheight, oExtPoints(0).Y - rectHeight, 0.0)
                TopCenter = New Point3d(CircleCenter.X, CircleCenter.Y + 0.5, CircleCenter.Z)
                BottomCenter = New Point3d(CircleCenter.X, CircleCenter.Y - 0.5, CircleCenter.Z)

            End If
            wd.SubEntityTraits.FillType = Autodesk.AutoCAD.GraphicsInterface.FillType.FillAlways
            Dim PL_TopStartPt As Point3d = New Point3d(TopCenter.X + CircleRadIus, TopCenter.Y, TopCenter.Z)
            Dim PL_TopEndPt As Point3d = New Point3d(TopCenter.X - CircleRadIus, TopCenter.Y, TopCenter.Z)
            Dim PL_TopBulgePoints As Point3d = New Point3d((PL_TopStartPt.X + PL_TopEndPt.X) / 2, PL_TopStartPt.Y + CircleRadIus / 2, PL_TopStartPt.Z)
            Dim PL_OuterCircleCenter As Point3d = New Point3d(TopCenter.X + fontheight, TopCenter.Y, TopCenter.Z)
            Dim PL_InnerCircleCenter As Point3d = New Point3d(TopCenter.X - fontheight, TopCenter.Y, TopCenter.Z)
            Dim PL_InnerBulgePoints As Point3d = New Point3d((PL_OuterCircleCenter.X + PL_InnerCircleCenter.X) / 2, PL_OuterCircleCenter.Y + fontheight / 2, PL_OuterCircleCenter.Z)
            Dim Plstartpt As Point3d = New Point3d(PL_TopEndPt.X - 0.2, PL_TopEndPt.Y, PL_TopEndPt.Z)
            Dim Plendpt As Point3d = New Point3d(PL_InnerCircleCenter.X + 0.2, PL_InnerCircleCenter.Y, PL_InnerCircleCenter.Z)
            Dim ArrowPoint As Point3d = New Point3d((PL_TopEndPt.X + PL_InnerCircleCenter.X) / 2, PL_InnerCircleCenter.Y - 0.4, PL_InnerCircleCenter.Z)
            wd.SubEntityTraits.FillType = Autodesk.AutoCAD.GraphicsInterface.FillType.FillAlways
            wd.SubEntityTraits.Color = 2
            Dim PL1 As New Autodesk.AutoCAD.DatabaseServices.Polyline
            PL1.AddVertexAt(0, New Point2d(PL_TopStartPt.X, PL_TopStartPt.Y), 0, 0, 0)
            PL1.AddVertexAt(1, New Point2d(PL_TopEndPt.X, PL_TopEndPt.Y), 0, 0, 0)
            PL1.SetBulgeAt(0, 1)

            PL1.AddVertexAt(2, New Point2d(Plstartpt.X, Plstartpt.Y), 0, 0, 0)
            PL1.AddVertexAt(3, New Point2d(ArrowPoint.X, ArrowPoint.Y), 0, 0, 0)
            PL1.AddVertexAt(4, New Point2d(Plendpt.X, Plendpt.Y), 0, 0, 0)
            PL1.AddVertexAt(5, New Point2d(PL_InnerCircleCenter.X, PL_InnerCircleCenter.Y), 0, 0, 0)
            PL1.AddVertexAt(6, New Point2d(PL_OuterCircleCenter.X, PL_OuterCircleCenter.Y), 0, 0, 0)
            PL1.SetBulgeAt(5, -1)
            PL1.Closed = True
            wd.Geometry.Polyline(PL1, 0, 6)

            Dim PL_TopStartPt1 As Point3d = New Point3d(BottomCenter.X + CircleRadIus, BottomCenter.Y, BottomCenter.Z)
            Dim PL_TopEndPt1 As Point3d = New Point3d(BottomCenter.X - CircleRadIus, BottomCenter.Y, BottomCenter.Z)
            Dim PL_OuterCircleCenter1 As Point3d = New Point3d(BottomCenter.X + fontheight, BottomCenter.Y, BottomCenter.Z)
            Dim PL_InnerCircleCenter1 As Point3d = New Point3d(BottomCenter.X - fontheight, BottomCenter.Y, BottomCenter.Z)
            Dim Plstartpt1 As Point3d = New Point3d(PL_TopStartPt1.X + 0.2, PL_TopStartPt1.Y, PL_TopEndPt1.Z)
            Dim Plendpt1 As Point3d = New Point3d(PL_OuterCircleCenter1.X - 0.2, PL_OuterCircleCenter1.Y, PL_OuterCircleCenter1.Z)
            Dim ArrowPoint1 As Point3d = New Point3d((PL_TopStartPt1.X + PL_OuterCircleCenter1.X) / 2, PL_OuterCircleCenter1.Y + 0.4, PL_OuterCircleCenter1.Z)
            wd.SubEntityTraits.FillType = Autodesk.AutoCAD.GraphicsInterface.FillType.FillAlways
            wd.SubEntityTraits.Color = 2
            Dim PL As New Autodesk.AutoCAD.DatabaseServices.Polyline
            PL.AddVertexAt(0, New Point2d(PL_TopEndPt1.X, PL_TopEndPt1.Y), 0, 0, 0)
            PL.AddVertexAt(1, New Point2d(PL_TopStartPt1.X, PL_TopStartPt1.Y), 0, 0, 0)
            PL.SetBulgeAt(0, 1)

            PL.AddVertexAt(2, New Point2d(Plstartpt1.X, Plstartpt1.Y), 0, 0, 0)
            PL.AddVertexAt(3, New Point2d(ArrowPoint1.X, ArrowPoint1.Y), 0, 0, 0)
            PL.AddVertexAt(4, New Point2d(Plendpt1.X, Plendpt1.Y), 0, 0, 0)
            PL.AddVertexAt(5, New Point2d(PL_OuterCircleCenter1.X, PL_OuterCircleCenter1.Y), 0, 0, 0)
            PL.AddVertexAt(6, New Point2d(PL_InnerCircleCenter1.X, PL_InnerCircleCenter1.Y), 0, 0, 0)
            PL.SetBulgeAt(5, -1)
            PL.Closed = True
            wd.Geometry.Polyline(PL, 0, 6)

            wd.SubEntityTraits.Color = mPortListTable.ColorIndex
            Return Nothing
        End Function
        ''' <summary>
        ''' Keeps plCurves and edgeTypes index-aligned: each arc or line segment adds one curve and
        ''' its matching hatch edge type, and other segment kinds add nothing.
        ''' </summary>
        Sub GetEdgeInformation(ByVal pline As Polyline, ByRef plCurves As Curve2dCollection, ByRef edgeTypes As IntegerCollection)
            Dim numVerts As Integer = pline.NumberOfVertices

            ' Start the loop for retrieval of data on each pline segment.
            For i As Integer = 0 To numVerts - 1

                Dim extrudedArcSegment As CircularArc2d

                Dim linearSegment As LineSegment2d
                ' Retrieve the vertex at the start of the selected segment.
                Dim selType As SegmentType = pline.GetSegmentType(i)

                Select Case selType
                    ' Copy the extruded arc segments of pline to extrudedArcSegment.
                    Case SegmentType.Arc
                        extrudedArcSegment = pline.GetArcSegment2dAt(i)
                        ' Add the retrieved circular arc to plCurves.
                        plCurves.Add(extrudedArcSegment)
                        ' Specify edgeType as 2 for circular arc segments.
                        edgeTypes.Add(CInt(System.Enum.Parse(GetType(Autodesk.AutoCAD.DatabaseServices.HatchEdgeType), HatchEdgeType.CircularArc.ToString())))
                    Case SegmentType.Line
                        linearSegment = pline.GetLineSegment2dAt(i)
                        ' Add the retrieved line segment to plCurves.
                        plCurves.Add(linearSegment)
                        ' Specify edgeType as 1 for linear segments.
                        edgeTypes.Add(CInt(System.Enum.Parse(GetType(Autodesk.AutoCAD.DatabaseServices.HatchEdgeType), HatchEdgeType.Line.ToString())))
                    Case SegmentType.Coincident
                        ' Label error for coincident segment.
                    Case SegmentType.Point
                        ' Label error for point segment.
                    Case SegmentType.Empty
                        ' Label error for empty segment.
                End Select

            Next
        End Sub
        ''' <summary>
        ''' Draws the same two-circle marker with a diagonal band as the other overrules, centred
        ''' halfway down the column-0 cell and offset right of its first extent point by fontheight.
        ''' </summary>
        Private Function DrawCircle(ByVal wd As Autodesk.AutoCAD.GraphicsInterface.WorldDraw, ByVal mPortListTable As Autodesk.AutoCAD.DatabaseServices.Table, ByVal index As Integer)

            Dim oHkCell As Autodesk.AutoCAD.DatabaseServices.Cell = mPortListTable.Cells(index, 0)


            Dim fontheight As Double = CDbl(oHkCell.TextHeight / 2)
            Dim oExtPoints As Point3dCollection = oHkCell.GetExtents()
            wd.SubEntityTraits.Color = 1

            Dim CircleRadIus As Double
            Dim rectHeight As Double
            Dim CircleCenter As Point3d
            ' The drawing-unit value read here is the one UpdateSetting last copied from the
            ' current drawing's settings, so all four overrules size markers the same way.
            If ImpliedSelection.oDrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.kImperial Then
                fontheight = fontheight * 2
                CircleRadIus = fontheight + 0.01
                rectHeight = (oExtPoints(0).Y - oExtPoints(2).Y) / 2
                CircleCenter = New Point3d(oExtPoints(0).X + fontheight, oExtPoints(0).Y - rectHeight, 0.0)
            Else
                CircleRadIus = fontheight + 0.2
                rectHeight = (oExtPoints(0).Y - oExtPoints(2).Y) / 2
                CircleCenter = New Point3d(oExtPoints(0).X + fontheight, oExtPoints(0).Y - rectHeight, 0.0)

            End If
            wd.SubEntityTraits.FillType = Autodesk.AutoCAD.GraphicsInterface.FillType.FillAlways

            wd.Geometry.Circle(CircleCenter, CircleRadIus, mPortListTable.Normal)
            wd.SubEntityTraits.Color = 2
            wd.Geometry.Circle(CircleCenter, fontheight, mPortListTable.Normal)
            Dim myPoints As Point3dCollection = New Point3dCollection
            ' Band ends are taken on the outer circle at 60 and 240 degrees, measured clockwise
            ' from +Y by PolarPoint.
            Dim MyPoint1 As Point3d = PolarPoint(CircleCenter, 60 * Math.PI / 180, CircleRadIus)
            Dim MyPoint2 As Point3d = PolarPoint(CircleCenter, 240 * Math.PI / 180, CircleRadIus)
            Dim Mypoint3 As Point3d
            Dim Mypoint4 As Point3d
            Dim Mypoint5 As Point3d
            If ImpliedSelection.oDrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.kImperial Then

                Mypoint3 = New Point3d(MyPoint1.X, MyPoint1.Y - 0.007, 0.0)
                Mypoint4 = New Point3d(MyPoint2.X + 0.007, MyPoint2.Y - 0.007, 0.0)
                Mypoint5 = New Point3d(MyPoint1.X - 0.007, MyPoint1.Y, 0.0)
            Else
                Mypoint3 = New Point3d(MyPoint1.X, MyPoint1.Y - 0.1, 0.0)
                Mypoint4 = New Point3d(MyPoint2.X + 0.1, MyPoint2.Y - 0.1, 0.0)
                Mypoint5 = New Point3d(MyPoint1.X - 0.1, MyPoint1.Y, 0.0)

            End If
            myPoints.Add(Mypoint5)
            myPoints.Add(MyPoint2)
            myPoints.Add(Mypoint4)
            myPoints.Add(Mypoint3)
            wd.SubEntityTraits.Color = 1
            wd.Geometry.Polygon(myPoints)

            ' The table's colour index is restored before returning, so later geometry in the same
            ' WorldDraw is not drawn in the marker colours.
            wd.SubEntityTraits.Color = mPortListTable.ColorIndex
            Return Nothing
        End Function
        ''' <summary>
        ''' Polar point with the angle measured clockwise from +Y; for radius 2 and 60 degrees it
        ''' returns about (X + 1.73, Y + 1).
        ''' </summary>
        Private Function PolarPoint(ByVal center As Point3d, ByVal angle As Double, ByVal radius As Double) As Point3d
            Return New Point3d(center.X + (radius * Math.Sin(angle)), center.Y + (radius * Math.Cos(angle)), 0.0)
        End Function
        ''' <summary>
        ''' Chunking for xdata: a 1001 application-name group, then 1004 groups of at most 127 UTF-8
        ''' bytes; for 300 bytes the loop bound 2.35 rounds to 2, giving chunks of 127, 127 and 46.
        ''' </summary>
        Friend Shared Function GetBufferFromString(ByVal Str As String, ByVal AppName As String) As Autodesk.AutoCAD.DatabaseServices.ResultBuffer
            Dim oResultBuffer As New Autodesk.AutoCAD.DatabaseServices.ResultBuffer()
            oResultBuffer.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1001, AppName))
            Dim acEncoding As New System.Text.UTF8Encoding()
            Dim arrBytes(126) As Byte
            Dim ld_Lenght As Integer = 0
            Dim mBytes() As Byte
            mBytes = acEncoding.GetBytes(Str)
            For i As Integer = 0 To (mBytes.Length - 1) / 127
                If ld_Lenght < mBytes.Length - 127 Then
                    System.Array.Copy(mBytes, ld_Lenght, arrBytes, 0, 127)
                    oResultBuffer.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1004, arrBytes))
                    ld_Lenght = ld_Lenght + 127
                Else
                    If ld_Lenght < mBytes.Length Then
                        Dim SizeNeeded As Integer = mBytes.Length - ld_Lenght
                        ReDim arrBytes(SizeNeeded - 1)
                        System.Array.Copy(mBytes, ld_Lenght, arrBytes, 0, SizeNeeded)
                        oResultBuffer.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1004, arrBytes))

                        ld_Lenght = ld_Lenght + 127
                    End If
                End If
            Next
            Return oResultBuffer
        End Function
        ''' <summary>
        ''' Joins every 1004 chunk in order, skipping all other groups, and decodes the result; a
        ''' missing buffer returns an empty string at once.
        ''' </summary>
        Public Function GetStrFromBuffer(ByVal myResBuffer As Autodesk.AutoCAD.DatabaseServices.ResultBuffer) As String
            If myResBuffer Is Nothing Then Return String.Empty
            Dim AppendFlag, mStartIndex, mEndIndex As Integer
            AppendFlag = 1
            Dim rbArray As Autodesk.AutoCAD.DatabaseServices.ResultBufferEnumerator
            Dim mCodeBytes() As Byte
            Dim mBytes() As Byte
            Dim mStr As String = String.Empty
            rbArray = myResBuffer.GetEnumerator
            While (rbArray.MoveNext())
                Dim tv As Autodesk.AutoCAD.DatabaseServices.TypedValue
                tv = rbArray.Current
                Try
                    If tv.TypeCode = 1004 Then
                        mCodeBytes = CType(tv.Value, Byte())
                        If AppendFlag = 1 Then
                            mStartIndex = 0
                            AppendFlag = 2
                        Else
                            mStartIndex = mBytes.Length
                            AppendFlag = AppendFlag + 1
                        End If
                        mEndIndex = mStartIndex + mCodeBytes.Length - 1
                        ReDim Preserve mBytes(mEndIndex)
                        mCodeBytes.CopyTo(mBytes, mStartIndex)
                    End If
                Catch ex As Exception

                End Try
            End While
            If Not IsNothing(mBytes) Then
                mStr = ByteArrayToStr(mBytes)
            End If
            Return mStr
        End Function
        ''' <summary>
        ''' UTF-8 decoder, matching the encoding used by this class's GetBufferFromString.
        ''' </summary>
        Public Function ByteArrayToStr(ByVal dBytes() As Byte) As String
            Dim StrContent As String
            Dim utf As New System.Text.UTF8Encoding()
            StrContent = utf.GetString(dBytes)
            Return StrContent
        End Function
    End Class
End Class
