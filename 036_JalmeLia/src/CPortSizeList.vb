Option Explicit On
''' <summary>
''' Holds a list of port sizes as parallel arrays, one per attribute, where element i of every array
''' belongs to the same port. Slot 0 is never filled by AddItem, so items run from 1 to Count. The
''' scalar properties read and write the item at the current Index, so a caller either calls
''' AddItem, which moves Index to the new slot, or sets Index before reading.
''' </summary>
<System.Runtime.InteropServices.ProgIdAttribute("CPortSizeList_NET.CPortSizeList")> Public Class CPortSizeList

	''local variable(s) to hold property value(s)
	Private mvarCount As Integer 'local copy
	''' <summary>
	''' Cursor shared by every property accessor. Nothing checks it against Count, so an index
	''' outside 0..Count raises IndexOutOfRangeException from the array access.
	''' </summary>
	Private mvarIndex As Integer 'local copy
	Private mvarID() As Integer
	Private mvarPortSize() As String
	Private mvarDescription() As String
	Private mvarPortType() As String
	Private mvarMaxPressurePSI() As String
	Private mvarPressureMaxFlowGPM() As String
	Private mvarReturnMaxFlowGPM() As String
	Private mvarCavityFootprintName() As String
	Private mvarMounting() As String
	Private mvarNominalID() As String
	Private mvarWithOring() As Boolean
	Private mvarWithThroughBoltHoles() As Boolean

    ''' <summary>
    ''' Appends an empty item. Count grows by one and each array is grown with ReDim Preserve to an
    ''' upper bound equal to the new Count, keeping earlier items. Index then points at the new
    ''' slot, so the property assignments that follow fill it. For example, the third call makes
    ''' Count 3, gives every array length 4, and sets Index to 3.
    ''' </summary>
    Friend Sub AddItem()

		mvarCount = mvarCount + 1

		mvarIndex = mvarCount

		ReDim Preserve mvarID(mvarCount)
        ReDim Preserve mvarPortSize(mvarCount)
        ReDim Preserve mvarDescription(mvarCount)
        ReDim Preserve mvarPortType(mvarCount)
        ReDim Preserve mvarMaxPressurePSI(mvarCount)
        ReDim Preserve mvarPressureMaxFlowGPM(mvarCount)
        ReDim Preserve mvarReturnMaxFlowGPM(mvarCount)
        ReDim Preserve mvarCavityFootprintName(mvarCount)
        ReDim Preserve mvarMounting(mvarCount)
        ReDim Preserve mvarNominalID(mvarCount)
        ' The first call here also creates the Mounting, NominalID, WithOring and
        ' WithThroughBoltHoles arrays, which the constructor does not allocate.
        ReDim Preserve mvarWithOring(mvarCount)
        ReDim Preserve mvarWithThroughBoltHoles(mvarCount)

    End Sub

	Public Property WithThroughBoltHoles() As Boolean
		Get
			Return mvarWithThroughBoltHoles(mvarIndex)
		End Get
		Set(ByVal Value As Boolean)
			mvarWithThroughBoltHoles(mvarIndex) = Value
		End Set
	End Property

	Public Property WithOring() As Boolean
		Get
			Return mvarWithOring(mvarIndex)
		End Get
		Set(ByVal Value As Boolean)
			mvarWithOring(mvarIndex) = Value
		End Set
	End Property

    Public Property NominalID() As String
        Get
            Return mvarNominalID(mvarIndex)
        End Get
        Set(ByVal Value As String)
            mvarNominalID(mvarIndex) = Value
        End Set
    End Property

    Public Property Mounting() As String
        Get
            Return mvarMounting(mvarIndex)
        End Get
        Set(ByVal Value As String)
            mvarMounting(mvarIndex) = Value
        End Set
    End Property

    Public Property CavityFootprintName() As String
        Get
            Return mvarCavityFootprintName(mvarIndex)
        End Get
        Set(ByVal Value As String)
            mvarCavityFootprintName(mvarIndex) = Value
        End Set
    End Property

    Public Property ReturnMaxFlowGPM() As String
        Get
            Return mvarReturnMaxFlowGPM(mvarIndex)
        End Get
        Set(ByVal Value As String)
            mvarReturnMaxFlowGPM(mvarIndex) = Value
        End Set
    End Property

    Public Property PressureMaxFlowGPM() As String
        Get
            Return mvarPressureMaxFlowGPM(mvarIndex)
        End Get
        Set(ByVal Value As String)
            mvarPressureMaxFlowGPM(mvarIndex) = Value
        End Set
    End Property

    Public Property MaxPressurePSI() As String
        Get
            Return mvarMaxPressurePSI(mvarIndex)
        End Get
        Set(ByVal Value As String)
            mvarMaxPressurePSI(mvarIndex) = Value
        End Set
    End Property

    Public Property PortType() As String
        Get
            Return mvarPortType(mvarIndex)
        End Get
        Set(ByVal Value As String)
            mvarPortType(mvarIndex) = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return mvarDescription(mvarIndex)
        End Get
        Set(ByVal Value As String)
            mvarDescription(mvarIndex) = Value
        End Set
    End Property

    Public Property PortSize() As String
        Get
            Return mvarPortSize(mvarIndex)
        End Get
        Set(ByVal Value As String)
            mvarPortSize(mvarIndex) = Value
        End Set
    End Property

	Public Property ID() As Integer
		Get
			Return mvarID(mvarIndex)
		End Get
		Set(ByVal Value As Integer)
			mvarID(mvarIndex) = Value
		End Set
	End Property

	''' <summary>
	''' Setting Index selects which item all the other properties act on.
	''' </summary>
	Public Property Index() As Integer
		Get
			Return (mvarIndex)
		End Get
		Set(ByVal Value As Integer)
			mvarIndex = Value
		End Set
	End Property

	Public ReadOnly Property Count() As Integer
		Get
			Count = mvarCount
		End Get
	End Property

    ''' <summary>
    ''' Starts an empty list: Count is 0 and each array listed here is sized to the single unused
    ''' slot 0.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        mvarCount = 0

        ReDim mvarID(mvarCount)
        ReDim mvarPortSize(mvarCount)
        ReDim mvarDescription(mvarCount)
        ReDim mvarPortType(mvarCount)
        ReDim mvarMaxPressurePSI(mvarCount)
        ReDim mvarPressureMaxFlowGPM(mvarCount)
        ReDim mvarReturnMaxFlowGPM(mvarCount)
        ReDim mvarCavityFootprintName(mvarCount)
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

	''' <summary>
	''' Exchange sort over items 1..Count. Each position j is compared with every later k, and the
	''' two items swap when j's pressure-line flow is larger, so after pass j position j holds the
	''' smallest remaining flow. For flows 10, 5, 7 the first pass gives 5, 10, 7 and the second
	''' gives 5, 7, 10.
	''' </summary>
	Public Sub SortAscOnFlow()
		'-->To sort in ascending order on the basis of Flow

		Dim j, k As Integer
		Dim sTemp As String
		Dim iTemp As Integer
		Dim bTemp As Boolean

		For j = 1 To mvarCount
			For k = j + 1 To mvarCount
				' Flows are stored as text and converted with CDbl on every comparison, so each
				' item must hold a number in the current culture's format or the sort throws.
				If CDbl(mvarPressureMaxFlowGPM(j)) > CDbl(mvarPressureMaxFlowGPM(k)) Then
					sTemp = String.Empty
					iTemp = 0
					'--Switch IDs
					iTemp = mvarID(j)
					mvarID(j) = mvarID(k)
					mvarID(k) = iTemp
					'--Switch Possize
					sTemp = mvarPortSize(j)
					mvarPortSize(j) = mvarPortSize(k)
					mvarPortSize(k) = sTemp
					'--Switch Description
					sTemp = mvarDescription(j)
					mvarDescription(j) = mvarDescription(k)
					mvarDescription(k) = sTemp
					'--Switch Porttype
					sTemp = mvarPortType(j)
					mvarPortType(j) = mvarPortType(k)
					mvarPortType(k) = sTemp
					'--Switch MaxpressurePSI
                    sTemp = mvarMaxPressurePSI(j)
                    mvarMaxPressurePSI(j) = mvarMaxPressurePSI(k)
                    mvarMaxPressurePSI(k) = sTemp
					'--Switch PressureMaxFlowGPM
					sTemp = mvarPressureMaxFlowGPM(j)
					mvarPressureMaxFlowGPM(j) = mvarPressureMaxFlowGPM(k)
					mvarPressureMaxFlowGPM(k) = sTemp
					'--Switch ReturnMaxFlowGPM
					sTemp = mvarReturnMaxFlowGPM(j)
					mvarReturnMaxFlowGPM(j) = mvarReturnMaxFlowGPM(k)
					mvarReturnMaxFlowGPM(k) = sTemp
					'--Switch Cavity Footprint Name
					sTemp = mvarCavityFootprintName(j)
					mvarCavityFootprintName(j) = mvarCavityFootprintName(k)
					mvarCavityFootprintName(k) = sTemp
					'--Switch Mounting
					sTemp = mvarMounting(j)
					mvarMounting(j) = mvarMounting(k)
					mvarMounting(k) = sTemp
					'--Switch NominalID
					sTemp = mvarNominalID(j)
					mvarNominalID(j) = mvarNominalID(k)
					mvarNominalID(k) = sTemp
					'--Switch WithOring
					bTemp = mvarWithOring(j)
					mvarWithOring(j) = mvarWithOring(k)
					mvarWithOring(k) = bTemp
					'--Switch WithThroughBoltHoles
					bTemp = mvarWithThroughBoltHoles(j)
					mvarWithThroughBoltHoles(j) = mvarWithThroughBoltHoles(k)
					mvarWithThroughBoltHoles(k) = bTemp
				End If
			Next
		Next
	End Sub

	''' <summary>
	''' Default property returning the first item, in current order, whose maximum flow for the
	''' chosen line is at least Flow. Pressure lines compare PressureMaxFlowGPM and other lines
	''' compare ReturnMaxFlowGPM. After SortAscOnFlow, a pressure line with flows 5, 7, 10 and Flow
	''' 6 gets 2. When no item qualifies the loop ends without an assignment and 0, the unused slot,
	''' is returned.
	''' </summary>
	Default Public ReadOnly Property DefaultPortIndex(ByVal Pressureline As Boolean, ByVal Flow As Double) As Integer
		Get
			' This local shadows the Count property inside the getter.
			Dim Count As Integer
			For Count = 1 To mvarCount
				If Pressureline = True Then
					If CDbl(mvarPressureMaxFlowGPM(Count)) >= Flow Then
						DefaultPortIndex = Count
						Exit For
					End If
				Else
					If CDbl(mvarReturnMaxFlowGPM(Count)) >= Flow Then
						DefaultPortIndex = Count
						Exit For
					End If
				End If
			Next
		End Get
	End Property
End Class
