Imports System.Windows.Forms
Public Class ShowAllProperties
    ''' <summary>
    ''' Shared across instances, so SetResource swaps the manager for every dialog constructed
    ''' afterwards, and the constructor localizes controls and caption with whichever manager is
    ''' current.
    ''' </summary>
    Private Shared ResManager As New VestLocalization.ResManager
    Private ModelProps As DataTable
    Private selColumns() As oPropertyy
    ''' <summary>
    ''' Only stores the table and the current selections; binding and pre-checking wait until Load.
    ''' </summary>
    Public Sub New(ByVal MdlProps As DataTable, ByVal oDisPropertyy() As oPropertyy)
        InitializeComponent()          '此為必要呼叫。
        ResManager.UpdateFromResourceFile(Me.Controls, Me.Text)
        ModelProps = MdlProps
        selColumns = oDisPropertyy
        '在 InitializeComponent() 呼叫之後加入任何初始設定。
    End Sub
    Public Shared Sub SetResource(ByVal oresmanager As VestLocalization.ResManager)
        ResManager = oresmanager
    End Sub
    Private Sub ShowAllProperties_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' The factor is horizontal DPI over 96, so 144 DPI gives 1.5 and widens columns to
            ' 280, anything higher gets 320, and 96 DPI keeps the designer's 200.
            If Me.GetScalingFactor > 1.0F AndAlso Me.GetScalingFactor <= 1.5F Then
                chkListProps.ColumnWidth = 280
            ElseIf Me.GetScalingFactor > 1.5F Then
                chkListProps.ColumnWidth = 320
            End If
            ' Binding the table replaces the designer's placeholder items.
            chkListProps.DataSource = ModelProps
            chkListProps.DisplayMember = "DisplayName"
            chkListProps.ValueMember = "InternalName"
            If selColumns Is Nothing = False Then
                For i As Integer = 0 To ModelProps.Rows.Count - 1
                    For j As Integer = 0 To selColumns.Length - 1
                        If selColumns(j).InternalName <> String.Empty Then
                            ' Column index 1 of each bound row is compared with every non-blank
                            ' InternalName, and the first match checks the row and stops scanning
                            ' selections.
                            If chkListProps.Items(i).Item(1).ToString = selColumns(j).InternalName Then
                                chkListProps.SetItemChecked(i, True)
                                Exit For
                            End If
                        End If
                    Next j
                Next i
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End Try
    End Sub
    Private Function GetScalingFactor() As Single
        ' DpiX comes from a temporary Graphics of this form, disposed before returning.
        Dim form As Graphics = Me.CreateGraphics
        Dim dpiX As Single = form.DpiX
        Dim scalingFactor As Single = (dpiX / 96.0F)
        form.Dispose()
        Return scalingFactor
    End Function
    Private Sub Prop_Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Prop_Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    Private Sub Prop_OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Prop_OK_Button.Click
        ' Setting DialogResult before Close makes ShowDialog return OK to the caller.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
End Class
