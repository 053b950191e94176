#Region "Imports"
Imports System.Drawing
Imports System.Collections.Generic
Imports System.Data.OleDb

#End Region

''' <summary>
''' Manages the in-place COMPONENT data
''' </summary>
''' <remarks></remarks>
Partial Public Class ComponentData
    Implements IDisposable

#Region "Function/Methods"
#Region "Public Functions/Methods"
    ''' <summary>
    ''' Each query method follows one pattern: when UseWCFService() is true the call goes to
    ''' returnClientHyDraw32BitDataService, and any exception is shown with the localized
    ''' error text and turned into a neutral value (0 here); otherwise the call goes to
    ''' oDataComponent, and its exceptions are not caught here. A caller cannot tell a failed
    ''' service call from a real 0 result.
    ''' </summary>
    Public Function GetDesignPropertyUnitCategoryID(ByVal InternalName As String) As Integer
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetDesignPropertyUnitCategoryID(InternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return 0
            End Try
        Else
            Return oDataComponent.GetDesignPropertyUnitCategoryID(InternalName)
        End If
    End Function

    ''' <summary>
    ''' The service result is passed through CStr; a service failure gives String.Empty, which
    ''' looks the same as a property with no unit text.
    ''' </summary>
    Public Function GetDesignPropertyUnits(ByVal InternalName As String, ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType) As String
        If UseWCFService() Then
            Try
                Return CStr(returnClientHyDraw32BitDataService.GetDesignPropertyUnits(InternalName, UnitType))
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oDataComponent.GetDesignPropertyUnits(InternalName, UnitType)
        End If
    End Function
    ''' <summary>
    ''' A service failure returns False, so a failed call reads the same as "not migrated".
    ''' </summary>
    Public Function isDataAlreadyMigrated() As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.isDataAlreadyMigrated()
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oDataComponent.isDataAlreadyMigrated
        End If
    End Function
    ''' <summary>
    ''' The service member is named ...For700, while the local data manager member is named
    ''' isDataAlreadyMigratedIn700.
    ''' </summary>
    Public Function isDataAlreadyMigratedFor700() As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.isDataAlreadyMigratedFor700()
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oDataComponent.isDataAlreadyMigratedIn700
        End If
    End Function
    ''' <summary>
    ''' A service failure returns False, the same answer as for a property that is not a design
    ''' property.
    ''' </summary>
    Public Function IsDesignProperty(ByVal internalName As String) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.IsDesignProperty(internalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oDataComponent.isDesignProperty(internalName)
        End If
    End Function
    ''' <summary>
    ''' A service failure returns False, so the property is then treated as not a currency type.
    ''' </summary>
    Public Function IsPropertyCurencyType(ByVal InternalName As String) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.IsPropertyCurencyType(InternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oDataComponent.IsPropertyCurencyType(InternalName)
        End If
    End Function
    ''' <summary>
    ''' Pure check with no data access: returns True only when DataType equals the list member
    ''' of EnumDataType, and False for every other code, including values outside the enum.
    ''' </summary>
    Public Function IsYesNoProperty(ByVal DataType As Integer) As Boolean
        Select Case DataType
            Case HyDrawSystem.PropertySpec.EnumDataType.SelectList
                Return True
            Case Else
                Return False
        End Select
    End Function
    ''' <summary>
    ''' Returns True only for the double data type; unlike the IsNumericProperty overloads it
    ''' does no lookup, so it suits callers that already hold the data type.
    ''' </summary>
    Public Function IsNumericPropertyByDataType(ByVal DataType As Integer) As Boolean
        Select Case DataType
            Case HyDrawSystem.PropertySpec.EnumDataType.double
                Return True
            Case Else
                Return False
        End Select
    End Function
    ''' <summary>
    ''' Return Nothing in a Boolean function yields False, so a service failure reports the
    ''' property as non-numeric. The service exposes separate member names for the name-based
    ''' and ID-based overloads.
    ''' </summary>
    Public Function IsNumericProperty(ByVal InternalName As String) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.IsNumericProperty_InternalName(InternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oDataComponent.IsNumericProperty(InternalName)
        End If
    End Function

    ''' <summary>
    ''' ID-based overload with the same routing and the same False-on-failure behaviour as the
    ''' name-based one.
    ''' </summary>
    Public Function IsNumericProperty(ByVal PropID As Integer) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.IsNumericProperty_PropID(PropID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oDataComponent.IsNumericProperty(PropID)
        End If
    End Function
    ''' <summary>
    ''' Updates the data of an existing component
    ''' </summary>
    ''' <param name="oCompData">Properties class with the new data</param>
    ''' <param name="IDModelCode">ID of the Model code</param>
    ''' <returns>Returns a message in case of failure</returns>
    ''' <remarks></remarks>
    Public Function UpdateComponentData(ByVal oCompData As HyDrawSystem.Properties, ByVal IDModelCode As Integer, ByRef strMsg As String, ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType) As Boolean
        ' On both paths the values are converted to database units before saving, so oCompData
        ' must hold values in the units named by UnitType. oCompData is ByVal, so the
        ' reassignment does not change which object the caller's variable refers to.
        If UseWCFService() Then
            Try

                oCompData = CType(ChangePropValueToDataBaseUnit(oCompData, UnitType), HyDrawSystem.Properties)
                ' The service takes a plain PropertySpec array, so the collection is copied
                ' item by item. For example, 3 properties give components(0) to components(2),
                ' and the loop runs i = 0 to 2. An empty collection returns False without
                ' calling the service.
                Dim propCount As Integer = oCompData.PropertyCount
                If propCount > 0 Then
                    Dim components(propCount - 1) As HyDrawSystem.PropertySpec

                    Dim i As Int16
                    ' CType to Int16 throws an OverflowException when propCount - 1 exceeds
                    ' 32767, and the catch below turns that into a False return.
                    Dim n As Int16 = CType(propCount - 1, Int16)
                    For i = 0 To n

                        components(i) = CType(oCompData.Item(i), HyDrawSystem.PropertySpec)

                    Next
                    ' strMsg is ByRef and is passed straight through, so any failure message
                    ' the service writes reaches the caller.
                    Return returnClientHyDraw32BitDataService.UpdateComponentData(components, IDModelCode, strMsg, UnitType)
                Else
                    Return False
                End If
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            ' The local path passes the whole Properties collection, with no array copy, plus
            ' a final True argument that the service call does not take.
            oCompData = CType(ChangePropValueToDataBaseUnit(oCompData, UnitType), HyDrawSystem.Properties)
            Return oDataComponent.UpdateComponentData(oCompData, IDModelCode, strMsg, UnitType, True)
        End If
    End Function
    ''' <summary>
    ''' Links the component to the symbol in the table Symbol
    ''' </summary>
    ''' <param name="symbolname">name of the symbol</param>
    ''' <param name="modelCodeID">ID of the model code</param>
    ''' <param name="LibraryID">ID of the library</param>
    ''' <remarks></remarks>
    Public Sub LinkComponentToSymbol(ByVal symbolname As String, ByVal modelCodeID As Integer, ByVal LibraryID As Integer)
        ' Service errors are shown in a message box and swallowed; the Sub has no way to tell
        ' the caller that linking failed.
        If UseWCFService() Then
            Try
                returnClientHyDraw32BitDataService.LinkComponentToSymbol(symbolname, modelCodeID, LibraryID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
            End Try
        Else
            oDataComponent.LinkComponentToSymbol(symbolname, modelCodeID, LibraryID)
        End If
    End Sub
    ''' <summary>
    ''' Inserts new component in the datatable CompData
    ''' </summary>
    ''' <param name="oCompData">Properties class with the new data</param>
    ''' <param name="compTypeID">ID of the component type</param>
    ''' <param name="ApplicationID">ID of the application</param> 
    ''' <returns>Returns a boolean</returns>
    ''' <remarks></remarks>
    Public Function InsertCompData(ByVal oCompData As HyDrawSystem.Properties, ByVal compTypeID As Integer, ByVal ApplicationID As Integer, ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType) As Boolean
        If UseWCFService() Then
            Try
                ' Same unit conversion and array copy as UpdateComponentData; an empty
                ' property set returns False without calling the service.
                oCompData = CType(ChangePropValueToDataBaseUnit(oCompData, UnitType), HyDrawSystem.Properties)
                Dim propCount As Integer = oCompData.PropertyCount
                If propCount > 0 Then
                    Dim components(propCount - 1) As HyDrawSystem.PropertySpec

                    Dim i As Int16
                    Dim n As Int16 = CType(propCount - 1, Int16)
                    For i = 0 To n

                        components(i) = CType(oCompData.Item(i), HyDrawSystem.PropertySpec)

                    Next
                    Return returnClientHyDraw32BitDataService.InsertCompData(components, compTypeID, ApplicationID, UnitType)
                Else
                    Return False
                End If

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            oCompData = CType(ChangePropValueToDataBaseUnit(oCompData, UnitType), HyDrawSystem.Properties)
            ' The local path passes the converted collection directly, with a final True
            ' argument that the service call does not take.
            Return oDataComponent.InsertCompData(oCompData, compTypeID, ApplicationID, UnitType, True)
        End If

    End Function


#Region "Accessories"
    Public Function SaveAccessories(ByVal oAccesris As HyDrawSystem.Accessories, ByVal Application As String, ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType) As Boolean
        If UseWCFService() Then
            Try
                'checking for the accessory is selected or not
                If oAccesris IsNot Nothing Then
                    ' On the service path a Nothing collection skips all work, and the whole
                    ' collection is converted to database units once before the loop.
                    oAccesris = CType(ChangePropValueToDataBaseUnit(oAccesris, UnitType), HyDrawSystem.Accessories)

                    If oAccesris.Count > 0 Then
                        ' Each item then goes through SaveAccessory, which also converts
                        ' double values to the database unit of their category and, because
                        ' UseWCFService() is true here, sends the item through
                        ' SaveAccessoryWCF. An exception from any item stops the loop and is
                        ' reported by the catch.
                        For Each oAccesry As HyDrawSystem.Accessory In oAccesris
                            SaveAccessory(oAccesry, Application, UnitType)
                        Next
                    End If
                End If
                Return True
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            ' The local path skips the per-item SaveAccessory below and hands the whole
            ' converted collection to the data manager in one call.
            oAccesris = CType(ChangePropValueToDataBaseUnit(oAccesris, UnitType), HyDrawSystem.Accessories)
            Return oDataComponent.SaveAccessories(oAccesris, Application, UnitType)
        End If
    End Function
    ''' <summary>
    ''' Save Accessory Data to Database. This data is saved with respect to appilicatin. The same accessory can have different inline and branch properties.
    ''' The CompData table will have thr row for each entry based on appilicatin. There fore if the accessory exists, then the accessory properities will be updated
    ''' otherwide new entry will be created in CompData with the given accessory properties. 
    ''' </summary>
    ''' <param name="oAccesry">Accessory, This will have a ModelData cotaining the properties list. It also inclues the LinkedData which contain the linked table data</param>
    ''' <param name="Application">Application type</param>
    ''' <param name="UnitType"></param>
    Public Sub SaveAccessory(ByVal oAccesry As HyDrawSystem.Accessory, ByVal Application As String, ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType)
        ' Builds a copy of the accessory whose numeric values are converted to database units,
        ' then saves it through the service or the local data manager. On the local path the
        ' user may first pick a replacement component type.
        Dim strDBUnitName As String
        Dim objJalnoVikGenData As HyDrawGenData
        Dim unitCategoryID As Integer
        Dim AccModeldata As HyDrawSystem.ModelData
        ' Creation reads MdiActiveDocument, so the first call needs an open AutoCAD document;
        ' later calls reuse the cached object.
        If objhydarwunits Is Nothing Then
            Dim acDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            objhydarwunits = New HyDrawCAD2024_Utility.HyDrawUnits(acDoc, False)
        End If
        Dim objUnit As HyDrawCAD2024_Utility.HyDrawUnits
        objUnit = objhydarwunits
        Dim hyUnitCategory As HyDrawCAD2024_Utility.HyDrawUnits.Units
        ' Unit categories are later indexed by each property's UnitCategory number to find its
        ' primary units and ID.
        hyUnitCategory = objUnit.Categories
        objJalnoVikGenData = New HyDrawGenData()
        AccModeldata = New HyDrawSystem.ModelData()
        Dim propSpec As HyDrawSystem.PropertySpec
        ' Each property is copied into a new PropertySpec, so the conversion below changes
        ' only the copy and never the objects in oAccesry.ModelData. Only the fields listed
        ' here are copied into the new object.
        For Each propInfo As HyDrawSystem.PropertySpec In oAccesry.ModelData
            propSpec = New HyDrawSystem.PropertySpec()
            propSpec.InternalName = propInfo.InternalName
            propSpec.Name = propInfo.Name
            propSpec.SortKey = propInfo.SortKey
            propSpec.Value = propInfo.Value
            propSpec.Visible = propInfo.Visible
            propSpec.Datatype = propInfo.Datatype
            propSpec.Displayable = propInfo.Displayable
            propSpec.DesignProperty = propInfo.DesignProperty
            propSpec.UnitCategory = propInfo.UnitCategory
            AccModeldata.AddProperty(propSpec)
        Next
        'Utility to get Value of Base Unit i.e. Indenpendent of Unit. 
        For Each propInfo As HyDrawSystem.PropertySpec In AccModeldata
            ' A value is converted only when the property is a double, has a positive
            ' UnitCategory, and that category exists in JalnoVikGenData; all other values stay
            ' as they are. The target is the category's primary imperial or metric unit,
            ' chosen by UnitType. For example, a double with UnitCategory 3 and UnitType
            ' Imperial is converted to category 3's PrimaryUnitImperial, passing that
            ' category's ID.
            If propInfo.Datatype = HyDrawSystem.PropertySpec.EnumDataType.double Then
                If propInfo.UnitCategory > 0 Then
                    If objJalnoVikGenData.IsUnitCategoryExist(propInfo.UnitCategory) Then
                        If UnitType = HyDrawSystem.Utilities.EnumUnitType.Imperial Then
                            strDBUnitName = hyUnitCategory.UnitCategory(propInfo.UnitCategory).PrimaryUnitImperial
                        Else
                            strDBUnitName = hyUnitCategory.UnitCategory(propInfo.UnitCategory).PrimaryUnitMetric
                        End If
                        unitCategoryID = hyUnitCategory.UnitCategory(propInfo.UnitCategory).ID
                        propInfo.Value = objJalnoVikGenData.GetConvertedValueToDBUnit(propInfo.Value, strDBUnitName, unitCategoryID)
                    Else
                        propInfo.Value = propInfo.Value
                    End If
                Else
                    propInfo.Value = propInfo.Value
                End If
            Else
                propInfo.Value = propInfo.Value
            End If
        Next
        ' The conversion helper is disposed here because nothing after the loop uses it.
        objJalnoVikGenData.Dispose()
        objJalnoVikGenData = Nothing
        Dim oAccesryN As HyDrawSystem.Accessory
        ' The new accessory carries the converted model data and shares the same LinkedData
        ' object as the original.
        oAccesryN = New HyDrawSystem.Accessory()
        ' If setting any member throws, the original accessory is used instead, and that
        ' object still holds its unconverted ModelData.
        Try
            oAccesryN.ModelData = AccModeldata
            oAccesryN.LinkedData = oAccesry.LinkedData
            oAccesryN.ItemID = oAccesry.ItemID
            oAccesryN.ComponentType = oAccesry.ComponentType
            oAccesryN.Application = oAccesry.Application
            oAccesryN.NameID = oAccesry.NameID
            oAccesryN.Quantity = oAccesry.Quantity
        Catch
            oAccesryN = oAccesry
        End Try
        ' The service path skips the component-type check below and passes the accessory to
        ' SaveAccessoryWCF.
        If UseWCFService() Then
            SaveAccessoryWCF(oAccesryN, Application, UnitType)
        Else
            Dim CompType As String = String.Empty
            ' The component type is resolved within the accessory's application; an ID of 0
            ' means the library does not contain that type.
            Dim appId As Integer = GetHyDrawGentData().GetApplicationID(Application)
            Dim compTypeID As Integer = GetCompTypeIDFromCompType(oAccesryN.ComponentType, appId)
            ' If the user answers No, compTypeID stays 0 and CompType stays empty, and the
            ' save at the end still runs with the original component type.
            If compTypeID = 0 Then
                If MsgBox(oResManager.GetString("ComponentType") & " '" &
                            oAccesryN.ComponentType & "' " & oResManager.GetString("IsNotAvailableInLibraryDoYouWantToAssignAnEquivalentComponentType") & "?",
                                MsgBoxStyle.YesNo, msgCaption) = MsgBoxResult.Yes Then
                    Dim CompDlg As SelectComponentType
                    ' The resource manager is set through the SelectComponentType type before
                    ' the dialog is created, so the dialog can show localized text.
                    SelectComponentType.SetResourceManager(oResManager)
                    CompDlg = New SelectComponentType(appId, True)
                    If CompDlg.ShowDialog = DialogResult.OK Then
                        ' The replacement type's custom properties are read with columns 1 and
                        ' 2 as internal name and display name, and named columns for sort key,
                        ' data type and unit category.
                        compTypeID = GetCompTypeIDFromCompType(CompDlg.SelectedItem, appId)
                        Dim CompActualProperty As DataTable
                        CompActualProperty = GetCompCustProperty(CStr(compTypeID), UnitType)
                        ' CompProperty is used only to check which accessory properties the
                        ' chosen type supports; nothing in it is saved.
                        Dim CompProperty As New HyDrawSystem.Properties()

                        If CompActualProperty.Rows.Count > 0 Then
                            For indx As Integer = 0 To CompActualProperty.Rows.Count - 1
                                Dim objPropSpec As New HyDrawSystem.PropertySpec()
                                objPropSpec.Displayable = False
                                objPropSpec.InitalValue = String.Empty
                                objPropSpec.ShowList = False
                                objPropSpec.InternalName = CType(CompActualProperty.Rows(indx)(1), String)
                                objPropSpec.Name = CType(CompActualProperty.Rows(indx)(2), String)
                                objPropSpec.Value = String.Empty
                                objPropSpec.SortKey = CType(CompActualProperty.Rows(indx)("SortKey"), Integer)
                                objPropSpec.Datatype = CType(CompActualProperty.Rows(indx)("PropertyDataType"), HyDrawSystem.PropertySpec.EnumDataType)
                                objPropSpec.UnitCategory = CType(CompActualProperty.Rows(indx)("UnitCategory"), Integer)
                                ' List-typed properties get ShowList set so that their value
                                ' list can be shown.
                                If objPropSpec.Datatype = HyDrawSystem.PropertySpec.EnumDataType.SelectList Then
                                    objPropSpec.ShowList = True
                                End If
                                CompProperty.AddProperty(objPropSpec)
                            Next
                            Dim PropNameList As String = String.Empty
                            Dim iCount As Integer
                            Dim itemFound As Boolean = False
                            ' Collects the display names of accessory properties whose
                            ' InternalName matches none of the chosen type's properties. For
                            ' example, properties A, B and C against a type with only B give
                            ' PropNameList "A; C" and iCount 2, which selects the plural
                            ' message.
                            For Each propSpecine As HyDrawSystem.PropertySpec In oAccesryN.ModelData
                                itemFound = False
                                For Each propSpecCat As HyDrawSystem.PropertySpec In CompProperty
                                    If propSpecine.InternalName = propSpecCat.InternalName Then
                                        itemFound = True
                                    End If
                                Next
                                If itemFound = False Then
                                    If PropNameList = String.Empty Then
                                        iCount += 1
                                        PropNameList = propSpecine.Name
                                    Else
                                        iCount += 1
                                        PropNameList = PropNameList & "; " & propSpecine.Name
                                    End If
                                End If
                            Next
                            ' The user is warned about the unsupported properties. Yes falls
                            ' through to save, and No returns without saving anything.
                            If PropNameList <> String.Empty Then
                                If iCount = 1 Then
                                    If MsgBox(oResManager.GetString("ModelProperty") & " '" &
                                             PropNameList & "' " & oResManager.GetString("IsNotAvailableForComponentType") & " " & CompDlg.SelectedItem & "." & Environment.NewLine & oResManager.GetString("DoYouWantToContinue"),
                                             MsgBoxStyle.YesNo, msgCaption) = MsgBoxResult.Yes Then
                                    Else
                                        Return
                                    End If
                                Else
                                    If MsgBox(oResManager.GetString("ModelProperties") & " '" &
                                                    PropNameList & "' " & oResManager.GetString("IsNotAvailableForComponentType") & " " & CompDlg.SelectedItem & "." & Environment.NewLine & oResManager.GetString("DoYouWantToContinue"),
                                                     MsgBoxStyle.YesNo, msgCaption) = MsgBoxResult.Yes Then
                                    Else
                                        Return
                                    End If
                                End If


                            End If
                        Else
                            ' If the chosen type has no custom property rows, the method
                            ' returns without saving.
                            Return
                        End If
                        ' Only the selected type name is carried forward; the new compTypeID
                        ' is not used after this point.
                        CompType = CompDlg.SelectedItem
                        CompDlg = Nothing
                    Else
                        ' Cancelling the selection dialog returns without saving.
                        Return
                    End If
                End If
            End If
            ' CompType is non-empty only after the user confirmed a replacement type;
            ' otherwise the accessory keeps its original ComponentType.
            If CompType <> String.Empty Then
                oAccesryN.ComponentType = CompType
            End If

            ' Local save of the converted copy, possibly with the replacement component type.
            oDataComponent.SaveAccessory(oAccesryN, Application, UnitType)
        End If

    End Sub

    ''' <summary>Saves the accessory through the 32-bit data service.</summary>
    Private Sub SaveAccessoryWCF(ByVal oAccesry As HyDrawSystem.Accessory, ByVal Application As String, ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType)
        returnClientHyDraw32BitDataService.SaveAccessory(oAccesry, Application, UnitType)
    End Sub

#End Region 'Accessoreis

#End Region 'Public functions


#End Region

End Class
