' Stores a cavity's description, circle, O-ring, machining, port and placement data, mostly as raw
' strings in backing fields, and derives a few values from them when they are read. IsSunCavity
' steers the derived values: MaxLSDepth adds circle depths fetched through GetCircleDepth,
' OffsetDistance subtracts LSDepth from that sum, and Free5 returns OffsetDistance in place of its
' own stored text. Free3 reads and writes LSDepth directly rather than a field of its own. Free6
' and the construction-port flag are kept in step: the setter updates the flag, and the getter
' fills a blank value from it. Port hole sizes live in two parallel six-slot sets, one per
' ordering, reached by index through set and get functions whose setters append an error line to
' StrErrorMessage for an index outside 1 to 6.
Partial Public Class Cavity

#Region " Properties "
    ''' <summary>
    ''' The stored text also serves as the fallback that FootPrintID returns when no footprint ID of
    ''' its own has been set.
    ''' </summary>
    Public Property CavityID() As String
        Get
            CavityID = mvarCavityID
        End Get
        Set(ByVal Val As String)
            mvarCavityID = Val
        End Set
    End Property
    ''' <summary>
    ''' Kept separate from CavityID; FootPrintID falls back to CavityID, never to this value.
    ''' </summary>
    Public Property CavityIDMachining() As String
        Get
            CavityIDMachining = mvarCavityIDMachining
        End Get
        Set(ByVal Val As String)
            mvarCavityIDMachining = Val
        End Set
    End Property
    Public Property CavityName() As String
        Get
            CavityName = mvarCavityName
        End Get
        Set(ByVal Val As String)
            mvarCavityName = Val
        End Set
    End Property
    ''' <summary>
    ''' OffsetDistance compares this value with "Undercut" in any letter case by calling ToLower on
    ''' it, so it must not be left as Nothing once OffsetDistance is read.
    ''' </summary>
    Public Property CavityType() As String
        Get
            CavityType = mvarCavityType
        End Get
        Set(ByVal Val As String)
            mvarCavityType = Val
        End Set
    End Property
    Public Property CavityVersion() As String
        Get
            CavityVersion = mvarCavityVersion
        End Get
        Set(ByVal Val As String)
            mvarCavityVersion = Val
        End Set
    End Property
    ''' <summary>
    ''' CavityXDim and CavityYDim, like most members here, keep the raw text given to them; nothing
    ''' in this class checks that it is numeric, so callers that convert it must handle blank or
    ''' non-numeric input themselves.
    ''' </summary>
    Public Property CavityXDim() As String
        Get
            CavityXDim = mvarCavityXDim
        End Get
        Set(ByVal Val As String)
            mvarCavityXDim = Val
        End Set
    End Property
    Public Property CavityYDim() As String
        Get
            CavityYDim = mvarCavityYDim
        End Get
        Set(ByVal Val As String)
            mvarCavityYDim = Val
        End Set
    End Property
    ''' <summary>
    ''' Circle0 to Circle12 each carry three plain string slots for angle, depth and diameter; the
    ''' setters store whatever text is passed and the getters return it unchanged, with no range
    ''' check or conversion.
    ''' </summary>
    Public Property Circle0Angle() As String
        Get
            Circle0Angle = mvarCircle0Angle
        End Get
        Set(ByVal Val As String)
            mvarCircle0Angle = Val
        End Set
    End Property
    Public Property Circle0Depth() As String
        Get
            Circle0Depth = mvarCircle0Depth
        End Get
        Set(ByVal Val As String)
            mvarCircle0Depth = Val
        End Set
    End Property
    Public Property Circle0Dia() As String
        Get
            Circle0Dia = mvarCircle0Dia
        End Get
        Set(ByVal Val As String)
            mvarCircle0Dia = Val
        End Set
    End Property
    Public Property Circle1Angle() As String
        Get
            Circle1Angle = mvarCircle1Angle
        End Get
        Set(ByVal Val As String)
            mvarCircle1Angle = Val
        End Set
    End Property
    Public Property Circle1Depth() As String
        Get
            Circle1Depth = mvarCircle1Depth
        End Get
        Set(ByVal Val As String)
            mvarCircle1Depth = Val
        End Set
    End Property
    Public Property Circle1Dia() As String
        Get
            Circle1Dia = mvarCircle1Dia
        End Get
        Set(ByVal Val As String)
            mvarCircle1Dia = Val
        End Set
    End Property
    Public Property Circle2Angle() As String
        Get
            Circle2Angle = mvarCircle2Angle
        End Get
        Set(ByVal Val As String)
            mvarCircle2Angle = Val
        End Set
    End Property
    Public Property Circle2Depth() As String
        Get
            Circle2Depth = mvarCircle2Depth
        End Get
        Set(ByVal Val As String)
            mvarCircle2Depth = Val
        End Set
    End Property
    Public Property Circle2Dia() As String
        Get
            Circle2Dia = mvarCircle2Dia
        End Get
        Set(ByVal Val As String)
            mvarCircle2Dia = Val
        End Set
    End Property
    Public Property Circle3Angle() As String
        Get
            Circle3Angle = mvarCircle3Angle
        End Get
        Set(ByVal Val As String)
            mvarCircle3Angle = Val
        End Set
    End Property
    Public Property Circle3Depth() As String
        Get
            Circle3Depth = mvarCircle3Depth
        End Get
        Set(ByVal Val As String)
            mvarCircle3Depth = Val
        End Set
    End Property
    Public Property Circle3Dia() As String
        Get
            Circle3Dia = mvarCircle3Dia
        End Get
        Set(ByVal Val As String)
            mvarCircle3Dia = Val
        End Set
    End Property
    Public Property Circle4Angle() As String
        Get
            Circle4Angle = mvarCircle4Angle
        End Get
        Set(ByVal Val As String)
            mvarCircle4Angle = Val
        End Set
    End Property
    Public Property Circle4Depth() As String
        Get
            Circle4Depth = mvarCircle4Depth
        End Get
        Set(ByVal Val As String)
            mvarCircle4Depth = Val
        End Set
    End Property
    Public Property Circle4Dia() As String
        Get
            Circle4Dia = mvarCircle4Dia
        End Get
        Set(ByVal Val As String)
            mvarCircle4Dia = Val
        End Set
    End Property
    Public Property Circle5Angle() As String
        Get
            Circle5Angle = mvarCircle5Angle
        End Get
        Set(ByVal Val As String)
            mvarCircle5Angle = Val
        End Set
    End Property
    Public Property Circle5Depth() As String
        Get
            Circle5Depth = mvarCircle5Depth
        End Get
        Set(ByVal Val As String)
            mvarCircle5Depth = Val
        End Set
    End Property
    Public Property Circle5Dia() As String
        Get
            Circle5Dia = mvarCircle5Dia
        End Get
        Set(ByVal Val As String)
            mvarCircle5Dia = Val
        End Set
    End Property
    Public Property Circle6Angle() As String
        Get
            Circle6Angle = mvarCircle6Angle
        End Get
        Set(ByVal Val As String)
            mvarCircle6Angle = Val
        End Set
    End Property
    Public Property Circle6Depth() As String
        Get
            Circle6Depth = mvarCircle6Depth
        End Get
        Set(ByVal Val As String)
            mvarCircle6Depth = Val
        End Set
    End Property
    Public Property Circle6Dia() As String
        Get
            Circle6Dia = mvarCircle6Dia
        End Get
        Set(ByVal Val As String)
            mvarCircle6Dia = Val
        End Set
    End Property
    Public Property Circle7Angle() As String
        Get
            Circle7Angle = mvarCircle7Angle
        End Get
        Set(ByVal Val As String)
            mvarCircle7Angle = Val
        End Set
    End Property
    Public Property Circle7Depth() As String
        Get
            Circle7Depth = mvarCircle7Depth
        End Get
        Set(ByVal Val As String)
            mvarCircle7Depth = Val
        End Set
    End Property
    Public Property Circle7Dia() As String
        Get
            Circle7Dia = mvarCircle7Dia
        End Get
        Set(ByVal Val As String)
            mvarCircle7Dia = Val
        End Set
    End Property
    Public Property Circle8Angle() As String
        Get
            Circle8Angle = mvarCircle8Angle
        End Get
        Set(ByVal Val As String)
            mvarCircle8Angle = Val
        End Set
    End Property
    Public Property Circle8Depth() As String
        Get
            Circle8Depth = mvarCircle8Depth
        End Get
        Set(ByVal Val As String)
            mvarCircle8Depth = Val
        End Set
    End Property
    Public Property Circle8Dia() As String
        Get
            Circle8Dia = mvarCircle8Dia
        End Get
        Set(ByVal Val As String)
            mvarCircle8Dia = Val
        End Set
    End Property
    Public Property Circle9Angle() As String
        Get
            Circle9Angle = mvarCircle9Angle
        End Get
        Set(ByVal Val As String)
            mvarCircle9Angle = Val
        End Set
    End Property
    Public Property Circle9Depth() As String
        Get
            Circle9Depth = mvarCircle9Depth
        End Get
        Set(ByVal Val As String)
            mvarCircle9Depth = Val
        End Set
    End Property
    Public Property Circle9Dia() As String
        Get
            Circle9Dia = mvarCircle9Dia
        End Get
        Set(ByVal Val As String)
            mvarCircle9Dia = Val
        End Set
    End Property
    Public Property Circle10Angle() As String
        Get
            Circle10Angle = mvarCircle10Angle
        End Get
        Set(ByVal Val As String)
            mvarCircle10Angle = Val
        End Set
    End Property
    Public Property Circle10Depth() As String
        Get
            Circle10Depth = mvarCircle10Depth
        End Get
        Set(ByVal Val As String)
            mvarCircle10Depth = Val
        End Set
    End Property
    Public Property Circle10Dia() As String
        Get
            Circle10Dia = mvarCircle10Dia
        End Get
        Set(ByVal Val As String)
            mvarCircle10Dia = Val
        End Set
    End Property
    Public Property Circle11Angle() As String
        Get
            Circle11Angle = mvarCircle11Angle
        End Get
        Set(ByVal Val As String)
            mvarCircle11Angle = Val
        End Set
    End Property
    Public Property Circle11Depth() As String
        Get
            Circle11Depth = mvarCircle11Depth
        End Get
        Set(ByVal Val As String)
            mvarCircle11Depth = Val
        End Set
    End Property
    Public Property Circle11Dia() As String
        Get
            Circle11Dia = mvarCircle11Dia
        End Get
        Set(ByVal Val As String)
            mvarCircle11Dia = Val
        End Set
    End Property
    Public Property Circle12Angle() As String
        Get
            Circle12Angle = mvarCircle12Angle
        End Get
        Set(ByVal Val As String)
            mvarCircle12Angle = Val
        End Set
    End Property
    Public Property Circle12Depth() As String
        Get
            Circle12Depth = mvarCircle12Depth
        End Get
        Set(ByVal Val As String)
            mvarCircle12Depth = Val
        End Set
    End Property
    Public Property Circle12Dia() As String
        Get
            Circle12Dia = mvarCircle12Dia
        End Get
        Set(ByVal Val As String)
            mvarCircle12Dia = Val
        End Set
    End Property
    Public Property FaceLocation() As String
        Get
            FaceLocation = mvarFaceLocation
        End Get
        Set(ByVal Val As String)
            mvarFaceLocation = Val
        End Set
    End Property
    Public Property FootPrintID() As String
        Get
            ' Trim turns Nothing into an empty string, so an unset, empty or all-blank footprint
            ' ID falls back to CavityID; for example, with CavityID "C12" and a stored value of "
            ' ", the getter returns "C12", while a stored "FP7" is returned as it is.
            If Trim(mvarFootPrintID) = "" Then
                FootPrintID = mvarCavityID
            Else
                FootPrintID = mvarFootPrintID
            End If
        End Get
        Set(ByVal Val As String)
            ' The setter stores the raw value, blanks included, so setting an empty string later
            ' brings back the CavityID fallback rather than giving an empty result.
            mvarFootPrintID = Val
        End Set
    End Property
    ''' <summary>
    ''' Unlike FootPrintID, this name has no fallback and returns exactly what was set.
    ''' </summary>
    Public Property FootPrintOEMName() As String
        Get
            FootPrintOEMName = mvarFootPrintOEMName
        End Get
        Set(ByVal Val As String)
            mvarFootPrintOEMName = Val
        End Set
    End Property
    ''' <summary>
    ''' Free1, Free2, Free4 and Free7 to Free10 are plain stored strings; Free3, Free5 and Free6 add
    ''' behaviour of their own and are not interchangeable with the rest.
    ''' </summary>
    Public Property Free1() As String
        Get
            Free1 = mvarFree1
        End Get
        Set(ByVal Val As String)
            mvarFree1 = Val
        End Set
    End Property
    Public Property Free10() As String
        Get
            Free10 = mvarFree10
        End Get
        Set(ByVal Val As String)
            mvarFree10 = Val
        End Set
    End Property
    Public Property Free2() As String
        Get
            Free2 = mvarFree2
        End Get
        Set(ByVal Val As String)
            mvarFree2 = Val
        End Set
    End Property
    Public Property Free3() As String
        Get
            ' Free3 has no backing field: it reads and writes LSDepth, so a value set through
            ' Free3 changes what OffsetDistance returns, and OffsetDistance resetting a blank
            ' LSDepth to 0 also changes what Free3 returns afterwards.
            Free3 = LSDepth
        End Get
        Set(ByVal Val As String)
            LSDepth = Val
        End Set
    End Property
    Public Property Free4() As String
        Get
            Free4 = mvarFree4
        End Get
        Set(ByVal Val As String)
            mvarFree4 = Val
        End Set
    End Property
    Public Property Free5() As String
        Get
            ' For a sun cavity the getter ignores the stored text and returns the computed
            ' OffsetDistance, which is MaxLSDepth minus LSDepth; the stored value shows again only
            ' once IsSunCavity is false.
            If IsSunCavity Then
                Free5 = OffsetDistance
            Else
                Free5 = mvarFree5
            End If
        End Get
        Set(ByVal Val As String)
            ' The setter always writes the backing field, even for a sun cavity, so a value
            ' assigned while IsSunCavity is true is kept but cannot be seen through the getter
            ' until the flag changes.
            mvarFree5 = Val
        End Set
    End Property
    Public Property Free6() As String
        Get
            ' A blank or whitespace-only value is replaced in the backing field by "1" or "0",
            ' taken from the construction-port flag, so this getter changes state when read;
            ' Nothing fails the first test and is returned as Nothing.
            If Not (mvarFree6 Is Nothing) AndAlso mvarFree6.Trim() = String.Empty Then
                If mvarIsConstructionPort Then
                    ' Assigning the integer to the string field stores its text form, so the next
                    ' read returns "1", and the setter's numeric test would map that back to True.
                    mvarFree6 = 1
                Else
                    mvarFree6 = 0
                End If
            End If
            Free6 = mvarFree6
        End Get
        Set(ByVal Val As String)
            ' The text is stored first and unchanged, so the getter returns exactly what was set
            ' even when it is neither "0" nor "1".
            mvarFree6 = Val

            'Free6 is used to set the Construction Port
            Try
                ' Only numeric text updates the flag; non-numeric text such as "yes" still
                ' replaces the stored Free6 text but leaves the previous construction-port state
                ' in place.
                If IsNumeric(mvarFree6) Then
                    ' CInt rounds to the nearest integer and sends halves to the even one, so "1",
                    ' "1.4" and "0.6" all set the flag to True, while "0", "1.5" (which rounds to
                    ' 2) and "0.5" (which rounds to 0) set it to False.
                    If CInt(mvarFree6) = 1 Then
                        mvarIsConstructionPort = True
                    Else
                        ' Any numeric value that does not round to 1, negatives included, clears
                        ' the flag; a value too large for an Integer makes CInt throw instead, and
                        ' the empty handler below then leaves the flag as it was.
                        mvarIsConstructionPort = False
                    End If
                End If
            Catch ex As Exception

            End Try

        End Set
    End Property
    Public Property Free7() As String
        Get
            Free7 = mvarFree7
        End Get
        Set(ByVal Val As String)
            mvarFree7 = Val
        End Set
    End Property
    Public Property Free8() As String
        Get
            Free8 = mvarFree8
        End Get
        Set(ByVal Val As String)
            mvarFree8 = Val
        End Set
    End Property
    Public Property Free9() As String
        Get
            Free9 = mvarFree9
        End Get
        Set(ByVal Val As String)
            mvarFree9 = Val
        End Set
    End Property
    Public Property InsertionDepth() As String
        Get
            InsertionDepth = mvarInsertionDepth
        End Get
        Set(ByVal Val As String)
            mvarInsertionDepth = Val
        End Set
    End Property

    ''****************************************************************************************************
    ''Purpose:  Maximum Line Depth
    ''Inputs:  Maximum Line Depth Value
    ''Output:  
    ''****************************************************************************************************
    Public Property MaxLSDepth() As Double
        Get
            ' The value is recomputed on every read from IsSunCavity, LSCircleNumber and the
            ' circle depths fetched by GetCircleDepth and converted by EvaluateToDouble; it starts
            ' at 0, and a non-sun cavity always gets that 0.
            Dim dblLsDepth As Double = 0
            ' Only sun cavities get a depth here, which also makes OffsetDistance for a non-sun
            ' cavity that is not an undercut equal to 0 minus LSDepth.
            If IsSunCavity Then
                ' LSCircleNumber is a string compared with 0 as a number, so it must hold numeric
                ' text whenever IsSunCavity is true; a negative number matches neither branch and
                ' leaves the result at 0.
                If LSCircleNumber > 0 Then
                    ' Adds circle 0's depth to the depth of the circle named by LSCircleNumber:
                    ' with LSCircleNumber "3", and EvaluateToDouble giving 10 for circle 0 and 4.5
                    ' for circle 3, the result is 14.5. CShort needs the number to fit a Short,
                    ' and a fraction such as "2.5" rounds to 2.
                    dblLsDepth = _
                                EvaluateToDouble(GetCircleDepth(0)) + EvaluateToDouble(GetCircleDepth(CShort(LSCircleNumber)))
                ElseIf LSCircleNumber = 0 Then
                    ' When LSCircleNumber is 0 only circle 0's depth counts, so the same circle is
                    ' not added twice; with circle 0 at 10 the result is 10.
                    dblLsDepth = _
                                EvaluateToDouble(GetCircleDepth(0))
                End If
            End If
            MaxLSDepth = dblLsDepth
        End Get
        Set(ByVal Val As Double)
            mvarMaxLSDepth = Val
        End Set
    End Property
    Public Property LSCircleNumber() As String
        Get
            ' Kept as text; MaxLSDepth converts it both for the comparison with 0 and, through
            ' CShort, to pick the circle whose depth it adds.
            LSCircleNumber = mvarLSCircleNumber
        End Get
        Set(ByVal Val As String)
            mvarLSCircleNumber = Val
        End Set
    End Property
    ''****************************************************************************************************
    ''Purpose:  Minimum Line Depth
    ''Inputs:  Minimum Line Depth Value
    ''Output:  
    ''****************************************************************************************************
    Public Property MinLSDepth() As String
        Get
            ' A plain stored string; neither MaxLSDepth nor OffsetDistance reads it.
            MinLSDepth = mvarMinLSDepth
        End Get
        Set(ByVal Val As String)
            mvarMinLSDepth = Val
        End Set
    End Property

    ''****************************************************************************************************
    ''Purpose: To set Machine Depth1 Property.
    ''Inputs:  Machine Depth1 Property Value  as string.
    ''****************************************************************************************************
    Public Property MachineDepth1() As String
        Get
            ' MachineDepth1-7, MachineDia1-7, MachineOperation1-7 and MachineTool1-7 are four
            ' parallel sets of seven plain string slots; nothing in this class ties slot n of one
            ' set to slot n of another, so callers must keep them aligned themselves.
            MachineDepth1 = mvarMachineDepth1
        End Get
        Set(ByVal Val As String)
            mvarMachineDepth1 = Val
        End Set
    End Property
    ''****************************************************************************************************
    ''Purpose: To set Machine Depth2 Property.
    ''Inputs:  Machine Depth2 Property Value  as string.
    ''****************************************************************************************************
    Public Property MachineDepth2() As String
        Get
            MachineDepth2 = mvarMachineDepth2
        End Get
        Set(ByVal Val As String)
            mvarMachineDepth2 = Val
        End Set
    End Property
    ''****************************************************************************************************
    ''Purpose: To set Machine Depth3 Property.
    ''Inputs:  Machine Depth3 Property Value  as string.
    ''****************************************************************************************************
    Public Property MachineDepth3() As String
        Get
            MachineDepth3 = mvarMachineDepth3
        End Get
        Set(ByVal Val As String)
            mvarMachineDepth3 = Val
        End Set
    End Property
    ''****************************************************************************************************
    ''Purpose: To set Machine Depth4 Property.
    ''Inputs:  Machine Depth4 Property Value  as string.
    ''****************************************************************************************************
    Public Property MachineDepth4() As String
        Get
            MachineDepth4 = mvarMachineDepth4
        End Get
        Set(ByVal Val As String)
            mvarMachineDepth4 = Val
        End Set
    End Property
    ''****************************************************************************************************
    ''Purpose: To set Machine Depth5 Property.
    ''Inputs:  Machine Depth5 Property Value  as string.
    ''****************************************************************************************************
    Public Property MachineDepth5() As String
        Get
            MachineDepth5 = mvarMachineDepth5
        End Get
        Set(ByVal Val As String)
            mvarMachineDepth5 = Val
        End Set
    End Property
    ''****************************************************************************************************
    ''Purpose: To set Machine Depth6 Property.
    ''Inputs:  Machine Depth6 Property Value  as string.
    ''****************************************************************************************************
    Public Property MachineDepth6() As String
        Get
            MachineDepth6 = mvarMachineDepth6
        End Get
        Set(ByVal Val As String)
            mvarMachineDepth6 = Val
        End Set
    End Property
    ''****************************************************************************************************
    ''Purpose: To set Machine Depth7 Property.
    ''Inputs:  Machine Depth7 Property Value  as string.
    ''****************************************************************************************************
    Public Property MachineDepth7() As String
        Get
            MachineDepth7 = mvarMachineDepth7
        End Get
        Set(ByVal Val As String)
            mvarMachineDepth7 = Val
        End Set
    End Property
    ''****************************************************************************************************
    ''Purpose: To set Machine Dia1 Property.
    ''Inputs:  Machine Dia1 Property Value  as string.
    ''****************************************************************************************************
    Public Property MachineDia1() As String
        Get
            MachineDia1 = mvarMachineDia1
        End Get
        Set(ByVal Val As String)
            mvarMachineDia1 = Val
        End Set
    End Property
    ''****************************************************************************************************
    ''Purpose: To set Machine Dia2 Property.
    ''Inputs:  Machine Dia2 Property Value  as string.
    ''****************************************************************************************************
    Public Property MachineDia2() As String
        Get
            MachineDia2 = mvarMachineDia2
        End Get
        Set(ByVal Val As String)
            mvarMachineDia2 = Val
        End Set
    End Property
    ''****************************************************************************************************
    ''Purpose: To set Machine Dia3 Property.
    ''Inputs:  Machine Dia3 Property Value  as string.
    ''****************************************************************************************************
    Public Property MachineDia3() As String
        Get
            MachineDia3 = mvarMachineDia3
        End Get
        Set(ByVal Val As String)
            mvarMachineDia3 = Val
        End Set
    End Property
    ''****************************************************************************************************
    ''Purpose: To set Machine Dia4 Property.
    ''Inputs:  Machine Dia4 Property Value  as string.
    ''****************************************************************************************************
    Public Property MachineDia4() As String
        Get
            MachineDia4 = mvarMachineDia4
        End Get
        Set(ByVal Val As String)
            mvarMachineDia4 = Val
        End Set
    End Property
    ''****************************************************************************************************
    ''Purpose: To set Machine Dia5 Property.
    ''Inputs:  Machine Dia5 Property Value  as string.
    ''****************************************************************************************************
    Public Property MachineDia5() As String
        Get
            MachineDia5 = mvarMachineDia5
        End Get
        Set(ByVal Val As String)
            mvarMachineDia5 = Val
        End Set
    End Property
    ''****************************************************************************************************
    ''Purpose: To set Machine Dia6 Property.
    ''Inputs:  Machine Dia6 Property Value  as string.
    ''****************************************************************************************************
    Public Property MachineDia6() As String
        Get
            MachineDia6 = mvarMachineDia6
        End Get
        Set(ByVal Val As String)
            mvarMachineDia6 = Val
        End Set
    End Property
    ''****************************************************************************************************
    ''Purpose: To set Machine Dia7 Property.
    ''Inputs:  Machine Dia7 Property Value  as string.
    ''****************************************************************************************************
    Public Property MachineDia7() As String
        Get
            MachineDia7 = mvarMachineDia7
        End Get
        Set(ByVal Val As String)
            mvarMachineDia7 = Val
        End Set
    End Property
    ''****************************************************************************************************
    ''Purpose: To set Machine Operation1 Property.
    ''Inputs:  Machine Operation1 Property Value  as string.
    ''****************************************************************************************************
    Public Property MachineOperation1() As String
        Get
            MachineOperation1 = mvarMachineOperation1
        End Get
        Set(ByVal Val As String)
            mvarMachineOperation1 = Val
        End Set
    End Property
    ''****************************************************************************************************
    ''Purpose: To set Machine Operation2 Property.
    ''Inputs:  Machine Operation2 Property Value  as string.
    ''****************************************************************************************************
    Public Property MachineOperation2() As String
        Get
            MachineOperation2 = mvarMachineOperation2
        End Get
        Set(ByVal Val As String)
            mvarMachineOperation2 = Val
        End Set
    End Property
    ''****************************************************************************************************
    ''Purpose: To set Machine Operation3 Property.
    ''Inputs:  Machine Operation3 Property Value  as string.
    ''****************************************************************************************************
    Public Property MachineOperation3() As String
        Get
            MachineOperation3 = mvarMachineOperation3
        End Get
        Set(ByVal Val As String)
            mvarMachineOperation3 = Val
        End Set
    End Property
    ''****************************************************************************************************
    ''Purpose: To set Machine Operation4 Property.
    ''Inputs:  Machine Operation4 Property Value  as string.
    ''****************************************************************************************************
    Public Property MachineOperation4() As String
        Get
            MachineOperation4 = mvarMachineOperation4
        End Get
        Set(ByVal Val As String)
            mvarMachineOperation4 = Val
        End Set
    End Property
    ''****************************************************************************************************
    ''Purpose: To set Machine Operation5 Property.
    ''Inputs:  Machine Operation5 Property Value  as string.
    ''****************************************************************************************************
    Public Property MachineOperation5() As String
        Get
            MachineOperation5 = mvarMachineOperation5
        End Get
        Set(ByVal Val As String)
            mvarMachineOperation5 = Val
        End Set
    End Property
    ''****************************************************************************************************
    ''Purpose: To set Machine Operation6 Property.
    ''Inputs:  Machine Operation6 Property Value  as string.
    ''****************************************************************************************************
    Public Property MachineOperation6() As String
        Get
            MachineOperation6 = mvarMachineOperation6
        End Get
        Set(ByVal Val As String)
            mvarMachineOperation6 = Val
        End Set
    End Property
    ''****************************************************************************************************
    ''Purpose: To set Machine Operation7 Property.
    ''Inputs:  Machine Operation7 Property Value  as string.
    ''****************************************************************************************************
    Public Property MachineOperation7() As String
        Get
            MachineOperation7 = mvarMachineOperation7
        End Get
        Set(ByVal Val As String)
            mvarMachineOperation7 = Val
        End Set
    End Property
    ''****************************************************************************************************
    ''Purpose: To set Machine Tool1 Property.
    ''Inputs:  Machine Tool Property Value  as string.
    ''****************************************************************************************************
    Public Property MachineTool1() As String
        Get
            MachineTool1 = mvarMachineTool1
        End Get
        Set(ByVal Val As String)
            mvarMachineTool1 = Val
        End Set
    End Property
    ''****************************************************************************************************
    ''Purpose: To set Machine Tool2 Property.
    ''Inputs:  Machine Tool Property Value  as string.
    ''****************************************************************************************************
    Public Property MachineTool2() As String
        Get
            MachineTool2 = mvarMachineTool2
        End Get
        Set(ByVal Val As String)
            mvarMachineTool2 = Val
        End Set
    End Property
    ''****************************************************************************************************
    ''Purpose: To set Machine Tool3 Property.
    ''Inputs:  Machine Tool Property Value  as string.
    ''****************************************************************************************************
    Public Property MachineTool3() As String
        Get
            MachineTool3 = mvarMachineTool3
        End Get
        Set(ByVal Val As String)
            mvarMachineTool3 = Val
        End Set
    End Property
    ''****************************************************************************************************
    ''Purpose: To set Machine Tool4 Property.
    ''Inputs:  Machine Tool Property Value  as string.
    ''****************************************************************************************************
    Public Property MachineTool4() As String
        Get
            MachineTool4 = mvarMachineTool4
        End Get
        Set(ByVal Val As String)
            mvarMachineTool4 = Val
        End Set
    End Property
    ''****************************************************************************************************
    ''Purpose: To set Machine Tool5 Property.
    ''Inputs:  Machine Tool Property Value  as string.
    ''****************************************************************************************************
    Public Property MachineTool5() As String
        Get
            MachineTool5 = mvarMachineTool5
        End Get
        Set(ByVal Val As String)
            mvarMachineTool5 = Val
        End Set
    End Property
    ''****************************************************************************************************
    ''Purpose: To set Machine Tool6 Property.
    ''Inputs:  Machine Tool6 Property Value  as string.
    ''****************************************************************************************************
    Public Property MachineTool6() As String
        Get
            MachineTool6 = mvarMachineTool6
        End Get
        Set(ByVal Val As String)
            mvarMachineTool6 = Val
        End Set
    End Property
    ''****************************************************************************************************
    ''Purpose: To set Machine Tool7 Property.
    ''Inputs:  Machine Tool7 Property Value  as string.
    ''****************************************************************************************************
    Public Property MachineTool7() As String
        Get
            MachineTool7 = mvarMachineTool7
        End Get
        Set(ByVal Val As String)
            mvarMachineTool7 = Val
        End Set
    End Property
    ''' <summary>
    ''' Stored separately from Circle12Dia; in this class neither property reads or limits the
    ''' other.
    ''' </summary>
    Public Property MaxCircle12Dia() As String
        Get
            MaxCircle12Dia = mvarMaxCircle12Dia
        End Get
        Set(ByVal Val As String)
            mvarMaxCircle12Dia = Val
        End Set
    End Property
    ''' <summary>
    ''' Kept as entered text, with no numeric check, unit or conversion applied.
    ''' </summary>
    Public Property MaxPressure() As String
        Get
            MaxPressure = mvarMaxPressure
        End Get
        Set(ByVal Val As String)
            mvarMaxPressure = Val
        End Set
    End Property
    ''****************************************************************************************************
    ''Purpose: To set ORing10CavityDia Property.
    ''Inputs:  ORing10CavityDia Property Value  as string.
    ''****************************************************************************************************
    Public Property ORing10CavityDia() As String
        Get
            ' Ten O-ring groups, each with cavity diameter, depth and width, are held as
            ' independent raw strings; the groups appear as 10 and then 1 to 9, an order that has
            ' no effect on how they are stored or read.
            ORing10CavityDia = mvarORing10CavityDia
        End Get
        Set(ByVal Val As String)
            mvarORing10CavityDia = Val
        End Set
    End Property
    ''****************************************************************************************************
    ''Purpose: To set ORing10Depth Property.
    ''Inputs:  ORing10Depth Property Value  as string.
    ''****************************************************************************************************
    Public Property ORing10Depth() As String
        Get
            ORing10Depth = mvarORing10Depth
        End Get
        Set(ByVal Val As String)
            mvarORing10Depth = Val
        End Set
    End Property
    ''****************************************************************************************************
    ''Purpose: To set ORing10Width Property.
    ''Inputs:  ORing10Width Property Value  as string.
    ''****************************************************************************************************
    Public Property ORing10Width() As String
        Get
            ORing10Width = mvarORing10Width
        End Get
        Set(ByVal Val As String)
            mvarORing10Width = Val
        End Set
    End Property
    ''****************************************************************************************************
    ''Purpose: To set ORing1CavityDia Property.
    ''Inputs:  ORing1CavityDia Property Value  as string.
    ''****************************************************************************************************
    Public Property ORing1CavityDia() As String
        Get
            ORing1CavityDia = mvarORing1CavityDia
        End Get
        Set(ByVal Val As String)
            mvarORing1CavityDia = Val
        End Set
    End Property
    ''****************************************************************************************************
    ''Purpose: To set ORing1Depth Property.
    ''Inputs:  ORing1Depth Property Value  as string.
    ''****************************************************************************************************
    Public Property ORing1Depth() As String
        Get
            ORing1Depth = mvarORing1Depth
        End Get
        Set(ByVal Val As String)
            mvarORing1Depth = Val
        End Set
    End Property
    ''****************************************************************************************************
    ''Purpose: To set ORing1Width Property.
    ''Inputs:  ORing1Width Property Value  as string.
    ''****************************************************************************************************
    Public Property ORing1Width() As String
        Get
            ORing1Width = mvarORing1Width
        End Get
        Set(ByVal Val As String)
            mvarORing1Width = Val
        End Set
    End Property
    ''****************************************************************************************************
    ''Purpose: To set ORing2CavityDia Property.
    ''Inputs:  ORing2CavityDia Property Value  as string.
    ''****************************************************************************************************
    Public Property ORing2CavityDia() As String
        Get
            ORing2CavityDia = mvarORing2CavityDia
        End Get
        Set(ByVal Val As String)
            mvarORing2CavityDia = Val
        End Set
    End Property
    ''****************************************************************************************************
    ''Purpose: To set ORing2Depth Property.
    ''Inputs:  ORing2Depth Property Value  as string.
    ''****************************************************************************************************
    Public Property ORing2Depth() As String
        Get
            ORing2Depth = mvarORing2Depth
        End Get
        Set(ByVal Val As String)
            mvarORing2Depth = Val
        End Set
    End Property
    ''****************************************************************************************************
    ''Purpose: To set ORing2Width Property.
    ''Inputs:  ORing2Width Property Value  as string.
    ''****************************************************************************************************
    Public Property ORing2Width() As String
        Get
            ORing2Width = mvarORing2Width
        End Get
        Set(ByVal Val As String)
            mvarORing2Width = Val
        End Set
    End Property
    ''****************************************************************************************************
    ''Purpose: To set ORing3CavityDia Property.
    ''Inputs:  ORing3CavityDia Property Value  as string.
    ''****************************************************************************************************
    Public Property ORing3CavityDia() As String
        Get
            ORing3CavityDia = mvarORing3CavityDia
        End Get
        Set(ByVal Val As String)
            mvarORing3CavityDia = Val
        End Set
    End Property
    ''****************************************************************************************************
    ''Purpose: To set ORing3Depth Property.
    ''Inputs:  ORing3Depth Property Value  as string.
    ''****************************************************************************************************
    Public Property ORing3Depth() As String
        Get
            ORing3Depth = mvarORing3Depth
        End Get
        Set(ByVal Val As String)
            mvarORing3Depth = Val
        End Set
    End Property
    ''****************************************************************************************************
    ''Purpose: To set ORing3Width Property.
    ''Inputs:  ORing3Width Property Value  as string.
    ''****************************************************************************************************
    Public Property ORing3Width() As String
        Get
            ORing3Width = mvarORing3Width
        End Get
        Set(ByVal Val As String)
            mvarORing3Width = Val
        End Set
    End Property
    ''****************************************************************************************************
    ''Purpose: To set ORing4CavityDia Property.
    ''Inputs:  ORing4CavityDia Property Value  as string.
    ''****************************************************************************************************
    Public Property ORing4CavityDia() As String
        Get
            ORing4CavityDia = mvarORing4CavityDia
        End Get
        Set(ByVal Val As String)
            mvarORing4CavityDia = Val
        End Set
    End Property
    ''****************************************************************************************************
    ''Purpose: To set ORing4Depth Property.
    ''Inputs:  ORing4Depth Property Value  as string.
    ''****************************************************************************************************
    Public Property ORing4Depth() As String
        Get
            ORing4Depth = mvarORing4Depth
        End Get
        Set(ByVal Val As String)
            mvarORing4Depth = Val
        End Set
    End Property

    ''****************************************************************************************************
    ''Purpose: To set ORing4Width Property.
    ''Inputs:  ORing4Width Property Value  as string.
    ''****************************************************************************************************
    Public Property ORing4Width() As String
        Get
            ORing4Width = mvarORing4Width
        End Get
        Set(ByVal Val As String)
            mvarORing4Width = Val
        End Set
    End Property

    ''****************************************************************************************************
    ''Purpose: To set ORing5CavityDia Property.
    ''Inputs:  ORing5CavityDia Property Value  as string.
    ''****************************************************************************************************
    Public Property ORing5CavityDia() As String
        Get
            ORing5CavityDia = mvarORing5CavityDia
        End Get
        Set(ByVal Val As String)
            mvarORing5CavityDia = Val
        End Set
    End Property
    ''****************************************************************************************************
    ''Purpose: To set ORing5Depth Property.
    ''Inputs:  ORing5Depth Property Value  as string.
    ''****************************************************************************************************
    Public Property ORing5Depth() As String
        Get
            ORing5Depth = mvarORing5Depth
        End Get
        Set(ByVal Val As String)
            mvarORing5Depth = Val
        End Set
    End Property

    ''****************************************************************************************************
    ''Purpose: To set ORing5Width Property.
    ''Inputs:  ORing5Width Property Value  as string.
    ''****************************************************************************************************
    Public Property ORing5Width() As String
        Get
            ORing5Width = mvarORing5Width
        End Get
        Set(ByVal Val As String)
            mvarORing5Width = Val
        End Set
    End Property

    ''****************************************************************************************************
    ''Purpose: To set ORing6CavityDia Property.
    ''Inputs:  ORing6CavityDia Property Value  as string.
    ''****************************************************************************************************
    Public Property ORing6CavityDia() As String
        Get
            ORing6CavityDia = mvarORing6CavityDia
        End Get
        Set(ByVal Val As String)
            mvarORing6CavityDia = Val
        End Set
    End Property
    ''****************************************************************************************************
    ''Purpose: To set ORing6Depth Property.
    ''Inputs:  ORing6Depth Property Value  as string.
    ''****************************************************************************************************
    Public Property ORing6Depth() As String
        Get
            ORing6Depth = mvarORing6Depth
        End Get
        Set(ByVal Val As String)
            mvarORing6Depth = Val
        End Set
    End Property

    ''****************************************************************************************************
    ''Purpose: To set ORing6Width Property.
    ''Inputs:  ORing6Width Property Value  as string.
    ''****************************************************************************************************
    Public Property ORing6Width() As String
        Get
            ORing6Width = mvarORing6Width
        End Get
        Set(ByVal Val As String)
            mvarORing6Width = Val
        End Set
    End Property

    ''****************************************************************************************************
    ''Purpose: To set ORing7CavityDia Property.
    ''Inputs:  ORing7CavityDia Property Value  as string.
    ''****************************************************************************************************
    Public Property ORing7CavityDia() As String
        Get
            ORing7CavityDia = mvarORing7CavityDia
        End Get
        Set(ByVal Val As String)
            mvarORing7CavityDia = Val
        End Set
    End Property
    ''****************************************************************************************************
    ''Purpose: To set ORing7Depth Property.
    ''Inputs:  ORing7Depth Property Value  as string.
    ''****************************************************************************************************
    Public Property ORing7Depth() As String
        Get
            ORing7Depth = mvarORing7Depth
        End Get
        Set(ByVal Val As String)
            mvarORing7Depth = Val
        End Set
    End Property

    ''****************************************************************************************************
    ''Purpose: To set ORing7Width Property.
    ''Inputs:  ORing7Width Property Value  as string.
    ''****************************************************************************************************
    Public Property ORing7Width() As String
        Get
            ORing7Width = mvarORing7Width
        End Get
        Set(ByVal Val As String)
            mvarORing7Width = Val
        End Set
    End Property

    ''****************************************************************************************************
    ''Purpose: To set ORing8CavityDia Property.
    ''Inputs:  ORing8CavityDia Property Value  as string.
    ''****************************************************************************************************
    Public Property ORing8CavityDia() As String
        Get
            ORing8CavityDia = mvarORing8CavityDia
        End Get
        Set(ByVal Val As String)
            mvarORing8CavityDia = Val
        End Set
    End Property
    ''****************************************************************************************************
    ''Purpose: To set ORing8Depth Property.
    ''Inputs:  ORing8Depth Property Value  as string.
    ''****************************************************************************************************
    Public Property ORing8Depth() As String
        Get
            ORing8Depth = mvarORing8Depth
        End Get
        Set(ByVal Val As String)
            mvarORing8Depth = Val
        End Set
    End Property

    ''****************************************************************************************************
    ''Purpose: To set ORing8Width Property.
    ''Inputs:  ORing8Width Property Value  as string.
    ''****************************************************************************************************
    Public Property ORing8Width() As String
        Get
            ORing8Width = mvarORing8Width
        End Get
        Set(ByVal Val As String)
            mvarORing8Width = Val
        End Set
    End Property

    ''****************************************************************************************************
    ''Purpose: To set ORing9CavityDia Property.
    ''Inputs:  ORing9CavityDia Property Value  as string.
    ''****************************************************************************************************
    Public Property ORing9CavityDia() As String
        Get
            ORing9CavityDia = mvarORing9CavityDia
        End Get
        Set(ByVal Val As String)
            mvarORing9CavityDia = Val
        End Set
    End Property

    ''****************************************************************************************************
    ''Purpose: To set ORing9Depth Property.
    ''Inputs:  ORing9Depth Property Value  as string.
    ''****************************************************************************************************
    Public Property ORing9Depth() As String
        Get
            ORing9Depth = mvarORing9Depth
        End Get
        Set(ByVal Val As String)
            mvarORing9Depth = Val
        End Set
    End Property
    ''****************************************************************************************************
    ''Purpose: To set ORing9Width Property.
    ''Inputs:  ORing9Width Property Value  as string.
    ''****************************************************************************************************
    Public Property ORing9Width() As String
        Get
            ORing9Width = mvarORing9Width
        End Get
        Set(ByVal Val As String)
            mvarORing9Width = Val
        End Set
    End Property

    ''****************************************************************************************************
    ''Purpose: To set CavityCenterModelCord.
    ''Inputs:  CavityCenterModelCord Value as CenterPoint.
    ''Output:  No Output.
    ''****************************************************************************************************
    Public Sub SetCavityCenterModelCord(ByRef CenPoint As CenterPoint)
        ' Copies the three coordinates into the model-coordinate field one by one, then assigns
        ' that field to the block-coordinate field, so both properties start from the same point
        ' after this call. Any separate block coordinate must be set through CavityCenterBlockCord
        ' after this call, because this call overwrites it. CenPoint is only read, even though it
        ' is passed ByRef.
        mvarCavityCenterModelCord.X = CenPoint.X
        mvarCavityCenterModelCord.Y = CenPoint.Y
        mvarCavityCenterModelCord.Z = CenPoint.Z

        'Copy the ModelCoord values into BlockCoordinates
        mvarCavityCenterBlockCord = mvarCavityCenterModelCord
    End Sub
    ''' <summary>
    ''' Unlike SetCavityCenterModelCord, assigning through this setter replaces only the model
    ''' coordinate and leaves CavityCenterBlockCord as it was.
    ''' </summary>
    Public Property CavityCenterModelCord() As CenterPoint
        Get
            CavityCenterModelCord = mvarCavityCenterModelCord
        End Get
        Set(ByVal value As CenterPoint)
            mvarCavityCenterModelCord = value
        End Set
    End Property

    ''' <summary>
    ''' Set either directly here or by SetCavityCenterModelCord, which overwrites it with the model
    ''' coordinate; whichever of the two runs later wins.
    ''' </summary>
    Public Property CavityCenterBlockCord() As CenterPoint
        Get
            CavityCenterBlockCord = mvarCavityCenterBlockCord
        End Get
        Set(ByVal value As CenterPoint)
            mvarCavityCenterBlockCord = value
        End Set
    End Property

    Public Property CavityAxis() As CavityUnitVector
        Get
            CavityAxis = mvarCavityAxis
        End Get
        Set(ByVal value As CavityUnitVector)
            mvarCavityAxis = value
        End Set
    End Property

    Public Property AssemblyName() As String
        Get
            AssemblyName = mvarAssemblyName
        End Get
        Set(ByVal value As String)
            mvarAssemblyName = value
        End Set
    End Property

#Region " Offset Distance "
    '''*****************************************************************************************
    ''' Read the AngleBeta from the collection
    ''' AngleBeta is of two type. All the Cavities have this AngleBeta includding SunCav
    '''******************************************************************************************
    Public Property AngleBeta() As String
        Get
            ' AngleBeta and AngleAlpha are kept as raw text for every kind of cavity; IsSunCavity
            ' changes neither how they are stored nor how they are returned.
            AngleBeta = mvarAngleBeta
        End Get
        Set(ByVal value As String)
            mvarAngleBeta = value
        End Set
    End Property

    '''*****************************************************************************************
    ''' Read the AngleAlpha from the collection
    ''' This will be filled for all the Cavities Including SunCav
    ''' SunCav has only AngleAlpha
    '''*****************************************************************************************
    Public Property AngleAlpha() As String
        Get
            AngleAlpha = mvarAngleAlpha
        End Get
        Set(ByVal value As String)
            mvarAngleAlpha = value
        End Set
    End Property

    '''*****************************************************************************************
    ''' Read the Offset Distance from Cavity Collection
    ''' These Values will be empty for SunCav
    '''*****************************************************************************************
    Public Property OffsetDistance() As String
        Get
            ' The condition uses And, not AndAlso, so CavityType.ToLower runs even for a sun
            ' cavity and CavityType must be non-Nothing on every read. Only a non-sun cavity whose
            ' type matches "Undercut" in any letter case returns the stored offset; every other
            ' cavity gets the computed value.
            If Not IsSunCavity And CavityType.ToLower = "Undercut".ToLower Then
                ' For an undercut, the value set through the setter is returned untouched; for all
                ' other cavities this getter does not read it.
                OffsetDistance = mvarOffsetDistance
            Else
                ' A blank LSDepth is written back as 0 before the subtraction, so reading
                ' OffsetDistance changes LSDepth, and Free3 along with it, from "" to 0.
                If LSDepth = "" Then
                    LSDepth = 0
                End If
                ' The Double difference is turned into text on return: a sun cavity with
                ' MaxLSDepth 14.5 and LSDepth "2" gives "12.5", while a non-undercut, non-sun
                ' cavity has MaxLSDepth 0, so LSDepth "2" gives "-2".
                OffsetDistance = MaxLSDepth - LSDepth
            End If
        End Get
        Set(ByVal value As String)
            ' The stored offset matters only for non-sun undercut cavities, the single case in
            ' which the getter returns it.
            mvarOffsetDistance = value
        End Set
    End Property
#End Region

#End Region
#Region " Properties "
    ''*****************************************************************************************
    ''Purpose:  Component ID means the Actual Cavity Name
    ''          
    ''Inputs:   Cavity ID. Component ID can also be Cavity ID
    ''Output:   None
    ''*****************************************************************************************
    Public Property ComponentID() As String
        Get
            ' Stored independently of CavityID; setting one does not change the other.
            ComponentID = mvarComponentID
        End Get
        Set(ByVal value As String)
            mvarComponentID = value
        End Set
    End Property

    Public Property DisplayName() As String
        Get
            DisplayName = mvarDisplayName
        End Get
        Set(ByVal value As String)
            mvarDisplayName = value
        End Set
    End Property

    Public Property IsActiveCavity() As Boolean
        Get
            IsActiveCavity = mvarIsActiveCavity
        End Get
        Set(ByVal value As Boolean)
            mvarIsActiveCavity = value
        End Set
    End Property

    Public Property IsVirtualCavity() As Boolean
        Get
            IsVirtualCavity = mvarIsVirtualCavity
        End Get
        Set(ByVal value As Boolean)
            mvarIsVirtualCavity = value
        End Set
    End Property

    ''' <summary>
    ''' This flag decides whether MaxLSDepth computes a depth, whether Free5 returns OffsetDistance
    ''' and whether OffsetDistance can return its stored value, so changing it alters those three
    ''' results without touching their stored fields.
    ''' </summary>
    Public Property IsSunCavity() As Boolean
        Get
            IsSunCavity = mvarIsSunCavity
        End Get
        Set(ByVal value As Boolean)
            mvarIsSunCavity = value
        End Set
    End Property

    Public Property IsFootPrint() As Boolean
        Get
            IsFootPrint = mvarIsFootPrint
        End Get
        Set(ByVal value As Boolean)
            mvarIsFootPrint = value
        End Set
    End Property

    Public Property IsDimensionedFromThisCav() As Boolean
        Get
            IsDimensionedFromThisCav = mvarIsDimensionedFromThisCav
        End Get
        Set(ByVal value As Boolean)
            mvarIsDimensionedFromThisCav = value
        End Set
    End Property
#End Region
#Region " Methods "

    ''***********************************************************************************************************
    ''Purpose: To Set the Values of Port Conection Hole Size
    ''Inputs:  Port Index and Port Conection Hole Size
    ''Output:  True if the Index is valid
    ''***********************************************************************************************************
    Public Function SetPortConnHoleSize(ByVal nIndex As Short, ByVal vData As String) As Boolean
        ' Each index from 1 to 6 maps to its own field in this set; the bottom-to-top set written
        ' by SetPortConnHoleSizeBottomtoTopOrder is separate, so callers must fill both if both
        ' orders are read.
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
                ' Errors accumulate in StrErrorMessage, which all four port setters share and none
                ' of them clears: with it empty, index 7 gives "Invalid Index :7", and a later
                ' index 0 from any of these setters appends a new line reading "Invalid Index :0".
                If StrErrorMessage <> "" Then
                    StrErrorMessage = StrErrorMessage & vbNewLine & "Invalid Index :" & nIndex
                Else
                    StrErrorMessage = "Invalid Index :" & nIndex
                End If
                ' Nothing is stored for a rejected index, so a caller has to check the False
                ' result or StrErrorMessage to notice that the value was dropped.
                Return False
        End Select
        Return True
    End Function
    ''***********************************************************************************************************
    ''Purpose: To Set the Values of Port Conection Hole Size in Bottom to Top Order
    ''Inputs:  Port Index and Port Conection Hole Size
    ''Output:  True if the Index is valid
    ''***********************************************************************************************************
    Friend Function SetPortConnHoleSizeBottomtoTopOrder(ByVal nIndex As Short, ByVal vData As String) As Boolean
        ' Uses the same 1-to-6 mapping and error handling as SetPortConnHoleSize but writes the
        ' separate bottom-to-top fields; it is Friend, so only code in the same assembly can fill
        ' them, while the matching getter is Public.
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
                If StrErrorMessage <> "" Then
                    StrErrorMessage = StrErrorMessage & vbNewLine & "Invalid Index :" & nIndex
                Else
                    StrErrorMessage = "Invalid Index :" & nIndex
                End If
                Return False
        End Select
        Return True
    End Function

    ''***********************************************************************************************************
    ''Purpose: To Get the Values of Port Conection Hole Size
    ''Inputs:  Port Index
    ''Output:  Port Conection Hole Size
    ''***********************************************************************************************************
    Public Function GetPortConnHoleSize(ByVal nIndex As Short) As String
        ' An index outside 1 to 6 matches no Case, so the function returns Nothing and, unlike the
        ' setter, records no error; a valid index that was never set also returns its field's
        ' unset value.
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
    ''***********************************************************************************************************
    ''Purpose: To Get the Values of Port Conection Hole Size in Bottom to Top Order
    ''Inputs:  Port Index
    ''Output:  Port Conection Hole Size
    ''***********************************************************************************************************
    Public Function GetPortConnHoleSizeBottomtoTopOrder(ByVal nIndex As Short) As String
        ' Reads the bottom-to-top fields only, so index 2 here is independent of index 2 in
        ' GetPortConnHoleSize; indexes outside 1 to 6 return Nothing and add no error message.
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

    ''***********************************************************************************************************
    ''Purpose: To Set the Values of Port Angular Hole Size
    ''Inputs:  Port Index and Port Angular Hole Size
    ''Output:  True if the Index is valid
    ''***********************************************************************************************************
    Public Function SetPortAngularHoleSize(ByVal nIndex As Short, ByVal vData As String) As Boolean
        ' Mirrors SetPortConnHoleSize for angular hole sizes, with its own six fields and the same
        ' append-only error text in StrErrorMessage.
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
                If StrErrorMessage <> "" Then
                    StrErrorMessage = StrErrorMessage & vbNewLine & "Invalid Index :" & nIndex
                Else
                    StrErrorMessage = "Invalid Index :" & nIndex
                End If
                Return False
        End Select
        Return True
    End Function
    ''***********************************************************************************************************
    ''Purpose: To Set the Values of Port Angular Hole Size in Bottom to Top Order
    ''Inputs:  Port Index and Port Angular Hole Size
    ''Output:  True if the Index is valid
    ''***********************************************************************************************************
    Friend Function SetPortAngularSizeBottomtoTopOrder(ByVal nIndex As Short, ByVal vData As String) As Boolean
        ' Writes the bottom-to-top angular fields that GetPortAngularHoleSizeBottomtoTopOrder
        ' reads; like the other bottom-to-top setter it is Friend, while its getter is Public.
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
                If StrErrorMessage <> "" Then
                    StrErrorMessage = StrErrorMessage & vbNewLine & "Invalid Index :" & nIndex
                Else
                    StrErrorMessage = "Invalid Index :" & nIndex
                End If
                Return False
        End Select
        Return True
    End Function

    ''***********************************************************************************************************
    ''Purpose: To Get the Values of Port Angular Hole Size
    ''Inputs:  Port Index
    ''Output:  Port Angular Hole Size
    ''***********************************************************************************************************
    Public Function GetPortAngularHoleSize(ByVal nIndex As Short) As String
        ' Returns Nothing for any index outside 1 to 6 and leaves StrErrorMessage untouched, so a
        ' Nothing result can mean either an unset slot or a bad index.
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
    ''***********************************************************************************************************
    ''Purpose: To Get the Values of Port Angular Hole Size in Bottom to Top Order
    ''Inputs:  Port Index
    ''Output:  Port Angular Hole Size
    ''***********************************************************************************************************
    Public Function GetPortAngularHoleSizeBottomtoTopOrder(ByVal nIndex As Short) As String
        ' Performs the same lookup as GetPortAngularHoleSize, but over the bottom-to-top fields
        ' filled by SetPortAngularSizeBottomtoTopOrder.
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
#End Region
End Class
