Imports System.IO
Imports System.Data.SqlClient
Imports System.Data
Imports System.ComponentModel
Imports HyDrawCAD2024_Utility

Partial Public Class NewfSettings
    Inherits System.Windows.Forms.Form

#Region " Functions "
    ''' <summary>
    ''' Copies every Item ID page input into the shared CommonFunc.oConfig object. Any exception
    ''' ends the copy at that point: the fields already assigned keep their new values and the rest
    ''' keep their earlier values.
    ''' </summary>
    Private Sub SaveItemIDTabSettings()
        Try
            ' The naming preference is always set to Component, whatever the page shows.
            CommonFunc.oConfig.NamingPreference = Settings.EnumNamingPreference.Component

            'to save the naming style
            If ItemIDCtl1.OptionNameStyleISO.Checked Then
                CommonFunc.oConfig.NamingStyle = Settings.EnumNamingStyle.ISO
                'Save the No grouping of identical component code
                CommonFunc.oConfig.CompGroupIdenticalItems = False
                CommonFunc.oConfig.GroupByComponentCode = False
            ElseIf ItemIDCtl1.OptionNameStyleSequential.Checked Then
                ' The Sequential radio button carries its padding variant in its Tag. An unmatched
                ' Tag, or neither radio button checked, leaves NamingStyle at its previous value.
                If ItemIDCtl1.OptionNameStyleSequential.Tag = "kOption0" Then
                    CommonFunc.oConfig.NamingStyle = Settings.EnumNamingStyle.kOption0
                ElseIf ItemIDCtl1.OptionNameStyleSequential.Tag = "kOption1" Then
                    CommonFunc.oConfig.NamingStyle = Settings.EnumNamingStyle.kOption1
                ElseIf ItemIDCtl1.OptionNameStyleSequential.Tag = "kOption2" Then
                    CommonFunc.oConfig.NamingStyle = Settings.EnumNamingStyle.kOption2
                ElseIf ItemIDCtl1.OptionNameStyleSequential.Tag = "kOption3" Then
                    CommonFunc.oConfig.NamingStyle = Settings.EnumNamingStyle.kOption3
                ElseIf ItemIDCtl1.OptionNameStyleSequential.Tag = "kOptionSequential" Then
                    CommonFunc.oConfig.NamingStyle = Settings.EnumNamingStyle.kOptionSequential
                End If
            End If

            If Not ItemIDCtl1.OptionNameStyleISO.Checked Then
                'Save the Component group identical item checkbox value 
                CommonFunc.oConfig.CompGroupIdenticalItems = ItemIDCtl1.chkCompIdenticalGrouping.Checked
                'Save the component group by Component Code
                CommonFunc.oConfig.GroupByComponentCode = ItemIDCtl1.ChkComponentCode.Checked
            End If
            ' The start value is stored as raw text, so an empty box is saved as an empty string.
            CommonFunc.oConfig.CompItemIDStartWith = ItemIDCtl1.TxtCompItemID.Text

            'To save Accessory ID start with Radio button value (Start from 1 or high)
            If ItemIDCtl1.RadAccIDH.Checked Then
                CommonFunc.oConfig.AutoStackAccID = Settings.EnumAutoStackAccessoryID.kHorizontal
            Else
                CommonFunc.oConfig.AutoStackAccID = Settings.EnumAutoStackAccessoryID.kVertical
            End If

            'Component Separator Dot or dash
            If ItemIDCtl1.CmbComponentSeparator.Text = CommonFunc.resManager.GetString("Dash") Then
                CommonFunc.oConfig.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.Dash
            ElseIf ItemIDCtl1.CmbComponentSeparator.Text = CommonFunc.resManager.GetString("Dot") Then
                CommonFunc.oConfig.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.kDot
            Else
                CommonFunc.oConfig.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.kNone
            End If

            'Component Count Alphabetic or Numeric or Numeric-Alphabetic
            If ItemIDCtl1.CmbComponentCount.Text = CommonFunc.resManager.GetString("Alphabetic") Then
                CommonFunc.oConfig.ComponentItemIDCount = Settings.EnumItemIDCount.kAlphabetic
            ElseIf ItemIDCtl1.CmbComponentCount.Text = CommonFunc.resManager.GetString("Numeric") Then
                CommonFunc.oConfig.ComponentItemIDCount = Settings.EnumItemIDCount.kNumeric
            Else
                CommonFunc.oConfig.ComponentItemIDCount = Settings.EnumItemIDCount.kNone
            End If

            CommonFunc.oConfig.DisplayAssemblyID = ItemIDCtl1.ChkDispAssemblyID.Checked
            CommonFunc.oConfig.HoseItemIDSameAsComponent = ItemIDCtl1.ChkHoseIDSameAsComp.Checked

            ' The hose start value is also saved as unchecked text, just like the component start
            ' value above.
            CommonFunc.oConfig.HoseItemIDStartWith = ItemIDCtl1.TxtHoseID.Text
            CommonFunc.oConfig.HoseGroupIdenticalItems = ItemIDCtl1.chkHoseIdenticalGrouping.Checked

            If ItemIDCtl1.CmbHoseSeparator.Text = CommonFunc.resManager.GetString("Dash") Then
                CommonFunc.oConfig.HoseItemIDSeparator = Settings.EnumItemIDSeparator.Dash
            ElseIf ItemIDCtl1.CmbHoseSeparator.Text = CommonFunc.resManager.GetString("Dot") Then
                CommonFunc.oConfig.HoseItemIDSeparator = Settings.EnumItemIDSeparator.kDot
            Else
                CommonFunc.oConfig.HoseItemIDSeparator = Settings.EnumItemIDSeparator.kNone
            End If

            If ItemIDCtl1.cmbHoseCount.Text = CommonFunc.resManager.GetString("Alphabetic") Then
                CommonFunc.oConfig.HoseItemIDCount = Settings.EnumItemIDCount.kAlphabetic
            ElseIf ItemIDCtl1.cmbHoseCount.Text = CommonFunc.resManager.GetString("Numeric") Then
                CommonFunc.oConfig.HoseItemIDCount = Settings.EnumItemIDCount.kNumeric
            Else
                CommonFunc.oConfig.HoseItemIDCount = Settings.EnumItemIDCount.kNone
            End If

            ' The checkbox state goes into DisplayAccessoryItemID unchanged, with checked giving
            ' True.
            If ItemIDCtl1.chkDiaplyAccryID.Checked = False Then
                CommonFunc.oConfig.DisplayAccessoryItemID = False
            Else
                CommonFunc.oConfig.DisplayAccessoryItemID = True
            End If

            If ItemIDCtl1.ChkAccessoryIdAsComp.Checked Then
                CommonFunc.oConfig.DisplayAccessoryItemIDAsPerComponent = True
            Else
                CommonFunc.oConfig.DisplayAccessoryItemIDAsPerComponent = False
            End If

            If ItemIDCtl1.ChkCompItemNo1.Checked Then
                CommonFunc.oConfig.DisplayItemIDAsNo1 = True
            Else
                CommonFunc.oConfig.DisplayItemIDAsNo1 = False
            End If
            ' Accessory ID counting follows the same three-way localized match, with
            ' kNone as the fallback.
            If ItemIDCtl1.cmbAccessoryID.Text = CommonFunc.resManager.GetString("Alphabetic") Then
                CommonFunc.oConfig.AccessoryItemIDCount = Settings.EnumItemIDCount.kAlphabetic
            ElseIf ItemIDCtl1.cmbAccessoryID.Text = CommonFunc.resManager.GetString("Numeric") Then
                CommonFunc.oConfig.AccessoryItemIDCount = Settings.EnumItemIDCount.kNumeric
            Else
                CommonFunc.oConfig.AccessoryItemIDCount = Settings.EnumItemIDCount.kNone
            End If

            ' This general separator is kept apart from the component and hose separators and uses
            ' the same Dash, Dot or kNone fallback.
            If ItemIDCtl1.CmbItemIDSeparator.Text = CommonFunc.resManager.GetString("Dash") Then
                CommonFunc.oConfig.ItemIDSeparator = Settings.EnumItemIDSeparator.Dash
            ElseIf ItemIDCtl1.CmbItemIDSeparator.Text = CommonFunc.resManager.GetString("Dot") Then
                CommonFunc.oConfig.ItemIDSeparator = Settings.EnumItemIDSeparator.kDot
            Else
                CommonFunc.oConfig.ItemIDSeparator = Settings.EnumItemIDSeparator.kNone
            End If

            'Save the Automatic Numbering 
            If ItemIDCtl1.ChkAutoNumbering.Checked = True Then
                CommonFunc.oConfig.AutomaticNumbering = True
            Else
                CommonFunc.oConfig.AutomaticNumbering = False
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Saves the connection-line settings from both the application and document connection pages.
    ''' The numeric boxes are parsed in order, so the first box that does not parse ends the method
    ''' and leaves every later setting unchanged.
    ''' </summary>
    Private Sub SaveConnectionLineData()
        Try
            Dim oLines As New ConnectionConfig
            ' The application page writes its line definitions into the collection of a fresh
            ' ConnectionConfig. That object is released straight after, so anything kept depends
            ' on SaveConnectionLines itself.
            Call ConnectionAppCtl1.SaveConnectionLines(oLines.ConnectionLines)
            ' CInt parses the trimmed text and rounds fractions, so "12.6" is stored as 13.
            ' Non-numeric or empty text keeps the stored velocity.
            If IsNumeric(ConnectionDocCtl1.TxtPressureLineVelocity.Text.Trim) Then
                CommonFunc.oConfig.PressureLineVelocity = CInt(ConnectionDocCtl1.TxtPressureLineVelocity.Text.Trim)
            End If
            If IsNumeric(ConnectionDocCtl1.TxtReturnLineVelocity.Text.Trim) Then
                CommonFunc.oConfig.ReturnLineVelocity = CInt(ConnectionDocCtl1.TxtReturnLineVelocity.Text.Trim)
            End If

            oLines = Nothing

            ' The units choice on the document Units page decides whether these values go into the
            ' inch or the millimetre fields; the fields for the other unit are left as they were.
            If UnitsCtl1.RadImperial.Checked Then
                CommonFunc.oConfig.JumperRadiusIN = Convert.ToDouble(ConnectionDocCtl1.TxtJumperSize.Text)
                CommonFunc.oConfig.ConnectorSizeIN = Convert.ToDouble(ConnectionDocCtl1.TxtDotSize.Text)
                ' Distancebwlines is read through its Value property rather than Text, unlike the
                ' other sizes.
                CommonFunc.oConfig.DistanceBwLinesIN = Convert.ToDouble(ConnectionDocCtl1.Distancebwlines.Value)
                CommonFunc.oConfig.ConnectionLengthDispTextIN = Convert.ToDouble(ConnectionDocCtl1.TxtMinLength.Text)
            Else
                CommonFunc.oConfig.JumperRadiusMM = Convert.ToDouble(ConnectionDocCtl1.TxtJumperSize.Text)
                CommonFunc.oConfig.ConnectorSizeMM = Convert.ToDouble(ConnectionDocCtl1.TxtDotSize.Text)
                CommonFunc.oConfig.DistanceBwLinesMM = Convert.ToDouble(ConnectionDocCtl1.Distancebwlines.Value)
                CommonFunc.oConfig.ConnectionLengthDispTextMM = Convert.ToDouble(ConnectionDocCtl1.TxtMinLength.Text)
            End If
            ' The "no jumper" checkbox is stored inverted: checked means no jumpers are drawn at
            ' intersections.
            If ConnectionDocCtl1.ChkNoJumper.Checked = True Then
                CommonFunc.oConfig.JumperOnIntersection = False
            Else
                CommonFunc.oConfig.JumperOnIntersection = True
            End If
            CommonFunc.oConfig.CircuitType = ConnectionDocCtl1.chkCircuitType.Checked
            CommonFunc.oConfig.GridSquare = ConnectionDocCtl1.chkGridSquare.Checked
            CommonFunc.oConfig.AutoInsert = ConnectionDocCtl1.chkAutoInsert.Checked
            CommonFunc.oConfig.DisplayTextBothSide = ConnectionDocCtl1.chkDoubleSideText.Checked
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Builds the external port symbol list and the default port shape name, then stores both in
    ''' oConfig.
    ''' </summary>
    Private Sub SavePortsettings()
        Try
            ' Shapes are appended in a fixed order (Circle, Oval, Rectangle, Square, DoubleLine,
            ' Custom) and joined by ";". With Oval and Square checked the result is "Oval;Square";
            ' with none checked it stays empty.
            Dim str As String = String.Empty
            'Shape of Exteral port
            If ExtrnalPortCtl1.chkCircle.Checked Then
                str = "Circle"
            End If

            If ExtrnalPortCtl1.chkOval.Checked Then
                If Not str = String.Empty Then
                    str += ";" + "Oval"
                Else
                    str = "Oval"
                End If
            End If

            If ExtrnalPortCtl1.ChkRectangle.Checked Then
                If Not str = String.Empty Then
                    str += ";" + "Rectangle"
                Else
                    str = "Rectangle"
                End If
            End If

            If ExtrnalPortCtl1.ChkSquare.Checked Then
                If Not str = String.Empty Then
                    str += ";" + "Square"
                Else
                    str = "Square"
                End If
            End If

            If ExtrnalPortCtl1.ChkDline.Checked Then
                If Not str = String.Empty Then
                    str += ";" + "DoubleLine"
                Else
                    str = "DoubleLine"
                End If
            End If

            If ExtrnalPortCtl1.ChkCustom.Checked Then
                If Not str = String.Empty Then
                    str += ";" + "Custom"
                Else
                    str = "Custom"
                End If
            End If
            CommonFunc.oConfig.PortSymbol = str

            'Get Port Shape
            Dim strPortShape As String
            ' The heading button's Tag holds the chosen shape. A Tag with no ".gif" in it is
            ' stored as it is.
            strPortShape = ExtrnalPortCtl1.ExternalPortUserControl.BtnHeading.Tag

            ' For an image file reference, GetFileNameWithoutExtension drops the folder and the
            ' extension, so a Tag such as "Shapes\Hex.gif" is stored as "Hex". A Tag of Nothing
            ' throws here, and the exception skips the assignment below.
            If ExtrnalPortCtl1.ExternalPortUserControl.BtnHeading.Tag.ToString.Contains(".gif") Then
                strPortShape = System.IO.Path.GetFileNameWithoutExtension(strPortShape)
            End If
            CommonFunc.oConfig.DefaultPortShapeName = strPortShape
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the display-format settings from the three property grids, in the order Component,
    ''' ExternalPort, Connection, and then asks the display page to write them out.
    ''' </summary>
    Private Sub SaveDisplaySettings()
        Try
            'Write Display format settings
            CommonFunc.dispSettings = New DisplaySettings
            Dim oSetting As Properties = New Properties

            If PropertyDisplayCtl1.CompDataGridView IsNot Nothing Then
                ' RowCount - 1 is the last index; an empty grid gives 0 To -1, so the loop body
                ' never runs.
                Dim iCount As Integer = PropertyDisplayCtl1.CompDataGridView.RowCount - 1
                For icount1 As Integer = 0 To iCount
                    Dim oProp As New oProperty
                    oProp.DisplayName = PropertyDisplayCtl1.CompDataGridView.Rows(icount1).Cells(0).Value
                    oProp.InternalName = PropertyDisplayCtl1.CompDataGridView.Rows(icount1).Cells(0).Tag
                    ' The check column may hold either 1 or True, and both count as checked; any
                    ' other value, including an empty cell, counts as unchecked.
                    If (PropertyDisplayCtl1.CompDataGridView.Rows(icount1).Cells(1).Value = 1) _
                        Or (PropertyDisplayCtl1.CompDataGridView.Rows(icount1).Cells(1).Value = True) Then
                        oProp.CheckStatus = True
                    Else
                        oProp.CheckStatus = False
                    End If
                    oSetting.AddProperty(oProp)
                    ' Name is only assigned inside the loop, so when a grid has no rows its group
                    ' is added without a name.
                    oSetting.Name = "Component"
                Next
            End If
            ' The component group is added even when the grid is Nothing; in that case it holds no
            ' properties.
            CommonFunc.dispSettings.AddSettings(oSetting)

            oSetting = New Properties
            If PropertyDisplayCtl1.PortDataGridView IsNot Nothing Then
                Dim iCount As Integer = PropertyDisplayCtl1.PortDataGridView.RowCount - 1
                For icount1 As Integer = 0 To iCount
                    Dim oProp As New oProperty
                    oProp.DisplayName = PropertyDisplayCtl1.PortDataGridView.Rows(icount1).Cells(0).Value
                    oProp.InternalName = PropertyDisplayCtl1.PortDataGridView.Rows(icount1).Cells(0).Tag
                    If (PropertyDisplayCtl1.PortDataGridView.Rows(icount1).Cells(1).Value = 1) _
                        Or (PropertyDisplayCtl1.PortDataGridView.Rows(icount1).Cells(1).Value = True) Then
                        oProp.CheckStatus = True
                    Else
                        oProp.CheckStatus = False
                    End If
                    oSetting.AddProperty(oProp)
                    oSetting.Name = "ExternalPort"
                Next
            End If
            ' The external port group is added in the same way, whether or not its grid exists.
            CommonFunc.dispSettings.AddSettings(oSetting)

            oSetting = New Properties
            If PropertyDisplayCtl1.ConnDataGridView IsNot Nothing Then
                Dim iCount As Integer = PropertyDisplayCtl1.ConnDataGridView.RowCount - 1
                For icount1 As Integer = 0 To iCount
                    Dim oProp As New oProperty
                    oProp.DisplayName = PropertyDisplayCtl1.ConnDataGridView.Rows(icount1).Cells(0).Value
                    oProp.InternalName = PropertyDisplayCtl1.ConnDataGridView.Rows(icount1).Cells(0).Tag
                    If (PropertyDisplayCtl1.ConnDataGridView.Rows(icount1).Cells(1).Value = 1) _
                        Or (PropertyDisplayCtl1.ConnDataGridView.Rows(icount1).Cells(1).Value = True) Then
                        oProp.CheckStatus = True
                    Else
                        oProp.CheckStatus = False
                    End If
                    oSetting.AddProperty(oProp)
                    oSetting.Name = "Connection"
                Next

            End If
            ' The connection group is added last, and the display page then persists the whole
            ' rebuilt dispSettings.
            CommonFunc.dispSettings.AddSettings(oSetting)
            ' Writing happens only after all three groups have been added; an exception earlier in
            ' the method skips it.
            PropertyDisplayCtl1.WriteDisplaySetttings()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Turns each search grid row into a criterion, adds each property's metadata from the
    ''' ModelProps table, and hands the set to the search page to write.
    ''' </summary>
    Private Sub SaveSearchCriteriaSettings()
        Try
            'Write Search Criteria
            Dim _searchCriteria As New SearchCriteria()
            If SearchCriteriaCtl1.SearchCriteriaDataGridColumnView.Rows.Count > 0 Then
                For Each Dr As DataGridViewRow In SearchCriteriaCtl1.SearchCriteriaDataGridColumnView.Rows
                    Dim _SearchValue As New oPropertyy()
                    _SearchValue.DisplayName = Dr.Cells("Col_PropertyName").Value
                    _SearchValue.InternalName = Dr.Cells("Col_PropertyName").Tag
                    _SearchValue.Condition = Dr.Cells("oOpertor_Combobox").Value
                    _SearchValue.Range = Dr.Cells("oRange").Value

                    Dim InternalDT As DataRow()
                    ' Single quotes in the internal name are doubled for the DataTable filter
                    ' syntax, so "O'Ring" becomes 'O''Ring', and a Nothing name is treated as
                    ' empty.
                    InternalDT = SearchCriteriaCtl1.ModelProps.Select("InternalName ='" + If(_SearchValue.InternalName, "").Replace("'", "''") + "'")
                    ' Only the first matching row is used. When no row matches, that grid row is
                    ' not added to the search criteria.
                    If InternalDT.Length > 0 Then
                        _SearchValue.UseMaster = InternalDT(0)("UseMasterList")
                        _SearchValue.TableName = InternalDT(0)("TableName")
                        _SearchValue.DataType = InternalDT(0)("PropertyDataType")
                        _searchCriteria.AddProperty(_SearchValue)
                    End If
                Next
            End If
            ' With neither radio button checked, SearchUsing keeps whatever value SearchCriteria
            ' starts with.
            If SearchCriteriaCtl1.RadModelCode.Checked Then
                _searchCriteria.SearchUsing = "MODELCODE"
            ElseIf SearchCriteriaCtl1.RadPartNo.Checked Then
                _searchCriteria.SearchUsing = "PARTNUMBER"
            End If
            'Save Search criteria
            SearchCriteriaCtl1.WriteSearchCriteriaSetttings(_searchCriteria)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds both navigation trees from scratch. Clearing first means a repeated call does not
    ''' duplicate nodes.
    ''' </summary>
    Private Sub PopulateTreeView()

        TreeDocSettings.Nodes.Clear()
        TreeAppSetting.Nodes.Clear()

        ' Each node key doubles as its Tag so AfterSelect can pass it to DisplaySelectedControl;
        ' the visible text comes from the localized resources.
        TreeDocSettings.Nodes.Add("Application", CommonFunc.resManager.GetString("Application"))
        TreeDocSettings.Nodes.Add("Units", CommonFunc.resManager.GetString("Units"))
        TreeDocSettings.Nodes.Add("Connections", CommonFunc.resManager.GetString("Connection"))
        TreeDocSettings.Nodes.Add("ItemId", CommonFunc.resManager.GetString("ItemID"))
        TreeDocSettings.Nodes.Add("Balloon", CommonFunc.resManager.GetString("BalloonType"))
        TreeDocSettings.Nodes.Add("Misc", CommonFunc.resManager.GetString("Miscellaneous"))
        TreeDocSettings.Nodes("Application").Tag = "Application"
        TreeDocSettings.Nodes("ItemId").Tag = "ItemId"
        TreeDocSettings.Nodes("Units").Tag = "Units"
        TreeDocSettings.Nodes("Balloon").Tag = "Balloon"
        TreeDocSettings.Nodes("Misc").Tag = "Misc"
        TreeDocSettings.Nodes("Connections").Tag = "Connections"

        ' Application page keys; a node whose Tag matches no control in the application set hides
        ' every application page when selected.
        TreeAppSetting.Nodes.Add("LibraryPath", CommonFunc.resManager.GetString("LibraryPath"))
        TreeAppSetting.Nodes.Add("SearchCriteria", CommonFunc.resManager.GetString("SearchCriteria"))
        TreeAppSetting.Nodes.Add("PropertyDisplay", CommonFunc.resManager.GetString("DisplayFormat"))
        TreeAppSetting.Nodes.Add("Connections", CommonFunc.resManager.GetString("ConnectionPropertiesInSettings"))
        TreeAppSetting.Nodes.Add("ExternalPort", CommonFunc.resManager.GetString("ExternalPort"))
        TreeAppSetting.Nodes.Add("GaugePort", CommonFunc.resManager.GetString("GaugePort"))
        TreeAppSetting.Nodes.Add("ListsANDCharts", CommonFunc.resManager.GetString("ListsANDCharts"))
        TreeAppSetting.Nodes.Add("UpdateFromExcel", CommonFunc.resManager.GetString("UpdateFromExcel"))
        TreeAppSetting.Nodes.Add("DrawingTemplate", CommonFunc.resManager.GetString("DrawingTemplate"))
        TreeAppSetting.Nodes.Add("Misc", CommonFunc.resManager.GetString("Miscellaneous"))
        TreeAppSetting.Nodes.Add("MdtoolsLibrary", CommonFunc.resManager.GetString("MdtoolsLibrary"))
        TreeAppSetting.Nodes.Add("InternetSettings", CommonFunc.resManager.GetString("InternetSettings"))
        TreeAppSetting.Nodes("Connections").Tag = "Connections"
        TreeAppSetting.Nodes("ExternalPort").Tag = "ExternalPort"
        TreeAppSetting.Nodes("LibraryPath").Tag = "LibraryPath"
        TreeAppSetting.Nodes("Misc").Tag = "Misc"
        TreeAppSetting.Nodes("InternetSettings").Tag = "InternetSettings"
        TreeAppSetting.Nodes("UpdateFromExcel").Tag = "UpdateFromExcel"
        TreeAppSetting.Nodes("GaugePort").Tag = "GaugePort"
        TreeAppSetting.Nodes("ListsANDCharts").Tag = "ListsANDCharts"
        TreeAppSetting.Nodes("PropertyDisplay").Tag = "PropertyDisplay"
        TreeAppSetting.Nodes("DrawingTemplate").Tag = "DrawingTemplate"
        TreeAppSetting.Nodes("SearchCriteria").Tag = "SearchCriteria"
        TreeAppSetting.Nodes("MdtoolsLibrary").Tag = "MdtoolsLibrary"
        ' The base row height of 16 is scaled by the form's DPI so that the rows keep their size
        ' on high-DPI screens.
        TreeDocSettings.ItemHeight = CommonFunc.ChangeDimValueAccordingToDPI(16, Me)
        TreeAppSetting.ItemHeight = CommonFunc.ChangeDimValueAccordingToDPI(16, Me)

    End Sub

    ''' <summary>
    ''' Every node has a Tag from PopulateTreeView, which is required by the Equals call below.
    ''' </summary>
    Private Sub TreeAppSetting_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeAppSetting.AfterSelect

        ' Leaving for any page other than Internet Settings requires valid proxy data; the
        ' Internet Settings page itself is always reachable so the user can correct it.
        If Not e.Node.Tag.Equals("InternetSettings") Then
            If ValidateProxyData() Then
                DisplaySelectedControl(e.Node.Tag, "Application")
            Else
                ' Reselecting the Internet Settings node raises AfterSelect again; that second
                ' pass takes the Else branch and shows the proxy page.
                TreeAppSetting.SelectedNode = TreeAppSetting.Nodes("InternetSettings")
                Exit Sub
            End If
        Else
            DisplaySelectedControl(e.Node.Tag, "Application")
        End If

    End Sub
    ''' <summary>
    ''' Document pages have no validation gate; a selection shows its page straight away.
    ''' </summary>
    Private Sub TreeDocSettings_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeDocSettings.AfterSelect
        DisplaySelectedControl(e.Node.Tag, "Document")

    End Sub


    ''' <summary>
    ''' Only checked when the proxy option is chosen. The host is tested before the port, and text
    ''' of only spaces counts as empty. On failure a message is shown and focus moves to the box at
    ''' fault.
    ''' </summary>
    Private Function ValidateProxyData() As Boolean

        If InternetSettingCtl1.RadProxy.Checked Then
            If InternetSettingCtl1.TxtHost.Text.Trim() = "" Then
                MsgBox(CommonFunc.resManager.GetString("EnterHost"), vbOKOnly, CommonFunc.msgCaption)
                InternetSettingCtl1.TxtHost.Focus()
                Return False
            ElseIf InternetSettingCtl1.TxtPort.Text.Trim() = "" Then
                MsgBox(CommonFunc.resManager.GetString("EnterHost"), vbOKOnly, CommonFunc.msgCaption)
                InternetSettingCtl1.TxtPort.Focus()
                Return False
            End If
        End If
        Return True
    End Function

    'Added method to disaply only one control based on node selection
    Private Sub DisplaySelectedControl(ByVal SelectedNode As String, ByVal Settings As String)

        ' "Document" picks the document page set; any other value, such as "Application", picks
        ' the application set.
        Dim allCtrls As Control()
        If Settings.Equals("Document") Then
            allCtrls = New Control() {ApplicationCtl1, ItemIDCtl1, _
                                         BallloonCtl1, _
                                                UnitsCtl1, ConnectionDocCtl1, _
                                                MiscDocClt1}
        Else
            allCtrls = New Control() {ConnectionAppCtl1, ExtrnalPortCtl1, _
                                                DataPathCtl1, _
                                                MiscAppCtl1, InternetSettingCtl1, _
                                                ErpSettingsCtl1, GaugePortCtl1, ListsCtl1, PropertyDisplayCtl1, DrawingTemplateCtl1, SearchCriteriaCtl1, MdToolsLibraryCtl1}
        End If

        ' Exactly the pages whose Tag equals the node key, ignoring case and surrounding spaces,
        ' are shown. All others are hidden, so with no match every page in the set is hidden.
        For Each activeControl As Control In allCtrls
            If activeControl.Tag.ToString().Trim().ToUpperInvariant() = SelectedNode.Trim().ToUpperInvariant() Then
                activeControl.Visible = True
                ' Fill docking and the white background are applied only when a page is shown, so
                ' a page that has never been shown keeps its designer layout.
                activeControl.Dock = DockStyle.Fill
                activeControl.BackColor = Color.White
            Else
                activeControl.Visible = False
            End If
        Next
    End Sub

    Private Sub TabHyDrawOption_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabHyDrawOption.SelectedIndexChanged
        ' Moving to the second tab is blocked while proxy data is invalid. Setting SelectedIndex
        ' back to 0 raises this event again, but index 0 skips the check, so it does not loop.
        If TabHyDrawOption.SelectedIndex = 1 Then
            If Not ValidateProxyData() Then
                TabHyDrawOption.SelectedIndex = 0
                TreeAppSetting.SelectedNode = TreeAppSetting.Nodes("InternetSettings")
                Exit Sub
            End If
        End If

    End Sub


    ''' <summary>
    ''' Runs every validator in a fixed order and stops at the first one that fails, leaving the
    ''' dialog open so the user can correct the input.
    ''' </summary>
    Private Sub BtnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOK.Click
        If Not ValidateMiscData() Then
            Exit Sub
        End If
        If Not ValidateConnData() Then
            Exit Sub
        End If

        If Not ValidateData() Then
            Exit Sub
        End If
        ' The database connection is only tested when MS SQL is chosen as the data source.
        If DataPathCtl1.rdbbtnMSSQL.Checked = True Then
            If Not Checkconnection() Then
                Exit Sub
            End If
        End If

        If Not ValidateListsData() Then
            Exit Sub
        End If

        If Not validateConnSettinsData() Then
            Exit Sub
        End If

        If Not ValidateERPSettings() Then
            Exit Sub
        End If

        If Not ValidateItemIDTabSettings() Then
            Exit Sub
        End If

        If Not ValidateExternalPortSettings() Then
            Exit Sub
        End If

        If Not ValidateMDToolsData() Then
            Exit Sub
        End If

        'Validate MDTool Library details
        If MdToolsLibraryCtl1.rdbbtnMSSQL.Checked = True Then
            If Not Checkconnectionformdtools() Then
                Exit Sub
            End If
        End If

        If Not ValidateDrawingTemplate() Then
            Exit Sub
        End If

        ' An exception from SaveSettings is shown, and the dialog stays open.
        Try
            SaveSettings()
        Catch ex As Exception
            MsgBox(ex.Message, vbOKOnly, CommonFunc.msgCaption)
            Exit Sub
        End Try
        ' DialogResult is set before Close so the caller sees OK.
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

#End Region

End Class
