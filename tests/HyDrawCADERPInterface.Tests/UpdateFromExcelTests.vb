Imports System.IO
Imports System.Net.Sockets
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD_ERPInterface
Imports HyDrawCAD2024_Utility
Imports Xunit
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application

' The settings and the drawing are shared by the process.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' UpdateFromExcel typed in the host on a valve whose model code is P-200-A: its model properties
''' are filled from the ERP workbook (offline) or from the ERP service replacement on 127.0.0.1 (online).
''' </summary>
Public Class UpdateFromExcelTests
    Private Shared ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "erp-tests-" & Guid.NewGuid.ToString("N"))
    Private Shared ReadOnly Book As String = Path.Combine(Dir, "Parts.xlsx")

    Shared Sub New()
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Dir, "config"))
        Directory.CreateDirectory(Dir)
        Using oPackage As New OfficeOpenXml.ExcelPackage(New FileInfo(Book))
            oPackage.Workbook.Worksheets.Add("Parts").Cells("A1").LoadFromArrays({New Object() {"Model Code", "Max. Pressure"}, New Object() {"P-100-A", "250"}, New Object() {"P-200-A", "210"}})
            oPackage.Save()
        End Using
        File.WriteAllText(Path.Combine(Dir, "UpdateFromExcelConfiguration.xml"),
            "<ERPPropertiesList DataSheetName=""Parts"" Password=""secret""><ERPProperties>" &
            "<ERPProperty DisplayName=""Model Code"" InternalName=""ModelCode"" ColumnName=""Model Code"" />" &
            "<ERPProperty DisplayName=""Max Pressure"" InternalName=""MaxPressure"" ColumnName=""Max. Pressure"" /></ERPProperties></ERPPropertiesList>")
    End Sub

    ''' <summary>Points the ERP service address of the plug-in's own .config (read once a process) at a free port of 127.0.0.1, and the settings at the online service.</summary>
    Private Shared ReadOnly Address As String = ServiceAddress()
    Private Shared Function ServiceAddress() As String
        Dim oPort As New TcpListener(Net.IPAddress.Loopback, 0)
        oPort.Start()
        Dim Address As String = "http://127.0.0.1:" & CType(oPort.LocalEndpoint, Net.IPEndPoint).Port & "/ERPInterface"
        oPort.Stop()
        Dim sConfig As String = GetType(clsERPInterface).Assembly.Location & ".config"
        File.WriteAllText(sConfig, Text.RegularExpressions.Regex.Replace(File.ReadAllText(sConfig), "http://127\.0\.0\.1:\d+/ERPInterface", Address))
        Return Address
    End Function

    ''' <summary>A form is answered once its Load (which fills the dialog, pumping events) has ended.</summary>
    Private Shared Function Loaded(ByVal oForm As Form) As Boolean
        Return Not False.Equals(GetType(Form).GetField("is_loaded", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)?.GetValue(oForm))
    End Function

    ''' <summary>Types the command on a valve of model P-200-A, clicks Update All in the dialog, and returns the valve's model data and what the host printed.</summary>
    Private Shared Function RunUpdateFromExcel(ByRef Output As String) As HyDrawSystem.Properties
        Dim oWriter As New StringWriter()
        Dim host As New AcadHost.Host(New StringReader("UpdateFromExcel" & vbLf & "ALL" & vbLf & vbLf & "Components" & vbLf), oWriter)
        host.Start({GetType(clsERPInterface).Assembly.Location}, Nothing)
        Dim oDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim oValve As New BlockReference(New Point3d(0, 0, 0), oDoc.Database.BlockTableId)
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oRegApps As RegAppTable = tr.GetObject(oDoc.Database.RegAppTableId, OpenMode.ForWrite)
            oRegApps.Add(New RegAppTableRecord With {.Name = "VESTHyDraw"})
            Dim bt As BlockTable = tr.GetObject(oDoc.Database.BlockTableId, OpenMode.ForWrite)
            Dim oDef As New BlockTableRecord With {.Name = "Valve"}
            bt.Add(oDef)
            CType(tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord).AppendEntity(oValve)
            oValve.BlockTableRecord = oDef.ObjectId
            oValve.XData = New ResultBuffer(New TypedValue(DxfCode.ExtendedDataRegAppName, "VESTHyDraw"),
                New TypedValue(1004, Text.Encoding.UTF8.GetBytes("<Properties><Property InternalName=""ComponentType"" Value=""Valve"" /></Properties>")))
            oValve.CreateExtensionDictionary()
            CType(tr.GetObject(oValve.ExtensionDictionary, OpenMode.ForWrite), DBDictionary).SetAt("VESTHyDraw", New Xrecord With {.Data = New ResultBuffer(
                New TypedValue(DxfCode.ExtendedDataRegAppName, "VESTHyDraw"), New TypedValue(1004, Text.Encoding.UTF8.GetBytes("<Component />")))})
            tr.Commit()
        End Using
        Dim oModel As New HyDrawSystem.Properties
        oModel.AddProperty(New HyDrawSystem.PropertySpec("ModelCode", "Model Code", "P-200-A"))
        oModel.AddProperty(New HyDrawSystem.PropertySpec("MaxPressure", "Max Pressure", ""))
        Call New ObvaRia.SymbolProperty(oDoc).SaveSymbolProperties(oValve, oModel, "ModelData")

        ' The user's part once the dialog is up: Update All; a message box on the way is closed.
        Dim oTimer As New Timer With {.Interval = 300}, Used As New HashSet(Of Form)
        AddHandler oTimer.Tick, Sub()
                                    For Each oForm As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form).Where(Function(f) f.Visible AndAlso Loaded(f) AndAlso Used.Add(f)).ToArray
                                        If TypeOf oForm Is ValidateUser Then
                                            oForm.Controls.Find("txtPassword", True)(0).Text = "secret"
                                            oForm.BeginInvoke(New Action(AddressOf CType(oForm.Controls.Find("ButLogin", True)(0), Button).PerformClick))
                                        ElseIf TypeOf oForm Is FetchFromERP Then
                                            oForm.BeginInvoke(New Action(AddressOf CType(oForm.Controls.Find("ButtUpdateAll", True)(0), Button).PerformClick))
                                        Else
                                            oWriter.WriteLine("message: " & String.Join(" ", oForm.Controls.Cast(Of Control).Select(Function(c) c.Text)))
                                            oForm.Close()
                                        End If
                                    Next
                                End Sub
        oTimer.Start()
        host.Run()
        oTimer.Stop()
        Output = oWriter.ToString
        Return New ObvaRia.SymbolProperty(oDoc).ReadModelProperties(oValve)
    End Function

    <Fact>
    Public Sub UpdateFromExcel_FillsTheModelDataFromTheWorkbook()
        Dim oUtility As New CUtility With {.ERPIsOnline = False, .ERPSearchUsingModelCode = True}
        ' As the file dialog of Options gives it (with '/').
        oUtility.ERPPath = Book
        Dim Output As String = Nothing
        Dim oModel As HyDrawSystem.Properties = RunUpdateFromExcel(Output)
        Assert.DoesNotContain("message:", Output)
        Assert.Equal("210", oModel("MaxPressure").Value)
    End Sub

    ''' <summary>Online: the login and the values go to the service replacement, at the address of the plug-in's .config.</summary>
    <Fact>
    Public Sub UpdateFromExcel_Online_FillsTheModelDataFromTheService()
        Dim oService As ServiceModel.ServiceHost = ERPService.ERPServiceHost.Start(Address, Book)
        Try
            Dim oUtility As New CUtility With {.ERPIsOnline = True, .ERPSearchUsingModelCode = True}
            oUtility.ERPPath = Address
            Dim Output As String = Nothing
            Dim oModel As HyDrawSystem.Properties = RunUpdateFromExcel(Output)
            Assert.DoesNotContain("message:", Output)
            Assert.Equal("210", oModel("MaxPressure").Value)
        Finally
            oService.Close()
        End Try
    End Sub

    <Fact>
    Public Sub UpdateFromExcel_Online_WithNoServiceEndsAtTheLogin()
        Dim oUtility As New CUtility With {.ERPIsOnline = True, .ERPSearchUsingModelCode = True}
        oUtility.ERPPath = Address
        Dim Output As String = Nothing
        Dim oModel As HyDrawSystem.Properties = RunUpdateFromExcel(Output)
        Assert.Contains("message:", Output)
        Assert.Equal("", oModel("MaxPressure").Value)
    End Sub
End Class
