' Drives the property refresh dialog through its constructor on three valves, ticks one property
' in its list, presses OK, then reads the stored values back. A handler on the WinForms Idle event
' clicks OK on any message box the dialog raises while PerformClick runs. That handler is attached
' before the click and removed after it. The assertions expect the ticked property to be blank on
' every symbol, while an unticked one still reads Valve on the first symbol.
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Xunit
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application

''' <summary>062's purge dialog, reached by its public constructor, on three library valves.</summary>
Public Class RefreshPropertiesTests
    <Fact>
    Public Sub Purge_EmptiesTheTickedPropertyOfTheSymbols()
        Dim oIds As ObjectIdCollection = ItemIDTests.ThreeValves()
        Dim oConfirm As EventHandler = Sub()
                                           ' ToArray takes a snapshot of the matching boxes first,
                                           ' because clicking OK closes a box and would change
                                           ' OpenForms while it is being enumerated.
                                           For Each f As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form).Where(Function(x) x.Visible AndAlso x.GetType().Name = "MessageBoxForm").ToArray
                                               f.Controls.OfType(Of Button).First(Function(b) b.Text = "OK").PerformClick()
                                           Next
                                       End Sub
        AddHandler System.Windows.Forms.Application.Idle, oConfirm
        HyDrawCAD_RefreshProperties.frmRereshProperties.SetResourceManager(New VestLocalization.ResManager)
        Dim oForm As New HyDrawCAD_RefreshProperties.frmRereshProperties(True, oIds, True, False, False, False)
        oForm.Show()
        Dim oList As CheckedListBox = oForm.Controls.Find("ChkProperties", True)(0)
        ' Items are matched through their InternalName by late binding. If Description were
        ' absent, IndexOf would give -1 and SetItemChecked would throw.
        oList.SetItemChecked(oList.Items.Cast(Of Object).Select(Function(i) CStr(i.InternalName)).ToList().IndexOf("Description"), True)
        CType(oForm.Controls.Find("ButtOK", True)(0), Button).PerformClick()
        RemoveHandler System.Windows.Forms.Application.Idle, oConfirm
        Dim oProps As New ObvaRia.SymbolProperty(Application.DocumentManager.MdiActiveDocument)
        Assert.Equal({"", "", ""}, oIds.Cast(Of ObjectId).Select(Function(id) oProps.GetPropertyStoredInXRecord(id, "Description")).ToArray())
        Assert.Equal("Valve", oProps.GetPropertyStoredInXRecord(oIds(0), "ComponentType"))
    End Sub
End Class
