Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.Geometry
Imports acadApp = Autodesk.AutoCAD.ApplicationServices.Core.Application
Imports Polyline = Autodesk.AutoCAD.DatabaseServices.Polyline
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.PlottingServices
Imports HyDrawCAD2024_Utility
Imports Autodesk.AutoCAD.Colors
Imports System.Data.OleDb
Imports Autodesk.AutoCAD.EditorInput
Imports HyDrawCAD_ConnectorsList
Imports VestLocalization
Imports System.IO
Imports System.Text
Imports System.Xml.Serialization
Imports Autodesk.AutoCAD.Customization
Imports ObvaRia
Imports HyDrawCAD_CommonFunction


''' <summary>
''' Keeps the connector, port, hose and part list tables in a drawing in step with the schematic.
''' Four drawable overrules, each registered for Table with its own XData filter, draw a warning
''' marker on rows whose custom data flags them as changed or erased, then draw the table as usual.
''' Document events keep the shared drawing unit in ImpliedSelection.oDrawingUnit current, and the
''' idle handler stores the user's pickfirst ids in ImpliedSelection.ImpliedSelectedObjIDs. The
''' UpdateConnectorList command reads those ids, or prompts for tables, and loads the default list
''' format. It then walks each table bottom-up, rewriting changed cells or regenerating rows through
''' FConnectorsList from the connection handles stored on each row. Regenerated rows get fresh
''' Handle data and IsChanged set to False, so the overrules stop marking them.
''' </summary>
Public Class ClsCreateConnectoristTable
    Implements IExtensionApplication
    ''' <summary>
    ''' Registered application name for connector list tables. It filters the prompt selection, it
    ''' is the XData the command requires before touching a table, and it is the application written
    ''' back after processing. Initialize also passes it as the XData filter of the connector list
    ''' overrule, so that overrule only sees tables carrying this application.
    ''' </summary>
    Public Const ConXdataAppName As String = "VESTHyDrawConnectorList"
    ''' <summary>
    ''' Source of localized prompts and messages. The same instance is handed to FConnectorsList
    ''' before every regeneration, so generated rows and messages use one set of strings.
    ''' </summary>
    Dim oResManager As New VestLocalization.ResManager
    ''' <summary>
    ''' The document whose events were last hooked. Document creation and activation reassign it,
    ''' and UpdateSetting reads the settings of this document.
    ''' </summary>
    Dim acDocument As Document

    Public Shared IsConnectorListUpdated As Boolean
    ''' <summary>
    ''' Overrule instances created in Initialize. Each is registered for the Table class with a
    ''' different XData filter, so a table goes through the overrule matching the application name
    ''' it carries.
    ''' </summary>
    Dim myDrawConnectorList As DrawConnectorList
    Dim myDrawPartList As DrawPartList
    Dim myDrawPortList As DrawPortList
    Dim myDrawHoseList As DrawHoseList
    ''' <summary>
    ''' Commands after which the drawing unit is reloaded. CommandEndedHandler tests a command with
    ''' String.Contains against this whole pipe-joined text, so it is a substring test rather than a
    ''' match on each name.
    ''' </summary>
    Private Const OptionCommands As String = "HYDRAWOPTIONS|CONFIGCON|INTERNETSETTINGS"

    ''' <summary>
    ''' Runs when the assembly is loaded. It hooks the current document if one is open, registers
    ''' the four marker overrules and subscribes to document-manager events, so that drawings opened
    ''' or activated later get their handlers as well.
    ''' </summary>
    Sub Initialize() Implements IExtensionApplication.Initialize
        ' The add-in can load with no drawing open. In that case only the document-manager events
        ' are hooked here, and per-document handlers are attached later by
        ' DocsManager_Documentcreated or DocsManager_BecameCurrent.
        If acadApp.DocumentManager.MdiActiveDocument IsNot Nothing Then
            acDocument = acadApp.DocumentManager.MdiActiveDocument
            ' Pushing and at once popping the DBMOD state leaves the drawing's modified flag as it
            ' was before the add-in touched the document.
            acDocument.PushDbmod()
            acDocument.PopDbmod()
        End If
        myDrawConnectorList = New DrawConnectorList
        myDrawConnectorList.SetXDataFilter(ConXdataAppName)
        ' The overrule is registered for every Table, but SetXDataFilter above limits WorldDraw
        ' calls to tables whose XData holds the filter application. The third argument is False,
        ' so it is not appended at the end of the overrule chain.
        Overrule.AddOverrule(RXClass.GetClass(GetType(Table)), myDrawConnectorList, False)
        ' Overruling is the global switch. No registered overrule is consulted while it is False,
        ' so it must be on for any marker to appear.
        Overrule.Overruling = True

        myDrawPortList = New DrawPortList
        myDrawPortList.SetXDataFilter("VESTHyDrawPortsList")
        Overrule.AddOverrule(RXClass.GetClass(GetType(Table)), myDrawPortList, False)
        Overrule.Overruling = True

        myDrawHoseList = New DrawHoseList
        myDrawHoseList.SetXDataFilter("VESTHyDrawHoseList")
        Overrule.AddOverrule(RXClass.GetClass(GetType(Table)), myDrawHoseList, False)
        Overrule.Overruling = True

        myDrawPartList = New DrawPartList
        myDrawPartList.SetXDataFilter("VESTHyDrawPartsList")
        Overrule.AddOverrule(RXClass.GetClass(GetType(Table)), myDrawPartList, False)
        Overrule.Overruling = True

        ' These three document-manager events move the per-document handlers to whichever drawing
        ' is created, activated or closed. The handlers share the acDocument field.
        AddHandler acadApp.DocumentManager.DocumentBecameCurrent, AddressOf DocsManager_BecameCurrent
        AddHandler acadApp.DocumentManager.DocumentCreated, AddressOf DocsManager_Documentcreated
        AddHandler acadApp.DocumentManager.DocumentToBeDestroyed, AddressOf DocsManager_DocumentTobeDestroyed
        If acDocument IsNot Nothing Then
            ' EnteringQuiescentState records the pickfirst selection each time the editor goes
            ' idle. CommandEnded reloads the unit after option commands.
            AddHandler acDocument.Editor.EnteringQuiescentState, AddressOf onEnteringQuiescentState
            AddHandler acDocument.CommandEnded, AddressOf CommandEndedHandler
        End If
    End Sub

    ''' <summary>
    ''' Removes the connector list overrule and disposes it. Setting Overruling to False stops every
    ''' registered overrule from being consulted, so no marker is drawn after this.
    ''' </summary>
    Sub Terminate() Implements IExtensionApplication.Terminate
        Overrule.RemoveOverrule(RXClass.GetClass(GetType(Table)), myDrawConnectorList)
        Overrule.Overruling = False
        myDrawConnectorList.Dispose()
    End Sub

    ''' <summary>
    ''' Runs each time a drawing becomes active. It re-reads the drawing unit for that drawing
    ''' before attaching the handlers, so markers are sized for the unit of the drawing now shown.
    ''' The AddHandler calls run on every activation, with no RemoveHandler until the document is
    ''' destroyed.
    ''' </summary>
    Private Sub DocsManager_BecameCurrent(ByVal sender As Object, ByVal e As DocumentCollectionEventArgs)
        If e.Document Is Nothing Then
            Exit Sub
        End If
        acDocument = e.Document
        UpdateSetting()
        RemoveHandler acDocument.CommandEnded, AddressOf CommandEndedHandler
        RemoveHandler acDocument.Editor.EnteringQuiescentState, AddressOf onEnteringQuiescentState
        AddHandler acDocument.CommandEnded, AddressOf CommandEndedHandler
        AddHandler acDocument.Editor.EnteringQuiescentState, AddressOf onEnteringQuiescentState

    End Sub
    ''' <summary>
    ''' Same setup as activation, for a newly created or opened drawing: it loads the drawing unit
    ''' and attaches the command and idle handlers to it.
    ''' </summary>
    Private Sub DocsManager_Documentcreated(ByVal sender As Object, ByVal e As DocumentCollectionEventArgs)
        If e.Document Is Nothing Then
            Exit Sub
        End If
        acDocument = e.Document
        UpdateSetting()
        AddHandler acDocument.CommandEnded, AddressOf CommandEndedHandler
        AddHandler acDocument.Editor.EnteringQuiescentState, AddressOf onEnteringQuiescentState
    End Sub
    ''' <summary>
    ''' Detaches handlers from the drawing that is closing. A null reference from either is
    ''' ignored.
    ''' </summary>
    Private Sub DocsManager_DocumentTobeDestroyed(ByVal sender As Object, ByVal e As DocumentCollectionEventArgs)
        Try
            RemoveHandler e.Document.CommandEnded, AddressOf CommandEndedHandler
            RemoveHandler e.Document.Editor.EnteringQuiescentState, AddressOf onEnteringQuiescentState
        Catch ex As System.NullReferenceException
        End Try
    End Sub
    ''' <summary>
    ''' Opens the main customization file and looks up the UpdateConnectorList macro group. It
    ''' creates an "Update ConnectorList" toolbar macro and removes it again, then finds the table
    ''' context menu (alias OBJECT_ACAD_TABLE) and removes any item of that name. Nothing is saved
    ''' back to the file in this method, and message boxes report its progress.
    ''' </summary>
    Public Sub RegisterContextMenu()
        MsgBox("RegisterContextMenu")
        ' MENUNAME holds the path of the main customization file without its extension, so ".cuix"
        ' is appended to open it.
        Dim cuixPath As String = acadApp.GetSystemVariable("MENUNAME") + ".cuix"
        Dim cs As CustomizationSection = New CustomizationSection(cuixPath)
        Dim menuGroup As MenuGroup = cs.MenuGroup
        Dim macroGroup As MacroGroup
        Dim targetName As String = "UpdateConnectorList"
        If cs.MenuGroup.MacroGroups.Contains(targetName) Then
            macroGroup = cs.MenuGroup.FindMacroGroup(targetName)
        End If
        Dim macro1 As MenuMacro = macroGroup.CreateMenuMacro("Update ConnectorList", "UpdateConnectorList ", "", "Update the Connector list table",
                                                  MacroType.ToolbarButton, "tableexp.bmp",
                                                  "RCDATA_ConnectorsList_16", "RCDATA_ConnectorsList_32")

        ' Removal of the just-created macro is attempted, and an AutoCAD runtime error from it is
        ' ignored.
        Try
            macroGroup.MenuMacros.Remove(macro1)

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try

        Dim popMenu As PopMenu = Nothing
        ' Only the first pop menu carrying the OBJECT_ACAD_TABLE alias is used.
        For Each currentPopMenu As PopMenu In menuGroup.PopMenus
            If currentPopMenu.Aliases.Contains("OBJECT_ACAD_TABLE") Then
                popMenu = currentPopMenu
                Exit For
            End If
        Next

        Dim popMenuItemPresent As Boolean = False


        For Each popitem As PopMenuItem In popMenu.PopMenuItems.Cast(Of PopMenuItem)().ToList()
            If popitem.Name = "Update ConnectorList" Then
                popMenuItemPresent = True
                popMenu.PopMenuItems.Remove(popitem)
                MsgBox("Deleted")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads the settings for acDocument through CUtility.ReadData and copies only the drawing unit
    ''' into the shared ImpliedSelection.oDrawingUnit. Every DrawCircle and DrawIcon reads that
    ''' value to choose imperial or metric marker sizes, so it must run for a drawing before its
    ''' markers are sized correctly.
    ''' </summary>
    Public Sub UpdateSetting()
        Dim o1 As Settings = CUtility.ReadData(acDocument)
        ImpliedSelection.oDrawingUnit = o1.DrawingUnit
        o1 = Nothing
    End Sub

    ''' <summary>
    ''' Reloads the drawing unit once an option command ends, so a unit change made there resizes
    ''' markers without reopening the drawing. All other commands fall through and do nothing.
    ''' </summary>
    Private Sub CommandEndedHandler(ByVal sender As Object, ByVal e As CommandEventArgs)
        ' The global command name is upper-cased before the search because the stored list is
        ' upper case. For example, a command ending as "hydrawoptions" becomes "HYDRAWOPTIONS", is
        ' found at position 0, and UpdateSetting runs.
        If OptionCommands.Contains(e.GlobalCommandName.ToUpperInvariant()) Then
            UpdateSetting()
        Else
        End If
    End Sub

    ''' <summary>
    ''' Runs whenever the editor becomes idle. It first clears the shared ids, then stores the ids
    ''' of a pickfirst set made on screen. UpdateConnectorList can then work on tables the user
    ''' picked before typing the command, and SelectConnectorlistTable prompts only when no table
    ''' was preselected.
    ''' </summary>
    Private Sub onEnteringQuiescentState(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            ImpliedSelection.ImpliedSelectedObjIDs = Nothing
            Dim ed As Editor = acadApp.DocumentManager.MdiActiveDocument.Editor
            Dim filValue() As TypedValue = New TypedValue(0) {}
            filValue.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, ConXdataAppName), 0)
            Dim filter As New SelectionFilter(filValue)
            ' SelectImplied returns the pickfirst set without prompting. Its status is OK only
            ' when something is currently selected.
            Dim promptIpSelRes As PromptSelectionResult = ed.SelectImplied
            If promptIpSelRes.Status = PromptStatus.OK Then
                Dim selSet1 As SelectionSet = promptIpSelRes.Value
                ' Only the selection method of the first selected object is checked. A set made
                ' non-graphically is not stored, so the command will prompt instead.
                If selSet1(0).SelectionMethod <> SelectionMethod.NonGraphical Then
                    ImpliedSelection.ImpliedSelectedObjIDs = selSet1.GetObjectIds
                End If
            End If
        Catch ex As System.Exception
        End Try

    End Sub

    ''' <summary>
    ''' Scans rows from the bottom up. For each row it collects the upper-cased text and the
    ''' upper-cased LINEID custom data of column 0 into one list. It returns the LINEID of the first
    ''' row whose text or line id is already in the list, and "" if none repeats. Example,
    ''' bottom-up: row 3 gives "C1" and "L5", so the list is [C1, L5]; row 2 gives "C2" and "L5",
    ''' "L5" is found, and the method returns "L5". A repeat found only through the text on a row
    ''' without LINEID returns "", which the caller reads as no duplicate.
    ''' </summary>
    Private Function ItemIDDuplicatePresent(ByVal mConnectorListTable As Table) As String
        Try
            Dim listItemid As New List(Of String)
            For count As Integer = mConnectorListTable.Rows.Count - 1 To 0 Step -1
                Dim oLineID As String = ""
                Try
                    ' A row whose first cell has no LINEID custom data throws. The error is
                    ' swallowed, and the row is compared by its text alone.
                    oLineID = mConnectorListTable.Cells(count, 0).GetCustomData("LINEID").ToString.ToUpperInvariant
                Catch ex As System.Exception
                End Try
                ' An empty line id is never added to the list. Only the cell text is always
                ' recorded.
                Dim oPartNo As String = mConnectorListTable.Cells(count, 0).Value.ToString.ToUpperInvariant
                If listItemid.Contains(oPartNo) Or listItemid.Contains(oLineID) Then
                    Return oLineID
                Else
                    listItemid.Add(oPartNo)
                    If oLineID <> "" Then
                        listItemid.Add(oLineID)
                    End If
                End If
            Next
        Catch ex As System.Exception
        End Try
        ' Also reached when an unexpected error stops the scan, so a failed check is treated like
        ' a table with no duplicates.
        Return ""
    End Function


    ''' <summary>
    ''' Rebuilds the flagged rows of the selected connector list tables. For each table it checks
    ''' for duplicate line ids and loads the default format for the table's type. It then walks the
    ''' rows bottom-up: rows flagged IsChanged get their cells rewritten from the values stored in
    ''' cell custom data, and rows flagged IsErased are regenerated from the drawing's connections.
    ''' All edits run under one document lock and one transaction, committed once at the end. An
    ''' exception reaching the outer Catch aborts every table's changes.
    ''' </summary>
    <CommandMethod("UpdateConnectorList")>
    Public Sub UpdateConnectorList()
        Dim acDoc As Document = acadApp.DocumentManager.MdiActiveDocument
        Dim myformat As Formats
        Using acDoclock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            Using acTransK As Transaction = acDoc.Database.TransactionManager.StartTransaction()
                Try


                    ' Ensures the shared ids hold the tables to update. It keeps the pickfirst ids
                    ' if one of them is a table, and otherwise prompts. If the prompt is cancelled
                    ' the ids stay Nothing, and the error from looping over them is caught below,
                    ' so the transaction is aborted and nothing changes.
                    SelectConnectorlistTable(acDoc)
                    Dim oIDS() As ObjectId = ImpliedSelection.ImpliedSelectedObjIDs
                    For Each oID As ObjectId In oIDS
                        ' Every selected id is opened for write. Non-table entities in a mixed
                        ' selection are skipped by the type test below.
                        Dim obj As Entity = TryCast(acTransK.GetObject(oID, OpenMode.ForWrite), Entity)
                        Dim mConnectorListTable As Table
                        If TypeOf obj Is Table Then
                            mConnectorListTable = obj
                        Else
                            Continue For
                        End If
                        ' The duplicate check runs before any edit to this table. On a duplicate
                        ' the message is shown and the table loop stops, but tables processed
                        ' earlier are still committed.
                        Dim oLineID As String = ItemIDDuplicatePresent(mConnectorListTable)
                        If oLineID <> "" Then
                            MsgBox(oResManager.GetString("TwoOrMoreConnectorsHaveSameLineID") & ": " & oLineID & ".", MsgBoxStyle.Exclamation, "Update Connector List")
                            Exit For
                        End If
                        ' The TableType custom data on row 0 selects the format.
                        ' ReadConnectorListFormat maps "PipeAndTubeList" to its own list and any
                        ' other value to HoseConnectorList, and the regeneration helpers pass the
                        ' same key to FConnectorsList.
                        Dim TableType As String = mConnectorListTable.Rows(0).GetCustomData("TableType")
                        myformat = ReadConnectorListFormat(TableType)

                        ' A table without the connector list XData is skipped, and the remaining
                        ' tables are still processed.
                        Dim oResBuffer As ResultBuffer = mConnectorListTable.GetXDataForApplication(ConXdataAppName)
                        If oResBuffer Is Nothing Then
                            Continue For
                        End If
                        Try
                            ' IsErasedRowPresent is passed ByRef to the regeneration helpers,
                            ' which set it when they delete or replace rows.
                            ' IsSystemAccessoriesCheck makes the system accessory rebuild run once
                            ' per table, because that rebuild replaces all such rows at once.
                            Dim IsErasedRowPresent As Boolean = False
                            Dim IsSystemAccessoriesCheck As Boolean = False
                            ' Rows are visited from the bottom up. Inserting or deleting rows at
                            ' or below the current index then leaves the indexes of rows not yet
                            ' visited unchanged.
                            For row As Integer = mConnectorListTable.Rows.Count - 1 To 0 Step -1
                                Dim isrowprocessed As Boolean = False
                                Try
                                    Dim oIsChangedVal As String
                                    Dim oColExist As Boolean = True
                                    Try
                                        ' A row with no IsChanged custom data throws here and is
                                        ' skipped by Continue For. Such a row gets neither the
                                        ' changed handling nor the erased handling below.
                                        oIsChangedVal = mConnectorListTable.Rows(row).GetCustomData("IsChanged")
                                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                                        oColExist = False
                                    End Try
                                    If Not oColExist Then
                                        Continue For
                                    Else
                                        ' Only rows flagged TRUE are rewritten. For each column
                                        ' that has ColumnName custom data, the cell's custom data
                                        ' under the upper-cased column name holds the value the
                                        ' cell should show.
                                        If mConnectorListTable.Rows(row).GetCustomData("IsChanged").ToString.ToUpperInvariant = "TRUE" Then
                                            ' The row's quantity is read before its columns; with no
                                            ' quantity column it is 0.
                                            Dim Qty As Integer = 0
                                            For qtyCol As Integer = 0 To mConnectorListTable.Columns.Count - 1
                                                Try
                                                    Dim qtyColumnName As String = mConnectorListTable.Columns(qtyCol).GetCustomData("ColumnName")
                                                    If qtyColumnName.ToUpperInvariant = "QTY" Or qtyColumnName.ToUpperInvariant = "QUANTITY" Then Qty = mConnectorListTable.Cells(row, qtyCol).Value
                                                Catch
                                                End Try
                                            Next
                                            For col As Integer = 0 To mConnectorListTable.Columns.Count - 1
                                                Dim IsNumeric As Boolean = True
                                                Dim oColumnName As String
                                                Try
                                                    ' A column without ColumnName custom data throws,
                                                    ' and the column is skipped. IsNumeric only records
                                                    ' whether the name was found.
                                                    oColumnName = mConnectorListTable.Columns(col).GetCustomData("ColumnName")
                                                Catch
                                                    IsNumeric = False
                                                End Try
                                                If Not IsNumeric Then
                                                    Continue For
                                                Else
                                                    If oColumnName.ToUpperInvariant = "QTY" Or oColumnName.ToUpperInvariant = "QUANTITY" Then
                                                        ' The quantity cell is converted to Integer
                                                        ' implicitly. Text that is not numeric raises an
                                                        ' InvalidCastException, which the row's AutoCAD-only
                                                        ' handler does not catch, so processing of this
                                                        ' table ends at the outer System.Exception handler.
                                                        Qty = mConnectorListTable.Cells(row, col).Value
                                                    Else

                                                    End If
                                                    Dim ovalue As String = String.Empty
                                                    Try
                                                        ' The expected value is read from the cell's own
                                                        ' custom data, keyed by the upper-cased column name,
                                                        ' for example "LENGTH".
                                                        ovalue = mConnectorListTable.Cells(row, col).GetCustomData(oColumnName.ToUpperInvariant)
                                                        ' Cells with DATATYPE 3 hold a per-item number that
                                                        ' is multiplied by the row quantity before
                                                        ' comparing. Example: stored "2.5" with Qty 4 gives
                                                        ' "10". An empty stored value is left as it is.
                                                        If mConnectorListTable.Cells(row, col).GetCustomData("DATATYPE") = 3 Then
                                                            If ovalue.Trim <> "" Then
                                                                ovalue = CDbl(ovalue) * Qty
                                                            End If

                                                        End If
                                                        ' When the format does not show units in the header,
                                                        ' the unit suffix shown in the cell is appended to
                                                        ' the expected value before comparing. The suffix
                                                        ' runs from the last "(" to the end of the cell
                                                        ' text. Example: cell "12.5 (mm)" and stored "12.5"
                                                        ' give the expected value "12.5 (mm)".
                                                        If myformat IsNot Nothing AndAlso Not myformat.HeaderUnit Then
                                                            If mConnectorListTable.Cells(row, col).Value.ToString.Contains("(") Then
                                                                ovalue = ovalue & " " & mConnectorListTable.Cells(row, col).Value.ToString.Remove(0, mConnectorListTable.Cells(row, col).Value.ToString.LastIndexOf("("))
                                                            End If
                                                        End If


                                                        ' Displayed and expected text are compared without
                                                        ' regard to case. Only a difference causes the cell
                                                        ' to be rewritten or the row to be regenerated.
                                                        If mConnectorListTable.Cells(row, col).Value.ToString.ToUpperInvariant <> ovalue.ToUpperInvariant Then
                                                            If (myformat IsNot Nothing) Then
                                                                If myformat.UpperCase Then
                                                                    ovalue = ovalue.ToUpperInvariant
                                                                End If
                                                            End If
                                                            Dim oColor As Integer
                                                            Try
                                                                oColor = mConnectorListTable.Cells(row, col).GetCustomData("CellColor")
                                                            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                                                            End Try
                                                            ' A quantity above one sends the whole row through
                                                            ' CheckForGrouping, which rebuilds it from its
                                                            ' connection handles. A single item only has this
                                                            ' cell replaced by the expected value.
                                                            If Qty > 1 Then
                                                                Call CheckForGrouping(acDoc, mConnectorListTable, row, myformat, IsErasedRowPresent)
                                                            Else
                                                                mConnectorListTable.Cells(row, col).Value = ovalue
                                                            End If
                                                            ' Colour index 0 is ByBlock, so the rewritten text
                                                            ' loses any explicit colour and follows the table.
                                                            mConnectorListTable.Cells(row, col).ContentColor = Color.FromColorIndex(ColorMethod.ByAci, 0)

                                                            ' The format's alignment for this column is applied
                                                            ' to all body cells of the column, so the rewritten
                                                            ' cell matches its neighbours.
                                                            SetAlignmentForAllCell(mConnectorListTable, GetAlignment(myformat, oColumnName), col)
                                                        End If
                                                        ' A cell whose first content is coloured pure red is
                                                        ' blanked after the comparison, whatever its value.
                                                        If mConnectorListTable.Cells(row, col).Contents(0).ContentColor = Color.FromColor(System.Drawing.Color.Red) Then
                                                            mConnectorListTable.Cells(row, col).Value = ""
                                                        End If
                                                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                                                    End Try
                                                End If
                                            Next
                                            ' Clearing the flag stops every overrule from drawing
                                            ' the marker on this row. isrowprocessed keeps the
                                            ' erased handling below from running on the same row.
                                            mConnectorListTable.Rows(row).SetCustomData("IsChanged", "False")
                                            isrowprocessed = True
                                        End If
                                    End If
                                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                                End Try


                                Try
                                    ' Erased handling applies only to rows not rewritten above. A
                                    ' row carrying both flags is treated as changed.
                                    If (Not isrowprocessed) Then
                                        If Not (mConnectorListTable.Rows(row).GetCustomData("IsErased") Is Nothing) Then
                                            If mConnectorListTable.Rows(row).GetCustomData("IsErased").ToString.ToUpperInvariant = "TRUE" Then
                                                ' This column loop always leaves after its first
                                                ' pass through the Exit For at its end. The
                                                ' Handle-based regeneration therefore runs once per
                                                ' erased row, and the alignment step uses column 0
                                                ' only.
                                                For col As Integer = 0 To mConnectorListTable.Columns.Count - 1
                                                    Dim oColor As Integer = 0
                                                    Try
                                                        oColor = mConnectorListTable.Cells(row, col).GetCustomData("CellColor")
                                                    Catch ex2 As Autodesk.AutoCAD.Runtime.Exception
                                                    End Try
                                                    ' The row's Handle custom data selects the rebuild.
                                                    ' SYSACCESSORY rows rebuild the whole system
                                                    ' accessory block once per table. Other ACCESSORY
                                                    ' rows rebuild the component accessories for their
                                                    ' owners in place. All other rows regenerate from
                                                    ' their connection handles. The SYSACCESSORY test
                                                    ' must come first because those handles also contain
                                                    ' "ACCESSORY".
                                                    If mConnectorListTable.Rows(row).GetCustomData("Handle").ToString.ToUpperInvariant.Contains("SYSACCESSORY") Then
                                                        If Not IsSystemAccessoriesCheck Then
                                                            Call UpdateSystemAccessoriesForErased(mConnectorListTable, myformat)
                                                            IsSystemAccessoriesCheck = True
                                                            IsErasedRowPresent = True
                                                        End If
                                                    ElseIf mConnectorListTable.Rows(row).GetCustomData("Handle").ToString.ToUpperInvariant.Contains("ACCESSORY") Then
                                                        Call UpdateCompAccessoriesForErased(mConnectorListTable, myformat, acDoc, row, IsErasedRowPresent)
                                                        ' The helper adjusted row through ByRef for the rows
                                                        ' it deleted and inserted. Adding one here cancels
                                                        ' the Step -1 of the loop, so the next pass resumes
                                                        ' at the index the helper left.
                                                        row = row + 1
                                                    Else
                                                        Call CheckForGrouping(acDoc, mConnectorListTable, row, myformat, IsErasedRowPresent)
                                                    End If
                                                    Dim IsNumeric As Boolean = True
                                                    Dim oColumnName As String
                                                    Try
                                                        oColumnName = mConnectorListTable.Columns(col).GetCustomData("ColumnName")
                                                    Catch
                                                        IsNumeric = False
                                                    End Try
                                                    If IsNumeric Then
                                                        SetAlignmentForAllCell(mConnectorListTable, GetAlignment(myformat, oColumnName), col)
                                                    End If
                                                    Exit For
                                                Next
                                                ' The erased flag is cleared only when the last
                                                ' helper call reported no row replacement, so a row
                                                ' that could not be rebuilt loses its marker. Rows
                                                ' the helpers insert never carry IsErased data.
                                                If Not IsErasedRowPresent Then
                                                    Try
                                                        mConnectorListTable.Rows(row).SetCustomData("IsErased", "False")
                                                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                                                    End Try
                                                End If

                                            End If
                                        End If
                                    End If
                                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                                End Try

                            Next
                            ' Once all rows are processed, the table's XData for this application
                            ' is replaced by the application name plus one 1040 entry. Assigning
                            ' XData that starts with a 1001 name replaces only that application's
                            ' data.
                            Dim oResBuff As New ResultBuffer
                            oResBuff.Add(New TypedValue(1001, ConXdataAppName))
                            oResBuff.Add(New TypedValue(1040, True))
                            mConnectorListTable.XData = oResBuff
                        Catch ex As System.Exception
                            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Update Connector List")
                        End Try
                    Next
                    ' One commit covers every table processed in this run, including tables
                    ' handled before a duplicate stopped the loop.
                    acTransK.Commit()
                Catch
                    acTransK.Abort()
                End Try
            End Using
        End Using
        ' Clears the shared ids so the next run does not reuse a stale selection. The idle handler
        ' will set them again from the next pickfirst set.
        ImpliedSelection.ImpliedSelectedObjIDs = Nothing

    End Sub
    ''' <summary>
    ''' Deserializes ListSettings from the lists settings file named by CUtility on every call. It
    ''' picks the format list for the table type and returns the Formats entry whose trimmed Name
    ''' equals the list's trimmed DefaultFormat. It returns Nothing when the list has no Format
    ''' array or no entry matches.
    ''' </summary>
    Public Function ReadConnectorListFormat(ByVal table As String) As Formats
        Dim Setting As ListSettings
        Dim listSettingsFile As String

        Dim s As XmlSerializer = New XmlSerializer(GetType(ListSettings))
        Dim utl1 As New CUtility
        listSettingsFile = utl1.ListsSettingsFile
        utl1 = Nothing
        Dim sr As New StreamReader(listSettingsFile)
        Try
            Setting = CType(s.Deserialize(sr), ListSettings)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Return Nothing
        Finally
            sr.Close()
        End Try

        Dim listname As String
        ' The table type is compared exactly and with case. Any other text, including
        ' "pipeandtubelist" or an empty type, falls back to HoseConnectorList.
        If table = "PipeAndTubeList" Then
            listname = "PipeAndTubeList"
        Else
            listname = "HoseConnectorList"
        End If

        If Setting.Lists.Formats(listname).Format Is Nothing Then
            Return Nothing
        Else
            Dim defaultName As String
            defaultName = Setting.Lists.Formats(listname).DefaultFormat
            Dim foundformat As Formats()
            foundformat = Setting.Lists.Formats(listname).Format
            ' Formats are scanned in file order, and the first one whose name matches the default
            ' after trimming is returned. Names are compared with case.
            For findex As Integer = 0 To foundformat.Length - 1
                If foundformat(findex).Name.Trim = defaultName.Trim Then
                    Return foundformat(findex)
                End If
            Next
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Keeps the pickfirst ids if at least one of them is a Table. Otherwise it prompts with a
    ''' selection filtered to objects carrying the connector list XData, repeating until the user
    ''' confirms or cancels. The chosen ids go into ImpliedSelection.ImpliedSelectedObjIDs for
    ''' UpdateConnectorList. The transaction here is used only to read entity types.
    ''' </summary>
    Private Sub SelectConnectorlistTable(ByVal acdoc As Document)

        ' Start a transaction
        Using acTr As Transaction = acdoc.Database.TransactionManager.StartTransaction
            Dim itemselected As Boolean = False
            Try
                If (ImpliedSelection.ImpliedSelectedObjIDs IsNot Nothing) Then
                    If (ImpliedSelection.ImpliedSelectedObjIDs.Length > 0) Then
                        ' One table in the pickfirst set is enough to accept the whole set. The
                        ' caller skips the non-table ids.
                        For Each selobjid As ObjectId In ImpliedSelection.ImpliedSelectedObjIDs
                            Dim acEntity As Entity = acTr.GetObject(selobjid, OpenMode.ForRead)
                            If TypeOf acEntity Is Table Then
                                itemselected = True
                                Exit For
                            End If
                        Next
                    End If
                End If
                If itemselected = False Then
                    Dim isescaped As Boolean = False
                    Dim SelectionCompleted As Boolean = False
                    Dim oResManager As New VestLocalization.ResManager
                    ' The prompt repeats for any status other than OK or Cancel. Cancel ends the
                    ' loop and leaves the shared ids as they were.
                    While Not SelectionCompleted And Not isescaped
                        Dim filValue() As TypedValue = New TypedValue(0) {}
                        filValue.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, ConXdataAppName), 0)
                        Dim filter As New SelectionFilter(filValue)
                        Dim promptEntOpts As New PromptEntityOptions(vbCrLf & oResManager.GetString("SelectConnectorlistTable"))
                        promptEntOpts.SetRejectMessage(oResManager.GetString("InvalidSelection"))
                        promptEntOpts.AddAllowedClass(GetType(Table), True)
                        ' The XData filter lets only objects carrying the connector list
                        ' application be picked. Other tables in the drawing cannot be selected
                        ' this way.
                        Dim objSelRes As PromptSelectionResult = acdoc.Editor.GetSelection(filter)
                        If objSelRes.Status = PromptStatus.OK Then

                            ImpliedSelection.ImpliedSelectedObjIDs = objSelRes.Value.GetObjectIds
                            SelectionCompleted = True

                        ElseIf objSelRes.Status = PromptStatus.Cancel Then
                            isescaped = True
                        End If
                    End While
                    oResManager = Nothing
                End If
                ' Commit the changes made
                acTr.Commit()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                acTr.Abort()
            End Try

        End Using
    End Sub


    ''' <summary>
    ''' Regenerates one list row from the drawing. It splits the row's Handle custom data into
    ''' handles and resolves each to an ObjectId, mapped through FindMatchingHandle. FConnectorsList
    ''' then builds fresh rows for those objects, which are inserted above the old row before the
    ''' old row is deleted. It returns the number of rows inserted. IsErasedRow reports whether the
    ''' row was deleted or replaced. If no handle resolves, the row is simply deleted.
    ''' </summary>
    Private Function CheckForGrouping(ByVal acdoc As Document, ByRef mConnectorListTable As Table, ByVal oRowNo As Integer, ByVal oFormat As Formats, ByRef IsErasedRow As Boolean) As Integer
        IsErasedRow = False
        Dim myRow As Row = mConnectorListTable.Rows.Item(oRowNo)
        ' Handle data holds groups split by ";", each holding handles split by ",", with "KEY"
        ' stripped. Example: "KEY123,KEY456;KEY789" yields 123, 456 and 789, each read as a Long
        ' for a database handle.
        Dim ohandle() As String = myRow.GetCustomData("Handle").ToString.Split(";")
        Dim UpdatedDataTable As New System.Data.DataTable
        Dim mObjects As New ObjectIdCollection
        For handleIndex As Integer = 0 To ohandle.Length - 1
            Dim arrHandleSplit() As String = ohandle(handleIndex).Split(",")
            For handleSplitIndex As Integer = 0 To arrHandleSplit.Length - 1
                Dim myhand As String = arrHandleSplit(handleSplitIndex).ToUpperInvariant.Replace("KEY", "")
                Dim oConLineOid As ObjectId
                Try
                    ' GetObjectId is asked not to create a missing handle. Text that does not
                    ' parse, or a handle not in the database, raises an error that is ignored, and
                    ' no new id is taken from it. An erased line, whose handle resolves until the
                    ' drawing is saved, is passed over as well.
                    oConLineOid = acdoc.Database.GetObjectId(False, New Handle(CLng(myhand)), Nothing)
                Catch ex As System.Exception
                End Try
                If Not oConLineOid.IsNull AndAlso Not oConLineOid.IsErased Then
                    If Not mObjects.Contains(oConLineOid) Then
                        ' The id added is the one returned by FindMatchingHandle when it finds a
                        ' linked line, else the id resolved from the handle. The Contains test
                        ' above checks the resolved id.
                        Dim oMatchedOid As ObjectId = FindMatchingHandle(oConLineOid)
                        If Not oMatchedOid.IsNull Then oConLineOid = oMatchedOid
                        mObjects.Add(oConLineOid)
                    End If
                End If
            Next
        Next

        Dim rowcount As Integer = 0
        IsErasedRow = False
        Dim oFileLoaded As Boolean = False
        Dim IsRowNoUpdated As Boolean = False
        ' IsColumnDeleted is never set, so the deletion below depends only on whether any id was
        ' collected.
        Dim IsColumnDeleted As Boolean = False

        oFileLoaded = True

        If mObjects.Count = 0 And Not IsColumnDeleted Then
            ' No surviving connection means the row is dropped. The caller sees a replacement by
            ' zero rows.
            mConnectorListTable.DeleteRows(oRowNo, 1)
            IsErasedRow = True
            Return rowcount
        End If
        ' The resource manager is set on FConnectorsList before construction.
        ' CreateConnectorListForSelectedItems, keyed by the header row's TableType, returns one
        ' DataTable row per generated list row, with a "Name" column that carries the new Handle
        ' text.
        FConnectorsList.SetResourceManager(oResManager)
        Dim fcon As New FConnectorsList(mObjects)
        Dim TableType As String = mConnectorListTable.Rows(0).GetCustomData("TableType")
        UpdatedDataTable = fcon.CreateConnectorListForSelectedItems(TableType)
        fcon = Nothing
        Try
            For Each tablerow As System.Data.DataRow In UpdatedDataTable.Rows
                ' Each generated row is inserted at oRowNo with the old row's height, pushing the
                ' old row down, and oRowNo then advances past it. Example: old row at 5 with two
                ' generated rows gives inserts at 5 and 6, leaving the old row at 7 to be deleted.
                mConnectorListTable.InsertRows(oRowNo, myRow.Height, 1)
                mConnectorListTable.Rows(oRowNo).SetCustomData("Handle", tablerow("Name").ToString.ToUpperInvariant)
                mConnectorListTable.Rows(oRowNo).SetCustomData("IsChanged", "False")
                rowcount = rowcount + 1
                ' The last DataTable column is not copied because the loop stops one short. The
                ' Name column is skipped, table columns with no match return -1 and are ignored,
                ' and empty values leave the new cell blank.
                For col As Integer = 0 To UpdatedDataTable.Columns.Count - 2

                    If UpdatedDataTable.Columns(col).ColumnName.ToUpperInvariant <> "Name".ToUpperInvariant Then
                        Dim colindex As Integer = GetConnectorListColIndex(UpdatedDataTable.Columns(col).ColumnName, mConnectorListTable)
                        If colindex <> -1 Then
                            If tablerow(col).ToString <> "" Then
                                ' UpperCase in the format upper-cases generated text in the same
                                ' way the changed-cell path does.
                                If oFormat IsNot Nothing AndAlso oFormat.UpperCase Then
                                    mConnectorListTable.Cells(oRowNo, colindex).Value = tablerow(col).ToString.ToUpperInvariant
                                Else
                                    mConnectorListTable.Cells(oRowNo, colindex).Value = tablerow(col)
                                End If
                                SetAlignmentForAllCell(mConnectorListTable, GetAlignment(oFormat, UpdatedDataTable.Columns(col).ColumnName), colindex)
                            End If
                        End If
                    End If

                Next
                oRowNo = oRowNo + 1
            Next
            ' The old row now sits just below the inserted rows and is removed. Setting the flag
            ' tells the caller that this index now holds a new row.
            mConnectorListTable.DeleteRows(oRowNo, 1)
            IsErasedRow = True
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try

        Return rowcount
    End Function
    ''' <summary>
    ''' Takes a connection line id and looks for the line that continues it across a hose or a
    ''' jumping reference. With no jumping reference at either end, it finds the hose symbol at the
    ''' line's ends and returns the other polyline crossing the first hose. Otherwise it reads the
    ''' jumping reference tag and scans the drawing's other jumping reference blocks. It runs its
    ''' own transaction, and callers receive ObjectId.Null when nothing is assigned.
    ''' </summary>
    Private Function FindMatchingHandle(ByVal ConlineID As ObjectId) As Object
        'JumpingReference
        Dim acDoc As Document = acadApp.DocumentManager.MdiActiveDocument
        Dim acTrans As Transaction
        ' This transaction starts while the caller's transaction is open and is disposed in
        ' Finally whatever path is taken. It only reads objects.
        acTrans = acDoc.TransactionManager.StartTransaction()
        Dim CableLine As New Polyline
        Dim CableLineID As ObjectId
        CableLineID = Nothing

        Dim oConnection As HyDrawCAD_Connections.Connection
        oConnection = HyDrawCAD_Connections.ConnectionsManager.GetConnection(acDoc, ConlineID)

        ' The result is non-null when either end symbol of the connection carries JumpingReference
        ' XData, and that choice decides which search below runs.
        Dim JumpRefBlockID As ObjectId = GetConnectionJumpingReference(acDoc, acTrans, oConnection)
        Try
            'To find hose
            If JumpRefBlockID.IsNull Then
                Dim HoseAssemblyList As List(Of ObjectId)
                Dim alloconnections As Dictionary(Of ObjectId, HyDrawCAD_Connections.Connection)
                alloconnections = HyDrawCAD_Connections.ConnectionsManager.GetAllConnections(acDoc)
                ' The connection is fetched again from the full connection dictionary. The
                ' dictionary indexer throws if the line is not a known connection.
                oConnection = alloconnections(ConlineID)
                Dim symprop As New SymbolProperty(acDoc)
                HoseAssemblyList = ConnectedHoseAssemblyList(oConnection, symprop, acTrans)
                ' Only the first hose found at the line's ends is used. ConnectedHoseAssemblyList
                ' lists the start side first.
                If HoseAssemblyList.Count > 0 Then
                    CableLine = LineConnectedtoHose(acDoc, ConlineID, HoseAssemblyList(0))
                    If CableLine IsNot Nothing Then
                        CableLineID = CableLine.ObjectId
                    End If
                End If

            Else
                Try

                    Dim oBlkRef1 As BlockReference

                    oBlkRef1 = CType(acTrans.GetObject(JumpRefBlockID, OpenMode.ForRead), BlockReference)
                    Dim picktag As String = ""
                    ' The tag is the first 1000 string value in the block's JumpingReference
                    ' XData. A block without such a value leaves the tag empty and skips the scan.
                    Dim oResultBuffer As ResultBuffer = oBlkRef1.GetXDataForApplication("JumpingReference")
                    If Not (oResultBuffer Is Nothing) Then
                        Dim index1 As Integer = 0
                        Dim oResultBufferenumerator As ResultBufferEnumerator = oResultBuffer.GetEnumerator()

                        While oResultBufferenumerator.MoveNext()
                            Dim typedValue1 As TypedValue = oResultBufferenumerator.Current
                            index1 = index1 + 1
                            If typedValue1.TypeCode = 1000 Then
                                picktag = typedValue1.Value.ToString
                                Exit While

                            End If
                        End While

                    End If

                    If picktag <> "" Then
                        Dim IsnextConn As Boolean = False
                        Dim ConnJumpID() As ObjectId

                        ' The filter keeps block references (DXF type INSERT) that carry
                        ' JumpingReference XData. SelectAll applies it to the whole drawing
                        ' without prompting.
                        Dim filValue1() As TypedValue = New TypedValue(1) {}
                        filValue1.SetValue(New TypedValue(DxfCode.Start, "INSERT"), 0)
                        filValue1.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "JumpingReference"), 1)
                        Dim jumpingconlineID As String = ""
                        Dim filter1 As New SelectionFilter(filValue1)
                        Dim promptselectionres As PromptSelectionResult = acDoc.Editor.SelectAll(filter1)
                        Dim prmptSelSet As SelectionSet
                        prmptSelSet = promptselectionres.Value

                        If promptselectionres.Status = PromptStatus.OK Then
                            prmptSelSet = promptselectionres.Value
                            If prmptSelSet IsNot Nothing Then
                                ConnJumpID = prmptSelSet.GetObjectIds
                                For Each selid As ObjectId In ConnJumpID
                                    ' The jumping reference found at this line's own end is
                                    ' excluded from the scan.
                                    If selid <> JumpRefBlockID Then
                                        IsnextConn = True
                                        Dim tempjumpingconlineID As String = ""
                                        oBlkRef1 = CType(acTrans.GetObject(selid, OpenMode.ForRead), BlockReference)
                                        oResultBuffer = oBlkRef1.GetXDataForApplication("JumpingReference")
                                        If Not (oResultBuffer Is Nothing) Then
                                            Dim index1 As Integer = 0
                                            Dim oResultBufferenumerator As ResultBufferEnumerator = oResultBuffer.GetEnumerator()
                                            While oResultBufferenumerator.MoveNext()
                                                Dim typedValue1 As TypedValue = oResultBufferenumerator.Current
                                                index1 = index1 + 1
                                                ' The XData is read by position, counting the
                                                ' application name entry as the first. The second
                                                ' entry must equal the tag, or the block is
                                                ' rejected, and the seventh entry supplies the
                                                ' linked line id text.
                                                If index1 = 2 Then
                                                    If picktag <> typedValue1.Value.ToString Then
                                                        IsnextConn = False
                                                        Exit While
                                                    End If
                                                ElseIf index1 = 7 Then
                                                    jumpingconlineID = typedValue1.Value
                                                    Exit While
                                                End If
                                            End While
                                            If IsnextConn And jumpingconlineID <> "" Then
                                                CableLine = acTrans.GetObject(acDoc.Database.GetObjectId(False, New Handle(CLng(jumpingconlineID)), 0), OpenMode.ForRead)
                                                If CableLine.ObjectId <> oConnection.ObjectId Then
                                                    CableLineID = CableLine.ObjectId
                                                    Exit For
                                                End If
                                            End If
                                        End If
                                    End If

                                Next
                            End If
                        End If
                    End If

                    acTrans.Commit()
                Catch ex As System.Exception
                End Try
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try

        Return CableLineID
    End Function

    ''' <summary>
    ''' Gathers the symbols attached at the end and the start of the connection, end first. It
    ''' returns the first one whose block reference carries JumpingReference XData, or ObjectId.Null
    ''' if none does. A symbol that is not a block reference makes the cast fail, and that error
    ''' also yields Null.
    ''' </summary>
    Private Function GetConnectionJumpingReference(ByVal acDocument As Document, ByVal acTrans As Transaction, ByVal oConnection As HyDrawCAD_Connections.Connection) As ObjectId
        Try
            Dim oconids As New ObjectIdCollection
            If (oConnection.isEndContsToSymbol) Then
                oconids.Add(oConnection.EndConnectedToSymbolID)
            End If
            If (oConnection.isStartContsToSymbol) Then
                oconids.Add(oConnection.StartConnectedToSymbolID)
            End If
            For Each oid As ObjectId In oconids
                If Not oid.IsNull Then
                    Dim oblock As BlockReference
                    oblock = CType(acTrans.GetObject(oid, OpenMode.ForRead), BlockReference)
                    Dim oResultBuffer As ResultBuffer = oblock.GetXDataForApplication("JumpingReference")
                    If oResultBuffer IsNot Nothing Then
                        Return oid
                    End If
                End If
            Next
        Catch ex As System.Exception
        End Try
        Return ObjectId.Null
    End Function


    ''' <summary>
    ''' Gathers the symbols at the start and end of the connection, in that order, and keeps the
    ''' block references that SymbolProperty.IsHose reports as hoses. An empty list means neither
    ''' end meets a hose.
    ''' </summary>
    Private Function ConnectedHoseAssemblyList(ByVal ocon As HyDrawCAD_Connections.Connection, ByVal osymprop As SymbolProperty, ByVal acTrans As Transaction) As List(Of ObjectId)
        Dim cabletopipestruct As Boolean = False
        Dim HoseCableAssemblyList As New List(Of ObjectId)
        Dim InsertBlockIDs As New ObjectIdCollection
        If ocon.isStartContsToSymbol Then
            InsertBlockIDs.Add(ocon.StartConnectedToSymbolID)
        End If
        If ocon.isEndContsToSymbol Then
            InsertBlockIDs.Add(ocon.EndConnectedToSymbolID)
        End If
        For Each oID As ObjectId In InsertBlockIDs
            Dim oInsert1 = CType(acTrans.GetObject(oID, OpenMode.ForRead), Entity)
            If TypeOf (oInsert1) Is BlockReference Then
                If osymprop.IsHose(oInsert1) Then
                    HoseCableAssemblyList.Add(oInsert1.ObjectId)
                End If
            End If
        Next
        Return HoseCableAssemblyList
    End Function

    ''' <summary>
    ''' Finds the polyline that runs out of the other side of a hose symbol. It gets the candidates
    ''' near the hose through CCommand.SelectPolygonCrossing and returns the first polyline, other
    ''' than the source line, that actually intersects the hose block. It returns Nothing when none
    ''' does. It takes its own document lock and an open-close transaction, and the caller only
    ''' reads the returned object's ObjectId.
    ''' </summary>
    Private Function LineConnectedtoHose(ByVal acDocument As Document, ByVal SourcePolyID As ObjectId, ByVal HoseID As ObjectId) As Polyline
        Dim HoseConnectedLine As Polyline
        Dim ocommand As CCommand
        Using acDoclock As DocumentLock = acDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            Using acTrans As OpenCloseTransaction = acDocument.Database.TransactionManager.StartOpenCloseTransaction()
                Try
                    ocommand = New CCommand
                    Dim pselset As ObjectIdCollection
                    pselset = ocommand.SelectPolygonCrossing(HoseID)
                    Dim oHoseblock As BlockReference = CType(acTrans.GetObject(HoseID, OpenMode.ForRead), BlockReference)
                    For Each soid As ObjectId In pselset
                        Dim oPolyline As Polyline
                        Dim oent As Entity
                        oent = CType(acTrans.GetObject(soid, OpenMode.ForRead), Entity)
                        If TypeOf (oent) Is Polyline Then
                            oPolyline = oent
                            Dim gs As IntPtr = New IntPtr(0)
                            Dim gs1 As IntPtr = New IntPtr(0)

                            Dim intpoint3D As New Point3dCollection
                            ' Intersect.OnBothOperands counts only points that lie on both the
                            ' hose block and the polyline, so a polyline that is merely inside the
                            ' crossing window is not taken. The two zero pointers pass no graphics
                            ' markers.
                            oHoseblock.IntersectWith(oPolyline, Intersect.OnBothOperands, intpoint3D, gs, gs1)
                            If (intpoint3D.Count > 0 And soid <> SourcePolyID) Then
                                HoseConnectedLine = oPolyline
                                Exit For
                            End If
                        End If
                    Next
                    acTrans.Commit()
                Catch
                    acTrans.Abort()
                Finally
                    ocommand = Nothing
                End Try
            End Using
        End Using
        Return HoseConnectedLine
    End Function
    ''' <summary>
    ''' Maps a DataTable column name to a table column by comparing it, ignoring case, with each
    ''' column's ColumnName custom data. It returns -1 when no column matches, and callers skip that
    ''' value.
    ''' </summary>
    Private Function GetConnectorListColIndex(ByVal ColName As String, ByVal mConnectorListTable As Table) As Integer
        For index As Integer = 0 To mConnectorListTable.Columns.Count - 1
            Dim oColumnName As String = ""
            Try
                oColumnName = mConnectorListTable.Columns.Item(index).GetCustomData("ColumnName")
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
            End Try
            If ColName.ToUpperInvariant = oColumnName.ToUpperInvariant Then
                Return index
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Finds the format column whose InternalName matches, ignoring case, and maps its ColAlignment
    ''' to a middle-row alignment. Only the exact texts "Left", "Center" and "Right" are recognised.
    ''' Anything else, such as "right" or a column not in the format, gives MiddleLeft.
    ''' </summary>
    Private Function GetAlignment(ByVal Format As Formats, ByVal ColName As String) As CellAlignment
        Dim oalignStr As String = String.Empty
        If Format Is Nothing Then Return CellAlignment.MiddleLeft
        For colcount As Integer = 0 To Format.Columns.Length - 1
            If Format.Columns(colcount).InternalName.ToUpperInvariant = ColName.ToUpperInvariant Then
                oalignStr = Format.Columns(colcount).ColAlignment
                Exit For
            End If
        Next
        Select Case oalignStr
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
    ''' Applies one alignment to the body cells of a column without touching the header. With a
    ''' "_HEADER" style on row 0 it sets rows 1 to the last. With it on the last row it sets rows 0
    ''' to the second last. Otherwise it sets the whole column. Example: six rows with the header on
    ''' top sets rows 1 to 5.
    ''' </summary>
    Private Sub SetAlignmentForAllCell(ByRef ConnectorsListTable As Table, ByVal oAlignment As CellAlignment, ByVal ColumnNumber As Integer)
        Try
            If ConnectorsListTable.Rows(0).Style = "_HEADER" Then
                For RowIndex As Integer = 1 To ConnectorsListTable.Rows.Count - 1
                    ConnectorsListTable.Cells(RowIndex, ColumnNumber).Alignment = oAlignment
                Next
            ElseIf ConnectorsListTable.Rows(ConnectorsListTable.Rows.Count - 1).Style = "_HEADER" Then
                For RowIndex As Integer = 0 To ConnectorsListTable.Rows.Count - 2
                    ConnectorsListTable.Cells(RowIndex, ColumnNumber).Alignment = oAlignment
                Next
            Else
                ConnectorsListTable.Columns(ColumnNumber).Alignment = oAlignment
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds every system accessory row of the table at once. FConnectorsList is constructed
    ''' with Nothing instead of an object collection and generates the rows for the table type. All
    ''' rows whose Handle contains "SYSACCESSORY" are deleted bottom-up, and the generated rows are
    ''' appended after the last row with height 0.25. Each new row gets its values, alignment,
    ''' Handle from the Name column and IsChanged set to False.
    ''' </summary>
    Private Sub UpdateSystemAccessoriesForErased(ByRef mConnectorListTable As Table, ByVal oFormat As Formats)
        Dim UpdatedDataTable As New System.Data.DataTable
        FConnectorsList.SetResourceManager(oResManager)
        Dim fcon As New FConnectorsList(Nothing)
        Dim TableType As String = mConnectorListTable.Rows(0).GetCustomData("TableType")
        UpdatedDataTable = fcon.CreateConnectorListForSelectedItems(TableType)
        fcon = Nothing
        Try
            For RowIndex As Integer = mConnectorListTable.Rows.Count - 1 To 0 Step -1
                Try
                    ' A row without Handle custom data throws and is skipped by the per-row
                    ' handler, so title and header rows survive.
                    If mConnectorListTable.Rows(RowIndex).GetCustomData("Handle").ToString.ToUpperInvariant.Contains("SYSACCESSORY") Then
                        mConnectorListTable.DeleteRows(RowIndex, 1)
                    End If
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                End Try

            Next
            ' Appending starts at the current row count, so the regenerated block always follows
            ' the last existing row rather than returning to the deleted rows' positions.
            Dim rowcount As Integer = mConnectorListTable.Rows.Count
            For Each tablerow As System.Data.DataRow In UpdatedDataTable.Rows
                mConnectorListTable.InsertRows(rowcount, 0.25, 1)
                For col As Integer = 0 To UpdatedDataTable.Columns.Count - 2
                    If UpdatedDataTable.Columns(col).ColumnName.ToUpperInvariant <> "Name".ToUpperInvariant Then
                        Dim colindex As Integer = GetConnectorListColIndex(UpdatedDataTable.Columns(col).ColumnName, mConnectorListTable)
                        If colindex <> -1 Then
                            If tablerow(col).ToString <> "" Then
                                If oFormat IsNot Nothing AndAlso oFormat.UpperCase Then
                                    mConnectorListTable.Cells(rowcount, colindex).Value = tablerow(col).ToString.ToUpperInvariant
                                Else
                                    mConnectorListTable.Cells(rowcount, colindex).Value = tablerow(col)
                                End If
                                mConnectorListTable.Cells(rowcount, colindex).Alignment = GetAlignment(oFormat, UpdatedDataTable.Columns(col).ColumnName)
                            End If
                        End If
                    Else
                        ' Unlike CheckForGrouping, the Name column is handled inside the copy
                        ' loop. That happens only when Name is not the last DataTable column,
                        ' which the loop never reaches.
                        mConnectorListTable.Rows(rowcount).SetCustomData("Handle", tablerow(col).ToString.ToUpperInvariant)
                        mConnectorListTable.Rows(rowcount).SetCustomData("IsChanged", "False")
                    End If
                Next
                rowcount = rowcount + 1
            Next
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the component accessory rows for the owners named in the current row's Handle. Each
    ''' ";" group is split at "_" and its first part, with "KEY" stripped, is the owner handle; for
    ''' example "KEY451_X" gives 451. Every row whose Handle contains both "ACCESSORY" and that
    ''' owner's whole "KEY451_" entry is deleted, with oRowNo decremented for each deletion at or above it. Fresh rows for the
    ''' resolved owners are then inserted at oRowNo. oRowNo is ByRef, so the caller resumes from the
    ''' adjusted index.
    ''' </summary>
    Private Sub UpdateCompAccessoriesForErased(ByRef mConnectorListTable As Table, ByVal oFormat As Formats, ByVal acdoc As Document, ByRef oRowNo As Integer, ByRef IsErasedRow As Boolean)
        Dim myRow As Row = mConnectorListTable.Rows.Item(oRowNo)
        Dim ohandle() As String = myRow.GetCustomData("Handle").ToString.Split(";")
        Dim mObjects As New ObjectIdCollection
        Dim UpdatedDataTable As New System.Data.DataTable
        IsErasedRow = False
        For handleIndex As Integer = 0 To ohandle.Length - 1
            Dim arrHandleSplit() As String = ohandle(handleIndex).Split("_")
            Dim myhand As String = arrHandleSplit(0).ToUpperInvariant.Replace("KEY", "")
            Dim oConLineOid As ObjectId
            Try
                oConLineOid = acdoc.Database.GetObjectId(False, New Handle(CLng(myhand)), Nothing)
            Catch ex As System.Exception
            End Try
            If Not oConLineOid.IsNull Then
                If Not mObjects.Contains(oConLineOid) Then
                    mObjects.Add(oConLineOid)
                    ' The scan runs bottom-up over the whole table, so rows above and below the
                    ' current one that belong to the same owner are all removed.
                    For compindex As Integer = mConnectorListTable.Rows.Count - 1 To 0 Step -1
                        Try
                            If (mConnectorListTable.Rows(compindex).GetCustomData("Handle").ToString.ToUpperInvariant.Contains("ACCESSORY")) And (mConnectorListTable.Rows(compindex).GetCustomData("Handle").ToString.ToUpperInvariant.Contains("KEY" & myhand & "_")) Then
                                mConnectorListTable.DeleteRows(compindex, 1)
                                IsErasedRow = True
                                If compindex <= oRowNo Then oRowNo = oRowNo - 1
                            End If
                        Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        End Try
                    Next
                End If
            End If
        Next
        ' When no owner handle resolves, the current row is deleted outright and reported as
        ' erased.
        If mObjects.Count = 0 Then
            mConnectorListTable.DeleteRows(oRowNo, 1)
            IsErasedRow = True
        End If

        FConnectorsList.SetResourceManager(oResManager)
        Dim fcon As New FConnectorsList(mObjects)
        Dim TableType As String = mConnectorListTable.Rows(0).GetCustomData("TableType")
        UpdatedDataTable = fcon.CreateConnectorListForSelectedItems(TableType)
        fcon = Nothing
        Try

            For Each tablerow As System.Data.DataRow In UpdatedDataTable.Rows

                ' Generated rows are inserted downward from oRowNo with a fixed height of 0.25,
                ' not the old row's height, and oRowNo ends just below the last inserted row.
                mConnectorListTable.InsertRows(oRowNo, 0.25, 1)
                For col As Integer = 0 To UpdatedDataTable.Columns.Count - 2
                    If UpdatedDataTable.Columns(col).ColumnName.ToUpperInvariant <> "Name".ToUpperInvariant Then
                        Dim colindex As Integer = GetConnectorListColIndex(UpdatedDataTable.Columns(col).ColumnName, mConnectorListTable)
                        If colindex <> -1 Then
                            If tablerow(col).ToString <> "" Then
                                If oFormat IsNot Nothing AndAlso oFormat.UpperCase Then
                                    mConnectorListTable.Cells(oRowNo, colindex).Value = tablerow(col).ToString.ToUpperInvariant
                                Else
                                    mConnectorListTable.Cells(oRowNo, colindex).Value = tablerow(col)
                                End If
                                mConnectorListTable.Cells(oRowNo, colindex).Alignment = GetAlignment(oFormat, UpdatedDataTable.Columns(col).ColumnName)
                            End If
                        End If
                    Else
                        mConnectorListTable.Rows(oRowNo).SetCustomData("Handle", tablerow(col).ToString.ToUpperInvariant)
                        mConnectorListTable.Rows(oRowNo).SetCustomData("IsChanged", "False")
                    End If
                Next
                oRowNo = oRowNo + 1
            Next
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Draws the warning marker for connector list tables. For every row flagged IsErased or
    ''' IsChanged in its custom data, it draws DrawCircle at the row's first cell in world
    ''' coordinates and then lets the table draw normally. It also holds helpers that pack a string
    ''' into XData binary chunks and read it back.
    ''' </summary>
    Friend Class DrawConnectorList
        Inherits DrawableOverrule
        Dim ConnectorOnHorzLine As Boolean = True
        ''' <summary>
        ''' Initialize does not use this constant. The filter set on this overrule comes from the
        ''' outer class's ConXdataAppName.
        ''' </summary>
        Public Const ConXdataAppName As String = "VESTHyDrawConnectorsList"
        Public Sub New()
        End Sub


        ''' <summary>
        ''' Called for each table that carries the filtered XData whenever it is drawn. Markers are
        ''' drawn before the base call, so the table itself is always drawn after them. Drawing
        ''' without an active document, for a non-table, or for a table with a null Id (one not in a
        ''' database) falls straight through to the base drawing.
        ''' </summary>
        Public Overrides Function WorldDraw(ByVal drawable As Drawable, ByVal wd As WorldDraw) As Boolean
            If acadApp.DocumentManager.MdiActiveDocument Is Nothing Then Return MyBase.WorldDraw(drawable, wd)
            If Not (TypeOf (drawable) Is Table) Then Return MyBase.WorldDraw(drawable, wd)
            If (drawable.Id.IsNull) Then
                Return MyBase.WorldDraw(drawable, wd)
            End If
            Try
                Dim item As Table = CType(drawable, Table)
                Dim acDoc As Document = acadApp.DocumentManager.GetDocument(item.Database)
                Try
                    ' Reset for each row, so a changed row after an erased one still gets its
                    ' marker.
                    Dim IsErasedRowExit As Boolean = False
                    For row As Integer = 0 To item.Rows.Count - 1
                        IsErasedRowExit = False
                        Try
                            ' A row with no IsErased custom data throws, and the per-row handler
                            ' skips to the changed check.
                            If Not (item.Rows(row).GetCustomData("IsErased") Is Nothing) Then
                                If item.Rows(row).GetCustomData("IsErased").ToString.ToUpperInvariant = "TRUE" Then
                                    DrawCircle(wd, item, row)
                                    IsErasedRowExit = True
                                End If
                            End If
                        Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        End Try
                        If Not IsErasedRowExit Then
                            Try
                                If Not (item.Rows(row).GetCustomData("IsChanged") Is Nothing) Then
                                    If item.Rows(row).GetCustomData("IsChanged").ToString.ToUpperInvariant = "TRUE" Then
                                        DrawCircle(wd, item, row)
                                    End If
                                End If
                            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                            End Try
                        End If
                    Next

                    Return MyBase.WorldDraw(CType(item, Table), wd)
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                Finally
                End Try

                Return MyBase.WorldDraw(CType(item, Table), wd)
            Catch ex As System.Exception
                Return MyBase.WorldDraw(drawable, wd)
            End Try
        End Function
        ''' <summary>
        ''' Draws two filled curved arrows beside the first cell of a row. The upper one is a half
        ''' ring over the cell's left point, with its head on the left end. The lower one is the
        ''' mirror image below, with its head on the right. Bulge 1 and -1 make the half-circle
        ''' segments. The ring width is the gap between mRadiusNew and tHeight. The cell's text
        ''' height and extents set the size and position, using the same unit choice as DrawCircle.
        ''' </summary>
        Private Function DrawIcon(ByVal wd As WorldDraw, ByVal mConnectorListTable As Table, ByVal index As Integer)
            Dim myCell = mConnectorListTable.Cells.Item(index, 0)
            Dim tHeight As Double
            tHeight = myCell.TextHeight / 2
            Dim mline As Point3dCollection = myCell.GetExtents
            wd.SubEntityTraits.Color = 1
            Dim verticaloffset As Double
            Dim oCenter As Point3d
            Dim mRadiusNew As Double
            Dim cen1 As Point3d
            Dim cen2 As Point3d

            If ImpliedSelection.oDrawingUnit = Settings.EnumUnitType.imperial Then
                ' In imperial drawings half the text height is doubled back, so the icon scales to
                ' the full text height, and smaller fixed offsets are used. Metric keeps the half
                ' height with larger offsets.
                tHeight = tHeight * 2
                mRadiusNew = tHeight + 0.02
                verticaloffset = (mline(0).Y - mline(2).Y) / 2
                oCenter = New Point3d(mline(0).X + tHeight, mline(0).Y - verticaloffset, 0)
                cen1 = New Point3d(oCenter.X, oCenter.Y + 0.05, oCenter.Z)
                cen2 = New Point3d(oCenter.X, oCenter.Y - 0.05, oCenter.Z)
            Else
                mRadiusNew = tHeight + 0.5
                verticaloffset = (mline(0).Y - mline(2).Y) / 2
                oCenter = New Point3d(mline(0).X + tHeight, mline(0).Y - verticaloffset, 0)
                cen1 = New Point3d(oCenter.X, oCenter.Y + 0.5, oCenter.Z)
                cen2 = New Point3d(oCenter.X, oCenter.Y - 0.5, oCenter.Z)
            End If


            wd.SubEntityTraits.FillType = FillType.FillAlways

            Dim tArrow As New Point3d(cen1.X + mRadiusNew, cen1.Y, cen1.Z)
            Dim bArrow As New Point3d(cen1.X - mRadiusNew, cen1.Y, cen1.Z)

            Dim bArrowCenter As New Point3d((tArrow.X + bArrow.X) / 2, tArrow.Y + (mRadiusNew) / 2, tArrow.Z)

            Dim tArrow2 As New Point3d(cen1.X + tHeight, cen1.Y, cen1.Z)
            Dim bArrow2 As New Point3d(cen1.X - tHeight, cen1.Y, cen1.Z)
            Dim tArrowCenter As New Point3d((tArrow2.X + bArrow2.X) / 2, tArrow2.Y + tHeight / 2, tArrow2.Z)

            Dim tpart As New Point3d(bArrow.X - 0.2, bArrow.Y, bArrow.Z)
            Dim bpart As New Point3d(bArrow2.X + 0.2, bArrow2.Y, bArrow2.Z)
            Dim linstartpoint As New Point3d((bArrow.X + bArrow2.X) / 2, bArrow2.Y - 0.4, bArrow2.Z)

            wd.SubEntityTraits.FillType = FillType.FillAlways
            wd.SubEntityTraits.Color = 2

            Dim p As New Polyline
            p.AddVertexAt(0, New Point2d(tArrow.X, tArrow.Y), 0, 0, 0)
            p.AddVertexAt(1, New Point2d(bArrow.X, bArrow.Y), 0, 0, 0)
            ' Bulge 1 turns the first segment into a counter-clockwise half circle from right to
            ' left, which passes over the top. The -1 on segment 5 traces the inner edge back over
            ' the top in the opposite direction.
            p.SetBulgeAt(0, 1)
            p.AddVertexAt(2, New Point2d(tpart.X, tpart.Y), 0, 0, 0)
            p.AddVertexAt(3, New Point2d(linstartpoint.X, linstartpoint.Y), 0, 0, 0)
            p.AddVertexAt(4, New Point2d(bpart.X, bpart.Y), 0, 0, 0)
            p.AddVertexAt(5, New Point2d(bArrow2.X, bArrow2.Y), 0, 0, 0)
            p.AddVertexAt(6, New Point2d(tArrow2.X, tArrow2.Y), 0, 0, 0)
            p.SetBulgeAt(5, -1)

            p.Closed = True
            wd.Geometry.Polyline(p, 0, 6)


            Dim tArrow1 As New Point3d(cen2.X + mRadiusNew, cen2.Y, cen2.Z)
            Dim bArrow1 As New Point3d(cen2.X - mRadiusNew, cen2.Y, cen2.Z)


            Dim tArrow21 As New Point3d(cen2.X + tHeight, cen2.Y, cen2.Z)
            Dim bArrow21 As New Point3d(cen2.X - tHeight, cen2.Y, cen2.Z)


            Dim tpart1 As New Point3d(tArrow1.X + 0.2, tArrow1.Y, bArrow1.Z)
            Dim bpart1 As New Point3d(tArrow21.X - 0.2, tArrow21.Y, tArrow21.Z)
            Dim linstartpoint1 As New Point3d((tArrow1.X + tArrow21.X) / 2, tArrow21.Y + 0.4, tArrow21.Z)

            wd.SubEntityTraits.FillType = FillType.FillAlways
            wd.SubEntityTraits.Color = 2

            Dim p1 As New Polyline
            p1.AddVertexAt(0, New Point2d(bArrow1.X, bArrow1.Y), 0, 0, 0)
            p1.AddVertexAt(1, New Point2d(tArrow1.X, tArrow1.Y), 0, 0, 0)
            p1.SetBulgeAt(0, 1)
            p1.AddVertexAt(2, New Point2d(tpart1.X, tpart1.Y), 0, 0, 0)
            p1.AddVertexAt(3, New Point2d(linstartpoint1.X, linstartpoint1.Y), 0, 0, 0)
            p1.AddVertexAt(4, New Point2d(bpart1.X, bpart1.Y), 0, 0, 0)
            p1.AddVertexAt(5, New Point2d(tArrow21.X, tArrow21.Y), 0, 0, 0)
            p1.AddVertexAt(6, New Point2d(bArrow21.X, bArrow21.Y), 0, 0, 0)
            p1.SetBulgeAt(5, -1)
            p1.Closed = True
            wd.Geometry.Polyline(p1, 0, 6)

            ' Restores the table's colour index so that the base table drawing which follows is
            ' not drawn in the marker colour.
            wd.SubEntityTraits.Color = mConnectorListTable.ColorIndex
        End Function

        ''' <summary>
        ''' Converts each segment of a polyline into a 2D curve and a matching HatchEdgeType in the
        ''' caller's collections, in vertex order, as hatch loop input. Coincident and point
        ''' segments add nothing. Parsing the enum's own name gives back the same value.
        ''' </summary>
        Public Sub GetEdgeInformation(ByVal pline As Polyline, ByRef plCurves As Curve2dCollection, ByRef edgeTypes As IntegerCollection)

            For i As Integer = 0 To pline.NumberOfVertices - 1

                Select Case pline.GetSegmentType(i)
                    Case SegmentType.Arc
                        Dim arcSeg As CircularArc2d = pline.GetArcSegment2dAt(i)
                        plCurves.Add(arcSeg)
                        edgeTypes.Add([Enum].Parse(GetType(HatchEdgeType), HatchEdgeType.CircularArc.ToString))

                    Case SegmentType.Line
                        Dim lineSeg As LineSegment2d = pline.GetLineSegment2dAt(i)
                        plCurves.Add(lineSeg)
                        edgeTypes.Add([Enum].Parse(GetType(HatchEdgeType), HatchEdgeType.Line.ToString))

                    Case SegmentType.Arc

                    Case SegmentType.Coincident

                    Case SegmentType.Point

                End Select
            Next
        End Sub

        ''' <summary>
        ''' Draws the marker for one row at the left end of its first cell. It draws a filled red
        ''' disc (colour 1), a smaller yellow disc (colour 2) on top of it, and a thin red band
        ''' across them from upper right to lower left. Metric example: text height 2.5 gives
        ''' tHeight 1.25 and an outer radius of 1.45. The centre is 1.25 right of the first extent
        ''' point and halfway down the Y span between the first and third extent points.
        ''' </summary>
        Private Function DrawCircle(ByVal wd As WorldDraw, ByVal mConnectorListTable As Table, ByVal index As Integer)
            Dim myCell = mConnectorListTable.Cells.Item(index, 0)
            Dim tHeight As Double = myCell.TextHeight / 2
            Dim mline As Point3dCollection = myCell.GetExtents
            wd.SubEntityTraits.Color = 1
            Dim verticalOffset As Double
            Dim oCenter As Point3d
            Dim mRadiusNew As Double
            If ImpliedSelection.oDrawingUnit = Settings.EnumUnitType.imperial Then
                ' Imperial drawings use the full text height for the inner disc with a margin of
                ' 0.01. Example: text height 0.125 gives an inner radius of 0.125 and an outer
                ' radius of 0.135.
                tHeight = tHeight * 2
                mRadiusNew = tHeight + 0.01
                verticalOffset = (mline(0).Y - mline(2).Y) / 2
                oCenter = New Point3d(mline(0).X + tHeight, mline(0).Y - verticalOffset, 0)
            Else
                mRadiusNew = tHeight + 0.2
                verticalOffset = (mline(0).Y - mline(2).Y) / 2
                oCenter = New Point3d(mline(0).X + tHeight, mline(0).Y - verticalOffset, 0)
            End If
            wd.SubEntityTraits.FillType = FillType.FillAlways
            wd.Geometry.Circle(oCenter, mRadiusNew, mConnectorListTable.Normal)
            wd.SubEntityTraits.Color = 2
            wd.Geometry.Circle(oCenter, tHeight, mConnectorListTable.Normal)
            Dim pts As New Point3dCollection
            ' PolarPoint measures angles clockwise from +Y. π/3 lands at the upper right of the
            ' outer circle, and 4π/3 lands at the lower left.
            Dim pt1 As Point3d = PolarPoint(oCenter, Math.PI / 3, mRadiusNew)
            Dim pt2 As Point3d = PolarPoint(oCenter, Math.PI * 4 / 3, mRadiusNew)
            Dim pt3 As New Point3d()
            Dim pt4 As New Point3d()
            Dim pt5 As New Point3d()
            If ImpliedSelection.oDrawingUnit = Settings.EnumUnitType.imperial Then
                pt3 = New Point3d(pt1.X, pt1.Y - 0.007, 0)
                pt4 = New Point3d(pt2.X + 0.007, pt2.Y - 0.007, 0)
                pt5 = New Point3d(pt1.X - 0.007, pt1.Y, 0)
            Else
                pt3 = New Point3d(pt1.X, pt1.Y - 0.1, 0)
                pt4 = New Point3d(pt2.X + 0.1, pt2.Y - 0.1, 0)
                pt5 = New Point3d(pt1.X - 0.1, pt1.Y, 0)
            End If
            ' The four points pt5, pt2, pt4 and pt3 form a thin quadrilateral along that diameter.
            ' The band's width comes from the fixed 0.007 or 0.1 offsets.
            pts.Add(pt5)
            pts.Add(pt2)
            pts.Add(pt4)
            pts.Add(pt3)
            wd.SubEntityTraits.Color = 1
            wd.Geometry.Polygon(pts)
            wd.SubEntityTraits.Color = mConnectorListTable.ColorIndex
        End Function
        ''' <summary>
        ''' Uses sine for X and cosine for Y, so the angle is measured clockwise from the +Y axis.
        ''' Example: angle π/3 and radius 2 give (cx + 1.732, cy + 1). Z is always 0.
        ''' </summary>
        Private Function PolarPoint(ByVal center As Point3d, ByVal angle As Double, ByVal radius As Double) As Point3d
            Return New Point3d(center.X + radius * Math.Sin(angle), center.Y + radius * Math.Cos(angle), 0.0)
        End Function
        ''' <summary>
        ''' Builds XData for AppName holding the UTF-8 bytes of Str, split into 1004 binary chunks
        ''' of at most 127 bytes each. Example: 300 bytes gives a loop bound of 299/127 ≈ 2.35,
        ''' rounded to 2, so three passes store 127, 127 and the remaining 46 bytes. An empty string
        ''' gives only the application name entry.
        ''' </summary>
        Friend Shared Function GetBufferFromString(ByVal Str As String, ByVal AppName As String) As ResultBuffer
            Dim st As New ResultBuffer
            st.Add(New TypedValue(1001, AppName))
            Dim st1 As New UTF8Encoding()
            Dim bytes() As Byte
            Dim tbytes(126) As Byte
            Dim position As Integer = 0
            bytes = st1.GetBytes(Str)
            For i As Integer = 0 To (bytes.Length - 1) / 127
                ' Full 127-byte chunks are copied while more than 127 bytes remain. The last pass
                ' resizes the buffer to the exact remainder.
                If (position < bytes.Length - 127) Then
                    System.Array.Copy(bytes, position, tbytes, 0, 127)
                    st.Add(New TypedValue(1004, tbytes))
                    position += 127
                Else
                    If (position < bytes.Length) Then
                        Dim len As Integer = bytes.Length - position
                        ReDim tbytes(len - 1)
                        System.Array.Copy(bytes, position, tbytes, 0, len)
                        st.Add(New TypedValue(1004, tbytes))
                        position += 127
                    End If
                End If
            Next
            Return st
        End Function
        ''' <summary>
        ''' Rebuilds the string stored by GetBufferFromString. It appends every 1004 chunk in order
        ''' into one growing array and decodes it as UTF-8, ignoring all other entries. Example:
        ''' chunks of 127, 127 and 46 bytes grow the array to 127, 254 and then 300 bytes. A Nothing
        ''' buffer, or one with no chunks, gives "".
        ''' </summary>
        Public Function GetStrFromBuffer(ByVal myResBuffer As ResultBuffer) As String
            Dim mbytes() As Byte
            Dim tbytes() As Byte
            Dim oVar As TypedValue
            If myResBuffer Is Nothing Then Return String.Empty
            Dim index1 As Integer = 1
            Dim NewIndex As Integer
            Dim Length As Integer
            Dim Str As String = String.Empty
            Dim myEnum As ResultBufferEnumerator
            myEnum = myResBuffer.GetEnumerator()
            While (myEnum.MoveNext())
                oVar = myEnum.Current
                Try
                    If oVar.TypeCode = 1004 Then
                        mbytes = CType(oVar.Value, Byte())
                        If index1 = 1 Then
                            NewIndex = 0
                            index1 = 2
                        Else
                            NewIndex = tbytes.Length
                            index1 = index1 + 1
                        End If
                        ' Length is the new upper bound. The array grows by exactly the chunk
                        ' size, and the chunk is copied in after the bytes already held.
                        Length = NewIndex + mbytes.Length - 1

                        ReDim Preserve tbytes(Length)
                        mbytes.CopyTo(tbytes, NewIndex)
                    End If
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                End Try
            End While

            If Not IsNothing(tbytes) Then
                Str = ByteArrayToStr(tbytes)
            End If
            Return Str
        End Function
        ''' <summary>
        ''' Decodes the bytes as UTF-8, matching the encoding GetBufferFromString uses.
        ''' </summary>
        Public Function ByteArrayToStr(ByVal dBytes() As Byte) As String
            Dim strTemp As String = String.Empty
            Dim UE As New UTF8Encoding()
            strTemp = UE.GetString(dBytes)
            Return strTemp
        End Function

    End Class
    ''' <summary>
    ''' Same marker drawing as DrawConnectorList, registered in Initialize with the parts list
    ''' filter. It marks erased or changed rows of part list tables.
    ''' </summary>
    Friend Class DrawPartList
        Inherits DrawableOverrule
        Dim PortOnHorzLine As Boolean = True
        ''' <summary>
        ''' Equals the filter application Initialize passes for this overrule.
        ''' </summary>
        Public Const ConXdataAppName As String = "VESTHyDrawPartsList"
        Public Sub New()
        End Sub


        ''' <summary>
        ''' Called for tables carrying the parts list XData. Markers for flagged rows are drawn
        ''' first, and the base call then draws the table itself.
        ''' </summary>
        Public Overrides Function WorldDraw(ByVal drawable As Drawable, ByVal wd As WorldDraw) As Boolean
            If acadApp.DocumentManager.MdiActiveDocument Is Nothing Then Return MyBase.WorldDraw(drawable, wd)
            If Not (TypeOf (drawable) Is Table) Then Return MyBase.WorldDraw(drawable, wd)
            If (drawable.Id.IsNull) Then
                Return MyBase.WorldDraw(drawable, wd)
            End If
            Try
                Dim item As Table = CType(drawable, Table)
                Dim acDoc As Document = acadApp.DocumentManager.GetDocument(item.Database)
                Try
                    ' Reset for each row, so a changed row after an erased one still gets its
                    ' marker.
                    Dim IsErasedRowExit As Boolean = False
                    For row As Integer = 0 To item.Rows.Count - 1
                        IsErasedRowExit = False
                        Try
                            If Not (item.Rows(row).GetCustomData("IsErased") Is Nothing) Then
                                If item.Rows(row).GetCustomData("IsErased").ToString.ToUpperInvariant = "TRUE" Then
                                    DrawCircle(wd, item, row)
                                    IsErasedRowExit = True
                                End If
                            End If
                        Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        End Try
                        If Not IsErasedRowExit Then
                            Try
                                If Not (item.Rows(row).GetCustomData("IsChanged") Is Nothing) Then
                                    If item.Rows(row).GetCustomData("IsChanged").ToString.ToUpperInvariant = "TRUE" Then
                                        DrawCircle(wd, item, row)
                                    End If
                                End If
                            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                            End Try
                        End If

                    Next

                    Return MyBase.WorldDraw(CType(item, Table), wd)
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                Finally
                End Try

                Return MyBase.WorldDraw(CType(item, Table), wd)
            Catch ex As System.Exception
                Return MyBase.WorldDraw(drawable, wd)
            End Try
        End Function
        ''' <summary>
        ''' Curved double-arrow icon for a part list row. It is sized from the first cell in the
        ''' same way as in the connector list overrule.
        ''' </summary>
        Private Function DrawIcon(ByVal wd As WorldDraw, ByVal mPartListTable As Table, ByVal index As Integer)
            Dim myCell = mPartListTable.Cells.Item(index, 0)
            Dim tHeight As Double
            tHeight = myCell.TextHeight / 2
            Dim mline As Point3dCollection = myCell.GetExtents
            wd.SubEntityTraits.Color = 1

            Dim oCenter As Point3d
            Dim mRadiusNew As Double
            Dim verticaloffset As Double
            Dim cen1 As Point3d
            Dim cen2 As Point3d
            ' The imperial branch doubles the half text height back and uses offsets of 0.02 and
            ' 0.05. Metric uses 0.5 for both.
            If ImpliedSelection.oDrawingUnit = Settings.EnumUnitType.imperial Then
                tHeight = tHeight * 2
                mRadiusNew = tHeight + 0.02
                verticaloffset = (mline(0).Y - mline(2).Y) / 2
                oCenter = New Point3d(mline(0).X + tHeight, mline(0).Y - verticaloffset, 0)
                cen1 = New Point3d(oCenter.X, oCenter.Y + 0.05, oCenter.Z)
                cen2 = New Point3d(oCenter.X, oCenter.Y - 0.05, oCenter.Z)
            Else
                mRadiusNew = tHeight + 0.5
                verticaloffset = (mline(0).Y - mline(2).Y) / 2
                oCenter = New Point3d(mline(0).X + tHeight, mline(0).Y - verticaloffset, 0)
                cen1 = New Point3d(oCenter.X, oCenter.Y + 0.5, oCenter.Z)
                cen2 = New Point3d(oCenter.X, oCenter.Y - 0.5, oCenter.Z)
            End If


            wd.SubEntityTraits.FillType = FillType.FillAlways

            Dim tArrow As New Point3d(cen1.X + mRadiusNew, cen1.Y, cen1.Z)
            Dim bArrow As New Point3d(cen1.X - mRadiusNew, cen1.Y, cen1.Z)

            Dim bArrowCenter As New Point3d((tArrow.X + bArrow.X) / 2, tArrow.Y + (mRadiusNew) / 2, tArrow.Z)

            Dim tArrow2 As New Point3d(cen1.X + tHeight, cen1.Y, cen1.Z)
            Dim bArrow2 As New Point3d(cen1.X - tHeight, cen1.Y, cen1.Z)
            Dim tArrowCenter As New Point3d((tArrow2.X + bArrow2.X) / 2, tArrow2.Y + tHeight / 2, tArrow2.Z)

            Dim tpart As New Point3d(bArrow.X - 0.2, bArrow.Y, bArrow.Z)
            Dim bpart As New Point3d(bArrow2.X + 0.2, bArrow2.Y, bArrow2.Z)
            Dim linstartpoint As New Point3d((bArrow.X + bArrow2.X) / 2, bArrow2.Y - 0.4, bArrow2.Z)

            wd.SubEntityTraits.FillType = FillType.FillAlways
            wd.SubEntityTraits.Color = 2

            Dim p As New Polyline
            p.AddVertexAt(0, New Point2d(tArrow.X, tArrow.Y), 0, 0, 0)
            p.AddVertexAt(1, New Point2d(bArrow.X, bArrow.Y), 0, 0, 0)
            p.SetBulgeAt(0, 1)
            p.AddVertexAt(2, New Point2d(tpart.X, tpart.Y), 0, 0, 0)
            p.AddVertexAt(3, New Point2d(linstartpoint.X, linstartpoint.Y), 0, 0, 0)
            p.AddVertexAt(4, New Point2d(bpart.X, bpart.Y), 0, 0, 0)
            p.AddVertexAt(5, New Point2d(bArrow2.X, bArrow2.Y), 0, 0, 0)
            p.AddVertexAt(6, New Point2d(tArrow2.X, tArrow2.Y), 0, 0, 0)
            p.SetBulgeAt(5, -1)

            p.Closed = True
            ' Closing the polyline joins the last vertex back to the first, which completes the
            ' arrow outline.
            wd.Geometry.Polyline(p, 0, 6)


            Dim tArrow1 As New Point3d(cen2.X + mRadiusNew, cen2.Y, cen2.Z)
            Dim bArrow1 As New Point3d(cen2.X - mRadiusNew, cen2.Y, cen2.Z)


            Dim tArrow21 As New Point3d(cen2.X + tHeight, cen2.Y, cen2.Z)
            Dim bArrow21 As New Point3d(cen2.X - tHeight, cen2.Y, cen2.Z)


            Dim tpart1 As New Point3d(tArrow1.X + 0.2, tArrow1.Y, bArrow1.Z)
            Dim bpart1 As New Point3d(tArrow21.X - 0.2, tArrow21.Y, tArrow21.Z)
            Dim linstartpoint1 As New Point3d((tArrow1.X + tArrow21.X) / 2, tArrow21.Y + 0.4, tArrow21.Z)

            wd.SubEntityTraits.FillType = FillType.FillAlways
            wd.SubEntityTraits.Color = 2

            Dim p1 As New Polyline
            p1.AddVertexAt(0, New Point2d(bArrow1.X, bArrow1.Y), 0, 0, 0)
            p1.AddVertexAt(1, New Point2d(tArrow1.X, tArrow1.Y), 0, 0, 0)
            p1.SetBulgeAt(0, 1)
            p1.AddVertexAt(2, New Point2d(tpart1.X, tpart1.Y), 0, 0, 0)
            p1.AddVertexAt(3, New Point2d(linstartpoint1.X, linstartpoint1.Y), 0, 0, 0)
            p1.AddVertexAt(4, New Point2d(bpart1.X, bpart1.Y), 0, 0, 0)
            p1.AddVertexAt(5, New Point2d(tArrow21.X, tArrow21.Y), 0, 0, 0)
            p1.AddVertexAt(6, New Point2d(bArrow21.X, bArrow21.Y), 0, 0, 0)
            p1.SetBulgeAt(5, -1)
            p1.Closed = True
            wd.Geometry.Polyline(p1, 0, 6)

            wd.SubEntityTraits.Color = mPartListTable.ColorIndex
        End Function

        ''' <summary>
        ''' Turns polyline segments into hatch-edge curves and edge types for the caller. Arc and
        ''' line segments are added, and other segment types are skipped.
        ''' </summary>
        Public Sub GetEdgeInformation(ByVal pline As Polyline, ByRef plCurves As Curve2dCollection, ByRef edgeTypes As IntegerCollection)

            For i As Integer = 0 To pline.NumberOfVertices - 1

                Select Case pline.GetSegmentType(i)
                    Case SegmentType.Arc
                        Dim arcSeg As CircularArc2d = pline.GetArcSegment2dAt(i)
                        plCurves.Add(arcSeg)
                        edgeTypes.Add([Enum].Parse(GetType(HatchEdgeType), HatchEdgeType.CircularArc.ToString))

                    Case SegmentType.Line
                        Dim lineSeg As LineSegment2d = pline.GetLineSegment2dAt(i)
                        plCurves.Add(lineSeg)
                        edgeTypes.Add([Enum].Parse(GetType(HatchEdgeType), HatchEdgeType.Line.ToString))

                    Case SegmentType.Arc

                    Case SegmentType.Coincident

                    Case SegmentType.Point

                End Select
            Next
        End Sub

        ''' <summary>
        ''' Warning marker for a part list row: a red disc, a yellow inner disc and a red diagonal
        ''' band. The centre is placed at the left of the row's first cell.
        ''' </summary>
        Private Function DrawCircle(ByVal wd As WorldDraw, ByVal mPartListTable As Table, ByVal index As Integer)
            Dim myCell = mPartListTable.Cells.Item(index, 0)
            Dim tHeight As Double = myCell.TextHeight / 2
            Dim mline As Point3dCollection = myCell.GetExtents
            wd.SubEntityTraits.Color = 1
            Dim verticalOffset As Double
            Dim oCenter As Point3d
            Dim mRadiusNew As Double

            ' The drawing unit comes from the shared value UpdateSetting loads, so a unit change
            ' shows after an option command or a document switch.
            If ImpliedSelection.oDrawingUnit = Settings.EnumUnitType.imperial Then
                tHeight = tHeight * 2
                mRadiusNew = tHeight + 0.01

                verticalOffset = (mline(0).Y - mline(2).Y) / 2
                oCenter = New Point3d(mline(0).X + tHeight, mline(0).Y - verticalOffset, 0)
            Else
                mRadiusNew = tHeight + 0.2

                verticalOffset = (mline(0).Y - mline(2).Y) / 2
                oCenter = New Point3d(mline(0).X + tHeight, mline(0).Y - verticalOffset, 0)
            End If
            wd.SubEntityTraits.FillType = FillType.FillAlways
            wd.Geometry.Circle(oCenter, mRadiusNew, mPartListTable.Normal)
            wd.SubEntityTraits.Color = 2
            wd.Geometry.Circle(oCenter, tHeight, mPartListTable.Normal)


            Dim pts As New Point3dCollection
            ' Angles are measured clockwise from +Y, so the band runs from upper right to lower
            ' left.
            Dim pt1 As Point3d = PolarPoint(oCenter, Math.PI / 3, mRadiusNew)
            Dim pt2 As Point3d = PolarPoint(oCenter, Math.PI * 4 / 3, mRadiusNew)
            Dim pt3 As New Point3d()
            Dim pt4 As New Point3d()
            Dim pt5 As New Point3d()
            If ImpliedSelection.oDrawingUnit = Settings.EnumUnitType.imperial Then
                pt3 = New Point3d(pt1.X, pt1.Y - 0.007, 0)
                pt4 = New Point3d(pt2.X + 0.007, pt2.Y - 0.007, 0)
                pt5 = New Point3d(pt1.X - 0.007, pt1.Y, 0)
            Else
                pt3 = New Point3d(pt1.X, pt1.Y - 0.1, 0)
                pt4 = New Point3d(pt2.X + 0.1, pt2.Y - 0.1, 0)
                pt5 = New Point3d(pt1.X - 0.1, pt1.Y, 0)
            End If
            pts.Add(pt5)
            pts.Add(pt2)
            pts.Add(pt4)
            pts.Add(pt3)
            wd.SubEntityTraits.Color = 1
            wd.Geometry.Polygon(pts)
            ' Puts back the table's own colour before the base drawing runs.
            wd.SubEntityTraits.Color = mPartListTable.ColorIndex
        End Function
        ''' <summary>
        ''' Same clockwise-from-+Y conversion as in DrawConnectorList: X takes the sine and Y the
        ''' cosine.
        ''' </summary>
        Private Function PolarPoint(ByVal center As Point3d, ByVal angle As Double, ByVal radius As Double) As Point3d
            Return New Point3d(center.X + radius * Math.Sin(angle), center.Y + radius * Math.Cos(angle), 0.0)
        End Function
        ''' <summary>
        ''' Packs Str as UTF-8 into 1004 chunks of up to 127 bytes after the AppName entry. An empty
        ''' string yields just the name entry.
        ''' </summary>
        Friend Shared Function GetBufferFromString(ByVal Str As String, ByVal AppName As String) As ResultBuffer
            Dim st As New ResultBuffer
            st.Add(New TypedValue(1001, AppName))
            Dim st1 As New UTF8Encoding()
            Dim bytes() As Byte
            Dim tbytes(126) As Byte
            Dim position As Integer = 0
            bytes = st1.GetBytes(Str)
            ' The loop bound (length - 1) / 127 is a Double rounded to an Integer. Example: 254
            ' bytes give about 1.99, rounded to 2, and the third pass finds nothing left to copy.
            For i As Integer = 0 To (bytes.Length - 1) / 127
                If (position < bytes.Length - 127) Then
                    System.Array.Copy(bytes, position, tbytes, 0, 127)
                    st.Add(New TypedValue(1004, tbytes))
                    position += 127
                Else
                    If (position < bytes.Length) Then
                        Dim len As Integer = bytes.Length - position
                        ReDim tbytes(len - 1)
                        System.Array.Copy(bytes, position, tbytes, 0, len)
                        st.Add(New TypedValue(1004, tbytes))
                        position += 127
                    End If
                End If
            Next
            Return st
        End Function
        ''' <summary>
        ''' Joins the 1004 chunks in order and decodes them as UTF-8. A Nothing buffer, or one with
        ''' no chunks, returns "".
        ''' </summary>
        Public Function GetStrFromBuffer(ByVal myResBuffer As ResultBuffer) As String
            Dim mbytes() As Byte
            Dim tbytes() As Byte
            Dim oVar As TypedValue
            If myResBuffer Is Nothing Then Return String.Empty
            Dim index1 As Integer = 1
            Dim NewIndex As Integer
            Dim Length As Integer
            Dim Str As String = String.Empty
            Dim myEnum As ResultBufferEnumerator
            myEnum = myResBuffer.GetEnumerator()
            While (myEnum.MoveNext())
                oVar = myEnum.Current
                Try
                    If oVar.TypeCode = 1004 Then
                        mbytes = CType(oVar.Value, Byte())
                        If index1 = 1 Then
                            NewIndex = 0
                            index1 = 2
                        Else
                            NewIndex = tbytes.Length
                            index1 = index1 + 1
                        End If
                        ' After each chunk the array holds the bytes so far, for example 127 and
                        ' then 127 + 46 = 173.
                        Length = NewIndex + mbytes.Length - 1

                        ReDim Preserve tbytes(Length)
                        mbytes.CopyTo(tbytes, NewIndex)
                    End If
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                End Try
            End While

            If Not IsNothing(tbytes) Then
                Str = ByteArrayToStr(tbytes)
            End If
            Return Str
        End Function
        ''' <summary>
        ''' UTF-8 decoding, paired with the encoding of GetBufferFromString.
        ''' </summary>
        Public Function ByteArrayToStr(ByVal dBytes() As Byte) As String
            Dim strTemp As String = String.Empty
            Dim UE As New UTF8Encoding()
            strTemp = UE.GetString(dBytes)
            Return strTemp
        End Function

    End Class
    ''' <summary>
    ''' Marker overrule for port list tables, registered with the ports list filter. Its rules for
    ''' erased and changed rows match the connector list overrule.
    ''' </summary>
    Friend Class DrawPortList
        Inherits DrawableOverrule
        Dim PortOnHorzLine As Boolean = True
        ''' <summary>
        ''' Same application name as the filter Initialize sets on this overrule.
        ''' </summary>
        Public Const ConXdataAppName As String = "VESTHyDrawPortsList"
        Public Sub New()
        End Sub


        ''' <summary>
        ''' Draws markers on flagged port list rows, then the table. Tables with no active document,
        ''' no Id, or of another type are drawn unchanged.
        ''' </summary>
        Public Overrides Function WorldDraw(ByVal drawable As Drawable, ByVal wd As WorldDraw) As Boolean
            If acadApp.DocumentManager.MdiActiveDocument Is Nothing Then Return MyBase.WorldDraw(drawable, wd)
            If Not (TypeOf (drawable) Is Table) Then Return MyBase.WorldDraw(drawable, wd)
            If (drawable.Id.IsNull) Then
                Return MyBase.WorldDraw(drawable, wd)
            End If
            Try
                Dim item As Table = CType(drawable, Table)
                Dim acDoc As Document = acadApp.DocumentManager.GetDocument(item.Database)
                Try
                    ' Reset for each row, so a changed row after an erased one still gets its
                    ' marker.
                    Dim IsErasedRowExit As Boolean = False
                    For row As Integer = 0 To item.Rows.Count - 1
                        IsErasedRowExit = False
                        Try
                            If Not (item.Rows(row).GetCustomData("IsErased") Is Nothing) Then
                                If item.Rows(row).GetCustomData("IsErased").ToString.ToUpperInvariant = "TRUE" Then
                                    DrawCircle(wd, item, row)
                                    IsErasedRowExit = True
                                End If
                            End If

                        Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        End Try
                        If Not IsErasedRowExit Then
                            Try
                                If Not (item.Rows(row).GetCustomData("IsChanged") Is Nothing) Then
                                    If item.Rows(row).GetCustomData("IsChanged").ToString.ToUpperInvariant = "TRUE" Then
                                        DrawCircle(wd, item, row)
                                    End If
                                End If
                            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                            End Try
                        End If

                    Next

                    Return MyBase.WorldDraw(CType(item, Table), wd)
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                Finally
                End Try
                Return MyBase.WorldDraw(CType(item, Table), wd)
            Catch ex As System.Exception
                Return MyBase.WorldDraw(drawable, wd)
            End Try
        End Function
        ''' <summary>
        ''' Double-arrow icon beside a port list row's first cell. The half-circle bulges form the
        ''' upper and lower arcs.
        ''' </summary>
        Private Function DrawIcon(ByVal wd As WorldDraw, ByVal mPortListTable As Table, ByVal index As Integer)
            Dim myCell = mPortListTable.Cells.Item(index, 0)
            Dim tHeight As Double
            tHeight = myCell.TextHeight / 2
            Dim mline As Point3dCollection = myCell.GetExtents
            wd.SubEntityTraits.Color = 1

            Dim oCenter As Point3d
            Dim mRadiusNew As Double
            Dim verticaloffset As Double
            Dim cen1 As Point3d
            Dim cen2 As Point3d
            If ImpliedSelection.oDrawingUnit = Settings.EnumUnitType.imperial Then
                tHeight = tHeight * 2
                ' The imperial margin of 0.02 on the full text height sets the outer arc radius.
                ' Example: text height 0.125 gives 0.145.
                mRadiusNew = tHeight + 0.02
                verticaloffset = (mline(0).Y - mline(2).Y) / 2
                oCenter = New Point3d(mline(0).X + tHeight, mline(0).Y - verticaloffset, 0)
                cen1 = New Point3d(oCenter.X, oCenter.Y + 0.05, oCenter.Z)
                cen2 = New Point3d(oCenter.X, oCenter.Y - 0.05, oCenter.Z)
            Else
                mRadiusNew = tHeight + 0.5
                verticaloffset = (mline(0).Y - mline(2).Y) / 2
                oCenter = New Point3d(mline(0).X + tHeight, mline(0).Y - verticaloffset, 0)
                cen1 = New Point3d(oCenter.X, oCenter.Y + 0.5, oCenter.Z)
                cen2 = New Point3d(oCenter.X, oCenter.Y - 0.5, oCenter.Z)
            End If


            wd.SubEntityTraits.FillType = FillType.FillAlways

            Dim tArrow As New Point3d(cen1.X + mRadiusNew, cen1.Y, cen1.Z)
            Dim bArrow As New Point3d(cen1.X - mRadiusNew, cen1.Y, cen1.Z)

            Dim bArrowCenter As New Point3d((tArrow.X + bArrow.X) / 2, tArrow.Y + (mRadiusNew) / 2, tArrow.Z)

            Dim tArrow2 As New Point3d(cen1.X + tHeight, cen1.Y, cen1.Z)
            Dim bArrow2 As New Point3d(cen1.X - tHeight, cen1.Y, cen1.Z)
            Dim tArrowCenter As New Point3d((tArrow2.X + bArrow2.X) / 2, tArrow2.Y + tHeight / 2, tArrow2.Z)

            Dim tpart As New Point3d(bArrow.X - 0.2, bArrow.Y, bArrow.Z)
            Dim bpart As New Point3d(bArrow2.X + 0.2, bArrow2.Y, bArrow2.Z)
            Dim linstartpoint As New Point3d((bArrow.X + bArrow2.X) / 2, bArrow2.Y - 0.4, bArrow2.Z)

            wd.SubEntityTraits.FillType = FillType.FillAlways
            wd.SubEntityTraits.Color = 2

            Dim p As New Polyline
            p.AddVertexAt(0, New Point2d(tArrow.X, tArrow.Y), 0, 0, 0)
            p.AddVertexAt(1, New Point2d(bArrow.X, bArrow.Y), 0, 0, 0)
            p.SetBulgeAt(0, 1)
            p.AddVertexAt(2, New Point2d(tpart.X, tpart.Y), 0, 0, 0)
            p.AddVertexAt(3, New Point2d(linstartpoint.X, linstartpoint.Y), 0, 0, 0)
            p.AddVertexAt(4, New Point2d(bpart.X, bpart.Y), 0, 0, 0)
            p.AddVertexAt(5, New Point2d(bArrow2.X, bArrow2.Y), 0, 0, 0)
            p.AddVertexAt(6, New Point2d(tArrow2.X, tArrow2.Y), 0, 0, 0)
            p.SetBulgeAt(5, -1)

            p.Closed = True
            wd.Geometry.Polyline(p, 0, 6)


            Dim tArrow1 As New Point3d(cen2.X + mRadiusNew, cen2.Y, cen2.Z)
            Dim bArrow1 As New Point3d(cen2.X - mRadiusNew, cen2.Y, cen2.Z)


            Dim tArrow21 As New Point3d(cen2.X + tHeight, cen2.Y, cen2.Z)
            Dim bArrow21 As New Point3d(cen2.X - tHeight, cen2.Y, cen2.Z)


            Dim tpart1 As New Point3d(tArrow1.X + 0.2, tArrow1.Y, bArrow1.Z)
            Dim bpart1 As New Point3d(tArrow21.X - 0.2, tArrow21.Y, tArrow21.Z)
            Dim linstartpoint1 As New Point3d((tArrow1.X + tArrow21.X) / 2, tArrow21.Y + 0.4, tArrow21.Z)

            wd.SubEntityTraits.FillType = FillType.FillAlways
            wd.SubEntityTraits.Color = 2

            Dim p1 As New Polyline
            p1.AddVertexAt(0, New Point2d(bArrow1.X, bArrow1.Y), 0, 0, 0)
            p1.AddVertexAt(1, New Point2d(tArrow1.X, tArrow1.Y), 0, 0, 0)
            p1.SetBulgeAt(0, 1)
            p1.AddVertexAt(2, New Point2d(tpart1.X, tpart1.Y), 0, 0, 0)
            p1.AddVertexAt(3, New Point2d(linstartpoint1.X, linstartpoint1.Y), 0, 0, 0)
            p1.AddVertexAt(4, New Point2d(bpart1.X, bpart1.Y), 0, 0, 0)
            p1.AddVertexAt(5, New Point2d(tArrow21.X, tArrow21.Y), 0, 0, 0)
            p1.AddVertexAt(6, New Point2d(bArrow21.X, bArrow21.Y), 0, 0, 0)
            p1.SetBulgeAt(5, -1)
            p1.Closed = True
            wd.Geometry.Polyline(p1, 0, 6)

            wd.SubEntityTraits.Color = mPortListTable.ColorIndex
        End Function

        ''' <summary>
        ''' Collects arc and line segments of a polyline as hatch edges with their matching edge
        ''' types, in vertex order.
        ''' </summary>
        Public Sub GetEdgeInformation(ByVal pline As Polyline, ByRef plCurves As Curve2dCollection, ByRef edgeTypes As IntegerCollection)

            For i As Integer = 0 To pline.NumberOfVertices - 1

                Select Case pline.GetSegmentType(i)
                    Case SegmentType.Arc
                        Dim arcSeg As CircularArc2d = pline.GetArcSegment2dAt(i)
                        plCurves.Add(arcSeg)
                        edgeTypes.Add([Enum].Parse(GetType(HatchEdgeType), HatchEdgeType.CircularArc.ToString))

                    Case SegmentType.Line
                        Dim lineSeg As LineSegment2d = pline.GetLineSegment2dAt(i)
                        plCurves.Add(lineSeg)
                        edgeTypes.Add([Enum].Parse(GetType(HatchEdgeType), HatchEdgeType.Line.ToString))

                    Case SegmentType.Arc

                    Case SegmentType.Coincident

                    Case SegmentType.Point

                End Select
            Next
        End Sub

        ''' <summary>
        ''' Port list marker: outer red disc, inner yellow disc and a red band along the diameter at
        ''' the left of the first cell.
        ''' </summary>
        Private Function DrawCircle(ByVal wd As WorldDraw, ByVal mPortListTable As Table, ByVal index As Integer)
            Dim myCell = mPortListTable.Cells.Item(index, 0)
            Dim tHeight As Double = myCell.TextHeight / 2
            Dim mline As Point3dCollection = myCell.GetExtents
            wd.SubEntityTraits.Color = 1
            Dim verticalOffset As Double
            Dim oCenter As Point3d
            Dim mRadiusNew As Double
            ' Metric example: text height 5 gives an inner radius of 2.5 and an outer radius of
            ' 2.7.
            If ImpliedSelection.oDrawingUnit = Settings.EnumUnitType.imperial Then
                tHeight = tHeight * 2
                mRadiusNew = tHeight + 0.01
                verticalOffset = (mline(0).Y - mline(2).Y) / 2
                oCenter = New Point3d(mline(0).X + tHeight, mline(0).Y - verticalOffset, 0)
            Else
                mRadiusNew = tHeight + 0.2
                verticalOffset = (mline(0).Y - mline(2).Y) / 2
                oCenter = New Point3d(mline(0).X + tHeight, mline(0).Y - verticalOffset, 0)
            End If
            wd.SubEntityTraits.FillType = FillType.FillAlways
            wd.Geometry.Circle(oCenter, mRadiusNew, mPortListTable.Normal)
            wd.SubEntityTraits.Color = 2
            wd.Geometry.Circle(oCenter, tHeight, mPortListTable.Normal)


            Dim pts As New Point3dCollection
            Dim pt1 As Point3d = PolarPoint(oCenter, Math.PI / 3, mRadiusNew)
            Dim pt2 As Point3d = PolarPoint(oCenter, Math.PI * 4 / 3, mRadiusNew)
            Dim pt3 As New Point3d()
            Dim pt4 As New Point3d()
            Dim pt5 As New Point3d()
            If ImpliedSelection.oDrawingUnit = Settings.EnumUnitType.imperial Then
                pt3 = New Point3d(pt1.X, pt1.Y - 0.007, 0)
                pt4 = New Point3d(pt2.X + 0.007, pt2.Y - 0.007, 0)
                pt5 = New Point3d(pt1.X - 0.007, pt1.Y, 0)
            Else
                pt3 = New Point3d(pt1.X, pt1.Y - 0.1, 0)
                pt4 = New Point3d(pt2.X + 0.1, pt2.Y - 0.1, 0)
                pt5 = New Point3d(pt1.X - 0.1, pt1.Y, 0)
            End If
            pts.Add(pt5)
            pts.Add(pt2)
            pts.Add(pt4)
            pts.Add(pt3)
            wd.SubEntityTraits.Color = 1
            wd.Geometry.Polygon(pts)
            ' Returns drawing traits to the table's colour for the base drawing.
            wd.SubEntityTraits.Color = mPortListTable.ColorIndex
        End Function
        ''' <summary>
        ''' Point at a radius from the centre, with the angle clockwise from +Y and Z forced to 0.
        ''' </summary>
        Private Function PolarPoint(ByVal center As Point3d, ByVal angle As Double, ByVal radius As Double) As Point3d
            Return New Point3d(center.X + radius * Math.Sin(angle), center.Y + radius * Math.Cos(angle), 0.0)
        End Function
        ''' <summary>
        ''' Splits the UTF-8 bytes of Str into 1004 chunks of at most 127 bytes, after a 1001 entry
        ''' naming AppName.
        ''' </summary>
        Friend Shared Function GetBufferFromString(ByVal Str As String, ByVal AppName As String) As ResultBuffer
            Dim st As New ResultBuffer
            st.Add(New TypedValue(1001, AppName))
            Dim st1 As New UTF8Encoding()
            Dim bytes() As Byte
            Dim tbytes(126) As Byte
            Dim position As Integer = 0
            bytes = st1.GetBytes(Str)
            For i As Integer = 0 To (bytes.Length - 1) / 127
                If (position < bytes.Length - 127) Then
                    System.Array.Copy(bytes, position, tbytes, 0, 127)
                    st.Add(New TypedValue(1004, tbytes))
                    position += 127
                Else
                    If (position < bytes.Length) Then
                        Dim len As Integer = bytes.Length - position
                        ReDim tbytes(len - 1)
                        System.Array.Copy(bytes, position, tbytes, 0, len)
                        st.Add(New TypedValue(1004, tbytes))
                        position += 127
                    End If
                End If
            Next
            Return st
        End Function
        ''' <summary>
        ''' Concatenates 1004 chunks in buffer order and decodes them as UTF-8. Non-binary entries
        ''' are ignored.
        ''' </summary>
        Public Function GetStrFromBuffer(ByVal myResBuffer As ResultBuffer) As String
            Dim mbytes() As Byte
            Dim tbytes() As Byte
            Dim oVar As TypedValue
            If myResBuffer Is Nothing Then Return String.Empty
            Dim index1 As Integer = 1
            Dim NewIndex As Integer
            Dim Length As Integer
            Dim Str As String = String.Empty
            Dim myEnum As ResultBufferEnumerator
            myEnum = myResBuffer.GetEnumerator()
            While (myEnum.MoveNext())
                oVar = myEnum.Current
                Try
                    If oVar.TypeCode = 1004 Then
                        mbytes = CType(oVar.Value, Byte())
                        If index1 = 1 Then
                            NewIndex = 0
                            index1 = 2
                        Else
                            NewIndex = tbytes.Length
                            index1 = index1 + 1
                        End If
                        Length = NewIndex + mbytes.Length - 1

                        ReDim Preserve tbytes(Length)
                        mbytes.CopyTo(tbytes, NewIndex)
                    End If
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                End Try
            End While

            If Not IsNothing(tbytes) Then
                Str = ByteArrayToStr(tbytes)
            End If
            Return Str
        End Function
        ''' <summary>
        ''' Decodes bytes as UTF-8.
        ''' </summary>
        Public Function ByteArrayToStr(ByVal dBytes() As Byte) As String
            Dim strTemp As String = String.Empty
            Dim UE As New UTF8Encoding()
            strTemp = UE.GetString(dBytes)
            Return strTemp
        End Function

    End Class
    ''' <summary>
    ''' Marker overrule for hose list tables, registered with the hose list filter. Flagged rows get
    ''' the same disc marker as the other lists.
    ''' </summary>
    Friend Class DrawHoseList
        Inherits DrawableOverrule
        Dim PortOnHorzLine As Boolean = True
        ''' <summary>
        ''' Matches the hose list filter Initialize passes for this overrule.
        ''' </summary>
        Public Const ConXdataAppName As String = "VESTHyDrawHoseList"
        Public Sub New()
        End Sub


        ''' <summary>
        ''' Draws a marker for hose list rows flagged erased or changed, then draws the table
        ''' through the base implementation.
        ''' </summary>
        Public Overrides Function WorldDraw(ByVal drawable As Drawable, ByVal wd As WorldDraw) As Boolean
            If acadApp.DocumentManager.MdiActiveDocument Is Nothing Then Return MyBase.WorldDraw(drawable, wd)
            If Not (TypeOf (drawable) Is Table) Then Return MyBase.WorldDraw(drawable, wd)
            If (drawable.Id.IsNull) Then
                Return MyBase.WorldDraw(drawable, wd)
            End If
            Try
                Dim item As Table = CType(drawable, Table)
                Dim acDoc As Document = acadApp.DocumentManager.GetDocument(item.Database)
                Try
                    ' Reset for each row, so a changed row after an erased one still gets its
                    ' marker.
                    Dim IsErasedRowExit As Boolean = False
                    For row As Integer = 0 To item.Rows.Count - 1
                        IsErasedRowExit = False
                        Try
                            If Not (item.Rows(row).GetCustomData("IsErased") Is Nothing) Then
                                If item.Rows(row).GetCustomData("IsErased").ToString.ToUpperInvariant = "TRUE" Then
                                    DrawCircle(wd, item, row)
                                    IsErasedRowExit = True
                                End If
                            End If
                        Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        End Try
                        If Not IsErasedRowExit Then
                            Try
                                If Not (item.Rows(row).GetCustomData("IsChanged") Is Nothing) Then
                                    If item.Rows(row).GetCustomData("IsChanged").ToString.ToUpperInvariant = "TRUE" Then
                                        DrawCircle(wd, item, row)
                                    End If
                                End If
                            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                            End Try
                        End If
                    Next

                    Return MyBase.WorldDraw(CType(item, Table), wd)
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                Finally
                End Try
                Return MyBase.WorldDraw(CType(item, Table), wd)
            Catch ex As System.Exception
                Return MyBase.WorldDraw(drawable, wd)
            End Try
        End Function
        ''' <summary>
        ''' Two mirrored half-ring arrows beside the hose list row's first cell. The upper one is
        ''' drawn from cen1 and the lower one from cen2.
        ''' </summary>
        Private Function DrawIcon(ByVal wd As WorldDraw, ByVal mPortListTable As Table, ByVal index As Integer)
            Dim myCell = mPortListTable.Cells.Item(index, 0)
            Dim tHeight As Double
            tHeight = myCell.TextHeight / 2
            Dim mline As Point3dCollection = myCell.GetExtents
            wd.SubEntityTraits.Color = 1

            Dim oCenter As Point3d
            Dim mRadiusNew As Double
            Dim verticaloffset As Double
            Dim cen1 As Point3d
            Dim cen2 As Point3d
            ' Vertical separation of the two arrows is 0.05 above and below the centre in imperial
            ' drawings, and 0.5 in metric drawings.
            If ImpliedSelection.oDrawingUnit = Settings.EnumUnitType.imperial Then
                tHeight = tHeight * 2
                mRadiusNew = tHeight + 0.02
                verticaloffset = (mline(0).Y - mline(2).Y) / 2
                oCenter = New Point3d(mline(0).X + tHeight, mline(0).Y - verticaloffset, 0)
                cen1 = New Point3d(oCenter.X, oCenter.Y + 0.05, oCenter.Z)
                cen2 = New Point3d(oCenter.X, oCenter.Y - 0.05, oCenter.Z)
            Else
                mRadiusNew = tHeight + 0.5
                verticaloffset = (mline(0).Y - mline(2).Y) / 2
                oCenter = New Point3d(mline(0).X + tHeight, mline(0).Y - verticaloffset, 0)
                cen1 = New Point3d(oCenter.X, oCenter.Y + 0.5, oCenter.Z)
                cen2 = New Point3d(oCenter.X, oCenter.Y - 0.5, oCenter.Z)
            End If


            wd.SubEntityTraits.FillType = FillType.FillAlways

            Dim tArrow As New Point3d(cen1.X + mRadiusNew, cen1.Y, cen1.Z)
            Dim bArrow As New Point3d(cen1.X - mRadiusNew, cen1.Y, cen1.Z)

            Dim bArrowCenter As New Point3d((tArrow.X + bArrow.X) / 2, tArrow.Y + (mRadiusNew) / 2, tArrow.Z)

            Dim tArrow2 As New Point3d(cen1.X + tHeight, cen1.Y, cen1.Z)
            Dim bArrow2 As New Point3d(cen1.X - tHeight, cen1.Y, cen1.Z)
            Dim tArrowCenter As New Point3d((tArrow2.X + bArrow2.X) / 2, tArrow2.Y + tHeight / 2, tArrow2.Z)

            Dim tpart As New Point3d(bArrow.X - 0.2, bArrow.Y, bArrow.Z)
            Dim bpart As New Point3d(bArrow2.X + 0.2, bArrow2.Y, bArrow2.Z)
            Dim linstartpoint As New Point3d((bArrow.X + bArrow2.X) / 2, bArrow2.Y - 0.4, bArrow2.Z)

            wd.SubEntityTraits.FillType = FillType.FillAlways
            wd.SubEntityTraits.Color = 2

            Dim p As New Polyline
            p.AddVertexAt(0, New Point2d(tArrow.X, tArrow.Y), 0, 0, 0)
            p.AddVertexAt(1, New Point2d(bArrow.X, bArrow.Y), 0, 0, 0)
            p.SetBulgeAt(0, 1)
            p.AddVertexAt(2, New Point2d(tpart.X, tpart.Y), 0, 0, 0)
            p.AddVertexAt(3, New Point2d(linstartpoint.X, linstartpoint.Y), 0, 0, 0)
            p.AddVertexAt(4, New Point2d(bpart.X, bpart.Y), 0, 0, 0)
            p.AddVertexAt(5, New Point2d(bArrow2.X, bArrow2.Y), 0, 0, 0)
            p.AddVertexAt(6, New Point2d(tArrow2.X, tArrow2.Y), 0, 0, 0)
            p.SetBulgeAt(5, -1)

            p.Closed = True
            wd.Geometry.Polyline(p, 0, 6)


            Dim tArrow1 As New Point3d(cen2.X + mRadiusNew, cen2.Y, cen2.Z)
            Dim bArrow1 As New Point3d(cen2.X - mRadiusNew, cen2.Y, cen2.Z)


            Dim tArrow21 As New Point3d(cen2.X + tHeight, cen2.Y, cen2.Z)
            Dim bArrow21 As New Point3d(cen2.X - tHeight, cen2.Y, cen2.Z)


            Dim tpart1 As New Point3d(tArrow1.X + 0.2, tArrow1.Y, bArrow1.Z)
            Dim bpart1 As New Point3d(tArrow21.X - 0.2, tArrow21.Y, tArrow21.Z)
            Dim linstartpoint1 As New Point3d((tArrow1.X + tArrow21.X) / 2, tArrow21.Y + 0.4, tArrow21.Z)

            wd.SubEntityTraits.FillType = FillType.FillAlways
            wd.SubEntityTraits.Color = 2

            Dim p1 As New Polyline
            p1.AddVertexAt(0, New Point2d(bArrow1.X, bArrow1.Y), 0, 0, 0)
            p1.AddVertexAt(1, New Point2d(tArrow1.X, tArrow1.Y), 0, 0, 0)
            p1.SetBulgeAt(0, 1)
            p1.AddVertexAt(2, New Point2d(tpart1.X, tpart1.Y), 0, 0, 0)
            p1.AddVertexAt(3, New Point2d(linstartpoint1.X, linstartpoint1.Y), 0, 0, 0)
            p1.AddVertexAt(4, New Point2d(bpart1.X, bpart1.Y), 0, 0, 0)
            p1.AddVertexAt(5, New Point2d(tArrow21.X, tArrow21.Y), 0, 0, 0)
            p1.AddVertexAt(6, New Point2d(bArrow21.X, bArrow21.Y), 0, 0, 0)
            p1.SetBulgeAt(5, -1)
            p1.Closed = True
            wd.Geometry.Polyline(p1, 0, 6)

            wd.SubEntityTraits.Color = mPortListTable.ColorIndex
        End Function

        ''' <summary>
        ''' Produces hatch edge data from the polyline's arc and line segments. Other segment types
        ''' contribute nothing.
        ''' </summary>
        Public Sub GetEdgeInformation(ByVal pline As Polyline, ByRef plCurves As Curve2dCollection, ByRef edgeTypes As IntegerCollection)

            For i As Integer = 0 To pline.NumberOfVertices - 1

                Select Case pline.GetSegmentType(i)
                    Case SegmentType.Arc
                        Dim arcSeg As CircularArc2d = pline.GetArcSegment2dAt(i)
                        plCurves.Add(arcSeg)
                        edgeTypes.Add([Enum].Parse(GetType(HatchEdgeType), HatchEdgeType.CircularArc.ToString))

                    Case SegmentType.Line
                        Dim lineSeg As LineSegment2d = pline.GetLineSegment2dAt(i)
                        plCurves.Add(lineSeg)
                        edgeTypes.Add([Enum].Parse(GetType(HatchEdgeType), HatchEdgeType.Line.ToString))

                    Case SegmentType.Arc

                    Case SegmentType.Coincident

                    Case SegmentType.Point

                End Select
            Next
        End Sub

        ''' <summary>
        ''' Hose list marker drawn at the left of a row's first cell: red outer disc, yellow inner
        ''' disc and red diagonal band.
        ''' </summary>
        Private Function DrawCircle(ByVal wd As WorldDraw, ByVal mPortListTable As Table, ByVal index As Integer)
            Dim myCell = mPortListTable.Cells.Item(index, 0)
            Dim tHeight As Double = myCell.TextHeight / 2
            Dim mline As Point3dCollection = myCell.GetExtents
            wd.SubEntityTraits.Color = 1
            Dim verticalOffset As Double
            Dim oCenter As Point3d
            Dim mRadiusNew As Double
            ' Imperial sizes use the full text height plus 0.01 for the outer disc. Metric uses
            ' half the height plus 0.2.
            If ImpliedSelection.oDrawingUnit = Settings.EnumUnitType.imperial Then
                tHeight = tHeight * 2
                mRadiusNew = tHeight + 0.01

                verticalOffset = (mline(0).Y - mline(2).Y) / 2
                oCenter = New Point3d(mline(0).X + tHeight, mline(0).Y - verticalOffset, 0)
            Else
                mRadiusNew = tHeight + 0.2

                verticalOffset = (mline(0).Y - mline(2).Y) / 2
                oCenter = New Point3d(mline(0).X + tHeight, mline(0).Y - verticalOffset, 0)
            End If
            wd.SubEntityTraits.FillType = FillType.FillAlways
            wd.Geometry.Circle(oCenter, mRadiusNew, mPortListTable.Normal)
            wd.SubEntityTraits.Color = 2
            wd.Geometry.Circle(oCenter, tHeight, mPortListTable.Normal)


            Dim pts As New Point3dCollection
            Dim pt1 As Point3d = PolarPoint(oCenter, Math.PI / 3, mRadiusNew)
            Dim pt2 As Point3d = PolarPoint(oCenter, Math.PI * 4 / 3, mRadiusNew)
            Dim pt3 As New Point3d()
            Dim pt4 As New Point3d()
            Dim pt5 As New Point3d()
            If ImpliedSelection.oDrawingUnit = Settings.EnumUnitType.imperial Then
                pt3 = New Point3d(pt1.X, pt1.Y - 0.007, 0)
                pt4 = New Point3d(pt2.X + 0.007, pt2.Y - 0.007, 0)
                pt5 = New Point3d(pt1.X - 0.007, pt1.Y, 0)
            Else
                pt3 = New Point3d(pt1.X, pt1.Y - 0.1, 0)
                pt4 = New Point3d(pt2.X + 0.1, pt2.Y - 0.1, 0)
                pt5 = New Point3d(pt1.X - 0.1, pt1.Y, 0)
            End If
            ' The band polygon runs from just inside the upper-right point to the lower-left point
            ' and back along the offset edge.
            pts.Add(pt5)
            pts.Add(pt2)
            pts.Add(pt4)
            pts.Add(pt3)
            wd.SubEntityTraits.Color = 1
            wd.Geometry.Polygon(pts)
            wd.SubEntityTraits.Color = mPortListTable.ColorIndex
        End Function
        ''' <summary>
        ''' Clockwise-from-+Y polar point. Example: angle 4π/3 and radius 1 give (cx - 0.866, cy -
        ''' 0.5).
        ''' </summary>
        Private Function PolarPoint(ByVal center As Point3d, ByVal angle As Double, ByVal radius As Double) As Point3d
            Return New Point3d(center.X + radius * Math.Sin(angle), center.Y + radius * Math.Cos(angle), 0.0)
        End Function
        ''' <summary>
        ''' Stores Str as UTF-8 in 1004 chunks of at most 127 bytes after the AppName entry, which
        ''' GetStrFromBuffer can read back.
        ''' </summary>
        Friend Shared Function GetBufferFromString(ByVal Str As String, ByVal AppName As String) As ResultBuffer
            Dim st As New ResultBuffer
            st.Add(New TypedValue(1001, AppName))
            Dim st1 As New UTF8Encoding()
            Dim bytes() As Byte
            Dim tbytes(126) As Byte
            Dim position As Integer = 0
            bytes = st1.GetBytes(Str)
            For i As Integer = 0 To (bytes.Length - 1) / 127
                If (position < bytes.Length - 127) Then
                    System.Array.Copy(bytes, position, tbytes, 0, 127)
                    st.Add(New TypedValue(1004, tbytes))
                    position += 127
                Else
                    If (position < bytes.Length) Then
                        Dim len As Integer = bytes.Length - position
                        ReDim tbytes(len - 1)
                        System.Array.Copy(bytes, position, tbytes, 0, len)
                        st.Add(New TypedValue(1004, tbytes))
                        position += 127
                    End If
                End If
            Next
            Return st
        End Function
        ''' <summary>
        ''' Rebuilds the string from the 1004 chunks in order. It returns "" when the buffer is
        ''' Nothing or holds no chunks.
        ''' </summary>
        Public Function GetStrFromBuffer(ByVal myResBuffer As ResultBuffer) As String
            Dim mbytes() As Byte
            Dim tbytes() As Byte
            Dim oVar As TypedValue
            If myResBuffer Is Nothing Then Return String.Empty
            Dim index1 As Integer = 1
            Dim NewIndex As Integer
            Dim Length As Integer
            Dim Str As String = String.Empty
            Dim myEnum As ResultBufferEnumerator
            myEnum = myResBuffer.GetEnumerator()
            While (myEnum.MoveNext())
                oVar = myEnum.Current
                Try
                    If oVar.TypeCode = 1004 Then
                        mbytes = CType(oVar.Value, Byte())
                        If index1 = 1 Then
                            NewIndex = 0
                            index1 = 2
                        Else
                            NewIndex = tbytes.Length
                            index1 = index1 + 1
                        End If
                        Length = NewIndex + mbytes.Length - 1

                        ReDim Preserve tbytes(Length)
                        mbytes.CopyTo(tbytes, NewIndex)
                    End If
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                End Try
            End While

            If Not IsNothing(tbytes) Then
                Str = ByteArrayToStr(tbytes)
            End If
            Return Str
        End Function
        ''' <summary>
        ''' Decodes the joined bytes as UTF-8.
        ''' </summary>
        Public Function ByteArrayToStr(ByVal dBytes() As Byte) As String
            Dim strTemp As String = String.Empty
            Dim UE As New UTF8Encoding()
            strTemp = UE.GetString(dBytes)
            Return strTemp
        End Function

    End Class
End Class
