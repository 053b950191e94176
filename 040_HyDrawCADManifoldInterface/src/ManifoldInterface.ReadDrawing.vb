Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports HyDrawSystem

Imports System
Imports System.ComponentModel
Imports System.Text
Imports System.Xml
Imports System.Xml.Linq
Imports VestLocalization.ResManager


Partial Public Class ManifoldInterface
    ''' <summary>
    ''' Compared against the upper-cased block name when IsFootPrintSymbol scans a symbol's
    ''' definition, so nested port blocks named "port" or "Port" match as well; dynamic blocks
    ''' are compared by their base definition name.
    ''' </summary>
    Private Const SymbolPortBlockName As String = "PORT"
    ''' <summary>
    ''' Attribute tag, matched case-insensitively, that marks the attribute holding a port's
    ''' displayed name; each matching attribute inside a port block counts as one port in
    ''' IsFootPrintSymbol.
    ''' </summary>
    Private Const SymbolPortNameTag As String = "PORT_NAME"

    'Class levels Instances


    'imno-969 20240610
    Private Function ReadDrawing() As Boolean

        ' Sorts every connected symbol of the selection into ports, orifices or components and
        ' fills each one that has a cavity name with footprint, port names, net info and flow.
        ' Symbols whose cavity name is empty are only recorded by item ID, per category, in
        ' the flags, counters and name lists below. The function returns False after a warning
        ' if any such symbol was found or nothing was collected, and True otherwise.
        Dim IsOrifice As Boolean = False
        Dim IsComponentsBool As Boolean = False
        Dim IsPortsBool As Boolean = False
        Dim OrificeCount As Integer = 0
        Dim ComponentsCount As Integer = 0
        Dim PortsCount As Integer = 0
        ' Comma-joined item IDs of the symbols that lack a cavity name, one string per
        ' category, built in selection order, e.g. "V1,V2,V3".
        Dim OrificeSymbolName As String = String.Empty ' imno-948 20230829
        Dim ComponentSymbolName As String = String.Empty ' imno-948 20230829
        Dim PortSymbolName As String = String.Empty ' imno-948 20230829
        Dim IsConnected As Boolean = False
        Dim IsContainesNonPortableSymbol As Boolean = True
        Dim Count As Integer = 0
        UnconnectedsymolId = New ObjectIdCollection
        Dim acEntity As Entity
        Dim MessageboxItems As String
        Dim ItemsName() As String
        Dim ItemsNameComponents() As String
        Dim ItemsNamePorts() As String
        Dim Result As Boolean

        ' With an empty selection no symbol is read and no collection is touched, so the
        ' method goes straight to the checks at its end.
        If SelectedsymolId.Count > 0 Then

            ' ReDim takes an upper bound, so each array gets Count+1 slots; each category
            ' counter rises at most once per selected id, which keeps every index in range.
            ReDim ItemsName(SelectedsymolId.Count)
            ReDim ItemsNameComponents(SelectedsymolId.Count)
            ReDim ItemsNamePorts(SelectedsymolId.Count)

            ' One transaction covers every GetObject call here and in the helpers it is handed
            ' to, so the objects read through it are only valid inside this Using block.
            Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
                Try
                    For Each oID As ObjectId In SelectedsymolId
                        acEntity = acTrans.GetObject(oID, OpenMode.ForRead)

                        If TypeOf acEntity Is BlockReference Then

                            Dim blkRef As BlockReference = CType(acEntity, BlockReference)
                            ' The checks run in this order: valid symbol, not a connector, not
                            ' an envelope, connected in the net list; only a symbol passing
                            ' all four is read and classified.
                            If HyDrawInsertSymb.IsValidSymbol(blkRef) Then
                                'It is a valid symbol but need to check if it is a HydrawConnector
                                If HyDrawInsertSymb.IsHyDrawConnector(blkRef) = False Then
                                    If HyDrawInsertSymb.IsEnvelope(blkRef) = False Then
                                        If oNet.IsSymbolConnected(blkRef.ObjectId) Then
                                            IsConnected = True
                                            ' Port symbols take the external-port branch:
                                            ' IsFootPrintSymbol is called with IsPortSymbol
                                            ' True, and their flow comes from
                                            ' GetExtPortFlowInfo.
                                            If HyDrawInsertSymb.IsPortSymbol(blkRef) = True Then
                                                Dim oPort As New HyDrawSystem.Port
                                                HyDrawInsertSymb.ReadData(blkRef, oPort)
                                                ' A symbol with no CavityName property at all is
                                                ' passed over without a warning; only one that has
                                                ' the property with an empty initial value is
                                                ' reported.
                                                If oPort.ModelData.PropertyExists("CavityName") Then
                                                    If Not oPort.ModelData.Item("CavityName").InitalValue = String.Empty Then
                                                        ' The six internal property slots must exist before
                                                        ' the Item assignments below, because those look
                                                        ' each slot up by name.
                                                        AddAdditionalProperties(blkRef, oPort.InternalProperties)
                                                        Dim PortNames As String = String.Empty
                                                        Dim PortInternalNames As String = String.Empty
                                                        ' Besides the footprint flag, the call returns the
                                                        ' pipe-joined port names and internal names through
                                                        ' its ByRef arguments and may add free-port entries
                                                        ' to FreePortColl.
                                                        oPort.InternalProperties.Item("IsFootPrint").Value = IsFootPrintSymbol(acTrans, blkRef, PortNames, PortInternalNames, True, False) ' for external port symbol
                                                        oPort.InternalProperties.Item("PortNames").Value = PortNames
                                                        oPort.InternalProperties.Item("PortInternalNames").Value = PortInternalNames
                                                        oPort.InternalProperties.Item("NetInfo").Value = GetNetInfo(acTrans, blkRef)
                                                        oPort.InternalProperties.Item("PortFlow").Value = GetExtPortFlowInfo(acTrans, blkRef, oPort)
                                                        oPort.InternalProperties.Item("IsOrifice").Value = False
                                                        hydSysPort.Add(oPort)
                                                    Else
                                                        'here to check non portable symbol address task-3092
                                                        ItemsNamePorts(PortsCount) = oPort.Symbol.ItemID.Value
                                                        IsPortsBool = True
                                                        If PortSymbolName = String.Empty Then
                                                            PortSymbolName = ItemsNamePorts(PortsCount)
                                                        Else
                                                            PortSymbolName = PortSymbolName & "," & ItemsNamePorts(PortsCount)
                                                        End If
                                                        PortsCount = PortsCount + 1
                                                    End If
                                                End If
                                                oPort = Nothing
                                            Else
                                                'imno-769,For section components need to be dragable 20221026
                                                Dim ComponentType As String = HyDrawInsertSymb.GetComponentTypeGroup(blkRef)
                                                ' The type group is upper-cased in the resource
                                                ' manager's English culture before the compare, so
                                                ' the casing used in the symbol data does not change
                                                ' which branch is taken.
                                                If ComponentType.ToUpper(oResManager.GetEnCurrentCulture) = "ORIFICE" Then
                                                    Dim OriComp As New HyDrawSystem.Component()
                                                    HyDrawInsertSymb.ReadData(blkRef, OriComp)
                                                    If OriComp.ModelData.PropertyExists("CavityName") Then
                                                        If Not OriComp.ModelData.Item("CavityName").InitalValue = String.Empty Then
                                                            AddAdditionalProperties(blkRef, OriComp.InternalProperties)
                                                            Dim PortNames As String = String.Empty
                                                            Dim PortInternalNames As String = String.Empty
                                                            ' IsOrifice True makes GetPortNameOfShape take both
                                                            ' port names from the attribute's xdata when it has
                                                            ' any, instead of the displayed attribute text.
                                                            OriComp.InternalProperties.Item("IsFootPrint").Value = IsFootPrintSymbol(acTrans, blkRef, PortNames, PortInternalNames, False, True) ' for orifice component
                                                            OriComp.InternalProperties.Item("PortNames").Value = PortNames
                                                            OriComp.InternalProperties.Item("PortInternalNames").Value = PortInternalNames
                                                            OriComp.InternalProperties.Item("NetInfo").Value = GetNetInfo(acTrans, blkRef)
                                                            ' Orifices and ordinary components both get their
                                                            ' flow from GetValvePortFlowInfo; only port symbols
                                                            ' use GetExtPortFlowInfo.
                                                            OriComp.InternalProperties.Item("PortFlow").Value = GetValvePortFlowInfo(acTrans, blkRef, OriComp)
                                                            OriComp.InternalProperties.Item("IsOrifice").Value = True
                                                            hydSysOrifice.Add(OriComp)
                                                        Else
                                                            'here to check non portable symbol address task-3092
                                                            ItemsName(OrificeCount) = OriComp.Symbol.ItemID.Value
                                                            IsOrifice = True
                                                            If OrificeSymbolName = String.Empty Then
                                                                OrificeSymbolName = ItemsName(OrificeCount)
                                                            Else
                                                                OrificeSymbolName = OrificeSymbolName & "," & ItemsName(OrificeCount)
                                                            End If
                                                            OrificeCount = OrificeCount + 1
                                                        End If
                                                    End If
                                                    OriComp = Nothing
                                                Else
                                                    ' Any type group other than "ORIFICE" is treated as
                                                    ' an ordinary manifold component, read with
                                                    ' IsPortSymbol and IsOrifice both False.
                                                    Dim oComp As New HyDrawSystem.Component
                                                    HyDrawInsertSymb.ReadData(blkRef, oComp)
                                                    If oComp.ModelData.PropertyExists("CavityName") Then
                                                        If Not oComp.ModelData.Item("CavityName").InitalValue = String.Empty Then
                                                            AddAdditionalProperties(blkRef, oComp.InternalProperties)
                                                            Dim PortNames As String = String.Empty
                                                            Dim PortInternalNames As String = String.Empty
                                                            oComp.InternalProperties.Item("IsFootPrint").Value = IsFootPrintSymbol(acTrans, blkRef, PortNames, PortInternalNames, False, False) ' for component
                                                            oComp.InternalProperties.Item("PortNames").Value = PortNames
                                                            oComp.InternalProperties.Item("PortInternalNames").Value = PortInternalNames
                                                            oComp.InternalProperties.Item("NetInfo").Value = GetNetInfo(acTrans, blkRef)
                                                            oComp.InternalProperties.Item("PortFlow").Value = GetValvePortFlowInfo(acTrans, blkRef, oComp)
                                                            oComp.InternalProperties.Item("IsOrifice").Value = False
                                                            hydSysComp.Add(oComp)
                                                        Else
                                                            'here to check non portable symbol address task-3092
                                                            ItemsNameComponents(ComponentsCount) = oComp.Symbol.ItemID.Value
                                                            IsComponentsBool = True
                                                            If ComponentSymbolName = String.Empty Then
                                                                ComponentSymbolName = ItemsNameComponents(ComponentsCount)
                                                            Else
                                                                ComponentSymbolName = ComponentSymbolName & "," & ItemsNameComponents(ComponentsCount)
                                                            End If
                                                            ComponentsCount = ComponentsCount + 1
                                                        End If
                                                    End If
                                                    oComp = Nothing
                                                End If
                                            End If

                                        Else
                                            ' Unconnected symbols are recorded here and are
                                            ' neither read nor checked for a cavity name, so
                                            ' they never show up in the warning.
                                            UnconnectedsymolId.Add(blkRef.ObjectId)
                                            IsConnected = False
                                        End If
                                    Else
                                        'If symbol is of type envelope we do not have to list it in value control.( Exclude ballooning , outer rectangle frame )
                                    End If
                                End If
                            End If


                        End If
                    Next
                    ' Reached only if every selected object was read without an exception.
                    acTrans.Commit()

                Catch ex As Exception
                    ' An exception stops the loop at the failing symbol; the read is aborted,
                    ' the error is shown and the method returns False.
                    acTrans.Abort()
                    MsgBox(ex.Message, vbOKOnly, msgBoxCaption)
                    Return False

                End Try
            End Using

        End If
        'imno-969 20240610 display all unassigned symbol component ids together based upon port symbol or external component or internal component
        Result = False
        ' The warning starts with a localized heading and gets one line per category that had
        ' symbols without a cavity name, in the order components, ports, orifices.
        MessageboxItems = oResManager.GetString("CavityFootprintNameMissingIn")
        'imno-841 symbol without footprint information will not be considered while dragging 20240308
        If IsComponentsBool Then
            If ComponentsCount = 1 Then
                MessageboxItems = MessageboxItems & System.Environment.NewLine & oResManager.GetString("ComponentsColon") & " " & ComponentSymbolName & "."
                Result = True
            ElseIf ComponentsCount > 1 Then
                Dim UpdatedComponentSymbolName As String = ""
                UpdatedComponentSymbolName = ReplaceLastCommaWithAnd(ComponentSymbolName)
                MessageboxItems = MessageboxItems & System.Environment.NewLine & oResManager.GetString("ComponentsColon") & " " & UpdatedComponentSymbolName & "."
                Result = True
            End If
        End If
        If IsPortsBool Then
            If PortsCount = 1 Then
                MessageboxItems = MessageboxItems & System.Environment.NewLine & oResManager.GetString("PortsColon") & " " & PortSymbolName & "."
                Result = True
            ElseIf PortsCount > 1 Then
                Dim UpdatedPortSymbolName As String = ""
                UpdatedPortSymbolName = ReplaceLastCommaWithAnd(PortSymbolName)
                MessageboxItems = MessageboxItems & System.Environment.NewLine & oResManager.GetString("PortsColon") & " " & UpdatedPortSymbolName & "."
                Result = True
            End If
        End If
        If IsOrifice Then
            If OrificeCount = 1 Then
                MessageboxItems = MessageboxItems & System.Environment.NewLine & oResManager.GetString("OrificeColon") & " " & OrificeSymbolName & "."
                Result = True
            ElseIf OrificeCount > 1 Then
                Dim UpdatedOrificeSymbolName As String = ""
                UpdatedOrificeSymbolName = ReplaceLastCommaWithAnd(OrificeSymbolName)
                MessageboxItems = MessageboxItems & System.Environment.NewLine & oResManager.GetString("OrificeColon") & " " & UpdatedOrificeSymbolName & "."
                Result = True
            End If
        End If
        ' A single symbol without a cavity name in any category fails the whole read, even
        ' when other symbols were collected.
        If Result = True Then
            MsgBox(MessageboxItems, vbOKOnly, msgBoxCaption)
            Return False
        End If

        ' Reached only when no symbol lacked a cavity name; if all three collections are empty
        ' there is nothing to place on a manifold.
        If hydSysComp.Count = 0 And hydSysOrifice.Count = 0 And hydSysPort.Count = 0 Then
            MsgBox(oResManager.GetString("ThereIsNoManifoldMountedItemInTheSelectedCircuit"), vbOKOnly, msgBoxCaption)
            Return False
        End If

        ' True means at least one item was collected and no connected symbol in the selection
        ' lacked a cavity name.
        Return True

    End Function
    'End: imno-969 20240610

    'imno-969 20240610
    Private Function ReadComp(ByVal acTrans As Transaction, ByVal blkRef As BlockReference) As HyDrawSystem.Component

        ' Reads one block as an ordinary component with the same steps as ReadDrawing's
        ' component branch, but adds it to no collection. A component without a cavity name
        ' comes back holding only the data ReadData gave it, with no internal properties
        ' added.
        Dim Comp As New HyDrawSystem.Component
        HyDrawInsertSymb.ReadData(blkRef, Comp)


        If Comp.ModelData.PropertyExists("CavityName") Then
            If Not Comp.ModelData.Item("CavityName").InitalValue = String.Empty Then
                AddAdditionalProperties(blkRef, Comp.InternalProperties)
                Dim PortNames As String = String.Empty
                Dim PortInternalNames As String = String.Empty
                ' IsPortSymbol and IsOrifice are both False here, so any unwired ports of the
                ' block go into FreePortColl as "CompId-PortName" keys.
                Comp.InternalProperties.Item("IsFootPrint").Value = IsFootPrintSymbol(acTrans, blkRef, PortNames, PortInternalNames, False, False)
                Comp.InternalProperties.Item("PortNames").Value = PortNames
                Comp.InternalProperties.Item("PortInternalNames").Value = PortInternalNames
                Comp.InternalProperties.Item("NetInfo").Value = GetNetInfo(acTrans, blkRef)
                Comp.InternalProperties.Item("PortFlow").Value = GetValvePortFlowInfo(acTrans, blkRef, Comp)
                Comp.InternalProperties.Item("IsOrifice").Value = False

            End If
        End If

        Return Comp

    End Function
    'end: imno-969 20240610

    'imno-969 20240610
    Private Sub AddAdditionalProperties(ByVal visShape As BlockReference, ByRef intProperty As HyDrawSystem.InternalProps)
        ' Adds six empty property slots, each with the same name and internal name;
        ' ReadDrawing and ReadComp fill them by name straight after this call.
        Dim Property1 As New HyDrawSystem.PropertySpec()
        Property1.InternalName = "IsFootPrint"
        Property1.Name = "IsFootPrint"
        intProperty.AddProperty(Property1)
        Property1 = Nothing

        Dim Property2 As New HyDrawSystem.PropertySpec()
        Property2.InternalName = "PortNames"
        Property2.Name = "PortNames"
        intProperty.AddProperty(Property2)
        Property2 = Nothing

        Dim Property3 As New HyDrawSystem.PropertySpec()
        Property3.InternalName = "PortInternalNames"
        Property3.Name = "PortInternalNames"
        intProperty.AddProperty(Property3)
        Property3 = Nothing
        'imno-813 20240227
        Dim Property4 As New HyDrawSystem.PropertySpec()
        Property4.InternalName = "NetInfo"
        Property4.Name = "NetInfo"
        intProperty.AddProperty(Property4)
        'imno-813 20240227
        Dim Property5 As New HyDrawSystem.PropertySpec()
        Property5.InternalName = "PortFlow"
        Property5.Name = "PortFlow"
        intProperty.AddProperty(Property5)
        Dim Property6 As New HyDrawSystem.PropertySpec()
        Property6.InternalName = "IsOrifice"
        Property6.Name = "IsOrifice"
        intProperty.AddProperty(Property6)
    End Sub
    'End:Imno-969 20240612

    'imno-948,code optimise,20230825
    Private Function IsDynamicConnector(oBlkRef As BlockReference) As Boolean

        ' The block is passed on as an Entity, and the answer is whatever IsHyDrawConnector
        ' returns for it.
        If HyDrawInsertSymb.IsHyDrawConnector(CType(oBlkRef, Entity)) Then
            Return True
        End If

        'Return value
        Return False

    End Function
    'imno-948 end 20230825

    'imno-773,display the msg box,20220527
    Private Function ReplaceLastCommaWithAnd(ByVal IdComp As String) As String
        ' Splits the string at its last comma: for "A,B,C" the index is 3, giving "A,B" and
        ' "C", so the result is "A,B and C". A list with no comma, as when the first of two
        ' names was blank, is returned as it is.
        Dim IndexofLastComma As Integer = IdComp.LastIndexOf(",")
        If IndexofLastComma < 0 Then Return IdComp
        Dim SubString1 As String = IdComp.Substring(0, IndexofLastComma)
        ' Length minus (index + 1) is the number of characters after the comma, so the second
        ' part runs to the end of the string.
        Dim SubString2 As String = IdComp.Substring(IndexofLastComma + 1, IdComp.Length - (IndexofLastComma + 1))
        Return SubString1 & " and " & SubString2
    End Function

    'imno-793,find the component footprint.
    'imno-841 symbol without footprint information will not be considered while dragging, 20240308
    Public Function IsFootPrintSymbol(ByVal acTrans As Transaction, ByVal blkRef As BlockReference, ByRef PortNames As String, ByRef PortInternalNames As String, ByVal IsPortSymbol As Boolean, ByVal IsOrifice As Boolean) As Boolean

        'imno-969 20240610
        Dim IsFootPrint As Boolean = False
        ' TotalPortCount counts every port-name attribute found in the nested port blocks;
        ' PathCount counts those whose internal name is not numeric. Together they decide the
        ' footprint result.
        Dim PathCount As Integer = 0
        Dim TotalPortCount As Integer = 0
        ' The symbol's block definition is scanned, not the inserted reference, because the
        ' nested port blocks sit among the definition's entities.
        Dim acBlkTblRec As BlockTableRecord = CType(acTrans.GetObject(blkRef.BlockTableRecord, OpenMode.ForRead), BlockTableRecord)
        Dim tableRecordEnumerator As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator()
        Dim attCollection As Autodesk.AutoCAD.DatabaseServices.AttributeCollection = blkRef.AttributeCollection
        ' The text of the reference's first attribute is used as CompId, the prefix of every
        ' free-port key, so the symbol must carry at least one attribute.
        Dim objhvdtext As AttributeReference = CType(acTrans.GetObject(attCollection(0), OpenMode.ForRead), AttributeReference)
        Dim CompId As String = objhvdtext.TextString
        Dim ExtPortName As String = String.Empty
        Dim ExtPortInternalName As String = String.Empty
        Dim ExtPortColl As New Collection
        While tableRecordEnumerator.MoveNext()
            Dim obj As DBObject = acTrans.GetObject(tableRecordEnumerator.Current, OpenMode.ForRead)
            If TypeOf obj Is BlockReference Then
                Dim blockInstance As BlockReference = CType(obj, BlockReference)

                Dim blockName As String = ""
                ' A dynamic block instance is compared by the name of its base definition
                ' rather than the name of its own block record.
                If blockInstance.IsDynamicBlock Then
                    Dim dynamicBlockTableRecord As BlockTableRecord = acTrans.GetObject(blockInstance.DynamicBlockTableRecord, OpenMode.ForRead)
                    blockName = dynamicBlockTableRecord.Name
                Else
                    blockName = blockInstance.Name
                End If

                If blockName.ToUpperInvariant = SymbolPortBlockName Then
                    'imno-969 20240610 one port symbol can have single internal and multiple external port
                    Dim PortCollection As New Collection
                    Dim attCol As Autodesk.AutoCAD.DatabaseServices.AttributeCollection = blockInstance.AttributeCollection

                    For Each attId As ObjectId In attCol
                        Dim attRef As AttributeReference = CType(acTrans.GetObject(attId, OpenMode.ForRead), AttributeReference)
                        'imno-969 20240610 check the tag of the attribute and collect all the port names
                        If attRef.Tag.ToUpperInvariant = SymbolPortNameTag Then
                            TotalPortCount = TotalPortCount + 1
                            ' Fills ExtPortName and ExtPortInternalName from the attribute
                            ' text or its xdata, depending on whether xdata exists and on
                            ' IsOrifice.
                            GetPortNameOfShape(acTrans, attRef, ExtPortName, ExtPortInternalName, IsOrifice)

                            ' Check if the port of block reference is connected to other symbol/component's port and not a free port - imno-955
                            If ExtPortName <> String.Empty Then
                                ' A port that is not wired to another symbol becomes a
                                ' candidate free port keyed "CompId-PortName", e.g. "V1-A",
                                ' unless that key is already in FreePortColl.
                                If Not oNet.IsSymbolPortConnected(blkRef, blockInstance) Then
                                    If Not FreePortColl.Contains(CompId & "-" & ExtPortName) Then 'imno-955
                                        ExtPortColl.Add(CompId & "-" & ExtPortName)
                                    End If
                                End If
                            End If

                            ' Names are joined with "|" in scan order, e.g. "A|B|P";
                            ' PortInternalNames below follows the same order, so the two lists
                            ' line up position by position.
                            If PortNames = String.Empty Then
                                PortNames = ExtPortName
                            Else
                                PortNames = PortNames & "|" & ExtPortName
                            End If

                            If PortInternalNames = String.Empty Then
                                PortInternalNames = ExtPortInternalName
                            Else
                                PortInternalNames = PortInternalNames & "|" & ExtPortInternalName
                            End If


                            ' A port counts as a path only when its own internal name is not
                            ' numeric and the joined internal name list is not empty.
                            If PortInternalNames <> String.Empty Then
                                If Not IsNumeric(ExtPortInternalName) Then
                                    PathCount = PathCount + 1
                                End If
                            End If
                        End If
                    Next

                End If
            End If
        End While
        'imno-955
        'here if port is connected between symbols then only dynamic port to be added
        If ExtPortColl.Count > 0 Then
            ' For ordinary symbols each candidate key is added to FreePortColl; for a port
            ' symbol only the bare CompId is added, and only when exactly two of its ports are
            ' unwired.
            If IsPortSymbol = False Then
                For Each str As String In ExtPortColl
                    FreePortColl.Add(str)
                Next
            Else
                If ExtPortColl.Count = 2 Then
                    FreePortColl.Add(CompId)
                End If

            End If
        End If
        'imno-969 End 20240612

        If (PathCount > 1) Or (PathCount = TotalPortCount) Then
            Return True
        End If

        'Return value
        Return False
    End Function

    'imno-955 on key handling fixing
    Private Sub GetPortNameOfShape(ByVal oTrans As Transaction, ByVal oattref As AttributeReference, ByRef oPortName As String, ByRef oPortInternalName As String, IsOrifficeSymbol As Boolean)
        'imno-969 20240610
        Try
            ' The displayed port text is the name used whenever the attribute has no xdata
            ' and, for non-orifice symbols, also when it does.
            Dim PortShapeText As String = oattref.TextString
            oPortName = PortShapeText
            oPortInternalName = PortShapeText
            oattref.UpgradeOpen()
            Dim rb As ResultBuffer = oattref.GetXDataForApplication("DualPortName")
            If rb IsNot Nothing Then 'imno-955 10/23/2023
                Dim Flag As String = ""
                Dim PortName As String = ""
                Dim Internal As Double

                Dim i As Integer = 0
                ' Only the items at positions 1, 2 and 3 are read, in order into the name, the
                ' flag and the internal marker; item 0 is skipped.
                For Each rbItem As TypedValue In rb
                    If i = 1 Then
                        PortName = rbItem.Value.ToString()
                    ElseIf i = 2 Then
                        Flag = rbItem.Value.ToString()
                    ElseIf i = 3 Then
                        Internal = Integer.Parse(rbItem.Value.ToString())
                    End If
                    i = i + 1
                Next
                'imno-955 on key handling fixing start
                If IsOrifficeSymbol Then
                    oPortName = PortName
                    oPortInternalName = PortName
                Else
                    oPortName = PortShapeText
                    If Internal = 0 Then
                        oPortInternalName = PortShapeText
                    Else
                        oPortInternalName = PortName
                    End If
                End If
                'imno-955 on key handling fixing end
            Else
                ' Without xdata the port name and the internal name are the same attribute
                ' text.
                oPortName = PortShapeText
                oPortInternalName = PortShapeText 'imno-662,this attribute should have initial value in symbol so that port internal name should equal to port name.
            End If
        Catch ex As Exception
        End Try
        'imno-969 20240610
    End Sub

    'imno-881 13.06.2024 start
    Public Function GetNetInfo(ByVal acTrans As Transaction, ByVal blkRef As BlockReference) As String
        ' The transaction argument is not needed here; the xdata is read straight from the
        ' block reference.
        Dim XData As ResultBuffer = blkRef.GetXDataForApplication(AppName)
        If XData Is Nothing Then Return String.Empty
        Dim result As String = String.Empty
        For Each value As TypedValue In XData
            ' Only binary chunks are joined, in the order they are stored, because xdata
            ' binary chunks are limited in size and a longer XML text is spread across several
            ' of them.
            If value.TypeCode = DxfCode.ExtendedDataBinaryChunk Then
                result = result & ByteArrayToStr(CType(value.Value, Byte()))
            End If
        Next

        ' Parse the XML string using XDocument
        Dim xmlElement As XDocument
        Try
            ' Text that is not well-formed XML, including an empty string, makes Parse throw
            ' and the function return an empty string. Valid XML is returned as
            ' XDocument.ToString writes it: indented and without the XML declaration.
            xmlElement = XDocument.Parse(result)
        Catch
            Return String.Empty
        End Try

        Return xmlElement.ToString()
    End Function

    Public Function GetExtPortFlowInfo(ByVal acTrans As Transaction, ByVal blkRef As BlockReference, ByVal Port As HyDrawSystem.Port) As String
        Dim PortFlow As String = String.Empty
        ' Returns the port's DesignFlow design value as text, or an empty string when the port
        ' has no such property.
        If Port.DesignData.PropertyExists("DesignFlow") Then
            PortFlow = Port.DesignData.Item("DesignFlow").Value
        End If
        Return PortFlow
    End Function
    'imno-881 13.06.2024 End
    'imno-969 end 20240612

End Class
