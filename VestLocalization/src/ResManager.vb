Imports System.Globalization
Imports System.Resources

''' <summary>
''' The product's string table: the texts every part shows, looked up by key in the
''' project's own English resource file (Strings.restext).
''' </summary>
Public Class ResManager

    Private Shared ReadOnly oResources As New ResourceManager("VestLocalization.Strings", GetType(ResManager).Assembly)

    Public Sub New()
    End Sub

    ''' <summary>The text of a key; a key the file lacks comes back as the key itself.</summary>
    Public Function GetString(ByVal key As String) As String
        If String.IsNullOrEmpty(key) Then Return String.Empty
        Dim text As String = Nothing
        Try
            text = oResources.GetString(key, GetCurrentCulture())
        Catch ex As MissingManifestResourceException
        End Try
        If text Is Nothing Then Return key
        Return text
    End Function

    Public Function GetCurrentCulture() As CultureInfo
        Return CultureInfo.CurrentUICulture
    End Function

    Public Function GetEnCurrentCulture() As CultureInfo
        Return CultureInfo.GetCultureInfo("en-US")
    End Function

    ''' <summary>
    ''' Sets the text of each control (and of the controls it holds) that the file names as
    ''' "formKey_ControlName"; the others keep their designer text.
    ''' </summary>
    Public Sub UpdateFromResourceFile(ByVal controls As Control.ControlCollection, ByVal formKey As String)
        If controls Is Nothing Then Return
        For Each oControl As Control In controls
            Dim text As String = LookUp(formKey & "_" & oControl.Name)
            If text IsNot Nothing Then oControl.Text = text
            UpdateFromResourceFile(oControl.Controls, formKey)
        Next
    End Sub

    ''' <summary>Sets the tool tip of each control that the file names as "ControlName_ToolTip".</summary>
    Public Sub UpdateToolTipFromResourseFile(ByVal controls As Control.ControlCollection, ByVal toolTip As ToolTip)
        If controls Is Nothing OrElse toolTip Is Nothing Then Return
        For Each oControl As Control In controls
            Dim text As String = LookUp(oControl.Name & "_ToolTip")
            If text IsNot Nothing Then toolTip.SetToolTip(oControl, text)
            UpdateToolTipFromResourseFile(oControl.Controls, toolTip)
        Next
    End Sub

    ''' <summary>
    ''' Sets the text of each menu item (and of the items under it) that the file names by the
    ''' item's name; the others keep their designer text.
    ''' </summary>
    Public Sub UpdateContexControls(ByVal menu As ToolStrip)
        If menu Is Nothing Then Return
        UpdateMenuItems(menu.Items)
    End Sub

    Private Sub UpdateMenuItems(ByVal items As ToolStripItemCollection)
        For Each oItem As ToolStripItem In items
            Dim text As String = LookUp(oItem.Name)
            If text IsNot Nothing Then oItem.Text = text
            If TypeOf oItem Is ToolStripDropDownItem Then UpdateMenuItems(CType(oItem, ToolStripDropDownItem).DropDownItems)
        Next
    End Sub

    Private Function LookUp(ByVal key As String) As String
        Try
            Return oResources.GetString(key, GetCurrentCulture())
        Catch ex As MissingManifestResourceException
            Return Nothing
        End Try
    End Function

End Class
