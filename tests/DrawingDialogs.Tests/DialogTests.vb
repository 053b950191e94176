Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Xunit
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>058's copy-properties dialog, reached by its own entry (GetInstance), on two relief valves of
''' the shipped library; the copied property is read back from the saved drawing.</summary>
Public Class DialogTests
    Private Shared ReadOnly Library As String = Path.Combine(Path.GetDirectoryName(GetType(DialogTests).Assembly.Location), "HyDrawLibrary")
    Private ReadOnly Saved As String = Path.Combine(Path.GetTempPath(), "dialogs-" & Guid.NewGuid.ToString("N") & ".dwg")

    Private Shared Function InsertValve(ByVal X As Double) As ObjectId
        Dim oInsert As New ObvaRia.CInsertSymbol With {.AskInsertionPoint = False, .InsertPointX = X, .InsertPointY = 0,
            .DataLibrary = "Generic", .SymbolType = "Hydraulic", .ComponentType = "Valve", .DrawingName = "RELIEF_VALVE.dwg",
            .DrawingFolderPath = Path.Combine(Library, "Symbols", "Hydraulic Symbols", "Symbols", "Valves", "Valvesdwg")}
        Dim SymbolId As ObjectId, Message As String = ""
        Assert.True(oInsert.InsertSymbol(SymbolId, Message), Message)
        Return SymbolId
    End Function

    <Fact>
    Public Sub CopyCompProperty_CopiesTheModelDataToTheTarget()
        Dim oUtility As New HyDrawCAD2024_Utility.CUtility
        oUtility.DataPath = Path.Combine(Library, "Data")
        oUtility.SymbolLibraryPath = Path.Combine(Library, "Symbols")
        Dim oHost As New AcadHost.Host(New StringReader("SAVE " & Saved & vbLf), New StringWriter())
        oHost.Start(New String() {}, Nothing)
        Dim Source As ObjectId = InsertValve(0), Target As ObjectId = InsertValve(3)
        Dim oProps As New ObvaRia.SymbolProperty(Application.DocumentManager.MdiActiveDocument)
        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            Dim oSymbol As Entity = tr.GetObject(Source, OpenMode.ForWrite)
            Dim oModel As HyDrawSystem.Properties = oProps.ReadModelProperties(oSymbol)
            oModel.Item("Description").Value = "Relief 210 bar"
            oProps.SaveModelProperties(oSymbol, oModel)
            tr.Commit()
        End Using
        HyDrawCAD_CopyProperties.FCopyCompProperty.SetResourceManager(New VestLocalization.ResManager)
        Dim oForm As Form = GetType(HyDrawCAD_CopyProperties.FCopyCompProperty).GetMethod("GetInstance", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, {Source, New ObjectIdCollection({Target})})
        oForm.Show()
        CType(oForm.Controls.Find("CmdOk", True)(0), Button).PerformClick()
        oHost.Run()
        oHost.Stop()
        Application.DocumentManager.Open(Saved, False)
        oProps = New ObvaRia.SymbolProperty(Application.DocumentManager.MdiActiveDocument)
        Assert.Equal("Relief 210 bar", oProps.GetPropertyStoredInXRecord(Application.DocumentManager.MdiActiveDocument.Database.GetObjectId(False, Target.Handle, 0), "Description"))
    End Sub
End Class
