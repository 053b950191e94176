Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD2026_DataEdit
Imports HyDrawCAD2026_DataInterface
Imports HyDrawCAD2024_LicenseCheck
Imports HyDrawCAD2026_LocalLibStruct
Imports HyDrawCAD2026_Settings
Imports HyDrawCAD2026_UnitConverter
Imports HyDrawCAD2026_UserSettings
Imports HyDrawCAD2024_Utility
Imports HyDrawCAD2026_VisualBasic
Imports HyDrawCAD2026_VisualBasic.CUnitConverter
Imports ZalbeVan
Imports HyDrawCAD_CommonFunction
Imports HyDrawCAD_ConnectionSetting
Imports HyDrawCAD_Exception
Imports HyDrawCAD_ExportData
Imports HyDrawCAD_ImportData
Imports ObvaRia
Imports HyDrawCAD_ObjectsManager
Imports HyDrawCAD_PartListManualEdit
Imports HyDrawCAD_PropertyManager.CPropertyManager
Imports HyDrawCAD_RunSQLQuery
Imports HyDrawCAD_Setting
Imports HyDrawCAD_SymbolEditor
Imports Microsoft.Win32
Imports VESTDataGridViewAutoFilter.Logic
Imports VestLocalization
Imports System.ComponentModel


Partial Public Class LibraryExplorer
    Inherits System.Windows.Forms.UserControl
#Region "Delete - Replace"
    Private Function SaveDWGinTempLib(ByVal SymbolName As String) As Boolean
        Try
            ' Save DWG file in Temp folder
            Dim longSymbolName = SymbolName.Split("\"c)
            Dim DatabaseName = longSymbolName(0)
            Dim LibraryName = longSymbolName(1)
            ' Only the segment before the first dot of the file-name part is used as the id for
            ' the download. For example, a key "A\B\C\123.dwg\Valve" yields "123".
            Dim DWGEcadId = longSymbolName(3).Split(".")
            ' The temporary library folder is created on first use so that the FileStream in
            ' SaveDWGFiles has a directory to write into.
            If Not Directory.Exists(TempLibraryPath) Then
                Directory.CreateDirectory(TempLibraryPath)
            End If
            ' The cached file keeps the full file-name segment, extension included. This is the
            ' same name InsertSymbol later assigns to DrawingName, so the insert finds exactly
            ' this file.
            Dim LibPath As String = TempLibraryPath & "\" & longSymbolName(3)
            ' A drawing already in the temporary library is reused as it is. The service is asked
            ' for the file only when no cached copy exists, so a stale file there is never
            ' refreshed.
            If Not File.Exists(LibPath) Then
                Dim symbolDatalist = hydrawOEMServices.FetchDWGFileOEM(DatabaseName, LibraryName, DWGEcadId(0), 0)
                ' An empty result from the service means the symbol has no drawing data. That is
                ' reported as False, and InsertSymbol then shows the "file does not exist or
                ' evaluation version" message.
                If symbolDatalist.Count = 0 Then
                    Return False
                Else
                    ' Only the first returned record is written. Write errors do not surface here:
                    ' SaveDWGFiles swallows them and clears NoExceptionCheckForDWGDownload, so
                    ' this method still returns True and the caller must also test that flag.
                    SaveDWGFiles(LibPath, symbolDatalist.Item(0).VisioFile)
                End If
            End If
        Catch Exc As Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Writes the downloaded bytes to filePath, replacing any existing file (FileMode.Create). It
    ''' reports access, disk and data problems to the user instead of throwing them.
    ''' </summary>
    Private Sub SaveDWGFiles(ByVal filePath As String, ByVal imgOrVisio As Byte())
        Try
            If Not imgOrVisio Is Nothing Then
                Using fstr As FileStream = New FileStream(filePath, System.IO.FileMode.Create)
                    fstr.Write(imgOrVisio, 0, imgOrVisio.GetLength(0))
                End Using
                ' Lets the panel process pending window messages after the write before control
                ' returns to the insert.
                System.Windows.Forms.Application.DoEvents()
                System.Windows.Forms.Application.DoEvents()
                System.Windows.Forms.Application.DoEvents()
            ElseIf imgOrVisio Is Nothing Then
                Throw New Exception("No image data found")
            End If
        Catch exc As UnauthorizedAccessException
            MsgBox(resManager.GetString("OEMFileAccessError"), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, MsgCaption)
            ' Clearing the flag stops InsertSymbol from inserting. It also suppresses its second
            ' message, because the user has already been warned here.
            NoExceptionCheckForDWGDownload = False
        Catch exc As IOException
            MsgBox(resManager.GetString("OEMSpaceError"), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, MsgCaption)
            NoExceptionCheckForDWGDownload = False
        Catch exc As InvalidDataException
            MsgBox(resManager.GetString("OEMInvalidData"), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, MsgCaption)
            NoExceptionCheckForDWGDownload = False
        End Try
    End Sub
    ' -------------------------------------------- HyDrawCAD 2022.0 Start --------------------------------
    ' -------------------------------------------- HyDrawCAD 2022.0 End --------------------------------

    ''' <summary>
    ''' AutoCAD command that inserts or replaces the selected symbol inside one transaction, then
    ''' redraws the surrounding entities and, after a successful replace, updates the parts list.
    ''' Only AutoCAD runtime exceptions are caught; other exceptions leave the command.
    ''' </summary>
    <Autodesk.AutoCAD.Runtime.CommandMethod("InsertSymbol")>
    Public Sub InsertSymbol()
        Dim isReplace = False
        ' Initialize object id of replace Symbol
        Dim NewInsertID As ObjectId = New ObjectId
        ' Initialize object id of oldSymbol
        ' -------------------------------------------- HyDrawCAD 2022.0 Start --------------------------------
        Dim oldSymbolID As New ObjectId
        ' -------------------------------------------- HyDrawCAD 2022.0 End --------------------------------
        oSymbolProperty = New ObvaRia.SymbolProperty(oActiveDocument)
        ' Computed here for an empty id, then computed again once oldSymbolID holds the replaced
        ' symbol.
        Dim isHose = oSymbolProperty.IsHose(oldSymbolID)
        Dim IsFreeInSertSymbol = False
        Dim MessageBoxText As String = String.Empty

        Try
            ' With nothing selected, the command ends before the licence check and the redraw.
            If SelectedSymbolName = String.Empty Then Exit Sub
            Dim oLicenseCheck As CLicenseCheck = New CLicenseCheck()
            Dim oMessage As String = ""
            If Not oLicenseCheck.CheckLicenseOnCommandRun(oMessage) Then
                oLicenseCheck = Nothing
                Exit Sub
            End If
            oLicenseCheck = Nothing
            If isLocalDB = False Then
                Dim isDWGSaved = False
                NoExceptionCheckForDWGDownload = True
                Dim mData As New TalvaBex.ComponentData()
                ' Segment 4 of the key carries the component type. An empty segment stops the
                ' command before any download.
                Dim compType As String = SelectedSymbolName.Split("\"c)(4)
                If compType = "" Then
                    MsgBox(resManager.GetString("ComponentTypeIsNotSpecifiedForTheSelectedSymbol"), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, MsgCaption)
                    Exit Sub
                End If
                If Not mData.CheckIfCompTypeExists(compType, OEMApplicationID) Then
                    MsgBox(resManager.GetString("ComponentType") + " '" + compType + "' " + resManager.GetString("OEMCompTypeNotExist"), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, MsgCaption)
                    Exit Sub
                End If
                ' Fetches the drawing into the temporary library unless it is already cached
                ' there.
                isDWGSaved = SaveDWGinTempLib(SelectedSymbolName)
                ' Both conditions are needed: a failed write still returns True but clears the
                ' flag, as noted in SaveDWGinTempLib.
                If isDWGSaved = True And NoExceptionCheckForDWGDownload = True Then
                    Dim oInsertSymbolClass As CInsertSymbol = New CInsertSymbol()
                    ' Start the first transaction
                    Using oTransaction As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction()
                        Dim oComponentInsert As String = SelectedSymbolName.Split("\"c)(4)
                        oInsertSymbolClass.DrawingFolderPath = TempLibraryPath
                        oInsertSymbolClass.DrawingName = SelectedSymbolName.Split("\"c)(3)
                        ' Replace mode starts either from a stored item id, which keeps the old
                        ' item and assembly ids, or from the "False" parts-list marker, which
                        ' gives an empty item id. Otherwise this is a new insert.
                        If TextSymbolReplace <> String.Empty Then
                            oInsertSymbolClass.ItemID = TextSymbolReplace
                            oInsertSymbolClass.AssemblyID = AcceIDSymbolReplace
                            isReplace = True
                        Else
                            If IsReplaceIncludedInPartList = "False" Then
                                oInsertSymbolClass.ItemID = ""
                                isReplace = True
                            End If
                        End If
                        oInsertSymbolClass.DataLibrary = SelectedSymbolName.Split("\"c)(0)
                        oInsertSymbolClass.ComponentType = oComponentInsert
                        oInsertSymbolClass.SymbolType = OEMstrSymbolType
                        oInsertSymbolClass.AskInsertionPoint = AskForSymbolInsertionPoint
                        ' A replace reuses the old symbol's position; a new insert uses
                        ' SymbolInsertionPoint.
                        If isReplace Then
                            oInsertSymbolClass.InsertPointX = oldPosition.X
                            oInsertSymbolClass.InsertPointY = oldPosition.Y
                            oInsertSymbolClass.InsertPointZ = oldPosition.Z
                        Else
                            oInsertSymbolClass.InsertPointX = SymbolInsertionPoint.X
                            oInsertSymbolClass.InsertPointY = SymbolInsertionPoint.Y
                            oInsertSymbolClass.InsertPointZ = SymbolInsertionPoint.Z
                        End If

                        If isReplace Then
                            ' A failed replace resets isReplace. This skips the stack, orientation
                            ' and parts-list steps below and the parts-list update after the
                            ' transaction. On success, the library name is stored on the new
                            ' symbol.
                            If oInsertSymbolClass.InsertSymbol(NewInsertID, MessageBoxText, isReplace, ReplaceSymbolObjectId) = False Then
                                isReplace = False
                            Else
                                oSymbolProperty.SetOEMName(NewInsertID, SelectedLibraryName, True)
                            End If
                        Else
                            ' An empty mode or "SUBSYSTEM" (in any letter case) inserts the symbol
                            ' as a single object with code 4 and the library name. Any other mode
                            ' inserts it exploded, and the per-symbol steps below are skipped.
                            Dim modEdit = GetLibraryModeInEdit()
                            If modEdit = "" Or modEdit.ToUpper.Equals("SUBSYSTEM") Then
                                If oInsertSymbolClass.InsertSymbol(NewInsertID, MessageBoxText, 4, SelectedLibraryName) = False Then
                                    MsgBox(MessageBoxText, MsgBoxStyle.ApplicationModal, MsgCaption)
                                End If
                            Else
                                If oInsertSymbolClass.InsertExplodedSymbol(NewInsertID, MessageBoxText, True) = False Then
                                    MsgBox(MessageBoxText, MsgBoxStyle.ApplicationModal, MsgCaption)
                                End If
                                IsFreeInSertSymbol = True
                                ' Setting symbol color by the setting option
                                SetSymbolColorPerSetting()
                            End If
                        End If
                        ' Picks up the replaced symbol so that its hose status and id reach
                        ' UpdatePartListForReplace.
                        oldSymbolID = ReplaceSymbolObjectId
                        isHose = oSymbolProperty.IsHose(oldSymbolID)
                        If Not IsFreeInSertSymbol Then
                            SetSymbolColorPerSetting(NewInsertID)
                            ' Stacking and orientation are carried over from the old symbol,
                            ' within the same transaction, before the commit.
                            If isReplace Then
                                AdjustStackAfterRelaceSymbol(NewInsertID, oTransaction)
                                GetDWGOrientationForReplace(oTransaction, NewInsertID)
                                ' Copies the "not in parts list" state onto the replacement, then
                                ' restores the default. Without that reset, the check at the top
                                ' would keep every later insert in replace mode.
                                If IsReplaceIncludedInPartList = "False" Then
                                    oSymbolProperty.SetIncludeInPartList(NewInsertID, IsReplaceIncludedInPartList)
                                    IsReplaceIncludedInPartList = "True"
                                End If
                            End If
                            oInsertSymbolClass = Nothing
                            ' Selects the new symbol using the still-open transaction, before the
                            ' commit.
                            SelectSymbol(NewInsertID, oTransaction)
                        End If
                        ' Commit the first transaction
                        oTransaction.Commit()
                        ' Refreshes the display after the commit so the new symbol appears at
                        ' once.
                        oActiveDocument.Editor.UpdateScreen()
                    End Using
                Else
                    ' When the flag is False, SaveDWGFiles has already shown the reason, so no
                    ' second message is shown.
                    If NoExceptionCheckForDWGDownload = True Then
                        MsgBox(resManager.GetString("DrawingFileNotExistOrUsingEvalVersion"), MsgBoxStyle.ApplicationModal, MsgCaption)
                    End If
                End If
            Else
                If isLocalDB = True Then
                    oUtility = New CUtility
                    ' Both names come from the same call. The part before the first dot is then
                    ' the drawing name looked up in the symbol database.
                    Dim LongSymName As String = oUtility.GetFileName(SelectedSymbolName)
                    Dim DWGShortName As String = oUtility.GetFileName(SelectedSymbolName)
                    Dim DWGShortName_ext = DWGShortName.Split(".")
                    Dim strLongFilename As String
                    Dim importFullFileName As String = String.Empty
                    Dim ComponentType As String = String.Empty
                    Dim SymbolType As String = String.Empty
                    Dim oLibName As String = String.Empty
                    Dim oSymbolDBPath As String = String.Empty
                    Dim libDataBasePath As String
                    ' Fills oLibName and the relative path of the symbol database for the selected
                    ' library. Both relative paths are then prefixed with the utility's
                    ' SymbolLibraryPath.
                    GetDatabaseNamebyLibraryName(SelectedLibraryName, oLibName, oSymbolDBPath)
                    oSymbolDBPath = oUtility.SymbolLibraryPath + oSymbolDBPath
                    libDataBasePath = oUtility.SymbolLibraryPath + symbolLibPath
                    Dim oConnection As New CNodeData()
                    ' Looks up the import file name, symbol type and component type for the
                    ' drawing. On failure, the command ends without a redraw or a parts-list
                    ' update.
                    If Not oConnection.GetSymbolDetailsByDrawingName(oSymbolDBPath, DWGShortName_ext(0), importFullFileName, SymbolType, ComponentType, MessageBoxText) Then
                        Exit Sub
                    End If
                    oConnection = Nothing
                    ' As in the catalogue branch, a symbol without a component type is refused
                    ' before any transaction starts.
                    If ComponentType = "" Then
                        MsgBox(resManager.GetString("ComponentTypeIsNotSpecifiedForTheSelectedSymbol"), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, MsgCaption)
                        Exit Sub
                    End If
                    Dim oInsertSymbolClass As New ObvaRia.CInsertSymbol
                    ' Start the first transaction
                    Dim oTransaction As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction()
                    ' Try/Finally stands in for Using here. Disposing a transaction that was never
                    ' committed rolls back everything done in it.
                    Try
                        ' The path is built from libDataBasePath, then importFullFileName as a
                        ' folder, then importFullFileName followed by the text "dwg".
                        strLongFilename = libDataBasePath + "\" + importFullFileName + "\" + importFullFileName + "dwg"
                        oInsertSymbolClass.DrawingFolderPath = strLongFilename
                        oInsertSymbolClass.DrawingName = DWGShortName
                        If TextSymbolReplace <> String.Empty Then
                            oInsertSymbolClass.ItemID = TextSymbolReplace
                            oInsertSymbolClass.AssemblyID = AcceIDSymbolReplace
                            isReplace = True
                        Else
                            If IsReplaceIncludedInPartList = "False" Then
                                oInsertSymbolClass.ItemID = ""
                                isReplace = True
                            End If
                        End If
                        oInsertSymbolClass.DataLibrary = oLibName
                        oInsertSymbolClass.ComponentType = ComponentType
                        oInsertSymbolClass.SymbolType = SymbolType
                        oInsertSymbolClass.AskInsertionPoint = AskForSymbolInsertionPoint
                        If isReplace Then
                            oInsertSymbolClass.InsertPointX = oldPosition.X
                            oInsertSymbolClass.InsertPointY = oldPosition.Y
                            oInsertSymbolClass.InsertPointZ = oldPosition.Z
                        Else
                            oInsertSymbolClass.InsertPointX = SymbolInsertionPoint.X
                            oInsertSymbolClass.InsertPointY = SymbolInsertionPoint.Y
                            oInsertSymbolClass.InsertPointZ = SymbolInsertionPoint.Z
                        End If
                        If isReplace Then
                            ' Unlike the catalogue branch, a successful local replace does not
                            ' store a library name on the new symbol.
                            If oInsertSymbolClass.InsertSymbol(NewInsertID, MessageBoxText, isReplace, ReplaceSymbolObjectId) = False Then
                                isReplace = False
                            End If
                        Else
                            Dim modEdit = GetLibraryModeInEdit()
                            If modEdit = "" Or modEdit.ToUpper.Equals("SUBSYSTEM") Then
                                ' Local symbols are inserted with code 1 and no library name,
                                ' where catalogue symbols use 4 and the selected library.
                                If oInsertSymbolClass.InsertSymbol(NewInsertID, MessageBoxText, 1, "") = False Then
                                    MsgBox(MessageBoxText, MsgBoxStyle.ApplicationModal, MsgCaption)
                                End If
                            Else
                                If oInsertSymbolClass.InsertExplodedSymbol(NewInsertID, MessageBoxText, True) = False Then
                                    MsgBox(MessageBoxText, MsgBoxStyle.ApplicationModal, MsgCaption)
                                End If
                                IsFreeInSertSymbol = True
                                ' Setting symbol color by the setting option
                                SetSymbolColorPerSetting()
                            End If
                        End If
                        oldSymbolID = ReplaceSymbolObjectId
                        isHose = oSymbolProperty.IsHose(oldSymbolID)
                        If Not IsFreeInSertSymbol Then
                            SetSymbolColorPerSetting(NewInsertID)
                            If isReplace Then
                                AdjustStackAfterRelaceSymbol(NewInsertID, oTransaction)
                                GetDWGOrientationForReplace(oTransaction, NewInsertID)
                                If IsReplaceIncludedInPartList = "False" Then
                                    oSymbolProperty.SetIncludeInPartList(NewInsertID, IsReplaceIncludedInPartList)
                                    IsReplaceIncludedInPartList = "True"
                                End If
                            End If
                            oInsertSymbolClass = Nothing
                            SelectSymbol(NewInsertID, oTransaction)
                        End If
                        ' Commit the first transaction
                        oTransaction.Commit()
                        oActiveDocument.Editor.UpdateScreen()
                        ' Dispose the first transaction
                    Finally
                        If oTransaction IsNot Nothing Then oTransaction.Dispose()
                    End Try
                End If
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            isReplace = False
            MsgBox(ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, MsgCaption)
        End Try
        ' Runs even when the insert failed or found no symbol. It collects the ids the command
        ' object returns for the new insert and redraws them.
        Dim oCommandClass As New CCommand(oActiveDocument)
        Dim oPolygonCrossingCollection = oCommandClass.SelectPolygonCrossing(NewInsertID)
        RegenEntity(oPolygonCrossingCollection)
        oCommandClass = Nothing
        ' The parts list is updated only after a replace that succeeded, and only after its
        ' transaction has been committed.
        If isReplace = True Then
            UpdatePartListForReplace(oldSymbolID, NewInsertID, isHose)
        End If
    End Sub

    ''' <summary>
    ''' Opens each entity for write, flags its graphics as modified so it is redrawn, and drops it
    ''' back to read.
    ''' </summary>
    Private Sub RegenEntity(ByVal ObjIDCol As ObjectIdCollection)
        ' Start the transaction
        Dim oTransaction As Transaction = oActiveDocument.TransactionManager.StartTransaction()
        Try
            ' An empty collection commits a transaction that changed nothing.
            For Each entId As ObjectId In ObjIDCol
                Dim ent As Entity = oTransaction.GetObject(entId, OpenMode.ForWrite)
                ent.RecordGraphicsModified(True)
                ent.DowngradeOpen()
            Next
            ' Commit the transaction
            oTransaction.Commit()
        Catch ex As System.Exception
            ' Cancel the transaction
            oTransaction.Abort()
        Finally
            ' Dispose the transaction
            oTransaction.Dispose()
        End Try
    End Sub

#End Region

End Class
