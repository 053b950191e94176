Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices
Imports TalvaBex

Imports HyDrawSystem.DisplayProperties
Imports HyDrawSystem.PropertySpec
Imports HyDrawSystem.ModelData
Imports System.Collections.Generic
Imports System.Data
Imports HyDrawSystem.SymbolInstance
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports HyDrawCAD2024_Utility
Imports Autodesk.AutoCAD.GraphicsInterface
Imports VestLocalization 'AddinTranslation
Imports HyDrawSystem.Utilities

Partial Public Class CInsertSymbol

    Dim mvarAskInsertionPoint As Boolean = True
    Dim mvarInsertAfterBuildSymbol As Boolean = False
    Dim mvarIsSubSystem As Boolean = False
    Dim mvrItemID As String = String.Empty
    Dim mvrAssemblyID As String = String.Empty
    Dim CommandStatus As Boolean = False

    Private AttDefAdded As Boolean = False
    Public angleR As Double = 0
    Public flipVert As Boolean = False
    Public flipHorz As Boolean = False

    Public Sub New()
        MyBase.New()

        Class_Initialize_Renamed()
        ' The instance is bound to whichever document is active when it is constructed; the
        ' transaction manager, settings and unit helper below all come from that document.
        oDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        oTransactionManager = oDocument.Database.TransactionManager
        ObjCutility = New HyDrawCAD2024_Utility.CUtility()

        ' Settings read here supply the drawing unit and application version used throughout XML
        ' generation.
        ObjSettingsutility = HyDrawCAD2024_Utility.CUtility.ReadData(oDocument)
        ObjhyDrawUnits = New HyDrawCAD2024_Utility.HyDrawUnits(oDocument, False)
        oResManager = New ResManager()
    End Sub


    ''' <summary>
    ''' Writes two blocks of data to oEntity in one transaction: the full component XML from
    ''' GenerateXMLString, split into binary chunks and handed to SymbolProperty.AddXRecordData, and
    ''' the short summary from GetxmlForXData, attached as extended data under the same application
    ''' name. CompProps and DesignProps are ByRef, so the property sets looked up during generation
    ''' come back to the caller. The entity must already be open in a transaction; it is upgraded to
    ''' write here.
    ''' </summary>
    Private Function AddProperties(ByRef strMsg As String, ByVal oEntity As Autodesk.AutoCAD.DatabaseServices.Entity, ByRef CompProps As HyDrawSystem.Properties, ByRef DesignProps As HyDrawSystem.Properties, ByVal oSymbProp As SymbolProperty, ByVal ApplicationId As Integer, Optional ByRef SymbolSource As HyDrawCAD2024_Utility.Settings.ESymbolSource = HyDrawCAD2024_Utility.Settings.ESymbolSource.eQube, Optional ByRef manufacturerName As String = "") As Boolean

        Dim AppName As String = "VESTHyDraw"

        ' XML is built before the transaction starts, so catalogue lookups happen outside it.
        Dim xmlstring As String = GenerateXMLString(oEntity, oSymbProp, CompProps, DesignProps, ApplicationId, SymbolSource, manufacturerName)
        Dim oTransaction As Transaction = oTransactionManager.StartTransaction()

        Dim typeCode As Short() = New Short(0) {}
        Dim typevalues As Object() = New Object(0) {}

        Dim i As Integer = 0
        Dim retBuf As New ResultBuffer
        Dim retbuf1 As ResultBuffer = Nothing
        Try

            ' An empty string is GenerateXMLString's signal that generation failed; leaving here
            ' writes nothing, and the Finally block still disposes the transaction.
            If xmlstring Is String.Empty Then Exit Function

            ' The first item names the registered application, so the binary chunks that follow
            ' are grouped under it.
            retBuf.Add(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), AppName))

            ' Create an instance of UTF8Encoding to convert our string
            ' to bytes for storing in XData
            Dim utf8encoding As New System.Text.UTF8Encoding
            Dim datachunk() As Byte
            ' Each chunk is at most 127 bytes, the limit for a 1004 binary chunk in DXF extended
            ' data.
            Dim byts(126) As Byte
            Dim bytpos As Integer = 0
            datachunk = utf8encoding.GetBytes(xmlstring)
            ' Number of chunks minus one; CInt rounds to nearest, but the loop still covers all
            ' bytes. For 300 bytes, 299/127 is about 2.35, giving 2, so three passes write 127,
            ' 127 and 46 bytes. When rounding goes up, the extra pass finds bytpos past the end
            ' and adds nothing.
            Dim numberOfDatachunksToRetrieve As Integer = CInt(((datachunk.Length) - 1) / 127)
            For i = 0 To numberOfDatachunksToRetrieve
                ' Full 127-byte chunks are taken while more than 127 bytes remain; the remainder,
                ' which may itself be exactly 127 bytes, goes through the Else branch.
                If (bytpos) < (datachunk.Length - 127) Then
                    Array.Copy(datachunk, bytpos, byts, 0, 127)
                    retBuf.Add(New TypedValue(1004, byts))
                    bytpos += 127
                Else
                    If (bytpos) < datachunk.Length Then

                        Dim lengthleft As Integer = datachunk.Length - bytpos

                        ' The buffer is resized to the exact remainder so the last chunk carries
                        ' no trailing zero bytes.
                        ReDim byts(lengthleft - 1)

                        Array.Copy(datachunk, bytpos, byts, 0, lengthleft)

                        retBuf.Add(New TypedValue(1004, byts))

                        ' Pushing bytpos past the end makes any later passes of the loop add
                        ' nothing.
                        bytpos += 127

                    End If
                End If
            Next
            ' The entity is opened for write only now, after the buffer is built, since both
            ' writes below modify it.
            oEntity.UpgradeOpen()
            SymbolProperty.AddXRecordData(oTransaction, oEntity, retBuf)

            ' The summary XML becomes a second buffer under the same application name, separate
            ' from the chunked component XML.
            retbuf1 = ObvaRia.SymbolProperty.GetBufferFromString(CStr(GetxmlForXData()), "VESTHyDraw")
            ObvaRia.SymbolProperty.AddXDataToEntity(oDocument, oTransaction, oEntity, retbuf1, "VESTHyDraw")
            oTransaction.Commit()
            AddProperties = True
        Catch ex As System.Exception
            ' Any failure in either write rolls back both, so the entity never keeps one without
            ' the other from this call.
            oTransaction.Abort()
            strMsg = ex.Message
        Finally
            oTransaction.Dispose()
            retBuf.Dispose()
            If retbuf1 IsNot Nothing Then retbuf1.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Builds a compact SymbolProperties document with five entries: component type, component type
    ''' group, sub-system flag, symbol type and symbol name. AddProperties stores it as the entity's
    ''' extended data alongside the fuller component XML.
    ''' </summary>
    Private Function GetxmlForXData() As Object
        Dim compTypeGroup As String
        Dim xmlstring As String = "<SymbolProperties>"
        'append componenttype
        xmlstring += "<Property"
        xmlstring += " InternalName = """ + "ComponentType" + """"
        xmlstring += " DisplayName = """ + "Component Type" + """"
        xmlstring += " Value = """ + ReplaceSpecialCharatersInXmlString(Me.ComponentType) + """"
        xmlstring += " SortKey = """ + String.Empty + """"
        xmlstring += " DataType = """ + String.Empty + """"
        xmlstring += "></Property>"

        'component group
        compTypeGroup = oCompData.GetComponentTypeGroupInternalName(Me.ComponentType)
        xmlstring += "<Property"
        xmlstring += " InternalName = """ + "ComponentTypeGroup" + """"
        xmlstring += " DisplayName = """ + "Component Group" + """"
        xmlstring += " Value = """ + ReplaceSpecialCharatersInXmlString(compTypeGroup) + """"
        xmlstring += " SortKey = """ + String.Empty + """"
        xmlstring += " DataType = """ + String.Empty + """"
        xmlstring += "></Property>"

        xmlstring += "<Property"
        xmlstring += " InternalName = """ + "IsSubSystem" + """"
        xmlstring += " DisplayName = """ + "IsSubSystem" + """"
        xmlstring += " Value = """ + CStr(IsSubSystem) + """"
        xmlstring += " SortKey = """ + String.Empty + """"
        xmlstring += " DataType = """ + String.Empty + """"
        xmlstring += "></Property>"

        xmlstring += "<Property"
        xmlstring += " InternalName = """ + "SymbolType" + """"
        xmlstring += " DisplayName = """ + "Symbol Type" + """"
        xmlstring += " Value = """ + Me.SymbolType + """"
        xmlstring += " SortKey = """ + String.Empty + """"
        xmlstring += " DataType = """ + String.Empty + """"
        xmlstring += "></Property>"

        xmlstring += "<Property"
        xmlstring += " InternalName = """ + "SymbolName" + """"
        xmlstring += " DisplayName = """ + "Symbol Name" + """"
        ' Only the text before the first dot is kept, so "Valve.dwg" gives "Valve" and
        ' "Pump.v2.dwg" gives "Pump".
        xmlstring += " Value = """ + If(Me.DrawingName Is Nothing, String.Empty, ReplaceSpecialCharatersInXmlString(Me.DrawingName.Split(CChar("."))(0))) + """"
        xmlstring += " SortKey = """ + String.Empty + """"
        xmlstring += " DataType = """ + String.Empty + """"
        xmlstring += "></Property>"

        xmlstring += "</SymbolProperties>"
        Return xmlstring
    End Function
    ''' <summary>
    ''' Chooses the property source for the component, then builds a Component XML document with
    ''' InternalProperties, ModelData and DesignData sections, and, for non-port, non-envelope
    ''' symbols, linked data and accessories. oCompProp and DesignProps are ByRef, so the caller
    ''' receives the sets looked up here. Any exception anywhere returns String.Empty, which
    ''' AddProperties treats as nothing to store.
    ''' </summary>
    Private Function GenerateXMLString(ByVal oEntity As Entity, ByVal oSymbolProp As SymbolProperty, ByRef oCompProp As HyDrawSystem.Properties, ByRef DesignProps As HyDrawSystem.Properties, ByVal ApplicationId As Integer, ByRef SymbolSource As HyDrawCAD2024_Utility.Settings.ESymbolSource, ByRef ManufacturerName As String) As String
        Try
            displayPropCol = New HyDrawSystem.DisplayProperties

            Dim oProperty As HyDrawSystem.PropertySpec
            Dim sampleValue As String
            Dim temp As String = String.Empty

            Dim settings As HyDrawCAD2024_Utility.Settings = ObjSettingsutility
            Dim DrawingUnit As HyDrawSystem.Utilities.EnumUnitType = settings.DrawingUnit

            ' Non-ports are looked up by part number when one is present and non-empty, otherwise
            ' by ModelCode; ports use the port catalogue with the drawing unit.
            If Not ComponentType.ToUpperInvariant = "PORT" Then
                If Not PartNumber Is Nothing Then
                    If PartNumber <> "" Then
                        oCompProp = oCompData.GetPropertiesInsertSymbolByPartNumber(ComponentType, ApplicationId, DrawingUnit, PartNumber)
                    Else
                        oCompProp = oCompData.GetPropertiesInsertSymbol(ComponentType, ApplicationId, DrawingUnit, ModelCode)
                    End If
                Else
                    oCompProp = oCompData.GetPropertiesInsertSymbol(ComponentType, ApplicationId, DrawingUnit, ModelCode)
                End If

                DesignProps = oCompData.GetComponentDesignPropertiesInsertSymbol(ComponentType, ApplicationId, DrawingUnit)
            Else
                oCompProp = oPortData.GetPortPropertiesInsertSymbol(settings.DrawingUnit)

                DesignProps = oPortData.GetPortDesignPropertiesInsertSymbol(settings.DrawingUnit)
            End If

            Dim lModelcode As String = String.Empty

            Try
                ' The model code is read once and reused for linked data and accessories; a
                ' missing ModelCode property throws and is caught, leaving it empty.
                If oCompProp.PropertyCount > 0 Then
                    lModelcode = oCompProp("ModelCode").Value
                End If
            Catch ex As Exception
                lModelcode = String.Empty
            End Try

            Dim str As String


            'append componenttype

            str = "<Component>"
            str += "<InternalProperties>"
            str += "<Property"
            str += " InternalName = """ + "ComponentType" + """"
            str += " DisplayName = """ + "Component Type" + """"
            str += " Value = """ + ReplaceSpecialCharatersInXmlString(Me.ComponentType) + """"
            str += " SortKey = """ + String.Empty + """"
            str += " DataType = """ + String.Empty + """"
            str += "></Property>"

            'append Symbol Source
            str += "<Property"
            str += " InternalName = """ + "SymbolSource" + """"
            str += " DisplayName = """ + "Symbol Source" + """"
            str += " Value = """ + SymbolSource.ToString() + """"
            str += " SortKey = """ + String.Empty + """"
            str += " DataType = """ + String.Empty + """"
            str += "></Property>"

            'append manufacturer name
            str += "<Property"
            str += " InternalName = """ + "ManufacturerName" + """"
            str += " DisplayName = """ + "Manufacturer Name" + """"
            str += " Value = """ + ReplaceSpecialCharatersInXmlString(ManufacturerName) + """"
            str += " SortKey = """ + String.Empty + """"
            str += " DataType = """ + String.Empty + """"
            str += "></Property>"

            'get Component Group
            Dim CompGroupInternalName As String = oCompData.GetComponentTypeGroupInternalName(ComponentType)

            'append Component Group
            str += "<Property"
            str += " InternalName = """ + "ComponentGroup" + """"
            str += " DisplayName = """ + "Component Group" + """"
            str += " Value = """ + ReplaceSpecialCharatersInXmlString(CompGroupInternalName) + """"
            str += " SortKey = """ + String.Empty + """"
            str += " DataType = """ + String.Empty + """"
            str += "></Property>"
            ' Every InternalProperties entry has empty SortKey and DataType, unlike the model and
            ' design entries, which carry numeric ones.
            Dim compCode As String = CStr(oCompData.GetComponentCodeFromComponentType(ComponentType))
            ' append Component Code
            str += "<Property"
            str += " InternalName = """ + "ComponentCode" + """"
            str += " DisplayName = """ + "Component Code" + """"
            str += " Value = """ + ReplaceSpecialCharatersInXmlString(compCode) + """"
            str += " SortKey = """ + String.Empty + """"
            str += " DataType = """ + String.Empty + """"
            str += "></Property>"

            'AppendIsSubSystem
            str += "<Property"
            str += " InternalName = """ + "IsSubSystem" + """"
            str += " DisplayName = """ + "IsSubSystem" + """"
            str += " Value = """ + CStr(IsSubSystem) + """"
            str += " SortKey = """ + String.Empty + """"
            str += " DataType = """ + String.Empty + """"
            str += "></Property>"

            'append symboltype
            str += "<Property"
            str += " InternalName = """ + "SymbolType" + """"
            str += " DisplayName = """ + "Symbol Type" + """"
            str += " Value = """ + Me.SymbolType + """"
            str += " SortKey = """ + String.Empty + """"
            str += " DataType = """ + String.Empty + """"
            str += "></Property>"

            'append SymbolName
            If IsNothing(Me.DrawingName) = False Then
                str += "<Property"
                str += " InternalName = """ + "SymbolName" + """"
                str += " DisplayName = """ + "Symbol Name" + """"
                str += " Value = """ + ReplaceSpecialCharatersInXmlString(Me.DrawingName.Split(CChar("."))(0)) + """"
                str += " SortKey = """ + String.Empty + """"
                str += " DataType = """ + String.Empty + """"
                str += "></Property>"
            End If

            'append Library Name
            If IsNothing(Me.DataLibrary) = False Then
                str += "<Property"
                str += " InternalName = """ + "LibraryName" + """"
                str += " DisplayName = """ + "Library Name" + """"
                str += " Value = """ + ReplaceSpecialCharatersInXmlString(Me.DataLibrary) + """"
                str += " SortKey = """ + String.Empty + """"
                str += " DataType = """ + String.Empty + """"
                str += "></Property>"
            End If

            ' append AddinSourceID
            str += "<Property"
            str += " InternalName = """ + "AddinSourceID" + """"
            str += " DisplayName = """ + "AddinSourceID" + """"
            ' A fixed value written for every component, whatever its type.
            str += " Value = """ + "21" + """"
            str += " SortKey = """ + String.Empty + """"
            str += " DataType = """ + String.Empty + """"
            str += "></Property>"

            ' append Application Version
            str += "<Property"
            str += " InternalName = """ + "AppVersion" + """"
            str += " DisplayName = """ + "Application Version" + """"
            str += " Value = """ + ObjSettingsutility.GetApplicationVersion + """"
            str += " SortKey = """ + String.Empty + """"
            str += " DataType = """ + String.Empty + """"
            str += "></Property>"

            ' Ports get no assembly ID or parts-list entries; all other types start with an empty
            ' assembly ID and both parts-list flags set to "True".
            If Not ComponentType.ToUpperInvariant = "PORT" Then
                'append assembly id
                str += "<Property"
                str += " InternalName = """ + "AssemblyID" + """"
                str += " DisplayName = """ + oResManager.GetString("AssemblyID") + """"
                str += " Value = """ + String.Empty + """"
                str += " SortKey = """ + String.Empty + """"
                str += " DataType = """ + String.Empty + """"
                str += "></Property>"

                'append Included in Parts List
                str += "<Property"
                str += " InternalName = """ + "IncludedinPartsList" + """"
                str += " DisplayName = """ + "IncludedinPartsList" + """"
                str += " Value = """ + "True" + """"
                str += " SortKey = """ + String.Empty + """"
                str += " DataType = """ + String.Empty + """"
                str += "></Property>"

                'append Included Accessories in Parts List
                str += "<Property"
                str += " InternalName = """ + "IncludedAccessoriesinPartsList" + """"
                str += " DisplayName = """ + "IncludedAccessoriesinPartsList" + """"
                str += " Value = """ + "True" + """"
                str += " SortKey = """ + String.Empty + """"
                str += " DataType = """ + String.Empty + """"
                str += "></Property>"
            End If

            str += "</InternalProperties>"

            temp = String.Empty
            Dim temp1 As String = String.Empty
            ' Recreated if cleared elsewhere, since every unit lookup below needs it.
            If ObjhyDrawUnits Is Nothing Then
                ObjhyDrawUnits = New HyDrawCAD2024_Utility.HyDrawUnits(oDocument, False)
            End If
            str += "<ModelData>"
            ' Each model property becomes one Property element carrying its unit category, primary
            ' and alternate units, and display flag.
            If Not oCompData Is Nothing Then
                For i As Integer = 0 To oCompProp.PropertyCount - 1
                    oProperty = oCompProp.GetItem(i)
                    str += "<Property"
                    str += " InternalName = " + """" + oProperty.InternalName + """"
                    str += " DisplayName = " + """" + ReplaceSpecialCharatersInXmlString(oProperty.Name) + """"
                    sampleValue = oProperty.Value
                    ' An empty Description falls back to the component type, so the drawing always
                    ' has some description text to show.
                    If sampleValue.Trim = String.Empty And oProperty.InternalName = "Description" Then
                        str += " Value = " + """" + ReplaceSpecialCharatersInXmlString(ComponentType) + """"
                    Else
                        str += " Value = " + """" + ReplaceSpecialCharatersInXmlString(oProperty.Value) + """"
                    End If
                    str += " SortKey = " + """" + CStr(oProperty.SortKey) + """"
                    ' The data type enum is written as its integer value.
                    str += " DataType = " + """" + CStr(CInt(oProperty.Datatype)) + """"
                    str += " UnitCategory = " + """" + CStr(oProperty.UnitCategory) + """"
                    ' PrimaryUnit comes from the call with True and AlternateUnit from the one
                    ' with False; temp and temp1 are read right after those calls for the matching
                    ' internal unit names.
                    str += " PrimaryUnit = " + """" + MInsertSymbol.GetUnitForInsertSymbol(oProperty.UnitCategory, temp, True, settings, ObjhyDrawUnits) + """"
                    str += " PmUnitInternalName = " + """" + temp + """"
                    str += " AlternateUnit = " + """" + MInsertSymbol.GetUnitForInsertSymbol(oProperty.UnitCategory, temp1, False, settings, ObjhyDrawUnits) + """"
                    str += " AltUnitInternalName = " + """" + temp1 + """"
                    str += " DisplayInDrawing = " + """" + oProperty.Displayable.ToString + """"
                    str += "></Property>"
                    ' Displayable properties are also collected into displayPropCol, keeping their
                    ' Visible flag.
                    If oProperty.Displayable = True Then
                        Dim oDisplayPropSpec As HyDrawSystem.DisplayPropertySpec = New HyDrawSystem.DisplayPropertySpec(oProperty.InternalName, oProperty.Name, oProperty.Visible)
                        displayPropCol.Add(oDisplayPropSpec)
                    End If
                    oProperty = Nothing
                Next
            End If
            str = str + "</ModelData>"

            'design data
            str += "<DesignData>"
            ' Same element layout as ModelData, but without the empty-Description fallback.
            If Not DesignProps Is Nothing Then
                For i As Integer = 0 To DesignProps.PropertyCount - 1
                    oProperty = DesignProps.GetItem(i)
                    str += "<Property"
                    str += " InternalName = " + """" + oProperty.InternalName + """"
                    str += " DisplayName = " + """" + ReplaceSpecialCharatersInXmlString(oProperty.Name) + """"
                    str += " Value = " + """" + ReplaceSpecialCharatersInXmlString(oProperty.Value) + """"
                    str += " SortKey = " + """" + CStr(oProperty.SortKey) + """"
                    str += " DataType = " + """" + CStr(CInt(oProperty.Datatype)) + """"
                    str += " UnitCategory = " + """" + CStr(oProperty.UnitCategory) + """"
                    str += " PrimaryUnit = " + """" + MInsertSymbol.GetUnitForInsertSymbol(oProperty.UnitCategory, temp, True, settings, ObjhyDrawUnits) + """"
                    str += " PmUnitInternalName = " + """" + temp + """"
                    str += " AlternateUnit = " + """" + MInsertSymbol.GetUnitForInsertSymbol(oProperty.UnitCategory, temp1, False, settings, ObjhyDrawUnits) + """"
                    str += " AltUnitInternalName = " + """" + temp1 + """"
                    str += " DisplayInDrawing = " + """" + oProperty.Displayable.ToString + """"
                    str += "></Property>"
                    If oProperty.Displayable = True Then
                        Dim oDisplayPropSpec As HyDrawSystem.DisplayPropertySpec = New HyDrawSystem.DisplayPropertySpec(oProperty.InternalName, oProperty.Name, oProperty.Visible)
                        displayPropCol.Add(oDisplayPropSpec)
                    End If
                    oProperty = Nothing
                Next
            End If
            str = str + "</DesignData>"

            ' This port test uses the resource manager's culture instead of the invariant one used
            ' above; envelopes are also skipped, so neither ports nor envelopes get linked data or
            ' accessory sections.
            If ComponentType.ToUpper(oResManager.GetEnCurrentCulture) <> "PORT" And Not oSymbolProp.IsEnvelope(oEntity) Then
                'Accessory and linkdata information is only stored for quick parts
                'assuming quickparts are the ones that have modelcode. This may change in future

                'append linked data information and property as string
                Dim strLinkedData As String = oSymbolProp.GetLinkedDataInfoasXMLtrings(lModelcode)
                str += strLinkedData

                ' Accessory
                Dim oAccessories As New HyDrawSystem.Accessories
                Dim oAccDataTable As DataTable
                ' Accessory rows are found through the ID of the model code read earlier; an empty
                ' model code still goes through this lookup.
                oAccDataTable = oCompData.GetLinkAccessoryData(oCompData.getModelCodeIDbyModelCode(lModelcode))

                Dim oModelData As HyDrawSystem.ModelData
                Dim oPropertySpec As HyDrawSystem.PropertySpec
                Dim oAccessoryObj As HyDrawSystem.Accessory
                Dim oAccModelCode As String
                Dim oAccAppID As Integer
                Dim Accessorycount As Integer = 0
                Dim quantity As Integer

                'get each model code
                For i As Integer = 0 To oAccDataTable.Rows.Count - 1
                    ' Columns read by position: 0 is the accessory model code, 4 the application
                    ' or component type ID, and 5 the quantity.
                    quantity = CInt(oAccDataTable.Rows(i).Item(5))
                    oAccModelCode = CStr(oAccDataTable.Rows(i).Item(0))
                    oAccAppID = CInt(oAccDataTable.Rows(i).Item(4))

                    'get properties of each accessory
                    Dim oAccPropTable As DataTable = oCompData.GetModelData(oAccAppID, oAccModelCode, settings.DrawingUnit, True)

                    ' One Accessory is built per unit of quantity. A row with quantity 3 yields
                    ' three separate objects with the same properties.
                    For x As Integer = 0 To quantity - 1
                        oModelData = New HyDrawSystem.ModelData
                        oAccessoryObj = New HyDrawSystem.Accessory
                        Dim oUnit As EnumUnitType = settings.DrawingUnit
                        ' Column 0 is skipped and only the first row of the property table is
                        ' read; a property that fails to convert is dropped by the empty Catch
                        ' without stopping the others.
                        For j As Integer = 1 To oAccPropTable.Columns.Count - 1
                            Try
                                oPropertySpec = New HyDrawSystem.PropertySpec
                                oPropertySpec.InternalName = oAccPropTable.Columns(j).ToString
                                oPropertySpec.Name = oCompData.GetPropertyDisplayname(oAccPropTable.Columns(j).ToString, oUnit)
                                oPropertySpec.Value = oAccPropTable.Rows(0).Item(j).ToString
                                oPropertySpec.InitalValue = oAccPropTable.Rows(0).Item(j).ToString
                                ' SortKey is the row index plus the copy index, so row 1, copy 2
                                ' gives 3; different accessories can therefore share a key.
                                oPropertySpec.SortKey = i + x
                                oPropertySpec.UnitCategory = oCompData.GetPropertyUnitCategoryID(oPropertySpec.InternalName)
                                oPropertySpec.Datatype = oCompData.GetPropertyDataTypeID(oPropertySpec.InternalName)
                                oModelData.AddProperty(oPropertySpec)
                            Catch ex As Exception

                            End Try
                        Next

                        oAccessoryObj.ModelData = oModelData
                        ' Linked data is fetched by the accessory's own ModelCode property, so
                        ' that column must be among the properties that loaded.
                        oAccessoryObj.LinkedData = oSymbolProp.GetDataLinkedToModel(oModelData.Item("ModelCode").Value)
                        oAccessoryObj.ComponentType = oCompData.GetCompTypeFromCompTypeID(oAccAppID)
                        ' The counter runs across all rows and copies, giving AccessoryID0,
                        ' AccessoryID1 and so on, unique within this component.
                        oAccessoryObj.NameID = "AccessoryID" + CStr(Accessorycount)
                        oAccessoryObj.ComponentCode = CStr(oCompData.GetComponentCodeFromComponentType(oAccessoryObj.ComponentType))
                        oAccessories.Add(oAccessoryObj, False)
                        Accessorycount += 1
                    Next

                Next

                If oAccessories.Count > 0 Then
                    Dim oFLinkedAccessories As HyDrawSystem.FLinkedAccessories
                    oFLinkedAccessories = New HyDrawSystem.FLinkedAccessories
                    ' Runs only when accessories exist and receives the collection before
                    ' serialization, so whatever it leaves in oAccessories is what
                    ' GetAccessoriesString writes below.
                    oFLinkedAccessories.SelectLinkedAccessories(oAccessories, lModelcode, SymbolType, settings.DrawingUnit, False)
                    oFLinkedAccessories = Nothing
                End If

                ''append datain xml format
                str += oSymbolProp.GetAccessoriesString(oAccessories)
                oAccessories = Nothing
                oAccDataTable = Nothing
                oModelData = Nothing
            End If


            str += "</Component>"
            Return str
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Escapes the five XML-reserved characters so values can sit inside double-quoted attributes.
    ''' The ampersand is replaced first; replacing it later would turn the "&amp;lt;" just produced
    ''' into "&amp;amp;lt;". For example, "A&amp;B&lt;C" becomes "A&amp;amp;B&amp;lt;C". A Nothing
    ''' argument throws, which the callers' Catch blocks turn into an empty result or an aborted
    ''' transaction.
    ''' </summary>
    Private Function ReplaceSpecialCharatersInXmlString(s As String) As String

        s = s.Replace("&", "&amp;")
        s = s.Replace("<", "&lt;")
        s = s.Replace(">", "&gt;")
        s = s.Replace("""", "&quot;")
        s = s.Replace("'", "&apos;")

        Return s
    End Function

End Class
