Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Interop.Common
Imports System.Linq
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Runtime
Imports System.Collections.Generic
Imports System.Xml
Imports Autodesk.AutoCAD.Windows
Imports HyDrawCAD2024_Utility
Imports VestLocalization
Imports System.Math
Imports System.Collections.ObjectModel
Imports HyDrawSystem
Imports VestLocalization.ResManager
Imports ObjectsManager
Imports HyDrawCAD2024_Utility.Settings
Imports System.Runtime.InteropServices.Marshal
Imports TalvaBex

Imports System.Windows.Forms
Imports TalvaBex.HyDrawGenData
Imports AppService.DrawingApp.Types
Partial Public Class SymbolProperty

#Region "Constants"

  ''' <summary>
  ''' Reads and writes symbol property data kept as XML text in Xrecords under an entity's extension
  ''' dictionary. Display properties come from a separate DisplayProperty Xrecord. Each is paired
  ''' with a visibility flag, worked out from envelope checks, block attributes or the port-symbol
  ''' check. Model and design groups are parsed from one property XML string into PropertySpec
  ''' collections. Saves read the current Xrecord string, replace or add a group section, and write
  ''' the combined string back in a single transaction, so a failure leaves the stored data
  ''' unchanged.
  ''' </summary>
  Private Const strItemIDTag As String = "ITEM#"
  Private Const strItemIDIntName As String = "ItemID"
  Private Const strAssyIDIntName As String = "AssemblyID"
  Private Const strDataSourceIntName As String = "DataSource"
  Private Const strContTypeIntName As String = "ConnectionType"
  Private Const strAddinSourceIDIntName As String = "AddinSourceID"
  Private Const strModelData As String = "ModelData"
  Private Const strDesignData As String = "DesignData"
  Private Const strLinkedData As String = "LinkedData"
  Private Const strDispProp As String = "DisplayProperty"
  Private Const strInternalProperties As String = "InternalProperties"
  Private Const strAccessories As String = "Accessories"
  Private Const strAccessoryID As String = "AccessoryID"
  Private Const strInternalName As String = "InternalName"
  Private Const strDisplayName As String = "DisplayName"
  Private Const strSortKey As String = "SortKey"
  Private Const strUnitCategory As String = "UnitCategory"
  Private Const strDisplayInDrawing As String = "DisplayInDrawing"
  Private Const strValue As String = "Value"
  Private Const strDataType As String = "DataType"
  Private Const strDisplayText As String = "DisplayText"
  Private Const strEnvelopeHandle As String = "EnvelopeHandle"
  Public Const DisplayTextAppName As String = "HyDrawEnvText"
  'Added 05//12//2013 
  Private Const strRootElement As String = "HyDrawEnveloope"
  'Ended 05//12//2013
#End Region 'Constants

  Private acDocument As Document 'Current Drawing

  ''' <summary>
  ''' Every read and save method here starts its transactions on this manager, so it must be
  ''' assigned before any of them is called; AttrefExist uses the transaction manager of
  ''' acDocument's database instead.
  ''' </summary>
  Private oTransactionManager As Autodesk.AutoCAD.DatabaseServices.TransactionManager
  Private Const BalloonXdataAppName As String = "HyDrawBalloon"
  Private Const OrificeBlockName As String = "ORIFICE"
  Private BalloonAlignmentTolerance As Double
#Region "Variables"

  Private oResManager As Global.VestLocalization.ResManager

  'Added on 27-07-2017

  ' Added on 28 July 2017
  Private oHyDrawData As TalvaBex.HyDrawGenData
  Private ObjCutility As CUtility
  Private ObjSettingsutility As Settings
  Private ObjhyDrawUnits As HyDrawUnits
#End Region 'variables

#Region "Methods"

#Region "Read Functions"

  ''' <summary>
  ''' Returns the DesignData group of the symbol's property XML; missing or malformed data is
  ''' handled as in ReadSymbolProperties.
  ''' </summary>
  Public Function ReadDesignProperties(ByVal oEntity As Entity) As HyDrawSystem.Properties
    Return ReadSymbolProperties(oEntity, strDesignData)
  End Function

  ''' <summary>
  ''' Same path as ReadDesignProperties but selects the ModelData group.
  ''' </summary>
  Public Function ReadModelProperties(ByVal oEntity As Entity) As HyDrawSystem.Properties
    Return ReadSymbolProperties(oEntity, strModelData)
  End Function

  ''' <summary>
  ''' This function parses the XRecord data and returns the properties in Symbol
  ''' </summary>
  ''' <param name="ObjID">Entity whoose property is read</param>
  ''' <remarks></remarks>
  Public Function ReadDisplayProperties(ByVal ObjID As ObjectId) As HyDrawSystem.DisplayProperties
    Dim oDisplayProperty As New HyDrawSystem.DisplayProperties

    ' The entity is opened here only to be passed on; the overload below starts its own
    ' transaction on the same manager, nested inside this one.
    Using oT As Transaction = oTransactionManager.StartTransaction

      Try
        Dim oEnt As Entity = oT.GetObject(ObjID, OpenMode.ForRead)
        oDisplayProperty = ReadDisplayProperties(oEnt)
        oEnt.Dispose()
        oT.Commit()
      Catch ex As System.Exception
        ' Any failure, such as an ObjectId that can't be opened, leaves the empty
        ' DisplayProperties created above as the result.
        oT.Abort()

      End Try


    End Using

    Return oDisplayProperty
  End Function

  ''' <summary>
  ''' This function parses the XRecord data and returns the properties in Symbol
  ''' </summary>
  ''' <param name="oEntity">Entity whoose property is read</param>
  ''' <remarks></remarks>
  Public Function ReadDisplayProperties(ByVal oEntity As Object) As HyDrawSystem.DisplayProperties
    Dim oResBuf As ResultBuffer = Nothing
    Dim strProperties As String = String.Empty
    Using oT As Transaction = oTransactionManager.StartTransaction

      Try
        ' If Environment haven't been stored, the extension dictionary
        ' will be null. So return NULL
        If (oEntity.ExtensionDictionary.IsNull) Then
          oResBuf = Nothing
        End If

        ' With no extension dictionary or no DisplayProperty entry, opening fails, the exception
        ' is caught and oResBuf stays Nothing; the Xrecord data is copied out here so it can be
        ' parsed after the transaction ends.
        Dim oDictionary As DBDictionary = DirectCast(oT.GetObject(oEntity.ExtensionDictionary, OpenMode.ForRead), DBDictionary)
        Try 'Get Property Data

          Dim oObjID As ObjectId = oDictionary.GetAt(strDispProp)
          Dim oXrec As Xrecord = DirectCast(oT.GetObject(oObjID, OpenMode.ForRead), Xrecord)
          oResBuf = oXrec.Data

        Catch

          oResBuf = Nothing

        End Try

        oT.Commit()
      Catch ex As System.Exception
        oT.Abort()
      End Try

    End Using

    ' Parsing happens outside the transaction; only a non-empty string is parsed, and XML that
    ' fails to load yields an empty collection.
    strProperties = MInsertSymbol.GetStrFromBuffer(oResBuf)

    Dim oProperty As New HyDrawSystem.DisplayProperties
    If (strProperties <> String.Empty) Then
      Dim oXmlDoc As New XmlDocument
      Try
        oXmlDoc.LoadXml(strProperties)
      Catch ex As System.Exception
        Return oProperty
      End Try
      If (oXmlDoc.ChildNodes.Count > 0) Then

        Dim N1 As System.Xml.XmlNode = Nothing
        Dim strInternalName As String

        Dim bVisibility As Boolean
        ' Each child of the root is one display property whose first attribute is the internal
        ' name and second the display name, taken by position rather than by attribute name.
        For i As Integer = 0 To oXmlDoc.ChildNodes.Item(0).ChildNodes.Count - 1

          strInternalName = oXmlDoc.ChildNodes.Item(0).ChildNodes.Item(i).Attributes(0).InnerText
          Dim strDisplayName As String = oXmlDoc.ChildNodes.Item(0).ChildNodes.Item(i).Attributes(1).InnerText

          ' Visibility is chosen in order: envelopes use the envelope check. Otherwise a block
          ' attribute whose tag matches the internal name ignoring case (internal name Pressure,
          ' tag PRESSURE) is checked on the drawing. Only when no such attribute exists does it
          ' fall back to CheckVisiblity with the port-symbol flag.
          If Me.IsEnvelope(oEntity) = True Then
            bVisibility = Me.IsEnvelopePropertyVisible(oEntity, strInternalName)
          Else
            If AttrefExist(CType(oEntity.ObjectId, ObjectId), strInternalName) = True Then
              bVisibility = Me.IsPropertyVisible(strInternalName, CType(oEntity.ObjectId, ObjectId))
            Else
              bVisibility = Me.CheckVisiblity(strInternalName, IsPortSymbol(oEntity))
            End If
          End If


          oProperty.Add(strInternalName, strDisplayName, bVisibility)
        Next


      End If
      oXmlDoc = Nothing
    End If

    Return oProperty

  End Function


  'Added on 25-09-2020 to guide in CDS Migration
  Private Function AttrefExist(ByVal SymbolId As ObjectId, ByVal InternalName As String) As Boolean
    ' Returns True when the symbol reference has an attribute whose tag equals InternalName
    ' ignoring case, stopping at the first match; if SymbolId is not a BlockReference the cast
    ' throws, the transaction is aborted and False is returned.
    Dim Exist As Boolean = False
    Using oTx As Transaction = acDocument.Database.TransactionManager.StartTransaction()
      Try

        Dim oTableBlock As BlockReference
        Dim attcol As AttributeCollection
        oTableBlock = oTx.GetObject(SymbolId, OpenMode.ForRead)
        attcol = oTableBlock.AttributeCollection
        For Each attid As ObjectId In attcol
          Dim attref As AttributeReference = oTx.GetObject(attid, OpenMode.ForRead)
          If attref.Tag.ToUpperInvariant = InternalName.ToUpperInvariant Then
            Exist = True
            Exit For
          End If
        Next
        oTx.Commit()
      Catch ex As System.Exception
        oTx.Abort()
      End Try
    End Using
    Return Exist
  End Function

  ''' <summary>
  ''' This function parses the XRecord data and returns the LinkedProps in Symbol
  ''' </summary>
  ''' <param name="oEntity">Entity whoose property is read</param>
  ''' <remarks></remarks>
  Public Function GetDisplayPropLinkedProps(ByVal oEntity As Object) As Microsoft.VisualBasic.Collection
    ' Collects the internal names of properties linked under each display property, from the same
    ' DisplayProperty Xrecord that ReadDisplayProperties parses, using an open-close transaction
    ' for the read.
    Dim oLinkedProps As New Microsoft.VisualBasic.Collection
    Dim oResBuf As ResultBuffer = Nothing
    Dim strProperties As String = String.Empty

    Using oT As Transaction = oTransactionManager.StartOpenCloseTransaction

      Try
        ' If Environment haven't been stored, the extension dictionary
        ' will be null. So return NULL
        If (oEntity.ExtensionDictionary.IsNull) Then
          oResBuf = Nothing
        End If

        Dim oDictionary As DBDictionary = DirectCast(oT.GetObject(oEntity.ExtensionDictionary, OpenMode.ForRead), DBDictionary)
        Try 'Get Property Data

          Dim oObjID As ObjectId = oDictionary.GetAt(strDispProp)
          Dim oXrec As Xrecord = DirectCast(oT.GetObject(oObjID, OpenMode.ForRead), Xrecord)
          oResBuf = oXrec.Data

        Catch

          oResBuf = Nothing

        End Try

        oT.Commit()
      Catch ex As System.Exception
        oT.Abort()
      End Try

    End Using

    strProperties = MInsertSymbol.GetStrFromBuffer(oResBuf)

    If (strProperties <> String.Empty) Then
      Dim oXmlDoc As New XmlDocument
      Dim strInternalName As String

      Try
        oXmlDoc.LoadXml(strProperties)
      Catch ex As System.Exception
        Return oLinkedProps
      End Try
      If (oXmlDoc.ChildNodes.Count > 0) Then

        Dim N1 As System.Xml.XmlNode = Nothing

        ' Each display property node may hold child nodes for its linked properties; the second
        ' attribute of each child, by position, is the linked internal name.
        For i As Integer = 0 To oXmlDoc.ChildNodes.Item(0).ChildNodes.Count - 1
          If (oXmlDoc.ChildNodes.Item(0).ChildNodes.Item(i).ChildNodes.Count > 0) Then
            For j As Integer = 0 To oXmlDoc.ChildNodes.Item(0).ChildNodes.Item(i).ChildNodes.Count - 1
              strInternalName = oXmlDoc.ChildNodes.Item(0).ChildNodes.Item(i).ChildNodes.Item(j).Attributes(1).InnerText
              ' The name is also the key, and Collection keys ignore case, so a name linked from
              ' several display properties, such as Flow under two of them, appears once.
              If Not oLinkedProps.Contains(strInternalName) Then
                oLinkedProps.Add(strInternalName, strInternalName)
              End If
            Next
          End If

        Next


      End If
    End If
    Return oLinkedProps

  End Function

  Public Sub ReadDisplayProp(ByVal oShape As Object, ByVal HydrwObject As Object)
    ' Appends each spec read from oShape to the late-bound Symbol.DisplayProperties of HydrwObject
    ' in XML order; nothing already there is cleared, and an unreadable symbol adds nothing.
    Dim props As HyDrawSystem.DisplayProperties
    props = ReadDisplayProperties(oShape)
    For Each oProp As HyDrawSystem.DisplayPropertySpec In props
      HydrwObject.Symbol.DisplayProperties.Add(oProp)
    Next
  End Sub
  ''' <summary>
  ''' This function parses the XRecord data and returns the properties in Symbol
  ''' </summary>
  ''' <param name="oEntity">Entity whoose property is read</param>
  ''' <param name="DataGroupName">Use one of the constants in the Collection</param>
  ''' <remarks></remarks>
  Public Function ReadSymbolProperties(ByVal oEntity As Entity, ByVal DataGroupName As String) As HyDrawSystem.Properties

    ' Only the first child of the root whose element name matches DataGroupName ignoring case is
    ' read; later groups with the same name are ignored.
    Dim oProperty As New HyDrawSystem.Properties
    Dim strProperties As String = GetPropertiesXMLStringFromEntity(oEntity)
    Dim oProperyLocal As HyDrawSystem.PropertySpec

    If (strProperties <> String.Empty) Then
      Dim oXmlDoc As New XmlDocument
      Try
        oXmlDoc.LoadXml(strProperties)
      Catch ex As System.Exception
      End Try
      ' If the XML failed to load, the lookup below throws and the empty collection is returned; a
      ' missing or unconvertible required attribute ends the loop the same way, but properties
      ' added before that node stay in the result.
      Try
        If (oXmlDoc.ChildNodes.Item(0).ChildNodes.Count > 0) Then
          For i As Integer = 0 To oXmlDoc.ChildNodes.Item(0).ChildNodes.Count - 1

            If ((oXmlDoc.ChildNodes.Item(0).ChildNodes.Item(i).Name.ToUpperInvariant) = DataGroupName.ToUpperInvariant) Then ' this refers to existing Datagroup

              For Each node As Object In oXmlDoc.ChildNodes.Item(0).ChildNodes(i).ChildNodes
                'Create new Property Speccification object
                oProperyLocal = New HyDrawSystem.PropertySpec
                '' reading property from Datagroup
                oProperyLocal.InternalName = node.Attributes.GetNamedItem(strInternalName).value
                oProperyLocal.Name = node.Attributes.GetNamedItem(strDisplayName).value
                oProperyLocal.Value = node.Attributes.GetNamedItem(strValue).value
                oProperyLocal.InitalValue = oProperyLocal.Value
                oProperyLocal.SortKey = CInt(node.Attributes.GetNamedItem(strSortKey).value)
                ' DataType must hold text that converts to the enum's numeric value, or the read
                ' stops here.
                oProperyLocal.Datatype = CType(node.Attributes.GetNamedItem(strDataType).value, Global.HyDrawSystem.PropertySpec.EnumDataType)
                Try
                  ' UnitCategory is optional; when it is absent or not numeric the spec keeps its
                  ' default.
                  oProperyLocal.UnitCategory = CInt(node.Attributes.GetNamedItem(strUnitCategory).value)
                Catch ex As System.Exception
                End Try
                ' Every property read here is marked Visible; Displayable carries the stored flag
                ' for showing it in the drawing.
                oProperyLocal.Visible = True
                oProperyLocal.Displayable = CBool(node.Attributes.GetNamedItem(strDisplayInDrawing).value)
                oProperty.AddProperty(oProperyLocal)
                oProperyLocal = Nothing
              Next
              Return oProperty
            End If
          Next
        End If


      Catch ex As System.Exception
      End Try

    End If

    Return oProperty

  End Function
  ''' <summary>
  ''' This function Saves property of the Symbol in XRecord
  ''' </summary>
  ''' <param name="oEntity">Entity whoose property is to be saved</param>
  ''' <param name="oCompData">Symbol property Collection</param>
  ''' <param name="oNodeName">Node Name like DesignData, ModelData, </param>
  ''' <remarks></remarks>

  Public Sub SaveSymbolProperties(ByVal oEntity As Entity, ByVal oCompData As HyDrawSystem.Properties, ByVal oNodeName As String)
    Dim DisplayTextSizeWithUnitString As String
    Dim DisplayTextHeight As Double = 0.15
    ''' Read Display Text Height saved in Symbols.hdb Sett ID = 10
    If ObjSettingsutility Is Nothing Then
      ' Settings are read once and cached in the field, so later saves reuse them.
      ObjSettingsutility = HyDrawCAD2024_Utility.CUtility.ReadData(acDocument)
    End If
    With ObjSettingsutility
      DisplayTextSizeWithUnitString = .DisplayTextSizeWithUnitString
      DisplayTextHeight = .DisplayTextSizeIN * 1.4 'In inches

    End With
    ' The group XML is built from the settings before the transaction starts.
    Dim strXmlString As String = GetPropertyString(oCompData, oNodeName, ObjSettingsutility)

    Using oT As Transaction = oTransactionManager.StartTransaction

      Try
        ' The old section named oNodeName is removed before the new one is appended, so the
        ' Xrecord never holds two sections of one group; ReadSymbolProperties would read only the
        ' first of them.
        Dim resbuf As ResultBuffer = GetXRecordData(oT, oEntity)
        Dim strData As String = GetStrFromBuffer(resbuf)
        '' Delete the already existing component data
        strData = RemovePropertiesSection(strData, oNodeName)
        '' Append to xRecord
        Dim strCombinedData As String = AppendProperty(strData, strXmlString, oNodeName)
        Dim oResBuffer As ResultBuffer = GetBufferFromString(strCombinedData, "VESTHyDraw")
        '' Add to XRecord of Entity
        AddXRecordData(oT, oEntity, oResBuffer)
        oT.Commit()

      Catch ex As System.Exception
        ' On any failure nothing is committed, so the stored Xrecord keeps its previous content.
        oT.Abort()

      End Try

    End Using

  End Sub

  ''' <summary>
  ''' Save all internal and LinkedProperties
  ''' </summary>
  ''' <param name="oEntity"></param>
  ''' <param name="oModelData"></param>
  ''' <remarks></remarks>
  Public Sub SaveAllSymbolProperties(ByVal oEntity As Entity, ByVal DrgSetting As Settings, ByVal oModelData As HyDrawSystem.Properties, ByVal DesignData As HyDrawSystem.Properties)

    ' Both ModelData and DesignData are written in one transaction, so either both sections are
    ' updated or neither is.
    Using oT As Transaction = oTransactionManager.StartTransaction

      Try
        Dim resbuf As ResultBuffer = GetXRecordData(oT, oEntity)
        Dim strData As String = GetStrFromBuffer(resbuf)
        Dim dict As New Dictionary(Of String, HyDrawSystem.Properties)

        ' Keys are the group element names, each paired with the properties to store under it.
        dict.Add(strModelData, oModelData)
        dict.Add(strDesignData, DesignData)
        strData = UpdatePropertiesSection(strData, dict)
        Dim oResBuffer As ResultBuffer = GetBufferFromString(strData, "VESTHyDraw")
        AddXRecordData(oT, oEntity, oResBuffer)
        oT.Commit()
      Catch ex As System.Exception
        oT.Abort()
      End Try

    End Using
  End Sub

  Public Sub AddIncludeAccInPLInternalProperty(ByVal oEntity As Entity)
    Dim oPropDoc As XmlDocument = New XmlDocument
    Dim xmlDoc As XmlDocument = New XmlDocument
    Using oT As Transaction = oTransactionManager.StartTransaction
      Try
        Dim resbuf As ResultBuffer = GetXRecordData(oT, oEntity)
        Dim strProp As String = GetStrFromBuffer(resbuf)
        Try
          oPropDoc.LoadXml(strProp)
        Catch ex As System.Exception
          ' Leaving the Using here disposes the uncommitted transaction, so invalid stored XML
          ' results in nothing being written.
          Exit Sub
        End Try


        Dim rfragment As XmlDocumentFragment = oPropDoc.CreateDocumentFragment
        Dim xNode1 As XmlNode = oPropDoc.DocumentElement.FirstChild
        ' Builds a Property element named IncludedAccessoriesinPartsList with Value True and empty
        ' SortKey and DataType, and appends it to the first child of the root, whichever group
        ' comes first in the stored XML.
        Dim xmlstring As String = "<Property"
        xmlstring += " InternalName = ""IncludedAccessoriesinPartsList"""
        xmlstring += " DisplayName = ""IncludedAccessoriesinPartsList"""
        xmlstring += " Value = ""True"""
        xmlstring += " SortKey = """ + String.Empty + """"
        xmlstring += " DataType = """ + String.Empty + """"

        xmlstring += "></Property>"
        rfragment.InnerXml = xmlstring
        ' No check is made for an existing entry, so each call appends another element.
        oPropDoc.DocumentElement.FirstChild.AppendChild(rfragment)

        ' The whole document, including sections not touched here, is written back to the Xrecord.
        Dim oResBuffer As ResultBuffer = GetBufferFromString(oPropDoc.InnerXml, "VESTHyDraw")
        AddXRecordData(oT, oEntity, oResBuffer)
        oT.Commit()
      Catch ex As System.Exception
        oT.Abort()
      End Try
    End Using

  End Sub
#End Region 'Read Functions


#End Region 'Methods
End Class
