Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.GraphicsInterface
Namespace Global.HyDrawCAD_CommonFunction

Public Class SymbolPreview
    Inherits DrawJig

    Private InsertPoint As Point3d
    Private oEntity As Entity
    Private blkRefBasePoint As Point3d
    Private promptMessage As String
    Private BasePoint As Point3d
    Private SymbolObjID As ObjectId
    Private Balloons As Collection
    Private oIsEnvelope As Boolean
    Private oPolyLine As Polyline
    Private oBlkRef As BlockReference
    ''' <summary>
    ''' Maps each symbol of the optional stacked group to the point where its Position must sit
    ''' after each preview frame.
    ''' </summary>
    Private AllSelectedSymbols As Dictionary(Of BlockReference, Point3d)
    Private envcoll As Collection
    Private Symcoll As Collection
    ''' <summary>
    ''' Value is the polyline's start point before the drag; WorldDraw moves the polyline back
    ''' so its start point lands there again.
    ''' </summary>
    Private envDictt As Dictionary(Of Polyline, Point3d)
    ''' <summary>
    ''' Value is the block reference's Position before the drag, used the same way to put each
    ''' symbol back after drawing.
    ''' </summary>
    Private symDictt As Dictionary(Of BlockReference, Point3d)
    Public ReadOnly Property InSertionPoint As Point3d
        Get
            Return InsertPoint
        End Get
    End Property
    ''' <summary>
    ''' The dictionaries are kept by reference, so WorldDraw moves the caller's own entities for
    ''' a moment on every redraw; if Stacked is Nothing, that group is skipped.
    ''' </summary>
    Public Sub New(BPoint As Point3d, promptmsg As String, ByVal envDict As Dictionary(Of Polyline, Point3d), ByVal symDict As Dictionary(Of BlockReference, Point3d), Optional ByVal Stacked As Dictionary(Of BlockReference, Point3d) = Nothing)
        promptMessage = promptmsg
        BasePoint = BPoint

        Balloons = New Collection
        envDictt = envDict
        symDictt = symDict
        AllSelectedSymbols = Stacked
    End Sub
    ''' <summary>
    ''' Returns True only when a drag ends with OK, and the caller then reads InSertionPoint;
    ''' Enter (None), cancel or any other status returns False.
    ''' </summary>
    Public Function DoGetPoint() As Boolean
        Dim oEd As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Dim res As PromptResult = Nothing
        Do
            res = oEd.Drag(Me)
            If res.Status = PromptStatus.OK Then
                Return True
            ElseIf res.Status = PromptStatus.None Then
                Exit Do
            End If
        Loop While res.Status = PromptStatus.OK
        Return False
    End Function
    ''' <summary>
    ''' Returns NoChange when the cursor has not moved, so AutoCAD skips a redraw; a new point
    ''' is stored before the status is checked.
    ''' </summary>
    Protected Overrides Function Sampler(prompts As JigPrompts) As SamplerStatus
        Try
            Dim jigOpts As JigPromptPointOptions = New JigPromptPointOptions()
            ' NullResponseAccepted lets Enter end the drag with status None, which DoGetPoint
            ' turns into False.
            jigOpts.UserInputControls = UserInputControls.Accept3dCoordinates Or UserInputControls.NullResponseAccepted
            jigOpts.Message = promptMessage
            ' Setting the base point makes AutoCAD draw its own rubber-band line from
            ' BasePoint while the point is picked.
            jigOpts.UseBasePoint = True
            jigOpts.BasePoint = BasePoint
            Dim res As PromptPointResult = prompts.AcquirePoint(jigOpts)
            Dim pt2 As Point3d = res.Value
            ' InsertPoint starts at the origin, so a first sample exactly there is also
            ' reported as NoChange.
            If pt2 = InsertPoint Then
                Return SamplerStatus.NoChange
            Else
                InsertPoint = pt2
                If res.Status = PromptStatus.OK Then
                    Return SamplerStatus.OK
                Else
                    Return SamplerStatus.Cancel
                End If
            End If
        Catch ex As System.Exception

        End Try
    End Function
    ''' <summary>
    ''' Each entity is moved by the base-to-cursor offset, drawn, then moved back to its stored
    ''' point, so the database objects end every frame where they started.
    ''' </summary>
    Protected Overrides Function WorldDraw(draw As WorldDraw) As Boolean
        Try
            Dim pts As New Point3dCollection()
            pts.Add(BasePoint)
            pts.Add(InsertPoint)
            draw.SubEntityTraits.Color = 7
            draw.Geometry.Polyline(pts, Vector3d.ZAxis, New IntPtr(-1))
            Dim oTransMat As Matrix3d
            ' Example: with BasePoint (0,0,0) and cursor (10,5,0), a polyline starting at
            ' (2,2,0) is drawn starting at (12,7,0).
            Dim moveMat As Matrix3d = Matrix3d.Displacement(BasePoint.GetVectorTo(InsertPoint))
            For Each kvp As KeyValuePair(Of Polyline, Point3d) In envDictt
                Dim ent As Polyline = kvp.Key
                Dim orgpt As Point3d = kvp.Value
                ent.TransformBy(moveMat)
                draw.Geometry.Draw(ent)
                ' The move back goes to the stored point, not by the inverse offset, so the
                ' entity's start point always ends on its dictionary value, here (2,2,0).
                oTransMat = Matrix3d.Displacement(ent.StartPoint.GetVectorTo(orgpt))
                ent.TransformBy(oTransMat)
            Next
            For Each kvp As KeyValuePair(Of BlockReference, Point3d) In symDictt
                Dim ent As BlockReference = kvp.Key
                Dim orgpt As Point3d = kvp.Value
                ent.TransformBy(moveMat)
                draw.Geometry.Draw(ent)
                oTransMat = Matrix3d.Displacement(ent.Position.GetVectorTo(orgpt))
                ent.TransformBy(oTransMat)
            Next
            ' Only the stacked group can be Nothing; the two other dictionaries are used
            ' without a check.
            If AllSelectedSymbols IsNot Nothing Then
                For Each kvp As KeyValuePair(Of BlockReference, Point3d) In AllSelectedSymbols
                    Dim ent As BlockReference = kvp.Key
                    Dim orgpt As Point3d = kvp.Value
                    ent.TransformBy(moveMat)
                    draw.Geometry.Draw(ent)
                    oTransMat = Matrix3d.Displacement(ent.Position.GetVectorTo(orgpt))
                    ent.TransformBy(oTransMat)
                Next
            End If
            Return True
        Catch
        End Try
    End Function
End Class
End Namespace
