Imports System.Collections.ObjectModel
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports HyDrawSystem
Imports HyDrawCAD_CommonFunctions.CommonFunctions
Imports VestLocalization
Imports HyDrawCAD_NetList
Imports VelviNex
Imports HyDraw_Utility
Imports HyDrawCAD_Connections
Imports System.ComponentModel

Partial Public Class ManifoldInterface
    ''' <summary>
    ''' Builds "internalName:flow" pairs joined by "|", one pair per nested PORT block, e.g.
    ''' "P:12|T:12". An empty string comes back when no port block is found or anything throws.
    ''' </summary>
    Public Function GetValvePortFlowInfo(ByVal acTrans As Transaction, blkRef As BlockReference, ByVal Comp As HyDrawSystem.Component) As String
        Dim returnValue As String = String.Empty
        ' Registered application name under which per-port operating parameters are stored as
        ' xdata on the PORT_NAME attribute.
        Dim AppName As String = "PortOpParams"
        Try
            'Open the Block table record for read.
            Dim acBlkTblRec As BlockTableRecord
            ' Opens the definition of the outer block, not the reference, so the nested PORT
            ' inserts can be enumerated; everything is opened read-only.
            acBlkTblRec = acTrans.GetObject(blkRef.BlockTableRecord, OpenMode.ForRead)

            Dim blockEnt As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator
            While blockEnt.MoveNext
                Dim entity As DBObject = acTrans.GetObject(blockEnt.Current, OpenMode.ForRead)
                If TypeOf entity Is BlockReference Then
                    Dim eBlockRef As BlockReference = DirectCast(entity, BlockReference)
                    Dim entname As String = ""
                    ' A dynamic block reference's own name can differ from its defining
                    ' block's name, so the dynamic definition record's name is used for the
                    ' PORT test.
                    If eBlockRef.IsDynamicBlock Then
                        Dim eBTR As BlockTableRecord = acTrans.GetObject(eBlockRef.DynamicBlockTableRecord, OpenMode.ForRead)
                        entname = eBTR.Name
                    Else 'normal block
                        entname = eBlockRef.Name
                    End If

                    ' Matches nested inserts of the PORT block in any letter case; other
                    ' nested blocks and non-block entities are skipped.
                    If entname.ToUpperInvariant = SymbolPortBlockName Then
                        ' Declared here but never filled or read.
                        Dim col As New Collection
                        For Each objID As ObjectId In eBlockRef.AttributeCollection
                            Dim AttRef = DirectCast(acTrans.GetObject(objID, OpenMode.ForRead), AttributeReference)
                            ' Only the first PORT_NAME attribute of each port block is used;
                            ' the Exit For below stops at that first match.
                            If AttRef.Tag.ToUpperInvariant = SymbolPortNameTag Then
                                Dim PortDisplayName As String = AttRef.TextString
                                ' Converts the visible port label into the component's
                                ' internal port name using the component's internal
                                ' properties, so the output is keyed by internal names.
                                Dim PortInternalNmae As String = GetPortInternalName(Comp.InternalProperties, PortDisplayName)

                                Dim str As String = String.Empty
                                'PortOpParams
                                Dim resBuf As ResultBuffer = AttRef.GetXDataForApplication(AppName)
                                'Parse xdata if it is already exists,otherwise read from component data
                                If Not resBuf Is Nothing Then
                                    ' Xdata stored on the attribute takes priority over
                                    ' component data; only the first ASCII-string value in the
                                    ' buffer is taken as the flow text.
                                    Dim rb As Integer = 0
                                    ' Step through the list until we find the first string value
                                    For Each typedVal As TypedValue In resBuf
                                        ' Non-string xdata entries, such as the
                                        ' application-name entry, are passed over.
                                        If typedVal.TypeCode = DxfCode.ExtendedDataAsciiString Then
                                            If rb = 0 Then
                                                str = CStr(typedVal.Value)
                                                Exit For
                                            Else
                                                rb += 1
                                            End If
                                        End If
                                    Next
                                Else
                                    ' When the attribute has no PortOpParams xdata, the
                                    ' component's design flow is preferred over its model's
                                    ' rated flow. If neither exists, the flow stays empty and
                                    ' the pair reads like "P:".
                                    If (Comp.DesignData.PropertyExists("DesignFlow")) Then
                                        str = Comp.DesignData.Item("DesignFlow").Value
                                    ElseIf (Comp.ModelData.PropertyExists("RatedFlow")) Then
                                        str = Comp.ModelData.Item("RatedFlow").Value
                                    End If
                                End If

                                ' Separator "|" goes only between pairs, so a single port
                                ' gives "P:12" with no leading bar.
                                If returnValue = String.Empty Then
                                    returnValue = PortInternalNmae & ":" & str
                                Else
                                    returnValue = returnValue & "|" & PortInternalNmae & ":" & str
                                End If

                                Exit For
                            End If
                        Next
                    End If
                End If
            End While

        Catch ex As Exception

        End Try
        ' Any exception is swallowed above, so a partial string built before the failure is
        ' still returned.
        Return returnValue
    End Function
    ''' <summary>
    ''' Both passes depend on NetLists being populated and on ObjManifold's cavities already
    ''' carrying footprint IDs. Cavities are removed and modified in place, so running it twice
    ''' on the same manifold acts on already-merged cavities.
    ''' </summary>
    Private Sub ProcessForSlipInCartridge()
        'using component id find the foot print id
        'remove footprint cavity
        'Add slip in cartridge with port flow data

        Try
            ' Slip-in insert symbols, keyed "K"&DisplayID and holding the ItemID; only
            ' elements whose ItemID differs from their DisplayID are added.
            Dim SlipInSymbolComponentName As New Dictionary(Of String, String)
            ' Other slip-in symbols (the cavity valves) under the same "K"&DisplayID key, so
            ' an insert and its valve pair up by sharing a key.
            Dim CavityValveSymbolNames As New Dictionary(Of String, String)
            ' Slip-in symbols with no separate valve entry, keyed by the bare DisplayID; used
            ' by the second pass.
            Dim OtherTypeComponentNames As New Dictionary(Of String, String)


            'Collect Relative Symbol information from the net list data
            For Each NetList In NetLists
                ' Only elements flagged as slip-in cartridge symbols are sorted; the first
                ' element seen for a key wins and later duplicates are dropped.
                For Each e As NetElement In NetList
                    If e.IsSlipInCartridgeSymbol Then
                        If IsSlipInInsertSymbol(e.ComponentTypeGroup) Then
                            ' "And" evaluates both sides; an element whose ItemID equals its
                            ' DisplayID is never recorded as an insert.
                            If Not SlipInSymbolComponentName.ContainsKey("K" & e.DisplayID) And e.ItemID <> e.DisplayID Then
                                SlipInSymbolComponentName.Add("K" & e.DisplayID, e.ItemID)
                            End If
                        Else
                            If Not CavityValveSymbolNames.ContainsKey("K" & e.DisplayID) And e.ItemID <> e.DisplayID Then
                                CavityValveSymbolNames.Add("K" & e.DisplayID, e.ItemID)
                            Else
                                ' Reached when the valve key already exists or the ItemID
                                ' equals the DisplayID; such an element counts as "other" only
                                ' if no valve was recorded under its "K" key.
                                If Not OtherTypeComponentNames.ContainsKey(e.DisplayID) And Not CavityValveSymbolNames.ContainsKey("K" & e.DisplayID) Then
                                    OtherTypeComponentNames.Add(e.DisplayID, e.ItemID)
                                End If
                            End If
                        End If

                    End If
                Next
            Next

            'slip in cartridge with two ports has port connected valves
            If SlipInSymbolComponentName.Count > 0 Then
                ' First pass: pair each insert with its valve, find both footprints' master
                ' cavities, and replace them with one merged cavity.
                For Each de As KeyValuePair(Of String, String) In SlipInSymbolComponentName
                    Dim SlipInCompName As String = de.Value
                    Dim ValveSymbolName As String = String.Empty
                    ' Without any collected valve names, the valve name is taken from the key
                    ' after its first "&"; key "KS1&V2" gives "V2".
                    If CavityValveSymbolNames.Count = 0 Then
                        ValveSymbolName = CStr(de.Key).Split("&")(1)
                    Else
                        ' When valve names exist but none shares this insert's key, the name
                        ' stays empty and the insert is skipped.
                        If (CavityValveSymbolNames.ContainsKey(de.Key)) Then
                            ValveSymbolName = CavityValveSymbolNames(de.Key)
                        End If
                    End If

                    If ValveSymbolName <> "" Then
                        Dim FootPrint As Object = Nothing
                        Dim vpstype As Cavity.ValveProperty = New Cavity.ValveProperty
                        Dim NoOfcavities As Integer = ObjManifold.NumberOfCavities
                        ' Looks for the insert's footprint master: a footprint cavity owned by
                        ' the insert whose CavityID equals its FootPrintID. The first match
                        ' supplies the footprint collection and the valve properties.
                        For i = 1 To NoOfcavities
                            If (ObjManifold.GetCavity(i).IsFootPrint And ObjManifold.GetCavity(i).ComponentID = SlipInCompName _
                            And ObjManifold.GetCavity(i).CavityID = ObjManifold.GetCavity(i).FootPrintID) Then
                                FootPrint = ObjManifold.GetFootPrint(ObjManifold.GetCavity(CShort(i)).FootPrintID)
                                vpstype = ObjManifold.GetCavity(CShort(i)).ComponentProperties
                                Exit For
                            End If
                        Next


                        ' Nothing changes for an insert whose master cavity is not in the
                        ' manifold.
                        If Not FootPrint Is Nothing Then
                            'footprinted cavity with two ports (flow component) is available in the manifold
                            Dim VfootPrintID As String = String.Empty
                            Dim vpstype1 As Cavity.ValveProperty
                            Dim noofcav1 As Integer = ObjManifold.NumberOfCavities
                            ' Same master-cavity search, this time for the valve's own
                            ' footprint, capturing its ID and properties for the merge.
                            For i = 1 To noofcav1
                                If (ObjManifold.GetCavity(i).IsFootPrint And ObjManifold.GetCavity(i).ComponentID = ValveSymbolName _
                                And ObjManifold.GetCavity(i).CavityID = ObjManifold.GetCavity(i).FootPrintID) Then
                                    VfootPrintID = ObjManifold.GetCavity(CShort(i)).FootPrintID
                                    vpstype1 = ObjManifold.GetCavity(CShort(i)).ComponentProperties
                                    Exit For
                                End If
                            Next

                            ' The merge runs only when both the insert's and the valve's
                            ' footprints exist.
                            If (VfootPrintID <> String.Empty) Then
                                'footprinted cavity with port connected valve cavities are also there in the manifold
                                Dim NewFootPrintCavity As Cavity = Nothing
                                'remove footprint cavity
                                'Add slip in cartridge with port flow data
                                For i As Integer = 1 To FootPrint.count
                                    If (FootPrint.item(i).cavityID = FootPrint.item(1).footprintID) Then
                                        NewFootPrintCavity = FootPrint.item(i)
                                        Exit For
                                    End If
                                Next
                                ' The survivor becomes its own footprint root and takes a
                                ' combined "insert&valve" component ID, which the valve's
                                ' cavities also receive below.
                                NewFootPrintCavity.FootPrintID = NewFootPrintCavity.CavityID
                                NewFootPrintCavity.ComponentID = SlipInCompName & "&" & ValveSymbolName
                                NewFootPrintCavity.CavityType = "CV"
                                ' Every footprint member, including the survivor, is removed
                                ' from the manifold; the survivor is re-added once fully
                                ' built.
                                For i As Integer = 1 To FootPrint.count
                                    Dim NewCavity As Cavity = FootPrint.item(i)
                                    ObjManifold.RemoveCavityByCavityID(NewCavity.CavityID)
                                    ' Each member's own port-1 data goes into the survivor
                                    ' port chosen by its application name, e.g. a member named
                                    ' "b" lands in port 2.
                                    Select Case NewCavity.PortApplicationName.ToUpperInvariant
                                        Case "A", "1"
                                            NewFootPrintCavity.Port1NetName = NewCavity.Port1NetName
                                            NewFootPrintCavity.SetPortFlow(1, NewCavity.GetPortFlow(1))
                                            NewFootPrintCavity.SetPortConnectionType(1, NewCavity.GetPortConnectionType(1))
                                            NewFootPrintCavity.Port1DisplayName = NewCavity.Port1DisplayName
                                        Case "B", "2"
                                            NewFootPrintCavity.Port2NetName = NewCavity.Port1NetName
                                            NewFootPrintCavity.SetPortFlow(2, NewCavity.GetPortFlow(1))
                                            NewFootPrintCavity.SetPortConnectionType(2, NewCavity.GetPortConnectionType(1))
                                            NewFootPrintCavity.Port2DisplayName = NewCavity.Port1DisplayName
                                        Case "C", "3"
                                            NewFootPrintCavity.Port3NetName = NewCavity.Port1NetName
                                            NewFootPrintCavity.SetPortFlow(3, NewCavity.GetPortFlow(1))
                                            NewFootPrintCavity.SetPortConnectionType(3, NewCavity.GetPortConnectionType(1))
                                            NewFootPrintCavity.Port3DisplayName = NewCavity.Port1DisplayName
                                        Case "D", "4"
                                            NewFootPrintCavity.Port4NetName = NewCavity.Port1NetName
                                            NewFootPrintCavity.SetPortFlow(4, NewCavity.GetPortFlow(1))
                                            NewFootPrintCavity.SetPortConnectionType(4, NewCavity.GetPortConnectionType(1))
                                            NewFootPrintCavity.Port4DisplayName = NewCavity.Port1DisplayName
                                        ' Members with an unrecognised application name also
                                        ' write port 1, so a later such member overwrites
                                        ' earlier port-1 data.
                                        Case Else
                                            NewFootPrintCavity.Port1NetName = NewCavity.Port1NetName
                                            NewFootPrintCavity.SetPortFlow(1, NewCavity.GetPortFlow(1))
                                            NewFootPrintCavity.SetPortConnectionType(1, NewCavity.GetPortConnectionType(1))
                                            NewFootPrintCavity.Port1DisplayName = NewCavity.Port1DisplayName
                                    End Select
                                Next

                                NewFootPrintCavity.PortApplicationName = "CV"

                                ' Moves the valve footprint's cavities onto the merged
                                ' footprint ID and combined component ID, tying them to the
                                ' new cartridge cavity. The loop bound is read after the
                                ' removals above.
                                For i = 1 To ObjManifold.NumberOfCavities
                                    If ObjManifold.GetCavity(i).FootPrintID = VfootPrintID Then
                                        ObjManifold.GetCavity(i).ComponentID = SlipInCompName & "&" & ValveSymbolName
                                        ObjManifold.GetCavity(i).FootPrintID = NewFootPrintCavity.FootPrintID
                                    End If
                                Next

                                ' The merged cavity's properties come from MergeProps, given
                                ' the insert's properties and the valve's.
                                NewFootPrintCavity.ComponentProperties = MergeProps(vpstype, vpstype1)

                                ObjManifold.AddCavity(NewFootPrintCavity)
                                ' Decremented once per merge and never taken below zero.
                                If ObjManifold.NoOfComponentPatterns > 0 Then
                                    ObjManifold.NoOfComponentPatterns = ObjManifold.NoOfComponentPatterns - 1
                                End If

                            End If
                        End If
                    End If
                Next
            End If

            'slip in cartridge with two ports does not have port connected valves
            If OtherTypeComponentNames.Count > 0 Then
                ' Second pass: slip-in components with no separate valve have their footprint
                ' members folded into the footprint master, which stays in the manifold.
                For Each de As KeyValuePair(Of String, String) In OtherTypeComponentNames
                    Dim FootPrint As Object = Nothing
                    Dim vpstype As Cavity.ValveProperty = New Cavity.ValveProperty
                    Dim NoOfcavities As Integer = ObjManifold.NumberOfCavities
                    For i = 1 To NoOfcavities
                        ' Same master-cavity search as the first pass, keyed by the
                        ' component's ItemID.
                        If (ObjManifold.GetCavity(i).IsFootPrint And ObjManifold.GetCavity(i).ComponentID = de.Value _
                        And ObjManifold.GetCavity(i).CavityID = ObjManifold.GetCavity(i).FootPrintID) Then
                            FootPrint = ObjManifold.GetFootPrint(ObjManifold.GetCavity(CShort(i)).FootPrintID)
                            vpstype = ObjManifold.GetCavity(CShort(i)).ComponentProperties
                            Exit For
                        End If
                    Next

                    If Not FootPrint Is Nothing Then
                        ' The footprint master found here is the cavity that receives the port
                        ' data.
                        Dim NewFootPrintCavity As Cavity = Nothing
                        For i As Integer = 1 To FootPrint.count
                            If (FootPrint.item(i).cavityID = FootPrint.item(1).footprintID) Then
                                NewFootPrintCavity = FootPrint.item(i)
                                Exit For
                            End If
                        Next
                        Dim FootPrintCavity As Cavity = New Cavity()
                        ' From here both variables name the master cavity, so its port-1
                        ' values are copied into locals before the loop below rewrites its
                        ' port fields.
                        FootPrintCavity = NewFootPrintCavity

                        'port does not have valve

                        Dim Port1Net As String = FootPrintCavity.Port1NetName
                        Dim Port1Name As String = FootPrintCavity.Port1DisplayName
                        Dim Port1Flow As String = CStr(FootPrintCavity.GetPortFlow(1))
                        Dim port1ConType As String = FootPrintCavity.GetPortConnectionType(1)

                        Dim IsPropertyCopied As Boolean = False
                        Dim ActualCompID As String = String.Empty

                        ' Members are handled in collection order, and only A/1, B/2 and C/3
                        ' names are acted on; D/4 and unknown members are neither copied nor
                        ' removed.
                        For i As Integer = 1 To FootPrint.count
                            Dim NewCavity As Cavity = FootPrint.item(i)
                            Select Case NewCavity.PortApplicationName.ToUpperInvariant
                                Case "A", "1"
                                    NewFootPrintCavity.Port1NetName = NewCavity.Port1NetName
                                    NewFootPrintCavity.SetPortFlow(1, NewCavity.GetPortFlow(1))
                                    NewFootPrintCavity.SetPortConnectionType(1, NewCavity.GetPortConnectionType(1))
                                    NewFootPrintCavity.Port1DisplayName = NewCavity.Port1DisplayName
                                    ' "PILOT" sets only the pilot flag and "DRAIN" only the
                                    ' drain flag; any other connection type clears both.
                                    Select Case NewCavity.GetPortConnectionType(1).ToString.ToUpperInvariant
                                        Case "PILOT"
                                            NewFootPrintCavity.SetIsPilotPort(1, True)
                                        Case "DRAIN"
                                            NewFootPrintCavity.SetIsDrainPort(1, True)
                                        Case Else
                                            NewFootPrintCavity.SetIsPilotPort(1, False)
                                            NewFootPrintCavity.SetIsDrainPort(1, False)
                                    End Select

                                    ' The port-A member takes the master's application name,
                                    ' display name and saved port-1 data, so the two swap port
                                    ' details.
                                    NewCavity.PortApplicationName = FootPrintCavity.PortApplicationName
                                    NewCavity.DisplayName = FootPrintCavity.DisplayName

                                    NewCavity.Port1NetName = Port1Net
                                    ' The saved flow was kept as text, so it is converted back
                                    ' to a number here.
                                    NewCavity.SetPortFlow(1, CDbl(Port1Flow))
                                    NewCavity.SetPortConnectionType(1, port1ConType)
                                    NewCavity.Port1DisplayName = Port1Name

                                    Select Case port1ConType.ToString.ToUpperInvariant
                                        Case "PILOT"
                                            NewCavity.SetIsPilotPort(1, True)
                                        Case "DRAIN"
                                            NewCavity.SetIsDrainPort(1, True)
                                        Case Else
                                            NewCavity.SetIsPilotPort(1, False)
                                            NewCavity.SetIsDrainPort(1, False)

                                    End Select
                                    ' Only the local variable is rebound; ActualCompID then
                                    ' holds the master's component ID for the B/C cases.
                                    NewCavity = FootPrintCavity
                                    ActualCompID = NewCavity.ComponentID
                                    IsPropertyCopied = True

                                Case "B", "2"
                                    NewFootPrintCavity.Port2NetName = NewCavity.Port1NetName
                                    NewFootPrintCavity.SetPortFlow(2, NewCavity.GetPortFlow(1))
                                    NewFootPrintCavity.SetPortConnectionType(2, NewCavity.GetPortConnectionType(1))
                                    NewFootPrintCavity.Port2DisplayName = NewCavity.Port1DisplayName

                                    ' When the member about to be removed is the master
                                    ' itself, the cavity owning ActualCompID takes over the
                                    ' master's ID. This happens only when an A/1 member came
                                    ' earlier in the loop.
                                    If NewCavity.CavityID = FootPrintCavity.FootPrintID Then
                                        If ActualCompID.Trim <> "" Then
                                            ObjManifold.GetCavityByComponentID(ActualCompID).CavityID = FootPrintCavity.FootPrintID
                                        End If
                                    End If
                                    ' B/2 members are removed from the manifold once their
                                    ' port-1 data has been copied into the master's port 2.
                                    ObjManifold.RemoveCavityByCavityID(NewCavity.CavityID)
                                    IsPropertyCopied = True
                                Case "C", "3"
                                    NewFootPrintCavity.Port3NetName = NewCavity.Port1NetName
                                    NewFootPrintCavity.SetPortFlow(3, NewCavity.GetPortFlow(1))
                                    NewFootPrintCavity.SetPortConnectionType(3, NewCavity.GetPortConnectionType(1))
                                    NewFootPrintCavity.Port3DisplayName = NewCavity.Port1DisplayName

                                    ' Same hand-over of the master's ID as for B/2, again only
                                    ' when an A/1 member preceded it.
                                    If NewCavity.CavityID = FootPrintCavity.FootPrintID Then
                                        If ActualCompID.Trim <> "" Then
                                            ObjManifold.GetCavityByComponentID(ActualCompID).CavityID = FootPrintCavity.FootPrintID
                                        End If
                                    End If
                                    ObjManifold.RemoveCavityByCavityID(NewCavity.CavityID)
                                    IsPropertyCopied = True
                            End Select
                        Next

                        ' Master is finalised as its own "CV" footprint root with the
                        ' component's properties only when at least one A, B or C member was
                        ' handled.
                        If IsPropertyCopied Then
                            NewFootPrintCavity.ComponentProperties = vpstype
                            NewFootPrintCavity.PortApplicationName = "CV"
                            NewFootPrintCavity.CavityType = "CV"
                            NewFootPrintCavity.FootPrintID = NewFootPrintCavity.CavityID
                        End If

                    End If
                Next

            End If
        Catch ex As Exception
            MsgBox(ex.Message, vbOKOnly, msgBoxCaption)
        End Try
    End Sub

End Class
