#Region "Imports"
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports HydrawSystem
Imports HydrawSystem.Symbol
Imports System.Collections.Generic
Imports System.Text
Imports System.Linq
Imports System.ComponentModel
Imports System.Xml.Linq
Imports AttributeCollection = Autodesk.AutoCAD.DatabaseServices.AttributeCollection
#End Region
Namespace Global.HyDrawCAD_CommonFunction
Partial Public Class CCommand

#Region "Constant"

#End Region
#Region "Local variable"

#End Region
#Region "Global command"

    ''' <summary>
    ''' Reads values by position, not by type. The positions must match the order used in
    ''' AttachXDataToJumpingReference: 1 is the application name, 2 ReferenceMark, 3
    ''' DestinationSheet, 4 GridPath, 5 CircuitType, 6 the block name, 7 the connection handle
    ''' (skipped), and 8 Alignment.
    ''' </summary>
    Private Sub GetOldValues(ByVal jr As Autodesk.AutoCAD.DatabaseServices.Entity)
        Dim oResultBuffer As ResultBuffer
        oResultBuffer = jr.GetXDataForApplication("JumpingReference")

        ' Counts entries from 1, so i = 2 is the first value after the application-name entry.
        Dim i As Integer = 0
        For Each oTypeVal As TypedValue In oResultBuffer
            i = i + 1
            If i = 2 Then
                ReferenceName = oTypeVal.Value.ToString
            ElseIf i = 3 Then
                DS = oTypeVal.Value.ToString
            ElseIf i = 4 Then
                SGP = oTypeVal.Value.ToString
            ElseIf i = 5 Then
                CT = oTypeVal.Value.ToString
            ElseIf i = 6 Then
                btrname = oTypeVal.Value.ToString
            ElseIf i = 8 Then
                Alignment = oTypeVal.Value.ToString
            End If
        Next
        jr.XData.Dispose()
    End Sub

    ''' <summary>
    ''' Writes one XData record in a fixed order that GetOldValues reads back by position. Any new
    ''' or reordered value must be changed in both places. Any exception is swallowed, so a failure
    ''' leaves the entity unchanged with no error raised. The caller must own acTrans and commit it.
    ''' </summary>
    Public Sub AttachXDataToJumpingReference(ByVal acTrans As Transaction, ByVal JRblkRef As Entity, ByVal ReferenceMark As String, ByVal CircuitType As String, ByVal DestinationSheet As String, ByVal GridPath As String, ByVal Alignment As String, ByVal NewConnHandle As String, ByVal btrnamejr As String)
        Dim RegAppName As String = "JumpingReference"
        Try
            ' Check to see if the RegApp name is loaded.
            ' If not, then add it.
            Dim rgTbl As RegAppTable =
                acTrans.GetObject(acDoc.Database.RegAppTableId,
                                  OpenMode.ForRead)

            ' XData can only be attached under a registered application name. On first use the
            ' name is added to the RegAppTable inside the caller's transaction.
            If rgTbl.Has(RegAppName) = False Then
                Dim rgTblRec As New RegAppTableRecord
                rgTblRec.Name = RegAppName
                ' The table is opened for read and only upgraded when a record must be added. This
                ' keeps the common path read-only.
                rgTbl.UpgradeOpen()
                rgTbl.Add(rgTblRec)
                acTrans.AddNewlyCreatedDBObject(rgTblRec, True)
            End If

            ' Build the extended data.
            Dim rb As New ResultBuffer
            rb.Add(New TypedValue(1001, RegAppName))
            ' The order here differs from the parameter order: CircuitType comes fifth and
            ' Alignment comes last. The readers depend on these positions.
            rb.Add(New TypedValue(1000, ReferenceMark))
            rb.Add(New TypedValue(1000, DestinationSheet))
            rb.Add(New TypedValue(1000, GridPath))
            rb.Add(New TypedValue(1000, CircuitType))
            rb.Add(New TypedValue(1000, btrnamejr))
            rb.Add(New TypedValue(1000, NewConnHandle))
            rb.Add(New TypedValue(1000, Alignment))
            ' Apply the extended data to the jumping reference.
            JRblkRef.UpgradeOpen()
            JRblkRef.XData = rb
        Catch
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Finds the nested PORT block whose PORT_TYPE attribute is INT and returns its position in the
    ''' outer block's coordinates, dropping Z. It stops at the first match. If no such port exists,
    ''' oPt keeps its default value and the result is (0,0).
    ''' </summary>
    Private Function GetPortConnectionPoint(ByVal blkRef As BlockReference) As Point2d
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Dim oPt As Point3d
        Try
            Dim acBlkTblRec As BlockTableRecord
            acBlkTblRec = acTrans.GetObject(blkRef.BlockTableRecord, OpenMode.ForRead)
            Dim acBTRenum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator()
            Dim i As Integer = 0
            Dim str As String = ""
            ' Go through the objects in the block 
            Do While acBTRenum.MoveNext()
                ' For a dynamic block the reference name is anonymous, so the name is taken from
                ' its DynamicBlockTableRecord. This lets PORT blocks be recognised whether they
                ' are dynamic or not.
                Dim oBlkBrf As DBObject = acTrans.GetObject(acBTRenum.Current, OpenMode.ForRead)
                If TypeOf oBlkBrf Is BlockReference Then
                    Dim oPortRef As BlockReference = oBlkBrf
                    If oPortRef.IsDynamicBlock Then
                        Dim DynBlkTblRec As BlockTableRecord = acTrans.GetObject(oPortRef.DynamicBlockTableRecord, OpenMode.ForRead)
                        str = DynBlkTblRec.Name
                    Else
                        str = oPortRef.Name
                    End If
                    If str.ToUpperInvariant = SymbolPortBlockName Then
                        Dim attRefCollection As New Collection
                        Dim colAttRef As AttributeCollection = oPortRef.AttributeCollection
                        For Each oAttRefID As ObjectId In colAttRef
                            Dim acAttRef As AttributeReference = acTrans.GetObject(oAttRefID, OpenMode.ForRead)
                            If acAttRef.Tag.ToUpperInvariant = "PORT_TYPE" Then
                                If acAttRef.TextString.ToUpperInvariant = "INT" Then
                                    ' Port positions are stored in the symbol's definition space.
                                    ' BlockTransform maps them to where this reference sits,
                                    ' including its scale and rotation.
                                    oPt = oPortRef.Position.TransformBy(blkRef.BlockTransform)
                                    ' Exit Do also leaves the inner For Each, so later ports are
                                    ' never checked.
                                    Exit Do
                                End If
                            End If
                        Next
                    End If
                End If
            Loop
            acTrans.Commit()
            Return New Point2d(oPt.X, oPt.Y)
        Catch ex As Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns the port of the symbol nearest to oPt, but only the first two PORT blocks that carry
    ''' a PORT_NAME attribute are considered. If the chosen port was never found (still at the
    ''' origin), oPt itself is returned. Example: ports at (10,0) and (20,0) with oPt (18,1) give
    ''' distances 8.06 and 2.24, so (20,0) is returned. A tie picks the first port.
    ''' </summary>
    Private Function GetPortPoint(ByVal blkRef As BlockReference, ByVal oPt As Point2d) As Point2d
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Try

            Dim nextPt As New Point3d(oPt.X, oPt.Y, 0)
            Dim acBlkTblRec As BlockTableRecord
            acBlkTblRec = acTrans.GetObject(blkRef.BlockTableRecord, OpenMode.ForRead)
            Dim acBTRenum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator()
            Dim i As Integer = 0
            Dim str As String = ""
            Dim InsPt As New Point3d
            Dim RelPort As New Point3d
            ' Go through the objects in the block 
            Do While acBTRenum.MoveNext()
                Dim oBlkBrf As DBObject = acTrans.GetObject(acBTRenum.Current, OpenMode.ForRead)
                If TypeOf oBlkBrf Is BlockReference Then
                    Dim oPortRef As BlockReference = oBlkBrf
                    If oPortRef.IsDynamicBlock Then
                        Dim DynBlkTblRec As BlockTableRecord = acTrans.GetObject(oPortRef.DynamicBlockTableRecord, OpenMode.ForRead)
                        str = DynBlkTblRec.Name
                    Else
                        str = oPortRef.Name
                    End If
                    If str.ToUpperInvariant = SymbolPortBlockName Then
                        Dim attRefCollection As New Collection
                        Dim colAttRef As AttributeCollection = oPortRef.AttributeCollection
                        For Each oAttRefID As ObjectId In colAttRef
                            Dim acAttRef As AttributeReference = acTrans.GetObject(oAttRefID, OpenMode.ForRead)
                            If acAttRef.Tag.ToUpperInvariant = SymbolPortNameTag Then
                                ' i counts matching ports across all nested blocks. Any port after
                                ' the second is ignored.
                                i = i + 1
                                If i = 1 Then
                                    InsPt = oPortRef.Position.TransformBy(blkRef.BlockTransform)
                                ElseIf i = 2 Then
                                    RelPort = oPortRef.Position.TransformBy(blkRef.BlockTransform)
                                End If
                            End If
                        Next

                    End If
                End If
            Loop

            Dim oDis1 As Double = InsPt.DistanceTo(nextPt)
            Dim oDis2 As Double = RelPort.DistanceTo(nextPt)
            Dim oPortPt As Point2d
            If oDis1 > oDis2 AndAlso i > 1 Then

                ' RelPort is compared only when a second port was found. A second port at the
                ' origin is taken as unset, so nextPt is used instead.
                If RelPort.IsEqualTo(Point3d.Origin) Then
                    oPortPt = New Point2d(nextPt.X, nextPt.Y)
                Else
                    oPortPt = New Point2d(RelPort.X, RelPort.Y)
                End If
            Else
                If InsPt.IsEqualTo(Point3d.Origin) Then
                    oPortPt = New Point2d(nextPt.X, nextPt.Y)
                Else
                    oPortPt = New Point2d(InsPt.X, InsPt.Y)
                End If
            End If
            acTrans.Commit()
            Return oPortPt
        Catch ex As Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns the ObjectId of the first nested PORT whose PORT_TYPE is EXT. When there is none, or
    ''' an exception occurs, the function ends without a Return and yields ObjectId.Null. It uses
    ''' the caller's transaction and does not commit it.
    ''' </summary>
    Private Function GetExtPortID(ByVal acTrans As Transaction, ByVal oPortRef As BlockReference) As ObjectId
        Try

            Dim acBlkTblRec As BlockTableRecord
            acBlkTblRec = acTrans.GetObject(oPortRef.BlockTableRecord, OpenMode.ForRead)
            Dim acBTRenum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator()

            Dim str As String = ""
            ' Go through the objects in the block 
            Do While acBTRenum.MoveNext()
                Dim oBlkBrf As DBObject = acTrans.GetObject(acBTRenum.Current, OpenMode.ForRead)
                If TypeOf oBlkBrf Is BlockReference Then
                    Dim oPortSymRef As BlockReference = oBlkBrf
                    If oPortSymRef.IsDynamicBlock Then
                        Dim DynBlkTblRec As BlockTableRecord = acTrans.GetObject(oPortSymRef.DynamicBlockTableRecord, OpenMode.ForRead)
                        str = DynBlkTblRec.Name
                    Else
                        str = oPortSymRef.Name
                    End If
                    If str.ToUpperInvariant = SymbolPortBlockName Then
                        Dim attRefCollection As New Collection
                        Dim colAttRef As AttributeCollection = oPortSymRef.AttributeCollection
                        For Each oAttRefID As ObjectId In colAttRef
                            Dim acAttRef As AttributeReference = acTrans.GetObject(oAttRefID, OpenMode.ForRead)
                            ' Uses And rather than AndAlso, so both tag and text are evaluated on
                            ' every attribute.
                            If acAttRef.Tag.ToUpperInvariant = "PORT_TYPE" And acAttRef.TextString.ToUpperInvariant = "EXT" Then
                                Return oPortSymRef.ObjectId
                            End If
                        Next
                    End If
                End If
            Loop
        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Copies a connection line's data to a new line. This covers the VESTHyDraw XData, with every
    ''' attribute of the first DisplayText element blanked, and the VESTHyDraw and DisplayProperty
    ''' xrecords in the extension dictionary. Nothing is copied when the source has no extension
    ''' dictionary. oNewConnLine must be open for write in acTrans.
    ''' </summary>
    Private Shared Sub UpdateConnectionData(ByVal acTrans As Transaction, ByRef oNewConnLine As Entity, ByRef oConnLine As Entity)

        Dim RegAppName As String = "VESTHyDraw"
        Dim RegAppNameDisp As String = "DisplayProperty"
        Dim StrText As String = strDisplayText
        Dim oNewXRec, oNewDispXRec As ResultBuffer
        'Get xrecord
        If oConnLine.ExtensionDictionary.IsNull Then
            oNewXRec = Nothing
            oNewDispXRec = Nothing
        Else
            Dim oXDict As DBDictionary = acTrans.GetObject(oConnLine.ExtensionDictionary, OpenMode.ForRead)
            Try
                Dim oXRecItem As ObjectId = oXDict.GetAt(RegAppName)
                Dim oXRec As Xrecord = acTrans.GetObject(oXRecItem, OpenMode.ForRead)
                oNewXRec = oXRec.Data

                ' The XData holds XML split into binary chunks. It is joined, edited as XML and
                ' split again, so the new line keeps the structure but loses the displayed text
                ' values.
                Dim rb As ResultBuffer = oConnLine.GetXDataForApplication(RegAppName)
                Dim Str As String = GetStrFromBuffer(rb)
                Dim xDoc As XDocument = XDocument.Parse(Str)

                Dim xE As XElement = xDoc.Descendants(StrText).ElementAtOrDefault(0)

                If xE IsNot Nothing Then

                    ' Only attribute values are cleared. The attribute names stay, so code that
                    ' reads the element still finds every attribute.
                    For Each xAttrib As XAttribute In xE.Attributes
                        xAttrib.Value = String.Empty
                    Next
                    Str = xDoc.ToString
                End If
                rb = GetBufferFromString(Str, RegAppName)
                ' XData is set before the display record is read. If there is no DisplayProperty
                ' entry, the main record payload is kept and the display payload is Nothing.
                oNewConnLine.XData = rb

                If oXDict.Contains(RegAppNameDisp) Then
                    Dim nextDispItem As ObjectId = oXDict.GetAt(RegAppNameDisp)
                    oXRec = acTrans.GetObject(nextDispItem, OpenMode.ForRead)
                    oNewDispXRec = oXRec.Data
                Else
                    oNewDispXRec = Nothing
                End If

            Catch
                ' A missing VESTHyDraw entry or XML parse failure lands here. Both xrecords are
                ' still created below, with Nothing as their data.
                oNewXRec = Nothing
                oNewDispXRec = Nothing
            End Try
            'Attach Xrecord
            If oNewConnLine.ExtensionDictionary.IsNull Then
                ' Creating the extension dictionary requires write access. DowngradeOpen then
                ' returns the line to read mode, and the dictionary itself is opened for write on
                ' the next line.
                oNewConnLine.CreateExtensionDictionary()
                oNewConnLine.DowngradeOpen()
            End If

            Dim oNewDict As DBDictionary = acTrans.GetObject(oNewConnLine.ExtensionDictionary, OpenMode.ForWrite)
            Try
                Dim oXRec As New Xrecord
                oXRec.Data = oNewXRec
                ' SetAt replaces an entry with the same key. Calling this twice on one new line
                ' overwrites the previous records rather than adding to them.
                oNewDict.SetAt(RegAppName, oXRec)
                acTrans.AddNewlyCreatedDBObject(oXRec, True)

                Dim oXRecDisp As New Xrecord
                oXRecDisp.Data = oNewDispXRec
                oNewDict.SetAt(RegAppNameDisp, oXRecDisp)
                acTrans.AddNewlyCreatedDBObject(oXRecDisp, True)
            Catch
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Encodes Str as UTF-8 and stores it after the application name as group-1004 binary entries
    ''' of at most 127 bytes each, the size one 1004 entry holds. Example: 300 bytes gives numPasses
    ''' = CInt(299/127) = 2. Passes 0 and 1 copy 127 bytes each, and pass 2 takes the remaining 46.
    ''' GetStrFromBuffer reverses this.
    ''' </summary>
    Private Shared Function GetBufferFromString(ByVal Str As String, ByVal AppName As String) As ResultBuffer
        Dim rb As New ResultBuffer
        rb.Add(New TypedValue(1001, AppName))
        Dim UTF8 As New UTF8Encoding()
        Dim encodedBytes() As Byte
        Dim bytes(126) As Byte
        Dim startindex As Integer = 0
        encodedBytes = UTF8.GetBytes(Str)
        'Populate resbuffer
        Dim numPasses As Integer
        numPasses = CInt((encodedBytes.Length - 1) / 127)
        For i As Integer = 0 To numPasses

            ' Full 127-byte chunks are taken while more than 127 bytes remain. Otherwise the rest
            ' goes into an array sized to the remainder, so the last chunk carries no trailing
            ' zero bytes.
            If startindex < (encodedBytes.Length - 127) Then

                System.Array.Copy(encodedBytes, startindex, bytes, 0, 127)
                rb.Add(New TypedValue(1004, bytes))
                startindex = startindex + 127
            Else
                If startindex < encodedBytes.Length Then

                    Dim bytesleft As Integer = encodedBytes.Length - startindex
                    ReDim bytes(bytesleft - 1)
                    System.Array.Copy(encodedBytes, startindex, bytes, 0, bytesleft)
                    rb.Add(New TypedValue(1004, bytes))
                    startindex = startindex + 127
                End If
            End If
        Next
        Return rb
    End Function

    ''' <summary>
    ''' Joins the bytes of every 1004 entry, in buffer order, into one array and converts it with
    ''' ByteArrayToStr. Other type codes, such as the 1001 application name, are skipped. It returns
    ''' an empty string for a null buffer or one with no binary entries.
    ''' </summary>
    Private Shared Function GetStrFromBuffer(ByVal myResBuffer As ResultBuffer) As String
        Dim TValue As TypedValue
        Dim tc As Integer
        Dim startindex As Integer
        Dim index As Integer = 1
        Dim Bytevalue() As Byte
        Dim Bytes() As Byte
        Dim str As String = String.Empty
        If myResBuffer Is Nothing Then Return String.Empty
        For Each TValue In myResBuffer
            Try
                If (TValue.TypeCode = 1004) Then
                    Bytevalue = CType(TValue.Value, Byte())
                    ' index only marks whether this is the first chunk. The first chunk starts the
                    ' array, and each later chunk is appended at the current length via ReDim
                    ' Preserve.
                    If index = 1 Then
                        startindex = 0
                        index = 2
                    Else
                        startindex = Bytes.Length
                        index = index + 1
                    End If
                    tc = startindex + Bytevalue.Length - 1
                    ReDim Preserve Bytes(tc)
                    Bytevalue.CopyTo(Bytes, startindex)
                End If

            Catch ex As Exception

            End Try
        Next
        If Not IsNothing(Bytes) Then str = ByteArrayToStr(Bytes)
        Return str
    End Function

    ''' <summary>
    ''' Plain Euclidean distance. For example, (0,0) and (3,4) give 5.
    ''' </summary>
    Private Shared Function DistanceFromPoint(ByVal Pt1 As Point2d, Pt2 As Point2d) As Double
        Return Math.Abs(Math.Sqrt(((Pt1.X - Pt2.X) * (Pt1.X - Pt2.X)) + ((Pt1.Y - Pt2.Y) * (Pt1.Y - Pt2.Y))))
    End Function

    ''' <summary>
    ''' Returns the index i of the first horizontal or vertical segment (vertex i to i+1) that has
    ''' Pt strictly between its ends and within 0.1 of its line. Example: for vertices (0,0),
    ''' (10,0), (10,5), the point (4,0.05) gives 0 and (10,2) gives 1. A two-vertex polyline always
    ''' gives 0, as does any exception.
    ''' </summary>
    Private Shared Function GetConnectionVertextoRemove(ByVal oConn As Autodesk.AutoCAD.DatabaseServices.Polyline,
                                                        ByVal Pt As Point2d) As Integer
        If oConn.NumberOfVertices = 2 Then
            Return 0
        End If
        Try
            For i As Integer = 0 To oConn.NumberOfVertices - 1
                Dim Line As Line = New Line(oConn.GetPoint3dAt(i),
                                           oConn.GetPoint3dAt(i + 1))
                ' Segments count as horizontal or vertical within a 0.1 tolerance. Diagonal
                ' segments never match.
                If Math.Abs(Line.StartPoint.Y - Line.EndPoint.Y) < 0.1 Then
                    If Line.StartPoint.X < Line.EndPoint.X Then
                        ' Strict comparisons mean a point exactly on a vertex matches neither
                        ' adjacent segment.
                        If Line.StartPoint.X < Pt.X And Line.EndPoint.X > Pt.X And Math.Abs(Line.StartPoint.Y - Pt.Y) < 0.1 Then
                            Return i
                        End If
                    Else
                        If Line.StartPoint.X > Pt.X And Line.EndPoint.X < Pt.X And Math.Abs(Line.StartPoint.Y - Pt.Y) < 0.1 Then
                            Return i
                        End If
                    End If
                ElseIf Math.Abs(Line.StartPoint.X - Line.EndPoint.X) < 0.1 Then
                    If Line.StartPoint.Y < Line.EndPoint.Y Then
                        If Line.StartPoint.Y < Pt.Y And Line.EndPoint.Y > Pt.Y And Math.Abs(Line.StartPoint.X - Pt.X) < 0.1 Then
                            Return i
                        End If
                    Else
                        If Line.StartPoint.Y > Pt.Y And Line.EndPoint.Y < Pt.Y And Math.Abs(Line.StartPoint.X - Pt.X) < 0.1 Then
                            Return i
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Builds a closed rectangle from the block reference's best-fit extents and appends every
    ''' point where acLine crosses it to AvailablePorts. Existing entries are kept, so repeated
    ''' calls accumulate points. The rectangle is never added to the database.
    ''' </summary>
    Private Sub GetPortConnectionIntersectionPt(ByVal acLine As Autodesk.AutoCAD.DatabaseServices.Polyline,
                                                ByRef AvailablePorts As Point3dCollection,
                                                ByVal oBlockRef As BlockReference)
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Dim IntersectionPtColl = New Point3dCollection
        Dim ptr As IntPtr = New IntPtr(0)
        Try
            IntersectionPtColl = New Point3dCollection
            Dim MaxPoint As Point3d = oBlockRef.GeometryExtentsBestFit.MaxPoint
            Dim MinPoint As Point3d = oBlockRef.GeometryExtentsBestFit.MinPoint

            Dim blkPolyline As New Autodesk.AutoCAD.DatabaseServices.Polyline

            blkPolyline.AddVertexAt(0, New Point2d(MinPoint.X, MinPoint.Y), 0, 0, 0)
            blkPolyline.AddVertexAt(1, New Point2d(MaxPoint.X, MinPoint.Y), 0, 0, 0)
            blkPolyline.AddVertexAt(2, New Point2d(MaxPoint.X, MaxPoint.Y), 0, 0, 0)
            blkPolyline.AddVertexAt(3, New Point2d(MinPoint.X, MaxPoint.Y), 0, 0, 0)
            ' The fifth vertex repeats the first, closing the rectangle, so the left edge is also
            ' tested.
            blkPolyline.AddVertexAt(4, New Point2d(MinPoint.X, MinPoint.Y), 0, 0, 0)

            ' OnBothOperands keeps only crossings that lie on the actual segments of both curves,
            ' not on their extensions.
            acLine.IntersectWith(blkPolyline, Autodesk.AutoCAD.DatabaseServices.Intersect.OnBothOperands, IntersectionPtColl, ptr, ptr)
            If IntersectionPtColl.Count > 0 Then
                For Each oPt As Point3d In IntersectionPtColl
                    AvailablePorts.Add(oPt)
                Next

            End If
            acTrans.Commit()
        Catch ex As Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Stores the scale in the document's UserData under a parent key when GetNestedBlockListCount
    ''' returns 0, and under a child key otherwise. Remove before Add makes each call replace the
    ''' stored value, because Add on an existing key would throw.
    ''' </summary>
    Public Shared Sub SetSymbolRefScaleForEdit(oDocument As Document, SymbolRefScale As Double)
        Dim BlockNestedCount As Integer = GetNestedBlockListCount(oDocument)
        If BlockNestedCount = 0 Then
            If oDocument.UserData.ContainsKey("EditedSymbolRefScaleParent") Then
                oDocument.UserData.Remove("EditedSymbolRefScaleParent")
            End If
            oDocument.UserData.Add("EditedSymbolRefScaleParent", SymbolRefScale)
        Else
            If oDocument.UserData.ContainsKey("EditedSymbolRefScaleChild") Then
                oDocument.UserData.Remove("EditedSymbolRefScaleChild")
            End If
            oDocument.UserData.Add("EditedSymbolRefScaleChild", SymbolRefScale)
        End If
    End Sub

#End Region
End Class
End Namespace
