Imports System.IO
Imports System.Xml.Serialization
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Colors
Imports HyDrawCAD2024_Utility
Imports HyDrawControls

Partial Friend Class FSettings
	Inherits System.Windows.Forms.Form

Public Sub SaveMiscellaneousSettings()
		oConfig.EnvelopeLineColor = ColorTranslator.ToOle(MiscClt1.ButtEnvelopeColor.BackColor)
		oConfig.EnvelopeLineType = MiscClt1.ComEnvelopeLineType.Text
		oConfig.EnvelopeLineLayer = MiscClt1.ComEnvelopeLayer.Text
		' Blank or non-numeric scale text, such as "abc", falls back to a scale of 1 instead of
		' failing the conversion.
		If IsNumeric(MiscClt1.TxtEnvelopeLineTypeScale.Text.Trim) = True Then
			oConfig.EnvelopeLineTypeScale = CDbl(MiscClt1.TxtEnvelopeLineTypeScale.Text.Trim)
		Else
			oConfig.EnvelopeLineTypeScale = 1
		End If
		' Needs a selected item, because a SelectedIndex of -1 lies outside the array.
		oConfig.EnvelopeLineWeight = CDbl(LineWeightMetric(MiscClt1.ComboEnvLweight.SelectedIndex))
		oConfig.PropertyManagerLoadAtStartup = MiscClt1.ChkPropertyLoadbehavior.Checked
		oConfig.ExplorerLoadAtStartup = MiscClt1.ChkExplorerLoadbehavior.Checked
		' The stored flag is the inverse of the checkbox, while the call to SetSymbolColor below
		' passes the checkbox state as it is.
		oConfig.ChangeSymbolColor = Not MiscClt1.chkChangeSymbolColor.Checked
		oConfig.UseCommandLine = MiscClt1.ChkCommandLine.Checked
		' Only the size fields for the chosen unit are written; the other unit's stored sizes keep
		' their previous values.
		If RadImperial.Checked Then
			oConfig.ItemNoTextSizeIN = Convert.ToDouble(MiscClt1.NumericItemID.Text)
			oConfig.DisplayTextSizeIN = Convert.ToDouble(MiscClt1.NumericDisplayProp.Text)
			oConfig.ListTextSizeIN = Convert.ToDouble(MiscClt1.NumericList.Text)
			oConfig.SolenoidTextSizeIN = Convert.ToDouble(MiscClt1.NumericSolTextProp.Text)
		Else
			oConfig.ItemNoTextSizeMM = Convert.ToDouble(MiscClt1.NumericItemID.Text)
			oConfig.DisplayTextSizeMM = Convert.ToDouble(MiscClt1.NumericDisplayProp.Text)
			oConfig.ListTextSizeMM = Convert.ToDouble(MiscClt1.NumericList.Text)
			oConfig.SolenoidTextSizeMM = Convert.ToDouble(MiscClt1.NumericSolTextProp.Text)
		End If

		' Both layers are always updated, so afterwards exactly one of ISO_TEX_DES_EU and
		' ISO_TEX_DES_US is on; a missing layer is created with the matching on/off state.
		If MiscClt1.RadUs.Checked = True Then
			oConfig.SolinoidNamingStyle = Settings.EnumSolenoidNamingStyle.US
			ChangeSolinoidLayer("ISO_TEX_DES_EU", False)
			ChangeSolinoidLayer("ISO_TEX_DES_US", True)


		Else
			oConfig.SolinoidNamingStyle = Settings.EnumSolenoidNamingStyle.EU
			ChangeSolinoidLayer("ISO_TEX_DES_EU", True)
			ChangeSolinoidLayer("ISO_TEX_DES_US", False)
		End If
		If MiscClt1.chkChangeSymbolColor.Checked = False Then
			SetSymbolColor(False)
		Else
			SetSymbolColor(True)
		End If


	End Sub
  ''' <summary>
  ''' Restores each layer's colour from the colour index kept in that layer's XData; layers with no
  ''' stored value keep their current colour.
  ''' </summary>
  Private Sub ChangeSymbolTOColor()
    Dim oTransaction As Transaction
    oTransaction = acDoc.Database.TransactionManager.StartTransaction
    Dim oLayerConfig As LayerTable
    Dim oLayerTableRecord As LayerTableRecord
    Dim Layerlcolor As String
    Dim iColorIndex As Short

    Try
            oLayerConfig = CType(oTransaction.GetObject(acDoc.Database.LayerTableId, OpenMode.ForRead), LayerTable)
            Layerlcolor = String.Empty

            Dim oLayerSettings As New HyDrawCAD2024_Utility.LayerSettings

            For Each oObjectId As ObjectId In oLayerConfig
                ' Opened for write so the colour can be set, then downgraded at the end of each
                ' pass so the record is not held open for write while the loop continues.
                oLayerTableRecord = CType(oTransaction.GetObject(oObjectId, OpenMode.ForWrite), LayerTableRecord)

                Layerlcolor = oLayerSettings.ReadLayerColorFromLayerXData(acDoc, oTransaction, oLayerTableRecord.Name)
                If Layerlcolor <> "" Then
                    ' A stored value that is not a valid Int16 throws, and the catch then aborts
                    ' the transaction, so no layer colour from this run is kept.
                    iColorIndex = System.Convert.ToInt16(Layerlcolor)
                    oLayerTableRecord.Color = Color.FromColorIndex(ColorMethod.None, iColorIndex)
                End If

                oLayerTableRecord.DowngradeOpen()
            Next

            oLayerSettings = Nothing

            oTransaction.Commit()

        Catch ex As Exception
            oTransaction.Abort()
        Finally
            oTransaction.Dispose()
        End Try
  End Sub

Private Function ReplaceSpecialCharactersInXmlString(ByVal s As String) As String
	' this funcion is used to save a XML string using toolpallete
	' As toolpallete won't save a string with special characters
	' This convert will cover the basic ones
	s = s.Replace("&", "&amp;")
	' The ampersand has already been escaped above, so the entities added from here on are not
	' escaped twice; if that step ran last, "<" would end up as "&amp;lt;".
	s = s.Replace("<", "&lt;")
	s = s.Replace(">", "&gt;")
	s = s.Replace("""", "&quot;")
	s = s.Replace("'", "&apos;")
	Return s
End Function

	''' <summary>
	''' True sends the document to the colour symbol style and False to the non-colour style, both
	''' through LayerSettings.
	''' </summary>
	Private Sub SetSymbolColor(ByVal IsColor As Boolean)
		Dim oLayerSettings As New HyDrawCAD2024_Utility.LayerSettings
		If IsColor = True Then
			oLayerSettings.ChangeSymbolTOColor(acDoc)

		Else
			oLayerSettings.ChangeSymbolToNonColor(acDoc)
		End If
	End Sub

	Private Sub ChangeSymbolToNonColor()
		'generating xdata for layer
		Dim oLayerUtility As New LayerSettings()
		' Layer XData is generated before any layer colour is changed in the transaction below.
		oLayerUtility.GenerateLayerXData(acDoc)

		Dim oConnectionConfig As New ConnectionConfig()


		Dim oConnectionLines As New ConnectionConfig.Connections()

		' Collects the names of layers that keep their colour: PORT_SYM plus every connection type
		' layer, joined with commas, e.g. "PORT_SYM,LIN_A,LIN_B".
		Dim strPositive As String = "PORT_SYM"


		oConnectionLines = oConnectionConfig.ConnectionLines

		If oConnectionLines IsNot Nothing Then
			For Each oType As ConnectionConfig.ConnectionType In oConnectionLines.ConnectionTypes
				strPositive = strPositive + "," + oType.Layer
			Next
		End If

		Dim oTransaction As Transaction
		oTransaction = acDoc.Database.TransactionManager.StartTransaction

		Dim oLayerConfig As LayerTable
		Dim oLayerTableRecord As LayerTableRecord
		Try

			oLayerConfig = CType(oTransaction.GetObject(acDoc.Database.LayerTableId, OpenMode.ForRead), LayerTable)

			For Each oObjectId As ObjectId In oLayerConfig
				oLayerTableRecord = CType(oTransaction.GetObject(oObjectId, OpenMode.ForRead), LayerTableRecord)

				' The joined list is split back into whole names, so only a layer whose name
				' matches a listed name exactly is left alone; every other layer is set to
				' colour index 7.
				If Array.IndexOf(strPositive.Split(","c), oLayerTableRecord.Name) < 0 Then

					oLayerTableRecord.UpgradeOpen()
					oLayerTableRecord.Color = Color.FromColorIndex(ColorMethod.None, 7)
				End If
			Next

			oTransaction.Commit()


		Catch ex As Exception

			oTransaction.Abort()

		Finally
			oTransaction.Dispose()
		End Try

	End Sub

	''' <summary>
	''' Each Save method either writes its own file or fills oConfig, so CUtility.SaveData must run
	''' last to persist everything the earlier steps put into oConfig.
	''' </summary>
	Private Sub SaveSettings()

		ListsCtl1.SaveListsSettings()
		SaveMiscellaneousSettings()
		SaveUnits()
		SaveItemIDTabSettings()
		SaveConnectionLineData()
		SavePortsettings()
		SaveDataPath()
		SaveConnectionSettings()
		SaveERPSettings()
		SaveGaugePortSettings()
		SaveDisplaySettings()
		SaveTitleBlock()
		SaveBalloonTabSettings()
		SaveSearchCriteriaSettings()
		SaveMDToolPath()
		CUtility.SaveData(oConfig, acDoc)

	End Sub
  ''' <summary>
  ''' Rebuilds the search criteria from the grid rows and the search radio buttons, then writes them
  ''' to the search criteria settings file.
  ''' </summary>
  Private Sub SaveSearchCriteriaSettings()
    Dim oSearchCriteriaProp As New SearchCriteria()

    If SearchCriteriaDataGridColumnView.Rows.Count > 0 Then

      For Each oDataGridViewRow As DataGridViewRow In SearchCriteriaDataGridColumnView.Rows



					Dim oPropertyy As New oPropertyy

					oPropertyy.DisplayName = oDataGridViewRow.Cells("Col_PropertyName").Value

					oPropertyy.InternalName = oDataGridViewRow.Cells("Col_PropertyName").Tag
					oPropertyy.Condition = oDataGridViewRow.Cells("oOpertor_Combobox").Value
					oPropertyy.Range = oDataGridViewRow.Cells("oRange").Value

					' Single quotes are doubled for DataTable.Select filter syntax, so an internal
					' name O'Ring becomes the filter InternalName ='O''Ring'.
					Dim oPropDataRows As System.Data.DataRow() = ModelProps.Select("InternalName ='" & Replace(oPropertyy.InternalName, "'", "''") & "'")

					' Each grid property must have a matching row in ModelProps; an empty result
					' makes index 0 throw.
					oPropertyy.UseMaster = oPropDataRows(0).Item("UseMasterList")
					oPropertyy.TableName = oPropDataRows(0).Item("TableName")
					oPropertyy.DataType = oPropDataRows(0).Item("PropertyDataType")

					oSearchCriteriaProp.AddProperty(oPropertyy)


			Next

		End If
		' If neither radio button is checked, SearchUsing keeps the value SearchCriteria starts
		' with.
		If RadModelCode.Checked = True Then

			oSearchCriteriaProp.SearchUsing = "MODELCODE"
		ElseIf RadPartNo.Checked = True Then
			oSearchCriteriaProp.SearchUsing = "PARTNUMBER"
		End If


	    WriteSearchCriteriaSetttings(oSearchCriteriaProp)
  End Sub
	Private Sub WriteSearchCriteriaSetttings(ByVal oSearchCriteriaProp As SearchCriteria)

		'Create an XmlSerializer
		Dim Xml_Serial As New XmlSerializer(GetType(SearchCriteria))

		' StreamWriter on a path replaces any existing file, so each save rewrites the whole
		' search criteria file.
		Dim Stream_Writer As New StreamWriter(oUtility.SearchCriteriaSettingsFile)
		Xml_Serial.Serialize(Stream_Writer, oSearchCriteriaProp)
		Stream_Writer.Close()
	End Sub

	Private Sub SaveTitleBlock()

		' A blank title block or border name leaves the stored name unchanged, while the path is
		' always overwritten, even with an empty string.
		If TxtTitleName.Text.Trim() <> "" Then
			oConfig.TitleBlockName = TxtTitleName.Text
		End If
		If TxtBoderName.Text.Trim() <> "" Then
			oConfig.TitleBoderName = TxtBoderName.Text
		End If

		oConfig.TitleBlockPath = TxtPath.Text
		' The size list goes into the inch field or the millimetre field, chosen by the document's
		' drawing unit and not by the radio buttons.
		If oConfig.DrawingUnit = Settings.EnumUnitType.imperial Then
			oConfig.TitleInchSize = GetSttringFromDatagrid()
		Else
			oConfig.TitleMMSize = GetSttringFromDatagrid()
		End If


	End Sub
	Private Function GetSttringFromDatagrid() As String

		Dim str As String = String.Empty
		For i As Integer = 0 To DGVTitleSize.Rows.Count - 1
			If Not DGVTitleSize.Rows(i).Cells(1).Value Is Nothing Then
				If DGVTitleSize.Rows(i).Cells(1).Value.ToString() IsNot String.Empty Then
					If str.Trim = "" Then
						str = DGVTitleSize.Rows(i).Cells(0).Value.ToString()
						str = str & "@" & DGVTitleSize.Rows(i).Cells(1).Value.ToString()
					Else
            str = str & ";" & DGVTitleSize.Rows(i).Cells(0).Value.ToString()
            str = str & "@" & DGVTitleSize.Rows(i).Cells(1).Value.ToString()
          End If
        End If
      End If
    Next
    Return str
  End Function
  ''' <summary>
  ''' Reads the "name@file;name@file" format written by GetSttringFromDatagrid, applying entry j to
  ''' grid row j only when that row's column 0 holds the same name.
  ''' </summary>
  Private Sub GetValueFromString(ByVal str As String)

    If str IsNot Nothing AndAlso str.Length > 0 Then
      Dim arr As String()
      arr = str.Split(New Char() {";"c})
      If arr.Length > 0 Then


        For j As Integer = 0 To arr.Length - 1
          Dim str1 As String
          str1 = arr(j)
          Dim arr1 As String()
          ' Every entry needs an "@" separator, because the next line reads arr1(1).
          arr1 = str1.Split(New Char() {"@"c})

          If Not arr1(1) = "" Then
            If DGVTitleSize.Rows(j).Cells(0).Value = arr1(0) Then

              ' A file name not among the combo column items is replaced by the column's first
              ' item, but only while the public bool field is False; otherwise the cell is left as
              ' it is.
              If ColumnFileName.Items.Contains(arr1(1)) Then
                DGVTitleSize.Rows(j).Cells(1).Value = arr1(1)
              Else
                If bool = False Then
                  DGVTitleSize.Rows(j).Cells(1).Value = ColumnFileName.Items(0)
                End If
              End If


            End If
          End If

        Next

      End If
    End If
  End Sub

  ''' <summary>
  ''' Saves the three display grids in the fixed order Component, ExternalPort and Connection, using
  ''' column 0's value as the display name, its Tag as the internal name and column 1 as the check
  ''' state.
  ''' </summary>
  Private Sub SaveDisplaySettings()

    dispSettings = New DisplaySettings
    Dim propColl As New Properties
    If CompDataGridView IsNot Nothing Then

      For i As Integer = 0 To CompDataGridView.RowCount - 1

        Dim oPropAttr As New oProperty

        oPropAttr.DisplayName = CompDataGridView.Rows(i).Cells(0).Value
        oPropAttr.InternalName = CompDataGridView.Rows(i).Cells(0).Tag

        ' The check cell counts as checked when it holds 1 or True, so both numeric and Boolean
        ' cell values are accepted.
        If CompDataGridView.Rows(i).Cells(1).Value = 1 Or CompDataGridView.Rows(i).Cells(1).Value = True Then
          oPropAttr.CheckStatus = True
        Else
          oPropAttr.CheckStatus = False
        End If

        propColl.AddProperty(oPropAttr)
        ' The group name is set inside the loop, so an empty grid still adds a group, but with no
        ' name.
        propColl.Name = "Component"
      Next

    End If

    dispSettings.AddSettings(propColl)
    ' A new Properties object is needed for each group, because the previous one is already held
    ' by dispSettings.
    propColl = New Properties

    If PortDataGridView IsNot Nothing Then
      For i As Integer = 0 To PortDataGridView.RowCount - 1

        Dim oPropAttr As New oProperty

        oPropAttr.DisplayName = PortDataGridView.Rows(i).Cells(0).Value
        oPropAttr.InternalName = PortDataGridView.Rows(i).Cells(0).Tag

        If PortDataGridView.Rows(i).Cells(1).Value = 1 Or PortDataGridView.Rows(i).Cells(1).Value = True Then
          oPropAttr.CheckStatus = True
        Else
          oPropAttr.CheckStatus = False
        End If
        propColl.AddProperty(oPropAttr)
        propColl.Name = "ExternalPort"
      Next
    End If
    dispSettings.AddSettings(propColl)
    propColl = New Properties

    If ConnDataGridView IsNot Nothing Then
      For i As Integer = 0 To ConnDataGridView.RowCount - 1

        Dim oPropAttr As New oProperty

        oPropAttr.DisplayName = ConnDataGridView.Rows(i).Cells(0).Value
        oPropAttr.InternalName = ConnDataGridView.Rows(i).Cells(0).Tag

        If ConnDataGridView.Rows(i).Cells(1).Value = 1 Or ConnDataGridView.Rows(i).Cells(1).Value = True Then
          oPropAttr.CheckStatus = True
        Else
          oPropAttr.CheckStatus = False
        End If

        propColl.AddProperty(oPropAttr)
        propColl.Name = "Connection"
      Next
    End If

    dispSettings.AddSettings(propColl)

    WriteDisplaySetttings()
  End Sub

  Private Sub WriteDisplaySetttings()

    'Create an XmlSerializer
    Dim Xml_Serial As New XmlSerializer(GetType(DisplaySettings))

    Dim Stream_Writer As New StreamWriter(oUtility.DispSettingsFile)
    Xml_Serial.Serialize(Stream_Writer, dispSettings)
    Stream_Writer.Close()
  End Sub

  Private Sub FSettings_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
		' Releases shared data and clears the form's references so that a closed dialog keeps
		' nothing alive.
		DisposeComponentDataObject()
		DisposeHyDrawGenData()
		myInStance = Nothing

		oConfig = Nothing
		oUtility = Nothing

	End Sub

	Private Sub FSettings_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

		acDoc = Core.Application.DocumentManager.MdiActiveDocument
		' Settings read without a document give the application-level unit type, separate from the
		' document settings read just below.
		Dim oconfigSettings As Settings = CUtility.ReadData(Nothing)
		AppUnitType = oconfigSettings.DrawingUnit
		oconfigSettings = Nothing
		Try
			oConfig = CUtility.ReadData(acDoc)

			' Runs first so the ISO line layers already exist in the layer table when later steps
			' read it.
			LoadISOLayers()

			LoadDataPath()

			LoadERPSettings()
			PopulateLayerAndLineType()

			LoadUnits()

			If oConfig.DrawingUnit = Settings.EnumUnitType.imperial Then
				ConnectionCtl1.ImperialUnit = True
			Else
				ConnectionCtl1.ImperialUnit = False
			End If
			SetLineWeightDropdownlist()
			LoadPortSettings()
			LoadItemIDTabSettings()

			LoadBalloonTabSettings()
			' Reopens the tab recorded in selectedTabIndex.
			TabSettings.SelectedIndex = selectedTabIndex
			LoadConnectionLineData()
			ListsCtl1.LoadListsTab()
			LoadMiscellaneousSettings()

			ReadConnectionSettings()

			LoadGaugePortSettings()
			LoadDisplaySettings()
      LoadTitleBlock()
      LoadMDToolPath()
			LoadSearchCriteriaSettings()

		Catch ex As Exception
			MsgBox(ex.Message, MsgBoxStyle.Critical, msgCaption)
		End Try
		' Set even when a load step throws; the catch has told the user why the remaining loads
		' were skipped.
		IsCompledLoaded = True

	End Sub
  Private Sub LoadSearchCriteriaSettings()

    Try

      Dim oSearchCriteriaSerial As New XmlSerializer(GetType(SearchCriteria))
      Dim FileName As String
      FileName = oUtility.SearchCriteriaSettingsFile


      ' With no settings file, the method returns before PopulateSearchCriteriaDGV, so the grid is
      ' not filled.
      If Not File.Exists(FileName) Then Exit Sub
      Dim oReader As StreamReader = Nothing
      oReader = New StreamReader(FileName)
      Try
        SearchCriteriaSettings = oSearchCriteriaSerial.Deserialize(oReader)
      Finally
        oReader.Close()
      End Try
    Catch ex As Exception
    End Try

    ' Still runs after a failed read, using whatever SearchCriteriaSettings held before.
    PopulateSearchCriteriaDGV()
  End Sub
  Private Sub LoadISOLayers()

    Dim trans As Transaction = acDoc.Database.TransactionManager.StartTransaction
		Try
			'Check if ISO layers are already exist
			Dim oLayerConfig As LayerTable = CType(trans.GetObject(acDoc.Database.LayerTableId, OpenMode.ForRead), LayerTable)
			' ISO_LIN_PRE acts as the marker for all five ISO line layers; if it exists, none of
			' them is created and the read-only transaction is just committed.
			If oLayerConfig.Has("ISO_LIN_PRE") Then
				trans.Commit()
				Exit Sub
			End If

			oLayerConfig.UpgradeOpen()

			Dim iSolColors As New Dictionary(Of String, Integer)
			' Colour indexes set below: pressure and connection layers use 30, return and drain
			' layers use 140, and the ISO_LIN_WOR layer uses 70.
			Dim _linecolor As Color = Color.FromColorIndex(ColorMethod.ByColor, 30)
			Dim oLayerTableRecord As LayerTableRecord
			oLayerTableRecord = New LayerTableRecord()
			oLayerTableRecord.Name = "ISO_LIN_PRE"
			oLayerTableRecord.Color = _linecolor
			oLayerTableRecord.LineWeight = LineWeight.LineWeight020
			oLayerConfig.Add(oLayerTableRecord)
			trans.AddNewlyCreatedDBObject(oLayerTableRecord, True)

			iSolColors.Add("ISO_LIN_PRE", 30)

			_linecolor = Color.FromColorIndex(ColorMethod.ByColor, 140)
			oLayerTableRecord = New LayerTableRecord()
			oLayerTableRecord.Name = "ISO_LIN_RES"
			oLayerTableRecord.Color = _linecolor
			oLayerTableRecord.LineWeight = LineWeight.LineWeight020
			oLayerConfig.Add(oLayerTableRecord)
			trans.AddNewlyCreatedDBObject(oLayerTableRecord, True)

			iSolColors.Add("ISO_LIN_RES", 140)


			_linecolor = Color.FromColorIndex(ColorMethod.ByColor, 30)
			oLayerTableRecord = New LayerTableRecord()
			oLayerTableRecord.Name = "ISO_LIN_CON"
			oLayerTableRecord.Color = _linecolor
			oLayerTableRecord.LineWeight = LineWeight.LineWeight020


			'load dashed line
			Dim lt As LinetypeTable = CType(trans.GetObject(acDoc.Database.LinetypeTableId, OpenMode.ForRead), LinetypeTable)

			' ISO_LIN_CON and ISO_LIN_DRA use the DASHED linetype; when it is missing,
			' LoadLineType loads it first, and the id is then read again from the same table.
			If lt.Has("DASHED") Then
				oLayerTableRecord.LinetypeObjectId = lt("DASHED")
			Else
				LoadLineType("DASHED")
				oLayerTableRecord.LinetypeObjectId = lt("DASHED")
			End If
			oLayerConfig.Add(oLayerTableRecord)
			trans.AddNewlyCreatedDBObject(oLayerTableRecord, True)

			iSolColors.Add("ISO_LIN_CON", 30)

			_linecolor = Color.FromColorIndex(ColorMethod.ByColor, 140)
			oLayerTableRecord = New LayerTableRecord()
			oLayerTableRecord.Name = "ISO_LIN_DRA"
			oLayerTableRecord.Color = _linecolor
			oLayerTableRecord.LineWeight = LineWeight.LineWeight020

			If lt.Has("DASHED") Then
				oLayerTableRecord.LinetypeObjectId = lt("DASHED")
			Else
				LoadLineType("DASHED")
				oLayerTableRecord.LinetypeObjectId = lt("DASHED")
			End If
			oLayerConfig.Add(oLayerTableRecord)
			trans.AddNewlyCreatedDBObject(oLayerTableRecord, True)

			iSolColors.Add("ISO_LIN_DRA", 140)
			lt.Dispose()

			_linecolor = Color.FromColorIndex(ColorMethod.ByColor, 70)
			oLayerTableRecord = New LayerTableRecord()
			oLayerTableRecord.Name = "ISO_LIN_WOR"
			oLayerTableRecord.Color = _linecolor
			oLayerTableRecord.LineWeight = LineWeight.LineWeight020
			oLayerConfig.Add(oLayerTableRecord)
			trans.AddNewlyCreatedDBObject(oLayerTableRecord, True)

			iSolColors.Add("ISO_LIN_WOR", 70)


			' All five layers are added in one transaction, so a failure at any step aborts them
			' all and none is kept.
			trans.Commit()

    Catch ex As Exception
      trans.Abort()
    Finally
      trans.Dispose()
    End Try

  End Sub

	End Class
