Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Internal
Imports ObvaRia
Imports HyDrawCAD_CommonFunction.COperationEvent
Imports ACApp = Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.Windows
Namespace Global.HyDrawCAD_CommonFunction

Partial Public Class CCommand

    ''' <summary>
    ''' Prompts for the port names and a point, adds a Port block reference inside the chosen
    ''' symbol's own definition, fills in its name attribute, and then realigns the symbol's edge
    ''' lines to the port in world coordinates. Any cancelled prompt exits before a transaction is
    ''' started, so nothing is changed.
    ''' </summary>
    Private Sub InsertPortToSymbol(ByVal SymbolObjID As ObjectId)

        If Not SymbolObjID.IsNull Then
            Dim PortBlockName As String = "Port" ' Specify the block name
            If Objutility Is Nothing Then
                Objutility = New HyDrawCAD2024_Utility.CUtility
            End If
            Dim blockPath As String
            With Objutility
                Dim libraryPath As String = .SymbolLibraryPath
                ' The library file is only read when the drawing has no "Port" definition yet, but
                ' its existence is checked every time, so a missing file blocks insertion even
                ' when the definition is already present.
                blockPath = libraryPath & "\Miscellaneous Symbols\dwg" & "\Port.dwg"

                If Not System.IO.File.Exists(blockPath) Then
                    MsgBox(GetResManagerObject().GetString("PortSymbolNotExistInLibrary"), , GetResManagerObject().GetString("InsertPort"))
                    Exit Sub
                End If
            End With
            Dim PortName2nd As String = String.Empty
            Dim PortName As String
            Dim DotNetDialogCancel As Boolean = False

            Dim PrPortname As PromptStringOptions
            PrPortname = New PromptStringOptions(GetResManagerObject().GetString("PortName"))
            Dim Prpsr As PromptResult = acDoc.Editor.GetString(PrPortname)
            If Prpsr.Status = PromptStatus.OK Then
                PortName = Prpsr.StringResult
                ' The second name is asked for only when the first is not blank; a blank first
                ' name still goes on to the point prompt, with PortName left as typed and
                ' PortName2nd empty.
                If PortName.Trim <> String.Empty Then
                    'add second name
                    PrPortname = New PromptStringOptions(GetResManagerObject().GetString("OtherName"))
                    Prpsr = acDoc.Editor.GetString(PrPortname)
                    If Prpsr.Status = PromptStatus.OK Then
                        PortName2nd = Prpsr.StringResult
                    Else
                        Exit Sub
                    End If

                End If
            Else
                Exit Sub
            End If
            Utils.SetFocusToDwgView()
            Dim Prpr As PromptPointResult = acDoc.Editor.GetPoint(New PromptPointOptions(GetResManagerObject().GetString("SpecifyPortInsertionPoint")))

            If Prpr.Status <> PromptStatus.OK Then
                Exit Sub
            End If
            ' The picked point is in world coordinates; it is converted into the symbol's local
            ' space before the port is placed.
            Dim pt As Point3d = Prpr.Value
            Dim acTrans As Transaction = Nothing
            acTrans = acDoc.Database.TransactionManager.StartTransaction

            ' The lock is taken after the transaction starts, and the Finally block releases it
            ' before disposing the transaction, whether the Try block commits or aborts.
            Dim acDocLock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            Try
                Try

                    'Open symbol model space block table records
                    Dim acBlkTbl As BlockTable
                    acBlkTbl = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)

                    Dim acBlkTblRecSource As BlockTableRecord
                    acBlkTblRecSource = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)


                    Dim blkRecId As ObjectId 'contain new symbol ID in model space
                    Dim blkRec As BlockTableRecord 'contain block definition of port symbol

                    ' Reuses an existing "Port" definition when the drawing has one; otherwise it
                    ' copies the definition from the library drawing and renames it so later calls
                    ' find it here.
                    If acBlkTbl.Has(PortBlockName) Then
                        blkRec = acTrans.GetObject(acBlkTbl(PortBlockName), OpenMode.ForRead)
                        blkRecId = blkRec.Id
                    Else
                        ' Block doesn't exist in the current drawing; add from port library
                        Dim blockDb As Database = New Database(False, True)
                        ' The side database is only a source for Insert and is disposed right
                        ' after the definition has been copied into the current drawing.
                        blockDb.ReadDwgFile(blockPath, FileShare.Read, True, "")

                        'Add the block as a sub-defintion
                        blkRecId = acDoc.Database.Insert(String.Empty, blockDb, True)
                        blockDb.Dispose()

                        'Assign a non-hyperlink name to the block definition
                        blkRec = acTrans.GetObject(blkRecId, OpenMode.ForWrite)
                        blkRec.Name = PortBlockName
                    End If
                    'open symbol get information related to symbol maybe not using info of symbol becouse we are going to replace symbol by port name
                    Dim SymbolblkRef As BlockReference = acTrans.GetObject(SymbolObjID, OpenMode.ForRead)
                    ' The symbol definition is opened for read here; it is upgraded to write
                    ' before the port is appended.
                    Dim SymbolblockDef As BlockTableRecord = acTrans.GetObject(SymbolblkRef.BlockTableRecord, OpenMode.ForRead)
                    ' get angle for attribute rotation
                    Dim Angle As Double = SymbolblkRef.Rotation

                    'Shared symbol definition: make a unique copy for this symbol
                    If SymbolblockDef.GetBlockReferenceIds(True, False).Count > 1 Then
                        Dim SymbolBlk As Database = acDoc.Database.Wblock(SymbolblockDef.ObjectId)
                        Dim blockSymbolID As ObjectId = acDoc.Database.Insert(String.Empty, SymbolBlk, True)
                        SymbolblkRef.UpgradeOpen()
                        SymbolblkRef.BlockTableRecord = blockSymbolID
                        SymbolblockDef = acTrans.GetObject(blockSymbolID, OpenMode.ForWrite)
                        SymbolblockDef.Name = Guid.NewGuid.ToString
                        SymbolBlk.Dispose()
                    End If
                    ' Needed on the unshared path, where the definition was opened for read,
                    ' before AppendEntity can add the port.
                    If Not SymbolblockDef.IsWriteEnabled Then
                        SymbolblockDef.UpgradeOpen()
                    End If
                    ' Add role as "Port" port symbol block in symbol block definition

                    pt = pt.TransformBy(SymbolblkRef.BlockTransform.Inverse())


                    ' pt is now in the symbol's local coordinates, so the port lands at the picked
                    ' spot once the symbol's own transform is applied.
                    Dim SymbolBlkRe As BlockReference = New BlockReference(pt, blkRecId)
                    If ObjsettingsUtility Is Nothing Then
                        ObjsettingsUtility = HyDrawCAD2024_Utility.CUtility.ReadData(acDoc)
                    End If
                    Dim SymScaleFactor As Double = 1
                    'check drawing unit is imperial and symbol is not exploded then matrix should be changed
                    If ObjsettingsUtility.DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.Imperial And SymbolblkRef.ScaleFactors = New Scale3d(1, 1, 1) Then
                        SymScaleFactor = 1 / 25.4 'to milimeter scale factor
                    End If
                    Dim scaleMatrix As Matrix3d = Matrix3d.Scaling(SymScaleFactor, pt)

                    SymbolBlkRe.TransformBy(scaleMatrix)
                    SymbolBlkRe.RecordGraphicsModified(True)
                    SymbolblockDef.AppendEntity(SymbolBlkRe)
                    acTrans.AddNewlyCreatedDBObject(SymbolBlkRe, True)

                    ' Add port name attribute
                    Dim PortNameAttrib As AttributeReference = Nothing
                    ' Reuses the label height of a port already inside this symbol so all labels
                    ' match; 0 means none was found, and the height from the attribute definition
                    ' is kept.
                    Dim PortNameTextHeight As Double = GetExistingPortHeight(SymbolblockDef, acTrans)


                    ' Creates one AttributeReference for each AttributeDefinition in the Port
                    ' definition; the reference must already be in the symbol definition and the
                    ' transaction before attributes can be appended.
                    For Each objID As ObjectId In blkRec
                        Dim ent As Entity = acTrans.GetObject(objID, OpenMode.ForWrite)

                        If TypeOf ent Is AttributeDefinition Then
                            Dim attDef As AttributeDefinition = DirectCast(ent, AttributeDefinition)

                            ' Create a new AttributeReference
                            Dim attRef As New AttributeReference()

                            ' Set the properties from the AttributeDefinition
                            attRef.SetAttributeFromBlock(attDef, SymbolBlkRe.BlockTransform)

                            ' Append the AttributeReference to the BlockReference
                            Dim attRefId As ObjectId = SymbolBlkRe.AttributeCollection.AppendAttribute(attRef)
                            acTrans.AddNewlyCreatedDBObject(attRef, True)

                            ' Must set Rotation here
                            Dim PortNameAtt2Angle As Double = 0
                            ' Only the name attribute gets text, height, rotation and XData; other
                            ' attributes keep their definition defaults.
                            If attRef.Tag.ToUpperInvariant = SymbolPortNameTag Then
                                If PortName2nd.Trim <> String.Empty Then
                                    ' For example, "P1" and "IN" give the label "P1(IN)"; the
                                    ' value 2 is stored in the XData only when a second name is
                                    ' present.
                                    attRef.TextString = PortName & "(" & PortName2nd & ")"
                                    PortNameAtt2Angle = 2 'radian
                                Else
                                    attRef.TextString = PortName
                                End If
                                If PortNameTextHeight > 0 Then
                                    attRef.Height = PortNameTextHeight
                                End If
                                ' The port lives inside the symbol definition, so the symbol's
                                ' rotation is applied on top of it. For example, with the symbol
                                ' at π/2 the label is stored at −π/2 and shows at its original
                                ' angle.
                                attRef.Rotation -= Angle
                                PortNameAttrib = attRef
                                Dim portResBuf As New ResultBuffer
                                ' XData group codes: 1001 is the registered application name, 1000
                                ' a string, and 1040 a real. The separate names and the value are
                                ' kept so the label text does not need to be parsed back.
                                portResBuf.Add(New TypedValue(1001, "DualPortName"))
                                portResBuf.Add(New TypedValue(1000, PortName))
                                portResBuf.Add(New TypedValue(1000, PortName2nd))
                                portResBuf.Add(New TypedValue(1040, PortNameAtt2Angle))
                                ' The application name must be registered in the drawing before
                                ' XData using it can be assigned, so this call comes before the
                                ' assignment.
                                RegisterXData(acTrans, portResBuf)
                                attRef.XData = portResBuf

                            End If
                        End If
                    Next
                    ' Add registered app of the port block to SymbolBlkRe
                    Dim SymbolBlkRe_XD As New ResultBuffer
                    ' Marks the inserted reference under the "PORT" application with an empty
                    ' string.
                    SymbolBlkRe_XD.Add(New TypedValue(1001, SymbolPortBlockName))
                    SymbolBlkRe_XD.Add(New TypedValue(1000, ""))
                    RegisterXData(acTrans, SymbolBlkRe_XD)
                    SymbolBlkRe.UpgradeOpen()
                    SymbolBlkRe.XData = SymbolBlkRe_XD

                    'Code below added 22-12-2020
                    SymbolblockDef.DowngradeOpen()
                    ' Converts pt back to world coordinates, because the realignment routines
                    ' compare it with line endpoints that have been transformed by the symbol's
                    ' BlockTransform.
                    pt = pt.TransformBy(SymbolblkRef.BlockTransform)
                    ' Chooses between the subsystem and the plain-symbol realignment. The last
                    ' argument, False, is passed as IsOpenInEdit.
                    If oSymbolProperty.IsValidSubSystem(SymbolblkRef) = True Then
                        PortPosSubSystem(SymbolblkRef, pt, PortNameAttrib, acTrans, False)
                    Else
                        PortPositionSymbol(SymbolblkRef, pt, PortNameAttrib, acTrans, False)
                    End If
                    'Code above added 22-12-2020
                    If Not SymbolblkRef.IsWriteEnabled Then
                        SymbolblkRef.UpgradeOpen()
                    End If
                    ' Flags the symbol reference so it redraws with the changed definition
                    ' contents.
                    SymbolblkRef.RecordGraphicsModified(True)
                    SymbolblkRef.DowngradeOpen()

                    ' Any exception above is caught and the transaction is aborted, so the block
                    ' import, cloning and port insertion are all undone together, and the error
                    ' message is written to the command line.
                    acTrans.Commit()
                Catch ex As System.Exception
                    acDoc.Editor.WriteMessage(vbLf & ex.Message)
                    acTrans.Abort()
                End Try
            Finally
                acDocLock.Dispose()
                acTrans.Dispose()
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Get existing port name text height
    ''' </summary>
    ''' <param name="symBlkdef"></param>
    ''' <param name="acTrans"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetExistingPortHeight(ByVal symBlkdef As BlockTableRecord, ByVal acTrans As Transaction) As Double
        ' Stays 0 when the definition has no Port reference, or none with a non-blank attribute,
        ' and when an exception occurs.
        Dim PortNameTextHeight As Double
        Try
            Dim portblkenum As BlockTableRecordEnumerator = symBlkdef.GetEnumerator()

            While portblkenum.MoveNext

                ' TryCast skips entities in the definition that are not block references.
                Dim BlkRef As BlockReference = TryCast(acTrans.GetObject(portblkenum.Current, OpenMode.ForRead), BlockReference)

                If Not BlkRef Is Nothing Then
                    Dim BlkrefName As String = ""
                    ' A dynamic block reference usually points at an anonymous definition, so the
                    ' name is read from its dynamic block record instead.
                    If BlkRef.IsDynamicBlock Then
                        Dim BlkMod As BlockTableRecord = acTrans.GetObject(BlkRef.DynamicBlockTableRecord, OpenMode.ForRead)
                        BlkrefName = BlkMod.Name
                    Else
                        BlkrefName = BlkRef.Name
                    End If
                    ' The match on "Port" is case-sensitive.
                    If (BlkrefName.Equals("Port")) Then
                        Dim attRefs As AttributeCollection = BlkRef.AttributeCollection
                        ' Loop through the AttributeReference objects
                        For Each attributeId As ObjectId In attRefs
                            Dim attRef As AttributeReference = acTrans.GetObject(attributeId, OpenMode.ForRead)
                            ' Takes the height of the first non-blank attribute of any tag, not
                            ' only the name tag. Exit Try leaves both loops at once and goes
                            ' straight to the Return.
                            If attRef.TextString.Trim() <> String.Empty Then
                                PortNameTextHeight = attRef.Height
                                Exit Try
                            End If
                        Next
                    End If
                End If
            End While
        Catch ex As System.Exception

        End Try
        Return PortNameTextHeight
    End Function
    ''' <summary>
    ''' Get Existing port in drawing
    ''' </summary>
    ''' <param name="acTrans"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetExistingPortHeight(ByVal acTrans As Transaction) As Double
        Dim PortNameTextHeight As Double
        Try
            Dim acBlkTbl As BlockTable
            acBlkTbl = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)

            '' Open the Block table record Model space for read
            Dim acBlkTblRec As BlockTableRecord
            acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)
            Dim portblkenum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator()

            While portblkenum.MoveNext

                Dim obj As DBObject = acTrans.GetObject(portblkenum.Current, OpenMode.ForRead)
                If (TypeOf (obj) Is BlockReference) Then
                    Dim BlkRef As BlockReference = CType(obj, BlockReference)
                    If Not BlkRef Is Nothing Then
                        Dim BlkrefName As String = ""
                        If BlkRef.IsDynamicBlock Then
                            Dim BlkMod As BlockTableRecord = acTrans.GetObject(BlkRef.DynamicBlockTableRecord, OpenMode.ForRead)
                            BlkrefName = BlkMod.Name
                        Else
                            BlkrefName = BlkRef.Name
                        End If
                        If (BlkrefName.Equals("Port")) Then
                            Dim attRefs As AttributeCollection = BlkRef.AttributeCollection
                            ' Loop through the AttributeReference objects
                            For Each attributeId As ObjectId In attRefs
                                Dim attRef As AttributeReference = acTrans.GetObject(attributeId, OpenMode.ForRead)
                                If attRef.Tag.ToUpperInvariant.Equals(SymbolPortNameTag) Then
                                    If attRef.TextString.Trim() <> String.Empty Then
                                        PortNameTextHeight = attRef.Height
                                        Return PortNameTextHeight
                                    End If
                                End If
                            Next
                        End If
                    End If
                End If
            End While
            Return PortNameTextHeight
        Catch ex As System.Exception
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Finds the symbol's horizontal and vertical lines that pass through the world-space port
    ''' point and temporarily moves them into world coordinates. It then passes them, with all the
    ''' symbol's line IDs, to PortPosExplodedSymbol, and afterwards moves the matched lines back
    ''' into definition space.
    ''' </summary>
    Private Sub PortPositionSymbol(ByVal SymbolblkRef As BlockReference, ByVal PortInsPoint As Point3d, ByVal PortNameAttrib As AttributeReference, ByVal acTrans As Transaction,
                                    ByVal IsOpenInEdit As Boolean)

        Dim SymbolblockDef As BlockTableRecord = acTrans.GetObject(SymbolblkRef.BlockTableRecord, OpenMode.ForRead)
        '
        Dim blkenum As BlockTableRecordEnumerator = SymbolblockDef.GetEnumerator()
        Dim symbolPssObjs As New ObjectIdCollection
        Dim symbolObjs As New ObjectIdCollection

        Dim ent As Entity
        Do While (blkenum.MoveNext)
            ' Opened for write because matching lines are transformed in place inside the shared
            ' definition.
            ent = acTrans.GetObject(blkenum.Current, OpenMode.ForWrite)
            If TypeOf ent Is Line Then
                Dim symLine As Line = ent
                '
                Dim slinePt1 As Point3d = symLine.StartPoint.TransformBy(SymbolblkRef.BlockTransform)
                Dim sLinePt2 As Point3d = symLine.EndPoint.TransformBy(SymbolblkRef.BlockTransform)
                ' Every line is collected here, including diagonal ones that can never match
                ' below.
                symbolObjs.Add(symLine.ObjectId)
                ' A line counts as axis-aligned when its world endpoints differ by less than 0.01
                ' on one axis; lines skewed by more than that on both axes are never matched.
                Dim xDiff As Double = Math.Abs(slinePt1.X - sLinePt2.X)
                Dim yDiff As Double = Math.Abs(slinePt1.Y - sLinePt2.Y)
                If xDiff < 0.01 Then 'parallel to Y
                    ' For example, a world line from (5,0) to (5,10) and a port at (5.004,3.2)
                    ' match: |5−5.004|<0.01, and 3.2 lies between 0 and 10 after rounding to two
                    ' decimals.
                    If CBool(Math.Abs(slinePt1.X - PortInsPoint.X) < 0.01) Then
                        If CBool(Math.Round(PortInsPoint.Y, 2) >= Math.Round(slinePt1.Y, 2) And Math.Round(PortInsPoint.Y, 2) <= Math.Round(sLinePt2.Y, 2)) Then
                            symbolPssObjs.Add(symLine.ObjectId)
                            symLine.TransformBy(SymbolblkRef.BlockTransform)
                        ElseIf CBool(Math.Round(PortInsPoint.Y, 2) <= Math.Round(slinePt1.Y, 2) And Math.Round(PortInsPoint.Y, 2) >= Math.Round(sLinePt2.Y, 2)) Then
                            symbolPssObjs.Add(symLine.ObjectId)
                            symLine.TransformBy(SymbolblkRef.BlockTransform)

                        End If
                    End If
                ElseIf yDiff < 0.01 Then 'parallel to X
                    If CBool(Math.Abs(slinePt1.Y - PortInsPoint.Y) < 0.01) Then
                        If CBool(Math.Round(PortInsPoint.X, 2) >= Math.Round(slinePt1.X, 2) And Math.Round(PortInsPoint.X, 2) <= Math.Round(sLinePt2.X, 2)) Then
                            symbolPssObjs.Add(symLine.ObjectId)
                            symLine.TransformBy(SymbolblkRef.BlockTransform)
                        ElseIf CBool(Math.Round(PortInsPoint.X, 2) <= Math.Round(slinePt1.X, 2) And Math.Round(PortInsPoint.X, 2) >= Math.Round(sLinePt2.X, 2)) Then
                            symbolPssObjs.Add(symLine.ObjectId)
                            symLine.TransformBy(SymbolblkRef.BlockTransform)
                        End If
                    End If
                End If
            End If
        Loop

        'Loop for explode component here ===============================================================================
        PortPosExplodedSymbol(symbolPssObjs, PortInsPoint, PortNameAttrib, acTrans, IsOpenInEdit, symbolObjs, SymbolblkRef)

        ' Cancel transform
        For Each StrID As ObjectId In symbolPssObjs
            Dim symLine As Line = acTrans.GetObject(StrID, OpenMode.ForWrite)
            ' Applies the inverse of the same BlockTransform used in the loop above, so each
            ' matched line returns to its definition-local coordinates after the exploded-symbol
            ' handling.
            symLine.TransformBy(SymbolblkRef.BlockTransform.Inverse)
            symLine.DowngradeOpen()
        Next
    End Sub


End Class
End Namespace
