Imports System.ComponentModel
Imports System.Drawing.Imaging
Imports System.Text

Imports System.Windows.Forms
Imports System.Xml.Serialization

Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Internal
Imports Autodesk.AutoCAD.Runtime

Imports TalvaBex
Imports ObvaRia
Imports HyDrawCAD_PropertyManager
Imports HyDrawCAD2024_Utility
Imports HyDrawCAD_CommonFunction
Imports CalvaTec
Imports VestLocalization
Imports SearchBarAndNavigator
Imports HyDrawCAD.Exceptions
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.LayerManager
Imports HyDrawLibraryManager_Utility
Imports HyDraw_UnitConverter

Imports HyDrawCAD_Connections


Partial Public Class LibraryExplorer

#Region "Variable Declarations"

    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Set while port data is being cleared, so other code can tell a clearing pass from user edits
    ''' of the port grid.
    ''' </summary>
    Dim ClearingPortData As Boolean = False
    Dim Isdatagridpopulate As Boolean = False
    Dim IsdatagridpopulateSubSys As Boolean = False
    Dim rowsDisplay As Integer = 10


    Dim isLoad As Boolean = False

#End Region
#Region "Flags"
    Dim OnlineDataUserValidated As Boolean = False
    Dim ValidOnlineDataUser As Boolean = False
    Dim SubscriptionExpired As Boolean = False
    Dim IsEvalVersion As Boolean = False
    Dim oReplacedSymbol As Boolean = False
    Dim HandlerAdded As Boolean = False
    Dim IsCompTypeTreeSearch As Boolean = False
    Dim PortType As String = String.Empty
    Dim ErrorinConnection As Boolean = False
    Dim ManufacturersLoading As Boolean = False
    ''' <summary>
    ''' These three tables start out empty rather than as Nothing, so reading their rows before they
    ''' are filled does not fail.
    ''' </summary>
    Private oComponentType As New System.Data.DataTable()
    Private oOEMComponentType As New System.Data.DataTable()
    Private oSubSystemType As New System.Data.DataTable()

#End Region


#Region "Initializing Control"

    Public Sub New()

        Try
            ' Not AnchorStyles.None sets every anchor bit, so the host is tied to all four edges
            ' of its panel and stretches with it.
            elementHost = New Windows.Forms.Integration.ElementHost() With {
                    .Anchor = Not AnchorStyles.None,
                    .Location = New Point(6, 2)
                    }
            elementHostSub = New Windows.Forms.Integration.ElementHost() With {
                   .Anchor = Not AnchorStyles.None,
                   .Location = New Point(1, 4)
                   }
            SearchAndNavigatorCompType = New Navigator
            SearchAndNavigatorSubsystem = New Navigator

            SearchAndNavigatorSubsystem.Visibility = System.Windows.Visibility.Visible
            elementHost.Child = SearchAndNavigatorCompType
            elementHostSub.Child = SearchAndNavigatorSubsystem


            ' The five symbol list views are built before InitializeComponent and docked into the
            ' designer containers after it. They share every setting except name, size, location
            ' and tab index, and all start with ExplodeSystem and ReplaceSymbol off.
            LsSearchedSymbol = New HyDrawSymbolListView With {
             .AccessibleName = "LsSearchedSymbol",
              .AutoSize = True,
              .Dock = DockStyle.Fill,
            .ExplodeSystem = False,
            .Location = New Point(0, 0),
            .Margin = New Padding(4),
            .Name = "LsSearchedSymbol",
            .Padding = New Padding(3),
            .ReplaceSymbol = False,
            .Size = New Size(146, 25),
        .TabIndex = 36
           }
            ListViewPort = New HyDrawSymbolListView With {
            .AccessibleName = "ListViewPort",
             .Dock = DockStyle.Fill,
           .ExplodeSystem = False,
           .Location = New Point(0, 31),
           .Margin = New Padding(4),
           .Name = "ListViewPort",
           .Padding = New Padding(3),
           .ReplaceSymbol = False,
           .Size = New Size(342, 274),
        .TabIndex = 33
          }

            ListViewSusSystem = New HyDrawSymbolListView With {
           .AccessibleName = "ListViewSusSystem",
            .Dock = DockStyle.Fill,
          .ExplodeSystem = False,
          .Location = New Point(0, 0),
          .Margin = New Padding(4),
          .Name = "ListViewSusSystem",
          .Padding = New Padding(3),
          .ReplaceSymbol = False,
          .Size = New Size(150, 21),
        .TabIndex = 37
         }

            HyDrawSubSysListViewSearch = New HyDrawSymbolListView With {
            .AccessibleName = "HyDrawSubSysListViewSearch",
             .Dock = DockStyle.Fill,
           .ExplodeSystem = False,
           .Location = New Point(0, 19),
           .Margin = New Padding(4),
           .Name = "HyDrawSubSysListViewSearch",
           .Padding = New Padding(3),
           .ReplaceSymbol = False,
           .Size = New Size(148, 0),
        .TabIndex = 36
          }

            LSviewMenuSymbol = New HyDrawSymbolListView With {
           .AccessibleName = "LSviewMenuSymbol",
            .Dock = DockStyle.Fill,
          .ExplodeSystem = False,
          .Location = New Point(0, 0),
          .Margin = New Padding(4),
          .Name = "LSviewMenuSymbol",
          .Padding = New Padding(3),
          .ReplaceSymbol = False,
          .Size = New Size(150, 21),
         .TabIndex = 37
         }
            InitializeComponent()


            ' The list views are added only after InitializeComponent has run, so the designer
            ' layout is already in place when they are docked into it.
            Panel1.Controls.Add(LsSearchedSymbol)

            ' ListViewPort is Dock Fill and is added first, which puts it last in docking order.
            ' Any edge-docked panel added after it takes its edge before the list fills the space
            ' that is left.
            GrpPreview.Controls.Add(ListViewPort)
            GrpPreview.Controls.Add(PanelGrpTop)

            GrpPreview.Controls.Add(PanelGrpBottom)

            SplitContainerSubSysLibrary.Panel2.Controls.Add(ListViewSusSystem)

            SplitContainerSubsysSearch.Panel2.Controls.Add(HyDrawSubSysListViewSearch)

            PanelLSMenuView.Controls.Add(LSviewMenuSymbol)

            ' Each navigator is bound to its tree view, so its search box, back button and parent
            ' label work on that tree.
            SearchAndNavigatorCompType.SetTreeView(TreeViewComponent)

            SearchAndNavigatorSubsystem.SetTreeView(TreeViewSubSystem)

            ' Both navigators wire search text, clear and back to separate handlers, so the
            ' component and subsystem trees keep their own navigation state.
            AddHandler SearchAndNavigatorCompType.SearchBoxTextChanged, AddressOf ComponentTextChangedHandler
            AddHandler SearchAndNavigatorCompType.ClearClick, AddressOf ClearClicked
            AddHandler SearchAndNavigatorCompType.NavigatorBackButtonClick, AddressOf NavigatorBackButtonClicked

            AddHandler SearchAndNavigatorCompType.ParentLabelClick, AddressOf NavigatorParentLabelClicked
            AddHandler SearchAndNavigatorSubsystem.ParentLabelClick, AddressOf SubSystemNavigatorParentLabelClicked

            AddHandler SearchAndNavigatorSubsystem.SearchBoxTextChanged, AddressOf SubSystemTextChangedHandler
            AddHandler SearchAndNavigatorSubsystem.ClearClick, AddressOf SubSystemClearClicked
            AddHandler SearchAndNavigatorSubsystem.NavigatorBackButtonClick, AddressOf SubSystemNavigatorBackButtonClicked

            ' For Italian, Label4 is first lined up with the left edge of the library combo. The
            ' later Italian check moves it two more pixels once the localized texts are in place.
            If resManager.GetCurrentCulture().ToString().Equals("it-IT") Then
                Label4.Location = New Point(ComLibrary.Location.X, Label4.Location.Y)
            End If

        Catch ex As System.Exception
            ' A failure while building the child controls is swallowed here. The branch below,
            ' driven only by ErrorinConnection, sets isInitialize again.
            isInitialize = False
        End Try

        ' When ErrorinConnection is False, the control finishes setup: data-source options,
        ' document and selection events, localized texts and DPI-scaled sizes.
        If ErrorinConnection Then
            isInitialize = False
        Else
            isInitialize = True
            RbtLocalDB.Checked = True
            BtnEditMode.Enabled = True
            Dim ReducedHeight As Integer
            ' With the OEM service unavailable, all three source buttons are hidden and local data
            ' is forced. Panel30's height is read before it is set to zero, and PanelLibraryManage
            ' shrinks by that amount: for example, 40 taken from 200 leaves 160.
            If OEMLibList.ServiceNotAvailable Then
                RbtMC.Enabled = False
                RbtOEM.Enabled = False
                RbtOEM.Visible = False
                RbtMC.Visible = False
                RbtLocalDB.Checked = True
                RbtLocalDB.Enabled = False
                RbtLocalDB.Visible = False
                ReducedHeight = Panel30.Height
                Panel30.Height = 0
                Panel30.Visible = False
                PanelLibraryManage.Height = PanelLibraryManage.Height - ReducedHeight
            ElseIf Not OEMLibList.ServiceNotAvailable Then
                RbtMC.Enabled = True
                RbtMC.Visible = True
                ' Both RbtMC and RbtOEM get the same OEMCertified text, but only RbtMC is enabled
                ' and shown here.
                RbtMC.Text = resManager.GetString("OEMCertified")
                RbtOEM.Text = resManager.GetString("OEMCertified")
                RbtLocalDB.Checked = True
            End If
            Label4.Text = resManager.GetString("Library")
            ' The document manager events follow document switches and closes. The editor
            ' selection and command events are attached only to the document that is active while
            ' the control is being built.
            oActiveDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            oDocsManager = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager
            AddHandler oDocsManager.DocumentToBeDestroyed, AddressOf oDocsManager_DocumentToBeDestroyed
            AddHandler oDocsManager.DocumentBecameCurrent, AddressOf oDocsManager_BecameCurrent
            AddHandler oDocsManager.DocumentToBeDeactivated, AddressOf oDocsManager_DocumentToBeDeactivated
            AddHandler oActiveDocument.Editor.SelectionAdded, AddressOf SelectionAddedHandler
            AddHandler oActiveDocument.Editor.SelectionRemoved, AddressOf SelectionRemovedHandler
            AddHandler oActiveDocument.ImpliedSelectionChanged, AddressOf oDocsManager_ImpliedSelectionChanged
            ' Each ended command reaches ChangePortSymbolImage, which redraws port images only for
            ' commands listed in OptionCommands.
            AddHandler oActiveDocument.CommandEnded, AddressOf ChangePortSymbolImage
            ' Localizes the texts of all child controls and of the three context menus. The two
            ' status messages and the captions are stored once here for later messages.
            resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
            resManager.UpdateContexControls(ContextMenuStripFolder)
            resManager.UpdateContexControls(ContextMenuStrip1)
            resManager.UpdateContexControls(ContextMenuListViewMenu)
            InsertStatusMsg = resManager.GetString("DoubleClickOrDragAndDropSymbolToInsert")
            InsertSelectedStatusMsg = resManager.GetString("SelectModelDoubleClickOrDragAndDropSymbolToInsert")
            MsgCaption = resManager.GetString("HyDrawLibraryExplorer")
            FPtMsgCaption = resManager.GetString("CydevikComDataService")
            If resManager.GetCurrentCulture().ToString().ToLowerInvariant().Equals("it-it") Then
                Label4.Location = New Point(Label4.Location.X + 2, Label4.Location.Y)
            End If
            resManager.UpdateContexControls(ContextMenuStripSubSys)
            resManager.UpdateContexControls(ContextMenuStripSubSysModelProp)
            ToolTip1.SetToolTip(PictureBoxClrSymbolSearch, resManager.GetString("ClearSelection"))
            ToolTip1.SetToolTip(LblSerachColapse, resManager.GetString("MoreSearchOptions"))
            ToolTip1.SetToolTip(LblSubSysSearchColapse, resManager.GetString("MoreSearchOptions"))
            ToolTip1.SetToolTip(BtnShowLinkedModel, resManager.GetString("ShowLinkedModels"))
            ToolTip1.SetToolTip(BtnViewModelProp, resManager.GetString("ViewModelProperties"))
            ToolTip1.SetToolTip(BtnViewDatatSheet, resManager.GetString("ViewDataSheet"))
            ToolTip1.SetToolTip(PictureBoxClose, resManager.GetString("CloseAdvancedSearch"))
            ToolTip1.SetToolTip(PictureBox2, resManager.GetString("CloseAdvancedSearch"))
            ToolTip1.SetToolTip(PictureBoxCloseSubsystem, resManager.GetString("CloseAdvancedSearch"))
            ToolTip1.SetToolTip(BtnBack, resManager.GetString("Back"))
            BtnEditMode.ToolTipText = resManager.GetString("OpenLibraryEditor")
            ToolTip1.SetToolTip(Btn_CloseEditorPort, resManager.GetString("CloseLibraryEditor"))
            ToolTip1.SetToolTip(Btn_CloseEditorSub, resManager.GetString("CloseLibraryEditor"))
            ToolTip1.SetToolTip(Btn_CloseEditorSubSearch, resManager.GetString("CloseLibraryEditor"))
            ToolTip1.SetToolTip(Btn_CloseEditModeInSearch, resManager.GetString("CloseLibraryEditor"))
            ToolTip1.SetToolTip(Btn_CloseEditMode, resManager.GetString("CloseLibraryEditor"))
            Btn_AddNewFolder_Component.Text = resManager.GetString("NewString")
            Btn_AddNewFolder_SubSystem.Text = resManager.GetString("NewString")
            ToolTip1.SetToolTip(BtnSearchModelCode, resManager.GetString("SearchForModelCode"))
            ' Double buffering with all painting done in WM_PAINT reduces flicker while the docked
            ' panel is redrawn.
            SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint, True)
            ' Above 100% scaling, the library combo is resized and the collapse label is pinned to
            ' its right edge. For example, a combo 492 wide and a label 20 wide give X = 492 − 20
            ' + 7 = 479.
            If GetScalingFactor() > 1.0F Then
                ComLibrary.Size = New Size(CInt(HyDrawCAD2024_Utility.CUtility.ChangeDimValueAccordingToDPI(328, Me)), CInt(HyDrawCAD2024_Utility.CUtility.ChangeDimValueAccordingToDPI(30, Me)))
                LblSerachColapse.Location = New Point(ComLibrary.Width - LblSerachColapse.Width + 7, LblSerachColapse.Location.Y)
            End If
            ' The navigator hosts are sized for DPI before they are added to their panels, so they
            ' show at the scaled size from the start.
            elementHost.Size = New Size(CInt(HyDrawCAD2024_Utility.CUtility.ChangeDimValueAccordingToDPI(288, Me)), CInt(HyDrawCAD2024_Utility.CUtility.ChangeDimValueAccordingToDPI(30, Me)))
            Panel11.Controls.Add(elementHost)
            elementHostSub.Size = New Size(CInt(HyDrawCAD2024_Utility.CUtility.ChangeDimValueAccordingToDPI(260, Me)), CInt(HyDrawCAD2024_Utility.CUtility.ChangeDimValueAccordingToDPI(30, Me)))
            Panel13.Controls.Add(elementHostSub)
            TabControl1.ItemSize = New Size(CInt(HyDrawCAD2024_Utility.CUtility.ChangeDimValueAccordingToDPI(36, Me)), CInt(HyDrawCAD2024_Utility.CUtility.ChangeDimValueAccordingToDPI(24, Me)))
            ToolStrip1.ImageScalingSize = New Size(CInt(HyDrawCAD2024_Utility.CUtility.ChangeDimValueAccordingToDPI(16, Me)), CInt(HyDrawCAD2024_Utility.CUtility.ChangeDimValueAccordingToDPI(16, Me)))
            ToolStrip1.Size = New Size(CInt(HyDrawCAD2024_Utility.CUtility.ChangeDimValueAccordingToDPI(62, Me)), CInt(HyDrawCAD2024_Utility.CUtility.ChangeDimValueAccordingToDPI(28, Me)))
        End If

    End Sub
#End Region


    ''' <summary>
    ''' A click on the subsystem parent label shows the tree, collapses the subsystem list pane,
    ''' sets the help text for tree navigation and updates the edit buttons to match.
    ''' </summary>
    Private Sub SubSystemNavigatorParentLabelClicked(sender As Object, e As ButtonEventArgs)
        SplitContainerSubSysLibrary.Panel1Collapsed = False
        SplitContainerSubSysLibrary.Panel2Collapsed = True
        LblHelp.Text = resManager.GetString("NavigateThroughSubSystemLibrary")
        ShowHideEditButtonsSubsystem()
    End Sub

    ''' <summary>
    ''' Reloads the panel after the drawing or the options change. It relabels the port grid in the
    ''' drawing's units and refreshes port images and the library search. It rebuilds the menus and
    ''' trees when needed, then component types, manufacturers and search settings. Any exception
    ''' ends the whole pass silently, and the steps after the failure are skipped.
    ''' </summary>
    Public Sub UpdateLibraryExplorer(FromOPtion As Boolean)
        Try

            SymbolLibraryData.CheckDisplayOrder = False

            Dim oComponentCls As New ComponentData
            Dim oSubSystemcls As New Subsystems
            Dim oGenDatacls As New HyDrawGenData

            oActiveDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument

            Dim Units As New HyDrawCAD2024_Utility.HyDrawUnits(oActiveDocument, False)

            DrawingSettings = HyDrawCAD2024_Utility.CUtility.ReadData(oActiveDocument)
            Dim strPressureUnits As String
            Dim strFlowUnits As String
            ' A DrawingUnit of 1 selects the imperial primary units; every other value selects
            ' metric.
            If DrawingSettings.DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.kImperial Then
                strPressureUnits = Units.Categories.UnitByInternalName("Pressure").PrimaryUnitImperial
                strFlowUnits = Units.Categories.UnitByInternalName("Flow").PrimaryUnitImperial
            Else
                strPressureUnits = Units.Categories.UnitByInternalName("Pressure").PrimaryUnitMetric
                strFlowUnits = Units.Categories.UnitByInternalName("Flow").PrimaryUnitMetric
            End If
            Units = Nothing

            Dim unit As New HyDraw_UnitConverter.HyDrawUnit
            Dim strPressureDisplayUnit As String = unit.GetUnitDisplayName(strPressureUnits)
            Dim strFlowDisplayUnit As String = unit.GetUnitDisplayName(strFlowUnits)
            unit = Nothing

            ' DataGridPort must already have at least five rows. With an English resource and a
            ' pressure display name of bar, row 0 reads "Pressure {bar}".
            DataGridPort.Rows(0).Cells(0).Value = resManager.GetString("Pressure") + " {" + strPressureDisplayUnit + "}"
            DataGridPort.Rows(1).Cells(0).Value = resManager.GetString("Flow") + " {" + strFlowDisplayUnit + "}"
            DataGridPort.Rows(2).Cells(0).Value = resManager.GetString("PortType")
            DataGridPort.Rows(3).Cells(0).Value = resManager.GetString("PortSize")
            DataGridPort.Rows(4).Cells(0).Value = resManager.GetString("Description")

            PopulatePortImages(False, String.Empty)
            SearchUsingLibrary()

            Dim oUtil As New HyDrawCAD2024_Utility.CUtility

            ' While edit mode is checked and the user lacks local-data permission, the button is
            ' made visible and its click handling is run.
            If BtnEditMode.Checked = True Then
                If Not oUtil.IsLocalDataPermission Then
                    BtnEditMode.Visible = True
                    BtnEditMode.PerformClick()
                End If
            End If
            ' From the options dialog, the menu caches are cleared and the insert explorer and
            ' subsystem tree rebuilt only when needtoupdate reports a change of library. On every
            ' other call they are always rebuilt.
            If FromOPtion = True Then
                If needtoupdate(oUtil) Then
                    libSubsystemMenuData = Nothing
                    libMenuData = Nothing
                    ShowInsertExplorer()
                    PopulateSubSystemTreeView("Subsystems")

                End If
            Else

                libSubsystemMenuData = Nothing
                libMenuData = Nothing

                ShowInsertExplorer()
                PopulateSubSystemTreeView("Subsystems")

            End If
            ChildLibrary = CBool(isChildLibrary(ComLibrary.Text))
            oUtil = Nothing

            PopulateComponentType(True, True)

            PopulateManufacturerCombo()

            Dim SearchCriteriaXMLDataObject As SearchCriteria = New SearchCriteria
            ReadSearchCriteriaXmlFile(SearchCriteriaXMLDataObject)
            If SearchCriteriaXMLDataObject IsNot Nothing Then
                ' MODELCODE always selects model-code search. PARTNUMBER gives part-number search
                ' only when neither the online nor the OEM source is selected, and falls back to
                ' model code otherwise. Any other value leaves the label and IsModelCodeSearch as
                ' they were.
                If SearchCriteriaXMLDataObject.SearchUsing = "MODELCODE" Then
                    LblModelCode.Text = resManager.GetString("ModelCode")
                    IsModelCodeSearch = True
                ElseIf SearchCriteriaXMLDataObject.SearchUsing = "PARTNUMBER" Then
                    If Not rbVESTOnlineData.Checked And Not RbtOEM.Checked Then
                        LblModelCode.Text = resManager.GetString("PartNumber")
                        IsModelCodeSearch = False
                    Else
                        LblModelCode.Text = resManager.GetString("ModelCode")
                        IsModelCodeSearch = True
                    End If
                End If
            End If
            ' The stored criteria are replaced and the controls reset whenever the comparison
            ' fails. This includes the case where either side is Nothing, so a missing XML object
            ' makes SearchCriteriaSettings Nothing as well.
            If Not CompareSearchCriteria(SearchCriteriaXMLDataObject, SearchCriteriaSettings) Then
                SearchCriteriaSettings = SearchCriteriaXMLDataObject
                ResetComponentControls()
                UpdateDesignSearchCriteria()
            End If


            If oComponentCls IsNot Nothing Then
                oComponentCls.Dispose()
                oComponentCls = Nothing
            End If
            If oSubSystemcls IsNot Nothing Then
                oSubSystemcls.Dispose()
                oSubSystemcls = Nothing
            End If
            If oGenDatacls IsNot Nothing Then
                oGenDatacls.Dispose()
                oGenDatacls = Nothing
            End If

        Catch ex As System.Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the setting has switched between SQL and file library compared with
    ''' olderlibrary, or when ComLibrary.Tag names a different SQL library or path. Names are
    ''' compared in upper case, so a Tag of LIBA and a setting of liba count as unchanged. A Tag of
    ''' Nothing also counts as unchanged.
    ''' </summary>
    Private Function needtoupdate(ByVal outility As HyDrawCAD2024_Utility.CUtility) As Boolean
        If outility.UseSQLLibrary <> olderlibrary Then
            Return True
        End If

        If outility.UseSQLLibrary Then
            If ComLibrary.Tag IsNot Nothing AndAlso ComLibrary.Tag.ToString.ToUpper <> outility.SQLSymbolLibrary.ToUpper Then Return True
        Else
            If ComLibrary.Tag IsNot Nothing AndAlso ComLibrary.Tag.ToString.ToUpper <> outility.SymbolLibraryPath.ToUpper Then Return True
        End If
        Return False
    End Function


    ''' <summary>
    ''' Two criteria match only if both have DisplayProperty, SearchUsing is equal and the property
    ''' counts agree. In addition, every new property must exist in the old set with the same
    ''' Condition and Range. Order does not matter: A,B against B,A is True.
    ''' </summary>
    Private Function CompareSearchCriteria(NewSearchCriteria As SearchCriteria, OldSearchCriteria As SearchCriteria) As Boolean
        If NewSearchCriteria Is Nothing Then Return False
        If OldSearchCriteria Is Nothing Then Return False
        If NewSearchCriteria.DisplayProperty Is Nothing Then Return False
        If OldSearchCriteria.DisplayProperty Is Nothing Then Return False
        If Not NewSearchCriteria.SearchUsing = OldSearchCriteria.SearchUsing Then Return False
        If NewSearchCriteria.DisplayProperty.Length = OldSearchCriteria.DisplayProperty.Length Then
            For Each prop As oPropertyy In NewSearchCriteria.DisplayProperty
                If OldSearchCriteria.IsContains(prop.InternalName) Then
                    If Not OldSearchCriteria.GetPropertyy(prop.InternalName).Condition = prop.Condition Then
                        Return False
                    End If
                    If Not OldSearchCriteria.GetPropertyy(prop.InternalName).Range = prop.Range Then
                        Return False
                    End If

                Else
                    Return False
                End If
            Next
        Else
            Return False
        End If
        Return True
    End Function
    Private Sub ChangePortSymbolImage(sender As Object, e As Autodesk.AutoCAD.ApplicationServices.CommandEventArgs)
        ' The command name is upper-cased before the lookup, so OptionCommands is matched against
        ' upper-case names.
        If OptionCommands.Contains(e.GlobalCommandName.ToUpper) Then
            PopulatePortImages(False, String.Empty)
        End If

    End Sub

    Private Sub SelectionRemovedHandler(sender As Object, e As Autodesk.AutoCAD.EditorInput.SelectionRemovedEventArgs)
        Try
            ' With exactly two ids in e.Selection, the replace checkboxes follow whichever of the
            ' two differs from the first removed id. Every other count disables and unchecks all
            ' three checkboxes. Any exception, such as an empty RemovedObjects, is swallowed and
            ' leaves the checkboxes unchanged.
            If e.Selection.Count = 2 Then

                If (Not e.RemovedObjects.GetObjectIds()(0) = e.Selection.GetObjectIds()(0)) Then
                    UpdateReplaceCheckBoxes(e.Selection.GetObjectIds()(0))
                Else
                    UpdateReplaceCheckBoxes(e.Selection.GetObjectIds()(1))
                End If
            Else
                ChkReplaceSymbol.Enabled = False
                ChkReplaceSymbol.Checked = False
                chkReplaceByModel.Enabled = False
                chkReplaceByModel.Checked = False
                ChkReplacePort.Enabled = False
                ChkReplacePort.Checked = False
            End If
        Catch ex As System.Exception
        End Try
    End Sub


End Class
