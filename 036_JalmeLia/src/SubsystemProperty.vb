Imports HyDrawCAD2024_Utility.CUtility

''' <summary>
''' Lists one application's subsystem properties for a single pick, dropping rows named Manufacturer
''' or Model Code and the two property IDs given to the constructor, then adding a localized None
''' row with ID 0. SetResourceManager must run before any instance is built, because the constructor
''' reads the shared resource manager. On load the table is filtered and bound with PropertyID as
''' the value. The data interface object lives for the whole form and is disposed on close.
''' </summary>
Public Class SubsystemProperty
    ''' <summary>
    ''' Property IDs already chosen elsewhere; the load step removes rows whose PropertyID text
    ''' equals either one.
    ''' </summary>
    Private Param1 As Integer
    Private Param2 As Integer
    Private mvarApplication As String

    Private oSubSystem As New TalvaBex.Subsystems
    Shared resManager As VestLocalization.ResManager
    Dim MsgCaption As String

    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        resManager = oResourceManager
    End Sub

    Public Sub New(ByVal Application As String, firstParamID As Integer, secondParamID As Integer)
        InitializeComponent()
        Param1 = firstParamID
        Param2 = secondParamID
        mvarApplication = Application
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
        MsgCaption = resManager.GetString("HyDrawLibraryExplorer")
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        If ListBoxProperty.SelectedItems.Count = 0 Then
            ' The dialog stays open, so OK only succeeds after an explicit pick.
            MsgBox(resManager.GetString("SelectItemInList"), MsgBoxStyle.ApplicationModal, MsgCaption)
        Else
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub StackProperty_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        oSubSystem.Dispose()
        oSubSystem = Nothing
        Me.Finalize()
    End Sub

    Private Sub StackProperty_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ListBoxProperty.Items.Clear()
        Try
            Dim oDataTable As DataTable = oSubSystem.GetProperties(mvarApplication)
            Dim oDataRow As DataRow

            ' The loop runs backward so RemoveAt never shifts rows still to be visited: removing
            ' row 3 of 5 leaves rows 0 to 2 where they were.
            For J As Integer = oDataTable.Rows.Count - 1 To 0 Step -1
                Select Case oDataTable.Rows(J).Item("DisplayName").ToString
                    Case "Manufacturer"
                        oDataTable.Rows.RemoveAt(J)
                        ' Row J is gone, so the ID check below must be skipped; Rows(J) would now
                        ' be another row or out of range.
                        Continue For
                    Case "Model Code"
                        oDataTable.Rows.RemoveAt(J)
                        Continue For
                    Case Else
                End Select

                Dim dI As String = oDataTable.Rows(J).Item("PropertyID").ToString
                ' IDs are compared as text, so ID 5 matches "5".
                If dI = CStr(Param1) Then
                    oDataTable.Rows.RemoveAt(J)
                ElseIf dI = CStr(Param2) Then
                    oDataTable.Rows.RemoveAt(J)
                End If
            Next J

            oDataRow = oDataTable.NewRow
            oDataRow.Item("DisplayName") = resManager.GetString("None")
            oDataRow.Item("PropertyID") = "0"
            oDataTable.Rows.Add(oDataRow)

            ListBoxProperty.DataSource = oDataTable
            ListBoxProperty.DisplayMember = "DisplayName"
            ListBoxProperty.ValueMember = "PropertyID"

            ' Binding selects the first row by default; clearing it makes OK require a real
            ' choice.
            ListBoxProperty.SelectedItem = Nothing

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.ApplicationModal, MsgCaption)
        End Try
    End Sub

    Private Sub SubsystemProperty_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        GetFormLocationAsPerScreen(Me)
    End Sub

End Class
