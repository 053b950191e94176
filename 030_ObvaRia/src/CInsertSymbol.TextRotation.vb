Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports System.Runtime.InteropServices
Imports System.Collections.Generic
Imports Autodesk.AutoCAD.Colors
Imports System.Drawing
Imports HyDrawCad_ObjectsManager
Imports Autodesk.AutoCAD
Imports HyDraw_UnitConverter


Partial Public Class CInsertSymbol
#Region "Methods"

    ''' <summary>
    ''' Moves the attribute so that the centre of its extents after rotation lands back on the
    ''' centre it had before. For example, before-extents (0,0)-(4,2) give centre (2,1) and
    ''' after-extents (1,0)-(3,4) give centre (2,2), so the attribute is displaced by (0,-1).
    ''' LocationPoint is not read.
    ''' </summary>
    Public Function AfterChangingRotationDegreeRelocateAttToOriginalPosition(ByVal LocationPoint As Point3d, ByVal ExtentsBefore As Extents3d, ByVal ExtentsAfter As Extents3d, ByVal attref As AttributeReference) As Point3d
        Dim MovingPoint As Point3d

        ' Despite its name, ptAfter here holds the max corner of ExtentsBefore, so pt1 is the
        ' midpoint of the before-extents. Z is forced to 0 in both centres, so only the XY
        ' offset is applied.
        Dim ptBefore As Point3d = ExtentsBefore.MinPoint
        Dim ptAfter As Point3d = ExtentsBefore.MaxPoint

        Dim pt1 As Point3d = New Point3d(ptBefore.X + ((ptAfter.X - ptBefore.X) / 2), ptBefore.Y + ((ptAfter.Y - ptBefore.Y) / 2), 0)

        ptBefore = ExtentsAfter.MinPoint
        ptAfter = ExtentsAfter.MaxPoint

        Dim pt2 As Point3d = New Point3d(ptBefore.X + ((ptAfter.X - ptBefore.X) / 2), ptBefore.Y + ((ptAfter.Y - ptBefore.Y) / 2), 0)

        ' The vector runs from the new centre to the old one, so applying it restores the
        ' pre-rotation centre. attref must be open for write.
        attref.TransformBy(Matrix3d.Displacement(pt2.GetVectorTo(pt1)))

        Return ((MovingPoint))

    End Function


    ''' <summary>
    ''' Returns True, keeping the definition with the symbol, when its alignment point lies
    ''' strictly inside the box Gminp-Gmaxp or its stored rotation is non-zero. Missing xdata is
    ''' first created from the current rotation converted from radians to degrees; for example,
    ''' Rotation π/2 stores 90.
    ''' </summary>
    Private Function DisplayTextRotationOfAD(ByVal attdef As AttributeDefinition, ByVal acTrans As Transaction, ByVal Gmaxp As Point3d, ByVal Gminp As Point3d) As Boolean
        ' The xdata application name is the entity's own handle value as text, so each entity
        ' is stored under its own registered name.
        Dim rbuffer As ResultBuffer = attdef.GetXDataForApplication(attdef.Handle.Value)

        If rbuffer Is Nothing Then

            updatedisplayPropertyXdata(180 / Math.PI * attdef.Rotation, acTrans, attdef, attdef.Handle.Value)

            rbuffer = attdef.GetXDataForApplication(attdef.Handle.Value)
        End If

        ' Index 0 is the 1001 application name and index 1 is the 1040 rotation in degrees,
        ' the layout written by updatedisplayPropertyXdata. This read depends on that order.
        Dim tvs() As TypedValue = rbuffer.AsArray()
        Dim obj = tvs(1).Value

        ' Or evaluates both operands. A point lying exactly on the box edge counts as outside.
        If (AttDefInorOut(Gmaxp, Gminp, attdef.AlignmentPoint) Or obj <> 0.0) Then

            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Adds one entry per attribute reference whose text is not blank, mapping its id to True
    ''' when the label stays with the symbol. Blank attributes get no entry. Dictionary.Add
    ''' throws if an id is already present, so InsideText must not already contain these ids.
    ''' </summary>
    Private Sub DisplayTextRotation(ByVal blkref As BlockReference, ByVal acTrans As Transaction, ByRef InsideText As Dictionary(Of ObjectId, Boolean))

        Dim attref As AttributeReference
        Dim atrbs As AttributeCollection = blkref.AttributeCollection
        Dim IsEnglishUnit As Boolean = False

        For Each attRefId As ObjectId In atrbs
            ' Opened for write because xdata may have to be attached below.
            attref = acTrans.GetObject(attRefId, OpenMode.ForWrite)
            If (attref.TextString.Trim() <> String.Empty) Then
                Dim rbuffer As ResultBuffer = attref.GetXDataForApplication(attref.Handle.Value)

                If rbuffer Is Nothing Then
                    updatedisplayPropertyXdata(180 / Math.PI * attref.Rotation, acTrans, attref, attref.Handle.Value)

                    rbuffer = attref.GetXDataForApplication(attref.Handle.Value)
                End If
                Dim tvs() As TypedValue = rbuffer.AsArray()


                Dim obj = tvs(1).Value

                ' True when the alignment point is strictly inside the block's best-fit
                ' geometry extents, when the tag contains "Function", when it contains both
                ' "Solenoid" and "ID" (as Solenoid1ID does), or when the stored rotation is
                ' non-zero. The tag checks are case-sensitive.
                If ((AttRefInorOut(blkref, attref.AlignmentPoint) Or ((attref.Tag.Contains("Function") Or ((attref.Tag.Contains("Solenoid") And attref.Tag.Contains("ID"))))))) Or obj <> 0.0 Then
                    InsideText.Add(attRefId, True)

                Else
                    InsideText.Add(attRefId, False)

                End If

            End If

        Next


    End Sub
    ''' <summary>
    ''' Replaces any existing xdata on the entity with two values: 1001 PropertyName and 1040
    ''' the angle in degrees. The name is registered first because AutoCAD rejects xdata under
    ''' an unregistered application. The entity must be open for write.
    ''' </summary>
    Private Sub updatedisplayPropertyXdata(ByVal RotationAngleINDegree As Double, ByVal actrans As Transaction, ByVal Attref As Entity, ByVal PropertyName As String)
        Dim rb As New ResultBuffer
        rb.Add(New TypedValue(1001, PropertyName))
        rb.Add(New TypedValue(1040, RotationAngleINDegree))
        RegisterXData(actrans, rb)

        Attref.XData = rb
    End Sub
    ''' <summary>
    ''' Ensures that the application name in the buffer's first value exists in the RegAppTable
    ''' of MInsertSymbol.oDocument. The new record is added to acTrans, so it commits or rolls
    ''' back with that transaction.
    ''' </summary>
    Private Sub RegisterXData(ByVal acTrans As Transaction, ByVal oResbuffer As ResultBuffer)
        Dim rgAppTbl As RegAppTable
        rgAppTbl = MInsertSymbol.oDocument.Database.RegAppTableId.GetObject(OpenMode.ForWrite)

        ' Check to see if the application name is present 
        If rgAppTbl.Has(oResbuffer.AsArray()(0).Value) = False Then
            Dim rgAppTblRcd As New RegAppTableRecord
            rgAppTblRcd.Name = oResbuffer.AsArray()(0).Value
            rgAppTbl.Add(rgAppTblRcd)
            acTrans.AddNewlyCreatedDBObject(rgAppTblRcd, True)
        End If
    End Sub
    Private Function AttDefInorOut(ByVal Gmaxp As Point3d, ByVal Gminp As Point3d, ByVal CenterPT As Point3d) As Boolean
        If (Gminp.X < CenterPT.X And CenterPT.X < Gmaxp.X And Gminp.Y < CenterPT.Y And CenterPT.Y < Gmaxp.Y) Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Function AttRefInorOut(ByVal bref As BlockReference, ByVal CenterPT As Point3d) As Boolean
        Dim gmaxp As Point3d
        Dim gminp As Point3d
        Dim gExtents As Extents3d

        gExtents = bref.GeometryExtentsBestFit
        gmaxp = gExtents.MaxPoint
        gminp = gExtents.MinPoint

        If (gminp.X < CenterPT.X And CenterPT.X < gmaxp.X And gminp.Y < CenterPT.Y And CenterPT.Y < gmaxp.Y) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Orders DBText objects by their text after invariant lower-casing, so "apple" sorts
    ''' before "Banana".
    ''' </summary>
    Public Class DBTextComparer
        Implements IComparer(Of DBText)
        Public Function Compare(ByVal x As DBText, ByVal y As DBText) As Integer Implements IComparer(Of DBText).Compare
            Return String.Compare(x.TextString.ToLowerInvariant(), y.TextString.ToLowerInvariant())
        End Function
    End Class

#End Region

End Class
