Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports System.Math
Imports HyDrawCAD2024_Utility
Imports HyDrawCAD_Connections
Imports HyDrawSystem
Imports ObvaRia
Imports TalvaBex
Imports Acad = Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices.Filters

Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Windows.Media.Imaging
Imports System.Windows
Imports VestLocalization.VestLocalization
Imports HyDrawCAD_PropertyManager
Imports HyDrawCAD_ObjectsManager
Imports HyDrawCAD_DesignNote
Imports Autodesk.AutoCAD.Windows
Imports HyDrawCAD_Connections.clsFormulaEvaluation
Imports System.Windows.Interop
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.DatabaseServices.Symbol
Namespace Global.HyDrawCAD_CommonFunction

Partial Public Class CCommand


    ''' <summary>
    ''' Checks each unfinished connection against every envelope edge in turn. At the first edge it
    ''' crosses, the method places a port and stops looking at that connection's other edges, then
    ''' recurses on whatever SplitEnvelopeAtPort returns. The recursive calls open nested
    ''' transactions inside this one, so all of their work is committed or rolled back together with
    ''' this call.
    ''' </summary>
    Private Function UpdateAllConectionInEnvelope(ByVal oConnColl As ObjectIdCollection, ByVal EnvelopeLine As Polyline, ByVal oConProp As ConnectionProperties, ByVal oHyDrwData As ConnectionLineData, ByVal DrawingSettings As HyDrawCAD2024_Utility.Settings) As System.Collections.Generic.List(Of Polyline)
        ' Zero values for IntersectWith's two graphics-marker arguments, so neither operand is
        ' narrowed to a subentity.
        Dim NullPtr0 As New System.IntPtr(0)
        Dim NullPtr1 As New System.IntPtr(0)
        Dim oConnection As Polyline
        Dim env0 As Line = Nothing
        Dim points As Point3dCollection
        Dim ptEnv As Point3d
        Dim oObjIdColl As ObjectIdCollection = New ObjectIdCollection
        Dim myT As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Using myT
            Try
                Dim ConN As String = "Top"
                ' Set per edge: True for horizontal edges and False for vertical ones, then handed
                ' to SplitEnvelopeAtPort.
                Dim IsFirstPort As Boolean = False
                ' Declared outside both loops, so it keeps the last placed port until a side
                ' branch assigns a new one.
                Dim blkRef0 As BlockReference = Nothing
                For Each ObjId As ObjectId In oConnColl
                    oConnection = myT.GetObject(ObjId, OpenMode.ForWrite)
                    ' Connections finished here or in any outer or recursive call are passed over
                    ' entirely.
                    If oConnCompletedCollection.Contains(oConnection.ObjectId) = False Then
                        'get properties for new connection line
                        Dim oTempConn As New Connection
                        oConProp.ReadData(oConnection, oTempConn)


                        ' Uses the symbol type when one is set and falls back to the physical
                        ' connection value otherwise. The result is mapped to an internal name for
                        ' SplitEnvelopeAtPort.
                        Dim strSymbolType As String = String.Empty
                        If oTempConn.Symbol.SymbolType Is Nothing = False Then
                            strSymbolType = oTempConn.Symbol.SymbolType.Value
                        Else
                            strSymbolType = oTempConn.Symbol.PhysicalConnection.Value
                        End If

                        Dim sInternalConnectionType As String = oHyDrwData.GetConnectionInternalName(strSymbolType)

                        ' Each vertex is paired with the next, and the last one pairs back with
                        ' vertex 0. A four-vertex envelope therefore yields edges 0-1, 1-2, 2-3
                        ' and 3-0, even when the polyline is not marked closed.
                        For idx As Integer = 0 To EnvelopeLine.NumberOfVertices - 1
                            If env0 IsNot Nothing Then env0.Dispose()
                            If EnvelopeLine.NumberOfVertices > idx + 1 Then
                                env0 = New Line(EnvelopeLine.GetPoint3dAt(idx), EnvelopeLine.GetPoint3dAt(idx + 1))
                            Else
                                env0 = New Line(EnvelopeLine.GetPoint3dAt(idx), EnvelopeLine.GetPoint3dAt(0))
                            End If

                            Dim oIdMap As New IdMapping
                            Dim oExistingObjIdColl As New ObjectIdCollection
                            oObjIdColl = New ObjectIdCollection
                            points = New Point3dCollection
                            ' OnBothOperands keeps only crossings that lie within both the finite
                            ' edge and the connection. Only the first point is used, so a
                            ' connection that crosses one edge twice gets a single port there.
                            env0.IntersectWith(oConnection, Intersect.OnBothOperands, points, NullPtr0, NullPtr1)
                            If points.Count > 0 Then
                                ' Only edges within 0.1 of horizontal or vertical are classified
                                ' below. Any other edge, or one of zero length, is passed over
                                ' without a port.
                                ptEnv = points.Item(0)

                                'Update the connection line
                                If Abs(env0.StartPoint.Y - env0.EndPoint.Y) <= 0.1 Then
                                    IsFirstPort = True
                                    ' Side names follow vertex order. With vertices running
                                    ' clockwise, a left-to-right horizontal edge is the top, a
                                    ' right-to-left one the bottom, an upward vertical edge the
                                    ' left and a downward one the right. With the opposite
                                    ' winding, the names swap.
                                    If env0.StartPoint.X < env0.EndPoint.X Then
                                        ' With no usable template yet, this crossing gets a
                                        ' freshly inserted port, which needs no turn on the top
                                        ' side.
                                        If TopPortObjID.IsNull Or TopPortObjID.IsErased = True Then

                                            TopPortObjID = InsertPortOnEnvelope(ptEnv)
                                            blkRef0 = myT.GetObject(TopPortObjID, OpenMode.ForRead)
                                            PrevEnvelopeLine = "TOP"
                                            CurrentEnvelopeLine = "TOP"
                                        Else
                                            CurrentEnvelopeLine = "TOP"
                                            Dim oBlkRef As BlockReference = myT.GetObject(TopPortObjID, OpenMode.ForRead)

                                            ' Centre of the template's extents. The clone starts
                                            ' exactly where the template is, so moving from this
                                            ' centre to the crossing puts the clone's centre on
                                            ' the crossing. Example: extents (10,20)-(14,24) give
                                            ' a centre of (12,22), and a crossing at (50,22) moves
                                            ' the clone by (38,0).
                                            Dim maxPort As Point3d = oBlkRef.GeometryExtentsBestFit().MaxPoint
                                            Dim minPort As Point3d = oBlkRef.GeometryExtentsBestFit().MinPoint
                                            Dim pntBaseOld As Point3d = New Point3d((minPort.X + ((maxPort.X - minPort.X) / 2)), (minPort.Y + ((maxPort.Y - minPort.Y) / 2)), 0)

                                            'insert port block
                                            oExistingObjIdColl.Add(TopPortObjID)

                                            Dim oIdMap1 As New IdMapping
                                            ' Copies the template into the current space. The id
                                            ' map then gives back the clone's new id.
                                            acDoc.Database.DeepCloneObjects(oExistingObjIdColl, acDoc.Database.CurrentSpaceId, oIdMap1, False)
                                            Dim blkIdPort As ObjectId = oIdMap1.Lookup(TopPortObjID).Value

                                            blkRef0 = myT.GetObject(blkIdPort, OpenMode.ForRead)
                                            ' Opened read-only and then upgraded so that its block
                                            ' definition, position and rotation can be changed.
                                            blkRef0.UpgradeOpen()
                                            Dim blkTblRecPort As BlockTableRecord = myT.GetObject(blkRef0.BlockTableRecord, OpenMode.ForRead)
                                            ' Gives the clone its own copy of the definition. The
                                            ' definition is written out, inserted back as a new
                                            ' record and renamed to a new GUID so names cannot
                                            ' clash. The nested PORT blocks that
                                            ' AssignPortTypesToEnvelopePorts passes to
                                            ' ChangePortType live in the definition, so a shared
                                            ' definition would carry one port's changes to every
                                            ' port that uses it.
                                            If blkTblRecPort.GetBlockReferenceIds(True, False).Count > 0 Then
                                                Dim oBlockDB As Database = acDoc.Database.Wblock(blkTblRecPort.ObjectId)
                                                Dim oBlockId As ObjectId = acDoc.Database.Insert("", oBlockDB, True)
                                                blkRef0.BlockTableRecord = oBlockId
                                                blkTblRecPort = myT.GetObject(oBlockId, OpenMode.ForWrite)
                                                blkTblRecPort.Name = System.Guid.NewGuid().ToString
                                                ' The temporary database is disposed only after its
                                                ' contents have been inserted.
                                                oBlockDB.Dispose()
                                            End If

                                            blkRef0.TransformBy(Matrix3d.Displacement(pntBaseOld.GetVectorTo(ptEnv)))
                                            ' The clone inherits the template's turn, so only the
                                            ' difference between the template's side and this side
                                            ' is applied.
                                            Dim rotation As Double = GetCurrentRotation(PrevEnvelopeLine, CurrentEnvelopeLine)
                                            RotateSymbol(myT, blkRef0, rotation)
                                        End If

                                        'Assign port types : Inlet or Outlet
                                        If blkRef0 Is Nothing = False Then
                                            ' Runs for fresh templates and clones alike: mark
                                            ' ports, align labels, record the envelope, then draw
                                            ' the balloon.
                                            AssignPortTypesToEnvelopePorts(myT, blkRef0, "TOP")
                                            'On top point set alignment left.
                                            SetAttibuteAlignment(myT, blkRef0, enumPortAlignment.Left)
                                            'Add Environment line information to port block.
                                            AddEnvInfoInPort(blkRef0, EnvelopeLine.ObjectId, enumPortAlignment.Left, DrawingSettings.PortAlignment)
                                            oSymbolProperty.DrawBalloon(myT, blkRef0, DrawingSettings.BalloonType)
                                        End If

                                        ' Splits at the new port. Any returned ids are processed
                                        ' by a recursive call, which shares the completed list and
                                        ' the template, and opens its own transaction nested in
                                        ' this one.
                                        oObjIdColl = SplitEnvelopeAtPort(oConProp, blkRef0, oConnection, IsFirstPort, DrawingSettings, strSymbolType, sInternalConnectionType, CurrentEnvelopeLine, "TOP")
                                        If oObjIdColl Is Nothing = False Then
                                            If oObjIdColl.Count > 0 Then
                                                UpdateAllConectionInEnvelope(oObjIdColl, EnvelopeLine, oConProp, oHyDrwData, DrawingSettings)
                                            End If
                                        End If
                                        ' Stops checking this connection's remaining edges, so one
                                        ' call places at most one port per connection.
                                        Exit For
                                    ElseIf env0.StartPoint.X > env0.EndPoint.X Then
                                        If TopPortObjID.IsNull Or TopPortObjID.IsErased = True Then
                                            TopPortObjID = InsertPortOnEnvelope(ptEnv)
                                            blkRef0 = myT.GetObject(TopPortObjID, OpenMode.ForRead)
                                            ' A fresh template on the bottom side is turned half a
                                            ' circle from its inserted orientation.
                                            RotateSymbol(myT, blkRef0, 180)
                                            PrevEnvelopeLine = "BOTTOM"
                                            CurrentEnvelopeLine = "BOTTOM"
                                        Else
                                            CurrentEnvelopeLine = "BOTTOM"
                                            Dim oBlkRef As BlockReference = myT.GetObject(TopPortObjID, OpenMode.ForRead)

                                            Dim maxPort As Point3d = oBlkRef.GeometryExtentsBestFit().MaxPoint
                                            Dim minPort As Point3d = oBlkRef.GeometryExtentsBestFit().MinPoint
                                            Dim pntBaseOld As Point3d = New Point3d((minPort.X + ((maxPort.X - minPort.X) / 2)), (minPort.Y + ((maxPort.Y - minPort.Y) / 2)), 0)

                                            'insert port block
                                            oExistingObjIdColl.Add(TopPortObjID)

                                            Dim oIdMap1 As New IdMapping
                                            acDoc.Database.DeepCloneObjects(oExistingObjIdColl, acDoc.Database.CurrentSpaceId, oIdMap1, False)
                                            Dim blkIdPort As ObjectId = oIdMap1.Lookup(TopPortObjID).Value

                                            blkRef0 = myT.GetObject(blkIdPort, OpenMode.ForRead)
                                            blkRef0.UpgradeOpen()
                                            Dim blkTblRecPort As BlockTableRecord = myT.GetObject(blkRef0.BlockTableRecord, OpenMode.ForRead)
                                            If blkTblRecPort.GetBlockReferenceIds(True, False).Count > 0 Then
                                                Dim oBlockDB As Database = acDoc.Database.Wblock(blkTblRecPort.ObjectId)
                                                Dim oBlockId As ObjectId = acDoc.Database.Insert("", oBlockDB, True)
                                                blkRef0.BlockTableRecord = oBlockId
                                                blkTblRecPort = myT.GetObject(oBlockId, OpenMode.ForWrite)
                                                blkTblRecPort.Name = System.Guid.NewGuid().ToString
                                                oBlockDB.Dispose()
                                            End If

                                            ' Same move as on the top side; the turn now runs from
                                            ' the template's side to BOTTOM.
                                            blkRef0.TransformBy(Matrix3d.Displacement(pntBaseOld.GetVectorTo(ptEnv)))
                                            Dim rotation As Double = GetCurrentRotation(PrevEnvelopeLine, CurrentEnvelopeLine)
                                            RotateSymbol(myT, blkRef0, rotation)
                                        End If

                                        'Assign port types : Inlet or Outlet
                                        If blkRef0 Is Nothing = False Then
                                            AssignPortTypesToEnvelopePorts(myT, blkRef0, "BOTTOM")
                                            'On bottom point set alignment right.
                                            SetAttibuteAlignment(myT, blkRef0, enumPortAlignment.Right)
                                            'Add Environment line information to port block.
                                            AddEnvInfoInPort(blkRef0, EnvelopeLine.ObjectId, enumPortAlignment.Right, DrawingSettings.PortAlignment)

                                            oSymbolProperty.DrawBalloon(myT, blkRef0, DrawingSettings.BalloonType)
                                        End If
                                        oObjIdColl = SplitEnvelopeAtPort(oConProp, blkRef0, oConnection, IsFirstPort, DrawingSettings, strSymbolType, sInternalConnectionType, CurrentEnvelopeLine, "BOTTOM")
                                        If oObjIdColl Is Nothing = False Then
                                            If oObjIdColl.Count > 0 Then
                                                UpdateAllConectionInEnvelope(oObjIdColl, EnvelopeLine, oConProp, oHyDrwData, DrawingSettings)
                                            End If
                                        End If

                                        Exit For
                                    End If
                                ElseIf Abs(env0.StartPoint.X - env0.EndPoint.X) <= 0.1 Then
                                    ' Vertical edges hand False to SplitEnvelopeAtPort.
                                    IsFirstPort = False
                                    If env0.StartPoint.Y < env0.EndPoint.Y Then
                                        If TopPortObjID.IsNull Or TopPortObjID.IsErased = True Then

                                            TopPortObjID = InsertPortOnEnvelope(ptEnv)
                                            blkRef0 = myT.GetObject(TopPortObjID, OpenMode.ForRead)
                                            ' A fresh template on the left side is turned 90
                                            ' degrees.
                                            RotateSymbol(myT, blkRef0, 90)
                                            PrevEnvelopeLine = "LEFT"
                                            CurrentEnvelopeLine = "LEFT"
                                        Else
                                            CurrentEnvelopeLine = "LEFT"
                                            Dim oBlkRef As BlockReference = myT.GetObject(TopPortObjID, OpenMode.ForRead)

                                            Dim maxPort As Point3d = oBlkRef.GeometryExtentsBestFit().MaxPoint
                                            Dim minPort As Point3d = oBlkRef.GeometryExtentsBestFit().MinPoint
                                            Dim pntBaseOld As Point3d = New Point3d((minPort.X + ((maxPort.X - minPort.X) / 2)), (minPort.Y + ((maxPort.Y - minPort.Y) / 2)), 0)

                                            'insert port block
                                            oExistingObjIdColl.Add(TopPortObjID)

                                            Dim oIdMap1 As New IdMapping
                                            acDoc.Database.DeepCloneObjects(oExistingObjIdColl, acDoc.Database.CurrentSpaceId, oIdMap1, False)
                                            Dim blkIdPort As ObjectId = oIdMap1.Lookup(TopPortObjID).Value

                                            blkRef0 = myT.GetObject(blkIdPort, OpenMode.ForRead)
                                            blkRef0.UpgradeOpen()
                                            Dim blkTblRecPort As BlockTableRecord = myT.GetObject(blkRef0.BlockTableRecord, OpenMode.ForRead)
                                            If blkTblRecPort.GetBlockReferenceIds(True, False).Count > 0 Then
                                                Dim oBlockDB As Database = acDoc.Database.Wblock(blkTblRecPort.ObjectId)
                                                Dim oBlockId As ObjectId = acDoc.Database.Insert("", oBlockDB, True)
                                                blkRef0.BlockTableRecord = oBlockId
                                                blkTblRecPort = myT.GetObject(oBlockId, OpenMode.ForWrite)
                                                blkTblRecPort.Name = System.Guid.NewGuid().ToString
                                                oBlockDB.Dispose()
                                            End If

                                            blkRef0.TransformBy(Matrix3d.Displacement(pntBaseOld.GetVectorTo(ptEnv)))
                                            Dim rotation As Double = GetCurrentRotation(PrevEnvelopeLine, CurrentEnvelopeLine)
                                            ' Example: a template placed on TOP and a clone on
                                            ' LEFT gives a 90 degree turn. With the template on
                                            ' LEFT and a clone on TOP, the turn is -90, which
                                            ' brings the clone back to 0.
                                            RotateSymbol(myT, blkRef0, rotation)

                                        End If

                                        'Assign port types : Inlet or Outlet
                                        If blkRef0 Is Nothing = False Then
                                            AssignPortTypesToEnvelopePorts(myT, blkRef0, "LEFT")
                                            'On left point set alignment top.
                                            SetAttibuteAlignment(myT, blkRef0, enumPortAlignment.TopCenter)
                                            'Add Environment line information to port block.
                                            AddEnvInfoInPort(blkRef0, EnvelopeLine.ObjectId, enumPortAlignment.TopCenter, DrawingSettings.PortAlignment)

                                            oSymbolProperty.DrawBalloon(myT, blkRef0, DrawingSettings.BalloonType)
                                        End If

                                        oObjIdColl = SplitEnvelopeAtPort(oConProp, blkRef0, oConnection, IsFirstPort, DrawingSettings, strSymbolType, sInternalConnectionType, CurrentEnvelopeLine, "LEFT")
                                        If oObjIdColl Is Nothing = False Then
                                            If oObjIdColl.Count > 0 Then
                                                UpdateAllConectionInEnvelope(oObjIdColl, EnvelopeLine, oConProp, oHyDrwData, DrawingSettings)
                                            End If
                                        End If

                                        Exit For
                                    ElseIf env0.StartPoint.Y > env0.EndPoint.Y Then
                                        If TopPortObjID.IsNull Or TopPortObjID.IsErased = True Then

                                            TopPortObjID = InsertPortOnEnvelope(ptEnv)
                                            blkRef0 = myT.GetObject(TopPortObjID, OpenMode.ForRead)
                                            ' A fresh template on the right side is turned -90
                                            ' degrees. Together with the other sides, this gives
                                            ' the absolute angles TOP 0, LEFT 90, BOTTOM 180 and
                                            ' RIGHT -90.
                                            RotateSymbol(myT, blkRef0, -90)
                                            PrevEnvelopeLine = "RIGHT"
                                            CurrentEnvelopeLine = "RIGHT"
                                        Else
                                            CurrentEnvelopeLine = "RIGHT"
                                            Dim oBlkRef As BlockReference = myT.GetObject(TopPortObjID, OpenMode.ForRead)

                                            Dim maxPort As Point3d = oBlkRef.GeometryExtentsBestFit().MaxPoint
                                            Dim minPort As Point3d = oBlkRef.GeometryExtentsBestFit().MinPoint
                                            Dim pntBaseOld As Point3d = New Point3d((minPort.X + ((maxPort.X - minPort.X) / 2)), (minPort.Y + ((maxPort.Y - minPort.Y) / 2)), 0)

                                            'insert port block
                                            oExistingObjIdColl.Add(TopPortObjID)

                                            Dim oIdMap1 As New IdMapping
                                            acDoc.Database.DeepCloneObjects(oExistingObjIdColl, acDoc.Database.CurrentSpaceId, oIdMap1, False)
                                            Dim blkIdPort As ObjectId = oIdMap1.Lookup(TopPortObjID).Value

                                            blkRef0 = myT.GetObject(blkIdPort, OpenMode.ForRead)
                                            blkRef0.UpgradeOpen()
                                            Dim blkTblRecPort As BlockTableRecord = myT.GetObject(blkRef0.BlockTableRecord, OpenMode.ForRead)
                                            If blkTblRecPort.GetBlockReferenceIds(True, False).Count > 0 Then
                                                Dim oBlockDB As Database = acDoc.Database.Wblock(blkTblRecPort.ObjectId)
                                                Dim oBlockId As ObjectId = acDoc.Database.Insert("", oBlockDB, True)
                                                blkRef0.BlockTableRecord = oBlockId
                                                blkTblRecPort = myT.GetObject(oBlockId, OpenMode.ForWrite)
                                                blkTblRecPort.Name = System.Guid.NewGuid().ToString
                                                oBlockDB.Dispose()
                                            End If

                                            blkRef0.TransformBy(Matrix3d.Displacement(pntBaseOld.GetVectorTo(ptEnv)))
                                            Dim rotation As Double = GetCurrentRotation(PrevEnvelopeLine, CurrentEnvelopeLine)
                                            RotateSymbol(myT, blkRef0, rotation)
                                        End If

                                        'Assign port types : Inlet or Outlet
                                        If blkRef0 Is Nothing = False Then
                                            AssignPortTypesToEnvelopePorts(myT, blkRef0, "RIGHT")
                                            'On Right point set alignment bottom.
                                            SetAttibuteAlignment(myT, blkRef0, enumPortAlignment.BottomCenter)
                                            'Add Environment line information to port block.
                                            AddEnvInfoInPort(blkRef0, EnvelopeLine.ObjectId, enumPortAlignment.BottomCenter, DrawingSettings.PortAlignment)
                                            oSymbolProperty.DrawBalloon(myT, blkRef0, DrawingSettings.BalloonType)
                                        End If
                                        oObjIdColl = SplitEnvelopeAtPort(oConProp, blkRef0, oConnection, IsFirstPort, DrawingSettings, strSymbolType, sInternalConnectionType, CurrentEnvelopeLine, "RIGHT")
                                        If oObjIdColl Is Nothing = False Then
                                            If oObjIdColl.Count > 0 Then
                                                UpdateAllConectionInEnvelope(oObjIdColl, EnvelopeLine, oConProp, oHyDrwData, DrawingSettings)
                                            End If
                                        End If
                                        Exit For

                                    End If
                                End If
                            End If
                        Next
                        If env0 IsNot Nothing Then env0.Dispose()
                        env0 = Nothing

                        ' The connection is marked finished once a port is placed or all its edges
                        ' are checked, even when no edge crossed it, so later calls skip it.
                        oConnCompletedCollection.Add(oConnection.ObjectId)
                    End If
                Next
                ' Commits ports, clones and the nested work of recursive calls together.
                myT.Commit()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                ' Only AutoCAD runtime exceptions are caught and rolled back here. Any other
                ' exception leaves through the Using block, whose disposal of the uncommitted
                ' transaction also aborts it.
                myT.Abort()
                Throw
            End Try
        End Using
    End Function
    ''' <summary>
    ''' Returns the extra turn in degrees for a port cloned from a template on PrevEnvLine and
    ''' placed on CurrentEnvLine. The turn is the new side's absolute angle minus the template
    ''' side's angle, using TOP 0, LEFT 90, BOTTOM 180 and RIGHT -90, reduced to 0, 90, -90 or 180.
    ''' Example: RIGHT to BOTTOM gives 180 - (-90) = 270, returned as -90. A side name not listed,
    ''' in either argument, gives 0.
    ''' </summary>
    Private Function GetCurrentRotation(ByVal PrevEnvLine As String, ByVal CurrentEnvLine As String) As Double
        Select Case PrevEnvLine
            Case "TOP"
                Select Case CurrentEnvLine
                    Case "TOP"
                        Return 0
                    Case "RIGHT"
                        Return -90
                    Case "BOTTOM"
                        Return 180
                    Case "LEFT"
                        Return 90
                End Select
            Case "RIGHT"
                Select Case CurrentEnvLine
                    Case "TOP"
                        Return 90
                    Case "RIGHT"
                        Return 0
                    Case "BOTTOM"
                        Return -90
                    Case "LEFT"
                        Return 180
                End Select
            Case "BOTTOM"
                Select Case CurrentEnvLine
                    Case "TOP"
                        Return 180
                    Case "RIGHT"
                        Return 90
                    Case "BOTTOM"
                        Return 0
                    Case "LEFT"
                        Return -90
                End Select
            Case "LEFT"
                Select Case CurrentEnvLine
                    Case "TOP"
                        Return -90
                    Case "RIGHT"
                        Return 180
                    Case "BOTTOM"
                        Return 90
                    Case "LEFT"
                        Return 0
                End Select
        End Select
        Return 0
    End Function
    ''' <summary>
    ''' Finds the nested PORT block references inside this port's definition and sets each one to
    ''' INT or EXT through ChangePortType. The choice compares the two ports' positions along the
    ''' axis that crosses the given side.
    ''' </summary>
    Private Sub AssignPortTypesToEnvelopePorts(ByVal acTrans As Transaction, ByRef blkRef As BlockReference, ByVal Position As String)
        Dim firstBlkRef As BlockReference = Nothing
        Dim secondBlkRef As BlockReference = Nothing
        Dim blkTblRecPort As BlockTableRecord = acTrans.GetObject(blkRef.BlockTableRecord, OpenMode.ForRead)

        ' Scans every entity in the definition. The positions compared below are therefore in the
        ' definition's own coordinates and are unaffected by the reference's move or turn.
        Dim oBlkTblEnumerator As BlockTableRecordEnumerator = blkTblRecPort.GetEnumerator()
        While oBlkTblEnumerator.MoveNext()
            Dim dbObj As DBObject = acTrans.GetObject(oBlkTblEnumerator.Current, OpenMode.ForRead)
            If TypeOf (dbObj) Is BlockReference Then
                Dim oBlkRef As BlockReference = acTrans.GetObject(dbObj.ObjectId, OpenMode.ForRead)
                Dim oBlockName As String = ""
                ' A dynamic block reference points at an anonymous definition, so its name is read
                ' from the dynamic block definition instead.
                If oBlkRef.IsDynamicBlock = True Then
                    Dim oBlkTblRecPort As BlockTableRecord = acTrans.GetObject(oBlkRef.DynamicBlockTableRecord, OpenMode.ForRead)
                    oBlockName = oBlkTblRecPort.Name

                Else
                    oBlockName = oBlkRef.Name
                End If

                ' The constant is compared against an upper-cased name, so it must stay upper case
                ' to match.
                If oBlockName.ToUpperInvariant = SymbolPortBlockName Then
                    ' The first match fills firstBlkRef and every later match overwrites
                    ' secondBlkRef. With three or more PORT blocks, the last one found is compared
                    ' against the first.
                    If firstBlkRef Is Nothing = True Then
                        firstBlkRef = oBlkRef
                    Else
                        secondBlkRef = oBlkRef
                    End If
                End If
            End If
        End While
        ' Rounding to five decimals treats positions such as 1.000001 and 1.000004 as equal, and a
        ' tie falls to each Else branch. With two ports and a side name other than these four,
        ' neither port is changed.
        If secondBlkRef Is Nothing = False Then
            ' On TOP, the higher port is EXT and the lower one INT; a tie makes the second one
            ' found EXT.
            If Position.ToUpperInvariant = "TOP" Then
                If Math.Round(firstBlkRef.Position.Y, 5) > Math.Round(secondBlkRef.Position.Y, 5) Then
                    ChangePortType(acTrans, firstBlkRef, "EXT")
                    ChangePortType(acTrans, secondBlkRef, "INT")
                Else
                    ChangePortType(acTrans, secondBlkRef, "EXT")
                    ChangePortType(acTrans, firstBlkRef, "INT")
                End If
            ElseIf Position.ToUpperInvariant = "BOTTOM" Then
                ' On BOTTOM, the rule is reversed: the higher port is INT, and a tie makes the
                ' second one found INT.
                If Math.Round(firstBlkRef.Position.Y, 5) > Math.Round(secondBlkRef.Position.Y, 5) Then
                    ChangePortType(acTrans, firstBlkRef, "INT")
                    ChangePortType(acTrans, secondBlkRef, "EXT")
                Else
                    ChangePortType(acTrans, secondBlkRef, "INT")
                    ChangePortType(acTrans, firstBlkRef, "EXT")
                End If
            ElseIf Position.ToUpperInvariant = "RIGHT" Then
                ' On RIGHT, the port with the larger X is EXT; a tie makes the second one found
                ' EXT.
                If Math.Round(firstBlkRef.Position.X, 5) > Math.Round(secondBlkRef.Position.X, 5) Then
                    ChangePortType(acTrans, firstBlkRef, "EXT")
                    ChangePortType(acTrans, secondBlkRef, "INT")
                Else
                    ChangePortType(acTrans, firstBlkRef, "INT")
                    ChangePortType(acTrans, secondBlkRef, "EXT")
                End If
            ElseIf Position.ToUpperInvariant = "LEFT" Then
                ' On LEFT, the port with the larger X is INT; a tie makes the first one found EXT.
                If Math.Round(firstBlkRef.Position.X, 5) > Math.Round(secondBlkRef.Position.X, 5) Then
                    ChangePortType(acTrans, firstBlkRef, "INT")
                    ChangePortType(acTrans, secondBlkRef, "EXT")
                Else
                    ChangePortType(acTrans, firstBlkRef, "EXT")
                    ChangePortType(acTrans, secondBlkRef, "INT")
                End If
            End If
        Else
            ' A single PORT block is marked INT whatever the side.
            ChangePortType(acTrans, firstBlkRef, "INT")
        End If
    End Sub

End Class
End Namespace
