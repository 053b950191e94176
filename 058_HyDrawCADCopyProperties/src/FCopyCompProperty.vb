Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports acadApp = Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.GraphicsInterface
Imports HyDrawCAD_CommonFunction.AcadObjectHandle

''' <summary>
''' Modeless-style dialog that reads one source symbol, lets the user choose which parts of its data
''' to copy, and writes them into every destination symbol of the same kind. Load fills the lists
''' from the source; CmdOk_Click copies the checked data in one transaction, then refreshes the
''' active system and part lists. Only one instance can exist at a time, tracked through myInstance.
''' </summary>
Public Class FCopyCompProperty
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Target symbols supplied by the caller. CmdOk_Click visits all of them but writes only to
    ''' those whose kind matches the source; the whole collection is still passed to the system and
    ''' part-list refresh.
    ''' </summary>
    Dim destinationSymbolsId As ObjectIdCollection
    ''' <summary>
    ''' Taken from the active document in Load rather than in the constructor, and used by
    ''' CmdOk_Click for its transaction and document lock; cleared when the form closes.
    ''' </summary>
    Dim acDoc As Document
    Dim oSymbolProperty As ObvaRia.SymbolProperty
    ''' <summary>
    ''' Holds "PORT", "ENVELOPE" or "COMPONENT" after Load and is compared case-insensitively with
    ''' each destination's kind.
    ''' </summary>
    Dim sourcecomponentType As String
    Dim SourceSymbolID As ObjectId
    ''' <summary>
    ''' Declared as Object because it can hold a Port, an Envelope or a Component, so members such
    ''' as ModelData, DesignData and Accessories are resolved late at run time.
    ''' </summary>
    Dim SourceHyDrawObject As Object = Nothing
    ''' <summary>
    ''' An empty value means the source has no note; Load then clears and disables chkDesignNote.
    ''' </summary>
    Dim SourceDesignNote As String = String.Empty
    ''' <summary>
    ''' Set by GetInstance and cleared in FormClosed, so at most one dialog exists between those two
    ''' points.
    ''' </summary>
    Friend Shared myInstance As FCopyCompProperty
    ''' <summary>
    ''' Shared across instances and used in the constructor, so SetResourceManager must be called
    ''' before GetInstance.
    ''' </summary>
    Private Shared resManager As VestLocalization.ResManager
    Dim IsIncludeinPartList As Boolean = False
    ''' <summary>
    ''' Win32 list-box message that sets the item height, sent from Load to both checked lists.
    ''' </summary>
    Private Const LB_SETITEMHEIGHT As Integer = &H1A0
    ''' <summary>
    ''' ANSI SendMessage entry point, used only to send LB_SETITEMHEIGHT to the list-box handles.
    ''' </summary>
    Private Declare Function SendMessageByNum Lib "user32" Alias _
    "SendMessageA" _
    (ByVal hwnd As IntPtr, ByVal wMsg As UInt32, ByVal wParam As IntPtr, _
    ByVal lParam As IntPtr) As IntPtr
    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        resManager = oResourceManager
    End Sub
    ''' <summary>
    ''' Returns a new dialog only when none is open; while one exists it returns Nothing, so callers
    ''' must check the result before showing it.
    ''' </summary>
    Friend Shared Function GetInstance(ByVal SourceObjID As ObjectId, ByVal SymbolIds As ObjectIdCollection) As FCopyCompProperty
        If myInstance Is Nothing Then
            myInstance = New FCopyCompProperty(SourceObjID, SymbolIds)
            GetInstance = myInstance
        Else
            GetInstance = Nothing
        End If
    End Function
    Friend Sub New(ByVal SorceSymbolID As ObjectId, ByVal destSymbols As ObjectIdCollection)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        Me.SourceSymbolID = SorceSymbolID

        destinationSymbolsId = destSymbols

        ' Localizes control captions and the title right after InitializeComponent, which is why
        ' resManager must already be set.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)

    End Sub
    Private Sub FCopyCompProperty_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Releasing the shared reference lets the next GetInstance call build a fresh dialog.
        myInstance = Nothing
        acDoc = Nothing
        Finalize()
    End Sub

    Private Sub FCopyCompProperty_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        ' The source and destination ids are resolved against whichever drawing is active when the
        ' form loads.
        acDoc = acadApp.DocumentManager.MdiActiveDocument
        oSymbolProperty = New ObvaRia.SymbolProperty(acDoc)
        Dim ItemCount As Integer
        Dim acTrans As Transaction
        Try
            acTrans = acDoc.Database.TransactionManager.StartTransaction()
            Using acTrans
                Try
                    Dim SourceEntity As Entity = acTrans.GetObject(SourceSymbolID, OpenMode.ForRead)
                    ' Port is tested before envelope; a symbol that is none of port, envelope or
                    ' connector is treated as a component, and the matching caption is shown over
                    ' the model list.
                    If oSymbolProperty.IsPortSymbol(SourceEntity) Then
                        sourcecomponentType = "PORT"
                        SourceHyDrawObject = New HyDrawSystem.Port
                        GroupLine2.Caption = resManager.GetString("PortData")

                    ElseIf oSymbolProperty.IsEnvelope(SourceEntity) Then
                        sourcecomponentType = "ENVELOPE"
                        SourceHyDrawObject = New HyDrawSystem.Envelope
                        GroupLine2.Caption = resManager.GetString("EnvelopeData")
                    ElseIf oSymbolProperty.IsHyDrawConnector(SourceEntity) Then

                    Else
                        sourcecomponentType = "COMPONENT"
                        SourceHyDrawObject = New HyDrawSystem.Component
                        GroupLine2.Caption = resManager.GetString("ModelData")
                    End If
                    ' Fills the freshly created source object from the entity, then reads the
                    ' design note and part-list flag from the same entity inside this transaction.
                    oSymbolProperty.ReadData(SourceEntity, SourceHyDrawObject)
                    SourceDesignNote = oSymbolProperty.ReadDesignNote(SourceEntity)
                    IsIncludeinPartList = oSymbolProperty.IsIncludedinPartList(SourceEntity)
                    ' Nothing was opened for write, so committing only ends the read.
                    acTrans.Commit()
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    ' On a drawing read error the transaction is aborted and a message shown; the
                    ' list filling below still runs with whatever was read.
                    acTrans.Abort()
                    MsgBox(resManager.GetString("ErrorOccurredReadingDrawing"), MsgBoxStyle.OkOnly, MyBase.Text)
                End Try
            End Using
            ' Every model item is added already checked, so by default everything is copied; an
            ' empty list disables the toggle button. CmdOk_Click later looks items up by their
            ' displayed name, not by index.
            If (SourceHyDrawObject.ModelData.Count <> 0) Then
                For ItemCount = 0 To SourceHyDrawObject.ModelData.Count - 1

                    CheckedListModelData.Items.Add(SourceHyDrawObject.ModelData.Item(ItemCount).Name, True)

                Next
            Else
                BtnMAll.Enabled = False
            End If
            Dim DesignData As HyDrawSystem.DesignData = SourceHyDrawObject.DesignData
            If (DesignData.Count <> 0) Then
                For ItemCount = 0 To DesignData.Count - 1

                    CheckedListDesignData.Items.Add(DesignData.Item(ItemCount).Name, True)

                Next
            Else
                ' With no design data the list is disabled, and CmdOk_Click skips reading design
                ' selections when the list is disabled.
                CheckedListDesignData.Enabled = False
                BtnDAll.Enabled = False
            End If
            ' The checkboxes start checked from the designer; here they are cleared and disabled
            ' when the source has nothing of that kind, so CmdOk_Click does not copy it.
            If SourceDesignNote <> String.Empty Then
                chkDesignNote.Checked = True
                chkDesignNote.Enabled = True
            Else
                chkDesignNote.Checked = False
                chkDesignNote.Enabled = False
            End If
            If SourceHyDrawObject.Accessories.count = 0 Then
                ChkAccessories.Checked = False
                ChkAccessories.Enabled = False
            End If
            ' Documents and CAD links are enabled independently; with no linked data at all both
            ' are cleared and disabled.
            If SourceHyDrawObject.LinkedData IsNot Nothing Then
                If SourceHyDrawObject.LinkedData.LinkedDocuments Is Nothing Then
                    ChkLinkDocs.Checked = False
                    ChkLinkDocs.Enabled = False
                Else
                    ChkLinkDocs.Checked = True
                    ChkLinkDocs.Enabled = True
                End If
                If SourceHyDrawObject.LinkedData.LinkedGeometries Is Nothing Then
                    ChkLinkCAD.Checked = False
                    ChkLinkCAD.Enabled = False
                Else
                    ChkLinkCAD.Checked = True
                    ChkLinkCAD.Enabled = True
                End If

            Else
                ChkLinkDocs.Checked = False
                ChkLinkDocs.Enabled = False
                ChkLinkCAD.Checked = False
                ChkLinkCAD.Enabled = False
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(resManager.GetString("ErrorOccurredReadingDrawing"), MsgBoxStyle.OkOnly, MyBase.Text)
        End Try
        ' Item height is the form font height plus 4 pixels, e.g. a 13-pixel font gives 17-pixel
        ' rows; index 0 is passed as wParam.
        Dim iItemHt As Integer = Me.Font.Height + 4
        SendMessageByNum(CheckedListModelData.Handle, LB_SETITEMHEIGHT, 0, iItemHt)
        SendMessageByNum(CheckedListDesignData.Handle, LB_SETITEMHEIGHT, 0, iItemHt)
    End Sub

    Private Sub CmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdCancel.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Disables both lists and both toggle buttons together.
    ''' </summary>
    Private Sub disabledata()
        CheckedListModelData.Enabled = False
        CheckedListDesignData.Enabled = False

        BtnMAll.Enabled = False
        BtnDAll.Enabled = False


    End Sub
    ''' <summary>
    ''' Tag holds the check state the next click applies. It starts as "0", so the first click
    ''' unchecks every item, then Tag becomes 1 and the caption "SelectAll"; the next click checks
    ''' all items and resets Tag to 0 and the caption to "None".
    ''' </summary>
    Private Sub BtnMAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnMAll.Click
        Dim i As Integer
        For i = 0 To CheckedListModelData.Items.Count - 1
            CheckedListModelData.SetItemChecked(i, BtnMAll.Tag)
        Next
        If BtnMAll.Tag = 1 Then
            BtnMAll.Tag = 0
            BtnMAll.Text = resManager.GetString("None")
        Else
            BtnMAll.Tag = 1
            BtnMAll.Text = resManager.GetString("SelectAll")
        End If

    End Sub

    ''' <summary>
    ''' Unchecks every item in the model list.
    ''' </summary>
    Private Sub BtnMNone_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim i As Integer
        For i = 0 To CheckedListModelData.Items.Count - 1
            CheckedListModelData.SetItemChecked(i, False)
        Next
    End Sub

    ''' <summary>
    ''' Unchecks every item in the design list.
    ''' </summary>
    Private Sub BtnDNone_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim i As Integer
        For i = 0 To CheckedListDesignData.Items.Count - 1
            CheckedListDesignData.SetItemChecked(i, False)

        Next
    End Sub

    ''' <summary>
    ''' Same toggle as BtnMAll_Click applied to the design list: Tag "0" unchecks all, then Tag 1
    ''' checks all on the next click.
    ''' </summary>
    Private Sub BtnDAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnDAll.Click
        Dim i As Integer
        For i = 0 To CheckedListDesignData.Items.Count - 1
            CheckedListDesignData.SetItemChecked(i, BtnDAll.Tag)

        Next
        If BtnDAll.Tag = 1 Then
            BtnDAll.Tag = 0
            BtnDAll.Text = resManager.GetString("None")
        Else
            BtnDAll.Tag = 1
            BtnDAll.Text = resManager.GetString("SelectAll")
        End If

    End Sub
    ''' <summary>
    ''' Builds property sets from the checked items, copies them and the chosen extras into each
    ''' matching destination inside a single transaction, then refreshes the system and part lists
    ''' and closes the dialog.
    ''' </summary>
    Private Sub CmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdOk.Click
        Dim ItemCount As Integer

        Dim ModelProperties As HyDrawSystem.PropertySpec
        Dim SelectedModelProperties As New HyDrawSystem.Properties
        Dim SelectedDesignProperties As HyDrawSystem.DesignData
        Dim SelectedAccessories As HyDrawSystem.Accessories
        Dim SelectedDocuments As HyDrawSystem.LinkedDocuments
        Try
            ModelProperties = New HyDrawSystem.PropertySpec
            SelectedModelProperties = New HyDrawSystem.Properties
            SelectedDesignProperties = New HyDrawSystem.DesignData
            SelectedAccessories = New HyDrawSystem.Accessories
            SelectedDocuments = New HyDrawSystem.LinkedDocuments

            'To Read selected Model datat propertiesiesl
            For ItemCount = 0 To CheckedListModelData.CheckedItems.Count - 1
                ' Each checked caption is resolved back to its property by name on the source's
                ' model data.
                ModelProperties = SourceHyDrawObject.modelData.GetPropertyByName(CheckedListModelData.CheckedItems.Item(ItemCount).ToString)
                SelectedModelProperties.AddProperty(ModelProperties)
            Next
            ' The source's internal DataSource property goes along only when at least one model
            ' item is checked and its value is neither "0" nor empty.
            If CheckedListModelData.CheckedItems.Count > 0 Then
                Dim SourceDataSourse As HyDrawSystem.PropertySpec = SourceHyDrawObject.InternalProperties("DataSource")
                If (SourceDataSourse IsNot Nothing AndAlso (SourceDataSourse.Value <> "0" And SourceDataSourse.Value <> String.Empty)) Then
                    SelectedModelProperties.AddProperty(SourceDataSourse)
                End If
            End If
            'To Read selected Design data propertiesiesl
            If CheckedListDesignData.Enabled = True Then
                ' Only read while the list is enabled, which Load disables when the source has no
                ' design data, so the selected set may stay empty.
                For ItemCount = 0 To CheckedListDesignData.CheckedItems.Count - 1
                    ModelProperties = SourceHyDrawObject.DesignData.GetPropertyByName(CheckedListDesignData.CheckedItems.Item(ItemCount).ToString)
                    SelectedDesignProperties.AddProperty(ModelProperties)
                Next
            End If
            ' All destinations are written under one transaction, so an AutoCAD error on any
            ' symbol rolls back changes to every symbol.
            Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
            Using acTrans
                ' The document is locked for writing while the dialog changes it; the lock is
                ' nested inside the transaction's Using, so it is released before the transaction
                ' is disposed.
                Using DocLock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
                    Try

                        For Each entityId As ObjectId In destinationSymbolsId
                            Dim dbobject As DBObject = acTrans.GetObject(entityId, OpenMode.ForRead)
                            Dim Symbol As Entity = acTrans.GetObject(entityId, OpenMode.ForWrite)
                            ' A destination counts as a port when its component type is "PORT" in
                            ' any case, otherwise as an envelope when IsEnvelope says so,
                            ' otherwise as a component.
                            Dim symboltype As String = oSymbolProperty.GetComponentType(Symbol)
                            If symboltype.ToUpper = "PORT" Then
                                symboltype = "PORT"
                            ElseIf oSymbolProperty.IsEnvelope(Symbol) Then
                                symboltype = "ENVELOPE"
                            Else
                                symboltype = "COMPONENT"
                            End If

                            ' Symbols of a different kind than the source are skipped entirely,
                            ' including notes, links and accessories.
                            If symboltype.ToUpper = sourcecomponentType.ToUpper Then
                                Dim DestdataModelProperties As HyDrawSystem.Properties
                                Dim DestdataDesignProperties As HyDrawSystem.Properties
                                DestdataModelProperties = oSymbolProperty.ReadModelProperties(Symbol)
                                DestdataDesignProperties = oSymbolProperty.ReadDesignProperties(Symbol)

                                ' Values are copied only into destination properties whose
                                ' InternalName exists in the selected set; destination properties
                                ' not selected keep their values, and selected ones the
                                ' destination lacks are ignored. For example, with A and C
                                ' selected and destination A, B, only A changes.
                                If DestdataModelProperties.Count > 0 Then
                                    For ModelPropertiesItemCount = 0 To DestdataModelProperties.Count - 1
                                        If SelectedModelProperties.PropertyExists(DestdataModelProperties.Item(ModelPropertiesItemCount).InternalName) = True Then
                                            DestdataModelProperties.Item(ModelPropertiesItemCount).Value = SelectedModelProperties.Item(DestdataModelProperties.Item(ModelPropertiesItemCount).InternalName).Value

                                        End If
                                    Next
                                    ' Envelopes use their own save and label calls, and their
                                    ' labels are keyed by internal name only; other symbols pass
                                    ' both display name and internal name.
                                    If symboltype.ToUpper = "ENVELOPE" Then
                                        oSymbolProperty.SaveEnvelopeModelProperties(Symbol, DestdataModelProperties)
                                        ' After saving, each displayable property's label on the
                                        ' drawing is rewritten with its new value.
                                        For ItemCount = 0 To DestdataModelProperties.PropertyCount - 1
                                            If (DestdataModelProperties.Item(ItemCount).Displayable = True) Then
                                                oSymbolProperty.UpdateEnvelopeDisplayText(Symbol.ObjectId,
                                                                DestdataModelProperties.Item(ItemCount).InternalName, DestdataModelProperties.Item(ItemCount).Value)
                                            End If
                                        Next
                                    Else
                                        oSymbolProperty.SaveModelProperties(Symbol, DestdataModelProperties)
                                        For ItemCount = 0 To DestdataModelProperties.PropertyCount - 1
                                            If (DestdataModelProperties.Item(ItemCount).Displayable = True) Then
                                                oSymbolProperty.UpdateDisplayText(Symbol.ObjectId, DestdataModelProperties.Item(ItemCount).Name,
                                                    DestdataModelProperties.Item(ItemCount).InternalName, DestdataModelProperties.Item(ItemCount).Value)
                                            End If
                                        Next
                                    End If
                                End If
                                ' Design data is merged by InternalName the same way; its labels
                                ' always use UpdateDisplayText, including for envelopes.
                                If DestdataDesignProperties.Count > 0 Then
                                    For DesignPropertiesItemCount = 0 To DestdataDesignProperties.Count - 1
                                        If SelectedDesignProperties.PropertyExists(DestdataDesignProperties.Item(DesignPropertiesItemCount).InternalName) = True Then
                                            DestdataDesignProperties.Item(DesignPropertiesItemCount).Value = SelectedDesignProperties.Item(DestdataDesignProperties.Item(DesignPropertiesItemCount).InternalName).Value
                                        End If
                                    Next
                                    oSymbolProperty.SaveDesignProperties(Symbol, DestdataDesignProperties)
                                    For ItemCount = 0 To DestdataDesignProperties.PropertyCount - 1
                                        If (DestdataDesignProperties.Item(ItemCount).Displayable = True) Then
                                            oSymbolProperty.UpdateDisplayText(Symbol.ObjectId, DestdataDesignProperties.Item(ItemCount).Name,
                                                DestdataDesignProperties.Item(ItemCount).InternalName, DestdataDesignProperties.Item(ItemCount).Value)
                                        End If
                                    Next
                                End If
                                ' Called when either link option is checked; both flags are passed
                                ' so the save can copy documents, CAD files or both.
                                If ChkLinkDocs.Checked = True Or ChkLinkCAD.Checked = True Then
                                    oSymbolProperty.SavelinkedData(Symbol, SourceHyDrawObject.LinkedData, ChkLinkDocs.Checked, ChkLinkCAD.Checked)
                                End If

                                ' This checkbox is enabled only when the source note is non-empty,
                                ' so a checked box always copies a real note.
                                If chkDesignNote.Checked = True Then
                                    oSymbolProperty.SaveDesignNote(dbobject.ObjectId, SourceDesignNote)
                                End If
                                If ChkAccessories.Checked = True Then
                                    ' Drawing settings give the item-ID text size and the default
                                    ' accessory-ID visibility.
                                    Dim acSettings As HyDrawCAD2024_Utility.Settings = HyDrawCAD2024_Utility.CUtility.ReadData(acDoc)
                                    Dim ItemIDTextSize As Double = acSettings.ItemIDTextSize
                                    Dim AccessoryIDVisibility As Boolean = acSettings.DisplayAccessoryItemID
                                    ' The destination's existing accessories are read before they
                                    ' are replaced; if it had any, its current accessory-ID
                                    ' visibility overrides the drawing default.
                                    Dim SourceAccessories As HyDrawSystem.Accessories = oSymbolProperty.ReadAccessory(Symbol)
                                    If symboltype.ToUpper = "ENVELOPE" Then
                                        If SourceAccessories.Count > 0 Then
                                            ' For envelopes the visibility is read from the first
                                            ' accessory ID property, "AccessoryID0".
                                            AccessoryIDVisibility = oSymbolProperty.IsEnvelopePropertyVisible(Symbol, "AccessoryID0")
                                        End If
                                        ' The source's accessories are written onto the
                                        ' destination, whatever it held before.
                                        oSymbolProperty.SaveEnvelopeAccessories(Symbol, SourceHyDrawObject.Accessories)
                                    Else
                                        If SourceAccessories.Count > 0 Then
                                            AccessoryIDVisibility = oSymbolProperty.IsAccessoryIDVisible(dbobject.ObjectId)
                                        End If
                                        oSymbolProperty.SaveAccessories(Symbol, SourceHyDrawObject.Accessories)
                                    End If

                                    ' Item IDs and balloons are only refreshed when accessory IDs
                                    ' are shown.
                                    If AccessoryIDVisibility = True Then
                                        ' Re-read after saving so the loop works from the
                                        ' accessories and item IDs as stored on the destination.
                                        SourceAccessories = oSymbolProperty.ReadAccessory(Symbol)
                                        If SourceAccessories.Count > 0 Then
                                            If symboltype.ToUpper = "ENVELOPE" Then
                                                ' For each accessory index i, an existing label is
                                                ' updated or a new one is added at index i, then its
                                                ' balloon is drawn with the balloon type read from
                                                ' the symbol.
                                                For i = 0 To SourceAccessories.Count - 1
                                                    If (oSymbolProperty.EnvelopeDisplayTextExist(dbobject.ObjectId, SourceAccessories(i).NameID) = True) Then
                                                        oSymbolProperty.UpdateEnvelopeDisplayText(dbobject.ObjectId, SourceAccessories(i).NameID, SourceAccessories(i).ItemID.Value)
                                                    Else

                                                        oSymbolProperty.AddEnvelopeAccessoryItemIDText(acTrans, Symbol, i, SourceAccessories(i).ItemID.Value, ItemIDTextSize, AccessoryIDVisibility)
                                                    End If
                                                    Dim BalloonAccessoryoption As HyDrawCAD2024_Utility.Settings.EnumBalloonType = oSymbolProperty.GetBalloonType(Symbol.ObjectId, True, False)
                                                    oSymbolProperty.DrawEnvelopeAccssryBalloon(acTrans, Symbol, SourceAccessories(i).NameID, BalloonAccessoryoption)
                                                Next
                                            Else
                                                ' Same per-accessory pass for ports and components,
                                                ' drawn through the object id rather than the
                                                ' transaction.
                                                For i = 0 To SourceAccessories.Count - 1
                                                    If (oSymbolProperty.DisplayTextExist(dbobject.ObjectId, SourceAccessories(i).NameID) = True) Then
                                                        oSymbolProperty.UpdateAccessoryItemID(dbobject.ObjectId, SourceAccessories(i).NameID, SourceAccessories(i).ItemID.Value)
                                                    Else
                                                        oSymbolProperty.AddAccessoryItemIDText(dbobject.ObjectId, i, SourceAccessories(i).ItemID.Value, ItemIDTextSize, AccessoryIDVisibility)
                                                    End If
                                                    oSymbolProperty.DrawAccssryBalloon(dbobject.ObjectId, True, SourceAccessories(i).NameID, False)
                                                Next
                                            End If
                                        End If
                                        ' Called with the accessory count read back after saving,
                                        ' once all labels and balloons for those accessories are
                                        ' in place.
                                        oSymbolProperty.DeleteUnusedAccessoryIDAndBalloon(dbobject.ObjectId, SourceAccessories.Count)
                                    End If
                                End If
                                ' Refreshes every displayed value on the destination after all
                                ' copy steps, whichever options were chosen.
                                oSymbolProperty.UpdateAllDisplayPropertyValue(dbobject.ObjectId)
                            End If
                        Next
                        ' Committed once after all destinations have been processed.
                        acTrans.Commit()
                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        ' Any AutoCAD error in the loop aborts the whole batch and shows a
                        ' message; the refresh calls below still run afterwards.
                        acTrans.Abort()
                        MsgBox(resManager.GetString("ErrorOccurredUpdatingDrawing"), MsgBoxStyle.OkOnly, MyBase.Text)
                    End Try
                End Using
            End Using
            ' Runs after the transaction and lock are released, refreshing the active system and
            ' its part-list tables for all destination ids.
            HyDrawCAD_ObjectsManager.HyDrawObjectsManager.UpdateActiveHyDrawSystem(destinationSymbolsId, False)
            HyDrawCAD_ObjectsManager.HyDrawObjectsManager.UpdatePartListTableforActiveSystem(destinationSymbolsId, False)
            SelectedDesignProperties = Nothing
            SelectedModelProperties = Nothing
            ' Closing raises FormClosed, which clears myInstance so the dialog can be opened
            ' again.
            Me.Close()

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(resManager.GetString("ErrorOccurredUpdatingDrawing"), MsgBoxStyle.OkOnly, MyBase.Text)
        End Try

    End Sub

    Private Sub FCopyCompProperty_Shown(sender As Object, e As System.EventArgs) Handles Me.Shown
        ' StartPosition is Manual, so the form is placed here once it is first shown.
        HyDrawCAD2024_Utility.CUtility.GetFormLocationAsPerScreen(Me)
    End Sub
End Class
