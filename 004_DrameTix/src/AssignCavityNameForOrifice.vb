Imports VestLocalization
''' <summary>
''' Lets the user pick a library and then a cavity from the local cavity library, and on OK stores
''' the chosen cavity's step-0 diameter in OKBtn.Tag for the caller to read after the dialog closes.
''' Load calls loadForm to fill LibNmList, and selecting a library fills CavityList. Every step
''' opens its own CavityLibrary at CUtility.MDToolLibraryPath and closes it before returning. The
''' library queries run only when MDToolsMode is True. The shared resManager must be set through
''' SetResourceManager before the constructor runs, because the constructor and every message read
''' it.
''' </summary>
Public Class AssignCavityNameForOrifice
    Dim UserName As String
    Dim Password As String
    Dim NoOfPorts As Integer
    ''' <summary>
    ''' Stays 0 in this code and is passed as the first argument to every GetLibraries and
    ''' GetCavitiesInALibrary call.
    ''' </summary>
    Dim IsFootPrint As Integer = 0
    ''' <summary>
    ''' Changed only by the two radio buttons; when True, the cavity lookup asks for port count -1
    ''' unless NoOfPorts is 1.
    ''' </summary>
    Dim AllLibrariesSelected As Boolean = False
    Dim LengthUnit As String
    Dim MDToolsMode As Boolean
    Const msgboxCaption As String = "QuickManifolds"
    ''' <summary>
    ''' Shared by all instances, so one SetResourceManager call serves every dialog; left unset, New
    ''' fails at UpdateFromResourceFile.
    ''' </summary>
    Private Shared resManager As ResManager

    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
        AssignCavityNameForOrifice.resManager = oResourceManager
    End Sub

    ''' <summary>
    ''' NumPorts becomes the port filter for the library and cavity queries; aLengthUnit (default
    ''' "Inch") is handed to each CavityLibrary that is opened.
    ''' </summary>
    Public Sub New(ByVal NumPorts As Integer, ByVal userNamee As String, ByVal passwordd As String, _
                   Optional ByVal aLengthUnit As String = "Inch", Optional ByVal aMDToolsMode As Boolean = False)
        UserName = userNamee
        Password = passwordd
        NoOfPorts = NumPorts
        MDToolsMode = aMDToolsMode
        LengthUnit = aLengthUnit
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

        Me.SplitContainer1.Panel1Collapsed = True
        ' Runs after InitializeComponent so the controls it re-labels already exist.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
    End Sub

    ''' <summary>
    ''' The NoOfPorts parameter hides the field of the same name, so the queries below use whatever
    ''' the caller passes, which is 1 when ChkShowAll fires.
    ''' </summary>
    Private Sub loadForm(ByVal NoOfPorts As Integer, ByVal AllLibraries As Boolean, _
                    ByVal UserName As String, ByVal Password As String)
        ' Cleared first so that each reload replaces the list rather than appending to it.
        Me.LibNmList.Items.Clear()
        ' Overwrites the designer's solenoid note each time the lists are loaded.
        Me.Label2.Text = resManager.GetString("NoteSpotFaceFootprintEnvelopeWillBeAssignedAsDefaultOutline")
        Me.Cursor = Cursors.WaitCursor


        Dim aCavityLibObj As GarsaVan.CavityLibrary = Nothing

        Dim NoCollection As New System.ComponentModel.BindingList(Of String)
        Dim Libraries, ShowAllLibraries As String()
        If MDToolsMode = False Then
        Else
            Dim aUtility As New HyDrawCAD2024_Utility.CUtility
            Dim aLibPath As String = aUtility.MDToolLibraryPath
            aUtility = Nothing
            Try
                ' If the library cannot be opened, the user is told, the cursor is restored and
                ' the method returns with LibNmList left empty.
                aCavityLibObj = New GarsaVan.CavityLibrary(aLibPath, LengthUnit)
            Catch ex As IO.FileNotFoundException
                MsgBox(resManager.GetString("MdtoolsCavityLibraryCouldNotBeOpenedPleaseCheckTheLibraryExistsAtSpecifiedLibraryPath"), MsgBoxStyle.OkOnly, msgboxCaption)
                Me.Cursor = Cursors.Default
                aCavityLibObj = Nothing
                Exit Sub
            Catch ex As Exception
                MsgBox(resManager.GetString("MdtoolsCavityLibraryCouldNotBeOpenedPleaseCheckTheLibraryExistsAtSpecifiedLibraryPath"), MsgBoxStyle.OkOnly, msgboxCaption)
                Me.Cursor = Cursors.Default
                aCavityLibObj = Nothing
                Exit Sub
            End Try
        End If

        If MDToolsMode = False Then
            Try
            Catch ex As System.ServiceModel.EndpointNotFoundException
                MsgBox(resManager.GetString("UnableToConnectToQuickManifoldsServer"), MsgBoxStyle.OkOnly, msgboxCaption)
                Me.Cursor = Cursors.Default
                Exit Sub
            Catch ex As System.ServiceModel.CommunicationObjectFaultedException
                MsgBox(resManager.GetString("UnableToConnectToQuickManifoldsServer"), MsgBoxStyle.OkOnly, msgboxCaption)
                Me.Cursor = Cursors.Default
                Exit Sub
            End Try
        Else
            ' Example: with NoOfPorts 3 and the box unchecked, only GetLibraries(0, 3, False,
            ' "CV") is listed.
            Try
                Libraries = aCavityLibObj.GetLibraries(IsFootPrint, NoOfPorts, False, "CV")
                If Me.ChkShowAll.Checked = True Then
                    ' Example: when the box is checked and loadForm is called with 1, the port-1
                    ' libraries and the port-2 libraries (last argument True) are both added to the
                    ' list.
                    ShowAllLibraries = aCavityLibObj.GetLibraries(IsFootPrint, 2, True, "CV")
                End If
            Catch ex As Exception
                PublicFunctions.ProcessServiceException(ex)
                aCavityLibObj.CloseConn()
                Me.Cursor = Cursors.Default
                Exit Sub
            End Try
        End If

        ' Keeps the merged entries from both queries in alphabetical order.
        Me.LibNmList.Sorted = True
        If MDToolsMode = False Then
            For index = 0 To NoCollection.Count - 1
                Try
                    Me.LibNmList.Items.Add(NoCollection.Item(index).ToString)
                Catch ex As Exception
                End Try
            Next
        Else
            For index = 0 To Libraries.Length - 1
                Me.LibNmList.Items.Add(Libraries(index).ToString)
            Next
            If ShowAllLibraries Is Nothing Then
            Else
                For index = 0 To ShowAllLibraries.Length - 1
                    Me.LibNmList.Items.Add(ShowAllLibraries(index).ToString)
                Next
            End If
        End If
        If aCavityLibObj Is Nothing Then
        Else
            ' Closes the connection opened above; nothing later in this method uses it.
            aCavityLibObj.CloseConn()
            aCavityLibObj = Nothing
        End If
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Rebuilds CavityList for the newly selected library using a fresh CavityLibrary connection.
    ''' </summary>
    Private Sub LibNmList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LibNmList.SelectedIndexChanged
        Me.CavityList.Items.Clear()
        Dim aSeledLibName As String
        Try
            ' SelectedItem is Nothing when there is no selection, for example after the list is
            ' cleared, so ToString throws; the catch treats that as "nothing selected".
            aSeledLibName = Me.LibNmList.SelectedItem.ToString
        Catch exx As Exception
            aSeledLibName = Nothing
        End Try

        If aSeledLibName Is Nothing Then
            Me.Cursor = Cursors.Default
            Exit Sub
        End If

        Me.Cursor = Cursors.WaitCursor

        If MDToolsMode = False Then
        Else
            Dim aUtility As New HyDrawCAD2024_Utility.CUtility
            Dim aLibPath As String = aUtility.MDToolLibraryPath
            aUtility = Nothing
            Dim aCavityLibObj As GarsaVan.CavityLibrary
            Try
                aCavityLibObj = New GarsaVan.CavityLibrary(aLibPath, LengthUnit)
            Catch ex As IO.FileNotFoundException
                MsgBox(resManager.GetString("MdtoolsCavityLibraryCouldNotBeOpenedPleaseCheckTheLibraryExistsAtSpecifiedLibraryPath"), MsgBoxStyle.OkOnly, msgboxCaption)
                Me.Cursor = Cursors.Default
                aCavityLibObj = Nothing
                Exit Sub
            Catch ex As Exception
                MsgBox(resManager.GetString("MdtoolsCavityLibraryCouldNotBeOpenedPleaseCheckTheLibraryExistsAtSpecifiedLibraryPath"), MsgBoxStyle.OkOnly, msgboxCaption)
                Me.Cursor = Cursors.Default
                aCavityLibObj = Nothing
                Exit Sub
            End Try
            Dim Libraries(0) As String
            ' With all libraries chosen, a single-port orifice still filters by 1, while any other
            ' count uses -1.
            Try
                If AllLibrariesSelected = True Then
                    If NoOfPorts = 1 Then
                        Libraries = aCavityLibObj.GetCavitiesInALibrary(Me.LibNmList.SelectedItem.ToString, IsFootPrint, NoOfPorts, True, "CV")
                    Else
                        Libraries = aCavityLibObj.GetCavitiesInALibrary(Me.LibNmList.SelectedItem.ToString, IsFootPrint, -1, True, "CV")
                    End If
                Else
                    Libraries = aCavityLibObj.GetCavitiesInALibrary(Me.LibNmList.SelectedItem.ToString, IsFootPrint, NoOfPorts, True, "CV")
                    ' If the port-filtered query returns an array whose first entry is Nothing, it is
                    ' retried with 2. For example, NoOfPorts 3 with no 3-port cavities lists the
                    ' 2-port cavities instead.
                    If Libraries(0) Is Nothing Then
                        Libraries = aCavityLibObj.GetCavitiesInALibrary(Me.LibNmList.SelectedItem.ToString, IsFootPrint, 2, True, "CV")
                    End If
                End If
            Catch ex As Exception
                PublicFunctions.ProcessServiceException(ex)
                aCavityLibObj.CloseConn()
                Me.Cursor = Cursors.Default
                Exit Sub
            End Try

            ' Every returned entry is added, so the list shows whatever the last query produced.
            For index = 0 To Libraries.Length - 1
                Me.CavityList.Items.Add(Libraries(index))
            Next
            If aCavityLibObj Is Nothing Then
            Else
                aCavityLibObj.CloseConn()
                aCavityLibObj = Nothing
            End If
        End If

        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' OKBtn has DialogResult OK, so the form closes after this handler unless DialogResult is
    ''' reset to None.
    ''' </summary>
    Private Sub OKBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKBtn.Click
        ' Both a library and a cavity must be selected before anything is looked up.
        If Me.LibNmList.SelectedItem <> Nothing And Me.CavityList.SelectedItem <> Nothing Then
            Dim aCavityname As String = Nothing
            Try
                aCavityname = CType(Me.CavityList.SelectedItem, String)
            Catch ex As NullReferenceException
                Me.Cursor = Cursors.Default
                ' Reloads the library list rather than leaving the dialog in a half-filled state.
                Me.AssignCavityname_Load(sender, e)
                Exit Sub
            End Try
            ' The selected cavity name is the key passed to GetStep0Dia.
            Dim aCavityCameoName As String = CType(Me.CavityList.SelectedItem, String)
            If MDToolsMode = False Then
            Else
                Dim aCavityLibObj As GarsaVan.CavityLibrary = Nothing
                Try
                    Dim aUtility As New HyDrawCAD2024_Utility.CUtility
                    Dim aLibPath As String = aUtility.MDToolLibraryPath
                    aUtility = Nothing
                    Try
                        aCavityLibObj = New GarsaVan.CavityLibrary(aLibPath, LengthUnit)
                    Catch ex As IO.FileNotFoundException
                        MsgBox(resManager.GetString("MdtoolsCavityLibraryCouldNotBeOpenedPleaseCheckTheLibraryExistsAtSpecifiedLibraryPath"), MsgBoxStyle.OkOnly, msgboxCaption)
                        Me.Cursor = Cursors.Default
                        aCavityLibObj = Nothing
                        Me.DialogResult = Windows.Forms.DialogResult.None
                        Exit Sub
                    Catch ex As Exception
                        MsgBox(resManager.GetString("MdtoolsCavityLibraryCouldNotBeOpenedPleaseCheckTheLibraryExistsAtSpecifiedLibraryPath"), MsgBoxStyle.OkOnly, msgboxCaption)
                        Me.Cursor = Cursors.Default
                        aCavityLibObj = Nothing
                        Me.DialogResult = Windows.Forms.DialogResult.None
                        Exit Sub
                    End Try
                    ' aCavityname is replaced by the step-0 diameter string, and that value is
                    ' what ends up in the Tag.
                    aCavityname = aCavityLibObj.GetStep0Dia(aCavityCameoName)
                Catch ex As Exception
                    ' Any failure during the lookup is passed to ProcessServiceException, and then
                    ' the lists are reloaded.
                    PublicFunctions.ProcessServiceException(ex)
                    Me.Cursor = Cursors.Default
                    Me.AssignCavityname_Load(sender, e)
                    Me.DialogResult = Windows.Forms.DialogResult.None
                    Exit Sub
                Finally
                    ' The Finally block closes the connection on every path, including the Exit
                    ' Sub above.
                    If aCavityLibObj Is Nothing Then
                    Else
                        aCavityLibObj.CloseConn()
                        aCavityLibObj = Nothing
                    End If
                End Try
            End If
            ' The caller reads the result here: the diameter in MDToolsMode, otherwise the
            ' selected cavity name.
            Me.OKBtn.Tag = aCavityname
        Else
            MsgBox(resManager.GetString("SelectCavityName"), MsgBoxStyle.OkOnly, msgboxCaption)
            ' Resetting to None stops OKBtn's DialogResult from closing the form, so the user can
            ' still choose.
            Me.DialogResult = Windows.Forms.DialogResult.None
            Exit Sub
        End If
    End Sub

    Private Sub AssignCavityname_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If MDToolsMode = False Then
            ' The show-all option exists only for the local library, so it is hidden otherwise.
            ChkShowAll.Visible = False
        Else
            ChkShowAll.Visible = True
        End If

        loadForm(Me.NoOfPorts, Me.AllLibrariesSelected, Me.UserName, Me.Password)

        ' A single library is selected automatically, which fires SelectedIndexChanged and fills
        ' CavityList right away.
        If Me.LibNmList.Items.Count = 1 Then
            Try
                Me.LibNmList.SelectedItem = Me.LibNmList.Items.Item(0)
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Both radio buttons are hidden in the designer; if one is checked from code, this handler
    ''' sets the flag and reloads.
    ''' </summary>
    Private Sub AllLibrariesRdBtn_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AllLibrariesRdBtn.CheckedChanged
        If Me.AllLibrariesRdBtn.Checked = True Then
            AllLibrariesSelected = True
            loadForm(Me.NoOfPorts, Me.AllLibrariesSelected, Me.UserName, Me.Password)
        Else
            AllLibrariesSelected = False
            ' Unchecking only empties both lists; the other radio button's handler reloads them.
            Me.LibNmList.Items.Clear()
            Me.CavityList.Items.Clear()
        End If
    End Sub

    Private Sub LibRdBtn_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LibRdBtn.CheckedChanged
        If Me.LibRdBtn.Checked = True Then
            AllLibrariesSelected = False
            loadForm(Me.NoOfPorts, Me.AllLibrariesSelected, Me.UserName, Me.Password)
        Else
            Me.LibNmList.Items.Clear()
            Me.CavityList.Items.Clear()
        End If
    End Sub

    Private Sub AssignCavityNameForOrifice_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Run on Shown, after the form has its final size, so the helper can place it on the
        ' screen.
        HyDrawCAD2024_Utility.CUtility.GetFormLocationAsPerScreen(Me)
    End Sub

    ''' <summary>
    ''' Always passes 1 as the port count, not NoOfPorts. Checked lists port-1 plus port-2
    ''' libraries; unchecked lists port-1 libraries only.
    ''' </summary>
    Private Sub ChkShowAll_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkShowAll.CheckedChanged
        loadForm(1, Me.AllLibrariesSelected, Me.UserName, Me.Password)
    End Sub
End Class
