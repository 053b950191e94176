Imports System.IO
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Windows.Data
Imports Autodesk.AutoCAD.Windows.ToolPalette
Imports TalvaBex
Imports TalvaBex.SpecFilesImportExport
Imports ObvaRia
Imports HyDrawCAD_NetList
Imports HyDrawSystem
Imports IxmeMex
Imports VelviNex
Imports VestLocalization

Partial Public Class ExportToMDTools
    Inherits System.Windows.Forms.UserControl

#Region "Variables"



#End Region

#Region "Declarations"

    'Configuration Declarations

    'Original Manifold Connector Declarations


#End Region
#Region "MDTool Database Declarations"

#End Region


#Region "Constants"
#End Region


    ''' <summary>
    ''' Walks every cavity of Manifold inside one drawing transaction. It sorts the first cavity
    ''' seen for each footprint ID into hydSysPort, hydSysComp or hydSysOrifice, and reads
    ''' face-constraint values from the symbol block each record points to. Cavities without a name
    ''' are only collected as item IDs, which are reported in one message per kind after the
    ''' transaction. Manifold and the three target collections must be set before calling.
    ''' </summary>
    Private Sub ReadDrawing()

        SlipInInserts = New Collection
        Dim UnConnectedInsertIds As New Collection

        acDoc = Application.DocumentManager.MdiActiveDocument
        hydInsertSymb = New SymbolProperty(acDoc)

        ' The flags and counters drive the messages after the transaction; the string lists hold
        ' item IDs joined with commas, such as "V1,V2".
        Dim chkCompCavity As Boolean = False
        Dim chkPortCavity As Boolean = False
        Dim iCCount As Integer = 0
        Dim iPCount As Integer = 0
        Dim strCompItemID As String = String.Empty
        Dim strPortIteemID As String = String.Empty
        Dim ParentIdNotInPortCollection As New Collection
        Dim ParentIdNotInCompCollection As New Collection
        Dim n As Integer = 0
        ' VB arrays are declared by upper bound, so each holds NumberOfCavities + 1 slots. At most
        ' one ID is stored per cavity, so iCCount and iPCount stay in range.
        Dim CompItemID(Manifold.NumberOfCavities) As String
        Dim PortItemID(Manifold.NumberOfCavities) As String
        Dim CurrentCavity As Cavity
        Dim FootPrintCol As New Collection
        UnconnectedsymolId = New ObjectIdCollection
        ' One transaction covers every symbol lookup, and it is committed only after the whole
        ' loop has finished.
        Using acTransactionForelement As Transaction = acDoc.Database.TransactionManager.StartTransaction
            Dim inSymbol As BlockReference
            Try
                ' n runs from 1 to NumberOfCavities and is narrowed to Int16 for GetCavity.
                For n = 1 To Manifold.NumberOfCavities

                    CurrentCavity = Manifold.GetCavity(CType(n, Int16))
                    ' A DH cavity is processed only when it is a footprint and its CavityID equals
                    ' its FootPrintID, compared without case, so each DH group is represented by
                    ' one cavity.
                    If (CurrentCavity.CavityType.ToUpper = "DH" And CurrentCavity.IsFootPrint = False) Then
                        Continue For
                    End If
                    If (CurrentCavity.CavityType.ToUpper = "DH" And CurrentCavity.CavityID.ToUpper <> CurrentCavity.FootPrintID.ToUpper) Then
                        Continue For
                    End If
                    ' FootPrintCol is keyed by footprint ID. The first cavity seen for a footprint
                    ' is handled, and later cavities sharing that ID are skipped.
                    If Not FootPrintCol.Contains(CurrentCavity.FootPrintID) Then
                        Dim NoOFDHInFootPrint As Integer = 0
                        If CurrentCavity.CavityType.ToUpper = "DH" Then
                            ' Only DH cavities get a count. For PORT and CV cavities it stays 0,
                            ' which keeps them out of the single-DH test below.
                            NoOFDHInFootPrint = GetNoOfDHinFootprint(CurrentCavity.FootPrintID)
                        End If
                        ' A PORT cavity, or a DH footprint with exactly one DH cavity, becomes a
                        ' port. Example: a footprint with one DH cavity becomes a port with
                        ' NoOfPorts 1, while one with three DH cavities goes to the component
                        ' branch and gets NoOfPorts "3".
                        If (CurrentCavity.CavityType.ToUpper = SymbolPortBlockName Or NoOFDHInFootPrint = 1) Then
                            Dim TmpPrt As New Port
                            If (CurrentCavity.CavityName IsNot Nothing AndAlso CurrentCavity.CavityName <> "") Then

                                ' Filling the port from the cavity supplies the ShapeID handle
                                ' used next to open its symbol block in this transaction.
                                PopulatePortDataInHydPort(CurrentCavity, TmpPrt)
                                inSymbol = GetEntityFromHandle(acTransactionForelement, TmpPrt.Symbol.ShapeID)


                                ' Face-constraint entries are added from the block before the QM
                                ' and default steps work on the same InternalProperties.
                                AddFaceConstraints(inSymbol, TmpPrt.InternalProperties)
                                SetQMDataFromSymbol(TmpPrt)
                                SetDefaultFaceConstraints(TmpPrt.InternalProperties)
                                ' Expects NoOfPorts to already exist in InternalProperties; each
                                ' port counts as one.
                                TmpPrt.InternalProperties.Item("NoOfPorts").Value = 1
                                hydSysPort.Add(TmpPrt)
                            Else
                                ' Unnamed ports are not exported. Their item ID is appended to a
                                ' comma list that is reported after the transaction.
                                PopulatePortDataInHydPort(CurrentCavity, TmpPrt)
                                PortItemID(iPCount) = TmpPrt.Symbol.ItemID.Value
                                chkPortCavity = True
                                If strPortIteemID = String.Empty Then
                                    strPortIteemID = PortItemID(iPCount)
                                Else
                                    strPortIteemID = strPortIteemID & "," & PortItemID(iPCount)
                                End If
                                iPCount += 1

                            End If

                            TmpPrt = Nothing
                        ElseIf (CurrentCavity.CavityType.ToUpper = "CV" Or CurrentCavity.CavityType.ToUpper = "DH") Then
                            Dim strFree2 As String = String.Empty
                            ' Free2 carries the component type name that is looked up below;
                            ' Nothing is replaced by an empty string before the lookup.
                            strFree2 = CurrentCavity.ComponentProperties.Free2
                            If (strFree2 Is Nothing) Then
                                strFree2 = ""
                            End If
                            Dim [GetType] As New ComponentData
                            Dim strTypeGroup As String = [GetType].GetComponentTypeGroupInternalName(strFree2)
                            ' ComponentData is disposed right after the single lookup it is needed
                            ' for.
                            [GetType].Dispose()
                            [GetType] = Nothing
                            ' Orifices go to hydSysOrifice. Unnamed orifices are dropped without
                            ' being added to the warning list.
                            If (strTypeGroup.ToUpper = "ORIFICE") Then
                                If (CurrentCavity.CavityName IsNot Nothing AndAlso CurrentCavity.CavityName <> "") Then
                                    Dim TmpComp As New Component
                                    PopulateComponentDataInHydComponent(CurrentCavity, TmpComp)
                                    inSymbol = GetEntityFromHandle(acTransactionForelement, TmpComp.Symbol.ShapeID)

                                    AddFaceConstraints(inSymbol, TmpComp.InternalProperties)
                                    SetQMDataFromSymbol(TmpComp)
                                    SetDefaultFaceConstraints(TmpComp.InternalProperties)
                                    hydSysOrifice.Add(TmpComp)
                                    TmpComp = Nothing
                                End If

                            Else
                                Dim TmpComp As New Component
                                If (CurrentCavity.CavityName IsNot Nothing AndAlso CurrentCavity.CavityName <> "") Then
                                    PopulateComponentDataInHydComponent(CurrentCavity, TmpComp)


                                    inSymbol = GetEntityFromHandle(acTransactionForelement, TmpComp.Symbol.ShapeID)
                                    AddFaceConstraints(inSymbol, TmpComp.InternalProperties)
                                    SetQMDataFromSymbol(TmpComp)
                                    SetDefaultFaceConstraints(TmpComp.InternalProperties)
                                    ' Multi-hole footprints store the DH count as text in
                                    ' NoOfPorts. For CV cavities the count is 0, so NoOfPorts
                                    ' keeps whatever the earlier steps gave it.
                                    If NoOFDHInFootPrint > 1 Then
                                        TmpComp.InternalProperties.Item("NoOfPorts").Value = CStr(NoOFDHInFootPrint)
                                    End If
                                    hydSysComp.Add(TmpComp)
                                Else

                                    ' Unnamed components are handled like unnamed ports: their
                                    ' item ID goes into the comma list for the warning.
                                    PopulateComponentDataInHydComponent(CurrentCavity, TmpComp)
                                    CompItemID(iCCount) = TmpComp.Symbol.ItemID.Value
                                    chkCompCavity = True
                                    If strCompItemID = String.Empty Then
                                        strCompItemID = CompItemID(iCCount)
                                    Else
                                        strCompItemID = strCompItemID & "," & CompItemID(iCCount)
                                    End If
                                    iCCount += 1


                                End If
                                TmpComp = Nothing
                            End If
                        End If
                        ' The footprint ID is recorded whichever branch ran, including unnamed
                        ' cavities, so no later cavity of the same footprint is tried again.
                        FootPrintCol.Add(CurrentCavity.FootPrintID, CurrentCavity.FootPrintID, Nothing, Nothing)
                    End If

                Next
                acTransactionForelement.Commit()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                ' Only AutoCAD runtime exceptions are caught here. Abort discards the drawing
                ' transaction, but records already added to the collections stay. Other exception
                ' types leave the method, and Using still disposes the transaction.
                acTransactionForelement.Abort()
            End Try

        End Using
        ' Singular and plural resource texts are chosen by count. An ID list that is blank after
        ' trimming falls back to the generic message without IDs.
        If chkCompCavity = True Then
            If iCCount = 1 Then
                If strCompItemID.Trim = String.Empty Then
                    MsgBox(resManager.GetString("ComponentsWithoutCavityFootprintPropertyWillNotBeIncludedInTheManifold"), vbOKOnly, msgboxCaption)
                Else
                    MsgBox(resManager.GetString("Component") & " " & strCompItemID & " " & resManager.GetString("DoNotHaveCavityFootprintPropertyAndNotIncludedInTheManifold"), vbOKOnly, msgboxCaption)
                End If

            ElseIf iCCount > 1 Then
                Dim strComps As String = ""
                ' With two or more IDs the list contains a comma, so its last comma becomes the
                ' localized And word: "V1,V2,V3" becomes "V1,V2 And V3".
                strComps = ReplaceLastCommaWithAnd(strCompItemID)
                If strComps.Trim = String.Empty Then
                    MsgBox(resManager.GetString("ComponentsWithoutCavityFootprintPropertyWillNotBeIncludedInTheManifold"), vbOKOnly, msgboxCaption)
                Else
                    MsgBox(resManager.GetString("Component") & " " & strComps & " " & resManager.GetString("DoNotHaveCavityFootprintPropertySoTheyAreNotIncludedInTheManifold"), vbOKOnly, msgboxCaption)
                End If


            End If
        End If
        If chkPortCavity = True Then
            If iPCount = 1 Then
                If strPortIteemID.Trim = String.Empty Then
                    MsgBox(resManager.GetString("PortsWithoutCavityFootprintPropertyWillNotBeIncludedInTheManifold"), vbOKOnly, msgboxCaption)
                Else
                    MsgBox(resManager.GetString("Port") & " " & strPortIteemID & " " & resManager.GetString("DoNotHaveCavityFootprintPropertyAndNotIncludedInTheManifold"), vbOKOnly, msgboxCaption)
                End If

            ElseIf iPCount > 1 Then
                Dim strPorts As String = ""
                strPorts = ReplaceLastCommaWithAnd(strPortIteemID)
                If strPorts.Trim = String.Empty Then
                    MsgBox(resManager.GetString("PortsWithoutCavityFootprintPropertyWillNotBeIncludedInTheManifold"), vbOKOnly, msgboxCaption)
                Else
                    MsgBox(resManager.GetString("Port") & " " & strPorts & " " & resManager.GetString("DoNotHaveCavityFootprintPropertySoTheyAreNotIncludedInTheManifold"), vbOKOnly, msgboxCaption)
                End If

            End If
        End If

        ' Multiple entries are joined as "first, second ... And last", so A, B, C yields "A, B And
        ' C" with the localized And text. A single entry uses the singular message instead.
        If (ParentIdNotInPortCollection.Count > 0) Then
            Dim msgstring As String = String.Empty
            If ParentIdNotInPortCollection.Count = 1 Then

                MsgBox(resManager.GetString("Port") & " " & ParentIdNotInPortCollection.Item(1) & " " & resManager.GetString("IsNotConnectedUnconnectedPortWillNotBeIncludedInTheManifold"))
            Else
                For index = 1 To ParentIdNotInPortCollection.Count
                    If (index = ParentIdNotInPortCollection.Count) Then
                        msgstring = msgstring & " " & resManager.GetString("And") & " " & ParentIdNotInPortCollection.Item(index)
                    ElseIf (index > 1) Then
                        msgstring = msgstring & ", " & ParentIdNotInPortCollection.Item(index)
                    Else

                        msgstring = ParentIdNotInPortCollection.Item(index)
                    End If
                Next
                MsgBox(resManager.GetString("Ports") & " " & msgstring & " " & resManager.GetString("AreNotConnectedUnconnectedPortsWillNotBeIncludedInTheManifold"))
            End If
        End If
        ' Components use the same join and the same singular/plural choice as the port list above.
        If (ParentIdNotInCompCollection.Count > 0) Then
            Dim msgstring As String = String.Empty
            If ParentIdNotInCompCollection.Count = 1 Then

                MsgBox(resManager.GetString("Component") & " " & ParentIdNotInCompCollection.Item(1) & " " & resManager.GetString("IsNotConnectedUnconnectedPortWillNotBeIncludedInTheManifold"))
            Else
                For index = 1 To ParentIdNotInCompCollection.Count
                    If (index = ParentIdNotInCompCollection.Count) Then
                        msgstring = msgstring & " " & resManager.GetString("And") & " " & ParentIdNotInCompCollection.Item(index)
                    ElseIf (index > 1) Then
                        msgstring = msgstring & ", " & ParentIdNotInCompCollection.Item(index)
                    Else

                        msgstring = ParentIdNotInCompCollection.Item(index)
                    End If
                Next

                MsgBox(resManager.GetString("Component") & " " & msgstring & " " & resManager.GetString("AreNotConnectedUnconnectedComponentsWillNotBeIncludedInTheManifold"))
            End If
        End If

    End Sub


    ''' <summary>
    ''' Appends the face-constraint property set to intProperty. It adds an empty, displayable
    ''' FaceConstraints header, then the two edge constraints, the two cavity-ID constraints and
    ''' UseMaxPortDia, all read from the block's user properties by name. Last comes a PortFlow
    ''' entry with no value.
    ''' </summary>
    Private Sub AddFaceConstraints(OBlk As BlockReference, ByRef intProperty As InternalProps)


        Dim ParentLabel As Autodesk.AutoCAD.DatabaseServices.DBText
        Dim strParenID As String = ""

        Dim prpt As PropertySpec
        prpt = New PropertySpec
        prpt.InternalName = "FaceConstraints"
        prpt.Name = "Face Constraints"
        prpt.Displayable = True
        prpt.Value = String.Empty
        intProperty.AddProperty(prpt)
        prpt = Nothing

        prpt = New PropertySpec
        prpt.InternalName = "Constraint_W_Edge1"
        prpt.Name = "Constraint_W_Edge1"

        ' Each value is read from the block's user property with the same name as the InternalName
        ' given here.
        prpt.Value = ReadUserPropValue(OBlk, "Constraint_W_Edge1")
        intProperty.AddProperty(prpt)

        prpt = New PropertySpec
        prpt.InternalName = "Constraint_W_Edge2"
        prpt.Name = "Constraint_W_Edge2"
        prpt.Displayable = True

        prpt.Value = ReadUserPropValue(OBlk, "Constraint_W_Edge2")
        intProperty.AddProperty(prpt)

        prpt = New PropertySpec
        prpt.InternalName = "Constraint_W_Cavity_ID1"
        prpt.Name = "Constraint_W_Cavity_ID1"
        prpt.Displayable = True

        prpt.Value = ReadUserPropValue(OBlk, "Constraint_W_Cavity_ID1")
        intProperty.AddProperty(prpt)

        prpt = New PropertySpec
        prpt.InternalName = "Constraint_W_Cavity_ID2"
        prpt.Name = "Constraint_W_Cavity_ID2"
        prpt.Displayable = True

        prpt.Value = ReadUserPropValue(OBlk, "Constraint_W_Cavity_ID2")
        intProperty.AddProperty(prpt)

        'Use Max Port Diameter
        prpt = New PropertySpec
        prpt.InternalName = "UseMaxPortDia"
        prpt.Name = "UseMaxPortDia"
        prpt.Value = ReadUserPropValue(OBlk, "UseMaxPortDia")
        ' Typed as Bool so the value is handled as a flag rather than as text.
        prpt.Datatype = PropertySpec.EnumDataType.Boolean
        intProperty.AddProperty(prpt)

        prpt = New PropertySpec
        prpt.InternalName = "PortFlow"
        prpt.Name = "PortFlow"
        intProperty.AddProperty(prpt)

    End Sub

    ''' <summary>
    ''' Adds an IsFootPrint property to each component and port that lacks one, asking the MDTools
    ''' cavity library by cavity name. After showing a message, it returns False when the library
    ''' cannot be opened or a lookup throws. It returns True after both collections have been
    ''' walked.
    ''' </summary>
    Private Function SetIsFootprintByCavityForComponentsAndPorts() As Boolean
        Dim Cavity As CavityLibrary = Nothing
        Try
            If MDToolsMode Then
                Try
                    ' The library is opened once per call, with the manifold's length unit, and
                    ' closed on the success path and in the outer Catch.
                    Cavity = New CavityLibrary(MDToolsLibraryPath, Manifold.LengthUnit)
                Catch ex As FileNotFoundException
                    MsgBox(resManager.GetString("MdtoolsCavityLibraryCouldNotBeOpenedPleaseCheckTheLibraryExistsAtSpecifiedLibraryPath"), vbOKOnly, msgboxCaption)
                    Cavity = Nothing
                    Return False
                Catch ex As Exception
                    MsgBox(resManager.GetString("MdtoolsCavityLibraryCouldNotBeOpenedPleaseCheckTheLibraryExistsAtSpecifiedLibraryPath"), vbOKOnly, msgboxCaption)
                    Cavity = Nothing
                    Return False
                End Try

            End If
            'Set FootPrintStatus For All The Components
            For idx As Integer = 0 To hydSysComp.Count - 1
                If Not hydSysComp.Item(idx).InternalProperties.PropertyExists("IsFootPrint") Then
                    ' The cavity name from the model data drives both the library lookup and the
                    ' grouping below.
                    Dim strCavity As String = hydSysComp.Item(idx).ModelData.Item("CavityName").Value
                    Dim IsFootPrint As New PropertySpec
                    IsFootPrint.InternalName = "IsFootPrint"
                    IsFootPrint.Name = resManager.GetString("is_footprint")
                    IsFootPrint.Displayable = True
                    Try
                        If strCavity <> String.Empty Then
                            ' Outside MDTools mode the property is added with no value set. An
                            ' empty cavity name gives False without asking the library.
                            If MDToolsMode = False Then
                            Else
                                IsFootPrint.Value = Cavity.IsFootPrint(strCavity)
                            End If
                        Else
                            IsFootPrint.Value = False
                        End If
                    Catch ex As Exception
                        MsgBox(ex.GetType.ToString, vbOKOnly, msgboxCaption)
                        Throw
                    End Try
                    hydSysComp.Item(idx).InternalProperties.AddProperty(IsFootPrint)

                    ' Copies the result to matching later entries, so the PropertyExists test
                    ' skips them and the library is asked once per distinct cavity name. Example:
                    ' cavity names A, B, A lead to two lookups, one for A and one for B.
                    For jdx As Integer = idx + 1 To (hydSysComp.Count - 1)
                        If hydSysComp.Item(jdx).ModelData.Item("CavityName").Value = strCavity Then
                            Dim isfootPrintDuplicate As New PropertySpec
                            isfootPrintDuplicate.InternalName = "IsFootPrint"
                            isfootPrintDuplicate.Name = resManager.GetString("is_footprint")
                            isfootPrintDuplicate.Displayable = True
                            isfootPrintDuplicate.Value = IsFootPrint.Value
                            hydSysComp.Item(jdx).InternalProperties.AddProperty(isfootPrintDuplicate)
                            isfootPrintDuplicate = Nothing
                        End If
                    Next
                    IsFootPrint = Nothing
                End If
            Next
            For idx As Integer = 0 To hydSysPort.Count - 1
                If Not hydSysPort.Item(idx).InternalProperties.PropertyExists("IsFootPrint") Then
                    Dim strCavity As String = hydSysPort.Item(idx).ModelData.Item("CavityName").Value
                    Dim IsFootPrint As New PropertySpec
                    IsFootPrint.InternalName = "IsFootPrint"
                    IsFootPrint.Name = resManager.GetString("is_footprint")
                    IsFootPrint.Displayable = True
                    Try
                        ' Unlike components, ports are looked up in the library even when their
                        ' cavity name is empty.
                        If MDToolsMode = False Then
                        Else
                            IsFootPrint.Value = Cavity.IsFootPrint(strCavity)
                        End If
                    Catch ex As Exception
                        MsgBox(ex.GetType.ToString, vbOKOnly, msgboxCaption)
                        Throw
                    End Try
                    hydSysPort.Item(idx).InternalProperties.AddProperty(IsFootPrint)

                    For jdx As Integer = idx + 1 To (hydSysPort.Count - 1)
                        If hydSysPort.Item(jdx).ModelData.Item("CavityName").Value = strCavity Then
                            Dim isfootPrintDuplicate As New PropertySpec
                            isfootPrintDuplicate.InternalName = "IsFootPrint"
                            isfootPrintDuplicate.Name = resManager.GetString("is_footprint")
                            isfootPrintDuplicate.Displayable = True
                            isfootPrintDuplicate.Value = IsFootPrint.Value
                            hydSysPort.Item(jdx).InternalProperties.AddProperty(isfootPrintDuplicate)
                            isfootPrintDuplicate = Nothing
                        End If
                    Next
                    IsFootPrint = Nothing
                End If
            Next
            If Cavity IsNot Nothing Then
                Cavity.CloseConn()
                Cavity = Nothing
            End If
            Return True

        Catch ex As Exception
            If Cavity IsNot Nothing Then
                Cavity.CloseConn()
                Cavity = Nothing
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Turns the last comma of a comma-separated ID list into the localized And word, so "P1,P2,P3"
    ''' gives "P1,P2 And P3". Blank input is returned unchanged.
    ''' </summary>
    Private Function ReplaceLastCommaWithAnd(IdComp As String) As String
        Dim ReturnValue As String
        If IdComp.Trim = String.Empty Then
            Return IdComp
        End If
        Try
            ' intC is the position of the last comma. The text before it is kept as it is, and the
            ' text after it becomes the final item.
            Dim intC As Integer = IdComp.LastIndexOf(",")
            If intC < 0 Then Return IdComp
            Dim StrIdComp = IdComp.Substring(0, intC)
            Dim Idcmp_1 = IdComp.Substring(intC + 1, IdComp.Length - (intC + 1))
            ReturnValue = StrIdComp & " " & resManager.GetString("And") & " " & Idcmp_1
            Return ReturnValue
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Return IdComp
        End Try

    End Function

    ''' <summary>
    ''' Builds the duplicate item ID warning, with components first and ports on a new line. It
    ''' returns an empty string when every item ID is unique. Orifices are not checked.
    ''' </summary>
    Private Function ChkForSameItemID() As String
        Dim ReturnValue As String = String.Empty
        Dim ColItemId As New Collection

        ' Every pair is compared, so the work grows with the square of the count. The key "ItemID"
        ' plus the ID keeps each repeated ID only once; for example, IDs V1, V1, V1, V2, V2 give
        ' the list V1 and V2.
        For index = 0 To hydSysComp.Count - 1
            Dim ItemId_1 As String = hydSysComp.Item(index).Symbol.ItemID.Value
            For jdx = index + 1 To hydSysComp.Count - 1
                If (hydSysComp.Item(index).Symbol.ItemID.Value = hydSysComp.Item(jdx).Symbol.ItemID.Value) Then
                    Try
                        If Not ColItemId.Contains("ItemID" & ItemId_1) Then
                            ColItemId.Add(ItemId_1, "ItemID" & ItemId_1)
                        End If
                    Catch ex As Exception
                    End Try
                End If

            Next
        Next
        If ColItemId.Count > 0 Then
            If ColItemId.Count > 1 Then
                Dim strItem As String = String.Empty
                ' Items are joined as "first,middle And last" with no space after the commas, so
                ' V1, V2, V3 gives "V1,V2 And V3".
                For idx = 1 To ColItemId.Count
                    If (idx = 1) Then
                        strItem = ColItemId.Item(idx)
                    ElseIf (idx = ColItemId.Count) Then
                        strItem = strItem & " " & resManager.GetString("And") & " " & ColItemId.Item(idx)
                    Else
                        strItem = strItem & "," & ColItemId.Item(idx)
                    End If
                Next
                ReturnValue = resManager.GetString("ThereAreMultipleComponentsWithItemid") & strItem & "."
            Else
                ReturnValue = resManager.GetString("ThereAreMultipleComponentsWithItemid") & ColItemId.Item(1) & "."
            End If
        End If
        ' Ports are checked the same way but in a separate collection, so the component and port
        ' warnings stay apart.
        Dim ColPortItemId As New Collection
        For index = 0 To hydSysPort.Count - 1
            Dim ItemId_1 As String = hydSysPort.Item(index).Symbol.ItemID.Value
            For jdx = index + 1 To hydSysPort.Count - 1
                If (hydSysPort.Item(index).Symbol.ItemID.Value = hydSysPort.Item(jdx).Symbol.ItemID.Value) Then
                    Try
                        If Not ColPortItemId.Contains("ItemID" & ItemId_1) Then
                            ColPortItemId.Add(ItemId_1, "ItemID" & ItemId_1)
                        End If
                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    End Try
                End If

            Next
        Next
        If ColPortItemId.Count > 0 Then
            If ColPortItemId.Count > 1 Then
                Dim strItem As String = String.Empty
                For idx = 1 To ColPortItemId.Count
                    If (idx = 1) Then
                        strItem = ColPortItemId.Item(idx)
                    ElseIf (idx = ColPortItemId.Count) Then
                        strItem = strItem & " " & resManager.GetString("And") & " " & ColPortItemId.Item(idx)
                    Else
                        strItem = strItem & "," & ColPortItemId.Item(idx)
                    End If
                Next
                ' When a component warning already exists, the port line is appended after a
                ' newline.
                If ReturnValue = String.Empty Then
                    ReturnValue = resManager.GetString("ThereAreMultiplePortsWithPortName") & " " & strItem & "."
                Else
                    ReturnValue = ReturnValue & System.Environment.NewLine & resManager.GetString("ThereAreMultiplePortsWithPortName") & " " & strItem & "."
                End If
            Else
                If ReturnValue = String.Empty Then
                    ReturnValue = resManager.GetString("ThereAreMultiplePortsWithPortName") & ColPortItemId.Item(1) & "."
                Else
                    ReturnValue = ReturnValue & System.Environment.NewLine & resManager.GetString("ThereAreMultiplePortsWithPortName") & " " & ColPortItemId.Item(1) & "."
                End If
            End If
        End If
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Returns the localized net list error text when IsNLError is set, and an empty string
    ''' otherwise, so callers can treat any non-empty result as a message to show.
    ''' </summary>
    Private Function ChkNetList() As String
        Dim IsNLError As Boolean = False

        If Manifold.NumberOfNets = 0 Then
            IsNLError = True
        End If

        If IsNLError = True Then
            Return resManager.GetString("ErrorInNetListRecreateTheNetListToFixTheError")
        End If
        Return String.Empty
    End Function

#Region " Resource Manager "
#End Region
End Class
