''' <summary>The property whose value is asked for (036's sub-system dialog picks it from the master list).</summary>
Public Class PropertyValueChangedEventArgs
    Inherits EventArgs
    Public ReadOnly Property PropertyChanged As PropertySpec
    Public Sub New(ByVal oProperty As PropertySpec)
        PropertyChanged = oProperty
    End Sub
End Class

Partial Public Class Properties
    ''' <summary>Raised when the user asks to fill a property's value from the master list.</summary>
    Public Event PropertyEditValueFromMasterListInvoked(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)

    Public Sub InvokeEditValueFromMasterList(ByVal oProperty As PropertySpec)
        RaiseEvent PropertyEditValueFromMasterListInvoked(Me, New PropertyValueChangedEventArgs(oProperty))
    End Sub
End Class

''' <summary>
''' The captioned property pane of 036's sub-system dialog: the property grid of HyDrawPropertyGrid
''' under a caption. A click on a property of a shown Properties asks that set for the value
''' from the master list.
''' </summary>
Public Class Editproperties
    Inherits HyDrawPropertyGrid

    Private ReadOnly lblCaption As New Label With {.Dock = DockStyle.Top, .Height = 18}

    Public Property DeleteButtonEnabled As Boolean = True
    Public Property DeleteButtonVisible As Boolean
    Public Property ExpandCollapseButtonVisible As Boolean
    Public Property FetchButtonVisible As Boolean
    Public Property NewButtonVisible As Boolean
    Public Property NoteButtonVisible As Boolean
    Public Property PropertyVisible As Boolean
    Public Property SaveButtonVisible As Boolean
    Public Property InitialColumnWidth As Integer

    Public Sub New()
        Controls.Add(lblCaption)
        AddHandler PropGridMouseClick, Sub(s, item)
                                           Dim oSet As Properties = TryCast(SelectedObject, Properties)
                                           If oSet Is Nothing OrElse item Is Nothing OrElse item.PropertyDescriptor Is Nothing Then Exit Sub
                                           Dim oSpec As PropertySpec = oSet(item.PropertyDescriptor.Name)
                                           If oSpec IsNot Nothing Then oSet.InvokeEditValueFromMasterList(oSpec)
                                       End Sub
    End Sub

    Public Property Caption As String
        Get
            Return lblCaption.Text
        End Get
        Set(value As String)
            lblCaption.Text = value
        End Set
    End Property

    Public Property CaptionFontBold As Boolean
        Get
            Return lblCaption.Font.Bold
        End Get
        Set(value As Boolean)
            lblCaption.Font = New Font(lblCaption.Font, If(value, FontStyle.Bold, FontStyle.Regular))
        End Set
    End Property
End Class
