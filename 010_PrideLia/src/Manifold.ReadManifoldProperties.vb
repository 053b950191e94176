' Loads a manifold's saved settings from an XML element into the class's fields and per-face
' setters. It first reads attributes of the element itself, then attributes of its
' Manifold_Properties child, then that child's named sub-elements in a fixed order. Most text
' values fall back to an empty string when their attribute is missing, while most numeric and
' optional values keep whatever they held before. Numeric text goes through
' ReadDoubleValueFromXML. Quote information and project details are read last, from the same root
' element.
Imports Scripting
Imports System.Globalization

Partial Public Class Manifold

    'local variable(s) to hold property value(s)

    Private Sub ReadManifoldProperties(ByVal root As System.Xml.XmlElement)
        ' Each attribute is looked up once to test that it exists and again to read its InnerText.
        ' A missing attribute stores an empty string, so loading a second file into the same
        ' object leaves none of these root values from the first file. A present but empty
        ' attribute also gives an empty string.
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

        ' The output decimal symbol and the NumberFormatInfo text are kept as raw strings; nothing
        ' in this method parses them or changes any culture setting.
        If Not root.Attributes.GetNamedItem("DecimalSymbol_For_OutPut") Is Nothing Then
            mvarDecimalSeparatorForOutPut = root.Attributes.GetNamedItem("DecimalSymbol_For_OutPut").InnerText
        Else
            mvarDecimalSeparatorForOutPut = ""
        End If

        If Not root.Attributes.GetNamedItem("NumberFormatInfo") Is Nothing Then
            NumberGroupAndDecimalSeparator = root.Attributes.GetNamedItem("NumberFormatInfo").InnerText
        Else
            NumberGroupAndDecimalSeparator = ""
        End If

        If Not root.Attributes.GetNamedItem("RegionCode") Is Nothing Then
            Me.RegionCode = root.Attributes.GetNamedItem("RegionCode").InnerText
        Else
            Me.RegionCode = ""
        End If

        If Not root.Attributes.GetNamedItem("RegionalDecimalSeperator") Is Nothing Then
            Me.RegionalDecimalSeperator = root.Attributes.GetNamedItem("RegionalDecimalSeperator").InnerText
        Else
            Me.RegionalDecimalSeperator = ""
        End If



        ' node1 holds the current sub-element of Manifold_Properties and node2 one of its
        ' children. Both start as Nothing and are reused by every section below. FaceIndex is the
        ' key passed to the per-face Set methods.
        Dim rootDataNode As Xml.XmlNode, node1 As Xml.XmlNode, node2 As Xml.XmlNode
        Dim FaceIndex As Int16

        ' If Manifold_Properties is absent, no attribute in this If block is touched. Each later
        ' SelectSingleNode call on rootDataNode then fails inside an On Error Resume Next region,
        ' so node1 stays Nothing and every section is skipped.
        rootDataNode = root.SelectSingleNode("Manifold_Properties")
        If Not rootDataNode Is Nothing Then

            ' ReadMaterialPropertiesFromXMLNode, called just below, reads from the same node right
            ' after Manifold_Material is stored, and before Mounting_Face.
            If Not rootDataNode.Attributes.GetNamedItem("Manifold_Material") Is Nothing Then
                mvarBlockMaterial = rootDataNode.Attributes.GetNamedItem("Manifold_Material").InnerText
            Else
                mvarBlockMaterial = ""
            End If

            'Get the block material properties from the XML node.
            'It is used in the Manifold's Material Property sheet.
            '20140425
            ReadMaterialPropertiesFromXMLNode(rootDataNode)

            If Not rootDataNode.Attributes.GetNamedItem("Mounting_Face") Is Nothing Then
                mvarMountingFace = rootDataNode.Attributes.GetNamedItem("Mounting_Face").InnerText
            Else
                mvarMountingFace = ""
            End If

            If Not rootDataNode.Attributes.GetNamedItem("Application_Name") Is Nothing Then
                mvarApplicationName = rootDataNode.Attributes.GetNamedItem("Application_Name").InnerText
            Else
                mvarApplicationName = ""
            End If

            If Not rootDataNode.Attributes.GetNamedItem("Application_Version") Is Nothing Then
                mvarApplicationVersion = rootDataNode.Attributes.GetNamedItem("Application_Version").InnerText
            Else
                mvarApplicationVersion = ""
            End If

            ' Part numbers, dates, names, references and Property1 to Property5 all follow the
            ' same rule: each is stored as plain text and reset to empty when its attribute is
            ' absent.
            If Not rootDataNode.Attributes.GetNamedItem("Part_No") Is Nothing Then
                mvarPartNo = rootDataNode.Attributes.GetNamedItem("Part_No").InnerText
            Else
                mvarPartNo = ""
            End If

            If Not rootDataNode.Attributes.GetNamedItem("Revision") Is Nothing Then
                mvarRevision = rootDataNode.Attributes.GetNamedItem("Revision").InnerText
            Else
                mvarRevision = ""
            End If

            If Not rootDataNode.Attributes.GetNamedItem("Release_Date") Is Nothing Then
                mvarReleaseDate = rootDataNode.Attributes.GetNamedItem("Release_Date").InnerText
            Else
                mvarReleaseDate = ""
            End If

            If Not rootDataNode.Attributes.GetNamedItem("Written_By") Is Nothing Then
                mvarWrittenBy = rootDataNode.Attributes.GetNamedItem("Written_By").InnerText
            Else
                mvarWrittenBy = ""
            End If

            If Not rootDataNode.Attributes.GetNamedItem("Stock_Size") Is Nothing Then
                mvarStockSize = rootDataNode.Attributes.GetNamedItem("Stock_Size").InnerText
            Else
                mvarStockSize = ""
            End If

            If Not rootDataNode.Attributes.GetNamedItem("Customer") Is Nothing Then
                mvarCustomer = rootDataNode.Attributes.GetNamedItem("Customer").InnerText
            Else
                mvarCustomer = ""
            End If

            If Not rootDataNode.Attributes.GetNamedItem("Customer_Part_No") Is Nothing Then
                mvarCustPartNo = rootDataNode.Attributes.GetNamedItem("Customer_Part_No").InnerText
            Else
                mvarCustPartNo = ""
            End If

            If Not rootDataNode.Attributes.GetNamedItem("Assembly_Part_No") Is Nothing Then
                mvarAssyPartNo = rootDataNode.Attributes.GetNamedItem("Assembly_Part_No").InnerText
            Else
                mvarAssyPartNo = ""
            End If

            If Not rootDataNode.Attributes.GetNamedItem("Reference") Is Nothing Then
                mvarReference = rootDataNode.Attributes.GetNamedItem("Reference").InnerText
            Else
                mvarReference = ""
            End If

            If Not rootDataNode.Attributes.GetNamedItem("Property1") Is Nothing Then
                mvarProperty1 = rootDataNode.Attributes.GetNamedItem("Property1").InnerText
            Else
                mvarProperty1 = ""
            End If

            If Not rootDataNode.Attributes.GetNamedItem("Property2") Is Nothing Then
                mvarProperty2 = rootDataNode.Attributes.GetNamedItem("Property2").InnerText
            Else
                mvarProperty2 = ""
            End If

            If Not rootDataNode.Attributes.GetNamedItem("Property3") Is Nothing Then
                mvarProperty3 = rootDataNode.Attributes.GetNamedItem("Property3").InnerText
            Else
                mvarProperty3 = ""
            End If

            If Not rootDataNode.Attributes.GetNamedItem("Property4") Is Nothing Then
                mvarProperty4 = rootDataNode.Attributes.GetNamedItem("Property4").InnerText
            Else
                mvarProperty4 = ""
            End If

            If Not rootDataNode.Attributes.GetNamedItem("Property5") Is Nothing Then
                mvarProperty5 = rootDataNode.Attributes.GetNamedItem("Property5").InnerText
            Else
                mvarProperty5 = ""
            End If


            If Not rootDataNode.Attributes.GetNamedItem("Schematic_File_Name") Is Nothing Then
                mvarSchematicFile = rootDataNode.Attributes.GetNamedItem("Schematic_File_Name").InnerText
            Else
                mvarSchematicFile = ""
            End If

            ' No_Of_Axis is kept as text with an empty default, unlike the NoOf counts further
            ' down.
            If Not rootDataNode.Attributes.GetNamedItem("No_Of_Axis") Is Nothing Then
                mvarNoOfAxis = rootDataNode.Attributes.GetNamedItem("No_Of_Axis").InnerText
            Else
                mvarNoOfAxis = ""
            End If

            If Not rootDataNode.Attributes.GetNamedItem("MaterialXSectionListName") Is Nothing Then
                mvarMaterialXSectionListName = rootDataNode.Attributes.GetNamedItem("MaterialXSectionListName").InnerText
            Else
                mvarMaterialXSectionListName = ""
            End If

            If Not rootDataNode.Attributes.GetNamedItem("XDrillLibraryName") Is Nothing Then
                mvarXDrillLibraryName = rootDataNode.Attributes.GetNamedItem("XDrillLibraryName").InnerText
            Else
                mvarXDrillLibraryName = ""
            End If

            If Not rootDataNode.Attributes.GetNamedItem("DrillDiaListName") Is Nothing Then
                mvarDrillDiaListName = rootDataNode.Attributes.GetNamedItem("DrillDiaListName").InnerText
            Else
                mvarDrillDiaListName = ""
            End If

            ' The NoOf counts have no Else branch, so a missing attribute leaves the field with
            ' the value it had before this call. When present, the InnerText is assigned to the
            ' field as it stands.
            If Not rootDataNode.Attributes.GetNamedItem("NoOfComponentCartridges") Is Nothing Then
                mvarNoOfComponentCartridges = rootDataNode.Attributes.GetNamedItem("NoOfComponentCartridges").InnerText
            End If

            If Not rootDataNode.Attributes.GetNamedItem("NoOfOrificePlugs") Is Nothing Then
                mvarNoOfOrificePlugs = rootDataNode.Attributes.GetNamedItem("NoOfOrificePlugs").InnerText
            End If

            If Not rootDataNode.Attributes.GetNamedItem("NoOfComponentPatterns") Is Nothing Then
                mvarNoOfComponentPatterns = rootDataNode.Attributes.GetNamedItem("NoOfComponentPatterns").InnerText
            End If


            If Not rootDataNode.Attributes.GetNamedItem("NoOfExternalPorts") Is Nothing Then
                mvarNoOfExternalPorts = rootDataNode.Attributes.GetNamedItem("NoOfExternalPorts").InnerText
            End If

            If Not rootDataNode.Attributes.GetNamedItem("NoOfExternalPortFlanges") Is Nothing Then
                mvarNoOfExternalPortFlanges = rootDataNode.Attributes.GetNamedItem("NoOfExternalPortFlanges").InnerText
            End If


            ' DesignSize and the values after it are passed through ReadDoubleValueFromXML. Each
            ' is left unchanged when its attribute is missing.
            If Not rootDataNode.Attributes.GetNamedItem("DesignSize") Is Nothing Then
                mvarDesignSize = ReadDoubleValueFromXML(rootDataNode.Attributes.GetNamedItem("DesignSize").InnerText)
            End If

            'The values for CavitySinkIncrement, TestingRequired,
            'MaxBetaForDrill, MaxBetaForPort, ThreadedPlugType and
            'ExpanderPlugType are optional, hence we must look
            'for the existence of the corresponding attributes.
            '20111201

            If Not rootDataNode.Attributes.GetNamedItem("CavitySinkIncrement") Is Nothing Then
                ' Unlike MaxBetaForDrill below, CavitySinkIncrement and TestingRequired are handed
                ' to ReadDoubleValueFromXML even when the attribute is present but empty. What
                ' empty text yields is therefore up to that function.
                mvarCavitySinkIncrement = ReadDoubleValueFromXML(rootDataNode.Attributes.GetNamedItem("CavitySinkIncrement").InnerText)
            End If

            If Not rootDataNode.Attributes.GetNamedItem("TestingRequired") Is Nothing Then
                mvarTestingRequired = ReadDoubleValueFromXML(rootDataNode.Attributes.GetNamedItem("TestingRequired").InnerText)
            End If

            If Not rootDataNode.Attributes.GetNamedItem("MaxBetaForDrill") Is Nothing Then
                ' Empty text is mapped to 0 here, so only non-empty text reaches
                ' ReadDoubleValueFromXML. For example, MaxBetaForDrill="" gives 0, while a missing
                ' MaxBetaForDrill attribute keeps the previous value.
                If rootDataNode.Attributes.GetNamedItem("MaxBetaForDrill").InnerText = "" Then
                    mvarMaxBetaForDrill = 0
                Else
                    mvarMaxBetaForDrill = ReadDoubleValueFromXML(rootDataNode.Attributes.GetNamedItem("MaxBetaForDrill").InnerText)
                End If
            End If

            If Not rootDataNode.Attributes.GetNamedItem("MaxBetaForPort") Is Nothing Then
                If rootDataNode.Attributes.GetNamedItem("MaxBetaForPort").InnerText = "" Then
                    mvarMaxBetaForPort = 0
                Else
                    mvarMaxBetaForPort = ReadDoubleValueFromXML(rootDataNode.Attributes.GetNamedItem("MaxBetaForPort").InnerText)
                End If
            End If

            ' Plug types are copied as raw text, and only when their attribute is present.
            If Not rootDataNode.Attributes.GetNamedItem("ThreadedPlugType") Is Nothing Then
                mvarThreadedPlugType = rootDataNode.Attributes.GetNamedItem("ThreadedPlugType").InnerText
            End If

            If Not rootDataNode.Attributes.GetNamedItem("ExpanderPlugType") Is Nothing Then
                mvarExpanderPlugType = rootDataNode.Attributes.GetNamedItem("ExpanderPlugType").InnerText
            End If

        End If
        'Slenderness Ratio
        On Error Resume Next
        ' The error guard covers only this lookup, which fails when rootDataNode is Nothing; node1
        ' then stays Nothing and the block is skipped. On Error GoTo 0 right after it restores
        ' normal error raising for the reads below.
        node1 = rootDataNode.SelectSingleNode("Slenderness_Ratio")
        If Err.Number <> 0 Then Err.Clear()
        On Error GoTo 0
        If Not node1 Is Nothing Then
            ' The two ratio bands are taken by position, not by name: child 0 fills ratio 1 and
            ' child 1 fills ratio 2. The first two child nodes must therefore be these elements.
            ' For example, a first child with Value="10", Diameter_GreaterThan="0" and
            ' Diameter_LessThanOrEqualTo="5" gives mvarSlendernessRatio1 from "10",
            ' mvarSR1LowerLimit from "0" and mvarSR1UpperLimit from "5".
            node2 = node1.ChildNodes.Item(0)
            If Not node2.Attributes.GetNamedItem("Value") Is Nothing Then
                mvarSlendernessRatio1 = ReadDoubleValueFromXML(node2.Attributes.GetNamedItem("Value").InnerText)
            End If
            If Not node2.Attributes.GetNamedItem("Diameter_GreaterThan") Is Nothing Then
                mvarSR1LowerLimit = ReadDoubleValueFromXML(node2.Attributes.GetNamedItem("Diameter_GreaterThan").InnerText)
            End If
            If Not node2.Attributes.GetNamedItem("Diameter_LessThanOrEqualTo") Is Nothing Then
                mvarSR1UpperLimit = ReadDoubleValueFromXML(node2.Attributes.GetNamedItem("Diameter_LessThanOrEqualTo").InnerText)
            End If
            ' The second child fills mvarSlendernessRatio2 and its two limits with the same
            ' attribute names and the same rule: a missing attribute keeps the previous value.
            node2 = node1.ChildNodes.Item(1)
            If Not node2.Attributes.GetNamedItem("Value") Is Nothing Then
                mvarSlendernessRatio2 = ReadDoubleValueFromXML(node2.Attributes.GetNamedItem("Value").InnerText)
            End If
            If Not node2.Attributes.GetNamedItem("Diameter_GreaterThan") Is Nothing Then
                mvarSR2LowerLimit = ReadDoubleValueFromXML(node2.Attributes.GetNamedItem("Diameter_GreaterThan").InnerText)
            End If
            If Not node2.Attributes.GetNamedItem("Diameter_LessThanOrEqualTo") Is Nothing Then
                mvarSR2UpperLimit = ReadDoubleValueFromXML(node2.Attributes.GetNamedItem("Diameter_LessThanOrEqualTo").InnerText)
            End If
        End If

        'Design Units
        On Error Resume Next
        ' Design_Units is read before Wall_Thickness, whose default for an empty Nose_To_Side_Port
        ' depends on LengthUnit.
        node1 = rootDataNode.SelectSingleNode("Design_Units")
        If Err.Number <> 0 Then Err.Clear()
        On Error GoTo 0
        If Not node1 Is Nothing Then
            ' Unit names are stored as text and reset to empty when an attribute is missing. If
            ' the Design_Units element itself is absent, all three units keep their previous
            ' values.
            If Not node1.Attributes.GetNamedItem("Length") Is Nothing Then
                mvarLengthUnit = node1.Attributes.GetNamedItem("Length").InnerText
            Else
                mvarLengthUnit = ""
            End If

            If Not node1.Attributes.GetNamedItem("Pressure") Is Nothing Then
                mvarPressureUnit = node1.Attributes.GetNamedItem("Pressure").InnerText
            Else
                mvarPressureUnit = ""
            End If

            If Not node1.Attributes.GetNamedItem("Flow") Is Nothing Then
                mvarFlowUnit = node1.Attributes.GetNamedItem("Flow").InnerText
            Else
                mvarFlowUnit = ""
            End If
        End If

        'Dimensions and allowances
        On Error Resume Next
        node1 = rootDataNode.SelectSingleNode("Dimensions")
        If Err.Number <> 0 Then Err.Clear()
        On Error GoTo 0
        If Not node1 Is Nothing Then
            ' Length, Width and Height go to ReadDoubleValueFromXML without an empty check. The
            ' three machining allowances below map empty text to 0 first.
            If Not node1.Attributes.GetNamedItem("Length") Is Nothing Then
                mvarBlockLength = ReadDoubleValueFromXML(node1.Attributes.GetNamedItem("Length").InnerText)
            End If

            If Not node1.Attributes.GetNamedItem("Width") Is Nothing Then
                mvarBlockWidth = ReadDoubleValueFromXML(node1.Attributes.GetNamedItem("Width").InnerText)
            End If

            If Not node1.Attributes.GetNamedItem("Height") Is Nothing Then
                mvarBlockHeight = ReadDoubleValueFromXML(node1.Attributes.GetNamedItem("Height").InnerText)
            End If

            If Not node1.Attributes.GetNamedItem("Length_Machining_Allowance") Is Nothing Then
                ' For example, Length_Machining_Allowance="" stores 0, "2" stores the value
                ' ReadDoubleValueFromXML returns for "2", and a missing attribute leaves
                ' mvarMachiningAllowanceLength unchanged.
                If node1.Attributes.GetNamedItem("Length_Machining_Allowance").InnerText = "" Then
                    mvarMachiningAllowanceLength = 0
                Else
                    mvarMachiningAllowanceLength = ReadDoubleValueFromXML(node1.Attributes.GetNamedItem("Length_Machining_Allowance").InnerText)
                End If
            End If

            If Not node1.Attributes.GetNamedItem("Width_Machining_Allowance") Is Nothing Then
                If node1.Attributes.GetNamedItem("Width_Machining_Allowance").InnerText = "" Then
                    mvarMachiningAllowanceWidth = 0
                Else
                    mvarMachiningAllowanceWidth = ReadDoubleValueFromXML(node1.Attributes.GetNamedItem("Width_Machining_Allowance").InnerText)
                End If
            End If

            If Not node1.Attributes.GetNamedItem("Height_Machining_Allowance") Is Nothing Then
                If node1.Attributes.GetNamedItem("Height_Machining_Allowance").InnerText = "" Then
                    mvarMachiningAllowanceHeight = 0
                Else
                    mvarMachiningAllowanceHeight = ReadDoubleValueFromXML(node1.Attributes.GetNamedItem("Height_Machining_Allowance").InnerText)
                End If
            End If
        End If

        'Wall thickness
        On Error Resume Next
        ' From this lookup onward no On Error GoTo 0 follows, so On Error Resume Next stays in
        ' effect until the method ends. A runtime error in any later statement, including one
        ' raised inside ReadDoubleValueFromXML, CBool or the Set methods, abandons only that
        ' statement, and execution carries on with the next.
        node1 = rootDataNode.SelectSingleNode("Wall_Thickness")
        If Err.Number <> 0 Then Err.Clear()
        If Not node1 Is Nothing Then

            ' Each wall-thickness value follows the allowance pattern: empty text gives 0, other
            ' text is parsed, and a missing attribute keeps the previous value.
            If Not node1.Attributes.GetNamedItem("Inside_Block") Is Nothing Then
                If node1.Attributes.GetNamedItem("Inside_Block").InnerText = "" Then
                    mvarMCAllwInnerBlockThick = 0
                Else
                    mvarMCAllwInnerBlockThick = ReadDoubleValueFromXML(node1.Attributes.GetNamedItem("Inside_Block").InnerText)
                End If
            End If

            If Not node1.Attributes.GetNamedItem("Block_Surface") Is Nothing Then
                If node1.Attributes.GetNamedItem("Block_Surface").InnerText = "" Then
                    mvarMCAllwSurfaceThick = 0
                Else
                    mvarMCAllwSurfaceThick = ReadDoubleValueFromXML(node1.Attributes.GetNamedItem("Block_Surface").InnerText)
                End If
            End If

            If Not node1.Attributes.GetNamedItem("Nose_Clearance") Is Nothing Then
                If node1.Attributes.GetNamedItem("Nose_Clearance").InnerText = "" Then
                    mvarNoseClearance = 0
                Else
                    mvarNoseClearance = ReadDoubleValueFromXML(node1.Attributes.GetNamedItem("Nose_Clearance").InnerText)
                End If

            End If
            If Not node1.Attributes.GetNamedItem("Nose_To_Side_Port") Is Nothing Then
                If node1.Attributes.GetNamedItem("Nose_To_Side_Port").InnerText = "" Then
                    ' The default chosen for an empty Nose_To_Side_Port depends on LengthUnit,
                    ' compared after UCase. So "mm" or "MM" gives 1, and any other unit, including
                    ' an empty one, gives 0.03.
                    If UCase(LengthUnit) = "MM" Then
                        mvarNoseToSidePortClearance = 1
                    Else
                        mvarNoseToSidePortClearance = 0.03
                    End If
                Else
                    mvarNoseToSidePortClearance = ReadDoubleValueFromXML(node1.Attributes.GetNamedItem("Nose_To_Side_Port").InnerText)
                End If
            End If
            If Not node1.Attributes.GetNamedItem("In_Same_Net") Is Nothing Then
                ' In_Same_Net has no empty check, so empty text goes straight to
                ' ReadDoubleValueFromXML.
                mvarWallSameNet = ReadDoubleValueFromXML(node1.Attributes.GetNamedItem("In_Same_Net").InnerText)
            End If
            If Not node1.Attributes.GetNamedItem("AngleHole_Clearance") Is Nothing Then
                If node1.Attributes.GetNamedItem("AngleHole_Clearance").InnerText = "" Then
                    mvarAngleHole_Clearance = 0
                Else
                    mvarAngleHole_Clearance = ReadDoubleValueFromXML(node1.Attributes.GetNamedItem("AngleHole_Clearance").InnerText)
                End If

            End If

            ' Free1 to Free3 are copied as raw text, and only when present.
            If Not node1.Attributes.GetNamedItem("Free1") Is Nothing Then
                mvarWallFree1 = node1.Attributes.GetNamedItem("Free1").InnerText
            End If
            If Not node1.Attributes.GetNamedItem("Free2") Is Nothing Then
                mvarWallFree2 = node1.Attributes.GetNamedItem("Free2").InnerText
            End If
            If Not node1.Attributes.GetNamedItem("Free3") Is Nothing Then
                mvarWallFree3 = node1.Attributes.GetNamedItem("Free3").InnerText
            End If
        End If

        'Cost Factor
        On Error Resume Next
        node1 = rootDataNode.SelectSingleNode("Cost_Factor")
        If Err.Number <> 0 Then Err.Clear()
        If Not node1 Is Nothing Then
            ' Cost factors use the same rule: empty text gives 0, other text is parsed, and a
            ' missing attribute or a missing Cost_Factor element keeps the previous value.
            If Not node1.Attributes.GetNamedItem("Block_Size") Is Nothing Then
                If node1.Attributes.GetNamedItem("Block_Size").InnerText = "" Then
                    mvarCostFactorBlockSize = 0
                Else
                    mvarCostFactorBlockSize = ReadDoubleValueFromXML(node1.Attributes.GetNamedItem("Block_Size").InnerText)
                End If
            End If
            If Not node1.Attributes.GetNamedItem("Drill_Length") Is Nothing Then
                If node1.Attributes.GetNamedItem("Drill_Length").InnerText = "" Then
                    mvarCostFactorDrillLength = 0
                Else
                    mvarCostFactorDrillLength = ReadDoubleValueFromXML(node1.Attributes.GetNamedItem("Drill_Length").InnerText)
                End If
            End If
        End If

        'Face Properties
        node1 = rootDataNode.SelectSingleNode("Face_Properties")
        ' This lookup and the Title_Block_Info lookup have no On Error line of their own; they run
        ' under the Resume Next set at the Wall_Thickness section.
        If Not node1 Is Nothing Then
            Dim nodeList As Xml.XmlNodeList

            ' Face elements are returned in document order, and that order alone decides which key
            ' each face gets.
            nodeList = node1.SelectNodes("Face")

            ' Count is used as a Boolean, so any non-zero count enters the loop. With no Face
            ' elements, no per-face setter is called and earlier face values stay.
            If nodeList.Count Then
                ' FaceIndex starts at 1 and doubles after every Face element, so faces get keys 1,
                ' 2, 4, 8, 16 and so on. For example, the third Face element is stored under key
                ' 4.
                FaceIndex = 1

                Dim tempVarString As String
                Dim strDistances() As String

                For Each node2 In nodeList

                    If Not node2.Attributes.GetNamedItem("Face_Distance1") Is Nothing Then

                        ' The text is split at ";" and only the first two parts are used. Part 0
                        ' is copied as text and part 1 goes through ReadDoubleValueFromXML; the
                        ' two are then joined with ";". For example, "Top;12.5;x" yields "Top;"
                        ' followed by the value for "12.5", and the third part is dropped.
                        strDistances = node2.Attributes.GetNamedItem("Face_Distance1").InnerText.ToString().Split(";")

                        tempVarString = String.Empty

                        ' Text with no ";" splits into one part with upper bound 0, so the setter
                        ' receives an empty string.
                        If strDistances.GetUpperBound(0) > 0 Then
                            tempVarString = strDistances(0) & ";" & ReadDoubleValueFromXML(strDistances(1))
                        End If

                        ' The setter is called whenever the attribute exists, even when the
                        ' rebuilt string is empty. The same holds for distances 2 to 4 below.
                        SetFaceDistance1(FaceIndex, tempVarString)

                    End If

                    If Not node2.Attributes.GetNamedItem("Face_Distance2") Is Nothing Then

                        strDistances = node2.Attributes.GetNamedItem("Face_Distance2").InnerText.ToString().Split(";")

                        tempVarString = String.Empty

                        If strDistances.GetUpperBound(0) > 0 Then
                            tempVarString = strDistances(0) & ";" & ReadDoubleValueFromXML(strDistances(1))
                        End If

                        SetFaceDistance2(FaceIndex, tempVarString)

                    End If

                    If Not node2.Attributes.GetNamedItem("Face_Distance3") Is Nothing Then

                        strDistances = node2.Attributes.GetNamedItem("Face_Distance3").InnerText.ToString().Split(";")

                        tempVarString = String.Empty

                        If strDistances.GetUpperBound(0) > 0 Then
                            tempVarString = strDistances(0) & ";" & ReadDoubleValueFromXML(strDistances(1))
                        End If

                        SetFaceDistance3(FaceIndex, tempVarString)

                    End If

                    If Not node2.Attributes.GetNamedItem("Face_Distance4") Is Nothing Then

                        strDistances = node2.Attributes.GetNamedItem("Face_Distance4").InnerText.ToString().Split(";")

                        tempVarString = String.Empty

                        If strDistances.GetUpperBound(0) > 0 Then
                            tempVarString = strDistances(0) & ";" & ReadDoubleValueFromXML(strDistances(1))
                        End If

                        SetFaceDistance4(FaceIndex, tempVarString)

                    End If

                    If Not node2.Attributes.GetNamedItem("Is_Free_Of_Valves") Is Nothing Then
                        ' Empty text passes False. Non-empty text goes through CBool, which
                        ' accepts True or False in any letter case and numeric text, where
                        ' non-zero gives True. If the attribute is missing, no setter is called
                        ' for that face.
                        If node2.Attributes.GetNamedItem("Is_Free_Of_Valves").InnerText <> "" Then
                            SetIsFaceFreeOfValves(FaceIndex, CBool(node2.Attributes.GetNamedItem("Is_Free_Of_Valves").InnerText))
                        Else
                            SetIsFaceFreeOfValves(FaceIndex, False)
                        End If
                    End If

                    If Not node2.Attributes.GetNamedItem("Is_Free_Of_Ports") Is Nothing Then
                        If node2.Attributes.GetNamedItem("Is_Free_Of_Ports").InnerText <> "" Then
                            SetIsFaceFreeOfPorts(FaceIndex, CBool(node2.Attributes.GetNamedItem("Is_Free_Of_Ports").InnerText))
                        Else
                            SetIsFaceFreeOfPorts(FaceIndex, False)
                        End If
                    End If

                    If Not node2.Attributes.GetNamedItem("Is_Flush") Is Nothing Then
                        If node2.Attributes.GetNamedItem("Is_Flush").InnerText <> "" Then
                            SetIsFlush(FaceIndex, CBool(node2.Attributes.GetNamedItem("Is_Flush").InnerText))
                        Else
                            SetIsFlush(FaceIndex, False)
                        End If
                    End If

                    ' Doubling happens even when a Face element has none of the attributes above,
                    ' so every element uses up one key.
                    FaceIndex *= 2
                Next
            End If
        End If


        'Title Block Info
        node1 = rootDataNode.SelectSingleNode("Title_Block_Info")
        ' Title block values are stored as text and reset to empty when an attribute is missing.
        ' If Title_Block_Info itself is absent, all of them keep their previous values.
        If Not node1 Is Nothing Then
            If Not node1.Attributes.GetNamedItem("DWGTitle") Is Nothing Then
                mvarDWGTitle = node1.Attributes.GetNamedItem("DWGTitle").InnerText
            Else
                mvarDWGTitle = ""
            End If

            If Not node1.Attributes.GetNamedItem("DWGNumber") Is Nothing Then
                mvarDWGNumber = node1.Attributes.GetNamedItem("DWGNumber").InnerText
            Else
                mvarDWGNumber = ""
            End If

            If Not node1.Attributes.GetNamedItem("Customer") Is Nothing Then
                mvarTitleCustomer = node1.Attributes.GetNamedItem("Customer").InnerText
            Else
                mvarTitleCustomer = ""
            End If

            If Not node1.Attributes.GetNamedItem("DrawnBy") Is Nothing Then
                mvarTitleDrawnBy = node1.Attributes.GetNamedItem("DrawnBy").InnerText
            Else
                mvarTitleDrawnBy = ""
            End If

            If Not node1.Attributes.GetNamedItem("CheckedBy") Is Nothing Then
                mvarTitleCheckedBy = node1.Attributes.GetNamedItem("CheckedBy").InnerText
            Else
                mvarTitleCheckedBy = ""
            End If

            If Not node1.Attributes.GetNamedItem("ApprovedBy") Is Nothing Then
                mvarTitleApprovedBy = node1.Attributes.GetNamedItem("ApprovedBy").InnerText
            Else
                mvarTitleApprovedBy = ""
            End If

            If Not node1.Attributes.GetNamedItem("ProjectionType") Is Nothing Then
                mvarProjectionType = node1.Attributes.GetNamedItem("ProjectionType").InnerText
            Else
                mvarProjectionType = ""
            End If

        End If

        ' Quote information and project details are read from root, not from Manifold_Properties,
        ' after every field above has been set. Because Resume Next is still active, an error
        ' inside either call ends that call and continues with the next statement.
        ReadManifoldQuoteInfo(root)
        ReadProjectDetails(root)

    End Sub

End Class
