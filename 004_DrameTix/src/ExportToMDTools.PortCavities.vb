Imports Autodesk.AutoCAD.ApplicationServices
Imports System.Text
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices

Imports VestLocalization
Imports IxmeMex
Imports System.Xml.Serialization.XmlSerializer
Imports Autodesk.AutoCAD.Geometry

Imports VelviNex

Partial Public Class ExportToMDTools
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Copies each linked document into oCollDoces and each linked geometry into oCADFiles as
    ''' Cavity.Documents items. It appends to whatever the caller's collections already hold, and a
    ''' missing list is skipped.
    ''' </summary>
    Private Sub ReadLinkedData(ByVal oLinkedData As HyDrawSystem.LinkedData, ByRef oCollDoces As Collection, ByRef oCADFiles As Collection)
        'Reading LinkedDocuments
        If oLinkedData.LinkedDocuments IsNot Nothing Then
            For Each oLinkedDocument As HyDrawSystem.LinkedDocument In oLinkedData.LinkedDocuments
                ' A new object for each entry, so every collection item carries its own file name,
                ' folder and description.
                Dim oDocument As New PrideLia.Cavity.Documents
                oDocument.FileName = oLinkedDocument.FileName
                oDocument.FolderPath = oLinkedDocument.FolderPath
                oDocument.Description = oLinkedDocument.Description
                oCollDoces.Add(oDocument)
            Next
        End If
        'Reading LinkedGemetries
        If oLinkedData.LinkedGeometries IsNot Nothing Then
            ' Geometries use the same source and target types as documents; only the collection
            ' they are added to differs.
            For Each oLinkedGeometry As HyDrawSystem.LinkedDocument In oLinkedData.LinkedGeometries
                Dim oGeometry As New PrideLia.Cavity.Documents
                oGeometry.FileName = oLinkedGeometry.FileName
                oGeometry.FolderPath = oLinkedGeometry.FolderPath
                oGeometry.Description = oLinkedGeometry.Description
                oCADFiles.Add(oGeometry)
            Next
        End If
    End Sub

    'Function to seting portnetname to cavity object
    Private Sub SetNetName(ByVal oEntity As Entity, ByVal IntProps As HyDrawSystem.Properties, ByRef ManifoldCavity As PrideLia.Cavity)
        ' Key used when the symbol lists no port names, so the net is looked up under "PORT1".
        Const PortNum As String = "PORT1"
        ' NetInfo is the XML parsed by ReadPortNetName, and PortNames is a "|"-separated list of
        ' port names.
        Dim NetInfo As String = IntProps.Item("NetInfo").Value
        Dim PortNames As String = IntProps.Item("PortNames").Value

        ' With no names, only port 1 gets a net name: a port symbol looks up "PORT1", and any
        ' other symbol gets an empty name.
        If PortNames = String.Empty Then
            If hydInsertSymb.IsPortSymbol(oEntity) = True Then
                ManifoldCavity.SetPortNetName(1, ReadPortNetName(NetInfo, PortNum))
            Else
                ManifoldCavity.SetPortNetName(1, String.Empty)
            End If
        Else
            ' Empty entries are skipped, but index keeps the original position. For example,
            ' "1||3" yields indexes 0, 1 and 2, with index 1 skipped.
            Dim PortNameList As String() = PortNames.Split("|")
            Dim PortName As String
            For index As Integer = 0 To PortNameList.Length - 1
                Try
                    PortName = PortNameList(index)
                    If PortName <> String.Empty Then
                        ' For a CV cavity a numeric name is itself the port number, so "3" sets
                        ' the net, the pilot or drain flag and the depth on port 3 through
                        ' implicit string-to-number conversion. Every other name is written to
                        ' port 1, so a later name overwrites an earlier one there.
                        If ManifoldCavity.CavityType = "CV" And IsNumeric(PortName) Then
                            ManifoldCavity.SetPortNetName(PortName, ReadPortNetName(NetInfo, PortName))
                            ' The pilot or drain check is run against the drawing, using the name
                            ' as it appears in the symbol.
                            SetIsPilotOrdrain(PortName, index, oEntity, ManifoldCavity)
                            ManifoldCavity.SetPortDepth(PortName, "0.001") 'TFS 813 Start
                        Else
                            ManifoldCavity.SetPortNetName(1, ReadPortNetName(NetInfo, PortName))
                            SetIsPilotOrdrain(PortName, index, oEntity, ManifoldCavity)
                            'TFS 813 End
                        End If
                    End If
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                End Try
            Next
        End If
    End Sub


    ''' <summary>
    ''' For every port symbol, sets properties on the cavity already in Manifold whose ID equals the
    ''' port's CavityGUID. Each GUID must already resolve to a cavity there.
    ''' </summary>
    Private Sub addPortsCavity()
        'Adding cavities corresponding to port symbols
        For i = 0 To hydSysPort.Count - 1
            Dim oCavityGUID As String = hydSysPort(i).ModelData.Item("CavityGUID").Value


            ' UseMaxPortDia is optional: it is applied only when it exists and is not blank;
            ' otherwise the cavity keeps its current value.
            If hydSysPort(i).InternalProperties.PropertyExists("UseMaxPortDia") Then
                If Not hydSysPort(i).InternalProperties.Item("UseMaxPortDia").Value.Trim() = String.Empty Then
                    Manifold.GetCavityByCavityID(oCavityGUID).UseMaxPortDiameter = CBool(hydSysPort(i).InternalProperties.Item("UseMaxPortDia").Value)
                End If
            End If

            Manifold.GetCavityByCavityID(oCavityGUID).CavityName = hydSysPort(i).ModelData.Item("CavityName").Value
            Manifold.GetCavityByCavityID(oCavityGUID).AssemblyEnvelopDimensions = hydSysPort(i).InternalProperties.Item("ComponentOutline").Value
            ' FaceConstraints is stored as text and converted to Short.
            Manifold.GetCavityByCavityID(oCavityGUID).FacePreference = CType(hydSysPort(i).InternalProperties.Item("FaceConstraints").Value, Short)
            Manifold.GetCavityByCavityID(oCavityGUID).ConstrainedWithEdge1 = hydSysPort(i).InternalProperties.Item("Constraint_W_Edge1").Value
            Manifold.GetCavityByCavityID(oCavityGUID).ConstrainedWithEdge2 = hydSysPort(i).InternalProperties.Item("Constraint_W_Edge2").Value
            Manifold.GetCavityByCavityID(oCavityGUID).IsFootPrint = CBool(hydSysPort(i).InternalProperties.Item("IsFootPrint").Value)
            ' The footprint flag chooses the cavity type: "PORT" for a plain port, "DH" for a
            ' footprint. Either case later makes SetIsPilotOrdrain record flags on port 1.
            If Manifold.GetCavityByCavityID(oCavityGUID).IsFootPrint = False Then
                Manifold.GetCavityByCavityID(oCavityGUID).CavityType = SymbolPortBlockName
            Else
                Manifold.GetCavityByCavityID(oCavityGUID).CavityType = "DH"
            End If

            ' Stamping text becomes an emboss text. It is linked through the cavity's CavityID,
            ' not through the GUID used for the lookup.
            Dim strStamp As String = hydSysPort(i).InternalProperties.Item("StampingText").Value

            If Not String.IsNullOrEmpty(strStamp) Then
                Dim oText As New PrideLia.EmbossText
                oText.Text = strStamp
                oText.AttachedCavityID = Manifold.GetCavityByCavityID(oCavityGUID).CavityID
                Manifold.AddEmbossText(oText)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Marks a port as pilot or drain from the connection type of the line touching it. The name is
    ''' upper-cased and trimmed before comparison. Any other result, including the empty string when
    ''' no line is found, leaves both flags unchanged.
    ''' </summary>
    Private Sub SetIsPilotOrdrain(ByVal portname As String, ByVal index As Integer, ByVal oEntity As Object, ByRef manifoldCavity As PrideLia.Cavity)
        ' The drawing lookup runs before the override below, so it still uses the real port name.
        Dim pilotdraininfo As String = ISPilotOrDrainPort(portname, oEntity).ToUpper(resManager.GetEnCurrentCulture())
        ' Footprint cavities and PORT-type cavities have a single port, so the flag is always
        ' placed on port 1. Assigning the integer turns portname into "1".
        If manifoldCavity.IsFootPrint = True Or manifoldCavity.CavityType.ToUpper(resManager.GetEnCurrentCulture()) = SymbolPortBlockName Then
            index = 1
            portname = 1
        End If
        If (pilotdraininfo.Trim() = "PILOT LINE") Then
            manifoldCavity.SetIsPilotPort(portname, True)
        ElseIf (pilotdraininfo.Trim() = "DRAIN LINE") Then
            manifoldCavity.SetIsDrainPort(portname, True)
        End If
    End Sub


    ''' <summary>
    ''' Returns the ResultBuffer of the "VESTHyDraw" Xrecord in the entity's extension dictionary.
    ''' The parameter is an Object, so ExtensionDictionary is resolved at run time. The dictionary is
    ''' opened outside the Try, so only failures from the key lookup onward give Nothing.
    ''' </summary>
    Private Function GetXRecordData(ByVal tr As Transaction, ByVal oEntity As Object) As Object
        ' Open our extension dictionary
        Dim extDictEntId As ObjectId = oEntity.ExtensionDictionary
        Dim pExtDict As DBDictionary = tr.GetObject(extDictEntId, OpenMode.ForRead)

        ' Open our Xrecord
        Try
            Dim linkXrec As ObjectId = pExtDict.GetAt("VESTHyDraw")
            Dim pLinkXrec As Xrecord = tr.GetObject(linkXrec, OpenMode.ForRead)
            Return pLinkXrec.Data
        Catch ex As Exception
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Takes the port's world position and tests every HyDraw connection polyline against it. The
    ''' first polyline that touches the port and carries a ConnectionType property supplies the
    ''' result; otherwise the result is the empty string.
    ''' </summary>
    Private Function ISPilotOrDrainPort(ByVal PortName As String, ByVal oEntity As Object) As String
        Dim IntPrt As Point3dCollection = New Point3dCollection()
        ' These IntPtr values fill the two marker arguments that this IntersectWith overload
        ' requires.
        Dim Pnt11 As New IntPtr
        Dim Pnt22 As New IntPtr
        Using tr As Transaction = acDoc.Database.TransactionManager.StartTransaction()
            Try

                Dim PortPosition As Point3d = GetPortPosition(tr, PortName, oEntity)
                Dim idc As ObjectIdCollection = HyDrawCAD_CommonFunction.CCommand.SelectAllHyDrawConnectionLines(acDoc)
                For Each id As ObjectId In idc
                    Dim ent As Entity = tr.GetObject(id, OpenMode.ForRead)
                    If TypeOf (ent) Is Polyline Then
                        Dim oPL As Polyline = CType(ent, Polyline)
                        ' A temporary circle of radius 0.01 is built around the point so that
                        ' IntersectWith can be used. A polyline passing within 0.01 drawing units
                        ' of the port counts as connected. The circle is never added to the
                        ' database.
                        Dim c As New Circle(PortPosition, Vector3d.ZAxis, 0.01)
                        ' OnBothOperands counts only intersections that lie on both the circle and
                        ' the polyline itself, not on their extensions.
                        IntPrt.Clear()
                        c.IntersectWith(oPL, Intersect.OnBothOperands, IntPrt, Pnt11, Pnt22)
                        c.Dispose()

                        If IntPrt.Count > 0 Then
                            Dim data As ResultBuffer = GetXRecordData(tr, oPL)
                            Dim DataString As String = GetStrFromBuffer(data)
                            Dim xmlDoc As New Xml.XmlDocument()
                            Try
                                ' The Xrecord text is expected to be XML whose root has an
                                ' InternalProperties child, holding one node per property.
                                xmlDoc.LoadXml(DataString)
                            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                            Catch ex As Xml.XmlException
                                Continue For
                            End Try
                            If xmlDoc.ChildNodes.Item(0).ChildNodes.Count > 0 Then
                                Dim oNode As Xml.XmlNode = Nothing

                                For nodeIndex As Integer = 0 To xmlDoc.ChildNodes.Item(0).ChildNodes.Count - 1
                                    If xmlDoc.ChildNodes.Item(0).ChildNodes.Item(nodeIndex).Name = "InternalProperties" Then
                                        For Each oPropertiesNode As Xml.XmlNode In xmlDoc.ChildNodes.Item(0).ChildNodes.Item(nodeIndex).ChildNodes
                                            oNode = oPropertiesNode
                                            ' The result is taken from the attribute at position
                                            ' 2, so it depends on the attribute order that the
                                            ' line's XML is written with.
                                            If oNode.Attributes.GetNamedItem("InternalName").InnerText = "ConnectionType" Then
                                                ISPilotOrDrainPort = oNode.Attributes.Item(2).Value
                                                Return ISPilotOrDrainPort
                                            End If
                                        Next
                                    End If
                                Next
                            End If
                        End If
                    End If
                Next

                Return String.Empty
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                ' On an AutoCAD error the transaction is aborted and the empty string below is
                ' returned.
                tr.Abort()
            End Try
        End Using
        Return String.Empty
    End Function


    ''' <summary>
    ''' Searches the symbol's block definition for nested PORT blocks whose PORT_NAME attribute
    ''' equals PortName. The block name and tag are compared case-insensitively, the name text
    ''' exactly. When nothing matches, the function ends without Return and yields the default
    ''' Point3d (0,0,0).
    ''' </summary>
    Private Function GetPortPosition(ByVal acTrans As Transaction, ByVal PortName As String, ByVal oEntity As BlockReference) As Point3d

        Dim blockRec As BlockTableRecord = acTrans.GetObject(oEntity.BlockTableRecord, OpenMode.ForRead)
        For Each blkObj As ObjectId In blockRec
            Dim acEnt As DBObject = acTrans.GetObject(blkObj, OpenMode.ForRead)
            ' Check whether or not the object is a block reference
            If TypeOf (acEnt) Is BlockReference Then
                Dim oPortBlockRef As BlockReference = acEnt

                ' Only proceed if it is our Pipe block
                If oPortBlockRef.Name.ToUpper() = SymbolPortBlockName Then
                    Dim oCollection As AttributeCollection = oPortBlockRef.AttributeCollection
                    For Each oCollEntity As ObjectId In oCollection
                        Dim oCollEnt As AttributeReference = acTrans.GetObject(oCollEntity, OpenMode.ForRead)
                        If oCollEnt.Tag.ToUpper() = "PORT_NAME" Then
                            If oCollEnt.TextString = PortName Then
                                ' The nested position is in definition space, so the outer
                                ' reference's BlockTransform maps it to the drawing. For example,
                                ' a port at (2,0) inside a symbol inserted unrotated at scale 1 at
                                ' (10,5) gives (12,5).
                                Dim oPos As Point3d = oPortBlockRef.Position.TransformBy(oEntity.BlockTransform)
                                Return oPos
                            End If
                        End If
                    Next
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Each child of the XML root carries PortName and NetName attributes. The first child either
    ''' matching PortName or named PORT1 or PORT2 wins. For example, with children PORT1→"P" then
    ''' 2→"T", asking for "2" returns "P".
    ''' </summary>
    Private Function ReadPortNetName(ByVal xmlNetName As String, ByVal PortName As String) As String
        Dim xmlDoc As New Xml.XmlDocument()
        Dim oportNode As Xml.XmlNode = Nothing

        Dim sPortName As String
        Dim sNetName As String
        If xmlNetName Is String.Empty Then
            Return String.Empty
        End If
        xmlDoc.LoadXml(xmlNetName)
        Dim nodescount As Integer = xmlDoc.ChildNodes.Item(0).ChildNodes.Count
        If nodescount > 0 Then
            For nodeIndex As Integer = 0 To nodescount - 1
                oportNode = xmlDoc.ChildNodes.Item(0).ChildNodes.Item(nodeIndex)
                ' Children without attributes are skipped.
                If oportNode.Attributes.Count > 0 Then
                    sPortName = oportNode.Attributes.GetNamedItem("PortName").InnerText
                    sNetName = oportNode.Attributes.GetNamedItem("NetName").InnerText
                    If PortName = sPortName Then
                        Return sNetName
                    ElseIf sPortName = "PORT1" Or sPortName = "PORT2" Then
                        Return sNetName
                    End If
                End If
            Next
            Return String.Empty
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Fills the manifold's title, layout and allowance fields. Title fields come from user
    ''' settings, and the allowance fields follow the drawing's unit. A null reference or AutoCAD
    ''' error ends the fill silently, so fields assigned before the failure keep their new values.
    ''' </summary>
    Private Sub SetDesignDefaults()
        Try
            'Add title data to manifold.
            Manifold.DWGNumber = ""
            Manifold.DWGTitle = ""
            Manifold.TitleCustomer = ""
            Manifold.TitleCheckedBy = My.Settings.TitleCheckedBy
            Manifold.TitleApprovedBy = My.Settings.TitleApprovedBy
            Manifold.TitleDrawnBy = My.Settings.TitleDrawnBy

            Manifold.MountingFace = My.Settings.MountingFace
            Manifold.ProjectionType = My.Settings.IsFirstAngle 'Is First Angle
            Manifold.XDrillLibraryName = My.Settings.XDrillLibraryName
            Manifold.MaterialXSectionListName = My.Settings.MaterialXSectionListName
            Manifold.DrillDiaListName = "{Custom}"

            ' Only Inch selects the inch settings; any other drawing unit uses the metric values
            ' and "Millimeter". LengthUnit set here is later read by AsgnCompCavityBtn_Click and
            ' AssgnDefaultPortOutline.
            Dim oSettings As HyDrawCAD2024_Utility.Settings = HyDrawCAD2024_Utility.CUtility.ReadData(acDoc)
            If oSettings.DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.Inch Then
                Manifold.LengthUnit = "Inch"
                Manifold.MCAllwInnerBlockThick = My.Settings.WallThicknessInch
                Manifold.MCAllwSurfaceThick = My.Settings.ComponentClearanceInch
            Else
                Manifold.LengthUnit = "Millimeter"
                Manifold.MCAllwInnerBlockThick = My.Settings.WallThicknessMetric
                Manifold.MCAllwSurfaceThick = My.Settings.ComponentClearanceMetric
            End If
            oSettings = Nothing

            Manifold.SlendernessRatio = My.Settings.SlendernessRatio
        Catch ex As NullReferenceException
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Collects the item IDs of all selected component rows. It opens the cavity dialog with the
    ''' port count, footprint flag, manufacturer and solenoid flag of the component matching
    ''' SelectedRows(0). The chosen cavity is then given to every selected component, and the user
    ''' may also write the names into the drawing.
    ''' </summary>
    Private Sub AsgnCompCavityBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AsgnCompCavityBtn.Click
        If Me.DataGridComponents.SelectedRows.Count = 0 Then
            MsgBox(resManager.GetString("NoComponentSelected"), MsgBoxStyle.OkOnly, msgboxCaption)
            Exit Sub
        End If
        Me.Cursor = Cursors.WaitCursor
        Dim i, j, selRowCount As Integer
        Dim selRow As String
        Dim numRows As Integer
        selRowCount = 0
        numRows = DataGridComponents.RowCount
        selRow = DataGridComponents.SelectedRows(0).Cells.Item(0).Value
        ' VB arrays take an upper bound, so this holds numRows+1 entries, enough for every row.
        Dim selRows(numRows) As String

        For j = 0 To DataGridComponents.RowCount - 1
            If DataGridComponents.Rows(j).Selected = True Then
                ' Rows(j) is used only to count; each stored ID is read from SelectedRows in that
                ' collection's own order.
                selRows(selRowCount) = DataGridComponents.SelectedRows(selRowCount).Cells.Item(0).Value
                selRowCount += 1
            End If
        Next

        Dim intPortQnty As Integer
        Dim MfgName As String = ""
        Dim manifoldBlock As Boolean
        Dim isSolenoid As Boolean
        ' The loop does not stop at a match, so if IDs repeat, the last matching component
        ' supplies the dialog values.
        For i = 0 To hydSysComp.Count - 1
            If selRow = hydSysComp(i).Symbol.ItemID.Value Then 'find the respective record in components collection, and find the port count and NDP 
                intPortQnty = hydSysComp(i).InternalProperties.Item("NoOfPorts").Value
                manifoldBlock = hydSysComp(i).InternalProperties.Item("IsFootPrint").Value
                MfgName = hydSysComp(i).ModelData.Item("Manufacturer").Value
                isSolenoid = PublicFunctions.isSolenoidValve(hydSysComp(i).ComponentType)
            End If
        Next

        AssignCavityName.SetResourceManager(resManager)
        Dim CavForm As New AssignCavityName("valves", intPortQnty, manifoldBlock, MfgName, userName, password, isSolenoid, Manifold.LengthUnit, MDToolsMode)
        Dim resCavName As String

        ' ShowModalDialog shows the form modally, owned by the AutoCAD main window.
        If Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(CavForm) = System.Windows.Forms.DialogResult.OK Then
            resCavName = CavForm.CavityList.SelectedItem.ToString().Trim()
            If resCavName <> String.Empty Then
                Dim j1, numRows1 As Integer
                numRows1 = selRowCount - 1
                For j1 = 0 To numRows1 'MAP SELECTED CAVITY NAME to all selected components 
                    For i = 0 To hydSysComp.Count - 1
                        ' The same index i addresses hydSysComp and DataGridComponents.Rows, so
                        ' both are assumed to be in the same order.
                        If selRows(j1) = hydSysComp(i).Symbol.ItemID.Value Then
                            Try
                                Dim AssignOutline As Boolean = True

                                ' Components that are neither solenoid valves nor footprints get a
                                ' spot-face outline, and a False result leaves that component
                                ' unassigned. Note that manifoldBlock comes from the component
                                ' used for the dialog, not from this one. The other branch clears
                                ' the outline column and property.
                                If Not PublicFunctions.isSolenoidValve(hydSysComp(i).ComponentType) And Not manifoldBlock Then
                                    AssignOutline = AssgnSpotFaceCompOutline(i, resCavName)
                                Else
                                    DataGridComponents.Rows(i).Cells(3).Value = String.Empty
                                    hydSysComp(i).InternalProperties.Item("ComponentOutline").Value = String.Empty
                                End If

                                If AssignOutline Then
                                    DataGridComponents.Rows(i).Cells(2).Value = resCavName
                                    DataGridComponents.Rows(i).Cells(5).Value = My.Resources.GreenTick
                                    DataGridComponents.Rows(i).Cells(5).Tag = 1

                                    hydSysComp(i).ModelData.Item("CavityName").Value = resCavName

                                    If hydSysComp(i).ModelData.Item("CavityName").Value <> String.Empty Then
                                        ComponentOutBtn.Enabled = True
                                    End If
                                End If
                            Catch ex As NullReferenceException
                                Me.Cursor = Cursors.Default
                            End Try
                        End If
                    Next
                Next
                Dim strMsg As String = resManager.GetString("DoYouWantToUpdateTheCavityNameInTheDrawingAlso")
                If MsgBox(strMsg, MsgBoxStyle.YesNo, msgboxCaption) = MsgBoxResult.Yes Then
                    ' Writes the assigned names back into the drawing symbols.
                    UpdateComponentCavityName()
                End If
            End If

        End If

        Me.Cursor = Cursors.Default

    End Sub


    ''' <summary>
    ''' Sets port i's outline from the cavity library. An IsFootPrint of "FALSE" in any case gives a
    ''' circular outline from the step-0 diameter; any other value is treated as a footprint
    ''' envelope. A library connection is opened per call and closed in Finally, and the function
    ''' always returns True.
    ''' </summary>
    Private Function AssgnDefaultPortOutline(ByVal i As Integer, ByVal cavname As String) As Boolean

        Dim isPortFoorPrint As Boolean

        If hydSysPort(i).InternalProperties.Item("IsFootPrint").Value.ToUpper() = "FALSE" Then
            isPortFoorPrint = False
        Else
            isPortFoorPrint = True
        End If

        Dim ofpath As String = String.Empty

        Me.Cursor = Cursors.WaitCursor
        Dim cavlib1 As GarsaVan.CavityLibrary = Nothing
        Dim ODia As Double
        Try
            cavlib1 = New GarsaVan.CavityLibrary(MDToolsLibraryPath, Manifold.LengthUnit)
            If Not isPortFoorPrint Then
                ' If the lookup raises an AutoCAD runtime error, ODia stays 0 and that value is
                ' still written below.
                ODia = CDbl(cavlib1.GetStep0Dia(cavname))
            Else
                ofpath = cavlib1.GetFootPrintEnvelope(cavname)
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        Finally
            If Not cavlib1 Is Nothing Then
                cavlib1.CloseConn()
                cavlib1 = Nothing
            End If
        End Try
        Me.Cursor = Cursors.Default

        If Not isPortFoorPrint Then
            DataGridPorts.Rows(i).Cells(2).Value = ODia.ToString()
            ' The grid shows the plain diameter, while the property stores the envelope string
            ' built from it and is marked Circular.
            hydSysPort(i).InternalProperties.Item("ComponentOutline").Value = PublicFunctions.ValEnvelopeDimension(ODia)
            hydSysPort(i).InternalProperties.Item("TypeOfCompOutline").Value = "Circular"
        Else
            ' The footprint envelope is converted from English units to the drawing's units before
            ' it is stored.
            ofpath = PublicFunctions.ConvertEnvelopeDimensionFromEnglishToLocal(ofpath)
            DataGridPorts.Rows(i).Cells(2).Value = PublicFunctions.FPEnvelope
            hydSysPort(i).InternalProperties.Item("ComponentOutline").Value = ofpath
            hydSysPort(i).InternalProperties.Item("TypeOfCompOutline").Value = PublicFunctions.FPEnvelope
        End If
        Return True
    End Function

End Class
