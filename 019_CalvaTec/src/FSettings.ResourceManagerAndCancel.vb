Partial Friend Class FSettings
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Public on a member of a Friend class still keeps it inside this assembly, so these text
    ''' boxes are no more widely reachable than the Friend fields around them.
    ''' </summary>
    Public WithEvents TextMDCommon As Windows.Forms.TextBox
    Public WithEvents TextMDInch As Windows.Forms.TextBox
    Public WithEvents TextMDMM As Windows.Forms.TextBox
    Public WithEvents TextMDToolPath As Windows.Forms.TextBox
    Public WithEvents MDToolPathBrowse As Windows.Forms.Button
    ''' <summary>
    ''' OperatorType is Public while the other grid columns are Friend, so it is the only column
    ''' named here that is declared for access beyond the form's own members.
    ''' </summary>
    Public WithEvents OperatorType As Windows.Forms.DataGridViewComboBoxColumn

    ''' <summary>
    ''' Because the method is Shared, it sets resManager for the class itself, so it can run before
    ''' any FSettings exists, and every dialog opened afterwards uses the same manager until it is
    ''' set again.
    ''' </summary>
    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        '==============================
        'Objective: Set Resource Manager for Localization of the Form Texts 
        '==============================

        resManager = oResourceManager

    End Sub


    ''' <summary>
    ''' Cancel writes no values and only sets the result, so the caller sees Cancel whatever the
    ''' user changed on the pages.
    ''' </summary>
    Private Sub ButtCancel_Click(sender As System.Object, e As System.EventArgs) Handles ButtCancel.Click

        '==============================
        'Objective: Handles Cancel button Click 
        '==============================

        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        ' Setting DialogResult alone closes a modal dialog but not a modeless one, so Close is
        ' also called to shut the form either way.
        Me.Close()
    End Sub
End Class
