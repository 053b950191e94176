Imports Autodesk.AutoCAD.Runtime
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Imports HydrawCAD_Exception
Imports System.IO
Imports System.Xml
Imports TalvaBex
Imports HyDrawCAD2024_Utility
Imports System.Resources
Imports ApplicationServices = Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports System.Linq
Imports HydrawCAD_Common
Imports ObvaRia
Imports HyDrawCAD2024_LicenseCheck
Imports HyDraw_Common

Partial Public Class ManageSymbol
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Rebuilds both component-type dropdowns from the symbol library named in ComLibrary.Text,
    ''' listing only the type IDs that library actually uses. The order is always the "all types"
    ''' entry first, then the used types, then the "None" entry last. If the component data
    ''' connection fails, the error is stored in ErrorinConnection and both lists are left
    ''' untouched. Any later exception is swallowed, which can leave the lists partly filled.
    ''' </summary>
    Private Sub PopulateComponentType()
        Dim strLibraryFrom As String = String.Empty
        Dim SmbLibName As String = String.Empty
        Try
            Dim oGetComponentTypeData As New ComponentData
            If oGetComponentTypeData.ErrorInConnection() Then
                ErrorinConnection = oGetComponentTypeData.ErrorInConnection
                Exit Sub
            End If
            ComboBoxCompType.Items.Clear()
            ComboCompSearch.Items.Clear()

            ComboBoxCompType.Items.Add(resManager.GetString("AllComponentTypes")) 'Finding the component type which are not Used 
            ComboCompSearch.Items.Add(resManager.GetString("AllComponentTypes")) 'Finding the component type which are not Used


            ' Keeps the current text so the previous choice can be put back at the end, if the
            ' rebuilt list still contains it.
            Dim SelectedItem As String = ComboBoxCompType.Text
            ' Only the third ByRef output, the database path, is used here. The call also sets the
            ' shared symbolLibPath as a side effect.
            GetDatabaseNamebyLibraryName(ComLibrary.Text, strLibraryFrom, SmbLibName)
            SmbLibName = oUtility.SymbolLibraryPath & SmbLibName

            Dim oSymbols As New SymbolLibraryData(SmbLibName)
            Dim Results3 As DataTable = oSymbols.GetComponentTypeIDsUsed
            oSymbols.Dispose()
            If Results3 IsNot Nothing Then
                If Results3.Rows.Count > 0 Then
                    ' The used-ID table is turned into a table of names, and column 0 of each
                    ' returned row is taken as the display text.
                    oComponentType = oGetComponentTypeData.GetComponentTypeNames(Results3)
                    If oComponentType IsNot Nothing Then
                        For i As Integer = 0 To oComponentType.Rows.Count - 1
                            ComboBoxCompType.Items.Add(oComponentType.Rows(i).Item(0))
                            ComboBoxCompType.SelectedIndex = 0 'aded on 28.10.2010 to fix issue of not displying properties of newly added symbol.

                            ComboCompSearch.Items.Add(oComponentType.Rows(i).Item(0))
                            ComboCompSearch.SelectedIndex = 0
                        Next
                    End If


                End If
            End If
            ComboBoxCompType.Items.Add(resManager.GetString("None")) 'Add default not existing component Type
            ComboCompSearch.Items.Add(resManager.GetString("None")) 'Add default not existing component Type

            ' Restores the earlier choice only when it was non-blank and still present. Otherwise
            ' the selection falls back to index 0, the "all types" entry.
            If SelectedItem.Trim <> String.Empty And ComboBoxCompType.Items.Contains(SelectedItem) Then
                ComboBoxCompType.Text = SelectedItem
            Else
                ComboBoxCompType.SelectedIndex = 0
            End If
            If oGetComponentTypeData IsNot Nothing Then
                oGetComponentTypeData.Dispose()
                oGetComponentTypeData = Nothing
            End If
        Catch Ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when the file exists and the raw inner XML of its root element contains
    ''' the text "IsChecked" anywhere. That text can appear as an element name, an attribute or
    ''' plain content. A missing file gives False. A load error is caught, so the function returns
    ''' its default, False.
    ''' </summary>
    Public Function IsSelectedNodeExists(ByVal pathToXMLFile As String) As Boolean
        Try
            'Create an XML document object
            Dim xmlDoc As New XmlDocument()
            If (My.Computer.FileSystem.FileExists(pathToXMLFile)) Then
                xmlDoc.Load(pathToXMLFile)
                If xmlDoc.DocumentElement.InnerXml.Contains("IsChecked") Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Catch Ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Builds a list of thumbnail entries for at most 200 rows of drawingNames, taking the drawing
    ''' name from column 0. It then hands them to DisplaySymbols. isOnlineData is not read.
    ''' </summary>
    Private Sub PopulateSymbols(ByRef drawingNames As DataTable, ByVal isOnlineData As Boolean)
        Dim DBName As String = String.Empty
        Dim oUtility As New CUtility
        Dim strLibraryFrom As String = String.Empty
        Dim SmbLibName As String = String.Empty
        Dim paths() As String
        ReDim Preserve paths(0)
        'Read the Vales of DataBase Name
        Dim strSqlDbPath As String
        Dim oSymbolData As SymbolLibraryData = Nothing
        Dim drPath As DataTable
        Dim iIndex As Integer = 0
        Dim dataFullPath1 As String = oUtility.SymbolLibraryPath & symbolLibPath


        Dim oHyDrawGenData As New HyDrawGenData
        Dim ItemsMatchingToSearchCriteria As Integer
        ItemsMatchingToSearchCriteria = drawingNames.Rows.Count
        ' With 350 matches, the message reports 350, and only rows 0 to 199 are looked up.
        If ItemsMatchingToSearchCriteria > 200 Then
            Dim oHyDrawException As New HyDrawException
            oHyDrawException.ShowHyDrawMessage(resManager.GetString("ThereAre") & drawingNames.Rows.Count & " " & resManager.GetString("ItemsMatchingToSearchCriteriaFirst200ItemsAreDisplayed"))
            ItemsMatchingToSearchCriteria = 200
        End If
        ' The library is resolved from LibraryID. When the name comes back blank, oSymbolData
        ' stays Nothing and the loop adds no entries.
        Dim LibraryName As String = oHyDrawGenData.GetLibraryName(LibraryID)
        If LibraryName.Trim() <> String.Empty Then
            ' This also updates the shared symbolLibPath, which is appended to every entry built
            ' below.
            GetDatabaseNamebyLibraryName(LibraryName, strLibraryFrom, SmbLibName)
            strSqlDbPath = oUtility.SymbolLibraryPath & SmbLibName
            oSymbolData = New SymbolLibraryData(strSqlDbPath)
        End If

        For m As Integer = 0 To ItemsMatchingToSearchCriteria - 1

            If oSymbolData IsNot Nothing Then
                Dim SmblName As String = drawingNames.Rows(m).Item(0)
                Dim SmblPath As String = String.Empty
                drPath = oSymbolData.GetSymbolDetailsByDrawingName(SmblName)
                SmblPath = String.Empty
                If Not drPath Is Nothing Then
                    If drPath.Rows.Count > 0 Then
                        ' When a drawing name has several rows, each pass overwrites SmblPath, so
                        ' the last row's Path is the one used.
                        For rowCout As Integer = 0 To drPath.Rows.Count - 1
                            SmblPath = drPath.Rows(rowCout)("Path")
                        Next


                        If SmblPath <> String.Empty Then
                            ' The array always holds one more slot than it has entries. After two
                            ' matches, paths has three elements: [0] and [1] are filled and [2] is
                            ' Nothing. With no matches it keeps its single empty slot.
                            iIndex += 1
                            ReDim Preserve paths(iIndex)
                            ' Entries are "path@drawing name@symbol library path", so the
                            ' receiving code splits on "@".
                            paths(iIndex - 1) = SmblPath & "@" & SmblName & "@" & symbolLibPath
                            drPath = Nothing
                        End If
                    ElseIf drPath.Rows.Count = 0 Then
                        ' A name that returns an empty table clears whatever is already displayed,
                        ' but the loop goes on with the remaining names.
                        ClearDisplayedItems()
                    End If
                End If

            End If
        Next
        If oSymbolData IsNot Nothing Then
            oSymbolData.Dispose()
            oSymbolData = Nothing
        End If

        If oHyDrawGenData IsNot Nothing Then
            oHyDrawGenData.Dispose()
            oHyDrawGenData = Nothing
        End If
        Try

            DisplaySymbols(oUtility.SymbolLibraryPath, paths, False, "")
            LblHelpManage.Text = InsertStatusMsg
        Catch Ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Matching is by substring, in a fixed order: Hydraulic, then Pneumatic, then Electrical. A
    ''' string containing both "Electrical" and "Hydraulic" gives 1. Any string with none of the
    ''' three words also gives 1.
    ''' </summary>
    Private Function GetApplicationIDFromString(ByVal AppString As String) As Integer

        Dim ApplicationID As Integer

        If AppString.Contains("Hydraulic") Then
            ApplicationID = 1
        ElseIf AppString.Contains("Pneumatic") Then
            ApplicationID = 2
        ElseIf AppString.Contains("Electrical") Then
            ApplicationID = 3
        Else
            ApplicationID = 1
        End If
        Return ApplicationID
    End Function

    Private Sub SendCommand(ByVal Name As String)

        ' Two Ctrl+C characters cancel any command running in the active document before the new
        ' one is queued. This string is not echoed to the command line.
        oActiveDocument.SendStringToExecute(Chr(3) & Chr(3), True, False, False)
        ' The carriage return submits the command name. Unlike the cancel string, this one is
        ' echoed.
        oActiveDocument.SendStringToExecute(Name + vbCr, True, False, True)

    End Sub

    Private Sub HyDrawPropManager_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' The key code is stored here because KeyPress only receives the character. The KeyPress
        ' handler below reads it back.
        KeyPressed = e.KeyCode
    End Sub

    Private Sub HyDrawPropManager_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' Tab moves focus to the next control, and marking the press handled stops the character
        ' going any further.
        If KeyPressed = Keys.Tab Then
            'Moves the focus
            Me.ProcessTabKey(True)
            e.Handled = True
            Exit Sub
        End If
        If KeyPressed = Keys.ShiftKey Then
            Exit Sub
        End If
    End Sub
  

    ''' <summary>
    ''' Finds the first library whose name matches LibraryName, ignoring case, in the 1-based
    ''' library list. It returns that library's database name and outputs its stored name and
    ''' database path. It also stores its symbol library path in the shared symbolLibPath. With no
    ''' match, all three results are empty and symbolLibPath keeps its earlier value.
    ''' </summary>
    Public Shared Function GetDatabaseNamebyLibraryName(ByVal LibraryName As String, ByRef DataLibrary As String, ByRef DatabasePath As String) As String
        Dim strRet As String = String.Empty
        Dim i As Short
        '-- added local variables
        Dim SQLPATH As String = String.Empty
        Dim DBNAME As String = String.Empty
        Dim LIBRARY As String = String.Empty

        For i = 1 To oLibList.getCount()
            If UCase(LibraryName) = UCase(oLibList.GetLibraryName(i)) Then
                DBNAME = oLibList.GetDataBaseName(i)
                LIBRARY = oLibList.GetLibraryName(i)
                SQLPATH = oLibList.GetDataBasePath(i)
                symbolLibPath = oLibList.GetSymbolLibraryPath(CShort(i))
                Exit For
            End If
        Next

        strRet = DBNAME
        DataLibrary = LIBRARY
        DatabasePath = SQLPATH

        ' Clears any error left in the VB Err object so it does not carry over to later checks of
        ' Err.
        If Err().Number Then
            Err().Clear()
        End If

        GetDatabaseNamebyLibraryName = strRet

    End Function

    ''' <summary>
    ''' Returns the child-library flag of the first library whose name matches, ignoring case. With
    ''' no match it returns False, which becomes the string "False" because the return type is
    ''' String.
    ''' </summary>
    Private Shared Function isChildLibrary(ByVal LibraryName As String) As String
        For i As Integer = 1 To oLibList.getCount()
            If UCase(LibraryName) = UCase(oLibList.GetLibraryName(CShort(i))) Then
                Return oLibList.isChildLibrary(CShort(i))
            End If
        Next
        Return False

    End Function

    ''' <summary>
    ''' Works like GetDatabaseNamebyLibraryName, but matches on the symbol library folder path
    ''' instead of the library name. It sets the same outputs and the same shared symbolLibPath.
    ''' </summary>
    Private Function GetDatabaseNamebySymbolFolderName(ByVal SymbolFolderName As String, ByRef DataLibrary As String, ByRef DatabasePath As String) As String
        Dim strRet As String = String.Empty
        Dim i As Short
        '-- added local variables
        Dim SQLPATH As String = String.Empty
        Dim DBNAME As String = String.Empty
        Dim LIBRARY As String = String.Empty

        For i = 1 To oLibList.getCount()
            If UCase(SymbolFolderName) = UCase(oLibList.GetSymbolLibraryPath(CShort(i))) Then
                DBNAME = oLibList.GetDataBaseName(CShort(i))
                LIBRARY = oLibList.GetLibraryName(CShort(i))
                SQLPATH = oLibList.GetDataBasePath(CShort(i))
                symbolLibPath = oLibList.GetSymbolLibraryPath(CShort(i))
                Exit For
            End If
        Next

        strRet = DBNAME
        DataLibrary = LIBRARY
        DatabasePath = SQLPATH

        GetDatabaseNamebySymbolFolderName = strRet
    End Function

    ''' <summary>
    ''' Looks up a drawing's path, application name and component type in the given database. When
    ''' several rows match, the last row's values win. It returns True in every case. When no table
    ''' comes back, the ByRef outputs keep whatever values the caller passed in.
    ''' </summary>
    Public Function GetSymbolDetailsByDrawingName(ByVal strDatabasePath As String, ByVal strDrawingName As String, ByRef strPath As String, ByRef strSymbolType As String, ByRef strComponentType As String, ByRef strMsg As String) As Boolean
        'Modification: 093 for  11.1.3  (TaskID: 16)
        Dim oSymbolLibraryData As New SymbolLibraryData(strDatabasePath)

        'Pass_Path=tbl_SymbolLibrary Where_Clause= Where DrawingName='Name'
        Dim dt As DataTable = oSymbolLibraryData.GetSymbolDetailsByDrawingName(strDrawingName)

        ' The data object is disposed once its table is in hand. All later work reads only the
        ' returned DataTable.
        If oSymbolLibraryData IsNot Nothing Then
            oSymbolLibraryData.Dispose()
            oSymbolLibraryData = Nothing
        End If

        If Not dt Is Nothing Then
            Dim oHyDrawGenData As New HyDrawGenData
            Dim oComponentData As New ComponentData
            For iCount As Integer = 0 To dt.Rows.Count - 1
                ' Each field has its own Try, so a missing or unconvertible column blanks only
                ' that one output, not the others.
                Try

                    strPath = dt.Rows(iCount)("Path")
                Catch Ex As Exception
                    strPath = ""
                End Try

                Try

                    strSymbolType = oHyDrawGenData.GetApplicationName(dt.Rows(iCount)("ApplicationID"))
                Catch Ex As Exception
                    strSymbolType = ""
                End Try

                Try

                    strComponentType = oComponentData.GetCompTypeFromCompTypeID(dt.Rows(iCount)("ComponentTypeID"))
                Catch Ex As Exception
                    strComponentType = ""
                End Try

            Next

            If oComponentData IsNot Nothing Then
                oComponentData.Dispose()
                oComponentData = Nothing
            End If
            If oHyDrawGenData IsNot Nothing Then
                oHyDrawGenData.Dispose()
                oHyDrawGenData = Nothing
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' First-time setup of the panel. It reads drawing settings for the active document, builds the
    ''' folder tree and type filters, and hides the folder rename/delete buttons and the second
    ''' symbol panel. It then sets the help text according to whether the library panel is
    ''' collapsed.
    ''' </summary>
    Public Sub PopulateManageSymbols() Handles Me.Load
        Try
            ' Turns off the Windows Forms check on cross-thread control access, process-wide.
            Control.CheckForIllegalCrossThreadCalls = False
            Me.ResizeRedraw = True
            Dim oHyDrawGenData As New HyDrawGenData
            Btn_AddNewFolder.Visible = True
            Btn_RenameFolder.Visible = False
            Btn_DeleteFolder.Visible = False

            DrawingSettings = CUtility.ReadData(oActiveDocument)
            oSymbolProperty = New SymbolProperty(oActiveDocument)
            oApplication = DrawingSettings.Application
            ' gph is kept in a field because the tree's DrawNode handler reads its DpiX on every
            ' paint.
            gph = CreateGraphics()
            Try
                ' 144 DPI is 150% of the 96 DPI baseline. At that setting, rows are made 24 pixels
                ' tall so the owner-drawn text fits.
                If gph.DpiX = 144 Then 'added to resolve font issue at 150% scaling in folder treeview
                    TreeViewComponent.ItemHeight = 24
                End If

                ShowInsertExplorer()
                ' PopulateComponentType reads ComLibrary.Text, so it runs after
                ' ShowInsertExplorer.
                PopulateComponentType()
            Catch ex As NullReferenceException
            Catch ex As Exception
            End Try
            Btn_Add.Visible = False
            SplitContainerSymbol.Panel2Collapsed = True
            SelectedLibraryName = ComLibrary.Text.Trim
            If SplitContainerLibrary.Panel1Collapsed = False Then
                LblHelpManage.Text = resManager.GetString("NavigateThroughSymbolLibrary")
            Else
                LblHelpManage.Text = InsertStatusMsg
            End If

            Try
                Me.Show()
            Catch ex As Exception
            End Try
            Me.Visible = True

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Re-reads the settings for whichever document is now active. It rebuilds the tree and filters
    ''' only when the symbol library root differs from the one saved in ComLibrary.Tag.
    ''' </summary>
    Public Sub UpdateManageSymbol()
        oActiveDocument = ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument

        Dim SymbolSettings = CUtility.ReadData(oActiveDocument)
        oSymbolProperty = New SymbolProperty(oActiveDocument)
        oApplication = SymbolSettings.Application
        gph = CreateGraphics()
        Try
            If gph.DpiX = 144 Then 'added to resolve font issue at 150% scaling in folder treeview
                TreeViewComponent.ItemHeight = 24
            End If
            Dim oCurrentUtility As New CUtility

            ' ComLibrary.Tag holds the library root from the last rebuild. A Tag of Nothing raises
            ' NullReferenceException here, which is caught, so SelectedLibraryName is not updated
            ' either.
            If ComLibrary.Tag.ToString <> oCurrentUtility.SymbolLibraryPath Then
                oUtility = New CUtility
                ComLibrary.Tag = oCurrentUtility.SymbolLibraryPath
                ShowInsertExplorer()
                PopulateComponentType()
            End If
            SelectedLibraryName = ComLibrary.Text.Trim
        Catch ex As NullReferenceException
        Catch ex As Exception
        End Try


    End Sub

    ''' <summary>
    ''' Hides the library panel and shows the button that brings it back.
    ''' </summary>
    Private Sub PictBoxUp_Click(sender As Object, e As EventArgs) Handles BtnCollapse.Click
        SplitContainerLibrary.Panel1Collapsed = True
        SplitContainerLibrary.Panel2Collapsed = False
        BtnExpand.Visible = True
    End Sub

    Private Sub PictureBox2_MouseHover(sender As Object, e As EventArgs) Handles BtnCollapse.MouseHover
        ' Gives the flat button a raised look while the pointer is over it. MouseLeave restores
        ' the flat style.
        BtnCollapse.FlatStyle = FlatStyle.Standard
    End Sub
    Private Sub PictureBox2_MouseLeave(sender As Object, e As EventArgs) Handles BtnCollapse.MouseLeave
        BtnCollapse.FlatStyle = FlatStyle.Flat

    End Sub

    Private Sub SaveSettings()
        Try

            My.Settings.Save()
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Deletes a folder's subtree, children first, so that every descendant is removed before its
    ''' parent. Each node passes its Tag as the folder identifier. Each call opens and disposes its
    ''' own SymbolLibraryData, and resolves the database and symbol library paths again from
    ''' ComLibrary.Text.
    ''' </summary>
    Private Sub DeleteFolderAndContents(ByVal Node As TreeNode)

        If Node.Nodes.Count > 0 Then
            For IntCount As Integer = 0 To Node.Nodes.Count - 1
                DeleteFolderAndContents(Node.Nodes(IntCount))
            Next
        End If

        Dim db As String = PublicModule.GetDataBasePathByLibraryName(ComLibrary.Text.Trim)
        db = oUtility.SymbolLibraryPath & db
        Dim smblib As String = PublicModule.GetSymbolLibraryPathByLibraryName(ComLibrary.Text.Trim)
        smblib = oUtility.SymbolLibraryPath & smblib
        Dim oSymbolData As New SymbolLibraryData(db)

        oSymbolData.DeleteFolderAndSymbol(Node.Tag, smblib, ComLibrary.Text.Trim)

        If oSymbolData IsNot Nothing Then
            oSymbolData.Dispose()
            oSymbolData = Nothing
        End If

    End Sub




    Private Sub TreeView1_MouseUp(ByVal sender As Object, ByVal e As _
                            System.Windows.Forms.MouseEventArgs) _
                            Handles TreeViewComponent.MouseUp

        ' Show menu only if the right mouse button is clicked.
        Dim SelNode As TreeNode = _
            TreeViewComponent.GetNodeAt(e.X, e.Y)

        ' Select the node at the mouse position.
        TreeViewComponent.SelectedNode = SelNode

        ' Find the node under the mouse.
        If e.Button = Windows.Forms.MouseButtons.Right Then

            If SelNode Is Nothing Then
                ExpandToolStripMenuItem.Enabled = False
                CollapseToolStripMenuItem.Enabled = False
            Else
                RenameToolStripMenuItem.Enabled = True
                DeleteToolStripMenuItem.Enabled = True
                ' Expand is offered only for a collapsed node that has children. Collapse, below,
                ' is offered only for an expanded node that has children.
                If Not SelNode.IsExpanded Then
                    If SelNode.Nodes.Count = 0 Then
                        ExpandToolStripMenuItem.Enabled = False
                    Else
                        ExpandToolStripMenuItem.Enabled = True
                    End If
                Else
                    ExpandToolStripMenuItem.Enabled = False
                End If
                If SelNode.IsExpanded Then
                    If SelNode.Nodes.Count = 0 Then
                        CollapseToolStripMenuItem.Enabled = False
                    Else
                        CollapseToolStripMenuItem.Enabled = True
                    End If

                Else
                    CollapseToolStripMenuItem.Enabled = False
                End If
            End If
            TreeViewComponent.ContextMenuStrip = Me.ContextMenuStripFolder

        ElseIf e.Button = Windows.Forms.MouseButtons.Left Then
            If TreeViewComponent.SelectedNode Is Nothing Then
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
    ''' Reads the drawing settings again on every call, so a change to ChangeSymbolColor takes
    ''' effect on the next insert.
    ''' </summary>
    Private Sub SetSymbolColorPerSetting(ByVal SymbolID As ObjectId)
        Dim oLayerSettings As New LayerSettings
        DrawingSettings = CUtility.ReadData(oActiveDocument)
        If DrawingSettings.ChangeSymbolColor = True Then
            oLayerSettings.ChangeSymbolToNonColorForInsert(oActiveDocument, SymbolID)
        End If
    End Sub

    ''' <summary>
    ''' Sets each layer's colour from the colour index stored in that layer's extended data. Layers
    ''' with no stored value keep their current colour. All layers are changed in a single
    ''' transaction, so any exception aborts every change. For example, a non-numeric stored value
    ''' makes Convert.ToInt16 throw, and no layer is updated.
    ''' </summary>
    Private Sub ChangeSymbolTOColor()
        Dim oTr As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction
        Dim oLayerTbl As LayerTable
        Dim oLayerRec As LayerTableRecord
        Try
            oLayerTbl = oTr.GetObject(oActiveDocument.Database.LayerTableId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
            Dim DrColor As String = String.Empty
            Dim oLayerSet As New LayerSettings
            For Each oOid As ObjectId In oLayerTbl
                oLayerRec = oTr.GetObject(oOid, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite)
                DrColor = oLayerSet.ReadLayerColorFromLayerXData(oActiveDocument, oTr, oLayerRec.Name)
                If DrColor <> "" Then
                    ' A stored value of "5" becomes colour index 5.
                    Dim ColIndex As Int16 = Convert.ToInt16(DrColor)
                    oLayerRec.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.None, ColIndex)
                End If
                ' The record is moved back to read mode and disposed before the next layer is
                ' opened.
                oLayerRec.DowngradeOpen()
                oLayerRec.Dispose()
            Next
            oLayerSet = Nothing
            oTr.Commit()
        Catch ex As Exception
            oTr.Abort()
        Finally
            oTr.Dispose()
        End Try

    End Sub

    Private Sub tsbEditSymbol_Click(sender As Object, e As EventArgs) Handles Btn_EditSymbol.Click, tsbEditSymbol.Click
        ' ToolStripItem.PerformClick does nothing on a disabled item, so the menu item is enabled
        ' before it is clicked.
        If EditSymbolToolStripMenuItem.Enabled = False Then
            EditSymbolToolStripMenuItem.Enabled = True
        End If
        EditSymbolToolStripMenuItem.PerformClick()
    End Sub

    Private Sub tsbDeleteSymbol_Click(sender As Object, e As EventArgs) Handles Btn_DeleteSymbol.Click, tsbDeleteSymbol.Click
        ' PerformClick runs the delete handler synchronously, so ControlListViewClick sees the
        ' state after the deletion.
        DeleteSymbolToolStripMenuItem.PerformClick()
        ControlListViewClick(False, False)
    End Sub

    ''' <summary>
    ''' Owner-draws each folder node. A node with children gets an expand/collapse glyph at X-1.
    ''' Every node gets an open folder icon when selected, or a closed one otherwise, at X+17,
    ''' followed by its text. Nodes whose bounds start at X = 0 are skipped.
    ''' </summary>
    Private Sub TreeViewComponent_DrawNode(sender As Object, e As DrawTreeNodeEventArgs) Handles TreeViewComponent.DrawNode

        ' Create a rectangle that represents the DrawNode bounds.
        Dim nodeRect As Rectangle = e.Node.Bounds
        Dim s As Double = 0

        ' Get the node bounds adjusted and fill it with a
        ' background colour if the node is selected.

        If e.Node.IsSelected Then

            ' The highlight is 10 wider, 2 shorter and shifted 35 to the right so it covers the
            ' text, not the icons. X is restored afterwards so the icon positions below stay
            ' unchanged.
            nodeRect.Width += 10
            nodeRect.Height -= 2
            nodeRect.X += 35
            Dim selBrush As SolidBrush = New SolidBrush(System.Drawing.Color.LightSkyBlue)
            e.Graphics.FillRectangle(selBrush, nodeRect)
            nodeRect.X -= 35
        End If
        If gph.DpiX = 144 Then
            ' At 144 DPI the text rectangle gets 7 extra pixels of height.
            s = 7
        End If
        If e.Node.Nodes.Count > 0 Then
            Dim newLoc_Expand As New Point(nodeRect.Location.X - 1, nodeRect.Location.Y + 2)
            Dim img As System.Drawing.Image = Nothing

            ' The string "0" is converted for the comparison with the integer X.
            If e.Node.Bounds.X = "0" Then
                'Do Nothing
            Else
                ' An expanded node shows the collapse glyph, and a collapsed node shows the expand
                ' glyph.
                If e.Node.IsExpanded OrElse e.Node.Nodes.Count < 1 Then
                    img = My.Resources.collapse_16
                Else
                    img = My.Resources.expand_16
                End If
                Dim imageGraphics As Graphics = Graphics.FromImage(img)
                Dim imageDC As IntPtr = imageGraphics.GetHdc()
                imageGraphics.ReleaseHdc()
                e.Graphics.DrawImage(img, newLoc_Expand)


                Dim newLoc As New Point(nodeRect.Location.X + 17, nodeRect.Location.Y + 2)
                Dim img1 As System.Drawing.Image
                If (e.Node.IsSelected) Then

                    img1 = My.Resources.Open_standing_folder_16
                Else

                    img1 = My.Resources.Closed_standing_folder_16
                End If
                Dim imageGraphics1 As Graphics = Graphics.FromImage(img1)
                Dim imageDC1 As IntPtr = imageGraphics1.GetHdc()
                imageGraphics1.ReleaseHdc()
                e.Graphics.DrawImage(img1, newLoc)

                Dim nodeFont As Font = e.Node.NodeFont
                If nodeFont Is Nothing Then nodeFont = TreeViewComponent.Font
                Dim TextBrush As Brush = SystemBrushes.WindowText

                Dim rc As Rectangle = nodeRect
                Dim yOffset As Double = s

                ' The rectangle is widened by 100 and then shrunk by 35 on each side. With bounds
                ' X = 40 and width 60, the text box starts at 75 and is 90 wide.
                rc.Width += 100
                rc.Height += yOffset

                ' Use graphics.DrawString() to draw the Node text over the
                ' DrawnNode rectangle region.
                e.Graphics.DrawString(e.Node.Text, nodeFont, TextBrush, Rectangle.Inflate(rc, -35, 0))
                System.Drawing.Rectangle.Inflate(e.Node.Bounds, rc.Width, 0)
            End If

        Else


            If e.Node.Bounds.X = "0" Then
                'Do nothing
            Else
                Dim newLoc As New Point(nodeRect.Location.X + 17, nodeRect.Location.Y + 2)
                Dim img1 As System.Drawing.Image
                If (e.Node.IsSelected) Then
                    img1 = My.Resources.Open_standing_folder_16

                Else

                    img1 = My.Resources.Closed_standing_folder_16
                End If
                e.Graphics.DrawImage(img1, newLoc)

                Dim nodeFont As Font = e.Node.NodeFont
                If nodeFont Is Nothing Then nodeFont = TreeViewComponent.Font
                Dim TextBrush As Brush = SystemBrushes.WindowText

                Dim rc As Rectangle = nodeRect
                Dim yOffset As Double = s

                rc.Width += 100
                rc.Height += yOffset

                ' Use graphics.DrawString() to draw the Node text over the
                ' DrawnNode rectangle region.
                e.Graphics.DrawString(e.Node.Text, nodeFont, TextBrush, Rectangle.Inflate(rc, -35, 0))
                Rectangle.Inflate(e.Node.Bounds, rc.Width, 0)
            End If


        End If

    End Sub


    ''' <summary>
    ''' Scales a pixel size by DpiX / 96, so 26 at 144 DPI becomes 39. A control of Nothing returns
    ''' the value unchanged. If creating the graphics throws, the default 0 is returned.
    ''' </summary>
    Public Shared Function ChangeDimValueAccordingToDPI(ByVal Value As Double, ByVal oControl As System.Windows.Forms.Control) As Double
        Try
            If Not oControl Is Nothing Then
                Dim g As System.Drawing.Graphics
                g = oControl.CreateGraphics()
                Dim Factors As Double = g.DpiX / 96
                ChangeDimValueAccordingToDPI = Value * Factors
                g.Dispose()
            Else
                ChangeDimValueAccordingToDPI = Value
            End If
        Catch ex As Exception
        End Try
    End Function


    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles BtnCollapseSerach.Click
        ChangeSearchPanel()
    End Sub

    Private Sub ChangeSearchPanel()
        ' ImageIndex doubles as the panel's state. At 0, the click collapses the search area to 26
        ' scaled pixels at the bottom and switches to 1. At 1, it opens the area to 170 scaled
        ' pixels. At 96 DPI with height 500, that gives distances of 474 and 330.
        If BtnCollapseSerach.ImageIndex = 0 Then
            SplitContainerSearch.SplitterDistance = SplitContainerSearch.Height - ChangeDimValueAccordingToDPI(26, Me)
            BtnCollapseSerach.ImageIndex = 1
            LblHelpManage.Text = resManager.GetString("NavigateThroughSymbolLibrary")
        Else
            SplitContainerSearch.SplitterDistance = SplitContainerSearch.Height - ChangeDimValueAccordingToDPI(170, Me)
            BtnCollapseSerach.ImageIndex = 0
            LblHelpManage.Text = resManager.GetString("SpecifySearchCriteriaAndClickSearch")
        End If
    End Sub

End Class
