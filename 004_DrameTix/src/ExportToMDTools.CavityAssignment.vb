#Region " Imports "

Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.BoundaryRepresentation
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.Geometry
Imports System.Runtime.InteropServices
Imports AcadBr = Autodesk.AutoCAD.BoundaryRepresentation

Imports HyDrawCAD.PIDDrawDimAnnotation
Imports HyDrawCAD.CatalogDatabase
Imports HyDrawCAD.Buttons
Imports HyDrawCAD.NetLists
Imports HyDrawCAD.Forms
Imports HyDrawCAD.Common
Imports HyDrawCAD.Manifold
Imports HyDrawCAD.LibraryDatabase
Imports HyDrawCAD.Commands
Imports HyDrawCAD.PIDCheckSpec
Imports VestLocalization


#End Region

Partial Public Class ExportToMDTools
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Looks up the step-0 diameter of cavity cavname and makes it component i's circular
    ''' outline. Index i is used both as the grid row and as the index into hydSysComp. Returns
    ''' False only when the library lookup raises an AutoCAD exception; the component and grid
    ''' are then untouched.
    ''' </summary>
    Public Function AssgnSpotFaceCompOutline(ByVal i As Integer, ByVal cavname As String) As Boolean
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
        Dim step0Dia As Double
        Dim cavLib As GarsaVan.CavityLibrary = Nothing
        ' The library connection is always closed in Finally, whether or not the lookup
        ' succeeds.
        Try
            cavLib = New GarsaVan.CavityLibrary(MDToolsLibraryPath, Manifold.LengthUnit)
            step0Dia = CDbl(cavLib.GetStep0Dia(cavname))
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Me.Cursor = System.Windows.Forms.Cursors.Default
            Return False
        Finally
            If cavLib IsNot Nothing Then
                cavLib.CloseConn()
                cavLib = Nothing
            End If
        End Try
        Me.Cursor = System.Windows.Forms.Cursors.Default
        ' Column 3 of the components grid shows the raw diameter, while the stored outline
        ' goes through ValEnvelopeDimension.
        DataGridComponents.Rows(i).Cells(3).Value = step0Dia.ToString()
        hydSysComp(i).InternalProperties.Item("ComponentOutline").Value = PublicFunctions.ValEnvelopeDimension(step0Dia)
        hydSysComp(i).InternalProperties.Item("TypeOfCompOutline").Value = "Circular"
        Return True
    End Function

    ''' <summary>
    ''' Assigns one library cavity to every selected port. The dialog is set up from the
    ''' NoOfPorts and IsFootPrint values of the first selected row only. Each matching port then
    ''' gets a new IsFootPrint from the library, an outline, a grid update and the cavity name
    ''' in its model data.
    ''' </summary>
    Private Sub AsgnPortCavityBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles AsgnPortCavityBtn.Click
        Dim portIndex, selCount, rowCount As Integer
        Dim selectedPorts() As String
        Dim firstPortId As String
        Dim noOfPorts As Integer
        Dim isFootPrint As Boolean
        If DataGridPorts.SelectedRows.Count = 0 Then
            MsgBox(resManager.GetString("NoPortSelected"), MsgBoxStyle.OkOnly, msgboxCaption)
        Else
            selCount = 0
            rowCount = DataGridPorts.RowCount
            ' VB array bounds are inclusive, so this holds rowCount + 1 entries, which is
            ' enough even when every row is selected.
            selectedPorts = New String(rowCount) {}
            ' This is the ID whose port properties configure the dialog below; the other
            ' selected ports are not consulted for that.
            firstPortId = CStr(DataGridPorts.SelectedRows(0).Cells(0).Value)
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            Dim cavityName As String
            Dim cavityDlg As AssignCavityName
            For r As Integer = 0 To DataGridPorts.RowCount - 1
                If DataGridPorts.Rows(r).Selected Then
                    selectedPorts(selCount) = CStr(DataGridPorts.SelectedRows(selCount).Cells(0).Value)
                    selCount += 1
                End If
            Next
            cavityName = ""
            ' Matches by ItemID; if no port matches, noOfPorts and isFootPrint keep their
            ' default values of 0 and False.
            For portIndex = 0 To hydSysPort.Count - 1
                If firstPortId = hydSysPort(portIndex).Symbol.ItemID.Value Then
                    noOfPorts = CInt(hydSysPort(portIndex).InternalProperties.Item("NoOfPorts").Value)
                    isFootPrint = CBool(hydSysPort(portIndex).InternalProperties.Item("IsFootPrint").Value)
                End If
            Next
            ' The resource manager must be set before the dialog is constructed so the dialog
            ' can localise its text.
            AssignCavityName.SetResourceManager(resManager)
            cavityDlg = New AssignCavityName("ports", noOfPorts, isFootPrint, cavityName, userName, password, False, Manifold.LengthUnit, MDToolsMode)
            If ShowModalDialog(cavityDlg) = System.Windows.Forms.DialogResult.OK Then
                Dim selectedCavity As String = cavityDlg.CavityList.SelectedItem.ToString().Trim()
                If selectedCavity <> String.Empty Then
                    Dim msg As String
                    ' Outer loop over selected IDs, inner loop over all ports. The work is
                    ' selCount × hydSysPort.Count, and every port whose ItemID matches is
                    ' updated.
                    For k As Integer = 0 To selCount - 1
                        For portIndex = 0 To hydSysPort.Count - 1
                            If selectedPorts(k) = hydSysPort(portIndex).Symbol.ItemID.Value Then
                                ' Saved so the library-derived IsFootPrint can be rolled back
                                ' if outline assignment throws an AutoCAD exception.
                                Dim oldIsFootPrint As Boolean = CBool(hydSysPort(portIndex).InternalProperties.Item("IsFootPrint").Value)
                                Try
                                    GetNewIsFootPrintForPorts(selectedCavity, portIndex)
                                    ' The grid, the green tick (Tag 1 marks routable) and the
                                    ' model's CavityName change only when the outline
                                    ' assignment reports success. A False result leaves the
                                    ' new IsFootPrint in place but changes nothing visible.
                                    If AssgnDefaultPortOutline(portIndex, selectedCavity) Then
                                        DataGridPorts.Rows(portIndex).Cells(1).Value = selectedCavity
                                        DataGridPorts.Rows(portIndex).Cells(4).Value = My.Resources.GreenTick
                                        DataGridPorts.Rows(portIndex).Cells(4).Tag = 1
                                        hydSysPort(portIndex).ModelData.Item("CavityName").Value = selectedCavity
                                        If hydSysPort(portIndex).ModelData.Item("CavityName").Value <> String.Empty Then AssgnPortCompOutBtn.Enabled = True
                                    End If
                                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                                    Me.Cursor = System.Windows.Forms.Cursors.Default
                                    ' Restores only IsFootPrint; the loop then moves on to the
                                    ' next selected port.
                                    hydSysPort(portIndex).InternalProperties.Item("IsFootPrint").Value = CStr(oldIsFootPrint)
                                End Try
                            End If
                        Next
                    Next
                    msg = resManager.GetString("DoYouWantToUpdateTheCavityNameInTheDrawingAlso")
                    ' The drawing is updated only on Yes; otherwise the cavity names live only
                    ' in the model data and the grid.
                    If MsgBox(msg, MsgBoxStyle.YesNo, msgboxCaption) = MsgBoxResult.Yes Then UpdatePortCavityName()
                End If
            End If
            ' Runs whether the dialog was confirmed or cancelled, so thread and flange counts
            ' are always recomputed.
            SetNoOfThrdedPortsAndFlanges()
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Reads from the cavity library whether cavity cavityNmae is a footprint and writes that
    ''' flag to port i as a string. If the library raises an AutoCAD exception the method exits
    ''' early and the port keeps its old value. Only the spec's Value is used; its names and
    ''' Displayable setting are not copied to the port.
    ''' </summary>
    Public Sub GetNewIsFootPrintForPorts(ByVal cavityNmae As String, ByVal i As Integer)
        Dim isFootPrintSpec As New HyDrawSystem.PropertySpec()
        isFootPrintSpec.InternalName = "IsFootPrint"
        isFootPrintSpec.Name = "Is FootPrint"
        isFootPrintSpec.Displayable = True
        Dim cavLib As GarsaVan.CavityLibrary = Nothing
        Try
            cavLib = New GarsaVan.CavityLibrary(MDToolsLibraryPath, Manifold.LengthUnit)
            isFootPrintSpec.Value = CStr(cavLib.IsFootPrint(cavityNmae))
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Exit Sub
        Finally
            If cavLib IsNot Nothing Then
                cavLib.CloseConn()
                cavLib = Nothing
            End If
        End Try
        ' Reached only when the lookup succeeded, because the Catch exits the method first.
        hydSysPort(i).InternalProperties.Item("IsFootPrint").Value = isFootPrintSpec.Value
    End Sub

    ''' <summary>
    ''' Assigns a cavity to the first selected orifice only. The dialog's OK button Tag supplies
    ''' the plug diameter, which becomes the orifice outline. A NullReferenceException while
    ''' updating is swallowed, leaving any grid cells already written in place.
    ''' </summary>
    Private Sub AsgnCavOrificeBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles AsgnCavOrificeBtn.Click
        If DataGridOrifice.SelectedRows.Count = 0 Then
            MsgBox(resManager.GetString("NoOrificeIsSelected"), MsgBoxStyle.OkOnly, msgboxCaption)
        Else
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            Dim orificeId As String = CStr(DataGridOrifice.SelectedRows(0).Cells(0).Value)
            AssignCavityNameForOrifice.SetResourceManager(resManager)
            ' The leading 1 is passed through to the dialog unchanged; its meaning lies in the
            ' dialog's code.
            Dim cavityDlg As New AssignCavityNameForOrifice(1, userName, password, Manifold.LengthUnit, MDToolsMode)
            If ShowModalDialog(cavityDlg) = System.Windows.Forms.DialogResult.OK Then
                Dim selectedCavity As String = cavityDlg.CavityList.SelectedItem.ToString().Trim()
                If selectedCavity <> String.Empty Then
                    Dim msg As String
                    For o As Integer = 0 To hydSysOrifice.Count - 1
                        If orificeId = hydSysOrifice(o).Symbol.ItemID.Value Then
                            Try
                                DataGridOrifice.Rows(o).Cells(1).Value = selectedCavity
                                DataGridOrifice.Rows(o).Cells(4).Value = My.Resources.GreenTick
                                DataGridOrifice.Rows(o).Cells(4).Tag = 1
                                hydSysOrifice(o).ModelData.Item("CavityName").Value = selectedCavity
                                ' The diameter comes from the dialog's OKBtn.Tag, converted to
                                ' a string, rather than from a fresh library lookup as for
                                ' components.
                                SetOrificePlugOutLine(o, CStr(cavityDlg.OKBtn.Tag))
                            Catch ex As NullReferenceException
                            End Try
                        End If
                    Next
                    msg = resManager.GetString("DoYouWantToUpdateTheCavityNameInTheDrawingAlso")
                    If MsgBox(msg, MsgBoxStyle.YesNo, msgboxCaption) = MsgBoxResult.Yes Then UpdateOrificeCavityName()
                End If
            End If
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Column 2 of the orifice grid shows the diameter. The stored ComponentOutline goes
    ''' through the same ValEnvelopeDimension conversion used for component spot faces.
    ''' </summary>
    Private Sub SetOrificePlugOutLine(ByVal i As Integer, ByVal step0Dia As String)
        Dim dia As Double = CDbl(step0Dia)
        DataGridOrifice.Rows(i).Cells(2).Value = dia.ToString()
        hydSysOrifice(i).InternalProperties.Item("ComponentOutline").Value = PublicFunctions.ValEnvelopeDimension(dia)
    End Sub

    Private Sub DataGridPattern_CellMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles DataGridPattern.CellMouseClick
        ' Only the header (negative row index) is excluded, so clicking any pattern row,
        ' including the first, opens the editor.
        If e.RowIndex >= 0 Then DataGridPattern.BeginEdit(True)
    End Sub

    ''' <summary>
    ''' Switching to through mounting holes first needs a warning confirmation and then a cavity
    ''' choice. On Yes with a non-empty cavity, the model becomes through with 2 holes and the
    ''' mounting face defaults to Bottom if it was None.
    ''' </summary>
    Private Sub thruRdBtn_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles thruRdBtn.CheckedChanged
        ' The warning appears only when the model is not already through, so re-checking an
        ' existing through setting skips it.
        If thruRdBtn.Checked And Not MountingHole.IsThrough Then
            Dim msg As String = " " & resManager.GetString("ManifoldsWithThruMountingHolesAreDifficultToRouteEvenManually")
            msg = msg & Environment.NewLine & " " & resManager.GetString("IfYouUseThruMountingHolesTheProbabilityOfRoutingItSuccessfully") & " "
            msg = msg & Environment.NewLine & " " & resManager.GetString("WillReduceAndTheRoutingTimeWillIncreaseDrastically")
            msg = msg & Environment.NewLine & Environment.NewLine & resManager.GetString("AreYouSureYouWantToUseThruMountingHoles")
            ' Setting ThrdedRdBtn.Checked raises its CheckedChanged handler. If the model had
            ' no threaded holes (NoOfHoles = 0), that handler opens its own cavity dialog.
            If MsgBox(msg, MsgBoxStyle.YesNo, msgboxCaption) = MsgBoxResult.No Then
                ThrdedRdBtn.Checked = True
            Else
                Try
                    CavNmForOrifice.SetResourceManager(resManager)
                    Dim cavDlg As New CavNmForOrifice(userName, password, Manifold.LengthUnit, MDToolsMode, True)
                    If ShowModalDialog(cavDlg) = System.Windows.Forms.DialogResult.OK Then
                        Dim selectedCavity As String = cavDlg.CavitiesLstbx.SelectedItem.ToString().Trim()
                        If selectedCavity <> String.Empty Then
                            ' Cancel or an empty choice leaves the model untouched. In the
                            ' empty case the radio stays checked although IsThrough is
                            ' unchanged.
                            MountingHoleCavityName = selectedCavity
                            MountingHole.IsThrough = True
                            MountingHole.NoOfHoles = 2
                            If MountFaceComb.Text = resManager.GetString("None") Then MountFaceComb.Text = resManager.GetString("Bottom")
                        End If
                    Else
                        ' After a cancelled dialog, the radio button matching the unchanged
                        ' model state is re-selected: threaded if there are holes that are not
                        ' through, otherwise None.
                        If Not MountingHole.IsThrough And MountingHole.NoOfHoles > 0 Then
                            ThrdedRdBtn.Checked = True
                        Else
                            NoneRdioBtn.Checked = True
                        End If
                    End If
                    cavDlg = Nothing
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Face index 0 is never treated as the mounting face. Any other index matches when it
    ''' equals the index GetFaceIndex derives from the combo box text.
    ''' </summary>
    Private Function IsCurrentMountingFace(ByVal FaceIndex As Integer) As Boolean
        If FaceIndex = 0 Then
            Return False
        Else
            If GetFaceIndex(MountFaceComb.Text) = FaceIndex Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns False only when a checkbox for the current mounting face is being cleared and
    ''' the user answers No to keeping valves off that face. Checking a box, or clearing one for
    ''' another face, always returns True. The face index is read from the checkbox Tag, so Tag
    ''' must hold an integer.
    ''' </summary>
    Private Function CheckAndConfirmForValvesOnMountingFace(ByVal Sender As System.Windows.Forms.CheckBox) As Boolean
        If Not Sender.Checked Then
            Dim faceIdx As Integer = CInt(Sender.Tag)
            If IsCurrentMountingFace(faceIdx) Then
                If MsgBox(resManager.GetString("AreYouSureYouDonotWantToKeepTheMountingFaceFreeOfValves"), MsgBoxStyle.YesNo, msgboxCaption) = MsgBoxResult.Yes Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return True
            End If
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Same rule as the valve check, but the confirmation asks about keeping ports off the
    ''' mounting face.
    ''' </summary>
    Private Function CheckAndConfirmaForPortsOnMountingFace(ByVal Sender As System.Windows.Forms.CheckBox) As Boolean
        If Not Sender.Checked Then
            Dim faceIdx As Integer = CInt(Sender.Tag)
            If IsCurrentMountingFace(faceIdx) Then
                If MsgBox(resManager.GetString("AreYouSureYouDonotWantToKeepTheMountingFaceFreeOfPorts"), MsgBoxStyle.YesNo, msgboxCaption) = MsgBoxResult.Yes Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return True
            End If
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Does nothing when the model already has threaded holes that are not through. Otherwise
    ''' it asks for a cavity, and on a non-empty choice sets 2 non-through holes and defaults
    ''' the face to Bottom if it was None.
    ''' </summary>
    Private Sub ThrdedRdBtn_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ThrdedRdBtn.CheckedChanged
        If ThrdedRdBtn.Checked Then
            If Not MountingHole.IsThrough And MountingHole.NoOfHoles > 0 Then
            Else
                CavNmForOrifice.SetResourceManager(resManager)
                Dim cavDlg As New CavNmForOrifice(userName, password, Manifold.LengthUnit, MDToolsMode, True)
                If ShowModalDialog(cavDlg) = System.Windows.Forms.DialogResult.OK Then
                    Dim selectedCavity As String = cavDlg.CavitiesLstbx.SelectedItem.ToString().Trim()
                    If selectedCavity <> String.Empty Then
                        MountingHoleCavityName = selectedCavity
                        MountingHole.IsThrough = False
                        MountingHole.NoOfHoles = 2
                        If MountFaceComb.Text = resManager.GetString("None") Then MountFaceComb.Text = resManager.GetString("Bottom")
                    End If
                Else
                    ' On cancel the previous state is restored: through if the model has
                    ' through holes, otherwise None.
                    If MountingHole.IsThrough And MountingHole.NoOfHoles > 0 Then
                        thruRdBtn.Checked = True
                    Else
                        NoneRdioBtn.Checked = True
                    End If
                End If
                cavDlg = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Wired to Click rather than CheckedChanged, so it runs only on a user click or
    ''' PerformClick, not when code sets Checked.
    ''' </summary>
    Private Sub NoneRdioBtn_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles NoneRdioBtn.Click
        If NoneRdioBtn.Checked Then
            MountingHole.IsThrough = False
            MountingHole.NoOfHoles = 0
            ' Selecting None also disables the button that reassigns the mounting-hole cavity,
            ' since there are no holes to assign.
            MountingHoleCavityName = "BH"
            BtnAssignMountingHoleCavity.Enabled = False
        Else
            BtnAssignMountingHoleCavity.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Returns True if s contains any listed punctuation character or a space; an empty string
    ''' returns False. Calling Contains on a Nothing argument throws NullReferenceException.
    ''' </summary>
    Private Function TextContainsSpecialCharacter(ByVal s As String) As Boolean
        If s.Contains("/") Then
            Return True
        ElseIf s.Contains("$") Then
            Return True
        ElseIf s.Contains("%") Then
            Return True
        ElseIf s.Contains("^") Then
            Return True
        ElseIf s.Contains("&") Then
            Return True
        ElseIf s.Contains("`") Then
            Return True
        ElseIf s.Contains("~") Then
            Return True
        ElseIf s.Contains(";") Then
            Return True
        ElseIf s.Contains("#") Then
            Return True
        ElseIf s.Contains("?") Then
            Return True
        ElseIf s.Contains("\") Then
            Return True
        ElseIf s.Contains(":") Then
            Return True
        ElseIf s.Contains("*") Then
            Return True
        ElseIf s.Contains("?") Then
            Return True
        ElseIf s.Contains("""") Then
            Return True
        ElseIf s.Contains("<") Then
            Return True
        ElseIf s.Contains(">") Then
            Return True
        ElseIf s.Contains("|") Then
            Return True
        ElseIf s.Contains("!") Then
            Return True
        ElseIf s.Contains("@") Then
            Return True
        ElseIf s.Contains(" ") Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Replaces CavitiesDetailsTable with a new empty table each call, so any earlier rows and
    ''' availability results are discarded. Columns added by name only are typed as String, so
    ''' the numbers stored later are held as text.
    ''' </summary>
    Private Sub AddColumnsToCavitiesDetailsTable()
        CavitiesDetailsTable = New System.Data.DataTable()
        CavitiesDetailsTable.TableName = "CavitiesDetailsTable"
        CavitiesDetailsTable.Columns.Add("CavityName")
        CavitiesDetailsTable.Columns.Add("IsRoutable")
        CavitiesDetailsTable.Columns.Add("CavityType")
    End Sub

    ''' <summary>
    ''' Rebuilds the table in a fixed order: all ports, then all components, then all orifices,
    ''' each row starting with IsRoutable 0. In MDTools mode it passes the table to the cavity
    ''' library for availability. Returns False only when that library call raises an AutoCAD
    ''' exception, after a message box.
    ''' </summary>
    Private Function PopulateIsRoutableInCavitiesDetailsTable() As Boolean
        AddColumnsToCavitiesDetailsTable()
        Dim row As System.Data.DataRow
        Dim port As New HyDrawSystem.Port()
        For Each port In hydSysPort
            row = CavitiesDetailsTable.NewRow()
            row(0) = port.ModelData.Item("CavityName").Value
            row(1) = 0
            row(2) = 0
            CavitiesDetailsTable.Rows.Add(row)
        Next
        Dim comp As New HyDrawSystem.Component()
        For Each comp In hydSysComp
            row = CavitiesDetailsTable.NewRow()
            row(0) = comp.ModelData.Item("CavityName").Value
            row(1) = 0
            ' CavityType 1 marks component rows; PopulateDataGrids sends these to
            ' DataGridComponents.
            row(2) = 1
            CavitiesDetailsTable.Rows.Add(row)
        Next
        Dim orifice As New HyDrawSystem.Component()
        For Each orifice In hydSysOrifice
            row = CavitiesDetailsTable.NewRow()
            row(0) = orifice.ModelData.Item("CavityName").Value
            row(1) = 0
            ' CavityType 2 marks orifice rows, matched to DataGridOrifice.
            row(2) = 2
            CavitiesDetailsTable.Rows.Add(row)
        Next
        ' Outside MDTools mode nothing is queried and the method still returns True.
        If Not MDToolsMode Then
        Else
            Dim cavLib As GarsaVan.CavityLibrary = Nothing
            Try
                cavLib = New GarsaVan.CavityLibrary(MDToolsLibraryPath, Manifold.LengthUnit)
                ' PopulateDataGrids reads IsRoutable (column 1) from this same table, so this
                ' call decides every tick or failure mark shown afterwards.
                cavLib.GetCavitiesAvailability(CavitiesDetailsTable)
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                MsgBox(resManager.GetString("UnableToFetchCavitiesAvailabilityFromMdtoolsCavityLibrary"), MsgBoxStyle.OkOnly, msgboxCaption)
                Return False
            Finally
                If cavLib IsNot Nothing Then
                    cavLib.CloseConn()
                    cavLib = Nothing
                End If
            End Try
        End If
        Return True
    End Function

    ''' <summary>
    ''' Shows each table row's IsRoutable value as a GreenTick or Failed image in the grid for
    ''' its CavityType. Tag 1 or 0 records the result next to the image. A separate row counter
    ''' per grid works because rows of each type were added in collection order, which must
    ''' match grid row order.
    ''' </summary>
    Private Function PopulateDataGrids() As Boolean
        Try
            Dim compRow As Integer = 0
            Dim portRow As Integer = 0
            Dim orificeRow As Integer = 0
            Dim dv As New System.Data.DataView(CavitiesDetailsTable)
            For l As Integer = 0 To CavitiesDetailsTable.Rows.Count - 1
                ' Column 2 holds text such as "1", compared numerically through late binding.
                ' A string like "0" converts to False in CBool, so an unchanged row shows
                ' Failed.
                If CavitiesDetailsTable.Rows(l)(2) = 1 Then
                    DataGridComponents.Rows(compRow).Cells(5).Style.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
                    If CBool(CavitiesDetailsTable.Rows(l)(1)) Then
                        DataGridComponents.Rows(compRow).Cells(5).Value = My.Resources.GreenTick
                        DataGridComponents.Rows(compRow).Cells(5).Tag = 1
                    Else
                        DataGridComponents.Rows(compRow).Cells(5).Value = My.Resources.Failed
                        DataGridComponents.Rows(compRow).Cells(5).Tag = 0
                    End If
                    compRow += 1
                ElseIf CavitiesDetailsTable.Rows(l)(2) = 0 Then
                    DataGridPorts.Rows(portRow).Cells(4).Style.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
                    If CBool(CavitiesDetailsTable.Rows(l)(1)) Then
                        DataGridPorts.Rows(portRow).Cells(4).Value = My.Resources.GreenTick
                        DataGridPorts.Rows(portRow).Cells(4).Tag = 1
                    Else
                        DataGridPorts.Rows(portRow).Cells(4).Value = My.Resources.Failed
                        DataGridPorts.Rows(portRow).Cells(4).Tag = 0
                    End If
                    portRow += 1
                ElseIf CavitiesDetailsTable.Rows(l)(2) = 2 Then
                    DataGridOrifice.Rows(orificeRow).Cells(4).Style.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
                    If CBool(CavitiesDetailsTable.Rows(l)(1)) Then
                        DataGridOrifice.Rows(orificeRow).Cells(4).Value = My.Resources.GreenTick
                        DataGridOrifice.Rows(orificeRow).Cells(4).Tag = 1
                    Else
                        DataGridOrifice.Rows(orificeRow).Cells(4).Value = My.Resources.Failed
                        DataGridOrifice.Rows(orificeRow).Cells(4).Tag = 0
                    End If
                    orificeRow += 1
                End If
            Next
            ' Clears the selection only on row 0, where the grid may select by default after
            ' filling; other selected rows are left as they are.
            If DataGridComponents.SelectedRows.Count <> 0 Then DataGridComponents.Rows(0).Selected = False
            If DataGridPorts.SelectedRows.Count <> 0 Then DataGridPorts.Rows(0).Selected = False
            If DataGridOrifice.SelectedRows.Count <> 0 Then DataGridOrifice.Rows(0).Selected = False
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Copies the current manifold's title, face, projection, library and allowance values into
    ''' My.Settings so new designs start from them. An AutoCAD exception is swallowed, so
    ''' settings written before it keep their new values.
    ''' </summary>
    Private Sub SaveDesignDefaultSettings()
        Try
            My.Settings.TitleCheckedBy = Manifold.TitleCheckedBy
            My.Settings.TitleApprovedBy = Manifold.TitleApprovedBy
            My.Settings.TitleDrawnBy = Manifold.TitleDrawnBy
            My.Settings.MountingFace = CInt(Manifold.MountingFace)
            ' Any projection text other than these two exact strings leaves IsFirstAngle
            ' unchanged.
            If Manifold.ProjectionType = "Third Angle" Then
                My.Settings.IsFirstAngle = 0
            ElseIf Manifold.ProjectionType = "First Angle" Then
                My.Settings.IsFirstAngle = 1
            End If
            My.Settings.XDrillLibraryName = Manifold.XDrillLibraryName
            My.Settings.MaterialXSectionListName = Manifold.MaterialXSectionListName
            ' Only the exact text "Inch" selects the inch settings; every other unit writes
            ' the metric pair. Each unit system keeps its own defaults.
            If Manifold.LengthUnit = "Inch" Then
                My.Settings.WallThicknessInch = Manifold.MCAllwInnerBlockThick
                My.Settings.ComponentClearanceInch = Manifold.MCAllwSurfaceThick
            Else
                My.Settings.WallThicknessMetric = Manifold.MCAllwInnerBlockThick
                My.Settings.ComponentClearanceMetric = Manifold.MCAllwSurfaceThick
            End If
            My.Settings.SlendernessRatio = CDbl(Manifold.SlendernessRatio)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Lets the user change the mounting-hole cavity without touching IsThrough or NoOfHoles.
    ''' Nothing happens while None is selected. Cancel or an empty selection keeps the previous
    ''' name.
    ''' </summary>
    Private Sub BtnAssignMountingHoleCavity_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnAssignMountingHoleCavity.Click
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
        If Not NoneRdioBtn.Checked Then
            Try
                CavNmForOrifice.SetResourceManager(resManager)
                Dim cavDlg As New CavNmForOrifice(userName, password, Manifold.LengthUnit, MDToolsMode, True)
                If ShowModalDialog(cavDlg) = System.Windows.Forms.DialogResult.OK Then
                    Dim selectedCavity As String = cavDlg.CavitiesLstbx.SelectedItem.ToString().Trim()
                    If selectedCavity <> String.Empty Then MountingHoleCavityName = selectedCavity
                End If
                cavDlg = Nothing
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
            End Try
        End If
        Me.Cursor = System.Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' Packs xmlStr as ASCII into an XData ResultBuffer: group code 1001 for the application
    ''' name, then 1004 binary chunks of at most 127 bytes.
    ''' </summary>
    Private Function GetBufferFromString(ByVal xmlStr As String, ByVal AppName As String) As ResultBuffer
        Dim rb As New ResultBuffer()
        rb.Add(New TypedValue(1001, AppName))
        Dim encoding As New System.Text.ASCIIEncoding()
        Dim bytes() As Byte
        ' Declared with upper bound 126, so it holds exactly 127 bytes.
        Dim chunk(126) As Byte
        Dim offset As Integer = 0
        bytes = encoding.GetBytes(xmlStr)
        ' The iteration count comes from CInt rounding, so there can be one pass more than
        ' chunks needed; the offset tests below make the extra pass add nothing. For 254
        ' bytes, CInt(253 / 127) = 2 gives three passes: 127 bytes at offset 0, 127 at offset
        ' 127, then nothing at 254.
        For l As Integer = 0 To CInt((bytes.Length - 1) / 127)
            ' Full 127-byte chunks are copied only while more than 127 bytes remain; the final
            ' 1 to 127 bytes go through the Else branch. For 300 bytes this gives 127, 127 and
            ' then 46 at offset 254.
            If offset < bytes.Length - 127 Then
                Array.Copy(bytes, offset, chunk, 0, 127)
                rb.Add(New TypedValue(1004, chunk))
                offset += 127
            Else
                ' The chunk is resized to the exact remainder, so the last 1004 entry carries
                ' no padding. The offset still advances by 127, which pushes it past the end
                ' so any later pass adds nothing.
                If offset < bytes.Length Then
                    Dim remaining As Integer = bytes.Length - offset
                    ReDim chunk(remaining - 1)
                    Array.Copy(bytes, offset, chunk, 0, remaining)
                    rb.Add(New TypedValue(1004, chunk))
                    offset += 127
                End If
            End If
        Next
        ' An empty string yields only the 1001 application-name entry, because offset 0 is not
        ' less than a length of 0.
        Return rb
    End Function

End Class
