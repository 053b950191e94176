Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.ApplicationServices
Imports VestLocalization
Imports System.Collections.Generic
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD.Runtime
Imports System.Data
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports TalvaBex
Imports HyDrawCAD2020_Common_Function

Partial Public Class ManageSubSystem
    Inherits System.Windows.Forms.UserControl




#Region "Document Property"
    ' <summary>
    ' MoveAllEntitytoOrigin and AddExtensionData both work on this document, so EditSubSystem must
    ' assign the opened drawing here before calling them.
    ' </summary>

#End Region
    ''' <summary>
    ''' Builds the subtree recursively. Each call scans every entry and adds those whose parent ID
    ''' string equals ParendID, then recurses into each new node. With n entries, the whole build
    ''' costs about n times n comparisons. Example: an entry with ID 7 and parent "3" is added under
    ''' the node whose Tag is "3", and its own children are then looked up with "7".
    ''' </summary>
    Private Sub PopulateChildNode(ByRef oTreeNode As TreeNode, ByVal ParendID As String)
        Dim iddIndex As Integer
        Dim icount As Integer

        icount = oCNodeData.getCount

        For iddIndex = 1 To icount

            If oCNodeData.getNodeParentID(iddIndex) = ParendID Then
                oTreeNode.Nodes.Add(oCNodeData.getNodeName(iddIndex))
                ' LastNode is the node added on the line above, so it receives that entry's ID.
                oTreeNode.LastNode.Tag = oCNodeData.getNodeID(iddIndex).ToString
                PopulateChildNode(oTreeNode.LastNode, (oCNodeData.getNodeID(iddIndex).ToString))
            End If

        Next

    End Sub


    ''' <summary>
    ''' Selecting the node under the cursor happens for every button. On empty space SelectedNode
    ''' becomes Nothing, which the left-click branch relies on.
    ''' </summary>
    Private Sub TreeView1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeViewComponent.MouseDown
        Dim treenode As TreeNode = TreeViewComponent.GetNodeAt(e.X, e.Y)
        TreeViewComponent.SelectedNode = treenode
        If e.Button = Windows.Forms.MouseButtons.Right Then
            If treenode Is Nothing Then ' this If checks that right mouse button is clicked on treenode otherwise null reference exception is thrown
                RenameToolStripMenuItem.Enabled = False
                DeleteToolStripMenuItem.Enabled = False
                ExpandToolStripMenuItem.Enabled = False
                CollapseToolStripMenuItem.Enabled = False
                Btn_RenameFolder.Visible = False
                Btn_DeleteFolder.Visible = False
            Else
                Btn_RenameFolder.Visible = True
                Btn_DeleteFolder.Visible = True
                RenameToolStripMenuItem.Enabled = True
                DeleteToolStripMenuItem.Enabled = True
                tsbRenameFolder.Enabled = True
                tsbDeleteFolderBut.Enabled = True
                ' Taken together with the next block: a node with children gets exactly one of
                ' Expand or Collapse enabled, matching its current state. A node without children
                ' gets neither.
                If treenode.IsExpanded = False Then 'this if checks that if the tree node is expanded or not
                    If treenode.Nodes.Count = 0 Then 'this checks that if there are no child nodes to expand the expand menu option should be disabled

                        ExpandToolStripMenuItem.Enabled = False
                    Else
                        ExpandToolStripMenuItem.Enabled = True
                    End If
                Else
                    ExpandToolStripMenuItem.Enabled = False
                End If

                If treenode.IsExpanded = True Then ' this if checks that if the tree node is un-expanded or not
                    If treenode.Nodes.Count = 0 Then 'this checks that if there are no child nodes to collapsed the collapse menu option should be disabled

                        CollapseToolStripMenuItem.Enabled = False
                    Else
                        CollapseToolStripMenuItem.Enabled = True
                    End If
                Else
                    CollapseToolStripMenuItem.Enabled = False
                End If
            End If
            ' The folder menu is attached on every right click, whether or not a node was hit. Its
            ' items were enabled or disabled above.
            TreeViewComponent.ContextMenuStrip = ContextMenuStripFolder

        ElseIf e.Button = Windows.Forms.MouseButtons.Left Then
            ' SelectedNode was just set from the click point, so Nothing here means the click
            ' landed on empty space.
            If TreeViewComponent.SelectedNode Is Nothing Then
                tsbRenameFolder.Enabled = False
                tsbDeleteFolderBut.Enabled = False
                Btn_RenameFolder.Visible = False
                Btn_DeleteFolder.Visible = False
            Else
                tsbRenameFolder.Enabled = True
                tsbDeleteFolderBut.Enabled = True
                Btn_RenameFolder.Visible = True
                Btn_DeleteFolder.Visible = True
            End If

        End If
    End Sub


    ''' <summary>
    ''' Resolves the menu database name for the "Subsystems" library and opens a SymbolLibraryData
    ''' at SubSystemDataPath + "\MenuData\" + that name. For example, "C:\Lib" and "Sub.mdb" give
    ''' "C:\Lib\MenuData\Sub.mdb". The result is cached in libSubsystemMenuData, so later calls skip
    ''' the lookup.
    ''' </summary>
    Private Function GetSubsystemMenuData() As SymbolLibraryData


        If IsNothing(libSubsystemMenuData) Then

            Dim strSubsystem As String, strDataPath As String
            Dim DatabaseName As String
            Dim strParentLibraryPath As String

            Dim oUtility As HyDrawCAD2024_Utility.CUtility
            oUtility = New HyDrawCAD2024_Utility.CUtility
            Dim oCDrawingData As New CDrawingData

            strSubsystem = "Subsystems"

            DatabaseName = String.Empty
            strParentLibraryPath = String.Empty
            DatabaseName = GetDatabaseNamebyLibraryNameSubSystem(strSubsystem, String.Empty, strParentLibraryPath)
            strDataPath = "\MenuData\" & DatabaseName
            strDataPath = oUtility.SubSystemDataPath + strDataPath
            libSubsystemMenuData = New SymbolLibraryData(strDataPath)
        End If
        Return libSubsystemMenuData

    End Function

    ''' <summary>
    ''' Only the left button is handled. The symbol list is cleared first, so any click that returns
    ''' early leaves it empty.
    ''' </summary>
    Private Sub TreeView1_NodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles TreeViewComponent.NodeMouseClick

        If e.Button = Windows.Forms.MouseButtons.Left Then
            LblHelpManage.Text = resManager.GetString("NavigateThroughSymbolLibrary")
            ClearDisplayedItems()
            ' A single click in the first 13 pixels of a node's bounds toggles a node that has
            ' children, without loading symbols. Example: with Bounds.X = 40, a click at X = 45
            ' toggles the node, while a click at X = 60 goes on to load its folder.
            If e.Node.Nodes.Count > 0 And e.Clicks = 1 _
                       And e.Location.X > e.Node.Bounds.X And e.Location.X < (e.Node.Bounds.X + 13) Then
                e.Node.TreeView.SelectedNode = e.Node
                If e.Node.IsExpanded Then
                    e.Node.Collapse()
                Else
                    e.Node.Expand()
                End If
                Return
            End If
            If ParentNode Is Nothing Then
                Try
                    SearchedFrom = "TREEVIEW"
                    Dim strDrawingNumber As String = String.Empty
                    Dim MenuDatatable As DataTable
                    libSubsystemMenuData = GetSubsystemMenuData()
                    ' The Tag string is converted to the parameter type and to Integer at the next
                    ' line implicitly, which works only because strict typing is off.
                    MenuDatatable = libSubsystemMenuData.GetPageData(e.Node.Tag)
                    mvrFolderID = e.Node.Tag
                    If MenuDatatable.Rows.Count <= 0 And e.Clicks = 2 And e.Node.Nodes.Count > 0 Then
                        Exit Sub ' Do not load symbols when clicked on the subfolder to expand the folder
                    End If
                    If e.Node.Tag Is Nothing Then Exit Sub
                    BtnCollapse.Tag = e.Node
                    ' Only AutoCAD runtime exceptions are swallowed here; any other exception
                    ' propagates to the tree event.
                    ViewPageDetails(e.Node.Tag, MenuDatatable)
                Catch exp As Autodesk.AutoCAD.Runtime.Exception
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs in two phases. The first copies each row's DrawingName, Path and DisplayOrder into a
    ''' CDrawingData. The second turns each entry into a "path@name@\Symbols@NodeID" string and
    ''' hands the array to DisplaySymbols. An empty or Nothing table only records NodeID and clears
    ''' the list.
    ''' </summary>
    Private Sub PopulateImagesWithDisplayOrderInSubSys(ByVal NodeID As Short, ByVal menuDataTable As DataTable, Optional ByVal IsSelected As Boolean = False, Optional ByVal SelectedDrawingName As String = "")
        Dim oCDrawingData As New CDrawingData
        Dim DbmgtFile As String
        Dim iCount As Integer
        Dim DspOrderof As Integer

        If oUtility Is Nothing Then
            oUtility = New HyDrawCAD2024_Utility.CUtility
        End If

        If Not menuDataTable Is Nothing Then

            For iCount = 0 To menuDataTable.Rows.Count - 1
                DspOrderof = 0
                Try
                    DspOrderof = menuDataTable.Rows(iCount).Item("DisplayOrder")
                Catch ex As InvalidCastException
                End Try
                ' A DisplayOrder of 0 is stored as a literal 0; any other value is passed on as
                ' the raw column value.
                If DspOrderof = 0 Then
                    oCDrawingData.AddDrawingData(menuDataTable.Rows(iCount).Item("DrawingName"), menuDataTable.Rows(iCount).Item("Path"), 0)
                Else
                    oCDrawingData.AddDrawingData(menuDataTable.Rows(iCount).Item("DrawingName"), menuDataTable.Rows(iCount).Item("Path"), menuDataTable.Rows(iCount).Item("DisplayOrder"))
                End If
            Next
        Else
        End If


        ' This clears only the local ByVal reference; the caller's DataTable is left as it was.
        menuDataTable = Nothing

        Try
            If oCDrawingData.getCount <> 0 Then
                Dim strarr() As String = Nothing
                Dim symbolsDirectory As String
                Dim DrawingName As String
                Dim iRow As Integer
                Dim iIndex As Integer
                iRow = 0

                symbolsDirectory = oUtility.SubSystemDataPath & "\Symbols"

                For iIndex = 1 To oCDrawingData.getCount()
                    DrawingName = oCDrawingData.getDrawingName(iIndex)
                    DbmgtFile = symbolsDirectory & "\" & oCDrawingData.getDrawingPath(iIndex) & "\" & oCDrawingData.getDrawingPath(iIndex) & "gif\" & DrawingName
                    ' The array is always sized one past the slot being filled. For 3 drawings the
                    ' last ReDim is strarr(3), so DisplaySymbols receives 4 elements and the last
                    ' one is Nothing.
                    ReDim Preserve strarr(iRow + 1)
                    ' Example: path "Valves", drawing "V1" and NodeID 12 give
                    ' "Valves@V1@\Symbols@12". EditSubSystem later splits this on "@".
                    strarr(iRow) = oCDrawingData.getDrawingPath(iIndex) & "@" & DrawingName & "@" & "\Symbols" & "@" & NodeID
                    iRow = iRow + 1
                Next
                mvrFolderID = NodeID
                If IsSelected = True Then
                    ' Both branches pass SelectedDrawingName unchanged in effect, since the empty
                    ' case passes "" as well.
                    If SelectedDrawingName.Equals("") Then
                        DisplaySymbols(oUtility.SubSystemDataPath, strarr, True, "")
                    Else
                        DisplaySymbols(oUtility.SubSystemDataPath, strarr, True, SelectedDrawingName)
                    End If
                Else
                    Call DisplaySymbols(oUtility.SubSystemDataPath, strarr, False, "")
                End If

            Else
                mvrFolderID = NodeID
                ClearDisplayedItems()
            End If

        Catch exp As Autodesk.AutoCAD.Runtime.Exception
        Finally

        End Try

        oCDrawingData = Nothing

    End Sub


    Public Sub ClearDisplayedItems()
        ListViewExplorer.Items.Clear()

    End Sub

    ''' <summary>
    ''' Works only on the first selected item. It rebuilds the .dwg path from the item's Tag and
    ''' requires the matching .gif to exist. It may warn when the symbol belongs to another parent
    ''' library. It then opens the drawing for writing, moves its contents to the origin, resets
    ''' DrawingUnit and tags the drawing via AddExtensionData. Any non-AutoCAD exception ends the
    ''' method silently.
    ''' </summary>
    Public Sub EditSubSystem()
        Dim oEd As Editor = oDocsManager.MdiActiveDocument.Editor
        Try
            If ListViewExplorer.SelectedItems.Count > 0 Then
                Dim mvrarrtagName() As String = ListViewExplorer.SelectedItems(0).Tag.ToString().Split("@")
                Dim mvrDrawingPath As String
                Dim oHyDrawGenData As HyDrawGenData

                ' Example: TopLevelLibraryPath "C:\Lib" and Tag "Valves@V1@\Symbols@12" give
                ' "C:\Lib\Symbols\Valves\Valvesdwg\V1.dwg".
                mvrDrawingPath = TopLevelLibraryPath + mvrarrtagName(2).Trim + "\" + mvrarrtagName(0) + "\" & mvrarrtagName(0) & "dwg\" & mvrarrtagName(1) & ".dwg"

                StrSymbolName = mvrarrtagName(1)
                mvrDrawingName = mvrDrawingPath
                ' The GIF path has the same layout, so the example above pairs with
                ' "C:\Lib\Symbols\Valves\Valvesgif\V1.gif".
                strGifFilename = TopLevelLibraryPath + mvrarrtagName(2).Trim + "\" + mvrarrtagName(0) + "\" & mvrarrtagName(0) & "gif\" & mvrarrtagName(1) & ".gif"

                If System.IO.File.Exists(strGifFilename) = True Then
                    oHyDrawGenData = New HyDrawGenData
                    Dim oLibName As String
                    oLibName = oHyDrawGenData.GetLibraryName(LibraryID)

                    Dim ParentLibraryID As Integer
                    ParentLibraryID = oHyDrawGenData.GetParentLibraryID(oLibName)

                    If Not oHyDrawGenData Is Nothing Then
                        oHyDrawGenData.Dispose()
                        oHyDrawGenData = Nothing
                    End If
                    Dim strMsg As String
                    strMsg = resManager.GetString("TheSelectedSymbolIsUsedInMultipleLibrariesEditingTheSymbolWillAutomaticallyUpdateAllTheReferences")
                    strMsg = strMsg & System.Environment.NewLine & System.Environment.NewLine & resManager.GetString("ClickOKToContinue")

                    ' Warns only when the library has a nonzero parent that differs from itself.
                    ' Cancel exits before anything is opened or IsOpenForEdit is set.
                    If ParentLibraryID <> 0 And ParentLibraryID <> LibraryID Then
                        If MsgBox(strMsg, vbOKCancel, "HyDraw CAD") = vbCancel Then Exit Sub
                    End If

                    IsOpenForEdit = True
                    Try
                        ' The current document's window is kept in oWindow before the open
                        ' replaces oActiveDocument.
                        oActiveDocument = Core.Application.DocumentManager.MdiActiveDocument
                        oWindow = oActiveDocument.Window
                        oDocsManager = Core.Application.DocumentManager
                        ' The second argument of Open is the read-only flag, so False opens the
                        ' drawing for editing.
                        oActiveDocument = oDocsManager.Open(mvrDrawingPath, False)
                        BaseDoc = oActiveDocument

                        ' SendStringToExecute only queues the commands, so the zoom runs after
                        ' this method returns, which is after the move below.
                        oActiveDocument.SendStringToExecute("_Zoom" & vbCr & "_E" & vbCr, True, False, False)
                        MoveAllEntitytoOrigin()

                        'Retrieve point unit value from active Initial Setup


                        DrawingSettings = HyDrawCAD2024_Utility.CUtility.ReadData(oActiveDocument)
                        DrawingSettings.DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.kMetric
                        ' Writes the settings back with DrawingUnit set to 0.
                        HyDrawCAD2024_Utility.CUtility.SaveData(DrawingSettings, oActiveDocument)

                        AddExtensionData()

                        ' The command is queued to whichever document is active at this moment,
                        ' before the next line makes the opened drawing active.
                        core.Application.DocumentManager.MdiActiveDocument.SendStringToExecute("cc1 ", True, False, False)
                        core.Application.DocumentManager.MdiActiveDocument = oActiveDocument
                    Catch exp As Autodesk.AutoCAD.Runtime.Exception
                        MsgBox(resManager.GetString("UnableToOpenDrawing"), vbOKOnly, MsgCaption)
                    End Try
                Else
                    MsgBox(resManager.GetString("DrawingFileNotExistOrUsingEvalVersion"), vbOKOnly, MsgCaption)

                End If
            End If

        Catch exp As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Stores an Xrecord named "ManageLibrary" in the extension dictionary of the drawing's named
    ''' objects dictionary. The record holds StrSymbolName followed by "Subsystems", so
    ''' StrSymbolName must be set first, as EditSubSystem does. The extension dictionary is created
    ''' if missing, and an existing record's data is replaced.
    ''' </summary>
    Private Sub AddExtensionData()
        Dim nodDictName As String = "ManageLibrary"
        Dim xRecordData As ResultBuffer = Nothing

        Dim acTrans As Transaction
        acTrans = oActiveDocument.TransactionManager.StartTransaction()

        Try
            ' The document lock is required for the UpgradeOpen calls below.
            Using oActiveDocument.LockDocument()
                Try
                    'Add xrecord data for the document
                    Dim acDBObj As DBObject = acTrans.GetObject(oActiveDocument.Database.NamedObjectsDictionaryId, OpenMode.ForRead)
                    If (acDBObj.ExtensionDictionary = ObjectId.Null) Then
                        acDBObj.UpgradeOpen()
                        acDBObj.CreateExtensionDictionary()
                        acDBObj.DowngradeOpen()
                    End If

                    Dim acDBDict As DBDictionary = acTrans.GetObject(acDBObj.ExtensionDictionary, OpenMode.ForRead)

                    Dim acXRec As Xrecord
                    ' If the Xrecord doesn't exist, create a new Xrecord
                    Dim resbuff As New ResultBuffer
                    resbuff.Add(New TypedValue(1000, StrSymbolName))
                    resbuff.Add(New TypedValue(1002, "Subsystems"))

                    Try

                        ' GetAt throws when the key is absent. The Catch below therefore acts as
                        ' the "create" branch, and any failure while updating also ends up there.
                        Dim acXRecId As ObjectId = acDBDict.GetAt(nodDictName)

                        acXRec = acTrans.GetObject(acXRecId, OpenMode.ForRead)

                        acXRec.UpgradeOpen()
                        acXRec.Data = resbuff
                        acXRec.DowngradeOpen()
                        acXRec.Dispose()

                    Catch
                        acXRec = New Xrecord()
                        acXRec.Data = resbuff

                        acDBDict.UpgradeOpen()
                        acDBDict.SetAt(nodDictName, acXRec)
                        acDBDict.DowngradeOpen()

                        ' Registering the new Xrecord with the transaction makes Commit write it
                        ' to the database.
                        acTrans.AddNewlyCreatedDBObject(acXRec, True)
                        acXRec.Dispose()

                    End Try
                    acTrans.Commit()
                Catch exp As Autodesk.AutoCAD.Runtime.Exception
                    ' Only AutoCAD exceptions abort explicitly. For any other exception, the
                    ' Finally disposes the uncommitted transaction, which discards its changes.
                    acTrans.Abort()
                End Try
            End Using
        Finally
            acTrans.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Shows the form modelessly, so this returns at once. Each call replaces the form held in
    ''' EditFormObj.
    ''' </summary>
    Public Sub ShowSaveChangesForm(ByVal oDoc As Document, ByVal OpenedForSave As Boolean)

        EditFormObj = New SaveForm(oDoc, OpenedForSave)
        EditFormObj.Show()

    End Sub


    ''' <summary>
    ''' Moves every selected entity by the vector from the current INSBASE to the origin, then sets
    ''' INSBASE to the origin. Example: INSBASE (10,5,0) gives a displacement of (-10,-5,0), so a
    ''' point at (12,8,0) ends at (2,3,0). The whole move is one transaction, so an AutoCAD error on
    ''' any entity aborts all of it.
    ''' </summary>
    Private Sub MoveAllEntitytoOrigin()
        Dim ed As Editor = oActiveDocument.Editor

        'Transfering INSBASE point to the origin.we are using this point as a Reference by origin.

        Dim oldInsBase As Point3d

        Dim Origin As Point3d = New Point3d(0, 0, 0)

        oldInsBase = Core.Application.GetSystemVariable("INSBASE")

        'MOVE REFRENCE BY ORIGIN TO GIVEN INSBASE POINT
        Dim orSet As PromptSelectionResult

        'SELECT ALL OBJS
        orSet = ed.SelectAll

        If orSet.Status = PromptStatus.OK Then
            Dim ss As SelectionSet = orSet.Value
            Dim objIds() As ObjectId = orSet.Value.GetObjectIds

            If objIds.Length > 0 Then

                Dim moveMatrix As Matrix3d = _
                  Matrix3d.Displacement(oldInsBase.GetVectorTo( _
                  Origin))

                'MOVE ALL OBJ
                Dim tr As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction()

                Using oActiveDocument.LockDocument

                    Try
                        For Each objId As ObjectId In objIds

                            Dim acEnt As Entity = tr.GetObject(objId, OpenMode.ForWrite)

                            ' When INSBASE is already the origin, entities are still opened for
                            ' write but left unmoved.
                            If Not oldInsBase.IsEqualTo(Point3d.Origin) Then acEnt.TransformBy(moveMatrix)

                            acEnt.DowngradeOpen()
                            acEnt.Dispose()

                        Next
                        tr.Commit()
                    Catch exp As Autodesk.AutoCAD.Runtime.Exception
                        tr.Abort()
                        Exit Sub
                    Finally
                        tr.Dispose()
                    End Try
                End Using
            End If
        End If

        ' INSBASE is reset even when the selection failed or was empty, in which case nothing was
        ' moved.
        Core.Application.SetSystemVariable("INSBASE", Origin)

    End Sub

    ''' <summary>
    ''' Both values are rounded to 4 decimals, and equal results count as TOP. Example: Point.Y =
    ''' 1.00004 and Midpoint.Y = 1.0 both round to 1.0, giving "TOP".
    ''' </summary>
    Private Function IsPortTopBottom(ByVal Midpoint As Point3d, ByVal Point As Point3d) As String
        Dim vportTopBottom As String = ""

        If Math.Round(Point.Y, 4) < Math.Round(Midpoint.Y, 4) Then
            vportTopBottom = "BOTTOM"
        Else
            vportTopBottom = "TOP"
        End If

        Return vportTopBottom
    End Function

    ''' <summary>
    ''' Same rounding as IsPortTopBottom; ties count as RIGHT.
    ''' </summary>
    Private Function IsPortLeftRight(ByVal Midpoint As Point3d, ByVal Point As Point3d) As String

        Dim vportLeftRight As String = ""
        If Math.Round(Point.X, 4) < Math.Round(Midpoint.X, 4) Then
            vportLeftRight = "LEFT"
        Else
            vportLeftRight = "RIGHT"
        End If
        Return vportLeftRight
    End Function


    ''' <summary>
    ''' Erases every AttributeDefinition in the block definition, so the change affects all inserts
    ''' of that block. Existing AttributeReferences on inserts are separate objects and are not
    ''' erased here. The caller must supply an open transaction and hold the document lock for the
    ''' write opens.
    ''' </summary>
    Private Sub DeleteDisplayText(ByVal acTrans As Transaction, ByRef BlkRef As BlockReference)
        Dim blkDef As BlockTableRecord = acTrans.GetObject(BlkRef.BlockTableRecord, _
                 OpenMode.ForWrite)
        For Each blkObjId As ObjectId In blkDef
            Dim blkRefObj As DBObject = acTrans.GetObject(blkObjId, OpenMode.ForWrite)
            If TypeOf blkRefObj Is AttributeDefinition Then
                blkRefObj.Erase()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Tags containing "SOLENOID" but not "FUNCTION" are stored under keys Solenoid1ID, Solenoid2ID
    ''' and so on, counting from 1. Tags containing "FUNCTION" use keys counting from 1 as well.
    ''' Example: the first function tag gets key "Solenoid1Function", and if it is empty its text becomes
    ''' "&lt;Solenoid1Function&gt;". Each entry also records the attribute's position and its
    ''' LEFT/RIGHT|TOP/BOTTOM placement under the same key.
    ''' </summary>
    Private Sub ReadSolenoidIDForComponent(ByVal acTrans As Transaction, ByVal blkRef As BlockReference)
        Dim IDText As String = String.Empty
        Dim SolCount As Integer = 0
        Dim SolFunctionCount As Integer = 0
        Dim DiplayCoordinateVertical As String
        Dim DiplayCorordinateHorizontal As String

        Dim blackAttributeID As AttributeCollection = blkRef.AttributeCollection
        For Each AttributeID In blackAttributeID


            Dim Id As ObjectId = AttributeID
            ' The defaults are reset for each attribute, and GetTextAlignmentPosition always
            ' overwrites both.
            DiplayCorordinateHorizontal = "LEFT"
            DiplayCoordinateVertical = "BOTTOM"
            Dim attRef As AttributeReference = DirectCast(acTrans.GetObject(Id, OpenMode.ForRead), AttributeReference)
            If attRef.Tag.ToUpper.Contains("SOLENOID") = True And attRef.Tag.ToUpper.Contains("FUNCTION") = False Then
                IDText = attRef.TextString
                SolCount += 1
                SolDictionary.Add("Solenoid" & SolCount & "ID", attRef.TextString)
                ' The position takes the text's key, so two solenoid attributes with the same text
                ' each keep their own position.
                SolPositionDictionary.Add("Solenoid" & SolCount & "ID", attRef.Position)

                ' AttributeReference derives from DBText, so it can be passed as SolShape.
                Call GetTextAlignmentPosition(acTrans, blkRef, attRef, DiplayCoordinateVertical, DiplayCorordinateHorizontal, IDText)
                SolAlignmentDictionary.Add("Solenoid" & SolCount & "ID", DiplayCorordinateHorizontal & "|" & DiplayCoordinateVertical)
            ElseIf attRef.Tag.ToUpper.Contains("FUNCTION") = True Then
                Dim SolFunctionTag As String = "Solenoid" & SolFunctionCount + 1 & "Function"
                If (attRef.TextString Is Nothing) Or attRef.TextString = String.Empty Then
                    IDText = "<Solenoid" & SolFunctionCount + 1 & "Function" & ">"
                Else
                    IDText = attRef.TextString
                End If

                SolFunctionCount += 1
                SolDictionary.Add(SolFunctionTag, IDText)
                SolPositionDictionary.Add(SolFunctionTag, attRef.Position)

                Call GetTextAlignmentPosition(acTrans, blkRef, attRef, DiplayCoordinateVertical, DiplayCorordinateHorizontal, IDText)
                SolAlignmentDictionary.Add(SolFunctionTag, DiplayCorordinateHorizontal & "|" & DiplayCoordinateVertical)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Compares the centre of the text's extents with the centre of the block's extents; ties count
    ''' as LEFT and BOTTOM. Example: block X from 0 to 10 gives a centre of 5, and text X from 6 to
    ''' 8 gives a centre of 7, so the result is RIGHT.
    ''' </summary>
    Private Sub GetTextAlignmentPosition(ByVal acTrans As Transaction, ByVal ParentShape As BlockReference, ByVal SolShape As DBText, ByRef Vertical As String, ByRef Horizontal As String, ByVal IDText As String)
        Dim ParentCenterX As Double = (ParentShape.GeometricExtents.MaxPoint.X + ParentShape.GeometricExtents.MinPoint.X) / 2
        Dim ParentCenterY As Double = (ParentShape.GeometricExtents.MaxPoint.Y + ParentShape.GeometricExtents.MinPoint.Y) / 2
        Dim ShapeCenterX As Double
        Dim ShapeCenterY As Double
        ' Empty text has no usable extents, so IDText is written in temporarily to measure it and
        ' then cleared again. This needs the object opened ForRead in a live transaction, with the
        ' document lock held by the caller.
        If (SolShape.TextString Is Nothing) Or SolShape.TextString = String.Empty Then
            SolShape.UpgradeOpen()
            SolShape.TextString = IDText
            ShapeCenterX = (SolShape.GeometricExtents.MaxPoint.X + SolShape.GeometricExtents.MinPoint.X) / 2
            ShapeCenterY = (SolShape.GeometricExtents.MaxPoint.Y + SolShape.GeometricExtents.MinPoint.Y) / 2
            SolShape.TextString = String.Empty
            SolShape.DowngradeOpen()
        Else
            ShapeCenterX = (SolShape.GeometricExtents.MaxPoint.X + SolShape.GeometricExtents.MinPoint.X) / 2
            ShapeCenterY = (SolShape.GeometricExtents.MaxPoint.Y + SolShape.GeometricExtents.MinPoint.Y) / 2
        End If

        If ShapeCenterX <= ParentCenterX Then
            Horizontal = "LEFT"
        Else
            Horizontal = "RIGHT"
        End If
        If ShapeCenterY <= ParentCenterY Then
            Vertical = "BOTTOM"
        Else
            Vertical = "TOP"

        End If
    End Sub

End Class
