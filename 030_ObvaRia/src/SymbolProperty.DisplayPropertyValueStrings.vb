Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Colors
Imports System.Runtime.InteropServices
Imports HyDrawSystemUtilities.CommonLibrary
Imports HyDrawSystemUtilities.CommonUserInterface
Imports HyDrawSystemUtilities.UIAttributes_CCtrl
Imports HyDrawSystemUtilities.MInsertSymbol
Imports HyDrawSystemUtilities.PSymbolProperty
Imports HyDrawSystemUtilities.PUserPreference
Imports Autodesk.AutoCAD.Internal
Imports Autodesk.AutoCAD.EditorInput
Imports System.ComponentModel
Imports System.Drawing.Image
Imports Autodesk.AutoCAD.GraphicsInterface
Imports System.Windows.Forms


Partial Public Class SymbolProperty

    ''' <summary>
    ''' Returns the concatenated display text for one display property and appends one Property
    ''' element per underlying property row to xmlPropString, which keeps whatever it held before
    ''' the call.
    ''' </summary>
    Private Function GetDispPropValue(ByRef xmlPropString As String, ByVal PropInternalName As String, ByVal CompType As String, ByVal oUnit As Object, _
                                      ByVal SymbolPropertiesStr As String, ByVal oHydrawSetting As HyDrawCAD2024_Utility.Settings, Optional ByVal oDataInterface As Object = Nothing) As String
        Dim oDataInterfaceobject As Object
        Dim DisplayPropID As Integer
        Dim dt As DataTable


        Dim isDesignProperty As Boolean
        Dim PropertyID As Integer
        Dim PropIndex As Integer
        Dim ShowUnit As Boolean
        Dim Prefix As String, Suffix As String

        Dim PropertyInternalName As String, PropertyDisplayName As String, PropertyUnitCategory As Integer

        Dim tmpPropvalueWithPrefixnSuffix As String = String.Empty
        Dim DisplayTextStr As String = String.Empty

        Dim oPropValue As String = String.Empty

        Dim PropUnitCategoryID As Integer = 0 ' NULL unit category
        Dim oExternalPortData As TalvaBex.ExternalPortData = Nothing
        Dim oComponentData As TalvaBex.ComponentData = Nothing
        ' The comparison is case-insensitive, so "port" and "Port" also take this branch. Ports
        ' resolve the display-property ID directly from the internal name, while other component
        ' types first map the internal name to a display name and look the ID up from that.
        If CompType.ToUpperInvariant() = "PORT" Then
            oExternalPortData = New TalvaBex.ExternalPortData
            oDataInterfaceobject = oExternalPortData
            DisplayPropID = oDataInterfaceobject.GetDisplayPropertyIDByInternalName(PropInternalName)
        Else
            oComponentData = New TalvaBex.ComponentData
            oDataInterfaceobject = oComponentData
            Dim DisplayPropDisplayName As String = oDataInterfaceobject.GetDisplayPropertyDisplayName(PropInternalName)
            DisplayPropID = oDataInterfaceobject.GetDisplayPropertyID(DisplayPropDisplayName)
        End If

        ' Each row of this table is one property that contributes to the display property. The
        ' rows are processed in table order, and that order fixes the order of both the XML
        ' elements and the text pieces.
        dt = oDataInterfaceobject.GetDisplayPropertyInfo(DisplayPropID)
        If ObjhyDrawUnits Is Nothing Then
            ObjhyDrawUnits = New HyDrawCAD2024_Utility.HyDrawUnits(oDocument, False)
        End If
        For Each dr As DataRow In dt.Rows

            isDesignProperty = dr.Item("isDesignProperty")
            PropertyID = CInt(dr.Item("PropertyID"))
            PropIndex = CInt(dr.Item("PropIndex"))
            ShowUnit = dr.Item("ShowUnit")
            Dim PmUnit As String = String.Empty
            Dim ModelPrimaryUnit As String = String.Empty
            Dim AltUnit As String = String.Empty
            Dim ModelAltUnit As String = String.Empty
            ' A DBNull prefix or suffix becomes an empty string, so it adds nothing to the display
            ' text.
            If Not IsDBNull(dr.Item("Prefix")) Then
                Prefix = dr.Item("Prefix")
            Else
                Prefix = String.Empty
            End If
            If Not IsDBNull(dr.Item("Suffix")) Then
                Suffix = dr.Item("Suffix")
            Else
                Suffix = String.Empty
            End If

            ' Model and design properties are resolved through different lookup methods, and their
            ' values are read from different sections of SymbolPropertiesStr (ModelData or
            ' DesignData). The unit category found here drives both unit lookups below.
            If isDesignProperty = False Then
                PropertyInternalName = oDataInterfaceobject.GetPropertyInternalName(PropertyID)
                PropertyDisplayName = oDataInterfaceobject.GetPropertyDisplayname(PropertyInternalName)
                PropertyUnitCategory = oDataInterfaceobject.GetPropertyUnitCategoryID(PropertyInternalName)
                PropUnitCategoryID = PropertyUnitCategory
                oPropValue = GetPropertyValueFromInternalName(SymbolPropertiesStr, PropertyInternalName, strModelData)

            Else

                PropertyInternalName = oDataInterfaceobject.GetDesignPropertyInternalName(PropertyID)

                PropertyDisplayName = oDataInterfaceobject.GetDesignPropertyDisplayName(PropertyInternalName)
                PropertyUnitCategory = oDataInterfaceobject.GetDesignPropertyUnitCategoryID(PropertyInternalName)
                PropUnitCategoryID = PropertyUnitCategory
                oPropValue = GetPropertyValueFromInternalName(SymbolPropertiesStr, PropertyInternalName, strDesignData)

            End If
            Dim sPropertyElement As String = String.Empty

            sPropertyElement = sPropertyElement & "<Property"
            sPropertyElement = sPropertyElement & " DisplayName = """ & PropertyDisplayName & """"
            sPropertyElement = sPropertyElement & " InternalName = """ & PropertyInternalName & """"

            ' Prefix and suffix pass through ReplaceSpecialCharatersInXmlString before they go
            ' into attributes. A DBNull still writes the attribute with an empty value, so every
            ' element carries the same set of attributes.
            If Not IsDBNull(dr.Item("Prefix")) Then
                sPropertyElement = sPropertyElement & " Prefix = """ & ReplaceSpecialCharatersInXmlString(dr.Item("Prefix")) & """"
            Else
                sPropertyElement = sPropertyElement & " Prefix = """ & String.Empty & """"
            End If
            If Not IsDBNull(dr.Item("Suffix")) Then
                sPropertyElement = sPropertyElement & " Suffix = """ & ReplaceSpecialCharatersInXmlString(dr.Item("Suffix")) & """"
            Else
                sPropertyElement = sPropertyElement & " Suffix = """ & String.Empty & """"
            End If

            ' Both units come from the same unit category. The Boolean argument picks the primary
            ' (True) or alternate (False) unit.
            Dim PrimaryUnit = GetUnitForInsertSymbol(PropUnitCategoryID, PmUnit, True, oHydrawSetting, ObjhyDrawUnits)
            Dim AlternateUnit = GetUnitForInsertSymbol(PropUnitCategoryID, AltUnit, False, oHydrawSetting, ObjhyDrawUnits)
            sPropertyElement = sPropertyElement & " Unit = """ & GetUnit(PropUnitCategoryID, True, ObjSettingsutility, ObjhyDrawUnits, oDataInterface) & """"
            sPropertyElement = sPropertyElement & " UnitCategory = """ & PropUnitCategoryID & """"
            sPropertyElement = sPropertyElement & " PrimaryUnit = """ & PrimaryUnit & """"
            sPropertyElement = sPropertyElement & " PmUnitInternalName = """ & PmUnit & """"
            sPropertyElement = sPropertyElement & " AlternateUnit = """ & AlternateUnit & """"
            sPropertyElement = sPropertyElement & " AltUnitInternalName = """ & AltUnit & """"

            sPropertyElement = sPropertyElement & " ShowUnit = """ & dr.Item("ShowUnit") & """"
            sPropertyElement = sPropertyElement & " IsDesignProperty = """ & dr.Item("isDesignProperty") & """"
            sPropertyElement = sPropertyElement & "></Property>"

            ' Elements are appended with no wrapper or separator, so the caller must supply any
            ' enclosing root element around the accumulated string.
            xmlPropString = String.Concat(xmlPropString, sPropertyElement)

            tmpPropvalueWithPrefixnSuffix = PrimaryUnit
            ' A row with no internal name or no value for this symbol still gets its XML element
            ' but adds nothing to the display text, prefix and suffix included.
            If PropertyInternalName <> "" Then
                If oPropValue <> "" Then
                    If Prefix = "" Then
                        DisplayTextStr += String.Empty
                    Else
                        DisplayTextStr += Prefix
                    End If
                    ShowUnit = dr.Item("ShowUnit")
                    Dim DisplayDualUn As String = ""
                    ' When there is no primary unit, the raw value is appended as it stands.
                    ' Otherwise DisplayDualUnit formats it, and an empty result drops the value
                    ' while keeping the prefix and suffix. Example with no units: prefix "D=",
                    ' value "50", then prefix " L=", value "3" gives "D=50 L=3", because pieces
                    ' from successive rows join with no separator.
                    If PrimaryUnit <> String.Empty Then
                        DisplayDualUn = DisplayDualUnit(oPropValue, PrimaryUnit, AlternateUnit, PmUnit, AltUnit, ShowUnit)

                        If DisplayDualUn <> "" Then
                            DisplayTextStr += DisplayDualUn
                        End If
                    Else
                        DisplayTextStr += oPropValue
                    End If

                    DisplayTextStr += Suffix
                End If

            End If

        Next
        ' Only one of these objects was created, depending on CompType, and both are disposed here
        ' after the loop.
        If oExternalPortData IsNot Nothing Then
            oExternalPortData.Dispose()
        End If
        If oComponentData IsNot Nothing Then
            oComponentData.Dispose()
        End If
        Return DisplayTextStr
    End Function

    ''' <summary>
    ''' Same output as GetDispPropValue, but driven by the preloaded rows r instead of a database
    ''' lookup. r must hold at least one row, because r(0) is read before the loop.
    ''' </summary>
    Private Function GetDispPropValueNew(ByRef xmlPropString As String, ByVal PropInternalName As String, ByVal CompType As String, ByVal oUnit As Object, _
                         ByVal SymbolPropertiesStr As String, ByVal r As DataRow(), ByVal oDataInterfaceObject As Object, ByVal oHydrawSetting As HyDrawCAD2024_Utility.Settings, Optional ByVal oDataInterface As Object = Nothing) As String
        Dim PropertyInternalName As String
        Dim DisplayPropID As Integer

        Dim isDesignProperty As Boolean
        Dim propID As Integer
        Dim PropIndex As Integer
        Dim ShowUnit As Boolean
        Dim Prefix As String, Suffix As String

        Dim PropertyName As String, PropertyDisplayName As String, PropertyUnitCategory As Integer

        Dim tmpPropvalueWithPrefixnSuffix As String = String.Empty
        Dim DisplayTextStr As String = String.Empty

        Dim oPropValue As String = String.Empty

        Dim PropUnitCategoryID As Integer = 0 ' NULL unit category
        Dim oExternalPortData As TalvaBex.ExternalPortData = Nothing

        Dim oComponentData As TalvaBex.ComponentData = Nothing
        If CompType.ToUpperInvariant() = "PORT" Then
            ' Both branches take the ID from the first row's DisplayPropID column, so CompType
            ' does not change how the ID is obtained here.
            DisplayPropID = r(0).Item("DisplayPropID")
        Else
            Dim DisplayPropDisplayName As String = r(0).Item(strDisplayName)
            DisplayPropID = r(0).Item("DisplayPropID")
        End If
        If ObjhyDrawUnits Is Nothing Then
            ObjhyDrawUnits = New HyDrawCAD2024_Utility.HyDrawUnits(oDocument, False)
        End If
        For Each dr As DataRow In r

            isDesignProperty = dr.Item("isDesignProperty")
            propID = CInt(dr.Item("PropertyID"))
            PropIndex = CInt(dr.Item("PropIndex"))
            ShowUnit = dr.Item("ShowUnit")
            Dim PmUnit As String = String.Empty
            Dim ModelPrimaryUnit As String = String.Empty
            Dim AltUnit As String = String.Empty
            Dim ModelAltUnit As String = String.Empty
            If Not IsDBNull(dr.Item("Prefix")) Then
                Prefix = dr.Item("Prefix")
            Else
                Prefix = String.Empty
            End If
            If Not IsDBNull(dr.Item("Suffix")) Then
                Suffix = dr.Item("Suffix")
            Else
                Suffix = String.Empty
            End If

            ' Model-property names and unit category come straight from columns of the row
            ' (PropertyInternalName, PropertyDisplayName, UnitCategory). Design properties are
            ' still looked up through the oDataInterfaceObject passed in by the caller.
            If isDesignProperty = False Then
                PropertyInternalName = dr.Item("PropertyInternalName")
                PropertyDisplayName = dr.Item("PropertyDisplayName")
                PropertyUnitCategory = dr.Item(strUnitCategory)
                PropUnitCategoryID = PropertyUnitCategory
                oPropValue = GetPropertyValueFromInternalName(SymbolPropertiesStr, PropertyInternalName, strModelData)

            Else

                PropertyInternalName = oDataInterfaceObject.GetDesignPropertyInternalName(propID)

                PropertyDisplayName = oDataInterfaceObject.GetDesignPropertyDisplayName(PropertyInternalName)
                PropertyUnitCategory = oDataInterfaceObject.GetDesignPropertyUnitCategoryID(PropertyInternalName)
                PropUnitCategoryID = PropertyUnitCategory
                oPropValue = GetPropertyValueFromInternalName(SymbolPropertiesStr, PropertyInternalName, strDesignData)

            End If
            Dim sPropertyElement As String = String.Empty

            sPropertyElement = sPropertyElement & "<Property"
            sPropertyElement = sPropertyElement & " DisplayName = """ & PropertyDisplayName & """"
            sPropertyElement = sPropertyElement & " InternalName = """ & PropertyInternalName & """"

            If Not IsDBNull(dr.Item("Prefix")) Then
                sPropertyElement = sPropertyElement & " Prefix = """ & ReplaceSpecialCharatersInXmlString(dr.Item("Prefix")) & """"
            Else
                sPropertyElement = sPropertyElement & " Prefix = """ & String.Empty & """"
            End If
            If Not IsDBNull(dr.Item("Suffix")) Then
                sPropertyElement = sPropertyElement & " Suffix = """ & ReplaceSpecialCharatersInXmlString(dr.Item("Suffix")) & """"
            Else
                sPropertyElement = sPropertyElement & " Suffix = """ & String.Empty & """"
            End If

            Dim PrimaryUnit = GetUnitForInsertSymbol(PropUnitCategoryID, PmUnit, True, oHydrawSetting, ObjhyDrawUnits)
            Dim AlternateUnit = GetUnitForInsertSymbol(PropUnitCategoryID, AltUnit, False, oHydrawSetting, ObjhyDrawUnits)
            sPropertyElement = sPropertyElement & " Unit = """ & GetUnit(PropUnitCategoryID, True, ObjSettingsutility, ObjhyDrawUnits, oDataInterface) & """"
            sPropertyElement = sPropertyElement & " UnitCategory = """ & PropUnitCategoryID & """"
            sPropertyElement = sPropertyElement & " PrimaryUnit = """ & PrimaryUnit & """"
            sPropertyElement = sPropertyElement & " PmUnitInternalName = """ & PmUnit & """"
            sPropertyElement = sPropertyElement & " AlternateUnit = """ & AlternateUnit & """"
            sPropertyElement = sPropertyElement & " AltUnitInternalName = """ & AltUnit & """"

            sPropertyElement = sPropertyElement & " ShowUnit = """ & dr.Item("ShowUnit") & """"
            sPropertyElement = sPropertyElement & " IsDesignProperty = """ & dr.Item("isDesignProperty") & """"
            sPropertyElement = sPropertyElement & "></Property>"

            xmlPropString = String.Concat(xmlPropString, sPropertyElement)

            tmpPropvalueWithPrefixnSuffix = PrimaryUnit
            ' The display-text rules match GetDispPropValue: rows with an empty name or value add
            ' nothing, and a non-empty primary unit routes the value through DisplayDualUnit.
            If PropertyInternalName <> "" Then
                If oPropValue <> "" Then
                    If Prefix = "" Then
                        DisplayTextStr += String.Empty
                    Else
                        DisplayTextStr += Prefix
                    End If
                    ShowUnit = dr.Item("ShowUnit")
                    Dim DisplayDualUn As String = ""
                    If PrimaryUnit <> String.Empty Then
                        DisplayDualUn = DisplayDualUnit(oPropValue, PrimaryUnit, AlternateUnit, PmUnit, AltUnit, ShowUnit)

                        If DisplayDualUn <> "" Then
                            DisplayTextStr += DisplayDualUn
                        End If
                    Else
                        DisplayTextStr += oPropValue
                    End If

                    DisplayTextStr += Suffix
                End If

            End If

        Next
        ' Neither local is assigned in this method, and the caller's oDataInterfaceObject is not
        ' disposed here.
        If oExternalPortData IsNot Nothing Then
            oExternalPortData.Dispose()
        End If
        If oComponentData IsNot Nothing Then
            oComponentData.Dispose()
        End If
        Return DisplayTextStr
    End Function

    ''' <summary>
    ''' Returns the text after the first "{" with every "}" removed. For example, "Flow {gpm}"
    ''' splits into "Flow " and "gpm}", giving "gpm". Any segment after a second "{" is dropped, and
    ''' a name without "{" gives an empty string.
    ''' </summary>
    Private Function GetUnitsString(ByVal DisplayName As String) As String
        If DisplayName.Contains("{") Then
            Dim UnitStringArray() As String = DisplayName.Split("{"c)
            Return UnitStringArray(1).Replace("}", String.Empty)
        Else
            Return (String.Empty)
        End If

    End Function
    ''' <summary>
    ''' Returns True only when the entity's extension dictionary holds a VESTHyDrawEnv entry whose
    ''' Xrecord has non-null data.
    ''' </summary>
    Public Function EnvelopeWithISODisplayProperty(ByVal acTrans As Transaction, ByVal oEntity As Entity) As Boolean
        Dim oResultBuffer As ResultBuffer
        Dim oXrecDict As DBDictionary
        Dim XrecId As ObjectId
        Dim resbuffer As ResultBuffer
        Dim Xrec As Xrecord

        Try
            ' Opening a null extension dictionary, or GetAt on a missing key, throws. The Catch
            ' maps that to a null buffer, and so to False.
            oXrecDict = acTrans.GetObject(oEntity.ExtensionDictionary, OpenMode.ForRead)
            XrecId = oXrecDict.GetAt("VESTHyDrawEnv")
            Xrec = acTrans.GetObject(XrecId, OpenMode.ForRead)
            oResultBuffer = Xrec.Data

        Catch ex As System.Exception
            oResultBuffer = Nothing
        End Try

        If oResultBuffer IsNot Nothing Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns False unless a live label text is found for InternalName and that text points back
    ''' to this envelope. Any exception aborts the transaction and also returns False.
    ''' </summary>
    Public Function IsEnvelopePropertyVisible(ByVal Envelope As Polyline, ByVal InternalName As String) As Boolean
        Dim Display As Boolean = False
        '--Get the text object from envelope property if the property is related to ISO symbol
        Using acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction
            Try
                Dim handlestr As String = GetEnvDisplayTextHandle(Envelope, InternalName)
                Dim envelopehandle = Envelope.Handle.Value.ToString
                Dim EnvPropTextID As ObjectId

                ' In reference-edit mode the label belongs to the parent envelope. Both the handle
                ' to compare against and the label handle are taken from the parent, and a missing
                ' InternalName key leaves the handle empty.
                If IsRefEditMode(acDocument) Then
                    Dim parentEnv As Polyline = ReadChildDataUsingParentOrigin(Envelope, acDocument)
                    envelopehandle = parentEnv.Handle.Value.ToString
                    Dim Handlecoll As Collection = GetEnvDisplayTextHandlesInRefEditMode(parentEnv)
                    Try
                        handlestr = Handlecoll(InternalName)
                    Catch
                        handlestr = ""
                    End Try
                End If
                ' An empty or unresolvable handle is expected to give a null ObjectId, which skips
                ' the visibility check and leaves the result False.
                EnvPropTextID = GetObjectIDFromHandle(handlestr)
                If Not EnvPropTextID.IsNull And Not EnvPropTextID.IsErased Then
                    Dim EPText As DBText = acTrans.GetObject(EnvPropTextID, OpenMode.ForRead)
                    Dim envhandle = GetEnvHandleOfDisplayText(EPText)
                    ' The label must name this envelope (or its parent in reference-edit mode) as
                    ' its owner. This keeps a label handle left on another envelope from reporting
                    ' that envelope's visibility.
                    If envhandle = envelopehandle Then
                        Display = EPText.Visible
                    End If
                    EnvPropTextID = Nothing
                    EPText.Dispose()
                End If
                ' Only reads happen here, so committing or aborting leaves the drawing unchanged.
                acTrans.Commit()
            Catch
                acTrans.Abort()
            End Try
        End Using
        Return Display
    End Function

    ''' <summary>
    ''' Collects the attribute values of the first DisplayText element in the envelope's
    ''' VESTHyDrawEnv XData, in attribute order and without keys. The returned Collection is
    ''' 1-based.
    ''' </summary>
    Public Function GetEnvDisplayTextHandles(ByVal acEnt As Polyline) As Collection
        Dim DisplayText As New Collection
        Dim resbuffer As ResultBuffer
        Dim oValue As String
        Try
            resbuffer = acEnt.GetXDataForApplication("VESTHyDrawEnv")
            If resbuffer IsNot Nothing Then
                oValue = GetStrFromBuffer(resbuffer)
                Dim HyDrawEnvelopediconnection As String = oValue
                ' The XData string must be well-formed XML. A parse error is swallowed by the
                ' empty Catch, and the collection comes back empty or partly filled.
                Dim oXdoc As XDocument = XDocument.Parse(HyDrawEnvelopediconnection)
                ' Indexing the query with (0) gives Nothing when no DisplayText element exists,
                ' instead of throwing. The Nothing check on the next line depends on that.
                Dim MainElement As XElement = oXdoc.Descendants(strDisplayText)(0)
                If MainElement Is Nothing Then Return DisplayText
                For Each oattr In MainElement.Attributes
                    DisplayText.Add(oattr.Value)
                Next
            Else
                Return DisplayText
            End If

        Catch
        End Try
        Return DisplayText
    End Function
End Class
