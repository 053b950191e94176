''' <summary>
''' Constructed with a property collection and the two names to leave out; Load fills the list, and
''' once the dialog closes with OK the caller reads the chosen property through the three read-only
''' properties.
''' </summary>
Public Class SelectPropertyToDisplay
    ''' <summary>
    ''' Collection of String items in the List Box
    ''' </summary>
    Dim SelectedProperties As ListBox.ObjectCollection
    ''' <summary>
    ''' The last selected property by the user
    ''' </summary>
    Dim mvarSelProperty As HyDrawSystem.PropertySpec
    ''' <summary>
    ''' The last selected plant item entity by the user
    ''' </summary>
    Dim SelEntity As Autodesk.AutoCAD.DatabaseServices.Entity
    ''' <summary>
    ''' A SymbolProperty Instance
    ''' </summary>
    Dim oSymbolProperty As ObvaRia.SymbolProperty
    Dim acDoc As Autodesk.AutoCAD.ApplicationServices.Document
    ''' <summary>
    ''' Source collection handed to the constructor; when it is Nothing, the list holds at most the
    ''' None entry.
    ''' </summary>
    Dim Properties As HyDrawSystem.Properties
    Dim mvarisDesignProperty As Boolean
    ''' <summary>
    ''' Instance of the form
    ''' </summary>
    Private Shared myInstance As SelectPropertyToDisplay
    ''' <summary>
    ''' Language Manager for translation
    ''' </summary>
    Private Shared oResManager As VestLocalization.ResManager
    ''' <summary>
    ''' PopulateList adds the None entry only when this is False and oSelectedPropValue is not
    ''' blank.
    ''' </summary>
    Private IsProperties1 As Boolean
    Private oSelectedPropValue As String = String.Empty
    ''' <summary>
    ''' Both names are excluded from the list, compared case-insensitively after trimming.
    ''' PopulateList calls string methods on them, so neither may be Nothing when Properties has
    ''' items.
    ''' </summary>
    Private Param1 As String
    Private Param2 As String
    ''' <summary>
    ''' Sets Language ResourceManager for localization
    ''' </summary>
    Public Shared Sub SetResourceManager(ByVal Omanager As VestLocalization.ResManager)
        ' Shared across all instances and used inside New, so it must be set before the first
        ' dialog is constructed.
        oResManager = Omanager
    End Sub
    ''' <summary>
    ''' Populate the Listbox with property names from components
    ''' </summary>
    Private Sub PopulateList()
        Me.lbProperties.Items.Clear()
        ' Sorting stays on while items are added, so they land in alphabetical order of their
        ' display text.
        Me.lbProperties.Sorted = True
        If Not Properties Is Nothing Then
            For iLoop As Integer = 0 To Properties.Count - 1
                ' Example: with items Flow, Pressure and Tag, Param1 "tag " and Param2 empty,
                ' "TAG" matches and is skipped, so the list shows Flow and Pressure.
                If Param1.ToUpperInvariant().Trim <> Properties.Item(iLoop).Name.ToUpperInvariant().Trim _
                    And Param2.ToUpperInvariant().Trim <> Properties.Item(iLoop).Name.ToUpperInvariant().Trim Then
                    lbProperties.Items.Add(Properties.Item(iLoop))
                End If
            Next
        End If
        ' Sorting is switched off before the None entry goes in, so that entry always stays last.
        lbProperties.Sorted = False
        If Not IsProperties1 And oSelectedPropValue.Trim <> "" Then
            ' Inserting at Count appends the localized None text after the sorted properties.
            lbProperties.Items.Insert(lbProperties.Items.Count, oResManager.GetString("None"))
        End If

    End Sub
    Private Sub SelectPropertyToDisplay_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

    End Sub
    ''' <summary>
    ''' Populate the property names from components
    ''' </summary>
    Private Sub SelectDesignProperty_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The active document is read at load time, so it is the drawing current when the dialog
        ' opens.
        acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        oSymbolProperty = New ObvaRia.SymbolProperty(acDoc)
        PopulateList()

        Me.rbDesignProp.Visible = False
        Me.rbModelProp.Visible = False
    End Sub
    ''' <summary>
    ''' Gets the Name of the lsat selected property name
    ''' </summary>
    Public ReadOnly Property SelcectedName() As String
        Get
            If Not mvarSelProperty Is Nothing Then
                Return mvarSelProperty.Name
            End If
            Return String.Empty
        End Get
    End Property
    ''' <summary>
    ''' Get the internal Name of the lst selected Property
    ''' </summary>
    Public ReadOnly Property SelcectedInternalName() As String
        Get
            If Not mvarSelProperty Is Nothing Then
                Return mvarSelProperty.InternalName
            End If
            Return String.Empty
        End Get
    End Property
    ''' <summary>
    ''' Returns the datatype of the property selected by the user
    ''' Values is either Double, Integer and String
    ''' </summary>
    ''' <returns>HyDrawSystem.PropertySpec.EnumDataType</returns>
    Public ReadOnly Property SelcectedPropDataType() As HyDrawSystem.PropertySpec.EnumDataType
        Get
            If Not mvarSelProperty Is Nothing Then
                Return mvarSelProperty.Datatype
            End If
            ' Nothing converts to the enum's zero value, so with no selection the result is that
            ' default, not a null.
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' Triggers when user Select a property from the listbox.  Updates the last selected property to mvarSelProperty 
    ''' </summary>
    Private Sub lbProperties_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbProperties.SelectedIndexChanged
        ' Clearing the selection, picking an entry whose text is "None" or picking the localized
        ' None entry leaves mvarSelProperty at its earlier value.
        If lbProperties.SelectedItem Is Nothing = False Then
            If lbProperties.SelectedItem.ToString <> "None" AndAlso TypeOf lbProperties.SelectedItem Is HyDrawSystem.PropertySpec Then
                mvarSelProperty = CType(lbProperties.SelectedItem, HyDrawSystem.PropertySpec)
            End If
        End If
    End Sub

    ''' <summary>
    ''' InitializeComponent must run first, because the localization call below reads the controls
    ''' it creates.
    ''' </summary>
    Public Sub New(ByVal ComProperties As HyDrawSystem.Properties, ByVal IsProp1 As Boolean _
                   , ByVal PropValue As String, ByVal firstParam As String, ByVal secondParam As String)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        Properties = ComProperties
        IsProperties1 = IsProp1
        oSelectedPropValue = PropValue
        Param1 = firstParam
        Param2 = secondParam
        ' Add any initialization after the InitializeComponent() call.
        oResManager.UpdateFromResourceFile(MyBase.Controls, MyBase.Text)
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' The designer gives this button DialogResult Cancel, so the dialog returns Cancel.
        Me.Close()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If lbProperties.SelectedItem Is Nothing = True Then
            ' Clicking OK has already set the form's result to OK; resetting it to None keeps the
            ' dialog open until a property is picked.
            Me.DialogResult = System.Windows.Forms.DialogResult.None
        End If
    End Sub

    Private Sub SelectPropertyToDisplay_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Runs after the form first appears, so the utility positions a fully created window.
        Call HyDrawCAD2024_Utility.CUtility.GetFormLocationAsPerScreen(Me)
    End Sub
End Class
