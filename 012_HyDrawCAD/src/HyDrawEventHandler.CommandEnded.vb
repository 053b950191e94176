Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports GarreNix.AutoStack
Imports HyDrawCAD_CommonFunction

Partial Public Class HyDrawEventHandler
	''' <summary>
	''' Membership in these lists is tested with String.Contains against the whole text, so the
	''' command name only has to occur somewhere inside it and separators and spacing do not affect
	''' the test.
	''' </summary>
	Private Const AlignCommandstoHandle As String = "LEFTALIGN,BOTTOM,MIDDLE,CENTRE,RIGHTALIGN,TOP,X-AXIS,Y-AXIS"
	Private Const CommandstoHandle As String = "-BEDIT, EXPLODE, COPY, ERASE, PASTECLIP, EATTEDIT, MOVE, GRIP_STRETCH, OFFSET, MIRROR,ALIGNSYMPORTS,DROPGEOM"
	Private Const LibraryCommands As String = "LIBRARYEXPLORER"
	'To exclude the commands which are running slow due to below code
	Private Const CommandsToExcludeForSlowness As String = "_REFEDIT|UPDATEPROPS|REFRESHPROPS|ADDNEWDISPPROPS|SHOWHIDEPROPS|_REFCLOSE|PURGEPROPS|AUDIT"
	Private Const ConnectionCommands As String = "PRESLINE|RESERVOIRLINE|DRAINLINE|SUCTLINE|CONTROLLINE|WORKINGLINE|CUSTLINE1|CUSTLINE2|CUSTLINE3|CUSTLINE4|CUSTLINE5"

	''' <summary>
	''' If nested blocks are still queued, the block editor is reopened on that list and the editor
	''' type is set again; otherwise editing is over and the drawing's grid, linetype scale,
	''' extension data and property manager are restored.
	''' </summary>
	Private Sub CommandEndedBClose()
		Try
			Dim strNestedBlockName As String = ""
			Dim strNestedBlockList As String = PublicModule.UpdateNestedBlockListXData(oDocument, False)
			If strNestedBlockList <> "" Then
				' The flag set next tells CommandEndedBEdit that this -BEDIT was sent by the
				' add-in, not typed by the user.
				SendCommand("_-bedit " & strNestedBlockList)
				SetEditUserDataInDoc(oDocument, True)
				Dim EditTypeName As String = ""
				Dim strBlockName As String = ""
				Dim EditorMode As PublicModule.EditMode = PublicModule.ReadEditModeFromXData(EditTypeName, strBlockName)
				' Editing a master keeps the library editor; any other mode falls back to the
				' symbol editor.
				If EditorMode = EditMode.IsEditMaster Then
					PublicModule.UpdateEditTypeInXData(oDocument, PublicModule.EditorType.IsLibraryEditor)
				Else
					PublicModule.UpdateEditTypeInXData(oDocument, PublicModule.EditorType.IsSymbolEditor)
				End If
			Else
				Dim EditTypeName As String = ""
				Dim EditorMode As PublicModule.EditMode = PublicModule.ReadEditModeFromXData(EditTypeName, strNestedBlockName)

				' Only symbol editing clears attributes that were deleted during the edit, using
				' the block named in the XData.
				If EditorMode = EditMode.IsEditSymbol Then

					Dim btr As BlockReference = GetBlockReferenceByName(strNestedBlockName)
					RemoveDeletedAttributes(btr)
				End If
				PublicModule.SetgridSpacingAndLTSToDefault(oDocument, objsettingsutility)
				DeleteExtensionData(oDocument)
				ShowHidePropManagerAndIsoAfterEdit(oDocument, True, objsettingsutility.ISOElementLoadAtStartup)
			End If
		Catch ex As Exception
			log("command ended bclose " & ex.Message)
		End Try
	End Sub
	''' <summary>
	''' Runs after every -BEDIT: if the XData shows an edit mode, it hides the authoring palette,
	''' decides which editor is active, rescales when needed, places the insertion pointer and
	''' zooms.
	''' </summary>
	Private Sub CommandEndedBEdit()
		Try
			Dim editorType As PublicModule.EditorType = PublicModule.EditorType.None
			Dim strEditTypeName As String = ""
			Dim EditorMode As PublicModule.EditMode = ReadEditModeAndTypeFromXData(editorType, strEditTypeName)

			If EditorMode <> EditMode.None Then
				Autodesk.AutoCAD.Internal.AcAeUtilities.ShowAuthorPalette(False)
				PublicModule.UpdateNestedBlockListXData(oDocument, True)

				Dim SentInternally As Boolean = GetEditUserDataInDoc(oDocument)
				' A -BEDIT that was not flagged as internal was typed by the user, so the session
				' is recorded as a plain block editor.
				If SentInternally = False Then
					PublicModule.UpdateEditTypeInXData(oDocument, PublicModule.EditorType.IsBlockEditor)
					editorType = PublicModule.EditorType.IsBlockEditor
				Else
					' VB's And binds tighter than Or, so this reads (symbol edit And not block
					' editor) Or (master edit And symbol editor); for example, a master edit in
					' the library editor does not rescale.
					If EditorMode = EditMode.IsEditSymbol And editorType <> PublicModule.EditorType.IsBlockEditor Or EditorMode = EditMode.IsEditMaster And editorType = PublicModule.EditorType.IsSymbolEditor Then
						Dim dScale As Double = CCommand.GetSybmolRefScaleForEdit(oDocument, False)
						PublicModule.ScaleAllEntites(oDocument, dScale, True, objsettingsutility)
					End If
				End If
				If EditorMode <> EditMode.None Then
					If editorType = PublicModule.EditorType.IsSymbolEditor Then
						CCommand.InsertPointerAtInsertionPoint(False, strEditTypeName)
					ElseIf editorType = PublicModule.EditorType.IsLibraryEditor Then
						CCommand.InsertPointerAtInsertionPoint(True, strEditTypeName)
					End If
					SendZoomCommandForEditor(EditorMode, objsettingsutility.DrawingUnit)

				End If
				' Resetting the flag here means the next -BEDIT counts as user-typed unless
				' CommandEndedBClose or EDITSYMBOL sets it again.
				SetEditUserDataInDoc(oDocument, False)
				ShowHidePropManagerAndIsoOnEdit(strEditTypeName, True)
				If EditorMode = EditMode.IsEditMaster Then
					' Only master editing sets the grid to 0.5 and keeps the drawing's current
					' LTSCALE.
					PublicModule.SetgridSpacingAndLTS(oDocument, 0.5, oDocument.Database.Ltscale, 0.5, strEditTypeName, False, objsettingsutility)
				End If
			End If

			' The window is shown after every -BEDIT, in edit mode or not, and even when a step
			' above fails before the catch.
			oDocument.Window.Visible = True
		Catch ex As Exception
			log("command ended bedit " & ex.Message)
		End Try
	End Sub
	''' <summary>
	''' Activates the first open document that carries the "PrevDoc" marker, then removes the marker
	''' so the switch happens once, and maximizes its window.
	''' </summary>
	Public Sub MakePreviousDocumentCurrent()
		Try
			Dim docCollection As DocumentCollection = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager

			For Each doc As Document In docCollection
				If doc IsNot Nothing Then
					If doc.UserData.ContainsKey("PrevDoc") Then
						docCollection.MdiActiveDocument = doc
						docCollection.CurrentDocument = doc
						doc.UserData.Remove("PrevDoc")
						doc.Window.WindowState = Autodesk.AutoCAD.Windows.Window.State.Maximized
						Exit For
					End If
				End If
			Next
		Catch ex As Exception
			log("MakePreviousDocumentCurrent Exception")
		End Try
	End Sub
	''' <summary>
	''' Central CommandEnded handler: it ignores inactive documents, sends edit-related commands to
	''' their helpers, refreshes settings and the ribbon, runs the modification pass for editing
	''' commands, and then clears the per-command state.
	''' </summary>
	Private Sub OnCommandEnded(ByVal sender As Object, ByVal e As CommandEventArgs)
		If oDocument Is Nothing Then Exit Sub
		If oDocument.IsActive = False Then Exit Sub
		Try

			log("On command ended")
			mvarIsCommandActive = False
			HyDrawCAD_PropertyManager.PropertyManager.CommandInProgress = e.GlobalCommandName.ToUpperInvariant()
			If e.GlobalCommandName.ToUpperInvariant.Equals("EDITSYMBOL") Or e.GlobalCommandName.ToUpperInvariant.Equals("DISCARDCHANGES") Then
				' The list of attributes removed in a solenoid starts over when a symbol edit
				' begins or its changes are discarded.
				RemovedAttributesInSolenoid.Clear()
			End If
			If "UNDO|MREDO".Contains(e.GlobalCommandName.ToUpperInvariant) Then
				Dim strLastCmdLine As String = Autodesk.AutoCAD.Internal.Utils.GetLastCommandLines(1, True)(0)
				' Either command name sends _bclose only when IsOpenINBE returns False, so both
				' language versions of the command are treated alike.
				If (strLastCmdLine.ToLowerInvariant.Contains("-bedit") Or strLastCmdLine.ToLowerInvariant.Contains("-modifbloc")) And Not IsOpenINBE() Then
					SendCommand("_bclose ")
				End If
				' UNDO and MREDO return here, before the reset at the end, so the per-command
				' collections keep their contents.
				Exit Sub
			End If
			If OptionCommands.Contains(e.GlobalCommandName.ToUpperInvariant) Then 'reset the settings after change
				updatesettings(Nothing)
			End If
			If objConProp Is Nothing Then
				objConProp = New HyDrawCAD_Connections.ConnectionProperties(oDocument)
			End If

			With objConProp

				If (e.GlobalCommandName.ToUpperInvariant.Equals("-BEDIT")) Then
					CommandEndedBEdit()
				End If
				If (e.GlobalCommandName.ToUpperInvariant.Equals("BCLOSE")) Then
					CommandEndedBClose()
				End If

				' Closing or quitting while the document is open in the block editor first ends
				' the edit session and then writes the file.
				If (e.GlobalCommandName.ToLowerInvariant.Equals("close") Or e.GlobalCommandName.ToLowerInvariant.Contains("quit")) And IsOpenINBE() Then
					CommandEndedBCloseOnDestroy(oDocument)

					If String.Equals(System.IO.Path.GetExtension(oDocument.Name), ".dxf", StringComparison.OrdinalIgnoreCase) Then
						' A DXF drawing is written to a separate temporary DXF in the same folder,
						' with 16 decimal places, not over itself.
						oDocument.Database.DxfOut(System.IO.Path.GetDirectoryName(oDocument.Name) & "\\tempDXFVaultfile.dxf", 16, DwgVersion.Current)
					Else
						' The drawing is saved over its own file name with the current format and
						' the database's existing security parameters.
						oDocument.Database.SaveAs(oDocument.Name, True, DwgVersion.Current, oDocument.Database.SecurityParameters)
					End If
				End If


				If e.GlobalCommandName.ToUpperInvariant.Equals("EDITSYMBOL") Then
					UpdateEditTypeInXData(oDocument, PublicModule.EditorType.IsSymbolEditor)
					' EDITSYMBOL marks its following -BEDIT as internal, so CommandEndedBEdit
					' takes the symbol-editor branch.
					SetEditUserDataInDoc(oDocument, True)
				End If

				If LibraryCommands.Contains(e.GlobalCommandName.ToUpperInvariant) Or e.GlobalCommandName.ToUpperInvariant = "-LAYER" Then

					If e.GlobalCommandName.ToUpperInvariant = "-LAYER" Then
						' After -LAYER, the layer XData is rewritten from the ChangeSymbolColor
						' setting before the ribbon is refreshed.
						objlayersetting.UpdateLayerXData(oDocument, objsettingsutility.ChangeSymbolColor)
					End If

					Dim objRibbonMenu As New clsRibbonMenu
					objRibbonMenu.RefreshRibbonMenu()
					objRibbonMenu = Nothing
				End If

				If e.GlobalCommandName.ToUpperInvariant() <> String.Empty Then
					If CommandstoHandle.Contains(e.GlobalCommandName.ToUpperInvariant) Or AlignCommandstoHandle.Contains(e.GlobalCommandName.ToUpperInvariant) Or ConnectionCommands.Contains(e.GlobalCommandName.ToUpperInvariant) Then
						OnCommandEndedExtended(e.GlobalCommandName()) 'last command entered by the User
					End If
					If CommandsToExcludeForSlowness.Contains(e.GlobalCommandName.ToUpperInvariant) Then
						' After one of the slow commands ends, the appended, modified and erased
						' handlers are attached to the database.
						AddHandler oDocument.Database.ObjectAppended, AddressOf OnObjectAppended
						AddHandler oDocument.Database.ObjectModified, AddressOf OnObjectModified
						AddHandler oDocument.Database.ObjectErased, AddressOf OnObjectErased
					End If
				End If
			End With
			JalmeLia.VESTCommands.UpdateButtonState()
			log("On command ended UpdateButtonState done")
			' These resets run for every command that gets this far, so OnCommandEndedExtended can
			' read Count on each collection without a null check.
			StackDropGeomeAlreadyMoved = False
			ModifiedSymbols = Nothing
			ModifiedConnection = Nothing
			NewSymbols = Nothing
			If Not oNewSymbolsAttr Is Nothing Then
				oNewSymbolsAttr = Nothing
			End If
			AlreadyMovedSymbols = New ObjectIdCollection
			ModifiedConnection = New ObjectIdCollection
			ModifiedSymbols = New ObjectIdCollection
			NewSymbols = New ObjectIdCollection
			oNewSymbolsAttr = New ObjectIdCollection
			ErasedSymbols = Nothing
			ErasedSymbols = New Collection
			ConnectionDotsAdded = Nothing
			ConnectionDotsAdded = New ObjectIdCollection
			RegenEnvelope = Nothing
			RegenEnvelope = New Dictionary(Of Handle, ObjectId)
			StackedObjectIDs = New ObjectIdCollection
			ErasedSymbolsCollection = New ObjectIdCollection
			ModifiedConText = New ObjectIdCollection
			StackedOption = 0
			log("on ended Ended")
		Catch ex As Exception
			log("on ended " & ex.Message)
		End Try
	End Sub
	Private Sub SetEditUserDataInDoc(ByVal oActiveDocument As Document, ByVal SentInternally As Boolean)
		Try
			If oActiveDocument.UserData.ContainsKey("BEDITCommandSentInternally") Then
				oActiveDocument.UserData.Remove("BEDITCommandSentInternally")
			End If
			oActiveDocument.UserData.Add("BEDITCommandSentInternally", SentInternally)
		Catch ex As Exception
			log("SetEditUserDataInDoc Exception")
		End Try

	End Sub
	Private Function GetEditUserDataInDoc(ByVal oActiveDocument As Document) As Boolean
		Try
			Dim Data As Object = Nothing
			If oActiveDocument.UserData.ContainsKey("BEDITCommandSentInternally") Then
				Data = oActiveDocument.UserData.Item("BEDITCommandSentInternally")
				Return CBool(Data)
			End If
		Catch ex As Exception
			log("GetEditUserDataInDoc Exception")
		End Try
		Return False
	End Function
	''' <summary>
	''' Runs all follow-up work for an editing command inside one document lock and one transaction;
	''' any exception aborts the transaction, so none of the updates from this pass are kept.
	''' </summary>
	Private Sub OnCommandEndedExtended(ByVal oCommandName As String)
		Using oLock As DocumentLock = oDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, oCommandName, oCommandName, False)
			Using acTrans As Transaction = oDocument.Database.TransactionManager.StartTransaction()
				Try
					If ModifiedConnection.Count > 0 Then
						CommandEndedModeifiedConnection(acTrans, oCommandName)
					End If
					If ModifiedSymbols.Count > 0 Then
						CommandEndedModeifiedSymbols(acTrans, oCommandName)
					End If
					' EXPLODE only gets the connection and symbol passes; new symbols, texts,
					' cleanup and envelopes are skipped.
					If Not oCommandName.ToUpperInvariant.Equals("EXPLODE") Then 'excluding explode commands
						If NewSymbols.Count > 0 Then

							CommandEndedNewSymbols(acTrans, oCommandName)
						End If
						If ModifiedConText.Count > 0 Then
							CommandEndedModifiedConText(acTrans, oCommandName)
						End If
						If ErasedSymbols.Count > 0 Or NewSymbols.Count > 0 Then
							' The modify handler is detached before unused balloons, terminators
							' and design notes are deleted, so those deletions are not tracked as
							' new changes.
							RemoveHandler oDocument.Database.ObjectOpenedForModify, AddressOf Db_ObjectOpenedForModify
							symbProp.DeleteAllUnUsedBalloons(acTrans)
							CCommand.DeleteAllUnUsedTerminators(oDocument, acTrans)
							HyDrawCAD_ObjectsManager.HyDrawObjectsManager.UpdatePartListTableForErased()
							CCommand.DeleteAllUnUsedDesignNotes(oDocument, acTrans)
							' After an erase in a stack, the erased ids are taken out of the stack
							' list first, and the rest are then restacked on the stored side using
							' the current stack rotation.
							If (oCommandName.ToUpperInvariant = "ERASE" Or oCommandName.ToUpperInvariant.Equals("_ERASE")) And StackedOption <> 0 Then
								Dim ObjID As New ObjectId
								For Each endid As Object In ErasedSymbolsCollection
									ObjID = CType(endid, ObjectId)
									StackedObjectIDs.Remove(ObjID)


								Next
								GetStackRotation(acTrans)
								StackSymAfterErase(StackedObjectIDs, CType(StackedOption, EnumStackSide))

							End If
						End If
						' Each stored envelope id is regenerated once; null ids are skipped.
						If RegenEnvelope IsNot Nothing Then
							If RegenEnvelope.Count > 0 Then
								For Each endid As ObjectId In RegenEnvelope.Values
									If Not endid.IsNull Then
										CCommand.RegenerateEnvelope(endid)
									End If
								Next
							End If
						End If
					End If
					acTrans.Commit()

				Catch ex As Exception
					acTrans.Abort()
				End Try
			End Using

		End Using
	End Sub
	''' <summary>
	''' For paste, move, stretch and drop-geometry, each moved connection text is tested against its
	''' own connection polyline; a crossing turns the text's background mask on and brings the text
	''' to the front, and no crossing turns the mask off.
	''' </summary>
	Private Sub CommandEndedModifiedConText(ByVal acTrans As Transaction, ByVal oCommandName As String)
		Try
			If oCommandName.ToUpperInvariant = "PASTECLIP" Or oCommandName.ToUpperInvariant = "MOVE" Or oCommandName.ToUpperInvariant = "GRIP_STRETCH" Or oCommandName.ToUpperInvariant = "DROPGEOM" Then
				Dim objSSG As Point3dCollection
				Dim gsMark As IntPtr = New IntPtr
				Dim gsMark1 As IntPtr = New IntPtr
				For Each TextID As Object In ModifiedConText
					Dim oid As ObjectId = CType(TextID, ObjectId)
					Dim oText As MText = CType(acTrans.GetObject(oid, OpenMode.ForWrite), MText)
					Dim lineid As ObjectId = GetObjectIDFromHandle(objConProp.GetLineHandleOfDispText(oText))
					' A moved text that is no connection line's display text has no line to test against.
					If lineid.IsNull Then Continue For
					Dim dPolyline As Polyline = CType(acTrans.GetObject(lineid, OpenMode.ForRead), Polyline)
					objSSG = New Point3dCollection
					' Points where the text and the line touch are collected; any point at all
					' counts as an overlap, and none means the text sits clear of the line.
					dPolyline.IntersectWith(oText, Intersect.OnBothOperands, objSSG, gsMark, gsMark1)

					If objSSG.Count > 0 Then
						oText.UseBackgroundColor = True
						oText.BackgroundFill = True
						oText.BackgroundScaleFactor = 1.1
						ChangeDrawOrderForMasking(acTrans, oText)
					Else
						oText.UseBackgroundColor = False
						oText.BackgroundFill = False
					End If
					' The text's new location is written to its XData whether or not the mask
					' changed.
					objConProp.InsertTextModifiedXData(oText, acTrans) 'Changed to save only change in location of display text
					oText.DowngradeOpen()
					oText.Dispose()
				Next
			End If
		Catch ex As Exception
			log("CommandEndedModifiedConText " & ex.Message)
		End Try
	End Sub
	''' <summary>
	''' Puts the text at the top of its owner block's draw order, so its background mask is drawn
	''' over the connection line it crosses.
	''' </summary>
	Private Sub ChangeDrawOrderForMasking(ByVal tr As Transaction, ByVal oText As MText)
		Try

			Dim ms As BlockTableRecord = TryCast(tr.GetObject(oText.BlockId, OpenMode.ForRead), BlockTableRecord)
			Dim dot As DrawOrderTable = TryCast(tr.GetObject(ms.DrawOrderTableId, OpenMode.ForWrite), DrawOrderTable)
			Dim ids As ObjectIdCollection = New ObjectIdCollection()
			ids.Add(oText.ObjectId)
			dot.MoveToTop(ids)
			dot.DowngradeOpen()
		Catch ex As Exception

		End Try
	End Sub
	''' <summary>
	''' For move, stretch and drop-geometry, each surviving connection polyline is shifted from its
	''' stored position to its new StartPoint, and its design note icon and display texts are moved
	''' by that same displacement.
	''' </summary>
	Private Sub CommandEndedModeifiedConnection(ByVal acTrans As Transaction, ByVal oCommandName As String)
		Try
			For Each ConID As Object In ModifiedConnection
				Dim ConIDT As ObjectId = CType(ConID, ObjectId)
				If Not ConIDT.IsErased Then 'check if the polyline is still there
					Dim ConPoly As Entity = CType(acTrans.GetObject(ConIDT, OpenMode.ForRead), Entity)
					Try
						If symbProp.IsHyDrawConnector(ConPoly) Then
							Dim blkID As ObjectId
							Dim Poline As Polyline = CType(ConPoly, Polyline)
							blkID = Poline.BlockId
							If Not blkID.IsErased Then
								If oCommandName.ToUpperInvariant = "MOVE" Or oCommandName.ToUpperInvariant = "GRIP_STRETCH" Or oCommandName.ToUpperInvariant = "DROPGEOM" Then
									Dim oldPoint As Point3d = PreviousPolyLinePosDict(ConIDT)
									' Worked example: a stored point of (0,0,0) and a new
									' StartPoint of (10,5,0) give a displacement of (10,5,0) for
									' the icon and the texts.
									Dim displacementMatrix As Matrix3d = Matrix3d.Displacement(oldPoint.GetVectorTo(Poline.StartPoint))
									HyDrawCAD_DesignNote.HelperClass.RelocateDesignNoteIcon(acTrans, Poline, displacementMatrix, False, objsettingsutility)
									Dim LoadFrom1 As Boolean = True
									Dim LoadFrom2 As Boolean = True
									Dim objConDis As ObjectId = GetObjectIDFromHandle(objConProp.GetHandleOfDisplayText(Poline))
									Dim OtherSideDisText As ObjectId = GetObjectIDFromHandle(objConProp.GetOtherSideDisplayTextHandle(objConDis))
									' A display text that was itself in the implied selection has
									' its flag cleared before UpdateLocationDisplayText is called;
									' the same check is made for the text on the other side.
									If ImpliedSelectedObjIDs.Contains(objConDis) Then
										LoadFrom1 = False
									End If
									If ImpliedSelectedObjIDs.Contains(OtherSideDisText) Then
										LoadFrom2 = False
									End If
									objConProp.UpdateLocationDisplayText(Poline, acTrans, displacementMatrix, LoadFrom1, LoadFrom2, Nothing) 'Changed to save only change in location of display text
								End If
							End If
						End If
					Catch ex As Exception
					End Try
				End If
			Next
		Catch ex As Exception
			log("CommandEndedModeifiedConnection Exception")
		Finally
			' The handler is always detached and the position map always cleared, even on failure,
			' so stored positions never carry over to the next command.
			RemoveHandler oDocument.Database.ObjectOpenedForModify, AddressOf Db_ObjectOpenedForModify
			PreviousPolyLinePosDict = New Dictionary(Of ObjectId, Point3d)
		End Try

	End Sub
End Class
