Imports System.Runtime.Serialization.Formatters.Binary

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

Imports Autodesk.AutoCAD.Runtime
Imports HyDrawCAD_CommonFunction.MiscMethods
Namespace Global.HyDrawCAD_CommonFunction

''' <summary>
''' Shared geometry and drawing-table helpers: corner and centre points of boxes, the combined box
''' of a set of attribute texts, re-centring an attribute, and get-or-create lookups for layers and
''' text styles.
''' </summary>
Module CommonFunction
    ''' <summary>The unit category a property carries; NoCategory (0) for a property without units.</summary>
    Public Enum UnitCategory
        NoCategory = 0
    End Enum
    ''' <summary>
    ''' Compared with = against attribute tags, so a match is exact and case-sensitive;
    ''' GroupProperties uses it to find the group that receives accessory texts.
    ''' </summary>
    Public Const ItemIDTag As String = "ITEM#"
    ''' <summary>
    ''' MinX + (MaxX - MinX) equals MaxX, so the result is (MaxX, MinY, 0); any Z of the box is
    ''' dropped.
    ''' </summary>
    Function GetBottomRightCornerPointOfBoundingBox(gextents As Extents3d) As Point3d

        Dim SeparatorXCoordinate As Double = gextents.MinPoint.X + (gextents.MaxPoint.X - gextents.MinPoint.X)
        Dim BottomRightCornerPoint As New Point3d(SeparatorXCoordinate, gextents.MinPoint.Y, 0)
        GetBottomRightCornerPointOfBoundingBox = BottomRightCornerPoint

    End Function

    ''' <summary>
    ''' The Y term reduces to MaxY, giving (MinX, MaxY, 0); for the box (1,2)-(5,8) the result is
    ''' (1,8,0).
    ''' </summary>
    Function GetTopLeftCornerPointOfBoundingBox(gextents As Extents3d) As Point3d

        Dim SeparatorYCoordinate As Double = gextents.MinPoint.Y + (gextents.MaxPoint.Y - gextents.MinPoint.Y)
        Dim TopLeftCornerPoint As New Point3d(gextents.MinPoint.X, SeparatorYCoordinate, 0)
        GetTopLeftCornerPointOfBoundingBox = TopLeftCornerPoint

    End Function

    ''' <summary>
    ''' Midpoint of each axis with Z forced to 0; for the box (0,0)-(4,6) this gives (2,3,0).
    ''' </summary>
    Function GetCenterPointOfBoundingBox(gextents As Extents3d) As Point3d

        With gextents
            GetCenterPointOfBoundingBox = New Point3d(.MinPoint.X + ((.MaxPoint.X - .MinPoint.X) / 2), .MinPoint.Y + ((.MaxPoint.Y - .MinPoint.Y) / 2), 0)
        End With

    End Function

    ''' <summary>
    ''' Grows a running min/max over the text bounds of every attribute in Groups, each opened
    ''' read-only in actrans. With an empty list the arrays keep their default zeros, so the result
    ''' is a zero-size box at the origin.
    ''' </summary>
    Function ExtentsofGroupedDP(Groups As List(Of ObjectId), ByVal actrans As Transaction) As Extents3d
        Dim dpextentMinCoord(1) As Double
        Dim dpextentMaxCoord(1) As Double
        Dim firstdp As Boolean = True

        For Each objID As ObjectId In Groups
            Dim attref As AttributeReference = actrans.GetObject(objID, OpenMode.ForRead)
            Dim extentsoftext As Extents3d = MiscMethods.AttributeBounds(attref)

            ' The first text seeds the box; the running min/max can't start from zero, or a box
            ' lying wholly away from the origin would be stretched to reach it.
            If firstdp = True Then
                dpextentMinCoord(0) = extentsoftext.MinPoint.X
                dpextentMinCoord(1) = extentsoftext.MinPoint.Y
                dpextentMaxCoord(0) = extentsoftext.MaxPoint.X
                dpextentMaxCoord(1) = extentsoftext.MaxPoint.Y
                firstdp = False
            Else
                If extentsoftext.MinPoint.X <= dpextentMinCoord(0) Then
                    dpextentMinCoord(0) = extentsoftext.MinPoint.X
                End If
                If extentsoftext.MinPoint.Y <= dpextentMinCoord(1) Then
                    dpextentMinCoord(1) = extentsoftext.MinPoint.Y
                End If
                If extentsoftext.MaxPoint.X >= dpextentMaxCoord(0) Then
                    dpextentMaxCoord(0) = extentsoftext.MaxPoint.X
                End If
                If extentsoftext.MaxPoint.Y >= dpextentMaxCoord(1) Then
                    dpextentMaxCoord(1) = extentsoftext.MaxPoint.Y
                End If
            End If
        Next

        ExtentsofGroupedDP = New Extents3d(New Point3d(dpextentMinCoord(0), dpextentMinCoord(1), 0), New Point3d(dpextentMaxCoord(0), dpextentMaxCoord(1), 0))

    End Function

    ''' <summary>
    ''' Shifts attref by the vector from the centre of ExtentsAfter to the centre of ExtentsBefore,
    ''' so its box is centred where it was before the change. TransformBy needs attref open for
    ''' write in the caller's transaction.
    ''' </summary>
    Function AfterChangingRotationDegreeRelocateAttToOriginalPosition(LocationPoint As Point3d, ExtentsBefore As Extents3d, ExtentsAfter As Extents3d, attref As AttributeReference) As Point3d
        Dim resultpt As Point3d

        Dim mspc As Point3d = GetCenterPointOfBoundingBox(ExtentsBefore)
        Dim ipc As Point3d = GetCenterPointOfBoundingBox(ExtentsAfter)
        attref.TransformBy(Matrix3d.Displacement(ipc.GetVectorTo(mspc)))

        AfterChangingRotationDegreeRelocateAttToOriginalPosition = resultpt

    End Function

    ''' <summary>
    ''' Returns the layer's ID, creating an empty record under that name when the table lacks it.
    ''' </summary>
    Public Function GetLayer(ByVal acDoc As Document, ByVal acTrans As Transaction, ByVal LayerName As String) As ObjectId

        Dim acLyrTbl As LayerTable
        acLyrTbl = acTrans.GetObject(acDoc.Database.LayerTableId, OpenMode.ForRead)
        If acLyrTbl.Has(LayerName) = False Then
            Dim acLyrTblRec As New LayerTableRecord
            acLyrTblRec.Name = LayerName
            ' The table stays read-only unless a record must be added, and is upgraded just before
            ' Add.
            acLyrTbl.UpgradeOpen()
            Dim objId As ObjectId = acLyrTbl.Add(acLyrTblRec)
            ' Registering the new record with the caller's transaction makes it commit or roll
            ' back with that transaction.
            acTrans.AddNewlyCreatedDBObject(acLyrTblRec, True)
            Return objId
        Else
            Return acLyrTbl(LayerName)
        End If

    End Function

    ''' <summary>
    ''' Same get-or-create pattern as GetLayer, for the text style table; a new style gets only its
    ''' name, so other settings keep their defaults.
    ''' </summary>
    Public Function GetTextStyle(ByVal acDoc As Document, ByVal acTrans As Transaction, ByVal TextStyle As String) As ObjectId

        Dim acTextStyleTbl As TextStyleTable
        acTextStyleTbl = acTrans.GetObject(acDoc.Database.TextStyleTableId, OpenMode.ForRead)
        If acTextStyleTbl.Has(TextStyle) = False Then
            Dim acTextStyleTblRec As New TextStyleTableRecord
            acTextStyleTblRec.Name = TextStyle
            acTextStyleTbl.UpgradeOpen()
            Dim objId As ObjectId = acTextStyleTbl.Add(acTextStyleTblRec)
            acTrans.AddNewlyCreatedDBObject(acTextStyleTblRec, True)
            Return objId
        Else
            Return acTextStyleTbl(TextStyle)
        End If

    End Function

End Module

''' <summary>
''' Groups label attributes that sit close together into display groups. GetGroupedDisplayProperties
''' calls the other members in order.
''' </summary>
Public Class GroupProperties

    ''' <summary>
    ''' The caller's dictionary itself, not a copy. Only entries whose value is False take part in
    ''' grouping.
    ''' </summary>
    Private ReadOnly textInside As Dictionary(Of ObjectId, Boolean)

    Public Sub New(textInside As Dictionary(Of ObjectId, Boolean))

        Me.textInside = textInside

    End Sub

    ''' <summary>
    ''' True when the second box's MinX or MaxX lies within the first box's X range. The test is
    ''' one-sided: first [0,10] and second [-5,20] gives False, yet the swapped call gives True.
    ''' Callers therefore test both orders.
    ''' </summary>
    Private Function CanBeGrouped(ByVal attOneExtent As Extents3d, attSecondExtent As Extents3d) As Boolean

        Dim attOneExtentMaxPt As Point3d = attOneExtent.MaxPoint
        Dim attOneExtentMinPt As Point3d = attOneExtent.MinPoint
        If attOneExtentMinPt.X <= attSecondExtent.MinPoint.X And attOneExtentMaxPt.X >= attSecondExtent.MinPoint.X Then
            Return True
        ElseIf attOneExtentMinPt.X <= attSecondExtent.MaxPoint.X And attOneExtentMaxPt.X >= attSecondExtent.MaxPoint.X Then
            Return True
        End If
        Return False

    End Function

    ''' <summary>
    ''' Flood fill. Every other eligible text that overlaps Attref in X and lies within the vertical
    ''' gap is added to propertiesGrouped, and the search then recurses from that text. The set
    ''' stops the recursion from revisiting a text, so chains of close labels end up in one set.
    ''' </summary>
    Public Sub GroupDisplayProperties(ByVal actrans As Transaction, ByVal Attref As AttributeReference,
                                      ByRef propertiesGrouped As HashSet(Of ObjectId))

        ' The allowed vertical gap scales with text size; a height of 2.5 allows 7.5 units.
        Dim ytolerance As Double = 3 * Attref.Height

        Dim groupofEachDP As New Dictionary(Of ObjectId, HashSet(Of ObjectId))

        For Each kvp As KeyValuePair(Of ObjectId, Boolean) In textInside
            If Not kvp.Value Then
                If Attref.ObjectId <> kvp.Key Then

                    Dim attNext As AttributeReference = actrans.GetObject(kvp.Key, OpenMode.ForRead)
                    ' Accessory texts are never pulled into a group here; they are attached later,
                    ' in AddAccessoryInItemIDGroup.
                    If attNext.Tag.Contains("AccessoryID") Then Continue For

                    If (CanBeGrouped(MiscMethods.AttributeBounds(Attref), MiscMethods.AttributeBounds(attNext)) = True _
                    Or CanBeGrouped(MiscMethods.AttributeBounds(attNext), MiscMethods.AttributeBounds(Attref)) = True) Then
                        ' When Attref sits lower, Attref's top plus the gap must reach attNext's
                        ' bottom. With top 10, gap 7.5 and bottom 16, the test is 17.5 >= 16, so
                        ' the texts are grouped.
                        If Attref.Position.Y < attNext.Position.Y Then
                            'below option
                            If MiscMethods.AttributeBounds(Attref).MaxPoint.Y + ytolerance >= MiscMethods.AttributeBounds(attNext).MinPoint.Y Then
                                If Not propertiesGrouped.Contains(kvp.Key) Then
                                    propertiesGrouped.Add(kvp.Key)
                                    GroupDisplayProperties(actrans, attNext, propertiesGrouped)
                                End If
                            End If

                        Else
                            'above option
                            If MiscMethods.AttributeBounds(Attref).MinPoint.Y - ytolerance <= MiscMethods.AttributeBounds(attNext).MaxPoint.Y Then
                                If Not propertiesGrouped.Contains(kvp.Key) Then
                                    propertiesGrouped.Add(kvp.Key)
                                    GroupDisplayProperties(actrans, attNext, propertiesGrouped)
                                End If
                            End If

                        End If
                    End If

                Else

                    ' Reached when the entry is Attref itself, so every text visited puts its own
                    ' ID into the set.
                    If Not propertiesGrouped.Contains(Attref.ObjectId) Then
                        propertiesGrouped.Add(Attref.ObjectId)
                    End If

                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Builds one group per text, drops groups contained in another, then appends every accessory
    ''' text to the group holding the ITEM# tag. If no group has that tag, the accessories appear in
    ''' no group.
    ''' </summary>
    Public Function GetGroupedDisplayProperties(actrans As Transaction) As Dictionary(Of ObjectId, HashSet(Of ObjectId))

        Dim accessoryObjectIDColl As New ObjectIdCollection

        Dim dictContainsGroupOfEachDP As Dictionary(Of ObjectId, HashSet(Of ObjectId)) = GetGroupsOfEachDP(actrans, accessoryObjectIDColl)
        Dim finalGp As Dictionary(Of ObjectId, HashSet(Of ObjectId)) = ExtractSuperSet(dictContainsGroupOfEachDP)

        If accessoryObjectIDColl.Count > 0 Then
            AddAccessoryInItemIDGroup(accessoryObjectIDColl, actrans, finalGp)
        End If

        GetGroupedDisplayProperties = finalGp

    End Function

    ''' <summary>
    ''' Keys are the seed texts and values are the sets their flood fill reached. Accessory IDs are
    ''' collected into the ByRef collection instead of being seeded.
    ''' </summary>
    Private Function GetGroupsOfEachDP(acTrans As Transaction, ByRef accessoryObjectIDColl As ObjectIdCollection) As Dictionary(Of ObjectId, HashSet(Of ObjectId))

        Dim DictContainsGroupOfEachDp As New Dictionary(Of ObjectId, HashSet(Of ObjectId))

        Dim oneGp As New HashSet(Of ObjectId)

        For Each kvp As KeyValuePair(Of ObjectId, Boolean) In textInside
            If Not kvp.Value Then

                Dim attref As AttributeReference = acTrans.GetObject(kvp.Key, OpenMode.ForRead)

                If attref.Tag.Contains("AccessoryID") Then
                    accessoryObjectIDColl.Add(kvp.Key)
                    Continue For
                End If
                GroupDisplayProperties(acTrans, attref, oneGp)

                DictContainsGroupOfEachDp.Add(kvp.Key, oneGp)

                ' A fresh set per seed, so dictionary entries never share one set object.
                oneGp = New HashSet(Of ObjectId)

            End If
        Next

        GetGroupsOfEachDP = DictContainsGroupOfEachDp

    End Function

    ''' <summary>
    ''' Removal happens on a copy, so the dictionary being enumerated is never modified. For
    ''' A:{a,b}, B:{a,b}, C:{c}, A is visited first and removes B; B is then skipped because its key
    ''' is gone. The result is A and C, so of two equal sets only the one visited first survives.
    ''' </summary>
    Private Function ExtractSuperSet(dictContainsGroupOfEachDP As Dictionary(Of ObjectId, HashSet(Of ObjectId))) As Dictionary(Of ObjectId, HashSet(Of ObjectId))

        Dim FinalGp As Dictionary(Of ObjectId, HashSet(Of ObjectId)) = dictContainsGroupOfEachDP.
            Select(Function(x) x).ToDictionary(Function(x) x.Key, Function(x) x.Value)

        For Each kvp As KeyValuePair(Of ObjectId, HashSet(Of ObjectId)) In dictContainsGroupOfEachDP

            ' Only groups that have not already been removed as subsets may remove others.
            If FinalGp.ContainsKey(kvp.Key) Then

                Dim firstGroup As New HashSet(Of ObjectId)

                firstGroup = kvp.Value

                For Each kvp2 As KeyValuePair(Of ObjectId, HashSet(Of ObjectId)) In dictContainsGroupOfEachDP

                    If kvp2.Key <> kvp.Key Then

                        Dim secondGroup As New HashSet(Of ObjectId)

                        secondGroup = kvp2.Value

                        Dim result = firstGroup.IsSupersetOf(secondGroup)

                        If result Then

                            If FinalGp.ContainsKey(kvp2.Key) Then
                                FinalGp.Remove(kvp2.Key)
                            End If

                        End If

                    End If

                Next

            End If
        Next

        ExtractSuperSet = FinalGp

    End Function

    Private Sub AddAccessoryInItemIDGroup(accessoryObjectIDColl As ObjectIdCollection, actrans As Transaction, ByRef finalGp As Dictionary(Of ObjectId, HashSet(Of ObjectId)))

        ' Stops at the first group containing an attribute whose tag is exactly ITEM#.
        For Each kvp As KeyValuePair(Of ObjectId, HashSet(Of ObjectId)) In finalGp
            For Each obj As ObjectId In kvp.Value

                Dim attref As AttributeReference = actrans.GetObject(obj, OpenMode.ForRead)

                If attref.Tag = CommonFunction.ItemIDTag Then
                    AddingAccessoryID(accessoryObjectIDColl, kvp.Value)
                    ' Returning right after the add also ends the enumeration of the set that was
                    ' just changed, which a HashSet enumerator would reject on its next step.
                    Return
                End If

            Next
        Next

    End Sub

    ''' <summary>
    ''' The set ignores an accessory ID that is already present, so repeated calls add nothing
    ''' twice.
    ''' </summary>
    Private Sub AddingAccessoryID(accessoryObjectIDColl As ObjectIdCollection, value As HashSet(Of ObjectId))
        For Each accessoryObj In accessoryObjectIDColl
            value.Add(accessoryObj)
        Next
    End Sub

End Class
End Namespace
