Imports System.IO
Imports System.Xml.Serialization

''' <summary>
''' A cavity's data as the VEST parts store it in a feature attribute: GetString gives its string
''' form and ReadFromString makes the structure again from it.
''' </summary>
Public Class CCavityStructure

    Public CavityID As String = ""
    Public CavityType As String = ""

    Private Shared ReadOnly oSerializer As New XmlSerializer(GetType(CCavityStructure))

    Public Function GetString() As String
        Using oWriter As New StringWriter()
            oSerializer.Serialize(oWriter, Me)
            Return oWriter.ToString()
        End Using
    End Function

    ''' <summary>The structure a string form holds; Nothing when the text is no cavity structure.</summary>
    Public Shared Function ReadFromString(ByVal strCavity As String) As CCavityStructure
        Try
            Using oReader As New StringReader(strCavity)
                Return CType(oSerializer.Deserialize(oReader), CCavityStructure)
            End Using
        Catch ex As InvalidOperationException
            Return Nothing
        End Try
    End Function

End Class

''' <summary>A list of cavity structures (a footprint and its cavities), counted from 1.</summary>
Public Class CCavityStructs
End Class
