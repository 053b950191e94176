' Builds a dialog that lists the BH cavities of a part's cavity structures and lets the user pick
' a replacement library and mating cavity for each group of identical BH cavities, either as a
' plain through hole or as a through hole with a counterbore. It also lists the remaining non-BH,
' non-LP cavities that have no O-ring groove, so the user can choose an O-ring for each of them.
' Load reads the library path and unit, opens the cavity library and fills both grids. The radio
' buttons rebuild the BH grid, and library edits refill the mating-cavity column. On OK, the input
' structures are cloned into FinalParentStruct and FinalCavStructColl, and the chosen cavity
' geometry is copied onto the clones. The form closes with DialogResult.OK only after both the BH
' rows and the O-ring rows pass validation.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports VESTCavityStructure985
Imports IxmeMex
Imports VelviNex
Imports VestLocalization
Imports VESTReadCavityData985.Extensions.classes
Public Class frmMirrorCopy
    Inherits Form

    ''' <summary>
    ''' These three fields are set only by the constructor, and only when both arguments are
    ''' non-null and the document reports itself as a part. Otherwise they stay at their defaults,
    ''' and GetLibraryPathAndDatabaseUnit passes Nothing on to LayoutVariables.
    ''' </summary>
    Private swApp As SolidWorks.Interop.sldworks.SldWorks
    Private partDoc As SolidWorks.Interop.sldworks.ModelDoc2
    Private LengthUnit As SolidWorks.Interop.swconst.swLengthUnit_e

    ''' <summary>
    ''' Holds the non-client height (title bar plus borders) measured once in Load. SetDialogHeight
    ''' adds it to the summed panel heights so that the client area fits the panels exactly.
    ''' </summary>
    Private CurrentDiffBtwnClientSizeAndFormHeight As Integer

    ''' <summary>
    ''' Shared by every instance of the form and created only by the first constructor call, so
    ''' later dialogs reuse the same resource lookup.
    ''' </summary>
    Shared resManager As ResManager
    ''' <summary>
    ''' Stays False until Load has placed and sized the form. The radio-button handlers check it so
    ''' they do nothing while the designer or Load sets their initial state.
    ''' </summary>
    Dim FormLoad As Boolean = False

    Dim LibraryPath As String = ""
    ''' <summary>
    ''' Tolerance window, in millimetres, around an existing diameter. A candidate passes when it
    ''' lies between (existing - 0.5) and (existing + 4). For an existing diameter of 9 the window
    ''' is 8.5 to 13.
    ''' </summary>
    Public Const MinRangeMM As Double = 0.5
    Public Const MaxRangeMM As Double = 4
    ''' <summary>
    ''' Inch counterparts of the millimetre window. They are used whenever DatabaseUnit is anything
    ''' other than "MM", including the empty string left behind when reading the layout variables
    ''' fails.
    ''' </summary>
    Public Const MinRangeINCH = 0.019
    Public Const MaxRangeINCH = 0.158
    Dim DatabaseUnit As String = ""
    ''' <summary>
    ''' Outputs of the OK button. UpdateParentAndChildStructures fills them with clones of the
    ''' inputs, and the BH processing then rewrites those clones, so the caller's original
    ''' structures stay untouched.
    ''' </summary>
    Public FinalParentStruct As CCavityStructure
    Public FinalCavStructColl As CCavityStructs
    ''' <summary>
    ''' Inputs that the caller assigns before showing the form. The collection is indexed from 1 in
    ''' the loops here, and the parent is always handled separately from the collection.
    ''' </summary>
    Public oParentCavityStruct As New CCavityStructure
    Public oCavityStructColl As New CCavityStructs
    ''' <summary>
    ''' Recreated on every OK pass. It receives one counterbore structure per distinct last-step
    ''' diameter when the counterbore option is chosen.
    ''' </summary>
    Public CounterBoreColl As CCavityStructs
    Public isThroughCntBoreChecked As Boolean
    Public isDrillFromBothEndsChecked As Boolean
    ''' <summary>
    ''' Set on OK to a LINQ query over the O-ring rows whose column 2 holds something other than
    ''' "Select". The query is deferred, so it reads the grid's state at the moment the caller
    ''' enumerates it.
    ''' </summary>
    Public DgvOringRowCollection As IEnumerable(Of DataGridViewRow)
    ''' <summary>
    ''' Placeholder shown in the O-ring column until a dash number is chosen. Validation and the
    ''' output filter compare against it case-insensitively.
    ''' </summary>
    Public Const TextSelect As String = "Select"

    Private oCavityLibrary As CavityLibrary = Nothing
    ''' <summary>
    ''' Cache of library name (trimmed) to the BH cavity names in that library. It is filled by
    ''' PopulateDGVForBHs, keeps the first list seen for each name, and is the only library source
    ''' searched by GetPreferredCavlistForCBoreThrough. For that reason the BH grid must have been
    ''' populated before OK processing runs.
    ''' </summary>
    Private LibraryMapWithCavNames As Dictionary(Of String, String()) = Nothing
    ''' <summary>
    ''' Maps a (dash number, groove option) pair to the O-ring info chosen for it. It lets a
    ''' cancelled O-ring dialog restore the info previously stored for the same key.
    ''' </summary>
    Private OringInfoByDashNumberMap As Dictionary(Of Tuple(Of String, Boolean), OringInfo) = Nothing
    ''' <summary>
    ''' Receives one extra clone of every BH structure changed while both the through option and the
    ''' both-sides box are checked. Items are only appended here, never removed.
    ''' </summary>
    Public ThroughBoltColl As New List(Of CCavityStructure)
    ''' <summary>
    ''' Builds the designer controls first, then stores the application, document and unit only for
    ''' part documents. The resource manager is created once for all instances.
    ''' </summary>
    Public Sub New(Value As SldWorks, oDocument As ModelDoc2, nLengthUnit As swLengthUnit_e)
        InitializeComponent()
        If resManager Is Nothing Then
            resManager = New ResManager
        End If
        If Not Value Is Nothing And Not oDocument Is Nothing Then
            If oDocument.GetType = SolidWorks.Interop.swconst.swDocumentTypes_e.swDocPART Then
                Me.swApp = Value
                Me.partDoc = oDocument
                Me.LengthUnit = nLengthUnit
            End If
        End If
    End Sub

    ''' <summary>
    ''' Setup order matters here. The form is positioned (failures ignored) and given a DPI-scaled
    ''' start height. The non-client difference is measured while that height is set, the library is
    ''' opened, and only then are the grids filled. If the library cannot be opened, a message is
    ''' shown and both grids stay empty.
    ''' </summary>
    Private Sub frmMirrorCopy_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        FormLoad = False
        Try
            SetDialogPosition(Me, swApp, False, False)
        Catch ex As Exception
        End Try
        Me.Height = ChangeValueAccordingToDPI(160)
        Me.CurrentDiffBtwnClientSizeAndFormHeight = Me.Height - Me.ClientSize.Height 'Add this to the dialog height op processing
        ' FormLoad is raised before rbtThrough is checked, so its CheckedChanged handler builds
        ' the BH grid. If the button was already checked, no change event fires and the BH grid is
        ' not built here.
        FormLoad = True
        GetLibraryPathAndDatabaseUnit()
        Try
            If oCavityLibrary Is Nothing Then
                oCavityLibrary = New IxmeMex.CavityLibrary(LibraryPath, Me.DatabaseUnit)
            End If
        Catch ex As Exception
            ' This is shown when the CavityLibrary constructor throws, which includes the case
            ' where LibraryPath is still empty because reading the layout variables failed.
            MsgBox(resManager.GetString("InvalidLibraryPath") & LibraryPath & vbNewLine & resManager.GetString("SpecifyTheCorrectLibraryPath"), MsgBoxStyle.Information, "MDTools")
            Exit Sub
        End Try
        rbtThrough.Checked = True
        ' The O-ring grid is filled after the BH grid, because SetOringsGroupBoxHeight and
        ' SetDialogHeight build on the panel heights already set for the BH section.
        PopulateOringsinDGV()
    End Sub


    ''' <summary>
    ''' Reads the library path from the document's layout variables and turns the length unit into
    ''' the "MM"/"INCH" string that every diameter window and library call uses. Any exception
    ''' leaves both fields at their previous values, which are empty strings on first use.
    ''' </summary>
    Private Sub GetLibraryPathAndDatabaseUnit()
        Dim oLayoutvariables As LayoutVariables = Nothing
        Try
            oLayoutvariables = New LayoutVariables(Me.swApp, Me.partDoc)
            LibraryPath = oLayoutvariables.LibraryPath
            DatabaseUnit = IIf(LengthUnit = swLengthUnit_e.swMM, "MM", "INCH")
        Catch ex As Exception

        Finally
            oLayoutvariables = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Releases the cavity library connection exactly once and ignores errors, so closing the form
    ''' never fails because of the database.
    ''' </summary>
    Private Sub frmMirrorCopy_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            If Not oCavityLibrary Is Nothing Then
                oCavityLibrary.CloseConn()
                oCavityLibrary = Nothing
            End If
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Switching between the two radio buttons fires both handlers. Only the button that becomes
    ''' checked rebuilds the grid, so each switch repopulates once, and both handlers resize the
    ''' dialog.
    ''' </summary>
    Private Sub rbtThrough_CheckedChanged(sender As Object, e As EventArgs) Handles rbtThrough.CheckedChanged
        If FormLoad Then
            If rbtThrough.Checked Then
                PopulateDGVForBHs()
            End If
            SetDialogHeight()
            SetDialogMaxHeight()
        End If
    End Sub

    ''' <summary>
    ''' A counterbored through hole forces the both-sides box on and locks it. Leaving this option
    ''' clears and unlocks the box again. The grid is rebuilt only when this option becomes checked.
    ''' </summary>
    Private Sub rbtThroughWithCB_CheckedChanged(sender As Object, e As EventArgs) Handles rbtThroughWithCB.CheckedChanged
        If FormLoad Then
            If rbtThroughWithCB.Checked Then
                chkBHFromBothSide.Checked = True
                chkBHFromBothSide.Enabled = False
                PopulateDGVForBHs()
            Else
                chkBHFromBothSide.Checked = False
                chkBHFromBothSide.Enabled = True
            End If
            SetDialogHeight()
            SetDialogMaxHeight()
        End If
    End Sub

    ''' <summary>
    ''' The grid reuses its editing combo box between cells, so the handler is removed before it is
    ''' added again. Without the removal, each edit would stack another DropDown subscription.
    ''' </summary>
    Private Sub DataGridView1_EditingControlShowing(ByVal sender As Object, ByVal e As DataGridViewEditingControlShowingEventArgs) Handles DgvChangeBHs.EditingControlShowing
        Dim cb As ComboBox = TryCast(e.Control, ComboBox)
        If cb IsNot Nothing Then
            RemoveHandler cb.DropDown, New EventHandler(AddressOf ComboBox_DropDown)
            AddHandler cb.DropDown, New EventHandler(AddressOf ComboBox_DropDown)
        End If
    End Sub

    ''' <summary>
    ''' Widens the drop-down to the widest item as measured in the combo's own font. The current
    ''' DropDownWidth is the starting maximum, so the list never gets narrower. Errors, for example
    ''' a non-string item, leave the width unchanged.
    ''' </summary>
    Private Sub ComboBox_DropDown(sender As Object, e As EventArgs)
        Try
            Dim oComboBox As ComboBox = DirectCast(sender, ComboBox)
            Dim g As Graphics = oComboBox.CreateGraphics()
            Dim nMaxWidth As Int32 = oComboBox.DropDownWidth
            Dim oFont As Font = oComboBox.Font
            For Each strItem As String In oComboBox.Items
                Dim w As Int32 = CInt(g.MeasureString(strItem, oFont).Width)
                If w > nMaxWidth Then
                    nMaxWidth = w
                End If
            Next
            g.Dispose()
            g = Nothing
            oFont = Nothing
            oComboBox.DropDownWidth = nMaxWidth
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' The form height becomes the sum of all six stacked panels plus the non-client height
    ''' captured in Load. Any panel height change made earlier therefore shows up in the window
    ''' size.
    ''' </summary>
    Private Sub SetDialogHeight()
        Dim intvar As Integer = Me.PnlSpace1.Height + Me.PnlBHs.Height + Me.PnlSpace2.Height + Me.PnlOrings.Height + PnlSpace3.Height + Me.PnlOKCancel.Height + Me.CurrentDiffBtwnClientSizeAndFormHeight
        Me.Height = intvar
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Grows the grid panel and its outer BH panel only while the grid panel is still at or below
    ''' its DPI-scaled collapsed height of 25. A second population that leaves the panel already
    ''' expanded therefore does not add the rows again.
    ''' </summary>
    Private Sub SetBHsGroupBoxHeight()
        If Me.DgvChangeBHs.Rows.Count > 0 Then
            If Me.PnlBHGrid.Height <= ChangeValueAccordingToDPI(25) Then
                ' Each added height is row count times the first row's height, plus the header
                ' height, minus 18, minus a DPI-scaled 9 when the scaling changes 9 (0 when it
                ' returns 9 unchanged). For example, 3 rows of 22 with a 25 header and unchanged
                ' scaling add 66 + 25 - 18 = 73.
                Me.PnlBHGrid.Height = Me.PnlBHGrid.Height + Me.DgvChangeBHs.Rows.Count * Me.DgvChangeBHs.Rows.Item(0).Height + Me.DgvChangeBHs.ColumnHeadersHeight - 18 - IIf(ChangeValueAccordingToDPI(9) = 9, 0, ChangeValueAccordingToDPI(9))
                Me.PnlBHs.Height = Me.PnlBHs.Height + Me.DgvChangeBHs.Rows.Count * Me.DgvChangeBHs.Rows.Item(0).Height + Me.DgvChangeBHs.ColumnHeadersHeight - 18 - IIf(ChangeValueAccordingToDPI(9) = 9, 0, ChangeValueAccordingToDPI(9))
                Me.Refresh()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Caps the width at the DPI-scaled 1098 and pins the maximum height to the current height. The
    ''' current size becomes the minimum, so after each resize the user can widen the dialog but
    ''' cannot change its height.
    ''' </summary>
    Private Sub SetDialogMaxHeight()
        MaximumSize = New Size(ChangeValueAccordingToDPI(1098), ChangeValueAccordingToDPI(1098))
        MaximumSize = New Size(ChangeValueAccordingToDPI(1098), Height)
        MinimumSize = New Size(Width, Height)
    End Sub

    ''' <summary>
    ''' Grows the form itself rather than a panel, and only when the O-ring grid has rows. The
    ''' zero-height and non-zero-height cases of PnlOrings add different row, header and margin
    ''' allowances, and the second case also enlarges PnlMatingSurface by a scaled 20.
    ''' </summary>
    Private Sub SetOringsGroupBoxHeight()
        If Me.DgvOrings.Rows.Count > 0 Then
            If Me.PnlOrings.Height = 0 Then
                Me.Height = Me.Height + Me.DgvOrings.Rows.Count * Me.DgvOrings.Rows.Item(0).Height + ChangeValueAccordingToDPI(50) + Me.DgvOrings.ColumnHeadersHeight + IIf(ChangeValueAccordingToDPI(2) = 2, 2, ChangeValueAccordingToDPI(2))
            Else
                Me.PnlMatingSurface.Height = Me.PnlMatingSurface.Height + ChangeValueAccordingToDPI(20)
                Me.Height = Me.Height + Me.DgvOrings.ColumnHeadersHeight + (Me.DgvOrings.Rows.Count + 1) * Me.DgvOrings.Rows.Item(0).Height + IIf(ChangeValueAccordingToDPI(5) = 5, 0, ChangeValueAccordingToDPI(5))
            End If
            Me.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Every pixel constant in this form passes through here, so layout values scale with the
    ''' form's display settings instead of being used raw.
    ''' </summary>
    Private Function ChangeValueAccordingToDPI(Value As Double) As Double
        Return CavityData.ChangeDimValueAccordingToDPI(Value, Me)
    End Function

#Region "CHANGE BoltHoles Population and Validate"
    ''' <summary>
    ''' Fills the BH grid with one row per group of identical BH cavities. The columns are the
    ''' existing name, the quantity, a library combo and a mating-cavity combo. All errors are
    ''' swallowed, so a failure leaves a partly filled grid.
    ''' </summary>
    Private Sub PopulateDGVForBHs()
        Dim oCavityLibraries As String() = Nothing
        Dim oCavityNames As String() = Nothing
        Me.DgvChangeBHs.ClearSelection()
        Me.DgvChangeBHs.Rows.Clear()
        Dim AllThroughCavitiesByIDList As List(Of String)
        Dim AllThroughCavNames As String() = Nothing
        Dim oBHTuple As New Dictionary(Of CCavityStructure, Integer)
        Try
            ' Groups the input and parent BH cavities with their counts. Library names are fetched
            ' only when at least one group exists, so without BH cavities the grid stays empty.
            GetUniqueBHinFP(oBHTuple)
            If oBHTuple.Count > 0 Then
                oCavityLibraries = oCavityLibrary.GetLibraries(False, 0, False, "BH")
            End If
            If Not oCavityLibraries Is Nothing AndAlso oCavityLibraries.Length > 0 Then
                Dim nRowIdx As Integer = 0
                AllThroughCavitiesByIDList = New List(Of String)
                'Populate the datagridview
                For Each cstruct As KeyValuePair(Of CCavityStructure, Integer) In oBHTuple
                    ' These per-row holders are reset at the start of each row so that values from
                    ' the previous group never leak into this row's combos.
                    AllThroughCavNames = Nothing
                    oCavityNames = Nothing
                    AllThroughCavitiesByIDList.Clear()
                    Me.DgvChangeBHs.Rows.Add()
                    'Existing cavity
                    Me.DgvChangeBHs.Rows(nRowIdx).Cells(0).Value = GetBHCavityName(cstruct.Key)
                    'Quantity
                    Me.DgvChangeBHs.Rows(nRowIdx).Cells(1).Value = cstruct.Value
                    'New Library
                    Dim CBLib As New DataGridViewComboBoxCell

                    ' Collects the names of the libraries that contain at least one cavity of the
                    ' chosen kind (through or counterbored). This set becomes the library combo's
                    ' item list for the row.
                    Dim TempLibraryNamesSet As New HashSet(Of String)
                    If Me.LibraryMapWithCavNames Is Nothing Then
                        Me.LibraryMapWithCavNames = New Dictionary(Of String, String())
                    End If
                    For Each item As String In oCavityLibraries
                        ' Every library is queried again for each row. Only the first result per
                        ' trimmed name is cached for later use by
                        ' GetPreferredCavlistForCBoreThrough.
                        oCavityNames = oCavityLibrary.GetCavitiesInALibrary(Trim(item), False, 0, False, "BH")
                        If Not LibraryMapWithCavNames.ContainsKey(Trim(item)) Then
                            LibraryMapWithCavNames.Add(Trim(item), oCavityNames)
                        End If
                        ' Adds "name;Circle0Dia;library" entries for cavities that fall inside the
                        ' tolerance window around this group's Circle0Dia. The entries accumulate
                        ' across all libraries into one list for the row.
                        Me.GetPreferredCavCollectionForThroughAndCBore(oCavityNames, oCavityLibrary, Trim(item), evaluateCircleDia(cstruct.Key.Circle0Dia), AllThroughCavitiesByIDList, Me.DatabaseUnit, TempLibraryNamesSet)
                    Next
                    AllThroughCavNames = TempLibraryNamesSet.ToArray()
                    If AllThroughCavNames IsNot Nothing Then
                        CBLib.Items.AddRange(AllThroughCavNames)
                    End If
                    Dim LibraryName As String = ""
                    Dim PreferredCavName As String = ""
                    ' Chooses the candidate with the smallest stored Circle0Dia in any library. If
                    ' the list is empty, both outputs are empty and the library falls back to the
                    ' last one saved in the settings.
                    GetPreferredCavityAndLibraryName(AllThroughCavitiesByIDList, PreferredCavName, LibraryName)
                    If PreferredCavName = "" Then
                        LibraryName = My.Settings.LastUsedLibrary
                    End If
                    ' The saved or preferred library is shown only if it is among this row's
                    ' offered library names. Otherwise the library cell starts blank.
                    Me.DgvChangeBHs.Rows(nRowIdx).Cells(2) = UpdateLibraryComboBoxCell(CBLib, LibraryName, AllThroughCavNames)
                    Dim CBCav As New DataGridViewComboBoxCell
                    Dim ThreadInfo As String = GetThreadInfo(cstruct.Key).Trim
                    Dim oCollectionPreferred As List(Of String) = Nothing
                    ' The mating-cavity column is built only for groups that have thread info. An
                    ' unthreaded group keeps the default cell created by Rows.Add.
                    If Not String.IsNullOrEmpty(ThreadInfo) Then
                        oCavityNames = Nothing
                        oCavityNames = oCavityLibrary.GetCavitiesInALibrary(Trim(LibraryName), False, 0, False, "BH")
                        ' Requires a non-empty name list whose first entry is not Nothing, because
                        ' the candidate searches call GetSelectedCavity for every name.
                        If Not oCavityNames Is Nothing AndAlso oCavityNames.Any AndAlso Not oCavityNames(0) Is Nothing Then

                            Dim ExistingCircle0Dia As Double = evaluateCircleDia(cstruct.Key.Circle0Dia)
                            If Me.rbtThroughWithCB.Checked Then
                                GetCavitiesBoltHoleThroughCBore(oCavityNames, oCavityLibrary, LibraryName, oCollectionPreferred, ExistingCircle0Dia, DatabaseUnit)
                            Else
                                GetCavCollectionForThrough(oCavityNames, oCavityLibrary, LibraryName, oCollectionPreferred, ExistingCircle0Dia, DatabaseUnit)
                            End If
                        End If
                        ' If no candidate fits the chosen kind, the row gets a blank mating cell
                        ' and a fresh library cell with no value. This forces the user to pick
                        ' both before OK validation passes.
                        If Not oCollectionPreferred Is Nothing AndAlso oCollectionPreferred.Count > 0 Then
                            Me.UpdateMatingCavityComboBoxCell(oCollectionPreferred, PreferredCavName, CBCav)
                            Me.DgvChangeBHs.Rows(nRowIdx).Cells(3) = CBCav
                        Else
                            CBCav.Value = Nothing
                            Me.DgvChangeBHs.Rows(nRowIdx).Cells(3) = CBCav
                            Dim CBLib1 As New DataGridViewComboBoxCell
                            CBLib1.Items.AddRange(AllThroughCavNames)
                            CBLib1.Value = Nothing
                            Me.DgvChangeBHs.Rows(nRowIdx).Cells(2) = CBLib1
                        End If
                    End If
                    nRowIdx += 1
                Next
                ' The four columns each get a quarter of the grid width, and the same value
                ' becomes their minimum width. For a grid 400 wide, every column is 100.
                Me.DgvChangeBHs.ClearSelection()

                Me.SetBHsGroupBoxHeight()

                Dim nGridwidth As Integer = Me.DgvChangeBHs.Width - 0
                Dim ColPercent(3) As Double
                ColPercent(0) = 0.25
                ColPercent(1) = 0.25
                ColPercent(2) = 0.25
                ColPercent(3) = 0.25
                For ICnt As Integer = 0 To 3
                    Dim nColWidth As Integer = CInt(ColPercent(ICnt) * nGridwidth)
                    Me.DgvChangeBHs.Columns(ICnt).Width = nColWidth
                    Me.DgvChangeBHs.Columns(ICnt).MinimumWidth = nColWidth
                Next
            End If

        Catch ex As Exception

        Finally
            AllThroughCavitiesByIDList = Nothing
            oCavityLibraries = Nothing
            oBHTuple = Nothing
            oCavityNames = Nothing
            AllThroughCavNames = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Reacts while a library combo is still being edited. The edit is committed first so that the
    ''' cell's Value already holds the new library, then the mating-cavity cell to its right is
    ''' replaced with that library's candidates.
    ''' </summary>
    Private Sub DgvChangeBHs_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles DgvChangeBHs.CurrentCellDirtyStateChanged
        If Me.DgvChangeBHs.CurrentCell.ColumnIndex = 2 Then
            If TypeOf (Me.DgvChangeBHs.CurrentCell) Is DataGridViewComboBoxCell Then
                Dim rowindex As Integer = Me.DgvChangeBHs.CurrentCell.RowIndex
                Dim ColIndex As Integer = Me.DgvChangeBHs.CurrentCell.ColumnIndex
                Me.DgvChangeBHs.CommitEdit(DataGridViewDataErrorContexts.Commit)
                Dim NewLibName As String = Me.DgvChangeBHs.CurrentCell.Value.ToString
                Dim existingdia As Double = 0.0
                ' The reference diameter comes from the first input BH structure whose display
                ' name matches column 0. The parent structure is not searched here. If nothing
                ' matches, the window is built around diameter 0.
                Dim ExistingCav As CCavityStructure = oCavityStructColl.Cast(Of CCavityStructure)().FirstOrDefault(Function(c) c.CavityType.ToUpper = "BH" AndAlso Me.DgvChangeBHs.Rows(rowindex).Cells(0).Value.ToString = GetBHCavityName(c))
                If Not ExistingCav Is Nothing Then
                    existingdia = evaluateCircleDia(ExistingCav.Circle0Dia)
                End If
                Dim CBCav As New DataGridViewComboBoxCell
                Me.DgvChangeBHs.Rows(rowindex).Cells(ColIndex + 1) = CBCav
                ' A new cell with the first candidate preselected replaces the old one, so a
                ' mating cavity from the previous library can never remain selected.
                Dim CBNames As List(Of String) = LoadPreferredPopulatedBHs(NewLibName, existingdia)
                If CBNames IsNot Nothing AndAlso CBNames.Count > 0 Then
                    CBCav.Items.AddRange(CBNames.ToArray())
                    If CBCav.Items.Contains(CBNames.Item(0)) Then
                        CBCav.Value = CBNames.Item(0)
                    Else
                        CBCav.Value = Nothing
                    End If
                Else
                    CBCav.Value = Nothing
                End If
                Me.DgvChangeBHs.ClearSelection()

            End If

        End If

    End Sub
    ''' <summary>
    ''' Returns the candidate names for one library under the current radio option. If the library
    ''' lookup throws before a list is created, the result is Nothing, which the caller treats as no
    ''' candidates.
    ''' </summary>
    Private Function LoadPreferredPopulatedBHs(LibName As String, existingCircle0Dia As Double) As List(Of String)
        Dim oCavityNames As String() = Nothing
        Dim AllThroughCavitiesByIDList As List(Of String) = Nothing
        Try
            oCavityNames = oCavityLibrary.GetCavitiesInALibrary(LibName, False, 0, False, "BH")
            If Me.rbtThroughWithCB.Checked Then
                Me.GetCavitiesBoltHoleThroughCBore(oCavityNames, oCavityLibrary, LibName, AllThroughCavitiesByIDList, existingCircle0Dia, DatabaseUnit)
            Else
                GetCavCollectionForThrough(oCavityNames, oCavityLibrary, LibName, AllThroughCavitiesByIDList, existingCircle0Dia, DatabaseUnit)
            End If

        Catch ex As Exception

        End Try

        Return AllThroughCavitiesByIDList
    End Function

    ''' <summary>
    ''' Returns names of unthreaded cavities that are not counterbored and whose Circle0Dia lies in
    ''' the unit's tolerance window. If none qualifies, a second pass accepts every such cavity
    ''' strictly larger than the existing diameter. For example, with an existing 9 mm and
    ''' candidates 8, 14 and 20, the first pass finds nothing and the second returns 14 and 20.
    ''' </summary>
    Private Sub GetCavCollectionForThrough(Cavnames As String(), oCavityLibrary As CavityLibrary, LibName As String, ByRef ThroughCavities As List(Of String), ExistingCircleDia As Double, strunit As String)
        Dim MinRange As Double
        Dim MaxRange As Double
        If strunit = "MM" Then
            MinRange = ExistingCircleDia - MinRangeMM
            MaxRange = ExistingCircleDia + MaxRangeMM
        Else
            MinRange = ExistingCircleDia - MinRangeINCH
            MaxRange = ExistingCircleDia + MaxRangeINCH
        End If
        ' The list is created before the Try, so the caller always gets a list, even if a lookup
        ' later throws partway through.
        ThroughCavities = New List(Of String)
        Try
            For Each CavName As String In Cavnames
                Dim ocav As Cavity = oCavityLibrary.GetSelectedCavity(LibName, CavName, Nothing)
                Dim dia As Double = evaluateCircleDia(ocav.Circle0Dia)
                If GetThreadInfo(ocav).Trim = "" Then
                    If MinRange <= dia AndAlso MaxRange >= dia Then
                        If Not CheckforBoltHoleThroughCBore(ocav) Then
                            ThroughCavities.Add(CavName)
                        End If
                    End If
                End If
            Next
            If ThroughCavities.Count = 0 Then
                For Each CavName As String In Cavnames
                    Dim ocav As Cavity = oCavityLibrary.GetSelectedCavity(LibName, CavName, Nothing)
                    Dim dia As Double = evaluateCircleDia(ocav.Circle0Dia)
                    If GetThreadInfo(ocav).Trim = "" Then
                        If ExistingCircleDia < dia Then
                            If Not CheckforBoltHoleThroughCBore(ocav) Then
                                ThroughCavities.Add(CavName)
                            End If
                        End If
                    End If
                Next
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Works like GetCavCollectionForThrough but keeps only counterbored cavities and measures each
    ''' by its last step diameter instead of Circle0Dia. A cavity without any positive step diameter
    ''' is skipped. The fallback pass accepts step diameters that are equal to or larger than the
    ''' existing diameter.
    ''' </summary>
    Private Sub GetCavitiesBoltHoleThroughCBore(Cavnames As String(), oCavityLibrary As CavityLibrary, LibName As String, ByRef ThroughCavities As List(Of String), ExistingCircleDia As Double, strunit As String)
        Dim MinRange As Double
        Dim MaxRange As Double
        If strunit = "MM" Then
            MinRange = ExistingCircleDia - MinRangeMM
            MaxRange = ExistingCircleDia + MaxRangeMM
        Else
            MinRange = ExistingCircleDia - MinRangeINCH
            MaxRange = ExistingCircleDia + MaxRangeINCH
        End If
        ThroughCavities = New List(Of String)
        Try
            For Each CavName As String In Cavnames
                Dim ocav As Cavity = oCavityLibrary.GetSelectedCavity(LibName, CavName, Nothing)
                Dim stepdiacbore As String = GetLastStepDiameter(ocav, Nothing)
                If GetThreadInfo(ocav).Trim = "" AndAlso Not String.IsNullOrWhiteSpace(stepdiacbore) Then
                    Dim dia As Double = evaluateCircleDia(stepdiacbore)
                    If MinRange <= dia AndAlso MaxRange >= dia Then
                        If CheckforBoltHoleThroughCBore(ocav) Then
                            ThroughCavities.Add(CavName)

                        End If
                    End If
                End If
            Next
            If ThroughCavities.Count = 0 Then
                For Each CavName As String In Cavnames
                    Dim ocav As Cavity = oCavityLibrary.GetSelectedCavity(LibName, CavName, Nothing)
                    Dim stepdiacbore As String = GetLastStepDiameter(ocav, Nothing)
                    If GetThreadInfo(ocav).Trim = "" AndAlso Not String.IsNullOrWhiteSpace(stepdiacbore) Then
                        Dim dia As Double = evaluateCircleDia(stepdiacbore)
                        If ExistingCircleDia <= dia Then
                            'For threaded holes step diameter of counter bore should be greater than existing dia in all cases (even for thread through and through with CB)
                            If CheckforBoltHoleThroughCBore(ocav) Then
                                ThroughCavities.Add(CavName)

                            End If
                        End If

                    End If
                Next
            End If
        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Fills a mating-cavity cell from the candidate list and selects the preferred name only when
    ''' it is in the list. Otherwise the first candidate is selected, and an empty list leaves the
    ''' cell without a value.
    ''' </summary>
    Private Sub UpdateMatingCavityComboBoxCell(ThroughCavityNames As List(Of String), CavityName As String, ByRef oComboxCell As DataGridViewComboBoxCell)
        Try
            If ThroughCavityNames IsNot Nothing AndAlso ThroughCavityNames.Count > 0 Then
                oComboxCell.Items.AddRange(ThroughCavityNames.ToArray)
                Try
                    Dim Width As Int16 = 126
                    ' The drop-down width is the longest non-empty name length times 5.38,
                    ' converted to Short. If every name is empty, Max throws and the earlier width
                    ' is kept.
                    Width = CShort(ThroughCavityNames.Where(Function(item) Not String.IsNullOrEmpty(item)).Max(Function(item) item.Length * 5.38))
                    oComboxCell.DropDownWidth = Math.Abs(Width)
                Catch ex As Exception

                End Try
                If String.IsNullOrEmpty(CavityName) OrElse Not ThroughCavityNames.Contains(CavityName) Then
                    oComboxCell.Value = ThroughCavityNames(0)
                Else
                    oComboxCell.Value = CavityName

                End If

            Else
                oComboxCell.Value = Nothing

            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns the same cell with a value set only when the requested library appears in the
    ''' offered names. The names are compared trimmed and case-insensitively, but the name must also
    ''' match an item exactly. For example, "lib1" against an item "LIB1" passes the first test,
    ''' fails the second and leaves the cell blank.
    ''' </summary>
    Public Function UpdateLibraryComboBoxCell(oComboxCell As DataGridViewComboBoxCell, libname As String, LibNamesToAdd As String()) As DataGridViewComboBoxCell
        Try
            If Not String.IsNullOrWhiteSpace(libname) Then
                Dim LibNametoCompre As String = libname.Trim.ToUpper
                If Not LibNamesToAdd Is Nothing AndAlso LibNamesToAdd.Any(Function(name) name.Trim.ToUpper = LibNametoCompre) Then
                    If oComboxCell.Items.Contains(libname) Then
                        oComboxCell.Value = libname
                    Else
                        oComboxCell.Value = Nothing
                    End If
                Else
                    oComboxCell.Value = Nothing
                End If
            Else
                oComboxCell.Value = Nothing
            End If

            Return oComboxCell
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Each entry has the form "name;diameter;library". The entry with the smallest evaluated
    ''' diameter wins, and on a tie the earlier entry is kept. For example, from "A;10;L1" and
    ''' "B;8.5;L2" it returns cavity B in library L2. A malformed entry throws and leaves whatever
    ''' had been chosen before the failure.
    ''' </summary>
    Private Sub GetPreferredCavityAndLibraryName(PreferredCavCollection As List(Of String), ByRef CavName As String, ByRef LibName As String)
        Dim Area As Double
        Try
            CavName = String.Empty
            LibName = String.Empty
            If PreferredCavCollection.Count > 0 Then
                Dim KeySplit As String() = PreferredCavCollection(0).Split(";")
                Area = evaluateCircleDia(KeySplit(1))
                CavName = KeySplit(0)
                LibName = KeySplit(2)

                For Each key As String In PreferredCavCollection
                    KeySplit = key.Split(";")
                    Dim tarea As Double = evaluateCircleDia(KeySplit(1))
                    If tarea < Area Then
                        Area = tarea
                        CavName = KeySplit(0)
                        LibName = KeySplit(2)
                    End If
                Next
            End If
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Checks every unthreaded cavity of one library against the current option (counterbored or
    ''' plain through). For a counterbored cavity, the last step diameter decides whether it is in
    ''' the window, but its Circle0Dia is what gets stored. The library joins the offered set as
    ''' soon as any cavity of the right kind exists, even if none falls inside the window.
    ''' </summary>
    Private Sub GetPreferredCavCollectionForThroughAndCBore(Cavnames As String(), oCavityLibrary As CavityLibrary, LibName As String,
                                                            ExistingCircle0Dia As Double, ByRef PreferredCavCollection As List(Of String), strUNit As String, ByRef ThroughLibSet As HashSet(Of String))

        Try
            Dim oManCavity As Cavity
            Dim minRange As Double, MaxRange As Double
            If strUNit = "MM" Then
                minRange = ExistingCircle0Dia - MinRangeMM
                MaxRange = ExistingCircle0Dia + MaxRangeMM
            Else
                minRange = ExistingCircle0Dia - MinRangeINCH
                MaxRange = ExistingCircle0Dia + MaxRangeINCH
            End If
            For Each CavName As String In Cavnames
                Dim flag As Boolean = False
                oManCavity = oCavityLibrary.GetSelectedCavity(LibName, CavName, Nothing)
                ' Threaded cavities are skipped entirely, so a library that holds only threaded BH
                ' cavities is never offered.
                If String.IsNullOrWhiteSpace(GetThreadInfo(oManCavity)) Then
                    If rbtThroughWithCB.Checked Then
                        If CheckforBoltHoleThroughCBore(oManCavity) Then
                            Dim LastStepDiaCBCavity As String = GetLastStepDiameter(oManCavity, Nothing)
                            If minRange <= evaluateCircleDia(LastStepDiaCBCavity) AndAlso MaxRange >= evaluateCircleDia(LastStepDiaCBCavity) Then
                                'Catch the step dia of the cbore cavity to compare with the drill depht of bh which has a relation based of strUnit
                                PreferredCavCollection.Add(oManCavity.CavityName & ";" & oManCavity.Circle0Dia & ";" & LibName)
                            End If
                            flag = True
                        Else
                            Continue For
                        End If
                    Else
                        If Not CheckforBoltHoleThroughCBore(oManCavity) Then
                            If minRange <= evaluateCircleDia(oManCavity.Circle0Dia) AndAlso MaxRange >= evaluateCircleDia(oManCavity.Circle0Dia) Then
                                PreferredCavCollection.Add(oManCavity.CavityName & ";" & oManCavity.Circle0Dia & ";" & LibName)
                            End If
                            flag = True

                        Else
                            Continue For
                        End If
                    End If

                    If flag AndAlso Not ThroughLibSet.Contains(LibName) Then

                        ThroughLibSet.Add(LibName)
                    End If
                End If
            Next

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Scans circles 12 down to 1 and returns the raw text of the first one whose evaluated
    ''' diameter is positive. Circle 0 is never considered. If the Cavity argument is Nothing, the
    ''' structure is read instead. The result is "" when nothing qualifies or on any error.
    ''' </summary>
    Public Function GetLastStepDiameter(oManifoldHolecavity As Cavity, oManifoldCav As CCavityStructure) As String
        Try
            For i As Short = 12 To 1 Step -1
                Dim strTempCircleDia As String
                If Not oManifoldHolecavity Is Nothing Then
                    strTempCircleDia = oManifoldHolecavity.GetCircleDia(i)
                Else
                    strTempCircleDia = oManifoldCav.GetCircleDia(i)
                End If
                Dim nTempCircleDia As Double = evaluateCircleDia(strTempCircleDia)
                If nTempCircleDia > 0 Then
                    Return strTempCircleDia
                End If
            Next
            Return ""
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Treats a cavity as counterbored when, scanning circles 12 down to 0, at least two circles
    ''' have a positive diameter and a positive depth, and the depth of the highest such circle
    ''' exceeds circle 0's depth. For example, circle 0 at depth 10 and circle 1 at depth 40 give
    ''' True. A cavity with a single circle gives False.
    ''' </summary>
    Private Function CheckforBoltHoleThroughCBore(oMcavity As Cavity) As Boolean
        Dim CircleCount As Short = 0
        Dim BaseDepth As Double = 0
        For temp As Short = 12 To 0 Step -1
            Dim _diavalue As String = oMcavity.GetCircleDia(temp).Trim
            Dim _deptvalue As String = oMcavity.GetCircleDepth(temp).Trim
            If Not String.IsNullOrEmpty(_diavalue) AndAlso Not String.IsNullOrEmpty(_deptvalue) Then
                Dim _dia As Double = evaluateCircleDia(_diavalue)
                Dim _depth As Double = evaluateCircleDia(_deptvalue)
                If _dia > 0 AndAlso _depth > 0 Then
                    If BaseDepth = 0 Then
                        BaseDepth = _depth
                    End If
                    CircleCount += 1
                    If CircleCount = 2 Then
                        Exit For
                    End If
                End If
            End If
        Next
        If CircleCount = 2 Then
            Dim CircleTopDepth As Double = evaluateCircleDia(oMcavity.GetCircleDepth(0))
            If BaseDepth > CircleTopDepth Then
                Return True
            End If
        End If
        Return False
    End Function


    ''' <summary>
    ''' Builds the BH groups shown in the grid. A structure joins an existing key when the thread
    ''' info matches and IsSameCavity holds. Otherwise it becomes a new key with count 1. The first
    ''' structure of each group is the key that later supplies the reference diameter and display
    ''' name.
    ''' </summary>
    Private Sub GetUniqueBHinFP(ByRef BHCollection As Dictionary(Of CCavityStructure, Integer))
        Try

            Dim TotalCavityStructureCount As Integer = oCavityStructColl.Count
            For Counter As Integer = 1 To TotalCavityStructureCount
                Dim cstruct As CCavityStructure = oCavityStructColl.Item(Counter)
                If cstruct.CavityType.Trim.Equals("BH", StringComparison.OrdinalIgnoreCase) Then
                    Dim strExistCavThreadInfo As String = mdlInsertCavity.GetThreadInfo(cstruct).Trim
                    Dim oExisting = BHCollection.Keys.FirstOrDefault(Function(k) mdlInsertCavity.GetThreadInfo(k).Trim = strExistCavThreadInfo AndAlso mdlInsertCavity.IsSameCavity(cstruct, k))
                    If oExisting IsNot Nothing Then
                        BHCollection(oExisting) = BHCollection(oExisting) + 1
                    Else
                        BHCollection.Add(cstruct, 1)
                    End If
                End If
            Next

            ' The parent is grouped exactly like the collection members, so a parent BH cavity
            ' either adds to a matching group's count or forms its own row.
            If oParentCavityStruct.CavityType.Trim.Equals("BH", StringComparison.OrdinalIgnoreCase) Then
                Dim strExistCavThreadInfo As String = mdlInsertCavity.GetThreadInfo(oParentCavityStruct).Trim
                Dim oExisting = BHCollection.Keys.FirstOrDefault(Function(k) mdlInsertCavity.GetThreadInfo(k).Trim = strExistCavThreadInfo AndAlso mdlInsertCavity.IsSameCavity(oParentCavityStruct, k))
                If oExisting IsNot Nothing Then
                    BHCollection(oExisting) = BHCollection(oExisting) + 1
                Else
                    BHCollection.Add(oParentCavityStruct, 1)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Produces the text for column 0, which later serves as the key that matches rows back to
    ''' structures. A numeric thread size returns the pitch field. A metric size without an "X" gets
    ''' its pitch appended. Any other size is returned as is. With no thread, the result is
    ''' "Ø&lt;Circle0Dia&gt; THROUGH". For example, "M8" with pitch "1.25" gives "M8 x 1.25", while
    ''' "M8X1.25" stays unchanged.
    ''' </summary>
    Private Function GetBHCavityName(CavityStruct As CCavityStructure) As String
        Dim retName = Function(threadSize As String, threadPitch As String)
                          If Not threadSize Is Nothing AndAlso threadSize.Trim() <> String.Empty Then
                              If threadSize.ToUpper().StartsWith("M") AndAlso Not threadSize.ToUpper().Contains("X") Then
                                  Return threadSize & " x " & threadPitch
                              Else
                                  Return threadSize
                              End If
                          End If

                          Return Nothing

                      End Function

        If IsNumeric(CavityStruct.ThreadSize) Then
            Return CavityStruct.ThreadPitch
        ElseIf IsNumeric(CavityStruct.ThreadSize1) Then
            Return CavityStruct.ThreadPitch1
        Else
            ' Populate threadsize1 and pitch followed by circle0dia only, if threadsize and pitch collection is nothing
            'It will populate bolt holes having valid threadinfo either at index 0 or 1
            Dim item = retName(CavityStruct.ThreadSize, CavityStruct.ThreadPitch)
            If item IsNot Nothing Then
                Return item
            End If

            item = retName(CavityStruct.ThreadSize1, CavityStruct.ThreadPitch1)
            If item IsNot Nothing Then
                Return item
            Else
                'Shoudn't update threadinfo with threadsize value(eg.0.50) when it starts with M and contains X
                If GetThreadInfo(CavityStruct).Trim = String.Empty Then
                    ' Because an unthreaded name is built from Circle0Dia, two unthreaded groups
                    ' with the same diameter share one display name.
                    Return "Ø" & CavityStruct.Circle0Dia & " THROUGH"
                End If

                'Returning empty string in case of other bolt holes
                Return String.Empty
            End If
        End If
    End Function
#End Region

#Region "CHANGE Oring Population and Validate"

    ''' <summary>
    ''' Lists every input and parent cavity that is neither BH nor LP, whose library information can
    ''' be found, and that has no O-ring groove yet. Each row starts with the "Select" placeholder
    ''' and blank size cells. The add-ons connection opened here is always closed in Finally.
    ''' </summary>
    Private Sub PopulateOringsinDGV()
        Dim CavityAddOnsObj As CavityAddOns = Nothing
        Try

            Dim nRowCounter As Integer = 0
            Me.DgvOrings.Show()
            Me.DgvOrings.Rows.Clear()
            Dim nGridwidth As Integer = Me.DgvOrings.Width
            ' The first five columns take fixed fractions of the grid width. The sixth takes the
            ' remainder, so rounding never leaves a gap. For a width of 500 the columns are 95,
            ' 60, 120, 50, 50 and 125.
            Dim ColPercent() As Double = {0.19, 0.12, 0.24, 0.1, 0.1, 0.15}
            Dim nColWidth As Integer
            For ICnt As Integer = 0 To 4
                nColWidth = CInt(ColPercent(ICnt) * nGridwidth)
                Me.DgvOrings.Columns.Item(ICnt).Width = nColWidth
                Me.DgvOrings.Columns.Item(ICnt).MinimumWidth = nColWidth
            Next
            Me.DgvOrings.Columns.Item(5).Width = nGridwidth - (Me.DgvOrings.Columns.Item(0).Width + Me.DgvOrings.Columns.Item(1).Width + Me.DgvOrings.Columns.Item(2).Width + Me.DgvOrings.Columns.Item(3).Width + Me.DgvOrings.Columns.Item(4).Width)
            Me.DgvOrings.Columns.Item(5).MinimumWidth = nGridwidth - (Me.DgvOrings.Columns.Item(0).Width + Me.DgvOrings.Columns.Item(1).Width + Me.DgvOrings.Columns.Item(2).Width + Me.DgvOrings.Columns.Item(3).Width + Me.DgvOrings.Columns.Item(4).Width)

            CavityAddOnsObj = New CavityAddOns(LibraryPath, Me.DatabaseUnit)

            Dim CavStructCnt As Integer = oCavityStructColl.Count
            For ICnt As Integer = 1 To CavStructCnt

                Dim ocavity As CCavityStructure = oCavityStructColl.Item(ICnt)
                If Not ocavity.CavityType.ToUpperInvariant() = "BH".ToUpperInvariant() AndAlso Not ocavity.CavityType.ToUpperInvariant() = "LP".ToUpperInvariant() Then
                    Dim CavityProperty As New CavityOringGrooveProperty
                    Dim PortApplicationName As String = ocavity.PortApplicationName
                    ' A cavity whose library code, cavity index and footprint index cannot be
                    ' resolved is skipped, the same as one that already has a groove.
                    If FindInformationNeededForThisCavity(ocavity.CavityName, ocavity.LibraryName, PortApplicationName, CavityProperty, oCavityLibrary) Then
                        If CavityAddOnsObj.IsOringGrooveExistForCavity(CavityProperty.LibraryCode, CavityProperty.CavityIndex, CavityProperty.FootprintIndex) Then
                            Continue For
                        End If
                    Else
                        Continue For

                    End If
                    Me.DgvOrings.Rows.Add()
                    Me.DgvOrings.Rows.Item(nRowCounter).Cells(0).Value = ocavity.PortApplicationName
                    ' The cell tag keeps the diameter so the O-ring dialog receives it even after
                    ' the visible cells are edited.
                    Me.DgvOrings.Rows.Item(nRowCounter).Cells(0).Tag = ocavity.Circle0Dia
                    Me.DgvOrings.Rows.Item(nRowCounter).Cells(1).Value = ocavity.Circle0Dia
                    Me.DgvOrings.Rows.Item(nRowCounter).Cells(2).Value = TextSelect
                    Me.DgvOrings.Rows.Item(nRowCounter).Cells(2).ToolTipText = "Click to select O-ring"
                    Me.DgvOrings.Rows.Item(nRowCounter).Cells(3).Value = ""
                    Me.DgvOrings.Rows.Item(nRowCounter).Cells(4).Value = ""
                    Me.DgvOrings.Rows.Item(nRowCounter).Cells(5).Value = ""
                    nRowCounter += 1
                Else
                    Continue For

                End If

            Next

            '- For Parent
            If Not oParentCavityStruct.CavityType.ToUpperInvariant() = "BH".ToUpperInvariant() AndAlso Not oParentCavityStruct.CavityType.ToUpperInvariant() = "LP".ToUpperInvariant() Then
                Dim CavityProperty As New CavityOringGrooveProperty
                Dim PortApplicationName As String = oParentCavityStruct.PortApplicationName
                If FindInformationNeededForThisCavity(oParentCavityStruct.CavityName, oParentCavityStruct.LibraryName, PortApplicationName, CavityProperty, oCavityLibrary) Then
                    If Not CavityAddOnsObj.IsOringGrooveExistForCavity(CavityProperty.LibraryCode, CavityProperty.CavityIndex, CavityProperty.FootprintIndex) Then
                        Me.DgvOrings.Rows.Add()
                        Me.DgvOrings.Rows.Item(nRowCounter).Cells(0).Value = oParentCavityStruct.PortApplicationName
                        Me.DgvOrings.Rows.Item(nRowCounter).Cells(0).Tag = oParentCavityStruct.Circle0Dia
                        Me.DgvOrings.Rows.Item(nRowCounter).Cells(1).Value = oParentCavityStruct.Circle0Dia
                        Me.DgvOrings.Rows.Item(nRowCounter).Cells(2).Value = TextSelect
                        Me.DgvOrings.Rows.Item(nRowCounter).Cells(2).ToolTipText = "Click to select O-ring"
                        Me.DgvOrings.Rows.Item(nRowCounter).Cells(3).Value = ""
                        Me.DgvOrings.Rows.Item(nRowCounter).Cells(4).Value = ""
                        Me.DgvOrings.Rows.Item(nRowCounter).Cells(5).Value = ""
                        nRowCounter += 1
                    End If
                End If
            End If
            ' The height cap is released to the scaled maximum before growing the form.
            ' SetDialogMaxHeight then pins the height again at the new size.
            Me.MaximumSize = New Size(ChangeValueAccordingToDPI(1098), ChangeValueAccordingToDPI(1098))
            Me.SetOringsGroupBoxHeight()
            SetDialogHeight()
            SetDialogMaxHeight()
        Catch ex As Exception
        Finally
            If Not CavityAddOnsObj Is Nothing Then
                CavityAddOnsObj.CloseConn()
            End If
            CavityAddOnsObj = Nothing

        End Try

    End Sub

    ''' <summary>
    ''' Splits the library's "code;cavityIndex;footprintIndex" reply into the late-bound properties
    ''' of CavityInfo. It returns True only when all three assignments succeed. An empty reply, or
    ''' one with fewer than three parts, gives False.
    ''' </summary>
    Private Function FindInformationNeededForThisCavity(CavityName As String, LibraryName As String, PortApplicationName As String, ByRef CavityInfo As Object, oCavityLibrary As CavityLibrary) As Boolean
        Dim bRet As Boolean = False
        'Find information needed for this cavity, like LibraryCode, CavityIndex,FootprintIndex
        Try
            Dim strResult As String = oCavityLibrary.GetLibraryCodeCavityIndexAndFootPrintIndex(LibraryName, CavityName, PortApplicationName)
            If strResult <> "" Or strResult <> String.Empty Then
                Dim strSplit() As String = Split(strResult, ";")
                CavityInfo.LibraryCode = strSplit(0)
                CavityInfo.CavityIndex = strSplit(1)
                CavityInfo.FootprintIndex = strSplit(2)
                bRet = True
            End If

        Catch ex As Exception
        End Try
        Return bRet
    End Function

    ''' <summary>
    ''' Clicking a data row of the O-ring column opens the O-ring dialog modally with the row's
    ''' diameter and current values. When it closes, the dash number, inner and outer diameter and
    ''' width are written back. An empty dash number restores the "Select" placeholder.
    ''' </summary>
    Private Sub DgvOrings_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles DgvOrings.CellClick
        If e.ColumnIndex = 2 Then
            If Not e.RowIndex = -1 Then
                Dim omatingsurf As New FrmOring(Me.LibraryPath, Me.DatabaseUnit, Me.rbtnCounterBore.Checked, Me.DgvOrings.Rows.Item(e.RowIndex).Cells(0).Tag, Me.DgvOrings.Rows.Item(e.RowIndex).Cells(2).Value, Me.DgvOrings.Rows.Item(e.RowIndex).Cells(3).Value, Me.DgvOrings.Rows.Item(e.RowIndex).Cells(4).Value, Me.DgvOrings.Rows.Item(e.RowIndex).Cells(5).Value)
                omatingsurf.ShowDialog(Me)
                If omatingsurf.DashNumber = "" Then
                    Me.DgvOrings.Rows.Item(e.RowIndex).Cells(2).Value = TextSelect
                Else
                    Me.DgvOrings.Rows.Item(e.RowIndex).Cells(2).Value = omatingsurf.DashNumber
                End If
                Me.DgvOrings.Rows.Item(e.RowIndex).Cells(3).Value = omatingsurf.ID
                Me.DgvOrings.Rows.Item(e.RowIndex).Cells(4).Value = omatingsurf.OD
                Me.DgvOrings.Rows.Item(e.RowIndex).Cells(5).Value = omatingsurf.ORingWidth

                ' On cancel, the row tag is restored from the cache for the same dash number and
                ' groove option, if an entry exists. Otherwise the tag keeps whatever it held
                ' before.
                If omatingsurf.isCancelClicked Then
                    If OringInfoByDashNumberMap IsNot Nothing Then
                        Dim oTuple = Tuple.Create(omatingsurf.DashNumber, Me.rbtnGroove.Checked)
                        If OringInfoByDashNumberMap.ContainsKey(oTuple) Then
                            Dim oExistingInfo As OringInfo = OringInfoByDashNumberMap(oTuple)
                            If oExistingInfo IsNot Nothing Then
                                Me.DgvOrings.Rows.Item(e.RowIndex).Tag = oExistingInfo
                            End If
                            oExistingInfo = Nothing
                        End If
                    End If
                Else
                    Dim oTuple = Tuple.Create(omatingsurf.DashNumber, Me.rbtnGroove.Checked)
                    If OringInfoByDashNumberMap Is Nothing Then
                        OringInfoByDashNumberMap = New Dictionary(Of Tuple(Of String, Boolean), OringInfo)
                        OringInfoByDashNumberMap.Add(oTuple, omatingsurf.OringInfoObject)
                    Else
                        ' Only the first O-ring info stored for a key is cached. The row tag,
                        ' however, always receives the dialog's latest object.
                        If Not OringInfoByDashNumberMap.ContainsKey(oTuple) Then
                            OringInfoByDashNumberMap.Add(oTuple, omatingsurf.OringInfoObject)
                        End If
                    End If
                    Me.DgvOrings.Rows.Item(e.RowIndex).Tag = omatingsurf.OringInfoObject
                End If

                omatingsurf.Dispose()
                omatingsurf = Nothing
                Me.DgvOrings.ClearSelection()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Column 0 is ordered with IsGreaterInPosition applied in both directions, and equal results
    ''' count as a tie. Every other column is compared numerically through TempCDouble.
    ''' </summary>
    Private Sub DgvOrings_SortCompare(sender As Object, e As DataGridViewSortCompareEventArgs) Handles DgvOrings.SortCompare
        If e.Column.Index = 0 Then
            If IsGreaterInPosition(e.CellValue1.ToString, e.CellValue2.ToString) Then
                e.SortResult = 1
            ElseIf IsGreaterInPosition(e.CellValue2.ToString, e.CellValue1.ToString) Then
                e.SortResult = -1
            Else
                e.SortResult = 0
            End If
            e.Handled = True
        Else
            If TempCDouble(e.CellValue1.ToString) > TempCDouble(e.CellValue2.ToString) Then
                e.SortResult = 1
            ElseIf TempCDouble(e.CellValue1.ToString) < TempCDouble(e.CellValue2.ToString) Then
                e.SortResult = -1
            Else
                e.SortResult = 0
            End If
            e.Handled = True
        End If

    End Sub


    ''' <summary>
    ''' Fractions and numeric text are evaluated, and anything else counts as 0. For example, the
    ''' "Select" placeholder sorts before every real size.
    ''' </summary>
    Private Function TempCDouble(input As String) As Double
        If input.Contains("/") Or IsNumeric(input) Then
            Return EvaluateToDoubleT(input)
        Else
            Return 0.0
        End If
    End Function

#End Region

#Region "CHANGE OK Click and Its associated Methods"
    ''' <summary>
    ''' Runs the steps in a fixed order. It first clones the structures, then validates and applies
    ''' the BH rows, then confirms missing O-rings. Only after all of that does it publish the
    ''' option flags and the chosen O-ring rows and close with OK. Any failure or refusal leaves the
    ''' form open.
    ''' </summary>
    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        Try
            If DgvChangeBHs.Rows.Count > 0 Then
                ' Cloning must come before processing, because the processing methods write only
                ' to FinalCavStructColl and FinalParentStruct.
                UpdateParentAndChildStructures()
                'Process the change of BH
                If Not ProcessDataGridViewRows() Then
                    Return
                End If
                'Handle Orings
                If Not HandleOringValidation() Then
                    Return
                Else
                    isDrillFromBothEndsChecked = chkBHFromBothSide.Checked
                    isThroughCntBoreChecked = rbtThroughWithCB.Checked

                    If DgvOrings.Rows.Count > 0 Then
                        DgvOringRowCollection = From r As DataGridViewRow In DgvOrings.Rows Where r.Cells(2).Value IsNot Nothing AndAlso r.Cells(2).Value.ToString().ToUpper().Trim() <> TextSelect.ToUpper().Trim()
                    End If
                    Me.DialogResult = DialogResult.OK
                    Me.Close()
                End If
            Else
                ' With an empty BH grid the button does nothing, so the dialog can then only be
                ' left by cancelling.
                Exit Sub
            End If

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Applies each BH row to the cloned structures. Processing stops with False at the first row
    ''' lacking a library or mating cavity. An exception also returns the function's default False,
    ''' and the wait cursor is always restored.
    ''' </summary>
    Private Function ProcessDataGridViewRows() As Boolean
        Try

            ' The processed-ID set makes sure each structure is rewritten at most once across all
            ' rows. The diameter set makes sure each distinct counterbore is added to
            ' CounterBoreColl only once.
            Dim ThoughCavitiesIDsProcessed As New HashSet(Of String)
            Dim CBDiasProcessed As New HashSet(Of String)
            Me.CounterBoreColl = New CCavityStructs
            Cursor.Current = Cursors.WaitCursor
            For Each row As DataGridViewRow In DgvChangeBHs.Rows
                ' Rows are processed only while the BH grid is enabled. A disabled grid lets OK
                ' pass without changing any structure.
                If DgvChangeBHs.Enabled Then

                    If Not ValidateDataGridViewRow(row) Then
                        Return False
                    Else
                        'Get the library and cavity name
                        Dim oCavity As VelviNex.Cavity = Me.oCavityLibrary.GetSelectedCavity(Trim(row.Cells(2).Value.ToString), Trim(row.Cells(3).Value.ToString), Nothing)
                        ' The chosen library name is set on the returned cavity, because copies
                        ' made from it, such as the both-sides clones, take their library from
                        ' this property.
                        oCavity.LibraryName = Trim(row.Cells(2).Value.ToString)
                        If Me.rbtThroughWithCB.Checked Then
                            'Do Through with Cnt Bore change
                            Me.ProcessForThroughCntBoreChecked(Me.oCavityLibrary, row, oCavity, ThoughCavitiesIDsProcessed, CBDiasProcessed, Me.CounterBoreColl)
                            ' The parent is not part of FinalCavStructColl, so it is matched by
                            ' display name and updated separately. It receives the through cavity
                            ' found for the counterbore's last step diameter, and the counterbore
                            ' name is kept in Free10.
                            If FinalParentStruct.CavityType.ToUpperInvariant() = "BH".ToUpperInvariant() Then
                                If Not ThoughCavitiesIDsProcessed.Contains(FinalParentStruct.CavityID) Then
                                    If row.Cells(0).Value = Me.GetBHCavityName(FinalParentStruct) Then
                                        Dim strLastStepCb As String = GetLastStepDiameter(oCavity, Nothing)
                                        Dim oThroughCav As New List(Of Cavity)

                                        Me.GetPreferredCavlistForCBoreThrough(oCavityLibrary, evaluateCircleDia(strLastStepCb), oThroughCav, Me.DatabaseUnit, True)
                                        If Not oThroughCav Is Nothing AndAlso oThroughCav.Count > 0 Then
                                            Me.CopyVESTCavityForMirrorFootprintInStructure(oThroughCav(0), FinalParentStruct)
                                            Me.FinalParentStruct.Free10 = oCavity.CavityName
                                            ThoughCavitiesIDsProcessed.Add(FinalParentStruct.CavityID)
                                        End If
                                        oThroughCav = Nothing
                                    End If
                                End If
                            End If
                        Else
                            Me.ProcessForOnlyThroughChecked(Me.oCavityLibrary, row, oCavity, ThoughCavitiesIDsProcessed)
                            If FinalParentStruct.CavityType.Trim.ToUpper = "BH".ToUpper Then
                                If Not ThoughCavitiesIDsProcessed.Contains(FinalParentStruct.CavityID) Then
                                    If row.Cells(0).Value = Me.GetBHCavityName(FinalParentStruct) Then
                                        Me.CopyVESTCavityForMirrorFootprintInStructure(oCavity, FinalParentStruct)
                                        ' With both-sides drilling, a second clone of the updated
                                        ' parent is marked as the dimensioning cavity, renamed to
                                        ' the chosen cavity and given no envelope dimensions, then
                                        ' queued in ThroughBoltColl.
                                        If rbtThrough.Checked And chkBHFromBothSide.Checked Then
                                            Dim strCav As String = FinalParentStruct.GetString
                                            Dim newCav As CCavityStructure = CCavityStructure.ReadFromString(strCav)
                                            newCav.LibraryName = oCavity.LibraryName
                                            newCav.IsDimensionedFromThisCav = True
                                            newCav.CavityName = oCavity.CavityName
                                            newCav.FootPrintOEMName = oCavity.FootPrintOEMName
                                            newCav.EnvelopDimensions = ""
                                            Me.ThroughBoltColl.Add(newCav)
                                        End If
                                        ThoughCavitiesIDsProcessed.Add(FinalParentStruct.CavityID)

                                    End If
                                End If
                            End If
                        End If
                    End If
                End If


            Next
            Return True
        Catch ex As Exception
        Finally
            Cursor.Current = Cursors.Default
        End Try

    End Function
    ''' <summary>
    ''' Builds the counterbore structure once per unit of the row's quantity, but keeps only the
    ''' first per last step diameter. The through cavity matching that step diameter is looked up
    ''' once, and each iteration then updates the next unprocessed matching structure. For example,
    ''' a quantity of 3 updates up to three structures.
    ''' </summary>
    Private Sub ProcessForThroughCntBoreChecked(oCavityLib As CavityLibrary, row As DataGridViewRow, CounterBoreCavity As VelviNex.Cavity, ByRef CavityIDsProcessed As HashSet(Of String), ByRef CounterBoreDiaProcessed As HashSet(Of String), ByRef CounterBoreColl As CCavityStructs)
        Dim oThroughCav As List(Of Cavity) = Nothing

        Try
            Dim LastStepDiaCBCavity As String = GetLastStepDiameter(CounterBoreCavity, Nothing)

            oThroughCav = New List(Of Cavity)
            Me.GetPreferredCavlistForCBoreThrough(oCavityLib, evaluateCircleDia(LastStepDiaCBCavity), oThroughCav, Me.DatabaseUnit, True)
            For Counter As Integer = 1 To CInt(row.Cells(1).Value)
                Try

                    Dim oCStruct As New CCavityStructure
                    CopyVESTCavityInStructure(CounterBoreCavity, oCStruct, True)
                    Dim strValueToCheckIFcbAlreadyadded As String = GetLastStepDiameter(Nothing, oCStruct)
                    If Not CounterBoreDiaProcessed.Contains(strValueToCheckIFcbAlreadyadded) Then
                        CounterBoreDiaProcessed.Add(strValueToCheckIFcbAlreadyadded)
                        CounterBoreColl.Add(oCStruct, "")

                    End If

                    ProcessBHStructures(oCavityLib, row, CounterBoreCavity, LastStepDiaCBCavity, CavityIDsProcessed, oCStruct, oThroughCav)

                Catch ex As Exception
                End Try
            Next
        Catch ex As Exception
        Finally
            oThroughCav = Nothing
        End Try


    End Sub
    ''' <summary>
    ''' Gives the first unprocessed BH structure whose name matches the row the first through
    ''' cavity, and records the counterbore name in Free10. The loop stops at that structure even
    ''' when no through cavity was found, and in that case the structure is not marked as processed.
    ''' </summary>
    Private Sub ProcessBHStructures(oCavityLib As CavityLibrary, row As DataGridViewRow, CounterBoreCavity As VelviNex.Cavity, LastStepDiaCBCavity As String, ByRef CavityIDsProcessed As HashSet(Of String), CounterBoreStruct As CCavityStructure, ThroughCavList As List(Of Cavity))
        For Each [structure] As CCavityStructure In FinalCavStructColl
            'For Bolt holes
            If [structure].CavityType.ToUpper = "BH" Then
                If Not CavityIDsProcessed.Contains([structure].CavityID) Then
                    If row.Cells(0).Value = GetBHCavityName([structure]) Then
                        If ThroughCavList.Count > 0 Then
                            CopyVESTCavityForMirrorFootprintInStructure(ThroughCavList(0), [structure])
                            [structure].Free10 = CounterBoreCavity.CavityName
                            CavityIDsProcessed.Add([structure].CavityID)
                        End If
                        Exit For
                    End If
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' For each unit of the row's quantity, rewrites the next unprocessed BH structure whose name
    ''' matches the row with the chosen cavity's geometry. With both-sides drilling, it also queues
    ''' a dimensioning clone in ThroughBoltColl. A quantity larger than the number of matching
    ''' structures leaves the extra iterations with nothing to do.
    ''' </summary>
    Private Sub ProcessForOnlyThroughChecked(oCavityLib As CavityLibrary, row As DataGridViewRow, FootprintCavity As VelviNex.Cavity, ByRef CavityIDsProcessed As HashSet(Of String))
        Try
            For Counter As Integer = 1 To CInt(row.Cells(1).Value)
                If Not FootprintCavity Is Nothing Then
                    For Each [structure] As CCavityStructure In FinalCavStructColl
                        'For Bolt holes
                        If [structure].CavityType.ToUpper = "BH" Then
                            If Not CavityIDsProcessed.Contains([structure].CavityID) Then
                                If row.Cells(0).Value = GetBHCavityName([structure]) Then

                                    CopyVESTCavityForMirrorFootprintInStructure(FootprintCavity, [structure])
                                    If rbtThrough.Checked And chkBHFromBothSide.Checked Then
                                        Dim strCav As String = [structure].GetString
                                        Dim newCav As CCavityStructure = CCavityStructure.ReadFromString(strCav)
                                        newCav.LibraryName = FootprintCavity.LibraryName
                                        newCav.IsDimensionedFromThisCav = True
                                        newCav.CavityName = FootprintCavity.CavityName
                                        newCav.FootPrintOEMName = FootprintCavity.FootPrintOEMName
                                        newCav.EnvelopDimensions = ""
                                        Me.ThroughBoltColl.Add(newCav)
                                    End If
                                    CavityIDsProcessed.Add([structure].CavityID)
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                End If
            Next
        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Copies geometry only: circle angles, depths and diameters for indices 0 to 12 (skipping
    ''' Nothing values), the first thread set into the structure's primary thread fields, machining
    ''' steps 1 to 7, the circle 12 maximum and the comments into Free7. The structure keeps its own
    ''' name, library and ID, and the function always returns True.
    ''' </summary>
    Public Function CopyVESTCavityForMirrorFootprintInStructure(cavity As VelviNex.Cavity, ByRef cavityStruct As CCavityStructure) As Boolean

        For index As Short = 0 To 12
            If cavity.GetCircleAngle(index) IsNot Nothing Then
                cavityStruct.SetCircleAngle(index, cavity.GetCircleAngle(index))
            End If
            If cavity.GetCircleDepth(index) IsNot Nothing Then
                cavityStruct.SetCircleDepth(index, cavity.GetCircleDepth(index))
            End If
            If cavity.GetCircleDia(index) IsNot Nothing Then
                cavityStruct.SetCircleDia(index, cavity.GetCircleDia(index))
            End If
        Next

        cavityStruct.ThreadSize = cavity.ThreadSize1
        cavityStruct.ThreadPitch = cavity.ThreadPitch1
        'Added thread circle & thread class for thread direction feature
        cavityStruct.ThreadCircle = cavity.ThreadCircle1
        cavityStruct.ThreadClass = cavity.ThreadClass1

        For index As Short = 1 To 7

            cavityStruct.SetMachineDepth(index, cavity.GetMachineDepth(index))
            cavityStruct.SetMachineDia(index, cavity.GetMachineDia(index))
            cavityStruct.SetMachineOperation(index, cavity.GetMachineOperation(index))
            cavityStruct.SetMachineTool(index, cavity.GetMachineTool(index))

        Next

        cavityStruct.MaxCircle12Dia = cavity.MaxCircle12Dia
        cavityStruct.Free7 = cavity.Comments
        Return True

    End Function
    ''' <summary>
    ''' Both combo cells must hold a value before a row can be processed. The message names the
    ''' row's existing cavity so the user can find it.
    ''' </summary>
    Private Function ValidateDataGridViewRow(row As DataGridViewRow) As Boolean
        'If There is no Library Selected
        If row.Cells(2).Value = "" Then
            MsgBox(resManager.GetString("SelectLibraryFor") & " " & row.Cells(0).Value, , "MDTools")
            Return False
        ElseIf row.Cells(3).Value = "" Then
            MsgBox(resManager.GetString("SelectMatingCavityFor") & " " & row.Cells(0).Value, , "MDTools")
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Searches every cached library in three passes for an unthreaded cavity to pair with a
    ''' counterbore step diameter. Pass one takes the first cavity whose Circle0Dia equals the
    ''' diameter exactly. Pass two takes the largest Circle0Dia below the diameter. Pass three takes
    ''' the first cavity that is not counterbored. In passes two and three, circle 0 of the chosen
    ''' cavity is overwritten with the target diameter.
    ''' </summary>
    Private Sub GetPreferredCavlistForCBoreThrough(oCavityLibrary As CavityLibrary, ExistingCircle12Dia As Double, ThroughCavList As List(Of Cavity), strUNit As String, Optional CheckOnlyThoughCavity As Boolean = False)
        Dim oMcavity As Cavity
        'Finding library where though as well as cb cavity is present
        Dim FoundBoth As Boolean = False
        ' The keyed collection holds each new highest diameter under its text. A later cavity with
        ' the same text is rejected by the key, and the Try around Add ignores that rejection.
        Dim oCav As New Collection
        Dim HighestDia As Double = 0
        For Each item As KeyValuePair(Of String, String()) In LibraryMapWithCavNames
            For Each cav As String In item.Value
                oMcavity = oCavityLibrary.GetSelectedCavity(item.Key, cav, Nothing)
                If GetThreadInfo(oMcavity).Trim = "" Then
                    If ExistingCircle12Dia = evaluateCircleDia(oMcavity.Circle0Dia) Then
                        If CheckOnlyThoughCavity Then
                            If Not CheckforBoltHoleThroughCBore(oMcavity) Then
                                ThroughCavList.Add(oMcavity)
                                FoundBoth = True
                                Exit For
                            End If

                        Else
                            ThroughCavList.Add(oMcavity)
                            FoundBoth = True
                            Exit For
                        End If
                    End If
                End If
            Next
            If FoundBoth Then
                Exit For
            End If
        Next
        ' Example of pass two: with a target of 11 and candidates 9, 10.5 and 10 in that order, 9
        ' and then 10.5 become the highest. 10 does not beat 10.5, so 10.5 is chosen and its
        ' circle 0 is set to "11".
        If ThroughCavList.Count = 0 Then
            Try
                For Each item As KeyValuePair(Of String, String()) In LibraryMapWithCavNames
                    For Each cav As String In item.Value
                        oMcavity = oCavityLibrary.GetSelectedCavity(item.Key, cav, Nothing)
                        If GetThreadInfo(oMcavity).Trim = "" Then

                            If ExistingCircle12Dia > evaluateCircleDia(oMcavity.Circle0Dia) Then
                                If CheckOnlyThoughCavity Then
                                    If Not CheckforBoltHoleThroughCBore(oMcavity) Then
                                        If evaluateCircleDia(oMcavity.Circle0Dia) > HighestDia Then
                                            HighestDia = evaluateCircleDia(oMcavity.Circle0Dia)
                                            Try
                                                oCav.Add(oMcavity, HighestDia.ToString)
                                            Catch ex As Exception
                                            End Try

                                        End If
                                    End If
                                Else
                                    If evaluateCircleDia(oMcavity.Circle0Dia) > HighestDia Then
                                        HighestDia = evaluateCircleDia(oMcavity.Circle0Dia)
                                        Try
                                            oCav.Add(oMcavity, HighestDia.ToString)
                                        Catch ex As Exception
                                        End Try

                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
                If oCav.Count > 0 Then
                    oMcavity = oCav.Item(HighestDia.ToString)

                    oMcavity.SetCircleDia(0, ExistingCircle12Dia.ToString)
                    ThroughCavList.Add(oMcavity)
                End If
            Catch ex As Exception

            End Try
        End If

        'Check for through cav + through with threaded bolt hole
        If ThroughCavList.Count = 0 Then
            ' The last pass ignores diameters altogether, so it finds a cavity whenever any cached
            ' library holds an unthreaded cavity that is not counterbored.
            FoundBoth = False
            For Each item As KeyValuePair(Of String, String()) In LibraryMapWithCavNames
                For Each cav As String In item.Value
                    oMcavity = oCavityLibrary.GetSelectedCavity(item.Key, cav, Nothing)
                    If GetThreadInfo(oMcavity).Trim = "" Then
                        If Not CheckforBoltHoleThroughCBore(oMcavity) Then
                            oMcavity.SetCircleDia(0, ExistingCircle12Dia.ToString)  'For threaded holes step diameter of counter bore should be greater than existing dia in all cases (even for thread through and through with CB)
                            HighestDia = evaluateCircleDia(oMcavity.Circle0Dia)
                            Try
                                ThroughCavList.Add(oMcavity)
                                FoundBoth = True
                                Exit For
                            Catch ex As Exception
                            End Try
                        End If
                    End If
                Next
                If FoundBoth Then
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Asks once, at the first row still showing the placeholder, whether to go on. Yes accepts all
    ''' remaining unselected rows, and No stops the OK click. The cell value is read directly, so
    ''' every row must have a value in column 2.
    ''' </summary>
    Private Function HandleOringValidation() As Boolean
        For Each row As DataGridViewRow In DgvOrings.Rows
            If row.Cells(2).Value.ToString().ToUpper().Trim() = TextSelect.ToUpper() Then
                Dim Res = MsgBox(resManager.GetString("ORingsNotSelectedForThePorts") & vbNewLine & resManager.GetString("DoYouWantToContinue"), MsgBoxStyle.YesNo + MsgBoxStyle.Question, "MDTools")
                If Res = MsgBoxResult.Yes Then
                    Return True
                End If
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Makes independent copies by round-tripping each structure through its string form. New
    ''' collections are created on every call, so a repeated OK click starts again from the
    ''' unchanged inputs.
    ''' </summary>
    Private Sub UpdateParentAndChildStructures()
        'Copy the original colletion items in final collection so that chnages are applied on cloned objects
        Dim strCav As String = ""
        FinalParentStruct = New CCavityStructure
        Me.FinalCavStructColl = New CCavityStructs
        Try
            For Each cstruct As CCavityStructure In oCavityStructColl
                strCav = cstruct.GetString()
                Dim NewCav As CCavityStructure = CCavityStructure.ReadFromString(strCav)
                Me.FinalCavStructColl.Add(NewCav, "")
                strCav = ""
            Next
            strCav = ""
            ' The parent is cloned the same way. If cloning throws, FinalParentStruct stays as the
            ' empty structure created above.
            strCav = oParentCavityStruct.GetString()
            FinalParentStruct = CCavityStructure.ReadFromString(strCav)
        Catch ex As Exception
        End Try

    End Sub
#End Region


End Class
