Imports VestLocalization

Partial Public Class ComponentData


#Region "Variables"
#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Picks the service or the local manager on each call, so callers work the same way in both
    ''' modes. On a service exception it shows the error and returns 0, the same value callers read
    ''' as not found.
    ''' </summary>
    Public Function GetPropertyID(ByVal displayName As String) As Integer
        '<summary>
        'Get a Display Property given the Display Name
        '</summary>

        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetPropertyID(displayName)
            Catch ex As System.Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return 0
            End Try
        Else
            Return oDataComponent.GetPropertyID(displayName)
        End If

    End Function

    ''' <summary>
    ''' SaveCompData reads a 0 result as a component type that is missing from the library and
    ''' starts the replacement prompt. A service exception also yields 0, after its message box.
    ''' </summary>
    Public Function GetCompTypeIDFromCompType(ByVal compType As String, ByVal ApplicationID As Integer) As Integer

        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetCompTypeIDFromCompType(compType, ApplicationID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return 0
            End Try
        Else
            Return oDataComponent.GetCompTypeIDFromCompType(compType, ApplicationID)
        End If

    End Function

    ''' <summary>
    ''' Returns 0 both for an unknown model code and after a failed service call. SaveCompData reads
    ''' 0 as a model code that must be inserted rather than overwritten.
    ''' </summary>
    Public Function getModelCodeIDbyModelCode(ByVal modelCode As String) As Integer
        '<summary>
        'Get Component ID from Model Code
        '</summary>

        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.getModelCodeIDbyModelCode(modelCode)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return 0
            End Try
        Else
            Return oDataComponent.getModelCodeIDbyModelCode(modelCode)
        End If

    End Function

    Public Function GetPropertyDataTypeID(ByVal InternalName As String) As Integer
        '<summary>
        'Get Display Property Data Type ID
        '</summary>

        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetPropertyDataTypeID(InternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return 0
            End Try
        Else
            Return oDataComponent.GetPropertyDataTypeID(InternalName)
        End If

    End Function

    ''' <summary>
    ''' Same routing and 0-on-error rule as GetPropertyDataTypeID, but asks for the design
    ''' property's data type instead of the display property's.
    ''' </summary>
    Public Function GetDesignPropertyDataTypeID(ByVal InternalName As String) As Integer
        '<summary>
        'Get Design Property Data Type ID
        '</summary>

        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetDesignPropertyDataTypeID(InternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return 0
            End Try
        Else
            Return oDataComponent.GetDesignPropertyDataTypeID(InternalName)
        End If

    End Function

    Public Function GetPropertyUnitCategoryID(ByVal InternalName As String) As Integer
        '<summary>
        'Get Display Property Unit Category ID
        '</summary>

        If UseWCFService() Then
            Try
                ' The service exposes this lookup under a name with a _Component suffix, while the
                ' local manager uses the plain name. Both receive the same internal name.
                Return returnClientHyDraw32BitDataService.GetPropertyUnitCategoryID_Component(InternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return 0
            End Try
        Else
            Return oDataComponent.GetPropertyUnitCategoryID(InternalName)
        End If

    End Function


    ''' <summary>
    ''' Resolves the application, model code and component type IDs, and lets the user replace a
    ''' type missing from the library. It then updates or inserts the component and links the symbol
    ''' to the resulting model code in its parent library. A No or Cancel at any prompt before the
    ''' write leaves the method with nothing saved.
    ''' </summary>
    Public Sub SaveCompData(ByVal SymbolName As String, ByVal compData As HyDrawSystem.Properties, ByVal componentType As String, ByVal LibraryName As String, ByVal ApplicationType As String, ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType)
        '<summary>
        'Save Component Data
        '</summary>

        If UseWCFService() Then
            ' The service path runs the whole save itself, prompts included, so returning here
            ' skips every local step below.
            SaveCompDataWCF(SymbolName, compData, componentType, LibraryName, ApplicationType, UnitType)
            Return

        End If

        ' Supplies the application ID and, at the end, the parent library ID for the link. It is
        ' disposed after that last use.
        Dim objData As New HyDrawGenData
        Dim appID As Integer = objData.GetApplicationID(ApplicationType)
        Dim modelCode As String = String.Empty
        Dim UseOriginal As Boolean = False
        Dim objSelectCompType As SelectComponentType
        Dim ComponentTypeID As Integer
        Dim modelCodeID As Integer
        Dim errMsg As String = String.Empty
        Dim AvailableProps As HyDrawSystem.Properties


        ' Indexing by "ModelCode" requires compData to hold a property of that name. Its value is
        ' the key used for lookup, insert and relink.
        modelCode = compData("ModelCode").Value
        ' Read before any write, so a nonzero ID means the model code already exists and leads to
        ' the overwrite prompt below.
        modelCodeID = getModelCodeIDbyModelCode(modelCode)

        ComponentTypeID = GetCompTypeIDFromCompType(componentType, appID)
        If ComponentTypeID = 0 Then
            ''The current component type not available in library, ask whether to add it

            If MsgBox(oResManager.GetString("ComponentType") & " " & componentType & " " & oResManager.GetString("IsNotAvailableInLibraryDoYouWantToAssignAnEquivalentComponentType") & "?", MsgBoxStyle.YesNo, msgCaption) = MsgBoxResult.Yes Then


                'show select component type dialog
                SelectComponentType.SetResourceManager(oResManager)

                objSelectCompType = New SelectComponentType(appID, False)
                If objSelectCompType.ShowDialog = Windows.Forms.DialogResult.OK Then
                    ' The dialog yields a type name, so its ID is resolved again. This replacement
                    ' ID is the one InsertCompData receives.
                    ComponentTypeID = GetCompTypeIDFromCompType(objSelectCompType.SelectedItem, appID)
                    'add new properties to the model codes if needed

                    AvailableProps = GetPropertiesInsertSymbol(objSelectCompType.SelectedItem, ApplicationType, UnitType, "")
                    ' NewProps collects the display names of compData properties that the chosen
                    ' type lacks. NAvailable counts them so the prompt can use singular or plural
                    ' wording.
                    Dim NewProps As String = String.Empty
                    Dim PropFound As Boolean = False
                    Dim NAvailable As Integer
                    'get only the properties from the model code, which are available for the new component type
                    For Each p As HyDrawSystem.PropertySpec In compData
                        PropFound = False
                        For Each avp As HyDrawSystem.PropertySpec In AvailableProps

                            ' Matching uses InternalName, while the list shown to the user is
                            ' built from Name.
                            If p.InternalName = avp.InternalName Then
                                PropFound = True
                                Exit For
                            End If
                        Next
                        ' Example: if Flow and Pressure find no match, NAvailable ends at 2 and
                        ' NewProps is "Flow; Pressure", so the ModelProperties prompt is used
                        ' instead of ModelProperty.
                        If Not PropFound Then
                            If NewProps = String.Empty Then
                                NAvailable = NAvailable + 1
                                NewProps = p.Name
                            Else
                                NAvailable = NAvailable + 1
                                NewProps = NewProps & "; " & p.Name
                            End If
                        End If

                    Next

                    If NewProps <> String.Empty Then
                        If NAvailable = 1 Then
                            ' Yes falls through to the save with the unmatched properties still in
                            ' compData. No leaves the method.
                            If MsgBox(oResManager.GetString("ModelProperty") & " " & NewProps & " " & oResManager.GetString("IsNotAvailableForComponentType") & " " & objSelectCompType.SelectedItem & "." & Environment.NewLine & oResManager.GetString("DoYouWantToContinue"), MsgBoxStyle.YesNo, msgCaption) = MsgBoxResult.Yes Then
                            Else
                                objSelectCompType.Dispose()
                                objData.Dispose()
                                Exit Sub

                            End If
                        Else
                            If MsgBox(oResManager.GetString("ModelProperties") & " " & NewProps & " " & oResManager.GetString("IsNotAvailableForComponentType") & " " & objSelectCompType.SelectedItem & "." & Environment.NewLine & oResManager.GetString("DoYouWantToContinue"), MsgBoxStyle.YesNo, msgCaption) = MsgBoxResult.Yes Then

                            Else
                                objSelectCompType.Dispose()
                                objData.Dispose()
                                Exit Sub

                            End If

                        End If

                    End If

                Else
                    ' Cancelling the type dialog ends the save without writing anything.
                    objSelectCompType.Dispose()
                    objData.Dispose()
                    Exit Sub
                End If
                objSelectCompType.Dispose()
                objSelectCompType = Nothing
            Else
                objData.Dispose()
                Exit Sub

            End If
        End If

        'update if the modelCode already exists
        If modelCodeID <> 0 Then
            ' Answering No keeps the stored record unchanged, but control still reaches the relink
            ' below. The symbol is then linked to the existing model code.
            If MsgBox(oResManager.GetString("ModelCodeRlreadyExistsYouWantToOverwrite"), MsgBoxStyle.YesNo, msgCaption) = MsgBoxResult.Yes Then

                ' On failure UpdateComponentData fills errMsg, which is shown, and the link still
                ' runs. After either branch the ID is looked up again by model code, because
                ' InsertCompData returns no ID and the earlier value was 0 for a new code.
                If Not UpdateComponentData(compData, modelCodeID, errMsg, UnitType) Then
                    MsgBox(errMsg, MsgBoxStyle.OkOnly, msgCaption)
                End If
            End If
        Else

            'insert the property values
            InsertCompData(compData, ComponentTypeID, appID, UnitType)

        End If

        'get newly added model Code ID
        modelCodeID = getModelCodeIDbyModelCode(modelCode)

        'Update the Component link
        LinkComponentToSymbol(SymbolName, modelCodeID, objData.GetParentLibraryID(LibraryName))

        ' Disposed only after the parent library ID for the link has been read, which is the last
        ' use of objData.
        objData.Dispose()
        objData = Nothing

    End Sub

    ''' <summary>
    ''' Makes the same decisions as SaveCompData. It reads IDs directly through the service client,
    ''' opens the HyDrawGenData connection first, and closes it after the link. The whole body runs
    ''' inside one Try.
    ''' </summary>
    Public Sub SaveCompDataWCF(ByVal SymbolName As String, ByVal compData As HyDrawSystem.Properties, ByVal componentType As String, ByVal LibraryName As String, ByVal ApplicationType As String, ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType)
        '<summary>
        'Save Component Data
        '</summary>


        Try

            ' Created once and kept for later calls.
            If objUtility Is Nothing Then objUtility = New HyDrawCAD2024_Utility.CUtility

            ' The connection must be open before the ID lookups below, which run against the
            ' service's HyDrawGenData.
            With objUtility
                'first we need to open connection
                clientHyDraw32BitDataService.OpenConnection_HyDrawGenData(.DataPath.ToString)
            End With

            ' The application ID comes from the service here, not from a local HyDrawGenData.
            Dim appID As Integer = returnClientHyDraw32BitDataService.GetApplicationID(ApplicationType)
            Dim modelCode As String = String.Empty
            Dim UseOriginal As Boolean = False
            Dim objSelectCompType As SelectComponentType
            Dim ComponentTypeID As Integer
            Dim modelCodeID As Integer
            Dim errMsg As String = String.Empty
            Dim AvailableProps As HyDrawSystem.Properties


            modelCode = compData("ModelCode").Value
            ' Both IDs are read straight from the client, bypassing the wrappers and their message
            ' boxes. Any exception here jumps to the Catch.
            modelCodeID = returnClientHyDraw32BitDataService.getModelCodeIDbyModelCode(modelCode)
            ComponentTypeID = returnClientHyDraw32BitDataService.GetCompTypeIDFromCompType(componentType, appID)

            If ComponentTypeID = 0 Then
                ''The current component type not available in library, ask whether to add it

                If MsgBox(oResManager.GetString("ComponentType") & " " & componentType & " " & oResManager.GetString("IsNotAvailableInLibraryDoYouWantToAssignAnEquivalentComponentType") & "?", MsgBoxStyle.YesNo, msgCaption) = MsgBoxResult.Yes Then


                    'show select component type dialog
                    SelectComponentType.SetResourceManager(oResManager)
                    objSelectCompType = New SelectComponentType(appID, False)
                    If objSelectCompType.ShowDialog = Windows.Forms.DialogResult.OK Then
                        ' This lookup goes through the wrapper, which checks UseWCFService() again
                        ' before choosing the service or the local manager.
                        ComponentTypeID = GetCompTypeIDFromCompType(objSelectCompType.SelectedItem, appID)
                        'add new properties to the model codes if needed

                        AvailableProps = GetPropertiesInsertSymbol(objSelectCompType.SelectedItem, ApplicationType, UnitType, "")
                        Dim NewProps As String = String.Empty
                        Dim PropFound As Boolean = False
                        Dim NAvailable As Integer
                        'get only the properties from the model code, which are available for the new component type
                        For Each p As HyDrawSystem.PropertySpec In compData
                            PropFound = False
                            For Each avp As HyDrawSystem.PropertySpec In AvailableProps

                                ' Same rule as the local path: match on InternalName, report by
                                ' Name, and count into NAvailable for singular or plural wording.
                                If p.InternalName = avp.InternalName Then
                                    PropFound = True
                                    Exit For
                                End If
                            Next
                            If Not PropFound Then
                                If NewProps = String.Empty Then
                                    NAvailable = NAvailable + 1
                                    NewProps = p.Name
                                Else
                                    NAvailable = NAvailable + 1
                                    NewProps = NewProps & "; " & p.Name
                                End If
                            End If

                        Next

                        If NewProps <> String.Empty Then
                            If NAvailable = 1 Then
                                If MsgBox(oResManager.GetString("ModelProperty") & " " & NewProps & " " & oResManager.GetString("IsNotAvailableForComponentType") & " " & objSelectCompType.SelectedItem & "." & Environment.NewLine & oResManager.GetString("DoYouWantToContinue"), MsgBoxStyle.YesNo, msgCaption) = MsgBoxResult.Yes Then
                                Else
                                    objSelectCompType.Dispose()
                                    returnClientHyDraw32BitDataService.CloseConnection_HyDrawGenData()
                                    Exit Sub

                                End If
                            Else
                                If MsgBox(oResManager.GetString("ModelProperties") & " " & NewProps & " " & oResManager.GetString("IsNotAvailableForComponentType") & " " & objSelectCompType.SelectedItem & "." & Environment.NewLine & oResManager.GetString("DoYouWantToContinue"), MsgBoxStyle.YesNo, msgCaption) = MsgBoxResult.Yes Then

                                Else
                                    objSelectCompType.Dispose()
                                    returnClientHyDraw32BitDataService.CloseConnection_HyDrawGenData()
                                    Exit Sub

                                End If

                            End If

                        End If

                    Else
                        ' Cancelling the type dialog ends the save before anything is written.
                        objSelectCompType.Dispose()
                        returnClientHyDraw32BitDataService.CloseConnection_HyDrawGenData()
                        Exit Sub
                    End If
                    objSelectCompType.Dispose()
                    objSelectCompType = Nothing
                Else
                    returnClientHyDraw32BitDataService.CloseConnection_HyDrawGenData()
                    Exit Sub

                End If
            End If

            'update if the modelCode already exists
            If modelCodeID <> 0 Then
                ' As in the local path, No keeps the record unchanged, but the symbol is still
                ' relinked to the existing model code.
                If MsgBox(oResManager.GetString("ModelCodeRlreadyExistsYouWantToOverwrite"), MsgBoxStyle.YesNo, msgCaption) = MsgBoxResult.Yes Then

                    If Not UpdateComponentData(compData, modelCodeID, errMsg, UnitType) Then
                        MsgBox(errMsg, MsgBoxStyle.OkOnly, msgCaption)
                    End If
                End If
            Else

                'insert the property values
                InsertCompData(compData, ComponentTypeID, appID, UnitType)

            End If

            'get newly added model Code ID
            modelCodeID = returnClientHyDraw32BitDataService.getModelCodeIDbyModelCode(modelCode)

            'Update the Component link
            Dim libID As String
            ' The parent library ID arrives as a String here and is passed unchanged to
            ' LinkComponentToSymbol.
            libID = returnClientHyDraw32BitDataService.GetParentLibraryID(LibraryName)
            LinkComponentToSymbol(SymbolName, modelCodeID, libID)

            ' Closes the connection opened on entry, after the symbol link has been written.
            returnClientHyDraw32BitDataService.CloseConnection_HyDrawGenData()
        Catch ex As Exception
            MsgBox(oResManager.GetString("Error") & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Always uses the local manager, whatever UseWCFService() returns.
    ''' </summary>
    Public Function GetSymbolsLinkedToModelCodeAndCompType(ByVal ModelCode As String, ByVal ComponentTypeID As String) As DataTable

        Return oDataComponent.GetSymbolsLinkedToModelCodeAndCompType(ModelCode, ComponentTypeID)

    End Function


    ''' <summary>
    ''' Returns the service's instance text, or "0" when the service is not in use or its call
    ''' throws.
    ''' </summary>
    Public Function GetInstanceInfo() As String

        If UseWCFService() Then
            Dim value As String
            Try
                value = returnClientHyDraw32BitDataService.GetInstanceInfo()
                Return value
            Catch ex As Exception
            End Try
        End If

        Return "0"
    End Function

    ''' <summary>
    ''' Finds the model code ID through the wrapper, reads the documents linked to it, and lets the
    ''' Shared overload choose a path. A service error returns Nothing, whereas the Shared overload
    ''' returns an empty string when no document exists.
    ''' </summary>
    Public Function GetDataSheet(ByVal modelCode As String) As String


        Dim modelCodeID As Integer = getModelCodeIDbyModelCode(modelCode)
        Dim propLinkedData As DataTable

        If UseWCFService() Then
            Try
                propLinkedData = returnClientHyDraw32BitDataService.GetLinkDocs(modelCodeID)

            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            propLinkedData = oDataComponent.GetLinkDocs(modelCodeID)
        End If

        Return GetDataSheet(propLinkedData)

    End Function

    ''' <summary>
    ''' Builds a full path for each linked document row. It returns the first row typed as a data
    ''' sheet, otherwise the first row's path, and an empty string for a null or empty table.
    ''' </summary>
    Friend Shared Function GetDataSheet(ByVal propLinkedData As DataTable) As String

        Dim dataSheet As String = String.Empty
        Dim AttachmentLink As String = String.Empty

        If propLinkedData IsNot Nothing Then
            If propLinkedData.Rows.Count > 0 Then
                For i As Integer = 0 To propLinkedData.Rows.Count - 1
                    ' Column positions are fixed: 1 is the file name, 2 the document type, 3 the
                    ' relative folder, 4 the base path and 5 the UNC flag. Column 0 is never read.
                    Dim AttachmentName As String = propLinkedData.Rows(i)(1)
                    Dim DocTypeStr As String = propLinkedData.Rows(i)(2)
                    Dim SpecLinkStr As String = propLinkedData.Rows(i)(3)
                    Dim spBasePath As String = propLinkedData.Rows(i)(4)  'System Path 
                    Dim isUNC As Boolean = propLinkedData.Rows(i)(5)

                    'Handle the conversion here, to account for both Windows and Linux
                    If isUNC = False Then
                        ' With isUNC False, parts are joined with backslashes. Example: base
                        ' "C:\Lib", link "Docs" and name "pump.pdf" give "C:\Lib\Docs\pump.pdf". A
                        ' link of "\Docs" gives the same result, since no extra separator is
                        ' added.
                        If SpecLinkStr.StartsWith("\") = False Then
                            dataSheet = spBasePath & "\" & SpecLinkStr
                        Else
                            dataSheet = spBasePath & SpecLinkStr
                        End If
                        ' A trailing separator is forced so the attachment name can be appended
                        ' directly. An empty link therefore yields the base path plus one
                        ' separator.
                        If dataSheet.EndsWith("\") = False Then dataSheet &= "\"
                    Else
                        ' With isUNC True, the same rules apply with forward slashes. Example:
                        ' base "//srv/lib" and link "docs" give "//srv/lib/docs/" before the name
                        ' is appended.
                        If SpecLinkStr.StartsWith("/") = False Then
                            dataSheet = spBasePath & "/" & SpecLinkStr
                        Else
                            dataSheet = spBasePath & SpecLinkStr
                        End If
                        If dataSheet.EndsWith("/") = False Then dataSheet &= "/"
                    End If
                    dataSheet &= AttachmentName

                    ' The first row whose type reads "DATA SHEET" in any letter case is returned
                    ' at once, ending the loop.
                    If DocTypeStr.ToUpperInvariant = "DATA SHEET" Then
                        Return dataSheet
                    ElseIf i = 0 Then
                        ' Only row 0's path is kept as the fallback. So for rows manual, drawing,
                        ' data sheet the third path is returned; with no data sheet row, the first
                        ' path is returned.
                        AttachmentLink = dataSheet
                    End If

                Next i

            End If

        End If
        'If there isn't a data sheet link, then assume that the first attachment is a data sheet
        Return AttachmentLink

    End Function

    ''' <summary>
    ''' Returns the display property table from the service or the local manager. A service
    ''' exception gives Nothing after the error message.
    ''' </summary>
    Public Function GetDisplayProperties() As DataTable

        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetDisplayProperties()
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oDataComponent.GetDisplayProperties()
        End If
    End Function

    ''' <summary>
    ''' Passes on whatever success flag the service or local manager reports. A service exception
    ''' gives False after the error message.
    ''' </summary>
    Public Function DeleteDisplayPropertyCompTypelink(ByVal compTypeID As Integer, ByVal propertyID As Integer) As Boolean

        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.DeleteDisplayPropertyCompTypelink(compTypeID, propertyID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try
        Else
            Return oDataComponent.DeleteDisplayPropertyCompTypelink(compTypeID, propertyID)
        End If
    End Function
#End Region

End Class
