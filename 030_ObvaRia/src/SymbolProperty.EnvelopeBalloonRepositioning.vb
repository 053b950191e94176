Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports System.Windows.Forms
Imports HyDrawCAD2024_Utility.CUtility
Imports HyDrawCAD2024_Utility
Imports Autodesk.AutoCAD.Colors
Imports HyDrawCADObjectsManager.ObjectsManager
Imports System.IO.File
Imports System.Linq
Imports HyDrawCAD_ObjectsManager
Imports DalriRio
Imports HyDrawCADCommonFunctions.CommonFunctions
Imports HyDrawCADSQLite.SQLDBFunctions
Imports HyDrawCADCommonFunctions.ConnectionsDataset
Imports HyDrawCADSQLite
Imports HyDrawSystem
Imports System.Windows.Forms.ToolStripMenuItem
Imports Autodesk.AutoCAD.Windows
Imports System.Drawing.Bitmap
Imports Autodesk.AutoCAD.Internal
Imports System.Collections.ObjectModel
Imports Autodesk.AutoCAD.PlottingServices
Imports System.Drawing
Imports Microsoft.VisualBasic.Devices
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports HyDrawCADCommonFunctions.ConnectionsDataset.Netlist
Imports AcadColor = Autodesk.AutoCAD.Colors.Color
Imports HyDrawCADCommonFunctions.ConnectionsDataset.CableConnections
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports HyDrawCADConnections.ConnectionObjectClass
Imports HyDrawCADConnections
Imports HyDrawCADDesignNote
Imports HyDrawCADDesignNote.DailyDesignNote_Functions
Imports CalvaTec

Partial Public Class SymbolProperty

    ''' <summary>
    ''' Moves one accessory ID text, and its balloon when AccryBalloonObjID is not null, so it sits
    ''' against the entity it stacks on: the item balloon for accessory 0, otherwise the previous
    ''' accessory. Both sides are measured by geometric extents, and a target midpoint is computed
    ''' from the quadrant and AutoStackAccID. A single displacement is then applied to every moved
    ''' entity. All objects are opened through acTrans, so the caller's commit or abort decides
    ''' whether the moves stick.
    ''' </summary>
    Private Sub RePositionEnvelopeBalloonToAlign(ByVal acTrans As Transaction, ByVal AttributeObjId As ObjectId,
                                                 ByVal AccessoryID As String, ByVal AccryBalloonObjID As ObjectId,
                                                 ByVal oEnvelope As Polyline, ByVal isSubsys As Boolean,
                                                 Optional ByVal OriginalEntity As Polyline = Nothing)
        ' Takes the numeric suffix, so "AccessoryID3" gives 3; CInt throws if what remains after
        ' removing the prefix is not numeric.
        Dim int_AccID As Integer = CInt(AccessoryID.Replace(strAccessoryID, String.Empty))
        Dim strItemBalloonID As String
        Dim strItemIDName As String
        ' Chains each accessory onto its predecessor: 0 targets the item balloon, 3 targets
        ' "AccessoryID2".
        If int_AccID = 0 Then
            strItemBalloonID = strItemIDTag
            strItemIDName = strItemIDIntName
        Else
            ' The subtraction binds tighter than &, so the number is reduced before it is
            ' concatenated.
            strItemBalloonID = strAccessoryID & int_AccID - 1
            strItemIDName = strItemBalloonID
        End If
        Dim objIDs As ObjectIdCollection
        Dim strEnvHandle As String
        Dim PrimaryEnvHandlesCollection As Collection

        ' In ref-edit mode with an original entity given, balloons and display texts are looked up
        ' from OriginalEntity and the subsystem flag is forced False; otherwise they come from
        ' oEnvelope with isSubsys as given. strEnvHandle, the handle value as a decimal string, is
        ' what display texts must match below.
        If IsRefEditMode(acDocument) And OriginalEntity IsNot Nothing Then
            objIDs = GetBalloonObjectIDs(OriginalEntity.Handle, strItemBalloonID, False)
            strEnvHandle = OriginalEntity.Handle.Value.ToString ' Primary Envelope Handle
            PrimaryEnvHandlesCollection = GetEnvDisplayTextHandlesInRefEditMode(OriginalEntity)
        Else
            objIDs = GetBalloonObjectIDs(oEnvelope.Handle, strItemBalloonID, isSubsys)
            strEnvHandle = oEnvelope.Handle.Value.ToString ' Primary Envelope Handle
            PrimaryEnvHandlesCollection = GetEnvDisplayTextHandles(oEnvelope)
        End If
        Dim maxpt As Point3d
        Dim minpt As Point3d
        Dim strTempitemBalloonText As String = ""
        ' Temp_dblmaxZ is not assigned anywhere in this method, so it is 0 when the loop compares
        ' against it.
        Dim Temp_dblmaxZ As Integer
        ' Item display text found by the loop; its extents are the fallback size and its Position
        ' decides the quadrant, so the code after the loop relies on it having been found.
        Dim ObjectBalloonHandle As DBText = Nothing

        ' Scans the envelope's display texts for the first non-blank DBText whose internal name is
        ' strItemIDName and whose owning envelope handle equals strEnvHandle.
        For Each strTempBalloonHandle As String In PrimaryEnvHandlesCollection ' Search for AccessoryID-Balloon #
            Dim objBalloonId = GetObjectIDFromHandle(strTempBalloonHandle)
            ' Null or erased handles are skipped rather than opened.
            If Not objBalloonId.IsNull And Not objBalloonId.IsErased Then
                Dim tObj As Entity = acTrans.GetObject(objBalloonId, OpenMode.ForRead)
                If TypeOf tObj Is DBText Then
                    Dim oNewDBText As DBText = tObj
                    tObj = Nothing
                    Dim strtempInternalName = GetInternalNameofDBText(oNewDBText)
                    Dim pritempEnvhandle = GetEnvHandleOfDisplayText(oNewDBText)
                    If pritempEnvhandle = strEnvHandle Then
                        If oNewDBText.TextString.Trim <> String.Empty And strtempInternalName = strItemIDName Then
                            ' The first name match is kept whatever its X, and the loop ends
                            ' there.
                            If ObjectBalloonHandle Is Nothing OrElse oNewDBText.Position.X > Temp_dblmaxZ Then
                                ObjectBalloonHandle = oNewDBText
                            End If
                            Exit For
                        End If
                    End If
                End If
            End If
        Next
        If ObjectBalloonHandle Is Nothing Then Exit Sub
        ' A balloon from GetBalloonObjectIDs takes priority as the alignment target, and only the
        ' first ID is measured.
        Dim objBalloons = objIDs
        If objBalloons.Count > 0 Then
            Dim tObj As Entity = acTrans.GetObject(objBalloons(0), OpenMode.ForRead)
            maxpt = tObj.GeometricExtents.MaxPoint
            minpt = tObj.GeometricExtents.MinPoint
        Else
            ' Without a balloon, the item display text is measured instead.
            If ObjectBalloonHandle.TextString <> String.Empty Then
                maxpt = ObjectBalloonHandle.GeometricExtents.MaxPoint
                minpt = ObjectBalloonHandle.GeometricExtents.MinPoint
            Else
                ' A blank text has no meaningful extents, so one "W" is written, measured and
                ' removed again, giving a one-character size; the object is upgraded for this edit
                ' and then downgraded, because it was opened for read.
                ObjectBalloonHandle.UpgradeOpen()
                ObjectBalloonHandle.TextString = "W"
                maxpt = ObjectBalloonHandle.GeometricExtents.MaxPoint
                minpt = ObjectBalloonHandle.GeometricExtents.MinPoint
                ObjectBalloonHandle.TextString = String.Empty
                ObjectBalloonHandle.DowngradeOpen()
            End If
        End If
        ' Example: extents (10,20)-(14,23) give width 4, height 3 and midpoint (12,21.5); Z is
        ' flattened to 0.
        Dim balloonWidth As Double = maxpt.X - minpt.X
        Dim balloonHeight As Double = maxpt.Y - minpt.Y
        Dim BalloonMidPoint As New Point3d(minpt.X + (maxpt.X - minpt.X) / 2, minpt.Y + (maxpt.Y - minpt.Y) / 2, 0)   'new midpoint
        ' Opened for write because its Position and AlignmentPoint are changed below.
        Dim AccessoryIDtext As DBText = acTrans.GetObject(AttributeObjId, OpenMode.ForWrite)
        Dim MaxaccpointAlgn As Point3d
        Dim MinaccpointAlgn As Point3d
        Dim ObjectAccBalloon As Entity
        ' A null ObjectId has handle value 0, meaning the accessory has no balloon. Then the text
        ' alone is measured, using the same one-"W" approach when it is blank, and
        ' ObjectAccBalloon stays Nothing.
        If AccryBalloonObjID.Handle.Value = 0 Then
            ObjectAccBalloon = Nothing
            If AccessoryIDtext.TextString <> String.Empty Then
                MaxaccpointAlgn = AccessoryIDtext.GeometricExtents.MaxPoint
                MinaccpointAlgn = AccessoryIDtext.GeometricExtents.MinPoint
            Else
                AccessoryIDtext.TextString = "W"
                MaxaccpointAlgn = AccessoryIDtext.GeometricExtents.MaxPoint
                MinaccpointAlgn = AccessoryIDtext.GeometricExtents.MinPoint
                AccessoryIDtext.TextString = String.Empty
            End If
        Else
            ' With a balloon, the balloon's extents define the accessory's size and midpoint, and
            ' it is opened for write so it can move with the text.
            ObjectAccBalloon = acTrans.GetObject(AccryBalloonObjID, OpenMode.ForWrite)
            MaxaccpointAlgn = ObjectAccBalloon.GeometricExtents.MaxPoint
            MinaccpointAlgn = ObjectAccBalloon.GeometricExtents.MinPoint
        End If

        Dim AccBalloonWidth As Double = MaxaccpointAlgn.X - MinaccpointAlgn.X
        Dim AccBalloonHeight As Double = MaxaccpointAlgn.Y - MinaccpointAlgn.Y
        ' The midpoint comes from the unpadded extents; the padding added below changes only the
        ' sizes.
        Dim AccBalloonMidPoint As New Point3d _
            (MinaccpointAlgn.X + (MaxaccpointAlgn.X - MinaccpointAlgn.X) / 2,
             MinaccpointAlgn.Y + (MaxaccpointAlgn.Y - MinaccpointAlgn.Y) / 2, 0)     'new accessoryID midpoint

        If ObjSettingsutility Is Nothing Then
            ObjSettingsutility = CUtility.ReadData(acDocument)
        End If
        ' Text-only accessories get a gap: 0.09 on each size for imperial drawings, 2.5 otherwise.
        ' Because the new midpoint is offset by half the padded size, a 0.09 pad shifts the text
        ' 0.045 farther from the target, and the padding also widens the overlap checks.
        If AccryBalloonObjID.Handle.Value = 0 Then
            If ObjSettingsutility.DrawingUnit = Settings.EnumUnitType.kImperial Then
                AccBalloonHeight = AccBalloonHeight + 0.09
                AccBalloonWidth = AccBalloonWidth + 0.09
            Else
                AccBalloonHeight = AccBalloonHeight + 2.5
                AccBalloonWidth = AccBalloonWidth + 2.5
            End If
        End If
        Dim Maxheight As Double
        Dim strquadrant As String
        ' The quadrant is computed from the item display text's position; only the four strings
        ' below are handled, so any other value leaves everything in place.
        strquadrant = GetQuadrantForEnvelopeItemID(acTrans, oEnvelope.ObjectId, ObjectBalloonHandle.Position)
        ' LeftToRight places the accessory beside the target at the target's midpoint Y: to the
        ' right of it in RIGHT quadrants, to the left in LEFT quadrants. An AutoStackAccID other
        ' than the two handled values moves nothing.
        If ObjSettingsutility.AutoStackAccID = Settings.EnumAutoStackAccessoryID.LeftToRight Then
            ' Maxheight takes the taller of the two heights and serves as the same-row tolerance.
            If balloonHeight >= AccBalloonHeight Then
                Maxheight = balloonHeight
            Else
                Maxheight = AccBalloonHeight
            End If
            ' Acts only when the bottoms are within that tolerance, meaning the two already share
            ' a row; for example, heights 3 and 2 allow a gap of up to 3 between the bottoms.
            If Math.Round(Math.Abs(minpt.Y - MinaccpointAlgn.Y), 4) <= Math.Round(Maxheight, 4) Then
                If strquadrant = "TOP|RIGHT" Then
                    ' Moves only when the left edges are closer than the two widths combined; for
                    ' example, widths 4 and 3 give 7, so a 5-unit gap moves the accessory and an
                    ' 8-unit gap leaves it.
                    If Math.Round(Math.Abs(MinaccpointAlgn.X - minpt.X), 4) < Math.Round(balloonWidth + AccBalloonWidth, 4) Then      'Check the width
                        ' Right-hand placement: with midpoint X 12, width 4 and accessory width 3,
                        ' the new midpoint X is 12+2+1.5=15.5, so the accessory's left edge at 14
                        ' meets the target's right edge.
                        Dim newAccBalloonMidPoint = New Point3d _
                            (BalloonMidPoint.X + balloonWidth / 2 + AccBalloonWidth / 2, BalloonMidPoint.Y, 0)    'new accessoryID midpoint
                        ' One displacement, from the current midpoint to the new one, is applied
                        ' alike to the balloon, the text Position and the AlignmentPoint, so their
                        ' relative layout is kept whatever the text justification.
                        Dim accMv = Matrix3d.Displacement(AccBalloonMidPoint.GetVectorTo(newAccBalloonMidPoint))
                        If AccryBalloonObjID.Handle.Value <> 0 Then ObjectAccBalloon.TransformBy(accMv)
                        AccessoryIDtext.Position = AccessoryIDtext.Position.TransformBy(accMv)
                        AccessoryIDtext.AlignmentPoint = AccessoryIDtext.AlignmentPoint.TransformBy(accMv)
                        ' The same matrix is handed on to RelocateConnectedIDsForEnvelope;
                        ' ObjectAccBalloon may be Nothing here when there is no balloon, and
                        ' OriginalEntity may be Nothing when it was not supplied.
                        RelocateConnectedIDsForEnvelope(acTrans, AccessoryID, ObjectAccBalloon, OriginalEntity, accMv, oEnvelope)
                    End If
                ElseIf strquadrant = "TOP|LEFT" Then
                    If Math.Round(Math.Abs(minpt.X - MinaccpointAlgn.X), 4) < Math.Round(balloonWidth + AccBalloonWidth, 4) Then      'Check the width
                        ' Left-hand placement mirrors the right: midpoint X 12 minus 2 minus 1.5
                        ' gives 8.5, which puts the accessory's right edge at 10, the target's
                        ' left edge.
                        Dim newAccBalloonMidPoint = New Point3d _
                            (BalloonMidPoint.X - balloonWidth / 2 - AccBalloonWidth / 2, BalloonMidPoint.Y, 0)    'new accessoryID midpoint
                        Dim accMv = Matrix3d.Displacement(AccBalloonMidPoint.GetVectorTo(newAccBalloonMidPoint))
                        If AccryBalloonObjID.Handle.Value <> 0 Then ObjectAccBalloon.TransformBy(accMv)
                        AccessoryIDtext.Position = AccessoryIDtext.Position.TransformBy(accMv)
                        AccessoryIDtext.AlignmentPoint = AccessoryIDtext.AlignmentPoint.TransformBy(accMv)
                        RelocateConnectedIDsForEnvelope(acTrans, AccessoryID, ObjectAccBalloon, OriginalEntity, accMv, oEnvelope)
                    End If
                ElseIf strquadrant = "BOTTOM|RIGHT" Then
                    ' BOTTOM quadrants use the same horizontal placement as the TOP quadrant on
                    ' the same side.
                    If Math.Round(Math.Abs(MinaccpointAlgn.X - minpt.X), 4) < Math.Round(balloonWidth + AccBalloonWidth, 4) Then      'Check the width
                        Dim newAccBalloonMidPoint = New Point3d _
                            (BalloonMidPoint.X + balloonWidth / 2 + AccBalloonWidth / 2, BalloonMidPoint.Y, 0)    'new accessoryID midpoint
                        Dim accMv = Matrix3d.Displacement(AccBalloonMidPoint.GetVectorTo(newAccBalloonMidPoint))
                        If AccryBalloonObjID.Handle.Value <> 0 Then ObjectAccBalloon.TransformBy(accMv)
                        AccessoryIDtext.Position = AccessoryIDtext.Position.TransformBy(accMv)
                        AccessoryIDtext.AlignmentPoint = AccessoryIDtext.AlignmentPoint.TransformBy(accMv)
                        RelocateConnectedIDsForEnvelope(acTrans, AccessoryID, ObjectAccBalloon, OriginalEntity, accMv, oEnvelope)
                    End If
                ElseIf strquadrant = "BOTTOM|LEFT" Then
                    If Math.Round(Math.Abs(minpt.X - MinaccpointAlgn.X), 4) < Math.Round(balloonWidth + AccBalloonWidth, 4) Then      'Check the width
                        Dim newAccBalloonMidPoint = New Point3d _
                            (BalloonMidPoint.X - balloonWidth / 2 - AccBalloonWidth / 2, BalloonMidPoint.Y, 0)    'new accessoryID midpoint
                        Dim accMv = Matrix3d.Displacement(AccBalloonMidPoint.GetVectorTo(newAccBalloonMidPoint))
                        If AccryBalloonObjID.Handle.Value <> 0 Then ObjectAccBalloon.TransformBy(accMv)
                        AccessoryIDtext.Position = AccessoryIDtext.Position.TransformBy(accMv)
                        AccessoryIDtext.AlignmentPoint = AccessoryIDtext.AlignmentPoint.TransformBy(accMv)
                        RelocateConnectedIDsForEnvelope(acTrans, AccessoryID, ObjectAccBalloon, OriginalEntity, accMv, oEnvelope)
                    End If
                End If
            End If
        ElseIf ObjSettingsutility.AutoStackAccID = Settings.EnumAutoStackAccessoryID.Leftside Then
            ' Leftside stacks vertically at the target's midpoint X: above it in TOP quadrants,
            ' below it in BOTTOM quadrants. Maxheight here holds the wider of the two widths and
            ' serves as the same-column tolerance.
            If balloonWidth >= AccBalloonWidth Then
                Maxheight = balloonWidth
            Else
                Maxheight = AccBalloonWidth
            End If
            ' Acts only when the left edges are within that tolerance, meaning the two already
            ' share a column.
            If Math.Round(Math.Abs(minpt.X - MinaccpointAlgn.X), 4) <= Math.Round(Maxheight, 4) Then
                If strquadrant = "TOP|RIGHT" Then
                    ' Moves only when the bottoms are closer than the two heights combined.
                    If Math.Round(Math.Abs(MinaccpointAlgn.Y - minpt.Y), 4) < Math.Round(balloonHeight + AccBalloonHeight, 4) Then      'Check the height
                        ' Above placement: midpoint Y 21.5, height 3 and accessory height 2 give
                        ' 21.5+1.5+1=24, so the accessory's bottom at 23 meets the target's top.
                        Dim newAccBalloonMidPoint = New Point3d _
                            (BalloonMidPoint.X, BalloonMidPoint.Y + balloonHeight / 2 + AccBalloonHeight / 2, 0)    'new accessoryID midpoint
                        Dim accMv = Matrix3d.Displacement(AccBalloonMidPoint.GetVectorTo(newAccBalloonMidPoint))
                        If AccryBalloonObjID.Handle.Value <> 0 Then ObjectAccBalloon.TransformBy(accMv)
                        AccessoryIDtext.Position = AccessoryIDtext.Position.TransformBy(accMv)
                        AccessoryIDtext.AlignmentPoint = AccessoryIDtext.AlignmentPoint.TransformBy(accMv)
                        RelocateConnectedIDsForEnvelope(acTrans, AccessoryID, ObjectAccBalloon, OriginalEntity, accMv, oEnvelope)
                    End If
                ElseIf strquadrant = "TOP|LEFT" Then
                    ' TOP|LEFT uses exactly the same above placement as TOP|RIGHT.
                    If Math.Round(Math.Abs(MinaccpointAlgn.Y - minpt.Y), 4) < Math.Round(balloonHeight + AccBalloonHeight, 4) Then      'Check the height
                        Dim newAccBalloonMidPoint = New Point3d _
                            (BalloonMidPoint.X, BalloonMidPoint.Y + balloonHeight / 2 + AccBalloonHeight / 2, 0)    'new accessoryID midpoint
                        Dim accMv = Matrix3d.Displacement(AccBalloonMidPoint.GetVectorTo(newAccBalloonMidPoint))
                        If AccryBalloonObjID.Handle.Value <> 0 Then ObjectAccBalloon.TransformBy(accMv)
                        AccessoryIDtext.Position = AccessoryIDtext.Position.TransformBy(accMv)
                        AccessoryIDtext.AlignmentPoint = AccessoryIDtext.AlignmentPoint.TransformBy(accMv)
                        RelocateConnectedIDsForEnvelope(acTrans, AccessoryID, ObjectAccBalloon, OriginalEntity, accMv, oEnvelope)
                    End If
                ElseIf strquadrant = "BOTTOM|RIGHT" Then
                    If Math.Round(Math.Abs(minpt.Y - MinaccpointAlgn.Y), 4) < Math.Round(balloonHeight + AccBalloonHeight, 4) Then      'Check the height
                        ' Below placement: 21.5-1.5-1=19, which puts the accessory's top at 20 on
                        ' the target's bottom.
                        Dim newAccBalloonMidPoint = New Point3d _
                            (BalloonMidPoint.X, BalloonMidPoint.Y - balloonHeight / 2 - AccBalloonHeight / 2, 0)    'new accessoryID midpoint
                        Dim accMv = Matrix3d.Displacement(AccBalloonMidPoint.GetVectorTo(newAccBalloonMidPoint))
                        If AccryBalloonObjID.Handle.Value <> 0 Then ObjectAccBalloon.TransformBy(accMv)
                        AccessoryIDtext.Position = AccessoryIDtext.Position.TransformBy(accMv)
                        AccessoryIDtext.AlignmentPoint = AccessoryIDtext.AlignmentPoint.TransformBy(accMv)
                        RelocateConnectedIDsForEnvelope(acTrans, AccessoryID, ObjectAccBalloon, OriginalEntity, accMv, oEnvelope)
                    End If
                ElseIf strquadrant = "BOTTOM|LEFT" Then
                    If Math.Round(Math.Abs(minpt.Y - MinaccpointAlgn.Y), 4) < Math.Round(balloonHeight + AccBalloonHeight, 4) Then      'Check the height
                        Dim newAccBalloonMidPoint = New Point3d _
                            (BalloonMidPoint.X, BalloonMidPoint.Y - balloonHeight / 2 - AccBalloonHeight / 2, 0)    'new accessoryID midpoint
                        Dim accMv = Matrix3d.Displacement(AccBalloonMidPoint.GetVectorTo(newAccBalloonMidPoint))
                        If AccryBalloonObjID.Handle.Value <> 0 Then ObjectAccBalloon.TransformBy(accMv)
                        AccessoryIDtext.Position = AccessoryIDtext.Position.TransformBy(accMv)
                        AccessoryIDtext.AlignmentPoint = AccessoryIDtext.AlignmentPoint.TransformBy(accMv)
                        ' As in every branch, the displacement is passed on only after the local
                        ' entities have moved.
                        RelocateConnectedIDsForEnvelope(acTrans, AccessoryID, ObjectAccBalloon, OriginalEntity, accMv, oEnvelope)
                    End If
                End If
            End If
        End If
    End Sub
End Class
