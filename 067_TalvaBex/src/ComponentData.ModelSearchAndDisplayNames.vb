Imports System
Imports System.Windows.Forms
Imports VestLocalization
Imports HyDrawSystem
Imports HyDrawSystem.Utilities
Imports System.Data

Partial Public Class ComponentData
    Implements IDisposable

#Region " Instance attributes/property "
#End Region

#Region "Functions"

#Region " Components"

    ''' <summary>
    ''' Returns the models linked to BaseModel through its model family, after
    ''' ChangeTableValuesToCurrentUnit has been applied for UnitType. On the service path
    ''' SearchCriteria must hold at least 15 entries and SearchCondition at least 3, because both
    ''' are read by fixed position. A shorter array raises an exception that is reported and yields
    ''' Nothing. On the local path every argument goes to the data manager unchanged.
    ''' </summary>
    Public Function GetModelsLinkedByModelFamily(ByVal ComponentTypeIds As Integer(), ByVal manufacturer As String(), ByVal BaseModel As String, ByVal SearchCriteria As String(), ByVal ApplicationID As Integer, ByVal UnitType As EnumUnitType, ByVal SearchCondition As String()) As DataTable
        Dim oTable As New DataTable
        If MDataInterface.UseWCFService() Then
            Try
                Dim CheckBoxtext As String
                Dim FilterCBtext As String
                Dim FilterCode As String
                Dim InCriteria As String
                Dim ComboText As String
                Dim comTypeColl1 As String
                Dim comTypeColl2 As String
                Dim comTypeColl3 As String
                ' Indexes 2–5, 6–9 and 10–13 repeat one four-field layout for three filter groups:
                ' filter code, in-criteria, combo text and component type collection. Each group
                ' therefore overwrites the same locals. Index 14 is the selected building.
                CheckBoxtext = SearchCriteria(0)
                FilterCBtext = SearchCriteria(1)
                FilterCode = SearchCriteria(2)
                InCriteria = SearchCriteria(3)
                ComboText = SearchCriteria(4)
                comTypeColl1 = SearchCriteria(5)
                FilterCode = SearchCriteria(6)
                InCriteria = SearchCriteria(7)
                ComboText = SearchCriteria(8)
                comTypeColl2 = SearchCriteria(9)
                FilterCode = SearchCriteria(10)
                InCriteria = SearchCriteria(11)
                ComboText = SearchCriteria(12)
                comTypeColl3 = SearchCriteria(13)
                Dim selectedBuilding As String = SearchCriteria(14)

                ' SearchCondition is positional: the comparison operator first, then the
                ' deviation, then the option code.
                Dim comparisonOperator As String = SearchCondition(0)
                Dim Deviation As String = SearchCondition(1)
                Dim Optioncode As String = SearchCondition(2)

            Catch Err As Exception
                MsgBox(oResManager.GetString("Error") & Err.Message)
                Return Nothing
            End Try
        Else
            oTable = oDataComponent.GetModelsLinkedByModelFamily(ComponentTypeIds, manufacturer, BaseModel, SearchCriteria, ApplicationID, UnitType, SearchCondition)
        End If
        ' The catch block returns early, so a Nothing reaching this check can only come from the
        ' data manager, and it skips the unit conversion.
        If (Not (oTable Is Nothing)) Then
            ChangeTableValuesToCurrentUnit(oTable, UnitType, objhydarwunits)
        End If
        Return oTable
    End Function

    ''' <summary>
    ''' Returns search model requirement by searching code.
    ''' </summary>
    Public Function GetSearchDataBaseModel(ByVal ComponentTypeIds As Integer(), ByVal manufacturer As String(), ByVal modelCode As String, ByVal SearchCriteria As String(), ByRef SearchBy As String, ByVal ApplicationID As Integer, ByVal UnitType As EnumUnitType, ByVal SearchCondition As String(), ByRef IsMultipleModelFamily As Boolean) As DataTable
        ' Uses the same positional contract for SearchCriteria (15 entries) and SearchCondition (3
        ' entries) as GetModelsLinkedByModelFamily. SearchBy and IsMultipleModelFamily are ByRef
        ' and are passed to the data manager on the local path, so that call can set them. The
        ' service path leaves them as the caller supplied them.
        Dim oTable As New DataTable
        If MDataInterface.UseWCFService() Then
            Try
                Dim CheckBoxtext As String
                Dim FilterCBtext As String
                Dim FilterCode As String
                Dim InCriteria As String
                Dim ComboText As String
                Dim comTypeColl1 As String
                Dim comTypeColl2 As String
                Dim comTypeColl3 As String
                CheckBoxtext = SearchCriteria(0)
                FilterCBtext = SearchCriteria(1)
                FilterCode = SearchCriteria(2)
                InCriteria = SearchCriteria(3)
                ComboText = SearchCriteria(4)
                comTypeColl1 = SearchCriteria(5)
                FilterCode = SearchCriteria(6)
                InCriteria = SearchCriteria(7)
                ComboText = SearchCriteria(8)
                comTypeColl2 = SearchCriteria(9)
                FilterCode = SearchCriteria(10)
                InCriteria = SearchCriteria(11)
                ComboText = SearchCriteria(12)
                comTypeColl3 = SearchCriteria(13)
                Dim selectedBuilding As String = SearchCriteria(14)

                Dim comparisonOperator As String = SearchCondition(0)
                Dim Deviation As String = SearchCondition(1)
                Dim Optioncode As String = SearchCondition(2)

            Catch Err As Exception
                MsgBox(oResManager.GetString("Error") & Err.Message)
                Return Nothing
            End Try
        Else
            ' The data manager takes SearchBy ahead of ApplicationID and SearchCriteria after
            ' UnitType, an order unlike this method's own signature, so keep the order when
            ' editing either side.
            oTable = oDataComponent.GetSearchDataBaseModel(ComponentTypeIds, manufacturer, modelCode, SearchBy, ApplicationID, UnitType, SearchCriteria, SearchCondition, IsMultipleModelFamily)
        End If
        If (Not (oTable Is Nothing)) Then
            ChangeTableValuesToCurrentUnit(oTable, UnitType, objhydarwunits)
        End If
        Return oTable
    End Function


    ''' <summary>
    ''' Builds a converted copy of a property collection. oProp is enumerated late-bound and must
    ''' yield PropertySpec items; each one is cloned into a new Properties, so the caller's specs
    ''' keep their values. Only Double properties whose UnitCategory is positive and appears in the
    ''' category table are converted to database units. Every other value is copied unchanged, and
    ''' the Properties is returned as Object.
    ''' </summary>
    Private Function ChangePropValueToDataBaseUnit(ByVal oProp As Object, ByVal UnitType As EnumUnitType) As Object
        ' Creating the helper here ties it to whichever drawing is active at the first conversion.
        ' Later conversions reuse that same helper even if another document is active by then.
        If (objhydarwunits Is Nothing) Then
            Dim oDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            objhydarwunits = New HyDrawCAD2024_Utility.HyDrawUnits(oDoc, False)
        End If
        Dim oUnit As HyDrawCAD2024_Utility.HyDrawUnits = objhydarwunits
        Dim oUnitsCategory As HyDrawCAD2024_Utility.HyDrawUnits.Units = oUnit.Categories
        Dim strUnit As String
        Dim unitcatid As Integer
        oHyDrawData = MDataInterface.GetHyDrawGentData()

        ' Copying field by field means the conversion below only writes pCloned.Value and never
        ' alters the incoming specs. A field added to PropertySpec must also be copied here, or it
        ' is lost from the result.
        Dim getProperties As Properties = New Properties()
        For Each p As PropertySpec In oProp
            Dim pCloned As PropertySpec = New PropertySpec()
            pCloned.InternalName = p.InternalName
            pCloned.Name = p.Name
            pCloned.SortKey = p.SortKey
            pCloned.Value = p.Value
            pCloned.Visible = p.Visible
            pCloned.Datatype = p.Datatype
            pCloned.Displayable = p.Displayable
            pCloned.DesignProperty = p.DesignProperty
            pCloned.UnitCategory = p.UnitCategory

            getProperties.AddProperty(pCloned)
        Next

        ' Both lookup tables are loaded once per call, before the loop, and reused for every
        ' property.
        Dim oCategoryTable As DataTable = oHyDrawData.GetUnitCategoryWithUnitSetting()
        Dim oUnitTable As DataTable = oHyDrawData.GetUnitWithUnitPrecision()
        For Each oPropspec As PropertySpec In getProperties
            If oPropspec.Datatype = HyDrawSystem.PropertySpec.EnumDataType.Double Then
                If oPropspec.UnitCategory > 0 Then
                    ' Builds the filter from the integer category; for example, UnitCategory 5
                    ' gives "UnitCategoryID =5". The category must have a row in this table for
                    ' any conversion to happen.
                    Dim oRows() As DataRow = oCategoryTable.Select("UnitCategoryID =" & oPropspec.UnitCategory)
                    If oRows.Length > 0 Then
                        ' The source unit is the category's primary unit for the requested system:
                        ' imperial when UnitType is eeIMPERIAL, metric for any other value.
                        If UnitType = EnumUnitType.Imperial Then
                            strUnit = oUnitsCategory.UnitCategory(oPropspec.UnitCategory).PrimaryUnitImperial
                        Else
                            strUnit = oUnitsCategory.UnitCategory(oPropspec.UnitCategory).PrimaryUnitMetric
                        End If
                        unitcatid = oUnitsCategory.UnitCategory(oPropspec.UnitCategory).ID

                        ' When a precision row exists for the source unit it is passed as an extra
                        ' argument. Otherwise the shorter overload converts using the category row
                        ' alone.
                        Dim oUnitToBeConverted() As DataRow = oUnitTable.Select("InternalName='" + strUnit + "'")
                        If (oUnitToBeConverted.Length > 0) Then
                            oPropspec.Value = oHyDrawData.GetConvertedValueToDBUnit(oPropspec.Value, strUnit, unitcatid, oRows(0), oUnitToBeConverted(0))
                        Else
                            oPropspec.Value = oHyDrawData.GetConvertedValueToDBUnit(oPropspec.Value, strUnit, unitcatid, oRows(0))
                        End If
                    Else
                        'If Don't find unit category to convert simply assign current value by user from dialog box. 
                        'Don't ever try to convert anything because it will cause problem with acad database. Lets take 
                        'an example of the standard database. There is not Time unit category with it. So to convert
                        'value we pass '1==Hour to convert. So in acad commandline we get string error. Assertion failed or 
                        'some other error unknown. So in future never try to convert anything which you are not sure is 
                        'compatible with database. if Compatible you can convert it anywhere you want internally.
                        oPropspec.Value = oPropspec.Value

                    End If
                Else
                    'Damper doesn't have unit category so simply assign value what user entered in text box of dialog box.
                    'Don't try to convert those double value which is decimal value here. 
                    oPropspec.Value = oPropspec.Value

                End If
            Else
                'To Change all other value to database accept double 
                oPropspec.Value = oPropspec.Value

            End If
        Next
        Return getProperties
    End Function

#End Region

#Region "PM Data"

    ''' <summary>
    ''' Returns the path strings for a document id from the service or the data manager. A service
    ''' failure shows a message and returns Nothing, so callers must check the result before
    ''' indexing it.
    ''' </summary>
    Public Function GetDocPath(ByVal documentID As Integer) As String()
        If MDataInterface.UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService().GetDocPath(documentID)
            Catch Err As Exception
                MsgBox(oResManager.GetString("Error") & Err.Message)
                Return Nothing
            End Try
        Else
            Return oDataComponent.GetDocPath(documentID)
        End If
    End Function

    ''' <summary>
    ''' Looks up the code for a component type. A service failure yields an empty string rather than
    ''' Nothing.
    ''' </summary>
    Public Function GetComponentCode(ByVal ComponentTypeID As Integer) As String
        If MDataInterface.UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService().GetComponentCode(ComponentTypeID)
            Catch Err As Exception
                MsgBox(oResManager.GetString("Error") & Err.Message)
                Return String.Empty
            End Try
        Else
            Return oDataComponent.GetComponentCode(ComponentTypeID)
        End If
    End Function

    ''' <summary>
    ''' Returns the model properties marked displayable for a component type as a table, or Nothing
    ''' after a reported service error.
    ''' </summary>
    Public Function GetDisplayableModelProperties(ByVal ComponentTypeID As Integer) As DataTable
        If MDataInterface.UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService().GetDisplayableModelProperties(ComponentTypeID)
            Catch Err As Exception
                MsgBox(oResManager.GetString("Error") & Err.Message)
                Return Nothing
            End Try
        Else
            Return oDataComponent.GetDisplayableModelProperties(ComponentTypeID)
        End If
    End Function

    ''' <summary>
    ''' Design-property counterpart of GetDisplayableModelProperties, with the same routing and the
    ''' same Nothing on service failure.
    ''' </summary>
    Public Function GetDisplayableDesignProperties(ByVal ComponentTypeID As Integer) As DataTable
        If MDataInterface.UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService().GetDisplayableDesignProperties(ComponentTypeID)
            Catch Err As Exception
                MsgBox(oResManager.GetString("Error") & Err.Message)
                Return Nothing
            End Try
        Else
            Return oDataComponent.GetDisplayableDesignProperties(ComponentTypeID)
        End If
    End Function

    ''' <summary>
    ''' Maps a component type id to its type string; a failure returns an empty string.
    ''' </summary>
    Public Function GetCompTypeFromCompTypeID(ByVal compID As Integer) As String
        If MDataInterface.UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService().GetCompTypeFromCompTypeID(compID)
            Catch Err As Exception
                MsgBox(oResManager.GetString("Error") & Err.Message)
                Return String.Empty
            End Try
        Else
            Return oDataComponent.GetCompTypeFromCompTypeID(compID)
        End If
    End Function

    ''' <summary>
    ''' Resolves a model code id, passed as a string, to its component type id. A failed service
    ''' call returns 0 after the message box.
    ''' </summary>
    Public Function GetCompTypeIdByModelCodeID(ByVal modelCodeID As String) As Integer
        If MDataInterface.UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService().GetCompTypeIdByModelCodeID(modelCodeID)
            Catch Err As Exception
                MsgBox(oResManager.GetString("Error") & Err.Message)
                Return 0
            End Try
        Else
            Return oDataComponent.GetCompTypeIdByModelCodeID(modelCodeID)
        End If
    End Function

    ''' <summary>
    ''' Unlike the other lookups, always calls the data manager whatever UseWCFService() returns. It
    ''' has no error handling, so exceptions reach the caller.
    ''' </summary>
    Public Function GetComponentModelProperties(ByVal comTypeId As Integer()) As DataTable
        Return oDataComponent.GetComponentModelProperties(comTypeId)
    End Function

#End Region

#Region "Properties & Values"

    ''' <summary>
    ''' Produces a label such as "Flow {l/s}": the display name for the internal name, followed by
    ''' the unit of its category in braces when the category id is non-zero. Category 0 returns the
    ''' bare name. A service failure returns Nothing before the unit lookup runs.
    ''' </summary>
    Public Function GetPropertyDisplayname(ByVal internalName As String, ByVal UnitType As EnumUnitType) As String
        Dim PropDisplayName As String
        If MDataInterface.UseWCFService() Then
            Try
                PropDisplayName = returnClientHyDraw32BitDataService().GetPropertyDisplayname_InternalNameUnitType_CompData(internalName, UnitType)
            Catch Err As Exception
                MsgBox(oResManager.GetString("Error") & Err.Message)
                Return Nothing
            End Try
        Else
            PropDisplayName = oDataComponent.GetPropertyDisplayname(internalName, UnitType)
        End If

        Dim unitCatID As Integer = GetPropertyUnitCategoryID(internalName)
        If unitCatID = 0 Then
            Return PropDisplayName
        Else
            Dim unit As String = GetPropertyUnitsByCategoryID(unitCatID, UnitType)
            Return (PropDisplayName & " {" + unit + "}")
        End If
    End Function

    ''' <summary>
    ''' For callers that already know the category id and a display name. The local path uses
    ''' tempDisplayName as given and does no lookup, while the service path ignores tempDisplayName
    ''' and asks the service by internalName. The unit suffix follows CatID directly, so CatID 0
    ''' returns the name unchanged.
    ''' </summary>
    Public Function GetPropertyDisplayname(ByVal CatID As Integer, ByVal tempDisplayName As String, ByVal internalName As String, ByVal UnitType As EnumUnitType) As String
        Dim PropDisplayName As String
        If MDataInterface.UseWCFService() Then
            Try
                PropDisplayName = returnClientHyDraw32BitDataService().GetPropertyDisplayname_InternalNameUnitType_CompData(internalName, UnitType)
            Catch Err As Exception
                MsgBox(oResManager.GetString("Error") & Err.Message)
                Return Nothing
            End Try
        Else
            PropDisplayName = tempDisplayName
        End If

        If CatID = 0 Then
            Return PropDisplayName
        Else
            Dim unit As String = GetPropertyUnitsByCategoryID(CatID, UnitType)
            Return (PropDisplayName & " {" + unit + "}")
        End If
    End Function

    ''' <summary>
    ''' Plain display name with no unit suffix and no UnitType. A failure returns an empty string,
    ''' whereas the two internal-name overloads above return Nothing.
    ''' </summary>
    Public Function GetPropertyDisplayname(ByVal internalName As String) As String
        If MDataInterface.UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService().GetPropertyDisplayname_InternalName_CompData(internalName)
            Catch Err As Exception
                MsgBox(oResManager.GetString("Error") & Err.Message)
                Return String.Empty
            End Try
        Else
            Return oDataComponent.GetPropertyDisplayname(internalName)
        End If
    End Function

    ''' <summary>
    ''' Same as the first internal-name overload but keyed by property id, and the unit category is
    ''' looked up by that id. A failure returns an empty string.
    ''' </summary>
    Public Function GetPropertyDisplayname(ByVal propertyID As Integer, ByVal UnitType As EnumUnitType) As String
        Dim PropDisplayName As String

        If MDataInterface.UseWCFService() Then
            Try
                PropDisplayName = returnClientHyDraw32BitDataService().GetPropertyDisplayname_propertyID_CompData(propertyID, UnitType)
            Catch Err As Exception
                MsgBox(oResManager.GetString("Error") & Err.Message)
                Return String.Empty
            End Try
        Else
            PropDisplayName = oDataComponent.GetPropertyDisplayname(propertyID, UnitType)
        End If

        Dim unitCatID As Integer = GetPropertyUnitCategoryID(propertyID)
        If unitCatID = 0 Then
            Return PropDisplayName
        Else
            Dim unit As String = GetPropertyUnitsByCategoryID(unitCatID, UnitType)
            Return (PropDisplayName & " {" + unit + "}")
        End If
    End Function


    ''' <summary>
    ''' Maps a property id to its internal name, which is the key used by the internal-name lookups
    ''' in this class. A failure gives an empty string.
    ''' </summary>
    Public Function GetPropertyInternalName(ByVal PropertyID As Integer) As String
        If MDataInterface.UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService().GetPropertyInternalName(PropertyID)
            Catch Err As Exception
                MsgBox(oResManager.GetString("Error") & Err.Message)
                Return String.Empty
            End Try
        Else
            Return oDataComponent.GetPropertyInternalName(PropertyID)
        End If
    End Function

    ''' <summary>
    ''' Returns the comparison operator string stored for a design property, or an empty string
    ''' after a reported failure.
    ''' </summary>
    Public Function GetDesignPropSearchOperator(ByVal DesignPropInternalName As String) As String
        If MDataInterface.UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService().GetDesignPropSearchOperator(DesignPropInternalName)
            Catch Err As Exception
                MsgBox(oResManager.GetString("Error") & Err.Message)
                Return String.Empty
            End Try
        Else
            Return oDataComponent.GetDesignPropSearchOperator(DesignPropInternalName)
        End If
    End Function

    ''' <summary>
    ''' Returning Nothing from a Double function yields 0.0, so apart from the message box a failed
    ''' lookup looks like a zero deviation.
    ''' </summary>
    Public Function GetDesignPropSearchDeviation(ByVal DesignPropInternalName As String) As Double
        If MDataInterface.UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService().GetDesignPropSearchDeviation(DesignPropInternalName)
            Catch Err As Exception
                MsgBox(oResManager.GetString("Error") & Err.Message)
                Return Nothing
            End Try
        Else
            Return oDataComponent.GetDesignPropSearchDeviation(DesignPropInternalName)
        End If
    End Function

    ''' <summary>
    ''' Likewise, Nothing becomes 0 in an Integer function, so a failed service call returns
    ''' property id 0.
    ''' </summary>
    Public Function GetDesignPropLinkedModelPropertyID(ByVal DesignPropInternalName As String) As Integer
        If MDataInterface.UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService().GetDesignPropLinkedModelPropertyID(DesignPropInternalName)
            Catch Err As Exception
                MsgBox(oResManager.GetString("Error") & Err.Message)
                Return Nothing
            End Try
        Else
            Return oDataComponent.GetDesignPropLinkedModelPropertyID(DesignPropInternalName)
        End If
    End Function

#End Region

#End Region

End Class
