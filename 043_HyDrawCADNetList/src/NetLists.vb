Imports Autodesk.AutoCAD.Windows

''' <summary>
''' Ordered collection of nets; the order matters to UpdateNetNameWithOldName, which treats earlier
''' nets as "above" later ones. Items are stored as Object in the underlying List, so member calls
''' such as OldName and ElementCount are resolved at run time.
''' </summary>
Public Class NetLists
    Inherits System.Collections.CollectionBase

    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Returns Nothing for any index while the collection is empty. Once it holds items, an
    ''' out-of-range index throws through the underlying list.
    ''' </summary>
    Default Public Property Item(ByVal index As Integer) As NetList
        Get
            If Me.Count > 0 Then
                Return CType(List.Item(index), NetList)
            Else
                Return Nothing
            End If

        End Get
        Set(ByVal Value As NetList)
            List.Item(index) = Value
        End Set
    End Property
    ''' <summary>
    ''' The getter returns the first net whose NetName equals the given name, or Nothing. The setter
    ''' replaces every net with that name.
    ''' </summary>
    Default Public Property Item(ByVal NetName As String) As NetList
        Get
            Dim varItem As NetList
            For Each varItem In List
                If varItem.NetName = NetName Then
                    Return varItem
                End If
            Next
            Return Nothing
        End Get
        Set(ByVal Value As NetList)

            Dim iCtr As Integer
            For iCtr = 0 To List.Count - 1
                If List.Item(iCtr).NetName = NetName Then
                    Me.List.Item(iCtr) = Value
                End If
            Next
        End Set
    End Property


    ''' <summary>
    ''' Gives a net back its earlier name only when it is the largest of all nets that share that
    ''' OldName. For each net, it scans the others with the same OldName and records the highest
    ''' ElementCount. Because of the &lt;= test, a tie keeps the later index.
    ''' </summary>
    Public Sub UpdateNetNameWithOldName()
        ' loop thru each item in the collection
        Dim iCtr As Integer
        For iCtr = 0 To List.Count - 1

            ' retrieve the old name
            Dim strOldName As String = List(iCtr).OldName

            ' Starts at zero, so a net with no namesakes and at least one element always counts as
            ' the largest.
            Dim iHighestNoOfUnits As Integer = 0
            Dim iIndexNext As Integer
            Dim iIndexHighestNoOfUnits As Integer = 0
            For iIndexNext = 0 To List.Count - 1

                If iIndexNext <> iCtr Then

                    If List(iIndexNext).OldName = strOldName Then

                        If iHighestNoOfUnits <= List(iIndexNext).ElementCount Then
                            iHighestNoOfUnits = CType(List(iIndexNext).ElementCount, Integer)
                            iIndexHighestNoOfUnits = iIndexNext
                        End If
                    End If
                End If
            Next

            ' if tbe element count of this net is > the net with the highest no of
            ' elements then this is the highest net
            If List(iCtr).ElementCount > iHighestNoOfUnits Then
                ' then do not change the netname unless the old name is empty
                If List(iCtr).OldName.trim <> String.Empty Then
                    ' if the old net name is not used by another net above
                    If IsNetNameUsedAbove(iCtr - 1, List(iCtr).OldName) = False Then
                        ' Reset the net names below of the respective net with the highest
                        ' no of elements
                        Dim strNewName As String = List(iCtr).NetName
                        ' Takes the old name back. The first net below that already carries this
                        ' name is then handed this net's former name, so the two names are swapped
                        ' and no duplicate is created.
                        List(iCtr).NetName = List(iCtr).OldName
                        ResetNetNameIfUsedBelow(iCtr + 1, List(iCtr).OldName, strNewName)
                    End If
                End If
            ElseIf List(iCtr).ElementCount = iHighestNoOfUnits Then
                ' On a tie, the rename goes only to the net that comes after the last tied rival.
                ' In the end, the last net in list order among the largest ones wins the old name.
                If iIndexHighestNoOfUnits < iCtr Then
                    ' then do not change the netname unless the old name is empty
                    If List(iCtr).OldName.trim <> String.Empty Then
                        ' if the old net name is not used by another net above
                        If IsNetNameUsedAbove(iCtr - 1, List(iCtr).OldName) = False Then
                            ' Reset the net names below of the respective net with the highest
                            ' no of elements
                            Dim strNewName As String = List(iCtr).NetName
                            List(iCtr).NetName = List(iCtr).OldName
                            ResetNetNameIfUsedBelow(iCtr + 1, List(iCtr).OldName, strNewName)
                        End If
                    End If
                End If
            End If

        Next
    End Sub

    ''' <summary>
    ''' Renames only the first net at or after StartIndex whose name equals oldName. A StartIndex
    ''' past the end does nothing.
    ''' </summary>
    Private Sub ResetNetNameIfUsedBelow(ByVal StartIndex As Integer, ByVal oldName As String, ByVal NewName As String)


        If StartIndex < List.Count Then
            Dim iCtr As Integer
            For iCtr = StartIndex To List.Count - 1
                If List(iCtr).NetName = oldName Then
                    List(iCtr).NetName = NewName
                    Exit For
                End If
            Next

        End If

    End Sub

    ''' <summary>
    ''' Checks the nets from index 0 to EndIndex inclusive. An EndIndex of -1, as happens for the
    ''' first net, means nothing is above it, so the result is False.
    ''' </summary>
    Private Function IsNetNameUsedAbove(ByVal EndIndex As Integer, ByVal NetName As String) As Boolean
        If EndIndex >= 0 Then


            Dim iCtr As Integer
            For iCtr = 0 To EndIndex
                If List(iCtr).NetName = NetName Then

                    Return True
                End If
            Next
            Return False
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Appends the net without checking whether its name is already in use. ConatinsNet can be used
    ''' to test for that first.
    ''' </summary>
    Public Sub AddNet(ByVal Item As NetList)
        List.Add(Item)
    End Sub

    ''' <summary>
    ''' Removes the net by object identity. The underlying CollectionBase throws ArgumentException
    ''' when the net is not in the collection.
    ''' </summary>
    Public Sub RemoveNet(ByVal Item As NetList)
        List.Remove(Item)
    End Sub

    Public Function ConatinsNet(ByVal NetName As String) As Boolean
        Dim varItem As NetList
        For Each varItem In List
            If varItem.NetName = NetName Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Sub AddNetAt(ByVal Item As NetList, ByVal index As Integer)
        Me.List.Insert(index, Item)
    End Sub

    ''' <summary>
    ''' Leaves OldName as Nothing. UpdateNetNameWithOldName calls Trim on OldName for a net that
    ''' reaches a rename check, so a net created here should have OldName set before that method
    ''' runs.
    ''' </summary>
    Public Function AddNewNet(ByVal NetName As String) As NetList
        Dim varItem As New NetList
        varItem.NetName = NetName
        List.Add(varItem)
        Return varItem
    End Function

    Public Function AddNewNet(ByVal NetName As String, ByVal OldName As String) As NetList
        Dim varItem As New NetList
        varItem.NetName = NetName
        varItem.OldName = OldName
        List.Add(varItem)
        Return varItem
    End Function

    Public ReadOnly Property NetCount() As Integer
        Get
            Return Me.List.Count
        End Get
    End Property

End Class


''' <summary>
''' One net, holding its connected port elements in insertion order together with its current name,
''' the name it had before (OldName), pressure and unit text, and an error flag.
''' </summary>
Public Class NetList


    Inherits System.Collections.CollectionBase

    Private mvarNetName As String
    Private mvarNetPressure As String
    Private mvarNetUnit As String
    Private mvarOldName As String
    ''' <summary>
    ''' False unless something sets ErrorInNet.
    ''' </summary>
    Private mvarError As Boolean = False


    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Returns Nothing while the net has no elements, and throws for a bad index otherwise.
    ''' </summary>
    Default Public Property Item(ByVal index As Integer) As NetElement
        Get
            If Me.Count > 0 Then
                Return CType(List.Item(index), NetElement)
            Else
                Return Nothing
            End If

        End Get
        Set(ByVal Value As NetElement)
            List.Item(index) = Value
        End Set
    End Property

    Public Sub AddElement(ByVal Item As NetElement)
        List.Add(Item)
    End Sub

    Public Sub AddElementAt(ByVal index As Integer, ByVal item As NetElement)
        List.Insert(index, item)

    End Sub
    Public Property NetName() As String
        Get
            Return mvarNetName
        End Get
        Set(ByVal Value As String)
            mvarNetName = Value
        End Set
    End Property

    Public Property NetPressure() As String
        Get
            Return mvarNetPressure
        End Get
        Set(ByVal Value As String)
            mvarNetPressure = Value
        End Set
    End Property

    Public Property NetUnit() As String
        Get
            Return mvarNetUnit
        End Get
        Set(ByVal Value As String)
            mvarNetUnit = Value
        End Set
    End Property
    Public Property OldName() As String
        Get
            Return mvarOldName
        End Get
        Set(ByVal Value As String)
            mvarOldName = Value
        End Set
    End Property

    Public Property ErrorInNet() As Boolean
        Get
            Return mvarError
        End Get
        Set(ByVal Value As Boolean)
            mvarError = Value
        End Set
    End Property
    ''' <summary>
    ''' Used by UpdateNetNameWithOldName to decide which net sharing an OldName is the largest.
    ''' </summary>
    Public ReadOnly Property ElementCount() As Integer
        Get
            Return Me.List.Count
        End Get
    End Property

    ''' <summary>
    ''' Builds a comma-separated line of the net's ports and skips connector elements. External port
    ''' symbols print only their DisplayID, and so does an ORIFICE group element with a blank port
    ''' name. Every other element prints as DisplayID-PortName. For example, a valve V1 port P, an
    ''' external port P2 and an orifice OR1 give "V1-P, P2, OR1".
    ''' </summary>
    Public ReadOnly Property NetListString() As String
        Get
            Dim CtrItem As Integer
            Dim returnString As String = String.Empty
            For CtrItem = 0 To Me.Count - 1
                If Not Me.Item(CtrItem).IsConnectorElement Then
                    If returnString = String.Empty Then
                        If Me.Item(CtrItem).IsExternalPortSymbol Then
                            returnString = Me.Item(CtrItem).DisplayID.ToString
                        ElseIf Me.Item(CtrItem).ComponentTypeGroup.ToUpper.Equals("ORIFICE") And Me.Item(CtrItem).PortName = "" Then
                            returnString = Me.Item(CtrItem).DisplayID()
                        Else
                            returnString = Me.Item(CtrItem).DisplayID() & "-" & Me.Item(CtrItem).PortName()
                        End If
                    Else
                        If Me.Item(CtrItem).IsExternalPortSymbol Then
                            returnString = returnString & ", " & Me.Item(CtrItem).DisplayID
                        ElseIf Me.Item(CtrItem).ComponentTypeGroup.ToUpper.Equals("ORIFICE") And Me.Item(CtrItem).PortName = "" Then
                            returnString = returnString & ", " & Me.Item(CtrItem).DisplayID()
                        Else
                            returnString = returnString & ", " & Me.Item(CtrItem).DisplayID() & "-" & Me.Item(CtrItem).PortName()
                        End If

                    End If
                End If
            Next
            Return returnString
        End Get
    End Property
End Class

''' <summary>
''' One component port within a net. String fields start as String.Empty, so comparisons in
''' NetListString and the symbol checks work on a fresh element.
''' </summary>
Public Class NetElement

    Private mvarItemID As String = String.Empty
    Private mvrShapeName As String = String.Empty
    Private mvarIsConnector As Boolean = False
    Private mvarPortName As String = String.Empty
    Private mvarPorInternaltName As String = String.Empty
    Private mvarPortID As Long
    Private mvarComponentType As String = String.Empty
    Private mvarComponentGroup As String = String.Empty
    Private mvarDisplayItemID As String = String.Empty
    Private mvarComponentHandle As String = String.Empty
    Private mvarConnIDentity As String = String.Empty
    Private mvarObjectID As Autodesk.AutoCAD.DatabaseServices.ObjectId


    ''' <summary>
    ''' Compares the component type to "Port" by upper-casing both sides in en-US, so "port" and
    ''' "PORT" also match.
    ''' </summary>
    Public ReadOnly Property IsExternalPortSymbol() As Boolean
        Get
            Dim myUSCultureInfo As New System.Globalization.CultureInfo("en-US")
            If Me.mvarComponentType.ToUpper(myUSCultureInfo) = "Port".ToUpper(myUSCultureInfo) Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    ''' <summary>
    ''' When ComponentTypeGroup is non-empty, only the group is checked and the type is ignored.
    ''' Contains is case-sensitive. For example, group "Valves" with type "Slipin cartridge" gives
    ''' False.
    ''' </summary>
    Public ReadOnly Property IsSlipInCartridgeSymbol() As Boolean
        Get
            ' slipin
            If Me.mvarComponentGroup <> String.Empty Then
                If Me.mvarComponentGroup.Contains("Slipin") = True Or Me.mvarComponentGroup.Contains("Slip-in") = True Then
                    Return True
                Else
                    Return False
                End If
            Else

                If Me.mvarComponentType.Contains("Slipin") = True Or Me.mvarComponentType.Contains("Slip-in") = True Then
                    Return True
                Else
                    Return False
                End If
            End If
        End Get
    End Property
    Public Property ComponentType() As String
        Get
            Return mvarComponentType
        End Get
        Set(ByVal Value As String)
            mvarComponentType = Value

        End Set
    End Property
    Public Property ComponentTypeGroup() As String
        Get
            Return mvarComponentGroup
        End Get
        Set(ByVal Value As String)
            mvarComponentGroup = Value

        End Set
    End Property
    Public Property PortID() As Long
        Get
            Return mvarPortID
        End Get
        Set(ByVal Value As Long)
            mvarPortID = Value

        End Set
    End Property
    Public Property IsConnectorElement() As Boolean
        Get
            Return mvarIsConnector
        End Get
        Set(ByVal Value As Boolean)
            mvarIsConnector = Value

        End Set
    End Property

    Public Property PortName() As String
        Get
            Return mvarPortName
        End Get
        Set(ByVal Value As String)
            mvarPortName = Value

        End Set
    End Property
    Public Property PortInternalName() As String
        Get
            Return mvarPorInternaltName
        End Get
        Set(ByVal Value As String)
            mvarPorInternaltName = Value

        End Set
    End Property

    ''' <summary>
    ''' Falls back to ItemID when no display ID is set. Assigning String.Empty therefore restores
    ''' the ItemID.
    ''' </summary>
    Public Property DisplayID() As String
        Get
            If Me.mvarDisplayItemID <> String.Empty Then
                Return mvarDisplayItemID
            Else
                Return mvarItemID
            End If
        End Get
        Set(ByVal Value As String)
            mvarDisplayItemID = Value

        End Set
    End Property
    Public Property ItemID() As String
        Get
            Return mvarItemID
        End Get
        Set(ByVal Value As String)
            mvarItemID = Value

        End Set
    End Property

    Public Property ShapeName() As String
        Get
            Return mvrShapeName
        End Get
        Set(ByVal Value As String)
            mvrShapeName = Value
        End Set
    End Property

    Public Property ComponentHandle() As String
        Get
            Return mvarComponentHandle
        End Get
        Set(ByVal Value As String)
            mvarComponentHandle = Value
        End Set
    End Property
    Public Property ConnIdentity() As String
        Get
            Return mvarConnIDentity
        End Get
        Set(ByVal Value As String)
            mvarConnIDentity = Value
        End Set
    End Property


    ''' <summary>
    ''' Links the element back to its drawing entity in the AutoCAD database.
    ''' </summary>
    Public Property ObjectID() As Autodesk.AutoCAD.DatabaseServices.ObjectId
        Get
            Return mvarObjectID

        End Get
        Set(ByVal value As Autodesk.AutoCAD.DatabaseServices.ObjectId)
            mvarObjectID = value
        End Set
    End Property

End Class
