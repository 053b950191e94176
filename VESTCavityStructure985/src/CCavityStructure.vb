' Holds one cavity's data as public fields and turns it into XML text and back with one shared
' XmlSerializer, which writes every public field, arrays included. GetString and ReadFromString
' are the two directions. The Get/Set pairs read and write single items of the circle and port
' arrays by index. CCavityStructs keeps such structures in a 1-based Microsoft.VisualBasic
' Collection, by position or by an optional key.
Imports System.IO
Imports System.Xml.Serialization

''' <summary>
''' A cavity's data as the VEST parts store it in a feature attribute: GetString gives its string
''' form and ReadFromString makes the structure again from it. Circles are numbered 0 to 12,
''' ports 1 to 6.
''' </summary>
Partial Public Class CCavityStructure

    Public CavityID As String = ""
    Public CavityType As String = ""
    Public CavityName As String = ""
    Public FootPrintID As String = ""
    Public IsFootPrint As Boolean
    Public IsSunCavity As Boolean
    Public AngleAlpha As Double
    Public AngleBeta As Double
    Public FPEnvelopeAngle As String = ""
    Public CavityXDim As String = ""
    Public CavityYDim As String = ""
    Public EnvelopDimensions As String = ""
    Public LSCircleNumber As String = ""
    Public LSDepth As String = ""
    Public MaxCircle12Dia As String = ""
    Public PreferredFaces As String = ""
    Public PortApplicationName As String = ""
    Public Free1 As String = ""
    Public Free2 As String = ""
    Public Free3 As String = ""
    Public Free4 As String = ""
    Public Free5 As String = ""
    Public Free6 As String = ""
    Public Free7 As String = ""
    Public Free8 As String = ""
    Public Free9 As String = ""
    Public Free10 As String = ""
    ''' <summary>
    ''' Upper bound 12 gives 13 items, indices 0 to 12, each Nothing until set. The Get/Set pairs
    ''' below do no range check, so an index outside 0 to 12 throws IndexOutOfRangeException.
    ''' </summary>
    Public CircleDia(12) As String
    Public CircleDepth(12) As String
    Public CircleAngle(12) As String
    ''' <summary>
    ''' Upper bound 6 gives 7 items, indices 0 to 6, so item 0 exists although ports are counted
    ''' from 1. Every port array has these same bounds.
    ''' </summary>
    Public PortDiameter(6) As String
    Public PortDepth(6) As String
    Public PortNetName(6) As String
    Public PortType(6) As String
    Public PortFlow(6) As String
    Public PortRank(6) As String
    ''' <summary>The cavity's centre and axis in model coordinates (x, y, z); Nothing when unknown.</summary>
    Public CavityCenter() As Double
    ''' <summary>
    ''' Nothing until set. Insert_Construction_Holes fills it with the negated face normal, and
    ''' CavityCenter with the closest point on the face to the pick point.
    ''' </summary>
    Public CavityAxis() As Double

    ''' <summary>
    ''' Built once for the type and shared, so every call reuses the same serializer instead of
    ''' building a new one.
    ''' </summary>
    Private Shared ReadOnly oSerializer As New XmlSerializer(GetType(CCavityStructure))

    Public Function GetString() As String
        Using oWriter As New StringWriter()
            ' A StringWriter reports UTF-16 as its encoding, so the XML declaration in the
            ' returned text names utf-16.
            oSerializer.Serialize(oWriter, Me)
            Return oWriter.ToString()
        End Using
    End Function

    ''' <summary>The structure a string form holds; Nothing when the text is no cavity structure.</summary>
    Public Shared Function ReadFromString(ByVal strCavity As String) As CCavityStructure
        Try
            Using oReader As New StringReader(strCavity)
                ' Deserialize raises InvalidOperationException for malformed XML or for a root
                ' element of another type. Only that exception is turned into Nothing below.
                Return CType(oSerializer.Deserialize(oReader), CCavityStructure)
            End Using
        Catch ex As InvalidOperationException
            Return Nothing
        End Try
    End Function

    Public Function GetCircleDia(ByVal nIndex As Integer) As String
        Return CircleDia(nIndex)
    End Function

    Public Sub SetCircleDia(ByVal nIndex As Integer, ByVal strValue As String)
        CircleDia(nIndex) = strValue
    End Sub

    Public Function GetCircleDepth(ByVal nIndex As Integer) As String
        Return CircleDepth(nIndex)
    End Function

    Public Sub SetCircleDepth(ByVal nIndex As Integer, ByVal strValue As String)
        CircleDepth(nIndex) = strValue
    End Sub

    Public Function GetCircleAngle(ByVal nIndex As Integer) As String
        Return CircleAngle(nIndex)
    End Function

    Public Sub SetCircleAngle(ByVal nIndex As Integer, ByVal strValue As String)
        CircleAngle(nIndex) = strValue
    End Sub

    Public Function GetPortDiameter(ByVal nPort As Integer) As String
        Return PortDiameter(nPort)
    End Function

    Public Sub SetPortDiameter(ByVal nPort As Integer, ByVal strValue As String)
        PortDiameter(nPort) = strValue
    End Sub

    Public Function GetPortDepth(ByVal nPort As Integer) As String
        Return PortDepth(nPort)
    End Function

    Public Sub SetPortDepth(ByVal nPort As Integer, ByVal strValue As String)
        PortDepth(nPort) = strValue
    End Sub

    Public Function GetPortNetName(ByVal nPort As Integer) As String
        Return PortNetName(nPort)
    End Function

    Public Sub SetPortNetName(ByVal nPort As Integer, ByVal strValue As String)
        PortNetName(nPort) = strValue
    End Sub

    Public Function GetPortType(ByVal nPort As Integer) As String
        Return PortType(nPort)
    End Function

    Public Sub SetPortType(ByVal nPort As Integer, ByVal strValue As String)
        PortType(nPort) = strValue
    End Sub

    Public Function GetPortFlow(ByVal nPort As Integer) As String
        Return PortFlow(nPort)
    End Function

    Public Sub SetPortFlow(ByVal nPort As Integer, ByVal strValue As String)
        PortFlow(nPort) = strValue
    End Sub

    Public Function GetPortRank(ByVal nPort As Integer) As String
        Return PortRank(nPort)
    End Function

    Public Sub SetPortRank(ByVal nPort As Integer, ByVal strValue As String)
        PortRank(nPort) = strValue
    End Sub

End Class

''' <summary>A list of cavity structures (a footprint and its cavities), counted from 1.</summary>
Public Class CCavityStructs
    Implements IEnumerable
    ''' <summary>
    ''' Microsoft.VisualBasic Collection: positions start at 1, keys are strings compared without
    ''' regard to case, and removing an item shifts later positions down by one.
    ''' </summary>
    Private ReadOnly colItems As New Collection

    ''' <summary>
    ''' The index is an Object so that either an Integer position or a String key can be passed
    ''' straight to the Collection.
    ''' </summary>
    Default Public ReadOnly Property ItemAt(ByVal nIndex As Object) As CCavityStructure
        Get
            Return Item(nIndex)
        End Get
    End Property

    Public Sub Remove(ByVal nIndex As Object)
        colItems.Remove(nIndex)
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return colItems.GetEnumerator()
    End Function

    Public ReadOnly Property Count() As Integer
        Get
            Return colItems.Count
        End Get
    End Property

    Public Function Item(ByVal nIndex As Object) As CCavityStructure
        ' Add accepts only CCavityStructure, so the cast holds for every stored item. A missing
        ' key or a position outside 1 to Count makes the Collection throw.
        Return CType(colItems(nIndex), CCavityStructure)
    End Function

    ''' <summary>Adds a structure under a key (none when the key is empty).</summary>
    Public Sub Add(ByVal CavityStruct As CCavityStructure, Optional ByVal strKey As String = "")
        ' A key already present makes Collection.Add throw ArgumentException, so keys must be
        ' unique.
        If strKey = "" Then colItems.Add(CavityStruct) Else colItems.Add(CavityStruct, strKey)
    End Sub
End Class
