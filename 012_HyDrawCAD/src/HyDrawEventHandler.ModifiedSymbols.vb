Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Partial Public Class HyDrawEventHandler

    Private Sub CommandEndedModeifiedSymbols(ByVal acTrans As Transaction, oCommandName As String)
        Try


            ' EXPLODE and -BEDIT share the MIRRTEXT restore and the child-handle rebuild. Only
            ' EXPLODE stops here; -BEDIT goes on to process ModifiedSymbols like any other
            ' command.
            If (oCommandName.ToUpperInvariant.Equals("EXPLODE") Or oCommandName.ToUpperInvariant.Equals("-BEDIT")) Then
                ' mirrortext is set to 0 temporarily by utility command in PurgeAndExecuteActionAtStart So resetting the value to intital value
                Core.Application.SetSystemVariable("MIRRTEXT", MirrTextVal)

                ' When nested child elements of block is exploded back to Model+Space, then they become new entities and hence its handles also changes
                ' The previously attached data using XDATA shd be reset properly
                ' the child enities and its parent has to be connected by updating the XDATA handle accordingly
                Dim insObj = New ObvaRia.CInsertSymbol
                ' Exploded children are new entities in NewSymbols, so their parent links in XData
                ' are rewritten here before any symbol is processed.
                insObj.UpdateExplodedChildEntitiesNewHAndleUpdated(NewSymbols)
                insObj = Nothing

                If (oCommandName.ToUpperInvariant.Equals("EXPLODE")) Then Return
            End If

            ' Each modified id is handled in its own Try, so a failure on one entity (for example
            ' a failed cast) skips only that entity and the loop continues.
            For Each oObjectId As ObjectId In ModifiedSymbols
                If oObjectId.IsErased = True Then Continue For
                ' Entities are opened for read. Any method below that writes must upgrade the open
                ' itself.
                Dim oEntity As Entity = CType(acTrans.GetObject(oObjectId, OpenMode.ForRead), Entity)
                Try
                    ' Envelopes are polylines and take the balloon path. Everything else is
                    ' treated as a block reference in the Else branch.
                    If symbProp.IsEnvelope(oEntity) Then
                        Dim polyLine As Polyline = oEntity
                        Dim blockRecID As ObjectId = polyLine.BlockId
                        If blockRecID.IsErased Then
                            Continue For
                        End If
                        ' For these move-type commands the displacement is read before
                        ' ReLocateEnvelopeBalloons runs, and that same matrix then moves the
                        ' design-note icon.
                        If oCommandName.ToUpperInvariant = "MOVE" Or oCommandName.ToUpperInvariant = "GRIP_STRETCH" Or oCommandName.ToUpperInvariant = "DROPGEOM" Then
                            Dim translationMatrix As Matrix3d = symbProp.GetItemIDBalloonDisplacement(acTrans, polyLine)

                            ' Relocate the balloons on move of envelopename
                            symbProp.ReLocateEnvelopeBalloons(acTrans, polyLine)

                            ' Relocate the designnnote icon with the move of child symbol
                            HyDrawCAD_DesignNote.HelperClass.RelocateDesignNoteIcon(acTrans, polyLine, translationMatrix, False, objsettingsutility)
                        Else
                            If Not oCommandName.ToUpperInvariant.Equals("EXPLODE") Then
                                ' For any other command the envelope balloons are redrawn rather
                                ' than moved.
                                symbProp.ReDrawEnvelopeBalloons(acTrans, polyLine, True)
                            End If
                        End If

                    Else
                        ' The implicit conversion fails for any entity that is neither an envelope
                        ' nor a block reference, and the inner Catch then skips it.
                        Dim oBlkRef As BlockReference = oEntity
                        Dim blockrefId As ObjectId = oBlkRef.BlockId
                        If blockrefId.IsErased = True Then
                            Continue For
                        End If
                        ' The connection commands are matched by substring against
                        ' ConnectionCommands, while the other names are compared in upper case.
                        If oCommandName.ToUpperInvariant = "STRETCH" Or oCommandName.ToUpperInvariant = "MOVE" Or oCommandName.ToUpperInvariant = "GRIP_STRETCH" _
                            Or oCommandName.ToUpperInvariant = "COPY" Or oCommandName.ToUpperInvariant = "ALIGNSYMPORTS" _
                            Or oCommandName.ToUpperInvariant = "DROPGEOM" Or ConnectionCommands.Contains(oCommandName) Then

                            ' The modify listener is detached so the repositioning below is not
                            ' reported back through Db_ObjectOpenedForModify. It is not
                            ' re-attached in this method.
                            RemoveHandler oDocument.Database.ObjectOpenedForModify, AddressOf Db_ObjectOpenedForModify
                            ' As object is Open of Copy command We should update the blockrefrence So that new block creation is easy
                            If oCommandName.ToUpperInvariant = "COPY" Then
                                ' On COPY the copy is first given its own block definition, so the
                                ' later balloon and handle updates act on the copy and not on the
                                ' shared original.
                                UpdateBlkRefrence(oBlkRef, acTrans, oCommandName)
                            End If

                            ' The pre-command position and extents are looked up by object id.
                            ' Every displacement and extent test below compares against these
                            ' stored values.
                            Dim intialPosition As Point3d = PreviousBlkRefPosition(oBlkRef.Id)
                            If intialPosition = Point3d.Origin Then
                                PreviousBlkRefPosition.Add(oBlkRef.Id, oBlkRef.Position)
                            End If

                            If previousgeometricExtents(oBlkRef.Id) = New Extents3d() Then
                                previousgeometricExtents.Add(oBlkRef.Id, oBlkRef.GeometryExtentsBestFit())
                            End If

                            ' Terminators are relocated against the stored extents, except when a
                            ' STRETCH or GRIP_STRETCH also created new symbols.
                            If Not (NewSymbols.Count > 0 And (oCommandName.ToUpperInvariant = "GRIP_STRETCH" Or oCommandName.ToUpperInvariant = "STRETCH")) Then
                                ' While loop symbol is advanced in the time of modifying a symbol no need to relocate terminators
                                HyDrawCAD_CommonFunction.CCommand.RelocateTerminatorsInSymbols(oBlkRef, previousgeometricExtents(oBlkRef.Id), _
                                                            objsettingsutility, oDocument, acTrans, symbProp)
                            End If

                            ' Relocate the balloons on move of symbol
                            symbProp.ReLocateSymbolsBalloons(acTrans, oBlkRef)

                            ' Relocate the designnnote icon with the move of child symbol
                            Dim translationMatrix As Matrix3d = New Matrix3d()
                            ' The balloon displacement is the preferred movement of the symbol. It
                            ' is replaced below only when it carries no movement.
                            translationMatrix = symbProp.GetItemIDBalloonDisplacement(acTrans, oBlkRef)
                            ' Identity matrix written element by element: ones at positions 0, 5,
                            ' 10 and 15 of the row-major 4x4 array, meaning no translation.
                            Dim noTranslationMatrix As Matrix3d = New Matrix3d(New Double() _
                                                                            {1.0, 0.0, 0.0, 0.0, 0.0, _
                                                                             1.0, 0.0, 0.0, 0.0, 0.0, _
                                                                             1.0, 0.0, 0.0, 0.0, 0.0, _
                                                                             1.0})
                            ' An all-zero matrix, the other form that counts as "no displacement
                            ' found".
                            Dim newNoTranslationMatrix As Matrix3d = New Matrix3d(New Double(15) {})
                            ' When the balloon displacement is identity or all zeros, the symbol's
                            ' own movement is used instead. For example, a stored position of
                            ' (10,5,0) and a current position of (14,8,0) give a displacement of
                            ' (4,3,0).
                            If translationMatrix = noTranslationMatrix Or translationMatrix = newNoTranslationMatrix Then
                                Dim prevMatrixPoint As Point3d = PreviousBlkRefPosition(oBlkRef.Id)
                                translationMatrix = Matrix3d.Displacement(prevMatrixPoint.GetVectorTo(oBlkRef.Position))
                            End If

                            ' Icon, stack and connection updates run only when the insertion point
                            ' actually changed, so a COPY or STRETCH that left the reference in
                            ' place does nothing here.
                            If PreviousBlkRefPosition(oBlkRef.Id) <> oBlkRef.Position Then
                                If symbProp.IsPortSymbol(oBlkRef) Then
                                    ' A port symbol belongs to an envelope. The whole envelope is
                                    ' regenerated, and the icon is moved with the port flag set to
                                    ' True.
                                    Dim oEnvelopeId As ObjectId = symbProp.GetEnvelopeFromPort(oBlkRef)

                                    ' Regenerate the balloons on move of gauge port
                                    HyDrawCAD_CommonFunction.CCommand.RegenerateEnvelope(oEnvelopeId)
                                    HyDrawCAD_DesignNote.HelperClass.RelocateDesignNoteIcon(acTrans, oBlkRef, translationMatrix, True, objsettingsutility)
                                Else
                                    HyDrawCAD_DesignNote.HelperClass.RelocateDesignNoteIcon(acTrans, oBlkRef, translationMatrix, False, objsettingsutility)
                                    ' Stacked partners are moved per symbol only for commands
                                    ' other than MOVE, DROPGEOM and the connection commands, such
                                    ' as STRETCH, GRIP_STRETCH, COPY or ALIGNSYMPORTS, and only
                                    ' when the symbol is not already recorded as moved.
                                    If (Not AlreadyMovedSymbols.Contains(oObjectId)) And (Not oCommandName.ToUpperInvariant.Equals("DROPGEOM")) And (Not oCommandName.ToUpperInvariant.Equals("MOVE")) And Not ConnectionCommands.Contains(oCommandName) Then
                                        ' An identity displacement would move nothing, so the
                                        ' stack move is skipped in that case.
                                        If Not noTranslationMatrix = translationMatrix Then
                                            ' The buttom-most of the stacked parts will be handled throguh DropGeom Command only for the first time
                                            '  When BlockRefernece moved we should collect all the Symbols blkrefrence which got connected as stack
                                            HyDrawCAD_CommonFunction.CCommand.GripMoveStackedSymbol(acTrans, oBlkRef, translationMatrix)
                                        End If
                                    End If

                                    If AlreadyMovedSymbols.Count = 0 Then
                                        ' Reading StackData also overwrites StackedOption from its
                                        ' 1070 value.
                                        AlreadyMovedSymbols = IsStacked(oBlkRef)
                                    End If

                                    ' Use Drop geom command to move the stack blockrefrence
                                    If (oCommandName.ToUpperInvariant = "DROPGEOM" And Not StackDropGeomeAlreadyMoved) Or (oCommandName.ToUpperInvariant = "MOVE" And Not StackDropGeomeAlreadyMoved) Then
                                        ' Setting the flag first limits the stack move to the
                                        ' first qualifying symbol of the pass. Partners that are
                                        ' themselves in ModifiedSymbols are skipped because the
                                        ' command already moved them.
                                        StackDropGeomeAlreadyMoved = True
                                        For i = 0 To AlreadyMovedSymbols.Count - 1
                                            If Not ModifiedSymbols.Contains(AlreadyMovedSymbols.Item(i)) Then
                                                ' The False argument is passed through unchanged for
                                                ' each partner.
                                                HyDrawCAD_CommonFunction.CCommand.MoveSelectedSymbolPart(AlreadyMovedSymbols.Item(i), translationMatrix, acTrans, False)
                                            End If
                                        Next
                                    End If


                                    ' Connections split on symbol move
                                    ConnectionSplitonMove(acTrans, oBlkRef)
                                End If
                            End If
                            translationMatrix = Nothing
                        Else
                            ' Commands outside the move list only refresh the definition and the
                            ' balloons of the reference.
                            UpdateBlkRefrence(oBlkRef, acTrans, oCommandName)
                        End If
                    End If

                Catch ex As Exception

                End Try
            Next
            ' Both dictionaries are dropped after every pass, so they must be created again before
            ' the next command ends. A Nothing dictionary makes every lookup fail, and the Catch
            ' swallows that failure.
            PreviousBlkRefPosition = Nothing
            previousgeometricExtents = Nothing
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Sub-systems and plain symbols take separate branches. Both clone a referenced definition
    ''' under a new unique name and redraw the balloons, but only when the reference sits in model
    ''' space and the block editor is not open.
    ''' </summary>
    Private Sub UpdateBlkRefrence(ByRef blkRef As BlockReference, ByRef acTrans As Transaction, oCommandName As String)
        If (symbProp.IsValidSubSystem(blkRef)) Then
            Dim blkTblRec As BlockTableRecord = TryCast(acTrans.GetObject(blkRef.BlockTableRecord, OpenMode.ForRead), BlockTableRecord)
            ' Direct references only (first argument True). When the definition is also referenced
            ' by another reference, it is copied out with Wblock and inserted back as a new record,
            ' so this reference stops sharing it with others.
            If (blkTblRec.GetBlockReferenceIds(True, False).Count > 1) Then
                Dim db As Database = oDocument.Database.Wblock(blkTblRec.ObjectId)
                Dim id1 As ObjectId = oDocument.Database.Insert(String.Empty, db, True)
                ' The reference arrives opened for read, so it is upgraded just long enough to
                ' repoint it at the new definition.
                blkRef.UpgradeOpen()
                blkRef.BlockTableRecord = id1
                blkRef.DowngradeOpen()
                blkTblRec = TryCast(acTrans.GetObject(id1, OpenMode.ForWrite), BlockTableRecord)
                ' The inserted record is given a fresh GUID name so it cannot clash with an
                ' existing block name. The side database is disposed once the insert is done.
                blkTblRec.Name = Guid.NewGuid().ToString()
                db.Dispose()
            End If
            ' Sub-system children keep handles to their originals, and these are refreshed after
            ' any re-pointing above.
            UpdateOriginalHandleofEachChild(blkRef)
            ' BlockName here is the owning space of the reference. Balloons are redrawn only for
            ' model-space references while the block editor is closed.
            If (blkRef.BlockName.ToLowerInvariant.Equals("*Model_Space".ToLowerInvariant) And (Not IsOpenINBE())) Then
                symbProp.ReDrawSymbolsBalloons(acTrans, blkRef, False, True)
            End If
        ElseIf (symbProp.IsValidSymbol(blkRef)) Then
            ' Jumping references get neither a cloned definition nor a balloon redraw.
            If (Not symbProp.IsHyDrawJumpingReference(blkRef)) Then
                Dim blkTblRec As BlockTableRecord = TryCast(acTrans.GetObject(blkRef.BlockTableRecord, OpenMode.ForRead), BlockTableRecord)
                If blkTblRec.GetBlockReferenceIds(True, False).Count > 1 Then
                    Dim db As Database = oDocument.Database.Wblock(blkTblRec.ObjectId)
                    Dim id1 As ObjectId = oDocument.Database.Insert(String.Empty, db, True)
                    blkRef.UpgradeOpen()
                    blkRef.BlockTableRecord = id1
                    blkRef.DowngradeOpen()
                    blkTblRec = TryCast(acTrans.GetObject(id1, OpenMode.ForWrite), BlockTableRecord)
                    blkTblRec.Name = Guid.NewGuid().ToString()
                    db.Dispose()
                End If

                ' The command name is stored in upper case on SymbolProperty before the redraw.
                symbProp.CommandInProgress = oCommandName.ToUpperInvariant()
                If (blkRef.BlockName.ToLowerInvariant.Equals("*Model_Space".ToLowerInvariant) And (Not IsOpenINBE())) Then
                    symbProp.ReDrawSymbolsBalloons(acTrans, blkRef, False, False)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Scans the stacked references and takes the 1070 integer from the FlipAndRotate XData of the
    ''' first reference that has any. Only that reference is examined; later ones are ignored. If no
    ''' reference has FlipAndRotate data, the angle stays 0 and StackedOption is unchanged.
    ''' </summary>
    Private Sub GetStackRotation(ByVal acTrans As Transaction)
        Try
            Dim rotationAngle As Integer = 0
            For Each stackobjID As ObjectId In StackedObjectIDs
                If (stackobjID.IsErased) Then
                    Continue For
                End If

                Dim entStack As BlockReference = CType(acTrans.GetObject(stackobjID, OpenMode.ForRead), BlockReference)
                Dim stackData As ResultBuffer = entStack.GetXDataForApplication("FlipAndRotate")
                If Not stackData Is Nothing Then
                    Dim iteratorStack As ResultBufferEnumerator = stackData.GetEnumerator()
                    While (iteratorStack.MoveNext())
                        Dim typVal As TypedValue = iteratorStack.Current
                        If (typVal.TypeCode.ToString().Equals("1070")) Then
                            rotationAngle = CInt(typVal.Value)
                            Exit While
                        End If
                    End While
                    Exit For
                End If
                entStack = Nothing
            Next

            ' An odd rotation value swaps options 1 and 3, and 2 and 4. For example, option 2 with
            ' a value of 3 becomes 4. Even values leave the option unchanged.
            If (StackedOption = 1) And (rotationAngle Mod 2 = 1) Then
                StackedOption = 3
            ElseIf StackedOption = 2 And (rotationAngle Mod 2 = 1) Then
                StackedOption = 4
            ElseIf StackedOption = 3 And (rotationAngle Mod 2 = 1) Then
                StackedOption = 1
            ElseIf (StackedOption = 4) And (rotationAngle Mod 2 = 1) Then
                StackedOption = 2
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns the ids listed in the StackData XData, taken from its 1000 strings converted to
    ''' handles. It also sets StackedOption from the 1070 value as a side effect. A reference
    ''' without StackData yields an empty collection.
    ''' </summary>
    Private Function IsStacked(ByVal oEntity As BlockReference) As ObjectIdCollection
        Dim stackSymbolIDs As New ObjectIdCollection()
        Dim aError As Integer
        Dim stackData As ResultBuffer = oEntity.GetXDataForApplication("StackData")
        If Not stackData Is Nothing Then

            Dim iteratorStack As ResultBufferEnumerator = stackData.GetEnumerator()
            While (iteratorStack.MoveNext())
                Dim typVal As TypedValue = iteratorStack.Current
                If (typVal.TypeCode.ToString().Equals("1000")) Then
                    ' The first argument False means no object id is created for a handle that is
                    ' not found.
                    stackSymbolIDs.Add(oDocument.Database.GetObjectId(False, New Handle(CLng(typVal.Value)), aError))
                ElseIf (typVal.TypeCode.ToString().Equals("1070")) Then
                    StackedOption = CInt(typVal.Value)
                End If
            End While
        End If

        Return stackSymbolIDs
    End Function

    ''' <summary>
    ''' True when the third OrificeDisk XData item (index 2, after the application name and the
    ''' partner handle) equals 0, which is the value written on the symbol side of an orifice link.
    ''' </summary>
    Private Function OrificeDiscParentSymbol(ByVal blkref As BlockReference) As Boolean
        Dim xd = blkref.GetXDataForApplication("OrificeDisk")
        If (xd <> Nothing) Then
            Dim value As String = CStr(xd.AsArray(2).Value)
            If (CDbl(value) = 0) Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' True when the same flag item equals 1, the value written on the disc side of an orifice
    ''' link.
    ''' </summary>
    Private Function ISOrificeDisc(ByVal blkref As BlockReference) As Boolean
        Dim xd = blkref.GetXDataForApplication("OrificeDisk")
        If (xd <> Nothing) Then
            Dim value As String = CStr(xd.AsArray(2).Value)
            If (CDbl(value) = 1) Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' After a copy, finds the copied disc that sits on the connection point of a copied parent
    ''' symbol and points the disc and the symbol at each other's handles.
    ''' </summary>
    Private Sub UpdateHandleofOrificeAndSymbolInCopy(ByVal actrans As Transaction, ByVal SymbolBlkref As BlockReference)
        Try
            If (OrificeDiscParentSymbol(SymbolBlkref)) Then
                Dim objsetting As HyDrawCAD2024_Utility.Settings = objsettingsutility
                Dim defaultlength As Double
                ' The length passed on depends on the drawing unit set in the settings.
                If (objsetting.DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.mm) Then
                    defaultlength = 1.76
                Else
                    defaultlength = 0.08
                End If
                Dim layer As String = String.Empty
                If symbProp Is Nothing Then symbProp = New ObvaRia.SymbolProperty(oDocument)
                Dim isPort As Boolean = symbProp.IsPortSymbol(SymbolBlkref)
                Dim InsOrifice As New BrariRa.InsertOrificeDisk()
                ' The symbol's port status and the length are passed through to find the point on
                ' its connected line.
                Dim pt2 As Point3d = InsOrifice.GetConnectedLineWithAllignment(actrans, oDocument, SymbolBlkref, defaultlength, layer, isPort)
                InsOrifice = Nothing
                Dim objCommFunc As New HyDrawCAD_CommonFunction.CCommand()
                ' Only entities crossing that point are considered, and of those only ones created
                ' by this command.
                Dim objectIdCollection As ObjectIdCollection = objCommFunc.SelectPolygonCrossing(pt2)
                objCommFunc = Nothing
                For Each objectId As ObjectId In objectIdCollection
                    If (NewSymbols.Contains(objectId)) Then
                        Dim objEnt As Entity = CType(actrans.GetObject(objectId, OpenMode.ForRead), Entity)
                        If (TypeOf objEnt Is BlockReference) Then
                            If ISOrificeDisc(objEnt) Then
                                Dim XDataBuffer As New ResultBuffer
                                ' Disc side: application name, the symbol's handle, then flag 1.
                                XDataBuffer.Add(New TypedValue(1001, "OrificeDisk"))
                                XDataBuffer.Add(New TypedValue(1000, SymbolBlkref.Handle.Value))
                                XDataBuffer.Add(New TypedValue(1040, 1))
                                objEnt.UpgradeOpen()
                                ' Assigning XData replaces the entity's OrificeDisk data rather
                                ' than appending to it.
                                objEnt.XData = XDataBuffer
                                XDataBuffer = Nothing
                                XDataBuffer = New ResultBuffer
                                ' Symbol side: application name, the disc's handle, then flag 0.
                                ' This is the flag OrificeDiscParentSymbol tests.
                                XDataBuffer.Add(New TypedValue(1001, "OrificeDisk"))
                                XDataBuffer.Add(New TypedValue(1000, objEnt.ObjectId.Handle.Value))
                                XDataBuffer.Add(New TypedValue(1040, 0))
                                SymbolBlkref.UpgradeOpen()
                                SymbolBlkref.XData = XDataBuffer
                                XDataBuffer = Nothing
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            log("UpdateHandleofOrificeAndSymbolInCopy " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Links a copied terminator to the first newly created symbol whose nested PORT block its
    ''' outline touches, storing both the symbol handle and the port handle.
    ''' </summary>
    Private Sub UpdateHandleofTerminatorAndSymbolInCopy(ByVal actrans As Transaction, ByVal terminatorBlkref As BlockReference, objCommFunc As HyDrawCAD_CommonFunction.CCommand)
        Try
            If symbProp Is Nothing Then symbProp = New ObvaRia.SymbolProperty(oDocument)
            Dim objectIdCollection As ObjectIdCollection = objCommFunc.SelectPolygonCrossing(terminatorBlkref.ObjectId)
            For Each objectId As ObjectId In objectIdCollection
                If (NewSymbols.Contains(objectId)) Then
                    Dim objEnt As Entity = CType(actrans.GetObject(objectId, OpenMode.ForRead), Entity)
                    If (TypeOf objEnt Is BlockReference) Then
                        Dim symbolblkRef As BlockReference = CType(objEnt, BlockReference)
                        ' Walks the entities inside the symbol's definition to find its nested
                        ' port references.
                        Dim btrSymbol As BlockTableRecord = CType(actrans.GetObject(symbolblkRef.BlockTableRecord, OpenMode.ForWrite), BlockTableRecord)
                        Dim blkIterator As BlockTableRecordEnumerator = btrSymbol.GetEnumerator()
                        While (blkIterator.MoveNext())
                            Dim obj As DBObject = actrans.GetObject(blkIterator.Current, OpenMode.ForRead)
                            If TypeOf obj Is BlockReference Then
                                Dim blkRef As BlockReference = CType(obj, BlockReference)
                                Dim strBlockName As String = ""
                                ' For dynamic blocks, the name is read from the dynamic
                                ' definition, because an anonymous definition would not be named
                                ' PORT.
                                If (blkRef.IsDynamicBlock) Then
                                    Dim dynBlkDef As BlockTableRecord = CType(actrans.GetObject(blkRef.DynamicBlockTableRecord, OpenMode.ForRead), BlockTableRecord)
                                    strBlockName = dynBlkDef.Name
                                Else
                                    strBlockName = blkRef.Name
                                End If

                                If (strBlockName.ToUpperInvariant() = "PORT") Then
                                    ' Extents of the nested port are in definition coordinates.
                                    ' They are outlined as a closed rectangle and moved into world
                                    ' space by the symbol's block transform.
                                    Dim maxpt As Point3d = blkRef.GeometricExtents.MaxPoint
                                    Dim minpt As Point3d = blkRef.GeometricExtents.MinPoint
                                    Dim oPolyLine As New Polyline()
                                    oPolyLine.AddVertexAt(0, New Point2d(minpt.X, minpt.Y), 0, 0, 0)
                                    oPolyLine.AddVertexAt(1, New Point2d(maxpt.X, minpt.Y), 0, 0, 0)
                                    oPolyLine.AddVertexAt(2, New Point2d(maxpt.X, maxpt.Y), 0, 0, 0)
                                    oPolyLine.AddVertexAt(3, New Point2d(minpt.X, maxpt.Y), 0, 0, 0)
                                    oPolyLine.AddVertexAt(4, New Point2d(minpt.X, minpt.Y), 0, 0, 0)
                                    oPolyLine.TransformBy(symbolblkRef.BlockTransform)
                                    Dim intTotalPoint As IntPtr = 0
                                    Dim gsMarkVal As IntPtr = 0
                                    Dim tpCollection As New Point3dCollection
                                    ' Any intersection point means the terminator touches this
                                    ' port.
                                    terminatorBlkref.IntersectWith(oPolyLine, Intersect.OnBothOperands, tpCollection, intTotalPoint, gsMarkVal)
                                    If tpCollection.Count > 0 Then
                                        terminatorBlkref.UpgradeOpen()
                                        ' The terminator is upgraded for write before the handles
                                        ' are attached. The method then exits, so only the first
                                        ' matching port is linked.
                                        objCommFunc.AddXdataToTerminator(actrans, terminatorBlkref, objectId.Handle.Value, blkRef.Handle.Value)
                                        objCommFunc = Nothing
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End While
                    End If
                End If
            Next
            If (objCommFunc IsNot Nothing) Then
                objCommFunc = Nothing
            End If
        Catch ex As Exception
            log("UpdateHandleofTerminatorAndSymbolInCopy " & ex.Message)
        End Try
    End Sub
End Class
