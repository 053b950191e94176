Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports ObvaRia
Imports VestLocalization
Imports Application = Autodesk.AutoCAD.ApplicationServices.Application
Imports Exception = System.Exception

Partial Public Class AddSymbol
    Inherits System.Windows.Forms.Form

#Region "Global Variables"

    ' Get reference to the active AutoCAD Document

#End Region

    ''' <summary>
    ''' Collects the solenoid IDs of one block reference into the four dictionaries, using every
    ''' attribute whose tag contains SOLENOID but not FUNCTION, in any letter case. For a
    ''' non-subsystem, each such attribute is first moved by DispToOrigin and, if IsImperial is set,
    ''' scaled. This changes the attribute in the drawing inside the caller's transaction.
    ''' </summary>
    Private Sub ReadSolenoidIDForComponent(ByVal acTrans As Transaction, ByVal blkRef As BlockReference, ByVal isSubsystem As Boolean, Optional ByVal DispToOrigin As Matrix3d = Nothing, Optional ByVal IsImperial As Boolean = False)
        Dim SolenoidID As String = String.Empty, SolFuncID As String = String.Empty
        Dim VerticalAlignment As String = String.Empty, HorizontalAlignment As String = String.Empty
        Dim i = 0, j = 0

        Dim acAttRef As AttributeReference
        Dim acAttCol As AttributeCollection
        ' get attribute collection from referenced block
        Dim AttributeID As ObjectId

        acAttCol = blkRef.AttributeCollection
        ' Cycle through attributes in collection
        For Each AttributeID In acAttCol
            HorizontalAlignment = "LEFT"
            VerticalAlignment = "BOTTOM"
            ' Attributes are opened read-only and upgraded only when they must be moved.
            acAttRef = DirectCast(acTrans.GetObject(AttributeID, OpenMode.ForRead), AttributeReference)
            ' Update selected properties
            If acAttRef.Tag.ToUpperInvariant.Contains("SOLENOID") And Not acAttRef.Tag.ToUpperInvariant.Contains("FUNCTION") Then
                ' Subsystem attributes are read where they stand, with no transform or scaling.
                If Not isSubsystem Then
                    acAttRef.UpgradeOpen()
                    ' The move comes before the scaling because multiplying a point scales it
                    ' about the origin. Moving first keeps the scaled position relative to the
                    ' symbol.
                    acAttRef.TransformBy(DispToOrigin)
                    If IsImperial = True Then
                        ' Each coordinate is multiplied, so a position of (2, 1, 0) becomes (50.8,
                        ' 25.4, 0).
                        acAttRef.Position *= 25.4
                    End If
                    acAttRef.DowngradeOpen()
                End If
                SolenoidID = acAttRef.TextString
                ' A second attribute with the same text keeps the position already recorded.
                If Not SolPositionDictionary.ContainsKey(SolenoidID) Then
                    SolPositionDictionary.Add(SolenoidID, acAttRef.Position)
                End If
                SolFuncID = acAttRef.TextString & "Function"
                ' The function label sits two text heights lower, with Z forced to zero. An
                ' attribute at (10, 20) with height 2.5 gives (10, 15, 0).
                Dim FuctionPosition As New Point3d(acAttRef.Position.X, acAttRef.Position.Y - (2 * acAttRef.Height), 0.0)
                If Not SolFuncPositionDictionary.ContainsKey(SolFuncID) Then
                    SolFuncPositionDictionary.Add(SolFuncID, FuctionPosition)
                End If
                ' A duplicate key in these two Adds is swallowed, so any earlier entry is kept.
                Try
                    SolDictionary.Add(SolenoidID, acAttRef.TextString)
                    SolFuncDictionary.Add(SolFuncID, acAttRef.TextString)
                Catch ex As Exception
                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' Picks the ID alignment by comparing the text's extents midpoint with the block reference's
    ''' extents midpoint. Left or bottom wins ties. When the text is empty, the ID is written in,
    ''' measured, and then blanked again. When the text already has content, its current extents
    ''' are measured.
    ''' </summary>
    Private Sub GetTextAlignmentPosition(ByVal acTrans As Transaction, ByVal ParentShape As BlockReference, ByVal SolShape As DBText, ByRef Vertical As String, ByRef Horizontal As String, ByVal IDText As String)
        Dim XMidPointSymbol As Double, YMidPointSymbol As Double, XMidPointSolenoid As Double, YMidPointSolenoid As Double
        If Not IsNothing(ParentShape.GeometricExtents) Then
            XMidPointSymbol = (ParentShape.GeometricExtents.MaxPoint.X + ParentShape.GeometricExtents.MinPoint.X) / 2
            YMidPointSymbol = (ParentShape.GeometricExtents.MaxPoint.Y + ParentShape.GeometricExtents.MinPoint.Y) / 2
            If SolShape.TextString Is Nothing Or SolShape.TextString = String.Empty Then
                SolShape.UpgradeOpen()
                ' An empty text has no useful extents, so the ID is written in for the moment just
                ' to measure it.
                SolShape.TextString = IDText
                If Not IsNothing(SolShape.GeometricExtents) Then
                    XMidPointSolenoid = (SolShape.GeometricExtents.MaxPoint.X + SolShape.GeometricExtents.MinPoint.X) / 2
                    YMidPointSolenoid = (SolShape.GeometricExtents.MaxPoint.Y + SolShape.GeometricExtents.MinPoint.Y) / 2
                    SolShape.TextString = String.Empty
                    SolShape.DowngradeOpen()
                Else
                    XMidPointSolenoid = (SolShape.GeometricExtents.MaxPoint.X + SolShape.GeometricExtents.MinPoint.X) / 2
                    YMidPointSolenoid = (SolShape.GeometricExtents.MaxPoint.Y + SolShape.GeometricExtents.MinPoint.Y) / 2
                End If
            Else
                XMidPointSolenoid = (SolShape.GeometricExtents.MaxPoint.X + SolShape.GeometricExtents.MinPoint.X) / 2
                YMidPointSolenoid = (SolShape.GeometricExtents.MaxPoint.Y + SolShape.GeometricExtents.MinPoint.Y) / 2
            End If
            ' If the symbol spans X 0 to 20 (midpoint 10) and the text midpoint is 14, the result
            ' is RIGHT. A text midpoint of 10 gives LEFT.
            If XMidPointSolenoid <= XMidPointSymbol Then
                Horizontal = "LEFT"
            Else
                Horizontal = "RIGHT"
            End If
            If YMidPointSolenoid <= YMidPointSymbol Then
                Vertical = "BOTTOM"
            Else
                Vertical = "TOP"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Always appends a new yellow text (colour index 2) of height 2.5 at the given position in
    ''' model space. It never edits an existing text. The text gets XData registered under oTag, and
    ''' is placed on layer ISO_TEX_DES with style ISO_TEX_POS, each created if missing. oReturn is
    ''' never reassigned, so every path returns Nothing. Any failure is caught and nothing is
    ''' reported.
    ''' </summary>
    Private Function AddOrUpdateSolenoidID(ByVal acTempDoc As Document, ByVal oTag As String, ByVal Propvalue As String, ByVal show As Boolean, ByVal alignment As String, ByVal oExistingPosition As Point3d)
        Dim oReturn As Entity = Nothing
        Dim oTextHeight As Double = 2.5
        Try
            Dim oMove As Boolean = False
            ' The document must be locked because this runs from a form rather than inside a
            ' command.
            Using acDocLock As DocumentLock = acTempDoc.LockDocument
                Dim acTrans As Transaction = acTempDoc.Database.TransactionManager.StartTransaction()
                Try
                    Dim LineSelected As Boolean = False
                    Dim acBlkTbl As BlockTable = acTrans.GetObject(acTempDoc.Database.BlockTableId, OpenMode.ForRead)
                    ' Model space is opened for write because the new text is appended to it.
                    Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    Dim acEnum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator
                    Dim acText As DBText = Nothing
                    acText = New DBText
                    acText.SetDatabaseDefaults()
                    acText.Height = oTextHeight
                    acText.Rotation = 0
                    acText.TextString = Propvalue
                    acText.ColorIndex = 2
                    acText.Position = oExistingPosition

                    'Create xdata "id" in regapp table
                    Dim appName As String
                    ' The first XData item must be the registered application name. The two
                    ' strings follow, and then the show flag stored under group code 1071, a
                    ' 32-bit integer.
                    Dim rb As ResultBuffer
                    appName = oTag
                    rb = New ResultBuffer()
                    rb.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, appName))
                    rb.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, "a"))
                    rb.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, "b"))
                    rb.Add(New TypedValue(1071, If(show, 1, 0)))
                    Dim acRegAppTable As RegAppTable = acTempDoc.Database.RegAppTableId.GetObject(OpenMode.ForWrite)
                    ' The application name must exist in the RegAppTable before XData under it can
                    ' be assigned, so it is registered first when missing.
                    If Not acRegAppTable.Has(appName) Then
                        Dim acRegAppTableRecord As New RegAppTableRecord
                        acRegAppTableRecord.Name = appName
                        acRegAppTable.Add(acRegAppTableRecord)
                        acTrans.AddNewlyCreatedDBObject(acRegAppTableRecord, True)
                    End If
                    acRegAppTable.DowngradeOpen()
                    acRegAppTable.Dispose()
                    acText.XData = rb

                    Dim LayerId As ObjectId
                    ' The layer is looked up or created in the same transaction, so an abort below
                    ' also discards a newly created layer.
                    LayerId = GetLayer(acTempDoc, acTrans, "ISO_TEX_DES")
                    acText.LayerId = LayerId

                    ' SetDatabaseDefaults gave the text the drawing's current style. The style is
                    ' replaced only when that style is not already ISO_TEX_POS.
                    If Not (acText.TextStyleName = "ISO_TEX_POS") Then
                        Dim oTextStyle As ObjectId
                        oTextStyle = GetTextStyle(acTempDoc, acTrans, "ISO_TEX_POS")
                        acText.TextStyleId = oTextStyle
                    End If

                    ' The entity must be appended to its owner before it is added to the
                    ' transaction as a new object.
                    acBlkTblRec.AppendEntity(acText)
                    acTrans.AddNewlyCreatedDBObject(acText, True)
                    acBlkTblRec.DowngradeOpen()
                    acBlkTblRec.Dispose()
                    acTrans.Commit()
                Catch ex As Exception
                    ' Aborting discards the text together with any layer, text style or registered
                    ' application created in this transaction.
                    acTrans.Abort()
                Finally
                    ' The screen is refreshed whether the transaction was committed or aborted.
                    acTempDoc.Editor.UpdateScreen()
                    acTrans.Dispose()
                End Try
            End Using
        Catch ex As Exception
        End Try
        Return oReturn
    End Function

    ''' <summary>
    ''' Returns the ID of the named layer, creating it with default properties when absent. The
    ''' table is opened read-only and upgraded only to add a record. The new layer persists only if
    ''' the caller commits acTrans.
    ''' </summary>
    Public Shared Function GetLayer(ByVal acDoc As Document, ByVal acTrans As Transaction, ByVal LayerName As String) As ObjectId
        Dim oids As ObjectId
        Dim lt As LayerTable = acTrans.GetObject(acDoc.Database.LayerTableId, OpenMode.ForRead)
        If lt.Has(LayerName) = False Then
            Dim ltr As New LayerTableRecord()
            ltr.Name = LayerName
            lt.UpgradeOpen()
            oids = lt.Add(ltr)
            acTrans.AddNewlyCreatedDBObject(ltr, True)
            Return oids
        Else
            Return lt(LayerName)
        End If
    End Function

    ''' <summary>
    ''' Works the same way as GetLayer for text styles. A created style has only its name set, so
    ''' all its other properties keep their defaults.
    ''' </summary>
    Public Shared Function GetTextStyle(ByVal acDoc As Document, ByVal acTrans As Transaction, ByVal TextStyle As String) As ObjectId
        Dim oids As ObjectId
        Dim tt As TextStyleTable = acTrans.GetObject(acDoc.Database.TextStyleTableId, OpenMode.ForRead)
        If tt.Has(TextStyle) = False Then
            Dim ttr As New TextStyleTableRecord()
            ttr.Name = TextStyle
            tt.UpgradeOpen()
            oids = tt.Add(ttr)
            acTrans.AddNewlyCreatedDBObject(ttr, True)
            Return oids
        Else
            Return tt(TextStyle)
        End If

    End Function

    ''' <summary>
    ''' Scans one block definition. For nested PORT references (matched in any letter case), a zero
    ''' Rotation argument is replaced by the rotation of the first PORT found. If a PORT has a
    ''' negative X scale, its attributes are set to rotation 0. Attributes that had a rotation are
    ''' also marked as mirrored in X. Then every text in the definition is unmirrored and set to
    ''' rotation 0 when the final Rotation is zero or any PORT was mirrored. Errors are swallowed,
    ''' and the function returns Nothing.
    ''' </summary>
    Private Function ChangeMirroredText(ByVal btr As BlockTableRecord, ByVal acTrans As Transaction, ByVal Rotation As Double)
        Try
            Dim oEntity As Entity
            Dim Entities = btr.GetEnumerator
            Dim IsMirrored As Boolean = False
            Dim TextIDs As New ObjectIdCollection
            Dim oBlock As BlockReference
            Dim ScaleFactor As Scale3d
            Do While Entities.MoveNext
                oEntity = acTrans.GetObject(Entities.Current, OpenMode.ForRead)
                If TypeOf oEntity Is BlockReference Then
                    oBlock = oEntity
                    If oBlock.Name.ToUpperInvariant = "PORT" Then
                        ScaleFactor = oBlock.ScaleFactors
                        ' Once a PORT sets Rotation, later PORTs no longer change it. If the first
                        ' PORT has rotation 1.57, texts are then straightened only when some PORT
                        ' is mirrored.
                        If Rotation = 0 Then
                            Rotation = oBlock.Rotation
                        End If
                        ' A scale of (-1, 1, 1) marks a PORT as mirrored.
                        If ScaleFactor.X < 0 Then
                            IsMirrored = True
                            If oBlock.AttributeCollection.Count > 0 Then
                                Dim acObjAttRef As AttributeReference
                                Dim ObjAttRefID As ObjectId
                                For Each ObjAttRefID In oBlock.AttributeCollection
                                    acObjAttRef = acTrans.GetObject(ObjAttRefID, OpenMode.ForWrite)
                                    If acObjAttRef.Rotation <> 0 Then
                                        acObjAttRef.IsMirroredInX = True
                                    End If
                                    acObjAttRef.Rotation = 0
                                    acObjAttRef.DowngradeOpen()
                                Next
                            End If
                        End If
                    End If
                ElseIf TypeOf oEntity Is DBText Then
                    ' Texts are handled only after the scan, because whether to straighten them
                    ' depends on Rotation and IsMirrored, and those are final only once every PORT
                    ' has been seen.
                    TextIDs.Add(oEntity.ObjectId)
                End If
            Loop
            For Each TextID As ObjectId In TextIDs
                Dim oTextShape As DBText = acTrans.GetObject(TextID, OpenMode.ForRead)
                If Rotation = 0 Or IsMirrored Then
                    oTextShape.UpgradeOpen()
                    oTextShape.IsMirroredInX = False
                    oTextShape.IsMirroredInY = False
                    oTextShape.Rotation = 0
                    oTextShape.DowngradeOpen()
                End If
            Next
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Edits the block definition behind BlkRef, which every insert of that block shares. Every
    ''' attribute definition except the exact, case-sensitive tag ITEM# is hidden, and any tag
    ''' containing SOLENOID is erased. Changes are committed only with the caller's transaction, and
    ''' errors are swallowed.
    ''' </summary>
    Private Sub DeleteDisplayText(ByVal acTrans As Transaction, ByRef BlkRef As BlockReference)
        Try
            Dim acBlkTblRec As BlockTableRecord
            acBlkTblRec = acTrans.GetObject(BlkRef.BlockTableRecord, OpenMode.ForWrite)
            Dim enumer = acBlkTblRec.GetEnumerator
            Do While enumer.MoveNext
                ' Every entity in the definition is opened for write, not only attribute
                ' definitions.
                Dim obj = acTrans.GetObject(enumer.Current, OpenMode.ForWrite, False, True)
                If TypeOf (obj) Is AttributeDefinition Then
                    Dim oAttr As AttributeDefinition = DirectCast(obj, AttributeDefinition)
                    If Not oAttr.Tag.Equals("ITEM#") Then
                        oAttr.Visible = False
                    End If
                    If oAttr.Tag.ToUpperInvariant.Contains("SOLENOID") Then
                        obj.Erase()
                    End If
                End If
            Loop
            acBlkTblRec.DowngradeOpen()
            acBlkTblRec.Dispose()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when a solenoid ID occurs twice. A Dictionary.Add that throws on a repeated key
    ''' marks the duplicate. Selected texts whose XData holds any value containing SOLENOID add
    ''' their text string. When exactly one valid symbol was selected, the SOLENOID (non-FUNCTION)
    ''' attributes of the first selected block reference are added as well. Both parameters hide the
    ''' fields of the same name.
    ''' </summary>
    Private Function CheckDuplicateSolenoidID(ByVal ValidSymbolCount As Integer, ByVal SelectedEntities As ObjectId()) As Boolean
        Dim acTrans As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction()
        Dim SolenoidIDs As New Dictionary(Of String, String)
        Dim IsDuplicate As Boolean = False
        Try
            For i As Integer = 0 To SelectedEntities.Length - 1 Step 1
                Dim oentity As Entity = acTrans.GetObject(SelectedEntities(i), OpenMode.ForRead)
                If TypeOf oentity Is DBText Then
                    Dim oText As DBText = oentity
                    Try
                        Dim acRb As ResultBuffer
                        acRb = oText.XData
                        If acRb IsNot Nothing Then
                            For Each item In acRb
                                ' The first matching XData value ends the inner loop, so one text
                                ' is added only once.
                                If item.Value.ToString.ToUpperInvariant.Contains("SOLENOID") Then
                                    ' Two labels both reading Y1 make the second Add throw.
                                    SolenoidIDs.Add(oText.TextString, oText.TextString)
                                    Exit For
                                End If
                            Next
                        End If
                    Catch ex As Exception
                        IsDuplicate = True
                        ' This leaves the loop over the selection, so later texts are not
                        ' examined.
                        Exit For
                    End Try
                End If
            Next
            If ValidSymbolCount = 1 And Not IsDuplicate Then
                For i As Integer = 0 To SelectedEntities.Length - 1 Step 1
                    Dim oentity As Entity = acTrans.GetObject(SelectedEntities(i), OpenMode.ForRead)
                    If TypeOf oentity Is BlockReference Then
                        Dim blkRef As BlockReference = oentity
                        Dim acAttCol As AttributeCollection = blkRef.AttributeCollection
                        For Each AttributeID As ObjectId In acAttCol
                            Dim acAttRef As AttributeReference = acTrans.GetObject(AttributeID, OpenMode.ForRead)
                            Try
                                If acAttRef.Tag.ToUpperInvariant.Contains("SOLENOID") And Not acAttRef.Tag.ToUpperInvariant.Contains("FUNCTION") Then
                                    ' The key is the ID text, so an attribute reading Y1 also
                                    ' clashes with a selected label reading Y1.
                                    SolenoidIDs.Add(acAttRef.TextString, acAttRef.Tag)
                                End If
                            Catch ex As Exception
                                IsDuplicate = True
                                ' This exits only the attribute loop. The Exit For after it still
                                ' stops the search at this first block reference.
                                Exit For
                            End Try
                        Next
                        Exit For
                    End If
                Next
            End If
            acTrans.Commit()
        Catch ex As Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try
        Return IsDuplicate
    End Function

    ''' <summary>
    ''' Entry point of the form. Without build mode, the user picks objects, and the picks become
    ''' the implied selection. In build mode, SelectAllEntitesForBuild supplies the action. The call
    ''' then returns early if CheckOnlyBalloonsSelected reports true. Otherwise it counts valid
    ''' symbols and either warns about more than one, starts AddComponent, or shows this form
    ''' modelessly.
    ''' </summary>
    Public Sub AddValidSymbol(ByVal IsBuildMode As Boolean)
        oActiveDocument = Core.Application.DocumentManager.MdiActiveDocument
        Dim validSymbolSelected As Boolean = False
        Dim action As String = ""
        Dim oSymbolID As ObjectId
        If IsBuildMode = False Then
            ' The key is added only when absent, because adding an existing key would throw on a
            ' repeated call.
            If Not oActiveDocument.UserData.ContainsKey("PrevDoc") Then
                oActiveDocument.UserData.Add("PrevDoc", True)
            End If
            ' Focus moves to the drawing so the selection prompt gets the user's input instead of
            ' the form.
            Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView()
            Dim pl As New PromptSelectionOptions
            pl.MessageForAdding = resManager.GetString("SelectSymbolToAdd")
            pl.AllowDuplicates = False
            pl.SingleOnly = False
            Dim acSSPrompt As PromptSelectionResult

            acSSPrompt = oActiveDocument.Editor.GetSelection(pl)
            ' Check the status of the prompt
            If acSSPrompt.Status = PromptStatus.OK Then
                SelectedEntities = acSSPrompt.Value.GetObjectIds()

                ' Setting the implied selection keeps the picked objects selected, and the regen
                ' redraws the drawing.
                oActiveDocument.Editor.SetImpliedSelection(SelectedEntities)
                oActiveDocument.Editor.UpdateScreen()
                oActiveDocument.Editor.Regen()
            Else
                ' A cancelled or failed prompt ends here without showing the form.
                Return
            End If
        Else
            Dim IsBalSelected As Boolean = SelectAllEntitesForBuild(action)
            If Not IsBalSelected Then
                Return
            End If
        End If
        If CheckOnlyBalloonsSelected(oActiveDocument, SelectedEntities, IsBuildMode) Then
            Return
        End If
        ' The symbol ID stays null unless a valid symbol is found. With several valid symbols the
        ' last one is kept, but the count check below rejects them.
        oSymbolID = New ObjectId
        If Not SelectedEntities Is Nothing Then
            For Each obj As ObjectId In SelectedEntities
                If oSymbolProperty.IsValidSymbol(obj) Then
                    oSymbolID = obj
                    validSymbolSelected = True
                    ValidSymbolCount += 1
                End If
            Next
        End If
        If ValidSymbolCount > 1 Then
            MsgBox(resManager.GetString("OnlyASingleValidSymbolCanBeAddedToTheLibraryAtATime"), MsgBoxStyle.Exclamation, MsgHeading)
        Else
            If IsBuildMode Then
                AddComponent(True, False, action, Nothing)
            Else
                If validSymbolSelected Then
                    Dim ApplicationType As String = oSymbolProperty.GetApplicationType(oActiveDocument, oSymbolID)
                    ComponentType = oSymbolProperty.GetComponentType(oSymbolID)
                    AddComponent(False, True, ApplicationType, oSymbolID)
                Else
                    ' With no valid symbol selected, the form is shown modelessly so the user can
                    ' still interact with the drawing.
                    Application.ShowModelessDialog(Me)
                End If

            End If
        End If

    End Sub

End Class
