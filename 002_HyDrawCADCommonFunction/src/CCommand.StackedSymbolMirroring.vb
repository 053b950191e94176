Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports HyDrawCAD.Common
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.GraphicsInterface
Imports System.Math
Imports Autodesk.AutoCAD.GraphicsSystem
Imports Microsoft.Win32
Imports System.Collections.ObjectModel
Imports System.Data.DataTable
Imports ObvaRia
Imports HyDrawCAD_ObjectsManager
Imports HyDrawCAD_Connections
Imports HyDrawCAD_PropertyManager
Imports TalvaBex
Imports HyDrawCAD_UnitConverter
Imports HyDrawCAD_DesignNote
Namespace Global.HyDrawCAD_CommonFunction


Partial Public Class CCommand


    ''' <summary>
    ''' Mirrors the block reference across the centre line of the stack, then repairs the entities
    ''' of its definition and selected attributes so text reads correctly, then records the flip in
    ''' XData. All of this happens inside one transaction, so either everything is kept or nothing
    ''' is.
    ''' </summary>
    Public Sub MirrorStackedSymbol(SymbolsObjID As ObjectId, FlipHorizontal As Boolean)

        ' The transaction is started before the lock and disposed after it. Every GetObject call
        ' below belongs to this one transaction.
        Using LocalTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
            Using acDocLock As DocumentLock = Me.acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
                Try

                    ' Opened ForWrite because TransformBy changes it. If the id is not a
                    ' BlockReference, the cast throws and the Catch aborts the whole operation.
                    Dim acBlkRef As BlockReference = CType(LocalTrans.GetObject(SymbolsObjID, OpenMode.ForWrite), BlockReference)

                    Dim MaxPoint As Point3d = acBlkRef.GeometryExtentsBestFit().MaxPoint
                    Dim MinPoint As Point3d = acBlkRef.GeometryExtentsBestFit().MinPoint

                    ' Example: with StackMinPoint (0,0) and StackMaxPoint (100,40), MidPointX is
                    ' 50 and MidPointY is 20.
                    Dim MidPointY As Double = (StackMaxPoint.Y + StackMinPoint.Y) / 2
                    Dim MidPointX As Double = (StackMaxPoint.X + StackMinPoint.X) / 2

                    Dim FlipTransForMatrix As Matrix3d
                    Dim StartPoint As Point3d

                    ' A horizontal flip mirrors across the vertical line x = MidPointX, spanning
                    ' the stack's height. With the numbers above, a point at x = 10 maps to x =
                    ' 90. A vertical flip mirrors across y = MidPointY instead.
                    If FlipHorizontal Then

                        'Select top and bottom center for mirror line
                        FlipTransForMatrix = Matrix3d.Mirroring(New Line3d(New Point3d(MidPointX, StackMaxPoint.Y, 0), New Point3d(MidPointX, StackMinPoint.Y, 0)))
                        'Location of X-Attribs
                        StartPoint = New Point3d(StackMinPoint.X + (StackMaxPoint.X - StackMinPoint.X) / 2, StackMaxPoint.Y, 0)
                    Else

                        'Select left and right center for mirror line
                        FlipTransForMatrix = Matrix3d.Mirroring(New Line3d(New Point3d(StackMinPoint.X, MidPointY, 0), New Point3d(StackMaxPoint.X, MidPointY, 0)))
                        'Location of Y-Attribs
                        StartPoint = New Point3d(StackMinPoint.X, StackMinPoint.Y + (StackMaxPoint.Y - StackMinPoint.Y) / 2, 0)
                    End If

                    ' The reference is mirrored first, and the balloons are then relocated with
                    ' the same matrix, so they follow the symbol to its mirrored position.
                    acBlkRef.TransformBy(FlipTransForMatrix)
                    oSymbolProperty.RelocateBalloons(acBlkRef, FlipTransForMatrix, LocalTrans, False)

                    ' The loop below opens this definition's entities ForWrite. Edits to them
                    ' change the block definition itself, so a definition that other references
                    ' share is first copied for this reference alone, as MyMirrorstackedSymbol does.
                    Dim acBlkTblRec As BlockTableRecord = CType(LocalTrans.GetObject(acBlkRef.BlockTableRecord, OpenMode.ForRead), BlockTableRecord)
                    If acBlkTblRec.GetBlockReferenceIds(True, False).Count > 1 Then 'We need to make the definition unique
                        Dim newBlockDef As Database = acDoc.Database.Wblock(acBlkTblRec.ObjectId)
                        acBlkRef.BlockTableRecord = acDoc.Database.Insert(String.Empty, newBlockDef, True)
                        acBlkTblRec = LocalTrans.GetObject(acBlkRef.BlockTableRecord, OpenMode.ForWrite)
                        acBlkTblRec.Name = System.Guid.NewGuid.ToString()
                        newBlockDef.Dispose()
                    End If

                    'Initial Variable for Block Reference
                    Dim attCol As AttributeCollection = acBlkRef.AttributeCollection

                    'Create a dictionary to hold previous attribute value 
                    Dim dictminPoints As Dictionary(Of String, Boolean) = New Dictionary(Of String, Boolean)
                    Dim dictAttrPositions As Dictionary(Of String, Point3d) = New Dictionary(Of String, Point3d)

                    'below section is used to store previous attribute reference positions if attribute reference is inside the block
                    For Each objID As ObjectId In attCol
                        Dim dbObj As Entity = LocalTrans.GetObject(objID, OpenMode.ForRead)
                        If TypeOf dbObj Is AttributeReference Then
                            Dim attRef As AttributeReference = CType(dbObj, AttributeReference)
                            ' If two attributes share a tag, the later one replaces the earlier
                            ' entry.
                            dictAttrPositions(attRef.Tag) = attRef.Position
                            'Check if Attribute Reference is inside the block 
                            If AttRefPosIn(acBlkRef, attRef.Position) Then
                                dictminPoints(attRef.Tag) = True
                            Else
                                dictminPoints(attRef.Tag) = False
                            End If
                        End If
                    Next

                    ' Each entity of the definition is handled by type: attribute references,
                    ' nested block references, MText and DBText. Every other entity type is left
                    ' alone.
                    For Each objID As ObjectId In acBlkTblRec
                        Dim dbObj As Entity = LocalTrans.GetObject(objID, OpenMode.ForWrite)
                        If TypeOf dbObj Is AttributeReference Then
                            Dim attRefIn As AttributeReference = CType(dbObj, AttributeReference)
                            ' ITEM# is skipped here and handled in the last loop, where it is
                            ' mirrored across its own centre.
                            If attRefIn.Tag.ToUpperInvariant() <> "ITEM#" Then
                                ' After the mirror, the IsMirroredInX/Y flag is toggled so the
                                ' text reads forward again. beforeBounds is measured after the
                                ' mirror but before the toggle, so the two extents differ only by
                                ' the toggle. GetLocationAfterReset uses that difference to set
                                ' the new Position.
                                attRefIn.TransformBy(FlipTransForMatrix)
                                Dim beforeBounds As Extents3d = AttributeBounds(attRefIn)
                                If FlipHorizontal Then
                                    attRefIn.IsMirroredInX = Not attRefIn.IsMirroredInX
                                Else
                                    attRefIn.IsMirroredInY = Not attRefIn.IsMirroredInY
                                End If
                                Dim afterBounds As Extents3d = AttributeBounds(attRefIn)
                                attRefIn.Position = GetLocationAfterReset(attRefIn.Position, beforeBounds, afterBounds)
                            End If
                        Else

                            ' Reset for every entity, so the staircase treatment applies only to
                            ' the current nested reference.
                            Dim bIsStaircase As Boolean = False
                            Dim BeforePoint, AfterPoint As Point3d
                            ' Placeholder value. Each branch below rebuilds AttFlipTransForMatrix
                            ' before using it.
                            Dim AttFlipTransForMatrix As Matrix3d = Matrix3d.Mirroring(New Line3d(BeforePoint, AfterPoint))

                            If TypeOf dbObj Is BlockReference Then

                                Dim acBlkRefIn As BlockReference = CType(dbObj, BlockReference)
                                ' A name starting with *U is the form AutoCAD gives anonymous
                                ' blocks. Such references take the staircase path for their
                                ' attributes.
                                If acBlkRefIn.Name.ToUpperInvariant().StartsWith("*U") Then
                                    bIsStaircase = True
                                End If

                                Dim filterAttributes As New Collection
                                Dim attColIn As AttributeCollection = acBlkRefIn.AttributeCollection

                                For Each attObjID As ObjectId In attColIn
                                    Dim attRef As AttributeReference = CType(LocalTrans.GetObject(attObjID, OpenMode.ForWrite), AttributeReference)
                                    If bIsStaircase Then

                                        'For staircase L-component, attribute location remains inside block boundary, so it shifts outside otherwise.
                                        'Code below is to dynamically determine the correct mirror line in this case and to place the label outside staircase profile
                                        'so that it remains outside the block boundary.

                                        If FlipHorizontal Then
                                            ' For a staircase, the horizontal mirror line lies
                                            ' half a stack width to the right of the stack.
                                            ' Example: with X from 0 to 100, the line is x = 150,
                                            ' and an attribute at x = 110 lands at x = 190.
                                            BeforePoint = New Point3d(StackMaxPoint.X + (StackMaxPoint.X - StackMinPoint.X) / 2, StackMinPoint.Y, 0)
                                            AfterPoint = New Point3d(BeforePoint.X, StackMaxPoint.Y, 0)
                                        Else
                                            ' A vertical flip of a staircase uses the same line as
                                            ' the normal case: a horizontal line through the
                                            ' stack's vertical middle.
                                            BeforePoint = New Point3d(StackMinPoint.X, StackMinPoint.Y + (StackMaxPoint.Y - StackMinPoint.Y) / 2, 0)
                                            AfterPoint = New Point3d(StackMaxPoint.X, BeforePoint.Y, 0)
                                        End If

                                        AttFlipTransForMatrix = Matrix3d.Mirroring(New Line3d(BeforePoint, AfterPoint))

                                        'sub function to handle attribute like A and A-TAG
                                        If attRef.TextString.Trim() = "" Then
                                            attRef.TextString = 1
                                            'Below code is needed to first transform the attribute and then the boundary because transform function is not in execution if the value is blank.

                                            Dim beforehBounds As Extents3d = attRef.GeometricExtents
                                            attRef.TransformBy(AttFlipTransForMatrix)
                                            ' AlignmentPoint is reset rather than Position. The
                                            ' extents are taken from attRef itself, before and
                                            ' after its own mirror.
                                            attRef.AlignmentPoint = GetLocationAfterReset(attRef.AlignmentPoint, beforehBounds, attRef.GeometricExtents)
                                            ' The placeholder value is cleared again, so a blank
                                            ' attribute stays blank once it has been moved.
                                            attRef.TextString = ""
                                        Else
                                            Dim beforehBounds As Extents3d = attRef.GeometricExtents
                                            attRef.TransformBy(AttFlipTransForMatrix)
                                            attRef.AlignmentPoint = GetLocationAfterReset(attRef.AlignmentPoint, beforehBounds, attRef.GeometricExtents)
                                        End If
                                    Else
                                        If FlipHorizontal Then
                                            ' A nested attribute outside a staircase mirrors
                                            ' across the stack's centre line, for example x = 50
                                            ' for X from 0 to 100. Its alignment point is then
                                            ' corrected from its bounds before and after.
                                            BeforePoint = New Point3d(StackMinPoint.X + (StackMaxPoint.X - StackMinPoint.X) / 2, StackMinPoint.Y, 0)
                                            AfterPoint = New Point3d(BeforePoint.X, StackMaxPoint.Y, 0)
                                        Else
                                            BeforePoint = New Point3d(StackMinPoint.X, StackMinPoint.Y + (StackMaxPoint.Y - StackMinPoint.Y) / 2, 0)
                                            AfterPoint = New Point3d(StackMaxPoint.X, BeforePoint.Y, 0)
                                        End If

                                        AttFlipTransForMatrix = Matrix3d.Mirroring(New Line3d(BeforePoint, AfterPoint))
                                        'sub function to handle attribute like A and A-TAG

                                        Try
                                            ' An exception here only leaves this one attribute
                                            ' unchanged. The loop goes on with the next attribute,
                                            ' and the transaction is not aborted.
                                            Dim beforehBounds As Extents3d = AttributeBounds(attRef)
                                            attRef.TransformBy(AttFlipTransForMatrix)
                                            Dim afterBounds As Extents3d = AttributeBounds(attRef)
                                            'For an attribute that is at Bottom Left, after Transformation mirror function lead Attribute to go outside. In below function this issue will be handled
                                            Dim NewLoc As Point3d = GetLocationAfterReset(attRef.AlignmentPoint, beforehBounds, afterBounds)
                                            attRef.AlignmentPoint = NewLoc
                                        Catch ex As Exception
                                        End Try

                                    End If

                                Next

                            ElseIf TypeOf dbObj Is MText Then
                                Dim acMtext As MText = CType(dbObj, MText)

                                ' Blank MText is not touched. Non-blank MText is mirrored with the
                                ' stack matrix, and its Location is then set from its extents
                                ' before and after the mirror.
                                If acMtext.Text.Trim() <> String.Empty Then

                                    Try
                                        Dim beforehBounds As Extents3d = GetMTextExtents(acMtext)
                                        acMtext.TransformBy(acBlkRef.BlockTransform.Inverse() * FlipTransForMatrix * acBlkRef.BlockTransform)
                                        acMtext.Location = GetLocationAfterReset(acMtext.Location, beforehBounds, GetMTextExtents(acMtext))
                                    Catch ex As Exception

                                    End Try

                                End If

                            ElseIf TypeOf dbObj Is DBText Then

                                Dim acDBText As DBText = CType(dbObj, DBText)

                                If acDBText.TextString.Trim() <> String.Empty Then

                                    Try


                                        ' DBText is mirrored across a line through the centre of
                                        ' its own extents, not the stack's. Example: extents from
                                        ' (10,5) to (30,9) give the line x = 20 for a horizontal
                                        ' flip.
                                        Dim objlimits As Extents3d = dbObj.GeometricExtents()

                                        Dim BoundMax As Point3d
                                        BoundMax = objlimits.MaxPoint
                                        Dim BoundMin As Point3d
                                        BoundMin = objlimits.MinPoint

                                        If FlipHorizontal Then
                                            BeforePoint = New Point3d(BoundMin.X + (BoundMax.X - BoundMin.X) / 2, BoundMin.Y, 0)
                                            AfterPoint = New Point3d(BeforePoint.X, BoundMax.Y, 0)
                                        Else
                                            BeforePoint = New Point3d(BoundMin.X, BoundMin.Y + (BoundMax.Y - BoundMin.Y) / 2, 0)
                                            AfterPoint = New Point3d(BoundMax.X, BeforePoint.Y, 0)
                                        End If

                                        AttFlipTransForMatrix = Matrix3d.Mirroring(New Line3d(BeforePoint, AfterPoint))

                                        dbObj.TransformBy(AttFlipTransForMatrix)

                                    Catch ex As Exception

                                    End Try

                                End If

                            Else
                                ' Geometry such as lines and arcs gets no per-entity treatment in
                                ' this loop.
                                Continue For
                            End If
                        End If
                    Next

                    ' Second pass over the top-level reference's attributes, run after the
                    ' definition has been processed.
                    Dim attColSub As AttributeCollection = acBlkRef.AttributeCollection

                    For Each objID As ObjectId In attColSub
                        ' Erased attributes are skipped, because opening them would fail.
                        If Not objID.IsErased Then
                            Dim attRef As AttributeReference = LocalTrans.GetObject(objID, OpenMode.ForWrite)
                            ' Selects tags that contain "Solenoid" together with "Function" or
                            ' "ID" (case-sensitive), plus ITEM# in any case. These tags were not
                            ' handled by the definition loop. VB's And/Or evaluate every Contains
                            ' call.
                            If (attRef.Tag.Trim().Contains("Solenoid") And (attRef.Tag.Trim().Contains("Function") Or attRef.Tag.Trim().Contains("ID"))) Or attRef.Tag.ToUpperInvariant().Equals("ITEM#") Then
                                Dim AttFlipTransForMatrix As Matrix3d, BeforePoint, AfterPoint As Point3d
                                Dim attBnds As Extents3d = AttributeBounds(attRef)

                                Dim MaXPnt As Point3d = attBnds.MaxPoint
                                Dim MINPnt As Point3d = attBnds.MinPoint
                                If FlipHorizontal Then
                                    BeforePoint = New Point3d(MINPnt.X + (MaXPnt.X - MINPnt.X) / 2, MINPnt.Y, 0)
                                    AfterPoint = New Point3d(BeforePoint.X, MaXPnt.Y, 0)
                                Else
                                    BeforePoint = New Point3d(MINPnt.X, MINPnt.Y + (MaXPnt.Y - MINPnt.Y) / 2, 0)
                                    AfterPoint = New Point3d(MaXPnt.X, BeforePoint.Y, 0)
                                End If

                                ' These attributes already moved when the reference was mirrored.
                                ' Mirroring again across a line parallel to the first gives a pure
                                ' translation, so the text reads forward. Example: mirroring at x
                                ' = 50 and then at x = 60 moves text 20 units in +X.
                                AttFlipTransForMatrix = Matrix3d.Mirroring(New Line3d(BeforePoint, AfterPoint))

                                'sub function  to handle Solenoid related attribute 
                                attRef.TransformBy(AttFlipTransForMatrix)
                            End If
                        End If
                    Next

                    ' Subsystems and plain symbols store their flip state through different
                    ' routines. The first Boolean marks a horizontal flip and the second a
                    ' vertical flip.
                    If oSymbolProperty.IsValidSubSystem(acBlkRef) Then
                        If FlipHorizontal = True Then
                            UpdateFlipXDataForSubSystem(acBlkRef, LocalTrans, True, False, False, 0)
                        Else
                            UpdateFlipXDataForSubSystem(acBlkRef, LocalTrans, False, True, False, 0)
                        End If
                    Else
                        If FlipHorizontal = True Then
                            UpdateFlipXData(acBlkRef, LocalTrans, True, False, False)
                        Else
                            UpdateFlipXData(acBlkRef, LocalTrans, False, True, False)
                        End If
                    End If

                    ' Committed only when every step above has finished without an exception
                    ' reaching this level.
                    LocalTrans.Commit()

                Catch ex As Exception
                    ' Any exception that reaches here discards every change, including the mirror
                    ' of the reference itself. Nothing is reported to the caller.
                    LocalTrans.Abort()
                End Try
            End Using
        End Using
    End Sub

End Class
End Namespace
