Imports IxmeMex
Imports System.IO
Imports VestLocalization


''' <summary>
''' Modal picker whose result is handed back through butOK.Tag. In MDTools mode the Tag holds the
''' chosen cavity's step-0 diameter; otherwise it holds the cavity name.
''' </summary>
Public Class CavNmForOrifice
    Dim UserName As String
    Dim Password As String
    ''' <summary>
    ''' Passed to every CavityLibrary constructor, so the library is opened with this length unit.
    ''' </summary>
    Dim LengthUnit As String
    ''' <summary>
    ''' When False, Load and the library-change handler skip the library, so both lists stay empty.
    ''' </summary>
    Dim MDToolsMode As Boolean
    ''' <summary>
    ''' When True, every library and cavity query uses type "BH" with port quantity 0 and the dialog
    ''' title changes to the mounting-hole text. Otherwise the queries use "CV" with port quantity
    ''' 2.
    ''' </summary>
    Dim IsBoltHoleLibraries As Boolean
    Const msgboxCaption = "Export To MDTools"
    ''' <summary>
    ''' Shared across all instances. SetResourceManager must be called before any instance is built,
    ''' because the constructor and every message here use it.
    ''' </summary>
    Private Shared resManager As ResManager

    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        resManager = oResourceManager
    End Sub

    Public Sub New(ByVal user As String, ByVal passw As String, ByVal aLengthUnit As String _
                   , ByVal aMDToolsMode As Boolean, ByVal aIsBoltHoleLibraries As Boolean)

        UserName = user
        Password = passw
        LengthUnit = aLengthUnit
        MDToolsMode = aMDToolsMode
        IsBoltHoleLibraries = aIsBoltHoleLibraries
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Runs after InitializeComponent so that the controls it localizes already exist.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
        ' Add any initialization after the InitializeComponent() call.

    End Sub


    ''' <summary>
    ''' Fills the library combo. Each handler opens its own CavityLibrary and closes it in Finally,
    ''' so no connection is held between events.
    ''' </summary>
    Private Sub CavNmForOrifice_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Cursor = Cursors.WaitCursor
        CavitiesLstbx.Items.Clear()
        PlugPortCmboBx.Items.Clear()

        If MDToolsMode = True Then

            LabelLib.Text = resManager.GetString("Library")

            Dim fileReader As String
            Dim oUtility As New HyDrawCAD2024_Utility.CUtility
            fileReader = oUtility.MDToolLibraryPath
            oUtility = Nothing

            Dim oCavityLibrary As CavityLibrary

            Try
                oCavityLibrary = New CavityLibrary(fileReader, LengthUnit)

            Catch ex As FileNotFoundException
                MsgBox(resManager.GetString("MdtoolsCavityLibraryCouldNotBeOpenedPleaseCheckTheLibraryExistsAtSpecifiedLibraryPath"), , msgboxCaption)
                Cursor = Cursors.Default
                oCavityLibrary = Nothing
                Exit Sub
            Catch ex As Exception
                MsgBox(resManager.GetString("MdtoolsCavityLibraryCouldNotBeOpenedPleaseCheckTheLibraryExistsAtSpecifiedLibraryPath"), , msgboxCaption)
                Cursor = Cursors.Default
                oCavityLibrary = Nothing
                Exit Sub
            End Try

            Try
                ' Starts at 2 for orifice cavities; the bolt-hole branch resets it to 0.
                Dim portquantity As Integer = 2
                Dim LibraryNames(0) As String
                If IsBoltHoleLibraries Then
                    portquantity = 0
                    LibraryNames = oCavityLibrary.GetLibraries(False, portquantity, False, "BH")
                    Me.Text = resManager.GetString("AssignMountingHoleCavity")
                Else
                    LibraryNames = oCavityLibrary.GetLibraries(False, portquantity, True, "CV")
                    Me.Text = resManager.GetString("AssignOrificeCavity")
                End If

                ' Sorted is set before adding, so index 0 is the alphabetically first library
                ' name.
                PlugPortCmboBx.Sorted = True
                For i As Integer = 0 To LibraryNames.Length - 1
                    PlugPortCmboBx.Items.Add(LibraryNames(i))
                Next
                ' When no library names come back, Items.Item(0) throws and the catch below shows
                ' the "unable to find" message instead.
                PlugPortCmboBx.Text = PlugPortCmboBx.Items.Item(0)
            Catch ex As Exception
                MsgBox(resManager.GetString("UnableToFindTwoPortCavitiesForOrificesFromMdtoolsLibrary"), , msgboxCaption)
            Finally
                ' Closes the connection whether listing succeeded or failed. A failed open already
                ' left through Exit Sub with oCavityLibrary set to Nothing.
                If oCavityLibrary IsNot Nothing Then
                    oCavityLibrary.CloseConn()
                    oCavityLibrary = Nothing
                End If
            End Try
        End If
        Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Rebuilds the cavity list for the newly chosen library using a fresh connection. The clear
    ''' comes first, so a failure leaves the list empty and not stale.
    ''' </summary>
    Private Sub PlugPortCmboBx_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PlugPortCmboBx.SelectedIndexChanged
        CavitiesLstbx.Items.Clear()
        Cursor = Cursors.WaitCursor
        If MDToolsMode = True Then

            Dim oCavityLibrary As CavityLibrary = Nothing

            Try
                Dim fileReader As String
                Dim oUtility As New HyDrawCAD2024_Utility.CUtility
                fileReader = oUtility.MDToolLibraryPath
                oUtility = Nothing
                Try
                    oCavityLibrary = New CavityLibrary(fileReader, LengthUnit)
                Catch ex As FileNotFoundException
                    MsgBox(resManager.GetString("MdtoolsCavityLibraryCouldNotBeOpenedPleaseCheckTheLibraryExistsAtSpecifiedLibraryPath"), , msgboxCaption)
                    Cursor = Cursors.Default
                    oCavityLibrary = Nothing
                    Exit Sub
                Catch ex As Exception
                    MsgBox(resManager.GetString("MdtoolsCavityLibraryCouldNotBeOpenedPleaseCheckTheLibraryExistsAtSpecifiedLibraryPath"), , msgboxCaption)
                    Cursor = Cursors.Default
                    oCavityLibrary = Nothing
                    Exit Sub
                End Try

                Dim portquantity As Integer = 2
                Dim LibraryNames(0) As String
                Dim selectedLibrary As String = ""
                ' SelectedItem is one of the strings added in Load, so it is used directly as the
                ' library name.
                selectedLibrary = PlugPortCmboBx.SelectedItem
                If IsBoltHoleLibraries Then
                    portquantity = 0
                    LibraryNames = oCavityLibrary.GetCavitiesInALibrary(selectedLibrary, False, portquantity, False, "BH")
                Else
                    LibraryNames = oCavityLibrary.GetCavitiesInALibrary(selectedLibrary, False, portquantity, True, "CV")
                End If


                CavitiesLstbx.Sorted = True
                For i As Integer = 0 To LibraryNames.Length - 1
                    CavitiesLstbx.Items.Add(LibraryNames(i))
                Next
                ' An empty library makes Items.Item(0) throw, which shows the message and leaves
                ' the list empty.
                CavitiesLstbx.Text = CavitiesLstbx.Items.Item(0)
            Catch ex As Exception
                MsgBox(resManager.GetString("UnableToFindTwoPortCavitiesForOrificesFromMdtoolsLibrary"), , msgboxCaption)
            Finally
                If oCavityLibrary IsNot Nothing Then
                    oCavityLibrary.CloseConn()
                    oCavityLibrary = Nothing
                End If
            End Try
        End If
        Cursor = Cursors.Default
    End Sub

    Private Sub CavitiesLstbx_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CavitiesLstbx.SelectedIndexChanged
    End Sub

    ''' <summary>
    ''' Because butOK.DialogResult is OK, the form closes after this handler unless DialogResult is
    ''' set back to None, as the Else branch does.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butOK.Click
        Cursor = Cursors.WaitCursor
        If CavitiesLstbx.SelectedItem <> Nothing Then
            Dim TwoPortLib As String
            Dim TwoPortCavityName As String
            Try
                TwoPortLib = CavitiesLstbx.SelectedItem
            Catch ex As System.NullReferenceException
                Cursor = Cursors.Default
                CavNmForOrifice_Load(sender, e)
                Exit Sub
            End Try
            TwoPortCavityName = CavitiesLstbx.SelectedItem
            If MDToolsMode = True Then

                Dim oCavityLibrary As CavityLibrary = Nothing
                Try
                    Dim fileReader As String
                    Dim oUtility As New HyDrawCAD2024_Utility.CUtility
                    fileReader = oUtility.MDToolLibraryPath
                    oUtility = Nothing
                    Try
                        oCavityLibrary = New CavityLibrary(fileReader, LengthUnit)
                    Catch ex As FileNotFoundException
                        MsgBox(resManager.GetString("MdtoolsCavityLibraryCouldNotBeOpenedPleaseCheckTheLibraryExistsAtSpecifiedLibraryPath"), , msgboxCaption)
                        Cursor = Cursors.Default
                        oCavityLibrary = Nothing
                        Exit Sub
                    Catch ex As Exception
                        MsgBox(resManager.GetString("MdtoolsCavityLibraryCouldNotBeOpenedPleaseCheckTheLibraryExistsAtSpecifiedLibraryPath"), , msgboxCaption)
                        Cursor = Cursors.Default
                        oCavityLibrary = Nothing
                        Exit Sub
                    End Try

                    ' Replaces the cavity name with its first-step diameter from the library.
                    ' Outside MDTools mode the name itself is returned.
                    TwoPortLib = oCavityLibrary.GetStep0Dia(TwoPortCavityName)
                Catch ex As Exception
                    ' Reports the failure, then reruns the Load handler, which clears both lists
                    ' and fills them again from the library.
                    PublicFunctions.ProcessServiceException(ex)
                    Cursor = Cursors.Default
                    Me.DialogResult = Windows.Forms.DialogResult.None
                    CavNmForOrifice_Load(sender, e)
                    Exit Sub
                Finally
                    If oCavityLibrary IsNot Nothing Then
                        oCavityLibrary.CloseConn()
                        oCavityLibrary = Nothing
                    End If
                End Try
            End If
            ' The caller reads the result from this Tag after ShowDialog returns.
            butOK.Tag = TwoPortLib
        Else
            MsgBox(resManager.GetString("SelectCavityName"), , msgboxCaption)
            Cursor = Cursors.Default
            ' Cancels the close that butOK's DialogResult would otherwise cause, so the user can
            ' still pick a cavity.
            Me.DialogResult = Windows.Forms.DialogResult.None
        End If
    End Sub

    Private Sub CavNmForOrifice_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Runs on Shown, after StartPosition has centered the form, so the utility's placement
        ' takes effect last.
        HyDrawCAD2024_Utility.CUtility.GetFormLocationAsPerScreen(Me)
    End Sub
End Class
