Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports System.IO
Imports Autodesk.AutoCAD.Windows
Imports VestLocalization
Imports AcadApp = Autodesk.AutoCAD.ApplicationServices.Core.Application

''' <summary>
''' Form that collects an application and a component type and then, on OK, copies the current
''' selection into a new drawing. It normalises that drawing, saves it under a GUID name with a
''' preview image and registers it, and can also replace the selection with a reference to it. Run
''' state lives in fields: the selection ids, solenoid texts harvested from a single selected
''' symbol, four port dictionaries used only while GetInsertionPoint runs, and the names of the
''' files being built. GetInstance hands out one instance until FormClosed clears it, so every new
''' form starts with empty dictionaries.
''' </summary>
Public Class AddSubSystem
    ''' <summary>
    ''' Raised at the end of FormClosed with SelectSymbolInLV and SelectedDrawing. These tell a
    ''' listener whether OK ran the command and which GUID drawing name was written to the library
    ''' database. SelectedDrawing stays empty when no record was added.
    ''' </summary>
    Public Event FromClose(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs, ByVal SelectinLV As Boolean, ByVal SelectedDrawing As String)
    ''' <summary>
    ''' ResManager supplies every user-visible string: the localized control captions at load time,
    ''' and also the None and AllComponentTypes strings that the combo logic compares against, so
    ''' those comparisons follow the active language.
    ''' </summary>
    Private resManager As New ResManager
    Private oActiveDocument As Document
    Private oDocsManager As DocumentCollection
    ''' <summary>
    ''' Kept equal to ComboCompType.Text by both combo handlers. AddSymbolDragDrop refuses to build
    ''' anything while it equals the AllComponentTypes resource string. Otherwise it is stored in
    ''' the new database record and handed to the symbol inserter, and cmdOk_Click copies it back to
    ''' ManageSubSystem.ComponentType.
    ''' </summary>
    Dim ComponentType As String = String.Empty
    ''' <summary>
    ''' Created in Load for the active document and recreated on demand in UpdateHandlesInSelfXdata.
    ''' It supplies IsValidSymbol, IsHyDrawConnector, IsEnvelope and the balloon helpers for the
    ''' drawing the user selected from; AddSymbolDragDrop builds a separate one for the new drawing.
    ''' </summary>
    Dim oSymbolProperty As ObvaRia.SymbolProperty
    Dim ExistingCompType As String = String.Empty
    ''' <summary>
    ''' Ids returned by the last selection prompt. AddSymbolDragDrop fills it and sets it to Nothing
    ''' on its way out. UpdateHandlesInSelfXdata, GetInsertionPoint, CheckDuplicateSolenoidID and
    ''' CheckPortPositionForExplodedBlock read it, so those methods only see a selection while that
    ''' command is running.
    ''' </summary>
    Dim SelectedEntities() As Autodesk.AutoCAD.DatabaseServices.ObjectId
    ''' <summary>
    ''' Maps a key such as Solenoid1ID or Solenoid1Function to the text to show.
    ''' ReadSolenoidIDForComponent fills it together with SolAlignmentDictionary, under the same
    ''' keys, and SolPositionDictionary, keyed by the id text or the function key. AddSymbolDragDrop
    ''' later reads keys, values and positions back by index, so all three must receive their
    ''' entries in the same order with nothing removed in between.
    ''' </summary>
    Private SolDictionary As New Dictionary(Of String, String)
    Private SolAlignmentDictionary As New Dictionary(Of String, String)
    Private SolPositionDictionary As New Dictionary(Of String, Point3d)
    ''' <summary>
    ''' Extents of the new drawing's model space, index 0 for X and 1 for Y. GetBoundingBox
    ''' overwrites them and the ItemID placement reads them straight afterwards, so they hold
    ''' meaningful values only after that call.
    ''' </summary>
    Dim minBoundryExt(1) As Double
    Dim maxBoundryExt(1) As Double
    ''' <summary>
    ''' Port insertion point mapped to the port name text. These are filled by
    ''' CheckPortPositionForBlockReference or CheckPortPositionForExplodedBlock and read by
    ''' GetInsertionPoint to choose the base point, which replaces all four with empty dictionaries
    ''' before it returns. Because the point is the key, two ports at the same position make Add
    ''' throw ArgumentException.
    ''' </summary>
    Dim TopPortsDictionary As New System.Collections.Generic.Dictionary(Of Point3d, String)
    Dim BottomPortsDictionary As New System.Collections.Generic.Dictionary(Of Point3d, String)
    Dim LeftPortsDictionary As New System.Collections.Generic.Dictionary(Of Point3d, String)
    Dim RightPortsDictionary As New Dictionary(Of Point3d, String)
    ''' <summary>
    ''' Set True by cmdOk_Click after the command has run and False by cmdCancel_Click. A close
    ''' through the window frame leaves whatever value it had, initially False.
    ''' </summary>
    Dim SelectSymbolInLV As Boolean = False
    ''' <summary>
    ''' Receives strDwgName only after the new symbol's database record has been added, and goes out
    ''' with the FromClose event.
    ''' </summary>
    Dim SelectedDrawing As String = ""
    ''' <summary>
    ''' Concatenation of the ITEM# texts gathered by CheckDuplicateSolenoidID, emptied at the start
    ''' of every call of that method.
    ''' </summary>
    Dim ItemIDList As String = String.Empty
    ''' <summary>
    ''' Lowest X at index 0 and lowest Y at index 1 over the visible entities of the original
    ''' selection, worked out by GetBasePoint. InsertSymbolInDrawing moves the new reference so its
    ''' lower-left corner lands here, so the symbol takes the place of what it replaces.
    ''' </summary>
    Dim ConvertToSymbolBasePoint(1) As Double
    ''' <summary>
    ''' Upper-case GUID made once per run of AddSymbolDragDrop. The same text names the .dwg and the
    ''' .gif, goes into the ManageLibrary xrecord and the database record, and is handed to the
    ''' inserter; that shared name is what ties those pieces together.
    ''' </summary>
    Dim strDwgName As String = String.Empty
    ''' <summary>
    ''' Folder of the saved .dwg, with a trailing backslash. InsertSymbolInDrawing hands folder and
    ''' file name to the inserter separately, and strSaveDwgName is built from it by plain
    ''' concatenation.
    ''' </summary>
    Dim DwgFilepath As String = String.Empty
    ''' <summary>
    ''' Per-library data path built in AddSymbolDragDrop from the library's DataBaseName. Both
    ''' SymbolLibraryData objects are constructed from it, so it must be set before either is
    ''' created.
    ''' </summary>
    Dim strDataPath As String = String.Empty

#Region "Form Single Instance"

    ''// To keep only one instance of form running in AutoCAD
    Friend Shared myInstance As AddSubSystem

    ''' <summary>
    ''' Clearing myInstance is what makes the next GetInstance build a fresh form. The shared edit
    ''' flag is reset before the event is raised, so listeners already see the form as finished.
    ''' </summary>
    Private Sub AddSymbol_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ''// To keep only one instance of form running in AutoCAD
        myInstance = Nothing
        ManageSubSystem.IsOpenForEdit = False

        RaiseEvent FromClose(sender, e, SelectSymbolInLV, SelectedDrawing)
    End Sub

    ''// To keep only one instance of form running in AutoCAD
    Friend Shared Function GetInstance() As AddSubSystem
        ' Creates the single form on first use. While an instance is alive, later calls return it
        ' unchanged, field state included.
        If myInstance Is Nothing Then
            myInstance = New AddSubSystem()
        End If
        Return myInstance
    End Function

#End Region

    ''' <summary>
    ''' Fill the application types and restore the user settings
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub AddSymbol_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Captures the document that is active when the form loads. AddSymbolDragDrop re-reads
        ' MdiActiveDocument at the start of each run, so a switch of drawings between load and OK
        ' is picked up there.
        oActiveDocument = AcadApp.DocumentManager.MdiActiveDocument
        oDocsManager = AcadApp.DocumentManager

        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)

        Dim oGenData As New TalvaBex.HyDrawGenData
        ' Column 0 of each row is taken as the application name shown in the symbol type combo.
        Dim dtApplications As DataTable = oGenData.GetApplications

        oGenData.Dispose()
        oGenData = Nothing

        ComboSymbolType.Items.Clear()
        For AppCount As Integer = 0 To dtApplications.Rows.Count - 1
            ComboSymbolType.Items.Add(dtApplications.Rows(AppCount).Item(0))
        Next
        ' Selecting the first entry fires ComboSymbolType_SelectedIndexChanged, which fills the
        ' component type list before the form appears. With no application rows, this assignment
        ' throws ArgumentOutOfRangeException and the rest of Load is skipped.
        ComboSymbolType.SelectedIndex = 0

        ''// Keep the Select All state as per the user settings
        chkSelectAll.Checked = My.Settings.SelectAll
        ' Together with Select All above, the check boxes come back from user settings that
        ' AddSymbolDragDrop saves each time it runs, so the dialog reopens with the last choices.
        ChkConvert.Checked = My.Settings.ConvertToSubsystem
        ChkInsertionPoint.Checked = My.Settings.InsertionPoint


        Me.Visible = True

        ' Built after the combos are filled and bound to the document captured above;
        ' UpdateHandlesInSelfXdata recreates it if it is still Nothing.
        oSymbolProperty = New ObvaRia.SymbolProperty(oActiveDocument)

        ''// set focus to cad window
        Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView()

    End Sub

    ''' <summary>
    '''Set Parent handles in the xdata of child symbol.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateHandlesInSelfXdata()

        ' Marks child components in the source drawing before the copy is made, so the xdata
        ' written here travels into the new drawing through Wblock. Each selected id is tested as
        ' a valid symbol and, failing that, as a connector. Either kind is opened for read and
        ' upgraded only around AddXDataToChildComponent. AddSymbolDragDrop calls this only after a
        ' successful selection, which guarantees that SelectedEntities is set.
        If oSymbolProperty Is Nothing Then
            oSymbolProperty = New ObvaRia.SymbolProperty(oActiveDocument)
        End If
        ''// Lock the current document and start transaction
        Using objDocLock As DocumentLock = oActiveDocument.LockDocument()
            ' The lock is taken because the work starts from a form event rather than a command.
            ' One transaction covers all ids, so a single failure throws away every change.
            Using LocTrans As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction()
                Try
                    ''//Loop through array of entity object Id
                    For indexCount As Integer = 0 To SelectedEntities.Length - 1

                        ' Anything that is neither a valid symbol nor a connector, such as a plain
                        ' line or text, is opened but left untouched.
                        If oSymbolProperty.IsValidSymbol(SelectedEntities(indexCount)) Then

                            Dim objEnt As Entity = LocTrans.GetObject(SelectedEntities(indexCount), OpenMode.ForRead)
                            objEnt.UpgradeOpen()
                            oSymbolProperty.AddXDataToChildComponent(objEnt)
                            objEnt.DowngradeOpen()

                        Else
                            Dim objConnectorEnt As Entity = LocTrans.GetObject(SelectedEntities(indexCount), OpenMode.ForRead)
                            If oSymbolProperty.IsHyDrawConnector(objConnectorEnt) Then
                                objConnectorEnt.UpgradeOpen()
                                oSymbolProperty.AddXDataToChildComponent(objConnectorEnt)
                                objConnectorEnt.DowngradeOpen()

                            End If
                        End If
                    Next
                    LocTrans.Commit()

                Catch exc As Exception
                    ' An exception from any id lands here. The abort undoes the xdata already
                    ' written to earlier ids, and the method returns without telling its caller.
                    LocTrans.Abort()
                End Try
            End Using
        End Using

    End Sub

    ''' <summary>
    ''' Change Event of Combo Symbol Type when the user is selecting Different Symbol in the Combo
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ComboSymbolType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboSymbolType.SelectedIndexChanged

        ' Reloads the component types whenever the application changes. The application name is
        ' turned into an id and that id's component types are read. The list is then rebuilt with
        ' the None entry first, followed by column 1 of each row.
        Dim oCompData As New TalvaBex.ComponentData
        Dim dtComponentData As DataTable
        ComboCompType.Items.Clear()
        Dim oGenData As New TalvaBex.HyDrawGenData
        Dim iAppId As Integer

        iAppId = oGenData.GetApplicationID(ComboSymbolType.SelectedItem.ToString)

        oGenData.Dispose()
        oGenData = Nothing
        dtComponentData = oCompData.GetComponentTypes(iAppId, True)

        oCompData.Dispose()
        oCompData = Nothing

        ComboCompType.Items.Add(resManager.GetString("None"))
        For counter As Integer = 0 To dtComponentData.Rows.Count - 1
            ComboCompType.Items.Add(dtComponentData.Rows(counter).Item(1))
        Next counter

        ' Restores the type chosen in the manager. When that type is the AllComponentTypes string,
        ' the None entry is chosen instead, because AddSymbolDragDrop rejects that string. Setting
        ' Text raises TextChanged, whose handler copies the value into ComponentType.
        If ManageSubSystem.ComponentType.Trim = resManager.GetString("AllComponentTypes") Then
            ComboCompType.Text = resManager.GetString("None")
        Else
            ComboCompType.Text = ManageSubSystem.ComponentType
        End If
    End Sub

    ''' <summary>
    ''' Read the Blockref from the outer entity and add its Solenoid ID in dictionary and 
    ''' also calculate its alignment according to the dimension of block
    ''' </summary>
    ''' <param name="acTrans"></param>
    ''' <param name="blkRef"></param>
    ''' <remarks></remarks>
    Private Sub ReadSolenoidIDForComponent(ByVal acTrans As Transaction, ByVal blkRef As BlockReference)
        ' Harvests the solenoid and function attributes of one symbol so they can be recreated as
        ' free text after the symbol is exploded. Tags containing SOLENOID but not FUNCTION become
        ' Solenoid1ID, Solenoid2ID and so on, while FUNCTION tags use a separate counter. Take IDs
        ' Y1 and Y2 and two function attributes, the first empty. They produce Solenoid1ID for Y1,
        ' Solenoid2ID for Y2, Solenoid1Function for <Solenoid1Function>, and Solenoid2Function for
        ' the second text.
        Dim SolenoidIDText As String = String.Empty
        Dim SolenoidIDCount As Integer = 0
        Dim SolenoidFunctionCount As Integer = 0
        Dim Alignment_Horizontal, Alignment_Vertical As String

        Dim oAttColl As Autodesk.AutoCAD.DatabaseServices.AttributeCollection = blkRef.AttributeCollection

        For Each oAttributeId As Autodesk.AutoCAD.DatabaseServices.ObjectId In oAttColl
            Dim oAttRef As Autodesk.AutoCAD.DatabaseServices.AttributeReference

            ' Both defaults are reset for every attribute, and GetTextAlignmentPosition overwrites
            ' them before they are stored.
            Alignment_Horizontal = "LEFT"
            Alignment_Vertical = "BOTTOM"

            oAttRef = acTrans.GetObject(oAttributeId, OpenMode.ForRead)

            If oAttRef.Tag.ToUpper.Contains("SOLENOID") And Not oAttRef.Tag.ToUpper.Contains("FUNCTION") Then
                SolenoidIDText = oAttRef.TextString
                SolenoidIDCount += 1
                ' The position dictionary is keyed by the displayed text. Two solenoid attributes
                ' with the same text therefore make Add throw ArgumentException, which ends up in
                ' the caller's transaction handler.
                SolDictionary.Add("Solenoid" & SolenoidIDCount & "ID", oAttRef.TextString)
                SolPositionDictionary.Add(oAttRef.TextString, oAttRef.Position)

                GetTextAlignmentPosition(acTrans, blkRef, oAttRef, Alignment_Vertical, Alignment_Horizontal, SolenoidIDText)
                SolAlignmentDictionary.Add("Solenoid" & SolenoidIDCount & "ID", Alignment_Horizontal & "|" & Alignment_Vertical)

            ElseIf oAttRef.Tag.ToUpper.Contains("FUNCTION") Then
                ' The key and the placeholder for an empty value both use the counter plus one, so
                ' function keys start at Solenoid1Function, as the ids do.
                Dim strSolFunction As String = "Solenoid" & SolenoidFunctionCount + 1 & "Function"
                ' An empty function value is replaced by a placeholder in angle brackets. The
                ' recreated text then has something to display and its own entry in the position
                ' dictionary.
                If oAttRef.TextString Is Nothing Or oAttRef.TextString = String.Empty Then
                    SolenoidIDText = "<Solenoid" & SolenoidFunctionCount + 1 & "Function>"
                Else
                    SolenoidIDText = oAttRef.TextString
                End If

                SolenoidFunctionCount += 1

                SolDictionary.Add(strSolFunction, SolenoidIDText)

                SolPositionDictionary.Add(strSolFunction, oAttRef.Position)

                GetTextAlignmentPosition(acTrans, blkRef, oAttRef, Alignment_Vertical, Alignment_Horizontal, SolenoidIDText)
                SolAlignmentDictionary.Add(strSolFunction, Alignment_Horizontal & "|" & Alignment_Vertical)

            End If
        Next
    End Sub

    ''' <summary>
    ''' Get the TextAlignment Position of the attributes from outer entity
    ''' </summary>
    ''' <param name="acTrans"></param>
    ''' <param name="ParentShape"></param>
    ''' <param name="SolShape"></param>
    ''' <param name="Vertical"></param>
    ''' <param name="Horizontal"></param>
    ''' <param name="IDText"></param>
    ''' <remarks></remarks>
    Private Sub GetTextAlignmentPosition(ByVal acTrans As Transaction, ByVal ParentShape As BlockReference,
                                         ByVal SolShape As DBText, ByRef Vertical As String,
                                         ByRef Horizontal As String, ByVal IDText As String)

        ' Decides on which side of the parent symbol a text sits by comparing the midpoint of the
        ' text's extents with the midpoint of the block's extents. Block extents (0,0)-(40,20)
        ' give a midpoint of (20,10), so a text centred at (30,5) comes out RIGHT and BOTTOM. Ties
        ' go to LEFT and BOTTOM because both tests use less-or-equal.
        Dim dMidPointXForPage As Double
        Dim dMidPointYForPage As Double
        Dim dMidPointX As Double
        Dim dMidPointY As Double
        dMidPointXForPage = (ParentShape.GeometricExtents.MaxPoint.X + ParentShape.GeometricExtents.MinPoint.X) / 2
        dMidPointYForPage = (ParentShape.GeometricExtents.MaxPoint.Y + ParentShape.GeometricExtents.MinPoint.Y) / 2
        ' An empty attribute has no useful extents, so IDText is written in temporarily, measured
        ' and cleared again. The text must have been opened through a transaction, because
        ' UpgradeOpen and DowngradeOpen surround the change.
        If SolShape.TextString Is Nothing Or SolShape.TextString = String.Empty Then

            SolShape.UpgradeOpen()
            SolShape.TextString = IDText
            ''//middle point of the Text. 
            dMidPointX = (SolShape.GeometricExtents.MaxPoint.X + SolShape.GeometricExtents.MinPoint.X) / 2
            dMidPointY = (SolShape.GeometricExtents.MaxPoint.Y + SolShape.GeometricExtents.MinPoint.Y) / 2

            SolShape.TextString = String.Empty
            SolShape.DowngradeOpen()
        Else
            ''//middle point of the Text. 
            dMidPointX = (SolShape.GeometricExtents.MaxPoint.X + SolShape.GeometricExtents.MinPoint.X) / 2
            dMidPointY = (SolShape.GeometricExtents.MaxPoint.Y + SolShape.GeometricExtents.MinPoint.Y) / 2

        End If
        If (dMidPointX <= dMidPointXForPage) Then
            Horizontal = "LEFT"
        Else
            Horizontal = "RIGHT"
        End If
        If (dMidPointY <= dMidPointYForPage) Then
            Vertical = "BOTTOM"
        Else
            Vertical = "TOP"
        End If
    End Sub

    ''' <summary>
    ''' Add the ID of outer figure if not exists else update it 
    ''' </summary>
    ''' <param name="acTempDoc"></param>
    ''' <param name="oTag"></param>
    ''' <param name="Propvalue"></param>
    ''' <param name="show"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function AddOrUpdateSolenoidID(ByVal acTempDoc As Document, ByVal oTag As String, ByVal Propvalue As String, ByVal show As Boolean, ByVal alignment As String, ByVal oExistingPosition As Point3d) As Object

        ' Despite its name, always adds a new text rather than looking for an existing one. The
        ' text is 2.5 high, uses colour index 2, sits at the given position and carries xdata
        ' registered under oTag, a key such as Solenoid1ID. IsSolenoidTextEntity later recognises
        ' these texts by that application name, and SaveImage erases them before the preview is
        ' captured. The return value is Nothing on every path.
        Dim oDBText As Entity = Nothing
        Dim iTEXTHEIGHT As Double = 2.5

        Try
            Dim IDFound As Boolean = False
            ''//Lock the document and start transaction
            Using DocLock As DocumentLock = acTempDoc.LockDocument
                ' AddSymbolDragDrop still has its own transaction open on the same database when
                ' this runs. This transaction is therefore nested, and its changes last only if
                ' that outer transaction commits.
                Using acTrans As Transaction = acTempDoc.Database.TransactionManager.StartTransaction()
                    Try
                        Dim found As Boolean = False
                        Dim acBlkTbl As BlockTable
                        Dim acBlkTblRec As BlockTableRecord
                        Dim acBlkTblRecEnum As BlockTableRecordEnumerator
                        Dim oTextString As DBText = Nothing

                        ''// Open the Block table for read
                        acBlkTbl = acTrans.GetObject(acTempDoc.Database.BlockTableId, OpenMode.ForRead)

                        ''//Open the Block table record ModelSpace
                        acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                        acBlkTblRecEnum = acBlkTblRec.GetEnumerator
                        oTextString = New DBText
                        oTextString.SetDatabaseDefaults()
                        oTextString.Height = iTEXTHEIGHT
                        oTextString.Rotation = 0
                        oTextString.TextString = Propvalue
                        oTextString.ColorIndex = 2
                        oTextString.Position = oExistingPosition
                        Dim objXData As Autodesk.AutoCAD.DatabaseServices.ResultBuffer
                        objXData = New Autodesk.AutoCAD.DatabaseServices.ResultBuffer
                        ' Xdata layout: the application name under group 1001, which must come
                        ' before any other data; two fixed strings under 1000; and the show flag
                        ' under 1071 as a 32-bit integer.
                        objXData.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1001, oTag))
                        objXData.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1000, "a"))
                        objXData.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1000, "b"))
                        objXData.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1071, show))

                        ''// Open the  RegAppTable for write
                        Dim objRegAppTable As Autodesk.AutoCAD.DatabaseServices.RegAppTable
                        objRegAppTable = acTempDoc.Database.RegAppTableId.GetObject(OpenMode.ForWrite)
                        ' Xdata under an application name missing from the RegApp table is
                        ' rejected, so the name is registered first. A later text with the same
                        ' key reuses the existing record.
                        If objRegAppTable.Has(oTag) = False Then
                            ''// Create a new registered application table record
                            Dim objRegAppTableRecord As Autodesk.AutoCAD.DatabaseServices.RegAppTableRecord = New Autodesk.AutoCAD.DatabaseServices.RegAppTableRecord
                            objRegAppTableRecord.Name = oTag
                            objRegAppTable.Add(objRegAppTableRecord)
                            acTrans.AddNewlyCreatedDBObject(objRegAppTableRecord, True)

                        End If

                        ''// Downgrade the Open
                        objRegAppTable.DowngradeOpen()

                        ''// Release the memory
                        objRegAppTable.Dispose()

                        ''//Set the xdata for the Text 
                        oTextString.XData = objXData

                        ''// Add the new object to Model Space and the transaction
                        acBlkTblRec.AppendEntity(oTextString)
                        ' The text is appended to model space and registered with the transaction,
                        ' so model space owns it once the transaction ends.
                        acTrans.AddNewlyCreatedDBObject(oTextString, True)

                        ''// Downgrade the object
                        acBlkTblRec.DowngradeOpen()
                        acBlkTblRec.Dispose()

                        ''// Commit transaction
                        acTrans.Commit()

                    Catch ex As Exception
                        ''// Abort the transaction
                        acTrans.Abort()
                    Finally
                        ' Runs after either the commit or the abort. Exceptions from outside the
                        ' inner block are swallowed by the empty outer catch, so a failure here
                        ' only shows up as a missing text.
                        acTempDoc.Editor.UpdateScreen()
                    End Try
                End Using
            End Using
        Catch ex As System.Exception

        End Try
        Return oDBText
    End Function

    ''' <summary>
    ''' Delete the display Text of Solenoid Or function from the inner attached entity
    ''' </summary>
    ''' <param name="acTrans"></param>
    ''' <param name="BlkRef"></param>
    ''' <remarks></remarks>
    Private Sub DeleteDisplayText(ByVal acTrans As Transaction, ByRef BlkRef As BlockReference)
        ' Erases every attribute definition from the symbol's block definition, after
        ' ReadSolenoidIDForComponent has copied their values and positions. The definition is
        ' shared, so every other reference to it in the same database loses those definitions too;
        ' AddSymbolDragDrop runs this only on the new drawing's copy. Each entity is opened for
        ' write, even when it is not erased.
        Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(BlkRef.BlockTableRecord, OpenMode.ForWrite)
        Dim acBlkTblRecEnum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator
        While acBlkTblRecEnum.MoveNext
            Dim Ent As DBObject = acTrans.GetObject(acBlkTblRecEnum.Current, OpenMode.ForWrite)

            ''//If it is ATTDEF then Erase it
            If TypeOf Ent Is AttributeDefinition Then
                Ent.Erase()
            End If
        End While
        acBlkTblRec.DowngradeOpen()
        acBlkTblRec.Dispose()
    End Sub



    ''' <summary>
    ''' Check for duplicate Solenoid ID
    ''' </summary>
    ''' <param name="ValidSymbolCount"></param>
    ''' <param name="SymProp"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CheckDuplicateSolenoidID(ByVal ValidSymbolCount As Integer, ByVal SymProp As ObvaRia.SymbolProperty) As Boolean

        ''// Empty the Existing ItemID list
        ItemIDList = String.Empty
        ' Returns True when a solenoid ID would occur twice. The first pass adds the text of every
        ' selected DBText whose xdata mentions SOLENOID to SolenoidExistingID, and a repeated text
        ' makes Add throw, which is turned into True. The second pass runs only when there is at
        ' least one valid symbol. It walks the nested block references inside each valid subsystem
        ' and checks their solenoid attributes against the same dictionary.
        Dim IsSolIDExist As Boolean = False
        Using acTrans As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction()

            Dim SolenoidExistingID As New Dictionary(Of String, String)

            Try
                ''// Collect all the solenoid IDs from all symbol on drawing
                ''// This collection is required for solenoid duplicate ID check
                Dim objBlockRecord As BlockTableRecord
                For iCount As Integer = 0 To SelectedEntities.Length - 1
                    Dim objEntity As Entity = acTrans.GetObject(SelectedEntities(iCount), OpenMode.ForRead)

                    If TypeOf objEntity Is DBText Then
                        Dim objText As DBText = CType(objEntity, DBText)

                        Try

                            ''//Get the Xdata from elements
                            Dim objXData As Autodesk.AutoCAD.DatabaseServices.ResultBuffer = objText.XData
                            If Not objXData Is Nothing Then
                                Dim resultBufferEnum As Autodesk.AutoCAD.DatabaseServices.ResultBufferEnumerator = objXData.GetEnumerator()


                                While (resultBufferEnum.MoveNext())
                                    ' Any value in the xdata can match, including the application
                                    ' name itself, and the comparison ignores case.
                                    If resultBufferEnum.Current.Value.ToString.ToUpper.Contains("SOLENOID") Then

                                        SolenoidExistingID.Add(objText.TextString, objText.TextString)
                                        Exit While
                                    End If
                                End While
                            End If
                        Catch ex As Exception
                            ' This catch covers both a failed xdata read and a duplicate Add;
                            ' either one ends the first pass with True.
                            IsSolIDExist = True
                            Exit For
                        End Try

                    End If
                Next
                If ValidSymbolCount <> 0 And IsSolIDExist = False Then

                    ''//To check the Duplicate Solenoid ID
                    For iCount As Integer = 0 To SelectedEntities.Length - 1
                        Dim objEntity As Entity = acTrans.GetObject(SelectedEntities(iCount), OpenMode.ForRead)
                        If TypeOf objEntity Is BlockReference Then

                            Dim objBlockRef As BlockReference = CType(objEntity, BlockReference)

                            If SymProp.IsValidSubSystem(objEntity) Then


                                ''// Get the Block Table Record of selected Entity Blockreference
                                objBlockRecord = acTrans.GetObject(objBlockRef.BlockTableRecord, OpenMode.ForRead)


                                ''// Enumerator 
                                Dim acBlkTblRecEnum As BlockTableRecordEnumerator

                                ''// Iterate all the entity in the Block Table Record
                                acBlkTblRecEnum = objBlockRecord.GetEnumerator

                                While acBlkTblRecEnum.MoveNext
                                    ''// Open each entity in read mode and store the objectid collection
                                    Dim objBlockEntity As Entity = acTrans.GetObject(acBlkTblRecEnum.Current, OpenMode.ForRead)

                                    If TypeOf objBlockEntity Is BlockReference Then
                                        Dim objInnerBlockRef As BlockReference = CType(objBlockEntity, BlockReference)
                                        For Each InnerAttref As ObjectId In objInnerBlockRef.AttributeCollection

                                            Dim objTag As AttributeReference = acTrans.GetObject(InnerAttref, OpenMode.ForRead)

                                            ''// Collect the Item ID from the first symbol in drawing. This will be 
                                            ''// availabe in the inner block.
                                            If objTag.Tag.ToUpper = "ITEM#" Then
                                                ' ITEM# texts are appended without a separator, and
                                                ' a text is skipped when it already appears anywhere
                                                ' inside the accumulated string.
                                                If Not (ItemIDList.Contains(CType(objTag, DBText).TextString)) Then
                                                    ItemIDList += CType(objTag, DBText).TextString

                                                End If
                                            End If


                                            If objTag.Tag.ToUpper.Contains("SOLENOID") And Not objTag.Tag.ToUpper.Contains("FUNCTION") Then


                                                ' A second occurrence of an ID sets the result to
                                                ' True but does not stop the scan, so ItemIDList
                                                ' still collects every ITEM# text.
                                                If Not SolenoidExistingID.ContainsKey(CType(objTag, DBText).TextString) Then
                                                    SolenoidExistingID.Add(CType(objTag, DBText).TextString, objTag.Tag)

                                                Else
                                                    IsSolIDExist = True

                                                End If

                                            End If
                                        Next
                                    End If
                                End While
                            End If
                        End If
                    Next
                End If
                acTrans.Commit()
            Catch ex As Exception
                acTrans.Abort()
            End Try
        End Using

        Return IsSolIDExist
    End Function

    ''' <summary>
    ''' Reads the Extensions Dictionary of the drawing and Adds the Extension Data Object named ManageLibrary
    ''' if not present otherwise updates it with newer data.
    ''' </summary>
    ''' <param name="odoc"></param>
    ''' <remarks></remarks>
    Private Sub AddExtensionData(ByVal odoc As Document)
        ' Records the new drawing's GUID name, followed by the string Components under group 1002,
        ' in an xrecord named ManageLibrary. The xrecord sits in the extension dictionary of the
        ' named objects dictionary. Must run after strDwgName has been assigned. An existing
        ' xrecord has its data replaced; otherwise GetAt throws and the catch creates and
        ' registers a new one.
        Dim strManageLibrary As String = "ManageLibrary"
        Dim resultBuff As ResultBuffer = Nothing
        ' Start a transaction in the Drawing database 
        Using acTrans As Transaction =
            odoc.TransactionManager.StartTransaction()

            Try
                '  Open the named object dictionary.  
                Dim objNOD As DBObject =
                    acTrans.GetObject(odoc.Database.NamedObjectsDictionaryId, OpenMode.ForRead)

                ' The extension dictionary is created on first use; otherwise the named objects
                ' dictionary stays open for read only.
                If objNOD.ExtensionDictionary.IsNull Then
                    objNOD.UpgradeOpen()
                    objNOD.CreateExtensionDictionary()
                    objNOD.DowngradeOpen()
                End If

                Dim acDicExt As DBDictionary = acTrans.GetObject(objNOD.ExtensionDictionary, OpenMode.ForRead)
                Dim objSysDictObj As Autodesk.AutoCAD.DatabaseServices.Xrecord
                Dim xBuff As Autodesk.AutoCAD.DatabaseServices.ResultBuffer = New Autodesk.AutoCAD.DatabaseServices.ResultBuffer
                xBuff.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1000, strDwgName))
                xBuff.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1002, "Components"))

                Try
                    Dim ManageLibID As ObjectId = acDicExt.GetAt(strManageLibrary)
                    objSysDictObj = acTrans.GetObject(ManageLibID, OpenMode.ForRead)
                    objSysDictObj.UpgradeOpen()
                    objSysDictObj.Data = xBuff
                    objSysDictObj.DowngradeOpen()

                Catch ex As Exception
                    ' Reached when GetAt finds no ManageLibrary entry. The dictionary is upgraded
                    ' only for SetAt, and the new xrecord is added to the transaction so it is
                    ' committed with everything else.
                    objSysDictObj = New Autodesk.AutoCAD.DatabaseServices.Xrecord
                    objSysDictObj.Data = xBuff

                    acDicExt.UpgradeOpen()
                    acDicExt.SetAt(strManageLibrary, objSysDictObj)
                    acDicExt.DowngradeOpen()
                    acTrans.AddNewlyCreatedDBObject(objSysDictObj, True)
                End Try

                ' Commit the changes
                acTrans.Commit()
            Catch ex As Exception
                acTrans.Abort()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Creates a subsystem drawing from the selected entities and adds it to the symbol library
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub AddSymbolDragDrop()
        ' Main command behind OK, and the order of its steps matters. It saves the check box
        ' settings, gets the selection, tags child components and picks the base point. It then
        ' creates a new drawing from the template, copies the selection into it and explodes a
        ' single symbol. Next come the solenoid text check, rescaling, the ITEM# definition, the
        ' recreated solenoid texts, and saving and registering the .dwg. Finally it captures the
        ' preview, discards the new drawing, sets the display order and optionally replaces the
        ' selection.
        oActiveDocument = AcadApp.DocumentManager.MdiActiveDocument
        Dim oDWGDoc As Document = oActiveDocument
        Dim LstObjIds As New ObjectIdCollection()
        Dim ValidSymbolCount As Integer = 0
        Dim SelectionResult As PromptSelectionResult
        Dim IsSolIDExist As Boolean = False

        ''//To Set the ImpliedSelection for Clearing the Earlier Selection
        Try
            ' The current SelectedEntities, Nothing on a fresh form, is passed as the pickfirst
            ' set before prompting. If this call throws, the command ends before any prompt and
            ' nothing has been changed.
            oActiveDocument.Editor.SetImpliedSelection(SelectedEntities)
        Catch ex As Exception
            Exit Sub
        End Try


        Dim objPromptSelOpt As PromptSelectionOptions = New PromptSelectionOptions()
        objPromptSelOpt.MessageForAdding = resManager.GetString("SelectSymbolToAdd")
        objPromptSelOpt.AllowDuplicates = False
        objPromptSelOpt.SingleOnly = False

        ' The check box states are saved before the selection, so even a cancelled prompt keeps
        ' them for the next Load.
        My.Settings.SelectAll = chkSelectAll.Checked
        My.Settings.ConvertToSubsystem = ChkConvert.Checked
        My.Settings.InsertionPoint = ChkInsertionPoint.Checked
        My.Settings.Save()

        ' Select All takes every entity the editor can select instead of prompting; the manual
        ' prompt disallows duplicates.
        If chkSelectAll.CheckState = CheckState.Checked Then
            SelectionResult = oActiveDocument.Editor.SelectAll()
        Else
            SelectionResult = oActiveDocument.Editor.GetSelection(objPromptSelOpt)
        End If

        ' Any other status, such as a cancelled or empty prompt, shows the form again and returns
        ' with nothing created. cmdOk_Click still closes the form afterwards.
        If SelectionResult.Status = PromptStatus.OK Then
            SelectedEntities = SelectionResult.Value.GetObjectIds
            ' Keeps the picked entities highlighted as the selection while the rest of the command
            ' runs.
            oActiveDocument.Editor.SetImpliedSelection(SelectedEntities)
            oActiveDocument.Editor.UpdateScreen()
            oActiveDocument.Editor.Regen()
        Else
            Me.Visible = True
            Exit Sub
        End If

        ' Every id is copied into LstObjIds for Wblock, but only valid symbols are counted. That
        ' count decides whether envelope ports are examined in GetInsertionPoint and is also
        ' passed to InsertSymbolInDrawing.
        If Not SelectedEntities Is Nothing Then
            ''Loop for add object id in the list if the selected symbol is valid symbol
            For Each oObjectId As ObjectId In SelectedEntities
                If oSymbolProperty.IsValidSymbol(oObjectId) Then
                    ValidSymbolCount += 1
                End If
                LstObjIds.Add(oObjectId)
            Next
        End If

        ''// Update parent handles to automap items added in Dcoupled subsystem
        UpdateHandlesInSelfXdata()

        Dim strLibraryPath As String, strSymbolPath As String

        ' The AllComponentTypes string stands for no single type, so the user is told to choose a
        ' type and nothing is created.
        If Not ComponentType.Equals(resManager.GetString("AllComponentTypes")) Then
            Dim oInsertionPoint As Point3d
            If ChkInsertionPoint.CheckState = CheckState.Checked Then
                Dim ed As Editor = oActiveDocument.Editor
                Dim ppo As New Autodesk.AutoCAD.EditorInput.PromptPointOptions(vbLf & resManager.GetString("SpecifyInsertionPoint"))
                Dim ppr As PromptPointResult
                ppr = ed.GetPoint(ppo)
                ' Keyword input is treated like a picked point; any other status, including
                ' cancel, returns without creating anything.
                If (ppr.Status <> PromptStatus.OK) And ppr.Status <> PromptStatus.Keyword Then
                    Me.Visible = True
                    Exit Sub
                Else
                    Me.Visible = True
                    ' acedPostCommandPrompt redisplays the command prompt after GetPoint has
                    ' returned.
                    HyDrawCAD_CommonFunction.MiscMethods.acedPostCommandPrompt()
                    oInsertionPoint = ppr.Value
                    ppo.BasePoint = oInsertionPoint
                    ppo.UseBasePoint = True
                End If

            Else
                ' Without a picked point, the base point is derived from the selection's ports or
                ' from its centre.
                oInsertionPoint = GetInsertionPoint(ValidSymbolCount)
            End If

            Dim oCUtility As New HyDrawCAD2024_Utility.CUtility()

            ''// Get the Symbol Library path
            strLibraryPath = oCUtility.SubSystemDataPath

            ''// 23 Nov, 2011 : [Get the run time Library from the library table]
            Dim oGenData As New TalvaBex.HyDrawGenData
            ' The library record comes from ManageSubSystem.LibraryID, and row 0 must exist. Its
            ' DataBaseName is read a few lines below, outside any Try, so an empty table throws
            ' out of this method.
            Dim dtLibrary As DataTable = oGenData.GetLibraryDetail(ManageSubSystem.LibraryID)
            oGenData.Dispose()
            oGenData = Nothing

            ' Resulting layout: SubSystemDataPath\Symbols\001\001gif\ holds the preview and
            ' SubSystemDataPath\Symbols\001\001dwg\ holds the drawing. Each level is created
            ' separately when it is missing.
            strLibraryPath += "\Symbols"

            ''// Subsystem Data folder path
            strDataPath = oCUtility.SubSystemDataPath & "\MenuData\" & dtLibrary.Rows(0)("DataBaseName")
            Dim oFolderPath As String = strLibraryPath

            If Not System.IO.Directory.Exists(oFolderPath) Then
                System.IO.Directory.CreateDirectory(oFolderPath)
            End If
            ''// add the newly created subfolder
            oFolderPath += "\001"
            If Not System.IO.Directory.Exists(oFolderPath) Then
                System.IO.Directory.CreateDirectory(oFolderPath)
            End If
            strSymbolPath = oFolderPath + "\001gif\"
            ''// add the newly created dwg subfolder
            DwgFilepath = oFolderPath + "\001dwg\"
            If Not System.IO.Directory.Exists(strSymbolPath) Then
                System.IO.Directory.CreateDirectory(strSymbolPath)
            End If

            If Not System.IO.Directory.Exists(DwgFilepath) Then
                System.IO.Directory.CreateDirectory(DwgFilepath)
            End If
            ' One GUID per run, upper-cased with the culture from the resource manager. The .gif
            ' in the gif folder and the .dwg in the dwg folder therefore carry the same name.
            strDwgName = System.Guid.NewGuid().ToString().ToUpper(resManager.GetEnCurrentCulture())
            ' Stored on ManageSubSystem so that code outside this form, including the image
            ' capture, can reach the preview file name.
            ManageSubSystem.strGifFilename = strSymbolPath + strDwgName + ".gif"
            Dim strSaveDwgName As String = DwgFilepath + strDwgName + ".dwg"

            ''// Get the user settings for drawing unit.
            Dim oSettings As HyDrawCAD2024_Utility.Settings = HyDrawCAD2024_Utility.CUtility.ReadData(oActiveDocument)

            Try
                ''// Create the new drawing based on the user settings
                Dim doc As Document = Nothing
                ' The template is first passed by file name alone, leaving the lookup to the
                ' document manager. On failure the same file is tried in the local settings
                ' folder. If neither works, doc stays Nothing and the next statement throws, and
                ' the outer catch shows that in a message box.
                Try
                    oDocsManager = AcadApp.DocumentManager
                    doc = oDocsManager.Add("HyDraw Metric.dwt")
                Catch ex As Exception
                    ''// Use the template from the local settings folder
                    Dim oTemplateUtility As New HyDrawCAD2024_Utility.CUtility()
                    Dim strTemplatePath As String = oTemplateUtility.LocalSettingsPath & "\HyDraw Metric.dwt"
                    oTemplateUtility = Nothing
                    If File.Exists(strTemplatePath) Then
                        doc = oDocsManager.Add(strTemplatePath)
                    End If
                End Try
                ' A second SymbolProperty is bound to the new drawing, so IsValidSymbol below
                ' examines the copied objects rather than the originals.
                Dim oSymProp = New ObvaRia.SymbolProperty(doc)

                Dim dbMaster As Database
                dbMaster = doc.Database

                ''// Start a new Transaction
                Using acTrans As Transaction = doc.Database.TransactionManager.StartTransaction()
                    ''// Lock the document.
                    Using DocLock As DocumentLock = doc.LockDocument
                        Try

                            ''// Copy the selected element to New drawing. So that the newly
                            ''// Created drawing can be automatically converted as per the drawing unit
                            oActiveDocument.Database.Wblock(dbMaster, LstObjIds, oInsertionPoint, DuplicateRecordCloning.Replace)


                            doc.Editor.Regen()

                            ''// Add the manage library extension data

                            AddExtensionData(doc)

                            ''// Open the Block table for read.
                            Dim acBlkTbl As BlockTable = acTrans.GetObject(dbMaster.BlockTableId, OpenMode.ForRead)
                            ''// Open the Block table record ModelSpace.
                            Dim acBlkTblRec As BlockTableRecord
                            acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                            ''// Iterate through each entity in the Block Table Record.
                            Dim acBlkTblRecEnum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator
                            ' Stays 1 until a PORT block reference supplies its own X scale
                            ' further down.
                            Dim dScaleFactor As Double = 1

                            ''// Get the scalefactor of the symbol.
                            If LstObjIds.Count = 1 Then
                                While acBlkTblRecEnum.MoveNext
                                    Dim objEntity As Entity = acTrans.GetObject(acBlkTblRecEnum.Current, OpenMode.ForWrite)
                                    If TypeOf (objEntity) Is BlockReference Then
                                        Dim PortReference As BlockReference = objEntity
                                        If (oSymProp.IsValidSymbol(PortReference)) Then

                                            ReadSolenoidIDForComponent(acTrans, PortReference)
                                            DeleteDisplayText(acTrans, PortReference)
                                            PortReference.ScaleFactors = New Scale3d(dScaleFactor)
                                            PortReference.ExplodeToOwnerSpace()
                                            objEntity.Erase()

                                        End If
                                    End If
                                    objEntity.DowngradeOpen()
                                    objEntity.Dispose()
                                    Exit While
                                End While
                            End If
                            ' Extents of the copied geometry, used below for the imperial scale
                            ' decision. Attribute definitions are left out and only visible
                            ' entities count.
                            Dim MinValue(1) As Double
                            Dim MaxValue(1) As Double
                            Dim found As Boolean = True
                            Dim blnShowExist As Boolean = False
                            Dim ShowDialog As Integer

                            Dim ItemIDObjectId As ObjectId = ObjectId.Null
                            Dim ValidsubSystem As Integer = 0
                            acBlkTblRecEnum = acBlkTblRec.GetEnumerator
                            ' Second pass over model space, which now includes any exploded
                            ' pieces. It notes the ITEM# attribute definition, grows the extents,
                            ' and looks for texts carrying solenoid or function xdata.
                            While acBlkTblRecEnum.MoveNext
                                Dim objEntity As Entity = acTrans.GetObject(acBlkTblRecEnum.Current, OpenMode.ForRead)
                                If TypeOf (objEntity) Is AttributeDefinition Then
                                    Dim acAttDefinition As AttributeDefinition = CType(objEntity, AttributeDefinition)
                                    If acAttDefinition.Tag = "ITEM#" Then
                                        ItemIDObjectId = acAttDefinition.ObjectId

                                    End If
                                Else

                                    ''//consider all visible entity to find min and max point
                                    If objEntity.Visible Then
                                        Dim oExt As Extents3d = objEntity.GeometricExtents

                                        ' The first visible entity seeds the box and later ones
                                        ' only widen it. For example, (0,0)-(10,5) followed by
                                        ' (-2,1)-(8,12) gives (-2,0)-(10,12).
                                        If found = True Then
                                            MinValue(0) = oExt.MinPoint.X
                                            MinValue(1) = oExt.MinPoint.Y
                                            MaxValue(0) = oExt.MaxPoint.X
                                            MaxValue(1) = oExt.MaxPoint.Y
                                            found = False

                                        Else
                                            ''//Get the Min value point
                                            If oExt.MinPoint.X <= MinValue(0) Then
                                                MinValue(0) = oExt.MinPoint.X
                                            End If
                                            If oExt.MinPoint.Y <= MinValue(1) Then
                                                MinValue(1) = oExt.MinPoint.Y
                                            End If
                                            ''//get the Max value point
                                            If oExt.MaxPoint.X >= MaxValue(0) Then
                                                MaxValue(0) = oExt.MaxPoint.X
                                            End If
                                            If oExt.MaxPoint.Y >= MaxValue(1) Then
                                                MaxValue(1) = oExt.MaxPoint.Y
                                            End If

                                        End If
                                        If TypeOf (objEntity) Is DBText Then
                                            Dim objText As DBText = CType(objEntity, DBText)


                                            Try

                                                ''//Get the Xdata from elements
                                                Dim objXData As Autodesk.AutoCAD.DatabaseServices.ResultBuffer = objText.XData
                                                If Not objXData Is Nothing Then
                                                    Dim resultBufferEnum As Autodesk.AutoCAD.DatabaseServices.ResultBufferEnumerator = objXData.GetEnumerator()

                                                    While (resultBufferEnum.MoveNext())
                                                        Dim current As Autodesk.AutoCAD.DatabaseServices.TypedValue = resultBufferEnum.Current
                                                        ' A text whose xdata mentions SOLENOID or FUNCTION,
                                                        ' in any case, triggers the warning built from the
                                                        ' SolenoidCanOnlyBeAddedToAComponent strings.
                                                        ' Setting ValidsubSystem right after limits the
                                                        ' warning to one showing per run.
                                                        If current.Value.ToString.ToUpper.Contains("SOLENOID") Or current.Value.ToString.ToUpper.Contains("FUNCTION") Then


                                                            If ValidsubSystem = 0 Then
                                                                ShowDialog = MessageBox.Show(resManager.GetString("SolenoidCanOnlyBeAddedToAComponent") & vbCrLf & resManager.GetString("ClickOKToContinueTheCommandSolenoidIDWillNotBeAdded") & vbCrLf & resManager.GetString("ClickCancelToCancelTheCommand"), resManager.GetString("ManageSubsystems"), MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation)
                                                                ValidsubSystem = 1
                                                            End If
                                                            ' A value of 1 is DialogResult.OK. After OK,
                                                            ' blnShowExist makes every later solenoid text get
                                                            ' erased without another question. After Cancel,
                                                            ' ShowDialog keeps the Cancel value and each such
                                                            ' text sets IsSolIDExist, which skips saving and
                                                            ' discards the new drawing.
                                                            If ShowDialog = 1 Or blnShowExist = True Then
                                                                blnShowExist = True
                                                                objText.UpgradeOpen()
                                                                objText.Erase()
                                                            Else
                                                                IsSolIDExist = True
                                                            End If
                                                            Exit While
                                                        End If
                                                    End While
                                                End If
                                            Catch ex As Exception

                                            End Try
                                        End If
                                    End If
                                End If
                            End While

                            ' The rest of the processing is skipped when the user cancelled at the
                            ' solenoid message. The transaction is still committed, but the
                            ' drawing is discarded afterwards.
                            If IsSolIDExist = False Then

                                ''// To check whether drawing is valid with no port 
                                ''// Port reference Object Bounding box does not include text or attribute while exploding block,
                                ''// It is affecting scale factor boundry. We need to scale the CAD drawing

                                Dim IsSymbolDrawing As Boolean = False
                                acBlkTblRecEnum = acBlkTblRec.GetEnumerator

                                While acBlkTblRecEnum.MoveNext
                                    Dim objBlkEnt As Entity = acTrans.GetObject(acBlkTblRecEnum.Current, OpenMode.ForRead)
                                    If TypeOf objBlkEnt Is BlockReference Then
                                        Dim objBlkRef As BlockReference = CType(objBlkEnt, BlockReference)
                                        ' The first block reference named PORT, in any case, marks
                                        ' a symbol drawing, and the absolute X scale of that port
                                        ' becomes the scale factor.
                                        If objBlkRef.Name.ToUpper = "PORT" Then
                                            dScaleFactor = Math.Abs(objBlkRef.ScaleFactors.X)
                                            IsSymbolDrawing = True
                                            Exit While
                                        End If

                                    End If
                                End While


                                ' Only imperial settings change the factor, and only for drawings
                                ' without ports. A drawing at most 10 units wide and high gets the
                                ' 1/25.4 factor; anything larger keeps 1.
                                If oSettings.DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.eImperial Then
                                    ''//Applied only for new drawing created to extract the plan in HyDraw platform
                                    If IsSymbolDrawing = False Then
                                        ''///Drawing is max 10 inch then set scale factor to 1/25.4 and explode all blocks
                                        If (MaxValue(0) - MinValue(0)) <= 10 And (MaxValue(1) - MinValue(1)) <= 10 Then
                                            ' Math.Round(1 / 25.4, 6) gives 0.03937.
                                            dScaleFactor = Math.Round(1 / 25.4, 6)
                                        Else
                                            dScaleFactor = 1
                                        End If
                                    End If

                                End If

                                ' Factors from 0.1 to 1 are left alone. Otherwise every
                                ' model-space entity is scaled about oInsertionPoint by 1/factor.
                                ' A factor of 0.03937 gives about 25.4, a port scale of 2 gives
                                ' 0.5, and a port scale of 3 gives one third.
                                Dim objMatrix As Autodesk.AutoCAD.Geometry.Matrix3d = Matrix3d.Identity
                                If (dScaleFactor > 1 Or dScaleFactor < 0.1) Then
                                    objMatrix = Matrix3d.Scaling(1 / dScaleFactor, oInsertionPoint)
                                    acBlkTblRecEnum = acBlkTblRec.GetEnumerator
                                    While acBlkTblRecEnum.MoveNext
                                        Dim MainEntity As Entity = acTrans.GetObject(acBlkTblRecEnum.Current, OpenMode.ForWrite)
                                        MainEntity.TransformBy(objMatrix)
                                        MainEntity.DowngradeOpen()
                                    End While
                                End If
                                ''// If Item ID does not exist in the symbol, get the bounding box for symbol drawing
                                ''// and apply the ItemId with maxim extent
                                If ItemIDObjectId.IsNull Then
                                    ''//Get the min max boundary of drawing
                                    GetBoundingBox(doc)
                                    Dim objItemPt As Point3d
                                    ' Lower-right corner of the extents as GetBoundingBox has just
                                    ' measured them. The rescaling above is included, because that
                                    ' call's transaction is nested in the open one.
                                    objItemPt = New Point3d(maxBoundryExt(0), minBoundryExt(1), 0)
                                    Dim IsItemIDAdded As Boolean = InsertItemID(acTrans, doc, objItemPt)

                                    ''// get the ItemID attribute object 
                                    If IsItemIDAdded Then

                                        acBlkTblRecEnum = acBlkTblRec.GetEnumerator
                                        While acBlkTblRecEnum.MoveNext
                                            Dim objEntity As Entity = acTrans.GetObject(acBlkTblRecEnum.Current, OpenMode.ForRead)
                                            If TypeOf (objEntity) Is AttributeDefinition Then
                                                Dim objAttDefinition As AttributeDefinition = CType(objEntity, AttributeDefinition)
                                                If objAttDefinition.Tag = "ITEM#" Then
                                                    ItemIDObjectId = objAttDefinition.ObjectId
                                                    objAttDefinition.UpgradeOpen()
                                                    ' Moves the definition so the lower-left of its
                                                    ' extents sits one text height right of and above
                                                    ' that corner. With maximum X 50, minimum Y 0 and
                                                    ' height 2.5, it lands at (52.5, 2.5).
                                                    objAttDefinition.TransformBy(Matrix3d.Displacement(objAttDefinition.GeometricExtents.MinPoint.GetVectorTo(New Point3d(maxBoundryExt(0) + objAttDefinition.Height, minBoundryExt(1) + objAttDefinition.Height, 0))))
                                                    objAttDefinition.DowngradeOpen()
                                                    Exit While
                                                End If
                                            End If
                                        End While
                                    End If
                                End If

                                ''// If solenoid is present then update the existing solenoid here
                                If SolDictionary.Count > 0 Then
                                    ' Refreshes the extents fields before the texts are recreated.
                                    ' The positions themselves come from SolPositionDictionary,
                                    ' which was filled before the rescaling above, so each one is
                                    ' moved by the same scaling matrix.
                                    GetBoundingBox(doc)
                                    ''//Create List of solenoids existing on the outer figure
                                    Dim keyColl As New List(Of String)(SolDictionary.Keys)
                                    Dim valColl As New List(Of String)(SolDictionary.Values)
                                    ' Keys, values and positions are paired by index, which relies
                                    ' on ReadSolenoidIDForComponent having filled the dictionaries
                                    ' together. SolAlignmentDictionary is looked up by key.
                                    Dim PositionColl As New List(Of Point3d)(SolPositionDictionary.Values)
                                    For iCount As Integer = 0 To SolDictionary.Count - 1
                                        AddOrUpdateSolenoidID(doc, keyColl(iCount), valColl(iCount), True, SolAlignmentDictionary(keyColl(iCount)), PositionColl(iCount).TransformBy(objMatrix))
                                    Next
                                End If

                                Dim Data_Solenoid As New TalvaBex.SymbolLibraryData(strDataPath)

                                ''// Check whether ItemId is available or not in the symbol and insert the new symbol in database
                                If Not ItemIDObjectId.IsNull Then

                                    ' SaveAs writes the .dwg in the current format while this
                                    ' transaction is still open.
                                    doc.Database.SaveAs(strSaveDwgName, DwgVersion.Current)
                                    If Not IsSolIDExist Then
                                        ' The record ties the GUID name to the folder id from
                                        ' ManageSubSystem, the sub-folder 001, the component type
                                        ' and the chosen application text. SelectedDrawing is set
                                        ' only here.
                                        Data_Solenoid.AddNewSymbolData(strDwgName, ManageSubSystem.mvrFolderID, "001", ComponentType, ComboSymbolType.Text.Trim, False)
                                        ''// Set the Dwgname in selected Symbol
                                        SelectedDrawing = strDwgName
                                    End If
                                End If
                                Data_Solenoid.Dispose()

                            End If
                            acBlkTblRec.DowngradeOpen()
                            acBlkTblRec.Dispose()
                            ''// Commit transaction
                            acTrans.Commit()
                        Catch ex As Exception
                            ''// Abort the transaction
                            acTrans.Abort()
                            IsSolIDExist = True
                            MsgBox(ex.ToString)
                        Finally
                            DocLock.Dispose()
                        End Try
                    End Using
                End Using


                ' Runs after the transaction has ended. Unless the user cancelled at the solenoid
                ' message, the new drawing is turned into the preview image and then closed
                ' without saving again, since SaveAs has already written the .dwg.
                If IsSolIDExist = False Then
                    SaveImage(doc)
                    doc.CloseAndDiscard()
                    ' Set the first drawing active
                    oActiveDocument = oDWGDoc
                    oActiveDocument.Window.WindowState = 2
                    ' The original drawing becomes current again so that the data and insertion
                    ' steps below act on it.
                    oDocsManager.CurrentDocument = oActiveDocument
                    Dim objDataSymbolLibrary = New TalvaBex.SymbolLibraryData(strDataPath)
                    Dim dtPageData As DataTable = objDataSymbolLibrary.GetPageData(ManageSubSystem.mvrFolderID)
                    Dim PageCount As Integer = dtPageData.Rows.Count

                    ' The row count of the folder's page data is passed as the display order for
                    ' the new drawing name.
                    objDataSymbolLibrary.UpdateDisplayOrder(PageCount, strDwgName)
                    objDataSymbolLibrary.Dispose()
                    objDataSymbolLibrary = Nothing

                    ' Only with Convert to Subsystem checked is the original selection erased and
                    ' replaced by a reference to the saved drawing.
                    If ChkConvert.Checked = True Then
                        InsertSymbolInDrawing(LstObjIds, ValidSymbolCount)
                    End If

                Else
                    doc.CloseAndDiscard()
                    ' After the discard, this takes whichever document is now active, not the
                    ' saved oDWGDoc.
                    oActiveDocument = oDocsManager.MdiActiveDocument
                    oActiveDocument.Window.WindowState = 2
                    oDocsManager.CurrentDocument = oActiveDocument

                End If

            Catch ex As Exception
                ' Any failure from the template step onward, including a template that could not
                ' be opened, is shown to the user as the full exception text.
                MsgBox(ex.ToString)
            End Try
        Else
            MsgBox(resManager.GetString("SelectAComponentTypeForTheSubsystemAndTryAgain"), MsgBoxStyle.Exclamation, resManager.GetString("ManageSubsystems"))
        End If

        ''// Free the object on exit
        SelectedEntities = Nothing

    End Sub

    ''' <summary>
    ''' Convert the outer figure to symbol and attach to the currently inserted figure 
    ''' </summary>
    ''' <param name="objIdColl"></param>
    ''' <param name="ValidSymbolCount"></param>
    ''' <remarks></remarks>
    Private Sub InsertSymbolInDrawing(ByVal objIdColl As ObjectIdCollection, ByVal ValidSymbolCount As Integer)
        ' Replaces the original selection with one reference to the saved subsystem drawing. The
        ' base point is computed before anything is erased, and the inserter is told to place the
        ' symbol there without prompting. Only when insertion succeeds are the originals erased
        ' and the new reference moved so its lower-left corner matches the old selection.
        Dim oInsertSymbol As ObvaRia.CInsertSymbol = New ObvaRia.CInsertSymbol
        GetBasePoint(objIdColl)
        Dim oID As New Autodesk.AutoCAD.DatabaseServices.ObjectId

        oInsertSymbol.DrawingFolderPath = DwgFilepath
        oInsertSymbol.DrawingName = strDwgName & ".dwg"
        oInsertSymbol.DataLibrary = "SubSystem"
        oInsertSymbol.SymbolType = ComboSymbolType.Text.Trim()

        Dim InsertionPoint As New Point3d(ConvertToSymbolBasePoint(0), ConvertToSymbolBasePoint(1), 0)

        oInsertSymbol.ComponentType = ComponentType
        oInsertSymbol.IsSubSystem = True
        oInsertSymbol.AskInsertionPoint = False
        oInsertSymbol.InsertPointX = ConvertToSymbolBasePoint(0)
        oInsertSymbol.InsertPointY = ConvertToSymbolBasePoint(1)
        oInsertSymbol.InsertPointZ = 0
        Dim strIdentifier As String = String.Empty
        ' A False result leaves the drawing untouched; otherwise oID is opened below as the
        ' inserted reference.
        If oInsertSymbol.InsertSymbol(oID, strIdentifier, False) = False Then
            Exit Sub
        End If

        Using acTrans As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction()
            Try
                ''//Loop for each Selected Entity in Drawing
                For Each oObjId As ObjectId In objIdColl
                    ''//Open Selected Entity For Read
                    Dim Ent As Entity = acTrans.GetObject(oObjId, OpenMode.ForRead)
                    If TypeOf Ent Is BlockReference Then

                        Dim bRefEntity As BlockReference = Ent
                        ' Balloons tied to each block reference are removed through
                        ' oSymbolProperty before the reference itself is erased.
                        oSymbolProperty.DeleteAllBalloons(acTrans, bRefEntity)
                    End If
                    Ent.UpgradeOpen()
                    ' Erase(True) marks the entity as erased within this transaction.
                    Ent.Erase(True)
                Next

                ''//Open as they need to be connected with other symbols before the environment refresh
                Dim objEntity1 As BlockReference = acTrans.GetObject(oID, OpenMode.ForRead)
                ' The insertion point need not coincide with the symbol's lower-left corner, so
                ' the reference is shifted by the difference. A best-fit minimum of (98,47) and a
                ' base point of (100,50) give a displacement of (2,3).
                Dim ptMin = objEntity1.GeometryExtentsBestFit.MinPoint
                Dim MatrixMoveToPtin As Matrix3d = Matrix3d.Displacement(ptMin.GetVectorTo(InsertionPoint))
                objEntity1.UpgradeOpen()
                objEntity1.TransformBy(MatrixMoveToPtin)
                objEntity1.DowngradeOpen()
                ' Balloons are moved with the same matrix, so they keep their offset from the
                ' reference.
                oSymbolProperty.RelocateBalloons(objEntity1, MatrixMoveToPtin, acTrans, False)

                ' Selects the new symbol and opens its properties while the transaction is still
                ' open, before the commit.
                SelectSymbol(oID)
                acTrans.Commit()

            Catch ex As Exception
                acTrans.Abort()
            End Try
        End Using

    End Sub

    ''' <summary>
    ''' Select the entity through object id
    ''' </summary>
    ''' <param name="SymbolID"></param>
    ''' <remarks></remarks>
    Private Sub SelectSymbol(ByVal SymbolID As ObjectId)

        ' A null id is ignored, and nothing is selected.
        If Not SymbolID.IsNull Then

            Dim ObjIdArray() As Autodesk.AutoCAD.DatabaseServices.ObjectId = {SymbolID}
            ''//Set the implied selection for the selected Symbol
            oActiveDocument.Editor.SetImpliedSelection(ObjIdArray)

            ''//Update the Screen
            oActiveDocument.Editor.UpdateScreen()
            HyDrawCAD_PropertyManager.HyDrawPropertyManager.ShowSymbolProperty(SymbolID)

        End If

    End Sub

    ''' <summary>
    ''' If the insertion point is not given or null the select base point from the extracted drawing
    ''' </summary>
    ''' <param name="objIdCol"></param>
    ''' <remarks></remarks>
    Private Sub GetBasePoint(ByVal objIdCol As ObjectIdCollection)

        ' Finds the lowest X and Y over the visible entities of the collection. Block references
        ' use GeometryExtentsBestFit and everything else GeometricExtents. The first visible
        ' entity seeds the values. An empty or invisible-only collection, or a failure that aborts
        ' the transaction, leaves the previous values in ConvertToSymbolBasePoint.
        Using objTransaction As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction()
            Using objDocLock As DocumentLock = oActiveDocument.LockDocument()

                Try

                    ''// Boolean value to determine whether the entity is first entity in Drawing
                    ''// This is applied to get the minimum bounding box for entities available in Drawing
                    Dim blnIsFirst As Boolean = True
                    For Each iObjId As ObjectId In objIdCol
                        ''// Open the Selected Entity Object For Read
                        Dim objEnt As Entity = objTransaction.GetObject(iObjId, OpenMode.ForRead)
                        If objEnt.Visible Then
                            If TypeOf (objEnt) Is BlockReference Then
                                Dim objBlkRef As BlockReference = CType(objEnt, BlockReference)
                                Dim objEx As Extents3d = objBlkRef.GeometryExtentsBestFit()
                                If blnIsFirst Then
                                    ConvertToSymbolBasePoint(0) = objEx.MinPoint.X
                                    ConvertToSymbolBasePoint(1) = objEx.MinPoint.Y
                                    blnIsFirst = False
                                Else
                                    If objEx.MinPoint.X <= ConvertToSymbolBasePoint(0) Then
                                        ConvertToSymbolBasePoint(0) = objEx.MinPoint.X
                                    End If
                                    If objEx.MinPoint.Y <= ConvertToSymbolBasePoint(1) Then
                                        ConvertToSymbolBasePoint(1) = objEx.MinPoint.Y
                                    End If
                                End If
                            Else
                                ' AttributeReference derives from DBText, so this test is False
                                ' only for attribute references; plain text and all other types
                                ' are measured.
                                If Not TypeOf (objEnt) Is DBText Or Not TypeOf (objEnt) Is AttributeReference Then
                                    Dim objEx As Extents3d = objEnt.GeometricExtents
                                    If blnIsFirst Then
                                        ConvertToSymbolBasePoint(0) = objEx.MinPoint.X
                                        ConvertToSymbolBasePoint(1) = objEx.MinPoint.Y
                                        blnIsFirst = False
                                    Else
                                        If objEx.MinPoint.X <= ConvertToSymbolBasePoint(0) Then
                                            ConvertToSymbolBasePoint(0) = objEx.MinPoint.X
                                        End If
                                        If objEx.MinPoint.Y <= ConvertToSymbolBasePoint(1) Then
                                            ConvertToSymbolBasePoint(1) = objEx.MinPoint.Y
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next
                    objTransaction.Commit()

                Catch ex As Exception
                    objTransaction.Abort()
                End Try
            End Using
        End Using
    End Sub
    ''' <summary>
    ''' Remove white space and save
    ''' </summary>
    ''' <param name="myImage"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>

    Private Function RemoveWhiteSpaceFromImage(ByVal myImage As Image) As Bitmap
        ' Crops the white margin of an image by asking GetNonWhitePixel for the bottom edge (3),
        ' the left (2), the right (4) and the top (1). Take a 100 by 50 image whose ink covers
        ' columns 20 to 79 and rows 10 to 39. The calls return 40, 19, 80 and 9, giving the
        ' rectangle (19, 9, 61, 31), a one-pixel white border around the ink.
        Dim bmpRemWS As New Bitmap(myImage)
        Dim iTop As Integer = GetNonWhitePixel(bmpRemWS, 3)
        Dim iLeft As Integer = GetNonWhitePixel(bmpRemWS, 2)
        Dim iWidth As Integer = GetNonWhitePixel(bmpRemWS, 4)
        Dim iHeight As Integer = GetNonWhitePixel(bmpRemWS, 1)
        Try
            ' If Clone throws for the computed rectangle, the uncropped copy is returned instead.
            Dim rTarget As New Rectangle(iLeft, iHeight, iWidth - iLeft, iTop - iHeight)
            Return bmpRemWS.Clone(rTarget, bmpRemWS.PixelFormat)
        Catch ex As Exception
            Return bmpRemWS
        End Try
    End Function

    ''' <summary>
    ''' Function that goes through the pixels of the image to find the pixel that is not white.
    ''' By providing the type of pixel, the starting is also dependent on the type of pixel.
    ''' </summary>
    ''' <param name="objBmp">Image that is to be "trimmed"</param>
    ''' <param name="iPixelType">Specifies the type of pixel</param>
    ''' <returns>
    ''' Returns an integer that is either the coordinate value of the first nonwhite pixel or
    ''' the index of the first nonwhite pixel
    ''' </returns>
    ''' <remarks>
    ''' Should be called inservquence of iPixelType 1 to iPixelType 4
    ''' Starts at (0,0) going right On reaching the end of the width goes to the next row
    ''' At any time if a nonwhite pixel is found the direction (left/top/right/bottom) and the
    ''' the provided type are used to calculate and return the value
    ''' </remarks>
    Public Function GetNonWhitePixel(ByVal objBmp As Bitmap, ByVal iPixelType As Integer) As Integer
        ' Scans from one side for the first non-white pixel. Type 1 scans rows top-down and
        ' returns the row above the hit, and 2 scans columns left to right and returns the column
        ' before it. Type 3 scans rows bottom-up and returns the row below the hit, and 4 scans
        ' columns right to left and returns the column after it. Hits on the very edge return 0,
        ' Height or Width instead. A fully white bitmap, or any other type value, returns 0.
        Dim iRow As Integer
        Dim iColumn As Integer
        Dim objColor As Color
        Select Case iPixelType
            Case 1
                For iRow = 0 To objBmp.Height - 1
                    For iColumn = 0 To objBmp.Width - 1
                        objColor = objBmp.GetPixel(iColumn, iRow)
                        ' The hex of each channel is concatenated, so only R, G and B all at 255
                        ' give FFFFFF; alpha is ignored.
                        If Hex(objColor.R) & Hex(objColor.G) & Hex(objColor.B) <> "FFFFFF" Then
                            If iRow = 0 Then
                                Return iRow
                            Else
                                Return iRow - 1
                            End If
                        End If
                    Next
                Next
            Case 2
                For iColumn = 0 To objBmp.Width - 1
                    For iRow = 0 To objBmp.Height - 1
                        objColor = objBmp.GetPixel(iColumn, iRow)
                        If Hex(objColor.R) & Hex(objColor.G) & Hex(objColor.B) <> "FFFFFF" Then
                            If iColumn = 0 Then
                                Return iColumn
                            Else
                                Return iColumn - 1
                            End If
                        End If
                    Next
                Next
            Case 3
                For iRow = objBmp.Height - 1 To 0 Step -1
                    For iColumn = 0 To objBmp.Width - 1
                        objColor = objBmp.GetPixel(iColumn, iRow)
                        If Hex(objColor.R) & Hex(objColor.G) & Hex(objColor.B) <> "FFFFFF" Then
                            If iRow = objBmp.Height - 1 Then
                                Return objBmp.Height
                            Else
                                Return iRow + 1
                            End If
                        End If
                    Next
                Next
            Case 4
                For iColumn = objBmp.Width - 1 To 0 Step -1
                    For iRow = 0 To objBmp.Height - 1
                        objColor = objBmp.GetPixel(iColumn, iRow)
                        If Hex(objColor.R) & Hex(objColor.G) & Hex(objColor.B) <> "FFFFFF" Then
                            If iColumn = objBmp.Width - 1 Then
                                Return objBmp.Width
                            Else
                                Return iColumn + 1
                            End If
                        End If
                    Next
                Next
        End Select
        Return 0


    End Function

    ''' <summary>
    ''' Change entity color to black and white
    ''' </summary>
    ''' <param name="CurrentDocs"></param>
    ''' <remarks></remarks>
    Private Sub ChangeSymbolToNonColor(ByVal CurrentDocs As Document)
        ' Makes the new drawing monochrome for the preview. Every model-space entity gets colour
        ' index 7, and so, recursively, do the entities and attributes of nested blocks. The
        ' PORT_SYM layer is switched off. There is no catch here, so an error goes back to
        ' SaveImage's caller.
        Using acTrans As Transaction = CurrentDocs.Database.TransactionManager.StartTransaction
            Dim acBlkTbl As BlockTable
            Dim acBlkTblRec As BlockTableRecord
            Dim acBlkTblRecEnum As BlockTableRecordEnumerator
            Dim blkEntity As Entity
            ''// Open the Block table for read
            acBlkTbl = acTrans.GetObject(CurrentDocs.Database.BlockTableId, OpenMode.ForRead)
            ''//Open the Block table record Model space for write
            acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            acBlkTblRecEnum = acBlkTblRec.GetEnumerator

            ''// Change the Entity to monochrome
            While acBlkTblRecEnum.MoveNext
                blkEntity = acTrans.GetObject(acBlkTblRecEnum.Current, OpenMode.ForWrite)
                blkEntity.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.None, 7)

                If TypeOf blkEntity Is BlockReference Then
                    ChangeBlockEnityColorToMonoChrome(acTrans, blkEntity)
                End If
            End While
            blkEntity.DowngradeOpen()
            blkEntity.Dispose()

            ''// Turn off the port symbol layer
            Dim LayerTbl As LayerTable = acTrans.GetObject(CurrentDocs.Database.LayerTableId, OpenMode.ForRead)
            For Each oId As ObjectId In LayerTbl
                Dim LayerRec As LayerTableRecord = acTrans.GetObject(oId, OpenMode.ForRead)
                If LayerRec.Name = "PORT_SYM" Then
                    LayerRec.UpgradeOpen()
                    LayerRec.IsOff = True
                    LayerRec.DowngradeOpen()
                End If
                LayerRec.Dispose()
            Next

            acTrans.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Convert the Color of Entities in BlockReference to MonoChrome
    ''' </summary>
    ''' <param name="acTrans"></param>
    ''' <param name="Blkref"></param>
    ''' <remarks></remarks>
    Private Sub ChangeBlockEnityColorToMonoChrome(ByVal acTrans As Transaction, ByVal Blkref As BlockReference)
        ' Blkref must already be open for write, as both callers ensure. Block definitions are
        ' shared, so a definition used by several references is recoloured once per reference,
        ' with the same result each time.
        Blkref.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.None, 7)

        ''// Set the Attribute text color to monochrome
        Dim AttCollection As Autodesk.AutoCAD.DatabaseServices.AttributeCollection = Blkref.AttributeCollection

        For count As Integer = 0 To AttCollection.Count - 1
            Dim objAttEntity As AttributeReference = acTrans.GetObject(AttCollection.Item(count), OpenMode.ForWrite)
            objAttEntity.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.None, 7)
            objAttEntity.DowngradeOpen()
            objAttEntity.Dispose()
        Next

        ''// Set the Entity color to monochrome present in the blockreference
        Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(Blkref.BlockTableRecord, OpenMode.ForWrite)
        Dim acBlkTblRecEnum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator
        While acBlkTblRecEnum.MoveNext
            Dim objEntity As Entity = acTrans.GetObject(acBlkTblRecEnum.Current, OpenMode.ForWrite)
            objEntity.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.None, 7)
            If TypeOf objEntity Is BlockReference Then
                ' The recursion reaches blocks nested at any depth inside the definition.
                ChangeBlockEnityColorToMonoChrome(acTrans, objEntity)
            End If
            objEntity.DowngradeOpen()
            objEntity.Dispose()
        End While
        acBlkTblRec.DowngradeOpen()
        acBlkTblRec.Dispose()


    End Sub

    ''' <summary>
    ''' Calculate the Insertion Point of the extracted drawing
    ''' </summary>
    ''' <param name="ValidSymbolCount"></param>
    ''' <returns>Point3d</returns>
    ''' <remarks></remarks>
    Private Function GetInsertionPoint(ByVal ValidSymbolCount As Integer) As Point3d
        ' Picks the base point for the Wblock copy. Extents of every selected block reference form
        ' an overall box and its centre, which is used when there is no envelope. Otherwise ports
        ' decide: directly selected PORT references and, with more than one valid symbol, PORT
        ' references inside blocks carrying EnvelopeData xdata. These are sorted into bottom, top,
        ' left and right, and the first non-empty side in that order gives the point. With no
        ' block reference selected, indexing the empty list throws and the origin is returned.
        Dim listIdSymbol As New Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection
        Dim InsertionPoint As New Point3d
        Dim CenterPoint As New Point3d
        Dim XValue As New List(Of Double)
        Dim YValue As New List(Of Double)
        Dim dictIdSymbol As New Dictionary(Of String, Point3d)
        Dim dic As New Dictionary(Of String, Point3d)
        Dim MaxPoint As New Point3d
        Dim MinPoint As New Point3d
        Dim IsEnvelopeExist As Boolean = False

        Using acTrans As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction
            Try

                For iCount As Integer = 0 To SelectedEntities.Length - 1

                    Dim objBlkRef As Entity = acTrans.GetObject(SelectedEntities(iCount), OpenMode.ForRead)

                    If TypeOf objBlkRef Is BlockReference Then
                        Dim SymbolBlockRef As BlockReference = CType(objBlkRef, BlockReference)


                        If oSymbolProperty.IsEnvelope(objBlkRef) Then
                            IsEnvelopeExist = True
                        End If
                        ' Only block references widen the box; loose lines and text do not.
                        MaxPoint = SymbolBlockRef.GeometryExtentsBestFit.MaxPoint
                        MinPoint = SymbolBlockRef.GeometryExtentsBestFit.MinPoint
                        XValue.Add(MaxPoint.X)
                        XValue.Add(MinPoint.X)
                        YValue.Add(MaxPoint.Y)
                        YValue.Add(MinPoint.Y)
                        If SymbolBlockRef.Name.ToUpper = "PORT" Then
                            listIdSymbol.Add(SymbolBlockRef.ObjectId)
                        Else
                            ' With one valid symbol or fewer, embedded ports are not examined, so
                            ' only directly selected PORT references can decide the point.
                            If ValidSymbolCount > 1 Then

                                ''// Get the Xdata from elements
                                Dim objXData As Autodesk.AutoCAD.DatabaseServices.ResultBuffer = objBlkRef.GetXDataForApplication("EnvelopeData")
                                If Not objXData Is Nothing Then
                                    MaxPoint = SymbolBlockRef.GeometryExtentsBestFit.MaxPoint
                                    MinPoint = SymbolBlockRef.GeometryExtentsBestFit.MinPoint
                                    CenterPoint = New Point3d((MaxPoint.X + MinPoint.X) / 2, (MaxPoint.Y + MinPoint.Y) / 2, 0)

                                    ''// Get the ObjectId list of the port in exploded block
                                    Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(SymbolBlockRef.BlockTableRecord, OpenMode.ForRead)
                                    Dim acBlkTblRecEnum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator
                                    Dim EnvelopePortIds As New Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection


                                    While acBlkTblRecEnum.MoveNext
                                        Dim NestedentObject As DBObject = acTrans.GetObject(acBlkTblRecEnum.Current, OpenMode.ForRead)

                                        If TypeOf NestedentObject Is BlockReference Then
                                            Dim objBlkRef1 As BlockReference = CType(NestedentObject, BlockReference)
                                            If objBlkRef1.Name.ToUpper = "PORT" Then
                                                listIdSymbol.Add(objBlkRef1.ObjectId)
                                                EnvelopePortIds.Add(objBlkRef1.ObjectId)

                                            End If
                                        End If
                                    End While

                                    ' Classifies the collected ports against the ISO_LIN_FLU lines
                                    ' inside this block, filling the port dictionaries in world
                                    ' coordinates.
                                    CheckPortPositionForBlockReference(SymbolBlockRef, EnvelopePortIds, acTrans)

                                End If
                            End If
                        End If
                    End If
                Next


                ''// Sort the XValues and YValue in order to get the maximum and minimum point of parent envelope
                XValue.Sort()
                YValue.Sort()

                ' After sorting, the last element is the maximum and the first the minimum; each
                ' reference contributed both its minimum and its maximum.
                Dim XMaxValue As Double = XValue(XValue.Count - 1)
                Dim YMaxValue As Double = YValue(YValue.Count - 1)
                Dim XMinValue As Double = XValue(0)
                Dim YMinValue As Double = YValue(0)

                ''// Get the max- min point of parent envelope
                MaxPoint = New Point3d(XMaxValue, YMaxValue, 0)
                MinPoint = New Point3d(XMinValue, YMinValue, 0)

                ''// Get the Center point to ports
                CenterPoint = New Point3d((MaxPoint.X + MinPoint.X) / 2, (MaxPoint.Y + MinPoint.Y) / 2, 0)
                If IsEnvelopeExist = False Then
                    ''// if no port available on drawings
                    InsertionPoint = CenterPoint

                ElseIf listIdSymbol.Count > 0 And BottomPortsDictionary.Count = 0 And TopPortsDictionary.Count = 0 And LeftPortsDictionary.Count = 0 And RightPortsDictionary.Count = 0 Then

                    ' Reached when ports were selected directly and nothing is classified yet.
                    ' Those ports are checked against the selected ISO_LIN_FLU lines in world
                    ' coordinates.
                    CheckPortPositionForExplodedBlock(listIdSymbol, acTrans)
                    If BottomPortsDictionary.Count > 0 Then
                        InsertionPoint = FindInsertionPointBottomAndTop(BottomPortsDictionary, CenterPoint)
                    ElseIf TopPortsDictionary.Count > 0 Then
                        InsertionPoint = FindInsertionPointBottomAndTop(TopPortsDictionary, CenterPoint)
                    ElseIf LeftPortsDictionary.Count > 0 Then
                        InsertionPoint = FindInsertionPointLeftAndRight(LeftPortsDictionary, CenterPoint)
                    ElseIf RightPortsDictionary.Count > 0 Then
                        InsertionPoint = FindInsertionPointLeftAndRight(RightPortsDictionary, CenterPoint)
                    Else
                        InsertionPoint = CenterPoint
                    End If

                Else


                    ' Reached when the envelope pass has already filled some dictionaries, or when
                    ' there are no ports at all, in which case the centre is used.
                    If BottomPortsDictionary.Count > 0 Then

                        InsertionPoint = FindInsertionPointBottomAndTop(BottomPortsDictionary, CenterPoint)
                    ElseIf TopPortsDictionary.Count > 0 Then
                        InsertionPoint = FindInsertionPointBottomAndTop(TopPortsDictionary, CenterPoint)

                    ElseIf LeftPortsDictionary.Count > 0 Then
                        InsertionPoint = FindInsertionPointLeftAndRight(LeftPortsDictionary, CenterPoint)
                    ElseIf RightPortsDictionary.Count > 0 Then
                        InsertionPoint = FindInsertionPointLeftAndRight(RightPortsDictionary, CenterPoint)
                    Else
                        InsertionPoint = CenterPoint
                    End If

                End If

                ''// Commit the transaction
                acTrans.Commit()

            Catch ex As Exception
                acTrans.Abort()
            End Try
        End Using
        ' The dictionaries are fields, so they are replaced here to keep one run's ports out of
        ' the next call. This also happens after an aborted transaction.
        BottomPortsDictionary = New System.Collections.Generic.Dictionary(Of Point3d, String)
        TopPortsDictionary = New System.Collections.Generic.Dictionary(Of Point3d, String)
        LeftPortsDictionary = New System.Collections.Generic.Dictionary(Of Point3d, String)
        RightPortsDictionary = New Dictionary(Of Point3d, String)
        Return InsertionPoint
    End Function

    ''' <summary>
    ''' Get the point for bottom and top port dictionary and insert in centerpoint
    ''' </summary>
    ''' <param name="PortDictionary"></param>
    ''' <param name="CenterPoint"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function FindInsertionPointBottomAndTop(ByVal PortDictionary As Dictionary(Of Point3d, String), ByVal CenterPoint As Point3d) As Point3d
        ' Chooses a point among ports on the top or bottom side. A port named P wins outright,
        ' taking the first one met in dictionary order. Otherwise the nearest port at or left of
        ' the centre's X is preferred, then the nearest to the right. With centre X 50 and ports
        ' at 30, 45 and 60, the result is 45; with ports at 60 and 80 only, it is 60. Ports 1000
        ' or more units away are ignored, and when none qualify the origin is returned.
        Dim insertPoint As New Point3d
        Dim offsetDistanceLeft As Double = 1000
        Dim offsetDistanceRight As Double = 1000
        Dim strPort As New Point3d
        If PortDictionary.ContainsValue("P") Then
            For Each kvp As KeyValuePair(Of Point3d, String) In PortDictionary
                If (kvp.Value.Equals("P")) Then
                    strPort = kvp.Key
                    insertPoint = strPort
                    GoTo L1
                End If
            Next
        Else
            Dim LeftPoint As New Point3d()
            Dim RightPoint As New Point3d()

            For Each kvp As KeyValuePair(Of Point3d, String) In PortDictionary
                If kvp.Key.X <= CenterPoint.X Then

                    If offsetDistanceLeft > CenterPoint.X - kvp.Key.X Then
                        offsetDistanceLeft = CenterPoint.X - kvp.Key.X
                        LeftPoint = kvp.Key
                    End If

                Else


                    If offsetDistanceRight > kvp.Key.X - CenterPoint.X Then
                        offsetDistanceRight = kvp.Key.X - CenterPoint.X
                        RightPoint = kvp.Key

                    End If
                End If

            Next kvp

            ''// Get the left and right point on center point for bottom and top port 
            If (Not offsetDistanceLeft = 1000) Then
                insertPoint = LeftPoint
            ElseIf (Not offsetDistanceRight = 1000) Then
                insertPoint = RightPoint
            End If
        End If

L1:
        Return insertPoint
    End Function

    ''' <summary>
    ''' Get the point for left and right port dictionary and insert in centerpoint
    ''' </summary>
    ''' <param name="PortDictionary"></param>
    ''' <param name="CenterPoint"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function FindInsertionPointLeftAndRight(ByVal PortDictionary As Dictionary(Of Point3d, String), ByVal CenterPoint As Point3d) As Point3d
        ' Makes the same choice along Y for ports on the left or right side. P wins; otherwise the
        ' nearest port strictly below the centre, then the nearest at or above it. Centre Y 20
        ' with ports at 5, 18 and 26 gives 18, and ports at 26 and 40 only give 26. Ports 1000 or
        ' more away, or an empty dictionary, give the origin.
        Dim insertPoint As New Point3d
        Dim offsetDistanceLeft As Double = 1000
        Dim offsetDistanceRight As Double = 1000
        Dim strPort As New Point3d
        If PortDictionary.ContainsValue("P") Then
            For Each kvp As KeyValuePair(Of Point3d, String) In PortDictionary
                If (kvp.Value.Equals("P")) Then
                    strPort = kvp.Key
                    insertPoint = strPort
                    GoTo L1
                End If
            Next
        Else
            Dim LeftPoint As New Point3d()
            Dim RightPoint As New Point3d()

            For Each kvp As KeyValuePair(Of Point3d, String) In PortDictionary
                If kvp.Key.Y < CenterPoint.Y Then
                    If offsetDistanceLeft > CenterPoint.Y - kvp.Key.Y Then
                        offsetDistanceLeft = CenterPoint.Y - kvp.Key.Y
                        LeftPoint = kvp.Key
                    End If
                Else

                    If offsetDistanceRight > kvp.Key.Y - CenterPoint.Y Then
                        offsetDistanceRight = kvp.Key.Y - CenterPoint.Y
                        RightPoint = kvp.Key
                    End If
                End If
            Next kvp

            ''// Get the lower and upper point on center point for left and right port 
            If (Not offsetDistanceLeft = 1000) Then
                insertPoint = LeftPoint
            ElseIf (Not offsetDistanceRight = 1000) Then
                insertPoint = RightPoint
            End If
        End If
L1:
        Return insertPoint
    End Function
    ''' <summary>
    ''' Check the port position in direct inserted blockreference
    ''' </summary>
    ''' <param name="BlkRef"></param>
    ''' <param name="PortCollection"></param>
    ''' <param name="acTrans"></param>
    ''' <remarks></remarks>
    Private Sub CheckPortPositionForBlockReference(ByVal BlkRef As BlockReference, ByVal PortCollection As ObjectIdCollection, _
                                                   ByVal acTrans As Transaction)
        ' Takes each collected port's extents into world coordinates through BlkRef.BlockTransform
        ' and reads its name from attribute index 3. It then looks in BlkRef's definition for a
        ' line on layer ISO_LIN_FLU that touches the port. The line's direction, and the side of
        ' it on which the port sticks out, decide the dictionary. Each port goes into at most one
        ' dictionary per call. A port with fewer than four attributes makes Item(3) throw, which
        ' ends GetInsertionPoint's transaction.
        Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(BlkRef.BlockTableRecord, OpenMode.ForRead)

        Dim pt1 As IntPtr = 0
        Dim pt2 As IntPtr = 0
        Dim RightXvalue As Double = Nothing
        Dim LeftXvalue As Double = Nothing
        Dim TopYvalue As Double = Nothing
        Dim BottomYValue As Double = Nothing

        For Each objId As ObjectId In PortCollection
            Dim MainEntity As BlockReference = acTrans.GetObject(objId, OpenMode.ForRead)

            ''// calculate the outer envelop points of Port symbol reference 
            RightXvalue = MainEntity.GeometryExtentsBestFit().MaxPoint.TransformBy(BlkRef.BlockTransform).X
            LeftXvalue = MainEntity.GeometryExtentsBestFit().MinPoint.TransformBy(BlkRef.BlockTransform).X
            TopYvalue = MainEntity.GeometryExtentsBestFit().MaxPoint.TransformBy(BlkRef.BlockTransform).Y
            BottomYValue = MainEntity.GeometryExtentsBestFit().MinPoint.TransformBy(BlkRef.BlockTransform).Y

            ''// If block reference port symbol is rotated
            If TopYvalue < BottomYValue Then
                ' Swaps the two values without a temporary when the rotation left them inverted. With
                ' top 4 and bottom 10, top becomes 14 and bottom 4, then top becomes 10.
                TopYvalue = BottomYValue + TopYvalue
                BottomYValue = TopYvalue - BottomYValue
                TopYvalue = TopYvalue - BottomYValue
            End If
            If RightXvalue < LeftXvalue Then
                RightXvalue = LeftXvalue + RightXvalue
                LeftXvalue = RightXvalue - LeftXvalue
                RightXvalue = RightXvalue - LeftXvalue
            End If
            ''//To Verify whether the PortSymbol has PORT_NAME attribute Definition
            Dim blkReferenceId As ObjectId = MainEntity.AttributeCollection.Item(3)
            Dim blkDefn As AttributeReference = acTrans.GetObject(blkReferenceId, OpenMode.ForRead)
            Dim PortNameText As String = CType(blkDefn, DBText).TextString.Trim

            Dim acBlkTblRecEnum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator
            While acBlkTblRecEnum.MoveNext
                Dim ent As DBObject = acTrans.GetObject(acBlkTblRecEnum.Current, OpenMode.ForRead)

                If TypeOf (ent) Is Line Then
                    Dim LineObj As Line = CType(ent, Line)
                    If LineObj.Layer.Equals("ISO_LIN_FLU") Then
                        Dim intPts As New Point3dCollection
                        ' The line and the port are both in the definition's own coordinates here,
                        ' so the intersection test needs no transform. OnBothOperands counts only
                        ' actual contact, not extensions of either entity.
                        LineObj.IntersectWith(MainEntity, Intersect.OnBothOperands, intPts, pt1, pt2)
                        If (intPts.Count > 0) Then

                            ''// verify  whether the port on the line is ly vertical or horizontal direction line
                            Dim maxpoint As Point3d = LineObj.StartPoint.TransformBy(BlkRef.BlockTransform)
                            Dim point As Point3d = LineObj.EndPoint.TransformBy(BlkRef.BlockTransform)
                            ' A line counts as vertical when its end X values differ by 0.1 or
                            ' less, and as horizontal by the same test on Y. Sloped lines classify
                            ' nothing.
                            If Math.Abs(maxpoint.X - point.X) <= 0.1 Then

                                ''//Check for TOP or Bottom direction
                                If TopYvalue > maxpoint.Y And TopYvalue > point.Y Then
                                    ' Top when the port's top is above both ends of a vertical
                                    ' line, bottom when its bottom is below both. The stored key
                                    ' is the port's insertion point in world coordinates.
                                    TopPortsDictionary.Add(MainEntity.Position.TransformBy(BlkRef.BlockTransform), PortNameText)
                                    Exit While
                                ElseIf BottomYValue < maxpoint.Y And BottomYValue < point.Y Then
                                    BottomPortsDictionary.Add(MainEntity.Position.TransformBy(BlkRef.BlockTransform), PortNameText)


                                    Exit While
                                End If
                            ElseIf Math.Abs(maxpoint.Y - point.Y) <= 0.1 Then

                                ''//Check for Right or Left direction
                                If RightXvalue > maxpoint.X And RightXvalue > point.X Then
                                    RightPortsDictionary.Add(MainEntity.Position.TransformBy(BlkRef.BlockTransform), PortNameText)


                                    Exit While
                                ElseIf LeftXvalue < maxpoint.X And LeftXvalue < point.X Then
                                    LeftPortsDictionary.Add(MainEntity.Position.TransformBy(BlkRef.BlockTransform), PortNameText)


                                    Exit While
                                End If
                            End If

                        End If
                    End If
                End If
            End While
        Next
    End Sub

    ''' <summary>
    '''  Check the port position Dictionary from selected entity exploded and inserted in modelspace
    ''' </summary>
    ''' <param name="PortCollection"></param>
    ''' <param name="acTrans"></param>
    ''' <remarks></remarks>
    Private Sub CheckPortPositionForExplodedBlock(ByVal PortCollection As ObjectIdCollection, ByVal acTrans As Transaction)
        ' World-coordinate version of the same test for ports selected directly. The lines come
        ' from SelectedEntities instead of a block definition, and positions are stored
        ' untransformed. The inner loop over the selection is left after the first classification,
        ' so each port lands in at most one dictionary.
        Dim pt1 As IntPtr = 0
        Dim pt2 As IntPtr = 0
        Dim RightXvalue As Double
        Dim LeftXvalue As Double
        Dim TopYvalue As Double
        Dim BottomYValue As Double
        For Each objId As ObjectId In PortCollection
            Dim objMainEntity As BlockReference = acTrans.GetObject(objId, OpenMode.ForRead)
            ''// calculate the outer envelop points of Port symbol reference 
            RightXvalue = objMainEntity.GeometryExtentsBestFit().MaxPoint.X
            LeftXvalue = objMainEntity.GeometryExtentsBestFit().MinPoint.X
            TopYvalue = objMainEntity.GeometryExtentsBestFit().MaxPoint.Y
            BottomYValue = objMainEntity.GeometryExtentsBestFit().MinPoint.Y
            ''//To Verify whether the PortSymbol has PORT_NAME attribute Definition
            Dim blkReferenceId As ObjectId = objMainEntity.AttributeCollection.Item(3)
            Dim blkDefn As AttributeReference = acTrans.GetObject(blkReferenceId, OpenMode.ForRead)
            Dim PortNameText As String = CType(blkDefn, DBText).TextString.Trim
            ' Needs SelectedEntities to still be set, which holds only while AddSymbolDragDrop
            ' runs.
            For Each objBrkRefId As ObjectId In SelectedEntities

                Dim objEnt As DBObject = acTrans.GetObject(objBrkRefId, OpenMode.ForRead)

                If TypeOf (objEnt) Is Line Then
                    Dim LineObj As Line = CType(objEnt, Line)
                    If LineObj.Layer.Equals("ISO_LIN_FLU") Then

                        Dim intPts As New Point3dCollection
                        LineObj.IntersectWith(objMainEntity, Intersect.OnBothOperands, intPts, pt1, pt2)
                        If (intPts.Count > 0) Then
                            ''//Verify whether the port on the line is ly vertical or horizontal direction line
                            Dim MainStartPoint As Point3d = LineObj.StartPoint
                            Dim MainEndPoint As Point3d = LineObj.EndPoint
                            ' Uses the same 0.1 tolerance as CheckPortPositionForBlockReference,
                            ' and a port touching only a sloped line is skipped.
                            If Math.Abs(MainStartPoint.X - MainEndPoint.X) <= 0.1 Then

                                ''//Check for TOP or Bottom direction
                                If TopYvalue > MainStartPoint.Y And TopYvalue > MainEndPoint.Y Then
                                    TopPortsDictionary.Add(objMainEntity.Position, PortNameText)
                                    Exit For
                                ElseIf BottomYValue < MainStartPoint.Y And BottomYValue < MainEndPoint.Y Then
                                    BottomPortsDictionary.Add(objMainEntity.Position, PortNameText)
                                    Exit For
                                End If
                            ElseIf Math.Abs(MainStartPoint.Y - MainEndPoint.Y) <= 0.1 Then

                                ''//Check for Right or Left direction
                                If RightXvalue > MainStartPoint.X And RightXvalue > MainEndPoint.X Then
                                    RightPortsDictionary.Add(objMainEntity.Position, PortNameText)
                                    Exit For
                                ElseIf LeftXvalue < MainStartPoint.X And LeftXvalue < MainEndPoint.X Then
                                    LeftPortsDictionary.Add(objMainEntity.Position, PortNameText)

                                    Exit For
                                End If
                            End If
                        End If
                    End If
                End If
            Next

        Next
    End Sub
    ''' <summary>
    ''' Get the minimum and maximum point of the drawing
    ''' </summary>
    ''' <param name="acDoc"></param>
    ''' <remarks></remarks>
    Private Sub GetBoundingBox(ByVal acDoc As Document)
        ' Fills minBoundryExt and maxBoundryExt from the visible model-space entities of acDoc,
        ' text included. When nothing is visible, the fields keep whatever they held. Its
        ' transaction is nested when the caller has one open, so it sees the caller's uncommitted
        ' changes.
        Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
            Using DocLock As DocumentLock = acDoc.LockDocument
                Try

                    Dim acBlkTbl As BlockTable
                    Dim Ent As Entity
                    Dim acBlkTblRec As BlockTableRecord
                    Dim acBlkTblRecEnum As BlockTableRecordEnumerator
                    ''// Open the Block table for read
                    acBlkTbl = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
                    acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    acBlkTblRecEnum = acBlkTblRec.GetEnumerator
                    Dim found As Boolean = True
                    While acBlkTblRecEnum.MoveNext
                        Ent = acTrans.GetObject(acBlkTblRecEnum.Current, OpenMode.ForRead)
                        If Ent.Visible Then

                            Dim oExt As Extents3d = Ent.GeometricExtents

                            If found = True Then
                                minBoundryExt(0) = oExt.MinPoint.X
                                minBoundryExt(1) = oExt.MinPoint.Y
                                maxBoundryExt(0) = oExt.MaxPoint.X
                                maxBoundryExt(1) = oExt.MaxPoint.Y
                                found = False
                            Else
                                If oExt.MinPoint.X <= minBoundryExt(0) Then
                                    minBoundryExt(0) = oExt.MinPoint.X
                                End If
                                If oExt.MinPoint.Y <= minBoundryExt(1) Then
                                    minBoundryExt(1) = oExt.MinPoint.Y
                                End If
                                If oExt.MaxPoint.X >= maxBoundryExt(0) Then
                                    maxBoundryExt(0) = oExt.MaxPoint.X
                                End If
                                If oExt.MaxPoint.Y >= maxBoundryExt(1) Then
                                    maxBoundryExt(1) = oExt.MaxPoint.Y
                                End If
                            End If

                        End If
                    End While
                    acBlkTblRec.DowngradeOpen()
                    acBlkTblRec.Dispose()
                    ''// Commit transaction
                    acTrans.Commit()
                Catch ex As Exception
                    ''// Abort the transaction
                    acTrans.Abort()
                Finally
                    acDoc.Editor.UpdateScreen()
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Insert item id in symbol
    ''' </summary>
    ''' <param name="acTrans"></param>
    ''' <param name="acDoc"></param>
    ''' <param name="Point"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function InsertItemID(ByVal acTrans As Transaction, ByVal acDoc As Document, ByVal Point As Point3d) As Boolean
        ' Brings the ItemID symbol into the new drawing. The library file is read into a side
        ' database and inserted as a block definition renamed ItemID, then referenced at Point.
        ' The reference is exploded so its ITEM# attribute definition lands in model space, and
        ' the reference is erased. The caller's transaction is used, so nothing is final until
        ' that commits. A missing file shows a message and returns False, and any other error is
        ' swallowed and also returns False.
        Dim IsInserted As Boolean
        Dim oCUtility As New HyDrawCAD2024_Utility.CUtility()
        ''// Get the Symbol Library path
        Dim strItemIDPath As String = oCUtility.SymbolLibraryPath & "\Miscellaneous Symbols\dwg\ItemID.dwg"
        If File.Exists(strItemIDPath) = False Then
            MsgBox(resManager.GetString("ItemIDNotExistInLibrary"), MsgBoxStyle.OkOnly, Me.Text)
            Return False
        Else
            Try

                Dim acBlkTbl As BlockTable
                Dim acBlkTblRec As BlockTableRecord
                ''// Open the Block table for read
                acBlkTbl = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
                acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                Dim blockId As New Autodesk.AutoCAD.DatabaseServices.ObjectId
                Dim oBlockRef As BlockReference
                Using acCurDb As Database = New Database(False, True)
                    ''//Read the DWG file into a side database
                    acCurDb.ReadDwgFile(strItemIDPath, IO.FileShare.Read, True, "")

                    ''//Insert the drawing into the target database
                    blockId = acDoc.Database.Insert(String.Empty, acCurDb, True)

                    ' Renames the definition created by Insert so the block carries a fixed name.
                    Dim ActiveEdt As BlockTableRecord = acTrans.GetObject(blockId, OpenMode.ForWrite)
                    ActiveEdt.Name = "ItemID"
                    ActiveEdt.DowngradeOpen()
                    ActiveEdt.Dispose()

                End Using

                oBlockRef = New BlockReference(Point, blockId)
                ''// Add the Itemid block
                acBlkTblRec.AppendEntity(oBlockRef)
                acTrans.AddNewlyCreatedDBObject(oBlockRef, True)
                ''// Explode the block to acess the attribute
                oBlockRef.ExplodeToOwnerSpace()
                ' Only the exploded pieces remain, because the temporary reference is erased.
                oBlockRef.Erase()

                acBlkTblRec.DowngradeOpen()
                acBlkTblRec.Dispose()
                IsInserted = True

            Catch

            End Try

        End If

        Return IsInserted
    End Function

    ''' <summary>
    ''' Save the drawing to the image 
    ''' </summary>
    ''' <param name="acTempDoc"></param>
    ''' <remarks></remarks>
    Private Sub SaveImage(ByVal acTempDoc As Document)

        ' Prepares the new drawing for the preview and captures it. Port name texts get height
        ' 2.0, the description text layer goes off, and everything turns monochrome with PORT_SYM
        ' off. Attribute definitions and solenoid texts are then erased while the extents of the
        ' remaining visible, non-text entities are measured. Those extents set the image size.
        ChangePortName(acTempDoc)

        ''// Re-Calculate the min and max point for entity available in drawing object space
        ''// after removing the monoptr entity

        ChangeSolinoidLayer(acTempDoc)

        ChangeSymbolToNonColor(acTempDoc)

        Dim DwgBoundingBoxMinimum() As Double = New Double(1) {}
        Dim DwgBoundingBoxMaximum() As Double = New Double(1) {}

        ''// Delete the Attribute definition entity objects from drawing
        ''// and get the New Boundry

        Using acTrans As Transaction = acTempDoc.Database.TransactionManager.StartTransaction()
            Using DocLock As DocumentLock = acTempDoc.LockDocument
                Dim acBlkTbl As BlockTable
                Dim Ent As Entity
                Dim acBlkTblRec As BlockTableRecord
                Dim acBlkTblRecEnum As BlockTableRecordEnumerator
                ''// Open the Block table for read
                acBlkTbl = acTrans.GetObject(acTempDoc.Database.BlockTableId, OpenMode.ForRead)
                acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                acBlkTblRecEnum = acBlkTblRec.GetEnumerator
                Try
                    Dim found As Boolean = True
                    While acBlkTblRecEnum.MoveNext
                        Ent = acTrans.GetObject(acBlkTblRecEnum.Current, OpenMode.ForRead)
                        ' Attribute definitions such as ITEM# are erased after SaveAs, so they
                        ' stay in the library .dwg but not in the image; the drawing is later
                        ' closed without saving.
                        If TypeOf Ent Is AttributeDefinition Then

                            ''//To remove extra attribute definition entities
                            Ent.UpgradeOpen()
                            Ent.Erase()
                        ElseIf TypeOf Ent Is DBText Then
                            ' Texts created by AddOrUpdateSolenoidID are removed. Other texts
                            ' stay, but as DBText they are left out of the extents.
                            If IsSolenoidTextEntity(CType(Ent, DBText)) Then
                                ''//To remove solenoid display tex
                                Ent.UpgradeOpen()
                                Ent.Erase()
                            End If
                        Else
                            ''//consider all visible entity to find min and max point
                            If Ent.Visible Then
                                Dim oExt As Extents3d = Ent.GeometricExtents

                                If found = True Then
                                    DwgBoundingBoxMinimum(0) = oExt.MinPoint.X
                                    DwgBoundingBoxMinimum(1) = oExt.MinPoint.Y
                                    DwgBoundingBoxMaximum(0) = oExt.MaxPoint.X
                                    DwgBoundingBoxMaximum(1) = oExt.MaxPoint.Y
                                    found = False

                                Else
                                    ''//Get the Min value point
                                    If oExt.MinPoint.X <= DwgBoundingBoxMinimum(0) Then
                                        DwgBoundingBoxMinimum(0) = oExt.MinPoint.X
                                    End If
                                    If oExt.MinPoint.Y <= DwgBoundingBoxMinimum(1) Then
                                        DwgBoundingBoxMinimum(1) = oExt.MinPoint.Y
                                    End If
                                    ''//get the Max value point
                                    If oExt.MaxPoint.X >= DwgBoundingBoxMaximum(0) Then
                                        DwgBoundingBoxMaximum(0) = oExt.MaxPoint.X
                                    End If
                                    If oExt.MaxPoint.Y >= DwgBoundingBoxMaximum(1) Then
                                        DwgBoundingBoxMaximum(1) = oExt.MaxPoint.Y
                                    End If

                                End If

                            End If
                        End If
                    End While
                    acBlkTblRec.DowngradeOpen()
                    acBlkTblRec.Dispose()
                    acTrans.Commit()
                Catch ex As Exception
                    acTrans.Abort()
                End Try
            End Using
        End Using


        acTempDoc.Editor.Regen()
        Dim GifWidth, GifHeight, TempSaveDwgBackgroundColor As UInteger
        Dim oldSmoothingValue As Object

        ' Assigning a Double to a UInteger rounds to the nearest whole number. A box of 60 by 20
        ' gives 60 and 20, and 234 and 78 after the 3.9 factor.
        GifWidth = Math.Abs(DwgBoundingBoxMaximum(0) - DwgBoundingBoxMinimum(0))
        GifHeight = Math.Abs(DwgBoundingBoxMaximum(1) - DwgBoundingBoxMinimum(1))

        ''// adjust due to black and white images of extraction
        GifWidth = CType(GifWidth * 3.9, UInteger)
        GifHeight = CType(GifHeight * 3.9, UInteger)

        ''//Maximum of 256x256 size
        If (GifWidth > 256) Then
            ' Widths above 256 are capped at 256, and the height is scaled by the same ratio, so
            ' 390 by 117 becomes 256 by 77. Widths below 116 are raised to 116 without changing
            ' the height.
            GifHeight = CType(GifHeight * 256 / GifWidth, UInteger)
            GifWidth = 256

        ElseIf GifWidth < 116 Then
            GifWidth = 116

        End If

        ' The height is at least 40, so a 10 by 4 box gives 39 and 16 and ends as 116 by 40.
        If (GifHeight < 40) Then
            GifHeight = 40

        End If

        ''//Generate Images and thumbnail

        Try
            ' Get the current background color from the preferences
            TempSaveDwgBackgroundColor =
                CUInt(Autodesk.AutoCAD.ApplicationServices.
                Application.Preferences.Display.GraphicsWinModelBackgrndColor)

            ' Set the background color to white
            Autodesk.AutoCAD.ApplicationServices.
                Application.Preferences.Display.
                GraphicsWinModelBackgrndColor = System.Convert.ToUInt32(ColorTranslator.ToOle(Color.White))

        Catch
        End Try

        ' The old LINESMOOTHING value is kept and restored right after
        ' ManageSubSystem.CaptureImage. The background preference was switched to white just
        ' before this, with failures ignored, and it is restored last.
        oldSmoothingValue = AcadApp.GetSystemVariable("LINESMOOTHING")

        ''///Disable line smoothing while capturing the image
        AcadApp.SetSystemVariable("LINESMOOTHING", 0)

        ''// 13 Dec, 2011: [Capture with maximized window]
        ManageSubSystem.CaptureImage(GifWidth, GifHeight)
        ' Restored before the background colour, in the reverse order of the changes.
        AcadApp.SetSystemVariable("LINESMOOTHING", oldSmoothingValue)

        ' Set the preference back to what it was
        Try
            Autodesk.AutoCAD.ApplicationServices.Application.Preferences.Display.GraphicsWinModelBackgrndColor = TempSaveDwgBackgroundColor
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Check whether the Entity contains the solenoid function
    ''' </summary>
    ''' <param name="blkEntity"></param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Private Function IsSolenoidTextEntity(ByVal blkEntity As DBText) As Boolean
        ' Recognises texts made by AddOrUpdateSolenoidID. Among the 1001 application names on the
        ' text, any name containing ID or Function counts, case-sensitively, when the text has
        ' xdata registered under it. Text without xdata, or with other application names only,
        ' returns False.
        If Not blkEntity.XData Is Nothing Then
            Dim BufferResult As ResultBuffer = blkEntity.XData
            Dim ResultBufferEnum As ResultBufferEnumerator = BufferResult.GetEnumerator
            While ResultBufferEnum.MoveNext()
                Dim current As TypedValue = ResultBufferEnum.Current
                If current.TypeCode = 1001 Then
                    If current.Value.ToString.Contains("ID") Then
                        Dim IsSolExist As ResultBuffer = blkEntity.GetXDataForApplication(current.Value.ToString)
                        If Not IsSolExist Is Nothing Then
                            Return True
                        End If
                    End If
                    If current.Value.ToString.Contains("Function") Then

                        Dim IsSolenoidFunction As ResultBuffer = blkEntity.GetXDataForApplication(current.Value.ToString)
                        If Not IsSolenoidFunction Is Nothing Then
                            Return True
                        End If
                    End If
                End If
            End While
        End If
        Return False
    End Function

    ''' <summary>
    ''' Change solenoid layer to off
    ''' </summary>
    ''' <param name="acTempDoc"></param>
    ''' <remarks></remarks>
    Private Sub ChangeSolinoidLayer(ByVal acTempDoc As Document)
        ' Turns off the first layer named ISO_TEX_DES_EU or ISO_TEX_DES_US so its texts are hidden
        ' in the preview. The loop stops at the first match, so when both layers exist only one of
        ' them is turned off.
        Using acTrans As Transaction = acTempDoc.Database.TransactionManager.StartTransaction()
            Using DocLock As DocumentLock = acTempDoc.LockDocument
                Try
                    ''// get the laer table object for read
                    Dim found As Boolean = False
                    Dim LayerTbl As LayerTable = acTrans.GetObject(acTempDoc.Database.LayerTableId, OpenMode.ForRead)
                    For Each oId As ObjectId In LayerTbl
                        Dim LayerRec As LayerTableRecord = acTrans.GetObject(oId, OpenMode.ForRead)
                        If (LayerRec.Name = "ISO_TEX_DES_EU") Or (LayerRec.Name = "ISO_TEX_DES_US") Then
                            found = True
                            LayerRec.UpgradeOpen()
                            LayerRec.IsOff = True
                            LayerRec.DowngradeOpen()
                            Exit For
                        End If
                    Next
                    acTrans.Commit()

                Catch ex As Exception
                    acTrans.Abort()
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Set the text height of the port name attributes
    ''' </summary>
    ''' <param name="acTemp"></param>
    ''' <remarks></remarks>
    Private Sub ChangePortName(ByVal acTemp As Document)

        ' Sets every PORT_NAME attribute of PORT references in model space to height 2.0 for the
        ' preview. The tag is compared case-sensitively and the block name case-insensitively.
        ' Model space stays open for read, and attributes are upgraded one at a time.
        Using DocLock As DocumentLock = acTemp.LockDocument
            Using acTrans As Transaction = acTemp.Database.TransactionManager.StartTransaction()
                Try

                    Dim acBlkTbl As BlockTable
                    Dim acBlkTblRec As BlockTableRecord
                    Dim acBlkTblRecEnum As BlockTableRecordEnumerator

                    ''//Open Block Table 
                    acBlkTbl = acTrans.GetObject(acTemp.Database.BlockTableId, OpenMode.ForRead)

                    ''//Block Table Record
                    acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)
                    acBlkTblRecEnum = acBlkTblRec.GetEnumerator

                    While acBlkTblRecEnum.MoveNext
                        Dim ent As DBObject = acTrans.GetObject(acBlkTblRecEnum.Current, OpenMode.ForRead)

                        If TypeOf (ent) Is BlockReference Then
                            Dim blkRef As BlockReference = CType(ent, BlockReference)
                            If blkRef.Name.ToUpper = "PORT" Then

                                ''// Read each attribute reference object on the port name and verify whether it is port name of the component
                                For Each oAttributeId As Autodesk.AutoCAD.DatabaseServices.ObjectId In blkRef.AttributeCollection
                                    Dim oAttRef As Autodesk.AutoCAD.DatabaseServices.AttributeReference
                                    oAttRef = acTrans.GetObject(oAttributeId, OpenMode.ForRead)

                                    If oAttRef.Tag = "PORT_NAME" Then
                                        oAttRef.UpgradeOpen()
                                        CType(oAttRef, DBText).Height = 2.0
                                        oAttRef.DowngradeOpen()
                                    End If
                                Next
                            End If
                        End If
                    End While
                    acTrans.Commit()

                Catch ex As Exception
                    acTrans.Abort()
                End Try
            End Using
        End Using
    End Sub
    ''' <summary>
    ''' Set the Selected combo box index from the property grid as per user selection 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ComboCompType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboCompType.SelectedIndexChanged
        ' Both handlers keep ComponentType equal to the combo text, so changes made from code in
        ' ComboSymbolType_SelectedIndexChanged reach it as well as user picks.
        ComponentType = ComboCompType.Text
    End Sub

    ''' <summary>
    ''' Get the Entered Text from the property grid for the Type 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ComboCompType_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboCompType.TextChanged
        ComponentType = ComboCompType.Text
    End Sub

    ''' <summary>
    ''' Add symbol and close the form on ok button click
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        ''// Edit box is enabled only when the form close.
        ManageSubSystem.IsOpenForEdit = True

        ' The form is hidden rather than closed while the command prompts in the drawing;
        ' AddSymbolDragDrop may show it again after a cancelled prompt.
        Me.Visible = False
        ''// set focus to cad window
        Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView()
        ManageSubSystem.ComponentType = ComponentType
        ' Runs the whole command synchronously. Once it returns, the flag is set and the form
        ' closed, whatever happened inside it.
        AddSymbolDragDrop()
        SelectSymbolInLV = True

        Me.Close()
    End Sub

    ''' <summary>
    ''' Position the form as per the screen.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub FAddSymbol_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' Moves the form to a screen position once it has been shown.
        HyDrawCAD2024_Utility.CUtility.GetFormLocationAsPerScreen(Me)
    End Sub

    ''' <summary>
    ''' Close the form on cancel button click
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' False tells FromClose listeners that no symbol should be selected.
        SelectSymbolInLV = False
        Me.Close()
    End Sub

End Class
