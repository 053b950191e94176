' Stand-in for the ColorPickerCombo library: a DataGridView column whose cells hold a
' System.Drawing.Color (or a text such as "BYLAYER"), show it as a swatch with its name,
' and let the user pick another colour with the colour dialog (double click or F2).
Namespace ColorPickerCombo

    Public Class ColorPickerColumn
        Inherits DataGridViewColumn

        Public Sub New()
            MyBase.New(New ColorPickerCell())
        End Sub
    End Class

    Public Class ColorPickerCell
        Inherits DataGridViewTextBoxCell

        Public Overrides ReadOnly Property ValueType As Type
            Get
                Return GetType(Object)
            End Get
        End Property

        Protected Overrides Function GetFormattedValue(value As Object, rowIndex As Integer, ByRef cellStyle As DataGridViewCellStyle, valueTypeConverter As System.ComponentModel.TypeConverter, formattedValueTypeConverter As System.ComponentModel.TypeConverter, context As DataGridViewDataErrorContexts) As Object
            If TypeOf value Is Color Then Return "      " & DirectCast(value, Color).Name
            Return If(value Is Nothing, String.Empty, value.ToString())
        End Function

        Protected Overrides Sub Paint(graphics As Graphics, clipBounds As Rectangle, cellBounds As Rectangle, rowIndex As Integer, cellState As DataGridViewElementStates, value As Object, formattedValue As Object, errorText As String, cellStyle As DataGridViewCellStyle, advancedBorderStyle As DataGridViewAdvancedBorderStyle, paintParts As DataGridViewPaintParts)
            MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts)
            If TypeOf value Is Color Then
                Dim swatch As New Rectangle(cellBounds.X + 3, cellBounds.Y + 3, 16, cellBounds.Height - 7)
                Using brush As New SolidBrush(DirectCast(value, Color))
                    graphics.FillRectangle(brush, swatch)
                End Using
                graphics.DrawRectangle(Pens.Black, swatch)
            End If
        End Sub

        Protected Overrides Sub OnDoubleClick(e As DataGridViewCellEventArgs)
            PickColor()
        End Sub

        Protected Overrides Sub OnKeyDown(e As KeyEventArgs, rowIndex As Integer)
            If e.KeyCode = Keys.F2 Then PickColor() Else MyBase.OnKeyDown(e, rowIndex)
        End Sub

        ''' <summary>Shows the colour dialog on the cell's colour; a chosen colour becomes the cell's value.</summary>
        Public Sub PickColor()
            If Me.ReadOnly OrElse DataGridView Is Nothing Then Exit Sub
            Using dlg As New ColorDialog()
                If TypeOf Value Is Color Then dlg.Color = DirectCast(Value, Color)
                If dlg.ShowDialog(DataGridView) = DialogResult.OK Then
                    Value = dlg.Color
                    DataGridView.NotifyCurrentCellDirty(True)
                End If
            End Using
        End Sub
    End Class

End Namespace
