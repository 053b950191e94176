' Loads a manifold model from an XML document whose root element must be MANIFOLD, filling this
' object section by section through its Add and Insert helpers. The sections are read in a fixed
' order: manifold properties, footprints with their cavities, construction ports, straight and
' angular drill lists, material cross-sections, mounting holes, miscellaneous cavities, nets with
' their flow trees, stampings, and then cross-pilot connections. Each child section read here is
' looked up with SelectSingleNode and skipped when it is absent. Messages collect in
' StrErrorMessage one line at a time, while boolean or numeric text that cannot be converted
' raises an exception to the caller. The function returns False only for a wrong root element.
Imports System.Xml
Imports System.IO
Imports System.Math
Partial Public Class Manifold


#Region "Private Methods"

    ''' <summary>
    ''' Walks the document once, from the root down, and hands each element it recognises to the
    ''' matching Add or Insert helper on this Manifold. Drills are deduplicated by a diameter and
    ''' length key. Nets that carry a flow tree are checked for duplicate names. Other items are
    ''' appended as they are read. A CBool, CShort, CInt or CDbl conversion that fails throws out of
    ''' the method, and whatever sections were already read stay in the object.
    ''' </summary>
    Private Function ReadFromXmlDoc(ByVal xmlDoc As XmlDocument) As Boolean
        'Declare all variables ==========================================

        Dim DocumentElement As XmlElement
        Dim FootPrintNode As XmlNode, CavityNode As XmlNode
        Dim FootPrintList As XmlNodeList, CavityList As XmlNodeList
        Dim CPNode As XmlNode, CostNode As XmlNode
        Dim CPList As XmlNodeList, CostList As XmlNodeList
        Dim CPStepList As XmlNodeList
        Dim NBOMCallOutNode As XmlNode, NBOMRowList As XmlNodeList
        Dim MachineOPNode As XmlNode, MachineOpList As XmlNodeList
        Dim PortInfoNode As XmlNode, PortList As XmlNodeList
        Dim StepInfoNode As XmlNode, StepList As XmlNodeList
        Dim ThreadNode As XmlNode
        Dim TempStr As String, InnerCounter As Short
        Dim TempFootPrint As Cavity, TempCavity As Cavity
        'Added on 25th March
        'New Ports Node and List variables
        Dim PortsNode As XmlNode
        Dim TempCavities As XmlNodeList
        Dim XPortFootPrintFootPrint As Boolean, XPortFootPrintCavity As Boolean
        Dim OuterCounter As Short
        Dim tempCostTypes As String
        'end new variables
        'Added on 5th June 2007 to add the drills
        Dim DictionaryKey As String
        Dim TempDrill As DrillInfo
        Dim EmbossedSet As XmlNodeList, DescriptionNode As XmlNode
        Dim ThisEmbossedText As EmbossText, StampingSet As XmlNode
        Dim TempEmbossedText As Cavity
        'Changed on 27th Jun 2007 to accomodate the new industry standard for Net
        Dim TempNets As XmlNodeList, TempNet As XmlNode
        Dim TempNet1 As Net
        'Declare Node for Tree =========================================
        Dim TempTreeViewSet As XmlElement, XmlTreeNodeSet As XmlNode
        ' Holds one net's flow tree as a flat array: slot 0 is the Tree_Node root and each
        ' Child_Node is appended after it, linked back to its parent through ParentKey.
        Dim GenDispNetTreeNode() As Net.NetTreeNode
        'End Node for Tree
        Dim prevLimit As Short
        Dim MaxLimit As Short
        Dim tempInt As Short
        Dim NewFlag As Boolean
        'New variables to take XSection values
        Dim DrillList As XmlNodeList
        Dim ThisMaterialXSection As MaterialXSection
        Dim NoOfPorts As Short
        '==========================================================
        Dim UPPool As XmlNodeList
        Dim UP As XmlNode
        Dim MountingHoleList As XmlNodeList
        Dim MountingHoleNode As XmlNode
        Dim ThisMH As XmlNode
        Dim ThisMountingHole As MountingHole
        Dim MHParentCavity As Cavity
        Dim MH1 As Short
        'Declare Exception variable ============================================
        Dim TempException As System.Exception
        'Declare Exception variable ends
        Dim JTemp As Short
        Dim NodeCount As Short
        Dim ThisAccessory As Cavity.Accessory
        Dim ThisStackValve As StackValve
        'Declare exit loop variables at this point 
        'Enumerator for list 
        Dim _blnReturnValue As Boolean
        Dim DrillEnumerator As System.Collections.IEnumerator
        Dim ConstructionPortEnumerator As System.Collections.IEnumerator
        Dim PilotPortEnumerator As System.Collections.IEnumerator
        Dim DrillRowEnumerator As System.Collections.IEnumerator
        Dim StepRowEnumerator As System.Collections.IEnumerator
        Dim NBOMRowEnumerator As System.Collections.IEnumerator
        Dim MachineOPRowEnumerator As System.Collections.IEnumerator
        Dim MatXSectEnumerator As System.Collections.IEnumerator
        Dim MountingHolesEnumerator As System.Collections.IEnumerator
        Dim TempNetsEnumerator As System.Collections.IEnumerator
        Dim XmlTreeNodeEnumerator As System.Collections.IEnumerator
        Dim CavitySetEnumerator As System.Collections.IEnumerator
        Dim StampingEnumerator As System.Collections.IEnumerator
        Dim CostTypeEnumerator As System.Collections.IEnumerator
        Dim CostEnumerator As System.Collections.IEnumerator
        Dim Index As Short
        Dim PortNode As XmlNode
        Dim PortCode As Short
        'Added on 28th June 07 to handle the constraints with multiple faces
        Dim NodeEnumerator As System.Collections.IEnumerator
        Dim ForcedPrecedenceNode As XmlNode
        Dim CurrentNode As XmlNode
        '===========================================================================
        Dim J As Short
        'Added on 24th March to dimension the bag index variables correctly
        Dim AngularDiaListIndex As Short, StraightDiaListIndex As Short
        Dim AngMatXsectListIndex As Short, StraightMatXsectListIndex As Short
        Dim CrossPilotConnectionList As System.Xml.XmlNodeList
        Dim NewCrossPilotConnection As CrossPilotConnection

        'end all variable declaration=================================

        DocumentElement = xmlDoc.DocumentElement()

        ' A wrong root name is the only case that returns False. When StrErrorMessage already
        ' holds text, the message is appended on a new line, so messages accumulate rather than
        ' overwrite each other.
        If (DocumentElement.Name <> "MANIFOLD") Then
            If (StrErrorMessage <> "") Then
                StrErrorMessage = StrErrorMessage & vbCrLf
                StrErrorMessage = StrErrorMessage & "This is not a correct XML file. Please Check the Input file."

            Else
                StrErrorMessage = "This is not a correct XML file. Please Check the Input file."
            End If

            _blnReturnValue = False
            Return _blnReturnValue
        End If

        ' Manifold-level attributes are read from the root element before any child section is
        ' processed.
        ReadManifoldProperties(DocumentElement)

        ' Each Footprint element becomes a Cavity holding the footprint-level attributes. Its
        ' Cavity children are then either merged into it or created as separate cavities that
        ' inherit its identity fields.
        FootPrintNode = DocumentElement.SelectSingleNode("Manifold_Footprints")
        If Not FootPrintNode Is Nothing Then
            FootPrintList = FootPrintNode.SelectNodes("Footprint")
            ' MH1 runs from 0 to Count-1, so an empty Manifold_Footprints element gives no
            ' iterations. MountingHoleNode is reused here to hold the current footprint node, not
            ' a mounting hole.
            For MH1 = 0 To FootPrintList.Count - 1
                TempFootPrint = New Cavity
                MountingHoleNode = FootPrintList.Item(MH1)
                'added now
                If MountingHoleNode.Attributes.GetNamedItem("Footprint_Name") Is Nothing = False Then
                    ' Footprint_Name, Component_ID and Manifold_Face are the fields later copied
                    ' onto every sub-cavity of this footprint, so an empty value here becomes an
                    ' empty value there.
                    TempFootPrint.CavityName = MountingHoleNode.Attributes.GetNamedItem("Footprint_Name").InnerText
                Else
                    'Added the structure to overwrite the previous set value with empty string
                    TempFootPrint.CavityName = ""
                End If
                If MountingHoleNode.Attributes.GetNamedItem("Component_ID") Is Nothing = False Then
                    TempFootPrint.ComponentID = MountingHoleNode.Attributes.GetNamedItem("Component_ID").InnerText
                Else
                    'Added the structure to overwrite the previous set value with empty string
                    TempFootPrint.ComponentID = ""
                End If
                ' When Is_MultiCavity is absent, IsFootPrint keeps the default of the fresh
                ' Cavity. An empty value gives False. Any other text goes through CBool, which
                ' accepts True or False and numeric text such as 0 or 1, and throws on anything
                ' else.
                If MountingHoleNode.Attributes.GetNamedItem("Is_MultiCavity") Is Nothing = False Then
                    If MountingHoleNode.Attributes.GetNamedItem("Is_MultiCavity").InnerText <> "" Then
                        TempFootPrint.IsFootPrint = CBool(MountingHoleNode.Attributes.GetNamedItem("Is_MultiCavity").InnerText)
                    Else
                        'Added the structure to overwrite the previous set value with empty string
                        TempFootPrint.IsFootPrint = False
                    End If

                End If
                If MountingHoleNode.Attributes.GetNamedItem("Footprint_Callout") Is Nothing = False Then
                    TempFootPrint.FootPrintOEMName = MountingHoleNode.Attributes.GetNamedItem("Footprint_Callout").InnerText
                Else
                    'Added the structure to overwrite the previous set value with empty string
                    TempFootPrint.FootPrintOEMName = ""
                End If
                'upto here
                If MountingHoleNode.Attributes.GetNamedItem("Manifold_Face") Is Nothing = False Then
                    TempFootPrint.FaceLocation = MountingHoleNode.Attributes.GetNamedItem("Manifold_Face").InnerText
                Else
                    'Added the structure to overwrite the previous set value with empty string
                    TempFootPrint.FaceLocation = ""
                End If
                ' Parent_GUID sets both FootPrintID and CavityID. That is what lets the child loop
                ' below recognise the footprint's own main cavity, and it gives the sub-cavities
                ' the id they point back to.
                If MountingHoleNode.Attributes.GetNamedItem("Parent_GUID") Is Nothing = False Then
                    TempFootPrint.FootPrintID = MountingHoleNode.Attributes.GetNamedItem("Parent_GUID").InnerText
                    TempFootPrint.CavityID = TempFootPrint.FootPrintID
                Else
                    'Added the structure to overwrite the previous set value with empty string
                    TempFootPrint.FootPrintID = ""
                    TempFootPrint.CavityID = ""
                End If
                If MountingHoleNode.Attributes.GetNamedItem("FootPrint_Rotation_Angle") Is Nothing = False Then
                    ' The rotation angle has no reset branch, so without the attribute
                    ' FPEnvelopeAngle keeps the new Cavity's default.
                    TempFootPrint.FPEnvelopeAngle = ReadDoubleValueFromXML(MountingHoleNode.Attributes.GetNamedItem("FootPrint_Rotation_Angle").InnerText)
                End If
                If MountingHoleNode.Attributes.GetNamedItem("Outer_Envelope_Dimensions") Is Nothing = False Then
                    ' The outer dimensions are trimmed before ReadCustomDimension, while the inner
                    ' Envelope_Dimensions below are passed untrimmed.
                    TempFootPrint.AssemblyEnvelopDimensions = ReadCustomDimension(Trim(MountingHoleNode.Attributes.GetNamedItem("Outer_Envelope_Dimensions").InnerText))
                Else
                    'Added the structure to overwrite the previous set value with empty string
                    TempFootPrint.AssemblyEnvelopDimensions = ""
                End If
                If MountingHoleNode.Attributes.GetNamedItem("Envelope_Dimensions") Is Nothing = False Then
                    TempFootPrint.EnvelopDimensions = ReadCustomDimension(MountingHoleNode.Attributes.GetNamedItem("Envelope_Dimensions").InnerText)
                Else
                    'Added the structure to overwrite the previous set value with empty string
                    TempFootPrint.EnvelopDimensions = ""
                End If

                'Start - Added On 28-Sep-06
                If MountingHoleNode.Attributes.GetNamedItem("Constraint_W_Cavity_ID1") Is Nothing = False Then
                    ' The four constraint attributes are optional and have no empty-string
                    ' fallback, so any that are absent leave the defaults of the fresh Cavity.
                    TempFootPrint.ConstrainedWithCavity1 = MountingHoleNode.Attributes.GetNamedItem("Constraint_W_Cavity_ID1").InnerText
                End If
                If MountingHoleNode.Attributes.GetNamedItem("Constraint_W_Cavity_ID2") Is Nothing = False Then
                    TempFootPrint.ConstrainedWithCavity2 = MountingHoleNode.Attributes.GetNamedItem("Constraint_W_Cavity_ID2").InnerText
                End If
                If MountingHoleNode.Attributes.GetNamedItem("Constraint_W_Edge1") Is Nothing = False Then
                    TempFootPrint.ConstrainedWithEdge1 = MountingHoleNode.Attributes.GetNamedItem("Constraint_W_Edge1").InnerText
                End If
                If MountingHoleNode.Attributes.GetNamedItem("Constraint_W_Edge2") Is Nothing = False Then
                    TempFootPrint.ConstrainedWithEdge2 = MountingHoleNode.Attributes.GetNamedItem("Constraint_W_Edge2").InnerText
                End If
                'End - Addition of Code - 28 -Sep-06
                ' Add Library name for each Cavity
                If MountingHoleNode.Attributes.GetNamedItem("Library_Name") Is Nothing = False Then
                    ' A library name is stored for every footprint, and an empty string is used
                    ' when the attribute is missing.
                    TempFootPrint.LibraryName = MountingHoleNode.Attributes.GetNamedItem("Library_Name").InnerText


                Else
                    TempFootPrint.LibraryName = ""
                End If
                'Start - Added on 08-Sep-06
                If MountingHoleNode.Attributes.GetNamedItem("Placement_Option") Is Nothing = False Then
                    ' CShort needs integral-convertible text within Short range; fractional text
                    ' is rounded, so 2.4 gives 2. Empty or non-numeric text throws.
                    TempFootPrint.FacePreference = CShort(MountingHoleNode.Attributes.GetNamedItem("Placement_Option").InnerText)
                End If
                'End - Added on 08-Sep-06

                'Start - Added on 4-Apr-07
                If MountingHoleNode.Attributes.GetNamedItem("Comments") Is Nothing = False Then
                    TempFootPrint.MainCavityComments = MountingHoleNode.Attributes.GetNamedItem("Comments").InnerText
                Else
                    TempFootPrint.MainCavityComments = ""
                End If

                'End - Added on 4-Apr-07

                'Start - Added on 30-May-07
                If MountingHoleNode.Attributes.GetNamedItem("Label") Is Nothing = False Then
                    TempFootPrint.Label = MountingHoleNode.Attributes.GetNamedItem("Label").InnerText
                Else
                    TempFootPrint.Label = ""
                End If
                'End - Added on 30-May-07

                'Start - Added on 6-Aug-07
                If MountingHoleNode.Attributes.GetNamedItem("Is_Sinkable") Is Nothing = False Then
                    If MountingHoleNode.Attributes.GetNamedItem("Is_Sinkable").InnerText <> "" Then
                        ' Is_Sinkable follows the same three-way rule as Is_MultiCavity: absent
                        ' keeps the default, empty means False, and anything else goes through
                        ' CBool.
                        TempFootPrint.IsSinkable = CBool(MountingHoleNode.Attributes.GetNamedItem("Is_Sinkable").InnerText)
                    Else
                        TempFootPrint.IsSinkable = False
                    End If
                End If
                'End - Added on 6-Aug-07

                If MountingHoleNode.Attributes.GetNamedItem("Is_X-Port_Footprint_Footprint") Is Nothing = False Then
                    ' The two X-port flags also use that three-way rule, so a footprint without
                    ' them keeps the new Cavity's default values.
                    If MountingHoleNode.Attributes.GetNamedItem("Is_X-Port_Footprint_Footprint").InnerText <> "" Then
                        TempFootPrint.IsXPortFootPrintFootPrint = CBool(MountingHoleNode.Attributes.GetNamedItem("Is_X-Port_Footprint_Footprint").InnerText)
                    Else
                        TempFootPrint.IsXPortFootPrintFootPrint = False
                    End If

                End If
                If MountingHoleNode.Attributes.GetNamedItem("Is_X-Port_Footprint_Cavity") Is Nothing = False Then
                    If MountingHoleNode.Attributes.GetNamedItem("Is_X-Port_Footprint_Cavity").InnerText <> "" Then
                        TempFootPrint.IsXPortFootPrintCavity = CBool(MountingHoleNode.Attributes.GetNamedItem("Is_X-Port_Footprint_Cavity").InnerText)
                    Else
                        TempFootPrint.IsXPortFootPrintCavity = False
                    End If

                End If

                ' Unlike the flags above, Use_Max_Port_Diameter and IsOrifice also fall back to
                ' False when the attribute is absent, so both are set explicitly on every
                ' footprint.
                If MountingHoleNode.Attributes.GetNamedItem("Use_Max_Port_Diameter") Is Nothing = False Then
                    If MountingHoleNode.Attributes.GetNamedItem("Use_Max_Port_Diameter").InnerText <> "" Then
                        TempFootPrint.UseMaxPortDiameter = CBool(MountingHoleNode.Attributes.GetNamedItem("Use_Max_Port_Diameter").InnerText)
                    Else
                        TempFootPrint.UseMaxPortDiameter = False
                    End If

                Else
                    'Added the structure to overwrite the previous set value with empty string
                    TempFootPrint.UseMaxPortDiameter = False
                End If

                If MountingHoleNode.Attributes.GetNamedItem("IsOrifice") Is Nothing = False Then
                    If MountingHoleNode.Attributes.GetNamedItem("IsOrifice").InnerText <> "" Then
                        TempFootPrint.IsOrifice = CBool(MountingHoleNode.Attributes.GetNamedItem("IsOrifice").InnerText)
                    Else
                        TempFootPrint.IsOrifice = False
                    End If

                Else
                    'Added the structure to overwrite the previous set value with empty string
                    TempFootPrint.IsOrifice = False
                End If

                ' Only direct Cavity children of this Footprint are selected, in document order.
                CavityList = MountingHoleNode.SelectNodes("Cavity")
                For InnerCounter = 0 To CavityList.Count - 1
                    ' A fresh Cavity is prepared for every child, but it is only used when the
                    ' child is not the footprint's own cavity.
                    TempCavity = New Cavity
                    CavityNode = CavityList.Item(InnerCounter)
                    ' Child Cavity elements without a Cavity_GUID attribute are skipped entirely.
                    If CavityNode.Attributes.GetNamedItem("Cavity_GUID") Is Nothing = False Then
                        'The else part should work only if the footprint id is
                        'not same as cavity id
                        TempCavity.CavityID = Trim(CavityNode.Attributes.GetNamedItem("Cavity_GUID").InnerText)
                        ' Cavity_GUID is trimmed but FootPrintID is not, so the two match only
                        ' when the Parent_GUID text has no surrounding spaces. Example: with
                        ' Parent_GUID A and children A and B, child A is read into the footprint
                        ' itself, and B becomes a separate cavity with FootPrintID A.
                        If (TempFootPrint.FootPrintID = TempCavity.CavityID) Then
                            InsertCavity(TempFootPrint, CavityNode)
                        Else
                            ' The sub-cavity takes the footprint's id, component, multi-cavity
                            ' flag, face and name before InsertCavity runs on it, so InsertCavity
                            ' sees these values already set.
                            TempCavity.FootPrintID = TempFootPrint.CavityID
                            TempCavity.ComponentID = TempFootPrint.ComponentID
                            TempCavity.IsFootPrint = TempFootPrint.IsFootPrint
                            TempCavity.FaceLocation = TempFootPrint.FaceLocation
                            TempCavity.CavityName = TempFootPrint.CavityName
                            InsertCavity(TempCavity, CavityNode)
                            ' The BH1 test runs after InsertCavity, so it sees the port
                            ' application name as that call leaves it. Only multi-cavity members
                            ' whose application is BH1, compared case-insensitively through UCase,
                            ' take the footprint's envelope dimensions.
                            If TempCavity.IsFootPrint = True And UCase(TempCavity.PortApplicationName) = "BH1" Then
                                TempCavity.EnvelopDimensions = TempFootPrint.EnvelopDimensions
                            End If
                        End If
                    End If

                Next
                CostNode = Nothing
                ' Component_Properties and StackValves are read after the child loop, so they are
                ' assigned to TempFootPrint only after any InsertCavity call on it has run.
                CostNode = MountingHoleNode.SelectSingleNode("Component_Properties")
                If CostNode Is Nothing = False Then
                    ' The parentheses around ThisAccessory make VB pass it as a temporary value,
                    ' so even a ByRef parameter cannot change the local variable.
                    TempFootPrint.ComponentProperties = GetValvePropertyFromXMLElement(CostNode, False, (ThisAccessory))
                    CostNode = Nothing
                End If
                CostNode = Nothing
                CostNode = MountingHoleNode.SelectSingleNode("StackValves")
                If CostNode Is Nothing = False Then
                    ' A StackValves child is converted as a whole by GetStackValveFromXMLElement
                    ' and stored on the footprint.
                    ThisStackValve = GetStackValveFromXMLElement(CostNode)
                    TempFootPrint.StackValves = ThisStackValve
                    CostNode = Nothing
                End If

            Next
            TempCavity = Nothing
            TempFootPrint = Nothing
        End If
        ' Each Construction_Port becomes a new Cavity that is passed to AddConstructionPort at the
        ' end of its iteration, whatever attributes it carries.
        FootPrintNode = DocumentElement.SelectSingleNode("Available_Construction_Ports")
        If Not FootPrintNode Is Nothing Then
            ConstructionPortEnumerator = FootPrintNode.SelectNodes("Construction_Port").GetEnumerator()
            PortNode = Nothing
            ' PortNode holds the current Construction_Port for the whole iteration, and CostNode
            ' is reused for each of its child sections in turn.
            Do While ConstructionPortEnumerator.MoveNext()
                PortNode = CType(ConstructionPortEnumerator.Current(), XmlNode)
                Dim TempPort As New Cavity
                If PortNode.Attributes.GetNamedItem("Cavity_Name") Is Nothing = False Then
                    TempPort.CavityName = PortNode.Attributes.GetNamedItem("Cavity_Name").InnerText
                Else
                    TempPort.CavityName = ""
                End If
                If PortNode.Attributes.GetNamedItem("Library_Name") Is Nothing = False Then
                    TempPort.LibraryName = PortNode.Attributes.GetNamedItem("Library_Name").InnerText
                Else
                    TempPort.LibraryName = ""
                End If
                If PortNode.Attributes.GetNamedItem("Footprint_Callout") Is Nothing = False Then
                    TempPort.FootPrintOEMName = PortNode.Attributes.GetNamedItem("Footprint_Callout").InnerText
                Else
                    TempPort.FootPrintOEMName = ""
                End If
                ' Numeric attributes pass through ReadDoubleValueFromXML and have no fallback when
                ' absent. Maximum_Pressure is stored as the raw attribute text.
                If PortNode.Attributes.GetNamedItem("Plug_Head_Height") Is Nothing = False Then
                    TempPort.PlugHeadHeight = ReadDoubleValueFromXML(PortNode.Attributes.GetNamedItem("Plug_Head_Height").InnerText)
                End If
                If PortNode.Attributes.GetNamedItem("Plug_Insertion_Depth") Is Nothing = False Then
                    TempPort.InsertionDepth = ReadDoubleValueFromXML(PortNode.Attributes.GetNamedItem("Plug_Insertion_Depth").InnerText)
                End If
                If PortNode.Attributes.GetNamedItem("Maximum_Pressure") Is Nothing = False Then
                    TempPort.MaxPressure = PortNode.Attributes.GetNamedItem("Maximum_Pressure").InnerText
                End If
                If PortNode.Attributes.GetNamedItem("Cavity_Type") Is Nothing = False Then
                    TempPort.CavityType = PortNode.Attributes.GetNamedItem("Cavity_Type").InnerText
                Else
                    TempPort.CavityType = ""
                End If
                If PortNode.Attributes.GetNamedItem("Envelope_Dimensions") Is Nothing = False Then
                    TempPort.EnvelopDimensions = ReadCustomDimension(PortNode.Attributes.GetNamedItem("Envelope_Dimensions").InnerText)
                Else
                    'Added the structure to overwrite the previous set value with empty string
                    TempPort.EnvelopDimensions = ""
                End If
                'Start - Added on 4-Apr-07
                If PortNode.Attributes.GetNamedItem("Outer_Envelope_Dimensions") Is Nothing = False Then
                    TempPort.AssemblyEnvelopDimensions = ReadCustomDimension(PortNode.Attributes.GetNamedItem("Outer_Envelope_Dimensions").InnerText)
                Else
                    'Added the structure to overwrite the previous set value with empty string
                    TempPort.AssemblyEnvelopDimensions = ""
                End If
                'End - Added on 4-Apr-07
                If PortNode.Attributes.GetNamedItem("Max_Drill_Dia") Is Nothing = False Then
                    TempPort.MaxCircle12Dia = ReadDoubleValueFromXML(PortNode.Attributes.GetNamedItem("Max_Drill_Dia").InnerText)
                End If
                'start - added on 6 Nov -06
                If PortNode.Attributes.GetNamedItem("Plug_Mode") Is Nothing = False Then
                    TempPort.PlugMode = PortNode.Attributes.GetNamedItem("Plug_Mode").InnerText
                Else
                    ' A missing Plug_Mode defaults to the string 3 rather than to an empty value.
                    TempPort.PlugMode = "3"
                End If

                'end - added on 6 Nov -06
                CostNode = PortNode.SelectSingleNode("Component_Properties")
                If CostNode Is Nothing = False Then
                    Dim TempVersion As New Cavity.ValveProperty
                    If CostNode.Attributes.GetNamedItem("Part_Number") Is Nothing = False Then
                        TempVersion.PartNumber = Trim(CostNode.Attributes.GetNamedItem("Part_Number").InnerText)
                    Else
                        TempVersion.PartNumber = ""
                    End If
                    If CostNode.Attributes.GetNamedItem("Model_Code") Is Nothing = False Then
                        TempVersion.ModelCode = Trim(CostNode.Attributes.GetNamedItem("Model_Code").InnerText)
                    Else
                        TempVersion.ModelCode = ""
                    End If
                    If CostNode.Attributes.GetNamedItem("Description") Is Nothing = False Then
                        TempVersion.Description = Trim(CostNode.Attributes.GetNamedItem("Description").InnerText)
                    Else
                        TempVersion.Description = ""
                    End If
                    'start - added on 6 Nov -06
                    If CostNode.Attributes.GetNamedItem("Tightening_Torque_LBFT") Is Nothing = False Then
                        TempVersion.TighteningTorqueLBFT = Trim(CostNode.Attributes.GetNamedItem("Tightening_Torque_LBFT").InnerText)
                    Else
                        TempVersion.TighteningTorqueLBFT = ""
                    End If
                    If CostNode.Attributes.GetNamedItem("Tightening_Torque_NM") Is Nothing = False Then
                        TempVersion.TighteningTorqueNM = Trim(CostNode.Attributes.GetNamedItem("Tightening_Torque_NM").InnerText)
                    Else
                        TempVersion.TighteningTorqueNM = ""
                    End If
                    'start - added on 26 Jun 07
                    If CostNode.Attributes.GetNamedItem("Coil_Torque_LBFT") Is Nothing = False Then
                        TempVersion.CoilTorqueLBFT = Trim(CostNode.Attributes.GetNamedItem("Coil_Torque_LBFT").InnerText)
                    Else
                        TempVersion.CoilTorqueLBFT = ""
                    End If

                    If CostNode.Attributes.GetNamedItem("Coil_Torque_NM") Is Nothing = False Then
                        TempVersion.CoilTorqueNM = Trim(CostNode.Attributes.GetNamedItem("Coil_Torque_NM").InnerText)
                    Else
                        TempVersion.CoilTorqueNM = ""
                    End If
                    If CostNode.Attributes.GetNamedItem("Coil_Torque") Is Nothing = False Then
                        TempVersion.CoilTorque = Trim(CostNode.Attributes.GetNamedItem("Coil_Torque").InnerText)
                    Else
                        TempVersion.CoilTorque = ""
                    End If

                    'end - added on 26 Jun 07

                    TempPort.ComponentProperties = TempVersion
                End If
                'Step Info
                CostNode = PortNode.SelectSingleNode("Step_Information")
                If Not CostNode Is Nothing Then
                    StepList = CostNode.SelectNodes("Step")
                    If StepList.Count <> 0 Then
                        ' Steps go to circle slots 0, 1, 2 and so on, but the last step always
                        ' goes to slot 12. With four steps, JTemp is 0, 1 and 2 for the first
                        ' three; when it reaches Count-2 = 2 it jumps to 12, so step four lands in
                        ' slot 12. With two steps they go to 0 and 12. With one step, Count-2 is
                        ' -1 and is never matched, so that step stays in slot 0.
                        JTemp = 0

                        ' The index counts Step elements only, and Angle, Depth and Diameter from
                        ' the same element are written to the same slot whenever present.
                        StepRowEnumerator = StepList.GetEnumerator()

                        Do While StepRowEnumerator.MoveNext()
                            CPNode = CType(StepRowEnumerator.Current(), XmlNode)
                            If CPNode.Attributes.GetNamedItem("Angle") Is Nothing = False Then
                                TempPort.SetCircleAngle(JTemp, ReadDoubleValueFromXML(CPNode.Attributes.GetNamedItem("Angle").InnerText))
                            End If
                            If CPNode.Attributes.GetNamedItem("Depth") Is Nothing = False Then
                                TempPort.SetCircleDepth(JTemp, ReadDoubleValueFromXML(CPNode.Attributes.GetNamedItem("Depth").InnerText))
                            End If
                            If CPNode.Attributes.GetNamedItem("Diameter") Is Nothing = False Then
                                TempPort.SetCircleDia(JTemp, ReadDoubleValueFromXML(CPNode.Attributes.GetNamedItem("Diameter").InnerText))
                            End If
                            If JTemp = StepList.Count - 2 Then
                                JTemp = 12
                            Else
                                JTemp = JTemp + 1
                            End If
                        Loop
                    End If

                End If
                'Port Info
                CostNode = PortNode.SelectSingleNode("Port_Information")
                If Not CostNode Is Nothing Then
                    ' StepList is reused for the Port elements.
                    StepList = CostNode.SelectNodes("Port")
                    If StepList.Count <> 0 Then
                        ' Ports are numbered from 1, one per Port element in document order, with
                        ' no jump to a fixed slot.
                        JTemp = 1
                        PilotPortEnumerator = StepList.GetEnumerator()

                        Do While PilotPortEnumerator.MoveNext()
                            CPNode = CType(PilotPortEnumerator.Current(), XmlNode)
                            If CPNode.Attributes.GetNamedItem("Depth") Is Nothing = False Then
                                TempPort.SetPortDepth(JTemp, ReadDoubleValueFromXML(CPNode.Attributes.GetNamedItem("Depth").InnerText))
                            End If
                            If CPNode.Attributes.GetNamedItem("Diameter") Is Nothing = False Then
                                TempPort.SetPortDia(JTemp, ReadDoubleValueFromXML(CPNode.Attributes.GetNamedItem("Diameter").InnerText))
                            End If
                            JTemp = JTemp + 1
                        Loop
                    End If

                End If
                ' added on 15 Feb 2007 added a <Port> child node in the Construction_Port node
                CostNode = PortNode.SelectSingleNode("Machining_Operations")
                If Not CostNode Is Nothing Then
                    CPStepList = CostNode.SelectNodes("Row")
                    ' Machining rows are numbered from 1 in document order. The Row list is
                    ' enumerated even when it is empty, which simply runs no iterations.
                    JTemp = 1
                    MachineOPRowEnumerator = CPStepList.GetEnumerator()


                    Do While MachineOPRowEnumerator.MoveNext()
                        MachineOPNode = CType(MachineOPRowEnumerator.Current(), XmlNode)
                        If MachineOPNode.Attributes.GetNamedItem("Operation") Is Nothing = False Then
                            TempPort.SetMachineOperation(JTemp, MachineOPNode.Attributes.GetNamedItem("Operation").InnerText)
                        End If
                        If MachineOPNode.Attributes.GetNamedItem("Tool") Is Nothing = False Then
                            TempPort.SetMachineTool(JTemp, MachineOPNode.Attributes.GetNamedItem("Tool").InnerText)
                        End If
                        If MachineOPNode.Attributes.GetNamedItem("Diameter") Is Nothing = False Then
                            TempPort.SetMachineDia(JTemp, ReadDoubleValueFromXML(MachineOPNode.Attributes.GetNamedItem("Diameter").InnerText))
                        End If
                        If MachineOPNode.Attributes.GetNamedItem("Depth") Is Nothing = False Then
                            TempPort.SetMachineDepth(JTemp, ReadDoubleValueFromXML(MachineOPNode.Attributes.GetNamedItem("Depth").InnerText))
                        End If
                        JTemp = JTemp + 1
                    Loop
                End If
                CostNode = PortNode.SelectSingleNode("NBOM_CallOut")
                If Not CostNode Is Nothing Then
                    CPStepList = CostNode.SelectNodes("Row")
                    ' NBOM callout rows get their own numbering, also from 1, independent of the
                    ' machining rows.
                    JTemp = 1
                    NBOMRowEnumerator = CPStepList.GetEnumerator()


                    Do While NBOMRowEnumerator.MoveNext()
                        NBOMCallOutNode = CType(NBOMRowEnumerator.Current(), XmlNode)
                        If NBOMCallOutNode.Attributes.GetNamedItem("Feature_Name") Is Nothing = False Then
                            TempPort.SetCallOutName(JTemp, NBOMCallOutNode.Attributes.GetNamedItem("Feature_Name").InnerText)
                        End If
                        If NBOMCallOutNode.Attributes.GetNamedItem("Code") Is Nothing = False Then
                            TempPort.SetCallOutCode(JTemp, NBOMCallOutNode.Attributes.GetNamedItem("Code").InnerText)
                        End If
                        If NBOMCallOutNode.Attributes.GetNamedItem("Diameter") Is Nothing = False Then
                            TempPort.SetCallOutDia(JTemp, ReadDoubleValueFromXML(NBOMCallOutNode.Attributes.GetNamedItem("Diameter").InnerText))
                        End If
                        If NBOMCallOutNode.Attributes.GetNamedItem("Depth") Is Nothing = False Then
                            TempPort.SetCallOutDepth(JTemp, ReadDoubleValueFromXML(NBOMCallOutNode.Attributes.GetNamedItem("Depth").InnerText))
                        End If
                        JTemp = JTemp + 1
                    Loop
                End If



                CostNode = Nothing
                ' Thread fields are trimmed and overwritten only when present. The fields ending
                ' in 1 and those ending in 2 are read independently, so either set can be filled
                ' without the other.
                CostNode = PortNode.SelectSingleNode("Thread")
                If CostNode Is Nothing = False Then
                    If CostNode.Attributes.GetNamedItem("Thread_Class_1") Is Nothing = False Then
                        TempPort.ThreadClass1 = Trim(CostNode.Attributes.GetNamedItem("Thread_Class_1").InnerText)
                    End If
                    If CostNode.Attributes.GetNamedItem("Thread_Pitch_1") Is Nothing = False Then
                        TempPort.ThreadPitch1 = Trim(CostNode.Attributes.GetNamedItem("Thread_Pitch_1").InnerText)
                    End If
                    If CostNode.Attributes.GetNamedItem("Thread_Size_1") Is Nothing = False Then
                        TempPort.ThreadSize1 = Trim(CostNode.Attributes.GetNamedItem("Thread_Size_1").InnerText)
                    End If
                    'start - added on 26 June 07
                    If CostNode.Attributes.GetNamedItem("Thread_Circle_1") Is Nothing = False Then
                        TempPort.ThreadCircle1 = Trim(CostNode.Attributes.GetNamedItem("Thread_Circle_1").InnerText)
                    End If
                    'end - addeded on 26 June 07
                    If CostNode.Attributes.GetNamedItem("Thread_Class_2") Is Nothing = False Then
                        TempPort.ThreadClass2 = Trim(CostNode.Attributes.GetNamedItem("Thread_Class_2").InnerText)
                    End If
                    If CostNode.Attributes.GetNamedItem("Thread_Pitch_2") Is Nothing = False Then
                        TempPort.ThreadPitch2 = Trim(CostNode.Attributes.GetNamedItem("Thread_Pitch_2").InnerText)
                    End If
                    If CostNode.Attributes.GetNamedItem("Thread_Size_2") Is Nothing = False Then
                        TempPort.ThreadSize2 = Trim(CostNode.Attributes.GetNamedItem("Thread_Size_2").InnerText)
                    End If
                    'start - added on 26 June 07
                    If CostNode.Attributes.GetNamedItem("Thread_Circle_2") Is Nothing = False Then
                        TempPort.ThreadCircle2 = Trim(CostNode.Attributes.GetNamedItem("Thread_Circle_2").InnerText)
                    End If
                    'end - addeded on 26 June 07

                End If
                'end thread
                AddConstructionPort(TempPort)
            Loop
        End If
        '/Add on 15 Feb 2007

        '===========================================================================================
        FootPrintNode = DocumentElement.SelectSingleNode("Drill_Dia_List")
        ' In the straight drill list, each Drill becomes a DrillInfo whose Diameter and Length
        ' fall back to 0 when the attribute is absent or empty.
        If Not FootPrintNode Is Nothing Then
            TempCavities = FootPrintNode.SelectNodes("Drill")

            ' The Count check skips creating an enumerator for an empty list.
            If TempCavities.Count <> 0 Then
                PortNode = Nothing


                DrillEnumerator = TempCavities.GetEnumerator()
                Do While DrillEnumerator.MoveNext()

                    PortNode = CType(DrillEnumerator.Current(), XmlNode)
                    TempDrill = New DrillInfo

                    If PortNode.Attributes.GetNamedItem("Diameter") Is Nothing = False Then
                        If PortNode.Attributes.GetNamedItem("Diameter").InnerText <> "" Then
                            TempDrill.Diameter = ReadDoubleValueFromXML(PortNode.Attributes.GetNamedItem("Diameter").InnerText)
                        Else
                            TempDrill.Diameter = CStr(0)
                        End If
                    Else
                        TempDrill.Diameter = CStr(0)
                    End If

                    If PortNode.Attributes.GetNamedItem("Length") Is Nothing = False Then
                        If PortNode.Attributes.GetNamedItem("Length").InnerText <> "" Then
                            TempDrill.Length = ReadDoubleValueFromXML(PortNode.Attributes.GetNamedItem("Length").InnerText)
                        Else
                            TempDrill.Length = CStr(0)
                        End If
                    Else
                        TempDrill.Length = CStr(0)
                    End If

                    If PortNode.Attributes.GetNamedItem("ToolCode") Is Nothing = False Then
                        TempDrill.ToolCode = PortNode.Attributes.GetNamedItem("ToolCode").InnerText
                    End If
                    If PortNode.Attributes.GetNamedItem("ToolName") Is Nothing = False Then
                        TempDrill.ToolName = PortNode.Attributes.GetNamedItem("ToolName").InnerText
                    End If
                    ' ShankDiameter is the only drill value without a fallback when the attribute
                    ' is missing, so it then keeps DrillInfo's default.
                    If PortNode.Attributes.GetNamedItem("ShankDiameter") Is Nothing = False Then
                        If PortNode.Attributes.GetNamedItem("ShankDiameter").InnerText <> "" Then
                            TempDrill.ShankDiameter = ReadDoubleValueFromXML(PortNode.Attributes.GetNamedItem("ShankDiameter").InnerText)
                        Else
                            TempDrill.ShankDiameter = CStr(0)
                        End If
                    End If

                    'Adding to new Collection
                    DictionaryKey = "D:" & TempDrill.Diameter & "|L:" & TempDrill.Length
                    ' The key combines the diameter and length as text; a drill with neither
                    ' attribute gives D:0|L:0. A key for which DrillDiaListCol.Item returns
                    ' Nothing is treated as new, so only the first drill with a given key is
                    ' added, and a later duplicate's tool code, tool name and shank diameter are
                    ' dropped.
                    If DrillDiaListCol.Item(DictionaryKey) Is Nothing Then
                        ' The last argument, False, selects the straight list; the angular section
                        ' passes True.
                        AddDrill(DictionaryKey, TempDrill.Diameter, TempDrill.Length, TempDrill.ToolCode, TempDrill.ToolName, TempDrill.ShankDiameter, False)
                    End If
                Loop
            End If
        End If

        ' Angular drills are read exactly like straight ones, but they are checked against
        ' AngularDrillDiaListCol and added with True.
        FootPrintNode = DocumentElement.SelectSingleNode("Angular_Drill_Dia_List")
        If Not FootPrintNode Is Nothing Then
            TempCavities = FootPrintNode.SelectNodes("Drill")
            If TempCavities.Count <> 0 Then
                PortNode = Nothing
                DrillEnumerator = TempCavities.GetEnumerator()
                Do While DrillEnumerator.MoveNext()

                    PortNode = CType(DrillEnumerator.Current(), XmlNode)
                    TempDrill = New DrillInfo

                    If PortNode.Attributes.GetNamedItem("Diameter") Is Nothing = False Then
                        If PortNode.Attributes.GetNamedItem("Diameter").InnerText <> "" Then
                            TempDrill.Diameter = ReadDoubleValueFromXML(PortNode.Attributes.GetNamedItem("Diameter").InnerText)
                        Else
                            TempDrill.Diameter = CStr(0)
                        End If
                    Else
                        TempDrill.Diameter = CStr(0)
                    End If

                    If PortNode.Attributes.GetNamedItem("Length") Is Nothing = False Then
                        If PortNode.Attributes.GetNamedItem("Length").InnerText <> "" Then
                            TempDrill.Length = ReadDoubleValueFromXML(PortNode.Attributes.GetNamedItem("Length").InnerText)
                        Else
                            TempDrill.Length = CStr(0)
                        End If
                    Else
                        TempDrill.Length = CStr(0)
                    End If

                    If PortNode.Attributes.GetNamedItem("ToolCode") Is Nothing = False Then
                        TempDrill.ToolCode = PortNode.Attributes.GetNamedItem("ToolCode").InnerText
                    End If
                    If PortNode.Attributes.GetNamedItem("ToolName") Is Nothing = False Then
                        TempDrill.ToolName = PortNode.Attributes.GetNamedItem("ToolName").InnerText
                    End If
                    If PortNode.Attributes.GetNamedItem("ShankDiameter") Is Nothing = False Then
                        If PortNode.Attributes.GetNamedItem("ShankDiameter").InnerText <> "" Then
                            TempDrill.ShankDiameter = ReadDoubleValueFromXML(PortNode.Attributes.GetNamedItem("ShankDiameter").InnerText)
                        Else
                            TempDrill.ShankDiameter = CStr(0)
                        End If
                    End If

                    'Adding to new Collection
                    DictionaryKey = "D:" & TempDrill.Diameter & "|L:" & TempDrill.Length
                    If AngularDrillDiaListCol.Item(DictionaryKey) Is Nothing Then
                        AddDrill(DictionaryKey, TempDrill.Diameter, TempDrill.Length, TempDrill.ToolCode, TempDrill.ToolName, TempDrill.ShankDiameter, True)
                    End If
                Loop
            End If
        End If

        FootPrintNode = DocumentElement.SelectSingleNode("Material_XSection_List")
        ' Clears any error recorded in the VB Err object before the cross-section list is read.
        If Err.Number <> 0 Then
            Err.Clear()
        End If
        If Not FootPrintNode Is Nothing Then
            DrillList = FootPrintNode.SelectNodes("XSection")
            If DrillList.Count <> 0 Then
                PortNode = Nothing
                MatXSectEnumerator = DrillList.GetEnumerator()
                Do While MatXSectEnumerator.MoveNext()
                    PortNode = CType(MatXSectEnumerator.Current(), XmlNode)
                    ' A cross-section needs both Side1 and Side2 attributes. And, not AndAlso,
                    ' evaluates both tests here, which is harmless because each test only checks
                    ' for Nothing.
                    If PortNode.Attributes.GetNamedItem("Side1") Is Nothing = False And PortNode.Attributes.GetNamedItem("Side2") Is Nothing = False Then
                        If PortNode.Attributes.GetNamedItem("Side1").InnerText <> "" Then
                            ThisMaterialXSection.Side1 = ReadDoubleValueFromXML(PortNode.Attributes.GetNamedItem("Side1").InnerText)
                        Else
                            ThisMaterialXSection.Side1 = CStr(0)
                        End If
                        If PortNode.Attributes.GetNamedItem("Side2").InnerText <> "" Then
                            ThisMaterialXSection.Side2 = ReadDoubleValueFromXML(PortNode.Attributes.GetNamedItem("Side2").InnerText)
                        Else
                            ThisMaterialXSection.Side2 = CStr(0)
                        End If
                        ' Empty sides become 0, and only pairs with both sides greater than 0
                        ' reach AddMaterialXSection. Example: Side1 20 with an empty Side2 gives
                        ' 20 and 0, so the pair is skipped; negative values are skipped the same
                        ' way.
                        If CDbl(ThisMaterialXSection.Side1) > 0 And CDbl(ThisMaterialXSection.Side2) > 0 Then
                            AddMaterialXSection(CDbl(ThisMaterialXSection.Side1), CDbl(ThisMaterialXSection.Side2))
                        End If
                    End If
                Loop
            End If

        End If

        ' Each Mounting_Hole fills a fresh Cavity, MHParentCavity, with face, name, envelope,
        ' steps, machining, callouts and threads. The hole-level values go into ThisMountingHole,
        ' which then takes that cavity as CCavity before AddMountingHoles.
        MountingHoleNode = DocumentElement.SelectSingleNode("Mounting_Holes")
        If Not MountingHoleNode Is Nothing Then
            MountingHoleList = MountingHoleNode.SelectNodes("Mounting_Hole")
            If MountingHoleList.Count <> 0 Then
                MHParentCavity = New Cavity
                ThisMH = Nothing
                MountingHolesEnumerator = MountingHoleList.GetEnumerator()
                Do While MountingHolesEnumerator.MoveNext()
                    ThisMH = CType(MountingHolesEnumerator.Current(), XmlNode)
                    MHParentCavity = New Cavity
                    If ThisMH.Attributes.GetNamedItem("Mounting_Face") Is Nothing = False Then
                        MHParentCavity.FaceLocation = ThisMH.Attributes.GetNamedItem("Mounting_Face").InnerText
                    End If
                    If ThisMH.Attributes.GetNamedItem("Drill_Name") Is Nothing = False Then
                        MHParentCavity.CavityName = ThisMH.Attributes.GetNamedItem("Drill_Name").InnerText
                    End If
                    If ThisMH.Attributes.GetNamedItem("Library_Name") Is Nothing = False Then
                        MHParentCavity.LibraryName = ThisMH.Attributes.GetNamedItem("Library_Name").InnerText
                    End If
                    If ThisMH.Attributes.GetNamedItem("Footprint_Callout") Is Nothing = False Then
                        MHParentCavity.FootPrintOEMName = ThisMH.Attributes.GetNamedItem("Footprint_Callout").InnerText
                    End If
                    ' An empty is_Through value means False, and other text goes through CBool.
                    If ThisMH.Attributes.GetNamedItem("is_Through") Is Nothing = False Then
                        If ThisMH.Attributes.GetNamedItem("is_Through").InnerText <> "" Then
                            ThisMountingHole.IsThrough = CBool(ThisMH.Attributes.GetNamedItem("is_Through").InnerText)
                        Else
                            ThisMountingHole.IsThrough = False
                        End If
                    End If

                    If ThisMH.Attributes.GetNamedItem("No_Of_Holes") Is Nothing = False Then
                        ' No_Of_Holes is converted with CShort, so empty or non-numeric text
                        ' throws.
                        ThisMountingHole.NoOfHoles = CShort(ThisMH.Attributes.GetNamedItem("No_Of_Holes").InnerText)
                    End If

                    If ThisMH.Attributes.GetNamedItem("Min_Distance") Is Nothing = False Then
                        ' Min_Distance goes through ReadDoubleValueFromXML and then CDbl.
                        ThisMountingHole.MinDist = CDbl(ReadDoubleValueFromXML(ThisMH.Attributes.GetNamedItem("Min_Distance").InnerText))
                    End If
                    If ThisMH.Attributes.GetNamedItem("Envelope_Dimensions") Is Nothing = False Then
                        MHParentCavity.EnvelopDimensions = ReadCustomDimension(ThisMH.Attributes.GetNamedItem("Envelope_Dimensions").InnerText)
                    End If
                    If ThisMH.Attributes.GetNamedItem("Outer_Envelope_Dimensions") Is Nothing = False Then
                        MHParentCavity.AssemblyEnvelopDimensions = ReadCustomDimension(ThisMH.Attributes.GetNamedItem("Outer_Envelope_Dimensions").InnerText)
                    End If
                    If ThisMH.Attributes.GetNamedItem("Thread_Info") Is Nothing = False Then
                        ' The Thread_Info text is stored in the Unit field.
                        ThisMountingHole.Unit = ThisMH.Attributes.GetNamedItem("Thread_Info").InnerText
                    End If

                    'Step Info
                    CostNode = ThisMH.SelectSingleNode("Step_Information")
                    If Not CostNode Is Nothing Then
                        StepList = CostNode.SelectNodes("Step")
                        If StepList.Count <> 0 Then
                            ' Mounting-hole steps use the same slot scheme as construction ports:
                            ' slots from 0 upward, with the last step moved to slot 12 once there
                            ' are at least two steps.
                            JTemp = 0

                            StepRowEnumerator = StepList.GetEnumerator()

                            Do While StepRowEnumerator.MoveNext()
                                CPNode = CType(StepRowEnumerator.Current(), XmlNode)
                                If CPNode.Attributes.GetNamedItem("Angle") Is Nothing = False Then
                                    MHParentCavity.SetCircleAngle(JTemp, ReadDoubleValueFromXML(CPNode.Attributes.GetNamedItem("Angle").InnerText))
                                End If
                                If CPNode.Attributes.GetNamedItem("Depth") Is Nothing = False Then
                                    MHParentCavity.SetCircleDepth(JTemp, ReadDoubleValueFromXML(CPNode.Attributes.GetNamedItem("Depth").InnerText))
                                End If
                                If CPNode.Attributes.GetNamedItem("Diameter") Is Nothing = False Then
                                    MHParentCavity.SetCircleDia(JTemp, ReadDoubleValueFromXML(CPNode.Attributes.GetNamedItem("Diameter").InnerText))
                                End If

                                If JTemp = StepList.Count - 2 Then
                                    JTemp = 12
                                Else
                                    JTemp = JTemp + 1
                                End If
                            Loop
                        End If

                    End If

                    CostNode = Nothing
                    ' NBOMRowEnumerator and NBOMCallOutNode are reused here for machining rows,
                    ' numbered from 1.
                    CostNode = ThisMH.SelectSingleNode("Machining_Operations")
                    If CostNode Is Nothing = False Then
                        StepList = CostNode.SelectNodes("Row")
                        JTemp = 1
                        NBOMRowEnumerator = StepList.GetEnumerator()


                        Do While NBOMRowEnumerator.MoveNext()
                            NBOMCallOutNode = CType(NBOMRowEnumerator.Current(), XmlNode)
                            If NBOMCallOutNode.Attributes.GetNamedItem("Operation") Is Nothing = False Then
                                MHParentCavity.SetMachineOperation(JTemp, NBOMCallOutNode.Attributes.GetNamedItem("Operation").InnerText)
                            End If
                            If NBOMCallOutNode.Attributes.GetNamedItem("Tool") Is Nothing = False Then
                                MHParentCavity.SetMachineTool(JTemp, NBOMCallOutNode.Attributes.GetNamedItem("Tool").InnerText)
                            End If
                            If NBOMCallOutNode.Attributes.GetNamedItem("Diameter") Is Nothing = False Then
                                MHParentCavity.SetMachineDia(JTemp, ReadDoubleValueFromXML(NBOMCallOutNode.Attributes.GetNamedItem("Diameter").InnerText))
                            End If
                            If NBOMCallOutNode.Attributes.GetNamedItem("Depth") Is Nothing = False Then
                                MHParentCavity.SetMachineDepth(JTemp, ReadDoubleValueFromXML(NBOMCallOutNode.Attributes.GetNamedItem("Depth").InnerText))
                            End If
                            JTemp = JTemp + 1
                        Loop
                    End If

                    CostNode = Nothing
                    CostNode = ThisMH.SelectSingleNode("NBOM_CallOut")
                    ' The callout rows restart their numbering at 1, separate from the machining
                    ' rows just read.
                    If CostNode Is Nothing = False Then
                        StepList = CostNode.SelectNodes("Row")
                        JTemp = 1
                        NBOMRowEnumerator = StepList.GetEnumerator()


                        Do While NBOMRowEnumerator.MoveNext()
                            NBOMCallOutNode = CType(NBOMRowEnumerator.Current(), XmlNode)
                            If NBOMCallOutNode.Attributes.GetNamedItem("Feature_Name") Is Nothing = False Then
                                MHParentCavity.SetCallOutName(JTemp, NBOMCallOutNode.Attributes.GetNamedItem("Feature_Name").InnerText)
                            End If
                            If NBOMCallOutNode.Attributes.GetNamedItem("Code") Is Nothing = False Then
                                MHParentCavity.SetCallOutCode(JTemp, NBOMCallOutNode.Attributes.GetNamedItem("Code").InnerText)
                            End If
                            If NBOMCallOutNode.Attributes.GetNamedItem("Diameter") Is Nothing = False Then
                                MHParentCavity.SetCallOutDia(JTemp, ReadDoubleValueFromXML(NBOMCallOutNode.Attributes.GetNamedItem("Diameter").InnerText))
                            End If
                            If NBOMCallOutNode.Attributes.GetNamedItem("Depth") Is Nothing = False Then
                                MHParentCavity.SetCallOutDepth(JTemp, ReadDoubleValueFromXML(NBOMCallOutNode.Attributes.GetNamedItem("Depth").InnerText))
                            End If
                            JTemp = JTemp + 1
                        Loop
                    End If
                    'thread

                    CostNode = Nothing
                    CostNode = ThisMH.SelectSingleNode("Thread")
                    ' The mounting hole's thread data follows the same trimmed, present-only rule
                    ' as a construction port's.
                    If CostNode Is Nothing = False Then
                        If CostNode.Attributes.GetNamedItem("Thread_Class_1") Is Nothing = False Then
                            MHParentCavity.ThreadClass1 = Trim(CostNode.Attributes.GetNamedItem("Thread_Class_1").InnerText)
                        End If
                        If CostNode.Attributes.GetNamedItem("Thread_Pitch_1") Is Nothing = False Then
                            MHParentCavity.ThreadPitch1 = Trim(CostNode.Attributes.GetNamedItem("Thread_Pitch_1").InnerText)
                        End If
                        If CostNode.Attributes.GetNamedItem("Thread_Size_1") Is Nothing = False Then
                            MHParentCavity.ThreadSize1 = Trim(CostNode.Attributes.GetNamedItem("Thread_Size_1").InnerText)
                        End If
                        'start added on 26 June 07
                        If CostNode.Attributes.GetNamedItem("Thread_Circle_1") Is Nothing = False Then
                            MHParentCavity.ThreadCircle1 = Trim(CostNode.Attributes.GetNamedItem("Thread_Circle_1").InnerText)
                        End If
                        'end added on 26 June 07
                        If CostNode.Attributes.GetNamedItem("Thread_Class_2") Is Nothing = False Then
                            MHParentCavity.ThreadClass2 = Trim(CostNode.Attributes.GetNamedItem("Thread_Class_2").InnerText)
                        End If
                        If CostNode.Attributes.GetNamedItem("Thread_Pitch_2") Is Nothing = False Then
                            MHParentCavity.ThreadPitch2 = Trim(CostNode.Attributes.GetNamedItem("Thread_Pitch_2").InnerText)
                        End If
                        If CostNode.Attributes.GetNamedItem("Thread_Size_2") Is Nothing = False Then
                            MHParentCavity.ThreadSize2 = Trim(CostNode.Attributes.GetNamedItem("Thread_Size_2").InnerText)
                        End If
                        'start added on 26 June 07
                        If CostNode.Attributes.GetNamedItem("Thread_Circle_2") Is Nothing = False Then
                            MHParentCavity.ThreadCircle2 = Trim(CostNode.Attributes.GetNamedItem("Thread_Circle_2").InnerText)
                        End If
                        'end added on 26 June 07
                    End If
                    'end thread

                    ThisMountingHole.CCavity = MHParentCavity
                    ''Added the new line bcoz Mt Holes were not getting added to the object
                    AddMountingHoles(ThisMountingHole)
                    ' StepList and CPNode are cleared after each hole, and the next iteration
                    ' reassigns them before use.
                    StepList = Nothing
                    CPNode = Nothing
                Loop
                '=========================================================================================
                MHParentCavity = Nothing
            End If

        End If
        ' Called with the root element after the mounting holes and before the nets.
        Call AddMiscCavitiesToManofold(DocumentElement)

        'NET information

        FootPrintNode = DocumentElement.SelectSingleNode("Manifold_Nets")
        ' Each Net becomes a Net object with its name and flow data. When it carries a Flow_Tree,
        ' its tree is flattened into GenDispNetTreeNode and stored in TreeNodeColl under the net
        ' name.
        If Not FootPrintNode Is Nothing Then
            TempNets = FootPrintNode.SelectNodes("Net")
            PortNode = Nothing
            ' GenDispNetTreeNode starts with a single slot and is reset again for each net below.
            ReDim Preserve GenDispNetTreeNode(0)
            'Re-Dimentioned the NetTreeNode(0)
            Dim TreeCount As Short = 0
            Dim TreeNodeIndex As Short = 0

            TempNetsEnumerator = TempNets.GetEnumerator()
            Do While TempNetsEnumerator.MoveNext()

                PortNode = CType(TempNetsEnumerator.Current(), XmlNode)
                TempNet1 = New Net
                ' NewFlag starts True for every net and turns False only when the net's name
                ' collides with one already in TreeNodeColl. Nets without a flow tree are never
                ' checked, so they are always added.
                NewFlag = True
                If PortNode.Attributes.GetNamedItem("Net_Name") Is Nothing = False Then
                    TempNet1.NetName = PortNode.Attributes.GetNamedItem("Net_Name").InnerText
                End If
                CostNode = PortNode.SelectSingleNode("Net_Information")
                If CostNode Is Nothing = False Then
                    If CostNode.Attributes.GetNamedItem("Application") Is Nothing = False Then
                        TempNet1.Application = CostNode.Attributes.GetNamedItem("Application").InnerText
                    End If
                    If CostNode.Attributes.GetNamedItem("Comments") Is Nothing = False Then
                        TempNet1.Comments = CostNode.Attributes.GetNamedItem("Comments").InnerText
                    End If
                    If CostNode.Attributes.GetNamedItem("Connection_Priority") Is Nothing = False Then
                        TempNet1.ConnectionPriority = CostNode.Attributes.GetNamedItem("Connection_Priority").InnerText
                    End If
                    ' Flow, Net_Color and Pressure are read only when the attribute exists and its
                    ' trimmed value is not empty. AndAlso keeps .Value from being read on a
                    ' missing attribute.
                    If Not CostNode.Attributes.GetNamedItem("Flow") Is Nothing AndAlso CostNode.Attributes.GetNamedItem("Flow").Value.Trim <> String.Empty Then
                        TempNet1.Flow = CDbl(CostNode.Attributes.GetNamedItem("Flow").InnerText)
                    End If
                    If Not CostNode.Attributes.GetNamedItem("Net_Color") Is Nothing AndAlso CostNode.Attributes.GetNamedItem("Net_Color").Value.Trim <> String.Empty Then
                        TempNet1.Netcolor = CInt(CostNode.Attributes.GetNamedItem("Net_Color").InnerText)
                    End If
                    If Not CostNode.Attributes.GetNamedItem("Pressure") Is Nothing AndAlso CostNode.Attributes.GetNamedItem("Pressure").Value.Trim <> String.Empty Then
                        ' Pressure is stored as text but normalised through CDbl first: 0100.50
                        ' becomes 100.5 under a culture that uses a period as decimal separator.
                        ' Non-numeric text throws.
                        TempNet1.Pressure = CStr(CDbl(CostNode.Attributes.GetNamedItem("Pressure").InnerText))
                    End If

                End If
                ' ReDim without Preserve discards the previous net's tree, leaving one empty root
                ' slot.
                ReDim GenDispNetTreeNode(0)
                TempTreeViewSet = Nothing
                ' The flow tree lives under Net_Information, so a net without that element has no
                ' tree.
                If Not CostNode Is Nothing Then
                    TempTreeViewSet = CostNode.SelectSingleNode("Flow_Tree")
                End If
                XmlTreeNodeSet = Nothing
                If Not TempTreeViewSet Is Nothing Then
                    XmlTreeNodeSet = TempTreeViewSet.SelectSingleNode("Tree_Node")
                End If

                If XmlTreeNodeSet Is Nothing = False Then
                    If XmlTreeNodeSet.Attributes.GetNamedItem("Text") Is Nothing = False Then
                        GenDispNetTreeNode(0).Text = XmlTreeNodeSet.Attributes.GetNamedItem("Text").InnerText
                    End If
                    If XmlTreeNodeSet.Attributes.GetNamedItem("Key") Is Nothing = False Then
                        GenDispNetTreeNode(0).KeyValue = XmlTreeNodeSet.Attributes.GetNamedItem("Key").InnerText
                    End If
                    ' Only direct Child_Node elements of the root are walked here, and deeper
                    ' levels are left to TraverseTree.
                    CPList = XmlTreeNodeSet.SelectNodes("Child_Node")

                    If CPList.Count > 0 Then
                        For I As Short = 0 To (CPList.Count - 1)

                            ' The array grows by one slot per child. TreeCount is taken from
                            ' UBound rather than from TreeNodeIndex, so the new slot follows
                            ' whatever size the array has at that moment.
                            TreeCount = UBound(GenDispNetTreeNode) + 1
                            ReDim Preserve GenDispNetTreeNode(TreeCount)

                            ' TreeNodeIndex is the slot written for this child. A root with three
                            ' leaf children fills slots 0 to 3.
                            TreeNodeIndex = TreeNodeIndex + 1
                            If CPList.Item(I).Attributes.GetNamedItem("Text") Is Nothing = False Then
                                GenDispNetTreeNode(TreeNodeIndex).Text = CPList.Item(I).Attributes.GetNamedItem("Text").InnerText
                            End If
                            If CPList.Item(I).Attributes.GetNamedItem("Key") Is Nothing = False Then
                                GenDispNetTreeNode(TreeNodeIndex).KeyValue = CPList.Item(I).Attributes.GetNamedItem("Key").InnerText
                            End If
                            If CPList.Item(I).Attributes.GetNamedItem("Parent_Key") Is Nothing = False Then
                                GenDispNetTreeNode(TreeNodeIndex).ParentKey = CPList.Item(I).Attributes.GetNamedItem("Parent_Key").InnerText
                            End If
                            ' Only children with child nodes are handed to TraverseTree, together
                            ' with the array and the current index.
                            If CPList.Item(I).HasChildNodes = True Then
                                TraverseTree(CPList.Item(I), GenDispNetTreeNode, TreeNodeIndex)
                            End If

                        Next
                    End If
                    'Added code for error

                    If Me.TreeNodeColl.Count = 0 Then
                        ' TreeNodeColl is keyed by the trimmed net name, so names that differ only
                        ' in surrounding spaces count as duplicates. A duplicate's tree is not
                        ' stored, Duplicate Net name is appended to StrErrorMessage, and the net
                        ' is not passed to AddNet.
                        TreeNodeColl.Add(GenDispNetTreeNode, Trim(TempNet1.NetName))
                    Else
                        If Not (TreeNodeColl.Contains(Trim(TempNet1.NetName))) Then
                            TreeNodeColl.Add(GenDispNetTreeNode, Trim(TempNet1.NetName))
                        Else
                            If StrErrorMessage <> "" Then
                                StrErrorMessage = StrErrorMessage & vbCrLf
                                StrErrorMessage = StrErrorMessage & "Duplicate Net name"
                            Else
                                StrErrorMessage = "Duplicate Net name"
                            End If
                            NewFlag = False
                        End If
                    End If

                    ' The counters are reset so that the next net's first child again goes to slot
                    ' 1.
                    TreeCount = 0
                    TreeNodeIndex = 0
                End If
                If NewFlag = True Then
                    AddNet(TempNet1)
                End If
            Loop
            TempTreeViewSet = Nothing

            XmlTreeNodeSet = Nothing
            CPList = Nothing
            CostNode = Nothing
            TempNet1 = Nothing
        End If

        ' NodeCount stays 0 when there is no Manifold_Stampings element, so the loop below runs
        ' from 0 to -1 and never touches EmbossedSet, which is only assigned inside that element's
        ' branch.
        NodeCount = 0

        FootPrintNode = DocumentElement.SelectSingleNode("Manifold_Stampings")
        If Not FootPrintNode Is Nothing Then
            EmbossedSet = FootPrintNode.SelectNodes("Embossed_Text")
            NodeCount = CShort(EmbossedSet.Count)
            ' AutoRelocateStampings becomes True whenever the element or the attribute is missing,
            ' the value is empty, or CBool rejects the text. Only a readable false value turns it
            ' off.
            If Not FootPrintNode.Attributes.GetNamedItem("AutoRelocateStampings") Is Nothing Then
                If FootPrintNode.Attributes.GetNamedItem("AutoRelocateStampings").InnerText <> "" Then
                    Try
                        mvarAutoRelocateStampings = CBool(FootPrintNode.Attributes.GetNamedItem("AutoRelocateStampings").InnerText)
                    Catch TempException

                        mvarAutoRelocateStampings = True
                    End Try

                Else
                    mvarAutoRelocateStampings = True

                End If

            Else
                mvarAutoRelocateStampings = True
            End If

        Else
            mvarAutoRelocateStampings = True

        End If

        For I As Short = 0 To NodeCount - 1
            StampingSet = EmbossedSet.Item(I)
            ' Each Embossed_Text gets a fresh EmbossText, and attributes absent from the XML keep
            ' its defaults.
            ThisEmbossedText = New EmbossText
            If StampingSet.Attributes.GetNamedItem("Text") Is Nothing = False Then
                ThisEmbossedText.Text = StampingSet.Attributes.GetNamedItem("Text").InnerText

            End If
            If StampingSet.Attributes.GetNamedItem("Rotation") Is Nothing = False Then
                ' Rotation and Text_Height go through ReadDoubleValueFromXML and are left
                ' unchanged when the attribute is missing.
                ThisEmbossedText.Rotation = ReadDoubleValueFromXML(StampingSet.Attributes.GetNamedItem("Rotation").InnerText)

            End If
            If StampingSet.Attributes.GetNamedItem("Attached_Cavity_ID") Is Nothing = False Then
                ThisEmbossedText.AttachedCavityID = StampingSet.Attributes.GetNamedItem("Attached_Cavity_ID").InnerText

            End If

            If StampingSet.Attributes.GetNamedItem("Font") Is Nothing = False Then
                ThisEmbossedText.Font = StampingSet.Attributes.GetNamedItem("Font").InnerText

            End If
            If StampingSet.Attributes.GetNamedItem("Text_Height") Is Nothing = False Then
                ThisEmbossedText.TextHeight = ReadDoubleValueFromXML(StampingSet.Attributes.GetNamedItem("Text_Height").InnerText)

            End If

            ' Origin components are optional and are read only when the Origin child exists.
            DescriptionNode = StampingSet.SelectSingleNode("Origin")
            If Not DescriptionNode Is Nothing Then
                If DescriptionNode.Attributes.GetNamedItem("X") Is Nothing = False Then
                    ThisEmbossedText.OriginX = ReadDoubleValueFromXML(DescriptionNode.Attributes.GetNamedItem("X").InnerText)

                End If
                If DescriptionNode.Attributes.GetNamedItem("Y") Is Nothing = False Then
                    ThisEmbossedText.OriginY = ReadDoubleValueFromXML(DescriptionNode.Attributes.GetNamedItem("Y").InnerText)

                End If
                If DescriptionNode.Attributes.GetNamedItem("Z") Is Nothing = False Then
                    ThisEmbossedText.OriginZ = ReadDoubleValueFromXML(DescriptionNode.Attributes.GetNamedItem("Z").InnerText)

                End If
            End If
            ' The text is added only when a Normal_Vector child exists; an Embossed_Text without
            ' one is read but not stored.
            DescriptionNode = StampingSet.SelectSingleNode("Normal_Vector")
            If Not DescriptionNode Is Nothing Then
                Dim NormVect As EmbossText.TextVector
                If DescriptionNode.Attributes.GetNamedItem("X") Is Nothing = False Then
                    ' An empty vector component becomes 0 rather than going through
                    ' ReadDoubleValueFromXML.
                    If DescriptionNode.Attributes.GetNamedItem("X").InnerText = "" Then
                        NormVect.X = 0
                    Else
                        NormVect.X = CDbl(ReadDoubleValueFromXML(DescriptionNode.Attributes.GetNamedItem("X").InnerText))
                    End If

                End If
                If DescriptionNode.Attributes.GetNamedItem("Y") Is Nothing = False Then
                    If DescriptionNode.Attributes.GetNamedItem("Y").InnerText = "" Then
                        NormVect.Y = 0
                    Else
                        NormVect.Y = CDbl(ReadDoubleValueFromXML(DescriptionNode.Attributes.GetNamedItem("Y").InnerText))
                    End If

                End If

                If DescriptionNode.Attributes.GetNamedItem("Z") Is Nothing = False Then
                    If DescriptionNode.Attributes.GetNamedItem("Z").InnerText = "" Then
                        NormVect.Z = 0
                    Else
                        NormVect.Z = CDbl(ReadDoubleValueFromXML(DescriptionNode.Attributes.GetNamedItem("Z").InnerText))
                    End If

                End If

                ThisEmbossedText.NormalVector = NormVect
                AddEmbossText(ThisEmbossedText)

            End If

        Next
        ThisEmbossedText = Nothing

        TempCavity = Nothing
        ' Each CrossPilotConnection becomes a CrossPilotConnection object appended to
        ' collCrossPilotConnections.
        FootPrintNode = DocumentElement.SelectSingleNode("CrossPilotConnections")
        If Err.Number <> 0 Then
            Err.Clear()
        End If
        If Not FootPrintNode Is Nothing Then
            CrossPilotConnectionList = FootPrintNode.SelectNodes("CrossPilotConnection")
            If CrossPilotConnectionList.Count <> 0 Then
                PortNode = Nothing
                CavitySetEnumerator = CrossPilotConnectionList.GetEnumerator()
                Do While CavitySetEnumerator.MoveNext()
                    PortNode = CType(CavitySetEnumerator.Current(), XmlNode)
                    NewCrossPilotConnection = New CrossPilotConnection
                    If PortNode.Attributes.GetNamedItem("Cavity1ID") Is Nothing = False Then
                        NewCrossPilotConnection.Cavity1ID = PortNode.Attributes.GetNamedItem("Cavity1ID").InnerText
                    End If
                    If PortNode.Attributes.GetNamedItem("Cavity2ID") Is Nothing = False Then
                        NewCrossPilotConnection.Cavity2ID = PortNode.Attributes.GetNamedItem("Cavity2ID").InnerText
                    End If
                    If PortNode.Attributes.GetNamedItem("CenterToCenterDistance") Is Nothing = False Then
                        ' Distances and port numbers go through EvaluateToDouble. The ports are
                        ' then converted with CInt, which rounds halves to even, so 2.5 becomes 2
                        ' and 3.5 becomes 4.
                        NewCrossPilotConnection.CenterToCenterDistance = EvaluateToDouble(PortNode.Attributes.GetNamedItem("CenterToCenterDistance").InnerText)
                    End If
                    If PortNode.Attributes.GetNamedItem("AlignCavities") Is Nothing = False Then
                        ' AlignCavities uses CBool directly, so empty or non-boolean text throws.
                        NewCrossPilotConnection.AlignCavities = CBool(PortNode.Attributes.GetNamedItem("AlignCavities").InnerText)
                    End If
                    If PortNode.Attributes.GetNamedItem("PilotPort") Is Nothing = False Then
                        NewCrossPilotConnection.PilotPort = CInt(EvaluateToDouble(PortNode.Attributes.GetNamedItem("PilotPort").InnerText))
                    End If
                    If PortNode.Attributes.GetNamedItem("ConnectingPort") Is Nothing = False Then
                        NewCrossPilotConnection.ConnectingPort = CInt(EvaluateToDouble(PortNode.Attributes.GetNamedItem("ConnectingPort").InnerText))
                    End If
                    If PortNode.Attributes.GetNamedItem("AngleHoleDia") Is Nothing = False Then
                        ' AngleHoleDia is evaluated, turned back into text by CStr, and evaluated
                        ' again, so the stored value is the second evaluation of the first
                        ' result's string form.
                        NewCrossPilotConnection.AngleHoleDia = EvaluateToDouble(CStr(EvaluateToDouble(PortNode.Attributes.GetNamedItem("AngleHoleDia").InnerText)))
                    End If

                    ' The collection is created on first use, so a document without cross-pilot
                    ' connections leaves collCrossPilotConnections as it was.
                    If Me.collCrossPilotConnections Is Nothing Then
                        Me.collCrossPilotConnections = New Collection
                    End If
                    ' Connections are appended in document order with no key, so duplicates are
                    ' kept.
                    collCrossPilotConnections.Add(NewCrossPilotConnection)
                    NewCrossPilotConnection = Nothing
                Loop
            End If
        End If
        ' Reaching this point means every section was read without an exception, so the result is
        ' True even if messages such as Duplicate Net name were added to StrErrorMessage along the
        ' way.
        _blnReturnValue = True

        ' xmlDoc is a ByVal parameter, so setting it to Nothing drops only this method's copy of
        ' the reference and leaves the caller's document untouched.
        xmlDoc = Nothing
        UP = Nothing
        UPPool = Nothing
        CostNode = Nothing
        CostList = Nothing
        StepList = Nothing
        EmbossedSet = Nothing
        DescriptionNode = Nothing
        DocumentElement = Nothing
        MountingHoleNode = Nothing
        Return _blnReturnValue
    End Function
#End Region

End Class
