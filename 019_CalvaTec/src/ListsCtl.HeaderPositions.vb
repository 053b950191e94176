Imports AcadLib.Errors
Imports CalvaTec.TableSettings
Imports System.Runtime.InteropServices
#If Not nanoCADx64 Then
Imports HyDrawSystem
#End If

Partial Public Class ListsCtl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Translates between the fixed internal alignment names and their localized display text. The
    ''' display strings are read from resManager once, when an instance is created.
    ''' </summary>
    Private Class ListAlignmnet

        Private Const LeftAlignmentIntName As String = "Left"
        Private Const CenterAlignmentIntName As String = "Center"
        Private Const RightAlignmentIntName As String = "Right"

        Private mvrLeftAlignmentDispName As String = resManager.GetString(LeftAlignmentIntName)
        Private mvrCenterAlignmentDispName As String = resManager.GetString(CenterAlignmentIntName)
        Private mvrRightAlignmentDispName As String = resManager.GetString(RightAlignmentIntName)


        ''' <summary>
        ''' This is the default property, so instance("Left") returns the display text. Any name
        ''' other than the three constants yields Nothing. With no As clause, the result is typed
        ''' Object.
        ''' </summary>
        Default Public ReadOnly Property GetAlignmentDisplayName(ByVal InternalName As String)

            Get
                GetAlignmentDisplayName = Nothing

                Select Case InternalName

                    Case LeftAlignmentIntName
                        GetAlignmentDisplayName = mvrLeftAlignmentDispName

                    Case CenterAlignmentIntName
                        GetAlignmentDisplayName = mvrCenterAlignmentDispName

                    Case RightAlignmentIntName
                        GetAlignmentDisplayName = mvrRightAlignmentDispName

                End Select
            End Get
        End Property

        ''' <summary>
        ''' This is the reverse lookup of the default property. The Case labels are instance fields,
        ''' so matching uses whatever text resManager returned. If two display strings are equal,
        ''' the earlier Case (Left, then Center, then Right) wins.
        ''' </summary>
        Public ReadOnly Property GetAlignmentInternalName(ByVal DisplayName As String)

            Get
                GetAlignmentInternalName = Nothing

                Select Case DisplayName

                    Case mvrLeftAlignmentDispName
                        GetAlignmentInternalName = LeftAlignmentIntName

                    Case mvrCenterAlignmentDispName
                        GetAlignmentInternalName = CenterAlignmentIntName

                    Case mvrRightAlignmentDispName
                        GetAlignmentInternalName = RightAlignmentIntName

                End Select
            End Get
        End Property


    End Class

    Public Structure TVITEM
        Public mask As Integer
        Public hItem As IntPtr
        Public state As Integer
        Public stateMask As Integer
        <MarshalAs(UnmanagedType.LPTStr)>
        Public lpszText As String
        Public cchTextMax As Integer
        Public iImage As Integer
        Public iSelectedImage As Integer
        Public cChildren As Integer
        Public lParam As IntPtr
    End Structure

    ''' <summary>
    ''' CheckedChanged fires both on the button that becomes checked and on the one that becomes
    ''' unchecked. The index is read in both cases, so the grid Tag must always be convertible.
    ''' </summary>
    Private Sub Net_RbtnHeaderUp_CheckedChanged(sender As Object, e As EventArgs) Handles Net_RbtnHeaderUp.CheckedChanged

        Dim index As Integer = NetListDataGridView.Tag

        ' Only the newly checked button writes, so one selection produces exactly one settings
        ' update. For example, switching from Below to Above writes "Above" once, and the Below
        ' handler's call changes nothing.
        If Net_RbtnHeaderUp.Checked Then
            HeadingCtlNet.BtnHeading.Tag = "Above"
            ' This updates the Heading of the format entry chosen by the grid Tag, so the entry
            ' edited depends on what the grid last stored in its Tag.
            ListSettings.Lists("NetsList").Format(index).Heading = "Above"
        End If

        ' This runs whether the button was checked or unchecked, so both buttons involved in a
        ' switch get their appearance refreshed.
        ChangeAppearanceOfCheckBoxForWin11(Net_RbtnHeaderUp)

    End Sub

    Private Sub Net_RbtnHeaderDown_CheckedChanged(sender As Object, e As EventArgs) Handles Net_RbtnHeaderDown.CheckedChanged

        Dim index As Integer = NetListDataGridView.Tag

        If Net_RbtnHeaderDown.Checked Then
            HeadingCtlNet.BtnHeading.Tag = "Below"
            ListSettings.Lists("NetsList").Format(index).Heading = "Below"
        End If

        ChangeAppearanceOfCheckBoxForWin11(Net_RbtnHeaderDown)
    End Sub

    Private Sub Net_RbtnNoHeader_CheckedChanged(sender As Object, e As EventArgs) Handles Net_RbtnNoHeader.CheckedChanged

        Dim index As Integer = NetListDataGridView.Tag

        If Net_RbtnNoHeader.Checked Then
            HeadingCtlNet.BtnHeading.Tag = "NoHeader"
            ListSettings.Lists("NetsList").Format(index).Heading = "NoHeader"
        End If
        ChangeAppearanceOfCheckBoxForWin11(Net_RbtnNoHeader)

    End Sub

    ''' <summary>
    ''' This follows the same pattern as the net-list handlers, but targets the "ActuationList"
    ''' entry and the actuation grid's Tag.
    ''' </summary>
    Private Sub Actuation_RbtnHeaderUp_CheckedChanged(sender As Object, e As EventArgs) Handles Actuation_RbtnHeaderUp.CheckedChanged

        Dim index As Integer = ActuationDataGridView.Tag

        If Actuation_RbtnHeaderUp.Checked Then
            HeadingCtlActuation.BtnHeading.Tag = "Above"
            ' The key must match the name under which the actuation list is stored in
            ' ListSettings.Lists, or the lookup fails.
            ListSettings.Lists("ActuationList").Format(index).Heading = "Above"
        End If

        ChangeAppearanceOfCheckBoxForWin11(Actuation_RbtnHeaderUp)

    End Sub

    Private Sub Actuation_RbtnHeaderDown_CheckedChanged(sender As Object, e As EventArgs) Handles Actuation_RbtnHeaderDown.CheckedChanged

        Dim index As Integer = ActuationDataGridView.Tag

        If Actuation_RbtnHeaderDown.Checked Then
            HeadingCtlActuation.BtnHeading.Tag = "Below"
            ListSettings.Lists("ActuationList").Format(index).Heading = "Below"
        End If

        ChangeAppearanceOfCheckBoxForWin11(Actuation_RbtnHeaderDown)

    End Sub

    Private Sub Actuation_RbtnNoHeader_CheckedChanged(sender As Object, e As EventArgs) Handles Actuation_RbtnNoHeader.CheckedChanged

        Dim index As Integer = ActuationDataGridView.Tag

        If Actuation_RbtnNoHeader.Checked Then
            HeadingCtlActuation.BtnHeading.Tag = "NoHeader"
            ListSettings.Lists("ActuationList").Format(index).Heading = "NoHeader"
        End If

        ChangeAppearanceOfCheckBoxForWin11(Actuation_RbtnNoHeader)

    End Sub

    ''' <summary>
    ''' The design-note handlers use the key "DesignNote" rather than a "…List" name, so any key
    ''' rename must be made here as well.
    ''' </summary>
    Private Sub Design_RbtnHeaderUp_CheckedChanged(sender As Object, e As EventArgs) Handles Design_RbtnHeaderUp.CheckedChanged

        Dim index As Integer = DesignListDataGridView.Tag

        If Design_RbtnHeaderUp.Checked Then
            HeadingCtlDesign.BtnHeading.Tag = "Above"
            ListSettings.Lists("DesignNote").Format(index).Heading = "Above"
        End If

        ChangeAppearanceOfCheckBoxForWin11(Design_RbtnHeaderUp)

    End Sub

    Private Sub Design_RbtnHeaderDown_CheckedChanged(sender As Object, e As EventArgs) Handles Design_RbtnHeaderDown.CheckedChanged

        Dim index As Integer = DesignListDataGridView.Tag

        If Design_RbtnHeaderDown.Checked Then
            HeadingCtlDesign.BtnHeading.Tag = "Below"
            ListSettings.Lists("DesignNote").Format(index).Heading = "Below"
        End If


        ChangeAppearanceOfCheckBoxForWin11(Design_RbtnHeaderDown)
    End Sub

    Private Sub Design_RbtnNoHeader_CheckedChanged(sender As Object, e As EventArgs) Handles Design_RbtnNoHeader.CheckedChanged

        Dim index As Integer = DesignListDataGridView.Tag

        ' "NoHeader" is written into both the button Tag and the settings entry, so anything that
        ' reads either value sees the same token.
        If Design_RbtnNoHeader.Checked Then
            HeadingCtlDesign.BtnHeading.Tag = "NoHeader"
            ListSettings.Lists("DesignNote").Format(index).Heading = "NoHeader"
        End If

        ' This is called even when the button was unchecked, which keeps the three design-note
        ' buttons' appearance consistent after a switch.
        ChangeAppearanceOfCheckBoxForWin11(Design_RbtnNoHeader)

    End Sub

End Class
