#Region "Imports"

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports System.Text
Imports Autodesk.AutoCAD.Colors
Imports System.Windows.Forms
Imports HyDrawCAD_CommonFunction.MiscMethods
Imports HyDrawCAD_Connections.CreateConnection
Imports Autodesk.AutoCAD.ApplicationServices.Core

#End Region

Public Class FConvertToHydraw

#Region "Global Variables"
    ''' <summary>
    ''' Captured once when the form is constructed, so every conversion works on the document that
    ''' was active then. Only getActiveSelection re-reads the active document, and only if this
    ''' field is Nothing.
    ''' </summary>
    Private acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
    Private oUtility As HyDrawCAD2024_Utility.CUtility
    ''' <summary>
    ''' Filled by getInsertionPoint in Btn_SelComp_Click. ConvertSymbol passes it as the insertion
    ''' point, and CreateBlk uses it as the scaling centre and as the new block's origin, so the
    ''' converted symbol lands where the user clicked.
    ''' </summary>
    Public BasePoint As Point3d
    ''' <summary>
    ''' Set by CreateBlk to a fresh GUID string. ConvertSymbol reads it afterwards to build
    ''' DrawingName, so CreateBlk must run before that assignment.
    ''' </summary>
    Private blkName As String
    Private SelectedEntities() As ObjectId
    Private acSSPrompt As PromptSelectionResult
    ''' <summary>
    ''' A single instance is reused for every conversion while the form lives; ConvertSymbol
    ''' overwrites its properties each time before calling InsertSymbol.
    ''' </summary>
    Private oInsertSymbol As New ObvaRia.CInsertSymbol
    ''' <summary>
    ''' Loaded once in the constructor and used as the caption when InsertSymbol reports an error.
    ''' </summary>
    Private MsgCaption As String
    Private mvrDrawingName As String
    Public mvrLibraryID As Integer
    ''' <summary>
    ''' Array form of the current selection, filled by GetSelection or GetSelected. ChangeConLine
    ''' rewrites entries in place: it nulls existing connection lines and stores new polyline IDs.
    ''' getActiveSelection then reads the rewritten array. Both conversions reset it to Nothing, so
    ''' each conversion needs a fresh selection.
    ''' </summary>
    Public ImpliedSelectedObjIDs() As ObjectId
    ''' <summary>
    ''' Collection form of the same selection. It is replaced by a new collection on every selection
    ''' attempt. CheckforHyDrawEntity validates it, CreateBlk clones it,
    ''' ConvertSymbol erases its members, and InsertPort appends the port it creates.
    ''' </summary>
    Public objIdColl As New ObjectIdCollection

    ''' <summary>
    ''' Shared by every instance of the form. The constructor uses it to translate control text, and
    ''' all message boxes and status labels read their strings from it.
    ''' </summary>
    Private Shared resManager As VestLocalization.ResManager = New VestLocalization.ResManager

    ''' <summary>
    ''' Because the field is shared, forms constructed after this call translate their controls with
    ''' the new manager. Forms that already exist keep their translated text, but their later
    ''' GetString lookups use the new manager.
    ''' </summary>
    Public Shared Sub SetResourceManager(oResourceManager As VestLocalization.ResManager)
        resManager = oResourceManager
    End Sub

    ''' <summary>
    ''' Setting Text on the DropDownList application combo selects the matching item. That raises
    ''' SelectedIndexChanged, which fills ComboCompType through PopulateComponentType before the
    ''' connection types are loaded.
    ''' </summary>
    Private Sub ConvertToHydraw_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        '..Set default App Type
        CmbAppType.Text = CmbAppType.Items(0)

        '..populate Jumper Types
        populateConnetionType()
    End Sub

    '..Populates Connnection Type
    Private Sub populateConnetionType()
        ' Fills ComboLineType with the connection type names held by a newly constructed
        ' ConnectionConfig, in the order they appear there, and preselects the first one.
        Dim pointConnnection As HyDrawCAD2024_Utility.ConnectionConfig
        pointConnnection = New HyDrawCAD2024_Utility.ConnectionConfig()

        With pointConnnection.ConnectionLines
            ' The upper bound is Count - 1, so an empty list skips the loop. In that case the
            ' Items(0) call below throws ArgumentOutOfRangeException and the Load handler fails.
            Dim totalJumperTypes As Integer = .ConnectionTypes.Count - 1

            For lblCount As Integer = 0 To totalJumperTypes
                Dim totalJumperTypeName As String = .ConnectionTypes(lblCount).ConnectionTypeName
                ComboLineType.Items.Add(totalJumperTypeName)
            Next
            ComboLineType.Text = ComboLineType.Items(0)
        End With
    End Sub

    ''' <summary>
    ''' Maps the application name to the integer code the component query expects, comparing
    ''' case-insensitively. For example, "Pneumatic" becomes "PNEUMATIC" and gives 2. Any
    ''' unrecognised name keeps the default of 1, the same code as "HYDRAULIC".
    ''' </summary>
    Private Sub PopulateComponentType(ByVal App As String)
        Dim componentData1 As TalvaBex.ComponentData
        Dim cndDataTable As DataTable
        Dim appIntType As Integer = 1

        Select Case App.ToUpper()
            Case "HYDRAULIC" : appIntType = 1
            Case "PNEUMATIC" : appIntType = 2
            Case "ELECTRICAL" : appIntType = 3
        End Select

        '..Populate Component type

        componentData1 = New TalvaBex.ComponentData()
        ' Cleared first so that switching application replaces the list instead of appending to
        ' it.
        ComboCompType.Items.Clear()
        '..Portrait
        cndDataTable = componentData1.GetComponentTypesWithSymbol(appIntType, False)
        ' The data object is disposed straight after the query, and the returned DataTable is
        ' still read below, so the rows stay usable after disposal.
        componentData1.Dispose()
        componentData1 = Nothing
        For loopCounter As Integer = 0 To cndDataTable.Rows.Count - 1
            ' The second column (index 1) of each row supplies the text shown in the combo.
            ComboCompType.Items.Add(cndDataTable.Rows(loopCounter).Item(1))
        Next
        ' If the query returns no rows, Items(0) throws here and the combo stays empty.
        ' ConvertSymbol's empty-text check then stops any conversion.
        ComboCompType.Text = ComboCompType.Items(0)
    End Sub

    ''' <summary>
    ''' Cancel disposes the form at once. Conversions already done are not undone, because each one
    ''' commits its own transactions.
    ''' </summary>
    Private Sub BtnCncl_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnCncl.Click
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Translation runs after InitializeComponent because it needs the controls to exist.
    ''' MsgCaption is fetched here once for the form's lifetime.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
        MsgCaption = resManager.GetString("ConvertToHydraw")
    End Sub

#End Region

    ''' <summary>
    ''' Returns False only when exactly one object is selected and it is already a valid symbol, a
    ''' connector or an envelope; the user is warned in that case. A selection of several objects is
    ''' never checked and always returns True. If an exception occurs, the transaction is aborted
    ''' and the flag keeps whatever value it had reached.
    ''' </summary>
    Private Function CheckforHyDrawEntity() As Boolean
        CheckforHyDrawEntity = True
        ' The document is locked before any transaction is opened, the same pattern every database
        ' path in this form follows.
        Using doclock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            Using oTransaction As Transaction = acDoc.Database.TransactionManager.StartTransaction()
                Try
                    ' A single selected object is the only case that is examined.
                    If objIdColl.Count = 1 Then
                        Dim oSymbolProperty As New ObvaRia.SymbolProperty(acDoc)
                        For Each id As ObjectId In objIdColl
                            Dim ObjEnt As Entity = oTransaction.GetObject(id, OpenMode.ForRead)
                            If TypeOf ObjEnt Is BlockReference Then
                                If oSymbolProperty.IsValidSymbol(ObjEnt) Then
                                    MsgBox(resManager.GetString("SelectedEntityIsAlreadyAHydrawcadSymbol"), , Me.Text)
                                    CheckforHyDrawEntity = False
                                End If
                            ElseIf TypeOf ObjEnt Is Polyline Then
                                ' Or rather than OrElse, so both IsHyDrawConnector and IsEnvelope
                                ' are always evaluated.
                                If oSymbolProperty.IsHyDrawConnector(ObjEnt) Or oSymbolProperty.IsEnvelope(ObjEnt) Then
                                    MsgBox(resManager.GetString("SelectedEntityIsAlreadyAHydrawcadConnection"), , Me.Text)
                                    CheckforHyDrawEntity = False
                                End If
                            End If
                        Next
                        oSymbolProperty = Nothing
                    End If
                    ' The transaction only read objects; committing it simply ends it.
                    oTransaction.Commit()
                Catch ex As Exception
                    oTransaction.Abort()
                End Try
            End Using
        End Using
    End Function

    ''' <summary>
    ''' OK only closes the dialog. The actual work happens in the two Convert buttons.
    ''' </summary>
    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOk.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Rejects an already-converted single object, then turns the selected lines and polylines into
    ''' connectors of the chosen connection type and application. An exception inside ChangeConLine
    ''' is swallowed, which leaves the "converting" status text on screen instead of "Done.".
    ''' </summary>
    Private Sub ConvertConnLine()
        If Not CheckforHyDrawEntity() Then Exit Sub
        LblStatus.Text = resManager.GetString("ConvertingToConnectionLines")
        Try
            Dim oConType As String = ComboLineType.Text
            Dim AppStr As String = CmbAppType.Text
            ChangeConLine(oConType, AppStr)
            LblStatus.Text = "Done."
        Catch ex As Exception
        End Try

        ' The selection is cleared whether or not the conversion succeeded, so the next conversion
        ' needs a new selection.
        ImpliedSelectedObjIDs = Nothing
        acDoc.Editor.UpdateScreen()
    End Sub

    ''' <summary>
    ''' The order matters. First the entities are validated. Then CreateBlk copies the selected
    ''' entities into a new GUID-named block definition, and InsertSymbol places a symbol from it at
    ''' BasePoint. Next the optional item ID is written and its balloons redrawn. Only after that
    ''' are the source entities erased and the new symbol selected. Erasing earlier would leave
    ''' CreateBlk nothing to clone.
    ''' </summary>
    Private Sub ConvertSymbol()
        If Not CheckforHyDrawEntity() Then Exit Sub
        LblStatus.Text = resManager.GetString("ConvertingToHydrawSymbol")
        ' symType stays empty and is passed unchanged as SymbolType.
        Dim symType As String = String.Empty, CompStr As String = String.Empty, ErrorStr As String = String.Empty
        Dim id As ObjectId
        ' ComboCompType is a DropDownList, so its text is empty only when no item is selected or
        ' the list could not be filled.
        If String.IsNullOrEmpty(ComboCompType.Text) Then
            MsgBox(resManager.GetString("NoComponentTypeIsSelectedPleaseSelectComponentType"), , Me.Text)
            Exit Sub
        Else
            'Create Block
            Using doclock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
                CompStr = ComboCompType.Text
                oInsertSymbol.SymbolType = symType
                oInsertSymbol.ComponentType = CompStr
                ' The point was already picked in Btn_SelComp_Click, so InsertSymbol is told not
                ' to prompt again and receives BasePoint's coordinates instead.
                oInsertSymbol.AskInsertionPoint = False
                oInsertSymbol.InsertPointX = BasePoint.X
                oInsertSymbol.InsertPointY = BasePoint.Y
                oInsertSymbol.InsertPointZ = BasePoint.Z
                ' This call also assigns blkName, which the next line depends on.
                id = CreateBlk(objIdColl, acDoc, BasePoint)
                oInsertSymbol.DrawingName = blkName & ".dwg"
                oInsertSymbol.DataLibrary = String.Empty
                mvrDrawingName = blkName
                Dim objectId As New ObjectId
                ' objectId starts as a null ID and is what the item-ID update and SelectSymbol use
                ' afterwards. On failure the error is shown and the source entities are kept.
                If Not oInsertSymbol.InsertSymbol(objectId, ErrorStr, id) Then
                    MsgBox(ErrorStr, , MsgCaption)
                    ImpliedSelectedObjIDs = Nothing
                    Exit Sub
                End If
                ' The item ID is optional. Whitespace-only text counts as empty and skips the
                ' attribute update, the balloon redraw and the saving of the last used ID.
                If Trim(TxtItmId.Text) <> "" Then
                    UpadateItemIDNew(objectId, Trim(TxtItmId.Text), acDoc) 'Update Item ID 
                    Dim oSymbolProperty As New ObvaRia.SymbolProperty(acDoc)
                    oSymbolProperty.ReDrawSymbolsBalloons(objectId, True, False)
                    oSymbolProperty = Nothing
                    HyDrawCAD2024_Utility.CUtility.SaveLastItemIDUsed(TxtItmId.Text, acDoc)
                End If
                ' The source entities are erased only now, after CreateBlk has copied them into
                ' the block definition. If anything throws, Abort restores them.
                Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
                    Try
                        For Each obj As ObjectId In objIdColl
                            Dim objEnt As Entity = acTrans.GetObject(obj, OpenMode.ForWrite)
                            objEnt.Erase(True)
                        Next
                        ' Selection happens inside the open transaction, before Commit, so the
                        ' property view is opened for the new symbol in the same step.
                        SelectSymbol(objectId, acTrans)
                        acTrans.Commit()
                        LblStatus.Text = "Done."
                    Catch ex As Exception
                        acTrans.Abort()
                    End Try
                End Using
            End Using
        End If
        ImpliedSelectedObjIDs = Nothing
        acDoc.Editor.UpdateScreen()
    End Sub

    ''' <summary>
    ''' Returns the ID of the named layer, creating it when it is missing. Only "ISO_TEX_POS" (RGB
    ''' 0,255,255) and "ISO_TEX_DES" (yellow) get a colour; any other new layer keeps the default
    ''' colour of a new LayerTableRecord.
    ''' </summary>
    Public Function GetLayer(ByVal acDoc As Document, ByVal acTrans As Transaction, ByVal LayerName As String) As ObjectId
        Dim acLyrTbl As LayerTable
        acLyrTbl = acTrans.GetObject(acDoc.Database.LayerTableId, OpenMode.ForRead)
        If Not (acLyrTbl.Has(LayerName)) Then
            Dim acLyrTblRec As LayerTableRecord = New LayerTableRecord()
            acLyrTblRec.Name = LayerName
            If LayerName = "ISO_TEX_POS" Then
                acLyrTblRec.Color = Color.FromRgb(0, 255, 255)
            ElseIf LayerName = "ISO_TEX_DES" Then
                acLyrTblRec.Color = Color.FromColor(System.Drawing.Color.Yellow)
            End If
            ' The layer table was opened for read, so it must be upgraded before Add.
            acLyrTbl.UpgradeOpen()
            Dim objectId As ObjectId = acLyrTbl.Add(acLyrTblRec)
            ' Registers the new record with the transaction, so it is committed or discarded
            ' together with the transaction.
            acTrans.AddNewlyCreatedDBObject(acLyrTblRec, True)
            Return objectId
        Else
            Return acLyrTbl.Item(LayerName)
        End If
    End Function

    ''' <summary>
    ''' Works in two phases. Inside one transaction, each usable open polyline or line in the
    ''' selection becomes a connector of the chosen type. Lines are first replaced by new two-vertex
    ''' polylines. After that commit, a second phase collects arcs, connectors and envelopes from
    ''' the rewritten selection array. FilterForJumper snaps line ends across the arcs, and
    ''' JoinConnections merges the results.
    ''' </summary>
    Private Sub ChangeConLine(ByVal oConType As String, ByVal AppStr As String)
        Dim oConnectionProperties As New HyDrawCAD_Connections.ConnectionProperties(acDoc)
        Dim oCreateConntion As New HyDrawCAD_Connections.CreateConnection
        Dim jumperArc As New ObjectIdCollection
        ' Counts every entry visited in the second loop and serves as the array index
        ' where the ID of a newly created polyline is written.
        Dim connectionId As Integer = 0 'Connection ID
        Dim db As Database = acDoc.Database
        ' Both the transaction and the lock are released when the Using block ends, in reverse
        ' order, so the lock outlives the transaction.
        Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction(), DocLock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            Try
                If ImpliedSelectedObjIDs Is Nothing = False Then
                    Dim objIndx As Integer = 0
                    For Each objSelId As ObjectId In ImpliedSelectedObjIDs
                        Dim objEnt As Entity = acTrans.GetObject(objSelId, OpenMode.ForRead)
                        If TypeOf objEnt Is Polyline Then '.. Get Valid Connection Line
                            If oConnectionProperties.IsValidConnectionLine(objEnt) Then
                                ' Assigning to the For Each variable does not change the array, so
                                ' the null ID is written back through objIndx. This marks existing
                                ' connection lines so the second loop skips them.
                                objSelId = Nothing
                                ImpliedSelectedObjIDs(objIndx) = objSelId
                            End If
                        End If
                        objIndx += 1
                    Next
                    Dim acBlkTbl As BlockTable = acTrans.GetObject(db.BlockTableId, OpenMode.ForRead)
                    ' Model space is opened for write because lines are replaced by new polylines
                    ' appended there.
                    Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    For Each objSelId As ObjectId In ImpliedSelectedObjIDs
                        If Not objSelId.IsNull Then
                            Dim objEnt As Entity = acTrans.GetObject(objSelId, OpenMode.ForWrite)
                            If TypeOf objEnt Is Polyline Then '.. Get Valid Connection Line
                                Dim objPLine As Polyline = objEnt
                                ' Closed polylines and zero-length polylines are left untouched.
                                If (Not objPLine.Closed) Then
                                    If objPLine.Length > 0 Then
                                        If Not oConnectionProperties.IsValidConnectionLine(objPLine) Then
                                            oCreateConntion.ChangePolylineToConnector(acDoc, acTrans, objPLine, oConType, AppStr)
                                            oConnectionProperties.UpadateConnectionType(objSelId, oConType)
                                        End If
                                    End If
                                End If
                            ElseIf TypeOf objEnt Is Line Then
                                Dim objLine As Line = objEnt
                                If objLine.Length > 0 Then
                                    ' Only X and Y are copied, so any Z value of the line is
                                    ' dropped. Bulge 0 and widths 0 give a plain straight segment.
                                    Dim acPoly As New Polyline
                                    acPoly.SetDatabaseDefaults()
                                    acPoly.AddVertexAt(0, New Point2d(objLine.StartPoint.X, objLine.StartPoint.Y), 0, 0, 0)
                                    acPoly.AddVertexAt(1, New Point2d(objLine.EndPoint.X, objLine.EndPoint.Y), 0, 0, 0)
                                    Dim PolyID As ObjectId = acBlkTblRec.AppendEntity(acPoly)
                                    ' The new polyline must be in the database before
                                    ' ChangePolylineToConnector and UpadateConnectionType can work
                                    ' on it and its ID.
                                    acTrans.AddNewlyCreatedDBObject(acPoly, True)

                                    oCreateConntion.ChangePolylineToConnector(acDoc, acTrans, acPoly, oConType, AppStr)
                                    oConnectionProperties.UpadateConnectionType(PolyID, oConType)
                                    ' Storing the new ID in the array lets the jumper phase after
                                    ' the commit find this polyline through getActiveSelection.
                                    ImpliedSelectedObjIDs(connectionId) = PolyID
                                    ' The original line is erased only after its replacement
                                    ' exists.
                                    objEnt.Erase()
                                End If
                            End If
                            objEnt.Dispose()
                        End If
                        connectionId += 1
                    Next
                End If
                acTrans.Commit()
            Catch ex As System.Exception
                ' Any failure rolls back every conversion in the selection and is passed on to the
                ' caller, so the jumper phase below does not run.
                acTrans.Abort()
                Throw
            End Try
        End Using

        Dim oModifyConnection As New HyDrawCAD_Connections.ModifyConnection()
        Try
            ' Ports are excluded, while connectors, envelopes and every arc are included, because
            ' arcs are the jumper candidates.
            jumperArc = getActiveSelection(False)
            ' FilterForJumper returns Nothing on failure. The Count call then throws, and the
            ' empty Catch stops the join silently.
            jumperArc = FilterForJumper(jumperArc, acDoc, oConType, AppStr)
            If jumperArc.Count > 0 Then oModifyConnection.JoinConnections(jumperArc, True)
        Catch ex As Exception
        Finally
            oModifyConnection = Nothing
        End Try
        oConnectionProperties = Nothing
    End Sub

    ''' <summary>
    ''' Re-reads every non-null ID in ImpliedSelectedObjIDs and keeps only these: valid symbols
    ''' (ports only when includePorts is set), connectors (only when includeCon is set), envelopes
    ''' (always) and arcs (always, without any check). Returns an empty collection rather than
    ''' Nothing when nothing matches or the array is Nothing.
    ''' </summary>
    Private Function getActiveSelection(ByVal includePorts As Boolean, Optional ByVal includeCon As Boolean = True) As ObjectIdCollection

        '..Declare Variables
        Dim foundObjIDCollection As New ObjectIdCollection

        ' Falls back to the active document in case the field was never set.
        If acDoc Is Nothing Then acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument

        Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
            Try
                If ImpliedSelectedObjIDs Is Nothing = False Then
                    Dim oSymbolProperty As New ObvaRia.SymbolProperty(acDoc)
                    Try
                        For Each objSelId As ObjectId In ImpliedSelectedObjIDs
                            If Not objSelId.IsNull Then
                                Dim objEnt As Entity = acTrans.GetObject(objSelId, OpenMode.ForRead)
                                If TypeOf objEnt Is BlockReference Then
                                    If oSymbolProperty.IsValidSymbol(objEnt) Then
                                        '..Add objectid based on flag
                                        If includePorts Or Not oSymbolProperty.IsPortSymbol(objEnt) Then foundObjIDCollection.Add(objSelId)
                                    End If
                                ElseIf TypeOf objEnt Is Polyline Then
                                    If includeCon Then
                                        If oSymbolProperty.IsHyDrawConnector(objEnt) Then foundObjIDCollection.Add(objSelId)
                                    End If
                                    ' Envelopes are added regardless of includeCon.
                                    If oSymbolProperty.IsEnvelope(objEnt) Then foundObjIDCollection.Add(objSelId)
                                ElseIf TypeOf objEnt Is Arc Then
                                    foundObjIDCollection.Add(objSelId)
                                End If
                            End If
                        Next
                        oSymbolProperty = Nothing
                        acTrans.Commit()
                    Catch ex As Exception
                        acTrans.Abort()
                    Finally
                        ' The transaction is disposed here and again by the Using block that ends
                        ' below.
                        acTrans.Dispose()
                    End Try
                End If
            Catch ex As Exception
                acTrans.Abort()
            End Try
        End Using
        Return foundObjIDCollection
    End Function

    ''' <summary>
    ''' Treats each arc as a jumper. It records the arc's start point mapped to its end point,
    ''' erases the arc, and removes its ID from the caller's collection. Every line or polyline end
    ''' that lies within 0.01 of an arc start is moved to that arc's end, and the result is turned
    ''' into a connector. Lines are replaced by new polylines. Returns the IDs of all resulting
    ''' connectors, or Nothing if anything throws, in which case the erasures are rolled back.
    ''' </summary>
    Private Function FilterForJumper(ByVal idArry As ObjectIdCollection, ByVal acDoc As Autodesk.AutoCAD.ApplicationServices.Document, ByVal oConnType As String, ByVal AppStr As String) As ObjectIdCollection

        '..Declare Variables
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        ' Keyed by exact start point. Two arcs with identical start points make Add throw, which
        ' aborts the whole pass and returns Nothing.
        Dim ArcVertexCollection As New Dictionary(Of Point3d, Point3d)
        Dim jumperCount As Integer = 0
        Dim jumper1Array As New ObjectIdCollection
        Dim jumperArcList As New List(Of ObjectId)

        Using acTrans
            Try
                '..Get All Arc
                For Each ObjID As ObjectId In idArry
                    Dim acEnt As Entity = acTrans.GetObject(ObjID, OpenMode.ForRead)
                    If TypeOf acEnt Is Arc Then
                        Dim ellipse As Arc = acEnt
                        ArcVertexCollection.Add(ellipse.StartPoint, ellipse.EndPoint)
                        ' The entity was opened for read and must be upgraded before Erase.
                        acEnt.UpgradeOpen()
                        acEnt.Erase()
                        jumperArcList.Add(ObjID)
                    End If
                    acEnt.Dispose()
                Next

                '..remove all arc from array
                If jumperArcList Is Nothing = False Then
                    For Each jumperArc As ObjectId In jumperArcList
                        ' idArry is the caller's ObjectIdCollection, so removing the arc IDs here
                        ' also changes the collection the caller holds.
                        idArry.Remove(jumperArc)
                    Next
                End If

                '..Change All line arc to connector
                Dim oCreateConnection As New HyDrawCAD_Connections.CreateConnection()
                Dim oSymbolProperty As New ObvaRia.SymbolProperty(acDoc)

                For Each ObjID As ObjectId In idArry
                    If Not IsNothing(ObjID) Then
                        Dim acEnt As Entity = acTrans.GetObject(ObjID, OpenMode.ForRead)
                        If TypeOf acEnt Is Polyline AndAlso Not oSymbolProperty.IsEnvelope(acEnt) Then
                            Dim lineArc As Polyline = acEnt
                            lineArc.UpgradeOpen()
                            ''..Modify the Location of the Start Point
                            For Each startPoint As Point3d In ArcVertexCollection.Keys
                                ''.. If the startpoint is equal to start point then compare
                                If lineArc.StartPoint.DistanceTo(startPoint) <= 0.01 Then
                                    ' Example: an arc from (10,0) to (12,0) and a polyline
                                    ' starting at (10.005,0). The distance is 0.005, which is
                                    ' within 0.01, so vertex 0 moves to (12,0) and the line
                                    ' bridges the jumper gap.
                                    lineArc.SetPointAt(0, New Point2d(ArcVertexCollection.Item(startPoint).X, ArcVertexCollection.Item(startPoint).Y))
                                End If
                                ''..Check if the startpoint is same as Endpoint of the line
                                If lineArc.EndPoint.DistanceTo(startPoint) <= 0.01 Then
                                    ' The last vertex is NumberOfVertices - 1. Only X and Y of the
                                    ' arc end are used.
                                    lineArc.SetPointAt(lineArc.NumberOfVertices - 1, New Point2d(ArcVertexCollection.Item(startPoint).X, ArcVertexCollection.Item(startPoint).Y))
                                End If
                            Next
                            ' Conversion happens after snapping, so the connector is built with
                            ' the adjusted end points.
                            oCreateConnection.ChangePolylineToConnector(acDoc, acTrans, lineArc, oConnType, AppStr)
                            '..closing the line
                            lineArc.DowngradeOpen()
                            jumper1Array.Add(ObjID)

                            ''..Create a Polyline from a single line and change that polyline to connector
                        ElseIf TypeOf acEnt Is Line Then
                            '..we have the lines all the lines now...Create a polyline
                            Dim ArcBtrLineRec As BlockTable = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
                            ' Model space is looked up for each line, because the new polyline is
                            ' appended there.
                            Dim ArcBtrLineTableRec As BlockTableRecord = acTrans.GetObject(ArcBtrLineRec(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                            Dim SingleLine As Line = acEnt
                            ' A zero-length line produces no polyline but is still erased below.
                            If SingleLine.Length > 0 Then
                                Dim SinglePline As New Polyline
                                SinglePline.SetDatabaseDefaults()
                                SinglePline.AddVertexAt(0, New Point2d(SingleLine.StartPoint.X, SingleLine.StartPoint.Y), 0, 0, 0)
                                SinglePline.AddVertexAt(1, New Point2d(SingleLine.EndPoint.X, SingleLine.EndPoint.Y), 0, 0, 0)
                                Dim PolyID1 As ObjectId
                                For Each startPoint As Point3d In ArcVertexCollection.Keys
                                    ''.. If the startpont is equal to start point then compare
                                    If SinglePline.StartPoint.DistanceTo(startPoint) <= 0.01 Then
                                        SinglePline.SetPointAt(0, New Point2d(ArcVertexCollection.Item(startPoint).X, ArcVertexCollection.Item(startPoint).Y))
                                    End If
                                    ''..Check if the startpoint is same as Endpoint of the line
                                    If SinglePline.EndPoint.DistanceTo(startPoint) <= 0.01 Then
                                        SinglePline.SetPointAt(SinglePline.NumberOfVertices - 1, New Point2d(ArcVertexCollection.Item(startPoint).X, ArcVertexCollection.Item(startPoint).Y))
                                    End If
                                Next
                                PolyID1 = ArcBtrLineTableRec.AppendEntity(SinglePline)
                                ' The polyline is registered before conversion, so
                                ' ChangePolylineToConnector works on a database-resident entity.
                                acTrans.AddNewlyCreatedDBObject(SinglePline, True)
                                oCreateConnection.ChangePolylineToConnector(acDoc, acTrans, SinglePline, oConnType, AppStr)
                                jumper1Array.Add(PolyID1)
                            End If

                            ' The original line is erased whether or not a polyline replaced it.
                            acEnt.UpgradeOpen()
                            acEnt.Erase()
                        End If
                        acEnt.Dispose()
                    End If
                Next
                ' Returns only the connectors produced here; the erased arcs are no longer part of
                ' the result.
                acTrans.Commit()
                Return jumper1Array
            Catch ex As Exception
                acTrans.Abort()
                Return Nothing
            End Try
        End Using
    End Function

    '..Created Block from selected ObjectIDs
    Private Function CreateBlk(ByVal ids As ObjectIdCollection, ByVal doc As Document, ByVal pt As Point3d) As ObjectId
        ' Builds a new block definition named by a fresh GUID from the selected entities. A single
        ' selected symbol is first unwrapped into plain geometry. In metric drawings the contents
        ' are rescaled. The bounding box of the visible entities is measured, and if no ITEM#
        ' attribute definition exists, one is added at the box's lower-right corner. The origin is
        ' moved to BasePoint. Returns the ID of the new definition, even when the transaction was
        ' aborted.
        Dim ed As Editor = doc.Editor
        Dim db As Database = doc.Database
        ' This takes its own lock, nested inside the one ConvertSymbol already holds, and releases
        ' it in the Finally block.
        Dim doclock As DocumentLock = doc.LockDocument()
        Dim btrid As ObjectId
        Dim itemBlock As New ObjectId
        ' Start a transaction
        Using acTrans As Transaction = db.TransactionManager.StartTransaction()
            Try
                ' Open the Block table for read
                Dim acBlkTbl As BlockTable = acTrans.GetObject(db.BlockTableId, OpenMode.ForRead)

                Dim acBlkTblRec As New BlockTableRecord

                ' The GUID name cannot collide with an existing block name. ConvertSymbol reads
                ' the same name afterwards for DrawingName.
                blkName = System.Guid.NewGuid().ToString
                acBlkTblRec.Name = blkName
                acBlkTbl.UpgradeOpen()
                btrid = acBlkTbl.Add(acBlkTblRec)
                acTrans.AddNewlyCreatedDBObject(acBlkTblRec, True)
                ' Looked up by name, so this is the same ID Add returned in btrid.
                itemBlock = acBlkTbl(blkName)

                Dim acIDMap As New IdMapping()

                ' Copies the selected entities into the new definition. The originals stay in
                ' model space until ConvertSymbol erases them.
                db.DeepCloneObjects(ids, itemBlock, acIDMap, False)

                Dim objBlocksEnum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator()
                Dim oSymbolProperty As New ObvaRia.SymbolProperty(doc)

                '..ITEM ID..
                Dim Item_objIDColl As ObjectIdCollection
                '..ITEM ID..
                Item_objIDColl = New ObjectIdCollection()
                For Each selId As ObjectId In ids
                    Item_objIDColl.Add(selId)
                Next
                Dim objEntity As Entity
                If Item_objIDColl.Count = 1 Then
                    Dim ScaleVal As Double = 1.0
                    While objBlocksEnum.MoveNext()
                        Dim objEnt As Entity = acTrans.GetObject(objBlocksEnum.Current, OpenMode.ForWrite)
                        If TypeOf objEnt Is BlockReference Then
                            Dim blockRef As BlockReference = objEnt
                            If oSymbolProperty.IsValidSymbol(blockRef) Then
                                ' Erases the attribute definitions from the nested symbol's own
                                ' block definition before the explode, so no old attribute
                                ' definitions reach the new block.
                                DeleteDisplayText(acTrans, blockRef)
                                ' Resetting the scale to 1 makes the exploded geometry come out at
                                ' the nested definition's own size.
                                blockRef.ScaleFactors = New Scale3d(ScaleVal)
                                ' The exploded pieces go into the owner, which is the new block;
                                ' the reference itself is then erased.
                                blockRef.ExplodeToOwnerSpace()
                                blockRef.Erase()
                            End If
                        End If
                        objEnt.DowngradeOpen()
                        Exit While
                    End While
                End If
                Dim objecttype As HyDrawCAD2024_Utility.Settings
                ' Settings are read from the form's acDoc rather than the doc parameter.
                objecttype = HyDrawCAD2024_Utility.CUtility.ReadData(acDoc)
                Dim sf As Double = 1.0
                If objecttype.DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.EnumUnitmm Then
                    sf = 25.4
                End If
                If sf.Equals(1.0) = False Then
                    ' With sf = 25.4, Math.Round(26 / 25.4, 1) = Math.Round(1.0236, 1) = 1.0, so
                    ' every entity is scaled by 1.0 about BasePoint.
                    Dim transform As Matrix3d = Matrix3d.Scaling(Math.Round(26 / sf, 1), BasePoint)
                    objBlocksEnum = acBlkTblRec.GetEnumerator
                    While objBlocksEnum.MoveNext
                        objEntity = acTrans.GetObject(objBlocksEnum.Current, OpenMode.ForWrite)
                        objEntity.TransformBy(transform)
                        objEntity.DowngradeOpen()
                    End While
                End If
                ' True until the first visible entity seeds the bounding box; later entities only
                ' widen it.
                Dim itemtextFlg As Boolean = True
                objBlocksEnum = acBlkTblRec.GetEnumerator()
                ' Index 0 holds X and index 1 holds Y for the box's minimum and maximum corners.
                Dim itemtextPosMin(1) As Double
                Dim itemTextPosMax(1) As Double
                Dim itemID As New ObjectId
                While objBlocksEnum.MoveNext()
                    objEntity = acTrans.GetObject(objBlocksEnum.Current, OpenMode.ForRead)
                    If TypeOf objEntity Is AttributeDefinition Then
                        Dim attDef As AttributeDefinition = objEntity
                        ' The tag comparison is case-sensitive here. Attribute definitions never
                        ' contribute to the extents.
                        If attDef.Tag = "ITEM#" Then
                            itemID = attDef.ObjectId
                        End If
                    ElseIf objEntity.Visible Then
                        ' Example: extents (0,0)-(2,1) and (1,-1)-(3,0.5) give a box from (0,-1)
                        ' to (3,1). An entity whose extents cannot be computed throws here, and
                        ' the whole block creation is aborted.
                        Dim myExtents As Extents3d = objEntity.GeometricExtents
                        If itemtextFlg Then
                            itemtextPosMin(0) = myExtents.MinPoint.X
                            itemtextPosMin(1) = myExtents.MinPoint.Y
                            itemTextPosMax(0) = myExtents.MaxPoint.X
                            itemTextPosMax(1) = myExtents.MaxPoint.Y
                            itemtextFlg = False
                        Else
                            If myExtents.MinPoint.X <= itemtextPosMin(0) Then itemtextPosMin(0) = myExtents.MinPoint.X
                            If myExtents.MinPoint.Y <= itemtextPosMin(1) Then itemtextPosMin(1) = myExtents.MinPoint.Y
                            If myExtents.MaxPoint.X >= itemTextPosMax(0) Then itemTextPosMax(0) = myExtents.MaxPoint.X
                            If myExtents.MaxPoint.Y >= itemTextPosMax(1) Then itemTextPosMax(1) = myExtents.MaxPoint.Y
                        End If
                    End If
                End While
                If itemID.IsNull = True Then '..Adding ItemID to the validated symbol if not existing
                    ' The item ID goes at the lower-right corner of the box: (3,-1,0) in the
                    ' example above. With no visible entities, both arrays stay at 0 and the point
                    ' is (0,0,0).
                    Dim ItemPosition As New Point3d(itemTextPosMax(0), itemtextPosMin(1), 0.0)
                    ' InsertItemID explodes the item-ID drawing into this block. The loop below
                    ' then finds the ITEM# definition the explode left behind.
                    If InsertItemID(acTrans, doc, ItemPosition, btrid, itemID) Then
                        objBlocksEnum = acBlkTblRec.GetEnumerator()
                        While objBlocksEnum.MoveNext()
                            objEntity = acTrans.GetObject(objBlocksEnum.Current, OpenMode.ForRead)
                            If TypeOf objEntity Is AttributeDefinition Then
                                Dim attDef As AttributeDefinition = objEntity
                                If attDef.Tag = "ITEM#" Then
                                    itemID = attDef.ObjectId
                                    If sf.Equals(1.0) = False Then
                                        attDef.UpgradeOpen()
                                        ' The scaling centre sits 0.26 left of the box's right
                                        ' edge, on its bottom line.
                                        Dim pnt As New Point3d(itemTextPosMax(0) - 0.26, itemtextPosMin(1), 0)
                                        ' With sf = 25.4, Math.Round(1.5 / 25.4, 1) =
                                        ' Math.Round(0.059, 1) = 0.1, so the new ITEM# definition
                                        ' shrinks to a tenth of its size about that point.
                                        Dim transform As Matrix3d = Matrix3d.Scaling(Math.Round(1.5 / sf, 1), pnt)
                                        attDef.TransformBy(transform)
                                        attDef.DowngradeOpen()
                                    End If
                                    Item_objIDColl.Add(itemID)
                                    Exit While
                                End If
                            End If
                        End While
                    End If
                End If
                acBlkTblRec.Origin = acBlkTblRec.Origin.TransformBy(Matrix3d.Displacement(New Point3d(0.0, 0.0, 0.0).GetVectorTo(BasePoint)))
                db.DeepCloneObjects(ids, itemBlock, acIDMap, False)
                acTrans.Commit()
            Catch ex As System.Exception
                ' An abort discards the definition, but itemBlock may already hold its ID and is
                ' still returned.
                acTrans.Abort()
            Finally
                doclock.Dispose()
            End Try
        End Using
        Return itemBlock
    End Function

    ''' <summary>
    ''' Builds a GUID-named block in the same way as CreateBlk, with these differences. The origin
    ''' is set to pt up front and never displaced. The nested symbol is reset to 25.4 in metric
    ''' drawings. The contents are rescaled by the X scale of the first block reference named PORT.
    ''' The item-ID definition gets no extra scaling. The lock and transaction are released in
    ''' Finally.
    ''' </summary>
    Private Function CreateBlk1(ByVal ids As ObjectIdCollection, ByVal doc As Document, ByVal pt As Point3d) As ObjectId
        Dim ed As Editor = doc.Editor
        Dim db As Database = doc.Database
        Dim doclock As DocumentLock = doc.LockDocument()
        Dim btrid As ObjectId
        Dim itemBlock As New ObjectId
        ' Start a transaction
        Dim acTrans As Transaction = db.TransactionManager.StartTransaction()
        ' Open the Block table for read
        Dim acBlkTbl As BlockTable = acTrans.GetObject(db.BlockTableId, OpenMode.ForRead)

        Dim acBlkTblRec As New BlockTableRecord
        ' The origin is taken from pt here, whereas CreateBlk uses BasePoint.
        acBlkTblRec.Origin = pt

        blkName = System.Guid.NewGuid().ToString
        acBlkTblRec.Name = blkName
        Try
            acBlkTbl.UpgradeOpen()
            btrid = acBlkTbl.Add(acBlkTblRec)
            acTrans.AddNewlyCreatedDBObject(acBlkTblRec, True)
            itemBlock = acBlkTbl(blkName)

            Dim acIDMap As New IdMapping()

            db.DeepCloneObjects(ids, itemBlock, acIDMap, False)

            Dim objBlocksEnum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator()
            Dim oSymbolProperty As New ObvaRia.SymbolProperty(doc)

            '..ITEM ID..
            Dim Item_objIDColl As ObjectIdCollection
            '..ITEM ID..
            Item_objIDColl = ids
            Dim objEntity As Entity
            Dim ScaleVal As Double = 1.0
            Dim objecttype As HyDrawCAD2024_Utility.Settings
            ' ScaleVal becomes 25.4 in metric drawings. It is applied to the nested symbol's scale
            ' below, then may be overwritten by a port's scale.
            objecttype = HyDrawCAD2024_Utility.CUtility.ReadData(acDoc)
            If objecttype.DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.EnumUnitmm Then
                ScaleVal = 25.4
            End If
            If Item_objIDColl.Count = 1 Then
                While objBlocksEnum.MoveNext()
                    objEntity = acTrans.GetObject(objBlocksEnum.Current, OpenMode.ForWrite)
                    If TypeOf objEntity Is BlockReference Then
                        Dim blockRef As BlockReference = objEntity
                        If oSymbolProperty.IsValidSymbol(blockRef) Then
                            DeleteDisplayText(acTrans, blockRef)
                            blockRef.ScaleFactors = New Scale3d(ScaleVal)
                            blockRef.ExplodeToOwnerSpace()
                            blockRef.Erase()
                        End If
                    End If
                    objEntity.DowngradeOpen()
                    Exit While
                End While
            End If

            '..Get the Port Block
            objBlocksEnum = acBlkTblRec.GetEnumerator()
            While objBlocksEnum.MoveNext()
                objEntity = acTrans.GetObject(objBlocksEnum.Current, OpenMode.ForRead)
                If TypeOf objEntity Is BlockReference Then
                    Dim blkRef As BlockReference = objEntity
                    ' The name comparison is case-insensitive. The first PORT reference found
                    ' supplies the scale. Without one, ScaleVal keeps 1.0 or 25.4 from above.
                    If blkRef.Name.ToUpper = "PORT" Then
                        ScaleVal = blkRef.ScaleFactors.X
                        Exit While
                    End If
                End If
            End While
            If Not ScaleVal.Equals(1.0) Then
                ' The inverse scale, rounded to one decimal below unit scale: a port scale of 0.5
                ' gives 2.0, which doubles the contents about BasePoint, and a scale of 3 gives 1/3.
                Dim transform As Matrix3d = Matrix3d.Scaling(If(ScaleVal > 1.0, 1.0 / ScaleVal, Math.Round(1 / ScaleVal, 1)), BasePoint)
                objBlocksEnum = acBlkTblRec.GetEnumerator
                While objBlocksEnum.MoveNext
                    objEntity = acTrans.GetObject(objBlocksEnum.Current, OpenMode.ForWrite)
                    objEntity.TransformBy(transform)
                    objEntity.DowngradeOpen()
                End While
            End If
            Dim itemtextFlg As Boolean = True
            objBlocksEnum = acBlkTblRec.GetEnumerator()
            Dim itemtextPosMin(1) As Double
            Dim itemTextPosMax(1) As Double
            Dim itemID As New ObjectId
            While objBlocksEnum.MoveNext()
                objEntity = acTrans.GetObject(objBlocksEnum.Current, OpenMode.ForRead)
                If TypeOf objEntity Is AttributeDefinition Then
                    Dim attDef As AttributeDefinition = objEntity
                    If attDef.Tag = "ITEM#" Then
                        itemID = attDef.ObjectId
                    End If
                ElseIf objEntity.Visible Then
                    Dim myExtents As Extents3d = objEntity.GeometricExtents
                    If itemtextFlg Then
                        itemtextPosMin(0) = myExtents.MinPoint.X
                        itemtextPosMin(1) = myExtents.MinPoint.Y
                        itemTextPosMax(0) = myExtents.MaxPoint.X
                        itemTextPosMax(1) = myExtents.MaxPoint.Y
                        itemtextFlg = False
                    Else
                        If myExtents.MinPoint.X <= itemtextPosMin(0) Then itemtextPosMin(0) = myExtents.MinPoint.X
                        If myExtents.MinPoint.Y <= itemtextPosMin(1) Then itemtextPosMin(1) = myExtents.MinPoint.Y
                        If myExtents.MaxPoint.X >= itemTextPosMax(0) Then itemTextPosMax(0) = myExtents.MaxPoint.X
                        If myExtents.MaxPoint.Y >= itemTextPosMax(1) Then itemTextPosMax(1) = myExtents.MaxPoint.Y
                    End If
                End If
            End While
            If itemID.IsNull = True Then '..Adding ItemID to the validated symbol if not existing
                Dim ItemPosition As New Point3d(itemTextPosMax(0), itemtextPosMin(1), 0.0)
                If InsertItemID(acTrans, doc, ItemPosition, btrid, itemID) Then
                    ' Adds the ID InsertItemID returned, and the loop then also adds the ITEM#
                    ' definition's ID. Both go into the caller's collection through the shared
                    ' reference.
                    Item_objIDColl.Add(itemID)
                    objBlocksEnum = acBlkTblRec.GetEnumerator()
                    While objBlocksEnum.MoveNext()
                        objEntity = acTrans.GetObject(objBlocksEnum.Current, OpenMode.ForRead)
                        If TypeOf objEntity Is AttributeDefinition Then
                            Dim attDef As AttributeDefinition = objEntity
                            If attDef.Tag = "ITEM#" Then
                                itemID = attDef.ObjectId
                                Item_objIDColl.Add(itemID)
                                Exit While
                            End If
                        End If
                    End While
                End If
            End If

            db.DeepCloneObjects(ids, itemBlock, acIDMap, False)
            acTrans.Commit()
        Catch ex As System.Exception
            acTrans.Abort()
        Finally
            doclock.Dispose()
            acTrans.Dispose()
        End Try
        Return itemBlock
    End Function

    ''' <summary>
    ''' Reads ItemID.dwg from the symbol library into a side database, inserts it into the drawing
    ''' as a block definition, and places a reference to it at Point inside the block btrid. The
    ''' reference is exploded there and then erased, so only its contents remain. ItemIDObjID
    ''' receives the inserted definition's ID. Returns False if the file is missing (after showing a
    ''' message) or if any step throws.
    ''' </summary>
    Private Function InsertItemID(ByVal acTrans As Transaction, ByVal acDoc As Autodesk.AutoCAD.ApplicationServices.Document, ByVal Point As Autodesk.AutoCAD.Geometry.Point3d, ByVal btrid As ObjectId, ByRef ItemIDObjID As ObjectId) As Boolean

        Dim oUtility As New HyDrawCAD2024_Utility.CUtility
        Dim strFilename As String = oUtility.SymbolLibraryPath _
                                    & "\Miscellaneous Symbols\dwg\ItemID.dwg"
        If System.IO.File.Exists(strFilename) = False Then
            MsgBox(resManager.GetString("ItemIDNotExistInLibrary"), , Me.Text)
            Return False
        End If
        Try
            Dim acBlkTbl As BlockTable = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
            Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(btrid, OpenMode.ForWrite)

            ' Database(False, True) creates an empty database with no default drawing and no
            ' document, suitable only for reading the file in.
            Using blkDb As New Database(False, True)
                blkDb.ReadDwgFile(strFilename, System.IO.FileShare.Read, True, "")
                ' Copies the side database into the drawing as a block definition before the side
                ' database is disposed by the Using block.
                ItemIDObjID = acDoc.Database.Insert(String.Empty, blkDb, True)
                Dim ItemIDBlkRec As BlockTableRecord = acTrans.GetObject(ItemIDObjID, OpenMode.ForWrite)
                ItemIDBlkRec.Dispose()
            End Using

            Dim acBlkRef As BlockReference = New BlockReference(Point, ItemIDObjID)
            acBlkTblRec.AppendEntity(acBlkRef)
            acTrans.AddNewlyCreatedDBObject(acBlkRef, True)
            ' The definition's entities, including any attribute definitions, are copied into the
            ' target block; erasing the reference afterwards leaves only those copies.
            acBlkRef.ExplodeToOwnerSpace()
            acBlkRef.Erase()
            acBlkTblRec.DowngradeOpen()

            InsertItemID = True
        Catch
            InsertItemID = False
        End Try
    End Function

    ''' <summary>
    ''' Makes the new symbol the pickfirst selection and opens its property view. A null ID, for
    ''' example after a failed insert, does nothing.
    ''' </summary>
    Private Sub SelectSymbol(ByVal SymbolID As ObjectId, ByVal acTrans As Transaction)
        Dim IdArray(0) As ObjectId
        If Not SymbolID.IsNull Then
            IdArray(0) = SymbolID
            acDoc.Editor.SetImpliedSelection(IdArray)
            acDoc.Editor.UpdateScreen()
            ''..Show Symbol Property
            HyDrawCAD_PropertyManager.HyDrawPropertyManager.ShowSymbolProperty(SymbolID)
        End If
    End Sub

    ''' <summary>
    ''' pnt is written, and True returned, only when the user picks a point. Cancel and every other
    ''' prompt status return False and leave pnt unchanged. The command prompt is posted again
    ''' afterwards, twice when a point was picked.
    ''' </summary>
    Private Function getInsertionPoint(ByRef pnt As Point3d) As Boolean
        getInsertionPoint = False
        Dim acDocEditor As Editor = acDoc.Editor
        Dim opt As PromptPointOptions = New PromptPointOptions(vbLf + resManager.GetString("SpecifyInsertionPoint"))
        Dim res As PromptPointResult = acDocEditor.GetPoint(opt)
        If res.Status = PromptStatus.OK Then
            acedPostCommandPrompt()
            Autodesk.AutoCAD.Internal.Utils.PostCommandPrompt()
            pnt = res.Value
            opt.BasePoint = pnt
            opt.UseBasePoint = True
            getInsertionPoint = True
        ElseIf res.Status = PromptStatus.Cancel Then
            getInsertionPoint = False

        End If
        acedPostCommandPrompt()
        Autodesk.AutoCAD.Internal.Utils.PostCommandPrompt()
    End Function

    ''' <summary>
    ''' Writes ItemID into the first attribute of the block reference whose tag is ITEM#, compared
    ''' case-insensitively. In metric drawings the attribute is scaled about its own position by
    ''' Math.Round(26 / 25.4, 1) = 1.0. If no ITEM# attribute exists, nothing changes and the
    ''' transaction still commits.
    ''' </summary>
    Public Sub UpadateItemIDNew(ByVal oEntityId As ObjectId, ByVal ItemID As String, ByVal Doc As Autodesk.AutoCAD.ApplicationServices.Document)
        Using acTrans As Transaction = oEntityId.Database.TransactionManager.StartTransaction
            Try

                Dim rb As New Autodesk.AutoCAD.DatabaseServices.ResultBuffer(New Autodesk.AutoCAD.DatabaseServices.TypedValue(CInt(Autodesk.AutoCAD.DatabaseServices.DxfCode.Text), ItemID))
                ' The lock is taken inside the transaction and released just before Commit.
                Dim oDLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = Doc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
                Dim sf As Double = 1.0
                Dim objecttype As HyDrawCAD2024_Utility.Settings
                objecttype = HyDrawCAD2024_Utility.CUtility.ReadData(Doc)
                If objecttype.DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.EnumUnitmm Then
                    sf = 25.4
                End If
                Dim blkRef As BlockReference = acTrans.GetObject(oEntityId, OpenMode.ForRead)
                Dim attcol As AttributeCollection = blkRef.AttributeCollection
                For Each Att As ObjectId In attcol
                    Dim Attref As AttributeReference = acTrans.GetObject(Att, OpenMode.ForWrite)
                    If Attref.Tag.ToUpper = "ITEM#" Then
                        Attref.TextString = ItemID
                        If Not sf.Equals(1.0) Then
                            Dim transform As Matrix3d = Matrix3d.Scaling(Math.Round(26 / sf, 1), Attref.Position)
                            Attref.TransformBy(transform)
                        End If
                        Attref.Dispose()
                        ' Only the first matching attribute is updated.
                        Exit For
                    End If
                Next
                oDLock.Dispose()
                acTrans.Commit()

            Catch ex As Exception
                acTrans.Abort()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Opens the block definition behind BlkRef for write and erases every attribute definition in
    ''' it. This changes the definition itself, not just this reference.
    ''' </summary>
    Private Sub DeleteDisplayText(ByVal acTrans As Transaction, ByRef BlkRef As BlockReference)
        Dim blockRec As BlockTableRecord = acTrans.GetObject(BlkRef.BlockTableRecord, OpenMode.ForWrite)
        Dim blockEnum As BlockTableRecordEnumerator = blockRec.GetEnumerator()
        While blockEnum.MoveNext()
            Dim ObjEntity As DBObject = acTrans.GetObject(blockEnum.Current, OpenMode.ForWrite)
            If TypeOf ObjEntity Is AttributeDefinition Then
                ObjEntity.Erase()
            End If
        End While
    End Sub

    ''' <summary>
    ''' Loads Port.dwg from the symbol library and asks for a point. It then inserts a port
    ''' reference in model space, scaled to the drawing units, and builds attribute references from
    ''' the definition's attribute definitions. The PORT_NAME attribute is given its text and XData,
    ''' and the new port's ID is appended to objIdColl.
    ''' </summary>
    Public Sub InsertPort()
        Dim oUtility As New HyDrawCAD2024_Utility.CUtility
        Dim strFilename As String = oUtility.SymbolLibraryPath _
                                    & "\Miscellaneous Symbols\dwg\Port.dwg"
        If System.IO.File.Exists(strFilename) = False Then
            MsgBox(resManager.GetString("PortSymbolNotExistInLibrary"), , Me.Text)
            Exit Sub
        End If

        Dim sf As Double
        Dim objecttype As HyDrawCAD2024_Utility.Settings
        objecttype = HyDrawCAD2024_Utility.CUtility.ReadData(acDoc)
        Dim PortName As String = Nothing
        Dim OtherName As String = Nothing
        Dim BtrName As String = System.IO.Path.GetFileNameWithoutExtension(strFilename)
        If objecttype.DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.EnumUnitmm Then
            ' Math.Round(0.03937007874015748, 6) = 0.03937 is the scale used in metric drawings;
            ' otherwise the scale is 1.0.
            sf = Math.Round(0.03937007874015748, 6)
        Else
            sf = 1.0
        End If

        objecttype = Nothing
        ' Prompting happens before any transaction or lock is opened; anything other than OK skips
        ' the insertion entirely.
        Dim pPtRes As PromptPointResult = acDoc.Editor.GetPoint(New PromptPointOptions(resManager.GetString("SpecifyPortInsertionPoint")))

        '..Insert Port
        If pPtRes.Status = PromptStatus.OK Then
            Dim PickPt As Point3d = pPtRes.Value
            ''.. Insert Port Dynamic Block
            Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction(), acDocLock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
                Try
                    Dim acBlkTbl As BlockTable = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
                    Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    Dim BlockObjId As ObjectId
                    Dim blkTblRec As BlockTableRecord
                    ' An existing definition with that name is reused. Otherwise the port drawing
                    ' is read into a side database, inserted and renamed.
                    If acBlkTbl.Has(BtrName) Then
                        blkTblRec = acTrans.GetObject(acBlkTbl(BtrName), OpenMode.ForRead)
                        BlockObjId = blkTblRec.Id
                    Else
                        Dim acPortDB As New Database(False, True)
                        acPortDB.ReadDwgFile(strFilename, IO.FileShare.Read, True, "")
                        ' The side database can be disposed right after Insert, because the
                        ' definition has already been copied into the drawing.
                        BlockObjId = acDoc.Database.Insert(String.Empty, acPortDB, True)
                        acPortDB.Dispose()
                        blkTblRec = acTrans.GetObject(BlockObjId, OpenMode.ForWrite)
                        blkTblRec.Name = BtrName
                    End If

                    Dim acBlkRfrnce As New BlockReference(PickPt, BlockObjId)
                    acBlkRfrnce.ScaleFactors = New Scale3d(sf) '..set the scale factor of the symbol
                    acBlkTblRec.AppendEntity(acBlkRfrnce)
                    acTrans.AddNewlyCreatedDBObject(acBlkRfrnce, True)

                    Dim acAttrRef As AttributeReference = Nothing
                    Dim acAttrRefRes As ObjectId

                    Dim objBlocksEnum As BlockTableRecordEnumerator = blkTblRec.GetEnumerator()

                    While objBlocksEnum.MoveNext()
                        Dim objEntity As Entity = acTrans.GetObject(objBlocksEnum.Current, OpenMode.ForWrite)
                        If TypeOf objEntity Is AttributeDefinition Then
                            Dim attDef As AttributeDefinition = objEntity
                            Dim acAttrRef1 As New AttributeReference
                            ' SetAttributeFromBlock positions each attribute through the
                            ' reference's BlockTransform, so the attributes follow the pick point
                            ' and scale.
                            acAttrRef1.SetAttributeFromBlock(attDef, acBlkRfrnce.BlockTransform)
                            acAttrRefRes = acBlkRfrnce.AttributeCollection.AppendAttribute(acAttrRef1)
                            acTrans.AddNewlyCreatedDBObject(acAttrRef1, True)
                            If acAttrRef1.Tag.ToUpper = "PORT_NAME" Then
                                acAttrRef = acAttrRef1
                                ' PortName and OtherName are still Nothing at this point, so
                                ' SaveDualPortName stores empty strings.
                                SaveDualPortName(acTrans, acAttrRef1, PortName, OtherName)
                            End If
                        End If
                    End While
                    acTrans.Commit()
                    ' The regeneration runs after Commit, so the new port is drawn.
                    acDoc.Editor.Regen()
                    ' Appending the port to objIdColl makes it part of the set that symbol
                    ' conversion later clones and erases.
                    objIdColl.Add(acBlkRfrnce.ObjectId)
                Catch ex As Exception
                    acTrans.Abort()
                End Try
            End Using
        End If
        '..end insert port
    End Sub

    '..insert//add dual port name
    Private Sub SaveDualPortName(ByVal otrans As Transaction, ByVal oAttr As AttributeReference, ByVal PortName As String, ByVal OtherName As String)
        ' Sets the attribute text to PortName and attaches XData in this order: the application
        ' name "DualPortName", PortName, OtherName and a real starting length of 0.0. Nothing
        ' inputs are turned into empty strings first.
        If PortName Is Nothing Then PortName = String.Empty
        If OtherName Is Nothing Then OtherName = String.Empty
        Dim startleng As Double = 0.0
        oAttr.UpgradeOpen()
        oAttr.TextString = String.Empty
        oAttr.TextString = PortName
        Dim buf As New ResultBuffer
        buf.Add(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), "DualPortName"))
        buf.Add(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), PortName))
        buf.Add(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), OtherName))
        buf.Add(New TypedValue(CInt(DxfCode.ExtendedDataReal), startleng))

        ' GetObject on an ObjectId uses the top transaction, which here is otrans. The application
        ' name must be registered before XData can be assigned.
        Dim regT As RegAppTable = acDoc.Database.RegAppTableId.GetObject(OpenMode.ForWrite)
        ' Element 0 of the buffer is the application name, so it doubles as the name looked up and
        ' registered.
        If regT.Has(buf.AsArray()(0).Value) = False Then
            Dim regR As RegAppTableRecord = New RegAppTableRecord
            regR.Name = buf.AsArray()(0).Value
            regT.Add(regR)
            otrans.AddNewlyCreatedDBObject(regR, True)
        End If

        oAttr.XData = buf
    End Sub

    Private Function GetSelected() As Boolean
        Try
            ' Reads the pickfirst set and then clears it. With no pickfirst set, the result
            ' depends only on whatever ImpliedSelectedObjIDs already held, so an earlier selection
            ' still returns True.
            Dim res As PromptSelectionResult = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor().SelectImplied
            If res.Status = PromptStatus.OK Then
                ImpliedSelectedObjIDs = res.Value.GetObjectIds
                Dim oMt() As ObjectId = Nothing
                Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor.SetImpliedSelection(oMt)
            End If
            If ImpliedSelectedObjIDs Is Nothing Then
                GetSelected = False
                Exit Function
            End If
            GetSelected = True
        Catch
            GetSelected = False
        End Try
    End Function

    ''' <summary>
    ''' Refills the component types whenever the application changes, including the first selection
    ''' made in the Load handler.
    ''' </summary>
    Private Sub CmbAppType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CmbAppType.SelectedIndexChanged
        PopulateComponentType(CmbAppType.Text)
    End Sub

    ''' <summary>
    ''' Clears pickfirst first so the user is always prompted for a fresh selection, then fills both
    ''' the array and the collection with the same IDs. On cancel, objIdColl is empty and the array
    ''' keeps its previous contents.
    ''' </summary>
    Private Function GetSelection() As Boolean
        objIdColl = New ObjectIdCollection()
        Dim b As Boolean = False
        Dim oMt() As ObjectId = Nothing
        acDoc.Editor.SetImpliedSelection(oMt)
        Dim res As PromptSelectionResult = acDoc.Editor.GetSelection
        If res.Status = PromptStatus.OK Then
            ImpliedSelectedObjIDs = res.Value.GetObjectIds
            For j As Integer = 0 To ImpliedSelectedObjIDs.Count - 1
                objIdColl.Add(ImpliedSelectedObjIDs(j))
            Next
            b = True
        Else
            b = False
        End If
        GetSelection = b
    End Function

    Private Sub Btn_SelComp_Click(sender As Object, e As EventArgs) Handles Btn_SelComp.Click
        ' The form is hidden so the user can pick in the drawing, and it is shown again at the end
        ' whatever the outcome.
        Hide()
        Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView()
        If GetSelection() Then
            ' A symbol conversion needs both a selection and a base point. Either failure empties
            ' objIdColl and re-enables the connection group.
            If getInsertionPoint(BasePoint) = True Then
                ' While a symbol selection is pending, the connection group and this selection
                ' button are disabled and only Convert is enabled.
                GrpCTHConn.Enabled = False
                Btn_SelComp.Enabled = False
                LblSelComp.Enabled = False
                Btn_ConvertComp.Enabled = True
            Else
                GrpCTHConn.Enabled = True
                objIdColl = New ObjectIdCollection()
            End If
        Else
            GrpCTHConn.Enabled = True
            objIdColl = New ObjectIdCollection()
        End If

        Show()
    End Sub

    Private Sub Btn_ConvertComp_Click(sender As Object, e As EventArgs) Handles Btn_ConvertComp.Click

        '..Enable all button state
        GrpCTHConn.Enabled = True
        Btn_SelComp.Enabled = True
        LblSelComp.Enabled = True

        ' The controls are re-enabled before converting, so a failed conversion still leaves the
        ' dialog usable.
        ConvertSymbol()
        ' objIdColl still holds the IDs of the source entities ConvertSymbol erased.
        HyDrawCAD_ObjectsManager.HyDrawObjectsManager.UpdateActiveHyDrawSystem(objIdColl, False)
        Btn_ConvertComp.Enabled = False

    End Sub

    ''' <summary>
    ''' A connection conversion needs only a selection, no base point. A cancelled selection leaves
    ''' every control as it was.
    ''' </summary>
    Private Sub Btn_SelCon_Click(sender As Object, e As EventArgs) Handles Btn_SelCon.Click
        Hide()
        Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView()
        If GetSelection() Then
            GrpCTHSymbol.Enabled = False
            Btn_SelCon.Enabled = False
            LblSelCon.Enabled = False
            Btn_ConvertCon.Enabled = True
        End If
        Show()
    End Sub

    Private Sub Btn_ConvertCon_Click(sender As Object, e As EventArgs) Handles Btn_ConvertCon.Click

        '..Enable all button state
        GrpCTHSymbol.Enabled = True
        Btn_SelCon.Enabled = True
        LblSelCon.Enabled = True
        ' ChangeConLine works from ImpliedSelectedObjIDs, while objIdColl, passed on below, still
        ' holds the original selection IDs, including lines that were replaced and erased.
        ConvertConnLine()
        HyDrawCAD_ObjectsManager.HyDrawObjectsManager.UpdateActiveHyDrawSystem(objIdColl, False)
        Btn_ConvertCon.Enabled = False
    End Sub
End Class
