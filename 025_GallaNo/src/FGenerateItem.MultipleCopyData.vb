Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Colors

Partial Public Class FGenerateItem
    Inherits System.Windows.Forms.Form

    'Load value into array
    Public Sub ReadComponentAndAccessoryDataForMultipleCopy(ByVal oDoc As Document)
        Dim currentItemNo As String = String.Empty
        ' An empty selection returns before the counters are reset, so the arrays and counts from
        ' an earlier call stay as they were.
        If SymbolObjIds.Count = 0 Then Exit Sub
        totalSymbol = 0
        CompAccryCount = 0
        If oSymbolProperty Is Nothing Then
            oSymbolProperty = New ObvaRia.SymbolProperty(oDoc)
        End If

        Dim i As Short
        Dim j As Short
        Dim z As Short
        Dim TotalComponents As Short
        With oDoc
            ' Objects are opened only ForRead, so committing this transaction changes nothing in
            ' the drawing.
            Using oTrans As Transaction = .Database.TransactionManager.StartTransaction
                Try
                    Dim oSymbolId As ObjectId
                    Dim oCompEntity As Entity
                    Dim oSymCompBlkRef As BlockReference
                    Dim oCompType As String
                    Dim oEnvelopePLine As Polyline
                    Dim isEnvelope As Boolean = False
                    For Each oSymbolId In SymbolObjIds
                        oCompEntity = oTrans.GetObject(oSymbolId, OpenMode.ForRead)
                        ' Invalid entities are skipped before any counter moves, so they leave no
                        ' row.
                        If oSymbolProperty.IsValidSymbol(oCompEntity) = False Then Continue For
                        'Read the datas for accessories if any
                        If oSymbolProperty.IsEnvelope(oCompEntity) Then
                            'Envelope with accessories
                            isEnvelope = True
                            ' Implicit narrowing from Entity; if IsEnvelope accepts something that
                            ' is not a Polyline, the cast throws. The Catch then aborts, and the
                            ' remaining selection is not read.
                            oEnvelopePLine = oCompEntity
                            totalSymbol += 1
                            Redim Preserve ArrComponents(totalSymbol)
                            ArrComponents(totalSymbol).ModelCode = oSymbolProperty.GetPropertyStoredInXRecord(oEnvelopePLine, "ModelCode")
                            ' Empty rather than Nothing, so the later ModelCode.Trim in the
                            ' model-code pass cannot fail for component rows.
                            If ArrComponents(totalSymbol).ModelCode Is Nothing Then ArrComponents(totalSymbol).ModelCode = String.Empty
                            Dim oWcsMaxPt As Point3d = oEnvelopePLine.GeometricExtents.MaxPoint
                            Dim ocsMaxPt As Point3d = oEnvelopePLine.GeometricExtents.MaxPoint
                            ' Both points come from the same extents maximum, so the midpoint
                            ' formula reduces to that corner's X and Y, with Z set to 0.
                            Dim offsetPt As New Point3d(ocsMaxPt.X + (oWcsMaxPt.X - ocsMaxPt.X) / 2, ocsMaxPt.Y + (oWcsMaxPt.Y - ocsMaxPt.Y) / 2, 0)

                            ArrComponents(totalSymbol).SymbolObjID = oEnvelopePLine.ObjectId
                            ArrComponents(totalSymbol).PinX = offsetPt.X
                            ArrComponents(totalSymbol).PinY = offsetPt.Y
                            ArrComponents(totalSymbol).ComponentType = oSymbolProperty.GetComponentType(oCompEntity)
                            ArrComponents(totalSymbol).ComponentTypeGroup = "Envelope"
                            ArrComponents(totalSymbol).IsEnvelope = True
                            ArrComponents(totalSymbol).IsSubSystem = False
                            Dim tmpAccessories As New HyDrawSystem.Accessories
                            tmpAccessories = oSymbolProperty.ReadAccessory(oEnvelopePLine)
                            ' Every accessory of the envelope gets its own row carrying the
                            ' envelope's ObjectId and corner point. Those rows then follow the
                            ' envelope in the position and parent passes.
                            If tmpAccessories.Count > 0 Then
                                For z = 0 To tmpAccessories.Count - 1
                                    CompAccryCount += 1
                                    ReDim Preserve ArrComponentAccessories(CompAccryCount)
                                    ArrComponentAccessories(CompAccryCount).ModelCode = CType(tmpAccessories(z).ModelData, HyDrawSystem.Properties)("ModelCode").Value
                                    ArrComponentAccessories(CompAccryCount).SymbolObjID = oEnvelopePLine.ObjectId
                                    ArrComponentAccessories(CompAccryCount).PinX = offsetPt.X
                                    ArrComponentAccessories(CompAccryCount).PinY = offsetPt.Y
                                    ArrComponentAccessories(CompAccryCount).AccessoryID = tmpAccessories(z).NameID
                                    ArrComponentAccessories(CompAccryCount).ComponentType = oSymbolProperty.GetComponentType(oCompEntity)
                                    ArrComponentAccessories(CompAccryCount).ComponentTypeGroup = "Envelope"
                                    ArrComponentAccessories(CompAccryCount).IsEnvelope = True
                                    ArrComponentAccessories(CompAccryCount).ComponentCode = tmpAccessories(z).ComponentCode
                                    ArrComponents(totalSymbol).IsSubSystem = False
                                Next
                            End If
                            tmpAccessories = Nothing
                        Else

                            ' Counted before validation; every rejecting branch below undoes this
                            ' increment, so totalSymbol always equals the number of rows actually
                            ' written.
                            totalSymbol += 1
                            oSymCompBlkRef = oCompEntity
                            oCompType = oSymbolProperty.GetComponentType(oSymCompBlkRef)
                            isEnvelope = False
                            If oSymbolProperty.IsValidSubSystem(oCompEntity) Then
                                ' The check ignores case and surrounding blanks, so a type of "
                                ' none " is rejected as well.
                                If oCompType.ToUpperInvariant.Trim <> "NONE" Then
                                    Redim Preserve ArrComponents(totalSymbol)
                                    ArrComponents(totalSymbol).ModelCode = oSymbolProperty.GetPropertyStoredInXRecord(oSymCompBlkRef, "ModelCode")
                                    If ArrComponents(totalSymbol).ModelCode Is Nothing Then ArrComponents(totalSymbol).ModelCode = String.Empty
                                    ArrComponents(totalSymbol).SymbolObjID = oSymCompBlkRef.ObjectId
                                    ArrComponents(totalSymbol).PinX = oSymCompBlkRef.Position.X
                                    ArrComponents(totalSymbol).PinY = oSymCompBlkRef.Position.Y
                                    ArrComponents(totalSymbol).ComponentType = oCompType
                                    ArrComponents(totalSymbol).ComponentTypeGroup = oSymbolProperty.GetComponentTypeGroup(oSymCompBlkRef)
                                    ArrComponents(totalSymbol).IsEnvelope = False
                                    ArrComponents(totalSymbol).IsSubSystem = False
                                Else
                                    totalSymbol -= 1
                                End If
                            ElseIf oCompType.ToUpperInvariant.Trim <> "NONE" Then
                                ' Uses And, not AndAlso, so both predicates are always evaluated.
                                ' Port symbols and connectors are dropped even when their type is
                                ' not NONE.
                                If oSymbolProperty.IsPortSymbol(oCompEntity) = False And oSymbolProperty.IsHyDrawConnector(oCompEntity) = False Then
                                    Redim Preserve ArrComponents(totalSymbol)
                                    ArrComponents(totalSymbol).ModelCode = oSymbolProperty.GetPropertyStoredInXRecord(oSymCompBlkRef, "ModelCode")
                                    If ArrComponents(totalSymbol).ModelCode Is Nothing Then ArrComponents(totalSymbol).ModelCode = String.Empty
                                    ArrComponents(totalSymbol).SymbolObjID = oSymCompBlkRef.ObjectId
                                    ArrComponents(totalSymbol).PinX = oSymCompBlkRef.Position.X
                                    ArrComponents(totalSymbol).PinY = oSymCompBlkRef.Position.Y
                                    ArrComponents(totalSymbol).ComponentType = oCompType
                                    ArrComponents(totalSymbol).ComponentTypeGroup = oSymbolProperty.GetComponentTypeGroup(oSymCompBlkRef)
                                    ArrComponents(totalSymbol).IsEnvelope = False
                                    ArrComponents(totalSymbol).IsSubSystem = False
                                Else
                                    totalSymbol -= 1
                                End If
                            Else
                                'The item is none ,ignore it
                                totalSymbol -= 1
                            End If

                        End If

                        ' This also runs for block references rejected above, such as NONE types,
                        ' ports and connectors, so their accessories are still collected.
                        If isEnvelope = False Then
                            Dim tmpAccessories As New HyDrawSystem.Accessories
                            tmpAccessories = oSymbolProperty.ReadAccessory(oSymCompBlkRef)
                            If tmpAccessories.Count > 0 Then
                                For z = 0 To tmpAccessories.Count - 1
                                    CompAccryCount += 1
                                    ReDim Preserve ArrComponentAccessories(CompAccryCount)
                                    ArrComponentAccessories(CompAccryCount).ModelCode = CType(tmpAccessories(z).ModelData, HyDrawSystem.Properties)("ModelCode").Value
                                    ArrComponentAccessories(CompAccryCount).SymbolObjID = oSymCompBlkRef.ObjectId
                                    ArrComponentAccessories(CompAccryCount).PinX = oSymCompBlkRef.Position.X
                                    ArrComponentAccessories(CompAccryCount).PinY = oSymCompBlkRef.Position.Y
                                    ArrComponentAccessories(CompAccryCount).AccessoryID = tmpAccessories(z).NameID
                                    ArrComponentAccessories(CompAccryCount).ComponentType = oCompType
                                    ArrComponentAccessories(CompAccryCount).ComponentTypeGroup = oSymbolProperty.GetComponentTypeGroup(oSymCompBlkRef)
                                    ArrComponentAccessories(CompAccryCount).IsEnvelope = False
                                    ArrComponentAccessories(CompAccryCount).IsSubSystem = False
                                    ArrComponentAccessories(CompAccryCount).ComponentCode = tmpAccessories(z).ComponentCode

                                Next
                            End If
                            tmpAccessories = Nothing

                        End If

                    Next
                    oTrans.Commit()
                Catch ex As Exception
                    oTrans.Abort()
                    Throw
                End Try
            End Using
        End With

        TotalComponents = totalSymbol
        j = 0
        Dim tmpItemInfoArr(1) As ModelInfo
        i = 0
        ' Exchange sort that moves every envelope ahead of non-envelopes and orders non-envelopes
        ' by ascending X. A row that is already an envelope at position i is never swapped.
        ' Example: [A X=5, B envelope, C X=2] becomes [B, A, C] after i=1, then [B, C, A] after
        ' i=2.
        For i = 1 To TotalComponents
            For j = i + 1 To TotalComponents
                If ((ArrComponents(i).IsEnvelope = False And ArrComponents(j).IsEnvelope) Or (ArrComponents(i).IsEnvelope = False And ArrComponents(i).PinX > ArrComponents(j).PinX)) Then
                    tmpItemInfoArr(1) = ArrComponents(i)
                    ArrComponents(i) = ArrComponents(j)
                    ArrComponents(j) = tmpItemInfoArr(1)
                End If
            Next j
        Next i


        ' For non-envelopes with exactly equal X (plain Double comparison), the lower Y comes
        ' first. An envelope at j is swapped ahead only if i has the greater Y, which rarely
        ' applies after the first pass.
        For i = 1 To TotalComponents
            For j = i + 1 To TotalComponents
                If ((ArrComponents(i).IsEnvelope = False And ArrComponents(j).IsEnvelope) Or (ArrComponents(i).IsEnvelope = False And ArrComponents(i).PinX = ArrComponents(j).PinX)) Then
                    If ArrComponents(i).PinY > ArrComponents(j).PinY Then
                        tmpItemInfoArr(1) = ArrComponents(i)
                        ArrComponents(i) = ArrComponents(j)
                        ArrComponents(j) = tmpItemInfoArr(1)

                    End If
                End If
            Next j
        Next i
        '2023/05/30- Modify the sort rules Unparented Item First Sorting  Order by X ->Y then sort by parent and child
        'since first step only have parent and child relationship can't only sort them with X ->Y 
        'so after first step have to sort them by parent and child relationship ,like if  first component is a child component,then look 
        'up is there any parent component is same parent with it?If yes, then sort them together,but current guideline does not state whether
        'detach component should be insert adjacent to the parent member,so change to UnParentGrplistItem  by X ->Y sorting if first value
        'is parent member then insert everything under itand then look up whether is there any detach component having same parent with it,
        'if yes sort them together,but the sort value will insert adjacent to parent member
        'Else only UnParentGrplistItem contain value (if not empty see whether is there any detach change parent value with UnParentGrplistItem first item value
        'if yes sort them together
        Using oTrans As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Try
                Dim strFirstCompNo As String
                Dim strNextCompNo As String

                For i = 1 To TotalComponents
                    ' The parent string is read once per i and reused for every j, since row i is
                    ' not moved inside the inner loop.
                    strFirstCompNo = GetParentName(oTrans, ArrComponents(i).SymbolObjID, ArrComponents(i).IsSubSystem)
                    For j = i + 1 To TotalComponents
                        strNextCompNo = GetParentName(oTrans, ArrComponents(j).SymbolObjID, ArrComponents(j).IsSubSystem)
                        ' At most one later row per i is pulled up, namely the first with the same
                        ' parent and a smaller X. It goes to i+1, and rows i+1..j-1 shift down one
                        ' place. Example: i=1, j=4 moves 3 to 4, 2 to 3, then puts the old row 4
                        ' at 2. When j=i+1 the shift loop does not run.
                        If strFirstCompNo = strNextCompNo And (ArrComponents(i).PinX > ArrComponents(j).PinX) Then
                            tempArrayshape = ArrComponents(j)
                            For z = j - 1 To i + 1 Step -1
                                ArrComponents(z + 1) = ArrComponents(z)
                            Next
                            ArrComponents(i + 1) = tempArrayshape
                            Exit For
                        End If
                    Next j


                Next i
                ' The returned array replaces ArrComponents outright. Every later pass still loops
                ' to TotalComponents, so it must hold rows at indices 1 through TotalComponents.
                ArrComponents = SortFirstParentThenChild(oTrans, TotalComponents)
                oTrans.Commit()
            Catch ex As Exception
                oTrans.Abort()
                Throw
            End Try
        End Using


        ' Groups rows by ComponentType (not ComponentCode) among rows with the same IsSubSystem
        ' flag. Each i pulls the next matching row up to i+1. Example: types [P, V, P, P] become
        ' [P, P, V, P] at i=1 and [P, P, P, V] at i=2.
        If oHyDwSetting.GroupByComponentCode Then
            For i = 1 To TotalComponents
                For j = i + 1 To TotalComponents
                    ' Continue For only skips this j, but the test repeats for every j, so a row
                    ' with a blank type is never used to gather others.
                    If ArrComponents(i).ComponentType.Trim = String.Empty Then Continue For
                    If ArrComponents(i).ComponentType = ArrComponents(j).ComponentType And (ArrComponents(i).IsSubSystem = ArrComponents(j).IsSubSystem) Then
                        tempArrayshape = ArrComponents(j)
                        For z = j - 1 To i + 1 Step -1
                            ArrComponents(z + 1) = ArrComponents(z)
                        Next
                        ArrComponents(i + 1) = tempArrayshape
                        Exit For
                    End If

                Next j
            Next i
        End If

        'Sort by model code
        For i = 1 To TotalComponents
            For j = i + 1 To TotalComponents
                'the same model code then read the model Id

                If ArrComponents(i).ModelCode.Trim = String.Empty Then Continue For
                ' Runs last, so grouping by model code can break up adjacency built by the
                ' position, parent and type passes. Rows with a blank model code are not used to
                ' gather others.
                If ArrComponents(i).ModelCode = ArrComponents(j).ModelCode And (ArrComponents(i).IsSubSystem = ArrComponents(j).IsSubSystem) Then
                    tempArrayshape = ArrComponents(j)
                    For z = j - 1 To i + 1 Step -1
                        ArrComponents(z + 1) = ArrComponents(z)
                    Next
                    ArrComponents(i + 1) = tempArrayshape
                    Exit For
                End If

            Next j


        Next i

        'Sort Accessories 
        Dim tempArrayshape2(1) As ModelInfo
        j = 0
        i = 0

        ' TotalComponents is reused as the accessory count, so every accessory pass below covers
        ' rows 1 through CompAccryCount.
        TotalComponents = CompAccryCount
        For i = 1 To TotalComponents
            For j = i + 1 To TotalComponents
                ' Accessories are sorted by ascending X only. There is no envelope-first rule and
                ' no Y tie-break, and tempArrayshape2(1) serves as the swap slot.
                If ArrComponentAccessories(i).PinX > ArrComponentAccessories(j).PinX Then
                    tempArrayshape2(1) = ArrComponentAccessories(i)
                    ArrComponentAccessories(i) = ArrComponentAccessories(j)
                    ArrComponentAccessories(j) = tempArrayshape2(1)
                End If
            Next j
        Next i


        '2023/05/30- Modify the sort rules Unparented Item First Sorting  Order by X ->Y then sort by parent and child
        'Else only UnParentGrplistItem contain value (if not empty see whether is there any detach change parent value with UnParentGrplistItem first item value
        'if yes sort them together
        Using oTrans As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Try
                Dim strFirstCompNo As String
                Dim strNextCompNo As String

                For i = 1 To TotalComponents
                    strFirstCompNo = GetParentName(oTrans, ArrComponentAccessories(i).SymbolObjID, ArrComponentAccessories(i).IsSubSystem)
                    For j = i + 1 To TotalComponents
                        strNextCompNo = GetParentName(oTrans, ArrComponentAccessories(j).SymbolObjID, ArrComponentAccessories(j).IsSubSystem)
                        ' Unlike the component pass, there is no X condition: the first later
                        ' accessory with the same parent is always pulled to i+1. This keeps
                        ' accessories of one owner together.
                        If strFirstCompNo = strNextCompNo Then
                            tempArrayshape = ArrComponentAccessories(j)
                            For z = j - 1 To i + 1 Step -1
                                ArrComponentAccessories(z + 1) = ArrComponentAccessories(z)
                            Next
                            ArrComponentAccessories(i + 1) = tempArrayshape
                            Exit For
                        End If
                    Next j
                Next i

                oTrans.Commit()
            Catch ex As Exception
                oTrans.Abort()
            End Try
        End Using


        If oHyDwSetting.GroupByComponentCode Then

            For i = 1 To TotalComponents
                For j = i + 1 To TotalComponents
                    If ArrComponentAccessories(i).ComponentType.Trim = String.Empty Then Continue For
                    ' Same type grouping as for components, applied to accessory rows and
                    ' inherited from each owner's type and group.
                    If ArrComponentAccessories(i).ComponentType = ArrComponentAccessories(j).ComponentType And (ArrComponentAccessories(i).IsSubSystem = ArrComponentAccessories(j).IsSubSystem) Then
                        tempArrayshape = ArrComponentAccessories(j)
                        For z = j - 1 To i + 1 Step -1
                            ArrComponentAccessories(z + 1) = ArrComponentAccessories(z)
                        Next
                        ArrComponentAccessories(i + 1) = tempArrayshape
                        Exit For
                    End If

                Next j
            Next i
        End If



        'Sort by model code
        For i = 1 To TotalComponents
            For j = i + 1 To TotalComponents
                'the same model code then read the model Id

                If ArrComponentAccessories(i).ModelCode.Trim = String.Empty Then Continue For
                ' Final accessory grouping by model code; the sorted results stay in the two array
                ' fields for the rest of the class to use.
                If ArrComponentAccessories(i).ModelCode = ArrComponentAccessories(j).ModelCode And (ArrComponentAccessories(i).IsSubSystem = ArrComponentAccessories(j).IsSubSystem) Then
                    tempArrayshape = ArrComponentAccessories(j)
                    For z = j - 1 To i + 1 Step -1
                        ArrComponentAccessories(z + 1) = ArrComponentAccessories(z)
                    Next
                    ArrComponentAccessories(i + 1) = tempArrayshape
                    Exit For
                End If

            Next j


        Next i


    End Sub


End Class
