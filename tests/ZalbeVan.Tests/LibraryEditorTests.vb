Imports System.Diagnostics
Imports System.IO
Imports System.Windows.Forms
Imports Xunit

''' <summary>The library editor's forms (045), started by their commands typed in the host, on a copy of the
''' shipped library.</summary>
Public Class LibraryEditorTests
    Private Shared ReadOnly Dir As String = Path.GetDirectoryName(GetType(LibraryEditorTests).Assembly.Location)
    Private ReadOnly Copy As String = Path.Combine(Path.GetTempPath(), "zalbevan-" & Guid.NewGuid.ToString("N"))

    ''' <summary>A copy of the library built beside the tests, made the library (Options), as the host program started by
    ''' these tests reads it too.</summary>
    Public Sub New()
        Dim Shipped As String = Path.Combine(Dir, "HyDrawLibrary")
        For Each f As String In Directory.GetFiles(Shipped, "*", SearchOption.AllDirectories)
            Directory.CreateDirectory(Path.GetDirectoryName(Copy & f.Substring(Shipped.Length)))
            File.Copy(f, Copy & f.Substring(Shipped.Length))
        Next
        Dim oUtility As New HyDrawCAD2024_Utility.CUtility
        oUtility.DataPath = Path.Combine(Copy, "Data")
        oUtility.SymbolLibraryPath = Path.Combine(Copy, "Symbols")
        oUtility.SubSystemDataPath = Path.Combine(Copy, "SubSystems")
    End Sub

    ''' <summary>Runs the host program with the plug-in on the typed lines, as a user does; what it printed.</summary>
    Private Shared Function RunHostProgram(ParamArray Lines As String()) As String
        Dim Start As New ProcessStartInfo("mono", String.Format("""{0}"" --load ""{1}""", Path.Combine(Dir, "AcadHost.exe"), Path.Combine(Dir, "ZalbeVan.dll"))) With
            {.RedirectStandardInput = True, .RedirectStandardOutput = True, .UseShellExecute = False}
        Using oHost As Process = Process.Start(Start)
            oHost.StandardInput.Write(String.Join(vbLf, Lines) & vbLf)
            oHost.StandardInput.Close()
            Dim Output As String = oHost.StandardOutput.ReadToEnd()
            oHost.WaitForExit()
            Return Output
        End Using
    End Function

    ''' <summary>The master symbol and master sub-system editors: the command asks for the library drawing, its form
    ''' opens it, and Save writes the drawing and its preview in the library's gif folder.</summary>
    <Theory>
    <InlineData("ModifyMasterSymbol", "Symbols/Hydraulic Symbols/Symbols/Valves/Valvesdwg/RELIEF_VALVE.dwg", "Symbols/Hydraulic Symbols/Symbols/Valves/Valvesgif/RELIEF_VALVE.gif")>
    <InlineData("ModifyMasterSubSystem", "SubSystems/Symbols/001/001dwg/HPU_SMALL.dwg", "SubSystems/Symbols/001/001gif/HPU_SMALL.gif")>
    Public Sub MasterEditorSaveWritesTheLibraryDrawingAndItsPreview(ByVal Command As String, ByVal Drawing As String, ByVal Preview As String)
        For Each f As String In {Drawing, Preview}
            File.SetLastWriteTimeUtc(Path.Combine(Copy, f), New DateTime(2000, 1, 1))
        Next
        Dim Output As String = RunHostProgram(Command, Path.Combine(Copy, Drawing), "click cmdSave")
        For Each f As String In {Drawing, Preview}
            Assert.True(File.GetLastWriteTimeUtc(Path.Combine(Copy, f)).Year > 2000, f & vbLf & Output)
        Next
        Assert.DoesNotContain("error", Output)
    End Sub

    ''' <summary>A host in this process with the plug-in loaded; message boxes print as in the host program.</summary>
    Private Shared Function StartHost(Optional ByVal Typed As String = "") As AcadHost.Host
        Dim oHost As New AcadHost.Host(New StringReader(Typed), New StringWriter())
        HostDialogs.Dialogs.Attach(Function() Nothing, New StringWriter(), Sub(Line)
                                                                           End Sub)
        oHost.Start({Path.Combine(Dir, "ZalbeVan.dll")}, Nothing)
        Return oHost
    End Function

    ''' <summary>LibraryEditPort in an open symbol drawing lists the drawing's ports by name.</summary>
    <Fact>
    Public Sub LibraryEditPortListsTheDrawingsPorts()
        Dim oHost As AcadHost.Host = StartHost()
        oHost.Execute("OPEN " & Path.Combine(Copy, "Symbols/Hydraulic Symbols/Symbols/Valves/Valvesdwg/RELIEF_VALVE.dwg"))
        oHost.Execute("LibraryEditPort")
        Dim oForm As ZalbeVan.LibraryEditPort = Application.OpenForms.OfType(Of ZalbeVan.LibraryEditPort)().Single()
        Assert.Equal({"P", "T"}, oForm.DGVPorts.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("NewName").Value)).ToArray())
        oForm.Close()
        oHost.Stop()
    End Sub

    ''' <summary>EditPortSymbol stops at ExternalPort's licence check (refused here): no form. Behind it, FModifyPort
    ''' opens the library's port drawing and Save writes it back.</summary>
    <Fact>
    Public Sub EditPortSymbolStopsAtTheLicenceCheckAndBehindItFModifyPortSavesThePort()
        Dim Port As String = Path.Combine(Copy, "Symbols/Miscellaneous Symbols/dwg/00148Circle.dwg")
        Dim oHost As AcadHost.Host = StartHost("EditPortSymbol" & vbLf & Port & vbLf)
        oHost.Run()
        Assert.Empty(Application.OpenForms.OfType(Of ZalbeVan.FModifyPort)())
        File.SetLastWriteTimeUtc(Port, New DateTime(2000, 1, 1))
        EditAndSavePort(Port)
        oHost.Stop()
        Assert.True(File.GetLastWriteTimeUtc(Port).Year > 2000)
    End Sub

    ''' <summary>What EditPortSymbol does once the licence passes, and Save in FModifyPort. (A method of its own: the
    ''' editor's module takes the active document when first used, so the host starts first.)</summary>
    Private Shared Sub EditAndSavePort(ByVal Port As String)
        ZalbeVan.MModifySymbol.mvrDwgPath = Port
        ZalbeVan.MModifySymbol.mvrrGIFPath = Port.Replace("dwg", "gif")
        ZalbeVan.FModifyPort.SetResourceManager(New VestLocalization.ResManager)
        Dim oForm As New ZalbeVan.FModifyPort
        oForm.Show()
        oForm.cmdSave.PerformClick()
    End Sub
End Class
