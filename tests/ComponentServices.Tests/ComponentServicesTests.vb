Imports System.IO
Imports System.Net.Sockets
Imports System.Windows.Forms
Imports HyDrawSystem
Imports TalvaBex
Imports Xunit

''' <summary>
''' The online and OEM component searches through TalvaBex's own service classes, against the replacement
''' services (stubs/ComponentServices) serving the shipped library on a free port of 127.0.0.1.
''' </summary>
Public Class ComponentServicesTests
    Private Shared ReadOnly Library As String = Path.Combine(Path.GetDirectoryName(GetType(ComponentServicesTests).Assembly.Location), "HyDrawLibrary", "Data")
    Private Shared ReadOnly Address As String = PointConfigAtFreePort()

    Shared Sub New()
        ' The settings (CUtility's files, the dialog's remembered data source) of a home of their own.
        Dim Home As String = Path.Combine(Path.GetTempPath(), "componentservices-tests-" & Guid.NewGuid.ToString("N"))
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Home, "config"))
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", Path.Combine(Home, "data"))
    End Sub

    ''' <summary>Points the service addresses of TalvaBex's own .config (read once a process) at a free port of 127.0.0.1.</summary>
    Private Shared Function PointConfigAtFreePort() As String
        Dim oPort As New TcpListener(Net.IPAddress.Loopback, 0)
        oPort.Start()
        Dim sAddress As String = "http://127.0.0.1:" & CType(oPort.LocalEndpoint, Net.IPEndPoint).Port & "/"
        oPort.Stop()
        Dim sConfig As String = GetType(HyDrawComponentDataService).Assembly.Location & ".config"
        File.WriteAllText(sConfig, Text.RegularExpressions.Regex.Replace(File.ReadAllText(sConfig), "http://127\.0\.0\.1:\d+/", sAddress))
        Return sAddress
    End Function

    ''' <summary>The user's online search in FComponentSelect: the subscription is refused (OK searches anyway), the models linked to the symbol are listed.</summary>
    <Fact>
    Public Sub OnlineSearchInFComponentSelect_ListsTheModelsLinkedToTheSymbol()
        Dim oUtility As New HyDrawCAD2024_Utility.CUtility With {.DataPath = Library, .SymbolLibraryPath = Path.Combine(Library, "..", "Symbols"), .SubSystemDataPath = Path.Combine(Library, "..", "SubSystems")}
        Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.Add("")
        Dim oPump As New Component With {.Application = "Hydraulic"}
        oPump.InternalProperties.AddProperty(New PropertySpec("ComponentType", "Component Type", "Pump"))
        oPump.InternalProperties.AddProperty(New PropertySpec("SymbolName", "Symbol Name", "PUMP_FIXED"))
        oPump.InternalProperties.AddProperty(New PropertySpec("LibraryName", "Library Name", "Hydraulic Symbols"))
        Dim Listed As New List(Of String), Refused As Boolean, oFault As Exception = Nothing
        Dim oHost As ServiceModel.ServiceHost = ComponentServices.ComponentServicesHost.Start(Address, Library)
        ' The dialogs on the way, in a timer of their own (a timer's tick does not come again while it runs):
        ' the refusal is answered OK, any other message box is closed and fails the test.
        Dim oWatch As New Timer With {.Interval = 300}
        AddHandler oWatch.Tick, Sub()
                                    For Each oOther In Application.OpenForms.Cast(Of Form).Where(Function(f) Not TypeOf f Is FComponentSelect).ToArray
                                        If TypeOf oOther Is SubscriptionExpired Then
                                            Refused = True
                                            CType(oOther.AcceptButton, Button).PerformClick()
                                        Else
                                            oFault = New Exception("Message shown: " & String.Join(" ", oOther.Controls.Cast(Of Control).Select(Function(c) c.Text)))
                                            oOther.Close()
                                        End If
                                    Next
                                End Sub
        ' The user's part, once the modal dialog is up: choose the online data, search.
        Dim oTimer As New Timer With {.Interval = 300}
        AddHandler oTimer.Tick, Sub()
                                    Dim oForm = Application.OpenForms.OfType(Of FComponentSelect).FirstOrDefault
                                    If oForm Is Nothing OrElse Not oForm.Visible Then Return
                                    oTimer.Stop()
                                    oWatch.Start()
                                    Try
                                        CType(oForm.Controls.Find("rbVESTOnlineData", True)(0), RadioButton).Checked = True
                                        CType(oForm.Controls.Find("ButtSearch", True)(0), Button).PerformClick()
                                        Dim oGrid = CType(oForm.Controls.Find("DGVModelProperties", True)(0), DataGridView)
                                        Listed.AddRange(oGrid.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells("ModelCode").Value.ToString))
                                    Catch ex As Exception
                                        oFault = ex
                                    End Try
                                    oWatch.Stop()
                                    oForm.Close()
                                End Sub
        oTimer.Start()
        Try
            FComponentSelect.SetResourceManager(New VestLocalization.ResManager)
            Call New FComponentSelect().SelectComponent(oPump, Utilities.EnumUnitType.Metric, False, False, False, Nothing, "123", "", False, False)
        Finally
            oHost.Close()
        End Try
        Assert.Null(oFault)
        Assert.True(Refused)
        Assert.Equal({"P-100-A", "P-100-B", "P-200-A"}, Listed.OrderBy(Function(c) c).ToArray)
    End Sub

    <Fact>
    Public Sub OEMSearch_FindsTheModelsOfTheChosenManufacturerOnly()
        Dim oHost As ServiceModel.ServiceHost = ComponentServices.ComponentServicesHost.Start(Address, Library)
        Try
            Dim oLibraries As New OEMLibraryList
            Assert.False(oLibraries.ServiceNotAvailable)
            Dim Index As Short = CShort(oLibraries.GetAllManufacturers.IndexOf("Valvco"))
            Using oOEM As New OEMComponentDataService
                Dim oFound As DataTable = oOEM.GetLinkedSymbolDataOEM(oLibraries.GetOEMDatabaseName(Index), oLibraries.GetOEMSymbolLibrary(Index), {"Valvco"}, "", "", "PUMP_FIXED", Nothing, Nothing, New Dictionary(Of String, String))
                Assert.Equal({"P-100-B"}, oFound.AsEnumerable.Select(Function(r) r("ModelCode").ToString).ToArray)
            End Using
        Finally
            oHost.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ServiceNotReachable_TakesTheCodesOwnErrorPaths()
        Dim oLibraries As New OEMLibraryList
        Assert.True(oLibraries.ServiceNotAvailable)
        Assert.True(oLibraries.ExceptionInService)
        Using oOnline As New HyDrawComponentDataService
            Assert.ThrowsAny(Of ServiceModel.CommunicationException)(Function() oOnline.GetLinkedSymbolData("123", Nothing, "", "", "PUMP_FIXED", 41, Nothing, Nothing, Utilities.EnumUnitType.Imperial, Nothing, False, ""))
        End Using
    End Sub
End Class
