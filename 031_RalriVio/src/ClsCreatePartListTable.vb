Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Customization
Imports VestLocalization
Imports System.Text
Imports System.IO
Imports System.Xml.Serialization
Imports System.Math

Imports HyDrawCAD2024_Utility
Imports HyDrawCAD_PartsList
Imports ObvaRia
Imports RalriVio.ImpliedSelection
Imports RalriVio.ClsCreatePartListTable
Imports System.Runtime.InteropServices

''' <summary>
''' AutoCAD calls Initialize when the add-in loads and Terminate when it unloads, because the class
''' implements IExtensionApplication. Between those calls the class keeps the UpdatePartList
''' command, the per-document event wiring and the nested DrawPartList overrule, which draws the
''' markers on flagged rows.
''' </summary>
Public Class ClsCreatePartListTable : Implements IExtensionApplication

    ''' <summary>
    ''' Every FPartsList that this class creates gets this resource manager through
    ''' FPartsList.SetResourceManager first, so its prompts and labels come from the same
    ''' localization source.
    ''' </summary>
    Private oResManager As VestLocalization.ResManager = New ResManager
    ''' <summary>
    ''' Holds the document that was current at load, or the document most recently made current or
    ''' created. UpdateSetting reads its settings, and the per-document handlers attach to it.
    ''' </summary>
    Private acDocument As Document
    ''' <summary>
    ''' The single overrule instance. Initialize registers it for the Table class and Terminate
    ''' disposes it, so it lives exactly as long as the add-in is loaded.
    ''' </summary>
    Private myDrawPartList As DrawPartList
    Private Shared IsPartListUpdated As Boolean
    ''' <summary>
    ''' Registered application name for the xdata that marks a table as a parts list. The selection
    ''' filter and the overrule's xdata filter both use it, and UpdatePartList writes the table's
    ''' xdata back under the same name.
    ''' </summary>
    Public Const ConXdataAppName As String = "VESTHyDrawPartsList"

    Public Sub Initialize() Implements IExtensionApplication.Initialize
        If Application.DocumentManager.MdiActiveDocument IsNot Nothing Then
            acDocument = Application.DocumentManager.MdiActiveDocument
            acDocument.PushDbmod()
            acDocument.PopDbmod()
        End If

        ' The overrule is created before any handler is attached, so tables drawn right after load
        ' can already show their change and erase markers.
        myDrawPartList = New DrawPartList
        ' With this filter the overrule is applied only to entities whose xdata is registered
        ' under ConXdataAppName. Ordinary tables in the drawing draw as usual.
        myDrawPartList.SetXDataFilter(ConXdataAppName)
        ' The overrule is registered for the Table class only. The trailing False adds it without
        ' giving it priority over overrules already registered for that class.
        Overrule.AddOverrule(RXObject.GetClass(GetType(Table)), myDrawPartList, False)
        ' Overruling is a global switch for the session. Without it, AutoCAD never calls the
        ' WorldDraw of any overrule, including this one.
        Overrule.Overruling = True

        ' The document-collection events keep acDocument and the shared drawing unit in step with
        ' whichever drawing the user is working in.
        AddHandler Application.DocumentManager.DocumentBecameCurrent, AddressOf DocsManager_BecameCurrent
        AddHandler Application.DocumentManager.DocumentCreated, AddressOf DocsManager_Documentcreated
        AddHandler Application.DocumentManager.DocumentToBeDestroyed, AddressOf DocsManager_DocumentTobeDestroyed

        ' Per-document handlers are attached here only when a drawing was already open at load.
        ' Drawings opened later get them from the DocumentCreated and DocumentBecameCurrent
        ' handlers.
        If acDocument IsNot Nothing Then
            AddHandler acDocument.Editor.EnteringQuiescentState, AddressOf onEnteringQuiescentState
            AddHandler acDocument.CommandEnded, AddressOf CommandEndedHandler
        End If
    End Sub

    Public Sub Terminate() Implements IExtensionApplication.Terminate
        Overrule.RemoveOverrule(RXObject.GetClass(GetType(Table)), myDrawPartList)
        ' Setting Overruling to False turns off every overrule in the session, not only the one
        ' registered by this add-in.
        Overrule.Overruling = False
        myDrawPartList.Dispose()
    End Sub

    ''' <summary>
    ''' When a drawing becomes current, the handler re-reads its settings. This lets DrawCircle pick
    ''' inch or metric marker sizes that match that drawing's unit.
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
    ''' For a newly created drawing, the handler does the same setup as for activation: it re-points
    ''' acDocument, reloads the unit and attaches the command-ended and quiescent-state handlers.
    ''' </summary>
    Private Sub DocsManager_Documentcreated(ByVal sender As Object, ByVal e As DocumentCollectionEventArgs)
        If e.Document Is Nothing Then Exit Sub
        acDocument = e.Document
        UpdateSetting()
        AddHandler acDocument.CommandEnded, AddressOf CommandEndedHandler
        AddHandler acDocument.Editor.EnteringQuiescentState, AddressOf onEnteringQuiescentState
    End Sub

    ''' <summary>
    ''' Detaches the handlers when a drawing is about to close.
    ''' </summary>
    Private Sub DocsManager_DocumentTobeDestroyed(ByVal sender As Object, ByVal e As DocumentCollectionEventArgs)
        Try
            ' A NullReferenceException here, for example when e.Document is Nothing, is swallowed,
            ' so closing a drawing does not raise an error from this handler.
            RemoveHandler e.Document.CommandEnded, AddressOf CommandEndedHandler
            RemoveHandler e.Document.Editor.EnteringQuiescentState, AddressOf onEnteringQuiescentState
        Catch ex As NullReferenceException

        End Try
    End Sub

    ''' <summary>
    ''' Loads the customization file named by the MENUNAME system variable, then looks up the
    ''' UpdatePartList macro group and builds a menu macro that runs the UpdatePartList command. It
    ''' then removes that macro and any item named "Update PartList" from the table context menu.
    ''' </summary>
    Public Sub RegisterContextMenu()
        MsgBox("RegisterContextMenu", MsgBoxStyle.OkOnly)
        ' MENUNAME holds the main customization file's path without an extension, so ".cuix" is
        ' appended to open the file itself.
        Dim menuFile As String = Application.GetSystemVariable("MENUNAME") + ".cuix"
        Dim custSection As New CustomizationSection(menuFile)

        Dim mGroup = custSection.MenuGroup

        Dim myMacroGroup As MacroGroup
        Dim macroGroupName As String = "UpdatePartList"
        ' The macro group is looked up by name. Contains is checked before FindMacroGroup is
        ' called.
        If custSection.MenuGroup.MacroGroups.Contains(macroGroupName) Then
            myMacroGroup = custSection.MenuGroup.FindMacroGroup(macroGroupName)
        End If

        ' The macro string "UpdatePartList " ends with a space, which acts as Enter in a menu
        ' macro and so runs the command.
        Dim MnMacro As MenuMacro = myMacroGroup.CreateMenuMacro("Update PartList", "UpdatePartList ", "", _
            "Update the part list table", MacroType.Document, "tableexp.bmp", _
            "RCDATA_PartsList_16", "RCDATA_PartsList_32")
        ' Removing the new macro from the group can raise an AutoCAD runtime exception. That
        ' exception is ignored so the context-menu search below still runs.
        Try
            myMacroGroup.MenuMacros.Remove(MnMacro)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception

        End Try

        Dim mTablePopMenu As PopMenu = Nothing

        ' OBJECT_ACAD_TABLE is the alias of the context menu that AutoCAD shows when a table is
        ' selected. The first pop menu carrying that alias is used.
        For Each mPopMenu As PopMenu In mGroup.PopMenus
            If mPopMenu.Aliases.Contains("OBJECT_ACAD_TABLE") Then
                mTablePopMenu = mPopMenu
                Exit For
            End If

        Next
        ' Records whether an item named "Update PartList" was found in the table context menu.
        Dim bPopMenuExists As Boolean
        bPopMenuExists = False
        For Each oPopMenuItem As PopMenuItem In mTablePopMenu.PopMenuItems

            If oPopMenuItem.Name = "Update PartList" Then
                bPopMenuExists = True
                mTablePopMenu.PopMenuItems.Remove(oPopMenuItem)

            End If
            ' This message box appears once for every item examined in the loop, not only for
            ' items that were removed.
            MsgBox("Deleted")
            If bPopMenuExists Then Exit For
        Next
    End Sub

    ''' <summary>
    ''' Copies the drawing unit from the document's utility settings into the shared
    ''' ImpliedSelection.oDrawingUnit. DrawCircle and DrawIcon compare that value with
    ''' Settings.EnumUnitType.Inches to choose offsets. Because the value is shared, it always
    ''' reflects the document read last.
    ''' </summary>
    Public Sub UpdateSetting()
        Dim m_UtilitySettings As Settings = CUtility.ReadData(acDocument)
        ImpliedSelection.oDrawingUnit = m_UtilitySettings.DrawingUnit
        m_UtilitySettings = Nothing
    End Sub

    ''' <summary>
    ''' After one of the option commands finishes, the settings are re-read, so a change to the
    ''' drawing unit affects the markers on the next redraw.
    ''' </summary>
    Private Sub CommandEndedHandler(ByVal sender As Object, ByVal e As CommandEventArgs)
        ' The test is a case-insensitive substring search of the command name within the
        ' pipe-separated OptionCommands string.
        If OptionCommands.Contains(e.GlobalCommandName.ToUpper) Then
            UpdateSetting()
        End If
    End Sub

    ''' <summary>
    ''' Pipe-separated names of the commands that can change the settings UpdateSetting reads. Only
    ''' the Contains test above consults it.
    ''' </summary>
    Const OptionCommands As String = "HYDRAWOPTIONS|CONFIGCON|INTERNETSETTINGS"
    ''' <summary>
    ''' When the editor goes idle, this handler copies the pickfirst set into the shared
    ''' ImpliedSelectedObjIDs. UpdatePartList can then work on tables the user selected before
    ''' starting the command, instead of prompting.
    ''' </summary>
    Private Sub onEnteringQuiescentState(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            ' SelectImplied returns the current pickfirst set. When nothing is selected the status
            ' is not OK, and the previously stored IDs are left as they are.
            Dim selRes As PromptSelectionResult = ed.SelectImplied()
            If selRes.Status = PromptStatus.OK Then
                Dim selSet As SelectionSet = selRes.Value
                ' Only the first selected object's SelectionMethod is checked. A non-zero value
                ' lets the whole set be stored. Any exception, such as the one raised when there
                ' is no active document, is swallowed by the empty Catch.
                Dim selMethod As Integer = selSet(0).SelectionMethod
                If selMethod <> 0 Then
                    ' Since selection is happened, get the implied selected entities
                    ImpliedSelectedObjIDs = selSet.GetObjectIds()
                End If
            End If
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' Deserializes the list settings XML named by CUtility.ListsSettingsFile and returns the
    ''' PartsList format whose Name matches that entry's DefaultFormat. It returns Nothing when
    ''' deserialization fails, when the entry has no formats or when no name matches.
    ''' </summary>
    Public Function ReadPartListFormat() As Formats
        Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(ListSettings))
        Dim ListsFilename As String
        Dim oUtility As New CUtility
        ListsFilename = oUtility.ListsSettingsFile
        oUtility = Nothing
        Dim reader As New StreamReader(ListsFilename)
        Dim listSetting As ListSettings
        Try
            listSetting = DirectCast(serializer.Deserialize(reader), ListSettings)
        Catch ex As Exception
            Return Nothing
        Finally
            reader.Close()
        End Try
        ' When the PartsList entry has no Format array, there is nothing to choose from, so
        ' Nothing is returned.
        If listSetting.Lists.Formats("PartsList").Format Is Nothing Then
            Return Nothing
        Else
            Dim oDefaultFormat As String = listSetting.Lists.Formats("PartsList").DefaultFormat
            Dim aFormat() As Formats = listSetting.Lists.Formats("PartsList").Format
            For k As Integer = 0 To aFormat.Length - 1
                ' Both names are trimmed before the comparison, which stays case-sensitive. For
                ' example, " Standard " matches "Standard", but "standard" does not. If two
                ' formats share the name, the first one wins.
                If aFormat(k).Name.Trim = oDefaultFormat.Trim Then
                    Return aFormat(k)
                End If
            Next
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Prompts until the user makes a selection or cancels. On success, it stores the selected IDs
    ''' in the shared ImpliedSelectedObjIDs, which UpdatePartList iterates next.
    ''' </summary>
    Private Sub SelectPartlistTable(ByVal acdoc As Document)
        Dim IsEscape As Boolean = False
        Dim ItemsAdded As Boolean = False

        Dim ResManager As New ResManager
        ' The loop ends only on OK, which sets ItemsAdded, or on Cancel, which sets IsEscape. Any
        ' other status, such as an empty pick, shows the prompt again.
        Do While Not ItemsAdded And Not IsEscape
            ' A one-entry filter on the xdata application name, so that only entities carrying
            ' ConXdataAppName xdata would match.
            Dim SelFilterTypes(0) As TypedValue
            ' Only select the table
            SelFilterTypes.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, ConXdataAppName), 0)

            Dim sFilter As New SelectionFilter(SelFilterTypes)
            Dim PromptSelectionOpts As New PromptEntityOptions(vbCrLf & ResManager.GetString("SelectPartlistTable"))

            PromptSelectionOpts.SetRejectMessage(ResManager.GetString("InvalidSelection"))
            PromptSelectionOpts.AddAllowedClass(GetType(Table), True)

            ' On OK, the selected IDs are stored and the loop exits. On Cancel, IsEscape stops the
            ' loop and ImpliedSelectedObjIDs keeps its previous value.
            Dim PromptSelOpts As New PromptSelectionOptions
            PromptSelOpts.MessageForAdding = PromptSelectionOpts.Message
            Dim Ss As PromptSelectionResult = acdoc.Editor.GetSelection(PromptSelOpts, sFilter)
            Dim Trans As Transaction = acdoc.Database.TransactionManager.StartTransaction
            Using Trans
                Try
                    If Ss.Status = PromptStatus.OK Then
                        ImpliedSelectedObjIDs = Ss.Value.GetObjectIds()
                        ItemsAdded = True
                    ElseIf Ss.Status = PromptStatus.Cancel Then
                        IsEscape = True
                    End If
                    Trans.Commit()
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    Trans.Abort()
                End Try
            End Using
        Loop
        ResManager = Nothing
    End Sub

    ''' <summary>
    ''' Refreshes every selected parts-list table against current drawing data. It walks each
    ''' table's rows from the bottom up. Rows flagged IsChanged get their cells rewritten or
    ''' regrouped, and rows flagged IsErased get their accessories rebuilt or are regrouped. The
    ''' flags are cleared and the table's xdata is rewritten, all inside one transaction.
    ''' </summary>
    <CommandMethod("UpdatePartList")>
    Public Sub UpdatePartList()
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim oPartListFormat As Formats = ReadPartListFormat()
        Dim ItemQuantity As Integer
        ' Custom-data keys: ColumnName is stored on columns, IsChanged and IsErased on rows, and
        ' CellColor on cells. The overrule's WorldDraw reads the same row keys to decide where to
        ' draw markers.
        Const ConColumnName As String = "ColumnName"
        Const ConIsChanged As String = "IsChanged"
        Const ConIsErased As String = "IsErased"
        Const ConCellColor As String = "CellColor"
        Const ConItemQty As String = "QTY"

        ' The document stays locked for the whole update. It is released at End Using, after the
        ' transaction has been committed or aborted and disposed.
        Using acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
            Try
                ' When nothing was picked before the command, SelectPartlistTable prompts and
                ' fills ImpliedSelectedObjIDs, which the loop below then walks.
                If ImpliedSelectedObjIDs Is Nothing OrElse ImpliedSelectedObjIDs.Length = 0 Then SelectPartlistTable(acDoc)
                For Each aId As ObjectId In ImpliedSelectedObjIDs
                    ' Each entity is opened for write because rows, cell values and xdata all
                    ' change. TryCast returns Nothing for non-entities, and the TypeOf test then
                    ' skips them along with non-table entities.
                    Dim acEnt As Autodesk.AutoCAD.DatabaseServices.Entity = TryCast(acTrans.GetObject(aId, OpenMode.ForWrite), Entity)
                    If TypeOf acEnt Is Table Then
                        Dim mPartListTable As Table = CType(acEnt, Table)
                        Dim xrecBuffer As ResultBuffer = mPartListTable.GetXDataForApplication(ConXdataAppName)
                        ' A selected table without this application's xdata ends the whole command
                        ' here. The Finally block then disposes the transaction without a commit,
                        ' so nothing from this run is saved.
                        If xrecBuffer Is Nothing Then
                            ImpliedSelectedObjIDs = Nothing
                            Exit Sub
                        End If
                        Try
                            ' These flags are shared by all rows of the current table.
                            ' SystemAccessoriesUpdated ensures system accessory rows are rebuilt
                            ' at most once per table. CompAccessoriesUpdated is passed ByRef to
                            ' helpers that report row deletions through it.
                            Dim CompAccessoriesUpdated As Boolean = False
                            Dim SystemAccessoriesUpdated As Boolean = False

                            ' Rows are walked from the last to the first because the helpers
                            ' insert and delete rows at or below nRow. Working upward keeps the
                            ' indices of the rows not yet visited unchanged.
                            For nRow As Integer = mPartListTable.Rows.Count - 1 To 0 Step -1
                                Dim HasHandleUpdated As Boolean = False
                                Try
                                    ' GetCustomData throws an AutoCAD runtime exception when a row
                                    ' has no IsChanged data, as with title and header rows. The
                                    ' catch turns that into "not changed" instead of aborting the
                                    ' row.
                                    Dim rowIsChanged As Boolean = True
                                    Dim strIsChanged As String
                                    Try
                                        strIsChanged = CStr(CType(mPartListTable.Rows(nRow), CellRange).GetCustomData(ConIsChanged))
                                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                                        rowIsChanged = False
                                    End Try
                                    If rowIsChanged Then
                                        ' Only the text TRUE, in any case, counts as changed. Any
                                        ' other stored value leaves the row as it is.
                                        If CType(mPartListTable.Rows(nRow), CellRange).GetCustomData(ConIsChanged).ToString.ToUpper = "TRUE" Then
                                            ItemQuantity = 0
                                            For nQtyCol As Integer = 0 To mPartListTable.Columns.Count - 1
                                                Try
                                                    Dim qtyColName As String = CStr(CType(mPartListTable.Columns(nQtyCol), CellRange).GetCustomData(ConColumnName))
                                                    If qtyColName.ToUpper = "QTY" Or qtyColName.ToUpper = "QUANTITY" Then ItemQuantity = CInt(mPartListTable.Cells(nRow, nQtyCol).Value)
                                                Catch
                                                End Try
                                            Next
                                            For nColIndex As Integer = 0 To mPartListTable.Columns.Count - 1
                                                Dim HasCustomData As Boolean = True
                                                Dim colName As String
                                                Try
                                                    ' Columns without ColumnName custom data throw here,
                                                    ' and HasCustomData is set to False so those columns
                                                    ' are skipped.
                                                    colName = CStr(CType(mPartListTable.Columns(nColIndex), CellRange).GetCustomData(ConColumnName))
                                                Catch
                                                    HasCustomData = False
                                                End Try
                                                If HasCustomData Then
                                                    ' The quantity is read from the QTY or QUANTITY
                                                    ' column's displayed text. It scales DATATYPE 3
                                                    ' values and decides below whether the row is
                                                    ' regrouped or written directly.
                                                    If colName.ToUpper = "QTY" Or colName.ToUpper = "QUANTITY" Then
                                                        ItemQuantity = CInt(mPartListTable.Cells(nRow, nColIndex).Value)
                                                    End If
                                                    Dim oMultilineText As String = String.Empty
                                                    Try
                                                        ' The fresh value comes from the cell's own custom
                                                        ' data, stored under the upper-cased column name.
                                                        ' When that key is missing, GetCustomData throws and
                                                        ' the catch at the end skips the cell.
                                                        oMultilineText = CStr(CType(mPartListTable.Cells(nRow, nColIndex), CellRange).GetCustomData(colName.ToUpper))
                                                        ' When the format does not show units in the header,
                                                        ' the unit suffix is carried over from the current
                                                        ' cell text. For example, text "250 (mm)" with data
                                                        ' "300" becomes "300 (mm)", because everything from
                                                        ' the last "(" onward is kept.
                                                        If oPartListFormat IsNot Nothing AndAlso Not oPartListFormat.HeaderUnit Then
                                                            If mPartListTable.Cells(nRow, nColIndex).Value.ToString.Contains("(") = True Then
                                                                oMultilineText = oMultilineText & " " & mPartListTable.Cells(nRow, nColIndex).Value.ToString.Remove(0, mPartListTable.Cells(nRow, nColIndex).Value.ToString.LastIndexOf("("))
                                                            End If
                                                        End If
                                                        ' DATATYPE 3 cells hold a per-item figure that is
                                                        ' multiplied by the row quantity. For example, data
                                                        ' "2.5" with a quantity of 4 becomes 10. Blank data
                                                        ' is left blank.
                                                        If CType(mPartListTable.Cells(nRow, nColIndex), CellRange).GetCustomData("DATATYPE") = 3 Then
                                                            If oMultilineText.Trim <> "" Then oMultilineText = CDbl(oMultilineText) * ItemQuantity
                                                        End If

                                                        ' A cell is rewritten only when the new text differs
                                                        ' from the displayed text, ignoring case.
                                                        ' Upper-casing from the format is applied after this
                                                        ' comparison.
                                                        If mPartListTable.Cells(nRow, nColIndex).Value.ToString.ToUpper <> oMultilineText.ToUpper Then
                                                            If oPartListFormat IsNot Nothing Then
                                                                If oPartListFormat.UpperCase = True Then
                                                                    oMultilineText = oMultilineText.ToUpper
                                                                End If
                                                            End If
                                                            Dim CellColor As Integer
                                                            ' When a cell has no CellColor data, CellColor stays
                                                            ' 0. As an ACI index, 0 means ByBlock.
                                                            Try
                                                                CellColor = CInt(CType(mPartListTable.Cells(nRow, nColIndex), CellRange).GetCustomData(ConCellColor))
                                                            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                                                            End Try

                                                            Dim GroupedItems As Integer
                                                            ' For rows with a quantity above 1, CheckForGrouping
                                                            ' rebuilds the row from current data, splitting or
                                                            ' merging items. Afterwards nRow points at the first
                                                            ' rebuilt row, and the remaining columns are
                                                            ' processed against it.
                                                            If ItemQuantity > 1 Then
                                                                GroupedItems = CheckForGrouping(acDoc, mPartListTable, nRow, oPartListFormat, CompAccessoriesUpdated)
                                                            Else
                                                                ' A single item, or a quantity of 0, is written
                                                                ' directly into the cell without regrouping.
                                                                mPartListTable.Cells(nRow, nColIndex).Value = oMultilineText
                                                            End If
                                                            ' The content colour is applied whether the row was
                                                            ' regrouped or written directly.
                                                            CType(mPartListTable.Cells(nRow, nColIndex), CellRange).ContentColor = Color.FromColorIndex(ColorMethod.ByAci, CShort(CellColor))

                                                            'Update the alignment of the current column...
                                                            CType(mPartListTable.Columns(nColIndex), CellRange).Alignment = GetAlignment(oPartListFormat, colName)


                                                        End If

                                                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                                                        'Error in the value, this entity does not contain this field
                                                    End Try
                                                End If
                                            Next
                                            ' Clearing IsChanged removes the row's marker on the
                                            ' next redraw.
                                            CType(mPartListTable.Rows(nRow), CellRange).SetCustomData(ConIsChanged, "False")
                                            ' HasHandleUpdated keeps the erased-row handling below
                                            ' from running on a row that was just refreshed.
                                            HasHandleUpdated = True
                                        End If
                                    End If
                                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                                    'Error in the ConIsChanged data
                                End Try
                                Try
                                    If Not HasHandleUpdated Then
                                        ' Rows flagged IsErased are handled only when the row was
                                        ' not refreshed above. This path rebuilds accessories or
                                        ' regroups instead of rewriting cells.
                                        If CType(mPartListTable.Rows(nRow), CellRange).GetCustomData(ConIsErased) IsNot Nothing Then
                                            If (CType(mPartListTable.Rows(nRow), CellRange).GetCustomData(ConIsErased)).ToString.ToUpper = "TRUE" Then
                                                ' The Exit For at the end of this loop's body means
                                                ' the body runs only once, for column 0. It acts as
                                                ' a single pass per erased row rather than a
                                                ' per-column loop.
                                                For nColIndex As Integer = 0 To mPartListTable.Columns.Count - 1
                                                    Dim colCellColor As Integer = 0
                                                    Try
                                                        colCellColor = CInt(CType(mPartListTable.Cells(nRow, nColIndex), CellRange).GetCustomData(ConCellColor))
                                                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                                                    End Try

                                                    ' The row's Handle data classifies it. SYSACCESSORY
                                                    ' must be tested before ACCESSORY, because
                                                    ' "SYSACCESSORY" also contains "ACCESSORY" and would
                                                    ' otherwise take the component-accessory branch.
                                                    If CType(mPartListTable.Rows(nRow), CellRange).GetCustomData("Handle").ToString.ToUpper.Contains("SYSACCESSORY") Then
                                                        ' All system accessory rows of the table are rebuilt
                                                        ' in one call, so later erased system rows of the
                                                        ' same table are not rebuilt again.
                                                        If Not SystemAccessoriesUpdated Then
                                                            UpdateSystemAccessoriesForErased(mPartListTable, oPartListFormat)
                                                            SystemAccessoriesUpdated = True
                                                            ' The system rebuild deletes and re-adds rows, so
                                                            ' CompAccessoriesUpdated is set as well. That keeps
                                                            ' the IsErased reset below from touching whatever
                                                            ' row now sits at nRow.
                                                            CompAccessoriesUpdated = True
                                                        End If
                                                    ElseIf CType(mPartListTable.Rows(nRow), CellRange).GetCustomData("Handle").ToString.ToUpper.Contains("ACCESSORY") Then
                                                        ' Component accessory rows that belong to the
                                                        ' objects listed in this row's Handle are deleted
                                                        ' and rebuilt. The helper sets
                                                        ' CompAccessoriesUpdated when it deletes any row.
                                                        UpdateCompAccessoriesForErased(mPartListTable, oPartListFormat, acDoc, nRow, CompAccessoriesUpdated)

                                                    Else
                                                        ' A plain component row is regrouped.
                                                        ' CheckForGrouping deletes the row and reports this
                                                        ' through CompAccessoriesUpdated when none of its
                                                        ' objects still exist.
                                                        Dim GroupedItems As Integer = CheckForGrouping(acDoc, mPartListTable, nRow, oPartListFormat, CompAccessoriesUpdated)
                                                    End If
                                                    ' The column alignment is refreshed from the format
                                                    ' for the first column, since the loop body runs
                                                    ' only once.
                                                    Dim HasColName As Boolean = True
                                                    Dim colName As String
                                                    Try
                                                        colName = CStr(CType(mPartListTable.Columns(nColIndex), CellRange).GetCustomData(ConColumnName))
                                                    Catch
                                                        HasColName = False
                                                    End Try
                                                    If HasColName Then mPartListTable.Columns(nColIndex).Alignment = GetAlignment(oPartListFormat, colName)

                                                    Exit For
                                                Next
                                                ' IsErased is cleared only when no helper reported
                                                ' deleted rows. After a deletion, nRow may refer to
                                                ' a different row or lie past the end of the table.
                                                If Not CompAccessoriesUpdated Then
                                                    Try
                                                        CType(mPartListTable.Rows(nRow), CellRange).SetCustomData(ConIsErased, "False")
                                                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                                                    End Try

                                                End If
                                            End If
                                        End If
                                    End If

                                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                                End Try
                            Next

                            ' The table's xdata for this application is replaced by the app name
                            ' plus one ExtendedDataReal entry. The table stays matched by the
                            ' overrule's xdata filter and by the selection filter.
                            Dim xRecDT As New ResultBuffer
                            xRecDT.Add(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), ConXdataAppName))
                            xRecDT.Add(New TypedValue(CInt(DxfCode.ExtendedDataReal), True))
                            mPartListTable.XData = xRecDT

                        Catch ex As System.Exception

                        End Try
                    End If
                Next
                ' All selected tables are committed together. An exception that escapes the
                ' per-table catch aborts the changes to every table.
                acTrans.Commit()
            Catch
                acTrans.Abort()
            Finally
                acTrans.Dispose()
            End Try
        End Using
        ' Clearing the shared IDs makes the next run use a fresh pickfirst set or prompt again,
        ' instead of reusing this run's tables.
        ImpliedSelectedObjIDs = Nothing
    End Sub

    ''' <summary>
    ''' Looks up the column's ColAlignment in the format by InternalName, ignoring case, and maps it
    ''' to a middle-row alignment; with no format, MiddleLeft.
    ''' </summary>
    Private Function GetAlignment(ByVal Format As Formats, ByVal ColName As String) As CellAlignment
        Dim Alignment As String = String.Empty
        If Format Is Nothing Then Return CellAlignment.MiddleLeft
        For j As Integer = 0 To Format.Columns.Length - 1
            If Format.Columns(j).InternalName.ToUpper = ColName.ToUpper Then
                Alignment = Format.Columns(j).ColAlignment
                Exit For
            End If
        Next
        ' The alignment text is matched case-sensitively. "Center" gives MiddleCenter, but
        ' "center", an unknown text or a column missing from the format all fall to MiddleLeft.
        Select Case Alignment
            Case "Left"
                Return CellAlignment.MiddleLeft
            Case "Center"
                Return CellAlignment.MiddleCenter
            Case "Right"
                Return CellAlignment.MiddleRight
            Case Else
                Return CellAlignment.MiddleLeft
        End Select
    End Function

    ''' <summary>
    ''' Rebuilds every system accessory row of the table. It deletes all rows whose Handle contains
    ''' SYSACCESSORY, then appends the rows FPartsList produces for the system accessory list at the
    ''' bottom of the table.
    ''' </summary>
    Private Sub UpdateSystemAccessoriesForErased(ByRef mPartListTable As Table, ByVal oFormat As Formats)
        Dim dt As New DataTable
        FPartsList.SetResourceManager(oResManager)
        ' Passing Nothing instead of an ObjectIdCollection means the list is not restricted to a
        ' set of objects.
        Dim oPartsList As New FPartsList(Nothing)
        ' The three flags follow the order used in CheckForGrouping: component, accessory, system
        ' accessory. Only the system accessory list is requested here.
        dt = oPartsList.CreatePartsListForSelectedItems(False, False, True)
        oPartsList = Nothing

        Const cellColor As String = "CellColor"
        Try
            ' Rows are deleted from the bottom up so the indices of rows still to be checked stay
            ' valid. Rows without Handle data throw, and the inner catch skips them.
            For nRow As Integer = mPartListTable.Rows.Count - 1 To 0 Step -1
                Try
                    If CType(mPartListTable.Rows(nRow), CellRange).GetCustomData("Handle").ToString.ToUpper.Contains("SYSACCESSORY") Then
                        mPartListTable.DeleteRows(nRow, 1)
                    End If
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                End Try
            Next

            ' Insertion starts at Rows.Count, so the new rows are appended after the current last
            ' row. Each new row is 0.25 drawing units high.
            Dim nRowNo As Integer = mPartListTable.Rows.Count
            For Each mRow As DataRow In dt.Rows
                mPartListTable.InsertRows(nRowNo, 0.25, 1)
                ' The loop stops at Count - 2, so the DataTable's last column is never copied into
                ' the table.
                For ncol As Integer = 0 To dt.Columns.Count - 2
                    If dt.Columns(ncol).ColumnName.ToUpper <> "Name".ToUpper Then

                        ' A DataTable column is matched to a table column by its ColumnName custom
                        ' data. Columns the table does not show return -1 and are skipped.
                        Dim nColIndex As Integer = GetpartListColIndex(dt.Columns(ncol).ColumnName, mPartListTable)
                        If nColIndex <> -1 Then
                            ' Empty values leave the cell blank and keep its default alignment.
                            If mRow.Item(ncol).ToString <> "" Then
                                If oFormat.UpperCase = True Then
                                    mPartListTable.Cells(nRowNo, nColIndex).Value = mRow.Item(ncol).ToString.ToUpper
                                Else
                                    mPartListTable.Cells(nRowNo, nColIndex).Value = mRow.Item(ncol)
                                End If
                                mPartListTable.Cells(nRowNo, nColIndex).Alignment = GetAlignment(oFormat, dt.Columns(ncol).ColumnName)
                            End If
                        End If
                    Else
                        ' The DataTable's Name column is not shown. Its upper-cased value becomes
                        ' the row's Handle data, and IsChanged is set to False so the new row
                        ' carries no marker.
                        CType(mPartListTable.Rows(nRowNo), CellRange).SetCustomData("Handle", mRow.Item(ncol).ToString.ToUpper)
                        CType(mPartListTable.Rows(nRowNo), CellRange).SetCustomData("IsChanged", "False")

                    End If
                Next
                nRowNo = nRowNo + 1
            Next
        Catch ex As Autodesk.AutoCAD.Runtime.Exception

        End Try
    End Sub

    ''' <summary>
    ''' For an erased component accessory row, this deletes every accessory row tied to the row's
    ''' still-existing objects, then inserts fresh accessory rows for them at oRowNo. IsErasedRow
    ''' reports to the caller whether any row was deleted.
    ''' </summary>
    Private Sub UpdateCompAccessoriesForErased(ByRef mPartListTable As Table, ByVal oFormat As Formats, ByVal acdoc As Document, ByVal oRowNo As Integer, ByRef IsErasedRow As Boolean)
        Dim mRow As Row = mPartListTable.Rows(oRowNo)
        ' The Handle data holds ";"-separated entries in the form KEY<number>_<type>. For example,
        ' "KEY1234_ACCESSORY;KEY1240_ACCESSORY" yields the entries "KEY1234_ACCESSORY" and
        ' "KEY1240_ACCESSORY".
        Dim oHandles As String() = CType(mRow, CellRange).GetCustomData("Handle").ToString.Split(";"c)
        Dim oSubSetObjectIds As ObjectIdCollection = New ObjectIdCollection
        Dim dt As New DataTable
        IsErasedRow = False
        For i As Integer = 0 To oHandles.Length - 1
            Dim oSplits As String() = oHandles(i).Split("_"c)
            ' Only the part before "_" is used, upper-cased and with "KEY" removed. From
            ' "KEY1234_ACCESSORY" this gives "1234", which CLng converts into the handle value.
            Dim strHandle As String = oSplits(0).ToUpper.Replace("KEY", "")
            Dim ObjectId As Autodesk.AutoCAD.DatabaseServices.ObjectId
            ' If the conversion or the lookup throws, the exception is caught and the entry is
            ' skipped when ObjectId is null.
            Try
                ObjectId = acdoc.Database.GetObjectId(0, New Handle(CLng(strHandle)), Nothing)
            Catch ex As System.Exception
            End Try

            ' Each live object is processed once. A handle repeated in the Handle data does not
            ' trigger a second deletion pass.
            If Not ObjectId.IsNull Then
                If Not oSubSetObjectIds.Contains(ObjectId) Then
                    oSubSetObjectIds.Add(ObjectId)
                    For nPRow As Integer = mPartListTable.Rows.Count - 1 To 0 Step -1
                        Try
                            ' A row is deleted when its Handle data contains both ACCESSORY and
                            ' this handle as a whole KEY<number>_ entry, so "1234" does not match
                            ' an entry such as "KEY12345".
                            If CType(mPartListTable.Rows(nPRow), CellRange).GetCustomData("Handle").ToString.ToUpper.Contains("ACCESSORY") And _
                        CType(mPartListTable.Rows(nPRow), CellRange).GetCustomData("Handle").ToString.ToUpper.Contains("KEY" & strHandle & "_") Then
                                mPartListTable.DeleteRows(nPRow, 1)
                                IsErasedRow = True
                            End If
                        Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        End Try
                    Next
                End If
            End If
        Next
        ' When none of the row's objects still exist, the flagged row itself is deleted and no
        ' replacement rows are built, because the ID set is empty.
        If oSubSetObjectIds.Count = 0 Then
            mPartListTable.DeleteRows(oRowNo, 1)
            IsErasedRow = True
        End If
        ' The accessory list, the second flag, is built only for the objects that still exist.
        FPartsList.SetResourceManager(oResManager)
        Dim oPartsList As New FPartsList(oSubSetObjectIds)
        dt = oPartsList.CreatePartsListForSelectedItems(False, True, False)
        oPartsList = Nothing
        Try
            For Each mRow1 As DataRow In dt.Rows
                ' Each result row is inserted at oRowNo and oRowNo then advances. The new rows
                ' therefore keep the order of the DataTable.
                mPartListTable.InsertRows(oRowNo, 0.25, 1)
                For ncol As Integer = 0 To dt.Columns.Count - 2
                    If dt.Columns(ncol).ColumnName.ToUpper <> "Name".ToUpper Then

                        Dim nColIndex As Integer = GetpartListColIndex(dt.Columns(ncol).ColumnName, mPartListTable)
                        If nColIndex <> -1 Then
                            If mRow1.Item(ncol).ToString <> "" Then
                                If oFormat.UpperCase = True Then
                                    mPartListTable.Cells(oRowNo, nColIndex).Value = mRow1.Item(ncol).ToString.ToUpper
                                Else
                                    mPartListTable.Cells(oRowNo, nColIndex).Value = mRow1.Item(ncol)
                                End If
                                mPartListTable.Cells(oRowNo, nColIndex).Alignment = GetAlignment(oFormat, dt.Columns(ncol).ColumnName)
                            End If
                        End If
                    Else
                        ' The Name column becomes the row's Handle data, and IsChanged is set to
                        ' False so the rebuilt rows draw without a marker.
                        CType(mPartListTable.Rows(oRowNo), CellRange).SetCustomData("Handle", mRow1.Item(ncol).ToString.ToUpper)
                        CType(mPartListTable.Rows(oRowNo), CellRange).SetCustomData("IsChanged", "False")
                    End If

                Next
                oRowNo = oRowNo + 1
            Next

        Catch ex As Autodesk.AutoCAD.Runtime.Exception

        End Try
    End Sub

    ''' <summary>
    ''' Replaces one table row with the rows FPartsList produces for the objects in that row's
    ''' Handle data. Identical items merge and differing ones split. It returns how many rows were
    ''' inserted, or 0 when the row was deleted because none of its objects still exist.
    ''' </summary>
    Private Function CheckForGrouping(ByVal acdoc As Document, ByRef mPartListTable As Table, _
                                      ByVal oRowNo As Integer, ByVal oFormat As Formats, _
                                      ByRef IsErasedRow As Boolean) As Integer
        Dim mRow As Row = mPartListTable.Rows(oRowNo)
        ' The Handle data holds ";"-separated KEY<number>_<type> entries. Each entry contributes
        ' at most one live object to oSubSetObjectIds.
        Dim oHandles As String() = CType(mRow, CellRange).GetCustomData("Handle").ToString.Split(";"c)
        Dim dt As New DataTable
        Dim oSubSetObjectIds As ObjectIdCollection = New ObjectIdCollection

        Dim Type As String = String.Empty
        For i As Integer = 0 To oHandles.Length - 1
            Dim oSplits As String() = oHandles(i).Split("_"c)
            Dim strHandle As String = oSplits(0).ToUpper.Replace("KEY", "")
            ' The type is taken from each entry in turn, so the row is classified by its last
            ' entry. For "KEY10_COMP;KEY11_COMP" the type is COMP.
            Type = oSplits(1)
            Dim ObjectId As Autodesk.AutoCAD.DatabaseServices.ObjectId
            Try
                ObjectId = acdoc.Database.GetObjectId(0, New Handle(CLng(strHandle)), Nothing)
            Catch ex As System.Exception

            End Try
            If Not ObjectId.IsNull Then
                If Not oSubSetObjectIds.Contains(ObjectId) Then oSubSetObjectIds.Add(ObjectId)
            End If
        Next
        Dim mCheckSum As Integer = 0
        IsErasedRow = False
        Dim bComp As Boolean = False
        Dim bAccessory As Boolean = False
        Dim bSysAccessory As Boolean = False
        ' COMP must match exactly. SYSACCESSORY is tested before ACCESSORY because the first text
        ' contains the second.
        If Type.ToUpper = "COMP" Then
            bComp = True
        ElseIf Type.ToUpper.Contains("SYSACCESSORY") Then
            bSysAccessory = True
        ElseIf Type.ToUpper.Contains("ACCESSORY") Then
            bAccessory = True
        End If

        ' A system accessory row is kept even when its ID set is empty. Any other row with no live
        ' objects is deleted and 0 is returned.
        If oSubSetObjectIds.Count = 0 And Not bSysAccessory Then
            mPartListTable.DeleteRows(oRowNo, 1)
            IsErasedRow = True
            Return mCheckSum
        End If
        FPartsList.SetResourceManager(oResManager)
        Dim oPartsList As New FPartsList(oSubSetObjectIds)
        ' Exactly one of the three flags is True, or none is when the type is unrecognised. The
        ' flag selects which list FPartsList builds for the object set.
        dt = oPartsList.CreatePartsListForSelectedItems(bComp, bAccessory, bSysAccessory)
        oPartsList = Nothing
        Try

            For Each mRow1 As DataRow In dt.Rows
                ' New rows are inserted above the original at the original row's height, which
                ' pushes the original down. For example, an original at row 5 with two result rows
                ' ends up at row 7 after rows are inserted at 5 and 6.
                mPartListTable.InsertRows(oRowNo, mRow.Height, 1)
                ' The Name column is read by name and stored upper-cased as the row's Handle data.
                ' IsChanged is set to False so the rebuilt row shows no marker.
                CType(mPartListTable.Rows(oRowNo), CellRange).SetCustomData("Handle", mRow1.Item("Name").ToString.ToUpper)
                CType(mPartListTable.Rows(oRowNo), CellRange).SetCustomData("IsChanged", "False")
                mCheckSum += 1
                ' As in the other rebuilds, the DataTable's last column is never copied.
                For ncol As Integer = 0 To dt.Columns.Count - 2
                    If dt.Columns(ncol).ColumnName.ToUpper <> "Name".ToUpper Then
                        Dim nColIndex As Integer = GetpartListColIndex(dt.Columns(ncol).ColumnName, mPartListTable)
                        If nColIndex <> -1 Then
                            If mRow1.Item(ncol).ToString <> "" Then
                                If oFormat.UpperCase = True Then
                                    mPartListTable.Cells(oRowNo, nColIndex).Value = mRow1.Item(ncol).ToString.ToUpper
                                Else
                                    mPartListTable.Cells(oRowNo, nColIndex).Value = mRow1.Item(ncol)
                                End If
                                mPartListTable.Cells(oRowNo, nColIndex).Alignment = GetAlignment(oFormat, dt.Columns(ncol).ColumnName)
                            End If
                        End If
                    End If
                Next
                oRowNo = oRowNo + 1
            Next
            ' After the loop, oRowNo points at the pushed-down original row, which is deleted
            ' here. In the example above, that is row 7.
            mPartListTable.DeleteRows(oRowNo, 1)
            IsErasedRow = True
        Catch ex As Autodesk.AutoCAD.Runtime.Exception

        End Try
        ' mCheckSum equals the number of inserted rows.
        Return mCheckSum
    End Function

    ''' <summary>
    ''' Finds the table column whose ColumnName custom data matches ColName, ignoring case, and
    ''' returns -1 when no column matches.
    ''' </summary>
    Private Function GetpartListColIndex(ByVal ColName As String, ByVal mPartListTable As Table) As Integer
        For nColIndex As Integer = 0 To mPartListTable.Columns.Count - 1
            ' A column without ColumnName data makes GetCustomData throw. Callers' catch blocks
            ' then end their fill loop for the current rebuild.
            Dim CurrColName As String = CStr(CType(mPartListTable.Columns(nColIndex), CellRange).GetCustomData("ColumnName"))
            If ColName.ToUpper = CurrColName.ToUpper Then
                Return nColIndex
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' For each block reference in oHandles other than oblk and not already in ProcessObjectID,
    ''' this compares the two blocks' displayed properties. When they differ, it adds one row for
    ''' each block to oSplitRows.
    ''' </summary>
    Private Sub CheckgroupWithOtherEntity(ByVal acdoc As Document, ByVal oblk As BlockReference, ByVal acTrans As Transaction, _
                                      ByVal oHandles As String(), ByVal mPartListTable As Table, ByVal oSymProp As SymbolProperty, _
                                      ByRef oSplitRows As DataTable, ByRef ProcessObjectID As ObjectIdCollection)
        For i As Integer = 0 To oHandles.Length - 1
            Dim oSplits As String() = oHandles(i).Split("_"c)
            Dim strHandle As String = oSplits(0).Replace("KEY", "")
            Dim strType As String = oSplits(1)
            Dim ObjectId As Autodesk.AutoCAD.DatabaseServices.ObjectId = acdoc.Database.GetObjectId(0, New Handle(CLng(strHandle)), Nothing)
            ' ProcessObjectID is passed ByRef and only grows, so across calls each other block is
            ' compared once at most.
            If Not ProcessObjectID.Contains(ObjectId) Then
                If Not oblk.ObjectId.Equals(ObjectId) Then
                    ProcessObjectID.Add(ObjectId)
                    ' The other entity is opened read-only and treated as a BlockReference.
                    Dim oOtherblk As BlockReference = acTrans.GetObject(ObjectId, OpenMode.ForRead)
                    Dim mCheck As Integer = 0
                    ' When the items differ, two rows are built side by side: one from oblk and
                    ' one from the other block. Together they record that the grouped entry has to
                    ' split.
                    If Not IsIdenticalItems(mPartListTable, oblk, oOtherblk, oSymProp) Then
                        Dim newrowold As DataRow = oSplitRows.NewRow
                        Dim newrownew As DataRow = oSplitRows.NewRow
                        For nColIndex As Integer = 0 To mPartListTable.Columns.Count - 1
                            ' Column names come from the header text in row 0 of the table, not
                            ' from ColumnName custom data. Missing columns are added to oSplitRows
                            ' as they are met.
                            Dim colName As String = CType(mPartListTable.Cells(0, nColIndex).Value, String)
                            If Not oSplitRows.Columns.Contains(colName) Then
                                oSplitRows.Columns.Add(colName)
                            End If
                            ' ITEM ID and QTY are not read from the block properties. They are
                            ' filled in below from GetItemID and a fixed quantity of 1.
                            If colName.ToUpper <> "ITEM ID" And colName.ToUpper <> "QTY" Then
                                Dim oldVal As String = oSymProp.GetPropertyValueFromDisplayName(oblk, colName, "ModelData")
                                Dim newVal As String = oSymProp.GetPropertyValueFromDisplayName(oOtherblk, colName, "ModelData")
                                newrowold(colName) = oldVal
                                newrownew(colName) = newVal
                            End If
                        Next
                        newrowold("ITEM ID") = oSymProp.GetItemID(oblk.ObjectId)
                        newrownew("ITEM ID") = oSymProp.GetItemID(oOtherblk.ObjectId)

                        ' Each split row stands for a single item, so its quantity is always 1.
                        newrowold("QTY") = 1
                        newrownew("QTY") = 1
                        oSplitRows.Rows.Add(newrowold)
                        oSplitRows.Rows.Add(newrownew)
                    Else
                        ' For identical items, columns are added to oSplitRows and values are
                        ' read, but no rows are added.
                        For nColIndex As Integer = 0 To mPartListTable.Columns.Count - 1
                            Dim colName As String = CType(mPartListTable.Cells(0, nColIndex).Value, String)
                            If Not oSplitRows.Columns.Contains(colName) Then
                                oSplitRows.Columns.Add(colName)
                            End If
                            If colName.ToUpper <> "ITEM ID" And colName.ToUpper <> "QTY" Then
                                Dim oldVal As String = oSymProp.GetPropertyValueFromDisplayName(oblk, colName, "ModelData")
                            End If
                        Next
                    End If
                    oOtherblk.Dispose()
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Two blocks count as identical when every displayed property except ITEM ID and QTY has the
    ''' same value in ModelData.
    ''' </summary>
    Private Function IsIdenticalItems(ByVal mPartListTable As Table, ByVal oblk1 As BlockReference, ByVal oblk2 As BlockReference, ByVal oSymProp As SymbolProperty) As Boolean
        For nColIndex As Integer = 0 To mPartListTable.Columns.Count - 1
            ' The properties compared are those named by the header text in row 0. A property not
            ' shown in the table never breaks identity.
            Dim colName As String = CType(mPartListTable.Cells(0, nColIndex).Value, String)
            If colName.ToUpper <> "ITEM ID" And colName.ToUpper <> "QTY" Then
                Dim oldVal As String = oSymProp.GetPropertyValueFromDisplayName(oblk1, colName, "ModelData")
                Dim newVal As String = oSymProp.GetPropertyValueFromDisplayName(oblk2, colName, "ModelData")
                ' The first differing property returns False. With VB string comparison, a Nothing
                ' value and an empty string compare as equal.
                If oldVal <> newVal Then
                    Return False
                End If
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Packs a string into a ResultBuffer for xdata. The buffer starts with the application name,
    ''' followed by the string's UTF-8 bytes in binary chunks of at most 127 bytes.
    ''' </summary>
    Friend Shared Function GetBufferFromString(ByVal Str As String,
                                               ByVal AppName As String) As ResultBuffer
        Dim mXRecBuffer As New ResultBuffer
        mXRecBuffer.Add(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), AppName))

        'Extract tooltip and multiline text and store in byte arrya
        'To avoid 2K characters limit in Xrecord store each byte array maximum of 127 byte
        Dim oEncoding As UTF8Encoding
        Dim bytes() As Byte
        ' A fixed 127-byte array holds each full chunk. The last, shorter chunk gets a fresh array
        ' of exactly its remaining length.
        Dim bytesHold(126) As Byte '127 limit
        Dim nStart As Integer = 0, I As Integer, nRows As Integer
        oEncoding = New UTF8Encoding

        bytes = oEncoding.GetBytes(Str)

        ' The division is floating point and is rounded when assigned to an Integer. For 300
        ' bytes, 299/127 = 2.35 becomes 2, so the loop runs three times and writes chunks of 127,
        ' 127 and 46 bytes. An empty string gives 0, one pass and no chunk at all.
        nRows = (bytes.Length - 1) / 127
        For I = 0 To nRows
            ' A full chunk is copied only while more than 127 bytes remain after nStart. Exactly
            ' 127 bytes, as in a 127-byte string, goes through the remainder branch instead.
            If nStart < bytes.Length - 127 Then
                Array.Copy(bytes, nStart, bytesHold, 0, 127)
                mXRecBuffer.Add(New TypedValue(DxfCode.ExtendedDataBinaryChunk, bytesHold))
                nStart = nStart + 127
            Else
                ' The check on nStart skips an extra pass when the length rounds up. For 254
                ' bytes, nRows is 2, yet the third pass finds nStart = 254 and adds nothing.
                If nStart < bytes.Length Then
                    Dim nRem As Integer = bytes.Length - nStart
                    ReDim bytesHold(nRem - 1)
                    Array.Copy(bytes, nStart, bytesHold, 0, nRem)
                    mXRecBuffer.Add(New TypedValue(DxfCode.ExtendedDataBinaryChunk, bytesHold))
                    nStart = nStart + 127
                End If
            End If
        Next
        Return mXRecBuffer
    End Function
    '****************************************************************
    'Name:GetStrFromBuffer
    'Description:>Get string from multiline text stored in byte array
    '
    'Parameters:>Multiline text stored in byte array
    'Returns:>String
    '****************************************************************
    Public Function GetStrFromBuffer(ByVal myResBuffer As ResultBuffer) As String
        ' Joins the binary chunks of an xdata buffer back into one byte array in buffer order,
        ' then decodes it with the shared ByteArrayToStr. Entries that are not binary chunks, such
        ' as the application name, are ignored.
        If myResBuffer Is Nothing Then Return String.Empty
        Dim bByteText() As Byte
        Dim bByteTextFull() As Byte
        Dim nRow As Integer = 1
        Dim nStartIndex As Integer
        Dim nEndIndex As Integer
        Dim fullText As String = String.Empty
        For Each oRes As TypedValue In myResBuffer
            Try
                If oRes.TypeCode = CInt(DxfCode.ExtendedDataBinaryChunk) Then
                    bByteText = CType(oRes.Value, Byte())
                    ' The first chunk starts at index 0. Each later chunk is appended after the
                    ' bytes gathered so far.
                    If nRow = 1 Then
                        nStartIndex = 0
                        nRow = 2
                    Else
                        nStartIndex = bByteTextFull.Length
                        nRow = nRow + 1
                    End If
                    ' For chunks of 127 and then 46 bytes, the second pass starts at 127 and ends
                    ' at index 172, so the array grows to 173 bytes.
                    nEndIndex = (nStartIndex - 1) + (bByteText.Length)
                    ' ReDim Preserve grows the array and keeps the bytes already copied.
                    ReDim Preserve bByteTextFull(nEndIndex)
                    bByteText.CopyTo(bByteTextFull, nStartIndex)
                End If
            Catch ex As Autodesk.AutoCAD.Runtime.Exception

            End Try
        Next
        ' A buffer with no binary chunks leaves the byte array unset, and an empty string is
        ' returned.
        If Not IsNothing(bByteTextFull) Then fullText = ByteArrayToStr(bByteTextFull)
        Return fullText
    End Function
    '****************************************************************
    'Name:ByteArrayToStr
    'Description:>Get string from multiline text stored in byte array
    '
    'Parameters:>Multiline text stored in byte array
    'Returns:>String
    '****************************************************************
    Public Shared Function ByteArrayToStr(ByVal dBytes() As Byte) As String
        ' The method is Shared, so the outer class calls it without an instance. The nested class
        ' has its own instance method of the same name.
        ByteArrayToStr = New System.Text.UTF8Encoding().GetString(dBytes)
    End Function

    ''' <summary>
    ''' A DrawableOverrule registered for tables that carry this add-in's xdata. For every row
    ''' flagged IsErased or IsChanged it draws a marker over the first cell, then lets the table
    ''' draw normally.
    ''' </summary>
    Friend Class DrawPartList : Inherits DrawableOverrule
        Private PortOnHorzLine As Boolean = True
        Public Const ConXdataAppName As String = "VESTHyDrawPartsList"
        ''' <summary>
        ''' Markers are drawn as extra geometry in the same WorldDraw pass, so they follow the table
        ''' everywhere it is displayed.
        ''' </summary>
        Public Overrides Overloads Function WorldDraw(ByVal drawable As Drawable, ByVal wd As WorldDraw) As Boolean

            ' Without an active document, for non-tables and for tables with a null Id, meaning
            ' objects not resident in a database, only the default drawing runs.
            If Application.DocumentManager.MdiActiveDocument Is Nothing Then
                Return MyBase.WorldDraw(drawable, wd)
            End If
            If Not TypeOf (drawable) Is Table Then
                Return MyBase.WorldDraw(drawable, wd)
            End If
            If drawable.Id.IsNull Then
                Return MyBase.WorldDraw(drawable, wd)
            End If

            ' Any failure while drawing markers falls through to the base WorldDraw, so the table
            ' itself is still drawn.
            Try
                Const ConIsErased As String = "IsErased"
                Const ConIsChanged As String = "IsChanged"

                Dim ptable As Table = drawable
                Dim acDoc As Document = Application.DocumentManager.GetDocument(ptable.Database)
                Try
                    Dim IsTableRowErased As Boolean = False

                    ' Rows whose custom data is missing throw on GetCustomData. The empty catches
                    ' skip them, so title and header rows get no marker.
                    For nRow As Integer = 0 To ptable.Rows.Count - 1
                        IsTableRowErased = False
                        Try
                            ' An erased row gets the marker, and the IsChanged check below is
                            ' skipped for it.
                            If CType(ptable.Rows(nRow), CellRange).GetCustomData(ConIsErased) IsNot Nothing Then
                                If (CType(ptable.Rows(nRow), CellRange).GetCustomData(ConIsErased)).ToString.ToUpper = "TRUE" Then
                                    DrawCircle(wd, ptable, nRow)
                                    IsTableRowErased = True
                                End If
                            End If
                        Catch ex As Autodesk.AutoCAD.Runtime.Exception

                        End Try
                        If Not IsTableRowErased Then
                            Try
                                If CType(ptable.Rows(nRow), CellRange).GetCustomData(ConIsChanged) IsNot Nothing Then
                                    If (CType(ptable.Rows(nRow), CellRange).GetCustomData(ConIsChanged)).ToString.ToUpper = "TRUE" Then
                                        DrawCircle(wd, ptable, nRow)
                                    End If
                                End If
                            Catch ex As Autodesk.AutoCAD.Runtime.Exception

                            End Try
                        End If
                    Next

                    ' The base result is returned so AutoCAD still draws the table's own graphics
                    ' after the markers.
                    Return MyBase.WorldDraw(ptable, wd)
                Catch ex As Autodesk.AutoCAD.Runtime.Exception

                Finally
                End Try
                Return MyBase.WorldDraw(ptable, wd)

            Catch
                Return MyBase.WorldDraw(drawable, wd)
            End Try
        End Function

        ''' <summary>
        ''' Draws a two-part icon next to the first cell of a row. The upper part is a filled shape
        ''' made from an outer semicircle, an arrowhead and an inner semicircle above the row's
        ''' centre, and the lower part mirrors it below the centre.
        ''' </summary>
        Private Function DrawIcon(ByVal wd As WorldDraw, ByVal mPartListTable As Table, ByVal index As Integer)
            Dim oCell As Cell = mPartListTable.Cells(index, 0)
            ' The icon scales with the text: size starts as half the cell's text height. For a
            ' text height of 2.5, size is 1.25.
            Dim size As Double = CType(oCell, CellRange).TextHeight / 2
            Dim extents As Point3dCollection = oCell.GetExtents()
            wd.SubEntityTraits.Color = 1
            Dim ConCircleOffset As Double, ConTopCircle As Double, ConBottomCircle As Double
            Dim ConRowOffset As Double
            ' Inch drawings use much smaller fixed offsets than metric ones, because the same
            ' geometric constants would be far too large in inch units.
            Dim ConInchesUnit As Boolean = (ImpliedSelection.oDrawingUnit = Settings.EnumUnitType.Inches)
            If ConInchesUnit Then
                ' In inches, size is doubled back to the full text height. For a text height of
                ' 0.125, size is 0.125 and the outer arc offset is 0.145.
                size = size * 2
                ConCircleOffset = size + 0.02
                ConRowOffset = (extents(0).Y - extents(2).Y) / 2
                ConTopCircle = 0.05
                ConBottomCircle = -0.05
            Else
                ' In metric, the outer arc radius is size + 0.5. For a text height of 2.5, this
                ' gives 1.25 + 0.5 = 1.75, and the arcs sit 0.5 above and below the centre.
                ConCircleOffset = size + 0.5
                ConRowOffset = (extents(0).Y - extents(2).Y) / 2
                ConTopCircle = 0.5
                ConBottomCircle = -0.5
            End If


            ' The centre lies size to the right of the cell's first extent point, at half the
            ' cell's height below it. For a cell from y = 100 down to y = 92 it sits at y = 96.
            Dim center As New Point3d(extents(0).X + size, extents(0).Y - ConRowOffset, 0.0)

            ' Two centres, one above and one below the row centre, anchor the upper and lower
            ' halves of the icon.
            Dim ConCenterTopOffset As New Point3d(center.X, center.Y + ConTopCircle, center.Z)
            Dim ConCenterBottomOffset As New Point3d(center.X, center.Y + ConBottomCircle, center.Z)
            wd.SubEntityTraits.FillType = FillType.FillAlways
            Dim left, right As Point3d
            ' left and right are the ends of the outer arc, ConCircleOffset either side of the
            ' upper centre.
            left = New Point3d(ConCenterTopOffset.X + ConCircleOffset, ConCenterTopOffset.Y, ConCenterTopOffset.Z)
            right = New Point3d(ConCenterTopOffset.X - ConCircleOffset, ConCenterTopOffset.Y, ConCenterTopOffset.Z)

            ' midArc and midArcm are computed but not added to either polyline.
            Dim midArc As New Point3d((left.X + right.X) / 2, left.Y + ConCircleOffset / 2, left.Z)


            Dim centerL, rightL As Point3d
            centerL = New Point3d(ConCenterTopOffset.X + size, ConCenterTopOffset.Y, ConCenterTopOffset.Z)
            rightL = New Point3d(ConCenterTopOffset.X - size, ConCenterTopOffset.Y, ConCenterTopOffset.Z)

            Dim midArcm As New Point3d((centerL.X + rightL.X) / 2, centerL.Y + size / 2, centerL.Z)

            Dim plleft, prright As Point3d
            ' The arrowhead base extends 0.2 beyond the two arc ends, and its tip lies 0.4 below
            ' them, midway between the outer and inner ends.
            plleft = New Point3d(right.X - 0.2, right.Y, right.Z)
            prright = New Point3d(rightL.X + 0.2, rightL.Y, rightL.Z)

            Dim parrowp As New Point3d((right.X + rightL.X) / 2, rightL.Y - 0.4, rightL.Z)

            wd.SubEntityTraits.FillType = FillType.FillAlways
            wd.SubEntityTraits.Color = 2

            ' A temporary polyline is built only to describe the geometry. It is never added to
            ' the database.
            Dim l As Autodesk.AutoCAD.DatabaseServices.Polyline = New Autodesk.AutoCAD.DatabaseServices.Polyline()
            l.AddVertexAt(0, New Point2d(left.X, left.Y), 0.0, 0.0, 0.0)
            l.AddVertexAt(1, New Point2d(right.X, right.Y), 0.0, 0.0, 0.0)
            ' A bulge of 1.0 makes the segment from left to right a semicircle. The -1.0 at vertex
            ' 5 makes the inner return arc a semicircle curving the other way.
            l.SetBulgeAt(0, 1.0)

            l.AddVertexAt(2, New Point2d(plleft.X, plleft.Y), 0.0, 0.0, 0.0)
            l.AddVertexAt(3, New Point2d(parrowp.X, parrowp.Y), 0.0, 0.0, 0.0)
            l.AddVertexAt(4, New Point2d(prright.X, prright.Y), 0.0, 0.0, 0.0)

            l.AddVertexAt(5, New Point2d(rightL.X, rightL.Y), 0.0, 0.0, 0.0)
            l.AddVertexAt(6, New Point2d(centerL.X, centerL.Y), 0.0, 0.0, 0.0)
            l.SetBulgeAt(5, -1.0)

            l.Closed = True

            ' Draws segments starting at vertex 0, six in all, for the upper half of the icon.
            wd.Geometry.Polyline(l, 0, 6)


            Dim left1, right1 As Point3d
            ' The lower half mirrors the upper one about the row centre. Its outer arc runs from
            ' right1 to left1, and its arrow tip points upward by 0.4.
            left1 = New Point3d(ConCenterBottomOffset.X + ConCircleOffset, ConCenterBottomOffset.Y, ConCenterBottomOffset.Z)
            right1 = New Point3d(ConCenterBottomOffset.X - ConCircleOffset, ConCenterBottomOffset.Y, ConCenterBottomOffset.Z)
            Dim center1, centerLR1 As Point3d
            center1 = New Point3d(ConCenterBottomOffset.X + size, ConCenterBottomOffset.Y, ConCenterBottomOffset.Z)
            centerLR1 = New Point3d(ConCenterBottomOffset.X - size, ConCenterBottomOffset.Y, ConCenterBottomOffset.Z)

            Dim plleft1, prright1 As Point3d
            plleft1 = New Point3d(left1.X + 0.2, left1.Y, right1.Z)
            prright1 = New Point3d(center1.X - 0.2, center1.Y, center1.Z)

            Dim parrowp1 As New Point3d((left1.X + center1.X) / 2, center1.Y + 0.4, center1.Z)

            wd.SubEntityTraits.FillType = FillType.FillAlways
            wd.SubEntityTraits.Color = 2

            ' This is the second temporary polyline, for the lower half.
            Dim l1 As Autodesk.AutoCAD.DatabaseServices.Polyline = New Autodesk.AutoCAD.DatabaseServices.Polyline()
            l1.AddVertexAt(0, New Point2d(right1.X, right1.Y), 0.0, 0.0, 0.0)
            l1.AddVertexAt(1, New Point2d(left1.X, left1.Y), 0.0, 0.0, 0.0)
            l1.SetBulgeAt(0, 1.0)

            l1.AddVertexAt(2, New Point2d(plleft1.X, plleft1.Y), 0.0, 0.0, 0.0)
            l1.AddVertexAt(3, New Point2d(parrowp1.X, parrowp1.Y), 0.0, 0.0, 0.0)
            l1.AddVertexAt(4, New Point2d(prright1.X, prright1.Y), 0.0, 0.0, 0.0)

            l1.AddVertexAt(5, New Point2d(center1.X, center1.Y), 0.0, 0.0, 0.0)
            l1.AddVertexAt(6, New Point2d(centerLR1.X, centerLR1.Y), 0.0, 0.0, 0.0)
            l1.SetBulgeAt(5, -1.0)

            l1.Closed = True
            wd.Geometry.Polyline(l1, 0, 6)
            ' The draw colour is reset to the table's own colour so the table's geometry, drawn
            ' next, is not tinted.
            wd.SubEntityTraits.Color = CType(mPartListTable, Entity).ColorIndex
        End Function
        ''' <summary>
        ''' Converts each line and arc segment of a polyline into a 2d curve and adds the matching
        ''' hatch edge type to a parallel collection. Both collections are passed ByRef and appended
        ''' to, so callers can build hatch loops from them.
        ''' </summary>
        Public Sub GetEdgeInformation(ByVal pline As Autodesk.AutoCAD.DatabaseServices.Polyline, ByRef plCurves As Curve2dCollection, ByRef edgeTypes As IntegerCollection)
            Dim nVertices As Integer = pline.NumberOfVertices
            For index As Integer = 0 To nVertices - 1
                ' Coincident, point and empty segments add nothing. The two collections therefore
                ' stay the same length and in step.
                Select Case pline.GetSegmentType(index)
                    Case SegmentType.Line
                        Dim lineSeg As LineSegment2d = pline.GetLineSegment2dAt(index)
                        plCurves.Add(lineSeg)
                        ' The Parse and GetName round trip yields the same HatchEdgeType value as
                        ' a boxed object, which is then added to the IntegerCollection.
                        edgeTypes.Add([Enum].Parse(GetType(HatchEdgeType), [Enum].GetName(GetType(HatchEdgeType), HatchEdgeType.Line)))
                    Case SegmentType.Arc
                        Dim arcSeg As CircularArc2d = pline.GetArcSegment2dAt(index)
                        plCurves.Add(arcSeg)
                        edgeTypes.Add([Enum].Parse(GetType(HatchEdgeType), [Enum].GetName(GetType(HatchEdgeType), HatchEdgeType.CircularArc)))
                    Case SegmentType.Coincident
                    Case SegmentType.Point
                    Case SegmentType.Empty
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Draws the marker at the left of a row's first cell: a filled circle with a smaller
        ''' circle inside it and a diagonal bar across them. The marker is the same for erased and
        ''' for changed rows.
        ''' </summary>
        Private Function DrawCircle(ByVal wd As WorldDraw, ByVal mPartListTable As Table, ByVal index As Integer)
            ' The marker position comes from cell (row, 0), so it always sits in the table's first
            ' column.
            Dim oCell As Cell = mPartListTable.Cells(index, 0)
            Dim size As Double = CType(oCell, CellRange).TextHeight / 2
            Dim extents As Point3dCollection = oCell.GetExtents()
            Dim ConCircleOffset As Double
            Dim ConCircleRadius As Double
            ' ConCircleOffset is half the cell's height, taken from the first and third extent
            ' points. For a cell from y = 100 down to y = 92 it is 4.
            ConCircleOffset = (extents(0).Y - extents(2).Y) / 2
            wd.SubEntityTraits.Color = 1
            Dim ConInchesUnit As Boolean = (ImpliedSelection.oDrawingUnit = Settings.EnumUnitType.Inches)
            ' In inches, size is doubled to the full text height and the ring is 0.01 wide. For a
            ' text height of 0.125, the radii are 0.125 and 0.135.
            If ConInchesUnit Then
                size = size * 2
                ' Both radii are worked out here: the outer circle uses ConCircleRadius and the
                ' inner one uses size.
                ConCircleRadius = size + 0.01
            Else
                ConCircleRadius = size + 0.2
            End If


            ' The centre sits size to the right of the cell's left edge, vertically in the middle
            ' of the row.
            Dim center As New Point3d(extents(0).X + size, extents(0).Y - ConCircleOffset, 0.0)
            wd.SubEntityTraits.FillType = FillType.FillAlways
            ' The outer circle is drawn filled in colour 1 on the table's plane, since it uses the
            ' table's normal.
            wd.Geometry.Circle(center, ConCircleRadius, mPartListTable.Normal)
            wd.SubEntityTraits.Color = 2

            ' The inner circle, of radius size, is drawn in colour 2 over the outer one. This
            ' leaves a ring of the outer colour showing.
            wd.Geometry.Circle(center, size, mPartListTable.Normal)

            Dim points As New Point3dCollection
            ' With PolarPoint's clockwise-from-north angles, π/3 lands upper right and 4π/3 lands
            ' lower left on the outer circle. For radius 1.45, the offsets are about (+1.26,
            ' +0.73) and (-1.26, -0.73).
            Dim left As Point3d = PolarPoint(center, Math.PI / 3, ConCircleRadius)
            Dim right As Point3d = PolarPoint(center, 4 * Math.PI / 3, ConCircleRadius)


            Dim p0 As New Point3d
            Dim p1 As New Point3d
            Dim p2 As New Point3d

            ' These small offsets give the bar its width: 0.007 in inches and 0.1 in metric.
            If ConInchesUnit Then
                p0 = New Point3d(left.X, left.Y - 0.007, 0.0)
                p1 = New Point3d(right.X + 0.007, right.Y - 0.007, 0.0)
                p2 = New Point3d(left.X - 0.007, left.Y, 0.0)
            Else
                p0 = New Point3d(left.X, left.Y - 0.1, 0.0)
                p1 = New Point3d(right.X + 0.1, right.Y - 0.1, 0.0)
                p2 = New Point3d(left.X - 0.1, left.Y, 0.0)
            End If

            ' The four points trace a thin quadrilateral from upper right to lower left across the
            ' circle, which is drawn as the bar.
            points.Add(p2)
            points.Add(right)
            points.Add(p1)
            points.Add(p0)
            wd.SubEntityTraits.Color = 1
            wd.Geometry.Polygon(points)
            ' The draw colour is restored to the table's colour before the base WorldDraw runs.
            wd.SubEntityTraits.Color = CType(mPartListTable, Entity).ColorIndex
        End Function

        ''' <summary>
        ''' Returns the point at radius from the centre. The angle is measured clockwise from the
        ''' positive Y axis, because X uses Sin and Y uses Cos. For angle 0 and radius 2, the point
        ''' is (center.X, center.Y + 2).
        ''' </summary>
        Private Function PolarPoint(ByVal center As Point3d, ByVal angle As Double, ByVal radius As Double) As Point3d
            ' Z is always set to 0, whatever the centre's Z.
            Dim pt As New Point3d(center.X + radius * Math.Sin(angle), center.Y + radius * Math.Cos(angle), 0.0)
            Return pt
        End Function

        ''' <summary>
        ''' Writes the string's UTF-8 bytes after the application-name entry in chunks of at most
        ''' 127 bytes. A 127-byte string ends up as exactly one chunk holding all 127 bytes.
        ''' </summary>
        Friend Shared Function GetBufferFromString(ByVal Str As String, ByVal AppName As String) As ResultBuffer
            Dim mXRecBuffer As New ResultBuffer
            mXRecBuffer.Add(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), AppName))

            'Extract tooltip and multiline text and store in byte arrya
            'To avoid 2K characters limit in Xrecord store each byte array maximum of 127 byte
            Dim oEncoding As UTF8Encoding
            Dim bytes() As Byte
            Dim bytesHold(126) As Byte '127 limit
            Dim nStart As Integer = 0, i As Integer, nRows As Integer
            oEncoding = New UTF8Encoding
            bytes = oEncoding.GetBytes(Str)

            ' For 128 bytes, 127/127 = 1, so the loop runs twice and writes chunks of 127 bytes
            ' and 1 byte.
            nRows = (bytes.Length - 1) / 127
            For i = 0 To nRows
                ' The test is strict, so the final chunk always goes through the remainder branch,
                ' even when it is a full 127 bytes.
                If nStart < bytes.Length - 127 Then
                    Array.Copy(bytes, nStart, bytesHold, 0, 127)
                    mXRecBuffer.Add(New TypedValue(DxfCode.ExtendedDataBinaryChunk, bytesHold))
                    nStart = nStart + 127
                Else
                    ' When rounding gives one pass more than needed, nStart has already reached
                    ' the end and the pass adds nothing.
                    If nStart < bytes.Length Then
                        Dim nRem As Integer = bytes.Length - nStart
                        ReDim bytesHold(nRem - 1)
                        Array.Copy(bytes, nStart, bytesHold, 0, nRem)
                        mXRecBuffer.Add(New TypedValue(DxfCode.ExtendedDataBinaryChunk, bytesHold))
                        nStart = nStart + 127
                    End If
                End If
            Next
            Return mXRecBuffer
        End Function
        '****************************************************************
        'Name:GetStrFromBuffer
        'Description:>Get string from multiline text stored in byte array
        '
        'Parameters:>Multiline text stored in byte array
        'Returns:>String
        '****************************************************************
        Public Function GetStrFromBuffer(ByVal myResBuffer As ResultBuffer) As String
            ' A Nothing buffer returns an empty string without looking at any entries.
            If myResBuffer Is Nothing Then Return String.Empty
            Dim bByteText() As Byte
            Dim bByteTextFull() As Byte
            Dim nRow As Integer = 1
            Dim nStartIndex As Integer
            Dim nEndIndex As Integer
            Dim fullText As String = String.Empty
            ' The application-name entry and any other non-binary entries are skipped. Only binary
            ' chunks are joined, in buffer order.
            For Each oRes As TypedValue In myResBuffer
                Try
                    If oRes.TypeCode = CInt(DxfCode.ExtendedDataBinaryChunk) Then
                        bByteText = CType(oRes.Value, Byte())
                        If nRow = 1 Then
                            nStartIndex = 0
                            nRow = 2
                        Else
                            nStartIndex = bByteTextFull.Length
                            nRow = nRow + 1
                        End If
                        nEndIndex = (nStartIndex - 1) + (bByteText.Length)
                        ' Each pass grows the array to hold the new chunk after the bytes already
                        ' gathered, keeping them through ReDim Preserve.
                        ReDim Preserve bByteTextFull(nEndIndex)
                        bByteText.CopyTo(bByteTextFull, nStartIndex)
                    End If
                Catch ex As Autodesk.AutoCAD.Runtime.Exception

                End Try
            Next
            ' When no chunk was found, the array is still unset and the empty string is returned.
            If Not IsNothing(bByteTextFull) Then fullText = ByteArrayToStr(bByteTextFull)
            Return fullText
        End Function
        '****************************************************************
        'Name:ByteArrayToStr
        'Description:>Get string from multiline text stored in byte array
        '
        'Parameters:>Multiline text stored in byte array
        'Returns:>String
        '****************************************************************
        Public Function ByteArrayToStr(ByVal dBytes() As Byte) As String
            ' Decodes as UTF-8, the same encoding GetBufferFromString uses. Multi-byte characters
            ' split across two 127-byte chunks are therefore joined back correctly.
            ByteArrayToStr = New System.Text.UTF8Encoding().GetString(dBytes)
        End Function
    End Class
End Class
