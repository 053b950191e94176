Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports VestLocalization.ResManager
Imports System.ServiceModel
Imports VelviNex
Imports IxmeMex

Imports HyDrawCAD.CommonFunctions.PublicFunctions
Imports System.Windows.Forms.Control


Partial Public Class ExportToMDTools
    Inherits System.Windows.Forms.UserControl

    'Sets number of components cartridges and patterns into Manifold bean
    Private Sub SetNumberofCVsandPatterns()
        Dim NoOfCompCatridges As Integer = 0 ' Total No of component cartridges(No of components existing on cavity or a component occupying multiple cavities is counted as one cartridge)
        Dim NoOfCompValves As Integer = 0   ' No of working valves of component cartridges
        Dim NoOfPatternValves As Integer = 0 ' No of working valves of component patterns
        Dim NoOfCompPatterns As Integer = 0  ' Total No of working valves patterns
        Dim str(4) As String

        ' IsFootPrint is compared case-insensitively, so "true" and "True" both count; a value
        ' that is neither TRUE nor FALSE is counted in no total. Example: two FALSE components
        ' with 2 and 3 working ports and one TRUE component with 4 give 2 cartridges, 1 pattern, 5
        ' cartridge valves and 4 pattern valves.
        For j As Integer = 0 To hydSysComp.Count - 1
            If hydSysComp(j).InternalProperties.Item("IsFootPrint").Value.ToUpper = "TRUE" Then
                NoOfCompPatterns = NoOfCompPatterns + 1
                NoOfPatternValves = NoOfPatternValves + hydSysComp(j).InternalProperties.Item("NoOfWorkingPorts").Value
            ElseIf hydSysComp(j).InternalProperties.Item("IsFootPrint").Value.ToUpper = "FALSE" Then
                NoOfCompCatridges = NoOfCompCatridges + 1
                NoOfCompValves = NoOfCompValves + hydSysComp(j).InternalProperties.Item("NoOfWorkingPorts").Value
            End If
        Next

        ' The manifold receives component counts, not working-valve counts;
        ' CheckMaxNoOfCVsPortsAndValvePatterns later tests these two values.
        Manifold.NoOfComponentCartridges = NoOfCompCatridges
        Manifold.NoOfComponentPatterns = NoOfCompPatterns

        ' The working-valve totals are kept only on this control, not on Manifold.
        Me.TotNoOfCompCatridges = NoOfCompValves
        Me.TotNoOfCompValves = NoOfPatternValves

    End Sub

    'Sets number of Ports and Flanges into Manifold bean
    Private Sub SetNoOfThrdedPortsAndFlanges()
        Dim NoOfPorts As Integer = 0
        Dim NoOfPortFlanges As Integer = 0

        ' Each port is either a flange or a threaded port, as decided by the same TRUE/FALSE test
        ' used for components.
        For j As Integer = 0 To hydSysPort.Count - 1
            If hydSysPort(j).InternalProperties.Item("IsFootPrint").Value.ToUpper = "TRUE" Then 'counts as Flange
                NoOfPortFlanges += 1
            ElseIf hydSysPort(j).InternalProperties.Item("IsFootPrint").Value.ToUpper = "FALSE" Then 'counts as threaded port
                NoOfPorts += 1
            End If
        Next

        ' Must run before CheckMaxNoOfCVsPortsAndValvePatterns, which reads NoOfExternalPorts.
        Manifold.NoOfExternalPorts = NoOfPorts
        Manifold.NoOfExternalPortFlanges = NoOfPortFlanges
    End Sub

    'Checks Maximum no of cartridges and Ports
    Private Function CheckMaxNoOfCVsPortsAndValvePatterns(ByRef str As String) As Boolean
        ' Every limit is checked even after one fails, so str collects all messages, each followed
        ' by a new line, and the caller can show them at once.
        Dim Is_Maximum_Reached As Boolean = False
        ' Only threaded ports count toward this limit of 50; flanges are tallied separately and
        ' are not checked here.
        If Manifold.NoOfExternalPorts > 50 Then
            str &= resManager.GetString("NumberOfExternalPortsCannotBeGreaterThanFifty") & " " & Environment.NewLine
            Is_Maximum_Reached = True
        End If

        ' Cartridges and patterns share one limit. Example: 18 cartridges plus 3 patterns gives
        ' 21, which fails, while 15 plus 5 gives exactly 20, which passes.
        If Manifold.NoOfComponentCartridges + Manifold.NoOfComponentPatterns > 20 Then
            str &= resManager.GetString("NumberOfValvesCannotBeGreaterThanTwenty") & " " & Environment.NewLine
            Is_Maximum_Reached = True
        End If

        ' Patterns also have their own limit of five, so 6 patterns fail even when the combined
        ' total is within twenty.
        If Manifold.NoOfComponentPatterns > 5 Then
            str &= resManager.GetString("NumberOfValvesWithPatternCannotBeGreaterThanFive") & " " & Environment.NewLine
            Is_Maximum_Reached = True
        End If
        ' True means every limit holds; False means str now holds at least one message.
        If Is_Maximum_Reached = True Then
            Return False
        Else
            Return True
        End If
    End Function

    'Populates Components(Valves) in datagridview
    Private Function PopulateComponents() As Boolean
        Dim Is_Maximum_Reached As Boolean
        Dim lenOfSVArray As Integer
        ' An upper bound of Count-1 gives one slot per component, enough if every component is a
        ' solenoid valve. With no components the bound is -1, which gives an empty array.
        lenOfSVArray = hydSysComp.Count - 1
        Dim indexOfSV(lenOfSVArray) As Integer
        ' Counts the filled slots of indexOfSV; ChkForSolonoiValves scans only this many entries.
        Dim lenCounter As Integer = 0
        Dim chkSolonoidValve As Boolean
        For j As Integer = 0 To hydSysComp.Count - 1
            ' Rows(j) is the row just added only when the grid starts empty, which keeps row j
            ' paired with hydSysComp(j).
            DataGridComponents.Rows.Add()
            DataGridComponents.Rows(j).Cells.Item(0).Value = hydSysComp(j).Symbol.ItemID.Value
            DataGridComponents.Rows(j).Cells.Item(1).Value = hydSysComp(j).ModelData.Item("BaseModel").Value
            DataGridComponents.Rows(j).Cells.Item(2).Value = hydSysComp(j).ModelData.Item("CavityName").Value
            DataGridComponents.Rows(j).Cells.Item(4).Value = hydSysComp(j).InternalProperties.Item("StampingText").Value
            ' The raw outline property is placed first; PopulateComponentsCompOutLine later
            ' replaces it with a display form or a library value.
            DataGridComponents.Rows(j).Cells.Item(3).Value = hydSysComp(j).InternalProperties.Item("ComponentOutline").Value
            ' Solenoid rows are recorded by index so the outline pass can blank their outline
            ' instead of looking it up.
            If isSolenoidValve(hydSysComp(j).ComponentType) Then
                indexOfSV(lenCounter) = j
                lenCounter = lenCounter + 1
            End If
        Next

        ' A component with a QMCavityName that differs from its current CavityName has its outline
        ' cell cleared. That makes the next pass treat the outline as missing and fetch it again
        ' for the new cavity.
        For i As Integer = 0 To hydSysComp.Count - 1
            Dim IntProp As String = hydSysComp(i).InternalProperties.Item("QMCavityName").Value
            If IntProp Is String.Empty Then
                Continue For
            Else
                If hydSysComp(i).ModelData.Item("CavityName").Value = IntProp Then
                Else
                    DataGridComponents.Rows(i).Cells.Item(3).Value = String.Empty
                End If
            End If
        Next
        ' Receives the solenoid row indexes and their count so it can tell solenoid rows apart row
        ' by row.
        PopulateComponentsCompOutLine(indexOfSV, lenCounter)
        ' A nonzero selected-row count converts to True; clearing the default selection of the
        ' first row leaves the grid with nothing selected.
        If DataGridComponents.SelectedRows.Count Then
            DataGridComponents.Rows(0).Selected = False
        End If
        Return Is_Maximum_Reached
    End Function
    Private Sub PopulateComponentsCompOutLine(ByVal indexOfSolonoidVave() As Integer, ByVal lenOfSVArr As Integer)
        Dim IsComponentCavityNotEmptyFound As Boolean = False
        Dim chkSolonoidValve As Boolean

        ' The first row with a cavity name but no outline is enough to need the cavity library. If
        ' no such row exists, the library is never opened and only existing outlines are
        ' reformatted.
        For i As Integer = 0 To DataGridComponents.RowCount - 1
            'checks if any comp outline is empty and its cavity is not empty
            If DataGridComponents.Rows(i).Cells(3).Value = String.Empty Then
                If DataGridComponents.Rows(i).Cells(2).Value <> String.Empty Then
                    IsComponentCavityNotEmptyFound = True
                    Exit For
                End If
            End If
        Next
        chkSolonoidValve = False
        'connect to mdtool library
        If IsComponentCavityNotEmptyFound Then
            ' If the library cannot be opened, a message is shown and the whole fill stops,
            ' leaving every outline cell as PopulateComponents set it.
            Dim [lib] As CavityLibrary = Nothing
            Try
                If MDToolsMode = True Then
                    [lib] = New CavityLibrary(MDToolsLibraryPath, Manifold.LengthUnit)
                End If
            Catch ex As IO.FileNotFoundException
                MsgBox(resManager.GetString("MdtoolsCavityLibraryCouldNotBeOpenedPleaseCheckTheLibraryExistsAtSpecifiedLibraryPath"), MsgBoxStyle.OkOnly, msgboxCaption)
                [lib] = Nothing
                Exit Sub
            Catch ot As Autodesk.AutoCAD.Runtime.Exception
                MsgBox(resManager.GetString("MdtoolsCavityLibraryCouldNotBeOpenedPleaseCheckTheLibraryExistsAtSpecifiedLibraryPath"), MsgBoxStyle.OkOnly, msgboxCaption)
                [lib] = Nothing
                Exit Sub
            End Try
            ' Each row is first tested against the solenoid index list. Solenoid rows get a blank
            ' outline. Footprint (pattern) rows are skipped in this branch and keep whatever
            ' PopulateComponents wrote.
            For j As Integer = 0 To DataGridComponents.RowCount - 1
                ChkForSolonoiValves(j, chkSolonoidValve, lenOfSVArr, indexOfSolonoidVave)
                If chkSolonoidValve = False Then
                    If hydSysComp(j).InternalProperties.Item("IsFootPrint").Value.ToUpper = "FALSE" Then
                        If DataGridComponents.Rows(j).Cells(3).Value = String.Empty Then
                            If DataGridComponents.Rows(j).Cells(2).Value <> String.Empty Then
                                Dim cavityNo As String = DataGridComponents.Rows(j).Cells(2).Value
                                Dim compCavityOutline As Double
                                Try
                                    'read outline from MDtool
                                    Try
                                        ' GetStep0Dia's result is converted to a number; a result
                                        ' that cannot be converted becomes 0, so the row shows
                                        ' "0".
                                        compCavityOutline = CDbl([lib].GetStep0Dia(cavityNo))
                                    Catch exc As InvalidCastException
                                        compCavityOutline = 0
                                    End Try
                                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                                    PublicFunctions.ProcessServiceException(ex)
                                    CloseCavityLibrary([lib])
                                    Exit Sub
                                End Try
                                ' The grid shows the plain diameter, while the component property
                                ' receives the envelope form built by ValEnvelopeDimension.
                                DataGridComponents.Rows(j).Cells(3).Value = compCavityOutline.ToString

                                hydSysComp(j).InternalProperties.Item("ComponentOutline").Value = ValEnvelopeDimension(compCavityOutline)

                            End If
                        Else 'outline is not empty
                            ' An outline already stored on the component is turned from envelope
                            ' text into display form, for example a diameter or "L*W".
                            DataGridComponents.Rows(j).Cells(3).Value = ReadOutlineForDataGrid(hydSysComp(j).InternalProperties.Item("ComponentOutline").Value)
                        End If
                    End If
                Else
                    DataGridComponents.Rows(j).Cells(3).Value = String.Empty
                End If
            Next
            CloseCavityLibrary([lib])
        Else
            ' No library is needed here. Only rows with a cavity name are reformatted. Both
            ' solenoid and other rows get the reformatted outline, and only the non-solenoid path
            ' catches an AutoCAD runtime error.
            For k As Integer = 0 To DataGridComponents.RowCount - 1
                If DataGridComponents.Rows(k).Cells(2).Value <> String.Empty Then
                    ChkForSolonoiValves(k, chkSolonoidValve, lenOfSVArr, indexOfSolonoidVave)
                    If chkSolonoidValve = False Then
                        Try
                            DataGridComponents.Rows(k).Cells(3).Value = ReadOutlineForDataGrid(hydSysComp(k).InternalProperties.Item("ComponentOutline").Value)
                        Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        End Try
                    Else
                        DataGridComponents.Rows(k).Cells(3).Value = ReadOutlineForDataGrid(hydSysComp(k).InternalProperties.Item("ComponentOutline").Value)
                    End If
                End If
            Next
        End If
    End Sub

    Private Sub PopulateOrificeCompOutLine()
        Dim IsComponentCavityNotEmptyFound As Boolean = False
        For k As Integer = 0 To DataGridOrifice.RowCount - 1
            ' PopulateOrifice always blanks column 2, so any orifice with a cavity name sets this
            ' flag and opens the library.
            If DataGridOrifice.Rows(k).Cells(2).Value = String.Empty Then
                If DataGridOrifice.Rows(k).Cells(1).Value <> String.Empty Then
                    IsComponentCavityNotEmptyFound = True
                    Exit For
                End If
            End If
        Next

        If IsComponentCavityNotEmptyFound Then
            Dim [lib] As CavityLibrary = Nothing
            Try
                ' Unlike the component fill, the library is opened here regardless of MDToolsMode.
                [lib] = New CavityLibrary(MDToolsLibraryPath, Manifold.LengthUnit)
            Catch ex As IO.FileNotFoundException
                MsgBox(resManager.GetString("MdtoolsCavityLibraryCouldNotBeOpenedPleaseCheckTheLibraryExistsAtSpecifiedLibraryPath"), MsgBoxStyle.OkOnly, msgboxCaption)
                [lib] = Nothing
                Exit Sub
            Catch ot As Autodesk.AutoCAD.Runtime.Exception
                MsgBox(resManager.GetString("MdtoolsCavityLibraryCouldNotBeOpenedPleaseCheckTheLibraryExistsAtSpecifiedLibraryPath"), MsgBoxStyle.OkOnly, msgboxCaption)
                [lib] = Nothing
                Exit Sub
            End Try


            For j As Integer = 0 To DataGridOrifice.RowCount - 1
                If DataGridOrifice.Rows(j).Cells(2).Value = String.Empty Then
                    If DataGridOrifice.Rows(j).Cells(1).Value <> String.Empty Then
                        Dim cavityNo As String = DataGridOrifice.Rows(j).Cells(1).Value
                        Dim compCavityOutline As Double
                        Try
                            Try
                                ' Any failure of the lookup or the conversion gives an outline of
                                ' 0 for that plug.
                                compCavityOutline = CDbl([lib].GetStep0Dia(cavityNo))
                            Catch ex As Exception
                                compCavityOutline = 0
                            End Try
                        Catch ex As Autodesk.AutoCAD.Runtime.Exception
                            PublicFunctions.ProcessServiceException(ex)
                            CloseCavityLibrary([lib])
                            Exit Sub
                        End Try
                        DataGridOrifice.Rows(j).Cells(2).Value = compCavityOutline.ToString
                        ' The plug's outline is stored in envelope form and always marked
                        ' Circular, since only a diameter is looked up.
                        hydSysOrifice(j).InternalProperties.Item("ComponentOutline").Value = ValEnvelopeDimension(compCavityOutline)
                        hydSysOrifice(j).InternalProperties.Item("TypeOfCompOutline").Value = "Circular"
                    End If
                Else
                    DataGridOrifice.Rows(j).Cells(2).Value = ReadOutlineForDataGrid(hydSysOrifice(j).InternalProperties.Item("ComponentOutline").Value)
                End If
            Next
            CloseCavityLibrary([lib])
        Else
            ' Only plugs with a cavity name get a display outline; the others keep the blank cell.
            For k As Integer = 0 To DataGridOrifice.RowCount - 1
                If DataGridOrifice.Rows(k).Cells(1).Value <> String.Empty Then
                    Try
                        DataGridOrifice.Rows(k).Cells(2).Value = ReadOutlineForDataGrid(hydSysOrifice(k).InternalProperties.Item("ComponentOutline").Value)
                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    End Try
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Sets the flag to True if j appears among the first lenOfSVArr entries of the index array.
    ''' Example: indexes {1, 4} with length 2 give True for j = 4 and False for j = 2.
    ''' </summary>
    Private Sub ChkForSolonoiValves(ByVal j As Integer, ByRef ChkSolonoidValve As Boolean, ByRef lenOfSVArr As Integer, ByRef indexOfSolonoidVave() As Integer)
        ChkSolonoidValve = False
        For i As Integer = 0 To lenOfSVArr - 1
            If j = indexOfSolonoidVave(i) Then
                ChkSolonoidValve = True
            End If
        Next
    End Sub
    ''' <summary>
    ''' The outline type from GetTypeOfEnvelopeDimension is matched case-insensitively against
    ''' localized type names, and an unknown type yields an empty string.
    ''' </summary>
    Private Function ReadOutlineForDataGrid(ByVal envelopDimension As String) As String
        Dim strLength As String = ""
        Dim strWidth As String = ""
        Dim strHeight As String = ""
        Dim strPercent As String = ""
        Dim strDiameter As String = ""
        Dim strSquareDia As String = ""
        If envelopDimension <> String.Empty Or envelopDimension <> "" Then
            Dim typeOfOutline As String = PublicFunctions.GetTypeOfEnvelopeDimension(envelopDimension)
            If typeOfOutline.ToUpper = resManager.GetString("Circular").ToUpper Then
                ' A circular envelope must have at least three ';'-separated fields. The third
                ' field is doubled as an absolute value, so "12.5" or "-12.5" both pass "25" to
                ' EvaluateToDouble.
                Dim envelopeDim() As String = envelopDimension.ToUpper.Split(";")
                strLength = envelopeDim(2)
                Return EvaluateToDouble(CStr(Math.Abs(CDbl(strLength) * 2)))
            End If
            If typeOfOutline.ToUpper = resManager.GetString("FpEnvelope").ToUpper Then
                ' Footprint envelopes show only the FPEnvelope marker, not their dimensions.
                Return FPEnvelope
            End If
            If typeOfOutline.ToUpper = resManager.GetString("Rectangular").ToUpper Then
                ' Height and percent are read but dropped; only length and width appear, joined by
                ' "*".
                PublicFunctions.GetRectangularDimension(strLength, strWidth, strHeight, strPercent, envelopDimension)
                Return strLength & "*" & strWidth

            End If
        Else
            Return String.Empty
        End If
        Return String.Empty
    End Function

    Private Function PopulatePorts() As Boolean
        ' Same pairing rule as the component grid: the grid must start empty so row j stays paired
        ' with hydSysPort(j).
        For j As Integer = 0 To hydSysPort.Count - 1
            DataGridPorts.Rows.Add()

            DataGridPorts.Rows(j).Cells.Item(0).Value = hydSysPort(j).Symbol.ItemID.Value
            DataGridPorts.Rows(j).Cells.Item(1).Value = hydSysPort(j).ModelData.Item("CavityName").Value
            DataGridPorts.Rows(j).Cells.Item(3).Value = hydSysPort(j).InternalProperties.Item("StampingText").Value
            DataGridPorts.Rows(j).Cells.Item(2).Value = hydSysPort(j).InternalProperties.Item("ComponentOutline").Value

        Next

        ' A port whose QMCavityName differs from its CavityName has its outline cleared, so
        ' PopulatePortsCompOutline fetches it again from the library.
        For i As Integer = 0 To hydSysPort.Count - 1
            Dim IntProp As String = hydSysPort(i).InternalProperties.Item("QMCavityName").Value
            If IntProp Is String.Empty Then
                Continue For
            Else
                If hydSysPort(i).ModelData.Item("CavityName").Value = IntProp Then
                Else
                    DataGridPorts.Rows(i).Cells.Item(2).Value = String.Empty
                End If
            End If
        Next
        PopulatePortsCompOutline()
        If DataGridPorts.SelectedRows.Count Then
            DataGridPorts.Rows(0).Selected = False
        End If
    End Function

    Private Sub PopulateOrifice()
        ' The outline cell is always set blank here, so every plug with a cavity name gets its
        ' outline from the library in PopulateOrificeCompOutLine.
        For j As Integer = 0 To hydSysOrifice.Count - 1
            DataGridOrifice.Rows.Add()
            DataGridOrifice.Rows(j).Cells.Item(0).Value = hydSysOrifice(j).Symbol.ItemID.Value
            DataGridOrifice.Rows(j).Cells.Item(1).Value = hydSysOrifice(j).ModelData.Item("CavityName").Value
            DataGridOrifice.Rows(j).Cells.Item(3).Value = hydSysOrifice(j).InternalProperties.Item("StampingText").Value
            DataGridOrifice.Rows(j).Cells.Item(2).Value = ""
            Dim IntProp As String = hydSysOrifice(j).InternalProperties.Item("QMCavityName").Value
            If IntProp Is String.Empty Then
                Continue For
            Else
                If hydSysOrifice(j).ModelData.Item("CavityName").Value = IntProp Then
                Else
                    DataGridOrifice.Rows(j).Cells.Item(2).Value = String.Empty
                End If
            End If
        Next
        ' Every orifice item counts as one plug, whether or not it has a cavity name.
        Manifold.NoOfOrificePlugs = hydSysOrifice.Count
        PopulateOrificeCompOutLine()
        If DataGridOrifice.SelectedRows.Count Then
            DataGridOrifice.Rows(0).Selected = False
        End If
    End Sub

    Private Sub PopulatePortsCompOutline()
        Dim IsComponentCavityNotEmptyFound As Boolean = False
        ' The library is opened only if at least one port row has a cavity name but no outline.
        For i As Integer = 0 To DataGridPorts.RowCount - 1
            'checks if any comp outline is empty and its cavity is not empty
            If DataGridPorts.Rows(i).Cells(2).Value = String.Empty Then
                If DataGridPorts.Rows(i).Cells(1).Value <> String.Empty Then
                    IsComponentCavityNotEmptyFound = True
                    Exit For
                End If
            End If
        Next
        'connect to mdtool library
        If IsComponentCavityNotEmptyFound Then
            Dim [lib] As CavityLibrary = Nothing
            Try
                [lib] = New CavityLibrary(MDToolsLibraryPath, Manifold.LengthUnit)
            Catch ex As IO.FileNotFoundException
                MsgBox(resManager.GetString("MdtoolsCavityLibraryCouldNotBeOpenedPleaseCheckTheLibraryExistsAtSpecifiedLibraryPath"), MsgBoxStyle.OkOnly, msgboxCaption)
                [lib] = Nothing
                Exit Sub
            Catch ot As Autodesk.AutoCAD.Runtime.Exception
                MsgBox(resManager.GetString("MdtoolsCavityLibraryCouldNotBeOpenedPleaseCheckTheLibraryExistsAtSpecifiedLibraryPath"), MsgBoxStyle.OkOnly, msgboxCaption)
                [lib] = Nothing
                Exit Sub
            End Try

            For j As Integer = 0 To DataGridPorts.RowCount - 1
                If DataGridPorts.Rows(j).Cells(2).Value = String.Empty Then
                    If DataGridPorts.Rows(j).Cells(1).Value <> String.Empty Then
                        Dim cavityNo As String = DataGridPorts.Rows(j).Cells(1).Value
                        ' Threaded ports get a circular outline from the cavity's diameter.
                        ' Flanges get a footprint envelope from the library instead.
                        If hydSysPort(j).InternalProperties.Item("IsFootPrint").Value.ToUpper = "FALSE" Then
                            Dim compCavityOutline As Double
                            Try
                                compCavityOutline = CDbl([lib].GetStep0Dia(cavityNo))
                            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                                PublicFunctions.ProcessServiceException(ex)
                                CloseCavityLibrary([lib])
                                Exit Sub
                            End Try
                            DataGridPorts.Rows(j).Cells(2).Value = compCavityOutline.ToString
                            hydSysPort(j).InternalProperties.Item("ComponentOutline").Value = ValEnvelopeDimension(compCavityOutline)
                            hydSysPort(j).InternalProperties.Item("TypeOfCompOutline").Value = "Circular"
                        Else
                            Dim compCavityOutline As String
                            Try
                                ' The footprint envelope comes back in English units and is
                                ' converted to local units before it is stored.
                                compCavityOutline = DirectCast([lib].GetFootPrintEnvelope(cavityNo), String)
                                compCavityOutline = PublicFunctions.ConvertEnvelopeDimensionFromEnglishToLocal(compCavityOutline)
                            Catch ex1 As EndpointNotFoundException
                                MsgBox(resManager.GetString("UnableToConnectToQuickManifoldsServer"), MsgBoxStyle.OkOnly, msgboxCaption)
                                CloseCavityLibrary([lib])
                                Exit Sub
                            Catch ex2 As CommunicationObjectFaultedException
                                MsgBox(resManager.GetString("UnableToConnectToQuickManifoldsServer"), MsgBoxStyle.OkOnly, msgboxCaption)
                                CloseCavityLibrary([lib])
                                Exit Sub
                            End Try

                            ' The grid shows only the FPEnvelope marker, while the port property
                            ' keeps the full converted envelope and its type.
                            DataGridPorts.Rows(j).Cells(2).Value = FPEnvelope

                            hydSysPort(j).InternalProperties.Item("ComponentOutline").Value = compCavityOutline
                            hydSysPort(j).InternalProperties.Item("TypeOfCompOutline").Value = FPEnvelope

                        End If
                    End If

                Else
                    ' A port that already has an outline is shown in display form, just like
                    ' components and orifices.
                    DataGridPorts.Rows(j).Cells(2).Value = ReadOutlineForDataGrid(hydSysPort(j).InternalProperties.Item("ComponentOutline").Value)
                End If
            Next
            ' The library connection is closed once every row has been handled; any error while
            ' closing is ignored so the fill still finishes.
            Try
                If Not [lib] Is Nothing Then
                    [lib].CloseConn()
                    [lib] = Nothing
                End If
            Catch ex As Exception

            End Try
        Else
            For k As Integer = 0 To DataGridPorts.RowCount - 1
                If DataGridPorts.Rows(k).Cells(1).Value <> String.Empty Then
                    Try
                        DataGridPorts.Rows(k).Cells(2).Value = ReadOutlineForDataGrid(hydSysPort(k).InternalProperties.Item("ComponentOutline").Value)
                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    End Try
                End If
            Next
        End If
    End Sub


    Private Sub CloseCavityLibrary(ByRef [lib] As CavityLibrary)
        Try
            If Not [lib] Is Nothing Then
                [lib].CloseConn()
                [lib] = Nothing
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Sets the manifold's DesignSize to 0.0 and changes nothing else.
    ''' </summary>
    Private Sub setDesignUnits()
        Manifold.DesignSize = 0.0


    End Sub

End Class
