Imports HyDrawControls
Imports HyDrawCAD2024_Utility
Imports TalvaBex
Imports VestLocalization
''' <summary>
''' Shows the models of one component type in a grid and returns the model the user picks, together
''' with the drawing name that goes with the chosen disc shape. SetResourceManager must be called
''' before the constructor, because the constructor localizes the controls through the shared
''' resource manager. On Load the data interface, application ID and type name are resolved.
''' Checking RadioButton3 then sets DrawingName and fills the grid through Populatedata.
''' RadioButton1 and RadioButton2 first go through GetOrifice, which can open an assign dialog when
''' the symbol is missing, while the show buttons refill the same grid from linked or all models.
''' After the dialog closes, the caller reads SelectedModelCode, SelectedDrawingName and the shape
''' queries.
''' </summary>
Public Class AvailableOrifice

#Region "Variable Declaration"
    Private Shared oResManager As ResManager
    Private DialogCaption As String = "Insert Orifice Disc"
    Private IsPortSymbol As Boolean
    ''' <summary>
    ''' Stays empty unless OK is pressed with a row selected in a grid that has a ModelCode column;
    ''' Cancel resets it to empty.
    ''' </summary>
    Private SelModelCode As String = String.Empty
    ''' <summary>
    ''' Holds the latest query result; Load and every Populatedata call replace it, and GetDatatable
    ''' hands out whichever table is current.
    ''' </summary>
    Private tempTable As DataTable
    Private DrawingName As String
    Private AppName As String
    ''' <summary>
    ''' Zero means the type is not known yet, and Populatedata then looks it up from the drawing
    ''' name.
    ''' </summary>
    Private ComTypeID As Integer
    Private DrawingSettings As Settings
    Private oCompType As String
    ''' <summary>
    ''' Replaced in Load by the ID that HyDrawGenData returns for AppName.
    ''' </summary>
    Private AppID As Integer = 1

    Private oDataInterface As ComponentData
#End Region

#Region "SetResourceManager"
    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
        oResManager = oResourceManager
    End Sub
#End Region

#Region "Function to populate  the available components to DataGridView"
    ''' <summary>
    ''' Rebuilds the grid from tempTable: one column per table column with a non-blank display name,
    ''' then one row per data row. Clearing the columns first also empties the grid, so nothing from
    ''' an earlier query is left behind.
    ''' </summary>
    Private Function PopulateCompList() As Boolean
        LVComp.Columns.Clear()
        Dim i As Integer
        ' An empty table leaves the grid with no columns and no rows, so RowCount is 0 and
        ' Populatedata shows the status label.
        If tempTable.Rows.Count > 0 Then
            For i = 0 To tempTable.Columns.Count - 1
                Dim ColumnName As String = tempTable.Columns(i).ColumnName
                Dim PropDisplayName As String = oDataInterface.GetPropertyDisplayname(ColumnName)
                ' Columns with a blank display name are left out, and the Contains check below
                ' then drops their values.
                If Not PropDisplayName.Trim = "" Then
                    LVComp.Columns.Add(ColumnName, PropDisplayName)
                End If
            Next
            For i = 0 To tempTable.Rows.Count - 1
                Dim rowIndex As Integer = LVComp.Rows.Add
                Dim j As Integer
                For j = 0 To tempTable.Columns.Count - 1
                    ' DBNull values give an empty string here and are skipped, so those cells stay
                    ' Nothing; DeleteBlankColumn relies on that.
                    If Not tempTable.Rows(i)(j) Is Nothing Then
                        If Not tempTable.Rows(i)(j).ToString.Trim = "" Then
                            If LVComp.Columns.Contains(tempTable.Columns(j).ColumnName) Then
                                LVComp.Rows(rowIndex).Cells(tempTable.Columns(j).ColumnName).Value = tempTable.Rows(i)(j)
                            End If
                        End If
                    End If
                Next
            Next
        End If
    End Function
#End Region

#Region "IsFlipVertical"
    Public Function IsFlipVertical()
        If RadioButton2.Checked = True Then Return True
        Return False
    End Function
#End Region

#Region "ComponentType"
    Public Function ComponentType()
        Return oCompType
    End Function
#End Region

#Region "GetDatatable"
    Public Function GetDatatable()
        Return tempTable
    End Function
#End Region

#Region "Function to return the shape of the symbol"
    ''' <summary>
    ''' RadioButton1 and RadioButton2 both count as port shapes; IsFlipVertical singles out
    ''' RadioButton2 among them.
    ''' </summary>
    Public Function IsPortShape() As Boolean
        If RadioButton1.Checked = True Or RadioButton2.Checked = True Then Return True
        Return False
    End Function
#End Region

#Region "Function to return selected model code"
    Public Function SelectedModelCode() As String
        Return SelModelCode
    End Function
#End Region

#Region "Function to retrun DrawingName"
    Public Function SelectedDrawingName() As String
        Return DrawingName
    End Function
#End Region

#Region "Initialization"
    ''' <summary>
    ''' oResManager is shared and is used here without a check, so SetResourceManager must run
    ''' first. The caption fetched here becomes the title of the message box in GetOrifice.
    ''' </summary>
    Public Sub New(ByVal oIsPortSymbol As Boolean, ByVal oDrawingName As String, ByVal oAppName As String, ByVal oComTypeID As Integer, _
                   ByVal oDrawingSettings As Settings)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        IsPortSymbol = oIsPortSymbol
        DrawingName = oDrawingName
        AppName = oAppName
        ComTypeID = oComTypeID
        DrawingSettings = oDrawingSettings
        oResManager.UpdateFromResourceFile(Me.Controls, Me.Text)
        DialogCaption = oResManager.GetString("InsertOrificeDisc")
    End Sub
#End Region

#Region "OK Button click"
    Private Sub ButSave_Click(ByVal sender As Object, _
                              ByVal e As System.EventArgs) Handles ButSave.Click
        ' With no rows or no selection SelModelCode keeps its current value, yet the dialog still
        ' closes with OK, so callers must test for an empty code.
        If Not LVComp.RowCount <= 0 Then
            If LVComp.SelectedRows.Count > 0 Then
                Dim RowInd As Integer = LVComp.SelectedRows(0).Index
                If LVComp.Columns.Contains("ModelCode") Then
                    SelModelCode = LVComp.Rows(RowInd).Cells("ModelCode").Value
                End If

            End If
        End If
        DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
#End Region

#Region "Cancel Button Click"
    Private Sub ButCancel_Click(ByVal sender As Object, _
                                ByVal e As System.EventArgs) Handles ButCancel.Click
        SelModelCode = String.Empty
        DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
#End Region

#Region "AvailableOrifice Load"
    Private Sub AvailableOrifice_Load(ByVal sender As Object, _
                                      ByVal e As System.EventArgs) Handles MyBase.Load
        lblResultStatus.Text = oResManager.GetString("ThereIsNoOrificeToDisplay")
        oDataInterface = New ComponentData
        Dim oGenData As New HyDrawGenData
        AppID = oGenData.GetApplicationID(AppName)
        oGenData.Dispose()
        oCompType = oDataInterface.GetCompTypeFromCompTypeID(ComTypeID)
        ' Checking RadioButton3 raises its CheckedChanged handler, which sets DrawingName and
        ' fills the grid; oDataInterface and AppID must already be set above for that call.
        RadioButton3.Checked = True
        RadioButton2.Checked = False
        RadioButton1.Checked = False
        ' Replaces the table the handler just loaded without refilling the grid; the query has no
        ' drawing name and serves here to test whether a non-port symbol has any linked models.
        tempTable = (oDataInterface.GetLinkedCompData(ComTypeID, "", "", "", AppID, DrawingSettings.DrawingUnit))
        ' A non-port symbol with no linked models closes at once with OK and an empty model code.
        If Not IsPortSymbol And tempTable.Rows.Count = 0 Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
        If Not IsPortSymbol Then
            Me.GroupLine2.Visible = False
            Panel1.Visible = False
        Else
            Me.GroupLine2.Visible = True
            Panel1.Visible = True

        End If
    End Sub
#End Region

#Region "Check Changed Event on changed of raduo buttons"
    ''' <summary>
    ''' CheckedChanged also fires on the button being cleared, so the Checked test keeps the grid
    ''' from being rebuilt for it.
    ''' </summary>
    Private Sub RadioButton3_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton3.CheckedChanged
        If RadioButton3.Checked Then
            DrawingName = DrawingSettings.OrificeDiscShapeName
            Populatedata()
        End If
    End Sub

    Private Sub RadioButton2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton2.CheckedChanged
        If RadioButton2.Checked Then
            ' The argument is ignored: GetOrifice replaces it with the port disc shape name from
            ' the settings.
            DrawingName = GetOrifice(DrawingName)
            Populatedata()
        End If
    End Sub

    Private Sub RadioButton1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton1.CheckedChanged
        If RadioButton1.Checked Then
            DrawingName = GetOrifice(DrawingName)
            Populatedata()
        End If
    End Sub
#End Region

#Region "Function to populate data in data grid"
    ''' <summary>
    ''' Rebuilds the grid for the current DrawingName and show option. The Nothing guard returns
    ''' early if a radio event fires before DrawingName has been assigned.
    ''' </summary>
    Private Function Populatedata() As Boolean
        If DrawingName Is Nothing Then Return False
        Dim IsLinked As Boolean
        If rbLinkedModels.Checked = True Then
            IsLinked = True
        Else
            IsLinked = False
        End If

        If DrawingName.Contains(".dwg") Then
            ' Replace removes every ".dwg", so "Disc.dwg" becomes "Disc", the form the symbol
            ' lookups use.
            DrawingName = DrawingName.Replace(".dwg", "")
        End If

        If ComTypeID = 0 Then
            ' A failed lookup returns Nothing, which becomes 0 here, so the lookup is tried again
            ' on the next call.
            ComTypeID = ReturnCompIdbyDWGName(DrawingName)
        End If

        If IsLinked = False Then
            ' All models are selected by application, type and unit only; just the linked query
            ' below is narrowed by the drawing name.
            tempTable = (oDataInterface.SelectOrificeData(AppID, ComTypeID, DrawingSettings.DrawingUnit))
        Else
            tempTable = (oDataInterface.GetLinkedCompData(ComTypeID, "", "", DrawingName, AppID, DrawingSettings.DrawingUnit))
        End If

        PopulateCompList()
        If LVComp.RowCount = 0 Then
            lblResultStatus.Visible = True
        Else
            ' Columns are hidden and sized only when there are rows to judge them by.
            DeleteBlankColumn()
            LVComp.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCells
            lblResultStatus.Visible = False
        End If
    End Function
#End Region

#Region "Get OrificeDwgName"
    ''' <summary>
    ''' Picks the disc or port shape name from the settings and checks that the symbol library holds
    ''' it. When the symbol is missing, the user is offered the orifice drawings in an assign
    ''' dialog.
    ''' </summary>
    Private Function GetOrifice(ByVal DwgName As String) As String
        Dim oDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim oLibData As New CUtility
        Dim LibPath As String = oLibData.SymbolLibraryPath & "\Hydraulic Symbols\MenuData\HydraulicGenericData.mdb"
        Dim oSymData As New SymbolLibraryData(LibPath)
        Dim Ortho As Boolean
        ' The branch follows RadioButton3 at call time; Ortho tells the assign dialog which
        ' orientation applies.
        If RadioButton3.Checked Then
            DwgName = DrawingSettings.OrificeDiscShapeName
            Ortho = False
        Else
            DwgName = DrawingSettings.OrificePortDiscShapeName
            Ortho = True
        End If
        Dim _Dwgname As String = DwgName
        If _Dwgname.Contains(".dwg") Then
            _Dwgname = DwgName.Replace(".dwg", "")
        End If
        Dim oDTab As DataTable = oSymData.GetSymbolDetailsByDrawingName(_Dwgname)
        If oDTab.Rows.Count = 0 Then
            MsgBox(oResManager.GetString("CouldNotFindOrificeDiscSymbol"), MsgBoxStyle.OkOnly, DialogCaption)
            Dim table As DataTable = AddOrificeFromList(oSymData)
            FAssignOrifice.SetResourceManager(oResManager)
            Using objForm As New FAssignOrifice(DrawingSettings, table, oDoc, Ortho)
                ' On OK the port shape name is read again from the settings object after the dialog;
                ' on any other result the name that was not found is returned unchanged.
                If objForm.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    DwgName = DrawingSettings.OrificePortDiscShapeName
                    Return DwgName
                Else
                    Return DwgName
                End If
            End Using
        Else
            Return DwgName
        End If
    End Function
#End Region

#Region "Function to Retrun ComponentTypeID by Passing DrawingName"
    ''' <summary>
    ''' Returns the ComponentTypeID of the first symbol matching the name. No match, a missing
    ''' library file or any other exception gives Nothing, which the Integer caller sees as 0.
    ''' </summary>
    Private Function ReturnCompIdbyDWGName(ByVal Dn As String)
        Dim oLibData As New CUtility
        Dim LibPath As String = oLibData.SymbolLibraryPath & "\Hydraulic Symbols\MenuData\HydraulicGenericData.mdb"
        Try
            Dim oSymData As New SymbolLibraryData(LibPath)
            Dim _Dwgname As String = Dn
            If _Dwgname.Contains(".dwg") Then
                _Dwgname = Dn.Replace(".dwg", "")
            End If
            Dim oDTab As DataTable = oSymData.GetSymbolDetailsByDrawingName(_Dwgname)
            Return CInt(oDTab.Rows(0).Item("ComponentTypeID"))
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
#End Region

#Region "Function to add the orifice from the list of ports"
    ''' <summary>
    ''' cpData is untyped, so GetDwgNameandPathbyCompID is bound at run time; GetOrifice passes a
    ''' SymbolLibraryData. Any failure returns Nothing, which then goes to FAssignOrifice as its
    ''' table.
    ''' </summary>
    Private Function AddOrificeFromList(ByVal cpData) As DataTable
        Try

            Dim obj As New TalvaBex.ComponentData
            ' Every component type in the "Orifice" group is collected, so the assign dialog lists
            ' all orifice drawings.
            Dim ComTypeGroupId As Integer = obj.GetIdByComponentTypeGroupInternalName("Orifice")
            Dim CtDTable As DataTable = obj.GetCompTypeIdByCompTypeGroupId(ComTypeGroupId)
            'Create the collection of compIDs of all types of Orifice
            Dim compIDCollection As New Collection
            Dim i As Integer
            For i = 0 To CtDTable.Rows.Count - 1
                compIDCollection.Add(CtDTable.Rows(i).Item("ComponentTypeID"))
            Next
            'Get the Dwgname and path for the Orifice component types
            Return cpData.GetDwgNameandPathbyCompID(compIDCollection)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
#End Region

#Region "CheckChanged event for linked model and all model buttons"
    ''' <summary>
    ''' These fire for the button being cleared as well as the one being set, so switching the show
    ''' option rebuilds the grid twice; Populatedata reads rbLinkedModels at call time.
    ''' </summary>
    Private Sub rbLinkedModels_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbLinkedModels.CheckedChanged
        Populatedata()
    End Sub

    Private Sub rbAllModels_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbAllModels.CheckedChanged
        Populatedata()
    End Sub
#End Region

#Region "Function to delete the blank column of datagrid view"
    ''' <summary>
    ''' Hides, rather than removes, every column whose cells are all blank. A cell counts as blank
    ''' when it is Nothing, DBNull or the String.Empty instance. With 3 rows, a column blank in all
    ''' 3 reaches a counter of 3 and is hidden, while one filled cell keeps it visible.
    ''' </summary>
    Private Sub DeleteBlankColumn()
        Dim counter As Integer = 0
        For i As Integer = LVComp.Columns.Count - 1 To 0 Step -1
            For j As Integer = 0 To LVComp.RowCount - 1
                If Not (((Not LVComp.Rows(j).Cells(i).Value Is Nothing) AndAlso (Not LVComp.Rows(j).Cells(i).Value Is DBNull.Value)) AndAlso Not (LVComp.Rows(j).Cells(i).Value Is String.Empty)) Then
                    counter = counter + 1
                End If
            Next
            If counter = LVComp.RowCount Then
                LVComp.Columns(i).Visible = False
            End If
            ' The count restarts for each column.
            counter = 0
        Next
    End Sub
#End Region

    ''' <summary>
    ''' Repositions the form through CUtility once it has been displayed.
    ''' </summary>
    Private Sub AvailableOrifice_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        CUtility.GetFormLocationAsPerScreen(Me)
    End Sub
End Class
