Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Text.RegularExpressions
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.ApplicationServices.Core.Application
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Imports Autodesk.AutoCAD.Runtime
Imports HyDraw.Connector3D.HyDrawConnectors
Imports HyDrawCAD.Common.Utility
Imports HyDrawCAD.Common.Utility.UtilityFunctions
Imports HyDrawCAD2026.LicenseCheck
Imports HyDrawLibraryManager.Utility
Imports HyDrawSystem.ConnectorDefinitions
Imports Application = Autodesk.AutoCAD.ApplicationServices.Application
Imports Vector = Autodesk.AutoCAD.Geometry.Vector3d
Imports Line = Autodesk.AutoCAD.DatabaseServices.Line
Imports LwPolyline = Autodesk.AutoCAD.DatabaseServices.Polyline

Partial Public Class AddSymbol
    Inherits System.Windows.Forms.Form

#Region "Methods"

    ' Proc to get the boundaing box of symbol irrespective of visible layer
    Public Sub GetBoundingBox(acDoc As Document, ForItemID As Boolean)
        ' The transaction is started before the lock is taken, and the Finally block releases the
        ' lock before disposing the transaction.
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Dim DocLock As DocumentLock = acDoc.LockDocument()
        Try
            ' Collects the attributes and solenoid text that are left out of the main extents, so
            ' the ForItemID pass can test them afterwards.
            Dim acEntColl As New ObjectIdCollection
            Dim acBlkTbl As BlockTable = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
            ' Model space is opened for write, but the body only reads from it and then downgrades
            ' it before committing.
            Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

            Dim acEnum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator()
            Dim IsFirstTime As Boolean = True
            ' iterate through each entity
            While acEnum.MoveNext()
                Dim ent As Entity = acTrans.GetObject(acEnum.Current, OpenMode.ForRead)
                ' Attribute definitions and references never count toward the first extents; they
                ' are only considered later if they touch the probe rectangle.
                If (TypeOf (ent) Is AttributeDefinition) Or (TypeOf (ent) Is AttributeReference) Then
                    acEntColl.Add(ent.ObjectId())
                    Continue While
                End If
                'Loop through all objects else symbol text i.e DBText for Solenoid symbol
                If ent.Visible Then
                    If TypeOf ent Is DBText Then
                        ' IsSolenoidTextEntity decides which DBText is held back; other text is
                        ' measured like any other geometry.
                        If IsSolenoidTextEntity(ent) Then
                            acEntColl.Add(ent.ObjectId())
                            Continue While
                        End If
                    End If

                    Dim ext As Extents3d = ent.GeometricExtents
                    ' The first visible entity replaces whatever the arrays held, so values from
                    ' an earlier call never leak into this result.
                    If IsFirstTime Then
                        minBoundryExt(0) = ext.MinPoint.X
                        minBoundryExt(1) = ext.MinPoint.Y
                        maxBoundryExt(0) = ext.MaxPoint.X
                        maxBoundryExt(1) = ext.MaxPoint.Y
                        IsFirstTime = False
                    Else
                        ' Union of extents: with a first box spanning X 0 to 5 and a second
                        ' spanning X -2 to 3, the minimum becomes -2 and the maximum stays 5.
                        If ext.MinPoint.X <= minBoundryExt(0) Then minBoundryExt(0) = ext.MinPoint.X
                        If ext.MinPoint.Y <= minBoundryExt(1) Then minBoundryExt(1) = ext.MinPoint.Y
                        If ext.MaxPoint.X >= maxBoundryExt(0) Then maxBoundryExt(0) = ext.MaxPoint.X
                        If ext.MaxPoint.Y >= maxBoundryExt(1) Then maxBoundryExt(1) = ext.MaxPoint.Y
                    End If
                End If
            End While
            ' Widens the bounds with any held-back attribute or solenoid text that overlaps a 10
            ' by 3 rectangle anchored at the lower-right corner of the symbol.
            If ForItemID Then
                'Here we are just add a polyline which will intersect with all entities and alter the bounding box according.
                Dim Offset As New Point3d(maxBoundryExt(0), minBoundryExt(1), 0)

                Dim wdt As Double = 3
                Dim len As Double = 10
                Dim gParPtr, gSubPtr As IntPtr
                gSubPtr = IntPtr.Zero
                gParPtr = IntPtr.Zero
                ' The rectangle lives only in memory and is never appended to model space, so it
                ' adds nothing to the drawing.
                Dim acPoly As New LwPolyline
                acPoly.AddVertexAt(0, New Point2d(Offset.X, Offset.Y), 0, 0, 0)
                acPoly.AddVertexAt(1, New Point2d(Offset.X + len, Offset.Y), 0, 0, 0)
                acPoly.AddVertexAt(2, New Point2d(Offset.X + len, Offset.Y + wdt), 0, 0, 0)
                acPoly.AddVertexAt(3, New Point2d(Offset.X, Offset.Y + wdt), 0, 0, 0)
                acPoly.Closed = True

                ' Entities are tested once, in collection order; after the rectangle moves,
                ' earlier entities are not tested again.
                For Each Id As ObjectId In acEntColl
                    Dim acEnt As Entity = acTrans.GetObject(Id, OpenMode.ForRead)
                    Dim IntPts = New Point3dCollection()
                    acPoly.IntersectWith(acEnt, Intersect.OnBothOperands, IntPts, gParPtr, gSubPtr)
                    ' Only entities that actually cross the rectangle's outline grow the bounds;
                    ' text lying wholly inside or outside it is ignored.
                    If IntPts.Count > 0 Then
                        Dim Ext As Extents3d = acEnt.GeometricExtents
                        If Ext.MinPoint.X <= minBoundryExt(0) Then minBoundryExt(0) = Ext.MinPoint.X
                        If Ext.MinPoint.Y <= minBoundryExt(1) Then minBoundryExt(1) = Ext.MinPoint.Y
                        If Ext.MaxPoint.X >= maxBoundryExt(0) Then maxBoundryExt(0) = Ext.MaxPoint.X
                        If Ext.MaxPoint.Y >= maxBoundryExt(1) Then maxBoundryExt(1) = Ext.MaxPoint.Y

                        ' The rectangle follows the lower-right corner: if an entity pushes max X
                        ' from 20 to 24, the rectangle now spans X 24 to 34, from the current min
                        ' Y up 3 units.
                        Dim NewOffset As New Point3d(maxBoundryExt(0), minBoundryExt(1), 0)
                        If Not NewOffset.IsEqualTo(Offset) Then
                            Offset = NewOffset
                            acPoly.SetPointAt(0, New Point2d(Offset.X, Offset.Y))
                            acPoly.SetPointAt(1, New Point2d(Offset.X + len, Offset.Y))
                            acPoly.SetPointAt(2, New Point2d(Offset.X + len, Offset.Y + wdt))
                            acPoly.SetPointAt(3, New Point2d(Offset.X, Offset.Y + wdt))
                        End If

                    End If
                Next
                acPoly.Dispose()
            End If
            acBlkTblRec.DowngradeOpen()
            acBlkTblRec.Dispose()
            acTrans.Commit()
        Catch ex As System.Exception
            ' On any exception the partial work is rolled back, but minBoundryExt and
            ' maxBoundryExt keep whatever values they had reached.
            acTrans.Abort()
        Finally
            ' Runs whether or not the measurement succeeded, so the screen is refreshed even after
            ' a failure.
            acDoc.Editor.UpdateScreen()
            DocLock.Dispose()
            acTrans.Dispose()
        End Try
    End Sub

    ' Proc to get the boundaing box of symbol irrespective of visible layer
    Private Sub GetBoundingBox(acModelSpaceBlkTblRec As BlockTableRecord, acTrans As Transaction)
        ' Uses the caller's transaction and model space record; unlike the public overload it
        ' neither locks, commits nor collects skipped entities.
        Try
            Dim acBlkTblRecEnum As BlockTableRecordEnumerator = acModelSpaceBlkTblRec.GetEnumerator()
            Dim IsFirstTime As Boolean = True
            ' iterate through each entity
            While acBlkTblRecEnum.MoveNext()
                Dim acEnt As Entity = acTrans.GetObject(acBlkTblRecEnum.Current, OpenMode.ForRead)
                ' Attributes are skipped outright here; there is no later pass that could add them
                ' back.
                If (TypeOf (acEnt) Is AttributeDefinition) Or (TypeOf (acEnt) Is AttributeReference) Then Continue While
                If acEnt.Visible Then
                    Dim ext As Extents3d = acEnt.GeometricExtents
                    If IsFirstTime Then
                        minBoundryExt(0) = ext.MinPoint.X
                        minBoundryExt(1) = ext.MinPoint.Y
                        maxBoundryExt(0) = ext.MaxPoint.X
                        maxBoundryExt(1) = ext.MaxPoint.Y
                        IsFirstTime = False
                    Else
                        If ext.MinPoint.X <= minBoundryExt(0) Then minBoundryExt(0) = ext.MinPoint.X
                        If ext.MinPoint.Y <= minBoundryExt(1) Then minBoundryExt(1) = ext.MinPoint.Y
                        If ext.MaxPoint.X >= maxBoundryExt(0) Then maxBoundryExt(0) = ext.MaxPoint.X
                        If ext.MaxPoint.Y >= maxBoundryExt(1) Then maxBoundryExt(1) = ext.MaxPoint.Y
                    End If
                End If
            End While
        Catch ex As System.Exception
            ' Failures are only logged, leaving the bounds as far as the loop got.
            writeLog("GetBoundingBox exception: " + ex.Message.ToString())
        End Try
    End Sub

    'This proc made a copy of main symbol and capture the image from it.
    Private Sub SaveImage(acTempDoc As Document, Optional IsImperial As Boolean = False)
        'ChangePortname Routine is used to rename the attribute of the ids which are not in service. e.g TSD- to SD-

        'Change the portname i.e from solenoid valve TSD- to only SD-
        ChangePortName(acTempDoc, IsImperial)

        'Change the layer state i.e All solenoid elements are frozen to get the right image and for purging.
        ChangeSolinoidLayerState(acTempDoc, False, False)
        ' The three preparation routines run before measuring, so the extents below are taken from
        ' the already altered temporary document.
        ChangeSymbolToNonColor(acTempDoc)

        'Extents of an entire AutoCAD drawing is to find the minimum and maximum points containing all objects within the drawing. AutoCAD calculates the smallest rectangular region that will contain all objects within the drawing when computed.
        Dim minExt(1) As Double
        ' If no visible entity is found, both arrays stay at zero and the width falls into the
        ' smallest size band.
        Dim maxExt(1) As Double

        Dim DocLock As DocumentLock = acTempDoc.LockDocument()
        Dim acTransData As Transaction = acTempDoc.Database.TransactionManager.StartTransaction()
        Try
            Dim acBlkTbl As BlockTable = acTransData.GetObject(acTempDoc.Database.BlockTableId, OpenMode.ForRead)
            Dim acBlkTblRec As BlockTableRecord = acTransData.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)
            Dim acEnum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator()
            Dim IsFirstTime As Boolean = True
            ' iterate through each entity
            While acEnum.MoveNext()
                Dim acEnt As Entity = acTransData.GetObject(acEnum.Current, OpenMode.ForRead)
                ' Attribute definitions are erased rather than skipped, so they are missing from
                ' both the extents and the captured image.
                If TypeOf (acEnt) Is AttributeDefinition Then
                    'Remove attributes from cloned (acTempDoc) doc because thay can disturb the image either small size or large size
                    acEnt.UpgradeOpen()
                    acEnt.Erase()
                ElseIf TypeOf acEnt Is DBText AndAlso IsSolenoidTextEntity(acEnt) Then
                    'Get solenoid signes from cloned (acTempDoc) doc.
                    If IsSolenoidTextEntity(acEnt) Then
                        ' Solenoid text is erased from the temporary document, so it neither
                        ' enlarges the image nor appears in it.
                        acEnt.UpgradeOpen()
                        acEnt.Erase()
                    End If
                Else
                    If acEnt.Visible Then
                        Dim ext As Extents3d = acEnt.GeometricExtents
                        If IsFirstTime Then
                            minExt(0) = ext.MinPoint.X
                            minExt(1) = ext.MinPoint.Y
                            maxExt(0) = ext.MaxPoint.X
                            maxExt(1) = ext.MaxPoint.Y
                            IsFirstTime = False
                        Else
                            If ext.MinPoint.X <= minExt(0) Then minExt(0) = ext.MinPoint.X
                            If ext.MinPoint.Y <= minExt(1) Then minExt(1) = ext.MinPoint.Y
                            If ext.MaxPoint.X >= maxExt(0) Then maxExt(0) = ext.MaxPoint.X
                            If ext.MaxPoint.Y >= maxExt(1) Then maxExt(1) = ext.MaxPoint.Y
                        End If
                    End If
                End If
            End While
            acBlkTbl.Dispose()
            acBlkTblRec.Dispose()
            ' Committing makes the erasures permanent in the temporary document before the capture
            ' reads it.
            acTransData.Commit()
        Catch ex As System.Exception
            acTransData.Abort()
            writeLog("SaveImage exception: " + ex.Message.ToString())
            Exit Sub
        Finally
            DocLock.Dispose()
            acTransData.Dispose()
        End Try

        ' Both values are UInt32, so every Double assigned to them is rounded to a whole number; a
        ' width of 1.6 is stored as 2.
        Dim Symwidth, height As UInt32
        Symwidth = Math.Abs(maxExt(0) - minExt(0))
        height = Math.Abs(maxExt(1) - minExt(1))
        If IsImperial = True Then
            ' Converts inches to millimetres from the measured extents, so a width of 1.6 becomes
            ' 40.64, which is stored as 41.
            Symwidth = Math.Abs(maxExt(0) - minExt(0)) * 25.4
            height = Math.Abs(maxExt(1) - minExt(1)) * 25.4
        End If
        Dim SymAspectRatio As Double
        ' Width is normalized into three bands: up to 20.32 it becomes 36; up to 45.72 it becomes
        ' 46; above that it becomes 54, and height is scaled by the same ratio.
        If Symwidth <= 20.32 Then
            Symwidth = 36
        ElseIf Symwidth < 45.72 Then
            Symwidth = 46
        Else
            ' With width 100 the ratio is 0.54356, so a height of 40 becomes 21.74 and is stored
            ' as 22. With width 51 the ratio is above 1, the test below fails, and height is left
            ' as it was.
            SymAspectRatio = 54.356 / Symwidth
            Symwidth = 54
            If height > (height * SymAspectRatio) Then height *= SymAspectRatio
        End If
        ' Adds a margin and scales to capture size; for width 36 this gives 36.508 × 4 = 146.032,
        ' stored as 146.
        Symwidth = (Symwidth + 0.508) * 4
        height = (height + 0.508) * 4
        Dim prevBackgroundColor As UInteger
        Dim currentValue As Object = Nothing
        Try
            ' The previous background color is saved before the white one is set, and the Finally
            ' block restores it, because errors from the capture are logged by the Catch and not rethrown.
            prevBackgroundColor = CUInt(Application.Preferences.Display.GraphicsWinModelBackgrndColor)
            Application.Preferences.Display.GraphicsWinModelBackgrndColor = System.Convert.ToUInt32(ColorTranslator.ToOle(Color.White))
            currentValue = GetSystemVariable("LINESMOOTHING")
            ' LINESMOOTHING is turned off only for the duration of CaptureImage and then put back
            ' to the value read just before.
            SetSystemVariable("LINESMOOTHING", 0)
            ' The False argument marks a symbol image, as opposed to the port capture in
            ' SavePortImage.
            CaptureImage(Symwidth, height, False)
        Catch ex As System.Exception
            writeLog("SaveImage exception: " + ex.Message.ToString())
        Finally
            If currentValue IsNot Nothing Then SetSystemVariable("LINESMOOTHING", currentValue)
            Application.Preferences.Display.GraphicsWinModelBackgrndColor = prevBackgroundColor
        End Try
    End Sub

    'This proc made a copy of main symbol and capture the image from it.
    Private Sub SavePortImage(acTempDoc As Document, minExt As Double(), maxExt As Double())
        ' The size comes from extents the caller supplies, not from measuring the document, and it
        ' is rounded to whole numbers by the UInt32 type.
        Dim Symwidth, height As UInt32
        Symwidth = (Math.Abs(maxExt(0) - minExt(0)))
        height = (Math.Abs(maxExt(1) - minExt(1)))
        ChangeSymbolToNonColor(acTempDoc)
        ' Regenerates after the color change so the capture shows the updated display.
        acTempDoc.Editor.Regen()
        Dim doclock As DocumentLock = acTempDoc.LockDocument()
        Dim acTransData As Transaction = acTempDoc.Database.TransactionManager.StartTransaction()
        Try
            Dim acBlkTbl As BlockTable = acTransData.GetObject(acTempDoc.Database.BlockTableId, OpenMode.ForRead)
            Dim acBlkTblRec As BlockTableRecord = acTransData.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)
            Dim acEnum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator()
            While acEnum.MoveNext()
                Dim ent As Entity = acTransData.GetObject(acEnum.Current, OpenMode.ForRead)
                ' Only attribute definitions are erased here; solenoid text stays in the port
                ' image.
                If TypeOf (ent) Is AttributeDefinition Then
                    ent.UpgradeOpen()
                    ent.Erase()
                End If
            End While
            acBlkTbl.Dispose()
            acBlkTblRec.Dispose()
            ' Scale factor for port images; an extent width of 50 becomes 195, which lies inside
            ' the allowed range and is kept.
            Symwidth *= 3.9
            height *= 3.9
            ' Widths above 256 are capped at 256, and height is multiplied by 256 over the old
            ' width. For width 312 and height 156, height becomes 156 × 256 / 312 = 128.
            If Symwidth > 256 Then
                height = height * 256 / Symwidth
                Symwidth = 256
            ElseIf Symwidth < 116 Then
                Symwidth = 116
            End If
            ' Height is raised to at least 40 after the width rule, so very flat ports still
            ' produce a usable image.
            If height < 40 Then height = 40
            Dim prevBackgroundColor As UInteger
            Dim currentValue As Object = Nothing
            Try
                prevBackgroundColor = CUInt(Application.Preferences.Display.GraphicsWinModelBackgrndColor)
                Application.Preferences.Display.GraphicsWinModelBackgrndColor = System.Convert.ToUInt32(ColorTranslator.ToOle(Color.White))
                currentValue = GetSystemVariable("LINESMOOTHING")
                SetSystemVariable("LINESMOOTHING", 0)
                ' The capture runs while the transaction is still open, so the attribute erasures
                ' are visible in the image even though they are committed only afterwards.
                CaptureImage(Symwidth, height, True)
            Catch ex As System.Exception
                writeLog("SavePortImage exception: " + ex.Message.ToString())
            Finally
                If currentValue IsNot Nothing Then SetSystemVariable("LINESMOOTHING", currentValue)
                Application.Preferences.Display.GraphicsWinModelBackgrndColor = prevBackgroundColor
            End Try
            ' If an exception escapes the inner block, this commit is skipped and the outer Catch
            ' rolls back the erasures.
            acTransData.Commit()
        Catch
            acTransData.Abort()
        Finally
            acTransData.Dispose()
            doclock.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Fits the current view to the given box plus a margin of 0.55 drawing units on every side.
    ''' </summary>
    Private Sub ZoomWin(ByVal odoc As Document, ByVal minBoundryExt As Double(), ByVal maxBoundryExt As Double())

        Dim XP1 As Double = minBoundryExt(0) - (CDbl(0.55))
        Dim YP1 As Double = minBoundryExt(1) - (CDbl(0.55))
        Dim XP2 As Double = maxBoundryExt(0) + (CDbl(0.55))
        Dim YP2 As Double = maxBoundryExt(1) + (CDbl(0.55))

        Dim ed As Editor = odoc.Editor
        Dim ptLL As New Point2d(XP1, YP1)
        Dim ptUR As New Point2d(XP2, YP2)
        Dim vtr As New ViewTableRecord()
        ' For a box from (0,0) to (10,4) the padded corners are (-0.55,-0.55) and (10.55,4.55),
        ' giving center (5,2), width 11.1 and height 5.1.
        vtr.CenterPoint = (ptLL + (ptUR - ptLL) / 2.0)
        vtr.Height = ptUR.Y - ptLL.Y
        vtr.Width = ptUR.X - ptLL.X
        ' A new view record is used, so only center, width and height are set; other view settings
        ' take the record's defaults.
        ed.SetCurrentView(vtr)
    End Sub

    ''' <summary>
    ''' Fits the view to the database extents instead of to measured bounds, so invisible or
    ''' attribute geometry that counts toward the extents also affects the fit.
    ''' </summary>
    Public Sub ZoomToWindowSymbol(ByVal acTemp As Document)
        Dim editor As Editor = acTemp.Editor
        Dim db As Database = acTemp.Database

        ' Recomputes Extmin and Extmax from the current geometry, so the values read below reflect
        ' erasures and changes made earlier.
        db.UpdateExt(True)
        editor.Regen()

        Dim extMin As Point3d = db.Extmin
        Dim extMax As Point3d = db.Extmax

        Dim drawingWidth As Double = extMax.X - extMin.X
        Dim drawingHeight As Double = extMax.Y - extMin.Y

        'Add padding 
        Dim paddingX As Double = drawingWidth * 0.1
        Dim paddingY As Double = drawingHeight * 0.1

        Dim lowerLeft As Point2d = New Point2d(extMin.X - paddingX, extMin.Y - paddingY)
        Dim upperRight As Point2d = New Point2d(extMax.X + paddingX, extMax.Y + paddingY)

        ' Starting from the current view keeps its other settings, such as direction, and changes
        ' only size and center.
        Dim view As ViewTableRecord = editor.GetCurrentView()

        view.Width = upperRight.X - lowerLeft.X
        view.Height = upperRight.Y - lowerLeft.Y
        view.CenterPoint = New Point2d((lowerLeft.X + upperRight.X) / 2.0, (lowerLeft.Y + upperRight.Y) / 2.0)

        Using tr As Transaction = db.TransactionManager.StartTransaction()
            ' The view is applied inside a transaction that is committed straight away; no
            ' database object is opened in it.
            editor.SetCurrentView(view)
            tr.Commit()
        End Using
    End Sub

#End Region

End Class
