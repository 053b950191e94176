Imports System.Xml.Linq
Imports Autodesk.AutoCAD.DatabaseServices

Namespace Global.HyDrawCAD_Connections

    Partial Public Class ConnectionProperties

        ''' <summary>The line a display text of an older drawing names; such texts keep it in the same XData.</summary>
        Public Function GetLineHandleOfDispTextOLD(ByVal oText As Entity) As String
            Return GetLineHandleOfDispText(oText)
        End Function

        ''' <summary>Records in the display text's XData where the text now stands, after it was moved.</summary>
        Public Sub InsertTextModifiedXData(ByVal oText As MText, ByVal acTrans As Transaction)
            Dim oXml As XElement = ReadTextXml(oText)
            oXml.SetAttributeValue("Location", oText.Location.ToString())
            RegisterApp(acTrans, acDocument.Database, DisplayTextAppName)
            SetXData(oText, BufferFromXml(New XDocument(oXml), DisplayTextAppName))
        End Sub

    End Class

End Namespace
