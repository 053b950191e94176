Option Explicit On


Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Colors

Imports VestLang
Imports System.Xml

Imports HySettings = CalvaTec.AppSettings


Imports HyDrawCAD_CommonFunction.MainModule
Imports HyDrawCAD_CommonFunction.CommonFunction
Imports HyDrawCAD_CommonFunction.MathFunctions
Imports System.Runtime.InteropServices

Partial Public Class SymbolProperty

    ''' <summary>
    ''' Upgrades the DisplayProperty Xrecord in the entity's extension dictionary, using the
    ''' caller's transaction. The caller commits it; this method never does. Each child of the
    ''' DisplayProperty element gets InternalName and DisplayName attributes. Children whose
    ''' data type is 2 also get unit attributes. oDataObject is called late-bound through
    ''' GetPropertyDisplayname, so any object exposing that method works.
    ''' </summary>
    Private Sub UpdateDrawingDisplayProp(ByVal oTrans As Transaction, ByVal oEntity As Entity, ByVal oDataObject As Object)
        Dim oXMLDoc As New XmlDocument
        Dim oDisplay As New HyDrawSystem.DisplayProperties
        Dim oResultBuffer As ResultBuffer = Nothing
        Dim pSourceObjectId As ObjectId = Nothing
        Dim DictName As String = String.Empty
        Dim strXML As String = String.Empty
        Dim strDispDataXML As String = String.Empty
        Dim strInputXML As String = String.Empty

        ' The entity's own property XML. It is consulted later to find each display property's
        ' DataType, in either the ModelData or the DesignData section.
        strInputXML = GetPropertiesXMLStringFromEntity(oEntity)

        Dim pDictObjID As ObjectId

        Dim pDictionary As DBDictionary = Nothing 'As AcadLayerStates

        ' Only block references and polylines are read. For any other entity, pDictionary
        ' stays Nothing. A missing extension dictionary makes GetObject throw, which the empty
        ' catch swallows.
        Try
            If TypeOf oEntity Is BlockReference Then
                Dim blkRef As BlockReference = DirectCast(oEntity, BlockReference)
                If blkRef.ExtensionDictionary.IsNull Then
                    oResultBuffer = Nothing
                End If
                pDictionary = DirectCast(oTrans.GetObject(blkRef.ExtensionDictionary, OpenMode.ForRead), DBDictionary)
            ElseIf TypeOf oEntity Is Polyline Then
                Dim plineObject As Polyline = DirectCast(oEntity, Polyline)
                If plineObject.ExtensionDictionary.IsNull Then
                    oResultBuffer = Nothing
                End If
                pDictionary = DirectCast(oTrans.GetObject(plineObject.ExtensionDictionary, OpenMode.ForRead), DBDictionary)
            End If
        Catch ex As Exception
        End Try

        ' A missing dictionary or a missing DisplayProperty entry lands in the catch. That
        ' leaves the buffer Nothing, so the whole upgrade below is skipped and the entity is
        ' untouched.
        Try
            pDictObjID = pDictionary.GetAt(strDispProp)
            Dim pXRec As Xrecord = DirectCast(oTrans.GetObject(pDictObjID, OpenMode.ForRead), Xrecord)
            oResultBuffer = pXRec.Data
        Catch ex As Exception
            oResultBuffer = Nothing
        End Try

        Dim strXMLData As String = String.Empty
        If oResultBuffer <> Nothing Then
            strDispDataXML = MInsertSymbol.GetStrFromBuffer(oResultBuffer)
            If Not strDispDataXML = String.Empty Then
                Try
                    oXMLDoc.LoadXml(strDispDataXML)
                Catch ex As Exception
                    Exit Sub
                End Try
                ' Scans the root's children for the DisplayProperty element by
                ' case-insensitive name. Each of its children describes one displayed
                ' property.
                For index As Integer = 0 To oXMLDoc.ChildNodes.Item(0).ChildNodes.Count - 1
                    If oXMLDoc.ChildNodes.Item(0).ChildNodes.Item(index).Name.ToUpperInvariant = strDispProp.ToUpperInvariant Then
                        For Each oChildNode As Xml.XmlNode In oXMLDoc.ChildNodes.Item(0).ChildNodes(index).ChildNodes
                            ' The try is per node. A node lacking PropertyName,
                            ' IsDesignProperty or Unit throws and is skipped. Any empty
                            ' attributes already appended to it are kept.
                            Try
                                If oChildNode.Attributes.GetNamedItem(strInternalName) Is Nothing Then
                                    oChildNode.Attributes.Append(oXMLDoc.CreateAttribute(strInternalName))
                                End If
                                If oChildNode.Attributes.GetNamedItem(strDisplayName) Is Nothing Then
                                    oChildNode.Attributes.Append(oXMLDoc.CreateAttribute(strDisplayName))
                                End If
                                ' Prefers the data object's display name for the internal
                                ' PropertyName. It falls back to PropertyName itself when the
                                ' lookup returns an empty string.
                                Dim propName As String = oDataObject.GetPropertyDisplayname(oChildNode.Attributes.GetNamedItem("PropertyName").Value)
                                If propName = String.Empty Then
                                    propName = oChildNode.Attributes.GetNamedItem("PropertyName").Value
                                End If
                                Dim _dataType As Integer
                                ' IsDesignProperty decides which section of the entity XML,
                                ' DesignData or ModelData, holds this property's DataType.
                                If CBool(oChildNode.Attributes.GetNamedItem("IsDesignProperty").Value) = False Then
                                    _dataType = GetPropertyDataTypeFromInternalName(strInputXML, oChildNode.Attributes.GetNamedItem("PropertyName").Value, strModelData)
                                Else
                                    _dataType = GetPropertyDataTypeFromInternalName(strInputXML, oChildNode.Attributes.GetNamedItem("PropertyName").Value, strDesignData)
                                End If
                                If _dataType = 2 Then
                                    ' The five unit attributes are added together, keyed on
                                    ' the presence of UnitCategory alone.
                                    If oChildNode.Attributes.GetNamedItem(strUnitCategory) Is Nothing Then
                                        oChildNode.Attributes.Append(oXMLDoc.CreateAttribute(strUnitCategory))
                                        oChildNode.Attributes.Append(oXMLDoc.CreateAttribute("PrimaryUnit"))
                                        oChildNode.Attributes.Append(oXMLDoc.CreateAttribute("PmUnitInternalName"))
                                        oChildNode.Attributes.Append(oXMLDoc.CreateAttribute("AlternateUnit"))
                                        oChildNode.Attributes.Append(oXMLDoc.CreateAttribute("AltUnitInternalName"))
                                    End If

                                    ' The values are always overwritten from the node's Unit
                                    ' attribute, so running the upgrade twice gives the same
                                    ' result. PrimaryUnit copies Unit, the category and
                                    ' internal name are looked up from it, and both
                                    ' alternate-unit values are cleared.
                                    oChildNode.Attributes.GetNamedItem(strUnitCategory).Value = GetHyDrawDataObject.GetUnitCatIDByUnitDisplayname(oChildNode.Attributes.GetNamedItem("Unit").Value)
                                    oChildNode.Attributes.GetNamedItem("PrimaryUnit").Value = oChildNode.Attributes.GetNamedItem("Unit").Value
                                    oChildNode.Attributes.GetNamedItem("PmUnitInternalName").Value = GetHyDrawDataObject.GetUnitInternalName(oChildNode.Attributes.GetNamedItem("Unit").Value)
                                    oChildNode.Attributes.GetNamedItem("AlternateUnit").Value = String.Empty
                                    oChildNode.Attributes.GetNamedItem("AltUnitInternalName").Value = String.Empty
                                End If
                                ' These two are set after the unit step. If a unit lookup
                                ' throws, the node keeps the empty InternalName and
                                ' DisplayName appended above.
                                oChildNode.Attributes.GetNamedItem(strDisplayName).Value = propName
                                oChildNode.Attributes.GetNamedItem(strInternalName).Value = oChildNode.Attributes.GetNamedItem("PropertyName").Value
                            Catch ex As Exception
                            End Try
                        Next

                    End If
                Next
            End If
            ' The whole document is reserialised and written back, even when no
            ' DisplayProperty element was found.
            strXMLData = oXMLDoc.InnerXml
            oResultBuffer = GetBufferFromString(strXMLData, strDispProp)

            ' The existing Xrecord is replaced in place. It is opened for write only around
            ' the assignment, then downgraded again.
            Try
                pDictObjID = pDictionary.GetAt(strDispProp)
                Dim pXRec As Xrecord = DirectCast(oTrans.GetObject(pDictObjID, OpenMode.ForRead), Xrecord)
                pXRec.UpgradeOpen()
                pXRec.Data = oResultBuffer
                pXRec.DowngradeOpen()
            Catch ex As Exception
                ' Fallback path: a new Xrecord is stored under the DisplayProperty key.
                ' AddNewlyCreatedDBObject ties it to the caller's transaction, so it is
                ' committed or discarded with that transaction.
                Dim pXRec As New Xrecord
                pXRec.Data = oResultBuffer
                pDictionary.UpgradeOpen()
                pDictionary.SetAt(strDispProp, pXRec)
                pDictionary.DowngradeOpen()
                oTrans.AddNewlyCreatedDBObject(pXRec, True)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Applies the same unit upgrade to the drawing-level accessory data stored under the key
    ''' "SystemAccesory" (spelled that way on both read and write). The unit text is taken from
    ''' braces in each type-2 property's DisplayName. The result is written back through the
    ''' named objects dictionary, in the caller's transaction.
    ''' </summary>
    Public Sub UpdateSystemAccessory(ByVal oTrans As Transaction)
        Dim oResultBuffer As ResultBuffer = ReadSystemAccessory(acDocument, "SystemAccesory")
        Dim strSysXML As String = MInsertSymbol.GetStrFromBuffer(oResultBuffer)
        If Not strSysXML = String.Empty Then
            Dim oXMLDoc As New System.Xml.XmlDocument
            Try
                oXMLDoc.LoadXml(strSysXML)
            Catch ex As Exception
                Exit Sub
            End Try

            ' Only the first child of each accessory entry is checked for being the ModelData
            ' element.
            For Each xn As System.Xml.XmlNode In oXMLDoc.ChildNodes.Item(0).ChildNodes
                If xn.ChildNodes.Count > 0 AndAlso xn.ChildNodes(0).Name.ToUpperInvariant = strModelData.ToUpperInvariant Then
                    For Each oChildNode As Xml.XmlNode In xn.ChildNodes(0).ChildNodes
                        Try
                            ' DataType is read as a Double. A node without it throws and is
                            ' skipped by the per-node catch.
                            Dim DataType As Double = CDbl(oChildNode.Attributes.GetNamedItem(strDataType).Value)

                            If DataType = 2 Then
                                If oChildNode.Attributes.GetNamedItem(strUnitCategory) Is Nothing Then
                                    oChildNode.Attributes.Append(oXMLDoc.CreateAttribute(strUnitCategory))
                                    oChildNode.Attributes.Append(oXMLDoc.CreateAttribute("PrimaryUnit"))
                                    oChildNode.Attributes.Append(oXMLDoc.CreateAttribute("PmUnitInternalName"))
                                    oChildNode.Attributes.Append(oXMLDoc.CreateAttribute("AlternateUnit"))
                                    oChildNode.Attributes.Append(oXMLDoc.CreateAttribute("AltUnitInternalName"))
                                End If
                                Dim displayname As String = oChildNode.Attributes.GetNamedItem(strDisplayName).Value
                                ' Example: a DisplayName of "Pressure {bar}" has "{" at 9 and
                                ' "}" at 13. The code takes Substring(10, 13 - 9 - 1 = 3),
                                ' which is "bar". If "}" comes before "{", the length is
                                ' negative, Substring throws, and the node is skipped.
                                If displayname.Contains("{") And displayname.Contains("}") Then
                                    Dim unitslu As String = displayname.Substring((displayname.IndexOf("{") + 1), displayname.IndexOf("}") - displayname.IndexOf("{") - 1)
                                    ' The category lookup uses the trimmed unit text.
                                    ' PrimaryUnit and PmUnitInternalName get the text exactly
                                    ' as extracted.
                                    oChildNode.Attributes.GetNamedItem(strUnitCategory).Value = GetHyDrawDataObject.GetUnitCatIDByUnitDisplayname(unitslu.Trim)

                                    oChildNode.Attributes.GetNamedItem("PrimaryUnit").Value = unitslu
                                    oChildNode.Attributes.GetNamedItem("PmUnitInternalName").Value = GetHyDrawDataObject.GetUnitInternalName(unitslu)
                                    oChildNode.Attributes.GetNamedItem("AlternateUnit").Value = String.Empty
                                    oChildNode.Attributes.GetNamedItem("AltUnitInternalName").Value = String.Empty
                                Else
                                    ' When the name has no braces, only UnitCategory is set,
                                    ' to NoCategory. The other four unit attributes keep their
                                    ' previous values, which are empty if they were just
                                    ' appended.
                                    oChildNode.Attributes.GetNamedItem(strUnitCategory).Value = HyDrawCAD_CommonFunction.CommonFunction.UnitCategory.NoCategory
                                End If
                            End If
                        Catch ex As Exception
                        End Try
                    Next
                End If
            Next
            strSysXML = oXMLDoc.InnerXml
            ' The accessory buffer is built with the label "VESTHyDraw". The display-property
            ' buffer above uses "DisplayProperty" instead.
            oResultBuffer = GetBufferFromString(strSysXML, "VESTHyDraw")
            oXMLDoc = Nothing

            ' The document is locked only around the write into the named objects dictionary.
            ' The lock is released right after.
            Using oDocLock As DocumentLock = acDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
                AddSystemAccessoriesToExtDictionary(oTrans, acDocument.Database.NamedObjectsDictionaryId, "SystemAccesory", oResultBuffer)
            End Using
        End If
    End Sub
    ''' <summary>
    ''' Reports whether the drawing still needs the unit upgrade. The answer comes from the
    ''' first ModelData property with data type 2 found in model space. If that property lacks
    ''' UnitCategory, the result is True; if it has one, the result is False. When no entity has
    ''' such a property, or any error occurs, the result is False.
    ''' </summary>
    Public Function IsNotUpgradedToHyDraw700() As Boolean
        Dim oEnt As Entity
        Dim oDisplay As New HyDrawSystem.DisplayProperties
        ' Disposing the Using block releases the lock on every return path, including the
        ' early returns inside the loop.
        Using oDocLock As DocumentLock = acDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, "UpdateDrawing", "UpdateDrawing", False)
            Dim oTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction
            Try
                Dim oBlkTable As BlockTable = DirectCast(oTrans.GetObject(acDocument.Database.BlockTableId, OpenMode.ForRead), BlockTable)
                Dim oModelSpace As BlockTableRecord = DirectCast(oTrans.GetObject(oBlkTable.Item(Autodesk.AutoCAD.DatabaseServices.BlockTableRecord.ModelSpace), OpenMode.ForRead), BlockTableRecord)
                For Each oEntId As ObjectId In oModelSpace
                    oEnt = DirectCast(oTrans.GetObject(oEntId, OpenMode.ForRead), Entity)
                    Dim strXMLData As String = GetPropertiesXMLStringFromEntity(oEnt)
                    If Not strXMLData = String.Empty Then
                        Dim oXMLDoc As New System.Xml.XmlDocument
                        Try
                            oXMLDoc.LoadXml(strXMLData)
                        Catch ex As Exception
                        End Try
                        If oXMLDoc.ChildNodes.Item(0).ChildNodes.Count > 0 Then
                            For index As Integer = 0 To oXMLDoc.ChildNodes.Item(0).ChildNodes.Count - 1
                                If oXMLDoc.ChildNodes.Item(0).ChildNodes.Item(index).Name.ToUpperInvariant = strModelData.ToUpperInvariant Then
                                    For Each oChildNode As Xml.XmlNode In oXMLDoc.ChildNodes.Item(0).ChildNodes(index).ChildNodes
                                        ' This conversion sits outside any per-node try. One
                                        ' node missing DataType aborts the whole scan, and the
                                        ' function returns False.
                                        Dim DataType As Double = CDbl(oChildNode.Attributes.GetNamedItem(strDataType).Value)
                                        If DataType = 2 Then
                                            If oChildNode.Attributes.GetNamedItem(strUnitCategory) Is Nothing Then
                                                ' Only the first qualifying property decides the
                                                ' answer. The transaction is committed before
                                                ' returning, and the Finally block disposes it.
                                                oTrans.Commit()
                                                Return True
                                            Else
                                                oTrans.Commit()
                                                Return False
                                            End If
                                        End If
                                    Next
                                End If
                            Next
                        End If
                    End If
                Next
                oTrans.Commit()
            Catch ex As Exception
                oTrans.Abort()
            Finally
                oTrans.Dispose()
            End Try
        End Using
        Return False
    End Function
    ''' <summary>
    ''' Stores the IncludedinPartsList internal property on the entity in a transaction of its
    ''' own. The object must be a BlockReference when Value is "False". Otherwise the CType cast
    ''' throws and the whole change is aborted.
    ''' </summary>
    Public Sub SetIncludeInPartList(ByRef ObjID As ObjectId, ByVal Value As String)
        Dim acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
        Try
            Dim oBlkRef As Entity = DirectCast(acTrans.GetObject(ObjID, OpenMode.ForWrite), Entity)
            Dim oSpec As New HyDrawSystem.PropertySpec
            oSpec.Name = "IncludedinPartsList"
            oSpec.InternalName = "IncludedinPartsList"
            oSpec.Value = Value
            oSpec.Visible = True
            UpadateInternalPropertyValue(oBlkRef, oSpec)
            ' The comparison is case-sensitive. Only the exact text "False" clears the item ID
            ' and removes its balloon.
            If Value = "False" Then
                UpadateItemID(CType(oBlkRef, BlockReference), "")
                DeleteItemIdBalloon(oBlkRef)
            End If
            acTrans.Commit()
        Catch ex As Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Decides whether a valid symbol is a hose. It checks ComponentGroup first and falls back
    ''' to ComponentTypeGroup when ComponentGroup is blank. ComponentType is used only when the
    ''' chosen group is exactly empty. All comparisons with "Hose" ignore case, and any
    ''' exception yields False.
    ''' </summary>
    Public Function IsHose(ByVal oEntity As Entity) As Boolean
        Try
            If IsValidSymbol(oEntity) Then

                Dim pcGrp As String = GetPropertyStoredInXData(oEntity, "ComponentGroup")
                If pcGrp.Trim = "" Then
                    pcGrp = GetPropertyStoredInXData(oEntity, "ComponentTypeGroup")
                End If

                ' No Trim is applied here. A whitespace-only ComponentTypeGroup is therefore
                ' compared as a group, which returns False without consulting ComponentType.
                If pcGrp = String.Empty Then
                    Dim pType As String = GetPropertyStoredInXData(oEntity, "ComponentType")
                    If pType.ToUpperInvariant = "Hose".ToUpperInvariant Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    If pcGrp.ToUpperInvariant = "Hose".ToUpperInvariant Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Opens the entity read-only in a local transaction and defers to the Entity overload. The
    ''' transaction is never committed; disposing it in Finally ends it with no changes.
    ''' </summary>
    Public Function IsHose(ByVal oSymbolID As ObjectId) As Boolean
        Dim oTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction
        Try
            Dim oEntity As Entity = DirectCast(oTrans.GetObject(oSymbolID, OpenMode.ForRead), Entity)
            Return IsHose(oEntity)
        Catch ex As Exception
            oTrans.Abort()
        Finally
            oTrans.Dispose()
        End Try
        Return False

    End Function
    ''' <summary>
    ''' Resolves the envelope linked to a port. The first string value (type code 1000) in the
    ''' port's EnvelopeData xdata is converted with CLng into a Handle, which is looked up
    ''' without creating an object. With no such xdata, or on any failure, the result is the
    ''' default null ObjectId. oPort must already be open; the local transaction opens nothing.
    ''' </summary>
    Public Function GetEnvelopeFromPort(ByVal oPort As BlockReference) As ObjectId
        Dim pEnvID As String = String.Empty
        Dim intHanleType As Integer
        Dim pEnvObjID As New ObjectId

        Dim oTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
        Try
            Dim oResultBuffer As ResultBuffer = oPort.GetXDataForApplication("EnvelopeData")
            If Not oResultBuffer Is Nothing Then
                For Each rb As TypedValue In oResultBuffer
                    If rb.TypeCode = 1000 Then
                        pEnvID = rb.Value.ToString
                        Exit For
                    End If
                Next
                ' If no string value was found, pEnvID is still empty. CLng then throws, and
                ' the catch aborts, leaving the null ObjectId.
                pEnvObjID = acDocument.Database.GetObjectId(False, New Handle(CLng(pEnvID)), intHanleType)

            End If
            oTrans.Commit()
        Catch ex As Exception
            oTrans.Abort()
        Finally
            oTrans.Dispose()
        End Try
        Return pEnvObjID
    End Function
    ''' <summary>
    ''' Finds a distance for the display-property label that clears the other attributes. It
    ''' tries TxtDist times 1, 2, 3 and so on, up to the attribute count, and stops at the first
    ''' distance with no overlap. Example: with TxtDist 2.5 and three attributes, overlaps at
    ''' 2.5 and 5 lead to 7.5. The result is also 7.5 when all three overlap. With no
    ''' attributes, TxtDist itself is returned. On an exception, the last distance tried is
    ''' returned.
    ''' </summary>
    Public Function ReturnDisplayPropertyDistanceFromItemID(ByVal symbolId As ObjectId, ByVal TxtDist As Double, ByVal ItemIdPosition As Point3d, ByVal DispProp As AttributeReference, ByVal itemIDOnTopOfSymbol As Boolean) As Double
        Dim _TextDist As Double = TxtDist
        Dim AcTrans As Transaction = MInsertSymbol.oDocument.TransactionManager.StartTransaction()
        Try
            Dim pInstance As BlockReference = DirectCast(AcTrans.GetObject(symbolId, OpenMode.ForRead), BlockReference)
            Dim pAttribIDs As AttributeCollection = pInstance.AttributeCollection

            For I As Integer = 0 To pAttribIDs.Count - 1
                Dim pAttribRef As AttributeReference = DirectCast(AcTrans.GetObject(pAttribIDs(I), OpenMode.ForRead), AttributeReference)
                _TextDist = TxtDist * (I + 1)
                If CheckForOverlapWithAllAttributes(AcTrans, DispProp, _TextDist, ItemIdPosition, pAttribIDs, itemIDOnTopOfSymbol) = False Then
                    Exit For
                End If
            Next
            AcTrans.Commit()
        Catch ex As Exception
            AcTrans.Abort()
        Finally
            AcTrans.Dispose()
        End Try
        Return _TextDist
    End Function
    ''' <summary>
    ''' Returns True as soon as DispProp, placed at dispDist from the item-ID position, overlaps
    ''' any attribute other than the item-ID one. A symbol whose only attribute is the item ID
    ''' returns False immediately. Attributes are opened for write because empty ones are edited
    ''' temporarily.
    ''' </summary>
    Private Function CheckForOverlapWithAllAttributes(ByVal acTrans As Transaction, ByVal DispProp As AttributeReference, ByVal dispDist As Double, ByVal ItemIdPosition As Point3d, ByVal attIDs As AttributeCollection, ByVal itemIDOnTopOfSymbol As Boolean) As Boolean
        Dim pDistance As Double = dispDist
        Dim pAttrib As AttributeReference
        If attIDs.Count = 1 Then
            pAttrib = DirectCast(acTrans.GetObject(attIDs(0), OpenMode.ForRead), AttributeReference)
            If pAttrib.Tag = strItemIDTag Then
                Return False
            End If
        End If
        For Each AttribId As ObjectId In attIDs
            pAttrib = DirectCast(acTrans.GetObject(AttribId, OpenMode.ForWrite), AttributeReference)
            If pAttrib.Tag <> strItemIDTag Then
                If pAttrib.TextString <> String.Empty Then
                    If CheckIfDisplayPropertyOverlap(DispProp, pAttrib, pDistance, ItemIdPosition, itemIDOnTopOfSymbol) Then
                        Return True
                    End If
                Else
                    ' An empty attribute is given a one-character placeholder so it has a text
                    ' extent to test against. Its text is restored to empty on both the
                    ' overlap and no-overlap paths.
                    pAttrib.TextString = "W"
                    If CheckIfDisplayPropertyOverlap(DispProp, pAttrib, pDistance, ItemIdPosition, itemIDOnTopOfSymbol) Then
                        pAttrib.TextString = ""
                        Return True
                    End If
                    pAttrib.TextString = ""
                End If
            End If
        Next
        Return False
    End Function


End Class
