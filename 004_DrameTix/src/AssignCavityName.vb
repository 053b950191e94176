Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.IO
Imports System.Windows.Forms
Imports System.ComponentModel
Imports IxmeMex
Imports VestLocalization
Imports HyDrawCAD2024_Utility

''' <summary>
''' Dialog that lets the user pick a cavity (or footprint) library and then a cavity within it.
''' Loading the form fills the library list. Choosing a library fills the cavity list. The show-all
''' checkbox switches the port-count filter and reloads. OK only closes the dialog when both lists
''' have a selection. SetResourceManager must be called before any instance is constructed, because
''' the constructor and every message read the shared resManager.
''' </summary>
Public Class AssignCavityName
    Dim UserName, Password As String
    ''' <summary>
    ''' Port count of the symbol, passed as the filter to GetLibraries and GetCavitiesInALibrary; -1
    ''' is passed instead when all libraries are wanted.
    ''' </summary>
    Dim NoOfPorts As Integer
    ''' <summary>
    ''' Compared case-insensitively with "valves" and "ports"; any other value gets note texts but
    ''' no library names.
    ''' </summary>
    Dim ItemType As String
    Private Const msgboxCaption As String = "QuickManifolds"
    Private Shared resManager As ResManager
    ''' <summary>
    ''' Holds 1 or 0, mirroring FootPrintBoolean; each library query turns it back into a Boolean
    ''' with CBool, so 1 becomes True.
    ''' </summary>
    Dim IsFootPrint As Integer
    Dim FootPrintBoolean As Boolean
    Dim IsSolenoidValve As Boolean = False ' added for solenoid valve
    Dim Manufacturer As String
    ''' <summary>
    ''' When True, the valve queries use -1 instead of NoOfPorts; CheckBox1 and the radio buttons
    ''' set it before reloading.
    ''' </summary>
    Dim AllLibrariesSelected As Boolean = False
    Dim LengthUnit As String
    Dim MDToolsMode As Boolean
    ''' <summary>
    ''' Shared by all instances, so one call configures every dialog created afterwards.
    ''' </summary>
    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
        resManager = oResourceManager
    End Sub
    ''' <summary>
    ''' The fields are stored before InitializeComponent, and resource text is applied after it,
    ''' because UpdateFromResourceFile walks Me.Controls, which exists only once the designer code
    ''' has run.
    ''' </summary>
    Public Sub New(ByVal value As String, ByVal NumPorts As Integer, ByVal FootPrint As Boolean, ByVal manufactName As String, ByVal userNamee As String, ByVal passwordd As String, ByVal IsSolValve As Boolean, Optional ByVal aLengthUnit As String = "Inch", Optional ByVal aMDToolsMode As Boolean = False)
        Me.UserName = userNamee
        Me.Password = passwordd
        Me.NoOfPorts = NumPorts
        Me.ItemType = value
        Me.FootPrintBoolean = FootPrint
        If FootPrint = True Then
            Me.IsFootPrint = 1
        Else
            Me.IsFootPrint = 0
        End If
        Me.IsSolenoidValve = IsSolValve
        Me.Manufacturer = manufactName
        MDToolsMode = aMDToolsMode
        Me.LengthUnit = aLengthUnit
        InitializeComponent()
        ' Ports always query with a port count of 1, so the show-all checkbox is hidden and the
        ' Label3 hint panel collapsed for them.
        If ItemType.ToLower = "ports" Then
            Me.CheckBox1.Visible = False
            Me.SplitContainer1.Panel1Collapsed = True
        End If
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
    End Sub

    ''' <summary>
    ''' Sets the note and hint texts for the item kind, opens the cavity library at the MD Tools
    ''' path in LengthUnit, then appends the matching library names to LibNmList and closes the
    ''' library. The filter comes from the AllLibrariesSelected field, not the AllLibraries
    ''' argument, and value and NoOfPorts shadow the fields of the same name.
    ''' </summary>
    Private Sub loadForm(ByVal value As String, ByVal NoOfPorts As Integer, ByVal AllLibraries As Boolean, ByVal UserName As String, ByVal Password As String)
        If Not (ItemType.ToLower = "ports") Then
            If Me.FootPrintBoolean = False Then
                If Me.IsSolenoidValve = True Then
                    Me.Label2.Text = resManager.GetString("NoteThisIsASolenoidValveYouHaveToManuallyAssignTheOutline")

                Else
                    Me.Label2.Text = resManager.GetString("NoteSpotFaceWillBeAssignedAsDefaultOutline")
                End If
                ' For a 4-port valve this joins the resource strings with spaces into SymbolHas 4
                ' PortsAnd 4 followed by the cavities hint, so the count appears twice.
                Me.Label3.Text = resManager.GetString("SymbolHas") & " " & NoOfPorts & " " & resManager.GetString("PortsAnd") & " " & NoOfPorts & " " & resManager.GetString("PortCavitiesWillBeDisplayedSelectShowAllCavitiesToDisplayAllCavities")
                Me.CheckBox1.Text = resManager.GetString("ShowAllCavities")
            Else
                Me.Label2.Text = resManager.GetString("NoteThisIsASurfaceMountedValveYouHaveToManuallyAssignTheOutline")
                Me.Label3.Text = resManager.GetString("SymbolHas") & " " & NoOfPorts & " " & resManager.GetString("PortsAnd") & " " & NoOfPorts & " " & resManager.GetString("PortFootprintsWillBeDisplayedSelectShowAllFootprintsToDisplayAllFootprints")
                Me.CheckBox1.Text = resManager.GetString("ShowAllFootprints")
            End If
        Else
            Me.Label2.Text = resManager.GetString("NoteSpotFaceFootprintEnvelopeWillBeAssignedAsDefaultOutline")
        End If
        ' Every Return below resets the cursor to default before leaving, so the wait cursor is
        ' never left showing.
        Me.Cursor = Cursors.WaitCursor
        Dim cavityLib As GarsaVan.CavityLibrary = Nothing
        Dim strList As New BindingList(Of String)
        Dim lstarra() As String ' For MD Tools
        If Not MDToolsMode Then
        Else
            Dim cUtility As New HyDrawCAD2024_Utility.CUtility
            Dim mdtoolsPath As String = cUtility.MDToolLibraryPath
            cUtility = Nothing
            ' Both catch branches show the same message and return with LibNmList unchanged.
            Try
                cavityLib = New GarsaVan.CavityLibrary(mdtoolsPath, LengthUnit)
            Catch fex As FileNotFoundException
                MsgBox(resManager.GetString("MdtoolsCavityLibraryCouldNotBeOpenedPleaseCheckTheLibraryExistsAtSpecifiedLibraryPath"), , msgboxCaption)
                Cursor = Cursors.Default
                cavityLib = Nothing
                Return
            Catch ex As Exception
                MsgBox(resManager.GetString("MdtoolsCavityLibraryCouldNotBeOpenedPleaseCheckTheLibraryExistsAtSpecifiedLibraryPath"), , msgboxCaption)
                Cursor = Cursors.Default
                cavityLib = Nothing
                Return
            End Try
        End If


        If value.ToLower = "valves" Then
            Try
                If Not MDToolsMode Then
                Else
                    If AllLibrariesSelected = False Then
                        Manufacturer = Manufacturer.ToLower
                        ' With show-all off, a 4-port valve asks for libraries that match 4 ports;
                        ' True and "CV" are passed the same way in every query in this class.
                        lstarra = cavityLib.GetLibraries(CBool(IsFootPrint), NoOfPorts, True, "CV")
                    Else
                        ' -1 asks for libraries whatever their port count.
                        lstarra = cavityLib.GetLibraries(CBool(IsFootPrint), -1, True, "CV")
                    End If
                End If
            Catch ex As Exception
                ' Query errors are handed to ProcessServiceException, and the method returns
                ' before any name is added.
                PublicFunctions.ProcessServiceException(ex)
                If Not cavityLib Is Nothing Then
                    cavityLib.CloseConn()
                    cavityLib = Nothing
                End If
                Cursor = Cursors.Default
                Return
            End Try
            ' Sorting keeps the names alphabetical whatever order the library returns them in.
            LibNmList.Sorted = True
            If Not MDToolsMode Then
                For i As Integer = 0 To strList.Count - 1
                    Try
                        LibNmList.Items.Add(strList(i).ToString)
                    Catch ex As Exception
                    End Try

                Next
            Else
                ' Names are appended, not replaced; CheckBox1_CheckedChanged clears the list
                ' before calling here so entries are not repeated.
                For i As Integer = 0 To lstarra.Length - 1
                    LibNmList.Items.Add(lstarra(i).ToString)
                Next
            End If
        ElseIf value.ToLower = "ports" Then
            If Not MDToolsMode Then
            Else
                ' Ports always use a port count of 1, even when AllLibrariesSelected is True.
                Try
                    lstarra = cavityLib.GetLibraries(CBool(IsFootPrint), 1, True, "CV")
                Catch ex As Exception
                    PublicFunctions.ProcessServiceException(ex)
                    If Not cavityLib Is Nothing Then
                        cavityLib.CloseConn()
                        cavityLib = Nothing
                    End If
                    Cursor = Cursors.Default
                    Return
                End Try

            End If
            LibNmList.Sorted = True
            If Not MDToolsMode Then
                For i As Integer = 0 To strList.Count - 1
                    Try
                        LibNmList.Items.Add(strList(i).ToString)
                    Catch ex As Exception
                    End Try

                Next
            Else
                For i As Integer = 0 To lstarra.Length - 1
                    LibNmList.Items.Add(lstarra(i).ToString)
                Next
            End If
        End If
        ' The connection is closed once the names are copied, so each query opens its own.
        If Not cavityLib Is Nothing Then
            cavityLib.CloseConn()
            cavityLib = Nothing
        End If
        Cursor = Cursors.Default
    End Sub
    ''' <summary>
    ''' Clearing LibNmList also raises this event. SelectedItem is then Nothing, ToString throws and
    ''' is caught, strSelLibName becomes Nothing, and the cavity list stays empty.
    ''' </summary>
    Private Overloads Sub LibNmList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LibNmList.SelectedIndexChanged
        CavityList.Items.Clear()
        Dim strSelLibName As String
        Dim lstCavityarra() As String ' For MD Tools
        Try
            strSelLibName = LibNmList.SelectedItem.ToString
        Catch ex As Exception
            strSelLibName = Nothing
        End Try
        If Not strSelLibName Is Nothing Then
            Me.Cursor = Cursors.WaitCursor
            If Not MDToolsMode Then
            Else
                Dim cUtility As New HyDrawCAD2024_Utility.CUtility
                Dim mdtoolsPath As String = cUtility.MDToolLibraryPath
                cUtility = Nothing
                Dim cavityLib As GarsaVan.CavityLibrary
                Try
                    cavityLib = New GarsaVan.CavityLibrary(mdtoolsPath, LengthUnit)
                Catch fex As FileNotFoundException
                    MsgBox(resManager.GetString("MdtoolsCavityLibraryCouldNotBeOpenedPleaseCheckTheLibraryExistsAtSpecifiedLibraryPath"), , msgboxCaption)
                    Cursor = Cursors.Default
                    cavityLib = Nothing
                    Return
                Catch ex As Exception
                    MsgBox(resManager.GetString("MdtoolsCavityLibraryCouldNotBeOpenedPleaseCheckTheLibraryExistsAtSpecifiedLibraryPath"), , msgboxCaption)
                    Cursor = Cursors.Default
                    cavityLib = Nothing
                    Return
                End Try
                ' The one-element placeholder is replaced by the array the query returns.
                ReDim lstCavityarra(0)
                ' With show-all off, cavities are filtered by NoOfPorts. With it on, -1 lists
                ' every cavity, except that a single-port symbol keeps 1. For example, a 4-port
                ' valve with show-all asks for -1, while a port asks for 1.
                Try
                    If AllLibrariesSelected = False Then
                        lstCavityarra = cavityLib.GetCavitiesInALibrary(LibNmList.SelectedItem.ToString, CBool(IsFootPrint), NoOfPorts, True, "CV")
                    Else
                        If NoOfPorts = 1 Then
                            lstCavityarra = cavityLib.GetCavitiesInALibrary(LibNmList.SelectedItem.ToString, CBool(IsFootPrint), NoOfPorts, True, "CV")
                        Else
                            lstCavityarra = cavityLib.GetCavitiesInALibrary(LibNmList.SelectedItem.ToString, CBool(IsFootPrint), -1, True, "CV")
                        End If
                    End If
                Catch ex As Exception
                    PublicFunctions.ProcessServiceException(ex)
                    If Not cavityLib Is Nothing Then
                        cavityLib.CloseConn()
                        cavityLib = Nothing
                    End If
                    Me.Cursor = Cursors.Default
                    Return
                End Try

                For i As Integer = 0 To lstCavityarra.Length - 1
                    CavityList.Items.Add(lstCavityarra(i))
                Next
                If Not cavityLib Is Nothing Then
                    cavityLib.CloseConn()
                    cavityLib = Nothing
                End If
            End If
        End If
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub OKBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKBtn.Click
        ' The OK button's DialogResult is OK in the designer, so the form would close after this
        ' click; setting None keeps it open until both a library and a cavity are selected.
        If Not (Me.LibNmList.SelectedItem <> Nothing And Me.CavityList.SelectedItem <> Nothing) Then
            MsgBox(resManager.GetString("SelectCavityName"), , msgboxCaption)
            Me.DialogResult = Windows.Forms.DialogResult.None
        End If
    End Sub

    ''' <summary>
    ''' Runs once when the form loads, so the lists are filled before the user sees them.
    ''' </summary>
    Private Sub AssignCavityname_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        loadForm(ItemType, NoOfPorts, AllLibrariesSelected, UserName, Password)
        ' Selecting default cavity name.
        If LibNmList.Items.Count = 1 Then
            Try
                LibNmList.SelectedItem = LibNmList.Items(0)
            Catch ex As Exception

            End Try
        End If
    End Sub

    Private Sub CavLbl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CavLbl.Click

    End Sub

    ''' <summary>
    ''' These radio buttons are hidden in the designer. Checking one reloads the libraries; clearing
    ''' it empties both lists.
    ''' </summary>
    Private Sub AllLibrariesRdBtn_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AllLibrariesRdBtn.CheckedChanged
        If Me.AllLibrariesRdBtn.Checked = True Then
            AllLibrariesSelected = True
            loadForm(ItemType, NoOfPorts, AllLibrariesSelected, UserName, Password)
        Else
            AllLibrariesSelected = False
            Me.LibNmList.Items.Clear()
            Me.CavityList.Items.Clear()
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Unchecking leaves AllLibrariesSelected as it was and only empties both lists.
    ''' </summary>
    Private Sub LibRdBtn_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LibRdBtn.CheckedChanged
        If Me.LibRdBtn.Checked = True Then
            AllLibrariesSelected = False
            loadForm(ItemType, NoOfPorts, AllLibrariesSelected, UserName, Password)
        Else
            Me.LibNmList.Items.Clear()
            Me.CavityList.Items.Clear()
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Toggles the filter and rebuilds from empty lists. Any selection is lost, and the
    ''' single-library auto-select from Load does not run here.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        If CheckBox1.Checked = True Then
            AllLibrariesSelected = True
        Else
            AllLibrariesSelected = False
        End If
        Me.LibNmList.Items.Clear()
        Me.CavityList.Items.Clear()
        loadForm(ItemType, NoOfPorts, AllLibrariesSelected, UserName, Password)
    End Sub

    Private Sub OKBtn_ContextMenuChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OKBtn.ContextMenuChanged

    End Sub

    ''' <summary>
    ''' Choosing a cavity only changes the selection that OKBtn_Click checks; nothing is loaded
    ''' here.
    ''' </summary>
    Private Sub CavityList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CavityList.SelectedIndexChanged

    End Sub

    Private Sub SplitContainer1_Panel2_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles SplitContainer1.Panel2.Paint

    End Sub

    ''' <summary>
    ''' Closing comes from the button's DialogResult of Cancel set in the designer, not from this
    ''' handler.
    ''' </summary>
    Private Sub CancelBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelBtn.Click

    End Sub

    ''' <summary>
    ''' Runs after the CenterScreen start position set in the designer has been applied, so whatever
    ''' GetFormLocationAsPerScreen sets for the location is what stays.
    ''' </summary>
    Private Sub AssignCavityName_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        HyDrawCAD2024_Utility.CUtility.GetFormLocationAsPerScreen(Me)
    End Sub
End Class
