Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD
Imports VestLocalization
Imports HyDrawCAD2024_Utility
Imports ObvaRia
Imports HyDrawSystem
Imports HyDrawControls
Imports HyDrawCAD_CommonFunction
Imports System.IO
Imports HyDrawCAD_ObjectsManager

''' <summary>
''' AutoRename holds the add-in's two commands, HyDrawAssignItemID and HyDrawUpdateBalloon, plus the
''' private helpers the balloon command uses to find subsystems and redraw balloons inside one
''' transaction.
''' </summary>
Public Class AutoRename
	''' <summary>
	''' Shared by both commands and replaced at the start of each run; the same instance is handed
	''' to FGenerateItem and UpdateBalloon through SetResourceManager, so prompts, messages and
	''' dialogs all read their text from one resource source.
	''' </summary>
	Private oResManager As New ResManager
	''' <summary>
	''' Runs the licence check, reads the drawing's settings, asks for a selection, keeps only the
	''' valid symbols that are included in the parts list, and hands that filtered set to the
	''' FGenerateItem dialog, which does the renumbering itself.
	''' </summary>
	<CommandMethod("HyDrawAssignItemID")>
	Public Sub ReAssignItemID()
		'Creating a new ResManager for reading the resource file.
		oResManager = New ResManager
        ' License Check before executing the command
        Dim License As New HydrawCAD2024_LicenseCheck.CLicenseCheck
        Dim errorString As String = String.Empty
        ' A False result ends the command before the document is touched; errorString is not shown
        ' to the user by this method.
        If License.CheckLicenseOnCommandRun(errorString) = False Then
			License = Nothing
			Exit Sub
		End If
		License = Nothing

		Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
		' With no drawing open there is nothing to select, so the command ends quietly.
		If acDoc Is Nothing Then Exit Sub

		'Reading the data records from xml file.
		Dim oHyDrawSetting As Settings = CUtility.ReadData(acDoc)

		Dim oSymbolProperty As New SymbolProperty(acDoc)
		Dim oSymIDs As New ObjectIdCollection
		' The selection helper returns Nothing and an empty collection in different cases: Nothing
		' ends the command silently, while an empty collection shows the message below.
		oSymIDs = CCommand.SelectSymbolsPortConnectionLinesWithActiveSelection(acdoc, True, True, True, False, True, oResManager.GetString("SelectSymbols"))
		If oSymIDs Is Nothing Then Exit Sub
		If oSymIDs.Count = 0 Then
			MsgBox(oResManager.GetString("NoSymbolSelectedOrSelectedItemsAreSetNotToIncludeInPartslist"), , oResManager.GetString("ReassignItemID"))
			Exit Sub
		End If
		Dim SymID As ObjectId
		Dim IncludedInPartsListIDs As New ObjectIdCollection
		' Builds the set that the dialog may renumber; for example, if five objects are picked and
		' two fail IsValidSymbolAndIncludedInPartsList, only the remaining three ids reach
		' FGenerateItem.
		For nLoop As Integer = 0 To oSymIDs.Count - 1
			SymID = oSymIDs.Item(nLoop)
			'Check if it is valid symbol and IncludedInPartsList property
			'If true ,add the symbol objectid to collection
			If IsValidSymbolAndIncludedInPartsList(oSymbolProperty, SymID, acDoc) Then IncludedInPartsListIDs.Add(SymID)
		Next
		'Check if there is any valid symbol to assign ItemId
		If IncludedInPartsListIDs.Count = 0 Then
			' The same message as for an empty selection, because from the user's side both cases
			' mean nothing can be renumbered.
			MsgBox(oResManager.GetString("NoSymbolSelectedOrSelectedItemsAreSetNotToIncludeInPartslist"), , oResManager.GetString("ReassignItemID"))
			Exit Sub
		End If
		'Declaring a ResManager for localization
		FGenerateItem.SetResourceManager(oResManager)
		' The form's strings come from the resource manager set on the type just above, so that
		' call must stay before this constructor.
		Dim oFGenerateItem As New FGenerateItem(IncludedInPartsListIDs, oHyDrawSetting)
		' The dialog's return value is not read here; whatever it changes in the drawing, it
		' applies itself before closing.
		Application.ShowModalDialog(oFGenerateItem)
		oFGenerateItem = Nothing
	End Sub
	''' <summary>
	''' Collects four balloon styles (component, subsystem, accessory, hose) and two flags, either
	''' from command-line prompts or from the UpdateBalloon dialog depending on the UseCommandLine
	''' setting, then redraws the balloons of the selection and refreshes the active system.
	''' </summary>
	<CommandMethod("HyDrawUpdateBalloon")>
	Public Sub UpdateItemIDBalloon()
		oResManager = New ResManager()
		'Checking LICENSE
		Dim License As HydrawCAD2024_LicenseCheck.CLicenseCheck
		Dim errorString As String = String.Empty
		License = New HydrawCAD2024_LicenseCheck.CLicenseCheck
		If License.CheckLicenseOnCommandRun(errorString) = False Then
			License = Nothing
			Exit Sub
		End If
		License = Nothing
		Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
		If acDoc Is Nothing Then Exit Sub
		Dim SymIDs As New ObjectIdCollection
		SymIDs = CCommand.SelectSymbolsPortConnectionLinesWithActiveSelection(acdoc, True, True, True, False, True, oResManager.GetString("SelectSymbols"))
		' A cancelled selection ends here silently; an empty one falls through to the message at
		' the bottom of the method.
		If SymIDs Is Nothing Then Exit Sub
		Dim oSymbolProperty As New SymbolProperty(acDoc)
		oResManager = New ResManager
		If SymIDs.Count > 0 Then
			' Computed once before any prompt, so that the subsystem questions are only asked when
			' at least one selected object is a subsystem.
			Dim bIsSubssytemAvailable As Boolean = CheckSubsystemAvailable(SymIDs, oSymbolProperty, acDoc)
			' These Circle defaults are replaced by the saved settings a few lines below; any
			' style the user is not asked for therefore reaches ModifyBalloons with its saved
			' value.
			Dim BalloonType As Settings.EnumBalloonType = Settings.EnumBalloonType.CircleBalloon
			Dim SubSystemBallooonType As Settings.EnumBalloonType = Settings.EnumBalloonType.CircleBalloon
			Dim AcceessoryBalloonType As Settings.EnumBalloonType = Settings.EnumBalloonType.CircleBalloon
			Dim HoseBalloonType As Settings.EnumBalloonType = Settings.EnumBalloonType.CircleBalloon

			'Updated on 07-Nov-2012 
			'Added a Flag to avoid updating balloon if balloon type not selected
			Dim bIsUpdateBalloon As Boolean = False

			' When True, ModifySingleSymbolsBalloons calls the draw overloads that take no style,
			' so the four style values passed along are ignored.
			Dim bCurntBallonType As Boolean = False
			' Only the command-line subsystem branch or the dialog checkbox sets this; in every
			' other path children inside subsystems are left unchanged.
			Dim bIncludeChild As Boolean = False
			'Reading the data records from xml file.
			Dim oHyDrawSetting As Settings = CUtility.ReadData(acDoc)
			BalloonType = oHyDrawSetting.BalloonType
			AcceessoryBalloonType = oHyDrawSetting.AccessoryBalloonType
			SubSystemBallooonType = oHyDrawSetting.SubSystemBalloonType
			HoseBalloonType = oHyDrawSetting.HoseBalloonType
			' Chooses between the chain of keyword prompts below and the UpdateBalloon dialog in
			' the Else branch.
			If oHyDrawSetting.UseCommandLine Then

				' Yes is the default, so pressing Enter keeps the current balloon types and skips
				' every further prompt; the update flag is still set afterwards.
				Dim BalloonTypeOption As New PromptKeywordOptions(oResManager.GetString("DoYouWantToUseCurrentBalloonType"))
				BalloonTypeOption.Keywords.Add(oResManager.GetString("Yes"))
				BalloonTypeOption.Keywords.Add(oResManager.GetString("No"))
				BalloonTypeOption.Keywords.Default = oResManager.GetString("Yes")
				Dim BalloonTypeRes As PromptResult = acDoc.Editor.GetKeywords(BalloonTypeOption)
				' Cancelling this first prompt jumps to the Exit Sub in the Else branch, so no
				' balloon is changed.
				If BalloonTypeRes.Status = PromptStatus.OK Then
					' Answers are compared with localized strings, so the keywords follow the
					' language of the resource file rather than fixed English words.
					If BalloonTypeRes.StringResult = oResManager.GetString("Yes") Then
						bCurntBallonType = True
					Else
						' define BalloonType
						BalloonTypeOption = New PromptKeywordOptions(oResManager.GetString("PromptoptionSpecifyBalloonType"))
						BalloonTypeOption.Keywords.Add(oResManager.GetString("PromptoptionCircle"))
						BalloonTypeOption.Keywords.Add(oResManager.GetString("PromptoptionEllipse"))
						BalloonTypeOption.Keywords.Add(oResManager.GetString("PromptoptionREctangle"))
						BalloonTypeOption.Keywords.Add(oResManager.GetString("PromptoptionROundedRectangle"))
						BalloonTypeOption.Keywords.Add(oResManager.GetString("PromptoptionHexagon"))
						BalloonTypeOption.Keywords.Add(oResManager.GetString("PromptoptionNone"))
						BalloonTypeOption.Keywords.Default = oResManager.GetString("PromptoptionCircle")

						BalloonTypeRes = acDoc.Editor.GetKeywords(BalloonTypeOption)
						' Cancelling the component style prompt ends the whole command at the Exit
						' Sub in the Else branch.
						If BalloonTypeRes.Status = PromptStatus.OK Then
							' Maps the chosen keyword to the enum; if the answer matches none of
							' the compared strings, BalloonType keeps the value read from the
							' settings, for example picking Hexagon sets HexagonBalloon while an
							' unmatched answer leaves the saved style.
							If BalloonTypeRes.StringResult = oResManager.GetString("PromptoptionCircle") Then
								BalloonType = Settings.EnumBalloonType.CircleBalloon
							ElseIf BalloonTypeRes.StringResult = oResManager.GetString("PromptoptionEllipse") Then
								BalloonType = Settings.EnumBalloonType.OvalBalloon
							ElseIf BalloonTypeRes.StringResult = oResManager.GetString("PromptoptionREctangle") Then
								BalloonType = Settings.EnumBalloonType.RectangleBalloon
							ElseIf BalloonTypeRes.StringResult = oResManager.GetString("PromptoptionROundedRectangle") Then
								BalloonType = Settings.EnumBalloonType.RoundedRectangleBalloon
							ElseIf BalloonTypeRes.StringResult = oResManager.GetString("PromptoptionHexagon") Then
								BalloonType = Settings.EnumBalloonType.HexagonBalloon
							ElseIf BalloonTypeRes.StringResult = oResManager.GetString("PromptoptionNone") Then
								BalloonType = Settings.EnumBalloonType.NoBalloon
							End If

							' Subsystem questions only appear when CheckSubsystemAvailable found a
							' subsystem; otherwise the subsystem style stays at its saved value
							' and child items are not included.
							If bIsSubssytemAvailable = True Then
								BalloonTypeOption = New PromptKeywordOptions(oResManager.GetString("DoYouWantToUseDiffrentBalloonStyleForSubSystems"))
								BalloonTypeOption.Keywords.Add(oResManager.GetString("Yes"))
								BalloonTypeOption.Keywords.Add(oResManager.GetString("No"))
								BalloonTypeOption.Keywords.Default = oResManager.GetString("Yes")

								BalloonTypeRes = acDoc.Editor.GetKeywords(BalloonTypeOption)
								' If this Yes/No prompt is cancelled, both the subsystem style
								' question and the include-child question are skipped, leaving the
								' saved subsystem style and bIncludeChild False.
								If BalloonTypeRes.Status = PromptStatus.OK Then
									If BalloonTypeRes.StringResult = oResManager.GetString("Yes") Then
										'Define a subsystem balloon type
										BalloonTypeOption = New PromptKeywordOptions(oResManager.GetString("PromptOptionSpecifySubSystemBalloonType"))
										BalloonTypeOption.Keywords.Add(oResManager.GetString("PromptoptionCircle"))
										BalloonTypeOption.Keywords.Add(oResManager.GetString("PromptoptionEllipse"))
										BalloonTypeOption.Keywords.Add(oResManager.GetString("PromptoptionREctangle"))
										BalloonTypeOption.Keywords.Add(oResManager.GetString("PromptoptionROundedRectangle"))
										BalloonTypeOption.Keywords.Add(oResManager.GetString("PromptoptionHexagon"))
										BalloonTypeOption.Keywords.Add(oResManager.GetString("PromptoptionNone"))

										BalloonTypeRes = acDoc.Editor.GetKeywords(BalloonTypeOption)
										' A cancelled subsystem style prompt keeps the saved
										' subsystem style but still goes on to the include-child
										' question.
										If BalloonTypeRes.Status = PromptStatus.OK Then
											If BalloonTypeRes.StringResult = oResManager.GetString("PromptoptionCircle") Then
												SubSystemBallooonType = Settings.EnumBalloonType.CircleBalloon
											ElseIf BalloonTypeRes.StringResult = oResManager.GetString("PromptoptionEllipse") Then
												SubSystemBallooonType = Settings.EnumBalloonType.OvalBalloon
											ElseIf BalloonTypeRes.StringResult = oResManager.GetString("PromptoptionREctangle") Then
												SubSystemBallooonType = Settings.EnumBalloonType.RectangleBalloon
											ElseIf BalloonTypeRes.StringResult = oResManager.GetString("PromptoptionROundedRectangle") Then
												SubSystemBallooonType = Settings.EnumBalloonType.RoundedRectangleBalloon
											ElseIf BalloonTypeRes.StringResult = oResManager.GetString("PromptoptionHexagon") Then
												SubSystemBallooonType = Settings.EnumBalloonType.HexagonBalloon
											ElseIf BalloonTypeRes.StringResult = oResManager.GetString("PromptoptionNone") Then
												SubSystemBallooonType = Settings.EnumBalloonType.NoBalloon
											End If
										End If
									Else
										' Answering No makes subsystems use the same style just
										' chosen for components.
										SubSystemBallooonType = BalloonType
									End If
									' Yes makes ModifyBalloons walk into each subsystem's block
									' definition and restyle the symbols inside it as well.
									BalloonTypeOption = New PromptKeywordOptions(oResManager.GetString("IncludeChildItems"))
									BalloonTypeOption.Keywords.Add(oResManager.GetString("Yes"))
									BalloonTypeOption.Keywords.Add(oResManager.GetString("No"))
									BalloonTypeOption.Keywords.Default = oResManager.GetString("Yes")
									BalloonTypeRes = acDoc.Editor.GetKeywords(BalloonTypeOption)
									If BalloonTypeRes.Status = PromptStatus.OK Then
										If BalloonTypeRes.StringResult = oResManager.GetString("Yes") Then
											bIncludeChild = True
										Else
											bIncludeChild = False
										End If
									End If
								End If
							End If
						Else
							Exit Sub
						End If

						' The accessory prompt is reached whenever a component style was chosen;
						' cancelling it only keeps the saved accessory style and the command
						' continues.
						BalloonTypeOption = New PromptKeywordOptions(oResManager.GetString("PromptOptionSpecifyAccessoryBalloonType"))
						BalloonTypeOption.Keywords.Add(oResManager.GetString("PromptoptionCircle"))
						BalloonTypeOption.Keywords.Add(oResManager.GetString("PromptoptionEllipse"))
						BalloonTypeOption.Keywords.Add(oResManager.GetString("PromptoptionREctangle"))
						BalloonTypeOption.Keywords.Add(oResManager.GetString("PromptoptionROundedRectangle"))
						BalloonTypeOption.Keywords.Add(oResManager.GetString("PromptoptionHexagon"))
						BalloonTypeOption.Keywords.Add(oResManager.GetString("PromptoptionNone"))

						BalloonTypeRes = acDoc.Editor.GetKeywords(BalloonTypeOption)
						If BalloonTypeRes.Status = PromptStatus.OK Then
							If BalloonTypeRes.StringResult = oResManager.GetString("PromptoptionCircle") Then
								AcceessoryBalloonType = Settings.EnumBalloonType.CircleBalloon
							ElseIf BalloonTypeRes.StringResult = oResManager.GetString("PromptoptionEllipse") Then
								AcceessoryBalloonType = Settings.EnumBalloonType.OvalBalloon
							ElseIf BalloonTypeRes.StringResult = oResManager.GetString("PromptoptionREctangle") Then
								AcceessoryBalloonType = Settings.EnumBalloonType.RectangleBalloon
							ElseIf BalloonTypeRes.StringResult = oResManager.GetString("PromptoptionROundedRectangle") Then
								AcceessoryBalloonType = Settings.EnumBalloonType.RoundedRectangleBalloon
							ElseIf BalloonTypeRes.StringResult = oResManager.GetString("PromptoptionHexagon") Then
								AcceessoryBalloonType = Settings.EnumBalloonType.HexagonBalloon
							ElseIf BalloonTypeRes.StringResult = oResManager.GetString("PromptoptionNone") Then
								AcceessoryBalloonType = Settings.EnumBalloonType.NoBalloon
							End If
						End If
						' Answering No or cancelling leaves the hose style at the value read from
						' the settings.
						Dim BalloonTypeOpt As New PromptKeywordOptions(oResManager.GetString("DoYouWantToUseDiffrentBalloonForHose"))
						BalloonTypeOpt.Keywords.Add(oResManager.GetString("Yes"))
						BalloonTypeOpt.Keywords.Add(oResManager.GetString("No"))
						BalloonTypeOpt.Keywords.Default = oResManager.GetString("Yes")
						Dim Res As PromptResult = acDoc.Editor.GetKeywords(BalloonTypeOpt)
						If Res.Status = PromptStatus.OK Then
							If Res.StringResult = oResManager.GetString("Yes") Then
								' Define Hose Balloon Type
								BalloonTypeOption = New PromptKeywordOptions(oResManager.GetString("PromptOptionSpecifyHoseBalloonType"))
								BalloonTypeOption.Keywords.Add(oResManager.GetString("PromptoptionCircle"))
								BalloonTypeOption.Keywords.Add(oResManager.GetString("PromptoptionEllipse"))
								BalloonTypeOption.Keywords.Add(oResManager.GetString("PromptoptionREctangle"))
								BalloonTypeOption.Keywords.Add(oResManager.GetString("PromptoptionROundedRectangle"))
								BalloonTypeOption.Keywords.Add(oResManager.GetString("PromptoptionHexagon"))
								BalloonTypeOption.Keywords.Add(oResManager.GetString("PromptoptionNone"))

								BalloonTypeRes = acDoc.Editor.GetKeywords(BalloonTypeOption)
								If BalloonTypeRes.Status = PromptStatus.OK Then
									If BalloonTypeRes.StringResult = oResManager.GetString("PromptoptionCircle") Then
										HoseBalloonType = Settings.EnumBalloonType.CircleBalloon
									ElseIf BalloonTypeRes.StringResult = oResManager.GetString("PromptoptionEllipse") Then
										HoseBalloonType = Settings.EnumBalloonType.OvalBalloon
									ElseIf BalloonTypeRes.StringResult = oResManager.GetString("PromptoptionREctangle") Then
										HoseBalloonType = Settings.EnumBalloonType.RectangleBalloon
									ElseIf BalloonTypeRes.StringResult = oResManager.GetString("PromptoptionROundedRectangle") Then
										HoseBalloonType = Settings.EnumBalloonType.RoundedRectangleBalloon
									ElseIf BalloonTypeRes.StringResult = oResManager.GetString("PromptoptionHexagon") Then
										HoseBalloonType = Settings.EnumBalloonType.HexagonBalloon
									ElseIf BalloonTypeRes.StringResult = oResManager.GetString("PromptoptionNone") Then
										HoseBalloonType = Settings.EnumBalloonType.NoBalloon
									End If
								End If
							End If
						End If
					End If
				Else
					Exit Sub
				End If
				' Reached on every command-line path where the first prompt was answered,
				' including the Yes path that keeps current types.
				bIsUpdateBalloon = True
			Else
				' As with FGenerateItem, the resource manager is set on the type before the dialog
				' is constructed.
				UpdateBalloon.SetResourceManager(oResManager)
				Dim oUpdateDrawBalloon As New UpdateBalloon(oHyDrawSetting)

				' Only an OK result reads the controls and sets the update flag; cancelling the
				' dialog leaves bIsUpdateBalloon False, so nothing is redrawn.
				If Application.ShowModalDialog(oUpdateDrawBalloon) = System.Windows.Forms.DialogResult.OK Then
					' Each group of radio buttons maps to one style; if no button in a group is
					' checked, that style keeps the value read from the settings.
					If oUpdateDrawBalloon.CompBalloonCtrl.RbtnCircle.Checked = True Then
						BalloonType = Settings.EnumBalloonType.CircleBalloon
					ElseIf oUpdateDrawBalloon.CompBalloonCtrl.RbtnOval.Checked = True Then
						BalloonType = Settings.EnumBalloonType.OvalBalloon
					ElseIf oUpdateDrawBalloon.CompBalloonCtrl.RbtnRectangle.Checked = True Then
						BalloonType = Settings.EnumBalloonType.RectangleBalloon
					ElseIf oUpdateDrawBalloon.CompBalloonCtrl.RbtnRoundedRectangle.Checked = True Then
						BalloonType = Settings.EnumBalloonType.RoundedRectangleBalloon
					ElseIf oUpdateDrawBalloon.CompBalloonCtrl.RbtnHexagon.Checked = True Then
						BalloonType = Settings.EnumBalloonType.HexagonBalloon
					ElseIf oUpdateDrawBalloon.CompBalloonCtrl.RbtnNone.Checked = True Then
						BalloonType = Settings.EnumBalloonType.NoBalloon
					End If
					If oUpdateDrawBalloon.SubSystemBalloonCtrl.RbtnCircle.Checked = True Then
						SubSystemBallooonType = Settings.EnumBalloonType.CircleBalloon
					ElseIf oUpdateDrawBalloon.SubSystemBalloonCtrl.RbtnOval.Checked = True Then
						SubSystemBallooonType = Settings.EnumBalloonType.OvalBalloon
					ElseIf oUpdateDrawBalloon.SubSystemBalloonCtrl.RbtnRectangle.Checked = True Then
						SubSystemBallooonType = Settings.EnumBalloonType.RectangleBalloon
					ElseIf oUpdateDrawBalloon.SubSystemBalloonCtrl.RbtnRoundedRectangle.Checked = True Then
						SubSystemBallooonType = Settings.EnumBalloonType.RoundedRectangleBalloon
					ElseIf oUpdateDrawBalloon.SubSystemBalloonCtrl.RbtnHexagon.Checked = True Then
						SubSystemBallooonType = Settings.EnumBalloonType.HexagonBalloon
					ElseIf oUpdateDrawBalloon.SubSystemBalloonCtrl.RbtnNone.Checked = True Then
						SubSystemBallooonType = Settings.EnumBalloonType.NoBalloon
					End If

					If oUpdateDrawBalloon.AccessoryBalloonCtrl.RbtnCircle.Checked = True Then
						AcceessoryBalloonType = Settings.EnumBalloonType.CircleBalloon
					ElseIf oUpdateDrawBalloon.AccessoryBalloonCtrl.RbtnOval.Checked = True Then
						AcceessoryBalloonType = Settings.EnumBalloonType.OvalBalloon
					ElseIf oUpdateDrawBalloon.AccessoryBalloonCtrl.RbtnRectangle.Checked = True Then
						AcceessoryBalloonType = Settings.EnumBalloonType.RectangleBalloon
					ElseIf oUpdateDrawBalloon.AccessoryBalloonCtrl.RbtnRoundedRectangle.Checked = True Then
						AcceessoryBalloonType = Settings.EnumBalloonType.RoundedRectangleBalloon
					ElseIf oUpdateDrawBalloon.AccessoryBalloonCtrl.RbtnHexagon.Checked = True Then
						AcceessoryBalloonType = Settings.EnumBalloonType.HexagonBalloon
					ElseIf oUpdateDrawBalloon.AccessoryBalloonCtrl.RbtnNone.Checked = True Then
						AcceessoryBalloonType = Settings.EnumBalloonType.NoBalloon
					End If

					If oUpdateDrawBalloon.HoseBalloonCtrl.RbtnCircle.Checked = True Then
						HoseBalloonType = Settings.EnumBalloonType.CircleBalloon
					ElseIf oUpdateDrawBalloon.HoseBalloonCtrl.RbtnOval.Checked = True Then
						HoseBalloonType = Settings.EnumBalloonType.OvalBalloon
					ElseIf oUpdateDrawBalloon.HoseBalloonCtrl.RbtnRectangle.Checked = True Then
						HoseBalloonType = Settings.EnumBalloonType.RectangleBalloon
					ElseIf oUpdateDrawBalloon.HoseBalloonCtrl.RbtnRoundedRectangle.Checked = True Then
						HoseBalloonType = Settings.EnumBalloonType.RoundedRectangleBalloon
					ElseIf oUpdateDrawBalloon.HoseBalloonCtrl.RbtnHexagon.Checked = True Then
						HoseBalloonType = Settings.EnumBalloonType.HexagonBalloon
					ElseIf oUpdateDrawBalloon.HoseBalloonCtrl.RbtnNone.Checked = True Then
						HoseBalloonType = Settings.EnumBalloonType.NoBalloon
					End If
					' Both checkboxes are read together with the styles, so their values only take
					' effect when the dialog was closed with OK.
					bCurntBallonType = oUpdateDrawBalloon.ChkUseCurntBalloonType.Checked
					bIncludeChild = oUpdateDrawBalloon.ChkIncludeChild.Checked

                    bIsUpdateBalloon = True
                End If
				oUpdateDrawBalloon = Nothing
			End If
			If bIsUpdateBalloon = True Then
				' The four styles and both flags are passed as chosen above; no settings are
				' written back here.
				ModifyBalloons(acDoc, SymIDs, BalloonType, SubSystemBallooonType, AcceessoryBalloonType, HoseBalloonType, bCurntBallonType, oSymbolProperty, bIncludeChild)
                ' Runs after ModifyBalloons has committed or aborted its transaction, with the
                ' same selection that was restyled.
                HyDrawCAD_ObjectsManager.HyDrawObjectsManager.UpdateActiveHyDrawSystemIgnorePartsList(SymIDs, False)
            End If

		Else
			' Reached only when the selection came back empty rather than cancelled.
			MsgBox(oResManager.GetString("NoValidSymbolSelected"), , oResManager.GetString("UpdateBalloon"))
		End If
	End Sub
	''' <summary>
	''' Copies the component, subsystem and accessory styles into the settings object and writes it
	''' back with CUtility.SaveData; the hose style is not part of what this method stores.
	''' </summary>
	Private Sub SaveBalloonStyles(acDoc As Document, oHyDwSetting As Settings,
								  BalloonType As Settings.EnumBalloonType,
								  SubSystemBalloonType As Settings.EnumBalloonType,
								  AccessoryBalloonType As Settings.EnumBalloonType)
		oHyDwSetting.BalloonType = BalloonType
		oHyDwSetting.SubSystemBalloonType = SubSystemBalloonType
		oHyDwSetting.AccessoryBalloonType = AccessoryBalloonType
		CUtility.SaveData(oHyDwSetting, acDoc)

	End Sub
	''' <summary>
	''' Opens each id read-only and returns True at the first subsystem; for example, a selection of
	''' a valve, a subsystem and a hose returns True after the second id, and the hose is never
	''' opened.
	''' </summary>
	Private Function CheckSubsystemAvailable(SymbolsID As ObjectIdCollection, oSymbolProperty As SymbolProperty,
																  acDoc As Document) As Boolean
		Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
		Try
			Dim oEntity As Entity
			For Each ID As ObjectId In SymbolsID
				' The implicit conversion to Entity throws for an id that is not an entity; the
				' Catch then aborts and the function returns False.
				oEntity = acTrans.GetObject(ID, OpenMode.ForRead)
                If oSymbolProperty.IsValidSubSystem(oEntity) Then
                    ' Commit runs before Return; the Finally block still disposes the transaction
                    ' afterwards.
                    acTrans.Commit()
                    Return True
                End If
			Next
			acTrans.Commit()
		Catch ex As Exception
			' Any failure while reading makes the function report that no subsystem was found.
			acTrans.Abort()
		Finally
			acTrans.Dispose()
		End Try

		Return False
	End Function
	''' <summary>
	''' Restyles every selected object inside one transaction and one document lock, sending
	''' subsystems, hoses and ordinary symbols to ModifySingleSymbolsBalloons with the matching
	''' style, and optionally walking into subsystem definitions.
	''' </summary>
	Private Sub ModifyBalloons(ByVal acDoc As Document,
														   ByVal SymbolObjIds As ObjectIdCollection,
														   ByVal BalloonStyle As Settings.EnumBalloonType,
														   ByVal SubSystemBalloonStyle As Settings.EnumBalloonType,
														   ByVal AccessoryBalloonStyle As Settings.EnumBalloonType,
														   ByVal HoseBalloonStyle As Settings.EnumBalloonType,
														   ByVal UseCurntBalloonType As Boolean, ByVal SymbolProperty As SymbolProperty,
																	ByVal UpdateChild As Boolean)
		Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
		' The lock is held for the whole loop and released in Finally before the transaction is
		' disposed.
		Dim acLock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
		Try
			Dim oEntity As Entity
			For Each ID As ObjectId In SymbolObjIds
				' Objects are only opened for reading here; the balloon changes themselves are
				' made by the SymbolProperty draw and delete methods.
				oEntity = acTrans.GetObject(ID, OpenMode.ForRead)
				If SymbolProperty.IsValidSubSystem(oEntity) Then
					' The subsystem's own balloon uses the subsystem style and is drawn as a
					' top-level symbol, so IsSubsystem is False here.
					ModifySingleSymbolsBalloons(acDoc, oEntity, SubSystemBalloonStyle, AccessoryBalloonStyle, UseCurntBalloonType, SymbolProperty, False)
					If UpdateChild Then
						' Treats the subsystem as a block reference so that its definition can be
						' opened and its contents enumerated.
						Dim oChildEnts As BlockReference = oEntity
						Dim btr As BlockTableRecord = CType(acTrans.GetObject(oChildEnts.BlockTableRecord, OpenMode.ForRead), BlockTableRecord)
						Dim btrEnumerator As BlockTableRecordEnumerator = btr.GetEnumerator
						Dim dbObj As DBObject
						Dim oBlkRefChild As BlockReference
						' Inside the definition, block references get the hose or component style,
						' polylines get the component style, and every other entity type is
						' skipped; all of them are drawn as subsystem children.
						While btrEnumerator.MoveNext()
							dbObj = acTrans.GetObject(btrEnumerator.Current, OpenMode.ForRead)
							If TypeOf dbObj Is BlockReference Then
								oBlkRefChild = dbObj
								If SymbolProperty.IsHose(oBlkRefChild) Then
									ModifySingleSymbolsBalloons(acDoc, oBlkRefChild, HoseBalloonStyle, AccessoryBalloonStyle, UseCurntBalloonType, SymbolProperty, True)
								Else
									ModifySingleSymbolsBalloons(acDoc, oBlkRefChild, BalloonStyle, AccessoryBalloonStyle, UseCurntBalloonType, SymbolProperty, True)
								End If
							ElseIf TypeOf dbObj Is Polyline Then
								ModifySingleSymbolsBalloons(acDoc, dbObj, BalloonStyle, AccessoryBalloonStyle, UseCurntBalloonType, SymbolProperty, True)
							End If
						End While
						btr.Dispose()
						' Once the children are redrawn, balloons no longer used inside this
						' subsystem are removed.
						SymbolProperty.DeleteAllUnUsedBalloonsforSubSystem(oChildEnts)
					End If
				Else
					' Top-level objects: hoses get the hose style, jumping references are left
					' untouched, and everything else gets the component style.
					If SymbolProperty.IsHose(oEntity) Then
						ModifySingleSymbolsBalloons(acDoc, oEntity, HoseBalloonStyle, AccessoryBalloonStyle, UseCurntBalloonType, SymbolProperty, False)
					ElseIf SymbolProperty.IsHyDrawJumpingReference(oEntity) Then
					Else
						ModifySingleSymbolsBalloons(acDoc, oEntity, BalloonStyle, AccessoryBalloonStyle, UseCurntBalloonType, SymbolProperty, False)
					End If
				End If
			Next
			' Unused balloons are cleared across the drawing after every symbol has been redrawn
			' and before the transaction is committed.
			SymbolProperty.DeleteAllUnUsedBalloons()
			acTrans.Commit()
			' The screen update and regen make the restyled balloons visible immediately after the
			' commit.
			acDoc.Editor.UpdateScreen()
			acDoc.Editor.Regen()
		Catch ex As Exception
			' Any exception aborts the transaction and the method returns without showing a
			' message.
			acTrans.Abort()
		Finally
			acLock.Dispose()
			acTrans.Dispose()
		End Try
	End Sub
	''' <summary>
	''' Redraws one symbol's item balloon and then its accessory balloons, choosing the child or
	''' top-level drawing calls by IsSubsystem, which here means the entity sits inside a subsystem
	''' definition.
	''' </summary>
	Private Sub ModifySingleSymbolsBalloons(ByVal acDoc As Document,
														   ByVal oEntity As Entity,
														   ByVal BalloonStyle As Settings.EnumBalloonType, ByVal AccessoryBalloonStyle As Settings.EnumBalloonType, ByVal UseCurntBalloonType As Boolean, ByVal SymbolProperty As SymbolProperty, ByVal IsSubsystem As Boolean)
		' Exceptions are caught and ignored, so a failure on one symbol does not stop the loop in
		' ModifyBalloons or abort its transaction.
		Try
			' Entities that are not valid symbols get no balloon and no accessory balloons.
			If SymbolProperty.IsValidSymbol(oEntity) Then
				'调用方法"DrawBalloon"
				'新的绘制气球的方法
				If IsSubsystem Then
					' Inside a subsystem, envelopes and other symbols use different child drawing
					' methods; in each pair the overload without a style keeps the balloon's
					' current type.
					If SymbolProperty.IsEnvelope(oEntity) Then
						If UseCurntBalloonType Then
							SymbolProperty.DrawEnvelopeBalloonForChild(oEntity.ObjectId)
						Else
							SymbolProperty.DrawEnvelopeBalloonForChild(oEntity.ObjectId, BalloonStyle)
						End If
					Else
						If UseCurntBalloonType Then
							SymbolProperty.DrawBalloonForSubsystemChild(oEntity.ObjectId)
						Else
							SymbolProperty.DrawBalloonForSubsystemChild(oEntity.ObjectId, BalloonStyle)
						End If
					End If
				Else
					If UseCurntBalloonType Then
						' This branch is only reached with IsSubsystem False, so the flag passed
						' to DrawBalloon is always False here.
						SymbolProperty.DrawBalloon(oEntity.ObjectId, IsSubsystem)
					Else
						SymbolProperty.DrawBalloon(oEntity.ObjectId, BalloonStyle, IsSubsystem)
					End If
				End If

				Dim oAccessories As New Accessories
				' The new Accessories instance is replaced by the result of ReadSymbolAccessories;
				' a Nothing result means no accessory balloons are drawn.
				oAccessories = ReadSymbolAccessories(SymbolProperty, oEntity.ObjectId, acDoc)
				If Not oAccessories Is Nothing Then
					' Accessory keys are built from the loop index, so a symbol with three
					' accessories is drawn with AccessoryID0, AccessoryID1 and AccessoryID2.
					For i = 0 To oAccessories.Count - 1
						If TypeOf oEntity Is BlockReference Then
							' For block references, accessory balloons are only drawn when
							' IsAccessoryIDVisible returns True for the symbol; otherwise the loop
							' passes over every accessory without drawing.
							If SymbolProperty.IsAccessoryIDVisible(oEntity.ObjectId) Then
								If IsSubsystem Then
									If UseCurntBalloonType Then
										SymbolProperty.DrawAccssryBalloonForSubsystemChild(oEntity.ObjectId, "AccessoryID" & i)
									Else
										SymbolProperty.DrawAccssryBalloonForSubsystemChild(oEntity.ObjectId, "AccessoryID" & i, AccessoryBalloonStyle)
									End If
								Else
									If UseCurntBalloonType Then
										SymbolProperty.DrawAccssryBalloon(oEntity.ObjectId, True, "AccessoryID" & i, IsSubsystem)
									Else
										SymbolProperty.DrawAccssryBalloon(oEntity.ObjectId, "AccessoryID" & i, AccessoryBalloonStyle, IsSubsystem)
									End If
								End If
							End If
						ElseIf (TypeOf oEntity Is Polyline) And SymbolProperty.IsEnvelope(oEntity) Then
							' Envelope polylines test visibility with the key AccessoryID0 on
							' every pass of the loop, while the balloon drawn still uses the
							' current index.
							If SymbolProperty.IsEnvelopeAccessoryVisible(oEntity.ObjectId, "AccessoryID0") Then
								If IsSubsystem Then
									If UseCurntBalloonType Then
										SymbolProperty.DrawEnvelopeAccssryBalloonForChild(oEntity.ObjectId, "AccessoryID" & i)
									Else
										SymbolProperty.DrawEnvelopeAccssryBalloonForChild(oEntity.ObjectId, "AccessoryID" & i, AccessoryBalloonStyle)
									End If
								Else
									If UseCurntBalloonType Then
										' The top-level envelope path uses the same
										' DrawAccssryBalloon overloads as top-level block
										' references.
										SymbolProperty.DrawAccssryBalloon(oEntity.ObjectId, True, "AccessoryID" & i, IsSubsystem)
									Else
										SymbolProperty.DrawAccssryBalloon(oEntity.ObjectId, "AccessoryID" & i, AccessoryBalloonStyle, IsSubsystem)
									End If
								End If
							End If
						End If
					Next
				End If
			End If
		Catch ex As Exception
		End Try
	End Sub

End Class
