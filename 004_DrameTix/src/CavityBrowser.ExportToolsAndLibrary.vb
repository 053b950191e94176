' Checks and loads what the cavity browser needs before exporting to a component library, which is
' either a file path or a set of SQL Server databases. ShowExportToMDTools and
' UpdateExportToMDTools read the library settings, validate them when SQL is used, and then call
' PopulateExportToMDTools. Only ShowExportToMDTools reads the manifold and its nets from the
' active drawing, so UpdateExportToMDTools depends on an earlier successful Show. SQL validation
' decrypts the stored credentials and opens a trial connection, so SetEncryptor must run before
' DecryptText. ChkForSameItemID and ChkNetList return a localized error text, or an empty string
' when the manifold passes.
#Region "Imports"
Imports System.Resources
Imports VESTDataInterfaceTypes
Imports System.Text
Imports System.Security.Cryptography
Imports System.IO

Imports Autodesk.AutoCAD.Internal
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.UI
Imports Autodesk.AutoCAD.ApplicationServices
Imports VestLocalization


#End Region

#Region "CavityBrowser"
Partial Public Class CavityBrowser
    Inherits System.Windows.Forms.UserControl

#Region "Member Variable"

    ''' <summary>
    ''' Active drawing taken from the document manager by both Show and Update, and later used to
    ''' read unit settings.
    ''' </summary>
    Private WithEvents acDoc As Document

    Private WithEvents ComponentsNodeHI As TreeNode
    Private WithEvents ExternalPortsNodeHI As TreeNode
    Private WithEvents OrificeNodeHI As TreeNode

    Private WithEvents docmanager As DocumentCollection

#End Region

#Region "Public Subs"

    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
        ' Every message in this class comes from resManager.GetString, so this must be set before
        ' any other member runs.
        resManager = oResourceManager
    End Sub

    Public Function ShowExportToMDTools() As Boolean
        Dim oUtility As New HyDrawCAD2024_Utility.CUtility
        IsMDToolsLibAvail = False
        ' The comparisons run left to right, so the first test is True when the path is not blank.
        ' Or then makes the library available when a path is set, when SQL use is on, or both.
        If oUtility.MDToolLibraryPath.Trim = "" = False Or oUtility.UseMDToolsSQLLibrary Then
            IsMDToolsLibAvail = True
        End If
        If IsMDToolsLibAvail Then
            UseMDToolsSQLDB = oUtility.UseMDToolsSQLLibrary
            If UseMDToolsSQLDB = False Then
                MDToolsLibraryPath = oUtility.MDToolLibraryPath
            Else
                ' Validation decrypts the stored user name and password, so the decryptor has to
                ' exist first.
                SetEncryptor()
                If ValidateSQLLibraryPath(oUtility) = False Then Return False
                ' UseSQlParam receives the stored user name and password unchanged; only
                ' Checkconnection decrypts its own copies.
                UseSQlParam.DataSource = oUtility.MDToolsSQLServerName
                UseSQlParam.UserName = oUtility.MDToolsSQLUserName
                UseSQlParam.Password = oUtility.MDToolsSQLPassword
                UseSQlParam.InchDatabase = oUtility.SQLInchMDToolDatabase
                UseSQlParam.MMDatabase = oUtility.SQLMMMDToolDatabase
                UseSQlParam.CommonDatabase = oUtility.SQLCommonMDToolDatabase
                oUtility = Nothing
            End If
        End If
        docmanager = Application.DocumentManager 'And set application manager
        System.Windows.Forms.Control.CheckForIllegalCrossThreadCalls = False
        Dim mstext As String = ""
        Dim objImport As New HyDrawCAD_CommonFunction.CCommand
        ' With SQL in use MDToolsLibraryPath is not assigned above, so the box shows whatever
        ' value the field already holds.
        txtSchematicNameHI.Text = MDToolsLibraryPath
        Dim dbCmd As New HyDrawCAD_CommonFunction.CCommand()
        acDoc = Application.DocumentManager.MdiActiveDocument

        Try
            ' Each call replaces the manifold. GetManifoldData fills it, and the net list is taken
            ' from the same interface only after that succeeds.
            objManifoldHI = New PrideLia.Manifold

            oManifoldDataInterface = New HyDrawCAD_ManifoldInterface.ManifoldInterface(PublicFunctions.msgboxCaption)
            If oManifoldDataInterface.GetManifoldData(objManifoldHI) Then
                NetLists = oManifoldDataInterface.GetNetInfo
                dbCmd.ShowStatusMessage(resManager.GetString("ReadingDataFromTheDrawing"))
                If PopulateExportToMDTools() = False Then
                    dbCmd.HideStausMessage()
                    Return False
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            ' Any exception while reading or populating is shown with its message and turns into
            ' False.
            MsgBox(resManager.GetString("FollowingErrorOccurredWhileReadingTheDrawing") & vbCrLf & ex.Message, , PublicFunctions.msgboxCaption)
            Return False
        End Try

        dbCmd.HideStausMessage()
        Return True
    End Function

    Public Function UpdateExportToMDTools() As Boolean
        Dim oUtility As New HyDrawCAD2024_Utility.CUtility
        IsMDToolsLibAvail = False
        If oUtility.MDToolLibraryPath.Trim = "" = False Or oUtility.UseMDToolsSQLLibrary Then
            IsMDToolsLibAvail = True
        End If
        If IsMDToolsLibAvail Then
            UseMDToolsSQLDB = oUtility.UseMDToolsSQLLibrary
            If UseMDToolsSQLDB = False Then
                MDToolsLibraryPath = oUtility.MDToolLibraryPath
            Else
                SetEncryptor()
                If ValidateSQLLibraryPath(oUtility) = False Then Return False
                UseSQlParam.DataSource = oUtility.MDToolsSQLServerName
                UseSQlParam.UserName = oUtility.MDToolsSQLUserName
                UseSQlParam.Password = oUtility.MDToolsSQLPassword
                UseSQlParam.InchDatabase = oUtility.SQLInchMDToolDatabase
                UseSQlParam.MMDatabase = oUtility.SQLMMMDToolDatabase
                UseSQlParam.CommonDatabase = oUtility.SQLCommonMDToolDatabase
                oUtility = Nothing
            End If
        End If

        docmanager = Application.DocumentManager 'And set application manager
        System.Windows.Forms.Control.CheckForIllegalCrossThreadCalls = False
        Dim msg As String = ""
        txtSchematicNameHI.Text = MDToolsLibraryPath
        Dim oCCommand As New HyDrawCAD_CommonFunction.CCommand
        acDoc = Application.DocumentManager.MdiActiveDocument
        Try

            ' Reuses the manifold from an earlier ShowExportToMDTools. If none was loaded, it
            ' returns False without a message.
            If objManifoldHI IsNot Nothing Then
                oCCommand.ShowStatusMessage(resManager.GetString("ReadingDataFromTheDrawing"))
                If Not PopulateExportToMDTools() Then
                    oCCommand.HideStausMessage()
                    Return False
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            MsgBox(resManager.GetString("FollowingErrorOccurredWhileReadingTheDrawing") & vbCrLf & ex.Message, , PublicFunctions.msgboxCaption)
            Return False
        End Try
        oCCommand.HideStausMessage()
        Return True
    End Function

#End Region

#Region "SQL validation"


    Private Function ValidateSQLLibraryPath(ByVal oUtility As HyDrawCAD2024_Utility.CUtility) As Boolean
        Try
            ' The checks run in a fixed order: server name, common database, at least one unit
            ' database, then a live connection. The first failure shows its message and returns
            ' False. For example, a blank inch database with a metric database set passes the
            ' third check.
            If oUtility.MDToolsSQLServerName Is Nothing OrElse oUtility.MDToolsSQLServerName = "" Then
                MsgBox(resManager.GetString("SqlServerNameIsBlank"), , PublicFunctions.msgboxCaption)
                Return False
            End If
            If oUtility.SQLCommonMDToolDatabase Is Nothing OrElse oUtility.SQLCommonMDToolDatabase = "" Then
                MsgBox(resManager.GetString("MiscellaneousLibraryPathIsBlank"), , PublicFunctions.msgboxCaption)
                Return False
            End If
            If ((oUtility.SQLInchMDToolDatabase Is Nothing OrElse oUtility.SQLInchMDToolDatabase = "") _
            And (oUtility.SQLMMMDToolDatabase Is Nothing OrElse oUtility.SQLMMMDToolDatabase = "")) Then
                MsgBox(resManager.GetString("CavityLibraryPathIsBlank"), , PublicFunctions.msgboxCaption)
                Return False
            End If
            If Checkconnection(oUtility) = False Then
                MsgBox(resManager.GetString("CantConnectToSqlServer"), , PublicFunctions.msgboxCaption)
                Return False
            End If
            Return True
        Catch
        End Try
    End Function

    ''' <summary>
    ''' Builds an OLE DB connection string from the provider, the server and the decrypted
    ''' credentials, then opens it once only to prove the server can be reached.
    ''' </summary>
    Private Function Checkconnection(ByVal oUtility As HyDrawCAD2024_Utility.CUtility) As Boolean
        Dim sSQlserver As String = oUtility.MDToolsSQLServerName
        Dim sSQluser As String = DecryptText(oUtility.MDToolsSQLUserName)
        Dim sSQlPassword As String = DecryptText(oUtility.MDToolsSQLPassword)
        Dim oBuilder As New System.Data.OleDb.OleDbConnectionStringBuilder()
        oBuilder.Provider = If(oUtility.SQLProvider, "")
        oBuilder.DataSource = If(sSQlserver, "")
        oBuilder("User id") = sSQluser
        oBuilder("Password") = sSQlPassword
        Dim sConnectionString As String = oBuilder.ConnectionString
        Dim objConnection As New System.Data.OleDb.OleDbConnection(sConnectionString)
        Try
            ' Any failure to open gives False, and Finally disposes the connection in both cases.
            objConnection.Open()
        Catch ex As Exception
            Return False
        Finally
            objConnection.Dispose()
            objConnection = Nothing
        End Try
        Return True
    End Function

    Friend Function DecryptText(ByVal sCipherText As String) As String
        Try
            Dim byt() As Byte
            ' Text that is not valid Base64, or that fails to decrypt, throws, and the Catch
            ' returns an empty string.
            byt = System.Convert.FromBase64String(sCipherText)
            Dim res As String
            Dim sout As MemoryStream = New MemoryStream(byt)
            Dim outstream As CryptoStream = New CryptoStream(sout, decryptor, CryptoStreamMode.Read)

            ' Declaring tem(byt.Length) gives one byte more than the cipher text, and only the x
            ' bytes actually read are decoded as UTF-8.
            Dim tem(byt.Length) As Byte
            Dim x As Integer = outstream.Read(tem, 0, tem.Length)
            sout.Close()
            outstream.Close()

            res = enc.GetString(tem, 0, x)
            Return res
        Catch
            Return ""
        End Try

    End Function

    Friend Sub SetEncryptor()
        ' enc also serves as the marker that setup has run, so enc and decryptor are created
        ' together once and later calls do nothing.
        If enc Is Nothing Then
            ' Placeholder: supply the 32-byte key
            Dim key As Byte() = New Byte(31) {}
            ' Placeholder: supply the 16-byte initialization vector
            Dim IV As Byte() = New Byte(15) {}
            Dim rm As New RijndaelManaged
            rm.Mode = CipherMode.CBC
            enc = New UTF8Encoding
            decryptor = rm.CreateDecryptor(key, IV)
        End If
    End Sub


#End Region

#Region "Local Functions"

    ''' <summary>
    ''' Compares every pair i &lt; j of cavities and collects each ComponentID that is shared where
    ''' it should not be.
    ''' </summary>
    Private Function ChkForSameItemID() As String
        Dim sMsg As String = String.Empty
        Dim col As Collection
        col = New Collection
        Dim objCavity, objCavity2 As PrideLia.Cavity
        Dim j As Integer
        For i As Integer = 1 To objManifoldHI.NumberOfCavities
            objCavity = objManifoldHI.GetCavity(i)
            For j = i + 1 To objManifoldHI.NumberOfCavities
                objCavity2 = objManifoldHI.GetCavity(j)
                ' Two footprint cavities may share a ComponentID only within the same footprint,
                ' so they are reported only when their FootPrintIDs differ. Any pair where at
                ' least one cavity is not a footprint is reported on a plain ComponentID match.
                If objCavity.IsFootPrint And objCavity2.IsFootPrint Then
                    If objCavity.ComponentID = objCavity2.ComponentID And objCavity.FootPrintID <> objCavity2.FootPrintID Then
                        ' The "ItemID" key prefix means an ID shared by three or more cavities is
                        ' listed only once.
                        If col.Contains("ItemID" + objCavity.ComponentID) = False Then
                            col.Add(objCavity.ComponentID, "ItemID" + objCavity.ComponentID)
                        End If
                        Continue For
                    End If
                Else
                    If objCavity.ComponentID = objCavity2.ComponentID Then
                        If col.Contains("ItemID" + objCavity.ComponentID) = False Then
                            col.Add(objCavity.ComponentID, "ItemID" + objCavity.ComponentID)
                        End If
                        Continue For
                    End If
                End If
            Next
        Next

        If col.Count > 0 Then
            If col.Count > 1 Then
                Dim myItemID As String = String.Empty
                ' The IDs are joined with commas and the localized And before the last one. For
                ' example, A, B and C become "A,B And C".
                For i As Integer = 1 To col.Count
                    If i = 1 Then
                        myItemID = CStr(col(i))
                    ElseIf i = col.Count Then
                        myItemID = myItemID & " " & resManager.GetString("And") & " " & col(i)
                    Else
                        myItemID = myItemID & "," & col(i)
                    End If
                Next
                Return resManager.GetString("ThereAreMultipleComponentsWithItemid") & myItemID & "."
            Else
                Return resManager.GetString("ThereAreMultipleComponentsWithItemid") & col(1) & "."
            End If
        End If
        Return String.Empty
    End Function

    Private Function ChkNetList() As String
        Dim blnError As Boolean = False
        ' A manifold with no nets is treated as a broken net list; any other count passes.
        If objManifoldHI.NumberOfNets = 0 Then blnError = True
        If blnError Then
            Return resManager.GetString("ErrorInNetListRecreateTheNetListToFixTheError")
        End If
        Return String.Empty
    End Function

#End Region

End Class
#End Region
