' Holds a cavity's geometry, machining, identity and port-size values as properties over private
' mvar fields, and most of these properties simply store and return text without parsing it. A few
' getters compute their result instead. For a sun cavity, MaxLSDepth adds the evaluated depth of
' circle 0 to that of circle LSCircleNumber. OffsetDistance subtracts LSDepth from MaxLSDepth, and
' Free5 returns OffsetDistance for a sun cavity, so reading Free5 runs that whole chain. Free3
' forwards to LSDepth, Free6 and the construction-port flag each set the other, and FootPrintID
' falls back to CavityID. Port hole sizes are held per index 1 to 6 in two separate orderings;
' setters report a bad index through StrErrorMessage and getters return Nothing for it. Option
' Strict Off lets the computed getters mix strings and numbers through implicit conversion.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Math

Partial Public Class Cavity


    ''' <summary>
    ''' Each O-ring value is kept exactly as set, with no conversion or range check. Whether it is
    ''' numeric is left to the code that reads it.
    ''' </summary>
    Public Property ORing9CavityDia() As String
        Get
            ORing9CavityDia = mvarORing9CavityDia
        End Get
        Set(ByVal Value As String)
            mvarORing9CavityDia = Value
        End Set
    End Property


    Public Property ORing8Width() As String
        Get
            ORing8Width = mvarORing8Width
        End Get
        Set(ByVal Value As String)
            mvarORing8Width = Value
        End Set
    End Property


    Public Property ORing8Depth() As String
        Get
            ORing8Depth = mvarORing8Depth
        End Get
        Set(ByVal Value As String)
            mvarORing8Depth = Value
        End Set
    End Property


    ''' <summary>
    ''' The Width, Depth and CavityDia slots of one O-ring index are independent fields. Clearing
    ''' one slot leaves the other two as they were, so a caller removing a groove has to clear all
    ''' three.
    ''' </summary>
    Public Property ORing8CavityDia() As String
        Get
            ORing8CavityDia = mvarORing8CavityDia
        End Get
        Set(ByVal Value As String)
            mvarORing8CavityDia = Value
        End Set
    End Property


    Public Property ORing7Width() As String
        Get
            ORing7Width = mvarORing7Width
        End Get
        Set(ByVal Value As String)
            mvarORing7Width = Value
        End Set
    End Property


    Public Property ORing7Depth() As String
        Get
            ORing7Depth = mvarORing7Depth
        End Get
        Set(ByVal Value As String)
            mvarORing7Depth = Value
        End Set
    End Property


    Public Property ORing7CavityDia() As String
        Get
            ORing7CavityDia = mvarORing7CavityDia
        End Get
        Set(ByVal Value As String)
            mvarORing7CavityDia = Value
        End Set
    End Property


    Public Property ORing6Width() As String
        Get
            ORing6Width = mvarORing6Width
        End Get
        Set(ByVal Value As String)
            mvarORing6Width = Value
        End Set
    End Property


    Public Property ORing6Depth() As String
        Get
            ORing6Depth = mvarORing6Depth
        End Get
        Set(ByVal Value As String)
            mvarORing6Depth = Value
        End Set
    End Property


    Public Property ORing6CavityDia() As String
        Get
            ORing6CavityDia = mvarORing6CavityDia
        End Get
        Set(ByVal Value As String)
            mvarORing6CavityDia = Value
        End Set
    End Property


    Public Property ORing5Width() As String
        Get
            ORing5Width = mvarORing5Width
        End Get
        Set(ByVal Value As String)
            mvarORing5Width = Value
        End Set
    End Property


    Public Property ORing5Depth() As String
        Get
            ORing5Depth = mvarORing5Depth
        End Get
        Set(ByVal Value As String)
            mvarORing5Depth = Value
        End Set
    End Property


    Public Property ORing5CavityDia() As String
        Get
            ORing5CavityDia = mvarORing5CavityDia
        End Get
        Set(ByVal Value As String)
            mvarORing5CavityDia = Value
        End Set
    End Property


    Public Property ORing4Width() As String
        Get
            ORing4Width = mvarORing4Width
        End Get
        Set(ByVal Value As String)
            mvarORing4Width = Value
        End Set
    End Property


    Public Property ORing4Depth() As String
        Get
            ORing4Depth = mvarORing4Depth
        End Get
        Set(ByVal Value As String)
            mvarORing4Depth = Value
        End Set
    End Property


    Public Property ORing4CavityDia() As String
        Get
            ORing4CavityDia = mvarORing4CavityDia
        End Get
        Set(ByVal Value As String)
            mvarORing4CavityDia = Value
        End Set
    End Property


    Public Property ORing3Width() As String
        Get
            ORing3Width = mvarORing3Width
        End Get
        Set(ByVal Value As String)
            mvarORing3Width = Value
        End Set
    End Property


    Public Property ORing3Depth() As String
        Get
            ORing3Depth = mvarORing3Depth
        End Get
        Set(ByVal Value As String)
            mvarORing3Depth = Value
        End Set
    End Property


    Public Property ORing3CavityDia() As String
        Get
            ORing3CavityDia = mvarORing3CavityDia
        End Get
        Set(ByVal Value As String)
            mvarORing3CavityDia = Value
        End Set
    End Property


    Public Property ORing2Width() As String
        Get
            ORing2Width = mvarORing2Width
        End Get
        Set(ByVal Value As String)
            mvarORing2Width = Value
        End Set
    End Property


    Public Property ORing2Depth() As String
        Get
            ORing2Depth = mvarORing2Depth
        End Get
        Set(ByVal Value As String)
            mvarORing2Depth = Value
        End Set
    End Property


    Public Property ORing2CavityDia() As String
        Get
            ORing2CavityDia = mvarORing2CavityDia
        End Get
        Set(ByVal Value As String)
            mvarORing2CavityDia = Value
        End Set
    End Property


    Public Property ORing1Width() As String
        Get
            ORing1Width = mvarORing1Width
        End Get
        Set(ByVal Value As String)
            mvarORing1Width = Value
        End Set
    End Property


    Public Property ORing1Depth() As String
        Get
            ORing1Depth = mvarORing1Depth
        End Get
        Set(ByVal Value As String)
            mvarORing1Depth = Value
        End Set
    End Property


    Public Property ORing1CavityDia() As String
        Get
            ORing1CavityDia = mvarORing1CavityDia
        End Get
        Set(ByVal Value As String)
            mvarORing1CavityDia = Value
        End Set
    End Property


    ''' <summary>
    ''' O-ring 10 follows the same three-slot pattern as the lower indexes. Nothing here ties one
    ''' index to another, so setting O-ring 10 never changes O-ring 1.
    ''' </summary>
    Public Property ORing10Width() As String
        Get
            ORing10Width = mvarORing10Width
        End Get
        Set(ByVal Value As String)
            mvarORing10Width = Value
        End Set
    End Property


    Public Property ORing10Depth() As String
        Get
            ORing10Depth = mvarORing10Depth
        End Get
        Set(ByVal Value As String)
            mvarORing10Depth = Value
        End Set
    End Property


    Public Property ORing10CavityDia() As String
        Get
            ORing10CavityDia = mvarORing10CavityDia
        End Get
        Set(ByVal Value As String)
            mvarORing10CavityDia = Value
        End Set
    End Property


    ''' <summary>
    ''' The pressure is held as text with no unit or numeric check. Any comparison against a number
    ''' relies on the caller converting it.
    ''' </summary>
    Public Property MaxPressure() As String
        Get
            MaxPressure = mvarMaxPressure
        End Get
        Set(ByVal Value As String)
            mvarMaxPressure = Value
        End Set
    End Property


    ''' <summary>
    ''' This is a separate field from Circle12Dia. Setting one does not change the other, and
    ''' nothing here keeps them in step.
    ''' </summary>
    Public Property MaxCircle12Dia() As String
        Get
            MaxCircle12Dia = mvarMaxCircle12Dia
        End Get
        Set(ByVal Value As String)
            mvarMaxCircle12Dia = Value
        End Set
    End Property


    ''' <summary>
    ''' The machining steps are spread over four parallel groups, MachineTool, MachineOperation,
    ''' MachineDia and MachineDepth, each indexed 1 to 7. Only the shared index ties a step
    ''' together, so a step is complete only when the caller has set the same index in all four
    ''' groups.
    ''' </summary>
    Public Property MachineTool7() As String
        Get
            MachineTool7 = mvarMachineTool7
        End Get
        Set(ByVal Value As String)
            mvarMachineTool7 = Value
        End Set
    End Property


    Public Property MachineTool6() As String
        Get
            MachineTool6 = mvarMachineTool6
        End Get
        Set(ByVal Value As String)
            mvarMachineTool6 = Value
        End Set
    End Property


    Public Property MachineTool5() As String
        Get
            MachineTool5 = mvarMachineTool5
        End Get
        Set(ByVal Value As String)
            mvarMachineTool5 = Value
        End Set
    End Property


    Public Property MachineTool4() As String
        Get
            MachineTool4 = mvarMachineTool4
        End Get
        Set(ByVal Value As String)
            mvarMachineTool4 = Value
        End Set
    End Property


    Public Property MachineTool3() As String
        Get
            MachineTool3 = mvarMachineTool3
        End Get
        Set(ByVal Value As String)
            mvarMachineTool3 = Value
        End Set
    End Property


    Public Property MachineTool2() As String
        Get
            MachineTool2 = mvarMachineTool2
        End Get
        Set(ByVal Value As String)
            mvarMachineTool2 = Value
        End Set
    End Property


    Public Property MachineTool1() As String
        Get
            MachineTool1 = mvarMachineTool1
        End Get
        Set(ByVal Value As String)
            mvarMachineTool1 = Value
        End Set
    End Property


    ''' <summary>
    ''' Operation n belongs with MachineTool n, MachineDia n and MachineDepth n by index alone.
    ''' Setting it does not touch the other three groups.
    ''' </summary>
    Public Property MachineOperation7() As String
        Get
            MachineOperation7 = mvarMachineOperation7
        End Get
        Set(ByVal Value As String)
            mvarMachineOperation7 = Value
        End Set
    End Property


    Public Property MachineOperation6() As String
        Get
            MachineOperation6 = mvarMachineOperation6
        End Get
        Set(ByVal Value As String)
            mvarMachineOperation6 = Value
        End Set
    End Property


    Public Property MachineOperation5() As String
        Get
            MachineOperation5 = mvarMachineOperation5
        End Get
        Set(ByVal Value As String)
            mvarMachineOperation5 = Value
        End Set
    End Property


    Public Property MachineOperation4() As String
        Get
            MachineOperation4 = mvarMachineOperation4
        End Get
        Set(ByVal Value As String)
            mvarMachineOperation4 = Value
        End Set
    End Property


    Public Property MachineOperation3() As String
        Get
            MachineOperation3 = mvarMachineOperation3
        End Get
        Set(ByVal Value As String)
            mvarMachineOperation3 = Value
        End Set
    End Property


    Public Property MachineOperation2() As String
        Get
            MachineOperation2 = mvarMachineOperation2
        End Get
        Set(ByVal Value As String)
            mvarMachineOperation2 = Value
        End Set
    End Property


    Public Property MachineOperation1() As String
        Get
            MachineOperation1 = mvarMachineOperation1
        End Get
        Set(ByVal Value As String)
            mvarMachineOperation1 = Value
        End Set
    End Property


    ''' <summary>
    ''' Machining diameters are kept as text, unlike MaxLSDepth, which is a Double computed on read.
    ''' </summary>
    Public Property MachineDia7() As String
        Get
            MachineDia7 = mvarMachineDia7
        End Get
        Set(ByVal Value As String)
            mvarMachineDia7 = Value
        End Set
    End Property


    Public Property MachineDia6() As String
        Get
            MachineDia6 = mvarMachineDia6
        End Get
        Set(ByVal Value As String)
            mvarMachineDia6 = Value
        End Set
    End Property


    Public Property MachineDia5() As String
        Get
            MachineDia5 = mvarMachineDia5
        End Get
        Set(ByVal Value As String)
            mvarMachineDia5 = Value
        End Set
    End Property


    Public Property MachineDia4() As String
        Get
            MachineDia4 = mvarMachineDia4
        End Get
        Set(ByVal Value As String)
            mvarMachineDia4 = Value
        End Set
    End Property


    Public Property MachineDia3() As String
        Get
            MachineDia3 = mvarMachineDia3
        End Get
        Set(ByVal Value As String)
            mvarMachineDia3 = Value
        End Set
    End Property


    Public Property MachineDia2() As String
        Get
            MachineDia2 = mvarMachineDia2
        End Get
        Set(ByVal Value As String)
            mvarMachineDia2 = Value
        End Set
    End Property


    Public Property MachineDia1() As String
        Get
            MachineDia1 = mvarMachineDia1
        End Get
        Set(ByVal Value As String)
            mvarMachineDia1 = Value
        End Set
    End Property


    ''' <summary>
    ''' Machining depths are plain stored text. They play no part in MaxLSDepth or OffsetDistance,
    ''' which draw on circle depths and LSDepth instead.
    ''' </summary>
    Public Property MachineDepth7() As String
        Get
            MachineDepth7 = mvarMachineDepth7
        End Get
        Set(ByVal Value As String)
            mvarMachineDepth7 = Value
        End Set
    End Property


    Public Property MachineDepth6() As String
        Get
            MachineDepth6 = mvarMachineDepth6
        End Get
        Set(ByVal Value As String)
            mvarMachineDepth6 = Value
        End Set
    End Property


    Public Property MachineDepth5() As String
        Get
            MachineDepth5 = mvarMachineDepth5
        End Get
        Set(ByVal Value As String)
            mvarMachineDepth5 = Value
        End Set
    End Property


    Public Property MachineDepth4() As String
        Get
            MachineDepth4 = mvarMachineDepth4
        End Get
        Set(ByVal Value As String)
            mvarMachineDepth4 = Value
        End Set
    End Property


    Public Property MachineDepth3() As String
        Get
            MachineDepth3 = mvarMachineDepth3
        End Get
        Set(ByVal Value As String)
            mvarMachineDepth3 = Value
        End Set
    End Property


    Public Property MachineDepth2() As String
        Get
            MachineDepth2 = mvarMachineDepth2
        End Get
        Set(ByVal Value As String)
            mvarMachineDepth2 = Value
        End Set
    End Property


    Public Property MachineDepth1() As String
        Get
            MachineDepth1 = mvarMachineDepth1
        End Get
        Set(ByVal Value As String)
            mvarMachineDepth1 = Value
        End Set
    End Property


    ''' <summary>
    ''' This is a plain stored value. Unlike MaxLSDepth it is not computed from circle depths, so
    ''' the minimum and maximum are not checked against each other here.
    ''' </summary>
    Public Property MinLSDepth() As String
        Get
            MinLSDepth = mvarMinLSDepth
        End Get
        Set(ByVal Value As String)
            mvarMinLSDepth = Value
        End Set
    End Property


    ''' <summary>
    ''' The getter recomputes the value on every read from circle depths reached through
    ''' GetCircleDepth, each turned into a number by EvaluateToDouble. A cavity that is not a sun
    ''' cavity reads 0.
    ''' </summary>
    Public Property MaxLSDepth() As Double
        Get
            ' Starting from 0 means any case the branches below do not match, such as a negative
            ' LSCircleNumber, returns 0.
            Dim result As Double = 0
            If IsSunCavity = True Then
                ' LSCircleNumber is a String, so under Option Strict Off this comparison converts
                ' it to a number. Text that is not numeric raises InvalidCastException here
                ' instead of falling through to 0.
                If LSCircleNumber > 0 Then
                    ' The depth of circle 0 is added to the depth of the circle named by
                    ' LSCircleNumber. For example, if they evaluate to 1.5 and 3, the result is
                    ' 4.5.
                    result = EvaluateToDouble(GetCircleDepth(0)) + EvaluateToDouble(GetCircleDepth(LSCircleNumber))
                ElseIf LSCircleNumber = 0 Then
                    ' With LSCircleNumber equal to 0 only circle 0 is used, so its depth is not
                    ' counted twice.
                    result = EvaluateToDouble(GetCircleDepth(0))
                End If
            End If
            Return result
        End Get
        Set(ByVal Value As Double)
            mvarMaxLSDepth = Value
        End Set
    End Property


    ''' <summary>
    ''' The value is kept as text, but MaxLSDepth reads it as a number: 0 means only circle 0, a
    ''' positive value adds that circle, and a negative value makes the depth 0.
    ''' </summary>
    Public Property LSCircleNumber() As String
        Get
            LSCircleNumber = mvarLSCircleNumber
        End Get
        Set(ByVal Value As String)
            mvarLSCircleNumber = Value
        End Set
    End Property


    ''' <summary>
    ''' This flag decides whether MaxLSDepth computes a depth, whether Free5 returns the computed
    ''' OffsetDistance, and whether OffsetDistance can ever return its stored value.
    ''' </summary>
    Public Property IsSunCavity() As Boolean
        Get
            IsSunCavity = mvarIsSunCavity
        End Get
        Set(ByVal Value As Boolean)
            mvarIsSunCavity = Value
        End Set
    End Property


    Public Property IsFootPrint() As Boolean
        Get
            IsFootPrint = mvarIsFootPrint
        End Get
        Set(ByVal Value As Boolean)
            mvarIsFootPrint = Value
        End Set
    End Property


    Public Property IsDimensionedFromThisCav() As Boolean
        Get
            IsDimensionedFromThisCav = mvarIsDimensionedFromThisCav
        End Get
        Set(ByVal Value As Boolean)
            mvarIsDimensionedFromThisCav = Value
        End Set
    End Property


    Public Property InsertionDepth() As String
        Get
            InsertionDepth = mvarInsertionDepth
        End Get
        Set(ByVal Value As String)
            mvarInsertionDepth = Value
        End Set
    End Property


    ''' <summary>
    ''' The Free slots are generic text fields. Free3, Free5 and Free6 carry special behavior
    ''' further down; the others only store and return their value.
    ''' </summary>
    Public Property Free9() As String
        Get
            Free9 = mvarFree9
        End Get
        Set(ByVal Value As String)
            mvarFree9 = Value
        End Set
    End Property


    Public Property Free8() As String
        Get
            Free8 = mvarFree8
        End Get
        Set(ByVal Value As String)
            mvarFree8 = Value
        End Set
    End Property


    Public Property Free7() As String
        Get
            Free7 = mvarFree7
        End Get
        Set(ByVal Value As String)
            mvarFree7 = Value
        End Set
    End Property


    Public Property Free6() As String
        Get
            ' A blank or all-space value is replaced from the construction-port flag. Nothing
            ' skips this check and is returned unchanged, because of the AndAlso guard.
            If Not mvarFree6 Is Nothing AndAlso mvarFree6.Trim = String.Empty Then
                If mvarIsConstructionPort Then
                    ' Under Option Strict Off the integer becomes the string "1". The getter
                    ' writes it back into the field, so reading Free6 can change stored state.
                    mvarFree6 = 1
                Else
                    mvarFree6 = 0
                End If
            End If
            Free6 = mvarFree6
        End Get
        Set(ByVal Value As String)
            ' The raw value is stored first, so it is kept even when the flag update below fails
            ' or is skipped.
            mvarFree6 = Value
            ' A number outside the Integer range makes CInt throw OverflowException. The empty
            ' Catch swallows it, so the value stays stored and the flag keeps its previous state.
            Try
                ' Only numeric text updates the flag. Blank or other text leaves the flag
                ' unchanged, which is what a later read of a blank Free6 falls back on.
                If IsNumeric(mvarFree6) Then
                    ' CInt rounds to the nearest whole number, with ties going to the even one.
                    ' "1.4" gives 1 and sets the flag, "1.5" gives 2 and clears it, and "0.5"
                    ' gives 0 and clears it.
                    If CInt(mvarFree6) = 1 Then
                        mvarIsConstructionPort = True
                    Else
                        mvarIsConstructionPort = False
                    End If
                End If
            Catch ex As Exception

            End Try

        End Set
    End Property


    Public Property Free5() As String
        Get
            ' For a sun cavity the getter ignores the stored field and returns the computed
            ' OffsetDistance. The setter always writes the field, so a value set while IsSunCavity
            ' is True is seen again only after the flag becomes False.
            If IsSunCavity Then
                Free5 = OffsetDistance
            Else
                Free5 = mvarFree5
            End If
        End Get
        Set(ByVal Value As String)
            mvarFree5 = Value
        End Set
    End Property


    Public Property Free4() As String
        Get
            Free4 = mvarFree4
        End Get
        Set(ByVal Value As String)
            mvarFree4 = Value
        End Set
    End Property


    Public Property Free3() As String
        Get
            ' Free3 has no field of its own and reads and writes LSDepth. Setting Free3 therefore
            ' changes the LSDepth that OffsetDistance subtracts, and OffsetDistance can in turn
            ' change what Free3 returns.
            Free3 = LSDepth
        End Get
        Set(ByVal Value As String)
            LSDepth = Value
        End Set
    End Property


    Public Property Free2() As String
        Get
            Free2 = mvarFree2
        End Get
        Set(ByVal Value As String)
            mvarFree2 = Value
        End Set
    End Property


    Public Property Free10() As String
        Get
            Free10 = mvarFree10
        End Get
        Set(ByVal Value As String)
            mvarFree10 = Value
        End Set
    End Property


    Public Property Free1() As String
        Get
            Free1 = mvarFree1
        End Get
        Set(ByVal Value As String)
            mvarFree1 = Value
        End Set
    End Property


    Public Property FootPrintOEMName() As String
        Get
            FootPrintOEMName = mvarFootPrintOEMName
        End Get
        Set(ByVal Value As String)
            mvarFootPrintOEMName = Value
        End Set
    End Property


    Public Property FootPrintID() As String
        Get
            ' Trim from Microsoft.VisualBasic turns Nothing into an empty string, so a null, empty
            ' or all-space footprint ID falls back to CavityID. The setter stores the raw value,
            ' so the fallback is worked out again on every read.
            If Not Trim(mvarFootPrintID) = "" Then
                FootPrintID = mvarFootPrintID
            Else
                FootPrintID = mvarCavityID
            End If
        End Get
        Set(ByVal Value As String)
            mvarFootPrintID = Value
        End Set
    End Property


    Public Property FaceLocation() As String
        Get
            FaceLocation = mvarFaceLocation
        End Get
        Set(ByVal Value As String)
            mvarFaceLocation = Value
        End Set
    End Property


    ''' <summary>
    ''' Each circle index from 0 to 12 has its own Dia, Depth and Angle slots, stored as text
    ''' without checks. MaxLSDepth reaches circle depths by index through GetCircleDepth instead of
    ''' naming these properties.
    ''' </summary>
    Public Property Circle9Dia() As String
        Get
            Circle9Dia = mvarCircle9Dia
        End Get
        Set(ByVal Value As String)
            mvarCircle9Dia = Value
        End Set
    End Property


    Public Property Circle9Depth() As String
        Get
            Circle9Depth = mvarCircle9Depth
        End Get
        Set(ByVal Value As String)
            mvarCircle9Depth = Value
        End Set
    End Property


    Public Property Circle9Angle() As String
        Get
            Circle9Angle = mvarCircle9Angle
        End Get
        Set(ByVal Value As String)
            mvarCircle9Angle = Value
        End Set
    End Property


    Public Property Circle8Dia() As String
        Get
            Circle8Dia = mvarCircle8Dia
        End Get
        Set(ByVal Value As String)
            mvarCircle8Dia = Value
        End Set
    End Property


    Public Property Circle8Depth() As String
        Get
            Circle8Depth = mvarCircle8Depth
        End Get
        Set(ByVal Value As String)
            mvarCircle8Depth = Value
        End Set
    End Property


    Public Property Circle8Angle() As String
        Get
            Circle8Angle = mvarCircle8Angle
        End Get
        Set(ByVal Value As String)
            mvarCircle8Angle = Value
        End Set
    End Property


    Public Property Circle7Dia() As String
        Get
            Circle7Dia = mvarCircle7Dia
        End Get
        Set(ByVal Value As String)
            mvarCircle7Dia = Value
        End Set
    End Property


    Public Property Circle7Depth() As String
        Get
            Circle7Depth = mvarCircle7Depth
        End Get
        Set(ByVal Value As String)
            mvarCircle7Depth = Value
        End Set
    End Property


    Public Property Circle7Angle() As String
        Get
            Circle7Angle = mvarCircle7Angle
        End Get
        Set(ByVal Value As String)
            mvarCircle7Angle = Value
        End Set
    End Property


    Public Property Circle6Dia() As String
        Get
            Circle6Dia = mvarCircle6Dia
        End Get
        Set(ByVal Value As String)
            mvarCircle6Dia = Value
        End Set
    End Property


    Public Property Circle6Depth() As String
        Get
            Circle6Depth = mvarCircle6Depth
        End Get
        Set(ByVal Value As String)
            mvarCircle6Depth = Value
        End Set
    End Property


    Public Property Circle6Angle() As String
        Get
            Circle6Angle = mvarCircle6Angle
        End Get
        Set(ByVal Value As String)
            mvarCircle6Angle = Value
        End Set
    End Property


    Public Property Circle5Dia() As String
        Get
            Circle5Dia = mvarCircle5Dia
        End Get
        Set(ByVal Value As String)
            mvarCircle5Dia = Value
        End Set
    End Property


    Public Property Circle5Depth() As String
        Get
            Circle5Depth = mvarCircle5Depth
        End Get
        Set(ByVal Value As String)
            mvarCircle5Depth = Value
        End Set
    End Property


    Public Property Circle5Angle() As String
        Get
            Circle5Angle = mvarCircle5Angle
        End Get
        Set(ByVal Value As String)
            mvarCircle5Angle = Value
        End Set
    End Property


    Public Property Circle4Dia() As String
        Get
            Circle4Dia = mvarCircle4Dia
        End Get
        Set(ByVal Value As String)
            mvarCircle4Dia = Value
        End Set
    End Property


    Public Property Circle4Depth() As String
        Get
            Circle4Depth = mvarCircle4Depth
        End Get
        Set(ByVal Value As String)
            mvarCircle4Depth = Value
        End Set
    End Property


    Public Property Circle4Angle() As String
        Get
            Circle4Angle = mvarCircle4Angle
        End Get
        Set(ByVal Value As String)
            mvarCircle4Angle = Value
        End Set
    End Property


    Public Property Circle3Dia() As String
        Get
            Circle3Dia = mvarCircle3Dia
        End Get
        Set(ByVal Value As String)
            mvarCircle3Dia = Value
        End Set
    End Property


    Public Property Circle3Depth() As String
        Get
            Circle3Depth = mvarCircle3Depth
        End Get
        Set(ByVal Value As String)
            mvarCircle3Depth = Value
        End Set
    End Property


    Public Property Circle3Angle() As String
        Get
            Circle3Angle = mvarCircle3Angle
        End Get
        Set(ByVal Value As String)
            mvarCircle3Angle = Value
        End Set
    End Property


    Public Property Circle2Dia() As String
        Get
            Circle2Dia = mvarCircle2Dia
        End Get
        Set(ByVal Value As String)
            mvarCircle2Dia = Value
        End Set
    End Property


    Public Property Circle2Depth() As String
        Get
            Circle2Depth = mvarCircle2Depth
        End Get
        Set(ByVal Value As String)
            mvarCircle2Depth = Value
        End Set
    End Property


    Public Property Circle2Angle() As String
        Get
            Circle2Angle = mvarCircle2Angle
        End Get
        Set(ByVal Value As String)
            mvarCircle2Angle = Value
        End Set
    End Property


    Public Property Circle1Dia() As String
        Get
            Circle1Dia = mvarCircle1Dia
        End Get
        Set(ByVal Value As String)
            mvarCircle1Dia = Value
        End Set
    End Property


    Public Property Circle1Depth() As String
        Get
            Circle1Depth = mvarCircle1Depth
        End Get
        Set(ByVal Value As String)
            mvarCircle1Depth = Value
        End Set
    End Property


    Public Property Circle1Angle() As String
        Get
            Circle1Angle = mvarCircle1Angle
        End Get
        Set(ByVal Value As String)
            mvarCircle1Angle = Value
        End Set
    End Property


    Public Property Circle12Dia() As String
        Get
            Circle12Dia = mvarCircle12Dia
        End Get
        Set(ByVal Value As String)
            mvarCircle12Dia = Value
        End Set
    End Property


    Public Property Circle12Depth() As String
        Get
            Circle12Depth = mvarCircle12Depth
        End Get
        Set(ByVal Value As String)
            mvarCircle12Depth = Value
        End Set
    End Property


    Public Property Circle12Angle() As String
        Get
            Circle12Angle = mvarCircle12Angle
        End Get
        Set(ByVal Value As String)
            mvarCircle12Angle = Value
        End Set
    End Property


    Public Property Circle11Dia() As String
        Get
            Circle11Dia = mvarCircle11Dia
        End Get
        Set(ByVal Value As String)
            mvarCircle11Dia = Value
        End Set
    End Property


    Public Property Circle11Depth() As String
        Get
            Circle11Depth = mvarCircle11Depth
        End Get
        Set(ByVal Value As String)
            mvarCircle11Depth = Value
        End Set
    End Property


    Public Property Circle11Angle() As String
        Get
            Circle11Angle = mvarCircle11Angle
        End Get
        Set(ByVal Value As String)
            mvarCircle11Angle = Value
        End Set
    End Property


    Public Property Circle10Dia() As String
        Get
            Circle10Dia = mvarCircle10Dia
        End Get
        Set(ByVal Value As String)
            mvarCircle10Dia = Value
        End Set
    End Property


    Public Property Circle10Depth() As String
        Get
            Circle10Depth = mvarCircle10Depth
        End Get
        Set(ByVal Value As String)
            mvarCircle10Depth = Value
        End Set
    End Property


    Public Property Circle10Angle() As String
        Get
            Circle10Angle = mvarCircle10Angle
        End Get
        Set(ByVal Value As String)
            mvarCircle10Angle = Value
        End Set
    End Property


    Public Property Circle0Dia() As String
        Get
            Circle0Dia = mvarCircle0Dia
        End Get
        Set(ByVal Value As String)
            mvarCircle0Dia = Value
        End Set
    End Property


    Public Property Circle0Depth() As String
        Get
            Circle0Depth = mvarCircle0Depth
        End Get
        Set(ByVal Value As String)
            mvarCircle0Depth = Value
        End Set
    End Property


    Public Property Circle0Angle() As String
        Get
            Circle0Angle = mvarCircle0Angle
        End Get
        Set(ByVal Value As String)
            mvarCircle0Angle = Value
        End Set
    End Property


    Public Property CavityYDim() As String
        Get
            CavityYDim = mvarCavityYDim
        End Get
        Set(ByVal Value As String)
            mvarCavityYDim = Value
        End Set
    End Property


    Public Property CavityXDim() As String
        Get
            CavityXDim = mvarCavityXDim
        End Get
        Set(ByVal Value As String)
            mvarCavityXDim = Value
        End Set
    End Property


    Public Property CavityVersion() As String
        Get
            CavityVersion = mvarCavityVersion
        End Get
        Set(ByVal Value As String)
            mvarCavityVersion = Value
        End Set
    End Property


    ''' <summary>
    ''' OffsetDistance compares this value with "Undercut" after calling ToLower on it, so the match
    ''' ignores letter case. The value must not be Nothing whenever OffsetDistance is read.
    ''' </summary>
    Public Property CavityType() As String
        Get
            CavityType = mvarCavityType
        End Get
        Set(ByVal Value As String)
            mvarCavityType = Value
        End Set
    End Property


    Public Property CavityName() As String
        Get
            CavityName = mvarCavityName
        End Get
        Set(ByVal Value As String)
            mvarCavityName = Value
        End Set
    End Property


    Public Property CavityIDMachining() As String
        Get
            CavityIDMachining = mvarCavityIDMachining
        End Get
        Set(ByVal Value As String)
            mvarCavityIDMachining = Value
        End Set
    End Property


    ''' <summary>
    ''' The stored ID is also what FootPrintID returns when no footprint ID has been set.
    ''' </summary>
    Public Property CavityID() As String
        Get
            CavityID = mvarCavityID
        End Get
        Set(ByVal Value As String)
            mvarCavityID = Value
        End Set
    End Property


    Public Sub SetCavityCenterModelCord(ByRef CenPoint As CenterPoint)

        ' The coordinates are written one by one into the existing model-coordinate point instead
        ' of storing CenPoint itself. CenPoint is passed ByRef but never reassigned.
        mvarCavityCenterModelCord.X = CenPoint.X
        mvarCavityCenterModelCord.Y = CenPoint.Y
        mvarCavityCenterModelCord.Z = CenPoint.Z
        ' The block coordinate is then taken from the model coordinate, so right after this call
        ' both properties report the same position until CavityCenterBlockCord is set on its own.
        mvarCavityCenterBlockCord = mvarCavityCenterModelCord

    End Sub


    Public Property CavityCenterModelCord() As CenterPoint
        Get
            CavityCenterModelCord = mvarCavityCenterModelCord
        End Get
        Set(ByVal Value As CenterPoint)
            ' Unlike SetCavityCenterModelCord, this setter replaces only the model point and
            ' leaves the block point as it was.
            mvarCavityCenterModelCord = Value
        End Set
    End Property


    Public Property CavityCenterBlockCord() As CenterPoint
        Get
            CavityCenterBlockCord = mvarCavityCenterBlockCord
        End Get
        Set(ByVal Value As CenterPoint)
            mvarCavityCenterBlockCord = Value
        End Set
    End Property


    Public Property CavityAxis() As CavityUnitVector
        Get
            CavityAxis = mvarCavityAxis
        End Get
        Set(ByVal Value As CavityUnitVector)
            mvarCavityAxis = Value
        End Set
    End Property


    Public Property AssemblyName() As String
        Get
            AssemblyName = mvarAssemblyName
        End Get
        Set(ByVal Value As String)
            mvarAssemblyName = Value
        End Set
    End Property


    Public Property AngleBeta() As String
        Get
            AngleBeta = mvarAngleBeta
        End Get
        Set(ByVal Value As String)
            mvarAngleBeta = Value
        End Set
    End Property


    Public Property AngleAlpha() As String
        Get
            AngleAlpha = mvarAngleAlpha
        End Get
        Set(ByVal Value As String)
            mvarAngleAlpha = Value
        End Set
    End Property


    Public Property OffsetDistance() As String
        Get
            ' The stored value is returned only for a non-sun cavity whose type is Undercut in any
            ' letter case. Because And evaluates both sides, CavityType.ToLower runs even for sun
            ' cavities.
            If IsSunCavity = False And CavityType.ToLower = "Undercut".ToLower Then
                OffsetDistance = mvarOffsetDistance
            Else
                ' An empty LSDepth is set to 0 and written back, so reading OffsetDistance can
                ' change LSDepth and therefore Free3.
                If LSDepth = "" Then
                    LSDepth = 0
                End If
                ' LSDepth is taken as a number, subtracted from the Double MaxLSDepth, and the
                ' difference is turned back into text. For example, MaxLSDepth 4.5 with LSDepth
                ' "1.5" gives "3". A non-sun cavity that is not Undercut gets MaxLSDepth 0, so its
                ' result is minus LSDepth.
                OffsetDistance = MaxLSDepth - LSDepth
            End If
        End Get
        Set(ByVal Value As String)
            ' The stored value is read only in the Undercut branch above; in every other case the
            ' getter computes its result.
            mvarOffsetDistance = Value
        End Set
    End Property


    Public Property ComponentID() As String
        Get
            ComponentID = mvarComponentID
        End Get
        Set(ByVal Value As String)
            mvarComponentID = Value
        End Set
    End Property


    Public Property DisplayName() As String
        Get
            DisplayName = mvarDisplayName
        End Get
        Set(ByVal Value As String)
            mvarDisplayName = Value
        End Set
    End Property


    Public Property IsActiveCavity() As Boolean
        Get
            IsActiveCavity = mvarIsActiveCavity
        End Get
        Set(ByVal Value As Boolean)
            mvarIsActiveCavity = Value
        End Set
    End Property


    Public Property IsVirtualCavity() As Boolean
        Get
            IsVirtualCavity = mvarIsVirtualCavity
        End Get
        Set(ByVal Value As Boolean)
            mvarIsVirtualCavity = Value
        End Set
    End Property


    Public Function SetPortConnHoleSize(ByVal nIndex As Short, ByVal vData As String) As Boolean
        ' Indexes 1 to 6 each select one port field. Any other index, including 0 or a negative
        ' number, stores nothing and goes to Case Else.
        Select Case nIndex
            Case 1

                mvarPort1ConnHoleSize = vData

            Case 2

                mvarPort2ConnHoleSize = vData

            Case 3

                mvarPort3ConnHoleSize = vData

            Case 4

                mvarPort4ConnHoleSize = vData

            Case 5

                mvarPort5ConnHoleSize = vData

            Case 6

                mvarPort6ConnHoleSize = vData

            Case Else

                ' Messages accumulate. When StrErrorMessage already has text, the new one is
                ' appended after a line break. For example, an earlier "Invalid Index :7" followed
                ' by a call with index 0 leaves two lines, the last being "Invalid Index :0".
                If CStr(StrErrorMessage) <> "" Then
                    StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid Index :" & nIndex
                Else
                    StrErrorMessage = "Invalid Index :" & nIndex
                End If
                ' False is the only per-call sign of rejection, because StrErrorMessage may still
                ' hold messages from earlier calls.
                SetPortConnHoleSize = False
                Exit Function
        End Select

        ' Reached only after one of the six valid cases has stored the value.
        SetPortConnHoleSize = True
    End Function


    ''' <summary>
    ''' Uses the same index rule and error reporting as SetPortConnHoleSize but writes the separate
    ''' bottom-to-top fields. The two orderings are not computed from each other here, so a caller
    ''' changing one must set the other itself. Friend keeps this setter inside the assembly.
    ''' </summary>
    Friend Function SetPortConnHoleSizeBottomtoTopOrder(ByVal nIndex As Short, ByVal vData As String) As Boolean
        Select Case nIndex
            Case 1

                mvarBTTPort1ConnHoleSize = vData

            Case 2

                mvarBTTPort2ConnHoleSize = vData

            Case 3

                mvarBTTPort3ConnHoleSize = vData

            Case 4

                mvarBTTPort4ConnHoleSize = vData

            Case 5

                mvarBTTPort5ConnHoleSize = vData

            Case 6

                mvarBTTPort6ConnHoleSize = vData

            Case Else

                If CStr(StrErrorMessage) <> "" Then
                    StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid Index :" & nIndex
                Else
                    StrErrorMessage = "Invalid Index :" & nIndex
                End If
                SetPortConnHoleSizeBottomtoTopOrder = False
                Exit Function
        End Select

        SetPortConnHoleSizeBottomtoTopOrder = True
    End Function


    Public Function GetPortConnHoleSize(ByVal nIndex As Short) As String
        ' There is no Case Else, so an index outside 1 to 6 returns Nothing, the default for the
        ' String result, and adds nothing to StrErrorMessage.
        Select Case nIndex
            Case 1
                GetPortConnHoleSize = mvarPort1ConnHoleSize

            Case 2
                GetPortConnHoleSize = mvarPort2ConnHoleSize
            Case 3
                GetPortConnHoleSize = mvarPort3ConnHoleSize
            Case 4
                GetPortConnHoleSize = mvarPort4ConnHoleSize
            Case 5
                GetPortConnHoleSize = mvarPort5ConnHoleSize
            Case 6
                GetPortConnHoleSize = mvarPort6ConnHoleSize

        End Select
    End Function


    Public Function GetPortConnHoleSizeBottomtoTopOrder(ByVal nIndex As Short) As String
        ' Reads the fields filled by SetPortConnHoleSizeBottomtoTopOrder. An index outside 1 to 6
        ' likewise returns Nothing without an error message.
        Select Case nIndex
            Case 1
                GetPortConnHoleSizeBottomtoTopOrder = mvarBTTPort1ConnHoleSize

            Case 2
                GetPortConnHoleSizeBottomtoTopOrder = mvarBTTPort2ConnHoleSize
            Case 3
                GetPortConnHoleSizeBottomtoTopOrder = mvarBTTPort3ConnHoleSize
            Case 4
                GetPortConnHoleSizeBottomtoTopOrder = mvarBTTPort4ConnHoleSize
            Case 5
                GetPortConnHoleSizeBottomtoTopOrder = mvarBTTPort5ConnHoleSize
            Case 6
                GetPortConnHoleSizeBottomtoTopOrder = mvarBTTPort6ConnHoleSize

        End Select


    End Function


    Public Function SetPortAngularHoleSize(ByVal nIndex As Short, ByVal vData As String) As Boolean
        ' Uses the same index rule and error reporting as SetPortConnHoleSize. The angular sizes
        ' are kept in their own fields, apart from the connection hole sizes of the same port, so
        ' setting one never changes the other.
        Select Case nIndex
            Case 1

                mvarPort1AngularHoleSize = vData

            Case 2

                mvarPort2AngularHoleSize = vData

            Case 3

                mvarPort3AngularHoleSize = vData

            Case 4

                mvarPort4AngularHoleSize = vData

            Case 5

                mvarPort5AngularHoleSize = vData

            Case 6

                mvarPort6AngularHoleSize = vData

            Case Else

                ' Appends to StrErrorMessage in the same way as the connection hole setters, so
                ' messages from both kinds of setter build up in one shared text.
                If CStr(StrErrorMessage) <> "" Then
                    StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid Index :" & nIndex
                Else
                    StrErrorMessage = "Invalid Index :" & nIndex
                End If
                SetPortAngularHoleSize = False
                Exit Function
        End Select

        SetPortAngularHoleSize = True
    End Function


    ''' <summary>
    ''' Friend counterpart that fills the bottom-to-top angular fields, using the same 1 to 6 rule
    ''' and the same False return for any other index.
    ''' </summary>
    Friend Function SetPortAngularSizeBottomtoTopOrder(ByVal nIndex As Short, ByVal vData As String) As Boolean
        Select Case nIndex
            Case 1

                mvarBTTPort1AngularHoleSize = vData

            Case 2

                mvarBTTPort2AngularHoleSize = vData

            Case 3

                mvarBTTPort3AngularHoleSize = vData

            Case 4

                mvarBTTPort4AngularHoleSize = vData

            Case 5

                mvarBTTPort5AngularHoleSize = vData

            Case 6

                mvarBTTPort6AngularHoleSize = vData

            Case Else

                If CStr(StrErrorMessage) <> "" Then
                    StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid Index :" & nIndex
                Else
                    StrErrorMessage = "Invalid Index :" & nIndex
                End If
                SetPortAngularSizeBottomtoTopOrder = False
                Exit Function
        End Select

        SetPortAngularSizeBottomtoTopOrder = True
    End Function


    Public Function GetPortAngularHoleSize(ByVal nIndex As Short) As String
        ' There is no Case Else, so an index outside 1 to 6 returns Nothing and records no error.
        Select Case nIndex
            Case 1
                GetPortAngularHoleSize = mvarPort1AngularHoleSize
            Case 2
                GetPortAngularHoleSize = mvarPort2AngularHoleSize
            Case 3
                GetPortAngularHoleSize = mvarPort3AngularHoleSize
            Case 4

                GetPortAngularHoleSize = mvarPort4AngularHoleSize
            Case 5
                GetPortAngularHoleSize = mvarPort5AngularHoleSize
            Case 6
                GetPortAngularHoleSize = mvarPort6AngularHoleSize
        End Select
    End Function


    Public Function GetPortAngularHoleSizeBottomtoTopOrder(ByVal nIndex As Short) As String
        ' Reads the fields filled by SetPortAngularSizeBottomtoTopOrder. Indexes outside 1 to 6
        ' return Nothing, as in the other getters.
        Select Case nIndex
            Case 1
                GetPortAngularHoleSizeBottomtoTopOrder = mvarBTTPort1AngularHoleSize
            Case 2
                GetPortAngularHoleSizeBottomtoTopOrder = mvarBTTPort2AngularHoleSize
            Case 3
                GetPortAngularHoleSizeBottomtoTopOrder = mvarBTTPort3AngularHoleSize
            Case 4

                GetPortAngularHoleSizeBottomtoTopOrder = mvarBTTPort4AngularHoleSize
            Case 5
                GetPortAngularHoleSizeBottomtoTopOrder = mvarBTTPort5AngularHoleSize
            Case 6
                GetPortAngularHoleSizeBottomtoTopOrder = mvarBTTPort6AngularHoleSize
        End Select
    End Function


End Class
