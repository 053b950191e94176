Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices

Partial Public Class EditSolenoidInfo
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills the grid with at most two rows from the DBText labels on the layer of the active
    ''' naming style. Each label becomes "shown|US name|EU name": in US style a label "A" with a
    ''' nearby EU label "Y1" gives "A|A|Y1", and in EU style the label "Y1" gives "Y1|A|Y1". Field
    ''' order is the same in both styles. The first label found fills sSol(0) and every later one
    ''' overwrites sSol(1), so with three labels the third wins.
    ''' </summary>
    Private Sub ReadSolenoidName()

        ' MaxValue marks a side with no label. With a single label dRight stays MaxValue, the test
        ' below is false, and the label goes to visRightSolenoid while visLeftSolenoid stays
        ' empty.
        Dim dLeftLocation As Double = Double.MaxValue
        Dim dRightLocation As Double = Double.MaxValue
        Dim sSol(1) As String
        sSol(0) = String.Empty
        sSol(1) = String.Empty


        Dim visLeftSolenoid As String
        Dim visRightSolenoid As String

        Using acDoc.LockDocument()
            Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
                Try
                    Dim blkRef As BlockReference = acTrans.GetObject(visSymbolShape.ObjectId, OpenMode.ForRead)
                    Dim blkTableRecord As BlockTableRecord = acTrans.GetObject(blkRef.BlockTableRecord, OpenMode.ForRead)

                    Dim solctr As BlockTableRecordEnumerator = blkTableRecord.GetEnumerator
                    Dim i As Integer = 0
                    While solctr.MoveNext()
                        Dim oCtx As DBObject = acTrans.GetObject(solctr.Current, OpenMode.ForRead)

                        If TypeOf (oCtx) Is DBText Then
                            Dim oSolLabel As DBText = CType(oCtx, DBText)
                            If (oHydSettings.SolinoidNamingStyle = HyDrawCAD2024_Utility.Settings.EnumSolenoidNamingStyle.US) Then
                                If oSolLabel.Layer.ToString = "ISO_TEX_DES_US" Then
                                    If i = 0 Then
                                        sSol(0) = oSolLabel.TextString & "|" & oSolLabel.TextString & "|" & GetEquivalentSolenoidName(oSolLabel)
                                        dLeftLocation = oSolLabel.Position.X
                                    Else
                                        sSol(1) = oSolLabel.TextString & "|" & oSolLabel.TextString & "|" & GetEquivalentSolenoidName(oSolLabel)
                                        dRightLocation = oSolLabel.Position.X
                                    End If
                                    i = i + 1
                                End If

                            Else
                                If oSolLabel.Layer.ToString = "ISO_TEX_DES_EU" Then
                                    If i = 0 Then
                                        sSol(0) = oSolLabel.TextString & "|" & GetEquivalentSolenoidName(oSolLabel) & "|" & oSolLabel.TextString
                                        dLeftLocation = oSolLabel.Position.X
                                    Else
                                        sSol(1) = oSolLabel.TextString & "|" & GetEquivalentSolenoidName(oSolLabel) & "|" & oSolLabel.TextString
                                        dRightLocation = oSolLabel.Position.X
                                    End If

                                    i = i + 1
                                End If

                            End If
                        End If
                    End While
                    acTrans.Commit()

                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    ' On an AutoCAD error, the labels collected so far are still used below.
                    acTrans.Abort()
                End Try
            End Using
        End Using

        ' visRightSolenoid always receives the label with the smaller X, which is why its row is
        ' tagged LEFT. Example: sSol(0) at X=10 and sSol(1) at X=2 gives 2 < 10, so sSol(1) goes
        ' to visRightSolenoid.
        If dRightLocation < dLeftLocation Then
            visRightSolenoid = sSol(1)
            visLeftSolenoid = sSol(0)
        Else
            visRightSolenoid = sSol(0)
            visLeftSolenoid = sSol(1)
        End If

        ' Any exception while building rows is swallowed, so the grid keeps whatever rows were
        ' added before it.
        Try
            Dim rowNumber As Integer

            ' An empty entry means no label was found for that side, so no row is made.
            If visRightSolenoid.Trim <> "" Then
                Dim visRightSol() As String = visRightSolenoid.Split("|")
                rowNumber = DGVSolenoidName.Rows.Add("Solenoid " & visRightSol(0))
                DGVSolenoidName.Rows(rowNumber).Cells(0).Value = "Solenoid " & visRightSol(0)
                DGVSolenoidName.Rows(rowNumber).Cells(0).Tag = visRightSol(1)    'Equivalent Solenoid Name
                DGVSolenoidName.Rows(rowNumber).Cells(1).Tag = visRightSol(2)    ' Actual Solenoid Name
                DGVSolenoidName.Rows(rowNumber).Cells(1).Value = ""              ' Actual Solenoid ID
                DGVSolenoidName.Rows(rowNumber).Cells(2).Value = True
                ' Row position tag; the save methods on OK receive it as the row's Tag.
                DGVSolenoidName.Rows(rowNumber).Tag = "LEFT|BOTTOM"

                ' "+" binds tighter than "&", so the index is incremented before joining: the
                ' first row (index 0) reads "Solenoid1Function" and is stored under "Solenoid1".
                Dim FunctionPropName As String = "Solenoid" & DGVSolenoidName.Rows(rowNumber).Index + 1 & "Function"
                Dim SolFunctions As Collection = PublicMethods.ReadSolenoidFunctions(acDoc, visSymbolShape, FunctionPropName)
                SolDictionary.Add("Solenoid" & DGVSolenoidName.Rows(rowNumber).Index + 1, SolFunctions)
                SolFunctions = Nothing
                FunctionPropName = Nothing
                If DGVSolenoidName.Rows(rowNumber).Tag Is Nothing Or DGVSolenoidName.Rows(rowNumber).Tag = String.Empty Then
                    DGVSolenoidName.Rows(rowNumber).Tag = "LEFT|BOTTOM"
                End If

            End If

            ' Added after the left row, so it normally gets index 1 and reads "Solenoid2Function".
            If visLeftSolenoid.Trim <> "" Then
                Dim visLeftSol() As String = visLeftSolenoid.Split("|")
                rowNumber = DGVSolenoidName.Rows.Add("Solenoid " & visLeftSol(0))
                DGVSolenoidName.Rows(rowNumber).Cells(0).Value = "Solenoid " & visLeftSol(0)
                DGVSolenoidName.Rows(rowNumber).Cells(0).Tag = visLeftSol(1)    'Equivalent Solenoid Name
                DGVSolenoidName.Rows(rowNumber).Cells(1).Tag = visLeftSol(2)    ' Actual Solenoid Name
                DGVSolenoidName.Rows(rowNumber).Cells(1).Value = ""              ' Actual Solenoid ID
                DGVSolenoidName.Rows(rowNumber).Cells(2).Value = True
                ' The right-hand row is the one with the larger X, or the second label when both X
                ' values are equal.
                DGVSolenoidName.Rows(rowNumber).Tag = "RIGHT|BOTTOM"
                Dim FunctionPropName As String = "Solenoid" & DGVSolenoidName.Rows(rowNumber).Index + 1 & "Function"
                Dim SolFunctions As Collection = PublicMethods.ReadSolenoidFunctions(acDoc, visSymbolShape, FunctionPropName)
                SolDictionary.Add("Solenoid" & DGVSolenoidName.Rows(rowNumber).Index + 1, SolFunctions)
                SolFunctions = Nothing
                FunctionPropName = Nothing

                If DGVSolenoidName.Rows(rowNumber).Tag Is Nothing Or DGVSolenoidName.Rows(rowNumber).Tag = String.Empty Then
                    DGVSolenoidName.Rows(rowNumber).Tag = "RIGHT|BOTTOM"
                End If

            End If
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Looks in the same block definition for a label on the opposite naming layer, skipping the
    ''' label itself by handle, and returns the text of the first one found in enumeration order
    ''' that lies closer than the threshold. If none is found or an AutoCAD error occurs, the
    ''' label's own text is returned, so the US and EU fields then match.
    ''' </summary>
    Private Function GetEquivalentSolenoidName(ForSolShape As DBText) As String
        Dim dBasePtX As Double = ForSolShape.Position.X
        Dim dBasePtY As Double = ForSolShape.Position.Y
        Dim dTempPtX As Double
        Dim dTempPtY As Double
        ' The label's size (the diagonal of its extents) serves as the match radius. With extents
        ' 1.0 across, a label at (0,0) and another at (0.6,0.8) are exactly 1.0 apart, which is
        ' not less than 1.0, so they do not match.
        Dim dSolLabelMaxDistanceFromThisSymbol As Double = ForSolShape.GeometricExtents.MinPoint.DistanceTo(ForSolShape.GeometricExtents.MaxPoint)

        Using acDoc.LockDocument()
            Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
                Try
                    Dim blkRef As BlockReference = acTrans.GetObject(visSymbolShape.ObjectId, OpenMode.ForRead)
                    Dim blkTableRecord As BlockTableRecord = acTrans.GetObject(blkRef.BlockTableRecord, OpenMode.ForRead)

                    Dim solctr As BlockTableRecordEnumerator = blkTableRecord.GetEnumerator
                    While solctr.MoveNext()
                        Dim oCtx As DBObject = acTrans.GetObject(solctr.Current, OpenMode.ForRead)

                        If TypeOf (oCtx) Is DBText And (Not oCtx.Handle.Equals(ForSolShape.Handle)) Then
                            Dim oSolLabel As DBText = CType(oCtx, DBText)
                            If (oHydSettings.SolinoidNamingStyle = HyDrawCAD2024_Utility.Settings.EnumSolenoidNamingStyle.US) Then
                                If oSolLabel.Layer.ToString = "ISO_TEX_DES_EU" Then
                                    dTempPtX = oSolLabel.Position.X
                                    dTempPtY = oSolLabel.Position.Y
                                    Dim dCalDistance As Double = Math.Abs(Math.Sqrt(((dBasePtX - dTempPtX) * (dBasePtX - dTempPtX)) + (dBasePtY - dTempPtY) * (dBasePtY - dTempPtY)))
                                    If dCalDistance < dSolLabelMaxDistanceFromThisSymbol Then
                                        ' Returning here leaves both Using blocks, which dispose
                                        ' the transaction without Commit; only reads were made.
                                        Return oSolLabel.TextString
                                    End If
                                End If
                            Else
                                If oSolLabel.Layer.ToString = "ISO_TEX_DES_US" Then
                                    dTempPtX = oSolLabel.Position.X
                                    dTempPtY = oSolLabel.Position.Y
                                    Dim dCalDistance As Double = Math.Abs(Math.Sqrt(((dBasePtX - dTempPtX) * (dBasePtX - dTempPtX)) + (dBasePtY - dTempPtY) * (dBasePtY - dTempPtY)))
                                    If dCalDistance < dSolLabelMaxDistanceFromThisSymbol Then
                                        Return oSolLabel.TextString
                                    End If
                                End If
                            End If
                        End If
                    End While
                    acTrans.Commit()

                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    acTrans.Abort()
                End Try
            End Using
        End Using
        Return ForSolShape.TextString
    End Function


    ''' <summary>
    ''' Returns the named layer's id, adding a new layer record when the table lacks it. It runs
    ''' inside the caller's transaction, so a new layer persists only if the caller commits, and the
    ''' document must allow writing because the table is upgraded to write.
    ''' </summary>
    Private Function GetLayer(ByVal acDoc As Document, _
                         ByVal acTrans As Transaction, _
                         ByVal LayerName As String) As ObjectId
        Dim acLyrTbl As LayerTable
        acLyrTbl = acTrans.GetObject(acDoc.Database.LayerTableId, _
                                                OpenMode.ForRead)
        If acLyrTbl.Has(LayerName) = False Then
            Dim acLyrTblRec As New LayerTableRecord()
            acLyrTblRec.Name = LayerName
            acLyrTbl.UpgradeOpen()
            Dim objAdded As ObjectId = acLyrTbl.Add(acLyrTblRec)
            ' Registers the new record with the transaction, so it is committed or discarded
            ' together with the caller's other changes.
            acTrans.AddNewlyCreatedDBObject(acLyrTblRec, True)
            Return objAdded
        Else
            Return acLyrTbl(LayerName)
        End If
    End Function

    ''' <summary>
    ''' Arguments are ordered x1, x2, y1, y2 rather than as point pairs. The distance from (0,0) to
    ''' (3,4) is DistanceFromPoint(0, 3, 0, 4) = 5.
    ''' </summary>
    Public Function DistanceFromPoint(x1 As Double, x2 As Double, y1 As Double, y2 As Double) As Double
        Return Math.Abs(Math.Sqrt(((x1 - x2) * (x1 - x2)) + ((y1 - y2) * (y1 - y2))))
    End Function

    ''' <summary>
    ''' True only when every row's ID cell is non-blank after trimming; an empty grid returns True.
    ''' </summary>
    Private Function ValidateSolenoid() As Boolean
        For ctr As Integer = 0 To DGVSolenoidName.RowCount - 1
            If DGVSolenoidName.Rows(ctr).Cells(1).Value Is Nothing Then
                Return False
            End If

            If DGVSolenoidName.Rows(ctr).Cells(1).Value.trim = "" Then
                Return False
            End If

        Next
        Return True
    End Function

    ''' <summary>
    ''' Returns 0 when all IDs are valid, 1 for a missing or blank ID and 2 for a repeated one,
    ''' stopping at the first problem in row order. IDs are trimmed before the case-sensitive
    ''' comparison, so " A" and "A" count as duplicates, while "a" and "A" do not.
    ''' </summary>
    Private Function ValidateSolenoidID() As Integer
        Dim lstSolIDs As New List(Of String)
        For ctr As Integer = 0 To DGVSolenoidName.RowCount - 1
            If DGVSolenoidName.Rows(ctr).Cells(1).Value Is Nothing Then
                Return 1
            End If

            If DGVSolenoidName.Rows(ctr).Cells(1).Value.trim = "" Then
                Return 1
            End If

            ' Subsystems skip the uniqueness check, so they can only return 0 or 1.
            If Not IsSubSystem Then
                If lstSolIDs.Contains(DGVSolenoidName.Rows(ctr).Cells(1).Value.trim) Then
                    Return 2
                Else
                    lstSolIDs.Add(DGVSolenoidName.Rows(ctr).Cells(1).Value.trim)
                End If
            End If

        Next

        Return 0
    End Function

    ''' <summary>
    ''' Gathers the distinct solenoid IDs of every model-space block reference except the selected
    ''' one. For a valid subsystem, the nested references in its definition that are valid symbols
    ''' and not envelopes are read instead of the subsystem itself. On any exception the transaction
    ''' is aborted and the IDs gathered so far are returned.
    ''' </summary>
    Private Function GetAllSolIDs(ByVal acDoc As Document, ByVal oSymProp As ObvaRia.SymbolProperty, ByVal selectedObject As Entity) As Object
        Dim allSolenoidIds As New Collection
        Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
            Try
                Dim oBlockTbl As BlockTable = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
                Dim oBlockTableRec As BlockTableRecord = acTrans.GetObject(oBlockTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)
                Dim btrEnum As BlockTableRecordEnumerator = oBlockTableRec.GetEnumerator
                While btrEnum.MoveNext
                    Dim ctxObj As DBObject = acTrans.GetObject(btrEnum.Current, OpenMode.ForRead)
                    If (TypeOf ctxObj Is BlockReference) Then
                        If selectedObject.ObjectId <> ctxObj.ObjectId Then
                            Dim blkRef As BlockReference = CType(acTrans.GetObject(ctxObj.ObjectId, OpenMode.ForRead), BlockReference)
                            If oSymProp.IsValidSubSystem(ctxObj) Then

                                Dim bspaceTable As BlockTableRecord = acTrans.GetObject(blkRef.BlockTableRecord, OpenMode.ForRead)

                                Dim blockBtrEnum As BlockTableRecordEnumerator
                                blockBtrEnum = bspaceTable.GetEnumerator

                                While blockBtrEnum.MoveNext
                                    Dim oblkObj As DBObject = acTrans.GetObject(blockBtrEnum.Current, OpenMode.ForRead)
                                    If (TypeOf oblkObj Is BlockReference) Then
                                        Dim blkRefs As BlockReference = CType(acTrans.GetObject(oblkObj.ObjectId, OpenMode.ForRead), BlockReference)
                                        If (oSymProp.IsValidSymbol(blkRefs) And Not oSymProp.IsEnvelope(blkRefs)) Then
                                            ReadChildSolenoidIDs(acDoc, blkRefs, allSolenoidIds, acTrans)
                                        End If
                                    End If
                                End While

                            Else
                                ' Non-subsystem references are read directly through their own
                                ' attributes.
                                ReadChildSolenoidIDs(acDoc, blkRef, allSolenoidIds, acTrans)

                            End If
                        End If
                    End If
                End While
                acTrans.Commit()

            Catch ex As Exception
                acTrans.Abort()
            End Try
        End Using

        Return allSolenoidIds
    End Function


    ''' <summary>
    ''' Adds the text of every attribute whose tag contains SOLENOID but not FUNCTION, ignoring
    ''' case, to the shared collection. For example, "SOLENOID1" is read and "SOLENOID1FUNCTION" is
    ''' not.
    ''' </summary>
    Private Sub ReadChildSolenoidIDs(ByVal acDoc As Document, ByVal blkRef As BlockReference, ByRef allSolenoidIds As Collection, ByVal acTrans As Transaction)
        Dim solID As String = String.Empty
        If SymbolWithSolenoidInfo(blkRef) Then
            Using acDoc.LockDocument()
                Try
                    Dim attCol As AttributeCollection = blkRef.AttributeCollection
                    For Each oAttId As ObjectId In attCol
                        Dim oBlkAttRef As AttributeReference = CType(acTrans.GetObject(oAttId, OpenMode.ForRead), AttributeReference)
                        If oBlkAttRef.Tag.ToUpperInvariant.Contains("SOLENOID") And Not oBlkAttRef.Tag.ToUpperInvariant.Contains("FUNCTION") Then

                            solID = oBlkAttRef.TextString
                            If Not solID Is String.Empty Then
                                ' The collection is keyed by the ID itself, so Contains tests the
                                ' key and a repeated ID is added only once.
                                If Not allSolenoidIds.Contains(solID) Then allSolenoidIds.Add(solID, solID)
                            End If
                        End If

                    Next
                Catch ex As Autodesk.AutoCAD.Runtime.Exception

                End Try
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Resolves a handle string to an entity opened for read, returning Nothing when the open
    ''' raises an AutoCAD error.
    ''' </summary>
    Private Function GetEntityFromHandle(EntityHandleValue As String) As Entity
        Dim iFail As Integer
        ' False means a missing handle is not created; the lookup just fails.
        Dim idActualObj As ObjectId = acDoc.Database.GetObjectId(False, New Handle(EntityHandleValue), iFail)
        Using objTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
            Try
                Dim objBlock As Entity = objTrans.GetObject(idActualObj, OpenMode.ForRead)
                objTrans.Commit()
                Return objBlock
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                objTrans.Abort()
            End Try
        End Using
        Return Nothing
    End Function

    ''' <summary>
    ''' Validates, then saves functions, registers the XData application, writes each row, marks the
    ''' symbol with XData, renames changed functions on other symbols, and finally stores the master
    ''' functions and settings before closing.
    ''' </summary>
    Private Sub BtnOK_Click(sender As System.Object, e As System.EventArgs) Handles BtnOK.Click
        Dim sResult As Integer = ValidateSolenoidID()

        ' Code 1 leaves the dialog open so the missing ID can be entered; code 2 does the same for
        ' a repeated ID.
        If sResult = 1 Then
            MsgBox(resManager.GetString("PleaseEnterSolenoidIdForOneOrMoreSolenoid"), MsgBoxStyle.OkOnly, Me.Text)
            Exit Sub

        ElseIf sResult = 2 Then
            MsgBox(resManager.GetString("OneOrMoreSolenoidIdIsNotUnique."))
            Exit Sub
        End If

        SaveSolenoidFunctions()

        ' Registration must precede every XData write below, because AutoCAD rejects XData for an
        ' application name that is not in the registered application table.
        RegisterXDataApp("HyDraw_SymbolSolenoid")

        For ctr As Integer = 0 To DGVSolenoidName.RowCount - 1
            Dim sEquSolName As String = DGVSolenoidName.Rows(ctr).Cells(0).Value
            Dim sSolID As String = DGVSolenoidName.Rows(ctr).Cells(1).Value
            Dim boolRev As Boolean = DGVSolenoidName.Rows(ctr).Cells(2).Value
            Dim sEquSolNameTag As String = DGVSolenoidName.Rows(ctr).Cells(0).Tag
            Dim sSolNameTag As String = DGVSolenoidName.Rows(ctr).Cells(1).Tag
            Dim sSolNumberTag As String = DGVSolenoidName.Rows(ctr).Cells(2).Tag

            If IsSubSystem Then ' this is only for subSystem part. so we have to store a little different way. so that value doesn't change when ObjectProperty syncs 

                ' The subsystem tag holds "number:handle". For example, "3:ABC" gives solenoid
                ' number "3" and the entity found from handle "ABC".
                Dim solnums() As String = sSolNumberTag.Split(":")
                Dim sSolNum As String = solnums(0)
                Dim sSolHandle As String = solnums(1)
                Dim objBlk As Entity = GetEntityFromHandle(sSolHandle)

                AddOrUpdateSolenoidIDForSubSystem(sEquSolName, sSolNum, sSolID, boolRev, DGVSolenoidName.Rows(ctr).Tag, sEquSolNameTag, sSolNameTag, objBlk, ctr)
                AddOrUpdateSolenoidFunctionForSubSystem(ctr, DGVSolenoidName.Rows(ctr).Tag, objBlk, DGVSolenoidName.Rows(ctr).Cells(1).Value)                      ' Update solenoid function Info
            Else

                ' Outside subsystems, the third-cell tag is passed whole as the solenoid number.
                AddOrUpdateSolenoidID(sEquSolName, sSolNumberTag, sSolID, boolRev, DGVSolenoidName.Rows(ctr).Tag, sEquSolNameTag, sSolNameTag, ctr)
                AddOrUpdateSolenoidFunction(ctr, DGVSolenoidName.Rows(ctr).Tag, sSolID)                      ' Update solenoid function Info

            End If

        Next

        Dim MasterData As New ResultBuffer
        ' Group code 1001 names the registered application and must come first; 1000 is a string
        ' value.
        MasterData.Add(New TypedValue(1001, "HyDraw_SymbolSolenoid"))
        MasterData.Add(New TypedValue(1000, True)) ' Not Master Subsystem

        PublicMethods.AddXData(acDoc, visSymbolShape.ObjectId, MasterData)

        'To change the intelligent function names for the symbols
        For Each masterFunc As SolenoidInfo.SolenoidFunction In MasterFunctions
            ' The comparison ignores case and the spaces in Name: Name "Lift Up" with InternalName
            ' "LIFTUP" is left alone, while InternalName "LOWER" triggers a rename.
            If Not masterFunc.InternalName.ToUpperInvariant = masterFunc.Name.ToUpperInvariant.Replace(" ", String.Empty) Then

                For Each sym As Entity In masterFunc.Symbols
                    ' The symbol being edited is skipped here; the other symbols sharing the
                    ' function are renamed.
                    If sym.ObjectId <> visSymbolShape.ObjectId Then
                        PublicMethods.UpdatFunctionName(acDoc, CType(sym, BlockReference), masterFunc, SolNum)
                        SolNum = 0
                    End If
                Next
            End If
        Next

        ' Runs after the renames, so the master functions are written last.
        WriteMasterFunction()

        My.Settings.Save()

        ' Closing only follows a successful validation; both failure paths exit earlier.
        Me.Close()

    End Sub

End Class
