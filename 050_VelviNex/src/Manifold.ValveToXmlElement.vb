' Builds XML for stack valves, valves and accessories in the layout that
' GetValvePropertyFromXMLElement reads. GetXMLElementFromStackValve creates one child per
' component, and GetXMLElementFromValveProperty writes each of those children as a valve. That
' method then calls itself once per accessory with WriteAsAccessory True, and in that mode no
' Accessories child is written, so the output nests only one level. Option Strict Off lets the
' Object parameter be read late-bound, as in oValveProperty.LinkedDocs.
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
            ' Passing False writes each component as a valve, so every component gets its own
            ' LinkedData and Accessories children.
            Dim CompXmlElement = GetXMLElementFromValveProperty(StackValve.GetComponentProperty(i), "Component_Properties", xmlDoc, False)
            StackValveElement.AppendChild(CompXmlElement)
        Next
        Return StackValveElement
    End Function

    ''' <summary>
    ''' Inverse of GetValvePropertyFromXMLElement: every property becomes the attribute that the
    ''' reader takes it from (its name, with underscores in Model_Code, Maximum_Flow_GPM ...), then a
    ''' LinkedData child, then, for a valve, an Accessories child with one Accessory element per
    ''' accessory (AccessoryID and its ModelData); an accessory writes ItemCount instead.
    ''' Properties that are Nothing, or that the type lacks, are left out.
    ''' </summary>
    Private Function GetXMLElementFromValveProperty(ByVal oValveProperty As Object, ByVal elementName As String, ByRef xmlDoc As XmlDocument, ByVal WriteAsAccessory As Boolean) As XmlElement
        Dim oElement As XmlElement = xmlDoc.CreateElement(elementName)
        ' The order in this list is the attribute order in the output. IsPlugged goes through CStr
        ' as True or False text, which the reader's CBool accepts.
        Dim attributeNames As New List(Of String)(Split("Model_Code Part_Number Description Manufacturer Price Maximum_Flow_GPM Maximum_Flow_LPM Maximum_Pressure_PSI Maximum_Pressure_BAR Tightening_Torque_LBFT Tightening_Torque_NM Coil_Torque_LBFT Coil_Torque_NM Coil_Torque Setting SealKit Label TighteningTorqueSteel TighteningTorqueAluminum Capacity CavityName InterfaceSize MaxOperatingPressure BaseModel SettingRange SpecialSetting StandardSetting ItemType Size SymbolName PortType PortSize InterfaceType CavityType OrificeSize OrificePlugType OptionalLabel PilotValveSymbol AssemblyTime ProductionTestTime PrototypeTestTime ItemID CrackingPressure FlowRange PilotRatio PressureRange PilotSetting IsPlugged Index TestPrice LeadTime PositionID"))
        For i As Integer = 1 To 15
            attributeNames.Add("Free" & i)
        Next
        ' ItemCount is written only for accessories, the one mode in which the reader looks for
        ' it.
        If WriteAsAccessory Then attributeNames.Add("ItemCount")
        For Each attributeName As String In attributeNames
            Try
                ' Dropping underscores turns the attribute name into the property name, so
                ' Maximum_Flow_GPM becomes MaximumFlowGPM, and names without underscores pass
                ' through unchanged. A getter that fails is caught and its attribute is skipped.
                Dim value As Object = CallByName(oValveProperty, Replace(attributeName, "_", ""), CallType.Get)
                ' An empty string is not Nothing, so a field that the reader forced to "" is
                ' written back as an empty attribute.
                If value IsNot Nothing Then oElement.SetAttribute(attributeName, CStr(value))
            Catch ex As Exception
            End Try
        Next

        ' LinkedData and both list elements are written even when they are empty, and the reader
        ' turns them into empty collections either way.
        Dim linkedDataElement As XmlElement = xmlDoc.CreateElement("LinkedData")
        oElement.AppendChild(linkedDataElement)
        Dim listElement As XmlElement = xmlDoc.CreateElement("LinkedDocuments")
        linkedDataElement.AppendChild(listElement)
        If oValveProperty.LinkedDocs IsNot Nothing Then
            For Each oDocument As Documents In oValveProperty.LinkedDocs
                ' The reader walks these children by position and never checks their names, so it
                ' does not depend on the LinkedDocument and LinkedGeometry names.
                Dim docElement As XmlElement = xmlDoc.CreateElement("LinkedDocument")
                docElement.SetAttribute("FileName", oDocument.FileName)
                docElement.SetAttribute("FolderPath", oDocument.FolderPath)
                docElement.SetAttribute("Description", oDocument.Description)
                listElement.AppendChild(docElement)
            Next
        End If
        listElement = xmlDoc.CreateElement("LinkedGeometries")
        linkedDataElement.AppendChild(listElement)
        If oValveProperty.LinkedCADFiles IsNot Nothing Then
            For Each oDocument As Documents In oValveProperty.LinkedCADFiles
                Dim docElement As XmlElement = xmlDoc.CreateElement("LinkedGeometry")
                docElement.SetAttribute("FileName", oDocument.FileName)
                docElement.SetAttribute("FolderPath", oDocument.FolderPath)
                docElement.SetAttribute("Description", oDocument.Description)
                ' A Nothing angle is left out, and the reader then stores "0" for it.
                If oDocument.DeltaRotationAngle IsNot Nothing Then docElement.SetAttribute("DeltaRotationAngle", oDocument.DeltaRotationAngle)
                listElement.AppendChild(docElement)
            Next
        End If

        ' Skipping this in accessory mode keeps accessories one level deep, which matches the
        ' reader.
        If Not WriteAsAccessory Then
            listElement = xmlDoc.CreateElement("Accessories")
            oElement.AppendChild(listElement)
            If oValveProperty.Accessories IsNot Nothing Then
                For Each oAccessory As Accessory In oValveProperty.Accessories
                    Dim accessoryElement As XmlElement = GetXMLElementFromValveProperty(oAccessory.ModelData, "Accessory", xmlDoc, True)
                    ' AccessoryID goes on the same element as the model data, which is where the
                    ' reader looks for it in accessory mode.
                    accessoryElement.SetAttribute("AccessoryID", oAccessory.AccessoryID)
                    listElement.AppendChild(accessoryElement)
                Next
            End If
        End If
        Return oElement
    End Function

#End Region

End Class
