Imports System.ComponentModel
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Colors
Imports ObvaRia
Imports VestLocalization
Imports HyDrawSystem
Imports HyDrawCAD_ObjectsManager
Imports HyDrawCAD_Connections


Partial Public Class SchematicCheck
    Inherits System.Windows.Forms.Form

    'These names will be added to this collection if they exist to verify they are not dublicate

    'This dictionary will include all error description for each selected componet.

    'This dictionary will include all error description for each selected envelope.

    ''' <summary>
    ''' The parameter named EnvelopeErrorDict hides the field of the same name, so errors go into
    ''' whichever dictionary the caller passes. Each entity gets one entry keyed by its handle value
    ''' converted to text. Later errors for that entity are appended after a comma, e.g.
    ''' "ItemidMissing,ModelCodeMissing" in the resource texts.
    ''' </summary>
    Private Sub CheckForEnvelopeErrors(ByVal acTrans As Transaction, ByVal oEntity As Entity, ByVal hydrwComp As Object, ByVal EnvelopeErrorDict As Dictionary(Of String, String))
        Dim DuplicateItemidCount As Integer = 0
        Dim Counter As Integer
        Dim EnvID As String = String.Empty

        ' The envelope item ID is read through the transaction even when the envelope check box is
        ' unchecked. In that case it is then ignored.
        EnvID = oSymbolproperty.GetEnvelopeItemID(oEntity, acTrans)
        If ChkEnvelope.Checked Then
            'Verify ItemID
            If EnvID = String.Empty Then
                DuplicateItemidCount += 1
                ' A first error creates the entry. Any later error extends the existing text
                ' instead, because Dictionary.Add would throw on a key that is already present.
                If Not EnvelopeErrorDict.ContainsKey(oEntity.ObjectId.Handle.Value) Then
                    EnvelopeErrorDict.Add(oEntity.ObjectId.Handle.Value, oResManager.GetString("ItemidMissing"))
                Else
                    Dim ErrorDescription As String = EnvelopeErrorDict(oEntity.ObjectId.Handle.Value)
                    EnvelopeErrorDict(oEntity.ObjectId.Handle.Value) = ErrorDescription & "," & oResManager.GetString("ItemidMissing")
                End If
            Else
                ' The ID is added before the scan, so one match is always the entity itself. Only
                ' a second match means an earlier envelope used the same ID. EnvNamesCol keeps
                ' growing across calls, so only the second and later owners of an ID are flagged.
                EnvNamesCol.Add(EnvID)
                Counter = 0
                ' Visual Basic Collection indexes start at 1, so the loop covers every stored ID,
                ' including the one just added.
                For i As Integer = 1 To EnvNamesCol.Count
                    If EnvNamesCol(i) = EnvID Then
                        Try
                            Counter += 1
                            ' Example: envelopes with IDs A, B, A in that order. The third call
                            ' finds A at positions 1 and 3, so Counter reaches 2 and that entity
                            ' is flagged, while the first A entity never is.
                            If (Counter > 1) Then
                                If Not EnvelopeErrorDict.ContainsKey(oEntity.ObjectId.Handle.Value) Then
                                    EnvelopeErrorDict.Add(oEntity.ObjectId.Handle.Value, oResManager.GetString("DuplicateItemid"))
                                Else
                                    Dim ErrorDescription As String = EnvelopeErrorDict(oEntity.ObjectId.Handle.Value)
                                    ' With IDs A, A, A the third entity reaches Counter 2 and then
                                    ' 3 in the same scan. This Contains test keeps the duplicate
                                    ' text from being appended twice.
                                    If Not ErrorDescription.Contains(oResManager.GetString("DuplicateItemid")) Then
                                        EnvelopeErrorDict(oEntity.ObjectId.Handle.Value) = ErrorDescription & "," & oResManager.GetString("DuplicateItemid")
                                    End If
                                End If
                            End If
                        Catch ex As System.Exception
                        End Try
                    End If
                Next
            End If

            ' hydrwComp is typed Object, so ModelData and InternalProperties are resolved by late
            ' binding at run time. Only an empty model code counts as missing.
            If hydrwComp.ModelData.Item("ModelCode").Value = "" Then
                If Not EnvelopeErrorDict.ContainsKey(oEntity.ObjectId.Handle.Value) Then
                    EnvelopeErrorDict.Add(oEntity.ObjectId.Handle.Value, oResManager.GetString("ModelCodeMissing"))
                Else
                    Dim ErrorDescription As String = EnvelopeErrorDict(oEntity.ObjectId.Handle.Value)
                    EnvelopeErrorDict(oEntity.ObjectId.Handle.Value) = ErrorDescription & "," & oResManager.GetString("ModelCodeMissing")
                End If
            End If

            ' The IncludedInPartsList value is compared with False. Any item whose flag is False
            ' gets the not-in-parts-list error, appended to any earlier text for the same handle.
            If hydrwComp.InternalProperties.Item("IncludedInPartsList").Value = False Then
                If Not EnvelopeErrorDict.ContainsKey(oEntity.ObjectId.Handle.Value) Then
                    EnvelopeErrorDict.Add(oEntity.ObjectId.Handle.Value, oResManager.GetString("ItemNotIncludedInPartsList"))
                Else
                    Dim ErrorDescription As String = EnvelopeErrorDict(oEntity.ObjectId.Handle.Value)
                    EnvelopeErrorDict(oEntity.ObjectId.Handle.Value) = ErrorDescription & "," & oResManager.GetString("ItemNotIncludedInPartsList")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Works like CheckForEnvelopeErrors but writes to the ComponentErrorDict and CompNamesCol
    ''' fields directly. It reads the item ID by ObjectId without a transaction. Error texts for one
    ''' handle are joined with commas.
    ''' </summary>
    Private Sub CheckForComponentErrors(ByVal oEntity As Entity, ByVal hydrwComp As Object)
        Dim DuplicateItemidCount As Integer = 0
        Dim Counter As Integer
        Dim CompID As String = String.Empty

        CompID = oSymbolproperty.GetItemID(oEntity.ObjectId)

        If ChkComponents.Checked Then

            'Verify ItemID
            If CompID = String.Empty Then
                DuplicateItemidCount += 1
                If Not ComponentErrorDict.ContainsKey(oEntity.ObjectId.Handle.Value) Then
                    ComponentErrorDict.Add(oEntity.ObjectId.Handle.Value, oResManager.GetString("ItemidMissing"))
                Else
                    Dim ErrorDescription As String = ComponentErrorDict(oEntity.ObjectId.Handle.Value)
                    ComponentErrorDict(oEntity.ObjectId.Handle.Value) = ErrorDescription & "," & oResManager.GetString("ItemidMissing")
                End If
            Else
                ' As with envelopes, the ID is stored before counting. The first component with a
                ' given ID is never flagged; every later one with the same ID gets
                ' DuplicateItemid.
                CompNamesCol.Add(CompID)
                Counter = 0
                For i As Integer = 1 To CompNamesCol.Count
                    If CompNamesCol(i) = CompID Then
                        Try
                            Counter += 1
                            If (Counter > 1) Then
                                If Not ComponentErrorDict.ContainsKey(oEntity.ObjectId.Handle.Value) Then
                                    ComponentErrorDict.Add(oEntity.ObjectId.Handle.Value, oResManager.GetString("DuplicateItemid"))
                                Else
                                    Dim ErrorDescription As String = ComponentErrorDict(oEntity.ObjectId.Handle.Value)
                                    ' A third or later match in the same scan would otherwise
                                    ' append the duplicate text again. This guard keeps it to one
                                    ' occurrence per entity.
                                    If Not ErrorDescription.Contains(oResManager.GetString("DuplicateItemid")) Then
                                        ComponentErrorDict(oEntity.ObjectId.Handle.Value) = ErrorDescription & "," & oResManager.GetString("DuplicateItemid")
                                    End If
                                End If
                            End If
                        Catch ex As System.Exception
                        End Try
                    End If
                Next

            End If

            If hydrwComp.ModelData.Item("ModelCode").Value = "" Then
                If Not ComponentErrorDict.ContainsKey(oEntity.ObjectId.Handle.Value) Then
                    ComponentErrorDict.Add(oEntity.ObjectId.Handle.Value, oResManager.GetString("ModelCodeMissing"))
                Else
                    Dim ErrorDescription As String = ComponentErrorDict(oEntity.ObjectId.Handle.Value)
                    ComponentErrorDict(oEntity.ObjectId.Handle.Value) = ErrorDescription & "," & oResManager.GetString("ModelCodeMissing")
                End If
            End If

            If hydrwComp.InternalProperties.Item("IncludedInPartsList").Value = False Then
                If Not ComponentErrorDict.ContainsKey(oEntity.ObjectId.Handle.Value) Then
                    ComponentErrorDict.Add(oEntity.ObjectId.Handle.Value, oResManager.GetString("ItemNotIncludedInPartsList"))
                Else
                    Dim ErrorDescription As String = ComponentErrorDict(oEntity.ObjectId.Handle.Value)
                    ComponentErrorDict(oEntity.ObjectId.Handle.Value) = ErrorDescription & "," & oResManager.GetString("ItemNotIncludedInPartsList")
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' The entity's handle value as text is used to look up an existing item in the active HyDraw
    ''' system. Only when none exists is a new object built and filled by ReadData. An item found in
    ''' the system is returned as is, without its data being re-read.
    ''' </summary>
    Private Function AddComponent(ByVal oEntity As Entity)
        'Declare a symbol class
        mvarComponent = New Object

        'Create new component
        mvarComponent = HyDrawObjectsManager.ActiveHydrawSystem.GetItembyID(CStr(oEntity.Handle.Value))

        If mvarComponent Is Nothing Then
            ' Block references become ports only when the port check box is checked and the symbol
            ' is recognized as a port. Otherwise they become components. Every other entity type
            ' is treated as an envelope.
            If TypeOf oEntity Is BlockReference Then
                If ChkPorts.Checked AndAlso oSymbolproperty.IsPortSymbol(oEntity) Then
                    mvarComponent = New HyDrawSystem.Port
                Else
                    mvarComponent = New HyDrawSystem.Component()
                End If
            Else
                mvarComponent = New HyDrawSystem.Envelope()
            End If


            ' ReadData fills the newly created object from the entity's stored properties, so the
            ' model data and internal properties tested by the check methods come from here.
            oSymbolproperty.ReadData(oEntity, mvarComponent)
        End If
        Return mvarComponent
    End Function

    ''' <summary>
    ''' Builds a closed, axis-aligned rectangle from the extents, dropping Z. Example: min (0,0) and
    ''' max (10,5) give the vertices (0,0), (10,0), (10,5) and (0,5), counter-clockwise. The
    ''' polyline is not added to any database, so the caller owns it.
    ''' </summary>
    Public Function CreateBoundary(ByVal Extents As Extents3d) As Polyline
        Dim oLineBoundary As New Polyline
        oLineBoundary.SetDatabaseDefaults()

        oLineBoundary.AddVertexAt(0, New Point2d(Extents.MinPoint.X, Extents.MinPoint.Y), 0.0, 0.0, 0.0)  'No bulge
        oLineBoundary.AddVertexAt(1, New Point2d(Extents.MaxPoint.X, Extents.MinPoint.Y), 0.0, 0.0, 0.0)  'No bulge
        oLineBoundary.AddVertexAt(2, New Point2d(Extents.MaxPoint.X, Extents.MaxPoint.Y), 0.0, 0.0, 0.0)  'No bulge
        oLineBoundary.AddVertexAt(3, New Point2d(Extents.MinPoint.X, Extents.MaxPoint.Y), 0.0, 0.0, 0.0)  'No bulge

        oLineBoundary.Closed = True

        Return oLineBoundary
    End Function

    ''' <summary>
    ''' Compares the two polylines' bounding boxes, not their actual segments. Each box is passed as
    ''' its lower-left, lower-right and upper-left corners, so the test can report overlap for
    ''' shapes whose lines never cross.
    ''' </summary>
    Public Function CanLineIntersectWith(ByVal Line1 As Polyline, ByVal Line2 As Polyline) As Boolean
        Dim maxPnt, minPnt As Point3d

        maxPnt = Line1.GeometricExtents.MaxPoint
        minPnt = Line1.GeometricExtents.MinPoint

        Dim Boundry1Pt As Point3d = New Point3d(minPnt.X, minPnt.Y, 0)
        Dim Boundry1Pt1 As Point3d = New Point3d(maxPnt.X, minPnt.Y, 0)
        Dim Boundry1Pt2 As Point3d = New Point3d(minPnt.X, maxPnt.Y, 0)

        Dim maxPnt2, minPnt2 As Point3d

        maxPnt2 = Line2.GeometricExtents.MaxPoint
        minPnt2 = Line2.GeometricExtents.MinPoint

        Dim Boundry2Pt As Point3d = New Point3d(minPnt2.X, minPnt2.Y, 0)
        Dim Boundry2Pt1 As Point3d = New Point3d(maxPnt2.X, minPnt2.Y, 0)
        Dim Boundry2Pt2 As Point3d = New Point3d(minPnt2.X, maxPnt2.Y, 0)

        CanLineIntersectWith = PointsIntersectsWith(Boundry1Pt, Boundry1Pt1, Boundry1Pt2, Boundry2Pt, Boundry2Pt1, Boundry2Pt2)
    End Function

    ''' <summary>
    ''' An axis-aligned box overlap test: the boxes overlap when each one's minimum lies below the
    ''' other's maximum plus Tol, on both X and Y. Example: box 1 spans X 0 to 10 and box 2 spans X
    ''' 10.03 to 20. On X this gives 10.03 &lt; 10 + 0.05, which is true, so touching boxes count. A
    ''' gap of more than 0.05 does not.
    ''' </summary>
    Public Function PointsIntersectsWith(ByVal Boundry1Pt As Point3d, ByVal Boundry1Pt1 As Point3d, ByVal Boundry1Pt2 As Point3d, ByVal Boundry2Pt As Point3d, ByVal Boundry2Pt1 As Point3d, ByVal Boundry2Pt2 As Point3d) As Boolean
        'Adding small value to make intersection true if boundary are same.
        Dim Tol As Double = 0.05
        Return (Boundry1Pt.X < Boundry2Pt1.X + Tol AndAlso Boundry2Pt.X < Boundry1Pt1.X + Tol AndAlso Boundry1Pt.Y < Boundry2Pt2.Y + Tol AndAlso Boundry2Pt.Y < Boundry1Pt2.Y + Tol)
    End Function

    'Close button in a dialog box
    Private Sub CommandCancel_Click(sender As Object, e As EventArgs) Handles CommandCancel.Click
        My.Settings.Components = ChkComponents.Checked
        My.Settings.Connection = ChkConnections.Checked
        My.Settings.Ports = ChkPorts.Checked
        My.Settings.Envelopes = ChkEnvelope.Checked

        My.Settings.Save()
        Close()
    End Sub

    'All connections line become white
    Private Sub UnhighlightAllConnection()
        ' This local document hides the oDoc field and is read fresh from the active document. If
        ' no drawing is open, nothing is changed.
        Dim oDoc As Document = Application.DocumentManager.MdiActiveDocument
        If oDoc Is Nothing Then Exit Sub

        ' The lock is taken before the transaction and disposed only after the Using block ends,
        ' because entities are upgraded to write inside it.
        Dim acDocLock As DocumentLock = oDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Using acTrans As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim acConEnt As Entity

            Try
                ' Each report row's Tag holds the ObjectId of the entity it lists. A stored
                ' lineweight of 0 leaves the entity's lineweight unchanged; any other value is
                ' restored.
                If ConUC.ShowReportDatagrid.Rows.Count > 0 Then
                    Dim Lwtp As Double = ConUC.EntLineweight
                    For Each row As DataGridViewRow In ConUC.ShowReportDatagrid.Rows
                        ' The entity is opened for read and upgraded to write just for the
                        ' unhighlight and lineweight change. It is then downgraded again, so it
                        ' does not stay open for write.
                        acConEnt = acTrans.GetObject(CType(row.Tag, ObjectId), OpenMode.ForRead)
                        acConEnt.UpgradeOpen()
                        acConEnt.Unhighlight()
                        If Not Lwtp = 0 Then
                            acConEnt.LineWeight = CType(Lwtp, LineWeight)
                        End If
                        acConEnt.DowngradeOpen()
                    Next
                End If
                If EnvelopesUC.ShowReportDatagrid.Rows.Count > 0 Then
                    Dim Lwtp As Double = EnvelopesUC.EnvLineweight
                    For Each row As DataGridViewRow In EnvelopesUC.ShowReportDatagrid.Rows
                        acConEnt = acTrans.GetObject(CType(row.Tag, ObjectId), OpenMode.ForRead)
                        acConEnt.UpgradeOpen()
                        acConEnt.Unhighlight()
                        If Not Lwtp = 0 Then
                            acConEnt.LineWeight = CType(Lwtp, LineWeight)
                        End If
                        acConEnt.DowngradeOpen()
                    Next
                End If

                acTrans.Commit()
                oDoc.Editor.UpdateScreen()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                ' Any AutoCAD exception aborts the whole transaction, so none of the
                ' unhighlighting or lineweight changes from either grid is kept.
                acTrans.Abort()
            End Try
        End Using

        acDocLock.Dispose()
    End Sub

    ''' <summary>
    ''' Runs one full check. It requires an open drawing, refreshes the document, view,
    ''' SymbolProperty and selection, then runs these steps in order: report, symbol connections,
    ''' unconnected lines, screen update and leftover-dot test. Nothing is checked when the
    ''' selection is empty.
    ''' </summary>
    Private Sub BtnRun_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnRun.Click
        If Application.DocumentManager.MdiActiveDocument Is Nothing Then
            Exit Sub
        End If

        oDoc = Application.DocumentManager.MdiActiveDocument
        oView = oDoc.Editor.GetCurrentView

        oSymbolproperty = New SymbolProperty(oDoc)                      'Handels to read/write properties
        objCollection = New ObjectIdCollection                          'Selected objects collection

        GetSelection()
        ' CheckState converts to Boolean as nonzero = True, so both Checked and
        ' Indeterminate become True here. The zoom box is switched off while the checks
        ' run and is set back afterwards.
        Dim CurZoomState As Boolean = chkZoom.CheckState
        Try
            If objCollection.Count > 0 Then

                chkZoom.Checked = False

                CreateReport()

                Try
                    ' AutoCAD exceptions from the symbol connection check are swallowed here. As a
                    ' result, the unconnected-line check and the dot test still run after a
                    ' failure.
                    CheckSymbolsConnection()
                Catch ex As Autodesk.AutoCAD.Runtime.Exception

                End Try
                CheckForUnconnectedConnectionLines()

                oDoc.Editor.UpdateScreen()


                '---------------------------------------------------------------------
                'Check if Dots Are Left From Previous Run
                If Not IsErrorDotsExists() Then
                    ' With no error dots in the drawing, the clear button is disabled and the
                    ' blink is not started.
                    Btn_ClearDots.Enabled = False
                Else
                    Btn_ClearDots.Enabled = True
                    'Start background worker for blinking clearbutton 
                    BackgroundWorker1.CancelAsync()
                    ' RunWorkerAsync throws if the worker is still running, so a blink that is
                    ' already under way is left to continue rather than restarted.
                    If Not BackgroundWorker1.IsBusy Then
                        BackgroundWorker1.RunWorkerAsync()
                    End If
                End If
                '---------------------------------------------------------------------
                chkZoom.Checked = CurZoomState
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            chkZoom.Checked = CurZoomState
            System.Windows.Forms.MessageBox.Show(ex.Message)
        End Try
        ' The cancel button's caption becomes Close after any run, including one where nothing was
        ' selected or a check threw.
        CommandCancel.Text = oResManager.GetString("Close")
    End Sub

    'Clear all the red dots from autocadt
    Private Sub Btn_ClearDots_Click(sender As Object, e As EventArgs) Handles Btn_ClearDots.Click
        ' Setting Logviewd ends the blink loop on its next pass. The button is disabled only when
        ' ClearErrorDots reports success. Its colors are reset to the defaults either way, and
        ' Logviewd is cleared so a later run can blink again.
        BackgroundWorker1.CancelAsync()
        Logviewd = True
        If ClearErrorDots() Then
            Btn_ClearDots.Enabled = False
        End If
        Btn_ClearDots.BackColor = System.Drawing.SystemColors.Control
        Btn_ClearDots.UseVisualStyleBackColor = True
        Btn_ClearDots.ForeColor = System.Drawing.SystemColors.ControlText
        Logviewd = False
    End Sub

    ''' <summary>
    ''' Erases every entity that carries the SchematicCheckErrorDot extended data. It returns True
    ''' on success or when nothing matched. It returns False when an AutoCAD exception aborted the
    ''' erase, and also when no drawing is open, because the function exits with its default value.
    ''' </summary>
    Private Function ClearErrorDots() As Boolean
        oDoc = Application.DocumentManager.MdiActiveDocument
        If oDoc Is Nothing Then Exit Function
        Dim UnerasedEntities As Boolean = True

        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()

            Using acDocLock As DocumentLock = oDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
                Try
                    '-------------- List of filters --------------
                    Dim SchematicCheckerrorDot(0) As TypedValue
                    ' Only entities with extended data registered under this application name are
                    ' selected, so other drawing content is not erased.
                    SchematicCheckerrorDot.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "SchematicCheckErrorDot"), 0)
                    '                       --------------------------------
                    Dim SchematicCheckFilter = New SelectionFilter(SchematicCheckerrorDot)
                    Dim CheckedComponents As PromptSelectionResult = oDoc.Editor.SelectAll(SchematicCheckFilter)

                    ' Any status other than OK, such as when nothing matches the filter, erases
                    ' nothing but still commits and returns True.
                    If CheckedComponents.Status = PromptStatus.OK Then
                        If CheckedComponents.Value.GetObjectIds().Count > 0 Then
                            Dim objiids() As ObjectId
                            objiids = CheckedComponents.Value.GetObjectIds
                            For Each objiid As ObjectId In objiids
                                ' Every matching entity is erased in a single transaction. If any
                                ' open or erase throws an AutoCAD exception, all of them are
                                ' rolled back, so the matching dots are either all erased or all
                                ' kept.
                                Dim oEntity As Entity = tr.GetObject(objiid, OpenMode.ForWrite)
                                oEntity.Erase()
                            Next

                        End If
                    End If
                    oDoc.Editor.UpdateScreen()
                    tr.Commit()
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    tr.Abort()
                    UnerasedEntities = False
                End Try
            End Using
        End Using
        ' The regen runs after the transaction and lock are released, so the display reflects the
        ' erased dots.
        oDoc.Editor.Regen()
        Return UnerasedEntities
    End Function


    ''' <summary>
    ''' Toggles the button between the highlight color and the form's background every 0.8 seconds,
    ''' timed by polling the time of day. Counter rises on each switch to highlight and the loop
    ''' runs while it is at most 5. Starting from a non-highlighted button, the sixth highlight
    ''' comes at about 8.8 seconds, so the loop ends with the button highlighted.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Dim start As TimeSpan = Now.TimeOfDay
        Dim Counter As Integer = 0
        While (Not Logviewd And Counter <= 5)

            If (Now.TimeOfDay.TotalSeconds - start.TotalSeconds > 0.8) Then
                Me.Invoke(New System.Windows.Forms.MethodInvoker(Sub()
                    If Btn_ClearDots.BackColor = System.Drawing.SystemColors.Highlight Then
                        Btn_ClearDots.BackColor = Me.BackColor
                    Else
                        Btn_ClearDots.BackColor = System.Drawing.SystemColors.Highlight
                        Counter = Counter + 1
                    End If
                End Sub))
                start = Now.TimeOfDay
            End If

        End While
    End Sub


    ''' <summary>
    ''' Uses the same extended-data filter as ClearErrorDots but only counts matches, so it needs no
    ''' transaction or lock. It relies on oDoc having been set by BtnRun_Click.
    ''' </summary>
    Private Function IsErrorDotsExists() As Boolean
        '-------------- List of filters --------------
        Dim SchematicCheckerrorDot(0) As TypedValue
        SchematicCheckerrorDot.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "SchematicCheckErrorDot"), 0)
        '                       --------------------------------
        Dim SchematicCheckFilter = New SelectionFilter(SchematicCheckerrorDot)
        Dim CheckedComponents As PromptSelectionResult = oDoc.Editor.SelectAll(SchematicCheckFilter)

        ' A non-OK status, which is what a selection with no matches yields, is treated as having
        ' no dots.
        If CheckedComponents.Status = PromptStatus.OK Then
            If CheckedComponents.Value.GetObjectIds().Count > 0 Then
                Return True
            End If
        End If
        Return False
    End Function

End Class
