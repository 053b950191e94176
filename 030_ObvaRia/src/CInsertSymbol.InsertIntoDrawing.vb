Option Strict Off
Option Explicit On

Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports System.Collections.Generic
Imports Autodesk.AutoCAD.Colors
Imports System.IO

Imports VB = Microsoft.VisualBasic
Imports HyDrawCAD_CommonFunction

Imports HyDrawCAD2024_Utility
Imports HyDrawCAD_ObjectsManager
Imports HyDrawSystem
Imports System.Runtime.InteropServices
Imports CalvaTec


Partial Public Class CInsertSymbol

    ''' <summary>
    ''' Returns False with strMsg taken from the resource manager when the library name, drawing
    ''' name or folder is blank, or when the drawing file is missing. Otherwise it always commits
    ''' and returns True, including when the user cancels placement. On cancel nothing is appended
    ''' and SymbolID is left as passed in. The steps run in order: load the library drawing as a
    ''' block definition, place it, scale it, rename it, build the attributes, add properties and
    ''' display texts, number the item, reconnect lines, and set label layer visibility.
    ''' </summary>
    Private Function InsertSymbolIntoDrawing(ByRef SymbolID As ObjectId, ByRef strMsg As String, ByVal isFPT As Boolean) As Boolean
        Dim oEd As Editor = oDocument.Editor


        Dim dwgFile As String
        Dim oBTRec As BlockTable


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

        ' The unqualified form is written back into the field, so later calls also see it.
        mvarDrawingFolderPath = ObjCutility.UnqualifyPath(mvarDrawingFolderPath)
        dwgFile = mvarDrawingFolderPath & "\" & mvarDrawingName
        If ObjCutility.IsFileExist(dwgFile) = False Then
            strMsg = oResManager.GetString("DrawingFileNotExistOrUsingDemoVersion") 'B1068 add checking of demo version , error message should be the same as user know by ocne save the file 
            Return False
        End If

        ' oSetting is the same instance as ObjSettingsutility. IsFactor is only used when an item
        ' ID text must be created for a symbol without attribute definitions.
        Dim oSetting As Settings = ObjSettingsutility
        Dim IsFactor As Boolean = False


        If oSetting.DrawingUnit = Settings.EnumUnitType.kImperial Then
            IsFactor = True
        End If


        ' For ordinary symbols, only the open drawing's unit matters: imperial gives 1/25.4 =
        ' 0.0393700787…, rounded to 0.03937. Sub-systems stay at 1.0 here until their own unit has
        ' been read.
        ScaleFactor = 1.0

        If IsSubSystem = False Then
            If oSetting.DrawingUnit = Settings.EnumUnitType.kImperial Then
                ScaleFactor = Math.Round(1 / 25.4, 6)
            Else
                ScaleFactor = 1.0
            End If
        End If

        Dim db As Database = oDocument.Database

        Dim oId As ObjectId
        ' Metric is also what ReadSymbolDrawingUnit returns when the library drawing stores no
        ' unit, so both paths agree on the default.
        Dim SymbolDrawingUnit As Settings.EnumUnitType = Settings.EnumUnitType.kMetric ' Mod2023Sep06, For older version if system did not save drawing unit
        Using acLckDoc As DocumentLock = oDocument.LockDocument
            Using acTrans As Transaction = db.TransactionManager.StartTransaction

                ' Because the name is new every time, inserting the same library drawing
                ' repeatedly never collides on a block name.
                mvarInsertedBlockName = Guid.NewGuid.ToString ' Mod 2018 Jul 21 :For avoid the multi-access error
                oBTRec = acTrans.GetObject(db.BlockTableId, OpenMode.ForRead)
                Dim oColl As New ObjectIdCollection()


                ' The side database is created without a document. The library drawing is read in
                ' shared-read mode and inserted into the current database as a new block
                ' definition whose id is kept in oId. The unit must be read before End Using
                ' disposes localDb.
                Using localDb As New Database(False, True)
                    localDb.ReadDwgFile(dwgFile, System.IO.FileShare.Read, True, Nothing)
                    oId = db.Insert(String.Empty, localDb, True)
                    SymbolDrawingUnit = ReadSymbolDrawingUnit(localDb)
                End Using

                ' Worked example: a metric sub-system 100 units wide placed in an imperial drawing
                ' is scaled by 0.03937 to 3.937. An imperial sub-system in a metric drawing grows
                ' 25.4 times. Matching units keep 1.0.
                If IsSubSystem Then ' Mod2023Sep06
                    If oSetting.DrawingUnit = Settings.EnumUnitType.kImperial Then
                        If SymbolDrawingUnit = Settings.EnumUnitType.kMetric Then
                            ScaleFactor = Math.Round(1 / 25.4, 6)
                        End If

                    Else

                        If SymbolDrawingUnit = Settings.EnumUnitType.kImperial Then
                            ScaleFactor = 25.4
                        End If

                    End If
                End If

                Dim oRecMS As BlockTableRecord
                ' Model space is opened for write so that the new reference can be appended to it.
                oRecMS = acTrans.GetObject(oBTRec(BlockTableRecord.ModelSpace), OpenMode.ForWrite, True)

                '------------------ BlockReference -------------------
                Dim blkRef As BlockReference
                Dim Cancel As Boolean = False
                Dim InSertPoint As Point3d
                Dim Varible As Boolean = False

                ' DoGetPoint returning False marks the placement as cancelled. flipHorz becomes
                ' True for any non-zero GetFlipHorrizontal value. Without the dialog,
                ' InsertPointX/InsertPointY are used at Z = 0.
                If AskInsertionPoint Then
                    Dim oSymbolDiag As New SymbolPreview(mvarInsertedBlockName, ScaleFactor, False, False, IsSubSystem, False)
                    If ComponentType.ToUpperInvariant = "PORT" Then
                        oSymbolDiag.IsPortSymnol = True
                    End If

                    If oSymbolDiag.DoGetPoint(oId) = False Then Cancel = True
                    InSertPoint = oSymbolDiag.InSertionPoint
                    angleR = oSymbolDiag.GetAngle
                    flipVert = oSymbolDiag.GetFlipVertical
                    flipHorz = IIf(oSymbolDiag.GetFlipHorrizontal = 0.0, False, True)
                    oSymbolDiag = Nothing
                Else
                    InSertPoint = New Point3d(InsertPointX, InsertPointY, 0)
                End If


                If Cancel = False Then
                    ' The reference is created at unit scale. Scaling follows one of two routes
                    ' below.
                    blkRef = New BlockReference(InSertPoint, oId)


                    Dim bRefId = oRecMS.AppendEntity(blkRef)
                    acTrans.AddNewlyCreatedDBObject(blkRef, True)


                    ' Sub-systems have their definition's entities transformed, so the reference
                    ' keeps scale 1. Other symbols get a uniform reference scale. Editing the
                    ' definition touches only this reference because its GUID name is unique.
                    If IsSubSystem Then
                        ScaleSubSystemEntites(blkRef, acTrans, ScaleFactor)

                    Else

                        blkRef.ScaleFactors = New Scale3d(ScaleFactor)

                    End If
                    Dim bTblr As BlockTableRecord
                    bTblr = acTrans.GetObject(blkRef.BlockTableRecord, OpenMode.ForWrite)
                    ' The definition is renamed only after placement, so a cancelled placement
                    ' never renames it.
                    bTblr.Name = mvarInsertedBlockName
                    AttribOldLocation = New Dictionary(Of String, Point3d)
                    IsInsideDict = New Dictionary(Of String, Boolean)
                    AttDefAdded = False
                    ' Each attribute definition is made visible and then turned into a reference
                    ' through the block transform, so its position follows the insertion point and
                    ' the reference scale. Every definition gets a reference, even one with a
                    ' repeated tag.
                    For Each ObjId As ObjectId In bTblr
                        Dim Oent As Entity
                        Oent = acTrans.GetObject(ObjId, OpenMode.ForRead)

                        If TypeOf (Oent) Is AttributeDefinition Then
                            AttDefAdded = True

                            Dim oAttDef As AttributeDefinition = Oent
                            oAttDef.UpgradeOpen()
                            oAttDef.Visible = True 'Mod2022jan10
                            Dim oAttRef As New AttributeReference()
                            oAttRef.SetAttributeFromBlock(oAttDef, blkRef.BlockTransform)

                            ' AttrefPosIn decides whether the transformed position lies inside the
                            ' reference. The result is kept per tag in IsInsideDict.
                            If AttrefPosIn(blkRef, oAttRef.Position) Then
                                If IsInsideDict.ContainsKey(oAttRef.Tag) = False Then
                                    IsInsideDict.Add(oAttRef.Tag, True)
                                End If
                            Else
                                If IsInsideDict.ContainsKey(oAttRef.Tag) = False Then
                                    IsInsideDict.Add(oAttRef.Tag, False)
                                End If

                            End If
                            If AttribOldLocation.ContainsKey(oAttRef.Tag) = False Then
                                AttribOldLocation.Add(oAttRef.Tag, oAttRef.Position)
                            End If

                            Dim oId1 As ObjectId
                            oId1 = blkRef.AttributeCollection.AppendAttribute(oAttRef)
                            acTrans.AddNewlyCreatedDBObject(oAttRef, True)

                        End If
                    Next

                    ' Runs only when neither the symbol nor model space has attribute definitions.
                    ' An item ID text is then added with "?" as its value, sized by
                    ' ItemIDTextSize.
                    If AttDefAdded = False Then 'need check AttDef added or not  , as might not add in , _ like as new before
                        If oRecMS.HasAttributeDefinitions = False Then
                            Dim dTxtSize As Double = oSetting.ItemIDTextSize
                            AddItemIDTextForExistingSubSystem(blkRef, "?", dTxtSize, IsFactor)
                        End If
                    End If

                    oHyDrawData = New TalvaBex.HyDrawGenData
                    oCompData = New TalvaBex.ComponentData

                    If ComponentType.ToUpperInvariant = "PORT" Then
                        oPortData = New TalvaBex.ExternalPortData
                    End If


                    Dim iProp As HyDrawSystem.Properties = Nothing
                    Dim iExtProp As HyDrawSystem.Properties = Nothing
                    Dim oSymbolProp As New SymbolProperty(oDocument)
                    Dim i As Integer
                    ' The application ID for SymbolType selects the component display properties.
                    ' It is also passed to AddProperties and to every display text.
                    i = oHyDrawData.GetApplicationID(SymbolType)
                    AddProperties(strMsg, blkRef, iExtProp, iProp, oSymbolProp, i, Settings.ESymbolSource.eHyDrawCADSymbols, "")

                    Dim SetGraphicAsUserValue As Boolean = False


                    ' Solenoid information is added for non-port components only, using the angle
                    ' and flips chosen during placement.
                    If ComponentType.ToUpperInvariant <> "PORT" Then ' PORT Control will write according to symbol file/property

                        AddSolenoidInformation(blkRef, SetGraphicAsUserValue, flipHorz, Varible, angleR, True)
                    End If


                    Dim ShowOtherLine As Boolean = False

                    Dim dTextSize As Double = oSetting.DisplayTextSize   ' Mod 2019 OCt23
                    Dim dTextOffset As Double = dTextSize * 1.5 + dTextSize   '1.5 is offset from content , 1.0 is offset between lines


                    Dim oTbl As DataTable = Nothing
                    Dim dOffsetTextY As Double = 5.0

                    ' Ports use the port display table and take the ShowOtherLine path below.
                    ' Components use the table for ComponentType and i.
                    If ComponentType.ToUpperInvariant = "PORT" Then
                        ShowOtherLine = True
                        oTbl = oPortData.GetDisplayProperties()

                    Else
                        ShowOtherLine = False
                        oTbl = oCompData.GetComponentDisplayProperties(ComponentType, i)
                    End If


                    ' Column 1 of each row names a property. A row CheckVisiblity shows is always
                    ' added. A hidden row is added, with RowShow False, only when the block
                    ' already carries an attribute for it. innercnt counts added rows only, so the
                    ' first added row gets offset 6.75 and later ones 5.0. In imperial these
                    ' become 0.2657 and 0.1969.
                    If oTbl IsNot Nothing Then
                        Dim innercnt As Integer = 0
                        For j As Integer = 0 To oTbl.Rows.Count - 1
                            Dim RowShow As Boolean = CheckVisiblity(oTbl.Rows(j).Item(1), ShowOtherLine)
                            If RowShow Then ' BY CHECK
                                If innercnt = 0 Then
                                    dOffsetTextY = 6.75
                                Else
                                    dOffsetTextY = 5.0
                                End If

                                If oSetting.DrawingUnit = Settings.EnumUnitType.kImperial Then

                                    dOffsetTextY = dOffsetTextY * (1 / 25.4)
                                End If

                                oSymbolProp.AddDisplayProperties(blkRef.ObjectId, oTbl.Rows(j).Item(1), i, ComponentType, dTextSize, dOffsetTextY, RowShow, "", False, SetGraphicAsUserValue, False, Nothing)
                                innercnt += 1

                            Else ' Insert Attref
                                If CheckIfAttributeReferenceExist(acTrans, blkRef, oTbl.Rows(j).Item(1)) Then
                                    If innercnt = 0 Then
                                        dOffsetTextY = 6.75
                                    Else
                                        dOffsetTextY = 5.0
                                    End If
                                    If oSetting.DrawingUnit = Settings.EnumUnitType.kImperial Then

                                        dOffsetTextY = dOffsetTextY * (1 / 25.4)
                                    End If

                                    oSymbolProp.AddDisplayProperties(blkRef.ObjectId, oTbl.Rows(j).Item(1), i, ComponentType, dTextSize, dOffsetTextY, RowShow, "", False, SetGraphicAsUserValue, False, Nothing)
                                    innercnt += 1
                                End If
                            End If
                        Next
                        ' All added display properties are saved in one call after the loop.
                        oSymbolProp.SaveDisplayProperties(blkRef, SymbolType, i, ComponentType, 1)
                    End If

                    ' Ports only get the item ID text height and, when supplied, mvrItemID. They
                    ' are not numbered, flipped or reconnected.
                    If ShowOtherLine Then
                        If mvrItemID <> String.Empty Then

                            Dim dTxtSize As Double = oSetting.ItemIDTextSize
                            oSymbolProp.ChangeItemIDTextHeight(blkRef.ObjectId, dTxtSize)
                            oSymbolProp.UpadateItemID(blkRef, mvrItemID)

                        End If
                    Else

                        ' Flip and rotation are applied after attributes and display texts exist.
                        ' They are skipped entirely when isFPT is True.
                        If isFPT = False Then
                            '03/05/2021
                            CAD2021FlipRotate(flipHorz, flipVert, angleR, acTrans, blkRef, bRefId)
                        End If

                        ' With manual numbering, the component and its accessories are numbered
                        ' here. With automatic numbering the object manager assigns the ID, and
                        ' any "?" it leaves is then filled. isFPT skips automatic numbering
                        ' entirely.
                        If oSetting.AutomaticNumbering = False Then
                            AssignItemID(blkRef, oSymbolProp, oSetting)
                            AssignAccessoryItemID(acTrans, blkRef, oSetting, oSymbolProp)
                        Else
                            If Not isFPT Then

                                '3921 the db undo when other item id is same a the count , icon can not be insert due to ROLL back. the prob should be the console not show the combo box 

                                HyDrawObjectsManager.AssignItemID(blkRef.ObjectId, "", "")

                                AssignItemIDForExceptionFromObjectManager(acTrans, blkRef) 'Mod2021Jul07
                            End If

                        End If

                        '21/11/2022 update connection if need
                        Dim lstOutConnectedIds As ObjectIdCollection = New ObjectIdCollection
                        ' IsSymbolPortConnected fills both outputs. Lines are reconnected only
                        ' when a connection array came back and at least one connected id was
                        ' found.
                        Dim cConnection As ObjectId()
                        CCommand.IsSymbolPortConnected(blkRef.ObjectId, cConnection, lstOutConnectedIds)

                        If cConnection IsNot Nothing Then

                            'Update the connect relationship 
                            If lstOutConnectedIds.Count > 0 Then

                                'Update the Connect port
                                CCommand.UpdateConnectionNearSymbol(oDocument, blkRef.ObjectId, cConnection, lstOutConnectedIds, Nothing)
                            End If

                        End If

                    End If

                    ' Sub-systems also have the item ID text height applied to their child items.
                    If IsSubSystem Then
                        oSymbolProp.ChangeItemIDTextHeightChild(acTrans, blkRef, oSetting.ItemIDTextSize)
                    End If

                    ' The ENU style passes True for ISO_TEX_DES_EU and False for ISO_TEX_DES_US.
                    ' Any other style swaps the two flags, so exactly one layer gets True. This
                    ' runs for ports as well.
                    If oSetting.SolinoidNamingStyle = Settings.EnumSolenoidNamingStyle.kus Then
                        ChangeSolinoidLayer("ISO_TEX_DES_EU", True)
                        ChangeSolinoidLayer("ISO_TEX_DES_US", False)
                    Else

                        ChangeSolinoidLayer("ISO_TEX_DES_EU", False)
                        ChangeSolinoidLayer("ISO_TEX_DES_US", True)
                    End If

                    ' SymbolID is written only on the placed path.
                    SymbolID = blkRef.ObjectId

                    oSetting = Nothing
                    ' oPortData is also set to Nothing because it is recreated only for ports.
                    ' Otherwise a later non-port insertion would find the disposed object at this
                    ' check.
                    If oCompData IsNot Nothing Then
                        oCompData.Dispose()
                    End If
                    If oHyDrawData IsNot Nothing Then
                        oHyDrawData.Dispose()
                    End If
                    If oPortData IsNot Nothing Then
                        oPortData.Dispose()
                        oPortData = Nothing
                    End If

                End If

                ' The commit runs on both the placed and the cancelled path. On cancel it keeps
                ' the loaded but unused block definition.
                acTrans.Commit()
                Return True
            End Using
        End Using
    End Function
    ''' <summary>
    ''' Finds the first ITEM# attribute and stops there, whether or not it held "?". Only a "?"
    ''' value is replaced: GetNewItemID plus one is written, saved as the last used ID, sized, and
    ''' given a balloon that matches the symbol kind. Settings come from the active document, not
    ''' from ObjSettingsutility.
    ''' </summary>
    Private Sub AssignItemIDForExceptionFromObjectManager(ByVal acTrans As Transaction, ByRef blkRef As BlockReference)
        Dim oSym As New ObvaRia.SymbolProperty(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument)
        Dim oCompPropdata As New HyDrawSystem.Component
        oSym.ReadData(blkRef, oCompPropdata)
        Dim oSetting As HyDrawCAD2024_Utility.Settings = HyDrawCAD2024_Utility.CUtility.ReadData(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument)
        Dim attCol As AttributeCollection = blkRef.AttributeCollection

        ' A reference without an attribute collection is left unnumbered.
        If attCol Is Nothing Then
            Exit Sub
        End If
        For Each oID As ObjectId In attCol
            Dim attref As AttributeReference = acTrans.GetObject(oID, OpenMode.ForRead)
            If attref.Tag = ItemIDTag Then
                If attref.TextString = "?" Then
                    ' The attribute is held open for write only while the ID and balloon are
                    ' updated, then returned to read.
                    attref.UpgradeOpen()
                    Dim newitemID As String = HyDrawCAD2024_Utility.CUtility.GetNewItemID(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument)
                    ' Under Option Strict Off, newitemID + 1 converts the string to a number: a
                    ' returned "7" becomes 8 and is written as "8".
                    oSym.UpadateItemID(blkRef, newitemID + 1)
                    HyDrawCAD2024_Utility.CUtility.SaveLastItemIDUsed(blkRef.ObjectId, newitemID + 1, Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument)
                    oSym.ChangeItemIDTextHeight(blkRef.ObjectId, oSetting.ItemIDTextSize)
                    If oSym.IsValidSubSystem(blkRef.ObjectId) Then
                        oSym.DrawBalloon(blkRef.ObjectId, oSetting.SubSystemBalloonType, False)
                    ElseIf oSym.IsEnvelope(blkRef.ObjectId) Then
                        oSym.DrawEnvelopeBalloon(blkRef.ObjectId, oSetting.BalloonType)
                    Else
                        oSym.DrawBalloon(blkRef.ObjectId, oSetting.BalloonType, False)
                    End If
                    attref.DowngradeOpen()
                End If
                Exit Sub
            End If
        Next


    End Sub
    ''' <summary>
    ''' The matrix scales about the origin of the block definition's own coordinates, which is its
    ''' base point. The placed insertion point therefore stays fixed. Each entity is upgraded only
    ''' for its own transform.
    ''' </summary>
    Private Sub ScaleSubSystemEntites(ByVal BlkRef As BlockReference, ByVal acTrans As Transaction, ByVal ScaleFactor As Double)
        Dim mt As Matrix3d = Matrix3d.Scaling(ScaleFactor, New Point3d(0, 0, 0))
        Dim BTR As BlockTableRecord = acTrans.GetObject(BlkRef.BlockTableRecord, OpenMode.ForRead)
        Dim BTREnum As BlockTableRecordEnumerator = BTR.GetEnumerator
        While BTREnum.MoveNext
            Dim BTREnt As Entity = acTrans.GetObject(BTREnum.Current, OpenMode.ForRead)
            BTREnt.UpgradeOpen()
            BTREnt.TransformBy(mt)
            BTREnt.DowngradeOpen()

        End While


    End Sub
    ''' <summary>
    ''' Reads the "DrawingUnit" xrecord and converts the text of its first value to the enum. Under
    ''' Option Strict Off that text must hold the enum's numeric value. A missing record, empty data
    ''' or a failed conversion all fall through to Metric_Unit.
    ''' </summary>
    Private Function ReadSymbolDrawingUnit(ByVal oDB As Database) As Settings.EnumUnitType
        Dim oXRecordData As ResultBuffer


        Dim UnitType As Settings.EnumUnitType = Settings.EnumUnitType.kMetric
        Try
            oXRecordData = ReadDocumentXData(oDB, "DrawingUnit")
            If oXRecordData IsNot Nothing Then
                Dim XDataValue As TypedValue = oXRecordData.AsArray()(0)
                UnitType = CType(XDataValue.Value.ToString, Settings.EnumUnitType)
            End If

        Catch ex As System.Exception

        End Try
        Return UnitType

    End Function
    ''' <summary>
    ''' Looks for the named xrecord in the extension dictionary of the named objects dictionary. An
    ''' open/close transaction works on a database that is not open in the editor. Returns Nothing
    ''' when the database is Nothing or has no extension dictionary. A missing entry makes GetAt
    ''' throw, which aborts the transaction and also yields Nothing.
    ''' </summary>
    Private Function ReadDocumentXData(ByVal oDB As Database, ByVal XRecordName As String) As ResultBuffer
        Dim oXDATa As ResultBuffer = Nothing

        If oDB IsNot Nothing Then
            Using MyTrans As OpenCloseTransaction = oDB.TransactionManager.StartOpenCloseTransaction
                Try
                    Dim oDict As DBDictionary = MyTrans.GetObject(oDB.NamedObjectsDictionaryId, OpenMode.ForRead)
                    Dim oDisctID As ObjectId = oDict.ExtensionDictionary
                    If oDisctID.IsNull = False Then
                        Dim oXDict As DBDictionary = MyTrans.GetObject(oDisctID, OpenMode.ForRead)
                        Dim oXRecord As Xrecord = MyTrans.GetObject(oXDict.GetAt(XRecordName), OpenMode.ForRead)
                        oXDATa = oXRecord.Data
                    End If
                    MyTrans.Commit()
                Catch ex As System.Exception
                    MyTrans.Abort()
                End Try


            End Using
        End If
        Return oXDATa
    End Function
    ''' <summary>
    ''' Picks a new ID first. Hoses numbered separately use the hose counter and the hose prefix.
    ''' Everything else uses the item counter, where a result of "1" is replaced by
    ''' CompItemIDStartWith. Then, by type: "NONE" gets an empty ID. Hoses save the ID as last used
    ''' and display prefix plus ID. Other non-ports only save mvrItemID, or the new ID when it is
    ''' blank. Ports display mvrItemID when it is supplied.
    ''' </summary>
    Private Sub AssignItemID(ByVal oEntity As BlockReference, ByVal SymbProp As SymbolProperty, ByVal DrgSetting As HyDrawCAD2024_Utility.Settings)

        Dim oItemID As String
        Dim IsHoseItem As Boolean = False

        Dim Prefi As String = String.Empty
        Dim oSetting As HyDrawCAD2024_Utility.Settings = ObjSettingsutility  'Mod2022jan31
        If SymbProp.IsHose(oEntity) = True Then

            IsHoseItem = True
            If oSetting.HoseItemIDSameAsComponent = False Then 'Mod2021Jul07
                oItemID = CUtility.GetNewHoseID(oDocument)
                Prefi = oSetting.HoseItemIDPrefix
            Else
                oItemID = CUtility.GetNewItemID(oDocument)
                If oItemID = "1" Then
                    oItemID = oSetting.CompItemIDStartWith
                End If
            End If

        Else
            oItemID = CUtility.GetNewItemID(oDocument)
            If oItemID = "1" Then
                oItemID = oSetting.CompItemIDStartWith
            End If
        End If
        ' Any exception from here on is swallowed, so every later step, including text height and
        ' balloon, is silently skipped.
        Try

            If SymbProp.GetComponentType(oEntity).ToUpper(oResManager.GetEnCurrentCulture) = "NONE" Then
                SymbProp.UpadateItemID(oEntity, String.Empty)

            ElseIf IsHoseItem = True Then

                '26/11/2021 Item ID For Hose Sametime as the component
                If oSetting.HoseItemIDSameAsComponent = False Then ' Mod2021Jul07
                    If mvrItemID.Trim <> String.Empty Then
                        CUtility.SaveLastHoseIDUsed(oEntity.Id, oItemID, oDocument)
                    Else
                        CUtility.SaveLastHoseIDUsed(oEntity.Id, oItemID, oDocument)
                    End If

                Else
                    If mvrItemID.Trim <> String.Empty Then
                        CUtility.SaveLastItemIDUsed(oEntity.Id, oItemID, oDocument)
                    Else
                        CUtility.SaveLastItemIDUsed(oEntity.Id, oItemID, oDocument)
                    End If
                End If
                SymbProp.UpadateItemID(oEntity, Prefi + oItemID)

            Else

                If SymbProp.GetComponentType(oEntity).ToUpper(oResManager.GetEnCurrentCulture) <> "Port".ToUpper(oResManager.GetEnCurrentCulture) Then
                    If mvrItemID.Trim <> String.Empty Then
                        CUtility.SaveLastItemIDUsed(oEntity.Id, mvrItemID, oDocument)
                    Else
                        CUtility.SaveLastItemIDUsed(oEntity.Id, oItemID, oDocument)
                    End If

                Else

                    If mvrItemID.Trim <> String.Empty Then
                        SymbProp.UpadateItemID(oEntity, mvrItemID)
                    End If

                End If
            End If

            ' Balloon choice follows a fixed order: sub-system first, then hose, then envelope,
            ' then the plain balloon.
            SymbProp.ChangeItemIDTextHeight(oEntity.Id, DrgSetting.ItemIDTextSize)

            If SymbProp.IsValidSubSystem(oEntity.Id) Then
                SymbProp.DrawBalloon(oEntity.Id, DrgSetting.SubSystemBalloonType, False)
            ElseIf IsHoseItem = True Then
                SymbProp.DrawBalloon(oEntity.Id, DrgSetting.HoseBalloonType, False)
            Else
                If SymbProp.IsEnvelope(oEntity.Id) Then
                    SymbProp.DrawEnvelopeBalloon(oEntity.Id, DrgSetting.BalloonType)
                Else
                    SymbProp.DrawBalloon(oEntity.Id, DrgSetting.BalloonType, False)
                End If

            End If
        Catch ex As System.Exception

        End Try
    End Sub


End Class
