Option Explicit On

Imports System
Imports System.Collections.Generic
Imports System.Runtime.InteropServices

Imports Microsoft.VisualBasic
Imports System.IO
Imports System.Windows

Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Plx
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.ApplicationServices.Application
Imports System.Linq

Imports TalvaBex
Imports VestLocalization
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Windows
Imports System.Xml.Linq
Imports Autodesk.AutoCAD.GraphicsInterface
Imports OpenMode = Autodesk.AutoCAD.DatabaseServices.OpenMode


Partial Public Class CInsertSymbol

    ''' <summary>
    ''' Manually insert a symbol to current drawing
    ''' </summary>
    ''' <param name="SymbolID"></param>
    ''' <returns></returns>
    Public Function InsertOrificeIntoDrawing(ByRef SymbolID As Autodesk.AutoCAD.DatabaseServices.ObjectId, ByRef strMsg As String) As Boolean
        Dim bAns As Boolean

        Dim ed As Editor = oDocument.Editor

        If Trim(mvarDataLibrary) = "" Then
            strMsg = oResManager.GetString("DataLibraryNameNotBeEmpty")
            Exit Function
        End If

        If Trim(mvarDrawingName) = "" Then
            strMsg = oResManager.GetString("DrawingNameNotBeEmpty")
            Exit Function
        End If

        If Trim(mvarDrawingFolderPath) = "" Then
            strMsg = oResManager.GetString("DrawingFolderNotExist")
            Exit Function
        End If

        mvarDrawingFolderPath = ObjCutility.UnqualifyPath(mvarDrawingFolderPath)

        Dim strFilePath As String
        strFilePath = mvarDrawingFolderPath & "\" & mvarDrawingName

        If ObjCutility.IsFileExist(strFilePath) = False Then
            strMsg = oResManager.GetString("DrawingFileNotExistOrUsingDemoVersion")
            Exit Function
        End If

        Dim mobjSetting As HyDrawCAD2024_Utility.Settings = ObjSettingsutility
        With mobjSetting
            If .DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.Imperial Then
                ScaleFactor = Math.Round(1 / 25.4, 6)
            Else
                ScaleFactor = 1
            End If
        End With

        Dim CurrentDB As Database = oDocument.Database
        Dim blockId As Autodesk.AutoCAD.DatabaseServices.ObjectId
        Dim docLock As DocumentLock = oDocument.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)

        Using docLock
            Using acTrans As Transaction = CurrentDB.TransactionManager.StartTransaction()

                mvarInsertedBlockName = System.Guid.NewGuid().ToString()

                Dim acBlkTable As BlockTable
                acBlkTable = CType(acTrans.GetObject(CurrentDB.BlockTableId, OpenMode.ForRead), BlockTable)

                Using dataDb As Database = New Database(False, True)
                    dataDb.ReadDwgFile(strFilePath, System.IO.FileShare.Read, True, vbNullString)
                    blockId = CurrentDB.Insert(String.Empty, dataDb, True)
                End Using

                Dim acBlkTblRec As BlockTableRecord
                acBlkTblRec = acTrans.GetObject(acBlkTable(BlockTableRecord.ModelSpace), OpenMode.ForWrite, True, True)

                Dim bCancelled As Boolean = False
                Dim ptInsertionPoint As Point3d = Nothing
                Dim GetAngleValue As Double = 0

                Dim GetFlipVertical As Boolean = False
                Dim GetFlipHorrizontal As Boolean = False
                Dim bDragMode As Boolean = False

                Dim oPreview As SymbolPreview

                oPreview = New SymbolPreview(mvarInsertedBlockName, ScaleFactor, True, False, False, False)

                If ComponentType.ToUpperInvariant = "PORT" Then oPreview.IsPortSymnol = True

                If Not oPreview.DoGetPoint(blockId) Then bCancelled = True

                ptInsertionPoint = oPreview.InSertionPoint
                GetAngleValue = oPreview.GetAngle
                GetFlipVertical = oPreview.GetFlipVertical

                GetFlipHorrizontal = If(oPreview.GetFlipHorrizontal = 0, False, True)

                oPreview = Nothing

                ptInsertionPoint = New Point3d(InsertPointX, InsertPointY, 0)
                If bCancelled = False Then
                    Dim acBlkRef As BlockReference
                    acBlkRef = New BlockReference(ptInsertionPoint, blockId)

                    ''Add the block reference to the block table record
                    Dim blkrefObjId As Autodesk.AutoCAD.DatabaseServices.ObjectId
                    blkrefObjId = acBlkTblRec.AppendEntity(acBlkRef)
                    acTrans.AddNewlyCreatedDBObject(acBlkRef, True)

                    acBlkRef.ScaleFactors = New Scale3d(ScaleFactor)

                    Dim oCADBlockTableRecord As BlockTableRecord = acTrans.GetObject(acBlkRef.BlockTableRecord, OpenMode.ForWrite)
                    oCADBlockTableRecord.Name = mvarInsertedBlockName

                    AttribOldLocation = New Dictionary(Of String, Point3d)()
                    IsInsideDict = New Dictionary(Of String, Boolean)
                    AttDefAdded = False
                    Dim oEnt As Entity
                    For Each entId As ObjectId In oCADBlockTableRecord
                        oEnt = acTrans.GetObject(entId, OpenMode.ForRead)

                        If TypeOf (oEnt) Is Autodesk.AutoCAD.DatabaseServices.AttributeDefinition Then
                            AttDefAdded = True
                            Dim xAttDef As Autodesk.AutoCAD.DatabaseServices.AttributeDefinition = CType(oEnt, Autodesk.AutoCAD.DatabaseServices.AttributeDefinition)
                            Dim attRef As AttributeReference = New AttributeReference()
                            attRef.SetAttributeFromBlock(xAttDef, acBlkRef.BlockTransform)
                            If AttrefPosIn(acBlkRef, attRef.Position) Then
                                IsInsideDict.Add(attRef.Tag, True)

                            Else
                                IsInsideDict.Add(attRef.Tag, False)
                            End If

                            AttribOldLocation.Add(attRef.Tag, attRef.Position)
                            Dim AttRefEnt As ObjectId = acBlkRef.AttributeCollection.AppendAttribute(attRef)
                            acTrans.AddNewlyCreatedDBObject(attRef, True)

                        End If
                    Next

                    If AttDefAdded = False Then
                        'Add ItemID Text for Existing Block Element
                        If acBlkTblRec.HasAttributeDefinitions = False Then
                            Dim dItemTextSize As Double
                            With mobjSetting
                                dItemTextSize = .ItemIDTextSize
                            End With

                            AddItemIDTextForExistingSubSystem(acBlkRef, "?", dItemTextSize, False)

                        End If

                    End If

                    acBlkRef.ScaleFactors = New Scale3d(ScaleFactor)
                    oHyDrawData = New HyDrawGenData
                    oCompData = New ComponentData
                    If ComponentType.ToUpperInvariant = "PORT" Then oPortData = New ExternalPortData

                    Dim oGetPropertyName As HyDrawSystem.Properties = Nothing
                    Dim oGetPropertyDesc As HyDrawSystem.Properties = Nothing

                    Dim mvarSymbolProp As New SymbolProperty(oDocument)
                    ' Creating a object for class SymbolProperty for adding properties to symbol.
                    Dim SybTypeID As Integer = oHyDrawData.GetApplicationID(SymbolType)
                    ' SybTypeID represents the symboltype that is added to document
                    Call AddProperties(strMsg, acBlkRef, oGetPropertyDesc, oGetPropertyName, mvarSymbolProp, SybTypeID, HyDrawCAD2024_Utility.Settings.ESymbolSource.Manual, "")
                    'SybTypeID next representing the variable for holding applicationID.

                    ' bFlipStatus represents the variable which checks hether the symbol is flipped or not.
                    Dim bFlipStatus As Boolean = False

                    If ComponentType.ToUpperInvariant <> "PORT" Then
                        AddSolenoidInformation(acBlkRef, bFlipStatus, GetFlipHorrizontal, bDragMode, GetAngleValue, False)
                        CAD2021FlipRotate(GetFlipHorrizontal, GetFlipVertical, GetAngleValue, acTrans, acBlkRef, blkrefObjId)
                    End If

                    Dim bIsPortSymbol As Boolean = False
                    Dim dDisplayPropertyTextSize As Double
                    Dim dDisplayPropertyEndPointXDistance As Double
                    Dim dDisplayPropertyYDistance As Double
                    With mobjSetting
                        dDisplayPropertyTextSize = .DisplayTextSize
                        dDisplayPropertyEndPointXDistance = dDisplayPropertyTextSize * 1.5 + dDisplayPropertyTextSize
                    End With

                    Dim dtSymDispProp As DataTable = Nothing
                    If ComponentType.ToUpperInvariant = "PORT" Then
                        bIsPortSymbol = True
                        dtSymDispProp = oPortData.GetDisplayProperties()
                    Else
                        bIsPortSymbol = False
                        Dim iComponentID As Integer = oCompData.GetCompTypeIDFromCompType(ComponentType, SybTypeID)
                        dtSymDispProp = oCompData.GetComponentDisplayProperties(iComponentID)
                    End If

                    dDisplayPropertyYDistance = 5
                    With mobjSetting
                        If .DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.Imperial Then
                            dDisplayPropertyYDistance = 5 / 25.4
                        End If
                    End With

                    If Not dtSymDispProp Is Nothing Then
                        Dim DispPropCount As Integer
                        For DispPropCount = 0 To dtSymDispProp.Rows.Count - 1
                            Dim bVisible As Boolean = CheckVisiblity(CStr(dtSymDispProp.Rows(DispPropCount).Item(1)), bIsPortSymbol)
                            ' dtSymDispProp.Rows(DispPropCount).Item(1) represents the column databaase with column 1
                            mvarSymbolProp.AddDisplayProperties(acBlkRef.ObjectId, CStr(dtSymDispProp.Rows(DispPropCount).Item(1)),
                                                          SybTypeID, ComponentType, dDisplayPropertyTextSize,
                                                          dDisplayPropertyYDistance, bVisible, "", False, bFlipStatus, False, Nothing)
                        Next

                        mvarSymbolProp.SaveDisplayProperties(acBlkRef, SymbolType, SybTypeID, ComponentType, 1)
                    End If

                    'saving the created block to actual block
                    If Not mobjSetting.AutomaticNumbering Then
                        AssignItemID(acBlkRef, mvarSymbolProp, mobjSetting)
                        AssignAccessoryItemID(acTrans, acBlkRef, mobjSetting, mvarSymbolProp)
                    End If

                    If (IsSubSystem) Then
                        mvarSymbolProp.UpadateSubSystemChildAssemblyID(acBlkRef.ObjectId)
                    End If

                    If (mobjSetting.SolinoidNamingStyle = HyDrawCAD2024_Utility.Settings.EnumSolenoidNamingStyle.JIS) Then
                        ChangeSolinoidLayer("ISO_TEX_DES_EU", True)
                        ChangeSolinoidLayer("ISO_TEX_DES_US", False)
                    Else
                        ChangeSolinoidLayer("ISO_TEX_DES_EU", False)
                        ChangeSolinoidLayer("ISO_TEX_DES_US", True)
                    End If

                    SymbolID = acBlkRef.ObjectId

                    mobjSetting = Nothing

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

                acTrans.Commit()
                bAns = True

            End Using
        End Using
        Return bAns
    End Function

    ''' <summary>
    ''' Generate a log message for Handle Mapping log file
    ''' </summary>
    ''' <param name="str"></param>
    ''' <remarks></remarks>
    Public Shared Sub Log(ByVal str As String)
        Try
            Dim sPath As String = "C:\Fabrikam\MappedHandle.txt"
            Using sw As StreamWriter = New StreamWriter(sPath, True)
                sw.WriteLine(Now & ":" & "Handle " & str + vbCrLf)
                sw.Close()
            End Using
        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Update the balloon for the blocks if it has the same SymbolID (setup for future feature)
    ''' </summary>
    ''' <param name="trans"></param>
    ''' <param name="oInsertedBlkRef"></param>
    ''' <param name="EntitiesIDColl"></param>
    ''' <remarks></remarks>
    Private Sub UpdateBalloonForChild(ByVal trans As Transaction,
                                      ByVal oInsertedBlkRef As BlockReference,
                                      ByVal EntitiesIDColl As Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection)

        Dim oNewEntity As Entity
        Dim oNewBlk As BlockTableRecord
        oNewBlk = trans.GetObject(oInsertedBlkRef.BlockTableRecord, OpenMode.ForWrite)

        Dim eachEnt As ObjectId

        For Each eachEnt In oNewBlk
            oNewEntity = trans.GetObject(eachEnt, OpenMode.ForRead)
            If TypeOf oNewEntity Is BlockReference Then

                Dim oNewInsertedBlkRef As BlockReference
                oNewInsertedBlkRef = oNewEntity

            Else

                Dim oResBuff As ResultBuffer = oNewEntity.GetXDataForApplication("HyDrawBalloon")
                If Not oResBuff Is Nothing Then
                    Dim buff As ResultBufferEnumerator
                    buff = oResBuff.GetEnumerator

                    While buff.MoveNext
                        Dim oTypedValue As TypedValue = buff.Current
                        Try
                            If oTypedValue.TypeCode = 1004 Then
                                Dim XDataStr As String = ByteArrayToStr(oTypedValue.Value)
                                Dim oBalloonXML As XDocument = XDocument.Parse(XDataStr)
                                Dim SymbolID As String = oBalloonXML.Descendants("SymbolID").ElementAtOrDefault(0).Value
                                Dim _Tag As String = oBalloonXML.Descendants("Tag").ElementAtOrDefault(0).Value
                            End If
                        Catch ex As System.Exception
                        End Try
                    End While

                End If

            End If

        Next

        For Each eachEnt In oNewBlk
            oNewEntity = trans.GetObject(eachEnt, OpenMode.ForRead)
            Dim oResBuff As ResultBuffer = oNewEntity.GetXDataForApplication("HyDrawBalloon")
            If Not oResBuff Is Nothing Then
                Dim buff As ResultBufferEnumerator
                buff = oResBuff.GetEnumerator
                While buff.MoveNext
                    Dim oTypedValue As TypedValue = buff.Current
                    Try
                        If oTypedValue.TypeCode = 1004 Then
                            Dim XDataStr As String = ByteArrayToStr(oTypedValue.Value)
                            Dim oBalloonXML As XDocument = XDocument.Parse(XDataStr)
                            Dim SymbolID As String = oBalloonXML.Descendants("SymbolID").ElementAtOrDefault(0).Value
                            Dim _Tag As String = oBalloonXML.Descendants("Tag").ElementAtOrDefault(0).Value

                        End If
                    Catch ex As System.Exception
                    End Try
                End While
            End If
        Next

    End Sub

    ''' <summary>
    ''' Check is item is already exists
    ''' </summary>
    ''' <param name="doc"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsItemAlreadyExists(ByVal doc As Document) As Boolean
        If Autodesk.AutoCAD.Internal.AcAeUtilities.IsInBlockEditor() = False Then Return True

        Dim bAns As Boolean = False
        Using trans As Transaction = doc.TransactionManager.StartTransaction
            Try
                Dim blockTbl As BlockTable = trans.GetObject(doc.Database.BlockTableId, OpenMode.ForRead)
                Dim blockTblRec As BlockTableRecord = trans.GetObject(blockTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)

                For Each objID As ObjectId In blockTblRec
                    Dim obj As Entity
                    obj = CType(trans.GetObject(objID, OpenMode.ForRead), Entity)
                    If TypeOf obj Is AttributeDefinition Then
                        Dim attDef As AttributeDefinition = obj
                        If attDef.Tag.ToUpperInvariant = ItemIDTag Then
                            bAns = True
                            Exit For
                        End If
                    End If
                Next
                trans.Commit()
            Catch ex As System.Exception
                trans.Abort()
            End Try
        End Using

        Return bAns
    End Function

    ''' <summary>
    ''' Check the attribute that has exist in the object
    ''' </summary>
    ''' <param name="acTrans"></param>
    ''' <param name="oInsertedBlkRef"></param>
    ''' <param name="PropInternalName"></param>
    ''' <returns></returns>
    Private Function CheckIfAttributeReferenceExist(ByVal acTrans As Transaction,
                                                    ByVal oInsertedBlkRef As BlockReference,
                                                    ByVal PropInternalName As String) As Boolean
        Dim oAttrRefExist As Boolean = False

        Dim attColl As AttributeCollection = oInsertedBlkRef.AttributeCollection
        For Each attId As ObjectId In attColl
            Dim attRef As AttributeReference = acTrans.GetObject(attId, OpenMode.ForRead)
            If (attRef.Tag.ToUpperInvariant = PropInternalName.ToUpperInvariant) And (attRef.Tag.ToUpperInvariant <> ItemIDTag.ToUpperInvariant) Then
                ' attRef.Tag.ToUpperInvariant = PropInternalName.ToUpperInvariant represents the tag present in the text
                ' attRef.tag represents the tag of the attribute
                ' Propinternalname represents the name of the properties with internal name
                oAttrRefExist = True
                Exit For
            End If
        Next

        Return oAttrRefExist
    End Function

End Class
