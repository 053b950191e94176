Imports System.Text
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Internal
Imports Autodesk.AutoCAD.Runtime
Imports HyDrawCAD_CommonFunction.OPCCommon.DA
Imports HyDrawCAD_Connections
Imports TalvaBex
Imports HyDrawCAD_DesignNote
Imports ObvaRia
Imports HyDrawCAD2024_Utility
Imports HyDrawSystem
Imports VestLocalization
Namespace Global.HyDrawCAD_CommonFunction
Partial Public Class CCommand
    ''' <summary>
    ''' Writes portType into every attribute whose tag is PORT_TYPE in any letter case; a port with
    ''' no such attribute is left unchanged.
    ''' </summary>
    Private Sub ChangePortType(ByVal acTrans As Transaction, ByVal oPort As BlockReference, ByVal portType As String)
        For Each oObjectId As ObjectId In oPort.AttributeCollection
            Dim attRef As AttributeReference
            ' Attributes are opened for read, and only the matching one is upgraded for the write
            ' and then downgraded again.
            attRef = acTrans.GetObject(oObjectId, OpenMode.ForRead)
            If attRef.Tag.ToUpperInvariant = "PORT_TYPE" Then
                attRef.UpgradeOpen()
                attRef.TextString = portType
                attRef.DowngradeOpen()
            End If
        Next
    End Sub
    ''' <summary>
    ''' Inserts the default port symbol at PortInsPoint, pushes its ModelData and DesignData
    ''' properties into the visible attribute text, then moves it onto the point. The id is returned
    ''' only after Commit; on any exception the transaction is aborted and the function's default
    ''' null ObjectId is returned.
    ''' </summary>
    Private Function InsertPortOnEnvelope(ByVal PortInsPoint As Point3d) As ObjectId
        Dim oSymbolID As ObjectId
        oSymbolID = Nothing
        Dim oSymbolLibrary As Settings
        '//Start the transaction 
        Using aTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
            ' A write lock is needed because the symbol is inserted and modified from a context
            ' that may not hold the document lock.
            Using aDocLock As DocumentLock = acDoc.LockDocument(DocumentLockMode.Write, Nothing, Nothing, False)
                Try
                    Dim sSymbolName As String
                    Dim oSymbol As BlockTableRecord
                    Dim bExists As Boolean = True
                    '//Create Header
                    If ObjsettingsUtility Is Nothing Then ObjsettingsUtility = HyDrawCAD2024_Utility.CUtility.ReadData(acDoc)
                    If Objutility Is Nothing Then Objutility = New CUtility
                    With Objutility
                        Dim bti As Double = 0.1
                        oSymbolLibrary = ObjsettingsUtility
                        If oSymbolLibrary.DrawingUnit = Settings.EnumUnitType.kMetric Then bti = (5 / 2.54)

                        Dim sLineName As String
                        sLineName = oSymbolLibrary.DefaultPortShapeName & ".dwg"

                        Dim bExist As Boolean = False

                        Dim oInsert As CInsertSymbol = New CInsertSymbol()

                        Dim strStatusMessage As String = String.Empty
                        ' The port drawing is looked up by the shape name from settings inside the
                        ' library's Miscellaneous Symbols dwg folder, then split back into a file
                        ' name and a folder for CInsertSymbol.
                        Dim drawingNameWithPath As String = Objutility.SymbolLibraryPath & "\Miscellaneous Symbols\dwg\" & sLineName
                        oInsert.InsertPointX = PortInsPoint.X
                        oInsert.InsertPointY = PortInsPoint.Y
                        ' The caller has already chosen the point, so the user is not prompted for
                        ' one.
                        oInsert.AskInsertionPoint = False
                        oInsert.DataLibrary = "Generic"
                        oInsert.SymbolType = "Hydraulics"
                        oInsert.ComponentType = "Port"
                        oInsert.DrawingName = .GetFileName(drawingNameWithPath)
                        oInsert.DrawingFolderPath = .GetFolderPath(drawingNameWithPath)
                        oInsert.ItemID = "?"
                        ' A failed insertion only shows the status message. Execution continues,
                        ' and the next GetObject then works on the unchanged oSymbolID inside the
                        ' Try.
                        If Not oInsert.InsertSymbol(oSymbolID, strStatusMessage, False) Then
                            MsgBox(strStatusMessage, , GetResManagerObject.GetString("InsertSymbol"))
                        End If
                        oInsert = Nothing
                        'Get Reference of Instrument
                        Dim oInstrument As BlockReference = aTrans.GetObject(oSymbolID, OpenMode.ForRead)

                        'Get Reference of Instrument
                        Dim sCollection As HyDrawSystem.Properties

                        ' ModelData is read and saved straight back before its displayable values
                        ' are written to the attribute text.
                        sCollection = oSymbolProperty.ReadSymbolProperties(oInstrument, "ModelData")
                        oSymbolProperty.SaveSymbolProperties(oInstrument, sCollection, "ModelData")
                        For icount As Integer = 0 To sCollection.PropertyCount - 1
                            If sCollection.Item(icount).Displayable Then
                                oSymbolProperty.UpdateEntityDisplayText(aTrans, oInstrument, sCollection.Item(icount).Name, sCollection.Item(icount).InternalName, sCollection.Item(icount).Value)
                            End If
                        Next

                        ' For DesignData the order is reversed: the display text is updated first
                        ' and the collection is saved afterwards.
                        sCollection = oSymbolProperty.ReadSymbolProperties(oInstrument, "DesignData")
                        For icount As Integer = 0 To sCollection.PropertyCount - 1
                            If sCollection.Item(icount).Displayable Then
                                oSymbolProperty.UpdateEntityDisplayText(aTrans, oInstrument, sCollection.Item(icount).Name, sCollection.Item(icount).InternalName, sCollection.Item(icount).Value)

                            End If
                        Next
                        oSymbolProperty.SaveSymbolProperties(oInstrument, sCollection, "DesignData")

                        oInstrument.UpgradeOpen()
                        Dim sNewText As String
                        ' With port alignment on, the centre of the symbol's bounding box is
                        ' placed on PortInsPoint. For example, extents (0,0)-(4,2) give the centre
                        ' (2,1), so a target of (10,10) moves the block by (8,9).
                        If oSymbolLibrary.PortAlignment = True Then
                            Dim MaxPoint As Point3d = oInstrument.GeometryExtentsBestFit.MaxPoint
                            Dim MinPoint As Point3d = oInstrument.GeometryExtentsBestFit.MinPoint
                            Dim PortCenter As Point3d = New Point3d(MinPoint.X + (MaxPoint.X - MinPoint.X) / 2, MinPoint.Y + (MaxPoint.Y - MinPoint.Y) / 2, 0)
                            oInstrument.TransformBy(Matrix3d.Displacement(PortCenter.GetVectorTo(PortInsPoint)))
                        Else
                            ' Without alignment, the block's insertion base point is moved onto
                            ' PortInsPoint, whatever the geometry around it.
                            oInstrument.Position = oInstrument.Position.TransformBy(Matrix3d.Displacement(oInstrument.Position.GetVectorTo(PortInsPoint)))
                        End If
                        oInstrument.DowngradeOpen()


                        sCollection = Nothing
                    End With

                    aTrans.Commit()
                    InsertPortOnEnvelope = oSymbolID
                Catch ex As System.Exception
                    aTrans.Abort()
                Finally
                    aDocLock.Dispose()
                    aTrans.Dispose()
                    ' The screen is refreshed on both success and failure so the new or removed
                    ' port is redrawn.
                    acDoc.Editor.UpdateScreen()
                End Try
            End Using
        End Using

    End Function
    ''' <summary>
    ''' Lays out the visible attributes of a port around its bounding box. Alignment 0 stacks them
    ''' above it, 1 stacks them below it, 2 puts them to its left and 4 to its right. Any other
    ''' value, such as the 5 that GetPortAlignmentOption returns when nothing matches, moves
    ''' nothing.
    ''' </summary>
    Private Shared Sub SetAttibuteAlignment(ByVal acTrans As Transaction, ByVal PortSymbol As BlockReference, ByVal Alignment As Integer)
        Dim MaxPoint As Point3d = PortSymbol.GeometryExtentsBestFit.MaxPoint
        Dim MinPoint As Point3d = PortSymbol.GeometryExtentsBestFit.MinPoint
        Dim ptCenter As Point3d
        Dim ptCurrent As Point3d
        ' Starts at zero and grows only in the top and bottom cases, so each later attribute is
        ' pushed one stack step further out.
        Dim dDistanceFromCenter As Double
        Dim oCol As New Collection
        For Each objID As ObjectId In PortSymbol.AttributeCollection
            Dim oAttRef As AttributeReference
            oAttRef = acTrans.GetObject(objID, OpenMode.ForWrite)
            Try
                Dim oEXt As Extents3d
                ' Invisible attributes keep their position and add no stack spacing.
                If oAttRef.Invisible = False Then
                    If oAttRef.TextString.Trim <> String.Empty Then
                        oEXt = oAttRef.GeometricExtents
                    Else

                        ' Empty text has no usable extents, so a box six text heights wide and one
                        ' height tall, measured from the insertion position, stands in for it.
                        oEXt = New Extents3d(oAttRef.Position,
                                             New Point3d(oAttRef.Position.X + (oAttRef.Height * 6),
                                                         oAttRef.Position.Y + (oAttRef.Height * 1), 0))
                    End If
                    Dim tHeight As Double = (oAttRef.Height / 2)

                    If Alignment = 0 Then
                        'Top Single
                        ptCenter = oEXt.MinPoint
                        ' Example with height 2.5 (tHeight 1.25): the first attribute's lower-left
                        ' corner goes to MaxY + 1.25, dDistanceFromCenter becomes 3.75, and the
                        ' second goes to MaxY + 5.
                        ptCurrent = New Point3d(ptCenter.X, MaxPoint.Y + tHeight + dDistanceFromCenter, 0)

                        Try
                            ' When the attribute's justification does not accept an alignment
                            ' point, this set throws and the position is moved by the same vector
                            ' instead.
                            oAttRef.AlignmentPoint = oAttRef.AlignmentPoint.TransformBy(Matrix3d.Displacement(ptCenter.GetVectorTo(ptCurrent)))
                        Catch
                            oAttRef.Position = oAttRef.Position.TransformBy(Matrix3d.Displacement(ptCenter.GetVectorTo(ptCurrent)))
                        End Try
                        dDistanceFromCenter = dDistanceFromCenter + oAttRef.Height + tHeight
                    ElseIf Alignment = 1 Then
                        'Bottom Single
                        ptCenter = oEXt.MaxPoint
                        ' Mirror of the top case: the extents' upper-right corner is placed below
                        ' the box, and each attribute steps further down.
                        ptCurrent = New Point3d(ptCenter.X, MinPoint.Y - tHeight - dDistanceFromCenter, 0)
                        Try
                            oAttRef.AlignmentPoint = oAttRef.AlignmentPoint.TransformBy(Matrix3d.Displacement(ptCenter.GetVectorTo(ptCurrent)))
                        Catch
                            oAttRef.Position = oAttRef.Position.TransformBy(Matrix3d.Displacement(ptCenter.GetVectorTo(ptCurrent)))
                        End Try
                        dDistanceFromCenter = dDistanceFromCenter + oAttRef.Height + tHeight
                    ElseIf Alignment = 2 Then
                        'Left
                        Dim dLeftSpace As Double = 0
                        ' Empty text gets two extra heights of room, so its placeholder box ends
                        ' further from the symbol.
                        If oAttRef.TextString.Trim = String.Empty Then dLeftSpace = oAttRef.Height * 2

                        ' The right edge of the text extents is anchored half a text height left
                        ' of the symbol. The spacing does not accumulate here, so several
                        ' attributes keep their own Y values.
                        ptCenter = New Point3d(oEXt.MaxPoint.X + dLeftSpace, oEXt.MaxPoint.Y, 0)
                        ptCurrent = New Point3d(MinPoint.X - tHeight, ptCenter.Y, 0)
                        Try
                            oAttRef.AlignmentPoint = oAttRef.AlignmentPoint.TransformBy(Matrix3d.Displacement(ptCenter.GetVectorTo(ptCurrent)))
                        Catch
                            oAttRef.Position = oAttRef.Position.TransformBy(Matrix3d.Displacement(ptCenter.GetVectorTo(ptCurrent)))
                        End Try
                    ElseIf Alignment = 4 Then
                        'Right
                        ptCenter = oEXt.MinPoint
                        ' The left edge of the text extents is placed half a text height to the
                        ' right of the symbol, keeping the text's current Y.
                        ptCurrent = New Point3d(MaxPoint.X + tHeight, ptCenter.Y, 0)

                        Try
                            oAttRef.AlignmentPoint = oAttRef.AlignmentPoint.TransformBy(Matrix3d.Displacement(ptCenter.GetVectorTo(ptCurrent)))
                        Catch
                            oAttRef.Position = oAttRef.Position.TransformBy(Matrix3d.Displacement(ptCenter.GetVectorTo(ptCurrent)))
                        End Try

                    End If

                End If

            Catch

            End Try
            ' Runs even when the move failed, because the inner Catch swallows the error for that
            ' attribute alone.
            oAttRef.DowngradeOpen()
        Next

    End Sub
    ''' <summary>
    ''' Records on the port block which envelope it belongs to, its side code, the alignment flag
    ''' and a rotation angle, stored as XData under the EnvelopeData application name in a
    ''' transaction of its own; the port, now complete, is then read into the drawing's system as an
    ''' inserted symbol is. On an exception nothing is written.
    ''' </summary>
    Private Sub AddEnvInfoInPort(ByVal SymbolBlockRef As BlockReference, ByVal oEnvelopeID As ObjectId, Positon As String, PortAlignment As Boolean)
        Dim aTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
        Try
            Dim dAngle As Double = 0
            Dim rb As New ResultBuffer
            rb.Add(New TypedValue(1001, "EnvelopeData"))
            ' The envelope is kept by its handle value rather than its ObjectId, so the link still
            ' holds after the drawing is saved and reopened.
            rb.Add(New TypedValue(1000, oEnvelopeID.Handle.Value.ToString()))
            rb.Add(New TypedValue(1040, CDbl(Positon)))
            rb.Add(New TypedValue(1041, If(PortAlignment, 1.0, 0.0)))
            ' The angles match the SymbolRotation that GetPortAlignmentOption sets for each code:
            ' 2 gives 90, 4 gives -90, 1 gives 180, and anything else, including 0, gives 0.
            If CDbl(Positon) = 2 Then
                dAngle = 90
            ElseIf CDbl(Positon) = 4 Then
                dAngle = -90
            ElseIf CDbl(Positon) = 1 Then
                dAngle = 180
            End If

            rb.Add(New TypedValue(1042, dAngle))

            Dim regTable As RegAppTable = acDoc.Database.RegAppTableId.GetObject(OpenMode.ForWrite)
            ' XData can only be attached under a registered application name, so the record is
            ' added once the first time and reused afterwards.
            If regTable.Has(rb.AsArray(0).Value) = False Then

                Dim regAppTableRecord As New RegAppTableRecord
                regAppTableRecord.Name = CType(rb.AsArray(0).Value, String)
                regTable.Add(regAppTableRecord)
                aTrans.AddNewlyCreatedDBObject(regAppTableRecord, True)
            End If
            SymbolBlockRef.UpgradeOpen()
            ' Assigning XData replaces this block's earlier EnvelopeData entries with the new
            ' values.
            SymbolBlockRef.XData = rb
            aTrans.Commit()
            HyDrawCAD_ObjectsManager.HyDrawObjectsManager.UpdateActiveHyDrawSystem(SymbolBlockRef.ObjectId, Nothing, Nothing)
        Catch ex As System.Exception
            aTrans.Abort()
        Finally
            aTrans.Dispose()
            acDoc.Editor.UpdateScreen()
        End Try
    End Sub
    ''' <summary>
    ''' Finds the side of an envelope polyline that a port sits on. The first polyline segment that
    ''' touches the port's bounding box and is horizontal or vertical, with InsertionPoint strictly
    ''' between its ends, decides the result. It returns 0 or 1 for a horizontal segment, 2 or 4 for
    ''' a vertical one, or 5 when no segment qualifies or LineID is not a polyline.
    ''' </summary>
    Public Function GetPortAlignmentOption(ByVal LineID As ObjectId, ByRef InsertionPoint As Point3d, PortSymbol As BlockReference, ByRef CDispPt As Point3d, ByRef SymbolRotation As Int32) As Int32

        ' Direction checks allow a 0.01 tolerance, so nearly axis-aligned segments still count as
        ' horizontal or vertical.
        Dim tolPlay As New Tolerance(0.01, 0.01)
        GetPortAlignmentOption = 5
        Dim oEntity As Entity
        Dim oLine As Line
        Dim MaxPoint As Point3d = PortSymbol.GeometryExtentsBestFit.MaxPoint
        Dim MinPoint As Point3d = PortSymbol.GeometryExtentsBestFit.MinPoint
        ' A closed rectangle built from the symbol's extents, used only to test which envelope
        ' segments touch the port.
        Dim BoundaryFacePolyline As New Polyline
        BoundaryFacePolyline.AddVertexAt(0, New Point2d(MinPoint.X, MinPoint.Y), 0, 0, 0)
        BoundaryFacePolyline.AddVertexAt(1, New Point2d(MaxPoint.X, MinPoint.Y), 0, 0, 0)

        'Start and End Point of upper face
        BoundaryFacePolyline.AddVertexAt(2, New Point2d(MaxPoint.X, MaxPoint.Y), 0, 0, 0)
        BoundaryFacePolyline.AddVertexAt(3, New Point2d(MinPoint.X, MaxPoint.Y), 0, 0, 0)

        BoundaryFacePolyline.Closed = True
        'Start the transaction 
        Dim aTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
        Try

            oEntity = aTrans.GetObject(LineID, OpenMode.ForRead)

            'If selection is Pipeline
            If TypeOf oEntity Is Polyline Then
                Dim oPolyline As Polyline = oEntity
                For Ncount As Int32 = 0 To oPolyline.NumberOfVertices - 1
                    ' The last index pairs the final vertex with vertex 0, so the closing segment
                    ' is also tested even when the polyline is not flagged as closed.
                    If oLine IsNot Nothing Then oLine.Dispose()
                    If oPolyline.NumberOfVertices > Ncount + 1 Then
                        oLine = New Line(oPolyline.GetPoint3dAt(Ncount), oPolyline.GetPoint3dAt(Ncount + 1))
                    Else
                        oLine = New Line(oPolyline.GetPoint3dAt(Ncount), oPolyline.GetPoint3dAt(0))
                    End If

                    'Create Intersect collection
                    Dim Oinetersect As New Point3dCollection
                    oLine.IntersectWith(BoundaryFacePolyline, Intersect.OnBothOperands, Oinetersect, Nothing, Nothing)

                    If Oinetersect.Count > 0 Then


                        Dim VectorDirection As Vector3d = oLine.StartPoint.GetVectorTo(oLine.EndPoint)
                        'Check Parallel to X
                        If VectorDirection.IsParallelTo(Vector3d.XAxis, tolPlay) Then
                            'First Condition of Left to Right
                            If oLine.StartPoint.X < InsertionPoint.X And InsertionPoint.X < oLine.EndPoint.X Then
                                'Right
                                CDispPt = New Point3d(PortSymbol.Position.X, oLine.StartPoint.Y, 0)
                                ' Returning here skips Commit. Disposing the uncommitted
                                ' transaction aborts it, which is harmless because it only opened
                                ' the line for read.
                                Return (0) 'mAlignmentOption.Right
                                'Second Condition of Right to Left
                            ElseIf oLine.StartPoint.X > InsertionPoint.X And InsertionPoint.X > oLine.EndPoint.X Then
                                'Left
                                SymbolRotation = 180
                                ' The same segment drawn from (10,0) to (0,0) returns 1 and turns
                                ' the symbol by 180.
                                CDispPt = New Point3d(PortSymbol.Position.X, oLine.StartPoint.Y, 0)
                                Return (1) ' mAlignmentOption.Left

                            End If
                        ElseIf VectorDirection.IsParallelTo(Vector3d.YAxis, tolPlay) Then
                            'First Condition of Bottom to Top
                            If oLine.StartPoint.Y < InsertionPoint.Y And InsertionPoint.Y < oLine.EndPoint.Y Then
                                'Top
                                SymbolRotation = 90
                                ' For vertical segments the port keeps its Y, and its X snaps onto
                                ' the segment's X.
                                CDispPt = New Point3d(oLine.StartPoint.X, PortSymbol.Position.Y, 0)
                                Return (2)
                                'Second Condition of Top to Bottom
                            ElseIf oLine.StartPoint.Y > InsertionPoint.Y And InsertionPoint.Y > oLine.EndPoint.Y Then
                                'bottom
                                SymbolRotation = -90
                                CDispPt = New Point3d(oLine.StartPoint.X, PortSymbol.Position.Y, 0)
                                Return (4)  '   mAlignmentOption.Bottom

                            End If
                        End If


                    End If
                Next
            End If
            aTrans.Commit()
        Catch ex As System.Exception
            aTrans.Abort()
        Finally
            aTrans.Dispose()
            If oLine IsNot Nothing Then oLine.Dispose()
            BoundaryFacePolyline.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Handles lines that carry no display-text handle by looking for display-text handles stored
    ''' the older way. Only when some are found is the line's display text rebuilt. Any error is
    ''' swallowed, so one bad line does not stop the caller's loop.
    ''' </summary>
    Private Sub CopyOldConnectionDisplayText(ByVal Conline As Polyline, ByVal acTrans As Transaction, ByVal oconProp As ConnectionProperties, ByVal hydrawdata As HyDrawGenData, ByVal connectionlinedata As ConnectionLineData)
        'for Clarify the old type (before version 4.7.1 and version 4.8) connection line. The type has only display text. The entire is connected automatically

        Try
            Dim tresults As Collection = oconProp.GetDisplayTextHandlesOld(Conline)
            If tresults.Count > 0 Then
                oconProp.RefreshDisplayText(Conline.ObjectId(), hydrawdata, connectionlinedata)
            End If
        Catch ex As System.Exception

        End Try
    End Sub
    ''' <summary>
    ''' Gives each copied connection line its own display text after a copy. A line whose stored
    ''' text still belongs to another line, its source, loses those handles and receives a new label
    ''' carrying the source's ItemID and visibility XData. The source's text is then repositioned.
    ''' An exception on one line is reported and the loop goes on with the next line.
    ''' </summary>
    Private Sub CopyDispText(ByVal NewLineCol As ObjectIdCollection, ByVal acTrans As Transaction, ByVal hydrawdata As HyDrawGenData, ByVal oConnection As ConnectionProperties, ByVal conectionlinedata As ConnectionLineData)
        Try

            ' Missing helpers are created here so callers may pass Nothing for any of them.
            If oConnection Is Nothing Then oConnection = New ConnectionProperties(acDoc)
            If conectionlinedata Is Nothing Then conectionlinedata = New ConnectionLineData
            If hydrawdata Is Nothing Then hydrawdata = New HyDrawGenData
            For Each ObjID As ObjectId In NewLineCol
              Try
                Dim Newline As Polyline = acTrans.GetObject(ObjID, OpenMode.ForRead)
                'Find Display text Handle from copied line
                Dim TextHandle As String = oConnection.GetHandleOfDisplayText(Newline)
                'Handle code much be blank if the connection line is old version connection line without display text handle
                If (TextHandle = "") Then
                    CopyOldConnectionDisplayText(Newline, acTrans, oConnection, hydrawdata, conectionlinedata)
                Else

                    Dim TextID As ObjectId = oConnection.ConvertHandleToObjectID(TextHandle)
                    Dim LineID As ObjectId = oConnection.ConvertHandleToObjectID(oConnection.GetLineHandleOfDispText(TextID, acTrans))
                    ' If the text already points back to this line, it is the line's own text, so
                    ' nothing is copied.
                    If LineID <> ObjID Then
                        Dim OldLine As Polyline = acTrans.GetObject(LineID, OpenMode.ForRead)
                        'Remove handle
                        oConnection.RemoveAllDisplayTextHandlesFromLine(Newline)
                        ' The label shown on the copy is the ItemID read from the source line's
                        ' InternalProperties.
                        Dim ItemID As String = oConnection.GetPropValue(acTrans, OldLine, "ItemID", "InternalProperties")
                        oConnection.ShowLabelValue(Newline.ObjectId, ItemID)
                        Dim MxText As MText = acTrans.GetObject(oConnection.ConvertHandleToObjectID(TextHandle), OpenMode.ForRead)
                        Dim rb As ResultBuffer = MxText.GetXDataForApplication("HyDrawConTextVisible")
                        ' The handle is read again after ShowLabelValue, so ConText is the text
                        ' the new line now references rather than the source's text.
                        TextHandle = oConnection.GetHandleOfDisplayText(Newline)
                        Dim ConText As MText = acTrans.GetObject(oConnection.ConvertHandleToObjectID(TextHandle), OpenMode.ForWrite)
                        ConText.XData = rb
                        oConnection.RefreshDisplayText(Newline.ObjectId(), hydrawdata, conectionlinedata)
                        Newline.Dispose()
                        ' The source line's display text is repositioned with an identity
                        ' transform so it stays on the old line.
                        oConnection.UpdateLocationDisplayText(OldLine, acTrans, Matrix3d.Identity, True, True, Nothing)
                    End If
                End If
              Catch ex As System.Exception
                acDoc.Editor.WriteMessage(vbLf & ex.Message)
              End Try
            Next
        Catch ex As System.Exception

        End Try
    End Sub
End Class
End Namespace
