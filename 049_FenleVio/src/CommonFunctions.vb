Option Strict Off
Option Explicit On

Imports System.Globalization
Imports System.Runtime.InteropServices
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports VESTReadCavityData985.Extensions.classes

''' <summary>
''' Helpers the slot and undercut dialogs share: text and key handling, selection filters, dialog
''' placement and a few cavity rules.
''' </summary>
Public Module CommonFunctions

    ''' <summary>The last key pressed in a dialog and whether Shift was up, read by the KeyUp handlers.</summary>
    Public KeyPressKeyCode As Keys
    Public notShift As Boolean = True
    ''' <summary>The SolidWorks frame window that dialogs are owned by.</summary>
    Public swAppFrameHwnd As IntPtr

    <DllImport("user32.dll")>
    Public Function SetForegroundWindow(ByVal hWnd As Integer) As Boolean
    End Function

    ''' <summary>Upper case without regard to culture; Nothing gives "".</summary>
    Public Function UCaseN(ByVal strText As String) As String
        If strText Is Nothing Then Return ""
        Return strText.ToUpperInvariant()
    End Function

    ''' <summary>A number stored with "." or "," written with the decimal separator of the current culture.</summary>
    Public Function ConvertToCurrentDecimalSeperator(ByVal strValue As String) As String
        If strValue Is Nothing Then Return ""
        Return New Utility().ConvertToCurrentDecimalSeperator(strValue)
    End Function

    ''' <summary>A value as a number, after trimming; text that is no number gives 0.</summary>
    Public Function EvaluateToDoubleT(ByVal strValue As String) As Double
        If strValue Is Nothing Then Return 0
        Return EvaluateToDouble(strValue.Trim())
    End Function

    ''' <summary>A diameter or depth rounded to the depth precision of the part.</summary>
    Public Function GetRoundedOffDia(ByVal strValue As String) As String
        Return Math.Round(EvaluateToDoubleT(strValue), nDecimalDepth).ToString()
    End Function

    ''' <summary>
    ''' The alpha angle of an undercut is stored from the parent cavity's own alpha angle, so
    ''' this is the angle that turns one into the other.
    ''' </summary>
    Public Function GetAlphaAngleCorrectonValue(ByVal oCavity As CavityData) As Double
        Return EvaluateToDoubleT(oCavity.AngleAlpha)
    End Function

    ''' <summary>The port of the parent cavity that an undercut of that depth and height lies in; -1 for none.</summary>
    Public Function GetParentCavityPortIndexForUCV1(ByVal oCavity As CavityData, ByVal UCDepth As Double, ByVal UCHeight As Double, ByVal bRoundOff As Boolean, ByVal nLengthUnit As swLengthUnit_e) As Int16
        Return GetParentCavityPortIndexofUC(oCavity, UCDepth, UCHeight, CShort(nDecimalDepth))
    End Function

    Public Function GetStoredVirtualCavAttribute(ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2, ByRef oFeature As Object, ByVal strAttName As String) As String
        Return New RalvoDor.CLockCheck().GetStoredVirtualCavAttribute(swApp, oDoc, oFeature, strAttName)
    End Function

    ''' <summary>Only features (cavities) can be picked while a dialog waits for a cavity.</summary>
    Public Sub SetCavitySelectionFilters(ByVal swApp As SldWorks)
        swApp.SetSelectionFilter(swSelectType_e.swSelBODYFEATURES, True)
        swApp.SetSelectionFilter(swSelectType_e.swSelFACES, True)
        swApp.SetApplySelectionFilter(True)
    End Sub

    Public Sub SetFeatureSelectionFilters(ByVal swApp As SldWorks)
        swApp.SetSelectionFilter(swSelectType_e.swSelBODYFEATURES, True)
        swApp.SetApplySelectionFilter(True)
    End Sub

    Public Sub ResetSelectionFilters(ByVal swApp As SldWorks)
        swApp.SetSelectionFilter(swSelectType_e.swSelBODYFEATURES, False)
        swApp.SetSelectionFilter(swSelectType_e.swSelFACES, False)
        swApp.SetApplySelectionFilter(False)
    End Sub

    ''' <summary>Places a dialog at the top left (or right) corner of the SolidWorks window.</summary>
    Public Sub SetDialogPosition(ByVal oForm As Form, ByVal swApp As SldWorks, ByVal bTop As Boolean, ByVal bRight As Boolean)
        Dim oArea As Rectangle = Screen.PrimaryScreen.WorkingArea
        oForm.StartPosition = FormStartPosition.Manual
        oForm.Location = New Point(If(bRight, oArea.Right - oForm.Width, oArea.Left), If(bTop, oArea.Top, oArea.Bottom - oForm.Height))
    End Sub

    Public Sub UpdatedSolidworksGraphicRedraw(ByVal oModel As ModelDoc2)
        oModel.GraphicsRedraw2()
    End Sub

    ''' <summary>Windows 11 draws button-like check boxes flat; they are given the standard look.</summary>
    Public Sub ChangeAppearanceOfCheckBoxForWin11(ByVal oCheckBox As CheckBox)
        If Environment.OSVersion.Platform = PlatformID.Win32NT AndAlso Environment.OSVersion.Version.Build >= 22000 Then
            oCheckBox.FlatStyle = FlatStyle.Standard
        End If
    End Sub

    ''' <summary>True when the key must be refused in a whole-number field (anything but digits and editing keys).</summary>
    Public Function IntFeild_onkeyPress(ByVal KeyChar As Char, ByVal oTextBox As TextBox) As Boolean
        Return Not (Char.IsDigit(KeyChar) OrElse Char.IsControl(KeyChar))
    End Function

    ''' <summary>
    ''' Lets a text box take only a number: digits, one decimal separator, at most nDecimals
    ''' decimals, and a leading minus where negatives are allowed.
    ''' </summary>
    Public Sub ProcessTextBoxForNumericValueNew(ByVal oTextBox As TextBox, ByVal e As KeyPressEventArgs, ByVal nDecimals As Integer, ByVal bAllowNegative As Boolean)
        If Char.IsControl(e.KeyChar) Then Exit Sub
        Dim strSeparator As String = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        Dim strNew As String = oTextBox.Text.Remove(oTextBox.SelectionStart, oTextBox.SelectionLength).Insert(oTextBox.SelectionStart, e.KeyChar)
        Dim strPattern As String = "^" & If(bAllowNegative, "-?", "") & "\d*(" & Text.RegularExpressions.Regex.Escape(strSeparator) & "\d{0," & nDecimals & "})?$"
        If Not Text.RegularExpressions.Regex.IsMatch(strNew, strPattern) Then e.Handled = True
    End Sub

    ''' <summary>Compares names such as "P2" and "P10" by their text and then by the number in them.</summary>
    Public Function IsGreaterInPosition(ByVal strFirst As String, ByVal strSecond As String) As Boolean
        Dim strPrefix1 As String = strFirst.TrimEnd("0123456789".ToCharArray())
        Dim strPrefix2 As String = strSecond.TrimEnd("0123456789".ToCharArray())
        If strPrefix1 <> strPrefix2 Then Return String.Compare(strPrefix1, strPrefix2, StringComparison.OrdinalIgnoreCase) > 0
        Return Val(strFirst.Substring(strPrefix1.Length)) > Val(strSecond.Substring(strPrefix2.Length))
    End Function

    ''' <summary>True when a port of any cavity of the part carries the net.</summary>
    Public Function NetNameUsedInManifold(ByVal oDoc As ModelDoc2, ByVal strNetName As String) As Boolean
        Dim oFeature As Feature = oDoc.FirstFeature()
        While oFeature IsNot Nothing
            Dim oCavity As New CavityData(Nothing, oFeature, oDoc, swLengthUnit_e.swMM)
            If oCavity.PrepareCavityForRead() Then
                For nPort As Integer = 1 To oCavity.NumberOfPorts
                    If UCaseN(oCavity.GetPortNetName(nPort)) = UCaseN(strNetName) Then Return True
                Next
            End If
            oFeature = oFeature.GetNextFeature()
        End While
        Return False
    End Function

End Module
