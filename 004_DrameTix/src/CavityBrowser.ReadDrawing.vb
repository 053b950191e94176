Option Explicit On

Imports System.Text
Imports VestLocalization
Imports VelviNex
Imports IxmeMex
Imports Autodesk.AutoCAD.DatabaseServices
Imports Acd = Autodesk.AutoCAD.DatabaseServices
Imports Ace = Autodesk.AutoCAD.EditorInput
Imports Acg = Autodesk.AutoCAD.Geometry
Imports Acm = Autodesk.AutoCAD
Imports HyDrawCAD2024_Utility

Imports HyDrawSystem
Imports TalvaBex
Imports Exception = System.Exception
Partial Public Class CavityBrowser
    Inherits System.Windows.Forms.UserControl

#Region " Variables Declaration "

    'constant variables

#End Region

#Region " Functions "

#Region "Validate Drawing Digger Functions:"

#Region "Create HyDraw Objects from drawing objects"
    ''' <summary>
    ''' ReadDrawing
    ''' </summary>
    ''' <remarks></remarks>
    ''' 
    Private Sub ReadDrawing()
        ' ReadDrawing visits each cavity once per footprint. It routes PORT and DH cavities to
        ' hydSysPort, CV cavities whose type group is ORIFICE to hydSysOrifice, and other CV
        ' cavities to hydSysComp. Each record gets face-constraint properties from its symbol
        ' block, QM data from xdata, and a fallback face constraint. Afterwards it shows message
        ' boxes about items left out.
        Dim Unconnected_Comps As New Collection
        ' Captured here because SetQMDataFromSymbol and the transaction below both rely on this
        ' document.
        acDoc = Acm.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim UnconnectedComp As Boolean = False
        Dim UnconnectedPort As Boolean = False
        Dim CompCount As Integer = 0
        Dim PortCount As Integer = 0
        Dim sCompUnit As String = String.Empty
        Dim sPortUnit As String = String.Empty
        Dim Unconnected_Ports As New Collection
        Dim Identical_Cav_FP As New Collection
        Dim TotalIdenticalCavities As Integer = 0
        hydSysComp = New HyDrawSystem.Components
        hydSysPort = New Ports
        hydSysOrifice = New HyDrawSystem.Components
        ' Upper bound NumberOfCavities gives one slot more than the cavity count. The arrays hold
        ' ItemIDs of skipped ports (sAr) and components (sArr), indexed by PortCount and
        ' CompCount.
        Dim sAr(objManifoldHI.NumberOfCavities) As String
        Dim sArr(objManifoldHI.NumberOfCavities) As String
        Dim oCavity As Cavity
        ' Keyed by FootPrintID, so only the first cavity carrying a given footprint produces a
        ' record.
        Dim hashCav As New Collection
        Dim OBlk As Acd.BlockReference
        'Added Transaction instead of PostCommand method to get the symbol name exactly "Substitute Symbols" as per block properties, so no duplicate name occurs.
        Dim trans As Acd.Transaction = acDoc.Database.TransactionManager.StartTransaction()

        ' Created lazily on the first CV/DH cavity that reaches the type lookup, then disposed
        ' once after the loop, so at most one instance exists per read.
        Dim obj_CompDataset As ComponentData
        Try
            For o As Integer = 1 To objManifoldHI.NumberOfCavities
                oCavity = objManifoldHI.GetCavity(CShort(o))
                ' A DH cavity survives only when IsFootPrint is true and its CavityID equals its
                ' FootPrintID ignoring case. For example, a DH with CavityID "dh2" and FootPrintID
                ' "DH2" passes, while one with FootPrintID "DH1" is skipped.
                If oCavity.CavityType.ToUpperInvariant = "DH" And oCavity.IsFootPrint = False Then
                    Continue For
                ElseIf oCavity.CavityType.ToUpperInvariant = "DH" And oCavity.CavityID.ToUpperInvariant <> oCavity.FootPrintID.ToUpperInvariant Then
                    Continue For
                End If
                ' Cavities repeating an already seen FootPrintID skip all processing; the key is
                ' added at the end of this block whichever branch ran.
                If Not hashCav.Contains(oCavity.FootPrintID) Then
                    Dim PortCnt As Integer = 0
                    ' Every DH reaching here gets PortCnt = 1, so the condition below sends it
                    ' into the port branch rather than the CV/DH branch.
                    If (oCavity.CavityType.ToUpperInvariant = "DH") Then
                        PortCnt = 1
                    End If

                    If oCavity.CavityType.ToUpperInvariant = "PORT" Or PortCnt = 1 Then
                        Dim oPort As HyDrawSystem.Port = New Port
                        If oCavity.CavityName IsNot Nothing AndAlso oCavity.CavityName <> "" Then
                            ' Order matters. The populate call fills the record whose
                            ' Symbol.ShapeID locates the block. AddFaceConstraints then creates
                            ' the property entries, including an empty FaceConstraints.
                            ' SetQMDataFromSymbol may overwrite them from xdata.
                            ' SetDefaultFaceConstraints fills FaceConstraints only if it is still
                            ' empty.
                            Call PopulatePortDataInHydPort(oCavity, oPort)
                            OBlk = GetEntityFromHandle(trans, oPort.Symbol.ShapeID)
                            Call AddFaceConstraints(OBlk, oPort.InternalProperties)
                            Call SetQMDataFromSymbol(oPort)
                            Call SetDefaultFaceConstraints(oPort.InternalProperties)
                            ' Overrides the NoOfPorts that SetQMDataFromSymbol derived from nested
                            ' PORT blocks, so every port record, DH included, reports exactly one
                            ' port.
                            oPort.InternalProperties.Item("NoOfPorts").Value = CStr(1)

                            hydSysPort.Add(oPort)
                        Else
                            ' Skipped port: its ItemID is appended to a comma list, e.g. "P1" then
                            ' "P1,P2", used by the warning after the loop.
                            Call PopulatePortDataInHydPort(oCavity, oPort)
                            sAr(PortCount) = oPort.Symbol.ItemID.Value
                            UnconnectedPort = True
                            If sPortUnit = String.Empty Then
                                sPortUnit = sAr(PortCount)
                            Else
                                sPortUnit = sPortUnit & "," & sAr(PortCount)
                            End If
                            PortCount = PortCount + 1
                        End If
                        oPort = Nothing
                    ElseIf oCavity.CavityType.ToUpperInvariant = "CV" Or oCavity.CavityType.ToUpperInvariant = "DH" Then
                        ' Free2 carries the component type name used for the group lookup; Nothing
                        ' becomes "" so the lookup and ToUpperInvariant below don't see a null.
                        Dim Str As String = String.Empty
                        Str = oCavity.ComponentProperties.Free2
                        If Str Is Nothing Then
                            Str = ""
                        End If
                        If obj_CompDataset Is Nothing Then
                            obj_CompDataset = New ComponentData
                        End If
                        ' If the name, ignoring case, is "Orifice" and the lookup returns a blank
                        ' group, the lookup is retried with "Orifice Plug". A match there still
                        ' lands in the orifice branch.
                        Dim typeGroup As String = obj_CompDataset.GetComponentTypeGroupInternalName(Str)
                        If typeGroup.Trim = "" And Str.ToUpperInvariant = "ORIFICE" Then
                            typeGroup = obj_CompDataset.GetComponentTypeGroupInternalName("Orifice Plug")
                        End If

                        ' Orifice records keep the NoOfPorts counted from PORT sub-blocks by
                        ' SetQMDataFromSymbol, since nothing here overrides it.
                        If typeGroup.ToUpperInvariant = "ORIFICE" Then
                            If oCavity.CavityName IsNot Nothing AndAlso oCavity.CavityName <> "" Then
                                Dim oOrifice As HyDrawSystem.Component = New HyDrawSystem.Component
                                Call PopulateComponentDataInHydComponent(oCavity, oOrifice)
                                OBlk = GetEntityFromHandle(trans, oOrifice.Symbol.ShapeID)
                                Call AddFaceConstraints(OBlk, oOrifice.InternalProperties)
                                Call SetQMDataFromSymbol(oOrifice)
                                Call SetDefaultFaceConstraints(oOrifice.InternalProperties)
                                hydSysOrifice.Add(oOrifice)
                                oOrifice = Nothing
                            End If
                        Else 'Conventional and Banjo Bolt areas goes here.
                            ' Conventional and banjo-bolt cavities follow the same populate,
                            ' constraints, QM data, default order as ports and orifices.
                            Dim oComp As HyDrawSystem.Component = New HyDrawSystem.Component
                            If oCavity.CavityName IsNot Nothing AndAlso oCavity.CavityName <> "" Then
                                Call PopulateComponentDataInHydComponent(oCavity, oComp)
                                OBlk = GetEntityFromHandle(trans, oComp.Symbol.ShapeID)

                                Call AddFaceConstraints(OBlk, oComp.InternalProperties)
                                Call SetQMDataFromSymbol(oComp)
                                Call SetDefaultFaceConstraints(oComp.InternalProperties)

                                If PortCnt > 1 Then
                                    oComp.InternalProperties.Item("NoOfPorts").Value = CStr(PortCnt)
                                End If
                                hydSysComp.Add(oComp)
                            Else

                                ' Skipped component: its ItemID is appended to sCompUnit the same
                                ' way skipped ports build sPortUnit.
                                Call PopulateComponentDataInHydComponent(oCavity, oComp)
                                sArr(CompCount) = oComp.Symbol.ItemID.Value
                                UnconnectedComp = True
                                If sCompUnit = String.Empty Then
                                    sCompUnit = sArr(CompCount)
                                Else
                                    sCompUnit = sCompUnit & "," & sArr(CompCount)
                                End If
                                CompCount = CompCount + 1
                            End If

                            oComp = Nothing
                        End If
                    End If


                    ' Key and item are both the FootPrintID. It is added even when no record was
                    ' built, so later cavities with this footprint are never retried.
                    hashCav.Add(oCavity.FootPrintID, oCavity.FootPrintID)
                End If
            Next
            ' The dataset is disposed only after the whole loop, so all lookups reuse one
            ' instance.
            If obj_CompDataset IsNot Nothing Then
                obj_CompDataset.Dispose()
            End If
            obj_CompDataset = Nothing
            ' Commit runs only when every cavity was processed. Any exception aborts the
            ' transaction and is swallowed. Records already added stay in the collections, and the
            ' warnings below still run.
            trans.Commit()
        Catch ex As Exception
            trans.Abort()
        Finally
            trans.Dispose()
        End Try
        ' With exactly one skipped component, the message names it, e.g. "Component V1 ...",
        ' unless its ItemID text is blank. With more than one, the generic localized message is
        ' shown without names.
        If UnconnectedComp = True Then
            If CompCount = 1 Then
                If sCompUnit.Trim = String.Empty Then
                    MsgBox(resManager.GetString("ComponentsWithoutCavityFootprintPropertyWillNotBeIncludedInTheManifold"),
                           MsgBoxStyle.OkOnly, PublicFunctions.msgboxCaption)
                Else
                    MsgBox(resManager.GetString("Component") & " " & sCompUnit & " " & resManager.GetString("DoNotHaveCavityFootprintPropertyAndNotIncludedInTheManifold"), MsgBoxStyle.OkOnly, PublicFunctions.msgboxCaption)
                End If

            ElseIf CompCount > 1 Then
                Dim cmpStr As String = ""
                If cmpStr.Trim = String.Empty Then
                    MsgBox(resManager.GetString("ComponentsWithoutCavityFootprintPropertyWillNotBeIncludedInTheManifold"),
                           MsgBoxStyle.OkOnly, PublicFunctions.msgboxCaption)
                Else
                    MsgBox(resManager.GetString("Component") & " " & cmpStr & " " & resManager.GetString("DoNotHaveCavityFootprintPropertySoTheyAreNotIncludedInTheManifold"), MsgBoxStyle.OkOnly, PublicFunctions.msgboxCaption)
                End If

            End If
        End If


        ' Same reporting rule as for components, driven by PortCount and the sPortUnit list.
        If UnconnectedPort = True Then
            If PortCount = 1 Then
                If sPortUnit = String.Empty Then
                    MsgBox(resManager.GetString("PortsWithoutCavityFootprintPropertyWillNotBeIncludedInTheManifold"),
                           MsgBoxStyle.OkOnly, PublicFunctions.msgboxCaption)
                Else
                    MsgBox(resManager.GetString("Port") & " " & sPortUnit & " " & resManager.GetString("DoNotHaveCavityFootprintPropertyAndNotIncludedInTheManifold"), MsgBoxStyle.OkOnly, PublicFunctions.msgboxCaption)
                End If

            ElseIf PortCount > 1 Then
                Dim prtStr As String = ""
                If prtStr.Trim = String.Empty Then
                    MsgBox(resManager.GetString("PortsWithoutCavityFootprintPropertyWillNotBeIncludedInTheManifold"),
                           MsgBoxStyle.OkOnly, PublicFunctions.msgboxCaption)
                Else
                    MsgBox(resManager.GetString("Port") & " " & sCompUnit & " " & resManager.GetString("DoNotHaveCavityFootprintPropertySoTheyAreNotIncludedInTheManifold"), MsgBoxStyle.OkOnly, PublicFunctions.msgboxCaption)
                End If

            End If
        End If

        ' Names are joined as "A, B And C" with a localized And. Tracing P1, P2, P3: i=1 gives
        ' "P1", i=2 gives "P1, P2", i=3 gives "P1, P2 And P3".
        If Unconnected_Ports.Count > 0 Then
            Dim str As String = String.Empty
            If Unconnected_Ports.Count = 1 Then
                MsgBox(resManager.GetString("Port") & " " & Unconnected_Ports(1) & " " & resManager.GetString("IsNotConnectedUnconnectedPortWillNotBeIncludedInTheManifold"))
            Else
                For i As Integer = 1 To Unconnected_Ports.Count
                    If i = Unconnected_Ports.Count Then
                        str = str & " " & resManager.GetString("And") & " " & Unconnected_Ports(i)
                    ElseIf i > 1 Then
                        str = str & ", " & Unconnected_Ports(i)
                    Else
                        str = CStr(Unconnected_Ports(i))
                    End If
                Next
                MsgBox(resManager.GetString("Ports") & " " & str & " " & resManager.GetString("AreNotConnectedUnconnectedPortsWillNotBeIncludedInTheManifold"))
            End If
        End If
        ' Same joining as for ports, using the component message keys.
        If Unconnected_Comps.Count > 0 Then
            Dim str As String = String.Empty

            If Unconnected_Comps.Count = 1 Then
                MsgBox(resManager.GetString("Component") & " " & Unconnected_Comps(1) & " " & resManager.GetString("IsNotConnectedUnconnectedPortWillNotBeIncludedInTheManifold"))
            Else
                For i As Integer = 1 To Unconnected_Comps.Count
                    If i = Unconnected_Comps.Count Then
                        str = str & " " & resManager.GetString("And") & " " & Unconnected_Comps(i)
                    ElseIf i > 1 Then
                        str = str & ", " & Unconnected_Comps(i)
                    Else
                        str = CStr(Unconnected_Comps(i))
                    End If
                Next
                MsgBox(resManager.GetString("Component") & " " & str & " " & resManager.GetString("AreNotConnectedUnconnectedComponentsWillNotBeIncludedInTheManifold"))
            End If


        End If
    End Sub

    ''' <summary>
    ''' Acts only when FaceConstraints is still empty after xdata was applied. The first grid row's
    ''' third cell goes to GetPreferredFacesIndex, and the stored value is 63 minus that index as
    ''' text, e.g. index 5 gives "58". An empty grid leaves the property empty.
    ''' </summary>
    Private Function SetDefaultFaceConstraints(ByRef intProperty As InternalProps) As Boolean
        If intProperty.Item("FaceConstraints").Value = String.Empty Then
            If DGVCavityInfo.RowCount > 0 Then
                Dim pfI As Integer = GetPreferredFacesIndex(DGVCavityInfo.Rows(0).Cells(2).Value)
                intProperty.Item("FaceConstraints").Value = CStr(63 - pfI)
            End If
        End If
    End Function

    ''' <summary>
    ''' Uses its own transaction, apart from ReadDrawing's. It finds the block by the record's
    ''' ShapeID, counts nested block references named PORT ignoring case to set NoOfPorts, then
    ''' copies fields from the block's QMProperties xdata, read as XML. The parameter is Object, so
    ''' members are resolved at run time and the caller must pass a port or component record.
    ''' </summary>
    Private Sub SetQMDataFromSymbol(ByVal HydrawCompOrPort As Object)
        Dim brTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Dim OBlk As Autodesk.AutoCAD.DatabaseServices.BlockReference
        Try
            OBlk = GetEntityFromHandle(brTrans, HydrawCompOrPort.Symbol.ShapeID)
            Dim btr As BlockTableRecord = brTrans.GetObject(OBlk.BlockTableRecord,
                                                        OpenMode.ForRead)
            Dim en As BlockTableRecordEnumerator = btr.GetEnumerator
            Dim e As DBObject
            ' Running count of nested PORT block references inside the symbol's definition.
            Dim r As Integer = 0
            Dim itemName As String
            While (en.MoveNext)
                e = brTrans.GetObject(en.Current, OpenMode.ForRead)
                If TypeOf e Is BlockReference Then
                    Dim bRef As BlockReference = DirectCast(e, BlockReference)
                    itemName = ""
                    ' A dynamic block reference can point at an anonymous definition, so the name
                    ' comes from DynamicBlockTableRecord to get the definition the user inserted.
                    If bRef.IsDynamicBlock Then
                        Dim dynamicBlockDef As BlockTableRecord = DirectCast(
                        brTrans.GetObject(bRef.DynamicBlockTableRecord,
                                          OpenMode.ForRead),
                        BlockTableRecord)
                        itemName = dynamicBlockDef.Name
                    Else
                        itemName = bRef.Name
                    End If

                    If itemName.ToUpperInvariant = "PORT" Then
                        r += 1
                    End If
                End If
            End While
            ' CavityType is compared exactly with "PORT" here, without the case folding
            ' ReadDrawing uses.
            If HydrawCompOrPort.InternalProperties.Item("CavityType").Value = "PORT" Then

                HydrawCompOrPort.InternalProperties.Item("NoOfPorts").Value = 1
            Else
                HydrawCompOrPort.InternalProperties.Item("NoOfPorts").Value = r
            End If
            ' The buffer is turned into a string by GetStrFromBuffer and must hold XML. Blank text
            ' skips the QM step, leaving NoOfPorts already set.
            Dim xData As ResultBuffer = OBlk.GetXDataForApplication(QMsymbolDataAppName)
            If xData IsNot Nothing Then
                Dim Str As String = GetStrFromBuffer(xData)
                If Str.Trim <> String.Empty Then
                    Dim qm_Xml As New System.Xml.XmlDocument
                    qm_Xml.LoadXml(Str)
                    ' Only the first node needs children to proceed; values are then fetched by
                    ' tag name from anywhere in the document.
                    If qm_Xml.ChildNodes.Count > 0 Then
                        Dim propSet As System.Xml.XmlNode = qm_Xml.ChildNodes.Item(0)
                        If propSet.ChildNodes.Count > 0 Then

                            ' A missing tag makes Item(0) Nothing, and reading InnerText throws
                            ' NullReferenceException, which is ignored. Fields assigned before the
                            ' missing tag keep the new values, and later fields keep their earlier
                            ' ones.
                            Try
                                'QM_Cavname and StampText are not same the Cavity Name hence we are not assigning xml QM_Cavname to Cavity Name
                                HydrawCompOrPort.InternalProperties.Item("QMCavityName").Value = qm_Xml.GetElementsByTagName("QMCavityName").Item(0).InnerText 'e.g. CV3
                                HydrawCompOrPort.InternalProperties.Item("FaceConstraints").Value = qm_Xml.GetElementsByTagName("FaceConstraints").Item(0).InnerText 'e.g. 1
                                HydrawCompOrPort.InternalProperties.Item("StampingText").Value = qm_Xml.GetElementsByTagName("StampingText").Item(0).InnerText 'e.g. 010
                                HydrawCompOrPort.InternalProperties.Item("TypeOfCompOutline").Value = qm_Xml.GetElementsByTagName("TypeOfCompOutline").Item(0).InnerText 'e.g. for MDLarge  Orifices would be changed to Orifices Large

                                HydrawCompOrPort.InternalProperties.Item("ComponentOutline").Value = qm_Xml.GetElementsByTagName("CompOutline").Item(0).InnerText 'e.g.013/U1
                                HydrawCompOrPort.InternalProperties.Item("FPEnvelopeAngle").Value = qm_Xml.GetElementsByTagName("FPEnvelopeAngle").Item(0).InnerText
                                HydrawCompOrPort.InternalProperties.Item("Constraint_W_Edge1").Value = qm_Xml.GetElementsByTagName("Constraint_W_Edge1").Item(0).InnerText
                                HydrawCompOrPort.InternalProperties.Item("Constraint_W_Edge2").Value = qm_Xml.GetElementsByTagName("Constraint_W_Edge2").Item(0).InnerText
                                HydrawCompOrPort.InternalProperties.Item("Constraint_W_Cavity_ID1").Value = qm_Xml.GetElementsByTagName("Constraint_W_Cavity_ID1").Item(0).InnerText
                                HydrawCompOrPort.InternalProperties.Item("UseMaxPortDia").Value = qm_Xml.GetElementsByTagName("UseMaxPortDia").Item(0).InnerText

                            Catch ex As NullReferenceException
                                'Ignore it
                            End Try
                        End If
                    End If
                End If
            End If
            ' Malformed XML or a missing block throws before this commit. The transaction is then
            ' aborted and the error swallowed, while NoOfPorts may already have been written.
            brTrans.Commit()
        Catch ex As Exception
            brTrans.Abort()
        Finally
            brTrans.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Appends constraint properties to the record: FaceConstraints starts empty for later filling,
    ''' the constraint fields and UseMaxPortDia come from the block's user properties via
    ''' ReadUserPropValue, and PortFlow is added with no value. Constraint_W_Edge1, UseMaxPortDia
    ''' and PortFlow leave Displayable at the PropertySpec default.
    ''' </summary>
    Private Sub AddFaceConstraints(ByVal OBlk As Autodesk.AutoCAD.DatabaseServices.BlockReference,
                                                ByRef intProperty As InternalProps)
        Dim CavID As String = ""
        Dim ps As New PropertySpec
        ps.InternalName = "FaceConstraints"
        ps.Name = "Face Constraints"
        ps.Displayable = True
        ps.Value = String.Empty
        intProperty.AddProperty(ps)

        ps = Nothing

        ps = New PropertySpec
        ps.InternalName = "Constraint_W_Edge1"
        ps.Name = "Constraint_W_Edge1"
        ps.Value = ReadUserPropValue(OBlk, "Constraint_W_Edge1")
        intProperty.AddProperty(ps)

        ps = New PropertySpec
        ps.InternalName = "Constraint_W_Edge2"
        ps.Name = "Constraint_W_Edge2"
        ps.Displayable = True
        ps.Value = ReadUserPropValue(OBlk, "Constraint_W_Edge2")
        intProperty.AddProperty(ps)

        ps = New PropertySpec
        ps.InternalName = "Constraint_W_Cavity_ID1"
        ps.Name = "Constraint_W_Cavity_ID1"
        ps.Displayable = True
        ps.Value = ReadUserPropValue(OBlk, "Constraint_W_Cavity_ID1")
        intProperty.AddProperty(ps)

        ps = New PropertySpec
        ps.InternalName = "Constraint_W_Cavity_ID2"
        ps.Name = "Constraint_W_Cavity_ID2"
        ps.Displayable = True
        ps.Value = ReadUserPropValue(OBlk, "Constraint_W_Cavity_ID2")
        intProperty.AddProperty(ps)

        ps = New PropertySpec
        ps.InternalName = "UseMaxPortDia"
        ps.Name = "UseMaxPortDia"
        ps.Value = ReadUserPropValue(OBlk, "UseMaxPortDia")
        ' Marked Boolean so consumers read the text from ReadUserPropValue as a flag.
        ps.Datatype = PropertySpec.EnumDataType.Boolean
        intProperty.AddProperty(ps)

        ps = New PropertySpec
        ps.InternalName = "PortFlow"
        ps.Name = "PortFlow"
        intProperty.AddProperty(ps)
    End Sub

#End Region

#End Region 'Validate Drawing Digger Functions:End

#End Region

End Class 'EndClassCavityBrowser
