Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Colors
Imports HyDrawCAD2024_Utility

''' <summary>
''' Connects the settings controls to the stored configuration. It copies values from oConfig into
''' the controls, checks text sizes when focus leaves a size box, lets the user pick the envelope
''' color, and makes sure the envelope layer exists in the active drawing.
''' </summary>
Public Class MiscDocClt

    ''' <summary>
    ''' Supplies localized captions, tooltips and message texts.
    ''' </summary>
    Dim resManager As VestLocalization.ResManager
    ''' <summary>
    ''' Title for every message box on this control; it is read once in the constructor.
    ''' </summary>
    Dim msgCaption As String

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        resManager = New VestLocalization.ResManager
        ' Must run after InitializeComponent, because it rewrites the captions of controls that
        ' only exist once that call has built them.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
        resManager.UpdateToolTipFromResourseFile(Me.Controls, Me.ToolTipSettings)

        msgCaption = resManager.GetString("HyDrawOptions")

    End Sub

#Region "Symbol settings"


    Private Sub NumericItemID_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumericItemID.Leave
        Try
            ' A blank box shows the blank message. Text of zero or less shows the zero message.
            ' Text that is not a number makes the comparison throw InvalidCastException, which is
            ' caught and ignored, so nothing is shown. None of these cases changes Value.
            If String.IsNullOrEmpty(Trim(NumericItemID.Text)) Then
                MsgBox(resManager.GetString("TextSizeCanNotBeBlank"), , msgCaption)
            ElseIf Trim(NumericItemID.Text) <= 0 Then
                MsgBox(resManager.GetString("TextSizeCanNotBeZero"), , msgCaption)
            End If
        Catch exc As InvalidCastException

        End Try
    End Sub

#End Region

#Region "Envelope tab"

    Private Sub ButtEnvelopeColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtEnvelopeColor.Click
        ChangeColor(ButtEnvelopeColor)
    End Sub
    ''' <summary>
    ''' The button's BackColor is where the chosen color is stored. The dialog opens on that color
    ''' and writes back only when the user clicks OK, so Cancel keeps the old color.
    ''' </summary>
    Private Sub ChangeColor(ByVal buttonCtrl As Button)
        Me.ColorDialog1.Color = buttonCtrl.BackColor
        If Me.ColorDialog1.ShowDialog(buttonCtrl) = System.Windows.Forms.DialogResult.OK Then buttonCtrl.BackColor = Me.ColorDialog1.Color
    End Sub
    ''' <summary>
    ''' Same checks as NumericItemID_Leave, applied to the solenoid text size.
    ''' </summary>
    Private Sub NumericSolTextProp_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumericSolTextProp.Leave
        Try
            If String.IsNullOrEmpty(Trim(NumericSolTextProp.Text)) Then
                MsgBox(resManager.GetString("TextSizeCanNotBeBlank"), , msgCaption)
            ElseIf Trim(NumericSolTextProp.Text) <= 0 Then
                MsgBox(resManager.GetString("TextSizeCanNotBeZero"), , msgCaption)
            End If
        Catch exc As InvalidCastException

        End Try
    End Sub

#End Region

#Region "Other settings"
    ''' <summary>
    ''' Any exception stops loading at the line that raised it, so later controls keep their earlier
    ''' values, and the message is shown to the user.
    ''' </summary>
    Public Sub LoadMiscellaneousSettings()
        Try
            ' FromOle reads the stored integer with red in the low byte.
            ButtEnvelopeColor.BackColor = System.Drawing.ColorTranslator.FromOle(oConfig.EnvelopeLineColor)
            ' A DropDownList selects through Text only when the item already exists in the list,
            ' so a missing saved value is added first.
            If Not ComEnvelopeLineType.Items.Contains(oConfig.EnvelopeLineType) Then ComEnvelopeLineType.Items.Add(oConfig.EnvelopeLineType)
            ComEnvelopeLineType.Text = oConfig.EnvelopeLineType
            If Not ComEnvelopeLayer.Items.Contains(oConfig.EnvelopeLineLayer) Then ComEnvelopeLayer.Items.Add(oConfig.EnvelopeLineLayer)
            ComEnvelopeLayer.Text = oConfig.EnvelopeLineLayer
            TxtEnvelopeLineTypeScale.Text = oConfig.EnvelopeLineTypeScale
            ComboEnvLweight.SelectedIndex = GetLineWeightindex(oConfig.EnvelopeLineWeight, True)
            CheckLayerExist(oConfig.EnvelopeLineLayer, oConfig.EnvelopeLineColor, oConfig.EnvelopeLineWeight)


            ' The checkbox is the inverse of the flag: True in the configuration leaves the box
            ' unchecked.
            chkChangeSymbolColor.Checked = Not oConfig.ChangeSymbolColor

            ' The unit chooses both the stored sizes and the captions. A size outside the 0–10
            ' range of a NumericUpDown throws, and the Catch below shows that error.
            If oConfig.DrawingUnit = Settings.EnumUnitType.Imperial Then
                NumericItemID.Value = oConfig.ItemNoTextSizeIN
                NumericDisplayProp.Value = oConfig.DisplayTextSizeIN
                NumericSolTextProp.Value = oConfig.SolenoidTextSizeIN
                LblUnitCaption1.Text = "inch"
                LblUnitCaption2.Text = "inch"
                LblUnitCaption4.Text = "inch"
                LblEnvelopeUnit.Text = "inch"
            Else
                NumericItemID.Value = oConfig.ItemNoTextSizeMM
                NumericDisplayProp.Value = oConfig.DisplayTextSizeMM
                NumericSolTextProp.Value = oConfig.SolenoidTextSizeMM
                LblUnitCaption1.Text = "mm"
                LblUnitCaption2.Text = "mm"
                LblUnitCaption4.Text = "mm"
                LblEnvelopeUnit.Text = "mm"
            End If
            ' 0 selects US; any other value selects Europe.
            If oConfig.SolinoidNamingStyle = 0 Then RadUs.Checked = True Else RadEurope.Checked = True
        Catch ex As Exception
            MsgBox(ex.Message, , msgCaption)
        End Try
        
    End Sub
    Private Sub CheckLayerExist(ByVal LayerName As String, ByVal LayerColor As Integer, ByVal LayerWeight As Double)
        Dim acTrans As Transaction
        Dim acLayrTbl As LayerTable
        Dim acLayrTblRcd As LayerTableRecord
        Dim acLayrTblId As ObjectId
        Dim bExist As Boolean
        Dim colNew As Color

        acTrans = acDoc.Database.TransactionManager.StartTransaction

        Try
            ' Exit Sub still passes through Finally, so the transaction is disposed without a
            ' commit.
            If LayerName.ToUpper = "PORT_SYM" Or LayerName.ToUpper = "DEFPOINTS" Then Exit Sub

            ' Check the layer name exists in the layer table
            ' prior to performing the add
            bExist = False
            acLayrTbl = acTrans.GetObject(acDoc.Database.LayerTableId, OpenMode.ForRead)

            For Each acLayrTblId In acLayrTbl
                acLayrTblRcd = acTrans.GetObject(acLayrTblId, OpenMode.ForRead)
                ' The name comparison here ignores case, like the check above.
                If acLayrTblRcd.Name.ToUpper = LayerName.ToUpper Then
                    bExist = True
                    Exit For
                End If
            Next

            If bExist = False Then
                ' The table was opened for read, so it has to be upgraded before a record can be
                ' added.
                acLayrTbl.UpgradeOpen()

                'Change the color of (red, green, blue)
                colNew = Color.FromRgb(GetRGB(LayerColor, 1), GetRGB(LayerColor, 2), GetRGB(LayerColor, 3))

                ' Create a new layer table record and name the layer "layer_name"
                acLayrTblRcd = New LayerTableRecord()
                acLayrTblRcd.Name = LayerName
                acLayrTblRcd.Color = colNew
                acLayrTblRcd.LineWeight = LayerWeight

                ' Add the new layer to the Layer table
                acLayrTbl.Add(acLayrTblRcd)
                ' Registers the new record with the transaction so that Commit writes it to the
                ' database.
                acTrans.AddNewlyCreatedDBObject(acLayrTblRcd, True)
            End If

            ' Save the new objects to the database
            acTrans.Commit()
            
        Catch Ex As Exception
            ' Asynchonous transaction fails when switch to document
            acTrans.Abort()
        Finally
            ' Runs on every path, including the early exit and the aborted path.
            acTrans.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Returns byte Num of RGBVal, where Num 1 is the low byte. For example, &amp;HFF8040 gives 64,
    ''' 128 and 255 for Num 1, 2 and 3.
    ''' </summary>
    Private Function GetRGB(ByRef RGBVal As Integer, ByRef Num As Short) As Integer
        If Num > 0 And Num < 4 And RGBVal > -1 And RGBVal < &H1000000 Then
            Return CInt(RGBVal \ 256 ^ (Num - 1) And 255)
        Else
            ' Values outside 0 to &HFFFFFF keep only their low 24 bits, so &H1000040 is read
            ' as &H40.
            Return GetRGB(((RGBVal Mod &H1000000) + &H1000000) Mod &H1000000, Num)
        End If
    End Function

#End Region
End Class
