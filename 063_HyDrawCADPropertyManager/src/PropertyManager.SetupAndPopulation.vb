Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports HyDrawCAD2024_Utility
Imports HyDrawCAD_ObjectsManager
Imports HyDrawSystem
Imports TalvaBex
Imports VestLocalization
Imports ObvaRia
Imports HyDrawCAD_Connections
Namespace Global.HyDrawCAD_PropertyManager

Partial Public Class PropertyManager
    Inherits System.Windows.Forms.UserControl

    Private WithEvents oHydrwSystem As HyDSystem
    Private WithEvents oDocument As Autodesk.AutoCAD.ApplicationServices.Document
    Dim acTypValAr(1) As TypedValue
    Dim SystemPropGridPopulated As Boolean = False
    Dim ValidOnlineDataUser As Boolean = False
    Private WithEvents mvarComponent As Component
    Dim UseAccessDict As Boolean = False
    Public UpdateSystemAccessory As Boolean = False
    Private Shared ConnectionToRecreateAfterPlugPort As List(Of ObjectId)
    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
        resManager = oResourceManager
    End Sub
    ''' <summary>
    ''' Wiring runs in a fixed order: document-manager events first, then CommandEnded on the
    ''' document that is active at construction only, then the objects-manager events, and only then
    ''' the current document. If no document is active, the readers and the system stay Nothing
    ''' until a document becomes current.
    ''' </summary>
    Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        oWindows = Autodesk.AutoCAD.ApplicationServices.Core.Application.MainWindow

        ' The shared utility object is created here on first use, because the grid needs its
        ' SymbolLibraryPath before any symbol is shown.
        If objcutility Is Nothing Then
            objcutility = New CUtility()
        End If
        HyDrawPropertyGrid.SymbolLibraryPathString = objcutility.SymbolLibraryPath
        oDocsManager = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager
        AddHandler oDocsManager.DocumentBecameCurrent, AddressOf oDocsManager_BecameCurrent
        AddHandler oDocsManager.DocumentToBeDestroyed, AddressOf oDocsManager_DocumentToBeDestroyed

        AddHandler oDocsManager.DocumentToBeDeactivated, AddressOf oDocsManager_DocumentToBeDeactivated

        If Not Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument Is Nothing Then
            AddHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.CommandEnded, AddressOf CommandEndedHandlerPropertyManager
        End If

        AddHandler HyDrawObjectsManager.ActiveHyDrawSystemUpdated, AddressOf ActiveHyDrawSystemUpdated
        AddHandler HyDrawObjectsManager.BlockEditingCommandEnded, AddressOf BlockEditingCommandEnded


        oDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        If Not oDocument Is Nothing Then
            oTransactionManager = oDocument.Database.TransactionManager
            oSymbolProperty = New SymbolProperty(oDocument)
            oConnectionProperty = New ConnectionProperties(oDocument)

            ocomponentdata = New ComponentData
            ' A drawing gets a system object only if the objects manager has one under its window
            ' handle; otherwise oHydrwSystem stays Nothing.
            AddHandler oDocument.Editor.EnteringQuiescentState, AddressOf onEnteringQuiescentState
            If HyDrawObjectsManager.HyDSystemCol.ContainsKey(oDocument.Window.Handle) Then
                oHydrwSystem = HyDrawObjectsManager.HyDSystemCol(oDocument.Window.Handle)
            End If
        End If
        ' This is a shared Control property, so it turns off cross-thread checking for every
        ' control in the process, not just this panel.
        Control.CheckForIllegalCrossThreadCalls = False

        ' A manager passed to SetResourceManager before construction is kept; a default one is
        ' created only when none was supplied.
        If resManager Is Nothing Then
            resManager = New ResManager()
        End If

        'General form Localization code here
        resManager.UpdateFromResourceFile(Controls, Text)
        Caption = resManager.GetString("HyDrawPropertyManager")
        ConnectionToRecreateAfterPlugPort = New List(Of ObjectId)

    End Sub

    ''' <summary>
    ''' Runs each time the editor goes idle, and is throttled so the selection grid is rebuilt at
    ''' most about every half second. Example: last 43200.2 s and now 43200.5 s gives 0.3, so
    ''' nothing happens; at 43200.9 s it gives 0.7 and a refresh runs. The second test catches
    ''' midnight: last 86399.9 and now 0.2 make the stored time later than now, so the refresh runs.
    ''' Errors are logged and not rethrown.
    ''' </summary>
    Private Sub onEnteringQuiescentState(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If oDocument Is Nothing Then
                Exit Sub
            End If
            If oDocument.Database Is Nothing Then
                Exit Sub
            End If
            If ((Now).TimeOfDay.TotalSeconds - LastPopultedTime.TotalSeconds > 0.5) Or LastPopultedTime.TotalSeconds > (Now).TimeOfDay.TotalSeconds Then
                PropertyManager.CommandInProgress = ""
                ' False means a single picked object is shown only when its SelectionMethod is
                ' non-zero.
                PopulateSelectionList(False)
                HyDrawPropertyManager.Log("PM onEnteringQuiescentState works")
            End If
        Catch ex As Exception
            HyDrawPropertyManager.Log("PM onEnteringQuiescentState " + ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The command name is compared case-insensitively, and only the options command matters. The
    ''' two readers are built from the document, so they are recreated for it once that command
    ''' ends.
    ''' </summary>
    Private Sub CommandEndedHandlerPropertyManager(sender As Object, e As Autodesk.AutoCAD.ApplicationServices.CommandEventArgs)
        If e.GlobalCommandName.ToUpperInvariant.Equals("HYDRAWOPTIONS") Then
            If Not oDocument Is Nothing Then
                oSymbolProperty = New SymbolProperty(oDocument)
                oConnectionProperty = New ConnectionProperties(oDocument)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Rebinds every per-document field to the drawing that became current. Any exception is
    ''' swallowed, so a failed step leaves the fields partly updated.
    ''' </summary>
    Private Sub oDocsManager_BecameCurrent(
        ByVal sender As Object,
        ByVal e As Autodesk.AutoCAD.ApplicationServices.DocumentCollectionEventArgs)
        If e.Document Is Nothing Then Exit Sub
        If e.Document.IsActive Then
            Try

                oDocument = e.Document
                oTransactionManager = oDocument.Database.TransactionManager
                oSymbolProperty = New SymbolProperty(oDocument)
                oConnectionProperty = New ConnectionProperties(oDocument)

                ocomponentdata = New ComponentData

                If HyDrawObjectsManager.HyDSystemCol.ContainsKey(oDocument.Window.Handle) Then

                    ' Cleared first, so a failed lookup leaves Nothing rather than the previous
                    ' drawing's system.
                    oHydrwSystem = Nothing

                    ' In reference-edit mode the grid shows the sub-system for the edited object,
                    ' not the drawing's top-level system.
                    If (Not oSymbolProperty.IsRefEditMode(oDocument)) Then
                        oHydrwSystem = HyDrawObjectsManager.HyDSystemCol(oDocument.Window.Handle)
                    Else
                        Dim DBObjID As ObjectId = GetSubSystemObjId()
                        oHydrwSystem = HyDrawObjectsManager.GetHyDrawSystemForSubSystem(DBObjID)

                    End If
                    HyDrawPropertyGridSystem.SelectedObject = oHydrwSystem
                    PopulateSelectionList(False)
                Else
                    ' No system is registered for this window, so the drawing's own system is made
                    ' and read, and the system grid shows it, with a status message meanwhile.
                    oHydrwSystem = HyDrawObjectsManager.ActiveHydrawSystem
                    Dim Ccmd As New HyDrawCAD_CommonFunction.CCommand
                    Ccmd.ShowStatusMessage(resManager.GetString("Updating") & " " & resManager.GetString("HyDrawPropertyManager"))
                    PopulatePropertyManager()
                    Ccmd.HideStausMessage()
                    Ccmd = Nothing
                End If

                ' The deactivate and destroy handlers remove this subscription, so it is added
                ' again each time the drawing becomes current.
                AddHandler oDocument.Editor.EnteringQuiescentState, AddressOf onEnteringQuiescentState
            Catch
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Detaches the idle handler when the tracked drawing closes, matching documents by Name. It
    ''' does nothing if no drawing is tracked or its database is gone.
    ''' </summary>
    Private Sub oDocsManager_DocumentToBeDestroyed(
        ByVal sender As Object,
        ByVal e As Autodesk.AutoCAD.ApplicationServices.DocumentCollectionEventArgs)
        If e.Document Is Nothing Then Exit Sub
        If oDocument Is Nothing Then Exit Sub
        If oDocument.Database Is Nothing Then Exit Sub

        If (e.Document.Name = oDocument.Name) Then

            RemoveHandler oDocument.Editor.EnteringQuiescentState, AddressOf onEnteringQuiescentState
        End If
    End Sub

    ''' <summary>
    ''' Same detach as on destroy, so a background drawing does not refresh the panel while idle.
    ''' </summary>
    Private Sub oDocsManager_DocumentToBeDeactivated(
        ByVal sender As Object,
        ByVal e As Autodesk.AutoCAD.ApplicationServices.DocumentCollectionEventArgs)
        If e.Document Is Nothing Then Exit Sub
        If oDocument Is Nothing Then Exit Sub
        If oDocument.Database Is Nothing Then Exit Sub

        If (e.Document.Name = oDocument.Name) Then
            RemoveHandler oDocument.Editor.EnteringQuiescentState, AddressOf onEnteringQuiescentState
        End If
    End Sub

    ''' <summary>
    ''' Works on the object the system grid currently shows. Only the "ENVELOPE" section (any case)
    ''' removes an item; other sections leave the system unchanged and just assign it back to the
    ''' grid.
    ''' </summary>
    Public Sub DeleteFromHyDrawSystemTab(ByVal Section As String, ByVal SymbolNameID As String)
        oHydrwSystem = HyDrawPropertyGridSystem.SelectedObject

        If Section.ToUpperInvariant = "ENVELOPE" Then
            oHydrwSystem.Envelopes.RemoveItembyNameID(SymbolNameID)
        End If
        HyDrawPropertyGridSystem.SelectedObject = oHydrwSystem
    End Sub

    ''' <summary>
    ''' Rebuilds the system contents from the whole drawing. It reads the system accessories, then
    ''' selects every entity whose extended data is filtered by the two application names, and
    ''' passes each id to the objects manager with both readers. Any exception aborts the
    ''' transaction, and the status message is hidden in every case.
    ''' </summary>
    Public Sub RefreshPropertyMngr()

        Dim Ccmd As New HyDrawCAD_CommonFunction.CCommand
        Ccmd.ShowStatusMessage(resManager.GetString("LoadingHyDrawPropertyManager"))


        Dim oTransaction As Transaction = oTransactionManager.StartTransaction()

        Try
            Dim oDbase As Database = oDocument.Database
            Dim oEditor As Editor = oDocument.Editor
            Dim oSymbolProperty As SymbolProperty = Me.oSymbolProperty
            oSymbolProperty.ReadSystemAccessory(oHydrwSystem)

            Dim blkTbl As BlockTable
            ' The two filter slots are rewritten on each call, so the shared array always holds
            ' exactly these two app-name entries.
            acTypValAr.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VESTHyDraw"), 0)
            acTypValAr.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VESTHyDrawEnv"), 1)
            acSelFtr = New SelectionFilter(acTypValAr)
            Dim acSSPrompt As PromptSelectionResult = oEditor.SelectAll(acSelFtr)
            blkTbl = oTransaction.GetObject(oDbase.BlockTableId, OpenMode.ForRead)
            Dim oSelSet As SelectionSet = acSSPrompt.Value

            ' When the status is not OK there is nothing to use, and the else branch below clears
            ' the selection grid.
            If (acSSPrompt.Status = PromptStatus.OK) Then oSelSet = acSSPrompt.Value

            If Not oSelSet Is Nothing Then
                Dim IDs() As ObjectId = oSelSet.GetObjectIds()
                For Each ID As ObjectId In IDs
                    HyDrawObjectsManager.UpdateActiveHyDrawSystem(ID, oSymbolProperty, oConnectionProperty)
                Next
            Else
                Me.HyDrawPropertyGrid.SelectedObject = Nothing
            End If

            Me.HyDrawPropertyGridSystem.SelectedObject = oHydrwSystem
            oTransaction.Commit()

        Catch ex As Exception
            oTransaction.Abort()
        Finally
            oTransaction.Dispose()
        End Try
        Ccmd.HideStausMessage()
        Ccmd = Nothing
    End Sub


    ''' <summary>
    ''' Rebuilds the readers, then reads the pick-first set. An id is taken only when exactly one
    ''' object is selected; otherwise ID stays the null default and the tab switch below is skipped.
    ''' </summary>
    Public Sub ShowPropertyMngr()
        oSymbolProperty = New SymbolProperty(oDocument)
        oConnectionProperty = New ConnectionProperties(oDocument)
        Dim PickSetResult As PromptSelectionResult = oDocument.Editor.SelectImplied
        Dim ID As ObjectId
        If PickSetResult.Status = PromptStatus.OK Then
            If PickSetResult.Value.GetObjectIds.Length = 1 Then
                ID = PickSetResult.Value.GetObjectIds()(0)

            End If
        End If

        PopulatePropertyManager()
        If (Not ID.IsNull) Then
            ' The second tab is shown, and the single object is re-selected so the next idle
            ' refresh can show it.
            Me.TabControl1.SelectedIndex = 1
            Dim IDs() As ObjectId = New ObjectId() {ID}
            oDocument.Editor.SetImpliedSelection(IDs)
        End If
    End Sub

    ''' <summary>
    ''' The ten slots are indexed by position, so both grids must read them in this order; the same
    ''' array is passed to each.
    ''' </summary>
    Dim oToolTips(9) As String
    Private Sub SetToolTips()
        oToolTips(0) = resManager.GetString("SelectfromLibrary_ToolTip")
        oToolTips(1) = resManager.GetString("SavetoLibrary_ToolTip")
        oToolTips(2) = resManager.GetString("EditdesignNote_ToolTip")
        oToolTips(3) = resManager.GetString("AddNew_ToolTip")
        oToolTips(4) = resManager.GetString("DeleteSelectedItem_ToolTip")
        oToolTips(5) = resManager.GetString("ExcludeInPartsList_ToolTip")
        oToolTips(6) = resManager.GetString("ConfigureModelCode_ToolTip")
        oToolTips(7) = resManager.GetString("CompleteCartridgeInformation_ToolTip")
        oToolTips(8) = resManager.GetString("LineSize_ToolTip")
        oToolTips(9) = resManager.GetString("EditPortOperatingParameters_ToolTip")
        HyDrawPropertyGrid.SetToolTips(oToolTips)
        HyDrawPropertyGridSystem.SetToolTips(oToolTips)
    End Sub
    Dim IsEvalVersion As Boolean = False

    ''' <summary>
    ''' Only assigns the current system to the system grid and marks it as filled; errors are
    ''' ignored.
    ''' </summary>
    Private Sub PopulatePropertyManager()
        Try
            Control.CheckForIllegalCrossThreadCalls = False
            HyDrawPropertyGridSystem.SelectedObject = oHydrwSystem
            SystemPropGridPopulated = True
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Sorts an entity into a model object and also adds it to the active system, so reading the
    ''' same entity twice adds it twice. For valid symbols the order is: component type "PORT", then
    ''' envelope, then connector, then plain component. Valid symbols flagged as none-component give
    ''' Nothing. Other entities are tried as a connection line, then an envelope. Any exception
    ''' gives Nothing.
    ''' </summary>
    Public Function ReadSymbolProperties(ByVal oEntity As Entity) As Object
        Try

            If oSymbolProperty.IsValidSymbol(oEntity) Then

                Dim strType As String = oSymbolProperty.GetComponentType(oEntity)
                If Not oSymbolProperty.IsNoneComponentSymbol(oEntity) Then
                    If (strType.ToUpperInvariant = "PORT") Then
                        Return AddPort(oEntity)
                    ElseIf (oSymbolProperty.IsEnvelope(oEntity)) Then
                        Return AddEnvelope(oEntity)
                    ElseIf (oSymbolProperty.IsHyDrawConnector(oEntity)) Then
                        Return AddConnection(oEntity)
                    Else
                        Return AddComponent(oEntity)
                    End If
                End If
            Else
                If oConnectionProperty.IsValidConnectionLine(oEntity) Then
                    Return AddConnection(oEntity)
                ElseIf (oSymbolProperty.IsEnvelope(oEntity)) Then
                    Return AddEnvelope(oEntity)
                End If

            End If
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' The entity is cast to Polyline; any other entity throws InvalidCastException, which the
    ''' caller turns into Nothing.
    ''' </summary>
    Private Function AddConnection(ByVal oEntity As Entity) As Connection
        Dim oConnPoly As New Connection
        oConnectionProperty.ReadData(CType(oEntity, Polyline), oConnPoly)
        oHydrwSystem.Connections.Add(oConnPoly)
        Return oConnPoly
    End Function

    Private Function AddPort(ByVal oEntity As Entity) As Port
        Dim oPort As New Port
        oSymbolProperty.ReadData(oEntity, oPort)
        oHydrwSystem.Ports.Add(oPort)
        Return oPort
    End Function

    Private Function AddEnvelope(ByVal oEntity As Entity) As Envelope
        Dim env As New Envelope
        oSymbolProperty.ReadData(oEntity, env)
        oHydrwSystem.Envelopes.Add(env)

        Return env
    End Function

    ''' <summary>
    ''' Only the most recently added component is kept in the WithEvents field, so handlers on this
    ''' control see events from that one component only.
    ''' </summary>
    Private Function AddComponent(ByVal oEntity As Entity) As Component
        mvarComponent = New Component

        oSymbolProperty.ReadData(oEntity, mvarComponent)
        oHydrwSystem.Components.Add(mvarComponent)
        Return mvarComponent
    End Function

    ''' <summary>
    ''' ASCII decoding turns every byte above 127 into '?'.
    ''' </summary>
    Public Shared Function ByteArrayToStr(ByVal dBytes() As Byte) As String
        Dim oEncoding As New System.Text.ASCIIEncoding
        ByteArrayToStr = oEncoding.GetString(dBytes)
    End Function

    ''' <summary>
    ''' Syncs the selection grid with the pick-first set. Exactly one object is shown through
    ''' PopulateSymbolProperty; two to ten objects are looked up in the system by handle and shown
    ''' together; zero, more than ten, or a failed prompt clears the grid. Errors are ignored.
    ''' </summary>
    Private Sub PopulateSelectionList(ByVal IgnoreSelectionMethod As Boolean)
        Try
            lblHelp.Text = ""
            Me.HyDrawPropertyGrid.AcessoryGridVisible = True
            Dim SelSetVar As PromptSelectionResult
            Dim oEditor As Editor = oDocument.Editor
            SelSetVar = oEditor.SelectImplied
            Dim oSelectset As SelectionSet
            If SelSetVar.Status = PromptStatus.OK Then
                oSelectset = SelSetVar.Value

                If oSelectset.Count = 1 Then
                    ' With PICKADD non-zero, selections add up, so once the grid shows an object
                    ' the new single selection is ignored.
                    If Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("PICKADD") <> 0 Then
                        If Not Me.HyDrawPropertyGrid.SelectedObject Is Nothing Then
                            Exit Sub
                        End If
                    End If
                    CurrentSymbolID = oSelectset.Item(0).ObjectId

                    'When the selection method is "Window",Crossing Window,or fence ,a SelectionSet is used
                    If oSelectset.Item(0).SelectionMethod <> 0 Or IgnoreSelectionMethod Then

                        PopulateSymbolProperty(CurrentSymbolID, True)
                        ' After a single-object refresh, the public flag is reset so a pending
                        ' accessory update is cleared.
                        If UpdateSystemAccessory Then
                            UpdateSystemAccessory = False
                        End If

                    End If

                ElseIf oSelectset.Count > 1 And oSelectset.Count <= 10 Then


                    Dim ShowPortProperties As Boolean = False

                    Dim ObjectToSelect() As Object


                    ' Only objects the system knows are kept, and the array grows by one for each.
                    ' Example: three ids where the second is not found give an array of two. If
                    ' none is found, the array stays Nothing and the grid is cleared.
                    For i As Integer = 0 To oSelectset.Count - 1
                        CurrentSymbolID = oSelectset.Item(i).ObjectId
                        Dim oObj As Object = oHydrwSystem.GetItembyID(CurrentSymbolID.Handle.Value)
                        If Not oObj Is Nothing Then
                            If ObjectToSelect Is Nothing Then
                                ReDim Preserve ObjectToSelect(0 To 0)
                            Else
                                ReDim Preserve ObjectToSelect(0 To ObjectToSelect.Length)
                            End If
                            ObjectToSelect(ObjectToSelect.Length - 1) = oObj
                        End If
                    Next
                    Me.HyDrawPropertyGrid.SelectedObjects = ObjectToSelect
                    ' The system grid is reassigned only when the second tab is active.
                    If Me.TabControl1.SelectedIndex = 1 Then
                        Me.HyDrawPropertyGridSystem.SelectedObject = oHydrwSystem
                    End If


                Else

                    If Not Me.HyDrawPropertyGrid.SelectedObject Is Nothing Then
                        Me.HyDrawPropertyGrid.SelectedObject = Nothing
                        Me.HyDrawPropertyGrid.SelectedObjects = Nothing

                    End If

                End If
            Else

                If Not Me.HyDrawPropertyGrid.SelectedObject Is Nothing Then
                    Me.HyDrawPropertyGrid.SelectedObject = Nothing
                End If

            End If

        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Accessories are cleared before they are read again, so repeated calls do not add duplicates;
    ''' errors are ignored.
    ''' </summary>
    Friend Sub PopulateSystemAccessories()
        Try
            oHydrwSystem.Accessories.RemoveAll()
            oSymbolProperty.ReadSystemAccessory(oHydrwSystem)

            HyDrawPropertyGridSystem.SelectedObject = oHydrwSystem
        Catch ex As Exception


        End Try


    End Sub

End Class
End Namespace
