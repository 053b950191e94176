Imports ObvaRia
Imports System.Xml.Serialization
Imports HyDrawCAD_Exception
Imports VestLocalization
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports HyDrawCAD2024_Utility
Imports HyDrawCAD2024_Utility.CUtility
Imports System.IO
Imports HyDrawSystem
Imports HyDrawCAD_CommonFunction
Imports HyDrawCAD_PropertyManager
''' <summary>
''' Runs the whole update from the parts source: it keeps one HyDSystem as the shared collection for
''' a single command run. ReadSymbols and ReadSystemAccessories fill it, the FetchFromERP dialog
''' receives it, and SavePropertiesProperties writes its contents back into the symbols through
''' oSymbolProperty.
''' </summary>
Public Class clsERPInterface
    ''' <summary>
    ''' Replaced with a new HyDSystem on every run of the command, so items collected in an earlier
    ''' run are never carried into the next one.
    ''' </summary>
    Dim WithEvents HyDrSystem As HyDSystem
    ''' <summary>
    ''' Bound to the active document at the start of each run; every read and save method below uses
    ''' it, so it must be set before any of them is called.
    ''' </summary>
    Dim oSymbolProperty As SymbolProperty
    Public HyDrawMsgCaption As String
    ''' <summary>
    ''' Supplies ERPIsOnline and ERPPath for the start-up checks, and ERPSearchUsingModelCode, which
    ''' decides whether PartNumber or ModelCode is the key that marks an item as having part data.
    ''' </summary>
    Dim oConfig As New CUtility

    ''' <summary>
    ''' Shared across instances and replaced in both the constructor and the command; the dialogs
    ''' get the same instance through their SetResourceManager calls.
    ''' </summary>
    Public Shared oResManager As ResManager
    Public Sub New()

        oResManager = New ResManager
        HyDrawMsgCaption = oResManager.GetString("UpdateFromExcel")


    End Sub

    ''' <summary>
    ''' Flow is: check the parts-source configuration, select symbols, ask which item kinds to
    ''' include, collect the matching items, show the fetch dialog, and write back only when that
    ''' dialog returns OK.
    ''' </summary>
    <Autodesk.AutoCAD.Runtime.CommandMethod("UpdateFromExcel")>
    Public Sub RefreshERPproperties()
        oResManager = New ResManager
        HyDrawMsgCaption = oResManager.GetString("UpdateFromExcel")
        Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        ' In online mode a configured path requires the user to pass the ValidateUser dialog
        ' first; with no path, only the message is shown and the command goes on to symbol
        ' selection.
        If oConfig.ERPIsOnline Then
            If oConfig.ERPPath <> String.Empty Then
                ValidateUser.SetResourceManager(oResManager)
                Dim fOnlineUser As New ValidateUser
                If fOnlineUser.ShowDialog() <> DialogResult.OK Then Exit Sub
            Else
                MsgBox(oResManager.GetString("ServiceURLIsNotDefinedForOnlineERP"), , HyDrawMsgCaption)
            End If
        Else
            ' Offline with no path, the settings command is queued and this command ends; the
            ' trailing space in the string acts as Enter, and the queued command runs after this
            ' one returns.
            If oConfig.ERPPath = String.Empty Then
                MsgBox(oResManager.GetString("ErpPathIsNotDefined"), , HyDrawMsgCaption)

                acDoc.SendStringToExecute("UpdateFromExcelSetting ", True, False, True)
                Exit Sub
            End If
        End If

        If acDoc IsNot Nothing Then

            Dim acSSet As New ObjectIdCollection
            ' SelectSymbols fills acSSet; a False result or an empty selection ends the command
            ' without any message.
            If CCommand.SelectSymbols(acDoc, acSSet, True) Then
                If acSSet.Count > 0 Then

                    Dim oSettings As Settings
                    oSettings = ReadData(acDoc)
                    ' Defaults before the prompt: components only. GetItemsIncluded overwrites
                    ' these through ByRef, and some of its answers change only part of them, so
                    ' these values also serve as its fallbacks.
                    Dim IncludeComponents As Boolean = True
                    Dim IncludeCompAccessories As Boolean = False
                    Dim IncludeSystemAccessories As Boolean = False
                    Dim IncludeSubChildItem As Boolean = False
                    Dim IncludeIncludeSubChildComponentAcc As Boolean = False
                    If GetItemsIncluded(acDoc, IncludeComponents, IncludeCompAccessories, IncludeSystemAccessories, IncludeSubChildItem, IncludeIncludeSubChildComponentAcc) Then

                        ' The child-accessory flag alone starts no reading; at least one of the
                        ' other four flags must be set.
                        If IncludeComponents Or IncludeCompAccessories Or IncludeSystemAccessories Or IncludeSubChildItem Then
                            oSymbolProperty = New SymbolProperty(acDoc)
                            HyDrSystem = New HyDSystem
                            ' Components, envelopes and ports come only from the selection; system
                            ' accessories come from drawing-wide data, so they are read even when
                            ' no selected symbol qualifies.
                            If IncludeComponents Or IncludeCompAccessories Or IncludeSubChildItem Then
                                ReadSymbols(acSSet, IncludeCompAccessories, IncludeSubChildItem, IncludeIncludeSubChildComponentAcc)

                            End If
                            If IncludeSystemAccessories Then
                                ReadSystemAccessories()
                            End If

                            ' Every collection is empty when no selected item, and no system
                            ' accessory, carried a non-empty part key, so there is nothing to send
                            ' to the dialog.
                            If HyDrSystem.Components.Count = 0 And HyDrSystem.Ports.Count = 0 And HyDrSystem.Connections.Count = 0 And HyDrSystem.Envelopes.Count = 0 And HyDrSystem.Accessories.Count = 0 Then
                                MsgBox(oResManager.GetString("NoComponentOrAccessoryInSpecifiedSelection"), , HyDrawMsgCaption)
                                Exit Sub
                            End If
                            FetchFromERP.SetResourceManager(oResManager)
                            ' The dialog gets the same HyDSystem instance that is saved
                            ' afterwards, so the values written are whatever its collections hold
                            ' when the dialog closes.
                            Dim fFetchFromERPDialog As New FetchFromERP(HyDrSystem, IncludeComponents, IncludeCompAccessories, IncludeSystemAccessories, IncludeSubChildItem, IncludeIncludeSubChildComponentAcc)
                            If fFetchFromERPDialog.ShowDialog = DialogResult.OK Then
                                ' The child-item flags are not passed on: child components were
                                ' added to Components, so they are saved by the component loop.
                                SavePropertiesProperties(HyDrSystem, acDoc, IncludeComponents, IncludeCompAccessories, IncludeSystemAccessories)
                            End If

                        End If
                    End If
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Shows a keyword prompt and sets the five ByRef flags from the answer; returns False on
    ''' cancel. The returned keyword is tested as a substring of each localized option, in the order
    ''' used below, and the first match wins.
    ''' </summary>
    Private Shared Function GetItemsIncluded(ByVal acDoc As Document, ByRef IncludeComponents As Boolean, ByRef IncludeComponentAccessories As Boolean, ByRef IncludeSystemAccessories As Boolean, ByRef IncludeSubChildItem As Boolean, ByRef IncludeSubChildItemAcc As Boolean) As Boolean
        ' A local ResManager, separate from the shared field.
        Dim oResManager As New ResManager
        Dim pKeyOpts2 As New PromptKeywordOptions(oResManager.GetString("SpecifyItemsIncluded"))
        pKeyOpts2.Keywords.Add(oResManager.GetString("PromptoptionComponents"))
        pKeyOpts2.Keywords.Add(oResManager.GetString("PromptoptionAccessories"))
        pKeyOpts2.Keywords.Add(oResManager.GetString("iNcludesChildItems"))
        pKeyOpts2.Keywords.Add(oResManager.GetString("PromptoptionIncludeAll"))

        pKeyOpts2.Keywords.Add(oResManager.GetString("PromptoptionMoreOptions"))
        ' The default keyword is Include All, which sets every flag.
        pKeyOpts2.Keywords.Default = oResManager.GetString("PromptoptionIncludeAll")
        pKeyOpts2.AllowNone = False
        Dim pKeyRes2 As PromptResult = acDoc.Editor.GetKeywords(pKeyOpts2)

        If pKeyRes2.Status = PromptStatus.OK Then
            ' Child items sets only components and child items; the other flags keep the caller's
            ' values, which are False in RefreshERPproperties.
            If oResManager.GetString("iNcludesChildItems").Contains(pKeyRes2.StringResult) Then
                IncludeComponents = True
                IncludeSubChildItem = True
                Return True
            ElseIf oResManager.GetString("PromptoptionInclude").Contains(pKeyRes2.StringResult) Or oResManager.GetString("PromptoptionIncludeAll").Contains(pKeyRes2.StringResult) Then
                IncludeComponents = True
                IncludeComponentAccessories = True
                IncludeSystemAccessories = True
                IncludeSubChildItem = True
                IncludeSubChildItemAcc = True
                Return True

            ElseIf oResManager.GetString("PromptoptionComponents").Contains(pKeyRes2.StringResult) Then
                IncludeComponents = True
                IncludeComponentAccessories = False
                IncludeSystemAccessories = False
                IncludeSubChildItem = False
                IncludeSubChildItemAcc = False
                Return True

            ElseIf oResManager.GetString("PromptoptionAccessories").Contains(pKeyRes2.StringResult) Then
                IncludeComponents = False
                IncludeComponentAccessories = True
                IncludeSystemAccessories = True
                IncludeSubChildItem = False
                IncludeSubChildItemAcc = False
                Return True

            ElseIf oResManager.GetString("PromptoptionMoreOptions").Contains(pKeyRes2.StringResult) Then
                Dim pKeyOptsMA As New PromptKeywordOptions("")
                pKeyOptsMA.Message = oResManager.GetString("PromptOptionIncludeComponents")
                pKeyOptsMA.Keywords.Add(oResManager.GetString("PromptDoptionYes"))
                pKeyOptsMA.Keywords.Add(oResManager.GetString("PromptDoptionNo"))
                pKeyOptsMA.Keywords.Default = oResManager.GetString("PromptDoptionYes")
                Dim pKeyROpts As PromptResult = acDoc.Editor.GetKeywords(pKeyOptsMA)
                If pKeyROpts.Status = PromptStatus.OK Then
                    If pKeyROpts.StringResult = oResManager.GetString("PromptDoptionYes") Then
                        IncludeComponents = True
                    Else
                        IncludeComponents = False
                    End If
                Else
                    Return False
                End If


                ' The same Yes/No keywords and default are reused; only the message changes.
                pKeyOptsMA.Message = oResManager.GetString("PromptMIncludeComponentAccessories")
                pKeyROpts = acDoc.Editor.GetKeywords(pKeyOptsMA)
                If pKeyROpts.Status = PromptStatus.OK Then
                    If pKeyROpts.StringResult = oResManager.GetString("PromptDoptionYes") Then
                        IncludeComponentAccessories = True

                    Else
                        IncludeComponentAccessories = False

                    End If
                Else
                    Return False
                End If

                ' The child-item question is asked only if components or component accessories are
                ' included; otherwise both child flags keep the caller's values. Child accessories
                ' follow the accessory answer, e.g. components Yes, accessories No, children Yes
                ' gives child items True and child accessories False.
                If IncludeComponentAccessories Or IncludeComponents Then
                    pKeyOptsMA.Message = oResManager.GetString("IncludeChildItems")
                    pKeyROpts = acDoc.Editor.GetKeywords(pKeyOptsMA)
                    If pKeyROpts.Status = PromptStatus.OK Then
                        If pKeyROpts.StringResult = oResManager.GetString("PromptDoptionYes") Then
                            IncludeSubChildItem = True
                            If IncludeComponentAccessories Then
                                IncludeSubChildItemAcc = True
                            Else
                                IncludeSubChildItemAcc = False
                            End If

                        Else
                            IncludeSubChildItem = False
                            IncludeSubChildItemAcc = False
                        End If
                    Else
                        Return False
                    End If
                Else

                End If
                ' System accessories are asked about in every case, independent of the earlier
                ' answers.
                pKeyOptsMA.Message = oResManager.GetString("PromptMIncludeSystemAccessories")
                pKeyROpts = acDoc.Editor.GetKeywords(pKeyOptsMA)
                If pKeyROpts.Status = PromptStatus.OK Then
                    If pKeyROpts.StringResult = oResManager.GetString("PromptDoptionYes") Then
                        IncludeSystemAccessories = True
                    Else
                        IncludeSystemAccessories = False
                    End If
                Else
                    Return False
                End If
                Return True
            End If

        Else

            ' Reached when the main prompt is cancelled or fails.
            Return False
        End If
        ' Reached only when the prompt succeeded but its result matched none of the options; the
        ' function then ends with the default False.
        oResManager = Nothing


    End Function
    ''' <summary>
    ''' Writes the collected data back inside one transaction under a document lock. Each item's
    ''' symbol is found from its ShapeID handle. Components, envelopes, ports and system accessories
    ''' are written in that order, and only a final commit keeps them, so an AutoCAD exception
    ''' aborts every write.
    ''' </summary>
    Private Sub SavePropertiesProperties(ByVal selHyDrawSystem As HyDSystem, ByVal acdoc As Document, ByVal IncludeComponents As Boolean, ByVal IncludeCompAccessories As Boolean, ByVal IncludeSystemAccessories As Boolean)
        Dim NoItemProcessed As Integer = 0
        Dim CountTotal As Integer = selHyDrawSystem.Components.Count + selHyDrawSystem.Ports.Count + _
                                    selHyDrawSystem.Connections.Count + selHyDrawSystem.Accessories.Count + selHyDrawSystem.Envelopes.Count
        Dim oTransaction As Transaction = acdoc.Database.TransactionManager.StartTransaction()
        Dim acLckDoc As DocumentLock


        ' The lock is held for the whole write and released in Finally, together with disposal of
        ' the transaction.
        acLckDoc = acdoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Try

            Dim index As Integer

            For index = 0 To selHyDrawSystem.Components.Count - 1

                ' The stored ShapeID is turned back into a Handle to locate the symbol's ObjectId
                ' in the current database.
                Dim acObjId As ObjectId = acdoc.Database.GetObjectId(False, New Autodesk.AutoCAD.DatabaseServices.Handle(selHyDrawSystem.Components(index).Symbol.ShapeID), 0)
                Dim oBlockRef As Entity = oTransaction.GetObject(acObjId, OpenMode.ForWrite)

                ' Model properties are written only when components are included, and accessories
                ' only when component accessories are included and the list is not empty.
                ' UpdateSymbolProperty still runs for every component.
                If IncludeComponents Then
                    oSymbolProperty.SaveModelProperties(oBlockRef, selHyDrawSystem.Components(index).ModelData)
                    oSymbolProperty.UpdateAllDisplayPropertyValue(oBlockRef.ObjectId)
                End If


                If IncludeCompAccessories Then
                    If selHyDrawSystem.Components(index).Accessories.Count > 0 Then
                        oSymbolProperty.SaveAccessories(oBlockRef, selHyDrawSystem.Components(index).Accessories)
                    End If
                End If
                ' Adds one; the counter is not read anywhere in this method.
                NoItemProcessed += +1
                Call HyDrawCAD_PropertyManager.HyDrawPropertyManager.UpdateSymbolProperty(acObjId)
            Next
            ' Envelopes use the envelope-specific save methods but follow the same flags as
            ' components.
            For index = 0 To selHyDrawSystem.Envelopes.Count - 1
                Dim acObjId As ObjectId = acdoc.Database.GetObjectId(False, New Autodesk.AutoCAD.DatabaseServices.Handle(selHyDrawSystem.Envelopes(index).Symbol.ShapeID), 0)
                Dim oBlockRef As Entity = oTransaction.GetObject(acObjId, OpenMode.ForWrite)

                If IncludeComponents Then
                    oSymbolProperty.SaveEnvelopeModelProperties(oBlockRef, selHyDrawSystem.Envelopes(index).ModelData)
                    oSymbolProperty.UpdateAllDisplayPropertyValue(oBlockRef.ObjectId)
                End If

                If IncludeCompAccessories Then
                    If selHyDrawSystem.Envelopes(index).Accessories.Count > 0 Then
                        oSymbolProperty.SaveEnvelopeAccessories(oBlockRef, selHyDrawSystem.Envelopes(index).Accessories)
                    End If
                End If
                NoItemProcessed += +1

                Call HyDrawCAD_PropertyManager.HyDrawPropertyManager.UpdateSymbolProperty(acObjId)
            Next
            ' Ports are collected only when component accessories are included, and only their
            ' accessories are written back.
            If IncludeCompAccessories Then
                For index = 0 To selHyDrawSystem.Ports.Count - 1
                    Dim acObjId As ObjectId = acdoc.Database.GetObjectId(False, New Autodesk.AutoCAD.DatabaseServices.Handle(selHyDrawSystem.Ports(index).Symbol.ShapeID), 0)
                    Dim oBlockRef As Entity = oTransaction.GetObject(acObjId, OpenMode.ForWrite)
                    If selHyDrawSystem.Ports(index).Accessories.Count > 0 Then
                        oSymbolProperty.SaveAccessories(oBlockRef, selHyDrawSystem.Ports(index).Accessories)
                    End If
                    NoItemProcessed += +1

                    Call HyDrawCAD_PropertyManager.HyDrawPropertyManager.UpdateSymbolProperty(acObjId)
                Next
            End If
            ' System accessories belong to no symbol, so there is no handle lookup; the whole
            ' collection is saved in one call.
            If IncludeSystemAccessories Then
                If selHyDrawSystem.Accessories.Count > 0 Then
                    oSymbolProperty.SaveSystemAccessory(selHyDrawSystem.Accessories)
                    Call HyDrawCAD_PropertyManager.HyDrawPropertyManager.UpdateSystemAccessories()
                End If
            End If


            oTransaction.Commit()


        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ' Only AutoCAD runtime exceptions are caught here; the abort discards every change
            ' made in this method.
            oTransaction.Abort()
            MsgBox(ex.Message, MsgBoxStyle.Critical, HyDrawMsgCaption)
        Finally
            acLckDoc.Dispose()
            oTransaction.Dispose()


        End Try

    End Sub
    ''' <summary>
    ''' Loads the drawing's system accessories into HyDrSystem, then drops those whose active key is
    ''' empty. The loop runs backward so a removal cannot shift unvisited items: with three items,
    ''' removing index 1 still leaves index 0 in place for the next step.
    ''' </summary>
    Private Sub ReadSystemAccessories()

        oSymbolProperty.ReadSystemAccessory(HyDrSystem)

        If HyDrSystem.Accessories.Count > 0 Then
            For N = HyDrSystem.Accessories.Count - 1 To 0 Step -1
                Dim vAccessory As Accessory = HyDrSystem.Accessories.Item(N)
                ' The key follows the same setting as CompoModelExists: PartNumber normally,
                ' ModelCode when the search uses model codes.
                If oConfig.ERPSearchUsingModelCode = False Then
                    If vAccessory.ModelData.Item("PartNumber").Value = String.Empty Then
                        HyDrSystem.Accessories.RemoveItem(vAccessory)
                    End If
                Else
                    If vAccessory.ModelData.Item("ModelCode").Value = String.Empty Then
                        HyDrSystem.Accessories.RemoveItem(vAccessory)
                    End If
                End If
            Next
        End If


    End Sub
    ''' <summary>
    ''' Opens each selected entity read-only in one transaction and sorts it as a port, an envelope
    ''' or a component. Items are added only when they carry a part key. Always returns True,
    ''' because the early False is overwritten at the end.
    ''' </summary>
    Private Function ReadSymbols(ByVal SelectedSymbolsId As ObjectIdCollection, ByVal IncludeComponentAccessories As Boolean, ByVal IncludeSubChildItems As Boolean, ByVal IncludeSubChildItemAcc As Boolean) As Boolean
        Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database


        Dim acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()
        Dim oEntity As Entity
        Try
            Dim acObjAName As Object

            ReadSymbols = False
            For Each acObjAName In SelectedSymbolsId
                Dim acObjData As Object = Nothing

                oEntity = acTrans.GetObject(acObjAName, OpenMode.ForRead)

                ' Entities that are not valid symbols are skipped without a message.
                If oSymbolProperty.IsValidSymbol(oEntity) Then
                    ' Ports are read only for their accessories, so they are skipped unless
                    ' component accessories are included.
                    If oSymbolProperty.IsPortSymbol(oEntity) Then
                        If IncludeComponentAccessories Then
                            acObjData = New Port : oSymbolProperty.ReadData(oEntity, acObjData)
                            If AcceryModelExists(acObjData) Then HyDrSystem.Ports.Add(acObjData)
                            acObjData = Nothing
                        End If
                    ElseIf oSymbolProperty.IsEnvelope(oEntity) Then
                        ' An envelope qualifies by its own key, or by an accessory key when
                        ' accessories are included.
                        acObjData = New Envelope : oSymbolProperty.ReadData(oEntity, acObjData)
                        If IncludeComponentAccessories Then
                            If CompoModelExists(acObjData) Or AcceryModelExists(acObjData) Then HyDrSystem.Envelopes.Add(acObjData)

                        Else
                            If CompoModelExists(acObjData) Then HyDrSystem.Envelopes.Add(acObjData)
                        End If
                        acObjData = Nothing
                    Else
                        ' Components with a key are added even when components are excluded; the
                        ' save step then writes only their accessories, because it checks
                        ' IncludeComponents again.
                        acObjData = New Component : oSymbolProperty.ReadData(oEntity, acObjData)
                        If IncludeComponentAccessories Then
                            If CompoModelExists(acObjData) Or AcceryModelExists(acObjData) Then HyDrSystem.Components.Add(acObjData)
                        Else
                            If CompoModelExists(acObjData) Then HyDrSystem.Components.Add(acObjData)
                        End If
                        ' Child items are read from the block definition of this component only
                        ' when it is a valid subsystem.
                        If IncludeSubChildItems Then
                            If oSymbolProperty.IsValidSubSystem(oEntity) Then
                                IncludeSubChildItem(oEntity, IncludeSubChildItemAcc)
                            End If
                        End If

                        acObjData = Nothing
                    End If
                End If
            Next
            ' Committing the read-only transaction ends it normally; no entity was opened for
            ' write.
            acTrans.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            acTrans.Abort()
        Finally

            acTrans.Dispose()


        End Try
        Return True
    End Function

    ''' <summary>
    ''' Walks the entities in the block definition of one component's block reference and adds each
    ''' valid symbol as a Component, using the same key rule as top-level components. Only one level
    ''' is read, and it runs in its own transaction while ReadSymbols' transaction is still open.
    ''' </summary>
    Private Sub IncludeSubChildItem(ByVal AcEntity As Entity, ByVal IncludeSubChildItemAcc As Boolean)

        Dim acObjData As Object = Nothing
        ' The implicit conversion requires a BlockReference; the caller checks IsValidSubSystem
        ' before calling.
        Dim oBref As BlockReference = AcEntity
        Dim oEntity As Entity

        Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database

        Dim acBlkTblRec As BlockTableRecord
        Dim acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()
        Try


            acBlkTblRec = acTrans.GetObject(oBref.BlockTableRecord, OpenMode.ForRead)
            Dim EntId As ObjectId

            For Each EntId In acBlkTblRec

                ' A fresh Component is created for each entity so no data carries over from the
                ' previous child.
                acObjData = New Component
                oEntity = acTrans.GetObject(EntId, OpenMode.ForRead)
                If oSymbolProperty.IsValidSymbol(oEntity) Then
                    oSymbolProperty.ReadData(oEntity, acObjData)
                    If IncludeSubChildItemAcc Then
                        If CompoModelExists(acObjData) Or AcceryModelExists(acObjData) Then HyDrSystem.Components.Add(acObjData)
                    Else
                        If CompoModelExists(acObjData) Then HyDrSystem.Components.Add(acObjData)
                    End If


                End If
                acObjData = Nothing

            Next
            acTrans.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Late-bound, so it accepts a Component, Envelope or Port. It is True only if the active key
    ''' exists and is non-empty; for example, with PartNumber as the key, an empty PartNumber gives
    ''' False even when ModelCode is filled.
    ''' </summary>
    Private Function CompoModelExists(ByVal HyDrawObj As Object) As Boolean
        'Check whether Component or connector type have erp model data.
        If oConfig.ERPSearchUsingModelCode = False Then
            If HyDrawObj.ModelData.Item("PartNumber") IsNot Nothing Then
                If HyDrawObj.ModelData.Item("PartNumber").Value <> String.Empty Then
                    Return True
                End If
            End If
        Else
            If HyDrawObj.ModelData.Item("ModelCode") IsNot Nothing Then
                If HyDrawObj.ModelData.Item("ModelCode").Value <> String.Empty Then
                    Return True

                End If
            End If

        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns True at the first accessory whose active key is non-empty; an empty accessory list
    ''' gives False.
    ''' </summary>
    Private Function AcceryModelExists(ByVal HyDrawObj As Object) As Boolean
        If HyDrawObj.Accessories.Count > 0 Then
            If oConfig.ERPSearchUsingModelCode = False Then
                For Each vAccessory As Accessory In HyDrawObj.Accessories
                    If vAccessory.ModelData.Item("PartNumber") IsNot Nothing Then
                        If vAccessory.ModelData.Item("PartNumber").Value <> String.Empty Then
                            Return True
                        End If
                    End If
                Next
            Else
                For Each vAccessory As Accessory In HyDrawObj.Accessories
                    If vAccessory.ModelData.Item("ModelCode") IsNot Nothing Then
                        If vAccessory.ModelData.Item("ModelCode").Value <> String.Empty Then
                            Return True
                        End If
                    End If
                Next
            End If

        End If

        Return False
    End Function

    ''' <summary>
    ''' Deserializes an ERPPropertiesList from the XML file named by My.Settings.XMLPath, reading it
    ''' as UTF-8.
    ''' </summary>
    Private Function ReadProperties() As FetchFromERP.ERPPropertiesList
        Dim XMLSerializer As XmlSerializer = New XmlSerializer(GetType(FetchFromERP.ERPPropertiesList))
        Dim XmlpropertiesPath As String = My.Settings.XMLPath
        Dim sr As StreamReader = New StreamReader(XmlpropertiesPath, System.Text.Encoding.UTF8)
        Dim oERPpropertiesList As FetchFromERP.ERPPropertiesList = XMLSerializer.Deserialize(sr)
        sr.Close()
        XMLSerializer = Nothing
        Return oERPpropertiesList
    End Function

End Class
