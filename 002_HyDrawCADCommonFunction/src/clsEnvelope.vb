Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD.DatabaseServices
Imports System.Text
Imports Autodesk.AutoCAD.Internal
Imports System.Collections.Generic
Imports System.Xml
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD
Imports ObvaRia.ModifySymbol
Imports ObvaRia
Imports ObvaRia.HvIsometricSymbolCollection
Imports VestLocalization
Namespace Global.HyDrawCAD_CommonFunction

''' <summary>
''' Loads with the add-in: registers a draw overrule and a grip overrule on polylines that carry
''' envelope xdata, and keeps a shared SymbolProperty in step with whichever document is current.
''' </summary>
Public Class ClsEnvelope : Implements Autodesk.AutoCAD.Runtime.IExtensionApplication
    Private oResManager As New ResManager
    Private acDocument As Document
    ''' <summary>
    ''' Draw overrule that replaces an envelope polyline's graphics with segments that leave gaps
    ''' where attached port symbols cross its edges.
    ''' </summary>
    Private myEnvDrawOverrule As EnvelopeDrawOverrule
    Private myEnvGripOverrule As EnvelopeGripOverrule
    ''' <summary>
    ''' Shared across all documents and rebuilt whenever a document becomes current, so it always
    ''' belongs to the active drawing rather than the one loaded first.
    ''' </summary>
    Private Shared objsymbolproperty As SymbolProperty = Nothing
    ''' <summary>
    ''' Xdata application name that marks a polyline as an envelope. The overrule filters, the
    ''' selection filter and the extension-dictionary lookup all rely on this exact name.
    ''' </summary>
    Public Const ConXdataAppName As String = "VESTHyDrawEnv"
    ''' <summary>
    ''' Runs once when the assembly loads, possibly before any document is open, which is why the
    ''' active document is checked before it is used.
    ''' </summary>
    Public Sub Initialize() Implements Autodesk.AutoCAD.Runtime.IExtensionApplication.Initialize
        If Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument IsNot Nothing Then
            acDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            ' The push is immediately followed by a pop, so the database-modified state is saved
            ' and restored and touching the document here does not mark it as changed.
            acDocument.PushDbmod()
            acDocument.PopDbmod()
        End If
        myEnvDrawOverrule = New EnvelopeDrawOverrule
        ' With the xdata filter set, only polylines carrying ConXdataAppName xdata reach
        ' WorldDraw; every other polyline is drawn as usual.
        myEnvDrawOverrule.SetXDataFilter(ConXdataAppName)
        ' The last argument is False, so this overrule is added to the polyline class's list
        ' rather than placed ahead of the overrules already registered.
        Overrule.AddOverrule(RXObject.GetClass(GetType(Polyline)), myEnvDrawOverrule, False)
        myEnvGripOverrule = New EnvelopeGripOverrule
        myEnvGripOverrule.SetXDataFilter(ConXdataAppName)
        Overrule.AddOverrule(RXObject.GetClass(GetType(Polyline)), myEnvGripOverrule, False)

        ' Overruling is a global switch. Without it neither overrule is ever called, even though
        ' both are registered.
        Overrule.Overruling = True
        ' Keeps objsymbolproperty tied to the active document, because WorldDraw and port lookups
        ' can run for any open drawing.
        AddHandler Application.DocumentManager.DocumentBecameCurrent, AddressOf DocsManager_BecameCurrent
        objsymbolproperty = New SymbolProperty(acDocument)

    End Sub
    ''' <summary>
    ''' Undoes Initialize in the same order. Any failure is swallowed so unloading cannot raise into
    ''' the host.
    ''' </summary>
    Public Sub Terminate() Implements Autodesk.AutoCAD.Runtime.IExtensionApplication.Terminate
        Try
            Overrule.RemoveOverrule(RXObject.GetClass(GetType(Polyline)), myEnvDrawOverrule)
            Overrule.RemoveOverrule(RXObject.GetClass(GetType(Polyline)), myEnvGripOverrule)
            Overrule.Overruling = False
            ' Disposed only after removal, so the host no longer holds a reference to a disposed
            ' overrule.
            myEnvDrawOverrule.Dispose()
            myEnvGripOverrule.Dispose()
            RemoveHandler Application.DocumentManager.DocumentBecameCurrent, AddressOf DocsManager_BecameCurrent
            objsymbolproperty = Nothing
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Documents with no Document object are ignored, so the previous SymbolProperty stays in
    ''' place.
    ''' </summary>
    Private Sub DocsManager_BecameCurrent(sender As Object, e As DocumentCollectionEventArgs)
        If e.Document Is Nothing Then
            Exit Sub
        End If
        acDocument = e.Document
        objsymbolproperty = New SymbolProperty(acDocument)

    End Sub

    ''' <summary>
    ''' Forces every envelope in the active drawing to be redrawn, so gaps for ports that moved,
    ''' were added or were removed are recalculated. Envelopes nested inside subsystem blocks are
    ''' reached by marking their block reference instead.
    ''' </summary>
    Public Shared Sub RegenerateEnvelopes()
        Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        If acDoc Is Nothing Then
            Exit Sub
        End If
        ' An OpenCloseTransaction is used so that UpgradeOpen and DowngradeOpen work directly on
        ' each object as it is visited.
        Using acTrans As OpenCloseTransaction = acDoc.Database.TransactionManager.StartOpenCloseTransaction()
            Try
                Dim EnvIds() As ObjectId
                ' Group code -4 with "<or" and "or>" brackets the two 1001 (xdata application
                ' name) tests, so SelectAll returns entities carrying either the general symbol
                ' xdata or the envelope xdata.
                Dim FilterValues(3) As TypedValue
                FilterValues.SetValue(New TypedValue(-4, "<or"), 0)
                FilterValues.SetValue(New TypedValue(1001, "VESTHyDraw"), 1)
                FilterValues.SetValue(New TypedValue(1001, ConXdataAppName), 2)
                FilterValues.SetValue(New TypedValue(-4, "or>"), 3)
                Dim SelFilter As New SelectionFilter(FilterValues)
                Dim SymProperty As New SymbolProperty(acDoc)
                ' SelectAll searches the whole drawing without prompting. Any status other than
                ' OK, including nothing being found, skips the loop and commits an empty
                ' transaction.
                Dim SelResult As PromptSelectionResult = acDoc.Editor.SelectAll(SelFilter)
                Dim SelSet As SelectionSet = SelResult.Value
                If SelResult.Status = PromptStatus.OK Then
                    SelSet = SelResult.Value
                    If SelSet IsNot Nothing Then
                        EnvIds = SelSet.GetObjectIds()
                        For Each EnvId As ObjectId In EnvIds
                            ' Each entity is opened for read and only upgraded when it needs
                            ' marking, which keeps write opens short.
                            Dim oEnt As Entity = acTrans.GetObject(EnvId, OpenMode.ForRead)
                            If SymProperty.IsEnvelope(oEnt) Then
                                oEnt.UpgradeOpen()
                                ' RecordGraphicsModified(True) queues a redraw, which sends the
                                ' envelope back through EnvelopeDrawOverrule.WorldDraw.
                                oEnt.RecordGraphicsModified(True)
                                oEnt.DowngradeOpen()
                            ElseIf SymProperty.IsValidSubSystem(oEnt) Then
                                ' A subsystem is a block reference. Its block definition is
                                ' scanned for envelope polylines.
                                Dim oBlkRef As BlockReference = CType(oEnt, BlockReference)
                                Dim oBlkTablRecrd As BlockTableRecord = acTrans.GetObject(oBlkRef.BlockTableRecord, OpenMode.ForRead)
                                Dim iterBlock As BlockTableRecordEnumerator = oBlkTablRecrd.GetEnumerator()
                                While iterBlock.MoveNext()
                                    Dim oChildEnt As Entity = acTrans.GetObject(iterBlock.Current, OpenMode.ForRead)
                                    If SymProperty.IsEnvelope(oChildEnt) Then
                                        ' The outer block reference is the one marked, not the
                                        ' child, because the reference is what is displayed. It is
                                        ' marked once for each envelope found inside it.
                                        oEnt.UpgradeOpen()
                                        oEnt.RecordGraphicsModified(True)
                                        oEnt.DowngradeOpen()
                                    End If
                                End While
                            End If
                        Next
                    End If
                End If
                acTrans.Commit()
            Catch
                ' Any failure, such as an entity that cannot be upgraded, abandons the whole pass.
                acTrans.Abort()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Inside WorldDraw each polyline edge is treated as a line segment. The edge is clipped
    ''' against the bounding box of every port linked to the envelope, and only the stretches
    ''' between those clip points are drawn.
    ''' </summary>
    Friend Class EnvelopeDrawOverrule : Inherits Autodesk.AutoCAD.GraphicsInterface.DrawableOverrule
        Public Const strXDataAppName As String = "VESTHyDraw"
        Public Const EnvXdataAppName As String = "VESTHyDrawEnv"
        ''' <summary>
        ''' Set for each edge before it is used; True sorts the clip points by X and False sorts
        ''' them by Y.
        ''' </summary>
        Private PortOnHorzLine As Boolean = True
        ''' <summary>
        ''' Returns True when it draws the edges itself, which stops the standard polyline graphics.
        ''' It falls back to the base drawing when there is no document, the object is not a
        ''' database-resident polyline, no ports are found, or anything throws.
        ''' </summary>
        Public Overrides Function WorldDraw(drawable As Autodesk.AutoCAD.GraphicsInterface.Drawable, wd As Autodesk.AutoCAD.GraphicsInterface.WorldDraw) As Boolean
            If Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument Is Nothing Then
                Return MyBase.WorldDraw(drawable, wd)
            End If
            If Not TypeOf (drawable) Is Polyline Then
                Return MyBase.WorldDraw(drawable, wd)
            End If
            ' A polyline that is not yet in a database, such as a preview copy, has a null Id and
            ' cannot be matched to ports by handle.
            If drawable.Id.IsNull Then
                Return MyBase.WorldDraw(drawable, wd)
            End If
            Try


                Dim oPoly As Polyline = CType(drawable, Polyline)
                Dim oDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.GetDocument(oPoly.Database)

                ' Edge points are in the polyline's model space. This transform maps them to world
                ' space, which differs from model space when the envelope is drawn as part of a
                ' block.
                Dim mW2S As Matrix3d = wd.Geometry.ModelToWorldTransform
                Dim ptStPlineWCS As Point3d, ptEndPlineWCS As Point3d
                Dim lnPlineWCS As Line
                Dim CollPortId As ObjectIdCollection
                Dim IntPointCol As Point3dCollection

                ' A non-null long transaction means an in-place reference edit is running. The
                ' polyline being drawn is then a working copy, so its ports are looked up through
                ' the matching entity in the origin block.
                Dim lTran As ObjectId = Application.LongTransactionManager.CurrentLongTransactionFor(oDoc)
                If lTran <> ObjectId.Null Then
                    Dim SelectedEntity As Entity = ReadChildDataUsingParentOrigin(oPoly, oDoc)
                    CollPortId = SelectPortsAttachedWithEnvelope(oDoc, SelectedEntity)
                Else
                    ' Outside reference edits, ports are matched both by the envelope's current
                    ' handle and by the handle stored in its own xdata.
                    Dim OldHandle As String = oEntOriginalHandle(oPoly)
                    CollPortId = SelectPortsAttachedWithEnvelope(oDoc, oPoly, OldHandle)
                End If
                ' With no attached ports there is nothing to cut, so the outline draws normally.
                If CollPortId.Count = 0 Then
                    Return MyBase.WorldDraw(drawable, wd)
                End If
                ' When i is the last vertex, the edge runs back to vertex 0, so the closing edge
                ' is always drawn whatever the polyline's Closed flag is. Bulges are ignored, and
                ' every edge is treated as straight.
                For i As Integer = 0 To oPoly.NumberOfVertices - 1
                    If oPoly.NumberOfVertices > i + 1 Then
                        lnPlineWCS = New Line(oPoly.GetPoint3dAt(i), oPoly.GetPoint3dAt(i + 1))
                    Else
                        lnPlineWCS = New Line(oPoly.GetPoint3dAt(i), oPoly.GetPoint3dAt(0))
                    End If
                    ' Lines drawn through wd take the subentity colour, so each one is given the
                    ' polyline's own colour index.
                    wd.SubEntityTraits.Color = oPoly.ColorIndex
                    Dim PlineDir As Vector3d = lnPlineWCS.StartPoint.GetVectorTo(lnPlineWCS.EndPoint).GetNormal()
                    Dim NormalCheck As Boolean = False
                    If PlineDir.IsParallelTo(Vector3d.XAxis) = False And PlineDir.IsParallelTo(Vector3d.YAxis) = False Then
                        NormalCheck = True
                    End If
                    IntPointCol = New Point3dCollection
                    ' Fills IntPointCol with an even number of clip points for this edge only; the
                    ' collection is recreated for every edge.
                    GetPortEnvelopeIntersectionPt(oDoc, lnPlineWCS, IntPointCol, CollPortId)
                    ptStPlineWCS = lnPlineWCS.StartPoint.TransformBy(mW2S)
                    ptEndPlineWCS = lnPlineWCS.EndPoint.TransformBy(mW2S)
                    ' Example of a horizontal edge from (0,0) to (10,0) with a port box spanning x
                    ' 4 to 6: the list becomes 0, 4, 6, 10, which draws 0 to 4 and 6 to 10 and
                    ' leaves a gap over the port.
                    If IntPointCol.Count > 0 Then
                        Dim CollptPlineWCS = New Point3dCollection
                        CollptPlineWCS.Add(ptStPlineWCS)
                        For Each MyPt As Point3d In IntPointCol
                            CollptPlineWCS.Add(MyPt.TransformBy(mW2S))
                        Next
                        CollptPlineWCS.Add(ptEndPlineWCS)
                        ' If the start and end X values differ by less than 0.01, the edge is
                        ' treated as vertical and sorted by Y. Every other edge, diagonals
                        ' included, is sorted by X.
                        If Math.Abs(ptStPlineWCS.X - ptEndPlineWCS.X) < 0.01 Then
                            PortOnHorzLine = False
                        Else
                            PortOnHorzLine = True
                        End If
                        SortPoints(CollptPlineWCS, PortOnHorzLine)
                        ' Pairing k with k+1 is safe because the clip points are always even in
                        ' number, and the start and end points add two more.
                        For k As Integer = 0 To CollptPlineWCS.Count - 1 Step 2
                            ptStPlineWCS = CollptPlineWCS(k)
                            ptEndPlineWCS = CollptPlineWCS(k + 1)
                            ' In the block editor every non-degenerate pair is drawn. Elsewhere,
                            ' pairs that touch the world origin are also skipped.
                            If Autodesk.AutoCAD.Internal.AcAeUtilities.IsInBlockEditor Then
                                ' Equal pairs come from padding points that duplicate an edge end,
                                ' and they are dropped.
                                If ptStPlineWCS.IsEqualTo(ptEndPlineWCS) = False Then
                                    wd.Geometry.WorldLine(ptStPlineWCS, ptEndPlineWCS)
                                End If
                            Else
                                If ptStPlineWCS.IsEqualTo(ptEndPlineWCS) = False And ptStPlineWCS.IsEqualTo(Point3d.Origin) = False And ptEndPlineWCS.IsEqualTo(Point3d.Origin) = False Then
                                    wd.Geometry.WorldLine(ptStPlineWCS, ptEndPlineWCS)
                                End If
                            End If
                        Next

                    Else
                        ' Edges that no port crosses are drawn whole.
                        wd.Geometry.WorldLine(ptStPlineWCS, ptEndPlineWCS)
                    End If
                    lnPlineWCS.Dispose()
                Next
                ' Returning True tells the host the overrule has fully drawn the entity.
                Return True
            Catch
                Return MyBase.WorldDraw(drawable, wd)
            End Try

        End Function
        ''' <summary>
        ''' Reads the SymbolID that the entity stores as XML in binary (1004) chunks of its
        ''' ComponentHandleStr xdata. It returns the value from the first chunk that parses, or an
        ''' empty string when there is no xdata or no chunk parses.
        ''' </summary>
        Private Function oEntOriginalHandle(ByVal oEnt As Entity)
            Try
                Dim oXData As ResultBuffer = oEnt.GetXDataForApplication("ComponentHandleStr")
                If oXData IsNot Nothing Then
                    For Each oTypedValue As TypedValue In oXData

                        Try
                            If oTypedValue.TypeCode = 1004 Then
                                Dim XmlStr As String = ByteArrayToStr(oTypedValue.Value)
                                Dim xdoc As XDocument = XDocument.Parse(XmlStr)
                                ' ElementAtOrDefault returns Nothing when there is no SymbolID
                                ' element. The resulting exception is caught, and the next chunk
                                ' is tried.
                                Return xdoc.Descendants("SymbolID").ElementAtOrDefault(0).Value
                            End If
                        Catch ex As System.Exception
                        End Try
                    Next
                End If
            Catch
            End Try
            Return String.Empty
        End Function
        ''' <summary>
        ''' During a reference edit, finds the entity in the long transaction's origin block whose
        ''' stored SymbolID equals that of SelectedEntity. It returns Nothing when there is no match
        ''' or when no long transaction is active.
        ''' </summary>
        Private Function ReadChildDataUsingParentOrigin(ByVal SelectedEntity As Entity, ByVal acDoc As Document) As Entity
            Dim oEntity As Entity = Nothing

            Dim lTran As ObjectId = Application.LongTransactionManager.CurrentLongTransactionFor(acDoc)
            ' The document is locked because the long transaction object is opened for write
            ' below, which WorldDraw cannot otherwise do.
            Using acDoc.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
                Using oTrans As OpenCloseTransaction = acDoc.Database.TransactionManager.StartOpenCloseTransaction
                    Try
                        If lTran <> ObjectId.Null Then
                            Dim longTran As LongTransaction = CType(oTrans.GetObject(lTran, OpenMode.ForWrite, False), LongTransaction)

                            ' OriginBlock is the block definition the reference edit started from,
                            ' so its entities hold the original symbol data.
                            Dim blockId As ObjectId = longTran.OriginBlock
                            Dim blockTbleRecord As BlockTableRecord = oTrans.GetObject(blockId, OpenMode.ForRead, False)
                            Dim blockTbleRecordIter As BlockTableRecordEnumerator = blockTbleRecord.GetEnumerator()
                            While blockTbleRecordIter.MoveNext()
                                Dim blockTbleRecordItem As Autodesk.AutoCAD.DatabaseServices.Entity = oTrans.GetObject(blockTbleRecordIter.Current, OpenMode.ForRead)

                                ' Only symbols, envelopes and connector polylines are compared,
                                ' because only they carry the SymbolID xdata.
                                If Me.IsValidSymbol(blockTbleRecordItem, acDoc) Or Me.IsHyDrawConnector(blockTbleRecordItem) Then
                                    Dim ChildEntityOriginalHandle As String = oEntOriginalHandle(blockTbleRecordItem)
                                    Dim SelectedEntityOriginalHandle As String = oEntOriginalHandle(SelectedEntity)
                                    ' The first match wins. Two entities with the same SymbolID,
                                    ' including two with none stored (both empty), resolve to
                                    ' whichever comes first.
                                    If ChildEntityOriginalHandle = SelectedEntityOriginalHandle Then
                                        oEntity = blockTbleRecordItem
                                        Exit While
                                    End If
                                End If
                            End While


                        End If
                        oTrans.Commit()
                    Catch
                        oTrans.Abort()
                    End Try
                End Using
            End Using
            ' A Nothing result makes the later port lookup throw inside its Try, which yields no
            ' ports, so the copy draws as a plain outline.
            Return oEntity
        End Function

        ''' <summary>
        ''' True for envelopes and for any entity whose stored ComponentType is non-blank. It
        ''' returns False on any error.
        ''' </summary>
        Public Function IsValidSymbol(oEntity As Entity, acDoc As Document) As Boolean
            Try
                If IsEnvelope(oEntity) Then
                    Return True
                End If
                Dim Mytag As String = GetPropertyStoredInXData(oEntity, acDoc)
                If Not Mytag.Trim = String.Empty Then
                    Return True
                End If
                Return False
            Catch
                Return False
            End Try
        End Function
        ''' <summary>
        ''' True only for polylines carrying strXDataAppName xdata. The second type test always
        ''' passes once the first has been passed.
        ''' </summary>
        Public Function IsHyDrawConnector(oEntity As Entity) As Boolean
            If TypeOf (oEntity) IsNot Polyline Then
                Return False
            End If
            Try
                If TypeOf (oEntity) Is Polyline Then
                    Dim XData As ResultBuffer = oEntity.GetXDataForApplication(strXDataAppName)
                    If XData Is Nothing Then
                        Return False
                    End If
                    Return True
                Else
                    Return False
                End If
            Catch
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Collects the block references whose EnvelopeData xdata names this envelope. Envelopes in
        ''' model space search all of model space, and others search the block that owns them. It
        ''' returns an empty collection while a copy-type command is running or on any error.
        ''' </summary>
        Private Function SelectPortsAttachedWithEnvelope(ByVal acDoc As Document, ENV As Entity, Optional EnvOrigHAND As String = "") As ObjectIdCollection
            Dim ObjectIdColl As New ObjectIdCollection
            Using trans As OpenCloseTransaction = acDoc.Database.TransactionManager.StartOpenCloseTransaction()
                Try
                    ' Any command whose name contains "copy" skips the search. Envelopes then draw
                    ' without gaps during copy previews.
                    If Not acDoc.CommandInProgress.ToString.ToLowerInvariant.Contains("copy") Then
                        If objsymbolproperty Is Nothing Then
                            objsymbolproperty = New SymbolProperty(acDoc)
                        End If

                        ' BlockName of an entity in model space reads "*Model_Space". Both sides
                        ' are lowercased, so the comparison ignores case.
                        If ENV.BlockName.ToString.ToLowerInvariant.Equals("*Model_Space".ToLowerInvariant) Then
                            Dim oBlkTabl As BlockTable = trans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
                            Dim oBlkTablRecrd As BlockTableRecord = trans.GetObject(oBlkTabl(BlockTableRecord.ModelSpace), OpenMode.ForRead)
                            Dim oTragContr As Entity
                            Dim iterBlock As BlockTableRecordEnumerator = oBlkTablRecrd.GetEnumerator()
                            ' A failed open leaves oTragContr as it was for the previous item, so
                            ' that item is tested again rather than the failing one.
                            While iterBlock.MoveNext()
                                Try
                                    oTragContr = trans.GetObject(iterBlock.Current, OpenMode.ForRead)
                                Catch ex As System.Exception
                                End Try
                                If oTragContr IsNot Nothing Then
                                    If TypeOf (oTragContr) Is BlockReference Then
                                        GetPortInformation(acDoc, oTragContr, ENV.ObjectId.Handle, ObjectIdColl, EnvOrigHAND)
                                    End If
                                End If

                            End While
                        Else
                            Try
                                Dim oBlkTablRecrd As BlockTableRecord = trans.GetObject(ENV.BlockId, OpenMode.ForRead)
                                Dim iterBlock As BlockTableRecordEnumerator = oBlkTablRecrd.GetEnumerator()
                                While iterBlock.MoveNext()
                                    ' Checking the DXF class name first avoids opening entities
                                    ' that are not block references.
                                    If iterBlock.Current.ObjectClass.DxfName.ToUpperInvariant.Equals("INSERT") Then
                                        Dim oTragContr As Entity = trans.GetObject(iterBlock.Current, OpenMode.ForRead)
                                        GetPortInformation(acDoc, oTragContr, ENV.ObjectId.Handle, ObjectIdColl, EnvOrigHAND)
                                    End If
                                End While
                            Catch ex As System.Exception
                            End Try
                        End If
                    End If
                    trans.Commit()
                Catch
                    trans.Abort()
                End Try

            End Using

            Return ObjectIdColl
        End Function
        ''' <summary>
        ''' Adds oBlk to ObjIdColl when it is a port whose EnvelopeData xdata holds a string (1000)
        ''' entry equal to the envelope's handle value or to EnvhandleInEnv. A port is added once
        ''' for each matching entry.
        ''' </summary>
        Private Sub GetPortInformation(acDoc As Document, oBlk As Entity, EnvHandle As Handle, ByRef ObjIdColl As ObjectIdCollection, EnvhandleInEnv As String)
            Try
                Dim strEnvXDataAppName As String = "EnvelopeData"
                Dim EnvelopeXdata As ResultBuffer
                If IsPortSymbol(oBlk, acDoc) Then
                    EnvelopeXdata = oBlk.GetXDataForApplication(strEnvXDataAppName)
                    If EnvelopeXdata IsNot Nothing Then
                        For Each oTypedValue As TypedValue In EnvelopeXdata
                            If (oTypedValue.TypeCode = 1000) Then
                                If oTypedValue.Value.ToString = EnvHandle.Value Or (oTypedValue.Value.ToString = EnvhandleInEnv) Then
                                    ObjIdColl.Add(oBlk.ObjectId)
                                End If
                            End If
                        Next
                    End If
                End If
            Catch
            End Try

        End Sub

        ''' <summary>
        ''' Compares the stored ComponentType with PORT ignoring case. Unreadable or missing data
        ''' counts as not a port.
        ''' </summary>
        Public Function IsPortSymbol(ByVal oEntity As Entity, acDoc As Document) As Boolean
            Try
                Dim Mytag As String = GetPropertyStoredInXData(oEntity, acDoc)
                If Mytag.ToUpperInvariant = "PORT" Then
                    Return True
                End If
                Return False
            Catch ex As System.Exception
                Return False
            End Try
        End Function


        ''' <summary>
        ''' Appends to AvailablePorts the points where acLine crosses the best-fit extents box of
        ''' each port in PortColl. It then pads the list to an even count so WorldDraw can pair the
        ''' points into drawn segments.
        ''' </summary>
        Private Sub GetPortEnvelopeIntersectionPt(ByVal acDoc As Document, ByVal acLine As Line, ByRef AvailablePorts As Point3dCollection, ByRef PortColl As ObjectIdCollection)
            If PortColl IsNot Nothing Then
                If PortColl.Count > 0 Then
                    Dim PortId As ObjectId, acBlockRef As BlockReference
                    Dim pointColl As Point3dCollection
                    Using acTrans As OpenCloseTransaction = acDoc.Database.TransactionManager.StartOpenCloseTransaction
                        Try
                            For Each PortId In PortColl
                                pointColl = New Point3dCollection
                                acBlockRef = acTrans.GetObject(PortId, OpenMode.ForRead)
                                ' GeometryExtentsBestFit is axis-aligned in the block reference's
                                ' coordinates, so a rotated port is represented by its enclosing
                                ' box rather than its true outline.
                                Dim GmaxP As Point3d = acBlockRef.GeometryExtentsBestFit().MaxPoint()
                                Dim GminP As Point3d = acBlockRef.GeometryExtentsBestFit().MinPoint()
                                CheckIntersection(acLine, GmaxP, GminP, pointColl)
                                acBlockRef.Dispose()
                                If pointColl.Count > 0 Then
                                    For Each EnvIntersectPt As Point3d In pointColl
                                        AvailablePorts.Add(EnvIntersectPt)
                                    Next
                                End If
                            Next
                            ' An odd count means a port box covers one end of the edge. Example:
                            ' edge (0,0) to (10,0) with a box spanning x 8 to 12 gives only 8,
                            ' which is nearer the end, so 10 is added. After sorting the list is
                            ' 0, 8, 10, 10, and the gap runs from 8 to the end.
                            If AvailablePorts.Count Mod 2 > 0 Then
                                ' Only the first clip point decides which end is used, so with
                                ' several ports the padding goes to the end that is farther from
                                ' the first port found.
                                If AvailablePorts(0).DistanceTo(acLine.StartPoint) > AvailablePorts(0).DistanceTo(acLine.EndPoint) Then
                                    AvailablePorts.Add(acLine.EndPoint)
                                Else
                                    AvailablePorts.Add(acLine.StartPoint)
                                End If
                            End If
                            acTrans.Commit()
                        Catch
                            acTrans.Abort()
                        End Try
                    End Using
                End If
            End If
        End Sub
        ''' <summary>
        ''' Clips acLine against the rectangle from GminP to GmaxP by testing it against each of the
        ''' rectangle's four sides. The bounding-box test first rejects lines that cannot reach the
        ''' rectangle.
        ''' </summary>
        Private Sub CheckIntersection(ByVal acLine As Line, ByVal GmaxP As Point3d, ByVal GminP As Point3d, ByRef AvailablePorts As Point3dCollection)
            Try
                If CanLineIntersectWith(GmaxP, GminP, acLine.GeometricExtents.MaxPoint, acLine.GeometricExtents.MinPoint) Then
                    ' The temporary polyline only provides the rectangle's corners in order.
                    ' Vertex 4 repeats vertex 0 so the loop below sees the closing side.
                    Using polyline1 As New Polyline
                    polyline1.AddVertexAt(0, New Point2d(GminP.X, GminP.Y), 0, 0, 0)
                    polyline1.AddVertexAt(1, New Point2d(GmaxP.X, GminP.Y), 0, 0, 0)
                    polyline1.AddVertexAt(2, New Point2d(GmaxP.X, GmaxP.Y), 0, 0, 0)
                    polyline1.AddVertexAt(3, New Point2d(GminP.X, GmaxP.Y), 0, 0, 0)
                    polyline1.AddVertexAt(4, New Point2d(GminP.X, GminP.Y), 0, 0, 0)
                    Dim point1CStart As Point3d, point2CEnd As Point3d
                    For k As Integer = 0 To polyline1.NumberOfVertices - 2
                        point1CStart = polyline1.GetPoint3dAt(k)
                        point2CEnd = polyline1.GetPoint3dAt(k + 1)
                        IntersectWith_seg(acLine.StartPoint, acLine.EndPoint, point1CStart, point2CEnd, AvailablePorts)
                    Next
                    End Using
                End If
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Intersects two 2D segments. It records the crossing point once in oPointColl and returns
        ''' True when both parameters lie in 0 to 1, and returns False for parallel or collinear
        ''' segments and on error. Z values are ignored, and the point is stored at Z 0.
        ''' </summary>
        Private Function IntersectWith_seg(ByVal oPolyLine1StPt As Point3d, ByVal oPolyLine1EndPt As Point3d, ByVal oPolyLine2StPt As Point3d, ByVal oPolyLine2EndPt As Point3d, ByRef oPointColl As Point3dCollection) As Boolean
            Try
                Dim x1 As Double = oPolyLine1StPt.X
                Dim y1 As Double = oPolyLine1StPt.Y
                Dim x2 As Double = oPolyLine1EndPt.X
                Dim y2 As Double = oPolyLine1EndPt.Y
                Dim a1 As Double = x2 - x1
                Dim b1 As Double = y2 - y1
                Dim x3 As Double = oPolyLine2StPt.X
                Dim y3 As Double = oPolyLine2StPt.Y
                Dim x4 As Double = oPolyLine2EndPt.X
                Dim y4 As Double = oPolyLine2EndPt.Y
                Dim a2 As Double = x4 - x3
                Dim b2 As Double = y4 - y3
                ' A zero cross product means the segments are parallel, so a box side lying along
                ' an envelope edge adds no clip point.
                If a2 * b1 - a1 * b2 = 0 Then
                    Return False
                End If
                Dim t As Double = ((x2 - x1) * (y3 - y1) + (y2 - y1) * (x1 - x3)) / (a2 * b1 - a1 * b2)
                ' t1 is the position along the second segment and t2 the position along the first.
                ' Example: first (0,0) to (10,0), second (4,-1) to (4,1): t1 = -10/-20 = 0.5, t2 =
                ' 8/20 = 0.4, so the point is (4,0).
                Dim t1 As Double = (a1 * (y3 - y1) + b1 * (x1 - x3)) / (a2 * b1 - a1 * b2)
                Dim t2 As Double = (a2 * (y1 - y3) + b2 * (x3 - x1)) / (b2 * a1 - a2 * b1)
                Dim canSg As Boolean = (t1 >= 0 AndAlso t1 <= 1 AndAlso t2 >= 0 AndAlso t2 <= 1)
                If canSg = True Then
                    Dim sgpt As New Point3d(x1 + t2 * a1, y1 + t2 * b1, 0.0)
                    ' A line through a box corner meets two sides at the same point. The Contains
                    ' test keeps that point only once for the same port.
                    If Not oPointColl.Contains(sgpt) Then
                        oPointColl.Add(sgpt)
                    End If
                    Return True
                End If
            Catch
            End Try
            Return False
        End Function
        ''' <summary>
        ''' Reduces both boxes to three corners (min, max-X bottom, max-Y left) and tests whether
        ''' their X and Y ranges overlap.
        ''' </summary>
        Private Function CanLineIntersectWith(ByVal GmaxP1 As Point3d, ByVal GminP1 As Point3d, ByVal GmaxP2 As Point3d, ByVal GminP2 As Point3d) As Boolean
            Dim P1ann1 As Point3d = New Point3d(GminP1.X, GminP1.Y, 0)
            Dim P2ann1 As Point3d = New Point3d(GmaxP1.X, GminP1.Y, 0)
            Dim P3ann1 As Point3d = New Point3d(GminP1.X, GmaxP1.Y, 0)
            Dim P1ann2 As Point3d = New Point3d(GminP2.X, GminP2.Y, 0)
            Dim P2ann2 As Point3d = New Point3d(GmaxP2.X, GminP2.Y, 0)
            Dim P3ann2 As Point3d = New Point3d(GminP2.X, GmaxP2.Y, 0)
            Return PointsIntersectsWith(P1ann1, P2ann1, P3ann1, P1ann2, P2ann2, P3ann2)
        End Function
        Private Function PointsIntersectsWith(ByVal Boundry1Pt As Point3d, ByVal Boundry1Pt1 As Point3d, ByVal Boundry1Pt2 As Point3d, ByVal Boundry2Pt As Point3d, ByVal Boundry2Pt1 As Point3d, ByVal Boundry2Pt2 As Point3d) As Boolean
            Dim Delta As Double = 0.05
            ' Each range test has 0.05 slack, so a box that stops up to 0.05 short of the line
            ' still counts as touching. Example: box x 4 to 6 against line x 0 to 10 passes both X
            ' tests.
            Return Boundry1Pt.X < Boundry2Pt1.X + Delta AndAlso
          Boundry2Pt.X < Boundry1Pt1.X + Delta AndAlso
          Boundry1Pt.Y < Boundry2Pt2.Y + Delta AndAlso
          Boundry2Pt.Y < Boundry1Pt2.Y + Delta
        End Function
        ''' <summary>
        ''' Same rule as the connector check but with ConXdataAppName: a polyline is an envelope
        ''' exactly when it has that xdata.
        ''' </summary>
        Private Function IsEnvelope(oEntity As Entity) As Boolean
            Try
                If TypeOf (oEntity) Is Polyline Then
                    Dim XData As ResultBuffer = oEntity.GetXDataForApplication(ConXdataAppName)
                    If XData Is Nothing Then
                        Return False
                    End If
                    Return True
                Else
                    Return False
                End If
            Catch ex As System.Exception
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Returns the Value attribute of the element whose InternalName is ComponentType, or an
        ''' empty string when the XML is missing, will not parse or has no such element.
        ''' </summary>
        Public Function GetPropertyStoredInXData(ByVal selEnt As Entity, acDoc As Document) As String
            Dim XmlStr As String
            Dim oXmlDoc As XmlDocument = Nothing
            Dim myresBuf As ResultBuffer
            Dim IsENV As Boolean = False
            If IsEnvelope(selEnt) Then
                IsENV = True
            End If
            If IsENV Then
                ' Envelopes keep their properties in an extension-dictionary xrecord, while other
                ' symbols keep them in xdata. Both are stored as binary chunks of XML.
                myresBuf = GetXRecordData(selEnt, acDoc)
            Else
                myresBuf = selEnt.GetXDataForApplication(strXDataAppName)
            End If
            XmlStr = GetStrFromBuffer(myresBuf)
            oXmlDoc = New Xml.XmlDocument
            Try
                ' An empty buffer gives an empty string, which LoadXml rejects. Entities with no
                ' stored properties therefore return an empty string here.
                oXmlDoc.LoadXml(XmlStr)
            Catch ex As System.Exception
                Return String.Empty
            End Try
            If oXmlDoc.ChildNodes.Item(0).ChildNodes.Count > 0 Then
                Dim ele As XmlNode
                If IsENV Then
                    ' Envelope XML nests its property elements one level deeper, under the first
                    ' child of the root, whereas symbol XML lists them directly under the root.
                    For Each ele In oXmlDoc.ChildNodes.Item(0).ChildNodes.Item(0)
                        If ele.Attributes.GetNamedItem("InternalName").InnerText = "ComponentType" Then
                            Return ele.Attributes.GetNamedItem("Value").InnerText
                        End If
                    Next
                Else
                    For Each ele In oXmlDoc.ChildNodes.Item(0).ChildNodes
                        If ele.Attributes.GetNamedItem("InternalName").InnerText = "ComponentType" Then
                            Return ele.Attributes.GetNamedItem("Value").InnerText
                        End If
                    Next
                End If
                Return String.Empty
            End If
            Return String.Empty
        End Function


        ''' <summary>
        ''' Joins every binary (1004) value in the buffer, in order, into one byte array and decodes
        ''' it as UTF-8. XML too large for a single chunk can therefore be split across several
        ''' entries. Other type codes are skipped.
        ''' </summary>
        Public Function GetStrFromBuffer(myResBuffer As ResultBuffer) As String
            If myResBuffer Is Nothing Then
                Return String.Empty
            End If
            Dim srcArray() As Byte
            Dim lStartIndex As Integer
            Dim lEndIndex As Integer
            Dim lSection As Integer = 1
            Dim byteXmlArr() As Byte
            Dim MyStr As String = String.Empty
            Dim typVal As TypedValue
            Dim resIter As ResultBufferEnumerator = myResBuffer.GetEnumerator()
            While resIter.MoveNext()
                typVal = resIter.Current
                Try
                    If typVal.TypeCode = 1004 Then
                        srcArray = typVal.Value
                        ' The first chunk starts at index 0. Each later chunk starts at the
                        ' current array length, so a 100-byte chunk followed by a 50-byte chunk
                        ' fills indexes 0 to 99 and 100 to 149.
                        If lSection = 1 Then
                            lStartIndex = 0
                            lSection = 2
                        Else
                            lStartIndex = byteXmlArr.Length
                            lSection = lSection + 1
                        End If ' If lSection = 1 Then

                        lEndIndex = lStartIndex + srcArray.Length - 1
                        ' ReDim Preserve grows the array while keeping the bytes already copied.
                        ReDim Preserve byteXmlArr(lEndIndex)
                        srcArray.CopyTo(byteXmlArr, lStartIndex)
                    End If
                Catch
                End Try
            End While  'While resIter.MoveNext()
            ' The array stays Nothing when no binary chunk was found, and the method then returns
            ' an empty string.
            If Not IsNothing(byteXmlArr) Then
                MyStr = ByteArrayToStr(byteXmlArr)
            End If
            Return MyStr
        End Function

        ''' <summary>
        ''' Wraps the private overload in its own transaction, so callers outside a transaction can
        ''' read the xrecord. It returns Nothing on any failure.
        ''' </summary>
        Public Function GetXRecordData(ByVal oEntity As Entity, acDoc As Document) As ResultBuffer
            Dim myResBuffer As ResultBuffer = Nothing
            Using acTrans As OpenCloseTransaction = acDoc.Database.TransactionManager.StartOpenCloseTransaction
                Try
                    myResBuffer = GetXRecordData(acTrans, oEntity)
                    acTrans.Commit()
                Catch ex As System.Exception
                    acTrans.Abort()
                End Try
            End Using
            Return myResBuffer
        End Function
        ''' <summary>
        ''' Looks up the xrecord in the entity's extension dictionary, keyed by ConXdataAppName for
        ''' envelopes and strXDataAppName otherwise. It returns Nothing when there is no dictionary
        ''' or no such entry.
        ''' </summary>
        Private Function GetXRecordData(ByVal Trans As OpenCloseTransaction, ByVal oEntity As Entity) As ResultBuffer
            Try
                Dim oXRecord As Xrecord
                If oEntity.ExtensionDictionary.IsNull Then
                    Return Nothing
                End If
                Dim oDBDictontnary As DBDictionary = Trans.GetObject(oEntity.ExtensionDictionary, OpenMode.ForRead)
                Try
                    Dim PropertiesXREC As ObjectId
                    If IsEnvelope(oEntity) Then
                        ' GetAt throws when the key is absent. The inner Catch turns that into
                        ' Nothing.
                        PropertiesXREC = oDBDictontnary.GetAt(ConXdataAppName)
                    Else
                        PropertiesXREC = oDBDictontnary.GetAt(strXDataAppName)
                    End If

                    oXRecord = Trans.GetObject(PropertiesXREC, OpenMode.ForRead)
                    Return oXRecord.Data
                Catch ex As System.Exception
                    Return Nothing
                End Try
            Catch
                Return Nothing
            End Try
        End Function
        Function ByteArrayToStr(ByVal dBytes() As Byte) As String
            Dim UE As New UTF8Encoding
            Return UE.GetString(dBytes)
        End Function
        ''' <summary>
        ''' For RGBVal from 0 to 16777215 and Num from 1 to 3, returns byte Num-1 counting from the
        ''' least significant byte. Example: &amp;H123456 with Num 2 is divided by 256 to give
        ''' &amp;H1234, and And &amp;HFF gives &amp;H34. Values outside 0 to 16777215 are retried with
        ''' only their low 24 bits.
        ''' </summary>
        Private Function GetRGB(ByRef RGBVal As Integer, ByRef Num As Short) As Integer
            Dim MyVal As Integer
            If Num > 0 And Num < 4 And RGBVal > -1 And RGBVal < 16777216 Then
                MyVal = RGBVal \ (256 ^ (Num - 1)) And &HFF
                Return MyVal
            Else
                Return GetRGB(((RGBVal Mod 16777216) + 16777216) Mod 16777216, Num)
            End If
        End Function
        ''' <summary>
        ''' Forwards to the base class; the overrule holds no resources of its own.
        ''' </summary>
        Protected Overloads Overrides Sub Dispose(ByVal A_1 As Boolean)
            MyBase.Dispose(A_1)
        End Sub

        ''' <summary>
        ''' Returns the ObjectId of the Continuous linetype. The function's implicit return variable
        ''' stays ObjectId.Null when the lookup throws.
        ''' </summary>
        Private Function getContinuousLineTypeID(ByVal acDocument As Document) As ObjectId
            Using acTrans As OpenCloseTransaction = acDocument.Database.TransactionManager.StartOpenCloseTransaction
                Try
                    Dim ltypTable As LinetypeTable
                    ltypTable = acTrans.GetObject(acDocument.Database.LinetypeTableId, OpenMode.ForRead)
                    getContinuousLineTypeID = ltypTable("Continuous")
                    acTrans.Commit()
                Catch
                    acTrans.Abort()
                End Try
            End Using
        End Function
        ''' <summary>
        ''' Sorts the points in place in ascending order of X, or of Y when SortByX is False, by
        ''' comparing each position with every later one and swapping when it is out of order.
        ''' </summary>
        Private Sub SortPoints(ByRef IntPoints As Point3dCollection, ByVal SortByX As Boolean)

            Dim Count As Integer = IntPoints.Count - 1
            For l As Integer = 0 To Count
                For k As Integer = l + 1 To Count
                    If SortByX Then
                        If IntPoints(l).X > IntPoints(k).X Then
                            Dim temp = IntPoints(l)
                            IntPoints(l) = IntPoints(k)
                            IntPoints(k) = temp
                        End If
                    Else
                        If IntPoints(l).Y > IntPoints(k).Y Then
                            Dim temp = IntPoints(l)
                            IntPoints(l) = IntPoints(k)
                            IntPoints(k) = temp
                        End If
                    End If

                Next
            Next

        End Sub

    End Class

    ''Envelope Grip Overrule
    Friend Class EnvelopeGripOverrule : Inherits Autodesk.AutoCAD.DatabaseServices.GripOverrule
        ''' <summary>
        ''' Grip overrule that hides the grips sitting on envelope vertices and keeps exceptions
        ''' from base grip or stretch handling away from the host.
        ''' </summary>
        Private ConnectedLineHandles As Collection
        Private Tempoffset As Vector3d
        Private TempLine As Polyline
        ''' <summary>
        ''' Legacy grip call: passes straight to the base and swallows errors. Vertex grips are
        ''' hidden only in the GripDataCollection overload.
        ''' </summary>
        Public Overrides Sub GetGripPoints(entity As Entity, gripPoints As Point3dCollection, snapModes As IntegerCollection, geometryIds As IntegerCollection)
            Try
                MyBase.GetGripPoints(entity, gripPoints, snapModes, geometryIds)
            Catch ex As System.Exception
            End Try
        End Sub

        Public Overrides Sub GetStretchPoints(entity As Entity, stretchPoints As Point3dCollection)
            Try
                MyBase.GetStretchPoints(entity, stretchPoints)
            Catch ex As System.Exception
            End Try
        End Sub

        ''' <summary>
        ''' Each remaining override forwards to the base class. The empty Catch stops a failed grip
        ''' or stretch edit from raising an error during the command.
        ''' </summary>
        Public Overrides Sub MoveGripPointsAt(entity As Entity, indices As IntegerCollection, offset As Vector3d)
            Try


                MyBase.MoveGripPointsAt(entity, indices, offset)
            Catch ex As System.Exception
            End Try

        End Sub

        Public Overrides Sub MoveStretchPointsAt(entity As Entity, indices As IntegerCollection, offset As Vector3d)
            Try
                MyBase.MoveStretchPointsAt(entity, indices, offset)
            Catch ex As System.Exception
            End Try
        End Sub

        Public Overrides Sub OnGripStatusChanged(entity As Entity, status As GripStatus)
            Try
                MyBase.OnGripStatusChanged(entity, status)
            Catch ex As System.Exception
            End Try
        End Sub

        ''' <summary>
        ''' Gets the standard polyline grips, then removes the grip at each vertex position, so only
        ''' grips away from the vertices, such as midpoint grips, are left.
        ''' </summary>
        Public Overloads Overrides Sub GetGripPoints(entity As Entity, grips As GripDataCollection, curViewUnitSize As Double, gripSize As Integer, curViewDir As Vector3d, bitFlags As GetGripPointsFlags)
            Try
                MyBase.GetGripPoints(entity, grips, curViewUnitSize, gripSize, curViewDir, bitFlags)
                Dim Env As Polyline = CType(entity, Polyline)
                ' Exit For removes at most one grip per vertex. If two vertices share a position,
                ' each removes one grip there.
                For j As Integer = 0 To Env.NumberOfVertices - 1
                    For i As Integer = 0 To grips.Count - 1
                        If grips(i).GripPoint.IsEqualTo(Env.GetPoint3dAt(j)) Then
                            ' Removing inside the loop is safe here because the loop ends right
                            ' after the removal, before the shortened collection is indexed again.
                            grips.Remove(grips(i))
                            Exit For
                        End If
                    Next
                Next
            Catch ex As System.Exception
            End Try
        End Sub

        ''' <summary>
        ''' Applies the base move first, then records the offset and polyline of the last grip move
        ''' in the instance fields.
        ''' </summary>
        Public Overloads Overrides Sub MoveGripPointsAt(entity As Entity, grips As GripDataCollection, offset As Vector3d, bitFlags As MoveGripPointsFlags)
            Try
                MyBase.MoveGripPointsAt(entity, grips, offset, bitFlags)

                ' The fields are overwritten on every move, so they only ever hold the most recent
                ' grip drag.
                Tempoffset = offset
                TempLine = CType(entity, Polyline)
            Catch ex As System.Exception
            End Try
        End Sub
    End Class
End Class
End Namespace
