Option Strict Off
Option Explicit On

Imports CASModelExchange
Imports System.Xml

Partial Public Class Manifold

#Region "Private Functions"


    ''' <summary>
    ''' Each component becomes a Component_Properties child in index order; a valve with no
    ''' components returns an empty element.
    ''' </summary>
    Private Function GetXMLElementFromStackValve(ByVal StackValve As StackValve, ByVal elementName As String, ByRef xmlDoc As XmlDocument) As XmlElement
        Dim StackValveElement = xmlDoc.CreateElement(elementName)
        For i = 0 To StackValve.Count - 1
            Dim CompXmlElement = GetXMLElementFromValveProperty(StackValve.GetComponentProperty(i), "Component_Properties", xmlDoc, False)
            StackValveElement.AppendChild(CompXmlElement)
        Next
        Return StackValveElement
    End Function

#End Region

End Class
