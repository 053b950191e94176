' Reads the undercut, slot and O-ring entries under an XML root node into new component objects
' and hands each one to AddUnderCut, AddSlot or AddOring on this Manifold. Each of the three
' sections runs in its own Try block, so an exception ends only that section and the next section
' is still attempted. Within a section, each child element becomes one object, filled in a fixed
' order: scalar attributes, an Origin point, an Axis vector, numbered machining rows and up to ten
' free-text values, after which the object is added. Failures are not thrown to the caller; they
' append a fixed line to the shared StrErrorMessage, so a caller learns of them only through that
' text.
Option Strict Off
Option Explicit On

Imports VelveZa
Imports Microsoft.VisualBasic.FileIO
Imports System.Xml
Imports PrideLia

Partial Public Class Manifold


    ''' <summary>
    ''' Expects XMLRootNode to hold Manifold_UnderCuts, Manifold_Slots and Manifold_ORings as direct
    ''' children. Any of them may be absent, and an absent container adds nothing. Items are added
    ''' in document order, one Add call per child element, and nothing already added is removed if a
    ''' later item fails. This method makes no duplicate check of its own; whether a second call
    ''' adds the same items again depends on AddUnderCut, AddSlot and AddOring.
    ''' </summary>
    Private Sub AddMiscCavitiesToManofold(ByVal XMLRootNode As XmlNode)

        ' Container elements for the three sections, each looked up once; a variable stays Nothing
        ' when the root lacks that child.
        Dim nodeManifold_UnderCuts As XmlNode = Nothing
        Dim nodeManifold_Slots As XmlNode = Nothing
        Dim nodeManifold_ORings As XmlNode = Nothing

        ' nodeList, node and nodeTemp are shared by all three sections. nodeTemp is reassigned to
        ' Origin, Axis, Machining_Operations, each Row and Free_Value in turn, so its value only
        ' holds right after its latest SelectSingleNode or Item call.
        Dim nodeList As XmlNodeList = Nothing
        Dim node As XmlNode = Nothing
        Dim nodeTemp As XmlNode = Nothing
        ' Holds the Row elements of the current Machining_Operations element; it is declared
        ' without an initializer and is only read after SelectNodes assigns it.
        Dim nodeSubDimension As XmlNodeList

        ' Zero-based Row index; the machining setters receive z + 1, so the first Row fills slot
        ' 1.
        Dim z As Integer

        ' Undercut section. An exception anywhere inside it, including a conversion failure in a
        ' single attribute, skips the rest of the UnderCut list, and the item being built at that
        ' moment is never passed to AddUnderCut.
        Try

            '****Read Manifold UnderCuts Properties.
            nodeManifold_UnderCuts = XMLRootNode.SelectSingleNode("Manifold_UnderCuts")
            ' A missing Manifold_UnderCuts element is not an error; the section is skipped and
            ' StrErrorMessage is left unchanged.
            If nodeManifold_UnderCuts IsNot Nothing Then
                nodeList = nodeManifold_UnderCuts.SelectNodes("UnderCut")
                If nodeList IsNot Nothing Then
                    ' Only direct UnderCut children of the container are visited, in document
                    ' order; an empty list runs the loop zero times.
                    For Each node In nodeList
                        ' Dim As New inside the loop body creates a fresh CUnderCut on every pass,
                        ' so attributes missing from this element keep the object's initial values
                        ' rather than values from the previous element.
                        Dim xcComp As New CUnderCut
                        ' Each text attribute is copied only when present. An absent attribute
                        ' leaves the property untouched, while a present but empty attribute
                        ' assigns an empty string.
                        If node.Attributes.GetNamedItem("ComponentID") IsNot Nothing Then
                            xcComp.ComponentID = node.Attributes.GetNamedItem("ComponentID").InnerText
                        End If
                        If node.Attributes.GetNamedItem("UnderCutID") IsNot Nothing Then
                            xcComp.UnderCutID = node.Attributes.GetNamedItem("UnderCutID").InnerText
                        End If
                        If node.Attributes.GetNamedItem("MachiningID") IsNot Nothing Then
                            xcComp.MachiningID = node.Attributes.GetNamedItem("MachiningID").InnerText
                        End If
                        If node.Attributes.GetNamedItem("ParentCavityID") IsNot Nothing Then
                            xcComp.ParentCavityID = node.Attributes.GetNamedItem("ParentCavityID").InnerText
                        End If
                        If node.Attributes.GetNamedItem("Comments") IsNot Nothing Then
                            xcComp.Comments = node.Attributes.GetNamedItem("Comments").InnerText
                        End If
                        ' Numeric attributes pass through two steps: the raw text goes to
                        ' ReadDoubleValueFromXML, and its result goes to EvaluateToDouble. Unlike
                        ' the Origin and Axis coordinates below, empty text is not special-cased
                        ' here, so those helpers decide what empty text becomes, and any exception
                        ' they raise ends the whole undercut section.
                        If node.Attributes.GetNamedItem("Diameter") IsNot Nothing Then
                            xcComp.Diameter = EvaluateToDouble(ReadDoubleValueFromXML(node.Attributes.GetNamedItem("Diameter").InnerText))
                        End If
                        If node.Attributes.GetNamedItem("Height") IsNot Nothing Then
                            xcComp.Height = EvaluateToDouble(ReadDoubleValueFromXML(node.Attributes.GetNamedItem("Height").InnerText))
                        End If
                        If node.Attributes.GetNamedItem("Depth") IsNot Nothing Then
                            xcComp.Depth = EvaluateToDouble(ReadDoubleValueFromXML(node.Attributes.GetNamedItem("Depth").InnerText))
                        End If

                        If node.Attributes.GetNamedItem("OffsetDistance") IsNot Nothing Then
                            xcComp.OffsetDistance = EvaluateToDouble(ReadDoubleValueFromXML(node.Attributes.GetNamedItem("OffsetDistance").InnerText))
                        End If

                        If node.Attributes.GetNamedItem("Rotation") IsNot Nothing Then
                            xcComp.Rotation = EvaluateToDouble(ReadDoubleValueFromXML(node.Attributes.GetNamedItem("Rotation").InnerText))
                        End If

                        If node.Attributes.GetNamedItem("NetName") IsNot Nothing Then
                            xcComp.NetName = node.Attributes.GetNamedItem("NetName").InnerText
                        End If
                        ' With Option Strict Off, the attribute text is assigned directly and
                        ' converted at run time. The local Try swallows any exception from that
                        ' assignment, so an unconvertible value leaves IsActive at its initial
                        ' value and the rest of the element is still read.
                        If node.Attributes.GetNamedItem("IsActive") IsNot Nothing Then
                            Try
                                xcComp.IsActive = node.Attributes.GetNamedItem("IsActive").InnerText
                            Catch ex As Exception

                            End Try

                        End If
                        ' Uses the same tolerant pattern as IsActive: a failing assignment is
                        ' ignored and reading continues. The XML attribute is named IsBuiltIn,
                        ' while the undercut property is IsBuiltInCavity.
                        If node.Attributes.GetNamedItem("IsBuiltIn") IsNot Nothing Then
                            Try
                                xcComp.IsBuiltInCavity = node.Attributes.GetNamedItem("IsBuiltIn").InnerText
                            Catch ex As Exception

                            End Try

                        End If

                        ''''''''''''''First at all read the Origin (Location)
                        Dim xcOrigin As New Cavity.CenterPoint
                        ' The origin point is assigned to the component only when an Origin child
                        ' exists; without one, this method never sets the component's center
                        ' property.
                        nodeTemp = node.SelectSingleNode("Origin")
                        If nodeTemp IsNot Nothing Then
                            'Read X values.
                            If nodeTemp.Attributes.GetNamedItem("X") IsNot Nothing Then
                                ' Empty coordinate text is forced to 0 without calling the parsing
                                ' helpers, while a missing coordinate attribute leaves the field
                                ' as the new CenterPoint holds it. Example: <Origin X="" Y="5"/>
                                ' gives X = 0, Y from the helpers, and Z untouched.
                                If (nodeTemp.Attributes.GetNamedItem("X").InnerText = "") Then
                                    xcOrigin.X = 0
                                Else
                                    xcOrigin.X = EvaluateToDouble(ReadDoubleValueFromXML(nodeTemp.Attributes.GetNamedItem("X").InnerText))
                                End If
                            End If

                            'Read Y values.
                            If nodeTemp.Attributes.GetNamedItem("Y") IsNot Nothing Then
                                If (nodeTemp.Attributes.GetNamedItem("Y").InnerText = "") Then
                                    xcOrigin.Y = 0
                                Else
                                    xcOrigin.Y = EvaluateToDouble(ReadDoubleValueFromXML(nodeTemp.Attributes.GetNamedItem("Y").InnerText))
                                End If
                            End If

                            'Read Z values.
                            If nodeTemp.Attributes.GetNamedItem("Z") IsNot Nothing Then
                                If (nodeTemp.Attributes.GetNamedItem("Z").InnerText = "") Then
                                    xcOrigin.Z = 0
                                Else
                                    xcOrigin.Z = EvaluateToDouble(ReadDoubleValueFromXML(nodeTemp.Attributes.GetNamedItem("Z").InnerText))
                                End If
                            End If
                            ' The point is assigned only after all three coordinates are read, so
                            ' a conversion failure in Y or Z leaves the property unset and aborts
                            ' the section.
                            xcComp.UnderCutCenterModelCord = xcOrigin
                            ' This clears only the local variable; the point just assigned stays
                            ' with the component, and the next loop pass declares a new
                            ' CenterPoint anyway.
                            xcOrigin = Nothing
                        End If

                        ''''''''''''''Second read the Axis (Normal) Vector.
                        Dim xcAxisVector As New Cavity.CavityUnitVector
                        ' The Axis vector is read exactly like the origin. Its three components
                        ' are stored as they come from the helpers, with no check or rescaling to
                        ' unit length here, so an Axis of 0,0,2 is kept as given.
                        nodeTemp = node.SelectSingleNode("Axis")
                        If nodeTemp IsNot Nothing Then
                            'Read X values.
                            If nodeTemp.Attributes.GetNamedItem("X") IsNot Nothing Then
                                If (nodeTemp.Attributes.GetNamedItem("X").InnerText = "") Then
                                    xcAxisVector.X = 0
                                Else
                                    xcAxisVector.X = EvaluateToDouble(ReadDoubleValueFromXML(nodeTemp.Attributes.GetNamedItem("X").InnerText))
                                End If
                            End If

                            'Read Y values.
                            If nodeTemp.Attributes.GetNamedItem("Y") IsNot Nothing Then
                                If (nodeTemp.Attributes.GetNamedItem("Y").InnerText = "") Then
                                    xcAxisVector.Y = 0
                                Else
                                    xcAxisVector.Y = EvaluateToDouble(ReadDoubleValueFromXML(nodeTemp.Attributes.GetNamedItem("Y").InnerText))
                                End If
                            End If

                            'Read Z values.
                            If nodeTemp.Attributes.GetNamedItem("Z") IsNot Nothing Then
                                If (nodeTemp.Attributes.GetNamedItem("Z").InnerText = "") Then
                                    xcAxisVector.Z = 0
                                Else
                                    xcAxisVector.Z = EvaluateToDouble(ReadDoubleValueFromXML(nodeTemp.Attributes.GetNamedItem("Z").InnerText))
                                End If
                            End If
                            ' As with the origin, an absent Axis element leaves the component's
                            ' Axis property as the constructor set it.
                            xcComp.Axis = xcAxisVector
                            xcAxisVector = Nothing
                        End If

                        '''''''''''''Third LOOP THROUGH MACHINING OPERATIONS
                        nodeTemp = node.SelectSingleNode("Machining_Operations")
                        ' Machining rows are optional; with no Machining_Operations element, none
                        ' of the machining setters are called for this item.
                        If nodeTemp IsNot Nothing Then
                            nodeSubDimension = nodeTemp.SelectNodes("Row") 'each line of machining (operation and tool...)
                            ' Rows map by position to 1-based machining slots: the first Row goes
                            ' to index 1, and the third goes to index 3. A Row that lacks
                            ' Operation still occupies its index, so later rows do not shift down
                            ' to fill the gap.
                            For z = 0 To nodeSubDimension.Count - 1 ' read all rows...
                                nodeTemp = nodeSubDimension.Item(z)
                                If nodeTemp.Attributes.GetNamedItem("Operation") IsNot Nothing Then
                                    ' Each of the four row attributes goes through its own setter
                                    ' independently. A Row with only Tool and Depth sets those two
                                    ' at its index and leaves that index's operation and diameter
                                    ' as they were.
                                    xcComp.SetMachineOperation(z + 1, nodeTemp.Attributes.GetNamedItem("Operation").InnerText)
                                End If
                                If nodeTemp.Attributes.GetNamedItem("Tool") IsNot Nothing Then
                                    xcComp.SetMachineTool(z + 1, nodeTemp.Attributes.GetNamedItem("Tool").InnerText)
                                End If

                                'Read Machine(Operation header order) Dia. from XML.
                                If nodeTemp.Attributes.GetNamedItem("Diameter") IsNot Nothing Then
                                    ' Row Diameter and Depth go through ReadDoubleValueFromXML
                                    ' alone, without the EvaluateToDouble step used for the
                                    ' item-level dimensions above, so a change to either helper
                                    ' affects the two paths differently.
                                    xcComp.SetMachineDia(z + 1, ReadDoubleValueFromXML(nodeTemp.Attributes.GetNamedItem("Diameter").InnerText))
                                End If

                                'Read Machine(Operation header) Depth from XML.
                                If nodeTemp.Attributes.GetNamedItem("Depth") IsNot Nothing Then
                                    xcComp.SetMachineDepth(z + 1, (ReadDoubleValueFromXML(nodeTemp.Attributes.GetNamedItem("Depth").InnerText)))
                                End If
                            Next
                        End If

                        ' Up to ten free-text fields, Free1 to Free10, live as attributes of one
                        ' optional Free_Value child. nodeTemp is reassigned here and no longer
                        ' refers to the last Row.
                        nodeTemp = node.SelectSingleNode("Free_Value")
                        If nodeTemp IsNot Nothing Then
                            If nodeTemp.Attributes.GetNamedItem("Free1") IsNot Nothing Then
                                ' Free values are stripped of leading and trailing spaces before
                                ' they are stored, so "  A1 " is kept as "A1" and an all-space
                                ' value becomes an empty string. Absent attributes leave the field
                                ' unchanged.
                                xcComp.Free1 = Trim(nodeTemp.Attributes.GetNamedItem("Free1").InnerText)
                            End If
                            If nodeTemp.Attributes.GetNamedItem("Free2") IsNot Nothing Then
                                xcComp.Free2 = Trim(nodeTemp.Attributes.GetNamedItem("Free2").InnerText)
                            End If
                            If nodeTemp.Attributes.GetNamedItem("Free3") IsNot Nothing Then
                                xcComp.Free3 = Trim(nodeTemp.Attributes.GetNamedItem("Free3").InnerText)
                            End If
                            If nodeTemp.Attributes.GetNamedItem("Free4") IsNot Nothing Then
                                xcComp.Free4 = Trim(nodeTemp.Attributes.GetNamedItem("Free4").InnerText)
                            End If
                            If nodeTemp.Attributes.GetNamedItem("Free5") IsNot Nothing Then
                                xcComp.Free5 = Trim(nodeTemp.Attributes.GetNamedItem("Free5").InnerText)
                            End If
                            If nodeTemp.Attributes.GetNamedItem("Free6") IsNot Nothing Then
                                xcComp.Free6 = Trim(nodeTemp.Attributes.GetNamedItem("Free6").InnerText)
                            End If
                            If nodeTemp.Attributes.GetNamedItem("Free7") IsNot Nothing Then
                                xcComp.Free7 = Trim(nodeTemp.Attributes.GetNamedItem("Free7").InnerText)
                            End If
                            If nodeTemp.Attributes.GetNamedItem("Free8") IsNot Nothing Then
                                xcComp.Free8 = Trim(nodeTemp.Attributes.GetNamedItem("Free8").InnerText)
                            End If
                            If nodeTemp.Attributes.GetNamedItem("Free9") IsNot Nothing Then
                                xcComp.Free9 = Trim(nodeTemp.Attributes.GetNamedItem("Free9").InnerText)
                            End If
                            If nodeTemp.Attributes.GetNamedItem("Free10") IsNot Nothing Then
                                xcComp.Free10 = Trim(nodeTemp.Attributes.GetNamedItem("Free10").InnerText)
                            End If
                        End If

                        ' The component is added only after every part of the element has been
                        ' read, so a failure partway through never adds a half-filled undercut.
                        AddUnderCut(xcComp)
                        xcComp = Nothing
                    Next
                End If
            End If

        Catch ex As Exception
            ' Appends to any earlier message with a CR/LF separator, so text from earlier failures
            ' is kept. The exception itself is discarded, and only this fixed text records the
            ' failure.
            If StrErrorMessage <> "" Then
                StrErrorMessage = StrErrorMessage & vbCrLf & "Error occurred while reading UnderCuts data."
            Else
                StrErrorMessage = "Error occurred while reading UnderCuts data."
            End If
        End Try


        ' Slot section, independent of the undercut section: it runs even if undercut reading
        ' failed, and its own failure does not undo undercuts already added.
        Try
            '****Read Manifold Slots Properties.
            nodeManifold_Slots = XMLRootNode.SelectSingleNode("Manifold_Slots")
            ' As with undercuts, a missing Manifold_Slots container skips this section without any
            ' message.
            If nodeManifold_Slots IsNot Nothing Then
                nodeList = nodeManifold_Slots.SelectNodes("Slot")
                If nodeList IsNot Nothing Then
                    For Each node In nodeList
                        ' A new CSlot is created per Slot element. Compared with undercuts, slots
                        ' read Width instead of Height, and no OffsetDistance or IsBuiltIn
                        ' attribute is read.
                        Dim xcComp As New CSlot
                        If node.Attributes.GetNamedItem("ComponentID") IsNot Nothing Then
                            xcComp.ComponentID = node.Attributes.GetNamedItem("ComponentID").InnerText
                        End If
                        If node.Attributes.GetNamedItem("SlotID") IsNot Nothing Then
                            xcComp.SlotID = node.Attributes.GetNamedItem("SlotID").InnerText
                        End If
                        If node.Attributes.GetNamedItem("MachiningID") IsNot Nothing Then
                            xcComp.MachiningID = node.Attributes.GetNamedItem("MachiningID").InnerText
                        End If
                        If node.Attributes.GetNamedItem("ParentCavityID") IsNot Nothing Then
                            xcComp.ParentCavityID = node.Attributes.GetNamedItem("ParentCavityID").InnerText
                        End If
                        If node.Attributes.GetNamedItem("Comments") IsNot Nothing Then
                            xcComp.Comments = node.Attributes.GetNamedItem("Comments").InnerText
                        End If
                        If node.Attributes.GetNamedItem("Diameter") IsNot Nothing Then
                            xcComp.Diameter = EvaluateToDouble(ReadDoubleValueFromXML(node.Attributes.GetNamedItem("Diameter").InnerText))
                        End If
                        ' Width uses the same two-step numeric conversion as Diameter and Depth;
                        ' an exception here ends the slot section, not just this attribute.
                        If node.Attributes.GetNamedItem("Width") IsNot Nothing Then
                            xcComp.Width = EvaluateToDouble(ReadDoubleValueFromXML(node.Attributes.GetNamedItem("Width").InnerText))
                        End If
                        If node.Attributes.GetNamedItem("Depth") IsNot Nothing Then
                            xcComp.Depth = EvaluateToDouble(ReadDoubleValueFromXML(node.Attributes.GetNamedItem("Depth").InnerText))
                        End If

                        If node.Attributes.GetNamedItem("Rotation") IsNot Nothing Then
                            xcComp.Rotation = EvaluateToDouble(ReadDoubleValueFromXML(node.Attributes.GetNamedItem("Rotation").InnerText))
                        End If

                        If node.Attributes.GetNamedItem("NetName") IsNot Nothing Then
                            xcComp.NetName = node.Attributes.GetNamedItem("NetName").InnerText
                        End If
                        ' Only IsActive is read tolerantly for slots. A failure converting it is
                        ' swallowed, while any other failing attribute ends the section.
                        If node.Attributes.GetNamedItem("IsActive") IsNot Nothing Then
                            Try
                                xcComp.IsActive = node.Attributes.GetNamedItem("IsActive").InnerText
                            Catch ex As Exception

                            End Try

                        End If

                        ''''''''''''''First at all read the Origin (Location)
                        Dim xcOrigin As New Cavity.CenterPoint
                        ' The slot origin follows the undercut rules: empty coordinate text gives
                        ' 0, a missing attribute leaves the default, and the point is assigned
                        ' only when Origin exists.
                        nodeTemp = node.SelectSingleNode("Origin")
                        If nodeTemp IsNot Nothing Then
                            'Read X values.
                            If nodeTemp.Attributes.GetNamedItem("X") IsNot Nothing Then
                                If (nodeTemp.Attributes.GetNamedItem("X").InnerText = "") Then
                                    xcOrigin.X = 0
                                Else
                                    xcOrigin.X = EvaluateToDouble(ReadDoubleValueFromXML(nodeTemp.Attributes.GetNamedItem("X").InnerText))
                                End If
                            End If

                            'Read Y values.
                            If nodeTemp.Attributes.GetNamedItem("Y") IsNot Nothing Then
                                If (nodeTemp.Attributes.GetNamedItem("Y").InnerText = "") Then
                                    xcOrigin.Y = 0
                                Else
                                    xcOrigin.Y = EvaluateToDouble(ReadDoubleValueFromXML(nodeTemp.Attributes.GetNamedItem("Y").InnerText))
                                End If
                            End If

                            'Read Z values.
                            If nodeTemp.Attributes.GetNamedItem("Z") IsNot Nothing Then
                                If (nodeTemp.Attributes.GetNamedItem("Z").InnerText = "") Then
                                    xcOrigin.Z = 0
                                Else
                                    xcOrigin.Z = EvaluateToDouble(ReadDoubleValueFromXML(nodeTemp.Attributes.GetNamedItem("Z").InnerText))
                                End If
                            End If
                            ' The point is stored on SlotCenterModelCord; the undercut equivalent
                            ' is UnderCutCenterModelCord, and the O-ring one is
                            ' oringCenterModelCord.
                            xcComp.SlotCenterModelCord = xcOrigin
                            xcOrigin = Nothing
                        End If

                        ''''''''''''''Second read the Axis (Normal) Vector.
                        Dim xcAxisVector As New Cavity.CavityUnitVector
                        ' Axis reading is identical to the undercut case, including the zero for
                        ' empty text.
                        nodeTemp = node.SelectSingleNode("Axis")
                        If nodeTemp IsNot Nothing Then
                            'Read X values.
                            If nodeTemp.Attributes.GetNamedItem("X") IsNot Nothing Then
                                If (nodeTemp.Attributes.GetNamedItem("X").InnerText = "") Then
                                    xcAxisVector.X = 0
                                Else
                                    xcAxisVector.X = EvaluateToDouble(ReadDoubleValueFromXML(nodeTemp.Attributes.GetNamedItem("X").InnerText))
                                End If
                            End If

                            'Read Y values.
                            If nodeTemp.Attributes.GetNamedItem("Y") IsNot Nothing Then
                                If (nodeTemp.Attributes.GetNamedItem("Y").InnerText = "") Then
                                    xcAxisVector.Y = 0
                                Else
                                    xcAxisVector.Y = EvaluateToDouble(ReadDoubleValueFromXML(nodeTemp.Attributes.GetNamedItem("Y").InnerText))
                                End If
                            End If

                            'Read Z values.
                            If nodeTemp.Attributes.GetNamedItem("Z") IsNot Nothing Then
                                If (nodeTemp.Attributes.GetNamedItem("Z").InnerText = "") Then
                                    xcAxisVector.Z = 0
                                Else
                                    xcAxisVector.Z = EvaluateToDouble(ReadDoubleValueFromXML(nodeTemp.Attributes.GetNamedItem("Z").InnerText))
                                End If
                            End If
                            xcComp.Axis = xcAxisVector
                            xcAxisVector = Nothing
                        End If

                        '''''''''''''Third LOOP THROUGH MACHINING OPERATIONS
                        nodeTemp = node.SelectSingleNode("Machining_Operations")
                        ' Slot machining rows use the same 1-based positional indexing. The For
                        ' statement resets z, so its value from the undercut section does not
                        ' carry over.
                        If nodeTemp IsNot Nothing Then
                            nodeSubDimension = nodeTemp.SelectNodes("Row") 'each line of machining (operation and tool...)
                            ' Count is evaluated once, when the loop starts, and the loop visits
                            ' rows 0 through Count - 1.
                            For z = 0 To nodeSubDimension.Count - 1 ' read all rows...
                                nodeTemp = nodeSubDimension.Item(z)
                                If nodeTemp.Attributes.GetNamedItem("Operation") IsNot Nothing Then
                                    xcComp.SetMachineOperation(z + 1, nodeTemp.Attributes.GetNamedItem("Operation").InnerText)
                                End If
                                If nodeTemp.Attributes.GetNamedItem("Tool") IsNot Nothing Then
                                    xcComp.SetMachineTool(z + 1, nodeTemp.Attributes.GetNamedItem("Tool").InnerText)
                                End If

                                'Read Machine(Operation header order) Dia. from XML.
                                If nodeTemp.Attributes.GetNamedItem("Diameter") IsNot Nothing Then
                                    xcComp.SetMachineDia(z + 1, ReadDoubleValueFromXML(nodeTemp.Attributes.GetNamedItem("Diameter").InnerText))
                                End If

                                'Read Machine(Operation header) Depth from XML.
                                If nodeTemp.Attributes.GetNamedItem("Depth") IsNot Nothing Then
                                    xcComp.SetMachineDepth(z + 1, (ReadDoubleValueFromXML(nodeTemp.Attributes.GetNamedItem("Depth").InnerText)))
                                End If
                            Next
                        End If

                        ' Free values for slots are trimmed and stored the same way as for
                        ' undercuts.
                        nodeTemp = node.SelectSingleNode("Free_Value")
                        If nodeTemp IsNot Nothing Then
                            If nodeTemp.Attributes.GetNamedItem("Free1") IsNot Nothing Then
                                xcComp.Free1 = Trim(nodeTemp.Attributes.GetNamedItem("Free1").InnerText)
                            End If
                            If nodeTemp.Attributes.GetNamedItem("Free2") IsNot Nothing Then
                                xcComp.Free2 = Trim(nodeTemp.Attributes.GetNamedItem("Free2").InnerText)
                            End If
                            If nodeTemp.Attributes.GetNamedItem("Free3") IsNot Nothing Then
                                xcComp.Free3 = Trim(nodeTemp.Attributes.GetNamedItem("Free3").InnerText)
                            End If
                            If nodeTemp.Attributes.GetNamedItem("Free4") IsNot Nothing Then
                                xcComp.Free4 = Trim(nodeTemp.Attributes.GetNamedItem("Free4").InnerText)
                            End If
                            If nodeTemp.Attributes.GetNamedItem("Free5") IsNot Nothing Then
                                xcComp.Free5 = Trim(nodeTemp.Attributes.GetNamedItem("Free5").InnerText)
                            End If
                            If nodeTemp.Attributes.GetNamedItem("Free6") IsNot Nothing Then
                                xcComp.Free6 = Trim(nodeTemp.Attributes.GetNamedItem("Free6").InnerText)
                            End If
                            If nodeTemp.Attributes.GetNamedItem("Free7") IsNot Nothing Then
                                xcComp.Free7 = Trim(nodeTemp.Attributes.GetNamedItem("Free7").InnerText)
                            End If
                            If nodeTemp.Attributes.GetNamedItem("Free8") IsNot Nothing Then
                                xcComp.Free8 = Trim(nodeTemp.Attributes.GetNamedItem("Free8").InnerText)
                            End If
                            If nodeTemp.Attributes.GetNamedItem("Free9") IsNot Nothing Then
                                xcComp.Free9 = Trim(nodeTemp.Attributes.GetNamedItem("Free9").InnerText)
                            End If
                            If nodeTemp.Attributes.GetNamedItem("Free10") IsNot Nothing Then
                                xcComp.Free10 = Trim(nodeTemp.Attributes.GetNamedItem("Free10").InnerText)
                            End If
                        End If

                        ' The slot is added only after all its parts were read without an
                        ' exception.
                        AddSlot(xcComp)
                        xcComp = Nothing
                    Next
                End If
            End If


        Catch ex As Exception
            ' Joins the slot message onto any undercut message already recorded, with a CR/LF
            ' between them, so a run where both sections fail leaves two lines.
            If StrErrorMessage <> "" Then
                StrErrorMessage = StrErrorMessage & vbCrLf & "Error occurred while reading Slots data."
            Else
                StrErrorMessage = "Error occurred while reading Slots data."
            End If
        End Try


        ' O-ring section, the last of the three; it is reached regardless of how the slot section
        ' ended.
        Try


            '****Read Manifold ORings Properties.
            nodeManifold_ORings = XMLRootNode.SelectSingleNode("Manifold_ORings")
            ' No Manifold_ORings container means no O-rings and no message.
            If nodeManifold_ORings IsNot Nothing Then
                nodeList = nodeManifold_ORings.SelectNodes("ORing")
                If nodeList IsNot Nothing Then
                    For Each node In nodeList
                        ' One CORing is created per ORing element and filled in the same order as
                        ' the other kinds: attributes, Origin, Axis, machining rows, free values.
                        Dim xcORing As New CORing
                        If node.Attributes.GetNamedItem("ComponentID") IsNot Nothing Then
                            xcORing.ComponentID = node.Attributes.GetNamedItem("ComponentID").InnerText
                        End If
                        If node.Attributes.GetNamedItem("ORingID") IsNot Nothing Then
                            ' The ORingID attribute maps to the OringID property; the casing
                            ' differs between the XML name and the property name.
                            xcORing.OringID = node.Attributes.GetNamedItem("ORingID").InnerText
                        End If
                        If node.Attributes.GetNamedItem("MachiningID") IsNot Nothing Then
                            xcORing.MachiningID = node.Attributes.GetNamedItem("MachiningID").InnerText
                        End If
                        If node.Attributes.GetNamedItem("ParentCavityID") IsNot Nothing Then
                            xcORing.ParentCavityID = node.Attributes.GetNamedItem("ParentCavityID").InnerText
                        End If
                        If node.Attributes.GetNamedItem("Comments") IsNot Nothing Then
                            xcORing.Comments = node.Attributes.GetNamedItem("Comments").InnerText
                        End If
                        If node.Attributes.GetNamedItem("Diameter") IsNot Nothing Then
                            ' The O-ring Diameter goes through ReadDoubleValueFromXML only,
                            ' whereas Width, Depth, GrooveRadius and Rotation also pass through
                            ' EvaluateToDouble.
                            xcORing.Diameter = ReadDoubleValueFromXML(node.Attributes.GetNamedItem("Diameter").InnerText)
                        End If
                        If node.Attributes.GetNamedItem("Width") IsNot Nothing Then
                            ' The XML attributes Width and Depth fill GrooveWidth and GrooveDepth
                            ' on the O-ring.
                            xcORing.GrooveWidth = EvaluateToDouble(ReadDoubleValueFromXML(node.Attributes.GetNamedItem("Width").InnerText))
                        End If
                        If node.Attributes.GetNamedItem("Depth") IsNot Nothing Then
                            xcORing.GrooveDepth = EvaluateToDouble(ReadDoubleValueFromXML(node.Attributes.GetNamedItem("Depth").InnerText))
                        End If
                        If node.Attributes.GetNamedItem("GrooveRadius") IsNot Nothing Then
                            xcORing.GrooveRadius = EvaluateToDouble(ReadDoubleValueFromXML(node.Attributes.GetNamedItem("GrooveRadius").InnerText))
                        End If
                        If node.Attributes.GetNamedItem("ORingDashNumber") IsNot Nothing Then
                            ' Dash number, inner and outer diameter and O-ring width are assigned
                            ' straight from the attribute text, with no helper call. With Option
                            ' Strict Off, any conversion these properties need happens at run
                            ' time, and a failure there ends the O-ring section.
                            xcORing.OringDashNumber = node.Attributes.GetNamedItem("ORingDashNumber").InnerText
                        End If
                        If node.Attributes.GetNamedItem("ORingInnerDiameter") IsNot Nothing Then
                            xcORing.OringInnerDia = node.Attributes.GetNamedItem("ORingInnerDiameter").InnerText
                        End If
                        If node.Attributes.GetNamedItem("ORingOuterDiameter") IsNot Nothing Then
                            xcORing.OringOuterDia = node.Attributes.GetNamedItem("ORingOuterDiameter").InnerText
                        End If
                        If node.Attributes.GetNamedItem("ORingWidth") IsNot Nothing Then
                            xcORing.OringWidth = node.Attributes.GetNamedItem("ORingWidth").InnerText
                        End If
                        ' IsCounterBore is assigned from its text without a local Try, unlike
                        ' IsActive and IsBuiltIn. If the assignment throws, the whole O-ring
                        ' section ends.
                        If node.Attributes.GetNamedItem("IsCounterBore") IsNot Nothing Then
                            xcORing.IsCounterbore = node.Attributes.GetNamedItem("IsCounterBore").InnerText
                        End If
                        If node.Attributes.GetNamedItem("Rotation") IsNot Nothing Then
                            xcORing.Rotation = EvaluateToDouble(ReadDoubleValueFromXML(node.Attributes.GetNamedItem("Rotation").InnerText))
                        End If
                        If node.Attributes.GetNamedItem("NetName") IsNot Nothing Then
                            xcORing.NetName = node.Attributes.GetNamedItem("NetName").InnerText
                        End If
                        If node.Attributes.GetNamedItem("IsActive") IsNot Nothing Then
                            Try
                                xcORing.IsActive = node.Attributes.GetNamedItem("IsActive").InnerText
                            Catch ex As Exception

                            End Try

                        End If

                        ' IsBuiltIn maps to IsBuiltInOR here; a failing assignment is swallowed
                        ' and reading continues.
                        If node.Attributes.GetNamedItem("IsBuiltIn") IsNot Nothing Then
                            Try
                                xcORing.IsBuiltInOR = node.Attributes.GetNamedItem("IsBuiltIn").InnerText
                            Catch ex As Exception

                            End Try

                        End If

                        ''''''''''''''First at all read the Origin (Location)
                        Dim xcOrigin As New Cavity.CenterPoint
                        ' The O-ring origin is read with the same empty-means-zero rule as the
                        ' other kinds.
                        nodeTemp = node.SelectSingleNode("Origin")
                        If nodeTemp IsNot Nothing Then
                            'Read X values.
                            If nodeTemp.Attributes.GetNamedItem("X") IsNot Nothing Then
                                If (nodeTemp.Attributes.GetNamedItem("X").InnerText = "") Then
                                    xcOrigin.X = 0
                                Else
                                    xcOrigin.X = EvaluateToDouble(ReadDoubleValueFromXML(nodeTemp.Attributes.GetNamedItem("X").InnerText))
                                End If
                            End If

                            'Read Y values.
                            If nodeTemp.Attributes.GetNamedItem("Y") IsNot Nothing Then
                                If (nodeTemp.Attributes.GetNamedItem("Y").InnerText = "") Then
                                    xcOrigin.Y = 0
                                Else
                                    xcOrigin.Y = EvaluateToDouble(ReadDoubleValueFromXML(nodeTemp.Attributes.GetNamedItem("Y").InnerText))
                                End If
                            End If

                            'Read Z values.
                            If nodeTemp.Attributes.GetNamedItem("Z") IsNot Nothing Then
                                If (nodeTemp.Attributes.GetNamedItem("Z").InnerText = "") Then
                                    xcOrigin.Z = 0
                                Else
                                    xcOrigin.Z = EvaluateToDouble(ReadDoubleValueFromXML(nodeTemp.Attributes.GetNamedItem("Z").InnerText))
                                End If
                            End If
                            ' The point is assigned to oringCenterModelCord only when an Origin
                            ' child was found.
                            xcORing.oringCenterModelCord = xcOrigin
                            xcOrigin = Nothing
                        End If

                        ''''''''''''''Second read the Axis (Normal) Vector.
                        Dim xcAxisVector As New Cavity.CavityUnitVector
                        ' The O-ring axis is read like the undercut and slot axes.
                        nodeTemp = node.SelectSingleNode("Axis")
                        If nodeTemp IsNot Nothing Then
                            'Read X values.
                            If nodeTemp.Attributes.GetNamedItem("X") IsNot Nothing Then
                                If (nodeTemp.Attributes.GetNamedItem("X").InnerText = "") Then
                                    xcAxisVector.X = 0
                                Else
                                    xcAxisVector.X = EvaluateToDouble(ReadDoubleValueFromXML(nodeTemp.Attributes.GetNamedItem("X").InnerText))
                                End If
                            End If

                            'Read Y values.
                            If nodeTemp.Attributes.GetNamedItem("Y") IsNot Nothing Then
                                If (nodeTemp.Attributes.GetNamedItem("Y").InnerText = "") Then
                                    xcAxisVector.Y = 0
                                Else
                                    xcAxisVector.Y = EvaluateToDouble(ReadDoubleValueFromXML(nodeTemp.Attributes.GetNamedItem("Y").InnerText))
                                End If
                            End If

                            'Read Z values.
                            If nodeTemp.Attributes.GetNamedItem("Z") IsNot Nothing Then
                                If (nodeTemp.Attributes.GetNamedItem("Z").InnerText = "") Then
                                    xcAxisVector.Z = 0
                                Else
                                    xcAxisVector.Z = EvaluateToDouble(ReadDoubleValueFromXML(nodeTemp.Attributes.GetNamedItem("Z").InnerText))
                                End If
                            End If
                            ' An absent Axis element leaves the O-ring's Axis as initialized.
                            xcORing.Axis = xcAxisVector
                            xcAxisVector = Nothing
                        End If

                        '''''''''''''Third LOOP THROUGH MACHINING OPERATIONS
                        nodeTemp = node.SelectSingleNode("Machining_Operations")
                        ' Machining rows for O-rings follow the same 1-based positional rule; a
                        ' Machining_Operations element with no Row children sets nothing.
                        If nodeTemp IsNot Nothing Then
                            nodeSubDimension = nodeTemp.SelectNodes("Row") 'each line of machining (operation and tool...)
                            For z = 0 To nodeSubDimension.Count - 1 ' read all rows...
                                nodeTemp = nodeSubDimension.Item(z)
                                If nodeTemp.Attributes.GetNamedItem("Operation") IsNot Nothing Then
                                    xcORing.SetMachineOperation(z + 1, nodeTemp.Attributes.GetNamedItem("Operation").InnerText)
                                End If
                                If nodeTemp.Attributes.GetNamedItem("Tool") IsNot Nothing Then
                                    xcORing.SetMachineTool(z + 1, nodeTemp.Attributes.GetNamedItem("Tool").InnerText)
                                End If

                                'Read Machine(Operation header order) Dia. from XML.
                                If nodeTemp.Attributes.GetNamedItem("Diameter") IsNot Nothing Then
                                    ' Diameter and Depth of each row use ReadDoubleValueFromXML
                                    ' alone, as in the other two sections.
                                    xcORing.SetMachineDia(z + 1, ReadDoubleValueFromXML(nodeTemp.Attributes.GetNamedItem("Diameter").InnerText))
                                End If

                                'Read Machine(Operation header) Depth from XML.
                                If nodeTemp.Attributes.GetNamedItem("Depth") IsNot Nothing Then
                                    xcORing.SetMachineDepth(z + 1, (ReadDoubleValueFromXML(nodeTemp.Attributes.GetNamedItem("Depth").InnerText)))
                                End If
                            Next
                        End If

                        ' Free1 to Free10 for O-rings are trimmed; absent attributes leave the
                        ' field unchanged.
                        nodeTemp = node.SelectSingleNode("Free_Value")
                        If nodeTemp IsNot Nothing Then
                            If nodeTemp.Attributes.GetNamedItem("Free1") IsNot Nothing Then
                                xcORing.Free1 = Trim(nodeTemp.Attributes.GetNamedItem("Free1").InnerText)
                            End If
                            If nodeTemp.Attributes.GetNamedItem("Free2") IsNot Nothing Then
                                xcORing.Free2 = Trim(nodeTemp.Attributes.GetNamedItem("Free2").InnerText)
                            End If
                            If nodeTemp.Attributes.GetNamedItem("Free3") IsNot Nothing Then
                                xcORing.Free3 = Trim(nodeTemp.Attributes.GetNamedItem("Free3").InnerText)
                            End If
                            If nodeTemp.Attributes.GetNamedItem("Free4") IsNot Nothing Then
                                xcORing.Free4 = Trim(nodeTemp.Attributes.GetNamedItem("Free4").InnerText)
                            End If
                            If nodeTemp.Attributes.GetNamedItem("Free5") IsNot Nothing Then
                                xcORing.Free5 = Trim(nodeTemp.Attributes.GetNamedItem("Free5").InnerText)
                            End If
                            If nodeTemp.Attributes.GetNamedItem("Free6") IsNot Nothing Then
                                xcORing.Free6 = Trim(nodeTemp.Attributes.GetNamedItem("Free6").InnerText)
                            End If
                            If nodeTemp.Attributes.GetNamedItem("Free7") IsNot Nothing Then
                                xcORing.Free7 = Trim(nodeTemp.Attributes.GetNamedItem("Free7").InnerText)
                            End If
                            If nodeTemp.Attributes.GetNamedItem("Free8") IsNot Nothing Then
                                xcORing.Free8 = Trim(nodeTemp.Attributes.GetNamedItem("Free8").InnerText)
                            End If
                            If nodeTemp.Attributes.GetNamedItem("Free9") IsNot Nothing Then
                                xcORing.Free9 = Trim(nodeTemp.Attributes.GetNamedItem("Free9").InnerText)
                            End If
                            If nodeTemp.Attributes.GetNamedItem("Free10") IsNot Nothing Then
                                xcORing.Free10 = Trim(nodeTemp.Attributes.GetNamedItem("Free10").InnerText)
                            End If
                        End If

                        ' The O-ring is added only after the whole element was read. On an earlier
                        ' exception in this element, the O-ring is dropped and the remaining ORing
                        ' elements are not visited.
                        AddOring(xcORing)
                        xcORing = Nothing
                    Next
                End If
            End If

        Catch ex As Exception
            ' Appended like the other section messages, after any earlier text; the exception
            ' detail is not kept.
            If StrErrorMessage <> "" Then
                StrErrorMessage = StrErrorMessage & vbCrLf & "Error occurred while reading oRings data."
            Else
                StrErrorMessage = "Error occurred while reading ORings data."
            End If
        End Try
    End Sub
End Class
