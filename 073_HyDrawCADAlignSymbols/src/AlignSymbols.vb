Imports System.Reflection.Assembly
Imports System.Drawing.Color
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports VestLocalization
' Include namespace from dll files
Imports HyDrawCAD2024_Utility
Imports HyDrawCAD2024_LicenseCheck
Imports HyDrawCAD_CommonFunction
Imports ObvaRia

''' <summary>
''' Holds the AutoCAD commands registered through CommandMethod, along with their shared helpers.
''' The instance fields are set again on each command run, so they only carry state within a single
''' command.
''' </summary>
Public Class AlignSymbols
    ''' <summary>
    ''' Attribute tags are upper-cased before they are compared with this value, so ITEM# matches in
    ''' any letter case; the constant itself must stay upper-case or nothing will match.
    ''' </summary>
    Private Const ItemIDTag = "ITEM#"

    ''' <summary>
    ''' Set by AlignSymbol and AlignSystemPortNames; the two ItemID helpers read it to build their
    ''' SymbolProperty, so those helpers must only run after AlignSystemPortNames has assigned it.
    ''' AlignSymbolPorts uses a local of the same name and leaves this field untouched.
    ''' </summary>
    Private acdoc As Autodesk.AutoCAD.ApplicationServices.Document
    ''' <summary>holds the list of items being processed during AlignSystemPortNames to avoid duplicate processing</summary>
    Dim ProcessedPortIds As Dictionary(Of ObjectId, ObjectId)

    ''' <summary>Hold a reference to the multi language resource string manager.</summary>
    Dim oResManager As VestLocalization.ResManager

    ''' <summary>
    ''' Chooses which bounding-box feature AlignSymbolsbyBoundingBox lines up. KTop, KBottom and
    ''' KMiddle shift symbols only in Y; KLeft, KRight and KCenter shift only in X. KMiddle means
    ''' vertical centres and KCenter means horizontal centres.
    ''' </summary>
    Friend Enum AlignmentDirection
        KTop = 1
        KBottom = 2
        KMiddle = 3
        KRight = 4
        KLeft = 5
        KCenter = 6
    End Enum

    ''' <summary>
    ''' Runs in this order: licence check, active document, selection of the symbols to move, then
    ''' the reference symbol, then either the dialog or a command-line keyword prompt that leads to
    ''' AlignSymbolsbyBoundingBox.
    ''' </summary>
    <CommandMethod("HyDrawAlignSymbols")>
    Public Sub AlignSymbol()
        Dim strMessage = String.Empty
        Dim objCLicenseCheck As New CLicenseCheck
        ' A failed licence check ends the command before any document access or prompt.
        If objCLicenseCheck.CheckLicenseOnCommandRun(strMessage) = False Then Exit Sub
        acdoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument

        If acdoc Is Nothing Then Exit Sub
        oResManager = New VestLocalization.ResManager

        Dim SymbolsToMoveOjId As New ObjectIdCollection
        Dim BaseSymbolObjId As ObjectId
        ' The symbols to move are picked before the reference symbol, and the prompts follow the
        ' same order.
        If Not CCommand.SelectSymbols(acdoc, SymbolsToMoveOjId, oResManager.GetString("SelectSymbolsToMove"), True, True) Then Exit Sub

        If Not CCommand.SelectASymbol(acdoc, BaseSymbolObjId, oResManager.GetString("SelectSymbolToAlignWith"), False) Then Exit Sub
        ' The count is checked only after both picks, so the user is still asked for the reference
        ' even when nothing usable was selected to move.
        If SymbolsToMoveOjId.Count <= 0 Then
            MsgBox(oResManager.GetString("NoHyDrawSymbolSelected"), vbOKOnly, oResManager.GetString("AlignSymbols"))
            Exit Sub
        End If

        ' The command is refused when the reference is also in the move set; nothing is changed
        ' and only a message is written.
        If SymbolsToMoveOjId.Contains(BaseSymbolObjId) Then
            acdoc.Editor.WriteMessage(oResManager.GetString("SourceAndDestinationSymbolShouldBeDifferent") & vbLf)
            Exit Sub
        End If

        ' With UseCommandLine off, the modal form takes over the alignment, and this command ends
        ' as soon as the dialog closes.
        If Not CUtility.ReadData(acdoc).UseCommandLine Then
            frmAlignSymbols.SetResourceManager(oResManager)
            Dim oAlignSymbol As New frmAlignSymbols(BaseSymbolObjId, SymbolsToMoveOjId)
            Application.ShowModalDialog(oAlignSymbol)
            Exit Sub
        End If

        ' The keywords are localized strings, so the matching below has to compare against the
        ' same resource strings rather than fixed text.
        Dim Alignto As New PromptKeywordOptions(oResManager.GetString("Align"))

        Alignto.Keywords.Add(oResManager.GetString("PromptOptionTops"))
        Alignto.Keywords.Add(oResManager.GetString("PromptOptionMiddles"))
        Alignto.Keywords.Add(oResManager.GetString("PromptOptionBottoms"))
        Alignto.Keywords.Add(oResManager.GetString("PromptOptionLefts"))
        Alignto.Keywords.Add(oResManager.GetString("PromptOptionCenters"))
        Alignto.Keywords.Add(oResManager.GetString("PromptOptionRights"))
        Dim AlignOpt As PromptResult = acdoc.Editor.GetKeywords(Alignto)
        If AlignOpt.Status = PromptStatus.OK Then
            Dim strAlign As String = AlignOpt.StringResult
            ' The returned keyword is tested as a substring of each option in turn: Tops, Middles,
            ' Bottoms, Lefts, Centers, Rights. The first option that contains it wins, so if one
            ' localized option's text contains another's, the earlier one is chosen. No match
            ' leaves the drawing unchanged.
            If oResManager.GetString("PromptOptionTops").Contains(strAlign) Then
                AlignSymbolsbyBoundingBox(BaseSymbolObjId, SymbolsToMoveOjId, AlignmentDirection.KTop)
            ElseIf oResManager.GetString("PromptOptionMiddles").Contains(strAlign) Then
                AlignSymbolsbyBoundingBox(BaseSymbolObjId, SymbolsToMoveOjId, AlignmentDirection.KMiddle)
            ElseIf oResManager.GetString("PromptOptionBottoms").Contains(strAlign) Then
                AlignSymbolsbyBoundingBox(BaseSymbolObjId, SymbolsToMoveOjId, AlignmentDirection.KBottom)
            ElseIf oResManager.GetString("PromptOptionLefts").Contains(strAlign) Then
                AlignSymbolsbyBoundingBox(BaseSymbolObjId, SymbolsToMoveOjId, AlignmentDirection.KLeft)
            ElseIf oResManager.GetString("PromptOptionCenters").Contains(strAlign) Then
                AlignSymbolsbyBoundingBox(BaseSymbolObjId, SymbolsToMoveOjId, AlignmentDirection.KCenter)
            ElseIf oResManager.GetString("PromptOptionRights").Contains(strAlign) Then
                AlignSymbolsbyBoundingBox(BaseSymbolObjId, SymbolsToMoveOjId, AlignmentDirection.KRight)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Moves one symbol along a single axis so that one of its ports lines up with a port on a
    ''' second symbol. It uses the dialog or the command-line prompt depending on the UseCommandLine
    ''' setting.
    ''' </summary>
    <CommandMethod("HyDrawAlignSymbolPorts")>
    Public Sub AlignSymbolPorts()
        Dim strMessage = String.Empty
        Dim objCLicenseCheck As New CLicenseCheck
        If objCLicenseCheck.CheckLicenseOnCommandRun(strMessage) = False Then Exit Sub

        Dim objCUtility As New CUtility
        ' This local shadows the class field, so AlignSymbolPorts never updates the shared acdoc.
        Dim acdoc = Application.DocumentManager.MdiActiveDocument
        If objCUtility.HyDrawEvalVersionSymbolsLimitExceeded(acdoc) Then Exit Sub

        If acdoc Is Nothing Then Exit Sub
        Dim baseSymbolObjId As ObjectId
        Dim basePortObjId As ObjectId
        Dim moveSymbolObjId As ObjectId
        Dim MovePortObjID As ObjectId
        oResManager = New VestLocalization.ResManager
        ' Each selection returns both the owning symbol and the chosen port; the symbol to move is
        ' picked first and the reference second.
        If Not CCommand.SelectSymbolPort(acdoc, moveSymbolObjId, MovePortObjID, oResManager.GetString("SelectSymbolPortToMove"), True) Then Exit Sub
        If Not CCommand.SelectSymbolPort(acdoc, baseSymbolObjId, basePortObjId, oResManager.GetString("SelectSymbolPortToAlignWith"), True) Then Exit Sub
        ' Only the owning symbols are compared, so two different ports on the same symbol are also
        ' refused.
        If baseSymbolObjId.Equals(moveSymbolObjId) Then
            acdoc.Editor.WriteMessage(oResManager.GetString("SourceAndDestinationSymbolShouldBeDifferent") & vbLf)
            Exit Sub
        End If

        If Not CUtility.ReadData(acdoc).UseCommandLine Then
            frmAlignSymbolPorts.SetResourceManager(oResManager)
            Dim oAlignSymbolPort As New frmAlignSymbolPorts(baseSymbolObjId, basePortObjId, moveSymbolObjId, MovePortObjID)
            Application.ShowModalDialog(oAlignSymbolPort)
            Exit Sub
        End If

        ' Choosing XAxis sets alignHorizontal, which shifts the moved symbol only in Y so both
        ' ports end up on one horizontal line. Choosing YAxis shifts it only in X.
        Dim AlignPromtOptions As New PromptKeywordOptions(oResManager.GetString("AlignOn"))
        AlignPromtOptions.Keywords.Add(oResManager.GetString("XAxis"))
        AlignPromtOptions.Keywords.Add(oResManager.GetString("YAxis"))
        Dim AlignResult As PromptResult = acdoc.Editor.GetKeywords(AlignPromtOptions)
        If AlignResult.Status = PromptStatus.OK Then
            Dim X_Aligned = False
            If oResManager.GetString("XAxis").Contains(AlignResult.StringResult) Then
                X_Aligned = True
                AlignSymbolsByPort(acdoc, moveSymbolObjId, MovePortObjID, baseSymbolObjId, basePortObjId, X_Aligned)
            ElseIf oResManager.GetString("YAxis").Contains(AlignResult.StringResult) Then
                X_Aligned = False
                AlignSymbolsByPort(acdoc, moveSymbolObjId, MovePortObjID, baseSymbolObjId, basePortObjId, X_Aligned)
            End If
        End If
    End Sub
    ''' <summary>Alligns ports on System drawings automatically.</summary>
    <CommandMethod("HyDrawAlignSystemPortNames")>
    Public Sub AlignSystemPortNames()

        ' Lines up the ITEM# labels of the selected system ports. Ports sharing a row get a common
        ' label Y, then ports sharing a column get a common label X, and every change happens in
        ' one transaction.
        Dim strMessage = String.Empty
        Dim objCLicenseCheck As New CLicenseCheck
        If objCLicenseCheck.CheckLicenseOnCommandRun(strMessage) = False Then Exit Sub

        acdoc = Application.DocumentManager.MdiActiveDocument

        Dim objCUtility As New CUtility
        ' The work runs only when the evaluation symbol limit is not exceeded and a document is
        ' open; otherwise the command ends silently.
        If objCUtility.HyDrawEvalVersionSymbolsLimitExceeded(acdoc) = False AndAlso Not acdoc Is Nothing Then
            oResManager = New VestLocalization.ResManager

            Dim arrSelectedPortsID As ObjectIdCollection = Nothing
            arrSelectedPortsID = CCommand.SelectSymbolsPortConnectionLines(acdoc, False, True, False, False, oResManager.GetString("SelectSystemPorts"))
            ' With one port or none there is nothing to align against, so the command stops before
            ' opening a transaction.
            If arrSelectedPortsID Is Nothing OrElse arrSelectedPortsID.Count <= 1 Then Exit Sub

            ' One transaction and one write lock cover both passes, so an AutoCAD exception in
            ' either pass discards every label move.
            Dim acTrans As Transaction = acdoc.Database.TransactionManager.StartTransaction()

            Dim DLock As DocumentLock = acdoc.LockDocument(DocumentLockMode.AutoWrite, Nothing, Nothing, False)

            Try

                ' After sorting, the leftmost port, and the lowest within a column, comes first.
                ' It therefore becomes the reference whose label position the others in its row or
                ' column copy.
                SortShapeSOnXandY(acTrans, arrSelectedPortsID)
                'aligns only horizontal symbols
                ProcessedPortIds = New Dictionary(Of ObjectId, ObjectId)
                ' Each port not yet grouped becomes a reference for its row. It is marked as
                ' processed before the call, and the helper marks every port it groups, so a
                ' grouped port never becomes a reference later in this pass.
                For SelectedPortsProcessCount As Integer = 0 To arrSelectedPortsID.Count - 1
                    Dim FirstObjId = arrSelectedPortsID.Item(SelectedPortsProcessCount)
                    If Not ProcessedPortIds.ContainsKey(FirstObjId) Then
                        ProcessedPortIds.Add(FirstObjId, FirstObjId)
                        AlignItemIDHorizontalSymbols(acTrans, FirstObjId, arrSelectedPortsID)
                    End If
                Next

                'aligns only the vertical symbols after horizontal alignment is performed.
                ProcessedPortIds = New Dictionary(Of ObjectId, ObjectId)
                ' The vertical pass starts with an empty dictionary, so every port is eligible
                ' again, including ports already moved in the horizontal pass.
                For SelectedPortsProcessCount As Integer = 0 To arrSelectedPortsID.Count - 1
                    Dim FirstSymbolTransID = arrSelectedPortsID.Item(SelectedPortsProcessCount)
                    If Not ProcessedPortIds.ContainsKey(FirstSymbolTransID) Then
                        ProcessedPortIds.Add(FirstSymbolTransID, FirstSymbolTransID)

                        AlignItemIDVerticalSymbols(acTrans, FirstSymbolTransID, arrSelectedPortsID)
                    End If
                Next
                ' Commit happens only after both passes, so the vertical pass sees the label Y
                ' values the horizontal pass set.
                acTrans.Commit()
                acdoc.Editor.WriteMessage(oResManager.GetString("SystemPortNamesAlignedSuccessfully") & vbLf)
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                ' Only AutoCAD runtime exceptions are caught and roll back. Any other exception
                ' still runs the Finally block before it propagates.
                acTrans.Abort()
                acdoc.Editor.WriteMessage(ex.Message & vbLf)
            Finally
                ' The document lock is released before the transaction is disposed, in both the
                ' success and failure paths.
                DLock.Dispose()
                acTrans.Dispose()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Collects every selected port whose insertion Y lies within 0.03 of the reference port. It
    ''' then copies the reference's ITEM# alignment-point Y onto each of their ITEM# attributes and
    ''' calls DrawBalloon for each moved symbol. Example: with the reference at Y 10.00, a port at
    ''' 10.02 is grouped but one at 10.05 is not.
    ''' </summary>
    Private Sub AlignItemIDHorizontalSymbols(ByVal acTrans As Transaction, ByVal FirstObjId As ObjectId, ByRef SelectedPortsIDCol As ObjectIdCollection)
        Dim sameYPortIDs = New ObjectIdCollection
        Dim FirstBlkRef As BlockReference = acTrans.GetObject(FirstObjId, OpenMode.ForRead)

        For SelectedSymIdx As Integer = SelectedPortsIDCol.Count To 1 Step -1

            Dim ChkObjId As ObjectId = SelectedPortsIDCol.Item(SelectedSymIdx - 1)

            ' The reference is skipped by id so it never ends up in its own group.
            If ChkObjId = FirstObjId Then
                Continue For
            End If

            Dim ChkBlkRef As BlockReference = acTrans.GetObject(ChkObjId, OpenMode.ForRead)

            If Math.Abs(FirstBlkRef.Position.Y - ChkBlkRef.Position.Y) <= 0.03 Then
                sameYPortIDs.Add(ChkObjId)
                ' Recording the grouped port here is what keeps the caller's loop from using it as
                ' a later reference.
                ProcessedPortIds(ChkObjId) = ChkObjId
            End If
        Next

        If sameYPortIDs.Count > 0 Then
            Dim itemIDYLoc As Double
            Dim FirstSymbolAttributes As AttributeCollection = FirstBlkRef.AttributeCollection
            Dim FirstSymbolAttObjId As ObjectId
            For Each FirstSymbolAttObjId In FirstSymbolAttributes
                Dim FirstAttRef As AttributeReference = acTrans.GetObject(FirstSymbolAttObjId, OpenMode.ForRead)
                ' Only the first attribute tagged ITEM# on the reference supplies the target Y.
                If FirstAttRef.Tag.ToUpper = ItemIDTag Then
                    itemIDYLoc = FirstAttRef.AlignmentPoint.Y
                    Exit For
                End If
            Next
            Dim ObjSymProperty As New ObvaRia.SymbolProperty(acdoc)
            For Each ChkObjId As ObjectId In sameYPortIDs
                Dim ChkBlkRef As BlockReference = acTrans.GetObject(ChkObjId, OpenMode.ForWrite)
                Dim ChkSymbolAttributes As AttributeCollection = ChkBlkRef.AttributeCollection
                For Each ChkSymbolAttObjId As ObjectId In ChkSymbolAttributes
                    Dim ChkAttRef As AttributeReference = acTrans.GetObject(ChkSymbolAttObjId, OpenMode.ForWrite)
                    If ChkAttRef.Tag.ToUpper = ItemIDTag Then
                        ' Only the label's Y changes; its X is kept and Z is set to 0.
                        ChkAttRef.AlignmentPoint = New Point3d(ChkAttRef.AlignmentPoint.X, itemIDYLoc, 0.0)
                        Exit For
                    End If
                Next
                ' The balloon type is looked up for the moved symbol, and DrawBalloon is called
                ' after its label has moved.
                Dim SymbolType As HyDrawCAD2024_Utility.Settings.EnumBalloonType = ObjSymProperty.GetBalloonType(ChkObjId, False, False)
                ObjSymProperty.DrawBalloon(acTrans, ChkBlkRef, SymbolType)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Column counterpart of AlignItemIDHorizontalSymbols: ports whose insertion X lies within 0.03
    ''' of the reference are grouped. Their ITEM# alignment-point X is then set to the reference
    ''' label's X, and DrawBalloon is called for each.
    ''' </summary>
    Private Sub AlignItemIDVerticalSymbols(ByVal acTrans As Transaction, ByVal FirstObjId As ObjectId, ByRef SelectedPortsIDCol As ObjectIdCollection)

        Dim sameXPortIDs = New ObjectIdCollection
        Dim FirstBlkRef As BlockReference = acTrans.GetObject(FirstObjId, OpenMode.ForRead)


        For SelectedSymIdx As Integer = SelectedPortsIDCol.Count To 1 Step -1

            Dim ChkObjId = SelectedPortsIDCol.Item(SelectedSymIdx - 1)

            If ChkObjId = FirstObjId Then
                Continue For
            End If

            Dim ChkBlkRef As BlockReference = acTrans.GetObject(ChkObjId, OpenMode.ForRead)

            ' The tolerance of 0.03 here is wider than the 0.001 that SortShapeSOnXandY uses to
            ' treat ports as one column.
            If Math.Abs(FirstBlkRef.Position.X - ChkBlkRef.Position.X) <= 0.03 Then
                sameXPortIDs.Add(ChkObjId)
                ProcessedPortIds(ChkObjId) = ChkObjId
            End If
        Next

        If sameXPortIDs.Count > 0 Then
            Dim itemIDXLoc As Double
            Dim FirstSymbolAttributes As AttributeCollection = FirstBlkRef.AttributeCollection
            Dim FirstSymbolAttObjId As ObjectId
            For Each FirstSymbolAttObjId In FirstSymbolAttributes
                Dim FirstAttRef As AttributeReference = acTrans.GetObject(FirstSymbolAttObjId, OpenMode.ForRead)
                If FirstAttRef.Tag.ToUpper = ItemIDTag Then
                    itemIDXLoc = FirstAttRef.AlignmentPoint.X
                    Exit For
                End If
            Next

            Dim ObjSymProperty As New ObvaRia.SymbolProperty(acdoc)
            For Each ChkObjId As ObjectId In sameXPortIDs
                Dim ChkBlkRef As BlockReference = acTrans.GetObject(ChkObjId, OpenMode.ForWrite)
                Dim ChkSymbolAttributes As AttributeCollection = ChkBlkRef.AttributeCollection
                For Each ChkSymbolAttObjId As ObjectId In ChkSymbolAttributes
                    Dim ChkAttRef As AttributeReference = acTrans.GetObject(ChkSymbolAttObjId, OpenMode.ForWrite)
                    If ChkAttRef.Tag.ToUpper = ItemIDTag Then
                        ' Only the label's X changes; its Y is kept and Z is set to 0.
                        ChkAttRef.AlignmentPoint = New Point3d(itemIDXLoc, ChkAttRef.AlignmentPoint.Y, 0.0)
                        Exit For
                    End If
                Next
                Dim SymbolType As HyDrawCAD2024_Utility.Settings.EnumBalloonType = ObjSymProperty.GetBalloonType(ChkObjId, False, False)
                ObjSymProperty.DrawBalloon(acTrans, ChkBlkRef, SymbolType)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Sorts the ids in place in two exchange-sort passes, reopening both block references for
    ''' every comparison. The first pass orders by insertion X. The second reorders pairs whose X
    ''' differs by at most 0.001 by ascending Y. Example: (5,2),(1,7),(5,1) becomes
    ''' (1,7),(5,2),(5,1) after the first pass and (1,7),(5,1),(5,2) after the second.
    ''' </summary>
    Private Sub SortShapeSOnXandY(ByVal acTrans As Transaction, ByRef arrSelectedPortsID As ObjectIdCollection)
        For IndsToSort As Integer = 0 To arrSelectedPortsID.Count - 1
            For IdsCount As Integer = IndsToSort + 1 To arrSelectedPortsID.Count - 1
                Dim Shp1 As BlockReference = acTrans.GetObject(arrSelectedPortsID(IndsToSort), OpenMode.ForRead)
                Dim Shp2 As BlockReference = acTrans.GetObject(arrSelectedPortsID(IdsCount), OpenMode.ForRead)

                If Shp1.Position.X > Shp2.Position.X Then
                    Dim TempShp As Object = arrSelectedPortsID(IndsToSort)
                    arrSelectedPortsID(IndsToSort) = arrSelectedPortsID.Item(IdsCount)

                    arrSelectedPortsID(IdsCount) = TempShp
                End If
            Next
        Next

        For IndsToSort As Integer = 0 To arrSelectedPortsID.Count - 1
            For IdsCount As Integer = IndsToSort + 1 To arrSelectedPortsID.Count - 1
                Dim ShpFR As BlockReference = acTrans.GetObject(arrSelectedPortsID(IndsToSort), OpenMode.ForRead)
                Dim ShpFI As BlockReference = acTrans.GetObject(arrSelectedPortsID(IdsCount), OpenMode.ForRead)

                If Math.Abs(ShpFR.Position.X - ShpFI.Position.X) <= 0.001 Then
                    If ShpFR.Position.Y > ShpFI.Position.Y Then
                        Dim TempShp As Object = arrSelectedPortsID(IndsToSort)
                        arrSelectedPortsID(IndsToSort) = arrSelectedPortsID.Item(IdsCount)
                        arrSelectedPortsID(IdsCount) = TempShp
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Shared so it can be called without an instance. It moves one symbol along a single axis
    ''' until its chosen port matches the reference port, then carries the envelope, balloons and
    ''' terminators along with it, all in one transaction.
    ''' </summary>
    Friend Shared Sub AlignSymbolsByPort(ByVal acDoc As Document, ByVal MoveSymbolObjId As ObjectId,
                                         ByVal MovePortObjID As ObjectId, ByVal withSymbolObjID As ObjectId,
                                         ByVal withPortObjID As ObjectId, ByVal alignHorizontal As Boolean)
        Dim tr As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Dim dl As DocumentLock = acDoc.LockDocument(DocumentLockMode.AutoWrite, Nothing, Nothing, False)

        Try
            Dim withPortBlkRef As BlockReference = tr.GetObject(withPortObjID, OpenMode.ForRead)
            Dim withSymblRef As BlockReference = tr.GetObject(withSymbolObjID, OpenMode.ForWrite)
            ' The port's Position is multiplied by its owning symbol's BlockTransform to get
            ' drawing coordinates, which shows the port position is held in the symbol's own block
            ' space.
            Dim withPort As Point3d = withPortBlkRef.Position.TransformBy(withSymblRef.BlockTransform)

            Dim movePortBlkRef As BlockReference = tr.GetObject(MovePortObjID, OpenMode.ForRead)
            Dim moveSymblRef As BlockReference = tr.GetObject(MoveSymbolObjId, OpenMode.ForWrite)
            Dim movePort As Point3d = movePortBlkRef.Position.TransformBy(moveSymblRef.BlockTransform)

            Dim exactMovePt As New Point3d
            exactMovePt = New Point3d

            ' Horizontal alignment changes only Y by the port difference. Example: reference port
            ' (10,5), moved port (3,2) and symbol at (1,1) give a new position of (1,4), a shift
            ' of (0,3). Vertical alignment changes only X in the same way.
            If alignHorizontal = True Then
                exactMovePt = New Point3d(moveSymblRef.Position.X, moveSymblRef.Position.Y + (withPort.Y - movePort.Y), 0)
            Else
                exactMovePt = New Point3d(moveSymblRef.Position.X + (withPort.X - movePort.X), moveSymblRef.Position.Y, 0)
            End If

            Dim TrMat3d As New Matrix3d
            TrMat3d = Matrix3d.Displacement(moveSymblRef.Position.GetVectorTo(exactMovePt))
            ' The extents are captured before the move so that UpdateEnvelopeAtPort can receive
            ' both the old and the new extents.
            Dim moveGeomertyExtents As Extents3d = moveSymblRef.GeometryExtentsBestFit
            moveSymblRef.TransformBy(TrMat3d)

            Dim objSymboProperty As New SymbolProperty(acDoc)
            ' The envelope update runs only when the moved symbol is a port symbol.
            If objSymboProperty.IsPortSymbol(moveSymblRef) Then
                CCommand.UpdateEnvelopeAtPort(acDoc, tr, moveGeomertyExtents, moveSymblRef.GeometryExtentsBestFit)
            End If

            ' Balloons and terminators get the same displacement matrix as the symbol, so they
            ' keep their offsets from it.
            objSymboProperty.RelocateBalloons(moveSymblRef, TrMat3d, tr, False)
            CCommand.RelocateSymbolTerminators(acDoc, tr, moveSymblRef.Handle, TrMat3d)

            tr.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception

            tr.Abort()
            acDoc.Editor.WriteMessage(ex.Message & vbLf)
        Finally
            dl.Dispose()
            tr.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Reads the active document itself rather than the acdoc field, so the form can call it
    ''' directly. If the reference is an envelope, nothing moves, but the empty transaction is still
    ''' committed. Envelopes in the move set are skipped.
    ''' </summary>
    Friend Shared Sub AlignSymbolsbyBoundingBox(ByVal BaseSymbolObjId As ObjectId, ByVal SymbolsToMoveOjId As ObjectIdCollection, ByVal AlignTo As AlignmentDirection)
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim tr As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Dim dl As DocumentLock = acDoc.LockDocument(DocumentLockMode.AutoWrite, Nothing, Nothing, False)
        Dim objSymboProperty As New SymbolProperty(acDoc)
        Dim symbol As Entity
        Dim BaseBBoxAlignMaxPoint As Point3d
        Dim BaseBBoxAlignMinPoint As Point3d
        Try
            symbol = tr.GetObject(BaseSymbolObjId, OpenMode.ForRead)
            If Not objSymboProperty.IsEnvelope(symbol) Then
                Dim blkRef As BlockReference = symbol
                BaseBBoxAlignMaxPoint = blkRef.GeometryExtentsBestFit.MaxPoint
                BaseBBoxAlignMinPoint = blkRef.GeometryExtentsBestFit.MinPoint
                For Each ObjId As ObjectId In SymbolsToMoveOjId
                    Dim symbolToMove As Entity
                    symbolToMove = tr.GetObject(ObjId, OpenMode.ForWrite)

                    If Not objSymboProperty.IsEnvelope(symbolToMove) Then
                        Dim symbolToMoveBlkRef As BlockReference = symbolToMove
                        Dim MoveBBoxAlignMaxPoint = symbolToMoveBlkRef.GeometryExtentsBestFit.MaxPoint
                        Dim MoveBBoxAlignMinPoint = symbolToMoveBlkRef.GeometryExtentsBestFit.MinPoint
                        Dim TrMat3d As New Matrix3d
                        Dim NewSymbolPos As New Point3d
                        ' Top and bottom match the max or min Y of the best-fit extents. Example:
                        ' reference max Y 20, moved symbol max Y 15 and position (4,3) give a new
                        ' position of (4,8).
                        If AlignTo = AlignmentDirection.KTop Then
                            NewSymbolPos = New Point3d(symbolToMoveBlkRef.Position.X, symbolToMoveBlkRef.Position.Y + (BaseBBoxAlignMaxPoint.Y - MoveBBoxAlignMaxPoint.Y), 0)
                        ElseIf AlignTo = AlignmentDirection.KBottom Then
                            NewSymbolPos = New Point3d(symbolToMoveBlkRef.Position.X, symbolToMoveBlkRef.Position.Y + (BaseBBoxAlignMinPoint.Y - MoveBBoxAlignMinPoint.Y), 0)
                        ElseIf AlignTo = AlignmentDirection.KMiddle Then
                            ' Both midpoint coordinates are computed, but KMiddle uses only Y and
                            ' KCenter only X.
                            Dim BaseMiddle As New Point3d(BaseBBoxAlignMinPoint.X + (BaseBBoxAlignMaxPoint.X - BaseBBoxAlignMinPoint.X) / 2, BaseBBoxAlignMinPoint.Y + (BaseBBoxAlignMaxPoint.Y - BaseBBoxAlignMinPoint.Y) / 2, 0)
                            Dim MoveMiddle As New Point3d(MoveBBoxAlignMinPoint.X + (MoveBBoxAlignMaxPoint.X - MoveBBoxAlignMinPoint.X) / 2, MoveBBoxAlignMinPoint.Y + (MoveBBoxAlignMaxPoint.Y - MoveBBoxAlignMinPoint.Y) / 2, 0)
                            NewSymbolPos = New Point3d(symbolToMoveBlkRef.Position.X, symbolToMoveBlkRef.Position.Y + (BaseMiddle.Y - MoveMiddle.Y), 0)
                        ElseIf AlignTo = AlignmentDirection.KCenter Then
                            Dim BaseMiddle As New Point3d(BaseBBoxAlignMinPoint.X + (BaseBBoxAlignMaxPoint.X - BaseBBoxAlignMinPoint.X) / 2, BaseBBoxAlignMinPoint.Y + (BaseBBoxAlignMaxPoint.Y - BaseBBoxAlignMinPoint.Y) / 2, 0)
                            Dim MoveMiddle As New Point3d(MoveBBoxAlignMinPoint.X + (MoveBBoxAlignMaxPoint.X - MoveBBoxAlignMinPoint.X) / 2, MoveBBoxAlignMinPoint.Y + (MoveBBoxAlignMaxPoint.Y - MoveBBoxAlignMinPoint.Y) / 2, 0)
                            NewSymbolPos = New Point3d(symbolToMoveBlkRef.Position.X + (BaseMiddle.X - MoveMiddle.X), symbolToMoveBlkRef.Position.Y, 0)
                        ElseIf AlignTo = AlignmentDirection.KLeft Then
                            ' Left and right match the min or max X. Example: reference min X 2,
                            ' moved min X 6 and position X 7 give a new X of 3.
                            NewSymbolPos = New Point3d(symbolToMoveBlkRef.Position.X + (BaseBBoxAlignMinPoint.X - MoveBBoxAlignMinPoint.X), symbolToMoveBlkRef.Position.Y, 0)
                        ElseIf AlignTo = AlignmentDirection.KRight Then
                            NewSymbolPos = New Point3d(symbolToMoveBlkRef.Position.X + (BaseBBoxAlignMaxPoint.X - MoveBBoxAlignMaxPoint.X), symbolToMoveBlkRef.Position.Y, 0)
                        End If
                        ' NewSymbolPos always has Z 0, so the displacement also takes a symbol
                        ' with a non-zero Z down to 0.
                        TrMat3d = Matrix3d.Displacement(symbolToMoveBlkRef.Position.GetVectorTo(NewSymbolPos))
                        symbolToMoveBlkRef.GeometryExtentsBestFit()
                        symbolToMoveBlkRef.TransformBy(TrMat3d)
                        ' Terminators are found by the symbol's handle and moved with the same
                        ' matrix before the balloons.
                        CCommand.RelocateSymbolTerminators(acDoc, tr, symbolToMove.Handle, TrMat3d)

                        objSymboProperty.RelocateBalloons(symbolToMoveBlkRef, TrMat3d, tr, False)
                    End If
                Next

            End If
            objSymboProperty = Nothing
            tr.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception

            tr.Abort()
            acDoc.Editor.WriteMessage(ex.Message & vbLf)
        Finally
            dl.Dispose()
            tr.Dispose()
        End Try
    End Sub


End Class
