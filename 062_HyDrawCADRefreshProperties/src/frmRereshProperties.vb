Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports VestLocalization
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports HyDrawSystem

Public Class frmRereshProperties

    Enum SelectionType
        AllPages = 1
        ActivePage = 2
        ActiveSelection = 3
    End Enum

    ''' <summary>
    ''' Reads and writes HyDraw data on entities of the active document. It is recreated on every
    ''' Next click, so it is bound to the document captured in acdoc at that moment.
    ''' </summary>
    Private oSymbolProperty As ObvaRia.SymbolProperty
    ''' <summary>
    ''' Object ids handed in by the caller. ReadDrawing classifies each one, and ButtOK_Click passes
    ''' the same collection to UpdateActiveHyDrawSystem after the write.
    ''' </summary>
    Private SelectedSymbolsID As ObjectIdCollection
    Private selType As SelectionType
    ''' <summary>
    ''' The four Include flags decide which symbol kinds are read, listed and rewritten.
    ''' ButtSelectNext_Click copies them from the check boxes, unless the six-argument constructor
    ''' set them together with ItemsSelected.
    ''' </summary>
    Private IncludeSystemAccessories As Boolean = False
    Private IncludeCompAccessories As Boolean = False
    Private IncludeComponents As Boolean = False
    Private Shared myInstance As frmRereshProperties
    ''' <summary>
    ''' In-memory model built by ReadDrawing. The refresh and purge passes edit the ModelData of its
    ''' objects and then save it back to the matching entities.
    ''' </summary>
    Private selHyDrawSystem As HyDrawSystem.HyDSystem
    ''' <summary>
    ''' Switches the dialog between refreshing from the library and blanking values. It changes the
    ''' title, whether ModelCode is offered, and which pass ButtOK_Click runs.
    ''' </summary>
    Private isPurgeProperties As Boolean = False
    ''' <summary>
    ''' Set by the cancel button and polled between properties. The passes still walk every symbol
    ''' but skip the work, and abort the transaction at the end when this is True.
    ''' </summary>
    Private UpdateCanceled As Boolean = False
    ''' <summary>
    ''' Keyed VB Collection, indexed from 1, of model codes for which the library returned nothing;
    ''' recreated before each refresh run.
    ''' </summary>
    Private ModelsMissingInLibrary As Collection
    ''' <summary>
    ''' Back colour for a checked image radio button, converted through ColorTranslator.FromOle.
    ''' </summary>
    Private Const SelectedColor As Integer = &H69D5F9
    ''' <summary>
    ''' True only through the six-argument constructor; Load then skips the selection panel and runs
    ''' the Next step at once.
    ''' </summary>
    Private ItemsSelected As Boolean = False
    Private acdoc As Document
    ''' <summary>
    ''' Shared across instances; both constructors call into it, so SetResourceManager must run
    ''' before either.
    ''' </summary>
    Private Shared resManager As ResManager
    ''' <summary>
    ''' Win32 list-box message that sets the item height, sent from Load so the rows of
    ''' ChkProperties follow the font and DPI.
    ''' </summary>
    Private Const lB_SETITEMHEIGHT As Integer = &H1A0
    ''' <summary>
    ''' When True, the entities inside a selected sub-system's block definition are read as separate
    ''' symbols.
    ''' </summary>
    Private IncludeSubItems As Boolean = False

    Private Declare Ansi Function SendMessageByNum Lib "user32" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As UInteger, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr

    ''' <summary>
    ''' Stores the localisation source for every instance; without a prior call both constructors
    ''' fail on resManager.
    ''' </summary>
    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
        resManager = oResourceManager
    End Sub

    ''' <summary>
    ''' The dialog starts on the selection panel; the caller supplies only the mode and the selected
    ''' symbols, and the user picks the item kinds.
    ''' </summary>
    Public Sub New(ByVal PurgeData As Boolean, ByVal SymbolsID As ObjectIdCollection)

        ' This call is required by the designer.
        InitializeComponent()
        isPurgeProperties = PurgeData
        SelectedSymbolsID = SymbolsID
        ' Relabels all controls and the title from the resource file after the designer has set
        ' the default English text.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
    End Sub

    ''' <summary>
    ''' Preset variant: the item kinds come from the caller, and ItemsSelected makes Load jump
    ''' straight to the property list.
    ''' </summary>
    Public Sub New(ByVal PurgeData As Boolean, ByVal SymbolsID As ObjectIdCollection, ByVal UpdateComponents As Boolean, ByVal UpdateCompAccessories As Boolean, ByVal UpdateSystemAccessories As Boolean, ByVal UpdateSubItems As Boolean)

        ' This call is required by the designer.
        InitializeComponent()
        isPurgeProperties = PurgeData
        SelectedSymbolsID = SymbolsID
        IncludeComponents = UpdateComponents
        IncludeCompAccessories = UpdateCompAccessories
        IncludeSystemAccessories = UpdateSystemAccessories
        IncludeSubItems = UpdateSubItems
        ItemsSelected = True
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
    End Sub


    Private Sub frmRereshProperties_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Clears the shared instance reference so later code does not reach the closed form
        ' through it.
        myInstance = Nothing
    End Sub

    Private Sub frmRereshProperties_Load(ByVal sender As System.Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Selection step: the form is sized to the selection panel alone, cutting off the other
        ' panels that the designer places to its right and below.
        If ItemsSelected = False Then
            Dim g As Graphics = Me.CreateGraphics()
            ' At exactly 120 DPI a wider margin is used: 20 and 45 scale to 25 and 56.25 px.
            ' Elsewhere 15 and 40 are scaled instead, e.g. 18.75 and 50 at 120/96.
            If g.DpiX = 120 Then
                Me.Width = PanelSelection.Width + ChangeDimValueAccordingToDPI(20, Me)
                Me.Height = PanelSelection.Height + ChangeDimValueAccordingToDPI(45, Me)
            Else
                Me.Width = PanelSelection.Width + ChangeDimValueAccordingToDPI(15, Me)
                Me.Height = PanelSelection.Height + ChangeDimValueAccordingToDPI(40, Me)
            End If
            g.Dispose()
            If isPurgeProperties = True Then
                Me.Text = resManager.GetString("PurgeProperties")
                ' Purge mode relabels the title and the list caption; the rest of the layout and
                ' flow is shared with refresh mode.
                Me.LblComp.Text = " " & resManager.GetString("SelectPropertiesToPurge")
            End If


            ' The selection radios sit on Panel3, which the designer keeps hidden; checking this
            ' one still runs its highlight handler.
            RadActivePage.Checked = True

            ' The selection panel's buttons answer Enter and Escape until ButtSelectNext_Click
            ' hands those keys to the property panel.
            Me.CancelButton = ButtSelectCancel
            Me.AcceptButton = ButtSelectNext
        Else
            ' Preset mode sizes the form to the property panel and fires the Next handler
            ' directly, so the selection panel is never used.
            Me.Width = PanelRefreshProperties.Width + ChangeDimValueAccordingToDPI(15, Me)
            Me.Height = PanelRefreshProperties.Height + ChangeDimValueAccordingToDPI(40, Me)
            If isPurgeProperties = True Then
                Me.Text = resManager.GetString("PurgeProperties")
            End If
            ButtSelectNext_Click(ButtSelectNext, EventArgs.Empty)
        End If
        ' Row height is the font height plus 4 px scaled by DPI: a 13 px font gives 17 px at 96
        ' DPI and 13 + 5 = 18 px at 120 DPI.
        Dim scale As Integer = Me.Font.Height + ChangeDimValueAccordingToDPI(4, Me)
        ' Needs the list's window handle, so it runs at load time; every row of ChkProperties
        ' takes this height.
        SendMessageByNum(ChkProperties.Handle, lB_SETITEMHEIGHT, 0, scale)
    End Sub

    Private Sub RadSelect_CheckedChanged(sender As Object, e As EventArgs) Handles RadSelect.CheckedChanged
        If RadSelect.Checked = True Then
            ' The checked image button gets the highlight colour; unchecking restores the control
            ' colour and the visual-style background.
            RadSelect.BackColor = System.Drawing.ColorTranslator.FromOle(SelectedColor)
        Else
            RadSelect.BackColor = System.Drawing.SystemColors.Control
            RadSelect.UseVisualStyleBackColor = True
        End If
    End Sub

    Private Sub RadActivePage_CheckedChanged(sender As Object, e As EventArgs) Handles RadActivePage.CheckedChanged
        If RadActivePage.Checked = True Then
            ' Same highlight rule as RadSelect, so exactly one of the pair is tinted.
            RadActivePage.BackColor = System.Drawing.ColorTranslator.FromOle(SelectedColor)
        Else
            RadActivePage.BackColor = System.Drawing.SystemColors.Control
            RadActivePage.UseVisualStyleBackColor = True
        End If
    End Sub


    Private Sub BtnMAll_Click(sender As Object, e As EventArgs) Handles BtnMAll.Click

        ' SetItemChecked gets the Tag converted to Boolean. The designer's string "1" becomes True
        ' and the later integer 0 becomes False, so the Tag chooses between checking all and
        ' clearing all.
        For cnt As Integer = 0 To ChkProperties.Items.Count - 1
            ChkProperties.SetItemChecked(cnt, BtnMAll.Tag)
        Next

        ' After a check-all the button reads None and OK is enabled; after a clear-all it reads
        ' Select All and OK is disabled. This overrides whatever ItemCheck set for each item
        ' during the loop.
        If BtnMAll.Tag = 1 Then
            BtnMAll.Tag = 0
            BtnMAll.Text = resManager.GetString("None")
            ButtOK.Enabled = True
        Else
            BtnMAll.Tag = 1
            BtnMAll.Text = resManager.GetString("SelectAll")
            ButtOK.Enabled = False
        End If


    End Sub

    Private Sub ButtSelectNext_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles ButtSelectNext.Click
        ' The document is captured here rather than in the constructor, so the read, the write and
        ' the settings all use the drawing that is active when Next is clicked.
        acdoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument

        ' Enter and Escape now target the property panel's OK and Cancel buttons.
        Me.AcceptButton = ButtOK
        Me.CancelButton = ButtCancel
        ButtSelectNext.Enabled = False
        ButtSelectCancel.Enabled = False
        lblStatus.Visible = True
        ' Repaints so the status label shows before ReadDrawing blocks the UI thread.
        Refresh()
        ' The check box states are copied only in interactive mode; preset mode keeps the flags
        ' set by the constructor.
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
        ' A fresh model and symbol reader on each pass, so going Back and then Next again does not
        ' add the same symbols to the collections twice.
        If Not selHyDrawSystem Is Nothing Then
            selHyDrawSystem = Nothing
        End If
        If Not oSymbolProperty Is Nothing Then
            oSymbolProperty = Nothing
        End If
        selHyDrawSystem = New HyDrawSystem.HyDSystem
        oSymbolProperty = New ObvaRia.SymbolProperty(acdoc)
        ReadDrawing()
        ' The list is cleared before filling because PopulateModelProps deduplicates against the
        ' items already present.
        ChkProperties.Items.Clear()
        propulateProperties()
        PanelRefreshProperties.Visible = True
        ' The property panel moves from its designer position to the top left and the form shrinks
        ' to fit it; the selection panel is then hidden.
        PanelRefreshProperties.Left = 2
        Me.Width = PanelRefreshProperties.Width + ChangeDimValueAccordingToDPI(10, Me)
        Me.Height = PanelRefreshProperties.Height + ChangeDimValueAccordingToDPI(40, Me)
        PanelSelection.Visible = False
    End Sub

    ''' <summary>
    ''' Scales a pixel value by the horizontal DPI relative to 96; e.g. 40 becomes 60 at 144 DPI.
    ''' With no form, the value is returned unchanged.
    ''' </summary>
    Public Shared Function ChangeDimValueAccordingToDPI(ByVal Value As Double, ByVal CurrentForm As System.Windows.Forms.Form) As Double
        Dim NewValue As Double
        Try
            If Not CurrentForm Is Nothing Then
                ' A Graphics object is created only to read DpiX, and is disposed straight after.
                Dim g As Graphics = CurrentForm.CreateGraphics()
                Dim factor As Double = g.DpiX / 96
                NewValue = CDbl(Value * factor)
                g.Dispose()
            Else
                NewValue = Value
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception

        End Try
        Return NewValue
    End Function

    ''' <summary>
    ''' Builds the union of property names offered for selection. The same Include flags later
    ''' choose which symbols the passes rewrite, so the list matches what can change.
    ''' </summary>
    Private Sub propulateProperties()
        Dim oComponent As Component
        For Each oComponent In selHyDrawSystem.Components
            ' Components holds the sub-systems, top-level components and, with sub-items, their
            ' children, so either flag lists their model data.
            If IncludeComponents = True Or IncludeSubItems = True Then
                PopulateModelProps(oComponent.ModelData)
            End If
            If IncludeCompAccessories = True Then
                Dim oAcc As Accessory
                For Each oAcc In oComponent.Accessories
                    PopulateModelProps(oAcc.ModelData)
                Next
            End If
        Next
        Dim oEnevelope As Envelope
        ' Envelope model properties are listed under the same rule as components.
        For Each oEnevelope In selHyDrawSystem.Envelopes
            If IncludeComponents = True Or IncludeSubItems = True Then
                PopulateModelProps(oEnevelope.ModelData)
            End If
            If IncludeCompAccessories = True Then
                Dim oAcc As Accessory
                For Each oAcc In oEnevelope.Accessories
                    PopulateModelProps(oAcc.ModelData)
                Next
            End If
        Next
        ' Connections and ports contribute only their accessories here, so they appear only under
        ' the accessory flag.
        If IncludeCompAccessories = True Then
            Dim oConn As Connection
            For Each oConn In selHyDrawSystem.Connections
                Dim oAcc As Accessory
                For Each oAcc In oConn.Accessories
                    PopulateModelProps(oAcc.ModelData)
                Next
            Next
            Dim oPort As Port
            For Each oPort In selHyDrawSystem.Ports
                Dim oAcc As Accessory
                For Each oAcc In oPort.Accessories
                    PopulateModelProps(oAcc.ModelData)
                Next
            Next
        End If
        ' System accessories come from ReadSystemAccessory, not from the selected entities.
        If IncludeSystemAccessories = True Then
            Dim oAcc As Accessory
            For Each oAcc In selHyDrawSystem.Accessories
                PopulateModelProps(oAcc.ModelData)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Adds each PropertySpec whose InternalName is not listed yet; IsPropertySelectedToUpdate
    ''' later matches checked items by InternalName. E.g. two components with ModelCode, Pressure
    ''' and Flow list Pressure and Flow in refresh mode, and all three in purge mode.
    ''' </summary>
    Private Sub PopulateModelProps(ByVal ModelData As ModelData)
        Dim mprop As HyDrawSystem.PropertySpec
        For Each mprop In ModelData
            Dim found As Boolean = False
            If ChkProperties.Items.Count > 0 Then
                For In1 As Integer = 0 To ChkProperties.Items.Count - 1
                    ' In refresh mode ModelCode is the library lookup key, so it counts as already
                    ' listed and is never offered. In purge mode it can be cleared like any other
                    ' value.
                    If (mprop.InternalName = "ModelCode" And isPurgeProperties = False) Or mprop.InternalName = ChkProperties.Items(In1).InternalName Then
                        found = True
                        Exit For
                    End If
                Next
            Else
                ' The same ModelCode rule for the very first property, when there is nothing in
                ' the list to compare with.
                If mprop.InternalName = "ModelCode" And isPurgeProperties = False Then found = True
            End If
            If found = False Then
                ChkProperties.Items.Add(mprop)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Fills selHyDrawSystem from the selection inside one transaction that only reads. An empty
    ''' selection leaves the model empty, and the property list stays empty.
    ''' </summary>
    Private Sub ReadDrawing()
        If SelectedSymbolsID.Count = 0 Then
            Exit Sub
        End If
        Dim tr As Transaction
        tr = acdoc.Database.TransactionManager.StartTransaction()
        Try
            Dim id As ObjectId
            ' Entities are read only when components or their accessories are wanted; with only
            ' sub-items checked, nothing is read in this block.
            If IncludeComponents = True Or IncludeCompAccessories = True Then
                For Each id In SelectedSymbolsID
                    Dim ent As Entity = tr.GetObject(id, OpenMode.ForRead)
                    ' Classification order matters: sub-system first, then valid symbols split
                    ' into port, envelope or component, then connectors. Any other entity is
                    ' ignored.
                    Dim hydrawIsSubSystem As Boolean = oSymbolProperty.IsValidSubSystem(ent)
                    If hydrawIsSubSystem = True Then
                        ' If the symbol is a sub system create a new component
                        Dim systemBlock As BlockReference = ent
                        Dim comp As Component = New Component
                        'Reading component properties from xdata and layer name
                        oSymbolProperty.ReadData(ent, comp)
                        ' The sub-system itself is kept as a component, so its own model data is
                        ' refreshed along with the rest.
                        selHyDrawSystem.Components.Add(comp)
                        ' With sub-items, every entity in the sub-system's block definition is
                        ' classified by the same rules as a top-level selection and added beside
                        ' it.
                        If IncludeSubItems = True Then
                            Dim systemBtr As BlockTableRecord = tr.GetObject(systemBlock.BlockTableRecord, OpenMode.ForRead)
                            For Each objID As ObjectId In systemBtr
                                Dim oEntity As Entity = tr.GetObject(objID, OpenMode.ForRead)
                                Dim hydrawIsValidSymbol As Boolean = oSymbolProperty.IsValidSymbol(oEntity)
                                If hydrawIsValidSymbol = True Then
                                    Dim hydrawIsPort As Boolean = oSymbolProperty.IsPortSymbol(oEntity)
                                    If hydrawIsPort = True Then
                                        Dim oPort As New Port
                                        'Reading component properties from xdata and layer name
                                        oSymbolProperty.ReadData(oEntity, oPort)
                                        selHyDrawSystem.Ports.Add(oPort)
                                    Else
                                        Dim hydrawIsEnvelope As Boolean = oSymbolProperty.IsEnvelope(oEntity)
                                        If hydrawIsEnvelope = True Then
                                            Dim env As New Envelope
                                            'Reading component properties from xdata and layer name
                                            oSymbolProperty.ReadData(oEntity, env)
                                            selHyDrawSystem.Envelopes.Add(env)
                                        Else
                                            Dim oComp As New Component
                                            'Reading component properties from xdata and layer name
                                            oSymbolProperty.ReadData(oEntity, oComp)
                                            selHyDrawSystem.Components.Add(oComp)
                                        End If
                                    End If
                                Else
                                    Dim hydrawIsConnector As Boolean = oSymbolProperty.IsHyDrawConnector(oEntity)
                                    If hydrawIsConnector = True Then
                                        Dim conn As New Connection
                                        'Reading connection properties from xdata and layer name
                                        oSymbolProperty.ReadData(oEntity, conn)
                                        selHyDrawSystem.Connections.Add(conn)
                                    End If
                                End If
                            Next
                        End If
                    Else
                        ' Top-level symbols follow the same port, envelope, component and
                        ' connector order as the children of a sub-system.
                        Dim hydrawIsValidSymbol As Boolean = oSymbolProperty.IsValidSymbol(ent)
                        If hydrawIsValidSymbol = True Then
                            Dim hydrawIsPort As Boolean = oSymbolProperty.IsPortSymbol(ent)
                            If hydrawIsPort = True Then
                                Dim oPort As New Port
                                'Reading component properties from xdata and layer name
                                oSymbolProperty.ReadData(ent, oPort)
                                selHyDrawSystem.Ports.Add(oPort)
                            Else
                                Dim hydrawIsEnvelope As Boolean = oSymbolProperty.IsEnvelope(ent)
                                If hydrawIsEnvelope = True Then
                                    Dim env As New Envelope
                                    'Reading component properties from xdata and layer name
                                    oSymbolProperty.ReadData(ent, env)
                                    selHyDrawSystem.Envelopes.Add(env)
                                Else
                                    Dim oComp As New Component
                                    'Reading component properties from xdata and layer name
                                    oSymbolProperty.ReadData(ent, oComp)
                                    selHyDrawSystem.Components.Add(oComp)
                                End If
                            End If
                        Else
                            Dim hydrawIsConnector As Boolean = oSymbolProperty.IsHyDrawConnector(ent)
                            If hydrawIsConnector = True Then
                                Dim conn As New Connection
                                'Reading connection properties from xdata and layer name
                                oSymbolProperty.ReadData(ent, conn)
                                selHyDrawSystem.Connections.Add(conn)
                            End If
                        End If
                    End If
                Next
            End If
            If IncludeSystemAccessories = True Then
                ' Adds the system accessories to the model whatever the selection holds.
                oSymbolProperty.ReadSystemAccessory(selHyDrawSystem)
            End If
            ' Nothing was opened for write, so committing only ends the transaction.
            tr.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ' An AutoCAD error stops the read; objects already added stay in selHyDrawSystem and
            ' are still listed.
            tr.Abort()
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, Me.Text)
        Finally
            tr.Dispose()
        End Try
    End Sub


    Private Sub ButtCancel_Click(sender As Object, e As EventArgs) Handles ButtCancel.Click
        ' This button and Escape on the property panel close the form without writing anything.
        Me.Close()
    End Sub

    Private Sub buttCancelUpdate_Click(sender As Object, e As EventArgs) Handles buttCancelUpdate.Click
        ' Only raises the flag. The running pass sees it at its next check after CallDoEvents, and
        ' the transaction is aborted at the end.
        UpdateCanceled = True
    End Sub

    Private Sub ButtSelectCancel_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles ButtSelectCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Runs the chosen pass after validation and confirmation, reports the results, pushes the
    ''' change to the active HyDraw system and closes the form.
    ''' </summary>
    Private Sub ButtOK_Click(sender As Object, e As EventArgs) Handles ButtOK.Click
        If ChkProperties.CheckedItems.Count = 0 Then
            MsgBox(resManager.GetString("SelectThePropertiesYouWantToUpdate"), MsgBoxStyle.OkOnly, Me.Text)
            Exit Sub
        End If
        If isPurgeProperties = True Then
            ' Purged data cannot be recovered once committed, so the purge needs an explicit OK;
            ' Cancel returns to the property list unchanged.
            If MsgBox(resManager.GetString("SelectedDataWillBePermanentlyRemoved") & Environment.NewLine & resManager.GetString("ClickOKToContinue"), MsgBoxStyle.OkCancel + MsgBoxStyle.Critical, Me.Text) = MsgBoxResult.Cancel Then Exit Sub
        End If

        ' Switches to the progress panel; Enter and Escape now target its OK and cancel buttons.
        AcceptButton = butUpdateOK
        CancelButton = buttCancelUpdate
        PanelUpdate.Left = 2
        PanelUpdate.Top = 2
        Me.Height = ChangeDimValueAccordingToDPI(140, Me)
        PanelRefreshProperties.Visible = False
        PanelUpdate.Visible = True

        ' Lets the panel switch paint before the long pass starts.
        CallDoEvents()
        Try
            If isPurgeProperties = False Then
                ' A new collection per run, so codes from an earlier run are not reported again.
                ModelsMissingInLibrary = New Collection
                RefreshProperties()
                lblUpdate.Text = resManager.GetString("SelectedDataUpdatedSuccessfully")
                If ModelsMissingInLibrary.Count > 0 Then
                    Dim str As String = String.Empty
                    ' Several codes are listed one per line under a heading; a single code is
                    ' quoted in one sentence. Collection indexes start at 1.
                    If ModelsMissingInLibrary.Count > 1 Then
                        str = resManager.GetString("FollowingModelsCouldNotBeUpdatedBecause") & " " & resManager.GetString("TheModelCodeDoesNotExistInTheLibrary")
                        For In1 As Integer = 1 To ModelsMissingInLibrary.Count
                            str = str & Environment.NewLine & ModelsMissingInLibrary(In1)
                        Next
                    Else
                        str = "'" & ModelsMissingInLibrary.Item(1) & "' " & resManager.GetString("CouldNotBeUpdatedBecause") & Environment.NewLine & resManager.GetString("TheModelCodeDoesNotExistInTheLibrary")
                    End If
                    MsgBox(str, MsgBoxStyle.OkOnly, Me.Text)
                End If
            Else
                PurgeProperties()
                lblUpdate.Text = resManager.GetString("SelectedDataRemovedSuccessfully")
            End If
            ' Runs after either pass, including a cancelled one, with the original selection and
            ' the system-accessory flag.
            HyDrawCAD_ObjectsManager.HyDrawObjectsManager.UpdateActiveHyDrawSystem(SelectedSymbolsID, IncludeSystemAccessories)
            oSymbolProperty = Nothing
            selHyDrawSystem = Nothing
            ' The lines below still run after Close. When a pass raises an error, Close is
            ' skipped and the form stays open with only the OK button active.
            Me.Close()
        Catch ex As System.Exception
            MsgBox(resManager.GetString("FollowingErrorOccurredWhileUpdatingTheDrawing") & Environment.NewLine & ex.Message, MsgBoxStyle.OkOnly, Me.Text)
        End Try
        buttCancelUpdate.Enabled = False
        butUpdateOK.Enabled = True
    End Sub
    ''' <summary>
    ''' Blanks the checked properties on every included symbol and writes them back, all inside one
    ''' transaction under a document lock. Cancelling or an AutoCAD error therefore discards the
    ''' writes made through that transaction.
    ''' </summary>
    Private Sub PurgeProperties()
        Dim settings As HyDrawCAD2024_Utility.Settings = HyDrawCAD2024_Utility.CUtility.ReadData(acdoc)
        Dim CurUnit As HyDrawCAD2024_Utility.Settings.EnumUnitType = settings.DrawingUnit
        settings = Nothing
        Dim processedSymbolsCount As Integer = 0
        ' The progress total counts all five collections. E.g. 3 components, 1 port and 1 envelope
        ' give 5, so after 2 processed symbols the bar shows 40.
        Dim totalSymbolsCout As Integer = selHyDrawSystem.Components.Count + selHyDrawSystem.Ports.Count + selHyDrawSystem.Connections.Count + selHyDrawSystem.Envelopes.Count + selHyDrawSystem.Accessories.Count
        Dim tr As Transaction
        tr = acdoc.Database.TransactionManager.StartTransaction()
        ' Writing to the drawing from the dialog needs the document locked. The lock is held
        ' through commit or abort, and released in Finally before the transaction is disposed.
        Dim documentLock As DocumentLock = acdoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Try
            For In1 As Integer = 0 To selHyDrawSystem.Components.Count - 1
                ' Components whose type is NONE are neither written nor counted, so the bar can
                ' stop short of 100.
                If selHyDrawSystem.Components(In1).ComponentType.ToString.ToUpperInvariant <> "NONE" Then
                    ' The stored ShapeID is turned back into a handle and looked up, and the
                    ' symbol is then opened for write as a block reference.
                    Dim id As ObjectId = acdoc.Database.GetObjectId(False, New Handle(selHyDrawSystem.Components(In1).Symbol.ShapeID), Nothing)
                    Dim objBlkRefFromLayout As BlockReference = CType(tr.GetObject(id, OpenMode.ForWrite), BlockReference)
                    If IncludeComponents = True Or IncludeSubItems = True Then
                        ' The model data is cleared in memory and saved back to the block. Then
                        ' the display texts of the purged properties are blanked.
                        PurgeModelData(selHyDrawSystem.Components(In1).ModelData)
                        oSymbolProperty.SaveModelProperties(objBlkRefFromLayout, selHyDrawSystem.Components(In1).ModelData)
                        Dim dispProp As HyDrawSystem.DisplayProperties = oSymbolProperty.ReadDisplayProperties(objBlkRefFromLayout)
                        Dim dProp As HyDrawSystem.DisplayPropertySpec
                        For Each dProp In dispProp
                            If IsPropertySelectedToUpdate(dProp.InternalName) = True Then
                                oSymbolProperty.UpdateDisplayText(objBlkRefFromLayout.ObjectId, dProp.DispalyName, dProp.InternalName, String.Empty)
                            End If
                        Next
                    End If
                    If IncludeCompAccessories = True Then
                        If selHyDrawSystem.Components(In1).Accessories.Count > 0 Then
                            For in2 As Integer = 0 To selHyDrawSystem.Components(In1).Accessories.Count - 1
                                Dim acc As Accessory = selHyDrawSystem.Components(In1).Accessories(in2)
                                PurgeModelData(acc.ModelData)
                            Next
                            ' Accessories are cleared one by one, then saved as a whole set on
                            ' their host symbol.
                            oSymbolProperty.SaveAccessories(objBlkRefFromLayout, selHyDrawSystem.Components(In1).Accessories)
                        End If
                    End If
                    processedSymbolsCount += 1
                    ' The ratio is a Double, multiplied by 100 and rounded into Value; e.g. 1 of 3
                    ' gives 33. A zero total never gets here, because every loop is then empty.
                    ProgressBarUpdate.Value = (processedSymbolsCount / totalSymbolsCout) * 100
                    ProgressBarUpdate.Refresh()
                End If
            Next
            For In1 As Integer = 0 To selHyDrawSystem.Envelopes.Count - 1
                Dim id As ObjectId = acdoc.Database.GetObjectId(False, New Handle(selHyDrawSystem.Envelopes(In1).Symbol.ShapeID), Nothing)
                ' Envelopes are opened as general entities and use the envelope-specific save and
                ' display helpers.
                Dim objBlkRefFromLayout As Entity = CType(tr.GetObject(id, OpenMode.ForWrite), Entity)
                If IncludeComponents = True Or IncludeSubItems = True Then
                    PurgeModelData(selHyDrawSystem.Envelopes(In1).ModelData)
                    oSymbolProperty.SaveEnvelopeModelProperties(objBlkRefFromLayout, selHyDrawSystem.Envelopes(In1).ModelData)
                    Dim dispProp As HyDrawSystem.DisplayProperties = oSymbolProperty.ReadDisplayProperties(objBlkRefFromLayout)
                    Dim dProp As HyDrawSystem.DisplayPropertySpec
                    For Each dProp In dispProp
                        If IsPropertySelectedToUpdate(dProp.InternalName) = True Then
                            oSymbolProperty.UpdateEnvelopeDisplayText(objBlkRefFromLayout.ObjectId, dProp.InternalName, String.Empty)
                        End If
                    Next
                End If
                If IncludeCompAccessories = True Then
                    If selHyDrawSystem.Envelopes(In1).Accessories.Count > 0 Then
                        For in2 As Integer = 0 To selHyDrawSystem.Envelopes(In1).Accessories.Count - 1
                            Dim acc As Accessory = selHyDrawSystem.Envelopes(In1).Accessories(in2)
                            PurgeModelData(acc.ModelData)
                        Next
                        oSymbolProperty.SaveEnvelopeAccessories(objBlkRefFromLayout, selHyDrawSystem.Envelopes(In1).Accessories)
                    End If
                End If
                processedSymbolsCount += 1
                ProgressBarUpdate.Value = (processedSymbolsCount / totalSymbolsCout) * 100
                ProgressBarUpdate.Refresh()
            Next

            ' Connections and ports are touched only for their accessories, so this whole block
            ' depends on the accessory flag.
            If IncludeCompAccessories = True Then
                For In1 As Integer = 0 To selHyDrawSystem.Connections.Count - 1
                    Dim id As ObjectId = acdoc.Database.GetObjectId(False, New Handle(selHyDrawSystem.Connections(In1).Symbol.ShapeID), Nothing)
                    Dim objConnectorFromLayout As Entity = CType(tr.GetObject(id, OpenMode.ForWrite), Entity)
                    If selHyDrawSystem.Connections(In1).Accessories.Count > 0 Then
                        For in2 As Integer = 0 To selHyDrawSystem.Connections(In1).Accessories.Count - 1
                            Dim acc As Accessory = selHyDrawSystem.Connections(In1).Accessories(in2)
                            PurgeModelData(acc.ModelData)
                        Next
                        oSymbolProperty.SaveAccessories(objConnectorFromLayout, selHyDrawSystem.Connections(In1).Accessories)
                    End If
                    processedSymbolsCount += 1
                    ProgressBarUpdate.Value = (processedSymbolsCount / totalSymbolsCout) * 100
                    ProgressBarUpdate.Refresh()
                Next
                For In1 As Integer = 0 To selHyDrawSystem.Ports.Count - 1
                    Dim id As ObjectId = acdoc.Database.GetObjectId(False, New Handle(selHyDrawSystem.Ports(In1).Symbol.ShapeID), Nothing)
                    Dim objPortFromLayout As BlockReference = CType(tr.GetObject(id, OpenMode.ForWrite), BlockReference)
                    If selHyDrawSystem.Ports(In1).Accessories.Count > 0 Then
                        For in2 As Integer = 0 To selHyDrawSystem.Ports(In1).Accessories.Count - 1
                            Dim acc As Accessory = selHyDrawSystem.Ports(In1).Accessories(in2)
                            PurgeModelData(acc.ModelData)
                        Next
                        oSymbolProperty.SaveAccessories(objPortFromLayout, selHyDrawSystem.Ports(In1).Accessories)
                    End If
                    processedSymbolsCount += 1
                    ProgressBarUpdate.Value = (processedSymbolsCount / totalSymbolsCout) * 100
                    ProgressBarUpdate.Refresh()
                Next
            End If
            ' System accessories have no host entity here. They are cleared and counted one by
            ' one, then saved once together.
            If IncludeSystemAccessories = True Then
                If selHyDrawSystem.Accessories.Count > 0 Then
                    For in2 As Integer = 0 To selHyDrawSystem.Accessories.Count - 1
                        Dim acc As Accessory = selHyDrawSystem.Accessories(in2)
                        PurgeModelData(acc.ModelData)
                        processedSymbolsCount += 1
                        ProgressBarUpdate.Value = (processedSymbolsCount / totalSymbolsCout) * 100
                        ProgressBarUpdate.Refresh()
                    Next
                    oSymbolProperty.SaveSystemAccessory(selHyDrawSystem.Accessories)
                End If
            End If
            ' Cancel is tested only here. All the loops above still ran, but PurgeModelData
            ' returned at once after the flag was set.
            If UpdateCanceled = True Then
                tr.Abort()
            Else
                tr.Commit()
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ' Only AutoCAD exceptions are caught; other exception types pass on to the caller
            ' after the Finally block has run.
            tr.Abort()
            Throw
        Finally
            documentLock.Dispose()
            tr.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Clears in place the value of each property that is checked in the list. Cancellation is
    ''' tested before the data and before each property.
    ''' </summary>
    Private Sub PurgeModelData(ByRef hydModelData As HyDrawSystem.ModelData)
        ' Pumping messages here is what lets the cancel button's click reach UpdateCanceled during
        ' the pass.
        CallDoEvents()
        If UpdateCanceled = True Then
            Exit Sub
        End If
        Dim ModelProp As HyDrawSystem.PropertySpec
        For Each ModelProp In hydModelData
            CallDoEvents()
            If UpdateCanceled = True Then
                Exit For
            End If
            If IsPropertySelectedToUpdate(ModelProp.InternalName) = True Then
                hydModelData.Item(ModelProp.InternalName).Value = String.Empty
            End If
        Next
    End Sub


    ''' <summary>
    ''' Walks the model as PurgeProperties does, but fills the values from the library by model
    ''' code. The whole pass runs in one locked transaction that commits or aborts as a unit.
    ''' </summary>
    Private Sub RefreshProperties()
        ' Library access object, disposed only after the transaction and lock are released.
        Dim oDataInterface As New TalvaBex.ComponentData
        Dim settings As HyDrawCAD2024_Utility.Settings = HyDrawCAD2024_Utility.CUtility.ReadData(acdoc)
        ' The drawing's unit setting is read once and passed to every library lookup.
        Dim CurUnit As HyDrawCAD2024_Utility.Settings.EnumUnitType = settings.DrawingUnit
        settings = Nothing
        Dim processedSymbolsCount As Integer = 0
        Dim totalSymbolsCout As Integer = selHyDrawSystem.Components.Count + selHyDrawSystem.Ports.Count + selHyDrawSystem.Connections.Count + selHyDrawSystem.Envelopes.Count + selHyDrawSystem.Accessories.Count
        Dim tr As Transaction
        tr = acdoc.Database.TransactionManager.StartTransaction()
        Dim documentLock As DocumentLock = acdoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Try
            For In1 As Integer = 0 To selHyDrawSystem.Components.Count - 1
                Dim strComponentType As String = selHyDrawSystem.Components(In1).ComponentType.ToString.ToUpperInvariant
                ' Both NONE and an empty type are skipped here, and skipped components do not
                ' count toward progress.
                If strComponentType <> "NONE" And strComponentType <> "" Then
                    Dim id As ObjectId = acdoc.Database.GetObjectId(False, New Handle(selHyDrawSystem.Components(In1).Symbol.ShapeID), Nothing)
                    Dim objBlkRefFromLayout As BlockReference = CType(tr.GetObject(id, OpenMode.ForWrite), BlockReference)
                    If IncludeComponents = True Or IncludeSubItems = True Then

                        ' Refreshes in memory, saves the model data to the block, then rewrites
                        ' all of the component's display texts.
                        RefreshModelData(selHyDrawSystem.Components(In1).ModelData, oDataInterface, CurUnit)
                        oSymbolProperty.SaveModelProperties(objBlkRefFromLayout, selHyDrawSystem.Components(In1).ModelData)
                        oSymbolProperty.UpdateAllDisplayPropertyValue(selHyDrawSystem.Components(In1), objBlkRefFromLayout.ObjectId)
                    End If
                    If IncludeCompAccessories = True Then
                        If selHyDrawSystem.Components(In1).Accessories.Count > 0 Then
                            For in2 As Integer = 0 To selHyDrawSystem.Components(In1).Accessories.Count - 1
                                Dim acc As Accessory = selHyDrawSystem.Components(In1).Accessories(in2)
                                RefreshModelData(acc.ModelData, oDataInterface, CurUnit)
                            Next
                            oSymbolProperty.SaveAccessories(objBlkRefFromLayout, selHyDrawSystem.Components(In1).Accessories)
                        End If
                    End If
                    processedSymbolsCount += 1
                    ' Same rounding as in the purge pass: the processed share times 100, rounded
                    ' to an integer percentage.
                    ProgressBarUpdate.Value = (processedSymbolsCount / totalSymbolsCout) * 100
                    ProgressBarUpdate.Refresh()
                End If
            Next
            ' Envelopes refresh their own model data under the component flags and their
            ' accessories under the accessory flag; each one advances the progress count.
            For In1 As Integer = 0 To selHyDrawSystem.Envelopes.Count - 1
                Dim id As ObjectId = acdoc.Database.GetObjectId(False, New Handle(selHyDrawSystem.Envelopes(In1).Symbol.ShapeID), Nothing)
                Dim objEnvelopeFromLayout As Entity = CType(tr.GetObject(id, OpenMode.ForWrite), Entity)
                If IncludeComponents = True Or IncludeSubItems = True Then
                    RefreshModelData(selHyDrawSystem.Envelopes(In1).ModelData, oDataInterface, CurUnit)
                    oSymbolProperty.SaveEnvelopeModelProperties(objEnvelopeFromLayout, selHyDrawSystem.Envelopes(In1).ModelData)
                End If
                If IncludeCompAccessories = True Then
                    If selHyDrawSystem.Envelopes(In1).Accessories.Count > 0 Then
                        For in2 As Integer = 0 To selHyDrawSystem.Envelopes(In1).Accessories.Count - 1
                            Dim acc As Accessory = selHyDrawSystem.Envelopes(In1).Accessories(in2)
                            RefreshModelData(acc.ModelData, oDataInterface, CurUnit)
                        Next
                        oSymbolProperty.SaveEnvelopeAccessories(objEnvelopeFromLayout, selHyDrawSystem.Envelopes(In1).Accessories)
                    End If
                End If
                processedSymbolsCount += 1
                ProgressBarUpdate.Value = (processedSymbolsCount / totalSymbolsCout) * 100
                ProgressBarUpdate.Refresh()
            Next
            If IncludeCompAccessories = True Then
                For In1 As Integer = 0 To selHyDrawSystem.Connections.Count - 1
                    Dim id As ObjectId = acdoc.Database.GetObjectId(False, New Handle(selHyDrawSystem.Connections(In1).Symbol.ShapeID), Nothing)
                    Dim objConnectorFromLayout As Entity = CType(tr.GetObject(id, OpenMode.ForWrite), Entity)
                    If selHyDrawSystem.Connections(In1).Accessories.Count > 0 Then
                        For in2 As Integer = 0 To selHyDrawSystem.Connections(In1).Accessories.Count - 1
                            Dim acc As Accessory = selHyDrawSystem.Connections(In1).Accessories(in2)
                            RefreshModelData(acc.ModelData, oDataInterface, CurUnit)
                        Next
                        oSymbolProperty.SaveAccessories(objConnectorFromLayout, selHyDrawSystem.Connections(In1).Accessories)
                    End If
                    processedSymbolsCount += 1
                    ProgressBarUpdate.Value = (processedSymbolsCount / totalSymbolsCout) * 100
                    ProgressBarUpdate.Refresh()
                Next
                For In1 As Integer = 0 To selHyDrawSystem.Ports.Count - 1
                    Dim id As ObjectId = acdoc.Database.GetObjectId(False, New Handle(selHyDrawSystem.Ports(In1).Symbol.ShapeID), Nothing)
                    Dim objPortFromLayout As BlockReference = CType(tr.GetObject(id, OpenMode.ForWrite), BlockReference)
                    If selHyDrawSystem.Ports(In1).Accessories.Count > 0 Then
                        For in2 As Integer = 0 To selHyDrawSystem.Ports(In1).Accessories.Count - 1
                            Dim acc As Accessory = selHyDrawSystem.Ports(In1).Accessories(in2)
                            RefreshModelData(acc.ModelData, oDataInterface, CurUnit)
                        Next
                        oSymbolProperty.SaveAccessories(objPortFromLayout, selHyDrawSystem.Ports(In1).Accessories)
                    End If
                    processedSymbolsCount += 1
                    ProgressBarUpdate.Value = (processedSymbolsCount / totalSymbolsCout) * 100
                    ProgressBarUpdate.Refresh()
                Next
            End If
            If IncludeSystemAccessories = True Then
                If selHyDrawSystem.Accessories.Count > 0 Then
                    For in2 As Integer = 0 To selHyDrawSystem.Accessories.Count - 1
                        Dim acc As Accessory = selHyDrawSystem.Accessories(in2)
                        RefreshModelData(acc.ModelData, oDataInterface, CurUnit)
                        processedSymbolsCount += 1
                        ProgressBarUpdate.Value = (processedSymbolsCount / totalSymbolsCout) * 100
                        ProgressBarUpdate.Refresh()
                    Next
                    oSymbolProperty.SaveSystemAccessory(selHyDrawSystem.Accessories)
                End If
            End If
            ' Cancellation aborts everything written through this transaction; otherwise all
            ' symbols commit together.
            If UpdateCanceled = True Then
                tr.Abort()
            Else
                tr.Commit()
            End If

        Catch ex As System.Exception
            ' Any exception aborts the whole pass and is passed on to ButtOK_Click once the
            ' library object is released.
            tr.Abort()
            Throw
        Finally
            documentLock.Dispose()
            tr.Dispose()
            ' Released after the lock and the transaction, as the last step of the pass.
            oDataInterface.Dispose()
            oDataInterface = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Looks up the symbol's ModelCode in the library for the drawing unit. It copies in the
    ''' non-empty library values of checked properties the symbol already has; properties the symbol
    ''' lacks are never added.
    ''' </summary>
    Private Sub RefreshModelData(ByRef hydModelData As HyDrawSystem.ModelData, ByVal oDataInterface As TalvaBex.ComponentData, ByVal CurUnit As HyDrawCAD2024_Utility.Settings.EnumUnitType)
        Dim modelcode As String
        ' Any exception inside is swallowed, leaving this symbol's data as far as it got and
        ' letting the pass go on to the next one.
        Try
            CallDoEvents()
            If UpdateCanceled = True Then
                Exit Sub
            End If

            modelcode = hydModelData.Item("ModelCode").Value
            ' Symbols without a model code are left untouched and are not reported.
            If modelcode <> String.Empty Then
                Dim modelProp As HyDrawSystem.Properties = oDataInterface.GetModelProperties(modelcode, CurUnit)
                ' An empty result is recorded as a missing code, once only, under the key "Key"
                ' plus the code; e.g. three symbols with code ABC give one entry.
                If modelProp.Count > 0 Then
                    Dim pSpec As HyDrawSystem.PropertySpec
                    For Each pSpec In modelProp
                        CallDoEvents()
                        If UpdateCanceled = True Then
                            Exit For
                        End If
                        ' An empty library value never overwrites existing data, and unchecked
                        ' properties are left as they are.
                        If pSpec.Value <> String.Empty And IsPropertySelectedToUpdate(pSpec.InternalName) = True Then
                            If hydModelData.PropertyExists(pSpec.InternalName) Then
                                hydModelData.Item(pSpec.InternalName).Value = pSpec.Value
                            End If
                        End If
                    Next
                Else
                    If ModelsMissingInLibrary.Contains("Key" & modelcode) = False Then
                        ModelsMissingInLibrary.Add(modelcode, "Key" & modelcode)
                    End If
                End If
            End If
        Catch ex As System.Exception

        End Try
    End Sub

    ''' <summary>
    ''' Linear scan of the checked items by InternalName, called once for each property of every
    ''' symbol during a pass.
    ''' </summary>
    Public Function IsPropertySelectedToUpdate(ByVal InternalName As String) As Boolean

        Dim mProp As HyDrawSystem.PropertySpec
        For Each mProp In ChkProperties.CheckedItems
            If mProp.InternalName = InternalName Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' ItemCheck fires before the state changes, so CheckedItems still holds the old set. With more
    ''' than one checked, at least one remains after any change; otherwise the new value decides.
    ''' </summary>
    Private Sub ChkProperties_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles ChkProperties.ItemCheck
        If ChkProperties.CheckedItems.Count > 1 Then
            ButtOK.Enabled = True
        Else
            ' CBool of the new CheckState: Unchecked gives False; Checked and Indeterminate give
            ' True.
            If CBool(e.NewValue) = True Then
                ButtOK.Enabled = True
            Else
                ButtOK.Enabled = False
            End If
        End If
    End Sub

    Private Sub frmRereshProperties_MouseEnter(sender As Object, e As EventArgs) Handles Me.MouseEnter
        ' Takes focus when the pointer enters, so the Enter and Escape buttons work without first
        ' clicking into the form.
        Me.Focus()
    End Sub

    Private Sub buttCancelUpdate_MouseEnter(sender As Object, e As EventArgs) Handles buttCancelUpdate.MouseEnter
        ' Moves focus to the cancel button while a pass runs and CallDoEvents keeps input flowing.
        buttCancelUpdate.Focus()
    End Sub

    Private Sub butUpdateOK_Click(sender As Object, e As EventArgs) Handles butUpdateOK.Click
        ' Closes the form that a failed pass left open.
        Me.Close()
    End Sub

    ''' <summary>
    ''' Returns to the selection panel with its buttons enabled again; the next Next click rereads
    ''' the drawing from scratch.
    ''' </summary>
    Private Sub butBack_Click(sender As Object, e As EventArgs) Handles butBack.Click
        PanelRefreshProperties.Visible = False
        PanelSelection.Visible = True
        Me.Width = PanelSelection.Width + ChangeDimValueAccordingToDPI(10, Me)
        Me.Height = PanelSelection.Height + ChangeDimValueAccordingToDPI(40, Me)
        ButtSelectCancel.Enabled = True
        ButtSelectNext.Enabled = True
        lblStatus.Visible = False
    End Sub
    ''' <summary>
    ''' Pumps the message queue three times, so repaints and button clicks, above all cancel, are
    ''' handled during the long passes. Any event handler of the form can run at this point.
    ''' </summary>
    Private Sub CallDoEvents()
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Next stays enabled while at least one box is checked, chkSubSystems included.
    ''' </summary>
    Private Sub chkComponents_CheckedChanged(sender As Object, e As EventArgs) Handles chkComponents.CheckedChanged, chkCompAccessories.CheckedChanged, chkSystemAccessories.CheckedChanged, chkSubSystems.CheckedChanged
        If chkComponents.Checked = True Or chkCompAccessories.Checked = True Or chkSystemAccessories.Checked = True Or chkSubSystems.Checked = True Then
            ButtSelectNext.Enabled = True
        Else
            ButtSelectNext.Enabled = False
        End If
    End Sub

    Private Sub frmRereshProperties_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        ' Repositions the form on screen through the shared utility once it has been shown.
        HyDrawCAD2024_Utility.CUtility.GetFormLocationAsPerScreen(Me)

    End Sub

    Private Sub PanelPurgeProperties_Paint(sender As Object, e As PaintEventArgs)

    End Sub
End Class
