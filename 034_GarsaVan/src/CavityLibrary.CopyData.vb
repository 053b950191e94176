Imports System.Runtime.InteropServices
Imports PrideLia
Imports System.IO
Imports Microsoft.Office.Interop
Imports System.Data.OleDb

Partial Public Class CavityLibrary
    Inherits IOException


    ''' <summary>
    ''' Copies one library row into oCavity, column by column, through the setters and properties of
    ''' Cavity. IsFootprintCav picks between two column sets: standard rows add sun, step,
    ''' second-thread, port and plug data, while footprint rows add outline size, envelope and
    ''' index. Nullable columns are copied only when present, so oCavity keeps whatever value it
    ''' already held for any null column. Every column read here must exist in the row's table,
    ''' because DataRow.Item throws ArgumentException for an unknown column name.
    ''' </summary>
    Private Sub copyData(ByVal oRow As DataRow, ByRef oCavity As Cavity, Optional ByVal IsFootprintCav As Boolean = False)
        ' These two columns are read with no null check, so a DBNull in either makes CStr throw
        ' InvalidCastException.
        oCavity.CavityType = CStr(oRow.Item("CavityType"))
        oCavity.CavityName = CStr(oRow.Item("CavityName"))

        Dim i As Integer 'index for the diamitor counter
        ' Circle indices run from 0 to 12, so each row holds thirteen circles. Angle, depth and
        ' diameter are each copied on their own, so Circle3Dia can be set while Circle3Angle stays
        ' null and untouched.
        For i = 0 To 12
            If Not oRow.IsNull("Circle" & CStr(i) & "Angle") Then
                oCavity.SetCircleAngle(CShort(i), GetCultureDependentDoubleStringValue(oRow.Item("Circle" & CStr(i) & "Angle")))
            End If
            If Not oRow.IsNull("Circle" & CStr(i) & "Depth") Then
                oCavity.SetCircleDepth(CShort(i), GetCultureDependentDoubleStringValue(oRow.Item("Circle" & CStr(i) & "Depth")))
            End If
            If Not oRow.IsNull("Circle" & CStr(i) & "Dia") Then
                oCavity.SetCircleDia(CShort(i), GetCultureDependentDoubleStringValue(oRow.Item("Circle" & CStr(i) & "Dia")))
            End If

        Next
        ' Sun flag, step 0 geometry and LS settings are read only for standard cavities, so
        ' footprint tables need not carry these columns.
        If Not IsFootprintCav Then
            If Not IsDBNull(oRow.Item("IsSunCavity")) Then oCavity.IsSunCavity = CBool(oRow.Item("IsSunCavity"))
            If Not IsDBNull(oRow.Item("Step0Dia")) Then oCavity.Step0Dia = GetCultureDependentDoubleStringValue(oRow.Item("Step0Dia"))
            If Not IsDBNull(oRow.Item("Step0Depth")) Then oCavity.Step0Depth = GetCultureDependentDoubleStringValue(oRow.Item("Step0Depth"))
            If Not IsDBNull(oRow.Item("Step0Angle")) Then oCavity.Step0Angle = GetCultureDependentDoubleStringValue(oRow.Item("Step0Angle"))
            ' One stored minimum feeds both MinLSDepth and LSDepth, so the working LS depth starts
            ' at its minimum.
            If Not IsDBNull(oRow.Item("LSMinDepth")) Then
                oCavity.MinLSDepth = GetCultureDependentDoubleStringValue(oRow.Item("LSMinDepth"))
                oCavity.LSDepth = GetCultureDependentDoubleStringValue(oRow.Item("LSMinDepth"))
            End If
            If Not IsDBNull(oRow.Item("LSCircleNumber")) Then oCavity.LSCircleNumber = CStr(oRow.Item("LSCircleNumber"))
        End If
        ' Row columns are offset by one from the properties: column ThreadSize fills ThreadSize1,
        ' and column ThreadSize1 below fills ThreadSize2. The first thread set is copied for both
        ' cavity kinds.
        If Not IsDBNull(oRow.Item("ThreadSize")) Then
            oCavity.ThreadSize1 = GetCultureDependentDoubleStringValue(oRow.Item("ThreadSize"))
        End If
        If Not IsDBNull(oRow.Item("ThreadPitch")) Then oCavity.ThreadPitch1 = CStr(oRow.Item("ThreadPitch"))
        If Not IsDBNull(oRow.Item("ThreadCircle")) Then oCavity.ThreadCircle1 = CStr(oRow.Item("ThreadCircle"))
        If Not IsDBNull(oRow.Item("ThreadClass")) Then oCavity.ThreadClass1 = CStr(oRow.Item("ThreadClass"))

        If Not IsFootprintCav Then
            ' The second thread set and the ports exist only for standard cavities.
            If Not IsDBNull(oRow.Item("ThreadSize1")) Then
                oCavity.ThreadSize2 = GetCultureDependentDoubleStringValue(oRow.Item("ThreadSize1"))
            End If
            If Not IsDBNull(oRow.Item("ThreadPitch1")) Then oCavity.ThreadPitch2 = CStr(oRow.Item("ThreadPitch1"))
            If Not IsDBNull(oRow.Item("ThreadCircle1")) Then oCavity.ThreadCircle2 = CStr(oRow.Item("ThreadCircle1"))
            If Not IsDBNull(oRow.Item("ThreadClass1")) Then oCavity.ThreadClass2 = CStr(oRow.Item("ThreadClass1"))

            ' Ports are numbered 1 to 6, unlike the circles, which start at 0. Each port's
            ' connecting cavity, depth and diameter are copied independently when not null.
            For i = 1 To 6
                If Not IsDBNull(oRow.Item("Port" & CStr(i) & "ConnectingCavity")) Then
                    oCavity.SetPortConnectingCavity(CShort(i), (CStr(oRow.Item("Port" & CStr(i) & "ConnectingCavity"))))
                End If
                If Not IsDBNull(oRow.Item("Port" & CStr(i) & "Depth")) Then
                    oCavity.SetPortDepth(CShort(i), GetCultureDependentDoubleStringValue(oRow.Item("Port" & CStr(i) & "Depth")))
                End If
                If Not IsDBNull(oRow.Item("Port" & CStr(i) & "Diameter")) Then
                    oCavity.SetPortDia(CShort(i), GetCultureDependentDoubleStringValue(oRow.Item("Port" & CStr(i) & "Diameter")))
                End If
            Next
        End If

        ' Plug head height, insertion depth and maximum pressure are read only for standard
        ' cavities. MaxPressure is kept as text.
        If Not IsFootprintCav Then
            If Not IsDBNull(oRow.Item("PlugHeadHeight")) Then
                oCavity.PlugHeadHeight = GetCultureDependentDoubleStringValue(oRow.Item("PlugHeadHeight"))
            End If
            If Not IsDBNull(oRow.Item("InsertionDepth")) Then
                oCavity.InsertionDepth = GetCultureDependentDoubleStringValue(oRow.Item("InsertionDepth"))
            End If
            If Not IsDBNull(oRow.Item("MaxPressure")) Then oCavity.MaxPressure = CStr(oRow.Item("MaxPressure"))
        End If

        ' Machining steps 1 to 7 are copied for both cavity kinds, each of depth, diameter,
        ' operation and tool only when its column is not null.
        For i = 1 To 7

            If Not IsDBNull(oRow.Item("MachineDepth" & CStr(i))) Then
                oCavity.SetMachineDepth(CShort(i), GetCultureDependentDoubleStringValue(oRow.Item("MachineDepth" & CStr(i))))
            End If
            If Not IsDBNull(oRow.Item("MachineDia" & CStr(i))) Then
                oCavity.SetMachineDia(CShort(i), GetCultureDependentDoubleStringValue(oRow.Item("MachineDia" & CStr(i))))
            End If
            If Not IsDBNull(oRow.Item("MachineOperation" & CStr(i))) Then
                oCavity.SetMachineOperation(CShort(i), CStr(oRow.Item("MachineOperation" & CStr(i))))
            End If
            If Not IsDBNull(oRow.Item("MachineTool" & CStr(i))) Then
                oCavity.SetMachineTool(CShort(i), CStr(oRow.Item("MachineTool" & CStr(i))))
            End If
        Next


        If Not IsFootprintCav Then
            If Not IsDBNull(oRow.Item("PlugPort")) Then
                oCavity.PlugPort = CStr(oRow.Item("PlugPort"))
                ' The value is trimmed before the test, so " 1 " marks a construction port, while
                ' "01" or any other text clears the flag.
                If oRow.Item("PlugPort").ToString.Trim = "1" Then
                    oCavity.IsConstructionPort = True
                Else
                    oCavity.IsConstructionPort = False
                End If
            End If
            If Not IsDBNull(oRow.Item("FootPrintOEMName")) Then
                oCavity.FootPrintOEMName = CStr(oRow.Item("FootPrintOEMName"))
            End If
            ' A null IsFootPrint column counts as a standard cavity.
            If IsDBNull(oRow.Item("IsFootPrint")) Then
                oCavity.IsFootPrint = False
            Else
                oCavity.IsFootPrint = CBool(oRow.Item("IsFootPrint"))
            End If

        Else
            ' The footprint path sets the flag outright, without reading an IsFootPrint column.
            oCavity.IsFootPrint = True
            If Not IsDBNull(oRow.Item("FootPrintOEMName")) Then
                oCavity.FootPrintOEMName = CStr(oRow.Item("FootPrintOEMName"))
            End If
            If Not IsDBNull(oRow.Item("CavityXDim")) Then
                oCavity.CavityXDim = GetCultureDependentDoubleStringValue(oRow.Item("CavityXDim"))
            End If
            If Not IsDBNull(oRow.Item("CavityYDim")) Then
                oCavity.CavityYDim = GetCultureDependentDoubleStringValue(oRow.Item("CavityYDim"))
            End If
            If Not IsDBNull(oRow.Item("EnvelopDimensions")) Then
                ' The envelope is stored as one string and is passed whole through
                ' ConvertCultureDependentEnvelopDimensionsValues, not through the per-number
                ' conversion used for other columns.
                oCavity.EnvelopDimensions = ConvertCultureDependentEnvelopDimensionsValues(CStr(oRow.Item("EnvelopDimensions")))
            End If
        End If
        ' Port application name and the Circle12 diameter limit are read for both cavity kinds.
        If Not IsDBNull(oRow.Item("PortApplicationName")) Then oCavity.PortApplicationName = CStr(oRow.Item("PortApplicationName"))
        If Not IsDBNull(oRow.Item("MaxCircle12Dia")) Then
            oCavity.MaxCircle12Dia = GetCultureDependentDoubleStringValue(oRow.Item("MaxCircle12Dia"))
        End If

        ' A null reads as False. Any other value that does not compare equal to False sets the
        ' flag to True.
        If IsDBNull(oRow.Item("IsDimensionedFromThisCav")) OrElse oRow.Item("IsDimensionedFromThisCav") = False Then
            oCavity.IsDimensionedFromThisCav = False
        Else
            oCavity.IsDimensionedFromThisCav = True
        End If
        If IsFootprintCav = True Then
            ' Footprint rows keep their FootprintIndex as text in Free10.
            If Not IsDBNull(oRow.Item("FootprintIndex")) Then oCavity.Free10 = oRow.Item("FootprintIndex").ToString
        End If

        ' ToString turns a DBNull comment into an empty string, so Comments is always assigned.
        oCavity.Comments = oRow.Item("Comments").ToString

    End Sub


End Class
