Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Text.RegularExpressions
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports TalvaBex
Imports HyDrawCAD2024_LicenseCheck
Imports HyDrawCAD_CommonFunction
Imports HyDrawCAD_CommonFunction.CCommand
Imports VestLocalization

Partial Public Class LibraryExplorer
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Moves and rotates a placed port symbol onto the chosen envelope edge, lays out its visible
    ''' attributes, writes INT or EXT into the nested PORT block, and stores the placement as XData.
    ''' All of it runs in one transaction, so any exception rolls back the move as well as the
    ''' XData.
    ''' </summary>
    Private Sub AlignPortWithEnvelope(AlignMiddle As Boolean, SelectedLineHandle As Handle, PortSymbol As BlockReference)
        Dim RotationAngle As Integer = 0
        Using ts As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction
            Try
                Dim EnvelopeLineID As ObjectId = oActiveDocument.Database.GetObjectId(False, New Handle(SelectedLineHandle.Value), 0)
                Dim Envelope As Polyline = ts.GetObject(EnvelopeLineID, OpenMode.ForRead)

                Dim TextNormalPoint As Point3d = PortSymbol.Position
                Dim TextAlignment As Integer = 5
                Dim oCommand As New CCommand(oActiveDocument)
                ' The returned code picks the layout rule used both here and in
                ' setAttibuteAlignment. Only 0, 1, 2 and 4 are acted on, and any other value
                ' leaves the attributes and PORT_TYPE untouched.
                TextAlignment = oCommand.GetPortAlignmentOption(EnvelopeLineID, SymbolInsertionPoint, PortSymbol, TextNormalPoint, RotationAngle)
                If AlignMiddle Then
                    Dim MaxPoint = PortSymbol.GeometryExtentsBestFit.MaxPoint
                    Dim MinPoint = PortSymbol.GeometryExtentsBestFit.MinPoint
                    ' This is the centre of the symbol's best-fit extents. For example, a minimum
                    ' of (0,0) and a maximum of (10,4) give a centre of (5,2); with a target of
                    ' (20,30) the symbol shifts by (15,28), so its centre rather than its
                    ' insertion point lands on the target.
                    Dim MidPoint As New Point3d(MinPoint.X + ((MaxPoint.X - MinPoint.X) / 2), MinPoint.Y + ((MaxPoint.Y - MinPoint.Y) / 2), 0)
                    PortSymbol.TransformBy(Matrix3d.Displacement(MidPoint.GetVectorTo(TextNormalPoint)))
                    Dim acBlkTbl As BlockTable = ts.GetObject(oActiveDocument.Database.BlockTableId, OpenMode.ForWrite)
                    Dim acBlkTblRec As BlockTableRecord = ts.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    If Not RotationAngle.Equals(0) Then 'we need to rotate the symbol
                        RotateSymbol(ts, PortSymbol, RotationAngle)
                        MaxPoint = PortSymbol.GeometryExtentsBestFit.MaxPoint
                        MinPoint = PortSymbol.GeometryExtentsBestFit.MinPoint
                    Else
                        RotateSymbol(ts, PortSymbol, RotationAngle)
                    End If
                Else
                    ' In this branch the rotation happens before the move, whereas the
                    ' middle-aligned branch moves first and then rotates.
                    If Not RotationAngle.Equals(0) Then 'we need to rotate the symbol
                        RotateSymbol(ts, PortSymbol, RotationAngle)
                    End If
                    ' This moves the insertion point exactly onto the target by displacing it by
                    ' the vector from its current position.
                    PortSymbol.Position = PortSymbol.Position.TransformBy(Matrix3d.Displacement(PortSymbol.Position.GetVectorTo(TextNormalPoint)))
                End If
                oCommand = Nothing

                ' This must run after the symbol has been moved and rotated, because
                ' setAttibuteAlignment measures the symbol's extents where the symbol now sits.
                setAttibuteAlignment(ts, PortSymbol, TextAlignment)
                Dim acBlkTblRecord As BlockTableRecord = ts.GetObject(PortSymbol.BlockTableRecord, OpenMode.ForRead)
                Dim acBlkTblRecEnum As BlockTableRecordEnumerator = acBlkTblRecord.GetEnumerator()
                Dim blk As BlockReference = Nothing
                Dim obj1 As DBObject = Nothing
                ' This walks the entities of the symbol's block definition to find nested
                ' references named PORT, compared without regard to case. The attribute changed
                ' belongs to the nested reference inside the definition, so the value written is
                ' shared by every reference to that definition.
                While acBlkTblRecEnum.MoveNext
                    obj1 = ts.GetObject(acBlkTblRecEnum.Current, OpenMode.ForRead)

                    If TypeOf obj1 Is BlockReference Then
                        blk = TryCast(obj1, BlockReference)
                        If blk.Name.ToUpper = "PORT" Then
                            Dim PortTypeLocation = blk.Position
                            ' The nested position is in block space, so BlockTransform converts it
                            ' to world coordinates before it is compared with the target point.
                            Dim PortTypeLocationInWorld = PortTypeLocation.TransformBy(PortSymbol.BlockTransform)
                            Dim pAttrsPort As AttributeCollection = blk.AttributeCollection
                            For Each oId As ObjectId In pAttrsPort
                                Dim pAttrRefPort As AttributeReference = TryCast(ts.GetObject(oId, OpenMode.ForWrite), AttributeReference)
                                If pAttrRefPort.Tag.ToUpper = "PORT_TYPE" Then
                                    ' For code 0 a port below the target is internal: with a
                                    ' target Y of 100 and a port at Y 95 the result is INT, and at
                                    ' Y 105 it is EXT. Code 1 reverses this test. Code 2 treats a
                                    ' port to the right of the target as INT, and code 4 treats a
                                    ' port to the left as INT.
                                    If TextAlignment = 0 Then
                                        If PortTypeLocationInWorld.Y < TextNormalPoint.Y Then
                                            pAttrRefPort.TextString = "INT"
                                        Else
                                            pAttrRefPort.TextString = "EXT"
                                        End If
                                    ElseIf TextAlignment = 1 Then
                                        If PortTypeLocationInWorld.Y > TextNormalPoint.Y Then
                                            pAttrRefPort.TextString = "INT"
                                        Else
                                            pAttrRefPort.TextString = "EXT"
                                        End If
                                    ElseIf TextAlignment = 2 Then
                                        If PortTypeLocationInWorld.X > TextNormalPoint.X Then
                                            pAttrRefPort.TextString = "INT"
                                        Else
                                            pAttrRefPort.TextString = "EXT"
                                        End If
                                    ElseIf TextAlignment = 4 Then
                                        If PortTypeLocationInWorld.X < TextNormalPoint.X Then
                                            pAttrRefPort.TextString = "INT"
                                        Else
                                            pAttrRefPort.TextString = "EXT"
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If
                End While

                Dim rotationAngle1 As Double = RotationAngle
                ' The values are written in a fixed order: edge handle, alignment code, middle
                ' flag and rotation angle. Anything that reads this XData back has to rely on this
                ' position order.
                Dim xdata1 As New ResultBuffer()
                xdata1.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, "EnvelopeData")) '1001
                xdata1.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, SelectedLineHandle.Value)) '1000
                xdata1.Add(New TypedValue(DxfCode.ExtendedDataReal, TextAlignment)) '1040
                xdata1.Add(New TypedValue(DxfCode.ExtendedDataDist, AlignMiddle)) '1041
                xdata1.Add(New TypedValue(DxfCode.ExtendedDataScale, rotationAngle1)) '1042
                ' The variable now points at the registered-application table. The envelope was
                ' already opened through the earlier value, so reusing the variable here does not
                ' affect it.
                EnvelopeLineID = oActiveDocument.Database.RegAppTableId
                Dim pRegTable As RegAppTable = EnvelopeLineID.GetObject(OpenMode.ForWrite)
                'if Application name not defined earlier, define it here
                If pRegTable.Has(xdata1.AsArray()(0).Value) = False Then
                    Dim pRegTblRecEle As New RegAppTableRecord
                    pRegTblRecEle.Name = xdata1.AsArray()(0).Value
                    pRegTable.Add(pRegTblRecEle)
                    ts.AddNewlyCreatedDBObject(pRegTblRecEle, True)
                End If

                ' Assigning XData replaces any earlier EnvelopeData entry, so placing the same
                ' symbol again overwrites its stored placement.
                PortSymbol.XData = xdata1

                ' Marking the envelope's graphics as modified makes it redraw when the transaction
                ' commits. The envelope is opened for write only long enough to do this.
                Envelope.UpgradeOpen()
                Envelope.RecordGraphicsModified(True)
                Envelope.DowngradeOpen()
                ts.Commit()
            Catch ex As Exception
                MsgBox(ex.Message)
                ts.Abort()
            End Try

        End Using
    End Sub


    ''' <summary>
    ''' Lays out each visible attribute of the symbol against the symbol's own extents, which are
    ''' measured once before the loop. Codes 0 and 1 stack attributes above or below the symbol,
    ''' while codes 2 and 4 move each attribute to the left or right side and keep its own height.
    ''' </summary>
    Private Shared Sub setAttibuteAlignment(ByVal acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction, PortSymbol As BlockReference, Alignment As Integer)
        Dim MaxPoint = PortSymbol.GeometryExtentsBestFit.MaxPoint
        Dim MinPoint = PortSymbol.GeometryExtentsBestFit.MinPoint
        Dim acAttRefs As New Collection
        Dim acAttCol As AttributeCollection = PortSymbol.AttributeCollection

        ' This is the running vertical offset for the stacking codes. Each attribute adds 1.5
        ' times its height, so two 2.5-high attributes sit at MaxPoint.Y + 1.25 and then at
        ' MaxPoint.Y + 5.
        Dim AttHeightCount As Double = 0.0
        Dim PrevHeight As Double = 0.0

        For Each acObjID As ObjectId In acAttCol
            Dim acAttRef As AttributeReference = acTrans.GetObject(acObjID, OpenMode.ForWrite)
            Try
                If acAttRef.Invisible = False Then
                    Dim Extents As Extents3d
                    ' Empty text has no usable extents, so a box 6 heights wide and 1 height tall
                    ' is built at the attribute's position instead.
                    If acAttRef.TextString.Trim <> String.Empty Then
                        Extents = acAttRef.GeometricExtents
                    Else
                        Extents = New Extents3d(acAttRef.Position, New Point3d(acAttRef.Position.X + (acAttRef.Height * 6), acAttRef.Position.Y + acAttRef.Height, 0))
                    End If
                    Dim HalfHeight As Double = acAttRef.Height / 2

                    'This below code is to aligned attributes
                    Dim AttachPoint As Point3d
                    Dim InsertionPoint As Point3d
                    If Alignment = 0 Then
                        AttachPoint = Extents.MinPoint
                        InsertionPoint = New Point3d(AttachPoint.X, MaxPoint.Y + HalfHeight + AttHeightCount, 0)
                        ' If setting AlignmentPoint throws, the same displacement is applied to
                        ' Position instead, so the attribute moves either way.
                        Try
                            acAttRef.AlignmentPoint = acAttRef.AlignmentPoint.TransformBy(Matrix3d.Displacement(AttachPoint.GetVectorTo(InsertionPoint)))
                        Catch ex As Exception
                            acAttRef.Position = acAttRef.Position.TransformBy(Matrix3d.Displacement(AttachPoint.GetVectorTo(InsertionPoint)))
                        End Try
                        AttHeightCount = AttHeightCount + acAttRef.Height + HalfHeight
                    ElseIf Alignment = 1 Then
                        AttachPoint = Extents.MaxPoint
                        InsertionPoint = New Point3d(AttachPoint.X, MinPoint.Y - HalfHeight - AttHeightCount, 0)
                        Try
                            acAttRef.AlignmentPoint = acAttRef.AlignmentPoint.TransformBy(Matrix3d.Displacement(AttachPoint.GetVectorTo(InsertionPoint)))
                        Catch ex As Exception
                            acAttRef.Position = acAttRef.Position.TransformBy(Matrix3d.Displacement(AttachPoint.GetVectorTo(InsertionPoint)))
                        End Try
                        AttHeightCount = AttHeightCount + acAttRef.Height + HalfHeight
                    ElseIf Alignment = 2 Then
                        Dim ExtraOffset As Double = 0
                        ' Blank attributes are pushed a further 2 heights to the left, beyond the
                        ' 6-height placeholder width, because the right edge of the box is what
                        ' gets aligned to MinPoint.X minus half a height.
                        If acAttRef.TextString.Trim = String.Empty Then ExtraOffset = acAttRef.Height * 2
                        AttachPoint = New Point3d(Extents.MaxPoint.X + ExtraOffset, Extents.MaxPoint.Y, 0)
                        InsertionPoint = New Point3d(MinPoint.X - HalfHeight, AttachPoint.Y, 0)
                        Try
                            acAttRef.AlignmentPoint = acAttRef.AlignmentPoint.TransformBy(Matrix3d.Displacement(AttachPoint.GetVectorTo(InsertionPoint)))
                        Catch ex As Exception
                            acAttRef.Position = acAttRef.Position.TransformBy(Matrix3d.Displacement(AttachPoint.GetVectorTo(InsertionPoint)))
                        End Try
                    ElseIf Alignment = 4 Then
                        ' The left edge of the text box is placed half a height to the right of
                        ' the symbol's maximum X. The text keeps its own Y, so these attributes do
                        ' not stack.
                        AttachPoint = Extents.MinPoint
                        InsertionPoint = New Point3d(MaxPoint.X + HalfHeight, AttachPoint.Y, 0)
                        Try
                            acAttRef.AlignmentPoint = acAttRef.AlignmentPoint.TransformBy(Matrix3d.Displacement(AttachPoint.GetVectorTo(InsertionPoint)))
                        Catch ex As Exception
                            acAttRef.Position = acAttRef.Position.TransformBy(Matrix3d.Displacement(AttachPoint.GetVectorTo(InsertionPoint)))
                        End Try
                    End If
                End If
            Catch ex As Exception
            End Try
            acAttRef.DowngradeOpen()
        Next
    End Sub

    ''' <summary>
    ''' Returns an alignment name for the picked edge and snaps InsertionPoint onto that edge. Only
    ''' Line entities are handled; for any other entity type the localized "Top" name, in upper
    ''' case, is returned and the point is left unchanged.
    ''' </summary>
    Private Function GetAlignmentOptionAndUpdateInsettionPoint(LineID As ObjectId, ByRef InsertionPoint As Point3d) As String
        Dim Aligment As String = resManager.GetString("Top").ToUpper
        Using ts As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction
            Try
                Dim pEnt As Entity = ts.GetObject(LineID, OpenMode.ForRead)
                If TypeOf (pEnt) Is Line Then
                    Dim oline As Line = ts.GetObject(LineID, OpenMode.ForRead)
                    ' A line counts as horizontal when its ends differ in Y by 0.01 or less, and
                    ' any other line is treated as vertical. For example, the line
                    ' (0,50)-(100,50.005) moves the point (30,48) to (30,50). Z is always set to
                    ' 0.
                    If Math.Abs(oline.StartPoint.Y - oline.EndPoint.Y) <= 0.01 Then
                        InsertionPoint = New Point3d(InsertionPoint.X, oline.StartPoint.Y, 0)
                    Else
                        InsertionPoint = New Point3d(oline.StartPoint.X, InsertionPoint.Y, 0)
                    End If
                    Dim oCommand As New CCommand(oActiveDocument)
                    Aligment = oCommand.GetEnvelopeLinePosition(ts, oline)
                    oCommand = Nothing
                End If

                ts.Commit()
            Catch ex As Exception
                ts.Abort()
            End Try
        End Using
        Return Aligment
    End Function
    ''' <summary>
    ''' Add is always enabled. Edit and Delete are enabled only when a symbol is selected and
    ''' IsHyDrawPort returns False.
    ''' </summary>
    Private Sub ListViewPort_ControlListViewClick(sender As Object, SymbolSelected As Boolean, DWGSymbolExist As Boolean) Handles ListViewPort.ControlListViewClick
        Btn_AddPort.Enabled = True
        If SymbolSelected Then
            If Not IsHyDrawPort() Then
                Btn_DeletePort.Enabled = True
                Btn_EditPort.Enabled = True
            Else
                Btn_DeletePort.Enabled = False
                Btn_EditPort.Enabled = False
            End If

        Else
            Btn_DeletePort.Enabled = False
            Btn_EditPort.Enabled = False

        End If
    End Sub
    ''' <summary>
    ''' Double-clicking a symbol prepares insertion at a point the user picks. Here the panel state
    ''' is copied into the shared fields, and then the command is sent.
    ''' </summary>
    Private Sub ListViewPort_SymbolDoubleClick(imgName As String) Handles ListViewPort.SymbolDoubleClick
        ExternalPortSymbolName = imgName
        SetPortData()
        ' CBool of the CheckState gives False only for Unchecked; both Checked and Indeterminate
        ' count as middle-aligned.
        isMiddlechecked = CBool(ChkMiddleAligned.CheckState)
        AskForSymbolInsertionPoint = True
        SymbolInsertionPoint = Nothing

        TextSymbolReplace = String.Empty
        If Not ChkReplacePort.Checked Then
            TextSymbolReplace = String.Empty
        Else
            TextSymbolReplace = GetReplaceSymbolInfo()
        End If
        ' Focus moves to the AutoCAD main window so that the sent command runs in the drawing
        ' rather than in the panel.
        SetFocus(Autodesk.AutoCAD.ApplicationServices.Core.Application.MainWindow.Handle)
        SendCommand("InsertExtPort")

    End Sub


    ''' <summary>
    ''' A drop already supplies the insertion point, so the command is told not to prompt for one.
    ''' </summary>
    Private Sub ListViewPort_SymbolDroped(SymbolFileName As String, Point As Point3d) Handles ListViewPort.SymbolDroped
        ExternalPortSymbolName = SymbolFileName
        isMiddlechecked = CBool(ChkMiddleAligned.CheckState)

        AskForSymbolInsertionPoint = False
        SymbolInsertionPoint = Point
        SetPortData()
        SetFocus(Autodesk.AutoCAD.ApplicationServices.Core.Application.MainWindow.Handle)
        SendCommand("InsertExtPort")

    End Sub
    Private Sub SetPortData()
        ClearingPortData = True
        ' The clear choice is captured before the checkbox is reset below, so the InsertExtPort
        ' command still sees what the user selected.
        ClearPortData = ChkClearData.Checked
        ExternalPortItemID = TxtPortName.Text.Trim
        ' Rows 0 and 1 of column 1 hold the pressure and flow values. If either cell is empty,
        ' that field is set to an empty string.
        Try
            ExternalPortOpPressure = Convert.ToString(DataGridPort.Rows(0).Cells(1).Value)
            ExternalPortFlow = Convert.ToString(DataGridPort.Rows(1).Cells(1).Value)
        Catch ex As System.NullReferenceException
        End Try
        If ChkClearData.Checked Then
            ClearPortSelection()
            ChkClearData.Checked = False
        End If


        ClearingPortData = False
    End Sub


    ''' <summary>
    ''' Inserts the prepared port, uses only the shared fields set by the panel handlers, and
    ''' afterwards regenerates the entities found around the returned object.
    ''' </summary>
    <Autodesk.AutoCAD.Runtime.CommandMethod("InsertExtPort")> Public Sub InsertPortSymbol()
        ' In Visual Basic a Nothing string equals String.Empty, so this also exits when no symbol
        ' has ever been chosen.
        If ExternalPortSymbolName = String.Empty Then Exit Sub
        Dim objlic As New CLicenseCheck
        With objlic
            Dim sMessage As String = ""
            ' When the licence check fails, the command ends without inserting anything.
            If Not .CheckLicenseOnCommandRun(sMessage) Then
                objlic = Nothing
                Exit Sub
            End If
        End With

        objlic = Nothing
        Dim XDataID As New ObjectId
        Using ts As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction
            Try
                XDataID = InsertPort()
                ' The replace option is turned off after each insertion, so the next insertion
                ' does not replace a symbol unless the user checks it again.
                ChkReplacePort.Checked = False
                If ClearPortData Then oPortSizeList = Nothing
                ts.Commit()
            Catch ex As Exception
                ts.Abort()
            End Try
        End Using
        ' A null id means InsertPort threw or returned nothing, and in that case no regeneration
        ' is done.
        If XDataID.IsNull = False Then
            Dim oCommand As New CCommand(oActiveDocument)
            Dim oObjectIDCol = oCommand.SelectPolygonCrossing(XDataID)
            RegenEntity(oObjectIDCol)
            oCommand = Nothing
        End If
    End Sub


    ''' <summary>
    ''' Rebuilds either the subsystem category list or the component type list. The "all" entry
    ''' always goes first, and the previous selection is restored when it is still present.
    ''' </summary>
    Private Sub PopulateComponentType(ShowAllOption As Boolean, ForSubSystem As Boolean)
        If ErrorinConnection Then Exit Sub
        ' Both texts are read before the item lists are cleared, because clearing would lose the
        ' current selection.
        Dim CurrentCompType As String = CombCompType.Text
        Dim CurrentStackCategory As String = CombStackCategory.Text
        Dim oComponent = New ComponentData

        If oComponent.ErrorInConnection Then
            ErrorinConnection = True
            Exit Sub
        End If

        If ForSubSystem Then
            CombStackCategory.Items.Clear()

            Dim AllSubSystemItemTitle As String = resManager.GetString("AllSubSystemType")
            CombStackCategory.Items.Add(AllSubSystemItemTitle)
            oSubSystemType = oComponent.GetComponentTypesWithSymbol(Applicationid, ForSubSystem)

            If Not oSubSystemType Is Nothing Then
                For count As Integer = 0 To oSubSystemType.Rows.Count - 1
                    ' Column 1 of each row supplies the display text.
                    CombStackCategory.Items.Add(oSubSystemType.Rows(count)(1))
                Next
            End If

            Try
                If CurrentStackCategory.Trim <> String.Empty Then
                    CombStackCategory.Text = CurrentStackCategory
                Else
                    CombStackCategory.SelectedIndex = 0
                End If

                ' If the previous text matches no item, SelectedIndex is -1, so the list falls
                ' back to the "all" entry at index 0.
                If CombStackCategory.SelectedIndex < 0 Then
                    CombStackCategory.SelectedIndex = 0
                End If
            Catch ex As Exception
                CombStackCategory.SelectedIndex = 0
            End Try

        Else
            CombCompType.Items.Clear()

            Dim AllComponentItemTitle As String = resManager.GetString("AllComponentTypes")
            CombCompType.Items.Add(AllComponentItemTitle)

            If rbVESTOnlineData.Checked Then
                PopulateFPTComponentTypes()
            ElseIf RbtOEM.Checked Then
                PopulateFPTComponentTypes()
            Else
                PopulateLocalComponentTypes(oComponent)

            End If
            Try
                ' The earlier type is restored only when it is still one of the items; otherwise
                ' the list falls back to the "all" entry.
                If CurrentCompType.Trim <> String.Empty And CombCompType.Items.Contains(CurrentCompType) Then
                    CombCompType.Text = CurrentCompType
                Else
                    CombCompType.SelectedIndex = 0
                End If
            Catch ex As Exception
                CombCompType.SelectedIndex = 0
            End Try
        End If
        If Not oComponent Is Nothing Then
            oComponent.Dispose()
            oComponent = Nothing
        End If
    End Sub


    ''' <summary>
    ''' Loads the group and type tables for the selected source. Online data is fetched once and
    ''' cached by FPTComponentsFetched, while OEM data is fetched again on every call.
    ''' </summary>
    Private Sub GetOnlineComponents(Optional IsFirstTime As Boolean = False)

        If rbVESTOnlineData.Checked Then
            If FPTComponentsFetched = False Then
                Dim HydrawComponentService As New HyDrawComponentDataService()
                FPTComponentGroup = HydrawComponentService.GetCompTypeGroup(Applicationid, False, False, IsFirstTime)
                If Not FPTComponentGroup Is Nothing Then
                    ' Online types are loaded when at least one group row comes back, as OEM
                    ' types below are.
                    If FPTComponentGroup.Rows.Count > 0 Then
                        FPTComponentType = HydrawComponentService.GetTableData("ComponentTypes")
                    End If
                End If

                HydrawComponentService = Nothing
                FPTComponentsFetched = True
            End If
        ElseIf RbtOEM.Checked Then
            If Not OEMManufacturerCombobox Is Nothing AndAlso Not hydrawOEMServices Is Nothing Then
                ' The OEM database is chosen by the manufacturer combo's SelectedIndex, so that
                ' combo must already hold a valid selection.
                OEMCompGroup = hydrawOEMServices.GetComponentTypeGroupOEM(OEMLibList.GetOEMDatabaseName(OEMManufacturerCombobox.SelectedIndex), OEMApplicationID, False, False)
                If Not OEMCompGroup Is Nothing Then
                    If OEMCompGroup.Rows.Count > 0 Then
                        OEMCompType = hydrawOEMServices.GetComponentTypeTableOEM(OEMLibList.GetOEMDatabaseName(OEMManufacturerCombobox.SelectedIndex))
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Adds local component types to CombCompType, which the caller has already cleared and seeded
    ''' with the "all" entry.
    ''' </summary>
    Private Sub PopulateLocalComponentTypes(dataComponent As ComponentData)

        If CombCompGroup.Text <> resManager.GetString("AllComponentGroups") Then
            Dim Group As String = dataComponent.GetComponentGroupInternalName(CombCompGroup.Text)
            ' An empty internal name for the chosen group falls back to every type with a symbol
            ' for the current IsSubSystem setting.
            If Group.Trim = "" Then
                oComponentType = dataComponent.GetComponentTypesWithSymbol(Applicationid, IsSubSystem)
            Else
                oComponentType = dataComponent.GetComponentTypeFromComponentGroup(Group, Applicationid)
            End If

            If Not oComponentType Is Nothing Then
                For count As Integer = 0 To oComponentType.Rows.Count - 1
                    ' The group lookup takes its display text from column 0, while the all-types
                    ' table below uses column 1.
                    CombCompType.Items.Add(oComponentType.Rows(count)(If(Group.Trim = "", 1, 0)))
                Next
                ' Index 0 is the "all" entry added by the caller, and the caller then resets the
                ' selection again.
                CombCompType.SelectedIndex = 0
            End If
        Else
            oComponentType = dataComponent.GetComponentTypesWithSymbol(Applicationid, IsSubSystem)
            If Not oComponentType Is Nothing Then
                For count As Integer = 0 To oComponentType.Rows.Count - 1
                    CombCompType.Items.Add(oComponentType.Rows(count)(1))
                Next
            End If

        End If

    End Sub


End Class
