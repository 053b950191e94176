' Checks that the property commands typed into the host stop at the licence check without
' prompting. It also drives the purge dialog through HostDialogs with typed lines. It then reopens
' the saved drawing and reads the properties back from each valve's record.
Imports System.IO
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Xunit
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application

''' <summary>062's purge dialog, opened by HyDrawPurgeProperties behind its licence check on three library valves and
''' driven by typed lines as in the host: every listed model property is confirmed away, read back from the saved drawing.
''' The part's commands typed stop at the check.</summary>
Public Class PurgePropertiesTests
    <Fact>
    Public Sub Commands_TypedStopAtTheLicenceCheck()
        Dim Output As New StringWriter
        ' Five command names are typed, one per line, so the host runs each in turn.
        Dim oHost As New AcadHost.Host(New StringReader(String.Join(vbLf, {"HyDrawRefreshProperties", "HyDrawPurgeProperties", "HyDrawUpdateProperties", "HyDrawConvertToHydraw", "HyDrawSchematicCheck"}) & vbLf), Output)
        ' The host loads the assemblies of the three command types through their locations.
        oHost.Start({GetType(HyDrawCAD_RefreshProperties.RefreshPropertiesCommands), GetType(HyDrawCAD_ConvertToHydraw.ConvertToHydrawCommand), GetType(HyDrawCAD_SchematicCheck.SchematicCheckCommand)}.Select(Function(t) t.Assembly.Location), Nothing)
        oHost.Run()
        Assert.DoesNotContain("Unknown command", Output.ToString())
        Assert.DoesNotContain("Error", Output.ToString())
        ' No "Select" in the output means no command reached a selection prompt.
        Assert.DoesNotContain("Select", Output.ToString())
    End Sub

    <Fact>
    Public Sub Purge_RemovesTheListedModelProperties()
        Dim Saved As String = Path.Combine(Path.GetTempPath(), "purge-" & Guid.NewGuid.ToString("N") & ".dwg")
        Dim oIds As ObjectIdCollection = ItemIDTests.ThreeValves()
        ' The script runs in order: the handles and an empty line make the selection; dialog
        ' actions then name controls to click or tick, choosing Description; and the closing SAVE
        ' writes the result.
        Dim Typed As New StringReader(String.Join(" ", oIds.Cast(Of ObjectId).Select(Function(id) id.Handle.ToString())) & vbLf & vbLf &
            "click ButtSelectNext" & vbLf & "choose ChkBoxModelData Description" & vbLf & "click BtnMAll1" & vbLf & "click ButtOK" & vbLf & "SAVE " & Saved & vbLf)
        Dim oHost As New AcadHost.Host(Typed, New StringWriter())
        Dim Said As New StringWriter
        ' The dialogs read from the same reader as the host, so dialog actions and host commands
        ' are consumed from one stream in script order. Said collects what the dialogs write, and
        ' the last argument does nothing.
        HostDialogs.Dialogs.Attach(AddressOf Typed.ReadLine, Said, Sub(Line) Return)
        ' Finally detaches the dialogs even when opening the purge dialog throws, so the hook does
        ' not stay attached for later tests.
        Try
            BehindTheCheck(GetType(HyDrawCAD_RefreshProperties.RefreshPropertiesCommands), "ShowPurgeProperties")
        Finally
            HostDialogs.Dialogs.Detach()
        End Try
        ' Run consumes the rest of the script, ending with the SAVE line.
        oHost.Run()
        Assert.DoesNotContain("error", Said.ToString())
        Application.DocumentManager.Open(Saved, False)
        Dim oProps As New ObvaRia.SymbolProperty(Application.DocumentManager.MdiActiveDocument)
        ' Handles are kept in the saved file, so each original handle finds the same valve in the
        ' reopened database.
        Dim oSaved = oIds.Cast(Of ObjectId).Select(Function(id) Application.DocumentManager.MdiActiveDocument.Database.GetObjectId(False, id.Handle, 0)).ToArray()
        ' All three Descriptions must be empty while ComponentType still reads "Valve", which
        ' shows that only the chosen property was removed.
        Assert.Equal({"", "", "", "Valve"}, oSaved.Select(Function(id) oProps.GetPropertyStoredInXRecord(id, "Description")).Concat({oProps.GetPropertyStoredInXRecord(oSaved(0), "ComponentType")}).ToArray())
    End Sub
End Class
