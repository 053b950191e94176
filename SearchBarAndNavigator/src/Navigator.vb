Imports System.Windows
Imports System.Windows.Controls

''' <summary>The text of the search box after a change.</summary>
Public Class TextChangedEventArgs
    Inherits EventArgs
    Public ReadOnly Property NewText As String
    Public Sub New(newText As String)
        Me.NewText = newText
    End Sub
End Class

''' <summary>A click on one of the bar's buttons; Text is the caption of what was clicked.</summary>
Public Class ButtonEventArgs
    Inherits EventArgs
    Public ReadOnly Property Text As String
    Public Sub New(text As String)
        Me.Text = text
    End Sub
End Class

''' <summary>
''' The Library Explorer's search bar (a WPF control hosted in an ElementHost): a search box with a
''' water mark and a clear button, and, once a folder of the bound tree is opened, a navigator line
''' with a back button and the folder's parent path.
''' </summary>
Public Class Navigator
    Inherits UserControl

    Public Event SearchBoxTextChanged As EventHandler(Of TextChangedEventArgs)
    Public Event ClearClick As EventHandler(Of ButtonEventArgs)
    Public Event NavigatorBackButtonClick As EventHandler(Of ButtonEventArgs)
    Public Event ParentLabelClick As EventHandler(Of ButtonEventArgs)

    Private ReadOnly txtSearch As New TextBox
    Private ReadOnly lblWaterMark As New TextBlock
    Private ReadOnly btnClear As New Button With {.Content = "X"}
    Private ReadOnly btnBack As New Button With {.Content = "<"}
    Private ReadOnly lblParent As New Button
    Private ReadOnly searchPanel As New StackPanel With {.Orientation = Orientation.Horizontal}
    Private ReadOnly navigatorPanel As New StackPanel With {.Orientation = Orientation.Horizontal, .Visibility = Visibility.Collapsed}
    Private oTreeView As System.Windows.Forms.TreeView

    Public Sub New()
        ' The water mark lies over the search box (a Grid's children share its one cell).
        Dim oSearchBox As New Grid
        oSearchBox.Children.Add(txtSearch)
        oSearchBox.Children.Add(lblWaterMark)
        searchPanel.Children.Add(oSearchBox)
        searchPanel.Children.Add(btnClear)
        navigatorPanel.Children.Add(btnBack)
        navigatorPanel.Children.Add(lblParent)
        Dim oRoot As New StackPanel
        oRoot.Children.Add(searchPanel)
        oRoot.Children.Add(navigatorPanel)
        Content = oRoot

        AddHandler txtSearch.TextChanged, Sub(s, e)
                                              lblWaterMark.Visibility = If(txtSearch.Text = "", Visibility.Visible, Visibility.Hidden)
                                              RaiseEvent SearchBoxTextChanged(Me, New TextChangedEventArgs(txtSearch.Text))
                                          End Sub
        AddHandler btnClear.Click, Sub(s, e)
                                       ClearTextBox()
                                       RaiseEvent ClearClick(Me, New ButtonEventArgs(""))
                                   End Sub
        AddHandler btnBack.Click, Sub(s, e)
                                      ShowSearchBar()
                                      RaiseEvent NavigatorBackButtonClick(Me, New ButtonEventArgs(CStr(lblParent.Content)))
                                  End Sub
        AddHandler lblParent.Click, Sub(s, e)
                                        ShowSearchBar()
                                        RaiseEvent ParentLabelClick(Me, New ButtonEventArgs(CStr(lblParent.Content)))
                                    End Sub
    End Sub

    ''' <summary>The tree whose opened folder the navigator line shows (back button and the path up to it).</summary>
    Public Sub SetTreeView(ByVal oTree As System.Windows.Forms.TreeView)
        If oTreeView IsNot Nothing Then RemoveHandler oTreeView.AfterSelect, AddressOf TreeAfterSelect
        oTreeView = oTree
        AddHandler oTreeView.AfterSelect, AddressOf TreeAfterSelect
    End Sub

    Private Sub TreeAfterSelect(sender As Object, e As System.Windows.Forms.TreeViewEventArgs)
        If e.Node Is Nothing Then Exit Sub
        lblParent.Content = If(e.Node.Parent Is Nothing, e.Node.Text, e.Node.Parent.FullPath & " > " & e.Node.Text)
        searchPanel.Visibility = Visibility.Collapsed
        navigatorPanel.Visibility = Visibility.Visible
    End Sub

    Public Sub SetWaterMark(ByVal text As String)
        lblWaterMark.Text = text
    End Sub

    ''' <summary>Shows the search box and hides the navigator line.</summary>
    Public Sub ShowSearchBar()
        navigatorPanel.Visibility = Visibility.Collapsed
        searchPanel.Visibility = Visibility.Visible
    End Sub

    Public Sub ClearTextBox()
        txtSearch.Text = ""
    End Sub
End Class
