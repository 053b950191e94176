Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Colors

Partial Public Class SymbolProperty

    ''' <summary>
    ''' Strips the count suffix from an item ID based on the drawing settings. Grouping of identical
    ''' items must be on; otherwise the ID comes back unchanged.
    ''' </summary>
    Public Function RemoveCountFromCompItemID(ByVal ItemID As String, _
                                      Optional ByVal DrgSetting As HyDrawCAD2024_Utility.Settings = Nothing) As String

        ' A caller-supplied settings object takes precedence; only when it is absent are the
        ' cached settings read, at most once per instance.
        If DrgSetting Is Nothing Then
            If ObjSettingsutility Is Nothing Then
                ObjSettingsutility = HyDrawCAD2024_Utility.CUtility.ReadData(acDocument)
            End If
            DrgSetting = ObjSettingsutility
        End If

        ' Without grouping of identical items, IDs carry no count to strip, so every path except
        ' this one returns ItemID untouched.
        If DrgSetting.CompGroupIdenticalItems Then
            'Return with out the last digit or the preceeding . or -
            Dim strSeparator As String = String.Empty
            ' The separator setting picks the strategy: a hyphen or dot cuts at that character,
            ' and any other value falls through to the trailing-digit scan below.
            If DrgSetting.ComponentItemIDSeparator = HyDrawCAD2024_Utility.Settings.EnumItemIDSeparator.kDash Then
                strSeparator = "-"
            ElseIf DrgSetting.ComponentItemIDSeparator = HyDrawCAD2024_Utility.Settings.EnumItemIDSeparator.kDot Then
                strSeparator = "."
            End If

            'Return with out the last digit or the preceeding . or -
            If strSeparator <> String.Empty Then
                ' Example with a hyphen: "P-101-3" has its last "-" at index 5, so Substring(0, 5)
                ' gives "P-101". ItemID must not be Nothing here.
                Dim intIndex As Integer = ItemID.LastIndexOf(strSeparator)
                ' An index of 0 ("-3") or -1 (no separator) returns the ID unchanged, so a bare
                ' count or an ID without a separator is never cut to an empty string.
                If intIndex > 0 Then
                    Return ItemID.Substring(0, intIndex)
                Else
                    ' No usable separator position, so the whole ID is kept.
                    Return ItemID
                End If
            Else 'strSeparator 
                'Return with out the last digit or the preceeding . or -
                If DrgSetting.ComponentItemIDCount = HyDrawCAD2024_Utility.Settings.EnumItemIDCount.VariableDigits Then
                    ' Walks backwards from the last character until a non-numeric one is found.
                    ' Example: "PMP12" checks "2", then "1", then "P" at iIndex 3, and returns
                    ' Substring(0, 3) = "PMP".
                    Dim iLen As Integer = ItemID.Length
                    ' An empty ItemID skips the loop and returns empty. An ID made only of digits
                    ' never meets a non-numeric character and is returned whole.
                    For iIndex As Integer = iLen To 1 Step -1
                        Dim strChar As String = ItemID.Substring(iIndex - 1, 1)
                        If IsNumeric(strChar) = False Then
                            ' iIndex is one-based here, so Substring(0, iIndex) keeps the
                            ' non-numeric character and everything before it.
                            Return ItemID.Substring(0, iIndex)
                        End If
                    Next
                    Return ItemID
                Else
                    ' A fixed digit count is not stripped on this path, so the ID is returned as
                    ' is.
                    Return ItemID
                End If

            End If ' end of strSeparator = string
        Else
            Return ItemID
        End If
    End Function

    ''' <summary>
    ''' Returns True only when the entity has an extension dictionary holding an Xrecord under the
    ''' display-property key, and that record has data. Every other case, including any lookup
    ''' failure, gives False.
    ''' </summary>
    Public Function SymbolWithISODisplayProperty(ByVal acTrans As Transaction, ByVal oEntity As Entity) As Boolean

        Dim oCurrentRecord As Xrecord = Nothing
        If Not oEntity.ExtensionDictionary.IsNull Then
            Dim acDict As DBDictionary = Nothing
            Try
                ' GetAt throws when the key is missing. The inner Catch turns that, or a failed
                ' cast to Xrecord, into a Nothing record, so the answer becomes False rather than
                ' an exception.
                Try
                    acDict = CType(acTrans.GetObject(oEntity.ExtensionDictionary, OpenMode.ForRead), DBDictionary)
                    Dim SolidsID As ObjectId = acDict.GetAt(strDispProp)
                    oCurrentRecord = CType(acTrans.GetObject(SolidsID, OpenMode.ForRead), Xrecord)
                Catch
                    oCurrentRecord = Nothing
                End Try
            Finally
                ' The dictionary is disposed in Finally, so it is released whether the lookup
                ' succeeded or not.
                If acDict IsNot Nothing Then acDict.Dispose()
            End Try
        End If
        ' Both a missing record and a record with no data count as "no display settings".
        If oCurrentRecord Is Nothing Then
            Return False
        ElseIf oCurrentRecord.Data Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Fetches the selectable values for one model property and returns the first column of each
    ''' row as a string array. It returns Nothing when the query fails or yields no rows, so callers
    ''' must test for Nothing rather than for an empty array.
    ''' </summary>
    Public Function GetPropertySelectionList(ByVal PropInternalName As String) As String()
        Dim objComponentData As New TalvaBex.ComponentData

        Dim proprtyvalues As System.Data.DataTable = Nothing
        Try
            ' Any exception from the data query is swallowed, so proprtyvalues stays Nothing and
            ' the function returns Nothing.
            proprtyvalues = objComponentData.GetModelPropertyValues(PropInternalName)
        Catch ex As Exception

        End Try
        ' The data object is disposed right after the single query, before the rows are read; the
        ' returned DataTable is still used after this point.
        objComponentData.Dispose()
        If Not proprtyvalues Is Nothing Then
            Dim rowscounttotal As Integer = 0
            Dim rowscount As Integer = 0
            rowscounttotal = proprtyvalues.Rows.Count()

            'stringarraytoreturn
            If proprtyvalues.Rows.Count > 0 Then
                ' With rowscount fixed at 0 the upper bound is rowscounttotal - 1. Example: three
                ' rows give New String(2) {}, i.e. indexes 0 to 2, one slot per row.
                Dim itemlist() As String = New String(rowscounttotal - (rowscount + 1)) {}
                Dim itemListIndex As Integer = 0
                For Index As Integer = rowscount To rowscounttotal - 1
                    ' Only column 0 is read. CStr converts each cell, so the list keeps the
                    ' database order of the rows.
                    itemlist(itemListIndex) = (CStr(proprtyvalues.Rows(Index)(0)))
                    itemListIndex += 1
                Next
                Return itemlist
            Else
                Return Nothing
            End If
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Loads the symbol's property XML and fills HydrwObject section by section. HydrwObject is
    ''' late bound, so the object passed must expose ModelData, DesignData,
    ''' Symbol.DisplayProperties, InternalProperties, LinkedData and Accessories at runtime. With
    ''' IsISODisProp False, every displayable model or design property is also added to the symbol's
    ''' display list.
    ''' </summary>
    Private Sub PopulateData(ByVal oEntity As Entity, ByRef HydrwObject As Object, ByVal IsISODisProp As Boolean)

        Dim oResultbuffer As ResultBuffer = GetXRecordData(oEntity)
        Dim strXMLString As String = GetStrFromBuffer(oResultbuffer)
        oResultbuffer = Nothing
        Dim xmldoc As New Xml.XmlDocument
        Try
            ' Text that does not parse as XML ends the method quietly, leaving HydrwObject as it
            ' was.
            xmldoc.LoadXml(strXMLString)
        Catch ex As Exception
            Exit Sub
        End Try

        Dim xmlnode As Xml.XmlNode
        ' The document's first child is treated as the root. Its child elements are the sections,
        ' dispatched by element name; unknown names are ignored.
        If xmldoc.ChildNodes.Item(0).ChildNodes.Count > 0 Then
            ' Sections are handled in document order, so the display list gets model and design
            ' entries in the order their sections appear in the XML.
            For i As Integer = 0 To xmldoc.ChildNodes.Item(0).ChildNodes.Count - 1

                'Model Properties
                If xmldoc.ChildNodes.Item(0).ChildNodes.Item(i).Name = strModelData Then
                    Dim objModelProperty As HyDrawSystem.PropertySpec
                    For Each xmlnode In xmldoc.ChildNodes.Item(0).ChildNodes.Item(i).ChildNodes
                        objModelProperty = New HyDrawSystem.PropertySpec
                        ' InternalName, DisplayName, Value, SortKey and DataType are required
                        ' here. A missing one makes GetNamedItem return Nothing, and the InnerText
                        ' access throws out of this method uncaught.
                        objModelProperty.InternalName = xmlnode.Attributes.GetNamedItem(strInternalName).InnerText
                        objModelProperty.Name = xmlnode.Attributes.GetNamedItem(strDisplayName).InnerText
                        objModelProperty.Value = xmlnode.Attributes.GetNamedItem(strValue).InnerText
                        objModelProperty.SortKey = xmlnode.Attributes.GetNamedItem(strSortKey).InnerText

                        ' The attribute text is converted implicitly to the Datatype property,
                        ' which is then compared with the SelectList enum below.
                        objModelProperty.Datatype = xmlnode.Attributes.GetNamedItem(strDataType).InnerText

                        Try
                            ' UnitCategory is optional. A missing or non-integer attribute leaves
                            ' the PropertySpec default in place.
                            objModelProperty.UnitCategory = CInt(xmlnode.Attributes.GetNamedItem(strUnitCategory).Value)
                        Catch ex As Exception

                        End Try
                        ' InitalValue keeps the value as loaded, separate from Value, which later
                        ' edits may change.
                        objModelProperty.InitalValue = objModelProperty.Value
                        objModelProperty.Visible = True
                        If objModelProperty.Datatype = HyDrawSystem.PropertySpec.EnumDataType.SelectList Then
                            objModelProperty.ShowList = True
                        End If

                        Try
                            ' In model data, DisplayInDrawing is optional. A missing attribute or
                            ' text that CBool rejects leaves Displayable at its default.
                            Dim IsDisParent As Boolean = CBool(xmlnode.Attributes.GetNamedItem(strDisplayInDrawing).InnerText)
                            If IsDisParent Then
                                objModelProperty.Displayable = True
                            Else
                                objModelProperty.Displayable = False
                            End If
                        Catch ex As Exception
                        End Try

                        ' Every model property is stored, whether or not it is displayable; only
                        ' the display list below is filtered.
                        HydrwObject.ModelData.AddProperty(objModelProperty)
                        If Not IsISODisProp Then
                            If (objModelProperty.Displayable) Then
                                ' The display entry copies InternalName, Name and Visible.
                                ' IsDesignProperty False marks it as coming from model data.
                                Dim objDisplayModelProp As New HyDrawSystem.DisplayPropertySpec(objModelProperty.InternalName, objModelProperty.Name, objModelProperty.Visible)
                                objDisplayModelProp.IsDesignProperty = False
                                HydrwObject.Symbol.DisplayProperties.Add(objDisplayModelProp)
                                objDisplayModelProp = Nothing
                            End If
                        End If

                    Next


                ElseIf xmldoc.ChildNodes.Item(0).ChildNodes.Item(i).Name = strDesignData Then
                    'Design Properties
                    Dim objModelProperty As HyDrawSystem.PropertySpec
                    ' Design properties are read like model properties, except that SortKey is not
                    ' read and Visible is not set, so the display entry gets the PropertySpec
                    ' default for Visible.
                    For Each xmlnode In xmldoc.ChildNodes.Item(0).ChildNodes(i).ChildNodes
                        objModelProperty = New HyDrawSystem.PropertySpec
                        objModelProperty.InternalName = xmlnode.Attributes.GetNamedItem(strInternalName).InnerText
                        objModelProperty.Name = xmlnode.Attributes.GetNamedItem(strDisplayName).InnerText
                        objModelProperty.Value = xmlnode.Attributes.GetNamedItem(strValue).InnerText
                        objModelProperty.Datatype = xmlnode.Attributes.GetNamedItem(strDataType).InnerText

                        Try
                            objModelProperty.UnitCategory = CInt(xmlnode.Attributes.GetNamedItem(strUnitCategory).Value)
                        Catch ex As Exception

                        End Try
                        objModelProperty.InitalValue = objModelProperty.Value
                        If objModelProperty.Datatype = HyDrawSystem.PropertySpec.EnumDataType.SelectList Then
                            objModelProperty.ShowList = True
                        End If
                        ' Unlike the model branch, this conversion has no Try. A missing
                        ' DisplayInDrawing attribute, or text that cannot become a Boolean, throws
                        ' out of PopulateData.
                        Dim IsDisParent As Boolean = xmlnode.Attributes.GetNamedItem(strDisplayInDrawing).InnerText
                        If IsDisParent Then
                            objModelProperty.Displayable = True
                        Else
                            objModelProperty.Displayable = False
                        End If

                        HydrwObject.DesignData.AddProperty(objModelProperty)
                        If Not IsISODisProp Then
                            If (objModelProperty.Displayable) Then
                                Dim objDisplayModelProp As New HyDrawSystem.DisplayPropertySpec(objModelProperty.InternalName, objModelProperty.Name, objModelProperty.Visible)
                                ' IsDesignProperty True tells the display list that this entry
                                ' belongs to design data.
                                objDisplayModelProp.IsDesignProperty = True
                                HydrwObject.Symbol.DisplayProperties.Add(objDisplayModelProp)
                                objDisplayModelProp = Nothing
                            End If
                        End If
                    Next


                ElseIf xmldoc.ChildNodes.Item(0).ChildNodes.Item(i).Name = strInternalProperties Then
                    ' The whole internal-properties element replaces
                    ' HydrwObject.InternalProperties rather than merging into it.
                    HydrwObject.InternalProperties = GetInternalPropertyDataFromXMLNode(xmldoc.ChildNodes.Item(0).ChildNodes.Item(i))

                ElseIf xmldoc.ChildNodes.Item(0).ChildNodes.Item(i).Name = strLinkedData Then
                    ' Linked data likewise replaces any existing LinkedData with what is parsed
                    ' from this element.
                    HydrwObject.LinkedData = GetLinkedDataFromXMLNode(xmldoc.ChildNodes.Item(0).ChildNodes.Item(i))

                ElseIf xmldoc.ChildNodes.Item(0).ChildNodes.Item(i).Name = strAccessories Then
                    'Accessories

                    For j As Integer = 0 To xmldoc.ChildNodes.Item(0).ChildNodes(i).ChildNodes.Count - 1
                        ' Each child of the Accessories element is one accessory. Its identity
                        ' fields come from attributes by position, not by name, so attribute order
                        ' in the XML matters.
                        xmlnode = xmldoc.ChildNodes.Item(0).ChildNodes(i).ChildNodes.Item(j)
                        Dim accCmp As HyDrawSystem.Accessory = GetAccessoryFromXMLNode(xmlnode)

                        ' Positions 0, 1 and 2 are ComponentType, Application and ItemID. A node
                        ' with fewer than three attributes throws here.
                        accCmp.ComponentType = xmlnode.Attributes.Item(0).InnerText
                        accCmp.Application = xmlnode.Attributes.Item(1).InnerText
                        accCmp.ItemID.Value = xmlnode.Attributes.Item(2).InnerText
                        ' NameID comes from the fourth attribute only when there are exactly four.
                        ' Any other count gives a generated name, e.g. "AccessoryID2" for j = 2.
                        If xmlnode.Attributes.Count = 4 Then
                            accCmp.NameID = xmlnode.Attributes.Item(3).InnerText
                        Else
                            accCmp.NameID = strAccessoryID & CStr(j)
                        End If
                        Try
                            ' ComponentCode is read only when there are exactly five attributes;
                            ' otherwise it is set to an empty string.
                            If xmlnode.Attributes.Count = 5 Then
                                accCmp.ComponentCode = xmlnode.Attributes.Item(4).InnerText
                            Else
                                accCmp.ComponentCode = String.Empty
                            End If
                        Catch ex As Exception

                        End Try

                        ' Accessories are added in the order of the XML nodes.
                        HydrwObject.Accessories.Add(accCmp)

                    Next
                End If

            Next
        End If
    End Sub

    ''' <summary>
    ''' Opens the entity by ID in its own transaction and returns its property XML text. On any
    ''' failure the transaction is aborted and an empty string is returned.
    ''' </summary>
    Private Function GetPropertiesXMLStringFromEntity(ByVal oEntityID As ObjectId) As String

        Dim XMLString As String = String.Empty
        Dim acTrans As Transaction
        acTrans = acDocument.TransactionManager.StartTransaction
        Dim acEntity As Entity = Nothing
        Try
            Try
                acEntity = CType(acTrans.GetObject(oEntityID, OpenMode.ForRead), Entity)
                Dim oResultbuffer As ResultBuffer = GetXRecordData(acEntity)
                XMLString = GetStrFromBuffer(oResultbuffer)
                ' The transaction is committed only after the string has been extracted; a read
                ' failure aborts it instead.
                acTrans.Commit()
            Catch ex As System.Exception
                acTrans.Abort()
            End Try
        Finally
            ' The Finally runs on both the success and the failure path, once the commit or abort
            ' has happened.
            If acEntity IsNot Nothing Then acEntity.Dispose()
            acTrans.Dispose()
        End Try

        Return XMLString

    End Function


    ''' <summary>
    ''' Same result as the ObjectId overload, for an entity the caller has already opened inside its
    ''' own transaction. Exceptions are not caught here.
    ''' </summary>
    Private Function GetPropertiesXMLStringFromEntity(ByVal oEntity As Entity) As String

        Dim oResultbuffer As ResultBuffer = GetXRecordData(oEntity)
        Dim xmlstring As String = GetStrFromBuffer(oResultbuffer)
        oResultbuffer = Nothing
        Return xmlstring
    End Function


    ''' <summary>
    ''' Reads the XData registered under AppName, not the Xrecord, and converts it with the same
    ''' GetStrFromBuffer used for the property XML.
    ''' </summary>
    Public Function ReadEntityXDataAsString(ByVal oEntity As Entity, ByVal AppName As String) As String

        Dim oResultbuffer As ResultBuffer = oEntity.GetXDataForApplication(AppName)
        Dim XmlString As String = GetStrFromBuffer(oResultbuffer)
        oResultbuffer = Nothing
        Return XmlString

    End Function

    ''' <summary>
    ''' Rebuilds the accessory list from the entity's property XML, including each accessory's
    ''' properties and linked data. It always returns a collection: empty for empty or unparsable
    ''' XML, and holding only the accessories finished before the error if a later step throws,
    ''' since the outer Catch swallows everything.
    ''' </summary>
    Public Function ReadAccessory(ByVal oEntity As Entity) As HyDrawSystem.Accessories

        Dim ObjAccessoriesNew As New HyDrawSystem.Accessories
        Dim ObjAccessories As New HyDrawSystem.Accessories
        Try

            Dim XMLString As String = GetPropertiesXMLStringFromEntity(oEntity)
            If XMLString <> String.Empty Then

                Dim document As New Xml.XmlDocument
                Try
                    ' Bad XML returns the still-empty collection rather than raising.
                    document.LoadXml(XMLString)
                Catch ex As Exception
                    Return ObjAccessoriesNew
                End Try

                Dim xmlnode As Xml.XmlNode
                If document.ChildNodes.Item(0).ChildNodes.Count > 0 Then
                    For intCount As Integer = 0 To document.ChildNodes.Item(0).ChildNodes.Count - 1

                        'Accessories
                        If document.ChildNodes.Item(0).ChildNodes.Item(intCount).Name = strAccessories Then
                            For intCount2 As Integer = 0 To document.ChildNodes.Item(0).ChildNodes.Item(intCount).ChildNodes.Count - 1
                                ' Unlike PopulateData, the accessory starts as a fresh object and
                                ' is filled entirely from the XML.
                                Dim accCmp As HyDrawSystem.Accessory = New HyDrawSystem.Accessory

                                accCmp.ComponentType = document.ChildNodes.Item(0).ChildNodes.Item(intCount).ChildNodes.Item(intCount2).Attributes.Item(0).InnerText
                                accCmp.Application = document.ChildNodes.Item(0).ChildNodes.Item(intCount).ChildNodes.Item(intCount2).Attributes.Item(1).InnerText
                                accCmp.ItemID.Value = document.ChildNodes.Item(0).ChildNodes.Item(intCount).ChildNodes.Item(intCount2).Attributes.Item(2).InnerText

                                ' Same positional rule as in PopulateData: exactly four attributes
                                ' supply NameID; otherwise it is generated from strAccessoryID and
                                ' the node's index.
                                If document.ChildNodes.Item(0).ChildNodes.Item(intCount).ChildNodes.Item(intCount2).Attributes.Count = 4 Then
                                    accCmp.NameID = document.ChildNodes.Item(0).ChildNodes.Item(intCount).ChildNodes.Item(intCount2).Attributes.Item(3).InnerText
                                Else
                                    accCmp.NameID = strAccessoryID & CStr(intCount2)
                                End If
                                Try
                                    If document.ChildNodes.Item(0).ChildNodes.Item(intCount).ChildNodes.Item(intCount2).Attributes.Count = 5 Then
                                        accCmp.ComponentCode = document.ChildNodes.Item(0).ChildNodes.Item(intCount).ChildNodes.Item(intCount2).Attributes.Item(4).InnerText
                                    Else
                                        accCmp.ComponentCode = String.Empty
                                    End If
                                Catch ex As Exception

                                End Try

                                Dim accNode As Xml.XmlNode = document.ChildNodes.Item(0).ChildNodes.Item(intCount).ChildNodes.Item(intCount2)
                                '-----------------------Read Accessory properties-------------------------
                                Dim objAccProperty As HyDrawSystem.PropertySpec
                                ' The accessory's first child element holds its properties. An
                                ' accessory node with no children throws here and ends the whole
                                ' read through the outer Catch.
                                For Each xmlnode In accNode.ChildNodes(0).ChildNodes

                                    objAccProperty = New HyDrawSystem.PropertySpec
                                    ' InternalName, DisplayName and Value are required.
                                    ' UnitCategory, DisplayInDrawing, SortKey and DataType are
                                    ' optional, and each one that fails leaves its default.
                                    objAccProperty.InternalName = xmlnode.Attributes.GetNamedItem(strInternalName).InnerText
                                    objAccProperty.Name = xmlnode.Attributes.GetNamedItem(strDisplayName).InnerText
                                    objAccProperty.Value = xmlnode.Attributes.GetNamedItem(strValue).InnerText
                                    objAccProperty.InitalValue = objAccProperty.Value

                                    objAccProperty.Visible = True

                                    Try
                                        objAccProperty.UnitCategory = CInt(xmlnode.Attributes.GetNamedItem(strUnitCategory).InnerText)
                                    Catch ex As Exception
                                    End Try

                                    Try
                                        objAccProperty.Displayable = CBool(xmlnode.Attributes.GetNamedItem(strDisplayInDrawing).InnerText)
                                    Catch ex As Exception
                                    End Try

                                    Try
                                        objAccProperty.SortKey = CInt(xmlnode.Attributes.GetNamedItem(strSortKey).InnerText)
                                    Catch ex As Exception

                                    End Try

                                    Try
                                        ' DataType must parse as an integer. ShowList is set
                                        ' inside the same Try, so a bad DataType leaves both
                                        ' unset.
                                        objAccProperty.Datatype = CInt(xmlnode.Attributes.GetNamedItem(strDataType).InnerText)
                                        If objAccProperty.Datatype = HyDrawSystem.PropertySpec.EnumDataType.SelectList Then
                                            objAccProperty.ShowList = True
                                        End If
                                    Catch ex As Exception

                                    End Try

                                    ' A property whose InternalName is "ItemID" replaces
                                    ' accCmp.ItemID as a whole object, overriding the value taken
                                    ' from the third attribute. All other properties go to the
                                    ' accessory's model data.
                                    Select Case objAccProperty.InternalName
                                        Case strItemIDIntName
                                            accCmp.ItemID = objAccProperty

                                        Case Else
                                            accCmp.ModelData.AddProperty(objAccProperty)
                                    End Select
                                    objAccProperty = Nothing
                                Next

                                ' A second child element, when present, is read as the accessory's
                                ' linked data; with only one child, LinkedData is left as
                                ' constructed.
                                If Not accNode.ChildNodes.Count <= 1 Then
                                    Dim ObjLinkeddata1 As HyDrawSystem.LinkedData = Me.GetLinkedDataFromXMLNode(accNode.ChildNodes.Item(1))
                                    accCmp.LinkedData = ObjLinkeddata1
                                End If
                                ' Accessories are added in XML order, with the second Add argument
                                ' False.
                                ObjAccessoriesNew.Add(accCmp, False)
                                accCmp = Nothing
                            Next
                        End If
                    Next
                End If
            End If
        Catch ex As Exception

        End Try
        Return ObjAccessoriesNew
    End Function

    ''' <summary>
    ''' Builds internal properties from each child element's InternalName, DisplayName and Value. It
    ''' returns Nothing for a Nothing node, and an empty collection for a node without children.
    ''' </summary>
    Private Function GetInternalPropertyDataFromXMLNode(ByVal InternalPropsXMLNode As Xml.XmlNode) As HyDrawSystem.InternalProps
        If InternalPropsXMLNode Is Nothing Then
            Return Nothing
        End If

        Dim ObjInternalProps As New HyDrawSystem.InternalProps
        Dim objModelProperty As HyDrawSystem.PropertySpec
        Dim xmlnode As Xml.XmlNode


        For i As Integer = 0 To InternalPropsXMLNode.ChildNodes.Count - 1
            objModelProperty = New HyDrawSystem.PropertySpec
            xmlnode = InternalPropsXMLNode.ChildNodes.Item(i)
            ' No Try here: a child missing one of the three attributes throws to the caller.
            objModelProperty.InternalName = xmlnode.Attributes.GetNamedItem(strInternalName).InnerText
            objModelProperty.Name = xmlnode.Attributes.GetNamedItem(strDisplayName).InnerText
            objModelProperty.Value = xmlnode.Attributes.GetNamedItem(strValue).InnerText
            objModelProperty.InitalValue = objModelProperty.Value

            ' InitalValue is copied from Value before adding, so the loaded value is kept as the
            ' starting point.
            ObjInternalProps.AddProperty((objModelProperty))
        Next

        Return ObjInternalProps
    End Function

    ''' <summary>
    ''' Builds a ModelData from a model-data element, reading the same attributes as the model
    ''' branch of PopulateData. It returns Nothing for a Nothing node.
    ''' </summary>
    Private Function GetModelDataFromXMLNode(ByVal ModelDataXMLNode As Xml.XmlNode) As HyDrawSystem.ModelData
        If ModelDataXMLNode Is Nothing Then
            Return Nothing
        End If

        Dim objModeldata As New HyDrawSystem.ModelData
        Dim objModelProperty As HyDrawSystem.PropertySpec
        Dim xmlnode As Xml.XmlNode

        For i As Integer = 0 To ModelDataXMLNode.ChildNodes.Count - 1
            objModelProperty = New HyDrawSystem.PropertySpec
            xmlnode = ModelDataXMLNode.ChildNodes.Item(i)

            ' The flag is fixed at True, so the first branch always runs and every property starts
            ' with Displayable False.
            Dim IsISODisplayProp As Boolean = True
            If IsISODisplayProp Then
                objModelProperty.Displayable = False
            Else
                objModelProperty.Displayable = True
            End If
            ' InternalName, DisplayName, Value, DataType and SortKey are required; a missing one
            ' throws to the caller.
            objModelProperty.InternalName = xmlnode.Attributes.GetNamedItem(strInternalName).InnerText
            objModelProperty.Name = xmlnode.Attributes.GetNamedItem(strDisplayName).InnerText
            objModelProperty.Value = xmlnode.Attributes.GetNamedItem(strValue).InnerText
            objModelProperty.Datatype = xmlnode.Attributes.GetNamedItem(strDataType).InnerText
            objModelProperty.InitalValue = objModelProperty.Value
            objModelProperty.SortKey = xmlnode.Attributes.GetNamedItem(strSortKey).InnerText
            Try
                ' UnitCategory is optional; a missing or non-integer attribute leaves the default.
                objModelProperty.UnitCategory = CInt(xmlnode.Attributes.GetNamedItem(strUnitCategory).Value)
            Catch ex As Exception

            End Try
            objModelProperty.Visible = True
            If objModelProperty.Datatype = HyDrawSystem.PropertySpec.EnumDataType.SelectList Then
                objModelProperty.ShowList = True
            End If
            Try
                ' A missing DisplayInDrawing attribute leaves Displayable False from above.
                ' Otherwise Displayable is set from a case-insensitive comparison of the text with
                ' "TRUE".
                Dim temp = xmlnode.Attributes.GetNamedItem(strDisplayInDrawing).InnerText
                If temp.ToUpperInvariant = "TRUE" Then
                    objModelProperty.Displayable = True
                Else
                    objModelProperty.Displayable = False
                End If
            Catch ex As Exception

            End Try


            ' Properties are added in the order of the child elements.
            objModeldata.AddProperty((objModelProperty))
        Next

        Return objModeldata

    End Function

    ''' <summary>
    ''' Opens the ID as a BlockReference and delegates to the GetItemID overload that takes a block
    ''' reference and a transaction. A non-block entity fails the cast and, like any other error,
    ''' aborts the transaction and returns an empty string.
    ''' </summary>
    Public Function GetItemID(ByVal oEntityId As ObjectId) As String
        Dim strItemID As String = String.Empty
        ' The Using disposes the transaction on every path, after the Commit or the Abort inside
        ' it.
        Using acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction
            Try

                Dim acBlkRef As Autodesk.AutoCAD.DatabaseServices.BlockReference = CType(acTrans.GetObject(oEntityId, OpenMode.ForRead), Autodesk.AutoCAD.DatabaseServices.BlockReference)
                strItemID = GetItemID(acBlkRef, acTrans)
                acTrans.Commit()
            Catch ex As System.Exception
                acTrans.Abort()
            End Try

        End Using

        Return strItemID
    End Function

End Class
