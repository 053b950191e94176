Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.Windows

''' <summary>
''' The Type panel of the HyDrawCAD ribbon tab, which the product's menu (customization) file, not in the
''' repo, gives AutoCAD: the application combo and the component-type combo, in which BuildSymbol and
''' EditSymbol show the types of the symbol edited and from which SaveChanges writes them to its library
''' row. Added to the ribbon, under the tab ID the code looks up for the current culture, when the plug-in
''' loads.
''' </summary>
Public Class HyDrawRibbonTab
    Implements IExtensionApplication

    Public Sub Initialize() Implements IExtensionApplication.Initialize
        Dim TabId As String = If(New VestLocalization.ResManager().GetCurrentCulture.ToString = "en-US", "HYDRAWCAD.RBNU_240_62CB5", "HYDRAWCAD.RBNU_240_7B877")
        If ComponentManager.Ribbon.FindTab(TabId) IsNot Nothing Then Exit Sub
        Dim ApplicationCombo As New RibbonCombo With {.Id = "ID_Application"}
        For Each ApplicationName As String In {"Hydraulic", "Pneumatic", "Electrical"}
            ApplicationCombo.Items.Add(New RibbonButton With {.Name = ApplicationName, .Text = ApplicationName})
        Next
        ApplicationCombo.Current = ApplicationCombo.Items(0)
        Dim TypePanel As New RibbonPanel With {.Id = "ID_Type"}
        TypePanel.Source.Items.Add(ApplicationCombo)
        TypePanel.Source.Items.Add(New RibbonCombo With {.Id = "ID_ComponentType"})
        Dim HyDrawTab As New RibbonTab With {.Id = TabId, .Title = "HyDrawCAD"}
        HyDrawTab.Panels.Add(TypePanel)
        ComponentManager.Ribbon.Tabs.Add(HyDrawTab)
    End Sub

    Public Sub Terminate() Implements IExtensionApplication.Terminate
    End Sub
End Class
