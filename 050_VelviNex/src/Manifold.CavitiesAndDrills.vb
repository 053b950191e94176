' Manages a Manifold's cavity, construction port, mounting hole and emboss text collections, two
' keyed drill tables (a main one and an angular one), a rotation helper and a net-tree length
' lookup. The VB Collections are 1-based. Each collection has a counter field
' (mvarNumberOfCavities, mvarNoOfConstructionPorts, mvarNoOfMountingHoles, mvarNumberOfEmbossText)
' that the add and remove methods update together with it, so changes must go through these
' methods to keep the two in step. Failures come back as False, Nothing or a default value, and a
' line is appended to StrErrorMessage, which nothing in this file clears. Drill records are stored
' under string keys: getters can read either table, but setters, RemoveDrill, RemoveAllDrills and
' GetNearestDrillDiameter work only on the main table.
Imports Microsoft.VisualBasic
Imports System.Math
Imports System.Collections
Imports VB = Microsoft.VisualBasic
Imports GarreLinNet985
Imports Microsoft.Win32

Partial Public Class Manifold

    'coommon variables for user defined functions


    Public Function GetCavityByComponentID(ByVal ComponentID As String) As Cavity
        'purpose: returns a cavity for given component id
        'inputs: component id
        'output:cavity
        Dim i As Short
        Dim TempCavity As Cavity
        ' Walks the collection and stops at the first cavity whose ComponentID, or failing that
        ' whose CavityFeatureName, equals the argument exactly, with no trimming or case folding.
        ' If nothing matches, the result is never assigned, so the caller gets the default value
        ' for Cavity and no message is added.
        For i = 1 To CavityCollection.Count
            TempCavity = CType(CavityCollection.Item(i), Cavity)
            If TempCavity.ComponentID = ComponentID Then
                GetCavityByComponentID = TempCavity
                Exit For
            ElseIf TempCavity.CavityFeatureName = ComponentID Then
                GetCavityByComponentID = TempCavity
                Exit For
            End If
        Next i
    End Function

    Public Function RemoveCavity(ByVal Index As Short) As Boolean
        'purpose: removes the cavity
        'input: index
        'output:boolean
        If Index = 0 Or Index > CavityCollection.Count Then
            ' Index 0 or any index above Count is rejected. When StrErrorMessage already holds
            ' text, the new message goes on a new line, so messages from several calls pile up
            ' until the caller clears them.
            If StrErrorMessage <> "" Then
                StrErrorMessage = StrErrorMessage & vbNewLine & "Invalid Index :" & Index
            Else
                StrErrorMessage = "Invalid Index :" & Index
            End If
            RemoveCavity = False
        Else
            CavityCollection.Remove(Index)
            ' The counter tracks the collection's size; removing items any other way leaves it out
            ' of step.
            mvarNumberOfCavities = mvarNumberOfCavities - 1
            RemoveCavity = True
        End If
    End Function

    Public Function RemoveCavityByCavityID(ByVal CavityID As String) As Boolean
        'purpose:removes the cavity
        'input:cavityID
        'output:boolean
        Dim LCounter As Short
        ' Only the first cavity with this CavityID is removed.
        For LCounter = 1 To CavityCollection.Count
            If CType(CavityCollection.Item(LCounter), Cavity).CavityID = CavityID Then
                ' Leaving at once after Remove matters, because the loop's upper bound was fixed
                ' at the old Count and further passes would index past the shrunken collection.
                CavityCollection.Remove(LCounter)
                mvarNumberOfCavities = mvarNumberOfCavities - 1
                RemoveCavityByCavityID = True
                Exit Function
            End If
        Next LCounter
        If StrErrorMessage <> "" Then
            StrErrorMessage = StrErrorMessage & vbNewLine & "Cavity ID : " & CavityID & " does not exist"
        Else
            StrErrorMessage = "Cavity ID : " & CavityID & " does not exist"
        End If
        RemoveCavityByCavityID = False
    End Function

    Public Function RemoveCavityByComponentID(ByVal ComponentID As String) As Boolean
        'purpose: removes the cavityusing component id
        'input:component id
        'output:boolean
        Dim LCounter As Short
        ' Matches on ComponentID only, not on CavityFeatureName as GetCavityByComponentID does,
        ' and removes only the first match.
        For LCounter = 1 To CavityCollection.Count
            If CType(CavityCollection.Item(LCounter), Cavity).ComponentID = ComponentID Then
                CavityCollection.Remove(LCounter)
                mvarNumberOfCavities = mvarNumberOfCavities - 1
                RemoveCavityByComponentID = True
                Exit Function
            End If
        Next LCounter
        If StrErrorMessage <> "" Then
            StrErrorMessage = StrErrorMessage & vbNewLine & "Component ID : " & ComponentID & " does not exist"
        Else
            StrErrorMessage = "Component ID : " & ComponentID & " does not exist"
        End If
        RemoveCavityByComponentID = False
    End Function

    Public Function RemoveAllCavities() As Boolean
        'purpose:removes all cavities
        'output: boolean
        On Error GoTo ErrHandler
        ' The collection is replaced by a new empty one rather than emptied item by item, so a
        ' reference a caller still holds to the old collection keeps its items.
        CavityCollection = Nothing
        CavityCollection = New Collection
        mvarNumberOfCavities = 0
        RemoveAllCavities = True
        Exit Function
ErrHandler:
        ' Any runtime error during the reset lands here and yields False.
        RemoveAllCavities = False
    End Function

    Public Function GetConstructionPort(ByVal Index As Short) As Cavity
        'purpose:returns the component
        'input : index
        'output: cavity
        If Index = 0 Or Index > ConstructionPortColl.Count Then
            ' An invalid index only adds a message and leaves the result unassigned, so the caller
            ' gets the default value for Cavity.
            If StrErrorMessage <> "" Then
                StrErrorMessage = StrErrorMessage & vbNewLine & "Invalid Index :" & Index
            Else
                StrErrorMessage = "Invalid Index: " & Index
            End If
        Else
            GetConstructionPort = ConstructionPortColl.Item(Index)
        End If
    End Function

    Public Function AddConstructionPort(ByRef oConstPort As Cavity) As Boolean
        'purpose: to add const port
        'input: cavity
        'output: boolean
        ConstructionPortColl.Add(oConstPort)
        ' Always returns True; each call raises the counter by one, duplicates included.
        mvarNoOfConstructionPorts = mvarNoOfConstructionPorts + 1
        Return True
    End Function


    Public Function RemoveConstructionPortByName(ByVal CavityName As String) As Boolean
        'purpose: remove construction port
        'input: cavityname
        'output: boolean
        Dim LCounter As Short
        For LCounter = 1 To ConstructionPortColl.Count
            If CType(ConstructionPortColl.Item(LCounter), Cavity).CavityName = CavityName Then
                ' Matches CavityName exactly, removes only the first port with that name, and
                ' leaves at once because the loop bound was fixed before the removal.
                ConstructionPortColl.Remove(LCounter)
                mvarNoOfConstructionPorts = mvarNoOfConstructionPorts - 1
                RemoveConstructionPortByName = True
                Exit Function
            End If
        Next LCounter
        If StrErrorMessage <> "" Then
            StrErrorMessage = StrErrorMessage & vbNewLine & CavityName & " does not exist"
        Else
            StrErrorMessage = CavityName & " does not exist"
        End If
        RemoveConstructionPortByName = False
    End Function

    Public Function RemoveConstructionPort(ByVal Index As Short) As Boolean
        'purpose:remove construction
        'input: index
        'output: boolean
        If Index = 0 Or Index > ConstructionPortColl.Count Then
            If StrErrorMessage <> "" Then
                StrErrorMessage = StrErrorMessage & vbNewLine & "Invalid Index: " & Index
            Else
                StrErrorMessage = "Invalid Index: " & Index
            End If
            RemoveConstructionPort = False
        Else
            ConstructionPortColl.Remove(Index)
            mvarNoOfConstructionPorts = mvarNoOfConstructionPorts - 1
            RemoveConstructionPort = True
        End If
    End Function

    Public Function RemoveAllConstructionPorts() As Boolean
        'purpose:remove all construction
        'output: boolean
        On Error GoTo ErrHandler
        ConstructionPortColl = Nothing
        ConstructionPortColl = New Collection
        mvarNoOfConstructionPorts = 0
        RemoveAllConstructionPorts = True
        Exit Function
ErrHandler:
        RemoveAllConstructionPorts = False
    End Function

    Public Function AddMountingHoles(ByRef ooMountingHole As MountingHole)
        MountingHoleColl.Add(ooMountingHole)
        ' The counter rises by the entry's NoOfHoles, not by one, so mvarNoOfMountingHoles counts
        ' holes while MountingHoleColl counts entries; adding entries of 4 and 2 holes gives 2
        ' entries and a counter of 6.
        mvarNoOfMountingHoles = mvarNoOfMountingHoles + ooMountingHole.NoOfHoles
    End Function

    Public Sub AddMountingHole(ByRef oMountingHole As Cavity, ByVal IsThrough As Boolean, ByVal NoOfHoles As Short, ByVal MinDist As Double, ByVal Unit As String)
        Dim tempMountingHole As MountingHole
        ' Packs the arguments into a MountingHole, adds it, and raises the hole counter the same
        ' way AddMountingHoles does.
        With tempMountingHole
            .CCavity = oMountingHole
            .IsThrough = IsThrough
            .MinDist = MinDist
            .NoOfHoles = NoOfHoles
            .Unit = Unit
            MountingHoleColl.Add(tempMountingHole)
            mvarNoOfMountingHoles = mvarNoOfMountingHoles + .NoOfHoles
        End With
    End Sub

    Public Function GetMountingHoles(ByVal mIndex As Short) As MountingHole
        If mIndex = 0 Or mIndex > MountingHoleColl.Count Then
            If StrErrorMessage <> "" Then
                StrErrorMessage = StrErrorMessage & vbNewLine & "Invalid Index: " & mIndex
            Else
                StrErrorMessage = "Invalid Index: " & mIndex
            End If
        Else
            ' An invalid index leaves the result unassigned, so the caller receives the default
            ' MountingHole value.
            GetMountingHoles = MountingHoleColl.Item(mIndex)
        End If
    End Function

    Public Function RemoveMountingHole(ByVal mIndex As Short) As Boolean
        If mIndex = 0 Or mIndex > MountingHoleColl.Count Then
            If StrErrorMessage <> "" Then
                StrErrorMessage = StrErrorMessage & vbNewLine & "Invalid Index: " & mIndex
            Else
                StrErrorMessage = "Invalid Index: " & mIndex
            End If
            RemoveMountingHole = False
        Else
            Dim nNoOOfHoles As Integer
            ' NoOfHoles is read before Remove because the entry is gone afterwards. Subtracting it
            ' undoes the add, so with entries of 4 and 2 holes, removing index 1 leaves a counter
            ' of 2.
            nNoOOfHoles = MountingHoleColl.Item(mIndex).NoOfHoles
            MountingHoleColl.Remove(mIndex)
            mvarNoOfMountingHoles = mvarNoOfMountingHoles - nNoOOfHoles
            RemoveMountingHole = True
        End If
    End Function

    Public Function RemoveAllMountingHoles() As Boolean
        On Error GoTo ErrHandler
        MountingHoleColl = Nothing
        MountingHoleColl = New Collection
        ' The hole counter goes back to 0 together with the fresh empty collection.
        mvarNoOfMountingHoles = 0
        RemoveAllMountingHoles = True
        Exit Function
ErrHandler:
        RemoveAllMountingHoles = False
    End Function

    Public Function GetEmbossText(ByVal Index As Short) As EmbossText
        'purpose: to return emboss text
        'input: index
        'output: embosstext
        If Index < 1 Or Index > mvarembossTextCollection.Count Then
            If StrErrorMessage <> "" Then
                StrErrorMessage = StrErrorMessage & vbNewLine & "Invalid Index: " & Index
            Else
                StrErrorMessage = "Invalid Index: " & Index
            End If
            GetEmbossText = Nothing
        Else
            GetEmbossText = CType(mvarembossTextCollection.Item(Index), EmbossText)
        End If
    End Function

    Public Function AddEmbossText(ByRef oEmbossText As EmbossText) As Boolean
        'purpose: to add emboss text
        'input: emboss text
        'output: boolean
        mvarembossTextCollection.Add(oEmbossText)
        ' Always returns True, and the counter rises by one per added text.
        mvarNumberOfEmbossText = mvarNumberOfEmbossText + 1
        Return True
    End Function

    Public Function NumberOfActiveCavitiesInFootprint(ByVal FootPrintID As String) As Integer
        Dim ActCavities As Integer = 0

        Dim objCavity As New Cavity
        For Each objCavity In CavityCollection
            ' Only the argument is trimmed, so a stored FootPrintID with surrounding spaces never
            ' matches.
            If objCavity.FootPrintID = Trim(FootPrintID) Then
                ' Cavities of type "BH" or "LP", in any letter case, are left out; a footprint
                ' holding types "bh", "X" and "LP" gives 1.
                If objCavity.CavityType.ToUpper <> "BH" And objCavity.CavityType.ToUpper <> "LP" Then
                    ActCavities = ActCavities + 1
                End If
            End If
        Next
        Return ActCavities

    End Function

    Public Function GetFootPrint(ByVal FootPrintID As String)
        Dim objCavity As New Cavity
        ' FootPrintsCollection is a field rebuilt on every call, so it holds only the latest
        ' footprint's cavities; a collection returned earlier keeps its old contents.
        FootPrintsCollection = New Collection
        For Each objCavity In CavityCollection
            If objCavity.FootPrintID = Trim(FootPrintID) Then
                FootPrintsCollection.Add(objCavity)
            End If
        Next
        ' An empty result comes back as Nothing plus a message, so callers must test for Nothing
        ' before reading Count.
        If FootPrintsCollection.Count = 0 Then
            If StrErrorMessage <> "" Then
                StrErrorMessage = StrErrorMessage & vbNewLine & "FootPrint ID :" & FootPrintID & "does not exit"
            Else
                StrErrorMessage = "FootPrint ID :" & FootPrintID & "does not exit"
            End If
            Return Nothing
        Else
            Return FootPrintsCollection
        End If
    End Function

    Public Function GetNearestDrillDiameter(ByVal Diameter As Double) As Double

        Dim nDrillDia As Double = 0
        Dim arrDrill() As Object
        ' Candidates are the main table's records, in the order its Values yields them; the
        ' angular table is not consulted.
        arrDrill = GetDrillDiameters()
        For i As Integer = 0 To arrDrill.Length - 1
            ' A drill within 0.000001 of the request is returned at once, even if a smaller
            ' candidate was already recorded.
            If Math.Abs(Diameter - arrDrill(i).Diameter) <= 0.000001 Then
                Return arrDrill(i).Diameter
            Else

                ' Otherwise nDrillDia keeps the largest drill diameter strictly below the request,
                ' with 0 meaning none found yet; for drills 5, 6 and 8, a request of 7 gives 6.
                If nDrillDia = 0 Then
                    If Diameter > arrDrill(i).Diameter Then
                        nDrillDia = arrDrill(i).Diameter
                    End If
                ElseIf Diameter > arrDrill(i).Diameter AndAlso nDrillDia < arrDrill(i).Diameter Then
                    nDrillDia = arrDrill(i).Diameter
                End If
            End If
        Next
        ' With no smaller drill (a request of 4 against 5, 6 and 8) or an empty table, the
        ' requested diameter comes back unchanged.
        If nDrillDia > 0 Then
            Return nDrillDia
        Else
            'If did not find the nearest drill dia, then send the system drill dia itself back
            Return Diameter
        End If
    End Function

    Public Function AddDrillInfo(ByVal key As String, ByRef oDrill As DrillInfo) As Boolean
        ' Stores the record in the main table only, under the caller's key as given.
        DrillDiaListCol.Add(key, oDrill)
        Return True
    End Function

    Public Function AddDrill(ByVal key As String, ByVal dia As String, ByVal Length As String, ByVal ToolCode As String, ByVal ToolName As String, ByVal ShankDiameter As String, Optional ByVal IsAngularList As Boolean = False) As Boolean
        Dim tempdrill As DrillInfo
        ' All values arrive as strings and are stored as given, without parsing.
        With tempdrill
            .Diameter = dia
            .Length = Length
            .ToolCode = ToolCode
            .ToolName = ToolName
            .ShankDiameter = ShankDiameter
        End With
        ' IsAngularList chooses the target table; the two tables are separate objects, so each can
        ' hold its own record under the same key.
        If Not IsAngularList Then
            DrillDiaListCol.Add(key, tempdrill)
        Else
            AngularDrillDiaListCol.Add(key, tempdrill)
        End If
        Return True
    End Function

    Public Function GetDrillDiameters()
        ' An empty table gives a zero-length array because the bounds become 0 To -1. The elements
        ' are typed Object, so callers read their fields late bound, as GetNearestDrillDiameter
        ' does.
        Dim arr(0 To DrillDiaListCol.Keys.Count - 1) As Object
        DrillDiaListCol.Values.CopyTo(arr, 0)
        Return arr
    End Function

    Public Function GetAngularDrillDiameters()
        ' Same as GetDrillDiameters, but over the angular table.
        Dim arr(0 To AngularDrillDiaListCol.Keys.Count - 1) As Object
        AngularDrillDiaListCol.Values.CopyTo(arr, 0)
        Return arr
    End Function


    Public Function GetDrillDiameter(ByVal key As String, Optional ByVal IsAngularList As Boolean = False) As String
        Try
            Dim tempDrill As DrillInfo
            ' The key is trimmed before lookup. Any exception, such as a failed cast, returns 0,
            ' which the String return type turns into "0".
            If Not IsAngularList Then
                tempDrill = CType(DrillDiaListCol.Item(Trim(key)), DrillInfo)
            Else
                tempDrill = CType(AngularDrillDiaListCol.Item(Trim(key)), DrillInfo)
            End If
            Return tempDrill.Diameter
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Public Function GetDrillLength(ByVal key As String, Optional ByVal IsAngularList As Boolean = False) As String
        Try
            Dim tempDrill As DrillInfo
            If Not IsAngularList Then
                tempDrill = CType(DrillDiaListCol.Item(Trim(key)), DrillInfo)
            Else
                tempDrill = CType(AngularDrillDiaListCol.Item(Trim(key)), DrillInfo)
            End If
            ' Same lookup and fallback as GetDrillDiameter, but returns Length.
            Return tempDrill.Length
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Public Function GetShankDiameter(ByVal key As String, Optional ByVal IsAngularList As Boolean = False) As String
        Try
            Dim tempDrill As DrillInfo
            If Not IsAngularList Then
                tempDrill = CType(DrillDiaListCol.Item(Trim(key)), DrillInfo)
            Else
                tempDrill = CType(AngularDrillDiaListCol.Item(Trim(key)), DrillInfo)
            End If
            ' Same lookup and fallback, but returns ShankDiameter.
            Return tempDrill.ShankDiameter
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Public Function SetShankDiameter(ByVal key As String, ByVal ShankDiameter As String) As Boolean
        Try
            Dim tempDrill As DrillInfo
            ' Unlike the other setters, this one does not trim the key, so it must match the
            ' stored key exactly.
            tempDrill = CType(DrillDiaListCol.Item(key), DrillInfo)
            tempDrill.ShankDiameter = ShankDiameter
            ' The changed record is stored back under the same key; any exception while reading,
            ' casting or storing gives False.
            DrillDiaListCol.Item(key) = tempDrill
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    Public Function GetDrillToolCode(ByVal key As String, Optional ByVal IsAngularList As Boolean = False) As String
        Try
            Dim tempDrill As DrillInfo
            If Not IsAngularList Then
                ' On any exception this returns an empty string rather than "0"; GetDrillToolName
                ' below does the same.
                tempDrill = CType(DrillDiaListCol.Item(Trim(key)), DrillInfo)
            Else
                tempDrill = CType(AngularDrillDiaListCol.Item(Trim(key)), DrillInfo)
            End If
            Return tempDrill.ToolCode
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Function GetDrillToolName(ByVal key As String, Optional ByVal IsAngularList As Boolean = False) As String
        Try
            Dim tempDrill As DrillInfo
            If Not IsAngularList Then
                tempDrill = CType(DrillDiaListCol.Item(Trim(key)), DrillInfo)
            Else
                tempDrill = CType(AngularDrillDiaListCol.Item(Trim(key)), DrillInfo)
            End If
            Return tempDrill.ToolName
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Function SetDrillDiameter(ByVal key As String, ByVal dia As String) As Boolean
        Try
            Dim tempDrill As DrillInfo
            ' Setters change only the main table, whichever table the getters read.
            tempDrill = CType(DrillDiaListCol.Item(Trim(key)), DrillInfo)
            tempDrill.Diameter = dia
            ' Storing tempDrill back under the trimmed key puts the changed record into the table.
            DrillDiaListCol.Item(Trim(key)) = tempDrill

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function SetDrillLength(ByVal key As String, ByVal Length As String) As Boolean
        Try
            Dim tempDrill As DrillInfo
            tempDrill = CType(DrillDiaListCol.Item(Trim(key)), DrillInfo)
            tempDrill.Length = Length
            DrillDiaListCol.Item(Trim(key)) = tempDrill
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function SetDrillToolCode(ByVal key As String, ByVal ToolCode As String) As Boolean
        Try
            Dim tempDrill As DrillInfo
            tempDrill = CType(DrillDiaListCol.Item(Trim(key)), DrillInfo)
            tempDrill.ToolCode = ToolCode
            DrillDiaListCol.Item(Trim(key)) = tempDrill
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function SetDrillToolName(ByVal key As String, ByVal ToolName As String) As Boolean
        Try
            Dim tempDrill As DrillInfo
            tempDrill = CType(DrillDiaListCol.Item(Trim(key)), DrillInfo)
            tempDrill.ToolName = ToolName
            DrillDiaListCol.Item(Trim(key)) = tempDrill
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function GetDrillKeyNumber(ByVal Index As Short, Optional ByVal IsAngularList As Boolean = False) As String
        If Not IsAngularList Then
            ' Index is zero-based into the table's current key order, unlike the 1-based
            ' collections above. An index outside 0 to Count - 1 makes the array access throw.
            Dim arrList(0 To DrillDiaListCol.Keys.Count - 1) As String
            DrillDiaListCol.Keys.CopyTo(arrList, 0)
            Return arrList(Index)
        Else
            Dim arrList(0 To AngularDrillDiaListCol.Keys.Count - 1) As String
            AngularDrillDiaListCol.Keys.CopyTo(arrList, 0)
            Return arrList(Index)
        End If

    End Function

    Public Function GetNumberofDrill() As Integer
        ' Counts the main table only.
        Return DrillDiaListCol.Keys.Count
    End Function

    Public Function GetDrillListKeys() As String()
        Dim str(0 To DrillDiaListCol.Keys.Count - 1) As String
        DrillDiaListCol.Keys.CopyTo(str, 0)
        Return str
    End Function

    Public Function RemoveDrill(ByVal key As String) As Boolean
        Try
            ' Any exception from Remove turns into False.
            DrillDiaListCol.Remove(key)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function RemoveAllDrills() As Boolean
        ' Clears the main table only; angular drills remain.
        DrillDiaListCol.Clear()
        Return True
    End Function

    Private Sub GetTransfermationAlong_YZ_Plane(ByRef X As Double, ByRef Y As Double, ByRef Z As Double)
        Dim tempX As Double
        Dim tempY As Double
        Dim tempZ As Double

        tempX = X
        ' Rotates the point 90 degrees about the X axis: the new Y is -Z and the new Z is Y.
        tempY = Y * Cos(PI / 2) - Z * Sin(PI / 2)
        tempZ = Y * Sin(PI / 2) + Z * Cos(PI / 2)

        ' Cos(PI / 2) is not exactly zero in floating point, so rounding to 6 decimals drops the
        ' tiny residue; (1, 2, 3) becomes (1, -3, 2).
        X = Math.Round(tempX, 6)
        Y = Math.Round(tempY, 6)
        Z = Math.Round(tempZ, 6)
    End Sub

    Public Function GetFlowTreeLength(ByVal NetName As String) As Short
        'purpose returns the tree length
        'input: netname
        'output: short

        Dim arrTree() As Net.NetTreeNode
        Dim Count As Short
        Try
            ' The trimmed net name is looked up in TreeNodeColl, and the stored entry is cast to a
            ' NetTreeNode array whose length is the result.
            If TreeNodeColl.Item(Trim(NetName)) IsNot Nothing Then
                ReDim Preserve arrTree(UBound(TreeNodeColl.Item(Trim(NetName)), 1))
                arrTree = CType(TreeNodeColl.Item(Trim(NetName)), Net.NetTreeNode())
                Count = arrTree.Length
            Else
                Count = 0
            End If
        Catch ex As Exception
            ' Any exception during lookup, cast or conversion to Short resets the VB Err object
            ' and yields 0, so a missing net and an empty tree both report 0.
            Err.Clear()
            Count = 0
        End Try
        GetFlowTreeLength = Count
    End Function

End Class
