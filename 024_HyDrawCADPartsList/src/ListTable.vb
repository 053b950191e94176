Imports System.Text.RegularExpressions
Imports HyDrawCAD2024_Utility

''' <summary>
''' The rows of a list (parts, ports, hoses) as the list builders hand them to the list tables: one
''' column per column of the list's default format, named by its internal name, then "Name", which
''' holds the keys of the drawing items a row stands for, joined by ";", then "Spare", left empty, as
''' the list tables' updaters (060) copy a list's columns but its last and take Name among them.
''' Values come from the item ID and the item's properties; lengths are shown in the drawing's unit.
''' Finish groups identical rows, multiplies per-piece numbers by the quantity and orders the rows by
''' item ID.
''' </summary>
Public Class ListTable
    Public ReadOnly Property Table As New DataTable
    Public ReadOnly Property Format As Formats
    Private ReadOnly DrawingUnit As Settings.EnumUnitType
    ''' <summary>Columns whose values are per-piece numbers (data type Double), shown times the quantity.</summary>
    Private ReadOnly PerPieceColumns As New List(Of String)

    ''' <summary>The default format of the list named ListName in the lists settings file; the first format when no name matches, Nothing when the list has none.</summary>
    Public Shared Function ReadDefaultFormat(ByVal ListName As String) As Formats
        Dim oListSettings As ListSettings
        Using oReader As New IO.StreamReader(New CUtility().ListsSettingsFile)
            oListSettings = CType(New Xml.Serialization.XmlSerializer(GetType(ListSettings)).Deserialize(oReader), ListSettings)
        End Using
        If oListSettings.Lists.Formats Is Nothing OrElse oListSettings.Lists.Formats(ListName) Is Nothing Then Return Nothing
        Dim oList As ListFormats = oListSettings.Lists.Formats(ListName)
        If oList.Format Is Nothing Then Return Nothing
        For Each oFormat As Formats In oList.Format
            If oFormat.Name.Trim = oList.DefaultFormat.Trim Then Return oFormat
        Next
        Return oList.Format(0)
    End Function

    Public Sub New(ByVal ListName As String, ByVal DrawingUnit As Settings.EnumUnitType)
        Me.DrawingUnit = DrawingUnit
        Format = ReadDefaultFormat(ListName)
        If Format IsNot Nothing AndAlso Format.Columns IsNot Nothing Then
            For Each oColumn As Columns In Format.Columns
                If oColumn.InternalName <> String.Empty AndAlso Not Table.Columns.Contains(oColumn.InternalName) Then
                    Table.Columns.Add(oColumn.InternalName).Caption = oColumn.Name & If(Format.HeaderUnit AndAlso IsLength(oColumn.InternalName), " (" & LengthUnit() & ")", "")
                End If
            Next
        End If
        Table.Columns.Add("Name")
        Table.Columns.Add("Spare")
    End Sub

    Private Shared Function IsLength(ByVal InternalName As String) As Boolean
        Return InternalName.EndsWith("Length", StringComparison.OrdinalIgnoreCase)
    End Function

    Private Function LengthUnit() As String
        Return If(DrawingUnit = Settings.EnumUnitType.kImperial, "in", "mm")
    End Function

    ''' <summary>
    ''' Adds the row of one item: Name is its key, the item ID columns (ItemID, HoseID) its item ID,
    ''' the quantity 1, every other column the value of the first source that has that property.
    ''' </summary>
    Public Sub AddRow(ByVal Key As String, ByVal ItemID As Object, ByVal ParamArray Sources() As HyDrawSystem.Properties)
        Dim oRow As DataRow = Table.NewRow
        For Each oColumn As DataColumn In Table.Columns
            Select Case oColumn.ColumnName.ToUpperInvariant
                Case "NAME" : oRow(oColumn) = Key
                Case "ITEMID", "HOSEID" : oRow(oColumn) = ItemID
                Case "QUANTITY", "QTY" : oRow(oColumn) = 1
                Case Else
                    For Each oSource As HyDrawSystem.Properties In Sources
                        If oSource IsNot Nothing AndAlso oSource.PropertyExists(oColumn.ColumnName) Then
                            Dim oSpec As HyDrawSystem.PropertySpec = oSource(oColumn.ColumnName)
                            If oSpec.Datatype = HyDrawSystem.PropertySpec.EnumDataType.Double AndAlso Not PerPieceColumns.Contains(oColumn.ColumnName) Then PerPieceColumns.Add(oColumn.ColumnName)
                            oRow(oColumn) = If(IsLength(oColumn.ColumnName), ToDrawingUnit(oSpec.Value), oSpec.Value)
                            Exit For
                        End If
                    Next
            End Select
        Next
        Table.Rows.Add(oRow)
    End Sub

    ''' <summary>
    ''' A length is stored in millimetres; in an inch drawing it is shown in inches to 2 decimals. With
    ''' the unit not in the header, the cell carries it: "254" gives "10 (in)". Text that is no number stays.
    ''' </summary>
    Public Function ToDrawingUnit(ByVal Value As Object) As Object
        Dim dblValue As Double
        If Not Double.TryParse(CStr(Value), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, dblValue) Then Return Value
        If DrawingUnit = Settings.EnumUnitType.kImperial Then dblValue = Math.Round(dblValue / 25.4, 2)
        Dim strValue As String = dblValue.ToString(Globalization.CultureInfo.InvariantCulture)
        If Format IsNot Nothing AndAlso Not Format.HeaderUnit Then strValue &= " (" & LengthUnit() & ")"
        Return strValue
    End Function

    ''' <summary>
    ''' Rows equal in every column but quantity and Name are one row when GroupIdenticalItems is set:
    ''' the quantities add up and the keys join by ";". Per-piece numbers are then multiplied by the
    ''' quantity, and the rows ordered by item ID in natural order ("9" before "10"), descending when
    ''' the format says so.
    ''' </summary>
    Public Function Finish(ByVal GroupIdenticalItems As Boolean) As DataTable
        Dim oQuantity As DataColumn = If(Table.Columns("Quantity"), Table.Columns("Qty"))
        Dim i As Integer = 1
        While GroupIdenticalItems AndAlso i < Table.Rows.Count
            Dim oIdentical As DataRow = Table.Rows.Cast(Of DataRow).Take(i).FirstOrDefault(Function(r) IsIdentical(r, Table.Rows(i), oQuantity))
            If oIdentical Is Nothing Then
                i += 1
            Else
                oIdentical("Name") = oIdentical("Name").ToString & ";" & Table.Rows(i)("Name").ToString
                If oQuantity IsNot Nothing Then oIdentical(oQuantity) = CInt(oIdentical(oQuantity)) + CInt(Table.Rows(i)(oQuantity))
                Table.Rows.RemoveAt(i)
            End If
        End While
        For Each oRow As DataRow In Table.Rows
            For Each strColumn As String In PerPieceColumns
                Dim dblValue As Double
                If oQuantity IsNot Nothing AndAlso Double.TryParse(oRow(strColumn).ToString, dblValue) Then oRow(strColumn) = dblValue * CInt(oRow(oQuantity))
            Next
        Next
        Dim oItemID As DataColumn = If(Table.Columns("ItemID"), Table.Columns("HoseID"))
        If oItemID Is Nothing Then Return Table
        Dim oSorted As DataTable = Table.Clone
        Dim oRows = Table.Rows.Cast(Of DataRow).OrderBy(Function(r) NaturalKey(r(oItemID).ToString), StringComparer.Ordinal)
        For Each oRow As DataRow In If(Format Is Nothing OrElse Format.Ascending, oRows, oRows.Reverse)
            oSorted.ImportRow(oRow)
        Next
        Return oSorted
    End Function

    Private Function IsIdentical(ByVal oRow1 As DataRow, ByVal oRow2 As DataRow, ByVal oQuantity As DataColumn) As Boolean
        For Each oColumn As DataColumn In Table.Columns
            If oColumn IsNot oQuantity AndAlso oColumn.ColumnName <> "Name" AndAlso oRow1(oColumn).ToString <> oRow2(oColumn).ToString Then Return False
        Next
        Return True
    End Function

    ''' <summary>Runs of digits padded to one width, so that ordinal order is natural order: "A9" before "A10".</summary>
    Private Shared Function NaturalKey(ByVal ItemID As String) As String
        Return Regex.Replace(ItemID.ToUpperInvariant, "\d+", Function(m) m.Value.PadLeft(12, "0"c))
    End Function
End Class
