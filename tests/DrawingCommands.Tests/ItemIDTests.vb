' Tests item-ID numbering on three relief valves inserted from the HyDrawLibrary folder next to
' the test assembly. ThreeValves opens a new drawing and inserts the symbols. SameModel rewrites
' each symbol's XML record so they share one model code. Assign fills and submits the dialog, then
' reads the IDs back in input order. An assembly-level attribute turns off parallel test runs,
' because the tests share the process's active document and its open forms.
Imports System.IO
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports HyDrawCAD2024_Utility
Imports Xunit
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' 025's item-ID dialog, which HyDrawAssignItemID opens behind its licence check, on three relief
''' valves of the shipped library; the IDs are read back from the symbols.
''' </summary>
Public Class ItemIDTests
    ''' <summary>
    ''' The library is expected in a HyDrawLibrary folder beside the test assembly, holding Data and
    ''' Symbols.
    ''' </summary>
    Private Shared ReadOnly Library As String = Path.Combine(Path.GetDirectoryName(GetType(ItemIDTests).Assembly.Location), "HyDrawLibrary")

    ''' <summary>A new drawing with three valves at x = 0, 3, 6, as the library explorer inserts them.</summary>
    Friend Shared Function ThreeValves() As ObjectIdCollection
        Dim oUtility As New CUtility
        oUtility.DataPath = Path.Combine(Library, "Data")
        oUtility.SymbolLibraryPath = Path.Combine(Library, "Symbols")
        ' The new, blank document becomes the active one, and the symbols below are inserted into
        ' it.
        Application.DocumentManager.Open(Nothing, False)
        Dim oIds As New ObjectIdCollection
        ' X takes the values 0, 3 and 6, giving three valves three units apart on y = 0.
        For X As Integer = 0 To 6 Step 3
            Dim oInsert As New ObvaRia.CInsertSymbol With {.AskInsertionPoint = False, .InsertPointX = X, .InsertPointY = 0,
                .DataLibrary = "Generic", .SymbolType = "Hydraulic", .ComponentType = "Valve", .DrawingName = "RELIEF_VALVE.dwg",
                .DrawingFolderPath = Path.Combine(Library, "Symbols", "Hydraulic Symbols", "Symbols", "Valves", "Valvesdwg")}
            Dim SymbolId As ObjectId, Message As String = ""
            ' InsertSymbol gives back the new id and a message through its arguments. The message
            ' becomes the failure text if insertion fails.
            Assert.True(oInsert.InsertSymbol(SymbolId, Message), Message)
            oIds.Add(SymbolId)
        Next
        Return oIds
    End Function

    ''' <summary>Gives the symbols one model code, which makes them identical items.</summary>
    Private Shared Sub SameModel(ByVal oIds As ObjectIdCollection)
        ' One transaction covers all three symbols, and nothing is written until Commit.
        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.TransactionManager.StartTransaction()
            For Each id As ObjectId In oIds
                Dim oDictionary As DBDictionary = tr.GetObject(tr.GetObject(id, OpenMode.ForRead).ExtensionDictionary, OpenMode.ForRead)
                Dim oXrec As Xrecord = tr.GetObject(oDictionary.GetAt("VESTHyDraw"), OpenMode.ForWrite)
                ' Every 1004 binary value is decoded as UTF-8 and joined in order to rebuild the
                ' XML text.
                Dim Xml As String = String.Concat(oXrec.Data.AsArray().Where(Function(v) v.TypeCode = 1004).Select(Function(v) System.Text.Encoding.UTF8.GetString(v.Value)))
                ' The ModelCode property is inserted right after the opening ModelData tag. If
                ' that exact tag is missing, Replace changes nothing.
                Xml = Xml.Replace("<ModelData>", "<ModelData><Property InternalName = ""ModelCode"" DisplayName = ""Model Code"" Value = ""RV-10""></Property>")
                ' The record is replaced by the application name followed by one binary chunk
                ' holding the whole edited XML.
                oXrec.Data = New ResultBuffer(New TypedValue(1001, "VESTHyDraw"), New TypedValue(1004, System.Text.Encoding.UTF8.GetBytes(Xml)))
            Next
            tr.Commit()
        End Using
    End Sub

    ''' <summary>Opens the dialog on the symbols with the given settings, types the start ID and presses Generate.</summary>
    Friend Shared Function Assign(ByVal oIds As ObjectIdCollection, ByVal oSettings As Settings, ByVal StartWith As String) As String()
        Dim oDoc As Document = Application.DocumentManager.MdiActiveDocument
        GallaNo.FGenerateItem.SetResourceManager(New VestLocalization.ResManager)
        Dim oForm As New GallaNo.FGenerateItem(oIds, oSettings)
        oForm.Show()
        oForm.Controls.Find("txtStartWith", True)(0).Text = StartWith
        ' Installation 10 and circuit 3 are always typed; the ISO test expects them as its "10-3"
        ' prefix.
        oForm.Controls.Find("TxtInstallation", True)(0).Text = "10"
        oForm.Controls.Find("TxtCircuit", True)(0).Text = "3"
        CType(oForm.Controls.Find("CommandGenerateItem", True)(0), Button).PerformClick()
        Dim oProps As New ObvaRia.SymbolProperty(oDoc)
        ' IDs are read in the order of oIds, so callers can compare them by position.
        Return oIds.Cast(Of ObjectId).Select(Function(id) oProps.GetItemID(id)).ToArray()
    End Function

    ''' <summary>The command's symbol selection takes picked symbols that carry only the symbol xdata.</summary>
    <Fact>
    Public Sub SelectSymbolsTakesThePickedValves()
        Dim oIds As ObjectIdCollection = ThreeValves()
        Dim oDoc As Document = Application.DocumentManager.MdiActiveDocument
        ' All the handles go on one line, separated by spaces, and the empty line that follows
        ' ends the selection.
        Dim oHost As New AcadHost.Host(New StringReader(String.Join(" ", oIds.Cast(Of ObjectId).Select(Function(id) id.Handle.ToString())) & vbLf & vbLf), New StringWriter())
        ' Invoke takes its arguments in this array, and Args(1) is the collection that is checked
        ' after the call.
        Dim Args() As Object = {oDoc, New ObjectIdCollection, New ObvaRia.SymbolProperty(oDoc)}
        ' SelectSymbols is a non-public shared method, so it is found by its type name and reached
        ' through reflection.
        Dim oSelect As System.Reflection.MethodInfo = GetType(GallaNo.AutoRename).Assembly.GetType("GallaNo.FunctionsAndVariables").GetMethod("SelectSymbols", System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Static)
        Assert.True(oSelect.Invoke(Nothing, Args))
        Assert.Equal(3, CType(Args(1), ObjectIdCollection).Count)
    End Sub

    <Fact>
    Public Sub AssignItemID_NumbersTheSymbolsFromTheStartID()
        Dim oIds As ObjectIdCollection = ThreeValves()
        Dim oSettings As Settings = CUtility.ReadData(Application.DocumentManager.MdiActiveDocument)
        ' With start ID 5 the three valves are numbered 5, 6 and 7 in insertion order.
        Assert.Equal({"5", "6", "7"}, Assign(oIds, oSettings, "5"))
    End Sub

    ''' <summary>An empty start ID is refused with a message, and the dialog stays open for the correction.</summary>
    <Fact>
    Public Sub AnEmptyStartIDKeepsTheDialogOpen()
        Dim oIds As ObjectIdCollection = ThreeValves()
        Dim Shown As New List(Of String)
        ' On each idle pass, every visible message box is recorded by its caption and closed.
        ' ToArray is used because closing a form changes OpenForms during the loop.
        Dim oClose As EventHandler = Sub()
                                         For Each f As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form).Where(Function(x) x.Visible AndAlso x.GetType().Name = "MessageBoxForm").ToArray
                                             Shown.Add(f.Text)
                                             f.Close()
                                         Next
                                     End Sub
        AddHandler System.Windows.Forms.Application.Idle, oClose
        GallaNo.FGenerateItem.SetResourceManager(New VestLocalization.ResManager)
        Dim oForm As New GallaNo.FGenerateItem(oIds, CUtility.ReadData(Application.DocumentManager.MdiActiveDocument))
        oForm.Show()
        oForm.Controls.Find("txtStartWith", True)(0).Text = ""
        CType(oForm.Controls.Find("CommandGenerateItem", True)(0), Button).PerformClick()
        RemoveHandler System.Windows.Forms.Application.Idle, oClose
        ' Exactly one message must have appeared for the empty start ID.
        Assert.Single(Shown)
        Assert.True(oForm.Visible)
        oForm.Close()
    End Sub

    ''' <summary>ISO: installation number, dash, circuit number, full stop, count (the start ID is not used).</summary>
    <Fact>
    Public Sub ISOItemIDsJoinInstallationAndCircuitNumbers()
        Dim oIds As ObjectIdCollection = ThreeValves()
        Dim oSettings As Settings = CUtility.ReadData(Application.DocumentManager.MdiActiveDocument)
        oSettings.NamingStyle = Settings.EnumNamingStyle.kISOStyle
        ' The ISO style ignores the typed 5: installation 10 and circuit 3 give "10-" and "3."
        ' followed by the counts 1 to 3.
        Assert.Equal({"10-3.1", "10-3.2", "10-3.3"}, Assign(oIds, oSettings, "5"))
    End Sub

    ''' <summary>The Options page's identical-item styles as it saves them (separator/count None/None, None/Alphabetic, Dot/Numeric, Dash/Numeric).</summary>
    <Theory>
    <InlineData(Settings.EnumNamingStyle.kOption0, Settings.EnumItemIDCount.kNone, "5,5,5")>
    <InlineData(Settings.EnumNamingStyle.kOption1, Settings.EnumItemIDCount.kAlphabetic, "5A,5B,5C")>
    <InlineData(Settings.EnumNamingStyle.kOption2, Settings.EnumItemIDCount.kNumeric, "5.1,5.2,5.3")>
    <InlineData(Settings.EnumNamingStyle.kOption3, Settings.EnumItemIDCount.kNumeric, "5-1,5-2,5-3")>
    Public Sub IdenticalItemsAreCountedByTheNamingStyle(ByVal Style As Settings.EnumNamingStyle, ByVal Count As Settings.EnumItemIDCount, ByVal Expected As String)
        Dim oIds As ObjectIdCollection = ThreeValves()
        SameModel(oIds)
        Dim oSettings As Settings = CUtility.ReadData(Application.DocumentManager.MdiActiveDocument)
        oSettings.NamingStyle = Style
        ' With grouping on, the three valves that share model code RV-10 are identical items, so
        ' they share the start ID 5 and differ only by the count, as in 5.1, 5.2 and 5.3 for
        ' Option2 with Numeric.
        oSettings.CompGroupIdenticalItems = True
        oSettings.ComponentItemIDCount = Count
        Assert.Equal(Expected.Split(","c), Assign(oIds, oSettings, "5"))
    End Sub
End Class
