Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports HyDrawCAD2024_Utility.Settings
Imports HyDrawCAD_ObjectsManager
Imports HyDrawSystem
Imports ObvaRia
Imports HyDrawCAD2024_Utility

Partial Public Class FGenerateItem
    Inherits System.Windows.Forms.Form

    Private Sub FGenerateItem_Load(
              ByVal eventSender As System.Object,
              ByVal eventArgs As System.EventArgs) _
              Handles MyBase.Load

        ChkUseCurntBalloonType.Checked = My.Settings.UseCurrentBalloon
        ' Setting Checked to the value it already has raises no CheckedChanged event, so the
        ' handler is called directly to make sure its dependent state is applied on load.
        ChkUseCurntBalloonType_CheckedChanged(ChkUseCurntBalloonType, New EventArgs)
        ChkIncludeChild.Checked = My.Settings.IncludeChildItems

        ' This must run before SymbolProperty is created, because that object is built from acDoc.
        acDoc = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument

        OnamingStyle = oHyDwSetting.NamingStyle ''naming style
        If OnamingStyle = EnumNamingStyle.ISO Then
            FillMediumCodeCombo()
            PanelISO.Visible = True
            PanelGen.Visible = False
            ' Both branches use the same scaled coordinates. In ISO mode, Panel1 sits at 182
            ' instead of 156 and the form is 362 tall instead of 336, so the taller ISO panel adds
            ' 26 units to both values.
            PanelISO.Location = New Point(ChangeDimValueAccordingToDPI(0, Me), ChangeDimValueAccordingToDPI(0, Me))
            Panel1.Location = New Point(ChangeDimValueAccordingToDPI(0, Me), ChangeDimValueAccordingToDPI(182, Me))
            Me.Height = ChangeDimValueAccordingToDPI(362, Me)

        Else
            PanelISO.Visible = False
            PanelGen.Visible = True
            PanelGen.Location = New Point(ChangeDimValueAccordingToDPI(0, Me), ChangeDimValueAccordingToDPI(0, Me))
            Panel1.Location = New Point(ChangeDimValueAccordingToDPI(0, Me), ChangeDimValueAccordingToDPI(156, Me))
            Me.Height = ChangeDimValueAccordingToDPI(336, Me)

        End If
        Dim regcompid As String
        ' Only CompItemIDStartWith is taken from this separately read settings object. Every other
        ' option comes from oHyDwSetting.
        Dim oSetting As HyDrawCAD2024_Utility.Settings = CUtility.ReadData(Nothing)
        regcompid = oSetting.CompItemIDStartWith
        txtStartWith.Text = regcompid
        oSetting = Nothing
        oSymbolProperty = New SymbolProperty(acDoc)
        'check wether accessory id as per base item or not
        ChkHoses.Checked = My.Settings.HoseChecked
        ' When accessory IDs follow their component, the accessory checkbox is disabled so the
        ' user cannot change it. Its checked state is left untouched.
        If oHyDwSetting.DisplayAccessoryItemIDAsPerComponent = True Then
            chkCompAccessories.Enabled = False
        End If

        ' These fields must be filled before LoadControl, which reads them to choose each
        ' control's state.
        AccessoryBalloonStyle = oHyDwSetting.AccessoryBalloonType
        BalloonStyle = oHyDwSetting.BalloonType
        SubsystemBalloonStyle = oHyDwSetting.SubSystemBalloonType
        HoseBalloonStyle = oHyDwSetting.HoseBalloonType
        LoadControl()
    End Sub
    ''' <summary>
    ''' Scales a 96-DPI layout value by the control's horizontal DPI. For example, at 144 DPI the
    ''' factor is 1.5, so a height of 362 becomes 543. A Nothing control returns the value
    ''' unchanged. If an exception is thrown, the result is 0, the default Double.
    ''' </summary>
    Public Shared Function ChangeDimValueAccordingToDPI(Value As Double, oControl As Control) As Double
        Try
            If Not oControl Is Nothing Then
                Dim gfx As Graphics = oControl.CreateGraphics
                Dim current_dpi As Double = gfx.DpiX / 96.0F

                ChangeDimValueAccordingToDPI = Value * current_dpi
                ' The Graphics object comes from CreateGraphics and is released here after its DPI
                ' has been read.
                gfx.Dispose()
            Else
                ChangeDimValueAccordingToDPI = Value
            End If
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Translates each stored EnumBalloonType into a SumControl.State for the matching control.
    ''' Note that Sum maps to SumOnly, while OnlySum maps to OnlySum. A style outside the six listed
    ''' cases leaves that control's state unchanged.
    ''' </summary>
    Private Sub LoadControl()
        If BalloonStyle = EnumBalloonType.Sum Then
            CompBalloonCtrl.StateChanged(SumControl.State.SumOnly)
        ElseIf BalloonStyle = EnumBalloonType.squareandSum Then
            CompBalloonCtrl.StateChanged(SumControl.State.squareandSum)

        ElseIf BalloonStyle = EnumBalloonType.SubsystemNumber Then
            CompBalloonCtrl.StateChanged(SumControl.State.SubsystemNumber)

        ElseIf BalloonStyle = EnumBalloonType.Both Then
            CompBalloonCtrl.StateChanged(SumControl.State.Both)

        ElseIf BalloonStyle = EnumBalloonType.OnlySum Then
            CompBalloonCtrl.StateChanged(SumControl.State.OnlySum)

        ElseIf BalloonStyle = EnumBalloonType.OnlySubNum Then
            CompBalloonCtrl.StateChanged(SumControl.State.OnlySubNum)

        End If
        ' Only the component and accessory controls are brought to the front. The subsystem and
        ' hose controls are just rescaled.
        CompBalloonCtrl.BringToFront()
        CompBalloonCtrl.ScaleControls()
        If AccessoryBalloonStyle = EnumBalloonType.Sum Then
            AccessoryBalloonCtrl.StateChanged(SumControl.State.SumOnly)
        ElseIf AccessoryBalloonStyle = EnumBalloonType.squareandSum Then
            AccessoryBalloonCtrl.StateChanged(SumControl.State.squareandSum)
        ElseIf AccessoryBalloonStyle = EnumBalloonType.SubsystemNumber Then
            AccessoryBalloonCtrl.StateChanged(SumControl.State.SubsystemNumber)
        ElseIf AccessoryBalloonStyle = EnumBalloonType.Both Then
            AccessoryBalloonCtrl.StateChanged(SumControl.State.Both)
        ElseIf AccessoryBalloonStyle = EnumBalloonType.OnlySum Then
            AccessoryBalloonCtrl.StateChanged(SumControl.State.OnlySum)
        ElseIf AccessoryBalloonStyle = EnumBalloonType.OnlySubNum Then
            AccessoryBalloonCtrl.StateChanged(SumControl.State.OnlySubNum)
        End If

        AccessoryBalloonCtrl.BringToFront()
        AccessoryBalloonCtrl.ScaleControls()
        If SubsystemBalloonStyle = EnumBalloonType.Sum Then
            SubSystemBalloonCtrl.StateChanged(SumControl.State.SumOnly)
        ElseIf SubsystemBalloonStyle = EnumBalloonType.squareandSum Then
            SubSystemBalloonCtrl.StateChanged(SumControl.State.squareandSum)

        ElseIf SubsystemBalloonStyle = EnumBalloonType.SubsystemNumber Then
            SubSystemBalloonCtrl.StateChanged(SumControl.State.SubsystemNumber)

        ElseIf SubsystemBalloonStyle = EnumBalloonType.Both Then
            SubSystemBalloonCtrl.StateChanged(SumControl.State.Both)

        ElseIf SubsystemBalloonStyle = EnumBalloonType.OnlySum Then
            SubSystemBalloonCtrl.StateChanged(SumControl.State.OnlySum)

        ElseIf SubsystemBalloonStyle = EnumBalloonType.OnlySubNum Then
            SubSystemBalloonCtrl.StateChanged(SumControl.State.OnlySubNum)
        End If
        ' Rescaling happens after the state is set, so the layout is rescaled for the controls
        ' that state selects.
        SubSystemBalloonCtrl.ScaleControls()

        If HoseBalloonStyle = EnumBalloonType.Sum Then
            HoseBalloonControl.StateChanged(SumControl.State.SumOnly)
        ElseIf HoseBalloonStyle = EnumBalloonType.squareandSum Then
            HoseBalloonControl.StateChanged(SumControl.State.squareandSum)

        ElseIf HoseBalloonStyle = EnumBalloonType.SubsystemNumber Then
            HoseBalloonControl.StateChanged(SumControl.State.SubsystemNumber)

        ElseIf HoseBalloonStyle = EnumBalloonType.Both Then
            HoseBalloonControl.StateChanged(SumControl.State.Both)

        ElseIf HoseBalloonStyle = EnumBalloonType.OnlySum Then
            HoseBalloonControl.StateChanged(SumControl.State.OnlySum)

        ElseIf HoseBalloonStyle = EnumBalloonType.OnlySubNum Then
            HoseBalloonControl.StateChanged(SumControl.State.OnlySubNum)
        End If
        HoseBalloonControl.ScaleControls()


    End Sub
    ''' <summary>
    ''' Looks up the system object by the entity handle's numeric value as a string. A new object is
    ''' built only when that lookup returns Nothing.
    ''' </summary>
    Private Function GetCompObject(ByVal symbolid As ObjectId) As Object
        Dim oItem As Object = HyDrawObjectsManager.ActiveHydrawSystem.GetItembyID(symbolid.Handle.Value.ToString)
        'if the item object is nothing create then create the item
        If oItem Is Nothing Then
            ' Block references (INSERT) always produce an object, either a Port when the symbol is
            ' a port symbol or a Component otherwise. The DXF name is upper-cased, so the
            ' comparison ignores case.
            If symbolid.ObjectClass.DxfName.ToUpper.Equals("INSERT") Then
                'need to check wether it is Component or component port

                If oSymbolProperty.IsPortSymbol(symbolid) = True Then
                    oItem = New Port
                Else
                    oItem = New Component
                End If
            ElseIf symbolid.ObjectClass.DxfName.ToUpper.Equals("LWPOLYLINE") Then
                If oSymbolProperty.IsEnvelope(symbolid) = True Then
                    oItem = New Envelope
                End If
            End If
            If Not oItem Is Nothing Then
                ' Only newly created objects are filled from the drawing symbol. An object already
                ' found in the system is returned as it is.
                oSymbolProperty.ReadData(symbolid, oItem)
            End If
        End If
        ' Returns the existing object, a newly filled one, or Nothing when the entity matches none
        ' of the handled kinds.
        Return oItem
    End Function

End Class
