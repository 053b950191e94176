Imports System.Data.OleDb
Imports System.Data
Imports Microsoft.VisualBasic.Interaction
Imports Microsoft.VisualBasic.ApplicationServices
Imports Microsoft.VisualBasic

Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports OpenMode = Autodesk.AutoCAD.DatabaseServices.OpenMode
Imports Autodesk.AutoCAD.DatabaseServices.DatabaseReactorFramework
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports System.Drawing
Imports System.Text
Imports System.Windows.Forms
Imports System.Math
Imports HyDrawCAD2024_Utility
Imports HyDrawCAD_ObjectsManager
Imports HyDrawCAD_Connections
Imports HyDrawCAD_SystemManager
Imports ObvaRia

Partial Public Class SchematicCheck
    Inherits System.Windows.Forms.Form

#Region " Form Declared  Memebers "
#End Region

    ''' <summary>
    ''' Draws an error dot at a port's world position, reading the dot geometry from ErrorDot.dwg
    ''' beside the plug-in assembly; if that file is missing it writes a localized message and
    ''' inserts nothing.
    ''' </summary>
    Public Sub InsertErrorDot(ByVal SymbolObjID As ObjectId, ByVal PortBlockObjID As ObjectId)
        Dim strBlockName As String = "SchematicCheckErrorDot"
        Dim oCUtility As New CUtility
        Dim DrawingPath As String = My.Application.Info.DirectoryPath + "\" + "ErrorDot.dwg"
        If IO.File.Exists(DrawingPath) = False Then
            oDoc.Editor.WriteMessage(oResManager.GetString("ErrorFlagDrawingNotExist") + vbLf)
            Exit Sub
        End If
        Dim acTrans As Transaction = oDoc.Database.TransactionManager.StartTransaction
        ' The document is locked for writing because the window is modeless and does not run
        ' inside a command context.
        Dim oDocLock As DocumentLock = oDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Try
            Dim acBlkTbl As BlockTable = acTrans.GetObject(oDoc.Database.BlockTableId, OpenMode.ForRead)
            Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            Dim ErrorFlagBlockID As Autodesk.AutoCAD.DatabaseServices.ObjectId
            ' The dot definition is imported only once per drawing; later calls reuse the block
            ' found by name.
            If acBlkTbl.Has(strBlockName) Then
                Dim ErrorFlagBlockRcd As BlockTableRecord = acTrans.GetObject(acBlkTbl(strBlockName), OpenMode.ForRead)
                ErrorFlagBlockID = ErrorFlagBlockRcd.Id
            Else
                Using tmpDatabase As New Database(False, True)
                tmpDatabase.ReadDwgFile(DrawingPath, IO.FileShare.Read, True, "")
                ' Inserts the dot drawing as a new block definition in this drawing, then renames
                ' it below so the Has check above finds it on the next call.
                ErrorFlagBlockID = oDoc.Database.Insert(String.Empty, tmpDatabase, True)
                End Using
                Dim ErrorFlagBlockRcd As BlockTableRecord = acTrans.GetObject(ErrorFlagBlockID, OpenMode.ForWrite)
                ErrorFlagBlockRcd.Name = strBlockName
                ErrorFlagBlockRcd.Dispose()
            End If
            Dim SymbolBlkRef As BlockReference = acTrans.GetObject(SymbolObjID, OpenMode.ForWrite)
            Dim PortBlkRef As BlockReference = acTrans.GetObject(PortBlockObjID, OpenMode.ForRead)
            ' The port block sits inside the symbol definition, so its position is in block
            ' coordinates; transforming by the symbol's BlockTransform gives the model-space
            ' point, e.g. a port at (1,0) in a symbol inserted at (100,50) with no rotation or
            ' scale lands at (101,50).
            Dim oPos As Geometry.Point3d = PortBlkRef.Position.TransformBy(SymbolBlkRef.BlockTransform)
            Dim acBlkRef As BlockReference = New BlockReference(oPos, ErrorFlagBlockID)
            ' Copying the symbol's scale keeps the dot proportional to the symbol it flags.
            acBlkRef.ScaleFactors = SymbolBlkRef.ScaleFactors
            acBlkTblRec.AppendEntity(acBlkRef)
            acTrans.AddNewlyCreatedDBObject(acBlkRef, True)
            AddXdataToErrorDot(acTrans, acBlkRef)
            acTrans.Commit()
        Catch ex As System.Exception
            acTrans.Abort()
            oDoc.Editor.WriteMessage(ex.Message + vbLf)
        Finally
            oDocLock.Dispose()
            acTrans.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Tags an error dot with extended data under its own application name, so dots can be told
    ''' apart from other blocks, for example by a selection filter on that name as the terminator
    ''' search does.
    ''' </summary>
    Private Sub AddXdataToErrorDot(ByVal acTrans As Transaction, ByVal ErrorDotBlkRef As BlockReference)
        Try
            Dim RegisteredAppTable As RegAppTable
            RegisteredAppTable = acTrans.GetObject(oDoc.Database.RegAppTableId, OpenMode.ForWrite)
            ' XData can only be attached under an application name registered in the RegAppTable,
            ' so the name is registered on first use in a drawing.
            If RegisteredAppTable.Has("SchematicCheckErrorDot") = False Then
                Dim newRegAppRecord As New RegAppTableRecord
                newRegAppRecord.Name = "SchematicCheckErrorDot"
                RegisteredAppTable.Add(newRegAppRecord)
                acTrans.AddNewlyCreatedDBObject(newRegAppRecord, True)
            End If

            ' Group code 1001 carries the registered application name and 1000 a string value;
            ' both hold the same text.
            Dim resBuf As New ResultBuffer(New TypedValue(1001, "SchematicCheckErrorDot"), New TypedValue(1000, "SchematicCheckErrorDot"))
            ErrorDotBlkRef.XData = resBuf
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Walks model space once and fills objCollection and BlkRefCollection; oSymbolproperty must be
    ''' set beforehand because envelope polylines are recognised through it.
    ''' </summary>
    Private Sub GetSelection()
        Dim acCurDb As Database = oDoc.Database
        Dim acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()
        With acTrans
            Try
                ' Get the block table from the drawing
                Dim acBlkTbl As BlockTable
                acBlkTbl = acTrans.GetObject(acCurDb.BlockTableId, OpenMode.ForRead)

                ' Get the model space block 
                Dim acBlkTblRec As BlockTableRecord
                acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)
                BlkRefCollection = New Collection
                For Each objID In acBlkTblRec
                    Dim oEntity As Entity = acTrans.GetObject(objID, OpenMode.ForRead)
                    If TypeOf (oEntity) Is BlockReference Then
                        objCollection.Add(objID)
                        BlkRefCollection.Add(oEntity)
                    ElseIf TypeOf (oEntity) Is Polyline Then
                        If oSymbolproperty.IsEnvelope(oEntity) Then
                            BlkRefCollection.Add(oEntity)
                        End If
                        objCollection.Add(objID)
                    End If
                Next
                acTrans.Commit()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                acTrans.Abort()
            Finally
                acTrans.Dispose()
            End Try
        End With
    End Sub
    Private Sub SchematicCheck_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        UnhighlightAllConnection()
        If Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.CurrentDocument IsNot Nothing Then
            ' The view is restored only when the active drawing is still the one that was checked,
            ' so closing the window after switching drawings leaves the other drawing's view
            ' untouched.
            If Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.CurrentDocument = oDoc Then
                oDoc.Editor.SetCurrentView(oView)
            End If
        End If
    End Sub
    Private Sub SchematicCheck_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        myInstance = Nothing
    End Sub
    Private Sub SchematicCheck_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The report strips are 24 pixels tall at standard DPI, scaled here so they keep their
        ' proportion on high-DPI screens.
        Me.PortsUC.Height = CInt(ChangeDimValueAccordingToDPI(24, Me))
        Me.ComponentsUC.Height = CInt(ChangeDimValueAccordingToDPI(24, Me))
        Me.ConUC.Height = CInt(ChangeDimValueAccordingToDPI(24, Me))
        Me.EnvelopesUC.Height = CInt(ChangeDimValueAccordingToDPI(24, Me))


        Me.PortsUC.lblTitle.ImageIndex = 0
        Me.ComponentsUC.lblTitle.ImageIndex = 0
        Me.ConUC.lblTitle.ImageIndex = 0
        Me.EnvelopesUC.lblTitle.ImageIndex = 0

        ' Check options are restored from the saved user settings each time the window loads.
        chkZoom.Checked = My.Settings.Zoom
        ChkComponents.Checked = My.Settings.Components
        ChkConnections.Checked = My.Settings.Connection
        ChkPorts.Checked = My.Settings.Ports
        ChkEnvelope.Checked = My.Settings.Envelopes

        ' Replaces the control captions and window title with strings from the localization
        ' resources.
        oResManager.UpdateFromResourceFile(Me.Controls, Text)

    End Sub
    Private Sub chkZoom_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkZoom.CheckedChanged
        ' The zoom option is written to settings as soon as it changes, so the next session starts
        ' with the same choice.
        My.Settings.Zoom = chkZoom.Checked
    End Sub
    ''' <summary>
    ''' Clearing the grid selection when focus moves away keeps a row from staying highlighted in a
    ''' report that is no longer active.
    ''' </summary>
    Private Sub ComponentsUC_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComponentsUC.Leave
        ComponentsUC.ShowReportDatagrid.ClearSelection()
    End Sub
    Private Sub ConUC_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles ConUC.Leave
        ConUC.ShowReportDatagrid.ClearSelection()
    End Sub

    Private Sub PortsUC_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles PortsUC.Leave
        PortsUC.ShowReportDatagrid.ClearSelection()
    End Sub
    Private Sub EnvelopesUC_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles EnvelopesUC.Leave
        EnvelopesUC.ShowReportDatagrid.ClearSelection()
    End Sub

    Private Sub SchematicCheck_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Call CUtility.GetFormLocationAsPerScreen(Me)
    End Sub
    ''' <summary>
    ''' True when the point lies on an edge of some other symbol's box; coordinates are rounded to
    ''' three decimals and an edge counts as hit within 0.01, e.g. X=5, Y=2.004 against a box
    ''' spanning X 0 to 10 with YMin=2 gives |2.004−2|=0.004&lt;0.01, so True.
    ''' </summary>
    Private Function IsPointOnShapeBoundingBox(ByVal blkRef As BlockReference, ByVal X As Double, ByVal Y As Double) As Boolean
        For Each oalignmentBox As AlignmentBoxData In SymbolBoundingBoxColl
            ' The symbol's own box is skipped, since its ports always lie on or inside it.
            If oalignmentBox.ShapeHandle = blkRef.Handle.ToString Then Continue For

            ' First test: X within the box's horizontal span and Y on the bottom or top edge.
            If Math.Round(X, 3) >= Math.Round(oalignmentBox.XMin, 3) And Math.Round(X, 3) <= Math.Round(oalignmentBox.XMax, 3) Then
                If Math.Abs(Math.Round(Y, 3) - Math.Round(oalignmentBox.YMin, 3)) < 0.01 Then
                    Return True
                ElseIf Math.Abs(Math.Round(Y, 3) - Math.Round(oalignmentBox.YMax, 3)) < 0.01 Then
                    Return True
                End If
            End If
            ' Second test: Y within the vertical span and X on the left or right edge; a point
            ' strictly inside the box, away from every edge, returns False.
            If Math.Round(Y, 3) >= Math.Round(oalignmentBox.YMin, 3) And Math.Round(Y, 3) <= Math.Round(oalignmentBox.YMax, 3) Then
                If Math.Abs(Math.Round(X, 3) - Math.Round(oalignmentBox.XMin, 3)) < 0.01 Then
                    Return True
                ElseIf Math.Abs(Math.Round(X, 3) - Math.Round(oalignmentBox.XMax, 3)) < 0.01 Then
                    Return True
                End If
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Visits every nested port in the symbol's definition and, for each one that has no connection
    ''' record or terminator and does not touch another symbol's box edge, reads its PORT_NAME
    ''' attribute value.
    ''' </summary>
    Private Sub CheckSymbolPortConnection(ByVal blkRef As BlockReference, ByVal oConnections As Connections)
        Dim acTrans As Transaction = oDoc.Database.TransactionManager.StartTransaction()
        Try
            Dim btr As BlockTableRecord = acTrans.GetObject(blkRef.BlockTableRecord, OpenMode.ForRead)
            Dim btrEnum As Autodesk.AutoCAD.DatabaseServices.BlockTableRecordEnumerator
            btrEnum = btr.GetEnumerator
            While btrEnum.MoveNext()
                Dim obj As DBObject = acTrans.GetObject(btrEnum.Current, OpenMode.ForRead)
                If TypeOf (obj) Is BlockReference Then
                    Dim PortBlockRef As BlockReference = obj
                    ' Nested blocks other than the port block, such as decorations inside the
                    ' symbol, are ignored.
                    If PortBlockRef.Name.ToUpper = SymbolPortBlockName Then

                        Dim oPosition As Point3d = PortBlockRef.Position.TransformBy(blkRef.BlockTransform)
                        'Check the connection point of port falls in symbol or not
                        If IsSymbolPortConnected(blkRef, PortBlockRef, oConnections) = False Then
                            If IsPointOnShapeBoundingBox(blkRef, oPosition.X, oPosition.Y) = False Then
                                Dim strPortName As String = ""
                                Dim oBlockCollection As AttributeCollection = PortBlockRef.AttributeCollection
                                For i As Integer = 0 To oBlockCollection.Count - 1
                                    Dim attRef As AttributeReference = acTrans.GetObject(oBlockCollection(i), OpenMode.ForRead)
                                    If attRef.Tag = "PORT_NAME" Then
                                        strPortName = attRef.TextString
                                    End If
                                Next
                            End If
                        End If
                    End If
                End If
            End While
            acTrans.Commit()
        Catch ex As System.Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' A port counts as connected when either end of a connection record names both this port and
    ''' this symbol, or else when a terminator block touches a circle of radius 0.01 drawn around
    ''' the port's model-space point.
    ''' </summary>
    Public Function IsSymbolPortConnected(ByVal SymbolBlk As Autodesk.AutoCAD.DatabaseServices.BlockReference, ByVal PortBlockRef As Autodesk.AutoCAD.DatabaseServices.BlockReference, ByVal oConnections As Connections) As Boolean

        Dim Ac_Trs As Transaction
        Dim Result As Boolean = False
        Ac_Trs = oDoc.Database.TransactionManager.StartTransaction()
        Dim ipoints As New Point3dCollection
        Dim aIntArray As New IntPtr()
        Dim myBlockReference As BlockReference
        Try
            aIntArray = Nothing
            Dim Pt As Point3d = PortBlockRef.Position.TransformBy(SymbolBlk.BlockTransform)
            ' Circle of radius 10/1000 = 0.01 drawing units around the port, used only as an
            ' intersection probe and never added to the drawing.
            Using myCircle As New Circle(Pt, Vector3d.ZAxis, 10 / 1000)

            For Each oconObj As Connection In oConnections.Connections.Values
                If oconObj.EndConnectedToPortID.Equals(PortBlockRef.ObjectId) And oconObj.EndConnectedToSymbolID.Equals(SymbolBlk.ObjectId) Then
                    Result = True
                    Exit For
                End If
                If oconObj.StartConnectedToPortID.Equals(PortBlockRef.ObjectId) And oconObj.StartConnectedToSymbolID.Equals(SymbolBlk.ObjectId) Then
                    Result = True
                    Exit For
                End If
            Next
            If Not Result Then
                If TerminatorsID Is Nothing Then
                    TerminatorsID = New ObjectIdCollection
                    Dim typVal(0) As TypedValue
                    typVal.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "HyDrawTerminator"), 0)
                    Dim ofilter As SelectionFilter = New SelectionFilter(typVal)
                    ' Filtering on the registered application name picks up every terminator in
                    ' the drawing at once; when nothing matches the selection value is Nothing and
                    ' the cache stays empty.
                    Dim selectionRes As PromptSelectionResult = oDoc.Editor.SelectAll(ofilter)

                    Dim selectionSet As SelectionSet = selectionRes.Value
                    If selectionSet Is Nothing Then
                    Else
                        Dim ObjIds As ObjectId() = selectionSet.GetObjectIds
                        If ObjIds.Count >= 1 Then
                            For Each ObjID As ObjectId In ObjIds
                                TerminatorsID.Add(ObjID)
                            Next
                        End If
                    End If
                End If
                For Each oblkObjID As ObjectId In TerminatorsID
                    myBlockReference = TryCast(Ac_Trs.GetObject(oblkObjID, OpenMode.ForRead), BlockReference)
                    If myBlockReference Is Nothing Then
                        Continue For
                    End If
                    ' Intersection is tested on both operands, so only a terminator whose geometry
                    ' actually crosses the small circle counts.
                    myBlockReference.IntersectWith(myCircle, Intersect.OnBothOperands, ipoints, aIntArray, aIntArray)
                    If ipoints.Count > 0 Then
                        Result = True
                        Exit For
                    End If
                Next
            End If
            End Using
            Ac_Trs.Commit()
        Catch ex As System.Exception

            Ac_Trs.Abort()
            oDoc.Editor.WriteMessage(ex.Message + vbLf)
        Finally
            Ac_Trs.Dispose()


        End Try
        Return Result

    End Function
    ''' <summary>
    ''' Compares the best-fit extents of blkRef1 with those of every other non-envelope entity in
    ''' BlkRefCollection and returns True at the first pair that ISStackedSymbol judges overlapping
    ''' within oTolerance.
    ''' </summary>
    Private Function IsSymbolStacked1(ByVal blkRef1 As BlockReference, ByVal oTolerance As Double) As Boolean
        Dim col As New Collection, blkRef2 As BlockReference, blkExtent As Autodesk.AutoCAD.DatabaseServices.Extents3d
        Dim blkMax1(1) As Double, blkMin1(1) As Double, blkMax2(1) As Double, blkMin2(1) As Double, col1 As New Collection
        Dim oTr1 As Autodesk.AutoCAD.DatabaseServices.OpenCloseTransaction = oDoc.Database.TransactionManager.StartOpenCloseTransaction
        Try
            If col.Contains(blkRef1.ObjectId.ToString) = False Then
                blkExtent = blkRef1.GeometryExtentsBestFit
                ' Index 0 holds X and index 1 holds Y for the maximum and minimum corners.
                blkMax1(0) = blkExtent.MaxPoint.X
                blkMax1(1) = blkExtent.MaxPoint.Y
                blkMin1(0) = blkExtent.MinPoint.X
                blkMin1(1) = blkExtent.MinPoint.Y

                For Each oEntity As Entity In BlkRefCollection
                    ' Envelope polylines are skipped, so every entity cast to BlockReference below
                    ' comes from the block references GetSelection collected.
                    Dim oOpenEntity As Entity = oTr1.GetObject(oEntity.ObjectId, OpenMode.ForRead)
                    If oSymbolproperty.IsEnvelope(oOpenEntity) Then
                        Continue For
                    End If
                    blkRef2 = oOpenEntity
                    ' A symbol is never compared with itself.
                    If blkRef1.ObjectId.Equals(blkRef2.ObjectId) Then Continue For
                    If col.Contains(blkRef2.ObjectId.ToString) Then Continue For
                    blkExtent = blkRef2.GeometryExtentsBestFit
                    blkMax2(0) = blkExtent.MaxPoint.X
                    blkMax2(1) = blkExtent.MaxPoint.Y
                    blkMin2(0) = blkExtent.MinPoint.X
                    blkMin2(1) = blkExtent.MinPoint.Y
                    Dim oResult As Boolean = ISStackedSymbol(blkMax1, blkMin1, blkMax2, blkMin2, oTolerance)
                    If oResult = True Then
                        col.Add(blkRef2, blkRef2.ObjectId.ToString)
                        Return True
                    End If
                Next
            End If
            oTr1.Commit()
        Catch
            oTr1.Abort()
        Finally
            If Not oTr1 Is Nothing Then oTr1.Dispose()
        End Try
        Return False
    End Function
End Class
