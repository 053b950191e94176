Imports H = ObvaRia
Imports AcadApplication = Autodesk.AutoCAD.ApplicationServices.Core.Application
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime

''' <summary>
''' Holds one report section: a title bar and either a two-column grid of found items or a "no
''' error" label. Each grid row carries the ObjectId of its drawing entity, so selecting a row can
''' zoom to that entity and highlight it.
''' </summary>
Public Class ShowComponentReportUserControl
    ''' <summary>
    ''' Chooses between the grid and the no-error label, and between the height formulas in
    ''' SetPreferredHeight and ExpandOrCollapse; it stays False until IssuesFound is set.
    ''' </summary>
    Private _IssuesFound As Boolean = False
    Private _NoOfPort As Integer
    ''' <summary>
    ''' Grid height saved by the last PopulateGrid call; ExpandOrCollapse reuses it to restore the
    ''' expanded size after a collapse.
    ''' </summary>
    Private DGVHeight As Double
    Private FirstTimePopulating As Boolean = True
    Private oZoom As Boolean
    ''' <summary>
    ''' Lineweights saved by HighlightConnection before it forces a thick weight, one for envelope
    ''' polylines and one for other polylines; the unhighlight methods write them back, and a value
    ''' of 0 is treated as "nothing saved".
    ''' </summary>
    Public EntLineweight, EnvLineweight As Double
    ''' <summary>
    ''' Created on the first zoom from the document active at that moment and reused afterwards; the
    ''' highlight and unhighlight helpers call IsEnvelope on it, so they rely on ZoomObjects having
    ''' run first.
    ''' </summary>
    Private oSymbol As H.SymbolProperty
    Private _IsSubSection As Boolean = False
    Private HighlightedConnectionId As ObjectId = ObjectId.Null

    Property Zoom() As Boolean
        Get
            Return oZoom
        End Get
        Set(ByVal value As Boolean)
            oZoom = value
        End Set
    End Property
    Property ControlHeaderText() As String
        Get
            Return Me.lblTitle.Text
        End Get
        Set(ByVal value As String)
            Me.lblTitle.Text = value
        End Set
    End Property
    Property NoOfPort() As Integer
        Get
            Return _NoOfPort
        End Get
        Set(ByVal value As Integer)
            _NoOfPort = value
        End Set
    End Property
    ''' <summary>
    ''' Appends one row, tags it with the entity id, then resizes the control to fit. Call
    ''' IssuesFound = True beforehand, or SetPreferredHeight takes the fixed no-issue height instead
    ''' of the grid-based one.
    ''' </summary>
    Sub PopulateGrid(ByVal Coll1Value As String, ByVal Coll2Value As String, ByVal objid As ObjectId)
        Dim lval As Integer = Me.ShowReportDatagrid.Rows.Add()

        Me.ShowReportDatagrid.Rows.Item(lval).Cells(0).Value = Coll1Value
        Me.ShowReportDatagrid.Rows.Item(lval).Cells(1).Value = Coll2Value
        ' Adding a row can leave it selected; clearing the selection keeps the new row
        ' unhighlighted.
        Me.ShowReportDatagrid.ClearSelection()
        ' SelectionChanged reads this tag back as an ObjectId to find the entity to zoom to, so
        ' rows without a tag are never zoomed.
        Me.ShowReportDatagrid.Rows.Item(lval).Tag = objid
        Me.SetPreferredHeight()
        ' The grid fills the control, so its height here is the height just set by
        ' SetPreferredHeight.
        DGVHeight = Me.ShowReportDatagrid.Height
        Me.ShowReportDatagrid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
    End Sub
    ReadOnly Property GridCount() As Object
        Get
            Return Me.ShowReportDatagrid.RowCount
        End Get
    End Property
    ''' <summary>
    ''' Sizes the control to its content: title only (25) when issues are expected but no rows exist
    ''' yet, title plus the grid's preferred height when rows exist, and a fixed 43 for the no-error
    ''' label.
    ''' </summary>
    Sub SetPreferredHeight()
        If IssuesFound Then
            If Me.ShowReportDatagrid.RowCount < 1 Then
                Me.Height = 25
            Else
                ' The grid starts below the 23-pixel title panel; e.g. a preferred grid height of
                ' 100 with headers hidden gives 23 + 100 - 16 + 1 = 108.
                Me.Height = Me.ShowReportDatagrid.Top + Me.ShowReportDatagrid.PreferredSize.Height - 16 + IIf(Me.ColumnHeaderVisible, 0, 1)
            End If
        Else
            Me.Height = 43
        End If
    End Sub
    Property ColumnHeaderVisible() As Boolean
        Get
            Return Me.ShowReportDatagrid.ColumnHeadersVisible
        End Get
        Set(ByVal value As Boolean)
            Me.ShowReportDatagrid.ColumnHeadersVisible = value
        End Set
    End Property
    Property IssuesFound() As Boolean
        Get
            Return _IssuesFound
        End Get
        Set(ByVal value As Boolean)
            _IssuesFound = value
            Me.ShowReportDatagrid.Visible = _IssuesFound
            Me.lblnoissuesfound.Visible = Not _IssuesFound
            ' The title turns navy on every set, even False, so any IsSubSection colour set
            ' earlier is overwritten; set IsSubSection after IssuesFound.
            Me.lblTitle.ForeColor = Color.Navy
        End Set
    End Property
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' Scales the 23-pixel header to the screen DPI; at 120 DPI this gives 28.75, which is
        ' rounded when stored in the integer height.
        Me.ShowReportDatagrid.ColumnHeadersHeight = ChangeDimValueAccordingToDPI(23, Me)
        ' Add any initialization after the InitializeComponent() call.
    End Sub
    Property IsSubSection() As Boolean
        Get
            Return _IsSubSection
        End Get
        Set(ByVal value As Boolean)
            _IsSubSection = value
            ' The colour changes only while issues are found; with no issues the title keeps
            ' whatever colour it already had.
            If _IssuesFound Then
                If _IsSubSection Then
                    Me.lblTitle.ForeColor = Color.Black
                Else
                    Me.lblTitle.ForeColor = Color.Navy
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Reverses HighlightConnection for one entity. The entity must still be open in a live
    ''' transaction, because UpgradeOpen needs one.
    ''' </summary>
    Private Sub UnhighlightConnection(ByVal ent As Entity, ByVal ed As Editor)
        Dim oDoc As Document = AcadApplication.DocumentManager.MdiActiveDocument
        ' The code runs from a form event rather than a command, so the document must be locked
        ' before any entity is changed.
        Dim oDocLock As DocumentLock = oDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        ent.UpgradeOpen()
        ent.Unhighlight()

        If oSymbol.IsEnvelope(ent) Then
            If EnvLineweight <> 0 Then
                ent.LineWeight = CType(EnvLineweight, LineWeight)
            End If
        Else
            ' Unlike the envelope branch, this restores EntLineweight even when it is 0.
            ent.LineWeight = CType(EntLineweight, LineWeight)
        End If
        ent.DowngradeOpen()
        ed.UpdateScreen()
        oDocLock.Dispose()
    End Sub
    ''' <summary>
    ''' Removes highlighting from every model-space entity before a component is highlighted.
    ''' </summary>
    Private Sub UnhighlightAllComponents()
        Dim oDoc As Document = AcadApplication.DocumentManager.MdiActiveDocument
        Dim oDocLock As DocumentLock = oDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Dim odb As Database = oDoc.Database
        Using oTrans As Transaction = odb.TransactionManager.StartTransaction
            Try
                Dim oBlocktable As BlockTable = oTrans.GetObject(odb.BlockTableId, OpenMode.ForRead)
                Dim oBlocktableRec As BlockTableRecord = oTrans.GetObject(oBlocktable.Item(BlockTableRecord.ModelSpace), OpenMode.ForRead)
                For Each ObjElem As ObjectId In oBlocktableRec
                    ' Every entity is opened for read, which is enough to unhighlight it; if any
                    ' open fails with an AutoCAD exception, the loop stops and the whole
                    ' transaction is aborted.
                    Dim ent As Entity = oTrans.GetObject(ObjElem, OpenMode.ForRead)
                    ent.Unhighlight()
                Next
                oTrans.Commit()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                oTrans.Abort()
            End Try
        End Using
        oDocLock.Dispose()

    End Sub
    ''' <summary>
    ''' Restores the saved lineweight on the last highlighted connection and unhighlights every
    ''' model-space polyline, so only one connection looks selected at a time.
    ''' </summary>
    Private Sub UnhighlightAllConnections()
        Dim oDoc As Document = AcadApplication.DocumentManager.MdiActiveDocument
        Dim oDocLock As DocumentLock = oDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Dim odb As Database = oDoc.Database
        Using oTrans As Transaction = odb.TransactionManager.StartTransaction
            Try
                Dim oBlocktable As BlockTable = oTrans.GetObject(odb.BlockTableId, OpenMode.ForRead)
                Dim oBlocktableRec As BlockTableRecord = oTrans.GetObject(oBlocktable.Item(BlockTableRecord.ModelSpace), OpenMode.ForRead)
                For Each ObjElem As ObjectId In oBlocktableRec
                    Dim ent As Entity = oTrans.GetObject(ObjElem, OpenMode.ForRead)
                    If TypeOf (ent) Is Polyline Then

                        If oSymbol.IsEnvelope(ent) Then
                            ' A saved value of 0 means HighlightConnection never stored a weight
                            ' of this kind, so the polyline keeps its current weight.
                            If EnvLineweight <> 0 AndAlso ObjElem = HighlightedConnectionId Then
                                ent.UpgradeOpen()
                                ent.LineWeight = CType(EnvLineweight, LineWeight)
                            End If
                        Else
                            If EntLineweight <> 0 AndAlso ObjElem = HighlightedConnectionId Then
                                ent.UpgradeOpen()
                                ent.LineWeight = CType(EntLineweight, LineWeight)
                            End If
                        End If
                        ent.Unhighlight()
                    End If
                Next
                oTrans.Commit()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                oTrans.Abort()
            End Try
        End Using
        oDocLock.Dispose()

    End Sub
    ''' <summary>
    ''' Highlights a connection and thickens it. It first saves the current weight into
    ''' EnvLineweight or EntLineweight so that UnhighlightAllConnections can restore it later; a
    ''' ByLayer weight (-1), for example, is saved and later written back.
    ''' </summary>
    Private Sub HighlightConnection(ByVal ent As Entity, ByVal ed As Editor)
        Dim oDoc As Document = AcadApplication.DocumentManager.MdiActiveDocument
        Using oDocLock As DocumentLock = oDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)

            ent.UpgradeOpen()
            ent.Highlight()
            HighlightedConnectionId = ent.ObjectId
            If oSymbol.IsEnvelope(ent) Then
                ' A weight of 0 is not saved, so the previously saved value stays in use.
                If ent.LineWeight <> 0 Then
                    EnvLineweight = ent.LineWeight
                End If
            Else
                If ent.LineWeight <> 0 Then
                    EntLineweight = ent.LineWeight
                End If
            End If
            ' LineWeight is measured in hundredths of a millimetre, so 50 draws the connection at 0.50
            ' mm.
            ent.LineWeight = 50
            ent.DowngradeOpen()
            ed.UpdateScreen()
        End Using
    End Sub
    ''' <summary>
    ''' Returns True when the first label should sort after the second. Both labels are split into a
    ''' leading and a trailing part; a label whose leading part is numeric is compared by that
    ''' number first, and a label that starts with text is compared by that text first. When the
    ''' kinds differ, the two whole labels are compared as upper-case strings.
    ''' </summary>
    Function IsGreaterInPosition(ByVal StringToComapre As String, ByVal StringComapreWith As String) As Boolean
        IsGreaterInPosition = False
        Dim FirstStrTextPart As String = String.Empty
        Dim FirstStrNumberPart As String = String.Empty
        Dim SecondStrTextPart As String = String.Empty
        Dim SecondStrNumberPart As String = String.Empty
        SplitToTextAndNumberPart(StringToComapre, FirstStrTextPart, FirstStrNumberPart)
        SplitToTextAndNumberPart(StringComapreWith, SecondStrTextPart, SecondStrNumberPart)
        If IsNumeric(FirstStrTextPart) And IsNumeric(SecondStrTextPart) Then
            ' Both labels start with digits, e.g. "10A" against "9B": 10 > 9 gives True. If the
            ' numbers are equal, the trailing parts decide, compared as upper-case text.
            If CDbl(FirstStrTextPart) > CDbl(SecondStrTextPart) Then
                Return True
            ElseIf CDbl(FirstStrTextPart) < CDbl(SecondStrTextPart) Then
                Return False
            ElseIf CDbl(FirstStrTextPart) = CDbl(SecondStrTextPart) Then
                If UCase(FirstStrNumberPart) > UCase(SecondStrNumberPart) Then
                    Return True
                Else
                    Return False
                End If
            End If
        ElseIf Not IsNumeric(FirstStrTextPart) And Not IsNumeric(SecondStrTextPart) Then
            ' Both labels start with text, e.g. "R10" against "R9": the text parts "R" are equal,
            ' so the numbers 10 and 9 decide and the result is True, where a plain string
            ' comparison would say False.
            If UCase(FirstStrTextPart) > UCase(SecondStrTextPart) Then
                Return True
            ElseIf UCase(FirstStrTextPart) < UCase(SecondStrTextPart) Then
                Return False
            ElseIf UCase(FirstStrTextPart) = UCase(SecondStrTextPart) Then
                If IsNumeric(FirstStrNumberPart) And IsNumeric(SecondStrNumberPart) Then
                    ' The magnitudes are compared, so "R-5" (trailing part "-5") sorts after "R3"
                    ' because 5 > 3.
                    If Math.Abs(CDbl(FirstStrNumberPart)) > Math.Abs(CDbl(SecondStrNumberPart)) Then
                        Return True
                    Else
                        Return False
                    End If
                ElseIf UCase(FirstStrNumberPart) > UCase(SecondStrNumberPart) Then
                    Return True
                Else
                    Return False
                End If
            End If
        Else
            ' One label starts with a number and the other with text, so the whole trimmed-off
            ' strings are compared upper-cased.
            If UCase(StringToComapre) > UCase(StringComapreWith) Then
                Return True
            Else
                Return False
            End If
        End If
    End Function
    ''' <summary>
    ''' Splits trimmed text into a leading and a trailing part through the ByRef arguments. Fully
    ''' numeric text goes wholly into FirstPart, and text with no numeric end goes wholly into
    ''' FirstPart with an empty SecondPart. Empty text therefore yields two empty parts.
    ''' </summary>
    Sub SplitToTextAndNumberPart(ByVal TextToSplit As String, ByRef FirstPart As String, ByRef SecondPart As String)
        FirstPart = ""
        SecondPart = ""
        TextToSplit = Trim(TextToSplit)
        Dim c As Integer
        Dim NoOfWordInString As Integer

        NoOfWordInString = Len(TextToSplit)
        If IsNumeric(TextToSplit) Then
            FirstPart = TextToSplit
        ElseIf IsNumeric(Strings.Left(TextToSplit, 1)) Then
            ' The loop keeps the longest numeric prefix: "12AB" passes at lengths 1 and 2 and
            ' fails after that, giving "12" and "AB".
            For c = 1 To NoOfWordInString
                If IsNumeric(Strings.Left(TextToSplit, c)) Then
                    FirstPart = Strings.Left(TextToSplit, c)
                    SecondPart = Strings.Right(TextToSplit, NoOfWordInString - c)
                End If
            Next
        ElseIf IsNumeric(Strings.Right(TextToSplit, 1)) Then
            ' The loop keeps the longest numeric suffix: "K12" gives "K" and "12", and "R-5" gives
            ' "R" and "-5" because "-5" is itself numeric.
            For c = 1 To NoOfWordInString
                If IsNumeric(Strings.Right(TextToSplit, c)) Then
                    SecondPart = Strings.Right(TextToSplit, c)
                    FirstPart = Strings.Left(TextToSplit, NoOfWordInString - c)
                End If
            Next
        Else
            FirstPart = TextToSplit
        End If
    End Sub

    ''' <summary>
    ''' Zooms only when the saved Zoom setting is on, a drawing is open, and the current row carries
    ''' an entity id.
    ''' </summary>
    Private Sub ShowReportDatagrid_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ShowReportDatagrid.SelectionChanged
        If My.Settings.Zoom Then
            If Not AcadApplication.DocumentManager.MdiActiveDocument Is Nothing Then
                If ShowReportDatagrid.CurrentRow IsNot Nothing Then
                    If ShowReportDatagrid.CurrentRow.Tag IsNot Nothing Then
                        Dim objid As ObjectId = CType(ShowReportDatagrid.CurrentRow.Tag, ObjectId)
                        ZoomObjects(objid)
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Zooms the view to the entity. A polyline is treated as a connection: it is zoomed to, then
    ''' shown with a thick lineweight. Any other entity is treated as a component: it is
    ''' highlighted, made the pick-first selection, and then zoomed to.
    ''' </summary>
    Private Sub ZoomObjects(ByVal objid As ObjectId)
        Dim oDoc As Document = AcadApplication.DocumentManager.MdiActiveDocument
        If oSymbol Is Nothing Then
            oSymbol = New H.SymbolProperty(oDoc)
        End If
        Dim odb As Database = oDoc.Database

        Using oTrans As Transaction = odb.TransactionManager.StartTransaction
            Dim ObjElem() As ObjectId = Nothing
            ' Passing Nothing clears any pick-first selection left from a previous row.
            oDoc.Editor.SetImpliedSelection(ObjElem)
            Try
                Dim ent As Entity = oTrans.GetObject(objid, OpenMode.ForRead)
                Dim ed As Editor = oDoc.Editor
                If TypeOf (ent) Is Polyline Then
                    Using oView As ViewTableRecord = ed.GetCurrentView
                        ' This builds the view's eye-to-world matrix from the view direction,
                        ' target and twist; inverting it lets the entity's extents be measured in
                        ' the plane of the screen.
                        Dim oTransMat As Matrix3d = Matrix3d.PlaneToWorld(oView.ViewDirection)
                        oTransMat = Matrix3d.Displacement(oView.Target - Point3d.Origin) * oTransMat
                        oTransMat = Matrix3d.Rotation(-oView.ViewTwist, oView.ViewDirection, oView.Target) * oTransMat
                        oTransMat = oTransMat.Inverse
                        Dim oExt3d As Extents3d = ent.GeometricExtents
                        oExt3d.TransformBy(oTransMat)
                        ' Five drawing units of margin are added to each size; eye-space extents
                        ' from (10,20) to (30,25) give width 25, height 10 and centre (20,22.5).
                        oView.Width = oExt3d.MaxPoint.X - oExt3d.MinPoint.X + 5
                        oView.Height = oExt3d.MaxPoint.Y - oExt3d.MinPoint.Y + 5
                        oView.CenterPoint = New Point2d((oExt3d.MaxPoint.X + oExt3d.MinPoint.X) / 2.0, (oExt3d.MaxPoint.Y + oExt3d.MinPoint.Y) / 2.0)
                        ed.SetCurrentView(oView)
                    End Using
                    ' The previous connection's weights are restored before the new one is saved
                    ' and thickened; in the reverse order the chosen polyline would lose its
                    ' highlight at once.
                    UnhighlightAllConnections()
                    HighlightConnection(ent, ed)
                Else
                    ' Clears all highlighting first, so only the chosen component stays
                    ' highlighted.
                    UnhighlightAllComponents()
                    ent.Highlight()
                    Dim oArr(0) As ObjectId
                    oArr(0) = ent.ObjectId
                    oDoc.Editor.SetImpliedSelection(oArr)

                    Using oView As ViewTableRecord = ed.GetCurrentView
                        Dim oTransMat As Matrix3d = Matrix3d.PlaneToWorld(oView.ViewDirection)
                        oTransMat = Matrix3d.Displacement(oView.Target - Point3d.Origin) * oTransMat
                        oTransMat = Matrix3d.Rotation(-oView.ViewTwist, oView.ViewDirection, oView.Target) * oTransMat
                        oTransMat = oTransMat.Inverse
                        Dim oExt3d As Extents3d = ent.GeometricExtents
                        oExt3d.TransformBy(oTransMat)
                        oView.Width = oExt3d.MaxPoint.X - oExt3d.MinPoint.X + 5
                        oView.Height = oExt3d.MaxPoint.Y - oExt3d.MinPoint.Y + 5
                        oView.CenterPoint = New Point2d((oExt3d.MaxPoint.X + oExt3d.MinPoint.X) / 2.0, (oExt3d.MaxPoint.Y + oExt3d.MinPoint.Y) / 2.0)
                        ed.SetCurrentView(oView)
                    End Using
                End If
                oTrans.Commit()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                ' Only AutoCAD exceptions are caught, such as opening an erased entity; the view
                ' is then left unchanged, and other exception types propagate.
                oTrans.Abort()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Toggles the section between title-only and full height; the title's image index records the
    ''' current state.
    ''' </summary>
    Private Sub ExpandOrCollapse()
        ' Index 1 (the collapse icon, set by the designer) means expanded, so this branch
        ' collapses the section to 24 pixels.
        If lblTitle.ImageIndex = 1 Then
            lblTitle.ImageIndex = 0
            Me.Height = ChangeDimValueAccordingToDPI(24, Me)
        Else
            lblTitle.ImageIndex = 1
            If IssuesFound Then
                ' At 96 DPI, a saved grid height of 52 expands the control to 76.
                Me.Height = DGVHeight + ChangeDimValueAccordingToDPI(24, Me)
            Else
                Me.Height = ChangeDimValueAccordingToDPI(105, Me)
            End If
        End If
    End Sub

    Private Sub lblTitle_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblTitle.Click
        ExpandOrCollapse()
    End Sub
    ''' <summary>
    ''' Converts a size given at 96 DPI to the control's actual horizontal DPI; with no control, the
    ''' value is returned unchanged.
    ''' </summary>
    Private Function ChangeDimValueAccordingToDPI(ByVal Value As Double, ByVal CurrentControl As UserControl) As Double
        Try
            If Not CurrentControl Is Nothing Then
                Dim dGraph As Graphics = CurrentControl.CreateGraphics
                Dim dRatio As Double = dGraph.DpiX / 96
                ' At 144 DPI the ratio is 1.5, so 24 becomes 36.
                ChangeDimValueAccordingToDPI = Value * dRatio
                dGraph.Dispose()
            Else
                ChangeDimValueAccordingToDPI = Value
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ' When an AutoCAD exception is caught, the function exits with its default result of
            ' 0.
            Exit Function
        End Try
    End Function
End Class
