' Lets the user pick a cavity from a unit-specific Access library (MM or Inch), fill in a
' component ID and port net names, and hands the data on to frmSpecifyLocation for choosing where
' it goes. Library records come back as VelviNex.Cavity objects, and CopyDataFromVESTCavity turns
' them into one parent CCavityStructure (cavityStruct) plus a 1-based CCavityStructs collection of
' its children (cavityStructures). These two fields are the state that every path shares.
' InsertCavityforSchmInt is a second entry point: it takes cavities supplied by a schematic and
' merges their net names, flows and port types into those structures by PortApplicationName,
' optionally after a frmMirrorCopy step. InsertSelectedCavity then builds the real or virtual
' features from the same fields at oFaceToInsert and oPointToInsert. The shared myInstance field
' allows one open dialog at a time; FormClosed clears it and closes the library connection, which
' CollectCavDiameterData also closes after each read.
#Region "Imports directives"
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.sldworks
Imports VESTCavityStructure985
Imports IxmeMex
Imports VelviNex
Imports VestLocalization


#End Region

''' <summary>
''' Single-instance dialog: GetInstance creates it, cmdOK_Click hides it while a location is picked,
''' and FormClosed tears it down and clears myInstance.
''' </summary>
Public Class frmInsertCavity
    Inherits System.Windows.Forms.Form

#Region "Member Variables"
    Private unhookRequired As Boolean = True
    ''' <summary>
    ''' Reset to False and True after each insertion when multiple-cavity mode keeps the dialog
    ''' open.
    ''' </summary>
    Private isKeyPressed As Boolean = False
    Private isKeyDown As Boolean = True
    ''' <summary>
    ''' Unit of the part document; it picks the MM or Inch library name and database file, and the
    ''' offsets used in SetBHDepthForDrillFromBothEnds.
    ''' </summary>
    Private lengthUnit As swLengthUnit_e
    Private swApp As SldWorks
    Private partDoc As PartDoc
    ''' <summary>
    ''' Child cavities of the selected cavity, 1-based (Item(1) to Count); rebuilt on every
    ''' CollectCavDiameterData call and replaced by the mirror dialog's result on that path.
    ''' </summary>
    Private cavityStructures As CCavityStructs
    ''' <summary>
    ''' Parent cavity being inserted; rebuilt by each data collection, then edited in place (IDs,
    ''' Free6, net names) before insertion.
    ''' </summary>
    Private cavityStruct As CCavityStructure
    Private utility As VESTReadCavityData985.Extensions.classes.Utility
    Private layoutVariable As VESTReadCavityData985.Extensions.classes.LayoutVariables
    ''' <summary>
    ''' Filled only when frmMirrorCopy returns OK; InsertSelectedCavity reads its flags and
    ''' collections for O-rings, counterbores and drill-from-both-ends depths.
    ''' </summary>
    Private oMirrorFootprintInfo As frmSpecifyLocation.MirrorFootprintInfo
    ''' <summary>
    ''' Shared gate for the single dialog: GetInstance fills it only when it is Nothing, and
    ''' FormClosed sets it back to Nothing.
    ''' </summary>
    Shared myInstance As frmInsertCavity
    ''' <summary>
    ''' Open library connection; CollectCavDiameterData closes it and sets it to Nothing, so later
    ''' readers either reopen it or depend on the Nothing check in cmdOK_Click.
    ''' </summary>
    Dim cavityLibrary As CavityLibrary
    ''' <summary>
    ''' Emboss text passed to InsertCavityforSchmInt and used later by InsertSelectedCavity on the
    ''' schematic paths.
    ''' </summary>
    Dim oEmbossText As VelviNex.EmbossText = Nothing
    ''' <summary>
    ''' Shared across instances; cmdOK_Click creates a fresh one, and InsertCavityforSchmInt hands
    ''' on whichever one is current, which stays Nothing until cmdOK_Click has run at least once.
    ''' </summary>
    Private Shared resManager As ResManager
    ''' <summary>
    ''' Backing field for MirrorFPCallHydrawSchematic; CollectCavDiameterData clears it when the
    ''' footprint has through-bolt holes among its children.
    ''' </summary>
    Private mvarmirrorFPCallHydrawSchematic As Boolean = False
#End Region

#Region "Constructor & Methods to get the instance of frmInsertCavity form"

    ''' <summary>
    ''' Stores the SolidWorks session, document and unit, and creates empty cavity structures; the
    ''' library connection is not opened here but in the Load handler.
    ''' </summary>
    Public Sub New(ByRef value As SldWorks, ByRef oDocument As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e)

        MyBase.New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent call.
        swApp = value
        partDoc = oDocument
        ' LayoutVariables provides the library path, the active library name and the cross-drill
        ' defaults used throughout the form.
        layoutVariable = New VESTReadCavityData985.Extensions.classes.LayoutVariables(swApp, Nothing)
        utility = New VESTReadCavityData985.Extensions.classes.Utility
        cavityStruct = New VESTCavityStructure985.CCavityStructure
        cavityStructures = New VESTCavityStructure985.CCavityStructs()
        lengthUnit = nLengthUnit
    End Sub

    Public Property MirrorFPCallHydrawSchematic() As Boolean
        Get
            MirrorFPCallHydrawSchematic = mvarmirrorFPCallHydrawSchematic
        End Get
        Set(ByVal value As Boolean)
            mvarmirrorFPCallHydrawSchematic = value
        End Set
    End Property

    ''' <summary>
    ''' Returns a new form only when no instance is recorded; otherwise it returns Nothing, which
    ''' callers take to mean a dialog already exists.
    ''' </summary>
    Public Shared Function GetInstance(ByRef value As SldWorks, ByRef oDocument As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e) As frmInsertCavity

        If myInstance Is Nothing Then
            myInstance = New frmInsertCavity(value, oDocument, nLengthUnit)
            GetInstance = myInstance
            Exit Function

        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Public entry that simply defers to DisplayForm.
    ''' </summary>
    Public Sub ShowForm()
        Call DisplayForm()
    End Sub

    ''' <summary>
    ''' Shows Me owned by the SolidWorks main window, but only if GetInstance reports that no
    ''' instance was recorded at the moment of the call; otherwise it returns without showing
    ''' anything.
    ''' </summary>
    Public Sub DisplayForm()

        Dim objHWin As SolidWorksWindow

        Dim frm As frmInsertCavity = frmInsertCavity.GetInstance(swApp, partDoc, lengthUnit)

        If frm Is Nothing Then
            Exit Sub
        End If

        ' Wraps the SolidWorks frame handle so it can serve as the owner window for Show.
        objHWin = New SolidWorksWindow(CInt(swApp.Frame.GetHWnd()))

        Me.Show(objHWin)

    End Sub

#End Region

#Region "Form Load"
    ''' <summary>
    ''' Runs on form Load and again from cmdApply_Click with a Nothing sender. It picks the library
    ''' name from the unit, drops any earlier connection, opens the library at the stored path,
    ''' lists its libraries and selects the active or first one. That selection fires
    ''' lstLibraryName_SelectedIndexChanged, which fills the cavity list.
    ''' </summary>
    Private Sub frmInsertCavity_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Try
            ' A Nothing sender means cmdApply_Click called the handler again, so the dialog keeps
            ' its current position instead of being placed once more.
            If eventSender IsNot Nothing Then
                SetDialogPosition(Me, swApp, True, False)
            End If

        Catch ex As Exception

        End Try

        Dim sLibraryName As String
        Dim strLibPath As String

        Try
            ' Check if the unit of the part document.
            If lengthUnit = swLengthUnit_e.swMM Then
                sLibraryName = "MM"
            Else
                sLibraryName = "Inch"
            End If

            ' On a reload from Apply a connection is already open; it is closed first so the new
            ' path gets a fresh one. A failure here is ignored.
            Try
                ' Close the connection.
                If cavityLibrary IsNot Nothing Then
                    cavityLibrary.CloseConn()

                    cavityLibrary = Nothing
                End If
            Catch ex As Exception

            End Try

            Try
                ' Get the library path.
                strLibPath = mdlInsertCavity.UnqualifyPath(layoutVariable.LibraryPath)

                ' With no stored path the handler stops before opening anything, leaving
                ' cavityLibrary Nothing; cmdOK_Click then just closes the form.
                If strLibPath <> "" Then
                    txtLibraryPath.Text = strLibPath
                Else
                    MsgBox("The Library path could not be found.", MsgBoxStyle.Information, "MDTools")
                    Exit Sub
                End If

                ' The CavityLibrary constructor raising for any reason is reported as an invalid
                ' path, and loading stops with empty lists.
                cavityLibrary = New CavityLibrary(strLibPath, sLibraryName)

            Catch ex As Exception
                MsgBox("Invalid library path." & vbCrLf & "Please specify the correct library path.", MsgBoxStyle.Critical, "MDTools")
                Exit Sub
            End Try

            ' PopulateLibraryName fills the array by reference; if it stays Nothing, LBound raises
            ' and the outer Catch reports Err.Description.
            Dim LibNames() As String
            ' Populates the list box with all the libraries in the database.
            cavityLibrary.PopulateLibraryName(LibNames)

            Dim lIndex As Integer

            For lIndex = LBound(LibNames) To UBound(LibNames)
                lstLibraryName.Items.Add(LibNames(lIndex))
            Next

            Dim sActiveLibName As String
            ' The active library name is stored with the document; when it is empty, the first
            ' list entry is selected instead.
            sActiveLibName = layoutVariable.GetActiveLibraryName(swApp, CType(partDoc, ModelDoc2))

            If sActiveLibName <> "" Then
                SetActiveLibrary(lstLibraryName, sActiveLibName)

            Else
                ' On an empty library list, SetSelected(0) raises and the outer Catch shows the
                ' error.
                lstLibraryName.SetSelected(0, True)
            End If

            ' Setting txtLibraryPath.Text above fired TextChanged, which enabled Apply; it is
            ' disabled again so Apply lights up only after a user edit.
            cmdApply.Enabled = False

        Catch ex As Exception

            MsgBox(Err.Description, MsgBoxStyle.Critical, "MDTools")

        End Try

    End Sub
#End Region

#Region "Functions for Library Path [cmdBrowse_Click(), cmdApply_Click(), isFolderExist(), isDatabaseFileExist(), LibraryExistance(), txtLibraryPath_Change()]"
    ''' <summary>
    ''' Starts the folder dialog at the typed path. The chosen folder is written back only when
    ''' LibraryExistance finds a database there; otherwise that function shows a message and the box
    ''' keeps its old text.
    ''' </summary>
    Private Sub cmdBrowse_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdBrowse.Click

        Dim sTemSelPath As String

        sTemSelPath = Trim(txtLibraryPath.Text)

        FolderDialog1.SelectedPath = sTemSelPath

        If FolderDialog1.ShowDialog() = DialogResult.OK Then

            sTemSelPath = FolderDialog1.SelectedPath

            If LibraryExistance(sTemSelPath) = True Then
                txtLibraryPath.Text = sTemSelPath
            End If

        End If

    End Sub

    ''' <summary>
    ''' Saves a verified path into layoutVariable, clears the library list so the reload does not
    ''' append duplicates, and reruns the Load handler against the new path. An empty box only
    ''' prompts and moves focus.
    ''' </summary>
    Private Sub cmdApply_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdApply.Click


        Dim lMsgBoxRes As MsgBoxResult

        If Trim(txtLibraryPath.Text) <> "" Then

            If LibraryExistance(Trim(txtLibraryPath.Text)) = True Then
                layoutVariable.LibraryPath = Trim(txtLibraryPath.Text)
                lstLibraryName.Items.Clear()
                frmInsertCavity_Load(Nothing, Nothing)
            End If

        Else
            lMsgBoxRes = MsgBox("Select the Library Path.", MsgBoxStyle.OkOnly, "MDTools")
            txtLibraryPath.Focus()
        End If

    End Sub

    ''' <summary>
    ''' Uses the COM Scripting FileSystemObject to test whether a file exists at the full path
    ''' given.
    ''' </summary>
    Public Function isDatabaseFileExist(ByVal libraryPath As String) As Boolean

        Dim FSO As Scripting.FileSystemObject

        FSO = New Scripting.FileSystemObject

        isDatabaseFileExist = FSO.FileExists(libraryPath)

        FSO = Nothing

    End Function

    ''' <summary>
    ''' Same pattern as isDatabaseFileExist, but tests for a folder.
    ''' </summary>
    Public Function isFolderExist(ByVal folderPath As String) As Boolean

        Dim FSO As Scripting.FileSystemObject

        FSO = New Scripting.FileSystemObject

        isFolderExist = FSO.FolderExists(folderPath)

        FSO = Nothing

    End Function

    ''' <summary>
    ''' Builds the database file name from the unit and looks for it first with the .mdb extension,
    ''' then with .accdb. For example, with swMM and a folder F it tries F\MMVESTMDToolsLibrary.mdb
    ''' and then F\MMVESTMDToolsLibrary.accdb, returning True on the first hit. If neither exists it
    ''' shows a message and returns False.
    ''' </summary>
    Private Function LibraryExistance(ByVal strLibPath As String) As Boolean

        Dim sLibPath As String
        Dim sLibName As String
        Dim sLibFileName As String = ""

        ' The path is trimmed and passed through mdlInsertCavity.UnqualifyPath, the same form the
        ' Load handler uses for the library path.
        sLibPath = mdlInsertCavity.UnqualifyPath(Trim(strLibPath))

        ' check whether database file exists or not
        If lengthUnit = swLengthUnit_e.swMM Then
            sLibFileName = "MMVESTMDToolsLibrary.mdb"
        Else
            sLibFileName = "InchVESTMDToolsLibrary.mdb"

        End If

        sLibName = sLibPath & "\" & sLibFileName

        If isDatabaseFileExist(sLibName) = False Then

            If lengthUnit = swLengthUnit_e.swMM Then
                sLibFileName = "MMVESTMDToolsLibrary.accdb"
            Else
                sLibFileName = "InchVESTMDToolsLibrary.accdb"

            End If

            sLibName = sLibPath & "\" & sLibFileName
            ' The message is shown only after both the .mdb and .accdb names have been tried.
            If isDatabaseFileExist(sLibName) = False Then
                MsgBox("Library database does not exist.", MsgBoxStyle.OkOnly, "MDTools")
                LibraryExistance = False
                Exit Function
            Else
                LibraryExistance = True
                Exit Function
            End If


        Else
            LibraryExistance = True
            Exit Function
        End If


    End Function

    ''' <summary>
    ''' Any edit to the path enables Apply; the Load handler turns it off again after it writes the
    ''' path itself.
    ''' </summary>
    Private Sub txtLibraryPath_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtLibraryPath.TextChanged

        cmdApply.Enabled = True

    End Sub
#End Region

#Region "Functions for Cavity Name [lstCavityName_SelectedIndexChanged]"

    ''' <summary>
    ''' Refreshes the port fields for the new selection, then reads the cavity again to set the
    ''' construction checkbox. IsConstructionPort therefore overrides the PlugPort value that
    ''' UpdateNetNameFeilds has just applied. Changing the checkbox fires
    ''' chkISConstruction_CheckStateChanged, which fills or clears the component ID.
    ''' </summary>
    Private Sub lstCavityName_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstCavityName.SelectedIndexChanged

        Call UpdateNetNameFeilds()

        Try
            Dim LoadCavity As VelviNex.Cavity
            Dim listEdge() As VelviNex.Cavity

            ' Errors here, such as no selection or a closed library, are swallowed, and the
            ' checkbox keeps the value UpdateNetNameFeilds gave it.
            LoadCavity = cavityLibrary.GetSelectedCavity(lstLibraryName.SelectedItem.ToString, lstCavityName.SelectedItem.ToString, listEdge)
            chkISConstruction.Checked = LoadCavity.IsConstructionPort

        Catch ex As Exception

        End Try

    End Sub
#End Region

#Region "Functions for Library Name [lstLibraryName_SelectedIndexChanged()]"

    ''' <summary>
    ''' Replaces the cavity list with the cavities of the newly selected library, then refreshes the
    ''' port fields.
    ''' </summary>
    Private Sub lstLibraryName_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstLibraryName.SelectedIndexChanged

        ' To populate the cavity list.
        lstCavityName.Items.Clear()


        Dim sListArr() As String

        ' Load cavity name based on the library name.
        cavityLibrary.PopulateCavityList(lstLibraryName.SelectedItem.ToString, sListArr)

        Try
            ' PopulateCavityList fills the array by reference; a Nothing array makes LBound raise,
            ' which is cleared, and the cavity list stays empty.
            For lIndex As Integer = LBound(sListArr) To UBound(sListArr)
                lstCavityName.Items.Add(sListArr(lIndex))
            Next

        Catch ex As Exception
            Err.Clear()
        End Try

        ' No cavity is selected right after the refill, so UpdateNetNameFeilds hides every port
        ' field and then stops when it reads the empty selection.
        Call UpdateNetNameFeilds()

    End Sub
#End Region

#Region "Options for Inches/ MM [optInches_Changed(), optMM_Changed()]"
    ''' <summary>
    ''' The unit options only enable Apply; they do not change lengthUnit, which comes from the
    ''' constructor.
    ''' </summary>
    Private Sub optInches_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optInches.CheckedChanged

        If eventSender.Checked Then
            cmdApply.Enabled = True
        End If

    End Sub

    Private Sub optMM_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optMM.CheckedChanged

        If eventSender.Checked Then
            cmdApply.Enabled = True
        End If

    End Sub
#End Region

#Region "Functions to validate text box text [txtComponentID_KeyPress()]"

    ''' <summary>
    ''' A True result from IntFeild_onkeyPress sets Handled, so the typed character never reaches
    ''' the component ID box.
    ''' </summary>
    Private Sub txtComponentID_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtComponentID.KeyPress

        Dim keyChar As Char = eventArgs.KeyChar
        If IntFeild_onkeyPress(keyChar, txtComponentID) Then eventArgs.Handled = True

    End Sub

#End Region

#Region "Function to Hide the form [CancelInsertCavity()]"
    ''' <summary>
    ''' Public close for callers outside the form; the FormClosed handler does the cleanup.
    ''' </summary>
    Public Sub CancelInsertCavity()

        Me.Close()

    End Sub

#End Region

#Region "- Function to Collect Cavity Struct Data from VESTCavity Class [CollectCavDiameterData(), CopyDataFromVESTCavity()] "
    ''' <summary>
    ''' Builds cavityStruct and cavityStructures for one library cavity. It reopens the library if
    ''' needed (unit name "MM" or "INCH"), fetches the cavity and its children through listEdge, and
    ''' copies each into a new CCavityStructure tagged with LibName. It then closes the connection,
    ''' so afterwards cavityLibrary is always Nothing unless opening failed earlier. If
    ''' GetSelectedCavity returns Nothing, the copy step raises to the caller.
    ''' </summary>
    Public Sub CollectCavDiameterData(ByVal cavName As String, ByVal LibName As String)

        Dim strLibPath As String

        If cavityStruct IsNot Nothing Then
            cavityStruct = Nothing
        End If

        If cavityStructures IsNot Nothing Then
            cavityStructures = Nothing
        End If

        If cavityLibrary Is Nothing Then

            Try
                strLibPath = mdlInsertCavity.UnqualifyPath(layoutVariable.LibraryPath)

                If strLibPath <> "" Then
                    txtLibraryPath.Text = strLibPath
                Else
                    MsgBox("The Library path could not be found.", MsgBoxStyle.Information, "MDTools")
                    Exit Sub
                End If

                ' IIf returns Object, so ToString turns the chosen unit name back into a String.
                cavityLibrary = New CavityLibrary(strLibPath, IIf(lengthUnit = swLengthUnit_e.swMM, "MM", "INCH").ToString)

            Catch ex As Exception
                MsgBox("Invalid library path." & vbCrLf & "Please specify the correct library path.", MsgBoxStyle.Critical, "MDTools")
                Exit Sub
            End Try

        End If

        Dim VESTCavityObj As VelviNex.Cavity
        Dim listEdge() As VelviNex.Cavity

        ' listEdge receives the child cavities by reference and stays Nothing when the cavity has
        ' none.
        VESTCavityObj = cavityLibrary.GetSelectedCavity(LibName, cavName, listEdge)

        ' A mirrored footprint whose children include through-bolt holes turns the mirror flag
        ' off, so InsertCavityforSchmInt later takes the normal location path instead of
        ' frmMirrorCopy.
        If MirrorFPCallHydrawSchematic Then
            If VESTCavityObj IsNot Nothing Then
                If VESTCavityObj.IsFootPrint Then
                    If isThroughBoltHolesPresent(listEdge) Then
                        MirrorFPCallHydrawSchematic = False
                    End If
                End If
            End If
        End If

        ' Collect each property from VESTCavity Class object to CCavityStructure Class.
        cavityStruct = New CCavityStructure()

        CopyDataFromVESTCavity((VESTCavityObj), CavityStruct:=cavityStruct)

        cavityStruct.LibraryName = LibName

        ' Collect all the cavity properties for each cavities to CCavityStructs Class.
        cavityStructures = New CCavityStructs

        ' With no children, cavityStructures is left as an empty collection, not Nothing, and the
        ' connection is closed before returning.
        If listEdge Is Nothing Then

            ' Close the connection of library.
            If cavityLibrary IsNot Nothing Then
                cavityLibrary.CloseConn()
                cavityLibrary = Nothing
            End If
            Exit Sub

        End If

        Dim lIndex As Integer
        Dim currentStruct As CCavityStructure

        ' Each child gets its own new structure, and with it a new CavityID generated by
        ' CopyDataFromVESTCavity.
        For lIndex = LBound(listEdge) To UBound(listEdge)

            currentStruct = New CCavityStructure()

            ' Collect each property from VESTCavity Class object to CCavityStructure Class.
            CopyDataFromVESTCavity((listEdge(lIndex)), CavityStruct:=currentStruct)

            currentStruct.LibraryName = LibName


            cavityStructures.Add(CavityStruct:=currentStruct)
            currentStruct = Nothing

        Next

        ' Close the connection of library.
        If cavityLibrary IsNot Nothing Then
            cavityLibrary.CloseConn()
            cavityLibrary = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Copies a library cavity into a CCavityStructure field by field. Every call assigns a fresh
    ''' GUID as CavityID, so copying the same cavity twice gives two IDs. Getters that return
    ''' Nothing leave the target's default in place. Circles use slots 0 to 12, ports 1 to 6 and
    ''' machine steps 1 to 7.
    ''' </summary>
    Public Shared Sub CopyDataFromVESTCavity(ByVal vestCavity As VelviNex.Cavity, ByRef CavityStruct As CCavityStructure)

        CavityStruct.CavityID = EnumAndConst.GetGUID
        CavityStruct.CavityName = vestCavity.CavityName
        CavityStruct.CavityType = vestCavity.CavityType
        ' CavityIDMachining is always reset to the literal "?" here, whatever the source holds.
        CavityStruct.CavityIDMachining = "?"

        ' The range 0 To 12 is inclusive, so thirteen circle slots are read for angle, diameter
        ' and depth.
        For lIndex As Int16 = 0 To 12
            'Circle angle
            If vestCavity.GetCircleAngle(lIndex) IsNot Nothing Then
                CavityStruct.SetCircleAngle(lIndex, CType(vestCavity.GetCircleAngle(lIndex), System.String))
            End If

            'Circle diameter
            If vestCavity.GetCircleDia(lIndex) IsNot Nothing Then
                CavityStruct.SetCircleDia(lIndex, CType(vestCavity.GetCircleDia(lIndex), System.String))
            End If

            'Circle depth
            If vestCavity.GetCircleDepth(lIndex) IsNot Nothing Then
                CavityStruct.SetCircleDepth(lIndex, CType(vestCavity.GetCircleDepth(lIndex), System.String))
            End If
        Next

        CavityStruct.NumberOfSteps = vestCavity.NumberOfSteps

        ' One Try covers all ten O-ring sets; if any getter raises, the remaining ring fields keep
        ' their defaults and copying continues after the block.
        Try
            CavityStruct.ORing1CavityDia = vestCavity.ORing1CavityDia
            CavityStruct.ORing1Depth = vestCavity.ORing1Depth
            CavityStruct.ORing1Width = vestCavity.ORing1Width
            CavityStruct.ORing2CavityDia = vestCavity.ORing2CavityDia
            CavityStruct.ORing2Depth = vestCavity.ORing2Depth
            CavityStruct.ORing2Width = vestCavity.ORing2Width
            CavityStruct.ORing3CavityDia = vestCavity.ORing3CavityDia
            CavityStruct.ORing3Depth = vestCavity.ORing3Depth
            CavityStruct.ORing3Width = vestCavity.ORing3Width
            CavityStruct.ORing4CavityDia = vestCavity.ORing4CavityDia
            CavityStruct.ORing4Depth = vestCavity.ORing4Depth
            CavityStruct.ORing4Width = vestCavity.ORing4Width
            CavityStruct.ORing5CavityDia = vestCavity.ORing5CavityDia
            CavityStruct.ORing5Depth = vestCavity.ORing5Depth
            CavityStruct.ORing5Width = vestCavity.ORing5Width
            CavityStruct.ORing6CavityDia = vestCavity.ORing6CavityDia
            CavityStruct.ORing6Depth = vestCavity.ORing6Depth
            CavityStruct.ORing6Width = vestCavity.ORing6Width
            CavityStruct.ORing7CavityDia = vestCavity.ORing7CavityDia
            CavityStruct.ORing7Depth = vestCavity.ORing7Depth
            CavityStruct.ORing7Width = vestCavity.ORing7Width
            CavityStruct.ORing8CavityDia = vestCavity.ORing8CavityDia
            CavityStruct.ORing8Depth = vestCavity.ORing8Depth
            CavityStruct.ORing8Width = vestCavity.ORing8Width
            CavityStruct.ORing9CavityDia = vestCavity.ORing9CavityDia
            CavityStruct.ORing9Depth = vestCavity.ORing9Depth
            CavityStruct.ORing9Width = vestCavity.ORing9Width
            CavityStruct.ORing10CavityDia = vestCavity.ORing10CavityDia
            CavityStruct.ORing10Depth = vestCavity.ORing10Depth
            CavityStruct.ORing10Width = vestCavity.ORing10Width
        Catch ex As Exception
        End Try

        CavityStruct.IsSunCavity = vestCavity.IsSunCavity

        ' Load Step0 Angle, Depth and Diameter.
        If vestCavity.Step0Angle IsNot Nothing Then
            CavityStruct.Step0Angle = CType(vestCavity.Step0Angle, System.String)
        End If

        If vestCavity.Step0Depth IsNot Nothing Then
            CavityStruct.Step0Depth = CType(vestCavity.Step0Depth, System.String)
        End If

        If vestCavity.Step0Dia IsNot Nothing Then
            CavityStruct.Step0Dia = CType(vestCavity.Step0Dia, System.String)
        End If

        ' Load LSDepth.
        If vestCavity.LSDepth IsNot Nothing Then
            CavityStruct.LSDepth = CType(vestCavity.LSDepth, System.String)
        End If

        'Load LSCircleNumber
        If vestCavity.LSCircleNumber IsNot Nothing Then
            ' Val reads the leading numeric part of the text and yields 0 when there is none.
            CavityStruct.LSCircleNumber = Val(vestCavity.LSCircleNumber)
        End If

        'Load Max LSDepth
        CavityStruct.MaxLSDepth = CType(vestCavity.MaxLSDepth, String)

        ' Load Thread Circle Data.
        If vestCavity.ThreadCircle1 IsNot Nothing Then
            CavityStruct.ThreadCircle = CType(vestCavity.ThreadCircle1, System.String)
        End If

        If vestCavity.ThreadSize1 IsNot Nothing Then
            CavityStruct.ThreadSize = CType(vestCavity.ThreadSize1, System.String)
        End If

        If vestCavity.ThreadPitch1 IsNot Nothing Then
            CavityStruct.ThreadPitch = CType(vestCavity.ThreadPitch1, System.String)
        End If

        If vestCavity.ThreadClass1 IsNot Nothing Then
            CavityStruct.ThreadClass = CType(vestCavity.ThreadClass1, System.String)
        End If

        If vestCavity.ThreadCircle2 IsNot Nothing Then
            CavityStruct.ThreadCircle1 = CType(vestCavity.ThreadCircle2, System.String)
        End If

        If vestCavity.ThreadSize2 IsNot Nothing Then
            CavityStruct.ThreadSize1 = CType(vestCavity.ThreadSize2, System.String)
        End If

        If vestCavity.ThreadPitch2 IsNot Nothing Then
            CavityStruct.ThreadPitch1 = CType(vestCavity.ThreadPitch2, System.String)
        End If

        If vestCavity.ThreadClass2 IsNot Nothing Then
            CavityStruct.ThreadClass1 = CType(vestCavity.ThreadClass2, System.String)
        End If

        CavityStruct.NumberofPorts = vestCavity.NumberOfPorts

        Dim lPortIndex As Int16

        ' Ports are 1-based, and each of the six slots is copied independently.
        For lPortIndex = 1 To 6

            'Connecting cavity info:
            If vestCavity.GetPortConnectingCavity(lPortIndex) IsNot Nothing Then
                CavityStruct.SetPortConnectingCavity(lPortIndex, CStr(vestCavity.GetPortConnectingCavity(lPortIndex)))
            End If

            'Depth info:
            If vestCavity.GetPortDepth(lPortIndex) IsNot Nothing Then
                CavityStruct.SetPortDepth(lPortIndex, CStr(vestCavity.GetPortDepth(lPortIndex)))
            End If

            'Dia info
            If vestCavity.GetPortDia(lPortIndex) IsNot Nothing Then
                CavityStruct.SetPortDiameter(lPortIndex, CStr(vestCavity.GetPortDia(lPortIndex)))
            End If

            'NetName info
            If vestCavity.GetPortNetName(lPortIndex) IsNot Nothing Then
                CavityStruct.SetPortNetName(lPortIndex, CStr(vestCavity.GetPortNetName(lPortIndex)))
            End If

            'NetFlow Info
            If vestCavity.GetPortFlow(lPortIndex) > 0 Then
                CavityStruct.SetPortFlow(lPortIndex, vestCavity.GetPortFlow(lPortIndex))
            End If

            If vestCavity.GetPortConnectionType(lPortIndex) IsNot Nothing Then
                CavityStruct.SetPortType(lPortIndex, vestCavity.GetPortConnectionType(lPortIndex))
            End If

        Next

        ' Load Plug Head Height.
        If vestCavity.PlugHeadHeight IsNot Nothing Then
            CavityStruct.PlugHeadHeight = CType(vestCavity.PlugHeadHeight, System.String)
        End If

        ' Load Insertion Depth.
        If vestCavity.InsertionDepth IsNot Nothing Then
            CavityStruct.InsertionDepth = CType(vestCavity.InsertionDepth, System.String)
        End If

        ' Load Max Pressure.
        If vestCavity.MaxPressure IsNot Nothing Then
            CavityStruct.MaxPressure = CType(vestCavity.MaxPressure, System.String)
        End If

        ' Load Machine Data.
        For lIndex As Int16 = 1 To 7

            'Depth info:
            If vestCavity.GetMachineDepth(lIndex) IsNot Nothing Then
                CavityStruct.SetMachineDepth(lIndex, CType(vestCavity.GetMachineDepth(lIndex), System.String))
            End If

            'Dia info
            If vestCavity.GetMachineDia(lIndex) IsNot Nothing Then
                CavityStruct.SetMachineDia(lIndex, CType(vestCavity.GetMachineDia(lIndex), System.String))
            End If

            'Machine Operation info:
            If vestCavity.GetMachineOperation(lIndex) IsNot Nothing Then
                CavityStruct.SetMachineOperation(lIndex, CType(vestCavity.GetMachineOperation(lIndex), System.String))
            End If

            'Machine Tool info:
            If vestCavity.GetMachineTool(lIndex) IsNot Nothing Then
                CavityStruct.SetMachineTool(lIndex, CType(vestCavity.GetMachineTool(lIndex), System.String))
            End If

        Next

        If vestCavity.FootPrintOEMName IsNot Nothing Then
            CavityStruct.FootPrintOEMName = vestCavity.FootPrintOEMName
        End If

        CavityStruct.IsFootPrint = vestCavity.IsFootPrint

        If vestCavity.PlugPort IsNot Nothing Then
            CavityStruct.PlugPort = vestCavity.PlugPort
        End If

        If vestCavity.CavityXDim IsNot Nothing Then
            CavityStruct.CavityXDim = vestCavity.CavityXDim
        End If

        If vestCavity.CavityYDim IsNot Nothing Then
            CavityStruct.CavityYDim = vestCavity.CavityYDim
        End If

        If vestCavity.EnvelopDimensions IsNot Nothing Then
            CavityStruct.EnvelopDimensions = vestCavity.EnvelopDimensions
        End If

        If vestCavity.PortApplicationName IsNot Nothing Then
            CavityStruct.PortApplicationName = vestCavity.PortApplicationName
        End If

        If vestCavity.MaxCircle12Dia IsNot Nothing Then
            CavityStruct.MaxCircle12Dia = vestCavity.MaxCircle12Dia
        End If

        CavityStruct.IsDimensionedFromThisCav = vestCavity.IsDimensionedFromThisCav

        ' Free7 carries the library comments, and Free9 below carries the assembly envelope
        ' dimensions.
        CavityStruct.Free7 = vestCavity.Comments

        CavityStruct.PreferredFaces = CType(vestCavity.FacePreference, Integer)

        ' In Visual Basic string comparison Nothing equals "", so both an empty and a missing
        ' envelope leave Free9 unchanged.
        If vestCavity.AssemblyEnvelopDimensions <> "" Then

            CavityStruct.Free9 = vestCavity.AssemblyEnvelopDimensions
        End If

    End Sub

#End Region

#Region "Functions returning port, textbox and label of netname on cavity selection"
    ''' <summary>
    ''' Maps a port index from 0 to 7 to its label control; any other index returns Nothing, the
    ''' function's default.
    ''' </summary>
    Public Function lblPort(ByVal index As Short) As System.Windows.Forms.Label

        Select Case index
            Case 0
                lblPort = _lblPort_0
            Case 1
                lblPort = _lblPort_1
            Case 2
                lblPort = _lblPort_2
            Case 3
                lblPort = _lblPort_3
            Case 4
                lblPort = _lblPort_4
            Case 5
                lblPort = _lblPort_5
            Case 6
                lblPort = _lblPort_6
            Case 7
                lblPort = _lblPort_7

        End Select
    End Function

    ''' <summary>
    ''' Maps a port index from 0 to 7 to its net-name box; other indexes return Nothing.
    ''' </summary>
    Public Function txtNetName(ByVal index As Short) As System.Windows.Forms.TextBox

        Select Case index
            Case 0
                txtNetName = _txtNetName_0
            Case 1
                txtNetName = _txtNetName_1
            Case 2
                txtNetName = _txtNetName_2
            Case 3
                txtNetName = _txtNetName_3
            Case 4
                txtNetName = _txtNetName_4
            Case 5
                txtNetName = _txtNetName_5
            Case 6
                txtNetName = _txtNetName_6
            Case 7
                txtNetName = _txtNetName_7

        End Select
    End Function
#End Region

#Region "- Function to Update Net Name Fields [UpdateNetNameFeilds()]"
    ''' <summary>
    ''' Rebuilds the eight port label and net-name pairs for the selected cavity. It first resets
    ''' all pairs to hidden, then shows fields according to the cavity type: none for BH or LP, one
    ''' per port for CV, and one for any other type. Each CV, PORT or DH child then adds one more
    ''' field, up to eight in total. For example, a CV footprint with three ports and application
    ''' name "A" plus two DH children named "X" and "Y" shows A-1, A-2, A-3, X and Y. Any failure
    ''' stops the update with the fields as far as they got.
    ''' </summary>
    Public Sub UpdateNetNameFeilds()

        Dim indexPorts, lPtIndex As Int16
        Dim libPortApplicationName As String
        Dim iPortsCount As Int16
        Dim cavitytype As String
        Dim bIsFootPrint As Boolean

        Dim LoadCavity As VelviNex.Cavity
        Dim listEdge() As VelviNex.Cavity

        Try

            LabelNet.Visible = False

            ' Set the properties.
            For lPtIndex = 0 To 7

                lblPort(lPtIndex).Enabled = True
                lblPort(lPtIndex).Visible = False
                lblPort(lPtIndex).Text = "Port " & CStr(lPtIndex + 1)

                txtNetName(lPtIndex).Enabled = True
                txtNetName(lPtIndex).Visible = False
                txtNetName(lPtIndex).BackColor = System.Drawing.SystemColors.Control
                txtNetName(lPtIndex).Text = ""

            Next

            ' lPtIndex becomes the running count of fields shown, shared by the parent and child
            ' stages below.
            lPtIndex = 0

            ' The cavity is reread from the library on each call, so the library must still be
            ' open; a closed one raises into the Catch.
            LoadCavity = cavityLibrary.GetSelectedCavity(lstLibraryName.SelectedItem.ToString, lstCavityName.SelectedItem.ToString, listEdge)

            'Get the data from VESTCavity class object.
            cavitytype = LoadCavity.CavityType

            ' Get the plug port boolean value.
            If LoadCavity.PlugPort Is Nothing Then
                chkISConstruction.Checked = False
            Else
                chkISConstruction.Checked = CType(LoadCavity.PlugPort, System.Boolean)
            End If

            bIsFootPrint = LoadCavity.IsFootPrint

            ' BH and LP cavities take no net names, so every field is disabled and hidden and the
            ' update ends.
            If UCaseN(cavitytype) = "BH" Or UCaseN(cavitytype) = "LP" Then

                LabelNet.Visible = False

                ' Set the properties.
                For lPtIndex = 0 To 7

                    lblPort(lPtIndex).Enabled = False
                    lblPort(lPtIndex).Visible = False
                    lblPort(lPtIndex).Text = "Port " & CStr(lPtIndex + 1)

                    txtNetName(lPtIndex).Enabled = False
                    txtNetName(lPtIndex).Visible = False
                    txtNetName(lPtIndex).BackColor = System.Drawing.SystemColors.Control
                    txtNetName(lPtIndex).Text = ""

                Next

                Exit Sub

            Else
                ' Specifies the particular cavity is other than the BH or LP.

                LabelNet.Visible = True

                iPortsCount = LoadCavity.NumberOfPorts

                ' A cavity without an application name is labelled "DH".
                If LoadCavity.PortApplicationName Is Nothing Then
                    libPortApplicationName = "DH"
                Else
                    libPortApplicationName = LoadCavity.PortApplicationName
                End If

                ' CV cavities get one visible field per port; only footprints relabel them as the
                ' application name, a dash and the 1-based number.
                If UCaseN(cavitytype) = "CV" Then
                    For indexPorts = 0 To iPortsCount - 1
                        lblPort(lPtIndex).Visible = True
                        txtNetName(lPtIndex).Visible = True
                        txtNetName(lPtIndex).BackColor = System.Drawing.SystemColors.Window

                        If bIsFootPrint Then

                            lblPort(lPtIndex).Text = libPortApplicationName & "-" & CStr((lPtIndex + 1))
                            lblPort(lPtIndex).Tag = libPortApplicationName

                        End If

                        lPtIndex = lPtIndex + 1
                    Next
                Else
                    '-----------------------------
                    ' Other than CV as cavitytype.
                    '-----------------------------

                    ' for other than cavity of ports, the port index will be same.
                    lblPort(0).Visible = True
                    txtNetName(0).Visible = True
                    txtNetName(0).BackColor = System.Drawing.SystemColors.Window

                    indexPorts = 0

                    If bIsFootPrint Then

                        lblPort(0).Text = libPortApplicationName

                        ' lPtIndex is still 0 here, so the Tag goes on the first label: the
                        ' application name for footprints, 1 otherwise.
                        lblPort(lPtIndex).Tag = libPortApplicationName

                    Else

                        lblPort(lPtIndex).Tag = 1

                    End If

                    ' increment lPtindex by 1.
                    lPtIndex = lPtIndex + 1


                End If

                If Not listEdge Is Nothing Then

                    For lIndex As Integer = LBound(listEdge) To UBound(listEdge)

                        cavitytype = listEdge(lIndex).CavityType

                        ' Only CV, PORT or DH children take a field, and each adds exactly one
                        ' whatever its own port count.
                        If UCaseN(cavitytype) = "CV" Or UCaseN(cavitytype) = "PORT" Or UCaseN(cavitytype) = "DH" Then

                            iPortsCount = 1

                            If listEdge(lIndex).PortApplicationName Is Nothing Then
                                libPortApplicationName = "DH"
                            Else
                                libPortApplicationName = listEdge(lIndex).PortApplicationName
                            End If

                            indexPorts = 0

                            ' Sets the lblPort and txtNetname properties.
                            If lPtIndex < 8 Then
                                lblPort(lPtIndex).Visible = True
                                txtNetName(lPtIndex).Visible = True
                                txtNetName(lPtIndex).BackColor = System.Drawing.SystemColors.Window

                                If bIsFootPrint Then
                                    lblPort(lPtIndex).Text = libPortApplicationName
                                    lblPort(lPtIndex).Tag = libPortApplicationName
                                End If

                                ' increment lPtindex by 1.
                                lPtIndex = lPtIndex + 1
                            End If
                        End If

                    Next

                End If

            End If

        Catch ex As Exception

        End Try

    End Sub

    ' Select all the text of the textbox when the focus enters.
    Private Sub _txtNetName_0_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles _txtNetName_0.Enter

        SelectText(_txtNetName_0)

    End Sub

    ' Select all the text of the textbox when the focus enters.
    Private Sub _txtNetName_1_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles _txtNetName_1.Enter

        SelectText(_txtNetName_1)


    End Sub
    ' Select all the text of the textbox when the focus enters.
    Private Sub _txtNetName_2_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles _txtNetName_2.Enter

        SelectText(_txtNetName_2)

    End Sub
    ' Select all the text of the textbox when the focus enters.
    Private Sub _txtNetName_3_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles _txtNetName_3.Enter

        SelectText(_txtNetName_3)

    End Sub
    ' Select all the text of the textbox when the focus enters.
    Private Sub _txtNetName_4_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles _txtNetName_4.Enter

        SelectText(_txtNetName_4)

    End Sub
    ' Select all the text of the textbox when the focus enters.
    Private Sub _txtNetName_5_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles _txtNetName_5.Enter
        SelectText(_txtNetName_5)

    End Sub
    ' Select all the text of the textbox when the focus enters.
    Private Sub _txtNetName_6_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles _txtNetName_6.Enter
        SelectText(_txtNetName_6)

    End Sub
    ' Select all the text of the textbox when the focus enters.
    Private Sub _txtNetName_7_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles _txtNetName_7.Enter

        SelectText(_txtNetName_7)

    End Sub
#End Region

#Region "- Function to the cancel the form [cmdCancel_Click()]"
    ''' <summary>
    ''' Closing runs the FormClosed handler, which releases the library and the instance.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Me.Close()

    End Sub

#End Region

#Region "- Function to insert cavity from Schematic Integration [InsertCavityforSchmInt()]"
    ''' <summary>
    ''' Insert Cavity from Schmatic Integration
    ''' </summary>
    ''' 
    Public Sub InsertCavityforSchmInt(ByVal CavityName As String, ByVal LibraryName As String, _
                                      ByVal objCavity As VelviNex.Cavity(), ByRef success As Boolean, _
                                      ByVal UseLibraryData As Boolean, _
                                      Optional ByVal EmbossText As VelviNex.EmbossText = Nothing, _
                                      Optional ByVal FlushXDrill As Boolean = False)
        ' UseLibraryData rereads the cavity from the library by name and keeps the schematic's
        ' CavityID as both the parent ID and the FootPrintID of every child. Otherwise
        ' objCavity(0) becomes the parent and the remaining elements become its children, all
        ' sharing the parent's freshly generated CavityID as FootPrintID.
        If UseLibraryData Then
            'If Inserting Cavity from Library Data

            Call CollectCavDiameterData(CavityName, LibraryName)

            ' This replaces the GUID that CopyDataFromVESTCavity generated, so the parent carries
            ' the ID from objCavity(0).
            cavityStruct.CavityID = objCavity(0).CavityID
            cavityStruct.FootPrintID = objCavity(0).CavityID
            ' cavityStructures is 1-based, so the loop runs from 1 through Count.
            For Index As Integer = 1 To cavityStructures.Count
                cavityStructures.Item(Index).FootPrintID = cavityStruct.FootPrintID
            Next

        Else

            'If Inserting Cavity from Given Structure

            ' Collect each property from VESTCavity Class object to CCavityStructure Class.
            cavityStruct = New CCavityStructure()
            CopyDataFromVESTCavity(objCavity(0), cavityStruct)
            cavityStruct.LibraryName = objCavity(0).LibraryName
            cavityStruct.FootPrintID = cavityStruct.CavityID

            ' Collect all the cavity properties for each cavities to CCavityStructs Class.
            cavityStructures = New CCavityStructs

            Dim currentStruct As CCavityStructure

            ' A single-element array has UBound 0 and produces no children.
            If UBound(objCavity) > 0 Then
                For lIndex As Integer = 1 To UBound(objCavity)

                    currentStruct = New CCavityStructure()

                    ' Collect each property from VESTCavity Class object to CCavityStructure Class.
                    CopyDataFromVESTCavity(objCavity(lIndex), currentStruct)
                    currentStruct.LibraryName = objCavity(lIndex).LibraryName
                    currentStruct.FootPrintID = cavityStruct.FootPrintID

                    cavityStructures.Add(CavityStruct:=currentStruct)
                    currentStruct = Nothing

                Next
            End If

        End If

        'check whether footprint is a constructionport 
        'and assign footprintId to all child cavities
        If objCavity(0).IsConstructionPort = True Then
            ' Free6 holds the construction flag as "1" or "0", the same encoding cmdOK_Click uses.
            cavityStruct.Free6 = "1"

            If FlushXDrill = True Then
                If cavityStruct.CavityType.ToLowerInvariant = "Port".ToLowerInvariant Then
                    ' With flush cross-drilling on a Port, the first circle is deepened to the
                    ' plug head height when that is larger. For example, a PlugHeadHeight of 12
                    ' against a Circle0Depth of 10 sets the depth to 12.
                    If evaluateCircleDia(cavityStruct.PlugHeadHeight) > evaluateCircleDia(cavityStruct.Circle0Depth) Then
                        cavityStruct.Circle0Depth = evaluateCircleDia(cavityStruct.PlugHeadHeight)
                    End If
                End If

            End If

        Else
            cavityStruct.Free6 = "0"
        End If

        ' Unlike CopyDataFromVESTCavity, this assigns Free9 even when the schematic value is
        ' empty.
        cavityStruct.Free9 = objCavity(0).AssemblyEnvelopDimensions
        cavityStruct.PreferredFaces = objCavity(0).FacePreference

        Try
            cavityStruct.ComponentID = objCavity(0).ComponentID
        Catch ex As Exception

        End Try

        Dim isFromSchematic As Boolean = False
        Dim isBHNeeded As Boolean = False
        Dim isTA_TBNeeded As Boolean = False

        ' Any "TA" or "TB" application name among the elements turns off the substring matching of
        ' children further down.
        For index As Integer = 0 To UBound(objCavity)

            If objCavity(index).PortApplicationName.ToUpperInvariant = "TA".ToUpperInvariant Or _
                objCavity(index).PortApplicationName.ToUpperInvariant = "TB".ToUpperInvariant Then

                isTA_TBNeeded = True
                Exit For

            End If

        Next

        ' Any "A", "B" or "C" element makes unmatched elements collect into footprintList for the
        ' port-letter mapping further down.
        For index As Integer = 0 To UBound(objCavity)

            If objCavity(index).PortApplicationName.ToUpperInvariant = "A".ToUpperInvariant Or _
                objCavity(index).PortApplicationName.ToUpperInvariant = "B".ToUpperInvariant Or _
                objCavity(index).PortApplicationName.ToUpperInvariant = "C".ToUpperInvariant Then
                isBHNeeded = True
                Exit For
            End If
        Next

        ' The parent takes its six net names, positive flows, port types and ComponentID from the
        ' first element whose application name equals its own, compared through UCaseN.
        For index As Integer = 0 To UBound(objCavity)

            If UCaseN(cavityStruct.PortApplicationName) = UCaseN(objCavity(index).PortApplicationName) Then

                Dim PortIndex As Int32
                isFromSchematic = True

                cavityStruct.Port1NetName = objCavity(index).Port1NetName
                cavityStruct.Port2NetName = objCavity(index).Port2NetName
                cavityStruct.Port3NetName = objCavity(index).Port3NetName
                cavityStruct.Port4NetName = objCavity(index).Port4NetName
                cavityStruct.Port5NetName = objCavity(index).Port5NetName
                cavityStruct.Port6NetName = objCavity(index).Port6NetName

                'NetFlow info added for insert manifold from schematic integration
                Try

                    For PortIndex = 1 To 6
                        If (objCavity(index).GetPortFlow(PortIndex) > 0) Then
                            cavityStruct.SetPortFlow(PortIndex, objCavity(index).GetPortFlow(PortIndex))
                        End If
                        If (objCavity(index).GetPortConnectionType(PortIndex) IsNot Nothing) Then
                            cavityStruct.SetPortType(PortIndex, objCavity(index).GetPortConnectionType(PortIndex))
                        End If
                    Next


                Catch ex As Exception

                End Try

                cavityStruct.ComponentID = objCavity(index).ComponentID
                Exit For

            End If

        Next

        ' Fallback: the first element whose application name contains the parent's is used
        ' instead. An empty parent name is contained in every name, so the first element would
        ' match.
        If isFromSchematic = False Then
            For index As Integer = 0 To UBound(objCavity)

                If UCaseN(objCavity(index).PortApplicationName).Contains(UCaseN(cavityStruct.PortApplicationName)) Then

                    Dim PortIndex As Int32

                    cavityStruct.Port1NetName = objCavity(index).Port1NetName
                    cavityStruct.Port2NetName = objCavity(index).Port2NetName
                    cavityStruct.Port3NetName = objCavity(index).Port3NetName
                    cavityStruct.Port4NetName = objCavity(index).Port4NetName
                    cavityStruct.Port5NetName = objCavity(index).Port5NetName
                    cavityStruct.Port6NetName = objCavity(index).Port6NetName

                    'NetFlow info added for insert manifold from schematic integration
                    Try

                        For PortIndex = 1 To 6
                            If (objCavity(index).GetPortFlow(PortIndex) > 0) Then
                                cavityStruct.SetPortFlow(PortIndex, objCavity(index).GetPortFlow(PortIndex))
                            End If
                            If (objCavity(index).GetPortConnectionType(PortIndex) IsNot Nothing) Then
                                cavityStruct.SetPortType(PortIndex, objCavity(index).GetPortConnectionType(PortIndex))
                            End If
                        Next


                    Catch ex As Exception

                    End Try

                    cavityStruct.ComponentID = objCavity(index).ComponentID
                    Exit For

                End If

            Next

        End If

        ' Matches each DH, PORT or CV element to a child structure and copies its port data into
        ' it. hash records child names already matched exactly, or through the T to TA rule, so
        ' the substring fallback does not reuse them.
        Dim footprintList As Collection = Nothing
        Dim footprintCount As Integer = 0

        Dim footprintindex As Integer
        Dim hash As Dictionary(Of String, Boolean) = New Dictionary(Of String, Boolean)()

        If cavityStructures IsNot Nothing Then
            For index As Integer = 0 To UBound(objCavity)

                ' Each qualifying element raises footprintCount, and footprintindex keeps the last
                ' one for the single-element case at the end.
                If (objCavity(index).CavityType.ToLowerInvariant = "dh") Or (objCavity(index).CavityType.ToLowerInvariant = "port") Or (objCavity(index).CavityType.ToLowerInvariant = "cv") Then
                    footprintCount = footprintCount + 1
                    footprintindex = index

                Else
                    Continue For
                End If

                isFromSchematic = False

                ' Rule one: an exact, case-insensitive match of application names between element
                ' and child.
                For cavityStructIndex As Integer = 1 To cavityStructures.Count


                    If UCaseN(cavityStructures.Item(cavityStructIndex).PortApplicationName) = UCaseN(objCavity(index).PortApplicationName) Then

                        Dim PortIndex As Int32
                        isFromSchematic = True

                        cavityStructures.Item(cavityStructIndex).Port1NetName = objCavity(index).Port1NetName
                        cavityStructures.Item(cavityStructIndex).Port2NetName = objCavity(index).Port2NetName
                        cavityStructures.Item(cavityStructIndex).Port3NetName = objCavity(index).Port3NetName
                        cavityStructures.Item(cavityStructIndex).Port4NetName = objCavity(index).Port4NetName
                        cavityStructures.Item(cavityStructIndex).Port5NetName = objCavity(index).Port5NetName
                        cavityStructures.Item(cavityStructIndex).Port6NetName = objCavity(index).Port6NetName

                        'NetFlow info added for insert manifold from schematic integration
                        Try

                            For PortIndex = 1 To 6
                                If (objCavity(index).GetPortFlow(PortIndex) > 0) Then
                                    cavityStructures.Item(cavityStructIndex).SetPortFlow(PortIndex, objCavity(index).GetPortFlow(PortIndex))
                                End If
                                If (objCavity(index).GetPortConnectionType(PortIndex) IsNot Nothing) Then
                                    cavityStructures.Item(cavityStructIndex).SetPortType(PortIndex, objCavity(index).GetPortConnectionType(PortIndex))
                                End If
                            Next


                        Catch ex As Exception

                        End Try
                        If Not hash.ContainsKey(cavityStructures.Item(cavityStructIndex).PortApplicationName) Then

                            hash.Add(cavityStructures.Item(cavityStructIndex).PortApplicationName, True)
                        End If

                        Exit For

                    End If

                Next


                ' Rule two, used only when no TA or TB element exists: the first child whose name
                ' is contained in the element's name and is not yet in hash.
                If isFromSchematic = False Then
                    If isTA_TBNeeded = False Then
                        For cavityStructIndex As Integer = 1 To cavityStructures.Count
                            If UCaseN(objCavity(index).PortApplicationName).Contains(UCaseN(cavityStructures.Item(cavityStructIndex).PortApplicationName)) Then
                                If Not hash.ContainsKey(cavityStructures.Item(cavityStructIndex).PortApplicationName) Then
                                    Dim PortIndex As Int32

                                    isFromSchematic = True

                                    cavityStructures.Item(cavityStructIndex).Port1NetName = objCavity(index).Port1NetName
                                    cavityStructures.Item(cavityStructIndex).Port2NetName = objCavity(index).Port2NetName
                                    cavityStructures.Item(cavityStructIndex).Port3NetName = objCavity(index).Port3NetName
                                    cavityStructures.Item(cavityStructIndex).Port4NetName = objCavity(index).Port4NetName
                                    cavityStructures.Item(cavityStructIndex).Port5NetName = objCavity(index).Port5NetName
                                    cavityStructures.Item(cavityStructIndex).Port6NetName = objCavity(index).Port6NetName

                                    'NetFlow info added for insert manifold from schematic integration
                                    Try

                                        For PortIndex = 1 To 6
                                            If (objCavity(index).GetPortFlow(PortIndex) > 0) Then
                                                cavityStructures.Item(cavityStructIndex).SetPortFlow(PortIndex, objCavity(index).GetPortFlow(PortIndex))
                                            End If
                                            If (objCavity(index).GetPortConnectionType(PortIndex) IsNot Nothing) Then
                                                cavityStructures.Item(cavityStructIndex).SetPortType(PortIndex, objCavity(index).GetPortConnectionType(PortIndex))
                                            End If
                                        Next


                                    Catch ex As Exception

                                    End Try
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                End If

                If isFromSchematic = False Then


                    ' Rule three: an element named "T" feeds the child named "TA".
                    For cavityStructIndex As Integer = 1 To cavityStructures.Count
                        If objCavity(index).PortApplicationName.ToUpperInvariant = "T".ToUpperInvariant And cavityStructures.Item(cavityStructIndex).PortApplicationName.ToUpperInvariant = "TA".ToUpperInvariant Then
                            Dim PortIndex As Int32
                            isFromSchematic = True

                            cavityStructures.Item(cavityStructIndex).Port1NetName = objCavity(index).Port1NetName
                            cavityStructures.Item(cavityStructIndex).Port2NetName = objCavity(index).Port2NetName
                            cavityStructures.Item(cavityStructIndex).Port3NetName = objCavity(index).Port3NetName
                            cavityStructures.Item(cavityStructIndex).Port4NetName = objCavity(index).Port4NetName
                            cavityStructures.Item(cavityStructIndex).Port5NetName = objCavity(index).Port5NetName
                            cavityStructures.Item(cavityStructIndex).Port6NetName = objCavity(index).Port6NetName

                            'NetFlow info added for insert manifold from schematic integration
                            Try

                                For PortIndex = 1 To 6
                                    If (objCavity(index).GetPortFlow(PortIndex) > 0) Then
                                        cavityStructures.Item(cavityStructIndex).SetPortFlow(PortIndex, objCavity(index).GetPortFlow(PortIndex))
                                    End If
                                    If (objCavity(index).GetPortConnectionType(PortIndex) IsNot Nothing) Then
                                        cavityStructures.Item(cavityStructIndex).SetPortType(PortIndex, objCavity(index).GetPortConnectionType(PortIndex))
                                    End If
                                Next


                            Catch ex As Exception

                            End Try

                            If Not hash.ContainsKey(cavityStructures.Item(cavityStructIndex).PortApplicationName) Then

                                hash.Add(cavityStructures.Item(cavityStructIndex).PortApplicationName, True)
                            End If
                            Exit For
                        End If
                    Next
                End If
                ' Elements left unmatched by all three rules are remembered by array index, but
                ' only when some element is named A, B or C.
                If isFromSchematic = False And isBHNeeded = True Then
                    If footprintList Is Nothing Then
                        footprintList = New Collection()

                    End If
                    footprintList.Add(index)
                End If
            Next

        End If

        hash = Nothing

        Dim BHCount As Int16 = 0
        ' When footprintList has entries and the parent is a footprint, BHCount counts the CV
        ' structures among the parent and its children. The letter mapping below is used only when
        ' exactly one CV exists.
        If (isBHNeeded = True AndAlso footprintList IsNot Nothing) And cavityStruct.IsFootPrint Then
            If cavityStruct.CavityType.ToUpperInvariant = "CV".ToUpperInvariant Then
                BHCount = BHCount + 1
            End If

            For Index As Integer = 1 To cavityStructures.Count
                If cavityStructures.Item(Index).CavityType.ToUpperInvariant = "CV".ToUpperInvariant Then
                    BHCount = BHCount + 1
                End If
            Next

            If BHCount = 1 Then
                If footprintList.Count > 0 Then
                    Dim indexFootprint As Int16
                    ' The port 1 data of an unmatched A, B or C element goes to parent port 1, 2
                    ' or 3. For example, element "B" with Port1NetName N5 and flow 3 sets parent
                    ' Port2NetName to N5 and port 2's flow to 3.
                    For Each indexFootprint In footprintList
                        If objCavity(indexFootprint).PortApplicationName.ToUpperInvariant = "A".ToUpperInvariant Then

                            cavityStruct.Port1NetName = objCavity(indexFootprint).Port1NetName
                            If objCavity(indexFootprint).GetPortFlow(1) > 0 Then
                                cavityStruct.SetPortFlow(1, objCavity(indexFootprint).GetPortFlow(1))
                            End If
                            If (objCavity(indexFootprint).GetPortConnectionType(1) IsNot Nothing) Then
                                cavityStruct.SetPortType(1, objCavity(indexFootprint).GetPortConnectionType(1))
                            End If

                        ElseIf objCavity(indexFootprint).PortApplicationName.ToUpperInvariant = "B".ToUpperInvariant Then

                            cavityStruct.Port2NetName = objCavity(indexFootprint).Port1NetName
                            If objCavity(indexFootprint).GetPortFlow(1) > 0 Then
                                cavityStruct.SetPortFlow(2, objCavity(indexFootprint).GetPortFlow(1))
                            End If
                            If (objCavity(indexFootprint).GetPortConnectionType(1) IsNot Nothing) Then
                                cavityStruct.SetPortType(2, objCavity(indexFootprint).GetPortConnectionType(1))
                            End If

                        ElseIf objCavity(indexFootprint).PortApplicationName.ToUpperInvariant = "C".ToUpperInvariant Then

                            cavityStruct.Port3NetName = objCavity(indexFootprint).Port1NetName
                            If objCavity(indexFootprint).GetPortFlow(1) > 0 Then
                                cavityStruct.SetPortFlow(3, objCavity(indexFootprint).GetPortFlow(1))
                            End If
                            If (objCavity(indexFootprint).GetPortConnectionType(1) IsNot Nothing) Then
                                cavityStruct.SetPortType(3, objCavity(indexFootprint).GetPortConnectionType(1))
                            End If
                        End If
                    Next

                End If
            End If
        End If

        ' With exactly one DH, PORT or CV element, its port data overwrite whatever the parent
        ' received above, because this step runs last.
        If footprintCount = 1 Then

            cavityStruct.Port1NetName = objCavity(footprintindex).Port1NetName
            cavityStruct.Port2NetName = objCavity(footprintindex).Port2NetName
            cavityStruct.Port3NetName = objCavity(footprintindex).Port3NetName
            cavityStruct.Port4NetName = objCavity(footprintindex).Port4NetName
            cavityStruct.Port5NetName = objCavity(footprintindex).Port5NetName
            cavityStruct.Port6NetName = objCavity(footprintindex).Port6NetName

            Try
                For PortIndex As Integer = 1 To 6
                    If (objCavity(footprintindex).GetPortFlow(PortIndex) > 0) Then
                        cavityStruct.SetPortFlow(PortIndex, objCavity(footprintindex).GetPortFlow(PortIndex))
                    End If
                    If (objCavity(footprintindex).GetPortConnectionType(PortIndex) IsNot Nothing) Then
                        cavityStruct.SetPortType(PortIndex, objCavity(footprintindex).GetPortConnectionType(PortIndex))
                    End If
                Next
            Catch ex As Exception

            End Try

        End If

        ' Stored for InsertSelectedCavity, which uses it on the schematic paths.
        Try
            oEmbossText = EmbossText

        Catch ex As Exception

        End Try

        Try
            Dim strTemp As String
            'Following code added here to make connection between orifice and cavity.
            If cavityStruct.NumberofPorts = 2 And objCavity(0).IsOrifice Then
                strTemp = cavityStruct.AddedOrificeData
                Dim StartStepIndex As Int16 = 2
                Dim stepStartIndex As Int16 = GetStartStepIndexOfOrifice(cavityStruct)
                Dim stepsCount As Int16 = cavityStruct.NumberOfSteps - stepStartIndex
                ' The PortsCount argument receives StartStepIndex, which is fixed at 2.
                AddOrificeDataInCavity(strTemp, CavityName, stepStartIndex, stepsCount, StartStepIndex, True)
                cavityStruct.AddedOrificeData = strTemp
            End If
        Catch ex As Exception

        End Try

        frmSpecifyLocation.SetResourceManager(resManager)

        Dim currentForm As frmSpecifyLocation = Nothing

        ' Mirror path: OEM names get a "-Mirrored" suffix before frmMirrorCopy opens modally, so X
        ' becomes X-Mirrored. On OK the final structures replace both form fields and the location
        ' form is opened in mirror mode. On any other result currentForm stays Nothing and nothing
        ' more happens.
        If MirrorFPCallHydrawSchematic Then

            Dim objFrmMirrorcopy As frmMirrorCopy
            objFrmMirrorcopy = New frmMirrorCopy(swApp, partDoc, lengthUnit)

            If cavityStruct.FootPrintOEMName IsNot Nothing Then cavityStruct.FootPrintOEMName = String.Format("{0}-Mirrored", cavityStruct.FootPrintOEMName)

            For Each item As CCavityStructure In cavityStructures
                If item.FootPrintOEMName IsNot Nothing Then item.FootPrintOEMName = String.Format("{0}-Mirrored", item.FootPrintOEMName)
            Next

            objFrmMirrorcopy.oParentCavityStruct = cavityStruct
            objFrmMirrorcopy.oCavityStructColl = cavityStructures

            ' Wait cursor while the mirror dialog is prepared.
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            If objFrmMirrorcopy.ShowDialog(New SolidWorksWindow(CType(swApp.Frame().GetHWnd(), Long))) = DialogResult.OK Then

                Dim dictChildCavityOriginalLocation As Dictionary(Of String, frmSpecifyLocation.CavityLocation) = Nothing

                ' Records each final child's X and Y dimensions by CavityID so the location form
                ' can refer back to where the children were.
                Call StoreChildCavityOriginalLocations(objFrmMirrorcopy.FinalCavStructColl, dictChildCavityOriginalLocation)

                Dim sAvaiEnvDim As String = ""

                ' Only a BH structure whose application name is exactly "BH1" supplies the
                ' envelope dimensions; otherwise an empty string is passed.
                Dim oBHStruct = (From c As CCavityStructure In objFrmMirrorcopy.FinalCavStructColl
                                 Where c.CavityType.ToUpperInvariant = "BH" AndAlso c.PortApplicationName = "BH1").FirstOrDefault
                If oBHStruct IsNot Nothing Then
                    sAvaiEnvDim = oBHStruct.EnvelopDimensions
                End If
                Dim frmInfo As frmSpecifyLocation.MirrorFootprintInfo = New frmSpecifyLocation.MirrorFootprintInfo With _
                {.oCounterBoreColl = objFrmMirrorcopy.CounterBoreColl, _
                 .IsThroughCntboreChecked = objFrmMirrorcopy.isThroughCntBoreChecked, _
                 .IsDrillFromBothEnds = objFrmMirrorcopy.isDrillFromBothEndsChecked, _
                 .DgvOringRowCollection = objFrmMirrorcopy.DgvOringRowCollection, _
                 .ChildCavityLocationMap = dictChildCavityOriginalLocation, _
                 .AssemblyEnvelopeDimensions = sAvaiEnvDim, _
                 .ThroughBoltHoleColl = objFrmMirrorcopy.ThroughBoltColl}

                currentForm = frmSpecifyLocation.GetInstance(swApp, partDoc, lengthUnit, objFrmMirrorcopy.FinalParentStruct, objFrmMirrorcopy.FinalCavStructColl, Nothing, Nothing, Me)

                currentForm.MirrorFootprintCall = True
                currentForm.oMirrorFootprintInfo = frmInfo
                ' From here on InsertSelectedCavity works with the mirrored structures, not the
                ' ones collected above.
                cavityStruct = objFrmMirrorcopy.FinalParentStruct
                cavityStructures = objFrmMirrorcopy.FinalCavStructColl
                oMirrorFootprintInfo = frmInfo
            End If
        Else
            currentForm = frmSpecifyLocation.GetInstance(swApp, partDoc, lengthUnit, cavityStruct, cavityStructures, Nothing, Nothing, Me)
        End If


        ' The location form receives objCavity(0) and starts face selection in the
        ' "InsertfromSchematic" mode.
        If currentForm IsNot Nothing Then
            currentForm.cavity = objCavity(0)
            currentForm.showForm(Nothing)
            currentForm.SelectFace("InsertfromSchematic")
            currentForm = Nothing

        End If

    End Sub

#End Region

#Region "Functions for Construction Port [chkISConstruction_CheckChanged()]"
    ''' <summary>
    ''' Checking the box proposes a cross-drill component ID: the default prefix followed by one
    ''' more than the last used index. The index rises until the name is not among the document's
    ''' feature names; for example, prefix XD, last index 4 and an existing XD5 give XD6. Unchecking
    ''' clears the ID.
    ''' </summary>
    Private Sub chkISConstruction_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkISConstruction.CheckStateChanged

        If chkISConstruction.Checked = True Then

            XDrillIndex = CType(layoutVariable.LastXDrillIndex, Integer) + 1

            '' Get XDrillDefaultID from CavLib.
            Dim xDrillDfeltID As String = layoutVariable.XDrillDefaultID

            ' FeatureStatistics lists the feature names of the part, which are compared against
            ' each candidate ID.
            Dim FeatureNames() As String = partDoc.FeatureManager.FeatureStatistics.FeatureNames

            Do While (EnumAndConst.CheckDuplicateCompID(FeatureNames, xDrillDfeltID & XDrillIndex))
                XDrillIndex += 1
            Loop

            txtComponentID.Text = xDrillDfeltID & XDrillIndex

        Else
            txtComponentID.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' Validates the library, path, component ID, selection and ID uniqueness, stopping at the
    ''' first failure with a message. It then hides the dialog, collects the cavity data, applies
    ''' the ID, construction flag and net names, and opens frmSpecifyLocation to pick the face.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click

        ' Without a library connection, which happens after a failed load, OK just closes the
        ' dialog.
        If cavityLibrary Is Nothing Then
            Me.Close()
            Exit Sub
        End If

        If Trim(txtLibraryPath.Text) = "" Then
            MsgBox("Please select the Library Path.", MsgBoxStyle.Information, "MDTools")
            txtLibraryPath.Focus()
            Exit Sub
        End If

        If Trim(txtComponentID.Text) = "" Then
            MsgBox("Please enter the Component ID.", MsgBoxStyle.Information, "MDTools")
            txtComponentID.Focus()
            Exit Sub
        End If

        If lstCavityName.SelectedItems.Count < 1 Or lstLibraryName.SelectedItems.Count < 1 Then
            MsgBox("No Cavity selected. Please select a cavity to insert.", MsgBoxStyle.Information, "MDTools")
            Exit Sub
        End If

        ' The ID is checked against the SolidWorks session, not only the feature names used when
        ' the ID was proposed.
        If EnumAndConst.CheckDuplicateCompID(swApp, txtComponentID.Text) = True Then
            MsgBox("Cavity ID already exists. Please enter a different Cavity ID.", MsgBoxStyle.Information, "MDTools")
            txtComponentID.Focus()
            Exit Sub
        End If

        ' Hiding, not closing, keeps the instance and its fields alive; closing would run
        ' FormClosed and clear them before insertion.
        Me.Visible = False

        ' set the active library name while clicking add to library.
        layoutVariable.SetActiveLibraryName(Trim(lstLibraryName.Text), swApp, Nothing)

        ' Collect cavity data from library based on cavity name and library name.
        Call CollectCavDiameterData(lstCavityName.SelectedItem.ToString, lstLibraryName.SelectedItem.ToString)
        cavityStruct.ComponentID = Trim(txtComponentID.Text)

        ' Collect construction port.
        If chkISConstruction.Checked = True Then
            ' Set the isConstructionPort property to true.
            cavityStruct.Free6 = "1"
        Else
            cavityStruct.Free6 = "0"
        End If

        Try
            ' A PORT cavity takes the first net-name box as its port 1 net name.
            If UCaseN(cavityStruct.CavityType.Trim) = "PORT" Then
                'Set Port1 net name.
                cavityStruct.SetPortNetName(1, txtNetName(0).Text)
            Else
                Dim counter As Int32 = 1
                ' Other types take one net name, for the first port whose diameter evaluates to 0,
                ' from the box at that port's index minus one. For example, port diameters of 6, 0
                ' and 8 set port 2 from the second box.
                For counter = 1 To cavityStruct.NumberofPorts
                    Dim portDia As Double = evaluateCircleDia(cavityStruct.GetPortDiameter(counter))
                    If portDia = 0 Then
                        cavityStruct.SetPortNetName(counter, txtNetName(counter - 1).Text)
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception

        End Try

        ' Each OK creates a fresh resource manager and hands it to frmSpecifyLocation before the
        ' form is built.
        resManager = New ResManager
        frmSpecifyLocation.SetResourceManager(resManager)

        Dim FSL As frmSpecifyLocation


        ' Built with New instead of GetInstance, and Me is passed as the owning insert form.
        FSL = New frmSpecifyLocation(swApp, partDoc, lengthUnit, cavityStruct, cavityStructures, Nothing, Nothing, Me)
        FSL.showForm(Nothing)

        ' Specifies for selection of face and inserting cavity.
        FSL.SelectFace("Insert Cavity")
        FSL = Nothing

    End Sub
#End Region

#Region "Main Function to call the cavity insert method for different cavity type from InsertCavity Dialog"
    ''' <summary>
    ''' Places cavityStruct and its children at oFaceToInsert and oPointToInsert. isSchematic
    ''' selects the schematic path, which builds virtual or real features. Otherwise the cavity
    ''' named in the list is inserted. Any exception is reported, closes the form and skips the
    ''' multiple-cavity step as well.
    ''' </summary>
    Public Sub InsertSelectedCavity(Optional ByVal isSchematic As Boolean = False)

        ' Zero-based array of child structures for the virtual footprint; it stays Nothing when no
        ' children are copied.
        Dim BHstr As CCavityStructure() = Nothing
        Dim cavInsert As CavityByRevolution
        Dim vestVirtualFootPrint As VESTVirtualFeature985.VirtualFootprint

        Dim rslt As Boolean

        cavInsert = New CavityByRevolution(swApp, partDoc, lengthUnit)

        If MirrorFPCallHydrawSchematic Then cavInsert.MirrorFootprintCall = True
        ' The drill depth and diameter are published in NewCavityDepth and NewCavityDia except on
        ' mirrored footprint calls.
        If MirrorFPCallHydrawSchematic = False Then
            NewCavityDepth = cavityStruct.GetDrillDepth()
            NewCavityDia = cavityStruct.GetDrillDia()
        End If
        'to collect the netname of the first ports of the corresponding cavity in NewCavityNetname
        'at the ports section of cavDblJoint.

        If UCaseN(cavityStruct.CavityType) <> "PORT" And UCaseN(cavityStruct.CavityType) <> "DH" Then

            ' For types other than PORT and DH, NewCavityNetname is the net name of the first port
            ' with a diameter of 0 and a nonzero depth. For example, ports with depths 0 and 15
            ' and both diameters 0 give port 2's name.
            For counter As Integer = 1 To cavityStruct.NumberofPorts
                Dim portDia As Boolean = (evaluateCircleDia(cavityStruct.GetPortDiameter(counter)) = 0 And evaluateCircleDia(cavityStruct.GetPortDepth(counter)) <> 0)
                If portDia Then
                    NewCavityNetname = cavityStruct.GetPortNetName(counter)
                    Exit For
                End If
            Next
        Else
            ' In this branch the type is PORT or DH, so the test against "BH" passes and port 1's
            ' net name is used.
            Dim bIsBH As Boolean = UCaseN(cavityStruct.CavityType) <> "BH"

            If bIsBH Then NewCavityNetname = cavityStruct.GetPortNetName(1)

        End If



        Try

            ' New cavity and footprint insertion

            If (isSchematic) Then

                ' The schematic's component ID is shown in the dialog's box.
                txtComponentID.Text = cavityStruct.ComponentID
                'To check whether cavity to be inserted is subfootprint or not

                If IsVirtualCavity Then

                    ' differUpdate is raised for the virtual build and lowered before the single
                    ' UpdateBrowser call at its end.
                    If objMDToolsBrowser IsNot Nothing Then
                        objMDToolsBrowser.differUpdate = True
                    End If

                    ' For drill-from-both-ends mirrors, BH depths are recomputed from the part's
                    ' thickness at the insertion point, children first, then the parent.
                    If MirrorFPCallHydrawSchematic AndAlso oMirrorFootprintInfo.IsDrillFromBothEnds Then

                        For Each item As CCavityStructure In cavityStructures
                            SetBHDepthForDrillFromBothEnds(item, partDoc, oPointToInsert)
                        Next

                        SetBHDepthForDrillFromBothEnds(cavityStruct, partDoc, oPointToInsert)

                    End If

                    'Removing incomplete drill bug:
                    'All CavityStruct.FootPrintID should be equal to parent CavName...
                    If cavityStruct.IsFootPrint Then cavityStruct.FootPrintID = cavityStruct.CavityID

                    ' The array grows by one slot per child with ReDim Preserve. Each child has
                    ' its port information changed and is given the parent's FootPrintID.
                    If cavityStructures IsNot Nothing And cavityStruct.IsFootPrint Then
                        For bhindex As Integer = 1 To cavityStructures.Count()
                            Dim structcavbh As New CCavityStructure()
                            structcavbh = cavityStructures.Item(bhindex)
                            ReDim Preserve BHstr(bhindex - 1)
                            Call changePortInformation(structcavbh)
                            structcavbh.FootPrintID = cavityStruct.FootPrintID

                            BHstr(bhindex - 1) = structcavbh
                        Next
                    End If

                    Call changePortInformation(cavityStruct)
                    ' The virtual footprint is built from the parent and the children array, then
                    ' placed at the chosen face and point with FootPrintRotation.
                    vestVirtualFootPrint = New VESTVirtualFeature985.VirtualFootprint(swApp, partDoc, lengthUnit, cavityStruct, BHstr)
                    If vestVirtualFootPrint IsNot Nothing Then
                        vestVirtualFootPrint.ComponetID = cavityStruct.ComponentID
                        vestVirtualFootPrint.InsertCavity(oFaceToInsert, oPointToInsert, FootPrintRotation, True, True)
                    End If
                    vestVirtualFootPrint = Nothing


                    ' A failure while creating the outline is ignored, and insertion continues.
                    Try
                        cavInsert.CreateVirtualComponentOutline(cavityStruct)
                    Catch ex As Exception

                    End Try

                    ' If the O-ring step raises, the undercut step in the same Try is skipped.
                    Try
                        'Insert ORING and Under cut dimension here if required & exist in library
                        InsertMandatoryORingIfExistForVirtualCavity(swApp, cavityStruct, cavityStructures)
                        InsertMandatoryUnderCutIfExistForVirtualCavity(swApp, cavityStruct, cavityStructures)
                    Catch ex As Exception

                    End Try


                    ' Mirror O-rings are inserted with True as the last argument here; the
                    ' real-feature path passes False.
                    If MirrorFPCallHydrawSchematic AndAlso oMirrorFootprintInfo.DgvOringRowCollection IsNot Nothing AndAlso oMirrorFootprintInfo.DgvOringRowCollection.Count > 0 Then
                        InsertOringForMirrorFootprint(swApp, partDoc, lengthUnit, cavityStruct, _
                                                      cavityStructures, oFaceToInsert, _
                                                      oMirrorFootprintInfo.DgvOringRowCollection, True)
                    End If

                    If MirrorFPCallHydrawSchematic AndAlso oMirrorFootprintInfo.IsDrillFromBothEnds Then


                        Try
                            Dim FaceSide As String = DecideActualFaceSide(oFaceToInsert)
                            cavInsert.InsertThroughorCounterBoreBoltHoleForMirrorFootprint(partDoc, oFaceToInsert, FaceSide, _
                                                                                               cavityStruct, cavityStructures, _
                                                                                               oMirrorFootprintInfo.oCounterBoreColl, _
                                                                                               oMirrorFootprintInfo.IsThroughCntboreChecked, _
                                                                                               True, _
                                                                                               oMirrorFootprintInfo.ThroughBoltHoleColl)
                        Catch ex As Exception

                        End Try
                    End If

                    'Emboss text is inserted here too, since in the virtual case it is not inserted as in the schematic case.
                    Dim ipFace As SolidWorks.Interop.sldworks.MathPoint = Nothing
                    ' The emboss goes at the point found for it; when none is found, it is stamped
                    ' in virtual mode at the insertion point.
                    If oEmbossText IsNot Nothing Then

                        Try

                            ipFace = cavInsert.GetInsertionPointForEmboss(cavityStruct, oEmbossText, oFaceToInsert)

                            If Not ipFace Is Nothing Then
                                cavInsert.CreateStampingForSchematic(cavityStruct, ipFace, oFaceToInsert, oEmbossText)
                                ipFace = Nothing
                            Else
                                'If Emboss text has to be inserted from Schematic
                                'then it should always be on Protrusion feature
                                cavInsert.CreateStampingInVirtualMode(cavityStruct, oPointToInsert, oFaceToInsert, oEmbossText)
                            End If

                        Catch ex As Exception

                        End Try

                        ipFace = Nothing


                    End If

                    If objMDToolsBrowser IsNot Nothing Then
                        objMDToolsBrowser.differUpdate = False
                    End If

                    If objMDToolsBrowser IsNot Nothing Then
                        objMDToolsBrowser.UpdateBrowser()
                    End If

                Else

                    ' This part of code checks whether footprint should be inserted as through or blind.
                    If oMirrorFootprintInfo.IsDrillFromBothEnds Then

                        ' Same depth recomputation as on the virtual path, but here it depends
                        ' only on the mirror info's flag.
                        For Each item As CCavityStructure In cavityStructures
                            SetBHDepthForDrillFromBothEnds(item, partDoc, oPointToInsert)
                        Next

                        SetBHDepthForDrillFromBothEnds(cavityStruct, partDoc, oPointToInsert)

                    End If

                    ' On the real-feature path the emboss text is passed straight to InsertCavity.
                    rslt = cavInsert.InsertCavity(cavityStruct, cavityStructures, _
                                               cavityStruct.CavityName, 0, 0, oEmbossText)

                    If rslt Then
                    End If

                    'With auto insert of ORing
                    If MirrorFPCallHydrawSchematic AndAlso oMirrorFootprintInfo.DgvOringRowCollection IsNot Nothing AndAlso oMirrorFootprintInfo.DgvOringRowCollection.Count > 0 Then
                        ' Graphics are disabled and pending messages processed while mirror
                        ' O-rings are added, with browser updates deferred until the end.
                        If objMDToolsBrowser IsNot Nothing Then
                            objMDToolsBrowser.differUpdate = True
                        End If
                        DisableGraphics(partDoc)
                        Application.DoEvents()
                        InsertOringForMirrorFootprint(swApp, partDoc, lengthUnit, cavityStruct, _
                                                      cavityStructures, oFaceToInsert, _
                                                      oMirrorFootprintInfo.DgvOringRowCollection, False)
                        EnableGraphics(partDoc)
                        If objMDToolsBrowser IsNot Nothing Then
                            objMDToolsBrowser.differUpdate = False
                        End If

                        If objMDToolsBrowser IsNot Nothing Then
                            objMDToolsBrowser.UpdateBrowser()
                        End If
                    End If

                    'Insert Auto insert of Drill BH if selected...
                    If MirrorFPCallHydrawSchematic AndAlso oMirrorFootprintInfo.IsDrillFromBothEnds Then

                        Try
                            Dim FaceSide As String = DecideActualFaceSide(oFaceToInsert)
                            cavInsert.InsertThroughorCounterBoreBoltHoleForMirrorFootprint(partDoc, oFaceToInsert, FaceSide, _
                                                                                                   cavityStruct, cavityStructures, _
                                                                                                   oMirrorFootprintInfo.oCounterBoreColl, _
                                                                                                   oMirrorFootprintInfo.IsThroughCntboreChecked, _
                                                                                                   False, _
                                                                                                   oMirrorFootprintInfo.ThroughBoltHoleColl)
                        Catch ex As Exception

                        End Try
                    End If
                End If

                ''if cavity (footprint and subfootprint) is inserted in schematic
                ''then to supress the association port circle from porteddge

                If cavityStruct.IsFootPrint Then
                    ' For a footprint, each DH or PORT structure with ports but an empty
                    ' Port1NetName is suppressed, and a suppressed circle is drawn for it by its
                    ' CavityID. The parent is handled first, then each child.
                    If cavityStruct.NumberofPorts > 0 Then
                        'if Portnetname is disconnected then only suppress porteddge
                        If (cavityStruct.Port1NetName.Trim = "" And (cavityStruct.CavityType.ToUpperInvariant = "DH".ToUpperInvariant Or cavityStruct.CavityType.ToUpperInvariant = "Port".ToUpperInvariant)) Then
                            'if porteddge is not suppressed then supress it
                            If cavityStruct.CavityID.Trim <> "" Then
                                SupressCavityAndDrawSuppressedCircle(swApp, partDoc, cavityStruct.CavityID)
                            End If

                        End If
                    End If


                    Dim count As Integer = cavityStructures.Count
                    Dim cavstrI As Integer
                    For cavstrI = 1 To count
                        If cavityStructures.Item(cavstrI).NumberofPorts > 0 Then
                            'if Portnetname is disconnected then only suppress porteddge
                            If (cavityStructures.Item(cavstrI).Port1NetName.Trim = "" And (cavityStructures.Item(cavstrI).CavityType.ToUpperInvariant = "DH".ToUpperInvariant Or cavityStructures.Item(cavstrI).CavityType.ToUpperInvariant = "Port".ToUpperInvariant)) Then
                                'if porteddge is not suppressed then supress it
                                If cavityStructures.Item(cavstrI).CavityID.Trim <> "" Then
                                    SupressCavityAndDrawSuppressedCircle(swApp, partDoc, cavityStructures.Item(cavstrI).CavityID)
                                End If

                            End If
                        End If
                    Next


                End If


            Else

                ' A footprint's ID is its CavityID, and each member gets the same, as on the schematic paths.
                If cavityStruct.IsFootPrint Then
                    ' A footprint's ID is its CavityID, and every child is given the same ID, as
                    ' on the schematic paths.
                    cavityStruct.FootPrintID = cavityStruct.CavityID
                    For Each item As CCavityStructure In cavityStructures
                        item.FootPrintID = cavityStruct.FootPrintID
                    Next
                End If
                rslt = cavInsert.InsertCavity(cavityStruct, cavityStructures, _
                                      Trim(lstCavityName.Text), 0, 0, Nothing)

                ' After a successful insertion the ID box is emptied, so multiple-cavity mode asks
                ' for or generates a new one.
                If rslt Then
                    txtComponentID.Text = ""
                End If

            End If

            'Make insertion of multiple cavities work correctly.
            If chkMutipleCavity.Checked Then

                'Description : When user selects multiple cavity for insertion instead of one
                'to insert, the dialog does not disappear after the first cavity insertion; 
                'the dialog stays until user click OK. This delay dialog close posts errors.
                'Fix : Following lines of code added if user click on Apply dialog will hide and 
                'when it selects apply it will again come...

                oFaceToInsert = Nothing
                ' Clearing the stored face and point and the document selection means the next
                ' insertion starts with no location picked.
                oPointToInsert = Nothing
                partDoc.ClearSelection2(True)
                ' The library connection was closed while collecting data, so it is opened again
                ' for the next insertion.
                Try
                    ' CollectCavDiameterData closed the connection, so it is opened again; a
                    ' failure leaves it Nothing, and the next OK then closes the dialog.
                    If cavityLibrary Is Nothing Then
                        cavityLibrary = New CavityLibrary(mdlInsertCavity.UnqualifyPath(layoutVariable.LibraryPath), IIf(lengthUnit = swLengthUnit_e.swMM, "MM", "Inch").ToString)
                    End If
                Catch ex As Exception

                End Try
                ' The dialog hidden by cmdOK_Click comes back for the next cavity.
                Me.Visible = True

                ' Unchecking and rechecking fires CheckStateChanged again, so a new cross-drill ID
                ' is searched against the document's current feature names.
                If chkISConstruction.CheckState = CheckState.Checked Then
                    chkISConstruction.CheckState = CheckState.Unchecked
                    chkISConstruction.CheckState = CheckState.Checked
                End If

                isKeyPressed = False
                isKeyDown = True

            Else
                ' Single insertion ends the dialog here, which runs the FormClosed cleanup.
                Me.Close()
            End If

            cavInsert = Nothing

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "MDTools")
            Me.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Returns focus to the SolidWorks window, closes the library and drops every held object. It
    ''' then disposes the instance and clears myInstance so GetInstance can create a new one. The
    ''' Catch path still clears myInstance, even if an earlier step raised.
    ''' </summary>
    Private Sub frmInsertCavity_FormClosed(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            SetForegroundWindow(swApp.Frame.GetHwnd())
            Try
                ' A connection that is already Nothing raises here; the inner Catch ignores it, so
                ' the remaining cleanup still runs.
                cavityLibrary.CloseConn()
                cavityLibrary = Nothing
            Catch ex As Exception
            End Try

            swApp = Nothing
            partDoc = Nothing
            layoutVariable = Nothing
            utility = Nothing
            cavityStruct = Nothing
            cavityStructures = Nothing

            myInstance.Dispose()
            myInstance = Nothing
            MyBase.Dispose()

            GC.Collect()

        Catch ex As Exception
            myInstance = Nothing
            MyBase.Dispose()
            GC.Collect()
        End Try

    End Sub
#End Region

    ''' <summary>
    ''' KeyPressEventArgs carries only a character, so the key recorded by From_KeyDown, which fires
    ''' first, chooses the action. Return clicks OK, Tab moves focus forward unless Shift is held,
    ''' and Escape clicks Cancel.
    ''' </summary>
    Private Sub From_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress

        If KeyPressKeyCode = Keys.Return Then

            e.Handled = True
            cmdOK.PerformClick()

        ElseIf KeyPressKeyCode = Keys.Tab Then

            ProcessTabKey(notShift)
            e.Handled = True

        ElseIf KeyPressKeyCode = Keys.Escape Then

            e.Handled = True
            cmdCancel.PerformClick()

        End If

    End Sub


    ''' <summary>
    ''' Records the key and the Shift state for the KeyPress handler that follows.
    ''' </summary>
    Private Sub From_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        KeyPressKeyCode = e.KeyCode
        notShift = Not e.Shift()

    End Sub
    ''' <summary>
    ''' Gives the dialog focus as soon as the pointer enters it.
    ''' </summary>
    Private Sub frmInsertCavity_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseEnter

        Me.Focus()

    End Sub

    Private Sub chkISConstruction_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkISConstruction.CheckedChanged

    End Sub

#Region "Orifice and drill helper functions"
    ''' <summary>
    ''' Appends an Orifice element, with cavity name, start step, step count, port count and
    ''' two-port flag as attributes, under an OrificeData root, and returns the new XML through
    ''' xmlStr. Input that is Nothing, blank, unparsable or rooted elsewhere is discarded and a
    ''' fresh OrificeData root is started.
    ''' </summary>
    Private Sub AddOrificeDataInCavity(ByRef xmlStr As String, ByVal CavityName As String,
                                       ByVal StartStepIndex As Integer, ByVal StepsCount As Integer, _
                                       ByVal PortsCount As Integer, Optional ByVal IsTwoPortOrifice As Boolean = True)

        Dim xdoc As New System.Xml.XmlDocument()
        ' With no resolver, loading cannot fetch external entities or DTDs.
        xdoc.XmlResolver = Nothing

        Dim IsBlankDoc As Boolean = False

        If xmlStr Is Nothing Then
            IsBlankDoc = True
        ElseIf xmlStr.Trim = String.Empty Then
            IsBlankDoc = True
        Else
            Try
                xdoc.LoadXml(xmlStr)

                ' The root name is compared case-insensitively, so "orificedata" also counts as an
                ' existing document.
                If xdoc.DocumentElement.Name.ToLowerInvariant <> "OrificeData".ToLowerInvariant Then
                    IsBlankDoc = True
                End If

            Catch ex As Exception
                IsBlankDoc = True
            End Try
        End If

        Dim newElementOrifice As System.Xml.XmlElement
        Dim newElementOrificeData As System.Xml.XmlElement

        If IsBlankDoc = False Then
            newElementOrificeData = xdoc.DocumentElement
        Else
            ' RemoveAll clears whatever a partial or foreign load left before the new root is
            ' added.
            xdoc.RemoveAll()
            newElementOrificeData = xdoc.CreateElement("OrificeData")
            xdoc.AppendChild(newElementOrificeData)
        End If

        newElementOrifice = xdoc.CreateElement("Orifice")

        newElementOrifice.SetAttribute("CavityName", CavityName)
        newElementOrifice.SetAttribute("StartStepIndex", CStr(StartStepIndex))
        newElementOrifice.SetAttribute("StepsCount", CStr(StepsCount))
        newElementOrifice.SetAttribute("PortsCount", CStr(PortsCount))
        ' CStr of a Boolean writes "True" or "False".
        newElementOrifice.SetAttribute("IsTwoPortOrifice", CStr(IsTwoPortOrifice))

        newElementOrificeData.AppendChild(newElementOrifice)

        xmlStr = xdoc.OuterXml

        'Release memory
        xdoc = Nothing
        newElementOrifice = Nothing
    End Sub

    ''' <summary>
    ''' The depth of port 2's centreline is its depth plus half its diameter; for example, a depth
    ''' of 20 and a diameter of 6 give 23. The step at or below that depth is then looked up.
    ''' </summary>
    Private Function GetStartStepIndexOfOrifice(ByVal oStruct As CCavityStructure) As Int16

        Dim stepPortLineY As Double = evaluateCircleDia(oStruct.GetPortDepth(CType(2, Int16))) + evaluateCircleDia(oStruct.GetPortDiameter(CType(2, Int16))) / 2
        Dim index As Double = GetStepIndexBelowThisDepth(oStruct, stepPortLineY)
        Return CType(index, Int16)
    End Function

    ''' <summary>
    ''' Offsets DepthVal by circle 0's depth, then walks circles 0 to 12. Each circle covers a depth
    ''' band from its depth (Depth1, also offset by circle 0 except for slots 0 and 12) to Depth2,
    ''' which adds the chamfer length: the radial step to the next diameter divided by tan(angle),
    ''' or 0 at 90 degrees. The first circle whose band reaches DepthVal is taken, and NextStepIndex
    ''' returns the next nonzero-diameter circle after it, or -1. For example, with circle 0 at
    ''' depth 0 and a 90-degree angle, and circle 1 at depth 20 with diameter 10, a 45-degree angle
    ''' and circle 2's diameter 6, the radial step is 2 and the band ends at 22. A depth of 23
    ''' passes circle 1 and stops at circle 2 if that is at 30.
    ''' </summary>
    Public Function GetStepIndexBelowThisDepth(ByVal oCavityData As CCavityStructure, ByVal DepthVal As Double) As Int16

        Dim counter As Int16 = 0
        DepthVal = DepthVal + evaluateCircleDia(oCavityData.GetCircleDepth(CType(0, Int16)))

        Dim Depth1, radParam, Depth2 As Double
        Dim tmpCircleIndex As Int16 = 0
        Dim index As Int32 = 0

        While (index <= 12)

            Try

                If index = 0 Or index = 12 Then
                    Depth1 = evaluateCircleDia(oCavityData.GetCircleDepth(CType(index, Int16)))
                Else
                    Depth1 = evaluateCircleDia(oCavityData.GetCircleDepth(CType(index, Int16))) + evaluateCircleDia(oCavityData.GetCircleDepth(CType(0, Int16)))
                End If

                Dim diaOfCircle As Double

                If index = 12 Then
                    diaOfCircle = evaluateCircleDia(oCavityData.GetCircleDia(CType(index, Int16))) / 2
                Else
                    If evaluateCircleDia(oCavityData.GetCircleDia(CType(index + 1, Int16))) > 0 Then
                        diaOfCircle = (evaluateCircleDia(oCavityData.GetCircleDia(CType(index, Int16))) - evaluateCircleDia(oCavityData.GetCircleDia(CType(index + 1, Int16)))) / 2
                    Else
                        If evaluateCircleDia(oCavityData.GetCircleDia(CType(12, Int16))) > 0 Then
                            diaOfCircle = (evaluateCircleDia(oCavityData.GetCircleDia(CType(index, Int16))) - evaluateCircleDia(oCavityData.GetCircleDia(CType(12, Int16)))) / 2
                        Else
                            diaOfCircle = evaluateCircleDia(oCavityData.GetCircleDia(CType(index, Int16))) / 2
                        End If
                    End If
                End If

                ' An angle that rounds to 90 degrees adds no chamfer length, since the wall is
                ' square.
                radParam = CType(IIf(Math.Round(evaluateCircleDia(oCavityData.GetCircleAngle(index)), 1) = 90, 0, diaOfCircle / Math.Tan(evaluateCircleDia(oCavityData.GetCircleAngle(index)) * Math.PI / 180)), Double)

                Depth2 = Depth1 + radParam

                ' If no circle matches, tmpCircleIndex stays 0 and the search continues from the
                ' circle after slot 0.
                If DepthVal <= Depth1 Or DepthVal <= Depth2 Then
                    tmpCircleIndex = index
                    Exit While
                End If
            Catch

            End Try

            ' A circle whose values fail to evaluate is skipped silently.
            index = index + 1
        End While

        'Get next possible index which is in NON-Zero form.
        'Because index 0 can be for orifice only. It cannot be for other plug.
        counter = NextStepIndex(oCavityData, tmpCircleIndex)

        'Return out put
        GetStepIndexBelowThisDepth = counter

    End Function

    ''' <summary>
    ''' Returns the first circle after index with a nonzero diameter; 12 or no such circle gives -1.
    ''' </summary>
    Private Function NextStepIndex(ByVal oCavity As CCavityStructure, ByVal index As Int16) As Int16
        If index = 12 Then Return -1

        For tmpindex As Integer = index + 1 To 12
            If evaluateCircleDia(oCavity.GetCircleDia(CType(tmpindex, Int16))) <> 0 Then
                Return CType(tmpindex, Int16)
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Maps each child's CavityID to its X and Y dimensions. The first entry wins when IDs repeat,
    ''' and an exception leaves the dictionary with the entries added so far.
    ''' </summary>
    Private Sub StoreChildCavityOriginalLocations(ByVal CavityStructColl As CCavityStructs, ByRef OriginalLocationDictionary As Dictionary(Of String, frmSpecifyLocation.CavityLocation))
        Try
            OriginalLocationDictionary = New Dictionary(Of String, frmSpecifyLocation.CavityLocation)

            For Each oCavityStruct As CCavityStructure In CavityStructColl
                If Not OriginalLocationDictionary.ContainsKey(oCavityStruct.CavityID) Then
                    Dim objLoc As New frmSpecifyLocation.CavityLocation
                    objLoc.Xdim = oCavityStruct.CavityXDim
                    objLoc.Ydim = oCavityStruct.CavityYDim
                    OriginalLocationDictionary.Add(oCavityStruct.CavityID, objLoc)
                End If
            Next
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Only BH structures change. The method fires a ray into the part against the face normal,
    ''' starting a little off the insertion point along the face, and measures the distance to the
    ''' face it hits. Half that distance plus a small offset becomes the depth of the highest filled
    ''' circle slot. If the ray misses, that slot's library depth is written back; if the hit lies
    ''' on a stamping cut or on a feature that is neither an Extrusion nor a Cut, the method returns
    ''' unchanged.
    ''' </summary>
    Private Sub SetBHDepthForDrillFromBothEnds(ByRef oCavStructure As CCavityStructure, ByVal swPartDoc As SolidWorks.Interop.sldworks.ModelDoc2, ByVal oPointToInsert As SolidWorks.Interop.sldworks.MathPoint)

        'Following values are calculated after testing
        Dim RadialOffsetAgainstFP As Double = 0.01

        ' The radial offset is 0.01 for MM documents and 0.0004 for inch documents.
        If lengthUnit = swLengthUnit_e.swINCHES Then
            RadialOffsetAgainstFP = 0.0004
        End If

        Dim AxialOffset As Double = 0.0045

        If oCavStructure.CavityType.Trim.Equals("BH", StringComparison.OrdinalIgnoreCase) Then
            'Get Greatest Circle Main Diameter & the index of circle having that maximum diameter
            Dim GreatestCircleDia, GreatestCircleDepth As Double
            Dim GreatestCircleIndex As Integer
            ' Searches from slot 12 down, so the highest slot with a diameter is found; in Visual
            ' Basic a Nothing value compares equal to "" and is skipped.
            For index As Integer = 12 To 0 Step -1
                If oCavStructure.GetCircleDia(CType(index, Int16)) <> "" Then
                    GreatestCircleDia = EvaluateToDoubleT(oCavStructure.GetCircleDia(CType(index, Int16)))
                    GreatestCircleDepth = EvaluateToDoubleT(oCavStructure.GetCircleDepth(CType(index, Int16)))
                    GreatestCircleIndex = index
                    Exit For
                End If
            Next


            Dim swMathUtils As SolidWorks.Interop.sldworks.MathUtility = CType(swApp.GetMathUtility(), SolidWorks.Interop.sldworks.MathUtility)
            'Get Normal to value of face & Inverse Normalised Vector on the Normal of face
            'Inverse Vector will be used to fire Ray from one face to the "thickness of footprint" so reverser
            Dim TmpOrgNormalVector As SolidWorks.Interop.sldworks.MathVector = CType(swMathUtils.CreateVector(oFaceToInsert.Normal), SolidWorks.Interop.sldworks.MathVector)

            ' The face normal is negated component by component so the ray points into the
            ' material behind the face.
            Dim TmpInvNormVecAry() As Double = New Double(2) {}
            TmpInvNormVecAry(0) = TmpOrgNormalVector.ArrayData(0) * -1
            TmpInvNormVecAry(1) = TmpOrgNormalVector.ArrayData(1) * -1
            TmpInvNormVecAry(2) = TmpOrgNormalVector.ArrayData(2) * -1

            Dim oInverseNormalVector As SolidWorks.Interop.sldworks.MathVector = CType(swMathUtils.CreateVector(TmpInvNormVecAry), SolidWorks.Interop.sldworks.MathVector)

            Dim ActualFaceSide As String = DecideFaceSide(oFaceToInsert)

            Dim AdditionalOffset As Double = 0.00001

            'Get maximum diameter from library

            Dim sTempArray() As Double = New Double(6) {}

            Dim objUtility As New VESTReadCavityData985.Extensions.classes.Utility

            ' The shift is half of circle 12's diameter converted to internal units, less 0.00002.
            ' For example, an internal diameter of 0.006 gives 0.00298.
            AdditionalOffset = objUtility.ChangeValueInInternalUnit(evaluateCircleDia(oCavStructure.GetCircleDia(CType(12, Int16))), lengthUnit) / 2 - 0.00002

            'Insert Point in Array as following format
            '{PointX, PointY, PointZ, VectorX, VectorY, VectorZ, Axial Offset}
            sTempArray(0) = oPointToInsert.ArrayData(0)
            sTempArray(1) = oPointToInsert.ArrayData(1)
            sTempArray(2) = oPointToInsert.ArrayData(2)
            'Add Radial Offset along Parallel Direction of the face to make sure that Ray will not pass through cutting surface edge between to adjacent Face.       
            If (Trim(ActualFaceSide).ToUpperInvariant = "A".ToUpperInvariant) Then
                ' The face side letter A to F chooses which coordinate is shifted and in which
                ' direction.
                sTempArray(0) = oPointToInsert.ArrayData(0) - AdditionalOffset
            ElseIf (Trim(ActualFaceSide).ToUpperInvariant = "B".ToUpperInvariant) Then
                sTempArray(1) = oPointToInsert.ArrayData(1) - AdditionalOffset
            ElseIf (Trim(ActualFaceSide).ToUpperInvariant = "C".ToUpperInvariant) Then
                sTempArray(0) = oPointToInsert.ArrayData(0) + AdditionalOffset

            ElseIf (Trim(ActualFaceSide).ToUpperInvariant = "D".ToUpperInvariant) Then
                sTempArray(1) = oPointToInsert.ArrayData(1) + AdditionalOffset

            ElseIf (Trim(ActualFaceSide).ToUpperInvariant = "E".ToUpperInvariant) Then
                sTempArray(1) = oPointToInsert.ArrayData(1) - AdditionalOffset

            ElseIf (Trim(ActualFaceSide).ToUpperInvariant = "F".ToUpperInvariant) Then
                sTempArray(1) = oPointToInsert.ArrayData(1) + AdditionalOffset

            End If

            sTempArray(3) = oInverseNormalVector.ArrayData(0)
            sTempArray(4) = oInverseNormalVector.ArrayData(1)
            sTempArray(5) = oInverseNormalVector.ArrayData(2)
            ' The array follows the ray layout: point, direction, then the ray radius.
            sTempArray(6) = AxialOffset


            ' The selection is cleared so the face read back after the ray is the one the ray
            ' selected.
            swPartDoc.ClearSelection2(True)
            Dim isRayHit As Boolean = swPartDoc.MultiSelectByRay(sTempArray, 2, True)
            Dim swSelMgr As SolidWorks.Interop.sldworks.SelectionMgr = CType(swPartDoc.SelectionManager, SolidWorks.Interop.sldworks.SelectionMgr)
            Dim oTmpFace As SolidWorks.Interop.sldworks.Face2 = Nothing
            Dim oTmpFeature As SolidWorks.Interop.sldworks.Feature = Nothing

            If isRayHit = True Then
                If swSelMgr.GetSelectedObjectCount > 0 Then
                    ' GetSelectedObject5 is 1-based, so passing the count returns the last
                    ' selected object.
                    oTmpFace = CType(swSelMgr.GetSelectedObject5(swSelMgr.GetSelectedObjectCount), SolidWorks.Interop.sldworks.Face2)

                    If oTmpFace IsNot Nothing Then
                        oTmpFeature = CType(oTmpFace.GetFeature, SolidWorks.Interop.sldworks.Feature)
                    End If

                End If

                If Not (oTmpFeature Is Nothing) Then
                    If (oTmpFeature.GetTypeName().ToUpperInvariant = "Extrusion".ToUpperInvariant Or oTmpFeature.GetTypeName().ToUpperInvariant = "Cut".ToUpperInvariant) Then

                        If oTmpFeature.GetTypeName().ToUpperInvariant = "Cut".ToUpperInvariant Then

                            Dim oLayoutVariable As New VESTReadCavityData985.Extensions.classes.LayoutVariables(Nothing, Nothing)
                            ' A Cut that is a stamping does not represent the part's thickness, so
                            ' the depth is left as it was.
                            If (oLayoutVariable.IsStamping(oTmpFeature) = False) Then

                            Else
                                Exit Sub
                            End If
                        Else
                        End If

                    Else
                        Exit Sub
                    End If

                End If

                ' The distance from the insertion point to the nearest point on the hit face gives
                ' the thickness, converted into document units.
                Dim GreatestCirclePt As SolidWorks.Interop.sldworks.MathPoint = GetNearestPointOnFace(swMathUtils, oTmpFace, oPointToInsert.ArrayData(0), oPointToInsert.ArrayData(1), oPointToInsert.ArrayData(2))

                Dim GreatestCircleDepthTemp As Double = GetDistanceBetweenPoints(oPointToInsert, GreatestCirclePt)

                GreatestCircleDepthTemp = objUtility.GetValueFromInternalUnit(GreatestCircleDepthTemp, lengthUnit)

                ' For example, a converted distance of 30 in an MM document sets the depth to 15 +
                ' 0.01 = 15.01.
                GreatestCircleDepth = (GreatestCircleDepthTemp / 2) + RadialOffsetAgainstFP

            End If 'end of "If isRayHit = True Then" for ray hit check 

            'SetCircleDepth in actual possible manner
            oCavStructure.SetCircleDepth(GreatestCircleIndex, CStr(GreatestCircleDepth))

        End If 'end of  If oCavStructure.CavityType.Trim = "BH" Then


    End Sub
#End Region

End Class
