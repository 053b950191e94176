Imports HyDrawSystem
Imports VestLocalization
Imports HyDrawCAD_CommonFunction.MiscMethods
Imports TalvaBex
Imports System.Windows.Forms
Imports ZalbeVan
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports HyDrawCAD2024_Utility.CUtility


''' <summary>
''' Dialog that gathers a sub-system's category and model properties, then lets the user pick
''' drawing objects and an insertion point to build the symbol and store the record;
''' SetResourceManager must run before construction because the constructor already translates the
''' controls through resManager.
''' </summary>
Public Class AddNewSubSystem
    ''' <summary>
    ''' Created in Load and disposed in FormClosed, so it exists only while the dialog is open.
    ''' </summary>
    Private mvarsubsystemData As Subsystems
    Private WithEvents mvarSubsystemTypeProp As Properties
    Private WithEvents mvarSelectedSubsystemProps As Properties
    Private mvarUnitType As Utilities.EnumUnitType
    Private mvarApplication As String
    Dim acDoc As Document
    ''' <summary>
    ''' Shared by every instance of the dialog and passed on to the picker dialogs it opens.
    ''' </summary>
    Private Shared resManager As ResManager

    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
        resManager = oResourceManager
    End Sub

    Private Sub PropGridType_Load(sender As Object, e As EventArgs) Handles PropGridType.Load
        PropGridType.CaptionFontBold = False
    End Sub

    Private Sub PropGridModelProperties_Load(sender As Object, e As EventArgs) Handles PropGridModelProperties.Load
        PropGridModelProperties.CaptionFontBold = False
    End Sub

    ''' <summary>
    ''' Releases the sub-system data object created in Load.
    ''' </summary>
    Private Sub AddNewSubSystem_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        mvarsubsystemData.Dispose()
        mvarsubsystemData = Nothing

    End Sub

    ''' <summary>
    ''' Reads the drawing unit from the document captured in the constructor, loads the model
    ''' properties for this application and unit, then binds both property sets to their grids.
    ''' </summary>
    Private Sub AddNewSubSystem_Load(sender As Object, e As EventArgs) Handles Me.Load
        mvarsubsystemData = New Subsystems()
        mvarUnitType = ReadData(acDoc).DrawingUnit
        mvarSelectedSubsystemProps = mvarsubsystemData.GetHyDrawSubSystemProperties(mvarApplication, mvarSubsystemTypeProp, mvarUnitType)
        PropGridModelProperties.SelectedObject = mvarSelectedSubsystemProps
        PropGridType.SelectedObject = mvarSubsystemTypeProp

    End Sub

    Public Sub New(ByVal Application As String)

        InitializeComponent()
        mvarApplication = Application
        ' The active document is fixed here, so the later selection prompts and unit lookups all
        ' use the drawing that was active when the dialog was built.
        acDoc = Core.Application.DocumentManager.MdiActiveDocument
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)

    End Sub

    ''' <summary>
    ''' Only the Category property opens the master-list picker; requests for any other type
    ''' property are ignored.
    ''' </summary>
    Private Sub mvarSubsystemTypeProp_PropertyEditValueFromMasterListInvoked(sender As Object, e As HyDrawSystem.PropertyValueChangedEventArgs) Handles mvarSubsystemTypeProp.PropertyEditValueFromMasterListInvoked
        If e.PropertyChanged.InternalName = "Category" Then
            SelectSubSystemPropFromMaster.SetResourceManager(resManager)
            Dim frm As New SelectSubSystemPropFromMaster(e.PropertyChanged.InternalName)
            If frm.ShowDialog() = DialogResult.OK Then
                e.PropertyChanged.Value = frm.SelectedItem
            End If
        End If

    End Sub

    ''' <summary>
    ''' Any model property opens the picker, keyed by that property's internal name.
    ''' </summary>
    Private Sub mvarSelectedSubsystemProps_PropertyEditValueFromMasterListInvoked(sender As Object, e As HyDrawSystem.PropertyValueChangedEventArgs) Handles mvarSelectedSubsystemProps.PropertyEditValueFromMasterListInvoked
        SelectSubSystemPropFromMaster.SetResourceManager(resManager)

        Dim frm As New SelectSubSystemPropFromMaster(e.PropertyChanged.InternalName)
        If frm.ShowDialog() = DialogResult.OK Then
            ' Starts from the current value, so if reading SelectedItem throws, the old value is
            ' written back unchanged.
            Dim ss As String = e.PropertyChanged.Value
            Try
                ss = frm.SelectedItem
            Catch ex As Exception

            End Try

            e.PropertyChanged.Value = ss
        End If
    End Sub

    ''' <summary>
    ''' Checks the category, then the required model properties, before any drawing interaction, so
    ''' the user is never sent to pick objects with invalid data.
    ''' </summary>
    Private Sub butOK_Click(sender As Object, e As EventArgs) Handles butOK.Click
        Dim sSubSystem As String = mvarSubsystemTypeProp.Item("Category").Value
        Dim _NoSelection() As ObjectId = Nothing
        If sSubSystem.Trim() = String.Empty Then
            MsgBox(resManager.GetString("EnterCategory"), 0, Me.Text)
            Exit Sub
        End If
        Dim ErrMSg As String = String.Empty
        ' ValidateForRequiredData fills ErrMSg, which is placed between the localized "Enter" text
        ' and a closing period.
        If Not mvarsubsystemData.ValidateForRequiredData(mvarSelectedSubsystemProps, ErrMSg) Then
            MsgBox(resManager.GetString("Enter") & ErrMSg & ".", 0, Me.Text)
            Exit Sub
        End If

        ' Clears any preselected objects so that GetSelection asks the user to pick.
        acDoc.Editor.SetImpliedSelection(_NoSelection)

        Dim _pPtRes As PromptSelectionResult
        Dim _pPtResObjectIDs() As ObjectId
        Dim pPtOptions As PromptSelectionOptions = New PromptSelectionOptions()
        pPtOptions.MessageForAdding = resManager.GetString("SelectSubSystemToAdd")
        pPtOptions.AllowDuplicates = False
        ' Hides the dialog so the user can reach the drawing; every exit path below makes it
        ' visible again.
        Me.Visible = False
        _pPtRes = acDoc.Editor.GetSelection(pPtOptions)
        If _pPtRes.Status = PromptStatus.OK Then
            _pPtResObjectIDs = _pPtRes.Value.GetObjectIds()
        Else
            Me.Visible = True
            Exit Sub
        End If

        Dim _OffsetPoint As Geometry.Point3d
        Dim objOffsetCenter As PromptPointResult = acDoc.Editor.GetPoint(New PromptPointOptions(vbLf & resManager.GetString("SpecifyInsertionPoint")))
        acedPostCommandPrompt()
        If objOffsetCenter.Status <> PromptStatus.OK Then
            Me.Visible = True
            Exit Sub
        Else
            Me.Visible = True
            _OffsetPoint = objOffsetCenter.Value
        End If

        Try

            Dim acSyblCreate As SubSystemSymbol
            acSyblCreate = New SubSystemSymbol()
            ' An upper-case GUID gives each symbol a unique name, and that same name links the
            ' stored record to the created symbol.
            Dim _SymbolName As String = Guid.NewGuid().ToString().ToUpper()
            ' The dialog closes only when the symbol is created; otherwise it stays open with the
            ' entered values.
            If acSyblCreate.CreateSubSystemSymbol(_SymbolName, _pPtResObjectIDs, _OffsetPoint) Then
                mvarsubsystemData.AddSubSystem(PropGridModelProperties.SelectedObject, _SymbolName, mvarApplication, sSubSystem, mvarUnitType)
                Me.Close()
            End If
            acSyblCreate = Nothing
        Catch ex As System.Exception
            ' Any exception from symbol creation or storage is shown to the user, and the dialog
            ' remains open.
            MsgBox(resManager.GetString("Error") & ex.Message, vbOKOnly, "Add SubSystem")
        End Try

    End Sub

    Private Sub butCancel_Click(sender As Object, e As EventArgs) Handles butCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Repositions the form once it has been shown, using the shared screen-placement helper.
    ''' </summary>
    Private Sub AddNewSubSystem_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        GetFormLocationAsPerScreen(Me)
    End Sub
End Class
