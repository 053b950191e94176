' Checks that the update dialog's error-log button opens the log as a modal window and resets the
' button's colour. A modal dialog blocks the click until it closes, so a WinForms timer polls the
' open forms, records that the log was shown modally, and closes it to let the click return.
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Xunit

''' <summary>062's update dialog shows its log modally from the error-log button and stops the button blinking.</summary>
Public Class ErrorLogTests
    <Fact>
    Public Sub ErrorLogButton_ShowsTheLogModally()
        Dim oIds As ObjectIdCollection = ItemIDTests.ThreeValves()
        HyDrawCAD_RefreshProperties.frmUpdateProperties.SetResourceManager(New VestLocalization.ResManager)
        Dim oForm As New HyDrawCAD_RefreshProperties.frmUpdateProperties(oIds)
        oForm.Show()
        Dim oButton As Button = oForm.Controls.Find("BtnErrorLog", True)(0)
        ' Starting from the highlight colour means the reset to SystemColors.Control can be seen
        ' afterwards.
        oButton.BackColor = Drawing.SystemColors.Highlight
        Dim Shown As Boolean = False
        ' A Windows Forms timer ticks on the UI thread's message loop, which a modal dialog keeps
        ' pumping, so ticks arrive every 100 ms while the click is still blocked.
        Dim oTimer As New Timer With {.Interval = 100}
        AddHandler oTimer.Tick, Sub()
                                    For Each oOpen As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                        If TypeOf oOpen Is HyDrawCAD_RefreshProperties.FErrorLog AndAlso oOpen.Modal Then Shown = True : oOpen.Close()
                                    Next
                                End Sub
        oTimer.Start()
        ' OnClick is protected, so reflection raises Click by the same path as a real click. The
        ' call returns only after the timer has closed the log.
        oButton.GetType().GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(oButton, {EventArgs.Empty})
        oTimer.Stop()
        Assert.True(Shown)
        Assert.Equal(Drawing.SystemColors.Control, oButton.BackColor)
    End Sub
End Class
