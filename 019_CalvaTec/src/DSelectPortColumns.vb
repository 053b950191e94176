Imports System.Windows.Forms
Imports HyDrawControls
Imports TalvaBex
Imports HyDrawCAD2024_Utility
Imports System.Data

''' <summary>
''' Lets the user choose columns from two checked lists, model properties and design requirements,
''' filled at load for the list type given to the constructor, with each entry already in the passed
''' columns shown checked.
''' </summary>
Public Class DSelectPortColumns

    ''' <summary>
    ''' Win32 SendMessage (ANSI entry point), used here only to set the row height of the two
    ''' checked list boxes.
    ''' </summary>
    Private Declare Function SendMessageByNum Lib "user32" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As UInteger, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
#Disable Warning IDE1006 ' Naming Styles
    ''' <summary>
    ''' LB_SETITEMHEIGHT; with wParam 0 on a list box that is not owner-drawn, it sets the height of
    ''' every item.
    ''' </summary>
    Const lB_SETITEMHEIGHT As Integer = &H1A0
#Enable Warning IDE1006 ' Naming Styles
    ''' <summary>
    ''' Declared but not read anywhere in this class.
    ''' </summary>
    Private selectedCollection As Collection
    ''' <summary>
    ''' Current column choices from the caller; only InternalName is read, to decide which entries
    ''' start checked.
    ''' </summary>
    Private selColumns() As Columns

    ''' <summary>
    ''' Sets OK before closing, so a caller that showed the dialog modally gets OK back from
    ''' ShowDialog.
    ''' </summary>
    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Cancel_Button already returns Cancel through its designer DialogResult; setting it again
    ''' here gives the same result.
    ''' </summary>
    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Runs after the constructor has set ListName and selColumns; any other ListName leaves both
    ''' lists with their designer items.
    ''' </summary>
    Private Sub FChooseColumns_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If ListName = "PortList" Then
            LoadPortModel_DesignProperties()

        ElseIf ListName = "PipeAndTubeList" Or ListName = "HoseConnectorList" Then
            LoadPipe_TubeModel_DesignProperties(ListName)
        End If

        ' Example: a font height of 13 pixels gives 17-pixel rows, adding spacing between entries.
        Dim myFontHeight As Integer = Me.Font.Height + 4
        SendMessageByNum(Me.CheckedListBox1.Handle, lB_SETITEMHEIGHT, 0, myFontHeight)
        SendMessageByNum(Me.chkListDesignProps.Handle, lB_SETITEMHEIGHT, 0, myFontHeight)
    End Sub
    ''' <summary>
    ''' Both lists come from the general data object, which is opened first and disposed once loading
    ''' ends, whether it succeeded or not.
    ''' </summary>
    Private Sub LoadPipe_TubeModel_DesignProperties(Listname As String)
        Dim modelStr As String = String.Empty
        If Listname = "PipeAndTubeList" Then
            ' Carries two model names in one string, joined by ','.
            modelStr = "Pipe','Tube"
        ElseIf Listname = "HoseConnectorList" Then
            modelStr = "Hose"
        End If
        Try
            GetHyDrawGenData()
            Dim DT As DataTable = CType(CommonFunc.oHydrawGenData.GetLinkedModelPropertiesToConnectionType(modelStr), DataTable)
            If DT IsNot Nothing Then
                If DT.Rows.Count > 0 Then
                    ' The model list is bound only when the table has rows and both named columns;
                    ' otherwise it keeps its designer items.
                    If DT.Columns.Contains("DisplayName") = True And DT.Columns.Contains("InternalName") = True Then
                        CheckedListBox1.DataSource = DT
                        CheckedListBox1.DisplayMember = "DisplayName"
                        CheckedListBox1.ValueMember = "InternalName"
                        ' Each row is tested against every selected column; Exit For stops at the
                        ' first match, so duplicate names in selColumns check a row once.
                        For i = 0 To CheckedListBox1.Items.Count - 1
                            For j = 0 To selColumns.Length - 1
                                If selColumns(j).InternalName <> String.Empty Then
                                    ' Reads column index 1 of the bound row, so the match is on
                                    ' InternalName only when that column is second in the table.
                                    If CheckedListBox1.Items.Item(i).Item(1).ToString = selColumns(j).InternalName Then
                                        CheckedListBox1.SetItemChecked(i, True)
                                        Exit For
                                    End If
                                End If
                            Next
                        Next
                    End If
                End If
            End If
            ' Bound without the row or column checks made for the model list.
            Dim dtModelDesignProps As DataTable = CType(CommonFunc.oHydrawGenData.GetLinkedDesignPropertiesToConnectionType(modelStr), DataTable)
            Me.chkListDesignProps.DataSource = dtModelDesignProps
            Me.chkListDesignProps.DisplayMember = "DisplayName"
            Me.chkListDesignProps.ValueMember = "InternalName"
            For i = 0 To chkListDesignProps.Items.Count - 1
                Debug.Print(Me.chkListDesignProps.Items.Item(i).Item(1).ToString)
                For j = 0 To selColumns.Length - 1
                    If selColumns(j).InternalName <> String.Empty Then
                        If Me.chkListDesignProps.Items.Item(i).Item(1).ToString = selColumns(j).InternalName Then
                            Me.chkListDesignProps.SetItemChecked(i, True)
                            Exit For
                        End If
                    End If
                Next
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            CommonFunc.DisposeHyDrawGenData()
        End Try

    End Sub
    ''' <summary>
    ''' Follows the same bind-then-check steps as the pipe and hose version, using port data for
    ''' both lists.
    ''' </summary>
    Private Overloads Sub LoadPortModel_DesignProperties()
        Dim objPortData As ExternalPortData = Nothing
        Try
            objPortData = New ExternalPortData
            Dim DT As DataTable = objPortData.GetProperties
            If DT IsNot Nothing Then
                If DT.Rows.Count > 0 Then
                    If DT.Columns.Contains("DisplayName") = True And DT.Columns.Contains("InternalName") = True Then
                        CheckedListBox1.DataSource = DT
                        CheckedListBox1.DisplayMember = "DisplayName"
                        CheckedListBox1.ValueMember = "InternalName"
                        For i = 0 To CheckedListBox1.Items.Count - 1
                            For j = 0 To selColumns.Length - 1
                                If selColumns(j).InternalName <> String.Empty Then
                                    If CheckedListBox1.Items.Item(i).Item(1).ToString = selColumns(j).InternalName Then
                                        CheckedListBox1.SetItemChecked(i, True)
                                        Exit For
                                    End If
                                End If
                            Next
                        Next
                    End If
                End If
            End If
            Dim dtModelDesignProps As DataTable = objPortData.GetPortDesignProperties
            Me.chkListDesignProps.DataSource = dtModelDesignProps
            Me.chkListDesignProps.DisplayMember = "DisplayName"
            Me.chkListDesignProps.ValueMember = "InternalName"
            For i = 0 To chkListDesignProps.Items.Count - 1
                Debug.Print(Me.chkListDesignProps.Items.Item(i).Item(1).ToString)
                For j = 0 To selColumns.Length - 1
                    If selColumns(j).InternalName <> String.Empty Then
                        If Me.chkListDesignProps.Items.Item(i).Item(1).ToString = selColumns(j).InternalName Then
                            Me.chkListDesignProps.SetItemChecked(i, True)
                            Exit For
                        End If
                    End If
                Next
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' The port data object is disposed once loading ends, whether it succeeded or not.
            If objPortData IsNot Nothing Then
                objPortData.Dispose()
                objPortData = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Keeps the caller's array, which must not be Nothing: the check loops read its Length, and
    ''' the failure would be caught silently.
    ''' </summary>
    Public Sub New(ByVal oColumn() As Columns, ByVal listname As String)
        ' This call is required by the designer.
        InitializeComponent()
        selColumns = oColumn
        ListName = listname
        ' Add any initialization after the InitializeComponent() call.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)

    End Sub
    ''' <summary>
    ''' This initializer runs before the constructor body, which then replaces the value with the
    ''' argument.
    ''' </summary>
    Private ListName As String = String.Empty

    ''' <summary>
    ''' ItemCheck fires before the check state changes, so OK is enabled without counting the
    ''' checked items.
    ''' </summary>
    Private Sub CheckedListBox1_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles CheckedListBox1.ItemCheck
            Me.OK_Button.Enabled = True
    End Sub

    ''' <summary>
    ''' Counts checked items in both lists, so a selection in either list keeps OK enabled.
    ''' </summary>
    Private Sub CheckedListBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CheckedListBox1.SelectedIndexChanged
        If Me.CheckedListBox1.CheckedItems.Count > 0 OrElse Me.chkListDesignProps.CheckedItems.Count > 0 Then
            Me.OK_Button.Enabled = True
        Else
            Me.OK_Button.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Runs once the form has first appeared, so the shared utility works on a form already on
    ''' screen.
    ''' </summary>
    Private Sub DSelectPortColumns_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        CUtility.GetFormLocationAsPerScreen(Me)
    End Sub

    ''' <summary>
    ''' Mirrors the model list rule, counting checked items in both lists.
    ''' </summary>
    Private Sub chkListDesignProps_SelectedIndexChanged(sender As Object, e As EventArgs) Handles chkListDesignProps.SelectedIndexChanged
        If chkListDesignProps.CheckedItems.Count > 0 OrElse Me.CheckedListBox1.CheckedItems.Count > 0 Then
            Me.OK_Button.Enabled = True
        Else
            Me.OK_Button.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Same as the model list: enabled unconditionally, since the new check state is not yet in
    ''' CheckedItems.
    ''' </summary>
    Private Sub chkListDesignProps_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles chkListDesignProps.ItemCheck
            Me.OK_Button.Enabled = True
    End Sub
End Class
