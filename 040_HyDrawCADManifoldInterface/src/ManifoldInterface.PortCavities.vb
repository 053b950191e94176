Imports Autodesk.AutoCAD.DatabaseServices
Imports System.Text
Imports VestLocalization
Imports System.Xml.Linq

Partial Public Class ManifoldInterface

    ''' <summary>
    ''' Builds and adds one cavity per port. It copies model data into a ValveProperty, opens the
    ''' port's drawing symbol to read its group, accessories, orifice info and linked documents, and
    ''' then assigns net name, flow and connection type. Returns True only when the whole loop
    ''' finishes; with zero ports it returns True at once.
    ''' </summary>
    Private Function addPortsCavity(ByVal oConnectionConfig As HyDrawCAD2024_Utility.ConnectionConfig) As Boolean
        Dim iPort As Integer
        Dim Identifier As Integer
        Dim TransManager As TransactionManager = acDoc.TransactionManager
        ' A single transaction serves every port and only reads objects; it is never committed,
        ' and leaving the Using block disposes it.
        Dim acTrans As Transaction = TransManager.StartTransaction
        Using acTrans
            Try
                For iPort = 0 To hydSysPort.Count - 1
                    Dim ManifoldCavity As New PrideLia.Cavity
                    Dim ManifoldCavityValveproperty As New PrideLia.Cavity.ValveProperty

                    Dim Symbol As Entity
                    Dim SymbolObjID As ObjectId
                    Dim ComponentType As String
                    Dim Accessories As HyDrawSystem.Accessories
                    Dim PortInfoString As String
                    Dim LinkedData As HyDrawSystem.LinkedData
                    Dim Doc As New Collection
                    Dim CADFile As New Collection

                    Dim strShapeID As String


                    ManifoldCavity.ComponentID = hydSysPort.Item(iPort).Symbol.ItemID.Value

                    '---   The cavity name and ID  (20180904 the ID is required to be unique, so we use a GUID type to make sure it's unique)
                    ManifoldCavity.CavityName = hydSysPort.Item(iPort).ModelData.Item("CavityName").Value
                    ' Every run gives the cavity a new GUID, so the same port gets a different ID
                    ' each time; the footprint ID reuses it.
                    ManifoldCavity.CavityID = Guid.NewGuid.ToString
                    ManifoldCavity.FootPrintID = ManifoldCavity.CavityID
                    ManifoldCavity.IsFootPrint = hydSysPort.Item(iPort).InternalProperties.Item("IsFootPrint").Value

                    '---   Add the ValveProperty
                    strShapeID = hydSysPort.Item(iPort).Symbol.ShapeID

                    '---   Add the member of the valveproperty
                    Try
                        ' Each model-data field is read in its own Try, so a
                        ' NullReferenceException on one field leaves only that property unset and
                        ' copying goes on; CoilTorque further down swallows any exception type.
                        ManifoldCavityValveproperty.ModelCode = hydSysPort.Item(iPort).ModelData.Item("PortSize").Value
                    Catch ex As System.NullReferenceException

                    End Try
                    Try
                        ManifoldCavityValveproperty.PartNumber = hydSysPort.Item(iPort).ModelData.Item("PartNumber").Value
                    Catch ex As System.NullReferenceException

                    End Try
                    Try
                        ManifoldCavityValveproperty.Description = hydSysPort.Item(iPort).ModelData.Item("Description").Value
                    Catch ex As System.NullReferenceException

                    End Try
                    Try
                        ManifoldCavityValveproperty.Manufacturer = hydSysPort.Item(iPort).ModelData.Item("PortType").Value
                    Catch ex As System.NullReferenceException

                    End Try
                    Try
                        ManifoldCavityValveproperty.Price = hydSysPort.Item(iPort).ModelData.Item("Price").Value
                    Catch ex As System.NullReferenceException

                    End Try
                    Try
                        ManifoldCavityValveproperty.MaximumFlowGPM = hydSysPort.Item(iPort).ModelData.Item("RatedFlow").Value
                    Catch ex As System.NullReferenceException

                    End Try
                    Try
                        ManifoldCavityValveproperty.MaximumPressurePSI = hydSysPort.Item(iPort).ModelData.Item("RatedPressure").Value
                    Catch ex As System.NullReferenceException

                    End Try
                    Try
                        ManifoldCavityValveproperty.SealKit = hydSysPort.Item(iPort).ModelData.Item("SealKit").Value
                    Catch ex As System.NullReferenceException

                    End Try
                    Try
                        ManifoldCavityValveproperty.TighteningTorqueSteel = hydSysPort.Item(iPort).ModelData.Item("InstallationTorqueSteel").Value
                    Catch ex As System.NullReferenceException

                    End Try
                    Try
                        ManifoldCavityValveproperty.TighteningTorqueAluminum = hydSysPort.Item(iPort).ModelData.Item("InstallationTorqueAluminum").Value
                    Catch ex As System.NullReferenceException

                    End Try
                    Try
                        ManifoldCavityValveproperty.CoilTorque = hydSysPort.Item(iPort).ModelData.Item("CoilTorque").Value
                    Catch ex As Exception

                    End Try

                    Try
                        ManifoldCavityValveproperty.Label = hydSysPort.Item(iPort).ModelData.Item("Label").Value
                    Catch ex As System.NullReferenceException

                    End Try

                    Try
                        ManifoldCavityValveproperty.Free1 = hydSysPort.Item(iPort).ModelData.Item("BaseModel").Value
                    Catch ex As System.NullReferenceException

                    End Try

                    Try
                        ManifoldCavityValveproperty.Free15 = strShapeID
                    Catch ex As System.NullReferenceException

                    End Try

                    ' ShapeID has to convert to a Long through CType to build the handle. A failed
                    ' conversion, or any exception later in the loop, lands in the outer Catch,
                    ' which aborts the transaction and leaves the result False; cavities already
                    ' passed to AddCavity for earlier ports stay in ObjManifold.
                    SymbolObjID = acDoc.Database.GetObjectId(False, New Handle(CType(strShapeID, Long)), Identifier)
                    Symbol = DirectCast(acTrans.GetObject(SymbolObjID, OpenMode.ForRead), Entity)

                    '(20180426) Insert component type of group
                    ComponentType = HyDrawInsertSymb.GetComponentTypeGroup(Symbol)
                    Try
                        ManifoldCavityValveproperty.Free2 = ComponentType
                    Catch ex As System.NullReferenceException

                    End Try
                    Accessories = HyDrawInsertSymb.ReadAccessory(Symbol)

                    'Limit the orifice with the same cavity
                    PortInfoString = ReadOrificeDisc(acTrans, Symbol, Accessories)

                    ' Orifice info from the accessories is appended to the component ID after an
                    ' ampersand, e.g. ItemID 17 with info "D1" gives "17&D1"; blank or
                    ' whitespace-only info leaves the ID unchanged.
                    If PortInfoString.Trim <> "" Then
                        ManifoldCavity.ComponentID += "&" & PortInfoString
                    End If

                    AddAccesories(Accessories, ManifoldCavityValveproperty)
                    LinkedData = HyDrawInsertSymb.ReadLinkedData(Symbol)
                    ReadLinkedData(LinkedData, Doc, CADFile)
                    ManifoldCavityValveproperty.LinkedDocs = Doc
                    ManifoldCavityValveproperty.LinkedCADFiles = CADFile

                    ManifoldCavity.ComponentProperties = ManifoldCavityValveproperty
                    ManifoldCavity.ComponentProperties = ManifoldCavityValveproperty

                    ' CavityType must be set before SetExternalPortNetName, because
                    ' SetIsPilotOrdrain reads it to decide the port index; PortApplicationName
                    ' then copies the same value.
                    If Not ManifoldCavity.IsFootPrint Then
                        ManifoldCavity.CavityType = SymbolPortBlockName
                    Else
                        ManifoldCavity.CavityType = "DH"
                    End If
                    SetExternalPortNetName(Symbol, hydSysPort.Item(iPort).InternalProperties, ManifoldCavity, oConnectionConfig)
                    ManifoldCavity.PortApplicationName = ManifoldCavity.CavityType
                    ObjManifold.AddCavity(ManifoldCavity)

                    ' The cavity object now belongs to the manifold; the next iteration builds a
                    ' fresh Cavity and ValveProperty.
                    ManifoldCavity = Nothing
                Next
                addPortsCavity = True
            Catch ex As Exception
                acTrans.Abort()
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Parses flow text shaped as "name:flow|name:flow" and returns the flow of the first entry
    ''' whose name matches, ignoring case. For "P:12.5|T:3" and "t" the result is 3. With no match,
    ''' or an unparsable number, it stays 0; the Double comes back converted to a string.
    ''' </summary>
    Private Function GetPortFlowFromFlowInfo(ByVal PortName As String, ByVal PortFlowInfo As String) As String
        Dim strResult As Double = 0.0
        Dim PortNameAndFlow As String() = PortFlowInfo.Split("|")
        For Counter As Integer = 0 To PortNameAndFlow.Length - 1
            Dim PortFlow As String() = PortNameAndFlow(Counter).Split(":")
            If PortFlow(0).ToUpperInvariant = PortName.ToUpperInvariant Then
                Double.TryParse(PortFlow(1), strResult)
                Exit For
            End If
        Next
        Return strResult
    End Function
    ''' <summary>
    ''' PortNames and PortInternalNames are parallel lists split on "|"; the internal name at the
    ''' matching index is returned. With "A|B" and "1|2", port "B" gives "2". With no match the
    ''' function ends without a Return and yields Nothing.
    ''' </summary>
    Private Function GetPortInternalName(ByVal IntProps As HyDrawSystem.Properties, ByVal PortName As String) As String
        Dim PortNames As String() = IntProps.Item("PortNames").Value.Split("|")
        Dim PortInternalNames As String() = IntProps.Item("PortInternalNames").Value.Split("|")
        For Counter As Integer = 0 To PortInternalNames.Length - 1
            If PortName = PortNames(Counter) Then
                Return PortInternalNames(Counter)
            End If
        Next
    End Function
    ''' <summary>
    ''' Assigns net names, flows, depth and display names for every named port of a cavity;
    ''' CavityType must already be set. With no PortNames, a port symbol gets the PORT1 net on port
    ''' 1, and anything else gets an empty net.
    ''' </summary>
    Private Sub SetNetName(ByVal oEntity As Entity, ByVal IntProps As HyDrawSystem.Properties, ByRef ManifoldCavity As PrideLia.Cavity, ByVal oConnectionConfig As HyDrawCAD2024_Utility.ConnectionConfig)
        Dim strNetInfo As String = IntProps.Item("NetInfo").Value
        Dim strPortNames As String = IntProps.Item("PortNames").Value
        Dim PortFlowInfo As String = IntProps.Item("PortFlow").Value
        If strPortNames = String.Empty Then
            If HyDrawInsertSymb.IsPortSymbol(oEntity) Then
                ManifoldCavity.SetPortNetName(1, ReadPortNetName(strNetInfo, "PORT1"))
            Else
                ManifoldCavity.SetPortNetName(1, String.Empty)
            End If
            ManifoldCavity.SetPortFlow(1, GetPortFlowFromFlowInfo(1, PortFlowInfo))

            Exit Sub
        End If
        Dim InternalNames As String() = strPortNames.Split("|")
        ' Sorting fixes the display order, so "P|A" becomes A first and P second; for CV cavities
        ' the display index is the sorted position plus one.
        Array.Sort(InternalNames)
        Dim strPortInternalName As String
        For Counter As Integer = 0 To InternalNames.Length - 1
            Try
                strPortInternalName = GetPortInternalName(IntProps, InternalNames(Counter))
                ' Nothing from GetPortInternalName compares equal to String.Empty in VB, so a name
                ' without an internal match is skipped.
                If strPortInternalName <> String.Empty Then
                    Try
                        ' A CV cavity with a numeric internal name uses that number as the port
                        ' index, e.g. internal "3" sets port 3; a non-numeric name on a CV cavity
                        ' falls through both branches and sets nothing.
                        If ManifoldCavity.CavityType = "CV" And IsNumeric(strPortInternalName) Then
                            Try
                                ManifoldCavity.SetPortNetName(CType(strPortInternalName, Short), ReadPortNetName(strNetInfo, strPortInternalName))
                                SetIsPilotOrdrain(strPortInternalName, oEntity, ManifoldCavity, oConnectionConfig)
                            Catch ex As Exception

                            End Try
                            ManifoldCavity.SetPortDepth(strPortInternalName, "0.001")
                            ManifoldCavity.SetPortFlow(strPortInternalName, GetPortFlowFromFlowInfo(strPortInternalName, PortFlowInfo))
                            ManifoldCavity.SetPortDisplayName(Counter + 1, InternalNames(Counter))
                        ElseIf ManifoldCavity.CavityType <> "CV" Then
                            Try
                                ManifoldCavity.SetPortNetName(1, ReadPortNetName(strNetInfo, strPortInternalName))
                                SetIsPilotOrdrain(strPortInternalName, oEntity, ManifoldCavity, oConnectionConfig)
                            Catch ex As Exception

                            End Try
                            ManifoldCavity.SetPortFlow(strPortInternalName, GetPortFlowFromFlowInfo(strPortInternalName, PortFlowInfo))
                            ManifoldCavity.SetPortDisplayName(1, InternalNames(Counter))
                        End If
                    Catch ex As InvalidCastException

                    End Try
                End If
            Catch ex As Exception

            End Try
        Next
    End Sub

    ''' <summary>
    ''' Sets port 1 of a port cavity: its flow, its net name and its connection type. When the
    ''' symbol lists port names, the net of port 1 is preferred and the net of port 2 is used only
    ''' if port 1 has none; both are stored on cavity port 1.
    ''' </summary>
    Private Sub SetExternalPortNetName(ByVal oEntity As Entity, ByVal IntProps As HyDrawSystem.Properties, ByRef ManifoldCavity As PrideLia.Cavity,
                                       ByVal oConnectionConfig As HyDrawCAD2024_Utility.ConnectionConfig)
        Dim NetInfo As String = IntProps.Item("NetInfo").Value
        Dim Ports As String = IntProps.Item("PortNames").Value

        Dim portflow As Double = 0.0
        ' The whole PortFlow value is parsed as one number, so name:flow text leaves the flow at
        ' 0.
        Double.TryParse(IntProps.Item("PortFlow").Value, portflow)
        ManifoldCavity.SetPortFlow(1, portflow)

        If Ports = String.Empty Then
            If HyDrawInsertSymb.IsPortSymbol(oEntity) Then
                ManifoldCavity.SetPortNetName(1, ReadPortNetName(NetInfo, "PORT1"))
                SetIsPilotOrdrain(1, oEntity, ManifoldCavity, oConnectionConfig)

            Else
                ManifoldCavity.SetPortNetName(1, String.Empty)
            End If
        Else
            Dim prt1 As String = ReadPortNetName(NetInfo, 1)
            Dim prt2 As String = ReadPortNetName(NetInfo, 2)
            If prt1 <> String.Empty Then
                ManifoldCavity.SetPortNetName(1, prt1)
                SetIsPilotOrdrain(1, oEntity, ManifoldCavity, oConnectionConfig)
            Else
                If prt2 <> String.Empty Then
                    ManifoldCavity.SetPortNetName(1, prt2)
                    ' Port 2 is passed so that the terminator and connection-type lookup uses that
                    ' port's name; SetIsPilotOrdrain then maps it to port 1 for footprint and PORT
                    ' cavities.
                    SetIsPilotOrdrain(2, oEntity, ManifoldCavity, oConnectionConfig)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Derives a port's connection type and its pilot or drain flags. The terminator check and the
    ''' ConnectionType lookup both use the port name as given, before any remapping to port 1. A
    ''' terminated port gets an empty type whatever its stated type, and any type not recognised,
    ''' including an empty one, becomes Pressure.
    ''' </summary>
    Private Sub SetIsPilotOrdrain(ByVal portname As String, ByVal oEntity As Object, ByRef manifoldCavity As PrideLia.Cavity, Optional ByVal oConnectionConfig As HyDrawCAD2024_Utility.ConnectionConfig = Nothing)
        Dim PortIsTerminated As Boolean = False
        Dim strConnectionType As String = ConnectionType(portname, oEntity, oConnectionConfig).ToUpper(oResManager.GetEnCurrentCulture)

        If IsPortTerminated(portname, oEntity) Then
            PortIsTerminated = True
        End If

        ' Cavities built by addPortsCavity are always either footprints or of type PORT, so there
        ' every call lands on port 1.
        If manifoldCavity.IsFootPrint Or manifoldCavity.CavityType.ToUpper(oResManager.GetEnCurrentCulture) = SymbolPortBlockName Then
            portname = 1
        End If

        Try
            If PortIsTerminated Then
                manifoldCavity.SetPortConnectionType(portname, "")
            ElseIf strConnectionType.Trim = oResManager.GetString("Pilot").ToUpperInvariant Or strConnectionType.Trim = "PILOT" Then
                manifoldCavity.SetIsPilotPort(portname, True)
                manifoldCavity.SetPortConnectionType(portname, "Pilot")
            ElseIf strConnectionType.Trim = oResManager.GetString("Drain").ToUpperInvariant Or strConnectionType.Trim = "DRAIN" Then
                manifoldCavity.SetIsDrainPort(portname, True)
                manifoldCavity.SetPortConnectionType(portname, "Drain")
            ElseIf (strConnectionType.Trim = oResManager.GetString("Tank").ToUpperInvariant Or strConnectionType.Trim = "TANK" Or strConnectionType.Trim = "Scarico".ToUpperInvariant) Then
                manifoldCavity.SetPortConnectionType(portname, "Tank")
            ElseIf strConnectionType.Trim = oResManager.GetString("Suction").ToUpperInvariant Or strConnectionType.Trim = "SUCTION" Then
                manifoldCavity.SetPortConnectionType(portname, "Suction")
            Else
                manifoldCavity.SetPortConnectionType(portname, "Pressure")
            End If

        Catch ex As InvalidCastException

        End Try

    End Sub

    ''' <summary>
    ''' A port counts as terminated when some model-space entity carries HyDrawTerminator xdata
    ''' whose PortHandle equals the handle of the PORT sub-block in the symbol's definition that is
    ''' named after the port. It scans the whole model space in its own transaction.
    ''' </summary>
    Private Function IsPortTerminated(ByVal PortName As String, ByVal Symbol As BlockReference) As Boolean
        Dim acTrans As Transaction = Nothing
        Try
            acTrans = acDoc.Database.TransactionManager.StartTransaction
            Dim BlkTbl As BlockTable
            Dim BlkTblRec As BlockTableRecord
            BlkTbl = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
            BlkTblRec = acTrans.GetObject(BlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)
            Dim BlkEnum As BlockTableRecordEnumerator
            BlkEnum = BlkTblRec.GetEnumerator
            Dim strAppNameTerminator As String = "HyDrawTerminator"
            While BlkEnum.MoveNext
                Dim oEntity As Entity
                oEntity = acTrans.GetObject(BlkEnum.Current, OpenMode.ForRead)
                Dim xDataResBuffer As ResultBuffer = oEntity.GetXDataForApplication(strAppNameTerminator)
                If Not xDataResBuffer Is Nothing Then
                    Dim strSymbolPortID As String = GetPortHandlefromSybol(acTrans, Symbol, PortName)
                    Dim strTerminatorPortID As String = GetTerminatorPortID(xDataResBuffer)
                    If strSymbolPortID <> String.Empty AndAlso strSymbolPortID = strTerminatorPortID Then
                        Return True
                    End If
                End If
            End While
            acTrans.Commit()
        Catch ex As Exception
            ' Any exception aborts the scan and the result is False; Finally disposes the
            ' transaction also on the early True return.
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Walks the entities of the symbol's block definition, reading the definition name of dynamic
    ''' blocks rather than their anonymous name, and returns the handle value of the first PORT
    ''' block whose PORT_NAME attribute matches the port name, ignoring case. Returns an empty
    ''' string when none matches.
    ''' </summary>
    Private Function GetPortHandlefromSybol(ByVal acTrans As Transaction, ByVal Symbol As BlockReference, ByVal PortName As String)
        Dim blktblrec As BlockTableRecord
        blktblrec = acTrans.GetObject(Symbol.BlockTableRecord, OpenMode.ForRead)
        Dim Blkenum As BlockTableRecordEnumerator
        Blkenum = blktblrec.GetEnumerator
        While Blkenum.MoveNext
            Dim oEntity As Entity
            oEntity = acTrans.GetObject(Blkenum.Current, OpenMode.ForRead)
            If (TypeOf oEntity Is BlockReference) Then
                Dim symbolInPath As BlockReference = oEntity
                Dim strSymbolName As String = ""
                If symbolInPath.IsDynamicBlock Then
                    Dim dynBlkTblRec As BlockTableRecord
                    dynBlkTblRec = acTrans.GetObject(symbolInPath.DynamicBlockTableRecord, OpenMode.ForRead)
                    strSymbolName = dynBlkTblRec.Name
                Else
                    strSymbolName = symbolInPath.Name
                End If
                If strSymbolName.ToUpperInvariant = SymbolPortBlockName Then
                    Dim PortGivenNameCollection As New Collection
                    Dim oAttColl As AttributeCollection = symbolInPath.AttributeCollection
                    For Each objID As ObjectId In oAttColl
                        Dim dbObj As AttributeReference = (acTrans.GetObject(objID, OpenMode.ForRead))
                        If dbObj.Tag.ToUpperInvariant = SymbolPortNameTag Then
                            If (dbObj.TextString.ToUpperInvariant = PortName.ToUpperInvariant) Then
                                Return (symbolInPath.Handle.Value)
                            End If
                        End If
                    Next
                End If
            End If

        End While
        Return String.Empty
    End Function

    ''' <summary>
    ''' Decodes each binary chunk of the xdata as ASCII XML and takes the first PortHandle element.
    ''' A chunk that fails to parse or lacks the element is skipped, a later good chunk overwrites
    ''' an earlier one, and no such chunk leaves an empty string.
    ''' </summary>
    Private Shared Function GetTerminatorPortID(ByVal xDataResBuffer As ResultBuffer) As String
        If xDataResBuffer Is Nothing Then
            Return String.Empty
        Else
            Dim TerminatorPortID As String = String.Empty

            For Each typedvar As TypedValue In xDataResBuffer
                Try
                    If (typedvar.TypeCode = DxfCode.ExtendedDataBinaryChunk) Then
                        Dim str As String = ByteArrayToStr(CType(typedvar.Value, Byte()))
                        Dim doc As XDocument = XDocument.Parse(str)
                        TerminatorPortID = (doc.Descendants("PortHandle")(0)).Value
                    End If
                Catch
                End Try

            Next
            Return TerminatorPortID
        End If

    End Function
    ''' <summary>
    ''' Returns the stored selection as it is, or Nothing when none has been set.
    ''' </summary>
    Public Function GetSelectedEntities() As ObjectIdCollection
        If Not SelectedsymolId Is Nothing Then
            Return SelectedsymolId
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' ASCII decoding turns any byte above 127 into a question mark.
    ''' </summary>
    Public Shared Function ByteArrayToStr(ByVal dBytes As Byte()) As String
        ByteArrayToStr = (New ASCIIEncoding).GetString(dBytes)
    End Function

End Class
