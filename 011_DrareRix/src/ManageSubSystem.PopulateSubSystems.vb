Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports HyDrawCAD_LibraryManager
Imports HyDrawCAD2024_Utility
Imports TalvaBex
Imports HyDrawCAD_CommonFunction
Imports ObvaRia

Partial Public Class ManageSubSystem
    Inherits UserControl

    'Function to find the drawing name and add it to the Array
    Private Sub PopulateSubSystems(ByRef drawingNames As DataTable, ByVal isOnlineData As Boolean)
        Dim strSymbolName As String
        Dim strLibraryName As String
        Dim strComponentType As String
        Dim strConstString As String
        Dim strMsg As String = String.Empty
        Dim oUtility As New CUtility

        strSymbolName = String.Empty
        strComponentType = String.Empty
        Dim Path() As String
        ' Starts the array with one unused slot. Each matched drawing grows the array by one and
        ' fills the slot before the new last one, so the last slot is always empty and a length of
        ' 1 means nothing matched. For example, two matched drawings give a length of 3, with
        ' entries in slots 0 and 1.
        ReDim Preserve Path(0)
        Dim symdrgName As String
        Dim spath As String
        Dim oLibraryData As SymbolLibraryData = Nothing
        Dim sDrawingName As DataTable
        Dim ValidDrgCounter As Integer = 0
        Dim strPath As String = oUtility.SubSystemDataPath & "\symbols"

        Dim oDrawing As HyDrawGenData = New HyDrawGenData
        'Get the number of rows in the datatable and assign that to count variable
        For counter = 0 To drawingNames.Rows.Count - 1
            'Tranfer the drawing name and path from the rows in drawingnames table to the variables for passing to function

            strLibraryName = "SubSystems"

            ' The library name is fixed just above, so this branch runs for every row, and a new
            ' SymbolLibraryData is built per row from the database name the lookup returns.
            If (strLibraryName.Trim <> String.Empty) Then
                'Find the corresponding database name according to the symbol library name
                Dim DatabaseName As String = GetDatabaseNamebyLibraryName(strLibraryName, strSymbolName, strComponentType)
                ' strComponentType is reused here to hold the database path relative to
                ' SubSystemDataPath. For a returned name DB1, the full path becomes
                ' SubSystemDataPath & "\MenuData\DB1".
                strComponentType = "\MenuData\" & DatabaseName
                'Find and append the path
                strConstString = oUtility.SubSystemDataPath & strComponentType
                'Get the database corresponding to the above filepath and store as database object
                If Not oLibraryData Is Nothing Then oLibraryData.Dispose()
                oLibraryData = New SymbolLibraryData(strConstString)
            End If
            If Not (oLibraryData Is Nothing) Then
                'Find if the corresponding drawing name has entry in the attributesmanagement table of the database
                symdrgName = drawingNames.Rows(counter).Item(0)
                'Initialize the path and symboltype to empty
                spath = String.Empty
                'Get the datatable for the corresponding drawing name
                sDrawingName = oLibraryData.GetSymbolDetailsByDrawingName(symdrgName)
                'assign the path and symboltyp
                spath = String.Empty

                'Check if the datatable returned is not null
                If Not sDrawingName Is Nothing Then
                    'Determine the data in the datatable is the expected data

                    For j = 0 To sDrawingName.Rows.Count - 1
                        ' When several rows come back for one drawing, only the Path of the last
                        ' row is kept.
                        spath = sDrawingName.Rows(j).Item("Path")
                    Next

                    'If the expected symbol details are found in the specified database
                    If spath <> String.Empty Then
                        'Find deduce the path to the symbol name and symbol library of format "filepath@drawingnames$ubolDatabasename@
                        'symbol" string and store in the path array
                        ValidDrgCounter += 1
                        ' Grows the array so the slot filled next is never the last one, which
                        ' keeps the trailing empty slot.
                        ReDim Preserve Path(ValidDrgCounter)
                        ' Each entry joins the stored path, the drawing name and the fixed
                        ' /Symbols suffix with @. For example, path Valves and drawing Pump1 give
                        ' Valves@Pump1@/Symbols.
                        Path(ValidDrgCounter - 1) = spath & "@" & symdrgName & "@/Symbols"
                        sDrawingName = Nothing
                    End If
                End If
            End If
        Next

        ' Must dispose the database regardless
        If Not oLibraryData Is Nothing Then
            ' Releases the library object still held once the loop ends.
            oLibraryData.Dispose()
            oLibraryData = Nothing
        End If


        If Not oDrawing Is Nothing Then
            oDrawing.Dispose()
            oDrawing = Nothing
        End If

        'If no symbol is found, 0th index will be empy
        If Path.Length = 1 Then
            ' The message and early return happen only for online data. For other data, an empty
            ' result still reaches DisplaySymbols with its single empty slot.
            If isOnlineData Then
                MsgBox(resManager.GetString("TheSymbolDoesnotExistInYourLibrary"), MsgBoxStyle.OkOnly, FPtMsgCaption)
                Return
            End If
        End If
        ' Only AutoCAD runtime exceptions are caught and ignored. If DisplaySymbols throws one,
        ' the status label is not updated and keeps its earlier text.
        Try
            'Perform the insert operations based on the above data
            DisplaySymbols(oUtility.SubSystemDataPath, Path, False, "")
            LblHelpManage.Text = InsertStatusMsg

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Maps an application description to an ID by substring, checked in order and
    ''' case-sensitively. Pneumatic Circuit gives 2, a string naming both Hydraulic and Pneumatic
    ''' gives 1, and a string naming none also falls back to 1.
    ''' </summary>
    Private Function GetApplicationIDFromString(ByVal AppString As String) As Integer

        If AppString.Contains("Hydraulic") Then
            Return 1
        ElseIf AppString.Contains("Pneumatic") Then
            Return 2
        ElseIf AppString.Contains("Electrical") Then
            Return 3
        Else
            Return 1
        End If

    End Function

    Private Sub SendCommand(ByVal Name As String)

        ' Two Ctrl+C characters go first so AutoCAD cancels any command still running before the
        ' named one starts. This call does not echo to the command line.
        oActiveDocument.SendStringToExecute(Chr(3) & Chr(3), True, False, False)
        ' The carriage return submits the command name, and this call echoes it.
        oActiveDocument.SendStringToExecute(Name & vbCr, True, False, True)

    End Sub

    Private Sub HyDrawPropManager_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' KeyPress only receives the character, so the key code is stored here for the KeyPress
        ' handler to test.
        KeyPressed = e.KeyCode

    End Sub
    Private Sub HyDrawPropManager_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress

        ' Tab moves focus to the next control, and the key is marked handled so it is not
        ' processed again.
        If KeyPressed = Windows.Forms.Keys.Tab Then

            Me.ProcessTabKey(True)
            e.Handled = True

        ElseIf KeyPressed = Windows.Forms.Keys.Enter Then

        End If

    End Sub
    ''' <summary>
    ''' Matches the library name without regard to case over 1-based indices, and the first match
    ''' wins. It returns the database name, passes back the library name and database path through
    ''' the ByRef arguments, and updates SubSystemLibPath. With no match, all three results are
    ''' empty strings and SubSystemLibPath keeps its earlier value.
    ''' </summary>
    Private Shared Function GetDatabaseNamebyLibraryNameSubSystem(ByVal LibraryName As String, ByRef DataLibrary As String, ByRef DatabasePath As String) As String
        'Initialize the database,library object and the library name,library,path to empty since the 
        'values are to be found
        Dim DatabaseName As String = String.Empty
        Dim LibName As String = String.Empty
        Dim LibPath As String = String.Empty
        'Get the number of libraries present
        Dim LibraryCount As Short = oLibList.getCount()
        'For each of the library, check if the library name is equal to the name we are
        'searching for
        For i As Short = 1 To LibraryCount

            If (UCase(LibraryName) = UCase(oLibList.GetLibraryName(i))) Then
                'If the specified library name is found, find the datbase name
                DatabaseName = oLibList.GetDataBaseName(i)
                'Find the library name
                LibName = oLibList.GetLibraryName(i)
                'Find the library path
                LibPath = oLibList.GetDataBasePath(i)
                SubSystemLibPath = oLibList.GetSymbolLibraryPath(i)
                Exit For
            End If
        Next
        'Return the corresponding name,library and path
        GetDatabaseNamebyLibraryNameSubSystem = DatabaseName
        DataLibrary = LibName
        DatabasePath = LibPath

        ' Resets the Visual Basic Err object if an earlier error left a number in it.
        If Err.Number <> 0 Then
            Err.Clear()
        End If
    End Function
    ''' <summary>
    ''' Finds the library by name, ignoring case, and returns its child-library flag from oLibList.
    ''' Because the return type is String, both the found flag and the False used when no name
    ''' matches come back as text, such as "False".
    ''' </summary>
    Private Shared Function isChildLibrary(ByVal LibraryName As String) As String
        'Get the number of libraries present
        Dim LibraryCount As Integer = oLibList.getCount()
        'For each of the library, check if the library name is equal to the name we are
        'searching for
        For i As Integer = 1 To LibraryCount

            If (UCase(LibraryName) = UCase(oLibList.GetLibraryName(i))) Then
                'If the specified library name is found, find the datbase name
                isChildLibrary = oLibList.isChildLibrary(i)

                Exit Function
            End If
        Next

        isChildLibrary = False


    End Function
    ''' <summary>
    ''' Works like the name lookup above, but matches the given folder against each library's symbol
    ''' library path, ignoring case, and records the match in symbolLibPath. Without a match, the
    ''' results are empty and symbolLibPath is left as it was.
    ''' </summary>
    Private Function GetDatabaseNamebySymbolFolderName(ByVal SymbolFolderName As String, ByRef DataLibrary As String, ByRef DatabasePath As String) As String
        'Initialize the database,library object and the library name,library,path to empty since the 
        'values are to be found
        Dim DatabaseName As String = String.Empty
        Dim LibName As String = String.Empty
        Dim LibPath As String = String.Empty
        Dim sLibFolderName As String = String.Empty
        'Get the number of libraries present
        Dim LibraryCount As Short = oLibList.getCount()
        'For each of the library, check if the library name is equal to the name we are
        'searching for
        For i As Short = 1 To LibraryCount

            If (UCase(SymbolFolderName) = UCase(oLibList.GetSymbolLibraryPath(i))) Then
                'If the specified library name is found, find the datbase name
                DatabaseName = oLibList.GetDataBaseName(i)
                'Find the library name
                LibName = oLibList.GetLibraryName(i)
                'Find the library path
                LibPath = oLibList.GetDataBasePath(i)
                symbolLibPath = oLibList.GetSymbolLibraryPath(i)
                Exit For
            End If
        Next
        'Return the corresponding name,library and path
        GetDatabaseNamebySymbolFolderName = DatabaseName
        DataLibrary = LibName
        DatabasePath = LibPath


    End Function

    'Find symbol details based on the drawing name passed
    Public Function GetSymbolDetailsByDrawingName(strDatabasePath As String, strDrawingName As String, ByRef strPath As String, _
                                                      ByRef strSymbolType As String, ByRef strComponentType As String, _
                                                      ByRef strMsg As String) As Boolean

        'Create a library data object of the database that corresponds to the current library

        Dim SymData As SymbolLibraryData
        ' Opens the library data for the given database path. The object is released right after
        ' the lookup, and only the returned table is read below.
        SymData = New SymbolLibraryData(strDatabasePath)
        'Build the datatable for the drawing name specified 
        Dim sDrawingName As DataTable
        sDrawingName = SymData.GetSymbolDetailsByDrawingName(strDrawingName)

        ' Must dispose the database regardless
        If Not SymData Is Nothing Then
            SymData.Dispose()
            SymData = Nothing
        End If

        'If the datatable holding the drawing details is not null, extract the path, applicationID and Component type as specified 
        'and add it to the specified string variables
        If Not sDrawingName Is Nothing Then
            Dim GenLib As HyDrawGenData = New HyDrawGenData
            Dim CompLib As ComponentData = New ComponentData

            ' If several rows match, the ByRef outputs end up holding the last row's values. Each
            ' field is read in its own Try, so an AutoCAD runtime exception blanks only that
            ' field; other exception types are not caught here.
            For j = 0 To sDrawingName.Rows.Count - 1
                Try

                    strPath = sDrawingName.Rows(j).Item("Path")
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    strPath = ""
                End Try

                Try

                    ' The stored ApplicationID becomes an application name through HyDrawGenData,
                    ' and ComponentTypeID below becomes a component type name through
                    ' ComponentData.
                    strSymbolType = GenLib.GetApplicationName(sDrawingName.Rows(j).Item("ApplicationID"))
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    strSymbolType = ""
                End Try

                Try
                    strComponentType = CompLib.GetCompTypeFromCompTypeID(sDrawingName.Rows(j).Item("ComponentTypeID"))
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    strComponentType = ""
                End Try
            Next
            If Not CompLib Is Nothing Then
                CompLib.Dispose()
                CompLib = Nothing
            End If

            If Not GenLib Is Nothing Then
                GenLib.Dispose()
                GenLib = Nothing
            End If
        End If

        ' Returns True in every case, including when no details were found. In that case strPath,
        ' strSymbolType and strComponentType keep whatever the caller passed in.
        Return True
    End Function

    Sub PopulateManageSubSystems()
        Try
            Control.CheckForIllegalCrossThreadCalls = False
            ' Makes the control repaint fully whenever it is resized, so the owner-drawn tree is
            ' redrawn at the new size.
            Me.ResizeRedraw = True
            'Set settings
            Btn_AddNewFolder.Visible = True
            Btn_RenameFolder.Visible = False
            Btn_DeleteFolder.Visible = False

            Dim oHyDrawGenData As New HyDrawGenData
            LibraryID = oHyDrawGenData.GetLibraryID("Subsystems")

            ' Settings come from the active document. Their Application value yields
            ' Applicationid, which GetComponentTypeFilterData later uses to resolve a component
            ' type ID.
            DrawingSettings = CUtility.ReadData(oActiveDocument)

            'Fill list view
            oSymbolProperty = New SymbolProperty(oActiveDocument)

            oApplication = DrawingSettings.Application

            Applicationid = oHyDrawGenData.GetApplicationID(oApplication)
            oHyDrawGenData.Dispose()

            ' The graphics object is kept in the gph field because the tree's DrawNode handler
            ' reads its DpiX on every paint.
            gph = Me.CreateGraphics

            Try

                ' Only exactly 144 DPI (96 times 1.5) gets the taller 24-pixel rows. Settings such
                ' as 120 or 192 DPI keep the default row height.
                If gph.DpiX = 96.0 * 1.5 Then
                    TreeViewComponent.ItemHeight = 24
                End If

                ' ShowInsertExplorer runs first because it rebuilds oLibList, which the library
                ' lookup functions read.
                ShowInsertExplorer()

                PopulateComponentType()
                Dim FindLoadSymbol As Boolean = True
                tsbAddDWGSymbol.Visible = False
            Catch ex As System.NullReferenceException

            Catch er As Autodesk.AutoCAD.Runtime.Exception
            Finally

            End Try

            SelectedLibraryName = "Subsystems"
            ' The help text depends on which pane is open: navigation help while the library pane
            ' is shown, and the insert status once the collapse button has hidden it.
            If SplitContainerLibrary.Panel1Collapsed = False Then
                LblHelpManage.Text = resManager.GetString("NavigateThroughSymbolLibrary")
            Else
                LblHelpManage.Text = InsertStatusMsg
            End If

            Btn_Add.Visible = False
            SplitContainerSymbol.Panel2Collapsed = True
            Try
                Me.Show()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
            End Try

            ' isLoad is set only after setup finishes, including when the inner block ended in a
            ' caught exception.
            isLoad = True
            Me.Visible = True
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Refreshes the document-based settings on every call. The tree and component list are rebuilt
    ''' only when the subsystem data path has changed.
    ''' </summary>
    Public Sub UpdateManageSubsystems()

        oActiveDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim oHyDrawGenData As New HyDrawGenData
        LibraryID = oHyDrawGenData.GetLibraryID("Subsystems")

        Dim oSettings As HyDrawCAD2024_Utility.Settings = CUtility.ReadData(oActiveDocument)

        'Fill list view
        oSymbolProperty = New SymbolProperty(oActiveDocument)

        oApplication = oSettings.Application

        Applicationid = oHyDrawGenData.GetApplicationID(oApplication)
        oHyDrawGenData.Dispose()

        If gph IsNot Nothing Then gph.Dispose()
        gph = Me.CreateGraphics

        Try

            If gph.DpiX = 96.0 * 1.5 Then
                TreeViewComponent.ItemHeight = 24
            End If

            Dim oCurrentUtility As New CUtility

            ' If the stored path equals the current one, the existing tree and list are kept. This
            ' happens, for example, when switching between two drawings that share a data path.
            If Not TopLevelLibraryPath = oCurrentUtility.SubSystemDataPath Then


                oUtility = New CUtility
                ' The new path is stored before rebuilding, so later calls compare against it.
                TopLevelLibraryPath = oCurrentUtility.SubSystemDataPath
                ShowInsertExplorer()


                ListViewExplorer.Clear()

                PopulateComponentType()

                SelectedLibraryName = "Subsystems"

            End If

            oCurrentUtility = Nothing
        Catch ex As System.NullReferenceException

        Catch er As Autodesk.AutoCAD.Runtime.Exception

        Finally

        End Try


    End Sub

    Private Sub ShowInsertExplorer()
        Try
            Dim [lib] As Short
            Dim DatabaseName As String = String.Empty
            ' A new library list replaces oLibList on each call. The three library lookup
            ' functions in this class read this instance.
            oLibList = New CLibraryList

            For [lib] = 1 To oLibList.getCount()
                If oLibList.GetIsDefaultData([lib]) = True Then
                    DatabaseName = oLibList.GetLibraryName([lib])
                End If
            Next

            PopulateSubSystemTreeView("SubSystem")


        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ' Only AutoCAD runtime exceptions are reported to the user; other exceptions propagate
            ' to the caller.
            MsgBox(ex.Message, , MsgCaption)
        End Try
    End Sub
    ''' <summary>
    ''' True shows every folder and symbol editing control and both context menus; False hides them
    ''' all.
    ''' </summary>
    Private Sub DisableModification(ByVal Check As Boolean)
        If Check = False Then
            ContextMenuLibrary.Visible = False
            ContextMenuStripFolder.Visible = False
            Btn_AddNewFolder.Visible = False
            Btn_RenameFolder.Visible = False
            Btn_DeleteFolder.Visible = False
            Btn_DeleteSymbol.Visible = False
            Btn_Add.Visible = False
            Btn_EditSymbol.Visible = False

        ElseIf Check = True Then
            ContextMenuLibrary.Visible = True
            ContextMenuStripFolder.Visible = True
            Btn_Add.Visible = True
            Btn_AddNewFolder.Visible = True
            Btn_RenameFolder.Visible = True
            Btn_DeleteFolder.Visible = True
            Btn_DeleteSymbol.Visible = True
            Btn_EditSymbol.Visible = True
        End If
    End Sub
    ''' <summary>
    ''' Hides the library pane and shows the expand button so the pane can be reopened.
    ''' PopulateManageSubSystems picks its help text from this collapsed state.
    ''' </summary>
    Private Sub PictBoxUp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnCollapse.Click
        SplitContainerLibrary.Panel1Collapsed = True
        SplitContainerLibrary.Panel2Collapsed = False
        BtnExpand.Visible = True
    End Sub

    ''' <summary>
    ''' The collapse button looks flat until hovered and returns to flat when the pointer leaves.
    ''' </summary>
    Private Sub PictureBox2_MouseHover(sender As Object, e As EventArgs) Handles BtnCollapse.MouseHover
        BtnCollapse.FlatStyle = FlatStyle.Standard
    End Sub

    Private Sub PictureBox2_MouseLeave(sender As Object, e As EventArgs) Handles BtnCollapse.MouseLeave
        BtnCollapse.FlatStyle = FlatStyle.Flat
    End Sub

    Private Sub HyDrawPropManager_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' oUtility is created before population because handlers such as DeleteFolderAndContents
        ' read SubSystemDataPath from it.
        oUtility = New CUtility
        PopulateManageSubSystems()

        ' The minimum of 26 pixels is scaled by DpiX/96. At 120 DPI this gives 32.5, which the
        ' Integer property rounds to even as 32; at 144 DPI it gives 39. The splitter is then
        ' placed so the lower panel sits at exactly that minimum height.
        SplitContainerSearch.Panel2MinSize = ChangeDimValueAccordingToDPI(26, PanelSearchSymbol)
        SplitContainerSearch.SplitterDistance = SplitContainerSearch.Height - SplitContainerSearch.Panel2MinSize

    End Sub

    Private Sub SaveSettings()
        Try
            ' Persists My.Settings. Only AutoCAD runtime exceptions are swallowed here.
            My.Settings.Save()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Deletes depth first, processing every child before its parent. A folder with two subfolders
    ''' causes three deletions, the subfolders first, each passing its node's Tag as the item to
    ''' delete.
    ''' </summary>
    Private Sub DeleteFolderAndContents(ByVal Node As TreeNode)
        If (Node.Nodes.Count > 0) Then
            For i As Integer = 0 To Node.Nodes.Count - 1
                DeleteFolderAndContents(Node.Nodes(i))
            Next
        End If
        Dim strDatabasePath As String = oUtility.SubSystemDataPath & "\Symbols"
        ' Each call builds and disposes its own Subsystems object, so none is shared across the
        ' recursion.
        Dim ComponentData As New Subsystems
        ComponentData.DeleteSubSystemNEW(Node.Tag, strDatabasePath, "Subsystems")
        If Not ComponentData Is Nothing Then
            ComponentData.Dispose()
            ComponentData = Nothing
        End If
    End Sub

    Private Sub TreeView1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeViewComponent.MouseUp
        Dim ClickedNode As TreeNode
        ' When ParentNode is set, it takes precedence over the node under the pointer.
        If ParentNode Is Nothing Then
            ClickedNode = TreeViewComponent.GetNodeAt(e.X, e.Y)
        Else
            ClickedNode = ParentNode
        End If

        TreeViewComponent.SelectedNode = ClickedNode
        ' On a right-click, Expand is enabled only for a collapsed node with children, and
        ' Collapse only for an expanded node with children. Clicking empty space disables both and
        ' leaves Rename and Delete as they were.
        If e.Button = MouseButtons.Right Then
            If ClickedNode Is Nothing Then
                ExpandToolStripMenuItem.Enabled = False
                CollapseToolStripMenuItem.Enabled = False
            Else
                RenameToolStripMenuItem.Enabled = True
                DeleteToolStripMenuItem.Enabled = True
                If ClickedNode.IsExpanded = False Then
                    If ClickedNode.Nodes.Count = 0 Then
                        ExpandToolStripMenuItem.Enabled = False
                    Else
                        ExpandToolStripMenuItem.Enabled = True
                    End If
                Else
                    ExpandToolStripMenuItem.Enabled = False
                End If
                If (ClickedNode.IsExpanded) Then
                    If ClickedNode.Nodes.Count = 0 Then
                        CollapseToolStripMenuItem.Enabled = False
                    Else
                        CollapseToolStripMenuItem.Enabled = True
                    End If
                Else
                    CollapseToolStripMenuItem.Enabled = False
                End If
            End If
            TreeViewComponent.ContextMenuStrip = ContextMenuStripFolder
        ElseIf e.Button = MouseButtons.Left Then
            ' A left-click on a node reveals the rename and delete buttons hidden at start-up and
            ' enables the matching toolbar buttons. Clicking empty space only disables the toolbar
            ' buttons.
            If (TreeViewComponent.SelectedNode Is Nothing) Then
                tsbRenameFolder.Enabled = False
                tsbDeleteFolderBut.Enabled = False
            Else
                Btn_RenameFolder.Visible = True
                Btn_DeleteFolder.Visible = True
                tsbRenameFolder.Enabled = True
                tsbDeleteFolderBut.Enabled = True
            End If

        End If
    End Sub

    ''' <summary>
    ''' Changes color of the symbol as per the settings for the given symbolid
    ''' </summary>
    ''' <param name="SymbolID"></param>
    ''' <remarks></remarks>
    Private Sub SetSymbolColorPerSetting(ByVal SymbolID As Autodesk.AutoCAD.DatabaseServices.ObjectId)
        ' Settings are read again on every call, so a change to the symbol colour option applies
        ' without reloading the panel.
        Dim setLayer As New LayerSettings
        'Read Settings
        DrawingSettings = CUtility.ReadData(oActiveDocument)
        If DrawingSettings.ChangeSymbolColor = True Then
            setLayer.ChangeSymbolToNonColorForInsert(oActiveDocument, SymbolID)
        End If
    End Sub

    Private Sub ChangeSymbolToNonColor(oDoc As Document)
        Dim setLayer As New LayerSettings
        setLayer.ChangeSymbolToNonColor(oDoc)
        setLayer = Nothing

    End Sub

    Private Sub ChangeSymbolTOColor()
        ' All layer changes share one transaction, so they commit together or, after an AutoCAD
        ' runtime exception, are rolled back together.
        Dim tr As Autodesk.AutoCAD.DatabaseServices.Transaction = oActiveDocument.Database.TransactionManager.StartTransaction()
        Try
            Dim LayerTbl As Autodesk.AutoCAD.DatabaseServices.LayerTable
            LayerTbl = tr.GetObject(oActiveDocument.Database.LayerTableId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
            Dim rec As Autodesk.AutoCAD.DatabaseServices.LayerTableRecord
            Dim resColor As String = String.Empty
            Dim intColor As Int16
            Dim setLayer As New LayerSettings

            For Each recId As Autodesk.AutoCAD.DatabaseServices.ObjectId In LayerTbl
                ' Each layer is opened for write so its colour can change, then downgraded back to
                ' read after the check.
                rec = tr.GetObject(recId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite)
                ' An empty result means the layer holds no stored colour and is left unchanged.
                ' Otherwise the text is parsed as a colour index, so "1" gives index 1.
                resColor = setLayer.ReadLayerColorFromLayerXData(oActiveDocument, tr, rec.Name)
                If resColor <> "" Then
                    intColor = Convert.ToInt16(resColor)
                    rec.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.None, intColor)
                End If
                rec.DowngradeOpen()
            Next
            setLayer = Nothing
            tr.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            tr.Abort()
        Finally
            ' The transaction is disposed on every path, which discards any changes not yet
            ' committed. A parse failure in Convert.ToInt16 is not an AutoCAD exception, so it
            ' bypasses both Commit and Abort and reaches only this step.
            tr.Dispose()
        End Try
    End Sub


    Private Sub tsbEditSymbol_Click(sender As Object, e As EventArgs) Handles Btn_EditSymbol.Click, tsbEditSymbol.Click
        oUtility = New CUtility
        ' Editing proceeds only with write permission to the data.
        If oUtility.CheckDataWritePermission(False) = True Then

            ' PerformClick does nothing on a disabled menu item, so the item is enabled first to
            ' make sure the edit handler runs.
            If EditSymbolToolStripMenuItem.Enabled = False Then
                EditSymbolToolStripMenuItem.Enabled = True
            End If
            EditSymbolToolStripMenuItem.PerformClick()

        End If
    End Sub

    Private Sub tsbDeleteSymbol_Click(sender As Object, e As EventArgs) Handles Btn_DeleteSymbol.Click, tsbDeleteSymbol.Click
        oUtility = New CUtility
        If oUtility.CheckDataWritePermission(False) = True Then
            ' The delete runs through the menu item's handler. Afterwards, ControlListViewClick
            ' updates the list state, and LibraryChangedEvent notifies subscribers.
            DeleteSymbolToolStripMenuItem.PerformClick()
            ControlListViewClick(False, False)
            RaiseEvent LibraryChangedEvent()
        End If
    End Sub

    Private Sub TreeViewComponent_DrawNode(sender As Object, e As DrawTreeNodeEventArgs) Handles TreeViewComponent.DrawNode
        'To display the folders and images we to draw the treviewnodes ourself
        Dim Box As Rectangle = e.Node.Bounds


        ' The highlight is 10 pixels wider and 2 pixels shorter than the node bounds and starts 35
        ' pixels further right, past the glyph and folder icons. For bounds at X 40, it starts at
        ' X 75. X is restored afterwards so the icons are placed from the node's own origin.
        If (e.Node.IsSelected) Then
            Box.Width = Box.Width + 10
            Box.Height = Box.Height - 2
            Box.X = Box.X + 35
            Dim b As New SolidBrush(Color.LightSkyBlue)
            e.Graphics.FillRectangle(b, Box)
            b.Dispose()
            Box.X = Box.X - 35
        End If
        Dim AddHeight As Double = 0
        ' At exactly 144 DPI, the text rectangle is made 7 pixels taller to match the 24-pixel
        ' rows set during population.
        If gph.DpiX = 96.0 * 1.5 Then
            AddHeight = 7
        End If

        ' Nodes with children get an expand or collapse glyph at the left of the bounds plus a
        ' folder icon 17 pixels to its right. Leaf nodes get only the folder icon.
        If (e.Node.Nodes.Count > 0) Then
            Dim ImageBox As New Point(Box.Location.X - 1, Box.Location.Y + 2)
            Dim OpenClosedBackImage As Image = Nothing

            ' The Integer X is compared with the text 0, which Visual Basic converts, so a node
            ' whose bounds start at X 0 gets nothing drawn.
            If (e.Node.Bounds.X <> "0") Then

                If e.Node.IsExpanded = True OrElse e.Node.Nodes.Count < 1 Then
                    OpenClosedBackImage = My.Resources.collapse_16
                Else
                    OpenClosedBackImage = My.Resources.expand_16
                End If

                Dim OpenClosedBackGraphics As Graphics = Graphics.FromImage(OpenClosedBackImage)
                Dim OpenClosedBackHdc As IntPtr = OpenClosedBackGraphics.GetHdc
                OpenClosedBackGraphics.ReleaseHdc()
                e.Graphics.DrawImage(OpenClosedBackImage, ImageBox)
                OpenClosedBackGraphics.Dispose()
                OpenClosedBackImage.Dispose()

                Dim ImageBoxFolder As New Point(Box.Location.X + 17, Box.Location.Y + 2)
                Dim OpenFolderImage As Image
                ' Selected nodes show the open folder image; all others show the closed one.
                If (e.Node.IsSelected) Then
                    OpenFolderImage = My.Resources.Open_standing_folder_16
                Else
                    OpenFolderImage = My.Resources.Closed_standing_folder_16
                End If
                Dim OpenFolderGraphics As Graphics = Graphics.FromImage(OpenFolderImage)
                Dim OpenFolderHdc As IntPtr = OpenFolderGraphics.GetHdc
                OpenFolderGraphics.ReleaseHdc()
                e.Graphics.DrawImage(OpenFolderImage, ImageBoxFolder)
                OpenFolderGraphics.Dispose()
                OpenFolderImage.Dispose()

                Dim TextFont As Font = e.Node.NodeFont
                If (TextFont Is Nothing) Then TextFont = TreeViewComponent.Font
                Dim FontColor As Brush = SystemBrushes.WindowText
                Dim BoxString As Rectangle = Box
                BoxString.Width = BoxString.Width + 100
                BoxString.Height = BoxString.Height + AddHeight
                ' Inflating by -35 moves the text 35 pixels right and narrows it by 70, so with
                ' the extra 100 the text box is 30 wider than the node. Bounds at X 40 and width
                ' 60 give a text box at X 75 and width 90, just past the folder icon that ends at
                ' X 73.
                e.Graphics.DrawString(e.Node.Text, TextFont, FontColor, Rectangle.Inflate(BoxString, -35, 0))
            End If
        ElseIf (e.Node.Bounds.X <> "0") Then
            ' Leaf nodes use the same folder icon and text layout as the branch above, without the
            ' glyph.
            Dim ImageBoxFolder As New Point(Box.Location.X + 17, Box.Location.Y + 2)
            Dim OpenFolderImage As Image
            If (e.Node.IsSelected) Then
                OpenFolderImage = My.Resources.Open_standing_folder_16
            Else
                OpenFolderImage = My.Resources.Closed_standing_folder_16
            End If
            e.Graphics.DrawImage(OpenFolderImage, ImageBoxFolder)
            OpenFolderImage.Dispose()

            Dim TextFont As Font = e.Node.NodeFont
            If (TextFont Is Nothing) Then TextFont = TreeViewComponent.Font
            Dim FontColor As Brush = SystemBrushes.WindowText
            Dim BoxString As Rectangle = Box
            BoxString.Width = BoxString.Width + 100
            BoxString.Height = BoxString.Height + AddHeight
            e.Graphics.DrawString(e.Node.Text, TextFont, FontColor, Rectangle.Inflate(BoxString, -35, 0))
        End If


    End Sub
    ''' <summary>
    ''' Fills CompTypeIDList with the component type IDs used as a filter. For the all-types entry,
    ''' every ID from the first column of oComponentType is appended, growing the array by one each
    ''' time. For a single type, the list holds the ID looked up from that name and the current
    ''' Applicationid.
    ''' </summary>
    Private Function GetComponentTypeFilterData() As Boolean
        Dim oComp As ComponentData = New ComponentData
        If ComboBoxCompType.Text = resManager.GetString("AllComponentTypes") Then
            If Not oComponentType Is Nothing Then
                For i As Integer = 0 To oComponentType.Rows.Count - 1
                    If CompTypeIDList Is Nothing Then
                        ReDim CompTypeIDList(0)
                        CompTypeIDList(0) = oComponentType.Rows(i).Item(0)
                    Else
                        ReDim Preserve CompTypeIDList(CompTypeIDList.Length)
                        CompTypeIDList(CompTypeIDList.Length - 1) = oComponentType.Rows(i).Item(0)
                    End If
                Next
            End If
        Else
            Dim compTypeID As Integer
            compTypeID = oComp.GetCompTypeIDFromCompType(ComboBoxCompType.Text, Applicationid)
            ' ReDim Preserve to size 0 keeps only the first element, which is then overwritten.
            ReDim Preserve CompTypeIDList(0)
            CompTypeIDList(0) = compTypeID
        End If
        oComp.Dispose()
        oComp = Nothing
    End Function

    ''' <summary>
    ''' Scales a pixel value by the control's horizontal DPI relative to 96, so 26 at 144 DPI gives
    ''' 39. With no control, the value is returned unchanged.
    ''' </summary>
    Public Shared Function ChangeDimValueAccordingToDPI(ByVal Value As Double, ByVal oControl As Control) As Double
        Try
            If Not oControl Is Nothing Then
                Dim oGraph As Graphics = oControl.CreateGraphics
                Dim FactorDPI As Double = oGraph.DpiX / 96
                ChangeDimValueAccordingToDPI = Value * FactorDPI
                oGraph.Dispose()
            Else
                ChangeDimValueAccordingToDPI = Value
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception

        End Try
    End Function

    ''' <summary>
    ''' Delegates to ChangeSearchPanel.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles BtnCollapseSerach.Click
        ChangeSearchPanel()

    End Sub


End Class
