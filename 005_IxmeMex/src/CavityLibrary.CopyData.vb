' Fills a Cavity object from one cavity library data row. Numeric columns go through
' GetCultureDependentDoubleStringValue, and text, flag and integer columns are copied as stored.
' copyData is the entry point, and its IsFootprintCav flag picks between the full cavity column
' set and the smaller footprint set. Only the footprint path calls
' ConvertCultureDependentEnvelopDimensionsValues, for the semicolon-separated envelope list. Most
' optional columns are checked for DBNull first, so a null leaves that Cavity property at the
' value it already held.
Imports VelviNex

Partial Public Class CavityLibrary
    Inherits System.IO.IOException

#Region "Private Methods"
    ''' <summary>
    ''' Rebuilds a semicolon-separated envelope list. Each token goes through the numeric
    ''' conversion, except the marker letters A and L, which match in any case and are written back
    ''' unchanged. Every token gets a trailing semicolon, so "L;2.5;A" becomes "L;" plus the
    ''' converted 2.5 plus ";A;". Empty input returns an empty string.
    ''' </summary>
    Private Function ConvertCultureDependentEnvelopDimensionsValues(ByVal Env As String) As String

        Dim strValues As String = ""

        ' If any step throws, the tokens appended before it are what gets returned.
        Try
            If Env <> "" Then
                Dim arrString() As String = Split(Env, ";")
                For i As Integer = 0 To arrString.Length - 1
                    'check the value - is "L" letter used to mark
                    'the Line. It can be used now and it is not culture dependednt
                    If arrString.GetValue(i).ToString.ToUpper = "A" Or _
                        arrString.GetValue(i).ToString.ToUpper = "L" Then
                        strValues &= arrString.GetValue(i) & ";"
                    Else
                        strValues &= GetCultureDependentDoubleStringValue(arrString.GetValue(i)) & ";"
                    End If
                Next
            End If
        Catch ex As Exception

        End Try
        Return strValues
    End Function

    ''' <summary>
    ''' oCavity is passed ByRef and its properties are filled in place. With IsFootprintCav True,
    ''' the sun, step, LS, second thread, port, plug and pressure columns are never read. Instead
    ''' the footprint dimension, envelope and index columns are read.
    ''' </summary>
    Private Sub copyData(ByVal oRow As Data.DataRow, ByRef oCavity As Cavity, _
                          Optional ByVal IsFootprintCav As Boolean = False)
        oCavity.CavityType = oRow.Item("CavityType")
        oCavity.CavityName = oRow.Item("CavityName")
        ' Circle slots 0 through 12, thirteen in all. Angle, depth and diameter are set
        ' separately, so a row may fill only some of them for a circle.
        For i As Integer = 0 To 12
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
        If Not IsFootprintCav Then
            If Not IsDBNull(oRow.Item("IsSunCavity")) Then
                oCavity.IsSunCavity = oRow.Item("IsSunCavity")
            End If
            If Not IsDBNull(oRow.Item("Step0Dia")) Then
                oCavity.Step0Dia = GetCultureDependentDoubleStringValue(oRow.Item("Step0Dia"))
            End If
            If Not IsDBNull(oRow.Item("Step0Depth")) Then
                oCavity.Step0Depth = GetCultureDependentDoubleStringValue(oRow.Item("Step0Depth"))
            End If
            If Not IsDBNull(oRow.Item("Step0Angle")) Then
                oCavity.Step0Angle = GetCultureDependentDoubleStringValue(oRow.Item("Step0Angle"))
            End If
            ' The one LSMinDepth column seeds both the minimum and the current LS depth with the
            ' same value.
            If Not IsDBNull(oRow.Item("LSMinDepth")) Then
                oCavity.MinLSDepth = GetCultureDependentDoubleStringValue(oRow.Item("LSMinDepth"))
                oCavity.LSDepth = GetCultureDependentDoubleStringValue(oRow.Item("LSMinDepth"))
            End If
            If Not IsDBNull(oRow.Item("LSCircleNumber")) Then
                oCavity.LSCircleNumber = oRow.Item("LSCircleNumber")
            End If
        End If
        ' Columns without a suffix feed the first thread set (ThreadSize to ThreadSize1). Columns
        ' with suffix 1 feed the second set (ThreadSize1 to ThreadSize2).
        If Not IsDBNull(oRow.Item("ThreadSize")) Then
            oCavity.ThreadSize1 = GetCultureDependentDoubleStringValue(oRow.Item("ThreadSize"))
        End If
        If Not IsDBNull(oRow.Item("ThreadPitch")) Then
            oCavity.ThreadPitch1 = oRow.Item("ThreadPitch")
        End If
        If Not IsDBNull(oRow.Item("ThreadCircle")) Then
            oCavity.ThreadCircle1 = oRow.Item("ThreadCircle")
        End If
        If Not IsDBNull(oRow.Item("ThreadClass")) Then
            oCavity.ThreadClass1 = oRow.Item("ThreadClass")
        End If
        If Not IsFootprintCav Then
            If Not IsDBNull(oRow.Item("ThreadSize1")) Then
                oCavity.ThreadSize2 = GetCultureDependentDoubleStringValue(oRow.Item("ThreadSize1"))
            End If
            If Not IsDBNull(oRow.Item("ThreadPitch1")) Then
                oCavity.ThreadPitch2 = oRow.Item("ThreadPitch1")
            End If
            If Not IsDBNull(oRow.Item("ThreadCircle1")) Then
                oCavity.ThreadCircle2 = oRow.Item("ThreadCircle1")
            End If
            If Not IsDBNull(oRow.Item("ThreadClass1")) Then
                oCavity.ThreadClass2 = oRow.Item("ThreadClass1")
            End If
            ' Ports 1 through 6. Each port's connecting cavity, depth and diameter are copied only
            ' when present.
            For i As Integer = 1 To 6
                If Not IsDBNull(oRow.Item("Port" & CStr(i) & "ConnectingCavity")) Then
                    oCavity.SetPortConnectingCavity(CShort(i), oRow.Item("Port" & CStr(i) & "ConnectingCavity"))
                End If
                If Not IsDBNull(oRow.Item("Port" & CStr(i) & "Depth")) Then
                    oCavity.SetPortDepth(CShort(i), GetCultureDependentDoubleStringValue(oRow.Item("Port" & CStr(i) & "Depth")))
                End If
                If Not IsDBNull(oRow.Item("Port" & CStr(i) & "Diameter")) Then
                    oCavity.SetPortDia(CShort(i), GetCultureDependentDoubleStringValue(oRow.Item("Port" & CStr(i) & "Diameter")))
                End If
            Next
        End If
        If Not IsFootprintCav Then
            If Not IsDBNull(oRow.Item("PlugHeadHeight")) Then
                oCavity.PlugHeadHeight = GetCultureDependentDoubleStringValue(oRow.Item("PlugHeadHeight"))
            End If
            If Not IsDBNull(oRow.Item("InsertionDepth")) Then
                oCavity.InsertionDepth = GetCultureDependentDoubleStringValue(oRow.Item("InsertionDepth"))
            End If
            If Not IsDBNull(oRow.Item("MaxPressure")) Then
                oCavity.MaxPressure = oRow.Item("MaxPressure")
            End If
        End If
        ' Machining steps 1 through 7 are copied for footprint and normal cavities alike.
        For i As Integer = 1 To 7
            If Not IsDBNull(oRow.Item("MachineDepth" & CStr(i))) Then
                oCavity.SetMachineDepth(CShort(i), GetCultureDependentDoubleStringValue(oRow.Item("MachineDepth" & CStr(i))))
            End If
            If Not IsDBNull(oRow.Item("MachineDia" & CStr(i))) Then
                oCavity.SetMachineDia(CShort(i), GetCultureDependentDoubleStringValue(oRow.Item("MachineDia" & CStr(i))))
            End If
            If Not IsDBNull(oRow.Item("MachineOperation" & CStr(i))) Then
                oCavity.SetMachineOperation(CShort(i), oRow.Item("MachineOperation" & CStr(i)))
            End If
            If Not IsDBNull(oRow.Item("MachineTool" & CStr(i))) Then
                oCavity.SetMachineTool(CShort(i), oRow.Item("MachineTool" & CStr(i)))
            End If
        Next
        If Not IsFootprintCav Then
            If Not IsDBNull(oRow.Item("PlugPort")) Then
                oCavity.PlugPort = oRow.Item("PlugPort")

                ' IsConstructionPort is True only when the trimmed text is exactly "1": " 1 "
                ' gives True, while "01" or "2" give False. If PlugPort is null,
                ' IsConstructionPort keeps its earlier value.
                If oRow.Item("PlugPort").ToString.Trim = "1" Then
                    oCavity.IsConstructionPort = True
                Else
                    oCavity.IsConstructionPort = False
                End If
            End If
            If Not IsDBNull(oRow.Item("FootPrintOEMName")) Then
                oCavity.FootPrintOEMName = oRow.Item("FootPrintOEMName")
            End If
            ' A null IsFootPrint column counts as not a footprint, so this flag is always assigned
            ' on this path.
            If IsDBNull(oRow.Item("IsFootPrint")) Then
                oCavity.IsFootPrint = False
            Else
                oCavity.IsFootPrint = oRow.Item("IsFootPrint")
            End If
        Else
            ' The footprint path forces the flag True without reading the IsFootPrint column.
            oCavity.IsFootPrint = True                      'mark the this cavity is a footprint cavity
            If Not IsDBNull(oRow.Item("FootPrintOEMName")) Then
                oCavity.FootPrintOEMName = oRow.Item("FootPrintOEMName")
            End If
            If Not IsDBNull(oRow.Item("CavityXDim")) Then
                oCavity.CavityXDim = GetCultureDependentDoubleStringValue(oRow.Item("CavityXDim"))
            End If
            If Not IsDBNull(oRow.Item("CavityYDim")) Then
                oCavity.CavityYDim = GetCultureDependentDoubleStringValue(oRow.Item("CavityYDim"))
            End If
            If Not IsDBNull(oRow.Item("EnvelopDimensions")) Then
                ' The envelope string is rebuilt token by token so its numbers pass through the
                ' same conversion as the other dimensions.
                oCavity.EnvelopDimensions = ConvertCultureDependentEnvelopDimensionsValues(oRow.Item("EnvelopDimensions"))
            End If
        End If

        If Not IsDBNull(oRow.Item("PortApplicationName")) Then
            oCavity.PortApplicationName = oRow.Item("PortApplicationName")
        End If

        If Not IsDBNull(oRow.Item("MaxCircle12Dia")) Then
            oCavity.MaxCircle12Dia = GetCultureDependentDoubleStringValue(oRow.Item("MaxCircle12Dia"))
        End If

        ' OrElse skips the comparison with False when the column is DBNull. Null or False gives
        ' False, and any other value gives True.
        If IsDBNull(oRow.Item("IsDimensionedFromThisCav")) OrElse oRow.Item("IsDimensionedFromThisCav") = False Then
            oCavity.IsDimensionedFromThisCav = False
        Else
            oCavity.IsDimensionedFromThisCav = True
        End If

        If IsFootprintCav = True Then
            If Not IsDBNull(oRow.Item("FootprintIndex")) Then
                ' The footprint index is kept as text in Free10, and only for footprint cavities.
                oCavity.Free10 = oRow.Item("FootprintIndex").ToString
            End If
        End If

        ' There is no DBNull check here because DBNull.Value.ToString yields an empty string, so a
        ' null Comments column clears any earlier comment.
        oCavity.Comments = oRow.Item("Comments").ToString
    End Sub

#End Region

End Class
