Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Customization
Imports Autodesk.AutoCAD.DatabaseServices
Imports Xunit

''' <summary>
''' The property manager's link and accessory commands and the design-note commands, typed in the
''' host on the drawing of CommandTests; their dialogs are answered under Xvfb as a user does.
''' </summary>
Public Class CoreJobTests
    Private ReadOnly Drawing As New CommandTests

    ''' <summary>Answers the first dialog of that type when the modal loop goes idle.</summary>
    Private Shared Function Answer(Of T As Form)(ByVal Fill As Action(Of T)) As EventHandler
        Return Sub(s, e)
                   Dim oForm As T = Windows.Forms.Application.OpenForms.OfType(Of T)().FirstOrDefault()
                   If oForm Is Nothing OrElse Not oForm.Visible Then Return
                   Fill(oForm)
                   oForm.DialogResult = DialogResult.OK
               End Sub
    End Function

    Private Function RunAnswering(ByVal Typed As String, ByVal Answerer As EventHandler) As Document
        AddHandler Windows.Forms.Application.Idle, Answerer
        Try
            Return Drawing.Run(Typed)
        Finally
            RemoveHandler Windows.Forms.Application.Idle, Answerer
        End Try
    End Function

    <Fact>
    Public Sub SelectCADFilesLinksTheChosenDrawingToTheSymbol()
        Dim oDoc As Document = RunAnswering("SelectCADFiles" & vbLf & Drawing.Valve1 & vbLf & vbLf,
            Answer(Of HyDrawCAD_PropertyManager.fLinkCADFile)(Sub(f) f.Controls(0).Controls.OfType(Of TextBox)().Single().Text = Drawing.DrawingPath))
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oLinked As HyDrawSystem.LinkedData = New ObvaRia.SymbolProperty(oDoc).ReadLinkedData(CommandTests.Read(Of Entity)(tr, oDoc, Drawing.Valve1))
            Assert.Equal({Path.GetFileName(Drawing.DrawingPath)}, oLinked.LinkedGeometries.Cast(Of HyDrawSystem.LinkedDocument)().Select(Function(d) d.FileName).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub APickedSymbolShowsInThePropertyManagerWhereItsPropertyIsEdited()
        Dim oDoc As Document = Drawing.Run("PropertyManager" & vbLf & "PICK " & Drawing.Valve1 & vbLf & "choose oGrid Description" & vbLf & "set oGrid Picked")
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oSymbols As New ObvaRia.SymbolProperty(oDoc)
            Assert.Equal({"Picked", "Valve"}, {Drawing.Valve1, Drawing.Valve2}.Select(Function(h) oSymbols.GetPropertyValueFromInternalName(CommandTests.Read(Of Entity)(tr, oDoc, h), "Description", "ModelData")).ToArray())
        End Using
    End Sub

    Private Shared ReadOnly CuixPath As String = CStr(Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("MENUNAME")) & ".cuix"

    <Fact>
    Public Sub RegisterDCAKeepsOneDesignNoteDoubleClickAction()
        File.Delete(CuixPath)
        Drawing.Run("RegisterDCA" & vbLf & "RegisterDCA")
        Dim oActions = New CustomizationSection(CuixPath).MenuGroup.DoubleClickActions.Cast(Of DoubleClickAction)().ToArray()
        Assert.Equal({"DesignNoteClick1"}, oActions.Select(Function(a) a.Name).ToArray())
        Assert.Equal("^C^C_OpenDesignnote ", oActions(0).DoubleClickCmd.MenuMacroReference.macro.Command)
    End Sub

    <Fact>
    Public Sub ChangeMacroCUIPointsTheBlockDoubleClickAtTheDesignNote()
        File.Delete(CuixPath)
        Dim oSection As New CustomizationSection(CuixPath)
        Dim oAction As New DoubleClickAction(oSection.MenuGroup, "Block", -1)
        oAction.DoubleClickCmd = New DoubleClickCmd(oAction) With {.MacroID = New MacroGroup("ACAD", oSection.MenuGroup).CreateMenuMacro("Block", "^C^C_bedit", "ID_Bedit").ElementID}
        oSection.Save()
        Drawing.Run("ChangeMacroCUI")
        Dim oBlock As DoubleClickAction = New CustomizationSection(CuixPath).MenuGroup.DoubleClickActions.Cast(Of DoubleClickAction)().Single()
        Assert.Equal("$M=$(if,$(and,$(>,$(getvar,blockeditlock),0)),^C^C_properties,^C^C_OpenDesignnote)", oBlock.DoubleClickCmd.MenuMacroReference.macro.Command)
    End Sub

    <Fact>
    Public Sub HyDrawDesignNotesLeavesTheDrawingAsItWas()
        Dim oDoc As Document = Drawing.Run("HyDrawDesignNotes")
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Assert.Equal(3, CType(tr.GetObject(oDoc.Database.CurrentSpaceId, OpenMode.ForRead), BlockTableRecord).Cast(Of ObjectId)().Count())
        End Using
    End Sub
End Class
