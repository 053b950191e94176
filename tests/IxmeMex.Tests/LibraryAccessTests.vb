Imports System.IO
Imports IxmeMex
Imports Xunit

Public Class LibraryAccessTests

    ''' <summary>
    ''' Without SQL settings the tooling library is the Access file in the given folder: a folder
    ''' without it is refused. Settings in library mode 1 turn the library path into a SQL Server
    ''' connection string naming the database of the unit.
    ''' </summary>
    <Fact>
    Public Sub LibraryIsTheAccessFileUnlessSqlSettingsSayServer()
        Dim configHome As String = Path.Combine(Path.GetTempPath(), "vest005-" & Guid.NewGuid().ToString("N"))
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", configHome)
        Dim libraryFolder As String = Path.Combine(configHome, "Library")
        Directory.CreateDirectory(libraryFolder)
        Dim settingsFile As String = Nothing
        ' The code prefers the machine-wide settings folder when it exists; another part's run may have made it.
        Dim common As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "VEST", "MDTools 985")
        Dim commonAside As String = common & ".aside-" & Guid.NewGuid().ToString("N")
        If Directory.Exists(common) Then Directory.Move(common, commonAside)
        ' The per-user copy of the SQL settings is read when the common folder cannot be written.
        Try
            Dim ex As FileNotFoundException = Assert.Throws(Of FileNotFoundException)(Function() New CavityAddOns(libraryFolder, "Inch"))
            Assert.Equal("Cavity Library does not exist on specified path.", ex.Message)

            Dim userSettings As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "VEST", "MDTools 985")
            Directory.CreateDirectory(userSettings)
            settingsFile = Path.Combine(userSettings, "MDToolsSqlDBSettings.xml")
            File.WriteAllText(settingsFile, "<VESTMDToolsSqlSetting><DataSource>srv</DataSource><InchDatabase>InchLib</InchDatabase><MMDatabase>MMLib</MMDatabase><LibraryMode>1</LibraryMode></VESTMDToolsSqlSetting>")
            Dim inchPath As String = libraryFolder
            Dim oConnection As New SqlDataConnection(inchPath, "INCH")
            Assert.Equal("Provider=SQLOLEDB;Data Source=srv;Initial Catalog=InchLib;User id=;Password=;", inchPath)
            Dim mmPath As String = libraryFolder
            oConnection = New SqlDataConnection(mmPath, "MM")
            Assert.Contains("Initial Catalog=MMLib;", mmPath)
        Finally
            If settingsFile IsNot Nothing Then
                File.WriteAllText(settingsFile, "<VESTMDToolsSqlSetting><LibraryMode>0</LibraryMode></VESTMDToolsSqlSetting>")
                Dim oReset As New SqlDataConnection(libraryFolder, "INCH")
            End If
            Directory.Delete(configHome, True)
            If Directory.Exists(common) Then Directory.Delete(common, True)
            If Directory.Exists(commonAside) Then Directory.Move(commonAside, common)
        End Try
    End Sub

    ''' <summary>The cavity library opened on a folder without it shows why and refuses, so its callers stop at their own message.</summary>
    <Fact>
    Public Sub CavityLibraryOnAFolderWithoutItIsRefused()
        HostDialogs.Dialogs.Attach(Function() Nothing, New StringWriter(), Sub(line) Return)
        Assert.Throws(Of FileNotFoundException)(Function() New CavityLibrary(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N")), "MM"))
    End Sub

    ''' <summary>
    ''' 005's own queries on the shipped tooling library: a footprint child's library code, cavity index and
    ''' footprint index (the library name is compared as Access text, its trailing blank ignored), and the
    ''' library's bolt holes.
    ''' </summary>
    <Fact>
    Public Sub ShippedLibraryAnswersFootprintAndBoltHoleQueries()
        Dim oLibrary As New CavityLibrary(Path.Combine(Path.GetDirectoryName(GetType(CavityLibrary).Assembly.Location), "MDToolsLibrary"), "MM")
        Try
            Assert.Equal("1;4;2;", oLibrary.GetLibraryCodeCavityIndexAndFootPrintIndex("Standard", "D03", "A"))
            Assert.Equal({"BH-TAP", "BH-THRU"}, oLibrary.GetCavitiesInALibrary("Standard", False, 0, False, "BH"))
        Finally
            oLibrary.CloseConn()
        End Try
    End Sub
    ''' <summary>A copy of the shipped library in a new temporary folder.</summary>
    Private Shared Function CopyOfTheLibrary() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "vest005-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        For Each libraryFile As String In Directory.GetFiles(Path.Combine(Path.GetDirectoryName(GetType(CavityLibrary).Assembly.Location), "MDToolsLibrary"))
            File.Copy(libraryFile, Path.Combine(folder, Path.GetFileName(libraryFile)))
        Next
        Return folder
    End Function
    ''' <summary>
    ''' Deleting a cavity whose undercut is still linked leaves the undercut and its machining steps in the
    ''' library (a copy of the shipped one).
    ''' </summary>
    <Fact>
    Public Sub DeletingACavityKeepsTheMachiningStepsOfItsLinkedUnderCut()
        Dim folder As String = CopyOfTheLibrary()
        Dim oAddOns As New CavityAddOns(folder, "MM")
        Dim oLibrary As New CavityLibrary(folder, "MM")
        Try
            oAddOns.InsertCavityUnderCut(New CavityUnderCutProperty With {.LibraryCode = 1, .CavityIndex = "1", .UnderCutIndex = 1})
            oLibrary.DeleteCavity("Standard", "CVT-10-2")
            Dim steps As New System.Data.DataTable
            oAddOns.GetUnderCutsMachiningInfo(steps, "1")
            Assert.Equal(1, steps.Rows.Count)
        Finally
            oAddOns.CloseConn()
            oLibrary.CloseConn()
            Directory.Delete(folder, True)
        End Try
    End Sub
    ''' <summary>
    ''' A footprint child whose port name was cleared (stored as null) does not stop a sibling from
    ''' becoming the one the footprint is dimensioned from.
    ''' </summary>
    <Fact>
    Public Sub FootprintChildWithoutPortNameLetsASiblingBecomeDimensioned()
        Dim folder As String = CopyOfTheLibrary()
        Dim oLibrary As New CavityLibrary(folder, "MM")
        Try
            Dim children() As VelviNex.Cavity = Nothing
            oLibrary.GetSelectedCavityV2("Standard", "D03", children, True)
            Dim boltHole As VelviNex.Cavity = children.First(Function(c) c.PortApplicationName = "BH1")
            boltHole.PortApplicationName = ""
            oLibrary.UpdateFootprintV2("Standard", "5", boltHole, True)
            Dim portA As VelviNex.Cavity = children.First(Function(c) c.PortApplicationName = "A")
            portA.IsDimensionedFromThisCav = True
            oLibrary.UpdateFootprintV2("Standard", "2", portA, True)
            oLibrary.GetSelectedCavityV2("Standard", "D03", children, True)
            Assert.Equal({"A"}, children.Where(Function(c) c.IsDimensionedFromThisCav).Select(Function(c) c.PortApplicationName).ToArray())
        Finally
            oLibrary.CloseConn()
            Directory.Delete(folder, True)
        End Try
    End Sub
    ''' <summary>
    ''' A library cavity marked as a construction port and saved back keeps the mark, which the library
    ''' stores in PlugPort as "1" (a copy of the shipped library).
    ''' </summary>
    <Fact>
    Public Sub UpdatingACavityKeepsItsConstructionPortMark()
        Dim folder As String = CopyOfTheLibrary()
        Dim oLibrary As New CavityLibrary(folder, "MM")
        Try
            Dim children() As VelviNex.Cavity = Nothing
            Dim port As VelviNex.Cavity = oLibrary.GetSelectedCavity("Standard", "SAE-6", children)
            port.IsConstructionPort = True
            oLibrary.UpdateCavity("Standard", "SAE-6", port)
            port = oLibrary.GetSelectedCavity("Standard", "SAE-6", children)
            Assert.True(port.IsConstructionPort)
            Assert.Equal("1", port.PlugPort)
        Finally
            oLibrary.CloseConn()
            Directory.Delete(folder, True)
        End Try
    End Sub
End Class
