Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.Windows

Imports VestLocalization

Imports HyDrawCAD2024_Utility
Imports HyDrawCAD_ObjectsManager.HyDrawObjectsManager
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Colors
Imports System.Windows.Forms
Imports System.IO

Partial Public Class CInsertSymbol



    ''' <summary>
    ''' Returns True only when a block reference was placed, and then SymbolID receives its
    ''' ObjectId. A cancelled pick returns False without this method setting strMsg.
    ''' </summary>
    Private Function InsertSymbolIntoDrawing(ByRef SymbolID As ObjectId, ByRef strMsg As String, ischeckReplace As Boolean, ReplaceSymbolObjId As ObjectId) As Boolean

        Dim oEd As Editor = oDocument.Editor
        ' Checks run in this order: library, drawing name, folder, then file existence. The first
        ' failure returns False with a localized message in strMsg, before the drawing is locked
        ' or written.
        If Trim(mvarDataLibrary) = "" Then
            strMsg = oResManager.GetString("DataLibraryNameNotBeEmpty")
            Return False
        End If

        If Trim(mvarDrawingName) = "" Then
            strMsg = oResManager.GetString("DrawingNameNotBeEmpty")
            Return False
        End If
        If Trim(mvarDrawingFolderPath) = "" Then
            strMsg = oResManager.GetString("DrawingFolderNotExist")
            Return False
        End If

        ' The folder is normalized and stored back, then joined with a backslash, so folder Lib
        ' and name V.dwg give Lib\V.dwg.
        mvarDrawingFolderPath = ObjCutility.UnqualifyPath(mvarDrawingFolderPath)
        Dim fullPath As String
        fullPath = mvarDrawingFolderPath & "\" & mvarDrawingName

        If ObjCutility.IsFileExist(fullPath) = False Then
            strMsg = oResManager.GetString("DrawingFileNotExistOrUsingDemoVersion.")

            Return False
        End If
        Dim objSettingsObj As Settings = ObjSettingsutility
        ' For millimetre drawings, 1/25.4 = 0.0393700787 rounded to six places gives 0.03937. This
        ' value goes to the preview and to the reference's scale.
        ScaleFactor = 1
        If objSettingsObj.DrawingUnit = Settings.EnumUnitType.kImperial Then
            ScaleFactor = Math.Round(1 / 25.4, 6)
        End If
        Dim result As Boolean = False

        Dim dwgdb As Database = oDocument.Database
        ' The document stays locked for the whole insert. Everything below, including the layer
        ' switches, runs inside this one transaction.
        Using myDocumentLock As DocumentLock = oDocument.LockDocument()
            ' we are going to write to the drawing, 
            ' so we need a writing transaction on this database
            Using tr As Transaction = dwgdb.TransactionManager.StartTransaction()
                Dim SymbolBlkRecId As ObjectId
                ' InsertFile reads the library drawing and adds it as a block definition. Its
                ' record ID is what the preview and the new reference point to.
                SymbolBlkRecId = InsertFile(fullPath, dwgdb, tr, ScaleFactor)
                ' For subsystems the definition gets a fresh GUID name at once and is downgraded
                ' back to read. It is renamed again to mvarInsertedBlockName once a reference
                ' exists.
                If IsSubSystem Then
                    Dim blkrecun As BlockTableRecord = CType(tr.GetObject(SymbolBlkRecId, OpenMode.ForWrite), BlockTableRecord)
                    blkrecun.Name = System.Guid.NewGuid.ToString()
                    blkrecun.DowngradeOpen()
                End If
                Dim IsUserCancel As Boolean = False
                Dim InsPoint As New Point3d

                Dim RotationAngle As Double = 0
                Dim selectedFlipVertical As Boolean = False
                Dim selectedFlipHorrizontal As Boolean = False
                Dim solenoidFlipVertical As Boolean = False

                ' Get the current space for writing
                Dim acBlkTblRec As BlockTableRecord
                ' The current space is opened for write even if it is erased or on a locked layer,
                ' so the reference goes into whichever space is active.
                acBlkTblRec =
                  DirectCast(tr.GetObject(dwgdb.CurrentSpaceId, _
                                          OpenMode.ForWrite, True, True),
                             BlockTableRecord)

                ' Interactive path: the preview supplies the point, angle and flips. A False
                ' status marks a cancel, which skips all placement below.
                If AskInsertionPoint Then
                    Dim preview = New SymbolPreview(mvarInsertedBlockName, ScaleFactor, False, False, False, False)
                    Dim returnStatus = preview.DoGetPoint(SymbolBlkRecId)

                    If (returnStatus = False) Then
                        ' Need to check user cancel the operation
                        IsUserCancel = True
                    End If
                    ' When replacing, the picked point is ignored and the stored point is used.
                    ' The angle and flips still come from the preview.
                    If ischeckReplace Then
                        InsPoint = New Point3d(mvarInsertPointX, mvarInsertPointY, 0)
                    Else
                        InsPoint = preview.InSertionPoint
                    End If

                    RotationAngle = preview.GetAngle
                    selectedFlipVertical = preview.GetFlipVertical
                    ' Any non-zero horizontal flip value from the preview counts as flipped.
                    selectedFlipHorrizontal = IIf(preview.GetFlipHorrizontal = 0, False, True)
                    preview = Nothing
                Else
                    ' Non-interactive path: only the given point is used, so rotation stays 0 and
                    ' no flip is applied.
                    InsPoint = New Point3d(InsertPointX, InsertPointY, 0)
                End If
                ' Block is not inserted if user cancel (or pressing Escape in the middle of operation)
                If IsUserCancel = False Then
                    Dim acBlkRef As BlockReference = _
                      New BlockReference(InsPoint, SymbolBlkRecId)
                    ' Uniform scale on all three axes, for example 0.03937 in a millimetre
                    ' drawing.
                    acBlkRef.ScaleFactors = New Scale3d(ScaleFactor)


                    ' Add the block reference to the current space
                    Dim acBlkRefObjId As ObjectId = acBlkTblRec.AppendEntity(acBlkRef)
                    ' The reference is appended to the space and registered with the transaction
                    ' before its attributes are added. This way they attach to a reference that is
                    ' already in the database.
                    tr.AddNewlyCreatedDBObject(acBlkRef, True)

                    ' Assgin a name to this new block reference 
                    Dim acBlkTblRec1 As BlockTableRecord = _
                      DirectCast(tr.GetObject(acBlkRef.BlockTableRecord, _
                                              OpenMode.ForWrite), _
                                 BlockTableRecord)
                    ' Renames the definition this reference uses, which is the one returned by
                    ' InsertFile, to the GUID name.
                    acBlkTblRec1.Name = mvarInsertedBlockName
                    '
                    ' Attribute Addition Code starts 

                    'Reading Attributes for the Block InorderTo Add Same type of attribute

                    AttribOldLocation = New Dictionary(Of String, Point3d)
                    ' Both maps are rebuilt for each insert, so tags from an earlier symbol do not
                    ' carry over.
                    IsInsideDict = New Dictionary(Of String, Boolean)
                    Dim myextents As Extents3d = acBlkRef.GeometryExtentsBestFit

                    ' Each attribute definition in the symbol becomes an attribute reference,
                    ' placed through the reference's BlockTransform: at the insertion point and
                    ' scale, before any flip or rotation.
                    For Each objID As ObjectId In acBlkTblRec1
                        Dim ent As Entity = CType(tr.GetObject(objID, OpenMode.ForRead), Entity)
                        If TypeOf ent Is AttributeDefinition Then
                            Dim attDef As AttributeDefinition = _
                              CType(ent, AttributeDefinition)
                            Dim attRef As New AttributeReference
                            attRef.SetAttributeFromBlock( _
                              attDef, acBlkRef.BlockTransform)
                            ' Duplicate tags keep their first inside value, but every definition
                            ' still gets its own attribute reference appended below.
                            If AttrefPosIn(acBlkRef, attRef.Position) Then
                                If Not IsInsideDict.ContainsKey(attRef.Tag) Then
                                    IsInsideDict.Add(attRef.Tag, True)
                                End If
                            Else
                                If Not IsInsideDict.ContainsKey(attRef.Tag) Then
                                    IsInsideDict.Add(attRef.Tag, False)
                                End If
                            End If
                            ' Assign current position
                            If AttribOldLocation.ContainsKey(attRef.Tag) = False Then
                                AttribOldLocation.Add(attRef.Tag, attRef.Position)
                            End If

                            Dim AttribID As ObjectId = acBlkRef.AttributeCollection.AppendAttribute(attRef)
                            tr.AddNewlyCreatedDBObject(attRef, True)
                        End If
                    Next
                    ' These data objects are created per insert and disposed only at the end of a
                    ' successful one.
                    oHyDrawData = New TalvaBex.HyDrawGenData()
                    oCompData = New TalvaBex.ComponentData()
                    If ComponentType.ToUpperInvariant() = "PORT" Then
                        oPortData = New TalvaBex.ExternalPortData()
                    End If


                    Dim OldProperties As HyDrawSystem.Properties = Nothing
                    Dim NewProperties As HyDrawSystem.Properties = Nothing
                    Dim symbolProp As New SymbolProperty(oDocument)
                    Dim AppID As Integer = oHyDrawData.GetApplicationID(SymbolType)
                    ' Symbol properties are written first from the library source. The application
                    ' ID mapped from SymbolType is reused by all later calls.
                    AddProperties(strMsg, acBlkRef, NewProperties, OldProperties, symbolProp, AppID, Settings.ESymbolSource.Library, "")

                    Dim isSolinoidExist As Boolean = False
                    ' Only components get solenoid data plus the chosen flips and angle. Solenoid
                    ' information is added before the flip and rotation, and solenoidFlipVertical
                    ' is always False here.
                    If ComponentType.ToUpperInvariant() <> "PORT" Then
                        'it is for component
                        AddSolenoidInformation(acBlkRef, isSolinoidExist, selectedFlipHorrizontal, solenoidFlipVertical, RotationAngle, True)

                        CAD2021FlipRotate(selectedFlipHorrizontal, selectedFlipVertical, RotationAngle, tr, acBlkRef, acBlkRefObjId)
                    End If

                    Dim txtHeight As Double
                    txtHeight = objSettingsObj.DisplayTextSize
                    Dim isItemID As Boolean = False

                    Dim symbolDisplayTable As DataTable = Nothing
                    Dim textVertical As Double
                    Dim displayIndex As Integer

                    ' Ports always show their item ID, so isItemID is True for them. Components
                    ' look up their display properties through their component type ID.
                    If ComponentType.ToUpperInvariant() = "PORT" Then
                        isItemID = True
                        Dim portData As New TalvaBex.ExternalPortData
                        symbolDisplayTable = portData.GetDisplayProperties()

                        ' This local port object only serves to read the table and is disposed at
                        ' once.
                        portData.Dispose()
                        portData = Nothing
                    Else
                        isItemID = False
                        Dim componentTypeID As Integer = oCompData.GetCompTypeIDFromCompType(ComponentType, AppID)

                        symbolDisplayTable = oCompData.GetComponentDisplayProperties(componentTypeID)
                    End If

                    ' Column 1 of each row names the property. A text is added when the property
                    ' is visible, or, when hidden, if the symbol already has an attribute
                    ' reference for it; in that case it is added with isVisible False.
                    If (symbolDisplayTable IsNot Nothing) Then
                        Dim rowIndex As Integer
                        Dim isVisible As Boolean
                        For rowIndex = 0 To symbolDisplayTable.Rows.Count - 1 Step 1
                            'ItemID visible always
                            isVisible = CheckVisiblity(symbolDisplayTable.Rows(rowIndex)(1), isItemID)

                            If isVisible Then
                                ' The first text added gets vertical offset 6.75 and later ones 5.
                                ' displayIndex starts at 0 and counts texts from both branches. In
                                ' millimetre drawings these become 6.75/25.4 ≈ 0.2657 and 5/25.4 ≈
                                ' 0.1969.
                                textVertical = 6.75
                                If displayIndex <> 0 Then
                                    textVertical = 5
                                End If
                                If objSettingsObj.DrawingUnit = Settings.EnumUnitType.kImperial Then
                                    textVertical = textVertical * (1 / 25.4)
                                End If
                                symbolProp.AddDisplayProperties(acBlkRef.ObjectId, symbolDisplayTable.Rows(rowIndex)(1), AppID, ComponentType, txtHeight, textVertical, isVisible, "", False, isSolinoidExist, False, Nothing)
                                displayIndex += 1
                            ElseIf CheckIfAttributeReferenceExist(tr, acBlkRef, symbolDisplayTable.Rows(rowIndex)(1)) Then
                                ' Hidden properties with an existing attribute reference follow
                                ' the same offset rule and still advance displayIndex.
                                textVertical = 6.75
                                If displayIndex <> 0 Then
                                    textVertical = 5
                                End If
                                If objSettingsObj.DrawingUnit = Settings.EnumUnitType.kImperial Then
                                    textVertical = textVertical * (1 / 25.4)
                                End If
                                symbolProp.AddDisplayProperties(acBlkRef.ObjectId, symbolDisplayTable.Rows(rowIndex)(1), AppID, ComponentType, txtHeight, textVertical, isVisible, "", False, isSolinoidExist, False, Nothing)
                                displayIndex += 1
                            End If
                        Next
                        ' Saves all collected display texts once, after every row has been
                        ' handled.
                        symbolProp.SaveDisplayProperties(acBlkRef, SymbolType, AppID, ComponentType, 1)
                    End If

                    ' For ports, the item ID is applied only when mvrItemID is not empty, after
                    ' its text height is set from ItemIDTextSize.
                    If isItemID Then
                        If mvrItemID <> String.Empty Then
                            txtHeight = objSettingsObj.ItemIDTextSize
                            symbolProp.ChangeItemIDTextHeight(acBlkRef.ObjectId, txtHeight)
                            symbolProp.UpadateItemID(acBlkRef, mvrItemID)

                        End If
                    Else
                        ' For components, the assembly ID is written only when it is non-blank.
                        ' Without automatic numbering, the given ItemID is written, a balloon is
                        ' drawn whose type depends on ReplaceSymbolObjId, and accessory IDs are
                        ' assigned. With automatic numbering, AssignItemID gets the replaced
                        ' symbol's handle as a string.
                        If AssemblyID.Trim() <> "" Then
                            symbolProp.UpadateAssemblyID(acBlkRef.ObjectId, AssemblyID)
                        End If
                        If Not objSettingsObj.AutomaticNumbering Then
                            symbolProp.UpadateItemID(acBlkRef.ObjectId, ItemID)
                            symbolProp.DrawBalloon(acBlkRef.ObjectId, symbolProp.GetBalloonType(ReplaceSymbolObjId, False, False), False)


                            AssignAccessoryItemID(tr, acBlkRef, objSettingsObj, symbolProp)
                        Else
                            HyDrawCAD_ObjectsManager.HyDrawObjectsManager.AssignItemID(acBlkRef.ObjectId, ItemID, CStr(ReplaceSymbolObjId.Handle.Value))
                        End If
                    End If

                    ' EU style turns the EU naming layer on and the US one off; any other style
                    ' does the reverse. Each call starts its own transaction, nested inside the
                    ' one still open here.
                    If objSettingsObj.SolinoidNamingStyle = Settings.EnumSolenoidNamingStyle.kEurope Then
                        'show EU naming of solinoid
                        ChangeSolinoidLayer("ISO_TEX_DES_EU", True)
                        ChangeSolinoidLayer("ISO_TEX_DES_US", False)
                    Else
                        ChangeSolinoidLayer("ISO_TEX_DES_EU", False)
                        ChangeSolinoidLayer("ISO_TEX_DES_US", True)
                    End If
                    ' SymbolID is set only on success; on cancel it keeps the caller's value.
                    SymbolID = acBlkRef.ObjectId
                    symbolProp = Nothing

                    objSettingsObj = Nothing
                    If Not oCompData Is Nothing Then
                        oCompData.Dispose()
                    End If
                    If Not oHyDrawData Is Nothing Then
                        oHyDrawData.Dispose()
                    End If
                    If Not oPortData Is Nothing Then
                        oPortData.Dispose()
                    End If
                    result = True
                Else
                    result = False
                End If

                ' The transaction is committed only when a reference was placed.
                If result Then
                    tr.Commit()
                Else
                    tr.Abort()
                End If
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Reads the file into a side database that has no document and inserts it into dwgdb as a new
    ''' block definition, returning its record ID. The side database is disposed when the Using
    ''' block ends, and a missing file throws with the path and drawing name.
    ''' </summary>
    Private Function InsertFile(ByVal DrawingFilePath As String, ByVal dwgdb As Database, tr As Autodesk.AutoCAD.DatabaseServices.Transaction, ScaleFactor As Double) As ObjectId

        Using tempdb As New Database(False, True)

            ' Open the Block table for write

            Dim acBlkTbl As BlockTable

            acBlkTbl = _
              tr.GetObject(dwgdb.BlockTableId, _
                    OpenMode.ForWrite, False)

            ' A new GUID is generated on every call, so the Has check is against a fresh name.
            mvarInsertedBlockName = System.Guid.NewGuid().ToString()

            If Not acBlkTbl.Has(mvarInsertedBlockName) Then
                If System.IO.File.Exists(DrawingFilePath) Then
                    ' The file is read with shared read access and code page conversion allowed.
                    ' Insert keeps the source database intact and names the definition after the
                    ' file path, which the caller later renames.
                    tempdb.ReadDwgFile(DrawingFilePath, FileShare.Read, True, Nothing)
                    ' Save the block's record ID
                    Return dwgdb.Insert(DrawingFilePath, tempdb, True)
                Else
                    Throw New Exception(String.Format("File {0} is not found for library item {1}", DrawingFilePath, mvarDrawingName))
                End If
            Else
                Return acBlkTbl(mvarInsertedBlockName)
            End If
        End Using
    End Function


    ''' <summary>
    ''' Sets a layer's on or off state by name, creating the layer as yellow with a 0.25 mm line
    ''' weight when it is absent. Any exception aborts the transaction, leaving the layer table as
    ''' it was, and is not passed on.
    ''' </summary>
    Private Sub ChangeSolinoidLayer(ByVal LayerName As String, ByVal IsVisible As Boolean)
        Dim myTR As Transaction = oDocument.Database.TransactionManager.StartTransaction()

        Try
            Dim boolLayerExist As Boolean = False
            ' Open the Layer table for read
            Dim lyrTbl As LayerTable
            lyrTbl = myTR.GetObject(oDocument.Database.LayerTableId, _
                                    OpenMode.ForRead)
            ' Records are compared by name. The first match is upgraded to write and set off when
            ' IsVisible is False, or on when it is True.
            For Each lid As ObjectId In lyrTbl
                Dim ltr As LayerTableRecord = _
                    myTR.GetObject(lid, OpenMode.ForRead)
                If ltr.Name = LayerName Then
                    boolLayerExist = True
                    ' We set the visibility of the layer that we have
                    ' discovered
                    ' as exists in the drawing
                    ltr.UpgradeOpen()
                    ltr.IsOff = Not IsVisible
                    Exit For
                End If
            Next
            ' A new layer gets the requested state from the start, so a hidden layer is created
            ' already off.
            If boolLayerExist = False Then

                lyrTbl.UpgradeOpen()

                ' Create a Layer with LayerName if it is not there
                Dim acLyrTblRec As New LayerTableRecord

                acLyrTblRec.Name = LayerName 'Layer Name at here

                ' Assign the layer color
                acLyrTblRec.Color = Color.FromColor(System.Drawing.Color.Yellow)

                ' Assign the layer a LineWeight

                acLyrTblRec.LineWeight = LineWeight.LineWeight025

                acLyrTblRec.IsOff = Not IsVisible

                ' Add the new layer to the Layer table
                lyrTbl.Add(acLyrTblRec)
                myTR.AddNewlyCreatedDBObject(acLyrTblRec, True)
            End If

            myTR.Commit()

        Catch ex As System.Exception
            myTR.Abort()


        Finally


            myTR.Dispose()

        End Try
    End Sub
    ''' <summary>
    ''' Rewrites an attribute reference as a visible multiline attribute. Text changes only when
    ''' updateTextString is True, height only when textheight is non-zero, and tag only when Tag is
    ''' non-empty.
    ''' </summary>
    Private Sub UpdateAttributeReference(ByRef attRef As AttributeReference, ByRef updateTextString As Boolean, Optional ByVal Tag As String = "", Optional ByVal TextString As String = "", Optional SolXDataToStore As String = "", Optional textAlignment As String = "", Optional textheight As Double = 0)
        If updateTextString Then attRef.TextString = TextString
        If Not textheight = 0 Then attRef.Height = textheight
        attRef.Invisible = False
        If Tag <> "" Then

            attRef.Tag = Tag
        End If
        attRef.IsMTextAttribute = True
        attRef.Justify = AttachmentPoint.BaseLeft
        ' Alignment is matched case-insensitively: "top" with "left" gives TopLeft, "top" alone
        ' gives TopRight, and anything else gives BottomLeft. An empty string leaves the
        ' attachment unchanged.
        If textAlignment <> "" Then
            If textAlignment.ToLowerInvariant.Contains("top") Then
                If textAlignment.ToLowerInvariant().Contains("left") Then
                    attRef.MTextAttribute.Attachment = AttachmentPoint.TopLeft
                Else
                    attRef.MTextAttribute.Attachment = AttachmentPoint.TopRight
                End If
            Else
                If textAlignment.ToLowerInvariant().Contains("left") Then
                    attRef.MTextAttribute.Attachment = AttachmentPoint.BottomLeft
                Else
                    attRef.MTextAttribute.Attachment = AttachmentPoint.BottomLeft
                End If
            End If

        End If
        ' Middle horizontal and vertical modes are then set, and database defaults applied from
        ' the current drawing.
        attRef.HorizontalMode = TextHorizontalMode.TextMid
        attRef.VerticalMode = TextVerticalMode.TextVerticalMid
        attRef.SetDatabaseDefaults(oDocument.Database)

        ' Solenoid XData is stored only when given, under its own document lock and transaction.
        ' Group 1001 holds the Tag argument as application name and group 1000 holds the text. An
        ' exception aborts, and the lock is released in Finally.
        If SolXDataToStore <> "" Then
            Dim oDocumentLock As DocumentLock = oDocument.LockDocument()
            Dim tran As Transaction = oDocument.Database.TransactionManager.StartTransaction()

            Try

                Dim sb As New ResultBuffer
                sb.Add(New TypedValue(1001, Tag))
                sb.Add(New TypedValue(1000, SolXDataToStore))
                SymbolProperty.AddXDataToEntity(oDocument, tran, attRef, sb, attRef.Tag)

                tran.Commit()

            Catch ex As Exception
                tran.Abort()
            Finally
                tran.Dispose()
                oDocumentLock.Dispose()
            End Try
        End If


    End Sub


End Class
