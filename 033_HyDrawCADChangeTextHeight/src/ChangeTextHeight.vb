Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports ObvaRia
Imports HyDrawCAD_CommonFunction
Imports HyDrawCAD_Connections
Imports HyDrawSystem
Imports HyDrawCAD2024_Utility
Imports VestLocalization
Imports HyDrawCAD2024_LicenseCheck

Public Class ChangeTextHeight

    ''' <summary>
    ''' Created on every command run before any prompt text is read, and handed to the dialog
    ''' class through SetResourceManager before the form is built, so both the command-line
    ''' prompts and the dialog use the same resource lookup.
    ''' </summary>
    Private oResManager As ResManager

    <Autodesk.AutoCAD.Runtime.CommandMethod("HyDrawChangeTextHeight")>
    Public Sub ChangeTextHeightCommand()

        ' The license check runs before anything else, so an unlicensed run leaves the drawing
        ' untouched and never reaches selection or prompts.
        Dim objLicenseCheck As New CLicenseCheck
        Dim ErrMsg As String = String.Empty
        If objLicenseCheck.CheckLicenseOnCommandRun(ErrMsg) = False Then
            Exit Sub
        End If

        ' Get the current document
        Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument

        ' acDoc was read from the same property just above; when no drawing is open the
        ' command ends before any selection is attempted.
        If Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument Is Nothing Then
            Exit Sub
        End If
        oResManager = New ResManager

        Dim SymbolIdsCol As New ObjectIdCollection

        ' Uses the active selection or prompts for one. A result of Nothing (for example, a
        ' cancelled selection) and an empty collection are treated alike: the command ends
        ' with no changes.
        SymbolIdsCol = CCommand.SelectSymbolsPortConnectionLinesWithActiveSelection(acDoc, True, True, True, True, True, "")
        If SymbolIdsCol Is Nothing Then
            Exit Sub
        Else
            If SymbolIdsCol.Count < 1 Then
                Exit Sub
            End If
        End If

        ' Settings are read from the drawing itself. UseCommandLine chooses between the
        ' keyword/number prompt path and the modal dialog path, and the stored sizes supply
        ' the default heights for both.
        Dim oSettings As Settings = CUtility.ReadData(acDoc)

        If oSettings.UseCommandLine Then
            ' Offers one keyword per text group plus an All keyword, which is also the
            ' default, so pressing Enter means every group is updated.
            Dim PKO As New PromptKeywordOptions(oResManager.GetString("PromptoptionSpecifyItemsToUpdate"))
            PKO.Keywords.Add(oResManager.GetString("PromptoptionItemID"))
            PKO.Keywords.Add(oResManager.GetString("PromptoptionPropertyText"))
            PKO.Keywords.Add(oResManager.GetString("PromptSolenoidText"))
            PKO.Keywords.Add(oResManager.GetString("PromptoptionHoseID"))
            PKO.Keywords.Add(oResManager.GetString("PromptoptionAll"))
            PKO.Keywords.Default = oResManager.GetString("PromptoptionAll")
            Dim STSS As PromptResult = acDoc.Editor.GetKeywords(PKO)

            If STSS.Status = PromptStatus.OK Then
                Dim KeyWordPicked As String = STSS.StringResult
                ' All four flags start True, and each recognised keyword clears the other
                ' three. Any result that matches none of the four comparisons leaves every
                ' flag set, which is how All is handled. For example, picking the hose keyword
                ' leaves only UpdateHoseID True.
                Dim UpdateItemID As Boolean = True
                Dim UpdatePropertyText As Boolean = True
                Dim UpdateSolenoidText As Boolean = True
                Dim UpdateHoseID As Boolean = True
                If KeyWordPicked = oResManager.GetString("Property") Then
                    UpdateItemID = False
                    UpdateSolenoidText = False
                    UpdateHoseID = False
                ElseIf KeyWordPicked = oResManager.GetString("Item") Then
                    UpdatePropertyText = False
                    UpdateSolenoidText = False
                    UpdateHoseID = False
                ElseIf KeyWordPicked = oResManager.GetString("Solenoid") Then
                    UpdateItemID = False
                    UpdatePropertyText = False
                    UpdateHoseID = False
                ElseIf KeyWordPicked = oResManager.GetString("Hose") Then
                    UpdateItemID = False
                    UpdatePropertyText = False
                    UpdateSolenoidText = False
                End If

                ' IncludeChildItems stays False unless this prompt returns OK with the Yes
                ' keyword. A cancel here does not end the command; it goes on to the height
                ' prompt with subsystem children excluded.
                Dim PKO1 As New PromptKeywordOptions(oResManager.GetString("IncludeChildItems"))
                PKO1.Keywords.Add(oResManager.GetString("PromptOptionYes"))
                PKO1.Keywords.Add(oResManager.GetString("PromptOptionNo"))
                PKO1.Keywords.Default = oResManager.GetString("PromptOptionYes")
                Dim IncludeChildItems As Boolean = False
                Dim STSS1 As PromptResult = acDoc.Editor.GetKeywords(PKO1)
                If STSS1.Status = PromptStatus.OK Then
                    If STSS1.StringResult = oResManager.GetString("PromptOptionYes") Then
                        IncludeChildItems = True
                    End If
                End If

                ' The offered default depends on the chosen group: the item ID size from the
                ' settings when item IDs are included (All or the item keyword), otherwise the
                ' display text size. AllowZero rejects a height of 0 at the prompt.
                Dim PDO As New PromptDoubleOptions(vbLf & oResManager.GetString("PromptoptionMChangeTextHeightTo"))
                If UpdateItemID = True Then
                    PDO.DefaultValue = oSettings.ItemIDTextSize
                Else
                    PDO.DefaultValue = oSettings.DisplayTextSize
                End If
                PDO.AllowZero = False
                Dim STS As PromptDoubleResult
                STS = acDoc.Editor.GetDouble(PDO)
                ' Only an OK result applies the change. Escape at the height prompt ends the
                ' command with nothing modified. The Double value is passed into a String
                ' parameter.
                If STS.Status = PromptStatus.OK Then
                    ChangeSymbolTextHeight(acDoc, SymbolIdsCol, UpdateItemID, UpdatePropertyText, UpdateSolenoidText, UpdateHoseID, STS.Value, IncludeChildItems)
                End If
            End If

        Else
            ' Seeds the dialog with the current Item# height of the first selected object
            ' only. GetTextHeight returns empty when that object is not a block or has no
            ' Item# attribute, and the stored item ID size is used instead.
            Dim sTextHeight As String = GetTextHeight(SymbolIdsCol.Item(0))
            If sTextHeight = String.Empty Then
                sTextHeight = oSettings.ItemIDTextSize
            End If
            ' The form needs the resource manager before it is constructed, so this call must
            ' stay ahead of New FChangeTextHeight.
            FChangeTextHeight.SetResourceManager(oResManager)
            Dim oFChangeTextHeight As New FChangeTextHeight(sTextHeight)
            If Application.ShowModalDialog(oFChangeTextHeight) = System.Windows.Forms.DialogResult.OK Then
                ' Each check box maps to one flag and the child-items option. The height is
                ' passed as the raw text of the text box and is converted to Double wherever
                ' it is applied.
                ChangeSymbolTextHeight(acDoc, SymbolIdsCol, oFChangeTextHeight.chkItemID.Checked, oFChangeTextHeight.ChkDisplay.Checked, oFChangeTextHeight.chkSolenoidText.Checked, oFChangeTextHeight.ChkHoseID.Checked, oFChangeTextHeight.TxtHeight.Text, oFChangeTextHeight.chkChildItems.Checked)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies one height to every selected object inside a single document lock and a single
    ''' transaction. Block references get attribute heights changed directly and their balloons
    ''' redrawn. Envelope and connector polylines are updated through the SymbolProperty and
    ''' ConnectionProperties helpers. Subsystem blocks can pass on to
    ''' ChangeTextHeightForChildItems, which uses the same open transaction.
    ''' </summary>
    Private Sub ChangeSymbolTextHeight(ByVal acdoc As Document, ByVal SymbolIdsCol As ObjectIdCollection, ByVal UpdateItemID As Boolean, ByVal UpdatePropertyText As Boolean, ByVal UpdateSolenoidText As Boolean, ByVal UpdateHoseID As Boolean, ByVal rsltTextHeight As String, ByVal IncludeChildItems As Boolean)

        Dim Symboltemp As New SymbolProperty(acdoc)


        Dim id As Integer = 0

        ' The explicit lock lets writes happen whether the call comes from the command-line
        ' path or after the modal dialog closes.
        Using acdoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            Using acTrans As Transaction = acdoc.Database.TransactionManager.StartTransaction

                Try
                    For Each objId As ObjectId In SymbolIdsCol
                        id = id + 1
                        ' The entity is opened only for reading. Attribute references are
                        ' opened for write one at a time inside ChangeAttributeTextHeight,
                        ' which relies on acTrans still being open.
                        Dim currObj As Entity = CType(acTrans.GetObject(objId, OpenMode.ForRead), Entity)
                        If TypeOf currObj Is BlockReference Then
                            Dim blkRef As BlockReference = currObj
                            ' Accessory visibility is read once per block, before any height
                            ' changes. It decides whether accessory balloons are redrawn for
                            ' this block's AccessoryID0, AccessoryID1 and so on.
                            Dim bIsAccessoryIDVisible As Boolean = Symboltemp.IsAccessoryIDVisible(objId)
                            ' Hose handling across the two branches: item and hose on updates
                            ' hoses here; item on and hose off skips hoses but updates every
                            ' other block; item off and hose on updates only hoses in the next
                            ' block; both off changes no IDs. Non-hose blocks follow the item
                            ' flag alone.
                            If UpdateItemID = True Then
                                If Symboltemp.IsHose(blkRef) Then
                                    If UpdateHoseID = True Then
                                        ChangeAttributeTextHeight(acTrans, blkRef, rsltTextHeight, "Item#")
                                        Symboltemp.DrawBalloon(objId, False)
                                        ' Accessory attributes are tagged by index from 0. A
                                        ' count of 2 visits AccessoryID0 and AccessoryID1, and
                                        ' a count of 0 skips the loop. Each balloon is redrawn
                                        ' only after its attribute height has changed.
                                        For ii As Integer = 0 To Symboltemp.ReadAccessory(blkRef).Count - 1
                                            ChangeAttributeTextHeight(acTrans, blkRef, rsltTextHeight, "AccessoryID" & ii)
                                            If bIsAccessoryIDVisible = True Then
                                                Symboltemp.DrawAccssryBalloon(objId, True, "AccessoryID" & ii, False)
                                            End If
                                        Next
                                    End If
                                Else
                                    ChangeAttributeTextHeight(acTrans, blkRef, rsltTextHeight, "Item#")
                                    Symboltemp.DrawBalloon(objId, False)
                                    For ii As Integer = 0 To Symboltemp.ReadAccessory(blkRef).Count - 1
                                        ChangeAttributeTextHeight(acTrans, blkRef, rsltTextHeight, "AccessoryID" & ii)
                                        If bIsAccessoryIDVisible = True Then
                                            Symboltemp.DrawAccssryBalloon(objId, True, "AccessoryID" & ii, False)
                                        End If
                                    Next
                                End If
                            End If
                            'if user only select update hose ID but not Update ID
                            If UpdateHoseID = True And UpdateItemID = False Then
                                'Only update hose ID
                                If Symboltemp.IsHose(blkRef) Then 'is a hose
                                    ' This branch repeats the hose update above for the case
                                    ' where hose IDs were chosen without item IDs, so a hose
                                    ' is updated at most once per object.
                                    ChangeAttributeTextHeight(acTrans, blkRef, rsltTextHeight, "Item#")
                                    Symboltemp.DrawBalloon(objId, False)
                                    For ii As Integer = 0 To Symboltemp.ReadAccessory(blkRef).Count - 1
                                        ChangeAttributeTextHeight(acTrans, blkRef, rsltTextHeight, "AccessoryID" & ii)
                                        If bIsAccessoryIDVisible = True Then
                                            Symboltemp.DrawAccssryBalloon(objId, True, "AccessoryID" & ii, False)
                                        End If
                                    Next
                                End If

                            End If


                            ' Each display property's internal name is used as the attribute
                            ' tag to resize. AccessoryID is excluded because accessory IDs
                            ' belong to the item ID group above.
                            If UpdatePropertyText = True Then
                                Dim oComponent As New Component
                                Symboltemp.ReadData(blkRef, oComponent)
                                For Each oDPS As DisplayPropertySpec In oComponent.Symbol.DisplayProperties
                                    If oDPS.InternalName <> "AccessoryID" Then
                                        ChangeAttributeTextHeight(acTrans, blkRef, rsltTextHeight, oDPS.InternalName)
                                    End If
                                Next
                            End If

                            If UpdateSolenoidText = True Then
                                ' Works purely by tag pattern, so any ID or function attribute
                                ' that is not an accessory is resized, whether or not the
                                ' block is a solenoid.
                                ChangeSolenoidTextHeight(acTrans, blkRef, rsltTextHeight)
                            End If

                            ' Children are only visited for blocks recognised as valid
                            ' subsystems, and only when requested. They share this
                            ' transaction, so an AutoCAD error inside them also rolls back the
                            ' top-level changes.
                            If Symboltemp.IsValidSubSystem(blkRef) Then
                                If IncludeChildItems = True Then
                                    ChangeTextHeightForChildItems(acdoc, Symboltemp, acTrans, blkRef, rsltTextHeight, IncludeChildItems, UpdateItemID, UpdatePropertyText, UpdateSolenoidText, UpdateHoseID)
                                End If
                            End If

                        ElseIf TypeOf currObj Is Polyline Then
                            Dim plyLine As Polyline = currObj
                            ' Envelope text lives on the polyline and is updated through the
                            ' helper by name. ItemID covers the item ID, and AccessoryIDn
                            ' covers accessory n. A balloon is drawn only for accessories
                            ' whose ShowItemID is set.
                            If Symboltemp.IsEnvelope(plyLine) Then
                                If UpdateItemID = True Then
                                    Symboltemp.UpdateEnvelopeDisplayTextHeight(plyLine.ObjectId, "ItemID", rsltTextHeight)
                                    Dim oAccessories As Accessories = Symboltemp.ReadAccessory(plyLine)
                                    For accID As Integer = 0 To oAccessories.Count - 1
                                        Symboltemp.UpdateEnvelopeDisplayTextHeight(plyLine.ObjectId, "AccessoryID" & accID, rsltTextHeight)
                                        Dim balloonType As Settings.EnumBalloonType = Symboltemp.GetBalloonType(plyLine.ObjectId, False, True)
                                        If oAccessories(accID).ShowItemID Then
                                            Symboltemp.DrawEnvelopeAccssryBalloon(acTrans, plyLine, "AccessoryID" & accID, balloonType)
                                        End If
                                    Next
                                End If

                                If UpdatePropertyText = True Then
                                    Dim oEnv As New Envelope
                                    Symboltemp.ReadData(plyLine, oEnv)
                                    For Each oDPS As DisplayPropertySpec In oEnv.Symbol.DisplayProperties
                                        If oDPS.InternalName <> "AccessoryID" Then
                                            Symboltemp.UpdateEnvelopeDisplayTextHeight(plyLine.ObjectId, oDPS.InternalName, rsltTextHeight)
                                        End If
                                    Next
                                End If
                            ElseIf Symboltemp.IsHyDrawConnector(plyLine) Then
                                ' A new ConnectionProperties is created for each connector
                                ' polyline. It both reads the connection data and applies the
                                ' height to its named display texts.
                                Dim oConnectionProperties As New ConnectionProperties(acdoc)
                                If UpdateItemID = True Then
                                    oConnectionProperties.UpdateDisplayTextHeight(plyLine, "ItemID", rsltTextHeight)
                                    Dim oAccessories As Accessories = Symboltemp.ReadAccessory(plyLine)
                                    For accID As Integer = 0 To oAccessories.Count - 1
                                        oConnectionProperties.UpdateDisplayTextHeight(plyLine, "AccessoryID" & accID, rsltTextHeight)
                                        Dim balloonType As Settings.EnumBalloonType = Symboltemp.GetBalloonType(plyLine.ObjectId, True, False)
                                        If oAccessories(accID).ShowItemID Then
                                            Symboltemp.DrawAccssryBalloon(plyLine.ObjectId, "AccessoryID" & accID, balloonType)
                                        End If
                                    Next
                                End If

                                If UpdatePropertyText = True Then
                                    Dim oConnection As New Connection
                                    oConnectionProperties.ReadData(plyLine, oConnection)
                                    For Each oDPS As DisplayPropertySpec In oConnection.Symbol.DisplayProperties
                                        If oDPS.InternalName <> "AccessoryID" Then
                                            oConnectionProperties.UpdateDisplayTextHeight(plyLine, oDPS.InternalName, rsltTextHeight)
                                        End If
                                    Next
                                End If

                                oConnectionProperties = Nothing
                            End If
                        End If
                    Next

                    ' The commit happens only after every selected object has been processed,
                    ' so the changes made through this transaction land together.
                    acTrans.Commit()
                Catch ex As System.Exception
                    ' An error anywhere in the loop rolls back this
                    ' transaction's changes. The exception message is shown on the command
                    ' line.
                    acTrans.Abort()
                    acdoc.Editor.WriteMessage(vbLf & ex.Message)
                End Try
            End Using
        End Using
    End Sub


    ''' <summary>
    ''' Applies the same groups to the direct entities of a subsystem's block definition. The
    ''' requested height is first rescaled by the subsystem's X scale so the result suits the
    ''' scaled insertion. Changes are made to the definition, so every reference to that
    ''' definition shows them. Nested blocks are handled as symbols and are not descended into.
    ''' </summary>
    Private Sub ChangeTextHeightForChildItems(ByVal acDoc As Document, ByVal oSymbolProperty As SymbolProperty, ByVal acTrans As Transaction, ByVal oSubSys As BlockReference, ByVal rsltTextHeight As String, ByVal IncludeChildItems As Boolean, ByVal UpdateItemID As Boolean, ByVal UpdatePropertyText As Boolean, ByVal UpdateSolenoidText As Boolean, ByVal UpdateHoseID As Boolean)
        ' Only the X scale is used. For a requested height of 2.5, a scale of 0.5 gives 2.5 /
        ' 0.5 = 5 and a scale of 2 gives 2.5 / 2 = 1.25. A scale of exactly 1 leaves the height
        ' unchanged.
        Dim sf As Double = oSubSys.ScaleFactors.X
        rsltTextHeight = CDbl(rsltTextHeight) / sf
        ' Iterating the block table record yields the ObjectIds of the entities that make up
        ' the subsystem definition.
        Dim oSubSysBlkTbl As BlockTableRecord = acTrans.GetObject(oSubSys.BlockTableRecord, OpenMode.ForRead)

        For Each oObj As ObjectId In oSubSysBlkTbl
            Dim acObj As DBObject = acTrans.GetObject(oObj, OpenMode.ForRead)
            If TypeOf acObj Is BlockReference Then
                Dim oSymbol As BlockReference = acObj
                ' Here item IDs are updated on every child block, hoses included, without the
                ' hose check used at the top level. Balloons and accessory balloons use the
                ' subsystem-child drawing routines, with no visibility test.
                If UpdateItemID = True Then
                    ChangeAttributeTextHeight(acTrans, oSymbol, rsltTextHeight, "Item#")
                    oSymbolProperty.DrawBalloonForSubsystemChild(oSymbol.ObjectId)

                    For ii As Integer = 0 To oSymbolProperty.ReadAccessory(oSymbol).Count - 1
                        ChangeAttributeTextHeight(acTrans, oSymbol, rsltTextHeight, "AccessoryID" & ii)
                        oSymbolProperty.DrawAccssryBalloonForSubsystemChild(oSymbol.ObjectId, "AccessoryID" & ii)
                    Next
                End If

                ' Child hoses are updated whenever hose IDs are requested, independently of
                ' the item ID flag above.
                If UpdateHoseID = True And oSymbolProperty.IsHose(oSymbol) = True Then 'update Hose ID
                    ChangeAttributeTextHeight(acTrans, oSymbol, rsltTextHeight, "Item#")
                    oSymbolProperty.DrawBalloonForSubsystemChild(oSymbol.ObjectId)
                    For ii As Integer = 0 To oSymbolProperty.ReadAccessory(oSymbol).Count - 1
                        ChangeAttributeTextHeight(acTrans, oSymbol, rsltTextHeight, "AccessoryID" & ii)
                        oSymbolProperty.DrawAccssryBalloonForSubsystemChild(oSymbol.ObjectId, "AccessoryID" & ii)
                    Next

                End If

                ' Child property text follows the top-level rule: every display property
                ' except AccessoryID, resized by internal name as the attribute tag.
                If UpdatePropertyText = True Then
                    Dim oComponent As New Component
                    oSymbolProperty.ReadData(oSymbol, oComponent)
                    For Each oDPS As DisplayPropertySpec In oComponent.Symbol.DisplayProperties
                        If oDPS.InternalName <> "AccessoryID" Then
                            ChangeAttributeTextHeight(acTrans, oSymbol, rsltTextHeight, oDPS.InternalName)
                        End If
                    Next
                End If

                If UpdateSolenoidText = True Then
                    ChangeSolenoidTextHeight(acTrans, oSymbol, rsltTextHeight)
                End If

            ElseIf TypeOf acObj Is Polyline Then
                Dim plyLine As Polyline = acObj
                ' Child envelopes use the ForChild variant for the item and accessory IDs. An
                ' accessory balloon is drawn for every accessory index, with no ShowItemID
                ' test.
                If oSymbolProperty.IsEnvelope(plyLine) Then
                    If UpdateItemID = True Then
                        oSymbolProperty.UpdateEnvelopeDisplayTextHeightForChild(plyLine.ObjectId, "ItemID", rsltTextHeight)

                        For accID As Integer = 0 To oSymbolProperty.ReadAccessory(plyLine).Count - 1
                            oSymbolProperty.UpdateEnvelopeDisplayTextHeightForChild(plyLine.ObjectId, "AccessoryID" & accID, rsltTextHeight)
                            Dim balloonType As Settings.EnumBalloonType = oSymbolProperty.GetBalloonType(plyLine.ObjectId, True, True)
                            oSymbolProperty.DrawEnvelopeAccssryBalloonForChild(acTrans, plyLine, "AccessoryID" & accID, balloonType)

                        Next
                    End If

                    If UpdatePropertyText = True Then
                        Dim oEnv As New Envelope
                        oSymbolProperty.ReadData(plyLine, oEnv)
                        For Each oDPS As DisplayPropertySpec In oEnv.Symbol.DisplayProperties
                            If oDPS.InternalName <> "AccessoryID" Then
                                oSymbolProperty.UpdateEnvelopeDisplayTextHeight(plyLine.ObjectId, oDPS.InternalName, rsltTextHeight)
                            End If
                        Next
                    End If
                ElseIf oSymbolProperty.IsHyDrawConnector(plyLine) Then

                    ' Child connectors are handled like top-level ones, with one helper
                    ' instance per polyline and balloons drawn through the subsystem-child
                    ' routine.
                    Dim oConnectionProperties As New ConnectionProperties(acDoc)
                    If UpdateItemID = True Then
                        oConnectionProperties.UpdateDisplayTextHeight(plyLine, "ItemID", rsltTextHeight)
                        For accID As Integer = 0 To oSymbolProperty.ReadAccessory(plyLine).Count - 1
                            oConnectionProperties.UpdateDisplayTextHeight(plyLine, "AccessoryID" & accID, rsltTextHeight)
                            Dim balloonType As Settings.EnumBalloonType = oSymbolProperty.GetBalloonType(plyLine.ObjectId, True, False)
                            oSymbolProperty.DrawAccssryBalloonForSubsystemChild(plyLine.ObjectId, "AccessoryID" & accID, balloonType)
                        Next

                    End If

                    If UpdatePropertyText = True Then
                        Dim oConnection As New Connection
                        oConnectionProperties.ReadData(plyLine, oConnection)
                        For Each oDPS As DisplayPropertySpec In oConnection.Symbol.DisplayProperties
                            If oDPS.InternalName <> "AccessoryID" Then
                                oConnectionProperties.UpdateDisplayTextHeight(plyLine, oDPS.InternalName, rsltTextHeight)
                            End If
                        Next
                    End If

                    oConnectionProperties = Nothing


                End If
            End If
        Next

        'Regen the database
        acDoc.Editor.Regen()
        ' The regen and screen update run once per processed subsystem, while the outer
        ' transaction is still open.
        acDoc.Editor.UpdateScreen()

    End Sub

    ''' <summary>
    ''' Returns the Item# attribute height as a string for the dialog's initial value, or an
    ''' empty string when none is found. Only reading happens, so leaving the Using block on the
    ''' early Return disposes the transaction uncommitted without losing anything.
    ''' </summary>
    Private Function GetTextHeight(ByVal objid As ObjectId) As String

        Using acTrans As Transaction = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction
            Try

                ' When the object is not a block reference, the cast throws; the Catch turns
                ' that into the empty-string result.
                Dim attColl As AttributeCollection = CType(acTrans.GetObject(objid, OpenMode.ForRead), BlockReference).AttributeCollection
                For Each attID As ObjectId In attColl
                    Dim blkAttRef As AttributeReference = acTrans.GetObject(attID, OpenMode.ForRead)
                    ' The tag comparison is case-insensitive, and the first Item# attribute
                    ' found wins.
                    If blkAttRef.Tag.ToUpper = "ITEM#" Then
                        Return blkAttRef.Height
                    End If
                Next
                acTrans.Commit()
            Catch ex As Exception
                acTrans.Abort()
            End Try
        End Using

        Return String.Empty
    End Function

    'This subroutine change a specific attributes text height
    Private Sub ChangeAttributeTextHeight(ByVal acTrans As Transaction, ByVal blkRef As BlockReference,
                                   ByVal TextHeight As Double, ByVal ItemName As String)

        ' Sets the height of the first attribute whose tag matches ItemName, ignoring case. A
        ' TextHeight given as a string by the callers is converted to Double at the call.
        Dim attColl As AttributeCollection = blkRef.AttributeCollection
        For Each objID As ObjectId In attColl
            ' Every attribute visited before the match is also opened for write, so this needs
            ' the caller's transaction to be open and the document locked.
            Dim blkAttRef As AttributeReference = acTrans.GetObject(objID, OpenMode.ForWrite)
            If blkAttRef.Tag.ToUpper = ItemName.ToUpper Then
                'Change the text height
                blkAttRef.Height = TextHeight
                'Adjust accordingly
                blkAttRef.AdjustAlignment(HostApplicationServices.WorkingDatabase)
                ' Returning on the first match means any later attribute with the same tag
                ' keeps its height. When no tag matches, nothing changes.
                Return
            End If
        Next
    End Sub

    'This subroutine change a solenoid text height
    Private Sub ChangeSolenoidTextHeight(ByVal acTrans As Transaction, ByVal blkRef As BlockReference,
                                    ByVal TextHeight As Double)

        ' Resizes every non-accessory attribute whose tag contains ID or FUNCTION, ignoring
        ' case. For example, a tag such as SolenoidID or Function1 is resized, while
        ' AccessoryID1 contains ID but is skipped by the accessory test.
        Dim attColl As AttributeCollection = blkRef.AttributeCollection
        For Each objID As ObjectId In attColl
            Dim blkAttRef As AttributeReference = acTrans.GetObject(objID, OpenMode.ForWrite)
            ' Unlike ChangeAttributeTextHeight, this does not stop at the first match. All
            ' qualifying attributes on the block are resized, and AdjustAlignment recomputes
            ' each one's alignment so justified text keeps its anchor at the new height.
            If blkAttRef.Tag.ToUpper.Contains("ID".ToUpper) Or blkAttRef.Tag.ToUpper.Contains("Function".ToUpper) Then
                If Not blkAttRef.Tag.ToUpper.Contains("Accessory".ToUpper) Then
                    'Change the text height
                    blkAttRef.Height = TextHeight
                    'Adjust accordingly
                    blkAttRef.AdjustAlignment(HostApplicationServices.WorkingDatabase)
                End If

            End If
        Next
    End Sub

End Class
