' Covers the solenoid information command in two ways: typed into a hosted session against a saved
' drawing, and by building the edit form and calling its private methods by reflection. The typed
' test saves the drawing first and starts the host on that file with the command's assembly
' loaded. It feeds the command name and a handle as input lines, and closes each message box from
' an Idle handler while recording its caption. The reflection tests set the resource manager,
' build the form on the first valve, change the drawing in a transaction, then check the attribute
' or grid values the private methods produce.
Imports System.IO
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Xunit

''' <summary>038's SI typed in the host on a valve that carries no solenoid.</summary>
Public Class SolenoidInfoTests
    <Fact>
    Public Sub SI_OnAValveWithoutSolenoids_EndsWithTheSolenoidInfoMessage()
        Dim oIds As ObjectIdCollection = ItemIDTests.ThreeValves()
        ' A GUID in the file name gives every run its own temporary drawing, so no run reuses
        ' another's file.
        Dim Saved As String = Path.Combine(Path.GetTempPath(), "si-" & Guid.NewGuid.ToString("N") & ".dwg")
        Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database.SaveAs(Saved, DwgVersion.Current)
        Dim Shown As New List(Of String)
        Dim oClose As EventHandler = Sub()
                                         ' ToArray takes the boxes first, because Close removes
                                         ' them from OpenForms during the loop.
                                         For Each f As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form).Where(Function(x) x.Visible AndAlso x.GetType().Name = "MessageBoxForm").ToArray
                                             Shown.Add(f.Text)
                                             f.Close()
                                         Next
                                     End Sub
        AddHandler System.Windows.Forms.Application.Idle, oClose
        Dim Output As New StringWriter()
        ' The host reads its input line by line: the command SI, then the handle of the first
        ' valve.
        Dim oHost As New AcadHost.Host(New StringReader("SI" & vbLf & oIds(0).Handle.ToString() & vbLf), Output)
        oHost.Start({GetType(BelneTia.SolenoidInfo).Assembly.Location}, Saved)
        oHost.Run()
        oHost.Stop()
        ' The Idle handler is removed only after Stop, so boxes raised right up to the end are
        ' still recorded and closed.
        RemoveHandler System.Windows.Forms.Application.Idle, oClose
        Assert.DoesNotContain("Error", Output.ToString())
        ' Exactly one box must have appeared, and its caption is the solenoid edit title.
        Assert.Equal({"Edit Solenoid Information"}, Shown.ToArray())
    End Sub

    ''' <summary>A solenoid's function label written again keeps its own layer and colour.</summary>
    <Fact>
    Public Sub UpdatingAFunctionLabelKeepsItsLayerAndColour()
        Dim oIds As ObjectIdCollection = ItemIDTests.ThreeValves()
        Dim oDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        BelneTia.EditSolenoidInfo.SetResourceManager(New VestLocalization.ResManager)
        Dim oForm As New BelneTia.EditSolenoidInfo(oIds(0), oDoc)
        Dim oLabel As New AttributeReference With {.Tag = "Solenoid1Function", .TextString = "Extend", .Height = 2.5, .ColorIndex = 3}
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oLayers As LayerTable = tr.GetObject(oDoc.Database.LayerTableId, OpenMode.ForWrite)
            Dim oLayer As New LayerTableRecord With {.Name = "ISO_TEX_DES"}
            oLayers.Add(oLayer)
            tr.AddNewlyCreatedDBObject(oLayer, True)
            oLabel.Layer = "ISO_TEX_DES"
            ' The label is appended to the valve's attributes and registered with the transaction
            ' before the update, so it is already in the database when the private method writes
            ' it.
            CType(tr.GetObject(oIds(0), OpenMode.ForWrite), BlockReference).AttributeCollection.AppendAttribute(oLabel)
            tr.AddNewlyCreatedDBObject(oLabel, True)
            ' The argument array must match the private UpdateAttributeReference signature in
            ' count and type, or Invoke throws.
            GetType(BelneTia.EditSolenoidInfo).GetMethod("UpdateAttributeReference", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(oForm, {oLabel, True, "", "Retract", "Retract", "", 2.5})
            tr.Commit()
        End Using
        ' Text, layer and colour index are read from the same object after Commit and compared as
        ' one string array.
        Assert.Equal({"Retract", "ISO_TEX_DES", "3"}, {oLabel.TextString, oLabel.Layer, oLabel.ColorIndex.ToString()})
    End Sub

    ''' <summary>A solenoid's name label is listed with the other style's name beside it (two units off).</summary>
    <Fact>
    Public Sub ReadsTheOtherStylesNameBesideASolenoidLabel()
        Dim oIds As ObjectIdCollection = ItemIDTests.ThreeValves()
        Dim oDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oBlock As BlockTableRecord = tr.GetObject(CType(tr.GetObject(oIds(0), OpenMode.ForRead), BlockReference).BlockTableRecord, OpenMode.ForWrite)
            ' Both texts go into the valve's block definition, at x -20 and x -18 on y 5, one on
            ' the US text layer and one on the EU text layer.
            For Each oLabel As DBText In {New DBText With {.TextString = "A", .Layer = "ISO_TEX_DES_US", .Position = New Autodesk.AutoCAD.Geometry.Point3d(-20, 5, 0), .Height = 2.5},
                                          New DBText With {.TextString = "Y1", .Layer = "ISO_TEX_DES_EU", .Position = New Autodesk.AutoCAD.Geometry.Point3d(-18, 5, 0), .Height = 2.5}}
                oBlock.AppendEntity(oLabel)
                tr.AddNewlyCreatedDBObject(oLabel, True)
            Next
            tr.Commit()
        End Using
        BelneTia.EditSolenoidInfo.SetResourceManager(New VestLocalization.ResManager)
        Dim oForm As New BelneTia.EditSolenoidInfo(oIds(0), oDoc)
        ' LoadSolenoidInfo is called directly on a form that is never shown, and it must return
        ' True.
        Assert.True(GetType(BelneTia.EditSolenoidInfo).GetMethod("LoadSolenoidInfo", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(oForm, Nothing))
        Dim oRow As DataGridViewRow = CType(oForm.Controls.Find("DGVSolenoidName", True)(0), DataGridView).Rows(0)
        ' The names sit in the cells' Tag properties; joining them with a bar checks both in a
        ' single comparison.
        Assert.Equal("A|Y1", oRow.Cells(0).Tag & "|" & oRow.Cells(1).Tag)
    End Sub
End Class
