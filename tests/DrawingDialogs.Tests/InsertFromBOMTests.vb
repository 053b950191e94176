Imports System.IO
Imports Autodesk.AutoCAD.DatabaseServices
Imports Xunit
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application

''' <summary>024's insert-from-BOM dialog, opened by HyDrawInsertFromBOM behind its licence check and driven by typed lines
''' as in the host: a parts list chosen in the file dialog, its rows inserted from the shipped library, read back from the
''' saved drawing.</summary>
Public Class InsertFromBOMTests
    ''' <summary>The model codes of the symbols in the drawing saved after the typed lines, on a parts list of these rows.</summary>
    Private Shared Function Inserted(ByVal Rows As Object()(), ByVal Lines As String()) As String()
        Dim Dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "bom-" & Guid.NewGuid.ToString("N"))).FullName
        Dim Book As String = Path.Combine(Dir, "BOM.xlsx"), Saved As String = Path.Combine(Dir, "bom.dwg")
        Using oPackage As New OfficeOpenXml.ExcelPackage(New FileInfo(Book))
            oPackage.Workbook.Worksheets.Add("BOM").Cells("A1").LoadFromArrays({New Object() {"Item", "Model Code", "Qty"}}.Concat(Rows))
            oPackage.Save()
        End Using
        Dim Library As String = Path.Combine(Path.GetDirectoryName(GetType(InsertFromBOMTests).Assembly.Location), "HyDrawLibrary")
        Dim oUtility As New HyDrawCAD2024_Utility.CUtility With {.DataPath = Path.Combine(Library, "Data"), .SymbolLibraryPath = Path.Combine(Library, "Symbols")}
        Dim Typed As New StringReader(String.Join(vbLf, {"set TxtStartingRowNo 1", "click ButtBrowse", "set fileNameComboBox " & Book, "click Open"}.Concat(Lines).Concat({"SAVE " & Saved})) & vbLf)
        Dim oHost As New AcadHost.Host(Typed, New StringWriter())
        oHost.Start(New String() {}, Nothing)
        HostDialogs.Dialogs.Attach(AddressOf Typed.ReadLine, New StringWriter(), Sub(Line) Return)
        Try
            BehindTheCheck(GetType(HyDrawCAD_PartsList.InsertFromBOMCommand), "ShowInsertFromBOM")
        Finally
            HostDialogs.Dialogs.Detach()
        End Try
        oHost.Run()
        Dim oDoc = Application.DocumentManager.Open(Saved, False)
        Dim oProps As New ObvaRia.SymbolProperty(oDoc)
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim ms As BlockTableRecord = tr.GetObject(oDoc.Database.CurrentSpaceId, OpenMode.ForRead)
            Return ms.Cast(Of ObjectId).Where(Function(id) TypeOf tr.GetObject(id, OpenMode.ForRead) Is BlockReference).Select(Function(id) oProps.GetPropertyStoredInXRecord(id, "ModelCode")).ToArray()
        End Using
    End Function

    <Fact>
    Public Sub Insert_PlacesTheRowsSymbolOncePerUnit()
        Assert.Equal({"P-200-A", "P-200-A"}, Inserted({New Object() {"1", "P-200-A", "2"}},
            {"choose LVBOM P-200-A", "click ButtInsert", "0,0", "click OK", "10,0", "click OK", "click ButtCancel"}))
    End Sub

    ''' <summary>Insert All: the first symbol at a point, the next at a point, the rest laid out (Automatic); the dialog
    ''' closes itself when every row went in.</summary>
    <Fact>
    Public Sub InsertAll_PlacesEveryRowsSymbols()
        Assert.Equal({"P-200-A", "P-200-A", "V-10-N"}, Inserted({New Object() {"1", "P-200-A", "2"}, New Object() {"2", "V-10-N", "1"}},
            {"click ButtInsertAll", "0,0", "click OK", "10,0", "click OK", "A", "click OK"}))
    End Sub
End Class
