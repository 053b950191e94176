Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Colors
Imports HyDrawCAD2024_Utility
Imports TalvaBex
Imports VestLocalization
Imports Microsoft.Win32

''' <summary>
''' What the Options dialog (NewfSettings) and its pages share; the older dialog FSettings kept
''' acDoc, GetLineWeightindex, ChangeSolinoidLayer and UpdatesForCAD2018 for itself.
''' </summary>
Partial Module CommonFunc

    ''' <summary>
    ''' The state the Options dialog shares with its pages: NewfSettings fills them when it opens
    ''' (the document's settings, the utility, the strings and the caption of its messages), the
    ''' pages read and change them, and OK saves oConfig into the drawing.
    ''' </summary>
    Public oConfig As Settings
    Public oUtility As New CUtility
    Public resManager As ResManager
    Public msgCaption As String
    Public dispSettings As DisplaySettings

    ''' <summary>The line weights a drawing offers, in millimetres and in inches (same order).</summary>
    Public LineWeightMetric() As String = {"0.00", "0.05", "0.09", "0.13", "0.15", "0.18", "0.20", "0.25", "0.30", "0.35", "0.40", "0.50", "0.53", "0.60", "0.70", "0.80", "0.90", "1.00", "1.06", "1.20", "1.40", "1.58", "2.00", "2.11"}
    Public LineWeightImperial() As String = {"0.00", "0.002", "0.004", "0.005", "0.006", "0.007", "0.008", "0.010", "0.012", "0.014", "0.016", "0.020", "0.021", "0.024", "0.028", "0.031", "0.035", "0.039", "0.042", "0.047", "0.055", "0.062", "0.079", "0.083"}

    ''' <summary>Scales a size given for 96 DPI to the DPI the control is drawn at.</summary>
    Public Function ChangeDimValueAccordingToDPI(ByVal Value As Double, ByVal oControl As Control) As Double
        Using g As Graphics = oControl.CreateGraphics()
            Return Value * g.DpiX / 96
        End Using
    End Function

    ''' <summary>Windows 11 starts at build 22000; anything unreadable counts as an older system.</summary>
    Private Function CheckIfWindows11() As Boolean
        Try
            Dim versionKey As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion")
            If versionKey IsNot Nothing Then Return Integer.Parse(versionKey.GetValue("CurrentBuild")) >= 22000
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' On Windows 11 a button-like check box or radio button is drawn flat, so its checked state is
    ''' shown by colours: blue when checked, the panel's colour otherwise. Elsewhere nothing changes.
    ''' </summary>
    Public Sub ChangeAppearanceOfCheckBoxForWin11(ByVal oChkboxOrRadioBtn As Object)
        ChangeAppearanceForWin11(oChkboxOrRadioBtn, SystemColors.Control)
    End Sub

    ''' <summary>The same for the balloon shape buttons, whose panel is light yellow.</summary>
    Public Sub ChangeAppearanceOfCheckBoxForWin11ForBallon(ByVal oChkboxOrRadioBtn As Object)
        ChangeAppearanceForWin11(oChkboxOrRadioBtn, System.Drawing.Color.FromArgb(255, 245, 244, 221))
    End Sub

    Private Sub ChangeAppearanceForWin11(ByVal oChkboxOrRadioBtn As Object, ByVal uncheckedColor As System.Drawing.Color)
        If Not CheckIfWindows11() Then Exit Sub
        oChkboxOrRadioBtn.FlatStyle = FlatStyle.Flat
        If oChkboxOrRadioBtn.Checked = True Then
            oChkboxOrRadioBtn.BackColor = System.Drawing.Color.FromArgb(99, 184, 255)
            oChkboxOrRadioBtn.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(65, 105, 225)
        Else
            oChkboxOrRadioBtn.BackColor = uncheckedColor
            oChkboxOrRadioBtn.FlatAppearance.BorderColor = uncheckedColor
        End If
    End Sub

    ''' <summary>The drawing the Options dialog works on (set when it loads).</summary>
    Public acDoc As Autodesk.AutoCAD.ApplicationServices.Document

    ''' <summary>
    ''' Compares numerically, so "0.5" matches "0.50" at index 11 of the metric table. A value that
    ''' matches no entry returns 0, the "0.00" entry. A value CDbl cannot parse throws instead of
    ''' returning.
    ''' </summary>
    Public Function GetLineWeightindex(value As String, Optional isMetric As Boolean = True) As Integer
        Dim i As Integer
        If isMetric Then
            For i = 0 To LineWeightMetric.Length - 1 Step 1
                If (CDbl(value).Equals(CDbl(LineWeightMetric(i)))) Then
                    Return i
                End If
            Next

        Else
            For i = 0 To LineWeightImperial.Length - 1 Step 1
                If (CDbl(value).Equals(CDbl(LineWeightImperial(i)))) Then
                    Return i
                End If
            Next
        End If

        Return 0
    End Function

	''' <summary>
	''' Finds LayerName and turns it on or off; if no such layer exists, it creates a yellow layer
	''' with 0.25 mm line weight in the requested state.
	''' </summary>
	Public Sub ChangeSolinoidLayer(ByVal LayerName As String, ByVal IsVisible As Boolean)

		Dim trans As Transaction = acDoc.Database.TransactionManager.StartTransaction
		Try
			Dim IsEUExist As Boolean = False

			Dim oLayerConfig As LayerTable = CType(trans.GetObject(acDoc.Database.LayerTableId, OpenMode.ForRead), LayerTable)

			Dim oLayerTableRecord As LayerTableRecord
			For Each oObjectId As ObjectId In oLayerConfig
				oLayerTableRecord = CType(trans.GetObject(oObjectId, OpenMode.ForRead), LayerTableRecord)
				If oLayerTableRecord.Name = LayerName Then
					IsEUExist = True
					oLayerTableRecord.UpgradeOpen()
					oLayerTableRecord.IsOff = Not IsVisible
					Exit For
				End If

			Next

			' The table is opened for read, so it must be upgraded before a new record can be
			' added to it.
			If IsEUExist = False Then

				oLayerConfig.UpgradeOpen()
				oLayerTableRecord = New LayerTableRecord()
				oLayerTableRecord.Name = LayerName
				oLayerTableRecord.Color = Color.FromColor(System.Drawing.Color.Yellow)
				oLayerTableRecord.LineWeight = LineWeight.LineWeight025

				oLayerTableRecord.IsOff = Not IsVisible
				oLayerConfig.Add(oLayerTableRecord)

				trans.AddNewlyCreatedDBObject(oLayerTableRecord, True)
			End If

			trans.Commit()
		Catch ex As Exception
			' Any failure rolls back the transaction, leaving the layer table unchanged.
			trans.Abort()

		Finally
			trans.Dispose()

		End Try

	End Sub

    ''' <summary>
    ''' Creates a ComponentData object just for this call, runs its update against the new component
    ''' data path, and then disposes it.
    ''' </summary>
    Public Sub UpdatesForCAD2018(ByVal NewDatapath As String, ByVal NewSubSyspath As String)

        Dim OComponentData As New ComponentData
        OComponentData.UpdatetoCAD2018(NewDatapath)
        OComponentData.Dispose()
    End Sub

End Module
