Public Class DrawingTemplateCtl

#Region " Windows Form Designer generated code "

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call
	End Sub
#End Region
	Private bool As Boolean

	''' <summary>
	''' Fills the three inputs from CommonFunc.oConfig and falls back to fixed names and a per-user
	''' template folder when a setting is missing. Setting TxtPath.Text raises TxtPath_TextChanged,
	''' which builds the size grid and restores the saved file choices, so this call loads the whole
	''' page.
	''' </summary>
	Public Sub LoadTitleBlock()

		If CommonFunc.oConfig.TitleBlockName IsNot Nothing Then
			TxtTitleName.Text = CommonFunc.oConfig.TitleBlockName
		Else
			TxtTitleName.Text = "HyDraw Title Block"
		End If

		If CommonFunc.oConfig.TitleBoderName IsNot Nothing Then
			TxtBoderName.Text = CommonFunc.oConfig.TitleBoderName
		Else
			TxtBoderName.Text = "HyDraw Border"
		End If


		' The default folder tail is \ComName\ProductName\OEMVersion\enu\Template, and it is
		' appended to the local application data folder below.
		Dim strTitleBlockPath As String = "\" + CommonFunc.oUtility.ComName + "\" + CommonFunc.oUtility.ProductName + "\" + CommonFunc.oUtility.OEMVersion + "\enu\Template"
		Dim oLocalMng As System.Globalization.CultureInfo = CommonFunc.resManager.GetCurrentCulture()
		' Under Italian culture the language segment becomes ita instead of enu.
		If oLocalMng.Name = "it-IT" Then strTitleBlockPath = strTitleBlockPath.Replace("enu", "ita")
		oLocalMng = Nothing

		If CommonFunc.oConfig.TitleBlockPath Is Nothing Then
			Dim strdef As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData) + strTitleBlockPath
			TxtPath.Text = strdef
		Else
			' A stored path of only spaces counts as unset and gets the same default as Nothing.
			If CommonFunc.oConfig.TitleBlockPath.Trim() = "" Then
				Dim strdef As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData) + strTitleBlockPath
				TxtPath.Text = strdef
			Else
				TxtPath.Text = CommonFunc.oConfig.TitleBlockPath
			End If
		End If
	End Sub

	Public Function GetSttringFromDatagrid() As String
		Dim str As String = String.Empty
		Dim itm As Integer
		Dim k As Integer = DGVTitleSize.Rows.Count - 1
		For itm = 0 To k
			If DGVTitleSize.Rows(itm).Cells(1).Value Is Nothing Then Continue For
			If DGVTitleSize.Rows(itm).Cells(1).Value.ToString Is String.Empty Then Continue For
			If str.Trim = "" Then
				str = DGVTitleSize.Rows(itm).Cells(0).Value.ToString
				str &= "@" & DGVTitleSize.Rows(itm).Cells(1).Value.ToString
			Else
				str &= ";" & DGVTitleSize.Rows(itm).Cells(0).Value.ToString
				str &= "@" & DGVTitleSize.Rows(itm).Cells(1).Value.ToString
			End If
		Next
		Return str
	End Function

	Private Sub TitleBlockBrowse_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TitleBlockBrowse.Click

		FolderBrowserDialog1.Description = CommonFunc.resManager.GetString("SelectTitleBlockFolderPath")
		If TxtPath.Text <> String.Empty Then FolderBrowserDialog1.SelectedPath = TxtPath.Text
		FolderBrowserDialog1.ShowNewFolderButton = False

		If FolderBrowserDialog1.ShowDialog(Me) = Windows.Forms.DialogResult.Cancel Then Return

		' Clearing the text first makes TextChanged fire even when the same folder is picked
		' again, so the grid is rebuilt and the saved choices are reapplied.
		TxtPath.Text = String.Empty
		TxtPath.Text = FolderBrowserDialog1.SelectedPath

	End Sub
	Private Sub PopulateDataGrid()

		' Rows are created only on the first call; later calls relabel and reuse them.
		If DGVTitleSize.Rows.Count = 0 Then
			DGVTitleSize.Rows.Add()
			DGVTitleSize.Rows.Add()
			DGVTitleSize.Rows.Add()
			DGVTitleSize.Rows.Add()
			DGVTitleSize.Rows.Add()
		End If

		If CommonFunc.oConfig.DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.kMetric Then
			DGVTitleSize.Rows(0).Cells(0).Value = "A0"
			DGVTitleSize.Rows(1).Cells(0).Value = "A1"
			DGVTitleSize.Rows(2).Cells(0).Value = "A2"
			DGVTitleSize.Rows(3).Cells(0).Value = "A3"
			DGVTitleSize.Rows(4).Cells(0).Value = "A4"
		Else
			DGVTitleSize.Rows(0).Cells(0).Value = "A"
			DGVTitleSize.Rows(1).Cells(0).Value = "B"
			DGVTitleSize.Rows(2).Cells(0).Value = "C"
			DGVTitleSize.Rows(3).Cells(0).Value = "D"
			DGVTitleSize.Rows(4).Cells(0).Value = "E"
		End If


		' If the folder does not exist, the size labels are still set, but the file list and the
		' current choices stay as they were.
		If IO.Directory.Exists(TxtPath.Text.Trim) = False Then Exit Sub

		If TxtPath.Text.Trim = String.Empty Then
			Exit Sub
		End If

		' The items are rebuilt from scratch, so only .dwt files in the current folder can be
		' chosen.
		ColumnFileName.Items.Clear()
		Dim dtinfo As New IO.DirectoryInfo(TxtPath.Text)
		If (dtinfo IsNot Nothing) Then
			Dim dinfo() As IO.FileInfo = dtinfo.GetFiles("*.dwt")
			If dinfo.Length > 0 Then
				bool = True
				For k As Integer = 0 To dinfo.Length - 1
					ColumnFileName.Items.Add(dinfo(k).Name)
				Next
			End If
		Else
			Exit Sub
		End If

		' Both branches clear the same five cells; GetValueFromString puts the saved choices back
		' afterwards.
		If CommonFunc.oConfig.DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.kMetric Then
			DGVTitleSize.Rows(0).Cells(1).Value = ""
			DGVTitleSize.Rows(1).Cells(1).Value = ""
			DGVTitleSize.Rows(2).Cells(1).Value = ""
			DGVTitleSize.Rows(3).Cells(1).Value = ""
			DGVTitleSize.Rows(4).Cells(1).Value = ""
		Else
			DGVTitleSize.Rows(0).Cells(1).Value = ""
			DGVTitleSize.Rows(1).Cells(1).Value = ""
			DGVTitleSize.Rows(2).Cells(1).Value = ""
			DGVTitleSize.Rows(3).Cells(1).Value = ""
			DGVTitleSize.Rows(4).Cells(1).Value = ""
		End If


		' An ascending text sort keeps A0 to A4 and A to E in their listed order.
		DGVTitleSize.Sort(DGVTitleSize.Columns(0), System.ComponentModel.ListSortDirection.Ascending)

	End Sub

    Private Sub TxtPath_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxtPath.TextChanged
        PopulateDataGrid()

        ' The saved mapping for the active unit is applied: inches for English units, millimetres
        ' otherwise.
        If CommonFunc.oConfig.DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.kImperial Then
            GetValueFromString(CommonFunc.oConfig.TitleInchSize)
        Else
            GetValueFromString(CommonFunc.oConfig.TitleMMSize)
        End If
    End Sub

    ''' <summary>
    ''' Parses size@file pairs separated by semicolons and puts each file into the row whose Size
    ''' cell matches. Pairs whose file is not among the folder's .dwt files, and sizes with no
    ''' matching row, are skipped. Nothing is applied when the folder gave no .dwt files.
    ''' </summary>
    Private Sub GetValueFromString(ByVal str As String)
        If str Is Nothing Then Exit Sub
        If str.Length > 0 Then

            Dim stritm() As String = str.Split(";")

            If stritm.Length > 0 Then
                If ColumnFileName.Items.Count <= 0 Then Return
                For itm As Integer = 0 To stritm.Length - 1
                    Dim strval() As String = stritm(itm).Split("@")
                    If Not ColumnFileName.Items.Contains(strval(1)) Then Continue For
                    If DGVTitleSize.Rows.Count > 0 Then
                        For i As Integer = 0 To DGVTitleSize.Rows.Count - 1
                            If DGVTitleSize.Rows(i).Cells(0).Value = strval(0) Then
                                DGVTitleSize.Rows(i).Cells(1).Value = strval(1)
                                Exit For
                            End If
                        Next
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only the current row shows the drop-down button in its File Name cell, and every other row
    ''' shows just the value.
    ''' </summary>
    Private Sub DGVTitleSize_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DGVTitleSize.SelectionChanged
        If DGVTitleSize.RowCount > 0 Then
            Dim row As DataGridViewRow = DGVTitleSize.CurrentRow
            For Each row In DGVTitleSize.Rows
                If row.Index = DGVTitleSize.CurrentRow.Index Then
                    Dim comboBoxCell As DataGridViewComboBoxCell = row.Cells(1)
                    comboBoxCell.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
                Else
                    Dim comboBoxCell As DataGridViewComboBoxCell = row.Cells(1)
                    comboBoxCell.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
                End If
            Next
        End If
    End Sub

End Class
