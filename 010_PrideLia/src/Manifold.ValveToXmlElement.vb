' Builds one XML element holding a child element for each component of a stack valve, with each
' child built from that component's property.
Imports VB = Microsoft.VisualBasic
Imports System.Xml
Imports System.Runtime.CompilerServices


Partial Public Class Manifold
    Private Function GetXMLElementFromStackValve(ByVal StackValve As StackValve, ByVal elementName As String, ByRef xmlDoc As XmlDocument) As XmlElement
        Dim xmlSpecificComponent As XmlElement = xmlDoc.CreateElement(elementName)
        Dim count As Integer = StackValve.Count
        For i As Integer = 0 To count - 1
            ' Every child gets the same name, so only document order tells the components apart;
            ' index 0 comes first.
            Dim xmlComponent1 = GetXMLElementFromValveProperty(StackValve.GetComponentProperty(i), "Component_Properties", xmlDoc, False)
            xmlSpecificComponent.AppendChild(xmlComponent1)
        Next

        ' CreateElement does not insert the element into xmlDoc, so the caller must append it.
        Return xmlSpecificComponent

    End Function
End Class
