Imports System.Text
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD.Windows.Data

Imports VestLocalization
Namespace Global.HyDrawCAD_CommonFunction

Partial Public Class CCommand

    ''' <summary>
    ''' Builds a Connections helper for the document and returns the dictionary from its
    ''' GetConnectedConnectionsForPort call, keyed by ObjectId with a string value. The dictionary
    ''' created on the next-but-one line is replaced by that result, so the caller receives exactly
    ''' what the helper returns.
    ''' </summary>
    Public Shared Function GetConnectedLinesForPort(acDocument As Document, SymbolObjID As ObjectId) As Dictionary(Of ObjectId, String)
        Dim objConnection As New HyDrawCAD_Connections.Connections(acDocument)
        Dim RetDic_ConnLine As New Dictionary(Of ObjectId, String)

        RetDic_ConnLine = objConnection.GetConnectedConnectionsForPort(SymbolObjID, acDocument)

        objConnection = Nothing
        Return RetDic_ConnLine
    End Function

    ''' <summary>
    ''' Passes only acPoly.ObjectId to ModifyConnection.ChangeToRightAngleConnection, and acDocument
    ''' is not read. The polyline must already be in a database, because a polyline that is not has
    ''' ObjectId.Null as its id.
    ''' </summary>
    Public Shared Sub ChangeToRightAngleConnections(acDocument As Document, acPoly As Polyline)
        Dim objModifyConn As New HyDrawCAD_Connections.ModifyConnection

        objModifyConn.ChangeToRightAngleConnection(acPoly.ObjectId)
        objModifyConn = Nothing
    End Sub
    ''' <summary>
    ''' Instance method that creates a fresh Connections object for the document and calls
    ''' ReadConnections on it. Nothing is returned, so any effect comes from what ReadConnections
    ''' does to the drawing or to shared state.
    ''' </summary>
    Public Sub UpdateConnection(acDocument As Document)

        Dim objConnection As New HyDrawCAD_Connections.Connections(acDocument)
        objConnection.ReadConnections()
        objConnection = Nothing

    End Sub
    ''' <summary>
    ''' Returns every lightweight polyline in the drawing that carries extended data registered
    ''' under the "VESTHyDraw" application. The two filter entries must both match. If the search
    ''' status is anything other than OK, for example when nothing matches, an empty collection is
    ''' returned rather than Nothing.
    ''' </summary>
    Public Shared Function SelectAllHyDrawConnectionLines(acDocument As Document) As ObjectIdCollection
        Dim retObjIdCol As New ObjectIdCollection
        Dim connectionIds As ObjectId()
        Dim filterlist(1) As TypedValue
        ' "LWPOLYLINE" is the DXF type name of the managed Polyline class. Old-style 2D or 3D
        ' polylines are not matched.
        filterlist.SetValue(New TypedValue(DxfCode.Start, "LWPOLYLINE"), 0)
        filterlist.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VESTHyDraw"), 1)
        Dim FilterObjects As SelectionFilter = New SelectionFilter(filterlist)
        Dim selResult As PromptSelectionResult = acDocument.Editor.SelectAll(FilterObjects)
        Dim acSSet As SelectionSet = selResult.Value
        If selResult.Status = PromptStatus.OK Then
            acSSet = selResult.Value
            If Not acSSet Is Nothing Then
                connectionIds = acSSet.GetObjectIds
                For Each id As ObjectId In connectionIds
                    retObjIdCol.Add(id)
                Next
            End If
        End If
        Return retObjIdCol
    End Function
    ''' <summary>
    ''' Same filter as SelectAllHyDrawConnectionLines, but limited to a crossing polygon built from
    ''' the first four vertices of Env. Any matching polyline inside or crossing that outline is
    ''' returned. The result is empty when nothing matches or the status is not OK.
    ''' </summary>
    Public Function SelectAllHyDrawConnectionLinesForEnv(acDocument As Document, Env As Polyline) As ObjectIdCollection
        Dim retObjIdCol As New ObjectIdCollection
        Dim connectionIds As ObjectId()
        Dim filterlist(1) As TypedValue
        filterlist.SetValue(New TypedValue(DxfCode.Start, "LWPOLYLINE"), 0)
        filterlist.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VESTHyDraw"), 1)
        Dim layerbuffer As IntPtr = IntPtr.Zero
        Dim layerHandle As IntPtr = IntPtr.Zero
        Dim FilterObjects As SelectionFilter = New SelectionFilter(filterlist)
        Dim pnts As Point3dCollection
        Dim pnts2d As Point2dCollection

        ' Env must have at least four vertices, or GetPoint2dAt throws; there is no Try around
        ' this part. Each vertex is lifted to Z = 0 and passed through TransformPointWCStoUCS,
        ' because the editor's polygon selection takes its points in the current UCS.
        Dim pnt1 As Point3d = TransformPointWCStoUCS(New Point3d(Env.GetPoint2dAt(0).X, Env.GetPoint2dAt(0).Y, 0))
        Dim pnt2 As Point3d = TransformPointWCStoUCS(New Point3d(Env.GetPoint2dAt(1).X, Env.GetPoint2dAt(1).Y, 0))
        Dim pnt3 As Point3d = TransformPointWCStoUCS(New Point3d(Env.GetPoint2dAt(2).X, Env.GetPoint2dAt(2).Y, 0))
        Dim pnt4 As Point3d = TransformPointWCStoUCS(New Point3d(Env.GetPoint2dAt(3).X, Env.GetPoint2dAt(3).Y, 0))
        pnts = New Point3dCollection
        pnts.Add(pnt1)
        pnts.Add(pnt2)
        pnts.Add(pnt3)
        pnts.Add(pnt4)

        ' The four points are used in vertex order as a closed polygon. An Env with vertices
        ' (0,0), (10,0), (10,5), (0,5) selects within that 10 by 5 rectangle.
        Dim selResult As PromptSelectionResult = acDocument.Editor.SelectCrossingPolygon(pnts, FilterObjects)
        Dim acSSet As SelectionSet = selResult.Value
        If selResult.Status = PromptStatus.OK Then
            acSSet = selResult.Value
            If Not acSSet Is Nothing Then
                connectionIds = acSSet.GetObjectIds
                If connectionIds.Count > 0 Then
                    Dim tr As Transaction = acDocument.Database.TransactionManager.StartTransaction
                    Try
                        For Each index In connectionIds
                            retObjIdCol.Add(index)
                        Next
                        tr.Commit()
                    Catch ex As Exception
                        tr.Abort()
                    Finally
                        tr.Dispose()
                    End Try
                End If
            End If
        End If
        Return retObjIdCol
    End Function
    ''' <summary>
    ''' Walks model space in a read-only transaction and keeps each block reference that
    ''' SymbolProperty.IsHyDrawTerminator accepts. Paper space layouts are not searched. If any call
    ''' throws, the transaction is aborted, and the ids gathered up to that point are still
    ''' returned.
    ''' </summary>
    Public Shared Function SelectAllTerminators(acDoc As Document) As ObjectIdCollection
        Dim Terminators As New ObjectIdCollection

        Dim tr As Transaction = acDoc.Database.TransactionManager.StartTransaction
        Try
            Dim sProperty As New ObvaRia.SymbolProperty(acDoc)
            Dim symTable As BlockTable = tr.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
            Dim bt As BlockTableRecord = tr.GetObject(symTable(BlockTableRecord.ModelSpace), OpenMode.ForRead)
            Dim btEnum As BlockTableRecordEnumerator = bt.GetEnumerator()
            While btEnum.MoveNext
                Dim entity As DBObject = tr.GetObject(btEnum.Current, OpenMode.ForRead)
                If TypeOf entity Is BlockReference Then
                    If sProperty.IsHyDrawTerminator(entity) Then
                        Terminators.Add(entity.ObjectId)
                    End If
                End If
            End While
            sProperty = Nothing
            tr.Commit()
        Catch ex As Exception
            tr.Abort()
        Finally
            tr.Dispose()
        End Try
        Return Terminators
    End Function
    ''' <summary>
    ''' Walks every entity in model space and sorts it with SymbolProperty, using the four flags to
    ''' choose which kinds go into the result. Block references that pass IsValidSymbol are split
    ''' into ports and components. Polylines and arcs are checked against the connection and
    ''' envelope flags.
    ''' </summary>
    Public Shared Function SelectAllSymbols(acDoc As Document, Optional IncludeComponent As Boolean = True, Optional IncludePorts As Boolean = True, Optional IncludeEnvelope As Boolean = True, Optional IncludeHyDrawConnection As Boolean = True) As ObjectIdCollection
        Dim Symbols As New ObjectIdCollection
        Dim tr As Transaction = acDoc.Database.TransactionManager.StartTransaction
        Try
            Dim sProperty As New ObvaRia.SymbolProperty(acDoc)
            Dim symTable As BlockTable = tr.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
            Dim bt As BlockTableRecord = tr.GetObject(symTable(BlockTableRecord.ModelSpace), OpenMode.ForRead)
            Dim btEnum As BlockTableRecordEnumerator = bt.GetEnumerator()
            While btEnum.MoveNext
                Dim entity As DBObject = tr.GetObject(btEnum.Current, OpenMode.ForRead)
                If TypeOf entity Is BlockReference Then
                    ' Block references that fail IsValidSymbol are dropped whatever the flags say.
                    ' A valid symbol is counted as a port or as a component, never as both.
                    If sProperty.IsValidSymbol(entity) Then
                        If sProperty.IsPortSymbol(entity) Then
                            If IncludePorts Then Symbols.Add(entity.ObjectId) 'Ports
                        Else
                            If IncludeComponent Then Symbols.Add(entity.ObjectId) 'Component
                        End If
                    End If
                ElseIf TypeOf entity Is Polyline Then
                    If IncludeHyDrawConnection AndAlso sProperty.IsHyDrawConnector(entity) Then
                        Symbols.Add(entity.ObjectId) 'Connection Lines
                    End If
                    If IncludeEnvelope AndAlso sProperty.IsEnvelope(entity) Then Symbols.Add(entity.ObjectId) 'Envelope
                ElseIf TypeOf entity Is Arc Then
                    ' Arcs are not checked by SymbolProperty. With IncludeHyDrawConnection set,
                    ' every arc in model space is added.
                    If IncludeHyDrawConnection Then Symbols.Add(entity.ObjectId) 'Connection Lines
                End If
            End While
            sProperty = Nothing
            tr.Commit()
        Catch ex As Exception
            tr.Abort()
        Finally
            tr.Dispose()
        End Try
        Return Symbols
    End Function

    ''' <summary>
    ''' Tries the existing selection first through getActiveSelection. Its arguments are passed in a
    ''' different order from this method's own parameters: ports, connections, components, envelope.
    ''' The user is prompted only when that yields nothing. It returns Nothing if the user cancels,
    ''' otherwise a collection that may be empty.
    ''' </summary>
    Public Shared Function SelectSymbolsPortConnectionLinesWithActiveSelection(acDoc As Document, multiSelect As Boolean, Optional IncludeComponent As Boolean = True, Optional IncludePorts As Boolean = True, Optional IncludeHyDrawConnection As Boolean = True, Optional IncludeEnvelope As Boolean = True, Optional Prompt As String = "") As ObjectIdCollection
        Dim resMan As New VestLocalization.ResManager()
        Dim objId() As ObjectId
        Dim sProperty As New ObvaRia.SymbolProperty(acDoc)
        Dim result As ObjectIdCollection = getActiveSelection(IncludePorts, IncludeHyDrawConnection, IncludeComponent, IncludeEnvelope, acDoc, sProperty)
        Dim impliedIds() As ObjectId = Nothing

        If result.Count = 0 Then
            ' Moves keyboard focus to the drawing view before GetSelection is called.
            Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView()
            Dim pso As New PromptSelectionOptions()
            ' An empty Prompt selects a localized default message. That message depends only on
            ' IncludeHyDrawConnection, not on the other flags.
            If Prompt = "" Then
                If IncludeHyDrawConnection Then
                    pso.MessageForAdding = resMan.GetString("SelectSymbolsAndConnections")
                Else
                    pso.MessageForAdding = resMan.GetString("SelectSymbols")
                End If
            Else
                pso.MessageForAdding = Prompt
            End If

            ' With multiSelect False, SingleOnly ends the prompt after one pick. SinglePickInSpace
            ' also lets that single pick land on empty space.
            If Not multiSelect Then
                pso.SingleOnly = True
                pso.SinglePickInSpace = True
            End If

            Dim psr As PromptSelectionResult = acDoc.Editor.GetSelection(pso)
            If psr.Status = PromptStatus.OK Then
                Dim selectedSet As SelectionSet = psr.Value
                objId = selectedSet.GetObjectIds()
                ' Entities are opened read-only and only their ids are collected. If opening or
                ' classifying one throws, the transaction is aborted and the ids already added
                ' stay in result.
                Dim ta As Transaction = acDoc.Database.TransactionManager.StartTransaction()
                Try
                    For Each index In objId
                        Dim ent As Entity = ta.GetObject(index, OpenMode.ForRead)
                        If TypeOf ent Is BlockReference Then
                            If sProperty.IsValidSymbol(ent) Then
                                If sProperty.IsPortSymbol(ent) Then
                                    If IncludePorts Then result.Add(ent.ObjectId)
                                Else
                                    If IncludeComponent Then result.Add(ent.ObjectId)
                                End If
                            End If
                        ElseIf TypeOf ent Is Polyline Then
                            ' As in SelectAllSymbols, polylines here must pass IsHyDrawConnector
                            ' or IsEnvelope for their flag. A polyline that passes both tests with
                            ' both flags set is added twice.
                            If IncludeHyDrawConnection Then
                                If sProperty.IsHyDrawConnector(ent) Then
                                    result.Add(ent.ObjectId)
                                End If
                            End If
                            If IncludeEnvelope Then
                                If sProperty.IsEnvelope(ent) Then
                                    result.Add(ent.ObjectId)
                                End If
                            End If
                        ElseIf TypeOf ent Is Arc Then
                            If IncludeHyDrawConnection Then result.Add(ent.ObjectId)
                        End If

                    Next
                    ta.Commit()
                Catch ex As Exception
                    ta.Abort()
                Finally
                    ta.Dispose()
                End Try
                ' An empty result after an OK pick prints the localized InvalidSelection message.
                ' The empty collection is still returned, so callers must test Count as well as
                ' Nothing.
                If result.Count = 0 Then
                    acDoc.Editor.WriteMessage(resMan.GetString("InvalidSelection") + vbCrLf)
                End If
            ElseIf psr.Status = PromptStatus.Cancel Then
                Return Nothing
            End If
            ' impliedIds is never assigned, so Nothing is passed here. PostCommandPrompt then
            ' redisplays the command line prompt. Both run after an OK pick and after any
            ' non-cancel status, but not after Cancel.
            acDoc.Editor.SetImpliedSelection(impliedIds)
            Autodesk.AutoCAD.Internal.Utils.PostCommandPrompt()
        End If
        sProperty = Nothing
        resMan = Nothing
        Return result
    End Function
    ''' <summary>
    ''' Prompts directly, without looking at the current selection, and classifies the picked
    ''' entities with the same rules as the prompt branch of
    ''' SelectSymbolsPortConnectionLinesWithActiveSelection. The prompt and the classification share
    ''' one transaction. Cancel returns Nothing; other non-OK statuses return an empty collection.
    ''' </summary>
    Public Shared Function SelectSymbolsPortConnectionLines(acDoc As Document, Optional IncludeComponent As Boolean = True, Optional IncludePorts As Boolean = True, Optional IncludeHyDrawConnection As Boolean = True, Optional IncludeEnvelope As Boolean = True, Optional Prompt As String = "") As ObjectIdCollection
        Dim Symbols As New ObjectIdCollection
        Dim ta As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Dim resMan As New ResManager()
        Try
            Dim sProperty As New ObvaRia.SymbolProperty(acDoc)
            Dim pso As New PromptSelectionOptions()
            ' The default message is the same whatever the Include flags are.
            If Prompt = "" Then
                pso.MessageForAdding = resMan.GetString("SelectSymbolsAndConnections")
            Else
                pso.MessageForAdding = Prompt
            End If
            Dim psr As PromptSelectionResult = acDoc.Editor.GetSelection(pso)
            If psr.Status = PromptStatus.OK Then
                Dim selectedSet As SelectionSet = psr.Value
                Dim objId() As ObjectId = selectedSet.GetObjectIds()
                For Each index In objId
                    Dim ent As Entity = ta.GetObject(index, OpenMode.ForRead)
                    If TypeOf ent Is BlockReference Then
                        If sProperty.IsValidSymbol(ent) Then
                            If sProperty.IsPortSymbol(ent) Then
                                If IncludePorts Then Symbols.Add(ent.ObjectId)
                            Else
                                If IncludeComponent Then Symbols.Add(ent.ObjectId)
                            End If
                        End If
                    ElseIf TypeOf ent Is Polyline Then
                        If IncludeHyDrawConnection Then
                            If sProperty.IsHyDrawConnector(ent) Then
                                Symbols.Add(ent.ObjectId)
                            End If
                        End If
                        If IncludeEnvelope Then
                            If sProperty.IsEnvelope(ent) Then
                                Symbols.Add(ent.ObjectId)
                            End If
                        End If
                    ElseIf TypeOf ent Is Arc Then
                        If IncludeHyDrawConnection Then Symbols.Add(ent.ObjectId)
                    End If
                Next
                If Symbols.Count = 0 Then
                    acDoc.Editor.WriteMessage(resMan.GetString("InvalidSelection") + vbCrLf)
                End If
            ElseIf psr.Status = PromptStatus.Cancel Then
                ' Returning from inside Try still runs Finally, so the transaction is disposed
                ' without being committed.
                Return Nothing
            End If
            sProperty = Nothing
            ta.Commit()
        Catch ex As Exception
            ' Any exception aborts the transaction, and the ids collected before it are still
            ' returned.
            ta.Abort()
        Finally
            ta.Dispose()
        End Try
        resMan = Nothing
        Return Symbols
    End Function
    ''' <summary>
    ''' Asks the user to pick outlines. For each picked polyline that IsEnvelope accepts, everything
    ''' inside or crossing that outline's bounding box is gathered. The outline itself is never
    ''' added to the result.
    ''' </summary>
    Public Shared Function SelectSymbolsPortConnectionLinesFromEnvelope(oDoc As Document, Optional IncludeComponent As Boolean = True, Optional IncludePorts As Boolean = True, Optional IncludeHyDrawConnection As Boolean = True, Optional Prompt As String = "") As ObjectIdCollection
        Dim Symbols As New ObjectIdCollection
        Dim ta As Transaction = oDoc.Database.TransactionManager.StartTransaction()
        Dim resMan As New ResManager()
        Try
            Dim sProperty As New ObvaRia.SymbolProperty(oDoc)
            Dim pso As New PromptSelectionOptions()
            If Prompt = "" Then
                pso.MessageForAdding = resMan.GetString("SelectManifold")
            Else
                pso.MessageForAdding = Prompt
            End If
            Dim psr As PromptSelectionResult = oDoc.Editor.GetSelection(pso)
            If psr.Status = PromptStatus.OK Then
                Dim selectedSet As SelectionSet = psr.Value
                Dim objId() As ObjectId = Nothing
                objId = selectedSet.GetObjectIds()
                For Each index In objId
                    Dim ent As Entity = ta.GetObject(index, OpenMode.ForRead)

                    ' Non-polyline picks are ignored silently. Polylines that fail IsEnvelope
                    ' print the localized EntityisnotManifold message, and processing continues
                    ' with the next pick.
                    If TypeOf ent Is Polyline Then
                        If sProperty.IsEnvelope(ent) Then

                            ' GeometricExtents gives the WCS bounding box, so a rotated or
                            ' irregular outline is widened to its axis-aligned box. Extents of min
                            ' (2,3) and max (8,7) give the corners (2,3), (8,3), (8,7), (2,7), in
                            ' that order.
                            Dim pnt1 As Point3d = ent.GeometricExtents.MinPoint
                            Dim pnt2 As Point3d = ent.GeometricExtents.MaxPoint
                            Dim pnt3 As Point3d = New Point3d(pnt1.X, pnt2.Y, 0)
                            Dim pnt4 As Point3d = New Point3d(pnt2.X, pnt1.Y, 0)
                            pnt3 = TransformPointWCStoUCS(pnt3)
                            pnt4 = TransformPointWCStoUCS(pnt4)

                            Dim pnts As Point3dCollection
                            Dim pnts2d As Point2dCollection

                            Dim pnt11 As Point3d = New Point3d(pnt1.X, pnt1.Y, 0)
                            Dim pnt21 As Point3d = New Point3d(pnt2.X, pnt1.Y, 0)
                            Dim pnt31 As Point3d = New Point3d(pnt2.X, pnt2.Y, 0)
                            Dim pnt41 As Point3d = New Point3d(pnt1.X, pnt2.Y, 0)
                            ' Each corner is converted before selection, because
                            ' SelectCrossingPolygon expects UCS points.
                            pnt11 = TransformPointWCStoUCS(pnt11)
                            pnt21 = TransformPointWCStoUCS(pnt21)
                            pnt31 = TransformPointWCStoUCS(pnt31)
                            pnt41 = TransformPointWCStoUCS(pnt41)
                            pnts = New Point3dCollection
                            pnts.Add(pnt11)
                            pnts.Add(pnt21)
                            pnts.Add(pnt31)
                            pnts.Add(pnt41)

                            ' This call passes no filter, so every entity touching the box is
                            ' returned. Classification happens in the loop below.
                            Dim psr2 As PromptSelectionResult = oDoc.Editor.SelectCrossingPolygon(pnts)
                            If psr2.Status = PromptStatus.OK Then
                                Dim selectedSet2 As SelectionSet = psr2.Value
                                Dim objId2() As ObjectId = selectedSet2.GetObjectIds()
                                For Each index2 In objId2
                                    Dim ent2 As Entity = ta.GetObject(index2, OpenMode.ForRead)
                                    ' Envelope polylines found inside the box are not collected
                                    ' here, because only IsHyDrawConnector polylines are checked.
                                    ' Overlapping outlines can produce the same id more than once.
                                    If TypeOf ent2 Is BlockReference Then
                                        If sProperty.IsValidSymbol(ent2) Then
                                            If sProperty.IsPortSymbol(ent2) Then
                                                If IncludePorts Then Symbols.Add(ent2.ObjectId)
                                            Else
                                                If IncludeComponent Then Symbols.Add(ent2.ObjectId)
                                            End If
                                        End If
                                    ElseIf TypeOf ent2 Is Polyline Then
                                        If IncludeHyDrawConnection Then
                                            If sProperty.IsHyDrawConnector(ent2) Then
                                                Symbols.Add(ent2.ObjectId)
                                            End If
                                        End If
                                    ElseIf TypeOf ent2 Is Arc Then
                                        If IncludeHyDrawConnection Then Symbols.Add(ent2.ObjectId)
                                    End If
                                Next
                            ElseIf psr2.Status = PromptStatus.Cancel Then
                                ' A Cancel during this inner selection returns Nothing, discarding
                                ' any ids gathered from earlier outlines.
                                Return Nothing
                            End If
                        Else
                            oDoc.Editor.WriteMessage(resMan.GetString("EntityisnotManifold") + vbCrLf)
                        End If
                    End If
                Next


                ' The InvalidSelection message also appears when none of the picks was a valid
                ' outline.
                If Symbols.Count = 0 Then
                    oDoc.Editor.WriteMessage(resMan.GetString("InvalidSelection") + vbCrLf)
                End If
            ElseIf psr.Status = PromptStatus.Cancel Then
                Return Nothing
            End If
            sProperty = Nothing
            ta.Commit()
        Catch ex As Exception
            ta.Abort()
        Finally
            ta.Dispose()
        End Try
        resMan = Nothing
        Return Symbols
    End Function
    ''' <summary>
    ''' Builds a closed four-vertex rectangle from two opposite corners, counter-clockwise when
    ''' minpt is lower-left. Z values are ignored. For minpt (0,0) and maxpt (10,5), the vertices
    ''' are (0,0), (10,0), (10,5), (0,5). The polyline is not added to any database, so the caller
    ''' must append it or dispose of it.
    ''' </summary>
    Public Shared Function CreatePolyline(minpt As Point3d, maxpt As Point3d)
        ' The names are misleading: maxptY is the lower-right corner (max X, min Y), and minptY is
        ' the upper-left corner (min X, max Y).
        Dim maxptY As Point3d = New Point3d(maxpt.X, minpt.Y, 0)
        Dim minptY As Point3d = New Point3d(minpt.X, maxpt.Y, 0)
        Dim poly As New Polyline
        ' SetDatabaseDefaults applies the working database's current layer, color and similar
        ' properties, before any vertices are added.
        poly.SetDatabaseDefaults()
        poly.AddVertexAt(0, New Point2d(minpt.X, minpt.Y), 0.0, 0.0, 0.0)
        poly.AddVertexAt(1, New Point2d(maxptY.X, maxptY.Y), 0.0, 0.0, 0.0)
        poly.AddVertexAt(2, New Point2d(maxpt.X, maxpt.Y), 0.0, 0.0, 0.0)
        poly.AddVertexAt(3, New Point2d(minptY.X, minptY.Y), 0.0, 0.0, 0.0)
        poly.Closed = True
        Return poly
    End Function
    ''' <summary>
    ''' Runs the five-argument SelectSymbols with the localized SelectSymbols prompt and True as its
    ''' last argument. GetItemIDIncluded is then asked to set UseItemID, but only when the selection
    ''' returned True. Otherwise UseItemID keeps the value the caller passed in.
    ''' </summary>
    Public Shared Function SelectSymbolsAndUseItemID(acDoc As Document, ByRef ObjIdCollection As ObjectIdCollection, ByRef UseItemID As Boolean, Optional IncludePorts As Boolean = True) As Boolean
        Dim res As New VestLocalization.ResManager
        Dim msg As String = res.GetString("SelectSymbols")
        Dim retbool As Boolean = SelectSymbols(acDoc, ObjIdCollection, msg, IncludePorts, True)
        If retbool Then
            GetItemIDIncluded(acDoc, UseItemID)
        End If
        res = Nothing
        Return retbool
    End Function
    ''' <summary>
    ''' Overload that supplies the localized SelectSymbols message and True as the last argument,
    ''' then returns the five-argument overload's result. ObjIdCollection is passed on ByRef, so
    ''' that overload can replace the caller's collection.
    ''' </summary>
    Public Shared Function SelectSymbols(acDoc As Document, ByRef ObjIdCollection As ObjectIdCollection, Optional IncludePorts As Boolean = True) As Boolean
        Dim resman As New VestLocalization.ResManager()
        Dim msg As String = resman.GetString("SelectSymbols")
        resman = Nothing
        Return SelectSymbols(acDoc, ObjIdCollection, msg, IncludePorts, True)
    End Function
End Class
End Namespace
