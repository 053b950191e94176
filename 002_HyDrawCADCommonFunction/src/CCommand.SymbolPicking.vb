Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports ObvaRia
Imports VestLocalization
Namespace Global.HyDrawCAD_CommonFunction

Partial Public Class CCommand

    ''' <summary>
    ''' Select a group of symbol(s).
    ''' </summary>
    ''' <param name="ObjIdCollection">Receives the objectIds of the selected symbols.</param>
    ''' <param name="Prompt">Prompt string.</param>
    ''' <param name="IncludePorts">A flag whether the selection includes the ports.</param>
    Shared Function SelectSymbols(ByVal acDoc As Document, ByRef ObjIdCollection As ObjectIdCollection, ByVal Prompt As String, Optional IncludePorts As Boolean = True, Optional IncludeEnvelope As Boolean = True) As Boolean
        ' The caller's collection is always replaced, so ids from an earlier call never leak into
        ' this result, even when the prompt is cancelled.
        ObjIdCollection = New ObjectIdCollection
        Dim acResMngr As New ResManager

        Dim typedVal(1) As TypedValue
        typedVal.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VESTHyDraw"), 0)
        typedVal.SetValue(New TypedValue(1001, EnvelopeXdataAppName), 1)
        Dim acSelectOption As New PromptSelectionOptions
        acSelectOption.MessageForAdding = Prompt
        ' With duplicates off, picking the same entity twice in one prompt adds it to the
        ' selection only once.
        acSelectOption.AllowDuplicates = False

        Dim acEditor As Editor = acDoc.Editor
        Dim psr As PromptSelectionResult = acEditor.GetSelection(acSelectOption)
        ' A cancelled or empty prompt returns False without printing the invalid-selection
        ' message; only a selection that filters down to nothing prints it.
        If psr.Status = PromptStatus.OK Then
            Dim aIds As ObjectId() = psr.Value.GetObjectIds()
            Dim osymProp As New SymbolProperty(acDoc)
            Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
            Dim oEnt As Entity
            Try
                ' Block references are kept when they are valid symbols, and polylines are kept
                ' when they are envelopes and IncludeEnvelope is True; any other entity type is dropped
                ' silently.
                For Each id As ObjectId In aIds
                    oEnt = acTrans.GetObject(id, OpenMode.ForRead)
                    If TypeOf oEnt Is BlockReference Then
                        If osymProp.IsValidSymbol(oEnt) Then
                            ' Ports pass only when IncludePorts is True, while non-port symbols
                            ' always pass; for example, with IncludePorts False a port gives False
                            ' Or False and is skipped.
                            If IncludePorts = True Or osymProp.IsPortSymbol(oEnt) = False Then
                                ObjIdCollection.Add(id)
                            End If
                        End If
                    ElseIf TypeOf oEnt Is Polyline Then
                        If IncludeEnvelope AndAlso osymProp.IsEnvelope(oEnt) Then
                            ObjIdCollection.Add(id)
                        End If
                    End If
                Next
                osymProp = Nothing
                acTrans.Commit()
                ' Success means at least one entity survived the filtering, not just that the user
                ' picked something.
                If (ObjIdCollection.Count > 0) Then
                    Return True
                Else
                    acDoc.Editor.WriteMessage(acResMngr.GetString("InvalidSelection") & vbCrLf)
                    Return False
                End If
            Catch ex As Exception
                ' Any failure while opening or testing an entity discards the whole result as
                ' False, although ids added before the failure remain in the collection.
                acTrans.Abort()
                Return False
            Finally
                ' The Finally block restores the command prompt on every path once a selection
                ' exists, including the early Returns inside the Try.
                MiscMethods.acedPostCommandPrompt()
                acTrans.Dispose()
                acResMngr = Nothing
            End Try
        Else
            MiscMethods.acedPostCommandPrompt()
            Return False
        End If
    End Function

    Shared Function SelectASymbol(ByVal acDoc As Document, ByRef SymbolObjID As ObjectId) As Boolean
        Dim acResMngr As New ResManager
        Try
            Dim strPrompt As String
            strPrompt = acResMngr.GetString("SelectASymbol")
            ' The short overload always allows both ports and envelopes and uses the localized
            ' "SelectASymbol" prompt.
            Return SelectAValidSymbol(acDoc, SymbolObjID, strPrompt, True, True)
        Catch eInv As Autodesk.AutoCAD.Runtime.Exception
        End Try
        acResMngr = Nothing
    End Function

    Shared Function SelectASymbol(ByVal acDoc As Document, ByRef SymbolObjID As ObjectId, propmpt As String, IncludeExternalPort As Boolean, IncludeEnvelope As Boolean) As Boolean
        Return SelectAValidSymbol(acDoc, SymbolObjID, propmpt, IncludeExternalPort, IncludeEnvelope)
    End Function

    Shared Function SelectASymbolForInsertSymPort(ByVal acDoc As Document, ByRef SymbolObjID As ObjectId, propmpt As String, IncludeExternalPort As Boolean, IncludeEnvelope As Boolean) As Boolean
        ' Plain pass-through, so callers outside this class reach the private insert-port picker
        ' with their own prompt and flags.
        Return SelectAValidSymbolForInsertSymPort(acDoc, SymbolObjID, propmpt, IncludeExternalPort, IncludeEnvelope)
    End Function

    Private Shared Function SelectAValidSymbolForInsertSymPort(ByVal acDoc As Document, ByRef SymbolObjID As ObjectId, propmpt As String, IncludeExternalPort As Boolean, IncludeEnvelope As Boolean) As Boolean
        Dim flag As Boolean = False
        Dim selectValidSymbol As Boolean = False
        Dim acResMngr As New ResManager
        Dim acEditor As Editor = acDoc.Editor

        '' 1. Select a symbol.
        Do While selectValidSymbol = False And flag = False
            Dim typedVal(1) As TypedValue
            typedVal.SetValue(New TypedValue(DxfCode.Start, "INSERT"), 0)
            typedVal.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VESTHyDraw"), 1)
            Dim filter As New SelectionFilter(typedVal)
            Dim acSelectOption As New PromptEntityOptions("" & vbCrLf & propmpt)
            ' AutoCAD requires a reject message before AddAllowedClass is called; without it,
            ' adding allowed classes throws.
            acSelectOption.SetRejectMessage(acResMngr.GetString("InvalidSelection"))
            ' Passing True asks for an exact class match, so only plain BlockReference and
            ' Polyline objects are accepted, not subclasses of them.
            acSelectOption.AddAllowedClass(GetType(BlockReference), True)
            acSelectOption.AddAllowedClass(GetType(Polyline), True)
            Dim psr As PromptEntityResult = acEditor.GetEntity(acSelectOption)
            If psr.Status = PromptStatus.OK Then
                Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
                    Dim symProp As SymbolProperty
                    Try
                        SymbolObjID = psr.ObjectId   'updates the selected symbol objectId
                        Dim oEnt As Entity = acTrans.GetObject(SymbolObjID, OpenMode.ForRead)     'opens the selected entity
                        symProp = New SymbolProperty(acDoc)
                        ' Unlike SelectAValidSymbol, this test does not call IsValidSymbol: any
                        ' block reference counts as a start, so a polyline can never be accepted
                        ' here even though the prompt allows it.
                        If TypeOf oEnt Is BlockReference Then        ''Select a BlockReference
                            selectValidSymbol = True
                        End If
                        '' Test whether it is a connector symbol.
                        If symProp.IsHyDrawConnector(oEnt) Then
                            selectValidSymbol = False
                        End If
                        If (IncludeExternalPort = False) Then
                            '' Test whether it is a port symbol.
                            If symProp.IsPortSymbol(oEnt) Then
                                selectValidSymbol = False
                            End If
                        End If
                        symProp = Nothing
                        acTrans.Commit()
                    Catch ex As Exception
                        acTrans.Abort()
                    End Try
                End Using
            Else
                ' Cancelling leaves selectValidSymbol False, so the invalid-selection message
                ' below is still printed once before the loop exits.
                flag = True                                     '' user terminates the selection command
            End If
            If (selectValidSymbol = False) Then
                acEditor.WriteMessage(acResMngr.GetString("InvalidSelection") & vbCrLf)
            Else
                acEditor.WriteMessage(vbCrLf)
            End If
        Loop
        ' Callers get False on cancel, but SymbolObjID may already hold the last rejected pick, so
        ' they must check the return value before using the id.
        MiscMethods.acedPostCommandPrompt()
        Return selectValidSymbol
    End Function


    Private Shared Function SelectAValidSymbol(ByVal acDoc As Document, ByRef SymbolObjID As ObjectId, propmpt As String, IncludeExternalPort As Boolean, IncludeEnvelope As Boolean) As Boolean
        Dim flag As Boolean = False
        Dim selectValidSymbol As Boolean = False
        Dim acResMngr As New ResManager
        Dim acEditor As Editor = acDoc.Editor

        '' 1. Select a symbol.
        Do While selectValidSymbol = False And flag = False
            Dim typedVal(1) As TypedValue
            typedVal.SetValue(New TypedValue(DxfCode.Start, "INSERT"), 0)
            typedVal.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VESTHyDraw"), 1)
            Dim filter As New SelectionFilter(typedVal)
            Dim acSelectOption As New PromptEntityOptions("" & vbCrLf & propmpt)
            acSelectOption.SetRejectMessage(acResMngr.GetString("InvalidSelection"))
            acSelectOption.AddAllowedClass(GetType(BlockReference), True)
            acSelectOption.AddAllowedClass(GetType(Polyline), True)
            Dim psr As PromptEntityResult = acEditor.GetEntity(acSelectOption)
            ' A transaction is started on every pass, including after a cancelled prompt, and the
            ' Finally block disposes it each time.
            Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
            Dim symProp As New SymbolProperty(acDoc)
            Try
                If psr.Status = PromptStatus.OK Then
                    SymbolObjID = psr.ObjectId   'updates the selected symbol objectId
                    Dim oEnt As Entity = acTrans.GetObject(SymbolObjID, OpenMode.ForRead)     'opens the selected entity
                    ' Acceptance here starts from IsValidSymbol, so both symbol block references
                    ' and envelope polylines can qualify before the connector and port checks
                    ' narrow it.
                    selectValidSymbol = symProp.IsValidSymbol(oEnt)
                    '' Test whether it is a connector symbol.
                    If symProp.IsHyDrawConnector(oEnt) Then
                        selectValidSymbol = False
                    End If
                    If (IncludeExternalPort = False) Then
                        '' Test whether it is a port symbol.
                        If symProp.IsPortSymbol(oEnt) Then
                            selectValidSymbol = False
                        End If
                    End If
                Else
                    flag = True                                     '' user terminates the selection command
                End If
                ' SymbolObjID is ByRef and is only updated on a successful pick, so a cancel on
                ' the first pass prints no message when the caller passed a null id; after a
                ' rejected pick, the later cancel prints the invalid message.
                If (SymbolObjID <> Nothing) Then
                    If (selectValidSymbol = False) Then
                        acEditor.WriteMessage(acResMngr.GetString("InvalidSelection") & vbCrLf)
                    Else
                        acEditor.WriteMessage(vbCrLf)
                    End If
                End If
                acTrans.Commit()
                ' Clearing symProp only drops this pass's local; a new SymbolProperty is created
                ' on the next pass.
                symProp = Nothing
            Catch ex As Exception
                acTrans.Abort()
            Finally
                acTrans.Dispose()
            End Try
        Loop
        MiscMethods.acedPostCommandPrompt()
        ' False means the user cancelled; SymbolObjID can still hold the last rejected entity in
        ' that case.
        Return selectValidSymbol
    End Function



    ''' <summary>
    ''' Works on the pickfirst (implied) selection that was made before the command started, not on
    ''' a new prompt.
    ''' </summary>
    Shared Function getActiveSelectionHoses(ByVal acDoc As Document, ByVal objIdCol As ObjectIdCollection) As Boolean
        Dim selIds As ObjectId()
        ' When no document is given, the active MDI document is used.
        If acDoc Is Nothing Then acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim acEditor As Editor = acDoc.Editor
        Dim selRes As PromptSelectionResult = acEditor.SelectImplied()

        If selRes.Status = PromptStatus.OK Then
            selIds = selRes.Value.GetObjectIds
            ' Clearing the implied selection right away keeps these grips from carrying over into
            ' the next command.
            acEditor.SetImpliedSelection(CType(Nothing, ObjectId()))    '' deselects
        Else
            Return False
        End If
        If selIds IsNot Nothing Then
            Dim osymProp As New SymbolProperty(acDoc)
            Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
            Dim oEnt As Entity
            Try
                ' Only block references that are valid symbols and that SymbolProperty reports as
                ' hoses are kept; every other entity is ignored.
                For Each oSelId As ObjectId In selIds
                    oEnt = acTrans.GetObject(oSelId, OpenMode.ForRead)
                    If TypeOf oEnt Is BlockReference Then
                        If osymProp.IsValidSymbol(oEnt) Then
                            If osymProp.IsHose(oEnt) Then
                                ' Ids are appended to the caller's collection, which is never
                                ' cleared here, so earlier contents count toward the True result.
                                objIdCol.Add(oEnt.ObjectId)
                            End If
                        End If
                    End If
                Next
                osymProp = Nothing
                acTrans.Commit()
                If (objIdCol.Count > 0) Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                acTrans.Abort()
                Return False
            Finally
                acTrans.Dispose()
            End Try
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Same pickfirst flow as getActiveSelectionHoses, but it collects connection polylines instead
    ''' of hose symbols.
    ''' </summary>
    Shared Function getActiveSelectionConnections(ByVal acDoc As Document, ByVal objIdCol As ObjectIdCollection) As Boolean
        Dim selIds As ObjectId()
        If acDoc Is Nothing Then acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim acEditor As Editor = acDoc.Editor
        Dim selRes As PromptSelectionResult = acEditor.SelectImplied()

        If selRes.Status = PromptStatus.OK Then
            selIds = selRes.Value.GetObjectIds
            acEditor.SetImpliedSelection(CType(Nothing, ObjectId()))    '' deselects
        Else
            Return False
        End If
        If selIds IsNot Nothing Then
            Dim osymProp As New SymbolProperty(acDoc)
            Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
            Dim oEnt As Entity
            Try
                For Each oSelId As ObjectId In selIds
                    oEnt = acTrans.GetObject(oSelId, OpenMode.ForRead)
                    ' Any polyline that is not an envelope counts as a connection; there is no
                    ' IsHyDrawConnector check here, unlike getActiveSelection.
                    If TypeOf oEnt Is Polyline Then
                        If osymProp.IsEnvelope(oEnt) = False Then
                            objIdCol.Add(oEnt.ObjectId)
                        End If
                    End If
                Next
                osymProp = Nothing
                acTrans.Commit()
                If (objIdCol.Count > 0) Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                acTrans.Abort()
                Return False
            Finally
                acTrans.Dispose()
            End Try
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Sorts the pickfirst selection into four kinds, each switched on by a flag: ports, connectors
    ''' with arcs, components (non-port symbols) and envelopes. It returns a new collection that may
    ''' be empty, and never returns Nothing.
    ''' </summary>
    Shared Function getActiveSelection(ByVal includePorts As Boolean, ByVal includeCon As Boolean,
                                       ByVal IncludeComponent As Boolean, ByVal IncludeEnvelope As Boolean,
                                       ByVal acDoc As Document,
                                       ByVal oSymbolProperty As SymbolProperty) As ObjectIdCollection
        Dim selIds As ObjectId()
        Dim newIdCol As New ObjectIdCollection
        If acDoc Is Nothing Then acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim acEditor As Editor = acDoc.Editor
        Dim selRes As PromptSelectionResult = acEditor.SelectImplied()

        ' When there is no implied selection, selIds stays Nothing, the loop is skipped, and an
        ' empty collection is returned.
        If selRes.Status = PromptStatus.OK Then
            selIds = selRes.Value.GetObjectIds
            acEditor.SetImpliedSelection(CType(Nothing, ObjectId()))    '' deselects
        End If
        If selIds IsNot Nothing Then
            ' A caller may share its SymbolProperty instance, and one is created only when none is
            ' passed in.
            If oSymbolProperty Is Nothing Then
                oSymbolProperty = New SymbolProperty(acDoc)
            End If

            Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
            Dim oEnt As Entity
            Try
                For Each oSelId As ObjectId In selIds
                    oEnt = acTrans.GetObject(oSelId, OpenMode.ForRead)
                    If TypeOf oEnt Is BlockReference Then
                        If oSymbolProperty.IsValidSymbol(oEnt) Then
                            ' A valid symbol is either a port or a component, never both, so each
                            ' block reference lands in at most one category.
                            If oSymbolProperty.IsPortSymbol(oEnt) Then
                                If includePorts Then
                                    newIdCol.Add(oEnt.ObjectId)
                                End If
                            Else
                                If IncludeComponent Then
                                    newIdCol.Add(oEnt.ObjectId)
                                End If
                            End If
                        End If
                    ElseIf TypeOf oEnt Is Polyline Then
                        ' The connector and envelope checks run independently, so a polyline is
                        ' added whenever it passes a check whose flag is on.
                        If includeCon Then
                            If oSymbolProperty.IsHyDrawConnector(oEnt) Then
                                newIdCol.Add(oSelId)
                            End If
                        End If
                        If IncludeEnvelope Then
                            If oSymbolProperty.IsEnvelope(oEnt) Then
                                newIdCol.Add(oSelId)
                            End If
                        End If
                    ElseIf TypeOf oEnt Is Arc Then
                        ' Every arc counts as a connection when includeCon is True, with no
                        ' symbol-property check.
                        If includeCon Then
                            newIdCol.Add(oEnt.ObjectId)
                        End If
                    End If

                Next
                ' The parameter is ByVal, so clearing it drops only this local reference; the
                ' caller's object is still usable afterwards.
                oSymbolProperty = Nothing
                acTrans.Commit()
            Catch ex As Exception
                ' On failure the ids collected so far are still returned, so the result can be
                ' partial.
                acTrans.Abort()
            Finally
                acTrans.Dispose()
            End Try
        End If
        selIds = Nothing
        ' Clears the pickfirst set a second time, which also covers the case where SelectImplied
        ' did not return OK.
        acEditor.SetImpliedSelection(CType(Nothing, ObjectId()))    '' deselects
        Return newIdCol
    End Function

    Public Shared Function SelectASymbolForOrificeDisc(ByVal acDoc As Document, ByRef SymbolObjID As ObjectId) As Boolean

        Dim returnValue As Boolean = False
        Dim oSymbolProperty As New SymbolProperty(acDoc)
        ' First tries the pickfirst set with ports and components only; connectors and envelopes
        ' are excluded.
        Dim objIdCol As ObjectIdCollection = getActiveSelection(True, False, True, False, acDoc, oSymbolProperty)
        If Not objIdCol Is Nothing Then
            If Not objIdCol.Count < 1 Then
                Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
                Try
                    ' Only the first id of the pre-selection is examined; any other pre-selected
                    ' entities are ignored.
                    Dim oEnt As Entity = acTrans.GetObject(objIdCol.Item(0), OpenMode.ForRead)
                    ' Accepted when the entity is a port or a cartridge (at least two numbered
                    ' nested ports); for example, a valve with no numbered ports is rejected and
                    ' the method falls through to prompting.
                    If oSymbolProperty.IsPortSymbol(oEnt) = False And IsCartridgeSymbol(acTrans, oEnt) = False Then
                        returnValue = False
                    Else
                        returnValue = True
                    End If
                    acTrans.Commit()
                Catch ex As Exception
                    returnValue = False
                    acTrans.Abort()
                Finally
                    acTrans.Dispose()
                End Try
                If returnValue = True Then
                    SymbolObjID = objIdCol.Item(0)
                    Return returnValue
                End If
            End If
        End If
        '' continues only when user ignores selection of a orifice meter symbol.
        Dim flag As Boolean = False

        Dim acResMngr As New ResManager
        Dim acEditor As Editor = acDoc.Editor

        '' 1. Select a symbol.
        Do While returnValue = False And flag = False
            Dim typedVal(1) As TypedValue
            typedVal.SetValue(New TypedValue(DxfCode.Start, "INSERT"), 0)
            typedVal.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VESTHyDraw"), 1)
            Dim filter As New SelectionFilter(typedVal)
            Dim acSelectOption As New PromptEntityOptions(vbCrLf & acResMngr.GetString("SelectASymbol"))
            acSelectOption.SetRejectMessage(acResMngr.GetString("InvalidSelection"))
            ' Only block references are accepted by the prompt here, so polylines are rejected by
            ' AutoCAD itself before any code runs.
            acSelectOption.AddAllowedClass(GetType(BlockReference), True)
            Dim psr As PromptEntityResult = acEditor.GetEntity(acSelectOption)
            If psr.Status = PromptStatus.OK Then
                Dim oEnt As Entity
                Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
                Try
                    oEnt = acTrans.GetObject(psr.ObjectId, OpenMode.ForRead)
                    returnValue = oSymbolProperty.IsValidSymbol(oEnt)
                    ' Both checks must hold: the pick must be a valid symbol and must also be a
                    ' port or a cartridge, otherwise the earlier True from IsValidSymbol is
                    ' overridden.
                    If (oSymbolProperty.IsPortSymbol(oEnt) = False) And (IsCartridgeSymbol(acTrans, oEnt) = False) Then
                        returnValue = False
                    End If
                    ' SymbolObjID is set even for a rejected pick and is reset to Nothing below
                    ' when the pick is invalid.
                    SymbolObjID = oEnt.ObjectId   'updates the selected symbol objectId
                    acTrans.Commit()
                Catch ex As Exception
                    returnValue = False
                    acTrans.Abort()
                Finally
                    acTrans.Dispose()
                End Try
            Else
                flag = True                                     '' user terminates the selection command
                ' Cancelling forces returnValue to True so the loop ends, so the method returns
                ' True with SymbolObjID left as it was.
                returnValue = True
            End If
            If returnValue = False Then
                acEditor.WriteMessage(acResMngr.GetString("InvalidSelection") & vbCrLf)
                SymbolObjID = Nothing
            Else
                acEditor.WriteMessage(vbCrLf)
            End If
        Loop
        oSymbolProperty = Nothing
        MiscMethods.acedPostCommandPrompt()
        Return returnValue
    End Function

    Shared Function SelectASymbol(ByVal acDoc As Document, ByRef SymbolObjID As ObjectId, propmpt As String, IncludeExternalPort As Boolean) As Boolean
        ' This overload passes IncludeExternalPort for both the port and the envelope flags.
        Return SelectAValidSymbol(acDoc, SymbolObjID, propmpt, IncludeExternalPort, IncludeExternalPort)
    End Function

    ''' <summary>
    ''' Treats a symbol as a cartridge when its block definition holds at least two nested PORT
    ''' block references whose PORT_NAME attribute resolves to a numeric internal name.
    ''' </summary>
    Private Shared Function IsCartridgeSymbol(ByVal acTrans As Transaction, ByVal blkRef As BlockReference) As Boolean
        Dim SymbolPortCount As Integer = 0
        Dim bExternalPort As Integer = 0
        ' The nested ports are read from the block definition, not from the reference, so every
        ' insert of the same block gives the same answer.
        Dim blkTblRec As BlockTableRecord = acTrans.GetObject(blkRef.BlockTableRecord, OpenMode.ForRead)
        Dim oBlkEnumerator As BlockTableRecordEnumerator = blkTblRec.GetEnumerator
        Dim attCol As AttributeCollection = blkRef.AttributeCollection

        ' Reads the first attribute of the reference, so the reference must have at least one
        ' attribute or GetObject fails and the exception goes to the caller.
        Dim oattRef As AttributeReference = CType(acTrans.GetObject(attCol(0), OpenMode.ForRead), AttributeReference)
        Dim sSymbolKey As String = String.Empty
        Dim blkName As String = ""

        Do While oBlkEnumerator.MoveNext
            Dim obj As DBObject = acTrans.GetObject(oBlkEnumerator.Current, OpenMode.ForRead)
            If TypeOf obj Is BlockReference Then
                Dim objBlkRef As BlockReference = obj
                ' For dynamic blocks, the reference's own name can differ from its definition's
                ' name, so the name is taken from DynamicBlockTableRecord to match "PORT"
                ' reliably.
                If (objBlkRef.IsDynamicBlock) Then
                    Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(objBlkRef.DynamicBlockTableRecord, OpenMode.ForRead)
                    blkName = acBlkTblRec.Name
                Else
                    blkName = objBlkRef.Name
                End If
                If blkName.ToUpperInvariant = SymbolPortBlockName Then
                    Dim Atts As New Collection
                    Dim currAttCol As AttributeCollection = objBlkRef.AttributeCollection
                    ' Every PORT_NAME attribute found adds at most one to the count, so a PORT
                    ' block carrying two such tags would count twice.
                    For Each attId As ObjectId In currAttCol
                        Dim attRef As AttributeReference = CType(acTrans.GetObject(attId, OpenMode.ForRead), AttributeReference)
                        If attRef.Tag.ToUpperInvariant = SymbolPortNameTag Then
                            bExternalPort = 1
                            Dim strPortInternalName As String = String.Empty
                            Dim strPortName As String = String.Empty
                            GetPortNameOfShape(acTrans, attRef, strPortName, strPortInternalName)
                            ' The internal name comes from the xdata primary name, or else the
                            ' attribute text; an empty result (for example, when
                            ' GetPortNameOfShape failed) is never counted.
                            If strPortInternalName <> String.Empty Then
                                ' IsNumeric decides the count; for example, internal names "1",
                                ' "2" and "T" give a count of 2, because "T" is not numeric, and
                                ' the symbol is a cartridge.
                                If IsNumeric(strPortInternalName) Then
                                    SymbolPortCount = SymbolPortCount + 1
                                End If
                            End If
                        End If
                    Next

                End If
            End If
        Loop

        ' The threshold is inclusive: exactly two numbered ports already qualifies.
        If SymbolPortCount >= 2 Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Resolves a port's display name and internal name from the attribute's "DualPortName" xdata,
    ''' falling back to the attribute text when that xdata is absent.
    ''' </summary>
    Private Shared Sub GetPortNameOfShape(ByVal oTrans As Transaction, ByVal oattref As AttributeReference,
                              ByRef oPortName As String, ByRef oPortInternalName As String)
        Try
            ' Tries to open the attribute for write inside the caller's transaction; if that fails,
            ' the names are still read with the attribute open for read.
            Try
                oattref.UpgradeOpen()
            Catch
            End Try

            Dim xdataPortName As ResultBuffer = oattref.GetXDataForApplication("DualPortName")
            Dim SecondaryPortName As String
            Dim PrimaryPortName As String
            Dim naming_method As Double

            If Not xdataPortName Is Nothing Then
                Dim index As Integer = 0
                ' The first ASCII string becomes the primary name, and each later string
                ' overwrites the secondary name, so the last one wins; a real value picks the
                ' naming method.
                For Each typeVal As TypedValue In xdataPortName
                    If typeVal.TypeCode = DxfCode.ExtendedDataAsciiString Then
                        If index = 0 Then
                            PrimaryPortName = CStr(typeVal.Value)
                        Else
                            SecondaryPortName = CStr(typeVal.Value)
                        End If
                        index = index + 1
                    End If

                    If typeVal.TypeCode = DxfCode.ExtendedDataReal Then
                        naming_method = CDbl(typeVal.Value)
                    End If
                Next
                ' Method 2 shows both names, for example primary "P" and secondary "A" give
                ' "P(A)"; method 0 shows the primary and method 1 the secondary, and any other
                ' value leaves oPortName unchanged.
                If naming_method = 2 Then
                    oPortName = PrimaryPortName & Chr(40) & SecondaryPortName & Chr(41)
                ElseIf naming_method = 0 Then
                    oPortName = PrimaryPortName
                ElseIf naming_method = 1 Then
                    oPortName = SecondaryPortName
                End If
                ' The internal name is always the primary name, whatever naming method is used,
                ' and IsCartridgeSymbol tests this value.
                oPortInternalName = PrimaryPortName

            Else
                ' The attribute is used as DBText to read its text, and that one text becomes both
                ' the display name and the internal name.
                oPortName = oattref.TextString  '' when xdata is cleared by others or lost, display back only the number.
                oPortInternalName = oattref.TextString
            End If

        Catch ex As Exception

        End Try
    End Sub


End Class
End Namespace
