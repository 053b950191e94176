Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports acApp = Autodesk.AutoCAD.ApplicationServices.Core.Application
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Namespace Global.HyDrawCAD_CommonFunction
''' <summary>
''' Order matches the corner array built in GetDispMatrixForOutsideDP: top-left, MaxPoint as
''' top-right, bottom-right, MinPoint as bottom-left. The corner-mapping functions work on these
''' indexes.
''' </summary>
Public Enum Vertex
    topLeft
    topRight
    bottomRight
    bottomLeft
End Enum
''' <summary>
''' Holds one symbol rotation (direction, matrix, centre) and applies it to attribute
''' references. Attributes inside the symbol are rotated with the matrix and turned upright.
''' Groups outside the symbol are only displaced, so they keep their orientation.
''' </summary>
Public Class RelocateDisplayPropertiesAfterRotation
    ''' <summary>
    ''' When False, TransformDP empties the text of every ITEM# attribute it moves.
    ''' </summary>
    Public ItemIDPresent As Boolean = True
    Private ReadOnly rotateleft As Boolean
    Private ReadOnly rotationMatrix As Matrix3d
    Private ReadOnly symCenterPoint As Point3d
    ''' <summary>
    ''' Taken from the active document when the object is created, and used only for its
    ''' database in AdjustAlignment.
    ''' </summary>
    Dim acDoc As Document = acApp.DocumentManager.MdiActiveDocument

    Public Sub New(ByVal rotateleft As Boolean, ByVal rotationMatrix As Matrix3d, ByVal symCenterPoint As Point3d)
        Me.rotateleft = rotateleft
        Me.rotationMatrix = rotationMatrix
        Me.symCenterPoint = symCenterPoint
    End Sub
    ''' <summary>
    ''' Inside attributes are handled first, then each outside group. All objects are opened for
    ''' write in the caller's transaction, so the caller decides whether the changes are
    ''' committed.
    ''' </summary>
    Public Sub RelocateDisplayProperties(ByVal textInside As Dictionary(Of ObjectId, Boolean), ByVal acTrans As Transaction,
                                         ByVal GroupedDP As Dictionary(Of ObjectId, HashSet(Of ObjectId)))
        RelocateDPInsideSymbol(acTrans, textInside)
        RelocateDPOutsideSymbol(acTrans, GroupedDP)
    End Sub

    Private Sub RelocateDPOutsideSymbol(ByVal acTrans As Transaction, ByVal GroupedDP As Dictionary(Of ObjectId, HashSet(Of ObjectId)))
        For Each group As KeyValuePair(Of ObjectId, HashSet(Of ObjectId)) In GroupedDP
            ' Each group gets a single displacement, computed from the group's combined
            ' extents, so its members keep their layout relative to each other.
            RelocateEachOutsideGroup(acTrans, New List(Of ObjectId)(group.Value))
        Next
    End Sub

    Private Sub RelocateDPInsideSymbol(ByVal acTrans As Transaction, ByVal textInside As Dictionary(Of ObjectId, Boolean))
        Dim gextents As Extents3d
        ' Only entries marked True are processed, and erased ids are skipped. Errors while
        ' fixing orientation are swallowed per attribute, so one failing attribute does not
        ' stop the rest.
        For Each kvpAttids As KeyValuePair(Of ObjectId, Boolean) In textInside
            If kvpAttids.Key.IsErased Then Continue For
            If textInside(kvpAttids.Key) Then
                Dim attRef As New AttributeReference
                TransformDP(attRef, acTrans, kvpAttids.Key, rotationMatrix)
                Try
                    ' The box is measured after rotation but before the orientation fix,
                    ' recording where the rotated text sits.
                    gextents = MiscMethods.AttributeBounds(attRef)
                    SetOrientation(gextents, attRef)

                Catch ex As Exception
                End Try
            End If
        Next

    End Sub

    ''' <summary>
    ''' ITEM# is always made horizontal. Otherwise angles are compared to ten decimal places, so
    ''' a rotation of π becomes 0 and 3π/2 becomes π/2, whatever floating error the rotation
    ''' left.
    ''' </summary>
    Private Sub SetOrientation(ByVal gextents As Extents3d, ByVal attRef As AttributeReference)
        If attRef.Tag.ToUpperInvariant = "ITEM#" Then
            attRef.Rotation = 0
            Exit Sub
        End If

        If Math.Round(attRef.Rotation, 10) = Math.Round(Math.PI, 10) Then
            SetAttributeRotation(0, attRef, gextents)
        ElseIf Math.Round(attRef.Rotation, 10) = Math.Round(3 * Math.PI / 2, 10) Then
            SetAttributeRotation(Math.PI / 2, attRef, gextents)
        End If
    End Sub

    ''' <summary>
    ''' Sets the rotation, rebuilds any MText, and realigns before measuring the new box. It
    ''' then hands the alignment point with the pre-flip and post-flip boxes to the
    ''' CommonFunction helper.
    ''' </summary>
    Private Sub SetAttributeRotation(ByVal rotation As Double, ByVal attRef As AttributeReference, ByVal gextents As Extents3d)
        attRef.Rotation = rotation
        UpdateMtextAttribute(attRef)
        attRef.AdjustAlignment(acDoc.Database)
        Dim aextent As Extents3d = MiscMethods.AttributeBounds(attRef)
        CommonFunction.AfterChangingRotationDegreeRelocateAttToOriginalPosition(attRef.AlignmentPoint, gextents, aextent, attRef)
    End Sub

    Private Sub RelocateEachOutsideGroup(ByVal acTrans As Transaction, ByVal group As List(Of ObjectId))
        Dim dispMatrix As Matrix3d
        dispMatrix = GetDispMatrixForOutsideDP(group, acTrans)
        RelocateDP(group, acTrans, dispMatrix)
    End Sub

    ''' <summary>
    ''' Builds the group's bounding box and finds the corner nearest the symbol centre, then
    ''' rotates that corner with the symbol's matrix. It then picks the neighbouring corner for
    ''' the rotation direction and returns a displacement moving that neighbour onto the rotated
    ''' point. For example, if the nearest corner is bottom-left (3) and the symbol turns right,
    ''' top-left (0) is moved to where bottom-left rotated to.
    ''' </summary>
    Private Function GetDispMatrixForOutsideDP(ByVal _partialInOut As List(Of ObjectId), ByVal acTrans As Transaction) As Matrix3d
        Dim _groupExtents As Extents3d = CommonFunction.ExtentsofGroupedDP(_partialInOut, acTrans)
        Dim bbpoints As Point3d() =
                    {CommonFunction.GetTopLeftCornerPointOfBoundingBox(_groupExtents), _groupExtents.MaxPoint,
                    CommonFunction.GetBottomRightCornerPointOfBoundingBox(_groupExtents),
                     _groupExtents.MinPoint}
        Dim closestVertex As Integer
        Dim pointClosestToSymbolCenter As Point3d = GetPointClosestToSymbolCenter(bbpoints, closestVertex)
        Dim rotatedPointClosestToSymbolCenter As Point3d
        rotatedPointClosestToSymbolCenter = pointClosestToSymbolCenter.TransformBy(rotationMatrix)
        Dim translationVertex As Point3d
        translationVertex = New Point3d
        If rotateleft = True Then
            translationVertex = bbpoints(GetTranslationVertexWhenRotatedLeft(closestVertex))
        Else
            translationVertex = bbpoints(GetTranslationVertexWhenRotatedRight(closestVertex))
        End If
        Return Matrix3d.Displacement(translationVertex.GetVectorTo(rotatedPointClosestToSymbolCenter))
    End Function

    ''' <summary>
    ''' On ties the lower index wins. ClosestVertex is written only when a later corner is
    ''' nearer, so it must enter as 0; GetDispMatrixForOutsideDP passes a fresh Integer. The
    ''' Object result is converted back to Point3d by the caller.
    ''' </summary>
    Private Function GetPointClosestToSymbolCenter(ByVal bbpoints() As Point3d,
                                                   Optional ByRef ClosestVertex As Integer = 0) As Object
        Dim pointClosestToSymbolCenter As Point3d = bbpoints(0)
        Dim leastDistancceToSymbolCenter As Double = symCenterPoint.GetVectorTo(bbpoints(0)).Length
        Dim distanceToSymbolCenter As Double
        For i As Integer = 1 To bbpoints.Length - 1
            distanceToSymbolCenter = symCenterPoint.GetVectorTo(bbpoints(i)).Length
            If distanceToSymbolCenter < leastDistancceToSymbolCenter Then
                leastDistancceToSymbolCenter = distanceToSymbolCenter
                pointClosestToSymbolCenter = bbpoints(i)
                ClosestVertex = i
            End If
        Next
        Return pointClosestToSymbolCenter
    End Function

    ''' <summary>
    ''' Right rotation maps each corner index to the next one modulo 4: 0→1, 1→2, 2→3, 3→0. Any
    ''' other value returns the Integer default, 0.
    ''' </summary>
    Private Function GetTranslationVertexWhenRotatedRight(ByVal closestVertex As Integer) As Integer
        If closestVertex = 0 Then
            Return 1
        ElseIf closestVertex = 1 Then
            Return 2
        ElseIf closestVertex = 2 Then
            Return 3
        ElseIf closestVertex = 3 Then
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Left rotation maps each corner index to the previous one modulo 4: 0→3, 1→0, 2→1, 3→2.
    ''' </summary>
    Private Function GetTranslationVertexWhenRotatedLeft(ByVal closestVertex As Integer) As Byte
        If closestVertex = 0 Then
            Return 3
        ElseIf closestVertex = 1 Then
            Return 0
        ElseIf closestVertex = 3 Then
            Return 2
        ElseIf closestVertex = 2 Then
            Return 1
        End If
    End Function
    ''' <summary>
    ''' attRef is replaced by the object opened for write, so the placeholder the callers create
    ''' is discarded. Realigning after TransformBy keeps the alignment point consistent with the
    ''' moved text.
    ''' </summary>
    Private Sub TransformDP(ByRef attRef As AttributeReference,
              ByVal acTrans As Transaction, ByVal attid As ObjectId, ByVal transformMatrix As Matrix3d)
        attRef = acTrans.GetObject(attid, OpenMode.ForWrite)
        attRef.TransformBy(transformMatrix)
        attRef.AdjustAlignment(acDoc.Database)
        UpdateMtextAttribute(attRef)

        If Not ItemIDPresent Then
            If attRef.Tag.ToUpperInvariant.Equals("ITEM#") Then
                attRef.TextString = ""
            End If
        End If
    End Sub
    ''' <summary>
    ''' Only multiline attributes need their MText rebuilt after a geometry change, and the
    ''' rebuilt text is realigned again.
    ''' </summary>
    Private Sub UpdateMtextAttribute(ByVal attRef As AttributeReference)
        If attRef.IsMTextAttribute = True Then
            attRef.UpdateMTextAttribute()
            attRef.AdjustAlignment(acDoc.Database)
        End If
    End Sub

    ''' <summary>
    ''' The same displacement matrix is applied to every member of the group.
    ''' </summary>
    Private Sub RelocateDP(ByVal group As List(Of ObjectId), ByVal acTrans As Transaction, ByVal dispMatrix As Matrix3d)
        For Each gid As ObjectId In group
            Dim attRef As New AttributeReference
            TransformDP(attRef, acTrans, gid, dispMatrix)
        Next
    End Sub

End Class
End Namespace
