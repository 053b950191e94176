Imports Autodesk.AutoCAD.ApplicationServices
''' <summary>
''' Gives the add-in one entry point to the external port library: each public call goes either to a
''' local HyDrawDataManagerForApp.ExternalPortData or to a late-bound service client.
''' MDataInterface.UseWCFService decides which, on every call. Port size tables and insert-symbol
''' properties are converted into the drawing's units on the way out. Saved port definitions are
''' converted back to database units on the way in.
''' </summary>
Public Class ExternalPortData
    Implements IDisposable

    ''' <summary>
    ''' Source of every user-facing message and of the caption used in the message boxes below.
    ''' </summary>
    Private oResManager As VestLocalization.ResManager
    ''' <summary>
    ''' Caption looked up once in the constructor and reused for the connection-error and
    ''' overwrite-confirmation boxes.
    ''' </summary>
    Private msgCaption As String
    ''' <summary>
    ''' Local data manager, created only when the constructor finds the service mode off; in service
    ''' mode it stays Nothing.
    ''' </summary>
    Private oPortData As HyDrawDataManagerForApp.ExternalPortData
    ''' <summary>
    ''' Set only by a Dispose(True) call, so a second Dispose skips the service shutdown.
    ''' </summary>
    Private disposed As Boolean = False
    ''' <summary>
    ''' Declared As Object, so every member call on it is resolved at run time; a missing member
    ''' surfaces as an exception inside the surrounding Try blocks.
    ''' </summary>
    Private clientHyDraw32BitDataService As Object
    Private oShowMessage As Boolean = False
    ''' <summary>
    ''' Supplies DataPath, the library location handed to both the local manager and the service
    ''' connection.
    ''' </summary>
    Private objUtility As HyDrawCAD2024_Utility.CUtility = Nothing
    ''' <summary>
    ''' Unit settings of the document that was active when this object was built; the unit
    ''' conversions in both directions read from it.
    ''' </summary>
    Private objhydarwunits As HyDrawCAD2024_Utility.HyDrawUnits = Nothing

    ''' <summary>
    ''' Shuts down the service client only when disposing is True and service mode is on, but the
    ''' local manager is released on every call.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            If disposing Then
                ' The mode is asked again here rather than remembered, so the shutdown branch
                ' follows the current setting.
                If MDataInterface.UseWCFService() Then
                    If (Not (Me.clientHyDraw32BitDataService) Is Nothing) Then
                        Try
                            Try
                                ' The port-data connection is released on the service side first;
                                ' a failure there only shows a message, and the Finally block
                                ' still closes the channel.
                                clientHyDraw32BitDataService.CloseConnection_ExternalPortData()
                            Catch ex As Exception
                                MsgBox("Error Dispose Port")
                            End Try
                        Finally
                            ' Close is attempted only in the Created or Opened states; a Faulted
                            ' or Closed client is left as it is and then dropped.
                            If clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Created Or clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Opened Then
                                clientHyDraw32BitDataService.Close()
                            End If

                        End Try
                    End If
                End If
                ' The client reference is cleared even when service mode is off, and the object is
                ' then marked disposed.
                clientHyDraw32BitDataService = Nothing
                disposed = True
            End If
        End If
        ' Runs outside the disposing check. Setting the field to Nothing afterwards makes repeat
        ' calls skip this block.
        If Not oPortData Is Nothing Then
            oPortData.Dispose()
            oPortData = Nothing
        End If
    End Sub
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Passing True lets managed resources (the service client and the local manager) be
        ' released.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    Sub New()
        ' The resource manager must exist before msgCaption is read and before any connection
        ' error can be shown.
        oResManager = New VestLocalization.ResManager
        msgCaption = oResManager.GetString("HyDrawExternalPorts")
        objUtility = New HyDrawCAD2024_Utility.CUtility

        Dim oDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        ' Units are bound to the MDI-active document now; later conversions keep using this
        ' document even if another drawing becomes active.
        objhydarwunits = New HyDrawCAD2024_Utility.HyDrawUnits(oDoc, False)
        With objUtility
            ' Only one backend is set up: either the service client or the local manager, never
            ' both.
            If MDataInterface.UseWCFService() Then

                Me.clientHyDraw32BitDataService = New Object
                Try
                    Me.clientHyDraw32BitDataService.Open()
                    ' The channel must be opened before OpenConnection_ExternalPortData, which
                    ' points the service at the same DataPath the local manager would use.
                    Me.clientHyDraw32BitDataService.OpenConnection_ExternalPortData(.DataPath.ToString)
                Catch ex As Exception
                    ' The exception is matched by type name. Protocol and missing-endpoint errors
                    ' get the restart-service message; any other error shows its own text. The
                    ' constructor still finishes, and returnClientHyDraw32BitDataService retries
                    ' later.
                    If ex.GetType().Name = "ProtocolException" Or ex.GetType().Name = "EndpointNotFoundException" Then
                        MsgBox(oResManager.GetString("ErrorInConnectingToWindowsServiceHyDraw32BitDataServicePleaseRestartService"), MsgBoxStyle.OkOnly, msgCaption)
                    Else
                        MsgBox(oResManager.GetString("Error") & ex.Message)
                    End If
                End Try
            Else
                ' The local manager gets the data path and the shared utility object; every
                ' non-service branch below calls through it.
                oPortData = New HyDrawDataManagerForApp.ExternalPortData(.DataPath.ToString, objUtility)
            End If
        End With
    End Sub

    Public Function returnClientHyDraw32BitDataService() As Object
        ' Returns a client ready for a call. An Opened client is reused as is. A Created client is
        ' opened and connected, then returned. Any other state, or an exception while checking,
        ' falls through to building a new client below.
        Try
            If Not Me.clientHyDraw32BitDataService Is Nothing Then
                If Me.clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Opened Then
                    Return Me.clientHyDraw32BitDataService
                ElseIf Me.clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Created Then
                    ' A client still in Created state has never been opened, so it needs both Open
                    ' and the port-data connection before it can be used.
                    Me.clientHyDraw32BitDataService.Open()
                    ' objUtility is rebuilt if it was cleared, because its DataPath is needed for
                    ' the connection.
                    If objUtility Is Nothing Then
                        objUtility = New HyDrawCAD2024_Utility.CUtility
                    End If
                    With objUtility
                        Me.clientHyDraw32BitDataService.OpenConnection_ExternalPortData(.DataPath.ToString)
                        Return Me.clientHyDraw32BitDataService
                    End With
                ElseIf Me.clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Faulted Then
                    ' A Faulted channel cannot be reused; Abort tears it down and control falls
                    ' through to the rebuild below.
                    Me.clientHyDraw32BitDataService.Abort()
                ElseIf Me.clientHyDraw32BitDataService.State = ServiceModel.CommunicationState.Closed Then
                    ' A Closed client is dropped and rebuilt below. Opening and Closing states
                    ' also reach the rebuild, since no branch returns for them.
                    Me.clientHyDraw32BitDataService = Nothing
                End If
            End If
        Catch ex As Exception
            ' Any failure while probing the existing client is shown, then a fresh client is still
            ' built.
            MsgBox(oResManager.GetString("Error") & ex.Message)
        End Try
        ' Rebuild path: the old reference is discarded, and the new client goes through the same
        ' Open-then-connect order as the constructor.
        Me.clientHyDraw32BitDataService = Nothing
        Me.clientHyDraw32BitDataService = New Object
        Try
            Me.clientHyDraw32BitDataService.Open()
            If objUtility Is Nothing Then
                objUtility = New HyDrawCAD2024_Utility.CUtility
            End If
            With objUtility
                Me.clientHyDraw32BitDataService.OpenConnection_ExternalPortData(.DataPath.ToString)
            End With
        Catch ex As Exception
            ' Same classification by exception type name as in the constructor.
            If ex.GetType().Name = "ProtocolException" Or ex.GetType().Name = "EndpointNotFoundException" Then
                MsgBox(oResManager.GetString("ErrorInConnectingToWindowsServiceHyDraw32BitDataServicePleaseRestartService"), MsgBoxStyle.OkOnly, msgCaption)
            Else
                MsgBox(oResManager.GetString("Error") & ex.Message)
            End If
        End Try

        ' The new client is returned whether or not Open succeeded, so the caller's own Try
        ' receives any later failure.
        Return Me.clientHyDraw32BitDataService
    End Function
    '---------------------------------------------------------
    ' Get list of all the properties in the table Properties
    ' and their default values
    '---------------------------------------------------------
#Region " Portsize Properties "
    Public Function GetProperties() As DataTable
        ' Every lookup below follows the same pattern. In service mode an error is shown and a
        ' neutral value comes back: Nothing, 0 or String.Empty. In local mode exceptions are not
        ' caught here and reach the caller.
        If MDataInterface.UseWCFService() Then
            Try
                Return Me.returnClientHyDraw32BitDataService.GetProperties_ExternalPort()
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oPortData.GetProperties()
        End If
    End Function
    'Fill the PortType in the Properties Box
    Public Function GetPortType() As DataTable
        ' Same two-way dispatch as GetProperties; the table comes back as the source built it,
        ' with no unit conversion.
        If MDataInterface.UseWCFService() Then
            Try
                Return Me.returnClientHyDraw32BitDataService.GetPortType()
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oPortData.GetPortType()
        End If
    End Function

#Region " Get Port Table "
    ' Fill the ListBox with All the sizes of port
    Public Function GetPortSizeData(ByVal pressureLine As Boolean, ByVal PortType As String, ByVal maxPressure As String, ByVal maxFlow As String, ByVal unitType As HyDrawSystem.Utilities.EnumUnitType) As DataTable
        ' The pressure-line, type, pressure and flow filters are passed unchanged to whichever
        ' source is active; both receive unitType.
        Dim tabModelData As New DataTable
        If MDataInterface.UseWCFService() Then
            Try
                ' A service failure returns Nothing straight away, so the unit conversion below
                ' never runs on a failed call.
                tabModelData = Me.returnClientHyDraw32BitDataService.GetPortSizeData(pressureLine, PortType, maxPressure, maxFlow, unitType)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            tabModelData = oPortData.GetPortSizeData(pressureLine, PortType, maxPressure, maxFlow, unitType)
        End If
        ' Both sources return values in database units, and the conversion rewrites the table in
        ' place to the drawing's current units.
        If Not tabModelData Is Nothing Then
            ' Loop to change the data stored in the db to current units
            MDataInterface.ChangeTableValuesToCurrentUnitForPort(tabModelData, unitType, objhydarwunits)
        End If
        ' The caller gets the same DataTable instance that was converted, not a copy.
        Return tabModelData
    End Function
    'Fill the ListBox with the Selected Type
    Public Function GetPortSizeData(ByVal PortType As String, ByVal PortSize As String, ByVal unitType As HyDrawSystem.Utilities.EnumUnitType) As DataTable
        ' This overload sends only type and size to the source; unitType is used only for the
        ' conversion to current units afterwards.
        Dim tabModelData As New DataTable
        If MDataInterface.UseWCFService() Then
            Try
                ' Service-side this is a differently named operation (GetPortSizeDataByPortType)
                ' from the local overload it mirrors.
                tabModelData = Me.returnClientHyDraw32BitDataService.GetPortSizeDataByPortType(PortType, PortSize)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            tabModelData = oPortData.GetPortSizeData(PortType, PortSize)
        End If
        If Not tabModelData Is Nothing Then
            ' Loop to change the data stored in the db to current units
            MDataInterface.ChangeTableValuesToCurrentUnitForPort(tabModelData, unitType, objhydarwunits)
        End If
        Return tabModelData
    End Function
#End Region
    'Get the Property ID from displayName
    Public Function GetPropertyID(ByVal displayName As String) As Integer
        ' Maps a display name to its property ID; 0 is the value a caller sees when the service
        ' call fails.
        If MDataInterface.UseWCFService() Then
            Try
                Return Me.returnClientHyDraw32BitDataService.GetPropertyID_ExternalPort_ByDisplayName(displayName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return 0
            End Try
        Else
            Return oPortData.GetPropertyID(displayName)
        End If
    End Function
    ' Get Port Property Display Name
    Public Function GetPortPropertyDisplayName(ByVal internalName As String) As String
        ' Returns String.Empty on service failure, unlike most string lookups here, which return
        ' Nothing.
        If MDataInterface.UseWCFService() Then
            Try
                Return Me.returnClientHyDraw32BitDataService.GetPortPropertyDisplayName(internalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oPortData.GetPortPropertyDisplayName(internalName)
        End If
    End Function
    'Save the Port Definition
    Public Function SavePortDataToLibrary(ByVal portData As HyDrawSystem.ModelData, ByVal unitType As HyDrawSystem.Utilities.EnumUnitType) As Boolean
        ' bReturn is never set on the "No" branches, so Exit Function returns False there.
        Dim bReturn As Boolean
        Dim oPropertyCollection As HyDrawSystem.ModelData
        ' Works on a converted copy, so the caller's ModelData keeps its values in drawing units.
        oPropertyCollection = ChangePropValueToDataBaseUnit(portData, unitType)
        ' The existence key is read from the caller's original data. Only CUnitFloat values are
        ' converted, so PortSize should match the copy's value as long as it is not a CUnitFloat.
        Dim PortSize As String = portData("PortSize").Value
        If MDataInterface.UseWCFService() Then
            Try
                ' An empty property set is refused with False before the service is contacted.
                Dim PropCount As Integer = oPropertyCollection.PropertyCount
                If PropCount > 0 Then
                    ' The service takes a plain PropertySpec array, so the collection is copied
                    ' into one sized PropCount elements (indexes 0 to PropCount - 1).
                    Dim oPropertySpec(PropCount - 1) As HyDrawSystem.PropertySpec
                    Dim I As Int16
                    For I = 0 To PropCount - 1
                        oPropertySpec(I) = oPropertyCollection(I)
                    Next
                    ' The result is late-bound Object and compared with True, so it must convert
                    ' to Boolean.
                    Dim Result As Object = Me.returnClientHyDraw32BitDataService.IsPortExists(PortSize)
                    If Result = True Then
                        ' The user decides whether to overwrite. Yes updates the existing entry;
                        ' No exits and returns False with nothing written.
                        If MsgBox(oResManager.GetString("PortSizeAlreadyExistsWantToOverwrite"), MsgBoxStyle.YesNo, msgCaption) = MsgBoxResult.Yes Then
                            bReturn = Me.returnClientHyDraw32BitDataService.UpdatePortData(oPropertySpec, unitType)
                            Return bReturn
                        Else
                            Exit Function
                        End If
                    Else
                        ' New sizes are inserted; the values are already in database units while
                        ' unitType is passed along.
                        bReturn = Me.returnClientHyDraw32BitDataService.SavePortDataToLibrary(oPropertySpec, unitType)
                        Return bReturn
                    End If
                Else
                    ' With zero properties nothing is saved and False comes back.
                    bReturn = False
                    Return bReturn
                End If
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return False
            End Try

        Else
            'If the Port Size already exists then Display and warning to the user
            If oPortData.isPortExists(PortSize) Then
                ' The local path asks the same overwrite question, with no empty-collection check
                ' before it.
                If MsgBox(oResManager.GetString("PortSizeAlreadyExistsWantToOverwrite"), MsgBoxStyle.YesNo, msgCaption) = MsgBoxResult.Yes Then
                    bReturn = oPortData.UpdatePortData(oPropertyCollection, unitType)
                    Return bReturn
                Else
                    Exit Function
                End If
            Else
                ' Returns whatever the local manager reports for the insert.
                bReturn = oPortData.SavePortDataToLibrary(oPropertyCollection, unitType)
                Return bReturn
            End If
        End If

    End Function
#Region "Unit Conversion Functions"
    Private Function ChangePropValueToDataBaseUnit(ByVal oProp As HyDrawSystem.ModelData, ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType) As HyDrawSystem.ModelData
        ' Recreates the units object from the active document if it is missing, so the category
        ' lookups below always have a source.
        If objhydarwunits Is Nothing Then
            Dim oDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            objhydarwunits = New HyDrawCAD2024_Utility.HyDrawUnits(oDoc, False)
        End If
        With objhydarwunits

            Dim oUnitCategories As HyDrawCAD2024_Utility.HyDrawUnits.Units = .Categories

            Dim strPrimaryUnit As String
            Dim unitCategoryId As Integer
            Dim m_oGenData As New HyDrawGenData
            ' Builds a new ModelData and copies each field into new PropertySpec objects. Writing
            ' converted values to the copies leaves the input specs untouched.
            Dim retOProp As New HyDrawSystem.ModelData
            For Each propertySpec As HyDrawSystem.PropertySpec In oProp
                Dim propSpec As New HyDrawSystem.PropertySpec
                With propSpec
                    .InternalName = propertySpec.InternalName
                    .Name = propertySpec.Name
                    .SortKey = propertySpec.SortKey
                    .Value = propertySpec.Value
                    .Visible = propertySpec.Visible
                    .Datatype = propertySpec.Datatype
                    .Displayable = propertySpec.Displayable
                    .DesignProperty = propertySpec.DesignProperty
                    .UnitCategory = propertySpec.UnitCategory
                End With
                retOProp.AddProperty(propSpec)
            Next
            ' Two lookup tables are loaded once per call: category rows with their unit setting,
            ' and units with their precision. The loop below only filters them.
            Dim UnitCatDt As DataTable = CType(m_oGenData.GetUnitCategoryWithUnitSetting(), DataTable)
            Dim UnitDt As DataTable = m_oGenData.GetUnitWithUnitPrecision()
            For Each property1 As HyDrawSystem.PropertySpec In retOProp
                ' Only CUnitFloat properties with a positive UnitCategory and a matching category
                ' row are converted; everything else keeps its value.
                If property1.Datatype = HyDrawSystem.PropertySpec.EnumDataType.Double Then
                    If property1.UnitCategory > 0 Then
                        ' The filter is built by concatenation; for UnitCategory 3 the expression
                        ' is "UnitCategoryID =3", and only the first match (rows(0)) is used.
                        Dim rows() As DataRow = UnitCatDt.Select("UnitCategoryID =" & property1.UnitCategory)
                        If rows.Length > 0 Then
                            ' Imperial selects the category's imperial primary unit. Any other
                            ' UnitType, including Metric, selects the metric one.
                            If UnitType = HyDrawSystem.Utilities.EnumUnitType.Imperial Then     '-- Imperial
                                strPrimaryUnit = oUnitCategories.UnitCategory(property1.UnitCategory).PrimaryUnitImperial
                            Else
                                strPrimaryUnit = oUnitCategories.UnitCategory(property1.UnitCategory).PrimaryUnitMetric
                            End If

                            ' The category ID is taken from the units object rather than from the
                            ' property, then handed to the converter.
                            unitCategoryId = oUnitCategories.UnitCategory(property1.UnitCategory).ID
                            ' The primary unit's row is found by InternalName so that its
                            ' precision data can go to the converter.
                            Dim rowSelected() As DataRow = UnitDt.Select("InternalName='" & strPrimaryUnit & "'")
                            If rowSelected.Length > 0 Then
                                ' With a unit row found, the four-data overload converts using the
                                ' category row and the unit row.
                                property1.Value = m_oGenData.GetConvertedValueToDBUnit(property1.Value, strPrimaryUnit, unitCategoryId, rows(0), rowSelected(0))
                            Else
                                ' With no unit row for the primary unit, the converter is called
                                ' without it.
                                property1.Value = m_oGenData.GetConvertedValueToDBUnit(property1.Value, strPrimaryUnit, unitCategoryId, rows(0))
                            End If
                        Else
                            ' A category with no row in UnitCatDt leaves the value as entered.
                            property1.Value = property1.Value
                        End If
                    Else
                        property1.Value = property1.Value
                    End If
                Else
                    property1.Value = property1.Value
                End If
            Next
            ' The data helper is released once both passes are done; the returned copy does not
            ' depend on it.
            m_oGenData.Dispose()
            m_oGenData = Nothing
            ' Returns the converted copy; the caller's ModelData is left as it was.
            Return retOProp
        End With


    End Function

#End Region

#End Region

    '---------------------------------------------------------
    ' Get list of all the properties in the Field MODELPROPNAMES
    ' that can be used as column headers in the grid
    ' Return Datatable with columns DISPLAYNAME and ID
    '---------------------------------------------------------
#Region " Grid Properties "


    '---------------------------------------------------------
    ' Get list of all the properties that represent the port
    ' This is not used as column headers, but the properties 
    ' for the port block
    ' (InternalSpec list)
    ' Used to place values when drawing 
    '---------------------------------------------------------

    Public Function GetPortDesignProperties(ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType) As HyDrawSystem.Properties
        ' Unlike GetPortDesignPropertiesInsertSymbol, this returns values as the source stores
        ' them, with no conversion to current units.
        If MDataInterface.UseWCFService() Then
            Try
                Dim PSpecs() As HyDrawSystem.PropertySpec
                Dim Props As HyDrawSystem.Properties
                ' The late-bound result is cast to a PropertySpec array; a result of another type
                ' throws and lands in the Catch, which returns Nothing.
                PSpecs = CType(Me.returnClientHyDraw32BitDataService.GetPortDesignProperties(UnitType), HyDrawSystem.PropertySpec())
                Props = New HyDrawSystem.Properties()
                ' A Nothing or empty array yields an empty Properties object, not Nothing; Nothing
                ' is kept for a failed call.
                If Not PSpecs Is Nothing Then
                    If PSpecs.Length > 0 Then
                        ' The Int16 counter limits the loop to 32767 specs; a longer array
                        ' overflows and goes to the Catch.
                        Dim I As Int16
                        For I = 0 To PSpecs.Length - 1
                            Props.AddProperty(PSpecs(I))
                        Next
                    End If
                End If
                Return Props
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            ' The local manager's collection is returned as is.
            Return oPortData.GetPortDesignProperties(UnitType)
        End If

    End Function

    Public Function GetPortDesignPropertiesInsertSymbol(ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType) As HyDrawSystem.Properties
        ' Fetches the same design properties as GetPortDesignProperties, then converts them to the
        ' drawing's current units on both paths.
        Dim returnProps As HyDrawSystem.Properties
        If MDataInterface.UseWCFService() Then
            Try
                Dim PSpecs() As HyDrawSystem.PropertySpec
                Dim Props As HyDrawSystem.Properties
                PSpecs = CType(Me.returnClientHyDraw32BitDataService.GetPortDesignProperties(UnitType), HyDrawSystem.PropertySpec())
                Props = New HyDrawSystem.Properties()
                If Not PSpecs Is Nothing Then
                    If PSpecs.Length > 0 Then
                        Dim I As Int16
                        For I = 0 To PSpecs.Length - 1
                            Props.AddProperty(PSpecs(I))
                        Next
                    End If
                End If
                ' Conversion happens inside the Try, so a conversion error also returns Nothing in
                ' service mode.
                returnProps = MDataInterface.ChangePropValueToCurrentUnit(Props, UnitType, objhydarwunits)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Dim BSpecs As HyDrawSystem.Properties
            BSpecs = oPortData.GetPortDesignPropertiesInsertSymbol(UnitType)
            ' In local mode the insert-symbol variant of the local manager is used, and any
            ' conversion error goes to the caller.
            returnProps = MDataInterface.ChangePropValueToCurrentUnit(BSpecs, UnitType, objhydarwunits)
        End If
        Return returnProps
    End Function
    '---------------------------------------------------------
    ' Get list of all the properties that represent the Port/Component
    ' These are used to display the properties in the Assign the properties
    ' form ListView
    '---------------------------------------------------------
    Public Function GetPortProperties(ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType) As HyDrawSystem.Properties
        ' Returns property values in stored units on both paths; the insert-symbol variant below
        ' is the one that converts.
        If MDataInterface.UseWCFService() Then
            Try
                Dim PSpecs() As HyDrawSystem.PropertySpec
                Dim Props As HyDrawSystem.Properties
                PSpecs = CType(Me.returnClientHyDraw32BitDataService.GetPortProperties(UnitType), HyDrawSystem.PropertySpec())
                Props = New HyDrawSystem.Properties()
                If Not PSpecs Is Nothing Then
                    If PSpecs.Length > 0 Then
                        Dim I As Int16
                        For I = 0 To PSpecs.Length - 1
                            Props.AddProperty(PSpecs(I))
                        Next
                    End If
                End If
                Return Props
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            ' The local result is returned unconverted.
            Return oPortData.GetPortProperties(UnitType)
        End If
    End Function
    '---------------------------------------------------------
    ' Get list of all the properties that represent the Port
    ' These are used to display the properties in the Assign the properties
    ' form ListView
    '---------------------------------------------------------
    Public Function GetPortPropertiesInsertSymbol(ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType) As HyDrawSystem.Properties
        ' Starts as an empty collection, so an empty service reply still goes through conversion
        ' and returns an empty set.
        Dim retValue As New HyDrawSystem.Properties
        If MDataInterface.UseWCFService() Then
            Try
                Dim PSpecs() As HyDrawSystem.PropertySpec
                PSpecs = CType(Me.returnClientHyDraw32BitDataService.GetPortPropertiesInsertSymbol(UnitType), HyDrawSystem.PropertySpec())
                If Not PSpecs Is Nothing Then
                    If PSpecs.Length > 0 Then
                        Dim I As Int16
                        For I = 0 To PSpecs.Length - 1
                            retValue.AddProperty(PSpecs(I))
                        Next
                    End If
                End If
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            retValue = oPortData.GetPortPropertiesInsertSymbol(UnitType)
        End If
        ' Conversion sits outside the Try, so in service mode a conversion error is not caught
        ' here, unlike in GetPortDesignPropertiesInsertSymbol.
        Return MDataInterface.ChangePropValueToCurrentUnit(retValue, UnitType, objhydarwunits)
    End Function
#End Region

    '---------------------------------------------------------
    ' Get list of all the properties in the Field MODELPROPNAMES
    ' that can be used as data headers in the Grid
    ' or as display format in the block
    ' Return Datatable with columns DISPLAYNAME
    '---------------------------------------------------------
#Region " Display Properties "

    Public Function GetDisplayProperties() As DataTable
        ' Returns the table of display properties used as grid headers or block display formats,
        ' straight from the source.
        If MDataInterface.UseWCFService() Then
            Try
                Return Me.returnClientHyDraw32BitDataService.GetDisplayProperties_ExternalPort()
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oPortData.GetDisplayProperties
        End If
    End Function

    Public Function GetPropertyInternalName(ByVal DisplayName As String) As String
        ' Display-name lookup; returns Nothing when the service call fails.
        If MDataInterface.UseWCFService() Then
            Try
                Return Me.returnClientHyDraw32BitDataService.GetPropertyInternalName_ExternalPort_DisplayName(DisplayName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oPortData.GetPropertyInternalName(DisplayName)
        End If
    End Function


    Public Function GetPropertyInternalName(ByVal DispID As Integer) As String
        ' Same lookup keyed by display ID; the service exposes it under a separate operation name.
        If MDataInterface.UseWCFService() Then
            Try
                Return Me.returnClientHyDraw32BitDataService.GetPropertyInternalName_ExternalPort_DispID(DispID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oPortData.GetPropertyInternalName(DispID)
        End If
    End Function

    ' This Function is to get the Display property id 
    ' Used for controlling the GridData
    ' When inserting blocks on the drawing
    Public Function GetDisplayPropertyIDByInternalName(ByVal InternalName As String) As Integer
        ' Reverse lookup used when inserting blocks; 0 means the service call failed.
        If MDataInterface.UseWCFService() Then
            Try
                Return Me.returnClientHyDraw32BitDataService.GetDisplayPropertyIDByInternalName(InternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return 0
            End Try
        Else
            Return oPortData.GetDisplayPropertyIDByInternalName(InternalName)
        End If
    End Function
    ' This Function is to get the internalname field and unitcatid field 
    ' These are used to convert data between units
    ' Used for controlling the GridData
    Public Function GetDisplayPropertyInfo(ByVal displayPropID As Integer) As DataTable
        ' Returns the internal name and unit category rows that callers use to convert grid values
        ' between units.
        If MDataInterface.UseWCFService() Then
            Try
                Return Me.returnClientHyDraw32BitDataService.GetDisplayPropertyInfo_ExternalPort(displayPropID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oPortData.GetDisplayPropertyInfo(displayPropID)
        End If
    End Function
#End Region

    '---------------------------------------------------------
    ' INFORMATION ON A PROPERTY
    '---------------------------------------------------------
#Region " Property Information "


#Region " Display Property "

    ' Converts a property ID to its display name. Used by the list boxes in forms, where the display
    ' name shows up, while their tag has the ID.
    ' These are for display properties only, including these
    Public Function GetPropertyDisplayName(ByVal PropertyID As Integer) As String
        ' The ID comes from a list box tag, and the display name goes back for showing; Nothing is
        ' returned on service failure.
        If MDataInterface.UseWCFService() Then
            Try
                Return Me.returnClientHyDraw32BitDataService.GetPropertyDisplayName(PropertyID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oPortData.GetPropertyDisplayName(PropertyID)
        End If
    End Function
    ' Converts a property internal name to its display name.
    ' These are for display properties only, including these
    Public Function GetPropertyDisplayName(ByVal internalName As String) As String
        ' Returns String.Empty rather than Nothing when the service fails.
        If MDataInterface.UseWCFService() Then
            Try
                Return Me.returnClientHyDraw32BitDataService.GetPropertyDisplayName_ExternalPort_ByInternalName(internalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return String.Empty
            End Try
        Else
            Return oPortData.GetPropertyDisplayName(internalName)
        End If
    End Function
#End Region

#Region " Design Property "

    ' Converts a property ID to its display name.
    ' These are for Design properties only. which are not in the MODELPROPNAMES table
    Public Function GetDesignPropertyDisplayName(ByVal PropertyID As Integer) As String
        ' Looks up design properties, which are kept apart from display properties; Nothing is
        ' returned on service failure.
        If MDataInterface.UseWCFService() Then
            Try
                Return Me.returnClientHyDraw32BitDataService.GetDesignPropertyDisplayName_ExternalPort(PropertyID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oPortData.GetDesignPropertyDisplayName(PropertyID)
        End If
    End Function

    'Display for Internal Names
    'Get Design Property Display Name 
    Public Function GetDesignPropertyDisplayName(ByVal oInternalName As String) As String
        ' The internal-name variant of the design-property display lookup.
        If MDataInterface.UseWCFService() Then
            Try
                Return Me.returnClientHyDraw32BitDataService.GetDesignPropertyDisplayName_ExternalPort_ByInternalName(oInternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oPortData.GetDesignPropertyDisplayName(oInternalName)
        End If
    End Function

    ''' <summary>
    ''' Maps a design property's display name back to its internal name.
    ''' </summary>
    Public Function GetDesignPropertyInternalName(ByVal DisplayName As String) As String
        If MDataInterface.UseWCFService() Then
            Try
                Return Me.returnClientHyDraw32BitDataService.GetDesignPropertyInternalName_displayName_ExternalPort(DisplayName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oPortData.GetDesignPropertyInternalName(DisplayName)
        End If
    End Function

    ''' <summary>
    ''' Maps a design property ID to its internal name.
    ''' </summary>
    Public Function GetDesignPropertyInternalName(ByVal PropID As Integer) As String
        If MDataInterface.UseWCFService() Then
            Try
                Return Me.returnClientHyDraw32BitDataService.GetDesignPropertyInternalName_PropID_ExternalPort(PropID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oPortData.GetDesignPropertyInternalName(PropID)
        End If
    End Function
#End Region


    ''' <summary>
    ''' Unit category of a display property; 0 is returned when the service call fails.
    ''' </summary>
    Public Function GetPropertyUnitCategoryID(ByVal InternalName As String) As Integer
        If MDataInterface.UseWCFService() Then
            Try
                Return Me.returnClientHyDraw32BitDataService.GetPropertyUnitCategoryID_ExternalPort_ByInternalName(InternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return 0
            End Try
        Else
            Return oPortData.GetPropertyUnitCategoryID(InternalName)
        End If
    End Function
    ''' <summary>
    '''This Function is to get property units and unitsymbol
    ''' used in grid class
    ''' </summary>
    ''' <param name="InternalName"></param>
    ''' <param name="UnitType"></param>
    Public Function GetPropertyUnits(ByVal InternalName As String, ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType) As String
        ' Returns the unit text for a property in the requested unit system, as the source formats
        ' it.
        If MDataInterface.UseWCFService() Then
            Try
                Return Me.returnClientHyDraw32BitDataService.GetPropertyUnits_ExternalPort(InternalName, UnitType)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oPortData.GetPropertyUnits(InternalName, UnitType)
        End If
    End Function

    ''' <summary>
    ''' Same as GetPropertyUnits, but for design properties.
    ''' </summary>
    Public Function GetDesignPropertyUnits(ByVal InternalName As String, ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType) As String
        If MDataInterface.UseWCFService() Then
            Try
                Return Me.returnClientHyDraw32BitDataService.GetDesignPropertyUnits_ExternalPort(InternalName, UnitType)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oPortData.GetDesignPropertyUnits(InternalName, UnitType)
        End If
    End Function

    ''' <summary>
    ''' Unit category of a design property; 0 is returned on service failure.
    ''' </summary>
    Public Function GetDesignPropertyUnitCategoryID(ByVal InternalName As String) As Integer
        If MDataInterface.UseWCFService() Then
            Try
                Return Me.returnClientHyDraw32BitDataService.GetDesignPropertyUnitCategoryID_ExternalPort_ByInternalName(InternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return 0
            End Try
        Else
            Return oPortData.GetDesignPropertyUnitCategoryID(InternalName)
        End If
    End Function

    ''' <summary>
    ''' The data type is returned as an Integer ID; 0 is returned on service failure.
    ''' </summary>
    Public Function GetPropertyDataTypeID(ByVal InternalName As String) As Integer
        If MDataInterface.UseWCFService() Then
            Try
                Return Me.returnClientHyDraw32BitDataService.GetPropertyDataTypeID_ExternalPort_ByInternalName(InternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return 0
            End Try
        Else
            Return oPortData.GetPropertyDataTypeID(InternalName)
        End If
    End Function


    Public Function GetPortSizeForPortType(ByVal PortType As String, ByVal unitType As HyDrawSystem.Utilities.EnumUnitType) As DataTable
        ' unitType goes to the source only; no conversion is applied here, unlike GetPortSizeData.
        Dim retDataTable As New DataTable
        If MDataInterface.UseWCFService() Then
            Try
                retDataTable = Me.returnClientHyDraw32BitDataService.GetPortSizeforPortType(PortType, unitType)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            retDataTable = oPortData.GetPortSizeForPortType(PortType, unitType)
        End If
        Return retDataTable
    End Function

    'for Getting Internal Names
    Public Function GetPortDesignProperties() As DataTable
        Dim retDataTable As New DataTable
        ' This overload returns the design properties' internal names as a table rather than a
        ' Properties collection.
        If MDataInterface.UseWCFService() Then
            Try
                Return Me.returnClientHyDraw32BitDataService.GetPortDesignProperties_InternalName
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        Else
            Return oPortData.GetPortDesignProperties()
        End If
    End Function
#End Region

    ''' <summary>
    ''' These four members call only the local manager, so they need the mode in which the
    ''' constructor created oPortData.
    ''' </summary>
    Public Function GetDisplayPropertyInfoWithPropDetails(ByVal displayPropID As DataTable) As DataTable
        Return oPortData.GetDisplayPropertyInfoWithPropDetails(displayPropID)
    End Function
    Public Function GetPropertyUnitCategoryIDFromInternalName(ByVal InternalName() As String) As DataTable
        Return oPortData.GetPropertyUnitCategoryIDFromInternalName(InternalName)
    End Function
    ''' <summary>
    ''' Reads through the local manager only, like the members around it.
    ''' </summary>
    Public Function GetPortDisplayPropertyWithUnitCategory() As DataTable
        Return oPortData.GetPortDisplayPropertyWithUnitCategory()
    End Function
    ''' <summary>
    ''' The three property names are passed unchanged to the local manager.
    ''' </summary>
    Public Function GetUnitCategorywithInternalNameForDisplayFormat(ByVal prop1 As String, ByVal prop2 As String, ByVal prop3 As String) As DataTable
        Return oPortData.GetUnitCategorywithInternalNameForDisplayFormat(prop1, prop2, prop3)
    End Function
End Class
