Imports System.IO
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Xunit
Imports System.Diagnostics

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The CreateImage command in the AutoCAD host, on a folder holding one symbol drawing.</summary>
Public Class CreateImageTests
    ''' <summary>OK on the folder writes the drawing's image beside it as a .gif and leaves the drawing
    ''' as it was.</summary>
    <Fact>
    Public Sub CreateImageWritesAGifBesideEachDrawing()
        Dim Folder As String = Path.Combine(Path.GetTempPath(), "create-image-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Folder)
        Dim Drawing As String = Path.Combine(Folder, "CHECK_VALVE.dwg")
        Using oDb As New Database(True, False)
            Using oTrans As Transaction = oDb.TransactionManager.StartTransaction()
                Dim oSpace As BlockTableRecord = oTrans.GetObject(oDb.CurrentSpaceId, OpenMode.ForWrite)
                oSpace.AppendEntity(New Line(New Point3d(0, 0, 0), New Point3d(25, 10, 0)))
                oTrans.Commit()
            End Using
            oDb.SaveAs(Drawing, DwgVersion.Current)
        End Using
        Dim Before As String = File.ReadAllText(Drawing)
        Dim oHost As New AcadHost.Host(New StringReader("CreateImage" & vbLf), New StringWriter())
        oHost.Start({GetType(ZalbeVan.FRmCreateImage).Assembly.Location}, Nothing)
        oHost.Run()
        Dim oForm As ZalbeVan.FRmCreateImage = Application.OpenForms.OfType(Of ZalbeVan.FRmCreateImage).Last()
        oForm.Controls.Find("TextBox1", True)(0).Text = Folder
        CType(oForm.Controls.Find("OK", True)(0), Button).PerformClick()
        oHost.Stop()
        Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.CloseAndDiscard()
        Assert.True(File.Exists(Path.Combine(Folder, "CHECK_VALVE.gif")))
        Assert.Equal(Before, File.ReadAllText(Drawing))
    End Sub
End Class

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

    ''' <summary>The names of a drawing's PORT references, in drawing order.</summary>
    Private Shared Function PortNames(ByVal Drawing As String) As String()
        Using db As New Database(False, True)
            db.ReadDwgFile(Drawing, FileShare.Read, True, "")
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Dim ms As BlockTableRecord = tr.GetObject(CType(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)(BlockTableRecord.ModelSpace), OpenMode.ForRead)
                Return ms.Cast(Of ObjectId).Select(Function(id) tr.GetObject(id, OpenMode.ForRead)).OfType(Of BlockReference).Where(Function(b) b.Name = "PORT").
                    Select(Function(b) b.AttributeCollection.Cast(Of ObjectId).Select(Function(a) CType(tr.GetObject(a, OpenMode.ForRead), AttributeReference)).Single(Function(a) a.Tag = "PORT_NAME").TextString).ToArray()
            End Using
        End Using
    End Function

    ''' <summary>LibraryEditPort in an open symbol drawing lists the drawing's ports by name; a name typed in its grid
    ''' and Save rename that port, and the drawing saved holds the new name and no block definition but its ports' one.</summary>
    <Fact>
    Public Sub LibraryEditPortRenamesAPortOfTheDrawing()
        Dim Valve As String = Path.Combine(Copy, "Symbols/Hydraulic Symbols/Symbols/Valves/Valvesdwg/RELIEF_VALVE.dwg")
        Dim oHost As AcadHost.Host = StartHost()
        For Each Line As String In {"OPEN " & Valve, "LibraryEditPort", "choose DGVPorts P NewName", "set DGVPorts PIN", "click cmdSave", "SAVE"}
            oHost.Execute(Line)
        Next
        oHost.Stop()
        Assert.Equal({"PIN", "T"}, PortNames(Valve))
        Using db As New Database(False, True)
            db.ReadDwgFile(Valve, FileShare.Read, True, "")
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Assert.Equal({"*Model_Space", "*Paper_Space", "PORT"}, CType(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable).Cast(Of ObjectId).Select(Function(id) CType(tr.GetObject(id, OpenMode.ForRead), BlockTableRecord).Name))
            End Using
        End Using
    End Sub

    ''' <summary>EditPortSymbol stops at ExternalPort's licence check (refused here): no form. Behind it, FModifyPort
    ''' opens the library's port drawing, names typed in its port grid are written and Save saves the drawing; opened
    ''' again it lists the saved names, and renaming one port keeps the other's name.</summary>
    <Fact>
    Public Sub EditPortSymbolStopsAtTheLicenceCheckAndBehindItFModifyPortRenamesThePorts()
        Dim Port As String = Path.Combine(Copy, "Symbols/Miscellaneous Symbols/dwg/00148Circle.dwg")
        Dim oHost As AcadHost.Host = StartHost("EditPortSymbol" & vbLf & Port & vbLf)
        oHost.Run()
        Assert.Empty(Application.OpenForms.OfType(Of ZalbeVan.FModifyPort)())
        EditAndSavePort(Port, "choose DataGridViewPorts #1 NewName", "set DataGridViewPorts A", "choose DataGridViewPorts #2 NewName", "set DataGridViewPorts B")
        EditAndSavePort(Port, "choose DataGridViewPorts B NewName", "set DataGridViewPorts C")
        oHost.Stop()
        Assert.Equal({"A", "C"}, PortNames(Port))
    End Sub

    ''' <summary>Save in FModifyPort while a command runs in the port drawing saves the renamed ports to its file before
    ''' the drawing's close is queued.</summary>
    <Fact>
    Public Sub FModifyPortSaveWhileACommandRunsSavesTheRenamedPorts()
        Dim Port As String = Path.Combine(Copy, "Symbols/Miscellaneous Symbols/dwg/00148Circle.dwg")
        Dim oHost As AcadHost.Host = StartHost()
        Dim Edit As Action = Sub()
                                 ZalbeVan.MModifySymbol.mvrDwgPath = Port
                                 ZalbeVan.MModifySymbol.mvrrGIFPath = Port.Replace("dwg", "gif")
                                 ZalbeVan.FModifyPort.SetResourceManager(New VestLocalization.ResManager)
                                 Call New ZalbeVan.FModifyPort().Show()
                             End Sub
        Edit()
        HostDialogs.Dialogs.Execute("choose DataGridViewPorts #1 NewName")
        HostDialogs.Dialogs.Execute("set DataGridViewPorts A")
        Dim oPortDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        GetType(Autodesk.AutoCAD.ApplicationServices.Document).GetProperty("CommandInProgress").SetValue(oPortDoc, "LINE")
        HostDialogs.Dialogs.Execute("click cmdSave")
        oHost.Stop()
        Assert.Contains("A", PortNames(Port))
    End Sub

    ''' <summary>What EditPortSymbol does once the licence passes, the lines typed in FModifyPort, and its Save. (A method
    ''' of its own: the editor's module takes the active document when first used, so the host starts first.)</summary>
    Private Shared Sub EditAndSavePort(ByVal Port As String, ParamArray Typed As String())
        ZalbeVan.MModifySymbol.mvrDwgPath = Port
        ZalbeVan.MModifySymbol.mvrrGIFPath = Port.Replace("dwg", "gif")
        ZalbeVan.FModifyPort.SetResourceManager(New VestLocalization.ResManager)
        Dim oForm As New ZalbeVan.FModifyPort
        oForm.Show()
        For Each Line As String In Typed.Concat({"click cmdSave"})
            HostDialogs.Dialogs.Execute(Line)
        Next
    End Sub

    ''' <summary>ModifyMasterSymbol lists one solenoid row per solenoid ID label: a text carrying another application's
    ''' extended data is no solenoid.</summary>
    <Fact>
    Public Sub MasterEditorListsNoSolenoidForATextOfAnotherApplication()
        Dim Valve As String = Path.Combine(Copy, "Symbols/Hydraulic Symbols/Symbols/Valves/Valvesdwg/RELIEF_VALVE.dwg")
        Using db As New Database(False, True)
            db.ReadDwgFile(Valve, FileShare.Read, True, "")
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Dim Apps As RegAppTable = tr.GetObject(db.RegAppTableId, OpenMode.ForWrite)
                Dim App As New RegAppTableRecord With {.Name = "NOTE"}
                Apps.Add(App)
                tr.AddNewlyCreatedDBObject(App, True)
                Dim Note As New DBText With {.TextString = "Note", .Position = New Point3d(0, -20, 0), .Height = 2.5}
                CType(tr.GetObject(CType(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord).AppendEntity(Note)
                tr.AddNewlyCreatedDBObject(Note, True)
                Note.XData = New ResultBuffer(New TypedValue(1001, "NOTE"), New TypedValue(1000, "x"))
                tr.Commit()
            End Using
            db.SaveAs(Valve, DwgVersion.Current)
        End Using
        Dim oHost As AcadHost.Host = StartHost(Valve & vbLf)
        oHost.Execute("ModifyMasterSymbol")
        Dim oForm As ZalbeVan.FModifyMaster = Application.OpenForms.OfType(Of ZalbeVan.FModifyMaster).Single()
        Dim Rows As Integer = CType(oForm.Controls.Find("DataGridViewSolenoid", True)(0), DataGridView).Rows.Count
        oForm.Close()
        oHost.Stop()
        Assert.Equal(0, Rows)
    End Sub

    ''' <summary>A solenoid whose ID label has no ID yet is listed by its name label, tagged with the name on the other
    ''' naming layer beside it (two units off), not with the other solenoid's far away.</summary>
    <Theory>
    <InlineData("ModifyMasterSymbol", "Symbols/Hydraulic Symbols/Symbols/Valves/Valvesdwg/RELIEF_VALVE.dwg")>
    Public Sub MasterEditorTagsASolenoidNameWithItsOtherNameBesideIt(ByVal Command As String, ByVal Drawing As String)
        Dim Symbol As String = Path.Combine(Copy, Drawing)
        Using db As New Database(False, True)
            db.ReadDwgFile(Symbol, FileShare.Read, True, "")
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Dim Apps As RegAppTable = tr.GetObject(db.RegAppTableId, OpenMode.ForWrite)
                Dim App As New RegAppTableRecord With {.Name = "Solenoid1ID"}
                Apps.Add(App)
                tr.AddNewlyCreatedDBObject(App, True)
                Dim Layers As LayerTable = tr.GetObject(db.LayerTableId, OpenMode.ForWrite)
                For Each Name As String In {"ISO_TEX_DES_US", "ISO_TEX_DES_EU"}
                    Dim Layer As New LayerTableRecord With {.Name = Name}
                    Layers.Add(Layer)
                    tr.AddNewlyCreatedDBObject(Layer, True)
                Next
                Dim Space As BlockTableRecord = tr.GetObject(CType(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                Dim Id As New DBText With {.Position = New Point3d(-20, 10, 0), .Height = 2.5}
                For Each Label As DBText In {Id, New DBText With {.TextString = "A", .Layer = "ISO_TEX_DES_US", .Position = New Point3d(-20, 5, 0), .Height = 2.5},
                                             New DBText With {.TextString = "Y1", .Layer = "ISO_TEX_DES_EU", .Position = New Point3d(-18, 5, 0), .Height = 2.5},
                                             New DBText With {.TextString = "Y2", .Layer = "ISO_TEX_DES_EU", .Position = New Point3d(20, 5, 0), .Height = 2.5}}
                    Space.AppendEntity(Label)
                    tr.AddNewlyCreatedDBObject(Label, True)
                Next
                Id.XData = New ResultBuffer(New TypedValue(1001, "Solenoid1ID"), New TypedValue(1071, 1))
                tr.Commit()
            End Using
            db.SaveAs(Symbol, DwgVersion.Current)
        End Using
        Dim oHost As AcadHost.Host = StartHost(Symbol & vbLf)
        oHost.Execute(Command)
        Dim oForm As Form = Application.OpenForms.Cast(Of Form).Last()
        Dim Tag As Object = CType(oForm.Controls.Find("DataGridViewSolenoid", True)(0), DataGridView).Rows(0).Cells(0).Tag
        oForm.Close()
        oHost.Stop()
        Assert.Equal("A|Y1", Tag)
    End Sub

    ''' <summary>A symbol drawing that can't be opened: the master editors show the message and leave the user's open
    ''' drawing open when their form is cancelled.</summary>
    <Theory>
    <InlineData("ModifyMasterSymbol")>
    <InlineData("ModifyMasterSubSystem")>
    Public Sub MasterEditorOnADamagedDrawingLeavesTheOpenDrawingOpen(ByVal Command As String)
        Dim Valve As String = Path.Combine(Copy, "Symbols/Hydraulic Symbols/Symbols/Valves/Valvesdwg/RELIEF_VALVE.dwg")
        Dim Damaged As String = Path.Combine(Copy, "Damaged.dwg")
        File.WriteAllText(Damaged, "not a drawing")
        Dim Output As String = RunHostProgram("OPEN " & Valve, Command, Damaged, "click cmdCancel", "SAVE")
        Assert.Contains("Saved " & Valve, Output)
    End Sub

    ''' <summary>In LibraryEditPort, clearing both display check boxes blanks the shown port names in the drawing.</summary>
    <Fact>
    Public Sub LibraryEditPortDisplayCheckBoxesRewriteTheShownPortNames()
        Dim Valve As String = Path.Combine(Copy, "Symbols/Hydraulic Symbols/Symbols/Valves/Valvesdwg/RELIEF_VALVE.dwg")
        Dim oHost As AcadHost.Host = StartHost()
        For Each Line As String In {"OPEN " & Valve, "LibraryEditPort", "set chkName 0", "set ChkOtherName 0", "SAVE"}
            oHost.Execute(Line)
        Next
        oHost.Stop()
        Assert.Equal({"", ""}, PortNames(Valve))
    End Sub

    ''' <summary>The master symbol editor's Save writes its preview as GIF data, as the library's .gif name says.</summary>
    <Fact>
    Public Sub MasterSymbolSaveWritesItsPreviewAsAGif()
        Dim Preview As String = Path.Combine(Copy, "Symbols/Hydraulic Symbols/Symbols/Valves/Valvesgif/RELIEF_VALVE.gif")
        RunHostProgram("ModifyMasterSymbol", Path.Combine(Copy, "Symbols/Hydraulic Symbols/Symbols/Valves/Valvesdwg/RELIEF_VALVE.dwg"), "click cmdSave")
        Assert.Equal("GIF8", System.Text.Encoding.ASCII.GetString(File.ReadAllBytes(Preview), 0, 4))
    End Sub
End Class
