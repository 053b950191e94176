Imports TalvaBex
Imports HyDrawCAD2024_Utility
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports acApp = Autodesk.AutoCAD.ApplicationServices.Application

Partial Public Class SymbolProperty

#Region "Constants"

    'Add called values as constants

#End Region

#Region "Variables"

#End Region

#Region "Properties that write data as XML for serializing over datalink"
#Region "AddXDataToEntity"
    ''' <summary>
    ''' Registers AppName in the drawing first and only then sets the entity's extended data,
    ''' because AutoCAD rejects extended data whose application name is not yet registered. Any
    ''' exception from either step is passed on to the caller, so a failed write is not mistaken
    ''' for a successful one. The entity must already be open for write within oTrans.
    ''' </summary>
    Friend Shared Sub AddXDataToEntity(acDocument As Document, oTrans As Transaction, selEnt As Entity, BufferIn As ResultBuffer, AppName As String)
        Try
            RegisterXDataApp(acDocument, oTrans, AppName)

            selEnt.XData = BufferIn

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Adds AppName to the registered-application table when it is missing and does nothing
    ''' when it already exists, so repeated calls are harmless. The table is opened through
    ''' ObjectId.GetObject, which uses the database's top transaction, so a transaction must be
    ''' active when this is called.
    ''' </summary>
    Friend Shared Sub RegisterXDataApp(acDocument As Document, oTrans As Transaction, AppName As String)
        Dim acRegAppTbl As RegAppTable
        acRegAppTbl = acDocument.Database.RegAppTableId.GetObject(OpenMode.ForWrite)

        If (Not acRegAppTbl.Has(AppName)) Then
            Dim acRegAppTblRec As RegAppTableRecord
            acRegAppTblRec = New RegAppTableRecord
            acRegAppTblRec.Name = AppName
            acRegAppTbl.Add(acRegAppTblRec)
            ' Hands the new record to the caller's transaction so it is committed or rolled
            ' back together with the caller's other changes.
            oTrans.AddNewlyCreatedDBObject(acRegAppTblRec, True)
        End If
    End Sub

#End Region
#Region " Accessories"

    ''' <summary>
    ''' Builds an Accessories XML fragment by string concatenation: one Accessory element per
    ''' accessory with its attributes, a ModelData block of Property elements, and the
    ''' linked-data XML when present. For example, two accessories with three model properties
    ''' each give two Accessory elements holding three Property elements each. When no
    ''' ComponentData is passed, a temporary one is created for the component-code lookups and
    ''' disposed at the end; a caller-supplied one is left open.
    ''' </summary>
    Public Function GetAccessoriesString(oAccess As HyDrawSystem.Accessories, Optional ByVal oCompData As ComponentData = Nothing) As String

        '//* Load the HyDraw Engineered Settings on the first usage
        If ObjSettingsutility Is Nothing Then ObjSettingsutility = CUtility.ReadData(oDocument)
        Dim ObjHydrawSetting As HyDrawCAD2024_Utility.Settings = ObjSettingsutility
        If ObjhyDrawUnits Is Nothing Then ObjhyDrawUnits = New HyDrawCAD2024_Utility.HyDrawUnits(oDocument, False)
        Dim strPMUnitName As String = String.Empty
        Dim strAlternateUnitName As String = String.Empty
        Dim strXMLString As String = String.Empty
        Dim CompDataCreated As Boolean = False
        If oCompData Is Nothing Then
            CompDataCreated = True
            oCompData = New TalvaBex.ComponentData
        End If

        strXMLString = "<Accessories>"

        For Each OneAccessory As HyDrawSystem.Accessory In oAccess
            strXMLString = strXMLString & "<Accessory Comptype = " & Chr(34) & ReplaceSpecialCharatersInXmlString(OneAccessory.ComponentType) & Chr(34)
            strXMLString = strXMLString & " Application = " & Chr(34) & OneAccessory.Application & Chr(34)
            strXMLString = strXMLString & " ItemID = " & Chr(34) & OneAccessory.ItemID.Value & Chr(34)
            strXMLString = strXMLString & " NameID = " & Chr(34) & OneAccessory.NameID & Chr(34)
            ' The component code is looked up from the component type for every accessory,
            ' which is why a ComponentData is needed even when the caller supplies none.
            strXMLString = strXMLString & " ComponentCode = " & Chr(34) & ReplaceSpecialCharatersInXmlString(oCompData.GetComponentCodeFromComponentType(OneAccessory.ComponentType)) & Chr(34)
            strXMLString = strXMLString & ">"

            strXMLString = strXMLString & "<ModelData>"
            'Model
            For i = 0 To OneAccessory.ModelData.Count - 1
                ' Both unit names are cleared for each property before the unit lookups below
                ' fill them for this property.
                strPMUnitName = String.Empty
                strAlternateUnitName = String.Empty
                strXMLString = strXMLString & "<Property"
                strXMLString = strXMLString & " InternalName = " & Chr(34) & ReplaceSpecialCharatersInXmlString(OneAccessory.ModelData(i).InternalName) & Chr(34)
                strXMLString = strXMLString & " DisplayName = " & Chr(34) & ReplaceSpecialCharatersInXmlString(OneAccessory.ModelData(i).Name) & Chr(34)
                ' The Value attribute is left out entirely when the value is Nothing, so a
                ' reader must treat a missing Value as no value.
                If Not (OneAccessory.ModelData(i).Value Is Nothing) Then strXMLString = strXMLString & " Value = " & Chr(34) & ReplaceSpecialCharatersInXmlString(OneAccessory.ModelData(i).Value) & Chr(34)
                strXMLString = strXMLString & " DisplayInDrawing = " & Chr(34) & OneAccessory.ModelData(i).Displayable & Chr(34)
                strXMLString = strXMLString & " SortKey = " & Chr(34) & OneAccessory.ModelData(i).SortKey & Chr(34)
                strXMLString = strXMLString & " UnitCategory = " & Chr(34) & OneAccessory.ModelData(i).UnitCategory & Chr(34)
                ' Primary and alternate units come from the same lookup, chosen by True for
                ' primary and False for alternate. Each is followed by its matching internal
                ' name.
                strXMLString = strXMLString & " PrimaryUnit = " & Chr(34) & GetUnitForInsertSymbol(OneAccessory.ModelData(i).UnitCategory, strPMUnitName, True, ObjHydrawSetting, ObjhyDrawUnits) & Chr(34)
                strXMLString = strXMLString & " PmUnitInternalName = " & Chr(34) & strPMUnitName & Chr(34)
                strXMLString = strXMLString & " AlternateUnit = " & Chr(34) & GetUnitForInsertSymbol(OneAccessory.ModelData(i).UnitCategory, strAlternateUnitName, False, ObjHydrawSetting, ObjhyDrawUnits) & Chr(34)
                strXMLString = strXMLString & " AltUnitInternalName = " & Chr(34) & strAlternateUnitName & Chr(34)
                ' The data type is written as its integer value through CInt, not as a name.
                strXMLString = strXMLString & " DataType = " & Chr(34) & CInt(OneAccessory.ModelData(i).Datatype) & Chr(34)
                strXMLString = strXMLString & "></Property>"
            Next

            strXMLString = strXMLString & "</ModelData>"

            'Link.
            If Not (OneAccessory.LinkedData Is Nothing) Then strXMLString = strXMLString & GetLinkedDataXML(OneAccessory.LinkedData)

            ' Linked-data XML, when present, sits inside the Accessory element after ModelData
            ' and before this closing tag.
            strXMLString = strXMLString & "</Accessory>"

        Next
        ' Only a ComponentData created at the start of this call is disposed.
        If Not (oCompData Is Nothing) And CompDataCreated Then oCompData.Dispose()

        strXMLString = strXMLString & "</Accessories>"
        Return strXMLString
    End Function

#End Region

#Region "Property"

    ''' <summary>
    ''' Writes every property as a Property element inside an element named by oNodeName, so one
    ''' routine serves several node names. For example, "ModelData" with two properties yields
    ''' &lt;ModelData&gt;, two Property elements, then &lt;/ModelData&gt;. Unlike
    ''' GetAccessoriesString it uses the settings passed in rather than the cached field.
    ''' Properties are read by index from 0 to PropertyCount minus 1, so an empty collection
    ''' gives only the opening and closing tags.
    ''' </summary>
    Public Function GetPropertyString(oCompData As HyDrawSystem.Properties, oNodeName As String, oHydrawSetting As Settings) As String
        Dim strPMUnitName As String = String.Empty
        Dim strAlternateUnitName As String = String.Empty
        Dim strXMLString As String = String.Empty
        If ObjhyDrawUnits Is Nothing Then ObjhyDrawUnits = New HyDrawCAD2024_Utility.HyDrawUnits(oDocument, False)
        strXMLString = strXMLString & "<" & oNodeName & ">"
        Dim oProperty As HyDrawSystem.PropertySpec

        For i = 0 To oCompData.PropertyCount - 1
            oProperty = oCompData(i)
            strXMLString = strXMLString & "<Property"
            strXMLString = strXMLString & " InternalName = " & Chr(34) & ReplaceSpecialCharatersInXmlString(oProperty.InternalName) & Chr(34)
            strXMLString = strXMLString & " DisplayName = " & Chr(34) & ReplaceSpecialCharatersInXmlString(oProperty.Name) & Chr(34)
            strXMLString = strXMLString & " Value = " & Chr(34) & ReplaceSpecialCharatersInXmlString(oProperty.Value) & Chr(34)
            strXMLString = strXMLString & " DisplayInDrawing = " & Chr(34) & oProperty.Displayable & Chr(34)
            strXMLString = strXMLString & " SortKey = " & Chr(34) & oProperty.SortKey & Chr(34)
            strXMLString = strXMLString & " UnitCategory = " & Chr(34) & oProperty.UnitCategory & Chr(34)
            strXMLString = strXMLString & " PrimaryUnit = " & Chr(34) & GetUnitForInsertSymbol(oProperty.UnitCategory, strPMUnitName, True, oHydrawSetting, ObjhyDrawUnits) & Chr(34)
            strXMLString = strXMLString & " PmUnitInternalName = " & Chr(34) & strPMUnitName & Chr(34)
            strXMLString = strXMLString & " AlternateUnit = " & Chr(34) & GetUnitForInsertSymbol(oProperty.UnitCategory, strAlternateUnitName, False, oHydrawSetting, ObjhyDrawUnits) & Chr(34)
            strXMLString = strXMLString & " AltUnitInternalName = " & Chr(34) & strAlternateUnitName & Chr(34)
            strXMLString = strXMLString & " DataType = " & Chr(34) & CInt(oProperty.Datatype) & Chr(34)
            strXMLString = strXMLString & "></Property>"
        Next
        strXMLString = strXMLString & "</" & oNodeName & ">"

        Return strXMLString
    End Function

#End Region

#Region "Get and Set other data"

    'Read the orifices from the block reference
    Private Function ReadOrifices(blkRef As BlockReference, acTrans As Transaction) As HyDrawSystem.Orifices
        ' Receives one entry per nested orifice block found in the symbol's definition.
        Dim oOrifices As New HyDrawSystem.Orifices

        Dim blkTableRecord As BlockTableRecord
        ' The nested entities live in the definition of the outer reference, so the search
        ' walks that record rather than the reference itself.
        blkTableRecord = acTrans.GetObject(blkRef.BlockTableRecord, OpenMode.ForRead)
        Dim blkEnum As BlockTableRecordEnumerator = blkTableRecord.GetEnumerator

        Dim ent As DBObject
        While blkEnum.MoveNext

            ent = acTrans.GetObject(blkEnum.Current, OpenMode.ForRead)
            If TypeOf (ent) Is BlockReference Then
                Dim InnerBref As BlockReference = ent

                Dim strBlkname = InnerBref.Name
                ' A dynamic block reference can point to an anonymous definition, so the name
                ' of its dynamic definition is used for the comparison instead.
                If InnerBref.IsDynamicBlock = True Then
                    Dim oDynamicBlockTableRecord As BlockTableRecord = acTrans.GetObject(InnerBref.DynamicBlockTableRecord, OpenMode.ForRead)
                    strBlkname = oDynamicBlockTableRecord.Name
                End If

                If strBlkname.ToUpperInvariant = OrificeBlockName Then
                    Dim oOrifice As New HyDrawSystem.Orifice

                    Dim dynBlockPropBRef As DynamicBlockReferencePropertyCollection = InnerBref.DynamicBlockReferencePropertyCollection
                    For Each oBRefProperty As DynamicBlockReferenceProperty In dynBlockPropBRef
                        ' The OrificeState value is stored as "Orifice" or "Plugged" when it
                        ' is one of those, and as "Open" for any other value. A block without
                        ' this property keeps the orifice's default OrificeType.
                        If oBRefProperty.PropertyName = "OrificeState" Then
                            If oBRefProperty.Value = "Orifice" Then
                                oOrifice.OrificeType = "Orifice"
                            ElseIf oBRefProperty.Value = "Plugged" Then
                                oOrifice.OrificeType = "Plugged"
                            Else
                                oOrifice.OrificeType = "Open"
                            End If
                        End If

                    Next

                    Dim tmpColl As Collection = New Collection

                    ' Attribute tags are compared in upper case: SIZE fills OrificeValue, ID
                    ' fills OrificeID, and other tags are ignored.
                    Dim AttColl As AttributeCollection = InnerBref.AttributeCollection
                    For Each attID As ObjectId In AttColl
                        Dim RefAtt As AttributeReference = acTrans.GetObject(attID, OpenMode.ForRead)
                        If RefAtt.Tag.ToUpperInvariant = "SIZE" Then
                            oOrifice.OrificeValue = RefAtt.TextString
                        ElseIf RefAtt.Tag.ToUpperInvariant = "ID" Then
                            oOrifice.OrificeID = RefAtt.TextString
                        End If
                    Next
                    ' Handles are stored as the decimal text of their numeric value, linking
                    ' each orifice both to its own nested block and to the outer symbol; a
                    ' handle value of 42 gives "42".
                    oOrifice.OrificeShapeNameID = InnerBref.Handle.Value.ToString
                    oOrifice.OrificeShapeParentNameID = blkRef.Handle.Value.ToString

                    oOrifices.Add(oOrifice)

                End If
            End If
        End While
        ' When no orifices are found the result is Nothing rather than an empty collection, so
        ' callers must check for Nothing.
        If oOrifices.Count > 0 Then
            Return oOrifices
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Looks up the model code's ID once, then reads linked documents and linked geometries for
    ''' that ID from two data sources and returns both in one LinkedData. Each data object is
    ''' disposed right after its query; the ID is kept in a local so the second query can still
    ''' use it. When a query returns Nothing or no rows, the matching collection on the result
    ''' is left unset.
    ''' </summary>
    Public Function GetDataLinkedToModel(ModelCode As String) As HyDrawSystem.LinkedData
        Dim ComponentData As TalvaBex.ComponentData = New TalvaBex.ComponentData()
        Dim oLinkData As New HyDrawSystem.LinkedData
        Dim ModelCodeID As Integer = ComponentData.getModelCodeIDbyModelCode(ModelCode)
        Dim dt As DataTable = ComponentData.GetLinkDocs(ModelCodeID)
        If Not ComponentData Is Nothing Then
            ComponentData.Dispose()
            ComponentData = Nothing
        End If
        If Not dt Is Nothing Then
            If (dt.Rows.Count > 0) Then
                Dim arrDoc As HyDrawSystem.LinkedDocuments = New HyDrawSystem.LinkedDocuments
                For index As Integer = 0 To dt.Rows.Count - 1
                    Dim doc As HyDrawSystem.LinkedDocument = New HyDrawSystem.LinkedDocument
                    ' Columns are read by position: 1 file name, 2 description, 3 folder, 4
                    ' root, 5 absolute flag; column 0 is not read. Each value is cast directly
                    ' to its target type.
                    doc.FileName = dt.Rows(index)(1)
                    doc.Description = dt.Rows(index)(2)
                    Dim sFolderPath As String = dt.Rows(index)(3)
                    Dim sRootPath As String = dt.Rows(index)(4)
                    Dim bIsabsolutePath As Boolean = dt.Rows(index)(5)
                    ' Root and folder are joined with a separator that is added only when the
                    ' folder does not already start with one: a backslash when the flag is
                    ' False, a forward slash when it is True. For example, root "D:\Docs" with
                    ' folder "Pumps" gives "D:\Docs\Pumps", and folder "\Pumps" gives the same
                    ' without a doubled backslash.
                    If Not bIsabsolutePath Then
                        If Not sFolderPath.StartsWith("\") Then
                            doc.FolderPath = sRootPath + "\" + sFolderPath
                        Else
                            doc.FolderPath = sRootPath + sFolderPath
                        End If
                    Else
                        If Not sFolderPath.StartsWith("/") Then
                            doc.FolderPath = sRootPath + "/" + sFolderPath
                        Else
                            doc.FolderPath = sRootPath + sFolderPath
                        End If
                    End If

                    arrDoc.Add(doc)
                    ' The same collection is assigned on every pass, so LinkedDocuments ends
                    ' up set only when at least one row exists.
                    oLinkData.LinkedDocuments = arrDoc
                Next
            End If
        End If

        'Read geo object data
        Dim geometryData As TalvaBex.GeometryData = New TalvaBex.GeometryData()
        ' Geometry rows use the same column layout as document rows and are processed the same
        ' way, into LinkedGeometries.
        dt = geometryData.GetLinkDataByModelCodeID(ModelCodeID)
        If Not geometryData Is Nothing Then
            geometryData.Dispose()
            geometryData = Nothing
        End If

        If Not dt Is Nothing Then
            If (dt.Rows.Count > 0) Then
                Dim arrGeo As HyDrawSystem.LinkedDocuments = New HyDrawSystem.LinkedDocuments
                For index As Integer = 0 To dt.Rows.Count - 1
                    Dim doc As HyDrawSystem.LinkedDocument = New HyDrawSystem.LinkedDocument
                    doc.FileName = dt.Rows(index)(1)
                    doc.Description = dt.Rows(index)(2)
                    Dim sFolderPath As String = dt.Rows(index)(3)
                    Dim sRootPath As String = dt.Rows(index)(4)
                    Dim bIsabsolutePath As Boolean = dt.Rows(index)(5)
                    If Not bIsabsolutePath Then
                        If Not sFolderPath.StartsWith("\") Then
                            doc.FolderPath = sRootPath + "\" + sFolderPath
                        Else
                            doc.FolderPath = sRootPath + sFolderPath
                        End If
                    Else
                        If Not sFolderPath.StartsWith("/") Then
                            doc.FolderPath = sRootPath + "/" + sFolderPath
                        Else
                            doc.FolderPath = sRootPath + sFolderPath
                        End If
                    End If

                    arrGeo.Add(doc)
                    oLinkData.LinkedGeometries = arrGeo
                Next
            End If
        End If
        Return oLinkData
    End Function

    ''' <summary>
    ''' Finds the balloon whose extended data ties it to the symbol and returns its shape. For a
    ''' child symbol, the search walks the definition of the first reference to the block that
    ''' owns the symbol; otherwise it walks every entity in model space. Ownership is tested
    ''' with the symbol's handle as decimal text. The starting value 100 means nothing was found
    ''' and maps to None, as does any code outside 0 to 5.
    ''' </summary>
    Public Function GetRotatedBalloonType(ByVal SymbolID As Autodesk.AutoCAD.DatabaseServices.ObjectId, Optional ByVal IsChild As Boolean = False, Optional ByVal AccessoryBalloon As Boolean = False) As Settings.EnumBalloonType
        'Gets balloons from the child symbol as well
        Dim balloonType As Integer = 100

        ' The transaction only reads. It is committed once the search ends and aborted if any
        ' step throws, in which case the code found before the error is kept.
        Using trans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
            Try
                Dim btr As BlockTableRecordEnumerator
                If IsChild = True Then
                    Dim sym As Entity = DirectCast(trans.GetObject(SymbolID, OpenMode.ForRead),
                        Entity)
                    Dim btr1 As BlockTableRecord = DirectCast(trans.GetObject(sym.OwnerId, OpenMode.ForRead),
                        BlockTableRecord)
                    ' GetBlockReferenceIds(True, False) returns direct references only and the
                    ' first is taken. An owning block with no references makes Item(0) throw,
                    ' and the catch below leaves the result as None.
                    Dim objColBRefIds As ObjectIdCollection = btr1.GetBlockReferenceIds(True, False)
                    Dim oBRef As BlockReference = CType(trans.GetObject(objColBRefIds.Item(0), OpenMode.ForRead), BlockReference)
                    Dim oBTR As BlockTableRecord = trans.GetObject(oBRef.BlockTableRecord, OpenMode.ForRead)
                    btr = oBTR.GetEnumerator
                Else
                    Dim acBlkTbl As BlockTable
                    acBlkTbl = trans.GetObject(acDocument.Database.BlockTableId, OpenMode.ForRead)
                    Dim acBlkTblRec As BlockTableRecord
                    acBlkTblRec = trans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)
                    btr = acBlkTblRec.GetEnumerator
                End If
                While btr.MoveNext
                    Dim entity As Entity = trans.GetObject(btr.Current, OpenMode.ForRead)
                    Dim xRecord As ResultBuffer = entity.GetXDataForApplication(BalloonXdataAppName)

                    ' An ITEM# match is a direct balloon and an AccessoryID0 match is an
                    ' accessory balloon. With AccessoryBalloon False the search stops at the
                    ' first direct match, overwriting any accessory match seen before it; with
                    ' True it stops at the first accessory match. Example: an accessory
                    ' balloon of code 2 followed by a direct balloon of code 1 gives 1 when
                    ' False and 2 when True.
                    If isBalloonBelongsToRotatedSymbol(CStr(SymbolID.Handle.Value), strItemIDTag, xRecord) = True Then
                        balloonType = GetBalloonTypeFromXData(xRecord)
                        If AccessoryBalloon = False Then Exit While 'in case of accessory look for next balloon record
                    ElseIf isBalloonBelongsToRotatedSymbol(CStr(SymbolID.Handle.Value), "AccessoryID0", xRecord) = True Then
                        'If accessory is changed for the symbol, balloon text is not updated for children.
                        balloonType = GetBalloonTypeFromXData(xRecord)
                        If AccessoryBalloon = True Then Exit While 'in case of accessory look for next balloon record
                    End If
                End While
                trans.Commit()
            Catch ex As Exception
                trans.Abort()
            End Try
        End Using

        Select Case balloonType
            Case 0
                Return Settings.EnumBalloonType.kNone

            Case 1
                Return Settings.EnumBalloonType.kCircle
            Case 2
                Return Settings.EnumBalloonType.kOval

            Case 3
                Return Settings.EnumBalloonType.kRectangle
            Case 4
                Return Settings.EnumBalloonType.kRoundedRectangle
            Case 5
                Return Settings.EnumBalloonType.kHexagon
            Case Else

                Return Settings.EnumBalloonType.kNone
        End Select

    End Function


    ''' <summary>
    ''' Applies the same matching and priority rules as GetRotatedBalloonType, but tests
    ''' ownership against the symbol's Handle object. In the non-child case it scans only
    ''' entities that carry balloon extended data, not all of model space. A child symbol whose
    ''' owning block has no references returns None at once; returning from inside the Using
    ''' disposes the read-only transaction without a commit.
    ''' </summary>
    Public Function GetBalloonType(ByVal SymbolID As Autodesk.AutoCAD.DatabaseServices.ObjectId, Optional ByVal IsChild As Boolean = False, Optional ByVal AccessoryBalloon As Boolean = False) As Settings.EnumBalloonType
        'If accessory is changed for the symbol, balloon text is not updated for children.
        'Gets balloons from the child symbol as well
        Dim balloonType As Integer = 100

        Using trans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
            Try
                If IsChild = True Then
                    Dim btr As BlockTableRecordEnumerator
                    Dim sym As Entity = DirectCast(trans.GetObject(SymbolID, OpenMode.ForRead),
                        Entity)
                    Dim btr1 As BlockTableRecord = DirectCast(trans.GetObject(sym.OwnerId, OpenMode.ForRead),
                        BlockTableRecord)
                    Dim objColBRefIds As ObjectIdCollection = btr1.GetBlockReferenceIds(True, False)

                    'Exit the function if no block reference id collection stored by key
                    If objColBRefIds.Count = 0 Then Return Settings.EnumBalloonType.kNone

                    Dim oBRef As BlockReference = CType(trans.GetObject(objColBRefIds.Item(0), OpenMode.ForRead), BlockReference)
                    Dim oBTR As BlockTableRecord = trans.GetObject(oBRef.BlockTableRecord, OpenMode.ForRead)
                    btr = oBTR.GetEnumerator
                    While btr.MoveNext
                        Dim entity As Entity = trans.GetObject(btr.Current, OpenMode.ForRead)
                        Dim xRecord As ResultBuffer = entity.GetXDataForApplication(BalloonXdataAppName)

                        If isBalloonBelongsToSymbol(SymbolID.Handle, strItemIDTag, xRecord) = True Then
                            balloonType = GetBalloonTypeFromXData(xRecord)
                            If AccessoryBalloon = False Then Exit While 'in case of accessory look for next balloon record
                        ElseIf isBalloonBelongsToSymbol(SymbolID.Handle, "AccessoryID0", xRecord) = True Then
                            'If accessory is changed for the symbol, balloon text is not updated for children.
                            balloonType = GetBalloonTypeFromXData(xRecord)
                            If AccessoryBalloon = True Then Exit While 'in case of accessory look for next balloon record
                        End If
                    End While
                Else
                    'Instead of getting all objects loop only CAD items which have xData
                    Dim ftyps(0) As TypedValue
                    ' Filtering on the registered application name makes SelectAll return only
                    ' entities that have extended data under the balloon name.
                    ftyps.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, BalloonXdataAppName), 0)
                    Dim filter As New SelectionFilter(ftyps)
                    Dim res As PromptSelectionResult = acDocument.Editor.SelectAll(filter)
                    Dim selSet As SelectionSet = res.Value
                    Dim selObjectsId() As ObjectId
                    If res.Status = PromptStatus.OK Then
                        selSet = res.Value
                    End If

                    ' When the selection does not succeed there is no set to walk, the loop is
                    ' skipped, and the result stays None.
                    If Not IsNothing(selSet) Then
                        selObjectsId = selSet.GetObjectIds
                        For Each id As ObjectId In selObjectsId
                            Dim entity As Entity = trans.GetObject(id, OpenMode.ForRead)
                            Dim xRecord As ResultBuffer = entity.GetXDataForApplication(BalloonXdataAppName)

                            If isBalloonBelongsToSymbol(SymbolID.Handle, strItemIDTag, xRecord) = True Then
                                balloonType = GetBalloonTypeFromXData(xRecord)
                                If AccessoryBalloon = False Then Exit For 'in case of accessory look for next balloon record
                            ElseIf isBalloonBelongsToSymbol(SymbolID.Handle, "AccessoryID0", xRecord) = True Then
                                'If accessory is changed for the symbol, balloon text is not updated for children.
                                balloonType = GetBalloonTypeFromXData(xRecord)
                                If AccessoryBalloon = True Then Exit For 'in case of accessory look for next balloon record
                            End If
                        Next
                    End If
                End If
                trans.Commit()
            Catch ex As Exception
                trans.Abort()
            End Try
        End Using

        Select Case balloonType
            Case 0
                Return Settings.EnumBalloonType.kNone

            Case 1
                Return Settings.EnumBalloonType.kCircle
            Case 2
                Return Settings.EnumBalloonType.kOval

            Case 3
                Return Settings.EnumBalloonType.kRectangle
            Case 4
                Return Settings.EnumBalloonType.kRoundedRectangle
            Case 5
                Return Settings.EnumBalloonType.kHexagon
            Case Else

                Return Settings.EnumBalloonType.kNone
        End Select

    End Function


    'Property to get the balloontype value
    ''' <summary>
    ''' Gets the Balloon type name from the linked balloon for a PI symbol
    ''' </summary>
    ''' <param name="SymbolID">ID of the symbol to get the balloon</param>
    Public Function GetBalloonTypeName(ByVal SymbolID As Autodesk.AutoCAD.DatabaseServices.ObjectId) As String

        ' Two markers are kept, balloonType for a direct balloon and balloonTypeAcc for an
        ' accessory balloon; both stay 100 until a match is found.
        Dim balloonType As Integer = 100
        Dim balloonTypeAcc As Integer = 100
        Using trans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
            Try
                Dim objs() As Autodesk.AutoCAD.DatabaseServices.ObjectId
                Dim ftyps(0) As TypedValue
                ftyps.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, BalloonXdataAppName), 0)
                Dim filter As New SelectionFilter(ftyps)
                Dim res As PromptSelectionResult = acDocument.Editor.SelectAll(filter)
                Dim selSet As SelectionSet = res.Value
                If res.Status = PromptStatus.OK Then
                    selSet = res.Value
                End If

                If Not IsNothing(selSet) Then
                    objs = selSet.GetObjectIds
                    For Each id As ObjectId In objs
                        Dim entity As Entity = trans.GetObject(id, OpenMode.ForRead)
                        Dim xRecord As ResultBuffer = entity.GetXDataForApplication(BalloonXdataAppName)

                        ' A direct match ends the search at once. Accessory matches keep being
                        ' recorded, so the last one seen becomes the fallback.
                        If isBalloonBelongsToSymbol(SymbolID.Handle, strItemIDTag, xRecord) = True Then
                            balloonType = GetBalloonTypeFromXData(xRecord)
                            Exit For
                        ElseIf isBalloonBelongsToSymbol(SymbolID.Handle, "AccessoryID0", xRecord) = True Then
                            'If accessory is changed for the symbol, balloon text is not updated for children.
                            balloonTypeAcc = GetBalloonTypeFromXData(xRecord)
                        End If
                    Next
                End If
                trans.Commit()
            Catch ex As Exception
                trans.Abort()
            End Try
        End Using

        ' The accessory balloon's code is used only when no direct balloon was found. For
        ' example, no direct match and an accessory balloon of code 3 give 3, whose name is
        ' then looked up.
        If balloonType = 100 And balloonTypeAcc <> 100 Then
            balloonType = balloonTypeAcc
        End If

        ' With no balloon of either kind the code becomes 0, which GetBalloonTypeString turns
        ' into the None text.
        If balloonType = 100 Then balloonType = 0

        Return GetBalloonTypeString(balloonType)
    End Function

    ''' <summary>
    ''' Turns a balloon code into display text from the resource manager. Code 0, and any code
    ''' that equals no listed enum member, gives the "None" text; other codes are compared
    ''' against the integer values of the enum members.
    ''' </summary>
    Private Function GetBalloonTypeString(ByVal BalloonType As Integer) As String
        Select Case BalloonType
            Case 0
                Return GetResmanagerObject.GetString("None")
            Case Settings.EnumBalloonType.kCircle
                Return GetResmanagerObject.GetString("Circle")
            Case Settings.EnumBalloonType.kHexagon
                Return GetResmanagerObject.GetString("Hexagon")
            Case Settings.EnumBalloonType.kOval
                Return GetResmanagerObject.GetString("Oval")
            Case Settings.EnumBalloonType.kRectangle
                Return GetResmanagerObject.GetString("Rectangle")
            Case Settings.EnumBalloonType.kRoundedRectangle
                Return GetResmanagerObject.GetString("RoundedRectangle")
            Case Else
                Return GetResmanagerObject.GetString("None")
        End Select
    End Function

#End Region

#End Region

End Class
