Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports System.Math
Imports System.Collections.ObjectModel
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.Colors
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports System.Text
Imports ObvaRia
Imports HyDrawCAD_CommonFunction.MiscMethods
Imports System.Xml.Linq

''' <summary>
''' Holds the orifice disc command. AutoCAD creates a separate instance of a class with instance
''' command methods for each open document, so the fields below keep their values between runs of
''' the command in the same drawing; SymProp, once created, stays bound to the document it was built
''' for.
''' </summary>
Public Class InsertOrificeDisk
    'Stores the resource manager to retrieve localized strings
    Private oResManager As VestLocalization.ResManager
    ''' <summary>
    ''' Name of the nested block that marks a connection point inside a symbol definition;
    ''' GetPortPosition and GetPortName compare block names against it after upper-casing, so any
    ''' letter case matches.
    ''' </summary>
    Private Const SymbolPortBlockName As String = "PORT"

    'Stores the inert symbol command
    Private oInsertSymbol As CInsertSymbol
    'Stores the symbol property object
    Private SymProp As ObvaRia.SymbolProperty

    'Stores the caption that is shown in the message box
    Private DialogCaption As String
    'Stores the active document object
    Private acDoc As Autodesk.AutoCAD.ApplicationServices.Document
    'stores the text
    Private oText As String
    ' Stores the value whether the selected Symbol is port symbol or not
    Public Shared IsPortSymbol As Boolean

    ''' <summary>
    ''' Sets the caption used by every message box of the command; the fixed English text is
    ''' replaced right away by the localized string from the resource manager.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        'Assign the dialog caption
        DialogCaption = "Insert Orifice Disc"
        'Get the localized resource manager
        oResManager = New VestLocalization.ResManager
        ' Get the dialog caption from resource manager
        DialogCaption = oResManager.GetString("InsertOrificeDisc")
    End Sub 'New

    'This function is called when the Insert command is executed from the menu
    'This function will perform the intelligence and then insert a valve accordingly
    <Autodesk.AutoCAD.Runtime.CommandMethod("JalnoVikInsertOrificeDisk")> _
    Public Sub InsertOrificeDisk()
        ' Check the license
        Dim ErrString As String = String.Empty
        Dim oLicenseCheck As New HyDrawCAD2024_LicenseCheck.CLicenseCheck

        ' The command goes ahead only when the license check passes; on failure it returns before
        ' the drawing is touched.
        If oLicenseCheck.CheckLicenseOnCommandRun(ErrString) Then
            oLicenseCheck = Nothing
        Else
            oLicenseCheck = Nothing
            Return
        End If

        ' Filled by the selection helper through its ByRef argument; it stays null when nothing
        ' usable was picked, which the IsNull test below guards against.
        Dim SymbolBlockObjID As Autodesk.AutoCAD.DatabaseServices.ObjectId
        'Activate the drawing and then fetch the document
        acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        oText = oResManager.GetString("JalnovikInsertOrificeDisk")

        'Check if the document is NULL
        If Not acDoc Is Nothing Then
            'check if the command selects a correct shape
            If HyDrawCAD_CommonFunction.CCommand.SelectASymbolForOrificeDisc(acDoc, SymbolBlockObjID) Then
                'Insert the orifice disc into the drawing
                If Not SymbolBlockObjID.IsNull Then
                    ' The acDoc field set above is also read inside InsertOrificeShape when the
                    ' OrificeDisk xdata application is registered, so this command method must run
                    ' before that method.
                    InsertOrificeShape(acDoc, SymbolBlockObjID)
                End If
            Else
                ' Shown when the selection helper returns False, that is, when the picked object
                ' is not a symbol it accepts.
                Dim smg As String = oResManager.GetString("NotAValidCartridgeValveSymbol")
                MsgBox(smg, , DialogCaption)
            End If
        End If
        ' Drops the symbol inserter after each run, so the next run on this same class instance
        ' builds a new one.
        If Not oInsertSymbol Is Nothing Then
            oInsertSymbol = Nothing
        End If
    End Sub 'InsertOrificeDisk

    ''' <summary>
    ''' Finds where the disc attaches to the picked symbol and which connection line leads there. It
    ''' scans the PORT sub-blocks of the symbol's definition, records each port's drawing position
    ''' in PortCollection, and picks a base port: for port symbols the one whose PORT_TYPE text is
    ''' INT, otherwise the one whose internal port name is 1. It then looks up the connection
    ''' polyline attached to that port. On success oConnectedPortObjID holds the polyline's ObjectId
    ''' rather than the port's, and IsStartPoint says which end of the polyline touches the port.
    ''' </summary>
    Private Function GetPortPosition(ByVal trans As Transaction, ByVal blkref As BlockReference, ByRef oConnectedPortObjID As ObjectId, _
                            ByVal IsPortSymbol As Boolean, ByRef IsBasePortPresent As Boolean, _
                            ByRef PortCollection As Dictionary(Of ObjectId, Point3d), ByRef IsStartPoint As Boolean) As Boolean
        Dim oConnection As HyDrawCAD_Connections.Connection
        Dim attref As AttributeReference
        Dim addata As String
        Dim atttag As String
        Dim daBlkTableRecObj As DBObject
        ' Connections are read fresh from the drawing on every call; both branches below match
        ' polylines to ports through this list.
        Dim oConnections As New HyDrawCAD_Connections.Connections(acDoc)
        oConnections.ReadConnections()
        Dim blkTable As BlockTableRecord = CType(trans.GetObject(blkref.BlockTableRecord, OpenMode.ForRead), BlockTableRecord)
        Dim iter As BlockTableRecordEnumerator = blkTable.GetEnumerator()
        Dim oPortPosition As New Point3d(0, 0, 0)
        Dim oPortPositions As Dictionary(Of ObjectId, Point3d)
        oPortPositions = New Dictionary(Of ObjectId, Point3d)()
        Dim portBlkRef As BlockReference
        ' Walks every entity in the symbol's block definition; only nested block references named
        ' PORT are examined, all other geometry is ignored.
        While iter.MoveNext()
            daBlkTableRecObj = trans.GetObject(iter.Current, OpenMode.ForRead)
            If TypeOf daBlkTableRecObj Is BlockReference Then
                portBlkRef = CType(daBlkTableRecObj, BlockReference)
                If portBlkRef.Name.ToUpperInvariant = SymbolPortBlockName Then
                    Dim attcoll As AttributeCollection
                    attcoll = portBlkRef.AttributeCollection
                    For tn As Integer = 0 To attcoll.Count - 1
                        attref = CType(trans.GetObject(attcoll.Item(tn), OpenMode.ForRead), AttributeReference)
                        ' Port symbols are read through their PORT_TYPE tag and other symbols
                        ' through PORT_NAME; a port block lacking the expected tag is never added
                        ' to the dictionary and so can never be chosen.
                        If IsPortSymbol Then
                            atttag = attref.Tag
                            If atttag.ToUpperInvariant = "PORT_TYPE" Then
                                ' The base port of a port symbol is the one whose PORT_TYPE text
                                ' is exactly INT, compared case-sensitively; if several match, the
                                ' last one found wins.
                                If attref.TextString = "INT" Then
                                    oConnectedPortObjID = portBlkRef.ObjectId
                                    ' Positions in the definition are relative to the block;
                                    ' transforming by the reference's BlockTransform gives drawing
                                    ' coordinates, so a symbol inserted at (100,50) without
                                    ' rotation or scale, with a port at (0,5) in its definition,
                                    ' yields (100,55).
                                    oPortPosition = portBlkRef.Position.TransformBy(blkref.BlockTransform)
                                    IsBasePortPresent = True
                                End If
                                oPortPositions.Add(portBlkRef.ObjectId, portBlkRef.Position.TransformBy(blkref.BlockTransform))
                            End If
                        Else
                            atttag = attref.Tag
                            If atttag.ToUpperInvariant = "PORT_NAME" Then
                                addata = String.Empty
                                Dim oPortInternalName As String = String.Empty
                                ' The internal port name comes from the DualPortName xdata when
                                ' present, otherwise from the attribute text; addata receives the
                                ' display form, which is not read here.
                                GetPortNameOfShape(trans, attref, addata, oPortInternalName)
                                'If the port internal name is the first port then set the First Port as the base Point
                                If oPortInternalName = "1" Then
                                    oConnectedPortObjID = portBlkRef.ObjectId
                                    oPortPosition = portBlkRef.Position.TransformBy(blkref.BlockTransform)
                                    IsBasePortPresent = True
                                End If
                                ' Every port carrying a PORT_NAME attribute is recorded, whether
                                ' or not it is the base port.
                                oPortPositions.Add(portBlkRef.ObjectId, portBlkRef.Position.TransformBy(blkref.BlockTransform))
                            End If
                        End If
                    Next
                End If
            End If
        End While
        ' The caller gets every recorded port position, including the base port, whichever branch
        ' follows.
        PortCollection = oPortPositions
        ' Port symbol without an INT port: fall back to any connection whose start or end is
        ' attached to one of this symbol's recorded ports; i counts the matches found so far.
        If IsBasePortPresent = False And IsPortSymbol Then
            Dim i As Integer = 0
            For Each oConnection In oConnections.Connections.Values
                If oConnection.isStartContsToSymbol Then
                    ' Check if the start point is connected to the selected port ship
                    If blkref.ObjectId = oConnection.StartConnectedToSymbolID Then
                        If oPortPositions.ContainsKey(oConnection.StartConnectedToPortID) Then
                            ' On the second match the two port positions are compared: when their
                            ' X values differ by less than 0.1 the lower one is taken, otherwise
                            ' the one further left. Example: first port at (10,20), second at
                            ' (10,5): the X values are equal, so the Y test switches to (10,5) and
                            ' its connection.
                            If i = 1 Then
                                Dim pp1, pp2 As Point3d
                                pp1 = oPortPosition
                                pp2 = oPortPositions(oConnection.StartConnectedToPortID)
                                If Abs(pp1.X - pp2.X) < 0.1 Then
                                    If pp1.Y > pp2.Y Then
                                        oConnectedPortObjID = oConnection.ObjectId
                                        oPortPosition = oPortPositions(oConnection.StartConnectedToPortID)
                                        IsStartPoint = True
                                    End If
                                Else
                                    If pp1.X > pp2.X Then
                                        oConnectedPortObjID = oConnection.ObjectId
                                        oPortPosition = oPortPositions(oConnection.StartConnectedToPortID)
                                        IsStartPoint = True
                                    End If
                                End If
                            Else
                                oConnectedPortObjID = oConnection.ObjectId
                                oPortPosition = oPortPositions(oConnection.StartConnectedToPortID)
                                IsStartPoint = True
                            End If
                            i += 1
                        End If
                    End If
                End If
                ' Check if the end point is connected to the selected port ship
                If oConnection.isEndContsToSymbol Then
                    If blkref.ObjectId = oConnection.EndConnectedToSymbolID Then
                        If oPortPositions.ContainsKey(oConnection.EndConnectedToPortID) Then
                            ' Same tie-break as for start-connected lines: the lower port when the
                            ' X values lie within 0.1 of each other, otherwise the one with the
                            ' smaller X.
                            If i = 1 Then
                                Dim pp1, pp2 As Point3d
                                pp1 = oPortPosition
                                pp2 = oPortPositions(oConnection.EndConnectedToPortID)
                                If Abs(pp1.X - pp2.X) < 0.1 Then
                                    If pp1.Y > pp2.Y Then
                                        oConnectedPortObjID = oConnection.ObjectId
                                        oPortPosition = oPortPositions(oConnection.EndConnectedToPortID)
                                        IsStartPoint = False
                                    End If
                                Else
                                    If pp1.X > pp2.X Then
                                        oConnectedPortObjID = oConnection.ObjectId
                                        oPortPosition = oPortPositions(oConnection.EndConnectedToPortID)
                                        IsStartPoint = False
                                    End If
                                End If
                            Else
                                oConnectedPortObjID = oConnection.ObjectId
                                oPortPosition = oPortPositions(oConnection.EndConnectedToPortID)
                                IsStartPoint = False
                            End If
                            i += 1
                        End If
                    End If
                End If
            Next
        Else
            ' Base port found: the position is reset to the origin so that, if no connection is
            ' attached to that port, the origin test at the end returns False.
            If IsBasePortPresent Then
                oPortPosition = Point3d.Origin
                For Each oConnection In oConnections.Connections.Values
                    ' Get only the connection ID that is connected to the port 1 of selected port symbol
                    If oConnection.isStartContsToSymbol Then
                        If blkref.ObjectId = oConnection.StartConnectedToSymbolID Then
                            ' Once a match replaces oConnectedPortObjID with the connection's ID,
                            ' no later connection can equal it as a port ID, so the first attached
                            ' connection found is the one kept.
                            If oConnectedPortObjID = oConnection.StartConnectedToPortID Then
                                oConnectedPortObjID = oConnection.ObjectId
                                oPortPosition = oPortPositions(oConnection.StartConnectedToPortID)
                                IsStartPoint = True
                            End If
                        End If
                    End If
                    If oConnection.isEndContsToSymbol Then
                        If blkref.ObjectId = oConnection.EndConnectedToSymbolID Then
                            If oConnectedPortObjID = oConnection.EndConnectedToPortID Then
                                oConnectedPortObjID = oConnection.ObjectId
                                oPortPosition = oPortPositions(oConnection.EndConnectedToPortID)
                                IsStartPoint = False
                            End If
                        End If
                    End If
                Next
            Else
                ' A non-port symbol without a port whose internal name is 1 has no base port and
                ' is rejected at once.
                Return False
            End If
        End If
        oConnections = Nothing
        ' The origin serves as the not-found marker, so a port lying exactly at the drawing origin
        ' is also reported as not found.
        If oPortPosition.IsEqualTo(Point3d.Origin) Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Produces a port's display name and internal name from its attribute. With DualPortName
    ''' xdata, the first string (type code 1000) is the internal name, a later string is the
    ''' alternate name, and the real (1040) picks the display form: 2 gives both, so internal "1"
    ''' with alternate "P" becomes "1(P)"; 0 gives the internal name; 1 gives the alternate. Without
    ''' xdata both outputs take the attribute text. AutoCAD errors are swallowed and leave the
    ''' outputs as they were.
    ''' </summary>
    Private Sub GetPortNameOfShape(ByVal oTrans As Transaction, ByVal oattref As AttributeReference, ByRef oPortName As String, ByRef oPortInternalName As String)
        Dim oResbuffer As ResultBuffer
        Try
            oattref.UpgradeOpen()
            oResbuffer = oattref.GetXDataForApplication("DualPortName")

            If Not oResbuffer Is Nothing Then
                Dim val As TypedValue
                Dim str As String, ExtName As String, iFlag As Double
                Dim i As Integer = 0
                For Each val In oResbuffer
                    ' Only the first string is stored as ExtName; each later string overwrites
                    ' str, so with more than two strings the last one is kept.
                    If val.TypeCode = 1000 Then
                        If i = 0 Then
                            ExtName = CStr(val.Value)
                        Else
                            str = CStr(val.Value)
                        End If
                        i = i + 1
                    End If
                    If val.TypeCode = 1040 Then
                        iFlag = CDbl(val.Value)
                    End If
                Next

                ' A flag value other than 0, 1 or 2 leaves oPortName unchanged, while
                ' oPortInternalName is still set below.
                If iFlag = 2 Then
                    oPortName = ExtName & "(" & str & ")"
                ElseIf iFlag = 0 Then
                    oPortName = ExtName
                ElseIf iFlag = 1 Then
                    oPortName = str
                End If
                oPortInternalName = ExtName
            Else
                oPortName = oattref.TextString
                oPortInternalName = oattref.TextString
            End If

        Catch e As Autodesk.AutoCAD.Runtime.Exception
        End Try
    End Sub
    ''' <summary>
    ''' Looks up the component type ID for orifice discs: among the types of the Orifice group it
    ''' returns the one whose name, upper-cased, is ORIFICE DISC. When no name matches, the first
    ''' type of the group is returned; an error caught by the handler gives 0.
    ''' </summary>
    Private Function AddCompIDFromDB(ByVal cpData As Object) As Integer
        Dim iCompTypeID As Integer
        Dim oDataRow As Object
        Try
            Dim cmpData As New TalvaBex.ComponentData
            Dim oCompTypeGroupID As Integer = cmpData.GetIdByComponentTypeGroupInternalName("Orifice")
            Dim oCompTypes As DataTable = cmpData.GetCompTypeIdByCompTypeGroupId(oCompTypeGroupID)
            For Each oDataRow In oCompTypes.Rows
                Dim TypeID As Integer = CInt(oDataRow.Item("ComponentTypeID"))
                Dim compTypeName As String = cmpData.GetCompTypeFromCompTypeID(TypeID)
                If compTypeName.ToUpperInvariant = "ORIFICE DISC" Then
                    iCompTypeID = TypeID
                    ' Exit Try jumps past the fallback assignment below, so the matching type ID
                    ' is what gets returned.
                    cmpData.Dispose()
                    Exit Try
                End If
            Next
            cmpData.Dispose()
            cmpData = Nothing
            ' Reached only when no type in the group is named ORIFICE DISC; the first row of the
            ' group is then used.
            iCompTypeID = CInt(oCompTypes.Rows(0)("ComponentTypeID"))
        Catch ex As Exception
            iCompTypeID = 0
            Return iCompTypeID
        End Try
        Return iCompTypeID
    End Function
    ''' <summary>
    ''' Builds the list of drawing names and paths for all component types in the Orifice group. The
    ''' type IDs are gathered into a Collection and passed to cpData, which is typed Object, so
    ''' GetDwgNameandPathbyCompID is resolved at run time. On an error caught by the handler the
    ''' result is Nothing.
    ''' </summary>
    Private Function AddOrificeFromList(ByVal cpData As Object) As DataTable
        Dim oDatatable As DataTable, oResCollection As Collection
        Try
            Dim cmpData As New TalvaBex.ComponentData
            Dim oCompTypeGroupID As Integer = cmpData.GetIdByComponentTypeGroupInternalName("Orifice")
            Dim oCompTypes As DataTable = cmpData.GetCompTypeIdByCompTypeGroupId(oCompTypeGroupID)
            oResCollection = New Collection
            For i As Integer = 0 To oCompTypes.Rows.Count - 1
                oResCollection.Add(oCompTypes.Rows(i)("ComponentTypeID"))
            Next

            Dim orresult As DataTable
            'Filter the model data with the vales of (Orifice size  Modelcode)
            orresult = cpData.GetDwgNameandPathbyCompID(oResCollection)
            oDatatable = orresult
            Return oDatatable

        Catch ex As Exception
            oDatatable = Nothing
        End Try
        Return oDatatable

    End Function
    ''' <summary>
    ''' Runs the whole placement for one picked symbol. It reads the drawing settings, asks the user
    ''' for a disc model, finds the attachment point and direction of the line connected to the
    ''' symbol's base port, inserts the disc drawing there, shifts or rotates it so it sits on the
    ''' line beside the port, then writes model data, accessories, display texts, an item ID and the
    ''' two-way OrificeDisk xdata link. All edits happen inside one transaction and document lock
    ''' and become permanent only at the commit near the end.
    ''' </summary>
    Private Sub InsertOrificeShape(ByVal oActiveDocument As Autodesk.AutoCAD.ApplicationServices.Document, ByVal SymbolBlockObjID As ObjectId)
        Dim newBlkRefObjID As New ObjectId

        Dim DrawingSettings As HyDrawCAD2024_Utility.Settings = HyDrawCAD2024_Utility.CUtility.ReadData(oActiveDocument)
        Dim oGap As Double
        ' oGap is passed to GetConnectedLineWithAllignment as the distance by which the base point
        ' is moved along the connected line away from the port end; its value depends on whether
        ' the drawing uses metric units.
        If DrawingSettings.DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.Metric Then
            oGap = 1.76
        Else
            oGap = 0.08
        End If

        ' Created once per class instance and reused; the shared IsPortSymbol flag is refreshed on
        ' every call.
        If SymProp Is Nothing Then
            SymProp = New ObvaRia.SymbolProperty(oActiveDocument)
        End If
        IsPortSymbol = SymProp.IsPortSymbol(SymbolBlockObjID)
        Dim trans As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction()
        ' The lock is taken after the transaction starts and is released before the transaction is
        ' disposed in the Finally block.
        Dim doclock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = oActiveDocument.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.ProtectedAutoWrite, "JalnoVikInsertOrificeDisk", "JalnoVikInsertOrificeDisk", False)
        Dim selectedPortBlkRef As BlockReference = CType(trans.GetObject(SymbolBlockObjID, OpenMode.ForRead), BlockReference)
        Dim TextJustification As String = String.Empty
        Dim dwgPath As String
        Try

            ' AppType comes from the picked symbol and selects the application ID, which together
            ' with the localized component type name finds the orifice disc component type in the
            ' database.
            Dim AppType As String = SymProp.GetApplicationType(trans, SymbolBlockObjID)
            Dim oModelCode As String = String.Empty
            Dim CompType As String = oResManager.GetString("OrificeDiscComponentType")
            Dim odatatable As DataTable = Nothing
            Dim oComponentName As String = String.Empty

            'Creating Component data layer object
            Dim cmpData As New TalvaBex.ComponentData

            'Creating the JalnoVikGenData data layer object
            Dim JalnoVikGenData As New TalvaBex.HyDrawGenData

            'Getting the application ID
            Dim applicationID As Integer = JalnoVikGenData.GetApplicationID(AppType)

            'Disposing JalnoVikGenData object
            JalnoVikGenData.Dispose()

            'Get the component type ID of P&ID Port from the database
            Dim ComptypeID As Integer = cmpData.GetCompTypeIDFromCompType(CompType, applicationID)

            'Check if the Port component type exists in the database or not
            If ComptypeID = 0 Then
                ' A missing component type ends the command after a message; Exit Try goes to the
                ' Finally block, which disposes the uncommitted transaction, so nothing is
                ' written.
                cmpData.Dispose()
                MsgBox(oResManager.GetString("OrificeDiscComponentTypeDoesNotExistInDatabaseAddTheComponentTypeAndTryAgain"), , DialogCaption)
                Exit Try
            End If
            ' The dialog's resource manager is set through a shared method before the form is
            ' constructed.
            FinsertOrificeDisc.SetResourceManager(oResManager)
            Dim odialog As New FinsertOrificeDisc(ComptypeID, applicationID, DrawingSettings, cmpData)
            ' On OK the dialog supplies the model code, its data table, the drawing name and the
            ' drawing folder; cmpData is disposed in both the OK and the Cancel branch and is not
            ' used again below.
            If odialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                oModelCode = odialog.SelectedModelCode
                odatatable = odialog.GetDatatable
                oComponentName = odialog.SelectedDrawingName
                dwgPath = odialog.SelectedDrawingPath
                If Not (cmpData Is Nothing) Then
                    cmpData.Dispose()
                    cmpData = Nothing
                End If

            ElseIf odialog.DialogResult = Windows.Forms.DialogResult.Cancel Then
                If Not (cmpData Is Nothing) Then
                    cmpData.Dispose()
                    cmpData = Nothing
                End If
                ' Cancel ends the command through the Finally block, with the transaction disposed
                ' uncommitted.
                odialog.Dispose()
                Exit Try
            End If
            odialog.Dispose()

            'to do algin to port symbol
            Dim oBasePoint As Point3d = GetConnectedLineWithAllignment(trans, oActiveDocument, selectedPortBlkRef, oGap, TextJustification, IsPortSymbol)
            ' GetConnectedLineWithAllignment returns the point on the connected line offset by
            ' oGap from the port end, and sets TextJustification to TOP, BOTTOM, LEFT or RIGHT
            ' from the direction the line leaves the port; the origin means no connected base port
            ' was found.
            If oBasePoint.IsEqualTo(Point3d.Origin) Then
                MsgBox(oResManager.GetString("Port1OfTheSymbolIsNotConnected"), , DialogCaption)
                ' Exit Sub still runs the Finally block: lock and transaction are disposed and,
                ' since nothing was committed, every change made in this transaction is discarded.
                Exit Sub
            End If
            ' Append dwg to the component name
            If oComponentName.EndsWith(".dwg") = False Then
                ' Example: a drawing name "OD12" becomes "OD12.dwg", while a name already ending
                ' in ".dwg" is kept as it is.
                oComponentName = oComponentName + ".dwg"
            End If

            If oInsertSymbol Is Nothing Then
                oInsertSymbol = New CInsertSymbol
            End If

            ' Set the insertion point
            oInsertSymbol.InsertPointX = oBasePoint.X
            ' The inserter receives only the X and Y of the base point as its insertion
            ' coordinates.
            oInsertSymbol.InsertPointY = oBasePoint.Y

            oInsertSymbol.AskInsertionPoint = True
            oInsertSymbol.DataLibrary = "Generic"
            oInsertSymbol.SymbolType = "Hydraulics"
            oInsertSymbol.ComponentType = CompType
            oInsertSymbol.DrawingName = oComponentName
            oInsertSymbol.DrawingFolderPath = dwgPath
            Dim sErr As String = String.Empty
            Try

                'Insert the valve into the drawing
                If Not oInsertSymbol.InsertOrificeIntoDrawing(newBlkRefObjID, sErr) Then
                    MsgBox(sErr, MsgBoxStyle.OkOnly, String.Empty)
                    Exit Sub
                End If

            Catch ex As System.Exception
                ' Any .NET exception from the insertion ends the command silently through the
                ' Finally block.
                Exit Sub
            End Try
            '' Algin the symbol with base port connection
            Dim oMaxXY As Point3d, oMinXY As Point3d
            ' Find the extents of the Port symbol
            oMaxXY = selectedPortBlkRef.GeometryExtentsBestFit().MaxPoint
            oMinXY = selectedPortBlkRef.GeometryExtentsBestFit().MinPoint
            Dim pxt As Double, pyt As Double
            pxt = oMinXY.X + (oMaxXY.X - oMinXY.X) / 2.0
            pyt = oMinXY.Y + (oMaxXY.Y - oMinXY.Y) / 2.0
            Dim InsertionPoint As Point3d = New Point3d(pxt, pyt, 0)
            Dim InsertSymbolwidth As Double = (oMaxXY.X - oMinXY.X)
            Dim InsertSymbolLength As Double = (oMaxXY.Y - oMinXY.Y)
            ' newBlkRefObjID was filled by the inserter; the new disc reference is reopened here
            ' in this command's transaction.
            Dim newblkref As BlockReference = CType(trans.GetObject(newBlkRefObjID, OpenMode.ForWrite), BlockReference)
            newblkref.Position = oBasePoint

            ' Extents are taken after the disc has moved to the base point, so the offsets below
            ' are measured from its new position.
            oMaxXY = newblkref.GeometryExtentsBestFit().MaxPoint
            oMinXY = newblkref.GeometryExtentsBestFit().MinPoint
            pxt = oMinXY.X + (oMaxXY.X - oMinXY.X) / 2.0
            pyt = oMinXY.Y + (oMaxXY.Y - oMinXY.Y) / 2.0
            Dim ToPoint As Point3d = New Point3d(pxt, pyt, 0)
            Dim newsymbolwidth As Double = (oMaxXY.X - oMinXY.X)
            Dim newsymbolLength As Double = (oMaxXY.Y - oMinXY.Y)
            Dim GapVal As Double = newsymbolwidth
            If DrawingSettings.DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.Metric Then
                GapVal = GapVal - 2
            Else
                GapVal = GapVal - 0.08
            End If


            ' Balloons on the new disc block are cleared only for port symbols, before the single
            ' balloon below is drawn.
            If IsPortSymbol Then
                'DeleteAllBalloons
                SymProp.DeleteAllBalloons(newBlkRefObjID)
            End If
            ' The justification names the side of the port on which the line continues, and the
            ' disc is pushed fully onto that side so its near edge touches the base point. Example
            ' for TOP: position Y 50.08 and lowest extent Y 49.58 give ogap1 0.5; moving up by 0.5
            ' puts the disc's bottom edge at 50.08.
            If TextJustification = "TOP" Then
                Dim ogap1 As Double = Math.Abs(newblkref.Position.Y - oMinXY.Y)
                Dim newpoint As New Point3d(newblkref.Position.X, newblkref.Position.Y + ogap1, newblkref.Position.Z)
                Dim matr As Matrix3d = Matrix3d.Displacement(newblkref.Position.GetVectorTo(newpoint))
                newblkref.TransformBy(matr)
            ElseIf TextJustification = "BOTTOM" Then
                Dim ogap1 As Double = Math.Abs(oMaxXY.Y - newblkref.Position.Y)
                Dim newpoint As New Point3d(newblkref.Position.X, newblkref.Position.Y - ogap1, newblkref.Position.Z)
                Dim matr As Matrix3d = Matrix3d.Displacement(newblkref.Position.GetVectorTo(newpoint))
                newblkref.TransformBy(matr)
            ElseIf TextJustification = "LEFT" Then
                ' For a horizontal line the disc is turned 90 degrees and then moved back to where
                ' it was inserted, so its position is restored whatever point RotateSymbol turns
                ' it about.
                Dim oInscPoint As Point3d
                oInscPoint = newblkref.Position
                HyDrawCAD_CommonFunction.CCommand.RotateSymbol(trans, newblkref, 90)
                newblkref.TransformBy(Matrix3d.Displacement(newblkref.Position.GetVectorTo(oInscPoint)))
                ' Extents are read again because the rotation changed them; the disc then moves
                ' left until its right edge sits on the base point.
                oMaxXY = newblkref.GeometryExtentsBestFit().MaxPoint
                oMinXY = newblkref.GeometryExtentsBestFit().MinPoint
                Dim ogap1 As Double = Math.Abs(newblkref.Position.X - oMaxXY.X)
                Dim newpoint As New Point3d(newblkref.Position.X - ogap1, newblkref.Position.Y, newblkref.Position.Z)
                Dim matr As Matrix3d = Matrix3d.Displacement(newblkref.Position.GetVectorTo(newpoint))
                newblkref.TransformBy(matr)
            ElseIf TextJustification = "RIGHT" Then
                Dim oInscPoint As Point3d
                oInscPoint = newblkref.Position
                ' RIGHT rotates the other way, by -90 degrees, restores the position, then moves
                ' the disc right until its left edge sits on the base point.
                HyDrawCAD_CommonFunction.CCommand.RotateSymbol(trans, newblkref, -90)
                newblkref.TransformBy(Matrix3d.Displacement(newblkref.Position.GetVectorTo(oInscPoint)))
                oMaxXY = newblkref.GeometryExtentsBestFit().MaxPoint
                oMinXY = newblkref.GeometryExtentsBestFit().MinPoint
                Dim ogap1 As Double = Math.Abs(oMinXY.X - newblkref.Position.X)
                Dim newpoint As New Point3d(newblkref.Position.X + ogap1, newblkref.Position.Y, newblkref.Position.Z)
                Dim matr As Matrix3d = Matrix3d.Displacement(newblkref.Position.GetVectorTo(newpoint))
                newblkref.TransformBy(matr)
            End If

            ' The balloon is drawn after all moves, so it follows the disc's final position and
            ' orientation.
            SymProp.DrawBalloon(trans, newblkref, DrawingSettings.BalloonType)
            'Set the model data
            If Not (odatatable Is Nothing) Then
                ' Model data is written only when a model code was chosen and the dialog returned
                ' at least one row.
                If oModelCode.Trim() <> "" And odatatable.Rows.Count > 0 Then
                    Dim props As HyDrawSystem.Properties = SymProp.ReadSymbolProperties(newblkref, "ModelData")
                    If Not odatatable Is Nothing Then
                        'Get the columns in the rows
                        Dim columns As DataColumnCollection = odatatable.Columns
                        ' Search for the selected model code row
                        For j As Integer = 0 To (odatatable.Rows.Count - 1)
                            ' Late-bound comparison of the cell with the chosen code; every row
                            ' with that code is copied, and a later matching row overwrites values
                            ' taken from an earlier one.
                            If odatatable.Rows(j).Item("ModelCode") = oModelCode Then
                                'Match found iterate through each column and add to properties
                                'Set the model data
                                For i As Integer = 0 To props.PropertyCount - 1
                                    ' Only properties whose InternalName matches a column name are
                                    ' filled; CStr on a DBNull cell throws InvalidCastException,
                                    ' which is swallowed, so that property keeps its earlier
                                    ' value.
                                    Try
                                        'Get the column name as detail information from odatable as datatable
                                        Dim detailinfo As String = props.Item(i).InternalName

                                        'Check if the column is present in the columns or not
                                        If columns.Contains(detailinfo) Then
                                            Dim t As Type = odatatable.Rows(j)(detailinfo).GetType()
                                            'Set the value if the detail information is found
                                            props.Item(i).Value = CStr(odatatable.Rows(j)(detailinfo))
                                        End If
                                    Catch ex As System.InvalidCastException
                                    End Try
                                Next
                            End If
                        Next
                    End If

                    ' The properties are saved back under the ModelData key before UpdateData adds
                    ' accessories, display properties and linked data for the same model code.
                    SymProp.SaveSymbolProperties(newblkref, props, "ModelData")
                    'Update The Data 
                    UpdateData(newblkref, oModelCode, DrawingSettings, CompType, "Hydraulics", ComptypeID)

                End If
            End If
            ' When automatic numbering is on in the drawing settings, the new disc is given an
            ' item ID through the objects manager.
            If DrawingSettings.AutomaticNumbering = True Then
                HyDrawCAD_ObjectsManager.HyDrawObjectsManager.AssignItemID(newblkref.ObjectId, "", "")
            End If
            ' Create a xdata info for the inserted Orifice with link to P&ID Port symbol
            ' As
            ' Header "OrificeDisk" comProperty name, value as pnidport symbol blockref id type code (1000)
            'Value as double with a value of 1(1040)
            Dim OrificeRegAppTbl As Autodesk.AutoCAD.DatabaseServices.RegAppTable

            ' Uses the acDoc field set by the command method rather than the oActiveDocument
            ' argument; the OrificeDisk application must be registered before xdata naming it can
            ' be attached, since AutoCAD refuses xdata under an unregistered application name.
            OrificeRegAppTbl = CType(acDoc.Database.RegAppTableId.GetObject(Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite), Autodesk.AutoCAD.DatabaseServices.RegAppTable)
            'Check if the OrificeDisk is already present in the table or not
            If Not OrificeRegAppTbl.Has("OrificeDisk") Then
                Dim OrificeRegAppTblrec As New Autodesk.AutoCAD.DatabaseServices.RegAppTableRecord()
                'Assign a name to the record
                OrificeRegAppTblrec.Name = "OrificeDisk"
                'Add the record to the table
                OrificeRegAppTbl.Add(OrificeRegAppTblrec)
                ' The new record joins the transaction, so it is committed or discarded together
                ' with the other changes.
                trans.AddNewlyCreatedDBObject(OrificeRegAppTblrec, True)
            End If

            ' Disc side of the cross-link: the handle value of the picked symbol followed by a
            ' real of 1.
            Dim Orificedata As New Autodesk.AutoCAD.DatabaseServices.ResultBuffer()
            'Value the record
            Orificedata.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1001, "OrificeDisk"))
            Orificedata.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1000, SymbolBlockObjID.Handle.Value))
            Orificedata.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1040, 1))
            If Not newblkref.IsWriteEnabled Then newblkref.UpgradeOpen()
            newblkref.XData = Orificedata

            ' Symbol side of the cross-link: the handle value of the new disc followed by a real
            ' of 0, so the 1040 value tells which side of the pair an entity is on.
            Orificedata = New Autodesk.AutoCAD.DatabaseServices.ResultBuffer()
            'Value the record
            Orificedata.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1001, "OrificeDisk"))
            Orificedata.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1000, newblkref.ObjectId.Handle.Value))
            Orificedata.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1040, 0))
            ' The picked symbol was opened for read at the start; it must be upgraded to write
            ' before its xdata can be replaced.
            selectedPortBlkRef.UpgradeOpen()
            selectedPortBlkRef.XData = Orificedata
            ' Only here do the disc, its properties and both xdata links become permanent.
            trans.Commit()

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ' Only AutoCAD runtime exceptions are caught here; any other exception leaves the
            ' method after the Finally block has run.
            trans.Abort()
        Finally
            ' Runs on every exit path, including the Exit Try and Exit Sub branches above;
            ' disposing a transaction that was not committed discards its changes.
            doclock.Dispose()
            trans.Dispose()
            oActiveDocument.Editor.UpdateScreen()
            HyDrawCAD_CommonFunction.MiscMethods.acedPostCommandPrompt()
        End Try

    End Sub
    ''' <summary>
    ''' Attaches the data that depends on the chosen model code to the disc. Accessories linked to
    ''' the model code are built from the component database and saved on the block, the component
    ''' type's display properties are added as stacked texts, and the data linked to the model code
    ''' is saved too. ComponentData is created here and disposed before the linked-data step;
    ''' SymProp must already exist, which InsertOrificeShape ensures.
    ''' </summary>
    Private Sub UpdateData(ByRef OrificeDisk As BlockReference, ByVal oSelectedModelCode As String, ByVal DrawingSettings As HyDrawCAD2024_Utility.Settings, ByVal ComponentType As String, ByVal SymbolType As String, ByVal oComTypeID As Integer)
        Dim accessoryOrificeDisk As HyDrawSystem.Accessory
        Dim oAccessoryModelData As HyDrawSystem.ModelData = Nothing
        Dim oAccProperty As HyDrawSystem.PropertySpec
        Dim CompData As New TalvaBex.ComponentData
        Dim modelcodeid As Integer = CompData.getModelCodeIDbyModelCode(oSelectedModelCode)
        Dim oAccessories As New HyDrawSystem.Accessories
        Dim LinkAccData As DataTable = (CompData.GetLinkAccessoryData(modelcodeid))
        Dim NoOfAccessories As Integer
        Dim accModelCode As String
        Dim iAccCounter As Integer = 0
        Dim unitType As HyDrawSystem.Utilities.EnumUnitType = DrawingSettings.DrawingUnit
        ' Columns of the link table are read by position: 0 is the accessory model code, 4 the
        ' accessory component type ID, 5 how many of that accessory to add.
        For i As Integer = 0 To LinkAccData.Rows.Count - 1
            NoOfAccessories = LinkAccData.Rows(i).Item(5)
            accModelCode = LinkAccData.Rows(i).Item(0)
            Dim comptypeName As Integer = LinkAccData.Rows(i).Item(4)
            Dim oComptypeAccData As DataTable = CompData.GetModelData(comptypeName, accModelCode, unitType, False)
            ' Each row adds NoOfAccessories identical accessories; a count of zero adds none.
            For j As Integer = 0 To NoOfAccessories - 1
                oAccessoryModelData = New HyDrawSystem.ModelData
                accessoryOrificeDisk = New HyDrawSystem.Accessory
                ' Column 0 is skipped; every other column of the first row of the accessory's
                ' model data becomes one property, whose display name, unit category and data type
                ' are looked up by the column name.
                For k As Integer = 1 To oComptypeAccData.Columns.Count - 1
                    Try
                        oAccProperty = New HyDrawSystem.PropertySpec
                        oAccProperty.InternalName = oComptypeAccData.Columns(k).ToString()
                        oAccProperty.Name = CompData.GetPropertyDisplayname(oComptypeAccData.Columns(k).ToString(), unitType)
                        oAccProperty.Value = oComptypeAccData.Rows(0).Item(k).ToString()
                        oAccProperty.InitalValue = oComptypeAccData.Rows(0).Item(k).ToString()
                        ' Example: rows with counts 2 and 1 give sort keys 0 and 1 for the first
                        ' row's copies and 1 for the second row's copy.
                        oAccProperty.SortKey = i + j
                        oAccProperty.UnitCategory = CompData.GetPropertyUnitCategoryID(oAccProperty.InternalName)
                        oAccProperty.Datatype = CompData.GetPropertyDataTypeID(oAccProperty.InternalName)
                        oAccessoryModelData.AddProperty(oAccProperty)
                    Catch ex As Exception
                    End Try
                Next
                accessoryOrificeDisk.ModelData = oAccessoryModelData
                accessoryOrificeDisk.LinkedData = SymProp.GetDataLinkedToModel(accModelCode)
                accessoryOrificeDisk.ComponentType = CompData.GetCompTypeFromCompTypeID(comptypeName)
                ' The counter runs across all rows, so the same example yields AccessoryID0,
                ' AccessoryID1 and AccessoryID2.
                accessoryOrificeDisk.NameID = "AccessoryID" & CStr(iAccCounter)
                oAccessories.Add(accessoryOrificeDisk, False)
                iAccCounter = iAccCounter + 1

            Next
        Next

        SymProp.SaveAccessories(OrificeDisk, oAccessories)

        Dim objAppData As New TalvaBex.HyDrawGenData  'Creating the symbolid and typeid for symbol
        Dim AppID As Integer = objAppData.GetApplicationID(SymbolType)
        objAppData.Dispose()
        objAppData = Nothing

        'Adding Display Properties on Symbol
        Dim DisplayProperty As DataTable = CompData.GetComponentDisplayProperties(oComTypeID)
        If Not DisplayProperty Is Nothing Then
            ' Each display text is placed a further 2.5 text heights away: with text size 2 the
            ' gap is 5, so the first three texts sit at offsets 5, 10 and 15.
            Dim oGap As Double = ((DrawingSettings.DisplayTextSize * 1.5) + DrawingSettings.DisplayTextSize)
            For m As Integer = 0 To DisplayProperty.Rows.Count - 1
                ' Column 1 of each display-property row supplies the property passed to
                ' AddDisplayProperties; the offset grows with the row index m.
                SymProp.AddDisplayProperties(OrificeDisk.ObjectId, DisplayProperty.Rows(m).Item(1).ToString(), AppID, ComponentType, DrawingSettings.DisplayTextSize, oGap * (m + 1), True, "", False, False, False, Nothing)
            Next
            SymProp.SaveDisplayProperties(OrificeDisk, SymbolType, AppID, ComponentType, 1)
        End If


        If Not CompData Is Nothing Then
            CompData.Dispose()
            CompData = Nothing
        End If

        ' Save the links to Parent Symbol
        Dim LinkedData As New HyDrawSystem.LinkedData
        ' The linked data of the chosen model code replaces the empty object created on the line
        ' above before it is saved on the disc.
        LinkedData = SymProp.GetDataLinkedToModel(oSelectedModelCode)
        SymProp.SavelinkedData(OrificeDisk, LinkedData)

    End Sub
    ''' <summary>
    ''' Tests whether a point lies along one side of a polyline: for alignment 0 or 1 only edges
    ''' parallel to the X axis are checked, for other codes only edges parallel to the Y axis. Each
    ''' edge is checked on one coordinate only, with its endpoints excluded, so an edge from (0,5)
    ''' to (10,5) accepts any point whose X lies strictly between 0 and 10, whatever its Y. No match
    ''' or an AutoCAD error gives False.
    ''' </summary>
    Private Function IsPointOnPolyline(ByVal oActiveDocument As Document, ByVal oHandle As Handle, ByVal oPt As Point3d, ByVal PortAlignment As Integer) As Boolean
        Dim trans As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction()
        Try
            Dim oObjid As ObjectId = oActiveDocument.Database.GetObjectId(False, oHandle, Nothing)
            Dim oEnvelop As Polyline = CType(trans.GetObject(oObjid, OpenMode.ForRead), Polyline)

            For i As Integer = 0 To oEnvelop.NumberOfVertices - 1
                Dim oLine As Line
                ' The last vertex pairs with vertex 0, so the closing edge is tested whether or
                ' not the polyline is flagged as closed.
                If oEnvelop.NumberOfVertices > (i + 1) Then
                    oLine = New Line(oEnvelop.GetPoint3dAt(i), oEnvelop.GetPoint3dAt(i + 1))
                Else
                    oLine = New Line(oEnvelop.GetPoint3dAt(i), oEnvelop.GetPoint3dAt(0))
                End If
                Dim vl As Vector3d = oLine.StartPoint.GetVectorTo(oLine.EndPoint)
                vl = vl.GetNormal()
                If PortAlignment = 0 Or PortAlignment = 1 Then
                    If vl.IsParallelTo(Vector3d.XAxis) Then
                        If oLine.StartPoint.X > oPt.X And oPt.X > oLine.EndPoint.X Then
                            ' Returning inside the Try still runs the Finally block, which
                            ' disposes the read-only transaction.
                            Return True
                        ElseIf oLine.StartPoint.X < oPt.X And oPt.X < oLine.EndPoint.X Then
                            Return True
                        End If
                    End If
                Else
                    If vl.IsParallelTo(Vector3d.YAxis) Then
                        If oLine.StartPoint.Y > oPt.Y And oPt.Y > oLine.EndPoint.Y Then
                            Return True
                        ElseIf oLine.StartPoint.Y < oPt.Y And oPt.Y < oLine.EndPoint.Y Then
                            Return True
                        End If
                    End If
                End If
            Next
            trans.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            trans.Abort()
        Finally
            trans.Dispose()
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Tests whether a point lies on any segment of a polyline, using the geometry library's IsOn
    ''' with its default tolerance. Arc and line segments are tested and other segment types are
    ''' skipped; the first hit ends the search. An AutoCAD error leads to the function's default
    ''' return of False.
    ''' </summary>
    Private Function IsPointOnPolyline1(ByVal oActiveDocument As Document, ByVal oHandle As Handle, ByVal oPt As Point3d) As Boolean
        Dim trans As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction()
        Try
            Dim oObjid As ObjectId = oActiveDocument.Database.GetObjectId(False, oHandle, Nothing)
            Dim oEnvelop As Polyline = CType(trans.GetObject(oObjid, OpenMode.ForRead), Polyline)
            Dim oFlag As Boolean = False
            Dim oCurve As Curve3d
            For i As Integer = 0 To oEnvelop.NumberOfVertices - 1

                oCurve = Nothing
                Dim segType As SegmentType = oEnvelop.GetSegmentType(i)
                Select Case segType
                    Case SegmentType.Arc
                        oCurve = oEnvelop.GetArcSegmentAt(i)
                    Case SegmentType.Line
                        oCurve = oEnvelop.GetLineSegmentAt(i)

                End Select

                If Not oCurve Is Nothing Then
                    oFlag = oCurve.IsOn(oPt)
                    If oFlag = True Then
                        Exit For
                    End If

                End If

            Next
            Return oFlag
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            trans.Abort()
        Finally
            trans.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Distance from the centre of a symbol's extents to a port position along one axis: Y for
    ''' alignment 0 or 1, X for 2 or 4, and 0 for any other value. PortAlignment is a string
    ''' compared with numbers, so "2" matches 2. Example: centre (10,20), port (10,17) and alignment
    ''' "0" give 3.
    ''' </summary>
    Private Function GetoPortPoinToEnvDist(ByVal PortSymbol As BlockReference, ByVal PortPosition As Point3d, ByVal PortAlignment As String) As Double
        Dim oMaxXY As Point3d, oMinXY As Point3d, ogap As Double
        oMaxXY = PortSymbol.GeometryExtentsBestFit().MaxPoint
        oMinXY = PortSymbol.GeometryExtentsBestFit().MinPoint
        Dim pxt As Double, pyt As Double
        pxt = oMinXY.X + (oMaxXY.X - oMinXY.X) / 2.0
        pyt = oMinXY.Y + (oMaxXY.Y - oMinXY.Y) / 2.0
        Dim AttTextPosition As Point3d = New Point3d(pxt, pyt, 0)
        If PortAlignment = 0 Then
            ogap = Math.Abs(AttTextPosition.Y - PortPosition.Y)
        ElseIf PortAlignment = 1 Then
            ogap = Math.Abs(PortPosition.Y - AttTextPosition.Y)
        ElseIf PortAlignment = 2 Then
            ogap = Math.Abs(AttTextPosition.X - PortPosition.X)
        ElseIf PortAlignment = 4 Then
            ogap = Math.Abs(PortPosition.X - AttTextPosition.X)
        End If
        Return ogap
    End Function
    ''' <summary>
    ''' Snaps a port symbol onto a side of an envelope polyline and records the attachment. The
    ''' alignment code picks side and rotation: 0 TOP with none, 1 BOTTOM with 180, 2 LEFT with 90,
    ''' 4 RIGHT with -90. The centre of the symbol's extents is moved onto the envelope edge found
    ''' by GetEnvelopeLineAllignmentPoint, the symbol is rotated, its attributes restacked, and
    ''' EnvelopeData xdata is written so later code can find the envelope and alignment. PortSymbol
    ''' must already be open for write.
    ''' </summary>
    Private Shared Sub AlignPortWithEnvelope(ByVal oActiveDocument As Document, ByVal SelectedLineHandle As Handle, ByVal PortSymbol As BlockReference, ByVal PortAlignmentWithEnvelope As Integer)
        Dim Rotation As Integer = 0
        Dim oTrans As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction
        Try
            Dim oEnvelope As Polyline
            Dim EnvelopeObjectId As Autodesk.AutoCAD.DatabaseServices.ObjectId = oActiveDocument.Database.GetObjectId(False, New Autodesk.AutoCAD.DatabaseServices.Handle(SelectedLineHandle.Value), Nothing)
            oEnvelope = CType(oTrans.GetObject(EnvelopeObjectId, OpenMode.ForRead), Polyline)
            Dim oEnvelopeAlignPoint As Double = GetEnvelopeLineAllignmentPoint(oActiveDocument, oEnvelope, PortAlignmentWithEnvelope)
            Dim oNewPortPosition As Point3d = PortSymbol.Position
            Dim oTextjustification As String
            ' Codes 0 and 1 change only Y and codes 2 and 4 change only X; an unlisted code keeps
            ' the current position and leaves the justification unset.
            Select Case PortAlignmentWithEnvelope
                Case 0
                    oTextjustification = "TOP"
                    oNewPortPosition = New Point3d(PortSymbol.Position.X, oEnvelopeAlignPoint, 0)
                Case 1
                    Rotation = 180
                    oTextjustification = "BOTTOM"
                    oNewPortPosition = New Point3d(PortSymbol.Position.X, oEnvelopeAlignPoint, 0)
                Case 2
                    Rotation = 90
                    oTextjustification = "LEFT"
                    oNewPortPosition = New Point3d(oEnvelopeAlignPoint, PortSymbol.Position.Y, 0)
                Case 4
                    Rotation = -90
                    oTextjustification = "RIGHT"
                    oNewPortPosition = New Point3d(oEnvelopeAlignPoint, PortSymbol.Position.Y, 0)
            End Select

            Dim MyCCmd As New HyDrawCAD_CommonFunction.CCommand(oActiveDocument)

            Dim oMaxXY As Point3d, oMinXY As Point3d
            ' Find the extents of the Port symbol
            oMaxXY = PortSymbol.GeometryExtentsBestFit().MaxPoint
            oMinXY = PortSymbol.GeometryExtentsBestFit().MinPoint
            Dim pxt As Double, pyt As Double
            pxt = oMinXY.X + (oMaxXY.X - oMinXY.X) / 2.0
            pyt = oMinXY.Y + (oMaxXY.Y - oMinXY.Y) / 2.0
            Dim AttTextPosition As Point3d = New Point3d(pxt, pyt, 0)
            ' Moves the symbol so that the centre of its current extents, not its insertion point,
            ' lands on the target point.
            PortSymbol.TransformBy(Matrix3d.Displacement(AttTextPosition.GetVectorTo(oNewPortPosition)))

            Dim acBlkTbl As BlockTable
            Dim acBlkTblRec As BlockTableRecord

            acBlkTbl = oTrans.GetObject(oActiveDocument.Database.BlockTableId, OpenMode.ForWrite)
            acBlkTblRec = oTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), _
                                                  OpenMode.ForWrite)
            ' Extents are read again only after a real rotation; both branches call RotateSymbol,
            ' the second with an angle of 0.
            If Not Rotation.Equals(0) Then
                HyDrawCAD_CommonFunction.CCommand.RotateSymbol(oTrans, PortSymbol, Rotation)
                oMaxXY = PortSymbol.GeometryExtentsBestFit().MaxPoint
                oMinXY = PortSymbol.GeometryExtentsBestFit().MinPoint
            Else
                HyDrawCAD_CommonFunction.CCommand.RotateSymbol(oTrans, PortSymbol, Rotation)
            End If

            MyCCmd = Nothing

            ' The attribute texts are stacked outside the symbol on the side named by the
            ' justification.
            setAttibuteAlignment(oTrans, PortSymbol, oTextjustification)

            ' Set Xdata to keep track of which envelope and alignment of port symbol
            Dim IsAttachedtoEnvelop As Boolean = True
            Dim oResultBuffer As ResultBuffer
            oResultBuffer = New ResultBuffer
            ' EnvelopeData layout: envelope handle value (1000), alignment code (1040), attached
            ' flag (1041), rotation (1042); GetPortAlignment and GetEnvelopeHandle read the first
            ' two back.
            oResultBuffer.Add(New TypedValue(1001, "EnvelopeData"))
            oResultBuffer.Add(New TypedValue(1000, SelectedLineHandle.Value.ToString()))
            oResultBuffer.Add(New TypedValue(1040, PortAlignmentWithEnvelope))
            oResultBuffer.Add(New TypedValue(1041, If(IsAttachedtoEnvelop, 1.0, 0.0)))
            oResultBuffer.Add(New TypedValue(1042, Rotation))

            Dim rt As RegAppTable = oActiveDocument.Database.RegAppTableId.GetObject(OpenMode.ForWrite)
            ' The application name is taken from the first buffer entry and registered when
            ' missing, since AutoCAD refuses xdata under an unregistered application name.
            If rt.Has(oResultBuffer.AsArray()(0).Value) = False Then
                Dim rtr As New RegAppTableRecord
                rtr.Name = oResultBuffer.AsArray()(0).Value
                rt.Add(rtr)
                oTrans.AddNewlyCreatedDBObject(rtr, True)
            End If

            PortSymbol.XData = oResultBuffer

            ' Flags the envelope's graphics as modified so that it is redrawn after the commit.
            oEnvelope.UpgradeOpen()
            oEnvelope.RecordGraphicsModified(True)
            oEnvelope.DowngradeOpen()
            oTrans.Commit()
        Catch ex As Exception
            'Error occured during radding the xdata on the symbol
            oTrans.Abort()
        Finally
            oTrans.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Returns the coordinate of the first envelope edge that matches the alignment code, walking
    ''' edges in vertex order with the closing edge last. Edges within 0.1 of horizontal match 0
    ''' when they run left to right and 1 when right to left, returning Y; edges within 0.1 of
    ''' vertical match 2 when running upward and 4 downward, returning X. Example: vertices (0,0),
    ''' (10,0), (10,5), (0,5) give 0 for code 0, 5 for code 1, 10 for code 2 and 0 for code 4. No
    ''' match gives 0.
    ''' </summary>
    Private Shared Function GetEnvelopeLineAllignmentPoint(ByVal oActiveDocument As Document, ByVal EnvelopeLine As Polyline, ByVal TextAlignment As Integer) As Double
        Dim oTrans As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction
        Try
            Dim oLine As Line
            For j As Integer = 0 To EnvelopeLine.NumberOfVertices - 1
                If EnvelopeLine.NumberOfVertices > (j + 1) Then
                    oLine = New Line(EnvelopeLine.GetPoint3dAt(j), EnvelopeLine.GetPoint3dAt(j + 1))
                Else
                    oLine = New Line(EnvelopeLine.GetPoint3dAt(j), EnvelopeLine.GetPoint3dAt(0))
                End If
                If Abs(oLine.StartPoint.Y - oLine.EndPoint.Y) <= 0.1 Then
                    If oLine.StartPoint.X < oLine.EndPoint.X Then
                        If TextAlignment = 0 Then
                            Return oLine.StartPoint.Y
                        End If
                    ElseIf oLine.StartPoint.X > oLine.EndPoint.X Then
                        If TextAlignment = 1 Then
                            Return oLine.StartPoint.Y
                        End If
                    End If

                ElseIf Abs(oLine.StartPoint.X - oLine.EndPoint.X) <= 0.1 Then
                    If oLine.StartPoint.Y < oLine.EndPoint.Y Then
                        If TextAlignment = 2 Then
                            Return oLine.StartPoint.X
                        End If
                    ElseIf oLine.StartPoint.Y > oLine.EndPoint.Y Then
                        If TextAlignment = 4 Then
                            Return oLine.StartPoint.X
                        End If
                    End If
                End If
            Next
            oTrans.Commit()
        Catch ex As Exception
            oTrans.Abort()
        Finally
            oTrans.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Restacks a block's visible attributes outside its extents on one side. Each attribute's box
    ''' is its text extents, or for blank text a box six heights wide and one high at its position;
    ''' half the text height is the spacing. TOP and BOTTOM stack texts away from the symbol, each
    ''' further out by its height plus the spacing; LEFT and RIGHT place every text just beyond the
    ''' side edge and keep its Y. An error on one attribute is swallowed so the rest are still
    ''' placed.
    ''' </summary>
    Private Shared Sub setAttibuteAlignment(ByVal acTrans As Transaction, ByVal PortSymbol As BlockReference, ByVal Alignment As String)
        Dim oMaxXY As Point3d, oMinXY As Point3d
        ' Find the extents of the Port symbol
        oMaxXY = PortSymbol.GeometryExtentsBestFit().MaxPoint
        oMinXY = PortSymbol.GeometryExtentsBestFit().MinPoint
        Dim nxtPoint As Point3d
        Dim currPoint As Point3d
        Dim attcol As Collection = New Collection
        Dim attcollection As AttributeCollection = PortSymbol.AttributeCollection
        Dim currGap As Double = 0.0
        Dim maxWidth As Double = 0
        For Each id As ObjectId In attcollection
            Dim attref As AttributeReference
            attref = CType(acTrans.GetObject(id, OpenMode.ForWrite), AttributeReference)
            ' if the attribute is not invisible
            Try
                If attref.Invisible = False Then
                    Dim ext As Extents3d
                    If attref.TextString.Trim <> String.Empty Then
                        ext = attref.GeometricExtents
                    Else
                        ext = New Extents3d(attref.Position, New Point3d(attref.Position.X + attref.Height * 6, attref.Position.Y + attref.Height, 0))
                    End If
                    Dim ogap As Double = attref.Height / 2
                    Select Case Alignment.ToUpperInvariant
                        Case "TOP"

                            currPoint = ext.MinPoint
                            ' Example: symbol top at Y 10 and text height 2: the first text's
                            ' bottom goes to 11, currGap becomes 3, and the next text's bottom
                            ' goes to 14.
                            nxtPoint = New Point3d(currPoint.X, oMaxXY.Y + ogap + currGap, 0)
                            Try
                                ' Moving the AlignmentPoint is tried first; if that throws,
                                ' Position is moved by the same vector instead.
                                attref.AlignmentPoint = attref.AlignmentPoint.TransformBy(Autodesk.AutoCAD.Geometry.Matrix3d.Displacement(currPoint.GetVectorTo(nxtPoint)))
                            Catch
                                attref.Position = attref.Position.TransformBy(Autodesk.AutoCAD.Geometry.Matrix3d.Displacement(currPoint.GetVectorTo(nxtPoint)))
                            End Try
                            currGap = currGap + attref.Height + ogap

                        Case "BOTTOM"
                            currPoint = ext.MaxPoint
                            ' BOTTOM mirrors TOP: each text's top edge goes below the symbol's
                            ' lowest point, and each next text lower by its height plus the
                            ' spacing.
                            nxtPoint = New Point3d(currPoint.X, oMinXY.Y - ogap - currGap, 0)
                            Try
                                attref.AlignmentPoint = attref.AlignmentPoint.TransformBy(Autodesk.AutoCAD.Geometry.Matrix3d.Displacement(currPoint.GetVectorTo(nxtPoint)))
                            Catch
                                attref.Position = attref.Position.TransformBy(Autodesk.AutoCAD.Geometry.Matrix3d.Displacement(currPoint.GetVectorTo(nxtPoint)))
                            End Try
                            currGap = currGap + attref.Height + ogap

                        Case "LEFT"
                            Dim gap1 As Double = 0
                            ' A blank attribute's right edge is pushed out by two extra heights,
                            ' so blank texts end up further left than filled ones.
                            If attref.TextString.Trim = String.Empty Then
                                gap1 = attref.Height * 2
                            End If
                            currPoint = New Point3d(ext.MaxPoint.X + gap1, ext.MaxPoint.Y, 0)
                            ' LEFT does not add to currGap, so all texts share the same right-edge
                            ' X and keep their own Y.
                            nxtPoint = New Point3d(oMinXY.X - ogap, currPoint.Y, 0)
                            Try
                                attref.AlignmentPoint = attref.AlignmentPoint.TransformBy(Autodesk.AutoCAD.Geometry.Matrix3d.Displacement(currPoint.GetVectorTo(nxtPoint)))
                            Catch
                                attref.Position = attref.Position.TransformBy(Autodesk.AutoCAD.Geometry.Matrix3d.Displacement(currPoint.GetVectorTo(nxtPoint)))
                            End Try
                        Case "RIGHT"
                            currPoint = ext.MinPoint
                            nxtPoint = New Point3d(oMaxXY.X + ogap, currPoint.Y, 0)
                            Try
                                attref.AlignmentPoint = attref.AlignmentPoint.TransformBy(Autodesk.AutoCAD.Geometry.Matrix3d.Displacement(currPoint.GetVectorTo(nxtPoint)))
                            Catch
                                attref.Position = attref.Position.TransformBy(Autodesk.AutoCAD.Geometry.Matrix3d.Displacement(currPoint.GetVectorTo(nxtPoint)))
                            End Try
                    End Select
                End If
            Catch
            End Try
            ' Each attribute is open for write only while it is moved and is downgraded before the
            ' next one is opened.
            attref.DowngradeOpen()
        Next

    End Sub
    ''' <summary>
    ''' Tells whether another port on the same envelope lies between a port and a point. The
    ''' envelope handle in oPort's EnvelopeData is compared with that of each port returned by
    ''' SelectAllPorts; for every other port with the same handle, a rectangle is built from its
    ''' extents and the segment from oPort's position to checkingPt is intersected with it. Any
    ''' crossing returns True. A port without EnvelopeData gives False.
    ''' </summary>
    Private Function IsPortPresentonSelectedSide(ByVal oActiveDocument As Document, ByVal checkingPt As Point3d, ByVal Direction As String, ByVal oPort As BlockReference) As Boolean
        Dim SymbolIDColl As ObjectIdCollection = HyDrawCAD_CommonFunction.CCommand.SelectAllPorts(oActiveDocument)
        Dim line As New Line(oPort.Position, checkingPt)
        Dim blkRef As BlockReference
        Dim checkPoints As New Point3dCollection
        Dim nullptr As IntPtr
        Dim oResultBuffer As ResultBuffer = oPort.GetXDataForApplication("EnvelopeData")

        If (oResultBuffer Is Nothing) = True Then
            Return False
        Else
            Dim resultBufferEnumerator As ResultBufferEnumerator = oResultBuffer.GetEnumerator
            Dim oEnvelopeData As String, oEnvelopeData1 As String
            While resultBufferEnumerator.MoveNext
                Dim current As TypedValue = resultBufferEnumerator.Current
                Try
                    ' The last string entry, the envelope handle written by AlignPortWithEnvelope,
                    ' is the one kept.
                    If (current.TypeCode = 1000) Then
                        oEnvelopeData = current.Value.ToString()
                    End If
                Catch exception As Exception
                End Try
            End While
            Dim trans As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction
            Dim doclock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = oActiveDocument.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.ProtectedAutoWrite, "ChkEnvelop", "ChkEnvelop", False)
            Dim oPline As New Polyline
            Try
                For Each SymbolObjectID As ObjectId In SymbolIDColl
                    blkRef = CType(trans.GetObject(SymbolObjectID, OpenMode.ForRead), BlockReference)
                    oResultBuffer = blkRef.GetXDataForApplication("EnvelopeData")
                    If (oResultBuffer Is Nothing) = True Then
                        ' A port without EnvelopeData is skipped and the scan goes on with the
                        ' next port in the collection.
                        Continue For
                    Else
                        Dim portBufferEnumerator As ResultBufferEnumerator = oResultBuffer.GetEnumerator
                        While portBufferEnumerator.MoveNext
                            Dim current As TypedValue = portBufferEnumerator.Current
                            Try
                                If (current.TypeCode = 1000) Then
                                    oEnvelopeData1 = current.Value.ToString()
                                End If
                            Catch exception As Exception
                            End Try
                        End While
                        If oPort.Handle <> blkRef.Handle And oEnvelopeData = oEnvelopeData1 Then
                            checkPoints = New Point3dCollection
                            ' minPoint holds the extents' MaxPoint and maxPoint the MinPoint; the
                            ' five vertices still trace the rectangle and end on the starting
                            ' corner.
                            Dim minPoint As Point3d = blkRef.GeometryExtentsBestFit().MaxPoint
                            Dim maxPoint As Point3d = blkRef.GeometryExtentsBestFit().MinPoint
                            oPline = New Polyline
                            oPline.AddVertexAt(0, New Point2d(maxPoint.X, maxPoint.Y), 0, 0, 0)
                            oPline.AddVertexAt(1, New Point2d(minPoint.X, maxPoint.Y), 0, 0, 0)
                            oPline.AddVertexAt(2, New Point2d(minPoint.X, minPoint.Y), 0, 0, 0)
                            oPline.AddVertexAt(3, New Point2d(maxPoint.X, minPoint.Y), 0, 0, 0)
                            oPline.AddVertexAt(4, New Point2d(maxPoint.X, maxPoint.Y), 0, 0, 0)
                            ' OnBothOperands keeps only points lying both on the segment and on
                            ' the rectangle's edges.
                            line.IntersectWith(oPline, Intersect.OnBothOperands, checkPoints, nullptr, nullptr)
                            ' Returning here still runs the Finally block, which releases the lock
                            ' and the transaction.
                            If checkPoints.Count > 0 Then Return True
                        End If

                    End If
                Next
                trans.Commit()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                trans.Abort()
            Finally
                doclock.Dispose()
                trans.Dispose()
                oActiveDocument.Editor.UpdateScreen()
            End Try
            Return False
        End If
    End Function
    ''' <summary>
    ''' Applies the settings of the connection type whose internal name is Pilot, compared
    ''' case-insensitively, to a polyline and returns that type's internal name, display name and
    ''' localized application name. ApplicationID 2 and 3 map to pneumatic and electrical, 1 and any
    ''' other value to hydraulic. Only the first matching type is used; with no match nothing
    ''' changes.
    ''' </summary>
    Private Sub SetLineProperties(ByRef oNewPolyLine As Polyline, ByRef ConApplication As String, ByRef ConnectioType As String, ByRef ConnInternalName As String)
        Dim oDbConfig As New HyDrawCAD2024_Utility.ConnectionConfig
        Dim oOptions As HyDrawCAD2024_Utility.ConnectionConfig.Connections = oDbConfig.ConnectionLines
        oDbConfig = Nothing
        For i As Integer = 0 To oOptions.ConnectionTypes.Length - 1
            'Set the name of the application in Connection Polyline xdata
            If oOptions.ConnectionTypes(i).InternalName.ToLowerInvariant = "Pilot".ToLowerInvariant Then
                ConnInternalName = oOptions.ConnectionTypes(i).InternalName
                ConnectioType = oOptions.ConnectionTypes(i).ConnectionTypeName
                Select Case oOptions.ConnectionTypes(i).ApplicationID
                    Case 1
                        ConApplication = oResManager.GetString("Hydraulic")
                    Case 2
                        ConApplication = oResManager.GetString("Pneumatic")
                    Case 3
                        ConApplication = oResManager.GetString("Electrical")
                    Case Else
                        ConApplication = oResManager.GetString("Hydraulic")
                End Select
                ' Layer and linetype are assigned in their own Try blocks, so a failure there
                ' keeps the polyline's current value and the remaining settings still apply.
                Try
                    oNewPolyLine.Layer = oOptions.ConnectionTypes(i).Layer
                Catch
                End Try
                Try
                    oNewPolyLine.Linetype = oOptions.ConnectionTypes(i).LinePattern
                Catch
                End Try
                Dim acColor As Color
                ' BYLAYER is matched case-insensitively here and takes the current entity color
                ' (Cecolor) of the acDoc field's drawing; any other value is used as a color
                ' index.
                If oOptions.ConnectionTypes(i).ConnectionLineColor.ToUpperInvariant = "BYLAYER" Then
                    acColor = acDoc.Database.Cecolor
                Else
                    acColor = Color.FromColorIndex(ColorMethod.ByAci, oOptions.ConnectionTypes(i).LineColor)
                End If
                oNewPolyLine.Color = acColor
                ' Line weight BYLAYER is matched case-sensitively; any other text must convert to
                ' an integer line weight value.
                If oOptions.ConnectionTypes(i).LineWeight = "BYLAYER" Then
                    oNewPolyLine.LineWeight = LineWeight.ByLayer
                Else
                    oNewPolyLine.LineWeight = CInt(oOptions.ConnectionTypes(i).LineWeight)
                End If
                oNewPolyLine.LinetypeScale = CDbl(oOptions.ConnectionTypes(i).LineTypeScale)
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Marks a polyline as a connection by attaching xdata under VESTHyDraw: an XML document with
    ''' root HyDrawConnection holding AppVersion R1 and an empty DisplayText element, stored as
    ''' UTF-8 bytes in one binary (1004) entry. The application is first registered in the given
    ''' transaction; AutoCAD errors are swallowed.
    ''' </summary>
    Friend Sub AddXdataToConnection(ByVal acDocument As Document, ByVal acTrans As Transaction, ByVal acPLine As Polyline)
        Dim acAppName As String = "VESTHyDraw"
        Dim acXDataStartName As String = "HyDrawConnection"
        Dim acXDataDisplayText As String = "DisplayText"
        Try
            Dim oRegAppTable As RegAppTable = CType(acTrans.GetObject(acDocument.Database.RegAppTableId, OpenMode.ForWrite), RegAppTable)
            If Not oRegAppTable.Has(acAppName) Then
                Dim acRegAppTblRec As New RegAppTableRecord
                acRegAppTblRec.Name = acAppName
                oRegAppTable.Add(acRegAppTblRec)
                acTrans.AddNewlyCreatedDBObject(acRegAppTblRec, True)
            End If

            Dim acXdocument As XDocument = New XDocument()
            Dim el As XElement = New XElement(acXDataStartName)
            Dim eltemp As XElement = New XElement("AppVersion", "R1")
            el.Add(eltemp)
            eltemp = Nothing
            eltemp = New XElement(acXDataDisplayText)
            el.Add(eltemp)
            eltemp = Nothing
            acXdocument.Add(el)
            ' XDocument.ToString yields the indented XML text without an XML declaration.
            Dim strOutPut As String = acXdocument.ToString()
            Dim acResBuf As ResultBuffer = New ResultBuffer
            acResBuf.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1001, acAppName))            'App name
            Dim utf8 As UTF8Encoding = New UTF8Encoding()
            acResBuf.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1004, utf8.GetBytes(strOutPut))) 'XDocument
            acPLine.XData = acResBuf
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try
    End Sub
    ''' <summary>
    ''' Collects the drawing positions of all PORT sub-blocks in the block's definition, in
    ''' definition order; each position is transformed by the reference's BlockTransform, so
    ''' insertion point, rotation and scale are applied.
    ''' </summary>
    Private Function GetPortName(ByVal acTrans As Transaction, ByVal blkRef As BlockReference) As Point3dCollection
        Dim portNameCollection As New Point3dCollection

        Dim blkTblRec As BlockTableRecord = CType(acTrans.GetObject(blkRef.BlockTableRecord, OpenMode.ForRead), BlockTableRecord)
        Dim maxwidth As Double = 0
        Dim selectedportBlkRef As BlockReference = Nothing
        Dim portfound As Boolean = False
        For Each objID As ObjectId In blkTblRec
            Dim daBlkTableRecObj As DBObject = acTrans.GetObject(objID, OpenMode.ForRead)
            If TypeOf daBlkTableRecObj Is BlockReference Then
                selectedportBlkRef = CType(daBlkTableRecObj, BlockReference)
                If selectedportBlkRef.Name.ToUpperInvariant = SymbolPortBlockName Then
                    portfound = True
                    'Adding points to symbol symbol port points is to get the max width for placing text

                    Dim positionpoint As Point3d = selectedportBlkRef.Position.TransformBy(blkRef.BlockTransform)
                    'When symmbol port is a block and if it is inside an orifice disk which itself is another block then the text should be displayed considering the port block aligment and scaling factor.
                    portNameCollection.Add(positionpoint)

                    Dim oExtents As Autodesk.AutoCAD.DatabaseServices.Extents3d = selectedportBlkRef.GeometryExtentsBestFit()

                    Dim newWidth As Double = ((oExtents.MaxPoint.X - oExtents.MinPoint.X) * blkRef.ScaleFactors(0))

                    If maxwidth < newWidth Then maxwidth = newWidth * 1.1
                End If
            End If
            daBlkTableRecObj.Dispose()
        Next


        Return portNameCollection

    End Function
    ''' <summary>
    ''' Picks one port position for an alignment code. No ports give the default Point3d, the
    ''' origin; a single port is returned directly; otherwise only the first two are compared: 0
    ''' prefers the lower Y, 1 the higher Y, 2 the larger X, 4 the smaller X, with a fallback to the
    ''' other point when the preferred one is the origin. Example: ports (5,2) and (5,8) with "1"
    ''' return (5,8). An unlisted code gives the origin.
    ''' </summary>
    Private Function GetSymbolPortPoints(ByVal acTrans As Transaction, ByVal blkRef As BlockReference, ByVal Alignment As String) As Point3d
        Dim portNameCollection As New Point3dCollection
        portNameCollection = GetPortName(acTrans, blkRef)
        If portNameCollection.Count = 0 Then
            Return Nothing
        End If
        If portNameCollection.Count = 1 Then
            Return portNameCollection.Item(0)
        Else

            Select Case Alignment

                Case 0
                    If portNameCollection.Item(0).Y < portNameCollection.Item(1).Y Then
                        If Not portNameCollection.Item(0).IsEqualTo(Point3d.Origin) Then
                            Return portNameCollection.Item(0)
                        Else
                            Return portNameCollection.Item(1)
                        End If
                    Else
                        If Not portNameCollection.Item(1).IsEqualTo(Point3d.Origin) Then
                            Return portNameCollection.Item(1)
                        Else
                            Return portNameCollection.Item(0)
                        End If
                    End If
                Case 1
                    If portNameCollection.Item(0).Y > portNameCollection.Item(1).Y Then
                        If Not portNameCollection.Item(0).IsEqualTo(Point3d.Origin) Then
                            Return portNameCollection.Item(0)
                        Else
                            Return portNameCollection.Item(1)
                        End If
                    Else
                        If Not portNameCollection.Item(1).IsEqualTo(Point3d.Origin) Then
                            Return portNameCollection.Item(1)
                        Else
                            Return portNameCollection.Item(0)
                        End If
                    End If

                Case 2
                    If portNameCollection.Item(0).X > portNameCollection.Item(1).X Then
                        If Not portNameCollection.Item(0).IsEqualTo(Point3d.Origin) Then
                            Return portNameCollection.Item(0)
                        Else
                            Return portNameCollection.Item(1)
                        End If
                    Else
                        If Not portNameCollection.Item(1).IsEqualTo(Point3d.Origin) Then
                            Return portNameCollection.Item(1)
                        Else
                            Return portNameCollection.Item(0)
                        End If
                    End If

                Case 4
                    If portNameCollection.Item(0).X < portNameCollection.Item(1).X Then
                        If Not portNameCollection.Item(0).IsEqualTo(Point3d.Origin) Then
                            Return portNameCollection.Item(0)
                        Else
                            Return portNameCollection.Item(1)
                        End If
                    Else
                        If Not portNameCollection.Item(1).IsEqualTo(Point3d.Origin) Then
                            Return portNameCollection.Item(1)
                        Else
                            Return portNameCollection.Item(0)
                        End If
                    End If
            End Select
        End If
    End Function
    ''' <summary>
    ''' Finds the connection polyline attached to a given port of blkRef and the direction it leaves
    ''' the port; the first connection in the list whose start or end matches wins. The port-side
    ''' end point is compared with the third vertex from that end using exact equality: same X and
    ''' higher Y is TOP, lower BOTTOM; same Y and larger X is RIGHT, smaller LEFT; otherwise
    ''' Alignment is unchanged. Returns ObjectId.Null when nothing is attached.
    ''' </summary>
    Private Function GetConnectedLine(ByVal acTrans As Transaction, ByVal aDoc As Document, ByVal oConnectedPortObjID As ObjectId, ByVal blkRef As BlockReference, ByRef Alignment As String) As ObjectId
        Dim oObjCollection As New ObjectIdCollection
        Dim IsStartconnected As Boolean = False
        Dim CPOConnectionId As ObjectId
        Dim oConnections As New HyDrawCAD_Connections.Connections(aDoc)
        oConnections.ReadConnections()
        For Each oConnection As HyDrawCAD_Connections.Connection In oConnections.Connections.Values
            If oConnection.isStartContsToSymbol Then
                If blkRef.ObjectId = oConnection.StartConnectedToSymbolID Then
                    If oConnectedPortObjID = oConnection.StartConnectedToPortID Then
                        CPOConnectionId = oConnection.ObjectId
                        IsStartconnected = True
                        Exit For
                    End If
                End If
            End If
            If oConnection.isEndContsToSymbol Then
                If blkRef.ObjectId = oConnection.EndConnectedToSymbolID Then
                    If oConnectedPortObjID = oConnection.EndConnectedToPortID Then
                        CPOConnectionId = oConnection.ObjectId
                        IsStartconnected = False
                        Exit For
                    End If
                End If
            End If
        Next
        oConnections = Nothing

        If Not CPOConnectionId.IsNull Then
            Dim oPoly As Polyline = CType(acTrans.GetObject(CPOConnectionId, OpenMode.ForRead), Polyline)
            Dim actuallinestartPoint As Point3d
            Dim secondPoint As Point3d
            If IsStartconnected Then
                actuallinestartPoint = oPoly.StartPoint
                ' Vertex index 2 is the third vertex, so the polyline must have at least three
                ' vertices or GetPoint3dAt throws.
                secondPoint = oPoly.GetPoint3dAt(2)
            Else
                actuallinestartPoint = oPoly.EndPoint
                secondPoint = oPoly.GetPoint3dAt(oPoly.NumberOfVertices - 3)
            End If
            If actuallinestartPoint.X = secondPoint.X Then
                If actuallinestartPoint.Y < secondPoint.Y Then
                    Alignment = "TOP"
                Else
                    Alignment = "BOTTOM"
                End If
            End If
            If actuallinestartPoint.Y = secondPoint.Y Then
                If actuallinestartPoint.X < secondPoint.X Then
                    Alignment = "RIGHT"
                Else
                    Alignment = "LEFT"
                End If
            End If
            Return oPoly.ObjectId
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Returns the base point for a disc on the line attached to the symbol's base port and sets
    ''' Alignment to the direction the line leaves the port. GetPortPosition supplies the connection
    ''' polyline and which end touches the port; that end point is compared with the third vertex
    ''' from the same end: X within 0.1 means vertical, TOP when the line goes up, otherwise BOTTOM;
    ''' anything else is treated as horizontal, RIGHT or LEFT. The end point is shifted by
    ''' ToleranceDistance in that direction. No connected base port gives the origin.
    ''' </summary>
    Public Function GetConnectedLineWithAllignment(ByVal acTrans As Transaction, ByVal aDoc As Document, _
                    ByVal blkRef As BlockReference, ByVal ToleranceDistance As Double, _
                    ByRef Alignment As String, ByVal IsPortSymbol As Boolean) As Point3d

        Dim oConnPortObjID As ObjectId
        Dim IsBasePortPresent As Boolean = False
        Dim mstartPoint As Point3d
        Dim PortCollection As Dictionary(Of ObjectId, Point3d) = New Dictionary(Of ObjectId, Point3d)()
        Dim IsStartPoint As Boolean
        If Not GetPortPosition(acTrans, blkRef, oConnPortObjID, IsPortSymbol, IsBasePortPresent, PortCollection, IsStartPoint) Then
            Return Point3d.Origin
        End If
        If Not oConnPortObjID.IsNull Then
            Dim oPoly As Polyline = CType(acTrans.GetObject(oConnPortObjID, OpenMode.ForRead), Polyline)
            Dim actuallinestartPoint As Point3d
            Dim secondPoint As Point3d
            If IsStartPoint Then
                actuallinestartPoint = oPoly.StartPoint
                secondPoint = oPoly.GetPoint3dAt(2)
            Else
                actuallinestartPoint = oPoly.EndPoint
                secondPoint = oPoly.GetPoint3dAt(oPoly.NumberOfVertices - 3)
            End If
            ' Example: end point (100,50), third vertex (100,80), tolerance 0.08: the X values are
            ' equal and the line goes up, so the result is TOP at (100,50.08).
            If Abs(actuallinestartPoint.X - secondPoint.X) < 0.1 Then
                If actuallinestartPoint.Y < secondPoint.Y Then
                    Alignment = "TOP"
                    mstartPoint = New Point3d(actuallinestartPoint.X, actuallinestartPoint.Y + ToleranceDistance, actuallinestartPoint.Z)

                Else
                    Alignment = "BOTTOM"
                    mstartPoint = New Point3d(actuallinestartPoint.X, actuallinestartPoint.Y - ToleranceDistance, actuallinestartPoint.Z)
                End If
            Else
                ' Any run not within 0.1 of vertical, including a sloped one, is classified here
                ' by the X comparison alone.
                If actuallinestartPoint.X < secondPoint.X Then
                    Alignment = "RIGHT"
                    mstartPoint = New Point3d(actuallinestartPoint.X + ToleranceDistance, actuallinestartPoint.Y, actuallinestartPoint.Z)
                Else
                    Alignment = "LEFT"
                    mstartPoint = New Point3d(actuallinestartPoint.X - ToleranceDistance, actuallinestartPoint.Y, actuallinestartPoint.Z)
                End If
            End If
            Return mstartPoint
        Else
            Return Nothing
        End If

    End Function
    ''' <summary>
    ''' Returns the first real (1040) entry of the port's EnvelopeData as text, which
    ''' AlignPortWithEnvelope wrote as the alignment code, or an empty string when there is none.
    ''' </summary>
    Private Function GetPortAlignment(ByVal PortSymbol As BlockReference) As String
        Dim oResultBuffer As ResultBuffer = PortSymbol.GetXDataForApplication("EnvelopeData")
        If Not oResultBuffer Is Nothing Then
            Dim resultBufferEnumerator As ResultBufferEnumerator = oResultBuffer.GetEnumerator
            While resultBufferEnumerator.MoveNext
                Dim current As TypedValue = resultBufferEnumerator.Current
                Try
                    If (current.TypeCode = 1040) Then
                        Return current.Value.ToString()
                    End If
                Catch exception As Exception
                End Try
            End While
        End If
        Return String.Empty
    End Function
    ''' <summary>
    ''' Rebuilds the envelope handle from the last string (1000) entry of EnvelopeData, converted
    ''' with CLng; without such an entry the default Handle is returned.
    ''' </summary>
    Private Function GetEnvelopeHandle(ByVal PortSymbol As BlockReference) As Handle
        Dim EnvelopeHandle As String = String.Empty
        Dim oResultBuffer As ResultBuffer = PortSymbol.GetXDataForApplication("EnvelopeData")
        If Not oResultBuffer Is Nothing Then
            Dim resultBufferEnumerator As ResultBufferEnumerator = oResultBuffer.GetEnumerator
            While resultBufferEnumerator.MoveNext
                Dim current As TypedValue = resultBufferEnumerator.Current
                Try
                    If (current.TypeCode = 1000) Then
                        EnvelopeHandle = current.Value.ToString()
                    End If
                Catch exception As Exception
                End Try
            End While
        End If
        If EnvelopeHandle <> String.Empty Then
            Return New Handle(CLng(EnvelopeHandle))
        End If
    End Function
    ''' <summary>
    ''' Scans the given port symbols and sets IsHorizontal when any has alignment 0 or 1 and
    ''' IsVertical when any has 2 or 4. The flags are only ever set to True here, never cleared, so
    ''' the caller must initialize them; both can end up True.
    ''' </summary>
    Private Sub GetAlignmentforPosition(ByVal oActiveDocument As Document, ByVal SymbolIDColl As ObjectIdCollection, ByRef IsHorizontal As Boolean, ByRef IsVertical As Boolean)
        Dim trans As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction
        Try
            For Each SymbolObjectID As ObjectId In SymbolIDColl
                Dim PortSymbol As BlockReference = CType(trans.GetObject(SymbolObjectID, OpenMode.ForRead), BlockReference)
                Dim PortAlignmnt As String = GetPortAlignment(PortSymbol)
                If PortAlignmnt <> String.Empty Then
                    If CDbl(PortAlignmnt) = 0 Or CDbl(PortAlignmnt) = 1 Then
                        IsHorizontal = True
                    ElseIf CDbl(PortAlignmnt) = 2 Or CDbl(PortAlignmnt) = 4 Then
                        IsVertical = True
                    End If
                End If
            Next
            trans.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            trans.Abort()
        Finally
            trans.Dispose()
        End Try
    End Sub

End Class
