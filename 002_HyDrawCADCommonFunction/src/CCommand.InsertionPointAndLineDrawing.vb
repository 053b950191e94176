Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports HyDrawCAD2024_Utility
Namespace Global.HyDrawCAD_CommonFunction

Partial Public Class CCommand

    ''' <summary>
    ''' Creates the tagged insertion point only when none exists yet. When editing a library
    ''' part, the point goes at the drawing's INSBASE. In English units, non-SUBSYSTEM libraries
    ''' also divide that point by 25.4, so INSBASE (254,127,0) becomes (10,5,0). A SUBSYSTEM
    ''' library keeps INSBASE as it is. Outside library editing, the point stays at the origin.
    ''' PointSize starts at 1.0, or 1/25.4 in English units, and later becomes PDSIZE.
    ''' </summary>
    Public Shared Sub InsertPointerAtInsertionPoint(ByVal IsLibraryEdit As Boolean, ByVal LibraryType As String)
        Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument()
        Dim PlantSetting As Settings = CUtility.ReadData(acDoc)
        Dim acCurDb As Database = acDoc.Database()
        Dim insertionPoint As Point3d = New Point3d
        Dim PointSize As Double = 1.0
        If IsLibraryEdit Then
            insertionPoint = acCurDb.Insbase
            If PlantSetting.DrawingUnit = Settings.EnumUnitType.English Then
                PointSize = PointSize / 25.4
                If Not LibraryType.ToUpperInvariant = "SUBSYSTEM" Then insertionPoint = insertionPoint / 25.4
            End If
        Else
            If PlantSetting.DrawingUnit = Settings.EnumUnitType.English Then PointSize = PointSize / 25.4
        End If
        Dim acDocLock As DocumentLock = acDoc.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Try
            Try
                ' A non-null id means a marker already exists, so nothing is added and the
                ' committed transaction changes nothing.
                If CheckLibraryInsertionPointPresent(acDoc, acTrans).IsNull Then
                    Dim acBlkTbl As BlockTable = acTrans.GetObject(acCurDb.BlockTableId, OpenMode.ForRead)
                    Dim acAttBlkTblRec As BlockTableRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    Dim acPoint As DBPoint = New DBPoint(insertionPoint)
                    acPoint.SetDatabaseDefaults()
                    acAttBlkTblRec.AppendEntity(acPoint)
                    acTrans.AddNewlyCreatedDBObject(acPoint, True)
                    ' XData is written before PDMODE and PDSIZE are set just below, so it
                    ' records the values that were in effect before this call.
                    InsertXDataInInsertionPoint(acDoc, acTrans, acPoint)
                    ' Mode 98 and the unit-scaled size set the display style for every point
                    ' in the drawing, not just this marker.
                    acCurDb.Pdmode = 98
                    acCurDb.Pdsize = PointSize
                End If
                acTrans.Commit()
            Catch
                acTrans.Abort()
            End Try
        Finally
            acTrans.Dispose()
            acDocLock.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Tags the point so that CheckLibraryInsertionPointPresent can find it again. An XData
    ''' application name must be in the RegApp table before it is used, so the name is
    ''' registered on first use within the caller's transaction. The buffer holds the name
    ''' followed by two reals: the current PDMODE and PDSIZE.
    ''' </summary>
    Private Shared Sub InsertXDataInInsertionPoint(ByVal acDoc As Document, ByVal acTrans As Transaction, ByVal acPoint As DBPoint)
        Dim acRegAppTbl As RegAppTable
        ' ObjectId.GetObject opens through the top transaction, which here is the caller's
        ' acTrans, so the table and the new record commit or abort with it.
        acRegAppTbl = acDoc.Database.RegAppTableId.GetObject(OpenMode.ForRead)
        If Not acRegAppTbl.Has("InsertionPoint") Then

            acRegAppTbl.UpgradeOpen()

            Dim acRegAppTblRec As RegAppTableRecord = New RegAppTableRecord()
            acRegAppTblRec.Name = "InsertionPoint"

            acRegAppTbl.Add(acRegAppTblRec)
            acTrans.AddNewlyCreatedDBObject(acRegAppTblRec, True)
        End If
        Dim rb As ResultBuffer = New ResultBuffer()
        rb.Add(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), "InsertionPoint"))
        rb.Add(New TypedValue(CInt(DxfCode.ExtendedDataReal), acDoc.Database.Pdmode))
        rb.Add(New TypedValue(CInt(DxfCode.ExtendedDataReal), acDoc.Database.Pdsize))

        If Not acPoint.IsWriteEnabled Then acPoint.UpgradeOpen()
        acPoint.XData = rb
        ' Leaves the point open for read again. The caller still commits it.
        acPoint.DowngradeOpen()
    End Sub

    ''' <summary>
    ''' Prompts for a point and moves the existing marker there. If no marker exists, it creates
    ''' one the same way InsertPointerAtInsertionPoint does, with unit-scaled size and XData.
    ''' Cancelling or escaping the prompt returns before any lock or transaction is taken.
    ''' </summary>
    Public Shared Sub ChangeInsertionPoint()
        Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument()
        Dim acCurDb As Database = acDoc.Database()
        Dim insertionPoint As Point3d = New Point3d
        Dim RM As New VestLocalization.ResManager
        Dim Ptres As PromptPointResult = acDoc.Editor.GetPoint(RM.GetString("SelectInsertionPoint"))
        If Ptres.Status <> PromptStatus.OK Then Exit Sub
        insertionPoint = Ptres.Value
        Dim acDocLock As DocumentLock = acDoc.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Try
            Try
                Dim acPoint As DBPoint
                Dim acPointID As ObjectId = CheckLibraryInsertionPointPresent(acDoc, acTrans)
                If acPointID.IsNull Then
                    Dim PointSize As Double = 1.0
                    Dim PlantSetting As Settings = CUtility.ReadData(acDoc)
                    If PlantSetting.DrawingUnit = Settings.EnumUnitType.English Then PointSize = PointSize / 25.4
                    Dim acBlkTbl As BlockTable = acTrans.GetObject(acCurDb.BlockTableId, OpenMode.ForRead)
                    Dim acAttBlkTblRec As BlockTableRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    acPoint = New DBPoint(insertionPoint)
                    acPoint.SetDatabaseDefaults()
                    acAttBlkTblRec.AppendEntity(acPoint)
                    acTrans.AddNewlyCreatedDBObject(acPoint, True)
                    InsertXDataInInsertionPoint(acDoc, acTrans, acPoint)
                    acCurDb.Pdmode = 98
                    acCurDb.Pdsize = PointSize
                Else
                    ' Only Position changes here. The XData and the PDMODE and PDSIZE settings
                    ' stay as they were when the marker was created.
                    acPoint = acTrans.GetObject(acPointID, OpenMode.ForWrite)
                    acPoint.Position = insertionPoint
                End If
                acTrans.Commit()
            Catch
                acTrans.Abort()
            End Try
        Finally
            acTrans.Dispose()
            acDocLock.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the Data of the Xrecord stored under XRecordName in the extension dictionary of
    ''' the named objects dictionary. It returns Nothing when there is no active document or no
    ''' extension dictionary. It also returns Nothing when the key is missing, because GetAt
    ''' then throws and the catch abandons the lookup.
    ''' </summary>
    Public Shared Function ReadDocumentXData(ByVal XRecordName As String) As ResultBuffer
        Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim rb As ResultBuffer = Nothing
        If (Nothing IsNot acDoc) Then
            ' An open/close transaction reads the objects without joining any transaction
            ' already running on the database.
            Using acTrans As OpenCloseTransaction = acDoc.Database.TransactionManager.StartOpenCloseTransaction()
                Try
                    Dim MainDictionary As DBDictionary = acTrans.GetObject(acDoc.Database.NamedObjectsDictionaryId, OpenMode.ForRead)
                    Dim sDictID As ObjectId = MainDictionary.ExtensionDictionary()
                    If Not sDictID.IsNull Then
                        Dim sDict As DBDictionary = acTrans.GetObject(sDictID, OpenMode.ForRead)

                        Dim DocRecord As Xrecord = acTrans.GetObject(sDict.GetAt(XRecordName), OpenMode.ForRead)
                        rb = DocRecord.Data
                    End If
                    acTrans.Commit()
                Catch
                    acTrans.Abort()
                End Try
            End Using
        End If
        Return rb
    End Function
    ''' <summary>
    ''' Walks model space and returns the id of the first DBPoint that carries "InsertionPoint"
    ''' XData, or ObjectId.Null if there is none. Every entity is opened for read inside the
    ''' caller's transaction, so the cost grows with the size of model space. Any error during
    ''' the scan is swallowed and gives the same Null result as "not found".
    ''' </summary>
    Private Shared Function CheckLibraryInsertionPointPresent(ByVal doc As Document, ByVal acTrans As Transaction) As ObjectId
        Dim InsertID As New ObjectId
        Try
            Dim acBlkTbl As BlockTable = acTrans.GetObject(doc.Database.BlockTableId, OpenMode.ForRead)
            Dim acAttBlkTblRec As BlockTableRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)
            Dim acObjects As BlockTableRecordEnumerator = acAttBlkTblRec.GetEnumerator()
            Do While acObjects.MoveNext()
                Dim acDBObject As DBObject = acTrans.GetObject(acObjects.Current, OpenMode.ForRead)
                If TypeOf (acDBObject) Is DBPoint Then
                    Dim rb As ResultBuffer = acDBObject.GetXDataForApplication("InsertionPoint")
                    If rb IsNot Nothing Then
                        ' The first match wins. Callers create a marker only when this returns
                        ' Null, so normally there is just one.
                        InsertID = acDBObject.ObjectId
                        Exit Do
                    End If
                End If
            Loop
        Catch ex As Exception
        End Try

        Return InsertID
    End Function
    ''' <summary>
    ''' Runs an interactive LINE command on layer ISO_LIN_FLU and puts the previous current
    ''' layer back afterwards. When isDashed is set, new entities also get the DASHED linetype,
    ''' and the earlier CELTYPE is restored after the command. Editor.Command runs synchronously
    ''' and returns only when the user ends LINE, which is why the restore steps that follow it
    ''' run after drawing.
    ''' </summary>
    Public Shared Sub DrawFluidLine(ByVal isDashed As Boolean)
        Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim acDocLock As DocumentLock = acDoc.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Dim newLayerId As ObjectId = New ObjectId
        Dim oldCteltype As String = ""
        Dim FluidLine As String = "FLUIDLINELINE"
        Try
            Try
                Dim acLyrTbl As LayerTable
                acLyrTbl = acTrans.GetObject(acDoc.Database.LayerTableId, OpenMode.ForRead)
                ' Indexing the layer table throws if ISO_LIN_FLU does not exist. That happens
                ' before CELTYPE or CLAYER change, so the catch leaves both untouched.
                Dim acLyrTblRec As LayerTableRecord = acTrans.GetObject(acLyrTbl("ISO_LIN_FLU"), OpenMode.ForRead)
                ' The current layer is saved here and reassigned after the command, so the
                ' user's layer survives the call.
                newLayerId = acDoc.Database.Clayer
                If isDashed Then
                    FluidLine = "DASHEDFLUIDLINELINE"
                    oldCteltype = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("CELTYPE")
                    Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("CELTYPE", "DASHED")
                End If
                Try
                    acDoc.Database.Clayer = acLyrTbl("ISO_LIN_FLU")
                    acDoc.Editor.Command("_.LINE")
                Finally
                    If isDashed Then Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("CELTYPE", oldCteltype)
                    acDoc.Database.Clayer = newLayerId
                End Try
                acTrans.Commit()
            Catch ex As Exception
                acTrans.Abort()
            End Try
        Finally
            acTrans.Dispose()
            acDocLock.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Same flow as DrawFluidLine without the linetype switch. It sets ISO_LIN_UNI current,
    ''' runs LINE synchronously and restores the saved layer.
    ''' </summary>
    Public Shared Sub DrawUniversalLine()
        Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim acDocLock As DocumentLock = acDoc.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Dim newLayerId As ObjectId = New ObjectId
        Try
            Try
                Dim acLyrTbl As LayerTable
                acLyrTbl = acTrans.GetObject(acDoc.Database.LayerTableId, OpenMode.ForRead)
                newLayerId = acDoc.Database.Clayer
                Try
                    acDoc.Database.Clayer = acLyrTbl("ISO_LIN_UNI")
                    acDoc.Editor.Command("_.LINE")
                Finally
                    acDoc.Database.Clayer = newLayerId
                End Try
                acTrans.Commit()
            Catch ex As Exception

                acTrans.Abort()
            End Try
        Finally
            acTrans.Dispose()
            acDocLock.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Runs the RECTANG command with CELTYPE set to DASHDOT on layer ISO_LIN_ASS. Both settings
    ''' are restored after the command returns. That gives the envelope outline a dash-dot look
    ''' without changing the user's settings once drawing ends.
    ''' </summary>
    Public Shared Sub DrawEnvelopeLine()
        Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim acDocLock As DocumentLock = acDoc.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Dim newLayerId As ObjectId = New ObjectId
        Dim oldCteltype As String = ""
        Try
            Try
                Dim acLyrTbl As LayerTable
                acLyrTbl = acTrans.GetObject(acDoc.Database.LayerTableId, OpenMode.ForRead)
                newLayerId = acDoc.Database.Clayer
                oldCteltype = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("CELTYPE")
                Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("CELTYPE", "DASHDOT")
                Try
                    acDoc.Database.Clayer = acLyrTbl("ISO_LIN_ASS")
                    acDoc.Editor.Command("_.RECTANG")
                Finally
                    Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("CELTYPE", oldCteltype)
                    acDoc.Database.Clayer = newLayerId
                End Try
                acTrans.Commit()
            Catch ex As Exception
                acTrans.Abort()
            End Try
        Finally
            acTrans.Dispose()
            acDocLock.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Runs the TEXT command with ISO_TEX_DES as the current layer, then restores the layer
    ''' that was current before.
    ''' </summary>
    Public Shared Sub DrawText()
        Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim acDocLock As DocumentLock = acDoc.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Dim newLayerId As ObjectId = New ObjectId
        Dim acLyrTbl As LayerTable
        Dim res As Autodesk.AutoCAD.EditorInput.Editor.CommandResult
        Try
            Try
                acLyrTbl = acTrans.GetObject(acDoc.Database.LayerTableId, OpenMode.ForRead)
                newLayerId = acDoc.Database.Clayer
                acDoc.Database.Clayer = acLyrTbl("ISO_TEX_DES")
                acDoc.Editor.Command("_.TEXT")
                acDoc.Database.Clayer = newLayerId
                acTrans.Commit()
            Catch ex As Exception
                acTrans.Abort()
            End Try
        Finally
            acTrans.Dispose()
            acDocLock.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Planar distance that ignores Z. For (0,0,5) and (3,4,0) it returns 5.
    ''' </summary>
    Private Shared Function DistanceFromPoint(ByVal Pt1 As Point3d, ByVal Pt2 As Point3d) As Double
        Return Math.Abs(Math.Sqrt((((Pt1.X - Pt2.X) * (Pt1.X - Pt2.X)) + ((Pt1.Y - Pt2.Y) * (Pt1.Y - Pt2.Y)))))
    End Function
    ''' <summary>
    ''' Rubber-band rectangle prompt. The corner given to the constructor stays fixed, and the
    ''' cursor sets the opposite corner. Editor.Drag repeatedly calls Sampler to read the cursor
    ''' and WorldDraw to preview the result. Run then builds the final closed polyline, which
    ''' callers read through Envelope.
    ''' </summary>
    Private Class CEnvelopeJig : Inherits DrawJig


        ''' <summary>
        ''' The fixed anchor corner. It is set once in the constructor and never updated, so
        ''' every sample is measured against it.
        ''' </summary>
        Private nextPoint As Point3d
        ''' <summary>
        ''' The finished rectangle. Run fills it only after an accepted drag.
        ''' </summary>
        Private Envelopeline As Polyline
        ''' <summary>
        ''' Four corners rebuilt on each sample. It is empty until the cursor first leaves the
        ''' anchor point.
        ''' </summary>
        Private vertices As Point3dCollection


        ''' <summary>
        ''' Turns the cursor point and the anchor into sorted min/max X and Y. Corners are
        ''' listed top-left, top-right, bottom-right, bottom-left, with Z forced to 0. Anchor
        ''' (10,5) and cursor (2,8) give (2,8), (10,8), (10,5), (2,5). A point equal to the
        ''' anchor returns NoChange and keeps the previous vertices.
        ''' </summary>
        Protected Overloads Overrides Function Sampler(ByVal prompts As JigPrompts) As SamplerStatus
            Dim jppo As JigPromptPointOptions = New JigPromptPointOptions
            Dim RM As New VestLocalization.ResManager
            ' Ortho mode limits the cursor, and pressing Enter is accepted as an answer
            ' instead of being rejected.
            jppo.UserInputControls = Autodesk.AutoCAD.EditorInput.UserInputControls.GovernedByOrthoMode Or Autodesk.AutoCAD.EditorInput.UserInputControls.NullResponseAccepted
            jppo.Message = vbLf & RM.GetString("SelectNextCorner")
            Dim prompt_res As PromptPointResult = prompts.AcquirePoint(jppo)
            RM = Nothing
            Dim newPoint As Point3d = prompt_res.Value

            If newPoint = nextPoint Then
                Return SamplerStatus.NoChange
            Else
                Dim x1 As Double
                Dim x2 As Double
                If (nextPoint.X < newPoint.X) Then
                    x1 = nextPoint.X
                    x2 = newPoint.X
                Else
                    x1 = newPoint.X
                    x2 = nextPoint.X
                End If
                Dim y1 As Double
                Dim y2 As Double
                If (nextPoint.Y < newPoint.Y) Then
                    y1 = nextPoint.Y
                    y2 = newPoint.Y
                Else
                    y1 = newPoint.Y
                    y2 = nextPoint.Y
                End If
                vertices = New Point3dCollection
                vertices.Add(New Point3d(x1, y2, 0))
                vertices.Add(New Point3d(x2, y2, 0))
                vertices.Add(New Point3d(x2, y1, 0))
                vertices.Add(New Point3d(x1, y1, 0))
                ' Any status other than OK, including an accepted Enter, ends the drag as
                ' Cancel. The vertices just computed stay stored.
                If prompt_res.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then Return SamplerStatus.OK Else Return SamplerStatus.Cancel

            End If
        End Function

        'Finds the Atan with quadrant
        Private Function Atan(ByVal y As Double, ByVal x As Double) As Double

            'Inverse tangent of y/x, in radians.
            Dim angle As Double = 0.0

            If (x > 0) Then
                angle = Math.Atan(y / x)
            ElseIf (x < 0) Then
                angle = Math.Atan(y / x) + If(y >= 0, Math.PI, -Math.PI)
            Else
                If (y > 0) Then
                    angle = Math.PI
                End If
                If (y < 0) Then
                    angle = -Math.PI
                End If
            End If

            Return angle
        End Function
        ''' <summary>
        ''' Projects the start-to-end vector onto xdir and onto the perpendicular to xdir in the
        ''' XY plane. The result is that pair of components passed to Atan. Halving the vector
        ''' scales both components equally, so their signs and ratio are unchanged.
        ''' </summary>
        Private Function computeAngle( _
          ByVal startPoint As Point3d, _
          ByVal endPoint As Point3d, _
          ByVal xdir As Vector3d) As Double
            Dim vec As New Vector3d( _
              (endPoint.X - startPoint.X) / 2, _
              (endPoint.Y - startPoint.Y) / 2, _
              (endPoint.Z - startPoint.Z) / 2)
            Dim x As Double = vec.DotProduct(xdir)
            Dim y As Double = vec.DotProduct( _
              Vector3d.ZAxis.CrossProduct(xdir))
            Return Atan(y, x)
        End Function
        Public Sub New(ByVal startPoint As Point3d)
            Envelopeline = New Polyline
            Envelopeline.SetDatabaseDefaults()
            nextPoint = startPoint
            vertices = New Point3dCollection
        End Sub
        Public ReadOnly Property Envelope() As Object
            Get
                Return Envelopeline
            End Get

        End Property

        ''' <summary>
        ''' The preview polyline is built fresh for each redraw. It never enters the database,
        ''' so it is disposed here right after drawing.
        ''' </summary>
        Protected Overloads Overrides Function WorldDraw(ByVal draw As Autodesk.AutoCAD.GraphicsInterface.WorldDraw) As Boolean

            Dim plydraw As Polyline = GetPolylineToDraw()
            Dim bRes As Boolean = draw.Geometry.Draw(plydraw)
            plydraw.Dispose()
            Return bRes
        End Function
        ''' <summary>
        ''' Builds a four-vertex closed outline from the current corners. The fifth vertex
        ''' repeats the first, and it is removed again after Closed is set, so the final shape
        ''' has four vertices and a closing segment. With fewer than four corners, for example
        ''' before the first sample, an empty polyline is returned. Its color comes from the
        ''' shared acEnvColor, which replaces the index set just before it.
        ''' </summary>
        Public Function GetPolylineToDraw() As Polyline
            Dim Ply As Polyline = New Polyline
            Ply.SetDatabaseDefaults()
            Ply.ColorIndex = 1
            Ply.Color = CCommand.acEnvColor
            Ply.LinetypeScale = 1.0
            If vertices.Count() > 3 Then
                Ply.AddVertexAt(0, New Point2d(vertices(0).X, vertices(0).Y), 0.0, 0.0, 0.0)
                Ply.AddVertexAt(1, New Point2d(vertices(1).X, vertices(1).Y), 0.0, 0.0, 0.0)
                Ply.AddVertexAt(2, New Point2d(vertices(2).X, vertices(2).Y), 0.0, 0.0, 0.0)
                Ply.AddVertexAt(3, New Point2d(vertices(3).X, vertices(3).Y), 0.0, 0.0, 0.0)
                Ply.AddVertexAt(4, New Point2d(vertices(0).X, vertices(0).Y), 0.0, 0.0, 0.0)
                Ply.Closed = True
                Ply.RemoveVertexAt(4)
            End If
            Return Ply
        End Function
        ''' <summary>
        ''' Starts the drag and, once it is accepted, copies the four corners into Envelopeline
        ''' as a closed four-vertex polyline. It returns Cancel when the user answers with
        ''' Enter, and also when no corners were ever sampled. Because of that, OK guarantees
        ''' that Envelope holds geometry. Any other status is passed through unchanged. Envelope
        ''' is typed Object, so callers must cast it to Polyline.
        ''' </summary>
        Public Function Run() As PromptStatus
            Dim ed As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
            Dim res As PromptResult = Nothing
            res = ed.Drag(Me)
            If res.Status = PromptStatus.OK And vertices.Count <> 0 Then

                Envelopeline.AddVertexAt(0, New Point2d(vertices(0).X, vertices(0).Y), 0.0, 0.0, 0.0)
                Envelopeline.AddVertexAt(1, New Point2d(vertices(1).X, vertices(1).Y), 0.0, 0.0, 0.0)
                Envelopeline.AddVertexAt(2, New Point2d(vertices(2).X, vertices(2).Y), 0.0, 0.0, 0.0)
                Envelopeline.AddVertexAt(3, New Point2d(vertices(3).X, vertices(3).Y), 0.0, 0.0, 0.0)
                Envelopeline.AddVertexAt(4, New Point2d(vertices(0).X, vertices(0).Y), 0.0, 0.0, 0.0)
                Envelopeline.Closed = True
                Envelopeline.RemoveVertexAt(4)
                ' Database defaults are applied after the geometry is set. They affect
                ' properties such as layer and linetype, not the vertices.
                Envelopeline.SetDatabaseDefaults()
            ElseIf res.Status = PromptStatus.None Or vertices.Count = 0 Then
                Return PromptStatus.Cancel
            End If
            Return res.Status

        End Function

    End Class
End Class
End Namespace
