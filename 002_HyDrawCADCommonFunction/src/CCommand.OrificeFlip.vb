Imports System.Net.Mime.MediaTypeNames
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Windows.Data
Imports HyDrawCAD_CommonFunction.CCmd
Imports HyDrawCAD_CommonFunction.CFunction
Imports ObvaRia
Imports HyDrawCAD_ObjectsManager
Imports HyDrawCAD_PropertyManager
Imports HyDrawSystem
Imports VestLocalization
Namespace Global.HyDrawCAD_CommonFunction

Partial Public Class CCommand
    'AcadDoc

    ''' <summary>
    ''' Flips one orifice reference within the caller's transaction. It applies Flipmtx to the whole
    ''' reference, then mirrors each attribute again about a centre line of the flipped block's
    ''' extents, and does the same for attributes of block references inside the block definition.
    ''' Finally it shifts the balloons by how far the ITEM# attribute moved. FH True picks a
    ''' vertical mirror line (left-right flip), False a horizontal one. Any exception is swallowed,
    ''' so a failure partway keeps earlier changes in the transaction and skips the rest, including
    ''' the downgrade at the end.
    ''' </summary>
    Private Sub NewOrificeFlip(ByVal acTrans As Transaction, ByVal oRfBlk As BlockReference, ByVal Flipmtx As Matrix3d, ByVal FH As Boolean)
        Try
            oRfBlk.UpgradeOpen()
            If oRfBlk Is Nothing = False Then
                ' The ITEM# position must be read before TransformBy, because the balloon shift is
                ' the difference between this point and the one read after both mirrors.
                Dim NodePo As Autodesk.AutoCAD.Geometry.Point3d = Me.ItemIDBefPos(oRfBlk, acTrans)
                oRfBlk.TransformBy(Flipmtx)
                Dim oAtts As Autodesk.AutoCAD.DatabaseServices.AttributeCollection = oRfBlk.AttributeCollection
                Dim oRef As Autodesk.AutoCAD.DatabaseServices.Entity
                Dim allAttbDict As New Dictionary(Of String, Point3d)
                Dim newpos As Point3d
                For Each attRefID As Autodesk.AutoCAD.DatabaseServices.ObjectId In oAtts
                    oRef = acTrans.GetObject(attRefID, OpenMode.ForRead)
                    If TypeOf oRef Is AttributeReference Then
                        Dim oAttref As AttributeReference = CType(oRef, AttributeReference)
                        oAttref.UpgradeOpen()
                        'flip 
                        Dim oAttRefext As New Extents3d
                        Try
                            oAttRefext = oAttref.GeometricExtents
                        Catch ex As Exception

                        End Try

                        ' Extents are read from the reference after Flipmtx has been applied, so
                        ' the mirror line sits at the centre of where the symbol now is.
                        Dim BkrMaxPt As Point3d = oRfBlk.GeometryExtentsBestFit.MaxPoint
                        Dim BkrMinPt As Point3d = oRfBlk.GeometryExtentsBestFit.MinPoint
                        Dim mirrormatrix As Matrix3d
                        If FH = True Then


                            ' Worked example: best-fit extents X 10 to 30 and Y 0 to 8 give a
                            ' vertical line at X = 20 from (20,8) to (20,0), and an attribute at X
                            ' = 25 lands at X = 15. Z is taken from the attribute, so the line lies
                            ' at the attribute's own elevation.
                            Dim mirrorMaxPt As New Point3d(BkrMinPt.X + (BkrMaxPt.X - BkrMinPt.X) / 2.0, BkrMaxPt.Y, oAttref.Position.Z)
                            Dim mirrorMinPt As New Point3d(BkrMinPt.X + (BkrMaxPt.X - BkrMinPt.X) / 2.0, BkrMinPt.Y, oAttref.Position.Z)
                            Dim mirrorline As New Line3d(mirrorMaxPt, mirrorMinPt)
                            mirrormatrix = Matrix3d.Mirroring(New Line3d(mirrorMaxPt, mirrorMinPt))
                            oAttref.TransformBy(mirrormatrix)
                        Else
                            ' Horizontal line through the middle Y, spanning the full width; for
                            ' example, Y 0 to 8 gives the line Y = 4.
                            Dim mirrorMaxPt As New Point3d(BkrMinPt.X, BkrMinPt.Y + (BkrMaxPt.Y - BkrMinPt.Y) / 2.0, oAttref.Position.Z)
                            Dim mirrorMinPt As New Point3d(BkrMaxPt.X, BkrMinPt.Y + (BkrMaxPt.Y - BkrMinPt.Y) / 2.0, oAttref.Position.Z)
                            mirrormatrix = Matrix3d.Mirroring(New Line3d(mirrorMaxPt, mirrorMinPt))
                            oAttref.TransformBy(mirrormatrix)

                        End If
                        ' Only the position after both transforms is kept. If several attributes
                        ' carry the tag, the last one wins, and if none does, newpos stays at the
                        ' origin.
                        If oAttref.Tag = "ITEM#" Then
                            newpos = oAttref.Position
                        End If


                        oAttref.DowngradeOpen()
                    End If
                Next
                '================================
                '====flip dyn block item# text
                Dim oBTRec As BlockTableRecord = acTrans.GetObject(oRfBlk.BlockTableRecord, OpenMode.ForRead)
                ' Walks the entities of the block definition itself, not the reference, so changes
                ' here affect every reference sharing this definition. Each entity is opened for
                ' write even when it is not a block reference.
                For Each bId As ObjectId In oBTRec
                    Dim ent As Entity = acTrans.GetObject(bId, OpenMode.ForWrite)
                    Dim isStarblock As Boolean = False
                    If TypeOf ent Is BlockReference Then
                        Dim bkr As BlockReference = ent
                        ' Names starting with "*U" are anonymous blocks, which AutoCAD uses for
                        ' dynamic block references whose properties have been changed.
                        If bkr.Name.ToUpperInvariant.StartsWith("*U") Then
                            isStarblock = True
                        End If
                        Dim GemExt As New Extents3d
                        Dim mirrormatrix As Matrix3d
                        Try
                            ' If the extents can't be computed, this nested reference is skipped
                            ' and the walk goes on with the next entity.
                            GemExt = ent.GeometricExtents
                        Catch ex As Exception
                            Continue For
                        End Try
                        Dim mirrorMaxPt As Point3d
                        Dim mirrorMinPt As Point3d
                        If FH = True Then

                            ' Uses the same centre-line rule as for the outer attributes, but
                            ' measured on the nested reference's own extents.
                            mirrorMaxPt = New Point3d(GemExt.MinPoint.X + (GemExt.MaxPoint.X - GemExt.MinPoint.X) / 2.0, GemExt.MinPoint.Y, 0)
                            mirrorMinPt = New Point3d(mirrorMaxPt.X, GemExt.MaxPoint.Y, 0)
                        Else
                            mirrorMaxPt = New Point3d(GemExt.MinPoint.X, GemExt.MinPoint.Y + (GemExt.MaxPoint.Y - GemExt.MinPoint.Y) / 2.0, 0)
                            mirrorMinPt = New Point3d(GemExt.MaxPoint.X, mirrorMaxPt.Y, 0)
                        End If
                        mirrormatrix = Matrix3d.Mirroring(New Line3d(mirrorMaxPt, mirrorMinPt))
                        Dim oColAttbRef As New Collection
                        Dim oAtts2 As Autodesk.AutoCAD.DatabaseServices.AttributeCollection = bkr.AttributeCollection

                        For Each attRefID As Autodesk.AutoCAD.DatabaseServices.ObjectId In oAtts2
                            Dim oRefEnt As Autodesk.AutoCAD.DatabaseServices.AttributeReference = acTrans.GetObject(attRefID, OpenMode.ForWrite)

                            ' For anonymous blocks, blank attributes are mirrored too; for
                            ' ordinary nested blocks they are skipped.
                            If isStarblock = True Then
                                If FH = True Then

                                    mirrorMaxPt = New Point3d(GemExt.MinPoint.X + (GemExt.MaxPoint.X - GemExt.MinPoint.X) / 2.0, GemExt.MinPoint.Y, 0)
                                    mirrorMinPt = New Point3d(mirrorMaxPt.X, GemExt.MaxPoint.Y, 0)
                                Else
                                    mirrorMaxPt = New Point3d(GemExt.MinPoint.X, GemExt.MinPoint.Y + (GemExt.MaxPoint.Y - GemExt.MinPoint.Y) / 2.0, 0)
                                    mirrorMinPt = New Point3d(GemExt.MaxPoint.X, mirrorMaxPt.Y, 0)
                                End If
                                mirrormatrix = Matrix3d.Mirroring(New Line3d(mirrorMaxPt, mirrorMinPt))

                                ' A blank attribute is given the temporary text 1 (converted to
                                ' "1") so it has extents to measure before and after mirroring.
                                ' The text is cleared only after the alignment point has been
                                ' reset.
                                If oRefEnt.TextString.Trim = "" Then
                                    oRefEnt.TextString = 1 'work around, or auto cad will move dyn block text
                                    Dim exten As Extents3d = oRefEnt.GeometricExtents
                                    oRefEnt.TransformBy(mirrormatrix)
                                    ' GetLocationAfterReset receives the alignment point together
                                    ' with the extents before and after the mirror, and its result
                                    ' replaces the alignment point that the mirror produced.
                                    oRefEnt.AlignmentPoint = Me.GetLocationAfterReset(oRefEnt.AlignmentPoint, exten, oRefEnt.GeometricExtents) 'work around, after finish move back
                                    oRefEnt.TextString = ""
                                Else
                                    Dim exten As Extents3d = oRefEnt.GeometricExtents
                                    '20100513 for the item# move cause the floating text move

                                    oRefEnt.TransformBy(mirrormatrix)
                                    oRefEnt.AlignmentPoint = Me.GetLocationAfterReset(oRefEnt.AlignmentPoint, exten, oRefEnt.GeometricExtents) 'work around, after finish move back
                                End If
                            Else 'block 不是 starblock
                                ' Blank attributes of ordinary nested blocks are left unmirrored.
                                If oRefEnt.TextString.Trim = String.Empty Then
                                    Continue For
                                Else
                                    If FH = True Then

                                        mirrorMaxPt = New Point3d(GemExt.MinPoint.X + (GemExt.MaxPoint.X - GemExt.MinPoint.X) / 2.0, GemExt.MinPoint.Y, 0)
                                        mirrorMinPt = New Point3d(mirrorMaxPt.X, GemExt.MaxPoint.Y, 0)
                                    Else
                                        mirrorMaxPt = New Point3d(GemExt.MinPoint.X, GemExt.MinPoint.Y + (GemExt.MaxPoint.Y - GemExt.MinPoint.Y) / 2.0, 0)
                                        mirrorMinPt = New Point3d(GemExt.MaxPoint.X, mirrorMaxPt.Y, 0)
                                    End If
                                    mirrormatrix = Matrix3d.Mirroring(New Line3d(mirrorMaxPt, mirrorMinPt))

                                    Dim exten As Extents3d = oRefEnt.GeometricExtents
                                    oRefEnt.TransformBy(mirrormatrix)
                                    oRefEnt.AlignmentPoint = Me.GetLocationAfterReset(oRefEnt.AlignmentPoint, exten, oRefEnt.GeometricExtents) 'work around, after finish move back
                                End If
                            End If

                        Next
                    End If
                Next
                '====
                Dim relocateMtx As Matrix3d = Matrix3d.Displacement(NodePo.GetVectorTo(newpos))
                ' The displacement is the vector from the ITEM# position before the flip to the
                ' one after; for example, (100,50) to (80,50) gives (-20,0). That matrix is passed
                ' with the flipped reference and the caller's transaction to RelocateBalloons.
                Dim MoveSym As New ObvaRia.SymbolProperty(acDoc)
                MoveSym.RelocateBalloons(oRfBlk, relocateMtx, acTrans, False)
                MoveSym = Nothing
            End If

            ' Returns the reference to read mode once all edits are done; this step is skipped if
            ' anything above threw.
            oRfBlk.DowngradeOpen()
        Catch ex As Exception

        End Try


    End Sub
    ''' <summary>
    ''' Returns the Position of the first attribute on the given reference whose tag is exactly
    ''' ITEM#. If no attribute has that tag, the function ends without Return and yields the default
    ''' Point3d, the origin, which NewOrificeFlip then uses as the start of the balloon shift.
    ''' </summary>
    Private Function ItemIDBefPos(ByVal BlkRef As Autodesk.AutoCAD.DatabaseServices.BlockReference, ByVal Tr As Autodesk.AutoCAD.DatabaseServices.Transaction) As Autodesk.AutoCAD.Geometry.Point3d

        Dim oAtts As Autodesk.AutoCAD.DatabaseServices.AttributeCollection = BlkRef.AttributeCollection

        Dim oRef As Autodesk.AutoCAD.DatabaseServices.Entity
        Dim allAttbDict As New Dictionary(Of String, Autodesk.AutoCAD.Geometry.Point3d)
        Dim newpos As Point3d
        For Each attRefID As Autodesk.AutoCAD.DatabaseServices.ObjectId In oAtts
            oRef = Tr.GetObject(attRefID, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
            If TypeOf oRef Is Autodesk.AutoCAD.DatabaseServices.AttributeReference Then
                Dim oAttref As Autodesk.AutoCAD.DatabaseServices.AttributeReference = CType(oRef, Autodesk.AutoCAD.DatabaseServices.AttributeReference)
                Dim oAttRefext As New Extents3d
                Try
                    oAttRefext = oAttref.GeometricExtents
                Catch ex As Exception

                End Try
                oAttref.UpgradeOpen()
                If oAttref.Tag = "ITEM#" Then
                    newpos = oAttref.Position
                    Return newpos
                End If
            End If
        Next
    End Function

End Class
End Namespace
