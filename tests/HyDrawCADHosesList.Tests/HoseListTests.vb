' Tests the hose list in a hosted AutoCAD session. The command test types HyDrawHoseList and
' checks only that the command was recognised and did not fail. The grouping test opens a new
' document and turns on HoseGroupIdenticalItems in that document's settings. AddHoses then draws
' hose references carrying the HyDraw XData and an extension-dictionary record, and FHoseList
' builds its table straight from their ids.
Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD_HosesList
Imports HyDrawCAD2024_Utility
Imports Xunit
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application

''' <summary>The licence stand-in refuses, so HyDrawHoseList ends at its check; the list it opens
''' is used behind the check on hoses drawn here.</summary>
Public Class HoseListTests
    Private Shared ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "hoselist-tests")

    Shared Sub New()
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Dir, "config"))
    End Sub

    <Fact>
    Public Sub HoseListCommand_StopsAtTheLicenceCheck()
        Dim output As New StringWriter()
        Dim host As New AcadHost.Host(New StringReader("HyDrawHoseList" & vbLf), output)
        host.Start({GetType(FHoseList).Assembly.Location}, Nothing)
        host.Run()
        ' Unknown command would mean the plug-in did not register the command.
        Assert.DoesNotContain("Unknown command", output.ToString())
        Assert.DoesNotContain("Error in command", output.ToString())
    End Sub

    ''' <summary>Hose symbols: block references with the HyDraw XData naming their type "Hose" and an empty component record.</summary>
    Private Shared Function AddHoses(ByVal oDoc As Document, ByVal Count As Integer) As ObjectIdCollection
        Dim ids As New ObjectIdCollection
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oRegApps As RegAppTable = tr.GetObject(oDoc.Database.RegAppTableId, OpenMode.ForWrite)
            ' The Has check lets AddHoses run on a document whose table already holds the app
            ' name.
            If Not oRegApps.Has("VESTHyDraw") Then oRegApps.Add(New RegAppTableRecord With {.Name = "VESTHyDraw"})
            Dim bt As BlockTable = tr.GetObject(oDoc.Database.BlockTableId, OpenMode.ForWrite)
            Dim oHoseDef As New BlockTableRecord With {.Name = "Hose"}
            bt.Add(oHoseDef)
            Dim ms As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            Dim Xml As String = "<Properties><Property InternalName=""ComponentType"" Value=""Hose"" /></Properties>"
            For i As Integer = 1 To Count
                ' References are spaced 10 units apart: i=1 goes to (10,0,0) and i=2 to (20,0,0).
                Dim oRef As New BlockReference(New Point3d(10 * i, 0, 0), oHoseDef.ObjectId)
                ids.Add(ms.AppendEntity(oRef))
                ' XData needs the app name registered above, or setting it fails.
                oRef.XData = New ResultBuffer(New TypedValue(DxfCode.ExtendedDataRegAppName, "VESTHyDraw"), New TypedValue(1004, Text.Encoding.UTF8.GetBytes(Xml)))
                ' An extension dictionary can only be created once the reference is in the
                ' database, hence after AppendEntity.
                oRef.CreateExtensionDictionary()
                Dim oRecord As New Xrecord With {.Data = New ResultBuffer(New TypedValue(DxfCode.ExtendedDataRegAppName, "VESTHyDraw"),
                                                                          New TypedValue(1004, Text.Encoding.UTF8.GetBytes("<Component />")))}
                CType(tr.GetObject(oRef.ExtensionDictionary, OpenMode.ForWrite), DBDictionary).SetAt("VESTHyDraw", oRecord)
            Next
            tr.Commit()
        End Using
        Return ids
    End Function

    <Fact>
    Public Sub HoseList_GroupsIdenticalHosesIntoOneRowWithBothKeys()
        Dim oDoc As Document = Application.DocumentManager.Open(Nothing, False)
        ' The settings are read, changed and saved back before the list is built, so the list sees
        ' grouping turned on.
        Dim oSettings As Settings = CUtility.ReadData(oDoc)
        oSettings.HoseGroupIdenticalItems = True
        CUtility.SaveData(oSettings, oDoc)
        Dim ids As ObjectIdCollection = AddHoses(oDoc, 2)
        FHoseList.SetResourceManager(New VestLocalization.ResManager)
        Dim oTable As DataTable = New FHoseList(ids).CreateHoseListForSelectedItems()
        Dim oRow As DataRow = Assert.Single(oTable.Rows.Cast(Of DataRow))
        ' The name joins "Key" plus each handle value, in id order, with ';'; for handle values
        ' 100 and 101 it is "Key100;Key101".
        Assert.Equal("Key" & ids(0).Handle.Value & ";Key" & ids(1).Handle.Value, oRow("Name"))
        ' Two identical hoses become one row with quantity 2.
        Assert.Equal("2", oRow("Quantity").ToString)
    End Sub
End Class
