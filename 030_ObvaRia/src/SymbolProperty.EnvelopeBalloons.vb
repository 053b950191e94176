Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.Windows
Imports System.Drawing.Color
Imports System.Math
Imports System.Collections.Generic

Imports Autodesk.AutoCAD.Runtime
Imports ACAD = Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Colors
Imports HyDrawSystem
Imports CalvaTec
Imports HyDrawCAD_ObjectsManager
Imports HyDrawCAD_DesignNote
Imports HyDrawCAD_Connections


Imports System.Xml.Linq
Imports HyDrawCAD2024_Utility
Imports HyDrawCAD2024_Utility.Settings
Imports TalvaBex
Imports System.Security.Cryptography
Imports HyDrawCAD_CommonFunction
Imports Autodesk.Windows

Partial Public Class SymbolProperty

    ''' <summary>
    ''' Works inside the caller's transaction and never commits or aborts it. It is the only
    ''' overload that puts the other balloons back in line with the new item balloon. The steps run
    ''' in this order: gather the symbol's balloons, split out the item balloons, record alignment
    ''' against the first one, erase them, compute the placement, draw and tag the new balloon, then
    ''' realign.
    ''' </summary>
    Public Sub DrawEnvelopeBalloonForChild(ByVal acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction, ByVal oEntity As Autodesk.AutoCAD.DatabaseServices.Polyline, ByVal BalloonType As Settings.EnumBalloonType)

        Dim iSymbolHandle As Integer = -1
        Dim oNoteCol As Collection = Nothing

        ' oNoteCol goes in as Nothing and is then indexed by "k" plus each id's string, so this
        ' call must fill it with one entry per returned id; the child overloads pass True here,
        ' and the plain overloads pass False.
        Dim oObjIdCol As ObjectIdCollection = GetSymbolBalloonIDs(acTrans, oEntity.Handle, oNoteCol, True)

        Dim oBalloonIDCol1 As New ObjectIdCollection
        Dim oBalloonIDCol2 As New ObjectIdCollection

        For Each ObjId As ObjectId In oObjIdCol
            ' A VB Collection throws when a key is missing, so every id returned above needs a
            ' matching "k" entry or the loop stops with an exception.
            Dim strKey As String = oNoteCol("k" + ObjId.ToString)
            ' Ids whose key matches either item name go to oBalloonIDCol2 and are replaced; every
            ' other balloon, such as notes, goes to oBalloonIDCol1 and is kept.
            If strKey.ToUpperInvariant = strItemIDIntName.ToUpperInvariant Or strKey.ToUpperInvariant = strItemIDTag.ToUpperInvariant Then
                oBalloonIDCol2.Add(ObjId)
            Else
                oBalloonIDCol1.Add(ObjId)
            End If
        Next

        Dim oBalloonIDAlignedCol As New Dictionary(Of ObjectId, String)
        ' Alignment is read relative to the first item balloon while it still exists, before the
        ' erase loop below. With no item balloon, the dictionary stays empty and no realignment
        ' happens later.
        If oBalloonIDCol2.Count > 0 Then
            oBalloonIDAlignedCol = GetAlignedBalloonIds(acTrans, oBalloonIDCol1, oBalloonIDCol2(0))

            For Each objid As ObjectId In oBalloonIDCol2
                ' Erasing inside the transaction means an abort restores the old balloons.
                ' DowngradeOpen returns the object to read mode after the erase.
                Dim oEnt As Entity = DirectCast(acTrans.GetObject(objid, OpenMode.ForWrite), Entity)
                oEnt.Erase()
                oEnt.DowngradeOpen()
            Next
        End If

        ' Both offsets start at 0.5 and go, together with the empty point and geometry id, to
        ' GetEnvBalloonGeometryData; whatever values leave that call are what DrawItemIDBalloon
        ' receives.
        Dim dOffsetAngle As Double = 0.5
        Dim dOffsetRad As Double = 0.5
        Dim oGeomObjId As ObjectId
        Dim ptBalloon As Point3d

        Call GetEnvBalloonGeometryData(oGeomObjId, ptBalloon, dOffsetAngle, dOffsetRad, strItemIDIntName, oEntity, acTrans)

        ' The True argument matches the child flag used for the lookup above; the non-child
        ' overloads pass False here as well.
        Dim BalloonObjId As ObjectId = DrawItemIDBalloon(ptBalloon, dOffsetAngle, dOffsetRad, BalloonType, oEntity, True)
        ' The symbol's handle is what ties the new balloon to the symbol, and strItemIDTag is the
        ' key the split loop treats as an item balloon.
        Call AddXdataToBalloon(BalloonObjId, oEntity.Handle, BalloonType, strItemIDTag)

        'Align other Balloons----------------------------------------------------------------------

        If oBalloonIDAlignedCol.Count > 0 Then
            ' This runs after the new balloon exists, so the kept balloons in oBalloonIDCol1 can
            ' be moved relative to BalloonObjId using the positions recorded against the old one.
            Call AlignBalloonsForEnvelope(acTrans, oBalloonIDAlignedCol, BalloonObjId, oNoteCol, oBalloonIDCol1, oEntity)
        End If

    End Sub

    ''' <summary>
    ''' Owns its OpenCloseTransaction. It commits only when every step succeeds; any exception
    ''' aborts the whole transaction, including the erasures, and is swallowed, so the caller gets
    ''' no signal of failure. It ends after tagging the new balloon and has no realignment step.
    ''' </summary>
    Public Sub DrawEnvelopeBalloonForChild(ByVal SymbolObjId As ObjectId, ByVal BalloonType As Settings.EnumBalloonType)

        Using acTrans As OpenCloseTransaction = acDocument.Database.TransactionManager.StartOpenCloseTransaction
            Try
                ' The id must refer to an entity; any other object makes the cast throw, which
                ' ends in the abort below.
                Dim oEntity As Entity = DirectCast(acTrans.GetObject(SymbolObjId, OpenMode.ForWrite), Entity)
                Dim iSymbolHandle As Integer = -1
                Dim oNoteCol As Collection = Nothing

                Dim oObjIdCol As ObjectIdCollection = GetSymbolBalloonIDs(acTrans, oEntity.Handle, oNoteCol, True)

                Dim oBalloonIDCol1 As New ObjectIdCollection
                Dim oBalloonIDCol2 As New ObjectIdCollection

                For Each ObjId As ObjectId In oObjIdCol
                    Dim strKey As String = oNoteCol("k" + ObjId.ToString)
                    If strKey.ToUpperInvariant = strItemIDIntName.ToUpperInvariant Or strKey.ToUpperInvariant = strItemIDTag.ToUpperInvariant Then
                        oBalloonIDCol2.Add(ObjId)
                    Else
                        oBalloonIDCol1.Add(ObjId)
                    End If
                Next

                Dim oBalloonIDAlignedCol As New Dictionary(Of ObjectId, String)
                If oBalloonIDCol2.Count > 0 Then
                    oBalloonIDAlignedCol = GetAlignedBalloonIds(acTrans, oBalloonIDCol1, oBalloonIDCol2(0))

                    For Each objid As ObjectId In oBalloonIDCol2
                        Dim oEnt As Entity = DirectCast(acTrans.GetObject(objid, OpenMode.ForWrite), Entity)
                        oEnt.Erase()
                        oEnt.DowngradeOpen()
                    Next
                End If

                Dim dOffsetAngle As Double = 0.5
                Dim dOffsetRad As Double = 0.5
                Dim oGeomObjId As ObjectId
                Dim ptBalloon As Point3d

                Call GetEnvBalloonGeometryData(oGeomObjId, ptBalloon, dOffsetAngle, dOffsetRad, strItemIDIntName, oEntity, acTrans)

                Dim BalloonObjId As ObjectId = DrawItemIDBalloon(ptBalloon, dOffsetAngle, dOffsetRad, BalloonType, oEntity, True)
                Call AddXdataToBalloon(BalloonObjId, oEntity.Handle, BalloonType, strItemIDTag)

                acTrans.Commit()
            Catch ex As System.Exception
                acTrans.Abort()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Same sequence as the other child overloads, except that the balloon type is not passed in by
    ''' the caller but is worked out from the symbol by GetRotatedBalloonType.
    ''' </summary>
    Public Sub DrawRotatedEnvelopeBalloonForChild(ByVal SymbolObjId As ObjectId)

        Using acTrans As OpenCloseTransaction = acDocument.Database.TransactionManager.StartOpenCloseTransaction
            Try
                Dim oEntity As Entity = DirectCast(acTrans.GetObject(SymbolObjId, OpenMode.ForWrite), Entity)
                Dim iSymbolHandle As Integer = -1
                Dim oNoteCol As Collection = Nothing
                ' oEntity.ObjectId is the same id as SymbolObjId, so the type is decided for the
                ' symbol being ballooned.
                Dim BalloonType As EnumBalloonType = GetRotatedBalloonType(oEntity.ObjectId, True, False)

                Dim oObjIdCol As ObjectIdCollection = GetSymbolBalloonIDs(acTrans, oEntity.Handle, oNoteCol, True)

                Dim oBalloonIDCol1 As New ObjectIdCollection
                Dim oBalloonIDCol2 As New ObjectIdCollection

                For Each ObjId As ObjectId In oObjIdCol
                    Dim strKey As String = oNoteCol("k" + ObjId.ToString)
                    If strKey.ToUpperInvariant = strItemIDIntName.ToUpperInvariant Or strKey.ToUpperInvariant = strItemIDTag.ToUpperInvariant Then
                        oBalloonIDCol2.Add(ObjId)
                    Else
                        oBalloonIDCol1.Add(ObjId)
                    End If
                Next

                Dim oBalloonIDAlignedCol As New Dictionary(Of ObjectId, String)
                If oBalloonIDCol2.Count > 0 Then
                    oBalloonIDAlignedCol = GetAlignedBalloonIds(acTrans, oBalloonIDCol1, oBalloonIDCol2(0))

                    For Each objid As ObjectId In oBalloonIDCol2
                        Dim oEnt As Entity = DirectCast(acTrans.GetObject(objid, OpenMode.ForWrite), Entity)
                        oEnt.Erase()
                        oEnt.DowngradeOpen()
                    Next
                End If

                Dim dOffsetAngle As Double = 0.5
                Dim dOffsetRad As Double = 0.5
                Dim oGeomObjId As ObjectId
                Dim ptBalloon As Point3d

                Call GetEnvBalloonGeometryData(oGeomObjId, ptBalloon, dOffsetAngle, dOffsetRad, strItemIDIntName, oEntity, acTrans)

                Dim BalloonObjId As ObjectId = DrawItemIDBalloon(ptBalloon, dOffsetAngle, dOffsetRad, BalloonType, oEntity, True)
                Call AddXdataToBalloon(BalloonObjId, oEntity.Handle, BalloonType, strItemIDTag)

                acTrans.Commit()
            Catch ex As System.Exception
                acTrans.Abort()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Child overload that takes its balloon type from GetBalloonType on the symbol instead of from
    ''' the caller. Apart from that, it runs the same committed-or-aborted sequence as the other
    ''' ObjectId overloads.
    ''' </summary>
    Public Sub DrawEnvelopeBalloonForChild(ByVal SymbolObjId As ObjectId)

        Using acTrans As OpenCloseTransaction = acDocument.Database.TransactionManager.StartOpenCloseTransaction
            Try
                Dim oEntity As Entity = DirectCast(acTrans.GetObject(SymbolObjId, OpenMode.ForWrite), Entity)
                Dim iSymbolHandle As Integer = -1
                Dim oNoteCol As Collection = Nothing
                Dim BalloonType As EnumBalloonType = GetBalloonType(oEntity.ObjectId, True, False)

                Dim oObjIdCol As ObjectIdCollection = GetSymbolBalloonIDs(acTrans, oEntity.Handle, oNoteCol, True)

                Dim oBalloonIDCol1 As New ObjectIdCollection
                Dim oBalloonIDCol2 As New ObjectIdCollection

                For Each ObjId As ObjectId In oObjIdCol
                    Dim strKey As String = oNoteCol("k" + ObjId.ToString)
                    If strKey.ToUpperInvariant = strItemIDIntName.ToUpperInvariant Or strKey.ToUpperInvariant = strItemIDTag.ToUpperInvariant Then
                        oBalloonIDCol2.Add(ObjId)
                    Else
                        oBalloonIDCol1.Add(ObjId)
                    End If
                Next

                Dim oBalloonIDAlignedCol As New Dictionary(Of ObjectId, String)
                If oBalloonIDCol2.Count > 0 Then
                    oBalloonIDAlignedCol = GetAlignedBalloonIds(acTrans, oBalloonIDCol1, oBalloonIDCol2(0))

                    For Each objid As ObjectId In oBalloonIDCol2
                        Dim oEnt As Entity = DirectCast(acTrans.GetObject(objid, OpenMode.ForWrite), Entity)
                        oEnt.Erase()
                        oEnt.DowngradeOpen()
                    Next
                End If

                Dim dOffsetAngle As Double = 0.5
                Dim dOffsetRad As Double = 0.5
                Dim oGeomObjId As ObjectId
                Dim ptBalloon As Point3d

                Call GetEnvBalloonGeometryData(oGeomObjId, ptBalloon, dOffsetAngle, dOffsetRad, strItemIDIntName, oEntity, acTrans)

                Dim BalloonObjId As ObjectId = DrawItemIDBalloon(ptBalloon, dOffsetAngle, dOffsetRad, BalloonType, oEntity, True)
                Call AddXdataToBalloon(BalloonObjId, oEntity.Handle, BalloonType, strItemIDTag)

                acTrans.Commit()
            Catch ex As System.Exception
                acTrans.Abort()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Non-child form: False is passed both to the balloon lookup and to DrawItemIDBalloon. Like
    ''' the other ObjectId overloads, it commits on success and silently aborts on any exception.
    ''' </summary>
    Public Sub DrawEnvelopeBalloon(ByVal SymbolObjId As ObjectId, ByVal BalloonType As Settings.EnumBalloonType)

        Dim iSymbolHandle As Integer = -1
        Dim oNoteCol As Collection = Nothing

        Using acTrans As OpenCloseTransaction = acDocument.Database.TransactionManager.StartOpenCloseTransaction

            Try

                Dim oEntity As Entity = DirectCast(acTrans.GetObject(SymbolObjId, OpenMode.ForWrite), Entity)

                ' False here is the non-child lookup; oNoteCol is declared outside the Using
                ' block, but it is still filled by this call before the loop reads it.
                Dim oObjIdCol As ObjectIdCollection = GetSymbolBalloonIDs(acTrans, oEntity.Handle, oNoteCol, False)
                Dim oBalloonIDCol1 As New ObjectIdCollection
                Dim oBalloonIDCol2 As New ObjectIdCollection

                For Each ObjId As ObjectId In oObjIdCol
                    Dim strKey As String = oNoteCol("k" + ObjId.ToString)
                    If strKey.ToUpperInvariant = strItemIDIntName.ToUpperInvariant Or strKey.ToUpperInvariant = strItemIDTag.ToUpperInvariant Then
                        oBalloonIDCol2.Add(ObjId)
                    Else
                        oBalloonIDCol1.Add(ObjId)
                    End If
                Next

                Dim oBalloonIDAlignedCol As New Dictionary(Of ObjectId, String)
                If oBalloonIDCol2.Count > 0 Then
                    oBalloonIDAlignedCol = GetAlignedBalloonIds(acTrans, oBalloonIDCol1, oBalloonIDCol2(0))

                    For Each objid As ObjectId In oBalloonIDCol2
                        Dim oEnt As Entity = DirectCast(acTrans.GetObject(objid, OpenMode.ForWrite), Entity)
                        oEnt.Erase()
                        oEnt.DowngradeOpen()
                    Next
                End If

                Dim dOffsetAngle As Double = 0.5
                Dim dOffsetRad As Double = 0.5
                Dim oGeomObjId As ObjectId
                Dim ptBalloon As Point3d

                Call GetEnvBalloonGeometryData(oGeomObjId, ptBalloon, dOffsetAngle, dOffsetRad, strItemIDIntName, oEntity, acTrans)

                Dim BalloonObjId As ObjectId = DrawItemIDBalloon(ptBalloon, dOffsetAngle, dOffsetRad, BalloonType, oEntity, False)
                Call AddXdataToBalloon(BalloonObjId, oEntity.Handle, BalloonType, strItemIDTag)

                acTrans.Commit()
            Catch ex As System.Exception
                acTrans.Abort()
                Exit Sub
            End Try


        End Using

    End Sub

    ''' <summary>
    ''' Returns True only when a ribbon tab with this exact id is both present and visible; a
    ''' missing or hidden tab gives False.
    ''' </summary>
    Public Function IsRefEditTabOpen() As Boolean

        Dim oTabs As RibbonTabCollection = ComponentManager.Ribbon.Tabs

        For Each oTab As RibbonTab In oTabs
            If oTab.Id = "ACAD.ID_RefEditTab" Then
                If oTab.IsVisible = True Then
                    Return True
                End If
            End If
        Next

        Return False

    End Function

    ''' <summary>
    ''' Caller-supplied transaction, polyline and non-child flags, with no commit. During reference
    ''' editing, the balloons are searched for and tagged against the parent entity returned by
    ''' ReadChildDataUsingParentOrigin when there is one, and against the polyline otherwise. The
    ''' placement is always computed from the polyline itself.
    ''' </summary>
    Public Sub DrawEnvelopeBalloon(ByVal acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction, ByVal oEntity As Autodesk.AutoCAD.DatabaseServices.Polyline, ByVal BalloonType As Settings.EnumBalloonType)

        Dim iSymbolHandle As Integer = -1
        Dim oNoteCol As Collection = Nothing
        Dim oEntParent As Entity = Nothing
        Dim oObjIdCol As ObjectIdCollection
        ' oEntParent stays Nothing outside reference editing, so the later tagging branch falls
        ' back to the polyline's handle in that case.
        If IsRefEditMode(acDocument) = True Then

            oEntParent = ReadChildDataUsingParentOrigin(oEntity, acDocument)
            If oEntParent IsNot Nothing Then
                ' Using the parent's handle means the existing item balloon found and replaced is
                ' the one linked to the parent, not to the edited copy.
                oObjIdCol = GetSymbolBalloonIDs(acTrans, oEntParent.Handle, oNoteCol, False)
            Else
                oObjIdCol = GetSymbolBalloonIDs(acTrans, oEntity.Handle, oNoteCol, False)
            End If
        Else
            oObjIdCol = GetSymbolBalloonIDs(acTrans, oEntity.Handle, oNoteCol, False)
        End If
        Dim oBalloonIDCol1 As New ObjectIdCollection
        Dim oBalloonIDCol2 As New ObjectIdCollection

        For Each ObjId As ObjectId In oObjIdCol
            Dim strKey As String = oNoteCol("k" + ObjId.ToString)
            If strKey.ToUpperInvariant = strItemIDIntName.ToUpperInvariant Or strKey.ToUpperInvariant = strItemIDTag.ToUpperInvariant Then
                oBalloonIDCol2.Add(ObjId)
            Else
                oBalloonIDCol1.Add(ObjId)
            End If
        Next

        Dim oBalloonIDAlignedCol As New Dictionary(Of ObjectId, String)
        If oBalloonIDCol2.Count > 0 Then
            oBalloonIDAlignedCol = GetAlignedBalloonIds(acTrans, oBalloonIDCol1, oBalloonIDCol2(0))

            For Each objid As ObjectId In oBalloonIDCol2
                Dim oEnt As Entity = DirectCast(acTrans.GetObject(objid, OpenMode.ForWrite), Entity)
                oEnt.Erase()
                oEnt.DowngradeOpen()
            Next
        End If

        Dim dOffsetAngle As Double = 0.5
        Dim dOffsetRad As Double = 0.5
        Dim oGeomObjId As ObjectId
        Dim ptBalloon As Point3d

        ' Unlike the other overloads, the geometry id is checked here before drawing.
        Call GetEnvBalloonGeometryData(oGeomObjId, ptBalloon, dOffsetAngle, dOffsetRad, strItemIDIntName, oEntity, acTrans)
        ' With no geometry found, the method returns without drawing. Any item balloons erased
        ' above stay erased or come back depending on whether the caller commits its transaction.
        If oGeomObjId.IsNull Then Exit Sub
        Dim BalloonObjId As ObjectId = DrawItemIDBalloon(ptBalloon, dOffsetAngle, dOffsetRad, BalloonType, oEntity, False)
        ' This repeats the mode test from the start, so the new balloon gets the same handle,
        ' parent or polyline, that was used to look up the old balloons.
        If IsRefEditMode(acDocument) = True Then
            If oEntParent IsNot Nothing Then
                Call AddXdataToBalloon(BalloonObjId, oEntParent.Handle, BalloonType, strItemIDTag)
            Else
                Call AddXdataToBalloon(BalloonObjId, oEntity.Handle, BalloonType, strItemIDTag)
            End If
        Else
            Call AddXdataToBalloon(BalloonObjId, oEntity.Handle, BalloonType, strItemIDTag)
        End If

    End Sub

    ''' <summary>
    ''' Returns the text of the first IntName element in the XML held in the text's XData under
    ''' DisplayTextAppName. It returns an empty string when that element is absent or the XML cannot
    ''' be read. When the text has no such XData at all, no value is assigned, so the function
    ''' returns Nothing.
    ''' </summary>
    Public Function ReturnDbTextInternalName(ByVal oText As DBText) As String

        Dim oResBuf As ResultBuffer = oText.GetXDataForApplication(DisplayTextAppName)

        Try
            If Not oResBuf Is Nothing Then
                ' GetStrFromBuffer turns the result buffer into the string that XDocument.Parse
                ' expects; a non-XML string makes Parse throw, which the Catch turns into an empty
                ' result.
                Dim strBuffer As String = GetStrFromBuffer(oResBuf)
                Dim xdocText As XDocument = XDocument.Parse(strBuffer)
                ' The lookup searches at any depth and indexing the sequence gives Nothing when no
                ' IntName element exists, which the next check handles. For example,
                ' "<T><IntName>P1</IntName></T>" yields "P1".
                Dim nodeIName As XElement = xdocText.Descendants("IntName")(0)
                If nodeIName Is Nothing Then
                    ReturnDbTextInternalName = String.Empty
                    Exit Function
                End If
                ReturnDbTextInternalName = nodeIName.Value.ToString
                Exit Function
            End If
        Catch ex As System.Exception
            ReturnDbTextInternalName = String.Empty
            Exit Function
        End Try

    End Function
End Class
