Imports Autodesk.AutoCAD.ApplicationServices
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Colors

Imports HyDrawCAD_HosesList
Imports HyDrawCAD2024_Utility
Imports VestLocalization

''' <summary>
''' Add-in entry class. AutoCAD calls Initialize and Terminate, which install and remove the table
''' overrule and the document event hooks. The UpdateHoseList command then walks the selected
''' hose-list tables and rewrites their flagged rows. The shared ImpliedSelection state links the
''' two halves: the quiescent-state handler captures the pickfirst set, and the command consumes and
''' clears it.
''' </summary>
Public Class ClsCreateHoseListTable
    Implements IExtensionApplication

    ''' <summary>
    ''' Registered XData application name that marks a table as a hose list. It drives the overrule
    ''' filter in Initialize, the selection filter when prompting, and the tag rewritten on each
    ''' table after an update.
    ''' </summary>
    Public Const ConXdataAppName As String = "VESTHyDrawHoseList"

    Private oResManager As ResManager
    ''' <summary>
    ''' Document that the event handlers were last attached to; UpdateSetting reads its settings, so
    ''' it must point at the right document before that call.
    ''' </summary>
    Private acDocument As Document
    Private myDrawHoseList As DrawHoseList
    Public Shared IsHoseListUpdated As Boolean
    ''' <summary>
    ''' Pipe-joined names of the commands after which drawing settings are reloaded;
    ''' CommandEndedHandler tests membership with a substring search on this whole string.
    ''' </summary>
    Private Const OptionCommands As String = "HYDRAWOPTIONS|CONFIGCON|INTERNETSETTINGS"


    ''' <summary>
    ''' Creates the resource manager used for prompt texts and handed to FHoseList before it builds
    ''' list rows.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        oResManager = New ResManager

    End Sub

    Public Sub Initialize() Implements IExtensionApplication.Initialize

        ' Captures the document open at load time, if any, so its events can be hooked further
        ' down.
        If Not Application.DocumentManager.MdiActiveDocument Is Nothing Then
            acDocument = Application.DocumentManager.MdiActiveDocument()
            acDocument.PushDbmod()
            acDocument.PopDbmod()
        End If

        ' The overrule draws markers on tables. SetXDataFilter limits it to tables carrying this
        ' application's XData, so other tables draw normally. Overruling is a global switch that
        ' must be on for any registered overrule to run.
        myDrawHoseList = New DrawHoseList
        myDrawHoseList.SetXDataFilter(ConXdataAppName)
        Overrule.AddOverrule(RXObject.GetClass(GetType(Autodesk.AutoCAD.DatabaseServices.Table)), myDrawHoseList, False)
        Overrule.Overruling = True

        ' These events retarget acDocument and hook per-document events for documents created or
        ' activated after load. The startup document is hooked directly below because those events
        ' have already passed for it.
        AddHandler Application.DocumentManager.DocumentBecameCurrent, New DocumentCollectionEventHandler(AddressOf DocsManager_BecameCurrent)
        AddHandler Application.DocumentManager.DocumentCreated, New DocumentCollectionEventHandler(AddressOf DocsManager_Documentcreated)
        AddHandler Application.DocumentManager.DocumentToBeDestroyed, New DocumentCollectionEventHandler(AddressOf DocsManager_DocumentTobeDestroyed)

        If Not acDocument Is Nothing Then
            AddHandler acDocument.Editor.EnteringQuiescentState, New EventHandler(AddressOf onEnteringQuiescentState)
            AddHandler acDocument.CommandEnded, New Autodesk.AutoCAD.ApplicationServices.CommandEventHandler(AddressOf CommandEndedHandler)
        End If
    End Sub


    ''' <summary>
    ''' The overrule is removed before it is disposed, so AutoCAD never calls into a disposed
    ''' object. Turning Overruling off affects every overrule in the session.
    ''' </summary>
    Public Sub Terminate() Implements IExtensionApplication.Terminate

        Overrule.RemoveOverrule(RXObject.GetClass(GetType(Autodesk.AutoCAD.DatabaseServices.Table)), myDrawHoseList)
        Overrule.Overruling = False
        myDrawHoseList.Dispose()

    End Sub
    ''' <summary>
    ''' Each activation points acDocument at the new document, reloads its drawing-unit setting so
    ''' markers are sized for it, and attaches the command-ended and quiescent handlers to it.
    ''' </summary>
    Private Sub DocsManager_BecameCurrent(ByVal sender As Object, ByVal e As DocumentCollectionEventArgs)

        If e.Document Is Nothing Then Exit Sub

        acDocument = e.Document
        UpdateSetting()
        RemoveHandler acDocument.CommandEnded, New Autodesk.AutoCAD.ApplicationServices.CommandEventHandler(AddressOf CommandEndedHandler)
        RemoveHandler acDocument.Editor.EnteringQuiescentState, New EventHandler(AddressOf onEnteringQuiescentState)
        AddHandler acDocument.CommandEnded, New Autodesk.AutoCAD.ApplicationServices.CommandEventHandler(AddressOf CommandEndedHandler)
        AddHandler acDocument.Editor.EnteringQuiescentState, New EventHandler(AddressOf onEnteringQuiescentState)


    End Sub
    ''' <summary>
    ''' Same set-up as on activation, for a newly created or opened document.
    ''' </summary>
    Private Sub DocsManager_Documentcreated(ByVal sender As Object, ByVal e As DocumentCollectionEventArgs)

        If e.Document Is Nothing Then Exit Sub

        acDocument = e.Document
        UpdateSetting()
        AddHandler acDocument.CommandEnded, New Autodesk.AutoCAD.ApplicationServices.CommandEventHandler(AddressOf CommandEndedHandler)
        AddHandler acDocument.Editor.EnteringQuiescentState, New EventHandler(AddressOf onEnteringQuiescentState)
    End Sub

    ''' <summary>
    ''' Detaches the handlers as a document closes; a null reference during teardown is swallowed so
    ''' closing is never interrupted here.
    ''' </summary>
    Private Sub DocsManager_DocumentTobeDestroyed(ByVal sender As Object, ByVal e As DocumentCollectionEventArgs)
        Try
            RemoveHandler e.Document.CommandEnded, New Autodesk.AutoCAD.ApplicationServices.CommandEventHandler(AddressOf CommandEndedHandler)
            RemoveHandler e.Document.Editor.EnteringQuiescentState, New EventHandler(AddressOf onEnteringQuiescentState)
        Catch ex As NullReferenceException

        End Try

    End Sub
    ''' <summary>
    ''' Loads the customization package named after MENUNAME and looks for the UpdateHoseList macro
    ''' group. It then removes every "Update HoseList" item from the pop-up menu whose aliases
    ''' include OBJECT_ACAD_TABLE.
    ''' </summary>
    Public Sub RegisterContextMenu()
        MsgBox("RegisterContextMenu")
        Dim menuName As String = Application.GetSystemVariable("MENUNAME") + ".cuix"

        Dim customizationSection As New Autodesk.AutoCAD.Customization.CustomizationSection(menuName)
        Dim menuGroup As Autodesk.AutoCAD.Customization.MenuGroup = customizationSection.MenuGroup

        Dim macroGroup As Autodesk.AutoCAD.Customization.MacroGroup
        Dim mcgName As String = "UpdateHoseList" ' set to your command group
        If customizationSection.MenuGroup.MacroGroups.Contains(mcgName) Then
            macroGroup = customizationSection.MenuGroup.FindMacroGroup(mcgName)
        End If

        ' A macro that runs the UpdateHoseList command is created in the macro group and then
        ' removed from it again; an AutoCAD error from the removal is ignored.
        Dim menuMacro As Autodesk.AutoCAD.Customization.MenuMacro = macroGroup.CreateMenuMacro("Update HoseList", _
                                                                  "UpdateHoseList ", "", "Update the Hose list table", _
                                                                  Autodesk.AutoCAD.Customization.MacroType.Command, _
                                                                  "tableexp.bmp", "RCDATA_Hose_16", "RCDATA_Hose_32")


        Try
            macroGroup.MenuMacros.Remove(menuMacro)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception

        End Try

        Dim popMenu As Autodesk.AutoCAD.Customization.PopMenu = Nothing
        ' The first pop menu whose aliases include OBJECT_ACAD_TABLE is taken; later matches are
        ' not looked at.
        For Each pm As Autodesk.AutoCAD.Customization.PopMenu In menuGroup.PopMenus
            If pm.Aliases.Contains("OBJECT_ACAD_TABLE") Then
                popMenu = pm
                Exit For
            End If
        Next

        Dim bFound As Boolean = False
        ' Every item named "Update HoseList" is removed from that pop menu, and a message box
        ' appears for each item visited, whether or not it matched.
        For Each pmi As Autodesk.AutoCAD.Customization.PopMenuItem In popMenu.PopMenuItems
            If pmi.Name = "Update HoseList" Then
                bFound = True
                popMenu.PopMenuItems.Remove(pmi)
            End If
            MsgBox("Deleted")
        Next
    End Sub

    ''' <summary>
    ''' Reads the stored Settings of whichever document acDocument holds and copies DrawingUnit into
    ''' the shared ImpliedSelection.oDrawingUnit. DrawCircle and DrawIcon read that value to choose
    ''' their marker offsets.
    ''' </summary>
    Public Sub UpdateSetting()

        Dim oSetting As Settings = CUtility.ReadData(acDocument)
        ImpliedSelection.oDrawingUnit = oSetting.DrawingUnit
        oSetting = Nothing

    End Sub

    Private Sub CommandEndedHandler(ByVal sender As Object, ByVal e As Autodesk.AutoCAD.ApplicationServices.CommandEventArgs)
        ' Global command names are uppercased before the test, so case does not matter. Because
        ' Contains searches the joined string, any fragment of it, such as CONFIG, also triggers a
        ' reload; other commands return at once.
        If OptionCommands.Contains(e.GlobalCommandName.ToUpperInvariant) Then UpdateSetting() Else Exit Sub
    End Sub

    ''' <summary>
    ''' Runs whenever the editor goes idle. It clears the stored ids, then stores the pickfirst set,
    ''' if any, so UpdateHoseList can work on tables selected before the command started. Any
    ''' failure, such as having no active document, leaves the stored ids cleared.
    ''' </summary>
    Private Sub onEnteringQuiescentState(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim selRes As PromptSelectionResult
            If Not ImpliedSelection.ImpliedSelectedObjIDs Is Nothing Then ImpliedSelection.ImpliedSelectedObjIDs = Nothing
            Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
            Dim selEditor As Editor = acDoc.Editor

            Dim myType(0) As TypedValue
            myType.SetValue(New TypedValue(1001, "VESTHyDrawHose"), 0)
            Dim myfilter As New SelectionFilter(myType)
            selRes = selEditor.SelectImplied()
            If selRes.Status = PromptStatus.OK Then
                Dim SSet As SelectionSet = selRes.Value
                ' SelectionMethod is converted to Boolean here, so the ids are stored only when
                ' the first selected object's method value is non-zero.
                If SSet(0).SelectionMethod Then ImpliedSelection.ImpliedSelectedObjIDs = SSet.GetObjectIds()
            End If
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' Command entry. It loads the default hose-list format and makes sure the shared selection
    ''' holds tables. For each selected table it walks the rows bottom to top, refreshing rows
    ''' flagged IsChanged and rebuilding rows flagged IsErased. All of this runs in one transaction
    ''' under a document lock, committed at the end or aborted on any exception.
    ''' </summary>
    <CommandMethod("UpdateHoseList")> _
    Public Sub UpdateHoseList()

        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument

        ' The format is read before the lock is taken; it is Nothing when the settings hold no
        ' format matching the default name.
        Dim oHoseListFormat As Formats = ReadHoseListFormat()

        Using acLckDoc As DocumentLock = acDoc.LockDocument
            Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
                Try

                    ' Fills ImpliedSelection.ImpliedSelectedObjIDs, prompting when the pickfirst
                    ' set held no table. If the prompt is cancelled before any selection exists,
                    ' the For Each below meets Nothing, and the resulting exception aborts the
                    ' transaction.
                    SelectHoselistTable(acDoc)

                    For Each acId As ObjectId In ImpliedSelection.ImpliedSelectedObjIDs
                        Dim acEntity As Entity = TryCast(acTrans.GetObject(acId, OpenMode.ForWrite), Entity)
                        If TypeOf (acEntity) Is Table Then
                            Dim acTable As Table = acEntity

                            Dim resBuf As ResultBuffer = acTable.GetXDataForApplication(ConXdataAppName)
                            ' A table without this application's XData is skipped, and the
                            ' remaining tables in the selection are still processed.
                            If resBuf Is Nothing Then Continue For

                            Try

                                Dim blnPropertiesChanged As Boolean = False
                                Dim blnErasedRowFound As Boolean = False
                                ' intQuantity is read for each changed row from its QTY or
                                ' QUANTITY column before the columns are compared; with no such
                                ' column it is 0.
                                Dim intQuantity As Integer

                                ' Rows are walked from the bottom up because CheckForGrouping and
                                ' the accessory updates insert and delete rows at or below the
                                ' current index. Rows above it, not yet visited, keep their
                                ' indices.
                                For lngR As Integer = acTable.Rows.Count - 1 To 0 Step -1

                                    Dim IsErasedRow As Boolean = False

                                    Try
                                        Dim isChanged As String
                                        Dim cpsOk As Boolean = True
                                        ' GetCustomData throws when the key is absent, so a row
                                        ' without IsChanged data is skipped rather than failing
                                        ' the whole table.
                                        Try
                                            isChanged = CType(acTable.Rows(lngR).GetCustomData("IsChanged"), String)
                                        Catch ex As Autodesk.AutoCAD.Runtime.Exception
                                            cpsOk = False
                                        End Try
                                        If cpsOk Then

                                            ' The flag is compared as text ignoring case, so only
                                            ' the string TRUE, in any case, marks the row for
                                            ' refresh.
                                            If acTable.Rows(lngR).GetCustomData("IsChanged").ToString.ToUpperInvariant = "TRUE" Then
                                                intQuantity = 0
                                                For lngQ As Integer = 0 To acTable.Columns.Count - 1
                                                    Try
                                                        Dim QtyColumnName As String = CType(acTable.Columns(lngQ).GetCustomData("ColumnName"), String)
                                                        If QtyColumnName.ToUpperInvariant = "QTY" Or QtyColumnName.ToUpperInvariant = "QUANTITY" Then intQuantity = acTable.Cells(lngR, lngQ).Value
                                                    Catch
                                                    End Try
                                                Next
                                                For lngC As Integer = 0 To acTable.Columns.Count - 1

                                                    Dim ColNew As Boolean = True
                                                    Dim InternalColumnName As String
                                                    ' Columns without ColumnName custom data are not
                                                    ' treated as hose-list columns and are left
                                                    ' untouched.
                                                    Try
                                                        InternalColumnName = CType(acTable.Columns(lngC).GetCustomData("ColumnName"), String)
                                                    Catch ex As System.Exception
                                                        ColNew = False
                                                    End Try
                                                    If ColNew Then

                                                        If InternalColumnName.ToUpperInvariant = "QTY" Or _
                                                           InternalColumnName.ToUpperInvariant = "QUANTITY" Then

                                                            ' The quantity comes from the cell's current
                                                            ' displayed value, converted to Integer.
                                                            intQuantity = acTable.Cells(lngR, lngC).Value
                                                        End If

                                                        Dim txtValue As String = String.Empty
                                                        Try 'To Avoid if cellvalue is equal to something else
                                                            ' The fresh value is read from the cell's own custom
                                                            ' data, stored under the uppercased internal column
                                                            ' name. A missing key throws, and the catch below
                                                            ' then skips the cell.
                                                            txtValue = CType(acTable.Cells(lngR, lngC).GetCustomData(InternalColumnName.ToUpperInvariant), String)


                                                            ' Cells whose DATATYPE data is 3 are multiplied by
                                                            ' the row quantity, so a stored "2.5" with quantity
                                                            ' 4 is written as 10; blank values are left as they
                                                            ' are.
                                                            If acTable.Cells(lngR, lngC).GetCustomData("DATATYPE") = 3 Then
                                                                'WeldedAccessoriesinspools
                                                                If txtValue.Trim <> "" Then
                                                                    txtValue = (CType(txtValue, Double) * intQuantity)
                                                                End If
                                                            End If


                                                            'measurement unit problem
                                                            If oHoseListFormat IsNot Nothing AndAlso Not oHoseListFormat.HeaderUnit Then
                                                                ' When units are not shown in the header, the unit
                                                                ' suffix of the current cell text, from its last "("
                                                                ' to the end, is appended to the new value. For
                                                                ' example, current text "12.5 (mm)" and stored value
                                                                ' "13" give "13 (mm)".
                                                                If acTable.Cells(lngR, lngC).Value.ToString.Contains("(") Then
                                                                    txtValue += " " & acTable.Cells(lngR, lngC).Value.ToString.Remove(0, acTable.Cells(lngR, lngC).Value.ToString.LastIndexOf("("))

                                                                End If
                                                            End If


                                                            ' Only a difference that remains after ignoring case
                                                            ' triggers an update. A value that differs only in
                                                            ' letter case keeps its text, colour and alignment.
                                                            If acTable.Cells(lngR, lngC).Value.ToString.ToUpperInvariant <> txtValue.ToUpperInvariant Then

                                                                If Not oHoseListFormat Is Nothing Then
                                                                    If oHoseListFormat.UpperCase Then
                                                                        txtValue = txtValue.ToUpperInvariant
                                                                    End If
                                                                End If

                                                                ' With a quantity above one, CheckForGrouping
                                                                ' rebuilds the whole row instead of writing this
                                                                ' single cell: new rows are inserted at lngR and the
                                                                ' old row is deleted.
                                                                If intQuantity > 1 Then
                                                                    'Check for erased
                                                                    CheckForGrouping(acDoc, acTable, lngR, oHoseListFormat, blnPropertiesChanged)

                                                                Else


                                                                    'Update the Property to the item
                                                                    acTable.Cells(lngR, lngC).Value = txtValue

                                                                End If
                                                                ' Sets the updated cell's content colour to ACI 0,
                                                                ' which is ByBlock, then reapplies the format's
                                                                ' alignment to every data cell of the column.
                                                                acTable.Cells(lngR, lngC).ContentColor = Color.FromColorIndex(ColorMethod.ByAci, 0)
                                                                SetAlignmentForAllCell(acTable, GetAlignment(oHoseListFormat, InternalColumnName), lngC)

                                                            End If

                                                        Catch ex As Autodesk.AutoCAD.Runtime.Exception

                                                        End Try
                                                    End If


                                                Next

                                                ' Clearing the flag stops the overrule from drawing
                                                ' this row's marker. IsErasedRow here only means the
                                                ' row was handled, and it makes the erased check
                                                ' below skip the row.
                                                acTable.Rows(lngR).SetCustomData("IsChanged", "False")
                                                IsErasedRow = True

                                            End If
                                        End If
                                    Catch ex As Autodesk.AutoCAD.Runtime.Exception

                                    End Try


                                    'To know if any row is deleted from the drawing
                                    Try
                                        ' Rows flagged IsErased are rebuilt, and the method chosen
                                        ' depends on the text in their Handle data.
                                        If Not IsErasedRow Then
                                            If Not acTable.Rows(lngR).GetCustomData("IsErased") Is Nothing Then
                                                If acTable.Rows(lngR).GetCustomData("IsErased").ToString.ToUpperInvariant = "TRUE" Then
                                                    ' The Exit For at the end of this body means only
                                                    ' column 0 is visited, so the rebuild and the
                                                    ' alignment pass run once per erased row.
                                                    For lngC As Integer = 0 To acTable.Columns.Count - 1

                                                        Dim IntCellClr As Integer = 0
                                                        Try
                                                            IntCellClr = CType(acTable.Cells(lngR, lngC).GetCustomData("CellColor"), Integer)
                                                        Catch ex As Autodesk.AutoCAD.Runtime.Exception

                                                        End Try 'This condition is for that component press deleted button from Mto not from drawing

                                                        ' SYSACCESSORY is tested first because such handles
                                                        ' also contain ACCESSORY. All system accessory rows
                                                        ' are rebuilt together, so blnErasedRowFound limits
                                                        ' that rebuild to once per table.
                                                        If acTable.Rows(lngR).GetCustomData("Handle").ToString.ToUpperInvariant.Contains("SYSACCESSORY") Then
                                                            If blnErasedRowFound = False Then
                                                                UpdateSystemAccessoriesForErased(acTable, oHoseListFormat)
                                                                blnErasedRowFound = True
                                                                blnPropertiesChanged = True
                                                            End If

                                                        Else

                                                            If acTable.Rows(lngR).GetCustomData("Handle").ToString.ToUpperInvariant.Contains("ACCESSORY") Then
                                                                UpdateCompAccessoriesForErased(acTable, oHoseListFormat, acDoc, lngR, blnPropertiesChanged)
                                                                ' lngR is passed ByRef, and the call decrements it
                                                                ' for each row it deletes at or above it. Adding one cancels the
                                                                ' loop's Step -1, so the next pass examines the
                                                                ' index the call left in lngR.
                                                                lngR += 1

                                                            Else
                                                                ' Any other erased row is regrouped: its handles are
                                                                ' resolved again, and the row is replaced by rows
                                                                ' for the entities still present, or deleted when
                                                                ' none remain.
                                                                CheckForGrouping(acDoc, acTable, lngR, oHoseListFormat, blnPropertiesChanged)

                                                            End If
                                                        End If


                                                        Dim ColFound As Boolean = True
                                                        Dim InternalColumnName As String
                                                        Try
                                                            InternalColumnName = CType(acTable.Columns(lngC).GetCustomData("ColumnName"), String)
                                                        Catch ex As System.Exception
                                                            ColFound = False
                                                        End Try
                                                        ' Reapplies the format's alignment to every data
                                                        ' cell of the column, so rows inserted by the
                                                        ' rebuild match the rest.
                                                        If ColFound Then SetAlignmentForAllCell(acTable, GetAlignment(oHoseListFormat, InternalColumnName), lngC)
                                                        Exit For

                                                    Next

                                                    ' blnPropertiesChanged is shared across rows and set
                                                    ' by the rebuild calls. Once any row has been
                                                    ' rebuilt, later erased rows keep their IsErased
                                                    ' flag; the flag is cleared only when nothing has
                                                    ' been rebuilt so far.
                                                    If blnPropertiesChanged = False Then
                                                        Try
                                                            acTable.Rows(lngR).SetCustomData("IsErased", "False")
                                                        Catch ex As Autodesk.AutoCAD.Runtime.Exception

                                                        End Try

                                                    End If

                                                End If
                                            End If
                                        End If
                                    Catch ex As Autodesk.AutoCAD.Runtime.Exception

                                    End Try

                                Next lngR

                                ' After the rows are processed, the table's XData for this
                                ' application is replaced with the app name followed by a 1040
                                ' (real) entry built from True.
                                Dim newResultBuffer As New ResultBuffer
                                newResultBuffer.Add(New TypedValue(1001, ConXdataAppName))
                                newResultBuffer.Add(New TypedValue(1040, True))
                                acTable.XData = newResultBuffer

                            Catch ex As System.Exception

                            End Try

                        End If
                    Next

                    ' Commit happens only after every selected object has been processed; any
                    ' exception escaping the loop aborts the changes to all tables.
                    acTrans.Commit()
                Catch ex As System.Exception
                    acTrans.Abort()
                End Try
            End Using
        End Using
        ' Clearing the shared ids means the next run starts from a fresh pickfirst set or prompts
        ' again.
        ImpliedSelection.ImpliedSelectedObjIDs = Nothing
    End Sub


    ''' <summary>
    ''' Deserializes the list settings XML from the path CUtility supplies and returns the
    ''' "HoseAssemblyList" format whose trimmed Name equals the trimmed DefaultFormat. It returns
    ''' Nothing when that set has no formats or no name matches.
    ''' </summary>
    Public Function ReadHoseListFormat() As Formats

        Dim reader As New System.Xml.Serialization.XmlSerializer(GetType(ListSettings))
        Dim sListSettingsFileName As String = New CUtility().ListsSettingsFile
        Dim file As New System.IO.StreamReader(sListSettingsFileName)
        Dim hoselistSetting As ListSettings

        Try
            hoselistSetting = CType(reader.Deserialize(file), ListSettings)

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ' Only AutoCAD runtime exceptions are mapped to Nothing; other exceptions from reading
            ' or deserializing reach the caller.
            Return Nothing
        Finally
            file.Close()
        End Try

        If hoselistSetting.Lists.Formats("HoseAssemblyList").Format Is Nothing Then Return Nothing
        Dim sDefaultFormat As String = hoselistSetting.Lists.Formats("HoseAssemblyList").DefaultFormat
        Dim ListKey() As Formats = hoselistSetting.Lists.Formats("HoseAssemblyList").Format
        ' The comparison is exact after trimming, so names that differ only in case do not match.
        For i As Integer = 0 To ListKey.Length - 1
            If ListKey(i).Name.Trim = sDefaultFormat.Trim Then
                Return ListKey(i)
            End If
        Next
        Return Nothing


    End Function

    ''' <summary>
    ''' Keeps the pickfirst ids when at least one of them is a Table. Otherwise it prompts for a
    ''' selection filtered to entities carrying this application's XData, repeating until the user
    ''' selects something or cancels. The transaction here is used only for reading.
    ''' </summary>
    Private Sub SelectHoselistTable(ByVal acdoc As Document)

        Using acTrans As Transaction = acdoc.Database.TransactionManager.StartTransaction()

            Dim blnSelection As Boolean = False

            Try

                If Not ImpliedSelection.ImpliedSelectedObjIDs Is Nothing Then
                    If ImpliedSelection.ImpliedSelectedObjIDs.Length > 0 Then

                        For Each acId As ObjectId In ImpliedSelection.ImpliedSelectedObjIDs

                            If TypeOf (CType(acTrans.GetObject(acId, OpenMode.ForRead), Entity)) Is Table Then
                                blnSelection = True
                                Exit For
                            End If
                        Next
                    End If
                End If
                If Not blnSelection Then
                    Dim flgNotSelected As Boolean = False
                    Dim flgSelectionPromptOK As Boolean = False

                    Dim oResManager As New ResManager

                    ' Prompt results other than OK and Cancel loop back to the prompt, so only
                    ' those two statuses end the loop.
                    Do While (Not flgSelectionPromptOK And Not flgNotSelected)
                        Dim myType(1) As TypedValue
                        ' The 1001 entry filters on the registered application name, so only
                        ' tables with XData under ConXdataAppName can be picked.
                        myType.SetValue(New TypedValue(1001, ConXdataAppName), 0)
                        myType.SetValue(New TypedValue(0, "ACAD_TABLE"), 1)
                        Dim myfilter As New SelectionFilter(myType)
                        Dim pso As New PromptSelectionOptions()
                        pso.MessageForAdding = vbCrLf & (oResManager.GetString("SelectHoselistTable"))
                        Dim selRes As PromptSelectionResult = acdoc.Editor.GetSelection(pso, myfilter)

                        If selRes.Status = PromptStatus.OK Then
                            ' On OK the new ids replace the shared selection. A cancel leaves the
                            ' selection as it was, which may be Nothing.
                            ImpliedSelection.ImpliedSelectedObjIDs = selRes.Value.GetObjectIds()
                            flgSelectionPromptOK = True
                        ElseIf selRes.Status = PromptStatus.Cancel Then
                            flgNotSelected = True
                        End If
                    Loop

                    oResManager = Nothing
                End If
                acTrans.Commit()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                acTrans.Abort()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Rebuilds one table row from the drawing. It resolves the handles in the row's Handle data,
    ''' asks FHoseList for list rows covering those entities, inserts one table row per result above
    ''' the old row, then deletes the old row. With no resolvable handle the row is simply deleted.
    ''' It returns the number of rows inserted and sets IsErasedRow to True whenever the table
    ''' changed.
    ''' </summary>
    Private Function CheckForGrouping(ByVal acdoc As Document, ByRef mHoseListTable As Table, ByVal oRowNo As Integer, ByVal oFormat As Formats, ByRef IsErasedRow As Boolean) As Integer

        Dim HosesRow As Row = mHoseListTable.Rows(oRowNo)
        ' Handle data holds groups separated by ";" and entries within a group separated by ",".
        ' Each entry has "KEY" removed and is converted with CLng into a handle, so
        ' "KEY123,KEY456;KEY789" yields handles 123, 456 and 789.
        Dim strAssemblysArray As String() = HosesRow.GetCustomData("Handle").ToString.Split(";")
        Dim oDataTable As New DataTable
        Dim HoseIDsCollection As New ObjectIdCollection

        For i As Integer = 0 To strAssemblysArray.Length - 1

            Dim strAssemblys As String() = strAssemblysArray(i).Split(",")
            For j As Integer = 0 To strAssemblys.Length - 1

                Dim EntityHandle As String = strAssemblys(j).ToUpperInvariant.Replace("KEY", "")

                Dim entID As ObjectId

                ' An entry that fails to convert or resolve throws into the empty catch. The null
                ' and Contains checks keep null ids and duplicates out of the collection.
                Try
                    entID = acdoc.Database.GetObjectId(False, New Handle(CLng(EntityHandle)), 0)
                Catch ex As System.Exception

                End Try

                If Not entID.IsNull Then
                    If Not HoseIDsCollection.Contains(entID) Then
                        HoseIDsCollection.Add(entID)
                    End If
                End If
            Next
        Next

        Dim intCount As Integer = 0
        IsErasedRow = False


        Dim FirstTimeRunning As Boolean = False    'On true it'll will mark as first
        Dim Running As Boolean = False
        Dim blnAnySelected As Boolean = False 'to check if any hose is selected in that case it breaks
        Dim blnHaveSelected As Boolean = True 'to check if any selected hose in that case it dont breaks 



        ' blnAnySelected is False at this point, so the row is deleted whenever none of its
        ' handles resolved.
        If HoseIDsCollection.Count = 0 And Not blnAnySelected Then
            mHoseListTable.DeleteRows(oRowNo, 1)
            IsErasedRow = True

        Else

            'Case 2 if the component is added to the system so the search will return some id on that hose this hose will repaint on the field 
            'so dont remove this hose.- after creating new hose list on fields update the information for this hose.
            FHoseList.SetResourceManager(oResManager)
            ' FHoseList needs the resource manager set on its shared state before it is
            ' constructed.
            Dim oFHoseList As New FHoseList(HoseIDsCollection)

            oDataTable = oFHoseList.CreateHoseListForSelectedItems()

            oFHoseList = Nothing

            Try

                ' Each InsertRows at oRowNo pushes the original row down by one, and the index
                ' then advances past the new row. For example, an old row at 5 with three results
                ' gives new rows 5, 6 and 7; the old row moves to 8, and DeleteRows removes row 8.
                For Each dataRaw As DataRow In oDataTable.Rows

                    mHoseListTable.InsertRows(oRowNo, HosesRow.Height, 1)

                    ' The result's Name column becomes the new row's uppercased Handle data, and
                    ' IsChanged starts as False so no marker is drawn for the row.
                    mHoseListTable.Rows(oRowNo).SetCustomData("Handle", dataRaw("Name").ToString.ToUpperInvariant)
                    mHoseListTable.Rows(oRowNo).SetCustomData("IsChanged", "False")

                    intCount += 1

                    ' The loop stops at Columns.Count - 2, so the DataTable's last column is never
                    ' copied. The Name column is skipped here because it already went into the
                    ' Handle data.
                    For ii As Integer = 0 To oDataTable.Columns.Count - 2

                        If Not oDataTable.Columns(ii).ColumnName.ToUpperInvariant = "Name".ToUpperInvariant Then
                            Dim ColNo As Integer = GetHoseListColIndex(oDataTable.Columns(ii).ColumnName, mHoseListTable)

                            ' Result columns with no matching table column, and empty values, are
                            ' skipped, leaving those cells of the new row unset.
                            If Not ColNo = -1 Then
                                If dataRaw(ii).ToString <> "" Then
                                    If oFormat IsNot Nothing AndAlso oFormat.UpperCase Then
                                        mHoseListTable.Cells(oRowNo, ColNo).Value = dataRaw(ii).ToString.ToUpperInvariant
                                    Else
                                        mHoseListTable.Cells(oRowNo, ColNo).Value = dataRaw(ii)
                                    End If
                                    SetAlignmentForAllCell(mHoseListTable, GetAlignment(oFormat, oDataTable.Columns(ii).ColumnName), ColNo)
                                End If
                            End If
                        End If
                    Next

                    oRowNo += 1  'Assuming one component is divided into 3individual component and inserted into the list.

                Next
                ' Deleting at the advanced index removes the original row. With an empty result
                ' set oRowNo is unchanged, so the original row is deleted with nothing in its
                ' place.
                mHoseListTable.DeleteRows(oRowNo, 1)
                IsErasedRow = True


            Catch ex As Autodesk.AutoCAD.Runtime.Exception

            End Try

        End If
        Return intCount

    End Function
    ''' <summary>
    ''' Returns the index of the first table column whose ColumnName custom data equals ColName,
    ''' ignoring case, or -1 when no column matches.
    ''' </summary>
    Private Function GetHoseListColIndex(ByVal ColName As String, ByVal mHoseListTable As Table) As Integer

        For i As Integer = 0 To mHoseListTable.Columns.Count - 1
            Dim InternalColumnName As String = CType(mHoseListTable.Columns(i).GetCustomData("ColumnName"), String)
            If ColName.ToUpperInvariant = InternalColumnName.ToUpperInvariant Then
                Return i
            End If
        Next
        Return -1

    End Function
    ''' <summary>
    ''' Finds the format column whose InternalName matches ColName, ignoring case, and maps its
    ''' ColAlignment to a middle-row alignment. The mapping is case-sensitive; an unknown, empty or
    ''' unmatched value falls back to MiddleLeft.
    ''' </summary>
    Private Function GetAlignment(ByVal Format As Formats, ByVal ColName As String) As CellAlignment

        Dim sAlignment As String = String.Empty
        If Format Is Nothing Then Return CellAlignment.MiddleLeft
        For i As Integer = 0 To Format.Columns.Length - 1

            Dim InternalColumnName As String = Format.Columns(i).InternalName

            If InternalColumnName.ToUpperInvariant = ColName.ToUpperInvariant Then
                sAlignment = Format.Columns(i).ColAlignment

                Exit For
            End If

        Next

        Select Case sAlignment
            Case "Left"
                Return CellAlignment.MiddleLeft
            Case "Center"
                Return CellAlignment.MiddleCenter
            Case "Right"
                Return CellAlignment.MiddleRight
            Case Else
                Return CellAlignment.MiddleLeft
        End Select
    End Function
    ''' <summary>
    ''' Applies the alignment to every cell of the column except a header row. The header is
    ''' recognised by the "_HEADER" style on the first row or, failing that, on the last row. With
    ''' no such row the alignment is set on the column itself. Errors are shown in a message box
    ''' rather than thrown.
    ''' </summary>
    Private Sub SetAlignmentForAllCell(ByRef HoseTable As Table, ByVal oAlignment As CellAlignment, ByVal ColumnNumber As Integer)
        Try
            If HoseTable.Rows(0).Style = "_HEADER" Then
                For rowNo As Integer = 1 To HoseTable.Rows.Count - 1

                    HoseTable.Cells(rowNo, ColumnNumber).Alignment = oAlignment
                Next
            ElseIf HoseTable.Rows(HoseTable.Rows.Count - 1).Style = "_HEADER" Then
                For rowNo As Integer = 0 To HoseTable.Rows.Count - 2

                    HoseTable.Cells(rowNo, ColumnNumber).Alignment = oAlignment
                Next
            Else
                HoseTable.Columns(ColumnNumber).Alignment = oAlignment
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the system accessory rows. FHoseList is built with no ids, every row whose Handle
    ''' contains SYSACCESSORY is deleted, and each returned row is appended at the bottom of the
    ''' table with row height 0.25.
    ''' </summary>
    Private Sub UpdateSystemAccessoriesForErased(ByRef mHoseListTable As Table, ByVal oFormat As Formats)

        Dim ListofAccesoryNames As New DataTable

        FHoseList.SetResourceManager(oResManager)
        Dim oFHoseList As New FHoseList(Nothing)

        ListofAccesoryNames = oFHoseList.CreateHoseListForSelectedItems()
        oFHoseList = Nothing

        Try

            'getfirst delete the rows which have thier post fix as  SYSACCESSORY.

            For lngR As Integer = mHoseListTable.Rows.Count - 1 To 0 Step -1
                Try
                    ' The scan runs bottom-up so that deletions do not shift rows still to be
                    ' checked; an AutoCAD error on a row is ignored and the scan goes on.
                    If mHoseListTable.Rows(lngR).GetCustomData("Handle").ToString.ToUpperInvariant.Contains("SYSACCESSORY") Then
                        mHoseListTable.DeleteRows(lngR, 1)
                    End If

                    'SO No rows exist on the this table with values as Sysaccessory
                Catch ex As Autodesk.AutoCAD.Runtime.Exception

                End Try

            Next

            'Get the last row of the table
            Dim LastRow As Integer = mHoseListTable.Rows.Count

            For Each dataRaw As DataRow In ListofAccesoryNames.Rows
                ' Rows are appended at the current end of the table: LastRow starts at Rows.Count
                ' and grows by one per result.
                mHoseListTable.InsertRows(LastRow, 0.25, 1)
                For ii As Integer = 0 To ListofAccesoryNames.Columns.Count - 2

                    If Not ListofAccesoryNames.Columns(ii).ColumnName.ToUpperInvariant = "Name".ToUpperInvariant Then

                        Dim ColNo As Integer = GetHoseListColIndex(ListofAccesoryNames.Columns(ii).ColumnName, mHoseListTable)

                        If Not ColNo = -1 Then
                            If dataRaw(ii).ToString <> "" Then
                                If oFormat IsNot Nothing AndAlso oFormat.UpperCase Then
                                    mHoseListTable.Cells(LastRow, ColNo).Value = dataRaw(ii).ToString.ToUpperInvariant
                                Else
                                    mHoseListTable.Cells(LastRow, ColNo).Value = dataRaw(ii)
                                End If
                                mHoseListTable.Cells(LastRow, ColNo).Alignment = GetAlignment(oFormat, ListofAccesoryNames.Columns(ii).ColumnName)
                            End If

                        End If
                    Else
                        ' The Name column supplies the new row's uppercased Handle data and an
                        ' IsChanged value of False; every other column fills the table column with
                        ' the matching ColumnName.
                        mHoseListTable.Rows(LastRow).SetCustomData("Handle", dataRaw(ii).ToString.ToUpperInvariant)
                        mHoseListTable.Rows(LastRow).SetCustomData("IsChanged", "False")
                    End If

                Next
                LastRow += 1  'Assuming one component is devided into 3individual component and insected into the list.
            Next

        Catch ex As Autodesk.AutoCAD.Runtime.Exception

        End Try
    End Sub
    ''' <summary>
    ''' Handles an erased component accessory row. For each distinct entity handle in the row's
    ''' Handle data, every row whose Handle contains both ACCESSORY and that handle text is deleted.
    ''' When no handle resolves, the row itself is deleted. oRowNo is ByRef, so the caller's loop
    ''' index follows these deletions.
    ''' </summary>
    Private Sub UpdateCompAccessoriesForErased(ByRef mHoseListTable As Table, ByVal oFormat As Formats, ByVal acdoc As Document, ByRef oRowNo As Integer, ByRef IsErasedRow As Boolean)
        Dim HosesRow As Row = mHoseListTable.Rows(oRowNo)
        Dim strAssemblysArray As String() = HosesRow.GetCustomData("Handle").ToString.Split(";")
        Dim HoseIDsCollection As New ObjectIdCollection
        Dim ListofAccesoryNames As New DataTable
        IsErasedRow = False

        For i As Integer = 0 To strAssemblysArray.Length - 1

            ' Each ";" entry is split at "_", and only the first part, with "KEY" removed, is used
            ' as the handle; "KEY45_PART" gives 45.
            Dim strAssemblys As String() = strAssemblysArray(i).Split("_")
            Dim EntityHandle As String = strAssemblys(0).ToUpperInvariant.Replace("KEY", "")

            Dim entID As ObjectId

            Try
                entID = acdoc.Database.GetObjectId(False, New Handle(CLng(EntityHandle)), 0)
            Catch ex As System.Exception

            End Try

            If Not entID.IsNull Then

                If Not HoseIDsCollection.Contains(entID) Then

                    HoseIDsCollection.Add(entID)

                    'getfirst delete the rows which have thier post fix as  _string.dwg on erased component accessories.
                    For lngR As Integer = mHoseListTable.Rows.Count - 1 To 0 Step -1
                        Try
                            ' Rows are matched when their Handle text contains ACCESSORY and
                            ' the whole KEY<handle>_ entry. Each deletion sets IsErasedRow so the
                            ' caller knows the table changed.
                            If mHoseListTable.Rows(lngR).GetCustomData("Handle").ToString.ToUpperInvariant.Contains("ACCESSORY") And mHoseListTable.Rows(lngR).GetCustomData("Handle").ToString.ToUpperInvariant.Contains("KEY" & EntityHandle & "_") Then
                                mHoseListTable.DeleteRows(lngR, 1)
                                IsErasedRow = True
                                If lngR <= oRowNo Then oRowNo -= 1
                            End If

                        Catch ex As Autodesk.AutoCAD.Runtime.Exception

                        End Try
                    Next


                End If
            End If

        Next

        ' With no resolvable handle, the accessory row at oRowNo is deleted outright.
        If HoseIDsCollection.Count = 0 Then
            mHoseListTable.DeleteRows(oRowNo, 1)
            IsErasedRow = True

        End If


        'Get Accessory from the Hose

        FHoseList.SetResourceManager(oResManager)
        Dim oFHoseList As New FHoseList(HoseIDsCollection)

        oFHoseList = Nothing

        'Get the last row of the table
        'When/If multiselct accessories gives comma sepearated string so extract the key from the string.
        'For this key open the entity and take out the group value and again break this value but comma seperator and process.
        Try
            For Each dataRaw As DataRow In ListofAccesoryNames.Rows

                mHoseListTable.InsertRows(oRowNo, 0.25, 1)
                For ii As Integer = 0 To ListofAccesoryNames.Columns.Count - 2

                    If Not ListofAccesoryNames.Columns(ii).ColumnName.ToUpperInvariant = "Name".ToUpperInvariant Then

                        Dim ColNo As Integer = GetHoseListColIndex(ListofAccesoryNames.Columns(ii).ColumnName, mHoseListTable)

                        If Not ColNo = -1 Then
                            If dataRaw(ii).ToString <> "" Then
                                If oFormat IsNot Nothing AndAlso oFormat.UpperCase Then
                                    mHoseListTable.Cells(oRowNo, ColNo).Value = dataRaw(ii).ToString.ToUpperInvariant
                                Else
                                    mHoseListTable.Cells(oRowNo, ColNo).Value = dataRaw(ii)
                                End If
                                mHoseListTable.Cells(oRowNo, ColNo).Alignment = GetAlignment(oFormat, ListofAccesoryNames.Columns(ii).ColumnName)
                            End If
                        End If
                    Else
                        mHoseListTable.Rows(oRowNo).SetCustomData("Handle", dataRaw(ii).ToString.ToUpperInvariant)
                        mHoseListTable.Rows(oRowNo).SetCustomData("IsChanged", "False")
                    End If
                Next
                oRowNo += 1  'Assuming one component is devided into 3individual component and insected into the list.
            Next
        Catch ex As Autodesk.AutoCAD.Runtime.Exception

        End Try

    End Sub


    ''' <summary>
    ''' Drawable overrule for hose-list tables. Before the table draws itself, it places a circular
    ''' marker in the first cell of each row flagged IsErased or IsChanged.
    ''' </summary>
    Friend Class DrawHoseList
        Inherits Autodesk.AutoCAD.GraphicsInterface.DrawableOverrule

        Private HoseOnHorzLine As Boolean = True
        ''' <summary>
        ''' This constant shadows the outer ConXdataAppName inside DrawHoseList only; the overrule
        ''' filter is set from the outer value in Initialize.
        ''' </summary>
        Public Const ConXdataAppName As String = "VESTHyDrawHose"

        ''' <summary>
        ''' Falls back to the plain table drawing when there is no active document, for drawables
        ''' that are not tables, and for tables without a database Id. Any exception also falls
        ''' back, so a marker failure never stops the table from drawing.
        ''' </summary>
        Public Overrides Function WorldDraw(drawable As Autodesk.AutoCAD.GraphicsInterface.Drawable, wd As Autodesk.AutoCAD.GraphicsInterface.WorldDraw) As Boolean

            If Application.DocumentManager.MdiActiveDocument Is Nothing Then

                Return MyBase.WorldDraw(drawable, wd)

            Else

                If Not TypeOf (drawable) Is Table Then
                    Return MyBase.WorldDraw(drawable, wd)
                Else

                    If drawable.Id.IsNull Then
                        Return MyBase.WorldDraw(drawable, wd)
                    Else

                        Try

                            Dim mHoseListTable As Table = drawable

                            Dim acdoc As Document = Application.DocumentManager.GetDocument(mHoseListTable.Database)

                            Try

                                ' blnIsErasedFound is reset for each row, so a changed row after
                                ' an erased one still gets its marker.
                                Dim blnIsErasedFound As Boolean = False

                                For lngR As Integer = 0 To mHoseListTable.Rows.Count - 1
                                    blnIsErasedFound = False

                                    'To know if any row is deleted from the drawing
                                    Try
                                        If Not mHoseListTable.Rows(lngR).GetCustomData("IsErased") Is Nothing Then
                                            If mHoseListTable.Rows(lngR).GetCustomData("IsErased").ToString.ToUpperInvariant = "TRUE" Then
                                                ' Every row is visited, header rows included, and
                                                ' each flagged row gets its own marker.
                                                DrawCircle(wd, mHoseListTable, lngR)
                                                blnIsErasedFound = True

                                            End If
                                        End If
                                    Catch ex As Autodesk.AutoCAD.Runtime.Exception

                                    End Try

                                    If Not blnIsErasedFound Then
                                        Try
                                            If Not mHoseListTable.Rows(lngR).GetCustomData("IsChanged") Is Nothing Then
                                                If mHoseListTable.Rows(lngR).GetCustomData("IsChanged").ToString.ToUpperInvariant = "TRUE" Then

                                                    DrawCircle(wd, mHoseListTable, lngR)

                                                End If
                                            End If
                                        Catch ex As Autodesk.AutoCAD.Runtime.Exception

                                        End Try
                                    End If
                                Next
                                ' Markers are drawn first, and the table's own graphics follow in
                                ' the same WorldDraw pass.
                                Return MyBase.WorldDraw(drawable, wd)
                            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                                Return MyBase.WorldDraw(drawable, wd)

                            Finally

                            End Try

                        Catch ex As System.Exception
                            Return MyBase.WorldDraw(drawable, wd)

                        End Try
                    End If
                End If
            End If
        End Function


        ''' <summary>
        ''' Draws a two-part marker in the row's first cell: two filled closed polylines in ACI 2,
        ''' one above and one below the cell's vertical centre. Each has a round end and a pointed
        ''' tip. The method returns Nothing.
        ''' </summary>
        Private Function DrawIcon(ByVal wd As WorldDraw, ByVal mHoseListTable As Table, ByVal index As Integer)
            Dim firstCell As Cell = mHoseListTable.Cells(index, 0)

            ' A Nothing TextHeight gives ht 0; otherwise ht is half the cell's text height.
            Dim ht As Double = If(firstCell.TextHeight Is Nothing, Nothing, firstCell.TextHeight / 2)
            Dim extents As Point3dCollection = firstCell.GetExtents
            Const clrPrimary As Short = 1
            Const clrSecondary As Short = 2

            wd.SubEntityTraits.Color = clrPrimary
            Dim dblInner As Double
            Dim dblOuter As Double
            Dim pnH As Point3d
            Dim pnUpper As Point3d
            Dim pnLower As Point3d

            ' Offsets depend on the shared oDrawingUnit. A value of 1 doubles ht back to the full
            ' text height and uses offsets of 0.02 and 0.05; any other value keeps half the height
            ' and uses 0.5.
            If ImpliedSelection.oDrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.kImperial Then

                ht *= 2

                dblOuter = ht + 0.02
                dblInner = ((extents(0).Y - extents(2).Y) / 2)
                pnH = New Point3d(extents(0).X + ht, extents(0).Y - dblInner, 0.0)

                pnUpper = New Point3d(pnH.X, pnH.Y + 0.05, pnH.Z)
                pnLower = New Point3d(pnH.X, pnH.Y - 0.05, pnH.Z)


            Else

                dblOuter = ht + 0.5
                dblInner = ((extents(0).Y - extents(2).Y) / 2)
                pnH = New Point3d(extents(0).X + ht, extents(0).Y - dblInner, 0.0)

                pnUpper = New Point3d(pnH.X, pnH.Y + 0.5, pnH.Z)
                pnLower = New Point3d(pnH.X, pnH.Y - 0.5, pnH.Z)
            End If

            'center
            wd.SubEntityTraits.FillType = FillType.FillAlways


            ' The upper shape runs along an arc from pnH1 to pnH2 (bulge 1, a half circle of
            ' radius dblOuter), down to the tip pn3 0.4 below, then back along a half circle of
            ' radius ht from pnH4 to pnH3 (bulge -1).
            Dim pnH1 As Point3d = New Point3d(pnUpper.X + dblOuter, pnUpper.Y, pnUpper.Z)
            Dim pnH2 As Point3d = New Point3d(pnUpper.X - dblOuter, pnUpper.Y, pnUpper.Z)
            Dim pn1 As Point3d = New Point3d((pnH1.X + pnH2.X) / 2, pnH1.Y + (dblOuter / 2), pnH1.Z)
            Dim pnH3 As Point3d = New Point3d(pnUpper.X + ht, pnUpper.Y, pnUpper.Z)
            Dim pnH4 As Point3d = New Point3d(pnUpper.X - ht, pnUpper.Y, pnUpper.Z)
            Dim pn2 As Point3d = New Point3d((pnH3.X + pnH4.X) / 2, pnH3.Y + (ht / 2), pnH3.Z)

            Dim pnH5 As Point3d = New Point3d(pnH2.X - 0.2, pnH2.Y, pnH2.Z)
            Dim pnH6 As Point3d = New Point3d(pnH4.X + 0.2, pnH4.Y, pnH4.Z)
            Dim pn3 As Point3d = New Point3d((pnH2.X + pnH4.X) / 2, pnH4.Y - 0.4, pnH4.Z)

            wd.SubEntityTraits.FillType = FillType.FillAlways
            wd.SubEntityTraits.Color = clrSecondary


            Dim objPolyline2 As New Autodesk.AutoCAD.DatabaseServices.Polyline()
            objPolyline2.AddVertexAt(0, New Point2d(pnH1.X, pnH1.Y), 0, 0, 0)

            objPolyline2.AddVertexAt(1, New Point2d(pnH2.X, pnH2.Y), 0, 0, 0)
            objPolyline2.SetBulgeAt(0, 1)
            objPolyline2.AddVertexAt(2, New Point2d(pnH5.X, pnH5.Y), 0, 0, 0)
            objPolyline2.AddVertexAt(3, New Point2d(pn3.X, pn3.Y), 0, 0, 0)

            objPolyline2.AddVertexAt(4, New Point2d(pnH6.X, pnH6.Y), 0, 0, 0)

            objPolyline2.AddVertexAt(5, New Point2d(pnH4.X, pnH4.Y), 0, 0, 0)


            objPolyline2.AddVertexAt(6, New Point2d(pnH3.X, pnH3.Y), 0, 0, 0)
            objPolyline2.SetBulgeAt(5, -1)
            objPolyline2.Closed = True

            wd.Geometry.Polyline(objPolyline2, 0, 6)


            ' The lower shape mirrors the upper one, with its tip pn4 0.4 above pnLower.
            Dim pnH7 As Point3d = New Point3d(pnLower.X + dblOuter, pnLower.Y, pnLower.Z)
            Dim pnH8 As Point3d = New Point3d(pnLower.X - dblOuter, pnLower.Y, pnLower.Z)

            'center
            Dim pnH9 As Point3d = New Point3d(pnLower.X + ht, pnLower.Y, pnLower.Z)
            Dim pnH10 As Point3d = New Point3d(pnLower.X - ht, pnLower.Y, pnLower.Z)

            Dim pnH11 As Point3d = New Point3d(pnH7.X + 0.2, pnH7.Y, pnH8.Z)
            Dim pnH12 As Point3d = New Point3d(pnH9.X - 0.2, pnH9.Y, pnH9.Z)
            Dim pn4 As Point3d = New Point3d((pnH7.X + pnH9.X) / 2, pnH9.Y + 0.4, pnH9.Z)

            wd.SubEntityTraits.FillType = FillType.FillAlways
            wd.SubEntityTraits.Color = clrSecondary


            Dim objPolyline3 As New Autodesk.AutoCAD.DatabaseServices.Polyline()
            objPolyline3.AddVertexAt(0, New Point2d(pnH8.X, pnH8.Y), 0, 0, 0)

            objPolyline3.AddVertexAt(1, New Point2d(pnH7.X, pnH7.Y), 0, 0, 0)
            objPolyline3.SetBulgeAt(0, 1)
            objPolyline3.AddVertexAt(2, New Point2d(pnH11.X, pnH11.Y), 0, 0, 0)
            objPolyline3.AddVertexAt(3, New Point2d(pn4.X, pn4.Y), 0, 0, 0)
            objPolyline3.AddVertexAt(4, New Point2d(pnH12.X, pnH12.Y), 0, 0, 0)

            objPolyline3.AddVertexAt(5, New Point2d(pnH9.X, pnH9.Y), 0, 0, 0)


            objPolyline3.AddVertexAt(6, New Point2d(pnH10.X, pnH10.Y), 0, 0, 0)
            objPolyline3.SetBulgeAt(5, -1)
            objPolyline3.Closed = True

            wd.Geometry.Polyline(objPolyline3, 0, 6)


            ' Resets the trait colour to the table's colour index before the table's own drawing
            ' follows.
            wd.SubEntityTraits.Color = mHoseListTable.ColorIndex
            Return Nothing

        End Function

        ''' <summary>
        ''' Converts each polyline segment into a 2D curve with a matching HatchEdgeType code, the
        ''' form a hatch boundary loop takes. Coincident, empty and point segments add nothing, so
        ''' the two collections always stay the same length.
        ''' </summary>
        Public Sub GetEdgeInformation(ByVal pline As Autodesk.AutoCAD.DatabaseServices.Polyline, ByRef plCurves As Curve2dCollection, ByRef edgeTypes As IntegerCollection)

            Dim numSegs As Integer = pline.NumberOfVertices
            Dim i As Integer = 0
            While (i <= (numSegs - 1))

                Select Case pline.GetSegmentType(i)
                    Case SegmentType.Arc
                        Dim arcSeg As CircularArc2d = pline.GetArcSegment2dAt(i)

                        plCurves.Add(arcSeg)
                        ' Parsing the enum name back yields the same value as
                        ' HatchEdgeType.CircularArc itself, which is stored as an Integer.
                        edgeTypes.Add(CType([Enum].Parse(GetType(HatchEdgeType), HatchEdgeType.CircularArc.ToString()), Integer))
                        Exit Select
                    Case SegmentType.Line
                        Dim lineSeg As LineSegment2d = pline.GetLineSegment2dAt(i)
                        plCurves.Add(lineSeg)
                        edgeTypes.Add(CType([Enum].Parse(GetType(HatchEdgeType), HatchEdgeType.Line.ToString()), Integer))
                        Exit Select
                    Case SegmentType.Coincident
                        Exit Select
                    Case SegmentType.Empty
                        Exit Select
                    Case SegmentType.Point
                        Exit Select
                End Select
                i = i + 1
            End While

        End Sub

        ''' <summary>
        ''' Draws the marker used by WorldDraw. It draws a filled ACI 1 disc of radius dblOuter in
        ''' the row's first cell, an ACI 2 circle of radius ht inside it, and an ACI 1 diagonal bar
        ''' across both, then resets the colour to the table's. The method returns Nothing.
        ''' </summary>
        Private Function DrawCircle(ByVal wd As WorldDraw, ByVal mHoseListTable As Table, ByVal index As Integer)

            Dim firstCell As Cell = mHoseListTable.Cells(index, 0)

            ' ht is half the text height, or 0 when the cell has none. With text height 0.25 and
            ' oDrawingUnit 1, ht doubles to 0.25 and dblOuter becomes 0.26; otherwise ht is 0.125
            ' and dblOuter is 0.325.
            Dim ht As Double = If(firstCell.TextHeight Is Nothing, Nothing, firstCell.TextHeight / 2)
            Dim extents As Point3dCollection = firstCell.GetExtents
            Const clrPrimary As Short = 1
            Const clrSecondary As Short = 2

            wd.SubEntityTraits.Color = clrPrimary
            Dim dblInner As Double
            Dim dblOuter As Double
            Dim pnH As Point3d

            If ImpliedSelection.oDrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.kImperial Then

                ht *= 2

                dblOuter = ht + 0.01
                ' dblInner is half the gap between the Ys of extents(0) and extents(2). The centre
                ' therefore sits ht to the right of extents(0).X and halfway between those Ys; Ys
                ' of 10 and 9 give a centre Y of 9.5.
                dblInner = ((extents(0).Y - extents(2).Y) / 2)
                pnH = New Point3d(extents(0).X + ht, extents(0).Y - dblInner, 0.0)

            Else

                dblOuter = ht + 0.2
                dblInner = ((extents(0).Y - extents(2).Y) / 2)
                pnH = New Point3d(extents(0).X + ht, extents(0).Y - dblInner, 0.0)

            End If

            wd.SubEntityTraits.FillType = FillType.FillAlways

            ' Both circles use the table's Normal, so the marker lies in the table's plane.
            wd.Geometry.Circle(pnH, dblOuter, mHoseListTable.Normal)

            wd.SubEntityTraits.Color = clrSecondary

            wd.Geometry.Circle(pnH, ht, mHoseListTable.Normal)

            Dim polyPts As New Point3dCollection

            ' PolarPoint measures angles from +Y towards +X. With radius 0.325, 60 degrees gives
            ' about (0.281, 0.163) from the centre, and 240 degrees gives the opposite point
            ' (-0.281, -0.163).
            Dim objPnt As Point3d = PolarPoint(pnH, 60 * (Math.PI / 180), dblOuter)
            Dim objPnt1 As Point3d = PolarPoint(pnH, 240 * (Math.PI / 180), dblOuter)


            Dim objPnt2 As New Point3d
            Dim objPnt3 As New Point3d
            Dim objPnt4 As New Point3d

            ' The bar's other corners are offset by 0.007 when oDrawingUnit is 1, or by 0.1
            ' otherwise, which sets the bar's thickness.
            If ImpliedSelection.oDrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.kImperial Then

                objPnt2 = New Point3d(objPnt.X, objPnt.Y - 0.007, 0)
                objPnt3 = New Point3d(objPnt1.X + 0.007, objPnt1.Y - 0.007, 0)
                objPnt4 = New Point3d(objPnt.X - 0.007, objPnt.Y, 0)

            Else

                objPnt2 = New Point3d(objPnt.X, objPnt.Y - 0.1, 0)
                objPnt3 = New Point3d(objPnt1.X + 0.1, objPnt1.Y - 0.1, 0)
                objPnt4 = New Point3d(objPnt.X - 0.1, objPnt.Y, 0)

            End If

            ' The vertices are ordered as the point left of the top end, the bottom end, the point
            ' right of and below the bottom end, then the point below the top end.
            polyPts.Add(objPnt4)
            polyPts.Add(objPnt1)
            polyPts.Add(objPnt3)
            polyPts.Add(objPnt2)

            wd.SubEntityTraits.Color = clrPrimary
            wd.Geometry.Polygon(polyPts)

            wd.SubEntityTraits.Color = mHoseListTable.ColorIndex
            Return Nothing

        End Function

        ''' <summary>
        ''' Returns the point at distance radius from center along angle, taking X from the sine and
        ''' Y from the cosine. Z is forced to 0, so center.Z is not carried over.
        ''' </summary>
        Private Function PolarPoint(ByVal center As Point3d, ByVal angle As Double, ByVal radius As Double) As Point3d
            Return New Point3d(center.X + (radius * (Math.Sin(angle))), center.Y + (radius * (Math.Cos(angle))), 0.0)
        End Function

#Region " XDataString - Long String to XData over multiple Entries & vice versa "

        ''' <summary>Long String to XData.</summary>
        ''' <remarks>127 Bytes are stored per Entry</remarks>
        Friend Shared Function GetBufferFromString(ByVal Str As String, ByVal AppName As String) As ResultBuffer
            ' Create a Resultbuffer for Return
            Dim result As New ResultBuffer()
            ' 1001 is the DXF group code for the registered application name, which leads the
            ' list; each chunk of the string then goes into a 1004 binary entry.
            result.Add(New TypedValue(1001, AppName))
            ' Track the bytes of the string
            ' We store Unicode, so we need to split this into
            ' 127-byte chunks (The 128-Byte is for the newBytes-Length)
            Dim utf8 As New System.Text.UTF8Encoding
            Dim newBytes(126) As Byte
            Dim idx As Integer = 0
            Dim bytes As Byte() = utf8.GetBytes(Str)
            ' (bytes.Length - 1) / 127 is floating division rounded by CInt, so the loop may run
            ' one pass more than there are chunks; the idx checks make that extra pass do nothing.
            ' For 200 bytes, 199/127 is about 1.57, rounded to 2, giving three passes that write
            ' 127 and 73 bytes. An empty string gives only the app name.
            For i As Integer = 0 To CInt((bytes.Length - 1) / 127)
                ' Full 127-byte chunks are copied while more than 127 bytes remain. The last
                ' chunk, of 1 to 127 bytes, gets an array sized to fit, so a 127-byte string
                ' yields a single chunk from the second branch.
                If idx < bytes.Length - 127 Then
                    Array.Copy(bytes, idx, newBytes, 0, 127)
                    result.Add(New TypedValue(DxfCode.ExtendedDataBinaryChunk, newBytes))
                    idx += 127
                Else
                    If idx < bytes.Length Then
                        Dim bytesLeft As Integer = bytes.Length - idx
                        ReDim newBytes(bytesLeft - 1)
                        Array.Copy(bytes, idx, newBytes, 0, bytesLeft)
                        result.Add(New TypedValue(DxfCode.ExtendedDataBinaryChunk, newBytes))
                        ' Moving idx past the end stops any further pass from adding a chunk.
                        idx += 127
                    End If
                End If
            Next
            Return result
        End Function

        ''' <summary>Single XData-ByteArrays to long String.</summary>
        ''' <remarks>Ordinary and F#$&ç/% Unicode code-page UTF-8 can be saved.</remarks>
        Public Function GetStrFromBuffer(ByVal myResBuffer As ResultBuffer) As String
            ' Joins the 1004 entries in buffer order and decodes the joined bytes as UTF-8,
            ' ignoring all other entries. A null buffer, or one without 1004 entries, gives an
            ' empty string.
            If myResBuffer Is Nothing Then Return String.Empty
            ' Track the number of entries read, as these have
            ' to be read in sequence.
            Dim ctr As Integer = 1
            Dim strNew As String = String.Empty
            Dim nextBytes() As Byte
            Dim Bytes() As Byte
            Dim insertAt As Integer
            Dim newLength As Integer

            For Each rb As TypedValue In myResBuffer
                Try
                    If rb.TypeCode = 1004 Then
                        nextBytes = CType(rb.Value, Byte())
                        ' ctr only tells the first chunk apart: the first chunk starts the array
                        ' at index 0, and later chunks are appended at its current length.
                        If ctr = 1 Then
                            insertAt = 0
                            ' We're on to the first 1004 chunk: it can be directly assigned
                            ctr = 2
                        Else
                            ' Subsequent chunk: Add it to the return array:
                            insertAt = Bytes.Length
                            ctr += 1
                        End If
                        newLength = insertAt + nextBytes.Length - 1
                        ' ReDim Preserve grows Bytes to hold the new chunk, creating the array on
                        ' the first pass; chunks of 127 and then 73 bytes fill indices 0 to 199.
                        ReDim Preserve Bytes(newLength)
                        nextBytes.CopyTo(Bytes, insertAt)
                    End If
                Catch ex As Autodesk.AutoCAD.Runtime.Exception

                End Try

            Next

            If Not IsNothing(Bytes) Then
                ' Decoding only after joining matters because a multi-byte character may be split
                ' across two chunks.
                strNew = ByteArrayToStr(Bytes)
            End If
            Return strNew
        End Function

        ''' <summary>ByteArray To long String.</summary>
        ''' <remarks>Ordinary and F#$&ç/% Unicode code-page UTF-8 can be saved.</remarks>
        Public Function ByteArrayToStr(ByVal dBytes As Byte()) As String
            ' A UTF8Encoding created with the default constructor replaces invalid byte sequences
            ' instead of throwing, so damaged data still yields a string.
            Dim utf8 As New System.Text.UTF8Encoding
            Dim hStr As String = utf8.GetString(dBytes)
            Return hStr
        End Function

#End Region

    End Class

End Class
