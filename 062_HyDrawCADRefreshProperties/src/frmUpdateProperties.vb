Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports HyDrawCAD_ObjectsManager
Imports HyDrawSystem
Imports VestLocalization
Imports ObvaRia
Imports HyDrawCAD_Connections
Imports TalvaBex
Imports System.Xml

''' <summary>
''' Two-page dialog. On the selection page the user picks item kinds, and ButtSelectNext_Click reads
''' the chosen symbols into an in-memory HyDSystem through ReadDrawing. On the properties page the
''' Update button runs UpdateProperty, which merges library definitions into each item's model and
''' design data and writes everything back inside one transaction. Cancelling is cooperative: the
''' Cancel button's click handler on the progress page only sets UpdateCanceled, the long loops poll
''' it between Application.DoEvents calls, and a set flag makes UpdateProperty abort the transaction
''' so nothing reaches the drawing.
''' </summary>
Public Class frmUpdateProperties

    Enum SelectionType

        AllPages = 1
        'All pages of the drawing
        ActivePage = 2
        'Only on the active page
        ActiveSelection = 3
        'Any element that is selected in the currently active page

    End Enum

#Region "Variable declarations"

        ''' <summary>
        ''' Reads and writes symbol data for acDoc. Both constructors create it, and
        ''' ButtUpdate_Click sets it to Nothing after an update, so one instance of the form
        ''' supports one update run.
        ''' </summary>
        Dim oSymbolProperty As SymbolProperty
        ''' <summary>
        ''' The document that was active when the form was constructed. Every transaction, lock and
        ''' handle lookup goes through this document, not through whichever document is active
        ''' later.
        ''' </summary>
        Dim acDoc As Document
        ''' <summary>
        ''' Item-kind filters, taken from the check boxes in ButtSelectNext_Click or straight from
        ''' the second constructor. ReadDrawing honours only IncludeSystemAccessories and
        ''' IncludeSubItems; UpdateProperty applies the rest category by category.
        ''' </summary>
        Dim IncludeSystemAccessories As Boolean = False
        Dim IncludeCompAccessories As Boolean = False
        Dim IncludeComponents As Boolean = False
        Dim IncludePorts As Boolean = False
        Dim IncludeConnLines As Boolean = False
        ''' <summary>
        ''' In-memory model of the selection. Each Next click rebuilds it and UpdateProperty
        ''' consumes it. Its Components, Envelopes, Ports, Connections and Accessories lists decide
        ''' what gets updated and set the size of the progress bar.
        ''' </summary>
        Dim selHyDrawSystem As HyDrawSystem.HyDSystem
        ''' <summary>
        ''' Set by the progress page's Cancel button. UpdateData, UpdateConnectionData and
        ''' UpdateAccssoryData return early when it is true, and UpdateProperty then aborts its
        ''' transaction instead of committing.
        ''' </summary>
        Dim UpdateCanceled As Boolean = False
        ''' <summary>
        ''' Internal names queued for removal. Each is keyed "Key" plus the name so that Contains
        ''' can prevent the duplicate-key error Collection.Add raises. ButtUpdate_Click must create
        ''' these before UpdateProperty runs, because the update routines call Contains and Add on
        ''' them without checking for Nothing.
        ''' </summary>
        Dim ComponentUnusedModelProp As Collection
        Dim ComponentUnusedDesignProp As Collection
        ''' <summary>
        ''' Display names of properties whose data type was switched, keyed "Key" plus the display
        ''' name, so each name is recorded once per run however many items share it.
        ''' </summary>
        Dim ComponentDataTypeChanged As Collection
        Const SelectedColor As Integer = 6936057
        ''' <summary>
        ''' Modal log dialog shown by BtnErrorLog_Click. It is created in both constructors.
        ''' </summary>
        Dim ErrorLog As FErrorLog
        ''' <summary>
        ''' While false, BackgroundWorker1_DoWork keeps blinking the log button. BtnErrorLog_Click
        ''' sets it around the modal display of the log.
        ''' </summary>
        Dim Logviewd As Boolean = False
        Dim IsUpdateCompleted As Boolean = False
        ''' <summary>
        ''' Object ids passed in by the caller. ReadDrawing reads exactly these, and
        ''' ButtUpdate_Click passes the same collection to
        ''' HyDrawObjectsManager.UpdateActiveHyDrawSystem after the update.
        ''' </summary>
        Dim SelectedSymbolsID As ObjectIdCollection
        ''' <summary>
        ''' True only when the second constructor supplied the filters. Load then presses Next
        ''' automatically, and ButtSelectNext_Click leaves the Include flags as the constructor set
        ''' them, ignoring the check boxes.
        ''' </summary>
        Dim ItemsSelected As Boolean = False
        ''' <summary>
        ''' Shared by all instances. SetResourceManager must be called before either constructor
        ''' runs, because both constructors call UpdateFromResourceFile on it and ButtUpdate_Click
        ''' fetches its status and error texts through it.
        ''' </summary>
        Shared resManager As VestLocalization.ResManager
        Dim IncludeSubItems As Boolean = False
        ''' <summary>
        ''' Used twice for ordinary symbols: as the name of the extension-dictionary entry that
        ''' holds the Xrecord, and as the 1001 application-name value at the head of the buffer
        ''' built by GetBufferFromString.
        ''' </summary>
        Dim strXDataAppName As String = "VESTHyDraw"
        ''' <summary>
        ''' Plays the same two roles for envelopes; it is chosen whenever UpdateComponentCode is
        ''' called with isEnv True.
        ''' </summary>
        Dim strXDataEnvAppName As String = "VESTHyDrawEnv"

#End Region
#Region "Properties"
        ''' <summary>
        ''' Stores the localisation manager for every instance created afterwards. Call it once
        ''' before constructing the form.
        ''' </summary>
        Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
            resManager = oResourceManager
        End Sub
#End Region

#Region "Constructor"

        ''' <summary>
        ''' Interactive constructor: the user chooses item kinds on the selection page. The active
        ''' document is captured here, so the form must be built while the target drawing is active.
        ''' </summary>
        Public Sub New(ByVal SymbolsID As ObjectIdCollection)

            InitializeComponent()
            acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            oSymbolProperty = New SymbolProperty(acDoc)
            SelectedSymbolsID = SymbolsID
            ' Update any text in the form to reflect current language chosen by the user
            resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
            ' The log dialog is created up front so the log button can show it at any time without
            ' building it on demand.
            ErrorLog = New FErrorLog
        End Sub

        
        ''' <summary>
        ''' Scripted constructor: item kinds come from the arguments. ItemsSelected makes Load skip
        ''' straight to the properties page, and it also captures the active document at
        ''' construction time.
        ''' </summary>
        Public Sub New(ByVal SymbolsID As ObjectIdCollection, ByVal UpdateComponents As Boolean, ByVal UpdateExternalPorts As Boolean, ByVal UpdateConnections As Boolean, _
                       ByVal UpdateCompAccessories As Boolean, ByVal UpdateSystemAccessories As Boolean, ByVal UpdateSubItems As Boolean)

            InitializeComponent()
            SelectedSymbolsID = SymbolsID
            IncludeComponents = UpdateComponents
            IncludePorts = UpdateExternalPorts
            IncludeConnLines = UpdateConnections
            IncludeCompAccessories = UpdateCompAccessories
            IncludeSystemAccessories = UpdateSystemAccessories
            IncludeSubItems = UpdateSubItems
            ItemsSelected = True

            acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            oSymbolProperty = New SymbolProperty(acDoc)
            ' Update any text in the form to reflect current language chosen by the user
            resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
            ErrorLog = New FErrorLog
        End Sub

#End Region

#Region "Combo Change Events"

        ''' <summary>
        ''' The form opens on the selection page with the properties page collapsed. The base size
        ''' of 345 by 215 is scaled for screen DPI; at 144 DPI, for example, the width becomes 345 ×
        ''' 1.5 = 517.5 before conversion to whole pixels.
        ''' </summary>
        Private Sub frmUpdateProperties_Load(sender As Object, e As EventArgs) Handles MyBase.Load

            Me.Width = ChangeDimValueAccordingToDPI(345, Me)
            Me.Height = ChangeDimValueAccordingToDPI(215, Me)
            SplitContainerUpdateProp.Panel2Collapsed = True
            SplitContainerUpdateProp.Panel1Collapsed = False
            PanelSelection.Dock = DockStyle.Fill
            If ItemsSelected Then
                ' When the filters are already supplied, performing the Next click reads the
                ' drawing and switches pages during Load, so the user sees the properties page
                ' directly.
                ButtSelectNext.PerformClick()
            End If

        End Sub

#End Region

#Region "Next button event"

        ''' <summary>
        ''' Moves from the selection page to the properties page. The drawing is read synchronously
        ''' on the UI thread, so the status label is made visible and pending messages are pumped
        ''' first, which lets it paint before the work blocks the form.
        ''' </summary>
        Private Sub ButtSelectNext_Click(sender As Object, e As EventArgs) Handles ButtSelectNext.Click

            ' Enter and Escape now map to the properties page's Update and Cancel buttons instead
            ' of the selection page's Next and Cancel.
            Me.AcceptButton = ButtUpdate
            Me.CancelButton = ButtCancel
            lblStatus.Visible = True
            System.Windows.Forms.Application.DoEvents()
            System.Windows.Forms.Application.DoEvents()
            System.Windows.Forms.Application.DoEvents()

            ' Check-box values are copied only in the interactive case. In the scripted case the
            ' flags set by the constructor stand.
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
                If chkExternalPorts.Checked = True Then
                    IncludePorts = True
                Else
                    IncludePorts = False
                End If
                If ChkConnLines.Checked = True Then
                    IncludeConnLines = True
                Else
                    IncludeConnLines = False
                End If

                If chkSubSystems.Checked = True Then
                    IncludeSubItems = True
                Else
                    IncludeSubItems = False
                End If
            End If

            ' A new HyDSystem is created on every Next click. Going Back and pressing Next again
            ' therefore re-reads the selection instead of appending a second copy of every item to
            ' the lists.
            If Not selHyDrawSystem Is Nothing Then
                selHyDrawSystem = Nothing
            End If
            selHyDrawSystem = New HyDrawSystem.HyDSystem

            ' Fills selHyDrawSystem. With an empty selection it returns at once and the update
            ' later finds nothing to do.
            ReadDrawing()

            lblStatus.Visible = False

            SplitContainerUpdateProp.Panel2Collapsed = False
            SplitContainerUpdateProp.Panel1Collapsed = True
            PanelProperties.Dock = DockStyle.Fill
            ' The properties page measures 360 by 206 at 96 DPI and is scaled the same way as the
            ' other page sizes.
            Me.Height = ChangeDimValueAccordingToDPI(206, Me)
            Me.Width = ChangeDimValueAccordingToDPI(360, Me)

        End Sub


        ''' <summary>
        ''' Classifies each selected entity and reads its stored data into a new model object. A
        ''' sub-system goes into Components, and when IncludeSubItems is set every entity inside its
        ''' block definition is classified the same way: ports, envelopes, other symbols as
        ''' components, and polylines as connections. Entities that are neither symbols nor
        ''' polylines are ignored. Only the system-accessory and sub-item flags filter here.
        ''' </summary>
        Private Sub ReadDrawing()
            ' Read selected objects and populate in the class
            If (SelectedSymbolsID.Count) = 0 Then
                Exit Sub
            End If
            ' Read pass: the transaction is committed when reading succeeds and aborted on any
            ' exception. An exception also ends the loop, so the entities after the failing one
            ' are not read, while the objects already added to selHyDrawSystem stay in it.
            Dim objTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
            Try
                For Each soId As ObjectId In SelectedSymbolsID
                    Dim ent As Entity = objTrans.GetObject(soId, OpenMode.ForRead)
                    ' The sub-system test comes before the general symbol test, so an entity that
                    ' passes both is handled as a sub-system.
                    If oSymbolProperty.IsValidSubSystem(ent) = True Then
                        ' This is a component
                        Dim boRef As BlockReference = ent
                        Dim oComp As New HyDrawSystem.Component
                        oComp = New HyDrawSystem.Component
                        oSymbolProperty.ReadData(ent, oComp)
                        selHyDrawSystem.Components.Add(oComp)
                        If IncludeSubItems = True Then
                            'read data for all child elements
                            Dim blReference As BlockTableRecord = objTrans.GetObject(boRef.BlockTableRecord, OpenMode.ForRead)
                            For Each idR As ObjectId In blReference
                                Dim ent1 As Entity = objTrans.GetObject(idR, OpenMode.ForRead)
                                If oSymbolProperty.IsValidSymbol(ent1) = True Then
                                    If oSymbolProperty.IsPortSymbol(ent1) = True Then
                                        ' It is an  port
                                        Dim oPort As New HyDrawSystem.Port
                                        oSymbolProperty.ReadData(ent1, oPort)
                                        selHyDrawSystem.Ports.Add(oPort)
                                    ElseIf oSymbolProperty.IsEnvelope(ent1) = True Then
                                        Dim oEnvelope As New HyDrawSystem.Envelope
                                        oSymbolProperty.ReadData(ent1, oEnvelope)
                                        selHyDrawSystem.Envelopes.Add(oEnvelope)
                                    Else
                                        Dim oComponent As New HyDrawSystem.Component
                                        oSymbolProperty.ReadData(ent1, oComponent)
                                        selHyDrawSystem.Components.Add(oComponent)
                                    End If
                                Else
                                    ' Among non-symbol entities inside a sub-system, only
                                    ' polylines become connections.
                                    If TypeOf ent1 Is Polyline = True Then
                                        Dim oconnection As New HyDrawSystem.Connection
                                        oSymbolProperty.ReadData(ent1, oconnection)
                                        selHyDrawSystem.Connections.Add(oconnection)
                                    End If
                                End If

                            Next
                        End If
                    Else
                        ' Top-level entities use the same classification as the children: port
                        ' first, then envelope, and any other valid symbol becomes a component.
                        If oSymbolProperty.IsValidSymbol(ent) = True Then
                            If oSymbolProperty.IsPortSymbol(ent) = True Then
                                ' It is an  port
                                Dim oPort As New HyDrawSystem.Port
                                oSymbolProperty.ReadData(ent, oPort)
                                selHyDrawSystem.Ports.Add(oPort)
                            ElseIf oSymbolProperty.IsEnvelope(ent) = True Then
                                Dim oEnvelope As New HyDrawSystem.Envelope
                                oSymbolProperty.ReadData(ent, oEnvelope)
                                selHyDrawSystem.Envelopes.Add(oEnvelope)
                            Else
                                Dim oComponent As New HyDrawSystem.Component
                                oComponent = New HyDrawSystem.Component
                                oSymbolProperty.ReadData(ent, oComponent)
                                selHyDrawSystem.Components.Add(oComponent)

                            End If
                        Else
                            ' A selected polyline that is not a recognised symbol is read as a
                            ' connection line.
                            If TypeOf ent Is Polyline = True Then
                                Dim oconnection As New HyDrawSystem.Connection
                                oSymbolProperty.ReadData(ent, oconnection)
                                selHyDrawSystem.Connections.Add(oconnection)
                            End If
                        End If

                    End If

                Next
                ' System accessories are not tied to any selected entity; ReadSystemAccessory
                ' receives only the model object to fill.
                If IncludeSystemAccessories = True Then
                    oSymbolProperty.ReadSystemAccessory(selHyDrawSystem)
                End If
                objTrans.Commit()
            Catch ex As Exception
                objTrans.Abort()
                MsgBox(ex.Message, , Me.Text)
            Finally
                objTrans.Dispose()
            End Try
        End Sub

#End Region
#Region "Private Methods"

        ''' <summary>
        ''' Cancel on the properties page closes the form without touching the drawing, like Cancel
        ''' on the selection page.
        ''' </summary>
        Private Sub ButtCancel_Click(sender As Object, e As EventArgs) Handles ButtCancel.Click
            Me.Close()

        End Sub
        ''' <summary>
        ''' Only raises the flag. The running update notices it at its next DoEvents poll, and
        ''' UpdateProperty then aborts its transaction and closes the form.
        ''' </summary>
        Private Sub ButtUpdateCancel_Click(sender As Object, e As EventArgs) Handles ButCancelUpdate.Click
            UpdateCanceled = True
        End Sub
        Private Sub ButtSelectCancel_Click(sender As Object, e As EventArgs) Handles ButtSelectCancel.Click
            Me.Close()
        End Sub
        ''' <summary>
        ''' Scales a size given at 96 DPI to the form's actual horizontal DPI as value × DpiX / 96;
        ''' for example, 200 at 120 DPI gives 250. Without a form the value is returned unchanged.
        ''' The Graphics object is created only to read DpiX and is disposed right after.
        ''' </summary>
        Public Shared Function ChangeDimValueAccordingToDPI(ByVal Value As Double, ByVal CurrentForm As Form) As Double
            Try
                If CurrentForm IsNot Nothing Then
                    Dim GraphicObj As Graphics = CurrentForm.CreateGraphics()
                    Dim scaleFactor As Double = (GraphicObj.DpiX / 96.0F)

                    ChangeDimValueAccordingToDPI = Value * scaleFactor
                    GraphicObj.Dispose()
                Else
                    ChangeDimValueAccordingToDPI = Value
                End If

            Catch ex As Exception

            End Try
        End Function

        ''' <summary>
        ''' Runs the whole update synchronously on the UI thread. It swaps the options panel for the
        ''' progress panel, creates the three name collections UpdateProperty depends on, runs the
        ''' update, refreshes the add-in's view of the selected symbols and closes the form. Any
        ''' exception that escapes these steps is shown in a message box, and the form stays open on
        ''' the progress page.
        ''' </summary>
        Private Sub ButtUpdate_Click(sender As Object, e As EventArgs) Handles ButtUpdate.Click


            ' Pumping messages several times lets the button click finish painting before the long
            ' synchronous work starts.
            System.Windows.Forms.Application.DoEvents()
            System.Windows.Forms.Application.DoEvents()
            System.Windows.Forms.Application.DoEvents()
            System.Windows.Forms.Application.DoEvents()

            Try
                ' The options panel is hidden and the progress panel takes its place and fills the
                ' page, so the check boxes cannot change while the update reads them.
                PanelProperties.Visible = False

                PanelUpdate.Top = PanelSelectProp.Top
                PanelUpdate.Location = PanelSelectProp.Location
                PanelUpdate.Visible = True
                PanelUpdate.Dock = DockStyle.Fill

                Me.Height = ChangeDimValueAccordingToDPI(135, Me)
                Me.Width = ChangeDimValueAccordingToDPI(350, Me)

                ' Status text is looked up through the shared resource manager, so it follows the
                ' user's language like the rest of the form.
                lblUpdate.Text = resManager.GetString("UpdatingProperties") 'Updating Properties

                ' These must exist before UpdateProperty runs: the update routines call Contains
                ' and Add on them without checking for Nothing.
                ComponentUnusedModelProp = New Collection
                ComponentUnusedDesignProp = New Collection
                ComponentDataTypeChanged = New Collection
                Me.AcceptButton = BtnOK
                Me.CancelButton = ButtCancel

                UpdateProperty()
                ' Runs once UpdateProperty returns, whether its transaction was committed or
                ' aborted by a cancel, and passes the caller's original selection so the add-in's model of
                ' those symbols is refreshed.
                HyDrawObjectsManager.UpdateActiveHyDrawSystem(SelectedSymbolsID, True)
                ComponentUnusedModelProp = Nothing
                ComponentUnusedDesignProp = Nothing
                ComponentDataTypeChanged = Nothing
                ' After these helpers are released the instance cannot run a second update; the
                ' form closes next.
                oSymbolProperty = Nothing
                selHyDrawSystem = Nothing
                lblUpdate.Text = resManager.GetString("UpdateCompleted") 'Update Completed
                IsUpdateCompleted = True

                ' The form closes as soon as the update succeeds, without waiting for the OK
                ' button.
                Me.Close()

            Catch ex As Exception
                ' The error text and the exception message are shown together, titled with the
                ' form's caption; the drawing state depends on how far UpdateProperty got.
                MsgBox(resManager.GetString("FollowingErrorOccurredWhileUpdatingTheDrawing") & Environment.NewLine & ex.Message, , Me.Text)
            End Try
        End Sub

#End Region
#Region "UpdateProperty"
        ''' <summary>
        ''' Walks the model one category at a time: components, envelopes, ports, connections, then
        ''' system accessories. For each item it fetches the library's default definitions, merges
        ''' them through UpdateData or UpdateConnectionData, saves the data back to the entity and
        ''' refreshes its display formats. For components and envelopes it also patches the
        ''' component code. All writes share one transaction under a document lock, committed only
        ''' when no exception escaped and the user did not cancel.
        ''' </summary>
        Private Sub UpdateProperty()
            Dim ComponentInterface As ComponentData
            Dim UnitCode As HyDrawCAD2024_Utility.Settings
            ComponentInterface = New ComponentData
            ' The drawing unit is read once and passed to every library lookup below.
            UnitCode = HyDrawCAD2024_Utility.CUtility.ReadData(acDoc)

            Dim CurUnit As HyDrawCAD2024_Utility.Settings.EnumUnitType = UnitCode.DrawingUnit
            Dim TextSize As Double = UnitCode.DisplayTextSizeMM
            Dim TextSizeIn As Double = UnitCode.DisplayTextSizeIN * 1.2
            UnitCode = Nothing
            Dim Count As Integer = 0
            ' Denominator of the progress bar; the loops below add one per processed item. For
            ' example, 3 components, 2 ports and 3 connections give a total of 8, and after the
            ' fourth item the bar shows (4 / 8) × 100 = 50.
            Dim TotalCount As Integer = selHyDrawSystem.Components.Count + selHyDrawSystem.Ports.Count + selHyDrawSystem.Connections.Count + selHyDrawSystem.Accessories.Count + selHyDrawSystem.Envelopes.Count
            Dim oHydraw As TalvaBex.HyDrawGenData = New TalvaBex.HyDrawGenData
            ' Writing from a form event needs the document lock. The lock and the transaction are
            ' both released in Finally, whatever the outcome.
            Dim objTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
            Dim lock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            Try
                ' GetApplicationID runs for an item only when its application name differs from
                ' the last name cached in ApplicationName. For example, three items from
                ' applications A, A and B trigger two lookups in that branch.
                Dim ApplicationName As String = ""
                Dim ApplicationID As Integer
                Dim cs As Integer
                Dim prid As ObjectId
                Dim curPartBR As BlockReference
                For cs = 0 To selHyDrawSystem.Components.Count - 1
                    ' Components whose type reads NONE are skipped entirely and do not count
                    ' toward progress.
                    If selHyDrawSystem.Components(cs).ComponentType.ToString.ToUpperInvariant <> "NONE" Then
                        ' A failure on one component is passed on to the outer Catch, which
                        ' aborts every change, as for a failure in the envelope, port and
                        ' connection loops.
                        Try
                            ' The model stores each symbol's handle as ShapeID. The handle is
                            ' turned back into an ObjectId in this database, and the entity is
                            ' opened for write because its stored data will be replaced.
                            prid = acDoc.Database.GetObjectId(False, New Handle(selHyDrawSystem.Components(cs).Symbol.ShapeID), 0)
                            curPartBR = objTrans.GetObject(prid, OpenMode.ForWrite)
                            ' Sub-system children were read into Components, so IncludeSubItems on
                            ' its own also lets components through this branch.
                            If IncludeComponents = True Or IncludeSubItems = True Then

                                If ApplicationName <> selHyDrawSystem.Components(cs).Application Then
                                    ApplicationName = selHyDrawSystem.Components(cs).Application
                                    ApplicationID = oHydraw.GetApplicationID(ApplicationName)
                                End If
                                ' The type is read back from the entity rather than from the model
                                ' and resolved to a library id for the current application. An id
                                ' of 0 leaves the item's properties untouched.
                                Dim CompType As String = oSymbolProperty.GetComponentType(curPartBR)
                                Dim CompTypeID As Integer = ComponentInterface.GetCompTypeIDFromCompType(CompType, ApplicationID)
                                If CompTypeID > 0 Then


                                    Dim DefaultPropsFromLibrary As HyDrawSystem.Properties = ComponentInterface.GetPropertiesInsertSymbolByID(CompTypeID, ApplicationID, CurUnit)
                                    Dim DefaultDesignPropsFromLibrary As HyDrawSystem.Properties = ComponentInterface.GetComponentDesignPropertiesInsertSymbolByID(CompTypeID, ApplicationID, CurUnit)
                                    ' The merged data is saved to the entity before the display
                                    ' formats are refreshed and their values rewritten, and the
                                    ' component code is patched last on the stored record.
                                    UpdateData(selHyDrawSystem.Components(cs), CompType, DefaultPropsFromLibrary, DefaultDesignPropsFromLibrary, CurUnit, curPartBR, oSymbolProperty)
                                    oSymbolProperty.SaveModelProperties(curPartBR, selHyDrawSystem.Components(cs).ModelData)
                                    oSymbolProperty.SaveDesignProperties(curPartBR, selHyDrawSystem.Components(cs).DesignData)
                                    'Procedure after update is to Update Display Data
                                    Dim DefaultDisplayProps As DataTable = ComponentInterface.GetComponentDisplayProperties(CompTypeID)
                                    ' The three option check boxes are passed straight through, so
                                    ' display formats follow the same add, update and delete
                                    ' choices as the properties.
                                    oSymbolProperty.RefreshDisplayProperty(curPartBR.ObjectId, CompType, DefaultDisplayProps, ChkAddNewDispProp.Checked, ChkUpdatePropDef.Checked, ChkDelUnUsedProp.Checked, ComponentInterface, oHydraw)
                                    oSymbolProperty.UpdateAllDisplayPropertyValue(selHyDrawSystem.Components(cs), curPartBR.ObjectId)
                                    UpdateComponentCode(selHyDrawSystem.Components(cs), oSymbolProperty, objTrans, acDoc, ComponentInterface, "InternalProperties", False)
                                Else
                                End If
                            End If
                            If IncludeCompAccessories = True Then
                                If selHyDrawSystem.Components(cs).Accessories.Count > 0 Then
                                    ' All accessories of an item are resolved against the
                                    ' application of its first accessory.
                                    ApplicationID = oHydraw.GetApplicationID(selHyDrawSystem.Components(cs).Accessories(0).Application)
                                    ApplicationName = ""
                                    For ca As Integer = 0 To selHyDrawSystem.Components(cs).Accessories.Count - 1
                                        UpdateAccssoryData(selHyDrawSystem.Components(cs).Accessories(ca), ComponentInterface, CurUnit, ApplicationID)
                                    Next
                                    UpdateComponentCode(selHyDrawSystem.Components(cs), oSymbolProperty, objTrans, acDoc, ComponentInterface, "Accessories", False)
                                    oSymbolProperty.SaveAccessories(curPartBR, selHyDrawSystem.Components(cs).Accessories)
                                End If
                            End If
                            Count = Count + 1
                            Try
                                ' A value outside 0 to 100, or a total of 0, makes this assignment
                                ' throw. The empty Catch keeps such a progress glitch from
                                ' interrupting the update.
                                ProgressBarUpdate.Value = (Count / TotalCount) * 100
                            Catch oex As Exception
                            End Try
                            ' Pumping messages repaints the bar and lets a click on Cancel reach
                            ' its handler.
                            System.Windows.Forms.Application.DoEvents()
                            System.Windows.Forms.Application.DoEvents()
                        Catch ex As Exception
                            Throw
                        End Try

                    End If

                Next
                ' The unused-name collections are emptied before the envelope pass, and again
                ' before the port pass.
                ComponentUnusedModelProp = New Collection
                ComponentUnusedDesignProp = New Collection
                For ev As Integer = 0 To selHyDrawSystem.Envelopes.Count - 1
                    Dim prid2 As ObjectId = acDoc.Database.GetObjectId(False, New Handle(selHyDrawSystem.Envelopes(ev).Symbol.ShapeID), 0)
                    Dim curEnvBR As Entity = objTrans.GetObject(prid2, OpenMode.ForWrite)

                    ' Envelope properties are refreshed only when IncludeComponents is set;
                    ' IncludeSubItems does not open this branch as it does for components.
                    If IncludeComponents = True Then

                        If ApplicationName <> selHyDrawSystem.Envelopes(ev).Application Then
                            ApplicationName = selHyDrawSystem.Envelopes(ev).Application
                            ApplicationID = oHydraw.GetApplicationID(ApplicationName)
                        End If
                        Dim CompType As String = oSymbolProperty.GetComponentType(curEnvBR)
                        Dim CompTypeID As Integer = ComponentInterface.GetCompTypeIDFromCompType(CompType, ApplicationID)

                        ' An envelope type the library does not know falls back to the
                        ' Miscellaneous type, so the envelope still receives definitions when its
                        ' own type is missing.
                        If CompTypeID = 0 Then
                            CompType = "Miscellaneous"
                            CompTypeID = ComponentInterface.GetCompTypeIDFromCompType(CompType, ApplicationID)
                        End If

                        If CompTypeID > 0 Then


                            Dim DefaultPropsFromLibrary As HyDrawSystem.Properties = ComponentInterface.GetPropertiesInsertSymbolByID(CompTypeID, ApplicationID, CurUnit, """")
                            Dim DefaultDesignPropsFromLibrary As HyDrawSystem.Properties = ComponentInterface.GetComponentDesignPropertiesInsertSymbolByID(CompTypeID, ApplicationID, CurUnit)
                            UpdateData(selHyDrawSystem.Envelopes(ev), CompType, DefaultPropsFromLibrary, DefaultDesignPropsFromLibrary, CurUnit, curEnvBR, oSymbolProperty)
                            oSymbolProperty.SaveEnvelopeModelProperties(curEnvBR, selHyDrawSystem.Envelopes(ev).ModelData)
                            oSymbolProperty.SaveEnvelopeDesignProperties(curEnvBR, selHyDrawSystem.Envelopes(ev).DesignData)
                            'Procedure after update is to Update Display Data
                            Dim DefaultDisplayProps As DataTable = ComponentInterface.GetComponentDisplayProperties(CompTypeID)
                            oSymbolProperty.RefreshDisplayProperty(curEnvBR.ObjectId, CompType, DefaultDisplayProps, ChkAddNewDispProp.Checked, ChkUpdatePropDef.Checked, ChkDelUnUsedProp.Checked, ComponentInterface, oHydraw)
                            oSymbolProperty.UpdateAllDisplayPropertyValue(selHyDrawSystem.Envelopes(ev), curEnvBR.ObjectId)
                            ' isEnv True makes the code patch use the envelope application name
                            ' for both the dictionary entry and the buffer.
                            UpdateComponentCode(selHyDrawSystem.Envelopes(ev), oSymbolProperty, objTrans, acDoc, ComponentInterface, "InternalProperties", True)
                        Else
                        End If

                    End If

                    If IncludeCompAccessories = True Then
                        If selHyDrawSystem.Envelopes(ev).Accessories.Count > 0 Then
                            ApplicationID = oHydraw.GetApplicationID(selHyDrawSystem.Envelopes(ev).Accessories(0).Application)
                            ApplicationName = ""
                            For ca As Integer = 0 To selHyDrawSystem.Envelopes(ev).Accessories.Count - 1
                                UpdateAccssoryData(selHyDrawSystem.Envelopes(ev).Accessories(ca), ComponentInterface, CurUnit, ApplicationID)
                            Next
                            UpdateComponentCode(selHyDrawSystem.Envelopes(ev), oSymbolProperty, objTrans, acDoc, ComponentInterface, "Accessories", True)
                            oSymbolProperty.SaveEnvelopeAccessories(curEnvBR, selHyDrawSystem.Envelopes(ev).Accessories)
                        End If
                    End If
                    Count = Count + 1
                    Try
                        ProgressBarUpdate.Value = (Count / TotalCount) * 100
                    Catch ex As Exception
                    End Try
                    System.Windows.Forms.Application.DoEvents()
                    System.Windows.Forms.Application.DoEvents()

                Next

                ComponentUnusedModelProp = New Collection
                ComponentUnusedDesignProp = New Collection
                ' Ports take their definitions from ExternalPortData without any type id, and
                ' every port is handled under the fixed type PORT.
                Dim ExtPortInterface As ExternalPortData
                ExtPortInterface = New ExternalPortData
                For cp As Integer = 0 To selHyDrawSystem.Ports.Count - 1
                    Dim prid3 As ObjectId = acDoc.Database.GetObjectId(False, New Handle(selHyDrawSystem.Ports(cp).Symbol.ShapeID), 0)
                    Dim curPortBR As BlockReference = objTrans.GetObject(prid3, OpenMode.ForWrite)
                    If IncludePorts = True Then

                        If ApplicationName <> selHyDrawSystem.Ports(cp).Application Then
                            ApplicationName = selHyDrawSystem.Ports(cp).Application
                            ApplicationID = oHydraw.GetApplicationID(ApplicationName)
                        End If

                        Dim DefaultPropsFromLibrary As HyDrawSystem.Properties = ExtPortInterface.GetPortPropertiesInsertSymbol(CurUnit)
                        Dim DefaultDesignPropsFromLibrary As HyDrawSystem.Properties = ExtPortInterface.GetPortDesignPropertiesInsertSymbol(CurUnit)
                        ' The same merge as for components, with the port library definitions in
                        ' place of the per-type ones.
                        UpdateData(selHyDrawSystem.Ports(cp), "PORT", DefaultPropsFromLibrary, DefaultDesignPropsFromLibrary, CurUnit, curPortBR, oSymbolProperty)
                        oSymbolProperty.SaveModelProperties(curPortBR, selHyDrawSystem.Ports(cp).ModelData)
                        oSymbolProperty.SaveDesignProperties(curPortBR, selHyDrawSystem.Ports(cp).DesignData)
                        'Procedure after update is to Update Display Data
                        Dim DefaultDisplayProps As DataTable = ExtPortInterface.GetDisplayProperties()
                        oSymbolProperty.RefreshDisplayProperty(curPortBR.ObjectId, "PORT", DefaultDisplayProps, ChkAddNewDispProp.Checked, ChkUpdatePropDef.Checked, ChkDelUnUsedProp.Checked, ExtPortInterface, oHydraw)
                        oSymbolProperty.UpdateAllDisplayPropertyValue(selHyDrawSystem.Ports(cp), curPortBR.ObjectId)

                    End If
                    If IncludeCompAccessories = True Then
                        If selHyDrawSystem.Ports(cp).Accessories.Count > 0 Then
                            ApplicationID = oHydraw.GetApplicationID(selHyDrawSystem.Ports(cp).Accessories(0).Application)
                            ApplicationName = ""
                            For ca As Integer = 0 To selHyDrawSystem.Ports(cp).Accessories.Count - 1
                                UpdateAccssoryData(selHyDrawSystem.Ports(cp).Accessories(ca), ComponentInterface, CurUnit, ApplicationID)
                            Next
                            ' Port accessories are patched in the ordinary dictionary entry,
                            ' because isEnv is False here.
                            UpdateComponentCode(selHyDrawSystem.Ports(cp), oSymbolProperty, objTrans, acDoc, ComponentInterface, "Accessories", False)
                            oSymbolProperty.SaveAccessories(curPortBR, selHyDrawSystem.Ports(cp).Accessories)
                        End If
                    End If
                    Count = Count + 1
                    Try
                        ProgressBarUpdate.Value = (Count / TotalCount) * 100
                    Catch ex As Exception
                    End Try
                    System.Windows.Forms.Application.DoEvents()
                    System.Windows.Forms.Application.DoEvents()
                Next
                ' Each data-access helper is disposed as soon as its category is finished.
                ExtPortInterface.Dispose()
                ExtPortInterface = Nothing
                ' Connections use their own property helper and library interface. ConnectionProp
                ' also serves the display-link test inside UpdateConnectionData.
                Dim ConnectionProp As ConnectionProperties = New ConnectionProperties(acDoc)
                Dim ConnectionLineInterface As ConnectionLineData
                ConnectionLineInterface = New ConnectionLineData
                For con As Integer = 0 To selHyDrawSystem.Connections.Count - 1
                    Dim prid4 As ObjectId = acDoc.Database.GetObjectId(False, New Handle(selHyDrawSystem.Connections(con).Symbol.ShapeID), 0)
                    Dim curConnectionLine As Polyline = objTrans.GetObject(prid4, OpenMode.ForWrite)
                    If IncludeConnLines = True Then

                        If ApplicationName <> selHyDrawSystem.Connections(con).Application Then
                            ApplicationName = selHyDrawSystem.Connections(con).Application
                            ApplicationID = oHydraw.GetApplicationID(ApplicationName)
                        End If
                        Dim Connection As String = selHyDrawSystem.Connections(con).InternalProperties.Item("Connection").Value
                        Dim connectionType As String = selHyDrawSystem.Connections(con).InternalProperties.Item("ConnectionType").Value
                        Dim ConnectionInternalName As String = ConnectionLineInterface.GetConnectionInternalName(Connection)
                        ' An empty internal name means the library does not recognise the stored
                        ' connection name, and the Pressure definitions are used instead.
                        If ConnectionInternalName = "" Then 'the connection is a different unit system; default to Metric
                            ConnectionInternalName = "Pressure"
                        End If

                        ' connectionType is passed in as the line type; UpdateConnectionData maps
                        ' it through GetLineTypeFromIndex before fetching the library definitions.
                        UpdateConnectionData(ConnectionInternalName, selHyDrawSystem.Connections(con), CurUnit, connectionType, curConnectionLine, ConnectionProp, ConnectionLineInterface)
                        oSymbolProperty.SaveModelProperties(curConnectionLine, selHyDrawSystem.Connections(con).ModelData)
                        oSymbolProperty.SaveDesignProperties(curConnectionLine, selHyDrawSystem.Connections(con).DesignData)


                        Dim ConnectionTypeID As Integer = ConnectionLineInterface.GetConnectionTypeID(ConnectionInternalName)

                        ' Display definitions are selected by the stored connection type string as
                        ' it stands, without the name mapping used for the property definitions.
                        Dim DefaultDisplayProps As DataTable = ConnectionLineInterface.GetDisplayPropertiesForUpdateProperties(connectionType)

                        ' Connection display formats are refreshed through ConnectionProperties,
                        ' not SymbolProperty, with the same three option flags.
                        ConnectionProp.RefreshDisplayProperty(curConnectionLine.ObjectId, DefaultDisplayProps, ChkAddNewDispProp.Checked, ChkUpdatePropDef.Checked, ChkDelUnUsedProp.Checked)
                        ConnectionProp.UpdateAllDisplayPropertyValue(selHyDrawSystem.Connections(con), curConnectionLine.ObjectId)
                    End If
                    If IncludeCompAccessories = True Then
                        If selHyDrawSystem.Connections(con).Accessories.Count > 0 Then
                            ApplicationID = oHydraw.GetApplicationID(selHyDrawSystem.Connections(con).Accessories(0).Application)
                            ApplicationName = ""
                            For ca As Integer = 0 To selHyDrawSystem.Connections(con).Accessories.Count - 1
                                UpdateAccssoryData(selHyDrawSystem.Connections(con).Accessories(ca), ComponentInterface, CurUnit, ApplicationID)
                            Next
                            ' Connection accessories are saved without a component-code patch.
                            oSymbolProperty.SaveAccessories(curConnectionLine, selHyDrawSystem.Connections(con).Accessories)
                        End If
                    End If
                    Count = Count + 1
                    Try
                        ProgressBarUpdate.Value = (Count / TotalCount) * 100
                    Catch ex As Exception
                    End Try
                    System.Windows.Forms.Application.DoEvents()
                    System.Windows.Forms.Application.DoEvents()
                Next
                ConnectionProp = Nothing
                ConnectionLineInterface.Dispose()
                ConnectionLineInterface = Nothing
                ' Each system accessory counts as one progress step, and all of them are saved
                ' together in a single SaveSystemAccessory call after the loop.
                If IncludeSystemAccessories = True Then
                    If selHyDrawSystem.Accessories.Count > 0 Then
                        ApplicationID = oHydraw.GetApplicationID(selHyDrawSystem.Accessories(0).Application)

                        For ca As Integer = 0 To selHyDrawSystem.Accessories.Count - 1
                            UpdateAccssoryData(selHyDrawSystem.Accessories(ca), ComponentInterface, CurUnit, ApplicationID)
                            Count = Count + 1
                            Try
                                ProgressBarUpdate.Value = (Count / TotalCount) * 100
                            Catch ex As Exception
                            End Try
                            System.Windows.Forms.Application.DoEvents()
                            System.Windows.Forms.Application.DoEvents()
                        Next
                        oSymbolProperty.SaveSystemAccessory(selHyDrawSystem.Accessories)
                    End If
                End If
                oHydraw.Dispose()
                oHydraw = Nothing
                ' A cancel anywhere earlier leaves the changes in memory only: the transaction is
                ' aborted, so none of the entity writes reach the drawing.
                If UpdateCanceled = True Then
                    objTrans.Abort()
                    Me.Close()
                Else
                    objTrans.Commit()
                End If
            Catch ex As Exception
                ' Any exception aborts every change made in this run. It is rethrown, so
                ' ButtUpdate_Click reports it and the form stays open.
                objTrans.Abort()
                Throw

            Finally
                ' The lock is released before the transaction is disposed, after the commit or
                ' abort has already happened.
                lock.Dispose()
                objTrans.Dispose()
            End Try
            ComponentInterface.Dispose()
            ComponentInterface = Nothing
            ' The progress page's Cancel button is disabled once the run has ended.
            ButCancelUpdate.Enabled = False
        End Sub
        ''' <summary>
        ''' Merges library definitions into one item's model and design data in up to three stages,
        ''' in this order: add missing properties, update the definitions of existing ones, then
        ''' delete unused ones. hydComponent and oEntity are declared as Object and used through
        ''' late binding, so any component, envelope or port model that has ModelData and DesignData
        ''' fits. Changes stay in memory; the caller saves them.
        ''' </summary>
        Private Sub UpdateData(ByRef hydComponent As Object, _
                               ByVal CompType As String, _
                               ByVal PropsFromLibrary As HyDrawSystem.Properties, _
                                ByVal DesignPropsFromLibrary As HyDrawSystem.Properties, _
                               ByVal CurUnit As HyDrawCAD2024_Utility.Settings.EnumUnitType, _
                               ByVal oEntity As Object, _
                               ByVal oSymProp As ObvaRia.SymbolProperty)

            System.Windows.Forms.Application.DoEvents()
            System.Windows.Forms.Application.DoEvents()
            ' Every stage checks the flag after pumping messages, so a cancel takes effect between
            ' single properties.
            If UpdateCanceled = True Then
                Exit Sub
            End If
            ' An empty type leaves the item exactly as it is.
            If CompType <> String.Empty Then
                'For Model properties

                If ChkAddNewModelProp.Checked = True Then
                    If PropsFromLibrary.Count > 0 Then
                        For Each prop As HyDrawSystem.PropertySpec In PropsFromLibrary
                            System.Windows.Forms.Application.DoEvents()
                            System.Windows.Forms.Application.DoEvents()
                            If UpdateCanceled = True Then
                                Exit Sub
                            End If
                            ' The add stage never overwrites existing properties or their values;
                            ' it adds only internal names the item lacks.
                            If hydComponent.ModelData.PropertyExists(prop.InternalName) = False Then
                                hydComponent.ModelData.AddProperty(prop)
                            End If
                        Next
                    Else
                    End If

                    'For Design Properties
                    If DesignPropsFromLibrary IsNot Nothing Then
                        If DesignPropsFromLibrary.Count > 0 Then
                            For Each prop As HyDrawSystem.PropertySpec In DesignPropsFromLibrary
                                System.Windows.Forms.Application.DoEvents()
                                System.Windows.Forms.Application.DoEvents()
                                If UpdateCanceled = True Then
                                    Exit Sub
                                End If
                                If hydComponent.DesignData.PropertyExists(prop.InternalName) = False Then
                                    hydComponent.DesignData.AddProperty(prop)
                                End If
                            Next
                        End If
                    End If
                End If

                ' Updates only properties the item already has. The comparison is by internal
                ' name, so a renamed display name in the library is picked up without duplicating
                ' the property.
                If ChkUpdatePropDef.Checked = True Then
                    If PropsFromLibrary.Count > 0 Then
                        For Each prop As HyDrawSystem.PropertySpec In PropsFromLibrary
                            System.Windows.Forms.Application.DoEvents()
                            System.Windows.Forms.Application.DoEvents()
                            If UpdateCanceled = True Then
                                Exit Sub
                            End If
                            If hydComponent.ModelData.PropertyExists(prop.InternalName) = True Then
                                ' When the data type is unchanged, nothing in the model property
                                ' changes, not even its display name.
                                If hydComponent.ModelData.Item(prop.InternalName).Datatype = prop.Datatype Then
                                Else
                                    'datatype has changed
                                    'check if current value is valid for the new datatype
                                    If hydComponent.ModelData.Item(prop.InternalName).Value = String.Empty Then
                                        hydComponent.ModelData.Item(prop.InternalName).Datatype = prop.Datatype
                                        hydComponent.ModelData.Item(prop.InternalName).Name = prop.Name
                                        ' The key is "Key" plus the display name; Contains guards
                                        ' against the duplicate-key error that Collection.Add
                                        ' throws.
                                        If Not ComponentDataTypeChanged.Contains("Key" & prop.Name) Then
                                            ComponentDataTypeChanged.Add(prop.Name, "Key" & prop.Name)
                                        End If
                                    Else
                                        If IsValidValueForDatatype(hydComponent.ModelData.Item(prop.InternalName).Value, prop.Datatype) = True Then
                                            hydComponent.ModelData.Item(prop.InternalName).Datatype = prop.Datatype
                                            hydComponent.ModelData.Item(prop.InternalName).Name = prop.Name
                                            If Not ComponentDataTypeChanged.Contains("Key" & prop.Name) Then
                                                ComponentDataTypeChanged.Add(prop.Name, "Key" & prop.Name)
                                            End If
                                        End If

                                    End If


                                End If
                            End If

                        Next
                    Else

                    End If


                    'For Design Properties
                    If DesignPropsFromLibrary IsNot Nothing Then
                        If DesignPropsFromLibrary.PropertyCount > 0 Then
                            For Each prop As HyDrawSystem.PropertySpec In DesignPropsFromLibrary
                                System.Windows.Forms.Application.DoEvents()
                                System.Windows.Forms.Application.DoEvents()
                                If UpdateCanceled = True Then
                                    Exit Sub
                                End If
                                If hydComponent.DesignData.PropertyExists(prop.InternalName) = True Then
                                    ' Unlike a model property, a design property's display name is
                                    ' refreshed whenever the library defines it, even when its
                                    ' type is unchanged.
                                    hydComponent.DesignData.Item(prop.InternalName).Name = prop.Name
                                    If hydComponent.DesignData.Item(prop.InternalName).Datatype = prop.Datatype Then
                                    Else
                                        'datatype has changed
                                        'check if current value is valid for the new datatype
                                        If hydComponent.DesignData.Item(prop.InternalName).Value = String.Empty Then
                                            hydComponent.DesignData.Item(prop.InternalName).Datatype = prop.Datatype
                                            If Not ComponentDataTypeChanged.Contains("Key" & prop.Name) Then
                                                ComponentDataTypeChanged.Add(prop.Name, "Key" & prop.Name)
                                            End If
                                        Else
                                            If IsValidValueForDatatype(hydComponent.DesignData.Item(prop.InternalName).Value, prop.Datatype) = True Then
                                                hydComponent.DesignData.Item(prop.InternalName).Datatype = prop.Datatype
                                                If Not ComponentDataTypeChanged.Contains("Key" & prop.Name) Then
                                                    ComponentDataTypeChanged.Add(prop.Name, "Key" & prop.Name)
                                                End If
                                            End If

                                        End If


                                    End If
                                End If

                            Next
                        End If

                    End If
                End If

                ' Deletion runs in two phases: names are collected first and removed afterwards,
                ' because removing while indexing ModelData by position would shift the later
                ' properties and skip some.
                If ChkDelUnUsedProp.Checked = True Then

                    ComponentUnusedModelProp = New Collection
                    For im As Integer = 0 To (hydComponent.ModelData.Count) - 1
                        Dim curProp As HyDrawSystem.PropertySpec = hydComponent.ModelData.Item(im)
                        If PropsFromLibrary.PropertyExists(curProp.InternalName) = False Then
                            ' A property is dropped only when the library no longer defines it,
                            ' its value is empty and no display format refers to it. For example,
                            ' an obsolete property holding "12" is kept.
                            If curProp.Value Is Nothing Or curProp.Value = String.Empty Then
                                'Remove this property, only if there is no value in the current property
                                'And is not linked with any display format
                                If IsPropertyLinkedToDisplayFormat(oEntity, curProp.InternalName, oSymbolProperty) = False Then
                                    If Not ComponentUnusedModelProp.Contains("Key" & curProp.InternalName) Then
                                        ComponentUnusedModelProp.Add(curProp.InternalName, "Key" & curProp.InternalName)
                                    End If
                                End If

                            End If

                        End If

                    Next
                    If ComponentUnusedModelProp.Count > 0 Then
                        Dim count As Integer = ComponentUnusedModelProp.Count
                        ' VB Collection indices start at 1, so this loop runs from 1 to Count.
                        For i As Integer = 1 To count

                            ' PropertyExists keeps Removeproperty from being called for a name the
                            ' item does not hold.
                            If hydComponent.ModelData.PropertyExists(ComponentUnusedModelProp.Item(i)) = True Then
                                hydComponent.ModelData.Removeproperty(ComponentUnusedModelProp.Item(i))
                            End If

                        Next
                    End If


                    ' Design properties follow the same rule and the same two phases, checked
                    ' against the design definitions.
                    ComponentUnusedDesignProp = New Collection
                    For id As Integer = 0 To (hydComponent.DesignData.Count) - 1
                        Dim curProp As HyDrawSystem.PropertySpec = hydComponent.DesignData.Item(id)
                        If DesignPropsFromLibrary.PropertyExists(curProp.InternalName) = False Then
                            If curProp.Value Is Nothing Or curProp.Value = String.Empty Then
                                'Remove this property, only if there is no value in the current property
                                'And is not linked with any display format
                                If IsPropertyLinkedToDisplayFormat(oEntity, curProp.InternalName, oSymbolProperty) = False Then
                                    If Not ComponentUnusedDesignProp.Contains("Key" & curProp.InternalName) Then
                                        ComponentUnusedDesignProp.Add(curProp.InternalName, "Key" & curProp.InternalName)
                                    End If
                                End If

                            End If

                        End If

                    Next
                    If ComponentUnusedDesignProp.Count > 0 Then
                        Dim count As Integer = ComponentUnusedDesignProp.Count
                        For i As Integer = 1 To count
                            If hydComponent.DesignData.PropertyExists(ComponentUnusedDesignProp.Item(i)) = True Then
                                hydComponent.DesignData.Removeproperty(ComponentUnusedDesignProp.Item(i))
                            End If

                        Next
                    End If
                End If



            End If
        End Sub
        ''' <summary>
        ''' Returns True when internalName is among the properties referenced by the entity's
        ''' display formats. The list comes from ConnProp for connection lines and from SymProp
        ''' otherwise. Collection.Contains looks up keys, so the match relies on the returned
        ''' collection being keyed by internal name.
        ''' </summary>
        Private Function IsPropertyLinkedToDisplayFormat(ByVal ent As Object, ByVal internalName As String, ByVal SymProp As ObvaRia.SymbolProperty, Optional ByVal ConnProp As HyDrawCAD_Connections.ConnectionProperties = Nothing) As Boolean
            Dim PropCollection As Collection = New Collection
            If ConnProp IsNot Nothing Then
                PropCollection = ConnProp.GetDisplayPropLinkedProps(ent)
            Else
                PropCollection = SymProp.GetDisplayPropLinkedProps(ent)
            End If
            If PropCollection.Count > 0 Then
                ' Check if design property linked to any display property
                If PropCollection.Contains(internalName) = True Then
                    Return True
                End If
            End If
            Return False
        End Function
        ''' <summary>
        ''' Maps alternative line-type names to the names the library lookups expect, ignoring case.
        ''' For example, "Tubo Flessibile" becomes "Hose". Any other value, including the expected
        ''' names themselves, passes through unchanged.
        ''' </summary>
        Private Function GetLineTypeFromIndex(ByVal oLineType As String) As String
            'This is done to remove the linetype if the current unique name has changed
            If oLineType.ToLowerInvariant.Equals("linea piping") Then
                Return "Pipe"
            ElseIf oLineType.ToLowerInvariant.Equals("tubo idraulico") Then
                Return "Tube"
            ElseIf oLineType.ToLowerInvariant.Equals("tubo flessibile") Then
                Return "Hose"
            ElseIf oLineType.ToLowerInvariant.Equals("foro") Then
                Return "DrillHole"
            ElseIf oLineType.ToLowerInvariant.Equals("filo elettrico") Then
                Return "Wire"
            Else
                Return oLineType
            End If
        End Function
        ''' <summary>
        ''' Connection counterpart of UpdateData, with the same three stages and rules. The
        ''' definitions are fetched here per line type rather than passed in, and oConnInterface is
        ''' created when the caller supplies none. Passing oConnProp makes the display-link test ask
        ''' ConnectionProperties instead of SymbolProperty.
        ''' </summary>
        Private Sub UpdateConnectionData(ByVal connType As String, ByRef hydConnection As HyDrawSystem.Connection, CurUnit As HyDrawCAD2024_Utility.Settings.EnumUnitType, ByVal oLineType As String, ByVal oEntity As Object, ByVal oConnProp As HyDrawCAD_Connections.ConnectionProperties, Optional ByVal oConnInterface As TalvaBex.ConnectionLineData = Nothing)
            System.Windows.Forms.Application.DoEvents()
            System.Windows.Forms.Application.DoEvents()
            If UpdateCanceled = True Then
                Exit Sub
            End If
            If connType <> String.Empty Then
                'For Model properties

                'For Components
                Dim ConnectionPropFromLibraryModel As HyDrawSystem.Properties
                Dim ConnectionPropFromLibraryDesign As HyDrawSystem.Properties
                If oConnInterface Is Nothing Then
                    oConnInterface = New ConnectionLineData
                End If
                ' Both lookups use the mapped line type, so a line stored under an alternative
                ' name still finds its definitions.
                ConnectionPropFromLibraryModel = oConnInterface.GetModelPropertiesForUpdateProperties(CurUnit, GetLineTypeFromIndex(oLineType))
                ConnectionPropFromLibraryDesign = oConnInterface.GetDesignPropertiesForUpdateProperties(CurUnit, GetLineTypeFromIndex(oLineType))
                If ChkAddNewModelProp.Checked = True Then
                    If ConnectionPropFromLibraryModel.Count > 0 Then
                        For Each prop As HyDrawSystem.PropertySpec In ConnectionPropFromLibraryModel
                            System.Windows.Forms.Application.DoEvents()
                            System.Windows.Forms.Application.DoEvents()
                            If UpdateCanceled = True Then
                                Exit Sub
                            End If
                            ' ConnectionType is never added as a model property, even when the
                            ' library lists it.
                            If prop.InternalName.ToLowerInvariant <> "connectiontype" Then
                                If hydConnection.ModelData.PropertyExists(prop.InternalName) = False Then
                                    hydConnection.ModelData.AddProperty(prop)
                                End If
                            End If

                        Next
                    Else

                    End If


                    'For Design Properties
                    If ConnectionPropFromLibraryDesign.Count > 0 Then
                        For Each prop As HyDrawSystem.PropertySpec In ConnectionPropFromLibraryDesign
                            System.Windows.Forms.Application.DoEvents()
                            System.Windows.Forms.Application.DoEvents()
                            If UpdateCanceled = True Then
                                Exit Sub
                            End If
                            If hydConnection.DesignData.PropertyExists(prop.InternalName) = False Then
                                hydConnection.DesignData.AddProperty(prop)
                            End If

                        Next
                    Else

                    End If
                End If

                If ChkUpdatePropDef.Checked = True Then
                    If ConnectionPropFromLibraryModel.Count > 0 Then
                        For Each prop As HyDrawSystem.PropertySpec In ConnectionPropFromLibraryModel
                            System.Windows.Forms.Application.DoEvents()
                            System.Windows.Forms.Application.DoEvents()
                            If UpdateCanceled = True Then
                                Exit Sub
                            End If
                            ' Only existing model properties whose type differs are touched, under
                            ' the same empty-or-valid rule as for components.
                            If hydConnection.ModelData.PropertyExists(prop.InternalName) = True Then
                                If hydConnection.ModelData.Item(prop.InternalName).Datatype = prop.Datatype Then
                                Else
                                    'datatype has changed
                                    'check if current value is valid for the new datatype
                                    If hydConnection.ModelData.Item(prop.InternalName).Value = String.Empty Then
                                        hydConnection.ModelData.Item(prop.InternalName).Datatype = prop.Datatype
                                        hydConnection.ModelData.Item(prop.InternalName).Name = prop.Name
                                        If Not ComponentDataTypeChanged.Contains("Key" & prop.Name) Then
                                            ComponentDataTypeChanged.Add(prop.Name, "Key" & prop.Name)
                                        End If
                                    Else
                                        If IsValidValueForDatatype(hydConnection.ModelData.Item(prop.InternalName).Value, prop.Datatype) = True Then
                                            hydConnection.ModelData.Item(prop.InternalName).Datatype = prop.Datatype
                                            hydConnection.ModelData.Item(prop.InternalName).Name = prop.Name
                                            If Not ComponentDataTypeChanged.Contains("Key" & prop.Name) Then
                                                ComponentDataTypeChanged.Add(prop.Name, "Key" & prop.Name)
                                            End If
                                        End If

                                    End If


                                End If
                            End If

                        Next
                    Else

                    End If


                    'For Design Properties
                    If ConnectionPropFromLibraryDesign.Count > 0 Then
                        For Each prop As HyDrawSystem.PropertySpec In ConnectionPropFromLibraryDesign
                            System.Windows.Forms.Application.DoEvents()
                            System.Windows.Forms.Application.DoEvents()
                            If UpdateCanceled = True Then
                                Exit Sub
                            End If
                            If hydConnection.DesignData.PropertyExists(prop.InternalName) = True Then
                                ' As for components, the design display name is refreshed whenever
                                ' the property exists, before the type check.
                                hydConnection.DesignData.Item(prop.InternalName).Name = prop.Name
                                If hydConnection.DesignData.Item(prop.InternalName).Datatype = prop.Datatype Then
                                Else
                                    'datatype has changed
                                    'check if current value is valid for the new datatype
                                    If hydConnection.DesignData.Item(prop.InternalName).Value = String.Empty Then
                                        hydConnection.DesignData.Item(prop.InternalName).Datatype = prop.Datatype
                                        If Not ComponentDataTypeChanged.Contains("Key" & prop.Name) Then
                                            ComponentDataTypeChanged.Add(prop.Name, "Key" & prop.Name)
                                        End If
                                    Else
                                        If IsValidValueForDatatype(hydConnection.DesignData.Item(prop.InternalName).Value, prop.Datatype) = True Then
                                            hydConnection.DesignData.Item(prop.InternalName).Datatype = prop.Datatype
                                            If Not ComponentDataTypeChanged.Contains("Key" & prop.Name) Then
                                                ComponentDataTypeChanged.Add(prop.Name, "Key" & prop.Name)
                                            End If
                                        End If

                                    End If


                                End If
                            End If

                        Next
                    Else

                    End If
                End If


                ' Same two-phase deletion as in UpdateData. The display-link test goes through
                ' oConnProp, so the line's own display formats decide what is kept.
                If ChkDelUnUsedProp.Checked = True Then

                    ComponentUnusedModelProp = New Collection
                    For im As Integer = 0 To (hydConnection.ModelData.Count) - 1
                        Dim curProp As HyDrawSystem.PropertySpec = hydConnection.ModelData.Item(im)
                        If ConnectionPropFromLibraryModel.PropertyExists(curProp.InternalName) = False Then
                            If curProp.Value Is Nothing Or curProp.Value = String.Empty Then
                                'Remove this property, only if there is no value in the current property
                                'And is not linked with any display format
                                If IsPropertyLinkedToDisplayFormat(oEntity, curProp.InternalName, oSymbolProperty, oConnProp) = False Then
                                    If Not ComponentUnusedModelProp.Contains("Key" & curProp.InternalName) Then
                                        ComponentUnusedModelProp.Add(curProp.InternalName, "Key" & curProp.InternalName)
                                    End If
                                End If

                            End If

                        End If

                    Next
                    If ComponentUnusedModelProp.Count > 0 Then
                        Dim count As Integer = ComponentUnusedModelProp.Count
                        For i As Integer = 1 To count

                            If hydConnection.ModelData.PropertyExists(ComponentUnusedModelProp.Item(i)) = True Then
                                hydConnection.ModelData.Removeproperty(ComponentUnusedModelProp.Item(i))
                            End If

                        Next
                    End If


                    ComponentUnusedDesignProp = New Collection
                    For id As Integer = 0 To (hydConnection.DesignData.Count) - 1
                        Dim curProp As HyDrawSystem.PropertySpec = hydConnection.DesignData.Item(id)
                        If ConnectionPropFromLibraryDesign.PropertyExists(curProp.InternalName) = False Then
                            If curProp.Value Is Nothing Or curProp.Value = String.Empty Then
                                'Remove this property, only if there is no value in the current property
                                'And is not linked with any display format
                                If IsPropertyLinkedToDisplayFormat(oEntity, curProp.InternalName, oSymbolProperty, oConnProp) = False Then
                                    If Not ComponentUnusedDesignProp.Contains("Key" & curProp.InternalName) Then
                                        ComponentUnusedDesignProp.Add(curProp.InternalName, "Key" & curProp.InternalName)
                                    End If
                                End If

                            End If

                        End If

                    Next
                    If ComponentUnusedDesignProp.Count > 0 Then
                        Dim count As Integer = ComponentUnusedDesignProp.Count
                        For i As Integer = 1 To count
                            If hydConnection.DesignData.PropertyExists(ComponentUnusedDesignProp.Item(i)) = True Then
                                hydConnection.DesignData.Removeproperty(ComponentUnusedDesignProp.Item(i))
                            End If

                        Next
                    End If
                End If


            End If
        End Sub

        ''' <summary>
        ''' Accessory version of the merge. The accessory's stored type selects library model
        ''' definitions for the given application; accessories have no design properties or display
        ''' formats here. Changes stay in the accessory model until the caller saves the accessory
        ''' list.
        ''' </summary>
        Private Sub UpdateAccssoryData(ByRef hydAccesory As HyDrawSystem.Accessory, _
                                       ByVal oDataInterface As TalvaBex.ComponentData, _
                                       ByVal CurUnit As HyDrawCAD2024_Utility.Settings.EnumUnitType, _
                                       ByVal ApplicationID As Integer)
            System.Windows.Forms.Application.DoEvents()
            System.Windows.Forms.Application.DoEvents()
            If UpdateCanceled = True Then
                Exit Sub
            End If
            Dim CompType As String = hydAccesory.ComponentType
            'Test if component type exists for the new application if not then remove it from component
            Dim CompTypeID As Integer

            If CompType.ToUpperInvariant <> "PORT" Then
                CompTypeID = oDataInterface.GetCompTypeIDFromCompType(CompType, ApplicationID)
                If CompTypeID = 0 Then
                    'Comp type is not supported
                End If
            End If

            Dim DefaultPropsFromLibrary As HyDrawSystem.Properties
            Dim TextSize As Double
            Dim BlockTextPosition As String = ""
            ' An accessory with an empty type is left unchanged.
            If CompType <> String.Empty Then
                TextSize = 1
                CompTypeID = oDataInterface.GetCompTypeIDFromCompType(CompType, ApplicationID)
                ' Definitions are fetched with the id resolved for ApplicationID, which the caller
                ' takes from the first accessory of the same owner.
                DefaultPropsFromLibrary = oDataInterface.GetPropertiesInsertSymbolByID(CompTypeID, ApplicationID, CurUnit)
                If ChkAddNewModelProp.Checked = True Then
                    If DefaultPropsFromLibrary.Count > 0 Then
                        For Each prop As HyDrawSystem.PropertySpec In DefaultPropsFromLibrary
                            System.Windows.Forms.Application.DoEvents()
                            System.Windows.Forms.Application.DoEvents()
                            If UpdateCanceled = True Then
                                Exit Sub
                            End If
                            ' As with components, only missing internal names are added and
                            ' existing values stay as they are.
                            If hydAccesory.ModelData.PropertyExists(prop.InternalName) = False Then
                                hydAccesory.ModelData.AddProperty(prop)
                            End If

                        Next
                    Else

                    End If
                End If

                If ChkAddNewDispProp.Checked = True Then
                End If

                If ChkUpdatePropDef.Checked = True Then
                    If DefaultPropsFromLibrary.Count > 0 Then
                        For Each prop As HyDrawSystem.PropertySpec In DefaultPropsFromLibrary
                            System.Windows.Forms.Application.DoEvents()
                            System.Windows.Forms.Application.DoEvents()
                            If UpdateCanceled = True Then
                                Exit Sub
                            End If
                            If hydAccesory.ModelData.PropertyExists(prop.InternalName) = True Then
                                ' The display name is refreshed for every accessory property the
                                ' library defines, before any type check.
                                hydAccesory.ModelData.Item(prop.InternalName).Name = prop.Name
                                If hydAccesory.ModelData.Item(prop.InternalName).Datatype = prop.Datatype Then
                                Else
                                    'datatype has changed
                                    'check if current value is valid for the new datatype
                                    If hydAccesory.ModelData.Item(prop.InternalName).Value = String.Empty Then
                                        hydAccesory.ModelData.Item(prop.InternalName).Datatype = prop.Datatype
                                        If Not ComponentDataTypeChanged.Contains("Key" & prop.Name) Then
                                            ComponentDataTypeChanged.Add(prop.Name, "Key" & prop.Name)
                                        End If
                                    Else
                                        If IsValidValueForDatatype(hydAccesory.ModelData.Item(prop.InternalName).Value, prop.Datatype) = True Then
                                            hydAccesory.ModelData.Item(prop.InternalName).Datatype = prop.Datatype
                                            If Not ComponentDataTypeChanged.Contains("Key" & prop.Name) Then
                                                ComponentDataTypeChanged.Add(prop.Name, "Key" & prop.Name)
                                            End If
                                        End If

                                    End If


                                End If
                            End If

                        Next
                    End If
                End If

                ' Unlike components and connections, accessories queue every model property the
                ' library does not define, whatever its value and without a display-link test.
                If ChkDelUnUsedProp.Checked = True Then
                    Dim RemovedCount As Integer = 0
                    ComponentUnusedModelProp = New Collection
                    For im As Integer = 0 To (hydAccesory.ModelData.Count) - 1
                        Dim curProp As HyDrawSystem.PropertySpec = hydAccesory.ModelData.Item(im)
                        If DefaultPropsFromLibrary.PropertyExists(curProp.InternalName) = False Then
                            If Not ComponentUnusedModelProp.Contains("Key" & curProp.InternalName) Then
                                ComponentUnusedModelProp.Add(curProp.InternalName, "Key" & curProp.InternalName)
                            End If

                        End If

                    Next
                    RemovedCount = 0
                    If ComponentUnusedModelProp.Count > 0 Then
                        Dim count As Integer = ComponentUnusedModelProp.Count
                        For i As Integer = 1 To count

                            ' The collection is shared with the other update routines, so
                            ' PropertyExists keeps removal to names this accessory actually holds.
                            If hydAccesory.ModelData.PropertyExists(ComponentUnusedModelProp.Item(i)) = True Then
                                hydAccesory.ModelData.Removeproperty(ComponentUnusedModelProp.Item(i))
                            End If

                        Next
                    End If

                End If
            End If

        End Sub

        ''' <summary>
        ''' Decides whether a non-empty value may move to a new data type. YesNo accepts "yes" or
        ''' "no" in any letter case; NumericInteger and NumericReal accept anything IsNumeric
        ''' accepts. Types not tested here return False, so such a value keeps its old type.
        ''' </summary>
        Private Function IsValidValueForDatatype(ByVal oValue As String, ByVal oDataType As HyDrawSystem.PropertySpec.EnumDataType) As Boolean
            If oDataType = HyDrawSystem.PropertySpec.EnumDataType.YesNo Then
                'Yes No Check used to display check boxes
                If oValue.ToUpperInvariant = "YES" Or oValue.ToUpperInvariant = "NO" Then
                    Return True
                End If
            ElseIf oDataType = HyDrawSystem.PropertySpec.EnumDataType.NumericTwoPlaces Then
                Try
                    Dim InvalidCharFound As Boolean = False
                    If oValue.Contains(".") = True Then
                        Dim sAttValue As String()
                        sAttValue = oValue.Split("."c)
                        If sAttValue(1).Length > 2 Then InvalidCharFound = True

                    End If
                    If InvalidCharFound = False And IsNumeric(oValue) = True Then
                        Return True
                    End If
                Catch ex As Exception
                    Return False
                End Try

            ElseIf oDataType = HyDrawSystem.PropertySpec.EnumDataType.NumericInteger Then
                If IsNumeric(oValue) = True Then
                    Return True
                End If
            ElseIf oDataType = HyDrawSystem.PropertySpec.EnumDataType.NumericReal Then
                If IsNumeric(oValue) = True Then
                    Return True
                End If
            End If
            Return False
        End Function
        ''' <summary>
        ''' Gives the form focus when the pointer enters it, so Enter and Escape reach the dialog's
        ''' accept and cancel buttons.
        ''' </summary>
        Private Sub frmUpdateProperties_MouseEnter(sender As Object, e As EventArgs) Handles MyBase.MouseEnter
            Me.Focus()
        End Sub
        ''' <summary>
        ''' Returns to the selection page and shows its status label hidden; the next Next click
        ''' re-reads the drawing into a fresh model.
        ''' </summary>
        Private Sub butBack_Click(sender As Object, e As EventArgs) Handles butBack.Click
            SplitContainerUpdateProp.Panel2Collapsed = True
            SplitContainerUpdateProp.Panel1Collapsed = False
            IsUpdateCompleted = False
            Me.Width = ChangeDimValueAccordingToDPI(460, Me)
            Me.Height = ChangeDimValueAccordingToDPI(240, Me)
            lblStatus.Visible = False
        End Sub

        ''' <summary>
        ''' Next stays enabled while at least one item kind is checked. For example, unchecking all
        ''' five item boxes disables it unless "Include child items" is still checked.
        ''' </summary>
        Private Sub chkComponents_CheckedChanged(sender As Object, e As EventArgs) Handles chkComponents.CheckedChanged, chkCompAccessories.CheckedChanged, chkExternalPorts.CheckedChanged, chkSystemAccessories.CheckedChanged, ChkConnLines.CheckedChanged, chkSubSystems.CheckedChanged
            If chkComponents.Checked Or chkCompAccessories.Checked Or chkSystemAccessories.Checked Or chkExternalPorts.Checked Or ChkConnLines.Checked Or chkSubSystems.Checked Then
                ButtSelectNext.Enabled = True
            Else
                ButtSelectNext.Enabled = False
            End If
        End Sub

        ''' <summary>
        ''' Setting Logviewd ends the blinking loop. The button's normal colours are restored and
        ''' the log is shown modally, after which Logviewd is cleared again.
        ''' </summary>
        Private Sub BtnErrorLog_Click(sender As Object, e As EventArgs) Handles BtnErrorLog.Click
            BackgroundWorker1.CancelAsync()
            Logviewd = True
            PopulateLog()
            BtnErrorLog.BackColor = SystemColors.Control
            BtnErrorLog.UseVisualStyleBackColor = True
            BtnErrorLog.ForeColor = SystemColors.ControlText
            ErrorLog.ShowDialog()
            Logviewd = False
        End Sub

        Private Sub PopulateLog()

        End Sub

        ''' <summary>
        ''' Blinks the log button by toggling its background between the highlight colour and the
        ''' form's colour whenever more than 0.8 seconds have passed, until Logviewd becomes true.
        ''' </summary>
        Private Sub BackgroundWorker1_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork

            Dim StartTime As TimeSpan = Now.TimeOfDay
            While (Logviewd = False)
                If Now.TimeOfDay.TotalSeconds - StartTime.TotalSeconds > 0.8 Then
                    If BtnErrorLog.BackColor = SystemColors.Highlight Then
                        BtnErrorLog.BackColor = BackColor
                    Else
                        BtnErrorLog.BackColor = SystemColors.Highlight
                    End If
                    StartTime = Now.TimeOfDay

                End If
            End While
        End Sub

        ''' <summary>
        ''' Closes the form once the update has finished.
        ''' </summary>
        Private Sub BtnOK_Click(sender As Object, e As EventArgs) Handles BtnOK.Click
            Me.Close()
        End Sub

        ''' <summary>
        ''' Repositioned once visible, when its final size is known.
        ''' </summary>
        Private Sub frmUpdateProperties_Shown(sender As Object, e As EventArgs) Handles Me.Shown
            HyDrawCAD2024_Utility.CUtility.GetFormLocationAsPerScreen(Me)
        End Sub
        ''' <summary>
        ''' Writes the library component code into the stored XML of the item's entity when the
        ''' option is checked. The record is read from the entity, turned into text, patched by the
        ''' helper for the given section, and written back under the regular or envelope application
        ''' name. Any failure is swallowed and the record stays as it was.
        ''' </summary>
        Private Sub UpdateComponentCode(ByVal comp As Object, ByVal SymbolProp As SymbolProperty, ByVal oTrans As Transaction, ByVal oDoc As Document, ByVal compData As ComponentData, ByVal section As String, ByVal isEnv As Boolean)
            Dim XmlString As String
            If Me.ChkUpdateCompCode.Checked = True Then
                XmlString = String.Empty
                Try
                    Dim curBR As ObjectId
                    Dim counter As Integer
                    ' comp is late bound like the UpdateData models; its handle is turned back
                    ' into an ObjectId in this document's database.
                    curBR = oDoc.Database.GetObjectId(False, New Handle(comp.Symbol.ShapeID), counter)
                    Dim curEnt As Entity = oTrans.GetObject(curBR, OpenMode.ForRead)

                    ' Reads the stored record of the entity inside the same transaction as the
                    ' rest of the update.
                    Dim buffer As ResultBuffer = SymbolProp.GetXRecordData(curEnt)

                    Dim strBufferContent As String
                    strBufferContent = GetStrFromBuffer(buffer)

                    ' Section names are compared without regard to letter case. UpdateProperty
                    ' calls this only with "InternalProperties" or "Accessories".
                    If section.ToUpperInvariant = "InternalProperties".ToUpperInvariant Then
                        XmlString = AddCompCodeForComponent(curEnt, SymbolProp, strBufferContent, compData)
                    ElseIf section.ToUpperInvariant = "Accessories".ToUpperInvariant Then
                        XmlString = AddCompCodeForAccessory(curEnt, SymbolProp, strBufferContent, compData)
                    End If
                    ' The application name written into the buffer must match the dictionary entry
                    ' that AddXRecordData chooses for the same isEnv value.
                    If isEnv Then
                        buffer = GetBufferFromString(XmlString, strXDataEnvAppName)
                    Else
                        buffer = GetBufferFromString(XmlString, strXDataAppName)
                    End If

                    ' The patched buffer replaces the whole record, so the full XML is written
                    ' back, not just the changed node.
                    AddXRecordData(oTrans, curEnt, buffer, isEnv)
                Catch ex As Exception
                Finally

                End Try

            End If
        End Sub
        ''' <summary>
        ''' Patches the ComponentCode property in the first group of Property nodes under the
        ''' document root. ComponentType is picked up during the same scan, so it must come before
        ''' ComponentCode in the group. When no ComponentCode node exists, one is appended carrying
        ''' the code for the type that was found. XML that cannot be parsed is returned unchanged.
        ''' </summary>
        Private Function AddCompCodeForComponent(ByVal oEntity As Entity, ByVal SymbolProp As SymbolProperty, ByVal StrBuff As String, ByVal oCompData As TalvaBex.ComponentData) As String
            Dim XmlDoc As XmlDocument = New XmlDocument()
            Dim CompType As String = String.Empty
            Dim IsCompCodeFound As Boolean = False
            Dim RequiredNodeString As String = String.Empty

            Try
                XmlDoc.LoadXml(StrBuff)

                ' A root without children is re-serialised unchanged.
                If XmlDoc.ChildNodes.Item(0).ChildNodes.Count > 0 Then
                    For Each oNode As XmlNode In XmlDoc.ChildNodes.Item(0).ChildNodes.Item(0).ChildNodes
                        If oNode.Attributes.GetNamedItem("InternalName").Value.ToUpperInvariant = "ComponentType".ToUpperInvariant Then
                            CompType = oNode.Attributes.GetNamedItem("Value").Value
                        End If
                        If oNode.Attributes.GetNamedItem("InternalName").Value.ToUpperInvariant = "ComponentCode".ToUpperInvariant Then
                            IsCompCodeFound = True
                            ' The scan stops at the ComponentCode node, so only the first such
                            ' node is updated.
                            oNode.Attributes.GetNamedItem("Value").Value = oCompData.GetComponentCodeFromComponentType(CompType)
                            Exit For
                        End If
                    Next
                    If IsCompCodeFound = False Then
                        ' The new node has InternalName, DisplayName, Value, SortKey and DataType
                        ' attributes, with the last two empty, and is built as text so it can be
                        ' parsed into a fragment.
                        RequiredNodeString = RequiredNodeString & "<Property"
                        RequiredNodeString = RequiredNodeString & " InternalName = """ & "ComponentCode" & """"
                        RequiredNodeString = RequiredNodeString & " DisplayName = """ & "Component Code" & """"
                        RequiredNodeString = RequiredNodeString & " Value = """ & oCompData.GetComponentCodeFromComponentType(CompType) & """"
                        RequiredNodeString = RequiredNodeString & " SortKey = """ & String.Empty & """"
                        RequiredNodeString = RequiredNodeString & " DataType = """ & String.Empty & """"

                        RequiredNodeString = RequiredNodeString & "></Property>"
                        Dim docFrag As XmlDocumentFragment = XmlDoc.CreateDocumentFragment
                        ' Assigning InnerXml parses the text, so the fragment is appended as real
                        ' nodes to the same group the scan read.
                        docFrag.InnerXml = RequiredNodeString
                        XmlDoc.ChildNodes.Item(0).ChildNodes.Item(0).AppendChild(docFrag)
                    End If
                Else

                End If
                ' InnerXml re-serialises the whole document, including the edits.
                Return XmlDoc.InnerXml.ToString

            Catch ex As Exception
                Return StrBuff
            End Try

        End Function
        ''' <summary>
        ''' Sets a ComponentCode attribute on every node inside each Accessories element directly
        ''' under the root. The attribute is created where absent and overwritten otherwise. Each
        ''' node must carry a Comptype attribute: a node without one throws, and the Catch then
        ''' returns the original text, discarding every edit made so far.
        ''' </summary>
        Private Function AddCompCodeForAccessory(ByVal oEntity As Entity, ByVal SymbolProp As SymbolProperty, ByVal StrBuff As String, ByVal oCompData As TalvaBex.ComponentData) As String
            Dim XmlDoc As XmlDocument = New XmlDocument()
            Dim CompType As String = String.Empty
            Try
                XmlDoc.LoadXml(StrBuff)
                For i As Integer = 0 To XmlDoc.ChildNodes.Item(0).ChildNodes.Count - 1
                    If XmlDoc.ChildNodes.Item(0).ChildNodes.Item(i).Name.ToUpperInvariant = "Accessories".ToUpperInvariant Then
                        For Each oNode As XmlNode In XmlDoc.ChildNodes.Item(0).ChildNodes.Item(i).ChildNodes
                            CompType = oNode.Attributes.GetNamedItem("Comptype").Value
                            If oNode.Attributes.GetNamedItem("ComponentCode") Is Nothing Then
                                oNode.Attributes.Append(XmlDoc.CreateAttribute("ComponentCode"))
                                oNode.Attributes.GetNamedItem("ComponentCode").Value = oCompData.GetComponentCodeFromComponentType(CompType)
                            Else
                                oNode.Attributes.GetNamedItem("ComponentCode").Value = oCompData.GetComponentCodeFromComponentType(CompType)
                            End If
                        Next
                    End If
                Next
                Return XmlDoc.InnerXml.ToString
            Catch ex As Exception
                Return StrBuff
            End Try

        End Function
        ''' <summary>
        ''' Reassembles the text written by GetBufferFromString. Only 1004 binary chunks are used;
        ''' they are appended in buffer order and the result is decoded as UTF-8. For example,
        ''' chunks of 127, 127 and 46 bytes land at offsets 0, 127 and 254 and give a 300-byte
        ''' array. A Nothing buffer, or one without binary chunks, yields an empty string.
        ''' </summary>
        Private Function GetStrFromBuffer(ByVal myResBuffer As ResultBuffer) As String
            Dim curArray() As Byte
            Dim intArray() As Byte
            Dim intMaxArrayLength As Integer

            If myResBuffer Is Nothing Then
                Return String.Empty
            End If

            Dim intIndex As Integer

            ' Used to detect the first chunk
            Dim i As Integer = 1

            Dim strBufferString As String
            strBufferString = String.Empty
            ' Cycle through the results buffer and read all the chunks
            For Each tpdChunk As TypedValue In myResBuffer
                Try
                    ' Entries of other type codes, such as the leading 1001 application name, are
                    ' skipped.
                    If tpdChunk.TypeCode = 1004 Then
                        curArray = CType(tpdChunk.Value, Byte())
                        ' This value is in chunks of 127 max!
                        If i = 1 Then
                            intIndex = 0
                            i = 2
                        Else
                            intIndex = intArray.Length
                            i += 1
                        End If
                        ' ReDim takes the upper bound, not the length, hence the minus one. For
                        ' example, at offset 127 with a 127-byte chunk the bound becomes 253.
                        intMaxArrayLength = intIndex + curArray.Length - 1
                        ' Redimension the array

                        ReDim Preserve intArray(intMaxArrayLength)
                        curArray.CopyTo(intArray, intIndex)

                    End If

                Catch ex As Exception

                End Try
            Next
            ' intArray stays Nothing when no binary chunk was found, and the string then stays
            ' empty.
            If IsNothing(intArray) = False Then
                Dim utf8 As New System.Text.UTF8Encoding()
                strBufferString = utf8.GetString(intArray)
            End If

            Return strBufferString
        End Function
        ''' <summary>
        ''' Splits the UTF-8 bytes of Str into binary chunks of at most 127 bytes, placed after a
        ''' 1001 entry that names the application. For example, with 300 bytes the loop limit 299 /
        ''' 127 ≈ 2.35 converts to 2, giving three passes that add chunks of 127, 127 and 46 bytes.
        ''' </summary>
        Private Function GetBufferFromString(ByVal Str As String, ByVal AppName As String) As ResultBuffer
            Dim Buffer As New ResultBuffer
            Buffer.Add(New TypedValue(1001, AppName))
            Dim utf8 As New System.Text.UTF8Encoding()

            '127 is the maximum size of a ResbuffChunk
            Dim chunkArray(126) As Byte

            ' Position in StrData
            Dim intStartPos As Integer = 0

            ' Get the bytes of the string
            Dim ChunkBytes() As Byte = utf8.GetBytes(Str)

            For i As Integer = 0 To (ChunkBytes.Length - 1) / 127

                ' A full chunk is taken while more than 127 bytes remain; the rest goes into an
                ' array sized to exactly the remaining bytes.
                If intStartPos < ChunkBytes.Length - 127 Then

                    Array.Copy(ChunkBytes, intStartPos, chunkArray, 0, 127)
                    Buffer.Add(New TypedValue(1004, chunkArray))

                    ' Prepare for next chunk
                    intStartPos = intStartPos + 127

                Else
                    ' Last chunk
                    If intStartPos < ChunkBytes.Length Then
                        Dim pBytesLeft As Integer
                        pBytesLeft = ChunkBytes.Length - intStartPos

                        ReDim chunkArray(pBytesLeft - 1)
                        Array.Copy(ChunkBytes, intStartPos, chunkArray, 0, pBytesLeft)

                        ' Sizing the last chunk exactly means no padding bytes end up in the text
                        ' that GetStrFromBuffer rebuilds.
                        Buffer.Add(New TypedValue(1004, chunkArray))
                        ' Prepare for next chunk

                        intStartPos = intStartPos + 127
                    End If
                End If
            Next
            Return Buffer
        End Function
        ''' <summary>
        ''' Stores the buffer as the Xrecord named after the regular or envelope application in the
        ''' entity's extension dictionary, creating the dictionary if needed. An existing record has
        ''' its data replaced whole. A missing record makes GetAt throw, and the Catch creates,
        ''' registers and adds a new Xrecord. Any other failure is swallowed.
        ''' </summary>
        Private Sub AddXRecordData(ByVal acTrans As Transaction, ByVal acEntity As Entity, ByVal BufferIn As ResultBuffer, ByVal isEnvelope As Boolean)

            Try

                ' Open the Xrecord dictionary for write
                If acEntity.ExtensionDictionary.IsNull = True Then
                    ' The entity arrives opened for read from UpdateComponentCode, so it is
                    ' upgraded only long enough to create the dictionary.
                    acEntity.UpgradeOpen()
                    acEntity.CreateExtensionDictionary()
                    acEntity.DowngradeOpen()
                End If
                ' The dictionary is opened for read and upgraded only on the path that adds a new
                ' entry.
                Dim oDict As DBDictionary = acTrans.GetObject(acEntity.ExtensionDictionary, OpenMode.ForRead)

                Dim oXRecord As Xrecord
                ' GetAt throws when the name is absent; that exception is what sends control to
                ' the creation path below.
                Try ' Try to get the XRecord in case it exists
                    Dim dictId As ObjectId
                    If isEnvelope Then
                        dictId = oDict.GetAt(strXDataEnvAppName)
                    Else
                        dictId = oDict.GetAt(strXDataAppName)
                    End If

                    oXRecord = CType(acTrans.GetObject(dictId, OpenMode.ForRead), Xrecord)
                    oXRecord.UpgradeOpen()
                    oXRecord.Data = BufferIn
                    oXRecord.DowngradeOpen()

                Catch
                    ' A new record gets the buffer before it is added to the dictionary under the
                    ' matching application name.
                    oXRecord = New Xrecord
                    oXRecord.Data = BufferIn
                    oDict.UpgradeOpen()
                    If isEnvelope Then
                        oDict.SetAt(strXDataEnvAppName, oXRecord)
                    Else
                        oDict.SetAt(strXDataAppName, oXRecord)
                    End If

                    oDict.DowngradeOpen()
                    ' AddNewlyCreatedDBObject ties the new record to the transaction, so it is
                    ' committed or aborted together with the rest of the update.
                    acTrans.AddNewlyCreatedDBObject(oXRecord, True)
                End Try

            Catch
            End Try

        End Sub
#End Region


    End Class
