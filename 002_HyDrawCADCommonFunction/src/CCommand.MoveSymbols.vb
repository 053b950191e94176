Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports ObvaRia
Imports HyDrawCAD_Connections
Imports HyDrawCAD_DesignNote
Imports Autodesk.Aec.Geometry
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Imports VestLocalization
Imports VestObjectsManager
Imports HyDrawCAD_ObjectsManager
Imports VestPropertyManager
Imports HyDrawTypeSystem
Imports System.Math
Namespace Global.HyDrawCAD_CommonFunction
Partial Public Class CCommand
    ''' <summary>
    ''' Returns an angle in degrees (0, 180, 90 or -90) for a terminator at Posistion. For port
    ''' symbols the nearest side of the best-fit extents decides. For other symbols, the block's own
    ''' polyline and line segments that end at Posistion decide. When nothing matches, the result is
    ''' 0.
    ''' </summary>
    Private Function GetTerminatorRotation(ByVal Posistion As Point3d,
                                           ByVal SymbolblkRef As BlockReference,
                                           ByVal PortBlockRef As BlockReference) As Double
        If oSymbolProperty.IsPortSymbol(SymbolblkRef) Then
            Dim minPoint1 = SymbolblkRef.GeometryExtentsBestFit.MinPoint
            Dim maxPoint1 = SymbolblkRef.GeometryExtentsBestFit.MaxPoint
            ' Example: extents (0,0)-(10,4) and position (2,4) give left 2, right 8, top 0, bottom
            ' 4, so the top side wins and 0 is returned. Position (0,2) gives top 2 and bottom 2,
            ' so neither vertical test is strict, and left 0 < right 10 returns 90.
            Dim ResultLeft As Double = Math.Abs(Posistion.X - SymbolblkRef.GeometryExtentsBestFit.MinPoint.X)
            Dim ResulRight As Double = Math.Abs(Posistion.X - SymbolblkRef.GeometryExtentsBestFit.MaxPoint.X)
            Dim ResulTop As Double = Math.Abs(Posistion.Y - SymbolblkRef.GeometryExtentsBestFit.MaxPoint.Y)
            Dim ResulBottom As Double = Math.Abs(Posistion.Y - SymbolblkRef.GeometryExtentsBestFit.MinPoint.Y)
            ' Top and bottom must be strictly smaller than each other to win, so an equal
            ' top/bottom distance falls through to the left/right test. A tie on every side
            ' returns 0.
            If ResulTop <= ResulRight And ResulTop <= ResultLeft And ResulTop < ResulBottom Then
                Return 0
            ElseIf ResulBottom <= ResulRight And ResulBottom <= ResultLeft And ResulBottom < ResulTop Then
                Return 180
            ElseIf ResultLeft < ResulRight Then
                Return 90
            ElseIf ResulRight < ResultLeft Then
                Return -90
            Else
                Return 0
            End If
        Else
            ' A Return from inside the loop leaves these Using blocks, which disposes the
            ' transaction without committing it. Only when no segment matches does control reach
            ' the commit below.
            Using acTrans_Curve As Transaction = acDoc.Database.TransactionManager.StartTransaction
                Using DocLock As DocumentLock = acDoc.LockDocument
                    Try
                       
                        Dim GCPt1 As IntPtr = 0
                        Dim GCPt2 As IntPtr = 0
                        Dim PointColl As Point3dCollection = New Point3dCollection
                        ' Segment coordinates are in block-definition space, so every endpoint
                        ' below is passed through BlockTransform before it is compared with
                        ' Posistion.
                        Dim acBlkTblRec As BlockTableRecord = CType(acTrans_Curve.GetObject(SymbolblkRef.BlockTableRecord, OpenMode.ForWrite), BlockTableRecord)

                        Dim ObjectEnumerator As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator()
                        While ObjectEnumerator.MoveNext()
                            Dim obj As DBObject = acTrans_Curve.GetObject(ObjectEnumerator.Current, OpenMode.ForRead)

                         
                            If TypeOf (obj) Is Polyline Then
                                Dim objPoly As Polyline = TryCast(obj, Polyline)

                                ' Walks segments 0 to NumberOfVertices-2, that is, each segment
                                ' that joins two consecutive vertices.
                                For i As Integer = 0 To objPoly.NumberOfVertices - 2
                                    If objPoly.GetSegmentType(i) <> SegmentType.Line Then Continue For
                                    Dim StartPt As Point3d = objPoly.GetLineSegmentAt(i).StartPoint.TransformBy(SymbolblkRef.BlockTransform)
                                    Dim EndPt As Point3d = objPoly.GetLineSegmentAt(i).EndPoint.TransformBy(SymbolblkRef.BlockTransform)
                                    ' A segment is only considered when one of its transformed
                                    ' endpoints equals Posistion under the default tolerance. The
                                    ' 0.01 distance checks inside this block apply only after that
                                    ' match.
                                    If StartPt.IsEqualTo(Posistion) Or EndPt.IsEqualTo(Posistion) Then
                                        Dim geSeg As LineSegment3d = objPoly.GetLineSegmentAt(i)

                                        Dim LineVector As Vector3d = StartPt.GetVectorTo(EndPt).GetNormal()
                                        ' Horizontal segment: the terminator turns sideways.
                                        ' Example: start (0,0), end (5,0), position (0,0) gives
                                        ' YValueCheck 0.05 > 0 and 5 > 0.05, so the result is 90.
                                        ' With the position at (5,0), the far end 0 is not beyond
                                        ' 5.05, so the result is -90.
                                        If LineVector.IsParallelTo(Vector3d.XAxis) Or Math.Abs(StartPt.Y - EndPt.Y) < 0.01 Then

                                            ' The 0.05 offset means the far end must lie more than
                                            ' 0.05 beyond the position in +X to count as running
                                            ' to the right.
                                            Dim YValueCheck As Double = Posistion.X + 0.05


                                            If StartPt.IsEqualTo(Posistion) Or Posistion.DistanceTo(StartPt) < 0.01 Then
                                                If YValueCheck > StartPt.X And EndPt.X > YValueCheck Then

                                                    Return 90 ' need to rotate by 90 degrees check
                                                Else
                                                    Return -90 ' need to rotate by 90 degrees check
                                                End If


                                            ElseIf EndPt.IsEqualTo(Posistion) Or Posistion.DistanceTo(EndPt) < 0.01 Then
                                                If YValueCheck > EndPt.X And StartPt.X > YValueCheck Then

                                                    Return 90 ' need to rotate by 90 degrees check
                                                Else
                                                    Return -90 ' need to rotate by 90 degrees check
                                                End If

                                            End If


                                        ElseIf LineVector.IsParallelTo(Vector3d.YAxis) Or Math.Abs(StartPt.X - EndPt.X) < 0.01 Then
                                            ' Vertical segment: start (0,0), end (0,5), position
                                            ' (0,0) gives 0.05 > 0 and 5 > 0.05, so the result is
                                            ' 180. A segment running down from the position gives
                                            ' 0.
                                            Dim XValueCheck As Double = Posistion.Y + 0.05
                                            If StartPt.IsEqualTo(Posistion) Or Posistion.DistanceTo(StartPt) < 0.01 Then
                                                If XValueCheck > StartPt.Y And EndPt.Y > XValueCheck Then

                                                    Return 180 ' need to rotate by 90 degrees check
                                                Else
                                                    Return 0 ' need to rotate by 90 degrees check
                                                End If

                                            ElseIf EndPt.IsEqualTo(Posistion) Or Posistion.DistanceTo(EndPt) < 0.01 Then
                                                If XValueCheck > EndPt.Y And StartPt.Y > XValueCheck Then

                                                    Return 180 ' need to rotate by 90 degrees check
                                                Else
                                                    Return 0 ' need to rotate by 90 degrees check
                                                End If
                                            End If
                                        End If

                                    End If
                                Next
                            End If

                            ' Lines are only examined once PortBlockRef meets the line or its
                            ' extension. PointColl is filled by IntersectWith, and a non-empty
                            ' collection lets the same endpoint tests run as for polylines.
                            If TypeOf (obj) Is Line Then
                                Dim objLine As Line = TryCast(obj, Line)
                                PointColl.Clear()
                                PortBlockRef.IntersectWith(objLine, Intersect.ExtendArgument, PointColl, GCPt1, GCPt2)
                                If PointColl.Count > 0 Then
                                    Dim StartPt As Point3d = objLine.StartPoint.TransformBy(SymbolblkRef.BlockTransform)
                                    Dim EndPt As Point3d = objLine.EndPoint.TransformBy(SymbolblkRef.BlockTransform)
                                    Dim LineVector As Vector3d = StartPt.GetVectorTo(EndPt).GetNormal()
                                    If LineVector.IsParallelTo(Vector3d.XAxis) Or Math.Abs(StartPt.Y - EndPt.Y) < 0.01 Then
                                        Dim YValueCheck As Double = Posistion.X + 0.05

                                        If StartPt.IsEqualTo(Posistion) Or Posistion.DistanceTo(StartPt) < 0.01 Then
                                            If YValueCheck > StartPt.X And EndPt.X > YValueCheck Then

                                                Return 90 ' need to rotate by 90 degrees check
                                            Else
                                                Return -90 ' need to rotate by 90 degrees check
                                            End If

                                        ElseIf EndPt.IsEqualTo(Posistion) Or Posistion.DistanceTo(EndPt) < 0.01 Then
                                            If YValueCheck > EndPt.X And StartPt.X > YValueCheck Then

                                                Return 90 ' need to rotate by 90 degrees check
                                            Else
                                                Return -90 ' need to rotate by 90 degrees check
                                            End If

                                        End If
                                    ElseIf LineVector.IsParallelTo(Vector3d.YAxis) Or Math.Abs(StartPt.X - EndPt.X) < 0.01 Then
                                        Dim XValueCheck As Double = Posistion.Y + 0.05
                                        If StartPt.IsEqualTo(Posistion) Or Posistion.DistanceTo(StartPt) < 0.01 Then
                                            If XValueCheck > StartPt.Y And EndPt.Y > XValueCheck Then

                                                Return 180 ' need to rotate by 90 degrees check
                                            Else
                                                Return 0 ' need to rotate by 90 degrees check
                                            End If

                                        ElseIf EndPt.IsEqualTo(Posistion) Or Posistion.DistanceTo(EndPt) < 0.01 Then
                                            If XValueCheck > EndPt.Y And StartPt.Y > XValueCheck Then

                                                Return 180 ' need to rotate by 90 degrees check
                                            Else
                                                Return 0 ' need to rotate by 90 degrees check
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End While

                        ' Reached only when no segment produced an angle. The reference is flagged
                        ' as graphically modified so it redraws when the transaction commits.
                        If SymbolblkRef.IsWriteEnabled = False Then SymbolblkRef.UpgradeOpen()
                        SymbolblkRef.RecordGraphicsModified(True)
                        SymbolblkRef.DowngradeOpen()
                        acTrans_Curve.Commit()
                    Catch ex As System.Exception
                        ' Any failure while reading the block discards the transaction, and the
                        ' function falls through to return 0.
                        acTrans_Curve.Abort()
                    End Try
                End Using
            End Using
        End If
        ' Default orientation when nothing matched or the lookup failed.
        Return 0
    End Function

#Region "Edit In-Place-simline"
    ''' <summary>
    ''' A valid sub-system is checked first, so a reference that passes both tests is opened through
    ''' REFEDIT rather than the block editor. Both commands are issued only after the transaction
    ''' has closed.
    ''' </summary>
    Public Sub EditSymbolInPlace(SymbolObjID As ObjectId)
        Dim sSymbolName As String = String.Empty
        ' Holds the reference's block name and only acts as a non-empty flag that triggers REFEDIT
        ' below.
        Dim TargetSymbolRefObjID As String = String.Empty
        Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
            Try
                Dim SymbolBlkRef As BlockReference = acTrans.GetObject(SymbolObjID, OpenMode.ForRead)
                Dim TempSymbolProperty As SymbolProperty = New SymbolProperty(acDoc)
                If TempSymbolProperty.IsValidSubSystem(SymbolBlkRef) Then
                    ' Leaves the sub-system reference as the implied selection so it is selected
                    ' when REFEDIT starts.
                    acDoc.Editor.SetImpliedSelection(New ObjectId() {SymbolBlkRef.ObjectId})
                    TargetSymbolRefObjID = SymbolBlkRef.Name
                ElseIf TempSymbolProperty.IsValidSymbol(SymbolBlkRef) Then
                    sSymbolName = SymbolBlkRef.Name
                End If
                TempSymbolProperty = Nothing
                acTrans.Commit()
            Catch ex As System.Exception
                acTrans.Abort()
            End Try
        End Using
        If sSymbolName <> String.Empty Then
            ' SendStringToExecute queues the block-editor command to run once control returns to
            ' AutoCAD, whereas Editor.Command below runs REFEDIT immediately.
            acDoc.SendStringToExecute("_-bedit """ & sSymbolName & """" & vbCr, True, False, False)
        End If
        If TargetSymbolRefObjID <> String.Empty Then
            acDoc.Editor.Command("_.-REFEDIT", "_O", "_A", "_N")
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Entry point for callers that already hold a selection; a Nothing collection is ignored. It
    ''' relies on acDoc having been set on this instance.
    ''' </summary>
    Public Sub MoveSymbol(ByVal SymbolIDs As ObjectIdCollection)
        If SymbolIDs IsNot Nothing Then
            MoveSelectedSymbol(SymbolIDs)
        End If
    End Sub
    ''' <summary>
    ''' Command entry: binds acDoc to the active document, then asks for symbols, ports and
    ''' connection lines, honouring any active selection. A Nothing result skips the move.
    ''' </summary>
    <Autodesk.AutoCAD.Runtime.CommandMethod("HyDrawMove")>
    Public Sub MoveSymbol()
        '============================================================
        acDoc = Application.DocumentManager.MdiActiveDocument
        '============================================================
        Dim RM As ResManager = New ResManager
        Dim SymbolCommandCls As CCommand = New CCommand(acDoc)
        '============================================================
        Dim SymbolIDs As ObjectIdCollection = SelectSymbolsPortConnectionLinesWithActiveSelection(acDoc,
                                                                                                  True,
                                                                                                  True,
                                                                                                  True,
                                                                                                  True,
                                                                                                  True,
                                                                                                  RM.GetString("SelectSymboltoMove"))
        If SymbolIDs IsNot Nothing Then

            MoveSelectedSymbol(SymbolIDs)
        End If
    End Sub

    ''' <summary>
    ''' Prompts for a base point or the Displacement keyword, records each selected entity's
    ''' reference point for the preview, and, once the second point is accepted, moves everything in
    ''' one transaction. Stack members are moved together, and each member only once.
    ''' </summary>
    Private Sub MoveSelectedSymbol(ByVal SymbolIDs As ObjectIdCollection)
#Region "Temp"
        Dim ed As Editor = acDoc.Editor
        ' Displacement is the default keyword, so pressing Enter returns Keyword status rather
        ' than a point.
        Dim pointOption As PromptPointOptions = New PromptPointOptions(vbLf & GetResManagerObject.GetString("SpecifyBasePointOr"))
        pointOption.Keywords.Add(GetResManagerObject.GetString("Displacement"))
        pointOption.Keywords.Default = GetResManagerObject.GetString("Displacement")
        Dim pointResult As PromptPointResult = ed.GetPoint(pointOption)

        ' Cancel or any other status ends the command before anything is opened or changed.
        If pointResult.Status <> PromptStatus.OK And pointResult.Status <> PromptStatus.Keyword Then
            Return
        End If
        Dim BasePt As Point3d = pointResult.Value
#End Region
        ' Redisplays the command prompt after the first point so the next prompt shows cleanly.
        Autodesk.AutoCAD.Internal.Utils.PostCommandPrompt()
        Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
            Using DocLock As DocumentLock = acDoc.LockDocument
                Try
                    ' Must be reset before any MoveSelectedSymbolPart call, because that method
                    ' reads and extends this shared set.
                    AlreadyMovedOrificeDisks = New ObjectIdCollection
                    Dim PromptMessage As String = GetResManagerObject.GetString("SpecifySecondPointOrUseFirstPointAsDisplacement")
                    Dim InsertionPnt As Point3d = pointResult.Value
                    Dim oSymbolProperty As New SymbolProperty(acDoc)
                    
                    Dim SymbolBlkRef As BlockReference = Nothing
                    Dim PortsCollection As Collection = New Collection
                    Dim OtherTermsCollection As Collection = New Collection
                    Dim EnvelopeCollection As Collection = New Collection
                    ' These three maps hand the preview each entity with its reference point: the
                    ' start point for envelopes and connectors, and the insertion position for
                    ' block references.
                    Dim SymbolsRotationAngle As New Dictionary(Of Polyline, Point3d)
                    Dim RemainingSymbolsRotationAngle As New Dictionary(Of BlockReference, Point3d)
                    Dim StackedSymbolsRotationAngle As New Dictionary(Of BlockReference, Point3d)                    
                    Dim AlreadyStackedSymbols As ObjectIdCollection = New ObjectIdCollection
                    
                    For Each SymbolID As ObjectId In SymbolIDs

                        ' Anything that is neither an envelope nor a connector is cast to
                        ' BlockReference. Any other entity type raises an exception that the Catch
                        ' below reports, and the whole move is aborted.
                        Dim SymbolEnt As Entity = acTrans.GetObject(SymbolID, OpenMode.ForWrite)
                        If oSymbolProperty.IsEnvelope(SymbolEnt) Or oSymbolProperty.IsHyDrawConnector(SymbolEnt) Then
                            Dim objPoly As Polyline = CType(SymbolEnt, Polyline)
                            EnvelopeCollection.Add(SymbolEnt)
                            If Not SymbolsRotationAngle.ContainsKey(objPoly) Then
                                SymbolsRotationAngle.Add(objPoly, objPoly.StartPoint)
                            End If

                        Else
                            SymbolBlkRef = CType(SymbolEnt, BlockReference)
                            Dim objIdColl As ObjectIdCollection = New ObjectIdCollection

                            If Not objIdColl.Contains(SymbolID) Then
                                ' When the symbol sits in a stack, every member listed in
                                ' AlreadyStackedSymbols goes into the stacked map. The ContainsKey
                                ' guard stops a duplicate-key error when several selected symbols
                                ' share one stack.
                                If IsStackedSymbols(SymbolID, AlreadyStackedSymbols) Then

                                    For Each obj As ObjectId In AlreadyStackedSymbols
                                        Dim ent As Entity = acTrans.GetObject(obj, OpenMode.ForWrite)
                                        Dim AlreadyStackedSymbolRef As BlockReference = ent
                                        If Not StackedSymbolsRotationAngle.ContainsKey(AlreadyStackedSymbolRef) Then
                                            StackedSymbolsRotationAngle.Add(AlreadyStackedSymbolRef, AlreadyStackedSymbolRef.Position)
                                        End If
                                        objIdColl.Add(obj)
                                    Next
                                End If
                                ' A symbol that is not found among its own stack's members is
                                ' previewed on its own.
                                If Not objIdColl.Contains(SymbolID) Then
                                    If Not RemainingSymbolsRotationAngle.ContainsKey(SymbolBlkRef) Then
                                        RemainingSymbolsRotationAngle.Add(SymbolBlkRef, SymbolBlkRef.Position)
                                    End If
                                End If
                              
                            End If
                        End If
                    Next
                    
                    ' In displacement mode the origin is the base, so the picked point is itself
                    ' the move vector. Picking (10,5) moves everything by (10,5).
                    If pointResult.Status = PromptStatus.Keyword Then
                        PromptMessage = GetResManagerObject.GetString("SpecifyDisplacement")
                        InsertionPnt = Point3d.Origin
                    End If

                    Dim AlreadyMovedSymbols As ObjectIdCollection = New ObjectIdCollection
                    ' The preview draws the collected entities following the cursor and returns
                    ' the accepted second point.
                    Dim oSymbolPreview As New SymbolPreview(InsertionPnt, PromptMessage,
                                                            SymbolsRotationAngle, RemainingSymbolsRotationAngle, StackedSymbolsRotationAngle)

                    ' When the preview is cancelled, nothing has been transformed yet, and the
                    ' transaction is aborted.
                    If oSymbolPreview.DoGetPoint() = True Then
                        BasePt = oSymbolPreview.InSertionPoint
                        ' Example: base (2,3) and second point (7,3) give a displacement of (5,0),
                        ' applied to every part.
                        Dim Displacement As Matrix3d = Matrix3d.Displacement(InsertionPnt.GetVectorTo(BasePt))

                        For Each SymbolID As ObjectId In SymbolIDs

                            ' Only stack members are recorded as moved, so selecting two members
                            ' of one stack moves that stack once.
                            If Not AlreadyMovedSymbols.Contains(SymbolID) Then

                                If IsStackedSymbols(SymbolID, AlreadyStackedSymbols) Then

                                    For Each ID As ObjectId In AlreadyStackedSymbols

                                        ' Skips stack members erased since the stack was
                                        ' collected.
                                        If ID.IsErased Then Continue For
                                        Call MoveSelectedSymbolPart(ID, Displacement, acTrans)
                                        AlreadyMovedSymbols.Add(ID)
                                    Next
                                Else
                                    Call MoveSelectedSymbolPart(SymbolID, Displacement, acTrans)
                                End If
                            End If
                        Next

                        ' One commit covers every part. A failure in any part is caught below and
                        ' rolls back the whole move.
                        acTrans.Commit()
                    Else
                        acTrans.Abort()
                    End If
                    oSymbolPreview = Nothing
                Catch ex As System.Exception
                    MsgBox(ex.Message)
                    acTrans.Abort()
                End Try
            End Using
        End Using
    End Sub
    ''' <summary>
    ''' Returns True when the entity's OrificeDisk xdata holds a real-valued item (group code 1040)
    ''' equal to 1. A missing object, missing xdata or any read failure gives False.
    ''' </summary>
    Private Shared Function IsOrificeDisk(ByVal acTrans As Transaction, ByVal objId As ObjectId) As Boolean
        Dim isOD As Boolean = False
        Try
            Dim ent As Entity = acTrans.GetObject(objId, OpenMode.ForRead)
            Dim rb As Autodesk.AutoCAD.DatabaseServices.ResultBuffer = ent.GetXDataForApplication("OrificeDisk")
            If rb IsNot Nothing Then
                For Each tv As TypedValue In rb
                    '1040
                    If tv.TypeCode = 1040 Then
                        If tv.Value = 1 Then
                            isOD = True
                        End If
                    End If
                Next
            End If


        Catch ex As System.Exception
        End Try
        Return isOD
    End Function

    ''' <summary>
    ''' Moves one entity and its dependents. Connection state is gathered before the transform, so
    ''' it is read from the pre-move geometry. AfterSplittingLine skips both gathering and updating
    ''' connections. Orifice disks already moved in this run are returned from at once.
    ''' </summary>
    Public Shared Sub MoveSelectedSymbolPart(ByVal SymbID As ObjectId,
                                             ByVal Displacement As Matrix3d,
                                             ByVal acTrans As Transaction,
                                             Optional ByVal AfterSplittingLine As Boolean = False)
        If IsOrificeDisk(acTrans, SymbID) Then
            If AlreadyMovedOrificeDisks.Contains(SymbID) Then
                Return
            Else
                AlreadyMovedOrificeDisks.Add(SymbID)
            End If
        End If
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument

        Dim SymbolBlkRef As BlockReference = Nothing
        Dim PortsNames() As ObjectId = Nothing
        Dim OtherTermsCollection As ObjectIdCollection = New ObjectIdCollection

        If Not AfterSplittingLine Then
            IsSymbolPortConnected(SymbID, PortsNames, OtherTermsCollection)
        End If
        Dim SymbolEnt As Entity = acTrans.GetObject(SymbID, OpenMode.ForRead)
        ' The entity was opened for read, so it is upgraded just for the transform and then
        ' downgraded again.
        SymbolEnt.UpgradeOpen()
        SymbolEnt.TransformBy(Displacement)
        SymbolEnt.DowngradeOpen()        
        Dim tempSymbolProperty As SymbolProperty = New SymbolProperty(acDoc)
        If tempSymbolProperty.IsEnvelope(SymbolEnt) = False And tempSymbolProperty.IsHyDrawConnector(SymbolEnt) = False Then
            SymbolBlkRef = CType(SymbolEnt, BlockReference)
            Dim objExt As Extents3d = SymbolBlkRef.GeometryExtentsBestFit
            If tempSymbolProperty.IsPortSymbol(SymbolBlkRef) Then
                UpdateEnvelopeAtPort(acDoc, acTrans, objExt, SymbolBlkRef.GeometryExtentsBestFit)
                ' The last string item in the EnvelopeData xdata is taken as the envelope's
                ' handle. When none is present, the envelope is not regenerated.
                Dim rb As Autodesk.AutoCAD.DatabaseServices.ResultBuffer = SymbolBlkRef.GetXDataForApplication("EnvelopeData")
                Dim EnvHandle As String = ""
                If Not rb Is Nothing Then
                    For Each tv As TypedValue In rb
                        If tv.TypeCode = 1000 Then
                            EnvHandle = tv.Value
                        End If
                    Next
                End If
                If EnvHandle.Trim <> "" Then
                    ' False means the lookup does not create an object when the handle is not
                    ' found.
                    Dim ID As ObjectId = acDoc.Database.GetObjectId(False, New Handle(EnvHandle), 0)
                    ' Runs in its own transaction, nested inside acTrans, only to force the
                    ' envelope to redraw.
                    RegenerateEnvelope(ID)
                End If
            End If
            ' Every moved block reference, port or not, has its terminators relocated by the same
            ' displacement.
            RelocateSymbolTerminators(acDoc, acTrans, SymbolEnt.Handle, Displacement)
        Else
            ' Connectors refresh their location text, while envelopes move their text by the
            ' displacement.
            If tempSymbolProperty.IsHyDrawConnector(SymbolEnt) = True Then
                Dim ConnPropCls As ConnectionProperties = New ConnectionProperties(acDoc)
                ConnPropCls.UpdateLocationDisplayText(SymbolEnt, acTrans, Nothing, True, True, Nothing)
                ConnPropCls = Nothing
            Else
                tempSymbolProperty.RelocateEnvelopeText(SymbolEnt, Displacement, acTrans)
            End If
        End If
        ' Balloons follow every kind of moved entity.
        tempSymbolProperty.RelocateBalloons(SymbolEnt, Displacement, acTrans, False)
        If SymbolBlkRef IsNot Nothing Then
            HelperClass.RelocateDesignNoteIcon(acTrans, SymbolBlkRef, Displacement, False, Nothing)
        End If


        If Not AfterSplittingLine Then
            ' Connections are only updated when ports were found connected before the move.
            If OtherTermsCollection.Count > 0 Then
                UpdateConnectionNearSymbol(acDoc, SymbolEnt.ObjectId, PortsNames, OtherTermsCollection, Nothing)
            End If
        End If
        ' Orifice disks are relocated last, after the entity and its text have moved.
        RelocateOrificeDisk(acDoc, acTrans, SymbolEnt, Displacement, tempSymbolProperty)
        tempSymbolProperty = Nothing        
    End Sub
    ''' <summary>
    ''' Opens the envelope in a short transaction and marks its graphics modified so it redraws. Any
    ''' failure is swallowed and leaves the envelope untouched.
    ''' </summary>
    Public Shared Sub RegenerateEnvelope(ByVal EnvObjectID As ObjectId)
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
            Try
                Dim EnvEnt As Entity = acTrans.GetObject(EnvObjectID, OpenMode.ForRead)
                EnvEnt.UpgradeOpen()
                EnvEnt.RecordGraphicsModified(True)
                EnvEnt.DowngradeOpen()
                acTrans.Commit()
            Catch ex As System.Exception
                acTrans.Abort()
            End Try
        End Using
    End Sub
End Class
End Namespace
