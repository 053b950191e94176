''' <summary>
''' One property of a symbol, port, connection, envelope or accessory: its internal name, the
''' name shown, its value and how it is shown and edited.
''' </summary>
Public Class PropertySpec

    Public Enum EnumDataType As Integer
        Text = 0
        [Boolean] = 1
        Number = 2
        [Double] = Number
        SelectList = 4
        UnitData = 5
        StockLength = 6
        Dual = 7
        Physical = [Double]
        YesNo = [Boolean]
        NumericInteger = Number
        NumericReal = [Double]
        NumericTwoPlaces = 9
    End Enum

    Public Property InternalName As String = String.Empty
    Public Property Name As String = String.Empty
    Private oValue As String = String.Empty
    ''' <summary>The item whose model or design data holds the property.</summary>
    Friend Owner As ComponentBase

    ''' <summary>Text, as its callers read it. A new value of a property of an item is reported to the system that holds the item, which writes it back to the drawing.</summary>
    Public Property Value As String
        Get
            Return oValue
        End Get
        Set(value As String)
            Dim oldValue As String = oValue
            oValue = value
            If Owner IsNot Nothing AndAlso Not String.Equals(oldValue, value) Then HyDSystem.NotifyValueChanged(Owner, Me, oldValue)
        End Set
    End Property
    Public Property InitalValue As Object = String.Empty
    Public Property Datatype As Integer = EnumDataType.Text
    Public Property UnitCategory As Integer
    Public Property SortKey As Integer
    Public Property Visible As Boolean = True
    Public Property Displayable As Boolean = True
    Public Property ShowList As Boolean
    Public Property DesignProperty As Boolean
    Public Property CanWrite As Boolean = True

    Public Sub New()
    End Sub

    Public Sub New(ByVal internalName As String, ByVal name As String)
        Me.InternalName = internalName
        Me.Name = name
    End Sub

    Public Sub New(ByVal internalName As String, ByVal name As String, ByVal value As Object)
        Me.New(internalName, name)
        Me.Value = value
    End Sub

    ''' <summary>The name a list shows for the property.</summary>
    Public Overrides Function ToString() As String
        Return Name
    End Function

End Class
