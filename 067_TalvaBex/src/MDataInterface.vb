Imports HyDrawCAD2024_Utility
Imports VestLocalization
Module MDataInterface
    ''' <summary>
    ''' Holds the table mapping each property column name (first column) to its unit category ID
    ''' (the "UnitCategory" column). Each table conversion call replaces it, and GetUnitCategory
    ''' hands out whatever the most recent call stored.
    ''' </summary>
    Private oUnitCategory As DataTable
    ''' <summary>
    ''' Per-category unit details derived from oUnitCategory. The first column is the category ID,
    ''' and the conversions also read "UnitIDImperial", "UnitIDMetric", "InternalName" and
    ''' "CurrentUnitType". Each table conversion call replaces it.
    ''' </summary>
    Private oUnitsDetails As DataTable

    ''' <summary>
    ''' Created on first use by GetHyDrawGentData. Every conversion routine then reuses the same
    ''' instance, and it is public, so outside code can replace it.
    ''' </summary>
    Public oHyDrawData As HyDrawGenData
    ''' <summary>
    ''' Latch for ShowMessageforUnit. Once set to True it is never cleared here, so the warning
    ''' appears at most once for as long as this module lives.
    ''' </summary>
    Private oShowMessage As Boolean = False
    ''' <summary>
    ''' Cached unit table, reloaded only when it is missing or empty. Rows are found by
    ''' "InternalName" or "UnitID"; the first column is the unit ID and "UnitPrecision" gives the
    ''' number of decimal places.
    ''' </summary>
    Private oUnits As DataTable

    ''' <summary>
    ''' Cached conversion table with FromUnitID, ToUnitID and MultiplicationFactor columns. Like
    ''' oUnits, it is fetched once and reloaded only when it is missing or empty.
    ''' </summary>
    Private oUnitConversion As DataTable
    ''' <summary>
    ''' Always returns False; nothing in this module branches on it.
    ''' </summary>
    Function UseWCFService() As Boolean
        Return False
    End Function
    ''' <summary>
    ''' Returns Nothing until a table conversion has run at least once; after that it returns the
    ''' category map from the most recent call.
    ''' </summary>
    Function GetUnitCategory() As DataTable
        Return oUnitCategory
    End Function

    ''' <summary>
    ''' Same lifetime as GetUnitCategory: it reflects only the last table conversion, including one
    ''' that exited early after the lookup.
    ''' </summary>
    Function GetUnitDetails() As DataTable
        Return oUnitsDetails
    End Function

    ''' <summary>
    ''' Lazy creation. Because every conversion entry point assigns the result back to oHyDrawData,
    ''' all calls share one HyDrawGenData.
    ''' </summary>
    Function GetHyDrawGentData() As HyDrawGenData
        If oHyDrawData Is Nothing Then
            oHyDrawData = New HyDrawGenData
        End If
        Return oHyDrawData
    End Function
    ''' <summary>
    ''' Rewrites numeric cells of oTempTable in place, from the unit system the stored values are in
    ''' to the primary unit of UnitType. It maps column names to unit categories, picks a source and
    ''' target unit ID per category, and converts each parseable cell. Temperatures use offset
    ''' formulas; everything else uses a multiplication factor. Cells that are blank or non-numeric
    ''' are left untouched.
    ''' </summary>
    Sub ChangeTableValuesToCurrentUnitForPipeNTube(ByRef oTempTable As DataTable, ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType, ByVal oHyDrawUnits As HyDrawCAD2024_Utility.HyDrawUnits)
        Dim e As Integer
        Dim j As Integer
        ' When the caller passes no units object, one is built from the active drawing, so this
        ' path needs an open document.
        If oHyDrawUnits Is Nothing Then
            Dim oDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            oHyDrawUnits = New HyDrawCAD2024_Utility.HyDrawUnits(oDoc, False)
        End If
        Dim oUnitDatabase As HyDrawCAD2024_Utility.HyDrawUnits.Units = oHyDrawUnits.Categories()
        Dim UnitPrecision As Integer


        oHyDrawData = GetHyDrawGentData()

        ' An empty table returns before any lookup, so oUnitCategory and oUnitsDetails keep the
        ' values from the previous call.
        If oTempTable.Rows.Count = 0 Then
            Exit Sub
        End If

        Dim sPropname() As String
        ' Column 0 is never treated as a property, and a trailing column named DATASHEET (any
        ' case) is excluded too. Example: columns Name, OD, WT, Datasheet give Count 4, so
        ' ReDim(2) creates three slots, the loop fills slot 0 with OD and slot 1 with WT, and slot
        ' 2 stays Nothing.
        If oTempTable.Columns(oTempTable.Columns.Count - 1).ColumnName.ToUpperInvariant() = "DATASHEET" Then
            ReDim sPropname(oTempTable.Columns.Count - 2)
            For e = 1 To (oTempTable.Columns.Count - 2)
                Dim PropName As String = oTempTable.Columns(e).ColumnName
                sPropname(e - 1) = PropName
            Next
        Else
            ' Without DATASHEET, every column after the first is collected. ReDim(Count - 1) again
            ' leaves the final slot Nothing.
            ReDim sPropname(oTempTable.Columns.Count - 1)
            For e = 1 To (oTempTable.Columns.Count - 1)
                Dim PropName As String = oTempTable.Columns(e).ColumnName
                sPropname(e - 1) = PropName
            Next
        End If


        ' ConnectionLineData resolves pipe and tube property names to category IDs and is disposed
        ' as soon as the map is built.
        Dim oPipeNTubeData As ConnectionLineData = New ConnectionLineData()
        oUnitCategory = oPipeNTubeData.GetPropertyUnitCategoryIDFromInternalName(sPropname)
        oPipeNTubeData.Dispose()

        Dim ErrorCount As Integer = 0

        oUnitsDetails = oHyDrawData.GetUnitDetailsForProperties(oUnitCategory)

        ' A missing or empty category map, or missing or empty details, ends the call silently: no
        ' values change and no warning is shown.
        If oUnitCategory Is Nothing Then
            Exit Sub
        ElseIf oUnitCategory.Rows.Count = 0 Then
            Exit Sub
        End If
        If oUnitsDetails Is Nothing Then
            Exit Sub
        ElseIf oUnitsDetails.Rows.Count = 0 Then
            Exit Sub
        End If
        ' Only the first details row decides which stored unit system applies, and that choice is
        ' used for every category in the loop.
        Dim CurrentUnitType As HyDrawSystem.Utilities.EnumUnitType = oUnitsDetails.Rows(0)("CurrentUnitType")

        Dim PropUnitId As Integer
        Dim FromUnitName As String

        ' The unit and conversion tables survive across calls because they are module fields; only
        ' a missing or empty table triggers a reload.
        If oUnits Is Nothing Then
            oUnits = oHyDrawData.GetUnitsTable()
        ElseIf oUnits.Rows.Count = 0 Then
            oUnits = oHyDrawData.GetUnitsTable()
        End If

        If oUnitConversion Is Nothing Then
            oUnitConversion = oHyDrawData.GetUnitConversiontable
        ElseIf oUnitConversion.Rows.Count = 0 Then
            oUnitConversion = oHyDrawData.GetUnitConversiontable()
        End If

        Try
            ' One pass per unit category. All property columns mapped to that category are
            ' converted with the same source unit, target unit and precision.
            For e = 0 To oUnitsDetails.Rows.Count - 1

                PropUnitId = oUnitsDetails.Rows(e)(0)
                ' Categories that the drawing's unit database does not know are skipped without
                ' counting as errors, so they never trigger the warning.
                If oUnitDatabase.UnitCategoryExistByID(PropUnitId) = False Then
                    Continue For
                End If


                Dim oRow As DataRow()
                ' The category ID is quoted in the filter, so the match relies on the DataTable
                ' expression engine comparing the column with the string form of the ID.
                oRow = oUnitCategory.Select("UnitCategory ='" & PropUnitId.ToString & "'")
                If oRow.Length > 0 Then
                    For Each items As DataRow In oRow
                        Dim ColName As String = items.Item(0).ToString
                        Dim FromUnitID As Integer
                        ' The source unit ID comes from the system the stored data is currently
                        ' in, not from the requested UnitType.
                        If CurrentUnitType = HyDrawSystem.Utilities.EnumUnitType.Imperial Then
                            FromUnitID = oUnitsDetails.Rows(e).Item("UnitIDImperial")
                        Else
                            FromUnitID = oUnitsDetails.Rows(e).Item("UnitIDMetric")
                        End If

                        ' Despite its name, FromUnitName receives the target unit: the drawing's
                        ' primary unit for this category in the requested system.
                        If (UnitType = HyDrawSystem.Utilities.EnumUnitType.Imperial) Then
                            FromUnitName = oUnitDatabase.UnitCategory(PropUnitId).PrimaryUnitImperial
                        Else
                            FromUnitName = oUnitDatabase.UnitCategory(PropUnitId).PrimaryUnitMetric
                        End If
                        Dim oToUnitId As Integer, PrecisionRow() As DataRow
                        ' The target unit's row supplies both the target ID (first column) and the
                        ' decimal places used for rounding.
                        PrecisionRow = oUnits.Select("InternalName ='" & FromUnitName & "'")

                        oToUnitId = PrecisionRow(0)(0)
                        ' Equal IDs mean the data is already in the wanted unit, so the whole
                        ' column is skipped and no conversion row is needed.
                        If FromUnitID <> oToUnitId Then
                            UnitPrecision = PrecisionRow(0).Item("UnitPrecision")
                            Dim UnitCategory As String = oUnitsDetails.Rows(e).Item("InternalName")
                            Dim FromTempUnit As String = String.Empty
                            'Temperature properties have a conversion of their own
                            If UnitCategory = "Temperature" Then
                                Dim Tempunit() As DataRow = oUnits.Select("UnitID ='" & FromUnitID & "'")
                                FromTempUnit = Tempunit(0)("InternalName")
                            End If
                            ' TryParse only acts as a gate here; the original cell text is what
                            ' gets passed on to the converters.
                            For j = 0 To oTempTable.Rows.Count - 1
                                If oTempTable.Rows(j).Item(ColName).ToString <> String.Empty Then
                                    Dim i As Double
                                    If Double.TryParse(oTempTable.Rows(j).Item(ColName).ToString, i) = True Then
                                        If UnitCategory = "Temperature" Then
                                            Dim convertTovalue As Double = GetConversionFactorForTemparature(oTempTable.Rows(j).Item(ColName).ToString, FromTempUnit, FromUnitName, UnitPrecision)
                                            oTempTable.Rows(j).Item(ColName) = convertTovalue
                                        Else
                                            ' Example: a factor of 25.4 and a cell of "2" give
                                            ' 50.8 after rounding to UnitPrecision, and
                                            ' GetRoundOFConvertedValue keeps one decimal for
                                            ' values from 10 to 100, giving 50.8.
                                            Dim ConversionFactor As Double = GetUnitConversionFactor(FromUnitID, oToUnitId, oUnitConversion)
                                            Dim convertTovalue As String = GetConvertedValue(oTempTable.Rows(j).Item(ColName).ToString, ConversionFactor, UnitPrecision)
                                            oTempTable.Rows(j).Item(ColName) = convertTovalue
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    Next
                Else
                    ' Counts categories that have details but no mapped property column. Any
                    ' nonzero count leads to the one-time reset warning.
                    ErrorCount = ErrorCount + 1
                End If
            Next

            ' Both the normal path and the Catch report the count. After an exception the table
            ' may be only partly converted, so the Catch always counts at least one error.
            ShowMessageforUnit(ErrorCount)
        Catch ex As Exception
            ShowMessageforUnit(ErrorCount + 1)
        End Try

    End Sub
    ''' <summary>
    ''' Each unit internal name is stored under its category name as the key. Collection keys are
    ''' case-insensitive and Add throws on a duplicate key, so filling the same collection twice
    ''' fails.
    ''' </summary>
    Sub GetFPTUnitCollection(ByRef oFPTUnit As Collection)
        oFPTUnit.Add("poundspersquareinch", "Pressure")
        oFPTUnit.Add("gallonsperminute", "Flow")
        oFPTUnit.Add("poundfeet", "Torque")
        oFPTUnit.Add("inches", "Length")
        oFPTUnit.Add("horsepowerelectric", "Power")
        oFPTUnit.Add("ampere", "Current")
        oFPTUnit.Add("cubicinchrevolution", "Displacement")
        oFPTUnit.Add("second", "Time")
        oFPTUnit.Add("gallonsImp", "Volume")
        oFPTUnit.Add("hertz", "Frequency")
        oFPTUnit.Add("degrees", "Angle")
        oFPTUnit.Add("squareinch", "Area")
    End Sub

    ''' <summary>
    ''' Keyed the opposite way to GetFPTUnitCollection: category name to unit name. ByRef lets a
    ''' Nothing argument come back as a new dictionary, and a dictionary that already has entries is
    ''' left exactly as given.
    ''' </summary>
    Private Sub GetFPTUnitDictionary(ByRef oFPTUnitCol As Dictionary(Of String, String))
        If oFPTUnitCol Is Nothing Then
            oFPTUnitCol = New Dictionary(Of String, String)
        End If
        If oFPTUnitCol.Count = 0 Then
            oFPTUnitCol.Add("Pressure", "poundspersquareinch")
            oFPTUnitCol.Add("Flow", "gallonsperminute")
            oFPTUnitCol.Add("Torque", "poundfeet")
            oFPTUnitCol.Add("Length", "inches")
            oFPTUnitCol.Add("Power", "horsepowerelectric")
            oFPTUnitCol.Add("Current", "ampere")
            oFPTUnitCol.Add("Displacement", "cubicinchrevolution")
            oFPTUnitCol.Add("Time", "second")
            oFPTUnitCol.Add("Volume", "gallonsImp")
            oFPTUnitCol.Add("Frequency", "hertz")
            oFPTUnitCol.Add("Angle", "degrees")
            oFPTUnitCol.Add("Area", "squareinch")
        End If
    End Sub

    ''' <summary>
    ''' Variant in which the source unit for each category comes from a fixed category-to-unit map,
    ''' or from CustomConvertingCollection, rather than from the stored unit system. The target is
    ''' still the drawing's primary unit for UnitType. Categories absent from the map are skipped
    ''' without being counted.
    ''' </summary>
    Sub ChangeTableValuesToCurrentUnitForFPT(ByRef oTempTable As DataTable, ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType, ByVal oHyDrawUnits As HyDrawCAD2024_Utility.HyDrawUnits, Optional CustomConvertingCollection As Dictionary(Of String, String) = Nothing)
        oHyDrawData = GetHyDrawGentData()
        If oTempTable.Rows.Count = 0 Then
            Exit Sub
        End If
        Dim sPropname() As String
        If oTempTable.Columns(oTempTable.Columns.Count - 1).ColumnName.ToUpperInvariant() = "DATASHEET" Then
            ReDim sPropname(oTempTable.Columns.Count - 2)
            For e = 1 To (oTempTable.Columns.Count - 2)
                Dim PropName As String = oTempTable.Columns(e).ColumnName
                sPropname(e - 1) = PropName
            Next
        Else
            ReDim sPropname(oTempTable.Columns.Count - 1)
            For e = 1 To (oTempTable.Columns.Count - 1)
                Dim PropName As String = oTempTable.Columns(e).ColumnName
                sPropname(e - 1) = PropName
            Next
        End If
        If oHyDrawUnits Is Nothing Then
            Dim oDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            oHyDrawUnits = New HyDrawCAD2024_Utility.HyDrawUnits(oDoc, False)
        End If
        Dim ErrorCount As Integer = 0
        Dim oUnitDatabase As HyDrawCAD2024_Utility.HyDrawUnits.Units = oHyDrawUnits.Categories()
        Dim oFPTUnitCollection As Dictionary(Of String, String)
        ' A custom map replaces the defaults completely. Its keys must match the category
        ' InternalName exactly, because Dictionary uses a case-sensitive comparer by default.
        If CustomConvertingCollection IsNot Nothing Then
            oFPTUnitCollection = CustomConvertingCollection
        Else
            ' The variable is Nothing at this point, so GetFPTUnitDictionary creates it and fills
            ' in the defaults.
            GetFPTUnitDictionary(oFPTUnitCollection)
        End If
        ' ComponentData supplies the name-to-category lookup for this variant.
        Dim oComponentData As ComponentData = New ComponentData()
        oUnitCategory = oComponentData.GetPropertyUnitCategoryIDFromInternalName(sPropname)
        oComponentData.Dispose()

        oUnitsDetails = oHyDrawData.GetUnitDetailsForProperties(oUnitCategory)

        If oUnitCategory Is Nothing Then
            Exit Sub
        ElseIf oUnitCategory.Rows.Count = 0 Then
            Exit Sub
        End If
        If oUnitsDetails Is Nothing Then
            Exit Sub
        ElseIf oUnitsDetails.Rows.Count = 0 Then
            Exit Sub
        End If

        Dim CurrentUnitType As HyDrawSystem.Utilities.EnumUnitType = oUnitsDetails.Rows(0)("CurrentUnitType")

        Dim FromUnitName As String
        If oUnits Is Nothing Then
            oUnits = oHyDrawData.GetUnitsTable()
        ElseIf oUnits.Rows.Count = 0 Then
            oUnits = oHyDrawData.GetUnitsTable()
        End If
        If oUnitConversion Is Nothing Then
            oUnitConversion = oHyDrawData.GetUnitConversiontable
        ElseIf oUnitConversion.Rows.Count = 0 Then
            oUnitConversion = oHyDrawData.GetUnitConversiontable()
        End If
        Try
            For e = 0 To oUnitsDetails.Rows.Count - 1
                Dim PropUnitId As Integer = oUnitsDetails.Rows(e)(0)
                ' The category's internal name is the key into the category-to-unit map.
                Dim PropUnitName As String = oUnitsDetails.Rows(e)("InternalName")
                If oUnitDatabase.UnitCategoryExistByID(PropUnitId) = False Then
                    Continue For
                End If

                Dim oRow As DataRow()
                oRow = oUnitCategory.Select("UnitCategory ='" & PropUnitId.ToString & "'")
                If oRow.Length > 0 Then
                    For Each items As DataRow In oRow
                        Dim ColName As String = items.Item(0).ToString
                        Dim FromUnitID As Integer
                        If oFPTUnitCollection.ContainsKey(PropUnitName) Then
                            Dim ToPropertyName As String = oFPTUnitCollection.Item(PropUnitName).ToString()

                            ' The mapped unit name is resolved to its ID in oUnits. When no unit
                            ' has that name, the column is skipped.
                            Dim FRowCollection() As DataRow = oUnits.Select("InternalName ='" & ToPropertyName & "'")
                            If FRowCollection.Length > 0 Then
                                FromUnitID = FRowCollection(0)(0)
                            Else
                                Continue For
                            End If

                            If (UnitType = HyDrawSystem.Utilities.EnumUnitType.Imperial) Then
                                FromUnitName = oUnitDatabase.UnitCategory(PropUnitId).PrimaryUnitImperial
                            Else
                                FromUnitName = oUnitDatabase.UnitCategory(PropUnitId).PrimaryUnitMetric
                            End If

                            Dim ToUnitID As Integer
                            ' The target unit row also supplies UnitPrecision further down.
                            Dim TRowCollection() As DataRow = oUnits.Select("InternalName ='" & FromUnitName & "'")

                            If TRowCollection.Length > 0 Then
                                ToUnitID = TRowCollection(0)(0)
                            End If

                            If FromUnitID <> ToUnitID Then
                                Dim UnitPrecision As Integer = TRowCollection(0).Item("UnitPrecision")

                                Dim UnitCategory As String = oUnitsDetails.Rows(e).Item("InternalName")
                                Dim FromTempUnit As String = String.Empty
                                'Temperature properties have a conversion of their own
                                If UnitCategory = "Temperature" Then
                                    Dim Tempunit() As DataRow = oUnits.Select("UnitID ='" & FromUnitID & "'")
                                    FromTempUnit = Tempunit(0)("InternalName")
                                End If

                                For j = 0 To oTempTable.Rows.Count - 1
                                    If oTempTable.Rows(j).Item(ColName).ToString <> String.Empty Then
                                        Dim i As Double
                                        If Double.TryParse(oTempTable.Rows(j).Item(ColName).ToString, i) = True Then
                                            ' The factor is looked up even for temperatures. If
                                            ' the conversion table has no row for the ID pair,
                                            ' GetUnitConversionFactor throws, and the Catch below
                                            ' ends the whole conversion.
                                            Dim ConversionFactor As Double = GetUnitConversionFactor(FromUnitID, ToUnitID, oUnitConversion)
                                            If UnitCategory = "Temperature" Then
                                                Dim convertTovalue As Double = GetConversionFactorForTemparature(oTempTable.Rows(j).Item(ColName).ToString, FromTempUnit, FromUnitName, UnitPrecision)
                                                oTempTable.Rows(j).Item(ColName) = convertTovalue
                                            Else
                                                Dim convertTovalue As String = GetConvertedValue(oTempTable.Rows(j).Item(ColName).ToString, ConversionFactor, UnitPrecision)
                                                oTempTable.Rows(j).Item(ColName) = convertTovalue
                                            End If


                                        End If
                                    End If
                                Next
                            End If
                        End If
                    Next
                Else
                    ErrorCount = ErrorCount + 1
                End If

            Next
            ShowMessageforUnit(ErrorCount)
        Catch ex As Exception
            ShowMessageforUnit(ErrorCount + 1)
        End Try
    End Sub
    ''' <summary>
    ''' Same flow as the pipe and tube variant, but categories are resolved through ComponentData.
    ''' The units object is created only after the column names have been collected.
    ''' </summary>
    Sub ChangeTableValuesToCurrentUnit(ByRef oTempTable As DataTable, ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType, ByVal oHyDrawUnits As HyDrawCAD2024_Utility.HyDrawUnits)
        Dim e As Integer
        Dim j As Integer
        oHyDrawData = GetHyDrawGentData()
        If oTempTable.Rows.Count = 0 Then
            Exit Sub
        End If
        Dim UnitPrecision As Integer
        Dim sPropname() As String
        If oTempTable.Columns(oTempTable.Columns.Count - 1).ColumnName.ToUpperInvariant() = "DATASHEET" Then
            ReDim sPropname(oTempTable.Columns.Count - 2)
            For e = 1 To (oTempTable.Columns.Count - 2)
                Dim PropName As String = oTempTable.Columns(e).ColumnName
                sPropname(e - 1) = PropName
            Next
        Else
            ReDim sPropname(oTempTable.Columns.Count - 1)
            For e = 1 To (oTempTable.Columns.Count - 1)
                Dim PropName As String = oTempTable.Columns(e).ColumnName
                sPropname(e - 1) = PropName
            Next
        End If
        If oHyDrawUnits Is Nothing Then
            Dim oDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            oHyDrawUnits = New HyDrawCAD2024_Utility.HyDrawUnits(oDoc, False)
        End If
        Dim oUnitDatabase As HyDrawCAD2024_Utility.HyDrawUnits.Units = oHyDrawUnits.Categories()
        Dim ErrorCount As Integer = 0
        Dim oComponentData As ComponentData = New ComponentData()
        oUnitCategory = oComponentData.GetPropertyUnitCategoryIDFromInternalName(sPropname)
        oComponentData.Dispose()


        oUnitsDetails = oHyDrawData.GetUnitDetailsForProperties(oUnitCategory)

        If oUnitCategory Is Nothing Then
            Exit Sub
        ElseIf oUnitCategory.Rows.Count = 0 Then
            Exit Sub
        End If
        If oUnitsDetails Is Nothing Then
            Exit Sub
        ElseIf oUnitsDetails.Rows.Count = 0 Then
            Exit Sub
        End If
        Dim CurrentUnitType As HyDrawSystem.Utilities.EnumUnitType = oUnitsDetails.Rows(0)("CurrentUnitType")

        Dim PropUnitId As Integer
        Dim FromUnitName As String
        If oUnits Is Nothing Then
            oUnits = oHyDrawData.GetUnitsTable()
        ElseIf oUnits.Rows.Count = 0 Then
            oUnits = oHyDrawData.GetUnitsTable()
        End If
        If oUnitConversion Is Nothing Then
            oUnitConversion = oHyDrawData.GetUnitConversiontable
        ElseIf oUnitConversion.Rows.Count = 0 Then
            oUnitConversion = oHyDrawData.GetUnitConversiontable()
        End If

        Try
            For e = 0 To oUnitsDetails.Rows.Count - 1
                ' The first column of each details row is the category ID used in every lookup
                ' below.
                PropUnitId = oUnitsDetails.Rows(e)(0)

                If oUnitDatabase.UnitCategoryExistByID(PropUnitId) = False Then
                    Continue For
                End If
                Dim oRow As DataRow()
                oRow = oUnitCategory.Select("UnitCategory ='" & PropUnitId.ToString & "'")
                If oRow.Length > 0 Then
                    For Each items As DataRow In oRow

                        Dim ColName As String = items.Item(0).ToString
                        Dim FromUnitID As Integer
                        If CurrentUnitType = HyDrawSystem.Utilities.EnumUnitType.Imperial Then
                            FromUnitID = oUnitsDetails.Rows(e).Item("UnitIDImperial")
                        Else
                            FromUnitID = oUnitsDetails.Rows(e).Item("UnitIDMetric")
                        End If

                        If (UnitType = HyDrawSystem.Utilities.EnumUnitType.Imperial) Then
                            FromUnitName = oUnitDatabase.UnitCategory(PropUnitId).PrimaryUnitImperial
                        Else
                            FromUnitName = oUnitDatabase.UnitCategory(PropUnitId).PrimaryUnitMetric
                        End If
                        Dim oToUnitId As Integer, PrecisionRow() As DataRow
                        PrecisionRow = oUnits.Select("InternalName ='" & FromUnitName & "'")

                        oToUnitId = PrecisionRow(0)(0)
                        If FromUnitID <> oToUnitId Then
                            UnitPrecision = PrecisionRow(0).Item("UnitPrecision")
                            Dim UnitCategory As String = oUnitsDetails.Rows(e).Item("InternalName")
                            Dim FromTempUnit As String = String.Empty
                            'Temperature properties have a conversion of their own
                            If UnitCategory = "Temperature" Then
                                Dim Tempunit() As DataRow = oUnits.Select("UnitID ='" & FromUnitID & "'")
                                FromTempUnit = Tempunit(0)("InternalName")
                            End If
                            For j = 0 To oTempTable.Rows.Count - 1
                                If oTempTable.Rows(j).Item(ColName).ToString <> String.Empty Then
                                    Dim i As Double
                                    If Double.TryParse(oTempTable.Rows(j).Item(ColName).ToString, i) = True Then
                                        ' As in the port variant, the factor lookup comes before
                                        ' the temperature check, so a temperature pair also needs
                                        ' a row in the conversion table.
                                        Dim ConversionFactor As Double = GetUnitConversionFactor(FromUnitID, oToUnitId, oUnitConversion)
                                        If UnitCategory = "Temperature" Then
                                            Dim convertTovalue As Double = GetConversionFactorForTemparature(oTempTable.Rows(j).Item(ColName).ToString, FromTempUnit, FromUnitName, UnitPrecision)
                                            oTempTable.Rows(j).Item(ColName) = convertTovalue
                                        Else
                                            Dim convertTovalue As String = GetConvertedValue(oTempTable.Rows(j).Item(ColName).ToString, ConversionFactor, UnitPrecision)
                                            oTempTable.Rows(j).Item(ColName) = convertTovalue
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    Next
                Else
                    ErrorCount = ErrorCount + 1
                End If
            Next

            ShowMessageforUnit(ErrorCount)
        Catch ex As Exception
            ShowMessageforUnit(ErrorCount + 1)
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as ChangeTableValuesToCurrentUnit, but the category lookup uses ExternalPortData.
    ''' The whole body, including the early exits, sits inside the Try, so setup failures also reach
    ''' ShowMessageforUnit.
    ''' </summary>
    Sub ChangeTableValuesToCurrentUnitForPort(ByRef oTempTable As DataTable, ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType, ByVal oHyDrawUnits As HyDrawCAD2024_Utility.HyDrawUnits)
        Dim e As Integer
        Dim j As Integer
        Dim sPropname() As String
        oHyDrawData = GetHyDrawGentData()
        Dim ErrorCount As Integer = 0
        Try
            If oTempTable.Rows.Count = 0 Then
                Exit Sub
            End If
            If oTempTable.Columns(oTempTable.Columns.Count - 1).ColumnName.ToUpperInvariant() = "DATASHEET" Then
                ReDim sPropname(oTempTable.Columns.Count - 2)
                For e = 1 To (oTempTable.Columns.Count - 2)
                    Dim PropName As String = oTempTable.Columns(e).ColumnName
                    sPropname(e - 1) = PropName
                Next
            Else
                ReDim sPropname(oTempTable.Columns.Count - 1)
                For e = 1 To (oTempTable.Columns.Count - 1)
                    Dim PropName As String = oTempTable.Columns(e).ColumnName
                    sPropname(e - 1) = PropName
                Next
            End If
            If oHyDrawUnits Is Nothing Then
                Dim oDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
                oHyDrawUnits = New HyDrawCAD2024_Utility.HyDrawUnits(oDoc, False)
            End If
            Dim oUnitDatabase As HyDrawCAD2024_Utility.HyDrawUnits.Units = oHyDrawUnits.Categories()

            ' ExternalPortData resolves port property names to category IDs and is disposed
            ' immediately after use.
            Dim oExternalPortData As ExternalPortData = New ExternalPortData()
            oUnitCategory = oExternalPortData.GetPropertyUnitCategoryIDFromInternalName(sPropname)
            oExternalPortData.Dispose()

            oUnitsDetails = oHyDrawData.GetUnitDetailsForProperties(oUnitCategory)

            If oUnitCategory Is Nothing Then
                Exit Sub
            ElseIf oUnitCategory.Rows.Count = 0 Then
                Exit Sub
            End If
            If oUnitsDetails Is Nothing Then
                Exit Sub
            ElseIf oUnitsDetails.Rows.Count = 0 Then
                Exit Sub
            End If
            Dim CurrentUnitType As HyDrawSystem.Utilities.EnumUnitType = oUnitsDetails.Rows(0)("CurrentUnitType")


            Dim PropUnitId As Integer
            Dim FromUnitName As String
            If oUnits Is Nothing Then
                oUnits = oHyDrawData.GetUnitsTable()
            ElseIf oUnits.Rows.Count = 0 Then
                oUnits = oHyDrawData.GetUnitsTable()
            End If
            If oUnitConversion Is Nothing Then
                oUnitConversion = oHyDrawData.GetUnitConversiontable
            ElseIf oUnitConversion.Rows.Count = 0 Then
                oUnitConversion = oHyDrawData.GetUnitConversiontable()
            End If


            For e = 0 To oUnitsDetails.Rows.Count - 1
                PropUnitId = oUnitsDetails.Rows(e)(0)

                If oUnitDatabase.UnitCategoryExistByID(PropUnitId) = False Then
                    Continue For
                End If
                Dim oRow As DataRow()
                oRow = oUnitCategory.Select("UnitCategory ='" & PropUnitId.ToString & "'")
                If oRow.Length > 0 Then
                    For Each items As DataRow In oRow
                        Dim ColName As String = items.Item(0).ToString
                        Dim FromUnitID As Integer

                        If CurrentUnitType = HyDrawSystem.Utilities.EnumUnitType.Imperial Then
                            FromUnitID = oUnitsDetails.Rows(e).Item("UnitIDImperial")
                        Else
                            FromUnitID = oUnitsDetails.Rows(e).Item("UnitIDMetric")
                        End If

                        If (UnitType = HyDrawSystem.Utilities.EnumUnitType.Imperial) Then
                            FromUnitName = oUnitDatabase.UnitCategory(PropUnitId).PrimaryUnitImperial
                        Else
                            FromUnitName = oUnitDatabase.UnitCategory(PropUnitId).PrimaryUnitMetric
                        End If
                        Dim oToUnitId As Integer, PrecisionRow() As DataRow
                        PrecisionRow = oUnits.Select("InternalName ='" & FromUnitName & "'")

                        oToUnitId = PrecisionRow(0)(0)
                        If FromUnitID <> oToUnitId Then
                            Dim UnitPrecision As Integer = PrecisionRow(0).Item("UnitPrecision")
                            Dim UnitCategory As String = oUnitsDetails.Rows(e).Item("InternalName")
                            Dim FromTempUnit As String = String.Empty
                            'Temperature properties have a conversion of their own
                            If UnitCategory = "Temperature" Then
                                Dim Tempunit() As DataRow = oUnits.Select("UnitID ='" & FromUnitID & "'")
                                FromTempUnit = Tempunit(0)("InternalName")
                            End If
                            For j = 0 To oTempTable.Rows.Count - 1
                                If oTempTable.Rows(j).Item(ColName).ToString <> String.Empty Then
                                    Dim i As Double
                                    If Double.TryParse(oTempTable.Rows(j).Item(ColName).ToString, i) = True Then
                                        ' Fetched once per cell although it depends only on the
                                        ' unit pair, so a missing pair throws on the first numeric
                                        ' cell.
                                        Dim ConversionFactor As Double = GetUnitConversionFactor(FromUnitID, oToUnitId, oUnitConversion)
                                        If UnitCategory = "Temperature" Then
                                            Dim convertTovalue As Double = GetConversionFactorForTemparature(oTempTable.Rows(j).Item(ColName).ToString, FromTempUnit, FromUnitName, UnitPrecision)
                                            oTempTable.Rows(j).Item(ColName) = convertTovalue
                                        Else
                                            Dim convertTovalue As String = GetConvertedValue(oTempTable.Rows(j).Item(ColName).ToString, ConversionFactor, UnitPrecision)
                                            oTempTable.Rows(j).Item(ColName) = convertTovalue
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    Next
                Else
                    ErrorCount = ErrorCount + 1
                End If
            Next
            ShowMessageforUnit(ErrorCount)
        Catch ex As Exception
            ShowMessageforUnit(ErrorCount + 1)
        End Try

    End Sub


    ''' <summary>
    ''' Converts a property list instead of a table. Each Physical spec with a positive category
    ''' that appears in the unit-setting table gets " {display unit}" appended to its Name and its
    ''' Value converted by GetConvertedValueFromDBUnit. The same Properties object is changed in
    ''' place and returned, so a second call appends the unit label again.
    ''' </summary>
    Function ChangePropValueToCurrentUnitNew(ByVal oProp As HyDrawSystem.Properties, ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType, ByVal oHyDrawUnits As HyDrawCAD2024_Utility.HyDrawUnits) As HyDrawSystem.Properties
        Dim ErrorCount As Integer = 0
        If oHyDrawUnits Is Nothing Then
            Dim oDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            oHyDrawUnits = New HyDrawCAD2024_Utility.HyDrawUnits(oDoc, False)
        End If
        Dim oUnitDatabase As HyDrawCAD2024_Utility.HyDrawUnits.Units = oHyDrawUnits.Categories()
        Dim oFromUnit As String
        Dim oToUnitId As Integer
        oHyDrawData = GetHyDrawGentData()

        ' Both tables are fetched on every call rather than cached like oUnits.
        Dim oTable As DataTable = CType(oHyDrawData.GetUnitCategoryWithUnitSetting(), DataTable)
        Dim PrecisionTable As DataTable = oHyDrawData.GetUnitWithUnitPrecision()
        Dim row() As DataRow
        Try
            For Each oSpec As HyDrawSystem.PropertySpec In oProp
                If oSpec.Datatype = HyDrawSystem.PropertySpec.EnumDataType.Physical Then
                    If oSpec.UnitCategory > 0 Then
                        ' The filter compares UnitCategoryID numerically, unlike the quoted
                        ' filters in the table routines.
                        row = oTable.Select("UnitCategoryID =" & oSpec.UnitCategory)
                        If row.Length > 0 Then

                            ' oFromUnit holds the drawing's primary unit for the requested system;
                            ' it names the unit the value should end up in.
                            If (UnitType = HyDrawSystem.Utilities.EnumUnitType.Imperial) Then
                                oFromUnit = oUnitDatabase.UnitCategory(oSpec.UnitCategory).PrimaryUnitImperial
                            Else
                                oFromUnit = oUnitDatabase.UnitCategory(oSpec.UnitCategory).PrimaryUnitMetric
                            End If
                            Dim PrimaryUnitName As String
                            ' A missing unit or display name is ignored. The label is simply not
                            ' added, and the conversion below still runs.
                            Try
                                PrimaryUnitName = oUnitDatabase.UnitCategory(oSpec.UnitCategory).UnitByInternalName(oFromUnit).DisplayName
                                If PrimaryUnitName.Trim <> String.Empty Then
                                    oSpec.Name = oSpec.Name & " {" & PrimaryUnitName & "}"
                                End If
                            Catch ex As Exception

                            End Try

                            ' This is the category's own ID, not a unit ID, and it is passed
                            ' straight through to GetConvertedValueFromDBUnit.
                            oToUnitId = oUnitDatabase.UnitCategory(oSpec.UnitCategory).ID

                            If oSpec.Value.Trim <> "" Then
                                Dim fromRows() As DataRow = PrecisionTable.Select("InternalName='" & oFromUnit & "'")
                                ' When a precision row exists for the unit, it is passed along;
                                ' otherwise the shorter overload is used.
                                If fromRows.Length > 0 Then
                                    oSpec.Value = oHyDrawData.GetConvertedValueFromDBUnit(oSpec.Value, oFromUnit, oToUnitId, row(0), fromRows(0))
                                Else
                                    oSpec.Value = oHyDrawData.GetConvertedValueFromDBUnit(oSpec.Value, oFromUnit, oToUnitId, row(0))
                                End If
                            End If
                        Else

                            ' A category missing from the unit-setting table leaves the value as
                            ' it is and counts toward the warning.
                            oSpec.Value = oSpec.Value

                            ErrorCount = ErrorCount + 1
                        End If
                    Else
                        oSpec.Value = oSpec.Value
                    End If
                Else
                    oSpec.Value = oSpec.Value
                End If
            Next
            ShowMessageforUnit(ErrorCount)
        Catch ex As Exception
            ShowMessageforUnit(ErrorCount)
        End Try
        Return oProp
    End Function

    ''' <summary>
    ''' Older form of ChangePropValueToCurrentUnitNew. It ignores the oHyDrawUnits argument and
    ''' always builds one from the active document, and it checks categories against the drawing's
    ''' unit database instead of the unit-setting table.
    ''' </summary>
    Function ChangePropValueToCurrentUnit(ByVal oProp As HyDrawSystem.Properties, ByVal UnitType As HyDrawSystem.Utilities.EnumUnitType, ByVal oHyDrawUnits As HyDrawCAD2024_Utility.HyDrawUnits) As HyDrawSystem.Properties
        Dim ErrorCount As Integer = 0
        Dim oDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        oHyDrawUnits = New HyDrawCAD2024_Utility.HyDrawUnits(oDoc, False)
        Dim oUnitDatabase As HyDrawCAD2024_Utility.HyDrawUnits.Units = oHyDrawUnits.Categories()
        Dim oFromUnit As String
        Dim oToUnitId As Integer
        oHyDrawData = GetHyDrawGentData()
        Try
            For Each oSpec As HyDrawSystem.PropertySpec In oProp
                If oSpec.Datatype = HyDrawSystem.PropertySpec.EnumDataType.Physical Then
                    If oSpec.UnitCategory > 0 Then
                        If oUnitDatabase.UnitCategoryExistByID(oSpec.UnitCategory) Then

                            If (UnitType = HyDrawSystem.Utilities.EnumUnitType.Imperial) Then
                                oFromUnit = oUnitDatabase.UnitCategory(oSpec.UnitCategory).PrimaryUnitImperial
                            Else
                                oFromUnit = oUnitDatabase.UnitCategory(oSpec.UnitCategory).PrimaryUnitMetric
                            End If
                            Dim PrimaryUnitName As String
                            Try
                                PrimaryUnitName = oUnitDatabase.UnitCategory(oSpec.UnitCategory).UnitByInternalName(oFromUnit).DisplayName
                                If PrimaryUnitName.Trim <> String.Empty Then
                                    oSpec.Name = oSpec.Name & " {" & PrimaryUnitName & "}"
                                End If
                            Catch ex As Exception

                            End Try

                            oToUnitId = oUnitDatabase.UnitCategory(oSpec.UnitCategory).ID

                            If oSpec.Value.Trim <> "" Then
                                ' The three-argument overload receives no category row or
                                ' precision row.
                                oSpec.Value = oHyDrawData.GetConvertedValueFromDBUnit(oSpec.Value, oFromUnit, oToUnitId)
                            End If
                        Else

                            ' A category unknown to the unit database keeps its value and counts
                            ' toward the warning.
                            oSpec.Value = oSpec.Value

                            ErrorCount = ErrorCount + 1
                        End If
                    Else
                        oSpec.Value = oSpec.Value
                    End If
                Else
                    oSpec.Value = oSpec.Value
                End If
            Next
            ShowMessageforUnit(ErrorCount)
        Catch ex As Exception
            ShowMessageforUnit(ErrorCount)
        End Try
        Return oProp
    End Function

    ''' <summary>
    ''' Shows a blocking critical message box with the localized reset hint plus a period. It fires
    ''' only for a positive count, and only the first time in the module's lifetime.
    ''' </summary>
    Private Sub ShowMessageforUnit(ByVal oCount As Integer)
        If oShowMessage = False Then

            If oCount > 0 Then
                Dim resmgr As VestLocalization.ResManager = New VestLocalization.ResManager
                Dim strMessage As String
                strMessage = resmgr.GetString("UnitsAreNotUpdatedResetUnitsFromHydrawOptions") & "."
                MsgBox(strMessage, MsgBoxStyle.Critical)
                oShowMessage = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' The filter quotes both IDs and the factor is taken from the first match. With no matching
    ''' row, indexing oRow(0) throws, and the caller's Catch handles it. The factor multiplies a
    ''' value expressed in the source unit.
    ''' </summary>
    Private Function GetUnitConversionFactor(ByVal FromPropId As Integer, ByVal ToPropID As Integer, ByVal oUnitConversion As DataTable) As Double

        Dim filterCondition As String = "FromUnitID ='" & FromPropId.ToString & "' AND ToUnitID='" & ToPropID.ToString() & "'"
        Dim oRow As DataRow()
        oRow = oUnitConversion.Select(filterCondition)
        GetUnitConversionFactor = oRow(0).Item("MultiplicationFactor")
    End Function
    ''' <summary>
    ''' Handles only Celsius, Fahrenheit and Kelvin. Example: 100 degreecelsius to degreefahrenheit
    ''' gives 100 × 1.8 + 32 = 212, and GetRoundOFConvertedValue keeps 212. Any other name pair
    ''' leaves oTemp at 0, so 0 is returned. Unlike GetConvertedValue, commas are not replaced
    ''' before CDbl.
    ''' </summary>
    Private Function GetConversionFactorForTemparature(ByVal oValue As String, ByVal oFromTemp As String, ByVal oToTemp As String, ByVal UnitPrecision As Integer) As Object
        Dim oTemp As Double
        If oFromTemp = "degreecelsius" Then
            If oToTemp = "degreefahrenheit" Then
                oTemp = (CDbl(oValue) * 1.8 + 32)
                oTemp = Math.Round(oTemp, UnitPrecision)
            ElseIf oToTemp = "kelvin" Then
                oTemp = CDbl(oValue) + 273.15
                oTemp = Math.Round(oTemp, UnitPrecision)
            End If
        ElseIf oFromTemp = "degreefahrenheit" Then
            If oToTemp = "degreecelsius" Then
                oTemp = (CDbl(oValue) - 32) / 1.8
                oTemp = Math.Round(oTemp, UnitPrecision)
            ElseIf oToTemp = "kelvin" Then
                oTemp = (CDbl(oValue) - 32) / 1.8 + 273.15
                oTemp = Math.Round(oTemp, UnitPrecision)
            End If
        ElseIf oFromTemp = "kelvin" Then
            If oToTemp = "degreecelsius" Then
                oTemp = CDbl(oValue) - 273.15
                oTemp = Math.Round(oTemp, UnitPrecision)
            ElseIf oToTemp = "degreefahrenheit" Then
                oTemp = (CDbl(oValue) - 273.15) * 1.8 + 32
                oTemp = Math.Round(oTemp, UnitPrecision)
            End If
        End If
        Return GetRoundOFConvertedValue(oTemp)
    End Function
    ''' <summary>
    ''' Commas become periods before parsing when the text has no period, then the product is rounded to UnitPrecision and
    ''' rounded again by magnitude. Example: "3,5" with factor 2 and precision 2 gives 3.5 × 2 = 7,
    ''' which is returned as "7". Empty input returns Nothing.
    ''' </summary>
    Function GetConvertedValue(ByVal oValue As String, ByVal ConversionFactor As Double, ByVal UnitPrecision As Integer) As String
        If oValue <> "" Then
            If Not oValue.Contains(".") Then oValue = oValue.Replace(",", ".")
            Dim oTemp As Double = Math.Round(Double.Parse(oValue, System.Globalization.NumberStyles.Float Or System.Globalization.NumberStyles.AllowThousands, System.Globalization.CultureInfo.InvariantCulture) * ConversionFactor, UnitPrecision)
            GetConvertedValue = GetRoundOFConvertedValue(oTemp)
        Else
        End If
    End Function
    ''' <summary>
    ''' Rounding by magnitude runs after the unit precision, so UnitPrecision only matters where it
    ''' is coarser. Examples: 123.456 gives 123, 45.67 gives 45.7, 3.14159 gives 3.14 and 0.12345
    ''' gives 0.123. Negative numbers fall into the below-1 branch, so -40.1234 gives -40.123.
    ''' Math.Round rounds midpoints to even, so 150.5 gives 150.
    ''' </summary>
    Function GetRoundOFConvertedValue(ByVal ConvertValue As Double) As Double
        Try
            ' Zero skips every branch and is returned unchanged.
            If ConvertValue <> 0 Then

                If ConvertValue >= 100 Then
                    Return Math.Round(ConvertValue, 0)

                ElseIf ConvertValue >= 10 And ConvertValue < 100 Then
                    Return Math.Round(ConvertValue, 1)
                ElseIf ConvertValue >= 1 And ConvertValue < 10 Then
                    Return Math.Round(ConvertValue, 2)
                ElseIf ConvertValue < 1 Then
                    Return Math.Round(ConvertValue, 3)
                End If
            End If
        Catch ex As Exception

        End Try
        Return ConvertValue
    End Function
    ''' <summary>
    ''' Maps each category internal name to its primary unit for the requested system. The local
    ''' oUnits hides the module's cached unit table. A duplicate category name makes Dictionary.Add
    ''' throw, and that exception, or any other, is swallowed, so the caller gets whatever entries
    ''' were added before the failure.
    ''' </summary>
    Public Function GetCurrentDrawingUnitsCollectionForOEMServer(ByVal CurrentUnitType As HyDrawSystem.Utilities.EnumUnitType) As Dictionary(Of String, String)
        Dim objUnitDictionary As Dictionary(Of String, String) = New Dictionary(Of String, String)
        Dim oUnits As HyDrawUnits = Nothing
        Dim oDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Try

            oUnits = New HyDrawCAD2024_Utility.HyDrawUnits(oDoc, False)
            Dim oUnitDatabase As HyDrawUnits.Units = oUnits.Categories()

            For Each UnitCat As HyDrawUnits.UnitCategory In oUnitDatabase.UnitCategories
                If CurrentUnitType = HyDrawSystem.Utilities.EnumUnitType.Imperial Then
                    objUnitDictionary.Add(UnitCat.InternalName.ToString, UnitCat.PrimaryUnitImperial.ToString)
                Else
                    objUnitDictionary.Add(UnitCat.InternalName.ToString, UnitCat.PrimaryUnitMetric.ToString)
                End If
            Next
        Catch ex As Exception
            ' Clearing the variable only drops this method's reference; the module field of the
            ' same name is not touched.
            If oUnits IsNot Nothing Then oUnits = Nothing
        Finally
            If oUnits IsNot Nothing Then oUnits = Nothing
        End Try

        Return objUnitDictionary
    End Function


End Module
