Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD2024_Utility
Imports ObvaRia
Imports HyDrawSystem

Partial Public Class FGenerateItem
    Inherits System.Windows.Forms.Form

#Region "Declaration"

#Region "Veriables"

#End Region

#End Region

#Region "Private Sub"
    ''' <summary>
    ''' Reads the selection into ArrComponents and ArrComponentAccessories, then reorders both lists
    ''' in place through several passes run in sequence. Each later pass depends on the order the
    ''' earlier passes leave behind. Components are ordered by position first, then by parent, then
    ''' by component code, then by model code. Accessories are ordered by position, then by parent,
    ''' then by component type, then by model code.
    ''' </summary>
    Private Sub ReadComponentAndAccessoryData()

        Dim i, j As Int16
        Dim ComponentType As String

        SubSystemObjIDs = New ObjectIdCollection
        If ChkHoses.Checked = False Then
            Dim index As Integer
            ' The loop walks backwards so that RemoveAt does not shift the indexes still to be
            ' visited. With 3 ids where only index 1 is a hose, indexes 2, 1 and 0 are checked,
            ' and index 0 is not skipped.
            For index = SymbolObjIds.Count - 1 To 0 Step -1
                If oSymbolProperty.IsHose(SymbolObjIds(index)) Then SymbolObjIds.RemoveAt(index)
            Next
        End If

        Dim SSEntityID As String = String.Empty  ' Test SSEnitiy

        ' If nothing is left after hose removal, the method returns before the counters are reset
        ' and before any sorting runs.
        If SymbolObjIds.Count = 0 Then Exit Sub

        totalSymbol = 0

        CompAccryCount = 0

        ' This transaction only reads. If any exception is thrown while reading, the transaction
        ' is aborted and the exception is passed on to the caller.
        Using acTrans = acDoc.Database.TransactionManager.StartTransaction()
            Dim isEnvelope As Boolean = False

            Try
                If chkComponents.Checked Then
                    For Each objID As ObjectId In SymbolObjIds
                        ' The entity is checked with IsValidSymbol before use. It is then cast to
                        ' Polyline when IsEnvelope is true, and to BlockReference otherwise, so
                        ' those checks decide which cast runs.
                        Dim acEntity = CType(acTrans.GetObject(objID, OpenMode.ForRead), Entity)
                        If oSymbolProperty.IsValidSymbol(acEntity) Then
                            If oSymbolProperty.IsEnvelope(acEntity) Then
                                isEnvelope = True
                                ' Read Envelope Information here
                                Dim acEnvelope As Polyline
                                acEnvelope = CType(acEntity, Autodesk.AutoCAD.DatabaseServices.Polyline)
                                totalSymbol = totalSymbol + 1
                                ' The counter is increased before ReDim Preserve, so the first
                                ' envelope lands at index 1. The array then has length 2, with
                                ' index 0 left empty.
                                ReDim Preserve ArrComponents(totalSymbol)

                                ArrComponents(totalSymbol).ModelCode = oSymbolProperty.GetPropertyStoredInXRecord(acEnvelope, "ModelCode")
                                ' A missing XRecord value is stored as an empty string. The later
                                ' ModelCode comparisons and the Trim call then never see Nothing
                                ' for this entry.
                                If ArrComponents(totalSymbol).ModelCode Is Nothing Then
                                    ArrComponents(totalSymbol).ModelCode = String.Empty
                                End If

                                Dim acPointMax As Point3d = acEnvelope.GeometricExtents.MaxPoint
                                Dim acPointMin As Point3d = acEnvelope.GeometricExtents.MinPoint
                                ' An envelope has no insertion point, so the centre of its extents
                                ' is used as its pin. For example, min (0,0) and max (10,4) give
                                ' pin (5,2). Z is forced to 0.
                                Dim acPointMid As New Point3d(acPointMin.X + (acPointMax.X - acPointMin.X) / 2, acPointMin.Y + (acPointMax.Y - acPointMin.Y) / 2, 0)

                                ArrComponents(totalSymbol).SymbolObjID = acEnvelope.ObjectId
                                ArrComponents(totalSymbol).PinX = acPointMid.X
                                ArrComponents(totalSymbol).PinY = acPointMid.Y
                                ArrComponents(totalSymbol).ComponentType = oSymbolProperty.GetComponentType(acEntity)
                                ArrComponents(totalSymbol).ComponentTypeGroup = "Envelope"
                                ArrComponents(totalSymbol).IsEnvelope = True
                                ArrComponents(totalSymbol).IsSubSystem = False

                                Dim Accessory As New Accessories
                                Accessory = oSymbolProperty.ReadAccessory(acEnvelope)
                                If Accessory.Count > 0 Then
                                    ' Count is 1 or more here, because of the check above, so the
                                    ' Int16 upper bound is never negative.
                                    For j = 0 To CType(Accessory.Count - 1, Int16)
                                        CompAccryCount = CompAccryCount + 1
                                        ReDim Preserve ArrComponentAccessories(CompAccryCount)
                                        ' The accessory's model code comes from its ModelData,
                                        ' cast to HyDrawSystem.Properties and indexed by
                                        ' "ModelCode". It does not come from the envelope's
                                        ' XRecord.
                                        ArrComponentAccessories(CompAccryCount).ModelCode = CType(Accessory.Item(j).ModelData, HyDrawSystem.Properties)("ModelCode").Value
                                        ArrComponentAccessories(CompAccryCount).SymbolObjID = acEnvelope.ObjectId
                                        ' Accessories of an envelope share the envelope's centre
                                        ' as their position. Several accessories of one envelope
                                        ' therefore tie in the X sort later.
                                        ArrComponentAccessories(CompAccryCount).PinX = acPointMid.X
                                        ArrComponentAccessories(CompAccryCount).PinY = acPointMid.Y
                                        ArrComponentAccessories(CompAccryCount).AccessoryID = Accessory.Item(j).NameID
                                        ArrComponentAccessories(CompAccryCount).ComponentType = Accessory.Item(j).ComponentType
                                        ArrComponentAccessories(CompAccryCount).ComponentTypeGroup = "Envelope"
                                        ArrComponentAccessories(CompAccryCount).IsEnvelope = True
                                        ArrComponentAccessories(CompAccryCount).ComponentCode = Accessory.Item(j).ComponentCode
                                        ArrComponents(totalSymbol).IsSubSystem = False
                                    Next
                                End If

                                Accessory = Nothing
                            Else
                                ' Read Symbol Information here
                                totalSymbol = totalSymbol + 1
                                Dim acBlkRef As BlockReference
                                acBlkRef = CType(acEntity, Autodesk.AutoCAD.DatabaseServices.BlockReference)

                                ComponentType = oSymbolProperty.GetComponentType(acBlkRef)

                                isEnvelope = False

                                ' A subsystem block adds its own entry only when its component
                                ' type is not NONE. Child handling below runs either way.
                                If oSymbolProperty.IsValidSubSystem(acEntity) Then
                                    If ComponentType.ToUpperInvariant.Trim() <> "NONE" Then
                                        ' The block is recorded in SubSystemObjIDs only in this
                                        ' branch, where its type is not NONE.
                                        SubSystemObjIDs.Add(acBlkRef.ObjectId)

                                        ReDim Preserve ArrComponents(totalSymbol)
                                        ArrComponents(totalSymbol).ModelCode = oSymbolProperty.GetPropertyStoredInXRecord(acBlkRef, "ModelCode")
                                        If ArrComponents(totalSymbol).ModelCode Is Nothing Then
                                            ArrComponents(totalSymbol).ModelCode = String.Empty
                                        End If
                                        ArrComponents(totalSymbol).SymbolObjID = acBlkRef.ObjectId
                                        ArrComponents(totalSymbol).PinX = acBlkRef.Position.X
                                        ArrComponents(totalSymbol).PinY = acBlkRef.Position.Y
                                        ArrComponents(totalSymbol).ComponentType = ComponentType
                                        ArrComponents(totalSymbol).ComponentTypeGroup = oSymbolProperty.GetComponentTypeGroup(acBlkRef)
                                        ArrComponents(totalSymbol).IsEnvelope = False
                                        ArrComponents(totalSymbol).IsSubSystem = False
                                    Else
                                        ' A skipped entry undoes the increase above. ArrComponents
                                        ' is not resized in this case, so its length may already
                                        ' exceed totalSymbol from an earlier ReDim.
                                        totalSymbol = totalSymbol - 1
                                    End If


                                    If IsSubsystem Then
                                        ' AddChildComponent receives the open transaction, so any
                                        ' child reads it does share this transaction's commit or
                                        ' abort.
                                        AddChildComponent(acTrans, acEntity)
                                    Else
                                        SubsystemWithNoChildSelected = True
                                    End If

                                Else
                                    If ComponentType.ToUpperInvariant.Trim() <> "NONE" Then
                                        ' Port symbols and connectors are never given a component
                                        ' entry, even when their component type is not NONE.
                                        If Not (oSymbolProperty.IsPortSymbol(acEntity) Or (oSymbolProperty.IsHyDrawConnector(acEntity))) Then
                                            ReDim Preserve ArrComponents(totalSymbol)
                                            ArrComponents(totalSymbol).ModelCode = oSymbolProperty.GetPropertyStoredInXRecord(acBlkRef, "ModelCode")
                                            If ArrComponents(totalSymbol).ModelCode Is Nothing Then
                                                ArrComponents(totalSymbol).ModelCode = String.Empty
                                            End If
                                            ArrComponents(totalSymbol).SymbolObjID = acBlkRef.ObjectId
                                            ArrComponents(totalSymbol).PinX = acBlkRef.Position.X
                                            ArrComponents(totalSymbol).PinY = acBlkRef.Position.Y
                                            ArrComponents(totalSymbol).ComponentType = ComponentType
                                            ArrComponents(totalSymbol).ComponentTypeGroup = oSymbolProperty.GetComponentTypeGroup(acBlkRef)
                                            ArrComponents(totalSymbol).IsEnvelope = False
                                            ArrComponents(totalSymbol).IsSubSystem = False
                                        Else
                                            ' Strictly Handle port symbol/ physical connector/hydraw connector here
                                            totalSymbol = totalSymbol - 1
                                        End If
                                    Else
                                        ' Strictly Handle General Symbol Type = 0 
                                        totalSymbol = totalSymbol - 1
                                    End If
                                End If
                            End If
                            ' *************************** Read Accessories Component here
                            If isEnvelope = False Then
                                ' This block runs for every non-envelope symbol, including ones
                                ' skipped above because their type is NONE or because they are
                                ' ports or connectors. Their accessories are still listed. The
                                ' position used is the block's insertion point rather than a
                                ' centre.
                                Dim Accessory As New Accessories
                                Dim acBlock As BlockReference
                                acBlock = CType(acEntity, Autodesk.AutoCAD.DatabaseServices.BlockReference)
                                Accessory = oSymbolProperty.ReadAccessory(acBlock)
                                If Accessory.Count > 0 Then
                                    For j = 0 To CType(Accessory.Count - 1, Int16)
                                        CompAccryCount = CompAccryCount + 1
                                        ReDim Preserve ArrComponentAccessories(CompAccryCount)
                                        ArrComponentAccessories(CompAccryCount).ModelCode = CType(Accessory.Item(j).ModelData, HyDrawSystem.Properties)("ModelCode").Value
                                        ArrComponentAccessories(CompAccryCount).SymbolObjID = acBlock.ObjectId
                                        ArrComponentAccessories(CompAccryCount).PinX = acBlock.Position.X
                                        ArrComponentAccessories(CompAccryCount).PinY = acBlock.Position.Y
                                        ArrComponentAccessories(CompAccryCount).AccessoryID = Accessory.Item(j).NameID
                                        ArrComponentAccessories(CompAccryCount).ComponentType = Accessory.Item(j).ComponentType
                                        ' Accessories of a block symbol inherit the block's
                                        ' component type group. For envelope accessories, the
                                        ' group is the literal "Envelope".
                                        ArrComponentAccessories(CompAccryCount).ComponentTypeGroup = oSymbolProperty.GetComponentTypeGroup(acBlock)
                                        ArrComponentAccessories(CompAccryCount).IsEnvelope = False
                                        ArrComponentAccessories(CompAccryCount).IsSubSystem = False
                                        ArrComponentAccessories(CompAccryCount).ComponentCode = Accessory.Item(j).ComponentCode
                                    Next
                                End If
                                Accessory = Nothing
                            End If
                        End If
                    Next
                End If



                ' Commit is only reached when every entity was read without an exception.
                acTrans.Commit()

            Catch ex As System.Exception
                acTrans.Abort()
                Throw
            End Try

        End Using

        ' Perform Sorting here
        j = totalSymbol
        ' j is bounded by totalSymbol, so the passes below only touch indexes 1 to j and never
        ' index 0.
        Dim i1, j1 As Int16
        j1 = 0
        i1 = 0

        ' Only index 1 of this two-slot array is used, as the swap slot for the exchange passes.
        Dim tempArrayInt(1) As ModelInfo

        ' ***************************  Sort based on pin X   ****************
        For i1 = 1 To j
            ' This first exchange pass moves envelopes ahead of non-envelopes, and orders
            ' non-envelopes by ascending X using a tolerance of 0.000001. For example,
            ' non-envelope X values 5 and 3 differ by 2, so they swap to give 3 then 5. An
            ' envelope at i1 is never swapped here, so envelopes keep their read order among
            ' themselves.
            For j1 = i1 + 1 To j
                Dim dblIndex As Double = 0.000001
                Dim dXI As Double = ArrComponents(i1).PinX
                Dim dXJ As Double = ArrComponents(j1).PinX
                If (ArrComponents(i1).IsEnvelope = False And ArrComponents(j1).IsEnvelope = True) Or _
                   (ArrComponents(i1).IsEnvelope = False And dXI - dXJ > dblIndex) Then
                    tempArrayInt(1) = ArrComponents(i1)
                    ArrComponents(i1) = ArrComponents(j1)
                    ArrComponents(j1) = tempArrayInt(1)
                End If
            Next
        Next

        ' ************  Sort from same line and top down the pinX ****************
        For i1 = 1 To j
            ' This pass works within one column, where X values differ by less than the tolerance,
            ' or where an envelope follows a non-envelope. It swaps when item i1 has the larger Y,
            ' so smaller Y ends up first. For example, Y values 10 and 4 at the same X become 4
            ' then 10.
            For j1 = i1 + 1 To j
                Dim dblIndex As Double = 0.000001
                Dim dXI As Double = ArrComponents(i1).PinX
                Dim dXJ As Double = ArrComponents(j1).PinX
                Dim dYI As Double = ArrComponents(i1).PinY
                Dim dYJ As Double = ArrComponents(j1).PinY
                If (ArrComponents(i1).IsEnvelope = False And ArrComponents(j1).IsEnvelope = True) Or _
                   (ArrComponents(i1).IsEnvelope = False And Math.Abs(dXI - dXJ) < dblIndex) Then
                    If dYI - dYJ > dblIndex Then ' Higher point
                        tempArrayInt(1) = ArrComponents(i1)
                        ArrComponents(i1) = ArrComponents(j1)
                        ArrComponents(j1) = tempArrayInt(1)
                    End If
                End If
            Next
        Next

        ' *********** Move selected Envelope to be place before all other components  ************
        For i1 = 1 To j
            ' Only pairs of envelopes are considered. A subsystem envelope is swapped behind a
            ' non-subsystem one, while non-envelope entries are left where they are.
            For j1 = i1 + 1 To j
                If ArrComponents(i1).IsEnvelope = True And ArrComponents(j1).IsEnvelope = True Then
                    If (ArrComponents(i1).IsSubSystem = True) And (ArrComponents(j1).IsSubSystem = False) Then
                        tempArrayInt(1) = ArrComponents(i1)
                        ArrComponents(i1) = ArrComponents(j1)
                        ArrComponents(j1) = tempArrayInt(1)
                    End If
                End If
            Next
        Next


        ' ************************* Rearrange the order so that parent module sort first and child module follow ***********
        Using acTrans = acDoc.Database.TransactionManager.StartTransaction()
            Try
                ' For each entry i, the first later entry p that has the same GetParentName result
                ' and a smaller X is pulled up to i+1. Entries with the same parent therefore end
                ' up next to each other. Only one entry moves per i, because of Exit For.
                For i = 1 To j
                    ' check if any other component with the same Module Code is then moved before it
                    Dim sParentId1 As String = GetParentName(acTrans, ArrComponents(i).SymbolObjID, ArrComponents(i).IsSubSystem)
                    For p As Int16 = CType(i + 1, Int16) To j
                        Dim sParentId2 As String = GetParentName(acTrans, ArrComponents(p).SymbolObjID, ArrComponents(p).IsSubSystem)
                        If sParentId1 = sParentId2 And _
                           ArrComponents(i).PinX > ArrComponents(p).PinX Then
                            ' The entries from i+1 to p-1 shift one place right, filling p. When p
                            ' = i+1, the loop runs zero times and the entry simply stays at i+1.
                            tempArrayshape = ArrComponents(p)
                            For q As Int16 = CType(p - 1, Int16) To CType(i + 1, Int16) Step -1
                                ArrComponents(q + 1) = ArrComponents(q)
                            Next
                            ArrComponents(i + 1) = tempArrayshape
                            Exit For
                        End If
                    Next
                Next

                ' The result is the same ArrComponents array, rewritten in place, so this
                ' assignment keeps the field pointing at it.
                ArrComponents = SortFirstParentThenChild(acTrans, j)

                acTrans.Commit()

            Catch ex As System.Exception
                ' On an exception, the transaction is aborted and the exception is passed on to
                ' the caller.
                acTrans.Abort()
                Throw
            End Try
        End Using


        ' This pass runs only when the setting is on. For each p, the first later entry with the
        ' same ComponentCode XRecord value and the same IsSubSystem flag is pulled to p+1. For
        ' example, codes A, B, A become A, A, B.
        If oHyDwSetting.GroupByComponentCode Then
            For p As Int16 = 1 To j
                ' check if any other component with the same Module Code is then moved before it
                For q As Int16 = CType(p + 1, Int16) To j
                    ' An entry with an empty ComponentCode never pulls others toward it. The
                    ' XRecord lookup by ObjectId is repeated for each comparison, so a pass over n
                    ' entries makes on the order of n squared lookups.
                    If oSymbolProperty.GetPropertyStoredInXRecord(ArrComponents(p).SymbolObjID, "ComponentCode") <> String.Empty Then
                        If oSymbolProperty.GetPropertyStoredInXRecord(ArrComponents(p).SymbolObjID, "ComponentCode") = _
                                                             oSymbolProperty.GetPropertyStoredInXRecord(ArrComponents(q).SymbolObjID, "ComponentCode") And _
                           ArrComponents(p).IsSubSystem = ArrComponents(q).IsSubSystem Then
                            tempArrayshape = ArrComponents(q)
                            For iIndex As Int16 = CType(q - 1, Int16) To CType(p + 1, Int16) Step -1
                                ArrComponents(iIndex + 1) = ArrComponents(iIndex)
                            Next
                            ArrComponents(p + 1) = tempArrayshape
                            Exit For
                        End If
                    End If
                Next
            Next
        End If

        ' This pass groups by ModelCode in the same move-to-front way. It runs after
        ' component-code grouping, so it can break up groups formed there when model codes differ.
        If oHyDwSetting.CompGroupIdenticalItems Then
            For p As Int16 = 1 To j
                ' check if any other component with the same Module Code is then moved before it
                For q As Int16 = CType(p + 1, Int16) To j
                    ' Both the Nothing check and the Trim check are needed. An entry with a blank
                    ' ModelCode is left as it is and does not pull matching blanks next to it.
                    If ArrComponents(p).ModelCode IsNot Nothing Then
                        If ArrComponents(p).ModelCode.Trim() <> String.Empty Then
                            If ArrComponents(p).ModelCode = ArrComponents(q).ModelCode And _
                               ArrComponents(p).IsSubSystem = ArrComponents(q).IsSubSystem Then
                                tempArrayshape = ArrComponents(q)
                                For iIndex As Int16 = CType(q - 1, Int16) To CType(p + 1, Int16) Step -1
                                    ArrComponents(iIndex + 1) = ArrComponents(iIndex)
                                Next
                                ArrComponents(p + 1) = tempArrayshape

                                Exit For
                            End If
                        End If
                    End If
                Next
            Next
        End If

        ' accessories

        Dim ii, jj As Int16
        jj = 0
        ii = 0

        ' This two-slot array is used only at index 1, as the swap slot for the accessory X sort.
        Dim tempArrayShape1(1) As ModelInfo
        ' Sort based on point X 
        j = CompAccryCount
        ' Accessories are sorted by ascending X with no tolerance. Ties keep no guaranteed order,
        ' because this is an exchange sort and not a stable sort.
        For ii = 1 To j
            For jj = ii + 1 To j
                If ArrComponentAccessories(ii).PinX > ArrComponentAccessories(jj).PinX Then
                    tempArrayShape1(1) = ArrComponentAccessories(ii)
                    ArrComponentAccessories(ii) = ArrComponentAccessories(jj)
                    ArrComponentAccessories(jj) = tempArrayShape1(1)
                End If
            Next
        Next

        Using acTrans = acDoc.Database.TransactionManager.StartTransaction()
            Try
                ' Sort Parent Module Ahead Child Module
                For i = 1 To j
                    ' check if any other component with the same Module Code is then moved before it
                    Dim sParentId1 As String = GetParentName(acTrans, ArrComponentAccessories(i).SymbolObjID, ArrComponentAccessories(i).IsSubSystem)
                    ' For each accessory i, the first later accessory with the same GetParentName
                    ' result is pulled to i+1. Unlike the component pass, there is no X condition
                    ' here.
                    Dim sParentId2 As String
                    For p As Int16 = CType(i + 1, Int16) To j
                        sParentId2 = GetParentName(acTrans, ArrComponentAccessories(p).SymbolObjID, ArrComponentAccessories(p).IsSubSystem)
                        ' Accessories of the same symbol carry the same SymbolObjID, so they
                        ' always compare as having the same parent and are gathered together.
                        If sParentId1 = sParentId2 Then
                            tempArrayshape = ArrComponentAccessories(p)
                            For q As Int16 = CType(p - 1, Int16) To CType(i + 1, Int16) Step -1
                                ArrComponentAccessories(q + 1) = ArrComponentAccessories(q)
                            Next
                            ArrComponentAccessories(i + 1) = tempArrayshape
                            Exit For
                        End If
                    Next
                Next

                ' The transaction is committed only after every parent lookup has succeeded.
                ' Otherwise it is aborted, and the order reached so far is kept.
                acTrans.Commit()

            Catch ex As System.Exception
                acTrans.Abort()
            End Try
        End Using


        ' Any exception in the two grouping passes below is swallowed. Sorting stops at that
        ' point, and the accessory list keeps its partial order.
        Try
            If oHyDwSetting.GroupByComponentCode Then
                For p As Int16 = 1 To j
                    For q As Int16 = CType(p + 1, Int16) To j
                        ' This grouping uses the accessory's ComponentType rather than a
                        ' ComponentCode XRecord. A blank type never pulls other accessories next
                        ' to it.
                        If ArrComponentAccessories(p).ComponentType IsNot Nothing AndAlso ArrComponentAccessories(p).ComponentType.Trim() <> String.Empty Then
                            If ArrComponentAccessories(p).ComponentType = ArrComponentAccessories(q).ComponentType And _
                               ArrComponentAccessories(p).IsSubSystem = ArrComponentAccessories(q).IsSubSystem Then
                                tempArrayshape = ArrComponentAccessories(q)
                                For iIndex As Int16 = CType(q - 1, Int16) To CType(p + 1, Int16) Step -1
                                    ArrComponentAccessories(iIndex + 1) = ArrComponentAccessories(iIndex)
                                Next
                                ArrComponentAccessories(p + 1) = tempArrayshape

                                Exit For
                            End If
                        End If
                    Next
                Next
            End If

            ' Sort based Model Code here
            For p As Int16 = 1 To j
                ' Accessory model-code grouping always runs, with no setting check, and it runs
                ' after the component-type grouping.
                For q As Int16 = CType(p + 1, Int16) To j
                    ' ModelCode comes straight from the accessory's properties. If that value is
                    ' Nothing, the entry is treated like a blank one.
                    If ArrComponentAccessories(p).ModelCode IsNot Nothing AndAlso ArrComponentAccessories(p).ModelCode.Trim() <> String.Empty Then
                        If ArrComponentAccessories(p).ModelCode = ArrComponentAccessories(q).ModelCode And _
                           ArrComponentAccessories(p).IsSubSystem = ArrComponentAccessories(q).IsSubSystem Then
                            tempArrayshape = ArrComponentAccessories(q)
                            For iIndex As Int16 = CType(q - 1, Int16) To CType(p + 1, Int16) Step -1
                                ArrComponentAccessories(iIndex + 1) = ArrComponentAccessories(iIndex)
                            Next
                            ArrComponentAccessories(p + 1) = tempArrayshape

                            Exit For
                        End If
                    End If
                Next
            Next
        Catch ex As System.Exception
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds ArrComponents with non-subsystem entries first, each keeping its relative order.
    ''' Each subsystem entry is then inserted after the entry that matches the first reference to
    ''' the block that owns it. Null slots are removed, and the compacted result is written back
    ''' into ArrComponents.
    ''' </summary>
    Private Function SortFirstParentThenChild(ByVal acTrans As Transaction, ByVal n As Integer) As ModelInfo()
        Dim acBlkRef As BlockReference = Nothing
        Dim acBlock As BlockTableRecord = Nothing
        Dim acSubBlkref As BlockReference = Nothing
        Dim blockReferenceCollectionId As ObjectIdCollection = Nothing

        Dim dicParentChild As New Dictionary(Of Integer, ModelInfo)
        Dim iPos As Integer = 0
        ' Two extra slots beyond n leave room for the shifts that write to index m+1 and k+1 up to
        ' n+1.
        Dim arrTemps(n + 2) As ModelInfo
        Dim tempModelInfo(1) As ModelInfo


        ' iPos counts the entries placed so far, so the parents occupy slots 1 to iPos in their
        ' current order.
        For x As Integer = 1 To n			' put the parent here
            If ArrComponents(x).IsSubSystem = False Then
                arrTemps(iPos + 1) = ArrComponents(x)
                iPos += 1
            End If
        Next

        For i As Integer = 1 To n
            If ArrComponents(i).IsSubSystem = True Then
                Dim bPlaced As Boolean = False
                ' Get Block Information
                Dim acEnt As Entity = CType(acTrans.GetObject(ArrComponents(i).SymbolObjID, OpenMode.ForRead), Entity)
                ' A polyline's owner block and a block reference's owner block are both used the
                ' same way. Their references are what a subsystem entry is anchored to.
                If TypeOf acEnt Is Polyline Then
                    ' Put the polyline first since another real symbol would refer to this symbol
                    Dim acPoly As Polyline = CType(acTrans.GetObject(ArrComponents(i).SymbolObjID, OpenMode.ForRead), Polyline)
                    acBlock = CType(acTrans.GetObject(acPoly.OwnerId, OpenMode.ForRead), BlockTableRecord)
                    ' GetBlockReferenceIds(True, False) returns only the references that insert
                    ' this owner block directly, not nested ones.
                    blockReferenceCollectionId = acBlock.GetBlockReferenceIds(True, False)
                Else
                    acBlkRef = CType(acTrans.GetObject(ArrComponents(i).SymbolObjID, OpenMode.ForRead), BlockReference)
                    acBlock = CType(acTrans.GetObject(acBlkRef.OwnerId, OpenMode.ForRead), BlockTableRecord)
                    blockReferenceCollectionId = acBlock.GetBlockReferenceIds(True, False)
                End If

                If blockReferenceCollectionId.Count > 0 Then
                    ' Only the first reference is used. When the owner block is inserted more than
                    ' once, the other insertions have no effect on placement.
                    acSubBlkref = CType(acTrans.GetObject(blockReferenceCollectionId.Item(0), OpenMode.ForRead), BlockReference)
                    For j As Integer = 1 To n
                        ' The anchor is looked for among the entries already placed. If no placed
                        ' entry matches, the subsystem entry is added after the entries placed so far.
                        If arrTemps(j).SymbolObjID = acSubBlkref.ObjectId Then
                            For k As Integer = j To n
                                ' When the anchor and the entry after it are both non-subsystem,
                                ' the new entry goes right after the anchor, and everything from
                                ' k+1 onward shifts one place right.
                                If arrTemps(k).IsSubSystem = False AndAlso arrTemps(k + 1).IsSubSystem = False Then
                                    ' sibling
                                    For m As Integer = n To k + 1 Step -1
                                        arrTemps(m + 1) = arrTemps(m)
                                    Next
                                    arrTemps(k + 1) = ArrComponents(i)
                                    iPos += 1
                                    bPlaced = True
                                    Exit For
                                End If
                                ' parent has more children
                                Dim kEnd As Integer = k + 1
                                While kEnd <= iPos AndAlso arrTemps(kEnd).IsSubSystem = True
                                    kEnd += 1
                                End While
                                For k1 As Integer = n To kEnd Step -1
                                    arrTemps(k1 + 1) = arrTemps(k1)
                                Next

                                arrTemps(kEnd) = ArrComponents(i)
                                iPos += 1
                                bPlaced = True
                                Exit For

                            Next
                            Exit For
                        End If
                    Next

                End If

                If Not bPlaced Then
                    arrTemps(iPos + 1) = ArrComponents(i)
                    iPos += 1
                End If

            End If

        Next

        ' This compaction step drops the slots left empty, where SymbolObjID is null, and packs
        ' the entries into ArrComponents from index 1 onward.
        iPos = 0
        For i As Integer = 1 To n
            If arrTemps(i).SymbolObjID.IsNull = True Then Continue For
            iPos += 1
            ArrComponents(iPos) = arrTemps(i)
        Next

        ' Slots after the last packed index keep their previous contents, but callers only read
        ' indexes 1 to n.
        Return ArrComponents
    End Function
#End Region

End Class
