Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports HyDrawSystem
Imports Autodesk.AutoCAD.Colors
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD2024_Utility
Imports ObvaRia
Imports HyDrawCAD_Connections
Imports Autodesk.AutoCAD.Runtime
Imports VestLocalization
Imports HyDrawCAD_ObjectsManager
Imports HyDrawSystem.HyDSystem

''' <summary>
''' Collects the item types on the selection panel and lists their model and design properties on
''' the purge panel. It then blanks the checked properties on the drawing symbols inside one
''' transaction, showing progress on the update panel. Pages are switched by toggling panel
''' visibility and resizing the form to the panel being shown.
''' </summary>
Public Class frmPurgeProperties

    ''' <summary>
    ''' Created anew on each Next click for the active document. ReadDrawing uses it to read symbol
    ''' data, and the Purge methods use it to write the blanked values back.
    ''' </summary>
    Dim oSymbolProperty As SymbolProperty
    ''' <summary>
    ''' The object ids passed in by the caller. When this is empty, ReadDrawing returns at once and
    ''' both property lists stay empty. ButtOK later passes the same ids to the parts list update.
    ''' </summary>
    Private SelectedSymbolsID As ObjectIdCollection
    Enum SelectionType
        AllPages = 1
        ActivePage = 2
        ActiveSelection = 3
    End Enum
    Private selType As SelectionType
    ''' <summary>
    ''' These flags, together with IncludeSubItems, come from the check boxes on Next or from the
    ''' second constructor. Both reading and purging branch on them, so they must hold the same
    ''' values between Next and OK.
    ''' </summary>
    Dim IncludeSystemAccessories As Boolean = False
    Dim IncludeCompAccessories As Boolean = False
    Dim IncludeComponents As Boolean = False
    ''' <summary>
    ''' Set to Nothing when the form closes.
    ''' </summary>
    Private Shared myInstance As frmRereshProperties
    ''' <summary>
    ''' Working set of components, envelopes, ports and accessories built by ReadDrawing. It is
    ''' replaced on every Next and set to Nothing after a successful purge.
    ''' </summary>
    Private selHyDrawSystem As HyDrawSystem.HyDSystem
    ''' <summary>
    ''' Set by the cancel click on the update panel. PurgeModelData and PurgeDesignData test it
    ''' between properties, and PurgeProperties uses it to choose Abort over Commit. The shown code
    ''' never resets it to False.
    ''' </summary>
    Dim UpdateCanceled As Boolean = False
    Private ModelsMissingInLibrary As Collection
    ''' <summary>
    ''' An OLE color value, turned into a Color by ColorTranslator.FromOle to highlight whichever
    ''' radio button is checked.
    ''' </summary>
    Private Const SelectedColor As Integer = 6936057
    ''' <summary>
    ''' Becomes True only through the second constructor, which makes Load skip the selection page.
    ''' </summary>
    Private ItemsSelected As Boolean = False
    ''' <summary>
    ''' Captured on Next as the active AutoCAD document. All later transactions, the document lock
    ''' and the handle lookups go through it, so switching drawings afterwards does not change which
    ''' drawing is purged.
    ''' </summary>
    Private acdoc As Document
    ''' <summary>
    ''' Shared by all instances. SetResourceManager must run before either constructor, because both
    ''' constructors call UpdateFromResourceFile on it.
    ''' </summary>
    Private Shared resManager As ResManager
    ''' <summary>
    ''' The Win32 list box message LB_SETITEMHEIGHT, sent in Load to set the row height of the model
    ''' list.
    ''' </summary>
    Private Const lB_SETITEMHEIGHT As Integer = &H1A0
    ''' <summary>
    ''' Raw SendMessage import so the list box message can be sent to a window handle. wParam is the
    ''' item index; zero is passed, which for a list box that is not variable-height owner-draw sets
    ''' the height of every row.
    ''' </summary>
    <DllImport("user32", _
    EntryPoint:="SendMessageA", _
    CharSet:=CharSet.Ansi, _
    SetLastError:=True, _
    ExactSpelling:=True)> _
    Private Shared Function SendMessageByNum( _
    ByVal hwnd As IntPtr, _
    ByVal wMsg As UInteger, _
    ByVal wParam As IntPtr, _
    ByVal lParam As IntPtr) _
    As IntPtr
    End Function
    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
        resManager = oResourceManager
    End Sub
    ''' <summary>
    ''' Selection mode: the user picks the item types on the first page before anything is read from
    ''' the drawing.
    ''' </summary>
    Public Sub New(ByVal SymbolsID As ObjectIdCollection)
        InitializeComponent()
        SelectedSymbolsID = SymbolsID
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
    End Sub
    ''' <summary>
    ''' Preset mode: the include flags come from the caller, and ItemsSelected makes Load jump
    ''' straight to the property page. The check boxes on the selection page keep their designer
    ''' values, and ButtOK passes IncludeSystemAccessories to the parts list.
    ''' </summary>
    Public Sub New(ByVal SymbolsID As ObjectIdCollection, ByVal UpdateComponents As Boolean, ByVal UpdateCompAccessories As Boolean, ByVal UpdateSystemAccessories As Boolean, ByVal UpdateSubItems As Boolean)
        InitializeComponent()
        SelectedSymbolsID = SymbolsID
        IncludeComponents = UpdateComponents
        IncludeCompAccessories = UpdateCompAccessories
        IncludeSystemAccessories = UpdateSystemAccessories
        IncludeSubItems = UpdateSubItems
        ItemsSelected = True
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
    End Sub
    Private Sub frmPurgeProperties_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        myInstance = Nothing
    End Sub
    ''' <summary>
    ''' Scales a size given for 96 DPI to the form's horizontal DPI, measured through a temporary
    ''' Graphics object. At 144 DPI the factor is 144 / 96 = 1.5, so 10 becomes 15. With no form,
    ''' the value comes back unchanged. Only AutoCAD runtime exceptions are caught, and in that case
    ''' the function returns its default of 0.
    ''' </summary>
    Public Shared Function ChangeDimValueAccordingToDPI(ByVal Value As Double, ByVal CurrentForm As Form) As Double
        Try
            If CurrentForm IsNot Nothing Then
                Dim formGraphics As System.Drawing.Graphics = CurrentForm.CreateGraphics()
                Dim dpiX As Double
                dpiX = formGraphics.DpiX / 96
                ChangeDimValueAccordingToDPI = Value * dpiX
                formGraphics.Dispose()
            Else
                ChangeDimValueAccordingToDPI = Value
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception

        End Try
    End Function
    ''' <summary>
    ''' Sizes the form to whichever page is shown first. That is the selection panel plus a 10 by 40
    ''' pixel margin scaled for DPI, or, in preset mode, the property page reached by calling the
    ''' Next handler directly, since a button of a form not yet shown takes no click.
    ''' </summary>
    Private Sub frmPurgeProperties_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        If ItemsSelected = False Then
            Me.Width = PanelSelection.Width + ChangeDimValueAccordingToDPI(10, Me)
            Me.Height = PanelSelection.Height + ChangeDimValueAccordingToDPI(40, Me)
            Me.Text = resManager.GetString("PurgeProperties")
            Me.RadActivePage.Checked = True
            Me.CancelButton = ButtSelectCancel
            Me.AcceptButton = ButtSelectNext
        Else
            Me.Text = resManager.GetString("PurgeProperties")
            ButtSelectNext_Click(ButtSelectNext, EventArgs.Empty)
        End If
        ' The row height is the font height plus 4 scaled pixels, for example 13 + 4 = 17 at 96
        ' DPI; only the model list gets these rows. Setting Sorted also orders any items already
        ' added by the preset-mode Next handler.
        Dim itemHeight As Integer
        itemHeight = Me.Font.Height + ChangeDimValueAccordingToDPI(4, Me)
        SendMessageByNum(ChkBoxModelData.Handle, lB_SETITEMHEIGHT, IntPtr.Zero, itemHeight)
        ChkBoxModelData.Sorted = True


    End Sub
    ''' <summary>
    ''' Shows the checked button in the fixed highlight color. When the button is unchecked, the
    ''' plain control color is set and the themed background is switched back on.
    ''' </summary>
    Private Sub RadSelect_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadSelect.CheckedChanged
        If RadSelect.Checked = True Then
            RadSelect.BackColor = ColorTranslator.FromOle(SelectedColor)
        Else
            RadSelect.BackColor = System.Drawing.SystemColors.Control
            RadSelect.UseVisualStyleBackColor = True
        End If
    End Sub

    ''' <summary>
    ''' The same highlight toggle as RadSelect_CheckedChanged, for the active page button, which
    ''' Load checks by default.
    ''' </summary>
    Private Sub RadActivePage_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadActivePage.CheckedChanged
        If RadActivePage.Checked = True Then
            RadActivePage.BackColor = ColorTranslator.FromOle(SelectedColor)
        Else
            RadActivePage.BackColor = System.Drawing.SystemColors.Control
            RadActivePage.UseVisualStyleBackColor = True
        End If
    End Sub
    ''' <summary>
    ''' Toggles all model properties. The designer stores Tag as the string "1", which converts to
    ''' True, so the first click checks every item and relabels the button None. Tag then holds the
    ''' integer 0, which converts to False, so the next click unchecks everything and restores
    ''' Select All. Each SetItemChecked raises ItemCheck, which updates ButtOK.
    ''' </summary>
    Private Sub BtnMAll1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnMAll1.Click
        Dim i As Integer
        For i = 0 To ChkBoxModelData.Items.Count - 1
            ChkBoxModelData.SetItemChecked(i, CType(BtnMAll1.Tag, Boolean))
        Next
        If BtnMAll1.Tag = 1 Then
            BtnMAll1.Tag = 0
            BtnMAll1.Text = resManager.GetString("None")
        Else
            BtnMAll1.Tag = 1
            BtnMAll1.Text = resManager.GetString("SelectAll")
        End If
    End Sub
    ''' <summary>
    ''' Moves from the selection page to the property page. The dialog's Enter and Esc buttons are
    ''' switched first. The page buttons are then disabled and the status label is painted through
    ''' Refresh, because the read below runs on the UI thread and blocks repainting.
    ''' </summary>
    Private Sub ButtSelectNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtSelectNext.Click
        acdoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Me.AcceptButton = ButtOK
        Me.CancelButton = ButtCancel
        ButtSelectNext.Enabled = False
        ButtSelectCancel.Enabled = False
        lblStatus.Visible = True
        Me.Refresh()
        ' In preset mode the flags already came from the constructor, so the check boxes are
        ' ignored.
        If ItemsSelected = False Then
            If chkComponents.Checked = True Then
                IncludeComponents = True
            Else
                IncludeComponents = False
            End If
            If chkCompAccessories.Checked = True Then
                IncludeCompAccessories = True
            Else
                IncludeCompAccessories = False
            End If
            If chkSystemAccessories.Checked = True Then
                IncludeSystemAccessories = True
            Else
                IncludeSystemAccessories = False
            End If
            If chkSubSystems.Checked = True Then
                IncludeSubItems = True
            Else
                IncludeSubItems = False
            End If
        End If
        If Not selHyDrawSystem Is Nothing Then
            selHyDrawSystem = Nothing
        End If
        If Not oSymbolProperty Is Nothing Then
            oSymbolProperty = Nothing
        End If
        ' Fresh containers are made on every Next, so going Back, changing the boxes and pressing
        ' Next again never mixes in items from an earlier read.
        selHyDrawSystem = New HyDrawSystem.HyDSystem
        oSymbolProperty = New SymbolProperty(acdoc)
        oConProperty = New ConnectionProperties(acdoc)
        ReadDrawing()
        ' Both lists are cleared after ReadDrawing and refilled from selHyDrawSystem, so check
        ' marks from a previous visit are lost.
        Me.ChkBoxModelData.Items.Clear()
        Me.ChkBoxDesignData.Items.Clear()
        propulateProperties()
        ' In the designer the purge panel sits at x = 332. Moving it to the left edge and sizing
        ' the form to it leaves the selection panel outside the visible area.
        PanelPurgePropertiesPanelPurgeProperties.Visible = True
        PanelPurgePropertiesPanelPurgeProperties.Left = 2
        Me.Width = PanelPurgePropertiesPanelPurgeProperties.Width + ChangeDimValueAccordingToDPI(10, Me)
        Me.Height = PanelPurgePropertiesPanelPurgeProperties.Height + ChangeDimValueAccordingToDPI(40, Me)
        PanelSelection.Visible = False
    End Sub
    ''' <summary>
    ''' Fills both lists from the items ReadDrawing collected. Components and envelopes add model
    ''' and design properties when components or child items are included. Their accessories, port
    ''' accessories and system accessories add model properties only, so no design property ever
    ''' comes from an accessory.
    ''' </summary>
    Private Sub propulateProperties()
        Dim mComp As HyDrawSystem.Component
        For Each mComp In selHyDrawSystem.Components
            If IncludeComponents = True Or IncludeSubItems = True Then
                PopulateModelProps(mComp.ModelData)
                PopulateDesignProps(mComp.DesignData)
            End If
            If IncludeCompAccessories = True Then
                For Each mAccessory As Accessory In mComp.Accessories
                    PopulateModelProps(mAccessory.ModelData)
                Next
            End If
        Next
        Dim mEnv As HyDrawSystem.Envelope
        For Each mEnv In selHyDrawSystem.Envelopes
            If IncludeComponents = True Or IncludeSubItems = True Then
                PopulateModelProps(mEnv.ModelData)
                PopulateDesignProps(mEnv.DesignData)
            End If
            If IncludeCompAccessories = True Then
                For Each mAccessory As Accessory In mEnv.Accessories
                    PopulateModelProps(mAccessory.ModelData)
                Next
            End If
        Next
        Dim mPort As HyDrawSystem.Port
        If IncludeCompAccessories = True Then
            For Each mPort In selHyDrawSystem.Ports
                For Each mAccessory As Accessory In mPort.Accessories
                    PopulateModelProps(mAccessory.ModelData)
                Next
            Next
        End If
        If IncludeSystemAccessories = True Then
            For Each oSysAcc As Accessory In selHyDrawSystem.Accessories
                PopulateModelProps(oSysAcc.ModelData)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Adds each model property once, matching by InternalName against every item already listed;
    ''' list items are Objects, so InternalName is resolved by late binding. ModelCode is always
    ''' dropped. Trace for A, ModelCode, A: A is added to the empty list,
    ''' ModelCode is skipped by name, and the second A matches item 0
    ''' and is skipped.
    ''' </summary>
    Private Sub PopulateModelProps(ByVal ModelData As ModelData)
        For Each oProperty As HyDrawSystem.PropertySpec In ModelData
            Dim CompareResult As Boolean = False
            If ChkBoxModelData.Items.Count > 0 Then
                For i As Integer = 0 To ChkBoxModelData.Items.Count - 1
                    If oProperty.InternalName = "ModelCode" Or oProperty.InternalName = ChkBoxModelData.Items(i).InternalName Then
                        CompareResult = True
                        Exit For
                    End If
                Next
            Else
                If oProperty.InternalName = "ModelCode" Then
                    CompareResult = True
                End If
            End If
            Dim oItemIndex As Integer = 0
            If CompareResult = False Then
                Dim addedIndex As Integer = ChkBoxModelData.Items.Add(oProperty)
            End If
        Next

    End Sub
    ''' <summary>
    ''' The same de-duplication for design properties; ModelCode is dropped whether or not the
    ''' list is empty, and repeated InternalNames are skipped. Trace for
    ''' ModelCode, B, ModelCode: the first ModelCode is skipped, B is added, and the second
    ''' ModelCode is skipped by name.
    ''' </summary>
    Private Sub PopulateDesignProps(ByVal DesignData As DesignData)
        For Each oProperty As HyDrawSystem.PropertySpec In DesignData
            Dim CompareResult As Boolean = False
            If ChkBoxDesignData.Items.Count > 0 Then
                For i As Integer = 0 To ChkBoxDesignData.Items.Count - 1
                    If oProperty.InternalName = "ModelCode" Or oProperty.InternalName = ChkBoxDesignData.Items(i).InternalName Then
                        CompareResult = True
                        Exit For
                    End If
                Next
            Else
                If oProperty.InternalName = "ModelCode" Then
                    CompareResult = True
                End If
            End If
            If CompareResult = False Then
                ChkBoxDesignData.Items.Add(oProperty)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Builds selHyDrawSystem from the selected ids inside one transaction. Each item is taken from
    ''' HyDrawObjectsManager.ActiveHydrawSystem by its handle value when it is known there;
    ''' otherwise it is read from the entity into a new object. The id loop runs when
    ''' components, component accessories or child items are included, so with only system
    ''' accessories checked, no selected symbol is collected.
    ''' </summary>
    Private Sub ReadDrawing()
        Dim IsSymbolSelectionEmpty As Boolean = SelectedSymbolsID.Count = 0
        If IsSymbolSelectionEmpty = True Then
            Exit Sub
        End If
        Using acTrans As Transaction = acdoc.Database.TransactionManager.StartTransaction()

            Try
                If IncludeComponents = True Or IncludeCompAccessories = True Or IncludeSubItems = True Then
                    Dim oId As ObjectId
                    Dim oEntity As Entity
                    Dim blkRef As Boolean
                    Dim oBlockreference As BlockReference
                    For Each oId In SelectedSymbolsID


                        oEntity = acTrans.GetObject(oId, OpenMode.ForRead)
                        ' A block reference that is a valid sub system is added as a Component,
                        ' and with child items on, its block definition is walked. Anything else
                        ' goes through the single-symbol branch below.
                        blkRef = TypeOf (oEntity) Is BlockReference AndAlso oSymbolProperty.IsValidSubSystem(oEntity) = True
                        If blkRef = True Then
                            oBlockreference = oEntity
                            Dim oComp As New HyDrawSystem.Component
                            oComp = HyDrawCAD_ObjectsManager.HyDrawObjectsManager.ActiveHydrawSystem.GetItembyID(oId.Handle.Value)
                            If oComp Is Nothing Then
                                oComp = New HyDrawSystem.Component
                                oSymbolProperty.ReadData(oEntity, oComp)
                            End If
                            If oComp Is Nothing = False Then
                                selHyDrawSystem.Components.Add(oComp)
                            End If

                            ' Walks every entity in the sub system's block definition, one level
                            ' deep. Only block references and polylines that are valid symbols
                            ' count. Ports must be block references and envelopes must be
                            ' polylines, and every other valid symbol is added as a component.
                            If IncludeSubItems = True Then
                                Dim oSubSystemDB As BlockTableRecord
                                oSubSystemDB = acTrans.GetObject(oBlockreference.BlockTableRecord, OpenMode.ForRead)
                                For Each oSymId As ObjectId In oSubSystemDB
                                    Dim ComponentEntity As Entity
                                    ComponentEntity = acTrans.GetObject(oSymId, OpenMode.ForRead)
                                    If TypeOf (ComponentEntity) Is BlockReference Or TypeOf (ComponentEntity) Is Polyline Then
                                        Dim validsymbol As Boolean = oSymbolProperty.IsValidSymbol(ComponentEntity)
                                        If validsymbol = True Then
                                            Dim IsAPort As Boolean = TypeOf (ComponentEntity) Is BlockReference AndAlso oSymbolProperty.IsPortSymbol(ComponentEntity)
                                            If IsAPort = True Then
                                                Dim oPort As New HyDrawSystem.Port
                                                oPort = HyDrawCAD_ObjectsManager.HyDrawObjectsManager.ActiveHydrawSystem.GetItembyID(ComponentEntity.Handle.Value)
                                                If oPort Is Nothing Then
                                                    oPort = New HyDrawSystem.Port
                                                    oSymbolProperty.ReadData(ComponentEntity, oPort)
                                                End If
                                                If oPort Is Nothing = False Then
                                                    selHyDrawSystem.Ports.Add(oPort)
                                                End If
                                                ' Continue For advances the loop over the
                                                ' definition, so a port is never also added as a
                                                ' component.
                                                Continue For
                                            End If
                                            Dim IsEnvelope As Boolean
                                            IsEnvelope = TypeOf (ComponentEntity) Is Polyline AndAlso oSymbolProperty.IsEnvelope(ComponentEntity)
                                            If IsEnvelope = True Then
                                                Dim oEnvelope As New HyDrawSystem.Envelope
                                                oEnvelope = HyDrawCAD_ObjectsManager.HyDrawObjectsManager.ActiveHydrawSystem.GetItembyID(ComponentEntity.Handle.Value)
                                                If oEnvelope Is Nothing Then
                                                    oEnvelope = New HyDrawSystem.Envelope
                                                    oSymbolProperty.ReadData(ComponentEntity, oEnvelope)
                                                End If
                                                If oEnvelope Is Nothing = False Then
                                                    selHyDrawSystem.Envelopes.Add(oEnvelope)
                                                End If
                                                Continue For
                                            End If
                                            Dim oAccessComp As New HyDrawSystem.Component
                                            oAccessComp = HyDrawCAD_ObjectsManager.HyDrawObjectsManager.ActiveHydrawSystem.GetItembyID(ComponentEntity.Handle.Value)
                                            If oAccessComp Is Nothing Then
                                                oAccessComp = New HyDrawSystem.Component
                                                oSymbolProperty.ReadData(ComponentEntity, oAccessComp)
                                            End If
                                            If oAccessComp Is Nothing = False Then
                                                selHyDrawSystem.Components.Add(oAccessComp)
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        Else
                            ' A single selected symbol goes through the same port, envelope and
                            ' component order as the child walk, but here Continue For moves on to
                            ' the next selected id.
                            Dim ValidSymbol As Boolean = oSymbolProperty.IsValidSymbol(oEntity)
                            If ValidSymbol = True Then
                                Dim IsAPort As Boolean = TypeOf (oEntity) Is BlockReference AndAlso oSymbolProperty.IsPortSymbol(oEntity)
                                If IsAPort = True Then
                                    Dim oPort As New HyDrawSystem.Port
                                    oPort = HyDrawCAD_ObjectsManager.HyDrawObjectsManager.ActiveHydrawSystem.GetItembyID(oId.Handle.Value)
                                    If oPort Is Nothing Then
                                        oPort = New HyDrawSystem.Port
                                        oSymbolProperty.ReadData(oEntity, oPort)
                                    End If
                                    If oPort Is Nothing = False Then
                                        selHyDrawSystem.Ports.Add(oPort)
                                    End If
                                    Continue For
                                End If
                                Dim IsEnvelope As Boolean
                                IsEnvelope = TypeOf (oEntity) Is Polyline AndAlso oSymbolProperty.IsEnvelope(oEntity)
                                If IsEnvelope = True Then
                                    Dim oEnvelope As New HyDrawSystem.Envelope
                                    oEnvelope = HyDrawCAD_ObjectsManager.HyDrawObjectsManager.ActiveHydrawSystem.GetItembyID(oId.Handle.Value)
                                    If oEnvelope Is Nothing Then
                                        oEnvelope = New HyDrawSystem.Envelope
                                        oSymbolProperty.ReadData(oEntity, oEnvelope)
                                    End If
                                    If oEnvelope Is Nothing = False Then
                                        selHyDrawSystem.Envelopes.Add(oEnvelope)
                                    End If
                                    Continue For
                                End If
                                Dim oAccessComp As New HyDrawSystem.Component
                                oAccessComp = HyDrawCAD_ObjectsManager.HyDrawObjectsManager.ActiveHydrawSystem.GetItembyID(oId.Handle.Value)
                                If oAccessComp Is Nothing = True Then
                                    oAccessComp = New HyDrawSystem.Component
                                    oSymbolProperty.ReadData(oEntity, oAccessComp)
                                End If
                                If oAccessComp Is Nothing = False Then
                                    selHyDrawSystem.Components.Add(oAccessComp)
                                End If
                            End If
                        End If
                    Next
                End If
                ' System accessories are read for the system as a whole through
                ' ReadSystemAccessory, not from the selected ids.
                If IncludeSystemAccessories = True Then
                    oSymbolProperty.ReadSystemAccessory(selHyDrawSystem)
                End If
                ' Only AutoCAD runtime exceptions are caught. They abort the transaction but keep
                ' the items collected before the failure, so the lists then show only part of the
                ' selection.
                acTrans.Commit()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                acTrans.Abort()
            End Try
        End Using

    End Sub

    ''' <summary>
    ''' Only sets the flag. The running purge sees it once CallDoEvents lets this click through and
    ''' the flag is tested.
    ''' </summary>
    Private Sub buttCancelUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttCancelUpdate.Click
        UpdateCanceled = True
    End Sub

    Private Sub ButtSelectCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtSelectCancel.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Starts the purge. At least one model or design property must be checked, and the user must
    ''' confirm the permanent removal. The design note and link check boxes are not counted by this
    ''' gate.
    ''' </summary>
    Private Sub ButtOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtOK.Click

        If ChkBoxModelData.CheckedItems.Count = 0 And ChkBoxDesignData.CheckedItems.Count = 0 Then
            MsgBox(resManager.GetString("SelectThePropertiesYouWantToUpdate"), MsgBoxStyle.OkOnly, Me.Text)
            Exit Sub
        End If
        If MsgBox(resManager.GetString("SelectedDataWillBePermanentlyRemoved") & Environment.NewLine & resManager.GetString("ClickOKToContinue"), MsgBoxStyle.Critical + MsgBoxStyle.OkCancel, Me.Text) = MsgBoxResult.Cancel Then
            Exit Sub
        Else
            ' The checked items become plain lists of InternalName strings, which PurgeModelData
            ' and PurgeDesignData test with Contains, so matching is by exact, case-sensitive
            ' name.
            Dim oDesignData As HyDrawSystem.PropertySpec
            For Each oDesignData In ChkBoxDesignData.CheckedItems
                DesignPropertiesToInclude.Add(oDesignData.InternalName)
            Next
            Dim oModelData As HyDrawSystem.PropertySpec
            For Each oModelData In ChkBoxModelData.CheckedItems
                ModelPropertiesToInclude.Add(oModelData.InternalName)
            Next
            ' Switches to the progress panel and sets the form height to 140 scaled pixels.
            ' CallDoEvents lets the panel paint before the blocking purge begins.
            AcceptButton = butUpdateOK
            CancelButton = buttCancelUpdate
            PanelUpdate.Left = 2
            PanelUpdate.Top = 2
            Me.Height = ChangeDimValueAccordingToDPI(140, Me)
            PanelPurgePropertiesPanelPurgeProperties.Visible = False
            PanelUpdate.Visible = True
            CallDoEvents()
            Try
                ' On success the working objects are released, system accessories and the parts
                ' list table are refreshed, and the form closes. The parts list update uses the
                ' original selected ids.
                PurgeProperties()
                lblUpdate.Text = resManager.GetString("SelectedDataRemovedSuccessfully")
                oSymbolProperty = Nothing
                selHyDrawSystem = Nothing
                If IncludeSystemAccessories = True Then
                    HyDrawObjectsManager.UpdateSystsemAccessories()
                End If
                If HyDrawObjectsManager.IspartListTableAvailable() = True Then
                    lblUpdate.Text = "Updating parts List"
                    CallDoEvents()
                    HyDrawObjectsManager.UpdatePartListTableforActiveSystem(SelectedSymbolsID, IncludeSystemAccessories)
                End If
                Me.Close()
            Catch ex As System.Exception
                MsgBox(resManager.GetString("FollowingErrorOccurredWhileUpdatingTheDrawing") & Environment.NewLine & ex.Message, MsgBoxStyle.OkOnly, Me.Text)
            End Try
            ' Close does not return from this method, so these two lines always run. After an
            ' error the form stays open, and the update OK button becomes the way to close
            ' it.
            buttCancelUpdate.Enabled = False
            butUpdateOK.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Runs all purge steps in one transaction, under a ProtectedAutoWrite lock held for the whole
    ''' run. The progress total sums five collections. For example, 3 components, 1 envelope, 2
    ''' ports and 2 system accessories give 8, so the fourth finished item sets the bar to 4 / 8 *
    ''' 100 = 50. Every increment happens inside a loop over one of the summed collections, so a
    ''' zero total is never divided by.
    ''' </summary>
    Private Sub PurgeProperties()
        Dim TotalItemsUpdated As Integer = 0
        Dim TotalItemsToUpdate As Integer = selHyDrawSystem.Components.Count + selHyDrawSystem.Ports.Count + selHyDrawSystem.Connections.Count + selHyDrawSystem.Envelopes.Count + selHyDrawSystem.Accessories.Count
        Using acTrans As Transaction = acdoc.Database.TransactionManager.StartTransaction()
            Using acDocLock As DocumentLock = acdoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)

                Try
                    ' The order is components, envelopes, port accessories, then system
                    ' accessories. PurgeComponents passes its failures on; the other steps catch
                    ' their own exceptions. The catch below aborts and passes the error on.
                    PurgeComponents(acTrans, TotalItemsUpdated, TotalItemsToUpdate)
                    PurgeEnvelope(acTrans, TotalItemsUpdated, TotalItemsToUpdate)
                    PurgeAccessories(acTrans, TotalItemsUpdated, TotalItemsToUpdate)
                    PurgeSystemAccessories(TotalItemsUpdated, TotalItemsToUpdate)
                    '---- check if user has cancelled the update
                    If UpdateCanceled = True Then
                        ' A cancel at any point discards every change made through this
                        ' transaction, including items finished before the click.
                        acTrans.Abort()
                    Else
                        acTrans.Commit()
                    End If

                Catch ex As Autodesk.AutoCAD.Runtime.Exception

                    acTrans.Abort()
                    Throw
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Resolves a handle string to an entity, opened for read in a short transaction of its own. If
    ''' the lookup throws an AutoCAD exception, the result stays Nothing.
    ''' </summary>
    Private Function GetEntityFromHandle(ByVal oHandle As String) As Entity
        Dim acCurDb As Database
        Dim oObjectId As ObjectId
        Dim iEntity As Entity
        acCurDb = acdoc.Database
        Using acTrans As Transaction = acdoc.TransactionManager.StartTransaction()

            Try
                oObjectId = acCurDb.GetObjectId(False, New Handle(oHandle), 0)


                iEntity = acTrans.GetObject(oObjectId, OpenMode.ForRead)

                acTrans.Commit()

            Catch ex As Autodesk.AutoCAD.Runtime.Exception

                acTrans.Abort()
            End Try
        End Using
        Return iEntity

    End Function
    ''' <summary>
    ''' Blanks the selected data on every collected component. Each block reference is found again
    ''' from Symbol.ShapeID and opened for write in the caller's transaction. Model and design
    ''' values are cleared in memory, SaveAllSymbolProperties writes both sets back, and each
    ''' display property is then updated from the cleared data. The Try wraps the whole loop, so an
    ''' exception on one component skips the rest and is passed on, and the caller aborts.
    ''' </summary>
    Private Sub PurgeComponents(ByVal acTrans As Transaction, ByRef TotalItemsUpdated As Integer, ByVal TotalItemsToUpdate As Integer)
        Try
            Dim oHyDrawSymbolSettings As HyDrawCAD2024_Utility.Settings
            ' The settings are read once per run and reused for every SaveAllSymbolProperties
            ' call.
            oHyDrawSymbolSettings = CUtility.ReadData(acdoc)
            Dim iCounter As Integer
            For iCounter = 0 To selHyDrawSystem.Components.Count - 1
                Dim oComp As HyDrawSystem.Component
                oComp = selHyDrawSystem.Components(iCounter)
                Dim acCurDb As Database = acdoc.Database
                Dim oObjectId As ObjectId
                oObjectId = acCurDb.GetObjectId(False, New Handle(oComp.Symbol.ShapeID), 0)
                Dim oBlockreference As BlockReference
                oBlockreference = acTrans.GetObject(oObjectId, OpenMode.ForWrite)
                If IncludeComponents = True Or IncludeSubItems = True Then
                    ' With nothing chosen in a list, the in-memory clear for that list is skipped,
                    ' but SaveAllSymbolProperties still runs.
                    If ModelPropertiesToInclude.Count > 0 Then
                        PurgeModelData(oComp.ModelData)
                    End If
                    If DesignPropertiesToInclude.Count > 0 Then
                        PurgeDesignData(oComp.DesignData)
                    End If
                    oSymbolProperty.SaveAllSymbolProperties(oBlockreference, oHyDrawSymbolSettings, oComp.ModelData, oComp.DesignData)

                    Dim DisplayList As DisplayProperties
                    DisplayList = oSymbolProperty.ReadDisplayProperties(oBlockreference.ObjectId)
                    For Each oDisplayItem As DisplayPropertySpec In DisplayList
                        oSymbolProperty.UpdateDisplayPropertyValue(oComp, oObjectId, oDisplayItem.InternalName)

                    Next
                End If
                ' Accessory model data is cleared with the same list of model names. Accessory
                ' document and CAD links are set to Nothing according to their check boxes, then
                ' all of the component's accessories are saved in one call.
                If IncludeCompAccessories = True Then
                    If oComp.Accessories.Count > 0 Then
                        For i As Integer = 0 To oComp.Accessories.Count - 1
                            PurgeModelData(oComp.Accessories(i).ModelData)
                            If ChkLinkDocs.Checked = True Then
                                oComp.Accessories(i).LinkedData.LinkedDocuments = Nothing
                            End If
                            If ChkLinkCAD.Checked = True Then
                                oComp.Accessories(i).LinkedData.LinkedGeometries = Nothing
                            End If
                        Next
                        oSymbolProperty.SaveAccessories(oBlockreference, oComp.Accessories)
                    End If
                End If

                ' The component counts toward progress whether or not anything was cleared on it.
                TotalItemsUpdated = TotalItemsUpdated + 1
                ProgressBarUpdate.Value = (TotalItemsUpdated / TotalItemsToUpdate) * 100
                ProgressBarUpdate.Refresh()
                ' The design note is cleared whenever its box is checked, regardless of the
                ' include flags.
                If chkDesignNote.Checked = True Then
                    oSymbolProperty.SaveDesignNote(oBlockreference.ObjectId, "")
                End If
                ' Component links are saved only when at least one non-empty collection was
                ' actually removed; if neither collection had entries, nothing is written.
                If ChkLinkCAD.Checked = True Or ChkLinkDocs.Checked = True Then
                    Dim oLinkedData As LinkedData = oComp.LinkedData
                    Dim updated As Boolean = False
                    If ChkLinkDocs.Checked = True Then
                        If Not oLinkedData.LinkedDocuments Is Nothing Then
                            If oLinkedData.LinkedDocuments.Count > 0 Then
                                oLinkedData.LinkedDocuments = Nothing
                                updated = True
                            End If
                        End If
                    End If
                    If ChkLinkCAD.Checked = True Then
                        If Not oLinkedData.LinkedGeometries Is Nothing Then
                            If oLinkedData.LinkedGeometries.Count > 0 Then
                                oLinkedData.LinkedGeometries = Nothing
                                updated = True
                            End If
                        End If
                    End If
                    If updated = True Then
                        oSymbolProperty.SavelinkedData(oBlockreference, oLinkedData)
                    End If
                End If
            Next
        Catch ex As System.Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' The same pattern for envelopes, which are polylines opened as generic entities. Only model
    ''' data is cleared, and every display text on the envelope is set to an empty string rather
    ''' than recomputed. Envelope design data and the envelope's own links are left as they are.
    ''' </summary>
    Private Sub PurgeEnvelope(ByVal acTrans As Transaction, ByRef TotalItemsUpdated As Integer, ByVal TotalItemsToUpdate As Integer)
        Try
            Dim iCounter As Integer

            For iCounter = 0 To selHyDrawSystem.Envelopes.Count - 1
                Dim envelope As HyDrawSystem.Envelope
                envelope = selHyDrawSystem.Envelopes(iCounter)
                Dim acCurDb As Database = acdoc.Database
                Dim oObjectId As ObjectId
                oObjectId = acCurDb.GetObjectId(False, New Handle(envelope.Symbol.ShapeID), 0)
                Dim oEntity As Entity
                oEntity = acTrans.GetObject(oObjectId, OpenMode.ForWrite)
                If IncludeComponents = True Or IncludeSubItems = True Then
                    PurgeModelData(envelope.ModelData)
                    oSymbolProperty.SaveEnvelopeModelProperties(oEntity, envelope.ModelData)

                    Dim DisplayList As DisplayProperties
                    DisplayList = oSymbolProperty.ReadDisplayProperties(oEntity)
                    For Each oDisplayItem As DisplayPropertySpec In DisplayList
                        oSymbolProperty.UpdateEnvelopeDisplayText(oEntity.ObjectId, oDisplayItem.InternalName, "")
                    Next

                End If
                If IncludeCompAccessories = True Then
                    If envelope.Accessories.Count > 0 Then
                        For i As Integer = 0 To envelope.Accessories.Count - 1
                            PurgeModelData(envelope.Accessories(i).ModelData)
                            If ChkLinkDocs.Checked = True Then
                                envelope.Accessories(i).LinkedData.LinkedDocuments = Nothing
                            End If
                            If ChkLinkCAD.Checked = True Then
                                envelope.Accessories(i).LinkedData.LinkedGeometries = Nothing
                            End If
                        Next
                        oSymbolProperty.SaveEnvelopeAccessories(oEntity, envelope.Accessories)
                    End If
                End If
                If chkDesignNote.Checked = True Then
                    oSymbolProperty.SaveDesignNote(oEntity.ObjectId, "")
                End If
                TotalItemsUpdated = TotalItemsUpdated + 1
                ProgressBarUpdate.Value = (TotalItemsUpdated / TotalItemsToUpdate) * 100
                ProgressBarUpdate.Refresh()
            Next
        Catch ex As System.Exception

        End Try
    End Sub
    ''' <summary>
    ''' Handles port accessories only, and only when component accessories are included; the ports'
    ''' own data is not cleared. With this flag off, collected ports are never counted, so the bar
    ''' then ends below 100.
    ''' </summary>
    Private Sub PurgeAccessories(ByVal acTrans As Transaction, ByRef TotalItemsUpdated As Integer, ByVal TotalItemsToUpdate As Integer)
        If IncludeCompAccessories = True Then
            Try
                Dim iCounter As Integer
                For iCounter = 0 To selHyDrawSystem.Ports.Count - 1
                    Dim oPort As HyDrawSystem.Port
                    oPort = selHyDrawSystem.Ports(iCounter)
                    Dim acCurDb As Database = acdoc.Database
                    Dim oObjectId As ObjectId
                    oObjectId = acCurDb.GetObjectId(False, New Handle(oPort.Symbol.ShapeID), 0)
                    Dim oBlockreference As BlockReference
                    oBlockreference = acTrans.GetObject(oObjectId, OpenMode.ForRead)
                    If oPort.Accessories.Count > 0 Then
                        For i As Integer = 0 To oPort.Accessories.Count - 1
                            PurgeModelData(oPort.Accessories(i).ModelData)
                            If ChkLinkDocs.Checked = True Then
                                oPort.Accessories(i).LinkedData.LinkedDocuments = Nothing
                            End If
                            If ChkLinkCAD.Checked = True Then
                                oPort.Accessories(i).LinkedData.LinkedGeometries = Nothing
                            End If
                        Next
                        oSymbolProperty.SaveAccessories(oBlockreference, oPort.Accessories)
                    End If
                    ' The design notes of ports are cleared only inside this branch, so they
                    ' remain when component accessories are excluded.
                    If chkDesignNote.Checked = True Then
                        oSymbolProperty.SaveDesignNote(oBlockreference.ObjectId, "")
                    End If
                    TotalItemsUpdated = TotalItemsUpdated + 1
                    ProgressBarUpdate.Value = (TotalItemsUpdated / TotalItemsToUpdate) * 100
                    ProgressBarUpdate.Refresh()
                Next
            Catch ex As System.Exception

            End Try
        End If
    End Sub
    ''' <summary>
    ''' Clears each system accessory's selected model values and links in memory, then saves the
    ''' whole list once after the loop. An exception inside the loop skips that save, so none of the
    ''' changes are written.
    ''' </summary>
    Private Sub PurgeSystemAccessories(ByRef TotalItemsUpdated As Integer, ByVal TotalItemsToUpdate As Integer)
        If IncludeSystemAccessories = True Then
            If selHyDrawSystem.Accessories.Count > 0 Then
                Try
                    For i As Integer = 0 To selHyDrawSystem.Accessories.Count - 1
                        PurgeModelData(selHyDrawSystem.Accessories(i).ModelData)
                        If ChkLinkDocs.Checked = True Then
                            selHyDrawSystem.Accessories(i).LinkedData.LinkedDocuments = Nothing
                        End If
                        If ChkLinkCAD.Checked = True Then
                            selHyDrawSystem.Accessories(i).LinkedData.LinkedGeometries = Nothing
                        End If
                        TotalItemsUpdated = TotalItemsUpdated + 1
                        ProgressBarUpdate.Value = (TotalItemsUpdated / TotalItemsToUpdate) * 100
                        ProgressBarUpdate.Refresh()
                    Next
                    oSymbolProperty.SaveSystemAccessory(selHyDrawSystem.Accessories)

                Catch ex As System.Exception

                End Try
            End If
        End If
    End Sub
    ''' <summary>
    ''' Blanks in place each property whose InternalName is in ModelPropertiesToInclude.
    ''' CallDoEvents runs before the loop and before each property, so the panel repaints and a
    ''' cancel click is handled. Once UpdateCanceled is set, the remaining properties keep their
    ''' values; callers still save what was cleared, and the final Abort in PurgeProperties discards
    ''' it.
    ''' </summary>
    Private Sub PurgeModelData(ByRef hydModelData As HyDrawSystem.ModelData)
        CallDoEvents()
        If UpdateCanceled = True Then
            Exit Sub
        End If
        Dim oProperty As HyDrawSystem.PropertySpec
        For Each oProperty In hydModelData
            CallDoEvents()
            If UpdateCanceled = True Then
                Exit For
            End If
            If ModelPropertiesToInclude.Contains(oProperty.InternalName) = True Then
                hydModelData.Item(oProperty.InternalName).Value = ""
            End If
        Next
    End Sub
    ''' <summary>
    ''' The design-data twin of PurgeModelData, matching against DesignPropertiesToInclude.
    ''' </summary>
    Private Sub PurgeDesignData(ByRef hydDesignData As HyDrawSystem.DesignData)
        CallDoEvents()
        If UpdateCanceled = True Then
            Exit Sub
        End If
        Dim oProperty As HyDrawSystem.PropertySpec
        For Each oProperty In hydDesignData
            CallDoEvents()
            If UpdateCanceled = True Then
                Exit For
            End If
            If DesignPropertiesToInclude.Contains(oProperty.InternalName) = True Then
                hydDesignData.Item(oProperty.InternalName).Value = ""
            End If
        Next
    End Sub
    ''' <summary>
    ''' Filled from the checked items in ButtOK. An empty list means nothing of that kind is cleared
    ''' in memory.
    ''' </summary>
    Dim ModelPropertiesToInclude As New List(Of String)
    Dim DesignPropertiesToInclude As New List(Of String)
    ''' <summary>
    ''' Created on each Next for the active document.
    ''' </summary>
    Dim oConProperty As ConnectionProperties
    ''' <summary>
    ''' Set from chkSubSystems or from the fifth constructor argument. It lets component and
    ''' envelope data be listed and purged even when components are not included, and it turns on
    ''' the walk through sub system definitions.
    ''' </summary>
    Dim IncludeSubItems As Boolean = False
    ''' <summary>
    ''' A public check against the live check marks in the lists, not the name lists built in
    ''' ButtOK, so its answer follows the user's current choices.
    ''' </summary>
    Public Function IsPropertySelectedToUpdate(ByVal InternalName As String, ByVal DesignData As Boolean) As Boolean
        If DesignData = True Then
            Dim oDesignData As HyDrawSystem.PropertySpec
            For Each oDesignData In ChkBoxDesignData.CheckedItems
                If oDesignData.InternalName = InternalName Then
                    Return True
                End If
            Next
        Else
            Dim oModelData As HyDrawSystem.PropertySpec
            For Each oModelData In ChkBoxModelData.CheckedItems
                If oModelData.InternalName = InternalName Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function


    ''' <summary>
    ''' ItemCheck fires before the change is applied, so CheckedItems.Count still holds the old
    ''' count. With two items checked, unchecking one sees 2 and keeps OK enabled. With one checked,
    ''' unchecking it sees 1 and NewValue Unchecked (0), so OK is disabled unless design
    ''' properties are checked. Checking any item sees
    ''' NewValue Checked (1) and enables OK.
    ''' </summary>
    Private Sub ChkBoxModelData_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles ChkBoxModelData.ItemCheck

        If ChkBoxModelData.CheckedItems.Count > 1 Then
            ButtOK.Enabled = True
        Else
            If CType(e.NewValue, System.Int16) = 0 And ChkBoxDesignData.CheckedItems.Count = 0 Then
                ButtOK.Enabled = False
            Else
                ButtOK.Enabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Gives the form keyboard focus whenever the pointer enters it.
    ''' </summary>
    Private Sub frmPurgeProperties_MouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles Me.MouseEnter
        Me.Focus()
    End Sub

    Private Sub buttCancelUpdate_MouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles buttCancelUpdate.MouseEnter
        buttCancelUpdate.Focus()
    End Sub

    Private Sub butUpdateOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butUpdateOK.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Returns to the selection page and re-enables its buttons; the flags and lists are rebuilt on
    ''' the next Next click. The dialog's Enter and Esc buttons are not reset here.
    ''' </summary>
    Private Sub ButtBack_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtBack.Click
        PanelPurgePropertiesPanelPurgeProperties.Visible = False
        PanelSelection.Visible = True
        Me.Width = PanelSelection.Width + ChangeDimValueAccordingToDPI(10, Me)
        Me.Height = PanelSelection.Height + ChangeDimValueAccordingToDPI(40, Me)
        ButtSelectCancel.Enabled = True
        ButtSelectNext.Enabled = True
        lblStatus.Visible = False
    End Sub
    ''' <summary>
    ''' Pumps the Windows message queue three times so pending paint and click messages are handled
    ''' during the long purge. Any handler can run in between, including the cancel button on the
    ''' update panel.
    ''' </summary>
    Private Sub CallDoEvents()
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Next stays enabled while any of the four include boxes is checked. Only three of the boxes
    ''' raise this handler, so changing chkSubSystems alone does not re-run the test.
    ''' </summary>
    Private Sub chkComponents_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkComponents.CheckedChanged, chkCompAccessories.CheckedChanged, chkSystemAccessories.CheckedChanged
        If chkComponents.Checked = True Or chkCompAccessories.Checked = True Or chkSystemAccessories.Checked = True Or chkSubSystems.Checked = True Then
            ButtSelectNext.Enabled = True
        Else
            ButtSelectNext.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Runs once after the form is first displayed. StartPosition is Manual, so Windows applies no
    ''' placement of its own.
    ''' </summary>
    Private Sub frmPurgeProperties_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        CUtility.GetFormLocationAsPerScreen(Me)
    End Sub

    ''' <summary>
    ''' The same Tag toggle as BtnMAll1_Click, for the design list. These SetItemChecked calls do
    ''' not change ButtOK, because only the model list's ItemCheck is handled.
    ''' </summary>
    Private Sub BtnMAll2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnMAll2.Click
        Dim i As Integer
        For i = 0 To ChkBoxDesignData.Items.Count - 1
            ChkBoxDesignData.SetItemChecked(i, CType(BtnMAll2.Tag, Boolean))
        Next
        If BtnMAll2.Tag = 1 Then
            BtnMAll2.Tag = 0
            BtnMAll2.Text = resManager.GetString("None")
        Else
            BtnMAll2.Tag = 1
            BtnMAll2.Text = resManager.GetString("SelectAll")
        End If
    End Sub

    Private Sub ButtCancel_Click(sender As Object, e As EventArgs) Handles ButtCancel.Click
        Me.Close()
    End Sub

End Class
