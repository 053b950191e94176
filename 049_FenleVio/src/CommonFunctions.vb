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

    ''' <summary>Half of pi, and pi.</summary>
    Public Const HalfPI As Double = Math.PI / 2
    Public Const Pi As Double = Math.PI

    ''' <summary>A length in the unit as metres, and back.</summary>
    Public Function ChangeValueInInternalUnit(ByVal dValue As Double, ByVal nLengthUnit As swLengthUnit_e) As Double
        Return New Utility().ChangeValueInInternalUnit(dValue, nLengthUnit)
    End Function

    Public Function GetValueFromInternalUnit(ByVal dValue As Double, ByVal nLengthUnit As swLengthUnit_e) As Double
        Return New Utility().GetValueFromInternalUnit(dValue, nLengthUnit)
    End Function

    ''' <summary>A value (text or number) as a number; text that is no number gives 0.</summary>
    Public Function CDouble(ByVal vValue As Object) As Double
        If vValue Is Nothing OrElse IsDBNull(vValue) Then Return 0
        Return EvaluateToDoubleT(CStr(vValue))
    End Function

    ''' <summary>The distance of two points.</summary>
    Public Function GetDistanceBetweenPoints(ByVal oPoint1 As MathPoint, ByVal oPoint2 As MathPoint) As Double
        Return CType(oPoint1.Subtract(oPoint2), MathVector).GetLength()
    End Function

    ''' <summary>The side of the block (A to F) that the face looks to.</summary>
    Public Function DecideFaceSide(ByVal oFace As Face2) As String
        Return Variables_functions.DecideFaceSide(oFace)
    End Function

    Public Function DecideActualFaceSide(ByVal oFace As Face2) As String
        Return Variables_functions.DecideFaceSide(oFace)
    End Function

    ''' <summary>True when the face looks straight along an axis of the block (a flat side face).</summary>
    Public Function DecideFlatFaceSide(ByVal oFace As Face2) As Boolean
        If oFace Is Nothing Then Return False
        Dim dNormal() As Double = oFace.Normal
        Return dNormal.Any(Function(v) Math.Abs(Math.Abs(v) - 1) < 0.000001)
    End Function

    Public Function GetNearestPointOnFace(ByVal swMathUtil As MathUtility, ByVal oFace As Face2, ByVal X As Double, ByVal Y As Double, ByVal Z As Double) As MathPoint
        Return Variables_functions.GetNearestPointOnFace(swMathUtil, oFace, X, Y, Z)
    End Function

    ''' <summary>True when the side (A to F) is among the preferred faces (A=1, B=2, ... F=32); no or all faces preferred is every side.</summary>
    Public Function IsOnPreferredFace(ByVal strFace As String, ByVal vPreferredFaces As Object) As Boolean
        Dim nFaces As Integer = CInt(Val(vPreferredFaces))
        If nFaces <= 0 OrElse nFaces >= 63 OrElse strFace.Trim() = "" Then Return True
        Dim nSide As Integer = "ABCDEF".IndexOf(strFace.Trim())
        Return nSide >= 0 AndAlso (nFaces And (1 << nSide)) <> 0
    End Function

    ''' <summary>The preferred faces as their letters ("A, C").</summary>
    Public Function PreferredFaces(ByVal vPreferredFaces As Object) As String
        Dim nFaces As Integer = CInt(Val(vPreferredFaces))
        Return String.Join(", ", Enumerable.Range(0, 6).Where(Function(i) (nFaces And (1 << i)) <> 0).Select(Function(i) "ABCDEF"(i).ToString()))
    End Function

    ''' <summary>The offset of an undercut from its cavity's centre.</summary>
    Public Function GetUnderOffset(ByVal oUndercut As CavityData, ByVal nLengthUnit As swLengthUnit_e) As String
        Return oUndercut.CenterOffset
    End Function

    ''' <summary>The faces of a bolt-hole group feature, each once.</summary>
    Public Function GetUniqueCavitiesFaceFromGroupBHFeature(ByVal swApp As SldWorks, ByVal oFeature As Feature) As Collection
        Dim col As New Collection
        If oFeature Is Nothing OrElse oFeature.GetFaces() Is Nothing Then Return col
        For Each oFace As Face2 In oFeature.GetFaces()
            If Not col.Cast(Of Object)().Contains(oFace) Then col.Add(oFace)
        Next
        Return col
    End Function

    ''' <summary>Writes a value into the first attribute of the feature (as GetStoredVirtualCavAttribute reads it); False when it has no such parameter.</summary>
    Public Function SetVirtualCavAttribute(ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2, ByVal oFeature As Feature, ByVal strAttName As String, ByVal strValue As String) As Boolean
        Dim oSubFeature As Feature = oFeature.GetFirstSubFeature()
        While oSubFeature IsNot Nothing
            If oSubFeature.GetTypeName2() = "Attribute" Then
                Dim oParameter As Parameter = CType(oSubFeature.GetSpecificFeature2(), SolidWorks.Interop.sldworks.Attribute).GetParameter(strAttName)
                Return oParameter IsNot Nothing AndAlso oParameter.SetStringValue2(strValue, swInConfigurationOpts_e.swAllConfiguration, "")
            End If
            oSubFeature = oSubFeature.GetNextSubFeature()
        End While
        Return False
    End Function

    ''' <summary>The cavity of the part with that ID; Nothing when there is none.</summary>
    Public Function GetCavityDataWithGUID(ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2, ByVal strCavityID As String) As CavityData
        Return New LayoutVariables(swApp, oDoc).GetCavityDataWithGUID(swApp, oDoc, strCavityID)
    End Function

    ''' <summary>The manifold the part was made from (custom property ManifoldData, XML); "" when none.</summary>
    Public Function GetStoredManifoldDataHI(ByVal oDoc As ModelDoc2) As String
        Return oDoc.CustomInfo2("", "ManifoldData")
    End Function

End Module

''' <summary>
''' A list item with a key and the text shown for it.
''' </summary>
Public Class CKeyValuePair
    Public Key As Object
    Public Value As Object

    Public Overrides Function ToString() As String
        Return CStr(Value)
    End Function
End Class
