Imports System.Resources
Imports VestLocalization
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Media
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.DatabaseServices.Filters
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports System.Data.SqlClient
Imports System
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Windows
Imports System.IO.Directory
Imports System.Collections.Generic
Imports HyDrawCAD2024_Utility
Imports ObvaRia
Imports TalvaBex
Imports HyDrawCAD_CommonFunction
Imports HyDrawCAD_PropertyManager
Imports HyDrawCAD_Exception

''' <summary>
''' The form is reached through GetInstance and driven by the OK button. AddSymbolDragDrop reads the
''' user's selection and copies it into a new drawing, where it is reshaped, saved under a GUID name
''' and recorded. The same drawing then gives the preview and is discarded, and the selection may be
''' replaced by the new block. The private fields below carry data between the helper methods within
''' one run, so the helpers depend on being called in the order AddSymbolDragDrop uses.
''' </summary>
Public Class AddSymbol

    ''' <summary>
    ''' Built in AddSymbol_Load. Every message and both combo handlers read it, so Load has to run
    ''' before any combo index changes.
    ''' </summary>
    Dim resManager As ResManager
    ''' <summary>
    ''' Set to the active drawing at the start of each add and set back to that drawing after the
    ''' new one is closed. Helpers that use it (GetBasePoint, CheckDuplicateSolenoidID,
    ''' GetInsertionPoint, InsertSymbolInDrawing) therefore work on the user's drawing, not on the
    ''' copy.
    ''' </summary>
    Private WithEvents oActiveDocument As Document
    Dim oDocsManager As DocumentCollection
    ''' <summary>
    ''' Kept equal to ComboCompType's text by its two change handlers. AddSymbolDragDrop stops with
    ''' a message while it equals the localized AllComponentTypes string.
    ''' </summary>
    Dim ComponentType As String = String.Empty
    Dim oSymbolProperty As SymbolProperty
    Dim ExistingCompType As String = String.Empty
    ''' <summary>
    ''' Object ids of the current selection, read by CheckDuplicateSolenoidID, GetInsertionPoint and
    ''' CheckPortPositionForExplodedBlock. AddSymbolDragDrop sets it back to Nothing when it
    ''' finishes normally, so these helpers only have data during an add.
    ''' </summary>
    Dim SelectedEntities() As ObjectId
    ''' <summary>
    ''' Raised from FormClosed with the flag and drawing name that are set after a successful add,
    ''' so a listener can select the new symbol.
    ''' </summary>
    Public Event FromClose(ByVal sender As Object, ByVal e As FormClosedEventArgs, ByVal SelectinLV As Boolean, ByVal SelectedDrawing As String)
    ''' <summary>
    ''' Keys are built as "Solenoid" plus a counter plus "ID" or "Function" and map to the attribute
    ''' text. SolAlignmentDictionary uses the same keys for a "HORIZONTAL|VERTICAL" pair.
    ''' SolPositionDictionary is keyed by the id text, or by the function key, and holds its position.
    ''' ReadSolenoidIDForComponent fills all three and the save step reads them. Nothing clears
    ''' them, so they last as long as the form instance.
    ''' </summary>
    Private SolDictionary As New Dictionary(Of String, String)
    Private SolAlignmentDictionary As New Dictionary(Of String, String)
    Private SolPositionDictionary As New Dictionary(Of String, Point3d)
    ''' <summary>
    ''' Written by GetBoundingBox as the lower-left and upper-right corners of the visible
    ''' model-space extents (index 0 is X, index 1 is Y). The item-ID placement reads them right
    ''' afterwards.
    ''' </summary>
    Dim minBoundryExt(1) As Double
    Dim maxBoundryExt(1) As Double
    ''' <summary>
    ''' Port positions in world coordinates, each mapped to the port's id text and grouped by the
    ''' side of the symbol the port sits on. The CheckPortPosition methods add to them, and
    ''' GetInsertionPoint reads them and then replaces all four with empty dictionaries.
    ''' Dictionary.Add throws if two ports on one side share a position.
    ''' </summary>
    Private TopPortsDictionary As New Dictionary(Of Point3d, String)
    Private BottomPortsDictionary As New Dictionary(Of Point3d, String)
    Private LeftPortsDictionary As New Dictionary(Of Point3d, String)
    Private RightPortsDictionary As New Dictionary(Of Point3d, String)
    ''' <summary>
    ''' Set only after a symbol has been recorded; handed to listeners through FromClose.
    ''' </summary>
    Dim SelectSymbolInLV As Boolean = False
    Dim SelectedDrawing As String = ""
    ''' <summary>
    ''' It stores the instance of obejct.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Shared myInstance As AddSymbol
    Dim MsgHeading As String = String.Empty
    Dim strDwgName As String = String.Empty
    ''' <summary>
    ''' Set by AddSymbolDragDrop while it builds the library folders. InsertSymbolInDrawing reads
    ''' them again, because it needs the folder, the file name and the data path of the drawing just
    ''' saved.
    ''' </summary>
    Dim DwgFilepath As String = String.Empty
    Dim strDataPath As String = String.Empty
    ''' <summary>
    ''' Lower-left corner of the selection (index 0 X, index 1 Y), filled by GetBasePoint. The
    ''' inserted symbol is moved to this point.
    ''' </summary>
    Dim ConvertToSymbolBasePoint(1) As Double

    ''' <summary>
    ''' Clearing the shared instance lets GetInstance build a fresh form next time, because a closed
    ''' modeless form is disposed and cannot be shown again.
    ''' </summary>
    Private Sub AddSymbol_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        myInstance = Nothing
        ManageSymbol.IsOpenForEdit = False
        RaiseEvent FromClose(sender, e, SelectSymbolInLV, SelectedDrawing)
    End Sub

    ''' <summary>
    ''' Lazily creates the single form instance, which stays shared until FormClosed resets
    ''' myInstance.
    ''' </summary>
    Friend Shared Function GetInstance() As AddSymbol
        If (myInstance Is Nothing) Then
            myInstance = New AddSymbol()
        End If
        Return myInstance
    End Function

    Private Sub AddSymbol_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        oActiveDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        oDocsManager = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager
        ' Created before the application combo is filled, because setting its SelectedIndex below
        ' raises ComboSymbolType_SelectedIndexChanged, which looks up strings through it.
        resManager = New ResManager
        MsgHeading = resManager.GetString("ManageSymbol")
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
        Dim oHyDrawGenData As New HyDrawGenData
        Dim dtApplication As System.Data.DataTable = oHyDrawGenData.GetApplications()
        oHyDrawGenData.Dispose()
        ComboSymbolType.Items.Clear()
        ' Only the first column of each application row is shown;
        ' ComboSymbolType_SelectedIndexChanged turns the name back into an id with
        ' GetApplicationID.
        For intLoopIndex As Integer = 0 To dtApplication.Rows.Count - 1 Step +1
            ComboSymbolType.Items.Add(dtApplication.Rows(intLoopIndex)(0))        'Add values in combo of Mechanical Applications
        Next
        ' Needs at least one application row; with an empty table, setting index 0 throws.
        ComboSymbolType.SelectedIndex = 0
        Visible = True
        ' Bound to the drawing that is active when the form loads; it is later asked whether each
        ' selected id is a valid symbol.
        oSymbolProperty = New SymbolProperty(oActiveDocument)
        ' The three check boxes restore the choices that AddSymbolDragDrop saved to My.Settings on
        ' the last add.
        chkSelectAll.Checked = My.Settings.SelectAll
        ChkInsertionPoint.Checked = My.Settings.InsertionPoint
        ChkConvert.Checked = My.Settings.ConvertToSymbol
        Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView()
    End Sub

    ''' <summary>
    ''' Rebuilds the component list whenever the application changes. The localized "None" entry
    ''' comes first, then column 1 of each component type that has symbols. The current
    ''' ManageSymbol.ComponentType is selected again, unless it is the "all component types" entry;
    ''' in that case "None" is chosen, because the add refuses the "all" value.
    ''' </summary>
    Private Sub ComboSymbolType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboSymbolType.SelectedIndexChanged
        Dim oComponentData As New ComponentData
        ComboCompType.Items.Clear()
        Dim oHyDrawGenData As New HyDrawGenData
        Dim lngAppID As Integer = oHyDrawGenData.GetApplicationID(ComboSymbolType.SelectedItem.ToString)
        oHyDrawGenData.Dispose()
        'Populate component as per application type.
        Dim dtComponentTypes As System.Data.DataTable = oComponentData.GetComponentTypesWithSymbol(lngAppID, False)
        oComponentData.Dispose()
        ComboCompType.Items.Add(resManager.GetString("None"))
        For intLoopIndex As Integer = 0 To dtComponentTypes.Rows.Count - 1 Step +1
            ComboCompType.Items.Add(dtComponentTypes.Rows(intLoopIndex)(1))
        Next
        If ManageSymbol.ComponentType.Trim = resManager.GetString("AllComponentTypes") Then
            ComboCompType.Text = resManager.GetString("None")
        Else
            ComboCompType.Text = ManageSymbol.ComponentType
        End If
    End Sub

    ''' <summary>
    ''' Copies solenoid data from a valid symbol's attributes before the block is exploded. Tags are
    ''' compared in upper case. A tag containing SOLENOID but not FUNCTION is an id, keyed
    ''' "Solenoid1ID", "Solenoid2ID" and so on. Any tag containing FUNCTION is a function text keyed
    ''' from 1 as well: the first is "Solenoid1Function", and if empty it is stored with the placeholder
    ''' "&lt;Solenoid1Function&gt;". Each entry also gets a position and a side pair from
    ''' GetTextAlignmentPosition.
    ''' </summary>
    Private Sub ReadSolenoidIDForComponent(ByVal acTrans As Transaction, ByVal blkRef As BlockReference)
        Dim strIDValue As String = String.Empty
        Dim IDCount As Integer = 0
        Dim FunctionCount As Integer = 0
        For Each attId As ObjectId In blkRef.AttributeCollection
            ' Defaults for this attribute. GetTextAlignmentPosition overwrites both through its
            ' ByRef parameters.
            Dim horizontalAlignment As String = "LEFT"
            Dim verticalAlignment As String = "BOTTOM"
            Dim acattRef As AttributeReference = acTrans.GetObject(attId, OpenMode.ForRead)
            If acattRef.Tag.ToUpper.Contains("SOLENOID") And (Not acattRef.Tag.ToUpper.Contains("FUNCTION")) Then
                strIDValue = acattRef.TextString

                IDCount = IDCount + 1
                SolDictionary.Add("Solenoid" & IDCount & "ID", acattRef.TextString)
                ' The position is keyed by the text value, so two ids with the same text would
                ' throw here. CheckDuplicateSolenoidID rejects such selections before this runs.
                SolPositionDictionary.Add(acattRef.TextString, acattRef.Position)

                GetTextAlignmentPosition(acTrans, blkRef, acattRef, verticalAlignment, horizontalAlignment, strIDValue)

                SolAlignmentDictionary.Add("Solenoid" & IDCount & "ID", horizontalAlignment & "|" & verticalAlignment)
            ElseIf acattRef.Tag.ToUpper.Contains("FUNCTION") Then
                Dim strFunction As String = "Solenoid" & FunctionCount + 1 & "Function"

                ' An empty function text gets a placeholder, so it still has a visible string
                ' when it is re-created as text.
                If acattRef.TextString Is Nothing Or acattRef.TextString = String.Empty Then
                    strIDValue = "<Solenoid" & FunctionCount + 1 & "Function" & ">"
                Else
                    strIDValue = acattRef.TextString
                End If
                FunctionCount = FunctionCount + 1
                SolDictionary.Add(strFunction, strIDValue) 'Add Function Value as "Empty" in stored dictionary
                SolPositionDictionary.Add(strFunction, acattRef.Position)

                GetTextAlignmentPosition(acTrans, blkRef, acattRef, verticalAlignment, horizontalAlignment, strIDValue)

                SolAlignmentDictionary.Add(strFunction, horizontalAlignment & "|" & verticalAlignment)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Decides which side of the parent symbol a text sits on by comparing the centres of their
    ''' geometric extents. Example: parent X extents 0 to 20 give centre 10; a text spanning X 12 to
    ''' 16 has centre 14, so Horizontal becomes RIGHT. Because of the &lt;= tests, a tie goes to
    ''' LEFT or BOTTOM. Attribute references can be passed because they derive from DBText.
    ''' </summary>
    Private Sub GetTextAlignmentPosition(ByVal acTrans As Transaction, ByVal ParentShape As BlockReference, ByVal SolShape As DBText, ByRef Vertical As String, ByRef Horizontal As String, ByVal IDText As String)
        Dim XvalueofComp As Double = (ParentShape.GeometricExtents.MaxPoint.X + ParentShape.GeometricExtents.MinPoint.X) / 2
        Dim YvalueofComp As Double = (ParentShape.GeometricExtents.MaxPoint.Y + ParentShape.GeometricExtents.MinPoint.Y) / 2

        Dim XvalueofSol As Double
        Dim YvalueofSol As Double

        ' Empty text has no usable extents. The placeholder is written temporarily to measure it,
        ' then the text is emptied again and the object returned to read mode.
        If SolShape.TextString Is Nothing Or SolShape.TextString = String.Empty Then
            SolShape.UpgradeOpen()
            SolShape.TextString = IDText
            XvalueofSol = (SolShape.GeometricExtents.MaxPoint.X + SolShape.GeometricExtents.MinPoint.X) / 2
            YvalueofSol = (SolShape.GeometricExtents.MaxPoint.Y + SolShape.GeometricExtents.MinPoint.Y) / 2
            SolShape.TextString = String.Empty

            SolShape.DowngradeOpen()
        Else
            XvalueofSol = (SolShape.GeometricExtents.MaxPoint.X + SolShape.GeometricExtents.MinPoint.X) / 2
            YvalueofSol = (SolShape.GeometricExtents.MaxPoint.Y + SolShape.GeometricExtents.MinPoint.Y) / 2
        End If

        If XvalueofSol <= XvalueofComp Then
            Horizontal = "LEFT"
        Else
            Horizontal = "RIGHT"
        End If

        If YvalueofSol <= YvalueofComp Then
            Vertical = "BOTTOM"
        Else
            Vertical = "TOP"
        End If

    End Sub

    ''' <summary>
    ''' Creates a DBText in model space of acTempDoc: height 2.5, colour index 2, at the given
    ''' position. It is tagged with XData under an application name equal to oTag, so
    ''' IsSolenoidTextEntity can later recognise it by the ID or Function in that name. It runs in
    ''' its own transaction under its own lock. Any failure aborts that transaction and is
    ''' swallowed, so the caller sees no error and the text is simply missing.
    ''' </summary>
    Private Function AddOrUpdateSolenoidID(ByVal acTempDoc As Document, ByVal oTag As String, ByVal Propvalue As String, ByVal show As Boolean, ByVal alignment As String, ByVal oExistingPosition As Point3d) As Object
        Dim dwgEnt As Entity = Nothing
        Dim heightOut As Double = 2.5

        Try
            Using acDocLock As DocumentLock = acTempDoc.LockDocument
                Dim acTrans As Transaction = acTempDoc.Database.TransactionManager.StartTransaction()
                Try
                    Dim acBlkTbl As BlockTable
                    Dim DBTextObj As DBText = Nothing
                    acBlkTbl = acTrans.GetObject(acTempDoc.Database.BlockTableId, OpenMode.ForRead)
                    Dim acBlkTblRec As BlockTableRecord
                    acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    Dim oEnum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator
                    DBTextObj = New DBText
                    DBTextObj.SetDatabaseDefaults()
                    DBTextObj.Height = heightOut
                    DBTextObj.Rotation = 0.0
                    DBTextObj.TextString = Propvalue
                    DBTextObj.ColorIndex = 2
                    DBTextObj.Position = oExistingPosition


                    ' XData starts with the registered application name (group 1001) followed by
                    ' its values. The last value is a 32-bit integer (group 1071) that carries the
                    ' show flag.
                    Dim resultBuffer As ResultBuffer = New ResultBuffer
                    resultBuffer.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, oTag))
                    resultBuffer.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, "a"))
                    resultBuffer.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, "b"))
                    resultBuffer.Add(New TypedValue(1071, If(show, 1, 0))) 'if false hide in plot and true show in plot and print

                    ' Create a RegApp table record if necessary
                    Dim acRegAppTbl As RegAppTable
                    ' AutoCAD rejects XData whose application name is not registered, so the
                    ' RegApp record is added first when it is missing.
                    acRegAppTbl = acTempDoc.Database.RegAppTableId.GetObject(OpenMode.ForWrite)

                    If Not acRegAppTbl.Has(oTag) Then
                        Dim acRegAppTblRec As New RegAppTableRecord
                        acRegAppTblRec.Name = oTag

                        acRegAppTbl.Add(acRegAppTblRec)
                        acTrans.AddNewlyCreatedDBObject(acRegAppTblRec, True)
                    End If
                    acRegAppTbl.DowngradeOpen()
                    acRegAppTbl.Dispose()
                    DBTextObj.XData = resultBuffer

                    acBlkTblRec.AppendEntity(DBTextObj)

                    acTrans.AddNewlyCreatedDBObject(DBTextObj, True)
                    acBlkTblRec.DowngradeOpen()
                    acBlkTblRec.Dispose()
                    acTrans.Commit()
                Catch ex As System.Exception
                    acTrans.Abort()
                Finally
                    acTempDoc.Editor.UpdateScreen()
                    acTrans.Dispose()
                End Try

            End Using
        Catch ex As System.Exception

        End Try

        Return dwgEnt
    End Function

    ''' <summary>
    ''' Erases every attribute definition inside the block definition used by BlkRef, so the later
    ''' ExplodeToOwnerSpace produces none from it. The caller passes the copy in the new drawing, so
    ''' the definition in the user's drawing is untouched.
    ''' </summary>
    Private Sub DeleteDisplayText(ByVal acTrans As Transaction, ByRef BlkRef As BlockReference)

        Dim oBlockDef As BlockTableRecord = acTrans.GetObject(BlkRef.BlockTableRecord, OpenMode.ForWrite)
        Dim beEnum As BlockTableRecordEnumerator = oBlockDef.GetEnumerator()

        While beEnum.MoveNext()
            Dim dbObject As DBObject = acTrans.GetObject(beEnum.Current, OpenMode.ForWrite)
            If TypeOf dbObject Is AttributeDefinition Then
                dbObject.Erase()
            End If
        End While
        oBlockDef.DowngradeOpen()
        oBlockDef.Dispose()
    End Sub

    ''' <summary>
    ''' Returns True when the selection would give one symbol two equal solenoid ids. Detection
    ''' relies on Dictionary.Add throwing on a duplicate key. All texts go into one dictionary:
    ''' loose DBText entities whose XData mentions SOLENOID, and, when exactly one valid symbol is
    ''' selected, the id attributes of that valid symbol. Example: a tagged loose
    ''' text "Y1" plus a symbol attribute "Y1" throws on the second Add and sets the flag.
    ''' </summary>
    Private Function CheckDuplicateSolenoidID(ByVal ValidSymbolCount As Integer) As Boolean
        Dim acTrans As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction()
        Dim SolenoidIDDictionary As New Dictionary(Of String, String)
        Dim ExHasTextProperty As Boolean = False
        Try
            For i As Integer = 0 To SelectedEntities.Length - 1
                Dim acObj As Entity = acTrans.GetObject(SelectedEntities(i), OpenMode.ForRead)
                If TypeOf acObj Is DBText Then
                    Dim textObject As DBText = DirectCast(acObj, DBText)

                    Try
                        Dim rbExtension As ResultBuffer = textObject.XData
                        If rbExtension IsNot Nothing Then
                            Dim resultArray As ResultBufferEnumerator = rbExtension.GetEnumerator()
                            While resultArray.MoveNext()
                                Dim tvalue As TypedValue = resultArray.Current
                                ' Any XData value containing SOLENOID in upper case marks the
                                ' text. The loop stops at the first match, so each text is added
                                ' once.
                                If tvalue.Value.ToString().ToUpper.Contains("SOLENOID") Then
                                    SolenoidIDDictionary.Add(textObject.TextString, textObject.TextString)
                                    Exit While
                                End If
                            End While
                        End If
                    Catch ex As Exception
                        ExHasTextProperty = True
                        Exit For
                    End Try
                End If
            Next
            'End Checking for solenoid ID from Dbtext entity

            'Checking Solenoid ID from Attribute Reference of Valid Syymbol 
            If ValidSymbolCount = 1 And Not ExHasTextProperty Then
                ' Only the valid symbol in the selection is examined; the outer Exit For then
                ' ends the scan.
                For i As Integer = 0 To SelectedEntities.Length - 1
                    Dim acObj As Entity = acTrans.GetObject(SelectedEntities(i), OpenMode.ForRead)
                    If TypeOf acObj Is BlockReference AndAlso oSymbolProperty.IsValidSymbol(SelectedEntities(i)) Then
                        Dim oBlkRef As BlockReference = acObj
                        Dim acAttColl As AttributeCollection = oBlkRef.AttributeCollection
                        For Each objId As ObjectId In acAttColl
                            Dim acattRef As AttributeReference = acTrans.GetObject(objId, OpenMode.ForRead)
                            Try
                                If acattRef.Tag.ToUpper.Contains("SOLENOID") And (Not acattRef.Tag.ToUpper.Contains("FUNCTION")) Then
                                    SolenoidIDDictionary.Add(acattRef.TextString, acattRef.Tag)
                                End If
                            Catch ex As Exception
                                ExHasTextProperty = True
                                Exit For
                            End Try

                        Next
                        Exit For
                    End If
                Next
            End If
            'End Checking Solenoid ID from Attribute Reference

            acTrans.Commit()
        Catch ex As Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try

        Return ExHasTextProperty
    End Function

#Region "Adding AutoCAD Symbol to library"
    ''' <summary>
    ''' Drop symbol
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub AddSymbolDragDrop()
        ' Runs the whole add after the form is hidden. It takes a selection and validates it: at
        ' most one valid symbol, no repeated solenoid id, and a concrete component type. It then
        ' decides the insertion point and writes the geometry into a new drawing created from the
        ' metric template. There the geometry is normalised, saved under a GUID name and recorded.
        ' That drawing is then used for the preview and discarded, and the selection can be
        ' replaced by the new block.
        Dim oUtility As New CUtility
        oActiveDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim oOrigDoc As Document = oActiveDocument
        Dim objectIdColl As New ObjectIdCollection
        Dim ValidSymbolCount As Integer = 0

        Try
            ' Clearing the pickfirst set first makes GetSelection prompt afresh instead of reusing
            ' what was already highlighted. If the call fails, the add is silently abandoned.
            oActiveDocument.Editor.SetImpliedSelection(CType(Nothing, ObjectId()))
        Catch ex As Exception
            Exit Sub
        End Try

        Dim oPrSelOpt As New PromptSelectionOptions
        oPrSelOpt.MessageForAdding = resManager.GetString("SelectSymbolToAdd")
        oPrSelOpt.AllowDuplicates = False
        oPrSelOpt.SingleOnly = False
        Dim prSelRes As PromptSelectionResult
        ' Select All takes every entity in the drawing without prompting.
        If chkSelectAll.CheckState = CheckState.Checked Then
            prSelRes = oActiveDocument.Editor.SelectAll()
        Else
            prSelRes = oActiveDocument.Editor.GetSelection(oPrSelOpt)
        End If

        If prSelRes.Status = PromptStatus.OK Then
            SelectedEntities = prSelRes.Value.GetObjectIds()
            ' The chosen ids are made the implied selection again, so they stay highlighted while
            ' the user picks an insertion point.
            oActiveDocument.Editor.SetImpliedSelection(SelectedEntities)
            oActiveDocument.Editor.UpdateScreen()
            oActiveDocument.Editor.Regen()
        Else
            Visible = True
            Exit Sub
        End If

        If Not SelectedEntities Is Nothing Then
            ' Each id is counted when SymbolProperty calls it a valid symbol. Every id is copied
            ' into objectIdColl, the collection later written to the new drawing and erased on
            ' conversion.
            For Each objID As ObjectId In SelectedEntities
                'To check selected objectid is symbol is validsymbol if it is (mean it is symbol) then 
                'Validsymbolcount increment. Later we can check that if there are more than one symbol then not to pass
                'Valid solenoidid values(HYDRA - 1044)
                If oSymbolProperty.IsValidSymbol(objID) Then ValidSymbolCount += 1
                objectIdColl.Add(objID)
            Next
        End If

        ' The check box states are saved before validation, so they persist even if the add is
        ' rejected below.
        My.Settings.SelectAll = chkSelectAll.Checked
        My.Settings.InsertionPoint = ChkInsertionPoint.Checked
        My.Settings.ConvertToSymbol = ChkConvert.Checked
        My.Settings.Save()
        Dim ExHasTextProperty = CheckDuplicateSolenoidID(ValidSymbolCount)

        ' Three guards in order: more than one valid symbol, then a repeated solenoid id, then the
        ' AllComponentTypes entry. Each shows its own message in the matching Else at the end.
        If ValidSymbolCount <= 1 Then
            If Not ExHasTextProperty Then
                If Not ComponentType.Equals(resManager.GetString("AllComponentTypes")) Then
                    Dim oYesNo As MsgBoxResult = Nothing
                    Dim ptInsPt As Point3d
                    ' With the box ticked, the user picks the base point, and cancelling ends the
                    ' add. Otherwise GetInsertionPoint derives the point from ports or from the
                    ' selection's centre.
                    If ChkInsertionPoint.CheckState = CheckState.Checked Then
                        Dim ptRes As PromptPointResult = Nothing
                        Dim ptOpts As PromptPointOptions = New PromptPointOptions(vbLf & resManager.GetString("SpecifyInsertionPoint"))
                        ptRes = oActiveDocument.Editor.GetPoint(ptOpts)
                        If ptRes.Status = PromptStatus.OK Or ptRes.Status = PromptStatus.Keyword Then
                            Visible = True
                            MiscMethods.acedPostCommandPrompt()
                            ptInsPt = ptRes.Value
                            ptOpts.BasePoint = ptInsPt
                            ptOpts.UseBasePoint = True
                        Else
                            Visible = True
                            Exit Sub
                        End If
                    Else
                        ptInsPt = GetInsertionPoint(ValidSymbolCount)
                    End If

                    Dim ptMin(1) As Double
                    Dim ptMax(1) As Double
                    Dim strGifFolder As String
                    ' The drawing folder is <symbol library path>\<library
                    ' SymbolLibraryPath>\Symbols\001\001dwg\ and the preview folder is
                    ' ...\001gif\; each missing level is created. The data path points at the
                    ' library database under <library name>\MenuData. Only the first library row
                    ' is read.
                    Dim strDBName As String = oUtility.SymbolLibraryPath
                    Dim oHyDrawGenData As New HyDrawGenData
                    Dim dtLibraryDetail As System.Data.DataTable = oHyDrawGenData.GetLibraryDetail(ManageSymbol.LibraryID)
                    oHyDrawGenData.Dispose()
                    Dim strTemp As String = strDBName & "\" & dtLibraryDetail.Rows(0)("SymbolLibraryPath") & "\Symbols"
                    strDataPath = oUtility.SymbolLibraryPath & "\" & dtLibraryDetail.Rows(0)("LibraryName") & "\MenuData\" & dtLibraryDetail.Rows(0)("DataBaseName")
                    Dim strDwgPath As String = strTemp
                    If Not System.IO.Directory.Exists(strDwgPath) Then
                        System.IO.Directory.CreateDirectory(strDwgPath)
                    End If
                    strDwgPath = strDwgPath & "\001"
                    If Not System.IO.Directory.Exists(strDwgPath) Then
                        System.IO.Directory.CreateDirectory(strDwgPath)
                    End If
                    strGifFolder = strDwgPath & "\001gif\"
                    DwgFilepath = strDwgPath & "\001dwg\"
                    If Not System.IO.Directory.Exists(strGifFolder) Then
                        System.IO.Directory.CreateDirectory(strGifFolder)
                    End If

                    If Not System.IO.Directory.Exists(DwgFilepath) Then
                        System.IO.Directory.CreateDirectory(DwgFilepath)
                    End If

                    Dim strFilePath As String = String.Empty

                    ' A new upper-case GUID names both the drawing and the preview file, so
                    ' repeated adds never collide.
                    strDwgName = System.Guid.NewGuid.ToString.ToUpper(resManager.GetEnCurrentCulture)
                    ManageSymbol.strGifFilename = strGifFolder & strDwgName & ".gif"
                    strFilePath = DwgFilepath & strDwgName & ".dwg"

                    ' Read from the user's drawing. Only DrawingUnit is used, to decide the metric
                    ' scaling below.
                    Dim oSettings As Settings = CUtility.ReadData(oActiveDocument)
                    Dim intScaleFactor As Double = 1
                    Try
                        Dim DrwDoc As Document = Nothing

                        Try
                            oDocsManager = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager
                            ' The template is first opened by name alone. If that throws, the copy
                            ' in the local settings folder is tried. If that copy is missing,
                            ' DrwDoc stays Nothing and the failure surfaces in the outer catch as
                            ' a message box.
                            DrwDoc = oDocsManager.Add("HyDraw Metric.dwt")
                        Catch ex1 As Exception
                            Dim strFilepath1 As String = oUtility.LocalSettingsPath & "\HyDraw Metric.dwt"
                            oUtility = Nothing
                            If File.Exists(strFilepath1) = True Then
                                DrwDoc = oDocsManager.Add(strFilepath1)
                            End If

                        End Try

                        Dim acSymPrpty As New SymbolProperty(DrwDoc)
                        Dim Db As Database = DrwDoc.Database
                        ' One transaction covers the edits to the new drawing. Helpers called
                        ' inside it start nested transactions on the same database, and these
                        ' commit into it. The abort in the catch rolls back whatever has not been
                        ' saved.
                        Dim acTrans As Transaction = DrwDoc.Database.TransactionManager.StartTransaction

                        Dim acDocLock As DocumentLock = DrwDoc.LockDocument
                        Dim oSymLibData1 As SymbolLibraryData = Nothing
                        Dim exSave As System.Exception = Nothing
                        Try

                            ' Wblock copies the selected entities, with whatever they reference,
                            ' from the user's drawing into the new database, using the insertion
                            ' point as base point. Replace overwrites records of the same name
                            ' that the template already has.
                            oActiveDocument.Database.Wblock(Db, objectIdColl, ptInsPt, DuplicateRecordCloning.Replace)
                            DrwDoc.Editor.Regen()

                            ' Stores the GUID name in the new drawing, so strDwgName must already
                            ' be set, as it is above.
                            AddExtensionData(DrwDoc)
                            'Delete component and erase attached balloon/jumper attributes
                            Dim oBlockTable As BlockTable = acTrans.GetObject(Db.BlockTableId, OpenMode.ForRead)
                            Dim oBlockTableRecord As BlockTableRecord = acTrans.GetObject(oBlockTable(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                            Dim objEnumerator As BlockTableRecordEnumerator = oBlockTableRecord.GetEnumerator
                            Dim ITEMIDObject As ObjectId = Nothing

                            ' With exactly one valid symbol, its solenoid data is read, its
                            ' attribute definitions are dropped, and the block is exploded into
                            ' loose model-space geometry. Only the first valid reference found is
                            ' handled; references that are not valid symbols are returned to read
                            ' mode.
                            If ValidSymbolCount = 1 Then
                                While objEnumerator.MoveNext()
                                    Dim oBlkEntity As Entity = acTrans.GetObject(objEnumerator.Current, OpenMode.ForWrite)
                                    'Delete Component
                                    If TypeOf oBlkEntity Is BlockReference Then
                                        Dim oBlockReference As BlockReference = DirectCast(oBlkEntity, BlockReference)
                                        ' The copy is checked with a SymbolProperty bound to the
                                        ' new drawing, because its ids differ from those in the
                                        ' user's drawing.
                                        If acSymPrpty.IsValidSymbol(oBlockReference) Then
                                            ReadSolenoidIDForComponent(acTrans, oBlockReference)
                                            'Delete Display text of component
                                            DeleteDisplayText(acTrans, oBlockReference)
                                            oBlockReference.ExplodeToOwnerSpace()
                                            oBlockReference.Erase()
                                            Exit While
                                        Else
                                            oBlkEntity.DowngradeOpen()
                                        End If
                                    End If
                                End While
                            End If
                            ' Second pass over model space. It remembers an attribute definition
                            ' tagged ITEM# if one exists, and it grows a 2D box from the extents
                            ' of every other visible entity. That box feeds the small-size test
                            ' for metric drawings below.
                            Dim IsFirstTime As Boolean = True
                            Try
                                objEnumerator = oBlockTableRecord.GetEnumerator
                                While objEnumerator.MoveNext()
                                    Dim oBlkEntity As Entity = acTrans.GetObject(objEnumerator.Current, OpenMode.ForRead)
                                    If TypeOf oBlkEntity Is AttributeDefinition Then
                                        Dim ATT_DEF As AttributeDefinition = oBlkEntity
                                        If ATT_DEF.Tag = "ITEM#" Then
                                            ITEMIDObject = ATT_DEF.ObjectId
                                        End If
                                    ElseIf oBlkEntity.Visible = True Then
                                        Dim Ext3D As Extents3d = oBlkEntity.GeometricExtents
                                        If IsFirstTime Then
                                            ptMin(0) = Ext3D.MinPoint.X
                                            ptMin(1) = Ext3D.MinPoint.Y
                                            ptMax(0) = Ext3D.MaxPoint.X
                                            ptMax(1) = Ext3D.MaxPoint.Y
                                            IsFirstTime = False
                                        Else
                                            If Ext3D.MinPoint.X <= ptMin(0) Then
                                                ptMin(0) = Ext3D.MinPoint.X
                                            End If
                                            If Ext3D.MinPoint.Y <= ptMin(1) Then
                                                ptMin(1) = Ext3D.MinPoint.Y
                                            End If

                                            If Ext3D.MaxPoint.X >= ptMax(0) Then
                                                ptMax(0) = Ext3D.MaxPoint.X
                                            End If
                                            If Ext3D.MaxPoint.Y >= ptMax(1) Then
                                                ptMax(1) = Ext3D.MaxPoint.Y
                                            End If
                                        End If
                                    End If
                                    oBlkEntity.Dispose()
                                End While
                            Catch exp As Exception
                                MsgBox(exp.Message)
                            End Try

                            ' The first block named PORT sets the scale factor to the absolute
                            ' value of its X scale; a port inserted at scale 25.4 gives a factor
                            ' of 25.4.
                            Dim PortHasScale As Boolean = False
                            objEnumerator = oBlockTableRecord.GetEnumerator
                            'is there any port block exist in drawing?
                            While objEnumerator.MoveNext()
                                Dim oBlkEntity As Entity = acTrans.GetObject(objEnumerator.Current, OpenMode.ForRead)
                                If TypeOf oBlkEntity Is BlockReference Then
                                    Dim oblkRef As BlockReference = oBlkEntity
                                    If oblkRef.Name.ToUpper = "PORT" Then
                                        intScaleFactor = Math.Abs(oblkRef.ScaleFactors.X)
                                        PortHasScale = True
                                        Exit While
                                    End If
                                End If
                            End While
                            ' For imperial drawings without ports, geometry at most 2 units wide and
                            ' tall gets the factor round(1/25.4, 6) = 0.03937; anything larger
                            ' keeps 1. Drawings in other units without ports keep the initial 1.
                            If oSettings.DrawingUnit = Settings.EnumUnitType.eImperial AndAlso Not PortHasScale Then
                                If (ptMax(0) - ptMin(0)) <= 2 And (ptMax(1) - ptMin(1)) <= 2 Then
                                    intScaleFactor = System.Math.Round(1 / 25.4, 6)
                                Else
                                    intScaleFactor = 1
                                End If
                            End If
                            ' The matrix scales by the inverse factor about the insertion point
                            ' and is applied only when the factor lies outside 0.1 to 1. Factor
                            ' 25.4 scales by 0.03937 and shrinks the geometry. Factor 0.03937
                            ' scales by about 25.400051 and enlarges it. Factor 0.5 or 1 leaves it
                            ' unchanged.
                            Dim oMatrix As Matrix3d = Matrix3d.Scaling(System.Math.Round(1 / intScaleFactor, 6), ptInsPt)
                            objEnumerator = oBlockTableRecord.GetEnumerator
                            While objEnumerator.MoveNext()
                                Dim oBlkEntity As Entity = acTrans.GetObject(objEnumerator.Current, OpenMode.ForWrite)
                                If Not (intScaleFactor <= 1 And intScaleFactor >= 0.1) Then
                                    oBlkEntity.TransformBy(oMatrix)
                                End If
                                oBlkEntity.DowngradeOpen()
                                ' Circles, ellipses and 2D polylines carrying HyDrawBalloon XData
                                ' are erased from the copy. obj is declared Object, so
                                ' GetXDataForApplication, UpgradeOpen and Erase are called
                                ' late-bound.
                                If TypeOf oBlkEntity Is Polyline2d Or TypeOf oBlkEntity Is Circle Or TypeOf oBlkEntity Is Ellipse Then
                                    Dim obj As Object = oBlkEntity
                                    If obj.GetXDataForApplication("HyDrawBalloon") IsNot Nothing Then
                                        obj.UpgradeOpen()
                                        obj.Erase()
                                    End If
                                End If
                            End While
                            ' Without an ITEM# attribute, the ItemID library drawing is inserted
                            ' at the lower-right corner of the current extents. Its attribute
                            ' definition is then moved so its lower-left corner sits one text
                            ' height right of and above that corner. Example: max X 40, min Y 0
                            ' and height 2.5 place it at (42.5, 2.5).
                            If ITEMIDObject.IsNull Then
                                GetBoundingBox(DrwDoc)
                                Dim ptbase1 As Point3d = New Point3d(maxBoundryExt(0), minBoundryExt(1), 0.0)
                                If InsertItemID(acTrans, DrwDoc, ptbase1) = True Then
                                    objEnumerator = oBlockTableRecord.GetEnumerator
                                    While objEnumerator.MoveNext()
                                        Dim oBlkEntity As Entity = acTrans.GetObject(objEnumerator.Current, OpenMode.ForRead)
                                        If TypeOf oBlkEntity Is AttributeDefinition Then
                                            Dim ATT_DEF As AttributeDefinition = oBlkEntity
                                            If ATT_DEF.Tag = "ITEM#" Then
                                                ITEMIDObject = ATT_DEF.ObjectId
                                                ATT_DEF.UpgradeOpen()
                                                ATT_DEF.TransformBy(Matrix3d.Displacement(ATT_DEF.GeometricExtents.MinPoint.GetVectorTo(New Point3d(maxBoundryExt(0) + ATT_DEF.Height, minBoundryExt(1) + ATT_DEF.Height, 0.0))))
                                                ATT_DEF.DowngradeOpen()
                                                ATT_DEF.Dispose()
                                                Exit While
                                            End If
                                        End If
                                    End While
                                End If
                            End If


                            ' Solenoid ids and functions read from the exploded symbol are written
                            ' back as tagged plain texts at their earlier positions. Keys, values
                            ' and positions are matched by index. This relies on SolDictionary and
                            ' SolPositionDictionary enumerating in the order the same loop filled
                            ' them.
                            If SolDictionary.Count > 0 Then

                                GetBoundingBox(DrwDoc)
                                Dim keys As New List(Of String)(SolDictionary.Keys)
                                Dim values As New List(Of String)(SolDictionary.Values)
                                Dim positions As New List(Of Point3d)(SolPositionDictionary.Values)

                                For j As Integer = 0 To SolDictionary.Count - 1
                                    ' Each call opens its own nested transaction and lock on the
                                    ' new drawing.
                                    AddOrUpdateSolenoidID(DrwDoc, keys(j), values(j), True, SolAlignmentDictionary(keys(j)), positions(j))
                                Next

                            End If
                            ' The drawing is saved and the library record written only when an
                            ' ITEM# attribute exists by now. A failed ItemID insertion therefore
                            ' leaves no file and no record.
                            oSymLibData1 = New SymbolLibraryData(strDataPath)
                            If Not ITEMIDObject.IsNull Then
                                DrwDoc.Database.SaveAs(strFilePath, DwgVersion.Current)
                                If oYesNo <> vbYes Then
                                    ' The record holds the GUID name, the folder id from
                                    ' ManageSymbol, the "001" folder code, the component type and
                                    ' the trimmed application text.
                                    oSymLibData1.AddNewSymbolData(strDwgName, ManageSymbol.mvrFolderID, "001", ComponentType, ComboSymbolType.Text.Trim(), False)
                                    oSymLibData1.Dispose()
                                    oSymLibData1 = Nothing
                                End If
                            End If

                            oBlockTableRecord.DowngradeOpen()
                            oBlockTableRecord.Dispose()
                            acTrans.Commit()
                        Catch ex As System.Exception
                            acTrans.Abort()
                            exSave = ex
                        Finally
                            If oSymLibData1 IsNot Nothing Then oSymLibData1.Dispose()
                            acDocLock.Dispose()
                            acTrans.Dispose()
                        End Try

                        ' The preview is made after the save, so the recolouring and erasing done
                        ' by SaveImage never reach the stored file. CloseAndDiscard then throws
                        ' those edits away.
                        If exSave Is Nothing Then SaveImage(DrwDoc)
                        DrwDoc.CloseAndDiscard()
                        ' The user's drawing becomes current again, so the display-order step and
                        ' InsertSymbolInDrawing act on it.
                        oActiveDocument = oOrigDoc
                        oActiveDocument.Window.WindowState = Autodesk.AutoCAD.Windows.Window.State.Minimized
                        oDocsManager.CurrentDocument = oActiveDocument
                        If exSave IsNot Nothing Then Throw exSave
                        ' The new symbol gets the next display order on its page. The row filter
                        ' with an aggregate keeps the rows holding the largest DisplayOrder, so
                        ' orders 1 to 7 give 8 and an empty page gives 1.
                        Dim oSymLibData As New SymbolLibraryData(strDataPath)
                        'get maximum display order value
                        Dim dtPage As System.Data.DataTable = oSymLibData.GetPageData(ManageSymbol.mvrFolderID)
                        Dim maxDisplayOrder As Integer = 0
                        Dim dv As DataView = dtPage.DefaultView
                        dv.RowFilter = "DisplayOrder = Max(DisplayOrder)"
                        If Not dv Is Nothing AndAlso dv.Count > 0 Then
                            maxDisplayOrder = dv(0)("DisplayOrder")
                        End If
                        oSymLibData.UpdateDisplayOrder(maxDisplayOrder + 1, strDwgName)
                        ' Read by FormClosed, which passes them on through FromClose.
                        SelectSymbolInLV = True
                        SelectedDrawing = strDwgName
                        oSymLibData.Dispose()
                        ' Conversion uses objectIdColl, so the entities erased and replaced are
                        ' exactly those copied into the new drawing.
                        If ChkConvert.Checked = True Then
                            InsertSymbolInDrawing(objectIdColl, ValidSymbolCount)
                        End If
                    Catch ex As Exception
                        MsgBox(ex.ToString)
                    End Try
                Else
                    MsgBox(resManager.GetString("SelectAComponentTypeForTheSymbolAndTryAgain"), MsgBoxStyle.Exclamation, MsgHeading)
                End If
            Else
                MsgBox(resManager.GetString("TwoOrMoreSameSolenoidIdsCannotBeAddedToASingleSymbol"), MsgBoxStyle.Exclamation, MsgHeading)
            End If
        Else
            MsgBox(resManager.GetString("OnlyASingleValidSymbolCanBeAddedToTheLibraryAtATime"), MsgBoxStyle.Exclamation, MsgHeading)
        End If

        ' Cleared so that helpers reading the selection find no ids left from this run.
        SelectedEntities = Nothing
    End Sub

    ''' <summary>
    ''' Writes an Xrecord named ManageLibrary, holding the GUID drawing name and the control string
    ''' "Components", into the extension dictionary of the named objects dictionary. The extension
    ''' dictionary is created first if it is missing. An existing record is overwritten.
    ''' </summary>
    Private Sub AddExtensionData(ByVal odoc As Document)
        Dim stringExtensionKey As String = "ManageLibrary"
        Dim acTrans As Transaction = odoc.TransactionManager.StartTransaction
        Try
            Dim namedObjDict As DBObject = acTrans.GetObject(odoc.Database.NamedObjectsDictionaryId, OpenMode.ForRead)
            If namedObjDict.ExtensionDictionary.IsNull Then
                namedObjDict.UpgradeOpen()
                namedObjDict.CreateExtensionDictionary()
                namedObjDict.DowngradeOpen()
            End If
            Dim extensionDict As DBDictionary = acTrans.GetObject(namedObjDict.ExtensionDictionary, OpenMode.ForRead)
            Dim oResultBuffer As New ResultBuffer
            oResultBuffer.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, strDwgName))
            oResultBuffer.Add(New TypedValue(DxfCode.ExtendedDataControlString, "Components"))
            Dim oXrecord As Xrecord
            Try
                ' GetAt throws when the key is absent, which sends control to the catch that
                ' creates the record.
                Dim ObjID As ObjectId = extensionDict.GetAt(stringExtensionKey)
                oXrecord = acTrans.GetObject(ObjID, OpenMode.ForRead)
                oXrecord.UpgradeOpen()
                ' Reset the Xrecord object's Data to new resultbuffer
                oXrecord.Data = oResultBuffer
                oXrecord.DowngradeOpen()
            Catch ex As Exception
                oXrecord = New Xrecord
                oXrecord.Data = oResultBuffer
                extensionDict.UpgradeOpen()
                extensionDict.SetAt(stringExtensionKey, oXrecord)
                extensionDict.DowngradeOpen()
                acTrans.AddNewlyCreatedDBObject(oXrecord, True)
            End Try
            acTrans.Commit()
        Catch ex As Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Replaces the selection with a reference to the newly saved symbol. GetBasePoint first finds
    ''' the lower-left corner of the selection, and CInsertSymbol inserts the block without
    ''' prompting and returns its id. Then, in one transaction, the selected entities are erased and
    ''' the new reference is moved so its best-fit lower-left corner lands on that base point.
    ''' Example: base point (100, 50) and a block whose extents start at (98, 47) move by (2, 3).
    ''' </summary>
    Private Sub InsertSymbolInDrawing(ByVal objIdColl As ObjectIdCollection, ByVal ValidSymbolCount As Integer)
        Dim oInsertSymbol As New CInsertSymbol
        GetBasePoint(objIdColl)
        Dim ObjId As New ObjectId
        oInsertSymbol.DrawingFolderPath = DwgFilepath
        oInsertSymbol.DrawingName = strDwgName & ".dwg"
        oInsertSymbol.DataLibrary = strDataPath
        Dim point1 As New Point3d(ConvertToSymbolBasePoint(0), ConvertToSymbolBasePoint(1), 0)
        ' This second assignment replaces the data path set above, so InsertSymbol receives the
        ' selected library name.
        oInsertSymbol.DataLibrary = ManageSymbol.SelectedLibraryName
        oInsertSymbol.SymbolType = ComboSymbolType.Text.Trim()
        oInsertSymbol.ComponentType = ComponentType
        oInsertSymbol.AskInsertionPoint = False
        oInsertSymbol.InsertPointX = ConvertToSymbolBasePoint(0)
        oInsertSymbol.InsertPointY = ConvertToSymbolBasePoint(1)
        oInsertSymbol.InsertPointZ = 0
        Dim OMessage As String = String.Empty
        oInsertSymbol.InsertSymbol(ObjId, OMessage, False)

        Dim oLock As DocumentLock = oActiveDocument.LockDocument()
        Dim oTransaction As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction()
        Try
            Dim oBlockRef As BlockReference = Nothing
            ' A single valid symbol also loses its balloons before it is erased; any other
            ' selection is erased entity by entity.
            If objIdColl.Count = 1 And ValidSymbolCount = 1 Then
                Dim oExistingBlkref As BlockReference = oTransaction.GetObject(objIdColl(0), OpenMode.ForRead)
                oSymbolProperty.DeleteAllBalloons(oTransaction, oExistingBlkref)
                oExistingBlkref.UpgradeOpen()
                oExistingBlkref.Erase(True)
            Else
                For Each entId As ObjectId In objIdColl
                    Dim oEnt As Entity = oTransaction.GetObject(entId, OpenMode.ForWrite)
                    oEnt.Erase(True)
                Next
            End If

            ' If insertion produced no block, opening ObjId throws. The abort then also brings
            ' back the erased entities, because both steps share this transaction.
            oBlockRef = oTransaction.GetObject(ObjId, OpenMode.ForRead)
            Dim ptBlocBase As Point3d = oBlockRef.GeometryExtentsBestFit.MinPoint
            Dim matTransform As Matrix3d = Matrix3d.Displacement(ptBlocBase.GetVectorTo(point1))
            oBlockRef.UpgradeOpen()
            oBlockRef.TransformBy(matTransform)
            oBlockRef.DowngradeOpen()
            'Transform balloons together with block
            oSymbolProperty.RelocateBalloons(oBlockRef, matTransform, oTransaction, False)
            SelectSymbol(ObjId)
            oTransaction.Commit()
        Catch ex As Exception
            oTransaction.Abort()
        Finally
            oTransaction.Dispose()
            oLock.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Highlights the new block and opens its properties. A null id, as after a failed insertion,
    ''' does nothing.
    ''' </summary>
    Private Sub SelectSymbol(ByVal SymbolID As ObjectId)
        If Not SymbolID.IsNull Then
            Dim objId() As ObjectId = {SymbolID}
            oActiveDocument.Editor.SetImpliedSelection(objId)
            oActiveDocument.Editor.UpdateScreen()
            HyDrawPropertyManager.ShowSymbolProperty(SymbolID)
        End If
    End Sub


#Region "Convert To Symbol"
    ''' <summary>
    ''' Crops a white border from an image using the four bounds from GetNonWhitePixel. Bitmap rows
    ''' grow downward, so "bottom" holds the row above the first inked row and "top" the row after
    ''' the last, and top minus bottom is the height. An all-white image gives a zero-sized
    ''' rectangle, Clone throws, and the uncropped copy is returned.
    ''' </summary>
    Private Function RemoveWhiteSpaceFromImage(ByVal myImage As Image) As Bitmap
        Dim oMyBitmap As Bitmap = New Bitmap(myImage)
        Dim top As Integer = GetNonWhitePixel(oMyBitmap, 3)
        Dim left As Integer = GetNonWhitePixel(oMyBitmap, 2)
        Dim bottom As Integer = GetNonWhitePixel(oMyBitmap, 1)
        Dim right As Integer = GetNonWhitePixel(oMyBitmap, 4)
        Try
            Dim rect As Rectangle = New Rectangle(left, bottom, right - left, top - bottom)
            Return oMyBitmap.Clone(rect, oMyBitmap.PixelFormat)
        Catch ex As Exception
            Return oMyBitmap
        End Try

    End Function

    ''' <summary>
    ''' getNonWhitePixel
    ''' </summary>
    ''' <remarks></remarks>
    Public Function GetNonWhitePixel(ByVal objBmp As Bitmap, ByVal iPixelType As Integer) As Integer
        ' Scans for the first pixel that is not pure white and returns a bound one pixel outside
        ' it. Type 1 scans rows from the top (row minus 1), type 2 columns from the left (column
        ' minus 1), type 3 rows from the bottom (row plus 1), type 4 columns from the right
        ' (column plus 1). A hit on the edge itself returns 0 or the full height or width.
        ' Example: a 100 by 50 image inked in columns 20 to 70 and rows 10 to 30 gives 9, 19, 31
        ' and 71. All white, or any other type, gives 0.
        Dim iX As Integer
        Dim iY As Integer
        Dim subSize As System.Drawing.Color
        Select Case iPixelType
            Case 1
                For iY = 0 To objBmp.Height - 1
                    For iX = 0 To objBmp.Width - 1
                        subSize = objBmp.GetPixel(iX, iY)
                        ' Hex turns 255 into "FF", so only R, G and B all at 255 match. Alpha is
                        ' ignored, and any darker channel produces a different string.
                        If Hex(subSize.R) & Hex(subSize.G) & Hex(subSize.B) <> "FFFFFF" Then
                            If iY = 0 Then Return iY Else Return iY - 1
                        End If
                    Next
                Next
            Case 2
                For iX = 0 To objBmp.Width - 1
                    For iY = 0 To objBmp.Height - 1
                        subSize = objBmp.GetPixel(iX, iY)
                        If Hex(subSize.R) & Hex(subSize.G) & Hex(subSize.B) <> "FFFFFF" Then
                            If iX = 0 Then Return iX Else Return iX - 1
                        End If
                    Next
                Next
            Case 3
                For iY = objBmp.Height - 1 To 0 Step -1
                    For iX = 0 To objBmp.Width - 1
                        subSize = objBmp.GetPixel(iX, iY)
                        If Hex(subSize.R) & Hex(subSize.G) & Hex(subSize.B) <> "FFFFFF" Then
                            If iY = objBmp.Height - 1 Then Return objBmp.Height Else Return iY + 1
                        End If
                    Next
                Next
            Case 4
                For iX = objBmp.Width - 1 To 0 Step -1
                    For iY = 0 To objBmp.Height - 1
                        subSize = objBmp.GetPixel(iX, iY)
                        If Hex(subSize.R) & Hex(subSize.G) & Hex(subSize.B) <> "FFFFFF" Then
                            If iX = objBmp.Width - 1 Then Return objBmp.Width Else Return iX + 1
                        End If
                    Next
                Next
        End Select
        Return 0
    End Function

    ''' <summary>
    ''' Prepares the new drawing for the preview. Every model-space entity, and recursively every
    ''' block definition and attribute it uses, is set to colour index 7 with ColorMethod.None, and
    ''' the PORT_SYM layer is switched off. The changes are committed to that drawing only.
    ''' </summary>
    Friend Shared Sub ChangeSymbolToNonColor(ByVal CurrentDocs As Document)
        Using acTrans As Transaction = CurrentDocs.Database.TransactionManager.StartTransaction()
            Dim acBlkTbl As BlockTable
            acBlkTbl = acTrans.GetObject(CurrentDocs.Database.BlockTableId, OpenMode.ForRead)
            Dim acBlkTblRec As BlockTableRecord
            acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

            Dim oEnum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator
            While oEnum.MoveNext()
                Dim acEnt As Entity = acTrans.GetObject(oEnum.Current, OpenMode.ForWrite)
                acEnt.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.None, 7S)
                If TypeOf (acEnt) Is BlockReference Then
                    ChangeBlockEnityColorToMonoChrome(acTrans, CType(acEnt, BlockReference))
                End If
                acEnt.DowngradeOpen()
                acEnt.Dispose()
            End While
            Dim acLyrTbl As LayerTable
            acLyrTbl = acTrans.GetObject(CurrentDocs.Database.LayerTableId, OpenMode.ForRead)
            For Each acLayer As ObjectId In acLyrTbl
                Dim acLyrTblrecd As LayerTableRecord
                acLyrTblrecd = acTrans.GetObject(acLayer, OpenMode.ForRead)
                ' The layer is turned off rather than erased, so port symbols disappear from the
                ' capture but stay in the database.
                If acLyrTblrecd.Name = "PORT_SYM" Then
                    acLyrTblrecd.UpgradeOpen()
                    acLyrTblrecd.IsOff = True
                    acLyrTblrecd.DowngradeOpen()
                End If
                acLyrTblrecd.Dispose()
            Next
            acBlkTblRec.DowngradeOpen()
            acBlkTblRec.Dispose()
            acTrans.Commit()

        End Using

    End Sub

    ''' <summary>
    ''' Recurses through nested block references. A definition used by several references is
    ''' recoloured again each time it is reached.
    ''' </summary>
    Private Shared Sub ChangeBlockEnityColorToMonoChrome(ByVal acTrans As Transaction, ByVal Blkref As BlockReference)
        Blkref.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.None, 7S)
        Dim acAttColl As AttributeCollection
        acAttColl = Blkref.AttributeCollection
        For i As Integer = 0 To (acAttColl.Count - 1) Step 1
            Dim acattRef As AttributeReference
            acattRef = acTrans.GetObject(acAttColl(i), OpenMode.ForWrite)
            acattRef.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.None, 7S)
            acattRef.DowngradeOpen()
            acattRef.Dispose()
        Next
        ' The definition's own entities are recoloured too, so every reference to it shows the new
        ' colour.
        Dim oBlockDef As BlockTableRecord = acTrans.GetObject(Blkref.BlockTableRecord, OpenMode.ForWrite)
        Dim beEnum As BlockTableRecordEnumerator = oBlockDef.GetEnumerator()
        While beEnum.MoveNext()
            Dim objEnt As Entity = acTrans.GetObject(beEnum.Current, OpenMode.ForWrite)
            objEnt.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.None, 7S)

            If TypeOf (objEnt) Is BlockReference Then
                ChangeBlockEnityColorToMonoChrome(acTrans, CType(objEnt, BlockReference))
            End If
            objEnt.DowngradeOpen()
            objEnt.Dispose()


        End While
        oBlockDef.DowngradeOpen()
        oBlockDef.Dispose()
    End Sub
#End Region

    ''' <summary>
    ''' Picks the base point for the library drawing. With one valid symbol, it uses the first
    ''' selected block reference not named PORT: its best-fit centre and the PORT blocks nested in
    ''' its definition. With no valid symbol, it uses the centre of all non-text extents and the
    ''' PORT blocks in the selection. A port is then preferred in the order bottom, top, left,
    ''' right; with no port, the centre is returned.
    ''' </summary>
    Private Function GetInsertionPoint(ByVal ValidSymbolCount As Integer) As Point3d
        Dim PortIDCol As New ObjectIdCollection
        Dim ptInsPt As New Point3d
        Dim ptcenter As New Point3d
        Dim XvalueCol As New List(Of Double)
        Dim YvalueCol As New List(Of Double)

        Dim ExistingInsertionPointTop As New Dictionary(Of String, Point3d)
        Dim ExistingInsertionPointBottom As New Dictionary(Of String, Point3d)
        Dim ptmax As New Point3d
        Dim ptmin As New Point3d
        Dim oTransaction As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction()
        Try
            For i As Integer = 0 To SelectedEntities.Length - 1
                Dim acObj As Entity = oTransaction.GetObject(SelectedEntities(i), OpenMode.ForRead)
                ' Texts and attribute references are left out, so labels do not widen the box used
                ' for the centre.
                If Not TypeOf acObj Is AttributeReference And Not TypeOf acObj Is DBText Then
                    ptmax = acObj.GeometricExtents.MaxPoint
                    ptmin = acObj.GeometricExtents.MinPoint
                    XvalueCol.Add(ptmax.X)
                    XvalueCol.Add(ptmin.X)
                    YvalueCol.Add(ptmax.Y)
                    YvalueCol.Add(ptmin.Y)
                End If
                ' Top-level PORT references are collected directly. Another block reference is
                ' treated as the symbol only when exactly one valid symbol was counted.
                If TypeOf acObj Is BlockReference Then
                    Dim objBlkRef As BlockReference = CType(acObj, BlockReference)
                    If objBlkRef.Name.ToUpper = "PORT" Then
                        PortIDCol.Add(objBlkRef.ObjectId)
                    Else
                        'Check the selected symbol and its child block should have port block or not? if not the find max point and min point


                        If ValidSymbolCount = 1 Then
                            ptmax = objBlkRef.GeometryExtentsBestFit.MaxPoint
                            ptmin = objBlkRef.GeometryExtentsBestFit.MinPoint
                            ptcenter = New Point3d((ptmax.X + ptmin.X) / 2, (ptmax.Y + ptmin.Y) / 2, 0)
                            Dim objEnumerator As BlockTableRecordEnumerator = CType(oTransaction.GetObject(objBlkRef.BlockTableRecord, OpenMode.ForRead), BlockTableRecord).GetEnumerator
                            PortIDCol.Clear()
                            While (objEnumerator.MoveNext())
                                Dim obj As DBObject = oTransaction.GetObject(objEnumerator.Current, OpenMode.ForRead)
                                If TypeOf obj Is BlockReference Then
                                    Dim obj1 As BlockReference = CType(obj, BlockReference)
                                    If obj1.Name.ToUpper = "PORT" Then
                                        PortIDCol.Add(obj1.ObjectId)
                                    End If
                                End If
                            End While
                            CheckPortPositionForBlockReference(objBlkRef, PortIDCol, oTransaction)
                            Exit For
                        End If

                    End If
                End If
            Next

            ' If every selected entity is text, the lists are empty and indexing throws; the
            ' transaction aborts, the error is shown and the origin is returned.
            If ValidSymbolCount = 0 Then
                XvalueCol.Sort()
                YvalueCol.Sort()
                Dim MaxValueOfX As Double = XvalueCol(XvalueCol.Count - 1)
                Dim MaxValueOfY As Double = YvalueCol(YvalueCol.Count - 1)
                Dim MinValueOfX As Double = XvalueCol(0)
                Dim MinValueOfY As Double = YvalueCol(0)

                ptmax = New Point3d(MaxValueOfX, MaxValueOfY, 0)
                ptmin = New Point3d(MinValueOfX, MinValueOfY, 0)
                ptcenter = New Point3d((ptmax.X + ptmin.X) / 2, (ptmax.Y + ptmin.Y) / 2, 0)
                ptInsPt = ptcenter
                CheckPortPositionForExplodedBlock(PortIDCol, oTransaction)
            End If
            ' Only the first side that has ports is searched, so a single bottom port outranks any
            ' number of top ports.
            If BottomPortsDictionary.Count > 0 Then
                ptInsPt = FindInsertionPointBottomAndTop(BottomPortsDictionary, ptcenter)
            ElseIf TopPortsDictionary.Count > 0 Then
                ptInsPt = FindInsertionPointBottomAndTop(TopPortsDictionary, ptcenter)
            ElseIf LeftPortsDictionary.Count > 0 Then
                ptInsPt = FindInsertionPointLeftAndRight(LeftPortsDictionary, ptcenter)
            ElseIf RightPortsDictionary.Count > 0 Then
                ptInsPt = FindInsertionPointLeftAndRight(RightPortsDictionary, ptcenter)
            Else : ptInsPt = ptcenter
            End If

            oTransaction.Commit()
        Catch ex As Exception
            oTransaction.Abort()
            MsgBox(ex.Message)
        Finally
            oTransaction.Dispose()
        End Try
        ' Fresh dictionaries leave no ports behind for the next call.
        BottomPortsDictionary = New Dictionary(Of Point3d, String)
        TopPortsDictionary = New Dictionary(Of Point3d, String)
        LeftPortsDictionary = New Dictionary(Of Point3d, String)
        RightPortsDictionary = New Dictionary(Of Point3d, String)
        Return ptInsPt
    End Function

    ''' <summary>
    ''' Returns the position of a port whose id is exactly "P" if there is one. Otherwise it returns
    ''' the port nearest the centre along X, preferring ports at or left of the centre and falling
    ''' back to those on the right. Example: centre X 10 with ports at X 4, 8 and 13 picks 8; with
    ''' ports only at 13 and 15 it picks 13. A port 1000 or more away is never chosen, and if none
    ''' is chosen the centre is returned.
    ''' </summary>
    Private Function FindInsertionPointBottomAndTop(ByVal PortDictionary As Dictionary(Of Point3d, String), ByVal CenterPoint As Point3d) As Point3d
        Dim PortPoint As Point3d = CenterPoint
        Dim Nearestdiffarence As Double = 1000
        Dim NearestdiffarenceRight As Double = 1000
        Dim Nearestdiffarenceleft As New Point3d
        Dim NearestdiffarenceLeftRight As New Point3d

        If PortDictionary.ContainsValue("P") Then
            For Each oDict As KeyValuePair(Of Point3d, String) In PortDictionary
                If oDict.Value.Equals("P") Then
                    PortPoint = oDict.Key
                    Exit For
                End If
            Next
        Else
            For Each Pt As KeyValuePair(Of Point3d, String) In PortDictionary

                If Pt.Key.X <= CenterPoint.X Then
                    Dim x As Double = CenterPoint.X - Pt.Key.X
                    If Nearestdiffarence > x Then
                        Nearestdiffarence = x
                        Nearestdiffarenceleft = Pt.Key
                    End If
                Else
                    Dim x As Double = Pt.Key.X - CenterPoint.X
                    If NearestdiffarenceRight > x Then
                        NearestdiffarenceRight = x
                        NearestdiffarenceLeftRight = Pt.Key
                    End If
                End If
            Next
            ' A side is used only if some port came nearer than the starting distance of 1000.
            If Not Nearestdiffarence = 1000 Then
                PortPoint = Nearestdiffarenceleft
            ElseIf Not NearestdiffarenceRight = 1000 Then
                PortPoint = NearestdiffarenceLeftRight
            End If
        End If
        Return PortPoint
    End Function

    ''' <summary>
    ''' Same as FindInsertionPointBottomAndTop, but measured along Y for ports on the left or right
    ''' side. It prefers ports strictly below the centre and falls back to those at or above it.
    ''' </summary>
    Private Function FindInsertionPointLeftAndRight(ByVal PortDictionary As Dictionary(Of Point3d, String), ByVal CenterPoint As Point3d) As Point3d
        Dim PortPoint As Point3d = CenterPoint
        Dim Nearestdiffarence As Double = 1000
        Dim NearestdiffarenceRight As Double = 1000
        Dim Nearestdiffarenceleft As New Point3d
        Dim NearestdiffarenceLeftRight As New Point3d
        If PortDictionary.ContainsValue("P") Then
            For Each oDict As KeyValuePair(Of Point3d, String) In PortDictionary
                If oDict.Value.Equals("P") Then
                    PortPoint = oDict.Key
                    Exit For
                End If
            Next
        Else

            For Each Pt As KeyValuePair(Of Point3d, String) In PortDictionary

                If Pt.Key.Y < CenterPoint.Y Then
                    Dim x As Double = CenterPoint.Y - Pt.Key.Y
                    If Nearestdiffarence > x Then
                        Nearestdiffarence = x
                        Nearestdiffarenceleft = Pt.Key
                    End If

                Else
                    Dim x As Double = Pt.Key.Y - CenterPoint.Y
                    If NearestdiffarenceRight > x Then
                        NearestdiffarenceRight = x
                        NearestdiffarenceLeftRight = Pt.Key
                    End If
                End If
            Next
            If Not Nearestdiffarence = 1000 Then
                PortPoint = Nearestdiffarenceleft
            ElseIf Not NearestdiffarenceRight = 1000 Then
                PortPoint = NearestdiffarenceLeftRight
            End If
        End If
        Return PortPoint
    End Function

    ''' <summary>
    ''' Sorts the ports nested in a symbol's definition by side. Port extents and line ends are in
    ''' definition coordinates and are moved to world coordinates with the reference's
    ''' BlockTransform. The intersection test runs in definition coordinates, where both already
    ''' live. A port is classified by the first Line or Polyline it touches that settles a side.
    ''' </summary>
    Private Sub CheckPortPositionForBlockReference(ByVal BlkRef As BlockReference, ByVal PortCollection As ObjectIdCollection, ByVal acTrans As Transaction)
        Dim oBlockDef As BlockTableRecord = acTrans.GetObject(BlkRef.BlockTableRecord, OpenMode.ForRead)
        Dim intersectPoint1 As IntPtr = New IntPtr
        Dim intersectPoint2 As IntPtr = New IntPtr
        Dim insertPointPortMaxX As Double = 0.0
        Dim insertPointPortMinX As Double = 0.0
        Dim insertPointPortMaxY As Double = 0.0
        Dim insertPointPortMinY As Double = 0.0
        Dim portId As String
        Dim objectId2 As ObjectId
        Dim ptDictionaryEntry As Point3d = New Point3d
        For Each poid As ObjectId In PortCollection

            Dim bref1 As BlockReference = acTrans.GetObject(poid, OpenMode.ForRead)


            Dim beEnum As BlockTableRecordEnumerator
            insertPointPortMaxX = bref1.GeometryExtentsBestFit.MaxPoint.TransformBy(BlkRef.BlockTransform).X
            insertPointPortMinX = bref1.GeometryExtentsBestFit.MinPoint.TransformBy(BlkRef.BlockTransform).X
            insertPointPortMaxY = bref1.GeometryExtentsBestFit.MaxPoint.TransformBy(BlkRef.BlockTransform).Y
            insertPointPortMinY = bref1.GeometryExtentsBestFit.MinPoint.TransformBy(BlkRef.BlockTransform).Y
            ' Where the block transform leaves a pair of bounds inverted, it is swapped by reflecting
            ' it about its sum: min 5 and max 2 give T = 7, then min 2 and max 5.
            If insertPointPortMaxY < insertPointPortMinY Then
                Dim T As Double = insertPointPortMinY + insertPointPortMaxY
                insertPointPortMinY = T - insertPointPortMinY
                insertPointPortMaxY = T - insertPointPortMaxY
            End If
            If insertPointPortMaxX < insertPointPortMinX Then
                Dim T As Double = insertPointPortMinX + insertPointPortMaxX
                insertPointPortMinX = T - insertPointPortMinX
                insertPointPortMaxX = T - insertPointPortMaxX
            End If
            ' The port id is read from the fourth attribute of the port block, so every PORT block
            ' must carry at least four attributes.
            objectId2 = bref1.AttributeCollection(3)
            portId = CType(acTrans.GetObject(objectId2, OpenMode.ForRead), DBText).TextString.Trim
            beEnum = oBlockDef.GetEnumerator()
            While beEnum.MoveNext()
                Dim obj As DBObject = acTrans.GetObject(beEnum.Current, OpenMode.ForRead)
                If TypeOf obj Is Line Or TypeOf obj Is Polyline Then
                    ' Declared as Object so Line and Polyline share the late-bound IntersectWith,
                    ' StartPoint and EndPoint calls.
                    Dim ll As Object = obj
                    Dim pts As New Point3dCollection
                    ll.IntersectWith(bref1, Intersect.OnBothOperands, pts, intersectPoint1, intersectPoint2)
                    If pts.Count > 0 Then
                        Dim startPoint As Point3d = ll.StartPoint.TransformBy(BlkRef.BlockTransform)
                        Dim endPoint As Point3d = ll.EndPoint.TransformBy(BlkRef.BlockTransform)

                        'top and Bottom position
                        If Math.Abs((startPoint.X - endPoint.X)) <= 0.1 Then
                            ' A vertical line has X ends within 0.1. The port is top when its
                            ' upper bound lies above both ends and bottom when its lower bound
                            ' lies below both. Example: a line from Y 0 to 10 and a port spanning
                            ' Y 9 to 12 make a top port. Horizontal lines decide right or left the
                            ' same way along X.
                            If insertPointPortMaxY > startPoint.Y And insertPointPortMaxY > endPoint.Y Then
                                ptDictionaryEntry = bref1.Position.TransformBy(BlkRef.BlockTransform)
                                TopPortsDictionary.Add(ptDictionaryEntry, portId)
                                Exit While

                            ElseIf insertPointPortMinY < startPoint.Y And insertPointPortMinY < endPoint.Y Then
                                ptDictionaryEntry = bref1.Position.TransformBy(BlkRef.BlockTransform)
                                BottomPortsDictionary.Add(ptDictionaryEntry, portId)
                                Exit While
                            End If

                        Else
                            'Right and Left Postion
                            If Math.Abs(startPoint.Y - endPoint.Y) <= 0.1 Then
                                If insertPointPortMaxX > startPoint.X And insertPointPortMaxX > endPoint.X Then

                                    ptDictionaryEntry = bref1.Position.TransformBy(BlkRef.BlockTransform)
                                    RightPortsDictionary.Add(ptDictionaryEntry, portId)
                                    Exit While
                                ElseIf insertPointPortMinX < startPoint.X And insertPointPortMinX < endPoint.X Then
                                    ptDictionaryEntry = bref1.Position.TransformBy(BlkRef.BlockTransform)
                                    LeftPortsDictionary.Add(ptDictionaryEntry, portId)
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
    ''' Same classification as CheckPortPositionForBlockReference, but for loose geometry. Ports and
    ''' lines are already in world coordinates, the lines come from the selection itself, and the
    ''' first line that settles a side ends the search for that port.
    ''' </summary>
    Private Sub CheckPortPositionForExplodedBlock(ByVal PortCollection As ObjectIdCollection, ByVal acTrans As Transaction)

        Dim intersectPoint1 As IntPtr = New IntPtr
        Dim intersectPoint2 As IntPtr = New IntPtr
        Dim insertPointPortMaxX As Double = 0.0
        Dim insertPointPortMinX As Double = 0.0
        Dim insertPointPortMaxY As Double = 0.0
        Dim insertPointPortMinY As Double = 0.0
        Dim portId As String
        Dim objectId2 As ObjectId

        For Each oPortObject As ObjectId In PortCollection
            Dim bref1 As BlockReference = acTrans.GetObject(oPortObject, OpenMode.ForRead)
            insertPointPortMaxX = bref1.GeometryExtentsBestFit.MaxPoint.X
            insertPointPortMinX = bref1.GeometryExtentsBestFit.MinPoint.X
            insertPointPortMaxY = bref1.GeometryExtentsBestFit.MaxPoint.Y
            insertPointPortMinY = bref1.GeometryExtentsBestFit.MinPoint.Y
            ' As in the block version, the fourth attribute supplies the port id.
            objectId2 = bref1.AttributeCollection(3)
            portId = CType(acTrans.GetObject(objectId2, OpenMode.ForRead), DBText).TextString.Trim

            For Each obj As ObjectId In SelectedEntities
                Dim obj1 As DBObject = acTrans.GetObject(obj, OpenMode.ForRead)

                If TypeOf obj1 Is Line Or TypeOf obj1 Is Polyline Then
                    Dim ll As Object = obj1

                    Dim pts As New Point3dCollection
                    ll.IntersectWith(bref1, Intersect.OnBothOperands, pts, intersectPoint1, intersectPoint2)

                    If pts.Count > 0 Then

                        Dim startPoint As Point3d = ll.StartPoint
                        Dim endPoint As Point3d = ll.EndPoint

                        'top and Bottom position
                        If Math.Abs((startPoint.X - endPoint.X)) <= 0.1 Then
                            If insertPointPortMaxY > startPoint.Y And insertPointPortMaxY > endPoint.Y Then
                                TopPortsDictionary.Add(bref1.Position, portId)
                                Exit For
                            ElseIf insertPointPortMinY < startPoint.Y And insertPointPortMinY < endPoint.Y Then
                                BottomPortsDictionary.Add(bref1.Position, portId)
                                Exit For
                            End If
                        Else
                            'Right and Left Postion
                            If Math.Abs(startPoint.Y - endPoint.Y) <= 0.1 Then
                                If insertPointPortMaxX > startPoint.X And insertPointPortMaxX > endPoint.X Then
                                    RightPortsDictionary.Add(bref1.Position, portId)
                                    Exit For
                                ElseIf insertPointPortMinX < startPoint.X And insertPointPortMinX < endPoint.X Then
                                    LeftPortsDictionary.Add(bref1.Position, portId)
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
    ''' Finds the lowest X and the lowest Y over the extents of the visible selected entities,
    ''' measuring block references with best-fit extents. Example: boxes starting at (5, 8) and (3,
    ''' 12) give (3, 8). The result goes to ConvertToSymbolBasePoint; the transaction only reads.
    ''' </summary>
    Private Sub GetBasePoint(ByVal objIdCol As ObjectIdCollection)
        Dim acTrans As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction()
        Dim oLock As DocumentLock = oActiveDocument.LockDocument()
        Try
            Dim oEntity As Entity
            Dim blnIsFirst As Boolean = True
            For Each objId As ObjectId In objIdCol
                oEntity = acTrans.GetObject(objId, OpenMode.ForRead)
                If oEntity.Visible Then
                    If TypeOf (oEntity) Is BlockReference Then
                        Dim Extent As Extents3d = CType(oEntity, BlockReference).GeometryExtentsBestFit
                        If blnIsFirst Then
                            ConvertToSymbolBasePoint(0) = Extent.MinPoint.X
                            ConvertToSymbolBasePoint(1) = Extent.MinPoint.Y
                            blnIsFirst = False
                        Else
                            If Extent.MinPoint.X <= ConvertToSymbolBasePoint(0) Then
                                ConvertToSymbolBasePoint(0) = Extent.MinPoint.X
                            End If
                            If Extent.MinPoint.Y <= ConvertToSymbolBasePoint(1) Then
                                ConvertToSymbolBasePoint(1) = Extent.MinPoint.Y
                            End If
                        End If
                    ElseIf Not TypeOf oEntity Is DBText Or Not TypeOf oEntity Is AttributeReference Then
                        Dim Extent As Extents3d = oEntity.GeometricExtents
                        If blnIsFirst Then
                            ConvertToSymbolBasePoint(0) = Extent.MinPoint.X
                            ConvertToSymbolBasePoint(1) = Extent.MinPoint.Y
                            blnIsFirst = False
                        Else
                            If Extent.MinPoint.X <= ConvertToSymbolBasePoint(0) Then
                                ConvertToSymbolBasePoint(0) = Extent.MinPoint.X
                            End If
                            If Extent.MinPoint.Y <= ConvertToSymbolBasePoint(1) Then
                                ConvertToSymbolBasePoint(1) = Extent.MinPoint.Y
                            End If
                        End If
                    End If
                End If
            Next
            acTrans.Commit()
        Catch ex As Exception
            acTrans.Abort()
        Finally
            oLock.Dispose()
            acTrans.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Grows one box over all visible model-space entities of a drawing and stores it in
    ''' minBoundryExt and maxBoundryExt. It is called while the caller's transaction on the same
    ''' drawing is open, so it runs as a nested transaction. If nothing is visible, the fields keep
    ''' their previous values.
    ''' </summary>
    Private Sub GetBoundingBox(ByVal acDoc As Document)

        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Dim oLock As DocumentLock = acDoc.LockDocument()
        Try
            Dim acBlkTbl As BlockTable
            acBlkTbl = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
            Dim acBlkTblRec As BlockTableRecord
            acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            Dim oEnum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator

            Dim dbo1 As Entity
            Dim first As Boolean = True
            While oEnum.MoveNext()
                dbo1 = acTrans.GetObject(oEnum.Current(), OpenMode.ForRead)
                If dbo1.Visible = True Then
                    Dim extent1 As Extents3d = dbo1.GeometricExtents

                    If first Then
                        minBoundryExt(0) = extent1.MinPoint.X
                        minBoundryExt(1) = extent1.MinPoint.Y
                        maxBoundryExt(0) = extent1.MaxPoint.X
                        maxBoundryExt(1) = extent1.MaxPoint.Y
                        first = False
                    Else
                        If extent1.MinPoint.X <= minBoundryExt(0) Then
                            minBoundryExt(0) = extent1.MinPoint.X
                        End If
                        If extent1.MinPoint.Y <= minBoundryExt(1) Then
                            minBoundryExt(1) = extent1.MinPoint.Y
                        End If
                        If extent1.MaxPoint.X >= maxBoundryExt(0) Then
                            maxBoundryExt(0) = extent1.MaxPoint.X
                        End If
                        If extent1.MaxPoint.Y >= maxBoundryExt(1) Then
                            maxBoundryExt(1) = extent1.MaxPoint.Y

                        End If

                    End If
                End If

            End While
            acBlkTblRec.DowngradeOpen()
            acBlkTblRec.Dispose()
            acTrans.Commit()
        Catch ex As Exception
            acTrans.Abort()
        Finally
            acDoc.Editor.UpdateScreen()
            oLock.Dispose()
            acTrans.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Inserts the ItemID drawing from the library's Miscellaneous Symbols folder as a block named
    ''' ItemID. A reference is placed at Point and exploded, so its contents, including an ITEM#
    ''' attribute definition, end up loose in model space. Returns False with a message if the file
    ''' is missing. An exception shows its message and returns False; without ITEM#, the caller does
    ''' not save the drawing.
    ''' </summary>
    Private Function InsertItemID(ByVal acTrans As Transaction, ByVal acDoc As Document, ByVal Point As Point3d) As Boolean
        Dim oUtility As CUtility = New CUtility

        Dim itemIDPath As String = oUtility.SymbolLibraryPath & "\Miscellaneous Symbols\dwg\ItemID.dwg"
        If Not System.IO.File.Exists(itemIDPath) Then
            MsgBox(resManager.GetString("ItemIDNotExistInLibrary"), MsgBoxStyle.OkOnly, Me.Text)
            Return False
        End If
        Try
            Dim acBlkTbl As BlockTable
            acBlkTbl = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
            Dim acBlkTblRec As BlockTableRecord
            acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            Dim objiditem As New ObjectId
            Dim acBlkRef As BlockReference
            ' The source is read into a side database with shared read access. Insert copies it
            ' into a new block definition, which is then renamed ItemID.
            Using objDatabase As New Database(False, True)
                objDatabase.ReadDwgFile(itemIDPath, System.IO.FileShare.Read, True, "")
                objiditem = acDoc.Database.Insert(String.Empty, objDatabase, True)
                Dim oBlkTblRec As BlockTableRecord = acTrans.GetObject(objiditem, OpenMode.ForWrite)
                oBlkTblRec.Name = "ItemID"
                oBlkTblRec.DowngradeOpen()
                oBlkTblRec.Dispose()
            End Using
            acBlkRef = New BlockReference(Point, objiditem)
            acBlkTblRec.AppendEntity(acBlkRef)
            acTrans.AddNewlyCreatedDBObject(acBlkRef, True)

            ' Exploding and then erasing the reference leaves only loose copies of its contents.
            acBlkRef.ExplodeToOwnerSpace()
            acBlkRef.Erase()

            acBlkTblRec.DowngradeOpen()
            acBlkTblRec.Dispose()
            Return True
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, Me.Text)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Makes the preview from the new drawing after it has been saved. Port names are set to height
    ''' 2, colours are flattened and PORT_SYM is turned off. Attribute definitions and tagged
    ''' solenoid texts are erased, and the box of the remaining visible entities is measured. That
    ''' box is turned into a capture size for ManageSymbol.CaptureImage, which runs with a white
    ''' model background and LINESMOOTHING off; both are restored afterwards.
    ''' </summary>
    Private Sub SaveImage(ByVal acTempDoc As Document)

        ChangePortName(acTempDoc)
        ChangeSymbolToNonColor(acTempDoc)
        Dim minBoundryUcs(1) As Double
        Dim maxBoundryUcs(1) As Double

        Dim acTrans As Transaction = acTempDoc.Database.TransactionManager.StartTransaction()
        Dim oLock As DocumentLock = acTempDoc.LockDocument()
        Dim acBlkTbl As BlockTable
        acBlkTbl = acTrans.GetObject(acTempDoc.Database.BlockTableId, OpenMode.ForRead)
        Dim acBlkTblRec As BlockTableRecord
        acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
        Dim oEnum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator
        Try

            Dim dbo1 As Entity
            Dim first As Boolean = True
            While oEnum.MoveNext()
                dbo1 = acTrans.GetObject(oEnum.Current(), OpenMode.ForRead)
                If TypeOf dbo1 Is AttributeDefinition Then
                    dbo1.UpgradeOpen()
                    dbo1.Erase()
                ElseIf TypeOf dbo1 Is DBText Then
                    ' Only texts recognised by IsSolenoidTextEntity are erased. Other texts stay,
                    ' and since they are DBText they do not widen the box.
                    If IsSolenoidTextEntity(dbo1) Then
                        dbo1.UpgradeOpen()
                        dbo1.Erase()
                    End If
                Else
                    If dbo1.Visible = True Then
                        Dim extent1 As Extents3d = dbo1.GeometricExtents

                        If first Then
                            minBoundryUcs(0) = extent1.MinPoint.X
                            minBoundryUcs(1) = extent1.MinPoint.Y
                            maxBoundryUcs(0) = extent1.MaxPoint.X
                            maxBoundryUcs(1) = extent1.MaxPoint.Y
                            first = False
                        Else
                            If extent1.MinPoint.X <= minBoundryUcs(0) Then
                                minBoundryUcs(0) = extent1.MinPoint.X
                            End If
                            If extent1.MinPoint.Y <= minBoundryUcs(1) Then
                                minBoundryUcs(1) = extent1.MinPoint.Y
                            End If
                            If extent1.MaxPoint.X >= maxBoundryUcs(0) Then
                                maxBoundryUcs(0) = extent1.MaxPoint.X
                            End If
                            If extent1.MaxPoint.Y >= maxBoundryUcs(1) Then
                                maxBoundryUcs(1) = extent1.MaxPoint.Y
                            End If

                        End If
                    End If
                End If

            End While
            acBlkTbl.Dispose()
            acBlkTblRec.DowngradeOpen()
            acBlkTblRec.Dispose()
            acTrans.Commit()
        Catch ex As Exception
            acTrans.Abort()
        Finally
            oLock.Dispose()

            acTrans.Dispose()
        End Try

        ' Regenerating shows the erasures and colour changes before the capture.
        acTempDoc.Editor.Regen()
        PublicModule.RemoveTextINLayerEUAndUS()

        ' Assigning to UInteger rounds to the nearest whole number. Widths up to 20.32 become 36
        ' and widths below 45.72 become 46. Larger widths become 54, and the height is scaled by
        ' 54.356 / width when that shrinks it. Both values then get 0.508 added and are multiplied
        ' by 4. Example: 100 by 60 gives ratio 0.54356 and height 33, ending at 218 by 134.
        ' Example: 30 by 12 gives 46 and 12, ending at 186 by 50.
        Dim OuteBoxWidth As UInteger = Math.Abs((maxBoundryUcs(0) - minBoundryUcs(0)))
        Dim OuteBoxHeight As UInteger = Math.Abs((maxBoundryUcs(1) - minBoundryUcs(1)))
        Dim Ratio As Double
        If OuteBoxWidth <= 20.32 Then
            OuteBoxWidth = 36
        ElseIf OuteBoxWidth < 45.72 Then
            OuteBoxWidth = 46
        Else
            ' For widths between 45.72 and 54.356 the ratio is above 1, so the test fails and the
            ' height is kept.
            Ratio = 54.356 / OuteBoxWidth
            OuteBoxWidth = 54
            If OuteBoxHeight > (OuteBoxHeight * Ratio) Then
                OuteBoxHeight = OuteBoxHeight * Ratio
            End If
        End If


        OuteBoxWidth = (OuteBoxWidth + 0.508) * 4
        OuteBoxHeight = (OuteBoxHeight + 0.508) * 4


        Dim oldValue As UInteger
        Try
            ' The model background is made white for the capture and set back afterwards; errors
            ' on either side are ignored.
            oldValue = CType(Autodesk.AutoCAD.ApplicationServices.Application.Preferences.Display.GraphicsWinModelBackgrndColor, UInteger)
            Autodesk.AutoCAD.ApplicationServices.Application.Preferences.Display.GraphicsWinModelBackgrndColor = Convert.ToUInt32(System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.White))
        Catch

        End Try
        ' Line smoothing is off during the capture and restored to its earlier value afterwards.
        Dim oSysvariable = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("LINESMOOTHING")
        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("LINESMOOTHING", 0)
        ManageSymbol.CaptureImage(OuteBoxWidth, OuteBoxHeight)
        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("LINESMOOTHING", oSysvariable)
        Try
            Autodesk.AutoCAD.ApplicationServices.Application.Preferences.Display.GraphicsWinModelBackgrndColor = oldValue
        Catch

        End Try
    End Sub
    'Code added for Function Text not coming in white in symbol snapshot
    Private Function IsSolenoidTextEntity(ByVal blkEntity As DBText) As Boolean
        ' Recognises texts made by AddOrUpdateSolenoidID. A text matches when a registered
        ' application name (group 1001) in its XData contains "ID" or "Function", such as
        ' "Solenoid1ID" or "Solenoid0Function", and data can be fetched under that name. SaveImage
        ' erases such texts so they stay out of the preview.
        Dim rbExtention As ResultBuffer = blkEntity.XData
        If rbExtention Is Nothing = False Then
            Dim oResBufEnumerator As ResultBufferEnumerator = rbExtention.GetEnumerator()
            While oResBufEnumerator.MoveNext()
                Dim tpValueEnu As TypedValue = oResBufEnumerator.Current
                If tpValueEnu.TypeCode = 1001 Then

                    If tpValueEnu.Value.ToString().Contains("ID") Then
                        If Not blkEntity.GetXDataForApplication(tpValueEnu.Value.ToString()) Is Nothing Then
                            Return True
                        End If
                    End If
                    If tpValueEnu.Value.ToString().Contains("Function") Then
                        If Not blkEntity.GetXDataForApplication(tpValueEnu.Value.ToString()) Is Nothing Then
                            Return True
                        End If
                    End If

                End If
            End While
        End If

        Return False
    End Function


    ''' <summary>
    ''' Switches off the layers named ISO_TEX_DES_EU and ISO_TEX_DES_US, both of them when both
    ''' exist.
    ''' </summary>
    Private Sub ChangeSolinoidLayer(ByVal acTempDoc As Document)
        Dim acTrans As Transaction = acTempDoc.Database.TransactionManager.StartTransaction()
        Dim DwgLock As DocumentLock = acTempDoc.LockDocument
        Try
            Dim acLyrTbl As LayerTable
            acLyrTbl = acTrans.GetObject(acTempDoc.Database.LayerTableId, OpenMode.ForRead)

            For Each acLayer As ObjectId In acLyrTbl
                Dim acLyrTblrecd As LayerTableRecord
                acLyrTblrecd = acTrans.GetObject(acLayer, OpenMode.ForRead)
                If acLyrTblrecd.Name = "ISO_TEX_DES_EU" Or acLyrTblrecd.Name = "ISO_TEX_DES_US" Then
                    acLyrTblrecd.UpgradeOpen()
                    acLyrTblrecd.IsOff = True

                    acLyrTblrecd.DowngradeOpen()
                End If
            Next
            acTrans.Commit()
        Catch ex As Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
            DwgLock.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Sets the PORT_NAME attribute height to 2 on every PORT block in model space, so all port
    ''' labels have one size in the preview.
    ''' </summary>
    Private Sub ChangePortName(ByVal acTemp As Document)
        Dim oLock As DocumentLock = acTemp.LockDocument()
        Dim Trans As Transaction = acTemp.Database.TransactionManager.StartTransaction()
        Try
            Dim acBlkTbl As BlockTable = Trans.GetObject(acTemp.Database.BlockTableId, OpenMode.ForRead)
            Dim acBlkTblRec As BlockTableRecord = Trans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)
            Dim objEnumerator As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator
            While objEnumerator.MoveNext()
                Dim oBlkEntity As DBObject = Trans.GetObject(objEnumerator.Current, OpenMode.ForRead)
                If TypeOf oBlkEntity Is BlockReference Then
                    Dim oBlockReference As BlockReference = CType(oBlkEntity, BlockReference)
                    If oBlockReference.Name.ToUpper = "PORT" Then
                        Dim oAttrCol As AttributeCollection = oBlockReference.AttributeCollection
                        For intCnt As Integer = 0 To oAttrCol.Count - 1 Step 1
                            Dim oAttrirefrence As AttributeReference = Trans.GetObject(oAttrCol.Item(intCnt), OpenMode.ForRead)
                            If oAttrirefrence.Tag = "PORT_NAME" Then
                                oAttrirefrence.UpgradeOpen()
                                oAttrirefrence.Height = 2
                                oAttrirefrence.DowngradeOpen()
                                oAttrirefrence.Dispose()
                            End If
                        Next
                    End If
                End If
            End While
            Trans.Commit()
        Catch ex As Exception
            Trans.Abort()
        Finally
            oLock.Dispose()
            Trans.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Both handlers keep ComponentType in step with the combo, whether the user changes it or code
    ''' sets its Text.
    ''' </summary>
    Private Sub ComboCompType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboCompType.SelectedIndexChanged
        ComponentType = ComboCompType.Text
    End Sub

    Private Sub ComboCompType_TextChanged(sender As Object, e As EventArgs) Handles ComboCompType.TextChanged
        ComponentType = ComboCompType.Text
    End Sub


    ''' <summary>
    ''' Hides the form so the drawing is free for the selection and point prompts, and passes the
    ''' component type to ManageSymbol. It then runs the add and closes the form, whatever the
    ''' outcome. IsOpenForEdit stays True until FormClosed resets it.
    ''' </summary>
    Private Sub cmdOk_Click(sender As Object, e As EventArgs) Handles cmdOk.Click
        ManageSymbol.IsOpenForEdit = True
        Visible = False
        Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView()
        ManageSymbol.ComponentType = ComponentType
        AddSymbolDragDrop() 'Added for New Symbol UI
        Close()
    End Sub

    ''' <summary>
    ''' Positions the form for the current screen once it is shown.
    ''' </summary>
    Private Sub FAddSymbol_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        CUtility.GetFormLocationAsPerScreen(Me)
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Close()

    End Sub

End Class
