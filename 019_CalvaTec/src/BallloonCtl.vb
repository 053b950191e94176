Imports CalvaTec.CommonFunc
Imports HyDrawCAD2024_Utility.Settings

''' <summary>
''' Moves the callout-shape choices between the shared configuration object oConfig and the four
''' HeadingControlBalloon editors, plus the external-port check box. LoadBalloonTabSettings reads
''' each of the four stored shape values, tells the matching editor its shape through StateChanged
''' and then calls that editor's ScaleControls. It finishes with the port check box.
''' SaveBalloonTabSettings goes the other way: it asks each editor which of its radio buttons is
''' checked and writes that shape into the same oConfig property. Load has to run before save, or
''' save writes whatever the editors happened to show. Save is Private, so only code inside this
''' class can trigger it.
''' </summary>
Public Class BallloonCtl

#Region "Load Balloon Tab"
    ''' <summary>
    ''' Fills the page from oConfig. Any exception stops the load silently, so editors after the
    ''' failing step keep what they showed before, and the port check box may not be updated.
    ''' </summary>
    Public Sub LoadBalloonTabSettings()
        Try
            ' Each stored value maps to the same enum member on the component editor. A value
            ' outside the six listed shapes drops to Case Else and shows as Circle. A later save
            ' then stores Circle, so an unknown stored value is replaced by Circle once the page
            ' has been loaded and saved.
            Select Case oConfig.BalloonType
                Case EnumBalloonType.kCircle
                    With CompBalloonCtrl
                        .StateChanged(EnumBalloonType.kCircle)
                    End With
                Case EnumBalloonType.kOval
                    With CompBalloonCtrl
                        .StateChanged(EnumBalloonType.kOval)
                    End With
                Case EnumBalloonType.kRectangle
                    With CompBalloonCtrl
                        .StateChanged(EnumBalloonType.kRectangle)
                    End With
                Case EnumBalloonType.kRoundedRectangle
                    With CompBalloonCtrl
                        .StateChanged(EnumBalloonType.kRoundedRectangle)
                    End With
                Case EnumBalloonType.kHexagon
                    With CompBalloonCtrl
                        .StateChanged(EnumBalloonType.kHexagon)
                    End With
                Case EnumBalloonType.kNone
                    With CompBalloonCtrl
                        .StateChanged(EnumBalloonType.kNone)
                    End With
                Case Else
                    With CompBalloonCtrl
                        .StateChanged(EnumBalloonType.kCircle)
                    End With
            End Select
            ' ScaleControls is called once per editor, right after its shape has been set through
            ' StateChanged; the same pair is repeated for each editor below.
            CompBalloonCtrl.ScaleControls()
            ' The accessory editor follows the same mapping, with Circle as the fallback for
            ' unlisted values.
            Select Case oConfig.AccessoryBalloonType
                Case EnumBalloonType.kCircle
                    With AccessoryBalloonCtrl
                        .StateChanged(EnumBalloonType.kCircle)
                    End With
                Case EnumBalloonType.kOval
                    With AccessoryBalloonCtrl
                        .StateChanged(EnumBalloonType.kOval)
                    End With
                Case EnumBalloonType.kRectangle
                    With AccessoryBalloonCtrl
                        .StateChanged(EnumBalloonType.kRectangle)
                    End With
                Case EnumBalloonType.kRoundedRectangle
                    With AccessoryBalloonCtrl
                        .StateChanged(EnumBalloonType.kRoundedRectangle)
                    End With
                Case EnumBalloonType.kHexagon
                    With AccessoryBalloonCtrl
                        .StateChanged(EnumBalloonType.kHexagon)
                    End With
                Case EnumBalloonType.kNone
                    With AccessoryBalloonCtrl
                        .StateChanged(EnumBalloonType.kNone)
                    End With
                Case Else
                    With AccessoryBalloonCtrl
                        .StateChanged(EnumBalloonType.kCircle)
                    End With
            End Select
            AccessoryBalloonCtrl.ScaleControls()

            ' The sub-system editor uses the same mapping and Circle fallback. The load order here
            ' (component, accessory, sub-system, hose) differs from the save order, but each
            ' editor is handled on its own, so the order does not change the result.
            Select Case oConfig.SubSystemBalloonType
                Case EnumBalloonType.kCircle
                    With SubSystemBalloonCtrl
                        .StateChanged(EnumBalloonType.kCircle)
                    End With
                Case EnumBalloonType.kOval
                    With SubSystemBalloonCtrl
                        .StateChanged(EnumBalloonType.kOval)
                    End With
                Case EnumBalloonType.kRectangle
                    With SubSystemBalloonCtrl
                        .StateChanged(EnumBalloonType.kRectangle)
                    End With
                Case EnumBalloonType.kRoundedRectangle
                    With SubSystemBalloonCtrl
                        .StateChanged(EnumBalloonType.kRoundedRectangle)
                    End With
                Case EnumBalloonType.kHexagon
                    With SubSystemBalloonCtrl
                        .StateChanged(EnumBalloonType.kHexagon)
                    End With
                Case EnumBalloonType.kNone
                    With SubSystemBalloonCtrl
                        .StateChanged(EnumBalloonType.kNone)
                    End With
                Case Else
                    With SubSystemBalloonCtrl
                        .StateChanged(EnumBalloonType.kCircle)
                    End With
            End Select
            SubSystemBalloonCtrl.ScaleControls()

            ' The hose editor uses the same mapping and Circle fallback.
            Select Case oConfig.HoseBalloonType
                Case EnumBalloonType.kCircle
                    With HoseBalloonCtrl
                        .StateChanged(EnumBalloonType.kCircle)
                    End With
                Case EnumBalloonType.kOval
                    With HoseBalloonCtrl
                        .StateChanged(EnumBalloonType.kOval)
                    End With
                Case EnumBalloonType.kRectangle
                    With HoseBalloonCtrl
                        .StateChanged(EnumBalloonType.kRectangle)
                    End With
                Case EnumBalloonType.kRoundedRectangle
                    With HoseBalloonCtrl
                        .StateChanged(EnumBalloonType.kRoundedRectangle)
                    End With
                Case EnumBalloonType.kHexagon
                    With HoseBalloonCtrl
                        .StateChanged(EnumBalloonType.kHexagon)
                    End With
                Case EnumBalloonType.kNone
                    With HoseBalloonCtrl
                        .StateChanged(EnumBalloonType.kNone)
                    End With
                Case Else
                    With HoseBalloonCtrl
                        .StateChanged(EnumBalloonType.kCircle)
                    End With
            End Select
            HoseBalloonCtrl.ScaleControls()

            ' port balloons
            If Not oConfig.Portballoon Then
                ' The check box is worded as a negative, so it is the inverse of Portballoon:
                ' Portballoon False shows as checked, meaning no callouts on external ports.
                ChkPortBalloons.Checked = True
            Else
                ChkPortBalloons.Checked = False
            End If
        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "Save Balloon Tab"
    ''' <summary>
    ''' Writes the page back into oConfig. Each If/ElseIf chain takes the first checked radio button
    ''' in the order Circle, Oval, Rectangle, RoundedRectangle, Hexagon, None. If no button on an
    ''' editor is checked, that config property keeps its previous value. Unlike the load, nothing
    ''' here is wrapped in Try, so an exception reaches the caller.
    ''' </summary>
    Private Sub SaveBalloonTabSettings()

        If CompBalloonCtrl.RbtnCircle.Checked Then
            oConfig.BalloonType = EnumBalloonType.kCircle
        ElseIf CompBalloonCtrl.RbtnOval.Checked Then
            oConfig.BalloonType = EnumBalloonType.kOval
        ElseIf CompBalloonCtrl.RbtnRectangle.Checked Then
            oConfig.BalloonType = EnumBalloonType.kRectangle
        ElseIf CompBalloonCtrl.RbtnRoundedRectangle.Checked Then
            oConfig.BalloonType = EnumBalloonType.kRoundedRectangle
        ElseIf CompBalloonCtrl.RbtnHexagon.Checked Then
            oConfig.BalloonType = EnumBalloonType.kHexagon
        ElseIf CompBalloonCtrl.RbtnNone.Checked Then
            oConfig.BalloonType = EnumBalloonType.kNone
        End If

        ' The sub-system shape is saved with the same button-to-enum mapping and the same
        ' first-checked-wins rule.
        If SubSystemBalloonCtrl.RbtnCircle.Checked Then
            oConfig.SubSystemBalloonType = EnumBalloonType.kCircle
        ElseIf SubSystemBalloonCtrl.RbtnOval.Checked Then
            oConfig.SubSystemBalloonType = EnumBalloonType.kOval
        ElseIf SubSystemBalloonCtrl.RbtnRectangle.Checked Then
            oConfig.SubSystemBalloonType = EnumBalloonType.kRectangle
        ElseIf SubSystemBalloonCtrl.RbtnRoundedRectangle.Checked Then
            oConfig.SubSystemBalloonType = EnumBalloonType.kRoundedRectangle
        ElseIf SubSystemBalloonCtrl.RbtnHexagon.Checked Then
            oConfig.SubSystemBalloonType = EnumBalloonType.kHexagon
        ElseIf SubSystemBalloonCtrl.RbtnNone.Checked Then
            oConfig.SubSystemBalloonType = EnumBalloonType.kNone
        End If

        ' The accessory shape is saved the same way. If no accessory button is checked,
        ' AccessoryBalloonType stays unchanged.
        If AccessoryBalloonCtrl.RbtnCircle.Checked Then
            oConfig.AccessoryBalloonType = EnumBalloonType.kCircle
        ElseIf AccessoryBalloonCtrl.RbtnOval.Checked Then
            oConfig.AccessoryBalloonType = EnumBalloonType.kOval
        ElseIf AccessoryBalloonCtrl.RbtnRectangle.Checked Then
            oConfig.AccessoryBalloonType = EnumBalloonType.kRectangle
        ElseIf AccessoryBalloonCtrl.RbtnRoundedRectangle.Checked Then
            oConfig.AccessoryBalloonType = EnumBalloonType.kRoundedRectangle
        ElseIf AccessoryBalloonCtrl.RbtnHexagon.Checked Then
            oConfig.AccessoryBalloonType = EnumBalloonType.kHexagon
        ElseIf AccessoryBalloonCtrl.RbtnNone.Checked Then
            oConfig.AccessoryBalloonType = EnumBalloonType.kNone
        End If

        ' The hose shape is saved the same way as the other three.
        If HoseBalloonCtrl.RbtnCircle.Checked Then
            oConfig.HoseBalloonType = EnumBalloonType.kCircle
        ElseIf HoseBalloonCtrl.RbtnOval.Checked Then
            oConfig.HoseBalloonType = EnumBalloonType.kOval
        ElseIf HoseBalloonCtrl.RbtnRectangle.Checked Then
            oConfig.HoseBalloonType = EnumBalloonType.kRectangle
        ElseIf HoseBalloonCtrl.RbtnRoundedRectangle.Checked Then
            oConfig.HoseBalloonType = EnumBalloonType.kRoundedRectangle
        ElseIf HoseBalloonCtrl.RbtnHexagon.Checked Then
            oConfig.HoseBalloonType = EnumBalloonType.kHexagon
        ElseIf HoseBalloonCtrl.RbtnNone.Checked Then
            oConfig.HoseBalloonType = EnumBalloonType.kNone
        End If

        ' This undoes the inversion used on load. Checked means "no balloons on external ports",
        ' so it stores Portballoon False. Loading and then saving without touching the box leaves
        ' Portballoon as it was.
        If ChkPortBalloons.Checked Then
            oConfig.Portballoon = False
        Else
            oConfig.Portballoon = True
        End If

    End Sub
#End Region

End Class
