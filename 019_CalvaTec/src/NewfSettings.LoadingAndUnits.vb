Imports System.Text
Imports System.ComponentModel
Imports HyDrawCAD2024_Utility

Imports VestLocalization
Imports HyDrawCAD2024_Utility.Settings
Imports System.Math
Imports TalvaBex

Partial Public Class NewfSettings
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' resManager is assigned from a Shared method, so it is a shared field, and the constructor
    ''' uses it straight away. Call this before creating any NewfSettings.
    ''' </summary>
    Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        resManager = oResourceManager
    End Sub

    Dim enc As New UTF8Encoding

    ''' <summary>
    ''' SelectedTabID 0 opens the document-settings tab and any other value opens the application
    ''' tab. SettingName is a tree node key, and an empty value leaves the default page selected.
    ''' </summary>
    Sub New(ByVal SelectedTabID As Integer, ByVal SettingName As String)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        isInitialise = True
        selectedTabIndex = SelectedTabID
        _SettingName = SettingName
        ' The resource-file pass runs first. The assignments below then overwrite the form title,
        ' both tab captions, the group caption and the help button text.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
        resManager.UpdateToolTipFromResourseFile(Me.Controls, ToolTipSettings)
        msgCaption = resManager.GetString("HyDrawOptions")

        Me.Text = resManager.GetString("HyDrawOptions")
        TabHyDrawOption.TabPages(1).Text = resManager.GetString("ApplicationSettings")
        TabHyDrawOption.TabPages(0).Text = resManager.GetString("DocumentSettings")
        ConnectionDocCtl1.GroupLine16.Caption = resManager.GetString("DotConn")

        BtnHelp.Text = resManager.GetString("HelpOptions")
    End Sub

    Private Sub NewfSettings_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        ' oUtility is created here rather than in the constructor. ResetPrecision reads
        ' LocalSettingsPath from it, so saving units depends on the form having loaded.
        oUtility = New CUtility
        LoadAppandDocSettings()
    End Sub

    Private Sub LoadAppandDocSettings()
        'Change size according to the DPI
        Me.Size = New System.Drawing.Size(CInt(ChangeDimValueAccordingToDPI(815, Me)), CInt(ChangeDimValueAccordingToDPI(626, Me)))
        ' The minimum widths of the left panels in both tree splitters and in the lists control
        ' get the same DPI conversion as the form size, so the trees keep a usable width.
        SplitContAppSetting.Panel1MinSize = CInt(ChangeDimValueAccordingToDPI(140, Me))
        SplitContDocSetting.Panel1MinSize = CInt(ChangeDimValueAccordingToDPI(140, Me))
        ListsCtl1.SplitContainer1.Panel1MinSize = CInt(ChangeDimValueAccordingToDPI(140, Me))

        acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        ' This first read passes Nothing instead of the document. Only AppUnitType takes its value
        ' from it; the read below replaces oConfig for every loader that follows.
        oConfig = CUtility.ReadData(Nothing)
        AppUnitType = oConfig.DrawingUnit
        ' If any loader throws, the loaders after it are skipped. The Finally block still builds
        ' the trees and selects pages, so the dialog opens with the pages loaded so far.
        Try

            oprop = GetComponentDataObject().GetProperties()

            MiscAppCtl1.MiscellaneousAppSettings()

            ' From here on every loader sees the configuration of the active document.
            oConfig = CUtility.ReadData(acDoc)
            DataPathCtl1.LoadDataPath()
            LoadISOLayers()
            ErpSettingsCtl1.LoadERPSettings()
            PopulateLayerAndLineType()
            ' Any unit other than Imperial is passed to the connection page as metric.
            If oConfig.DrawingUnit = EnumUnitType.Imperial Then
                ConnectionAppCtl1.ImperialUnit = True
            Else
                ConnectionAppCtl1.ImperialUnit = False
            End If
            ExtrnalPortCtl1.LoadPortSettings()
            ItemIDCtl1.LoadItemIDTabSettings()
            BallloonCtl1.LoadBalloonTabSettings()

            ListsCtl1.LoadListsTab()
            ' LoadUnits sets the application and unit controls from the document configuration
            ' read above.
            LoadUnits()
            SetLineWeightDropdownlist()
            LoadConnectionLineData()
            ConnectionDocCtl1.LoadConnectionDocData()
            MiscDocClt1.LoadMiscellaneousSettings()
            ReadConnectionSettings()
            ' The checked port types are collected after ReadConnectionSettings has run and are
            ' handed to the gauge port page as one string.
            Dim oTypeName As String = GetCheckedPortTypes()
            GaugePortCtl1.LoadGaugePortSettings(oTypeName, True)
            MdToolsLibraryCtl1.LoadMDToolPath()
            PropertyDisplayCtl1.LoadDisplaySettings()
            SearchCriteriaCtl1.LoadSearchCriteriaSettings()
            DrawingTemplateCtl1.LoadTitleBlock()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, msgCaption)
        Finally
            ' The tree is built inside Finally so both trees always have nodes. The default
            ' selections below apply only when no SettingName was given.
            PopulateTreeView()
            TreeAppSetting.SelectedNode = TreeAppSetting.Nodes("LibraryPath")
            TreeDocSettings.SelectedNode = TreeDocSettings.Nodes("Application")

            ' In Visual Basic a Nothing string also equals "", so both Nothing and an empty name
            ' keep the default pages.
            If _SettingName <> "" Then
                OpenSettings(selectedTabIndex, _SettingName)
            End If
        End Try
        ' This is set last, after every loader and the page selection have run, including when a
        ' loader failed.
        UnitsCtl1.IsCompledLoaded = True
    End Sub

    ''' <summary>
    ''' Nodes(key) looks nodes up by key. A key that no node has gives Nothing, which leaves the
    ''' tree with no selected node. For example, OpenSettings(1, "LibraryPath") shows the
    ''' application tab with the LibraryPath node selected.
    ''' </summary>
    Private Sub OpenSettings(ByVal TabIndex As Integer, Optional ByVal SettingName As String = "")
        TabHyDrawOption.SelectedIndex = TabIndex

        If TabIndex = 0 Then
            TreeDocSettings.SelectedNode = TreeDocSettings.Nodes(SettingName)
        Else
            TreeAppSetting.SelectedNode = TreeAppSetting.Nodes(SettingName)
        End If

    End Sub

    ''' <summary>
    ''' The application string is matched by substring in a fixed order. A value containing both
    ''' "Hydraulic" and "Pneumatic" selects hydraulic, and a value matching none of the three also
    ''' falls back to hydraulic.
    ''' </summary>
    Private Sub LoadUnits()
        Try
            If oConfig.Application.Contains("Hydraulic") = True Then
                ApplicationCtl1.RadHydraulic.Checked = True
            ElseIf oConfig.Application.Contains("Pneumatic") = True Then
                ApplicationCtl1.RadPneumatic.Checked = True
            ElseIf oConfig.Application.Contains("Electrical") = True Then
                ApplicationCtl1.RadElectrical.Checked = True
            Else
                ApplicationCtl1.RadHydraulic.Checked = True
            End If

            If oConfig.DrawingUnit = EnumUnitType.Imperial Then
                UnitsCtl1.RadImperial.Checked = True
            Else
                UnitsCtl1.RadMetric.Checked = True
            End If

            ' Column 2 of the unit grid is the dual-unit column. SaveUnitInXML reads the dual unit
            ' from Cells(2), so the column is shown only while dual units are on.
            If oConfig.DisplayDualUnit = True Then
                UnitsCtl1.ChkDualUnit.Checked = True
                UnitsCtl1.DataGridViewUnit.Columns(2).Visible = True
            Else
                UnitsCtl1.ChkDualUnit.Checked = False
                UnitsCtl1.DataGridViewUnit.Columns(2).Visible = False
            End If

            ' To hide Unit column from setting by default.
            UnitsCtl1.ChkAdvancedUnit.Checked = False
            ' CheckedChanged fires only when the value changes. Calling the handler directly
            ' applies the hidden-column layout even when the box was already unchecked.
            UnitsCtl1.ChkAdvancedUnit_CheckedChanged(Nothing, Nothing)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' This writes the form state back into oConfig in the reverse direction of LoadUnits.
    ''' SaveUnitInXML and then ResetPrecision both depend on UnitsCtl1.oReset, so that flag is
    ''' cleared only after both have run.
    ''' </summary>
    Public Sub SaveUnits()
        Try
            If ApplicationCtl1.RadHydraulic.Checked = True Then
                oConfig.Application = "Hydraulic"
            ElseIf ApplicationCtl1.RadPneumatic.Checked = True Then
                oConfig.Application = "Pneumatic"
            ElseIf ApplicationCtl1.RadElectrical.Checked = True Then
                oConfig.Application = "Electrical"
            Else
                oConfig.Application = "Hydraulic"
            End If
            ' Any state other than the Imperial radio button being checked is stored as Metric.
            If UnitsCtl1.RadImperial.Checked = True Then
                oConfig.DrawingUnit = EnumUnitType.Imperial

            Else
                oConfig.DrawingUnit = EnumUnitType.Metric
            End If
            If UnitsCtl1.ChkDualUnit.Checked = True Then
                oConfig.DisplayDualUnit = True
            Else
                oConfig.DisplayDualUnit = False
            End If
            SaveUnitInXML()
            If UnitsCtl1.oReset Then
                ResetPrecision()
            End If
            ' Stores the advanced-unit checkbox state in the user settings, which My.Settings.Save
            ' then writes out.
            If UnitsCtl1.ChkAdvancedUnit.Checked = True Then
                My.Settings.ShowUnit = True
            Else
                My.Settings.ShowUnit = False
            End If
            My.Settings.Save()
            ' If any earlier step throws, this line is skipped and oReset stays True for the next
            ' save.
            UnitsCtl1.oReset = False

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Copies precisions from the unit table into Units.xml. Column 3 of each row is matched
    ''' against the InternalName attribute of the Units elements, and column 2 is written into that
    ''' element's Precision child. For example, a row with column 3 "X" and column 2 equal to 2 sets
    ''' Precision to 2 in the Units element whose InternalName is "X".
    ''' </summary>
    Public Function ResetPrecision()

        Dim dt As New DataTable
        dt = GetHyDrawGenData().GetAllUnits()
        Dim xmlDoc As XElement
        Try
            ' If the file cannot be loaded, control goes to the Catch and nothing is saved.
            xmlDoc = XElement.Load(oUtility.LocalSettingsPath & "\Units.xml")
            Dim prec As Double
            Dim unitDisplayName As String
            For i As Integer = 0 To dt.Rows.Count - 1
                ' Rows with no name in column 3 are skipped, as are names that match no element.
                ' Those entries keep the precision already in the file.
                If IsDBNull(dt.Rows(i).Item(3)) = False Then
                    unitDisplayName = CType(dt.Rows(i).Item(3), String)
                    prec = CType(dt.Rows(i).Item(2), Double)
                    ' Only direct children of the root named Units are searched, and only the
                    ' first match is updated. Any further elements with the same InternalName keep
                    ' their old precision.
                    Dim node As XElement = xmlDoc.Elements("Units") _
                                       .Where(Function(x) x.Attribute("InternalName") = unitDisplayName) _
                                       .Select(Function(x) x.Element("Precision")) _
                                       .FirstOrDefault()
                    If node IsNot Nothing Then
                        node.SetValue(prec)
                    End If
                End If
            Next
            ' The file is rewritten even when no Precision node changed.
            xmlDoc.Save(oUtility.LocalSettingsPath & "\Units.xml")

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, Me.Text)
        Finally
            xmlDoc = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Each grid row describes one category. Its Tag holds the internal name, Cells(0) the display
    ''' name, Cells(1) a combo of the category's units holding the primary choice, and Cells(2) the
    ''' dual choice. Rows whose category is not yet known are added as new categories; known ones
    ''' get their primary and alternate units updated. The distinct tags then go to
    ''' UnusedUnitCategory to decide which category set is assigned back.
    ''' </summary>
    Private Sub SaveUnitInXML()
        Try
            Dim sPrecision As String
            Dim sDualPrecision As String
            Dim tempDualUnit As String = String.Empty
            Dim tempPrimaryUnit As String = String.Empty
            ' The HyDrawUnits object receives oReset at construction, so this must run before
            ' SaveUnits clears the flag.
            Dim newObjHyDrawUnit As New HyDrawCAD2024_Utility.HyDrawUnits(acDoc, UnitsCtl1.oReset)
            Dim objAllHyDraunit As HyDrawCAD2024_Utility.HyDrawUnits.Units = newObjHyDrawUnit.Categories
            Dim objCategoryTags As Microsoft.VisualBasic.Collection

            ' ReDim Preserve allocates a new array each time it resizes, and every slot is then
            ' overwritten from the current combo. For example, rows with 3 and then 5 units give
            ' arrays of length 3 and 5, each holding only its own row's units.
            Dim Units As HyDrawCAD2024_Utility.HyDrawUnits.Unit()

            objCategoryTags = New Microsoft.VisualBasic.Collection
            For i As Integer = 0 To UnitsCtl1.DataGridViewUnit.RowCount - 1
                tempPrimaryUnit = String.Empty
                tempDualUnit = String.Empty
                sDualPrecision = String.Empty
                sPrecision = String.Empty
                ' Collection.Add throws on a key that already exists. The Contains check records a
                ' tag only once, even when several rows share a category.
                If objCategoryTags.Contains(UnitsCtl1.DataGridViewUnit.Rows.Item(i).Tag.ToString) = False Then
                    Dim key As String = UnitsCtl1.DataGridViewUnit.Rows.Item(i).Tag.ToString
                    objCategoryTags.Add(UnitsCtl1.DataGridViewUnit.Rows.Item(i).Tag.ToString, key)
                End If
                If objAllHyDraunit.UnitCategoryExist(UnitsCtl1.DataGridViewUnit.Rows.Item(i).Tag.ToString) = False Then
                    Dim cmbSettings As New DataGridViewComboBoxCell
                    cmbSettings = UnitsCtl1.DataGridViewUnit.Rows.Item(i).Cells(1)
                    Dim hyDrawUnitCategory As New HyDrawCAD2024_Utility.HyDrawUnits.UnitCategory
                    hyDrawUnitCategory.Name = UnitsCtl1.DataGridViewUnit.Rows.Item(i).Cells(0).Value
                    hyDrawUnitCategory.InternalName = UnitsCtl1.DataGridViewUnit.Rows.Item(i).Tag.ToString
                    hyDrawUnitCategory.ID = GetHyDrawGenData().GetCategoryIDByInternalName(UnitsCtl1.DataGridViewUnit.Rows.Item(i).Tag.ToString)
                    sPrecision = CType(UnitsCtl1.DataGridViewUnit.Rows.Item(i).Cells(1).Value, String)
                    ReDim Preserve Units(cmbSettings.Items.Count - 1)
                    For j As Integer = 0 To cmbSettings.Items.Count - 1
                        Dim objUnit As New HyDrawCAD2024_Utility.HyDrawUnits.Unit
                        objUnit.DisplayName = cmbSettings.Items.Item(j).ToString.Trim
                        ' New categories resolve each unit's internal name through
                        ' GetHyDrawGenData by its trimmed display text. Existing categories use
                        ' their own UnitByDisplayName lookup instead.
                        objUnit.InternalName = GetHyDrawGenData.GetUnitInternalName(cmbSettings.Items.Item(j).ToString.Trim)
                        Units(j) = objUnit
                    Next

                    hyDrawUnitCategory.Units = Units
                    If UnitsCtl1.ChkDualUnit.Checked = True Then
                        ' In Visual Basic an empty or Nothing cell value equals "". A blank dual
                        ' cell therefore leaves tempDualUnit empty, because it was reset at the
                        ' top of the row, and the alternate unit is stored as an empty string.
                        If Not UnitsCtl1.DataGridViewUnit.Rows.Item(i).Cells(2).Value = "" Then
                            sDualPrecision = CType(UnitsCtl1.DataGridViewUnit.Rows.Item(i).Cells(2).Value, String)
                            tempDualUnit = GetHyDrawGenData.GetUnitInternalName(sDualPrecision.Trim)
                        End If
                    End If
                    tempPrimaryUnit = GetHyDrawGenData.GetUnitInternalName(sPrecision.Trim)

                    ' Only the fields of the selected unit system are written. The other system's
                    ' primary and alternate units keep their loaded values on existing categories
                    ' and stay unset on new ones.
                    If UnitsCtl1.RadImperial.Checked = True Then
                        hyDrawUnitCategory.PrimaryUnitImperial = tempPrimaryUnit
                        If UnitsCtl1.ChkDualUnit.Checked = True Then
                            hyDrawUnitCategory.AlternateUnitImperial = tempDualUnit
                        End If
                    Else
                        hyDrawUnitCategory.PrimaryUnitMetric = tempPrimaryUnit
                        If UnitsCtl1.ChkDualUnit.Checked = True Then
                            hyDrawUnitCategory.AlternateUnitMetric = tempDualUnit
                        End If
                    End If

                    objAllHyDraunit.AddCaterory(hyDrawUnitCategory)
                Else
                    ' Linear search by internal name. Exit For stops at the first category that
                    ' matches the row's tag.
                    For count As Integer = 0 To objAllHyDraunit.UnitCategories.Length - 1
                        If objAllHyDraunit.UnitCategories(count).InternalName = UnitsCtl1.DataGridViewUnit.Rows.Item(i).Tag.ToString Then

                            ' An exception here abandons only this row's update. The outer loop
                            ' carries on with the next row.
                            Try
                                sPrecision = CType(UnitsCtl1.DataGridViewUnit.Rows.Item(i).Cells(1).Value, String)
                                ' With a reset pending, the name, ID and unit list are rebuilt
                                ' from the grid. Otherwise only the primary and alternate units
                                ' change.
                                If UnitsCtl1.oReset = True Then
                                    objAllHyDraunit.UnitCategories(count).Name = UnitsCtl1.DataGridViewUnit.Rows.Item(i).Cells(0).Value
                                    objAllHyDraunit.UnitCategories(count).ID = GetHyDrawGenData().GetCategoryIDByInternalName(objAllHyDraunit.UnitCategories(count).InternalName)
                                    Dim cmbSettings As New DataGridViewComboBoxCell
                                    cmbSettings = UnitsCtl1.DataGridViewUnit.Rows.Item(i).Cells(1)
                                    ReDim Preserve Units(cmbSettings.Items.Count - 1)
                                    For j As Integer = 0 To cmbSettings.Items.Count - 1
                                        Dim objUnit As New HyDrawCAD2024_Utility.HyDrawUnits.Unit
                                        objUnit.DisplayName = cmbSettings.Items.Item(j).ToString.Trim
                                        objUnit.InternalName = GetHyDrawGenData.GetUnitInternalName(cmbSettings.Items.Item(j).ToString.Trim)
                                        Units(j) = objUnit
                                    Next
                                    objAllHyDraunit.UnitCategories(count).Units = Units
                                End If
                                If UnitsCtl1.ChkDualUnit.Checked = True Then
                                    If Not UnitsCtl1.DataGridViewUnit.Rows.Item(i).Cells(2).Value = "" Then
                                        sDualPrecision = CType(UnitsCtl1.DataGridViewUnit.Rows.Item(i).Cells(2).Value, String)
                                        tempDualUnit = objAllHyDraunit.UnitCategories(count).UnitByDisplayName(sDualPrecision.Trim).InternalName
                                    End If
                                End If
                                tempPrimaryUnit = objAllHyDraunit.UnitCategories(count).UnitByDisplayName(sPrecision.Trim).InternalName
                                If UnitsCtl1.RadImperial.Checked = True Then
                                    objAllHyDraunit.UnitCategories(count).PrimaryUnitImperial = tempPrimaryUnit

                                    If UnitsCtl1.ChkDualUnit.Checked = True Then
                                        objAllHyDraunit.UnitCategories(count).AlternateUnitImperial = tempDualUnit

                                    End If
                                Else
                                    objAllHyDraunit.UnitCategories(count).PrimaryUnitMetric = tempPrimaryUnit
                                    If UnitsCtl1.ChkDualUnit.Checked = True Then
                                        objAllHyDraunit.UnitCategories(count).AlternateUnitMetric = tempDualUnit

                                    End If
                                End If
                            Catch ex As Exception
                                MsgBox(ex.Message, MsgBoxStyle.OkOnly, Me.Text)

                            End Try
                            Exit For
                        End If
                    Next
                End If
            Next
            Dim CategoryToSave As HyDrawCAD2024_Utility.HyDrawUnits.Units
            ' Receives every category plus the tags seen in the grid. When the result holds no
            ' categories, the full set built above is assigned instead.
            CategoryToSave = UnitsCtl1.UnusedUnitCategory(objAllHyDraunit, objCategoryTags)
            If CategoryToSave.UnitCategories Is Nothing Then
                newObjHyDrawUnit.Categories = objAllHyDraunit
            Else
                newObjHyDrawUnit.Categories = CategoryToSave
            End If

            newObjHyDrawUnit = Nothing
        Catch ex As Exception
            ' Unlike the other save steps, a failure here is reported to the user in a message box
            ' titled with the form caption.
            MsgBox(ex.Message, MsgBoxStyle.OkOnly + MsgBoxStyle.OkOnly, Me.Text)
        End Try

    End Sub


End Class
