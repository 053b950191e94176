Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Internal
Imports Autodesk.AutoCAD.Runtime
Imports HyDrawCAD2024_Utility
Imports ObvaRia
Imports HyDrawSystem.Constants
Imports HyDrawSystem.Utilities
Imports Vestris.ResourceLocalization
Namespace Global.HyDrawCAD_CommonFunction
Partial Public Class CCommand
    ''' <summary>
    ''' Finds the first polyline in the symbol's block definition that carries envelope xdata and
    ''' turns each of its edges into a temporary Line in that definition. Only edges that are
    ''' vertical or horizontal in world space and pass through the port point are collected. The
    ''' collected lines and the temporary ones go to PortPosExplodedSymbol, and every temporary line
    ''' is erased afterwards.
    ''' </summary>
    Private Sub PortPosSubSystem(SymbolblkRef As BlockReference, PortInsPoint As Point3d,
                                 PortNameAttrib As AttributeReference, acTrans As Transaction,
                                 IsOpenForEdit As Boolean)
        Dim nestedBlkTableRec As BlockTableRecord = acTrans.GetObject(SymbolblkRef.BlockTableRecord, OpenMode.ForWrite)
        Dim nestedBlkTableRecEnum As BlockTableRecordEnumerator = nestedBlkTableRec.GetEnumerator
        ' Holds the envelope edges that contain the port point; these lines are moved into world
        ' coordinates before they are handed on.
        Dim oIdObjColl As New ObjectIdCollection
        ' Holds every temporary edge line so the Finally block can erase them all from the block
        ' definition, whether or not a match was found.
        Dim oEraseIdCol As New ObjectIdCollection
        Dim oLineEnvelope As Line
        Dim StartPnt As Point3d = New Point3d
        Dim EndPnt As Point3d = New Point3d
        Dim oentity As Entity
        Dim oPolyline As Polyline
        Dim oResbuf As ResultBuffer
        Try
            Do While nestedBlkTableRecEnum.MoveNext

                oentity = acTrans.GetObject(nestedBlkTableRecEnum.Current, OpenMode.ForWrite)
                If TypeOf oentity Is Polyline Then
                    oPolyline = oentity
                    oResbuf = oPolyline.GetXDataForApplication(EnvelopeXdataAppName)
                    If Not oResbuf Is Nothing Then
                        ' The last vertex is paired with vertex 0, so the envelope is always
                        ' treated as closed: four vertices give the edges 0-1, 1-2, 2-3 and 3-0.
                        For i As Integer = 0 To oPolyline.NumberOfVertices - 1

                            If oPolyline.NumberOfVertices > i + 1 Then
                                oLineEnvelope = New Line(oPolyline.GetPoint3dAt(i), oPolyline.GetPoint3dAt(i + 1))
                                nestedBlkTableRec.AppendEntity(oLineEnvelope)
                                acTrans.AddNewlyCreatedDBObject(oLineEnvelope, True)
                                oEraseIdCol.Add(oLineEnvelope.ObjectId)
                                oLineEnvelope.UpgradeOpen()
                            Else
                                oLineEnvelope = New Line(oPolyline.GetPoint3dAt(i), oPolyline.GetPoint3dAt(0))
                                nestedBlkTableRec.AppendEntity(oLineEnvelope)
                                acTrans.AddNewlyCreatedDBObject(oLineEnvelope, True)
                                oEraseIdCol.Add(oLineEnvelope.ObjectId)
                                oLineEnvelope.UpgradeOpen()
                            End If

                            ' These are world-space copies used only for testing; the line itself
                            ' stays in block coordinates unless it matches.
                            StartPnt = oLineEnvelope.StartPoint.TransformBy(SymbolblkRef.BlockTransform)
                            EndPnt = oLineEnvelope.EndPoint.TransformBy(SymbolblkRef.BlockTransform)

                            ' An edge counts as vertical when its end X values differ by less than
                            ' 0.01. Sloped edges fall through both branches and never match.
                            If Math.Abs(StartPnt.X - EndPnt.X) < 0.01 Then
                                If Math.Abs(StartPnt.X - PortInsPoint.X) < 0.01 Then
                                    ' The two branches cover an edge drawn in either direction.
                                    ' For example, with start (5,0), end (5,10) and port
                                    ' (5,3.456), the Y values round to 3.46, which lies between 0
                                    ' and 10, so the edge matches.
                                    If Math.Round(PortInsPoint.Y, 2) >= Math.Round(StartPnt.Y, 2) And Math.Round(PortInsPoint.Y, 2) <= Math.Round(EndPnt.Y, 2) Then
                                        oIdObjColl.Add(oLineEnvelope.ObjectId)
                                        ' Only a matched line is moved into world coordinates, so
                                        ' PortPosExplodedSymbol can compare it directly with the
                                        ' world-space port point.
                                        oLineEnvelope.TransformBy(SymbolblkRef.BlockTransform)
                                    ElseIf Math.Round(PortInsPoint.Y, 2) <= Math.Round(StartPnt.Y, 2) And Math.Round(PortInsPoint.Y, 2) >= Math.Round(EndPnt.Y, 2) Then
                                        oIdObjColl.Add(oLineEnvelope.ObjectId)
                                        oLineEnvelope.TransformBy(SymbolblkRef.BlockTransform)
                                    End If
                                End If
                            ElseIf Math.Abs(StartPnt.Y - EndPnt.Y) < 0.01 Then
                                If Math.Abs(StartPnt.Y - PortInsPoint.Y) < 0.01 Then
                                    If Math.Round(PortInsPoint.X, 2) >= Math.Round(StartPnt.X, 2) And Math.Round(PortInsPoint.X, 2) <= Math.Round(EndPnt.X, 2) Then
                                        oIdObjColl.Add(oLineEnvelope.ObjectId)
                                        oLineEnvelope.TransformBy(SymbolblkRef.BlockTransform)
                                    ElseIf Math.Round(PortInsPoint.X, 2) <= Math.Round(StartPnt.X, 2) And Math.Round(PortInsPoint.X, 2) >= Math.Round(EndPnt.X, 2) Then
                                        oIdObjColl.Add(oLineEnvelope.ObjectId)
                                        oLineEnvelope.TransformBy(SymbolblkRef.BlockTransform)
                                    End If
                                End If
                            End If

                        Next
                        ' Only the first polyline with envelope xdata is used; any later envelopes
                        ' in the same definition are ignored.
                        Exit Do
                    End If
                End If
            Loop

            ' This call must come before the Finally block, because the lines it receives are
            ' erased there.
            PortPosExplodedSymbol(oIdObjColl, PortInsPoint, PortNameAttrib, acTrans, IsOpenForEdit, oEraseIdCol, SymbolblkRef)
        Catch ex As Exception

        Finally
            ' Erasing here keeps the symbol's block definition free of the temporary edge lines on
            ' every path, including when an exception is thrown.
            For Each objId As ObjectId In oEraseIdCol
                Dim acLine As Line = acTrans.GetObject(objId, OpenMode.ForWrite)
                acLine.Erase()
            Next

        End Try

    End Sub
    ''' <summary>
    ''' Finds the first Line in the symbol definition that has an end within 0.1 of the port point.
    ''' It moves that line into world space for the duration of the method, places the name label
    ''' beside it, and then moves it back.
    ''' </summary>
    Private Sub PortPosSymbol(SymbolblkRef As BlockReference, PortInsPoint As Point3d,
                                 PortNameAttrib As AttributeReference, acTrans As Transaction)
        Dim oLine As Line = Nothing
        Dim nestedBlkTableRec As BlockTableRecord = acTrans.GetObject(SymbolblkRef.BlockTableRecord, OpenMode.ForRead)
        Dim nestedBlkTableRecEnum As BlockTableRecordEnumerator = nestedBlkTableRec.GetEnumerator
        Dim oentity As Entity
        Do While nestedBlkTableRecEnum.MoveNext

            oentity = acTrans.GetObject(nestedBlkTableRecEnum.Current, OpenMode.ForWrite)
            If TypeOf oentity Is Line Then
                Dim oline1 As Line = oentity
                ' Both ends are compared in world space after applying the block transform, with a
                ' tolerance of 0.1.
                If PortInsPoint.DistanceTo(oline1.StartPoint.TransformBy(SymbolblkRef.BlockTransform)) < 0.1 Or PortInsPoint.DistanceTo(oline1.EndPoint.TransformBy(SymbolblkRef.BlockTransform)) < 0.1 Then
                    oLine = oline1
                    Exit Do
                End If
            End If

        Loop

        ' This edits the entity inside the block definition. The inverse transform at the end of
        ' the method restores it, so the two calls must stay paired.
        If oLine IsNot Nothing Then oLine.TransformBy(SymbolblkRef.BlockTransform)
        If PortNameAttrib IsNot Nothing Then
            ' The alignment is refreshed so that GeometricExtents reflects the current text before
            ' it is measured.
            PortNameAttrib.AdjustAlignment(acDoc.Database)
            Dim textExt As Extents3d = PortNameAttrib.GeometricExtents
            Dim DistDisplace As Double = 0.75
            ' This is the default target for the label's lower-left extents corner: 0.75 right of
            ' and 0.75 above the port point.
            Dim InsPoint As Point3d = New Point3d(PortInsPoint.X + DistDisplace, PortInsPoint.Y + DistDisplace, 0)
            If Not oLine Is Nothing Then
                Dim PortInsOnLineStart As Boolean = False
                ' A port point that matched within 0.1 but lies within 0.01 of neither end keeps
                ' the value False, and is then handled as if it sat on the end point.
                If PortInsPoint.DistanceTo(oLine.StartPoint) < 0.01 Then
                    PortInsOnLineStart = True
                ElseIf PortInsPoint.DistanceTo(oLine.EndPoint) < 0.01 Then
                    PortInsOnLineStart = False
                End If
                ' This branch handles a horizontal line. DisplaceXPos is True when the line runs
                ' in +X from the port end, and then the label goes up and to the right of the
                ' port.
                If Math.Abs(oLine.EndPoint.Y - oLine.StartPoint.Y) < 0.01 Then
                    Dim DisplaceXPos As Boolean = True
                    If PortInsOnLineStart Then
                        If oLine.EndPoint.X > oLine.StartPoint.X Then
                            DisplaceXPos = True
                        Else
                            DisplaceXPos = False
                        End If
                    Else
                        If oLine.StartPoint.X > oLine.EndPoint.X Then
                            DisplaceXPos = True
                        Else
                            DisplaceXPos = False
                        End If
                    End If
                    If DisplaceXPos Then
                        ' Moving the alignment point by the vector from the extents' minimum
                        ' corner to InsPoint puts that corner on InsPoint. For example, a minimum
                        ' corner at (10,10) and InsPoint at (12.75,5.75) give a shift of
                        ' (2.75,-4.25).
                        PortNameAttrib.AlignmentPoint = PortNameAttrib.AlignmentPoint.TransformBy(Matrix3d.Displacement(textExt.MinPoint.GetVectorTo(InsPoint)))
                    Else
                        ' The text width is subtracted so that the label's right edge ends 0.75 to
                        ' the left of the port.
                        InsPoint = New Point3d(PortInsPoint.X - DistDisplace - (textExt.MaxPoint.X - textExt.MinPoint.X), PortInsPoint.Y + DistDisplace, 0)
                        PortNameAttrib.AlignmentPoint = PortNameAttrib.AlignmentPoint.TransformBy(Matrix3d.Displacement(textExt.MinPoint.GetVectorTo(InsPoint)))
                    End If
                Else
                    ' Any line that is not horizontal is handled here. DisplaceYPos is True when
                    ' the line runs downward from the port end.
                    Dim DisplaceYPos As Boolean = True
                    If PortInsOnLineStart Then
                        If oLine.StartPoint.Y > oLine.EndPoint.Y Then
                            DisplaceYPos = True
                        Else
                            DisplaceYPos = False
                        End If
                    Else
                        If oLine.EndPoint.Y > oLine.StartPoint.Y Then
                            DisplaceYPos = True
                        Else
                            DisplaceYPos = False
                        End If
                    End If
                    If DisplaceYPos Then
                        ' The label is placed below and to the left, so its upper-right corner
                        ' sits 0.75 left of and 0.75 below the port point.
                        InsPoint = New Point3d(PortInsPoint.X - DistDisplace - (textExt.MaxPoint.X - textExt.MinPoint.X), PortInsPoint.Y - DistDisplace - (textExt.MaxPoint.Y - textExt.MinPoint.Y), 0)
                        PortNameAttrib.AlignmentPoint = PortNameAttrib.AlignmentPoint.TransformBy(Matrix3d.Displacement(textExt.MinPoint.GetVectorTo(InsPoint)))
                    Else
                        ' The label is placed above and to the left, with its right edge 0.75 left
                        ' of the port.
                        InsPoint = New Point3d(PortInsPoint.X - DistDisplace - (textExt.MaxPoint.X - textExt.MinPoint.X), PortInsPoint.Y + DistDisplace, 0)
                        PortNameAttrib.AlignmentPoint = PortNameAttrib.AlignmentPoint.TransformBy(Matrix3d.Displacement(textExt.MinPoint.GetVectorTo(InsPoint)))
                    End If
                End If
            End If
        End If
        ' This restores the block definition line to its original block coordinates.
        If oLine IsNot Nothing Then oLine.TransformBy(SymbolblkRef.BlockTransform.Inverse)
    End Sub
    ''' <summary>
    ''' Registers the AutoCAD command "Port", which runs the port insertion workflow.
    ''' </summary>
    <CommandMethod("Port")>
    Sub test()
        InsertPortInEdit()
    End Sub

    ''' <summary>
    ''' The workflow prompts for the names, then the insertion point, then gets or imports the Port
    ''' block definition. It inserts a scaled reference, fills and tags the name attribute, tags the
    ''' reference, and positions the label against nearby geometry, all in one transaction.
    ''' </summary>
    Public Sub InsertPortInEdit()
        Dim portname1 As String = String.Empty
        Dim PortName As String = String.Empty
        Dim PortBlkName = "Port"
        If Objutility Is Nothing Then Objutility = New CUtility
        With Objutility
            Dim PortPath As String = .SymbolLibraryPath & "\Miscellaneous Symbols\dwg\Port.dwg"
        ' The settings are read once and cached in the field; the drawing unit and display text
        ' size come from them.
        If ObjsettingsUtility Is Nothing Then ObjsettingsUtility = CUtility.ReadData(acDoc)
        With ObjsettingsUtility
            Dim unit As EnumUnitType = .DrawingUnit
            If Not File.Exists(PortPath) Then
                MsgBox(GetResManagerObject().GetString("PortSymbolNotExistInLibrary"), MsgBoxStyle.OkOnly, GetResManagerObject().GetString("InsertPort"))
            Else
            Dim Options As New PromptStringOptions(GetResManagerObject().GetString("PortName"))
                Dim Result As PromptResult = acDoc.Editor.GetString(Options)
                If Result.Status <> PromptStatus.OK Then
                    Exit Sub
                Else
                    PortName = Result.StringResult
                    ' The second-name prompt is shown only when a port name was entered. An empty
                    ' port name still goes on to insertion, with no second name.
                    If PortName <> String.Empty Then
                        Dim Options1 As New PromptStringOptions(GetResManagerObject().GetString("OtherName"))
                        Dim Result1 As PromptResult = acDoc.Editor.GetString(Options1)
                        If Result1.Status <> PromptStatus.OK Then
                            Exit Sub
                        Else
                            portname1 = Result1.StringResult
                        End If
                    End If
                End If
            Dim SwitchFlag As Boolean = False
            Utils.SetFocusToDwgView()
            Dim returnPromptPnt As PromptPointResult = acDoc.Editor.GetPoint(New PromptPointOptions(GetResManagerObject().GetString("SpecifyPortInsertionPoint")))
            If Not returnPromptPnt.Status = PromptStatus.OK Then
                Exit Sub
            End If
            Dim InsertionPoint As Point3d = returnPromptPnt.Value
            Utils.PostCommandPrompt()
            ' The transaction is started before the document lock is taken. The Finally block
            ' releases the lock and then disposes the transaction.
            Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction

            Dim acDocLock As DocumentLock = acDoc.LockDocument
            Try
                Dim acBlkTbl As BlockTable = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
                Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                Dim blkId As ObjectId
                Dim oblockTableRec As BlockTableRecord
                Dim BlkScaleDivisor As Double
                Dim resiveBlk As BlockReference
                Dim AttribDef As AttributeDefinition
                Dim AttribRef As AttributeReference
                Dim oAttribRef As AttributeReference = Nothing
                Dim oLine As Line = Nothing
                ' An existing "Port" definition is reused, so the library file is read only the
                ' first time a port is inserted into the drawing.
                If acBlkTbl.Has(PortBlkName) Then
                    oblockTableRec = acTrans.GetObject(acBlkTbl(PortBlkName), OpenMode.ForRead)
                    blkId = oblockTableRec.Id
                Else
                    ' The library drawing is read into a side database with no document. Inserting
                    ' it with an empty name creates a new block definition, which is then renamed
                    ' to "Port".
                    Using oExternalDb As New Database(False, True)
                        oExternalDb.ReadDwgFile(PortPath, FileShare.Read, True, "")
                        blkId = acDoc.Database.Insert(String.Empty, oExternalDb, True)
                    End Using
                    oblockTableRec = acTrans.GetObject(blkId, OpenMode.ForWrite)
                    oblockTableRec.Name = PortBlkName
                End If
                ' A height of 0 from GetExistingPortHeight falls back to the settings' display
                ' text size. The value is used only as the name attribute's height.
                BlkScaleDivisor = GetExistingPortHeight(acTrans)
                If BlkScaleDivisor = 0 Then
                    BlkScaleDivisor = .DisplayTextSize
                End If

                resiveBlk = New BlockReference(InsertionPoint, blkId)
                Dim FactorSF As Double = 1
                If unit = EnumUnitType.Imperial Then
                    ' The library's port is drawn in millimetres: in inch drawings the reference is
                    ' scaled uniformly to about 0.0394 of its library size; in metric ones it stays at 1.
                    FactorSF = 0.03937007874015748
                End If
                resiveBlk.ScaleFactors = New Scale3d(FactorSF)
                acBlkTblRec.AppendEntity(resiveBlk)
                acTrans.AddNewlyCreatedDBObject(resiveBlk, True)
                AttribRef = Nothing
                AttribDef = Nothing
                Dim bte As BlockTableRecordEnumerator = oblockTableRec.GetEnumerator
                Do While bte.MoveNext

                    Dim entity As Entity = acTrans.GetObject(bte.Current, OpenMode.ForWrite)
                    If TypeOf entity Is AttributeDefinition Then
                        AttribDef = entity
                        AttribRef = New AttributeReference
                        ' Each attribute definition gets a reference placed with the block's
                        ' transform. Only the one tagged PORT_NAME, compared case-insensitively,
                        ' receives the entered text; the others keep what SetAttributeFromBlock
                        ' gives them.
                        AttribRef.SetAttributeFromBlock(AttribDef, resiveBlk.BlockTransform)
                        Dim objId As ObjectId = resiveBlk.AttributeCollection.AppendAttribute(AttribRef)
                        acTrans.AddNewlyCreatedDBObject(AttribRef, True)
                        If AttribRef.Tag.ToUpperInvariant = SymbolPortNameTag Then
                            oAttribRef = AttribRef
                            AttribDef.UpgradeOpen()
                            Dim PortIdentifier As Double = 0
                            If portname1.Trim <> String.Empty Then
                                ' With both names, "A" and "B" produce the text "A(B)" and
                                ' identifier 2; otherwise the text is the port name alone and the
                                ' identifier stays 0.
                                AttribRef.TextString = PortName & "(" & portname1 & ")"
                                PortIdentifier = 2
                            Else
                                AttribRef.TextString = PortName
                            End If

                            AttribRef.Height = BlkScaleDivisor

                            ' Code 1001 names the xdata application, 1000 entries are strings and
                            ' 1040 is a real number. Readers of this xdata find the port name, the
                            ' second name and the identifier in that order.
                            Dim Resbuf As New ResultBuffer
                            Resbuf.Add(New TypedValue(1001, "DualPortName"))
                            Resbuf.Add(New TypedValue(1000, PortName))
                            Resbuf.Add(New TypedValue(1000, portname1))
                            Resbuf.Add(New TypedValue(1040, PortIdentifier))
                            ' The application name must be in the RegApp table before XData is
                            ' assigned, or AutoCAD rejects the buffer.
                            RegisterXData(acTrans, Resbuf)
                            AttribRef.XData = Resbuf
                        End If
                    End If
                Loop
                ' This tags the reference itself under the PORT application with an empty string.
                Dim resbuf1 As New ResultBuffer
                resbuf1.Add(New TypedValue(1001, SymbolPortBlockName))
                resbuf1.Add(New TypedValue(1000, ""))
                RegisterXData(acTrans, resbuf1)
                resiveBlk.UpgradeOpen()
                resiveBlk.XData = resbuf1
                Dim objIdCol As ObjectIdCollection = SelectPolygonCrossing(InsertionPoint)
                ' oAttribRef is still Nothing if the block has no PORT_NAME attribute, and that
                ' Nothing is passed on to the positioning code.
                PortNamePos(acTrans, objIdCol, InsertionPoint, oAttribRef)
                acTrans.Commit()
                acDoc.Editor.Regen()
            Catch ex As Exception
                ' Any failure rolls back the whole insertion, including a block definition
                ' imported from the library.
                acTrans.Abort()
                MsgBox(ex.Message, MsgBoxStyle.OkOnly, GetResManagerObject().GetString("InsertPort"))
            Finally
                acDocLock.Dispose()
                acTrans.Dispose()
            End Try

        End If
        End With
        End With
    End Sub

    ''' <summary>
    ''' The first TypedValue in the buffer must be the 1001 application name. A RegApp record is
    ''' added only when that name is not yet registered, so repeated calls with the same name are
    ''' harmless.
    ''' </summary>
    Private Sub RegisterXData(acTrans As Transaction, oResbuffer As ResultBuffer)
        Dim pApp As RegAppTable = acDoc.Database.RegAppTableId.GetObject(OpenMode.ForWrite)
        If pApp.Has(oResbuffer.AsArray()(0).Value) = False Then
            Dim Regapptblrec As New RegAppTableRecord
            Regapptblrec.Name = oResbuffer.AsArray()(0).Value
            pApp.Add(Regapptblrec)
            acTrans.AddNewlyCreatedDBObject(Regapptblrec, True)
        End If
    End Sub

    ''' <summary>
    ''' Sorts the entities selected around the port point. Subsystem blocks are tested before plain
    ''' symbols, so a block that passes both tests is handled as a subsystem. Each matching block is
    ''' processed in turn with the same attribute, and loose Lines are collected.
    ''' </summary>
    Private Sub PortNamePos(acTrans As Transaction, objIdCol As ObjectIdCollection, PortInsPoint As Point3d, Attrib As AttributeReference)
        Dim oObjidCol As New ObjectIdCollection
        Dim SymbolCreated As Boolean = False
        For Each Objid As ObjectId In objIdCol
            Dim oEnt As Entity = acTrans.GetObject(Objid, OpenMode.ForRead)
            If TypeOf oEnt Is BlockReference Then
                If oSymbolProperty.IsValidSubSystem(oEnt) Then
                    Dim SymbolblkRef As BlockReference = oEnt
                    PortPosSubSystem(SymbolblkRef, PortInsPoint, Attrib, acTrans, True)
                    SymbolCreated = True
                ElseIf oSymbolProperty.IsValidSymbol(oEnt) Then
                    Dim SymbolblkRef As BlockReference = oEnt
                    PortPositionSymbol(SymbolblkRef, PortInsPoint, Attrib, acTrans, True)
                    SymbolCreated = True
                End If
            ElseIf TypeOf oEnt Is Line Then
                ' Lines are kept only for the fallback below; they are ignored once any symbol
                ' block has been handled.
                oObjidCol.Add(Objid)
            End If
        Next
        If SymbolCreated = False Then
            ' No envelope or symbol block was found, so the label is placed against the selected
            ' loose lines. There are no temporary lines to erase and no block reference to pass.
            PortPosExplodedSymbol(oObjidCol, PortInsPoint, Attrib, acTrans, True, Nothing, Nothing)
        End If

    End Sub
End Class
End Namespace
