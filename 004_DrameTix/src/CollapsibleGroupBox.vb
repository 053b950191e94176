Imports System.Windows.Forms

''' <summary>
''' Collapses the control to its header label's height and restores it again, with a click on the
''' header as the toggle. The Expanded property does all the work: collapsing saves the current
''' height in maxHeight the first time, expanding restores it, and both swap the header icon and
''' raise ExpandedOrCollapsed. HideIcon blanks the icon and makes the click and hand cursor do
''' nothing, so only code can toggle the panel then.
''' </summary>
<System.ComponentModel.Designer("System.Windows.Forms.Design.ParentControlDesigner, System.Design", GetType(System.ComponentModel.Design.IDesigner))> _
Public Class CollapsibleGroupBox

    Dim varExpanded As Boolean = True

    ''' <summary>
    ''' Zero means no height is saved yet; it is captured only on the first collapse, so a panel 142
    ''' high collapses to the 20-high header and later expands back to 142, even if it was resized
    ''' while expanded.
    ''' </summary>
    Dim maxHeight As Integer = 0
    Public Event ExpandedOrCollapsed(ByVal sender As Object, ByVal Expanded As Boolean)
    Dim varHideIcon As Boolean = False
    Public Property Caption() As String
        Get
            Return Me.lblHeader.Text
        End Get
        Set(ByVal value As String)
            Me.lblHeader.Text = value
        End Set
    End Property
    Public Property HideIcon() As Boolean
        Get
            Return Me.varHideIcon
        End Get
        Set(ByVal value As Boolean)
            Me.varHideIcon = value
            If Me.varHideIcon Then
                Try
                    Me.lblHeader.ImageIndex = -1
                    Me.lblHeader.ImageKey = "None"
                Catch ex As Exception

                End Try
            End If
        End Set
    End Property

    Public Property Expanded() As Boolean

        Get
            Return Me.varExpanded
        End Get
        Set(ByVal value As Boolean)
            ' The event below is raised on every set, including one that repeats the current
            ' value.
            Me.varExpanded = value
            If Me.varExpanded = True Then
                If Me.maxHeight > 0 Then
                    Me.Height = maxHeight
                End If
                ' Index 0 is the up icon and 1 the down icon in ImageList1.
                If Not Me.varHideIcon Then Me.lblHeader.ImageIndex = 0
            Else
                If Me.maxHeight <= 0 Then
                    Me.maxHeight = Me.Height
                End If
                Me.Height = Me.lblHeader.Height
                If Not Me.varHideIcon Then Me.lblHeader.ImageIndex = 1

            End If
            Me.Refresh()
            RaiseEvent ExpandedOrCollapsed(Me, Me.varExpanded)
        End Set
    End Property

    Public Property CaptionBackColor() As Drawing.Color
        Get
            Return Me.lblHeader.BackColor
        End Get
        Set(ByVal value As Drawing.Color)
            Me.lblHeader.BackColor = value
        End Set
    End Property
    Public Property GroupBackColor() As Drawing.Color
        Get
            Return Me.BackColor
        End Get
        Set(ByVal value As Drawing.Color)
            Me.BackColor = value
        End Set
    End Property


#Region "事件"
    Private Sub CollapsibleGroupBox_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub lblHeader_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblHeader.Click
        ' A hidden icon locks the panel against clicks, but setting Expanded from code still
        ' works.
        If Me.HideIcon = False Then
            Me.Expanded = Not Me.varExpanded
        End If
    End Sub

    Private Sub CollapsibleGroupBox_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Keeps the header strip spanning the full control width.
        Me.lblHeader.Width = Me.Width
    End Sub

    Private Sub lblHeader_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblHeader.MouseEnter
        If Me.varHideIcon = False Then
            Me.lblHeader.Cursor = Cursors.Hand
        Else
            Me.lblHeader.Cursor = Cursors.Default
        End If

    End Sub

    Private Sub lblHeader_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblHeader.MouseLeave
        Me.lblHeader.BorderStyle = System.Windows.Forms.BorderStyle.None
    End Sub
#End Region

End Class
