Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.ApplicationServices
Imports HyLibrary.CHyConnection
Imports HyLibrary
Imports HyLibrary.EventsUsage.Events
Imports HyLibrary.EventArguments
Imports HyDrawCAD_PortList
Imports HyDrawCAD_PortList.FPortList
Imports CalvaTec.ListSettings
Imports HyDrawCAD2024_Utility
Imports System.Xml.Serialization
Imports System.IO
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Colors
Imports VestLocalization

''' <summary>
''' Keeps port list tables, meaning tables that carry this add-in's XData application name, in step
''' with the components in the drawing. At load it registers a Table overrule (DrawPortList) that
''' draws a warning marker beside every row whose custom data flags it as changed or erased. It also
''' hooks document events so the drawing-unit setting and the pick-first selection are copied into
''' the shared ImpliedSelection fields. The UpdatePortList command reads the default port list
''' format from the settings XML and takes the pre-selected or prompted tables. It walks their rows
''' bottom-up, rebuilds flagged rows through FPortList and clears the flags so the markers
''' disappear. The helpers work on the table by reference and rely on each row's Handle, IsChanged
''' and IsErased custom data and on each column's ColumnName custom data.
''' </summary>
Public Class ClsCreatePortListTable
    Implements IExtensionApplication

    ''' <summary>
    ''' XData application name that marks a port list table; it is the selection filter value, the
    ''' overrule's XData filter and the first entry written back to a table after an update.
    ''' </summary>
    Public Const ConXdataAppName As String = "VESTHyDrawPortsList"
    Dim oResManager As New ResManager
    Dim acDocument As Document
    ''' <summary>
    ''' Single overrule instance, created in Initialize and removed and disposed in Terminate; the
    ''' same object has to be passed to both AddOverrule and RemoveOverrule.
    ''' </summary>
    Dim myDrawPortList As DrawPortList
    Public Shared IsPortListUpdated As Boolean
    ''' <summary>
    ''' Pipe-joined names of the commands after which the settings are read again;
    ''' CommandEndedHandler tests membership with a substring search on this whole string.
    ''' </summary>
    Private Const OptionCommands As String = "HYDRAWOPTIONS|CONFIGCON|INTERNETSETTINGS"
#Region "Initialize and terminate"
    ''' <summary>
    ''' Runs once when the add-in loads. The document that is already active gets its CommandEnded
    ''' and quiescent-state handlers here, because DocumentBecameCurrent and DocumentCreated are
    ''' hooked only afterwards and so cover later documents.
    ''' </summary>
    Public Sub Initialize() Implements IExtensionApplication.Initialize
        If Not Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument Is Nothing Then
            acDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            acDocument.PushDbmod()
            acDocument.PopDbmod()
        End If
        myDrawPortList = New DrawPortList
        ' With an XData filter set, the overrule applies only to objects that carry XData for this
        ' application, so ordinary tables draw as usual.
        myDrawPortList.SetXDataFilter(ConXdataAppName)
        ' False adds the overrule without putting it at the head of the chain; Overruling must
        ' also be switched on for WorldDraw to be called at all.
        Autodesk.AutoCAD.Runtime.Overrule.AddOverrule(RXObject.GetClass(GetType(Table)), myDrawPortList, False)
        Overrule.Overruling = True
        ' These handlers keep acDocument pointing at the document being worked in and give every
        ' new or activated document its own CommandEnded and quiescent-state handlers.
        AddHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.DocumentBecameCurrent, AddressOf DocsManager_BecameCurrent
        AddHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.DocumentCreated, AddressOf DocsManager_Documentcreated
        AddHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.DocumentToBeDestroyed, AddressOf DocsManager_DocumentTobeDestroyed
        If Not acDocument Is Nothing Then
            AddHandler acDocument.Editor.EnteringQuiescentState, AddressOf onEnteringQuiescentState
            AddHandler acDocument.CommandEnded, AddressOf CommandEndedHandler
        End If
    End Sub

    ''' <summary>
    ''' Undoes Initialize: the overrule is detached from Table before it is disposed, and overruling
    ''' is switched off.
    ''' </summary>
    Public Sub Terminate() Implements IExtensionApplication.Terminate
        Overrule.RemoveOverrule(RXObject.GetClass(GetType(Table)), myDrawPortList)
        Autodesk.AutoCAD.Runtime.Overrule.Overruling = False
        myDrawPortList.Dispose()
    End Sub

    ''' <summary>
    ''' Reads the settings again for the document that became current, so the marker sizes in
    ''' DrawCircle and DrawIcon follow that drawing's unit; the handlers are added every time a
    ''' document becomes current.
    ''' </summary>
    Private Sub DocsManager_BecameCurrent(ByVal sender As Object, ByVal e As Autodesk.AutoCAD.ApplicationServices.DocumentCollectionEventArgs)
        If Not e.Document Is Nothing Then
            acDocument = e.Document
            UpdateSetting()
            RemoveHandler acDocument.CommandEnded, AddressOf CommandEndedHandler
            RemoveHandler acDocument.Editor.EnteringQuiescentState, AddressOf onEnteringQuiescentState
            AddHandler acDocument.CommandEnded, AddressOf CommandEndedHandler
            AddHandler acDocument.Editor.EnteringQuiescentState, AddressOf onEnteringQuiescentState
        End If
    End Sub

    ''' <summary>
    ''' Same steps as DocsManager_BecameCurrent, run for a document that has just been created or
    ''' opened.
    ''' </summary>
    Private Sub DocsManager_Documentcreated(ByVal sender As Object, ByVal e As DocumentCollectionEventArgs)
        If Not e.Document Is Nothing Then
            acDocument = e.Document
            UpdateSetting()
            AddHandler acDocument.CommandEnded, AddressOf CommandEndedHandler
            AddHandler acDocument.Editor.EnteringQuiescentState, AddressOf onEnteringQuiescentState
        End If
    End Sub
    ''' <summary>
    ''' Detaches the handlers before the document goes away; a NullReferenceException, such as when
    ''' e.Document is Nothing, is swallowed so that closing goes on.
    ''' </summary>
    Private Sub DocsManager_DocumentTobeDestroyed(ByVal sender As Object, ByVal e As DocumentCollectionEventArgs)
        Try
            RemoveHandler e.Document.CommandEnded, AddressOf CommandEndedHandler
            RemoveHandler e.Document.Editor.EnteringQuiescentState, AddressOf onEnteringQuiescentState
        Catch ex As NullReferenceException
        End Try

    End Sub
#End Region

    ''' <summary>
    ''' Opens the main customization file (the MENUNAME system variable plus .cuix), finds the
    ''' UpdatePortList macro group and the table shortcut menu (alias OBJECT_ACAD_TABLE), and
    ''' removes the Update PortList macro and menu item from them; the message boxes report the
    ''' steps.
    ''' </summary>
    Public Sub RegisterContextMenu()
        MsgBox("RegisterContextMenu")
        Dim cuiProfilePath As String = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("MENUNAME") + ".cuix"
        Dim customization As New Autodesk.AutoCAD.Customization.CustomizationSection(cuiProfilePath)
        Dim myMenuGroup As Autodesk.AutoCAD.Customization.MenuGroup = customization.MenuGroup
        Dim targetMacroGroup As Autodesk.AutoCAD.Customization.MacroGroup
        Dim macroGroupName As String = "UpdatePortList"
        ' targetMacroGroup is assigned only when a macro group of this name already exists in the
        ' customization file.
        If customization.MenuGroup.MacroGroups.Contains(macroGroupName) Then
            targetMacroGroup = customization.MenuGroup.FindMacroGroup(macroGroupName)
        End If

        ' A macro with the same name is created in the group and then passed to Remove, which
        ' takes it out of the group's macro collection; an AutoCAD exception there is ignored.
        Dim UpdatePortListMenuMacro As Autodesk.AutoCAD.Customization.MenuMacro = targetMacroGroup.CreateMenuMacro("Update PortList", "UpdatePortList ", "", "Update the port list table", Autodesk.AutoCAD.Customization.MacroType.AcadCommand, "tableexp.bmp", "RCDATA_PortsList_16", "RCDATA_PortsList_32")
        Try
            targetMacroGroup.MenuMacros.Remove(UpdatePortListMenuMacro)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try

        Dim myPopMenu As Autodesk.AutoCAD.Customization.PopMenu = Nothing
        ' Takes the first pop menu whose aliases include the table object alias; myPopMenu stays
        ' Nothing when none matches.
        For Each oPopMenu As Autodesk.AutoCAD.Customization.PopMenu In myMenuGroup.PopMenus
            If oPopMenu.Aliases.Contains("OBJECT_ACAD_TABLE") Then
                myPopMenu = oPopMenu
                Exit For
            End If
        Next

        Dim popMenuItemFound As Boolean = False
        ' Removes every item named Update PortList; the message box is shown once for each item
        ' visited, whether it matched or not.
        For Each oPopMenuItem As Autodesk.AutoCAD.Customization.PopMenuItem In myPopMenu.PopMenuItems
            If oPopMenuItem.Name = "Update PortList" Then
                popMenuItemFound = True
                myPopMenu.PopMenuItems.Remove(oPopMenuItem)
            End If
            MsgBox("Deleted")
        Next
    End Sub

    ''' <summary>
    ''' Copies the drawing unit from the document's saved settings into the shared
    ''' ImpliedSelection.oDrawingUnit, which DrawCircle and DrawIcon read to choose between the
    ''' small offsets used for unit 1 and the larger ones used otherwise.
    ''' </summary>
    Sub UpdateSetting()
        Dim ConSetting As Settings
        ConSetting = CUtility.ReadData(acDocument)
        ImpliedSelection.oDrawingUnit = ConSetting.DrawingUnit
        ConSetting = Nothing
    End Sub
    ''' <summary>
    ''' Reads the settings again after a settings-related command ends, so a changed drawing unit is
    ''' used the next time the markers are drawn; all other commands return at once.
    ''' </summary>
    Private Sub CommandEndedHandler(sender As Object, e As CommandEventArgs)
        ' Contains is a substring test on the whole pipe-joined string, so a command name such as
        ' OPTIONS, which is part of HYDRAWOPTIONS, also matches.
        If OptionCommands.Contains(e.GlobalCommandName.ToUpperInvariant) Then
            UpdateSetting()
        Else
            Return
        End If
    End Sub

    ''' <summary>
    ''' Each time the editor goes idle, records the current pick-first selection in
    ''' ImpliedSelection.ImpliedSelectedObjIDs, so UpdatePortList can work on tables the user picked
    ''' before running it.
    ''' </summary>
    Private Sub onEnteringQuiescentState(sender As Object, e As EventArgs)
        Try
            ' Cleared first, so when nothing is pre-selected or reading the selection fails, the
            ' shared value is Nothing and SelectPortlistTable will prompt instead.
            ImpliedSelection.ImpliedSelectedObjIDs = Nothing

            Dim acDocEd As Editor
            acDocEd = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor

            Dim acSelFtype(0) As TypedValue

            acSelFtype.SetValue(New TypedValue(1001, ConXdataAppName), 0)

            ' Assign the filter values to a SelectionFilter object
            Dim acSelFtr As New SelectionFilter(acSelFtype)

            Dim objSelResult As PromptSelectionResult
            ' SelectImplied is called without a filter, so the stored IDs may include any entity
            ' type; UpdatePortList checks each one for Table later.
            objSelResult = acDocEd.SelectImplied

            If objSelResult.Status = PromptStatus.OK Then
                Dim objSSet As SelectionSet = objSelResult.Value

                ' The IDs are kept only when the first selected object's SelectionMethod is not 0.
                If Not objSSet(0).SelectionMethod = 0 Then
                    ImpliedSelection.ImpliedSelectedObjIDs = objSSet.GetObjectIds
                End If
            End If
        Catch ex As System.Exception

        End Try



    End Sub

    ''' <summary>
    ''' Command entry point. Order: read the format, lock the document, open one transaction, make
    ''' sure ImpliedSelection.ImpliedSelectedObjIDs is filled, rebuild each table, then commit once.
    ''' An exception outside the per-table handler, such as one raised while opening an object,
    ''' aborts the transaction and undoes the edits to every table in this run.
    ''' </summary>
    <CommandMethod("UpdatePortList")>
    Public Sub UpdatePortList()
        ' Get the current document

        Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument

        Dim pFormat As Formats
        ' Nothing when the settings file defines no PortsList formats or none of them carries the
        ' default format name.
        pFormat = ReadPortListFormat()
        ' Lock the document
        Using acLckDoc As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            ' Get the current document database
            Using acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction = acDoc.Database.TransactionManager.StartTransaction()
                Try
                    ' Keeps a pick-first set that already contains a table and prompts otherwise.
                    ' When the prompt is cancelled, the shared IDs stay as they were; if they are
                    ' Nothing, the For Each below throws and the transaction is aborted.
                    SelectPortlistTable(acDoc)
                    ' Each selected ID is opened for write; objects that are not entities give
                    ' Nothing from TryCast, and only Table objects pass the type test below.
                    For Each ItemID In ImpliedSelection.ImpliedSelectedObjIDs

                        Dim acEnt As Entity
                        acEnt = TryCast(acTrans.GetObject(ItemID, OpenMode.ForWrite), Entity)

                        If TypeOf acEnt Is Table Then
                            Dim mPortListTable As Table = acEnt
                            Dim oResBuffer As ResultBuffer = (mPortListTable).GetXDataForApplication(ConXdataAppName)
                            ' A table without this application's XData is skipped, and the
                            ' remaining tables are still processed.
                            If oResBuffer Is Nothing Then
                                Continue For
                            End If
                            Try

                                Dim AnyErasedRow As Boolean = False
                                Dim IsAccessoryExists As Boolean = False
                                Dim AQty As Integer

                                ' Rows are walked from the bottom up because the helpers delete
                                ' the current row and insert rebuilt rows at its index, and the
                                ' rows above it keep their indexes.
                                For rowIndex As Integer = mPortListTable.Rows.Count - 1 To 0 Step -1
                                    Dim IsChanged As Boolean = False
                                    Try

                                        Dim OK As Boolean = True
                                        Dim ObjName As String
                                        Try
                                            ' Reading IsChanged throws when a row has no such
                                            ' custom data; OK then becomes False and the row goes
                                            ' straight on to the erased check.
                                            ObjName = CStr(DirectCast(mPortListTable.Rows(rowIndex), CellRange).GetCustomData("IsChanged"))
                                        Catch ex As Autodesk.AutoCAD.Runtime.Exception
                                            OK = False
                                        End Try

                                        If OK Then
                                            ' A row flagged as changed is compared, column by
                                            ' column, with the values stored in its cells' custom
                                            ' data.
                                            If DirectCast(mPortListTable.Rows(rowIndex), CellRange).GetCustomData("IsChanged").ToString.ToUpperInvariant = "TRUE" Then
                                                AQty = 0
                                                For qtyColumn As Integer = 0 To mPortListTable.Columns.Count - 1
                                                    Try
                                                        Dim QtyColName As String = CStr(DirectCast(mPortListTable.Columns(qtyColumn), CellRange).GetCustomData("ColumnName"))
                                                        If QtyColName.ToUpperInvariant = "QTY" Or QtyColName.ToUpperInvariant = "QUANTITY" Then AQty = CInt(mPortListTable.Cells(rowIndex, qtyColumn).Value)
                                                    Catch
                                                    End Try
                                                Next
                                                For column As Integer = 0 To mPortListTable.Columns.Count - 1
                                                    Dim OK1 As Boolean = True
                                                    Dim ACol_Name As String
                                                    Try
                                                        ACol_Name = CStr(DirectCast(mPortListTable.Columns(column), CellRange).GetCustomData("ColumnName"))
                                                    Catch ex As System.Exception
                                                        OK1 = False
                                                    End Try

                                                    If OK1 Then
                                                        Dim AAttRotation As String
                                                        ' AQty, read for the row before its columns, scales
                                                        ' DATATYPE 3 columns; with no quantity column it is 0.
                                                        If ACol_Name.ToUpperInvariant = "QTY" Or ACol_Name.ToUpperInvariant = "QUANTITY" Then
                                                            AQty = CInt(mPortListTable.Cells(rowIndex, column).Value)
                                                        End If
                                                        AAttRotation = String.Empty
                                                        Try
                                                            ' The expected text is the cell's custom data stored
                                                            ' under the upper-cased column name.
                                                            AAttRotation = CStr(DirectCast(mPortListTable.Cells(rowIndex, column), CellRange).GetCustomData(ACol_Name.ToUpperInvariant))
                                                            ' DATATYPE 3 marks a per-piece value that is shown
                                                            ' multiplied by the quantity: a stored 2.5 with AQty
                                                            ' 4 gives 10. A value that is not numeric makes CDbl
                                                            ' throw, and the catch below skips the rest of this
                                                            ' cell.
                                                            If DirectCast(mPortListTable.Cells(rowIndex, column), CellRange).GetCustomData("DATATYPE") = 3 Then
                                                                If Not AAttRotation.Trim() = "" Then
                                                                    AAttRotation = CStr(CDbl(AAttRotation) * AQty)
                                                                End If
                                                            End If


                                                            If pFormat IsNot Nothing AndAlso Not pFormat.HeaderUnit Then
                                                                ' When the header does not carry the unit, the unit
                                                                ' suffix shown in the cell, taken from its last
                                                                ' opening parenthesis on, is added to the expected
                                                                ' text: a stored 30 with cell text 25 (mm) gives 30
                                                                ' (mm).
                                                                If mPortListTable.Cells(rowIndex, column).Value.ToString().Contains("(") Then
                                                                    AAttRotation &= " " & mPortListTable.Cells(rowIndex, column).Value.ToString().Remove(0, mPortListTable.Cells(rowIndex, column).Value.ToString().LastIndexOf("("))
                                                                End If
                                                            End If


                                                            ' The comparison ignores case, so text that differs
                                                            ' from the expected value only by upper-casing does
                                                            ' not cause a rebuild.
                                                            If Not mPortListTable.Cells(rowIndex, column).Value.ToString.ToUpperInvariant = AAttRotation.ToUpperInvariant Then
                                                                If Not pFormat Is Nothing Then
                                                                    If pFormat.UpperCase Then
                                                                        AAttRotation = AAttRotation.ToUpperInvariant
                                                                    End If
                                                                End If
                                                                Dim oConIndex As Integer
                                                                Try
                                                                    oConIndex = CInt(DirectCast(mPortListTable.Cells(rowIndex, column), CellRange).GetCustomData("CellColor"))
                                                                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                                                                End Try

                                                                ' A mismatch rebuilds the whole row from its
                                                                ' components through CheckForGrouping. Afterwards
                                                                ' rowIndex addresses the first rebuilt row, because
                                                                ' new rows are inserted at rowIndex and the old row,
                                                                ' pushed below them, is deleted.
                                                                CheckForGrouping(acDoc, mPortListTable, rowIndex, pFormat, AnyErasedRow)
                                                                ' ACI 0 sets this cell's content colour to ByBlock.
                                                                DirectCast(mPortListTable.Cells(rowIndex, column), CellRange).ContentColor = Color.FromColorIndex(ColorMethod.ByAci, 0)
                                                                SetAlignmentForAllCell(mPortListTable, GetAlignment(pFormat, ACol_Name), column)

                                                            End If

                                                        Catch ex As Autodesk.AutoCAD.Runtime.Exception

                                                        End Try
                                                    End If

                                                Next
                                                ' Clearing IsChanged on the row now at rowIndex
                                                ' stops the overrule from drawing its marker;
                                                ' setting IsChanged to True below keeps the erased
                                                ' check from running on the same row in this pass.
                                                DirectCast(mPortListTable.Rows(rowIndex), CellRange).SetCustomData("IsChanged", "False")
                                                IsChanged = True
                                            End If
                                        End If

                                    Catch ex As Autodesk.AutoCAD.Runtime.Exception

                                    End Try

                                    Try
                                        ' Erased handling runs only for rows not handled as
                                        ' changed, and only when their IsErased custom data exists
                                        ' and reads TRUE.
                                        If IsChanged = False Then
                                            If Not DirectCast(mPortListTable.Rows(rowIndex), CellRange).GetCustomData("IsErased") Is Nothing Then
                                                If DirectCast(mPortListTable.Rows(rowIndex), CellRange).GetCustomData("IsErased").ToString.ToUpperInvariant = "TRUE" Then

                                                    For columns As Integer = 0 To mPortListTable.Columns.Count - 1

                                                        Dim oConIndex As Integer = 0
                                                        Try
                                                            oConIndex = CInt(DirectCast(mPortListTable.Cells(rowIndex, columns), CellRange).GetCustomData("CellColor"))
                                                        Catch ex As Autodesk.AutoCAD.Runtime.Exception
                                                        End Try

                                                        ' The Handle custom data chooses how the row is
                                                        ' rebuilt. SYSACCESSORY has to be tested first
                                                        ' because such a handle also contains ACCESSORY.
                                                        ' System accessories are rebuilt for the whole table
                                                        ' at most once per table, guarded by
                                                        ' IsAccessoryExists. Component accessory rows are
                                                        ' replaced through UpdateCompAccessoriesForErased,
                                                        ' and any other row is rebuilt or deleted by
                                                        ' CheckForGrouping.
                                                        If DirectCast(mPortListTable.Rows(rowIndex), CellRange).GetCustomData("Handle").ToString.ToUpperInvariant.Contains("SYSACCESSORY") Then
                                                            If IsAccessoryExists = False Then
                                                                UpdateSystemAccessoriesForErased(mPortListTable, pFormat)
                                                                IsAccessoryExists = True
                                                                AnyErasedRow = True
                                                            End If
                                                        ElseIf DirectCast(mPortListTable.Rows(rowIndex), CellRange).GetCustomData("Handle").ToString.ToUpperInvariant.Contains("ACCESSORY") Then

                                                            UpdateCompAccessoriesForErased(mPortListTable, pFormat, acDoc, rowIndex, AnyErasedRow)
                                                            ' UpdateCompAccessoriesForErased has already moved
                                                            ' rowIndex by reference, down one for each deleted
                                                            ' row and up one for each inserted row; this extra
                                                            ' step is added before the loop's Step -1 is
                                                            ' applied.
                                                            rowIndex += 1
                                                        Else
                                                            'Delete row
                                                            CheckForGrouping(acDoc, mPortListTable, rowIndex, pFormat, AnyErasedRow)
                                                        End If

                                                        Dim OK As Boolean = True
                                                        Dim oColumnName As String
                                                        Try
                                                            oColumnName = CStr(DirectCast(mPortListTable.Columns(columns), CellRange).GetCustomData("ColumnName"))
                                                        Catch ex As System.Exception
                                                            OK = False
                                                        End Try
                                                        If OK Then
                                                            SetAlignmentForAllCell(mPortListTable, GetAlignment(pFormat, oColumnName), columns)
                                                        End If


                                                        ' The Exit For means the body runs only for column
                                                        ' 0, so each erased row is rebuilt once and only the
                                                        ' first column's alignment is set again here.
                                                        Exit For
                                                    Next

                                                    ' IsErased is reset only when the helper reported no
                                                    ' deletion; when rows were deleted, rowIndex may now
                                                    ' address a different row, and the flag is left as
                                                    ' it is.
                                                    If AnyErasedRow = False Then
                                                        Try
                                                            DirectCast(mPortListTable.Rows(rowIndex), CellRange).SetCustomData("IsErased", "False")
                                                        Catch ex As Autodesk.AutoCAD.Runtime.Exception

                                                        End Try

                                                    End If
                                                End If
                                            End If
                                        End If
                                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                                    End Try

                                Next
                                ' After all rows are handled, the table's XData for this
                                ' application is replaced by the application name plus one real
                                ' value; the application name keeps the table matching both the
                                ' selection filter and the overrule's XData filter.
                                Dim oResBuffer1 As New ResultBuffer
                                oResBuffer1.Add(New TypedValue(1001, ConXdataAppName))
                                oResBuffer1.Add(New TypedValue(1040, True))
                                mPortListTable.XData = oResBuffer1
                            Catch ex As System.Exception
                            End Try
                        End If
                    Next
                    ' One commit covers every table processed in this run.
                    acTrans.Commit()
                Catch ex As System.Exception
                    acTrans.Abort()
                End Try
            End Using
        End Using
        ' Cleared so that the next run does not reuse this selection; the quiescent-state handler
        ' fills it again when the editor goes idle.
        ImpliedSelection.ImpliedSelectedObjIDs = Nothing
    End Sub

    ''' <summary>
    ''' Deserializes the list settings XML named by CUtility.ListsSettingsFile and returns the
    ''' PortsList format whose name matches the default format name. Returns Nothing when no
    ''' PortsList formats are defined or none of them matches.
    ''' </summary>
    Public Function ReadPortListFormat() As CalvaTec.Formats

        Dim SettingXmlFile As String
        Dim Formatssettings As CalvaTec.ListSettings
        ' The serializer maps the whole settings file onto ListSettings; the port list formats are
        ' one keyed entry in its Lists.Formats collection.
        Dim myXmlSerializer As New XmlSerializer(GetType(CalvaTec.ListSettings))
        SettingXmlFile = New CUtility().ListsSettingsFile
        Dim myStreamReader As New StreamReader(SettingXmlFile)


        Try
            Formatssettings = CType(myXmlSerializer.Deserialize(myStreamReader), CalvaTec.ListSettings)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ReadPortListFormat = Nothing
            Return ReadPortListFormat
        Finally
            myStreamReader.Close()
        End Try

        If Formatssettings.Lists.Formats("PortsList").Format Is Nothing Then
            ReadPortListFormat = Nothing
        Else
            Dim DefaultFormat As String = Formatssettings.Lists.Formats("PortsList").DefaultFormat
            Dim Formats() As CalvaTec.Formats = Formatssettings.Lists.Formats("PortsList").Format
            For i = 0 To Formats.Length - 1
                ' Both names are trimmed and then compared with case, so a default of " Standard "
                ' matches Standard but not standard.
                If Formats(i).Name.Trim = DefaultFormat.Trim Then
                    ReadPortListFormat = Formats(i)
                    Return ReadPortListFormat
                End If
            Next
            ReadPortListFormat = Nothing
        End If
    End Function

    ''' <summary>
    ''' Leaves ImpliedSelection.ImpliedSelectedObjIDs untouched when it already includes at least
    ''' one table; otherwise prompts until the user selects something or cancels. The transaction is
    ''' used only to open the IDs for read.
    ''' </summary>
    Private Sub SelectPortlistTable(ByVal acdoc As Document)
        Using acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction = acdoc.Database.TransactionManager.StartTransaction()
            Dim IsTable As Boolean = False
            Try
                If Not ImpliedSelection.ImpliedSelectedObjIDs Is Nothing Then
                    If ImpliedSelection.ImpliedSelectedObjIDs.Length > 0 Then
                        For Each ItemID As ObjectId In ImpliedSelection.ImpliedSelectedObjIDs
                            Dim acEnt As Entity
                            acEnt = DirectCast(acTrans.GetObject(ItemID, OpenMode.ForRead), Entity)
                            If TypeOf acEnt Is Table Then
                                IsTable = True
                                Exit For
                            End If
                        Next
                    End If
                End If

                ' No table was pre-selected, so the user is asked to select objects; the loop
                ' repeats on any status other than OK or Cancel.
                If Not IsTable Then
                    Dim Cancelled As Boolean = False
                    Dim Completed As Boolean = False
                    Dim oResManager As New ResManager

                    While Not Completed And Not Cancelled
                        Dim acSelFtype(0) As TypedValue
                        ' A filter on group code 1001 admits only entities that carry XData for
                        ' this application.
                        acSelFtype.SetValue(New TypedValue(1001, ConXdataAppName), 0)
                        ' Assign the filter values to a SelectionFilter object
                        Dim acSelFtr As New SelectionFilter(acSelFtype)

                        Dim PEOPort As New PromptEntityOptions(vbCrLf + oResManager.GetString("SelectPortlistTable"))
                        PEOPort.SetRejectMessage(oResManager.GetString("InvalidSelection"))

                        PEOPort.AddAllowedClass(GetType(Table), True)
                        ' GetSelection allows several objects, and all their IDs replace the
                        ' shared selection; objects that are not tables but carry the same XData
                        ' pass the filter and are skipped later by UpdatePortList.
                        Dim PERPort As PromptSelectionResult = acdoc.Editor.GetSelection(acSelFtr)

                        ' OK ends the loop with the new IDs; Cancel leaves the shared selection as
                        ' it was.
                        If PERPort.Status = PromptStatus.OK Then
                            ImpliedSelection.ImpliedSelectedObjIDs = PERPort.Value.GetObjectIds
                            Completed = True
                        ElseIf PERPort.Status = PromptStatus.Cancel Then
                            Cancelled = True
                            Exit While

                        End If

                    End While
                    oResManager = Nothing

                End If
                acTrans.Commit()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                acTrans.Abort()
            End Try

        End Using

    End Sub

    ''' <summary>
    ''' Rebuilds one port list row from the components it lists. The row's Handle custom data holds
    ''' component handles separated by semicolons and commas. The components that still exist are
    ''' passed to FPortList, one new row is inserted above the old row for each resulting DataRow,
    ''' and the old row is then deleted. Returns the number of rows inserted; IsErasedRow is set
    ''' whenever the old row is removed.
    ''' </summary>
    Private Function CheckForGrouping(ByVal acdoc As Document, ByRef mPortListTable As Table, ByVal oRowNo As Integer, ByVal oFormat As CalvaTec.Formats, ByRef IsErasedRow As Boolean) As Integer

        Dim oProjectRow As Row = mPortListTable.Rows(oRowNo)
        ' Example: a Handle of 101,102;205 splits into 101, 102 and 205, and each is looked up in
        ' turn.
        Dim HandleStr As String() = DirectCast(oProjectRow, CellRange).GetCustomData("Handle").ToString.Split(";")
        Dim mPortListDataTable As New DataTable
        Dim PortObjectIDs As New ObjectIdCollection
        Dim Port As HyDrawCAD_PortList.FPortList
        Dim mRowCount As Integer = 0
        IsErasedRow = False
        Dim AnyErasedRow, AnyErasedACC, IsAccExists As Boolean
        AnyErasedRow = False
        AnyErasedACC = False
        IsAccExists = False

        AnyErasedRow = True
        For index1 As Integer = 0 To HandleStr.Length - 1
            Dim KeyHandleAcc() As String = HandleStr(index1).Split(",")
            For i = 0 To KeyHandleAcc.Length - 1
                Dim ObjId As ObjectId
                Try
                    ' Each piece is converted with CLng and looked up as a handle; a piece that
                    ' fails conversion or lookup adds no new ID, and an ID listed twice is added
                    ' once.
                    ObjId = acdoc.Database.GetObjectId(False, New Autodesk.AutoCAD.DatabaseServices.Handle(CLng(KeyHandleAcc(i))), 0)
                Catch ex As System.Exception
                End Try
                If Not ObjId.IsNull Then
                    If Not PortObjectIDs.Contains(ObjId) Then
                        PortObjectIDs.Add(ObjId)
                    End If
                End If
            Next
        Next

        'If there is no components or equipments then remove that row.
        If PortObjectIDs.Count = 0 And AnyErasedACC = False Then
            ' When none of the listed components exist, the row is deleted outright and 0 is
            ' returned.
            mPortListTable.DeleteRows(oRowNo, 1)
            IsErasedRow = True
            Return mRowCount
        End If

        FPortList.SetResourceManager(oResManager)
        ' The shared resource manager is set before FPortList builds the list for these
        ' components.
        Port = New HyDrawCAD_PortList.FPortList(PortObjectIDs)


        mPortListDataTable = Port.CreatePortsListForSelectedItems
        Port = Nothing
        Try

            ' Each new row is inserted at oRowNo with the old row's height, which pushes the old
            ' row one index down.
            For Each PortRow As DataRow In mPortListDataTable.Rows

                'add İtem's name as a custom data as a key(Used for updating especial prperty) 
                mPortListTable.InsertRows(oRowNo, oProjectRow.Height, 1)
                ' The DataTable's Name value, upper-cased, becomes the new row's Handle key, and
                ' IsChanged starts as False so that no marker is drawn for the row.
                DirectCast(mPortListTable.Rows(oRowNo), CellRange).SetCustomData("Handle", PortRow("Name").ToString.ToUpperInvariant)
                'Manage EÇİ TAG(Means that this row is not the original prt. This row is equal to original part)
                DirectCast(mPortListTable.Rows(oRowNo), CellRange).SetCustomData("IsChanged", "False")

                mRowCount += 1
                ' The last DataTable column is never copied, and the Name column goes only into
                ' custom data. Every other column is copied to the table column whose ColumnName
                ' custom data matches it, and an empty value leaves the new cell blank.
                For colIndex As Integer = 0 To mPortListDataTable.Columns.Count - 2
                    If Not mPortListDataTable.Columns(colIndex).ColumnName.ToUpperInvariant = "Name".ToUpperInvariant Then
                        Dim oColIndex As Integer = GetportListColIndex(mPortListDataTable.Columns(colIndex).ColumnName, mPortListTable)
                        If Not oColIndex = -1 Then
                            If Not PortRow(colIndex).ToString = "" Then
                                If oFormat.UpperCase Then
                                    mPortListTable.Cells(oRowNo, oColIndex).Value = PortRow(colIndex).ToString.ToUpperInvariant
                                Else
                                    mPortListTable.Cells(oRowNo, oColIndex).Value = PortRow(colIndex)
                                End If

                                SetAlignmentForAllCell(mPortListTable, GetAlignment(oFormat, mPortListDataTable.Columns(colIndex).ColumnName), oColIndex)

                            End If

                        End If
                    End If
                Next

                ' After the loop, oRowNo addresses the old row: for a row at index 5 with two
                ' DataRows, the new rows go to 5 and 6, and the old row, now at 7, is deleted.
                oRowNo += 1

            Next
            ' With an empty DataTable, oRowNo is unchanged and the old row is deleted without a
            ' replacement.
            mPortListTable.DeleteRows(oRowNo, 1)
            IsErasedRow = True
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try
        Return mRowCount
    End Function

    ''' <summary>
    ''' Returns the index of the first table column whose ColumnName custom data equals ColName when
    ''' case is ignored, or -1 when none does.
    ''' </summary>
    Private Function GetportListColIndex(ByVal ColName As String, ByVal mPortListTable As Table) As Integer

        For i As Integer = 0 To mPortListTable.Columns.Count - 1
            Dim oColName As String = CStr(DirectCast(mPortListTable.Columns(i), CellRange).GetCustomData("ColumnName"))
            If ColName.ToUpperInvariant = oColName.ToUpperInvariant Then
                Return i
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Finds the format column whose InternalName matches ColName when case is ignored and maps its
    ''' ColAlignment to a middle-row CellAlignment.
    ''' </summary>
    Private Function GetAlignment(ByVal Format As CalvaTec.Formats, ByVal ColName As String) As CellAlignment
        Dim Alignment As String = String.Empty
        For ind = 0 To Format.Columns.Length - 1
            If Format.Columns(ind).InternalName.ToUpperInvariant = ColName.ToUpperInvariant Then
                Alignment = Format.Columns(ind).ColAlignment
                Exit For
            End If
        Next
        ' Case matters here: Left, Center and Right map directly, while any other text, such as
        ' center, or a column not found in the format gives MiddleLeft.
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
    ''' Applies one alignment to every data cell of a column and leaves the header row out. A header
    ''' at the top skips row 0, a header at the bottom skips the last row, and a table with no
    ''' header row at either end has the whole column set.
    ''' </summary>
    Private Sub SetAlignmentForAllCell(ByRef portsListTable As Table, ByVal oAlignment As CellAlignment, ByVal ColumnNumber As Integer)
        Try
            ' The header test reads the style name of the first and last rows; any other style
            ' name sends the table to the whole-column branch.
            If DirectCast(portsListTable.Rows(0), CellRange).Style = "_HEADER" Then
                For i As Integer = 1 To portsListTable.Rows.Count - 1
                    DirectCast(portsListTable.Cells(i, ColumnNumber), CellRange).Alignment = oAlignment
                Next
            ElseIf DirectCast(portsListTable.Rows(portsListTable.Rows.Count - 1), CellRange).Style = "_HEADER" Then
                For i As Integer = 0 To portsListTable.Rows.Count - 2
                    DirectCast(portsListTable.Cells(i, ColumnNumber), CellRange).Alignment = oAlignment
                Next
            Else
                DirectCast(portsListTable.Columns(ColumnNumber), CellRange).Alignment = oAlignment
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ' An AutoCAD exception is shown to the user in a message box rather than passed back
            ' to the caller.
            MsgBox(DirectCast(ex, System.Exception).Message)

        End Try
    End Sub


    ''' <summary>
    ''' Replaces all system accessory rows of the table. Rows whose Handle contains SYSACCESSORY are
    ''' deleted from the bottom up, and the rows built by FPortList are then appended at the end of
    ''' the table.
    ''' </summary>
    Private Sub UpdateSystemAccessoriesForErased(ByRef mPortListTable As Table, ByVal oFormat As CalvaTec.Formats)

        Dim mPortListDataTable As New DataTable

        Dim Port As HyDrawCAD_PortList.FPortList

        'Create accessories list
        FPortList.SetResourceManager(oResManager)
        ' FPortList receives Nothing here instead of a collection of component IDs; the rows it
        ' returns are the ones appended below.
        Port = New HyDrawCAD_PortList.FPortList(Nothing)
        mPortListDataTable = Port.CreatePortsListForSelectedItems
        Port = Nothing
        Dim AccRowCount As Integer
        Try


            'Delete existing system accessories
            For i As Integer = mPortListTable.Rows.Count - 1 To 0 Step -1

                Try
                    ' A row without Handle custom data throws here and is kept.
                    If DirectCast(mPortListTable.Rows(i), CellRange).GetCustomData("Handle").ToString.ToUpperInvariant.Contains("SYSACCESSORY") Then
                        mPortListTable.DeleteRows(i, 1)
                    End If
                Catch ex As Autodesk.AutoCAD.Runtime.Exception

                End Try
            Next

            ' New rows are added after the current last row, each 0.25 high.
            AccRowCount = mPortListTable.Rows.Count

            For Each PortRow As DataRow In mPortListDataTable.Rows

                mPortListTable.InsertRows(AccRowCount, 0.25, 1)
                ' Same column mapping as in CheckForGrouping: the last DataTable column is
                ' skipped, the Name column is written to the row's Handle custom data with
                ' IsChanged False, and other non-empty values go to the matching columns with
                ' their format alignment. If Name were the last column, the new row would get no
                ' Handle.
                For i As Integer = 0 To mPortListDataTable.Columns.Count - 2
                    If Not mPortListDataTable.Columns(i).ColumnName.ToUpperInvariant = "Name".ToUpperInvariant Then

                        Dim colIndex As Integer = GetportListColIndex(mPortListDataTable.Columns(i).ColumnName, mPortListTable)
                        If Not colIndex = -1 Then
                            If Not PortRow(i).ToString = "" Then
                                If oFormat.UpperCase Then
                                    mPortListTable.Cells(AccRowCount, colIndex).Value = PortRow(i).ToString.ToUpperInvariant
                                Else
                                    mPortListTable.Cells(AccRowCount, colIndex).Value = PortRow(i)
                                End If
                                DirectCast(mPortListTable.Cells(AccRowCount, colIndex), CellRange).Alignment = GetAlignment(oFormat, mPortListDataTable.Columns(i).ColumnName)
                            End If
                        End If

                    Else
                        'add İtem's name as a custom data as a key(Used for updating especial prperty) 
                        DirectCast(mPortListTable.Rows(AccRowCount), CellRange).SetCustomData("Handle", PortRow(i).ToString.ToUpperInvariant)
                        'Manage EÇİ TAG(Means that this row is not the original prt. This row is equal to original part)
                        DirectCast(mPortListTable.Rows(AccRowCount), CellRange).SetCustomData("IsChanged", "False")

                    End If
                Next
                AccRowCount += 1
            Next
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the accessory rows of the components listed by an erased accessory row. Each Handle
    ''' entry, split on semicolons, is cut at its first underscore and stripped of KEY to give a
    ''' component handle. For every component that still exists, all accessory rows mentioning it
    ''' are deleted, and the rows FPortList builds for those components are inserted at oRowNo.
    ''' oRowNo is passed by reference and follows the deletions and insertions.
    ''' </summary>
    Private Sub UpdateCompAccessoriesForErased(ByRef mPortListTable As Table, ByVal oFormat As CalvaTec.Formats, ByVal acdoc As Document, ByRef oRowNo As Integer, ByRef IsErasedRow As Boolean)

        Dim oProjectRow As Row = mPortListTable.Rows(oRowNo)
        Dim HandleStr As String() = DirectCast(oProjectRow, CellRange).GetCustomData("Handle").ToString.Split(";")
        Dim PortObjectIDs As New ObjectIdCollection
        Dim mPortListDataTable As New DataTable
        IsErasedRow = False
        Dim Port As HyDrawCAD_PortList.FPortList

        Dim KeyHandle As String
        For index1 As Integer = 0 To HandleStr.Length - 1
            Dim KeyHandleAcc() As String = HandleStr(index1).Split("_")
            ' Example: an entry of KEY42_X gives the key 42.
            KeyHandle = KeyHandleAcc(0).ToUpperInvariant.Replace("KEY", "")
            Dim ObjId As ObjectId
            Try
                ObjId = acdoc.Database.GetObjectId(False, New Autodesk.AutoCAD.DatabaseServices.Handle(CLng(KeyHandle)), 0)
            Catch ex As System.Exception
            End Try
            If Not ObjId.IsNull Then
                If Not PortObjectIDs.Contains(ObjId) Then
                    PortObjectIDs.Add(ObjId)
                    For index As Integer = mPortListTable.Rows.Count - 1 To 0 Step -1
                        Try
                            ' The match is on the whole KEY<key>_ entry of the upper-cased Handle,
                            ' so a key of 42 does not match a row of KEY142_.
                            If DirectCast(mPortListTable.Rows(index), CellRange).GetCustomData("Handle").ToString.ToUpperInvariant.Contains("ACCESSORY") And DirectCast(mPortListTable.Rows(index), CellRange).GetCustomData("Handle").ToString.ToUpperInvariant.Contains("KEY" & KeyHandle & "_") Then
                                mPortListTable.DeleteRows(index, 1)
                                IsErasedRow = True
                                ' oRowNo is decremented once for each deleted row at or above it.
                                If index <= oRowNo Then oRowNo -= 1
                            End If
                        Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        End Try
                    Next
                End If
            End If
        Next
        ' When none of the listed components exist, the row at oRowNo is deleted, and FPortList is
        ' still called below with the empty collection.
        If PortObjectIDs.Count = 0 Then
            mPortListTable.DeleteRows(oRowNo, 1)
            IsErasedRow = True
        End If

        FPortList.SetResourceManager(oResManager)
        Port = New HyDrawCAD_PortList.FPortList(PortObjectIDs)
        mPortListDataTable = Port.CreatePortsListForSelectedItems
        Port = Nothing
        Try

            For Each PortRow As DataRow In mPortListDataTable.Rows
                ' Each row is inserted at oRowNo with height 0.25, and oRowNo then advances so
                ' that the next row goes below it.
                mPortListTable.InsertRows(oRowNo, 0.25, 1)
                For i As Integer = 0 To mPortListDataTable.Columns.Count - 2
                    If Not mPortListDataTable.Columns(i).ColumnName.ToUpperInvariant = "Name".ToUpperInvariant Then
                        Dim colIndex As Integer = GetportListColIndex(mPortListDataTable.Columns(i).ColumnName, mPortListTable)
                        If Not colIndex = -1 Then
                            If Not PortRow(i).ToString = "" Then
                                If oFormat.UpperCase Then
                                    mPortListTable.Cells(oRowNo, colIndex).Value = PortRow(i).ToString.ToUpperInvariant
                                Else
                                    mPortListTable.Cells(oRowNo, colIndex).Value = PortRow(i)
                                End If
                                DirectCast(mPortListTable.Cells(oRowNo, colIndex), CellRange).Alignment = GetAlignment(oFormat, mPortListDataTable.Columns(i).ColumnName)
                            End If
                        End If

                    Else
                        'add İtem's name as a custom data as a key(Used for updating especial prperty) 
                        DirectCast(mPortListTable.Rows(oRowNo), CellRange).SetCustomData("Handle", PortRow(i).ToString.ToUpperInvariant)
                        'Manage EÇİ TAG(Means that this row is not the original prt. This row is equal to original part)
                        DirectCast(mPortListTable.Rows(oRowNo), CellRange).SetCustomData("IsChanged", "False")

                    End If

                Next

                oRowNo += 1

            Next

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try
    End Sub

    ''' <summary>
    ''' DrawableOverrule attached to Table; it adds warning markers to the flagged rows of port list
    ''' tables and leaves all other drawing to the base implementation. It also holds the XData
    ''' helpers that split a string into binary chunks and join the chunks back into a string.
    ''' </summary>
    Friend Class DrawPortList
        Inherits Autodesk.AutoCAD.GraphicsInterface.DrawableOverrule

        Public Const ConXdataAppName As String = "VESTHyDrawPortsList"
        Dim PortOnHorzLine As Boolean = True
        ''' <summary>
        ''' Drawing falls through to the base when there is no active document, when the object is
        ''' not a Table, or when it has no database ID. Each row gets a marker if IsErased is TRUE,
        ''' otherwise if IsChanged is TRUE, so a row never gets two markers. The markers are emitted
        ''' before the table's own graphics, and any exception falls back to the base drawing.
        ''' </summary>
        Public Overrides Function WorldDraw(ByVal drawable As Autodesk.AutoCAD.GraphicsInterface.Drawable, ByVal wd As Autodesk.AutoCAD.GraphicsInterface.WorldDraw) As Boolean

            If Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument Is Nothing Then
                Return MyBase.WorldDraw(drawable, wd)
            End If

            If Not TypeOf drawable Is Table Then
                Return MyBase.WorldDraw(drawable, wd)
            End If

            If drawable.Id.IsNull Then
                Return MyBase.WorldDraw(drawable, wd)
            End If

            Try

                Dim mPortTable As Table = DirectCast(drawable, Table)


                Dim ocBlkTblRec As Document
                ocBlkTblRec = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.GetDocument(DirectCast(mPortTable, DBObject).Database)
                Try
                    ' Rows without the custom data throw in GetCustomData; the catches let the
                    ' loop go on to the next check or the next row.
                    For rowindex = 0 To mPortTable.Rows.Count - 1
                        Dim ISErased As Boolean = False

                        Try
                            If Not DirectCast(mPortTable.Rows(rowindex), CellRange).GetCustomData("IsErased") Is Nothing Then
                                If DirectCast(mPortTable.Rows(rowindex), CellRange).GetCustomData("IsErased").ToString.ToUpperInvariant = "TRUE" Then
                                    DrawCircle(wd, mPortTable, rowindex)
                                    ISErased = True
                                End If
                            End If
                        Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        End Try
                        If ISErased = False Then
                            Try
                                If Not DirectCast(mPortTable.Rows(rowindex), CellRange).GetCustomData("IsChanged") Is Nothing Then
                                    If DirectCast(mPortTable.Rows(rowindex), CellRange).GetCustomData("IsChanged").ToString.ToUpperInvariant = "TRUE" Then
                                        DrawCircle(wd, mPortTable, rowindex)

                                    End If

                                End If
                            Catch ex As Autodesk.AutoCAD.Runtime.Exception

                            End Try
                        End If
                    Next
                    Return MyBase.WorldDraw(mPortTable, wd)

                Catch ex As Autodesk.AutoCAD.Runtime.Exception

                Finally

                End Try

                Return MyBase.WorldDraw(mPortTable, wd)

            Catch ex As System.Exception
                Return MyBase.WorldDraw(drawable, wd)
            End Try


        End Function

        ''' <summary>
        ''' Draws a two-part icon at the left of the row: two filled closed polylines in colour 2,
        ''' one above and one below a centre found the same way as in DrawCircle. Each part is
        ''' bounded by an outer half circle and an inner half circle, joined by straight segments
        ''' that form a V-shaped tail. The colour is set back to the table's colour index
        ''' afterwards.
        ''' </summary>
        Private Function DrawIcon(ByVal wd As Autodesk.AutoCAD.GraphicsInterface.WorldDraw, ByVal mPortListTable As Table, ByVal index As Integer)
            Dim component As Object
            Dim locus As Point3dCollection


            Dim CellTextHeight As Double
            Dim circleCenter As Point3d
            Dim circleRadius As Double
            Dim Lposition1, Lposition2 As Point3d
            Dim firstCell As Cell = mPortListTable.Cells(index, 0)
            ' Half the first cell's text height; it gives the inner arc radius and the horizontal
            ' offset of the centre from the cell's left extent.
            CellTextHeight = CDbl(DirectCast(firstCell, CellRange).TextHeight / 2)
            locus = firstCell.GetExtents

            wd.SubEntityTraits.Color = 1
            'Get the extents of the cell for which the circle is drawn. Cell extents help in draw the circles relative to the text cells location (just outside the text height)
            If ImpliedSelection.oDrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.kImperial Then
                ' With drawing unit 1 the full text height is used and the vertical offsets are
                ' 0.05; otherwise half the height is used with offsets of 0.5.
                CellTextHeight = CellTextHeight * 2
                circleRadius = CellTextHeight + 0.02
                '        Set the center point for the next circle (along the y - axis)
                Dim y As Double
                ' y is half the vertical distance between extent points 0 and 2, so the centre
                ' lies midway between them.
                y = (locus(0).Y - locus(2).Y) / 2
                circleCenter = New Point3d(locus(0).X + CellTextHeight, locus(0).Y - y, 0)

                'points for four lines to accommodate the style
                Lposition1 = New Point3d(circleCenter.X, circleCenter.Y + 0.05, circleCenter.Z)
                Lposition2 = New Point3d(circleCenter.X, circleCenter.Y - 0.05, circleCenter.Z)
            Else
                circleRadius = CellTextHeight + 0.5
                Dim y As Double
                y = (locus(0).Y - locus(2).Y) / 2
                circleCenter = New Point3d(locus(0).X + CellTextHeight, locus(0).Y - y, 0)

                'points for four lines to accommodate the style
                Lposition1 = New Point3d(circleCenter.X, circleCenter.Y + 0.5, circleCenter.Z)
                Lposition2 = New Point3d(circleCenter.X, circleCenter.Y - 0.5, circleCenter.Z)
            End If
            ''Part 1 
            wd.SubEntityTraits.FillType = FillType.FillAlways
            Dim pointSupL1 As New Point3d(Lposition1.X + circleRadius, Lposition1.Y, Lposition1.Z)
            Dim pointSupL2 As New Point3d(Lposition1.X - circleRadius, Lposition1.Y, Lposition1.Z)
            Dim MediumPoint1 As New Point3d((pointSupL1.X + pointSupL2.X) / 2, (pointSupL1.Y + (circleRadius / 2)), pointSupL1.Z)

            Dim pointC1L1 As New Point3d(Lposition1.X + CellTextHeight, Lposition1.Y, Lposition1.Z)
            Dim pointC1L2 As New Point3d(Lposition1.X - CellTextHeight, Lposition1.Y, Lposition1.Z)
            Dim MediumPointC1 As New Point3d((pointC1L1.X + pointC1L2.X) / 2, (pointC1L1.Y + (CellTextHeight / 2)), pointC1L1.Z)

            Dim pointSub1C1L1 As New Point3d(pointSupL2.X - 0.2, pointSupL2.Y, pointSupL2.Z)
            Dim pointSub1C1L2 As New Point3d(pointC1L2.X + 0.2, pointC1L2.Y, pointC1L2.Z)
            Dim MediumPoint3L1 As New Point3d((pointSupL2.X + pointC1L2.X) / 2, pointC1L2.Y - (0.4), pointC1L2.Z)

            wd.SubEntityTraits.FillType = FillType.FillAlways
            wd.SubEntityTraits.Color = 2

            Dim BulgeLine1 As New Autodesk.AutoCAD.DatabaseServices.Polyline
            BulgeLine1.AddVertexAt(0, New Point2d(pointSupL1.X, pointSupL1.Y), 0, 0, 0)
            BulgeLine1.AddVertexAt(1, New Point2d(pointSupL2.X, pointSupL2.Y), 0, 0, 0)
            ' Bulge 1 makes segment 0 a half circle running counter-clockwise from the right outer
            ' point to the left one, and the bulge of -1 on segment 5 runs clockwise from the left
            ' inner point to the right one, so both arcs bow upwards and the filled shape is an
            ' upper half ring.
            BulgeLine1.SetBulgeAt(0, 1)
            BulgeLine1.AddVertexAt(2, New Point2d(pointSub1C1L1.X, pointSub1C1L1.Y), 0, 0, 0)
            BulgeLine1.AddVertexAt(3, New Point2d(MediumPoint3L1.X, MediumPoint3L1.Y), 0, 0, 0)
            BulgeLine1.AddVertexAt(4, New Point2d(pointSub1C1L2.X, pointSub1C1L2.Y), 0, 0, 0)
            BulgeLine1.AddVertexAt(5, New Point2d(pointC1L2.X, pointC1L2.Y), 0, 0, 0)
            BulgeLine1.AddVertexAt(6, New Point2d(pointC1L1.X, pointC1L1.Y), 0, 0, 0)
            BulgeLine1.SetBulgeAt(5, -1)
            BulgeLine1.Closed = True

            ' Draws 6 segments starting at vertex 0; with Closed set and FillAlways, the outline
            ' is filled as one shape.
            wd.Geometry.Polyline(BulgeLine1, 0, 6)


            ''Part 2 
            Dim pointSupL1P2 As New Point3d(Lposition2.X + circleRadius, Lposition2.Y, Lposition2.Z)
            ' The lower part mirrors the upper one: its outer arc runs from left to right with
            ' bulge 1, so it bows downwards, and its V-shaped tail sits between the right ends and
            ' points up.
            Dim pointSupL2P2 As New Point3d(Lposition2.X - circleRadius, Lposition2.Y, Lposition2.Z)
            Dim pointC1L1P2 As New Point3d(Lposition2.X + CellTextHeight, Lposition2.Y, Lposition2.Z)
            Dim pointC1L2P2 As New Point3d(Lposition2.X - CellTextHeight, Lposition2.Y, Lposition2.Z)
            Dim pointSub2C1L1 As New Point3d(pointSupL1P2.X + 0.2, pointSupL1P2.Y, pointSupL2P2.Z)
            Dim pointSub2C1L2 As New Point3d(pointC1L1P2.X - 0.2, pointC1L1P2.Y, pointC1L1P2.Z)
            Dim MediumPoint1P2 As New Point3d((pointSupL1P2.X + pointC1L1P2.X) / 2, (pointC1L1P2.Y + 0.4), pointC1L1P2.Z)
            wd.SubEntityTraits.FillType = FillType.FillAlways
            wd.SubEntityTraits.Color = 2

            Dim BulgeLine2 As New Autodesk.AutoCAD.DatabaseServices.Polyline
            BulgeLine2.AddVertexAt(0, New Point2d(pointSupL2P2.X, pointSupL2P2.Y), 0, 0, 0)
            BulgeLine2.AddVertexAt(1, New Point2d(pointSupL1P2.X, pointSupL1P2.Y), 0, 0, 0)
            BulgeLine2.SetBulgeAt(0, 1)
            BulgeLine2.AddVertexAt(2, New Point2d(pointSub2C1L1.X, pointSub2C1L1.Y), 0, 0, 0)
            BulgeLine2.AddVertexAt(3, New Point2d(MediumPoint1P2.X, MediumPoint1P2.Y), 0, 0, 0)
            BulgeLine2.AddVertexAt(4, New Point2d(pointSub2C1L2.X, pointSub2C1L2.Y), 0, 0, 0)
            BulgeLine2.AddVertexAt(5, New Point2d(pointC1L1P2.X, pointC1L1P2.Y), 0, 0, 0)
            BulgeLine2.AddVertexAt(6, New Point2d(pointC1L2P2.X, pointC1L2P2.Y), 0, 0, 0)
            BulgeLine2.SetBulgeAt(5, -1)
            BulgeLine2.Closed = True

            wd.Geometry.Polyline(BulgeLine2, 0, 6)
            wd.SubEntityTraits.Color = mPortListTable.ColorIndex
            Return component
        End Function

        ''' <summary>
        ''' Turns each arc or line segment of a polyline into a Curve2d with a matching
        ''' HatchEdgeType code and appends both to the caller's collections in vertex order, the
        ''' paired form a hatch loop built from curves takes. Coincident, empty and point segments
        ''' add nothing.
        ''' </summary>
        Public Sub GetEdgeInformation(ByVal pline As Autodesk.AutoCAD.DatabaseServices.Polyline, _
        ByRef plCurves As Curve2dCollection, _
        ByRef edgeTypes As IntegerCollection)

            Dim i As Integer
            For i = 0 To pline.NumberOfVertices - 1
                Dim plSegType As SegmentType
                plSegType = pline.GetSegmentType(i)
                Select Case plSegType
                    Case SegmentType.Arc
                        Dim plArc As CircularArc2d
                        plArc = pline.GetArcSegment2dAt(i)
                        plCurves.Add(plArc)
                        ' The enum value's name is parsed back to the same value, which is stored
                        ' as an integer edge type.
                        edgeTypes.Add([Enum].Parse(GetType(HatchEdgeType), (HatchEdgeType.CircularArc).ToString))
                    Case SegmentType.Line
                        Dim plLine As LineSegment2d
                        plLine = pline.GetLineSegment2dAt(i)
                        plCurves.Add(plLine)
                        edgeTypes.Add([Enum].Parse(GetType(HatchEdgeType), (HatchEdgeType.Line).ToString))
                    Case SegmentType.Coincident
                    Case SegmentType.Empty
                    Case SegmentType.Point
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Draws the warning marker for the row: a filled circle in colour 1 of radius
        ''' circleRadius, a smaller filled circle in colour 2 on the same centre, and a filled
        ''' polygon in colour 1 built from two points on the outer circle. The centre sits at the
        ''' vertical middle of the first cell, offset to the right of its left edge by the inner
        ''' radius.
        ''' </summary>
        Private Function DrawCircle(ByVal wd As Autodesk.AutoCAD.GraphicsInterface.WorldDraw, ByVal mPortListTable As Table, ByVal index As Integer)
            Dim component As Object
            Dim locus As Point3dCollection

            Dim CellTextHeight As Double
            Dim circleCenter As Point3d
            Dim circleRadius As Double
            Dim firstCell As Cell = mPortListTable.Cells(index, 0)
            ' Example, drawing unit not 1, text height 2.5, extent points 0 and 2 at Y 10 and 6:
            ' CellTextHeight 1.25, radius 1.45, centre X is the left X plus 1.25, and centre Y is
            ' 10 - 2 = 8.
            CellTextHeight = CDbl(DirectCast(firstCell, CellRange).TextHeight / 2)
            locus = firstCell.GetExtents
            wd.SubEntityTraits.Color = 1
            'Get the extents of the cell for which the circle is drawn. Cell extents help in draw the circles relative to the text cells location (just outside the text height)

            If ImpliedSelection.oDrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.kImperial Then
                ' Drawing unit 1 uses the full text height and a margin of 0.01; other units use
                ' half the height and a margin of 0.2.
                CellTextHeight = CellTextHeight * 2
                circleRadius = CellTextHeight + 0.01
                '        Set the center point for the next circle (along the y - axis)
                Dim y As Double
                y = (locus(0).Y - locus(2).Y) / 2
                circleCenter = New Point3d(locus(0).X + CellTextHeight, locus(0).Y - y, 0)
            Else
                circleRadius = CellTextHeight + 0.2
                Dim y As Double
                y = (locus(0).Y - locus(2).Y) / 2
                circleCenter = New Point3d(locus(0).X + CellTextHeight, locus(0).Y - y, 0)
            End If

            wd.SubEntityTraits.FillType = FillType.FillAlways
            ' Table derives from BlockReference, so its Normal places the circles in the table's
            ' plane.
            wd.Geometry.Circle(circleCenter, circleRadius, DirectCast(mPortListTable, BlockReference).Normal)
            wd.SubEntityTraits.Color = 2

            ' The inner radius is smaller than circleRadius by the margin, so a ring of colour 1
            ' shows around the colour 2 disc.
            wd.Geometry.Circle(circleCenter, CellTextHeight, DirectCast(mPortListTable, BlockReference).Normal)
            Dim points As New Point3dCollection
            Dim PointUp As Point3d
            ' PolarPoint measures the angle from the +Y axis towards +X, so these two points lie
            ' on the outer circle at the given angles.
            PointUp = PolarPoint(circleCenter, 1.0471975511965976, circleRadius)
            Dim PointDown As Point3d
            PointDown = PolarPoint(circleCenter, 4.1887902047863905, circleRadius)

            Dim Point1, Point2, Point3 As New Point3d

            ' Offsets of 0.007 for drawing unit 1, or 0.1 otherwise, shift three corners of the
            ' polygon away from those circle points.
            If ImpliedSelection.oDrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.kImperial Then
                Point1 = New Point3d(PointUp.X, PointUp.Y - 0.007, 0)
                Point2 = New Point3d(PointDown.X + 0.007, PointDown.Y - 0.007, 0)
                Point3 = New Point3d(PointUp.X - 0.007, PointUp.Y, 0)
            Else
                Point1 = New Point3d(PointUp.X, PointUp.Y - 0.1, 0)
                Point2 = New Point3d(PointDown.X + 0.1, PointDown.Y - 0.1, 0)
                Point3 = New Point3d(PointUp.X - 0.1, PointUp.Y, 0)
            End If

            ' The order of the four corners sets the polygon's outline: Point3, PointDown, Point2,
            ' then Point1.
            points.Add(Point3)
            points.Add(PointDown)
            points.Add(Point2)
            points.Add(Point1)

            wd.SubEntityTraits.Color = 1
            wd.Geometry.Polygon(points)

            ' Sets the colour trait back to the table's colour index once the marker is drawn.
            wd.SubEntityTraits.Color = mPortListTable.ColorIndex
            Return component
        End Function

        ''' <summary>
        ''' Returns the point at distance radius from center with Z forced to 0; the sine goes to X
        ''' and the cosine to Y, so angle 0 with radius 2 from (5,5) gives (5,7,0).
        ''' </summary>
        Private Function PolarPoint(center As Point3d, angle As Double, radius As Double) As Point3d
            Dim pointRadius As New Point3d(center.X + radius * Math.Sin(angle), center.Y + radius * Math.Cos(angle), 0)
            Return pointRadius
        End Function

        ''' <summary>
        ''' Encodes Str as UTF-8 and packs it into a ResultBuffer after a 1001 application-name
        ''' entry, as binary 1004 entries of at most 127 bytes each; GetStrFromBuffer joins them
        ''' back together.
        ''' </summary>
        Friend Shared Function GetBufferFromString(ByVal Str As String, ByVal AppName As String) As ResultBuffer

            Dim AppNameBuf() As Byte
            Dim i, aMin, aMax As Integer
            Dim TargetByte As Byte()
            Dim AnActualByte(126) As Byte
            Dim SrcArr, TrgArr As Integer

            Dim RBuffer As New ResultBuffer
            RBuffer.Add(New TypedValue(1001, AppName))

            Dim cdon As New System.Text.UTF8Encoding
            AppNameBuf = cdon.GetBytes(Str)

            aMin = 0
            ' The bound (length - 1) / 127 is a Double rounded to an Integer. Example: 300 bytes
            ' give a bound of 2.35, rounded to 2, so passes 0, 1 and 2 yield chunks of 127, 127
            ' and 46 bytes.
            For i = 0 To (AppNameBuf.Length - 1) / 127
                ' A full 127-byte chunk is taken while more than 127 bytes remain from aMin on;
                ' the last chunk gets an array sized to exactly what is left.
                If aMin < (AppNameBuf.Length - 127) Then
                    SrcArr = aMin : TrgArr = 0 : aMax = 127
                    System.Array.Copy(AppNameBuf, SrcArr, AnActualByte, TrgArr, aMax)
                    RBuffer.Add(New TypedValue(1004, AnActualByte))
                    aMin += 127
                Else
                    ' Covers exact multiples of 127: with 254 bytes the second pass takes the
                    ' final full chunk, and the third pass finds aMin equal to the length and adds
                    ' nothing.
                    If aMin < AppNameBuf.Length Then
                        SrcArr = aMin : TrgArr = 0 : aMax = (AppNameBuf.Length - aMin)
                        ReDim AnActualByte(aMax - 1)
                        System.Array.Copy(AppNameBuf, SrcArr, AnActualByte, TrgArr, aMax)
                        RBuffer.Add(New TypedValue(1004, AnActualByte))
                        aMin += 127
                    End If
                End If
            Next

            Return RBuffer

        End Function


        ''' <summary>
        ''' Joins the byte arrays of all 1004 entries in buffer order and decodes them as UTF-8;
        ''' other entries, such as the 1001 application name, are ignored. Returns an empty string
        ''' for Nothing or for a buffer with no binary entries.
        ''' </summary>
        Public Function GetStrFromBuffer(ByVal myResBuffer As ResultBuffer) As String

            If myResBuffer Is Nothing Then
                Return String.Empty
            End If
            Dim TargetByte As Byte()
            Dim StartNumber, LineNumber As Integer
            Dim SrcArr, TrgArr As Integer

            Dim AnActual As Byte()

            LineNumber = 1
            Dim RetStr As String = String.Empty
            Dim encoder As TypedValue
            Dim edi = myResBuffer.GetEnumerator
            While edi.MoveNext()
                Dim myTV As TypedValue = edi.Current
                encoder = myTV
                Try
                    If encoder.TypeCode = 1004 Then
                        TargetByte = CType(encoder.Value, Byte())
                        ' The first chunk starts the array at index 0; each later chunk is
                        ' appended at the array's current length.
                        If LineNumber = 1 Then
                            StartNumber = 0
                            LineNumber = 2
                        Else
                            StartNumber = AnActual.Length
                            LineNumber += 1
                        End If
                        ' Example: chunks of 127 and 46 bytes grow the array first to 127 bytes
                        ' and then, with TrgArr at 172, to 173 bytes.
                        TrgArr = StartNumber + TargetByte.Length - 1
                        ReDim Preserve AnActual(TrgArr)
                        TargetByte.CopyTo(AnActual, StartNumber)
                    End If
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                End Try
            End While
            ' AnActual stays Nothing when no 1004 entry was found, and the empty string is
            ' returned.
            If Not IsNothing(AnActual) Then
                RetStr = ByteArrayToStr(AnActual)
            End If

            Return RetStr

        End Function

        ''' <summary>
        ''' Decodes dBytes as UTF-8, reversing the encoding step in GetBufferFromString.
        ''' </summary>
        Public Function ByteArrayToStr(ByVal dBytes As Byte()) As String
            Dim strTemp As String
            Dim UTF8 As New System.Text.UTF8Encoding
            strTemp = UTF8.GetString(dBytes)
            Return strTemp
        End Function

    End Class

End Class
