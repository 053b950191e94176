' A ComboBox subclass keeps its own set of checked items and, on drop-down, shows a CheckedListBox
' hosted in a ToolStripDropDown in place of the native list. Checks made in that list, and calls
' to SetItemChecked or SetItemCheckState, all pass through SetChecked. SetChecked updates the set
' and then rewrites Text from WindowText, so the shown text follows every check change.
Namespace VESTCheckComboBox
    ''' <summary>
    ''' A combo box whose drop-down is a list of check boxes: its text is the checked items joined
    ''' by ValueSeparator.
    ''' </summary>
    Public Class CheckedComboBox
        Inherits ComboBox
        ''' <summary>
        ''' Checked items are tracked by item equality, not by index, so a check survives reordering
        ''' of Items, and equal items share one check state.
        ''' </summary>
        Private ReadOnly oChecked As New HashSet(Of Object)
        Private ReadOnly oList As New CheckedListBox With {.BorderStyle = BorderStyle.None}
        Private ReadOnly oDropDown As New ToolStripDropDown With {.Padding = Padding.Empty}

        Public Property ValueSeparator As String = ","

        Public Sub New()
            oDropDown.Items.Add(New ToolStripControlHost(oList) With {.Padding = Padding.Empty, .AutoSize = False})
            ' ItemCheck fires before the list's state changes, so the new state is taken from
            ' e.NewValue rather than read back from the list.
            AddHandler oList.ItemCheck, Sub(s, e)
                                            SetChecked(oList.Items(e.Index), e.NewValue = CheckState.Checked)
                                        End Sub
        End Sub

        Public Property CheckOnClick As Boolean
            Get
                Return oList.CheckOnClick
            End Get
            Set(value As Boolean)
                oList.CheckOnClick = value
            End Set
        End Property

        ''' <summary>The checked items joined by ValueSeparator.</summary>
        Public ReadOnly Property WindowText As String
            Get
                Return String.Join(ValueSeparator, Items.Cast(Of Object).Where(Function(o) oChecked.Contains(o)))
            End Get
        End Property

        Public Sub SetItemChecked(ByVal Index As Integer, ByVal Value As Boolean)
            SetChecked(Items(Index), Value)
        End Sub

        Public Sub SetItemCheckState(ByVal Index As Integer, ByVal Value As CheckState)
            ' Indeterminate counts as unchecked: only CheckState.Checked adds the item.
            SetItemChecked(Index, Value = CheckState.Checked)
        End Sub

        Private Sub SetChecked(ByVal Item As Object, ByVal Value As Boolean)
            If Value Then oChecked.Add(Item) Else oChecked.Remove(Item)
            Text = WindowText
        End Sub

        Protected Overrides Sub OnDropDown(e As EventArgs)
            MyBase.OnDropDown(e)
            ' The list is rebuilt from Items on each opening, so items added since the last
            ' drop-down appear, with their checks taken from oChecked.
            oList.Items.Clear()
            For Each oItem In Items
                oList.Items.Add(oItem, oChecked.Contains(oItem))
            Next
            ' Height is one row per item plus 4, at least one row, capped at 200: 5 items at
            ' ItemHeight 15 give 79, while 20 items give 304 and are cut to 200.
            oDropDown.Items(0).Size = New Size(Width, Math.Min(200, Math.Max(1, Items.Count) * oList.ItemHeight + 4))
            oDropDown.Show(Me, 0, Height)
        End Sub
    End Class
End Namespace
