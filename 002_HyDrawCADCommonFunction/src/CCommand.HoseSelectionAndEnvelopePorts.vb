Imports System.Runtime.InteropServices.Marshal
Imports System.Text
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Colors
Imports ObvaRia
Imports HyDrawDC_Utility_PL
Imports VestLocalization
Imports HyDraw_SharedData
Imports HyDrawDC_DataInterface_PL
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports System.IO.Path
Namespace Global.HyDrawCAD_CommonFunction

Partial Public Class CCommand

    ''' <summary>
    ''' Returns the reference scale stored for the block being edited, chosen by nesting depth:
    ''' depth 1 reads the "EditedSymbolRefScaleParent" entry and depth 2 reads the
    ''' "EditedSymbolRefScaleChild" entry. For example, a nested list with two entries and a
    ''' child entry of 0.5 returns 0.5. With RemoveEntry set, the entry is deleted after it is
    ''' read, so a later call at the same depth returns 1.0.
    ''' </summary>
    Public Shared Function GetSybmolRefScaleForEdit(ByVal oDocument As Document, ByVal RemoveEntry As Boolean) As Double

        Dim nL As Integer = GetNestedBlockListCount(oDocument)
        ' This 1.0 is returned unchanged when the depth is 0 or 3 and above, or when the
        ' matching key is absent.
        Dim dblRefScaleLocal As Double = 1.0

        If nL = 1 Then

            If oDocument.UserData.ContainsKey("EditedSymbolRefScaleParent") = True Then

                ' CDbl throws if the stored object cannot be converted, and nothing here
                ' catches it, so the exception reaches the caller.
                dblRefScaleLocal = CDbl(oDocument.UserData("EditedSymbolRefScaleParent"))
                ' Removal happens only after the value is copied, so the caller still receives
                ' the stored scale on the call that clears it.
                If RemoveEntry = True Then
                    oDocument.UserData.Remove("EditedSymbolRefScaleParent")
                End If

            End If
        ElseIf nL = 2 Then

            If oDocument.UserData.ContainsKey("EditedSymbolRefScaleChild") = True Then

                dblRefScaleLocal = CDbl(oDocument.UserData("EditedSymbolRefScaleChild"))
                If RemoveEntry = True Then
                    oDocument.UserData.Remove("EditedSymbolRefScaleChild")
                End If

            End If
        End If

        Return dblRefScaleLocal

    End Function
    ''' <summary>
    ''' Depth is the number of TypedValue entries in the document-level xdata record
    ''' "NestedBlockList". When that record is absent, the depth is 0, which makes
    ''' GetSybmolRefScaleForEdit fall back to 1.0.
    ''' </summary>
    Private Shared Function GetNestedBlockListCount(ByVal oActiveDocument As Document) As Integer

        Dim ResBuf As ResultBuffer = ReadDocumentXData("NestedBlockList")

        If Not ResBuf Is Nothing Then
            Return ResBuf.AsArray.Count
        End If

        Return 0

    End Function
    ''' <summary>
    ''' Uses getActiveSelectionHoses first. When it returns True, whatever it put in
    ''' ObjIdCollection is returned as is. Otherwise the user is prompted with the localized
    ''' "SelectHoseSymbols" text through the overload below.
    ''' </summary>
    Public Shared Function SelectHoses(ByVal acDoc As Document, ByRef ObjIdCollection As ObjectIdCollection) As Boolean

        Dim oRm As New ResManager
        Dim strPrompt As String = oRm.GetString("SelectHoseSymbols")
        oRm = Nothing

        If getActiveSelectionHoses(acDoc, ObjIdCollection) = False Then
            Return SelectHoses(acDoc, ObjIdCollection, strPrompt)
        Else
            Return True
        End If

    End Function
    ''' <summary>
    ''' Always replaces ObjIdCollection with a new empty collection, so the caller's earlier
    ''' contents are lost even when the prompt is cancelled. Only block references accepted by
    ''' SymbolProperty.IsHose are kept, and non-block entities are skipped without notice.
    ''' Returns True only when at least one hose was kept.
    ''' </summary>
    Public Shared Function SelectHoses(ByVal acDoc As Document, ByRef ObjIdCollection As ObjectIdCollection, ByVal Prompt As String) As Boolean

        ObjIdCollection = New ObjectIdCollection

        Dim oRm As New ResManager

        Dim oResBuf(0 To 1) As TypedValue
        oResBuf.SetValue(New TypedValue(1001, "VESTHyDraw"), 0)

        Dim SelOptions As New PromptSelectionOptions
        SelOptions.MessageForAdding = Prompt
        ' With duplicates disallowed, picking the same object twice still yields a single ID.
        SelOptions.AllowDuplicates = False

        Dim AcSelection As PromptSelectionResult = acDoc.Editor.GetSelection(SelOptions)
        If AcSelection.Status = PromptStatus.OK Then

            Dim ObjID() As ObjectId = AcSelection.Value.GetObjectIds
            Dim SymbolProperty As New SymbolProperty(acDoc)

            ' Entities are only opened for read, so committing changes nothing in the drawing;
            ' it just ends the transaction.
            Dim AcTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
            Try

                Dim blnInvalidSelection As Boolean = False
                For Each oId As ObjectId In ObjID
                    Dim blkRef As Entity = AcTrans.GetObject(oId, OpenMode.ForRead)

                    If TypeOf blkRef Is BlockReference Then

                        If SymbolProperty.IsHose(blkRef) = True Then
                            ObjIdCollection.Add(oId)
                        Else
                            blnInvalidSelection = True
                        End If
                    End If
                Next
                SymbolProperty = Nothing
                AcTrans.Commit()

                ' A mixed pick, such as 3 hoses and 2 other blocks, returns True with the 3
                ' hose IDs and no message. The "InvalidSelection" message appears only when
                ' nothing qualified.
                If ObjIdCollection.Count > 0 Then
                    Return True
                Else
                    acDoc.Editor.WriteMessage(oRm.GetString("InvalidSelection") + vbNewLine)
                    Return False
                End If

            Catch ex As System.Exception
                AcTrans.Abort()
                Return False
            Finally
                ' Runs on every exit from the Try, including the Return statements inside it,
                ' so the command prompt is restored and the transaction disposed whatever the
                ' outcome.
                MiscMethods.acedPostCommandPrompt()
                AcTrans.Dispose()

                oRm = Nothing

            End Try

        End If

        ' Reached only when the selection prompt did not end with OK, for example when it was
        ' cancelled.
        MiscMethods.acedPostCommandPrompt()

        Return False

    End Function
    ''' <summary>
    ''' Same two-step pattern as SelectHoses: getActiveSelectionConnections is tried first, and
    ''' the prompt with the localized "SelectConnectors" text is the fallback.
    ''' </summary>
    Public Shared Function SelectConnectionLines(ByVal acDoc As Document, ByRef ObjIdCollection As ObjectIdCollection) As Boolean

        Dim oRm As New ResManager
        Dim strPrompt As String = oRm.GetString("SelectConnectors")
        oRm = Nothing

        If getActiveSelectionConnections(acDoc, ObjIdCollection) = False Then
            Return SelectConnectionLines(acDoc, ObjIdCollection, strPrompt)
        Else
            Return True
        End If

    End Function
    ''' <summary>
    ''' Keeps only Polyline entities that SymbolProperty.IsEnvelope rejects, so envelope
    ''' outlines are excluded even though they are polylines too. Lines, arcs and blocks are
    ''' ignored. As with hoses, the collection is always recreated, and True means at least one
    ''' connector was kept.
    ''' </summary>
    Public Shared Function SelectConnectionLines(ByVal acDoc As Document, ByRef ObjIdCollection As ObjectIdCollection, ByVal Prompt As String) As Boolean

        ObjIdCollection = New ObjectIdCollection

        Dim oRm As New ResManager

        Dim oResBuf(0 To 1) As TypedValue
        oResBuf.SetValue(New TypedValue(1001, "VESTHyDraw"), 0)

        Dim SelOptions As New PromptSelectionOptions
        SelOptions.MessageForAdding = Prompt
        SelOptions.AllowDuplicates = False

        Dim AcSelection As PromptSelectionResult = acDoc.Editor.GetSelection(SelOptions)
        If AcSelection.Status = PromptStatus.OK Then

            Dim ObjID() As ObjectId = AcSelection.Value.GetObjectIds
            Dim SymbolProperty As New SymbolProperty(acDoc)

            Dim AcTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
            Try

                For Each oId As ObjectId In ObjID
                    Dim AcEnt As Entity = AcTrans.GetObject(oId, OpenMode.ForRead)

                    If TypeOf AcEnt Is Polyline Then

                        If SymbolProperty.IsEnvelope(AcEnt) = False Then
                            ObjIdCollection.Add(oId)
                        End If
                    End If
                Next

                SymbolProperty = Nothing

                AcTrans.Commit()

                If ObjIdCollection.Count > 0 Then
                    Return True
                Else
                    acDoc.Editor.WriteMessage(oRm.GetString("InvalidSelection") + vbNewLine)
                    Return False
                End If

            Catch ex As System.Exception
                AcTrans.Abort()
                Return False
            Finally
                MiscMethods.acedPostCommandPrompt()
                AcTrans.Dispose()
                oRm = Nothing
            End Try

        End If

        MiscMethods.acedPostCommandPrompt()
        Return False

    End Function
    ''' <summary>
    ''' True when the port carries xdata under "EnvelopeData", the record written by
    ''' GetPortEnvelopeIntersectionPt. Otherwise the result stays at the Boolean default, which
    ''' is False.
    ''' </summary>
    Public Shared Function CheckEnvelopeDataInPort(ByVal PortblkRef As BlockReference) As Boolean

        CheckEnvelopeDataInPort = Nothing
        Dim resbuf As New ResultBuffer
        resbuf = PortblkRef.GetXDataForApplication("EnvelopeData")
        If Not resbuf Is Nothing Then
            CheckEnvelopeDataInPort = True
        Else
        End If

    End Function
    ''' <summary>
    ''' The 1001 group code in the filter matches every entity in the drawing that has xdata
    ''' registered under EnvelopeXdataAppName, without prompting. When the selection does not
    ''' succeed, the function ends without a Return, so VB hands back Nothing rather than an
    ''' empty array.
    ''' </summary>
    Public Shared Function SelectAllHyDrawEnvelope(ByVal acDocument As Document) As ObjectId()

        Dim values(0 To 0) As TypedValue
        values.SetValue(New TypedValue(1001, EnvelopeXdataAppName), 0)
        Dim enttyPt As New SelectionFilter(values)
        Dim acMySSPrompt As PromptSelectionResult
        acMySSPrompt = acDocument.Editor.SelectAll(enttyPt)
        Dim acSSet As SelectionSet = acMySSPrompt.Value

        If acMySSPrompt.Status = PromptStatus.OK Then

            acSSet = acMySSPrompt.Value
            If Not acSSet Is Nothing Then
                Return acSSet.GetObjectIds
            End If

        End If

    End Function
    ''' <summary>
    ''' Works in its own transaction and does nothing, returning False, when oPointColl is
    ''' empty; only its count is read. Otherwise it makes sure "EnvelopeData" is registered,
    ''' rotates the port to match acLine, and writes the envelope handle, oPosition and the
    ''' applied angle into the port's xdata. blkRef is upgraded rather than fetched through
    ''' acTrans, so it must already be open when passed in. Any exception aborts the
    ''' transaction, undoing the registration and rotation.
    ''' </summary>
    Private Shared Function GetPortEnvelopeIntersectionPt(ByVal acDoc As Document, ByVal oEnvelope As Polyline, ByVal acLine As Line, ByVal blkRef As BlockReference,
                                                        ByVal EnvObjID As ObjectId, ByVal oPointColl As Point3dCollection, ByVal oPosition As Integer) As Boolean

        Dim bRet As Boolean = False

        Dim EnvelopeDataAppName As String = "EnvelopeData"

        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()

        Try
            Dim regAppTblRec As RegAppTableRecord
            Dim regAppTbl As RegAppTable = acTrans.GetObject(acDoc.Database.RegAppTableId, OpenMode.ForRead)

            If oPointColl.Count > 0 Then

                ' AutoCAD only accepts xdata under a registered application name, so the name
                ' is added to the RegAppTable before the xdata is attached.
                If regAppTbl.Has(EnvelopeDataAppName) = False Then
                    regAppTblRec = New RegAppTableRecord
                    regAppTblRec.Name = EnvelopeDataAppName
                    regAppTbl.UpgradeOpen()
                    regAppTbl.Add(regAppTblRec)
                    acTrans.AddNewlyCreatedDBObject(regAppTblRec, True)
                End If

                blkRef.UpgradeOpen()

                Dim oRotation As Double = RotateExternalPortMoveToEnvelope(acTrans, acLine, blkRef)

                Dim resBuf As New ResultBuffer

                'Store envelope handle, position in xdata of port

                resBuf.Add(New TypedValue(1001, EnvelopeDataAppName))
                ' The handle is stored as the decimal text of its Int64 value. For example, a
                ' handle of hex 2A is written as "42".
                resBuf.Add(New TypedValue(1000, EnvObjID.Handle.Value.ToString))
                resBuf.Add(New TypedValue(1040, oPosition))
                resBuf.Add(New TypedValue(1041, True))
                ' The angle recorded is in degrees, exactly as returned by
                ' RotateExternalPortMoveToEnvelope (0, 180, 90 or -90).
                resBuf.Add(New TypedValue(50, oRotation))

                ' Assigning XData replaces only the data of the applications named in the
                ' buffer, so xdata of other applications on the port remains.
                blkRef.XData = resBuf

                bRet = True

            End If

            acTrans.Commit()

        Catch ex As System.Exception
            acTrans.Abort()

        Finally
            acTrans.Dispose()
        End Try

        Return bRet

    End Function
    ''' <summary>
    ''' Derives a port angle in degrees from the direction of acLine, with 0.1 drawing units of
    ''' tolerance. Left-to-right gives 0, right-to-left 180, upward 90 and downward -90. For
    ''' example, start (0,5) and end (0,0) differ by 5 in Y, so the horizontal test fails and
    ''' the vertical branch returns -90. The angle is passed to RotateSymbol and also returned
    ''' so it can be stored.
    ''' </summary>
    Private Shared Function RotateExternalPortMoveToEnvelope(ByVal oTrans As Transaction, ByVal acLine As Line, ByVal oPortBlk As BlockReference) As Double
        ' An Integer defaults to 0, so left-to-right lines, diagonal lines and zero-length
        ' lines all give an angle of 0.
        Dim RotateAngle As Integer
        'line is horizontal
        If Math.Abs(acLine.StartPoint.Y - acLine.EndPoint.Y) <= 0.1 Then

            'Start point is to left of envelope
            If acLine.StartPoint.X < acLine.EndPoint.X Then

                'Start point is to right of envelope
            ElseIf acLine.StartPoint.X > acLine.EndPoint.X Then
                RotateAngle = 180
            End If
            'line is vetical
        ElseIf Math.Abs(acLine.StartPoint.X - acLine.EndPoint.X) <= 0.1 Then
            'Start point is to bottom of envelope
            If acLine.StartPoint.Y < acLine.EndPoint.Y Then

                RotateAngle = 90

                'Start point is to top of envelope
            ElseIf acLine.StartPoint.Y > acLine.EndPoint.Y Then
                RotateAngle = -90
            End If
        End If

        RotateSymbol(oTrans, oPortBlk, RotateAngle)
        Return RotateAngle

    End Function
    ''' <summary>
    ''' Rotates the contents of the block definition about its origin instead of changing the
    ''' reference's rotation. Text, MText and attributes are then turned back by the same angle
    ''' so they keep their reading direction. Finally the reference is moved so its visual
    ''' centre stays where it was.
    ''' </summary>
    Private Shared Sub RotateSymbolforPort(ByVal acDoc As Document, ByVal acTrans As Transaction, ByVal blkRef As BlockReference, ByVal RotationAngle As Double)

        Dim btr As BlockTableRecord = acTrans.GetObject(blkRef.BlockTableRecord, OpenMode.ForRead)

        Dim maxPoint As Point3d = blkRef.GeometryExtentsBestFit().MaxPoint
        Dim minPoint As Point3d = blkRef.GeometryExtentsBestFit().MinPoint

        ' Centre of the best-fit extents before rotation, with Z forced to 0. It serves as the
        ' pivot for the solenoid attributes and as the target for recentring.
        Dim StartPoint As New Point3d(minPoint.X + (maxPoint.X - minPoint.X) / 2, minPoint.Y + (maxPoint.Y - minPoint.Y) / 2, 0)

        ' When the definition is used by more than one reference, it is copied through Wblock
        ' and Insert and given a fresh GUID name. Only this reference is then repointed, so
        ' the other instances keep their original geometry.
        If btr.GetBlockReferenceIds(True, False).Count > 1 Then
            Dim db As Database = acDoc.Database.Wblock(btr.ObjectId)
            Dim nId As ObjectId = acDoc.Database.Insert(String.Empty, db, True)
            blkRef.BlockTableRecord = nId
            btr = acTrans.GetObject(nId, OpenMode.ForWrite)
            btr.Name = System.Guid.NewGuid.ToString
            db.Dispose()
        End If

        btr.UpgradeOpen()
        ' Converts degrees to radians, so 90 becomes π/2. Every later rotation and
        ' counter-rotation uses this radian value.
        RotationAngle = (Math.PI / 180) * RotationAngle


        ' Rotation about Z through the definition's origin, in block coordinates.
        Dim mx As Matrix3d = Matrix3d.Rotation(RotationAngle, New Vector3d(0, 0, 1), New Point3d)
        Dim btrEnum As BlockTableRecordEnumerator = btr.GetEnumerator()

        While btrEnum.MoveNext()
            Dim ent As Entity = acTrans.GetObject(btrEnum.Current, OpenMode.ForWrite)
            ' For each text-like entity, GetLocationAfterReset receives the extents measured
            ' before and after its rotation is reduced, to compute where it should now sit.
            ' Entities whose text is blank are left as rotated.
            If Not TypeOf (ent) Is AttributeReference Then
                ent.TransformBy(mx)

                If TypeOf (ent) Is BlockReference Then
                    Dim blkR As BlockReference = ent
                    Dim attrRefColli As New Collection
                    Dim AttColl As AttributeCollection = blkR.AttributeCollection
                    For Each oObjId As ObjectId In AttColl
                        Dim attRef As AttributeReference = acTrans.GetObject(oObjId, OpenMode.ForWrite)
                        If attRef.TextString.Trim <> String.Empty Then
                            Dim oExt As Extents3d = attRef.GeometricExtents
                            attRef.Rotation = attRef.Rotation - RotationAngle
                            attRef.Position = GetLocationAfterReset(attRef.Position, oExt, attRef.GeometricExtents)
                        End If
                    Next
                ElseIf TypeOf (ent) Is MText Then
                    Dim AcMtext As MText = ent

                    If AcMtext.Text.Trim <> String.Empty Then
                        ' Errors are swallowed per text entity, so one failing MText or DBText
                        ' does not stop the rest of the definition from being rotated.
                        Try
                            Dim oMtxtExt As Extents3d = GetMTextExtents(ent)
                            AcMtext.Rotation = AcMtext.Rotation - RotationAngle
                            AcMtext.Location = GetLocationAfterReset(AcMtext.Location, oMtxtExt, GetMTextExtents(ent))
                        Catch ex As System.Exception
                        End Try
                    End If

                ElseIf TypeOf (ent) Is DBText Then
                    Dim acDBText As DBText = ent

                    If acDBText.TextString.Trim <> String.Empty Then
                        Try

                            Dim oDBtxtExt As Extents3d = ent.GeometricExtents
                            acDBText.Rotation = acDBText.Rotation - RotationAngle
                            acDBText.Position = GetLocationAfterReset(acDBText.Position, oDBtxtExt, ent.GeometricExtents)
                        Catch ex As System.Exception
                        End Try

                    End If
                End If

            Else
                Dim AttRef As AttributeReference = ent
                ' The tag comparison ignores case. "ITEM#" attributes are neither rotated nor
                ' repositioned.
                If AttRef.Tag.ToUpperInvariant <> "ITEM#" Then
                    AttRef.TransformBy(mx)
                    If AttRef.TextString.Trim <> String.Empty Then
                        Dim oDBtxtExt As Extents3d = ent.GeometricExtents
                        AttRef.Rotation = AttRef.Rotation - RotationAngle
                        AttRef.Position = GetLocationAfterReset(AttRef.Position, oDBtxtExt, ent.GeometricExtents)
                    End If
                End If
            End If
        End While

        ' Only the reference's own attributes whose tag contains "Solenoid" plus either
        ' "Function" or "ID" (case-sensitive) are turned about StartPoint around the current
        ' UCS Z axis. Their original rotation is then restored so the text stays level. Other
        ' attributes are left where they are.
        Dim oCurucs As Matrix3d = acDoc.Editor.CurrentUserCoordinateSystem
        Dim csys As CoordinateSystem3d = oCurucs.CoordinateSystem3d
        Dim attCol As AttributeCollection = blkRef.AttributeCollection
        For Each attId As ObjectId In attCol

            If Not attId.IsErased Then
                Dim AttRef As AttributeReference = acTrans.GetObject(attId, OpenMode.ForWrite)
                If AttRef.Tag.Trim.Contains("Solenoid") And (AttRef.Tag.Trim.Contains("Function") Or AttRef.Tag.Trim.Contains("ID")) Then
                    Dim attrRotation As Double = AttRef.Rotation
                    If AttRef.TextString <> "" Then
                        AttRef.TransformBy(Matrix3d.Rotation(RotationAngle, csys.Zaxis, StartPoint))
                        Dim tempExt As Extents3d = AttRef.GeometricExtents
                        AttRef.Rotation = attrRotation
                        AttRef.Position = GetLocationAfterReset(AttRef.Position, tempExt, AttRef.GeometricExtents)
                    End If
                End If
            End If
        Next
        ' Points the reference at the definition just edited, which may be the newly inserted
        ' copy.
        blkRef.BlockTableRecord = btr.ObjectId
        btr.Dispose()

        Dim oMaxPt As Point3d = blkRef.GeometryExtentsBestFit().MaxPoint
        Dim oMinPt As Point3d = blkRef.GeometryExtentsBestFit().MinPoint

        ' Centre after rotation. Shifting by the vector from it to StartPoint restores the old
        ' centre: an old centre of (10,10) and a new one of (12,9) give a move of (-2,1).
        Dim newEndPt As New Point3d((oMaxPt.X + oMinPt.X) / 2, (oMaxPt.Y + oMinPt.Y) / 2, 0)
        blkRef.Position = blkRef.Position.TransformBy(Matrix3d.Displacement(newEndPt.GetVectorTo(StartPoint)))

        UpdateFlipXData(blkRef, acTrans, False, False, True)

    End Sub
    ''' <summary>
    ''' Reads from the active document, not a passed one, so SymbolID must belong to that
    ''' database. Any entity type counts, and any exception, such as an invalid ID, yields
    ''' False.
    ''' </summary>
    Public Shared Function IsStacked(ByVal SymbolID As ObjectId) As Boolean

        Dim bRet As Boolean = False
        Dim acDoc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim Trans As Transaction = acDoc.Database.TransactionManager.StartTransaction()

        Try
            Dim Symbol As Entity = Trans.GetObject(SymbolID, OpenMode.ForRead)
            Dim ResBuf As ResultBuffer = Symbol.GetXDataForApplication(StackXData)
            If Not ResBuf Is Nothing Then
                bRet = True
            End If
            Trans.Commit()

        Catch ex As System.Exception
            Trans.Abort()
            Return False
        Finally
            Trans.Dispose()
        End Try
        Return bRet
    End Function
    ''' <summary>
    ''' Clears SymbolIDCol and refills it with the IDs recorded in the symbol's "StackData"
    ''' xdata. Only block references are examined. Returns True whenever that xdata exists, even
    ''' if it holds no 1000 entries. A Nothing collection fails at Clear and is caught, giving
    ''' False.
    ''' </summary>
    Public Shared Function IsStackedSymbols(ByVal SymbolID As ObjectId, ByRef SymbolIDCol As ObjectIdCollection) As Boolean

        Dim bRet As Boolean = False
        Dim acDoc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim Trans As Transaction = acDoc.Database.TransactionManager.StartTransaction()

        Try
            SymbolIDCol.Clear()
            Dim Symbol As Entity = Trans.GetObject(SymbolID, OpenMode.ForRead)
            If TypeOf Symbol Is BlockReference Then
                Dim oBlk As BlockReference = Symbol
                Dim ResBuf As ResultBuffer = oBlk.GetXDataForApplication(StackXData)
                Dim i As Integer = 0
                If Not ResBuf Is Nothing Then
                    For Each data As TypedValue In ResBuf
                        If data.TypeCode.ToString.Equals("1000") Then
                            ' Each 1000 value is read as a decimal Int64 handle, so "42"
                            ' resolves to handle 2A. CLng throws on non-numeric text; the
                            ' exception is caught below, making the whole call return False
                            ' with the collection possibly partly filled.
                            Dim id As ObjectId = acDoc.Database.GetObjectId(False, New Handle(CLng((data.Value))), 0)
                            SymbolIDCol.Add(id)
                        End If
                    Next
                    bRet = True
                End If
            End If
            Trans.Commit()

        Catch ex As System.Exception
            Trans.Abort()
            Return False
        Finally
            Trans.Dispose()
        End Try
        Return bRet
    End Function
End Class
End Namespace
