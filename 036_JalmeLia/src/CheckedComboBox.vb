Namespace VESTCheckComboBox

    ''' <summary>
    ''' A combo box whose items carry check boxes: its drop-down is a checked list, and its text is
    ''' the checked items joined by ValueSeparator (the Library Explorer's manufacturer filters).
    ''' </summary>
    Public Class CheckedComboBox
        Inherits ComboBox

        Private ReadOnly oList As New CheckedListBox With {.BorderStyle = BorderStyle.None, .IntegralHeight = False}
        Private ReadOnly oPopup As New ToolStripDropDown With {.Padding = Padding.Empty, .AutoClose = True}

        Public Property ValueSeparator As String = ";"

        Public Property CheckOnClick As Boolean
            Get
                Return oList.CheckOnClick
            End Get
            Set(value As Boolean)
                oList.CheckOnClick = value
            End Set
        End Property

        Public Sub New()
            oPopup.Items.Add(New ToolStripControlHost(oList) With {.Padding = Padding.Empty, .AutoSize = False})
            AddHandler oList.ItemCheck, Sub(s, e) BeginInvokeText()
        End Sub

        ''' <summary>Shows the checked list in place of the combo box's own list.</summary>
        Protected Overrides Sub OnDropDown(e As EventArgs)
            MyBase.OnDropDown(e)
            SyncList()
            oPopup.Items(0).Size = New Size(Width, Math.Min(200, Math.Max(1, Items.Count) * oList.ItemHeight + 4))
            oPopup.Show(Me, 0, Height)
        End Sub

        Public Sub SetItemChecked(index As Integer, value As Boolean)
            SetItemCheckState(index, If(value, CheckState.Checked, CheckState.Unchecked))
        End Sub

        Public Sub SetItemCheckState(index As Integer, value As CheckState)
            SyncList()
            oList.SetItemCheckState(index, value)
            UpdateText()
        End Sub

        Public Function GetItemChecked(index As Integer) As Boolean
            SyncList()
            Return oList.GetItemChecked(index)
        End Function

        ''' <summary>Keeps the checked list's items in step with Items, holding the checks of items still present.</summary>
        Private Sub SyncList()
            Dim bSame As Boolean = oList.Items.Count = Items.Count
            For i As Integer = 0 To Math.Min(oList.Items.Count, Items.Count) - 1
                If Not Equals(oList.Items(i), Items(i)) Then bSame = False
            Next
            If bSame Then Exit Sub
            Dim oChecked As New List(Of Object)(oList.CheckedItems.Cast(Of Object))
            oList.Items.Clear()
            For Each oItem As Object In Items
                oList.Items.Add(oItem, oChecked.Contains(oItem))
            Next
        End Sub

        ''' <summary>ItemCheck is raised before the check changes, so the text follows once it has.</summary>
        Private Sub BeginInvokeText()
            If IsHandleCreated Then BeginInvoke(New MethodInvoker(AddressOf UpdateText)) Else UpdateText()
        End Sub

        Private Sub UpdateText()
            Text = String.Join(ValueSeparator, oList.CheckedItems.Cast(Of Object).Select(Function(o) o.ToString()))
        End Sub
    End Class

End Namespace
