' Holds a cavity's machining and geometry data as text fields and fixed arrays, with named
' properties over single array elements so that a caller can reach, say, port 3's depth by name.
' Step and port counts are worked out from the stored text with Val unless a caller sets a count,
' which then wins until a negative value is set. The drill is the last counted circle, so every
' drill read or write depends on the step count at that moment. XML serialisation skips the
' two-dimensional O-ring table and the named wrappers, and the O-ring data travels through
' ORingRows as "|"-joined rows.
Imports System.Xml.Serialization
Imports SolidWorks.Interop.sldworks

Partial Public Class CCavityStructure

    ''' <summary>A machining step added to the cavity (an orifice merged into it): the circle it is made on.</summary>
    Public Structure AddedOperation
        ''' <summary>
        ''' -1 marks a placeholder: GetAddedOperation returns one for an index out of range, and
        ''' SetAddedOperation pads the list with them.
        ''' </summary>
        Public StepIndex As Integer
        Public Dia As String
        Public Depth As String
        Public Angle As String
    End Structure

    ''' <summary>
    ''' Each text field starts as "" rather than Nothing, so a reader gets an empty string, and Val
    ''' reads it as 0.
    ''' </summary>
    Public AddedOrificeData As String = ""
    Public CavityIDMachining As String = ""
    Public CavityVersion As String = ""
    Public ComponentID As String = ""
    Public FaceLocation As String = ""
    Public FootPrintOEMName As String = ""
    Public InsertionDepth As String = ""
    Public LibraryName As String = ""
    Public MaxLSDepth As String = ""
    Public MaxPressure As String = ""
    Public OffsetDistance As String = ""
    Public PlugHeadHeight As String = ""
    Public PlugPort As String = ""
    Public Step0Angle As String = ""
    Public Step0Depth As String = ""
    Public Step0Dia As String = ""
    Public ThreadCircle As String = ""
    Public ThreadCircle1 As String = ""
    Public ThreadClass As String = ""
    Public ThreadClass1 As String = ""
    Public ThreadPitch As String = ""
    Public ThreadPitch1 As String = ""
    Public ThreadSize As String = ""
    Public ThreadSize1 As String = ""
    Public IsBuiltInUC As Boolean
    Public IsDimensionedFromThisCav As Boolean
    ''' <summary>
    ''' Kept apart from AddedOperations.Count; GetAddedOperation and SetAddedOperation bound and
    ''' grow the list by its Count and leave this number as it is.
    ''' </summary>
    Public NoOfAddedOperation As Integer
    ''' <summary>Machining steps 1 to 28 (operation, tool, diameter, depth).</summary>
    Public MachineOperation(28) As String
    ''' <summary>
    ''' Like MachineOperation, each of these arrays has indices 0 to 28, because a VB array bound is
    ''' the last index; the Set methods below write any index in that range, and the named
    ''' properties use 1 and 2.
    ''' </summary>
    Public MachineTool(28) As String
    Public MachineDia(28) As String
    Public MachineDepth(28) As String
    ''' <summary>
    ''' Indices 0 to 6; ports are numbered from 1, as in PortDepth and PortDiameter when
    ''' NumberofPorts reads them.
    ''' </summary>
    Public PortConnectingCavity(6) As String
    ''' <summary>
    ''' Position k-1 holds added operation k, and gaps are filled with StepIndex -1 placeholders.
    ''' </summary>
    Public AddedOperations As New List(Of AddedOperation)
    ''' <summary>O-ring grooves 1 to 10: cavity diameter, depth and width.</summary>
    <XmlIgnore> Public ORingData(10, 2) As String

    ''' <summary>The O-ring grooves as rows for the string form (a two-dimensional array can't be serialised).</summary>
    Public Property ORingRows() As String()
        Get
            ' Eleven rows, 0 to 10, including row 0, which no ORingN property reaches; a row of
            ' three Nothing cells comes out as "||", since Nothing joins as empty.
            Dim arrRows(10) As String
            For i As Integer = 0 To 10
                arrRows(i) = ORingData(i, 0) & "|" & ORingData(i, 1) & "|" & ORingData(i, 2)
            Next
            Return arrRows
        End Get
        Set(ByVal value As String())
            ' Takes at most 11 rows; a shorter array leaves the later rows as they were, and rows
            ' past 10 are ignored.
            For i As Integer = 0 To Math.Min(10, value.Length - 1)
                ' Appending "||" ensures at least three parts: "12.5|2" becomes "12.5|2||", which
                ' splits into 12.5, 2, "" and "", so a missing width reads as empty; a fourth or
                ' later part is dropped.
                Dim arrParts() As String = (value(i) & "||").Split("|"c)
                ORingData(i, 0) = arrParts(0) : ORingData(i, 1) = arrParts(1) : ORingData(i, 2) = arrParts(2)
            Next
        End Set
    End Property

    ''' <summary>
    ''' -1 means no count was set, and the getters then derive the count from the data.
    ''' </summary>
    Private nStepsGiven As Integer = -1
    Private nPortsGiven As Integer = -1

    ''' <summary>Circles with a diameter, unless the number was given.</summary>
    <XmlIgnore> Public Property NumberOfSteps() As Integer
        Get
            ' A count set through the property wins, even 0; setting a negative value returns to
            ' the derived count.
            If nStepsGiven >= 0 Then Return nStepsGiven
            ' Val reads the leading number, so "", plain text and "0" don't count: diameters "20",
            ' "12", "" and "0" give 2 steps.
            Return CircleDia.Count(Function(s) Val(s) > 0)
        End Get
        Set(ByVal value As Integer)
            nStepsGiven = value
        End Set
    End Property

    ''' <summary>Ports with a diameter or a depth, unless the number was given.</summary>
    <XmlIgnore> Public Property NumberofPorts() As Integer
        Get
            If nPortsGiven >= 0 Then Return nPortsGiven
            Dim nCount As Integer = 0
            ' Only ports 1 to 6 are counted, and index 0 is not looked at; a port counts when
            ' either value is above zero, so depth "15" with diameter "" counts.
            For i As Integer = 1 To 6
                If Val(PortDiameter(i)) > 0 OrElse Val(PortDepth(i)) > 0 Then nCount += 1
            Next
            Return nCount
        End Get
        Set(ByVal value As Integer)
            nPortsGiven = value
        End Set
    End Property

    ''' <summary>The drill is the last circle with a diameter.</summary>
    Public Function GetDrillDia() As String
        ' The index is the count minus one, which is the last filled circle only when the circles
        ' with a diameter run from 0 without a gap: diameters in 0, 1 and 2 give 3 steps and
        ' circle 2. With no steps it falls back to circle 0.
        Return CircleDia(Math.Max(0, NumberOfSteps - 1))
    End Function

    ''' <summary>The drill's depth; "0" when there is no drill (a footprint's own structure), as its callers take it as a number.</summary>
    Public Function GetDrillDepth() As String
        ' Unlike GetDrillDia, which reads circle 0 when there are no steps, this returns the
        ' literal "0".
        If NumberOfSteps = 0 Then Return "0"
        Return CircleDepth(NumberOfSteps - 1)
    End Function

    Public Sub SetDrillDia(ByVal strValue As String)
        ' With no steps this writes circle 0, and a diameter above zero there then makes
        ' NumberOfSteps 1, unless a count was set.
        CircleDia(Math.Max(0, NumberOfSteps - 1)) = strValue
    End Sub

    Public Sub SetDrillDepth(ByVal strValue As String)
        ' The index is worked out anew from the current step count, so an earlier SetDrillDia can
        ' move it: with 3 steps, SetDrillDia("0") empties circle 2, the count drops to 2, and this
        ' then writes circle 1.
        CircleDepth(Math.Max(0, NumberOfSteps - 1)) = strValue
    End Sub

    Public Sub SetMachineOperation(ByVal nIndex As Integer, ByVal strValue As String)
        ' No range check here: nIndex must be 0 to 28, or the array access throws; the three
        ' setters below follow the same rule.
        MachineOperation(nIndex) = strValue
    End Sub

    Public Sub SetMachineTool(ByVal nIndex As Integer, ByVal strValue As String)
        MachineTool(nIndex) = strValue
    End Sub

    Public Sub SetMachineDia(ByVal nIndex As Integer, ByVal strValue As String)
        MachineDia(nIndex) = strValue
    End Sub

    Public Sub SetMachineDepth(ByVal nIndex As Integer, ByVal strValue As String)
        MachineDepth(nIndex) = strValue
    End Sub

    Public Sub SetPortConnectingCavity(ByVal nPort As Integer, ByVal strValue As String)
        ' nPort must be 0 to 6.
        PortConnectingCavity(nPort) = strValue
    End Sub

    ''' <summary>The added operation nIndex (from 1); StepIndex -1 when there is none.</summary>
    Public Function GetAddedOperation(ByVal nIndex As Integer) As AddedOperation
        ' Index 1 maps to list position 0; 0, negatives and indices past the end all give a
        ' placeholder rather than an exception.
        If nIndex < 1 OrElse nIndex > AddedOperations.Count Then Return New AddedOperation With {.StepIndex = -1}
        Return AddedOperations(nIndex - 1)
    End Function

    Public Sub SetAddedOperation(ByVal nIndex As Integer, ByVal oOperation As AddedOperation)
        ' Pads with placeholders so that position nIndex-1 exists: with one operation stored,
        ' setting index 3 adds two placeholders and then replaces the second one. nIndex must be
        ' at least 1.
        Do While AddedOperations.Count < nIndex
            AddedOperations.Add(New AddedOperation With {.StepIndex = -1})
        Loop
        ' AddedOperation is a structure, so the list keeps a copy, and changing oOperation
        ' afterwards leaves the stored one as it is.
        AddedOperations(nIndex - 1) = oOperation
    End Sub

    Public Sub SetCavityCenterModelCord(ByVal oPoint As MathPoint)
        ' Clone gives the structure its own array, separate from the one ArrayData returned.
        CavityCenter = CType(oPoint.ArrayData, Double()).Clone()
    End Sub

    ''' <summary>The centre (x, y, z in metres); Nothing when unknown.</summary>
    Public Function GetCavityCenterModelCord() As Double()
        ' Returns the stored array itself, not a copy, so a caller that changes its elements
        ' changes the structure's centre.
        Return CavityCenter
    End Function

    Public Sub SetCavityAxis(ByVal oVector As MathVector)
        ' The axis is kept as its own copy, like the centre.
        CavityAxis = CType(oVector.ArrayData, Double()).Clone()
    End Sub

    Public Function GetCavityAxis() As Double()
        Return CavityAxis
    End Function

    ''' <summary>The axis or centre as an array; False when unknown.</summary>
    Public Function GetCavityAxis(ByRef vAxis As Object) As Boolean
        ' For callers that pass an Object by reference; vAxis gets Nothing and the result is False
        ' when no axis has been set.
        vAxis = CavityAxis
        Return CavityAxis IsNot Nothing
    End Function

    ''' <summary>
    ''' Same pattern as GetCavityAxis: Nothing and False until SetCavityCenterModelCord has run.
    ''' </summary>
    Public Function GetCavityCenterModelCord(ByRef vCenter As Object) As Boolean
        vCenter = CavityCenter
        Return CavityCenter IsNot Nothing
    End Function

    ''' <summary>
    ''' Each named property reads and writes one element of its array, so it and the indexed element
    ''' are always the same value; XmlIgnore leaves these wrappers out of the XML form.
    ''' </summary>
    <XmlIgnore> Public Property Circle0Dia() As String
        Get
            Return CircleDia(0)
        End Get
        Set(ByVal value As String)
            CircleDia(0) = value
        End Set
    End Property
    <XmlIgnore> Public Property Circle0Depth() As String
        Get
            Return CircleDepth(0)
        End Get
        Set(ByVal value As String)
            CircleDepth(0) = value
        End Set
    End Property
    <XmlIgnore> Public Property Circle0Angle() As String
        Get
            Return CircleAngle(0)
        End Get
        Set(ByVal value As String)
            CircleAngle(0) = value
        End Set
    End Property
    <XmlIgnore> Public Property Circle1Dia() As String
        Get
            Return CircleDia(1)
        End Get
        Set(ByVal value As String)
            CircleDia(1) = value
        End Set
    End Property
    <XmlIgnore> Public Property Circle1Depth() As String
        Get
            Return CircleDepth(1)
        End Get
        Set(ByVal value As String)
            CircleDepth(1) = value
        End Set
    End Property
    <XmlIgnore> Public Property Circle1Angle() As String
        Get
            Return CircleAngle(1)
        End Get
        Set(ByVal value As String)
            CircleAngle(1) = value
        End Set
    End Property
    ''' <summary>
    ''' Circle index 12, read by name in the same way as circles 0 and 1.
    ''' </summary>
    <XmlIgnore> Public Property Circle12Dia() As String
        Get
            Return CircleDia(12)
        End Get
        Set(ByVal value As String)
            CircleDia(12) = value
        End Set
    End Property
    <XmlIgnore> Public Property Circle12Depth() As String
        Get
            Return CircleDepth(12)
        End Get
        Set(ByVal value As String)
            CircleDepth(12) = value
        End Set
    End Property
    <XmlIgnore> Public Property Circle12Angle() As String
        Get
            Return CircleAngle(12)
        End Get
        Set(ByVal value As String)
            CircleAngle(12) = value
        End Set
    End Property
    ''' <summary>
    ''' Port properties use indices 1 to 6 as given, and element 0 of the port arrays has no named
    ''' property.
    ''' </summary>
    <XmlIgnore> Public Property Port1Depth() As String
        Get
            Return PortDepth(1)
        End Get
        Set(ByVal value As String)
            PortDepth(1) = value
        End Set
    End Property
    <XmlIgnore> Public Property Port1Diameter() As String
        Get
            Return PortDiameter(1)
        End Get
        Set(ByVal value As String)
            PortDiameter(1) = value
        End Set
    End Property
    <XmlIgnore> Public Property Port1NetName() As String
        Get
            Return PortNetName(1)
        End Get
        Set(ByVal value As String)
            PortNetName(1) = value
        End Set
    End Property
    <XmlIgnore> Public Property Port2Depth() As String
        Get
            Return PortDepth(2)
        End Get
        Set(ByVal value As String)
            PortDepth(2) = value
        End Set
    End Property
    <XmlIgnore> Public Property Port2Diameter() As String
        Get
            Return PortDiameter(2)
        End Get
        Set(ByVal value As String)
            PortDiameter(2) = value
        End Set
    End Property
    <XmlIgnore> Public Property Port2NetName() As String
        Get
            Return PortNetName(2)
        End Get
        Set(ByVal value As String)
            PortNetName(2) = value
        End Set
    End Property
    <XmlIgnore> Public Property Port3Depth() As String
        Get
            Return PortDepth(3)
        End Get
        Set(ByVal value As String)
            PortDepth(3) = value
        End Set
    End Property
    <XmlIgnore> Public Property Port3Diameter() As String
        Get
            Return PortDiameter(3)
        End Get
        Set(ByVal value As String)
            PortDiameter(3) = value
        End Set
    End Property
    <XmlIgnore> Public Property Port3NetName() As String
        Get
            Return PortNetName(3)
        End Get
        Set(ByVal value As String)
            PortNetName(3) = value
        End Set
    End Property
    <XmlIgnore> Public Property Port4Depth() As String
        Get
            Return PortDepth(4)
        End Get
        Set(ByVal value As String)
            PortDepth(4) = value
        End Set
    End Property
    <XmlIgnore> Public Property Port4Diameter() As String
        Get
            Return PortDiameter(4)
        End Get
        Set(ByVal value As String)
            PortDiameter(4) = value
        End Set
    End Property
    <XmlIgnore> Public Property Port4NetName() As String
        Get
            Return PortNetName(4)
        End Get
        Set(ByVal value As String)
            PortNetName(4) = value
        End Set
    End Property
    <XmlIgnore> Public Property Port5Depth() As String
        Get
            Return PortDepth(5)
        End Get
        Set(ByVal value As String)
            PortDepth(5) = value
        End Set
    End Property
    <XmlIgnore> Public Property Port5Diameter() As String
        Get
            Return PortDiameter(5)
        End Get
        Set(ByVal value As String)
            PortDiameter(5) = value
        End Set
    End Property
    <XmlIgnore> Public Property Port5NetName() As String
        Get
            Return PortNetName(5)
        End Get
        Set(ByVal value As String)
            PortNetName(5) = value
        End Set
    End Property
    <XmlIgnore> Public Property Port6Depth() As String
        Get
            Return PortDepth(6)
        End Get
        Set(ByVal value As String)
            PortDepth(6) = value
        End Set
    End Property
    <XmlIgnore> Public Property Port6Diameter() As String
        Get
            Return PortDiameter(6)
        End Get
        Set(ByVal value As String)
            PortDiameter(6) = value
        End Set
    End Property
    <XmlIgnore> Public Property Port6NetName() As String
        Get
            Return PortNetName(6)
        End Get
        Set(ByVal value As String)
            PortNetName(6) = value
        End Set
    End Property
    ''' <summary>
    ''' Machine steps 1 and 2 of the 0-to-28 arrays; the arrays themselves carry no XmlIgnore, so in
    ''' XML these values appear through the arrays.
    ''' </summary>
    <XmlIgnore> Public Property MachineDepth1() As String
        Get
            Return MachineDepth(1)
        End Get
        Set(ByVal value As String)
            MachineDepth(1) = value
        End Set
    End Property
    <XmlIgnore> Public Property MachineDia1() As String
        Get
            Return MachineDia(1)
        End Get
        Set(ByVal value As String)
            MachineDia(1) = value
        End Set
    End Property
    <XmlIgnore> Public Property MachineOperation1() As String
        Get
            Return MachineOperation(1)
        End Get
        Set(ByVal value As String)
            MachineOperation(1) = value
        End Set
    End Property
    <XmlIgnore> Public Property MachineTool1() As String
        Get
            Return MachineTool(1)
        End Get
        Set(ByVal value As String)
            MachineTool(1) = value
        End Set
    End Property
    <XmlIgnore> Public Property MachineDepth2() As String
        Get
            Return MachineDepth(2)
        End Get
        Set(ByVal value As String)
            MachineDepth(2) = value
        End Set
    End Property
    <XmlIgnore> Public Property MachineDia2() As String
        Get
            Return MachineDia(2)
        End Get
        Set(ByVal value As String)
            MachineDia(2) = value
        End Set
    End Property
    <XmlIgnore> Public Property MachineOperation2() As String
        Get
            Return MachineOperation(2)
        End Get
        Set(ByVal value As String)
            MachineOperation(2) = value
        End Set
    End Property
    <XmlIgnore> Public Property MachineTool2() As String
        Get
            Return MachineTool(2)
        End Get
        Set(ByVal value As String)
            MachineTool(2) = value
        End Set
    End Property
    ''' <summary>
    ''' ORingN reaches row N of ORingData, with columns 0, 1 and 2 for cavity diameter, depth and
    ''' width; ORingRows joins the same cells for XML.
    ''' </summary>
    <XmlIgnore> Public Property ORing1CavityDia() As String
        Get
            Return ORingData(1, 0)
        End Get
        Set(ByVal value As String)
            ORingData(1, 0) = value
        End Set
    End Property
    <XmlIgnore> Public Property ORing1Depth() As String
        Get
            Return ORingData(1, 1)
        End Get
        Set(ByVal value As String)
            ORingData(1, 1) = value
        End Set
    End Property
    <XmlIgnore> Public Property ORing1Width() As String
        Get
            Return ORingData(1, 2)
        End Get
        Set(ByVal value As String)
            ORingData(1, 2) = value
        End Set
    End Property
    <XmlIgnore> Public Property ORing2CavityDia() As String
        Get
            Return ORingData(2, 0)
        End Get
        Set(ByVal value As String)
            ORingData(2, 0) = value
        End Set
    End Property
    <XmlIgnore> Public Property ORing2Depth() As String
        Get
            Return ORingData(2, 1)
        End Get
        Set(ByVal value As String)
            ORingData(2, 1) = value
        End Set
    End Property
    <XmlIgnore> Public Property ORing2Width() As String
        Get
            Return ORingData(2, 2)
        End Get
        Set(ByVal value As String)
            ORingData(2, 2) = value
        End Set
    End Property
    <XmlIgnore> Public Property ORing3CavityDia() As String
        Get
            Return ORingData(3, 0)
        End Get
        Set(ByVal value As String)
            ORingData(3, 0) = value
        End Set
    End Property
    <XmlIgnore> Public Property ORing3Depth() As String
        Get
            Return ORingData(3, 1)
        End Get
        Set(ByVal value As String)
            ORingData(3, 1) = value
        End Set
    End Property
    <XmlIgnore> Public Property ORing3Width() As String
        Get
            Return ORingData(3, 2)
        End Get
        Set(ByVal value As String)
            ORingData(3, 2) = value
        End Set
    End Property
    <XmlIgnore> Public Property ORing4CavityDia() As String
        Get
            Return ORingData(4, 0)
        End Get
        Set(ByVal value As String)
            ORingData(4, 0) = value
        End Set
    End Property
    <XmlIgnore> Public Property ORing4Depth() As String
        Get
            Return ORingData(4, 1)
        End Get
        Set(ByVal value As String)
            ORingData(4, 1) = value
        End Set
    End Property
    <XmlIgnore> Public Property ORing4Width() As String
        Get
            Return ORingData(4, 2)
        End Get
        Set(ByVal value As String)
            ORingData(4, 2) = value
        End Set
    End Property
    <XmlIgnore> Public Property ORing5CavityDia() As String
        Get
            Return ORingData(5, 0)
        End Get
        Set(ByVal value As String)
            ORingData(5, 0) = value
        End Set
    End Property
    <XmlIgnore> Public Property ORing5Depth() As String
        Get
            Return ORingData(5, 1)
        End Get
        Set(ByVal value As String)
            ORingData(5, 1) = value
        End Set
    End Property
    <XmlIgnore> Public Property ORing5Width() As String
        Get
            Return ORingData(5, 2)
        End Get
        Set(ByVal value As String)
            ORingData(5, 2) = value
        End Set
    End Property
    <XmlIgnore> Public Property ORing6CavityDia() As String
        Get
            Return ORingData(6, 0)
        End Get
        Set(ByVal value As String)
            ORingData(6, 0) = value
        End Set
    End Property
    <XmlIgnore> Public Property ORing6Depth() As String
        Get
            Return ORingData(6, 1)
        End Get
        Set(ByVal value As String)
            ORingData(6, 1) = value
        End Set
    End Property
    <XmlIgnore> Public Property ORing6Width() As String
        Get
            Return ORingData(6, 2)
        End Get
        Set(ByVal value As String)
            ORingData(6, 2) = value
        End Set
    End Property
    <XmlIgnore> Public Property ORing7CavityDia() As String
        Get
            Return ORingData(7, 0)
        End Get
        Set(ByVal value As String)
            ORingData(7, 0) = value
        End Set
    End Property
    <XmlIgnore> Public Property ORing7Depth() As String
        Get
            Return ORingData(7, 1)
        End Get
        Set(ByVal value As String)
            ORingData(7, 1) = value
        End Set
    End Property
    <XmlIgnore> Public Property ORing7Width() As String
        Get
            Return ORingData(7, 2)
        End Get
        Set(ByVal value As String)
            ORingData(7, 2) = value
        End Set
    End Property
    <XmlIgnore> Public Property ORing8CavityDia() As String
        Get
            Return ORingData(8, 0)
        End Get
        Set(ByVal value As String)
            ORingData(8, 0) = value
        End Set
    End Property
    <XmlIgnore> Public Property ORing8Depth() As String
        Get
            Return ORingData(8, 1)
        End Get
        Set(ByVal value As String)
            ORingData(8, 1) = value
        End Set
    End Property
    <XmlIgnore> Public Property ORing8Width() As String
        Get
            Return ORingData(8, 2)
        End Get
        Set(ByVal value As String)
            ORingData(8, 2) = value
        End Set
    End Property
    <XmlIgnore> Public Property ORing9CavityDia() As String
        Get
            Return ORingData(9, 0)
        End Get
        Set(ByVal value As String)
            ORingData(9, 0) = value
        End Set
    End Property
    <XmlIgnore> Public Property ORing9Depth() As String
        Get
            Return ORingData(9, 1)
        End Get
        Set(ByVal value As String)
            ORingData(9, 1) = value
        End Set
    End Property
    <XmlIgnore> Public Property ORing9Width() As String
        Get
            Return ORingData(9, 2)
        End Get
        Set(ByVal value As String)
            ORingData(9, 2) = value
        End Set
    End Property
    ''' <summary>
    ''' Row 10 is the last row of ORingData and the last row that ORingRows writes and reads.
    ''' </summary>
    <XmlIgnore> Public Property ORing10CavityDia() As String
        Get
            Return ORingData(10, 0)
        End Get
        Set(ByVal value As String)
            ORingData(10, 0) = value
        End Set
    End Property
    <XmlIgnore> Public Property ORing10Depth() As String
        Get
            Return ORingData(10, 1)
        End Get
        Set(ByVal value As String)
            ORingData(10, 1) = value
        End Set
    End Property
    <XmlIgnore> Public Property ORing10Width() As String
        Get
            Return ORingData(10, 2)
        End Get
        Set(ByVal value As String)
            ORingData(10, 2) = value
        End Set
    End Property
End Class
