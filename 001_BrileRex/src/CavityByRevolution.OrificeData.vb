' Appends one Orifice record to an XML string owned by the caller, and starts a fresh OrificeData
' document when that string is missing, blank, unparsable or has another root element.
Partial Public Class CavityByRevolution

    Private Overloads Sub AddNewOrificeData(ByRef xmlStr As String, CavityName As String, StartStepIndex As Integer, StepsCount As Integer, _
                                            PortsCount As Integer, AddOrificeNodeID As Boolean, Optional OrificeNodeID As String = Nothing)
        Dim xmlDoc As New System.Xml.XmlDocument
        ' With no resolver, external resources referenced by the input are not fetched while
        ' loading.
        xmlDoc.XmlResolver = Nothing
        Dim xmlElem As System.Xml.XmlElement
        Dim xmlAssyMainElem As System.Xml.XmlElement
        Dim CreateOrificeDataNode As Boolean = False

        If xmlStr Is Nothing Then
            CreateOrificeDataNode = True
        ElseIf xmlStr.Trim = String.Empty Then
            CreateOrificeDataNode = True
        Else
            Try
                xmlDoc.LoadXml(xmlStr)
                ' The root name is compared case-insensitively, so a root such as "orificedata" is
                ' kept.
                If xmlDoc.DocumentElement.Name.ToLowerInvariant <> "OrificeData".ToLowerInvariant Then CreateOrificeDataNode = True
            Catch ex As Exception
                ' A parse failure quietly discards the old content instead of raising.
                CreateOrificeDataNode = True
            End Try
        End If

        If Not CreateOrificeDataNode Then
            xmlAssyMainElem = xmlDoc.DocumentElement
        Else
            ' Clears any wrong-rooted content before the new root is added.
            xmlDoc.RemoveAll()
            xmlAssyMainElem = xmlDoc.CreateElement("OrificeData")
            xmlDoc.AppendChild(xmlAssyMainElem)
        End If
        xmlElem = xmlDoc.CreateElement("Orifice")
        xmlElem.SetAttribute("CavityName", CavityName)
        xmlElem.SetAttribute("StartStepIndex", StartStepIndex)
        xmlElem.SetAttribute("StepsCount", StepsCount)
        xmlElem.SetAttribute("PortsCount", PortsCount)

        If AddOrificeNodeID Then
            xmlElem.SetAttribute("IsOrificeFromHydraw", "True")
            xmlElem.SetAttribute("OrificeNodeID", OrificeNodeID)
        End If

        ' Records accumulate in call order; duplicates are not checked.
        xmlAssyMainElem.AppendChild(xmlElem)

        'Return data
        xmlStr = xmlDoc.OuterXml

        'Clear the declared variables
        xmlDoc = Nothing
        xmlElem = Nothing

    End Sub

End Class
