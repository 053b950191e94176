' Loads a manifold's settings from an XML root element into the class's fields.
' ReadManifoldProperties reads the root's own attributes first. It then reads the
' Manifold_Properties child and its nested Slenderness_Ratio, Design_Units, Dimensions,
' Wall_Thickness, Cost_Factor, Face_Properties and Title_Block_Info elements, turning numeric text
' into numbers with ReadDoubleValueFromXML or CType. Finally it passes the same root to
' ReadManifoldQuoteInfo and ReadProjectDetails. Error handling changes along the way: the early
' reads have no handler, the optional sub-element lookups clear their errors, and the face and
' title reads end in a handler that appends the message to StrErrorMessage instead of throwing.
Option Strict Off
Option Explicit On

Imports PrideLia
Imports System.Xml
Imports System.Math
Imports System.IO
Imports System.Runtime.InteropServices

Partial Public Class Manifold

    ''' <summary>
    ''' Missing string attributes are mostly reset to empty, so loading a second document does not
    ''' keep the first one's text. Missing numeric attributes leave their field untouched.
    ''' ThreadedPlugType, ExpanderPlugType and the wall Free1 to Free3 texts also keep their old
    ''' values when absent. Before the first On Error statement runs, no handler is active, so an
    ''' exception there leaves this method and reaches the caller.
    ''' </summary>
    Private Sub ReadManifoldProperties(ByVal root As XmlElement)

        ' Stays Nothing when the root has no Manifold_Properties child. The later SelectSingleNode
        ' calls on it are wrapped in resume-next blocks so that case does not throw.
        Dim manifoldProperties As XmlNode
        ' Assigned only when manifoldProperties exists. Otherwise it remains Nothing and the title
        ' block section is skipped.
        Dim cItem As XmlNode

        ' Each root attribute follows the same pattern: take its InnerText when present, otherwise
        ' store an empty string.
        If Not root.Attributes.GetNamedItem("Manifold_Name") Is Nothing Then
            mvarManifoldName = root.Attributes.GetNamedItem("Manifold_Name").InnerText
        Else
            mvarManifoldName = ""
        End If

        If Not root.Attributes.GetNamedItem("VEST_XML_Version") Is Nothing Then
            mvarVESTXMLVersion = root.Attributes.GetNamedItem("VEST_XML_Version").InnerText
        Else
            mvarVESTXMLVersion = ""
        End If

        If Not root.Attributes.GetNamedItem("Manifold_State") Is Nothing Then
            mvarManifoldState = root.Attributes.GetNamedItem("Manifold_State").InnerText
        Else
            mvarManifoldState = ""
        End If

        If Not root.Attributes.GetNamedItem("Manifold_ProjectID") Is Nothing Then
            mvarManifoldProjectID = root.Attributes.GetNamedItem("Manifold_ProjectID").InnerText
        Else
            mvarManifoldProjectID = ""
        End If

        If Not root.Attributes.GetNamedItem("DecimalSymbol_For_OutPut") Is Nothing Then
            mvarDecimalSeparatorForOutPut = root.Attributes.GetNamedItem("DecimalSymbol_For_OutPut").InnerText
        Else
            mvarDecimalSeparatorForOutPut = ""
        End If

        If Not root.Attributes.GetNamedItem("NumberFormatInfo") Is Nothing Then
            ' The NumberFormatInfo, RegionCode and RegionalDecimalSeperator values are stored
            ' before the first ReadDoubleValueFromXML call in this method.
            NumberGroupAndDecimalSeparator = root.Attributes.GetNamedItem("NumberFormatInfo").InnerText
        Else
            NumberGroupAndDecimalSeparator = ""
        End If

        If Not root.Attributes.GetNamedItem("RegionCode") Is Nothing Then
            RegionCode = root.Attributes.GetNamedItem("RegionCode").InnerText
        Else
            RegionCode = ""
        End If

        If Not root.Attributes.GetNamedItem("RegionalDecimalSeperator") Is Nothing Then
            RegionalDecimalSeperator = root.Attributes.GetNamedItem("RegionalDecimalSeperator").InnerText
        Else
            RegionalDecimalSeperator = ""
        End If

        ' The relative XPath matches only a direct child of root. When that child is missing, the
        ' whole block below is skipped, and its string fields keep whatever they held before
        ' rather than being reset to empty.
        manifoldProperties = root.SelectSingleNode("Manifold_Properties")

        If Not manifoldProperties Is Nothing Then

            If Not manifoldProperties.Attributes.GetNamedItem("Manifold_Material") Is Nothing Then
                mvarBlockMaterial = manifoldProperties.Attributes.GetNamedItem("Manifold_Material").InnerText
            Else
                mvarBlockMaterial = ""
            End If
            ' Called with the same Manifold_Properties node after the material name has been
            ' stored and before the remaining attributes are read.
            Call ReadMaterialPropertiesFromXMLNode(manifoldProperties)

            If Not manifoldProperties.Attributes.GetNamedItem("Mounting_Face") Is Nothing Then
                mvarMountingFace = manifoldProperties.Attributes.GetNamedItem("Mounting_Face").InnerText
            Else
                mvarMountingFace = ""
            End If
            If Not manifoldProperties.Attributes.GetNamedItem("Application_Name") Is Nothing Then
                mvarApplicationName = manifoldProperties.Attributes.GetNamedItem("Application_Name").InnerText
            Else
                mvarApplicationName = ""
            End If

            If Not manifoldProperties.Attributes.GetNamedItem("Application_Version") Is Nothing Then
                mvarApplicationVersion = manifoldProperties.Attributes.GetNamedItem("Application_Version").InnerText
            Else
                mvarApplicationVersion = ""
            End If

            If Not manifoldProperties.Attributes.GetNamedItem("Part_No") Is Nothing Then
                mvarPartNo = manifoldProperties.Attributes.GetNamedItem("Part_No").InnerText
            Else
                mvarPartNo = ""
            End If
            If Not manifoldProperties.Attributes.GetNamedItem("Revision") Is Nothing Then
                mvarRevision = manifoldProperties.Attributes.GetNamedItem("Revision").InnerText
            Else
                mvarRevision = ""
            End If

            If Not manifoldProperties.Attributes.GetNamedItem("ItemID") Is Nothing Then
                mvarItemID = manifoldProperties.Attributes.GetNamedItem("ItemID").InnerText
            Else
                mvarItemID = ""
            End If

            If Not manifoldProperties.Attributes.GetNamedItem("Release_Date") Is Nothing Then
                mvarReleaseDate = manifoldProperties.Attributes.GetNamedItem("Release_Date").InnerText
            Else
                mvarReleaseDate = ""
            End If
            If Not manifoldProperties.Attributes.GetNamedItem("Written_By") Is Nothing Then
                mvarWrittenBy = manifoldProperties.Attributes.GetNamedItem("Written_By").InnerText
            Else
                mvarWrittenBy = ""
            End If
            If Not manifoldProperties.Attributes.GetNamedItem("Stock_Size") Is Nothing Then
                mvarStockSize = manifoldProperties.Attributes.GetNamedItem("Stock_Size").InnerText
            Else
                mvarStockSize = ""
            End If
            If Not manifoldProperties.Attributes.GetNamedItem("Customer") Is Nothing Then
                mvarCustomer = manifoldProperties.Attributes.GetNamedItem("Customer").InnerText
            Else
                mvarCustomer = ""
            End If
            If Not manifoldProperties.Attributes.GetNamedItem("Customer_Part_No") Is Nothing Then
                mvarCustPartNo = manifoldProperties.Attributes.GetNamedItem("Customer_Part_No").InnerText
            Else
                mvarCustPartNo = ""
            End If
            If Not manifoldProperties.Attributes.GetNamedItem("Assembly_Part_No") Is Nothing Then
                mvarAssyPartNo = manifoldProperties.Attributes.GetNamedItem("Assembly_Part_No").InnerText
            Else
                mvarAssyPartNo = ""
            End If
            If Not manifoldProperties.Attributes.GetNamedItem("Reference") Is Nothing Then
                mvarReference = manifoldProperties.Attributes.GetNamedItem("Reference").InnerText
            Else
                mvarReference = ""
            End If

            'Read the property List from the XML
            If Not manifoldProperties.Attributes.GetNamedItem("Property1") Is Nothing Then
                ' Property1 to Property5 are free text. An attribute that is missing clears the
                ' matching field to empty.
                mvarProperty1 = manifoldProperties.Attributes.GetNamedItem("Property1").InnerText
            Else
                mvarProperty1 = ""
            End If

            If Not manifoldProperties.Attributes.GetNamedItem("Property2") Is Nothing Then
                mvarProperty2 = manifoldProperties.Attributes.GetNamedItem("Property2").InnerText
            Else
                mvarProperty2 = ""
            End If

            If Not manifoldProperties.Attributes.GetNamedItem("Property3") Is Nothing Then
                mvarProperty3 = manifoldProperties.Attributes.GetNamedItem("Property3").InnerText
            Else
                mvarProperty3 = ""
            End If

            If Not manifoldProperties.Attributes.GetNamedItem("Property4") Is Nothing Then
                mvarProperty4 = manifoldProperties.Attributes.GetNamedItem("Property4").InnerText
            Else
                mvarProperty4 = ""
            End If

            If Not manifoldProperties.Attributes.GetNamedItem("Property5") Is Nothing Then
                mvarProperty5 = manifoldProperties.Attributes.GetNamedItem("Property5").InnerText
            Else
                mvarProperty5 = ""
            End If

            'Schematic Properties
            If Not manifoldProperties.Attributes.GetNamedItem("Schematic_File_Name") Is Nothing Then
                mvarSchematicFile = manifoldProperties.Attributes.GetNamedItem("Schematic_File_Name").InnerText
            Else
                mvarSchematicFile = ""
            End If
            If Not manifoldProperties.Attributes.GetNamedItem("No_Of_Axis") Is Nothing Then
                mvarNoOfAxis = manifoldProperties.Attributes.GetNamedItem("No_Of_Axis").InnerText
            Else
                mvarNoOfAxis = ""
            End If

            If Not manifoldProperties.Attributes.GetNamedItem("MaterialXSectionListName") Is Nothing Then
                mvarMaterialXSectionListName = manifoldProperties.Attributes.GetNamedItem("MaterialXSectionListName").InnerText
            Else
                mvarMaterialXSectionListName = ""
            End If

            If Not manifoldProperties.Attributes.GetNamedItem("XDrillLibraryName") Is Nothing Then
                mvarXDrillLibraryName = manifoldProperties.Attributes.GetNamedItem("XDrillLibraryName").InnerText
            Else
                mvarXDrillLibraryName = ""
            End If

            If Not manifoldProperties.Attributes.GetNamedItem("DrillDiaListName") Is Nothing Then
                mvarDrillDiaListName = manifoldProperties.Attributes.GetNamedItem("DrillDiaListName").InnerText
            Else
                mvarDrillDiaListName = ""
            End If

            If Not manifoldProperties.Attributes.GetNamedItem("NoOfComponentCartridges") Is Nothing Then
                ' CType converts the text to a Short using Visual Basic rules. "12" gives 12, and
                ' "2.5" rounds to even and gives 2. Empty or non-numeric text, or a value above
                ' 32767, throws. Because no handler is active yet, that exception reaches the
                ' caller and nothing after this point is read.
                mvarNoOfComponentCartridges = CType(manifoldProperties.Attributes.GetNamedItem("NoOfComponentCartridges").InnerText, Short)
            End If

            If Not manifoldProperties.Attributes.GetNamedItem("NoOfOrificePlugs") Is Nothing Then
                mvarNoOfOrificePlugs = CType(manifoldProperties.Attributes.GetNamedItem("NoOfOrificePlugs").InnerText, Short)
            End If

            If Not manifoldProperties.Attributes.GetNamedItem("NoOfComponentPatterns") Is Nothing Then
                mvarNoOfComponentPatterns = CType(manifoldProperties.Attributes.GetNamedItem("NoOfComponentPatterns").InnerText, Short)
            End If

            If Not manifoldProperties.Attributes.GetNamedItem("NoOfExternalPorts") Is Nothing Then
                mvarNoOfExternalPorts = CType(manifoldProperties.Attributes.GetNamedItem("NoOfExternalPorts").InnerText, Short)
            End If

            If Not manifoldProperties.Attributes.GetNamedItem("NoOfExternalPortFlanges") Is Nothing Then
                mvarNoOfExternalPortFlanges = CType(manifoldProperties.Attributes.GetNamedItem("NoOfExternalPortFlanges").InnerText, Short)
            End If

            If Not manifoldProperties.Attributes.GetNamedItem("DesignSize") Is Nothing Then
                ' DesignSize, CavitySinkIncrement and TestingRequired pass their text straight to
                ' ReadDoubleValueFromXML with no empty-text check. The MaxBeta values below do
                ' check for empty text.
                mvarDesignSize = ReadDoubleValueFromXML(manifoldProperties.Attributes.GetNamedItem("DesignSize").InnerText)
            End If

            If Not manifoldProperties.Attributes.GetNamedItem("CavitySinkIncrement") Is Nothing Then
                mvarCavitySinkIncrement = ReadDoubleValueFromXML(manifoldProperties.Attributes.GetNamedItem("CavitySinkIncrement").InnerText)
            End If
            If Not manifoldProperties.Attributes.GetNamedItem("TestingRequired") Is Nothing Then
                mvarTestingRequired = ReadDoubleValueFromXML(manifoldProperties.Attributes.GetNamedItem("TestingRequired").InnerText)
            End If
            If Not manifoldProperties.Attributes.GetNamedItem("MaxBetaForDrill") Is Nothing Then
                ' An attribute that is present but exactly empty becomes 0 instead of being
                ' parsed. Text holding only spaces is not equal to "" and still goes to
                ' ReadDoubleValueFromXML. An absent attribute leaves the field as it was.
                If manifoldProperties.Attributes.GetNamedItem("MaxBetaForDrill").InnerText = "" Then
                    mvarMaxBetaForDrill = 0
                Else
                    mvarMaxBetaForDrill = CType(ReadDoubleValueFromXML(manifoldProperties.Attributes.GetNamedItem("MaxBetaForDrill").InnerText), Double)
                End If
            End If
            If Not manifoldProperties.Attributes.GetNamedItem("MaxBetaForPort") Is Nothing Then
                If manifoldProperties.Attributes.GetNamedItem("MaxBetaForPort").InnerText = "" Then
                    mvarMaxBetaForPort = 0
                Else
                    mvarMaxBetaForPort = ReadDoubleValueFromXML(manifoldProperties.Attributes.GetNamedItem("MaxBetaForPort").InnerText)
                End If
            End If


            If Not manifoldProperties.Attributes.GetNamedItem("ThreadedPlugType") Is Nothing Then
                ' The two plug types have no Else branch, so a document without these attributes
                ' keeps the values from an earlier load.
                mvarThreadedPlugType = manifoldProperties.Attributes.GetNamedItem("ThreadedPlugType").InnerText
            End If

            If Not manifoldProperties.Attributes.GetNamedItem("ExpanderPlugType") Is Nothing Then
                mvarExpanderPlugType = manifoldProperties.Attributes.GetNamedItem("ExpanderPlugType").InnerText
            End If

            If Not manifoldProperties.Attributes.GetNamedItem("ParentPartNumber") Is Nothing Then
                mvarParentPartNumber = manifoldProperties.Attributes.GetNamedItem("ParentPartNumber").InnerText
            Else
                mvarParentPartNumber = ""
            End If
            If Not manifoldProperties.Attributes.GetNamedItem("QuoteNumber") Is Nothing Then
                mvarQuoteNumber = manifoldProperties.Attributes.GetNamedItem("QuoteNumber").InnerText
            Else
                mvarQuoteNumber = ""
            End If
            If Not manifoldProperties.Attributes.GetNamedItem("OrderNumber") Is Nothing Then
                mvarOrderNumber = manifoldProperties.Attributes.GetNamedItem("OrderNumber").InnerText
            Else
                mvarOrderNumber = ""
            End If
        End If 'Manifold properties
        'Design Properties
        On Error Resume Next
        'Reading SlendernessRatio information from XML file

        Dim SlenderNode, cNode As XmlNode
        ' If manifoldProperties is Nothing, this call throws. The resume-next block swallows the
        ' error, the assignment never happens, and SlenderNode stays Nothing, so the section below
        ' is skipped.
        SlenderNode = manifoldProperties.SelectSingleNode("Slenderness_Ratio")
        If Err.Number Then
            Err.Clear()
        End If
        On Error GoTo 0

        If Not SlenderNode Is Nothing Then
            ' Slenderness ratios are taken by position: the first child node gives ratio 1 and the
            ' second gives ratio 2. Swapping them in the XML swaps the ranges. The first child must
            ' exist and must be an element with attributes.
            cNode = SlenderNode.ChildNodes(0)

            ' All three slenderness attributes for the first range are optional. A missing one
            ' leaves its field unchanged, so a node with only Value keeps the previous diameter
            ' limits.
            If Not cNode.Attributes.GetNamedItem("Value") Is Nothing Then
                mvarSlendernessRatio1 = ReadDoubleValueFromXML(cNode.Attributes.GetNamedItem("Value").InnerText)
            End If
            If Not cNode.Attributes.GetNamedItem("Diameter_GreaterThan") Is Nothing Then
                mvarSR1LowerLimit = ReadDoubleValueFromXML(cNode.Attributes.GetNamedItem("Diameter_GreaterThan").InnerText)
            End If
            If Not cNode.Attributes.GetNamedItem("Diameter_LessThanOrEqualTo") Is Nothing Then
                mvarSR1UpperLimit = ReadDoubleValueFromXML(cNode.Attributes.GetNamedItem("Diameter_LessThanOrEqualTo").InnerText)
            End If
            ' With only one child, the indexer returns Nothing, and the guard leaves the ratio 2
            ' fields untouched. The Attributes check also skips a non-element second child, such
            ' as a text or comment node, which has no attributes.
            cNode = SlenderNode.ChildNodes(1)
            If Not cNode Is Nothing AndAlso Not cNode.Attributes Is Nothing Then
                If Not cNode.Attributes.GetNamedItem("Value") Is Nothing Then
                    mvarSlendernessRatio2 = ReadDoubleValueFromXML(cNode.Attributes.GetNamedItem("Value").InnerText)
                End If
                If Not cNode.Attributes.GetNamedItem("Diameter_GreaterThan") Is Nothing Then
                    mvarSR2LowerLimit = ReadDoubleValueFromXML(cNode.Attributes.GetNamedItem("Diameter_GreaterThan").InnerText)
                End If
                If Not cNode.Attributes.GetNamedItem("Diameter_LessThanOrEqualTo") Is Nothing Then
                    mvarSR2UpperLimit = ReadDoubleValueFromXML(cNode.Attributes.GetNamedItem("Diameter_LessThanOrEqualTo").InnerText)
                End If
            End If

        End If

        'Reading Design unit from XML files
        On Error Resume Next
        ' SlenderNode is reused as a general holder for each optional sub-element in turn, so each
        ' lookup overwrites the previous one. The same error-clearing wrapper as the slenderness
        ' lookup keeps a missing manifoldProperties from throwing.
        SlenderNode = manifoldProperties.SelectSingleNode("Design_Units")
        If Err.Number Then
            Err.Clear()
        End If
        On Error GoTo 0
        ' When Design_Units exists, a missing unit attribute clears that unit to empty. When the
        ' element itself is missing, all three units keep their earlier values.
        If Not SlenderNode Is Nothing Then
            If Not SlenderNode.Attributes.GetNamedItem("Length") Is Nothing Then
                mvarLengthUnit = SlenderNode.Attributes.GetNamedItem("Length").InnerText
            Else
                mvarLengthUnit = ""
            End If
            If Not SlenderNode.Attributes.GetNamedItem("Pressure") Is Nothing Then
                mvarPressureUnit = SlenderNode.Attributes.GetNamedItem("Pressure").InnerText
            Else
                mvarPressureUnit = ""
            End If
            If Not SlenderNode.Attributes.GetNamedItem("Flow") Is Nothing Then
                mvarFlowUnit = SlenderNode.Attributes.GetNamedItem("Flow").InnerText
            Else
                mvarFlowUnit = ""
            End If
        End If

        'Reading Manifold Dimension  and Wall Thickness 
        On Error Resume Next
        SlenderNode = manifoldProperties.SelectSingleNode("Dimensions")
        If Err.Number Then
            Err.Clear()
        End If
        On Error GoTo 0
        If Not SlenderNode Is Nothing Then
            ' Length, Width and Height are parsed without an empty check. The three machining
            ' allowances below map empty text to 0, as the MaxBeta values do.
            If Not SlenderNode.Attributes.GetNamedItem("Length") Is Nothing Then
                mvarBlockLength = ReadDoubleValueFromXML(SlenderNode.Attributes.GetNamedItem("Length").InnerText)
            End If
            If Not SlenderNode.Attributes.GetNamedItem("Width") Is Nothing Then
                mvarBlockWidth = ReadDoubleValueFromXML(SlenderNode.Attributes.GetNamedItem("Width").InnerText)
            End If
            If Not SlenderNode.Attributes.GetNamedItem("Height") Is Nothing Then
                mvarBlockHeight = ReadDoubleValueFromXML(SlenderNode.Attributes.GetNamedItem("Height").InnerText)
            End If
            If Not SlenderNode.Attributes.GetNamedItem("Length_Machining_Allowance") Is Nothing Then
                If SlenderNode.Attributes.GetNamedItem("Length_Machining_Allowance").InnerText = "" Then
                    mvarMachiningAllowanceLength = 0
                Else
                    mvarMachiningAllowanceLength = CType(ReadDoubleValueFromXML(SlenderNode.Attributes.GetNamedItem("Length_Machining_Allowance").InnerText), Double)
                End If
            End If
            If Not SlenderNode.Attributes.GetNamedItem("Width_Machining_Allowance") Is Nothing Then
                If SlenderNode.Attributes.GetNamedItem("Width_Machining_Allowance").InnerText = "" Then
                    mvarMachiningAllowanceWidth = 0
                Else
                    mvarMachiningAllowanceWidth = CType(ReadDoubleValueFromXML(SlenderNode.Attributes.GetNamedItem("Width_Machining_Allowance").InnerText), Double)
                End If
            End If
            If Not SlenderNode.Attributes.GetNamedItem("Height_Machining_Allowance") Is Nothing Then
                If SlenderNode.Attributes.GetNamedItem("Height_Machining_Allowance").InnerText = "" Then
                    mvarMachiningAllowanceHeight = 0
                Else
                    mvarMachiningAllowanceHeight = CType(ReadDoubleValueFromXML(SlenderNode.Attributes.GetNamedItem("Height_Machining_Allowance").InnerText), Double)
                End If
            End If
        End If

        On Error Resume Next
        ' This block has no On Error GoTo 0 after it, so resume-next stays in effect through the
        ' Wall_Thickness and Cost_Factor reads. Any statement there that raises an error is
        ' skipped, its field keeps its earlier value, and execution carries on until the face
        ' section installs ErrHandler.
        SlenderNode = manifoldProperties.SelectSingleNode("Wall_Thickness")
        If Err.Number Then
            Err.Clear()
        End If


        ' Inside_Block, Block_Surface, Nose_Clearance and AngleHole_Clearance map empty text to 0.
        ' Nose_To_Side_Port falls back to a unit-dependent default instead.
        If Not SlenderNode Is Nothing Then
            If Not SlenderNode.Attributes.GetNamedItem("Inside_Block") Is Nothing Then
                If SlenderNode.Attributes.GetNamedItem("Inside_Block").InnerText = "" Then
                    mvarMCAllwInnerBlockThick = 0
                Else
                    mvarMCAllwInnerBlockThick = ReadDoubleValueFromXML(SlenderNode.Attributes.GetNamedItem("Inside_Block").InnerText)
                End If
            End If
            If Not SlenderNode.Attributes.GetNamedItem("Block_Surface") Is Nothing Then
                If SlenderNode.Attributes.GetNamedItem("Block_Surface").InnerText = "" Then
                    mvarMCAllwSurfaceThick = 0
                Else
                    mvarMCAllwSurfaceThick = ReadDoubleValueFromXML(SlenderNode.Attributes.GetNamedItem("Block_Surface").InnerText)
                End If
            End If
            If Not SlenderNode.Attributes.GetNamedItem("Nose_Clearance") Is Nothing Then
                If SlenderNode.Attributes.GetNamedItem("Nose_Clearance").InnerText = "" Then
                    mvarNoseClearance = 0
                Else
                    mvarNoseClearance = ReadDoubleValueFromXML(SlenderNode.Attributes.GetNamedItem("Nose_Clearance").InnerText)
                End If

            End If

            If Not SlenderNode.Attributes.GetNamedItem("Nose_To_Side_Port") Is Nothing Then
                If SlenderNode.Attributes.GetNamedItem("Nose_To_Side_Port").InnerText = "" Then
                    ' UCase makes the comparison case-insensitive, so "mm" and "MM" both give 1.
                    ' Any other LengthUnit, including an empty one, gives 0.03. This fallback
                    ' applies only when the attribute is present but empty. An absent attribute
                    ' leaves the field unchanged.
                    If UCase(LengthUnit) = "MM" Then
                        mvarNoseToSidePortClearance = 1
                    Else
                        mvarNoseToSidePortClearance = 0.03
                    End If
                Else
                    mvarNoseToSidePortClearance = ReadDoubleValueFromXML(SlenderNode.Attributes.GetNamedItem("Nose_To_Side_Port").InnerText)
                End If
            End If

            If Not SlenderNode.Attributes.GetNamedItem("In_Same_Net") Is Nothing Then
                ' In_Same_Net has no empty-text branch, unlike the clearances around it.
                mvarWallSameNet = ReadDoubleValueFromXML(SlenderNode.Attributes.GetNamedItem("In_Same_Net").InnerText)
            End If
            If Not SlenderNode.Attributes.GetNamedItem("AngleHole_Clearance") Is Nothing Then
                If SlenderNode.Attributes.GetNamedItem("AngleHole_Clearance").InnerText = "" Then
                    mvarAngleHole_Clearance = 0
                Else
                    mvarAngleHole_Clearance = ReadDoubleValueFromXML(SlenderNode.Attributes.GetNamedItem("AngleHole_Clearance").InnerText)
                End If
            End If

            ' Free1 to Free3 are kept as raw text with no numeric parsing.
            If Not SlenderNode.Attributes.GetNamedItem("Free1") Is Nothing Then
                mvarWallFree1 = SlenderNode.Attributes.GetNamedItem("Free1").InnerText
            End If

            If Not SlenderNode.Attributes.GetNamedItem("Free2") Is Nothing Then
                mvarWallFree2 = SlenderNode.Attributes.GetNamedItem("Free2").InnerText
            End If

            If Not SlenderNode.Attributes.GetNamedItem("Free3") Is Nothing Then
                mvarWallFree3 = SlenderNode.Attributes.GetNamedItem("Free3").InnerText
            End If

        End If

        'Reading Cost factor
        On Error Resume Next
        SlenderNode = manifoldProperties.SelectSingleNode("Cost_Factor")
        If Err.Number Then
            Err.Clear()
        End If


        If Not SlenderNode Is Nothing Then
            ' Both cost factors follow the same rule: empty text gives 0, other text is parsed,
            ' and a missing attribute leaves the field unchanged.
            If Not SlenderNode.Attributes.GetNamedItem("Block_Size") Is Nothing Then
                If SlenderNode.Attributes.GetNamedItem("Block_Size").InnerText = "" Then
                    mvarCostFactorBlockSize = 0
                Else
                    mvarCostFactorBlockSize = CType(ReadDoubleValueFromXML(SlenderNode.Attributes.GetNamedItem("Block_Size").InnerText), Double)
                End If
            End If
            If Not SlenderNode.Attributes.GetNamedItem("Drill_Length") Is Nothing Then
                If SlenderNode.Attributes.GetNamedItem("Drill_Length").InnerText = "" Then
                    mvarCostFactorDrillLength = 0
                Else
                    mvarCostFactorDrillLength = CType(ReadDoubleValueFromXML(SlenderNode.Attributes.GetNamedItem("Drill_Length").InnerText), Double)
                End If
            End If
        End If

        ' From here on, any error jumps to ErrHandler, which adds it to StrErrorMessage and ends
        ' the method. Face properties read before the failure stay set, and the title block,
        ' ReadManifoldQuoteInfo and ReadProjectDetails are skipped.
        On Error GoTo ErrHandler

        'Reading face Properties (Distance1, Distance2, Distance3, Distance4, Free of valves, Free of ports, Flush)
        Dim FacePropertiesNode As XmlNode
        ' FacePropertiesNode is declared without a value, so it is Nothing whenever
        ' manifoldProperties is missing or has no Face_Properties child.
        Dim FacePropertyList As XmlNodeList
        Dim FacePropertyNode As XmlNode
        Dim FaceCounter As Short
        ' KK holds the pieces of a distance attribute split on ";". Only the first two pieces are
        ' used.
        Dim KK() As String
        ' When manifoldProperties is Nothing, this call is skipped and no face properties are
        ' read.
        If Not manifoldProperties Is Nothing Then FacePropertiesNode = manifoldProperties.SelectSingleNode("Face_Properties")
        If Not FacePropertiesNode Is Nothing Then
            FacePropertyList = FacePropertiesNode.SelectNodes("Face")
            ' With Option Strict Off, a non-zero count is treated as True, so the loop runs only
            ' when at least one direct Face child exists.
            If FacePropertyList.Count() Then
                ' FaceCounter is the key passed to every face setter. It starts at 1 and doubles
                ' after each Face element, so the first four faces are keyed 1, 2, 4 and 8 in
                ' document order. Reordering Face elements therefore changes which key each face's
                ' settings are stored under.
                FaceCounter = 1
                For Each FacePropertyNode In FacePropertyList
                    If Not FacePropertyNode.Attributes.GetNamedItem("Face_Distance1") Is Nothing Then
                        ' The text before the first ";" is kept as written, and the text after it
                        ' is parsed and joined back as a number. For example, "Top;12.5" becomes
                        ' "Top;" followed by the parsed value. "A;1;2" keeps only "A;1". Text with
                        ' no ";" leaves pp empty, and the setter receives an empty string.
                        KK = FacePropertyNode.Attributes.GetNamedItem("Face_Distance1").InnerText.ToString.Split(";")
                        Dim pp As String = String.Empty
                        If KK.GetUpperBound(0) > 0 Then
                            pp = KK(0) & ";" & ReadDoubleValueFromXML(KK(1))
                        End If
                        SetFaceDistance1(FaceCounter, pp)
                    End If
                    If Not FacePropertyNode.Attributes.GetNamedItem("Face_Distance2") Is Nothing Then
                        KK = FacePropertyNode.Attributes.GetNamedItem("Face_Distance2").InnerText.ToString.Split(";")
                        Dim pp As String = String.Empty
                        If KK.GetUpperBound(0) > 0 Then
                            pp = KK(0) & ";" & ReadDoubleValueFromXML(KK(1))
                        End If
                        SetFaceDistance2(FaceCounter, pp)
                    End If

                    If Not FacePropertyNode.Attributes.GetNamedItem("Face_Distance3") Is Nothing Then

                        KK = FacePropertyNode.Attributes.GetNamedItem("Face_Distance3").InnerText.ToString.Split(";")
                        Dim pp As String = String.Empty
                        If KK.GetUpperBound(0) > 0 Then
                            pp = KK(0) & ";" & ReadDoubleValueFromXML(KK(1))
                        End If
                        SetFaceDistance3(FaceCounter, pp)
                    End If
                    If Not FacePropertyNode.Attributes.GetNamedItem("Face_Distance4") Is Nothing Then

                        KK = FacePropertyNode.Attributes.GetNamedItem("Face_Distance4").InnerText.ToString.Split(";")
                        Dim pp As String = String.Empty
                        If KK.GetUpperBound(0) > 0 Then
                            pp = KK(0) & ";" & ReadDoubleValueFromXML(KK(1))
                        End If
                        SetFaceDistance4(FaceCounter, pp)
                    End If
                    If Not FacePropertyNode.Attributes.GetNamedItem("Is_Free_Of_Valves") Is Nothing Then
                        If FacePropertyNode.Attributes.GetNamedItem("Is_Free_Of_Valves").InnerText <> "" Then
                            ' CBool accepts "True" or "False" in any case, and numeric text such
                            ' as "1" (True) or "0" (False). Other text, such as "yes", raises an
                            ' error that jumps to ErrHandler. Empty text is treated as False
                            ' rather than converted.
                            SetIsFaceFreeOfValves(FaceCounter, CBool(FacePropertyNode.Attributes.GetNamedItem("Is_Free_Of_Valves").InnerText))
                        Else
                            SetIsFaceFreeOfValves(FaceCounter, False)
                        End If

                    End If
                    If Not FacePropertyNode.Attributes.GetNamedItem("Is_Free_Of_Ports") Is Nothing Then
                        If FacePropertyNode.Attributes.GetNamedItem("Is_Free_Of_Ports").InnerText <> "" Then
                            SetIsFaceFreeOfPorts(FaceCounter, CBool(FacePropertyNode.Attributes.GetNamedItem("Is_Free_Of_Ports").InnerText))
                        Else
                            SetIsFaceFreeOfPorts(FaceCounter, False)
                        End If

                    End If
                    If Not FacePropertyNode.Attributes.GetNamedItem("Is_Flush") Is Nothing Then
                        If FacePropertyNode.Attributes.GetNamedItem("Is_Flush").InnerText <> "" Then
                            SetIsFlush(FaceCounter, CBool(FacePropertyNode.Attributes.GetNamedItem("Is_Flush").InnerText))
                        Else
                            SetIsFlush(FaceCounter, False)
                        End If

                    End If

                    ' Doubling happens even for a Face with none of the recognised attributes, so
                    ' an empty Face element still takes up a key.
                    FaceCounter = FaceCounter * 2

                Next
            End If
        End If


        'Reading title block information
        If Not manifoldProperties Is Nothing Then cItem = manifoldProperties.SelectSingleNode("Title_Block_Info")

        ' Title block text fields are cleared to empty when their attribute is missing. The whole
        ' block keeps its old values when Title_Block_Info itself is absent.
        If Not cItem Is Nothing Then
            If Not cItem.Attributes.GetNamedItem("DWGTitle") Is Nothing Then
                mvarDWGTitle = cItem.Attributes.GetNamedItem("DWGTitle").InnerText
            Else
                mvarDWGTitle = ""
            End If
            If Not cItem.Attributes.GetNamedItem("DWGNumber") Is Nothing Then
                mvarDWGNumber = cItem.Attributes.GetNamedItem("DWGNumber").InnerText
            Else
                mvarDWGNumber = ""
            End If
            If Not cItem.Attributes.GetNamedItem("Customer") Is Nothing Then
                mvarTitleCustomer = cItem.Attributes.GetNamedItem("Customer").InnerText
            Else
                mvarTitleCustomer = ""
            End If

            If Not cItem.Attributes.GetNamedItem("DrawnBy") Is Nothing Then
                mvarTitleDrawnBy = cItem.Attributes.GetNamedItem("DrawnBy").InnerText
            Else
                mvarTitleDrawnBy = ""
            End If

            If Not cItem.Attributes.GetNamedItem("CheckedBy") Is Nothing Then
                mvarTitleCheckedBy = cItem.Attributes.GetNamedItem("CheckedBy").InnerText
            Else
                mvarTitleCheckedBy = ""
            End If

            If Not cItem.Attributes.GetNamedItem("ApprovedBy") Is Nothing Then
                mvarTitleApprovedBy = cItem.Attributes.GetNamedItem("ApprovedBy").InnerText
            Else
                mvarTitleApprovedBy = ""
            End If

            If Not cItem.Attributes.GetNamedItem("ProjectionType") Is Nothing Then
                mvarProjectionType = cItem.Attributes.GetNamedItem("ProjectionType").InnerText
            Else
                mvarProjectionType = ""
            End If
            If Not cItem.Attributes.GetNamedItem("RevisionDetails") Is Nothing Then
                ' The revision text is handed to GetDesializeStringofRevisionDetails on a fresh
                ' RevisionDetails object, and that method's return value becomes the stored
                ' revision details. Without the attribute, an empty new RevisionDetails replaces
                ' any earlier one.
                Dim RevString As String = cItem.Attributes.GetNamedItem("RevisionDetails").InnerText
                Dim RevisionDetailsObj As RevisionDetails
                RevisionDetailsObj = New RevisionDetails
                mvarRevisionDetails = RevisionDetailsObj.GetDesializeStringofRevisionDetails(RevString)
            Else
                mvarRevisionDetails = New RevisionDetails
            End If


            If Not cItem.Attributes.GetNamedItem("DWGTitle2") Is Nothing Then
                mvarDWGTitle2 = cItem.Attributes.GetNamedItem("DWGTitle2").InnerText
            Else
                mvarDWGTitle2 = ""
            End If

        End If
        ' Both readers receive the root rather than manifoldProperties, so they still run when
        ' Manifold_Properties is missing. They are skipped only when an earlier error has already
        ' jumped to ErrHandler.
        Call ReadManifoldQuoteInfo(root)
        Call ReadProjectDetails(root)
        ' Without this exit, a successful run would fall into ErrHandler. If StrErrorMessage
        ' already held text, an empty line would then be appended to it.
        Exit Sub
' The error is added to StrErrorMessage on a line of its own. Fields assigned before the failure
' keep their new values, and the rest keep their old ones.
ErrHandler:
        ' If StrErrorMessage is "X" and the new error is "Y", the result is "X", a line break,
        ' then "Y". When StrErrorMessage is empty, the description is stored alone with no leading
        ' break.
        If StrErrorMessage <> "" Then
            StrErrorMessage = StrErrorMessage & vbCrLf & Err.Description
        Else
            StrErrorMessage = Err.Description
        End If
    End Sub
End Class
