Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD_CommonFunction
Imports HyDrawCAD_CommonFunction.MiscMethods
Imports ObvaRia
Imports HyDrawCAD_ObjectsManager
Imports HyDrawCAD_PropertyManager
Imports HyDrawCAD2024_Utility
Imports HyDrawControls
Imports HyDrawSystem
Imports System.Data.OleDb
Imports System.IO
Imports VestLocalization

Partial Public Class LibraryExplorer
    Inherits UserControl

    ''' <summary>
    ''' Inserts or replaces a port inside a single transaction and document lock, then fills in its
    ''' properties, aligns it to the envelope and redraws nearby entities; it returns the new
    ''' reference's ObjectId, or a null ObjectId if the pick was cancelled or an exception was
    ''' thrown.
    ''' </summary>
    Private Function InsertPort() As Autodesk.AutoCAD.DatabaseServices.ObjectId
        Dim DefaultOsnapMode As Short

        Dim oInsertPort As Boolean = False
        Dim PortBlkId As ObjectId = New ObjectId
        Dim ReturnedBlkId As ObjectId = New ObjectId

        Try
            ' The current object snap mode is saved here and restored after the transaction; any
            ' failure to read or set it is ignored.
            DefaultOsnapMode = CShort(Core.Application.GetSystemVariable("OSMODE"))

            Core.Application.SetSystemVariable("OSMODE", 673)
        Catch ex As Exception

        End Try

        Dim oPortBlockRef As ObjectId = Nothing
        DrawingSettings = CUtility.ReadData(oActiveDocument)
        Dim trans As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction()
        Dim docLock As DocumentLock = oActiveDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, "HyDrawInsertPort", "HyDrawInsertPort", False)

        Try
            Dim InsertSymbolFromExternalSource As Boolean = False
            Dim ContinueCommand As Boolean = True
            oUtility = New CUtility()

            ' Picking a point starts with ContinueCommand set to False, so if the preview pick is
            ' cancelled the transaction is aborted and nothing is inserted.
            If AskForSymbolInsertionPoint = True Then
                ContinueCommand = False


                Dim ScaleFactor As Double = 1.0
                If DrawingSettings.DrawingUnit = Settings.EnumUnitType.Imperial Then
                    ' An imperial drawing scales the preview by Math.Round(1 / 25.4, 6) = 0.03937; a
                    ' metric drawing keeps 1.0.
                    ScaleFactor = Math.Round(1 / 25.4, 6)
                End If
                Dim SymbolLibPath As String = ExternalPortSymbolName
                ' A new GUID is used as the block name, so the port drawing is read into a block
                ' definition of its own instead of sharing one with an earlier load.
                Dim oBlockName As String = Guid.NewGuid.ToString()
                Dim oBlocktable As BlockTable = CType(trans.GetObject(oActiveDocument.Database.BlockTableId, OpenMode.ForRead), BlockTable)
                Dim PortBtr As BlockTableRecord = CType(trans.GetObject(oBlocktable(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)
                Dim blockId As ObjectId
                If oBlocktable.Has(oBlockName) = False Then
                    Dim db As Database = New Database(False, True)
                    ' The external drawing is read into a side database and inserted as an
                    ' anonymous block definition, which is then renamed to the GUID; the side
                    ' database is disposed as soon as the insert returns.
                    Dim PortBlkIdToClone As ObjectId
                    Try
                        db.ReadDwgFile(SymbolLibPath, IO.FileShare.Read, True, "")
                        PortBlkIdToClone = oActiveDocument.Database.Insert(String.Empty, db, True)
                    Finally
                        db.Dispose()
                    End Try
                    Dim btr As BlockTableRecord = CType(trans.GetObject(PortBlkIdToClone, OpenMode.ForWrite), BlockTableRecord)
                    btr.Name = oBlockName
                    blockId = btr.Id
                    btr.Dispose()
                Else
                    Dim oBtr As BlockTableRecord = CType(trans.GetObject(oBlocktable(oBlockName), OpenMode.ForRead), BlockTableRecord)
                    blockId = oBtr.Id
                    oBtr.Dispose()
                End If
                Dim oSymbolPreview As New ObvaRia.SymbolPreview(oBlockName, ScaleFactor, False, False, False, False)
                oSymbolPreview.IsPortSymnol = True
                ' DoGetPoint returns True only when the user picks a point; the picked point then
                ' replaces SymbolInsertionPoint.
                If oSymbolPreview.DoGetPoint(blockId) Then
                    SymbolInsertionPoint = oSymbolPreview.InSertionPoint
                    ContinueCommand = True
                End If

            End If
            If ContinueCommand Then
                Dim oPt1 As Point3d
                Dim oPt2 As Point3d
                Dim Tol As Double
                ' Half-width of the search window around the insertion point, 0.1 in imperial and
                ' 2.0 in metric; for a point at (100, 50) in metric the window runs from (98,
                ' 48) to (102, 52).
                Tol = 0.1
                If DrawingSettings.DrawingUnit = Settings.EnumUnitType.Metric Then
                    Tol = 2.0
                End If
                oPt1 = New Point3d(SymbolInsertionPoint.X - Tol, SymbolInsertionPoint.Y - Tol, 0)
                oPt2 = New Point3d(SymbolInsertionPoint.X + Tol, SymbolInsertionPoint.Y + Tol, 0)

                Dim filList(0) As TypedValue
                ' Only entities that carry extended data under this application name can be
                ' selected, so the crossing window finds envelope outlines and skips ordinary
                ' geometry.
                filList.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VESTHyDrawEnv"), 0)
                Dim filter As SelectionFilter = New SelectionFilter(filList)
                Dim ucsMtx As Matrix3d = Core.Application.DocumentManager.MdiActiveDocument.Editor.CurrentUserCoordinateSystem
                ' Editor selection methods take points in the current UCS, so the WCS corners are
                ' moved through the inverse UCS matrix before the crossing window is built.
                ucsMtx = ucsMtx.Inverse()

                Dim res As PromptSelectionResult = oActiveDocument.Editor.SelectCrossingWindow(oPt1.TransformBy(ucsMtx), oPt2.TransformBy(ucsMtx), filter)
                ucsMtx = Nothing
                Dim UserSelectedEnvelopeId As ObjectId = New ObjectId
                If res.Status = PromptStatus.OK Then
                    ' Only the first entity selected is used as the envelope; if the window finds
                    ' none, the ID stays null and no alignment happens unless replace mode finds
                    ' one.
                    UserSelectedEnvelopeId = res.Value(0).ObjectId
                End If

                Dim UserSelectionMade As Boolean = True
                Dim SymbolInsertionPC As Boolean = False
                Dim UseStartPortPressureFlow As Boolean = False
                Dim SymbolInsertAngle As Double = 0.0


                Dim BoolSaveToDX As Boolean = False
                Dim oInsertSymbol As CInsertSymbol
                oInsertSymbol = New CInsertSymbol
                Dim FailureReason As String = String.Empty
                If TextSymbolReplace <> String.Empty Then
                    oInsertSymbol.ItemID = TextSymbolReplace
                    oInsertPort = True
                End If

                ' In replace mode the new port goes where the old one was, not at the picked
                ' point.
                If oInsertPort Then
                    oInsertSymbol.InsertPointX = oldPosition.X
                    oInsertSymbol.InsertPointY = oldPosition.Y
                    oInsertSymbol.InsertPointZ = oldPosition.Z
                Else
                    oInsertSymbol.InsertPointX = SymbolInsertionPoint.X
                    oInsertSymbol.InsertPointY = SymbolInsertionPoint.Y
                    oInsertSymbol.InsertPointZ = SymbolInsertionPoint.Z
                End If

                oInsertSymbol.AskInsertionPoint = False
                oInsertSymbol.DataLibrary = "Generic"
                oInsertSymbol.SymbolType = "Hydraulics"
                oInsertSymbol.ComponentType = "Port"
                oInsertSymbol.DrawingName = oUtility.GetFileName(ExternalPortSymbolName)


                oInsertSymbol.DrawingFolderPath = oUtility.GetFolderPath(ExternalPortSymbolName)

                ' An empty or "?" external item ID gives way to the replace text when that text is
                ' set; otherwise any non-empty external ID wins, so "?" with no replace text ends
                ' up as the item ID.
                If (ExternalPortItemID = String.Empty Or ExternalPortItemID = "?") And Not (TextSymbolReplace = String.Empty) Then
                    oInsertSymbol.ItemID = TextSymbolReplace
                ElseIf ExternalPortItemID <> String.Empty Then
                    oInsertSymbol.ItemID = ExternalPortItemID
                End If
                Dim isbeopen = IsOpenINBE()
                oSymbolProperty = New SymbolProperty(oActiveDocument)
                If oInsertPort Then
                    'delete the old block reference
                    If oInsertSymbol.InsertSymbol(ReturnedBlkId, FailureReason, oInsertPort, ReplaceSymbolObjectId) = False Then
                        MsgBox(FailureReason, MsgBoxStyle.OkOnly Or MsgBoxStyle.ApplicationModal, MsgCaption)
                    End If
                    ' The old reference is opened, erased and its balloons removed whether or not
                    ' InsertSymbol reported a failure.
                    Dim oBlockRef As BlockReference = CType(trans.GetObject(ReplaceSymbolObjectId, OpenMode.ForRead), BlockReference)
                    oBlockRef.UpgradeOpen()
                    If UserSelectedEnvelopeId.IsNull Then
                        ' When the window found no envelope, the old port's own envelope is looked
                        ' up so the replacement can still be aligned.
                        UserSelectedEnvelopeId = oSymbolProperty.GetEnvelopeFromPort(oBlockRef)
                    End If
                    ' The old ID is kept in PortBlkId so the ports list row can be moved from the
                    ' old handle to the new one after the transaction.
                    PortBlkId = ReplaceSymbolObjectId
                    ' Balloons tied to the old reference are deleted before the reference is
                    ' erased.
                    oSymbolProperty.DeleteAllBalloons(trans, oBlockRef)

                    oBlockRef.Erase()

                Else
                    Dim libraryMode = GetLibraryModeInEdit()

                    ' An empty library mode or SUBSYSTEM inserts a normal block reference; any
                    ' other mode inserts an exploded symbol and sets the flag that skips the
                    ' property, alignment and balloon steps below.
                    If libraryMode = "" Or libraryMode.ToUpper.Equals("SUBSYSTEM") Then
                        If oInsertSymbol.InsertSymbol(ReturnedBlkId, FailureReason, False) = False Then
                            MsgBox(FailureReason, MsgBoxStyle.OkOnly Or MsgBoxStyle.ApplicationModal, MsgCaption)
                        End If
                    Else
                        If oInsertSymbol.InsertExplodedSymbol(ReturnedBlkId, FailureReason, True) = False Then
                            MsgBox(FailureReason, MsgBoxStyle.OkOnly Or MsgBoxStyle.ApplicationModal, MsgCaption)
                        End If
                        InsertSymbolFromExternalSource = True
                        Call SetSymbolColorPerSetting()
                    End If


                End If

                ' This is the value InsertPort returns, set even if InsertSymbol failed.
                oPortBlockRef = ReturnedBlkId


                oInsertSymbol = Nothing

                If InsertSymbolFromExternalSource = False Then
                    ' Everything in this branch needs ReturnedBlkId to be a block reference, which
                    ' is why exploded inserts skip it.
                    Dim oBlockRef As BlockReference = CType(trans.GetObject(ReturnedBlkId, OpenMode.ForRead), BlockReference)

                    Dim oSymbolName As String = String.Empty
                    Dim oSymbolProperty As New SymbolProperty(oActiveDocument)
                    Dim SymbolPropertyValues As Properties = oSymbolProperty.ReadSymbolProperties(oBlockRef, "ModelData")


                    Try
                        For i = 0 To SymbolPropertyValues.PropertyCount - 1
                            ' Property names are matched without regard to case, by lowercasing
                            ' both sides with the same culture from resManager.
                            If SymbolPropertyValues.Item(i).InternalName.ToLower(resManager.GetEnCurrentCulture) = "Description".ToLower(resManager.GetEnCurrentCulture) Then
                                SymbolPropertyValues.Item(i).Value = oPortSizeList.Description
                            ElseIf SymbolPropertyValues.Item(i).InternalName.ToLower(resManager.GetEnCurrentCulture) = "RatedPressure".ToLower(resManager.GetEnCurrentCulture) Then
                                SymbolPropertyValues.Item(i).Value = oPortSizeList.MaxPressurePSI
                            ElseIf SymbolPropertyValues.Item(i).InternalName.ToLower(resManager.GetEnCurrentCulture) = "PressureLineMaxFlow".ToLower(resManager.GetEnCurrentCulture) Then
                                SymbolPropertyValues.Item(i).Value = oPortSizeList.PressureMaxFlowGPM
                            ElseIf SymbolPropertyValues.Item(i).InternalName.ToLower(resManager.GetEnCurrentCulture) = "ReturnLineMaxFlow".ToLower(resManager.GetEnCurrentCulture) Then
                                SymbolPropertyValues.Item(i).Value = oPortSizeList.ReturnMaxFlowGPM
                            ElseIf SymbolPropertyValues.Item(i).InternalName.ToLower(resManager.GetEnCurrentCulture) = "cavityName".ToLower(resManager.GetEnCurrentCulture) Then
                                SymbolPropertyValues.Item(i).Value = oPortSizeList.CavityFootprintName
                            ElseIf SymbolPropertyValues.Item(i).InternalName.ToLower(resManager.GetEnCurrentCulture) = "PortSize".ToLower(resManager.GetEnCurrentCulture) Then
                                SymbolPropertyValues.Item(i).Value = oPortSizeList.PortSize
                            ElseIf SymbolPropertyValues.Item(i).InternalName.ToLower(resManager.GetEnCurrentCulture) = "PortType".ToLower(resManager.GetEnCurrentCulture) Then
                                SymbolPropertyValues.Item(i).Value = oPortSizeList.PortType
                            ElseIf SymbolPropertyValues.Item(i).InternalName.ToLower(resManager.GetEnCurrentCulture) = "Mounting".ToLower(resManager.GetEnCurrentCulture) Then
                                SymbolPropertyValues.Item(i).Value = oPortSizeList.Mounting
                            ElseIf SymbolPropertyValues.Item(i).InternalName.ToLower(resManager.GetEnCurrentCulture) = "NominalID".ToLower(resManager.GetEnCurrentCulture) Then
                                SymbolPropertyValues.Item(i).Value = oPortSizeList.NominalID
                            ElseIf SymbolPropertyValues.Item(i).InternalName.ToLower(resManager.GetEnCurrentCulture) = "WithOring".ToLower(resManager.GetEnCurrentCulture) Then
                                ' Boolean port size flags are stored as the strings "Yes" and
                                ' "No".
                                If oPortSizeList.WithOring Then
                                    SymbolPropertyValues.Item(i).Value = "Yes"
                                Else
                                    SymbolPropertyValues.Item(i).Value = "No"
                                End If
                            ElseIf SymbolPropertyValues.Item(i).InternalName.ToLower(resManager.GetEnCurrentCulture) = "WithThroughBoltHoles".ToLower(resManager.GetEnCurrentCulture) Then
                                If oPortSizeList.WithThroughBoltHoles Then
                                    SymbolPropertyValues.Item(i).Value = "Yes"
                                Else
                                    SymbolPropertyValues.Item(i).Value = "No"
                                End If
                            End If
                        Next
                    Catch ex As NullReferenceException
                    End Try

                    oSymbolProperty.SaveSymbolProperties(oBlockRef, SymbolPropertyValues, "ModelData")

                    ' After ModelData is saved, each displayable property's value is copied onto
                    ' the symbol's visible text.
                    For i = 0 To SymbolPropertyValues.PropertyCount - 1
                        If SymbolPropertyValues.Item(i).Displayable = True Then
                            oSymbolProperty.UpdateEntityDisplayText(trans, oBlockRef, SymbolPropertyValues.Item(i).Name, SymbolPropertyValues.Item(i).InternalName, SymbolPropertyValues.Item(i).Value)
                        End If
                    Next
                    ' The design pressure and flow come from the external port settings and are
                    ' kept in a separate DesignData set, not in ModelData.
                    SymbolPropertyValues = oSymbolProperty.ReadSymbolProperties(oBlockRef, "DesignData")

                    For i = 0 To SymbolPropertyValues.PropertyCount - 1
                        If SymbolPropertyValues.Item(i).InternalName.ToLower(resManager.GetEnCurrentCulture) = "DesignFlow".ToLower(resManager.GetEnCurrentCulture) Then
                            SymbolPropertyValues.Item(i).Value = ExternalPortFlow
                        ElseIf SymbolPropertyValues.Item(i).InternalName.ToLower(resManager.GetEnCurrentCulture) = "DesignPressure".ToLower(resManager.GetEnCurrentCulture) Then
                            SymbolPropertyValues.Item(i).Value = ExternalPortOpPressure
                        End If
                    Next

                    For i = 0 To SymbolPropertyValues.PropertyCount - 1
                        If SymbolPropertyValues.Item(i).Displayable = True Then
                            oSymbolProperty.UpdateEntityDisplayText(trans, oBlockRef, SymbolPropertyValues.Item(i).Name, SymbolPropertyValues.Item(i).InternalName, SymbolPropertyValues.Item(i).Value)
                        End If
                    Next
                    ' DesignData is saved only after its displayable values have been pushed to
                    ' text, the reverse of the ModelData order; both sets are saved before
                    ' UpdateAllDisplayPropertyValue runs.
                    oSymbolProperty.SaveSymbolProperties(oBlockRef, SymbolPropertyValues, "DesignData")
                    oSymbolProperty.UpdateAllDisplayPropertyValue(oBlockRef.ObjectId)
                    ' The reference is open for write only while it is aligned and its connections
                    ' rebuilt, then goes back to read before the balloon is drawn.
                    oBlockRef.UpgradeOpen()
                    If Not UserSelectedEnvelopeId.IsNull Then
                        Call AlignPortWithEnvelope(isMiddlechecked, UserSelectedEnvelopeId.Handle, oBlockRef)

                        If oInsertPort Then
                            ' oReplacedSymbol is set before ConnectionReCreation, and connections
                            ' are rebuilt only for a replacement with entries in polyLineList.
                            If polyLineList.Count > 0 Then
                                oReplacedSymbol = True
                                ConnectionReCreation(trans, ReturnedBlkId)
                            End If


                        End If
                    End If
                    oBlockRef.DowngradeOpen()
                    oSymbolProperty.DrawBalloon(trans, oBlockRef, DrawingSettings.BalloonType)

                    SymbolPropertyValues = Nothing
                    oSymbolProperty = Nothing
                    Call SetSymbolColorPerSetting(oBlockRef.ObjectId)
                    Call SelectSymbol(ReturnedBlkId, trans)
                End If

                ' Commit is reached only when an insertion point exists; a cancelled pick takes
                ' the Abort branch.
                trans.Commit()
            Else
                trans.Abort()
            End If

        Catch ex As System.Exception
            ' Any exception rolls back everything done through this transaction and is not
            ' reported to the user.
            trans.Abort()
            oPortBlockRef = New ObjectId
            oInsertPort = False

        Finally

            ' Runs on every path, so the document lock and transaction are always released and the
            ' command prompt comes back.
            docLock.Dispose()
            trans.Dispose()
            oActiveDocument.Editor.UpdateScreen()
            acedPostCommandPrompt()
        End Try

        Dim CommandClass As New CCommand(oActiveDocument)
        ' After the transaction ends, entities crossing the new block's outline are regenerated so
        ' they redraw with the committed changes.
        Dim BlkObjIdColl As ObjectIdCollection = CommandClass.SelectPolygonCrossing(ReturnedBlkId)
        RegenEntity(BlkObjIdColl)
        CommandClass = Nothing
        Try
            Core.Application.SetSystemVariable("OSMODE", DefaultOsnapMode)
        Catch ex As Exception

        End Try
        If oInsertPort = True Then
            ' In replace mode the ports list table row keyed by the old handle is moved to the new
            ' handle, and then the ports list of the active system is refreshed for the new
            ' reference.
            Call HyDrawObjectsManager.UpdatePartListTableForReplace(CStr(PortBlkId.Handle.Value), CStr(ReturnedBlkId.Handle.Value), "VESTHyDrawPortsList")
            Dim oReturnedBlkIdColl As New ObjectIdCollection
            oReturnedBlkIdColl.Add(ReturnedBlkId)
            Call HyDrawObjectsManager.UpdatePortsListTableforActiveSystem(oReturnedBlkIdColl, False)
        End If
        Return oPortBlockRef

    End Function

    ''' <summary>
    ''' Returns the X or Y of the envelope edge on the side named by TextAlignment, going by edge
    ''' direction; for a clockwise rectangle (0,0),(0,10),(10,10),(10,0), LEFT gives 0, TOP 10,
    ''' RIGHT 10 and BOTTOM 0.
    ''' </summary>
    Private Function GetEnvelopeLineAllignmentPoint(EnvelopeLine As Polyline, TextAlignment As String) As Double
        Dim trans As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction()

        Try
            ' Every vertex starts an edge, and the last one joins back to vertex 0, so a closed
            ' outline's closing edge is checked too.
            For LineSegmentCount = 0 To EnvelopeLine.NumberOfVertices - 1
                Dim oLine As Line
                If EnvelopeLine.NumberOfVertices > LineSegmentCount + 1 Then
                    oLine = New Line(EnvelopeLine.GetPoint3dAt(LineSegmentCount), EnvelopeLine.GetPoint3dAt(LineSegmentCount + 1))

                Else
                    oLine = New Line(EnvelopeLine.GetPoint3dAt(LineSegmentCount), EnvelopeLine.GetPoint3dAt(0))

                End If
                ' An edge counts as horizontal if its ends differ in Y by at most 0.1; a rightward
                ' edge answers TOP and a leftward one BOTTOM.
                If (Math.Abs(oLine.StartPoint.Y - oLine.EndPoint.Y) <= 0.1) Then
                    'Horizontal
                    If oLine.StartPoint.X < oLine.EndPoint.X Then
                        If TextAlignment.ToUpper = "TOP" Then
                            Return oLine.StartPoint.Y
                        End If
                    ElseIf oLine.StartPoint.X > oLine.EndPoint.X Then
                        If TextAlignment.ToUpper = "BOTTOM" Then
                            Return oLine.StartPoint.Y
                        End If
                    End If
                ElseIf (Math.Abs(oLine.StartPoint.X - oLine.EndPoint.X) <= 0.1) Then
                    'Vertical
                    If oLine.StartPoint.Y < oLine.EndPoint.Y Then
                        If TextAlignment.ToUpper = "LEFT" Then
                            Return oLine.StartPoint.X
                        End If
                    ElseIf oLine.StartPoint.Y > oLine.EndPoint.Y Then
                        If TextAlignment.ToUpper = "RIGHT" Then
                            Return oLine.StartPoint.X
                        End If
                    End If
                End If
            Next
            ' Reached only when no edge matched; the function then returns the Double default, 0.
            trans.Commit()

        Catch ex As Exception
            trans.Abort()
        Finally
            trans.Dispose()
        End Try

    End Function

End Class
