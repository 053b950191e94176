' Manages the manifold's part lists: cavities, construction ports, mounting holes, emboss text and
' material cross-sections in 1-based Collections, plus a standard and an angular drill table keyed
' by string and per-net flow-tree arrays in TreeNodeColl. Each add or remove for cavities, ports,
' holes and emboss text also moves a matching counter field, so the counters stay right only if
' changes go through these methods. Most failures return False or an empty result and add a line
' to StrErrorMessage instead of throwing, so callers read that text after a failed call. Drill
' entries are read, changed and written back by key, while drill keys and values are handed out as
' 0-based arrays in the table's own enumeration order.
Option Strict Off
Option Explicit On

Imports System.Math
Imports VB = Microsoft.VisualBasic
Partial Public Class Manifold

#Region " Cavity "

    ''' <summary>
    ''' Scans CavityCollection from 1 and removes only the first cavity whose CavityID, as a string,
    ''' equals the argument, so a duplicate ID stays until another call. The loop bound is fixed
    ''' before the scan, which is safe only because it returns right after Remove. The cavity
    ''' counter drops by one with the entry.
    ''' </summary>
    Public Function RemoveCavityByCavityID(ByVal CavityID As String) As Boolean
        Dim I As Short
        Dim OOCavity As Cavity
        Dim NumberOfCavities As Short
        NumberOfCavities = CavityCollection.Count
        For I = 1 To NumberOfCavities Step 1
            OOCavity = CavityCollection(I)
            If CStr(OOCavity.CavityID) = CavityID Then
                CavityCollection.Remove(I)
                mvarNumberOfCavities = mvarNumberOfCavities - 1
                Return True
            End If
        Next I
        ' Messages pile up: an existing message gets a new line appended, so the text keeps every
        ' failure until some caller clears StrErrorMessage.
        If StrErrorMessage <> "" Then
            StrErrorMessage = StrErrorMessage & vbCrLf & "Cavity ID : " & CavityID & " does not exist"
        Else
            StrErrorMessage = "Cavity ID : " & CavityID & " does not exist"
        End If
        Return False
    End Function

    ''' <summary>
    ''' Same first-match removal as above, but matched on ComponentID, so one call removes at most
    ''' one cavity of that component.
    ''' </summary>
    Public Function RemoveCavityByComponentID(ByVal ComponentID As String) As Boolean
        Dim I As Short
        Dim OOCavity As Cavity
        Dim NumberOfCavities As Short

        NumberOfCavities = CavityCollection.Count
        For I = 1 To NumberOfCavities Step 1
            OOCavity = CavityCollection(I)
            If CStr(OOCavity.ComponentID) = ComponentID Then
                CavityCollection.Remove(I)
                mvarNumberOfCavities = mvarNumberOfCavities - 1
                Return True
            End If
        Next I
        If StrErrorMessage <> "" Then
            StrErrorMessage = StrErrorMessage & vbCrLf & "Component ID : " & ComponentID & " does not exist"
        Else
            StrErrorMessage = "Component ID : " & ComponentID & " does not exist"
        End If
        Return False
    End Function

    ''' <summary>
    ''' Puts a new empty Collection in place of the old one and zeroes the counter; a reference to
    ''' the old collection taken earlier still sees the old cavities.
    ''' </summary>
    Public Function RemoveAllCavities() As Boolean
        On Error GoTo ErrorHandler
        CavityCollection = Nothing
        CavityCollection = New Collection
        mvarNumberOfCavities = 0
        Return True
ErrorHandler:
        Return False
    End Function

#End Region

#Region " Construction Port "

    ''' <summary>
    ''' Index is 1-based; for 0 or a value above Count it records the error and leaves the
    ''' function's default result in place of a port.
    ''' </summary>
    Public Function GetConstructionPort(ByVal Index As Short) As Cavity
        If Index = 0 Or Index > ConstructionPortColl.Count Then
            If StrErrorMessage <> "" Then
                StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid Index :" & Index
            Else
                StrErrorMessage = "Invalid Index: " & Index
            End If
            Exit Function
        End If
        GetConstructionPort = ConstructionPortColl.Item(Index)
    End Function

    ''' <summary>
    ''' Appends with no duplicate check, so the same port object can be listed and counted twice.
    ''' </summary>
    Public Function AddConstructionPort(ByRef oConstPort As Cavity) As Boolean
        ConstructionPortColl.Add(oConstPort)
        mvarNoOfConstructionPorts = mvarNoOfConstructionPorts + 1
        Return True
    End Function

    ''' <summary>
    ''' Removes the first port whose CavityName equals the argument, then lowers the port counter;
    ''' on no match it records "&lt;name&gt; does not exist".
    ''' </summary>
    Public Function RemoveConstructionPortByName(ByVal CavityName As String) As Boolean
        Dim i As Short
        Dim ooConstructionPort As Cavity
        Dim NoofConstPort As Short

        NoofConstPort = ConstructionPortColl.Count

        For i = 1 To NoofConstPort Step 1
            ooConstructionPort = ConstructionPortColl.Item(i)
            If ooConstructionPort.CavityName = CavityName Then
                ConstructionPortColl.Remove(i)
                mvarNoOfConstructionPorts = mvarNoOfConstructionPorts - 1
                Return True
            End If
        Next i
        If StrErrorMessage <> "" Then
            StrErrorMessage = StrErrorMessage & vbCrLf & CavityName & " does not exist"
        Else
            StrErrorMessage = CavityName & " does not exist"
        End If
        Return False
    End Function

    ''' <summary>
    ''' Removes by 1-based position; every later port moves down one place, so indexes a caller
    ''' saved for those ports now point one too far.
    ''' </summary>
    Public Function RemoveConstructionPort(ByVal Index As Short) As Boolean

        If Index = 0 Or Index > ConstructionPortColl.Count Then
            If StrErrorMessage <> "" Then
                StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid Index: " & Index
            Else
                StrErrorMessage = "Invalid Index: " & Index
            End If
            Return False
        End If

        ConstructionPortColl.Remove(Index)
        mvarNoOfConstructionPorts = mvarNoOfConstructionPorts - 1

        Return True

    End Function

    Public Function RemoveAllConstructionPorts() As Boolean
        On Error GoTo ErrorHandler

        ' Uses the same reset as the cavity version: a fresh Collection and a zero counter.
        ConstructionPortColl = Nothing
        ConstructionPortColl = New Collection
        mvarNoOfConstructionPorts = 0
        Return True
ErrorHandler:
        Return False
    End Function

#End Region
#Region " Mounting Holes "

    ''' <summary>
    ''' The counter tracks holes, not entries: it grows by the entry's NoOfHoles, so entries of 4
    ''' and 2 holes give a counter of 6 while Count is 2.
    ''' </summary>
    Public Function AddMountingHoles(ByRef ooMountingHole As MountingHole)
        MountingHoleColl.Add(ooMountingHole)
        mvarNoOfMountingHoles = mvarNoOfMountingHoles + ooMountingHole.NoOfHoles
    End Function

    ''' <summary>
    ''' Fills a MountingHole value from the arguments and stores it, raising the counter by
    ''' NoOfHoles as AddMountingHoles does.
    ''' </summary>
    Public Sub AddMountingHole(ByRef oMountingHole As Cavity, ByVal IsThrough As Boolean, _
                                    ByVal NoOfHoles As Short, ByVal MinDist As Double, ByVal Unit As String)
        Dim oHole As MountingHole
        oHole.CCavity = oMountingHole
        oHole.IsThrough = IsThrough
        oHole.MinDist = MinDist
        oHole.NoOfHoles = NoOfHoles
        oHole.Unit = Unit
        MountingHoleColl.Add(oHole)
        mvarNoOfMountingHoles = mvarNoOfMountingHoles + oHole.NoOfHoles

    End Sub

    ''' <summary>
    ''' Returns the entry at a 1-based index; index 0 or above Count records an error and returns
    ''' the default value.
    ''' </summary>
    Public Function GetMountingHoles(ByVal mIndex As Short) As MountingHole
        If mIndex = 0 Or mIndex > MountingHoleColl.Count Then
            If StrErrorMessage <> "" Then
                StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid Index: " & mIndex
            Else
                StrErrorMessage = "Invalid Index: " & mIndex
            End If
            Exit Function
        End If
        GetMountingHoles = MountingHoleColl.Item(mIndex)
    End Function

    ''' <summary>
    ''' Keeps the hole counter right by subtracting the removed entry's NoOfHoles: with entries of 4
    ''' and 2 holes, removing index 1 takes the counter from 6 to 2.
    ''' </summary>
    Public Function RemoveMountingHole(ByVal mIndex As Short) As Boolean
        Dim lNoOfHoles As Integer
        If mIndex = 0 Or mIndex > MountingHoleColl.Count Then
            If StrErrorMessage <> "" Then
                StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid Index: " & mIndex
            Else
                StrErrorMessage = "Invalid Index: " & mIndex
            End If
            Return False
        End If

        ' The hole count must be read before Remove, because after it the index names a different
        ' entry or none.
        lNoOfHoles = MountingHoleColl.Item(mIndex).NoOfHoles

        MountingHoleColl.Remove(mIndex)

        mvarNoOfMountingHoles = mvarNoOfMountingHoles - lNoOfHoles
        Return True
    End Function

    Public Function RemoveAllMountingHoles() As Boolean
        On Error GoTo ErrorHandler

        ' Resets the hole counter to 0 along with the new empty collection.
        MountingHoleColl = Nothing
        MountingHoleColl = New Collection
        mvarNoOfMountingHoles = 0
        Return True
ErrorHandler:
        Return False
    End Function

#End Region

#Region "Emboss Text"

    ''' <summary>
    ''' Unlike the other getters this rejects any index below 1, negatives included, as well as
    ''' above Count, and returns Nothing for them.
    ''' </summary>
    Public Function GetEmbossText(ByVal Index As Short) As EmbossText
        If Index < 1 Or Index > mvarembossTextCollection.Count Then
            If StrErrorMessage <> "" Then
                StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid Index: " & Index
            Else
                StrErrorMessage = "Invalid Index: " & Index
            End If
            GetEmbossText = Nothing
            Exit Function
        End If
        GetEmbossText = mvarembossTextCollection.Item(Index)
    End Function

    ''' <summary>
    ''' Appends with no duplicate check and adds one to the emboss-text counter.
    ''' </summary>
    Public Function AddEmbossText(ByRef oEmbossText As EmbossText) As Boolean

        mvarembossTextCollection.Add(oEmbossText)
        mvarNumberOfEmbossText = mvarNumberOfEmbossText + 1
        Return True
    End Function

#End Region

#Region "GetFootPrint"

    ''' <summary>
    ''' Counts cavities whose stored FootPrintID equals the trimmed argument, skipping those whose
    ''' CavityType is "BH" or "LP" in any letter case. Example: types "bh", "LP" and "X" in one
    ''' footprint give 1. Only the argument is trimmed, not the stored ID.
    ''' </summary>
    Public Function NumberOfActiveCavitiesInFootprint(ByVal FootPrintID As String) As Integer
        Dim lCount As Integer
        Dim MyCavity As Cavity = New Cavity
        lCount = 0

        For Each MyCavity In CavityCollection
            If MyCavity.FootPrintID = Trim(FootPrintID) Then
                If Not (MyCavity.CavityType.ToUpper = "BH") And Not (MyCavity.CavityType.ToUpper = "LP") Then
                    lCount = lCount + 1
                End If
            End If
        Next

        NumberOfActiveCavitiesInFootprint = lCount
    End Function

    ''' <summary>
    ''' Builds a new FootPrintsCollection on every call, so the field always holds the latest
    ''' result. Earlier returned collections keep their own contents. With no match it records an
    ''' error and returns Nothing rather than an empty collection.
    ''' </summary>
    Public Function GetFootPrint(ByVal FootPrintID As String)

        Dim MyCavity As Cavity = New Cavity
        FootPrintsCollection = New Collection
        For Each MyCavity In CavityCollection

            If MyCavity.FootPrintID = Trim(FootPrintID) Then
                FootPrintsCollection.Add(MyCavity)
            End If

        Next
        If FootPrintsCollection.Count = 0 Then
            If StrErrorMessage <> "" Then
                StrErrorMessage = StrErrorMessage & vbCrLf & "FootPrint ID :" & FootPrintID & "does not exit"
            Else
                StrErrorMessage = "FootPrint ID :" & FootPrintID & "does not exit"
            End If
            Return Nothing
        End If
        Return FootPrintsCollection
    End Function

#End Region

#Region "DrillDiameter"

    ''' <summary>
    ''' Snaps a diameter to the standard drill table. A table value within 1e-6 is returned at once.
    ''' Otherwise the result is the largest table value strictly below the request, or the request
    ''' itself if none is below it. With a table of 3, 5 and 8: 6.2 gives 5, 5.0000004 gives 5, and
    ''' 2 gives 2. Diameters are stored as strings and reach the comparisons through late binding,
    ''' which turns them into numbers. ActualDiameter of 0 means no candidate yet.
    ''' </summary>
    Public Function GetNearestDrillDiameter(ByVal Diameter As Double) As Double
        Dim ActualDiameter As Double
        Dim oDrillDiameters() As Object
        Dim i As Integer
        ActualDiameter = 0
        oDrillDiameters = GetDrillDiameters()
        For i = 0 To oDrillDiameters.Length - 1
            If System.Math.Abs(Diameter - oDrillDiameters(i).Diameter) <= 1.0E-06 Then
                Return oDrillDiameters(i).Diameter
            Else
                If ActualDiameter = 0.0# Then
                    If Diameter > oDrillDiameters(i).Diameter Then
                        ActualDiameter = oDrillDiameters(i).Diameter
                    End If
                Else
                    If Diameter > oDrillDiameters(i).Diameter AndAlso ActualDiameter < oDrillDiameters(i).Diameter Then
                        ActualDiameter = oDrillDiameters(i).Diameter
                    End If
                End If
            End If
        Next i
        If ActualDiameter > 0.0# Then
            Return ActualDiameter
        Else
            Return Diameter
        End If
    End Function


    ''' <summary>
    ''' Stores a ready-made entry in the standard table only; the key is used as given, while the
    ''' getters trim the key they look up.
    ''' </summary>
    Public Function AddDrillInfo(ByVal key As String, ByRef oDrill As DrillInfo) As Boolean

        DrillDiaListCol.Add(key, oDrill)
        Return True
    End Function

    ''' <summary>
    ''' Builds a DrillInfo from string fields and files it in the angular table when IsAngularList
    ''' is True, otherwise in the standard one. Keys should be stored trimmed, since every getter
    ''' trims before looking up.
    ''' </summary>
    Public Function AddDrill(ByVal key As String, ByVal dia As String, ByVal Length As String, ByVal ToolCode As String, _
                                ByVal ToolName As String, ByVal ShankDiameter As String, Optional ByVal IsAngularList As Boolean = False) As Boolean

        Dim oDrill As DrillInfo

        oDrill.Diameter = dia
        oDrill.Length = Length
        oDrill.ToolCode = ToolCode
        oDrill.ToolName = ToolName
        oDrill.ShankDiameter = ShankDiameter
        If IsAngularList = False Then
            DrillDiaListCol.Add(key, oDrill)
        Else
            AngularDrillDiaListCol.Add(key, oDrill)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Copies every standard entry into a 0-based Object array sized from the key count; an empty
    ''' table gives an empty array. Order follows the table's enumeration.
    ''' </summary>
    Public Function GetDrillDiameters()
        Dim arrListValues(DrillDiaListCol.Keys.Count - 1) As Object

        DrillDiaListCol.Values.CopyTo(arrListValues, 0)

        Return arrListValues

    End Function

    ''' <summary>
    ''' The same copy, taken from the angular table.
    ''' </summary>
    Public Function GetAngularDrillDiameters()
        Dim arrListValues(AngularDrillDiaListCol.Keys.Count - 1) As Object

        AngularDrillDiaListCol.Values.CopyTo(arrListValues, 0)

        Return arrListValues
    End Function

    ''' <summary>
    ''' Any exception during lookup or conversion is caught, and 0 comes back as the string "0",
    ''' which callers cannot tell apart from a stored diameter of "0".
    ''' </summary>
    Public Function GetDrillDiameter(ByVal key As String, Optional ByVal IsAngularList As Boolean = False) As String
        Dim oDriInfo As DrillInfo
        Try
            If IsAngularList Then
                oDriInfo = AngularDrillDiaListCol(Trim(key))
            Else
                oDriInfo = DrillDiaListCol(Trim(key))
            End If
            Return oDriInfo.Diameter
        Catch s As System.Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Same lookup pattern as GetDrillDiameter, returning the Length field or "0" on failure.
    ''' </summary>
    Public Function GetDrillLength(ByVal key As String, Optional ByVal IsAngularList As Boolean = False) As String
        Dim oDriInfo As DrillInfo
        Try
            If IsAngularList Then
                oDriInfo = AngularDrillDiaListCol(Trim(key))
            Else
                oDriInfo = DrillDiaListCol(Trim(key))
            End If
            Return oDriInfo.Length
        Catch s As System.Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Same lookup pattern, returning ShankDiameter or "0" on failure.
    ''' </summary>
    Public Function GetShankDiameter(ByVal key As String, Optional ByVal IsAngularList As Boolean = False) As String
        Dim oDriInfo As DrillInfo
        Try
            If IsAngularList Then
                oDriInfo = AngularDrillDiaListCol(Trim(key))
            Else
                oDriInfo = DrillDiaListCol(Trim(key))
            End If
            Return oDriInfo.ShankDiameter
        Catch s As System.Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Works on the standard table only and, unlike the other setters, does not trim the key.
    ''' DrillInfo is filled without New elsewhere, so it is a value type and the changed copy must
    ''' be written back under the key.
    ''' </summary>
    Public Function SetShankDiameter(ByVal key As String, ByVal ShankDiameter As String) As Boolean
        Dim oDriInfo As DrillInfo
        Try
            oDriInfo = DrillDiaListCol(key)
            oDriInfo.ShankDiameter = ShankDiameter
            DrillDiaListCol(key) = oDriInfo
            Return True
        Catch s As System.Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Tool code and tool name getters return "" on failure rather than "0".
    ''' </summary>
    Public Function GetDrillToolCode(ByVal key As String, Optional ByVal IsAngularList As Boolean = False) As String
        Dim oDriInfo As DrillInfo
        Try
            If IsAngularList Then
                oDriInfo = AngularDrillDiaListCol(Trim(key))
            Else
                oDriInfo = DrillDiaListCol(Trim(key))
            End If
            Return oDriInfo.ToolCode
        Catch s As System.Exception
            Return ""
        End Try
    End Function

    Public Function GetDrillToolName(ByVal key As String, Optional ByVal IsAngularList As Boolean = False) As String
        Dim oDriInfo As DrillInfo
        Try
            If IsAngularList Then
                oDriInfo = AngularDrillDiaListCol(Trim(key))
            Else
                oDriInfo = DrillDiaListCol(Trim(key))
            End If
            Return oDriInfo.ToolName
        Catch s As System.Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Standard-table setters read the entry, change one field and store it back under the trimmed
    ''' key. They return False if any step throws.
    ''' </summary>
    Public Function SetDrillDiameter(ByVal key As String, ByVal dia As String) As Boolean
        Dim oDriInfo As DrillInfo
        Try
            oDriInfo = DrillDiaListCol(Trim(key))
            oDriInfo.Diameter = dia
            DrillDiaListCol(Trim(key)) = oDriInfo
            Return True
        Catch s As System.Exception
            Return False
        End Try
    End Function

    Public Function SetDrillLength(ByVal key As String, ByVal Length As String) As Boolean
        Dim oDriInfo As DrillInfo
        Try
            oDriInfo = DrillDiaListCol(Trim(key))
            oDriInfo.Length = Length
            DrillDiaListCol(Trim(key)) = oDriInfo
            Return True
        Catch s As System.Exception
            Return False
        End Try
    End Function

    Public Function SetDrillToolCode(ByVal key As String, ByVal ToolCode As String) As Boolean
        Dim oDriInfo As DrillInfo
        Try
            oDriInfo = DrillDiaListCol(Trim(key))
            oDriInfo.ToolCode = ToolCode
            DrillDiaListCol(Trim(key)) = oDriInfo
            Return True
        Catch s As System.Exception
            Return False
        End Try
    End Function

    Public Function SetDrillToolName(ByVal key As String, ByVal ToolName As String) As Boolean
        Dim oDriInfo As DrillInfo
        Try
            oDriInfo = DrillDiaListCol(Trim(key))
            oDriInfo.ToolName = ToolName
            DrillDiaListCol(Trim(key)) = oDriInfo
            Return True
        Catch s As System.Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Index is 0-based into the key list in enumeration order, unlike the 1-based collections
    ''' above. An index outside the array is not caught and throws.
    ''' </summary>
    Public Function GetDrillKeyNumber(ByVal Index As Short, Optional ByVal IsAngularList As Boolean = False) As String
        Dim strArray() As String
        If IsAngularList Then
            ReDim strArray(AngularDrillDiaListCol.Keys.Count - 1)
            AngularDrillDiaListCol.Keys.CopyTo(strArray, 0)
            Return strArray(Index)
        Else
            ReDim strArray(DrillDiaListCol.Keys.Count - 1)
            DrillDiaListCol.Keys.CopyTo(strArray, 0)
            Return strArray(Index)
        End If

    End Function

    ''' <summary>
    ''' Counts the standard table only; there is no count for the angular table.
    ''' </summary>
    Public Function GetNumberofDrill() As Integer
        Return DrillDiaListCol.Keys.Count
    End Function

    Public Function GetDrillListKeys() As String()
        Dim arrListKeys(DrillDiaListCol.Keys.Count - 1) As String
        DrillDiaListCol.Keys.CopyTo(arrListKeys, 0)
        Return arrListKeys
    End Function

    ''' <summary>
    ''' Returns False only if Remove throws.
    ''' </summary>
    Public Function RemoveDrill(ByVal key As String) As Boolean
        Try
            DrillDiaListCol.Remove(key)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Clears only the standard table; angular entries stay.
    ''' </summary>
    Public Function RemoveAllDrills() As Boolean
        DrillDiaListCol.Clear()
        Return True
    End Function

#End Region

#Region "Tree"

    ''' <summary>
    ''' Turns a point a quarter turn about the X axis, so (x, y, z) becomes (x, -z, y). For example,
    ''' (1, 2, 3) becomes (1, -3, 2). Y and Z are copied first because each new value needs both old
    ''' ones. Rounding to 6 places removes the tiny residue of Cos(PI / 2).
    ''' </summary>
    Private Sub GetTransfermationAlong_YZ_Plane(ByRef X As Double, ByRef Y As Double, ByRef Z As Double)
        Dim LocX As Double
        Dim LocY As Double
        Dim LocZ As Double
        LocX = X
        LocY = Y * Cos(PI / 2) - Z * Sin(PI / 2)
        LocZ = Y * Sin(PI / 2) + Z * Cos(PI / 2)
        X = Math.Round(LocX, 6)
        Y = Math.Round(LocY, 6)
        Z = Math.Round(LocZ, 6)
    End Sub

    ''' <summary>
    ''' TreeNodeColl maps a trimmed net name to an array of NetTreeNode. The result is the array's
    ''' element count, or 0 when the entry is Nothing or any exception occurs.
    ''' </summary>
    Public Function GetFlowTreeLength(ByVal NetName As String) As Short

        Dim oTreeNode() As Net.NetTreeNode

        Try
            If Not (TreeNodeColl(Trim(NetName)) Is Nothing) Then

                ReDim Preserve oTreeNode(UBound(TreeNodeColl.Item(Trim(NetName))))
                oTreeNode = TreeNodeColl.Item(Trim(NetName))
                GetFlowTreeLength = oTreeNode.Length
            Else
                GetFlowTreeLength = 0

            End If
        Catch expr As Exception
            Err.Clear()
            GetFlowTreeLength = 0
        End Try
    End Function

    ''' <summary>
    ''' TreeIndex is 0-based, so valid values run up to GetFlowTreeLength - 1. An index past the
    ''' end, or a net whose entry is Nothing, returns a default-valued node. Unlike
    ''' GetFlowTreeLength, lookup exceptions are not caught here.
    ''' </summary>
    Public Function GetFlowTreeNode(ByVal NetName As String, ByVal TreeIndex As Short) As Net.NetTreeNode

        Dim oTreeNode() As Net.NetTreeNode
        Dim BlankTreeNode As Net.NetTreeNode

        If Not (TreeNodeColl(Trim(NetName)) Is Nothing) Then
            ReDim Preserve oTreeNode(UBound(TreeNodeColl.Item(Trim(NetName))))

            oTreeNode = TreeNodeColl.Item(Trim(NetName))
            If TreeIndex > UBound(oTreeNode) Then
                Return BlankTreeNode
            End If
            GetFlowTreeNode = oTreeNode(TreeIndex)
        Else
            GetFlowTreeNode = BlankTreeNode
        End If
    End Function

#End Region

#Region " Material Cross section "

    ''' <summary>
    ''' Stores length as Side1 and width as Side2. No counter is kept for these, so
    ''' MaterialCollection.Count is the only count.
    ''' </summary>
    Public Function AddMaterialXSection(ByVal SizeL As Double, ByVal SizeW As Double) As Boolean
        Dim oMaterialXSection As MaterialXSection
        oMaterialXSection.Side1 = SizeL
        oMaterialXSection.Side2 = SizeW
        MaterialCollection.Add(oMaterialXSection)
        Return True
    End Function

    ''' <summary>
    ''' Index is ByRef, and for a Short, comparing with Nothing tests for 0. An index of 0 is
    ''' therefore changed to 1 in the caller's variable as well. An index above Count returns the
    ''' default value with no error message.
    ''' </summary>
    Function GetMaterialXSection(ByRef Index As Short) As MaterialXSection
        If Index = Nothing Then
            Index = 1
        End If
        If Index <= MaterialCollection.Count Then
            GetMaterialXSection = MaterialCollection(Index)
        End If
    End Function

    ''' <summary>
    ''' The same 0-to-1 rule, changing the caller's variable; an index above Count is ignored
    ''' silently.
    ''' </summary>
    Sub RemoveMaterialXSection(ByRef Index As Short)
        If Index = Nothing Then
            Index = 1
        End If
        If Index <= MaterialCollection.Count Then
            MaterialCollection.Remove(Index)
        End If
    End Sub

    ''' <summary>
    ''' Removes from the last item down so each index is still valid as the collection shrinks. The
    ''' same collection object is kept, unlike the other RemoveAll methods.
    ''' </summary>
    Sub RemoveAllMaterialXSections()
        Dim i As Short
        For i = MaterialCollection.Count To 1 Step -1
            MaterialCollection.Remove(i)

        Next
    End Sub

#End Region

End Class
