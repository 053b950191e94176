' Builds two plain lines carrying connection XData, opens the match-connection form on the first,
' and checks what OK copies to the second in the saved file. Both applications are registered in
' the RegApp table before any XData names them, and everything is committed before the form reads
' it. The typed input answers the source pick, the target pick, an empty line and a SAVE. The
' saved file is then read into a side database rather than opened as a document.
Imports System.IO
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Xunit
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application

''' <summary>058's match-connection dialog, opened by HyDrawMatchConnectionProperties on a pilot line; OK picks a drain line by its handle
''' the line keeps its type and layer, and the copied size, pressure and flows are read back from the saved drawing.</summary>
Public Class MatchConnectionPropTests
    Private ReadOnly Saved As String = Path.Combine(Path.GetTempPath(), "match-" & Guid.NewGuid.ToString("N") & ".dwg")

    ''' <summary>
    ''' Each line runs from (0,Y) to (10,Y), and its XData is set only after the line is in the
    ''' database.
    ''' </summary>
    Private Shared Function AddLine(ByVal tr As Transaction, ByVal Y As Double, ByVal ParamArray XData As TypedValue()) As Line
        Dim oDb As Database = Application.DocumentManager.MdiActiveDocument.Database
        Dim oLine As New Line(New Point3d(0, Y, 0), New Point3d(10, Y, 0))
        CType(tr.GetObject(oDb.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord).AppendEntity(oLine)
        tr.AddNewlyCreatedDBObject(oLine, True)
        oLine.XData = New ResultBuffer(XData)
        Return oLine
    End Function

    <Fact>
    Public Sub Ok_CopiesTheSizeAndValuesToThePickedLine()
        Dim oHost As New AcadHost.Host(New StringReader(""), New StringWriter())
        oHost.Start(New String() {}, Nothing)
        Dim oDb As Database = Application.DocumentManager.MdiActiveDocument.Database
        Dim Source, Target As Line
        Using tr As Transaction = oDb.TransactionManager.StartTransaction()
            Dim oRegApps As RegAppTable = CType(tr.GetObject(oDb.RegAppTableId, OpenMode.ForWrite), RegAppTable)
            For Each Name As String In {"ConnIdentity", "ConnTypeProp"}
                Dim oRegApp As New RegAppTableRecord With {.Name = Name}
                oRegApps.Add(oRegApp)
                tr.AddNewlyCreatedDBObject(oRegApp, True)
            Next
            ' After its application name, the source's ConnTypeProp holds the strings 1, Pilot and
            ' 1/2, a 1071 value of 210, two 1040 reals of 30 and 0, and a 1005 handle of 0.
            Source = AddLine(tr, 0, New TypedValue(1001, "ConnIdentity"), New TypedValue(1000, "A1"), New TypedValue(1000, "Pilot"),
                New TypedValue(1001, "ConnTypeProp"), New TypedValue(1000, "1"), New TypedValue(1000, "Pilot"), New TypedValue(1000, "1/2"),
                New TypedValue(1071, 210), New TypedValue(1040, 30.0), New TypedValue(1040, 0.0), New TypedValue(1005, "0"))
            ' The target carries only identity XData, so every ConnTypeProp value it ends with has
            ' come from the copy.
            Target = AddLine(tr, 5, New TypedValue(1001, "ConnIdentity"), New TypedValue(1000, "B2"), New TypedValue(1000, "Drain"))
            tr.Commit()
        End Using
        ' HyDrawMatchConnectionProperties behind its licence check: the pilot line is picked, then OK asks for the targets.
        oHost = New AcadHost.Host(New StringReader(Source.Handle.ToString() & vbLf & Target.Handle.ToString() & vbLf & vbLf & "SAVE " & Saved & vbLf), New StringWriter())
        BehindTheCheck(GetType(HyDrawCAD_CopyProperties.CopyPropertiesCommands), "ShowMatchConnectionProperties")
        Dim oForm As Form = System.Windows.Forms.Application.OpenForms.OfType(Of HyDrawCAD_CopyProperties.FMatchConnectionProp).Single()
        CType(oForm.Controls.Find("CheckConnType", True)(0), CheckBox).Checked = False
        ' With the type copy unticked, CheckCPFTT must be disabled before OK is pressed.
        Assert.False(CType(oForm.Controls.Find("CheckCPFTT", True)(0), CheckBox).Enabled)
        CType(oForm.Controls.Find("CmdOk", True)(0), Button).PerformClick()
        oHost.Run()
        oHost.Stop()
        Using oSaved As New Database(False, True)
            ' The file is read into a database built with no document, sharing read access to the
            ' file.
            oSaved.ReadDwgFile(Saved, FileShare.Read, True, "")
            Using tr As Transaction = oSaved.TransactionManager.StartTransaction()
                Dim oLine As Line = CType(tr.GetObject(oSaved.GetObjectId(False, Target.Handle, 0), OpenMode.ForRead), Line)
                ' Skip(2) passes the application name and the first string, leaving five values.
                ' CStr turns the real 30.0 into "30".
                Dim Values = oLine.GetXDataForApplication("ConnTypeProp").AsArray().Skip(2).Take(5).Select(Function(v) CStr(v.Value))
                ' Item 7 of the same XData holds the handle of a text entity, which is looked up
                ' in the saved database.
                Dim oText As DBText = CType(tr.GetObject(oSaved.GetObjectId(False, New Handle(Convert.ToInt64(oLine.GetXDataForApplication("ConnTypeProp").AsArray()(7).Value)), 0), OpenMode.ForRead), DBText)
                ' The expected array is layer 0, then the five XData values, then the text string,
                ' which shows the copied size 1/2.
                Assert.Equal({"0", "Drain", "1/2", "210", "30", "0", "1/2"}, {oLine.Layer}.Concat(Values).Concat({oText.TextString}).ToArray())
            End Using
        End Using
    End Sub
End Class
