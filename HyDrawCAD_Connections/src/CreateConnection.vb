Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices

Namespace Global.HyDrawCAD_Connections

    ''' <summary>Makes connection lines of plain polylines.</summary>
    Public Class CreateConnection

        ''' <summary>
        ''' Gives the polyline the connection XData (type, empty DisplayText, its ends), the handle
        ''' it is drawn with and its internal properties (AppVersion, the program's version, as symbols
        ''' carry it; ConnectorTypeInternalName: the physical
        ''' connection, pipe, tube or hose, that the connection-line settings give its type, or the
        ''' type itself when the settings have no such type), then works out what its ends meet.
        ''' </summary>
        Public Sub ChangePolylineToConnector(ByVal acDoc As Document, ByVal acTrans As Transaction, ByVal oLine As Polyline, ByVal strConnType As String, ByVal strApplication As String)
            Dim db As Database = acDoc.Database
            RegisterApp(acTrans, db, ConXdataAppName)
            Dim oDoc As New XDocument(New XElement(strRootElement,
                New XElement("AppVersion", "R1"),
                New XElement("Property", New XAttribute("InternalName", "ConnectionType"), New XAttribute("DisplayName", "Connection Type"), New XAttribute("Value", strConnType)),
                New XElement(strDisplayText)))
            SetXData(oLine, BufferFromXml(oDoc, ConXdataAppName))
            Dim oProperties As New ConnectionProperties(acDoc)
            oProperties.SetOriginalHandle(acTrans, oLine)
            oProperties.SaveInternalProperty(acTrans, oLine, New HyDrawSystem.PropertySpec("ConnectionType", "Connection Type", strConnType))
            oProperties.SaveInternalProperty(acTrans, oLine, New HyDrawSystem.PropertySpec("Application", "Application", strApplication))
            oProperties.SaveInternalProperty(acTrans, oLine, New HyDrawSystem.PropertySpec("AppVersion", "Application Version", New HyDrawCAD2024_Utility.Settings().GetApplicationVersion))
            Dim oType As HyDrawCAD2024_Utility.ConnectionConfig.ConnectionType = New HyDrawCAD2024_Utility.ConnectionConfig().ConnectionLines(strConnType)
            oProperties.SaveInternalProperty(acTrans, oLine, New HyDrawSystem.PropertySpec("ConnectorTypeInternalName", "Connector Type", If(oType Is Nothing, strConnType, oType.PhysicalConnectionType)))
            ConnectionsManager.UpdateConnectionInfo(oLine, acDoc)
        End Sub

    End Class

End Namespace
