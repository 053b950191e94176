Imports System.Data.OleDb
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports System.ComponentModel
Imports System.Text
Imports HyDrawCAD2024_Utility.CUtility
Imports JalmeLia.CUtility
Imports HyDrawSystem.CommonModule
Imports HyDrawCAD2024_LicenseCheck.LicenseReader
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD.Internal

Partial Public Class AddSymbol
    Inherits Form

    ''' <summary>
    ''' Kept equal to the combo box text by both the selection-change and the text-change handlers,
    ''' so a typed entry counts the same as a picked one.
    ''' </summary>
    Private ComponentType As String = String.Empty
    Private ExistingCompType As String = String.Empty
    Private SolDictionary As New Dictionary(Of String, String)
    Private SolPositionDictionary As New Dictionary(Of String, Point3d)
    Private SolFuncDictionary As New Dictionary(Of String, String)
    Private SolFuncPositionDictionary As New Dictionary(Of String, Point3d)
    ''' <summary>
    ''' Each array has two elements, index 0 and 1, because VB array bounds are inclusive.
    ''' </summary>
    Dim minBoundryExt(1), maxBoundryExt(1) As Double
    ''' <summary>
    ''' Ports are keyed by Point3d, so two ports at exactly the same coordinates in one dictionary
    ''' would collide on the same key.
    ''' </summary>
    Private TopPortsDictionary As New Dictionary(Of Point3d, String)
    Private BottomPortsDictionary As New Dictionary(Of Point3d, String)
    Private LeftPortsDictionary As New Dictionary(Of Point3d, String)
    Private RightPortsDictionary As New Dictionary(Of Point3d, String)
    Dim SelectedDrawing As String = ""
    Dim MsgHeading As String = String.Empty, strDwgName As String = String.Empty, DwgFilepath As String = String.Empty
    Dim strDataPath As String = String.Empty, ConvertToSymbolBasePoint(1) As Double
    Dim strGifFilename As String = String.Empty
    ''' <summary>
    ''' IsSubsystem is set once in the constructor and decides which add routine cmdOk_Click runs.
    ''' </summary>
    Private IsSubsystem As Boolean = False, LibraryType As String = ""
    Public FolderID As Integer = 0, LibraryID As Integer = 0
    ' Check whether symbol is valid or not

    Private ValidSymbolCount As Integer = 0


    ''' <summary>
    ''' Captures the document that is active when the dialog is built; helpers that take no document
    ''' argument keep using it even if another drawing becomes active later.
    ''' </summary>
    Public Sub New(ByVal IsSubsys As Boolean)
        InitializeComponent()
        IsSubsystem = IsSubsys

        oActiveDocument = Core.Application.DocumentManager.MdiActiveDocument
        oDocsManager = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager
        resManager = New VestLocalization.ResManager
        MsgHeading = resManager.GetString("LibraryExplorer")
        With resManager
            .UpdateFromResourceFile(Me.Controls, Me.Text)
        End With
        ' SymbolProperty is built against the same captured document; CheckConnectionPoint
        ' recreates it if it has been cleared.
        oSymbolProperty = New ObvaRia.SymbolProperty(oActiveDocument)
    End Sub

    Private Sub ComboCompType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboCompType.SelectedIndexChanged
        ComponentType = ComboCompType.Text
    End Sub

    ''' <summary>
    ''' TextChanged also fires for typed text that matches no list item, which SelectedIndexChanged
    ''' alone would miss.
    ''' </summary>
    Private Sub ComboCompType_TextChanged(sender As Object, e As EventArgs) Handles ComboCompType.TextChanged
        ComponentType = ComboCompType.Text
    End Sub

    ''' <summary>
    ''' The form is only hidden while the add routine runs, so its fields stay intact; it is closed
    ''' after that routine returns.
    ''' </summary>
    Private Sub cmdOk_Click(sender As Object, e As EventArgs) Handles cmdOk.Click
        Me.Visible = False
        Utils.SetFocusToDwgView()
        If IsSubsystem = True Then
            AddSubSystem(False, False, "", Nothing)
        Else
            AddComponent(False, False, "", Nothing)
        End If
        Close()
    End Sub

    Private Sub FAddSymbol_Shown(sender As Object, e As EventArgs) Handles Me.Shown


        GetFormLocationAsPerScreen(Me)

    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Close()
    End Sub
    ''' <summary>
    ''' Finds the viewport record named "*Active" and changes it inside one transaction.
    ''' UpdateTiledViewportsInDatabase first writes the current on-screen view into the record, and
    ''' UpdateTiledViewportsFromDatabase then pushes the edited record back to the display.
    ''' </summary>
    Private Sub ModelZoomExtents(acTempDoc As Document, SzDoc As System.Windows.Size)
        Dim acCurDb As Database = acTempDoc.Database
        Dim acEd As Editor = acTempDoc.Editor
        ' A document lock is needed to change a drawing from a modeless context such as a form
        ' event.
        Dim locDoc As DocumentLock = acTempDoc.LockDocument()
        Dim acTrans As Transaction = acCurDb.TransactionManager.StartTransaction
        Try
            ' Get the viewport table

            Dim acVportTable As ViewportTable

            acVportTable = CType(acTrans.GetObject(acCurDb.ViewportTableId,
                                     OpenMode.ForRead),
                                     ViewportTable)

            For Each acObjID As ObjectId In acVportTable
                Dim acTempTVR As ViewportTableRecord

                acTempTVR = acTrans.GetObject(acObjID,
                                           OpenMode.ForRead)

                If acTempTVR.Name = "*Active" Then
                    acEd.UpdateTiledViewportsInDatabase()
                    ' The record is opened for read during the loop, so it must be upgraded before
                    ' SetViewportToExtentsTest can write to it.
                    acTempTVR.UpgradeOpen()

                    SetViewportToExtentsTest(SzDoc, acTempTVR)
                    acEd.UpdateTiledViewportsFromDatabase()
                    Exit For
                End If
            Next
            acTrans.Commit()

        Catch ex As Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
            locDoc.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Looks at the registered-application names (group code 1001) in the text's XData. It returns
    ''' True as soon as a name containing "ID" or "Function" has its own XData attached. Contains is
    ''' case-sensitive, so "SOL_ID" matches but "sol_id" does not. If XData exists but nothing
    ''' matches, the function ends without a Return and VB gives the default False.
    ''' </summary>
    Function IsSolenoidTextEntity(blkEntity As DBText) As Boolean
        Dim strAttrib As String = ""
        Dim DeviceID As String = ""
        Dim rbCollection, rbSol As ResultBuffer

        If (Not blkEntity.XData Is Nothing) Then
            rbCollection = blkEntity.XData
            For Each TypedValue In rbCollection
                If (TypedValue.TypeCode = 1001) Then
                    If (TypedValue.Value.ToString.Contains("ID")) Then
                        rbSol = blkEntity.GetXDataForApplication(TypedValue.Value.ToString)
                        If (Not rbSol Is Nothing) Then
                            Return True
                        End If
                    End If

                    If (TypedValue.Value.ToString.Contains("Function")) Then
                        rbSol = blkEntity.GetXDataForApplication(TypedValue.Value.ToString)
                        If (Not rbSol Is Nothing) Then
                            Return True
                        End If
                    End If

                End If
            Next
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Works the same way as IsSolenoidTextEntity, but only application names containing "Function"
    ''' count, so ID texts give False here.
    ''' </summary>
    Function IsSolenoidFunctionTextEntity(blkEntity As DBText) As Boolean
        Dim strAttrib As String = ""
        Dim DeviceID As String = ""
        Dim rbCollection, rbSol As ResultBuffer

        If (Not blkEntity.XData Is Nothing) Then
            rbCollection = blkEntity.XData
            For Each TypedValue In rbCollection
                If (TypedValue.TypeCode = 1001) Then
                    If (TypedValue.Value.ToString.Contains("Function")) Then
                        rbSol = blkEntity.GetXDataForApplication(TypedValue.Value.ToString)
                        If (Not rbSol Is Nothing) Then
                            Return True
                        End If
                    End If

                End If
            Next
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Sets the height of every PORT_NAME attribute on PORT block references placed directly in
    ''' model space. It uses 2.0 drawing units, or 0.0787 for imperial drawings. 2 mm divided by
    ''' 25.4 gives about 0.0787 in, so both values give the same printed size. Ports nested inside
    ''' other blocks are not reached.
    ''' </summary>
    Private Sub ChangePortName(acTemp As Document, IsImperial As Boolean)
        Dim PortRefName, PortTag As String, PortName As DBText, PortValue As String
        Dim locDoc As DocumentLock = acTemp.LockDocument()
        Dim acTrans As Transaction = acTemp.Database.TransactionManager.StartTransaction
        Try

            Dim TextHieght As Double = 2.0
            If IsImperial = True Then
                TextHieght = 0.0787 ' minimum font size in inches
            End If

            Dim acBlkTbl As BlockTable
            Dim acBlkTblRec As BlockTableRecord

            ' Open the Block table for read
            acBlkTbl = acTrans.GetObject(acTemp.Database.BlockTableId, OpenMode.ForRead)

            ' Open the Block table record Model space for read
            acBlkTblRec =
                        acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace),
                                                 OpenMode.ForRead)

            Dim blkIterator As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator()
            While blkIterator.MoveNext
                Dim acObject = acTrans.GetObject(blkIterator.Current, OpenMode.ForRead)
                If TypeOf (acObject) Is BlockReference Then
                    Dim acBlkRef As BlockReference = acObject
                    ' The block name is upper-cased, so "Port" and "port" match too. The tag test
                    ' below is exact-case, unlike the one in HidePortText.
                    If (acBlkRef.Name.ToUpperInvariant = "PORT") Then
                        Dim attRefs As Autodesk.AutoCAD.DatabaseServices.AttributeCollection = acBlkRef.AttributeCollection
                        For index As Integer = 0 To attRefs.Count - 1
                            Dim attRef As AttributeReference = acTrans.GetObject(attRefs(index), OpenMode.ForRead)
                            If attRef.Tag = "PORT_NAME" Then
                                ' The attribute was opened for read, so it must be upgraded before
                                ' its height can be set and is downgraded again once set.
                                attRef.UpgradeOpen()
                                attRef.Height = TextHieght
                                attRef.DowngradeOpen()
                                attRef.Dispose()
                            End If
                        Next

                    End If
                End If
            End While
            acTrans.Commit()
        Catch Ex As System.Exception
            ' All height changes share one transaction, so a failure on any port undoes every
            ' change made so far.
            acTrans.Abort()
        Finally
            locDoc.Dispose()
            acTrans.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Gathers the X and Y values of both extents corners of every selected entity except PORT
    ''' blocks, attribute references, texts and entities without extents. It sorts them and returns the midpoint of the
    ''' overall box with Z set to 0. For a line (0,0)-(10,4) and a circle with extents (8,2)-(14,6),
    ''' X runs 0..14 and Y runs 0..6, giving (7,3,0). No lock is taken because it only reads.
    ''' </summary>
    Private Function GetPortInsertionPoint(SelectedEntities As ObjectId()) As Point3d
        Dim MinPoint, MaxPoint, PortInsertionPoint As Point3d
        PortInsertionPoint = New Point3d()
        Dim MinXPtList As New List(Of Double)
        Dim MinYPtList As New List(Of Double)
        Dim MinXPtDict As New Dictionary(Of String, Point3d)
        Dim MaxXPtDict As New Dictionary(Of String, Point3d)
        Dim MinPt As New Point3d()
        Dim MaxPt As New Point3d()
        Dim tr As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction()
        Try
            For ent As Integer = 0 To SelectedEntities.Length - 1
                Dim selectedEnt As Entity = tr.GetObject(SelectedEntities(ent), OpenMode.ForRead)
                If TypeOf (selectedEnt) Is BlockReference Then
                    Dim acBlkRef As BlockReference = selectedEnt
                    If acBlkRef.Name.ToUpperInvariant = "PORT" Then

                    Else
                        ' Block references use GeometryExtentsBestFit; other entities use
                        ' GeometricExtents.
                        MaxPt = acBlkRef.GeometryExtentsBestFit.MaxPoint
                        MinPt = acBlkRef.GeometryExtentsBestFit.MinPoint
                        MinXPtList.Add(MaxPt.X)
                        MinXPtList.Add(MinPt.X)
                        MinYPtList.Add(MaxPt.Y)
                        MinYPtList.Add(MinPt.Y)
                    End If
                ElseIf (TypeOf (selectedEnt) Is AttributeReference) Then

                ElseIf (TypeOf (selectedEnt) Is DBText) Then

                Else
                    Dim entBounds As Extents3d? = selectedEnt.Bounds
                    If entBounds.HasValue Then
                        MaxPt = entBounds.Value.MaxPoint
                        MinPt = entBounds.Value.MinPoint
                        MinXPtList.Add(MaxPt.X)
                        MinXPtList.Add(MinPt.X)
                        MinYPtList.Add(MaxPt.Y)
                        MinYPtList.Add(MinPt.Y)
                    End If
                End If

            Next
            ' Both lists always grow together, so their counts are equal. When every selected
            ' entity was skipped, both are empty and the result stays at the origin.
            If MinXPtList.Count <> 0 And MinYPtList.Count <> 0 Then
                MinXPtList.Sort()
                MinYPtList.Sort()

                MaxPoint = New Point3d(MinXPtList(MinXPtList.Count - 1), MinYPtList(MinYPtList.Count - 1), 0.0)
                MinPoint = New Point3d(MinXPtList(0), MinYPtList(0), 0.0)

                PortInsertionPoint = New Point3d((MaxPoint.X + MinPoint.X) / 2, (MaxPoint.Y + MinPoint.Y) / 2, 0)
            End If

            tr.Commit()
        Catch ex As Exception
            ' If reading any entity fails, the point is never computed and the origin (0,0,0) is
            ' returned.
            tr.Abort()
        Finally
            tr.Dispose()
        End Try
        Return PortInsertionPoint
    End Function

    ''' <summary>
    ''' Looks for DBText whose XData holds any value containing SOLENOID or FUNCTION, ignoring case.
    ''' The first match shows an OK/Cancel warning once. OK removes that text and every later match
    ''' from the caller's collection. Cancel stops the scan and returns True with nothing further
    ''' removed. A return of True therefore means the user chose to cancel.
    ''' </summary>
    Private Function IsSolenoidPresent(ByRef objidcol As ObjectIdCollection) As Boolean
        Dim IsSol As Boolean = False
        Dim oSolEntity As Entity
        Dim MsgCount As Integer = 0
        Dim DoNotAdd As Boolean = False
        Dim Tracker As Integer
        Dim acTrans As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction
        Dim locDoc As DocumentLock = oActiveDocument.LockDocument()
        Try
            ' The loop runs backwards so that RemoveAt(i) only shifts items that have already been
            ' visited.
            For i As Integer = objidcol.Count - 1 To 0 Step -1
                oSolEntity = acTrans.GetObject(objidcol.Item(i), OpenMode.ForRead)
                If (TypeOf (oSolEntity) Is DBText) Then
                    Dim PortRefName As DBText = DirectCast(oSolEntity, DBText)
                    Dim SolName As TypedValue
                    Dim rbCollection As ResultBuffer = PortRefName.XData
                    If (Not rbCollection Is Nothing) Then
                        For Each TypedValue In rbCollection
                            If (TypedValue.Value.ToString.ToUpperInvariant.Contains("SOLENOID") Or TypedValue.Value.ToString.ToUpperInvariant.Contains("FUNCTION")) Then
                                If MsgCount = 0 Then ' This message should be displayed only once
                                    Tracker = MessageBox.Show(resManager.GetString("SolenoidCanOnlyBeAddedToAComponent") + vbNewLine + resManager.GetString("ClickOKToContinueTheCommandSolenoidIDWillNotBeAdded") + vbNewLine + resManager.GetString("ClickCancelToCancelTheCommand"), resManager.GetString("ManagePorts"), MessageBoxButtons.OKCancel, MessageBoxIcon.Warning)
                                    MsgCount = 1
                                End If
                                ' A dialog result of 1 is OK. DoNotAdd remembers that choice, so
                                ' later matches are removed without asking again.
                                If Tracker = 1 Or DoNotAdd = True Then
                                    DoNotAdd = True
                                    objidcol.RemoveAt(i)
                                Else
                                    IsSol = True

                                End If
                                ' Only the first matching value of each text is used.
                                Exit For
                            End If
                        Next
                        If IsSol = True Then
                            Exit For
                        End If
                    End If
                End If
            Next
            acTrans.Commit()
        Catch ex As Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
            locDoc.Dispose()
        End Try
        Return IsSol
    End Function

    ''' <summary>
    ''' Blanks the PORT_NAME text of PORT references nested inside the block definition of the given
    ''' reference. Because the definition is edited, every insertion of that block shows the blank
    ''' label. The tag test ignores case. If the entity is not a block reference, nothing changes
    ''' and the empty transaction still commits.
    ''' </summary>
    Private Sub HidePortText(oSymObjectID As ObjectId, acDoc As Document)
        Dim acTemp = acDoc.Database.TransactionManager.StartTransaction
        Dim locDoc = acDoc.LockDocument()
        Try
            Dim oCurrentSelEntity As Entity
            oCurrentSelEntity = DirectCast(acTemp.GetObject(oSymObjectID, OpenMode.ForRead), Entity)
            If (TypeOf (oCurrentSelEntity) Is BlockReference) Then
                Dim acBlkRef As BlockReference = oCurrentSelEntity
                Dim acBlkTblRec As BlockTableRecord

                acBlkTblRec = acTemp.GetObject(acBlkRef.BlockTableRecord,
                                     OpenMode.ForRead)
                Dim blkIterator As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator()
                While blkIterator.MoveNext
                    Dim acObject = acTemp.GetObject(blkIterator.Current, OpenMode.ForRead)
                    If TypeOf (acObject) Is BlockReference Then
                        Dim blkRef As BlockReference = acObject
                        If (blkRef.Name.ToUpperInvariant = "PORT") Then
                            Dim ComponentList As New Collection
                            Dim attRefs As Autodesk.AutoCAD.DatabaseServices.AttributeCollection = blkRef.AttributeCollection
                            For Each oId As ObjectId In attRefs
                                Dim attRef As AttributeReference = acTemp.GetObject(oId, OpenMode.ForRead)
                                If (attRef.Tag.ToUpperInvariant = "PORT_NAME") Then
                                    attRef.UpgradeOpen()
                                    attRef.TextString = ""
                                    attRef.DowngradeOpen()

                                End If
                            Next

                        End If
                    End If
                End While
            End If
            acTemp.Commit()
        Catch ex As Exception
            acTemp.Abort()
        Finally
            locDoc.Dispose()
            acTemp.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' A single selected block reference is checked by looking inside its definition for a nested
    ''' PORT with a PORT_NAME attribute, stopping at the first one found. With several entities, a
    ''' match needs a top-level PORT reference that SymbolProperty does not see as a valid symbol.
    ''' In that case Viewport entities are also removed from the caller's collection, which is a
    ''' reference type, so the caller sees the shorter list.
    ''' </summary>
    Private Function CheckConnectionPoint(SymbolsObjID As ObjectIdCollection) As Boolean
        Dim IsPortPresent As Boolean = False
        Dim acTemp = oActiveDocument.Database.TransactionManager.StartTransaction
        Dim locDoc As DocumentLock = oActiveDocument.LockDocument()
        Try
            ' Recreates the SymbolProperty against the captured document if it has been cleared,
            ' because the multi-entity path calls IsValidSymbol on it.
            If oSymbolProperty Is Nothing Then
                oSymbolProperty = New ObvaRia.SymbolProperty(oActiveDocument)
            End If

            Dim passIDlist As New ObjectIdCollection

            If SymbolsObjID.Count = 1 Then
                Dim oSelEntity As Entity
                oSelEntity = DirectCast(acTemp.GetObject(SymbolsObjID.Item(0), OpenMode.ForRead), Entity)
                If (TypeOf (oSelEntity) Is BlockReference) Then

                    Dim acBlkRef As BlockReference = oSelEntity
                    Dim acBlkTblRec As BlockTableRecord
                    acBlkTblRec = acTemp.GetObject(acBlkRef.BlockTableRecord, OpenMode.ForRead)

                    Dim blkIterator As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator()
                    While blkIterator.MoveNext
                        Dim acObject = acTemp.GetObject(blkIterator.Current, OpenMode.ForRead)
                        If TypeOf (acObject) Is BlockReference Then
                            Dim blkRef As BlockReference = acObject
                            If (blkRef.Name.ToUpperInvariant = "PORT") Then
                                Dim ComponentList As New Collection
                                Dim attRefs As Autodesk.AutoCAD.DatabaseServices.AttributeCollection = blkRef.AttributeCollection
                                For Each oId As ObjectId In attRefs
                                    Dim attRef As AttributeReference = acTemp.GetObject(oId, OpenMode.ForRead)
                                    If (attRef.Tag.ToUpperInvariant = "PORT_NAME") Then
                                        IsPortPresent = True
                                        ' Exit While leaves both the attribute loop and the block
                                        ' iteration, since one port is enough.
                                        Exit While
                                    End If
                                Next
                            End If
                        End If

                    End While
                End If
            Else
                For Each oId As ObjectId In SymbolsObjID
                    Dim oCurrentSelEntity As Entity
                    oCurrentSelEntity = DirectCast(acTemp.GetObject(oId, OpenMode.ForRead), Entity)
                    If (TypeOf (oCurrentSelEntity) Is BlockReference) Then
                        Dim acBlkRef As BlockReference = oCurrentSelEntity
                        If (acBlkRef.Name.ToUpperInvariant = "PORT") And (Not oSymbolProperty.IsValidSymbol(oCurrentSelEntity)) Then
                            Dim ComponentList As New Collection
                            Dim attRefs As Autodesk.AutoCAD.DatabaseServices.AttributeCollection = acBlkRef.AttributeCollection
                            For Each Id As ObjectId In attRefs
                                Dim attRef As AttributeReference = acTemp.GetObject(Id, OpenMode.ForRead)
                                If (attRef.Tag.ToUpperInvariant = "PORT_NAME") Then
                                    ' The scan does not stop here; more ports found later do not
                                    ' change the result.
                                    IsPortPresent = True
                                End If


                            Next

                        End If
                    End If
                    ' Viewport IDs are gathered first and removed after the loop, because removing
                    ' items from a collection while For Each is going over it would break the
                    ' enumeration.
                    If (TypeOf (oCurrentSelEntity) Is Viewport) Then
                        passIDlist.Add(oId)
                    End If

                Next
                ' Failures while removing viewports are ignored, so the port result and the commit
                ' still go ahead.
                Try
                    For Each listId As ObjectId In passIDlist
                        SymbolsObjID.Remove(listId)
                    Next
                Catch
                End Try
                passIDlist.Clear()
            End If

            acTemp.Commit()
        Catch ex As Exception
            ' On any failure the function still returns whatever IsPortPresent held at that point.
            acTemp.Abort()
        Finally
            locDoc.Dispose()
            acTemp.Dispose()
        End Try
        Return IsPortPresent
    End Function

End Class
