' Turns one valve XML element into a ValveProperty, or into an Accessory whose ModelData holds the
' values read from an accessory element. Each known attribute is trimmed and copied onto a
' late-bound object. Linked documents and geometries are then gathered from the LinkedData child.
' In valve mode, each element under the Accessories child is parsed by calling the same function
' again in accessory mode. Accessory mode hands its result back through the ByRef Accessory
' argument rather than the return value, so callers must read that argument.
Imports System.Xml

Imports PrideLia

Partial Public Class Manifold

    ''' <summary>
    ''' Two modes share one body. With ReadAsAccessory False, the filled ValveProperty is returned,
    ''' including its Accessories collection. With ReadAsAccessory True, a new Accessory is written
    ''' to oAccessory and a blank ValveProperty is returned. Attributes missing from cNode either
    ''' become "" or are left at the new object's defaults, depending on the block.
    ''' </summary>
    Private Function GetValvePropertyFromXMLElement(ByVal cNode As XmlNode, Optional ByVal ReadAsAccessory As Boolean = False, Optional ByRef oAccessory As Accessory = Nothing) As ValveProperty
        ' Declared As Object so that one set of assignments can target either a ModelData or a
        ' ValveProperty. Each property is resolved at run time, so a name that the chosen type
        ' lacks only fails when that line runs.
        Dim oAccessoryVP As Object
        If ReadAsAccessory Then
            ' Every accessory-mode call replaces the caller's oAccessory with a fresh instance.
            ' This is why the recursive loop further down can reuse one variable and still add a
            ' distinct Accessory on each pass.
            oAccessory = New Accessory
            oAccessoryVP = New ModelData
            ' AccessoryID is read only in accessory mode and lives on the Accessory itself, not on
            ' the model data.
            If cNode.Attributes.GetNamedItem("AccessoryID") IsNot Nothing Then oAccessory.AccessoryID = Trim$(cNode.Attributes.GetNamedItem("AccessoryID").InnerText) Else oAccessory.AccessoryID = ""
        Else
            oAccessoryVP = New ValveProperty
        End If

        ' In this group, an absent attribute always sets the property to "". A present one is
        ' stored with outer spaces removed, so Model_Code=" AB12 " becomes "AB12".
        If cNode.Attributes.GetNamedItem("Model_Code") IsNot Nothing Then oAccessoryVP.ModelCode = Trim$(cNode.Attributes.GetNamedItem("Model_Code").InnerText) Else oAccessoryVP.ModelCode = ""
        If cNode.Attributes.GetNamedItem("Part_Number") IsNot Nothing Then oAccessoryVP.PartNumber = Trim$(cNode.Attributes.GetNamedItem("Part_Number").InnerText) Else oAccessoryVP.PartNumber = ""
        If cNode.Attributes.GetNamedItem("Description") IsNot Nothing Then oAccessoryVP.Description = Trim$(cNode.Attributes.GetNamedItem("Description").InnerText) Else oAccessoryVP.Description = ""
        If cNode.Attributes.GetNamedItem("Manufacturer") IsNot Nothing Then oAccessoryVP.Manufacturer = Trim$(cNode.Attributes.GetNamedItem("Manufacturer").InnerText) Else oAccessoryVP.Manufacturer = ""
        If cNode.Attributes.GetNamedItem("Price") IsNot Nothing Then oAccessoryVP.Price = Trim$(cNode.Attributes.GetNamedItem("Price").InnerText) Else oAccessoryVP.Price = ""
        If cNode.Attributes.GetNamedItem("Maximum_Flow_GPM") IsNot Nothing Then oAccessoryVP.MaximumFlowGPM = Trim$(cNode.Attributes.GetNamedItem("Maximum_Flow_GPM").InnerText) Else oAccessoryVP.MaximumFlowGPM = ""
        If cNode.Attributes.GetNamedItem("Maximum_Flow_LPM") IsNot Nothing Then oAccessoryVP.MaximumFlowLPM = Trim$(cNode.Attributes.GetNamedItem("Maximum_Flow_LPM").InnerText) Else oAccessoryVP.MaximumFlowLPM = ""
        If cNode.Attributes.GetNamedItem("Maximum_Pressure_PSI") IsNot Nothing Then oAccessoryVP.MaximumPressurePSI = Trim$(cNode.Attributes.GetNamedItem("Maximum_Pressure_PSI").InnerText) Else oAccessoryVP.MaximumPressurePSI = ""
        If cNode.Attributes.GetNamedItem("Maximum_Pressure_BAR") IsNot Nothing Then oAccessoryVP.MaximumPressureBAR = Trim$(cNode.Attributes.GetNamedItem("Maximum_Pressure_BAR").InnerText) Else oAccessoryVP.MaximumPressureBAR = ""
        If cNode.Attributes.GetNamedItem("Tightening_Torque_LBFT") IsNot Nothing Then oAccessoryVP.TighteningTorqueLBFT = Trim$(cNode.Attributes.GetNamedItem("Tightening_Torque_LBFT").InnerText) Else oAccessoryVP.TighteningTorqueLBFT = ""
        If cNode.Attributes.GetNamedItem("Tightening_Torque_NM") IsNot Nothing Then oAccessoryVP.TighteningTorqueNM = Trim$(cNode.Attributes.GetNamedItem("Tightening_Torque_NM").InnerText) Else oAccessoryVP.TighteningTorqueNM = ""
        If cNode.Attributes.GetNamedItem("Coil_Torque_LBFT") IsNot Nothing Then oAccessoryVP.CoilTorqueLBFT = Trim$(cNode.Attributes.GetNamedItem("Coil_Torque_LBFT").InnerText) Else oAccessoryVP.CoilTorqueLBFT = ""
        If cNode.Attributes.GetNamedItem("Coil_Torque_NM") IsNot Nothing Then oAccessoryVP.CoilTorqueNM = Trim$(cNode.Attributes.GetNamedItem("Coil_Torque_NM").InnerText) Else oAccessoryVP.CoilTorqueNM = ""
        If cNode.Attributes.GetNamedItem("Coil_Torque") IsNot Nothing Then oAccessoryVP.CoilTorque = Trim$(cNode.Attributes.GetNamedItem("Coil_Torque").InnerText) Else oAccessoryVP.CoilTorque = ""
        If cNode.Attributes.GetNamedItem("Setting") IsNot Nothing Then oAccessoryVP.Setting = Trim$(cNode.Attributes.GetNamedItem("Setting").InnerText) Else oAccessoryVP.Setting = ""
        If cNode.Attributes.GetNamedItem("SealKit") IsNot Nothing Then oAccessoryVP.SealKit = Trim$(cNode.Attributes.GetNamedItem("SealKit").InnerText) Else oAccessoryVP.SealKit = ""
        If cNode.Attributes.GetNamedItem("Label") IsNot Nothing Then oAccessoryVP.Label = Trim$(cNode.Attributes.GetNamedItem("Label").InnerText) Else oAccessoryVP.Label = ""
        If cNode.Attributes.GetNamedItem("TighteningTorqueSteel") IsNot Nothing Then oAccessoryVP.TighteningTorqueSteel = Trim$(cNode.Attributes.GetNamedItem("TighteningTorqueSteel").InnerText) Else oAccessoryVP.TighteningTorqueSteel = ""
        If cNode.Attributes.GetNamedItem("TighteningTorqueAluminum") IsNot Nothing Then oAccessoryVP.TighteningTorqueAluminum = Trim$(cNode.Attributes.GetNamedItem("TighteningTorqueAluminum").InnerText) Else oAccessoryVP.TighteningTorqueAluminum = ""
        If cNode.Attributes.GetNamedItem("Capacity") IsNot Nothing Then oAccessoryVP.Capacity = Trim$(cNode.Attributes.GetNamedItem("Capacity").InnerText) Else oAccessoryVP.Capacity = ""
        If cNode.Attributes.GetNamedItem("CavityName") IsNot Nothing Then oAccessoryVP.CavityName = Trim$(cNode.Attributes.GetNamedItem("CavityName").InnerText) Else oAccessoryVP.CavityName = ""
        If cNode.Attributes.GetNamedItem("InterfaceSize") IsNot Nothing Then oAccessoryVP.InterfaceSize = Trim$(cNode.Attributes.GetNamedItem("InterfaceSize").InnerText) Else oAccessoryVP.InterfaceSize = ""
        If cNode.Attributes.GetNamedItem("MaxOperatingPressure") IsNot Nothing Then oAccessoryVP.MaxOperatingPressure = Trim$(cNode.Attributes.GetNamedItem("MaxOperatingPressure").InnerText) Else oAccessoryVP.MaxOperatingPressure = ""
        If cNode.Attributes.GetNamedItem("BaseModel") IsNot Nothing Then oAccessoryVP.BaseModel = Trim$(cNode.Attributes.GetNamedItem("BaseModel").InnerText) Else oAccessoryVP.BaseModel = ""
        If cNode.Attributes.GetNamedItem("SettingRange") IsNot Nothing Then oAccessoryVP.SettingRange = Trim$(cNode.Attributes.GetNamedItem("SettingRange").InnerText) Else oAccessoryVP.SettingRange = ""
        If cNode.Attributes.GetNamedItem("SpecialSetting") IsNot Nothing Then oAccessoryVP.SpecialSetting = Trim$(cNode.Attributes.GetNamedItem("SpecialSetting").InnerText) Else oAccessoryVP.SpecialSetting = ""
        If cNode.Attributes.GetNamedItem("StandardSetting") IsNot Nothing Then oAccessoryVP.StandardSetting = Trim$(cNode.Attributes.GetNamedItem("StandardSetting").InnerText) Else oAccessoryVP.StandardSetting = ""
        If cNode.Attributes.GetNamedItem("ItemType") IsNot Nothing Then oAccessoryVP.ItemType = Trim$(cNode.Attributes.GetNamedItem("ItemType").InnerText) Else oAccessoryVP.ItemType = ""
        If cNode.Attributes.GetNamedItem("Size") IsNot Nothing Then oAccessoryVP.Size = Trim$(cNode.Attributes.GetNamedItem("Size").InnerText) Else oAccessoryVP.Size = ""
        If cNode.Attributes.GetNamedItem("SymbolName") IsNot Nothing Then oAccessoryVP.SymbolName = Trim$(cNode.Attributes.GetNamedItem("SymbolName").InnerText) Else oAccessoryVP.SymbolName = ""
        If cNode.Attributes.GetNamedItem("PortType") IsNot Nothing Then oAccessoryVP.PortType = Trim$(cNode.Attributes.GetNamedItem("PortType").InnerText) Else oAccessoryVP.PortType = ""
        If cNode.Attributes.GetNamedItem("PortSize") IsNot Nothing Then oAccessoryVP.PortSize = Trim$(cNode.Attributes.GetNamedItem("PortSize").InnerText) Else oAccessoryVP.PortSize = ""
        If cNode.Attributes.GetNamedItem("InterfaceType") IsNot Nothing Then oAccessoryVP.InterfaceType = Trim$(cNode.Attributes.GetNamedItem("InterfaceType").InnerText) Else oAccessoryVP.InterfaceType = ""
        If cNode.Attributes.GetNamedItem("CavityType") IsNot Nothing Then oAccessoryVP.CavityType = Trim$(cNode.Attributes.GetNamedItem("CavityType").InnerText) Else oAccessoryVP.CavityType = ""

        ' Unlike the block above, these seven attributes are assigned only when present. If they
        ' are missing, the property keeps whatever value the newly created object started with,
        ' rather than being cleared to "".
        If cNode.Attributes.GetNamedItem("OrificeSize") IsNot Nothing Then oAccessoryVP.OrificeSize = Trim$(cNode.Attributes.GetNamedItem("OrificeSize").InnerText)
        If cNode.Attributes.GetNamedItem("OrificePlugType") IsNot Nothing Then oAccessoryVP.OrificePlugType = Trim$(cNode.Attributes.GetNamedItem("OrificePlugType").InnerText)
        If cNode.Attributes.GetNamedItem("OptionalLabel") IsNot Nothing Then oAccessoryVP.OptionalLabel = Trim$(cNode.Attributes.GetNamedItem("OptionalLabel").InnerText)
        If cNode.Attributes.GetNamedItem("PilotValveSymbol") IsNot Nothing Then oAccessoryVP.PilotValveSymbol = Trim$(cNode.Attributes.GetNamedItem("PilotValveSymbol").InnerText)
        If cNode.Attributes.GetNamedItem("AssemblyTime") IsNot Nothing Then oAccessoryVP.AssemblyTime = Trim$(cNode.Attributes.GetNamedItem("AssemblyTime").InnerText)
        If cNode.Attributes.GetNamedItem("ProductionTestTime") IsNot Nothing Then oAccessoryVP.ProductionTestTime = Trim$(cNode.Attributes.GetNamedItem("ProductionTestTime").InnerText)
        If cNode.Attributes.GetNamedItem("PrototypeTestTime") IsNot Nothing Then oAccessoryVP.PrototypeTestTime = Trim(cNode.Attributes.GetNamedItem("PrototypeTestTime").InnerText)

        ' Each of these Try blocks discards any exception raised while reading or assigning its
        ' one attribute. The property then keeps its earlier value, and the remaining attributes
        ' are still processed.
        Try
            If cNode.Attributes.GetNamedItem("ItemID") IsNot Nothing Then oAccessoryVP.ItemID = Trim$(cNode.Attributes.GetNamedItem("ItemID").InnerText) Else oAccessoryVP.ItemID = ""

        Catch ex As Exception

        End Try

        Try
            If cNode.Attributes.GetNamedItem("CrackingPressure") IsNot Nothing Then oAccessoryVP.CrackingPressure = Trim$(cNode.Attributes.GetNamedItem("CrackingPressure").InnerText) Else oAccessoryVP.CrackingPressure = ""
        Catch ex As Exception

        End Try

        Try
            If cNode.Attributes.GetNamedItem("FlowRange") IsNot Nothing Then oAccessoryVP.FlowRange = Trim$(cNode.Attributes.GetNamedItem("FlowRange").InnerText) Else oAccessoryVP.FlowRange = ""
        Catch ex As Exception

        End Try

        Try
            If cNode.Attributes.GetNamedItem("PilotRatio") IsNot Nothing Then oAccessoryVP.PilotRatio = Trim$(cNode.Attributes.GetNamedItem("PilotRatio").InnerText) Else oAccessoryVP.PilotRatio = ""
        Catch ex As Exception

        End Try

        Try
            If cNode.Attributes.GetNamedItem("PressureRange") IsNot Nothing Then oAccessoryVP.PressureRange = Trim$(cNode.Attributes.GetNamedItem("PressureRange").InnerText) Else oAccessoryVP.PressureRange = ""
        Catch ex As Exception

        End Try

        Try
            If cNode.Attributes.GetNamedItem("PilotSetting") IsNot Nothing Then oAccessoryVP.PilotSetting = Trim$(cNode.Attributes.GetNamedItem("PilotSetting").InnerText) Else oAccessoryVP.PilotSetting = ""
        Catch ex As Exception

        End Try

        ' Free1 through Free15 are each passed to SetValveFreeProperty with their 1-based index.
        ' An absent attribute passes "", so all fifteen slots are set on every call. For example,
        ' Free3="x" yields the call (obj, 3, "x").
        For i As Integer = 1 To 15
            Dim strfrr As String = ""
            If cNode.Attributes.GetNamedItem("Free" + i.ToString) IsNot Nothing Then
                strfrr = Trim$(cNode.Attributes.GetNamedItem("Free" + i.ToString).InnerText)
            End If
            SetValveFreeProperty(oAccessoryVP, i, strfrr)
        Next

        ' IsPlugged is touched only when the attribute exists. When it is absent, the property
        ' keeps its initial value, and an empty attribute sets it to False.
        If (cNode.Attributes.GetNamedItem("IsPlugged") IsNot Nothing) Then
            If cNode.Attributes.GetNamedItem("IsPlugged").InnerText <> "" Then
                ' The text goes to CBool untrimmed and outside any Try. A value CBool cannot
                ' convert, such as "yes", therefore raises out of this function.
                oAccessoryVP.IsPlugged = CBool(cNode.Attributes.GetNamedItem("IsPlugged").InnerText)
            Else
                oAccessoryVP.IsPlugged = False
            End If
        End If

        Try
            If cNode.Attributes.GetNamedItem("Index") IsNot Nothing Then oAccessoryVP.Index = Trim$(cNode.Attributes.GetNamedItem("Index").InnerText) Else oAccessoryVP.Index = ""
        Catch ex As Exception

        End Try

        Try
            If cNode.Attributes.GetNamedItem("TestPrice") IsNot Nothing Then oAccessoryVP.TestPrice = Trim$(cNode.Attributes.GetNamedItem("TestPrice").InnerText) Else oAccessoryVP.TestPrice = ""
        Catch ex As Exception

        End Try

        Try
            If cNode.Attributes.GetNamedItem("LeadTime") IsNot Nothing Then oAccessoryVP.LeadTime = Trim$(cNode.Attributes.GetNamedItem("LeadTime").InnerText) Else oAccessoryVP.LeadTime = ""
        Catch ex As Exception

        End Try


        Try
            If cNode.Attributes.GetNamedItem("PositionID") IsNot Nothing Then oAccessoryVP.PositionID = Trim$(cNode.Attributes.GetNamedItem("PositionID").InnerText) Else oAccessoryVP.PositionID = ""
        Catch ex As Exception

        End Try
        'Load Linked Data
        Dim cLinkedNode As XmlNode = Nothing
        Dim nCADList As XmlNode = Nothing
        Dim oCADFileNameList As New Collection
        Dim oLinkedDocs As New Collection
        Dim oLinkedCADFileName As Documents

        ' Linked data is optional. Without a LinkedData child, both collections stay empty but are
        ' still assigned to the result below.
        cLinkedNode = cNode.SelectSingleNode("LinkedData")
        If Not cLinkedNode Is Nothing Then
            nCADList = cLinkedNode.SelectSingleNode("LinkedDocuments")
            If nCADList IsNot Nothing Then
                Dim oDocument As Documents
                For i As Integer = 0 To nCADList.ChildNodes.Count - 1
                    ' Every child node of LinkedDocuments is read, with no element-type check.
                    ' FileName, FolderPath and Description are dereferenced without a null test,
                    ' so each child is expected to be an element carrying all three attributes.
                    oDocument.FileName = nCADList.ChildNodes.Item(i).Attributes.GetNamedItem("FileName").InnerText
                    oDocument.FolderPath = nCADList.ChildNodes.Item(i).Attributes.GetNamedItem("FolderPath").InnerText
                    oDocument.Description = nCADList.ChildNodes.Item(i).Attributes.GetNamedItem("Description").InnerText

                    oLinkedDocs.Add(oDocument)
                Next
            End If

            nCADList = cLinkedNode.SelectSingleNode("LinkedGeometries")
            If nCADList IsNot Nothing Then

                For i As Integer = 0 To nCADList.ChildNodes.Count - 1
                    ' The same three attributes are required on every LinkedGeometries child.
                    ' These values fill the single oLinkedCADFileName variable, which is reused
                    ' across iterations and added to oCADFileNameList once per child.
                    oLinkedCADFileName.FileName = nCADList.ChildNodes.Item(i).Attributes.GetNamedItem("FileName").InnerText
                    oLinkedCADFileName.FolderPath = nCADList.ChildNodes.Item(i).Attributes.GetNamedItem("FolderPath").InnerText
                    oLinkedCADFileName.Description = nCADList.ChildNodes.Item(i).Attributes.GetNamedItem("Description").InnerText
                    Try
                        ' An absent DeltaRotationAngle becomes "0", not "". An exception from this
                        ' assignment is swallowed, leaving the field as it was from the previous
                        ' iteration or from its declaration.
                        If nCADList.ChildNodes.Item(i).Attributes.GetNamedItem("DeltaRotationAngle") IsNot Nothing Then oLinkedCADFileName.DeltaRotationAngle = Trim$(nCADList.ChildNodes.Item(i).Attributes.GetNamedItem("DeltaRotationAngle").InnerText) Else oLinkedCADFileName.DeltaRotationAngle = "0"
                    Catch ex As Exception

                    End Try
                    oCADFileNameList.Add(oLinkedCADFileName)
                Next
            End If

        End If

        ' Both linked collections are always assigned, even when empty, so LinkedCADFiles and
        ' LinkedDocs are never left unset by this function.
        oAccessoryVP.LinkedCADFiles = oCADFileNameList
        oAccessoryVP.LinkedDocs = oLinkedDocs


        If ReadAsAccessory Then
            Try
                ' ItemCount is read only for accessories and defaults to "1" when the attribute is
                ' absent.
                If cNode.Attributes.GetNamedItem("ItemCount") IsNot Nothing Then oAccessoryVP.ItemCount = Trim$(cNode.Attributes.GetNamedItem("ItemCount").InnerText) Else oAccessoryVP.ItemCount = "1"
            Catch ex As Exception

            End Try
            ' The model data is attached to the Accessory before returning. The ByRef oAccessory
            ' is the only route by which accessory-mode results reach the caller.
            oAccessory.ModelData = oAccessoryVP

            ' In accessory mode the return value is a new, unfilled ValveProperty. Callers in that
            ' mode use oAccessory instead.
            GetValvePropertyFromXMLElement = New ValveProperty
        Else
            Dim cAccessoryNode As XmlNode = Nothing
            cAccessoryNode = cNode.SelectSingleNode("Accessories")
            Dim oAccessories As Collection = New Collection
            Dim oChildAccessory As Accessory = Nothing
            If cAccessoryNode IsNot Nothing Then
                For i As Integer = 0 To cAccessoryNode.ChildNodes.Count - 1
                    ' Whitespace, comment and other non-element children of Accessories are
                    ' skipped, so only real elements are parsed as accessories.
                    If cAccessoryNode.ChildNodes.Item(i).NodeType <> XmlNodeType.Element Then Continue For
                    ' The recursive call runs in accessory mode, which never reads an Accessories
                    ' child. Recursion is therefore one level deep, and any Accessories nested
                    ' inside an accessory element are ignored. Its return value is discarded; the
                    ' result arrives in oChildAccessory.
                    GetValvePropertyFromXMLElement(cAccessoryNode.ChildNodes.Item(i), True, oChildAccessory)
                    oAccessories.Add(oChildAccessory)
                Next
            End If

            ' The collection is assigned even when the element has no Accessories child, in which
            ' case it is empty. Its order follows the document order of the accessory elements.
            oAccessoryVP.Accessories = oAccessories
            GetValvePropertyFromXMLElement = oAccessoryVP
        End If
    End Function

End Class
