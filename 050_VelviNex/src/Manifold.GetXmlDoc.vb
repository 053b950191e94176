' Serializes a manifold into a new XmlDocument whose MANIFOLD root carries header attributes and,
' in fixed order, Manifold_Properties, quote information and Manifold_Footprints. Only when
' mvarWriteMinInfoInXML is False does it then add construction ports, drill and angular-drill
' lists, material cross sections, mounting holes, undercuts, slots, O-rings, nets with flow trees,
' stampings, cross-pilot connections, cutouts and project details. GetXmlDoc reads the class's own
' collections through 1-based accessors such as GetCavity, GetNet and GetUnderCut and turns each
' item into elements created on that one document, with helpers such as InsertCavityNode and
' AppendChild building nested parts. The same flag also trims attributes inside
' Manifold_Properties and each Footprint. A failure while writing a net name is gathered into the
' shared StrErrorMessage field instead of stopping the export, and the finished document is
' returned in memory without being saved.
Partial Public Class Manifold
    ''' <summary>
    ''' AddCopyright decides only whether AddCopyRightInXML runs on the still-empty document. With
    ''' the default True, whatever that helper inserts is placed ahead of the MANIFOLD root element.
    ''' </summary>
    Public Function GetXmlDoc(Optional ByVal AddCopyright As Boolean = True) As Xml.XmlDocument
        ' Every element below is created through this one document. XmlNode.AppendChild throws
        ' ArgumentException for a node that belongs to a different document, so any new section
        ' must call CreateElement on objXMLDoc as well.
        Dim objXMLDoc As New Xml.XmlDocument
        ' manifoldproperty and manifoldXMLElement are reused as cursors for many unrelated
        ' elements further down. Whatever they held last is overwritten on reassignment, so each
        ' section must finish with a node before moving on.
        Dim manifoldXMLnode, manifoldproperty, manifoldXMLElement As Xml.XmlElement
        Dim objFacePropertiesNode, objSlenderLnessRatioNode As Xml.XmlElement

        ' Runs before the root is created, so anything the helper adds comes first in document
        ' order, ahead of MANIFOLD.
        If AddCopyright Then AddCopyRightInXML(objXMLDoc)
        manifoldXMLnode = objXMLDoc.CreateElement("MANIFOLD")
        manifoldXMLnode.SetAttribute("Manifold_Name", ManifoldName)
        manifoldXMLnode.SetAttribute("VEST_XML_Version", VEST_XML_Version)
        manifoldXMLnode.SetAttribute("Manifold_State", ManifoldState)
        manifoldXMLnode.SetAttribute("Manifold_ProjectID", ManifoldProjectID)
        manifoldXMLnode.SetAttribute("DecimalSymbol_For_OutPut", DecimalSeparatorForOutPut)
        ' CStr and the string conversions used throughout format numbers with the current culture.
        ' The number format, region code and both decimal-separator settings are stored on the
        ' root so that a reader can interpret values such as "12,5" versus "12.5".
        manifoldXMLnode.SetAttribute("NumberFormatInfo", GetCurrentNumberFormatInfo())
        manifoldXMLnode.SetAttribute("RegionCode", RegionCode)
        manifoldXMLnode.SetAttribute("RegionalDecimalSeperator", RegionalDecimalSeperator)
        ' The root is attached to the document straight away. Children appended to manifoldXMLnode
        ' afterwards still appear under it, because the document holds the same element instance.
        objXMLDoc.AppendChild(manifoldXMLnode)
        manifoldproperty = objXMLDoc.CreateElement("Manifold_Properties")
        ' Part number, revision, schematic file, the five counts and ItemID are written in both
        ' full and minimal mode. Everything else in this element depends on the flag.
        manifoldproperty.SetAttribute("Part_No", PartNumber)
        manifoldproperty.SetAttribute("Revision", Revision)
        manifoldproperty.SetAttribute("Schematic_File_Name", SchematicFile)
        ' The counts are converted with CStr from the mvar fields directly, so they reflect the
        ' stored numbers and not the actual sizes of the cavity or port collections.
        manifoldproperty.SetAttribute("NoOfComponentCartridges", CStr(mvarNoOfComponentCartridges))
        manifoldproperty.SetAttribute("NoOfOrificePlugs", CStr(mvarNoOfOrificePlugs))
        manifoldproperty.SetAttribute("NoOfComponentPatterns", CStr(mvarNoOfComponentPatterns))
        manifoldproperty.SetAttribute("NoOfExternalPorts", CStr(mvarNoOfExternalPorts))
        manifoldproperty.SetAttribute("NoOfExternalPortFlanges", CStr(mvarNoOfExternalPortFlanges))
        manifoldproperty.SetAttribute("ItemID", ItemID)
        ' Minimal mode (mvarWriteMinInfoInXML True) skips the material, application, customer and
        ' library attributes below. It also skips every child element that Manifold_Properties
        ' would otherwise get.
        If mvarWriteMinInfoInXML = False Then
            manifoldproperty.SetAttribute("Manifold_Material", BlockMaterial)
            ' The material-properties node is appended here, before the block further down adds
            ' Slenderness_Ratio, Design_Units and the rest. That makes it the first child element
            ' of Manifold_Properties.
            manifoldproperty.AppendChild(GetMaterialPropertiesXMLNode(objXMLDoc))
            manifoldproperty.SetAttribute("Mounting_Face", MountingFace)
            manifoldproperty.SetAttribute("Application_Name", ApplicationName)
            manifoldproperty.SetAttribute("Application_Version", ApplicationVersion)
            manifoldproperty.SetAttribute("Release_Date", ReleaseDate)
            manifoldproperty.SetAttribute("Written_By", WrittenBy)
            manifoldproperty.SetAttribute("Stock_Size", StockSize)
            manifoldproperty.SetAttribute("Customer", Customer)
            manifoldproperty.SetAttribute("Customer_Part_No", CustomerPartNumber)
            manifoldproperty.SetAttribute("Assembly_Part_No", AssemblyPartNumber)
            manifoldproperty.SetAttribute("Reference", Reference)
            manifoldproperty.SetAttribute("Property1", Property1)
            manifoldproperty.SetAttribute("Property2", Property2)
            manifoldproperty.SetAttribute("Property3", Property3)
            manifoldproperty.SetAttribute("Property4", Property4)
            manifoldproperty.SetAttribute("Property5", Property5)
            manifoldproperty.SetAttribute("No_Of_Axis", NumberOfAxis)
            manifoldproperty.SetAttribute("MaterialXSectionListName", mvarMaterialXSectionListName)
            manifoldproperty.SetAttribute("XDrillLibraryName", mvarXDrillLibraryName)
            manifoldproperty.SetAttribute("DrillDiaListName", mvarDrillDiaListName)
            ' DesignSize and CavitySinkIncrement go through CStr, so their decimal separator
            ' follows the current culture recorded on the root.
            manifoldproperty.SetAttribute("DesignSize", CStr(mvarDesignSize))
            manifoldproperty.SetAttribute("CavitySinkIncrement", CStr(mvarCavitySinkIncrement))
            manifoldproperty.SetAttribute("TestingRequired", TestingRequired)
            manifoldproperty.SetAttribute("ThreadedPlugType", ThreadedPlugType)
            manifoldproperty.SetAttribute("ExpanderPlugType", ExpanderPlugType)
            manifoldproperty.SetAttribute("ParentPartNumber", ParentPartNumber)
            manifoldproperty.SetAttribute("QuoteNumber", QuoteNumber)
            manifoldproperty.SetAttribute("OrderNumber", OrderNumber)
        End If

        ' Manifold_Properties is attached now, but the second full-mode block keeps adding
        ' children to it through the manifoldproperty variable. That block must stay ahead of the
        ' reassignment to Manifold_Footprints, or those children would land in the wrong element.
        manifoldXMLnode.AppendChild(manifoldproperty)

        Dim manifoldXMLQuoteInfo As Xml.XmlElement
        ' Quote information is written in both modes and becomes the root's second child, right
        ' after Manifold_Properties.
        manifoldXMLQuoteInfo = GetManifoldQuoteInfoXMLNode(objXMLDoc)
        manifoldXMLnode.AppendChild(manifoldXMLQuoteInfo)
        Dim aCavity, SrcCavity As Cavity
        Dim aNet As Net
        Dim SrcNet As Short
        Dim JNetNo As Short
        ' These counters are Short. A collection count above 32767 assigned to MaxCavityNumber or
        ' reached by a For loop raises an OverflowException instead of producing truncated output.
        Dim Counter, ii, MaxCavityNumber, NumEmbossStampings As Short
        Dim objRevisionDetails As RevisionDetails
        Dim strRevisions As String

        ' Second full-mode block: it adds the engineering settings as child elements of
        ' Manifold_Properties, which manifoldproperty still refers to here.
        If mvarWriteMinInfoInXML = False Then
            objSlenderLnessRatioNode = objXMLDoc.CreateElement("Slenderness_Ratio")
            manifoldproperty.AppendChild(objSlenderLnessRatioNode)

            ' Two Ratio rows are written, each pairing a slenderness value with the diameter band
            ' it covers (an exclusive lower bound and an inclusive upper bound, going by the
            ' attribute names). The first uses SlendernessRatio and the second SlendernessRatio2.
            manifoldXMLElement = objXMLDoc.CreateElement("Ratio")
            manifoldXMLElement.SetAttribute("Value", SlendernessRatio)
            manifoldXMLElement.SetAttribute("Diameter_GreaterThan", SlendernessRatio1LowerLimit)
            manifoldXMLElement.SetAttribute("Diameter_LessThanOrEqualTo", SlendernessRatio1UpperLimit)
            objSlenderLnessRatioNode.AppendChild(manifoldXMLElement)
            manifoldXMLElement = objXMLDoc.CreateElement("Ratio")
            manifoldXMLElement.SetAttribute("Value", SlendernessRatio2)
            manifoldXMLElement.SetAttribute("Diameter_GreaterThan", SlendernessRatio2LowerLimit)
            manifoldXMLElement.SetAttribute("Diameter_LessThanOrEqualTo", SlendernessRatio2UpperLimit)
            objSlenderLnessRatioNode.AppendChild(manifoldXMLElement)

            manifoldXMLElement = objXMLDoc.CreateElement("Design_Units")
            ' Only the length unit is upper-cased; the pressure and flow units are written exactly
            ' as stored.
            manifoldXMLElement.SetAttribute("Length", LengthUnit.ToUpper)
            manifoldXMLElement.SetAttribute("Pressure", PressureUnit)
            manifoldXMLElement.SetAttribute("Flow", FlowUnit)
            manifoldproperty.AppendChild(manifoldXMLElement)
            manifoldXMLElement = objXMLDoc.CreateElement("Dimensions")
            manifoldXMLElement.SetAttribute("Length", BlockLength)
            manifoldXMLElement.SetAttribute("Width", BlockWidth)
            manifoldXMLElement.SetAttribute("Height", BlockHeight)
            ' The three machining allowances are converted with CStr, while the block length,
            ' width and height are passed as they are.
            manifoldXMLElement.SetAttribute("Length_Machining_Allowance", CStr(MachiningAllowanceLength))
            manifoldXMLElement.SetAttribute("Width_Machining_Allowance", CStr(MachiningAllowanceWidth))
            manifoldXMLElement.SetAttribute("Height_Machining_Allowance", CStr(MachiningAllowanceHeight))
            manifoldproperty.AppendChild(manifoldXMLElement)
            manifoldXMLElement = objXMLDoc.CreateElement("Wall_Thickness")
            ' Inner and surface wall thicknesses, nose-to-side-port clearance and angle-hole
            ' clearance are converted with CStr. The same-net thickness and the three free values
            ' are passed unconverted.
            manifoldXMLElement.SetAttribute("Inside_Block", CStr(MCAllwInnerBlockThick))
            manifoldXMLElement.SetAttribute("Block_Surface", CStr(MCAllwSurfaceThick))
            manifoldXMLElement.SetAttribute("Nose_To_Side_Port", CStr(NoseToSidePortClearance))
            manifoldXMLElement.SetAttribute("In_Same_Net", WallthicknessInSameNet)
            manifoldXMLElement.SetAttribute("AngleHole_Clearance", CStr(AngleHoleClearance))
            manifoldXMLElement.SetAttribute("Free1", WallFree1)
            manifoldXMLElement.SetAttribute("Free2", WallFree2)
            manifoldXMLElement.SetAttribute("Free3", WallFree3)
            manifoldproperty.AppendChild(manifoldXMLElement)
            manifoldXMLElement = objXMLDoc.CreateElement("Cost_Factor")
            manifoldXMLElement.SetAttribute("Block_Size", CStr(CostFactorBlockSize))
            manifoldXMLElement.SetAttribute("Drill_Length", CStr(CostFactorDrillLength))
            manifoldproperty.AppendChild(manifoldXMLElement)
            ' Face_Properties receives one Face element for each block face, produced by the
            ' doubling loop below.
            objFacePropertiesNode = objXMLDoc.CreateElement("Face_Properties")
            manifoldproperty.AppendChild(objFacePropertiesNode)
            ' Counter runs through the bit values 1, 2, 4, 8, 16 and 32, which gives six Face
            ' elements. Face_Index is the bit value itself, not 1 to 6, so the fourth face is
            ' written with Face_Index="8".
            Counter = 1
            Do While Counter <= 32
                manifoldXMLElement = objXMLDoc.CreateElement("Face")
                manifoldXMLElement.SetAttribute("Face_Index", CStr(Counter))
                manifoldXMLElement.SetAttribute("Face_Distance1", GetFaceDistance1(Counter))
                manifoldXMLElement.SetAttribute("Face_Distance2", GetFaceDistance2(Counter))
                manifoldXMLElement.SetAttribute("Face_Distance3", GetFaceDistance3(Counter))
                manifoldXMLElement.SetAttribute("Face_Distance4", GetFaceDistance4(Counter))
                ' The three face flags are Booleans converted with CStr, so they come out as the
                ' culture-independent strings "True" or "False".
                manifoldXMLElement.SetAttribute("Is_Free_Of_Valves", CStr(GetIsFaceFreeOfValves(Counter)))
                manifoldXMLElement.SetAttribute("Is_Free_Of_Ports", CStr(GetIsFaceFreeOfPorts(Counter)))
                manifoldXMLElement.SetAttribute("Is_Flush", CStr(GetIsFlush(Counter)))
                objFacePropertiesNode.AppendChild(manifoldXMLElement)
                ' Leaves after writing face 32, so Counter is never doubled to 64; the While test
                ' would end the loop at that point anyway.
                If Counter = 32 Then Exit Do
                Counter = Counter * 2
            Loop

            ' Title block attributes for drawings. RevisionDetails is always present, serialized
            ' when revision data exists and written as an empty string otherwise.
            manifoldXMLElement = objXMLDoc.CreateElement("Title_Block_Info")
            manifoldXMLElement.SetAttribute("DWGTitle", DWGTitle)
            manifoldXMLElement.SetAttribute("DWGNumber", DWGNumber)
            manifoldXMLElement.SetAttribute("Customer", TitleCustomer)
            manifoldXMLElement.SetAttribute("DrawnBy", TitleDrawnBy)
            manifoldXMLElement.SetAttribute("CheckedBy", TitleCheckedBy)
            manifoldXMLElement.SetAttribute("ApprovedBy", TitleApprovedBy)
            manifoldXMLElement.SetAttribute("ProjectionType", ProjectionType)
            If RevisionDetail IsNot Nothing Then
                objRevisionDetails = New RevisionDetails
                ' A fresh RevisionDetails instance is used only for its serialization method; the
                ' data it serializes comes from this manifold's RevisionDetail.
                strRevisions = objRevisionDetails.SetSerializeStringofRevisionDetails(RevisionDetail)
                manifoldXMLElement.SetAttribute("RevisionDetails", strRevisions)
            Else
                manifoldXMLElement.SetAttribute("RevisionDetails", "")
            End If
            ' DWGTitle2 is written after RevisionDetails. Attribute order within the element
            ' follows the order of the SetAttribute calls.
            manifoldXMLElement.SetAttribute("DWGTitle2", DWGTitle2)
            manifoldproperty.AppendChild(manifoldXMLElement)

        End If

        'Manifold_Footprints XML Node
        manifoldproperty = objXMLDoc.CreateElement("Manifold_Footprints")
        ' From here on manifoldproperty points to Manifold_Footprints, so Manifold_Properties can
        ' no longer be reached through it. This section runs in both modes.
        manifoldXMLnode.AppendChild(manifoldproperty)
        ' Cavities are read with GetCavity from 1 to NumberOfCavities. The count is captured once,
        ' so the loop bound cannot change while it runs.
        MaxCavityNumber = NumberOfCavities
        For Counter = 1 To MaxCavityNumber
            aCavity = GetCavity(Counter)
            ' A cavity gets its own Footprint element when it heads its footprint (its ID equals
            ' its FootPrintID) or when it is not part of a multi-cavity footprint. Other members
            ' are written inside their head's element by the inner loop. Example: A (ID F,
            ' FootPrintID F) and B (ID B, FootPrintID F), both with IsFootPrint True, give one
            ' Footprint holding cavity nodes for A and then B.
            If (aCavity.CavityID = aCavity.FootPrintID) Or (aCavity.IsFootPrint = False) Then
                manifoldXMLElement = objXMLDoc.CreateElement("Footprint")
                ' The element is attached before its attributes are set. Attributes added later
                ' still appear, because the document holds the element itself.
                manifoldproperty.AppendChild(manifoldXMLElement)
                ' In minimal mode the face, comments, X-port flags, library, callout and envelope
                ' attributes are left out. The inner loop below can still add Envelope_Dimensions.
                If mvarWriteMinInfoInXML = False Then
                    manifoldXMLElement.SetAttribute("Manifold_Face", aCavity.FaceLocation)
                    manifoldXMLElement.SetAttribute("Comments", aCavity.MainCavityComments)
                    manifoldXMLElement.SetAttribute("Is_X-Port_Footprint_Footprint", CStr(aCavity.IsXPortFootPrintFootPrint))
                    manifoldXMLElement.SetAttribute("Is_X-Port_Footprint_Cavity", CStr(aCavity.IsXPortFootPrintCavity))
                    manifoldXMLElement.SetAttribute("Library_Name", aCavity.LibraryName)
                    manifoldXMLElement.SetAttribute("Footprint_Callout", aCavity.FootPrintOEMName)
                    manifoldXMLElement.SetAttribute("Envelope_Dimensions", aCavity.EnvelopDimensions)
                End If
                manifoldXMLElement.SetAttribute("Footprint_Name", aCavity.CavityName)
                manifoldXMLElement.SetAttribute("Component_ID", aCavity.ComponentID)
                ' Is_MultiCavity carries IsFootPrint, the same flag the selection test above uses
                ' to tell single cavities from footprint members.
                manifoldXMLElement.SetAttribute("Is_MultiCavity", CStr(aCavity.IsFootPrint))
                manifoldXMLElement.SetAttribute("Parent_GUID", aCavity.FootPrintID)
                ' These optional attributes are written only when non-empty, so a reader must
                ' treat a missing attribute as an empty value.
                If aCavity.FPEnvelopeAngle <> String.Empty Then manifoldXMLElement.SetAttribute("FootPrint_Rotation_Angle", aCavity.FPEnvelopeAngle)
                If aCavity.AssemblyEnvelopDimensions <> String.Empty Then manifoldXMLElement.SetAttribute("Outer_Envelope_Dimensions", aCavity.AssemblyEnvelopDimensions)
                If aCavity.ConstrainedWithCavity1 <> String.Empty Then manifoldXMLElement.SetAttribute("Constraint_W_Cavity_ID1", aCavity.ConstrainedWithCavity1)
                If aCavity.ConstrainedWithCavity2 <> String.Empty Then manifoldXMLElement.SetAttribute("Constraint_W_Cavity_ID2", aCavity.ConstrainedWithCavity2)
                If aCavity.ConstrainedWithEdge1 <> String.Empty Then manifoldXMLElement.SetAttribute("Constraint_W_Edge1", aCavity.ConstrainedWithEdge1)
                If aCavity.ConstrainedWithEdge2 <> String.Empty Then manifoldXMLElement.SetAttribute("Constraint_W_Edge2", aCavity.ConstrainedWithEdge2)
                If aCavity.Label <> String.Empty Then manifoldXMLElement.SetAttribute("Label", aCavity.Label)
                ' Placement option, sinkable, max-port-diameter and orifice flags are always
                ' written, in both modes.
                manifoldXMLElement.SetAttribute("Placement_Option", CStr(aCavity.FacePreference))
                manifoldXMLElement.SetAttribute("Is_Sinkable", CStr(aCavity.IsSinkable))
                manifoldXMLElement.SetAttribute("Use_Max_Port_Diameter", CStr(aCavity.UseMaxPortDiameter))
                manifoldXMLElement.SetAttribute("IsOrifice", CStr(aCavity.IsOrifice))
                ' The selected cavity's own node is inserted first, so within a Footprint the head
                ' cavity always precedes its members.
                InsertCavityNode(manifoldXMLElement, aCavity)

                ' A second full scan over all cavities for each emitted footprint, so the cost
                ' grows with the square of the cavity count. Members and envelope overrides come
                ' out in cavity index order.
                For ii = 1 To NumberOfCavities
                    SrcCavity = GetCavity(ii)
                    ' Every multi-cavity member sharing this footprint ID, the head included, can
                    ' overwrite the envelope attributes. The last matching cavity in index order
                    ' wins, so Envelope_Dimensions may be set here even in minimal mode.
                    If SrcCavity.IsFootPrint And (aCavity.FootPrintID = SrcCavity.FootPrintID) Then
                        ' An envelope string of ";" is treated like an empty one and never
                        ' overrides the value already written.
                        If (SrcCavity.EnvelopDimensions <> "") And (SrcCavity.EnvelopDimensions <> ";") Then
                            manifoldXMLElement.SetAttribute("Envelope_Dimensions", SrcCavity.EnvelopDimensions)
                        End If
                        If SrcCavity.AssemblyEnvelopDimensions <> "" Then
                            manifoldXMLElement.SetAttribute("Outer_Envelope_Dimensions", SrcCavity.AssemblyEnvelopDimensions)
                        End If
                    End If
                    ' Members are cavities whose FootPrintID points to this cavity's ID and that
                    ' are not heads themselves. The second test keeps the head, already inserted
                    ' above, from being written twice.
                    If (aCavity.CavityID = SrcCavity.FootPrintID) And (SrcCavity.CavityID <> SrcCavity.FootPrintID) Then
                        InsertCavityNode(manifoldXMLElement, SrcCavity)
                    End If
                Next
                Dim StackValuesNode As Xml.XmlElement
                ' Component properties and stack valves are appended after all cavity nodes of the
                ' footprint, so they are the last children of each Footprint element.
                StackValuesNode = GetXMLElementFromValveProperty(aCavity.ComponentProperties, "Component_Properties", objXMLDoc, False)
                manifoldXMLElement.AppendChild(StackValuesNode)
                StackValuesNode = GetXMLElementFromStackValve(aCavity.StackValves, "StackValves", objXMLDoc)
                manifoldXMLElement.AppendChild(StackValuesNode)
            End If
        Next

        ' Third full-mode block. Everything from here to the end of the If, including cutouts and
        ' project details, is absent from minimal output.
        If mvarWriteMinInfoInXML = False Then
            manifoldproperty = objXMLDoc.CreateElement("Available_Construction_Ports")
            manifoldXMLnode.AppendChild(manifoldproperty)
            Dim PortNo As Short
            Dim RowNo As Integer
            Dim objCavity As Cavity
            Dim ConstPortNode As Xml.XmlElement
            Dim ConstPortRowNode As Xml.XmlElement
            Dim objEmbosseText As Xml.XmlElement
            Dim objEmbossesNode As Xml.XmlNode
            ' Construction ports are read 1-based up to mvarNoOfConstructionPorts, the stored
            ' count, and not from a collection's live size.
            For PortNo = 1 To mvarNoOfConstructionPorts
                objCavity = GetConstructionPort(PortNo)
                manifoldXMLElement = objXMLDoc.CreateElement("Construction_Port")
                manifoldproperty.AppendChild(manifoldXMLElement)
                manifoldXMLElement.SetAttribute("Cavity_Name", objCavity.CavityName)
                manifoldXMLElement.SetAttribute("Library_Name", objCavity.LibraryName)
                manifoldXMLElement.SetAttribute("Footprint_Callout", objCavity.FootPrintOEMName)
                manifoldXMLElement.SetAttribute("Cavity_Type", objCavity.CavityType)
                manifoldXMLElement.SetAttribute("Plug_Head_Height", objCavity.PlugHeadHeight)
                manifoldXMLElement.SetAttribute("Plug_Insertion_Depth", objCavity.InsertionDepth)
                manifoldXMLElement.SetAttribute("Envelope_Dimensions", objCavity.EnvelopDimensions)
                manifoldXMLElement.SetAttribute("Outer_Envelope_Dimensions", objCavity.AssemblyEnvelopDimensions)
                manifoldXMLElement.SetAttribute("Maximum_Pressure", objCavity.MaxPressure)
                ' Falls back to Circle12Dia whenever MaxCircle12Dia does not evaluate to a
                ' positive number. For example, a MaxCircle12Dia of "0" writes Circle12Dia, while
                ' "6.5" writes "6.5".
                If EvaluateToDouble(objCavity.MaxCircle12Dia) > 0 Then
                    manifoldXMLElement.SetAttribute("Max_Drill_Dia", objCavity.MaxCircle12Dia)
                Else
                    manifoldXMLElement.SetAttribute("Max_Drill_Dia", objCavity.Circle12Dia)
                End If
                ' A PlugMode that does not evaluate above zero is replaced by the literal "3", so
                ' Plug_Mode is always present with a positive-looking value.
                If EvaluateToDouble(objCavity.PlugMode) > 0 Then
                    manifoldXMLElement.SetAttribute("Plug_Mode", objCavity.PlugMode)
                Else
                    manifoldXMLElement.SetAttribute("Plug_Mode", "3")
                End If
                ' For construction ports, Component_Properties is built inline from eight fields,
                ' unlike footprints, which use GetXMLElementFromValveProperty.
                ConstPortNode = objXMLDoc.CreateElement("Component_Properties")
                manifoldXMLElement.AppendChild(ConstPortNode)
                ConstPortNode.SetAttribute("Part_Number", objCavity.ComponentProperties.PartNumber)
                ConstPortNode.SetAttribute("Model_Code", objCavity.ComponentProperties.ModelCode)
                ConstPortNode.SetAttribute("Description", objCavity.ComponentProperties.Description)
                ConstPortNode.SetAttribute("Tightening_Torque_LBFT", objCavity.ComponentProperties.TighteningTorqueLBFT)
                ConstPortNode.SetAttribute("Tightening_Torque_NM", objCavity.ComponentProperties.TighteningTorqueNM)
                ConstPortNode.SetAttribute("Coil_Torque_LBFT", objCavity.ComponentProperties.CoilTorqueLBFT)
                ConstPortNode.SetAttribute("Coil_Torque_NM", objCavity.ComponentProperties.CoilTorqueNM)
                ConstPortNode.SetAttribute("Coil_Torque", objCavity.ComponentProperties.CoilTorque)
                ConstPortNode = objXMLDoc.CreateElement("Step_Information")
                manifoldXMLElement.AppendChild(ConstPortNode)
                ' Steps are written with indices 0 to NumberOfSteps-1, except that the last step
                ' is read from slot 12 and written with Index 12 whenever there is more than one
                ' step. NumberOfSteps=3 gives Index 0, 1, 12; NumberOfSteps=1 gives Index 0;
                ' NumberOfSteps=0 leaves Step_Information empty.
                For Counter = 0 To objCavity.NumberOfSteps - 1
                    ConstPortRowNode = objXMLDoc.CreateElement("Step")
                    If (Counter <> objCavity.NumberOfSteps - 1) Or (objCavity.NumberOfSteps = 1) Then
                        ConstPortRowNode.SetAttribute("Index", CStr(Counter))
                        ConstPortRowNode.SetAttribute("Diameter", objCavity.GetCircleDia(Counter))
                        ConstPortRowNode.SetAttribute("Depth", objCavity.GetCircleDepth(Counter))
                        ConstPortRowNode.SetAttribute("Angle", objCavity.GetCircleAngle(Counter))
                    Else
                        ConstPortRowNode.SetAttribute("Index", CStr(12))
                        ConstPortRowNode.SetAttribute("Diameter", objCavity.GetCircleDia(12))
                        ConstPortRowNode.SetAttribute("Depth", objCavity.GetCircleDepth(12))
                        ConstPortRowNode.SetAttribute("Angle", objCavity.GetCircleAngle(12))
                    End If
                    ConstPortNode.AppendChild(ConstPortRowNode)
                Next
                ' Port_Information always holds exactly six Port rows with 1-based Index values.
                ' Empty port slots are still written.
                ConstPortNode = objXMLDoc.CreateElement("Port_Information")
                manifoldXMLElement.AppendChild(ConstPortNode)
                For Counter = 1 To 6
                    ConstPortRowNode = objXMLDoc.CreateElement("Port")
                    ConstPortRowNode.SetAttribute("Index", CStr(Counter))
                    ConstPortRowNode.SetAttribute("Diameter", objCavity.GetPortDia(Counter))
                    ConstPortRowNode.SetAttribute("Depth", objCavity.GetPortDepth(Counter))
                    ConstPortNode.AppendChild(ConstPortRowNode)
                Next
                ConstPortNode = objXMLDoc.CreateElement("Machining_Operations")
                manifoldXMLElement.AppendChild(ConstPortNode)
                ' Seven machining rows are read through 1-based accessors but written with Index 0
                ' to 6. Row 1 of the cavity therefore appears as Index="0".
                For Counter = 1 To 7
                    ConstPortRowNode = objXMLDoc.CreateElement("Row")
                    ConstPortRowNode.SetAttribute("Index", CStr(Counter - 1))
                    ConstPortRowNode.SetAttribute("Operation", objCavity.GetMachineOperation(Counter))
                    ConstPortRowNode.SetAttribute("Tool", objCavity.GetMachineTool(Counter))
                    ConstPortRowNode.SetAttribute("Diameter", objCavity.GetMachineDia(Counter))
                    ConstPortRowNode.SetAttribute("Depth", objCavity.GetMachineDepth(Counter))
                    ConstPortNode.AppendChild(ConstPortRowNode)
                Next
                ConstPortNode = objXMLDoc.CreateElement("NBOM_CallOut")
                manifoldXMLElement.AppendChild(ConstPortNode)
                Counter = 0
                ' NBOM callout rows follow the same rule: seven rows, accessors 1 to 7, written
                ' Index 0 to 6.
                For Counter = 1 To 7
                    ConstPortRowNode = objXMLDoc.CreateElement("Row")
                    ConstPortRowNode.SetAttribute("Index", CStr(Counter - 1))
                    ConstPortRowNode.SetAttribute("Feature_Name", objCavity.GetCallOutName(Counter))
                    ConstPortRowNode.SetAttribute("Code", objCavity.GetCallOutCode(Counter))
                    ConstPortRowNode.SetAttribute("Diameter", objCavity.GetCallOutDia(Counter))
                    ConstPortRowNode.SetAttribute("Depth", objCavity.GetCallOutDepth(Counter))
                    ConstPortNode.AppendChild(ConstPortRowNode)
                Next
                ' Two thread sets, each made of class, pitch, size and circle, are written on a
                ' single Thread element.
                ConstPortNode = objXMLDoc.CreateElement("Thread")
                manifoldXMLElement.AppendChild(ConstPortNode)
                ConstPortNode.SetAttribute("Thread_Class_1", objCavity.ThreadClass1)
                ConstPortNode.SetAttribute("Thread_Pitch_1", objCavity.ThreadPitch1)
                ConstPortNode.SetAttribute("Thread_Size_1", objCavity.ThreadSize1)
                ConstPortNode.SetAttribute("Thread_Circle_1", objCavity.ThreadCircle1)
                ConstPortNode.SetAttribute("Thread_Class_2", objCavity.ThreadClass2)
                ConstPortNode.SetAttribute("Thread_Pitch_2", objCavity.ThreadPitch2)
                ConstPortNode.SetAttribute("Thread_Size_2", objCavity.ThreadSize2)
                ConstPortNode.SetAttribute("Thread_Circle_2", objCavity.ThreadCircle2)
            Next

            'set of nodes inserted for drill_dia_list whether it is drill or graduated counterbore tool
            manifoldproperty = objXMLDoc.CreateElement("Drill_Dia_List")
            manifoldXMLnode.AppendChild(manifoldproperty)
            Dim aDior As DrillInfo
            Dim DrillArrayD() As Object
            ' The loop bound comes from DrillDiaListCol.Count while the values come from the
            ' GetDrillDiameters array. The array must hold at least that many entries from index
            ' 0, or indexing throws.
            DrillArrayD = GetDrillDiameters()
            For Counter = 0 To DrillDiaListCol.Count - 1
                manifoldXMLElement = objXMLDoc.CreateElement("Drill")
                ' Each array element is an Object converted implicitly to DrillInfo. An element of
                ' another type raises InvalidCastException at this point.
                aDior = DrillArrayD(Counter)
                manifoldXMLElement.SetAttribute("Diameter", aDior.Diameter)
                manifoldXMLElement.SetAttribute("Length", aDior.Length)
                manifoldXMLElement.SetAttribute("ToolCode", aDior.ToolCode)
                manifoldXMLElement.SetAttribute("ToolName", aDior.ToolName)
                manifoldXMLElement.SetAttribute("ShankDiameter", aDior.ShankDiameter)
                manifoldproperty.AppendChild(manifoldXMLElement)
            Next
            manifoldproperty = objXMLDoc.CreateElement("Angular_Drill_Dia_List")
            manifoldXMLnode.AppendChild(manifoldproperty)

            Dim aDiorAngle As DrillInfo
            Dim AngularDrillArrayD() As Object
            ' Angular drills follow the same pattern: the count comes from AngularDrillDiaListCol
            ' and the entries from GetAngularDrillDiameters, starting at index 0.
            AngularDrillArrayD = GetAngularDrillDiameters()
            For Counter = 0 To AngularDrillDiaListCol.Count - 1
                manifoldXMLElement = objXMLDoc.CreateElement("Drill")
                aDiorAngle = AngularDrillArrayD(Counter)
                manifoldXMLElement.SetAttribute("Diameter", aDiorAngle.Diameter)
                manifoldXMLElement.SetAttribute("Length", aDiorAngle.Length)
                manifoldXMLElement.SetAttribute("ToolCode", aDiorAngle.ToolCode)
                manifoldXMLElement.SetAttribute("ToolName", aDiorAngle.ToolName)
                manifoldXMLElement.SetAttribute("ShankDiameter", aDiorAngle.ShankDiameter)
                manifoldproperty.AppendChild(manifoldXMLElement)
            Next

            manifoldproperty = objXMLDoc.CreateElement("Material_XSection_List")
            manifoldXMLnode.AppendChild(manifoldproperty)
            ' MaxCavityNumber is reused here to hold the number of material cross sections, which
            ' are read 1-based.
            MaxCavityNumber = MaterialCollection.Count
            For Counter = 1 To MaxCavityNumber
                manifoldXMLElement = objXMLDoc.CreateElement("XSection")
                ' GetMaterialXSection is called once per side, so each entry is looked up twice.
                manifoldXMLElement.SetAttribute("Side1", GetMaterialXSection(Counter).Side1)
                manifoldXMLElement.SetAttribute("Side2", GetMaterialXSection(Counter).Side2)
                manifoldproperty.AppendChild(manifoldXMLElement)
            Next

            Dim NumHoles As Short
            Dim objMountingHole As MountingHole
            Dim objHole As Cavity
            Dim objNode As Xml.XmlElement
            Dim objMHNode As Xml.XmlNode
            objMHNode = objXMLDoc.CreateElement("Mounting_Holes")
            manifoldXMLnode.AppendChild(objMHNode)
            ' MaxCavityNumber now holds the number of mounting holes, read 1-based with
            ' GetMountingHoles.
            MaxCavityNumber = MountingHoleColl.Count
            For ii = 1 To MaxCavityNumber
                objMountingHole = GetMountingHoles(ii)
                objHole = objMountingHole.CCavity
                ' A mounting hole without a cavity (CCavity is Nothing) is skipped and produces no
                ' element at all, so No_Of_Holes totals in the output can be lower than the
                ' collection suggests.
                If Not (objHole Is Nothing) Then
                    manifoldXMLElement = objXMLDoc.CreateElement("Mounting_Hole")
                    objMHNode.AppendChild(manifoldXMLElement)
                    manifoldXMLElement.SetAttribute("is_Through", CStr(objMountingHole.IsThrough))
                    manifoldXMLElement.SetAttribute("No_Of_Holes", CStr(objMountingHole.NoOfHoles))
                    manifoldXMLElement.SetAttribute("Min_Distance", CStr(objMountingHole.MinDist))
                    manifoldXMLElement.SetAttribute("Drill_Name", objMountingHole.CCavity.CavityName)
                    manifoldXMLElement.SetAttribute("Library_Name", objMountingHole.CCavity.LibraryName)
                    manifoldXMLElement.SetAttribute("Footprint_Callout", objHole.FootPrintOEMName)
                    manifoldXMLElement.SetAttribute("Mounting_Face", objMountingHole.CCavity.FaceLocation)
                    manifoldXMLElement.SetAttribute("Envelope_Dimensions", objMountingHole.CCavity.EnvelopDimensions)
                    manifoldXMLElement.SetAttribute("Outer_Envelope_Dimensions", objMountingHole.CCavity.AssemblyEnvelopDimensions)
                    ' Thread_Info is taken from the mounting hole's Unit, not from the cavity's
                    ' thread fields, which appear separately in the Thread child.
                    manifoldXMLElement.SetAttribute("Thread_Info", objMountingHole.Unit)
                    ' objNode and manifoldproperty are reused for this hole's Step_Information and
                    ' Step elements. Both are reassigned before the next hole, so no state carries
                    ' over.
                    objNode = objXMLDoc.CreateElement("Step_Information")
                    manifoldXMLElement.AppendChild(objNode)
                    ' Same step rule as for construction ports: when there are several steps the
                    ' last one is read from slot 12 and written with Index 12.
                    For NumHoles = 0 To objHole.NumberOfSteps - 1
                        manifoldproperty = objXMLDoc.CreateElement("Step")
                        If (NumHoles <> objHole.NumberOfSteps - 1) Or (objHole.NumberOfSteps = 1) Then
                            manifoldproperty.SetAttribute("Index", CStr(NumHoles))
                            manifoldproperty.SetAttribute("Diameter", objHole.GetCircleDia(NumHoles))
                            manifoldproperty.SetAttribute("Depth", objHole.GetCircleDepth(NumHoles))
                            manifoldproperty.SetAttribute("Angle", objHole.GetCircleAngle(NumHoles))
                        Else
                            manifoldproperty.SetAttribute("Index", CStr(12))
                            manifoldproperty.SetAttribute("Diameter", objHole.GetCircleDia(12))
                            manifoldproperty.SetAttribute("Depth", objHole.GetCircleDepth(12))
                            manifoldproperty.SetAttribute("Angle", objHole.GetCircleAngle(12))
                        End If
                        objNode.AppendChild(manifoldproperty)
                    Next
                    ' Machining_Operations for mounting holes uses the seven-row, 0-based Index
                    ' layout used everywhere else in this method.
                    manifoldproperty = objXMLDoc.CreateElement("Machining_Operations")
                    manifoldXMLElement.AppendChild(manifoldproperty)
                    For Counter = 1 To 7
                        objNode = objXMLDoc.CreateElement("Row")
                        objNode.SetAttribute("Index", CStr(Counter - 1))
                        objNode.SetAttribute("Operation", objHole.GetMachineOperation(Counter))
                        objNode.SetAttribute("Tool", objHole.GetMachineTool(Counter))
                        objNode.SetAttribute("Diameter", objHole.GetMachineDia(Counter))
                        objNode.SetAttribute("Depth", objHole.GetMachineDepth(Counter))
                        manifoldproperty.AppendChild(objNode)
                    Next
                    manifoldproperty = objXMLDoc.CreateElement("NBOM_CallOut")
                    manifoldXMLElement.AppendChild(manifoldproperty)
                    Counter = 0

                    ' Seven NBOM callout rows, read from accessors 1 to 7 and written with Index 0
                    ' to 6.
                    For Counter = 1 To 7
                        objNode = objXMLDoc.CreateElement("Row")
                        objNode.SetAttribute("Index", CStr(Counter - 1))
                        objNode.SetAttribute("Feature_Name", objHole.GetCallOutName(Counter))
                        objNode.SetAttribute("Code", objHole.GetCallOutCode(Counter))
                        objNode.SetAttribute("Diameter", objHole.GetCallOutDia(Counter))
                        objNode.SetAttribute("Depth", objHole.GetCallOutDepth(Counter))
                        manifoldproperty.AppendChild(objNode)
                    Next
                    ' Thread data comes from the hole's cavity, with the same two sets written for
                    ' construction ports.
                    manifoldproperty = objXMLDoc.CreateElement("Thread")
                    manifoldXMLElement.AppendChild(manifoldproperty)
                    manifoldproperty.SetAttribute("Thread_Class_1", objHole.ThreadClass1)
                    manifoldproperty.SetAttribute("Thread_Pitch_1", objHole.ThreadPitch1)
                    manifoldproperty.SetAttribute("Thread_Size_1", objHole.ThreadSize1)
                    manifoldproperty.SetAttribute("Thread_Circle_1", objHole.ThreadCircle1)
                    manifoldproperty.SetAttribute("Thread_Class_2", objHole.ThreadClass2)
                    manifoldproperty.SetAttribute("Thread_Pitch_2", objHole.ThreadPitch2)
                    manifoldproperty.SetAttribute("Thread_Size_2", objHole.ThreadSize2)
                    manifoldproperty.SetAttribute("Thread_Circle_2", objHole.ThreadCircle2)

                End If
            Next
            objMHNode = Nothing

            'Insert UnderCut Nodes
            Dim ObjCavity1 As CUnderCut
            Dim objUnderCutNode, UnCutNode As Xml.XmlElement
            ' Undercuts are written 1-based up to NumberOfUnderCut, each under Manifold_UnderCuts,
            ' which is present even when the count is zero.
            objUnderCutNode = objXMLDoc.CreateElement("Manifold_UnderCuts")
            manifoldXMLnode.AppendChild(objUnderCutNode)
            MaxCavityNumber = NumberOfUnderCut
            For Counter = 1 To MaxCavityNumber
                ObjCavity1 = GetUnderCut(Counter)
                manifoldXMLElement = objXMLDoc.CreateElement("UnderCut")
                objUnderCutNode.AppendChild(manifoldXMLElement)
                manifoldXMLElement.SetAttribute("ComponentID", ObjCavity1.ComponentID)
                manifoldXMLElement.SetAttribute("UnderCutID", ObjCavity1.UnderCutID)
                manifoldXMLElement.SetAttribute("MachiningID", ObjCavity1.MachiningID)
                manifoldXMLElement.SetAttribute("ParentCavityID", ObjCavity1.ParentCavityID)
                UnCutNode = objXMLDoc.CreateElement("Origin")
                manifoldXMLElement.AppendChild(UnCutNode)
                ' Origin and Axis coordinates go through CStr, so their decimal separator follows
                ' the current culture recorded on the root.
                UnCutNode.SetAttribute("X", CStr(ObjCavity1.UnderCutCenterModelCord.X))
                UnCutNode.SetAttribute("Y", CStr(ObjCavity1.UnderCutCenterModelCord.Y))
                UnCutNode.SetAttribute("Z", CStr(ObjCavity1.UnderCutCenterModelCord.Z))

                UnCutNode = objXMLDoc.CreateElement("Axis")
                manifoldXMLElement.AppendChild(UnCutNode)
                UnCutNode.SetAttribute("X", CStr(ObjCavity1.Axis.X))
                UnCutNode.SetAttribute("Y", CStr(ObjCavity1.Axis.Y))
                UnCutNode.SetAttribute("Z", CStr(ObjCavity1.Axis.Z))
                ' Diameter, height, depth, offset and rotation are converted with CStr and written
                ' as attributes of UnderCut itself, after its Origin and Axis children have been
                ' created.
                manifoldXMLElement.SetAttribute("Diameter", CStr(ObjCavity1.Diameter))
                manifoldXMLElement.SetAttribute("Height", CStr(ObjCavity1.Height))
                manifoldXMLElement.SetAttribute("Depth", CStr(ObjCavity1.Depth))
                manifoldXMLElement.SetAttribute("OffsetDistance", CStr(ObjCavity1.OffsetDistance))
                manifoldXMLElement.SetAttribute("Rotation", CStr(ObjCavity1.Rotation))

                manifoldXMLElement.SetAttribute("NetName", ObjCavity1.NetName)

                manifoldXMLElement.SetAttribute("IsActive", CStr(ObjCavity1.IsActive))
                ' IsBuiltIn is taken from IsBuiltInCavity; the attribute name and the property
                ' name differ.
                manifoldXMLElement.SetAttribute("IsBuiltIn", CStr(ObjCavity1.IsBuiltInCavity))
                UnCutNode = objXMLDoc.CreateElement("Machining_Operations")
                manifoldXMLElement.AppendChild(UnCutNode)

                ' RowNo runs 1 to 7 for the accessors while Index is written 0 to 6, matching the
                ' other machining tables.
                For RowNo = 1 To 7
                    objNode = objXMLDoc.CreateElement("Row")
                    objNode.SetAttribute("Index", CStr(RowNo - 1))
                    objNode.SetAttribute("Operation", ObjCavity1.GetMachineOperation(RowNo))
                    objNode.SetAttribute("Tool", ObjCavity1.GetMachineTool(RowNo))
                    objNode.SetAttribute("Diameter", ObjCavity1.GetMachineDia(RowNo))
                    objNode.SetAttribute("Depth", ObjCavity1.GetMachineDepth(RowNo))
                    UnCutNode.AppendChild(objNode)
                Next RowNo

                ' Ten free-value slots are written as attributes of one Free_Value child. Comments
                ' is set on UnderCut last, after all of its children.
                UnCutNode = objXMLDoc.CreateElement("Free_Value")
                manifoldXMLElement.AppendChild(UnCutNode)
                UnCutNode.SetAttribute("Free1", ObjCavity1.Free1)
                UnCutNode.SetAttribute("Free2", ObjCavity1.Free2)
                UnCutNode.SetAttribute("Free3", ObjCavity1.Free3)
                UnCutNode.SetAttribute("Free4", ObjCavity1.Free4)
                UnCutNode.SetAttribute("Free5", ObjCavity1.Free5)
                UnCutNode.SetAttribute("Free6", ObjCavity1.Free6)
                UnCutNode.SetAttribute("Free7", ObjCavity1.Free7)
                UnCutNode.SetAttribute("Free8", ObjCavity1.Free8)
                UnCutNode.SetAttribute("Free9", ObjCavity1.Free9)
                UnCutNode.SetAttribute("Free10", ObjCavity1.Free10)
                manifoldXMLElement.SetAttribute("Comments", ObjCavity1.Comments)
            Next Counter

            'Insert Slot Nodes
            Dim ObjCavity3 As CSlot
            Dim ObjSlotNode, SlotNode As Xml.XmlElement
            ' Slots reuse ObjSlotNode as the Manifold_Slots container and are written 1-based up
            ' to NumberOfSlot.
            ObjSlotNode = objXMLDoc.CreateElement("Manifold_Slots")
            manifoldXMLnode.AppendChild(ObjSlotNode)
            MaxCavityNumber = NumberOfSlot
            For Counter = 1 To MaxCavityNumber
                ObjCavity3 = GetSlot(Counter)
                manifoldXMLElement = objXMLDoc.CreateElement("Slot")
                ObjSlotNode.AppendChild(manifoldXMLElement)
                manifoldXMLElement.SetAttribute("ComponentID", ObjCavity3.ComponentID)
                manifoldXMLElement.SetAttribute("SlotID", ObjCavity3.SlotID)
                manifoldXMLElement.SetAttribute("MachiningID", ObjCavity3.MachiningID)
                manifoldXMLElement.SetAttribute("ParentCavityID", ObjCavity3.ParentCavityID)
                SlotNode = objXMLDoc.CreateElement("Origin")
                manifoldXMLElement.AppendChild(SlotNode)
                SlotNode.SetAttribute("X", CStr(ObjCavity3.SlotCenterModelCord.X))
                SlotNode.SetAttribute("Y", CStr(ObjCavity3.SlotCenterModelCord.Y))
                SlotNode.SetAttribute("Z", CStr(ObjCavity3.SlotCenterModelCord.Z))


                SlotNode = objXMLDoc.CreateElement("Axis")
                manifoldXMLElement.AppendChild(SlotNode)
                SlotNode.SetAttribute("X", CStr(ObjCavity3.Axis.X))
                SlotNode.SetAttribute("Y", CStr(ObjCavity3.Axis.Y))
                SlotNode.SetAttribute("Z", CStr(ObjCavity3.Axis.Z))

                ' Slots carry Width where undercuts carry Height and OffsetDistance, and slots
                ' write no IsBuiltIn attribute.
                manifoldXMLElement.SetAttribute("Diameter", CStr(ObjCavity3.Diameter))
                manifoldXMLElement.SetAttribute("Width", CStr(ObjCavity3.Width))
                manifoldXMLElement.SetAttribute("Depth", CStr(ObjCavity3.Depth))
                manifoldXMLElement.SetAttribute("Rotation", CStr(ObjCavity3.Rotation))
                manifoldXMLElement.SetAttribute("NetName", ObjCavity3.NetName)
                manifoldXMLElement.SetAttribute("IsActive", CStr(ObjCavity3.IsActive))
                SlotNode = objXMLDoc.CreateElement("Machining_Operations")
                manifoldXMLElement.AppendChild(SlotNode)

                For RowNo = 1 To 7
                    objNode = objXMLDoc.CreateElement("Row")
                    objNode.SetAttribute("Index", CStr(RowNo - 1))
                    objNode.SetAttribute("Operation", ObjCavity3.GetMachineOperation(RowNo))
                    objNode.SetAttribute("Tool", ObjCavity3.GetMachineTool(RowNo))
                    objNode.SetAttribute("Diameter", ObjCavity3.GetMachineDia(RowNo))
                    objNode.SetAttribute("Depth", ObjCavity3.GetMachineDepth(RowNo))
                    SlotNode.AppendChild(objNode)
                Next RowNo

                SlotNode = objXMLDoc.CreateElement("Free_Value")
                manifoldXMLElement.AppendChild(SlotNode)
                SlotNode.SetAttribute("Free1", ObjCavity3.Free1)
                SlotNode.SetAttribute("Free2", ObjCavity3.Free2)
                SlotNode.SetAttribute("Free3", ObjCavity3.Free3)
                SlotNode.SetAttribute("Free4", ObjCavity3.Free4)
                SlotNode.SetAttribute("Free5", ObjCavity3.Free5)
                SlotNode.SetAttribute("Free6", ObjCavity3.Free6)
                SlotNode.SetAttribute("Free7", ObjCavity3.Free7)
                SlotNode.SetAttribute("Free8", ObjCavity3.Free8)
                SlotNode.SetAttribute("Free9", ObjCavity3.Free9)
                SlotNode.SetAttribute("Free10", ObjCavity3.Free10)
                manifoldXMLElement.SetAttribute("Comments", ObjCavity3.Comments)
            Next Counter


            'Add Oring Nodes
            Dim ObjSlot As CORing
            Dim ObjORingNode, ORingNode As Xml.XmlElement
            ' O-rings are written 1-based up to NumberOfOring under Manifold_ORings.
            ObjORingNode = objXMLDoc.CreateElement("Manifold_ORings")
            manifoldXMLnode.AppendChild(ObjORingNode)
            MaxCavityNumber = NumberOfOring
            For Counter = 1 To MaxCavityNumber
                ObjSlot = GetOring(Counter)
                manifoldXMLElement = objXMLDoc.CreateElement("ORing")
                ObjORingNode.AppendChild(manifoldXMLElement)
                manifoldXMLElement.SetAttribute("ComponentID", ObjSlot.ComponentID)
                manifoldXMLElement.SetAttribute("ORingID", ObjSlot.OringID)
                manifoldXMLElement.SetAttribute("MachiningID", ObjSlot.MachiningID)
                manifoldXMLElement.SetAttribute("ParentCavityID", ObjSlot.ParentCavityID)
                ORingNode = objXMLDoc.CreateElement("Origin")
                manifoldXMLElement.AppendChild(ORingNode)
                ORingNode.SetAttribute("X", CStr(ObjSlot.oringCenterModelCord.X))
                ORingNode.SetAttribute("Y", CStr(ObjSlot.oringCenterModelCord.Y))
                ORingNode.SetAttribute("Z", CStr(ObjSlot.oringCenterModelCord.Z))

                ORingNode = objXMLDoc.CreateElement("Axis")
                manifoldXMLElement.AppendChild(ORingNode)
                ORingNode.SetAttribute("X", CStr(ObjSlot.Axis.X))
                ORingNode.SetAttribute("Y", CStr(ObjSlot.Axis.Y))
                ORingNode.SetAttribute("Z", CStr(ObjSlot.Axis.Z))
                ' Diameter is passed unconverted, while groove width, depth and radius go through
                ' CStr.
                manifoldXMLElement.SetAttribute("Diameter", ObjSlot.Diameter)
                manifoldXMLElement.SetAttribute("Width", CStr(ObjSlot.GrooveWidth))
                manifoldXMLElement.SetAttribute("Depth", CStr(ObjSlot.GrooveDepth))
                manifoldXMLElement.SetAttribute("GrooveRadius", CStr(ObjSlot.GrooveRadius))
                ' The O-ring dash number, inner and outer diameters and width are written as
                ' stored.
                manifoldXMLElement.SetAttribute("ORingDashNumber", ObjSlot.OringDashNumber)
                manifoldXMLElement.SetAttribute("ORingInnerDiameter", ObjSlot.OringInnerDia)
                manifoldXMLElement.SetAttribute("ORingOuterDiameter", ObjSlot.OringOuterDia)
                manifoldXMLElement.SetAttribute("ORingWidth", ObjSlot.OringWidth)
                manifoldXMLElement.SetAttribute("IsCounterBore", CStr(ObjSlot.IsCounterbore))
                manifoldXMLElement.SetAttribute("Rotation", CStr(ObjSlot.Rotation))
                manifoldXMLElement.SetAttribute("NetName", ObjSlot.NetName)
                manifoldXMLElement.SetAttribute("IsActive", CStr(ObjSlot.IsActive))
                ' IsBuiltIn comes from IsBuiltInOR.
                manifoldXMLElement.SetAttribute("IsBuiltIn", CStr(ObjSlot.IsBuiltInOR))
                ORingNode = objXMLDoc.CreateElement("Machining_Operations")
                manifoldXMLElement.AppendChild(ORingNode)

                For RowNo = 1 To 7
                    objNode = objXMLDoc.CreateElement("Row")
                    objNode.SetAttribute("Index", CStr(RowNo - 1))
                    objNode.SetAttribute("Operation", ObjSlot.GetMachineOperation(RowNo))
                    objNode.SetAttribute("Tool", ObjSlot.GetMachineTool(RowNo))
                    objNode.SetAttribute("Diameter", ObjSlot.GetMachineDia(RowNo))
                    objNode.SetAttribute("Depth", ObjSlot.GetMachineDepth(RowNo))
                    ORingNode.AppendChild(objNode)
                Next RowNo

                ORingNode = objXMLDoc.CreateElement("Free_Value")
                manifoldXMLElement.AppendChild(ORingNode)
                ORingNode.SetAttribute("Free1", ObjSlot.Free1)
                ORingNode.SetAttribute("Free2", ObjSlot.Free2)
                ORingNode.SetAttribute("Free3", ObjSlot.Free3)
                ORingNode.SetAttribute("Free4", ObjSlot.Free4)
                ORingNode.SetAttribute("Free5", ObjSlot.Free5)
                ORingNode.SetAttribute("Free6", ObjSlot.Free6)
                ORingNode.SetAttribute("Free7", ObjSlot.Free7)
                ORingNode.SetAttribute("Free8", ObjSlot.Free8)
                ORingNode.SetAttribute("Free9", ObjSlot.Free9)
                ORingNode.SetAttribute("Free10", ObjSlot.Free10)
                manifoldXMLElement.SetAttribute("Comments", ObjSlot.Comments)
            Next Counter

            ' objNode now holds the Manifold_Nets container and is not reassigned anywhere in the
            ' net loop, so every Net is appended to it.
            objNode = objXMLDoc.CreateElement("Manifold_Nets")
            manifoldXMLnode.AppendChild(objNode)
            MaxCavityNumber = NumberOfNets
            Dim NetNodeArray() As Net.NetTreeNode
            Dim ChildNode As Xml.XmlElement
            Dim J As Short
            Dim JJ As Short
            ' Nets are read 1-based with GetNet; SrcNet is Short, like the other counters.
            For SrcNet = 1 To MaxCavityNumber
                aNet = GetNet(SrcNet)
                JJ = 0
                manifoldXMLElement = objXMLDoc.CreateElement("Net")
                ' The Net element is attached before Net_Name is set. If that assignment fails,
                ' the element stays in the output without a name.
                objNode.AppendChild(manifoldXMLElement)
                ' On Error Resume Next covers only the Net_Name assignment below. A failure
                ' there is copied into StrErrorMessage; normal error handling is restored
                ' right after it, so later runtime errors reach the caller.
                On Error Resume Next
                manifoldXMLElement.SetAttribute("Net_Name", aNet.NetName)
                If Err.Number <> 0 Then
                    If StrErrorMessage <> "" Then
                        StrErrorMessage = StrErrorMessage & vbCrLf & Err.Description
                    Else
                        StrErrorMessage = Err.Description
                    End If
                    Err.Clear()
                End If
                On Error GoTo 0
                manifoldproperty = objXMLDoc.CreateElement("Net_Information")
                ' Net_Information holds the net's properties. Flow and color are converted with
                ' CStr, while application, comments, priority and pressure are written as stored.
                manifoldproperty.SetAttribute("Application", aNet.Application)
                manifoldproperty.SetAttribute("Comments", aNet.Comments)
                manifoldproperty.SetAttribute("Connection_Priority", aNet.ConnectionPriority)
                manifoldproperty.SetAttribute("Flow", CStr(aNet.Flow))
                manifoldproperty.SetAttribute("Net_Color", CStr(aNet.Netcolor))
                manifoldproperty.SetAttribute("Pressure", aNet.Pressure)
                '*** Flow Tree output.
                manifoldXMLElement.AppendChild(manifoldproperty)
                ' ObjSlotNode is reused as this net's Flow_Tree container. It is created for every
                ' net, so a net with no stored tree still gets an empty Flow_Tree.
                ObjSlotNode = objXMLDoc.CreateElement("Flow_Tree")
                manifoldproperty.AppendChild(ObjSlotNode)

                ' Trees are looked up by the trimmed net name. AndAlso keeps the indexer from
                ' being evaluated for a name the collection does not contain.
                If TreeNodeColl.Contains(Trim$(aNet.NetName)) AndAlso TreeNodeColl(Trim$(aNet.NetName)) IsNot Nothing Then
                    ReDim Preserve NetNodeArray(UBound(TreeNodeColl(Trim$(aNet.NetName))))
                    ' NetNodeArray now refers to the array stored for this net. Entry 0 is treated
                    ' as the tree's root and later entries as descendants linked by ParentKey.
                    NetNodeArray = TreeNodeColl(Trim$(aNet.NetName))
                    If NetNodeArray IsNot Nothing Then
                        ' The root becomes a Tree_Node inside Flow_Tree; its children are added
                        ' beneath it.
                        SlotNode = objXMLDoc.CreateElement("Tree_Node")
                        ObjSlotNode.AppendChild(SlotNode)
                        SlotNode.SetAttribute("Text", NetNodeArray(0).Text)
                        SlotNode.SetAttribute("Key", NetNodeArray(0).KeyValue)

                        'Add the root node in Tree view
                        ObjSlotNode.AppendChild(SlotNode)

                        ' Counts the root's direct children by matching each later entry's trimmed
                        ' ParentKey to the root's Key. The JJ increments in this loop are
                        ' discarded, because JJ is reset to 1 below.
                        JNetNo = 0
                        If UBound(NetNodeArray) > 0 Then
                            For J = 1 To UBound(NetNodeArray)
                                If Trim(SlotNode.Attributes.GetNamedItem("Key").InnerText) = Trim(NetNodeArray(J).ParentKey) Then
                                    JNetNo = JNetNo + 1
                                End If
                                JJ = JJ + 1
                            Next
                        End If

                        ' JJ is a cursor into NetNodeArray. Root children are read from
                        ' consecutive positions starting at 1, and the cursor is passed to
                        ' AppendChild when the next entry belongs under the current child.
                        ' Example: [R, A(parent R), B(parent R)] gives JNetNo=2, A from position 1
                        ' with no recursion because B's parent is R, then B from position 2.
                        JJ = 1
                        For J = 0 To JNetNo - 1
                            ChildNode = objXMLDoc.CreateElement("Child_Node")
                            SlotNode.AppendChild(ChildNode)
                            ChildNode.SetAttribute("Text", NetNodeArray(JJ).Text)
                            ChildNode.SetAttribute("Key", NetNodeArray(JJ).KeyValue)
                            ChildNode.SetAttribute("Parent_Key", NetNodeArray(JJ).ParentKey)
                            ' Checks the bounds before looking ahead to position JJ+1, so the last
                            ' entry never reads past the end of the array.
                            If UBound(NetNodeArray) >= JJ + 1 Then
                                ' Looks ahead only when the next entry names this child as its
                                ' parent and the child's key is non-blank, so blank keys never
                                ' count as a parent link.
                                If Trim(ChildNode.Attributes.GetNamedItem("Key").InnerText) = Trim(NetNodeArray(JJ + 1).ParentKey) And Trim(ChildNode.Attributes.GetNamedItem("Key").InnerText) <> "" Then
                                    ' This is the class's own four-argument AppendChild, not
                                    ' XmlNode.AppendChild. It receives the child element, the
                                    ' whole array, the document and the cursor position.
                                    AppendChild(ChildNode, NetNodeArray, objXMLDoc, JJ)
                                End If
                            End If
                            JJ = JJ + 1
                        Next
                    End If
                End If

            Next SrcNet


            NumEmbossStampings = 0
            ' The stamping count is read once; GetEmbossText is then called 1-based from it.
            NumEmbossStampings = NumberOfEmbossText

            ' Manifold_Stampings and its AutoRelocateStampings attribute are written even when
            ' there is no embossed text.
            manifoldproperty = objXMLDoc.CreateElement("Manifold_Stampings")
            manifoldproperty.SetAttribute("AutoRelocateStampings", CStr(mvarAutoRelocateStampings))
            manifoldXMLnode.AppendChild(manifoldproperty)
            If NumEmbossStampings = 0 Then
                'Do Nothing
            Else
                ' The loop is 0-based but the accessor is 1-based: with two stampings,
                ' GetEmbossText(1) and GetEmbossText(2) are read.
                For Counter = 0 To NumEmbossStampings - 1
                    'Add Embossed Text node
                    Dim objEmText As EmbossText
                    objEmText = GetEmbossText(Counter + 1)

                    manifoldXMLElement = objXMLDoc.CreateElement("Embossed_Text")
                    manifoldproperty.AppendChild(manifoldXMLElement)
                    manifoldXMLElement.SetAttribute("Text", objEmText.Text)
                    manifoldXMLElement.SetAttribute("Font", objEmText.Font)
                    manifoldXMLElement.SetAttribute("Text_Height", objEmText.TextHeight)
                    manifoldXMLElement.SetAttribute("Rotation", objEmText.Rotation)
                    manifoldXMLElement.SetAttribute("Attached_Cavity_ID", objEmText.AttachedCavityID)
                    objEmbosseText = objXMLDoc.CreateElement("Origin")
                    manifoldXMLElement.AppendChild(objEmbosseText)
                    ' The origin coordinates are passed as stored, while the normal vector below
                    ' is converted with CStr.
                    objEmbosseText.SetAttribute("X", objEmText.OriginX)
                    objEmbosseText.SetAttribute("Y", objEmText.OriginY)
                    objEmbosseText.SetAttribute("Z", objEmText.OriginZ)
                    objEmbosseText = objXMLDoc.CreateElement("Normal_Vector")
                    manifoldXMLElement.AppendChild(objEmbosseText)
                    objEmbosseText.SetAttribute("X", CStr(objEmText.NormalVector.X))
                    objEmbosseText.SetAttribute("Y", CStr(objEmText.NormalVector.Y))
                    objEmbosseText.SetAttribute("Z", CStr(objEmText.NormalVector.Z))
                Next
            End If


            manifoldXMLElement = Nothing
            ' objEmbossesNode is reused as the CrossPilotConnections container, which is always
            ' added in full mode.
            objEmbossesNode = objXMLDoc.CreateElement("CrossPilotConnections")
            manifoldXMLnode.AppendChild(objEmbossesNode)

            'Add CrossPilot Connection Details
            If collCrossPilotConnections IsNot Nothing Then
                ' The Nothing check stops a missing collection from raising
                ' NullReferenceException. When it is present but empty, the container element
                ' stays empty.
                If collCrossPilotConnections.Count > 0 Then
                    ' Each item is converted to CrossPilotConnection as the loop runs; an item of
                    ' another type raises InvalidCastException.
                    For Each item As CrossPilotConnection In collCrossPilotConnections
                        manifoldXMLElement = objXMLDoc.CreateElement("CrossPilotConnection")
                        objEmbossesNode.AppendChild(manifoldXMLElement)
                        manifoldXMLElement.SetAttribute("Cavity1ID", item.Cavity1ID)
                        manifoldXMLElement.SetAttribute("Cavity2ID", item.Cavity2ID)
                        ' Distance, alignment flag, both port values and the angle-hole diameter
                        ' go through CStr. The two cavity IDs are written as stored.
                        manifoldXMLElement.SetAttribute("CenterToCenterDistance", CStr(item.CenterToCenterDistance))
                        manifoldXMLElement.SetAttribute("AlignCavities", CStr(item.AlignCavities))
                        manifoldXMLElement.SetAttribute("PilotPort", CStr(item.PilotPort))
                        manifoldXMLElement.SetAttribute("ConnectingPort", CStr(item.ConnectingPort))
                        manifoldXMLElement.SetAttribute("AngleHoleDia", CStr(item.AngleHoleDia))
                        manifoldXMLElement = Nothing
                    Next
                End If
            End If
            ' Cutouts and then project details are the final children of the root and appear only
            ' in full mode.
            AddCutoutNodes(objXMLDoc, manifoldXMLnode)
            manifoldXMLnode.AppendChild(GetProjectDetailsXMLNode(objXMLDoc))
            ' Clears the Err object, which the Net_Name handler may have set earlier in the
            ' method.
            Err.Clear()
            ObjSlotNode = Nothing
            objNode = Nothing
            SlotNode = Nothing
            ChildNode = Nothing
        End If
        ' Releasing the local references does not affect the result, because the document keeps
        ' its own links to every appended node.
        manifoldXMLnode = Nothing
        objFacePropertiesNode = Nothing
        manifoldXMLElement = Nothing

        ' In minimal mode the root holds only the reduced Manifold_Properties, quote information
        ' and Manifold_Footprints.
        Return objXMLDoc

    End Function

End Class
