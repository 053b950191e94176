Imports System.IO
Imports System.Xml.Serialization

''' <summary>
''' What a machining-chart column shows. The import of older text settings numbers the first eleven
''' from 1 (cavity) to 11 (meet-list depth).
''' </summary>
Public Enum ePropertyType
    t_Cavity
    t_Face
    t_Location
    t_Operation
    t_Remarks
    t_Diameter
    t_Depth
    t_AngleAlpha
    t_AngleBeta
    t_Quantity
    t_StartDia
    t_EndDia
    t_StartDepth
    t_EndDepth
    t_EdgeOffset
    t_CenterOffset
    t_Meetlistdepth
End Enum

''' <summary>One column of a machining chart. Alignment: 1 left, 2 right, 3 center.</summary>
Public Class ChartColumn
    Public Property PropertyType As ePropertyType
    Public Property DisplayName As String
    Public Property Alignment As Integer
End Class

''' <summary>A named machining-chart layout: its columns, number formats, spacing and margins.</summary>
Public Class MachiningChartFormat
    Public Property Name As String
    Public Property LeadingZeros As Boolean
    Public Property TrailingZeros As Boolean
    Public Property NamingOption As Integer
    Public Property MeetListOption As Integer
    Public Property Columns As New List(Of ChartColumn)
    Public Property DepthOption As Integer
    Public Property DepthPrecision As Integer
    Public Property DiameterPrecision As Integer
    Public Property LocationPrecision As Integer
    Public Property RowGap As Double
    Public Property TextHeight As Double
    Public Property LeftMargin As Double
    Public Property RightMargin As Double
    Public Property TopMargin As Double
    Public Property BottomMargin As Double
End Class

''' <summary>
''' The saved machining-chart formats (BoreChart.xml), read and written as a MachiningChartFormats
''' XML element.
''' </summary>
Public Class MachiningChartFormats
    Public Property Formats As New List(Of MachiningChartFormat)

    Public Sub SaveInXML(ByVal FileName As String)
        Using writer As New StreamWriter(FileName)
            Dim serializer As New XmlSerializer(GetType(MachiningChartFormats))
            serializer.Serialize(writer, Me)
        End Using
    End Sub

    Public Shared Function ReadFromXML(ByVal FileName As String) As MachiningChartFormats
        Return ReadFromXMLString(File.ReadAllText(FileName))
    End Function

    Public Shared Function ReadFromXMLString(ByVal strXML As String) As MachiningChartFormats
        Dim serializer As New XmlSerializer(GetType(MachiningChartFormats))
        Using reader As New StringReader(strXML)
            Return DirectCast(serializer.Deserialize(reader), MachiningChartFormats)
        End Using
    End Function
End Class
