' Implements a split save control that remembers whether Save or Save As was last chosen, and
' raises the matching event when its main button is clicked. When the control loads, it builds a
' context menu with one row per choice, each row an icon beside a button, placed under the control
' and sized to its measured width. Picking a row stores the choice, closes the menu, refreshes the
' main caption and icon, and raises that row's event. Unloading closes and discards the menu, so
' the next load rebuilds it.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

Public Class SaveAsDropDown

    Public Event SaveClicled()
    Public Event SaveAsClicled()
    ''' <summary>
    ''' Starts True, so until the user picks from the menu, the main button raises SaveClicled and
    ''' shows the Save caption and icon.
    ''' </summary>
    Private IsSaveSelected As Boolean = True

    ''' <summary>
    ''' These fields are WithEvents, so each time a builder assigns a new Button or StackPanel here,
    ''' the Handles clauses below move to the new instance.
    ''' </summary>
    Private WithEvents SaveMenuBtn As Button
    Private WithEvents SaveAsMenuBtn As Button

    Private oContextMenu As ContextMenu

    Private WithEvents SaveMenuPnl As StackPanel
    Private WithEvents SaveAsMenuPnl As StackPanel

    Private WithEvents SaveMenuImg As Image
    Private WithEvents SaveAsMenuImg As Image

    ''' <summary>
    ''' The B icons go with black text on a white background, and the W icons go with white text on
    ''' the hover background.
    ''' </summary>
    Private strUriSaveB As String = "Icon/SaveB.ico"
    Private strUriSaveAsB As String = "Icon/SaveAsB.ico"
    Private strUriSaveW As String = "Icon/SaveW.ico"
    Private strUriSaveAsW As String = "Icon/SaveAsW.ico"

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        ' This requires the menu to exist already. It is built on Loaded and set to Nothing on
        ' Unloaded.
        oContextMenu.IsOpen = True
    End Sub

    Private Sub AddSubMenusToContextMenu()
        If oContextMenu Is Nothing Then
            oContextMenu = New ContextMenu
        End If
        'Clear the existing menu items
        Try
            ' Clearing first lets this builder run again without leaving duplicate rows.
            oContextMenu.Items.Clear()
        Catch ex As Exception
        End Try

        SaveMenuBtn = New Button
        SaveMenuBtn.Content = "Save"
        SaveMenuBtn.Style = Me.FindResource("MLMButton")
        ' This copies the declared Width rather than the measured ActualWidth that the other
        ' builder uses.
        SaveMenuBtn.Width = Me.Width
        SaveMenuBtn.Height = 30
        SaveMenuBtn.HorizontalContentAlignment = HorizontalAlignment.Left
        SaveMenuBtn.Background = Brushes.White
        SaveMenuBtn.FontSize = 14

        SaveAsMenuBtn = New Button
        SaveAsMenuBtn.Content = "Save As"
        SaveAsMenuBtn.Style = Me.FindResource("MLMButton")
        SaveAsMenuBtn.Width = Me.Width
        SaveAsMenuBtn.Height = 30
        SaveAsMenuBtn.HorizontalContentAlignment = HorizontalAlignment.Left
        SaveAsMenuBtn.Background = Brushes.White
        SaveAsMenuBtn.FontSize = 14

        oContextMenu.Items.Add(SaveMenuBtn)
        oContextMenu.Items.Add(SaveAsMenuBtn)

    End Sub

    Private Sub AddSubMenusToContextMenu2()
        If oContextMenu Is Nothing Then
            oContextMenu = New ContextMenu
        End If
        'Clear the existing menu items
        Try
            oContextMenu.Items.Clear()
        Catch ex As Exception
        End Try
        ' The style is looked up through the control's resources, so a missing key fails here when
        ' the control loads.
        oContextMenu.Style = Me.FindResource("ContextStyle1")

        If SaveMenuPnl IsNot Nothing Then
            SaveMenuPnl.Children.Clear()
            SaveMenuPnl = Nothing
        End If
        ' Any earlier panel is emptied first, so its image and button are no longer attached to it
        ' before the new row replaces it.
        SaveMenuPnl = New StackPanel
        SaveMenuPnl.Orientation = Orientation.Horizontal
        SaveMenuPnl.Width = Me.ActualWidth

        SaveMenuImg = New Image
        SaveMenuImg.Width = 30
        SaveMenuImg.Height = 30
        SaveMenuImg.Source = New BitmapImage(New Uri(strUriSaveB, UriKind.Relative))
        SaveMenuImg.Stretch = Stretch.None
        SaveMenuPnl.Children.Add(SaveMenuImg)

        SaveMenuBtn = New Button
        SaveMenuBtn.Content = "Save"
        ' FormatMenuButton makes the button 30 narrower than the row, which leaves space for the
        ' 30-wide icon added just before it.
        FormatMenuButton(SaveMenuBtn)
        SaveMenuPnl.Children.Add(SaveMenuBtn)
        SaveMenuPnl.Background = Brushes.White

        If SaveAsMenuPnl IsNot Nothing Then
            SaveAsMenuPnl.Children.Clear()
            SaveAsMenuPnl = Nothing
        End If
        SaveAsMenuPnl = New StackPanel
        SaveAsMenuPnl.Orientation = Orientation.Horizontal
        SaveAsMenuPnl.Width = Me.ActualWidth

        SaveAsMenuImg = New Image
        SaveAsMenuImg.Width = 30
        SaveAsMenuImg.Height = 30
        SaveAsMenuImg.Source = New BitmapImage(New Uri(strUriSaveAsB, UriKind.Relative))
        SaveAsMenuImg.Stretch = Stretch.None
        SaveAsMenuPnl.Children.Add(SaveAsMenuImg)

        SaveAsMenuBtn = New Button
        SaveAsMenuBtn.Content = "Save As"
        FormatMenuButton(SaveAsMenuBtn)
        SaveAsMenuPnl.Children.Add(SaveAsMenuBtn)
        SaveAsMenuPnl.Background = Brushes.White

        ' A margin of -5 on every side pulls each row outward into the spacing around the menu
        ' item.
        SaveMenuPnl.Margin = New Thickness(-5)
        SaveAsMenuPnl.Margin = New Thickness(-5)
        SaveMenuPnl.HorizontalAlignment = Windows.HorizontalAlignment.Left
        SaveAsMenuPnl.HorizontalAlignment = Windows.HorizontalAlignment.Left

        oContextMenu.Items.Add(SaveMenuPnl)
        oContextMenu.Items.Add(SaveAsMenuPnl)

        oContextMenu.Placement = Primitives.PlacementMode.Bottom
        ' Anchoring the menu to the control with Bottom placement makes it open directly beneath
        ' the control, at the same measured width.
        oContextMenu.PlacementTarget = Me
        oContextMenu.Width = Me.ActualWidth
        oContextMenu.Padding = New Thickness(0, 0, 0, 0)
        oContextMenu.Margin = New Thickness(0)
        oContextMenu.BorderBrush = Brushes.LightGray
        oContextMenu.HasDropShadow = False
        oContextMenu.HorizontalContentAlignment = HorizontalAlignment.Left

    End Sub

    ''' <summary>
    ''' Example: with ActualWidth 150, the button gets width 120, and with the 30-wide icon the row
    ''' totals 150, matching the panel.
    ''' </summary>
    Private Sub FormatMenuButton(ByRef oButton As Button)
        oButton.Style = Me.FindResource("MLMButton2")
        oButton.Width = Me.ActualWidth - 30
        oButton.Height = 30
        oButton.HorizontalContentAlignment = HorizontalAlignment.Left
        oButton.Background = Brushes.White
        oButton.FontSize = 14
    End Sub

    Private Sub btnMain_Click(sender As Object, e As RoutedEventArgs) Handles btnMain.Click
        ' OrElse makes the IsOpen check run only when the menu exists. While the menu is open, a
        ' click on the main button raises no event.
        If oContextMenu Is Nothing OrElse oContextMenu.IsOpen = False Then
            If IsSaveSelected = True Then
                RaiseEvent SaveClicled()
            Else
                RaiseEvent SaveAsClicled()
            End If
        End If
    End Sub

    ''' <summary>
    ''' On hover, the main caption and icon show the currently remembered choice in white.
    ''' </summary>
    Private Sub btnMain_MouseEnter(sender As Object, e As MouseEventArgs) Handles btnMain.MouseEnter
        If IsSaveSelected = True Then
            lblCaption.Content = "Save"
            Image1.Source = New BitmapImage(New Uri(strUriSaveW, UriKind.Relative))
        Else
            lblCaption.Content = "Save As"
            Image1.Source = New BitmapImage(New Uri(strUriSaveAsW, UriKind.Relative))
        End If
        lblCaption.Foreground = Brushes.White
    End Sub

    ''' <summary>
    ''' This restores the black caption and the B icon for the remembered choice. The menu handlers
    ''' also call it to redraw after the choice changes.
    ''' </summary>
    Private Sub btnMain_MouseLeave(sender As Object, e As MouseEventArgs) Handles btnMain.MouseLeave
        If IsSaveSelected = True Then
            lblCaption.Content = "Save"
            Image1.Source = New BitmapImage(New Uri(strUriSaveB, UriKind.Relative))
        Else
            lblCaption.Content = "Save As"
            Image1.Source = New BitmapImage(New Uri(strUriSaveAsB, UriKind.Relative))
        End If
        lblCaption.Foreground = Brushes.Black
    End Sub

    Private Sub SaveMenuBtn_Click(sender As Object, e As RoutedEventArgs) Handles SaveMenuBtn.Click
        ' The flag is set before the redraw below, so the caption and icon already show Save when
        ' the event fires.
        IsSaveSelected = True
        If oContextMenu IsNot Nothing Then
            oContextMenu.IsOpen = False
        End If
        ' Passing Nothing for the event args works because this handler never reads them.
        btnMain_MouseLeave(btnMain, Nothing)
        RaiseEvent SaveClicled()
    End Sub

    Private Sub SaveAsMenuBtn_Click(sender As Object, e As RoutedEventArgs) Handles SaveAsMenuBtn.Click
        ' Stores Save As as the choice, so later clicks on the main button raise SaveAsClicled
        ' until Save is picked again.
        IsSaveSelected = False
        If oContextMenu IsNot Nothing Then
            oContextMenu.IsOpen = False
        End If
        btnMain_MouseLeave(btnMain, Nothing)
        RaiseEvent SaveAsClicled()
    End Sub

    ''' <summary>
    ''' The row panel raises these hover events, so the handlers cover the icon area as well as the
    ''' button, and highlight both together.
    ''' </summary>
    Private Sub Save_MouseEnter(sender As Object, e As MouseEventArgs) Handles SaveMenuPnl.MouseEnter
        SaveMenuBtn.Background = Brushes.Gray
        SaveMenuPnl.Background = Brushes.Gray
        SaveMenuBtn.Foreground = Brushes.White
        SaveMenuImg.Source = New BitmapImage(New Uri(strUriSaveW, UriKind.Relative))
    End Sub

    Private Sub Save_MouseLeave(sender As Object, e As MouseEventArgs) Handles SaveMenuPnl.MouseLeave
        SaveMenuBtn.Background = Brushes.White
        SaveMenuPnl.Background = Brushes.White
        SaveMenuBtn.Foreground = Brushes.Black
        SaveMenuImg.Source = New BitmapImage(New Uri(strUriSaveB, UriKind.Relative))
    End Sub

    Private Sub SaveAs_MouseEnter(sender As Object, e As MouseEventArgs) Handles SaveAsMenuPnl.MouseEnter
        SaveAsMenuBtn.Background = Brushes.Gray
        SaveAsMenuPnl.Background = Brushes.Gray
        SaveAsMenuBtn.Foreground = Brushes.White
        SaveAsMenuImg.Source = New BitmapImage(New Uri(strUriSaveAsW, UriKind.Relative))
    End Sub

    Private Sub SaveAs_MouseLeave(sender As Object, e As MouseEventArgs) Handles SaveAsMenuPnl.MouseLeave
        SaveAsMenuBtn.Background = Brushes.White
        SaveAsMenuPnl.Background = Brushes.White
        SaveAsMenuBtn.Foreground = Brushes.Black
        SaveAsMenuImg.Source = New BitmapImage(New Uri(strUriSaveAsB, UriKind.Relative))
    End Sub

    Private Sub UserControl1_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' This runs on Loaded, after layout, so ActualWidth holds the measured width that the rows
        ' and menu are sized from.
        AddSubMenusToContextMenu2()
    End Sub

    Private Sub UserControl1_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        If oContextMenu IsNot Nothing Then
            oContextMenu.IsOpen = False
            ' Setting the field to Nothing makes the next Loaded create a fresh ContextMenu
            ' instead of reusing this one.
            oContextMenu = Nothing
        End If
    End Sub
End Class
