' Reads the undercut, slot and O-ring definitions under an XML root node and hands each one to the
' manifold through AddUnderCut, AddSlot and AddOring. The three kinds are read in a fixed order,
' each inside its own Try block. A failure while reading one kind appends a line to the shared
' StrErrorMessage field and moves on to the next kind, and nothing here undoes items already
' passed to the Add methods. For each element the code creates a new object, copies the attributes
' that are present, reads the optional Origin, Axis, Machining_Operations and Free_Value child
' nodes, and only then hands the object over.
Imports System.Runtime.InteropServices
Imports System.Xml
Imports System.Xml.XPath
Imports System.Math
Partial Public Class Manifold


#Region "oInputManifold Functions"
    ''' <summary>
    ''' Function Provided To Add Any Number Of General Purpose CustomizedCavities
    ''' (UnderCuts, Slots and ORings) from the Xml File to the Manifold
    ''' </summary>
    ''' <param name="XMLRootNode">Provides Access to Xml File</param>
    Private Sub AddMiscCavitiesToManofold(ByVal XMLRootNode As XmlNode)
        ' Zero-based position of the current Row inside a Machining_Operations node. The setters
        ' receive nodecount + 1, so machining slots are numbered from 1. It is reset to 0 before
        ' every Row loop because all three sections share it.
        Dim nodecount As Integer

        ' These XML variables are declared once and reused by the undercut, slot and O-ring
        ' sections. Each section assigns them again before reading them, so no value carries over
        ' from one section to the next.
        Dim oxmlSubn1 As XmlNode
        Dim oxmlSubn2 As XmlNode
        Dim oxmlSubn4 As XmlNode
        Dim oxmlSubn11 As XmlNodeList
        Dim oxmlSubn12 As XmlNodeList

        ' Keeps undercut errors inside this section. If one element throws, the remaining undercut
        ' elements are skipped, but the slot and O-ring sections below still run.
        Try

            'Start Of UnderCuts

            oxmlSubn1 = XMLRootNode.SelectSingleNode("Manifold_UnderCuts")
            ' A root without a Manifold_UnderCuts child is not an error. The whole section is
            ' skipped and no message is added to StrErrorMessage.
            If Not (oxmlSubn1 Is Nothing) Then
                ' Only direct UnderCut children of Manifold_UnderCuts are selected, so UnderCut
                ' elements nested deeper are not picked up.
                oxmlSubn11 = oxmlSubn1.SelectNodes("UnderCut")
                If Not (oxmlSubn11 Is Nothing) Then
                    Dim ouCValue As CUnderCut
                    ' Elements are processed in document order, so AddUnderCut receives the
                    ' undercuts in the same order they appear in the file.
                    For Each oxmlSubn2 In oxmlSubn11 'Get Instance of all the UnderCuts That has to be Added to the Manifold
                        ' A new instance is made for every element. Every element therefore starts
                        ' from the class defaults, and no element keeps values left over from the
                        ' one before it.
                        ouCValue = New CUnderCut
                        ' Identifier and text attributes are copied exactly as written, with no
                        ' trimming. An absent attribute leaves the property at whatever the new
                        ' instance holds.
                        If oxmlSubn2.Attributes.GetNamedItem("ComponentID") IsNot Nothing Then
                            ouCValue.ComponentID = oxmlSubn2.Attributes.GetNamedItem("ComponentID").InnerText
                        End If
                        If oxmlSubn2.Attributes.GetNamedItem("UnderCutID") IsNot Nothing Then
                            ouCValue.UnderCutID = oxmlSubn2.Attributes.GetNamedItem("UnderCutID").InnerText
                        End If
                        If oxmlSubn2.Attributes.GetNamedItem("MachiningID") IsNot Nothing Then
                            ouCValue.MachiningID = oxmlSubn2.Attributes.GetNamedItem("MachiningID").InnerText
                        End If
                        If oxmlSubn2.Attributes.GetNamedItem("ParentCavityID") IsNot Nothing Then
                            ouCValue.ParentCavityID = oxmlSubn2.Attributes.GetNamedItem("ParentCavityID").InnerText
                        End If
                        If oxmlSubn2.Attributes.GetNamedItem("Comments") IsNot Nothing Then
                            ouCValue.Comments = oxmlSubn2.Attributes.GetNamedItem("Comments").InnerText
                        End If
                        If oxmlSubn2.Attributes.GetNamedItem("Diameter") IsNot Nothing Then
                            ' Numeric attributes go through two steps: the raw text is passed to
                            ' ReadDoubleValueFromXML, and that result is passed to
                            ' EvaluateToDouble. Any exception from either call reaches the section
                            ' Catch and stops the remaining undercuts.
                            ouCValue.Diameter = EvaluateToDouble(ReadDoubleValueFromXML(oxmlSubn2.Attributes.GetNamedItem("Diameter").InnerText))
                        End If
                        If oxmlSubn2.Attributes.GetNamedItem("Height") IsNot Nothing Then
                            ouCValue.Height = EvaluateToDouble(ReadDoubleValueFromXML(oxmlSubn2.Attributes.GetNamedItem("Height").InnerText))
                        End If
                        If oxmlSubn2.Attributes.GetNamedItem("Depth") IsNot Nothing Then
                            ouCValue.Depth = EvaluateToDouble(ReadDoubleValueFromXML(oxmlSubn2.Attributes.GetNamedItem("Depth").InnerText))
                        End If
                        If oxmlSubn2.Attributes.GetNamedItem("OffsetDistance") IsNot Nothing Then
                            ouCValue.OffsetDistance = EvaluateToDouble(ReadDoubleValueFromXML(oxmlSubn2.Attributes.GetNamedItem("OffsetDistance").InnerText))
                        End If
                        If oxmlSubn2.Attributes.GetNamedItem("Rotation") IsNot Nothing Then
                            ouCValue.Rotation = EvaluateToDouble(ReadDoubleValueFromXML(oxmlSubn2.Attributes.GetNamedItem("Rotation").InnerText))
                        End If
                        If oxmlSubn2.Attributes.GetNamedItem("NetName") IsNot Nothing Then
                            ouCValue.NetName = oxmlSubn2.Attributes.GetNamedItem("NetName").InnerText
                        End If
                        If oxmlSubn2.Attributes.GetNamedItem("IsActive") IsNot Nothing Then
                            ' This local Try means an IsActive value that CBool cannot convert is
                            ' ignored, and the property keeps its default. CBool accepts "True" or
                            ' "False" in any case, and numeric text as well: "1" gives True and
                            ' "0" gives False, while "yes" throws and is swallowed here.
                            Try
                                ouCValue.IsActive = CBool(oxmlSubn2.Attributes.GetNamedItem("IsActive").InnerText)
                            Catch ex As Exception

                            End Try
                        End If
                        If oxmlSubn2.Attributes.GetNamedItem("IsBuiltIn") IsNot Nothing Then
                            ' IsBuiltIn is handled the same way as IsActive. A value that does not
                            ' convert is dropped quietly instead of ending the undercut section.
                            Try
                                ouCValue.IsBuiltInCavity = CBool(oxmlSubn2.Attributes.GetNamedItem("IsBuiltIn").InnerText)
                            Catch ex As Exception

                            End Try
                        End If

                        ' Origin is optional. Without it the UnderCutCenterModelCord property is
                        ' never assigned and keeps the instance default.
                        oxmlSubn4 = oxmlSubn2.SelectSingleNode("Origin") 'node contains the Cavity function Center
                        If Not (oxmlSubn4) Is Nothing Then
                            ' The point is filled field by field without New, so it acts as a
                            ' structure. A Dim without an initializer inside a loop keeps its
                            ' value from one pass to the next in VB, which is why it is reset
                            ' after use further down.
                            Dim ooPoint As Cavity.CenterPoint
                            If Not (oxmlSubn4.Attributes.GetNamedItem("X")) Is Nothing Then
                                ' An attribute that is present but empty gives 0 without calling
                                ' the parsers. Checking for empty first stops "" from reaching
                                ' ReadDoubleValueFromXML, so an empty coordinate cannot throw and
                                ' abort the section.
                                If oxmlSubn4.Attributes.GetNamedItem("X").InnerText = "" Then ooPoint.X = 0 Else ooPoint.X = EvaluateToDouble(ReadDoubleValueFromXML(oxmlSubn4.Attributes.GetNamedItem("X").InnerText))
                            End If
                            If Not oxmlSubn4.Attributes.GetNamedItem("Y") Is Nothing Then
                                If oxmlSubn4.Attributes.GetNamedItem("Y").InnerText = "" Then ooPoint.Y = 0 Else ooPoint.Y = EvaluateToDouble(ReadDoubleValueFromXML(oxmlSubn4.Attributes.GetNamedItem("Y").InnerText))
                            End If
                            If Not oxmlSubn4.Attributes.GetNamedItem("Z") Is Nothing Then
                                If oxmlSubn4.Attributes.GetNamedItem("Z").InnerText = "" Then ooPoint.Z = 0 Else ooPoint.Z = EvaluateToDouble(ReadDoubleValueFromXML(oxmlSubn4.Attributes.GetNamedItem("Z").InnerText))
                            End If
                            ' The point is assigned as a whole, so the undercut receives X, Y and
                            ' Z together.
                            ouCValue.UnderCutCenterModelCord = ooPoint
                            ' Resetting to Nothing sets every coordinate back to its default.
                            ' Without this, the next element's Origin that lacks, say, Z would
                            ' reuse this element's Z. With the reset, a missing coordinate becomes
                            ' 0, the same result as an empty one.
                            ooPoint = Nothing
                        End If

                        ' The Axis components are stored exactly as read and are not normalised
                        ' here. For example, X="0" Y="0" Z="2" is kept as (0, 0, 2) even though
                        ' the type name says unit vector.
                        oxmlSubn4 = oxmlSubn2.SelectSingleNode("Axis")
                        If Not (oxmlSubn4) Is Nothing Then
                            Dim oVect As Cavity.CavityUnitVector
                            If Not (oxmlSubn4.Attributes.GetNamedItem("X")) Is Nothing Then
                                If oxmlSubn4.Attributes.GetNamedItem("X").InnerText = "" Then oVect.X = 0 Else oVect.X = EvaluateToDouble(ReadDoubleValueFromXML(oxmlSubn4.Attributes.GetNamedItem("X").InnerText))
                            End If
                            If Not oxmlSubn4.Attributes.GetNamedItem("Y") Is Nothing Then
                                If oxmlSubn4.Attributes.GetNamedItem("Y").InnerText = "" Then oVect.Y = 0 Else oVect.Y = EvaluateToDouble(ReadDoubleValueFromXML(oxmlSubn4.Attributes.GetNamedItem("Y").InnerText))
                            End If
                            If Not oxmlSubn4.Attributes.GetNamedItem("Z") Is Nothing Then
                                If oxmlSubn4.Attributes.GetNamedItem("Z").InnerText = "" Then oVect.Z = 0 Else oVect.Z = EvaluateToDouble(ReadDoubleValueFromXML(oxmlSubn4.Attributes.GetNamedItem("Z").InnerText))
                            End If
                            ouCValue.Axis = oVect
                            ' This clears the vector for the same reason the point was cleared: a
                            ' later Axis with missing components must not inherit this element's
                            ' values.
                            oVect = Nothing
                        End If

                        ' Machining_Operations is optional. When it is absent, none of the
                        ' SetMachine* methods is called for this undercut.
                        oxmlSubn4 = oxmlSubn2.SelectSingleNode("Machining_Operations")
                        If Not (oxmlSubn4) Is Nothing Then
                            oxmlSubn12 = oxmlSubn4.SelectNodes("Row")
                            nodecount = 0
                            ' With zero Row children, Count - 1 is -1 and the loop body never
                            ' runs. With three rows, nodecount takes 0, 1 and 2, and the setters
                            ' receive slots 1, 2 and 3.
                            While nodecount <= oxmlSubn12.Count - 1
                                Dim oxmloxmlSubn5 As XmlNode
                                oxmloxmlSubn5 = oxmlSubn12.Item(nodecount)
                                ' Each of the four Row attributes is checked separately. A Row
                                ' that has an Operation but no Tool sets only the operation for
                                ' its slot and leaves that slot's tool untouched.
                                If Not (oxmloxmlSubn5.Attributes.GetNamedItem("Operation") Is Nothing) Then
                                    ouCValue.SetMachineOperation(nodecount + 1, oxmloxmlSubn5.Attributes.GetNamedItem("Operation").InnerText)
                                End If
                                If Not (oxmloxmlSubn5.Attributes.GetNamedItem("Tool") Is Nothing) Then
                                    ouCValue.SetMachineTool(nodecount + 1, oxmloxmlSubn5.Attributes.GetNamedItem("Tool").InnerText)
                                End If

                                If Not (oxmloxmlSubn5.Attributes.GetNamedItem("Diameter") Is Nothing) Then
                                    ' Unlike the cavity-level numbers, row Diameter and Depth go
                                    ' only through ReadDoubleValueFromXML, and that result is
                                    ' passed straight to the setter.
                                    ouCValue.SetMachineDia(nodecount + 1, ReadDoubleValueFromXML(oxmloxmlSubn5.Attributes.GetNamedItem("Diameter").InnerText))
                                End If
                                If Not (oxmloxmlSubn5.Attributes.GetNamedItem("Depth") Is Nothing) Then
                                    ouCValue.SetMachineDepth(nodecount + 1, ReadDoubleValueFromXML(oxmloxmlSubn5.Attributes.GetNamedItem("Depth").InnerText))
                                End If
                                nodecount = nodecount + 1
                            End While
                        End If

                        ' Free_Value holds up to ten free-form text fields. Each one is set only
                        ' if its attribute exists, so a Free_Value with just Free3 fills Free3 and
                        ' leaves the other nine at their defaults.
                        oxmlSubn4 = oxmlSubn2.SelectSingleNode("Free_Value")
                        If Not (oxmlSubn4) Is Nothing Then
                            If Not (oxmlSubn4.Attributes.GetNamedItem("Free1") Is Nothing) Then
                                ' Trim removes leading and trailing spaces only. For example, "  A
                                ' 1  " is stored as "A 1". This makes Free values the only text in
                                ' this method that is trimmed before storing.
                                ouCValue.Free1 = Trim(oxmlSubn4.Attributes.GetNamedItem("Free1").InnerText)
                            End If
                            If Not (oxmlSubn4.Attributes.GetNamedItem("Free2") Is Nothing) Then
                                ouCValue.Free2 = Trim(oxmlSubn4.Attributes.GetNamedItem("Free2").InnerText)
                            End If
                            If Not (oxmlSubn4.Attributes.GetNamedItem("Free3") Is Nothing) Then
                                ouCValue.Free3 = Trim(oxmlSubn4.Attributes.GetNamedItem("Free3").InnerText)
                            End If
                            If Not (oxmlSubn4.Attributes.GetNamedItem("Free4") Is Nothing) Then
                                ouCValue.Free4 = Trim(oxmlSubn4.Attributes.GetNamedItem("Free4").InnerText)
                            End If
                            If Not (oxmlSubn4.Attributes.GetNamedItem("Free5") Is Nothing) Then
                                ouCValue.Free5 = Trim(oxmlSubn4.Attributes.GetNamedItem("Free5").InnerText)
                            End If
                            If Not (oxmlSubn4.Attributes.GetNamedItem("Free6") Is Nothing) Then
                                ouCValue.Free6 = Trim(oxmlSubn4.Attributes.GetNamedItem("Free6").InnerText)
                            End If
                            If Not (oxmlSubn4.Attributes.GetNamedItem("Free7") Is Nothing) Then
                                ouCValue.Free7 = Trim(oxmlSubn4.Attributes.GetNamedItem("Free7").InnerText)
                            End If
                            If Not (oxmlSubn4.Attributes.GetNamedItem("Free8") Is Nothing) Then
                                ouCValue.Free8 = Trim(oxmlSubn4.Attributes.GetNamedItem("Free8").InnerText)
                            End If
                            If Not (oxmlSubn4.Attributes.GetNamedItem("Free9") Is Nothing) Then
                                ouCValue.Free9 = Trim(oxmlSubn4.Attributes.GetNamedItem("Free9").InnerText)
                            End If
                            If Not (oxmlSubn4.Attributes.GetNamedItem("Free10") Is Nothing) Then
                                ouCValue.Free10 = Trim(oxmlSubn4.Attributes.GetNamedItem("Free10").InnerText)
                            End If
                        End If
                        ' The undercut is handed over only after every attribute and child node
                        ' has been read. Once it is passed in, a later failure in another element
                        ' does not affect it.
                        AddUnderCut(ouCValue)
                        ' This drops the local reference. The next pass of the loop creates a new
                        ' instance anyway.
                        ouCValue = Nothing
                    Next
                End If
            End If
            'End of Undercuts 
        Catch ex As Exception
            ' The message is added on a new line after any earlier text, or starts the field if it
            ' is empty. For example, if undercuts and then slots both fail, the field holds the
            ' undercut message, a CR LF, and then the slot message.
            If StrErrorMessage <> "" Then StrErrorMessage = StrErrorMessage & vbCrLf & "Error occurred while reading UnderCuts data." Else StrErrorMessage = "Error occurred while reading UnderCuts data."
        End Try

        ' The slot section runs whether or not the undercut section failed. An exception here only
        ' stops the remaining Slot elements.
        Try
            'Start Of Slots
            oxmlSubn1 = XMLRootNode.SelectSingleNode("Manifold_Slots")
            ' A missing Manifold_Slots node skips slots silently, just as a missing undercut
            ' container does.
            If Not (oxmlSubn1) Is Nothing Then
                oxmlSubn11 = oxmlSubn1.SelectNodes("Slot")
                If Not (oxmlSubn11 Is Nothing) Then
                    ' This variable is declared again with the same name as in the undercut block,
                    ' but as CSlot. Each Try block has its own scope, so the two declarations do
                    ' not clash.
                    Dim ouCValue As CSlot
                    For Each oxmlSubn2 In oxmlSubn11 'Get Instance of all the Slots That has to be Added to the Manifold
                        ' Each slot starts as a new CSlot, so properties whose attributes are
                        ' absent keep that type's defaults and never earlier slot values.
                        ouCValue = New CSlot
                        If Not (oxmlSubn2.Attributes.GetNamedItem("ComponentID")) Is Nothing Then
                            ouCValue.ComponentID = oxmlSubn2.Attributes.GetNamedItem("ComponentID").InnerText
                        End If
                        ' SlotID is copied as raw text. This reader does not check that slot IDs
                        ' are unique, so duplicates are passed through to AddSlot unchanged.
                        If oxmlSubn2.Attributes.GetNamedItem("SlotID") IsNot Nothing Then
                            ouCValue.SlotID = oxmlSubn2.Attributes.GetNamedItem("SlotID").InnerText
                        End If
                        If oxmlSubn2.Attributes.GetNamedItem("MachiningID") IsNot Nothing Then
                            ouCValue.MachiningID = oxmlSubn2.Attributes.GetNamedItem("MachiningID").InnerText
                        End If
                        If oxmlSubn2.Attributes.GetNamedItem("ParentCavityID") IsNot Nothing Then
                            ouCValue.ParentCavityID = oxmlSubn2.Attributes.GetNamedItem("ParentCavityID").InnerText
                        End If
                        If oxmlSubn2.Attributes.GetNamedItem("Comments") IsNot Nothing Then
                            ouCValue.Comments = oxmlSubn2.Attributes.GetNamedItem("Comments").InnerText
                        End If
                        If oxmlSubn2.Attributes.GetNamedItem("Diameter") IsNot Nothing Then
                            ouCValue.Diameter = EvaluateToDouble(ReadDoubleValueFromXML(oxmlSubn2.Attributes.GetNamedItem("Diameter").InnerText))
                        End If
                        ' Slots read Width where undercuts read Height and OffsetDistance. Any
                        ' other attributes on a Slot element are ignored.
                        If oxmlSubn2.Attributes.GetNamedItem("Width") IsNot Nothing Then
                            ouCValue.Width = EvaluateToDouble(ReadDoubleValueFromXML(oxmlSubn2.Attributes.GetNamedItem("Width").InnerText))
                        End If
                        If oxmlSubn2.Attributes.GetNamedItem("Depth") IsNot Nothing Then
                            ouCValue.Depth = EvaluateToDouble(ReadDoubleValueFromXML(oxmlSubn2.Attributes.GetNamedItem("Depth").InnerText))
                        End If
                        If oxmlSubn2.Attributes.GetNamedItem("Rotation") IsNot Nothing Then
                            ouCValue.Rotation = EvaluateToDouble(ReadDoubleValueFromXML(oxmlSubn2.Attributes.GetNamedItem("Rotation").InnerText))
                        End If
                        If oxmlSubn2.Attributes.GetNamedItem("NetName") IsNot Nothing Then
                            ouCValue.NetName = oxmlSubn2.Attributes.GetNamedItem("NetName").InnerText
                        End If
                        ' Slots read only IsActive among the flags. An IsBuiltIn attribute on a
                        ' Slot element is never looked at.
                        If oxmlSubn2.Attributes.GetNamedItem("IsActive") IsNot Nothing Then
                            Try
                                ouCValue.IsActive = CBool(oxmlSubn2.Attributes.GetNamedItem("IsActive").InnerText)
                            Catch ex As Exception

                            End Try
                        End If
                        ' The Origin, Axis, machining and Free_Value handling below matches the
                        ' undercut section. The only difference is that the centre goes into
                        ' SlotCenterModelCord.
                        oxmlSubn4 = oxmlSubn2.SelectSingleNode("Origin") 'node contains the Cavity function Center
                        If Not (oxmlSubn4) Is Nothing Then
                            Dim ooPoint As Cavity.CenterPoint
                            If Not (oxmlSubn4.Attributes.GetNamedItem("X")) Is Nothing Then
                                If oxmlSubn4.Attributes.GetNamedItem("X").InnerText = "" Then ooPoint.X = 0 Else ooPoint.X = EvaluateToDouble(ReadDoubleValueFromXML(oxmlSubn4.Attributes.GetNamedItem("X").InnerText))
                            End If
                            If Not oxmlSubn4.Attributes.GetNamedItem("Y") Is Nothing Then
                                If oxmlSubn4.Attributes.GetNamedItem("Y").InnerText = "" Then ooPoint.Y = 0 Else ooPoint.Y = EvaluateToDouble(ReadDoubleValueFromXML(oxmlSubn4.Attributes.GetNamedItem("Y").InnerText))
                            End If
                            If Not oxmlSubn4.Attributes.GetNamedItem("Z") Is Nothing Then
                                If oxmlSubn4.Attributes.GetNamedItem("Z").InnerText = "" Then ooPoint.Z = 0 Else ooPoint.Z = EvaluateToDouble(ReadDoubleValueFromXML(oxmlSubn4.Attributes.GetNamedItem("Z").InnerText))
                            End If
                            ouCValue.SlotCenterModelCord = ooPoint
                            ' Because the point is cleared after each slot, a missing coordinate
                            ' on the next slot becomes 0 and does not inherit this slot's
                            ' coordinate.
                            ooPoint = Nothing
                        End If

                        oxmlSubn4 = oxmlSubn2.SelectSingleNode("Axis")
                        If Not (oxmlSubn4) Is Nothing Then
                            Dim oVect As Cavity.CavityUnitVector
                            If Not (oxmlSubn4.Attributes.GetNamedItem("X")) Is Nothing Then
                                If oxmlSubn4.Attributes.GetNamedItem("X").InnerText = "" Then oVect.X = 0 Else oVect.X = EvaluateToDouble(ReadDoubleValueFromXML(oxmlSubn4.Attributes.GetNamedItem("X").InnerText))
                            End If
                            If Not oxmlSubn4.Attributes.GetNamedItem("Y") Is Nothing Then
                                If oxmlSubn4.Attributes.GetNamedItem("Y").InnerText = "" Then oVect.Y = 0 Else oVect.Y = EvaluateToDouble(ReadDoubleValueFromXML(oxmlSubn4.Attributes.GetNamedItem("Y").InnerText))
                            End If
                            If Not oxmlSubn4.Attributes.GetNamedItem("Z") Is Nothing Then
                                If oxmlSubn4.Attributes.GetNamedItem("Z").InnerText = "" Then oVect.Z = 0 Else oVect.Z = EvaluateToDouble(ReadDoubleValueFromXML(oxmlSubn4.Attributes.GetNamedItem("Z").InnerText))
                            End If
                            ouCValue.Axis = oVect
                            ' The axis is cleared so that the next slot's missing components
                            ' become 0.
                            oVect = Nothing
                        End If

                        oxmlSubn4 = oxmlSubn2.SelectSingleNode("Machining_Operations")
                        If Not (oxmlSubn4) Is Nothing Then
                            oxmlSubn12 = oxmlSubn4.SelectNodes("Row")
                            nodecount = 0
                            ' Rows are numbered from 1 in document order here too. The setter slot
                            ' number comes only from the row's position in the XML, not from any
                            ' attribute on the Row.
                            While nodecount <= oxmlSubn12.Count - 1
                                Dim oxmloxmlSubn5 As XmlNode
                                oxmloxmlSubn5 = oxmlSubn12.Item(nodecount)
                                If Not (oxmloxmlSubn5.Attributes.GetNamedItem("Operation") Is Nothing) Then
                                    ' An operation name is passed as raw text. What happens to a
                                    ' slot number beyond the machining table's size depends on
                                    ' SetMachineOperation.
                                    ouCValue.SetMachineOperation(nodecount + 1, oxmloxmlSubn5.Attributes.GetNamedItem("Operation").InnerText)
                                End If
                                If Not (oxmloxmlSubn5.Attributes.GetNamedItem("Tool") Is Nothing) Then
                                    ouCValue.SetMachineTool(nodecount + 1, oxmloxmlSubn5.Attributes.GetNamedItem("Tool").InnerText)
                                End If

                                If Not (oxmloxmlSubn5.Attributes.GetNamedItem("Diameter") Is Nothing) Then
                                    ' The diameter is parsed by ReadDoubleValueFromXML alone. An
                                    ' exception from it stops this slot and every slot after it,
                                    ' because it reaches the section Catch.
                                    ouCValue.SetMachineDia(nodecount + 1, ReadDoubleValueFromXML(oxmloxmlSubn5.Attributes.GetNamedItem("Diameter").InnerText))
                                End If
                                If Not (oxmloxmlSubn5.Attributes.GetNamedItem("Depth") Is Nothing) Then
                                    ouCValue.SetMachineDepth(nodecount + 1, ReadDoubleValueFromXML(oxmloxmlSubn5.Attributes.GetNamedItem("Depth").InnerText))
                                End If
                                nodecount = nodecount + 1
                            End While
                        End If

                        oxmlSubn4 = oxmlSubn2.SelectSingleNode("Free_Value")
                        If Not (oxmlSubn4) Is Nothing Then
                            If Not (oxmlSubn4.Attributes.GetNamedItem("Free1") Is Nothing) Then
                                ' Free text is trimmed before storing, so surrounding spaces in
                                ' the XML are not kept.
                                ouCValue.Free1 = Trim(oxmlSubn4.Attributes.GetNamedItem("Free1").InnerText)
                            End If
                            If Not (oxmlSubn4.Attributes.GetNamedItem("Free2") Is Nothing) Then
                                ouCValue.Free2 = Trim(oxmlSubn4.Attributes.GetNamedItem("Free2").InnerText)
                            End If
                            If Not (oxmlSubn4.Attributes.GetNamedItem("Free3") Is Nothing) Then
                                ouCValue.Free3 = Trim(oxmlSubn4.Attributes.GetNamedItem("Free3").InnerText)
                            End If
                            If Not (oxmlSubn4.Attributes.GetNamedItem("Free4") Is Nothing) Then
                                ouCValue.Free4 = Trim(oxmlSubn4.Attributes.GetNamedItem("Free4").InnerText)
                            End If
                            If Not (oxmlSubn4.Attributes.GetNamedItem("Free5") Is Nothing) Then
                                ouCValue.Free5 = Trim(oxmlSubn4.Attributes.GetNamedItem("Free5").InnerText)
                            End If
                            If Not (oxmlSubn4.Attributes.GetNamedItem("Free6") Is Nothing) Then
                                ouCValue.Free6 = Trim(oxmlSubn4.Attributes.GetNamedItem("Free6").InnerText)
                            End If
                            If Not (oxmlSubn4.Attributes.GetNamedItem("Free7") Is Nothing) Then
                                ouCValue.Free7 = Trim(oxmlSubn4.Attributes.GetNamedItem("Free7").InnerText)
                            End If
                            If Not (oxmlSubn4.Attributes.GetNamedItem("Free8") Is Nothing) Then
                                ouCValue.Free8 = Trim(oxmlSubn4.Attributes.GetNamedItem("Free8").InnerText)
                            End If
                            If Not (oxmlSubn4.Attributes.GetNamedItem("Free9") Is Nothing) Then
                                ouCValue.Free9 = Trim(oxmlSubn4.Attributes.GetNamedItem("Free9").InnerText)
                            End If
                            If Not (oxmlSubn4.Attributes.GetNamedItem("Free10") Is Nothing) Then
                                ouCValue.Free10 = Trim(oxmlSubn4.Attributes.GetNamedItem("Free10").InnerText)
                            End If
                        End If

                        ' Each slot is added only after it is fully read. If a later slot fails,
                        ' slots already passed to AddSlot are not undone here.
                        AddSlot(ouCValue)
                        ouCValue = Nothing
                    Next
                End If
            End If
            'End Of Slots
        Catch ex As Exception
            ' The slot failure message is appended after any undercut message, so the field lists
            ' failures in section order.
            If StrErrorMessage <> "" Then StrErrorMessage = StrErrorMessage & vbCrLf & "Error occurred while reading Slots data." Else StrErrorMessage = "Error occurred while reading Slots data."
        End Try

        ' The O-ring section is the last one. It runs even if both earlier sections failed.
        Try
            'Start Of ORing
            oxmlSubn1 = XMLRootNode.SelectSingleNode("Manifold_ORings")
            If Not (oxmlSubn1) Is Nothing Then
                oxmlSubn11 = oxmlSubn1.SelectNodes("ORing")
                If Not (oxmlSubn11 Is Nothing) Then
                    ' This is a CORing this time. Its property names differ from the attribute
                    ' names in several places, so the mapping below must be kept exact.
                    Dim ouCValue As CORing
                    For Each oxmlSubn2 In oxmlSubn11 'Get Instance of all the ORings That has to be Added to the Manifold
                        ouCValue = New CORing
                        If oxmlSubn2.Attributes.GetNamedItem("ComponentID") IsNot Nothing Then
                            ouCValue.ComponentID = oxmlSubn2.Attributes.GetNamedItem("ComponentID").InnerText
                        End If
                        If oxmlSubn2.Attributes.GetNamedItem("ORingID") IsNot Nothing Then
                            ' The attribute is spelled ORingID, but the property is OringID.
                            ouCValue.OringID = oxmlSubn2.Attributes.GetNamedItem("ORingID").InnerText
                        End If
                        If oxmlSubn2.Attributes.GetNamedItem("MachiningID") IsNot Nothing Then
                            ouCValue.MachiningID = oxmlSubn2.Attributes.GetNamedItem("MachiningID").InnerText
                        End If
                        If Not (oxmlSubn2.Attributes.GetNamedItem("ParentCavityID")) Is Nothing Then
                            ouCValue.ParentCavityID = oxmlSubn2.Attributes.GetNamedItem("ParentCavityID").InnerText
                        End If
                        If oxmlSubn2.Attributes.GetNamedItem("Comments") IsNot Nothing Then
                            ouCValue.Comments = oxmlSubn2.Attributes.GetNamedItem("Comments").InnerText
                        End If
                        If oxmlSubn2.Attributes.GetNamedItem("Diameter") IsNot Nothing Then
                            ' Here the O-ring Diameter goes through ReadDoubleValueFromXML only.
                            ' Width, Depth and GrooveRadius also go through EvaluateToDouble.
                            ouCValue.Diameter = ReadDoubleValueFromXML(oxmlSubn2.Attributes.GetNamedItem("Diameter").InnerText)
                        End If
                        If oxmlSubn2.Attributes.GetNamedItem("Width") IsNot Nothing Then
                            ' The XML Width attribute maps to GrooveWidth, and Depth on the next
                            ' lines maps to GrooveDepth.
                            ouCValue.GrooveWidth = EvaluateToDouble(ReadDoubleValueFromXML(oxmlSubn2.Attributes.GetNamedItem("Width").InnerText))
                        End If
                        If oxmlSubn2.Attributes.GetNamedItem("Depth") IsNot Nothing Then
                            ouCValue.GrooveDepth = EvaluateToDouble(ReadDoubleValueFromXML(oxmlSubn2.Attributes.GetNamedItem("Depth").InnerText))
                        End If
                        If oxmlSubn2.Attributes.GetNamedItem("GrooveRadius") IsNot Nothing Then
                            ouCValue.GrooveRadius = EvaluateToDouble(ReadDoubleValueFromXML(oxmlSubn2.Attributes.GetNamedItem("GrooveRadius").InnerText))
                        End If
                        If oxmlSubn2.Attributes.GetNamedItem("ORingDashNumber") IsNot Nothing Then
                            ' The dash number is kept as text, not parsed as a number. This means
                            ' a value such as "-012" keeps its leading zero.
                            ouCValue.OringDashNumber = oxmlSubn2.Attributes.GetNamedItem("ORingDashNumber").InnerText
                        End If
                        If oxmlSubn2.Attributes.GetNamedItem("IsCounterBore") IsNot Nothing Then
                            ' This CBool has no local Try. Text it cannot convert, such as "yes",
                            ' raises an exception to the section Catch, which ends O-ring reading
                            ' for this element and for all later O-ring elements.
                            ouCValue.IsCounterbore = CBool(oxmlSubn2.Attributes.GetNamedItem("IsCounterBore").InnerText)
                        End If
                        If oxmlSubn2.Attributes.GetNamedItem("Rotation") IsNot Nothing Then
                            ouCValue.Rotation = EvaluateToDouble(ReadDoubleValueFromXML(oxmlSubn2.Attributes.GetNamedItem("Rotation").InnerText))
                        End If
                        If oxmlSubn2.Attributes.GetNamedItem("NetName") IsNot Nothing Then
                            ouCValue.NetName = oxmlSubn2.Attributes.GetNamedItem("NetName").InnerText
                        End If
                        If oxmlSubn2.Attributes.GetNamedItem("IsActive") IsNot Nothing Then
                            Try
                                ' IsActive keeps the local Try used in the other sections, so a
                                ' bad value leaves the default in place and reading continues.
                                ouCValue.IsActive = CBool(oxmlSubn2.Attributes.GetNamedItem("IsActive").InnerText)
                            Catch ex As Exception

                            End Try
                        End If
                        If Not (oxmlSubn2.Attributes.GetNamedItem("IsBuiltIn")) Is Nothing Then
                            Try
                                ' For O-rings the IsBuiltIn attribute sets IsBuiltInOR, not
                                ' IsBuiltInCavity as it does for undercuts.
                                ouCValue.IsBuiltInOR = CBool(oxmlSubn2.Attributes.GetNamedItem("IsBuiltIn").InnerText)
                            Catch ex As Exception

                            End Try
                        End If

                        ' The O-ring centre goes into OringCenterModelCord. Parsing follows the
                        ' same rules: an empty value gives 0 and a missing value gives the
                        ' default.
                        oxmlSubn4 = oxmlSubn2.SelectSingleNode("Origin") 'node contains the Cavity function Center
                        If Not (oxmlSubn4) Is Nothing Then
                            Dim ooPoint As Cavity.CenterPoint
                            If Not (oxmlSubn4.Attributes.GetNamedItem("X")) Is Nothing Then
                                If oxmlSubn4.Attributes.GetNamedItem("X").InnerText = "" Then ooPoint.X = 0 Else ooPoint.X = EvaluateToDouble(ReadDoubleValueFromXML(oxmlSubn4.Attributes.GetNamedItem("X").InnerText))
                            End If
                            If Not oxmlSubn4.Attributes.GetNamedItem("Y") Is Nothing Then
                                If oxmlSubn4.Attributes.GetNamedItem("Y").InnerText = "" Then ooPoint.Y = 0 Else ooPoint.Y = EvaluateToDouble(ReadDoubleValueFromXML(oxmlSubn4.Attributes.GetNamedItem("Y").InnerText))
                            End If
                            If Not oxmlSubn4.Attributes.GetNamedItem("Z") Is Nothing Then
                                If oxmlSubn4.Attributes.GetNamedItem("Z").InnerText = "" Then ooPoint.Z = 0 Else ooPoint.Z = EvaluateToDouble(ReadDoubleValueFromXML(oxmlSubn4.Attributes.GetNamedItem("Z").InnerText))
                            End If
                            ouCValue.OringCenterModelCord = ooPoint
                            ' The point is reset so the next O-ring starts from zero coordinates
                            ' and not from this one's.
                            ooPoint = Nothing
                        End If

                        oxmlSubn4 = oxmlSubn2.SelectSingleNode("Axis")
                        If Not (oxmlSubn4) Is Nothing Then
                            Dim oVect As Cavity.CavityUnitVector
                            If Not (oxmlSubn4.Attributes.GetNamedItem("X")) Is Nothing Then
                                If oxmlSubn4.Attributes.GetNamedItem("X").InnerText = "" Then oVect.X = 0 Else oVect.X = EvaluateToDouble(ReadDoubleValueFromXML(oxmlSubn4.Attributes.GetNamedItem("X").InnerText))
                            End If
                            If Not oxmlSubn4.Attributes.GetNamedItem("Y") Is Nothing Then
                                If oxmlSubn4.Attributes.GetNamedItem("Y").InnerText = "" Then oVect.Y = 0 Else oVect.Y = EvaluateToDouble(ReadDoubleValueFromXML(oxmlSubn4.Attributes.GetNamedItem("Y").InnerText))
                            End If
                            If Not oxmlSubn4.Attributes.GetNamedItem("Z") Is Nothing Then
                                If oxmlSubn4.Attributes.GetNamedItem("Z").InnerText = "" Then oVect.Z = 0 Else oVect.Z = EvaluateToDouble(ReadDoubleValueFromXML(oxmlSubn4.Attributes.GetNamedItem("Z").InnerText))
                            End If
                            ouCValue.Axis = oVect
                            ' The axis is reset for the same reason: the next O-ring must not
                            ' inherit this one's components.
                            oVect = Nothing
                        End If

                        oxmlSubn4 = oxmlSubn2.SelectSingleNode("Machining_Operations")
                        If Not (oxmlSubn4) Is Nothing Then
                            oxmlSubn12 = oxmlSubn4.SelectNodes("Row")
                            nodecount = 0
                            ' This is the same 1-based row numbering as in the other sections. An
                            ' O-ring with no Machining_Operations node gets no calls to the
                            ' SetMachine* methods.
                            While nodecount <= oxmlSubn12.Count - 1
                                Dim oxmloxmlSubn5 As XmlNode
                                oxmloxmlSubn5 = oxmlSubn12.Item(nodecount)
                                If Not (oxmloxmlSubn5.Attributes.GetNamedItem("Operation") Is Nothing) Then
                                    ouCValue.SetMachineOperation(nodecount + 1, oxmloxmlSubn5.Attributes.GetNamedItem("Operation").InnerText)
                                End If
                                If Not (oxmloxmlSubn5.Attributes.GetNamedItem("Tool") Is Nothing) Then
                                    ouCValue.SetMachineTool(nodecount + 1, oxmloxmlSubn5.Attributes.GetNamedItem("Tool").InnerText)
                                End If

                                If Not (oxmloxmlSubn5.Attributes.GetNamedItem("Diameter") Is Nothing) Then
                                    ouCValue.SetMachineDia(nodecount + 1, ReadDoubleValueFromXML(oxmloxmlSubn5.Attributes.GetNamedItem("Diameter").InnerText))
                                End If
                                If Not (oxmloxmlSubn5.Attributes.GetNamedItem("Depth") Is Nothing) Then
                                    ouCValue.SetMachineDepth(nodecount + 1, ReadDoubleValueFromXML(oxmloxmlSubn5.Attributes.GetNamedItem("Depth").InnerText))
                                End If
                                nodecount = nodecount + 1
                            End While
                        End If

                        ' Ten Free_Value fields are read here as well. An O-ring without
                        ' Free_Value keeps the defaults of its new CORing instance.
                        oxmlSubn4 = oxmlSubn2.SelectSingleNode("Free_Value")
                        If Not (oxmlSubn4) Is Nothing Then
                            If Not (oxmlSubn4.Attributes.GetNamedItem("Free1") Is Nothing) Then
                                ouCValue.Free1 = Trim(oxmlSubn4.Attributes.GetNamedItem("Free1").InnerText)
                            End If
                            If Not (oxmlSubn4.Attributes.GetNamedItem("Free2") Is Nothing) Then
                                ouCValue.Free2 = Trim(oxmlSubn4.Attributes.GetNamedItem("Free2").InnerText)
                            End If
                            If Not (oxmlSubn4.Attributes.GetNamedItem("Free3") Is Nothing) Then
                                ouCValue.Free3 = Trim(oxmlSubn4.Attributes.GetNamedItem("Free3").InnerText)
                            End If
                            If Not (oxmlSubn4.Attributes.GetNamedItem("Free4") Is Nothing) Then
                                ouCValue.Free4 = Trim(oxmlSubn4.Attributes.GetNamedItem("Free4").InnerText)
                            End If
                            If Not (oxmlSubn4.Attributes.GetNamedItem("Free5") Is Nothing) Then
                                ouCValue.Free5 = Trim(oxmlSubn4.Attributes.GetNamedItem("Free5").InnerText)
                            End If
                            If Not (oxmlSubn4.Attributes.GetNamedItem("Free6") Is Nothing) Then
                                ouCValue.Free6 = Trim(oxmlSubn4.Attributes.GetNamedItem("Free6").InnerText)
                            End If
                            If Not (oxmlSubn4.Attributes.GetNamedItem("Free7") Is Nothing) Then
                                ouCValue.Free7 = Trim(oxmlSubn4.Attributes.GetNamedItem("Free7").InnerText)
                            End If
                            If Not (oxmlSubn4.Attributes.GetNamedItem("Free8") Is Nothing) Then
                                ouCValue.Free8 = Trim(oxmlSubn4.Attributes.GetNamedItem("Free8").InnerText)
                            End If
                            If Not (oxmlSubn4.Attributes.GetNamedItem("Free9") Is Nothing) Then
                                ouCValue.Free9 = Trim(oxmlSubn4.Attributes.GetNamedItem("Free9").InnerText)
                            End If
                            If Not (oxmlSubn4.Attributes.GetNamedItem("Free10") Is Nothing) Then
                                ouCValue.Free10 = Trim(oxmlSubn4.Attributes.GetNamedItem("Free10").InnerText)
                            End If
                        End If

                        ' Each O-ring is added only after it is fully read. An O-ring whose
                        ' reading throws is never passed to AddOring.
                        AddOring(ouCValue)
                        ouCValue = Nothing
                    Next
                End If
            End If
        Catch ex As Exception
            ' The O-ring failure message is added last, after any undercut or slot messages
            ' already in StrErrorMessage.
            If StrErrorMessage <> "" Then StrErrorMessage = StrErrorMessage & vbCrLf & "Error occurred while reading oRings data." Else StrErrorMessage = "Error occurred while reading ORings data."
        End Try
        'End of Oring
        ' End of Custom Cavities

    End Sub

#End Region

End Class
