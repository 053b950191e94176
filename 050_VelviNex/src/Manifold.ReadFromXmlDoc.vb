' Loads a manifold model from a saved XML document through one private function that checks the
' root element and then reads each known section beneath it. Each section is turned into cavities,
' drills, cross-sections, mounting holes, nets with flattened flow trees, embossed stamps,
' cross-pilot connections or cutouts, and each is handed to the class's Add and Insert routines or
' stored in its collections. A small set of local variables is reused as node cursors from one
' section to the next, so each section sets its own cursor before it reads through it. Number text
' is converted by ReadDoubleValueFromXML, EvaluateToDouble, CDbl or implicit conversion under
' Option Strict Off. Problems that do not stop the load are appended to StrErrorMessage.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices.Marshal
Imports System.IO
Imports System.Xml


Partial Public Class Manifold

#Region "Save Read From File"


    ''' <summary>
    ''' Fills the manifold model from a saved XML document. It returns False only when the root
    ''' element is not MANIFOLD. Any other problem, such as a duplicate net name, is added to
    ''' StrErrorMessage while the function still returns True. Sections are read in a fixed order:
    ''' properties, footprints, construction ports, drill lists, cross-sections, mounting holes,
    ''' library cavities, nets, stampings, cross-pilot connections, then cutouts and chamfers. A
    ''' missing section element is simply skipped.
    ''' </summary>
    Private Function ReadFromXmlDoc(ByVal xmlDoc As XmlDocument) As Boolean

        ' ValveElem holds the root element for the whole function, and every section below is
        ' looked up directly beneath it with SelectSingleNode, so a section nested any deeper is
        ' not found.
        Dim ValveElem As XmlElement
        ' SubNode is reused for the single child elements of a construction port or mounting hole,
        ' such as Component_Properties, Step_Information, Port_Information, Machining_Operations,
        ' NBOM_CallOut and Thread.
        Dim SubNode As XmlNode
        ' FlowTreeElem is cleared before each net's lookup, so a net without Flow_Tree cannot pick
        ' up the tree element of the previous net.
        Dim FlowTreeElem As XmlElement
        ' FootPrintNode is the section node or the loop item in the footprint, construction port,
        ' drill, mounting hole and net sections, so its value at any point depends on which
        ' section last assigned it.
        Dim FootPrintNode As XmlNode
        Dim FootPrintNodes As XmlNodeList
        ' CavityNodes and CavityNode are used only in the footprint section and hold the Cavity
        ' children of the footprint being read.
        Dim CavityNode As XmlNode
        Dim CavityNodes As XmlNodeList
        ' PortNode is reused as the section node for ports, drill lists, cross-sections,
        ' cross-pilot connections and cutouts, and also as the Net_Information node inside each
        ' net.
        Dim PortNode As XmlNode
        Dim PortNodes As XmlNodeList
        ' cvty is the cavity being built by whichever section is running, while foot belongs to
        ' the footprint section alone and stands for the footprint as a whole.
        Dim cvty As Cavity
        Dim foot As Cavity
        ' CurrentNet is a new Net for every Net element and is passed to AddNet only while Success
        ' is still True.
        Dim CurrentNet As Net
        ' StepCounter indexes footprints and CavityCounter their Cavity children, and as Int16
        ' values they can index up to 32767 items.
        Dim StepCounter As Int16
        Dim CavityCounter As Int16
        ' LoopCounter is shared by the Child_Node loop of each net and by the stamping loop, which
        ' run one after the other and are not nested.
        Dim LoopCounter As Int16
        ' DrillKey is rebuilt for every drill in both drill lists and is both the duplicate test
        ' and the key handed to AddDrill.
        Dim DrillKey As String
        Dim sDrill As DrillInfo
        ' Side1 and Side2 are both written for each XSection entry that has the two attributes,
        ' before they are tested, so nothing from an earlier entry takes part in the test.
        Dim objXSectionInfo As MaterialXSection
        Dim xsectnode As XmlNode
        Dim nodCurrent As XmlNode
        Dim nodLstCurrent As XmlNodeList
        ' ArrayCounter is the slot index passed to the Set methods of a Cavity, starting at 0 for
        ' steps and at 1 for port, machining and callout rows.
        Dim ArrayCounter As Int16
        ' Success decides for each net whether AddNet runs, and it turns False only when the net's
        ' trimmed name is already a key in TreeNodeColl.
        Dim Success As Boolean
        Dim xmlNodeTemp As XmlNode
        ' NodeArray holds one net's flow tree flattened, with the Tree_Node root in slot 0 and the
        ' Child_Node entries after it.
        Dim NodeArray() As Net.NetTreeNode
        ' arraySize is the upper bound used by each ReDim Preserve, and indexCounter is the slot
        ' of the child being written; both go back to 0 after every net that has a Tree_Node.
        Dim arraySize As Short
        Dim indexCounter As Short
        Dim EmbossNode As XmlNode
        Dim cltn_EmbossNodes As XmlNodeList
        ' StampingNumber is the number of Embossed_Text elements and bounds the stamping loop,
        ' staying 0 when the section is absent.
        Dim StampingNumber As Int16
        Dim emb As EmbossText
        ' vtr collects the three components of a stamp's Normal_Vector before they are stored on
        ' the stamp.
        Dim vtr As EmbossText.TextVector
        ' cpSwitchConns is created new for each CrossPilotConnection element and released once it
        ' is in the collection.
        Dim cpSwitchConns As CrossPilotConnection
        ' objcv pairs one rectangular cutout or chamfer with its FeatureType before it is passed
        ' to AddCutout.
        Dim objcv As MDToolsCutoutFeature
        Dim objRectCutout As RectangularCutOut
        Dim objChamfer As Chamfer
        Dim CutOutNode As XmlNode
        Dim ChamferNode As XmlNode
        ' vp collects the component properties of a construction port attribute by attribute
        ' before it is stored on the cavity.
        Dim vp As Cavity.ValveProperty
        Dim objStackValve As StackValve
        ' mnthgHole is declared once and filled again on every Mounting_Hole pass, so a field
        ' whose attribute a later hole lacks keeps the value that an earlier hole gave it.
        Dim mnthgHole As MountingHole


#Region " Validation of File "


        ' xmlDoc must already hold a root element, because on a document with no root
        ' DocumentElement is Nothing and reading its Name below throws.
        ValveElem = xmlDoc.DocumentElement

        ' The comparison is case-sensitive, so the root element must be named exactly MANIFOLD.
        If (Not ValveElem.Name = "MANIFOLD") Then
            ' Messages are appended on a new line so that earlier errors in StrErrorMessage are
            ' kept.
            If StrErrorMessage <> "" Then
                StrErrorMessage = StrErrorMessage & vbNewLine & "This is not a correct XML file. Please Check the Input file."
            Else
                StrErrorMessage = "This is not a correct XML file. Please Check the Input file."
            End If
            ' No section has been read at this point, so a wrong root returns with nothing added
            ' to the model.
            Return False
        End If




#End Region

#Region "Manifold Properties"
        ' ReadManifoldProperties receives the root element itself and runs before any section, so
        ' the manifold-level data is in place before the footprints are read.
        ReadManifoldProperties(ValveElem)

#End Region

#Region "Manifold_Footprints"
        ' Each Footprint becomes a Cavity called foot. Its Cavity children are either merged into
        ' foot or created as cavities that carry the footprint's identity.
        FootPrintNode = ValveElem.SelectSingleNode("Manifold_Footprints")
        'This Manifold_Footprint in DLL holds the Cavities reside on the face. Similar to the Manifold Footprints in DLL.
        If FootPrintNode IsNot Nothing Then

            ' An empty Manifold_Footprints element gives an empty node list, and then the loop
            ' body does not run at all.
            FootPrintNodes = FootPrintNode.SelectNodes("Footprint")
            ' Footprints are visited by index in document order, and each one is finished, Cavity
            ' children included, before the next footprint starts.
            For StepCounter = 0 To FootPrintNodes.Count - 1

                ' A new Cavity for each footprint, so nothing read for one footprint carries over
                ' to the next.
                foot = New Cavity
                ' FootPrintNodes was captured before the loop. Overwriting FootPrintNode with each
                ' item does not disturb the iteration, though after the loop FootPrintNode no
                ' longer points at Manifold_Footprints.
                FootPrintNode = FootPrintNodes.Item(StepCounter)
                ' Name, component ID, callout, face, library, comments and label fall back to an
                ' empty string when their attribute is missing, unlike the constraint and
                ' placement attributes, which leave the Cavity default.
                If (FootPrintNode.Attributes.GetNamedItem("Footprint_Name") IsNot Nothing) Then
                    foot.CavityName = FootPrintNode.Attributes.GetNamedItem("Footprint_Name").InnerText
                Else
                    foot.CavityName = ""
                End If
                If (FootPrintNode.Attributes.GetNamedItem("Component_ID") IsNot Nothing) Then
                    foot.ComponentID = FootPrintNode.Attributes.GetNamedItem("Component_ID").InnerText
                Else
                    foot.ComponentID = ""
                End If
                ' Under Option Strict Off the text is converted to Boolean. "True" and "False" in
                ' any case are accepted, and numeric text counts as True unless it is zero. Any
                ' other text throws InvalidCastException. An empty value gives False, and a
                ' missing attribute leaves the Cavity's own default.
                If (FootPrintNode.Attributes.GetNamedItem("Is_MultiCavity") IsNot Nothing) Then
                    If Not FootPrintNode.Attributes.GetNamedItem("Is_MultiCavity").InnerText = "" Then
                        foot.IsFootPrint = FootPrintNode.Attributes.GetNamedItem("Is_MultiCavity").InnerText
                    Else
                        foot.IsFootPrint = False
                    End If
                End If
                If (FootPrintNode.Attributes.GetNamedItem("Footprint_Callout") IsNot Nothing) Then
                    foot.FootPrintOEMName = FootPrintNode.Attributes.GetNamedItem("Footprint_Callout").InnerText
                Else
                    foot.FootPrintOEMName = ""
                End If
                ' FaceLocation is copied onto every non-main cavity of this footprint below, so
                ' the face read here is the one all its cavities report.
                If (FootPrintNode.Attributes.GetNamedItem("Manifold_Face") IsNot Nothing) Then
                    foot.FaceLocation = FootPrintNode.Attributes.GetNamedItem("Manifold_Face").InnerText
                Else
                    foot.FaceLocation = ""
                End If
                ' Parent_GUID is the value that each Cavity_GUID below is compared with to find
                ' the footprint's main cavity.
                If (FootPrintNode.Attributes.GetNamedItem("Parent_GUID") IsNot Nothing) Then
                    foot.FootPrintID = FootPrintNode.Attributes.GetNamedItem("Parent_GUID").InnerText
                    ' CavityID mirrors FootPrintID so that the main cavity can be recognised when
                    ' the Cavity children are matched below. When Parent_GUID is missing, both are
                    ' empty.
                    foot.CavityID = foot.FootPrintID
                Else
                    foot.FootPrintID = ""
                    foot.CavityID = ""
                End If

                ' The rotation angle is set only when the attribute is present, and its text goes
                ' through ReadDoubleValueFromXML.
                If (FootPrintNode.Attributes.GetNamedItem("FootPrint_Rotation_Angle") IsNot Nothing) Then
                    foot.FPEnvelopeAngle = ReadDoubleValueFromXML(FootPrintNode.Attributes.GetNamedItem("FootPrint_Rotation_Angle").InnerText)
                End If


                ' Only this outer envelope text is trimmed before ReadCustomDimension, while
                ' Envelope_Dimensions below is passed as written.
                If (FootPrintNode.Attributes.GetNamedItem("Outer_Envelope_Dimensions") IsNot Nothing) Then
                    foot.AssemblyEnvelopDimensions = ReadCustomDimension(Trim(FootPrintNode.Attributes.GetNamedItem("Outer_Envelope_Dimensions").InnerText))
                Else
                    foot.AssemblyEnvelopDimensions = ""
                End If


                ' The inner envelope read here is the one later copied onto BH1 cavities of a
                ' multi-cavity footprint.
                If (FootPrintNode.Attributes.GetNamedItem("Envelope_Dimensions") IsNot Nothing) Then
                    foot.EnvelopDimensions = ReadCustomDimension(FootPrintNode.Attributes.GetNamedItem("Envelope_Dimensions").InnerText)
                Else
                    foot.EnvelopDimensions = ""

                End If

                ' The four constraint attributes are set only when present, so a missing one
                ' leaves the Cavity's own value instead of an empty string.
                If (FootPrintNode.Attributes.GetNamedItem("Constraint_W_Cavity_ID1") IsNot Nothing) Then
                    foot.ConstrainedWithCavity1 = FootPrintNode.Attributes.GetNamedItem("Constraint_W_Cavity_ID1").InnerText
                End If

                If (FootPrintNode.Attributes.GetNamedItem("Constraint_W_Cavity_ID2") IsNot Nothing) Then
                    foot.ConstrainedWithCavity2 = FootPrintNode.Attributes.GetNamedItem("Constraint_W_Cavity_ID2").InnerText
                End If

                If (FootPrintNode.Attributes.GetNamedItem("Constraint_W_Edge1") IsNot Nothing) Then
                    foot.ConstrainedWithEdge1 = FootPrintNode.Attributes.GetNamedItem("Constraint_W_Edge1").InnerText
                End If

                If (FootPrintNode.Attributes.GetNamedItem("Constraint_W_Edge2") IsNot Nothing) Then
                    foot.ConstrainedWithEdge2 = FootPrintNode.Attributes.GetNamedItem("Constraint_W_Edge2").InnerText
                End If


                If (FootPrintNode.Attributes.GetNamedItem("Library_Name") IsNot Nothing) Then
                    foot.LibraryName = FootPrintNode.Attributes.GetNamedItem("Library_Name").InnerText
                Else
                    foot.LibraryName = ""
                End If

                ' Placement_Option is copied into FacePreference only when present; otherwise the
                ' Cavity default stays.
                If (FootPrintNode.Attributes.GetNamedItem("Placement_Option") IsNot Nothing) Then
                    foot.FacePreference = FootPrintNode.Attributes.GetNamedItem("Placement_Option").InnerText
                End If

                ' The footprint-level Comments attribute is stored as MainCavityComments on foot.
                If (FootPrintNode.Attributes.GetNamedItem("Comments") IsNot Nothing) Then
                    foot.MainCavityComments = FootPrintNode.Attributes.GetNamedItem("Comments").InnerText
                Else
                    foot.MainCavityComments = ""
                End If

                If (FootPrintNode.Attributes.GetNamedItem("Label") IsNot Nothing) Then
                    foot.Label = FootPrintNode.Attributes.GetNamedItem("Label").InnerText
                Else
                    foot.Label = ""
                End If


                ' Is_Sinkable follows the Is_MultiCavity rule: an empty value gives False, and a
                ' missing attribute leaves the default.
                If (FootPrintNode.Attributes.GetNamedItem("Is_Sinkable") IsNot Nothing) Then
                    If Not FootPrintNode.Attributes.GetNamedItem("Is_Sinkable").InnerText = "" Then
                        foot.IsSinkable = FootPrintNode.Attributes.GetNamedItem("Is_Sinkable").InnerText
                    Else
                        foot.IsSinkable = False
                    End If
                End If

                ' Both X-Port flags follow the same rule as Is_Sinkable, with empty text giving
                ' False and a missing attribute leaving the default.
                If FootPrintNode.Attributes.GetNamedItem("Is_X-Port_Footprint_Footprint") IsNot Nothing Then
                    If Not FootPrintNode.Attributes.GetNamedItem("Is_X-Port_Footprint_Footprint").InnerText = "" Then
                        foot.IsXPortFootPrintFootPrint = FootPrintNode.Attributes.GetNamedItem("Is_X-Port_Footprint_Footprint").InnerText
                    Else
                        foot.IsXPortFootPrintFootPrint = False
                    End If
                End If

                If FootPrintNode.Attributes.GetNamedItem("Is_X-Port_Footprint_Cavity") IsNot Nothing Then
                    If Not FootPrintNode.Attributes.GetNamedItem("Is_X-Port_Footprint_Cavity").InnerText = "" Then
                        foot.IsXPortFootPrintCavity = FootPrintNode.Attributes.GetNamedItem("Is_X-Port_Footprint_Cavity").InnerText
                    Else
                        foot.IsXPortFootPrintCavity = False
                    End If
                End If


                ' Unlike Is_MultiCavity and Is_Sinkable, this flag is forced to False when the
                ' attribute is missing as well as when it is empty.
                If FootPrintNode.Attributes.GetNamedItem("Use_Max_Port_Diameter") IsNot Nothing Then
                    If Not FootPrintNode.Attributes.GetNamedItem("Use_Max_Port_Diameter").InnerText = "" Then
                        foot.UseMaxPortDiameter = FootPrintNode.Attributes.GetNamedItem("Use_Max_Port_Diameter").InnerText
                    Else
                        foot.UseMaxPortDiameter = False
                    End If
                Else
                    foot.UseMaxPortDiameter = False
                End If


                '*************************
                'Footprint software was designed to see if that footprint is a BH.
                'Hence the naming as FootPrint.IsOritice. 
                'But actually that should be a cavity property. Having as a Cavity property like this it is being used for all cross pilot cavities
                If (FootPrintNode.Attributes.GetNamedItem("IsOrifice") IsNot Nothing) Then
                    ' Forced to False when missing or empty. Otherwise the text is converted to
                    ' Boolean the same way as the other flags.
                    If Not (FootPrintNode.Attributes.GetNamedItem("IsOrifice").InnerText) = "" Then
                        foot.IsOrifice = FootPrintNode.Attributes.GetNamedItem("IsOrifice").InnerText
                    Else
                        foot.IsOrifice = False
                    End If
                Else
                    foot.IsOrifice = False
                End If


                '*************************
                'This part reads the Cavities assigned to footprint cavity from the footprint xml
                CavityNodes = FootPrintNode.SelectNodes("Cavity")
                ' Cavity children are read in document order, and a footprint without any leaves
                ' foot filled only from its own attributes and the sections read after this loop.
                For CavityCounter = 0 To CavityNodes.Count - 1
                    ' cvty is created before the GUID check, so for a skipped element or for the
                    ' main cavity this new Cavity is simply discarded.
                    cvty = New Cavity
                    CavityNode = CavityNodes.Item(CavityCounter)
                    ' A Cavity element without Cavity_GUID is skipped entirely and never reaches
                    ' InsertCavity.
                    If (CavityNode.Attributes.GetNamedItem("Cavity_GUID") IsNot Nothing) Then
                        ' Cavity_GUID is trimmed here, but Parent_GUID was stored as written, so
                        ' the main-cavity match below needs a Parent_GUID without surrounding
                        ' spaces.
                        cvty.CavityID = Trim(CavityNode.Attributes.GetNamedItem("Cavity_GUID").InnerText)

                        ' A Cavity whose GUID equals the footprint's Parent_GUID is the
                        ' footprint's own main cavity, so its data is read straight into foot.
                        ' Every other Cavity becomes a separate cavity of this footprint.
                        If foot.FootPrintID = cvty.CavityID Then
                            ' Here foot itself goes to InsertCavity rather than cvty, so the main
                            ' cavity's node is read into the footprint object.
                            InsertCavity(foot, CavityNode)
                        Else
                            ' The footprint's identity fields are copied onto the cavity before
                            ' InsertCavity runs, so they are already in place while it reads the
                            ' node.
                            cvty.FootPrintID = foot.CavityID
                            ' ComponentID, IsFootPrint, FaceLocation and CavityName come from the
                            ' footprint, and InsertCavity runs only after they are set.
                            cvty.ComponentID = foot.ComponentID
                            cvty.IsFootPrint = foot.IsFootPrint
                            cvty.FaceLocation = foot.FaceLocation
                            cvty.CavityName = foot.CavityName
                            InsertCavity(cvty, CavityNode)
                            ' PortApplicationName is tested only after InsertCavity has read the
                            ' node. UCase makes the BH1 match case-insensitive. Only cavities of a
                            ' footprint flagged multi-cavity take the footprint's envelope.
                            If cvty.IsFootPrint And UCase(cvty.PortApplicationName) = "BH1" Then
                                ' For example, a BH1 cavity under a footprint whose Is_MultiCavity
                                ' is True takes foot's inner envelope, while the same cavity under
                                ' a footprint flagged False keeps whatever InsertCavity gave it.
                                cvty.EnvelopDimensions = foot.EnvelopDimensions
                            End If
                        End If

                    End If
                Next


                '--------------------------------
                Dim ResultCavNode As XmlNode = Nothing
                ' These are read after the Cavity loop. So they are set on foot after InsertCavity
                ' has run for its main cavity.
                ResultCavNode = FootPrintNode.SelectSingleNode("Component_Properties")

                ' Component_Properties is read by GetValvePropertyFromXMLElement with False and a
                ' new Accessory as its extra arguments, whereas the construction-port section
                ' reads the same element attribute by attribute.
                If ResultCavNode IsNot Nothing Then
                    foot.ComponentProperties = GetValvePropertyFromXMLElement(ResultCavNode, False, New Cavity.Accessory)
                    ResultCavNode = Nothing
                End If

                '--------------------------------
                ResultCavNode = Nothing
                ResultCavNode = FootPrintNode.SelectSingleNode("StackValves")

                If ResultCavNode IsNot Nothing Then
                    ' StackValves is read by GetStackValveFromXMLElement and stored on foot only
                    ' when the element exists.
                    objStackValve = GetStackValveFromXMLElement(ResultCavNode)
                    foot.StackValves = objStackValve
                    ResultCavNode = Nothing
                End If


            Next

            ' Only the local references are dropped here, after the last footprint.
            cvty = Nothing
            foot = Nothing
        End If

#End Region

#Region "Available Construction Ports"
        ' Each Construction_Port becomes its own Cavity, filled with its steps, ports, machining
        ' rows, callouts and threads, and then passed to AddConstructionPort.
        PortNode = ValveElem.SelectSingleNode("Available_Construction_Ports")
        If PortNode IsNot Nothing Then

            PortNodes = PortNode.SelectNodes("Construction_Port")
            ' FootPrintNode is cleared before For Each takes it over as the loop variable for the
            ' ports.
            FootPrintNode = Nothing
            ' Each Construction_Port is read completely and handed to AddConstructionPort before
            ' the next one is read.
            For Each FootPrintNode In PortNodes
                ' A new Cavity is made for each port, so no value carries over from the previous
                ' port.
                cvty = New Cavity
                If (FootPrintNode.Attributes.GetNamedItem("Cavity_Name") IsNot Nothing) Then
                    cvty.CavityName = FootPrintNode.Attributes.GetNamedItem("Cavity_Name").InnerText
                Else
                    cvty.CavityName = ""
                End If

                If (FootPrintNode.Attributes.GetNamedItem("Library_Name") IsNot Nothing) Then
                    cvty.LibraryName = FootPrintNode.Attributes.GetNamedItem("Library_Name").InnerText
                Else
                    cvty.LibraryName = ""
                End If

                If (FootPrintNode.Attributes.GetNamedItem("Footprint_Callout") IsNot Nothing) Then
                    cvty.FootPrintOEMName = FootPrintNode.Attributes.GetNamedItem("Footprint_Callout").InnerText
                Else
                    cvty.FootPrintOEMName = ""
                End If


                ' Plug head height, insertion depth and maximum drill diameter go through
                ' ReadDoubleValueFromXML and are set only when their attributes are present.
                If (FootPrintNode.Attributes.GetNamedItem("Plug_Head_Height") IsNot Nothing) Then
                    cvty.PlugHeadHeight = ReadDoubleValueFromXML(FootPrintNode.Attributes.GetNamedItem("Plug_Head_Height").InnerText)

                End If

                If (FootPrintNode.Attributes.GetNamedItem("Plug_Insertion_Depth") IsNot Nothing) Then
                    cvty.InsertionDepth = ReadDoubleValueFromXML(FootPrintNode.Attributes.GetNamedItem("Plug_Insertion_Depth").InnerText)
                End If
                If (FootPrintNode.Attributes.GetNamedItem("Maximum_Pressure") IsNot Nothing) Then
                    ' Maximum_Pressure is assigned from the raw text without going through
                    ' ReadDoubleValueFromXML.
                    cvty.MaxPressure = FootPrintNode.Attributes.GetNamedItem("Maximum_Pressure").InnerText
                End If

                ' Cavity type and both envelopes fall back to an empty string when missing, just
                ' like name, library and callout.
                If (FootPrintNode.Attributes.GetNamedItem("Cavity_Type") IsNot Nothing) Then
                    cvty.CavityType = FootPrintNode.Attributes.GetNamedItem("Cavity_Type").InnerText
                Else
                    cvty.CavityType = ""
                End If

                If (FootPrintNode.Attributes.GetNamedItem("Envelope_Dimensions") IsNot Nothing) Then
                    cvty.EnvelopDimensions = ReadCustomDimension(FootPrintNode.Attributes.GetNamedItem("Envelope_Dimensions").InnerText)
                Else
                    cvty.EnvelopDimensions = ""

                End If

                If (FootPrintNode.Attributes.GetNamedItem("Outer_Envelope_Dimensions") IsNot Nothing) Then
                    cvty.AssemblyEnvelopDimensions = ReadCustomDimension(FootPrintNode.Attributes.GetNamedItem("Outer_Envelope_Dimensions").InnerText)
                Else
                    cvty.AssemblyEnvelopDimensions = ""

                End If

                If (FootPrintNode.Attributes.GetNamedItem("Max_Drill_Dia") IsNot Nothing) Then
                    ' The largest drill diameter is stored in MaxCircle12Dia.
                    cvty.MaxCircle12Dia = ReadDoubleValueFromXML(FootPrintNode.Attributes.GetNamedItem("Max_Drill_Dia").InnerText)
                End If

                If (FootPrintNode.Attributes.GetNamedItem("Plug_Mode") IsNot Nothing) Then
                    cvty.PlugMode = FootPrintNode.Attributes.GetNamedItem("Plug_Mode").InnerText
                Else
                    ' Plug_Mode defaults to "3" when the attribute is missing.
                    cvty.PlugMode = "3"
                End If

                ' A port without Component_Properties keeps the new Cavity's own
                ' ComponentProperties.
                SubNode = FootPrintNode.SelectSingleNode("Component_Properties")

                If SubNode IsNot Nothing Then


                    ' Component properties are read attribute by attribute here, with trimmed text
                    ' and "" for each missing one.
                    vp = New Cavity.ValveProperty


                    If (SubNode.Attributes.GetNamedItem("Part_Number") IsNot Nothing) Then
                        vp.PartNumber = Trim(SubNode.Attributes.GetNamedItem("Part_Number").InnerText)
                    Else
                        vp.PartNumber = ""
                    End If

                    If (SubNode.Attributes.GetNamedItem("Model_Code") IsNot Nothing) Then
                        vp.ModelCode = Trim(SubNode.Attributes.GetNamedItem("Model_Code").InnerText)
                    Else
                        vp.ModelCode = ""
                    End If

                    If (SubNode.Attributes.GetNamedItem("Description") IsNot Nothing) Then
                        vp.Description = Trim(SubNode.Attributes.GetNamedItem("Description").InnerText)
                    Else
                        vp.Description = ""
                    End If

                    If (SubNode.Attributes.GetNamedItem("Tightening_Torque_LBFT") IsNot Nothing) Then
                        vp.TighteningTorqueLBFT = Trim(SubNode.Attributes.GetNamedItem("Tightening_Torque_LBFT").InnerText)
                    Else
                        vp.TighteningTorqueLBFT = ""
                    End If

                    If (SubNode.Attributes.GetNamedItem("Tightening_Torque_NM") IsNot Nothing) Then
                        vp.TighteningTorqueNM = Trim(SubNode.Attributes.GetNamedItem("Tightening_Torque_NM").InnerText)
                    Else
                        vp.TighteningTorqueNM = ""

                    End If

                    If (SubNode.Attributes.GetNamedItem("Coil_Torque_LBFT") IsNot Nothing) Then
                        vp.CoilTorqueLBFT = Trim(SubNode.Attributes.GetNamedItem("Coil_Torque_LBFT").InnerText)
                    Else
                        vp.CoilTorqueLBFT = ""

                    End If

                    If (SubNode.Attributes.GetNamedItem("Coil_Torque_NM") IsNot Nothing) Then
                        vp.CoilTorqueNM = Trim(SubNode.Attributes.GetNamedItem("Coil_Torque_NM").InnerText)
                    Else
                        vp.CoilTorqueNM = ""

                    End If

                    If (SubNode.Attributes.GetNamedItem("Coil_Torque") IsNot Nothing) Then
                        vp.CoilTorque = Trim(SubNode.Attributes.GetNamedItem("Coil_Torque").InnerText)
                    Else
                        vp.CoilTorque = ""
                    End If

                    ' vp is new for every port that has Component_Properties, so no property of
                    ' one port reaches another.
                    cvty.ComponentProperties = vp

                End If

                SubNode = FootPrintNode.SelectSingleNode("Step_Information")

                If SubNode IsNot Nothing Then


                    ' Steps are taken in document order, and their position alone decides the slot
                    ' each one fills.
                    nodLstCurrent = SubNode.SelectNodes("Step")
                    If nodLstCurrent.Count <> 0 Then
                        ArrayCounter = 0


                        For Each nodCurrent In nodLstCurrent


                            If (nodCurrent.Attributes.GetNamedItem("Angle") IsNot Nothing) Then
                                ' Angle, depth and diameter of a step all go into the same slot,
                                ' so an attribute missing from a step leaves that slot's value
                                ' untouched.
                                cvty.SetCircleAngle(ArrayCounter, ReadDoubleValueFromXML(nodCurrent.Attributes.GetNamedItem("Angle").InnerText))
                            End If

                            If (nodCurrent.Attributes.GetNamedItem("Depth") IsNot Nothing) Then
                                cvty.SetCircleDepth(ArrayCounter, ReadDoubleValueFromXML(nodCurrent.Attributes.GetNamedItem("Depth").InnerText))
                            End If

                            If (nodCurrent.Attributes.GetNamedItem("Diameter") IsNot Nothing) Then
                                cvty.SetCircleDia(ArrayCounter, ReadDoubleValueFromXML(nodCurrent.Attributes.GetNamedItem("Diameter").InnerText))
                            End If


                            ' Steps fill slots 0, 1, 2 and so on, but the last step of two or more
                            ' always lands in slot 12. For example, 4 steps go to slots 0, 1, 2
                            ' and 12, and 2 steps go to 0 and 12. A single step stays in slot 0
                            ' because Count - 2 is -1 and never matches.
                            If ArrayCounter = nodLstCurrent.Count - 2 Then
                                ' With 3 steps Count - 2 is 1, so the first step writes slot 0 and
                                ' moves to 1, the second writes slot 1 and jumps to 12, and the
                                ' third writes slot 12.
                                ArrayCounter = 12
                            Else
                                ArrayCounter = ArrayCounter + 1
                            End If

                        Next

                    End If

                End If

                SubNode = FootPrintNode.SelectSingleNode("Port_Information")

                If SubNode IsNot Nothing Then

                    ' Each Port row sets a port depth and diameter at the current 1-based index.
                    nodLstCurrent = SubNode.SelectNodes("Port")
                    If nodLstCurrent.Count <> 0 Then
                        ' Port, machining and callout rows are stored 1-based, in document order.
                        ArrayCounter = 1

                        For Each nodCurrent In nodLstCurrent


                            If (nodCurrent.Attributes.GetNamedItem("Depth") IsNot Nothing) Then
                                cvty.SetPortDepth(ArrayCounter, ReadDoubleValueFromXML(nodCurrent.Attributes.GetNamedItem("Depth").InnerText))
                            End If

                            If (nodCurrent.Attributes.GetNamedItem("Diameter") IsNot Nothing) Then
                                cvty.SetPortDia(ArrayCounter, ReadDoubleValueFromXML(nodCurrent.Attributes.GetNamedItem("Diameter").InnerText))
                            End If

                            ' A Port without Depth or Diameter still moves the counter on, so row
                            ' numbers keep following document position.
                            ArrayCounter = ArrayCounter + 1
                        Next

                    End If

                End If

                '==================================================


                SubNode = FootPrintNode.SelectSingleNode("Machining_Operations")

                If (SubNode IsNot Nothing) Then
                    ' Unlike steps and ports there is no Count check here, and an empty row list
                    ' simply skips the loop.
                    nodLstCurrent = SubNode.SelectNodes("Row")
                    ArrayCounter = 1
                    For Each nodCurrent In nodLstCurrent


                        If (nodCurrent.Attributes.GetNamedItem("Operation") IsNot Nothing) Then
                            ' Operation and Tool are passed as raw text, while Diameter and Depth
                            ' go through ReadDoubleValueFromXML.
                            cvty.SetMachineOperation(ArrayCounter, nodCurrent.Attributes.GetNamedItem("Operation").InnerText)
                        End If

                        If (nodCurrent.Attributes.GetNamedItem("Tool") IsNot Nothing) Then
                            cvty.SetMachineTool(ArrayCounter, nodCurrent.Attributes.GetNamedItem("Tool").InnerText)
                        End If

                        If (nodCurrent.Attributes.GetNamedItem("Diameter") IsNot Nothing) Then
                            cvty.SetMachineDia(ArrayCounter, ReadDoubleValueFromXML(nodCurrent.Attributes.GetNamedItem("Diameter").InnerText))
                        End If

                        If (nodCurrent.Attributes.GetNamedItem("Depth") IsNot Nothing) Then
                            cvty.SetMachineDepth(ArrayCounter, ReadDoubleValueFromXML(nodCurrent.Attributes.GetNamedItem("Depth").InnerText))
                        End If

                        ArrayCounter = ArrayCounter + 1
                    Next
                End If
                '==================================================
                SubNode = FootPrintNode.SelectSingleNode("NBOM_CallOut")

                If SubNode IsNot Nothing Then
                    ' Callout rows are stored 1-based in document order, and a row missing an
                    ' attribute leaves that field at the cavity's own value.
                    nodLstCurrent = SubNode.SelectNodes("Row")
                    ArrayCounter = 1
                    For Each nodCurrent In nodLstCurrent
                        If (nodCurrent.Attributes.GetNamedItem("Feature_Name") IsNot Nothing) Then
                            cvty.SetCallOutName(ArrayCounter, nodCurrent.Attributes.GetNamedItem("Feature_Name").InnerText)
                        End If

                        If (nodCurrent.Attributes.GetNamedItem("Code") IsNot Nothing) Then
                            cvty.SetCallOutCode(ArrayCounter, nodCurrent.Attributes.GetNamedItem("Code").InnerText)
                        End If

                        If (nodCurrent.Attributes.GetNamedItem("Diameter") IsNot Nothing) Then
                            cvty.SetCallOutDia(ArrayCounter, ReadDoubleValueFromXML(nodCurrent.Attributes.GetNamedItem("Diameter").InnerText))
                        End If

                        If (nodCurrent.Attributes.GetNamedItem("Depth") IsNot Nothing) Then
                            cvty.SetCallOutDepth(ArrayCounter, ReadDoubleValueFromXML(nodCurrent.Attributes.GetNamedItem("Depth").InnerText))
                        End If

                        ArrayCounter = ArrayCounter + 1
                    Next
                End If

                SubNode = Nothing
                ' Thread attributes come in two groups, 1 and 2; each is trimmed and set only when
                ' present.
                SubNode = FootPrintNode.SelectSingleNode("Thread")
                If SubNode IsNot Nothing Then
                    If (SubNode.Attributes.GetNamedItem("Thread_Class_1") IsNot Nothing) Then
                        cvty.ThreadClass1 = Trim(SubNode.Attributes.GetNamedItem("Thread_Class_1").InnerText)
                    End If

                    If (SubNode.Attributes.GetNamedItem("Thread_Pitch_1") IsNot Nothing) Then
                        cvty.ThreadPitch1 = Trim(SubNode.Attributes.GetNamedItem("Thread_Pitch_1").InnerText)
                    End If

                    If (SubNode.Attributes.GetNamedItem("Thread_Size_1") IsNot Nothing) Then
                        cvty.ThreadSize1 = Trim(SubNode.Attributes.GetNamedItem("Thread_Size_1").InnerText)
                    End If

                    If (SubNode.Attributes.GetNamedItem("Thread_Circle_1") IsNot Nothing) Then
                        cvty.ThreadCircle1 = Trim(SubNode.Attributes.GetNamedItem("Thread_Circle_1").InnerText)
                    End If

                    If (SubNode.Attributes.GetNamedItem("Thread_Class_2") IsNot Nothing) Then
                        cvty.ThreadClass2 = Trim(SubNode.Attributes.GetNamedItem("Thread_Class_2").InnerText)
                    End If

                    If (SubNode.Attributes.GetNamedItem("Thread_Pitch_2") IsNot Nothing) Then
                        cvty.ThreadPitch2 = Trim(SubNode.Attributes.GetNamedItem("Thread_Pitch_2").InnerText)
                    End If

                    If (SubNode.Attributes.GetNamedItem("Thread_Size_2") IsNot Nothing) Then
                        cvty.ThreadSize2 = Trim(SubNode.Attributes.GetNamedItem("Thread_Size_2").InnerText)
                    End If

                    If (SubNode.Attributes.GetNamedItem("Thread_Circle_2") IsNot Nothing) Then
                        cvty.ThreadCircle2 = Trim(SubNode.Attributes.GetNamedItem("Thread_Circle_2").InnerText)
                    End If
                End If

                ' The port is passed on only after every sub-element has been read into it.
                AddConstructionPort(cvty)

            Next

        End If


#End Region

#Region "Updated Drill Dia List"

        ' An absent Drill_Dia_List or an empty list adds no drills.
        PortNode = ValveElem.SelectSingleNode("Drill_Dia_List")
        If PortNode IsNot Nothing Then

            PortNodes = PortNode.SelectNodes("Drill")
            If PortNodes.Count <> 0 Then

                FootPrintNode = Nothing
                For Each FootPrintNode In PortNodes
                    ' A new DrillInfo for each drill, so a missing ToolCode, ToolName or
                    ' ShankDiameter keeps DrillInfo's default instead of the previous drill's
                    ' value.
                    sDrill = New DrillInfo
                    If (FootPrintNode.Attributes.GetNamedItem("Diameter") IsNot Nothing) Then
                        If Not (FootPrintNode.Attributes.GetNamedItem("Diameter").InnerText = "") Then
                            sDrill.Diameter = ReadDoubleValueFromXML(FootPrintNode.Attributes.GetNamedItem("Diameter").InnerText)
                        Else
                            ' Diameter and Length both become 0 when empty or missing, so they
                            ' always have a value for the key below.
                            sDrill.Diameter = 0
                        End If

                    Else
                        sDrill.Diameter = 0

                    End If
                    If (FootPrintNode.Attributes.GetNamedItem("Length") IsNot Nothing) Then

                        If Not (FootPrintNode.Attributes.GetNamedItem("Length").InnerText = "") Then
                            sDrill.Length = ReadDoubleValueFromXML(FootPrintNode.Attributes.GetNamedItem("Length").InnerText)
                        Else
                            sDrill.Length = 0
                        End If

                    Else
                        sDrill.Length = 0
                    End If


                    If (FootPrintNode.Attributes.GetNamedItem("ToolCode") IsNot Nothing) Then
                        sDrill.ToolCode = FootPrintNode.Attributes.GetNamedItem("ToolCode").InnerText
                    End If
                    If (FootPrintNode.Attributes.GetNamedItem("ToolName") IsNot Nothing) Then
                        sDrill.ToolName = FootPrintNode.Attributes.GetNamedItem("ToolName").InnerText
                    End If
                    ' Unlike Diameter and Length, a missing ShankDiameter leaves the DrillInfo
                    ' default, and only an empty one is set to 0.
                    If (FootPrintNode.Attributes.GetNamedItem("ShankDiameter") IsNot Nothing) Then
                        If Not (FootPrintNode.Attributes.GetNamedItem("ShankDiameter").InnerText = "") Then
                            sDrill.ShankDiameter = ReadDoubleValueFromXML(FootPrintNode.Attributes.GetNamedItem("ShankDiameter").InnerText)
                        Else
                            sDrill.ShankDiameter = 0
                        End If
                    End If
                    ' The key is built with &, which formats the numbers in the current culture.
                    ' For example, diameter 6.5 and length 40 give "D:6.5|L:40", while a culture
                    ' with a comma decimal gives "D:6,5|L:40". A missing or empty Diameter or
                    ' Length counts as 0 in the key.
                    DrillKey = "D:" & sDrill.Diameter & "|" & "L:" & sDrill.Length

                    ' A key that is already in the list is not added again, so the first drill
                    ' with a given diameter and length wins.
                    If DrillDiaListCol.Item(DrillKey) Is Nothing Then
                        ' The last argument is False for this straight drill list and True only
                        ' for the angular list below.
                        Call AddDrill(DrillKey, sDrill.Diameter, sDrill.Length, sDrill.ToolCode, sDrill.ToolName, sDrill.ShankDiameter, False)
                    End If

                Next
            End If
        End If

#End Region

#Region "Added Angular Drill Dia List"

        ' The angular list is read the same way as the straight list, but its drills are checked
        ' against their own collection and added with True.
        PortNode = ValveElem.SelectSingleNode("Angular_Drill_Dia_List")
        If PortNode IsNot Nothing Then
            PortNodes = PortNode.SelectNodes("Drill")
            If PortNodes.Count <> 0 Then

                FootPrintNode = Nothing
                For Each FootPrintNode In PortNodes
                    sDrill = New DrillInfo
                    ' A missing or empty Diameter or Length again gives 0.
                    If (FootPrintNode.Attributes.GetNamedItem("Diameter") IsNot Nothing) Then
                        If Not (FootPrintNode.Attributes.GetNamedItem("Diameter").InnerText = "") Then
                            sDrill.Diameter = ReadDoubleValueFromXML(FootPrintNode.Attributes.GetNamedItem("Diameter").InnerText)
                        Else
                            sDrill.Diameter = 0
                        End If
                    Else
                        sDrill.Diameter = 0
                    End If
                    If (FootPrintNode.Attributes.GetNamedItem("Length") IsNot Nothing) Then
                        If Not (FootPrintNode.Attributes.GetNamedItem("Length").InnerText = "") Then
                            sDrill.Length = ReadDoubleValueFromXML(FootPrintNode.Attributes.GetNamedItem("Length").InnerText)
                        Else
                            sDrill.Length = 0
                        End If

                    Else
                        sDrill.Length = 0

                    End If

                    If (FootPrintNode.Attributes.GetNamedItem("ToolCode") IsNot Nothing) Then
                        sDrill.ToolCode = FootPrintNode.Attributes.GetNamedItem("ToolCode").InnerText
                    End If
                    If (FootPrintNode.Attributes.GetNamedItem("ToolName") IsNot Nothing) Then
                        sDrill.ToolName = FootPrintNode.Attributes.GetNamedItem("ToolName").InnerText
                    End If

                    If (FootPrintNode.Attributes.GetNamedItem("ShankDiameter") IsNot Nothing) Then
                        If Not (FootPrintNode.Attributes.GetNamedItem("ShankDiameter").InnerText = "") Then
                            sDrill.ShankDiameter = ReadDoubleValueFromXML(FootPrintNode.Attributes.GetNamedItem("ShankDiameter").InnerText)
                        Else
                            sDrill.ShankDiameter = 0
                        End If
                    End If


                    ' For example, an angular drill of diameter 6.5 and length 40 again gives
                    ' D:6.5|L:40 under a culture with a point decimal.
                    DrillKey = "D:" & sDrill.Diameter & "|" & "L:" & sDrill.Length
                    ' Same key format and first-wins rule as the straight drill list, but checked
                    ' against AngularDrillDiaListCol.
                    If AngularDrillDiaListCol.Item(DrillKey) Is Nothing Then
                        ' Only the first angular drill with a given key reaches AddDrill.
                        Call AddDrill(DrillKey, sDrill.Diameter, sDrill.Length, sDrill.ToolCode, sDrill.ToolName, sDrill.ShankDiameter, True)
                    End If

                Next
            End If
        End If

#End Region

#Region "Material XSectionList"

        PortNode = ValveElem.SelectSingleNode("Material_XSection_List")
        ' Err is checked and cleared here, so an error number already held by the Err object does
        ' not carry past this point.
        If Err.Number <> 0 Then
            Err.Clear()
        End If

        If PortNode IsNot Nothing Then

            ' Each XSection element is tested on its own, and a rejected one does not stop the
            ' rest.
            PortNodes = PortNode.SelectNodes("XSection")
            If PortNodes.Count <> 0 Then

                xsectnode = Nothing
                For Each xsectnode In PortNodes
                    ' A cross-section needs both Side1 and Side2 attributes. If either one is
                    ' missing, the entry is ignored.
                    If ((xsectnode.Attributes.GetNamedItem("Side1") IsNot Nothing) And (xsectnode.Attributes.GetNamedItem("Side2") IsNot Nothing)) Then

                        If Not (xsectnode.Attributes.GetNamedItem("Side1").InnerText = "") Then
                            ' Side text goes through ReadDoubleValueFromXML, while empty text
                            ' becomes 0 so that the positive test below drops it.
                            objXSectionInfo.Side1 = ReadDoubleValueFromXML(xsectnode.Attributes.GetNamedItem("Side1").InnerText)
                        Else
                            objXSectionInfo.Side1 = 0
                        End If

                        If Not (xsectnode.Attributes.GetNamedItem("Side2").InnerText = "") Then
                            objXSectionInfo.Side2 = ReadDoubleValueFromXML(xsectnode.Attributes.GetNamedItem("Side2").InnerText)
                        Else
                            objXSectionInfo.Side2 = 0
                        End If


                        ' Empty text was turned into 0 above, so only entries where both sides are
                        ' positive are kept.
                        If (objXSectionInfo.Side1 > 0 And objXSectionInfo.Side2 > 0) Then
                            ' For example, Side1 20 and Side2 0 is dropped, while Side1 20 and
                            ' Side2 30 is passed to AddMaterialXSection.
                            Call AddMaterialXSection(objXSectionInfo.Side1, objXSectionInfo.Side2)
                        End If

                    End If
                Next
            End If

        End If
#End Region

#Region "MountingHoles"

        FootPrintNode = ValveElem.SelectSingleNode("Mounting_Holes")
        If FootPrintNode IsNot Nothing Then

            ' An empty Mounting_Holes element gives a count of 0 and skips the whole block.
            PortNodes = FootPrintNode.SelectNodes("Mounting_Hole")
            If PortNodes.Count <> 0 Then

                ' This Cavity is replaced at the top of every pass, so only the one made for each
                ' hole reaches mnthgHole.
                cvty = New Cavity
                xsectnode = Nothing
                For Each xsectnode In PortNodes
                    cvty = New Cavity
                    ' Face, drill name, library and callout are set only when present, with no
                    ' empty-string fallback as in the footprint section.
                    If (xsectnode.Attributes.GetNamedItem("Mounting_Face") IsNot Nothing) Then
                        cvty.FaceLocation = xsectnode.Attributes.GetNamedItem("Mounting_Face").InnerText
                    End If
                    If (xsectnode.Attributes.GetNamedItem("Drill_Name") IsNot Nothing) Then
                        cvty.CavityName = xsectnode.Attributes.GetNamedItem("Drill_Name").InnerText
                    End If
                    If (xsectnode.Attributes.GetNamedItem("Library_Name") IsNot Nothing) Then
                        cvty.LibraryName = xsectnode.Attributes.GetNamedItem("Library_Name").InnerText
                    End If
                    If (xsectnode.Attributes.GetNamedItem("Footprint_Callout") IsNot Nothing) Then
                        cvty.FootPrintOEMName = xsectnode.Attributes.GetNamedItem("Footprint_Callout").InnerText
                    End If

                    If (xsectnode.Attributes.GetNamedItem("is_Through") IsNot Nothing) Then
                        If Not (xsectnode.Attributes.GetNamedItem("is_Through").InnerText = "") Then
                            ' is_Through follows the footprint flag rule: empty text gives False
                            ' and other text is converted to Boolean.
                            mnthgHole.IsThrough = xsectnode.Attributes.GetNamedItem("is_Through").InnerText
                        Else
                            mnthgHole.IsThrough = False
                        End If
                    End If

                    If (xsectnode.Attributes.GetNamedItem("No_Of_Holes") IsNot Nothing) Then
                        ' No_Of_Holes is assigned from the raw text, while Min_Distance below goes
                        ' through ReadDoubleValueFromXML.
                        mnthgHole.NoOfHoles = xsectnode.Attributes.GetNamedItem("No_Of_Holes").InnerText
                    End If

                    If (xsectnode.Attributes.GetNamedItem("Min_Distance") IsNot Nothing) Then
                        mnthgHole.MinDist = ReadDoubleValueFromXML(xsectnode.Attributes.GetNamedItem("Min_Distance").InnerText)
                    End If

                    If (xsectnode.Attributes.GetNamedItem("Envelope_Dimensions") IsNot Nothing) Then
                        cvty.EnvelopDimensions = ReadCustomDimension(xsectnode.Attributes.GetNamedItem("Envelope_Dimensions").InnerText)
                    End If
                    If (xsectnode.Attributes.GetNamedItem("Outer_Envelope_Dimensions") IsNot Nothing) Then
                        cvty.AssemblyEnvelopDimensions = ReadCustomDimension(xsectnode.Attributes.GetNamedItem("Outer_Envelope_Dimensions").InnerText)
                    End If

                    If (xsectnode.Attributes.GetNamedItem("Thread_Info") IsNot Nothing) Then
                        ' The Thread_Info text is stored in the hole's Unit field.
                        mnthgHole.Unit = xsectnode.Attributes.GetNamedItem("Thread_Info").InnerText
                    End If


                    ' Hole steps use the same slot layout as construction-port steps, with the
                    ' last of two or more in slot 12.
                    SubNode = xsectnode.SelectSingleNode("Step_Information")

                    If SubNode IsNot Nothing Then


                        nodLstCurrent = SubNode.SelectNodes("Step")
                        If nodLstCurrent.Count <> 0 Then
                            ArrayCounter = 0


                            For Each nodCurrent In nodLstCurrent


                                If (nodCurrent.Attributes.GetNamedItem("Angle") IsNot Nothing) Then
                                    cvty.SetCircleAngle(ArrayCounter, ReadDoubleValueFromXML(nodCurrent.Attributes.GetNamedItem("Angle").InnerText))
                                End If

                                If (nodCurrent.Attributes.GetNamedItem("Depth") IsNot Nothing) Then
                                    cvty.SetCircleDepth(ArrayCounter, ReadDoubleValueFromXML(nodCurrent.Attributes.GetNamedItem("Depth").InnerText))
                                End If

                                If (nodCurrent.Attributes.GetNamedItem("Diameter") IsNot Nothing) Then
                                    cvty.SetCircleDia(ArrayCounter, ReadDoubleValueFromXML(nodCurrent.Attributes.GetNamedItem("Diameter").InnerText))
                                End If


                                ' Same slot rule as the construction ports: 4 steps fill slots 0,
                                ' 1, 2 and 12. A lone step stays in slot 0.
                                If ArrayCounter = nodLstCurrent.Count - 2 Then
                                    ArrayCounter = 12
                                Else
                                    ArrayCounter = ArrayCounter + 1
                                End If

                            Next

                        End If

                    End If

                    SubNode = Nothing

                    '==================================================

                    SubNode = xsectnode.SelectSingleNode("Machining_Operations")

                    If (SubNode IsNot Nothing) Then
                        nodLstCurrent = SubNode.SelectNodes("Row")
                        ArrayCounter = 1
                        ' Machining rows of a hole are 1-based in document order, as they are for
                        ' construction ports.
                        For Each nodCurrent In nodLstCurrent


                            If (nodCurrent.Attributes.GetNamedItem("Operation") IsNot Nothing) Then
                                cvty.SetMachineOperation(ArrayCounter, nodCurrent.Attributes.GetNamedItem("Operation").InnerText)
                            End If

                            If (nodCurrent.Attributes.GetNamedItem("Tool") IsNot Nothing) Then
                                cvty.SetMachineTool(ArrayCounter, nodCurrent.Attributes.GetNamedItem("Tool").InnerText)
                            End If

                            If (nodCurrent.Attributes.GetNamedItem("Diameter") IsNot Nothing) Then
                                cvty.SetMachineDia(ArrayCounter, ReadDoubleValueFromXML(nodCurrent.Attributes.GetNamedItem("Diameter").InnerText))
                            End If

                            If (nodCurrent.Attributes.GetNamedItem("Depth") IsNot Nothing) Then
                                cvty.SetMachineDepth(ArrayCounter, ReadDoubleValueFromXML(nodCurrent.Attributes.GetNamedItem("Depth").InnerText))
                            End If

                            ArrayCounter = ArrayCounter + 1
                        Next
                    End If

                    SubNode = Nothing

                    '==================================================
                    SubNode = xsectnode.SelectSingleNode("NBOM_CallOut")

                    If SubNode IsNot Nothing Then
                        ' Callout rows of a hole are stored the same way as the port callouts.
                        nodLstCurrent = SubNode.SelectNodes("Row")
                        ArrayCounter = 1
                        For Each nodCurrent In nodLstCurrent
                            If (nodCurrent.Attributes.GetNamedItem("Feature_Name") IsNot Nothing) Then
                                cvty.SetCallOutName(ArrayCounter, nodCurrent.Attributes.GetNamedItem("Feature_Name").InnerText)
                            End If

                            If (nodCurrent.Attributes.GetNamedItem("Code") IsNot Nothing) Then
                                cvty.SetCallOutCode(ArrayCounter, nodCurrent.Attributes.GetNamedItem("Code").InnerText)
                            End If

                            If (nodCurrent.Attributes.GetNamedItem("Diameter") IsNot Nothing) Then
                                cvty.SetCallOutDia(ArrayCounter, ReadDoubleValueFromXML(nodCurrent.Attributes.GetNamedItem("Diameter").InnerText))
                            End If

                            If (nodCurrent.Attributes.GetNamedItem("Depth") IsNot Nothing) Then
                                cvty.SetCallOutDepth(ArrayCounter, ReadDoubleValueFromXML(nodCurrent.Attributes.GetNamedItem("Depth").InnerText))
                            End If

                            ArrayCounter = ArrayCounter + 1
                        Next
                    End If

                    SubNode = Nothing

                    ' Hole thread data is trimmed and set only when present, as for construction
                    ' ports.
                    SubNode = xsectnode.SelectSingleNode("Thread")
                    If SubNode IsNot Nothing Then
                        If (SubNode.Attributes.GetNamedItem("Thread_Class_1") IsNot Nothing) Then
                            cvty.ThreadClass1 = Trim(SubNode.Attributes.GetNamedItem("Thread_Class_1").InnerText)
                        End If

                        If (SubNode.Attributes.GetNamedItem("Thread_Pitch_1") IsNot Nothing) Then
                            cvty.ThreadPitch1 = Trim(SubNode.Attributes.GetNamedItem("Thread_Pitch_1").InnerText)
                        End If

                        If (SubNode.Attributes.GetNamedItem("Thread_Size_1") IsNot Nothing) Then
                            cvty.ThreadSize1 = Trim(SubNode.Attributes.GetNamedItem("Thread_Size_1").InnerText)
                        End If

                        If (SubNode.Attributes.GetNamedItem("Thread_Circle_1") IsNot Nothing) Then
                            cvty.ThreadCircle1 = Trim(SubNode.Attributes.GetNamedItem("Thread_Circle_1").InnerText)
                        End If

                        If (SubNode.Attributes.GetNamedItem("Thread_Class_2") IsNot Nothing) Then
                            cvty.ThreadClass2 = Trim(SubNode.Attributes.GetNamedItem("Thread_Class_2").InnerText)
                        End If

                        If (SubNode.Attributes.GetNamedItem("Thread_Pitch_2") IsNot Nothing) Then
                            cvty.ThreadPitch2 = Trim(SubNode.Attributes.GetNamedItem("Thread_Pitch_2").InnerText)
                        End If

                        If (SubNode.Attributes.GetNamedItem("Thread_Size_2") IsNot Nothing) Then
                            cvty.ThreadSize2 = Trim(SubNode.Attributes.GetNamedItem("Thread_Size_2").InnerText)
                        End If

                        If (SubNode.Attributes.GetNamedItem("Thread_Circle_2") IsNot Nothing) Then
                            cvty.ThreadCircle2 = Trim(SubNode.Attributes.GetNamedItem("Thread_Circle_2").InnerText)
                        End If
                    End If
                    ' The Cavity built for this hole is attached just before AddMountingHoles, and
                    ' cvty is replaced on the next pass, so each hole gets its own Cavity.
                    mnthgHole.CCavity = cvty
                    AddMountingHoles(mnthgHole)

                    nodLstCurrent = Nothing
                    nodCurrent = Nothing

                Next

                ' Only the local reference is dropped once the last hole is added.
                cvty = Nothing
            End If
        End If


#End Region


#Region "Manifold Library Cavity"

        ' Library cavities are read from the root element by AddMiscCavitiesToManofold, between
        ' the mounting holes and the nets.
        Call AddMiscCavitiesToManofold(ValveElem)

#End Region

#Region " Manifold Nets "
        ' For each Net, its properties are read from Net_Information and its Flow_Tree is
        ' flattened into an array that is stored in TreeNodeColl under the net name.
        FootPrintNode = ValveElem.SelectSingleNode("Manifold_Nets")
        If FootPrintNode IsNot Nothing Then

            ' Nets are read in document order, and that order decides which of two nets with the
            ' same trimmed name is kept.
            PortNodes = FootPrintNode.SelectNodes("Net")
            xsectnode = Nothing

            ' NodeArray is given its first one-slot array here, and each net below replaces it
            ' with a fresh one.
            ReDim Preserve NodeArray(0)
            arraySize = 0
            indexCounter = 0

            For Each xsectnode In PortNodes

                ' A new Net for every element, so no property of one net carries over to the next.
                CurrentNet = New Net
                ' Success starts True for each net, so one duplicate does not stop later nets from
                ' being added.
                Success = True

                ' A Net without Net_Name keeps the Net's default name, and that trimmed default is
                ' then used as its flow-tree key.
                If (xsectnode.Attributes.GetNamedItem("Net_Name") IsNot Nothing) Then
                    CurrentNet.NetName = xsectnode.Attributes.GetNamedItem("Net_Name").InnerText
                End If

                ' Read Net_Information element
                '---------------------------
                PortNode = xsectnode.SelectSingleNode("Net_Information")

                ' Without Net_Information none of the net's properties and none of its flow tree
                ' are read, but the net is still added.
                If PortNode IsNot Nothing Then

                    If (PortNode.Attributes.GetNamedItem("Application") IsNot Nothing) Then
                        CurrentNet.Application = PortNode.Attributes.GetNamedItem("Application").InnerText
                    End If

                    If (PortNode.Attributes.GetNamedItem("Comments") IsNot Nothing) Then
                        CurrentNet.Comments = PortNode.Attributes.GetNamedItem("Comments").InnerText
                    End If

                    If (PortNode.Attributes.GetNamedItem("Connection_Priority") IsNot Nothing) Then
                        ' Application, Comments and Connection_Priority are copied as text, and
                        ' only when present.
                        CurrentNet.ConnectionPriority = PortNode.Attributes.GetNamedItem("Connection_Priority").InnerText
                    End If

                    If Not PortNode.Attributes.GetNamedItem("Flow") Is Nothing Then
                        ' Value.Trim makes whitespace-only Flow, Net_Color or Pressure count as
                        ' absent. The Net then keeps its own default for that field.
                        If Not PortNode.Attributes.GetNamedItem("Flow").Value.Trim = String.Empty Then
                            ' The test trims the value, but the stored text is the untrimmed
                            ' InnerText, so a Flow of " 20 " is stored with its spaces.
                            CurrentNet.Flow = PortNode.Attributes.GetNamedItem("Flow").InnerText
                        End If
                    End If

                    If Not PortNode.Attributes.GetNamedItem("Net_Color") Is Nothing Then
                        If Not PortNode.Attributes.GetNamedItem("Net_Color").Value.Trim = String.Empty Then
                            ' Net_Color follows the same rule, with the stored text left
                            ' untrimmed.
                            CurrentNet.Netcolor = PortNode.Attributes.GetNamedItem("Net_Color").InnerText
                        End If
                    End If

                    If (PortNode.Attributes.GetNamedItem("Pressure") IsNot Nothing) _
                    AndAlso (Not PortNode.Attributes.GetNamedItem("Pressure").Value.Trim = String.Empty) Then
                        ' The text goes through CDbl and back through CStr, so it is stored in the
                        ' current culture's number format. For example, "1500.0" becomes "1500"
                        ' under a culture that uses "." as the decimal point. Text that is not a
                        ' number throws InvalidCastException here.
                        CurrentNet.Pressure = CStr(CDbl(PortNode.Attributes.GetNamedItem("Pressure").InnerText))
                    End If

                End If


                ' read Flow_Tree element
                '------------------------------------
                ReDim NodeArray(0)
                ' Flow_Tree is looked up inside Net_Information, not directly under Net.
                FlowTreeElem = Nothing
                ' When Net_Information is missing, FlowTreeElem stays Nothing and so does
                ' xmlNodeTemp, so the whole tree block below is skipped.
                If PortNode IsNot Nothing Then FlowTreeElem = CType(PortNode.SelectSingleNode("Flow_Tree"), XmlElement)

                ' get child node for Tree_Node element
                xmlNodeTemp = Nothing
                If FlowTreeElem IsNot Nothing Then
                    ' Only the first Tree_Node under Flow_Tree is read, and it becomes the root in
                    ' slot 0.
                    xmlNodeTemp = FlowTreeElem.SelectSingleNode("Tree_Node")
                End If

                ' if the child node for Tree_Node element is found then, Collect all the attributes
                ' and set them to the Net Tree
                If xmlNodeTemp IsNot Nothing Then


                    If (xmlNodeTemp.Attributes.GetNamedItem("Text") IsNot Nothing) Then
                        ' Only Text and Key are read for the root. It has no Parent_Key.
                        NodeArray(0).Text = xmlNodeTemp.Attributes.GetNamedItem("Text").InnerText
                    End If

                    If (xmlNodeTemp.Attributes.GetNamedItem("Key") IsNot Nothing) Then
                        NodeArray(0).KeyValue = xmlNodeTemp.Attributes.GetNamedItem("Key").InnerText
                    End If


                    ' read next reference node for Child_Node element
                    nodLstCurrent = xmlNodeTemp.SelectNodes("Child_Node")

                    ' Check for the Child_Node elements
                    If nodLstCurrent.Count > 0 Then

                        ' loop through the Child_Node elements
                        For LoopCounter = 0 To nodLstCurrent.Count - 1

                            ' The new size comes from UBound on every pass, not from indexCounter.
                            ' That way it follows the array's real bound after a TraverseTree call
                            ' for the previous child.
                            arraySize = UBound(NodeArray) + 1
                            ' ReDim Preserve keeps the slots already filled and adds one empty
                            ' slot at the end for this child.
                            ReDim Preserve NodeArray(arraySize)

                            ' The root sits in slot 0, so the first child goes to slot 1. Children
                            ' are stored flat, and they link back to their parent only through
                            ' ParentKey. A root with two leaf children fills NodeArray(0) to
                            ' NodeArray(2).
                            indexCounter = indexCounter + 1

                            ' Text, Key and Parent_Key of a child are each set only when present,
                            ' so a missing one leaves that field empty in its slot.
                            If (nodLstCurrent(LoopCounter).Attributes.GetNamedItem("Text") IsNot Nothing) Then
                                NodeArray(indexCounter).Text = nodLstCurrent(LoopCounter).Attributes.GetNamedItem("Text").InnerText
                            End If

                            If (nodLstCurrent(LoopCounter).Attributes.GetNamedItem("Key") IsNot Nothing) Then
                                NodeArray(indexCounter).KeyValue = nodLstCurrent(LoopCounter).Attributes.GetNamedItem("Key").InnerText
                            End If

                            If (nodLstCurrent(LoopCounter).Attributes.GetNamedItem("Parent_Key") IsNot Nothing) Then
                                NodeArray(indexCounter).ParentKey = nodLstCurrent(LoopCounter).Attributes.GetNamedItem("Parent_Key").InnerText
                            End If


                            ' check if the Child_Node element has children, then load those
                            If nodLstCurrent.Item(LoopCounter).HasChildNodes = True Then

                                ' get the reference node
                                xmlNodeTemp = nodLstCurrent(LoopCounter)

                                ' TraverseTree gets the array and the current slot of this child
                                ' so it can load the child's own descendants.
                                Call TraverseTree(xmlNodeTemp, NodeArray, indexCounter)

                            End If

                        Next LoopCounter

                    End If

                    ' add the flow tree to the collection
                    ' if treeNodeColl nodes are zero then, add the flow tree to the collection
                    If TreeNodeColl.Count = 0 Then

                        ' The key is the trimmed net name.
                        TreeNodeColl.Add(NodeArray, Trim(CurrentNet.NetName))

                    Else

                        ' if this flow tree key is already in colelction then, raise error
                        ' else add it
                        If TreeNodeColl.Contains(Trim(CurrentNet.NetName)) = False Then

                            ' The array reference is stored under the trimmed name, and because
                            ' the next net starts with ReDim and not ReDim Preserve, it gets its
                            ' own array instead of writing into this one.
                            TreeNodeColl.Add(NodeArray, Trim(CurrentNet.NetName))

                        Else

                            ' The message uses the same newline-append rule as the root check, so
                            ' earlier errors stay.
                            If StrErrorMessage <> "" Then
                                StrErrorMessage = StrErrorMessage & vbNewLine & "Duplicate Net name"
                            Else
                                StrErrorMessage = "Duplicate Net name"
                            End If

                            ' For example, nets named "A" and " A" both trim to "A", so the second
                            ' one's tree is not stored and it is not added, while reading goes on
                            ' with the next Net.
                            Success = False

                        End If

                    End If

                    ' Reset so the next net's children start again at slot 1 of its own fresh
                    ' array.
                    indexCounter = 0
                    ' Both counters go back to 0 only inside this block, which is also the only
                    ' place they are raised.
                    arraySize = 0

                End If

                ' add net if success
                If Success = True Then
                    ' A net with a repeated name but no Tree_Node is never checked against
                    ' TreeNodeColl, so it is added.
                    Call AddNet(CurrentNet)
                End If
            Next

            ' Only the local references are dropped after the last net.
            xmlNodeTemp = Nothing
            nodLstCurrent = Nothing
            CurrentNet = Nothing


        End If

#End Region


#Region "stamping"
        ' StampingNumber is set to 0 first, so the loop below has a bound even when
        ' Manifold_Stampings is absent.
        StampingNumber = 0

        nodCurrent = ValveElem.SelectSingleNode("Manifold_Stampings")

        If nodCurrent IsNot Nothing Then
            cltn_EmbossNodes = nodCurrent.SelectNodes("Embossed_Text")
            ' StampingNumber stays 0 when Manifold_Stampings is absent. The loop below then never
            ' runs, and cltn_EmbossNodes is never touched.
            StampingNumber = cltn_EmbossNodes.Count
            ' AutoRelocateStampings is True unless the element has a readable False value, whether
            ' the section, the attribute or its text is missing.
            If (nodCurrent.Attributes.GetNamedItem("AutoRelocateStampings") IsNot Nothing) Then
                If Not (nodCurrent.Attributes.GetNamedItem("AutoRelocateStampings").InnerText) = "" Then
                    Try
                        ' CType to Boolean accepts "True" and "False" in any case, or numeric
                        ' text. Anything else lands in the Catch. AutoRelocateStampings ends up
                        ' True in every case except a readable False value.
                        mvarAutoRelocateStampings = CType(nodCurrent.Attributes.GetNamedItem("AutoRelocateStampings").InnerText, Boolean)
                    Catch Ex As Exception
                        ' Text such as yes cannot be converted to Boolean and lands here, which
                        ' turns relocation on.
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

        ' When StampingNumber is 0 this loop runs no times.
        For LoopCounter = 0 To StampingNumber - 1


            EmbossNode = cltn_EmbossNodes.Item(LoopCounter)
            ' A fresh EmbossText for every stamp, so Text, Rotation, cavity ID, font and height
            ' stay at their defaults when absent.
            emb = New EmbossText

            If (EmbossNode.Attributes.GetNamedItem("Text") IsNot Nothing) Then
                emb.Text = EmbossNode.Attributes.GetNamedItem("Text").InnerText
            End If

            If (EmbossNode.Attributes.GetNamedItem("Rotation") IsNot Nothing) Then
                ' Rotation and Text_Height go through ReadDoubleValueFromXML, while Font and
                ' Attached_Cavity_ID are copied as text.
                emb.Rotation = ReadDoubleValueFromXML(EmbossNode.Attributes.GetNamedItem("Rotation").InnerText)
            End If
            If (EmbossNode.Attributes.GetNamedItem("Attached_Cavity_ID") IsNot Nothing) Then
                emb.AttachedCavityID = EmbossNode.Attributes.GetNamedItem("Attached_Cavity_ID").InnerText
            End If
            If EmbossNode.Attributes.GetNamedItem("Font") IsNot Nothing Then
                emb.Font = EmbossNode.Attributes.GetNamedItem("Font").InnerText
            End If
            If EmbossNode.Attributes.GetNamedItem("Text_Height") IsNot Nothing Then
                emb.TextHeight = ReadDoubleValueFromXML(EmbossNode.Attributes.GetNamedItem("Text_Height").InnerText)
            End If

            ' get child node for the origin
            '------------------------------
            xmlNodeTemp = EmbossNode.SelectSingleNode("Origin")

            ' A missing Origin or a missing coordinate leaves that value at the EmbossText
            ' default.
            If xmlNodeTemp IsNot Nothing Then
                ' Origin coordinates are converted without an empty-text check, unlike the normal
                ' vector components below.
                If (xmlNodeTemp.Attributes.GetNamedItem("X") IsNot Nothing) Then
                    emb.OriginX = ReadDoubleValueFromXML(xmlNodeTemp.Attributes.GetNamedItem("X").InnerText)
                End If

                If (xmlNodeTemp.Attributes.GetNamedItem("Y") IsNot Nothing) Then
                    emb.OriginY = ReadDoubleValueFromXML(xmlNodeTemp.Attributes.GetNamedItem("Y").InnerText)
                End If

                If (xmlNodeTemp.Attributes.GetNamedItem("Z") IsNot Nothing) Then
                    emb.OriginZ = ReadDoubleValueFromXML(xmlNodeTemp.Attributes.GetNamedItem("Z").InnerText)
                End If
            End If

            ' get child node for the normal vector
            '------------------------------
            xmlNodeTemp = EmbossNode.SelectSingleNode("Normal_Vector")

            ' A stamp is passed to AddEmbossText only when it has a Normal_Vector element. Without
            ' one, the stamp is read but dropped.
            If xmlNodeTemp IsNot Nothing Then
                ' vtr is reset before each stamp's components are read, so a component missing
                ' here does not take the previous stamp's value.
                vtr = Nothing
                If (xmlNodeTemp.Attributes.GetNamedItem("X") IsNot Nothing) Then
                    ' An empty component gives 0.
                    If xmlNodeTemp.Attributes.GetNamedItem("X").InnerText = "" Then
                        vtr.X = 0.0#
                    Else
                        vtr.X = ReadDoubleValueFromXML(xmlNodeTemp.Attributes.GetNamedItem("X").InnerText)
                    End If

                End If

                If (xmlNodeTemp.Attributes.GetNamedItem("Y") IsNot Nothing) Then
                    If xmlNodeTemp.Attributes.GetNamedItem("Y").InnerText = "" Then
                        vtr.Y = 0.0#
                    Else
                        vtr.Y = ReadDoubleValueFromXML(xmlNodeTemp.Attributes.GetNamedItem("Y").InnerText)
                    End If

                End If

                If (xmlNodeTemp.Attributes.GetNamedItem("Z") IsNot Nothing) Then
                    If xmlNodeTemp.Attributes.GetNamedItem("Z").InnerText = "" Then
                        vtr.Z = 0.0#
                    Else
                        vtr.Z = ReadDoubleValueFromXML(xmlNodeTemp.Attributes.GetNamedItem("Z").InnerText)
                    End If

                End If

                ' The finished vector goes onto the stamp right before AddEmbossText, so every
                ' stamp that is added carries a normal vector.
                emb.NormalVector = vtr
                Call AddEmbossText(emb)

            End If

        Next

        ' Only the local reference to the last stamp is dropped.
        emb = Nothing

#End Region

        ' cvty is cleared before the last sections, none of which build a Cavity.
        cvty = Nothing
#Region "Cross Pilot Connections"
        PortNode = ValveElem.SelectSingleNode("CrossPilotConnections")
        ' Err is cleared again here, with the same effect as before the cross-section list.
        If Err.Number <> 0 Then
            Err.Clear()
        End If

        If PortNode IsNot Nothing Then

            PortNodes = PortNode.SelectNodes("CrossPilotConnection")
            If PortNodes.Count <> 0 Then

                xsectnode = Nothing
                For Each xsectnode In PortNodes
                    ' A new connection for each element, so attributes missing on one connection
                    ' do not take values from another.
                    cpSwitchConns = New CrossPilotConnection
                    If (xsectnode.Attributes.GetNamedItem("Cavity1ID") IsNot Nothing) Then
                        cpSwitchConns.Cavity1ID = xsectnode.Attributes.GetNamedItem("Cavity1ID").InnerText
                    End If
                    If (xsectnode.Attributes.GetNamedItem("Cavity2ID") IsNot Nothing) Then
                        cpSwitchConns.Cavity2ID = xsectnode.Attributes.GetNamedItem("Cavity2ID").InnerText
                    End If
                    If (xsectnode.Attributes.GetNamedItem("CenterToCenterDistance") IsNot Nothing) Then
                        ' CenterToCenterDistance, both ports and AngleHoleDia go through
                        ' EvaluateToDouble rather than ReadDoubleValueFromXML.
                        cpSwitchConns.CenterToCenterDistance = EvaluateToDouble(xsectnode.Attributes.GetNamedItem("CenterToCenterDistance").InnerText)
                    End If
                    If (xsectnode.Attributes.GetNamedItem("AlignCavities") IsNot Nothing) Then
                        ' AlignCavities is assigned from the raw attribute text.
                        cpSwitchConns.AlignCavities = xsectnode.Attributes.GetNamedItem("AlignCavities").InnerText
                    End If
                    If (xsectnode.Attributes.GetNamedItem("PilotPort") IsNot Nothing) Then
                        ' CType from Double to Int32 rounds to the nearest even integer on a tie.
                        ' For example, 2.5 becomes 2 and 3.5 becomes 4.
                        cpSwitchConns.PilotPort = CType(EvaluateToDouble(xsectnode.Attributes.GetNamedItem("PilotPort").InnerText), Int32)
                    End If
                    If (xsectnode.Attributes.GetNamedItem("ConnectingPort") IsNot Nothing) Then
                        ' ConnectingPort is converted to Int32 the same way as PilotPort, with the
                        ' same rounding on a tie.
                        cpSwitchConns.ConnectingPort = CType(EvaluateToDouble(xsectnode.Attributes.GetNamedItem("ConnectingPort").InnerText), Int32)
                    End If
                    If (xsectnode.Attributes.GetNamedItem("AngleHoleDia") IsNot Nothing) Then
                        ' The first EvaluateToDouble result is turned back into text by CStr in
                        ' the current culture and then evaluated a second time.
                        cpSwitchConns.AngleHoleDia = EvaluateToDouble(CStr(EvaluateToDouble(xsectnode.Attributes.GetNamedItem("AngleHoleDia").InnerText)))
                    End If

                    ' The collection is created only on first use. Connections are appended to
                    ' whatever it already holds.
                    If collCrossPilotConnections Is Nothing Then
                        collCrossPilotConnections = New Collection
                    End If
                    ' Connections are added in document order.
                    collCrossPilotConnections.Add(cpSwitchConns)
                    cpSwitchConns = Nothing
                Next
            End If
        End If

#End Region

#Region "CutOut Features"
        ' Rectangular cutouts and chamfers are both read only when a Manifold_Cutouts element
        ' exists.
        PortNode = ValveElem.SelectSingleNode("Manifold_Cutouts")
        If PortNode IsNot Nothing Then
            CutOutNode = PortNode.SelectSingleNode("Rectangular_Cutouts")
            If CutOutNode IsNot Nothing Then

                PortNodes = CutOutNode.SelectNodes("Rectangular_Cutout")

                ' objRectCutout is not re-created for each cutout, so an attribute missing on one
                ' cutout leaves the value an earlier cutout gave it.
                For Each xsectnode In PortNodes
                    If xsectnode.Attributes.GetNamedItem("FaceName") IsNot Nothing Then
                        ' FaceName is text, and the direction and bounding-box attributes that
                        ' follow are assigned from raw text.
                        objRectCutout.FaceName = xsectnode.Attributes.GetNamedItem("FaceName").InnerText
                    End If
                    If xsectnode.Attributes.GetNamedItem("NormalX") IsNot Nothing Then
                        ' The attribute text is assigned as it is. Under Option Strict Off it is
                        ' converted implicitly to the field's type.
                        objRectCutout.ExtDirection.X = xsectnode.Attributes.GetNamedItem("NormalX").InnerText
                    End If
                    If xsectnode.Attributes.GetNamedItem("NormalY") IsNot Nothing Then
                        objRectCutout.ExtDirection.Y = xsectnode.Attributes.GetNamedItem("NormalY").InnerText
                    End If
                    If xsectnode.Attributes.GetNamedItem("NormalZ") IsNot Nothing Then
                        objRectCutout.ExtDirection.Z = xsectnode.Attributes.GetNamedItem("NormalZ").InnerText
                    End If
                    If xsectnode.Attributes.GetNamedItem("bbMinX") IsNot Nothing Then
                        objRectCutout.BoundingBoxMinPoint.X = xsectnode.Attributes.GetNamedItem("bbMinX").InnerText
                    End If
                    If xsectnode.Attributes.GetNamedItem("bbMinY") IsNot Nothing Then
                        objRectCutout.BoundingBoxMinPoint.Y = xsectnode.Attributes.GetNamedItem("bbMinY").InnerText
                    End If
                    If xsectnode.Attributes.GetNamedItem("bbMinZ") IsNot Nothing Then
                        objRectCutout.BoundingBoxMinPoint.Z = xsectnode.Attributes.GetNamedItem("bbMinZ").InnerText
                    End If
                    If xsectnode.Attributes.GetNamedItem("bbMaxX") IsNot Nothing Then
                        objRectCutout.BoundingBoxMaxPoint.X = xsectnode.Attributes.GetNamedItem("bbMaxX").InnerText
                    End If
                    If xsectnode.Attributes.GetNamedItem("bbMaxY") IsNot Nothing Then
                        objRectCutout.BoundingBoxMaxPoint.Y = xsectnode.Attributes.GetNamedItem("bbMaxY").InnerText
                    End If
                    If xsectnode.Attributes.GetNamedItem("bbMaxZ") IsNot Nothing Then
                        objRectCutout.BoundingBoxMaxPoint.Z = xsectnode.Attributes.GetNamedItem("bbMaxZ").InnerText
                    End If
                    If xsectnode.Attributes.GetNamedItem("CornerRadius") IsNot Nothing Then
                        ' Corner radius and extrusion depth are also taken from raw attribute
                        ' text.
                        objRectCutout.CornerRadius = xsectnode.Attributes.GetNamedItem("CornerRadius").InnerText
                    End If
                    If xsectnode.Attributes.GetNamedItem("ExtrusionDepth") IsNot Nothing Then
                        objRectCutout.ExtrusionDepth = xsectnode.Attributes.GetNamedItem("ExtrusionDepth").InnerText
                    End If
                    ' Each cutout is passed to AddCutout together with its type. Chamfers below
                    ' are tagged vmCutoutType.Chamfer.
                    objcv.FeatureType = vmCutoutType.Rectangular
                    ' objcv is reused for every cutout and chamfer, and its FeatureType and
                    ' Feature are both set again before each AddCutout.
                    objcv.Feature = objRectCutout
                    AddCutout(objcv)
                Next
            End If

            ' Chamfers are read even when there are no rectangular cutouts, as long as
            ' Manifold_Cutouts exists.
            ChamferNode = PortNode.SelectSingleNode("Chamfer_Features")
            If ChamferNode IsNot Nothing Then
                PortNodes = ChamferNode.SelectNodes("Chamfer_Feature")

                ' objChamfer is not re-created for each chamfer either, so a missing attribute
                ' keeps what an earlier chamfer set.
                For Each xsectnode In PortNodes
                    If xsectnode.Attributes.GetNamedItem("FaceName") IsNot Nothing Then
                        objChamfer.FaceName = xsectnode.Attributes.GetNamedItem("FaceName").InnerText
                    End If
                    If xsectnode.Attributes.GetNamedItem("NormalX") IsNot Nothing Then
                        objChamfer.NormalVector.X = xsectnode.Attributes.GetNamedItem("NormalX").InnerText
                    End If
                    If xsectnode.Attributes.GetNamedItem("NormalY") IsNot Nothing Then
                        objChamfer.NormalVector.Y = xsectnode.Attributes.GetNamedItem("NormalY").InnerText
                    End If
                    If xsectnode.Attributes.GetNamedItem("NormalZ") IsNot Nothing Then
                        objChamfer.NormalVector.Z = xsectnode.Attributes.GetNamedItem("NormalZ").InnerText
                    End If
                    If xsectnode.Attributes.GetNamedItem("bbMinX") IsNot Nothing Then
                        objChamfer.BoundingBoxMinPoint.X = xsectnode.Attributes.GetNamedItem("bbMinX").InnerText
                    End If
                    If xsectnode.Attributes.GetNamedItem("bbMinY") IsNot Nothing Then
                        objChamfer.BoundingBoxMinPoint.Y = xsectnode.Attributes.GetNamedItem("bbMinY").InnerText
                    End If
                    If xsectnode.Attributes.GetNamedItem("bbMinZ") IsNot Nothing Then
                        objChamfer.BoundingBoxMinPoint.Z = xsectnode.Attributes.GetNamedItem("bbMinZ").InnerText
                    End If
                    If xsectnode.Attributes.GetNamedItem("bbMaxX") IsNot Nothing Then
                        objChamfer.BoundingBoxMaxPoint.X = xsectnode.Attributes.GetNamedItem("bbMaxX").InnerText
                    End If
                    If xsectnode.Attributes.GetNamedItem("bbMaxY") IsNot Nothing Then
                        objChamfer.BoundingBoxMaxPoint.Y = xsectnode.Attributes.GetNamedItem("bbMaxY").InnerText
                    End If
                    If xsectnode.Attributes.GetNamedItem("bbMaxZ") IsNot Nothing Then
                        objChamfer.BoundingBoxMaxPoint.Z = xsectnode.Attributes.GetNamedItem("bbMaxZ").InnerText
                    End If
                    If xsectnode.Attributes.GetNamedItem("ChamferType") IsNot Nothing Then
                        ' ChamferType, both distances and the angle are assigned from raw text,
                        ' like the vectors around them.
                        objChamfer.ChamferType = xsectnode.Attributes.GetNamedItem("ChamferType").InnerText
                    End If
                    ' Distance1 goes with DirectionVector1, and Distance2 with DirectionVector2
                    ' below.
                    If xsectnode.Attributes.GetNamedItem("Distance1") IsNot Nothing Then
                        objChamfer.Distance1 = xsectnode.Attributes.GetNamedItem("Distance1").InnerText
                    End If
                    If xsectnode.Attributes.GetNamedItem("DirectionVector1X") IsNot Nothing Then
                        objChamfer.DirectionVector1.X = xsectnode.Attributes.GetNamedItem("DirectionVector1X").InnerText
                    End If
                    If xsectnode.Attributes.GetNamedItem("DirectionVector1Y") IsNot Nothing Then
                        objChamfer.DirectionVector1.Y = xsectnode.Attributes.GetNamedItem("DirectionVector1Y").InnerText
                    End If
                    If xsectnode.Attributes.GetNamedItem("DirectionVector1Z") IsNot Nothing Then
                        objChamfer.DirectionVector1.Z = xsectnode.Attributes.GetNamedItem("DirectionVector1Z").InnerText
                    End If
                    If xsectnode.Attributes.GetNamedItem("Distance2") IsNot Nothing Then
                        objChamfer.Distance2 = xsectnode.Attributes.GetNamedItem("Distance2").InnerText
                    End If
                    If xsectnode.Attributes.GetNamedItem("DirectionVector2X") IsNot Nothing Then
                        objChamfer.DirectionVector2.X = xsectnode.Attributes.GetNamedItem("DirectionVector2X").InnerText
                    End If
                    If xsectnode.Attributes.GetNamedItem("DirectionVector2Y") IsNot Nothing Then
                        objChamfer.DirectionVector2.Y = xsectnode.Attributes.GetNamedItem("DirectionVector2Y").InnerText
                    End If
                    If xsectnode.Attributes.GetNamedItem("DirectionVector2Z") IsNot Nothing Then
                        objChamfer.DirectionVector2.Z = xsectnode.Attributes.GetNamedItem("DirectionVector2Z").InnerText
                    End If
                    If xsectnode.Attributes.GetNamedItem("Angle") IsNot Nothing Then
                        objChamfer.Angle = xsectnode.Attributes.GetNamedItem("Angle").InnerText
                    End If
                    ' The chamfer is tagged and passed on in the same way as a rectangular cutout.
                    objcv.FeatureType = vmCutoutType.Chamfer
                    objcv.Feature = objChamfer
                    AddCutout(objcv)
                Next
            End If

        End If

#End Region

        ' Reached for every MANIFOLD root, even when net errors were recorded.
        ReadFromXmlDoc = True

        ' xmlDoc is passed ByVal, so this only drops the local reference. The caller's document is
        ' unaffected.
        xmlDoc = Nothing
        ' These assignments only release local references, and the objects already handed to the
        ' Add routines are left as they are.
        CavityNode = Nothing
        PortNodes = Nothing
        PortNode = Nothing
        nodLstCurrent = Nothing
        cltn_EmbossNodes = Nothing
        EmbossNode = Nothing
        ValveElem = Nothing
        FootPrintNode = Nothing

    End Function

#End Region


End Class
