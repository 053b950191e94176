' Implements a split export button. The main button raises whichever of two export events was
' chosen last, and a context menu below it lets the user change that choice. On Loaded the menu is
' built from two panels, each an icon plus a styled button, and the WithEvents fields holding
' those controls connect them to the click and hover handlers. Choosing a menu entry stores the
' mode in IsExportAllSelected, closes the menu, redraws the caption and icon through the
' MouseLeave handler, and raises the matching event at once. Unloaded closes the menu and drops
' it, so the next Loaded builds a fresh one.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Effects
Partial Public Class ExportCavityDropDown
    ''' <summary>
    ''' Both events are raised from the main button and from the menu entries, so a subscriber
    ''' cannot tell which of the two triggered it.
    ''' </summary>
    Public Event ExportAllClicled()
    Public Event ExportSelectedClicled()

    ''' <summary>
    ''' Starts as True, so before any choice is made the main button shows "Export All" and raises
    ''' ExportAllClicled.
    ''' </summary>
    Private IsExportAllSelected As Boolean = True

    ''' <summary>
    ''' Because these are WithEvents fields, assigning a new Button moves the Handles subscriptions
    ''' onto the new instance. After each menu rebuild the click handlers react only to the current
    ''' buttons.
    ''' </summary>
    Private WithEvents ExportAllBtn As Button
    Private WithEvents ExportSelectedBtn As Button
    Private oContextMenu As ContextMenu

    ''' <summary>
    ''' The same WithEvents rewiring applies here, so the hover handlers follow the panels created
    ''' by the latest rebuild.
    ''' </summary>
    Private WithEvents ExportAllPnl As StackPanel
    Private WithEvents ExportSelectedPnl As StackPanel
    Private WithEvents ExportAllImg As Image
    Private WithEvents ExportSelectedImg As Image

    ''' <summary>
    ''' The B paths are shown in the resting state with black text, and the W paths in the hovered
    ''' state with white text. The MouseEnter and MouseLeave handlers swap between each pair.
    ''' </summary>
    Dim strUriSaveB As String = "Icon/ExportDark.ico"
    Dim strUriSaveAsB As String = "Icon/ExportDark.ico"
    Dim strUriSaveW As String = "Icon/ExportLight.ico"
    Dim strUriSaveAsW As String = "Icon/ExportLight.ico"

    'Click button that open the Dropdown menu, but can be clicked and replace by the dropdown
    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        ' Opening the menu lets the user pick a mode, and the entry's click handler then closes it
        ' again.
        oContextMenu.IsOpen = True
    End Sub

    ''' <summary>
    ''' Builds a plainer menu of bare buttons sized to Me.Width. Loaded calls
    ''' AddSubMenusToContextMenu2 instead.
    ''' </summary>
    Private Sub AddSubMenusToContextMenu()

        If oContextMenu Is Nothing Then
            oContextMenu = New ContextMenu
        End If
        ' Clearing before adding keeps repeated builds from stacking duplicate entries in the same
        ' menu.
        Try
            oContextMenu.Items.Clear()
        Catch ex As Exception

        End Try
        'Build each sub-menu entries with items
        ExportAllBtn = New Button
        ExportAllBtn.Content = "Export All"
        ExportAllBtn.Style = FindResource("MLMButton")
        ExportAllBtn.Width = Me.Width
        ExportAllBtn.Height = 30
        ExportAllBtn.HorizontalContentAlignment = HorizontalAlignment.Left
        ExportAllBtn.Background = Brushes.White
        ExportAllBtn.FontSize = 14

        ExportSelectedBtn = New Button
        ExportSelectedBtn.Content = "Export"
        ExportSelectedBtn.Style = FindResource("MLMButton")
        ExportSelectedBtn.Width = Me.Width
        ExportSelectedBtn.Height = 30
        ExportSelectedBtn.HorizontalContentAlignment = HorizontalAlignment.Left
        ExportSelectedBtn.Background = Brushes.White
        ExportSelectedBtn.FontSize = 14

        'Add sub-menu entries to the context menu
        oContextMenu.Items.Add(ExportAllBtn)
        oContextMenu.Items.Add(ExportSelectedBtn)

    End Sub

    ''' <summary>
    ''' Reuses the existing menu if there is one and otherwise creates it. Each entry is a
    ''' horizontal panel holding an icon and a button, sized to the control's rendered ActualWidth.
    ''' </summary>
    Private Sub AddSubMenusToContextMenu2()

        If oContextMenu Is Nothing Then
            oContextMenu = New ContextMenu
        End If
        Try
            oContextMenu.Items.Clear()
        Catch ex As Exception

        End Try
        oContextMenu.Style = Me.FindResource("ContextStyle1")
        'Build each sub-menu entries with items
        If ExportAllPnl IsNot Nothing Then
            ExportAllPnl.Children.Clear()
            ExportAllPnl = Nothing
        End If

        ExportAllPnl = New StackPanel
        ExportAllPnl.Orientation = Orientation.Horizontal
        ExportAllPnl.Width = Me.ActualWidth
        ExportAllImg = New Image
        ExportAllImg.Width = 30
        ExportAllImg.Height = 30
        ExportAllImg.Source = New System.Windows.Media.Imaging.BitmapImage(New Uri(strUriSaveB, UriKind.Relative))
        ExportAllImg.Stretch = Stretch.Fill
        ' These later assignments win, so the icon ends up 16 by 16, and Stretch.Fill scales the
        ' bitmap into that box.
        ExportAllImg.Width = 16
        ExportAllImg.Height = 16
        ' The 16-unit icon plus margins of 7 and 7 take 30 units, which is exactly what
        ' FormatMenuButton subtracts from the button width. For a control 150 wide, the icon uses
        ' 30 and the button 120, filling the row.
        ExportAllImg.Margin = New Thickness(7, 0, 7, 0)
        ExportAllPnl.Children.Add(ExportAllImg)
        ExportAllBtn = New Button
        ExportAllBtn.Content = "Export All"
        FormatMenuButton(ExportAllBtn)
        ExportAllPnl.Children.Add(ExportAllBtn)
        ExportAllPnl.Background = Brushes.White


        If ExportSelectedPnl IsNot Nothing Then
            ExportSelectedPnl.Children.Clear()
            ExportSelectedPnl = Nothing
        End If
        ExportSelectedPnl = New StackPanel
        ExportSelectedPnl.Orientation = Orientation.Horizontal
        ExportSelectedPnl.Width = Me.ActualWidth
        ExportSelectedImg = New Image
        ExportSelectedImg.Width = 30
        ExportSelectedImg.Height = 30
        ExportSelectedImg.Source = New System.Windows.Media.Imaging.BitmapImage(New Uri(strUriSaveAsB, UriKind.Relative))
        ExportSelectedImg.Stretch = Stretch.Fill
        ExportSelectedImg.Width = 16
        ExportSelectedImg.Height = 16
        ExportSelectedImg.Margin = New Thickness(7, 0, 7, 0)
        ExportSelectedPnl.Children.Add(ExportSelectedImg)
        ExportSelectedBtn = New Button
        ExportSelectedBtn.Content = "Export"
        FormatMenuButton(ExportSelectedBtn)
        ExportSelectedPnl.Children.Add(ExportSelectedBtn)
        ExportSelectedPnl.Background = Brushes.White


        ' A margin of -5 on every side lets each panel extend 5 units past the slot the menu gives
        ' it, so its white or gray background reaches further toward the menu edges.
        ExportAllPnl.Margin = New Thickness(-5)
        ExportSelectedPnl.Margin = New Thickness(-5)
        ExportAllPnl.HorizontalAlignment = HorizontalAlignment.Left
        ExportSelectedPnl.HorizontalAlignment = HorizontalAlignment.Left

        'Add sub-menu entries to the context menu
        oContextMenu.Items.Add(ExportAllPnl)
        oContextMenu.Items.Add(ExportSelectedPnl)
        ' Opening below this control, at its width, with no padding makes the menu read as a
        ' dropdown attached to the button.
        oContextMenu.Placement = Primitives.PlacementMode.Bottom
        oContextMenu.PlacementTarget = Me
        oContextMenu.Width = Me.ActualWidth
        oContextMenu.Padding = New Thickness(0, 0, 0, 0)
        oContextMenu.Margin = New Thickness(0, 0, 0, 0)
        oContextMenu.BorderBrush = Brushes.LightGray
        oContextMenu.HasDropShadow = False
        oContextMenu.HorizontalContentAlignment = HorizontalAlignment.Left
    End Sub

    ''' <summary>
    ''' Gives a menu-entry button the MLMButton2 style; FindResource throws if that resource key
    ''' cannot be found. The width leaves 30 units for the icon beside it.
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
        ' While the menu is open the click is ignored, so reaching for a menu entry does not also
        ' fire an export.
        If oContextMenu IsNot Nothing AndAlso oContextMenu.IsOpen Then
            'Do nothing, this is the drop down menu clicked
        Else
            'Do as expected, this is the button that gets replaced by the drop down that is getting clicked
            If IsExportAllSelected Then
                RaiseEvent ExportAllClicled()
            Else
                RaiseEvent ExportSelectedClicled()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The caption text is re-chosen from IsExportAllSelected on each hover, so it always names the
    ''' mode that a click would trigger.
    ''' </summary>
    Private Sub btnMain_MouseEnter(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles btnMain.MouseEnter
        If IsExportAllSelected Then
            lblCaption.Content = "Export All"
            Image1.Source = New System.Windows.Media.Imaging.BitmapImage(New Uri(strUriSaveW, UriKind.Relative))
        Else
            lblCaption.Content = "Export"
            Image1.Source = New System.Windows.Media.Imaging.BitmapImage(New Uri(strUriSaveAsW, UriKind.Relative))
        End If
        lblCaption.Foreground = Brushes.White
    End Sub

    ''' <summary>
    ''' Also called directly after a menu choice to redraw the main button for the new mode. It is
    ''' passed Nothing for e, which this handler never reads.
    ''' </summary>
    Private Sub btnMain_MouseLeave(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles btnMain.MouseLeave
        If IsExportAllSelected Then
            lblCaption.Content = "Export All"
            Image1.Source = New System.Windows.Media.Imaging.BitmapImage(New Uri(strUriSaveB, UriKind.Relative))
        Else
            lblCaption.Content = "Export"
            Image1.Source = New System.Windows.Media.Imaging.BitmapImage(New Uri(strUriSaveAsB, UriKind.Relative))
        End If
        lblCaption.Foreground = Brushes.Black
    End Sub

    ''' <summary>
    ''' Choosing an entry both remembers the mode for later main-button clicks and triggers that
    ''' export immediately.
    ''' </summary>
    Private Sub ExportAllBtn_Click(sender As Object, e As RoutedEventArgs) Handles ExportAllBtn.Click
        IsExportAllSelected = True
        If oContextMenu IsNot Nothing Then
            oContextMenu.IsOpen = False
        End If
        ' Redraws the caption and dark icon so the main button reflects the newly chosen mode.
        btnMain_MouseLeave(btnMain, Nothing)
        ' --------------
        ' Inform of the selected choice
        ' --------------
        RaiseEvent ExportAllClicled()
    End Sub

    Private Sub ExportSelectedBtn_Click(sender As Object, e As RoutedEventArgs) Handles ExportSelectedBtn.Click
        ' False makes later main-button clicks raise ExportSelectedClicled and show "Export".
        IsExportAllSelected = False
        If oContextMenu IsNot Nothing Then
            oContextMenu.IsOpen = False
        End If
        btnMain_MouseLeave(btnMain, Nothing)
        RaiseEvent ExportSelectedClicled()
    End Sub

    ''' <summary>
    ''' The whole row, both panel and button, turns gray with a light icon; the matching MouseLeave
    ''' restores white and the dark icon.
    ''' </summary>
    Private Sub ExportAllPnl_MouseEnter(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles ExportAllPnl.MouseEnter
        ExportAllBtn.Background = Brushes.Gray
        ExportAllPnl.Background = Brushes.Gray
        ExportAllBtn.Foreground = Brushes.White
        ExportAllImg.Source = New System.Windows.Media.Imaging.BitmapImage(New Uri(strUriSaveW, UriKind.Relative))
    End Sub

    Private Sub ExportAllPnl_MouseLeave(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles ExportAllPnl.MouseLeave
        ExportAllBtn.Background = Brushes.White
        ExportAllPnl.Background = Brushes.White
        ExportAllBtn.Foreground = Brushes.Black
        ExportAllImg.Source = New System.Windows.Media.Imaging.BitmapImage(New Uri(strUriSaveB, UriKind.Relative))
    End Sub

    ''' <summary>
    ''' This uses the same highlight scheme as the Export All row, with this entry's icon pair.
    ''' </summary>
    Private Sub ExportSelectedPnl_MouseEnter(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles ExportSelectedPnl.MouseEnter
        ExportSelectedBtn.Background = Brushes.Gray
        ExportSelectedPnl.Background = Brushes.Gray
        ExportSelectedBtn.Foreground = Brushes.White
        ExportSelectedImg.Source = New System.Windows.Media.Imaging.BitmapImage(New Uri(strUriSaveAsW, UriKind.Relative))
    End Sub

    Private Sub ExportSelectedPnl_MouseLeave(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles ExportSelectedPnl.MouseLeave
        ExportSelectedBtn.Background = Brushes.White
        ExportSelectedPnl.Background = Brushes.White
        ExportSelectedBtn.Foreground = Brushes.Black
        ExportSelectedImg.Source = New System.Windows.Media.Imaging.BitmapImage(New Uri(strUriSaveAsB, UriKind.Relative))
    End Sub

    Private Sub UserControl1_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Runs on every Loaded. Layout has happened by then, so the ActualWidth values used for
        ' sizing match the rendered control.
        AddSubMenusToContextMenu2()
    End Sub

    Private Sub UserControl1_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        If oContextMenu IsNot Nothing Then
            oContextMenu.IsOpen = False
            ' Dropping the reference makes the next Loaded create a new ContextMenu rather than
            ' reuse this one.
            oContextMenu = Nothing
        End If
    End Sub
End Class
