Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Namespace Global.HyDrawCAD_CommonFunction

Partial Public Class CCommand

#Region "Local parameters"

#End Region

#Region "Rotate Stacked symbols"
    ''' <summary>
    ''' RotationAngle arrives in degrees, e.g. 90 becomes π/2; with StackMin (0,0) and StackMax
    ''' (10,4) the pivot is (5,2,0).
    ''' </summary>
    Public Sub RotateStackedSymbols(ByVal acTrans As Transaction, ByVal blkRef As BlockReference, ByVal RotationAngle As Double)

        ' Convert angles to radians
        RotationAngle = Math.PI / 180 * RotationAngle

        'ptCtr - The centre point about which to rotate
        Dim ptCtr As New Point3d(StackMinPoint.X + (StackMaxPoint.X - StackMinPoint.X) / 2, StackMinPoint.Y + (StackMaxPoint.Y - StackMinPoint.Y) / 2, 0)

        'Get the rotation matrix based on the rotation centre point and
        ' the rotation angle relative to the Z axis
        Dim matRot As Matrix3d = Matrix3d.Rotation(RotationAngle, New Vector3d(0.0, 0.0, 1), ptCtr)

        ' Let's move each entity in the block by transforming them
        Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(blkRef.BlockTableRecord(), OpenMode.ForRead)
        ' The enumerator walks the block definition, so a definition shared with other references
        ' is first copied under a new name and given to this reference alone; the text edits below
        ' then leave the other insertions as they are.
        If acBlkTblRec.GetBlockReferenceIds(True, False).Count > 1 Then
            Dim tempDb As Database = acDoc.Database.Wblock(acBlkTblRec.ObjectId)
            blkRef.BlockTableRecord = acDoc.Database.Insert(String.Empty, tempDb, True)
            acBlkTblRec = acTrans.GetObject(blkRef.BlockTableRecord, OpenMode.ForWrite)
            acBlkTblRec.Name = System.Guid.NewGuid().ToString
            tempDb.Dispose()
        End If
        Dim blkEnum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator()

        ' Rotating the reference carries all of its geometry and texts around the pivot; the loop
        ' below then undoes the rotation on the texts only.
        blkRef.TransformBy(matRot)

        ' Relocate balloon corresponding to this stacked symbol, if exists
        oSymbolProperty.RelocateBalloons(blkRef, matRot, acTrans, False)
        ' Balloons are moved with the same matrix before they are redrawn, so they follow the
        ' rotated symbol.
        oSymbolProperty.ReDrawSymbolsBalloons(blkRef.ObjectId, True, False)

        Dim attcol As AttributeCollection, oEntity As Entity, objId As ObjectId
        Dim bref As BlockReference, IDCol As Collection
        Dim oAttributeReference As AttributeReference

        ' Nested block references get their attributes counter-rotated, MText and DBText are
        ' counter-rotated, and attribute references other than ITEM# are moved with the block but
        ' keep their angle.
        While blkEnum.MoveNext()
            oEntity = acTrans.GetObject(blkEnum.Current, OpenMode.ForWrite)
            If TypeOf (oEntity) IsNot AttributeReference Then
                If TypeOf (oEntity) Is BlockReference Then
                    bref = oEntity

                    ' Get the attributes collection
                    IDCol = New Collection
                    attcol = bref.AttributeCollection
                    For Each objId In attcol
                        oAttributeReference = acTrans.GetObject(objId, OpenMode.ForWrite)
                        ' Blank attributes are skipped, so no extents are measured for them.
                        If oAttributeReference.TextString.Trim() = String.Empty Then
                            Continue For
                        End If
                        Dim oTextExtent As Extents3d = oAttributeReference.GeometricExtents()

                        ' Subtracting the angle cancels the block's rotation for this text; the
                        ' extents taken before and after the change are passed to
                        ' GetLocationAfterReset to set the new position.
                        oAttributeReference.Rotation = oAttributeReference.Rotation - RotationAngle
                        oAttributeReference.Position = GetLocationAfterReset(oAttributeReference.Position, oTextExtent, oAttributeReference.GeometricExtents)

                    Next
                ElseIf (TypeOf (oEntity) Is MText) Then
                    Dim oMText = DirectCast(oEntity, MText)
                    If oMText.Text.Trim() = String.Empty Then
                        ' Blank MText is skipped and the loop moves on to the next entity.
                        Continue While
                    End If
                    ' Any exception while measuring or changing this MText is swallowed, and the
                    ' loop continues with the next entity.
                    Try
                        Dim oTextExtent As Extents3d = GetMTextExtents(oMText)
                        oMText.Rotation = oMText.Rotation - RotationAngle
                        oMText.Location = GetLocationAfterReset(oMText.Location, oTextExtent, GetMTextExtents(oMText))
                    Catch ex As Exception

                    End Try

                ElseIf (TypeOf (oEntity) Is DBText) Then
                    Dim oDBText = DirectCast(oEntity, DBText)
                    If oDBText.TextString.Trim() = String.Empty Then
                        Continue While
                    End If
                    Try
                        Dim oTextExtent As Extents3d = oDBText.GeometricExtents
                        Dim MaxP As Point3d = oTextExtent.MaxPoint
                        Dim MinP As Point3d = oTextExtent.MinPoint
                        ' Centre of the text's box, e.g. MinP (2,1) and MaxP (6,3) give (4,2,0).
                        Dim ptCtrd As Point3d = New Point3d(MinP.X + (MaxP.X - MinP.X) / 2, MinP.Y + (MaxP.Y - MinP.Y) / 2, 0)

                        ' Rotating by the negative angle about the text's own centre cancels the
                        ' block's rotation while keeping the text roughly in place.
                        oDBText.TransformBy(Matrix3d.Rotation(-RotationAngle, Vector3d.ZAxis, ptCtrd))
                        oDBText.Position = GetLocationAfterReset(oDBText.Position, oTextExtent, oDBText.GeometricExtents)

                    Catch ex As Exception

                    End Try

                End If

            Else
                Dim oAttr As AttributeReference = DirectCast(oEntity, AttributeReference)
                If oAttr.Tag.ToUpperInvariant <> "ITEM#" Then
                    ' TransformBy adds RotationAngle and moves the position around the pivot; the
                    ' subtraction below brings the angle back, so the net rotation is unchanged.
                    oAttr.TransformBy(matRot)
                    If oAttr.TextString.Trim() = String.Empty Then
                        Continue While
                    End If
                    Dim oTextExtent As Extents3d = oAttr.GeometricExtents
                    oAttr.Rotation = oAttr.Rotation - RotationAngle
                    oAttr.Position = GetLocationAfterReset(oAttr.Position, oTextExtent, oAttr.GeometricExtents)

                End If
            End If
        End While

        ' The current UCS Z axis is the axis used below to turn the reference's own attributes
        ' back.
        Dim oUcs As Matrix3d = acDoc.Editor.[CurrentUserCoordinateSystem]
        Dim oCS As CoordinateSystem3d = oUcs.CoordinateSystem3d

        attcol = blkRef.AttributeCollection

        For Each objId In attcol
            If objId.IsErased() = True Then
                Continue For
            End If
            oAttributeReference = acTrans.GetObject(objId, OpenMode.ForWrite)

            ' And binds tighter than Or, so the test is (tag has Solenoid and has Function or ID)
            ' or the tag is exactly ITEM#; this ITEM# check is case-sensitive, unlike the
            ' ToUpperInvariant check in the loop.
            If oAttributeReference.Tag.Trim().Contains("Solenoid") = True And (oAttributeReference.Tag.Trim.Contains("Function") = True Or oAttributeReference.Tag.Trim.Contains("ID") = True) Or oAttributeReference.Tag.Equals("ITEM#") Then
                If oAttributeReference.TextString <> "" Then
                    Dim oAttibuteRef As AttributeReference = oAttributeReference
                    Dim oTextExtent As Extents3d = oAttibuteRef.GeometricExtents
                    Dim MaxP As Point3d = oTextExtent.MaxPoint
                    Dim MinP As Point3d = oTextExtent.MinPoint
                    Dim ptTextCtr As Point3d = New Point3d(MinP.X + (MaxP.X - MinP.X) / 2, MinP.Y + (MaxP.Y - MinP.Y) / 2, 0)

                    ' These attributes were rotated along with the reference; rotating them by the
                    ' negative angle about their own centre turns them back to their earlier angle
                    ' in place.
                    oAttibuteRef.TransformBy(Matrix3d.Rotation(-RotationAngle, oCS.Zaxis, ptTextCtr))
                End If
            End If
        Next

        ' Called only after all transforms, so it works on the final geometry.
        UpdateFlipXData(blkRef, acTrans, False, False, True)
    End Sub
#End Region

#Region "Grip move stacked symbols"
    ''' <summary>
    ''' Returns True when the block is part of a stack and moves every non-erased partner by
    ''' displacement; the dragged block itself is skipped. Returns False and moves nothing when the
    ''' block is not stacked.
    ''' </summary>
    Public Shared Function GripMoveStackedSymbol(ByVal acTrans As Transaction, ByVal OBlockRef As BlockReference, ByVal displacement As Matrix3d) As Boolean
        Dim StackedID As Integer
        Dim StackedIdCol As New ObjectIdCollection
        If IsStackedSymbols(OBlockRef.ObjectId, StackedIdCol, StackedID) = True Then
            For Each StackedObjId As ObjectId In StackedIdCol
                If Not OBlockRef.ObjectId.Equals(StackedObjId) Then
                    If Not StackedObjId.IsErased Then
                        MoveSelectedSymbolPart(StackedObjId, displacement, acTrans, False)
                    End If
                End If
            Next
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Unlike GripMoveStackedSymbol, this moves every non-erased stack member, including OBlockRef
    ''' itself, and reports nothing.
    ''' </summary>
    Public Shared Sub GripMoveStackedSymbolForGripMove(ByVal acTrans As Transaction, ByVal OBlockRef As BlockReference, ByVal displacement As Matrix3d)
        Dim StackedID As Integer
        Dim StackedIdCol As New ObjectIdCollection
        If IsStackedSymbols(OBlockRef.ObjectId, StackedIdCol, StackedID) = True Then
            For Each StackedObjId As ObjectId In StackedIdCol
                If Not StackedObjId.IsErased Then
                    MoveSelectedSymbolPart(StackedObjId, displacement, acTrans, False)
                End If
            Next
        End If
    End Sub
#End Region

#Region "Stack symbols"
    ''' <summary>
    ''' The block must be open for read, because UpgradeOpen is called on it; DowngradeOpen puts it
    ''' back in read mode afterwards.
    ''' </summary>
    Public Shared Sub DeleteStackXData(ByVal oBlockRef As BlockReference)
        Dim rb As ResultBuffer
        rb = oBlockRef.GetXDataForApplication(StackXData)

        If rb IsNot Nothing Then
            oBlockRef.UpgradeOpen()
            ' A buffer holding only the application name removes this application's stacking
            ' values from the block.
            oBlockRef.XData = New ResultBuffer(New TypedValue(1001, StackXData))
            oBlockRef.DowngradeOpen()
        End If
    End Sub
#End Region

#Region "Get the port position 5-none,0-top,1-bottom,2-left,4-right"
    ''' <summary>
    ''' Returns 0 for top, 1 for bottom, 2 for left and 4 for right; it never returns 3. It returns
    ''' 5 when no side is touched, when LineID is not a polyline, or when an exception occurs.
    ''' </summary>
    Public Shared Function PortPositionOnEnvelope(ByVal LineID As ObjectId, ByVal PortSymbol As BlockReference) As Integer
        Dim result As Integer = 5
        Dim MaxP As Point3d = PortSymbol.GeometryExtentsBestFit.MaxPoint
        Dim MinP As Point3d = PortSymbol.GeometryExtentsBestFit.MinPoint
        ' The rectangle is built only in memory from the port's best-fit extents and is never
        ' added to the database.
        Using mRectangle As Polyline = New Polyline()
        mRectangle.AddVertexAt(0, New Point2d(MinP.X, MinP.Y), 0, 0, 0)
        mRectangle.AddVertexAt(1, New Point2d(MaxP.X, MinP.Y), 0, 0, 0)
        mRectangle.AddVertexAt(2, New Point2d(MaxP.X, MaxP.Y), 0, 0, 0)
        mRectangle.AddVertexAt(3, New Point2d(MinP.X, MaxP.Y), 0, 0, 0)
        mRectangle.Closed = True
        Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Try
                Dim oEnv As Entity = tr.GetObject(LineID, OpenMode.ForRead)
                If TypeOf (oEnv) Is Polyline Then
                    Dim oPolyline As Polyline = DirectCast(oEnv, Polyline)
                    ' Only the first four vertices are used; a polyline with fewer vertices throws
                    ' here, the exception is caught, and the result stays 5.
                    Dim envelopes() As Line = {New Line(oPolyline.GetPoint3dAt(0), oPolyline.GetPoint3dAt(1)), _
                                             New Line(oPolyline.GetPoint3dAt(1), oPolyline.GetPoint3dAt(2)), _
                                             New Line(oPolyline.GetPoint3dAt(2), oPolyline.GetPoint3dAt(3)), _
                                             New Line(oPolyline.GetPoint3dAt(3), oPolyline.GetPoint3dAt(0))}
                    Try

                    Dim ExtraArg1 As IntPtr = 0
                    Dim ExtraArg2 As IntPtr = 0
                    Dim ptCol As Point3dCollection
                    Dim HLine As New List(Of Line)
                    Dim VLine As New List(Of Line)
                    For i As Integer = 0 To 3
                        ' An edge counts as horizontal when its ends differ by at most 0.1 in Y,
                        ' e.g. (0,0) to (10,0.05); otherwise it counts as vertical when they
                        ' differ by at most 0.1 in X.
                        If Math.Abs(envelopes(i).StartPoint.Y - envelopes(i).EndPoint.Y) <= 0.1 Then
                            HLine.Add(envelopes(i))
                        ElseIf Math.Abs(envelopes(i).StartPoint.X - envelopes(i).EndPoint.X) <= 0.1 Then
                            VLine.Add(envelopes(i))
                        End If
                    Next
                    ptCol = New Point3dCollection
                    Dim oLineDic As New Dictionary(Of String, Line)

                    ' Exactly two horizontal and two vertical edges are needed; with fewer,
                    ' indexing throws and the result stays 5. The edge with the larger Y becomes
                    ' TOP.
                    If HLine(0).StartPoint.Y > HLine(1).EndPoint.Y Then
                        oLineDic.Add("TOP", HLine(0))
                        oLineDic.Add("BOTTOM", HLine(1))
                    Else
                        oLineDic.Add("TOP", HLine(1))
                        oLineDic.Add("BOTTOM", HLine(0))
                    End If

                    If VLine(0).StartPoint.X > VLine(1).EndPoint.X Then
                        oLineDic.Add("RIGHT", VLine(0))
                        oLineDic.Add("LEFT", VLine(1))
                    Else
                        oLineDic.Add("RIGHT", VLine(1))
                        oLineDic.Add("LEFT", VLine(0))
                    End If

                    ' Edges are tested in the order they were added (TOP, BOTTOM, RIGHT, LEFT),
                    ' and the first one that meets the rectangle decides the result, so a port on
                    ' a top-right corner gets 0.
                    For Each oLine As KeyValuePair(Of String, Line) In oLineDic
                        oLine.Value.IntersectWith(mRectangle, Intersect.OnBothOperands, ptCol, ExtraArg1, ExtraArg2)
                        If ptCol.Count > 0 Then
                            If oLine.Key = "TOP" Then
                                Return 0
                            ElseIf oLine.Key = "BOTTOM" Then
                                Return 1
                            ElseIf oLine.Key = "LEFT" Then
                                Return 2
                            ElseIf oLine.Key = "RIGHT" Then
                                Return 4
                            End If
                        End If

                    Next
                    Finally
                        For Each envLine As Line In envelopes
                            envLine.Dispose()
                        Next
                    End Try
                End If

                ' Nothing is written, so the commit changes nothing. The early Returns leave the
                ' Using block without a commit, which disposes and aborts the transaction.
                tr.Commit()
            Catch ex As Exception
                tr.Abort()
            End Try
        End Using
        End Using
        Return result
    End Function
#End Region

    ''' <summary>
    ''' The block must be open for read, because UpgradeOpen is called on it. The first EnvelopeData
    ''' value with type code 50 is taken as the angle; if none exists, dAngle stays 0.
    ''' </summary>
    Public Shared Sub RemoveXdataFromPort(ByVal tr As Transaction, ByVal blkRef As BlockReference)
        Dim acDoc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim oEnvelopeXdata As New ResultBuffer
        oEnvelopeXdata = blkRef.GetXDataForApplication("EnvelopeData")
        If oEnvelopeXdata IsNot Nothing Then
            Dim dAngle As Double
            Dim EnumxdataData As ResultBufferEnumerator = oEnvelopeXdata.GetEnumerator()
            While EnumxdataData.MoveNext()
                Dim typeValue As TypedValue = EnumxdataData.Current
                If typeValue.TypeCode = 50 Then
                    dAngle = typeValue.Value
                    Exit While
                End If
            End While
            blkRef.UpgradeOpen()
            ' The block is rotated back by the negated stored value before that value is cleared.
            RotateSymbol(tr, blkRef, -dAngle)
            blkRef.XData = New ResultBuffer(New TypedValue(1001, "EnvelopeData"))
        End If
    End Sub

    ''' <summary>
    ''' A left-to-right horizontal line keeps Rotation unchanged and returns 0; right-to-left sets
    ''' 180; upward vertical sets 90; downward vertical sets -90. For example, (0,10) to (0,0) sets
    ''' Rotation to -π/2 and returns -90. Any other line leaves Rotation unchanged and returns 0.
    ''' </summary>
    Private Shared Function RotateExternalPortMoveToEnvelope(ByVal acLine As Line, ByVal oPortBlk As BlockReference) As Double
        Dim dRot As Integer
        If Math.Abs(acLine.StartPoint.Y - acLine.EndPoint.Y) <= 0.1 Then
            If acLine.StartPoint.X < acLine.EndPoint.X Then

            ElseIf acLine.StartPoint.X > acLine.EndPoint.X Then
                dRot = 180
                oPortBlk.Rotation = Math.PI / 180 * dRot
            End If
        ElseIf Math.Abs(acLine.StartPoint.X - acLine.EndPoint.X) <= 0.1 Then
            If acLine.StartPoint.Y < acLine.EndPoint.Y Then
                dRot = 90
                oPortBlk.Rotation = Math.PI / 180 * dRot
            ElseIf acLine.StartPoint.Y > acLine.EndPoint.Y Then
                dRot = -90
                oPortBlk.Rotation = Math.PI / 180 * dRot
            End If
        End If
        Return dRot
    End Function


End Class
End Namespace
