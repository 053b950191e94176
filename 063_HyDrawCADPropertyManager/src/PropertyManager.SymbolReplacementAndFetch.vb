Imports System.Security.Cryptography
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.Window
Imports System.Xml.Serialization
Imports HyDrawCAD_CommonFunction.CCommand
Imports HyDrawCAD_ObjectsManager.HyDrawObjectsManager
Imports HyDrawCAD_PortInterface
Imports CalvaTec
Imports HyDrawCAD_SymbolUtilities
Imports HyDrawControls.HMIAlarmControl
Imports HyDrawControls.HyComponent
Imports HyDrawSystem
Imports VestLocalization
Namespace Global.HyDrawCAD_PropertyManager

Partial Public Class PropertyManager
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Reads the old symbol's attribute positions into the caller's dictionary and its port names
    ''' and connections into the shared fields, and returns the text of the last AccessoryID or
    ''' ITEM# attribute seen; it returns an empty string when the symbol is Nothing.
    ''' </summary>
    Private Function GetReplaceSymbolInfo(oReplaceSymbol As Autodesk.AutoCAD.DatabaseServices.BlockReference, ByRef ReplacedSymbolDisplayPropLocationDict As Dictionary(Of String, Autodesk.AutoCAD.Geometry.Point3d)) As String
        If oReplaceSymbol IsNot Nothing Then
            Dim ReplacedSymbolID As String = String.Empty
            ' Everything here only reads, but any exception is caught below and the transaction
            ' aborted, so the caller still gets whatever ID had been found before the failure.
            Using ract As Autodesk.AutoCAD.DatabaseServices.Transaction = oDocument.Database.TransactionManager.StartTransaction
                Try
                    oldPosition = oReplaceSymbol.GeometryExtentsBestFit
                    Dim maxLimit As Autodesk.AutoCAD.Geometry.Point3d = oldPosition.MaxPoint
                    Dim minLimit As Autodesk.AutoCAD.Geometry.Point3d = oldPosition.MinPoint
                    Dim oldcenter As New Autodesk.AutoCAD.Geometry.Point3d((minLimit.X + maxLimit.X) / 2, (minLimit.Y + maxLimit.Y) / 2, 0.0)
                    If oReplaceSymbol IsNot Nothing Then
                        Dim attcol As Autodesk.AutoCAD.DatabaseServices.AttributeCollection = oReplaceSymbol.AttributeCollection
                        For Each attID As Autodesk.AutoCAD.DatabaseServices.ObjectId In attcol
                            Dim att As Autodesk.AutoCAD.DatabaseServices.AttributeReference = ract.GetObject(attID, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)

                            ' For accessory and item-number tags the alignment point is kept
                            ' instead of the insertion point, because those texts are placed by
                            ' alignment; ReplacedSymbolID is overwritten on each match, so the
                            ' last such tag wins.
                            If att.Tag.StartsWith("AccessoryID") OrElse att.Tag.ToUpperInvariant = "ITEM#" Then
                                ReplacedSymbolID = att.TextString
                                ' Dictionary.Add throws on a repeated tag, which ends the whole
                                ' scan through the Catch, so tags must be unique on the symbol.
                                ReplacedSymbolDisplayPropLocationDict.Add(att.Tag.ToString, att.AlignmentPoint)
                            Else
                                ReplacedSymbolDisplayPropLocationDict.Add(att.Tag.ToString, att.Position)
                            End If
                        Next
                        'save the connetions to that ports of the symbol which has to be replaced and add it to polyline list 
                        polyLineList = GetConnectedLinesForPort(oDocument, oReplaceSymbol.ObjectId)
                        ' Port positions come from the nested PORT blocks inside the symbol's
                        ' definition, not from the reference itself.
                        Dim oBlockTableRecord As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord = ract.GetObject(oReplaceSymbol.BlockTableRecord, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                        Dim obj As Autodesk.AutoCAD.DatabaseServices.DBObject = Nothing
                        Dim blkRef As Autodesk.AutoCAD.DatabaseServices.BlockReference = Nothing
                        For Each ent In oBlockTableRecord
                            obj = ract.GetObject(ent, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                            If TypeOf obj Is Autodesk.AutoCAD.DatabaseServices.BlockReference Then
                                blkRef = TryCast(obj, Autodesk.AutoCAD.DatabaseServices.BlockReference)
                                Dim Blkwidth As Double
                                Dim Extents As Autodesk.AutoCAD.DatabaseServices.Extents3d = blkRef.GeometryExtentsBestFit
                                Blkwidth = (Extents.MaxPoint.X - Extents.MinPoint.X) * oReplaceSymbol.ScaleFactors.Coordinate(0)
                                Dim blkrefname As String = ""
                                ' A dynamic block reference points at an anonymous definition, so
                                ' the name of the dynamic parent is used to recognise PORT blocks.
                                If blkRef.IsDynamicBlock Then
                                    Dim br As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord = ract.GetObject(blkRef.DynamicBlockTableRecord, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                                    blkrefname = br.Name
                                Else
                                    blkrefname = blkRef.Name
                                End If
                                If blkrefname.ToUpperInvariant = "PORT" Then
                                    ' Converts the port's insertion point from block space to
                                    ' world space; for example, a symbol inserted at (100,50) with
                                    ' scale 1 and no rotation moves a port at (0,10) to (100,60).
                                    Dim PortCenter As Autodesk.AutoCAD.Geometry.Point3d = blkRef.Position.TransformBy(oReplaceSymbol.BlockTransform)
                                    For Each portPrpID As Autodesk.AutoCAD.DatabaseServices.ObjectId In blkRef.AttributeCollection
                                        Dim portDynPrpRef As Autodesk.AutoCAD.DatabaseServices.AttributeReference = ract.GetObject(portPrpID, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                                        If portDynPrpRef.Tag.ToUpperInvariant = "PORT_NAME" Then
                                            ' Two ports at the same world point keep only the
                                            ' first name.
                                            If Not portsPositionDict.ContainsKey(PortCenter) Then
                                                portsPositionDict.Add(PortCenter, portDynPrpRef.TextString.ToUpperInvariant)
                                            End If
                                            Dim position As New Autodesk.AutoCAD.Geometry.Point3d(PortCenter.X, PortCenter.Y, PortCenter.Z)
                                            ' Only the first port name met while PortText is blank
                                            ' is stored, and Exit For then stops reading that
                                            ' port's remaining attributes.
                                            If PortText.Trim = String.Empty Then
                                                Dim strType As String = String.Empty
                                                PortText = portDynPrpRef.TextString.ToUpperInvariant
                                                Exit For
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        Next

                    End If
                    ract.Commit()
                Catch ex As Exception
                    ract.Abort()
                End Try
            End Using
            ' An empty result means no AccessoryID or ITEM# attribute was read, including the case
            ' where the scan failed early.
            Return ReplacedSymbolID
        End If
        Return String.Empty
    End Function
    ''' <summary>
    ''' Moves model data, design data, linked data and accessories from the old symbol to the new
    ''' one, redrawing their display texts on the new block; it runs inside the caller's transaction
    ''' and needs oSymbolProperty and oDocument already set.
    ''' </summary>
    Private Sub CopyPropToNewSymbol(actrans As Autodesk.AutoCAD.DatabaseServices.Transaction, ReplacedSymbol As Autodesk.AutoCAD.DatabaseServices.BlockReference, NewSymbol As Autodesk.AutoCAD.DatabaseServices.BlockReference)
        Dim oHydraulicSymbolProperties As HyDrawSystem.Properties
        ' Model data is copied first because its displayable entries are then drawn on the new
        ' symbol.
        oHydraulicSymbolProperties = oSymbolProperty.ReadSymbolProperties(ReplacedSymbol, "ModelData")
        oSymbolProperty.SaveSymbolProperties(NewSymbol, oHydraulicSymbolProperties, "ModelData")
        Dim i As Integer
        For i = 0 To oHydraulicSymbolProperties.PropertyCount - 1
            If oHydraulicSymbolProperties.Item(i).Displayable = True Then
                ' When no existing display text on the new symbol can be updated for a displayable
                ' property, a new display attribute is added instead, so every displayable value
                ' ends up visible.
                If Not oSymbolProperty.UpdateEntityDisplayText(actrans, NewSymbol, oHydraulicSymbolProperties.Item(i).Name, oHydraulicSymbolProperties.Item(i).InternalName, oHydraulicSymbolProperties.Item(i).Value) Then
                    oSymbolProperty.AddDisplayProperty(NewSymbol, oHydraulicSymbolProperties.Item(i).Value, oHydraulicSymbolProperties.Item(i).InternalName, True)
                End If
            End If
        Next
        ' Design data is copied as stored, with no display step.
        oHydraulicSymbolProperties = oSymbolProperty.ReadSymbolProperties(ReplacedSymbol, "DesignData")
        oSymbolProperty.SaveSymbolProperties(NewSymbol, oHydraulicSymbolProperties, "DesignData")
        Dim oHydraulicSymbolLinkedData As HyDrawSystem.LinkedData = oSymbolProperty.ReadLinkedData(ReplacedSymbol)
        oSymbolProperty.SavelinkedData(NewSymbol, oHydraulicSymbolLinkedData)
        ' Balloons are removed from the old symbol only after its linked data has been read.
        oSymbolProperty.DeleteAllBalloons(actrans, ReplacedSymbol)

        Dim oAccessories As HyDrawSystem.Accessories = oSymbolProperty.ReadAccessory(ReplacedSymbol)
        Dim k As Integer = 0
        ' Settings are loaded lazily from the document once and then reused for the display text
        ' size.
        If objsettingsutilty Is Nothing Then
            objsettingsutilty = HyDrawCAD2024_Utility.CUtility.ReadData(oDocument)
        End If
        Dim textsize As Double = objsettingsutilty.DisplayTextSize
        ' k is the accessory's zero-based order, passed so each accessory's item-ID text gets its
        ' own slot on the new symbol.
        For Each acc As HyDrawSystem.Accessory In oAccessories
            oSymbolProperty.AddAccessoryItemIDText(NewSymbol.ObjectId, k, acc.ItemID.Value, textsize, acc.ShowItemID)
            k = k + 1
        Next
        ' Accessories are saved after their texts are drawn, keeping the same order as read.
        oSymbolProperty.SaveAccessories(NewSymbol, oAccessories)
    End Sub
    ''' <summary>
    ''' For each PORT block inside the given symbol whose name was recorded from the old symbol,
    ''' re-attaches the matching stored polylines to that port's world position.
    ''' </summary>
    Private Sub ConnectionReCreation(otrans As Autodesk.AutoCAD.DatabaseServices.Transaction, oReplaceSymbol As Autodesk.AutoCAD.DatabaseServices.BlockReference)
        Dim oBlockTableRecord As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord = otrans.GetObject(oReplaceSymbol.BlockTableRecord, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)

        Dim obj As Autodesk.AutoCAD.DatabaseServices.DBObject = Nothing
        Dim blkRef As Autodesk.AutoCAD.DatabaseServices.BlockReference = Nothing
        Dim oblockrefenum As Autodesk.AutoCAD.DatabaseServices.BlockTableRecordEnumerator = oBlockTableRecord.GetEnumerator
        While oblockrefenum.MoveNext
            obj = otrans.GetObject(oblockrefenum.Current, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
            If TypeOf obj Is Autodesk.AutoCAD.DatabaseServices.BlockReference Then
                blkRef = TryCast(obj, Autodesk.AutoCAD.DatabaseServices.BlockReference)

                Dim blkrefname As String = ""
                If blkRef.IsDynamicBlock Then
                    Dim br As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord = otrans.GetObject(blkRef.DynamicBlockTableRecord, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                    blkrefname = br.Name
                Else
                    blkrefname = blkRef.Name
                End If
                ' The same dynamic-name check as in GetReplaceSymbolInfo, so both passes see the
                ' same set of ports.
                If blkrefname.ToUpperInvariant = "PORT" Then
                    Dim PortCenter As Autodesk.AutoCAD.Geometry.Point3d = blkRef.Position.TransformBy(oReplaceSymbol.BlockTransform)
                    For Each portPrpID As Autodesk.AutoCAD.DatabaseServices.ObjectId In blkRef.AttributeCollection
                        Dim portDynPrpRef As Autodesk.AutoCAD.DatabaseServices.AttributeReference = otrans.GetObject(portPrpID, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                        ' Unlike the read pass, this tag test is case-sensitive, so only an
                        ' upper-case PORT_NAME tag is matched here.
                        If portDynPrpRef.Tag = "PORT_NAME" Then
                            ' Ports that are new on this symbol have no stored connection and are
                            ' skipped.
                            If portsPositionDict.ContainsValue(portDynPrpRef.TextString.ToUpperInvariant) Then
                                For Each Str As String In polyLineList.Values
                                    ' Entries have the form "end@PORTNAME"; index 1 is the port
                                    ' name compared below.
                                    Dim sArray As String() = Str.Split(New Char() {"@"c})
                                    PortText = sArray(1)
                                    If PortText.ToUpperInvariant = portDynPrpRef.TextString.ToUpperInvariant Then
                                        ' ReDrawConnections removes an entry from polyLineList, so
                                        ' the loop over its Values must stop right after this
                                        ' call; only one stored connection per port is re-attached
                                        ' each time.
                                        ReDrawConnections(otrans, polyLineList, Str, PortCenter)
                                        Exit For
                                    End If
                                Next
                            End If
                        End If
                    Next
                End If
            End If
        End While
    End Sub
    ''' <summary>
    ''' Finds the first polyline whose stored string equals strVal and moves its first or last
    ''' vertex to the given point, dropping Z; erased polylines met on the way are skipped and then
    ''' pruned from polyLineList.
    ''' </summary>
    Private Sub ReDrawConnections(otrans As Autodesk.AutoCAD.DatabaseServices.Transaction, ListColl As Dictionary(Of Autodesk.AutoCAD.DatabaseServices.ObjectId, String), strVal As String, position As Autodesk.AutoCAD.Geometry.Point3d)
        Dim ConnectionToEra As New List(Of Autodesk.AutoCAD.DatabaseServices.ObjectId)
        For Each lineID In ListColl.Keys
            ' Matching is on the whole "end@PORTNAME" string, so a line touching the same port at
            ' its other end is a separate entry.
            If ListColl(lineID) = strVal Then
                If lineID.IsErased Then
                    ConnectionToEra.Add(lineID)
                Else
                    Dim StrArray As String() = strVal.Split(New Char() {"@"c})
                    Dim Pline As Autodesk.AutoCAD.DatabaseServices.Polyline = otrans.GetObject(lineID, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                    ' "StartPoint" moves vertex 0; any other value moves the last vertex, e.g.
                    ' index 3 on a four-vertex line.
                    If StrArray(0) = "StartPoint" Then
                        Pline.UpgradeOpen()
                        Pline.SetPointAt(0, New Autodesk.AutoCAD.Geometry.Point2d(position.X, position.Y))
                    Else
                        Pline.UpgradeOpen()
                        Pline.SetPointAt(Pline.NumberOfVertices - 1, New Autodesk.AutoCAD.Geometry.Point2d(position.X, position.Y))
                    End If
                    ' The entry is removed so the same line is not moved again for another port;
                    ' because ListColl can be this same dictionary, the loop has to exit right
                    ' after.
                    polyLineList.Remove(lineID)
                    ConnectionToRecreateAfterPlugPort.Add(lineID)
                    ' Straightens the moved line into right-angle segments after its end has been
                    ' relocated.
                    ChangeToRightAngleConnections(oDocument, Pline)
                    ' Marks the graphics as changed so the moved line is redrawn.
                    Pline.RecordGraphicsModified(True)
                    Pline.Dispose()
                    ' Only erased lines found before the reconnected one are pruned; erased
                    ' entries later in the dictionary stay.
                    If ConnectionToEra.Count > 0 Then
                        For Each eraID In ConnectionToEra
                            If polyLineList.ContainsKey(eraID) Then
                                polyLineList.Remove(eraID)
                            End If
                        Next
                    End If
                    ' Leaves at once: the dictionary was just changed and its enumerator cannot go
                    ' on.
                    Exit For
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Lets the user pick exactly one symbol, port or connection, rebuilds its data object if the
    ''' system model lacks it, and passes it to ModelDataFetch; every error is swallowed, so a
    ''' failure simply ends the command.
    ''' </summary>
    <Autodesk.AutoCAD.Runtime.CommandMethod("SearchFromLibrary", Autodesk.AutoCAD.Runtime.CommandFlags.UsePickSet)>
    Public Sub FetchModel()
        Try
            oDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            Dim pso As Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection
            Try
                ' A failed license check leaves the command running with an empty serial number
                ' and the evaluation flag off.
                IsEvalVersion = False
                Dim licenseCheckFromR As HyDrawCAD2024_LicenseCheck.CLicenseCheck = New HyDrawCAD2024_LicenseCheck.CLicenseCheck
                If licenseCheckFromR.LicenseSerialNumber IsNot String.Empty Then
                    HyDrawLicenceSerialNo = licenseCheckFromR.LicenseSerialNumber.Trim
                End If
                If licenseCheckFromR.IsTrialLicense = True Then
                    IsEvalVersion = True
                End If
                licenseCheckFromR = Nothing
            Catch ex As Exception
                HyDrawLicenceSerialNo = String.Empty
            End Try
            oSymbolProperty = New ObvaRia.SymbolProperty(oDocument)
            pso = SelectSymbolsPortConnectionLinesWithActiveSelection(oDocument, False, True, True, True, False, resManager.GetString("SelectSymbolOrConnection"))
            ' Zero or several picked objects end the command without a message.
            If pso.Count = 1 Then
                Dim oSymbol As Object = New Object
                ' Looks the item up by its handle in oHydrwSystem when that is set, otherwise in
                ' the system registered for the active document window.
                oSymbol = If(oHydrwSystem, HyDrawCAD_ObjectsManager.HyDrawObjectsManager.HyDSystemCol.Item(oDocument.Window.Handle)).GetItembyID(CStr(pso(0).Handle.Value))
                If oSymbol Is Nothing Then
                    ' This transaction only classifies the entity and is disposed without a
                    ' commit, so nothing is written.
                    Dim tempTrans As Autodesk.AutoCAD.DatabaseServices.Transaction = oTransactionManager.StartTransaction
                    Dim oent As Autodesk.AutoCAD.DatabaseServices.Entity = tempTrans.GetObject(pso(0), Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                    ' Port and connector checks come before the Component fallback, so the new
                    ' object has the type matching the drawn entity.
                    If oSymbolProperty.IsPortSymbol(oent) Then
                        oSymbol = New HyDrawSystem.Port
                    ElseIf oSymbolProperty.IsHyDrawConnector(oent) Then
                        oSymbol = New HyDrawSystem.Connection
                    Else
                        oSymbol = New HyDrawSystem.Component
                    End If
                    tempTrans.Dispose()
                    ' Fills the freshly created object from the entity's stored data, since the
                    ' system model had no item for it.
                    oSymbolProperty.ReadData(pso.Item(0), oSymbol)
                End If
                ModelDataFetch(oSymbol)

            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Opens the accessories dialog for one picked symbol; the selection flags differ from the
    ''' other commands, and the command quietly ends if the pick is not exactly one object.
    ''' </summary>
    <Autodesk.AutoCAD.Runtime.CommandMethod("EditAccessories", Autodesk.AutoCAD.Runtime.CommandFlags.UsePickSet)>
    Public Sub EditAccessories()
        Try
            oDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            oSymbolProperty = New ObvaRia.SymbolProperty(oDocument)

            Dim pso As Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection

            pso = SelectSymbolsPortConnectionLinesWithActiveSelection(oDocument, False, True, True, False, True, resManager.GetString("SelectSymbol"))
            If pso Is Nothing OrElse Not pso.Count = 1 Then
                Exit Sub
            End If
            Dim oSymbol As Object = New Object
            Dim oSystem As HyDrawSystem.HyDSystem = oHydrwSystem


            ' Falls back to the active system when oHydrwSystem is unset or does not hold this
            ' handle.
            If oSystem Is Nothing OrElse oSystem.GetItembyID(CStr(pso(0).Handle.Value)) Is Nothing Then
                oSystem = HyDrawCAD_ObjectsManager.HyDrawObjectsManager.ActiveHydrawSystem
            End If
            oSymbol = oSystem.GetItembyID(CStr(pso(0).Handle.Value))
            ' An unknown entity is always read as a Component here, with no port or connector
            ' check.
            If oSymbol Is Nothing Then
                oSymbol = New HyDrawSystem.Component
                oSymbolProperty.ReadData(pso(0), oSymbol)
            End If
            oacc = New FManageAccessories(oSymbol)
            ' Shown modally over the host's main window, so the command waits until the dialog
            ' closes.
            Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(Autodesk.AutoCAD.ApplicationServices.Core.Application.MainWindow.Handle, oacc, True)
            oacc = Nothing
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Links a chosen CAD file to one picked symbol or port by adding it to the symbol's linked
    ''' geometries and saving the linked data back onto the entity; connectors are refused.
    ''' </summary>
    <Autodesk.AutoCAD.Runtime.CommandMethod("SelectCADFiles", Autodesk.AutoCAD.Runtime.CommandFlags.UsePickSet)>
    Public Sub FetchCADFile()
        Try
            oDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            oSymbolProperty = New ObvaRia.SymbolProperty(oDocument)
            Dim pso As Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection
            pso = SelectSymbolsPortConnectionLinesWithActiveSelection(oDocument, False, True, True, True, False, "Select Symbol")
            If pso.Count = 1 Then
                Dim oSymbol As Object = New Object
                ' Same lookup as in FetchModel: oHydrwSystem first, else the system for the active
                ' document window.
                oSymbol = If(oHydrwSystem, HyDrawCAD_ObjectsManager.HyDrawObjectsManager.HyDSystemCol.Item(oDocument.Window.Handle)).GetItembyID(CStr(pso(0).Handle.Value))
                Dim tempTrans As Autodesk.AutoCAD.DatabaseServices.Transaction = oTransactionManager.StartTransaction
                ' The entity is opened for write because its linked data is saved onto it below.
                Dim oent As Autodesk.AutoCAD.DatabaseServices.Entity = tempTrans.GetObject(pso(0), Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite)
                ' Connectors cannot carry linked CAD files, so the command ends here.
                If oSymbolProperty.IsHyDrawConnector(oent) Then
                    tempTrans.Dispose()
                    Exit Sub
                End If
                If oSymbol Is Nothing Then
                    If oSymbolProperty.IsPortSymbol(oent) Then
                        oSymbol = New HyDrawSystem.Port
                    Else
                        oSymbol = New HyDrawSystem.Component
                    End If
                    oSymbolProperty.ReadData(pso.Item(0), oSymbol)
                End If
                fLinkCADFile.SetResourceManager(resManager)
                Dim cadfile As New fLinkCADFile()
                ' When the dialog is cancelled nothing is added, but the existing linked data is
                ' still saved back below.
                If cadfile.ShowDialog = Windows.Forms.DialogResult.OK Then
                    Dim CadLinkedDoc As HyDrawSystem.LinkedDocument = cadfile.SelectedCADFile
                    ' oSymbol is typed Object, so LinkedData is resolved at run time; a type
                    ' without that member raises an error, which ends the command through the
                    ' Catch.
                    Dim CadLinkedDocs As HyDrawSystem.LinkedDocuments = oSymbol.LinkedData.LinkedGeometries
                    If CadLinkedDocs Is Nothing Then
                        CadLinkedDocs = New HyDrawSystem.LinkedDocuments
                    End If
                    ' A dialog returning OK without a file adds nothing.
                    If Not CadLinkedDoc Is Nothing Then
                        CadLinkedDocs.Add(CadLinkedDoc)
                        oSymbol.LinkedData.LinkedGeometries = CadLinkedDocs
                    End If
                End If
                oSymbolProperty.SavelinkedData(oent, oSymbol.LinkedData)
                tempTrans.Commit()
                tempTrans.Dispose()
            End If

        Catch ex As Exception

        End Try
    End Sub

End Class
End Namespace
