Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Imports HyDrawSystem
Imports HyDrawCAD_ObjectsManager
Imports UtilityHyDrawCAD
Imports HyDrawCAD2024_Utility
Imports HyDrawCAD_CommonFunction
Imports HyDrawCADConnections
Imports UnitConverter

Partial Public Class CInsertSymbol

    Private Function AddOrUpdateSolenoidID(ByVal oInsertedBlkRef As BlockReference, _
                                ByVal solTagFromXdata As String, _
                                ByVal SolIndex As Integer, _
                                ByVal Propvalue As String, _
                                ByVal show As Boolean, _
                                ByVal TextAlignmentPosition As String, _
                                ByVal SolUSName As String, _
                                ByVal SolEUName As String,
                                ByVal oPosition As Point3d, _
                                ByVal IsFlipUsed As Boolean, _
                                ByVal FlipHorizontal As Boolean, _
                                ByVal isRotated As Boolean, _
                                ByVal RotAngle As Double) As Object

        Dim oText As Entity = Nothing
        Dim dummyX As Double
        Dim dummyY As Double

        If TextAlignmentPosition Is Nothing Then
            TextAlignmentPosition = String.Empty
        End If

        'This values must be same in InsertValveSCAD as well.
        Dim DisplaySolenoidTextSize As Double = ObjSettingsutility.DisplaySolenoidTextSize
        ' Each solenoid index moves the label down by one and a half text heights, plus one text
        ' height. For example, a text size of 2.5 with SolIndex 2 gives 3.75 * 2 + 2.5 = 10.
        Dim VertSpacing As Double = (DisplaySolenoidTextSize * 1.5) * SolIndex + DisplaySolenoidTextSize

        Try

            ' The tag is chosen in order: built from Propvalue, then the tag read from extended
            ' data, then built from SolIndex. For example, Propvalue "3" gives "Solenoid3ID",
            ' which matches. Propvalue "A1" fails the pattern; if solTagFromXdata also fails,
            ' SolIndex 2 yields "Solenoid2ID".
            Dim SolenoidTagForModification As String = "Solenoid" & Propvalue & "ID"
            Dim SolenoidTagPattern As String = "^solenoid\d+id$"

            If (System.Text.RegularExpressions.Regex.IsMatch(SolenoidTagForModification.ToLowerInvariant, SolenoidTagPattern) = False) Then
                SolenoidTagForModification = solTagFromXdata

                If System.Text.RegularExpressions.Regex.IsMatch(SolenoidTagForModification.ToLowerInvariant, SolenoidTagPattern) = False Then
                    SolenoidTagForModification = "Solenoid" & SolIndex.ToString() & "ID"
                End If
            End If

            ' The caller always passes a non-null alignment string here, so an empty one picks up
            ' the per-index default inside GetTextLocationForSol.
            GetTextLocationForSol(oInsertedBlkRef, SolIndex, TextAlignmentPosition, dummyX, dummyY)
            dummyY = dummyY - VertSpacing / 2

            Dim IsAttributeModified As Boolean = False

            ' The document lock is needed because the transaction writes to the drawing database
            ' from outside a normal command context.
            Using doclock As DocumentLock = MInsertSymbol.oDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
                Using Transaction As Transaction = MInsertSymbol.oDocument.Database.TransactionManager.StartTransaction()
                    Try

                        Dim oblkRef As BlockReference = DirectCast(Transaction.GetObject(oInsertedBlkRef.ObjectId, OpenMode.ForWrite), BlockReference)
                        ' This is the inserted block's own definition record, not the drawing's
                        ' model space, so any new definition becomes part of the symbol's block.
                        Dim oModelSpace As BlockTableRecord = DirectCast(Transaction.GetObject(oblkRef.BlockTableRecord, OpenMode.ForWrite), BlockTableRecord)
                        Dim PrevASSymbolAttPosition As Point3d = New Point3d()
                        Dim NewASDefinition As AttributeDefinition = Nothing
                        ' An attribute counts as already present when its tag equals the
                        ' requested one. In that case its text, height and visibility are
                        ' refreshed and the search stops early.
                        For Each ObjID As ObjectId In oblkRef.AttributeCollection
                            Dim oBlkAtrRef As AttributeReference = DirectCast(Transaction.GetObject(ObjID, OpenMode.ForWrite), AttributeReference)

                            If oBlkAtrRef.Tag.ToUpperInvariant = SolenoidTagForModification.ToUpperInvariant Then

                                If oBlkAtrRef.TextString = Propvalue Then
                                    oBlkAtrRef.Height = DisplaySolenoidTextSize
                                    oBlkAtrRef.Invisible = Not (show)
                                    IsAttributeModified = True
                                    Exit For
                                Else
                                    oBlkAtrRef.TextString = Propvalue
                                    oBlkAtrRef.Height = DisplaySolenoidTextSize
                                    oBlkAtrRef.Invisible = Not (show)
                                    IsAttributeModified = True
                                    Exit For
                                End If


                            ElseIf oBlkAtrRef.Tag.ToUpperInvariant = ItemIDTag.ToUpperInvariant Then
                                PrevASSymbolAttPosition = oBlkAtrRef.Position
                            End If
                        Next

                        ' When no matching attribute was found, a definition is ensured on the
                        ' block and a fresh reference is appended to this insert.
                        If IsAttributeModified = False Then
                            If AtrbDefinitionExist(NewASDefinition, SolenoidTagForModification, oModelSpace, Transaction) = False Then
                                NewASDefinition = New AttributeDefinition()
                                NewASDefinition.Tag = SolenoidTagForModification
                                NewASDefinition.Visible = True
                                NewASDefinition.TextString = Propvalue
                                Dim ptTransform As Point3d = oPosition.TransformBy(oInsertedBlkRef.BlockTransform)
                                NewASDefinition.Position = oPosition
                                Dim attDef As AttributeDefinition = NewASDefinition
                                ' The definition lives in block coordinates, so its height is
                                ' divided by the insert's X scale to appear at the display size.
                                ' For example, size 2.5 on an insert scaled by 2 stores 1.25 and
                                ' renders as 2.5.
                                attDef.Height = DisplaySolenoidTextSize / oblkRef.ScaleFactors.X
                                attDef.Preset = True
                                'reversed the boolean as its positive representation(true) in XML and 
                                'add symbol dialog, should be the same commandand when you open the InstrumentID Tab
                                'The checkbox should be checked by default as in the XML
                                attDef.Invisible = Not (show)
                                attDef.Prompt = SolenoidTagForModification

                                Dim oLayerID As ObjectId = GetLayer(MInsertSymbol.oDocument, Transaction, "ISO_TEX_DES")
                                NewASDefinition.LayerId = oLayerID
                                attDef.Justify = AttachmentPoint.BaseLeft
                                ' The new definition must be appended to the block record and
                                ' registered with the transaction before SetAttributeFromBlock can
                                ' copy it into a reference.
                                oModelSpace.AppendEntity(NewASDefinition)
                                Transaction.AddNewlyCreatedDBObject(NewASDefinition, True)
                            End If
                            Dim oAttributeReference As New AttributeReference
                            ' The block transform maps the definition's block-space position,
                            ' height and rotation into drawing coordinates for this particular
                            ' insert.
                            oAttributeReference.SetAttributeFromBlock(NewASDefinition, oblkRef.BlockTransform)
                            oblkRef.AttributeCollection.AppendAttribute(oAttributeReference)

                            ' The extended data uses group 1001 for the application name, which is
                            ' the tag itself, and two 1000 strings for the US and EU names. Group
                            ' 1071 stores the show flag.
                            Dim _atrXdata As ResultBuffer
                            _atrXdata = New ResultBuffer
                            _atrXdata.Add(New TypedValue(1001, SolenoidTagForModification))
                            _atrXdata.Add(New TypedValue(1000, SolUSName))
                            _atrXdata.Add(New TypedValue(1000, SolEUName))
                            _atrXdata.Add(New TypedValue(1071, If(show, 1, 0)))

                            SymbolProperty.AddXDataToEntity(MInsertSymbol.oDocument, Transaction, oAttributeReference, _atrXdata, SolenoidTagForModification)

                            ' The reference is registered with the transaction only after
                            ' AppendAttribute and the extended-data call, matching the order in
                            ' which it joins the database.
                            Transaction.AddNewlyCreatedDBObject(oAttributeReference, True)

                        End If

                        Transaction.Commit()
                    Catch ex As Exception
                        ' Any failure inside the transaction rolls back every change, including a
                        ' definition that was just appended. The outer catch then discards the
                        ' error silently.
                        Transaction.Abort()
                    End Try

                End Using
            End Using

        Catch ex As Exception
        End Try

        Return oText


    End Function

    ''' <summary>
    ''' Index 2 defaults to the right edge and all other indexes to the left edge, both at the
    ''' bottom. The search is case-sensitive, so lowercase alignment words match nothing and leave
    ''' xpt or ypt unchanged.
    ''' </summary>
    Private Sub GetTextLocationForSol(visSymbolShape As BlockReference, SolIndex As Integer, TextAlignmentPosition As String, ByRef xpt As Double, ByRef ypt As Double)

        If SolIndex = 2 Then
            If TextAlignmentPosition Is Nothing Then
                TextAlignmentPosition = "RIGHT|BOTTOM"
            ElseIf TextAlignmentPosition.Trim = String.Empty Then
                TextAlignmentPosition = "RIGHT|BOTTOM"
            End If
        Else
            If TextAlignmentPosition Is Nothing Then
                TextAlignmentPosition = "LEFT|BOTTOM"
            ElseIf TextAlignmentPosition.Trim = String.Empty Then
                TextAlignmentPosition = "LEFT|BOTTOM"
            End If
        End If
        ' Best-fit extents are in drawing coordinates, so the returned point is a corner of the
        ' symbol's visible geometry rather than of its insertion point.
        Dim shapeEndX As Double = visSymbolShape.GeometryExtentsBestFit.MaxPoint.X
        Dim shapeStartX As Double = visSymbolShape.GeometryExtentsBestFit.MinPoint.X
        Dim shapeEndY As Double = visSymbolShape.GeometryExtentsBestFit.MaxPoint.Y
        Dim shapeStartY As Double = visSymbolShape.GeometryExtentsBestFit.MinPoint.Y

        If TextAlignmentPosition.Contains("LEFT") Then
            xpt = shapeStartX
        ElseIf TextAlignmentPosition.Contains("RIGHT") Then
            xpt = shapeEndX
        End If

        If TextAlignmentPosition.Contains("TOP") Then
            ypt = shapeEndY
        ElseIf TextAlignmentPosition.Contains("BOTTOM") Then
            ypt = shapeStartY
        End If

    End Sub


    ''' <summary>
    ''' The parameters share names with the public fields and hide them, so those fields are neither
    ''' read nor written here. Mirroring runs before rotation, so a call with both options produces
    ''' a flipped and then rotated result.
    ''' </summary>
    Public Sub CAD2021FlipRotate(ByVal flipHorz As Boolean, ByVal flipVert As Boolean, ByVal angleR As Double, ByVal trans As Transaction, _
                                    ByVal oInsertedBlkRef As BlockReference, ByVal obid As ObjectId)

        Dim ObjCmd As CCommand = New CCommand()

        If flipHorz Or flipVert Then
            If IsSubSystem Then  ' subsystem 

                Dim ot As Matrix3d
                If flipHorz Then
                    ' A horizontal flip mirrors across the block's Y axis and a vertical flip
                    ' across its X axis. Both lines pass through the block definition's origin.
                    ot = Matrix3d.Mirroring(New Line3d(New Point3d, New Point3d(0, 1, 0)))
                Else
                    ot = Matrix3d.Mirroring(New Line3d(New Point3d, New Point3d(1, 0, 0)))
                End If

                Dim btr As BlockTableRecord
                btr = trans.GetObject(oInsertedBlkRef.BlockTableRecord, OpenMode.ForRead)
                'lower entProperty shows BlockReference already modified for mirror but not for the attributeDefinition
                Dim enumer As BlockTableRecordEnumerator = btr.GetEnumerator
                While enumer.MoveNext
                    Dim ent As Entity = trans.GetObject(enumer.Current, OpenMode.ForWrite)
                    If TypeOf ent Is BlockReference Then
                        Dim blkRef As BlockReference = ent

                        ' The mirrored target position is computed before MyMirrorSymbol changes
                        ' the nested insert, which is then shifted back onto that target. For
                        ' example, position (5,2) with flipHorz must end at (-5,2).
                        Dim pt As Point3d = blkRef.Position
                        Dim ptTransform As Point3d = pt.TransformBy(ot)
                        MyMirrorSymbol(blkRef.ObjectId, flipHorz)
                        pt = blkRef.Position
                        Dim ot1 As Matrix3d = Matrix3d.Displacement(pt.GetVectorTo(ptTransform))
                        blkRef.TransformBy(ot1)

                    ElseIf TypeOf ent Is AttributeDefinition Then
                        Dim attDef As AttributeDefinition = ent

                        ' Only the alignment point is reflected and the definition is just moved,
                        ' so the attribute text keeps its reading direction.
                        Dim pt As Point3d = attDef.AlignmentPoint
                        Dim ptTransform As Point3d = pt.TransformBy(ot)
                        pt = attDef.AlignmentPoint
                        Dim ot1 As Matrix3d = Matrix3d.Displacement(pt.GetVectorTo(ptTransform))
                        attDef.TransformBy(ot1)

                    ElseIf TypeOf ent Is DBText Then

                        Dim dbtxt As DBText = ent
                        ' Empty text is skipped because it has no meaningful extents to reflect.
                        If dbtxt.TextString = "" Then Continue While

                        Dim gext As Extents3d = dbtxt.GeometricExtents
                        'Added to reset mirror used to imitate flip at MInertSymbol
                        'This code is moved to just before calling MyMirror to avoid MangleX error
                        If flipHorz Then
                            ' Only the mirror flag for the active flip direction is cleared,
                            ' turning the text back to normal reading orientation. The helper then
                            ' repositions the text using its extents from before and after the
                            ' change.
                            dbtxt.IsMirroredInX = False
                        Else
                            dbtxt.IsMirroredInY = False
                        End If

                        GetLocationAfterResetUsedINRotate(gext, dbtxt.GeometricExtents, dbtxt)

                        Dim ptMax As Point3d = dbtxt.GeometricExtents.MaxPoint
                        Dim ptMin As Point3d = dbtxt.GeometricExtents.MinPoint
                        ' The text's extents centre is reflected and the whole text is moved by
                        ' that offset. For example, a centre at (4,1) under flipHorz moves by
                        ' (-8,0) to (-4,1).
                        Dim ptMid As New Point3d((ptMin.X + (ptMax.X - ptMin.X) / 2), (ptMin.Y + (ptMax.Y - ptMin.Y) / 2), 0)
                        Dim ptTransform As Point3d = ptMid.TransformBy(ot)
                        Dim ot1 As Matrix3d = Matrix3d.Displacement(ptMid.GetVectorTo(ptTransform))
                        dbtxt.Position = dbtxt.Position.TransformBy(ot1)

                    ElseIf TypeOf ent Is MText Then

                    Else
                        ' Multiline text is left untouched during a flip, while geometry such as
                        ' lines and arcs is mirrored in place.
                        ent.TransformBy(ot)
                    End If
                End While

                'mirroring the Attributes
                'Workaround for defect :: 4477 Symbol creates big mess when its redefined with flip.
                If flipHorz Then
                    Dim ptOrg = oInsertedBlkRef.Position
                    ' The insert's attributes are in drawing coordinates, so they are reflected
                    ' about a line through the insertion point rather than through the origin.
                    ot = Matrix3d.Mirroring(New Line3d(ptOrg, New Point3d(oInsertedBlkRef.Position.X, oInsertedBlkRef.Position.Y + 1, 0)))
                Else
                    Dim ptOrg = oInsertedBlkRef.Position
                    ot = Matrix3d.Mirroring(New Line3d(ptOrg, New Point3d(oInsertedBlkRef.Position.X + 1, oInsertedBlkRef.Position.Y, 0)))
                End If

                Dim atts As AttributeCollection = oInsertedBlkRef.AttributeCollection
                For Each attId As ObjectId In atts

                    Dim attRef As AttributeReference = trans.GetObject(attId, OpenMode.ForWrite)

                    ' Blank attributes are skipped, since their extents would not give a usable
                    ' centre point.
                    If attRef.TextString.Trim <> String.Empty Then
                        Dim ptMax As Point3d = attRef.GeometricExtents.MaxPoint
                        Dim ptMin As Point3d = attRef.GeometricExtents.MinPoint
                        Dim ptMid As New Point3d((ptMin.X + (ptMax.X - ptMin.X) / 2), (ptMin.Y + (ptMax.Y - ptMin.Y) / 2), 0)
                        Dim ptTransform As Point3d = ptMid.TransformBy(ot)
                        Dim ot1 As Matrix3d = Matrix3d.Displacement(ptMid.GetVectorTo(ptTransform))
                        attRef.TransformBy(ot1)

                    End If
                Next

            Else ' Normal Symbol

                MyMirrorSymbol(obid, flipHorz)
            End If
        End If
        If angleR <> 0 Then

            If IsSubSystem Then

                Dim btr As BlockTableRecord
                btr = trans.GetObject(oInsertedBlkRef.BlockTableRecord, OpenMode.ForRead)
                Dim enumer As BlockTableRecordEnumerator = btr.GetEnumerator
                ' Block contents rotate about the definition's origin around the Z axis by angleR
                ' in radians.
                Dim ot As Matrix3d = Matrix3d.Rotation(angleR, New Vector3d(0, 0, 1), New Point3d(0, 0, 0))
                While enumer.MoveNext
                    Dim ent As Entity = trans.GetObject(enumer.Current, OpenMode.ForWrite)
                    If TypeOf ent Is BlockReference Then
                        Dim blkRef As BlockReference = ent

                        ' As with mirroring, the rotated target position is taken before
                        ' MyRotateSymbol changes the nested insert, and the insert is then moved
                        ' back onto it.
                        Dim pt As Point3d = blkRef.Position
                        Dim ptTransform As Point3d = pt.TransformBy(ot)
                        MyRotateSymbol(trans, blkRef, angleR)
                        pt = blkRef.Position
                        Dim ot1 As Matrix3d = Matrix3d.Displacement(pt.GetVectorTo(ptTransform))
                        blkRef.TransformBy(ot1)

                    ElseIf TypeOf ent Is AttributeDefinition Then
                        Dim attDef As AttributeDefinition = ent
                        ent.TransformBy(ot)
                        ' Rotating the whole definition moves its position, and resetting Rotation
                        ' to zero keeps the attribute text horizontal.
                        attDef.Rotation = 0

                    ElseIf TypeOf ent Is DBText Then
                        Dim dbtxt As DBText = ent

                        If dbtxt.TextString.Trim <> String.Empty Then

                            ' The extents are read after the rotation but before any orientation
                            ' reset. This lets GetLocationAfterReset place the corrected text over
                            ' the same area.
                            Dim gext As Extents3d
                            ent.TransformBy(ot)
                            Try
                                gext = dbtxt.GeometricExtents
                                'Following code is added for Connection Tag defect: 4142
                                If ObjCmd.GetENVtextPropertyName(dbtxt).ToString.ToUpperInvariant = "ITEMID" _
                                                                 Or ObjCmd.GetENVtextPropertyName(dbtxt).ToString.Contains("AccessoryID") Then

                                    ' Texts whose property name is ITEMID or contains AccessoryID
                                    ' are always laid flat, whatever the rotation angle.
                                    dbtxt.Rotation = 0

                                Else
                                    'Return old Text orientation

                                    If System.Math.Round(dbtxt.Rotation, 10) = System.Math.Round(Math.PI, 10) Then
                                        ' Text turned upside down is returned to zero, comparing
                                        ' to ten decimal places to absorb floating-point error,
                                        ' as the 270 degree branch does too.
                                        dbtxt.Rotation = 0

                                    ElseIf System.Math.Round(dbtxt.Rotation, 10) = System.Math.Round(1.5 * Math.PI, 10) Then
                                        dbtxt.Rotation = 1.5707963267948966

                                    End If

                                End If
                                'end rotated Text defect issue
                                dbtxt.Position = GetLocationAfterReset(dbtxt.Position, gext, dbtxt.GeometricExtents)
                            Catch ex As Exception
                            End Try
                        End If

                    ElseIf TypeOf ent Is MText Then

                        Dim mtxt As MText = ent
                        ' Only multiline texts carrying the connection extended data are rotated
                        ' and straightened here. All other multiline text inside the block stays
                        ' as it was.
                        If Me.isConnectionText(mtxt) = True Then
                            'Connection Text with tag reading from Xdata $QERCN or with :: are not to reset angle

                            ent.TransformBy(ot)
                            Dim gext As Extents3d

                            Try
                                gext = mtxt.GeometricExtents

                                'Return old Text orientation
                                If System.Math.Round(mtxt.Rotation, 2) = System.Math.Round(Math.PI, 2) Then
                                    mtxt.Rotation = 0

                                ElseIf System.Math.Round(mtxt.Rotation, 10) = System.Math.Round(1.5 * Math.PI, 10) Then
                                    mtxt.Rotation = 1.5707963267948966

                                End If

                                mtxt.Location = GetLocationAfterReset(mtxt.Location, gext, mtxt.GeometricExtents)
                            Catch ex As Exception
                            End Try
                        End If

                    Else
                        ent.TransformBy(ot)
                    End If
                End While
                ' The attribute rotation is centred on the insertion point because attribute
                ' references are stored in drawing coordinates.
                ot = Matrix3d.Rotation(angleR, New Vector3d(0, 0, 1), oInsertedBlkRef.Position)
                Dim atts As AttributeCollection = oInsertedBlkRef.AttributeCollection
                For Each attId As ObjectId In atts
                    Dim attRef As AttributeReference = trans.GetObject(attId, OpenMode.ForWrite)
                    attRef.TransformBy(ot)
                    ' ItemIDTag is already upper case, so the uppercased tag compares directly.
                    ' The AccessoryID check is case-sensitive.
                    If attRef.Tag.ToUpperInvariant = ItemIDTag Or attRef.Tag.Contains("AccessoryID") Then
                        'Item ID is shown Horizontal for all cases
                        'This change should not affect rotation of underline by 45 degree
                        attRef.Rotation = 0
                    End If
                Next

            Else 'check for normal symbol


                ' A normal symbol is rotated as a single insert. Its contents are not visited one
                ' by one.
                MyRotateSymbol(trans, oInsertedBlkRef, angleR)


            End If



        End If

    End Sub

    Private Function isConnectionText(ByVal oText As MText) As Boolean
        ' Only the presence of extended data for this application name is tested, so any data at
        ' all registered under it marks the text as connection text.
        Dim rb As ResultBuffer = oText.GetXDataForApplication("HyDrawConText")
        If rb IsNot Nothing Then
            Return True
        Else
            Return False
        End If

    End Function
End Class
