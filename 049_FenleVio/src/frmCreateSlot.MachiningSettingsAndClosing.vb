' Saves the machining-sequence grid into application settings, releases the form's graphics
' helpers and document references when it closes, and routes keyboard shortcuts to the form's
' buttons. The save routine walks a fixed block of cells, four columns (operation, dia, depth,
' remarks) by seven rows, each mapped to its own numbered setting. Each cell's Tag holds the value
' it is compared against, and the settings file is written once at the end only if some setting
' was assigned. KeyDown and KeyPress share two fields: KeyDown records the key and the Shift
' state, and KeyPress acts on them, so KeyDown must run first.
#Region "Imports"


Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.swpublished
Imports SolidWorks.Interop.swcommands
Imports VestLocalization
Imports VESTCavityStructure985

#End Region

Partial Friend Class frmCreateSlot
    Inherits System.Windows.Forms.Form

#Region "Decalre Variables"

    ''Objects

#End Region

    ''' <summary>
    ''' Copies the grid into settings. DataGridView1.Item takes the column first and the row second,
    ''' so Item(2, 3) is the Depth cell of row 3 and feeds MSDepth3. Each cell follows the same
    ''' three-way rule: an empty cell clears its setting, a value equal to the Tag leaves the
    ''' setting as it is, and any other value is stored unless it parses as numeric, in which case
    ''' the setting is cleared.
    ''' </summary>
    Private Sub SaveMachiningSequenceFormatInSetting()
        Try
            ' Set by every branch that assigns a setting, including assignments of an empty
            ' string. It stays False only when every cell matches its Tag, and then Save is
            ' skipped.
            Dim bSettingChange As Boolean = False
            'Operation
            If DataGridView1.Item(0, 0).Value Is Nothing Then
                ' A cell with no value always clears its setting and counts as a change, even if
                ' the setting was already empty.
                My.Settings.MSOperation0 = String.Empty : bSettingChange = True
            Else
                ' Comparison ignores case because both sides go through ToUpperInvariant. For
                ' example, Tag "DRILL" and value "drill" compare equal, so MSOperation0 is left
                ' unchanged. If the Tag is Nothing, calling ToString on it throws. The empty Catch
                ' then ends the whole method, so later cells are skipped and Save is not reached.
                If DataGridView1.Item(0, 0).Value.ToString.ToUpperInvariant <> DataGridView1.Item(0, 0).Tag.ToString.ToUpperInvariant Then
                    ' IsNumeric decides between storing and clearing. For example, "Ream" is
                    ' stored as typed, without the upper-casing used in the comparison, while
                    ' "12.5" or "3" clears the setting.
                    If Not IsNumeric(DataGridView1.Item(0, 0).Value.ToString.ToUpperInvariant) Then
                        My.Settings.MSOperation0 = DataGridView1.Item(0, 0).Value : bSettingChange = True
                    Else
                        ' A numeric entry that differs from the Tag still counts as a change, so
                        ' the cleared value is saved.
                        My.Settings.MSOperation0 = String.Empty : bSettingChange = True
                    End If
                End If
            End If

            'Dia
            If DataGridView1.Item(1, 0).Value Is Nothing Then
                ' Column 1 of row 0 feeds MSDia0 under the same empty, equal-to-Tag and numeric
                ' rules used for the Operation cell.
                My.Settings.MSDia0 = String.Empty : bSettingChange = True
            Else
                If DataGridView1.Item(1, 0).Value.ToString.ToUpperInvariant <> DataGridView1.Item(1, 0).Tag.ToString.ToUpperInvariant Then
                    If Not IsNumeric(DataGridView1.Item(1, 0).Value.ToString.ToUpperInvariant) Then
                        My.Settings.MSDia0 = DataGridView1.Item(1, 0).Value : bSettingChange = True
                    Else
                        My.Settings.MSDia0 = String.Empty : bSettingChange = True
                    End If
                End If
            End If

            'Depth
            If DataGridView1.Item(2, 0).Value Is Nothing Then
                ' Column 2 of row 0 feeds MSDepth0. A numeric depth such as "10" is not kept here;
                ' only non-numeric text survives into the setting.
                My.Settings.MSDepth0 = String.Empty : bSettingChange = True
            Else
                If DataGridView1.Item(2, 0).Value.ToString.ToUpperInvariant <> DataGridView1.Item(2, 0).Tag.ToString.ToUpperInvariant Then
                    If Not IsNumeric(DataGridView1.Item(2, 0).Value.ToString.ToUpperInvariant) Then
                        My.Settings.MSDepth0 = DataGridView1.Item(2, 0).Value : bSettingChange = True
                    Else
                        My.Settings.MSDepth0 = String.Empty : bSettingChange = True
                    End If
                End If
            End If

            'Remarks
            If DataGridView1.Item(3, 0).Value Is Nothing Then
                ' Column 3 of row 0 feeds MSRemarks0, closing the first row's four settings.
                My.Settings.MSRemarks0 = String.Empty : bSettingChange = True
            Else
                If DataGridView1.Item(3, 0).Value.ToString.ToUpperInvariant <> DataGridView1.Item(3, 0).Tag.ToString.ToUpperInvariant Then
                    If Not IsNumeric(DataGridView1.Item(3, 0).Value.ToString.ToUpperInvariant) Then
                        My.Settings.MSRemarks0 = DataGridView1.Item(3, 0).Value : bSettingChange = True
                    Else
                        My.Settings.MSRemarks0 = String.Empty : bSettingChange = True
                    End If
                End If
            End If

            'Operation
            If DataGridView1.Item(0, 1).Value Is Nothing Then
                ' Row 1 starts here. From this point each row repeats the four-column pattern,
                ' with the row index as the setting suffix, for example Item(0, 1) to
                ' MSOperation1.
                My.Settings.MSOperation1 = String.Empty : bSettingChange = True
            Else
                If DataGridView1.Item(0, 1).Value.ToString.ToUpperInvariant <> DataGridView1.Item(0, 1).Tag.ToString.ToUpperInvariant Then
                    If Not IsNumeric(DataGridView1.Item(0, 1).Value.ToString.ToUpperInvariant) Then
                        My.Settings.MSOperation1 = DataGridView1.Item(0, 1).Value : bSettingChange = True
                    Else
                        My.Settings.MSOperation1 = String.Empty : bSettingChange = True
                    End If
                End If
            End If

            'Dia
            If DataGridView1.Item(1, 1).Value Is Nothing Then
                My.Settings.MSDia1 = String.Empty : bSettingChange = True
            Else
                If DataGridView1.Item(1, 1).Value.ToString.ToUpperInvariant <> DataGridView1.Item(1, 1).Tag.ToString.ToUpperInvariant Then
                    If Not IsNumeric(DataGridView1.Item(1, 1).Value.ToString.ToUpperInvariant) Then
                        My.Settings.MSDia1 = DataGridView1.Item(1, 1).Value : bSettingChange = True
                    Else
                        My.Settings.MSDia1 = String.Empty : bSettingChange = True
                    End If
                End If
            End If

            'Depth
            If DataGridView1.Item(2, 1).Value Is Nothing Then
                My.Settings.MSDepth1 = String.Empty : bSettingChange = True
            Else
                If DataGridView1.Item(2, 1).Value.ToString.ToUpperInvariant <> DataGridView1.Item(2, 1).Tag.ToString.ToUpperInvariant Then
                    If Not IsNumeric(DataGridView1.Item(2, 1).Value.ToString.ToUpperInvariant) Then
                        My.Settings.MSDepth1 = DataGridView1.Item(2, 1).Value : bSettingChange = True
                    Else
                        My.Settings.MSDepth1 = String.Empty : bSettingChange = True
                    End If
                End If
            End If
            'Remarks
            If DataGridView1.Item(3, 1).Value Is Nothing Then
                My.Settings.MSRemarks1 = String.Empty : bSettingChange = True
            Else
                If DataGridView1.Item(3, 1).Value.ToString.ToUpperInvariant <> DataGridView1.Item(3, 1).Tag.ToString.ToUpperInvariant Then
                    If Not IsNumeric(DataGridView1.Item(3, 1).Value.ToString.ToUpperInvariant) Then
                        My.Settings.MSRemarks1 = DataGridView1.Item(3, 1).Value : bSettingChange = True
                    Else
                        My.Settings.MSRemarks1 = String.Empty : bSettingChange = True
                    End If
                End If
            End If

            'Operation
            If DataGridView1.Item(0, 2).Value Is Nothing Then
                ' Row 2 cells feed the settings ending in 2. The Tag on each cell must be set for
                ' the comparison to run.
                My.Settings.MSOperation2 = String.Empty : bSettingChange = True
            Else
                If DataGridView1.Item(0, 2).Value.ToString.ToUpperInvariant <> DataGridView1.Item(0, 2).Tag.ToString.ToUpperInvariant Then
                    If Not IsNumeric(DataGridView1.Item(0, 2).Value.ToString.ToUpperInvariant) Then
                        My.Settings.MSOperation2 = DataGridView1.Item(0, 2).Value : bSettingChange = True
                    Else
                        My.Settings.MSOperation2 = String.Empty : bSettingChange = True
                    End If
                End If
            End If

            'Dia
            If DataGridView1.Item(1, 2).Value Is Nothing Then
                My.Settings.MSDia2 = String.Empty : bSettingChange = True
            Else
                If DataGridView1.Item(1, 2).Value.ToString.ToUpperInvariant <> DataGridView1.Item(1, 2).Tag.ToString.ToUpperInvariant Then
                    If Not IsNumeric(DataGridView1.Item(1, 2).Value.ToString.ToUpperInvariant) Then
                        My.Settings.MSDia2 = DataGridView1.Item(1, 2).Value : bSettingChange = True
                    Else
                        My.Settings.MSDia2 = String.Empty : bSettingChange = True
                    End If
                End If
            End If

            'Depth
            If DataGridView1.Item(2, 2).Value Is Nothing Then
                My.Settings.MSDepth2 = String.Empty : bSettingChange = True
            Else
                If DataGridView1.Item(2, 2).Value.ToString.ToUpperInvariant <> DataGridView1.Item(2, 2).Tag.ToString.ToUpperInvariant Then
                    If Not IsNumeric(DataGridView1.Item(2, 2).Value.ToString.ToUpperInvariant) Then
                        My.Settings.MSDepth2 = DataGridView1.Item(2, 2).Value : bSettingChange = True
                    Else
                        My.Settings.MSDepth2 = String.Empty : bSettingChange = True
                    End If
                End If
            End If

            'Remarks
            If DataGridView1.Item(3, 2).Value Is Nothing Then
                My.Settings.MSRemarks2 = String.Empty : bSettingChange = True
            Else
                If DataGridView1.Item(3, 2).Value.ToString.ToUpperInvariant <> DataGridView1.Item(3, 2).Tag.ToString.ToUpperInvariant Then
                    If Not IsNumeric(DataGridView1.Item(3, 2).Value.ToString.ToUpperInvariant) Then
                        My.Settings.MSRemarks2 = DataGridView1.Item(3, 2).Value : bSettingChange = True
                    Else
                        My.Settings.MSRemarks2 = String.Empty : bSettingChange = True
                    End If
                End If
            End If

            'Operation
            If DataGridView1.Item(0, 3).Value Is Nothing Then
                ' Row 3 follows the same pattern, with settings ending in 3.
                My.Settings.MSOperation3 = String.Empty : bSettingChange = True
            Else
                If DataGridView1.Item(0, 3).Value.ToString.ToUpperInvariant <> DataGridView1.Item(0, 3).Tag.ToString.ToUpperInvariant Then
                    If Not IsNumeric(DataGridView1.Item(0, 3).Value.ToString.ToUpperInvariant) Then
                        My.Settings.MSOperation3 = DataGridView1.Item(0, 3).Value : bSettingChange = True
                    Else
                        My.Settings.MSOperation3 = String.Empty : bSettingChange = True
                    End If
                End If
            End If

            'Dia
            If DataGridView1.Item(1, 3).Value Is Nothing Then
                My.Settings.MSDia3 = String.Empty : bSettingChange = True
            Else
                If DataGridView1.Item(1, 3).Value.ToString.ToUpperInvariant <> DataGridView1.Item(1, 3).Tag.ToString.ToUpperInvariant Then
                    If Not IsNumeric(DataGridView1.Item(1, 3).Value.ToString.ToUpperInvariant) Then
                        My.Settings.MSDia3 = DataGridView1.Item(1, 3).Value : bSettingChange = True
                    Else
                        My.Settings.MSDia3 = String.Empty : bSettingChange = True
                    End If
                End If
            End If

            'Depth
            If DataGridView1.Item(2, 3).Value Is Nothing Then
                My.Settings.MSDepth3 = String.Empty : bSettingChange = True
            Else
                If DataGridView1.Item(2, 3).Value.ToString.ToUpperInvariant <> DataGridView1.Item(2, 3).Tag.ToString.ToUpperInvariant Then
                    If Not IsNumeric(DataGridView1.Item(2, 3).Value.ToString.ToUpperInvariant) Then
                        My.Settings.MSDepth3 = DataGridView1.Item(2, 3).Value : bSettingChange = True
                    Else
                        My.Settings.MSDepth3 = String.Empty : bSettingChange = True
                    End If
                End If
            End If

            'Remarks
            If DataGridView1.Item(3, 3).Value Is Nothing Then
                My.Settings.MSRemarks3 = String.Empty : bSettingChange = True
            Else
                If DataGridView1.Item(3, 3).Value.ToString.ToUpperInvariant <> DataGridView1.Item(3, 3).Tag.ToString.ToUpperInvariant Then
                    If Not IsNumeric(DataGridView1.Item(3, 3).Value.ToString.ToUpperInvariant) Then
                        My.Settings.MSRemarks3 = DataGridView1.Item(3, 3).Value : bSettingChange = True
                    Else
                        My.Settings.MSRemarks3 = String.Empty : bSettingChange = True
                    End If
                End If
            End If

            'Operation
            If DataGridView1.Item(0, 4).Value Is Nothing Then
                ' Row 4 follows the same pattern, with settings ending in 4.
                My.Settings.MSOperation4 = String.Empty : bSettingChange = True
            Else
                If DataGridView1.Item(0, 4).Value.ToString.ToUpperInvariant <> DataGridView1.Item(0, 4).Tag.ToString.ToUpperInvariant Then
                    If Not IsNumeric(DataGridView1.Item(0, 4).Value.ToString.ToUpperInvariant) Then
                        My.Settings.MSOperation4 = DataGridView1.Item(0, 4).Value : bSettingChange = True
                    Else
                        My.Settings.MSOperation4 = String.Empty : bSettingChange = True
                    End If
                End If
            End If

            'Dia
            If DataGridView1.Item(1, 4).Value Is Nothing Then
                My.Settings.MSDia4 = String.Empty : bSettingChange = True
            Else
                If DataGridView1.Item(1, 4).Value.ToString.ToUpperInvariant <> DataGridView1.Item(1, 4).Tag.ToString.ToUpperInvariant Then
                    If Not IsNumeric(DataGridView1.Item(1, 4).Value.ToString.ToUpperInvariant) Then
                        My.Settings.MSDia4 = DataGridView1.Item(1, 4).Value : bSettingChange = True
                    Else
                        My.Settings.MSDia4 = String.Empty : bSettingChange = True
                    End If
                End If
            End If

            'Depth
            If DataGridView1.Item(2, 4).Value Is Nothing Then
                My.Settings.MSDepth4 = String.Empty : bSettingChange = True
            Else
                If DataGridView1.Item(2, 4).Value.ToString.ToUpperInvariant <> DataGridView1.Item(2, 4).Tag.ToString.ToUpperInvariant Then
                    If Not IsNumeric(DataGridView1.Item(2, 4).Value.ToString.ToUpperInvariant) Then
                        My.Settings.MSDepth4 = DataGridView1.Item(2, 4).Value : bSettingChange = True
                    Else
                        My.Settings.MSDepth4 = String.Empty : bSettingChange = True
                    End If
                End If
            End If

            'Remarks
            If DataGridView1.Item(3, 4).Value Is Nothing Then
                My.Settings.MSRemarks4 = String.Empty : bSettingChange = True
            Else
                If DataGridView1.Item(3, 4).Value.ToString.ToUpperInvariant <> DataGridView1.Item(3, 4).Tag.ToString.ToUpperInvariant Then
                    If Not IsNumeric(DataGridView1.Item(3, 4).Value.ToString.ToUpperInvariant) Then
                        My.Settings.MSRemarks4 = DataGridView1.Item(3, 4).Value : bSettingChange = True
                    Else
                        My.Settings.MSRemarks4 = String.Empty : bSettingChange = True
                    End If
                End If
            End If

            'Operation
            If DataGridView1.Item(0, 5).Value Is Nothing Then
                ' Row 5 follows the same pattern, with settings ending in 5.
                My.Settings.MSOperation5 = String.Empty : bSettingChange = True
            Else
                If DataGridView1.Item(0, 5).Value.ToString.ToUpperInvariant <> DataGridView1.Item(0, 5).Tag.ToString.ToUpperInvariant Then
                    If Not IsNumeric(DataGridView1.Item(0, 5).Value.ToString.ToUpperInvariant) Then
                        My.Settings.MSOperation5 = DataGridView1.Item(0, 5).Value : bSettingChange = True
                    Else
                        My.Settings.MSOperation5 = String.Empty : bSettingChange = True
                    End If
                End If
            End If

            'Dia
            If DataGridView1.Item(1, 5).Value Is Nothing Then
                My.Settings.MSDia5 = String.Empty : bSettingChange = True
            Else
                If DataGridView1.Item(1, 5).Value.ToString.ToUpperInvariant <> DataGridView1.Item(1, 5).Tag.ToString.ToUpperInvariant Then
                    If Not IsNumeric(DataGridView1.Item(1, 5).Value.ToString.ToUpperInvariant) Then
                        My.Settings.MSDia5 = DataGridView1.Item(1, 5).Value : bSettingChange = True
                    Else
                        My.Settings.MSDia5 = String.Empty : bSettingChange = True
                    End If
                End If
            End If

            'Depth
            If DataGridView1.Item(2, 5).Value Is Nothing Then
                My.Settings.MSDepth5 = String.Empty : bSettingChange = True
            Else
                If DataGridView1.Item(2, 5).Value.ToString.ToUpperInvariant <> DataGridView1.Item(2, 5).Tag.ToString.ToUpperInvariant Then
                    If Not IsNumeric(DataGridView1.Item(2, 5).Value.ToString.ToUpperInvariant) Then
                        My.Settings.MSDepth5 = DataGridView1.Item(2, 5).Value : bSettingChange = True
                    Else
                        My.Settings.MSDepth5 = String.Empty : bSettingChange = True
                    End If
                End If
            End If

            'Remarks
            If DataGridView1.Item(3, 5).Value Is Nothing Then
                My.Settings.MSRemarks5 = String.Empty : bSettingChange = True
            Else
                If DataGridView1.Item(3, 5).Value.ToString.ToUpperInvariant <> DataGridView1.Item(3, 5).Tag.ToString.ToUpperInvariant Then
                    If Not IsNumeric(DataGridView1.Item(3, 5).Value.ToString.ToUpperInvariant) Then
                        My.Settings.MSRemarks5 = DataGridView1.Item(3, 5).Value : bSettingChange = True
                    Else
                        My.Settings.MSRemarks5 = String.Empty : bSettingChange = True
                    End If
                End If
            End If


            'Operation
            If DataGridView1.Item(0, 6).Value Is Nothing Then
                ' Row 6 is the last row read. Rows beyond index 6 are never copied into settings,
                ' and a grid with fewer than seven rows or four columns makes Item throw, which
                ' ends the method without saving.
                My.Settings.MSOperation6 = String.Empty : bSettingChange = True
            Else
                If DataGridView1.Item(0, 6).Value.ToString.ToUpperInvariant <> DataGridView1.Item(0, 6).Tag.ToString.ToUpperInvariant Then
                    If Not IsNumeric(DataGridView1.Item(0, 6).Value.ToString.ToUpperInvariant) Then
                        My.Settings.MSOperation6 = DataGridView1.Item(0, 6).Value : bSettingChange = True
                    Else
                        My.Settings.MSOperation6 = String.Empty : bSettingChange = True
                    End If
                End If
            End If

            'Dia
            If DataGridView1.Item(1, 6).Value Is Nothing Then
                My.Settings.MSDia6 = String.Empty : bSettingChange = True
            Else
                If DataGridView1.Item(1, 6).Value.ToString.ToUpperInvariant <> DataGridView1.Item(1, 6).Tag.ToString.ToUpperInvariant Then
                    If Not IsNumeric(DataGridView1.Item(1, 6).Value.ToString.ToUpperInvariant) Then
                        My.Settings.MSDia6 = DataGridView1.Item(1, 6).Value : bSettingChange = True
                    Else
                        My.Settings.MSDia6 = String.Empty : bSettingChange = True
                    End If
                End If
            End If

            'Depth
            If DataGridView1.Item(2, 6).Value Is Nothing Then
                My.Settings.MSDepth6 = String.Empty : bSettingChange = True
            Else
                If DataGridView1.Item(2, 6).Value.ToString.ToUpperInvariant <> DataGridView1.Item(2, 6).Tag.ToString.ToUpperInvariant Then
                    If Not IsNumeric(DataGridView1.Item(2, 6).Value.ToString.ToUpperInvariant) Then
                        My.Settings.MSDepth6 = DataGridView1.Item(2, 6).Value : bSettingChange = True
                    Else
                        My.Settings.MSDepth6 = String.Empty : bSettingChange = True
                    End If
                End If
            End If

            'Remarks
            If DataGridView1.Item(3, 6).Value Is Nothing Then
                My.Settings.MSRemarks6 = String.Empty : bSettingChange = True
            Else
                If DataGridView1.Item(3, 6).Value.ToString.ToUpperInvariant <> DataGridView1.Item(3, 6).Tag.ToString.ToUpperInvariant Then
                    If Not IsNumeric(DataGridView1.Item(3, 6).Value.ToString.ToUpperInvariant) Then
                        My.Settings.MSRemarks6 = DataGridView1.Item(3, 6).Value : bSettingChange = True
                    Else
                        My.Settings.MSRemarks6 = String.Empty : bSettingChange = True
                    End If
                End If
            End If
            ' Writes the settings file at most once per call, after every cell has been processed,
            ' rather than once for each changed cell.
            If bSettingChange Then
                My.Settings.Save() ' save the settings
            End If
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Runs after the form closes and tears down in order: the graphics helpers, then selection
    ''' state in the application, then the references held by the form. Each helper's CleanUP sits
    ''' in its own Try, so a failure in one helper still lets the others be released.
    ''' </summary>
    Private Sub frmCreateSlot_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            If oCoordinateSystem IsNot Nothing Then
                oCoordinateSystem.CleanUP()
            End If
            ' Set to Nothing even when CleanUP was skipped, as long as no exception occurred
            ' first.
            oCoordinateSystem = Nothing
        Catch ex As Exception

        End Try
        ' The cavity graphics are released independently of the coordinate-system result above.
        Try
            If oCavityGraphics IsNot Nothing Then
                oCavityGraphics.CleanUP()
            End If
            oCavityGraphics = Nothing
        Catch ex As Exception

        End Try
        ' The slot graphics helper is the third and last helper released before selection state is
        ' reset.
        Try
            If oSlotGraphics IsNot Nothing Then
                oSlotGraphics.CleanUP()
            End If

            oSlotGraphics = Nothing
        Catch ex As Exception

        End Try
        Try
            ' The flag is raised before the message pumps below, so any handler that runs during
            ' DoEvents already sees the form as cancelled.
            IsCancel = True
            ' Each DoEvents processes the messages waiting in the queue before the teardown
            ' continues. It is called twice in a row.
            System.Windows.Forms.Application.DoEvents()
            System.Windows.Forms.Application.DoEvents()
            If oApp IsNot Nothing Then
                If oApp.ActiveDoc IsNot Nothing Then
                    ' Selection filters are reset only when a document is open. Otherwise the
                    ' window is still brought forward without touching filters.
                    Call ResetSelectionFilters(oApp)
                End If
                ' Brings the application's main frame to the foreground through its window handle,
                ' using the SetForegroundWindow function from the Windows API.
                Call SetForegroundWindow(oApp.Frame.GetHwnd())
            End If
            If Model IsNot Nothing Then
                ' Passing True to ClearSelection2 also clears selections made through the property
                ' manager, so no entity stays selected once the form is gone.
                Model.ClearSelection2(True)
            End If

            ' From here the form drops every reference it holds, so later code in the same process
            ' finds these fields as Nothing.
            oSelectedCavity = Nothing
            oCavityStruct = Nothing
            oCavityStructColl = Nothing
            Model = Nothing
            oApp = Nothing
            swSelMgr = Nothing
            oCavity = Nothing
            oSlotsObject = Nothing
            oUtility = Nothing
            oPartDoc = Nothing
            resManager = Nothing
            ' myInstance is disposed and then cleared. If Dispose throws, the Catch below still
            ' sets it to Nothing.
            myInstance.Dispose()
            myInstance = Nothing
            ' The form disposes itself last, after the shared fields have been released.
            Me.Dispose()

            ' Forces a garbage collection so that dropped objects are reclaimed now rather than at
            ' a later collection.
            System.GC.Collect()
        Catch ex As Exception
            ' On any failure in the teardown block, myInstance is still cleared and a collection
            ' still runs, but the remaining Nothing assignments after the failing line are
            ' skipped.
            myInstance = Nothing
            System.GC.Collect()
        End Try
    End Sub

    ''' <summary>
    ''' KeyPress carries only a character, so this handler relies on the key code that KeyDown
    ''' stored just before. In Windows Forms, KeyDown is raised before KeyPress for the same
    ''' keystroke.
    ''' </summary>
    Private Sub From_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' Enter presses the OK button as if it had been clicked, running its Click handler.
        If KeyPressKeyCode = Keys.Enter Then
            e.Handled = True 'eat the key press event
            CmdOK.PerformClick()
        ElseIf KeyPressKeyCode = Keys.Tab Then
            ' notShift is True when Shift was not held, so Tab moves focus forward and Shift+Tab
            ' moves it back.
            ProcessTabKey(notShift)
            e.Handled = True 'eat the key press event
        ElseIf KeyPressKeyCode = Keys.Escape Then
            e.Handled = True 'eat the key press event
            ' Escape runs the Cancel button's Click handler in the same way that Enter runs OK.
            CmdCancel.PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' Records the key and the Shift state for the KeyPress handler. The values persist in the
    ''' fields until the next key goes down.
    ''' </summary>
    Private Sub From_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        KeyPressKeyCode = e.KeyCode

        ' notShift is stored inverted because ProcessTabKey takes True to mean forward.
        If e.Shift Then
            notShift = False
        Else
            notShift = True
        End If
    End Sub

    ''' <summary>
    ''' Gives the form focus whenever the pointer enters it, so that key events go to the form
    ''' without a click first.
    ''' </summary>
    Private Sub frmCreateSlot_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseEnter
        Me.Focus()
    End Sub
End Class
