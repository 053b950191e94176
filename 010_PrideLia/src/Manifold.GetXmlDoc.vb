' Builds one XmlDocument that describes the whole manifold and returns it. The root MANIFOLD
' element gets identity and locale attributes, then a Manifold_Properties child, the quote-info
' node and a Manifold_Footprints section. When mvarWriteMinInfoInXML is False, these follow in a
' fixed order: construction ports, drill lists, material cross-sections, mounting holes,
' undercuts, slots, O-rings, nets with their flow trees, stampings, cross-pilot connections,
' cutouts and project details. Every node is created from the one local document and appended to
' its parent as soon as it exists, so sibling order in the output is the order of the code. Data
' comes from collection getters that are called without qualification (GetCavity, GetNet,
' GetUnderCut and others); most are indexed from 1. Numbers and Booleans are handed to
' SetAttribute untyped, and Option Strict Off converts them to text through Visual Basic's
' culture-aware conversions.
Option Strict Off
Option Explicit On

Imports System
Imports System.Xml
Imports System.Xml.XPath
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Runtime.InteropServices

Partial Public Class Manifold
	
    Public Function GetXmlDoc(Optional ByVal AddCopyright As Boolean = True) As XmlDocument
        'This function writes XML code for manifold
        '----------------------------------------------------
        'Creates a Manifold node in XML document
        'Inserts the properties Manifold name
        'Version,SchematicFile,PartNumber,Revision
        'Blockmaterial Items copied from Access DB
        'NoOfCavities, Etc.
        '----------------------------------------------------
        'Cavity properties
        Dim Cav As Cavity
        ' i, j and k are reused as loop counters and cursors by many sections below. Because they
        ' are Short, a For loop bound above 32767 raises an overflow exception before the last
        ' item is reached.
        Dim i As Short
        Dim j As Short
        Dim k As Short
        'Temp cavity to store construction ports and maniford cavities
        Dim TempCavity As Cavity
        'Element to store net node
        Dim NetElement As XmlElement
        'Manifold net properties
        Dim ManifoldNet As Net
        ' Also Short, so the net loop is limited to 32767 nets in the same way as the other
        ' counters.
        Dim NetIndex As Short
        ' Generic holder reused for Step, Row, Origin, Axis, Flow_Tree and Free_Value elements;
        ' each section reassigns it before use.
        Dim JuntionNode As XmlElement
        Dim subJuntionNode As XmlElement
        Dim DesignRules As XmlElement
        ' These element variables are reassigned section by section. Reassigning one never
        ' detaches the node it held before, because that node is already appended to the tree.
        Dim ManifoldElement As XmlElement, FootPrintColl As XmlElement, ValvePropertyElement As XmlElement, TreeNodeElement As XmlElement, ChildNodeElement As XmlElement
        ' SubElement is the most reused holder and represents a different element kind in almost
        ' every section.
        Dim SubElement As XmlElement, subElem As XmlElement, DrillItem As XmlElement, ManifoldProperties As XmlElement, DrillDiaList As XmlElement
        'XML DOM Node declarations
        Dim MountingHoles As XmlNode
        'XML DOM Element delclerations
        Dim MatelElement As XmlElement, SlenderElement As XmlElement, UnderCutElement As XmlElement
        'Mounting hole holders
        Dim MountingHoleInfo As MountingHole
        ' Holds the cavity behind the current mounting hole; it is checked for Nothing before any
        ' of its members are read.
        Dim MCavity As Cavity
        'Undercut holder
        Dim UnderCut As CUnderCut
        'Net tree nodes
        Dim TreeNode() As Net.NetTreeNode
        'Emboss text holders
        Dim EmbossTextCollectionSize As Short
        ' Filled once per stamping from the 1-based GetEmbossText getter inside the stamping loop.
        Dim EmbosstextInfo As EmbossText
        '----------------------------------------------------------------------
        'Create document
        '----------------------------------------------------------------------
        Dim m_xmlDoc As New XmlDocument
        '----------------------------------------------------------------------
        If AddCopyright Then
            ' Runs before the root element is appended, so whatever it adds to the document comes
            ' ahead of MANIFOLD in document order.
            AddCopyRightInXML(m_xmlDoc)
        End If
        '----------------------------------------------------------------------   
        'Create manifold element and appen it to the document
        '----------------------------------------------------------------------
        ManifoldElement = m_xmlDoc.CreateElement("MANIFOLD")
        ' The root carries name, schema version, state and project identity, and it does so even
        ' in minimal mode.
        ManifoldElement.SetAttribute("Manifold_Name", ManifoldName)
        ManifoldElement.SetAttribute("VEST_XML_Version", VEST_XML_Version)
        ManifoldElement.SetAttribute("Manifold_State", ManifoldState)
        ManifoldElement.SetAttribute("Manifold_ProjectID", ManifoldProjectID)           'This is GUID string for every manifold project
        ' The output decimal symbol, the number format info, the region code and the regional
        ' separator are recorded together, so a reader can tell how the culture-dependent numeric
        ' text further down was formatted.
        ManifoldElement.SetAttribute("DecimalSymbol_For_OutPut", DecimalSeparatorForOutPut)
        ManifoldElement.SetAttribute("NumberFormatInfo", GetCurrentNumberFormatInfo)
        ManifoldElement.SetAttribute("RegionCode", RegionCode)
        ManifoldElement.SetAttribute("RegionalDecimalSeperator", RegionalDecimalSeperator)
        ' Appended as the document element. Every later section hangs beneath it.
        m_xmlDoc.AppendChild(ManifoldElement)

        '----------------------------------------------------------------------   
        'Create Manifold_Properties  element and appen it to Manifold element
        '----------------------------------------------------------------------
        ManifoldProperties = m_xmlDoc.CreateElement("Manifold_Properties")
        ' The part identity and component counts are written in both output modes. Counts pass
        ' through implicit conversion to text.
        ManifoldProperties.SetAttribute("Part_No", PartNumber)
        ManifoldProperties.SetAttribute("Revision", Revision)
        ManifoldProperties.SetAttribute("Schematic_File_Name", SchematicFile)
        ManifoldProperties.SetAttribute("NoOfComponentCartridges", mvarNoOfComponentCartridges)
        ManifoldProperties.SetAttribute("NoOfOrificePlugs", mvarNoOfOrificePlugs)
        ManifoldProperties.SetAttribute("NoOfComponentPatterns", mvarNoOfComponentPatterns)
        ManifoldProperties.SetAttribute("NoOfExternalPorts", mvarNoOfExternalPorts)
        ManifoldProperties.SetAttribute("NoOfExternalPortFlanges", mvarNoOfExternalPortFlanges)
        ' Full-mode check. The same flag is tested again when the second group of property
        ' children is added, for each footprint, and before all the sections that follow the
        ' footprints.
        If mvarWriteMinInfoInXML = False Then
            'Append manifold materials properties to manufold properties element
            'Add materials elements
            ManifoldProperties.SetAttribute("Manifold_Material", BlockMaterial)
            ' The material node becomes the first child of Manifold_Properties and precedes the
            ' Slenderness_Ratio, units and dimension children that are appended further down.
            ManifoldProperties.AppendChild(GetMaterialPropertiesXMLNode(m_xmlDoc))
            ManifoldProperties.SetAttribute("Mounting_Face", MountingFace)
            ManifoldProperties.SetAttribute("Application_Name", ApplicationName)
            ManifoldProperties.SetAttribute("Application_Version", ApplicationVersion)
            ManifoldProperties.SetAttribute("Release_Date", ReleaseDate)
            ManifoldProperties.SetAttribute("Written_By", WrittenBy)
            ManifoldProperties.SetAttribute("Stock_Size", StockSize)
            ManifoldProperties.SetAttribute("Customer", Customer)
            ManifoldProperties.SetAttribute("Customer_Part_No", CustomerPartNumber)
            ManifoldProperties.SetAttribute("Assembly_Part_No", AssemblyPartNumber)
            ManifoldProperties.SetAttribute("Reference", Reference)
            ManifoldProperties.SetAttribute("Property1", Property1)
            ManifoldProperties.SetAttribute("Property2", Property2)
            ManifoldProperties.SetAttribute("Property3", Property3)
            ManifoldProperties.SetAttribute("Property4", Property4)
            ManifoldProperties.SetAttribute("Property5", Property5)
            ManifoldProperties.SetAttribute("No_Of_Axis", NumberOfAxis)
            ManifoldProperties.SetAttribute("MaterialXSectionListName", mvarMaterialXSectionListName)
            ManifoldProperties.SetAttribute("XDrillLibraryName", mvarXDrillLibraryName)
            ManifoldProperties.SetAttribute("DrillDiaListName", mvarDrillDiaListName)
            ManifoldProperties.SetAttribute("DesignSize", mvarDesignSize)
            ManifoldProperties.SetAttribute("CavitySinkIncrement", mvarCavitySinkIncrement)
            ManifoldProperties.SetAttribute("TestingRequired", TestingRequired)
            ManifoldProperties.SetAttribute("ThreadedPlugType", ThreadedPlugType)
            ManifoldProperties.SetAttribute("ExpanderPlugType", ExpanderPlugType)
        End If
        ' Manifold_Properties is attached before its remaining children exist. This works because
        ' the DOM is live, and later appends still show up in the output.
        ManifoldElement.AppendChild(ManifoldProperties)
        ' Quote info is appended in every mode, directly after the properties, as the second child
        ' of the root.
        ManifoldElement.AppendChild(GetManifoldQuoteInfoXMLNode(m_xmlDoc))

        ' Second full-mode block. It adds children to the already attached properties element and
        ' then writes every section that comes after the footprints.
        If mvarWriteMinInfoInXML = False Then
            '----------------------------------------------------------------------   
            'Append as child of Manifold_Properties element
            '----------------------------------------------------------------------   
            'Append Slenderness ratio to Manifold Properties node
            'Separate slenderness ratios calculated
            SlenderElement = m_xmlDoc.CreateElement("Slenderness_Ratio")
            ' Attached empty and filled afterwards through the same reference.
            ManifoldProperties.AppendChild(SlenderElement)
            ' Two Ratio bands are written. Each holds a ratio value valid for diameters above its
            ' lower limit and up to and including its upper limit.
            SubElement = m_xmlDoc.CreateElement("Ratio")
            SubElement.SetAttribute("Value", SlendernessRatio)
            SubElement.SetAttribute("Diameter_GreaterThan", SlendernessRatio1LowerLimit)
            SubElement.SetAttribute("Diameter_LessThanOrEqualTo", SlendernessRatio1UpperLimit)
            SlenderElement.AppendChild(SubElement)
            SubElement = m_xmlDoc.CreateElement("Ratio")
            SubElement.SetAttribute("Value", SlendernessRatio2)
            SubElement.SetAttribute("Diameter_GreaterThan", SlendernessRatio2LowerLimit)
            SubElement.SetAttribute("Diameter_LessThanOrEqualTo", SlendernessRatio2UpperLimit)
            SlenderElement.AppendChild(SubElement)

            'Add Manifold design units
            SubElement = m_xmlDoc.CreateElement("Design_Units")
            ' Only the length unit is upper-cased. Pressure and flow units are written exactly as
            ' stored.
            SubElement.SetAttribute("Length", LengthUnit.ToUpper)
            SubElement.SetAttribute("Pressure", PressureUnit)
            SubElement.SetAttribute("Flow", FlowUnit)
            ManifoldProperties.AppendChild(SubElement)
            'Contrusct and append" DImesnions" element
            SubElement = m_xmlDoc.CreateElement("Dimensions")
            ' Block size and the three per-axis machining allowances go on a single element.
            SubElement.SetAttribute("Length", BlockLength)
            SubElement.SetAttribute("Width", BlockWidth)
            SubElement.SetAttribute("Height", BlockHeight)
            SubElement.SetAttribute("Length_Machining_Allowance", MachiningAllowanceLength)
            SubElement.SetAttribute("Width_Machining_Allowance", MachiningAllowanceWidth)
            SubElement.SetAttribute("Height_Machining_Allowance", MachiningAllowanceHeight)
            ManifoldProperties.AppendChild(SubElement)

            ' Clearance values plus three free slots, all as attributes of Wall_Thickness.
            SubElement = m_xmlDoc.CreateElement("Wall_Thickness")
            SubElement.SetAttribute("Inside_Block", MCAllwInnerBlockThick)
            SubElement.SetAttribute("Block_Surface", MCAllwSurfaceThick)
            SubElement.SetAttribute("Nose_To_Side_Port", NoseToSidePortClearance)
            SubElement.SetAttribute("In_Same_Net", WallthicknessInSameNet)
            SubElement.SetAttribute("AngleHole_Clearance", AngleHoleClearance)
            SubElement.SetAttribute("Free1", WallFree1)
            SubElement.SetAttribute("Free2", WallFree2)
            SubElement.SetAttribute("Free3", WallFree3)
            ManifoldProperties.AppendChild(SubElement)

            '#######################################################################################################
            SubElement = m_xmlDoc.CreateElement("Cost_Factor")
            ' Cost factors for block size and drill length go on their own element.
            SubElement.SetAttribute("Block_Size", CostFactorBlockSize)
            SubElement.SetAttribute("Drill_Length", CostFactorDrillLength)
            ManifoldProperties.AppendChild(SubElement)
            '#######################################################################################################

            'Manifold properties
            '----------------------------------------------------
            'Append face prperties Node
            '----------------------------------------------------

            MatelElement = m_xmlDoc.CreateElement("Face_Properties")
            ' Face_Properties receives one Face child per loop pass below.
            ManifoldProperties.AppendChild(MatelElement)

            'Face indexes are 1, 2, 4, 8, 16 and 32
            i = 1
            ' The face index doubles each pass and the loop stops after writing face 32. The trace
            ' is 1, 2, 4, 8, 16, 32, which gives exactly six Face elements. The same value is
            ' passed to each per-face getter.
            Do
                SubElement = m_xmlDoc.CreateElement("Face")
                SubElement.SetAttribute("Face_Index", i)
                SubElement.SetAttribute("Face_Distance1", GetFaceDistance1(i))
                SubElement.SetAttribute("Face_Distance2", GetFaceDistance2(i))
                SubElement.SetAttribute("Face_Distance3", GetFaceDistance3(i))
                SubElement.SetAttribute("Face_Distance4", GetFaceDistance4(i))
                SubElement.SetAttribute("Is_Free_Of_Valves", GetIsFaceFreeOfValves(i))
                SubElement.SetAttribute("Is_Free_Of_Ports", GetIsFaceFreeOfPorts(i))
                SubElement.SetAttribute("Is_Flush", GetIsFlush(i))
                MatelElement.AppendChild(SubElement)
                ' The exit test comes after the append so that face 32 is still written. Testing
                ' before the append would drop it.
                If i = 32 Then Exit Do
                i = i * 2
            Loop

            'Project details for the manifold
            SubElement = m_xmlDoc.CreateElement("Title_Block_Info")
            ' Title block fields for drawings, written only in full mode.
            SubElement.SetAttribute("DWGTitle", DWGTitle)
            SubElement.SetAttribute("DWGNumber", DWGNumber)
            SubElement.SetAttribute("Customer", TitleCustomer)
            SubElement.SetAttribute("DrawnBy", TitleDrawnBy)
            SubElement.SetAttribute("CheckedBy", TitleCheckedBy)
            SubElement.SetAttribute("ApprovedBy", TitleApprovedBy)
            SubElement.SetAttribute("ProjectionType", ProjectionType)
            ManifoldProperties.AppendChild(SubElement)
        End If
        'Adding Manifold Footprint info
        FootPrintColl = m_xmlDoc.CreateElement("Manifold_Footprints")
        ' The footprint container is written in both modes, even when there are no cavities.
        ManifoldElement.AppendChild(FootPrintColl)
        ' Walks the 1-based cavity collection. Inner scans below read the same collection again,
        ' so work grows with the square of the cavity count.
        For j = 1 To NumberOfCavities
            'Get cavity from cavity collection
            Cav = GetCavity(j)
            'Add only main footprints
            If Cav.CavityID = Cav.FootPrintID Or Cav.IsFootPrint = False Then
                SubElement = m_xmlDoc.CreateElement("Footprint")
                FootPrintColl.AppendChild(SubElement)
                ' Placement, library and envelope details are full-mode only. The name, ID, parent
                ' and placement flags below are always written.
                If mvarWriteMinInfoInXML = False Then
                    SubElement.SetAttribute("Manifold_Face", Cav.FaceLocation)
                    SubElement.SetAttribute("Comments", Cav.MainCavityComments)
                    SubElement.SetAttribute("Is_X-Port_Footprint_Footprint", Cav.IsXPortFootPrintFootPrint)
                    SubElement.SetAttribute("Is_X-Port_Footprint_Cavity", Cav.IsXPortFootPrintCavity)
                    SubElement.SetAttribute("Library_Name", Cav.LibraryName)
                    SubElement.SetAttribute("Footprint_Callout", Cav.FootPrintOEMName)
                    SubElement.SetAttribute("Envelope_Dimensions", Cav.EnvelopDimensions)
                End If
                SubElement.SetAttribute("Footprint_Name", Cav.CavityName)
                SubElement.SetAttribute("Component_ID", Cav.ComponentID)
                SubElement.SetAttribute("Is_MultiCavity", Cav.IsFootPrint)
                SubElement.SetAttribute("Parent_GUID", Cav.FootPrintID)
                ' Each optional attribute is left out when its value is empty. In Visual Basic
                ' string comparison Nothing equals String.Empty, so a Nothing value is left out as
                ' well, and readers must treat a missing attribute as empty.
                If Cav.FPEnvelopeAngle <> String.Empty Then SubElement.SetAttribute("FootPrint_Rotation_Angle", Cav.FPEnvelopeAngle)
                If Cav.AssemblyEnvelopDimensions <> String.Empty Then SubElement.SetAttribute("Outer_Envelope_Dimensions", Cav.AssemblyEnvelopDimensions)
                If Cav.ConstrainedWithCavity1 <> String.Empty Then SubElement.SetAttribute("Constraint_W_Cavity_ID1", Cav.ConstrainedWithCavity1)
                If Cav.ConstrainedWithCavity2 <> String.Empty Then SubElement.SetAttribute("Constraint_W_Cavity_ID2", Cav.ConstrainedWithCavity2)
                If Cav.ConstrainedWithEdge1 <> String.Empty Then SubElement.SetAttribute("Constraint_W_Edge1", Cav.ConstrainedWithEdge1)
                If Cav.ConstrainedWithEdge2 <> String.Empty Then SubElement.SetAttribute("Constraint_W_Edge2", Cav.ConstrainedWithEdge2)
                If Cav.Label <> String.Empty Then SubElement.SetAttribute("Label", Cav.Label)
                SubElement.SetAttribute("Placement_Option", Cav.FacePreference)
                SubElement.SetAttribute("Is_Sinkable", Cav.IsSinkable)
                SubElement.SetAttribute("Use_Max_Port_Diameter", Cav.UseMaxPortDiameter)
                SubElement.SetAttribute("IsOrifice", Cav.IsOrifice)

                ' Writes the top cavity itself as the first cavity child of the footprint, before
                ' any pattern members.
                InsertCavityNode(SubElement, Cav)

                'Check for any multicavity (other than the one at the top) and its parentID is the same as the above cavity's gien ID
                For k = 1 To NumberOfCavities
                    ' Reuses TempCavity for each cavity in turn. It is reassigned again later in
                    ' the construction-port section.
                    TempCavity = GetCavity(k)

                    'Dont add the footprint pattern info as cavity here because it is added as footprint  above               
                    'Hence pass these cavity pattern info here and add footprint last in cavity otherwise for 2 pattern footprint-> patter-> footprint-> pattern.
                    If TempCavity.IsFootPrint And Cav.FootPrintID = TempCavity.FootPrintID Then
                        ' An empty value and a bare ";" are both treated as "no envelope" and
                        ' leave the earlier value in place.
                        If Not TempCavity.EnvelopDimensions = "" And Not TempCavity.EnvelopDimensions = ";" Then
                            SubElement.SetAttribute("Envelope_Dimensions", TempCavity.EnvelopDimensions)
                        End If
                        If TempCavity.AssemblyEnvelopDimensions <> "" Then
                            SubElement.SetAttribute("Outer_Envelope_Dimensions", TempCavity.AssemblyEnvelopDimensions)
                        End If
                    End If


                    'If the footprintID is  same , cavityID is different and this not the 0 level 1 cavity add child footprints
                    If Cav.CavityID = TempCavity.FootPrintID And TempCavity.CavityID <> TempCavity.FootPrintID Then InsertCavityNode(SubElement, TempCavity)
                Next
                'Append component properties as child of this footprint
                ValvePropertyElement = GetXMLElementFromValveProperty(Cav.ComponentProperties, "Component_Properties", m_xmlDoc, False)
                ' Appended without a Nothing check, so this relies on the helper always returning
                ' an element.
                SubElement.AppendChild(ValvePropertyElement)

                'Append StackValves as child of this footprint
                ValvePropertyElement = GetXMLElementFromStackValve(Cav.StackValves, "StackValves", m_xmlDoc)
                ''Valve property element canot be empty
                SubElement.AppendChild(ValvePropertyElement)

            End If
            'Manifold Cavities
            '----------------------------------------------------
            'Append cavities node is removed
            '----------------------------------------------------
        Next
        If mvarWriteMinInfoInXML = False Then
            'Write construction ports information
            '----------------------------------------------------

            FootPrintColl = m_xmlDoc.CreateElement("Available_Construction_Ports")
            ManifoldElement.AppendChild(FootPrintColl)
            ' Construction ports come from their own 1-based getter and count, separate from the
            ' cavity collection.
            For j = 1 To mvarNoOfConstructionPorts
                TempCavity = GetConstructionPort(j)
                SubElement = m_xmlDoc.CreateElement("Construction_Port")
                'AppendNode
                FootPrintColl.AppendChild(SubElement)
                'Set attributes
                SubElement.SetAttribute("Cavity_Name", TempCavity.CavityName)
                SubElement.SetAttribute("Library_Name", TempCavity.LibraryName)
                SubElement.SetAttribute("Footprint_Callout", TempCavity.FootPrintOEMName)
                SubElement.SetAttribute("Cavity_Type", TempCavity.CavityType)
                SubElement.SetAttribute("Plug_Head_Height", TempCavity.PlugHeadHeight)
                SubElement.SetAttribute("Plug_Insertion_Depth", TempCavity.InsertionDepth)
                SubElement.SetAttribute("Envelope_Dimensions", TempCavity.EnvelopDimensions)
                SubElement.SetAttribute("Outer_Envelope_Dimensions", TempCavity.AssemblyEnvelopDimensions)
                SubElement.SetAttribute("Maximum_Pressure", TempCavity.MaxPressure)

                ' Writes the max circle-12 diameter when it evaluates above zero, and otherwise
                ' falls back to the ordinary circle-12 diameter. Example: a MaxCircle12Dia that
                ' evaluates to 0 makes Max_Drill_Dia take Circle12Dia.
                If EvaluateToDouble(TempCavity.MaxCircle12Dia) > 0 Then
                    SubElement.SetAttribute("Max_Drill_Dia", TempCavity.MaxCircle12Dia)
                Else
                    SubElement.SetAttribute("Max_Drill_Dia", TempCavity.Circle12Dia)
                End If

                ' A plug mode that evaluates to zero or less is replaced by the fixed text "3", so
                ' this attribute always carries a non-empty value.
                If EvaluateToDouble(TempCavity.PlugMode) > 0 Then
                    SubElement.SetAttribute("Plug_Mode", TempCavity.PlugMode)
                Else
                    'Assume Threaded Plug
                    SubElement.SetAttribute("Plug_Mode", "3")
                End If

                ' Only this fixed subset of component properties is written for construction
                ' ports, unlike the full helper used for footprints.
                subElem = m_xmlDoc.CreateElement("Component_Properties")
                SubElement.AppendChild(subElem)
                subElem.SetAttribute("Part_Number", TempCavity.ComponentProperties.PartNumber)
                subElem.SetAttribute("Model_Code", TempCavity.ComponentProperties.ModelCode)
                subElem.SetAttribute("Description", TempCavity.ComponentProperties.Description)
                subElem.SetAttribute("Tightening_Torque_LBFT", TempCavity.ComponentProperties.TighteningTorqueLBFT)
                subElem.SetAttribute("Tightening_Torque_NM", TempCavity.ComponentProperties.TighteningTorqueNM)
                subElem.SetAttribute("Coil_Torque_LBFT", TempCavity.ComponentProperties.CoilTorqueLBFT)
                subElem.SetAttribute("Coil_Torque_NM", TempCavity.ComponentProperties.CoilTorqueNM)
                subElem.SetAttribute("Coil_Torque", TempCavity.ComponentProperties.CoilTorque)

                'Append Steps node
                subElem = m_xmlDoc.CreateElement("Step_Information")
                SubElement.AppendChild(subElem)

                ' Writes NumberOfSteps Step elements. When there are two or more, the last one is
                ' taken from circle slot 12 instead of its own position. Example: 3 steps give
                ' indexes 0, 1 and 12, while 1 step gives only index 0. With 0 steps the
                ' Step_Information element stays empty.
                For i = 0 To TempCavity.NumberOfSteps - 1
                    DrillItem = m_xmlDoc.CreateElement("Step")

                    If i <> TempCavity.NumberOfSteps - 1 Or TempCavity.NumberOfSteps = 1 Then
                        DrillItem.SetAttribute("Index", i)
                        DrillItem.SetAttribute("Diameter", TempCavity.GetCircleDia(i))
                        DrillItem.SetAttribute("Depth", TempCavity.GetCircleDepth(i))
                        DrillItem.SetAttribute("Angle", TempCavity.GetCircleAngle(i))
                    Else
                        DrillItem.SetAttribute("Index", 12)
                        DrillItem.SetAttribute("Diameter", TempCavity.GetCircleDia(12))
                        DrillItem.SetAttribute("Depth", TempCavity.GetCircleDepth(12))
                        DrillItem.SetAttribute("Angle", TempCavity.GetCircleAngle(12))
                    End If

                    subElem.AppendChild(DrillItem)
                Next

                subElem = m_xmlDoc.CreateElement("Port_Information")
                SubElement.AppendChild(subElem)

                ' Always six Port rows. Here the written Index is 1-based, the same as the getter
                ' argument.
                For i = 1 To 6
                    DrillItem = m_xmlDoc.CreateElement("Port")
                    DrillItem.SetAttribute("Index", i)
                    DrillItem.SetAttribute("Diameter", TempCavity.GetPortDia(i))
                    DrillItem.SetAttribute("Depth", TempCavity.GetPortDepth(i))
                    subElem.AppendChild(DrillItem)
                Next

                'Append Circle1 to circle3 machining information
                subElem = m_xmlDoc.CreateElement("Machining_Operations")
                SubElement.AppendChild(subElem)

                ' Seven rows. The getters take 1 to 7 while the written Index is 0 to 6, so getter
                ' 1 becomes Index 0.
                For i = 1 To 7
                    DrillItem = m_xmlDoc.CreateElement("Row")
                    DrillItem.SetAttribute("Index", i - 1)
                    DrillItem.SetAttribute("Operation", TempCavity.GetMachineOperation(i))
                    DrillItem.SetAttribute("Tool", TempCavity.GetMachineTool(i))
                    DrillItem.SetAttribute("Diameter", TempCavity.GetMachineDia(i))
                    DrillItem.SetAttribute("Depth", TempCavity.GetMachineDepth(i))
                    subElem.AppendChild(DrillItem)
                Next

                'Append NBOM code
                subElem = m_xmlDoc.CreateElement("NBOM_CallOut")
                SubElement.AppendChild(subElem)
                i = 0
                ' Same 1-to-0 index shift as the machining rows, applied to the seven call-out
                ' rows.
                For i = 1 To 7
                    DrillItem = m_xmlDoc.CreateElement("Row")
                    DrillItem.SetAttribute("Index", i - 1)
                    DrillItem.SetAttribute("Feature_Name", TempCavity.GetCallOutName(i))
                    DrillItem.SetAttribute("Code", TempCavity.GetCallOutCode(i))
                    DrillItem.SetAttribute("Diameter", TempCavity.GetCallOutDia(i))
                    DrillItem.SetAttribute("Depth", TempCavity.GetCallOutDepth(i))
                    subElem.AppendChild(DrillItem)
                Next

                ' Two thread sets per port, each with class, pitch, size and the circle it applies
                ' to.
                subElem = m_xmlDoc.CreateElement("Thread")
                SubElement.AppendChild(subElem)
                subElem.SetAttribute("Thread_Class_1", TempCavity.ThreadClass1)
                subElem.SetAttribute("Thread_Pitch_1", TempCavity.ThreadPitch1)
                subElem.SetAttribute("Thread_Size_1", TempCavity.ThreadSize1)
                subElem.SetAttribute("Thread_Circle_1", TempCavity.ThreadCircle1)
                subElem.SetAttribute("Thread_Class_2", TempCavity.ThreadClass2)
                subElem.SetAttribute("Thread_Pitch_2", TempCavity.ThreadPitch2)
                subElem.SetAttribute("Thread_Size_2", TempCavity.ThreadSize2)
                subElem.SetAttribute("Thread_Circle_2", TempCavity.ThreadCircle2)

            Next

            'Write drill informatin
            DrillDiaList = m_xmlDoc.CreateElement("Drill_Dia_List")
            ' The drill list is a child of the root, not of the properties element.
            ManifoldElement.AppendChild(DrillDiaList)
            'Write each drill info to xmlDOM tree

            Dim DrillInfoList As Object()
            Dim Drillinfo1 As DrillInfo
            ' The loop bound comes from DrillDiaListCol.Count while the items come from this
            ' array. The array therefore needs at least that many entries, or indexing throws.
            ' Each entry must also be a DrillInfo for DirectCast to succeed.
            DrillInfoList = GetDrillDiameters()
            For i = 0 To DrillDiaListCol.Count - 1
                SubElement = m_xmlDoc.CreateElement("Drill")

                ' DirectCast does not convert, so any other object type in the array raises
                ' InvalidCastException.
                Drillinfo1 = DirectCast(DrillInfoList(i), DrillInfo)

                SubElement.SetAttribute("Diameter", Drillinfo1.Diameter)
                SubElement.SetAttribute("Length", Drillinfo1.Length)
                SubElement.SetAttribute("ToolCode", Drillinfo1.ToolCode)
                SubElement.SetAttribute("ToolName", Drillinfo1.ToolName)
                SubElement.SetAttribute("ShankDiameter", Drillinfo1.ShankDiameter)
                DrillDiaList.AppendChild(SubElement)

            Next

            'Write angular drill informatin
            DrillDiaList = m_xmlDoc.CreateElement("Angular_Drill_Dia_List")
            ManifoldElement.AppendChild(DrillDiaList)
            'Write each drill info to xmlDOM tree
            Dim angularDrillInfoList As Object()
            Dim angularDrillInfo1 As DrillInfo
            ' Same pairing as the straight drills. The bound is AngularDrillDiaListCol.Count and
            ' the entries come from the angular array.
            angularDrillInfoList = GetAngularDrillDiameters()
            For i = 0 To AngularDrillDiaListCol.Count - 1
                SubElement = m_xmlDoc.CreateElement("Drill")

                angularDrillInfo1 = DirectCast(angularDrillInfoList(i), DrillInfo)

                SubElement.SetAttribute("Diameter", angularDrillInfo1.Diameter)
                SubElement.SetAttribute("Length", angularDrillInfo1.Length)
                SubElement.SetAttribute("ToolCode", angularDrillInfo1.ToolCode)
                SubElement.SetAttribute("ToolName", angularDrillInfo1.ToolName)
                SubElement.SetAttribute("ShankDiameter", angularDrillInfo1.ShankDiameter)
                DrillDiaList.AppendChild(SubElement)

            Next

            Dim MatListElement As XmlElement
            'Add Material X-Section list
            MatListElement = m_xmlDoc.CreateElement("Material_XSection_List")
            ManifoldElement.AppendChild(MatListElement)
            ' The 1-based walk fetches each cross-section twice, once for each side.
            For i = 1 To MaterialCollection.Count
                SubElement = m_xmlDoc.CreateElement("XSection")
                SubElement.SetAttribute("Side1", GetMaterialXSection(i).Side1)
                SubElement.SetAttribute("Side2", GetMaterialXSection(i).Side2)
                MatListElement.AppendChild(SubElement)
            Next

            '----------------------------------------------------
            'Start Code for mounting holes
            '----------------------------------------------------
            'Add mounting holes in XMLDOM
            'Append it as child of Manifold element
            '----------------------------------------------------
            'Create child node - MountingHoles
            MountingHoles = m_xmlDoc.CreateElement("Mounting_Holes")
            ManifoldElement.AppendChild(MountingHoles)
            ' Walks every entry in the mounting-hole collection, but only entries with a cavity
            ' produce an element. The number of Mounting_Hole elements can therefore be lower than
            ' the collection count.
            For j = 1 To MountingHoleColl.Count
                MountingHoleInfo = GetMountingHoles(j)
                MCavity = MountingHoleInfo.CCavity
                ' Entries with no cavity are skipped without any trace in the output.
                If Not MCavity Is Nothing Then
                    'Start adding elements
                    'Append MountingHolesElement elements as the chils nodes of mounting holes
                    SubElement = m_xmlDoc.CreateElement("Mounting_Hole")
                    MountingHoles.AppendChild(SubElement)

                    SubElement.SetAttribute("is_Through", MountingHoleInfo.IsThrough)
                    SubElement.SetAttribute("No_Of_Holes", MountingHoleInfo.NoOfHoles)
                    SubElement.SetAttribute("Min_Distance", MountingHoleInfo.MinDist)
                    ' MountingHoleInfo.CCavity and MCavity refer to the same object here, so both
                    ' spellings read the same cavity.
                    SubElement.SetAttribute("Drill_Name", MountingHoleInfo.CCavity.CavityName)
                    SubElement.SetAttribute("Library_Name", MountingHoleInfo.CCavity.LibraryName)
                    SubElement.SetAttribute("Footprint_Callout", MCavity.FootPrintOEMName)
                    SubElement.SetAttribute("Mounting_Face", MountingHoleInfo.CCavity.FaceLocation)
                    SubElement.SetAttribute("Envelope_Dimensions", MountingHoleInfo.CCavity.EnvelopDimensions)
                    SubElement.SetAttribute("Outer_Envelope_Dimensions", MountingHoleInfo.CCavity.AssemblyEnvelopDimensions)
                    ' Thread_Info is filled from the hole's Unit value.
                    SubElement.SetAttribute("Thread_Info", MountingHoleInfo.Unit)
                    'Append Step information
                    subElem = m_xmlDoc.CreateElement("Step_Information")
                    SubElement.AppendChild(subElem)
                    ' Same step rule as for construction ports: the final step of a multi-step
                    ' cavity is written from slot 12 with Index 12.
                    For i = 0 To MCavity.NumberOfSteps - 1
                        JuntionNode = m_xmlDoc.CreateElement("Step")
                        If i <> MCavity.NumberOfSteps - 1 Or MCavity.NumberOfSteps = 1 Then
                            JuntionNode.SetAttribute("Index", i)
                            JuntionNode.SetAttribute("Diameter", MCavity.GetCircleDia(i))
                            JuntionNode.SetAttribute("Depth", MCavity.GetCircleDepth(i))
                            JuntionNode.SetAttribute("Angle", MCavity.GetCircleAngle(i))
                        Else
                            JuntionNode.SetAttribute("Index", 12)
                            JuntionNode.SetAttribute("Diameter", MCavity.GetCircleDia(12))
                            JuntionNode.SetAttribute("Depth", MCavity.GetCircleDepth(12))
                            JuntionNode.SetAttribute("Angle", MCavity.GetCircleAngle(12))
                        End If
                        subElem.AppendChild(JuntionNode)
                    Next

                    'Append Circle1 to circle3 machining information
                    subElem = m_xmlDoc.CreateElement("Machining_Operations")
                    SubElement.AppendChild(subElem)

                    ' Seven machining rows, with getters indexed from 1 and Index written from 0.
                    For i = 1 To 7
                        JuntionNode = m_xmlDoc.CreateElement("Row")
                        JuntionNode.SetAttribute("Index", i - 1)
                        JuntionNode.SetAttribute("Operation", MCavity.GetMachineOperation(i))
                        JuntionNode.SetAttribute("Tool", MCavity.GetMachineTool(i))
                        JuntionNode.SetAttribute("Diameter", MCavity.GetMachineDia(i))
                        JuntionNode.SetAttribute("Depth", MCavity.GetMachineDepth(i))
                        subElem.AppendChild(JuntionNode)
                    Next
                    'Append NBOM code
                    subElem = m_xmlDoc.CreateElement("NBOM_CallOut")
                    SubElement.AppendChild(subElem)
                    i = 0
                    ' Seven call-out rows with the same index shift.
                    For i = 1 To 7
                        JuntionNode = m_xmlDoc.CreateElement("Row")
                        JuntionNode.SetAttribute("Index", i - 1)
                        JuntionNode.SetAttribute("Feature_Name", MCavity.GetCallOutName(i))
                        JuntionNode.SetAttribute("Code", MCavity.GetCallOutCode(i))
                        JuntionNode.SetAttribute("Diameter", MCavity.GetCallOutDia(i))
                        JuntionNode.SetAttribute("Depth", MCavity.GetCallOutDepth(i))
                        subElem.AppendChild(JuntionNode)
                    Next

                    'Append thread info children for this this mounting hole
                    subElem = m_xmlDoc.CreateElement("Thread")
                    SubElement.AppendChild(subElem)
                    subElem.SetAttribute("Thread_Class_1", MCavity.ThreadClass1)
                    subElem.SetAttribute("Thread_Pitch_1", MCavity.ThreadPitch1)
                    subElem.SetAttribute("Thread_Size_1", MCavity.ThreadSize1)
                    subElem.SetAttribute("Thread_Circle_1", MCavity.ThreadCircle1)
                    subElem.SetAttribute("Thread_Class_2", MCavity.ThreadClass2)
                    subElem.SetAttribute("Thread_Pitch_2", MCavity.ThreadPitch2)
                    subElem.SetAttribute("Thread_Size_2", MCavity.ThreadSize2)
                    subElem.SetAttribute("Thread_Circle_2", MCavity.ThreadCircle2)

                End If
            Next
            ' Only drops this local reference. The element and its children remain in the
            ' document.
            MountingHoles = Nothing
            '----------------------------------------------------------------------------------------
            'Macro Hole is not been added as it is NOT a part of new scope.
            '----------------------------------------------------------------------------------------
            'Addin UnderCut Node
            '----------------------------------------------------
            UnderCutElement = m_xmlDoc.CreateElement("Manifold_UnderCuts")
            ' The undercut container is written even when there are no undercuts.
            ManifoldElement.AppendChild(UnderCutElement)

            'Add undercut information; each node will save undercut props with childs
            For j = 1 To NumberOfUnderCut
                ' Undercuts are read through a 1-based getter up to NumberOfUnderCut.
                UnderCut = GetUnderCut(j)
                SubElement = m_xmlDoc.CreateElement("UnderCut")
                UnderCutElement.AppendChild(SubElement)
                SubElement.SetAttribute("ComponentID", UnderCut.ComponentID)
                SubElement.SetAttribute("UnderCutID", UnderCut.UnderCutID)
                SubElement.SetAttribute("MachiningID", UnderCut.MachiningID)
                SubElement.SetAttribute("ParentCavityID", UnderCut.ParentCavityID)

                'Append undercut's connector, that is, build under conn
                JuntionNode = m_xmlDoc.CreateElement("Origin")
                SubElement.AppendChild(JuntionNode)
                JuntionNode.SetAttribute("X", UnderCut.UnderCutCenterModelCord.X)
                JuntionNode.SetAttribute("Y", UnderCut.UnderCutCenterModelCord.Y)
                JuntionNode.SetAttribute("Z", UnderCut.UnderCutCenterModelCord.Z)

                JuntionNode = m_xmlDoc.CreateElement("Axis")
                SubElement.AppendChild(JuntionNode)
                JuntionNode.SetAttribute("X", UnderCut.Axis.X)
                JuntionNode.SetAttribute("Y", UnderCut.Axis.Y)
                JuntionNode.SetAttribute("Z", UnderCut.Axis.Z)

                ' These attributes are set after the children are appended. Attribute and child
                ' order are independent in XML, so this does not change the structure.
                SubElement.SetAttribute("Diameter", UnderCut.Diameter)
                SubElement.SetAttribute("Height", UnderCut.Height)
                SubElement.SetAttribute("Depth", UnderCut.Depth)
                SubElement.SetAttribute("OffsetDistance", UnderCut.OffsetDistance)
                SubElement.SetAttribute("Rotation", UnderCut.Rotation)
                SubElement.SetAttribute("NetName", UnderCut.NetName)
                SubElement.SetAttribute("IsActive", UnderCut.IsActive)
                SubElement.SetAttribute("IsBuiltIn", UnderCut.IsBuiltInCavity)

                'Append Circle1 to circle3 machining information
                JuntionNode = m_xmlDoc.CreateElement("Machining_Operations")
                SubElement.AppendChild(JuntionNode)

                ' This loop variable is an Integer scoped to the loop, unlike the shared Short
                ' counters. Getters take 1 to 7 and Index is written as 0 to 6.
                For sFlatCntn As Integer = 1 To 7
                    subJuntionNode = m_xmlDoc.CreateElement("Row")
                    subJuntionNode.SetAttribute("Index", sFlatCntn - 1)
                    subJuntionNode.SetAttribute("Operation", UnderCut.GetMachineOperation(sFlatCntn))
                    subJuntionNode.SetAttribute("Tool", UnderCut.GetMachineTool(sFlatCntn))
                    subJuntionNode.SetAttribute("Diameter", UnderCut.GetMachineDia(sFlatCntn))
                    subJuntionNode.SetAttribute("Depth", UnderCut.GetMachineDepth(sFlatCntn))
                    'Add data elemnt as child of this element
                    JuntionNode.AppendChild(subJuntionNode)
                Next

                'Append Free value as child node for each undercut
                JuntionNode = m_xmlDoc.CreateElement("Free_Value")
                ' Ten free values are stored as attributes of one Free_Value child.
                SubElement.AppendChild(JuntionNode)
                JuntionNode.SetAttribute("Free1", UnderCut.Free1)
                JuntionNode.SetAttribute("Free2", UnderCut.Free2)
                JuntionNode.SetAttribute("Free3", UnderCut.Free3)
                JuntionNode.SetAttribute("Free4", UnderCut.Free4)
                JuntionNode.SetAttribute("Free5", UnderCut.Free5)
                JuntionNode.SetAttribute("Free6", UnderCut.Free6)
                JuntionNode.SetAttribute("Free7", UnderCut.Free7)
                JuntionNode.SetAttribute("Free8", UnderCut.Free8)
                JuntionNode.SetAttribute("Free9", UnderCut.Free9)
                JuntionNode.SetAttribute("Free10", UnderCut.Free10)
                'Add comments to node
                SubElement.SetAttribute("Comments", UnderCut.Comments)
            Next
            ' --------------------------------------------------------------------------------------------

            Dim SlotElement As XmlElement
            Dim SlotInfoHolder As CSlot

            'Addin Slot Node

            SlotElement = m_xmlDoc.CreateElement("Manifold_Slots")
            ' Slots follow the undercut layout but carry Width instead of Height, and they have no
            ' offset or built-in flag.
            ManifoldElement.AppendChild(SlotElement)

            'Add slot information; each node will save slot props with childs
            For j = 1 To NumberOfSlot
                ' Slots are read through a 1-based getter up to NumberOfSlot.
                SlotInfoHolder = GetSlot(j)
                SubElement = m_xmlDoc.CreateElement("Slot")
                SlotElement.AppendChild(SubElement)
                SubElement.SetAttribute("ComponentID", SlotInfoHolder.ComponentID)
                SubElement.SetAttribute("SlotID", SlotInfoHolder.SlotID)
                SubElement.SetAttribute("MachiningID", SlotInfoHolder.MachiningID)
                SubElement.SetAttribute("ParentCavityID", SlotInfoHolder.ParentCavityID)

                'Append slot's connector
                JuntionNode = m_xmlDoc.CreateElement("Origin")
                SubElement.AppendChild(JuntionNode)
                JuntionNode.SetAttribute("X", SlotInfoHolder.SlotCenterModelCord.X)
                JuntionNode.SetAttribute("Y", SlotInfoHolder.SlotCenterModelCord.Y)
                JuntionNode.SetAttribute("Z", SlotInfoHolder.SlotCenterModelCord.Z)

                JuntionNode = m_xmlDoc.CreateElement("Axis")
                SubElement.AppendChild(JuntionNode)
                JuntionNode.SetAttribute("X", SlotInfoHolder.Axis.X)
                JuntionNode.SetAttribute("Y", SlotInfoHolder.Axis.Y)
                JuntionNode.SetAttribute("Z", SlotInfoHolder.Axis.Z)

                SubElement.SetAttribute("Diameter", SlotInfoHolder.Diameter)
                SubElement.SetAttribute("Width", SlotInfoHolder.Width)
                SubElement.SetAttribute("Depth", SlotInfoHolder.Depth)
                SubElement.SetAttribute("Rotation", SlotInfoHolder.Rotation)
                SubElement.SetAttribute("NetName", SlotInfoHolder.NetName)
                SubElement.SetAttribute("IsActive", SlotInfoHolder.IsActive)

                'Append Circle1 to circle3 machining information
                JuntionNode = m_xmlDoc.CreateElement("Machining_Operations")
                SubElement.AppendChild(JuntionNode)

                ' Same seven-row machining layout with the 1-to-0 index shift.
                For sFlatCntn As Integer = 1 To 7
                    subJuntionNode = m_xmlDoc.CreateElement("Row")
                    subJuntionNode.SetAttribute("Index", sFlatCntn - 1)
                    subJuntionNode.SetAttribute("Operation", SlotInfoHolder.GetMachineOperation(sFlatCntn))
                    subJuntionNode.SetAttribute("Tool", SlotInfoHolder.GetMachineTool(sFlatCntn))
                    subJuntionNode.SetAttribute("Diameter", SlotInfoHolder.GetMachineDia(sFlatCntn))
                    subJuntionNode.SetAttribute("Depth", SlotInfoHolder.GetMachineDepth(sFlatCntn))
                    'Add data elemnt as child of this element
                    JuntionNode.AppendChild(subJuntionNode)
                Next

                'Append Free value as child node for each slot
                JuntionNode = m_xmlDoc.CreateElement("Free_Value")
                SubElement.AppendChild(JuntionNode)
                JuntionNode.SetAttribute("Free1", SlotInfoHolder.Free1)
                JuntionNode.SetAttribute("Free2", SlotInfoHolder.Free2)
                JuntionNode.SetAttribute("Free3", SlotInfoHolder.Free3)
                JuntionNode.SetAttribute("Free4", SlotInfoHolder.Free4)
                JuntionNode.SetAttribute("Free5", SlotInfoHolder.Free5)
                JuntionNode.SetAttribute("Free6", SlotInfoHolder.Free6)
                JuntionNode.SetAttribute("Free7", SlotInfoHolder.Free7)
                JuntionNode.SetAttribute("Free8", SlotInfoHolder.Free8)
                JuntionNode.SetAttribute("Free9", SlotInfoHolder.Free9)
                JuntionNode.SetAttribute("Free10", SlotInfoHolder.Free10)
                'Add comments to node
                SubElement.SetAttribute("Comments", SlotInfoHolder.Comments)
            Next
            ' --------------------------------------------------------------------------------------------

            'Addin ORing Node
            Dim OringElement As XmlElement
            Dim oringInfoHolder As CORing

            ' The O-ring container is written even when there are no O-rings.
            OringElement = m_xmlDoc.CreateElement("Manifold_ORings")
            ManifoldElement.AppendChild(OringElement)

            'Add O-ring information; each node will save O-ring props with childs
            For j = 1 To NumberOfOring
                ' O-rings are read through a 1-based getter up to NumberOfOring.
                oringInfoHolder = GetOring(j)
                SubElement = m_xmlDoc.CreateElement("ORing")
                OringElement.AppendChild(SubElement)
                SubElement.SetAttribute("ComponentID", oringInfoHolder.ComponentID)
                SubElement.SetAttribute("ORingID", oringInfoHolder.OringID)
                SubElement.SetAttribute("MachiningID", oringInfoHolder.MachiningID)
                SubElement.SetAttribute("ParentCavityID", oringInfoHolder.ParentCavityID)

                'Append O-ring's connector
                JuntionNode = m_xmlDoc.CreateElement("Origin")
                SubElement.AppendChild(JuntionNode)
                JuntionNode.SetAttribute("X", oringInfoHolder.oringCenterModelCord.X)
                JuntionNode.SetAttribute("Y", oringInfoHolder.oringCenterModelCord.Y)
                JuntionNode.SetAttribute("Z", oringInfoHolder.oringCenterModelCord.Z)

                JuntionNode = m_xmlDoc.CreateElement("Axis")
                SubElement.AppendChild(JuntionNode)
                JuntionNode.SetAttribute("X", oringInfoHolder.Axis.X)
                JuntionNode.SetAttribute("Y", oringInfoHolder.Axis.Y)
                JuntionNode.SetAttribute("Z", oringInfoHolder.Axis.Z)

                SubElement.SetAttribute("Diameter", oringInfoHolder.Diameter)
                ' Width and Depth are filled from the groove width and groove depth. Groove
                ' radius, dash number and counterbore flag are written as separate attributes.
                SubElement.SetAttribute("Width", oringInfoHolder.GrooveWidth)
                SubElement.SetAttribute("Depth", oringInfoHolder.GrooveDepth)
                SubElement.SetAttribute("GrooveRadius", oringInfoHolder.GrooveRadius)
                SubElement.SetAttribute("ORingDashNumber", oringInfoHolder.OringDashNumber)
                SubElement.SetAttribute("IsCounterBore", oringInfoHolder.IsCounterbore)
                SubElement.SetAttribute("Rotation", oringInfoHolder.Rotation)
                SubElement.SetAttribute("NetName", oringInfoHolder.NetName)
                SubElement.SetAttribute("IsActive", oringInfoHolder.IsActive)
                SubElement.SetAttribute("IsBuiltIn", oringInfoHolder.IsBuiltInOR)

                'Append Circle1 to circle3 machining information
                JuntionNode = m_xmlDoc.CreateElement("Machining_Operations")
                SubElement.AppendChild(JuntionNode)

                ' Same seven-row machining layout as for undercuts and slots.
                For sFlatCntn As Integer = 1 To 7
                    subJuntionNode = m_xmlDoc.CreateElement("Row")
                    subJuntionNode.SetAttribute("Index", sFlatCntn - 1)
                    subJuntionNode.SetAttribute("Operation", oringInfoHolder.GetMachineOperation(sFlatCntn))
                    subJuntionNode.SetAttribute("Tool", oringInfoHolder.GetMachineTool(sFlatCntn))
                    subJuntionNode.SetAttribute("Diameter", oringInfoHolder.GetMachineDia(sFlatCntn))
                    subJuntionNode.SetAttribute("Depth", oringInfoHolder.GetMachineDepth(sFlatCntn))
                    'Add data elemnt as child of this element
                    JuntionNode.AppendChild(subJuntionNode)
                Next

                'Append Free value as child node for each O-ring
                JuntionNode = m_xmlDoc.CreateElement("Free_Value")
                SubElement.AppendChild(JuntionNode)
                JuntionNode.SetAttribute("Free1", oringInfoHolder.Free1)
                JuntionNode.SetAttribute("Free2", oringInfoHolder.Free2)
                JuntionNode.SetAttribute("Free3", oringInfoHolder.Free3)
                JuntionNode.SetAttribute("Free4", oringInfoHolder.Free4)
                JuntionNode.SetAttribute("Free5", oringInfoHolder.Free5)
                JuntionNode.SetAttribute("Free6", oringInfoHolder.Free6)
                JuntionNode.SetAttribute("Free7", oringInfoHolder.Free7)
                JuntionNode.SetAttribute("Free8", oringInfoHolder.Free8)
                JuntionNode.SetAttribute("Free9", oringInfoHolder.Free9)
                JuntionNode.SetAttribute("Free10", oringInfoHolder.Free10)

                'Add comments to node
                SubElement.SetAttribute("Comments", oringInfoHolder.Comments)
            Next
            '----------------------------------------------

            'Loop through net  collection get each net
            '----------------------------------------------------
            DesignRules = m_xmlDoc.CreateElement("Manifold_Nets")
            ' The variable named DesignRules holds the Manifold_Nets container.
            ManifoldElement.AppendChild(DesignRules)
            ' One Net element per net, read from the 1-based GetNet.
            For NetIndex = 1 To NumberOfNets
                ManifoldNet = GetNet(NetIndex)
                'Initialize tree node index
                j = 0
                NetElement = m_xmlDoc.CreateElement("Net")
                DesignRules.AppendChild(NetElement)
                ' From here on, for the rest of the method, a runtime error does not stop
                ' execution and the next statement runs instead. This covers later nets and every
                ' section after the net loop. If NumberOfNets is 0 the statement never executes,
                ' and those sections run without it.
                On Error Resume Next
                NetElement.SetAttribute("Net_Name", ManifoldNet.NetName)
                ' A non-zero error number is treated as True. Messages accumulate with line
                ' breaks, so an existing "A" plus a new "B" becomes "A", CRLF, "B". Err is then
                ' cleared so the next check starts fresh.
                If Err.Number Then
                    If StrErrorMessage <> "" Then
                        StrErrorMessage = StrErrorMessage & vbCrLf & Err.Description
                    Else
                        StrErrorMessage = Err.Description
                    End If
                    Err.Clear()
                End If
                'Append net informatin to net node, append net property as the child node to net node
                SubElement = m_xmlDoc.CreateElement("Net_Information")
                SubElement.SetAttribute("Application", ManifoldNet.Application)
                SubElement.SetAttribute("Comments", ManifoldNet.Comments)
                SubElement.SetAttribute("Connection_Priority", ManifoldNet.ConnectionPriority)
                SubElement.SetAttribute("Flow", ManifoldNet.Flow)
                SubElement.SetAttribute("Net_Color", ManifoldNet.Netcolor)
                SubElement.SetAttribute("Pressure", ManifoldNet.Pressure)
                NetElement.AppendChild(SubElement)

                ' Flow_Tree is nested inside Net_Information, not directly under Net.
                JuntionNode = m_xmlDoc.CreateElement("Flow_Tree")
                SubElement.AppendChild(JuntionNode)

                'Add the parent node first
                If TreeNodeColl.Item(Trim(ManifoldNet.NetName)) IsNot Nothing Then
                    ReDim Preserve TreeNode(UBound(TreeNodeColl.Item(Trim(ManifoldNet.NetName))))
                    TreeNode = TreeNodeColl.Item(Trim(ManifoldNet.NetName))
                    ' A missing node array skips straight to the next net and leaves this net's
                    ' Flow_Tree empty.
                    If TreeNode Is Nothing Then Continue For
                    TreeNodeElement = m_xmlDoc.CreateElement("Tree_Node")
                    JuntionNode.AppendChild(TreeNodeElement)
                    ' Element 0 of the array is written as the root Tree_Node.
                    TreeNodeElement.SetAttribute("Text", TreeNode(0).Text)
                    TreeNodeElement.SetAttribute("Key", TreeNode(0).KeyValue)
                    ' Appending a node that is already in the tree first removes it, so this
                    ' second call leaves a single Tree_Node in the same place.
                    JuntionNode.AppendChild(TreeNodeElement)
                    ' i counts the direct children of the root node.
                    i = 0
                    'Count the level 1 child nodes of the parent node
                    If UBound(TreeNode) > 0 Then
                        ' Counts the elements whose trimmed ParentKey matches the root's trimmed
                        ' Key. Only these become Child_Node elements of the root in the next loop.
                        For k = 1 To UBound(TreeNode)
                            If Trim(TreeNodeElement.Attributes.GetNamedItem("Key").InnerText) = Trim(TreeNode(k).ParentKey) Then i = i + 1
                            j = j + 1
                        Next
                    End If

                    'Loop through child nodes in treenode to this node
                    '--------------------------------------------------
                    j = 1
                    ' Runs once per level-1 child counted above; with no children nothing is added
                    ' under the root node.
                    For k = 0 To i - 1
                        'Start with level 1 child nodes, add their children and then goto next child.
                        ChildNodeElement = m_xmlDoc.CreateElement("Child_Node")
                        'Attach it to the parent node
                        TreeNodeElement.AppendChild(ChildNodeElement)
                        ' Each level-1 child records its own key and its parent's key.
                        ChildNodeElement.SetAttribute("Text", TreeNode(j).Text)
                        ChildNodeElement.SetAttribute("Key", TreeNode(j).KeyValue)
                        ChildNodeElement.SetAttribute("Parent_Key", TreeNode(j).ParentKey)
                        'Check if there are child nodes to this node
                        '------------------------------------------------------------
                        If UBound(TreeNode) >= j + 1 Then
                            ' Descendants are written only when the next element names this child
                            ' as parent and this child's key is not blank, so blank keys never
                            ' receive children.
                            If Trim(ChildNodeElement.Attributes.GetNamedItem("Key").InnerText) = Trim(TreeNode(j + 1).ParentKey) And Trim(ChildNodeElement.Attributes.GetNamedItem("Key").InnerText) <> "" Then
                                ' j is passed to the AppendChild helper, which is the only place
                                ' in the walk where it can move past descendants.
                                AppendChild(ChildNodeElement, TreeNode, m_xmlDoc, j)
                            End If
                        End If
                        ' Moves to the next position, where the next level-1 child is expected.
                        j = j + 1
                    Next k
                End If
            Next

            'sizeUp array for stamping text nodes
            EmbossTextCollectionSize = 0
            ' The stamping count is held in a Short.
            EmbossTextCollectionSize = NumberOfEmbossText

            'Add embosed text info in a new node
            MatelElement = m_xmlDoc.CreateElement("Manifold_Stampings")
            ' Manifold_Stampings is written in full mode even when there are no stampings; it
            ' always carries the auto-relocate flag.
            MatelElement.SetAttribute("AutoRelocateStampings", mvarAutoRelocateStampings)
            ManifoldElement.AppendChild(MatelElement)
            If EmbossTextCollectionSize <> 0 Then
                ' The loop runs from 0 while the getter is 1-based, so a count of 2 reads items 1
                ' and 2.
                For k = 0 To EmbossTextCollectionSize - 1
                    'Attache the child node to main node as last node Manifold_stampings
                    EmbosstextInfo = Me.GetEmbossText(k + 1)
                    SubElement = m_xmlDoc.CreateElement("Embossed_Text")
                    MatelElement.AppendChild(SubElement)
                    SubElement.SetAttribute("Text", EmbosstextInfo.Text)
                    SubElement.SetAttribute("Font", EmbosstextInfo.Font)
                    SubElement.SetAttribute("Text_Height", EmbosstextInfo.TextHeight)
                    SubElement.SetAttribute("Rotation", EmbosstextInfo.Rotation)
                    SubElement.SetAttribute("Attached_Cavity_ID", EmbosstextInfo.AttachedCavityID)

                    'Attach the origin node
                    JuntionNode = m_xmlDoc.CreateElement("Origin")
                    SubElement.AppendChild(JuntionNode)
                    JuntionNode.SetAttribute("X", EmbosstextInfo.OriginX)
                    JuntionNode.SetAttribute("Y", EmbosstextInfo.OriginY)
                    JuntionNode.SetAttribute("Z", EmbosstextInfo.OriginZ)

                    'Attach the Normal vector node
                    JuntionNode = m_xmlDoc.CreateElement("Normal_Vector")
                    SubElement.AppendChild(JuntionNode)
                    JuntionNode.SetAttribute("X", EmbosstextInfo.NormalVector.X)
                    JuntionNode.SetAttribute("Y", EmbosstextInfo.NormalVector.Y)
                    JuntionNode.SetAttribute("Z", EmbosstextInfo.NormalVector.Z)
                Next
            End If

            SubElement = Nothing

            Dim CrossPilotConnectionElement As XmlElement
            'Add Cross-Pilot Connections
            CrossPilotConnectionElement = m_xmlDoc.CreateElement("CrossPilotConnections")
            ' The cross-pilot container is always written in full mode. It stays empty when the
            ' collection is Nothing or holds no items.
            ManifoldElement.AppendChild(CrossPilotConnectionElement)

            If Not collCrossPilotConnections Is Nothing Then
                If collCrossPilotConnections.Count > 0 Then
                    ' Each connection writes both cavity IDs, the spacing, the alignment flag,
                    ' both ports and the angle-hole diameter.
                    For Each crossPilotconn As CrossPilotConnection In collCrossPilotConnections
                        SubElement = m_xmlDoc.CreateElement("CrossPilotConnection")
                        CrossPilotConnectionElement.AppendChild(SubElement)
                        SubElement.SetAttribute("Cavity1ID", crossPilotconn.Cavity1ID)
                        SubElement.SetAttribute("Cavity2ID", crossPilotconn.Cavity2ID)
                        SubElement.SetAttribute("CenterToCenterDistance", crossPilotconn.CenterToCenterDistance)
                        SubElement.SetAttribute("AlignCavities", crossPilotconn.AlignCavities)
                        SubElement.SetAttribute("PilotPort", crossPilotconn.PilotPort)
                        SubElement.SetAttribute("ConnectingPort", crossPilotconn.ConnectingPort)
                        SubElement.SetAttribute("AngleHoleDia", crossPilotconn.AngleHoleDia)
                        ' Only clears the local variable; the appended element stays in the
                        ' document.
                        SubElement = Nothing
                    Next
                End If
            End If

            ' Receives both the document and the root, so the cutout nodes are created from the
            ' same document and placed after the cross-pilot connections.
            AddCutoutNodes(m_xmlDoc, ManifoldElement)
            ' Project details are the last child of the root in full mode.
            ManifoldElement.AppendChild(GetProjectDetailsXMLNode(m_xmlDoc))

            ' Clears any error left behind by the resume-next handling, so the Err object does not
            ' carry a stale error out of this method.
            Err.Clear()
            'Prevents cross-reference
            DesignRules = Nothing
            TreeNodeElement = Nothing
            ChildNodeElement = Nothing
        End If

        ' The root element stays attached to the document after the local reference is dropped.
        ManifoldElement = Nothing
        JuntionNode = Nothing
        SubElement = Nothing

        ' Assigning to the function name sets the return value, which is the document holding
        ' everything built above.
        GetXmlDoc = m_xmlDoc
    End Function

End Class
