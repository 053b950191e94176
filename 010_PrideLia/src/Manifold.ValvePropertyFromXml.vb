' Turns one catalog XML element into a valve property object by reading its attributes, its linked
' documents and geometries, and its accessory children. GetValvePropertyFromXMLElement fills a
' late-bound object with trimmed attribute text, hands the fifteen Free slots to
' SetValveFreeProperty, then builds the linked-data collections. In accessory mode it wraps a
' ModelData in a new Accessory, hands that back through the ByRef argument and stops. Otherwise it
' reads the Accessories child by calling itself in accessory mode once per element child, so
' accessories of accessories are never read.
Imports System.Math
Imports System.Runtime.InteropServices
Imports Scripting
Imports Microsoft.Win32.Registry


Partial Public Class Manifold

    ''' <summary>
    ''' The result arrives by one of two routes. In the normal path the filled ValveProperty is
    ''' returned. With ReadAsAccessory set, the function result stays Nothing and the caller must
    ''' use the Accessory written into oAccessory. cNode must not be Nothing, since every lookup
    ''' dereferences cNode.Attributes.
    ''' </summary>
    Private Function GetValvePropertyFromXMLElement(ByVal cNode As Xml.XmlNode, Optional ByVal ReadAsAccessory As Boolean = False, Optional ByRef oAccessory As Cavity.Accessory = Nothing) As Cavity.ValveProperty

        Dim sLinkedDocument As Cavity.Documents
        Dim sLinkedCADFile As Cavity.Documents
        Dim oChildAccessory As Cavity.Accessory
        Dim lAccessoriesNode As Xml.XmlNode
        Dim lLinkedDocNode As Xml.XmlNode
        Dim oAccessories As Collection
        Dim oLinkedCADFiles As Collection
        Dim oLinkedDocs As Collection
        ' Declared As Object so the same reading code can fill either a ValveProperty or a
        ' ModelData. Every member assignment below is resolved by name at run time, so the member
        ' must exist on whichever type was created here, or the assignment throws.
        Dim moValveProperty As Object

        If ReadAsAccessory = True Then
            oAccessory = New Cavity.Accessory
            ' In accessory mode the attributes go into a ModelData rather than a ValveProperty; it
            ' is attached to the new Accessory only after the linked data has been read.
            moValveProperty = New Cavity.ModelData
            ' An absent AccessoryID becomes an empty string rather than being left unset; present
            ' text is trimmed, so AccessoryID=" A1 " gives "A1".
            If cNode.Attributes.GetNamedItem("AccessoryID") IsNot Nothing Then
                oAccessory.AccessoryID = Trim(cNode.Attributes.GetNamedItem("AccessoryID").InnerText)
            Else
                oAccessory.AccessoryID = ""
            End If
        Else
            ' In the normal path no Accessory is created, so oAccessory is left exactly as the
            ' caller passed it.
            moValveProperty = New Cavity.ValveProperty
        End If

        Dim iCount As Integer
        Dim sFreeN As String
        Dim lLinkedCADFilesNode As Xml.XmlNode
        Dim lNode As Xml.XmlNode

        ' Each block from here to SymbolName follows one pattern: a present attribute gives its
        ' trimmed text, an absent one gives "". So Model_Code=" 4-way " yields ModelCode "4-way",
        ' and a node without Model_Code yields "". If a target property is not a String, the late
        ' binder converts the text at assignment, and text it cannot convert throws out of this
        ' function because these blocks have no Try.
        If cNode.Attributes.GetNamedItem("Model_Code") IsNot Nothing Then
            moValveProperty.ModelCode = Trim(cNode.Attributes.GetNamedItem("Model_Code").InnerText)
        Else
            moValveProperty.ModelCode = ""
        End If

        If cNode.Attributes.GetNamedItem("Part_Number") IsNot Nothing Then
            moValveProperty.PartNumber = Trim(cNode.Attributes.GetNamedItem("Part_Number").InnerText)
        Else
            moValveProperty.PartNumber = ""
        End If

        If cNode.Attributes.GetNamedItem("Description") IsNot Nothing Then
            moValveProperty.Description = Trim(cNode.Attributes.GetNamedItem("Description").InnerText)
        Else
            moValveProperty.Description = ""
        End If

        If cNode.Attributes.GetNamedItem("Manufacturer") IsNot Nothing Then
            moValveProperty.Manufacturer = Trim(cNode.Attributes.GetNamedItem("Manufacturer").InnerText)
        Else
            moValveProperty.Manufacturer = ""
        End If

        If cNode.Attributes.GetNamedItem("Price") IsNot Nothing Then
            moValveProperty.Price = Trim(cNode.Attributes.GetNamedItem("Price").InnerText)
        Else
            moValveProperty.Price = ""
        End If

        If cNode.Attributes.GetNamedItem("Maximum_Flow_GPM") IsNot Nothing Then
            moValveProperty.MaximumFlowGPM = Trim(cNode.Attributes.GetNamedItem("Maximum_Flow_GPM").InnerText)
        Else
            moValveProperty.MaximumFlowGPM = ""
        End If

        If cNode.Attributes.GetNamedItem("Maximum_Flow_LPM") IsNot Nothing Then
            moValveProperty.MaximumFlowLPM = Trim(cNode.Attributes.GetNamedItem("Maximum_Flow_LPM").InnerText)
        Else
            moValveProperty.MaximumFlowLPM = ""
        End If

        If cNode.Attributes.GetNamedItem("Maximum_Pressure_PSI") IsNot Nothing Then
            moValveProperty.MaximumPressurePSI = Trim(cNode.Attributes.GetNamedItem("Maximum_Pressure_PSI").InnerText)
        Else
            moValveProperty.MaximumPressurePSI = ""
        End If

        If cNode.Attributes.GetNamedItem("Maximum_Pressure_BAR") IsNot Nothing Then
            moValveProperty.MaximumPressureBAR = Trim(cNode.Attributes.GetNamedItem("Maximum_Pressure_BAR").InnerText)
        Else
            moValveProperty.MaximumPressureBAR = ""
        End If

        If cNode.Attributes.GetNamedItem("Tightening_Torque_LBFT") IsNot Nothing Then
            moValveProperty.TighteningTorqueLBFT = Trim(cNode.Attributes.GetNamedItem("Tightening_Torque_LBFT").InnerText)
        Else
            moValveProperty.TighteningTorqueLBFT = ""
        End If

        If cNode.Attributes.GetNamedItem("Tightening_Torque_NM") IsNot Nothing Then
            moValveProperty.TighteningTorqueNM = Trim(cNode.Attributes.GetNamedItem("Tightening_Torque_NM").InnerText)
        Else
            moValveProperty.TighteningTorqueNM = ""
        End If

        If cNode.Attributes.GetNamedItem("Coil_Torque_LBFT") IsNot Nothing Then
            moValveProperty.CoilTorqueLBFT = Trim(cNode.Attributes.GetNamedItem("Coil_Torque_LBFT").InnerText)
        Else
            moValveProperty.CoilTorqueLBFT = ""
        End If

        If cNode.Attributes.GetNamedItem("Coil_Torque_NM") IsNot Nothing Then
            moValveProperty.CoilTorqueNM = Trim(cNode.Attributes.GetNamedItem("Coil_Torque_NM").InnerText)
        Else
            moValveProperty.CoilTorqueNM = ""
        End If

        If cNode.Attributes.GetNamedItem("Coil_Torque") IsNot Nothing Then
            moValveProperty.CoilTorque = Trim(cNode.Attributes.GetNamedItem("Coil_Torque").InnerText)
        Else
            moValveProperty.CoilTorque = ""
        End If
        If cNode.Attributes.GetNamedItem("Setting") IsNot Nothing Then
            moValveProperty.Setting = Trim(cNode.Attributes.GetNamedItem("Setting").InnerText)
        Else
            moValveProperty.Setting = ""
        End If
        If cNode.Attributes.GetNamedItem("SealKit") IsNot Nothing Then
            moValveProperty.SealKit = Trim(cNode.Attributes.GetNamedItem("SealKit").InnerText)
        Else
            moValveProperty.SealKit = ""
        End If

        If cNode.Attributes.GetNamedItem("Label") IsNot Nothing Then
            moValveProperty.Label = Trim(cNode.Attributes.GetNamedItem("Label").InnerText)
        Else
            moValveProperty.Label = ""
        End If

        If cNode.Attributes.GetNamedItem("TighteningTorqueSteel") IsNot Nothing Then
            moValveProperty.TighteningTorqueSteel = Trim(cNode.Attributes.GetNamedItem("TighteningTorqueSteel").InnerText)
        Else
            moValveProperty.TighteningTorqueSteel = ""
        End If

        If cNode.Attributes.GetNamedItem("TighteningTorqueAluminum") IsNot Nothing Then
            moValveProperty.TighteningTorqueAluminum = Trim(cNode.Attributes.GetNamedItem("TighteningTorqueAluminum").InnerText)
        Else
            moValveProperty.TighteningTorqueAluminum = ""
        End If

        If cNode.Attributes.GetNamedItem("Capacity") IsNot Nothing Then
            moValveProperty.Capacity = Trim(cNode.Attributes.GetNamedItem("Capacity").InnerText)
        Else
            moValveProperty.Capacity = ""
        End If
        If cNode.Attributes.GetNamedItem("CavityName") IsNot Nothing Then
            moValveProperty.CavityName = Trim(cNode.Attributes.GetNamedItem("CavityName").InnerText)
        Else
            moValveProperty.CavityName = ""
        End If
        If cNode.Attributes.GetNamedItem("InterfaceSize") IsNot Nothing Then
            moValveProperty.InterfaceSize = Trim(cNode.Attributes.GetNamedItem("InterfaceSize").InnerText)
        Else
            moValveProperty.InterfaceSize = ""
        End If
        If cNode.Attributes.GetNamedItem("MaxOperatingPressure") IsNot Nothing Then
            moValveProperty.MaxOperatingPressure = Trim(cNode.Attributes.GetNamedItem("MaxOperatingPressure").InnerText)
        Else
            moValveProperty.MaxOperatingPressure = ""
        End If
        If cNode.Attributes.GetNamedItem("BaseModel") IsNot Nothing Then
            moValveProperty.BaseModel = Trim(cNode.Attributes.GetNamedItem("BaseModel").InnerText)
        Else
            moValveProperty.BaseModel = ""
        End If
        If cNode.Attributes.GetNamedItem("SettingRange") IsNot Nothing Then
            moValveProperty.SettingRange = Trim(cNode.Attributes.GetNamedItem("SettingRange").InnerText)
        Else
            moValveProperty.SettingRange = ""
        End If
        If cNode.Attributes.GetNamedItem("SpecialSetting") IsNot Nothing Then
            moValveProperty.SpecialSetting = Trim(cNode.Attributes.GetNamedItem("SpecialSetting").InnerText)
        Else
            moValveProperty.SpecialSetting = ""
        End If
        If cNode.Attributes.GetNamedItem("StandardSetting") IsNot Nothing Then
            moValveProperty.StandardSetting = Trim(cNode.Attributes.GetNamedItem("StandardSetting").InnerText)
        Else
            moValveProperty.StandardSetting = ""
        End If
        If cNode.Attributes.GetNamedItem("ItemType") IsNot Nothing Then
            moValveProperty.ItemType = Trim(cNode.Attributes.GetNamedItem("ItemType").InnerText)
        Else
            moValveProperty.ItemType = ""
        End If
        If cNode.Attributes.GetNamedItem("Size") IsNot Nothing Then
            moValveProperty.Size = Trim(cNode.Attributes.GetNamedItem("Size").InnerText)
        Else
            moValveProperty.Size = ""
        End If
        If cNode.Attributes.GetNamedItem("SymbolName") IsNot Nothing Then
            moValveProperty.SymbolName = Trim(cNode.Attributes.GetNamedItem("SymbolName").InnerText)
        Else
            moValveProperty.SymbolName = ""
        End If

        ' The port and interface attributes use the same present-trimmed, absent-empty rule as the
        ' blocks above.
        If cNode.Attributes.GetNamedItem("PortType") IsNot Nothing Then
            moValveProperty.PortType = Trim(cNode.Attributes.GetNamedItem("PortType").InnerText)
        Else
            moValveProperty.PortType = ""
        End If
        If cNode.Attributes.GetNamedItem("PortSize") IsNot Nothing Then
            moValveProperty.PortSize = Trim(cNode.Attributes.GetNamedItem("PortSize").InnerText)
        Else
            moValveProperty.PortSize = ""
        End If
        If cNode.Attributes.GetNamedItem("InterfaceType") IsNot Nothing Then
            moValveProperty.InterfaceType = Trim(cNode.Attributes.GetNamedItem("InterfaceType").InnerText)
        Else
            moValveProperty.InterfaceType = ""
        End If
        If cNode.Attributes.GetNamedItem("CavityType") IsNot Nothing Then
            moValveProperty.CavityType = Trim(cNode.Attributes.GetNamedItem("CavityType").InnerText)
        Else
            moValveProperty.CavityType = ""
        End If

        ' Unlike the blocks above, the seven attributes from OrificeSize to PrototypeTestTime have
        ' no Else branch. When one is absent, the property keeps whatever value the newly created
        ' object already holds.
        If cNode.Attributes.GetNamedItem("OrificeSize") IsNot Nothing Then
            moValveProperty.OrificeSize = Trim(cNode.Attributes.GetNamedItem("OrificeSize").InnerText)
        End If
        If cNode.Attributes.GetNamedItem("OrificePlugType") IsNot Nothing Then
            moValveProperty.OrificePlugType = Trim(cNode.Attributes.GetNamedItem("OrificePlugType").InnerText)
        End If
        If cNode.Attributes.GetNamedItem("OptionalLabel") IsNot Nothing Then
            moValveProperty.OptionalLabel = Trim(cNode.Attributes.GetNamedItem("OptionalLabel").InnerText)
        End If
        If cNode.Attributes.GetNamedItem("PilotValveSymbol") IsNot Nothing Then
            moValveProperty.PilotValveSymbol = Trim(cNode.Attributes.GetNamedItem("PilotValveSymbol").InnerText)
        End If
        If cNode.Attributes.GetNamedItem("AssemblyTime") IsNot Nothing Then
            moValveProperty.AssemblyTime = Trim(cNode.Attributes.GetNamedItem("AssemblyTime").InnerText)
        End If
        If cNode.Attributes.GetNamedItem("ProductionTestTime") IsNot Nothing Then
            moValveProperty.ProductionTestTime = Trim(cNode.Attributes.GetNamedItem("ProductionTestTime").InnerText)
        End If
        If cNode.Attributes.GetNamedItem("PrototypeTestTime") IsNot Nothing Then
            moValveProperty.PrototypeTestTime = Trim(cNode.Attributes.GetNamedItem("PrototypeTestTime").InnerText)
        End If

        ' ItemID and the other attributes wrapped in Try blocks are read with every error
        ' discarded. If the late-bound assignment fails for the runtime type, that property is
        ' left as it was and parsing continues with the next attribute.
        Try
            If cNode.Attributes.GetNamedItem("ItemID") IsNot Nothing Then
                moValveProperty.ItemID = Trim(cNode.Attributes.GetNamedItem("ItemID").InnerText)
            Else
                moValveProperty.ItemID = ""
            End If
        Catch ex As Exception

        End Try

        Try
            If cNode.Attributes.GetNamedItem("CrackingPressure") IsNot Nothing Then
                moValveProperty.CrackingPressure = Trim(cNode.Attributes.GetNamedItem("CrackingPressure").InnerText)
            Else
                moValveProperty.CrackingPressure = ""
            End If
        Catch ex As Exception

        End Try

        Try
            If cNode.Attributes.GetNamedItem("FlowRange") IsNot Nothing Then
                moValveProperty.FlowRange = Trim(cNode.Attributes.GetNamedItem("FlowRange").InnerText)
            Else
                moValveProperty.FlowRange = ""
            End If
        Catch ex As Exception

        End Try

        Try
            If cNode.Attributes.GetNamedItem("PilotRatio") IsNot Nothing Then
                moValveProperty.PilotRatio = Trim(cNode.Attributes.GetNamedItem("PilotRatio").InnerText)
            Else
                moValveProperty.PilotRatio = ""
            End If
        Catch ex As Exception

        End Try

        Try
            If cNode.Attributes.GetNamedItem("PressureRange") IsNot Nothing Then
                moValveProperty.PressureRange = Trim(cNode.Attributes.GetNamedItem("PressureRange").InnerText)
            Else
                moValveProperty.PressureRange = ""
            End If
        Catch ex As Exception

        End Try
        Try
            If cNode.Attributes.GetNamedItem("PilotSetting") IsNot Nothing Then
                moValveProperty.PilotSetting = Trim(cNode.Attributes.GetNamedItem("PilotSetting").InnerText)
            Else
                moValveProperty.PilotSetting = ""
            End If
        Catch ex As Exception

        End Try
        ' All fifteen Free slots are written on every call, numbered to match the attribute names
        ' Free1 through Free15; when iCount is 7, the attribute looked up is Free7.
        For iCount = 1 To 15
            ' Reset on each pass, so a missing FreeN attribute sends an empty string rather than
            ' the previous slot's text.
            sFreeN = ""

            If cNode.Attributes.GetNamedItem("Free" & iCount.ToString) IsNot Nothing Then
                sFreeN = Trim(cNode.Attributes.GetNamedItem("Free" & iCount.ToString).InnerText)
            End If

            ' The late-bound object itself, the slot number and the text go to
            ' SetValveFreeProperty, so absent slots are still written, with "".
            SetValveFreeProperty(moValveProperty, iCount, sFreeN)
        Next iCount

        ' IsPlugged is converted with CBool only when its text is non-empty; an empty attribute
        ' sets False, and an absent one leaves the property untouched. "True" or "false" in any
        ' case converts, as does a number, with "0" giving False and other numbers True. Any other
        ' text raises an InvalidCastException that is not caught here. The text is not trimmed
        ' before the emptiness check.
        If cNode.Attributes.GetNamedItem("IsPlugged") IsNot Nothing Then
            If cNode.Attributes.GetNamedItem("IsPlugged").InnerText <> "" Then
                moValveProperty.IsPlugged = CBool(cNode.Attributes.GetNamedItem("IsPlugged").InnerText)
            Else
                moValveProperty.IsPlugged = False
            End If
        End If
        ' Index and TestPrice use the same discard-on-error pattern as ItemID, but they are read
        ' after the Free slots and IsPlugged.
        Try
            If cNode.Attributes.GetNamedItem("Index") IsNot Nothing Then
                moValveProperty.Index = Trim(cNode.Attributes.GetNamedItem("Index").InnerText)
            Else
                moValveProperty.Index = ""
            End If
        Catch ex As Exception

        End Try

        Try
            If cNode.Attributes.GetNamedItem("TestPrice") IsNot Nothing Then
                moValveProperty.TestPrice = Trim(cNode.Attributes.GetNamedItem("TestPrice").InnerText)
            Else
                moValveProperty.TestPrice = ""
            End If
        Catch ex As Exception

        End Try

        ' A bare name in SelectSingleNode matches a direct child element named LinkedData and
        ' returns Nothing when there is none.
        lLinkedDocNode = cNode.SelectSingleNode("LinkedData")
        ' Both collections are created before the check, so a node without LinkedData ends with
        ' two empty collections rather than Nothing.
        oLinkedCADFiles = New Collection
        oLinkedDocs = New Collection

        If Not lLinkedDocNode Is Nothing Then
            lNode = lLinkedDocNode.SelectSingleNode("LinkedDocuments")
            If Not lNode Is Nothing Then
                ' Every child of LinkedDocuments is taken as a document entry, with no node-type
                ' filter. Each child must carry FileName, FolderPath and Description attributes. A
                ' missing one makes GetNamedItem return Nothing, and the InnerText read then
                ' throws, ending the whole parse. These three values are stored untrimmed, unlike
                ' the top-level attributes.
                For lIndex As Integer = 0 To lNode.ChildNodes.Count - 1
                    sLinkedDocument.FileName = lNode.ChildNodes(lIndex).Attributes.GetNamedItem("FileName").InnerText
                    sLinkedDocument.FolderPath = lNode.ChildNodes(lIndex).Attributes.GetNamedItem("FolderPath").InnerText
                    sLinkedDocument.Description = lNode.ChildNodes(lIndex).Attributes.GetNamedItem("Description").InnerText

                    oLinkedDocs.Add(sLinkedDocument)

                Next lIndex
            End If

            ' LinkedGeometries entries need the same three attributes, also read untrimmed, plus
            ' an optional DeltaRotationAngle.
            lLinkedCADFilesNode = lLinkedDocNode.SelectSingleNode("LinkedGeometries")
            If Not lLinkedCADFilesNode Is Nothing Then
                For lIndex As Integer = 0 To lLinkedCADFilesNode.ChildNodes.Count - 1
                    sLinkedCADFile.FileName = lLinkedCADFilesNode.ChildNodes(lIndex).Attributes.GetNamedItem("FileName").InnerText
                    sLinkedCADFile.FolderPath = lLinkedCADFilesNode.ChildNodes(lIndex).Attributes.GetNamedItem("FolderPath").InnerText
                    sLinkedCADFile.Description = lLinkedCADFilesNode.ChildNodes(lIndex).Attributes.GetNamedItem("Description").InnerText
                    Try
                        ' A present DeltaRotationAngle is trimmed, so " 90 " becomes "90"; a
                        ' missing one defaults to "0". Any error in this step is discarded, and
                        ' the entry is still added to the collection.
                        If lLinkedCADFilesNode.ChildNodes(lIndex).Attributes.GetNamedItem("DeltaRotationAngle") IsNot Nothing Then
                            sLinkedCADFile.DeltaRotationAngle = Trim(lLinkedCADFilesNode.ChildNodes(lIndex).Attributes.GetNamedItem("DeltaRotationAngle").InnerText)
                        Else
                            sLinkedCADFile.DeltaRotationAngle = "0"
                        End If
                    Catch ex As Exception

                    End Try
                    oLinkedCADFiles.Add(sLinkedCADFile)

                Next lIndex
            End If
        End If

        ' Assigned after both loops so the object holds the complete lists. In accessory mode
        ' these collections end up inside the Accessory's ModelData.
        moValveProperty.LinkedCADFiles = oLinkedCADFiles
        moValveProperty.LinkedDocs = oLinkedDocs

        ' Accessory mode stops here: the ModelData is attached to the Accessory created at the
        ' top, and this node's own Accessories child is never examined.
        If ReadAsAccessory = True Then
            oAccessory.ModelData = moValveProperty
            ' Exit Function leaves the return value at its default of Nothing, so the data reaches
            ' the caller only through oAccessory.
            Exit Function
        End If

        ' Reached only for a full valve. A new collection is created even when no Accessories
        ' child exists, so Accessories ends up empty rather than Nothing.
        lAccessoriesNode = cNode.SelectSingleNode("Accessories")
        oAccessories = New Collection
        If Not lAccessoriesNode Is Nothing Then
            For lIndex As Integer = 0 To lAccessoriesNode.ChildNodes.Count - 1
                ' Text, comment and whitespace nodes are skipped, so only element children become
                ' accessories. Two element children, for example, give a collection of two
                ' Accessory objects in document order.
                If lAccessoriesNode.ChildNodes(lIndex).NodeType <> Xml.XmlNodeType.Element Then Continue For
                ' The recursive call writes a fresh accessory into oChildAccessory through ByRef
                ' on every element pass. Each Add therefore receives the accessory just read, and its
                ' return value is ignored.
                GetValvePropertyFromXMLElement(lAccessoriesNode.ChildNodes(lIndex), True, oChildAccessory)
                oAccessories.Add(oChildAccessory)
            Next lIndex
        End If

        ' Set last, after every accessory child has been read, so the collection is complete when
        ' the object is returned.
        moValveProperty.Accessories = oAccessories

        ' The Object is converted to the declared ValveProperty return type here. On this path it
        ' is always a ValveProperty, because accessory mode has already exited.
        Return moValveProperty

    End Function

End Class
