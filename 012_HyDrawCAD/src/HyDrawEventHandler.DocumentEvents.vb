Imports System.Linq
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports System.Xml
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD.ApplicationServices
Imports acApp = Autodesk.AutoCAD.ApplicationServices.Application
Imports System.Collections.Generic
Imports System.Linq.Enumerable
Imports System.Drawing
Imports System.Windows.Input
Imports System.Xml.Linq
Imports System.Windows
Imports Autodesk.AutoCAD.Internal
Imports System.Windows.Forms

Partial Public Class HyDrawEventHandler

    ''' <summary>
    ''' Undoes the subscriptions made in OnDocumentCreated, with one RemoveHandler for each
    ''' AddHandler, so the closing document's command and database events no longer reach this
    ''' handler. Any exception is logged and swallowed, so closing the drawing is never
    ''' interrupted by it.
    ''' </summary>
    Private Sub OnDocumentToBeDestroyed(sender As Object, e As DocumentCollectionEventArgs)
        Try


            log("OnDocumentToBeDestroyed")
            If e.Document Is Nothing Then
                Exit Sub
            End If

            RemoveHandler e.Document.CommandEnded, AddressOf OnCommandEnded
            RemoveHandler e.Document.Database.ObjectModified, AddressOf OnObjectModified
            RemoveHandler e.Document.Database.ObjectAppended, AddressOf OnObjectAppended
            ' ObjectReappended was wired to the same OnObjectAppended handler, so it needs its
            ' own removal. Removing only ObjectAppended would leave that subscription alive.
            RemoveHandler e.Document.Database.ObjectReappended, AddressOf OnObjectAppended
            RemoveHandler e.Document.Database.ObjectErased, AddressOf OnObjectErased
            RemoveHandler e.Document.CommandWillStart, AddressOf OnCommandWillStart
            RemoveHandler e.Document.CommandCancelled, AddressOf CommandFailedOrCanceledHandler
            symbProp = Nothing
            objConProp = Nothing

            log("OnDocumentToBeDestroyed ended")
        Catch
            log("OnDocumentToBeDestroyed exception")
        End Try
    End Sub

    ''' <summary>
    ''' Erases the xrecord stored under the key AddEditType in the extension dictionary of the
    ''' named objects dictionary, and drops its entry. The document is locked because the
    ''' database is written. A missing key makes GetAt throw inside the inner Try, which is
    ''' swallowed, so the transaction still commits with no change. A named objects dictionary
    ''' without an extension dictionary fails the outer GetObject, and the transaction is
    ''' aborted.
    ''' </summary>
    Private Sub DeleteExtensionData(oActiveDocument As Document)
        Dim strExtObj As String = "AddEditType"

        Dim xRes As ResultBuffer = Nothing
        Using actTrans As Autodesk.AutoCAD.DatabaseServices.OpenCloseTransaction = oActiveDocument.TransactionManager.StartOpenCloseTransaction
            Using lckDoc As DocumentLock = oActiveDocument.LockDocument
                Try

                    Dim objNOD As DBObject = actTrans.GetObject(oActiveDocument.Database.NamedObjectsDictionaryId, OpenMode.ForRead)
                    Dim oNODDict As DBDictionary = actTrans.GetObject(objNOD.ExtensionDictionary, OpenMode.ForRead)
                    Dim sortersXRec As Xrecord
                    Dim sortersQuery As ResultBuffer = New ResultBuffer()
                    Try
                        Dim sortersHandle As ObjectId = oNODDict.GetAt(strExtObj)
                        sortersXRec = actTrans.GetObject(sortersHandle, OpenMode.ForRead)
                        ' The record is opened for read and upgraded only once GetAt has found
                        ' it, so nothing is opened for write when the key is absent.
                        sortersXRec.UpgradeOpen()
                        sortersXRec.Erase()
                        sortersXRec.Dispose()
                        ' The dictionary is upgraded just for the removal and downgraded
                        ' again. Erasing the xrecord alone would leave its key in the
                        ' dictionary.
                        oNODDict.UpgradeOpen()
                        oNODDict.Remove(sortersHandle)
                        oNODDict.DowngradeOpen()

                    Catch

                    End Try

                    actTrans.Commit()

                Catch
                    actTrans.Abort()
                End Try
            End Using
        End Using

    End Sub


    ''' <summary>
    ''' Warns the user about drawings made by an older version. It walks model space, and the
    ''' first polyline that carries xrecord data decides the outcome. If that data holds neither
    ''' an AppVersion nor a Version value in the InternalProperties section, the modal
    ''' FUpdateMessage dialog is shown. Either way the loop stops at that polyline, so later
    ''' polylines are never checked, and a drawing with no such polyline shows nothing. The
    ''' transaction only reads, so Commit just closes it, and any failure aborts silently.
    ''' </summary>
    Private Sub CheckIfDrawingIsOldOrNew(oDoc As Document)
        If oDoc Is Nothing Then Exit Sub
        If Not oDocument.IsActive Then Exit Sub
        Using tr As OpenCloseTransaction = oDoc.Database.TransactionManager.StartOpenCloseTransaction
            Try
                Dim bt As BlockTable = tr.GetObject(oDoc.Database.BlockTableId, OpenMode.ForRead)
                Dim btr As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForRead)
                Dim btrEnumerator As BlockTableRecordEnumerator = btr.GetEnumerator
                While btrEnumerator.MoveNext
                    Dim oEntity As Entity = tr.GetObject(btrEnumerator.Current, OpenMode.ForRead)
                    If TypeOf oEntity Is Polyline Then

                        Dim objConnection As Polyline = oEntity

                        Dim res As ResultBuffer

                        res = GetXRecordData(tr, oEntity)
                        If Not res Is Nothing Then
                            Dim strAppVersion As String = GetPropValueWithBuffer(tr, objConnection, "AppVersion", "InternalProperties", res)
                            ' GetPropValueWithBuffer returns an empty string rather than
                            ' Nothing on every failure, so Trim never meets Nothing here.
                            ' Unparsable data counts the same as a missing version.
                            If strAppVersion.Trim = "" Then
                                strAppVersion = GetPropValueWithBuffer(tr, objConnection, "Version", "InternalProperties", res)
                            End If


                            If strAppVersion.Trim = "" Then
                                Dim objFUpdateMessage As New FUpdateMessage
                                objFUpdateMessage.ShowDialog()
                                objFUpdateMessage = Nothing
                                Exit While
                            Else
                                Exit While
                            End If

                        End If

                    End If

                End While
                tr.Commit()
            Catch
                tr.Abort()
            End Try

        End Using
    End Sub

    ''' <summary>
    ''' Returns the data of the xrecord kept in the entity's extension dictionary. Envelope
    ''' entities, as judged by symbProp.IsEnvelope, keep it under VESTHyDrawEnv and all others
    ''' under VESTHyDraw. The result is Nothing when the entity has no extension dictionary,
    ''' when the expected key is missing (GetAt throws), or when anything else fails. The
    ''' caller's transaction owns every object opened here.
    ''' </summary>
    Friend Function GetXRecordData(Trans As Transaction, oEntity As Entity) As ResultBuffer

        Try
            If oEntity.ExtensionDictionary.IsNull = True Then
                Return Nothing
            End If

            Dim mDict As DBDictionary = Trans.GetObject(oEntity.ExtensionDictionary, OpenMode.ForRead)
            Try
                If symbProp.IsEnvelope(oEntity) Then
                    Dim objXRecordId As ObjectId = mDict.GetAt("VESTHyDrawEnv")
                    Dim mPath As Xrecord = Trans.GetObject(objXRecordId, OpenMode.ForRead)
                    Return mPath.Data
                Else
                    Dim objXRecordId As ObjectId = mDict.GetAt("VESTHyDraw")
                    Dim mPath As Xrecord = Trans.GetObject(objXRecordId, OpenMode.ForRead)
                    Return mPath.Data
                End If

            Catch
                Return Nothing
            End Try
        Catch
        End Try
    End Function

    ''' <summary>
    ''' Finds one property value in the XML text held in a result buffer. The root element's
    ''' children are sections. Inside the section named SectionName, the first child whose
    ''' InternalName attribute equals InternalName supplies its Value attribute. For example,
    ''' with InternalProperties and AppVersion, a child of the InternalProperties element that
    ''' carries InternalName AppVersion and Value 7 makes this return 7. Matching is
    ''' case-sensitive. Unparsable text, no match, or a child that lacks an attribute (its
    ''' exception is caught) all give String.Empty.
    ''' </summary>
    Public Function GetPropValueWithBuffer(
        actrans As Transaction,
        oConnection As Polyline, InternalName As String, SectionName As String,
        myResBuffer As ResultBuffer) As String
        Try
            Dim strXmlString As String
            strXmlString = GetStrFromBuffer(myResBuffer)
            Dim myDoc As New XmlDocument

            Try
                myDoc.LoadXml(strXmlString)
            Catch ex As Exception
                Return String.Empty
            End Try

            Dim ConnIDNode As XmlNode

            ' Item(0) is taken as the root element. A root without children skips straight to
            ' the empty result.
            If myDoc.ChildNodes.Item(0).ChildNodes.Count > 0 Then
                For i As Integer = 0 To myDoc.ChildNodes.Item(0).ChildNodes.Count - 1
                    If myDoc.ChildNodes.Item(0).ChildNodes(i).Name = SectionName Then
                        'Is section of interest

                        For Each ConnIDNode In myDoc.ChildNodes.Item(0).ChildNodes(i).ChildNodes
                            If ConnIDNode.Attributes.GetNamedItem("InternalName").InnerText = InternalName Then
                                Return ConnIDNode.Attributes.GetNamedItem("Value").InnerText
                            End If
                        Next
                    End If
                Next
            End If
        Catch ex As Exception
        End Try

        Return String.Empty
    End Function

    ''' <summary>
    ''' Prepares each newly created or opened document. It subscribes the document's command and
    ''' database events, which OnDocumentToBeDestroyed removes again. It then loads settings,
    ''' creates the ISO layers, checks the drawing's version, loads the ribbon and palettes,
    ''' registers the xdata application and fills in table-style text styles. Any failing step
    ''' is logged and ends the whole routine, so the steps after it are skipped.
    ''' </summary>
    Private Sub OnDocumentCreated(sender As Object, e As DocumentCollectionEventArgs)
        Try
            log("OnDocumentCreated")
            If e.Document Is Nothing Then
                Exit Sub
            End If

            oDocument = e.Document
            ' PushDbmod saves the DBMOD state and PopDbmod at the end restores it. This way
            ' the layers, styles and registrations added below do not make an unchanged
            ' drawing count as modified.
            oDocument.PushDbmod()
            Try

            AddHandler oDocument.Database.ObjectModified, AddressOf OnObjectModified
            AddHandler oDocument.Database.ObjectAppended, AddressOf OnObjectAppended
            AddHandler oDocument.Database.ObjectReappended, AddressOf OnObjectAppended
            AddHandler oDocument.Database.ObjectErased, AddressOf OnObjectErased
            AddHandler oDocument.CommandEnded, AddressOf OnCommandEnded
            AddHandler oDocument.CommandWillStart, AddressOf OnCommandWillStart
            AddHandler oDocument.CommandCancelled, AddressOf CommandFailedOrCanceledHandler


            Try
                ' A failure to set this system variable is ignored, so it cannot stop the rest
                ' of the setup.
                Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("NAVVCUBEDISPLAY", 1)
            Catch
            End Try
            log("ObjRibbon object created")

            updatesettings(oDocument)
            ' Captured after updatesettings has run, and read only in the branch below that
            ' loads the ribbon and palettes.
            Dim objsetting As HyDrawCAD2024_Utility.Settings = objsettingsutility
            log("ReadData done")

            ' The layers exist before objlayersetting.GenerateLayerXData receives the
            ' document, and before CheckIfDrawingIsOldOrNew may show its modal dialog.
            LoadISOLayers()
            log("LoadISOLayers done")
            With objlayersetting
                .GenerateLayerXData(oDocument)
            End With
            CheckIfDrawingIsOldOrNew(oDocument)


            Dim strRibbonState As String = ""
            ' The ribbon and the two palettes load only when IsOpenForEditing returns False.
            ' Otherwise the branch is empty and the remaining setup still runs.
            If IsOpenForEditing(strRibbonState) = False Then
                Dim objClsRibbonMenu As New clsRibbonMenu

                objClsRibbonMenu.RefreshRibbonMenu()
                objClsRibbonMenu = Nothing 'Release memory
                If objsetting.PropertyManagerLoadAtStartup = True Then
                    HyDrawCAD_PropertyManager.HyDrawPropertyManager.LoadPropertyManager()
                End If
                If objsetting.ExplorerLoadAtStartup = True Then
                    JalmeLia.VESTCommands.LoadLibraryExplorer()
                End If

                objsetting = Nothing
            Else
            End If

            RegisterQMXDataApp()
            SetTextStyleForTableStyle()
            symbProp.UpdateDrawing()
            Finally
                oDocument.PopDbmod()
            End Try

            log("OnDocumentCreated ended")
        Catch ex As Exception
            log("OnDocumentCreated exception " + ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Adds the QuickManifoldsProperties entry to the registered applications table when it is
    ''' missing, since xdata can only be attached under a registered application name. An
    ''' existing entry is left alone, so repeated opens add no duplicate. Any failure aborts the
    ''' transaction.
    ''' </summary>
    Private Sub RegisterQMXDataApp()
        If oDocument Is Nothing Then Exit Sub
        If Not oDocument.IsActive Then Exit Sub

        Using acLckDoc As DocumentLock = oDocument.LockDocument
        Using acTrans As OpenCloseTransaction = oDocument.Database.TransactionManager.StartOpenCloseTransaction
            Try
                Dim acRegAppTbl As RegAppTable
                acRegAppTbl = acTrans.GetObject(oDocument.Database.RegAppTableId, OpenMode.ForWrite)

                If acRegAppTbl.Has("QuickManifoldsProperties") = False Then
                    Dim acRegAppTblRec As New RegAppTableRecord
                    acRegAppTblRec.Name = "QuickManifoldsProperties"

                    ' Append a new RegAppTableRecord to the RegAppTable.
                    acRegAppTbl.Add(acRegAppTblRec)
                    acTrans.AddNewlyCreatedDBObject(acRegAppTblRec, True)
                End If

                acTrans.Commit()
            Catch
                acTrans.Abort()
            End Try

        End Using
        End Using
    End Sub

    ''' <summary>
    ''' Works on every table style whose dictionary key contains hydraw in any letter case; a
    ''' key HyDraw_Parts lowercases to hydraw_parts and matches. For each of the _DATA, _TITLE
    ''' and _HEADER cell styles that has no text style, it assigns the Standard text style, and
    ''' styles already set are kept. If Standard is absent, Item throws before any change and
    ''' the transaction is aborted.
    ''' </summary>
    Private Sub SetTextStyleForTableStyle()
        If oDocument Is Nothing Then Exit Sub
        If Not oDocument.IsActive Then Exit Sub

        Using lckDoc As DocumentLock = oDocument.LockDocument
        Using tr As OpenCloseTransaction = oDocument.Database.TransactionManager.StartOpenCloseTransaction
            Try
                Dim mDict As DBDictionary = tr.GetObject(oDocument.Database.TableStyleDictionaryId, OpenMode.ForRead)
                Dim mPath As TableStyle
                Dim mTextStyles As TextStyleTable = tr.GetObject(oDocument.Database.TextStyleTableId, OpenMode.ForRead)

                Dim objstandardId As ObjectId = mTextStyles.Item("Standard")
                Dim objDictEnumerator As DbDictionaryEnumerator = mDict.GetEnumerator
                While objDictEnumerator.MoveNext
                    If objDictEnumerator.Current.Key.ToLowerInvariant.Contains("hydraw") = True Then
                        ' Opened for write only when the key matches, and downgraded once its
                        ' three cell styles have been checked.
                        mPath = tr.GetObject(objDictEnumerator.Current.Value, OpenMode.ForWrite)
                        If mPath.TextStyle("_DATA").IsNull = True Then mPath.SetTextStyle(objstandardId, "_DATA")
                        If mPath.TextStyle("_TITLE").IsNull = True Then mPath.SetTextStyle(objstandardId, "_TITLE")
                        If mPath.TextStyle("_HEADER").IsNull = True Then mPath.SetTextStyle(objstandardId, "_HEADER")
                        mPath.DowngradeOpen()
                    End If
                End While

                tr.Commit()
            Catch
                tr.Abort()
            End Try
        End Using
        End Using
    End Sub

    ''' <summary>
    ''' Turns a handle string into an ObjectId in the active document's database. The string is
    ''' converted with CLng, so it is read as a decimal number, and 1234 becomes Handle(1234).
    ''' Blank text returns an empty ObjectId. Text that CLng cannot convert, or a lookup that
    ''' throws, gives ObjectId.Null. GetObjectId is asked not to create an id for an unknown
    ''' handle.
    ''' </summary>
    Friend Function GetObjectIDFromHandle(ObjectHandle As String) As ObjectId
        If ObjectHandle.Trim = String.Empty Then
            Return New ObjectId
        End If
        Dim objID As ObjectId
        Try
            Dim longObjHandle As Long = CLng(ObjectHandle)
            Dim objH As New Handle(longObjHandle)
            Dim objErr As Integer
            objID = acApp.DocumentManager.MdiActiveDocument.Database.GetObjectId(False, objH, objErr)
        Catch
            objID = ObjectId.Null
        End Try

        Return objID
    End Function

    ''' <summary>
    ''' Creates the five ISO line layers in the active document, all with a 0.20 mm line weight.
    ''' ISO_LIN_PRE and ISO_LIN_CON get color index 30, ISO_LIN_RES and ISO_LIN_DRA get 140, and
    ''' ISO_LIN_WOR gets 70. The CON and DRA layers use the DASHED linetype. Any exception is
    ''' logged and aborts the transaction, so a failed run keeps no layer.
    ''' </summary>
    Private Sub LoadISOLayers()

        Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        If acDoc Is Nothing Then Exit Sub
        If Not acDoc.IsActive Then Exit Sub

        Using acLckDoc As DocumentLock = acDoc.LockDocument

            Using tr As OpenCloseTransaction = acDoc.Database.TransactionManager.StartOpenCloseTransaction

                Try

                    Dim newlayerscreated As Boolean = False
                    Dim lt As LayerTable
                    lt = tr.GetObject(acDoc.Database.LayerTableId, OpenMode.ForRead)
                    ' ISO_LIN_PRE serves as the marker for the whole set. When it exists
                    ' nothing is added, even if some of the other four layers are missing. The
                    ' per-layer Has checks below therefore act only when ISO_LIN_PRE is
                    ' absent.
                    If lt.Has("ISO_LIN_PRE") = True Then
                        tr.Commit()
                        Exit Sub
                    End If
                    ' Upgraded only after the early exit, so a drawing that already has the
                    ' layers never has its layer table opened for write.
                    lt.UpgradeOpen()

                    Dim ltr As LayerTableRecord
                    Dim clrPrepared As Autodesk.AutoCAD.Colors.Color
                    clrPrepared = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByAci, 30)

                    If Not lt.Has("ISO_LIN_PRE") Then

                        ltr = New LayerTableRecord
                        ltr.Name = "ISO_LIN_PRE"
                        ltr.Color = clrPrepared
                        ltr.LineWeight = LineWeight.LineWeight020

                        lt.Add(ltr)
                        tr.AddNewlyCreatedDBObject(ltr, True)
                    End If

                    If Not lt.Has("ISO_LIN_RES") Then
                        clrPrepared = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByAci, 140)

                        ltr = New LayerTableRecord
                        ltr.Name = "ISO_LIN_RES"
                        ltr.Color = clrPrepared
                        ltr.LineWeight = LineWeight.LineWeight020

                        lt.Add(ltr)
                        tr.AddNewlyCreatedDBObject(ltr, True)
                    End If


                    Dim objLinetypeTable As LinetypeTable = tr.GetObject(acDoc.Database.LinetypeTableId, OpenMode.ForRead)
                    If Not lt.Has("ISO_LIN_CON") Then
                        clrPrepared = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByAci, 30)

                        ltr = New LayerTableRecord
                        ltr.Name = "ISO_LIN_CON"
                        ltr.Color = clrPrepared
                        ltr.LineWeight = LineWeight.LineWeight020
                        ' Linetype failures are swallowed, so the layer is still added and
                        ' keeps its default linetype. When DASHED is missing, LoadLineType
                        ' loads it through its own transaction, and the table opened above is
                        ' then queried for the new record.
                        Try
                            If objLinetypeTable.Has("DASHED") = True Then
                                ltr.LinetypeObjectId = objLinetypeTable.Item("DASHED")
                            Else
                                LoadLineType("DASHED")
                                ltr.LinetypeObjectId = objLinetypeTable.Item("DASHED")
                            End If
                        Catch
                        End Try

                        lt.Add(ltr)
                        tr.AddNewlyCreatedDBObject(ltr, True)
                    End If
                    If Not lt.Has("ISO_LIN_DRA") Then

                        clrPrepared = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByAci, 140)

                        ltr = New LayerTableRecord
                        ltr.Name = "ISO_LIN_DRA"
                        ltr.Color = clrPrepared
                        ltr.LineWeight = LineWeight.LineWeight020
                        Try
                            If objLinetypeTable.Has("DASHED") = True Then
                                ltr.LinetypeObjectId = objLinetypeTable.Item("DASHED")
                            Else
                                LoadLineType("DASHED")
                                ltr.LinetypeObjectId = objLinetypeTable.Item("DASHED")
                            End If
                        Catch
                        End Try

                        lt.Add(ltr)
                        tr.AddNewlyCreatedDBObject(ltr, True)
                    End If
                    objLinetypeTable.Dispose()


                    If Not lt.Has("ISO_LIN_WOR") Then

                        clrPrepared = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByAci, 70)

                        ltr = New LayerTableRecord
                        ltr.Name = "ISO_LIN_WOR"
                        ltr.Color = clrPrepared
                        ltr.LineWeight = LineWeight.LineWeight020

                        lt.Add(ltr)
                        tr.AddNewlyCreatedDBObject(ltr, True)
                    End If
                    tr.Commit()

                Catch
                    log("Load ISO Exception ")
                    tr.Abort()
                End Try

            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Loads a linetype into oDocument's database when the upper-cased name is not yet defined.
    ''' HyDrawiso.lin is tried first, and if that load throws, HyDraw.lin is tried. A failure
    ''' there aborts the transaction, so the caller finds no new linetype.
    ''' </summary>
    Private Sub LoadLineType(LineTypeName As String)
        If oDocument Is Nothing Then Exit Sub
        If Not oDocument.IsActive Then Exit Sub

        Using tr As OpenCloseTransaction = oDocument.Database.TransactionManager.StartOpenCloseTransaction
            Try

                Dim objLinetypeTable As LinetypeTable = tr.GetObject(oDocument.Database.LinetypeTableId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                If objLinetypeTable.Has(LineTypeName.ToUpperInvariant) = False Then
                    Try
                        oDocument.Database.LoadLineTypeFile(LineTypeName.ToUpperInvariant, "HyDrawiso.lin")
                    Catch
                        oDocument.Database.LoadLineTypeFile(LineTypeName.ToUpperInvariant, "HyDraw.lin")
                    End Try

                End If

                tr.Commit()
            Catch
                tr.Abort()
            End Try
        End Using

    End Sub

    ''' <summary>
    ''' Returns the first string value (xdata type code 1000) in the entity's xdata registered
    ''' under ConnIdentity. An entity without that xdata, xdata with no string entry, or any
    ''' exception gives String.Empty. The return type is not declared, so callers receive an
    ''' Object.
    ''' </summary>
    Private Function GetConnectionID(acEntity As Entity)
        Try
            Dim strID As String = String.Empty

            Dim objResultBuffer As ResultBuffer = acEntity.GetXDataForApplication(strConnIdentity)
            If objResultBuffer IsNot Nothing Then

                Dim xObjectValue As TypedValue
                For Each xObjectValue In objResultBuffer
                    If xObjectValue.TypeCode = 1000 Then
                        Return xObjectValue.Value
                    End If
                Next
            End If
        Catch ex As Exception
        End Try
        Return String.Empty
    End Function


End Class
