Option Explicit On
Imports System.Xml.Linq
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports HyDrawCAD.In_Out_Connection
Imports HyDrawCAD.Settings
Imports HyDrawCAD.DataInterface
Imports HyDrawCAD.CommonFunction
Imports VestLocalization
Imports HyDrawCAD.Common.Utils
Imports System.Collections.Generic
Imports Autodesk.AutoCAD.Windows
Imports System.Windows.Forms

Partial Public Class SymbolProperty


    ''' <summary>
    ''' Envelope variant of AlignBalloons. The stepping and recursion are identical, but the labels
    ''' are separate DBText entities listed by the envelope polyline rather than attributes of a
    ''' block reference. AlignedBalloonIDs maps each neighbour of RefBalloonID to its side code R,
    ''' L, T or B, as produced by GetAlignedBalloonIds.
    ''' </summary>
    Private Sub AlignBalloonsForEnvelope(ByVal acTrans As Transaction, _
                                           ByVal AlignedBalloonIDs As Dictionary(Of ObjectId, String), _
                                           ByVal RefBalloonID As ObjectId, _
                                           ByVal TagNames As Microsoft.VisualBasic.Collection, _
                                           ByVal BalloonIDsToProcess As ObjectIdCollection, _
                                           ByVal oEnvelope As Polyline)
        Try
            ' The reference balloon's extents give its centre and full size, and these stay fixed
            ' for every neighbour placed in this call.
            Dim FirstBalloon As Entity = acTrans.GetObject(RefBalloonID, OpenMode.ForRead)
            Dim topRightIni As Point3d = FirstBalloon.GeometricExtents.MaxPoint
            Dim botLeftIni As Point3d = FirstBalloon.GeometricExtents.MinPoint
            Dim WIDIni As Double = topRightIni.X - botLeftIni.X
            Dim HEIGHTIni As Double = topRightIni.Y - botLeftIni.Y
            Dim CenterIni As New Point3d(botLeftIni.X + (topRightIni.X - botLeftIni.X) / 2, botLeftIni.Y + (topRightIni.Y - botLeftIni.Y) / 2, 0)

            For Each Row As KeyValuePair(Of ObjectId, String) In AlignedBalloonIDs
                Dim BalloonID As ObjectId = Row.Key
                Dim BallDirection As String = Row.Value
                ' TagNames is keyed by "k" plus the ObjectId text. A missing key throws, and the
                ' catch below then ends the whole pass, leaving balloons already moved where they
                ' are.
                Dim TagName As String = TagNames("k" & BalloonID.ToString)

                ' Builds the pool for the deeper call by dropping every balloon that shares this
                ' balloon's tag, this balloon included, so the next level cannot step back onto
                ' it.
                Dim SubAlignedBalloonIDsToProcess As New ObjectIdCollection

                For Each BalloonIDForNode As ObjectId In BalloonIDsToProcess
                    Dim SubTagName1 As String = TagNames("k" & BalloonIDForNode.ToString)
                    If SubTagName1 <> TagName Then
                        SubAlignedBalloonIDsToProcess.Add(BalloonIDForNode)
                    End If
                Next
                Dim NextAlignedBalloonIDs As Dictionary(Of ObjectId, String) = Nothing
                ' Neighbours of this balloon are looked up in the full current pool, not the
                ' narrowed one. The lookup happens before the balloon moves, so neighbours are
                ' judged by the original positions.
                NextAlignedBalloonIDs = GetAlignedBalloonIds(acTrans, BalloonIDsToProcess, BalloonID)
                Dim AlignedBalloon As Entity = acTrans.GetObject(BalloonID, OpenMode.ForRead)

                Dim topRight As Point3d = AlignedBalloon.GeometricExtents.MaxPoint
                Dim botLeft As Point3d = AlignedBalloon.GeometricExtents.MinPoint
                ' Half this balloon's width plus half the reference width is the centre-to-centre
                ' distance at which their sides touch. Example: reference extents (0,0)-(2,2) give
                ' CenterIni (1,1) and WIDIni 2. A neighbour at (2.03,0.52)-(3.03,1.52) has centre
                ' (2.53,1.02) and WID 0.5+1 = 1.5. For R, newCenter is then (2.5,1) and the
                ' displacement is (-0.03,-0.02).
                Dim WID As Double = (topRight.X - botLeft.X) / 2 + WIDIni / 2
                Dim HEIGHT As Double = (topRight.Y - botLeft.Y) / 2 + HEIGHTIni / 2
                Dim Center As New Point3d(botLeft.X + (topRight.X - botLeft.X) / 2, botLeft.Y + (topRight.Y - botLeft.Y) / 2, 0)
                Dim Disp As Matrix3d, newCenter As Point3d
                ' The direction code picks the side. The balloon's other coordinate is snapped to
                ' the reference centre, which removes small offsets across the line.
                Select Case BallDirection
                    Case "R"
                        newCenter = New Point3d(CenterIni.X + WID, CenterIni.Y, 0)
                        Disp = Matrix3d.Displacement(Center.GetVectorTo(newCenter))
                    Case "L"
                        newCenter = New Point3d(CenterIni.X - WID, CenterIni.Y, 0)
                        Disp = Matrix3d.Displacement(Center.GetVectorTo(newCenter))
                    Case "T"
                        newCenter = New Point3d(CenterIni.X, CenterIni.Y + HEIGHT, 0)
                        Disp = Matrix3d.Displacement(Center.GetVectorTo(newCenter))
                    Case "B"
                        newCenter = New Point3d(CenterIni.X, CenterIni.Y - HEIGHT, 0)
                        Disp = Matrix3d.Displacement(Center.GetVectorTo(newCenter))
                End Select
                AlignedBalloon.UpgradeOpen()
                AlignedBalloon.TransformBy(Disp)
                AlignedBalloon.DowngradeOpen()
                ' Labels get the balloon's displacement. newCenter is passed so that labels
                ' already close to the new spot stay put.
                MoveDisplayTextsForEnvelope(acTrans, oEnvelope, TagName, Disp, newCenter)
                ' Recursion continues from the balloon just placed, which becomes the reference,
                ' so a chain of balloons is aligned one link at a time.
                If NextAlignedBalloonIDs.Count > 0 Then
                    AlignBalloonsForEnvelope(acTrans, NextAlignedBalloonIDs, BalloonID, TagNames, SubAlignedBalloonIDsToProcess, oEnvelope)
                End If
            Next
        Catch ex As System.Exception

        End Try

    End Sub
    Private Sub MoveDisplayTextsForEnvelope(ByVal acTrans As Transaction, _
                ByVal oEnvelope As Polyline, _
                ByVal TagName As String, ByVal Displacement As Matrix3d, _
                ByVal newCenter As Point3d)
        ' Every label text listed by the envelope is checked. Handles that no longer resolve, or
        ' that point to erased objects, are skipped.
        Dim TextHandles As Microsoft.VisualBasic.Collection = GetEnvDisplayTextHandles(oEnvelope)
        For Each handle As String In TextHandles
            Dim DisplayTextID As ObjectId = GetObjectIDFromHandle(handle)
            If DisplayTextID.IsNull = False And DisplayTextID.IsErased = False Then
                Dim propText As DBText = acTrans.GetObject(DisplayTextID, OpenMode.ForRead)
                Dim PropInternalName As String = GetInternalNameofDBText(propText)
                ' The comparison between the internal name stored in the text's XML and the
                ' balloon tag ignores case.
                If PropInternalName.ToUpperInvariant = TagName.ToUpperInvariant Then
                    ' A text farther than the tolerance from the new centre is shifted by the
                    ' balloon's displacement, which keeps its offset from the balloon. Only
                    ' Position is changed.
                    If newCenter.DistanceTo(propText.Position) > BalloonAlignmentTolerance Then
                        propText.UpgradeOpen()
                        propText.Position = propText.Position.TransformBy(Displacement)
                        propText.DowngradeOpen()
                    End If
                End If
                propText.Dispose()
            End If
        Next

    End Sub

    ''' <summary>
    ''' Returns the text of the first IntName element anywhere in the XML stored as XData under
    ''' DisplayTextAppName. It returns an empty string when there is no such XData, when the XML
    ''' cannot be parsed, or when no IntName element exists.
    ''' </summary>
    Public Function GetInternalNameofDBText(ByVal propText As DBText) As String
        Try
            Dim rbDataIn As ResultBuffer = propText.GetXDataForApplication(DisplayTextAppName)
            If (rbDataIn IsNot Nothing) Then
                Dim strData As String = GetStrFromBuffer(rbDataIn)
                Dim xmlFrag As XDocument = XDocument.Parse(strData)
                Dim IntNames = From c In xmlFrag.Descendants("IntName") Select c
                ' Indexing a VB query result calls ElementAtOrDefault, so a missing IntName gives
                ' Nothing instead of throwing, and the next line checks for that.
                Dim IntName As XElement = IntNames(0)
                If IntName Is Nothing Then Return String.Empty
                Return IntName.Value.ToString
            End If
        Catch ex As System.Exception

        End Try

        Return String.Empty
    End Function
    ''' <summary>
    ''' Block-reference variant. It places each balloon in AlignedBalloonIDs flush against
    ''' RefBalloonID on its recorded side and moves the attribute whose tag matches the balloon. It
    ''' then recurses from that balloon over a pool narrowed by tag. Any exception ends the walk at
    ''' that point.
    ''' </summary>
    Private Sub AlignBalloons(ByVal acTrans As Transaction, _
                                           ByVal AlignedBalloonIDs As Dictionary(Of ObjectId, String), _
                                           ByVal RefBalloonID As ObjectId, _
                                           ByVal TagNames As Microsoft.VisualBasic.Collection, _
                                           ByVal BalloonIDsToProcess As ObjectIdCollection, _
                                           ByVal blkRef As BlockReference)
        Try
            Dim FirstBalloon As Entity = acTrans.GetObject(RefBalloonID, OpenMode.ForRead)
            Dim topRightIni As Point3d = FirstBalloon.GeometricExtents.MaxPoint
            Dim botLeftIni As Point3d = FirstBalloon.GeometricExtents.MinPoint
            Dim WIDIni As Double = topRightIni.X - botLeftIni.X
            Dim HEIGHTIni As Double = topRightIni.Y - botLeftIni.Y
            Dim CenterIni As New Point3d(botLeftIni.X + (topRightIni.X - botLeftIni.X) / 2, botLeftIni.Y + (topRightIni.Y - botLeftIni.Y) / 2, 0)

            For Each Row As KeyValuePair(Of ObjectId, String) In AlignedBalloonIDs
                Dim BalloonID As ObjectId = Row.Key
                Dim BallDirection As String = Row.Value
                ' The tag found here selects which attribute of blkRef moves with the balloon.
                Dim TagName As String = TagNames("k" & BalloonID.ToString)

                Dim SubAlignedBalloonIDsToProcess As New ObjectIdCollection

                For Each BalloonIDForNode As ObjectId In BalloonIDsToProcess
                    Dim SubTagName1 As String = TagNames("k" & BalloonIDForNode.ToString)
                    If SubTagName1 <> TagName Then
                        SubAlignedBalloonIDsToProcess.Add(BalloonIDForNode)
                    End If
                Next
                Dim NextAlignedBalloonIDs As Dictionary(Of ObjectId, String) = Nothing
                NextAlignedBalloonIDs = GetAlignedBalloonIds(acTrans, BalloonIDsToProcess, BalloonID)
                Dim AlignedBalloon As Entity = acTrans.GetObject(BalloonID, OpenMode.ForRead)

                Dim topRight As Point3d = AlignedBalloon.GeometricExtents.MaxPoint
                Dim botLeft As Point3d = AlignedBalloon.GeometricExtents.MinPoint
                ' Example of the flush fit above the reference: a reference at (0,0)-(2,2) and a 1
                ' by 1 balloon give HEIGHT 0.5 + 1 = 1.5. For T, newCenter is (1,2.5), so the
                ' balloon's bottom lands on the reference's top edge at Y 2.
                Dim WID As Double = (topRight.X - botLeft.X) / 2 + WIDIni / 2
                Dim HEIGHT As Double = (topRight.Y - botLeft.Y) / 2 + HEIGHTIni / 2
                Dim Center As New Point3d(botLeft.X + (topRight.X - botLeft.X) / 2, botLeft.Y + (topRight.Y - botLeft.Y) / 2, 0)
                Dim Disp As Matrix3d, newCenter As Point3d
                Select Case BallDirection
                    Case "R"
                        newCenter = New Point3d(CenterIni.X + WID, CenterIni.Y, 0)
                        Disp = Matrix3d.Displacement(Center.GetVectorTo(newCenter))
                    Case "L"
                        newCenter = New Point3d(CenterIni.X - WID, CenterIni.Y, 0)
                        Disp = Matrix3d.Displacement(Center.GetVectorTo(newCenter))
                    Case "T"
                        newCenter = New Point3d(CenterIni.X, CenterIni.Y + HEIGHT, 0)
                        Disp = Matrix3d.Displacement(Center.GetVectorTo(newCenter))
                    Case "B"
                        newCenter = New Point3d(CenterIni.X, CenterIni.Y - HEIGHT, 0)
                        Disp = Matrix3d.Displacement(Center.GetVectorTo(newCenter))
                End Select
                AlignedBalloon.UpgradeOpen()
                AlignedBalloon.TransformBy(Disp)
                AlignedBalloon.DowngradeOpen()
                ' The attribute moves by the same displacement as its balloon, so their relative
                ' offset is kept.
                MoveAttributeReference(acTrans, blkRef, TagName, Disp, newCenter)
                If NextAlignedBalloonIDs.Count > 0 Then
                    AlignBalloons(acTrans, NextAlignedBalloonIDs, BalloonID, TagNames, SubAlignedBalloonIDsToProcess, blkRef)
                End If
            Next
        Catch ex As System.Exception

        End Try

    End Sub
    ''' <summary>
    ''' Moves the alignment point of every attribute of blkRef whose tag equals TagName, ignoring
    ''' case, by Displacement. Attributes already within BalloonAlignmentTolerance of newCenter are
    ''' left untouched.
    ''' </summary>
    Public Sub MoveAttributeReference(ByVal acTrans As Transaction, ByVal blkRef As BlockReference, ByVal TagName As String, ByVal Displacement As Matrix3d, ByVal newCenter As Point3d)
        Dim attColl As AttributeCollection = blkRef.AttributeCollection
        For Each id As ObjectId In attColl
            Dim attRef As AttributeReference = acTrans.GetObject(id, OpenMode.ForRead)
            If attRef.Tag.ToUpperInvariant = TagName.ToUpperInvariant Then
                If newCenter.DistanceTo(attRef.AlignmentPoint) > BalloonAlignmentTolerance Then
                    attRef.UpgradeOpen()
                    attRef.AlignmentPoint = attRef.AlignmentPoint.TransformBy(Displacement)
                    attRef.DowngradeOpen()
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Classifies every balloon in BalloonObjIds by where it sits relative to BalloonID. A balloon
    ''' gets R or L when its centre matches the reference Y within 0.05 and lies no farther than the
    ''' touching distance plus 0.05. It gets T or B under the same test on X. Balloons that pass
    ''' neither test are left out, and an exception returns whatever was collected so far.
    ''' </summary>
    Private Function GetAlignedBalloonIds(ByVal acTrans As Transaction, ByVal BalloonObjIds As ObjectIdCollection, ByVal BalloonID As ObjectId) As Dictionary(Of ObjectId, String)
        Dim CurrentAlignedBalloonIDs As New Dictionary(Of ObjectId, String)
        Try
            Dim FirstBalloon As Entity = acTrans.GetObject(BalloonID, OpenMode.ForRead)
            Dim topRightIni As Point3d = FirstBalloon.GeometricExtents.MaxPoint
            Dim botLeftIni As Point3d = FirstBalloon.GeometricExtents.MinPoint
            Dim WIDIni As Double = topRightIni.X - botLeftIni.X
            Dim HEIGHTIni As Double = topRightIni.Y - botLeftIni.Y
            Dim CenterIni As New Point3d(botLeftIni.X + (topRightIni.X - botLeftIni.X) / 2, botLeftIni.Y + (topRightIni.Y - botLeftIni.Y) / 2, 0)

            For Each BalloonIdForNode As ObjectId In BalloonObjIds
                Dim AlignedBalloon As Entity = acTrans.GetObject(BalloonIdForNode, OpenMode.ForRead)
                Dim topRight As Point3d = AlignedBalloon.GeometricExtents.MaxPoint
                Dim botLeft As Point3d = AlignedBalloon.GeometricExtents.MinPoint
                Dim WID As Double = topRight.X - botLeft.X
                Dim HEIGHT As Double = topRight.Y - botLeft.Y
                ' The 0.05 slack lets balloons that nearly touch still count. Example: reference
                ' centre (1,1) with width 2. A 1-wide balloon centred at (2.53,1.02) has extraX
                ' 0.5+1+0.05 = 1.55 and a distance of about 1.530, so it is recorded as R. One
                ' centred at (2.6,1) is 1.6 away and is skipped.
                Dim extraX As Double = WID / 2 + WIDIni / 2 + 0.05
                Dim extraY As Double = HEIGHT / 2 + HEIGHTIni / 2 + 0.05
                Dim Center As New Point3d(botLeft.X + (topRight.X - botLeft.X) / 2, botLeft.Y + (topRight.Y - botLeft.Y) / 2, 0)
                ' The horizontal test runs first, so a balloon within 0.05 of the reference centre
                ' on both axes is only ever judged here.
                If Math.Abs(Center.Y - CenterIni.Y) < 0.05 And CenterIni.DistanceTo(Center) <= extraX Then

                    ' A balloon whose centre X equals the reference X exactly gets no entry, and
                    ' that includes the reference itself when it is in the pool.
                    If Center.X > CenterIni.X Then
                        CurrentAlignedBalloonIDs.Add(BalloonIdForNode, "R")
                    ElseIf Center.X < CenterIni.X Then
                        CurrentAlignedBalloonIDs.Add(BalloonIdForNode, "L")
                    End If
                ElseIf Math.Abs(Center.X - CenterIni.X) < 0.05 And CenterIni.DistanceTo(Center) <= extraY Then
                    If Center.Y > CenterIni.Y Then
                        CurrentAlignedBalloonIDs.Add(BalloonIdForNode, "T")
                    ElseIf Center.Y < CenterIni.Y Then
                        CurrentAlignedBalloonIDs.Add(BalloonIdForNode, "B")
                    End If
                End If
            Next
        Catch ex As System.Exception

        End Try
        Return CurrentAlignedBalloonIDs
    End Function
End Class
