' Creates a valve block reference in the active drawing, with an attribute, XData and an
' extension-dictionary Xrecord that lists Pressure as a display property, and saves it through a
' host fed scripted input. A second host's input selects the valve, ends the selection and saves.
' The rotate form is then driven through its controls, and the reopened file is checked for the
' attribute's rotation. The form must be open before its buttons are clicked, and Run must come
' after the clicks so that the queued input reaches the command.
Imports System.IO
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Xunit
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application

''' <summary>074's rotate dialog, opened by HyDrawRotateDisplayText, on a valve symbol that shows its Pressure, as
''' 003's show/hide dialog leaves it; the turned text is read back from the saved drawing.</summary>
Public Class RotateDisplayTextTests
    ''' <summary>
    ''' A GUID in "N" format gives each test instance its own drawing file.
    ''' </summary>
    Private ReadOnly Saved As String = Path.Combine(Path.GetTempPath(), "rotate-" & Guid.NewGuid.ToString("N") & ".dwg")

    <Fact>
    Public Sub RotateLeft_TurnsTheDisplayTextAQuarterTurn()
        Dim oHost As New AcadHost.Host(New StringReader("SAVE " & Saved & vbLf), New StringWriter())
        oHost.Start(New String() {}, Nothing)
        Dim oDoc = Application.DocumentManager.MdiActiveDocument
        Dim oValve As New BlockReference(New Point3d(0, 0, 0), oDoc.Database.BlockTableId)
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            ' AutoCAD rejects XData whose application name is not in the RegAppTable, so the name
            ' is registered before XData is set.
            Dim oRegApps As RegAppTable = CType(tr.GetObject(oDoc.Database.RegAppTableId, OpenMode.ForWrite), RegAppTable)
            Dim oRegApp As New RegAppTableRecord With {.Name = "VESTHyDraw"}
            oRegApps.Add(oRegApp)
            tr.AddNewlyCreatedDBObject(oRegApp, True)
            Dim ms As BlockTableRecord = CType(tr.GetObject(oDoc.Database.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord)
            ms.AppendEntity(oValve)
            tr.AddNewlyCreatedDBObject(oValve, True)
            Dim oText As New AttributeReference With {.Tag = "PRESSURE", .TextString = "200 bar"}
            oValve.AttributeCollection.AppendAttribute(oText)
            tr.AddNewlyCreatedDBObject(oText, True)
            ' The first XData value names the registered application; the 1004 group carries the
            ' UTF-8 bytes of the component's properties XML.
            oValve.XData = New ResultBuffer(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), "VESTHyDraw"),
                New TypedValue(1004, System.Text.Encoding.UTF8.GetBytes("<Properties><Property InternalName=""ComponentType"" Value=""Valve"" /></Properties>")))
            ' The extension dictionary is created only after the valve has been appended and added
            ' to the transaction, because the entity must be database-resident.
            oValve.CreateExtensionDictionary()
            Dim oDictionary As DBDictionary = CType(tr.GetObject(oValve.ExtensionDictionary, OpenMode.ForWrite), DBDictionary)
            Dim oXrec As New Xrecord With {.Data = New ResultBuffer(New TypedValue(1004, System.Text.Encoding.UTF8.GetBytes(
                "<DisplayProperties><Property InternalName=""Pressure"" DisplayName=""Pressure"" /></DisplayProperties>")))}
            ' The form's property list is expected to come from this Xrecord's DisplayName.
            oDictionary.SetAt("DisplayProperty", oXrec)
            tr.AddNewlyCreatedDBObject(oXrec, True)
            tr.Commit()
        End Using
        ' HyDrawRotateDisplayText behind its licence check: the valve is selected.
        oHost = New AcadHost.Host(New StringReader(oValve.Handle.ToString() & vbLf & vbLf & "SAVE " & Saved & vbLf), New StringWriter())
        ' The form must be open when this returns: Single on the next line throws on zero or
        ' several instances.
        BehindTheCheck(GetType(HyDrawCAD_RotateDisplayText.RotateDisplayTextCommand), "ShowRotateDisplayText")
        Dim oForm As Form = System.Windows.Forms.Application.OpenForms.OfType(Of HyDrawCAD_RotateDisplayText.frmRotateDisplayText).Single()
        ' Find with searchAllChildren True also looks inside nested containers, and the (0) index
        ' throws if the name is absent.
        Dim oList As ListBox = CType(oForm.Controls.Find("listProperties", True)(0), ListBox)
        Assert.Equal("Pressure", oList.GetItemText(oList.Items(0)))
        oList.SelectedIndex = 0
        CType(oForm.Controls.Find("butRotateLeft", True)(0), Button).PerformClick()
        CType(oForm.Controls.Find("butOK", True)(0), Button).PerformClick()
        oHost.Run()
        oHost.Stop()
        oDoc = Application.DocumentManager.Open(Saved, False)
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            ' The handle survives the save, and passing False to GetObjectId looks the object up
            ' without creating one.
            Dim oSaved As BlockReference = CType(tr.GetObject(oDoc.Database.GetObjectId(False, oValve.Handle, 0), OpenMode.ForRead), BlockReference)
            Dim oText As AttributeReference = CType(tr.GetObject(oSaved.AttributeCollection(0), OpenMode.ForRead), AttributeReference)
            ' The rotation is compared as F6 strings, so π/2 must read "1.570796" and tiny
            ' floating-point differences do not matter.
            Assert.Equal({"PRESSURE", (Math.PI / 2).ToString("F6")}, {oText.Tag, oText.Rotation.ToString("F6")})
        End Using
    End Sub
End Class
