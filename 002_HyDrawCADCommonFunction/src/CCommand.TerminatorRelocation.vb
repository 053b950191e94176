Imports System.Collections.Generic
Imports System.Linq
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports System.Xml.Linq
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Runtime
Imports ObvaRia
Imports Exception = System.Exception
Namespace Global.HyDrawCAD_CommonFunction

Partial Public Class CCommand
#Region "Symbol Terminator Connectivity"
    ''' <summary>
    ''' Sweeps the whole drawing for entities carrying terminator xdata and erases each one whose
    ''' recorded symbol handle now resolves to a null or erased object id. The caller's transaction
    ''' owns every opened object, so the erasures take effect only when that transaction is
    ''' committed. Any exception anywhere ends the sweep silently, and terminators not yet visited
    ''' are left as they were.
    ''' </summary>
    Public Shared Sub DeleteAllUnUsedTerminators(ByVal acDocument As Document, ByVal acTrans As Transaction)
        Try

            Dim arrFilterType(0) As TypedValue
            ' A filter on the regapp name alone matches every entity that has any xdata for that
            ' application, whatever its type or layer.
            arrFilterType.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), TerminatorXdataAppName), 0)
            Dim acFiltType = New SelectionFilter(arrFilterType)
            Dim acSecltResult As PromptSelectionResult = acDocument.Editor.SelectAll(acFiltType)
            Dim acSelectionSet As SelectionSet = acSecltResult.Value
            ' When nothing matches, SelectAll reports a non-OK status, and the method returns
            ' without doing anything.
            If acSecltResult.Status = PromptStatus.OK Then
                acSelectionSet = acSecltResult.Value
                If acSelectionSet IsNot Nothing Then
                    Dim ao As ObjectId() = acSelectionSet.GetObjectIds
                    For Each objID As ObjectId In ao
                        Dim ent As Entity = CType(acTrans.GetObject(objID, OpenMode.ForRead), Entity)
                        Dim xdataResbuffer As ResultBuffer = ent.GetXDataForApplication(TerminatorXdataAppName)
                        Dim Symbolhandle As String = GetTerminatorSymbolID(xdataResbuffer)
                        If Not Symbolhandle = String.Empty Then
                            ' The handle is stored as decimal digits, so CLng parses it directly:
                            ' stored text "1234" becomes a handle whose Value is 1234.
                            Dim oHandle As New Handle(CLng(Symbolhandle))
                            Dim oObjectId As ObjectId = ObjectId.Null
                            Try
                                oObjectId = acDocument.Database.GetObjectId(False, oHandle, 0)
                            Catch exLookup As Exception
                            End Try
                            If oObjectId.IsNull Or oObjectId.IsErased Then
                                ' The entity was opened for read, and it must be upgraded to write
                                ' before Erase is allowed.
                                ent.UpgradeOpen()
                                ent.Erase()
                            End If
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Reads the symbol id that a design note points to from its xdata, returning an empty string
    ''' when there is no xdata or no readable id.
    ''' </summary>
    Private Shared Function GetDesignNoteSymbolID(ByVal xDataResBuffer As ResultBuffer) As String
        If xDataResBuffer Is Nothing Then
            Return String.Empty
        End If
        Dim strSymbolID As String = String.Empty

        ' Every binary chunk is parsed as a standalone XML document. When several chunks parse,
        ' the last one's SymbolID wins.
        For Each data As TypedValue In xDataResBuffer
            Try
                If data.TypeCode = DxfCode.ExtendedDataBinaryChunk Then
                    Dim XMLString As String = ByteArrayToStr(data.Value)
                    Dim xmlNote As XDocument = XDocument.Parse(XMLString)
                    ' If the element is missing, ElementAtOrDefault yields Nothing and .Value
                    ' throws. The per-chunk Catch then keeps whatever id an earlier chunk
                    ' produced.
                    strSymbolID = xmlNote.Descendants("SymbolID").ElementAtOrDefault(0).Value
                End If
            Catch ex As Exception

            End Try
        Next
        Return strSymbolID
    End Function
#End Region
    ''' <summary>
    ''' Same sweep as DeleteAllUnUsedTerminators, but for entities with "HyDrawDesignNotes" xdata,
    ''' whose owning symbol is read from the SymbolID element instead of SymbolHandle.
    ''' </summary>
    Public Shared Sub DeleteAllUnUsedDesignNotes(ByVal acDocument As Document, ByVal acTrans As Transaction)
        Try

            Dim arrFilterType(0) As TypedValue
            arrFilterType.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), "HyDrawDesignNotes"), 0)
            Dim acFiltType = New SelectionFilter(arrFilterType)
            Dim acSecltResult As PromptSelectionResult = acDocument.Editor.SelectAll(acFiltType)
            Dim acSelectionSet As SelectionSet = acSecltResult.Value
            If acSecltResult.Status = PromptStatus.OK Then
                acSelectionSet = acSecltResult.Value
                If acSelectionSet IsNot Nothing Then
                    Dim ao As ObjectId() = acSelectionSet.GetObjectIds
                    For Each objID As ObjectId In ao
                        Dim ent As Entity = CType(acTrans.GetObject(objID, OpenMode.ForRead), Entity)
                        Dim xdataResbuffer As ResultBuffer = ent.GetXDataForApplication("HyDrawDesignNotes")
                        ' An empty result means the note has no readable owner, and such notes are
                        ' kept rather than erased.
                        Dim Symbolhandle As String = GetDesignNoteSymbolID(xdataResbuffer)
                        If Not Symbolhandle = String.Empty Then
                            Dim oHandle As New Handle(CLng(Symbolhandle))
                            Dim oObjectId As ObjectId = ObjectId.Null
                            Try
                                oObjectId = acDocument.Database.GetObjectId(False, oHandle, 0)
                            Catch exLookup As Exception
                            End Try
                            If oObjectId.IsNull Or oObjectId.IsErased Then
                                ent.UpgradeOpen()
                                ent.Erase()
                            Else
                            End If
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Returns the owning symbol's handle as text from the SymbolHandle element of a terminator's
    ''' XML xdata. It yields an empty string when the buffer is Nothing or no chunk supplies the
    ''' element.
    ''' </summary>
    Private Shared Function GetTerminatorSymbolID(ByVal xDataResBuffer As ResultBuffer) As String
        If xDataResBuffer Is Nothing Then
            Return String.Empty
        End If
        Dim strSymbolID As String = String.Empty

        For Each data As TypedValue In xDataResBuffer
            Try
                If data.TypeCode = DxfCode.ExtendedDataBinaryChunk Then
                    Dim XMLString As String = ByteArrayToStr(data.Value)
                    Dim xmlNote As XDocument = XDocument.Parse(XMLString)
                    ' A chunk that is not complete XML, or that lacks SymbolHandle, throws here.
                    ' The local Catch skips that chunk and moves on.
                    strSymbolID = xmlNote.Descendants("SymbolHandle").ElementAtOrDefault(0).Value
                End If
            Catch ex As Exception

            End Try
        Next
        Return strSymbolID
    End Function
    ''' <summary>
    ''' Same parsing as GetTerminatorSymbolID but reads PortHandle, the handle of the port block
    ''' inside the symbol that the terminator attaches to. RelocateTerminatorsInSymbols uses it to
    ''' find the port position.
    ''' </summary>
    Private Shared Function GetTerminatorPortID(ByVal xDataResBuffer As ResultBuffer) As String
        If xDataResBuffer Is Nothing Then
            Return String.Empty
        End If
        Dim strSymbolID As String = String.Empty

        For Each data As TypedValue In xDataResBuffer
            Try
                If data.TypeCode = DxfCode.ExtendedDataBinaryChunk Then
                    Dim XMLString As String = ByteArrayToStr(data.Value)
                    Dim xmlNote As XDocument = XDocument.Parse(XMLString)
                    strSymbolID = xmlNote.Descendants("PortHandle").ElementAtOrDefault(0).Value
                End If
            Catch ex As Exception

            End Try
        Next
        Return strSymbolID
    End Function
    ''' <summary>
    ''' Collects the ids of model-space entities whose terminator xdata names the given symbol
    ''' handle. The result is empty when there are none.
    ''' </summary>
    Public Shared Function GetSymbolTerminatorIDs(ByVal acDocument As Document, ByVal acTrans As Transaction, ByVal SymbolHandle As Handle) As ObjectIdCollection
        Dim terminatorIDs As ObjectIdCollection = New ObjectIdCollection()
        Try
            Dim acBlkTbl As BlockTable = CType(acTrans.GetObject(acDocument.Database.BlockTableId, OpenMode.ForRead), BlockTable)
            Dim acBlkTblRec As BlockTableRecord = CType(acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead), BlockTableRecord)

            ' Unlike the deletion sweeps, this walks every model-space entity directly. Entities
            ' without terminator xdata give an empty handle and are skipped.
            For Each objid As ObjectId In acBlkTblRec
                Dim obj As Entity = CType(acTrans.GetObject(objid, OpenMode.ForRead), Entity)
                Dim xdataResbuffer As ResultBuffer = obj.GetXDataForApplication(TerminatorXdataAppName)
                Dim Portandsymbolhandle As String = String.Empty
                Portandsymbolhandle = GetTerminatorSymbolID(xdataResbuffer)
                ' The comparison is numeric, so "1234" matches a handle with Value 1234.
                ' Non-numeric text makes CDbl throw, and the outer Catch then returns only the ids
                ' gathered so far.
                If Portandsymbolhandle <> String.Empty AndAlso CDbl(Portandsymbolhandle) = SymbolHandle.Value Then
                    terminatorIDs.Add(obj.ObjectId)
                End If
            Next
        Catch ex As Exception
        End Try
        Return terminatorIDs
    End Function
    ''' <summary>
    ''' Moves the orifice disk linked to a symbol by the same matrix as the symbol, then passes the
    ''' disk and matrix to SymProperty.RelocateBalloons.
    ''' </summary>
    Public Shared Sub RelocateOrificeDisk(acDocument As Document, acTrans As Transaction, oBlkRef As Entity, displacement As Matrix3d, SymProperty As SymbolProperty)
        Try
            Dim OrificeDisk As Entity = Nothing
            Dim IsOrificeDisk As Boolean = False
            Dim xdataResbuffer As ResultBuffer = oBlkRef.GetXDataForApplication("OrificeDisk")
            If xdataResbuffer IsNot Nothing Then
                For Each data As TypedValue In xdataResbuffer
                    ' In the symbol's "OrificeDisk" xdata, the 1000 string entry holds the disk's
                    ' handle as decimal text, and the 1040 real entry acts as a flag. The disk is
                    ' treated as present only when that real equals 0.
                    If data.TypeCode = 1000 Then
                        Dim strHandle As String = data.Value.ToString
                        Dim oObjectId As ObjectId = acDocument.Database.GetObjectId(False, New Handle(CLng(strHandle)), 0)
                        OrificeDisk = CType(acTrans.GetObject(oObjectId, OpenMode.ForRead), Autodesk.AutoCAD.DatabaseServices.Entity)
                    ElseIf data.TypeCode = 1040 Then
                        If data.Value = 0 Then
                            IsOrificeDisk = True
                        End If
                    End If
                Next
                ' If the flag is set but no handle string was read, OrificeDisk is still Nothing.
                ' Accessing it throws, and the exception is swallowed.
                If IsOrificeDisk Then
                    If Not AlreadyMovedOrificeDisks.Contains(OrificeDisk.ObjectId) Then
                        OrificeDisk.UpgradeOpen()
                        ' TransformBy applies the full matrix, so any rotation or scale in the
                        ' symbol's move is carried to the disk as well as the translation.
                        OrificeDisk.TransformBy(displacement)
                        SymProperty.RelocateBalloons(OrificeDisk, displacement, acTrans, False)
                        AlreadyMovedOrificeDisks.Add(OrificeDisk.ObjectId)
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Reads the same "OrificeDisk" xdata as RelocateOrificeDisk, but only looks the disk up. It
    ''' returns the disk when the real flag is 0 and the entity is a block reference, and returns
    ''' Nothing in every other case, including failures.
    ''' </summary>
    Private Function GetOrificeDiskBlock(acDocument As Document, acTrans As Transaction, oBlkRef As Entity) As BlockReference
        Try
            Dim xdataResbuffer As ResultBuffer = oBlkRef.GetXDataForApplication("OrificeDisk")
            Dim OrificeDisk As Entity = Nothing
            Dim IsOrificeDisk As Boolean = False
            If xdataResbuffer IsNot Nothing Then
                For Each data As TypedValue In xdataResbuffer
                    If data.TypeCode = 1000 Then
                        Dim strHandle As String = data.Value.ToString
                        Dim oObjectId As ObjectId = acDocument.Database.GetObjectId(False, New Handle(CLng(strHandle)), 0)
                        OrificeDisk = CType(acTrans.GetObject(oObjectId, OpenMode.ForRead), Autodesk.AutoCAD.DatabaseServices.Entity)
                    ElseIf data.TypeCode = 1040 Then
                        If data.Value = 0 Then
                            IsOrificeDisk = True
                        End If
                    End If
                Next
            End If
            If IsOrificeDisk Then
                If TypeOf OrificeDisk Is BlockReference Then
                    Return CType(OrificeDisk, BlockReference)
                End If
            End If
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Places a design note relative to the point GetDesignNoteGeometryData supplies for the
    ''' symbol's "ITEM#" tag, then sets the note's rotation to zero.
    ''' </summary>
    Private Sub UpdateDesignNote(ByVal acTrans As Transaction, ByVal oBlkRef As BlockReference, ByRef oDesignNoteRef As BlockReference)
        Try
            Dim oNotePoint As Point3d
            Dim oblkPoint As Point3d
            Dim oHideLineID As ObjectId
            GetDesignNoteGeometryData(oHideLineID, oblkPoint, "ITEM#", oBlkRef, acTrans)
            If ObjsettingsUtility Is Nothing Then
                ObjsettingsUtility = HyDrawCAD2024_Utility.CUtility.ReadData(acDoc)
            End If
            ' The vertical gap depends on the drawing unit: 0.152 in imperial drawings and 3.4
            ' otherwise. For a label point at (10, 20, 0) in an imperial drawing, the note point is
            ' (10, 20.152, 0).
            If ObjsettingsUtility.DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.Imperial Then
                oNotePoint = New Point3d(oblkPoint.X, oblkPoint.Y + 0.152, oblkPoint.Z)
            Else
                oNotePoint = New Point3d(oblkPoint.X, oblkPoint.Y + 3.4, oblkPoint.Z)
            End If
            ' The inverse block transform maps the offset point from world coordinates into the
            ' symbol's own block coordinate system, so the note's Position is expressed in that
            ' local frame.
            oNotePoint = oNotePoint.TransformBy(oBlkRef.BlockTransform.Inverse)
            oDesignNoteRef.Position = oNotePoint
            oDesignNoteRef.Rotation = 0
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Shared forwarding routine that reorders its arguments into the five-parameter
    ''' RelocateSymbolTerminators overload.
    ''' </summary>
    Private Shared Sub RelocateTerminatorsInSymbols(ByVal Symbolhandle As Handle, Displacement As Matrix3d, AllMovedSymbols As ObjectIdCollection, acDoc As Document, acTrans As Transaction)
        RelocateSymbolTerminators(acDoc, acTrans, Symbolhandle, Displacement, AllMovedSymbols)
    End Sub
    ''' <summary>
    ''' Applies a move matrix to every terminator whose xdata names SymbolHandle, so the terminators
    ''' follow their symbol.
    ''' </summary>
    Public Shared Sub RelocateSymbolTerminators(ByVal acDocument As Document, ByVal acTrans As Transaction, ByVal SymbolHandle As Handle, displacement As Matrix3d)
        Try
            Dim arrFilterType(0) As TypedValue
            arrFilterType.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), TerminatorXdataAppName), 0)
            Dim acFiltType = New SelectionFilter(arrFilterType)
            Dim acSecltResult As PromptSelectionResult = acDocument.Editor.SelectAll(acFiltType)
            Dim acSelectionSet As SelectionSet = acSecltResult.Value
            If acSecltResult.Status = PromptStatus.OK Then
                acSelectionSet = acSecltResult.Value
                If acSelectionSet IsNot Nothing Then
                    Dim ao As ObjectId() = acSelectionSet.GetObjectIds
                    For Each objID As ObjectId In ao

                        Dim ent As Entity = CType(acTrans.GetObject(objID, OpenMode.ForRead), Entity)
                        Dim xdataResbuffer As ResultBuffer = ent.GetXDataForApplication(TerminatorXdataAppName)
                        If xdataResbuffer IsNot Nothing Then
                            Dim TerminatorSymbolHandle As String = String.Empty
                            TerminatorSymbolHandle = GetTerminatorSymbolID(xdataResbuffer)
                            ' The comparison is on text, so the stored value must be exactly the
                            ' decimal digits of Handle.Value. For example, "1234" matches Value
                            ' 1234, but "01234" does not.
                            If TerminatorSymbolHandle = SymbolHandle.Value.ToString Then
                                ' New Double(15) {} creates sixteen zeros. The transform is
                                ' skipped only when displacement equals that all-zero matrix.
                                Dim InitialMatrix As New Matrix3d(New Double(15) {})
                                If Not InitialMatrix = displacement Then
                                    ent.UpgradeOpen()
                                    ent.TransformBy(displacement)
                                End If
                            End If
                        End If
                    Next
                End If
            End If

        Catch ex As System.Exception

        End Try
    End Sub
    ''' <summary>
    ''' Same as the four-parameter overload, except that a terminator whose own id appears in
    ''' AllMovedSymbols is left alone. A terminator the caller already moved with the selection
    ''' therefore does not receive the displacement a second time.
    ''' </summary>
    Public Shared Sub RelocateSymbolTerminators(ByVal acDocument As Document, ByVal acTrans As Transaction, ByVal SymbolHandle As Handle,
                                                ByVal displacement As Matrix3d, ByVal AllMovedSymbols As ObjectIdCollection)
        Try
            Dim arrFilterType(0) As TypedValue
            arrFilterType.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), TerminatorXdataAppName), 0)
            Dim acFiltType = New SelectionFilter(arrFilterType)
            Dim acSecltResult As PromptSelectionResult = acDocument.Editor.SelectAll(acFiltType)
            Dim acSelectionSet As SelectionSet = acSecltResult.Value
            If acSecltResult.Status = PromptStatus.OK Then
                acSelectionSet = acSecltResult.Value
                If acSelectionSet IsNot Nothing Then
                    Dim ao As ObjectId() = acSelectionSet.GetObjectIds
                    For Each objID As ObjectId In ao
                        ' The check runs before the entity is opened, so skipped terminators are
                        ' never read at all.
                        If Not AllMovedSymbols.Contains(objID) Then
                            Dim ent As Entity = CType(acTrans.GetObject(objID, OpenMode.ForRead), Entity)
                            Dim xdataResbuffer As ResultBuffer = ent.GetXDataForApplication(TerminatorXdataAppName)
                            If xdataResbuffer IsNot Nothing Then
                                Dim TerminatorSymbolHandle As String = String.Empty
                                TerminatorSymbolHandle = GetTerminatorSymbolID(xdataResbuffer)
                                If TerminatorSymbolHandle = SymbolHandle.Value.ToString Then
                                    Dim InitialMatrix As New Matrix3d(New Double(15) {})
                                    If Not InitialMatrix = displacement Then
                                        ent.UpgradeOpen()
                                        ent.TransformBy(displacement)
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
            End If
        Catch ex As System.Exception

        End Try
    End Sub

    ''' <summary>
    ''' Snaps terminators to the world position of the port they reference inside the given symbol,
    ''' rather than applying a displacement. Which terminators are considered is decided by a
    ''' crossing window around the symbol's extents, or by the whole drawing when the extents are
    ''' empty.
    ''' </summary>
    Public Shared Sub RelocateTerminatorsInSymbols(Symbolblkref As BlockReference, extents As Extents3d, ObjsettingsUtility As HyDrawCAD2024_Utility.Settings,
                                                   acDocument As Document, acTrans As Transaction, Optional oSymbolProperty As SymbolProperty = Nothing)
        Try
            If oSymbolProperty Is Nothing Then
                ' When no SymbolProperty is passed in, one is built from the active document,
                ' which is not necessarily acDocument.
                oSymbolProperty = New SymbolProperty(Core.Application.DocumentManager.MdiActiveDocument)
            End If
            Dim arrFilterType(0) As TypedValue
            arrFilterType.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), TerminatorXdataAppName), 0)
            Dim acFiltType = New SelectionFilter(arrFilterType)
            If ObjsettingsUtility Is Nothing Then
                ObjsettingsUtility = HyDrawCAD2024_Utility.CUtility.ReadData(acDocument)
            End If
            '==================================================================================
            'version 3.7.4 Connector not moved issue while move symbol
            '==================================================================================
            Dim offsetDistance As Double = 0
            ' The window margin is 0.1 in metric drawings and 2.54 otherwise, so terminators
            ' sitting just outside the symbol's box are still caught.
            If ObjsettingsUtility.DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.Metric Then
                offsetDistance = 100.0 / 1000.0
            Else
                offsetDistance = 2.54
            End If

            Dim acSecltResult As PromptSelectionResult
            ' Default Extents3d values mean "no extents", which falls through to SelectAll.
            ' Otherwise, extents from (0,0) to (10,5) in a metric drawing give a crossing window
            ' from (-0.1,-0.1) to (10.1,5.1), with Z forced to 0.
            If Not extents = New Extents3d() And Not extents = New Extents3d() Then
                Dim point As New Point3d(extents.MaxPoint.X + offsetDistance, extents.MaxPoint.Y + offsetDistance, 0)
                Dim point2 As New Point3d(extents.MinPoint.X - offsetDistance, extents.MinPoint.Y - offsetDistance, 0)
                acSecltResult = acDocument.Editor.SelectCrossingWindow(point, point2, acFiltType)
            Else
                acSecltResult = acDocument.Editor.SelectAll(acFiltType)
            End If
            '==================================================================================

            Dim acSelectionSet As SelectionSet = acSecltResult.Value
            If acSecltResult.Status = PromptStatus.OK Then
                acSelectionSet = acSecltResult.Value
                If acSelectionSet IsNot Nothing Then
                    Dim ao As ObjectId() = acSelectionSet.GetObjectIds
                    If ao.Count >= 1 Then
                        For Each objID As ObjectId In ao
                            Dim ent As Entity = CType(acTrans.GetObject(objID, OpenMode.ForRead), Entity)  'Terminator Point
                            If Not ent Is Nothing Then
                                Dim xdataResbuffer As ResultBuffer = ent.GetXDataForApplication(TerminatorXdataAppName)
                                If xdataResbuffer IsNot Nothing Then
                                    ' Terminators are assumed to be block references. Any other
                                    ' entity type throws here, and the outer Catch stops
                                    ' processing the remaining terminators.
                                    Dim TerminatorBlkRef As BlockReference = CType(ent, BlockReference)
                                    ' Terminators are matched to the symbol only through this port
                                    ' handle. A terminator in the window whose port is not found
                                    ' in the symbol keeps its position.
                                    Dim PortID As String = GetTerminatorPortID(xdataResbuffer)
                                    Dim BlkTblRcd As BlockTableRecord = CType(acTrans.GetObject(Symbolblkref.BlockTableRecord, OpenMode.ForRead), BlockTableRecord)
                                    ' Symbols that IsValidSubSystem accepts have their ports
                                    ' looked up through GetAllPortsInsideSubSymbol. All other
                                    ' symbols are searched directly among the top-level children
                                    ' of their block definition.
                                    If oSymbolProperty.IsValidSubSystem(Symbolblkref) Then
                                        Dim lstPortPoints As New List(Of Point3d)
                                        GetAllPortsInsideSubSymbol(acTrans, Symbolblkref, lstPortPoints, oSymbolProperty, PortID)
                                        For Each pt As Point3d In lstPortPoints
                                            TerminatorBlkRef.UpgradeOpen()
                                            ' Only the first point returned is used. It is in the
                                            ' symbol's block coordinates, and the symbol's
                                            ' BlockTransform maps it to world, so the terminator
                                            ' lands on the port wherever the symbol now sits.
                                            TerminatorBlkRef.Position = pt.TransformBy(Symbolblkref.BlockTransform)
                                            Exit For
                                        Next
                                        lstPortPoints = Nothing
                                    Else
                                        'foreach element in block 
                                        For Each child As Object In BlkTblRcd
                                            Dim ChildElement As Autodesk.AutoCAD.DatabaseServices.Entity = CType(acTrans.GetObject(child, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead), Autodesk.AutoCAD.DatabaseServices.Entity)
                                            If TypeOf ChildElement Is Autodesk.AutoCAD.DatabaseServices.BlockReference Then
                                                Dim PortBlock As BlockReference = CType(ChildElement, BlockReference)
                                                ' Both conditions must hold: the child's handle must
                                                ' equal PortID numerically, and the block must be
                                                ' named "port" in any letter case. An empty or
                                                ' non-numeric PortID makes CDbl throw, which ends
                                                ' the whole method.
                                                If ChildElement.Handle.Value = CDbl(PortID) And PortBlock.Name.ToLowerInvariant = "port" Then
                                                    TerminatorBlkRef.UpgradeOpen()
                                                    ' The port position is in the block definition's
                                                    ' coordinates, and transforming it by BlockTransform
                                                    ' places the terminator at the port's world
                                                    ' location.
                                                    TerminatorBlkRef.Position = PortBlock.Position.TransformBy(Symbolblkref.BlockTransform)
                                                    Exit For
                                                End If
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub


End Class
End Namespace
