Imports Autodesk.AutoCAD.Colors
Imports TalvaBex.DataLayer
Imports TalvaBex
Imports HyDraw.HyConst
Imports VestLocalization
Namespace Global.HyDrawCAD_PropertyManager

Public Class SelectCavity

    ''' <summary>
    ''' Data access object created on Load and disposed on FormClosed, so it is valid only while the
    ''' form is open.
    ''' </summary>
    Private mvarComdata As ComponentData
    ''' <summary>
    ''' Filled only when OK is clicked; it stays Nothing after Cancel.
    ''' </summary>
    Private mvarItemSelected As String

    Private Shared resManager As VestLocalization.ResManager
    ''' <summary>
    ''' Must be called before New, because the constructor localizes the controls through this
    ''' shared field.
    ''' </summary>
    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        resManager = oResourceManager
    End Sub

    Public ReadOnly Property SelectedItem() As String
        Get
            SelectedItem = mvarItemSelected
        End Get
    End Property

#Region "Event"

    ''' <summary>
    ''' Pairs with Load; the field is cleared after disposal so the closed form holds no data access
    ''' object.
    ''' </summary>
    Private Sub SelectCavity_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        mvarComdata.Dispose()
        mvarComdata = Nothing
    End Sub

    Private Sub SelectCavity_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        mvarComdata = New ComponentData

        ' Filling the categories selects the "all" entry, which raises SelectedIndexChanged and
        ' fills the cavity list as well.
        PopulateCategoryList()
    End Sub

#End Region


    Private Sub populateCavityList()

        Dim loc_dt As DataTable
        Dim loc_stremote As String

        lsbValues.Items.Clear()

        ' The localized "all" entry means no category filter, so an empty category is passed and
        ' the name box is disabled.
        If cmbCategory.SelectedItem <> resManager.GetString("AllCategories") Then
            loc_stremote = cmbCategory.Text
            txtCavityName.Enabled = True
        Else
            txtCavityName.Enabled = False
            loc_stremote = String.Empty
        End If

        ' An empty second argument is passed, and each returned row's CavityName is listed; the
        ' list is sorted, so the order may differ from the query's order.
        loc_dt = mvarComdata.GetCavities(loc_stremote, String.Empty)

        If Not loc_dt Is Nothing Then
            If loc_dt.Rows.Count > 0 Then
                For i As Integer = 0 To loc_dt.Rows.Count - 1
                    lsbValues.Items.Add(loc_dt.Rows(i)("CavityName").ToString)
                Next
            End If
            loc_dt = Nothing
        End If

    End Sub

    Private Sub PopulateCategoryList()

        Try

            ' Category rows are added after the "all" entry, but the combo box is sorted, so that
            ' entry takes its alphabetical place instead of staying first.
            Dim loc_dt As DataTable = mvarComdata.GetCavitiesDefinedBy()

            cmbCategory.Items.Clear()

            cmbCategory.Items.Add(resManager.GetString("AllCategories"))


            For i As Integer = 0 To loc_dt.Rows.Count - 1
                cmbCategory.Items.Add(loc_dt.Rows(i)("Category"))
            Next

            ' Holds once the "all" entry is in the list; if the query throws, the error is
            ' reported and no selection is made.
            If cmbCategory.Items.Count > 0 Then
                cmbCategory.SelectedItem = resManager.GetString("AllCategories")
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message, Me.Text, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        End Try

    End Sub

#Region "Events"


    Private Sub cmbCategory_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbCategory.SelectedIndexChanged
        populateCavityList()
    End Sub

    Private Sub butOK_Click(sender As Object, e As EventArgs) Handles butOK.Click

        ' Reads the list control's text, which is the cavity name currently shown in it.
        mvarItemSelected = lsbValues.Text
        DialogResult = Windows.Forms.DialogResult.OK

        Me.Close()

    End Sub

    Private Sub txtCavityName_TextChanged(sender As Object, e As EventArgs) Handles txtCavityName.TextChanged
        ' Add New is enabled only when the name contains non-space characters.
        If txtCavityName.Text.Trim <> String.Empty Then
            butAddNew.Enabled = True
        Else
            butAddNew.Enabled = False
        End If
    End Sub


    Private Sub lsbValues_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lsbValues.SelectedIndexChanged

        ' OK stays disabled until a list entry is selected.
        If lsbValues.SelectedItem Is Nothing Then
            butOK.Enabled = False
        Else
            butOK.Enabled = True
        End If

    End Sub

#End Region


    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)

    End Sub
End Class
End Namespace
