' Exercises the update dialog that refreshes valves' model properties, checking which properties
' survive in the saved file. Each test writes extra properties onto valves in one transaction by
' reading, adding to and saving back their model properties. It then shows the dialog on a chosen
' set of ids and clicks Next followed by Update. The host's SAVE line only runs after the clicks,
' so the saved file holds the updated symbols; that file is reopened and the symbols are found
' again by handle.
Imports System.IO
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Xunit
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application

''' <summary>062's update dialog, opened on library valves of model V-10-N carrying an empty property the
''' library lacks; after Next and Update the saved drawing has dropped it and keeps the model code.</summary>
Public Class UpdatePropertiesTests
    <Fact>
    Public Sub Update_DropsEmptyPropertiesTheLibraryLacks()
        Dim Saved As String = Path.Combine(Path.GetTempPath(), "update-" & Guid.NewGuid.ToString("N") & ".dwg")
        Dim oIds As ObjectIdCollection = ItemIDTests.ThreeValves()
        Dim oProps As New ObvaRia.SymbolProperty(Application.DocumentManager.MdiActiveDocument)
        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.TransactionManager.StartTransaction()
            Dim oSymbol As Entity = tr.GetObject(oIds(0), OpenMode.ForWrite)
            Dim oModel As HyDrawSystem.Properties = oProps.ReadModelProperties(oSymbol)
            ' ModelCode is given the value V-10-N, while Obsolete is added with no value at all.
            oModel.AddProperty(New HyDrawSystem.PropertySpec With {.InternalName = "ModelCode", .Name = "Model Code", .Value = "V-10-N"})
            oModel.AddProperty(New HyDrawSystem.PropertySpec With {.InternalName = "Obsolete", .Name = "Obsolete"})
            oProps.SaveModelProperties(oSymbol, oModel)
            tr.Commit()
        End Using
        ' Building the host only queues the SAVE line; Run, called after Update, is what executes
        ' it.
        Dim oHost As New AcadHost.Host(New StringReader("SAVE " & Saved & vbLf), New StringWriter())
        HyDrawCAD_RefreshProperties.frmUpdateProperties.SetResourceManager(New VestLocalization.ResManager)
        Dim oForm As New HyDrawCAD_RefreshProperties.frmUpdateProperties(New ObjectIdCollection({oIds(0)}))
        oForm.Show()
        ' Both clicks run synchronously on the shown form, Next first and Update second.
        CType(oForm.Controls.Find("ButtSelectNext", True)(0), Button).PerformClick()
        CType(oForm.Controls.Find("ButtUpdate", True)(0), Button).PerformClick()
        oHost.Run()
        Application.DocumentManager.Open(Saved, False)
        oProps = New ObvaRia.SymbolProperty(Application.DocumentManager.MdiActiveDocument)
        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.TransactionManager.StartTransaction()
            Dim oModel As HyDrawSystem.Properties = oProps.ReadModelProperties(tr.GetObject(Application.DocumentManager.MdiActiveDocument.Database.GetObjectId(False, oIds(0).Handle, 0), OpenMode.ForRead))
            ' The existence of both properties is checked at once: Obsolete must be gone and
            ' ModelCode present.
            Assert.Equal({False, True}, {oModel.PropertyExists("Obsolete"), oModel.PropertyExists("ModelCode")})
            Assert.Equal("V-10-N", oModel.Item("ModelCode").Value)
        End Using
    End Sub

    ''' <summary>Two valves updated together, the first with the obsolete property empty, the second holding a value in it: only the first drops it.</summary>
    <Fact>
    Public Sub Update_KeepsAnObsoletePropertyHoldingAValueAfterAnEmptyOne()
        Dim Saved As String = Path.Combine(Path.GetTempPath(), "update-" & Guid.NewGuid.ToString("N") & ".dwg")
        Dim oIds As ObjectIdCollection = ItemIDTests.ThreeValves()
        Dim oProps As New ObvaRia.SymbolProperty(Application.DocumentManager.MdiActiveDocument)
        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.TransactionManager.StartTransaction()
            For Each Value As String In {"", "12"}
                ' The value picks the symbol, so the empty Obsolete goes to the first valve and
                ' "12" to the second.
                Dim oSymbol As Entity = tr.GetObject(oIds(If(Value = "", 0, 1)), OpenMode.ForWrite)
                Dim oModel As HyDrawSystem.Properties = oProps.ReadModelProperties(oSymbol)
                oModel.AddProperty(New HyDrawSystem.PropertySpec With {.InternalName = "Obsolete", .Name = "Obsolete", .Value = Value})
                oProps.SaveModelProperties(oSymbol, oModel)
            Next
            tr.Commit()
        End Using
        Dim oHost As New AcadHost.Host(New StringReader("SAVE " & Saved & vbLf), New StringWriter())
        HyDrawCAD_RefreshProperties.frmUpdateProperties.SetResourceManager(New VestLocalization.ResManager)
        ' Both valves go into one collection, the one with the empty property first.
        Dim oForm As New HyDrawCAD_RefreshProperties.frmUpdateProperties(New ObjectIdCollection({oIds(0), oIds(1)}))
        oForm.Show()
        CType(oForm.Controls.Find("ButtSelectNext", True)(0), Button).PerformClick()
        CType(oForm.Controls.Find("ButtUpdate", True)(0), Button).PerformClick()
        oHost.Run()
        Application.DocumentManager.Open(Saved, False)
        oProps = New ObvaRia.SymbolProperty(Application.DocumentManager.MdiActiveDocument)
        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.TransactionManager.StartTransaction()
            Dim oModels = {oIds(0), oIds(1)}.Select(Function(i) oProps.ReadModelProperties(tr.GetObject(Application.DocumentManager.MdiActiveDocument.Database.GetObjectId(False, i.Handle, 0), OpenMode.ForRead))).ToArray()
            ' Existence is checked per symbol in id order: dropped on the first, kept on the
            ' second, whose value must still be 12.
            Assert.Equal({False, True}, oModels.Select(Function(m) m.PropertyExists("Obsolete")))
            Assert.Equal("12", oModels(1).Item("Obsolete").Value)
        End Using
    End Sub
End Class
