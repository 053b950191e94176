' A WPF split drop-down button that offers two import actions: importing cavity data and importing
' a cavity from XML. Clicking the main button raises the event for the action chosen last, which
' defaults to cavity data. Choosing a context-menu item records that choice, closes the menu,
' refreshes the main caption and icon, and raises the matching event. The menu is rebuilt on
' Loaded as two horizontal icon-plus-button panels sized from the control's ActualWidth, and it is
' released on Unloaded. Hover handlers swap dark and light icons and black and white text.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
''' <summary>
''' Interaction logic for ImportCavityDropDown.xaml
''' </summary>
Partial Public Class ImportCavityDropDown

    ''' <summary>
    ''' Holds the last action picked from the menu. btnMain_Click and both btnMain hover handlers
    ''' read it to choose the event, caption and icon. It starts True, so the first click imports
    ''' cavity data.
    ''' </summary>
    Private IsImportCavityDataSelected As Boolean = True

    ''' <summary>
    ''' Raised both by btnMain while the data action is selected and by the data menu item.
    ''' </summary>
    Event ImportCavityDataClicled()
    Event ImportCavityFromXMLClicled()

    ''' <summary>
    ''' These are relative URIs. The B paths are shown at rest and the W paths on hover. Both
    ''' actions share one dark path and one light path.
    ''' </summary>
    Private strUriImportCavityDataB As String = "Icon/ImportDark.ico"
    Private strUriImportCavityXMLB As String = "Icon/ImportDark.ico"  'B-Black
    Private strUriImportCavityDataW As String = "Icon/ImportLight.ico"
    Private strUriImportCavityXMLW As String = "Icon/ImportLight.ico" 'W-White

    ''' <summary>
    ''' Declared without a type, so it is Object and its ContextMenu members are bound at run time.
    ''' It is Nothing until a builder runs and again after Unloaded.
    ''' </summary>
    Private oContextMenu

    ''' <summary>
    ''' WithEvents lets the Handles clauses below attach to whichever Button is assigned here, so a
    ''' rebuild moves the handlers to the new instances.
    ''' </summary>
    Private WithEvents ImportCavityDataBtn As Button
    Private WithEvents ImportCavityFromXMLBtn As Button

    Private WithEvents ImportCavityDataPnl As StackPanel
    Private WithEvents ImportCavityFromXMLPnl As StackPanel

    Private WithEvents ImportCavityDataImg As Image
    Private WithEvents ImportCavityFromXMLImg As Image


    ''' <summary>
    ''' Requires oContextMenu to be built already, as Loaded does; on Nothing the late-bound call
    ''' throws.
    ''' </summary>
    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        oContextMenu.IsOpen = True
    End Sub

    ''' <summary>
    ''' Builds a simpler menu of two text-only buttons sized from Width with the MLMButton style;
    ''' Loaded calls AddSubMenusToContextMenu2 instead.
    ''' </summary>
    Private Sub AddSubMenusToContextMenu()
        If oContextMenu Is Nothing Then
            oContextMenu = New ContextMenu
        End If

        ' Any error from clearing is swallowed so the rebuild still goes on.
        Try
            oContextMenu.Items.Clear()
        Catch ex As Exception

        End Try

        ImportCavityDataBtn = New Button
        ImportCavityDataBtn.Content = "Import Cavity Data"
        ImportCavityDataBtn.Style = FindResource("MLMButton")
        ImportCavityDataBtn.Width = Me.Width
        ImportCavityDataBtn.Height = 30
        ImportCavityDataBtn.HorizontalContentAlignment = HorizontalAlignment.Left
        ImportCavityDataBtn.Background = Brushes.White
        ImportCavityDataBtn.FontSize = 14

        ImportCavityFromXMLBtn = New Button
        ImportCavityFromXMLBtn.Content = "Import Cavity From XML"
        ImportCavityFromXMLBtn.Style = FindResource("MLMButton")
        ImportCavityFromXMLBtn.Width = Me.Width
        ImportCavityFromXMLBtn.Height = 30
        ImportCavityFromXMLBtn.HorizontalContentAlignment = HorizontalAlignment.Left
        ImportCavityFromXMLBtn.Background = Brushes.White
        ImportCavityFromXMLBtn.FontSize = 14

        oContextMenu.Items.Add(ImportCavityDataBtn)
        oContextMenu.Items.Add(ImportCavityFromXMLBtn)


    End Sub

    ''' <summary>
    ''' Each item is a horizontal StackPanel holding a 30x30 icon and a button 30 pixels narrower
    ''' than the control, so together they fill ActualWidth. For example, a 200-pixel control gives
    ''' 170-pixel buttons.
    ''' </summary>
    Private Sub AddSubMenusToContextMenu2()
        If oContextMenu Is Nothing Then
            oContextMenu = New ContextMenu
        End If

        Try
            oContextMenu.Items.Clear()
        Catch ex As Exception

        End Try

        oContextMenu.Style = FindResource("ContextStyle1")
        ' The old panel's children are cleared first so the previous image and button are detached
        ' before replacements are made.
        If ImportCavityDataPnl IsNot Nothing Then
            ImportCavityDataPnl.Children.Clear()
            ImportCavityDataPnl = Nothing
        End If


        ImportCavityDataPnl = New StackPanel()
        ImportCavityDataPnl.Orientation = Orientation.Horizontal
        ImportCavityDataPnl.Width = Me.ActualWidth

        ImportCavityDataImg = New Image
        ImportCavityDataImg.Width = 30
        ImportCavityDataImg.Height = 30
        ImportCavityDataImg.Source = New BitmapImage(New Uri(strUriImportCavityDataB, UriKind.Relative))
        ' Stretch.None draws the icon at its own pixel size inside the 30x30 box instead of
        ' scaling it.
        ImportCavityDataImg.Stretch = Stretch.None
        ImportCavityDataPnl.Children.Add(ImportCavityDataImg)

        ImportCavityDataBtn = New Button
        ImportCavityDataBtn.Content = "Import Cavity Data"
        FormatMenuButton(ImportCavityDataBtn)

        ImportCavityDataPnl.Children.Add(ImportCavityDataBtn)
        ImportCavityDataPnl.Background = Brushes.White


        If ImportCavityFromXMLPnl IsNot Nothing Then
            ImportCavityFromXMLPnl.Children.Clear()
            ImportCavityFromXMLPnl = Nothing
        End If


        ImportCavityFromXMLPnl = New StackPanel()
        ImportCavityFromXMLPnl.Orientation = Orientation.Horizontal

        ImportCavityFromXMLPnl.Width = Me.ActualWidth

        ImportCavityFromXMLImg = New Image
        ImportCavityFromXMLImg.Width = 30
        ImportCavityFromXMLImg.Height = 30
        ImportCavityFromXMLImg.Source = New BitmapImage(New Uri(strUriImportCavityXMLB, UriKind.Relative))
        ImportCavityFromXMLImg.Stretch = Stretch.None
        ImportCavityFromXMLPnl.Children.Add(ImportCavityFromXMLImg)

        ImportCavityFromXMLBtn = New Button
        ImportCavityFromXMLBtn.Content = "Import Cavity From XML"

        FormatMenuButton(ImportCavityFromXMLBtn)

        ImportCavityFromXMLPnl.Children.Add(ImportCavityFromXMLBtn)
        ImportCavityFromXMLPnl.Background = Brushes.White

        ' A margin of -5 on every side lets each panel extend 5 pixels beyond its slot in the menu
        ' item.
        ImportCavityDataPnl.Margin = New Thickness(-5)
        ImportCavityFromXMLPnl.Margin = New Thickness(-5)

        ImportCavityDataPnl.HorizontalAlignment = HorizontalAlignment.Left
        ImportCavityFromXMLPnl.HorizontalAlignment = HorizontalAlignment.Left

        oContextMenu.Items.Add(ImportCavityDataPnl)

        oContextMenu.Items.Add(ImportCavityFromXMLPnl)


        ' The menu opens directly below this control at its width. ActualWidth is 0 before the
        ' first layout pass, and building from Loaded gives it a measured value.
        oContextMenu.Placement = System.Windows.Controls.Primitives.PlacementMode.Bottom
        oContextMenu.PlacementTarget = Me
        oContextMenu.Width = Me.ActualWidth
        oContextMenu.Padding = New Thickness(0, 0, 0, 0)
        oContextMenu.Margin = New Thickness(0)
        oContextMenu.BorderBrush = Brushes.LightGray
        oContextMenu.HasDropShadow = False
        oContextMenu.HorizontalContentAlignment = HorizontalAlignment.Left

    End Sub

    ''' <summary>
    ''' Gives both menu buttons the same look. The width leaves 30 pixels for the icon beside the
    ''' button.
    ''' </summary>
    Private Sub FormatMenuButton(ByRef oButton As Button)
        oButton.Style = FindResource("MLMButton2")
        oButton.Width = Me.ActualWidth - 30
        oButton.Height = 30
        oButton.HorizontalContentAlignment = HorizontalAlignment.Left
        oButton.Background = Brushes.White
        oButton.FontSize = 14
    End Sub

    ''' <summary>
    ''' While the menu is open, the click is ignored so it does not also start an import. Otherwise
    ''' the event for the remembered choice is raised.
    ''' </summary>
    Private Sub btnMain_Click(sender As Object, e As RoutedEventArgs) Handles btnMain.Click
        If oContextMenu IsNot Nothing Then
            If oContextMenu.IsOpen Then
                Exit Sub
            End If
        End If

        If IsImportCavityDataSelected = True Then
            RaiseEvent ImportCavityDataClicled()
        Else
            RaiseEvent ImportCavityFromXMLClicled()
        End If
    End Sub

    ''' <summary>
    ''' The caption and icon follow the current selection, shown in white with the light icon;
    ''' MouseLeave restores black text and the dark icon.
    ''' </summary>
    Private Sub btnMain_MouseEnter(sender As Object, e As Input.MouseEventArgs) Handles btnMain.MouseEnter
        If IsImportCavityDataSelected = True Then
            lblCaption.Content = "Import Cavity Data"
            Image1.Source = New BitmapImage(New Uri(strUriImportCavityDataW, UriKind.Relative))
        Else
            lblCaption.Content = "Import Cavity From XML"
            Image1.Source = New BitmapImage(New Uri(strUriImportCavityXMLW, UriKind.Relative))
        End If
        lblCaption.Foreground = Brushes.White
    End Sub

    ''' <summary>
    ''' The menu-item handlers also call this directly with Nothing for e to refresh the caption
    ''' after the selection changes; e is never read.
    ''' </summary>
    Private Sub btnMain_MouseLeave(sender As Object, e As Input.MouseEventArgs) Handles btnMain.MouseLeave
        If IsImportCavityDataSelected = True Then
            lblCaption.Content = "Import Cavity Data"
            Image1.Source = New BitmapImage(New Uri(strUriImportCavityDataB, UriKind.Relative))
        Else
            lblCaption.Content = "Import Cavity From XML"
            Image1.Source = New BitmapImage(New Uri(strUriImportCavityXMLB, UriKind.Relative))
        End If
        lblCaption.Foreground = Brushes.Black
    End Sub

    ''' <summary>
    ''' Runs on every Loaded, so re-adding the control to the tree rebuilds the menu at the current
    ''' width.
    ''' </summary>
    Private Sub UserControl1_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Me.AddSubMenusToContextMenu2()
    End Sub

    ''' <summary>
    ''' Closing the menu and dropping the reference means the next Loaded creates a fresh
    ''' ContextMenu.
    ''' </summary>
    Private Sub UserControl1_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        If oContextMenu IsNot Nothing Then
            oContextMenu.IsOpen = False
            oContextMenu = Nothing
        End If
    End Sub

    ''' <summary>
    ''' The selection is set before btnMain_MouseLeave so the main caption and dark icon reflect the
    ''' new choice. The event is raised only after the menu closes.
    ''' </summary>
    Private Sub ImportCavityDataBtn_Click(sender As Object, e As RoutedEventArgs) Handles ImportCavityDataBtn.Click
        IsImportCavityDataSelected = True
        If oContextMenu IsNot Nothing Then
            oContextMenu.IsOpen = False
        End If
        btnMain_MouseLeave(btnMain, Nothing)
        RaiseEvent ImportCavityDataClicled()

    End Sub

    ''' <summary>
    ''' Mirrors the data item with the selection set to False, so later main-button clicks raise the
    ''' XML event.
    ''' </summary>
    Private Sub ImportCavityFromXMLBtn_Click(sender As Object, e As RoutedEventArgs) Handles ImportCavityFromXMLBtn.Click
        IsImportCavityDataSelected = False
        If oContextMenu IsNot Nothing Then
            oContextMenu.IsOpen = False
        End If
        btnMain_MouseLeave(btnMain, Nothing)
        RaiseEvent ImportCavityFromXMLClicled()

    End Sub

    ''' <summary>
    ''' Hovering turns both the panel and the button gray, with white text and the light icon;
    ''' MouseLeave reverses all four.
    ''' </summary>
    Private Sub ImportCavityDataPnl_MouseEnter(sender As Object, e As Input.MouseEventArgs) Handles ImportCavityDataPnl.MouseEnter
        ImportCavityDataBtn.Background = Brushes.Gray
        ImportCavityDataPnl.Background = Brushes.Gray
        ImportCavityDataBtn.Foreground = Brushes.White
        ImportCavityDataImg.Source = New BitmapImage(New Uri(strUriImportCavityDataW, UriKind.Relative))
    End Sub

    Private Sub ImportCavityDataPnl_MouseLeave(sender As Object, e As Input.MouseEventArgs) Handles ImportCavityDataPnl.MouseLeave
        ImportCavityDataBtn.Background = Brushes.White
        ImportCavityDataPnl.Background = Brushes.White
        ImportCavityDataBtn.Foreground = Brushes.Black
        ImportCavityDataImg.Source = New BitmapImage(New Uri(strUriImportCavityDataB, UriKind.Relative))
    End Sub

    ''' <summary>
    ''' Same hover treatment for the XML item, using its own panel, button and image.
    ''' </summary>
    Private Sub ImportCavityFromXMLPnl_MouseEnter(sender As Object, e As Input.MouseEventArgs) Handles ImportCavityFromXMLPnl.MouseEnter
        ImportCavityFromXMLBtn.Background = Brushes.Gray
        ImportCavityFromXMLPnl.Background = Brushes.Gray
        ImportCavityFromXMLBtn.Foreground = Brushes.White
        ImportCavityFromXMLImg.Source = New BitmapImage(New Uri(strUriImportCavityXMLW, UriKind.Relative))
    End Sub

    Private Sub ImportCavityFromXMLPnl_MouseLeave(sender As Object, e As Input.MouseEventArgs) Handles ImportCavityFromXMLPnl.MouseLeave
        ImportCavityFromXMLBtn.Background = Brushes.White
        ImportCavityFromXMLPnl.Background = Brushes.White
        ImportCavityFromXMLBtn.Foreground = Brushes.Black
        ImportCavityFromXMLImg.Source = New BitmapImage(New Uri(strUriImportCavityXMLB, UriKind.Relative))
    End Sub
End Class
