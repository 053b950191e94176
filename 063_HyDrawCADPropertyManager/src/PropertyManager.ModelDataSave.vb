Imports System.Data.OleDb
Imports System.Windows.Forms
Imports System.ComponentModel
Imports Autodesk
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Internal
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports ObvaRia
Imports TalvaBex
Imports HyDrawSystem
Imports CalvaTec
Imports HyDrawCAD_CommonFunctions
Imports HyDrawCAD_Connection
Imports HyDrawCAD_ObjectsManager
Imports System.Text
Imports VestLocalization
Imports HyDrawCAD2024_Utility
Imports System.Globalization.CultureInfo
Imports HyDrawCad2024.ObjectZoomExtension
Imports System.Threading
Namespace Global.HyDrawCAD_PropertyManager
Partial Public Class PropertyManager
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Looks in model space for a pump and a motor whose extents outlines cross or touch the
    ''' adapter's outline. It returns True only when both are found and the pump has PumpMount and
    ''' the motor has FrameSize. On a False return the shaft lengths are left as the caller passed
    ''' them.
    ''' </summary>
    Private Function CheckPumpANDMotor(ByVal oAdaptor As BlockReference, ByRef PumpMount As String, ByRef Framesize As String, ByRef oMotorShaftLength As Double, ByRef oPumpShaftLength As Double) As Boolean
        Dim oDratemexBlock As Entity
        ' Best-fit extents give an axis-aligned box in world coordinates. Only X and Y are used,
        ' so the test is done in plan view.
        Dim MaxPoint As Point3d = oAdaptor.GeometryExtentsBestFit.MaxPoint
        Dim MinPoint As Point3d = oAdaptor.GeometryExtentsBestFit.MinPoint
        Dim oRectpoly As Polyline = New Polyline
        oRectpoly.AddVertexAt(0, New Autodesk.AutoCAD.Geometry.Point2d(MinPoint.X, MinPoint.Y), 0, 0, 0)
        oRectpoly.AddVertexAt(1, New Autodesk.AutoCAD.Geometry.Point2d(MaxPoint.X, MinPoint.Y), 0, 0, 0)
        oRectpoly.AddVertexAt(2, New Autodesk.AutoCAD.Geometry.Point2d(MaxPoint.X, MaxPoint.Y), 0, 0, 0)
        oRectpoly.AddVertexAt(3, New Autodesk.AutoCAD.Geometry.Point2d(MinPoint.X, MaxPoint.Y), 0, 0, 0)
        ' The fifth vertex repeats the first, so the outline is closed geometrically even though
        ' Closed is never set on this polyline.
        oRectpoly.AddVertexAt(4, New Autodesk.AutoCAD.Geometry.Point2d(MinPoint.X, MinPoint.Y), 0, 0, 0)
        Dim allColl As Point3dCollection = New Point3dCollection()
        ' Zero is passed to IntersectWith as both graphics-system markers, which means whole
        ' entities are compared rather than sub-entities.
        Const th As Integer = 0
        Const fiNum As Integer = 0
        Dim oPumpBlock As Entity = Nothing
        Dim oMotorBlock As Entity = Nothing
        ' The document is locked because this can run from a panel event outside a command
        ' context. Objects are opened only ForRead inside the transaction.
        Using lock As DocumentLock = oDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, "ChekmotorPump", "ChekmotorPump", False)
            Using tr As Transaction = oDocument.Database.TransactionManager.StartTransaction()
                Try
                    Dim bt As BlockTable = CType(tr.GetObject(oDocument.Database.BlockTableId, OpenMode.ForRead), BlockTable)
                    Dim btr As BlockTableRecord = CType(tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForRead), BlockTableRecord)
                    Dim sEnts As BlockTableRecordEnumerator

                    sEnts = btr.GetEnumerator
                    While sEnts.MoveNext
                        oDratemexBlock = tr.GetObject(sEnts.Current, OpenMode.ForRead)
                        ' Skips the adapter itself. Only block references are candidates, and any
                        ' other entity type in model space is ignored.
                        If TypeOf oDratemexBlock Is BlockReference And oAdaptor.Handle <> oDratemexBlock.Handle Then
                            Dim componentType As String = oSymbolProperty.GetComponentTypeGroup(oDratemexBlock)
                            ' The match is a case-insensitive substring test on the type group. A
                            ' group that contains both words is treated as a pump, because the
                            ' pump branch is tested first.
                            If componentType.ToUpperInvariant.Contains("PUMP") Or componentType.ToUpperInvariant.Contains("MOTOR") Then
                                Dim oPumpMotor As BlockReference = oDratemexBlock
                                ' Intersection points are collected per candidate. This stops
                                ' points found for an earlier block from marking a later one as
                                ' touching.
                                allColl = New Point3dCollection()
                                If oSymbolProperty.IsValidSymbol(oDratemexBlock) Then
                                    Dim MaxPoint1 As Point3d = oPumpMotor.GeometryExtentsBestFit.MaxPoint
                                    Dim MinPoint1 As Point3d = oPumpMotor.GeometryExtentsBestFit.MinPoint
                                    Dim oRectpoly1 As Polyline = New Polyline
                                    oRectpoly1.AddVertexAt(0, New Autodesk.AutoCAD.Geometry.Point2d(MinPoint1.X, MinPoint1.Y), 0, 0, 0)
                                    oRectpoly1.AddVertexAt(1, New Autodesk.AutoCAD.Geometry.Point2d(MaxPoint1.X, MinPoint1.Y), 0, 0, 0)
                                    oRectpoly1.AddVertexAt(2, New Autodesk.AutoCAD.Geometry.Point2d(MaxPoint1.X, MaxPoint1.Y), 0, 0, 0)
                                    oRectpoly1.AddVertexAt(3, New Autodesk.AutoCAD.Geometry.Point2d(MinPoint1.X, MaxPoint1.Y), 0, 0, 0)
                                    oRectpoly1.AddVertexAt(4, New Autodesk.AutoCAD.Geometry.Point2d(MinPoint1.X, MinPoint1.Y), 0, 0, 0)
                                    oRectpoly1.Closed = True
                                    Dim oLine As Line = New Line()
                                    ' Each edge of the candidate's box becomes a temporary Line
                                    ' tested against the adapter outline with OnBothOperands. A
                                    ' hit therefore needs the two outlines to actually cross or
                                    ' touch. A candidate lying wholly inside the adapter box, with
                                    ' no edge contact, gives no point and is not picked.
                                    For j As Integer = 0 To oRectpoly1.NumberOfVertices - 1
                                        If oRectpoly1.NumberOfVertices > j + 1 Then
                                            oLine = New Line(oRectpoly1.GetPoint3dAt(j), oRectpoly1.GetPoint3dAt(j + 1))
                                        Else
                                            oLine = New Line(oRectpoly1.GetPoint3dAt(j), oRectpoly1.GetPoint3dAt(0))
                                        End If
                                        oLine.IntersectWith(oRectpoly, Intersect.OnBothOperands, allColl, CType(fiNum, IntPtr), CType(th, IntPtr))
                                        If allColl.Count > 0 Then  ' rect extents contains

                                            ' If several pumps or motors touch the adapter, the
                                            ' one enumerated last overwrites the earlier ones.
                                            ' Exit For stops testing more edges once one hit is
                                            ' found.
                                            If componentType.ToUpperInvariant.Contains("PUMP") Then
                                                oPumpBlock = oPumpMotor
                                                Exit For
                                            ElseIf componentType.ToUpperInvariant.Contains("MOTOR") Then
                                                oMotorBlock = oPumpMotor
                                                Exit For
                                            End If

                                        End If

                                    Next
                                End If
                            End If
                        End If
                    End While
                    ' Commit only closes a transaction that made no changes. An exception during
                    ' the scan aborts it and keeps whatever pump or motor had been found before
                    ' the failure.
                    tr.Commit()
                Catch ex As System.Exception
                    tr.Abort()
                End Try
            End Using
        End Using
        ' Both parts are required, and the mount and frame-size outputs are cleared when either is
        ' missing. With only a pump touching, for example, the result is False with both strings
        ' empty.
        If oPumpBlock Is Nothing Or oMotorBlock Is Nothing Then
            PumpMount = String.Empty
            Framesize = String.Empty
            Return False
        Else
            ' Each missing property shows its own message and stops the check. When the pump lacks
            ' PumpMount, FrameSize is never read and Framesize keeps the caller's value.
            If oSymbolProperty.IsPropertyExistFromInternalName(oPumpBlock, "PumpMount", "ModelData") Then
                PumpMount = oSymbolProperty.GetPropertyValueFromInternalName(oPumpBlock, "PumpMount", "ModelData")
            Else
                MsgBox(resManager.GetString("PumpMountPropertyIsNotAvailableInPump"), MsgBoxStyle.Information, Caption) 'PumpMount property is not available in pump
                Return False
            End If
            If oSymbolProperty.IsPropertyExistFromInternalName(oMotorBlock, "FrameSize", "ModelData") Then
                Framesize = oSymbolProperty.GetPropertyValueFromInternalName(oMotorBlock, "FrameSize", "ModelData")
            Else
                MsgBox(resManager.GetString("FrameSizePropertyIsNotAvailableInMotor"), MsgBoxStyle.Information, Caption) ' FrameSize property is not available in motor
                Return False
            End If

            Dim oPumpShaftLen As String = oSymbolProperty.GetPropertyValueFromInternalName(oPumpBlock, "ShaftLength", "ModelData")
            Dim oMotorShaftLen As String = oSymbolProperty.GetPropertyValueFromInternalName(oMotorBlock, "ShaftLength", "ModelData")

            ' An empty or blank ShaftLength leaves that output unchanged. Otherwise CDbl converts
            ' the text using the current culture and throws on text that is not numeric, which is
            ' not caught here.
            If oPumpShaftLen.Trim <> String.Empty Then
                oPumpShaftLength = CDbl(oPumpShaftLen)
            End If
            If oMotorShaftLen.Trim <> String.Empty Then
                oMotorShaftLength = CDbl(oMotorShaftLen)
            End If
            Return True
        End If

    End Function

    ''' <summary>
    ''' Builds one Accessory per unit of quantity for every table row. Column 0 is the model key,
    ''' column 4 the component type ID and column 5 the quantity. Any exception returns the
    ''' accessories built so far instead of failing.
    ''' </summary>
    Private Function AddAccessory(ByVal temptable As DataTable) As Accessories

        Dim oAccessoryCol As New Accessories
        Dim oPricespec As PropertySpec
        Dim oModeldata As ModelData
        Dim oAccessory As Accessory
        Dim oprops As HyDrawSystem.Properties
        Dim AccessoryCounter As Integer = 0
        Try

            ' Reuses the panel's shared ComponentData and creates it only on first use.
            If oComponentData Is Nothing Then oComponentData = New ComponentData
            With oComponentData
                ' One GeometryData instance serves every linked-geometry lookup in the loop and is
                ' disposed after the loop.
                Dim oGeometryData As New GeometryData
                For i As Integer = 0 To temptable.Rows.Count - 1
                    ' Settings are read from the document once and cached, and the drawing unit is
                    ' then used for every model property lookup.
                    If objsettingsutilty Is Nothing Then
                        objsettingsutilty = CUtility.ReadData(oDocument)
                    End If
                    oprops = .GetModelProperties(temptable.Rows(i)(0), objsettingsutilty.DrawingUnit)

                    ' Column 5 is the repeat count. A row with quantity 2 adds two accessories
                    ' with the same model data, and a quantity of 0 or less adds none.
                    For p As Integer = 0 To (temptable.Rows(i)(5) - 1)
                        oModeldata = New ModelData
                        For j = 0 To oprops.Count - 1
                            oPricespec = oprops(j)
                            oModeldata.AddProperty(oPricespec)
                        Next
                        oAccessory = New Accessory()
                        oAccessory.ModelData = oModeldata
                        ' The ModelCode property is required here. Its value drives both the
                        ' document links and the geometry links for this accessory.
                        oAccessory.LinkedData = GetDataLinkedToModel(oModeldata.Item("ModelCode").Value, oComponentData, oGeometryData)
                        oAccessory.ComponentType = .GetCompTypeFromCompTypeID(temptable.Rows(i)(4))
                        ' The counter runs across all rows, so names stay unique in the
                        ' collection. Row 0 with quantity 2 followed by row 1 with quantity 1
                        ' gives AccessoryID0, AccessoryID1 and AccessoryID2.
                        oAccessory.NameID = "AccessoryID" & AccessoryCounter
                        oAccessory.ComponentCode = .GetComponentCodeFromComponentType(oAccessory.ComponentType)
                        oAccessoryCol.Add(oAccessory, False)
                        AccessoryCounter += 1
                    Next
                Next
                If Not oGeometryData Is Nothing Then
                    oGeometryData.Dispose()
                    oGeometryData = Nothing
                End If
            End With

            Return oAccessoryCol
        Catch
            Return oAccessoryCol
        End Try
    End Function
    ''' <summary>
    ''' Resolves the model code to its ID. It then fills LinkedDocuments from the component-data
    ''' link table and LinkedGeometries from the geometry link table. An empty or Nothing table
    ''' leaves that property unset on the returned object.
    ''' </summary>
    Private Function GetDataLinkedToModel(ByVal ModelCode As String, ByVal oCompData As ComponentData, ByVal GemetryData As GeometryData) As HyDrawSystem.LinkedData
        Dim ModelCodeID As Integer = oCompData.getModelCodeIDbyModelCode(ModelCode)
        Dim linkdata As DataTable = oCompData.GetLinkDocs(ModelCodeID)
        Dim oLinkData As New HyDrawSystem.LinkedData
        Dim oLinkedDocs As HyDrawSystem.LinkedDocuments
        Dim oLinkedDoc As HyDrawSystem.LinkedDocument
        If Not linkdata Is Nothing Then
            If linkdata.Rows.Count > 0 Then
                oLinkedDocs = New HyDrawSystem.LinkedDocuments
                For i As Integer = 0 To linkdata.Rows.Count - 1
                    oLinkedDoc = New HyDrawSystem.LinkedDocument
                    ' Columns are read by position: 1 is the file name, 2 the description, 3 the
                    ' folder name and 4 the parent folder path.
                    oLinkedDoc.FileName = linkdata.Rows(i)(1)
                    oLinkedDoc.Description = linkdata.Rows(i)(2)
                    Dim Foldername As String = linkdata.Rows(i)(3)
                    Dim FolderPath As String = linkdata.Rows(i)(4)
                    ' The folder name is appended to the parent path with a backslash, so
                    ' "Library" and "Pumps" give "Library\Pumps".
                    oLinkedDoc.FolderPath = FolderPath & "\" & Foldername
                    oLinkedDocs.Add(oLinkedDoc)
                    ' This assigns the same collection on every pass, so the property ends up
                    ' holding all rows once the loop finishes.
                    oLinkData.LinkedDocuments = oLinkedDocs
                Next
            End If
        End If
        ' This reuses the variable for the second table. The geometry links come from the
        ' GeometryData passed in by the caller, not from oCompData.
        linkdata = GemetryData.GetLinkDataByModelCodeID(ModelCodeID)
        If Not linkdata Is Nothing Then
            If linkdata.Rows.Count > 0 Then
                oLinkedDocs = New HyDrawSystem.LinkedDocuments
                For i As Integer = 0 To linkdata.Rows.Count - 1
                    oLinkedDoc = New HyDrawSystem.LinkedDocument
                    oLinkedDoc.FileName = linkdata.Rows(i)(1)
                    oLinkedDoc.Description = linkdata.Rows(i)(2)
                    Dim Foldername As String = linkdata.Rows(i)(3)
                    Dim FolderPath As String = linkdata.Rows(i)(4)
                    oLinkedDoc.FolderPath = FolderPath & "\" & Foldername
                    oLinkedDocs.Add(oLinkedDoc)
                    oLinkData.LinkedGeometries = oLinkedDocs
                Next
            End If
        End If
        Return oLinkData
    End Function

    ''' <summary>
    ''' Saves the selected component's or port's model data to the library. The order is write
    ''' permission, then required-field validation, then user confirmation, then save. Selected
    ''' objects of any other type are ignored.
    ''' </summary>
    Private Sub HyDrawPropertyGrid_ModelDataSaveButtonClick(sender As Object, e As EventArgs) Handles HyDrawPropertyGrid.ModelDataSaveButtonClick
        Dim oObj As Object = HyDrawPropertyGrid.SelectedObject
        If objcutility Is Nothing Then
            objcutility = New CUtility
        End If
        ' The permission check runs before the selection is examined, so a user without write
        ' access is stopped even when nothing is selected.
        If objcutility.CheckDataWritePermission(False) = False Then
            Return
        End If
        If oObj IsNot Nothing Then
            If objsettingsutilty Is Nothing Then
                objsettingsutilty = CUtility.ReadData(oDocument)
            End If
            If TypeOf (oObj) Is HyDrawSystem.Component Then
                Dim MissingData As String = String.Empty
                ' ModelData and InternalProperties are reached late-bound on Object. A selected
                ' component must therefore expose these members with the property names read here.
                If ValidateForRequiredData(oObj.ModelData, MissingData) = False Then
                    MsgBox(resManager.GetString("Enter") & " " & MissingData & ".", MsgBoxStyle.OkOnly, Caption)
                    Return
                End If
                Dim ComponentType As String = oObj.InternalProperties.Item("ComponentType").Value
                Dim oSymbolName As String = oObj.InternalProperties.Item("SymbolName").Value
                Dim SymbolType As String = oObj.InternalProperties.Item("SymbolType").Value
                Dim LibraryName As String = oObj.InternalProperties.Item("LibraryName").Value

                If MsgBox(resManager.GetString("DataWillBeSavedToTheHyDrawLibraryClickOKToContinue"), MsgBoxStyle.OkCancel, Caption) = MsgBoxResult.Ok Then     ' Data will be saved to the HyDraw Library. Click OK to continue.
                    ' A fresh ComponentData replaces the shared field for each save, which
                    ' discards any instance that AddAccessory had cached.
                    ocomponentdata = New ComponentData
                    ocomponentdata.SaveCompData(oSymbolName, oObj.modeldata, ComponentType, LibraryName, SymbolType, objsettingsutilty.DrawingUnit)
                End If
            ElseIf TypeOf (oObj) Is HyDrawSystem.Port Then
                Dim MissingData As String = String.Empty
                If ValidateForRequiredPortData(oObj.ModelData, MissingData) = False Then
                    MsgBox(resManager.GetString("Enter") & " " & MissingData & ".", MsgBoxStyle.OkOnly, Caption)
                    Return
                End If
                If MsgBox(resManager.GetString("DataWillBeSavedToTheHyDrawLibraryClickOKToContinue"), MsgBoxStyle.OkCancel, Caption) = MsgBoxResult.Ok Then     ' Data will be saved to the HyDraw Library. Click OK to continue.
                    Dim oExternalPortData As New ExternalPortData
                    ' Port data goes through its own ExternalPortData object, which is disposed
                    ' immediately after the save.
                    oExternalPortData.SavePortDataToLibrary(oObj.ModelData, objsettingsutilty.DrawingUnit)
                    If Not oExternalPortData Is Nothing Then
                        oExternalPortData.Dispose()
                        oExternalPortData = Nothing
                    End If
                End If
                Return

            End If
        End If
    End Sub

    ''' <summary>
    ''' Checks each port field only when it exists in the model data. It builds a comma-joined list
    ''' plus a copy whose final item is joined with the "And" resource text, and it returns that
    ''' copy through MissingDataNames. The result is True only when nothing is missing.
    ''' </summary>
    Private Function ValidateForRequiredPortData(ByVal oCompData As ModelData, ByRef MissingDataNames As String) As Boolean
        MissingDataNames = String.Empty
        Dim lastMissingData As String = String.Empty

        If oCompData.PropertyExists("PortType") Then
            If oCompData.Item("PortType").Value = String.Empty Then
                MissingDataNames = resManager.GetString("PortType")
                ' lastMissingData always holds the list as it should read if the current item is
                ' the last one. It is rebuilt from the comma list each time another empty field is
                ' found.
                lastMissingData = MissingDataNames
            End If
        End If
        If oCompData.PropertyExists("PortSize") Then
            If oCompData.Item("PortSize").Value = String.Empty Then
                If MissingDataNames = String.Empty Then
                    MissingDataNames = resManager.GetString("PortSize")
                    lastMissingData = MissingDataNames
                Else
                    ' Example: with PortType already missing, an empty PortSize makes
                    ' lastMissingData read PortType, a space, then the AndPortSize text.
                    ' MissingDataNames gets the CommaPortSize text appended so that a later field
                    ' can extend it.
                    lastMissingData = MissingDataNames & " " & resManager.GetString("AndPortSize")
                    MissingDataNames = MissingDataNames & resManager.GetString("CommaPortSize")
                End If
            End If
        End If
        If oCompData.PropertyExists("Description") Then
            If oCompData.Item("Description").Value = String.Empty Then
                If MissingDataNames = String.Empty Then
                    MissingDataNames = resManager.GetString("Description")
                    lastMissingData = MissingDataNames
                Else
                    lastMissingData = MissingDataNames & " " & resManager.GetString("AndDescription")
                    MissingDataNames = MissingDataNames & resManager.GetString("CommaDescription")
                End If
            End If
        End If

        If oCompData.PropertyExists("CavityName") Then
            If oCompData.Item("CavityName").Value = String.Empty Then
                If MissingDataNames = String.Empty Then
                    MissingDataNames = resManager.GetString("CavityName")
                    lastMissingData = MissingDataNames
                Else
                    lastMissingData = MissingDataNames & " " & resManager.GetString("AndCavityName")
                    MissingDataNames = MissingDataNames & resManager.GetString("CommaCavityname")
                End If
            End If
        End If
        If oCompData.PropertyExists("RatedPressure") Then
            If oCompData.Item("RatedPressure").Value = String.Empty Then
                If MissingDataNames = String.Empty Then
                    MissingDataNames = resManager.GetString("RatedPressure")
                    lastMissingData = MissingDataNames
                Else
                    lastMissingData = MissingDataNames & " " & resManager.GetString("AndRatedPressure")
                    MissingDataNames = MissingDataNames & resManager.GetString("CommaRatedPressure")
                End If
            End If
        End If
        If oCompData.PropertyExists("PressureLineMaxFlow") Then
            If oCompData.Item("PressureLineMaxFlow").Value = String.Empty Then
                If MissingDataNames = String.Empty Then
                    MissingDataNames = resManager.GetString("PressureLineMaxFlow")
                    lastMissingData = MissingDataNames
                Else
                    lastMissingData = MissingDataNames & " " & resManager.GetString("AndPressureLineMaxFlow")
                    MissingDataNames = MissingDataNames & resManager.GetString("CommaPressureLineMaxFlow")

                End If
            End If
        End If
        If oCompData.PropertyExists("ReturnLineMaxFlow") Then
            If oCompData.Item("ReturnLineMaxFlow").Value = String.Empty Then
                If MissingDataNames = String.Empty Then
                    MissingDataNames = resManager.GetString("ReturnLineMaxFlow")
                    lastMissingData = MissingDataNames
                Else
                    ' Unlike the other fields, this branch joins with literal " and " and "," text
                    ' and reuses the plain ReturnLineMaxFlow resource, not And or Comma variants.
                    lastMissingData = MissingDataNames & " and " & resManager.GetString("ReturnLineMaxFlow")
                    MissingDataNames = MissingDataNames & "," & resManager.GetString("ReturnLineMaxFlow")
                End If
            End If
        End If
        ' The caller shows only this value, so the message always ends with the "and" form of the
        ' last missing field.
        MissingDataNames = lastMissingData
        If MissingDataNames = String.Empty Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Validates the fields a component needs before a library save, using the same comma and "and"
    ''' list building as the port check. ModelCode, Description and Manufacturer are read without an
    ''' existence check, so the model data must contain them. BaseModel is checked only when the
    ''' item is present.
    ''' </summary>
    Private Function ValidateForRequiredData(ByVal oCompData As ModelData, ByRef MissingDataNames As String) As Boolean
        MissingDataNames = String.Empty
        Dim lastMissingData As String = String.Empty
        If oCompData.Item("ModelCode").Value = String.Empty Then
            MissingDataNames = resManager.GetString("ModelCode")
            lastMissingData = MissingDataNames
        End If
        If oCompData.Item("BaseModel") IsNot Nothing Then
            If oCompData.Item("BaseModel").Value = String.Empty Then
                If MissingDataNames = String.Empty Then
                    ' An empty BaseModel is reported under the ModelFamily label, not under its
                    ' own property name.
                    MissingDataNames = resManager.GetString("ModelFamily")
                    lastMissingData = MissingDataNames
                Else
                    lastMissingData = MissingDataNames & " " & resManager.GetString("AndModelFamily")
                    MissingDataNames = MissingDataNames & resManager.GetString("CModelFamily")
                End If
            End If
        End If

        If oCompData.Item("Description").Value = String.Empty Then
            If MissingDataNames = String.Empty Then
                MissingDataNames = resManager.GetString("Description")
                lastMissingData = MissingDataNames
            Else
                lastMissingData = MissingDataNames & " " & resManager.GetString("AndDescription")
                MissingDataNames = MissingDataNames & resManager.GetString("CommaDescription")
            End If
        End If
        If oCompData.Item("Manufacturer").Value = String.Empty Then
            If MissingDataNames = String.Empty Then
                MissingDataNames = resManager.GetString("ManufacturerMsg")
                lastMissingData = MissingDataNames
            Else
                lastMissingData = MissingDataNames & " " & resManager.GetString("AndManufacturer")
                MissingDataNames = MissingDataNames & resManager.GetString("CManufacturer")
            End If
        End If
        MissingDataNames = lastMissingData
        If MissingDataNames = String.Empty Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Edits the selected symbol's design note in a dialog. When the edit is accepted, it writes
    ''' the note to the object and the drawing entity, drops the cached item and re-reads the symbol
    ''' so the grid reflects the saved note.
    ''' </summary>
    Private Sub HyDrawPropertyGrid_NoteButtonClick(sender As Object, e As EventArgs) Handles HyDrawPropertyGrid.NoteButtonClick
        Dim oObj As Object = HyDrawPropertyGrid.SelectedObject
        If oObj IsNot Nothing Then

            ' The document lock covers both the dialog and the write to the entity.
            Using adLock As DocumentLock = oDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, "EditProperty", "EditProperty", False)
                Dim strNote As String = oObj.DesignData.DesignNote
                EditDesignNote.SetResourceManager(resManager)
                Dim DNote As New EditDesignNote
                ' Nothing is written unless EditNote returns True. Cancelling the dialog leaves
                ' both the object and the drawing unchanged.
                Dim blnAdd As Boolean = DNote.EditNote(strNote)
                If blnAdd Then
                    Dim SymbolHandle As String
                    Dim ShapeEntity As Entity
                    ' The symbol's ShapeID holds the handle string used to find the drawing entity
                    ' that stores the note.
                    SymbolHandle = oObj.Symbol.ShapeID
                    ShapeEntity = GetEntityFromHandle(SymbolHandle)
                    oObj.DesignData.DesignNote = strNote
                    oSymbolProperty.SaveDesignNote(ShapeEntity.ObjectId, strNote)
                    HyDrawPropertyGrid.SelectedObject = oObj
                    ' The cached system item is removed by the entity's numeric handle before
                    ' ReadSymbolProperties runs. The re-read then starts from the entity that now
                    ' carries the saved note.
                    oHydrwSystem.RemoveItembyID(ShapeEntity.Handle.Value)
                    ReadSymbolProperties(ShapeEntity)
                End If
            End Using
        End If
    End Sub
    ''' <summary>
    ''' Shows the description of the entered grid item in the help label. Grid items without a
    ''' property descriptor, such as category rows, raise an exception that is swallowed, and the
    ''' label then keeps its previous text.
    ''' </summary>
    Private Sub HyDrawPropertyGrid_PropGridEnter(sender As Object, e As GridItem) Handles HyDrawPropertyGrid.PropGridEnter
        Try
            lblHelp.Text = e.PropertyDescriptor.Description
        Catch ex As System.Exception

        End Try
    End Sub
    ''' <summary>
    ''' Keeps the help label in step with keyboard or mouse selection changes in the grid. A
    ''' category row has no property descriptor, and the label then keeps its previous text.
    ''' </summary>
    Private Sub HyDrawPropertyGrid_SelectedGridItemChanged(sender As Object, e As SelectedGridItemChangedEventArgs) Handles HyDrawPropertyGrid.SelectedGridItemChanged
        If e.NewSelection.PropertyDescriptor IsNot Nothing Then lblHelp.Text = e.NewSelection.PropertyDescriptor.Description
    End Sub

End Class
End Namespace
