Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

Partial Public Class CInsertSymbol

    ''' <summary>
    ''' Mirrors the block reference about a horizontal line through its insertion point, because the
    ''' line runs along +X from Position, which turns the symbol upside down in place. The endpoint
    ''' offset uses only the width of the extents to give the line its direction.
    ''' </summary>
    Private Sub Flip(ByVal oInsertedBlkRefID As ObjectId)
        Using Tr As Transaction = oDocument.Database.TransactionManager.StartTransaction
            mvarInsertedBlockName = Guid.NewGuid.ToString

            Dim fBlkRef As BlockReference = Tr.GetObject(oInsertedBlkRefID, OpenMode.ForWrite)
            Dim DwgExtMax As Point3d = fBlkRef.GeometricExtents().MaxPoint
            Dim DwgExtMin As Point3d = fBlkRef.GeometricExtents().MinPoint

            'flip the symbol
            Dim modifiedEndPoint As Point3d = New Point3d(fBlkRef.Position.X + (DwgExtMax.X - DwgExtMin.X), fBlkRef.Position.Y, 0)
            Dim mirrrorLine As Line3d = New Line3d(fBlkRef.Position, modifiedEndPoint)
            fBlkRef.TransformBy(Matrix3d.Mirroring(mirrrorLine))
            Tr.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Inserts a block reference to the existing definition oid into model space at a picked or
    ''' preset point. It then adds attributes, properties, display text, solenoid data and an item
    ''' number. It returns True even when the user cancels the pick; in that case SymbolID is left
    ''' as passed, and the empty transaction is still committed.
    ''' </summary>
    Private Function InsertSymbolIntoDrawingforConvert(ByRef SymbolID As ObjectId, ByRef strMsg As String, ByVal oid As ObjectId) As Boolean
        Dim oEditor As Editor
        Dim objUtility As HyDrawCAD2024_Utility.Settings
        oEditor = oDocument.Editor
        objUtility = ObjSettingsutility

        ' Scale is fixed at 1 here and passed to the preview and the new reference alike.
        ScaleFactor = 1

        Dim oDatabase As Database = oDocument.Database
        Dim SymbolBlockID As ObjectId

        ' A document lock lets the drawing be written even when this runs outside a command
        ' context.
        Dim oDocLock As DocumentLock = oDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite,
                                             Nothing, Nothing, False)
        Using oDocLock
            Using oTR As Transaction = oDatabase.TransactionManager.StartTransaction()
                Dim bt As BlockTable
                mvarInsertedBlockName = Guid.NewGuid.ToString
                bt = oTR.GetObject(oDatabase.BlockTableId, OpenMode.ForRead)
                Using oDwgForBlockDef As New Database(False, True)
                    SymbolBlockID = oid
                End Using

                Dim recModelSpace As BlockTableRecord
                recModelSpace = oTR.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite, True, True)
                Dim bUserStop As Boolean = False
                Dim InsertPoint As Point3d

                ' When AskInsertionPoint is set, the user picks a point, angle and flips through a
                ' drag preview. Otherwise the point comes from InsertPointX/InsertPointY at Z 0,
                ' and the angle and flip fields keep their previous values.
                If AskInsertionPoint = True Then
                    Dim oPreview As New SymbolPreview(mvarInsertedBlockName, ScaleFactor, False, False, False, IsInsertAfterBuildSymbol)
                    If oPreview.DoGetPoint(SymbolBlockID) = False Then
                        bUserStop = True
                    End If
                    InsertPoint = oPreview.InSertionPoint
                    angleR = oPreview.GetAngle
                    flipVert = oPreview.GetFlipVertical
                    flipHorz = oPreview.GetFlipHorrizontal
                    oPreview = Nothing
                Else
                    InsertPoint = New Point3d(InsertPointX, InsertPointY, 0)
                End If


                If bUserStop = False Then

                    Dim br1 As BlockReference = New BlockReference(InsertPoint, SymbolBlockID)
                    recModelSpace.AppendEntity(br1)
                    oTR.AddNewlyCreatedDBObject(br1, True)
                    ' The scale is set after the reference joins the database, so the block
                    ' transform used below for attribute placement already includes it.
                    br1.ScaleFactors = New Scale3d(ScaleFactor)
                    Dim Bdef As BlockTableRecord
                    Bdef = oTR.GetObject(br1.BlockTableRecord, OpenMode.ForWrite)
                    ' Renaming the definition through the new reference renames the shared
                    ' definition oid itself, not a copy.
                    Bdef.Name = mvarInsertedBlockName
                    Dim IsItemIdTagAdded As Boolean
                    IsItemIdTagAdded = False
                    ' Builds one attribute reference per attribute definition. Only the first
                    ' ITEM# definition is used and gets the item-ID text size; later ITEM#
                    ' definitions are skipped, and every other tag gets the display text size.
                    For Each id As ObjectId In Bdef
                        Dim PartObj As Entity
                        PartObj = oTR.GetObject(id, OpenMode.ForRead)

                        If TypeOf PartObj Is AttributeDefinition Then
                            Dim ado As AttributeDefinition = PartObj
                            If ado.Tag = ItemIDTag And IsItemIdTagAdded = False Then
                                Dim oAr As AttributeReference = New AttributeReference()
                                IsItemIdTagAdded = True

                                oAr.Height = objUtility.ItemIDTextSize
                                ' SetAttributeFromBlock places the reference using the block
                                ' transform, so position and rotation follow the reference's
                                ' insertion point and scale.
                                oAr.SetAttributeFromBlock(ado, br1.BlockTransform)
                                Dim ObjId As ObjectId
                                ObjId = br1.AttributeCollection.AppendAttribute(oAr)
                                oTR.AddNewlyCreatedDBObject(oAr, True)
                            ElseIf ado.Tag <> ItemIDTag Then
                                Dim oAr As AttributeReference = New AttributeReference()

                                oAr.Height = objUtility.DisplayTextSize
                                oAr.SetAttributeFromBlock(ado, br1.BlockTransform)
                                Dim ObjId As ObjectId
                                ObjId = br1.AttributeCollection.AppendAttribute(oAr)
                                oTR.AddNewlyCreatedDBObject(oAr, True)
                            End If
                        End If
                    Next


                    oHyDrawData = New TalvaBex.HyDrawGenData
                    oCompData = New TalvaBex.ComponentData
                    If ComponentType.ToUpperInvariant = "PORT" Then
                        oPortData = New TalvaBex.ExternalPortData
                    End If

                    Dim objCEData As HyDrawSystem.Properties = Nothing
                    Dim oPortContent As HyDrawSystem.Properties = Nothing

                    Dim objSymbolProperty As New SymbolProperty(oDocument)

                    Dim AttribTextSize As Double = objUtility.DisplayTextSize
                    Dim VisibDist As Double = (AttribTextSize * 1.5) + AttribTextSize
                    Dim ApplicationID As Integer
                    ApplicationID = oHyDrawData.GetApplicationID(SymbolType)
                    ' Property data is added before display properties and item numbering, which
                    ' rely on it.
                    Call AddProperties(strMsg, br1, objCEData, oPortContent, objSymbolProperty, ApplicationID, HyDrawCAD2024_Utility.Settings.ESymbolSource.MakeSymbol, "")

                    If ComponentType.ToUpperInvariant <> "PORT" Then
                        AddSolenoidInformation(br1, False, False, False, 0, False)
                    End If

                    Dim IsOutSidePort As Boolean = False
                    Dim oDs As DataTable = Nothing
                    Dim i As Integer, n As Integer
                    Dim YDist As Double

                    ' Ports take their display property list from port data and are treated as
                    ' outside ports; other components look the list up by component type ID for
                    ' this application.
                    If ComponentType.ToUpperInvariant = "PORT" Then
                        oDs = oPortData.GetDisplayProperties()
                        IsOutSidePort = True
                    Else
                        IsOutSidePort = False
                        Dim Index As Integer = oCompData.GetCompTypeIDFromCompType(ComponentType, ApplicationID)
                        oDs = oCompData.GetComponentDisplayProperties(Index)
                    End If

                    If Not oDs Is Nothing Then

                        ' n counts the display properties actually placed, across both branches.
                        ' Only the first one gets the 6.75 offset and each later one gets 5, so a
                        ' list with three visible rows yields 6.75, 5, 5.
                        For i = 0 To oDs.Rows.Count - 1

                            Dim AddTextOnDrawing As Boolean
                            AddTextOnDrawing = CheckVisiblity(oDs.Rows(i).Item(1), IsOutSidePort)
                            If AddTextOnDrawing = True Then
                                If n = 0 Then
                                    YDist = 6.75
                                Else
                                    YDist = 5
                                End If
                                ' Offsets are in millimetres; in imperial drawings they are
                                ' converted to inches, so 6.75 becomes about 0.266 and 5 about
                                ' 0.197.
                                If objUtility.DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.Imperial Then
                                    YDist = YDist * (1 / 25.4)
                                End If

                                objSymbolProperty.AddDisplayProperties(br1.ObjectId, oDs.Rows(i).Item(1), ApplicationID, ComponentType,
                                                                AttribTextSize, YDist, True, "", False, False, False, Nothing)

                                n = n + 1
                            Else

                                ' A property that is not shown on the drawing is still registered,
                                ' with AddTextOnDrawing False, when the block already carries an
                                ' attribute reference for it; otherwise it is skipped and n does
                                ' not advance.
                                Dim bRes As Boolean = CheckIfAttributeReferenceExist(oTR, br1, oDs.Rows(i).Item(1))
                                If bRes = True Then
                                    If n = 0 Then
                                        YDist = 6.75
                                    Else
                                        YDist = 5
                                    End If
                                    If objUtility.DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.Imperial Then
                                        YDist = YDist * (1 / 25.4)
                                    End If
                                    objSymbolProperty.AddDisplayProperties(br1.ObjectId, oDs.Rows(i).Item(1), ApplicationID, ComponentType,
                                                               AttribTextSize, YDist, AddTextOnDrawing, "", False, False, False, Nothing)
                                    n = n + 1
                                End If

                            End If
                        Next
                        ' Saves the collected display properties once after the loop, only when a
                        ' property table was found.
                        objSymbolProperty.SaveDisplayProperties(br1, SymbolType, ApplicationID, ComponentType, 1)
                    End If

                    'if it is port then item id is assigned manually
                    If IsOutSidePort = True Then
                        If mvrItemID <> String.Empty Then
                            objSymbolProperty.ChangeItemIDTextHeight(br1.ObjectId, AttribTextSize)
                            objSymbolProperty.UpadateItemID(br1, mvrItemID)
                        End If
                    Else
                        ' Flip and rotation from the preview are applied before numbering, so item
                        ' labels are placed on the final orientation.
                        If IsInsertAfterBuildSymbol Then
                            CAD2021FlipRotate(flipHorz, flipVert, angleR, oTR, br1, br1.ObjectId)
                        End If

                        ' With automatic numbering off, the symbol and its accessories are
                        ' numbered here from the settings; with it on, numbering is handed to the
                        ' objects manager with empty arguments.
                        If Not objUtility.AutomaticNumbering Then
                            AssignItemID(br1, objSymbolProperty, objUtility)
                            AssignAccessoryItemID(oTR, br1, objUtility, objSymbolProperty)
                        Else
                            HyDrawCAD_ObjectsManager.HyDrawObjectsManager.AssignItemID(br1.ObjectId, "", "")
                        End If
                    End If

                    ' Passes True for the designation layer that matches the solenoid naming style
                    ' and False for the other, so exactly one of the EU and US layers is selected.
                    If objUtility.SolinoidNamingStyle = HyDrawCAD2024_Utility.Settings.EnumSolenoidNamingStyle.kEurope Then
                        ChangeSolinoidLayer("ISO_TEX_DES_EU", True)
                        ChangeSolinoidLayer("ISO_TEX_DES_US", False)
                    Else
                        ChangeSolinoidLayer("ISO_TEX_DES_EU", False)
                        ChangeSolinoidLayer("ISO_TEX_DES_US", True)
                    End If

                    ' SymbolID is set only on this non-cancelled path.
                    SymbolID = br1.ObjectId
                    objUtility = Nothing
                    If Not oCompData Is Nothing Then
                        oCompData.Dispose()
                    End If
                    If Not oHyDrawData Is Nothing Then
                        oHyDrawData.Dispose()
                    End If
                    If Not oPortData Is Nothing Then
                        oPortData.Dispose()
                        oPortData = Nothing
                    End If
                End If
                oTR.Commit()
                Return True
            End Using
        End Using
    End Function

    'Item ID Text Add 
    Public Sub AddItemIDText(ByVal blkRef As BlockReference, ByVal oValue As String, ByVal TextHeight As Double)

        Using DocLoc As DocumentLock = oDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite,
                                             Nothing, Nothing, False)
            Using oTr As Transaction = oDocument.Database.TransactionManager.StartTransaction

                Try
                    Dim blockRecord As BlockTableRecord =
                    DirectCast(oTr.GetObject(blkRef.BlockTableRecord,
                                             OpenMode.ForWrite),
                    BlockTableRecord)
                    Dim Screen1DwgExtMax As Point3d = blkRef.GeometryExtentsBestFit().MaxPoint
                    Dim Screen1DwgExtMin As Point3d = blkRef.GeometryExtentsBestFit().MinPoint
                    ' Combines the maximum X with the minimum Y, giving the bottom-right corner of
                    ' the extents.
                    Dim modScreen1DwgExtMin As Point3d = New Point3d(Screen1DwgExtMax.X, Screen1DwgExtMin.Y, 0)

                    Dim DefAttrib As AttributeDefinition = Nothing
                    DefAttrib = New AttributeDefinition

                    DefAttrib.Tag = "ITEM#"
                    DefAttrib.Visible = True
                    DefAttrib.TextString = oValue

                    DefAttrib.Position = New Point3d(modScreen1DwgExtMin.X + 0.5, modScreen1DwgExtMin.Y + 0.5, 0).TransformBy(blkRef.BlockTransform.Inverse())

                    ' Dividing by the X scale makes the definition display at TextHeight once
                    ' scaled; for example, TextHeight 2.5 on a reference scaled by 2 gives a
                    ' definition height of 1.25.
                    DefAttrib.Height = TextHeight / blkRef.ScaleFactors.X
                    DefAttrib.Preset = True
                    DefAttrib.Justify = AttachmentPoint.MiddleLeft
                    blockRecord.AppendEntity(DefAttrib)
                    oTr.AddNewlyCreatedDBObject(DefAttrib, True)

                    Dim Attrref As AttributeReference =
                        New AttributeReference()
                    ' After copying from the definition, the reference's text, height,
                    ' justification and position are overwritten, so the values on this reference
                    ' decide how the label looks.
                    Attrref.SetAttributeFromBlock(DefAttrib, blkRef.BlockTransform)
                    blkRef.AttributeCollection.AppendAttribute(Attrref)
                    Attrref.TextString = oValue
                    Attrref.Height = TextHeight
                    Attrref.Invisible = False
                    Attrref.Justify = AttachmentPoint.BaseLeft
                    Attrref.Position = New Point3d(modScreen1DwgExtMin.X + 0.5, modScreen1DwgExtMin.Y + 0.5, 0)
                    Attrref.Tag = "ITEM#"
                    Dim oTextStylTable As TextStyleTable
                    oTextStylTable = oTr.GetObject(oDocument.Database.TextStyleTableId, OpenMode.ForRead)
                    If oTextStylTable.Has("ISO_TEX_POS") Then
                        ' The ISO_TEX_POS style is applied only if it exists, while the layer is
                        ' always taken from GetLayer.
                        Attrref.TextStyleId = oTextStylTable("ISO_TEX_POS")
                    End If

                    Attrref.LayerId = GetLayer(oDocument, oTr, "ISO_TEX_POS")

                    ' Matching the block's rotation keeps the label aligned with a rotated symbol.
                    Attrref.Rotation = blkRef.Rotation
                    oTr.AddNewlyCreatedDBObject(Attrref, True)
                    oTr.Commit()
                Catch
                    oTr.Abort()
                    Throw
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Like AddItemIDText, but the label is offset 3.5 by 1.5 millimetres, or 3.5/25.4 ≈ 0.138 by
    ''' 1.5/25.4 ≈ 0.059 inches when IsImperial. The definition is moved into block space before it
    ''' is added, and the label's inside/outside state and first position are recorded by tag.
    ''' </summary>
    Public Sub AddItemIDTextForExistingSubSystem(ByVal blkRef As BlockReference, ByVal oValue As String, ByVal TextHeight As Double, ByVal IsImperial As Boolean)
        Using DocLoc As DocumentLock = oDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite,
                                             Nothing, Nothing, False)
            Using oTr As Transaction = oDocument.Database.TransactionManager.StartTransaction

                Try
                    Dim MMFactor As Double = 1
                    If IsImperial = True Then
                        MMFactor = 25.4
                    End If
                    Dim blockRecord As BlockTableRecord =
                    DirectCast(oTr.GetObject(blkRef.BlockTableRecord,
                                             OpenMode.ForWrite),
                    BlockTableRecord)
                    Dim Screen1DwgExtMax As Point3d = blkRef.GeometryExtentsBestFit().MaxPoint
                    Dim Screen1DwgExtMin As Point3d = blkRef.GeometryExtentsBestFit().MinPoint
                    Dim modScreen1DwgExtMin As Point3d = New Point3d(Screen1DwgExtMax.X, Screen1DwgExtMin.Y, 0)

                    Dim DefAttrib As AttributeDefinition = Nothing
                    DefAttrib = New AttributeDefinition

                    DefAttrib.Tag = "ITEM#"
                    DefAttrib.Visible = True
                    DefAttrib.TextString = oValue
                    ' The corner is in world coordinates. Moving the definition by the vector from
                    ' the transformed corner back to the corner cancels the block's translation:
                    ' for a block at (100,50) with scale 1 and no rotation, a corner at (110,55)
                    ' gives a shift of (-100,-50), so the definition ends at (13.5,6.5).
                    Dim attrefTrans As Point3d = modScreen1DwgExtMin.TransformBy(blkRef.BlockTransform)
                    DefAttrib.Position = New Point3d(modScreen1DwgExtMin.X + (3.5 / MMFactor), modScreen1DwgExtMin.Y + (1.5 / MMFactor), 0)
                    Dim matrix As Matrix3d = Matrix3d.Displacement(attrefTrans.GetVectorTo(modScreen1DwgExtMin))
                    DefAttrib.TransformBy(matrix)
                    DefAttrib.AlignmentPoint.TransformBy(matrix)
                    ' Dividing by the X scale makes the definition display at TextHeight once
                    ' scaled.
                    DefAttrib.Height = TextHeight / blkRef.ScaleFactors.X
                    DefAttrib.Preset = True
                    DefAttrib.Justify = AttachmentPoint.BaseLeft
                    DefAttrib.ColorIndex = 4
                    blockRecord.AppendEntity(DefAttrib)
                    oTr.AddNewlyCreatedDBObject(DefAttrib, True)

                    Dim Attrref As AttributeReference = New AttributeReference()
                    Attrref.SetAttributeFromBlock(DefAttrib, blkRef.BlockTransform)
                    blkRef.AttributeCollection.AppendAttribute(Attrref)
                    Dim oTextStylTable As TextStyleTable
                    oTextStylTable = oTr.GetObject(oDocument.Database.TextStyleTableId, OpenMode.ForRead)
                    If oTextStylTable.Has("ISO_TEX_POS") Then
                        Attrref.TextStyleId = oTextStylTable("ISO_TEX_POS")
                    End If

                    ' Add raises on a tag already in IsInsideDict. A second call for ITEM# while
                    ' the dictionary holds that tag therefore ends in the Catch, and the whole
                    ' transaction is aborted.
                    If AttrefPosIn(blkRef, Attrref.Position) Then
                        IsInsideDict.Add(Attrref.Tag, True)
                    Else
                        IsInsideDict.Add(Attrref.Tag, False)
                    End If

                    ' Only the first recorded position per tag is kept, so an earlier location is
                    ' not overwritten.
                    If Not AttribOldLocation.ContainsKey(Attrref.Tag) Then
                        AttribOldLocation.Add(Attrref.Tag, Attrref.Position)
                    End If

                    Attrref.LayerId = GetLayer(oDocument, oTr, "ISO_TEX_POS")

                    Attrref.Rotation = blkRef.Rotation
                    oTr.AddNewlyCreatedDBObject(Attrref, True)
                    oTr.Commit()
                Catch
                    oTr.Abort()
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Reads the BLOCKEDITOR system variable and returns True when it is 1, meaning the block
    ''' editor is open.
    ''' </summary>
    Private Function IsOpenINBE() As Boolean

        Dim b As Integer = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("BLOCKEDITOR")

        If b = "1" Then

            Return True
        Else
            Return False
        End If

    End Function

End Class
