Option Strict Off
Imports System.Exception
Imports System.Math
Imports System.Convert
Imports System.Collections.Generic
Imports System.Security.Cryptography

Imports System.Xml
Imports System.Xml.Linq
Imports System.Xml.XPath
Imports System.Xml.Serialization

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

Imports HyDrawCAD_CommonFunction.CommonFunctionGeneral
Imports HyDrawCAD_CommonFunction.CommonFunctionAutoCAD


Partial Public Class SymbolProperty

	'Private Properties
	''' <summary>
	''' Builds an Accessories collection from the XML stored under "SystemAccesory". It returns an
	''' empty collection when nothing is stored or the text is empty, so callers never get Nothing
	''' from this path.
	''' </summary>
	Public Function ReadSystemAccessory() As HyDrawSystem.Accessories

		Dim oAccessories As New HyDrawSystem.Accessories
		Dim SystemAccesoryResBuf As ResultBuffer = ReadSystemAccessory(acDocument, "SystemAccesory")
		If SystemAccesoryResBuf Is Nothing Then Return oAccessories

		Dim SAStr As String = GetStrFromBuffer(SystemAccesoryResBuf)
		If SAStr <> String.Empty Then
			Dim xmlDoc As New XmlDocument()
			Try
				xmlDoc.LoadXml(SAStr)
			Catch ex As Exception

			End Try

			' Each child of the document's first node is one accessory element. An element with no
			' children yields no accessories.
			If xmlDoc.ChildNodes.Item(0).ChildNodes.Count > 0 Then
				Dim xmlSysNode As Integer
				For xmlSysNode = 0 To (xmlDoc.ChildNodes.Item(0).ChildNodes.Count - 1)
					Dim oAccessory As New HyDrawSystem.Accessory
					' The ID comes from the loop index, not from the XML. Reordering or removing
					' elements therefore shifts the IDs of the accessories that follow.
					oAccessory.NameID = strAccessoryID & CStr(xmlSysNode)
					' Attributes are read by position (0 component type, 1 application, 2 item
					' ID), so their order in the stored element matters.
					oAccessory.ComponentType = xmlDoc.ChildNodes.Item(0).ChildNodes.Item(xmlSysNode).Attributes(0).InnerText
					oAccessory.Application = xmlDoc.ChildNodes.Item(0).ChildNodes.Item(xmlSysNode).Attributes(1).InnerText
					oAccessory.ItemID.Value = xmlDoc.ChildNodes.Item(0).ChildNodes.Item(xmlSysNode).Attributes(2).InnerText
					Dim XmlCurrentNode As XmlNode = xmlDoc.ChildNodes.Item(0).ChildNodes.Item(xmlSysNode)
					Dim AccessoryXmlSpecNode As XmlNode
					' The first child of an accessory element holds its property elements, and
					' each one becomes a PropertySpec.
					For Each AccessoryXmlSpecNode In XmlCurrentNode.ChildNodes.Item(0).ChildNodes
						Dim propSpec As New HyDrawSystem.PropertySpec
						propSpec.InternalName = AccessoryXmlSpecNode.Attributes.GetNamedItem(strInternalName).InnerText
						propSpec.Name = AccessoryXmlSpecNode.Attributes.GetNamedItem(strDisplayName).InnerText
						propSpec.Value = AccessoryXmlSpecNode.Attributes.GetNamedItem(strValue).InnerText
						' Keeps the loaded value alongside Value, so both start out equal.
						propSpec.InitalValue = propSpec.Value
						propSpec.Visible = True
						' Each optional attribute has its own Try. A missing attribute makes
						' GetNamedItem return Nothing, and the InnerText access then throws. A
						' missing or non-numeric attribute keeps the PropertySpec default without
						' stopping the other attributes.
						Try
							propSpec.Displayable = CBool(AccessoryXmlSpecNode.Attributes.GetNamedItem(strDisplayInDrawing).InnerText)
						Catch ex As Exception

						End Try
						Try
							propSpec.SortKey = CInt(AccessoryXmlSpecNode.Attributes.GetNamedItem(strSortKey).InnerText)
						Catch ex As Exception

						End Try
						Try
							propSpec.Datatype = CInt(AccessoryXmlSpecNode.Attributes.GetNamedItem(strDataType).InnerText)
							' Only a data type equal to Dropdown turns on ShowList. Any other
							' value leaves ShowList at its default.
							If propSpec.Datatype = HyDrawSystem.PropertySpec.EnumDataType.SelectList Then
								propSpec.ShowList = True
							End If
						Catch ex As Exception

						End Try

						' A property whose internal name is "ItemID" replaces the ItemID set from
						' attribute 2 above. Every other property goes into ModelData, which must
						' really be a Properties instance or DirectCast throws.
						Select Case propSpec.InternalName
							Case strItemIDIntName
								oAccessory.ItemID = propSpec
							Case Else
								DirectCast(oAccessory.ModelData, HyDrawSystem.Properties).AddProperty(propSpec)
						End Select
					Next

					' A second child element, if present, carries the accessory's linked data.
					If XmlCurrentNode.ChildNodes.Count > 1 Then

						Dim oLinkedData As HyDrawSystem.LinkedData = GetLinkedDataFromXMLNode(XmlCurrentNode.ChildNodes.Item(1))
						oAccessory.LinkedData = oLinkedData

					End If

					oAccessories.Add(oAccessory, False)
				Next
			End If
		End If

		Return oAccessories

	End Function
	''' <summary>
	''' Copies the stored accessories into the target, choosing the call from the runtime type. A
	''' HyDSystem receives them in its Accessories, an Accessories collection receives them
	''' directly, and any other object is left untouched. Late binding under Option Strict Off makes
	''' these calls compile on Object.
	''' </summary>
	Public Sub ReadSystemAccessory(ByRef HydrwObject As Object)
		Dim oAccessories As HyDrawSystem.Accessories = ReadSystemAccessory()
		If oAccessories Is Nothing Then Return
		For Each oAccessory As HyDrawSystem.Accessory In oAccessories
			If TypeOf HydrwObject Is HyDrawSystem.HyDSystem Then
				HydrwObject.Accessories.Add(oAccessory, True)
			ElseIf TypeOf HydrwObject Is HyDrawSystem.Accessories Then
				HydrwObject.Add(oAccessory, True)
			End If
		Next

	End Sub

	''' <summary>
	''' Returns the data of the named Xrecord in the dictionary, or Nothing when the name is absent
	''' or the read fails for any reason.
	''' </summary>
	Private Function ReadDictionary(acTrans As Transaction, DictionaryIn As DBDictionary, XRecordName As String) As ResultBuffer

		Dim XrecIn As Xrecord
		Dim BufferOut As ResultBuffer = Nothing
		Try
			XrecIn = DictionaryIn.GetAt(XRecordName).GetObject(OpenMode.ForRead)
			BufferOut = XrecIn.Data
		Catch ex As Exception
		End Try

		Return BufferOut

	End Function
	''' <summary>
	''' Updates one property value of one symbol accessory and rewrites the whole "VESTHyDraw"
	''' record. Here the accessory list sits one level deeper, under a child named Accessories of
	''' the first node. Because the ID test compares case-insensitively as well, "accessoryid1"
	''' still matches index 1.
	''' </summary>
	Public Sub SaveAccessoryProperty(ByVal oEntity As Entity, ByVal AcceryID As String, ByVal PropSpec As HyDrawSystem.PropertySpec)

		Dim PropXMLStr As String = GetPropertiesXMLStringFromEntity(oEntity)
		Dim accessoryXmlTrans As Transaction = oTransactionManager.StartTransaction()
		Using accessoryXmlTrans
			Try

				Dim xmlDoc As New XmlDocument()
				' If the stored text cannot be parsed, nothing is written. Exit Sub inside Using
				' still disposes the aborted transaction.
				Try
					xmlDoc.LoadXml(PropXMLStr)
				Catch ex As Exception
					accessoryXmlTrans.Abort()
					Exit Sub
				End Try
				If xmlDoc.ChildNodes.Item(0).ChildNodes.Count > 0 Then
					Dim xmlSysNode As Integer
					For xmlSysNode = 0 To (xmlDoc.ChildNodes.Item(0).ChildNodes.Count - 1)
						If xmlDoc.ChildNodes.Item(0).ChildNodes.Item(xmlSysNode).Name = strAccessories Then
							Dim accSysNode As Integer
							For accSysNode = 0 To (xmlDoc.ChildNodes.Item(0).ChildNodes.Item(xmlSysNode).ChildNodes.Count - 1)
								If (AcceryID = strAccessoryID & CStr(accSysNode)) Or (AcceryID.ToUpperInvariant = (strAccessoryID.ToUpperInvariant & CStr(accSysNode))) Then
									Dim AccessoryPropNode As XmlNode
									For Each AccessoryPropNode In xmlDoc.ChildNodes.Item(0).ChildNodes.Item(xmlSysNode).ChildNodes.Item(accSysNode).ChildNodes.Item(0).ChildNodes
										Dim propname As String = AccessoryPropNode.Attributes.GetNamedItem(strInternalName).InnerText
										' Only the first property with a matching internal name is
										' changed. A Nothing value keeps the stored one, but the
										' record is still rewritten.
										If propname = PropSpec.InternalName Then
											If PropSpec.Value IsNot Nothing Then
												AccessoryPropNode.Attributes.GetNamedItem(strValue).InnerText = PropSpec.Value
											End If
											Exit For
										End If
									Next
								End If
							Next
						End If
					Next
				End If
				' The full document is written back, even when no accessory or property matched.
				Dim resxmlString As String = xmlDoc.InnerXml
				Dim rsltBuf As ResultBuffer = GetBufferFromString(resxmlString, "VESTHyDraw")
				AddXRecordData(accessoryXmlTrans, oEntity, rsltBuf)
				xmlDoc = Nothing
				accessoryXmlTrans.Commit()

			Catch ex As Exception
				accessoryXmlTrans.Abort()
			End Try

		End Using

	End Sub
	''' <summary>
	''' Updates one property of one envelope accessory. The XML is regenerated from ReadAccessory
	''' and GetAccessoriesString rather than taken from the record, and its first node holds the
	''' accessory elements directly. The ID comparison here is case-sensitive.
	''' </summary>
	Public Sub SaveEnvelopeAccessoryProperty(ByVal oEntity As Entity, ByVal AcceryID As String, ByVal PropSpec As HyDrawSystem.PropertySpec)

		Dim oAccessories As HyDrawSystem.Accessories = ReadAccessory(oEntity)
		Dim PropXMLStr As String = GetAccessoriesString(oAccessories, Nothing)
		Dim accessoryXmlTrans As Transaction = oTransactionManager.StartTransaction()
		Using accessoryXmlTrans
			Try

				Dim xmlDoc As New XmlDocument()
				Try
					xmlDoc.LoadXml(PropXMLStr)
				Catch ex As Exception
					accessoryXmlTrans.Abort()
					Exit Sub
				End Try
				If xmlDoc.ChildNodes.Item(0).ChildNodes.Count > 0 Then
					Dim accCount As Integer = xmlDoc.ChildNodes.Item(0).ChildNodes.Count
					Dim accSysNode As Integer
					For accSysNode = 0 To accCount
						If (AcceryID = strAccessoryID & CStr(accSysNode)) Then
							Dim AccessoryPropNode As XmlNode
							For Each AccessoryPropNode In xmlDoc.ChildNodes.Item(0).ChildNodes.Item(accSysNode).ChildNodes.Item(0).ChildNodes
								Dim propname As String = AccessoryPropNode.Attributes.GetNamedItem(strInternalName).InnerText
								If propname = PropSpec.InternalName Then
									If PropSpec.Value IsNot Nothing Then
										AccessoryPropNode.Attributes.GetNamedItem(strValue).InnerText = PropSpec.Value
									End If
									Exit For
								End If
							Next
						End If
					Next
				End If
				' After editing, the stored text of the "VESTHyDrawEnv" record goes through
				' RemovePropertiesSection and then AppendProperty with the Accessories name. The
				' resulting text, not just the accessories XML, replaces the record.
				Dim resxmlString As String = xmlDoc.InnerXml
				Dim existingBuf As ResultBuffer = GetXRecordData(accessoryXmlTrans, oEntity)

				Dim existingBufStrIn As String = GetStrFromBuffer(existingBuf)
				Dim existingBufStrOut As String = RemovePropertiesSection(existingBufStrIn, strAccessories)
				Dim StrWithAccessory As String = AppendProperty(existingBufStrOut, resxmlString, strAccessories)

				Dim rsltBuf As ResultBuffer = GetBufferFromString(StrWithAccessory, "VESTHyDrawEnv")
				' AddXRecordToEnvelope takes a Polyline, so a non-polyline entity fails the
				' implicit conversion. The outer Catch then aborts the transaction.
				AddXRecordToEnvelope(accessoryXmlTrans, oEntity, rsltBuf)
				xmlDoc = Nothing
				accessoryXmlTrans.Commit()

			Catch ex As Exception
				accessoryXmlTrans.Abort()
			End Try

		End Using

	End Sub
	''' <summary>
	''' Sets the ItemID attribute on the accessory element at the index encoded in AcceryID. The
	''' loop stops at the first match, and the envelope record is rewritten whether or not a match
	''' was found.
	''' </summary>
	Public Sub SaveEnvelopeAccessoryItemID(ByVal oEntity As Entity, ByVal AcceryID As String, ByVal ItemID As String)

		Dim oAccessories As HyDrawSystem.Accessories = ReadAccessory(oEntity)
		Dim PropXMLStr As String = GetAccessoriesString(oAccessories, Nothing)
		Dim accessoryXmlTrans As Transaction = oTransactionManager.StartTransaction()
		Using accessoryXmlTrans
			Try

				Dim xmlDoc As New XmlDocument()
				Try
					xmlDoc.LoadXml(PropXMLStr)
				Catch ex As Exception
					accessoryXmlTrans.Abort()
					Exit Sub
				End Try
				If xmlDoc.ChildNodes.Item(0).ChildNodes.Count > 0 Then
					Dim accSysNode As Integer
					Dim accCount As Integer = xmlDoc.ChildNodes.Item(0).ChildNodes.Count - 1
					For accSysNode = 0 To accCount
						Dim AcceryIDstr As String = strAccessoryID & CStr(accSysNode)
						If (AcceryID = AcceryIDstr) Then
							Dim AccessoryNode As XmlNode = xmlDoc.ChildNodes.Item(0).ChildNodes.Item(accSysNode)
							AccessoryNode.Attributes.GetNamedItem(strItemIDIntName).InnerText = ItemID
							Exit For
						End If
					Next
				End If
				Dim resxmlString As String = xmlDoc.InnerXml
				Dim existingBuf As ResultBuffer = GetXRecordData(accessoryXmlTrans, oEntity)

				Dim existingBufStrIn As String = GetStrFromBuffer(existingBuf)
				Dim existingBufStrOut As String = RemovePropertiesSection(existingBufStrIn, strAccessories)
				Dim StrWithAccessory As String = AppendProperty(existingBufStrOut, resxmlString, strAccessories)

				Dim rsltBuf As ResultBuffer = GetBufferFromString(StrWithAccessory, "VESTHyDrawEnv")
				AddXRecordToEnvelope(accessoryXmlTrans, oEntity, rsltBuf)

				xmlDoc = Nothing
				accessoryXmlTrans.Commit()

			Catch ex As Exception
				accessoryXmlTrans.Abort()
			End Try

		End Using

	End Sub
	''' <summary>
	''' Symbol version of the item ID update. oCompData is passed to GetAccessoriesString when the
	''' XML is generated, and the result goes into the "VESTHyDraw" record.
	''' </summary>
	Public Sub SaveAccessoryItemID(ByVal oEntity As Entity, ByVal AcceryID As String, ByVal ItemID As String, Optional oCompData As TalvaBex.ComponentData = Nothing)

		Dim oAccessories As HyDrawSystem.Accessories = ReadAccessory(oEntity)
		Dim PropXMLStr As String = GetAccessoriesString(oAccessories, oCompData)
		Dim accessoryXmlTrans As Transaction = oTransactionManager.StartTransaction()
		Using accessoryXmlTrans
			Try

				Dim xmlDoc As New XmlDocument()
				Try
					xmlDoc.LoadXml(PropXMLStr)
				Catch ex As Exception
					accessoryXmlTrans.Abort()
					Exit Sub
				End Try
				If xmlDoc.ChildNodes.Item(0).ChildNodes.Count > 0 Then
					Dim accSysNode As Integer
					Dim accCount As Integer = xmlDoc.ChildNodes.Item(0).ChildNodes.Count - 1
					For accSysNode = 0 To accCount
						Dim AcceryIDstr As String = strAccessoryID & CStr(accSysNode)
						If (AcceryID = AcceryIDstr) Then
							Dim AccessoryNode As XmlNode = xmlDoc.ChildNodes.Item(0).ChildNodes.Item(accSysNode)
							AccessoryNode.Attributes.GetNamedItem(strItemIDIntName).InnerText = ItemID
							Exit For
						End If
					Next
				End If
				Dim resxmlString As String = xmlDoc.InnerXml
				Dim existingBuf As ResultBuffer = GetXRecordData(accessoryXmlTrans, oEntity)

				Dim existingBufStrIn As String = GetStrFromBuffer(existingBuf)
				Dim existingBufStrOut As String = RemovePropertiesSection(existingBufStrIn, strAccessories)
				Dim StrWithAccessory As String = AppendProperty(existingBufStrOut, resxmlString, strAccessories)

				Dim rsltBuf As ResultBuffer = GetBufferFromString(StrWithAccessory, "VESTHyDraw")
				AddXRecordData(accessoryXmlTrans, oEntity, rsltBuf)
				xmlDoc = Nothing
				accessoryXmlTrans.Commit()

			Catch ex As Exception
				accessoryXmlTrans.Abort()
			End Try

		End Using

	End Sub
	''' <summary>
	''' Same update, but when useaccessdict is True the generated accessories XML is cached per
	''' ObjectId. The first call for an entity reads and stores it, and later calls reuse that text
	''' without reading the entity again. The edited XML is put back into the cache after commit.
	''' </summary>
	Public Sub SaveAccessoryItemID(ByVal oEntity As Entity, ByVal AcceryID As String, ByVal ItemID As String, ByVal oCompData As TalvaBex.ComponentData, ByRef accessdict As Dictionary(Of ObjectId, String), ByVal useaccessdict As Boolean)

		Dim oAccessories As HyDrawSystem.Accessories
		Dim PropXMLStr As String
		If useaccessdict AndAlso accessdict.Keys.Contains(oEntity.ObjectId) Then
			PropXMLStr = accessdict(oEntity.ObjectId)
		Else
			oAccessories = ReadAccessory(oEntity)
			PropXMLStr = GetAccessoriesString(oAccessories, oCompData)
			If useaccessdict Then accessdict(oEntity.ObjectId) = PropXMLStr
		End If
		Dim accessoryXmlTrans As Transaction = oTransactionManager.StartTransaction()
		Using accessoryXmlTrans
			Try

				Dim xmlDoc As New XmlDocument()
				Try
					xmlDoc.LoadXml(PropXMLStr)
				Catch ex As Exception
					accessoryXmlTrans.Abort()
					Exit Sub
				End Try
				If xmlDoc.ChildNodes.Item(0).ChildNodes.Count > 0 Then
					Dim accSysNode As Integer
					Dim accCount As Integer = xmlDoc.ChildNodes.Item(0).ChildNodes.Count - 1
					For accSysNode = 0 To accCount
						Dim AcceryIDstr As String = strAccessoryID & CStr(accSysNode)
						If (AcceryID = AcceryIDstr) Then
							Dim AccessoryNode As XmlNode = xmlDoc.ChildNodes.Item(0).ChildNodes.Item(accSysNode)
							AccessoryNode.Attributes.GetNamedItem(strItemIDIntName).InnerText = ItemID
							Exit For
						End If
					Next
				End If
				Dim resxmlString As String = xmlDoc.InnerXml
				Dim existingBuf As ResultBuffer = GetXRecordData(accessoryXmlTrans, oEntity)

				Dim existingBufStrIn As String = GetStrFromBuffer(existingBuf)
				Dim existingBufStrOut As String = RemovePropertiesSection(existingBufStrIn, strAccessories)
				Dim StrWithAccessory As String = AppendProperty(existingBufStrOut, resxmlString, strAccessories)

				Dim rsltBuf As ResultBuffer = GetBufferFromString(StrWithAccessory, "VESTHyDraw")
				AddXRecordData(accessoryXmlTrans, oEntity, rsltBuf)
				xmlDoc = Nothing
				accessoryXmlTrans.Commit()
				If useaccessdict Then accessdict(oEntity.ObjectId) = resxmlString

			Catch ex As Exception
				accessoryXmlTrans.Abort()
			End Try

		End Using

	End Sub
	''' <summary>
	''' Wraps the lookup in its own OpenCloseTransaction so callers need none. It returns Nothing
	''' whenever the lookup or the commit fails.
	''' </summary>
	Public Function GetXRecordData(ByVal oEntity As Entity) As ResultBuffer
		Dim XRecData As ResultBuffer = Nothing

		Using acTrans As OpenCloseTransaction = oTransactionManager.StartOpenCloseTransaction()
			Try
				XRecData = GetXRecordData(acTrans, oEntity)
				acTrans.Commit()
			Catch
				acTrans.Abort()
			End Try
		End Using

		Return XRecData

	End Function
	''' <summary>
	''' Picks the record by entity kind, "VESTHyDrawEnv" for envelopes and "VESTHyDraw" otherwise.
	''' It returns Nothing when the entity has no extension dictionary or the record is missing,
	''' because GetAt throws and the inner Catch handles it.
	''' </summary>
	Private Function GetXRecordData(Trans As Transaction, ByVal oEntity As Entity) As ResultBuffer

		Try
			Dim XRecDictionary As DBDictionary
			If oEntity.ExtensionDictionary.IsNull Then
				Return Nothing
			Else
				XRecDictionary = CType(Trans.GetObject(oEntity.ExtensionDictionary, OpenMode.ForRead), DBDictionary)
			End If

			Try
				Dim XRec As ObjectId
				If IsEnvelope(oEntity) Then
					XRec = XRecDictionary.GetAt("VESTHyDrawEnv")
				Else
					XRec = XRecDictionary.GetAt("VESTHyDraw")
				End If
				Dim XrecIn As Xrecord = CType(Trans.GetObject(XRec, OpenMode.ForRead), Xrecord)

				Return XrecIn.Data
			Catch
				Return Nothing
			Finally
				XRecDictionary.Dispose()
			End Try

		Catch
			Return Nothing
		End Try


	End Function
	''' <summary>
	''' Writes BufferIn into the entity's "VESTHyDraw" Xrecord and creates the extension dictionary
	''' and the record as needed. The entity must already be open through acTrans, because
	''' UpgradeOpen and DowngradeOpen switch it to write mode and back only around the dictionary
	''' creation.
	''' </summary>
	Friend Shared Sub AddXRecordData(acTrans As Transaction, acEntity As Entity, BufferIn As ResultBuffer)
		Try

			Dim XRecDictionary As DBDictionary
			If acEntity.ExtensionDictionary.IsNull Then
				acEntity.UpgradeOpen()
				acEntity.CreateExtensionDictionary()
				acEntity.DowngradeOpen()
			End If

			XRecDictionary = CType(acTrans.GetObject(acEntity.ExtensionDictionary, OpenMode.ForRead), DBDictionary)
			Try
				' GetAt throws when the record does not exist yet, and the Catch below uses that
				' to create it.
				Dim XRec As ObjectId = XRecDictionary.GetAt("VESTHyDraw")
				Dim XrecIn As Xrecord = CType(acTrans.GetObject(XRec, OpenMode.ForRead), Xrecord)
				XrecIn.UpgradeOpen()
				XrecIn.Data = BufferIn
				XrecIn.DowngradeOpen()
			Catch
				' The new Xrecord is stored in the dictionary and then registered with the
				' transaction, so committing acTrans makes it persistent.
				Dim XrecOut As Xrecord = New Xrecord()
				XrecOut.Data = BufferIn

				XRecDictionary.UpgradeOpen()
				XRecDictionary.SetAt("VESTHyDraw", XrecOut)
				XRecDictionary.DowngradeOpen()

				acTrans.AddNewlyCreatedDBObject(XrecOut, True)
			End Try

		Catch

		Finally
		End Try

	End Sub
	''' <summary>
	''' Same write-or-create steps as AddXRecordData, targeting the "VESTHyDrawEnv" record on a
	''' polyline. Failures are likewise swallowed.
	''' </summary>
	Private Sub AddXRecordToEnvelope(acTrans As Transaction, oEnvelope As Polyline, BufferIn As ResultBuffer)
		Try

			Dim XRecDictionary As DBDictionary
			If oEnvelope.ExtensionDictionary.IsNull Then
				oEnvelope.UpgradeOpen()
				oEnvelope.CreateExtensionDictionary()
				oEnvelope.DowngradeOpen()
			End If

			XRecDictionary = CType(acTrans.GetObject(oEnvelope.ExtensionDictionary, OpenMode.ForRead), DBDictionary)
			Try
				Dim XRec As ObjectId = XRecDictionary.GetAt("VESTHyDrawEnv")
				Dim XrecIn As Xrecord = CType(acTrans.GetObject(XRec, OpenMode.ForRead), Xrecord)
				XrecIn.UpgradeOpen()
				XrecIn.Data = BufferIn
				XrecIn.DowngradeOpen()
			Catch
				Dim XrecOut As Xrecord = New Xrecord()
				XrecOut.Data = BufferIn

				XRecDictionary.UpgradeOpen()
				XRecDictionary.SetAt("VESTHyDrawEnv", XrecOut)
				XRecDictionary.DowngradeOpen()

				acTrans.AddNewlyCreatedDBObject(XrecOut, True)
			End Try

		Catch
		End Try

	End Sub

End Class
