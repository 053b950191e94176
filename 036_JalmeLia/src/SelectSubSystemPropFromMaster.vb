Imports TalvaBex
Imports VestLocalization

''' <summary>
''' Dialog built with a property's internal name; it loads that property's stored values when the
''' form loads and returns the user's pick through SelectedItem after OK. SetResourceManager must be
''' called first, because the constructor and the Load handler both use the shared resManager.
''' </summary>
Public Class SelectSubSystemPropFromMaster
    ''' <summary>
    ''' Strings resource manager.
    ''' </summary>
    Private Shared resManager As ResManager

    ''' <summary>
    ''' Sets the resource manager to be used for localization.
    ''' </summary>
    ''' <param name="oResourceManager">Resource manager</param>
    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
        ' Shared, so one manager serves every instance of this dialog.
        resManager = oResourceManager
    End Sub

    ''' <summary>
    ''' Created in the Load handler and disposed in the Disposed handler, so this form owns it for
    ''' its whole visible life.
    ''' </summary>
    Private mvarSubsystemData As Subsystems
    Private mvarPropertyInternalName As String
    Private mvarPropertyName As String
    ''' <summary>
    ''' Stays Nothing unless OK is clicked.
    ''' </summary>
    Private mvarItemSelected As String
    Public ReadOnly Property SelectedItem() As String
        Get
            Return mvarItemSelected
        End Get
    End Property


    Private Sub SelectSubSystemPropFromMaster_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        mvarSubsystemData.Dispose()
        mvarSubsystemData = Nothing
    End Sub


    Private Sub SelectSubSystemPropFromMaster_Load(sender As Object, e As EventArgs) Handles Me.Load
        mvarSubsystemData = New Subsystems
        ' "Category" takes its display name from the resource strings instead of from the data
        ' layer.
        If mvarPropertyInternalName = "Category" Then
            mvarPropertyName = resManager.GetString("Category")
        Else
            mvarPropertyName = mvarSubsystemData.GetPropertyDisplayName(mvarPropertyInternalName)
        End If

        ' If no display name comes back, the raw internal name is used, so the title never ends
        ' empty; for example, internal name "Colour" with no display name gives the "Select"
        ' resource string followed by "Colour".
        If mvarPropertyName = String.Empty Then
            mvarPropertyName = mvarPropertyInternalName
        End If
        Me.Text = resManager.GetString("Select") + mvarPropertyName
        ' Must run after mvarSubsystemData is created above, since the list is read through it.
        PopulateCategoryList()
    End Sub

    Private Sub PopulateCategoryList()
        ' Only the first column of each row is listed; a Nothing table leaves the list empty.
        Dim sqlTable As DataTable = mvarSubsystemData.GetModelPropertyValues(mvarPropertyInternalName)
        lsbValues.Items.Clear()
        If Not sqlTable Is Nothing Then
            For i As Integer = 0 To sqlTable.Rows.Count - 1
                lsbValues.Items.Add(sqlTable.Rows(i).Item(0))
            Next
        End If
    End Sub

    Public Sub New(ByVal PropertyInternalName As String)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        mvarPropertyInternalName = PropertyInternalName

        ' Runs after InitializeComponent so the controls exist to be localized.
        resManager.UpdateFromResourceFile(Controls, Text)
    End Sub

    Private Sub lsbProperties_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lsbValues.SelectedIndexChanged
        ' OK is enabled only while an item is selected, which keeps the designer's initial
        ' disabled state until the user picks a value.
        If lsbValues.SelectedItem Is Nothing Then
            butOK.Enabled = False
        Else
            butOK.Enabled = True
        End If
    End Sub

    Private Sub butAddNew_Click(sender As Object, e As EventArgs) Handles butAddNew.Click
        ' An empty Tag means a new value is being added; otherwise Tag holds the old value being
        ' renamed.
        If txtPropertyName.Tag = String.Empty Then  ''check if new property is being edited or added
            Dim isExists As Boolean = True
            If mvarPropertyInternalName = "Category" Then
                isExists = mvarSubsystemData.IsCategoryExist(txtPropertyName.Text.Trim)
            Else
                isExists = mvarSubsystemData.IsMasterPropertyValueExists(mvarPropertyInternalName, mvarPropertyInternalName, txtPropertyName.Text.Trim)
            End If
            ' On a duplicate, the typed text is left in place so the user can change it.
            If isExists Then
                MsgBox(txtPropertyName.Text & " " & resManager.GetString("AlreadyExistEnterADifferentName"), MsgBoxStyle.ApplicationModal, Me.Text)
            Else
                mvarSubsystemData.InsertMasterPropertyValue(mvarPropertyInternalName, txtPropertyName.Text.Trim)
                ' The list is extended directly rather than reloaded from the data layer.
                lsbValues.Items.Add(txtPropertyName.Text.Trim)
                txtPropertyName.Text = String.Empty
            End If
        Else
            'Property is being updated
            mvarSubsystemData.UpdateMasterPropertyValue(mvarPropertyInternalName, txtPropertyName.Tag, txtPropertyName.Text)
            Dim newPropName As String = txtPropertyName.Text
            ' Removes the currently selected entry and appends the new name at the end of the
            ' list.
            lsbValues.Items.Remove(lsbValues.Text)
            lsbValues.Items.Add(newPropName)
        End If
    End Sub

    Private Sub butOK_Click(sender As Object, e As EventArgs) Handles butOK.Click
        ' The list's current text becomes the value read through SelectedItem.
        mvarItemSelected = lsbValues.Text
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub butCancel_Click(sender As Object, e As EventArgs) Handles butCancel.Click
        Me.Close()
    End Sub

    Private Sub txtPropertyName_TextChanged(sender As Object, e As EventArgs) Handles txtPropertyName.TextChanged
        ' Whitespace-only text keeps Add New disabled.
        If txtPropertyName.Text.Trim <> String.Empty Then
            butAddNew.Enabled = True
        Else
            butAddNew.Enabled = False
        End If
    End Sub

    Private Sub SelectSubSystemPropFromMaster_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        HyDrawCAD2024_Utility.CUtility.GetFormLocationAsPerScreen(Me)
    End Sub

End Class
