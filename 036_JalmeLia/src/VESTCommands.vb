Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports HyDrawCAD_CommonFunction.CCommand
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Colors
Imports CalvaTec

''' <summary>
''' Opens and keeps a single library palette for the LibraryExplorer command. The command checks the
''' licence, then, only on the first successful run, checks the library configuration (file paths or
''' an OLE DB connection) through CADUpdates, may run CheckForMigratedLibrary, and builds the
''' palette set around one LibraryExplorer control. The two shared fields hold that palette set and
''' control across command runs, so later runs only show the existing set again. Document events
''' then hide or show the set as drawings change or close, and the public update and hide methods
''' reach the control only after it exists.
''' </summary>
Public Class VESTCommands
    ''' <summary>
    ''' Nothing until the first successful load; LoadLibraryExplorer uses this to decide whether to
    ''' build the palette set or only show it again.
    ''' </summary>
    Public Shared LibraryExplorerPaletteSet As HyDrawPaletteSet
    'refrence for controling in AutoCAD
    Public Shared mypalete As LibraryExplorer

    ''' <summary>
    ''' Entry command. Any exception anywhere in the method is caught, so a failure leaves the
    ''' palette as it was, hides the status message and shows the error text.
    ''' </summary>
    <CommandMethod("LibraryExplorer")> _
    Public Shared Sub LoadLibraryExplorer()
        Dim oStart As HyDrawCAD_CommonFunction.CCommand = Nothing
        Try
            ' One resource manager supplies every localized string and is passed to the explorer
            ' and the settings dialog, so they all use the same language.
            Dim oResManager As New VestLocalization.ResManager
            'License Check
            Dim oLicenseCheck As New HyDrawCAD2024_LicenseCheck.CLicenseCheck
            Dim ErrorString As String = String.Empty
            ' A failed licence check ends the command before any configuration or palette work;
            ' ErrorString receives text from the check but is not shown here.
            If oLicenseCheck.CheckLicenseOnCommandRun(ErrorString) = False Then
                oLicenseCheck = Nothing
                Exit Sub
            End If
            oLicenseCheck = Nothing

            'check The CAD Configuration 
            If LibraryExplorerPaletteSet Is Nothing Then
                'pasing Resource manager value to the library explorer 
                If CADUpdates(oResManager) = True Then
                    ' Returning here abandons the load before anything is created, so the shared
                    ' field stays Nothing and the next run repeats all checks.
                    If CheckForMigratedLibrary(oResManager) = False Then Exit Sub
                End If

                'Initilizing The class 
                oStart = New HyDrawCAD_CommonFunction.CCommand
                ' Once the status message is shown it must be hidden on every exit, which is why
                ' both the failure and the success paths below call HideStausMessage.
                oStart.ShowStatusMessage(oResManager.GetString("LoadingHyDrawLibraryExplorer"))
                ' Set before the constructor runs, so the new control already has its strings
                ' while it initializes.
                LibraryExplorer.SetResourceManager(oResManager)
                mypalete = New LibraryExplorer()
                ' isInitialize is read on the class after construction; if it is False the palette
                ' set is never built and LibraryExplorerPaletteSet stays Nothing, so the next run
                ' starts over.
                If LibraryExplorer.isInitialize = False Then
                    oStart.HideStausMessage()
                    oStart = Nothing
                    Exit Sub
                End If
                'initilizing the class
                LibraryExplorerPaletteSet = New HyDrawPaletteSet(oResManager.GetString("HyDrawLibraryExplorer"), "LibraryExplorer", New Guid("52E011C5-2801-495E-9085-46097F799F33"))
                LibraryExplorerPaletteSet.Add(oResManager.GetString("HyDrawLibraryExplorer"), mypalete)
                LibraryExplorerPaletteSet.Icon = My.Resources.HyDrawCAD2017
                ' The size comes from the saved setting, which
                ' LibraryExplorerPaletteSetSizeChanged writes back on each resize.
                LibraryExplorerPaletteSet.Size = New Size(My.Settings.PalleteSize)
                AddHandler LibraryExplorerPaletteSet.SizeChanged, AddressOf LibraryExplorerPaletteSetSizeChanged

                oStart.HideStausMessage()
                oStart = Nothing
                ' A Dock value of 0 after creation gets the set docked on the left; any other dock
                ' side is kept.
                If LibraryExplorerPaletteSet.Dock = 0 Then
                    LibraryExplorerPaletteSet.Dock = Autodesk.AutoCAD.Windows.DockSides.Left
                End If
            Else
                ' Reuse path: the existing set is shown again, and DisplayPalette is set True
                ' because the document-change handler uses it to decide visibility.
                LibraryExplorerPaletteSet.Visible = True
                LibraryExplorerPaletteSet.DisplayPalette = True
            End If
            ' Applied on both paths, so every command run resets the title bar buttons.
            LibraryExplorerPaletteSet.Style = Autodesk.AutoCAD.Windows.PaletteSetStyles.ShowPropertiesMenu Or _
            Autodesk.AutoCAD.Windows.PaletteSetStyles.ShowAutoHideButton Or Autodesk.AutoCAD.Windows.PaletteSetStyles.ShowCloseButton
            ' When a drawing is destroyed, CloseLibraryExplorerPalette decides whether to hide the
            ' set; this and the handlers below are removed and added again on each run of the
            ' command, so each stays hooked once.
            RemoveHandler Core.Application.DocumentManager.DocumentDestroyed, _
                New DocumentDestroyedEventHandler(AddressOf CloseLibraryExplorerPalette)
            AddHandler Core.Application.DocumentManager.DocumentDestroyed, _
                New DocumentDestroyedEventHandler(AddressOf CloseLibraryExplorerPalette)
            ' For this Dock value with the set not anchored, showing is deferred to AutoCAD's Idle
            ' event; in every other case the set is shown and document changes are hooked at once.
            If LibraryExplorerPaletteSet.Dock = 61440 Then
                If LibraryExplorerPaletteSet.Anchored = False Then
                    ' Declared before it is assigned so the lambda can refer to its own delegate
                    ' when removing it.
                    Dim IdleHandler As EventHandler = Nothing
                    ' The lambda removes itself in Finally, so it runs once even when showing the
                    ' set throws an AutoCAD exception, which is ignored.
                    IdleHandler = Sub(sender As Object, e As EventArgs)
                                      Try
                                          LibraryExplorerPaletteSet.Visible = True
                                          RemoveHandler Core.Application.DocumentManager.DocumentBecameCurrent, AddressOf oDocsManager_BecameCurrent
                                          AddHandler Core.Application.DocumentManager.DocumentBecameCurrent, AddressOf oDocsManager_BecameCurrent
                                      Catch ex As Autodesk.AutoCAD.Runtime.Exception
                                      Finally
                                          RemoveHandler Core.Application.Idle, IdleHandler
                                      End Try
                                  End Sub
                    AddHandler Core.Application.Idle, IdleHandler
                Else
                    LibraryExplorerPaletteSet.Visible = True
                    RemoveHandler Core.Application.DocumentManager.DocumentBecameCurrent, AddressOf oDocsManager_BecameCurrent
                    AddHandler Core.Application.DocumentManager.DocumentBecameCurrent, AddressOf oDocsManager_BecameCurrent
                End If
            Else
                LibraryExplorerPaletteSet.Visible = True
                RemoveHandler Core.Application.DocumentManager.DocumentBecameCurrent, AddressOf oDocsManager_BecameCurrent
                AddHandler Core.Application.DocumentManager.DocumentBecameCurrent, AddressOf oDocsManager_BecameCurrent
            End If

        Catch ex As System.Exception
            If Not oStart Is Nothing Then
                oStart.HideStausMessage()
                oStart = Nothing
            End If
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Makes sure usable library settings exist. In file mode, empty local, corporate or general
    ''' paths are filled from the library manager's settings when its data folder exists, and if the
    ''' paths are still invalid the settings dialog is shown. In SQL mode a test connection with the
    ''' decrypted credentials decides whether the dialog is shown. Cancelling the dialog returns
    ''' False; exceptions are swallowed.
    ''' </summary>
    Private Shared Function CADUpdates(ByVal oResManager As VestLocalization.ResManager) As Boolean
        Try
            Dim oHyDrawConfigUpdator As New HyDrawCAD2024_Utility.CUtility
            'When you calling this the HyDrawCAD.CUtility have already Cadsettings.xml file then call it.
            If oHyDrawConfigUpdator.UseSQLLibrary = False Then
                '----------------------------Move to SYSDATA --------------------------------------------
                If oHyDrawConfigUpdator.IsLocalData Then
                    If oHyDrawConfigUpdator.LocalDataPath.Trim = "" Then

                        Dim oLibraryConfigUpdator As New HyDrawLibraryManager_Utility.CUtility
                        ' Paths are copied only when the source data folder exists, so a missing
                        ' folder leaves the path empty and the validation below then asks the
                        ' user.
                        If IO.Directory.Exists(oLibraryConfigUpdator.DataPath) Then


                            oHyDrawConfigUpdator.LocalDataPath = oLibraryConfigUpdator.DataPath.Trim
                            oHyDrawConfigUpdator.LocalSymbolLibraryPath = oLibraryConfigUpdator.SymbolLibraryPath.Trim
                            oHyDrawConfigUpdator.LocalSubSystemDataPath = oLibraryConfigUpdator.SubSystemDataPath.Trim
                        End If
                    End If
                Else
                    If oHyDrawConfigUpdator.CorporateDataPath.Trim = "" Then
                        Dim oLibraryConfigUpdator As New HyDrawLibraryManager_Utility.CUtility
                        If IO.Directory.Exists(oLibraryConfigUpdator.DataPath) Then
                            oHyDrawConfigUpdator.CorporateDataPath = oLibraryConfigUpdator.DataPath.Trim
                            oHyDrawConfigUpdator.CorporateSymbolLibraryPath = oLibraryConfigUpdator.SymbolLibraryPath.Trim
                            oHyDrawConfigUpdator.CorporateSubSystemDataPath = oLibraryConfigUpdator.SubSystemDataPath.Trim
                        End If
                    End If
                End If

                ' The general paths are filled independently of the local or corporate choice
                ' above.
                If oHyDrawConfigUpdator.DataPath.Trim = "" Then
                    Dim oLibraryConfigUpdator As New HyDrawLibraryManager_Utility.CUtility
                    If IO.Directory.Exists(oLibraryConfigUpdator.DataPath) Then
                        oHyDrawConfigUpdator.DataPath = oLibraryConfigUpdator.DataPath.Trim
                        oHyDrawConfigUpdator.SymbolLibraryPath = oLibraryConfigUpdator.SymbolLibraryPath.Trim
                        oHyDrawConfigUpdator.SubSystemDataPath = oLibraryConfigUpdator.SubSystemDataPath.Trim
                    End If
                End If
                Dim bValidatePaths As Boolean = False
                ' Validation runs after the filling steps, so paths copied above can make the
                ' dialog unnecessary.
                If oHyDrawConfigUpdator.IsValidLibraryPaths = False Then
                    bValidatePaths = True
                End If

                If bValidatePaths Then
                    fSetLibrary.SetResourceManager(oResManager)
                    Dim oSetLibrary As New fSetLibrary
                    ' Only OK lets the method continue; any other dialog result returns False.
                    If Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(oSetLibrary) = System.Windows.Forms.DialogResult.OK Then
                    Else
                        Return False
                    End If
                End If
            Else

                Dim psETest As New HyDrawCAD_CommonFunction.CryptoHelper
                ' User name and password are stored encrypted and are decrypted only to build this
                ' test connection.
                If Checkconnection(oHyDrawConfigUpdator.SQLServerName, oHyDrawConfigUpdator.SQLComponentData, HyDrawCAD_CommonFunction.CryptoHelper.DecryptText(oHyDrawConfigUpdator.SQLUserName), HyDrawCAD_CommonFunction.CryptoHelper.DecryptText(oHyDrawConfigUpdator.SQLPassword)) = False Then
                    fSetLibrary.SetResourceManager(oResManager)
                    Dim oSetLibrary As New fSetLibrary
                    If Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(oSetLibrary) = System.Windows.Forms.DialogResult.OK Then
                    Else
                        Return False
                    End If
                End If

            End If
            Return True
        Catch ex As System.Exception

        End Try

    End Function
    ''' <summary>
    ''' Builds an OLE DB connection string from the stored provider plus the given server, database
    ''' and credentials, and treats a successful Open as valid. Any exception from Open returns
    ''' False, and the connection is disposed in Finally on both paths before the method returns.
    ''' </summary>
    Private Shared Function Checkconnection(ByVal SQLServerName As String, ByVal SQlDatabase As String, ByVal SQLUserName As String, ByVal SQLPwds As String) As Boolean
        Dim oHyDrawConfigUpdator As New HyDrawCAD2024_Utility.CUtility

        Dim oConnectionBuilder As New System.Data.OleDb.OleDbConnectionStringBuilder
        oConnectionBuilder("Provider") = oHyDrawConfigUpdator.SQLProvider
        oConnectionBuilder("Data Source") = SQLServerName
        oConnectionBuilder("Initial Catalog") = SQlDatabase
        oConnectionBuilder("User ID") = SQLUserName
        oConnectionBuilder("Password") = SQLPwds
        ' For example, server S and database D give a string with Provider, Data Source=S, Initial
        ' Catalog=D, User ID and Password entries.
        Dim connectionString As String = oConnectionBuilder.ConnectionString

        Dim objOleDbConnection As New System.Data.OleDb.OleDbConnection(connectionString)
        Try
            objOleDbConnection.Open()
        Catch ex As System.Exception
            Return False
        Finally
            objOleDbConnection.Dispose()
            objOleDbConnection = Nothing
        End Try

        Return True

    End Function
    ''' <summary>
    ''' Base64-decodes the input and reads it through a Rijndael CBC decryptor built from the
    ''' 32-byte Key and 16-byte IV arrays, returning the result as UTF-8 text. Any failure, such as
    ''' input that is not valid Base64 or fails padding, returns an empty string.
    ''' </summary>
    Public Shared Function DecryptText(ByVal CpherText As String) As String
        Try
            Dim Key As Byte() = New Byte(31) {}
            Dim IV As Byte() = New Byte(15) {}
            Dim mRijndael As New System.Security.Cryptography.RijndaelManaged
            mRijndael.Mode = Security.Cryptography.CipherMode.CBC
            Dim UTF8 As New System.Text.UTF8Encoding
            Dim desEncrypt = mRijndael.CreateDecryptor(Key, IV)
            Dim combinedByte() As Byte = Convert.FromBase64String(CpherText)
            Dim msEncrypt As New IO.MemoryStream(combinedByte)
            Dim csEncrypt As New System.Security.Cryptography.CryptoStream(msEncrypt, desEncrypt, System.Security.Cryptography.CryptoStreamMode.Read)
            ' The buffer is one byte longer than the input; FinalLength from the Read call limits
            ' decoding to the bytes actually returned, so unused buffer bytes are never turned
            ' into text.
            Dim fromEncrypt() As Byte = New Byte(combinedByte.Length) {}
            Dim FinalLength As Integer = csEncrypt.Read(fromEncrypt, 0, fromEncrypt.Length)
            'Get the Final Length Of the Decrypted String
            'Close the streams.
            msEncrypt.Close()
            csEncrypt.Close()
            Return UTF8.GetString(fromEncrypt, 0, FinalLength)
        Catch ex As System.Exception
            Return String.Empty
        End Try

    End Function
    ''' <summary>
    ''' Shows a warning when the database is not migrated but carries on. It then widens the
    ''' FrameSize text column of ComponentFrameSize to 100 and runs UpdatetoCAD2018 on the
    ''' configured data path, whose result is returned.
    ''' </summary>
    Private Shared Function CheckForMigratedLibrary(ByVal oResManager As VestLocalization.ResManager) As Boolean
        Dim oHyDrawConfigUpdator As New HyDrawCAD2024_Utility.CUtility
        Dim oComponentData As New TalvaBex.ComponentData
        If oComponentData.isDataAlreadyMigratedFor700 = False Then
            MsgBox(oResManager.GetString("DataBaseIsNotMigratedMigrateYourDataBaseFromHydrawLibraryManager"), MsgBoxStyle.Critical)
        End If
        oComponentData.UpdateTableSize("ComponentFrameSize", "FrameSize", "Text", 100)
        Dim Result As Boolean = oComponentData.UpdatetoCAD2018(oHyDrawConfigUpdator.DataPath)
        If Result = False Then
            oComponentData.Dispose()
            Return False
        Else
            If Not oComponentData Is Nothing Then
                oComponentData.Dispose()
                oComponentData = Nothing
            End If
            oHyDrawConfigUpdator = Nothing
            Return True
        End If
    End Function
    ''' <summary>
    ''' Hides the set when no document is current; otherwise its visibility follows DisplayPalette.
    ''' </summary>
    Private Shared Sub oDocsManager_BecameCurrent(ByVal sender As Object, ByVal e As Autodesk.AutoCAD.ApplicationServices.DocumentCollectionEventArgs)
        Try
            If e.Document Is Nothing Then
                LibraryExplorerPaletteSet.Visible = False
            Else
                LibraryExplorerPaletteSet.Visible = LibraryExplorerPaletteSet.DisplayPalette
            End If
        Catch ex As System.Exception

        End Try
    End Sub
    ''' <summary>
    ''' A document count of 1 when a drawing is destroyed hides the set; with more documents open
    ''' the set is left as it is.
    ''' </summary>
    Private Shared Sub CloseLibraryExplorerPalette(ByVal sender As Object, ByVal e As DocumentDestroyedEventArgs)
        Try
            If Core.Application.DocumentManager.Count = 1 Then
                LibraryExplorerPaletteSet.Visible = False
            End If
        Catch ex As System.Exception

        End Try
    End Sub

    ''' <summary>
    ''' Saves the new size to the setting read when the set is created, and saves it straight away
    ''' so it is kept after AutoCAD restarts.
    ''' </summary>
    Private Shared Sub LibraryExplorerPaletteSetSizeChanged _
         (ByVal sender As Object, ByVal e As Autodesk.AutoCAD.Windows.PaletteSetSizeEventArgs)
        My.Settings.PalleteSize = LibraryExplorerPaletteSet.Size
        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' This forwarder and UpdateButtonState do nothing until the command has created the control,
    ''' so callers may invoke them before the palette exists.
    ''' </summary>
    Public Shared Sub UpdateLibraryExplorer(ByVal FromOption As Boolean)
        If Not mypalete Is Nothing Then
            mypalete.UpdateLibraryExplorer(FromOption)
        End If
    End Sub
    Public Shared Sub UpdateButtonState()
        If Not mypalete Is Nothing Then
            mypalete.ChangeEditButtonState()
        End If
    End Sub

    ''' <summary>
    ''' Hides the set only if it exists and is visible; DisplayPalette is left unchanged.
    ''' </summary>
    Public Shared Sub PalleteHide()
        If Not LibraryExplorerPaletteSet Is Nothing Then
            If LibraryExplorerPaletteSet.Visible = True Then
                LibraryExplorerPaletteSet.Visible = False
            End If
        End If
    End Sub

End Class
