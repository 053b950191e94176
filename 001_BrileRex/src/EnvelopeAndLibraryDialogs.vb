Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports VestLocalization
Imports VESTReadCavityData985.Extensions.classes

''' <summary>
''' Show/Hide Envelope: shows or hides the footprint envelopes (sketches whose attribute is named
''' "EID...") and the assembly envelopes ("ENVELOPESKETCHID...").
''' </summary>
Public Class frmDisplayFPEnvelope
    Inherits System.Windows.Forms.Form

    Private Shared myInstance As frmDisplayFPEnvelope
    Private Shared resManager As ResManager
    Private swApp As SldWorks
    Private partDoc As ModelDoc2
    Friend WithEvents chkFootprintEnvelope As New CheckBox With {.Text = "Footprint envelopes", .Location = New Point(12, 12), .AutoSize = True, .Checked = True}
    Friend WithEvents chkAssemblyEnvelope As New CheckBox With {.Text = "Assembly envelopes", .Location = New Point(12, 38), .AutoSize = True, .Checked = True}
    Friend WithEvents cmdOK As New Button With {.Text = "OK", .Location = New Point(12, 68), .DialogResult = DialogResult.OK}

    Public Sub New(ByVal value As SldWorks, ByVal oDocument As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e)
        swApp = value
        partDoc = oDocument
        Controls.AddRange(New Control() {chkFootprintEnvelope, chkAssemblyEnvelope, cmdOK})
        Text = "Show/Hide Envelope"
        AcceptButton = cmdOK
    End Sub

    Public Shared Sub SetResourceManager(ByVal oResManager As ResManager)
        resManager = oResManager
    End Sub

    Public Shared Function GetInstance(ByVal value As SldWorks, ByVal oDocument As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e) As frmDisplayFPEnvelope
        If myInstance Is Nothing OrElse myInstance.IsDisposed Then myInstance = New frmDisplayFPEnvelope(value, oDocument, nLengthUnit)
        Return myInstance
    End Function

    Public Sub ManageFootprintEnvelop(ByVal oDoc As ModelDoc2, ByVal bShow As Boolean)
        ShowHideEnvelopes(oDoc, "EID", bShow)
    End Sub

    Public Sub ManageAssyEnvelop(ByVal oDoc As ModelDoc2, ByVal bShow As Boolean)
        ShowHideEnvelopes(oDoc, "ENVELOPESKETCHID", bShow)
    End Sub

    Private Sub ShowHideEnvelopes(ByVal oDoc As ModelDoc2, ByVal strPrefix As String, ByVal bShow As Boolean)
        Dim colSketches As New List(Of Feature)
        Dim oFeature As Feature = oDoc.FirstFeature()
        Do While oFeature IsNot Nothing
            CollectEnvelopeSketches(oFeature, strPrefix, colSketches)
            oFeature = oFeature.GetNextFeature()
        Loop
        For Each oSketch As Feature In colSketches
            oDoc.ClearSelection2(True)
            oSketch.Select2(False, 0)
            If bShow Then oDoc.UnblankSketch() Else oDoc.BlankSketch()
        Next
        oDoc.ClearSelection2(True)
    End Sub

    Private Sub CollectEnvelopeSketches(ByVal oFeature As Feature, ByVal strPrefix As String, ByVal colSketches As List(Of Feature))
        Dim oSubFeature As Feature = oFeature.GetFirstSubFeature()
        Do While oSubFeature IsNot Nothing
            If oSubFeature.GetTypeName() = "ProfileFeature" Then
                Dim oAttribute As Feature = oSubFeature.GetFirstSubFeature()
                If oAttribute IsNot Nothing AndAlso oAttribute.Name.ToUpperInvariant.StartsWith(strPrefix) Then colSketches.Add(oSubFeature)
            End If
            CollectEnvelopeSketches(oSubFeature, strPrefix, colSketches)
            oSubFeature = oSubFeature.GetNextSubFeature()
        Loop
        If oFeature.GetTypeName() = "ProfileFeature" AndAlso oFeature.GetOwnerFeature() Is Nothing Then
            Dim oAttribute As Feature = oFeature.GetFirstSubFeature()
            If oAttribute IsNot Nothing AndAlso oAttribute.Name.ToUpperInvariant.StartsWith(strPrefix) Then colSketches.Add(oFeature)
        End If
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        ManageFootprintEnvelop(partDoc, chkFootprintEnvelope.Checked)
        ManageAssyEnvelop(partDoc, chkAssemblyEnvelope.Checked)
    End Sub
End Class

''' <summary>
''' Chooses the cavity library a cavity comes from: the library files (.mdb, .accdb) in the
''' library folder; with more than one, the user picks from the list.
''' </summary>
Public Class frmMultipleLib
    Inherits System.Windows.Forms.Form

    Private Shared resManager As ResManager
    Public sA As SldWorks
    Friend WithEvents lstLibraries As New ListBox With {.Location = New Point(12, 12), .Size = New Size(220, 100)}
    Friend WithEvents cmdOK As New Button With {.Text = "OK", .Location = New Point(12, 120), .DialogResult = DialogResult.OK}

    Public Sub New()
        Controls.AddRange(New Control() {lstLibraries, cmdOK})
        Text = "Select Library"
        AcceptButton = cmdOK
    End Sub

    Public Shared Sub SetResourceManager(ByVal oResManager As ResManager)
        resManager = oResManager
    End Sub

    ''' <summary>The library name for the cavity; empty when there is none or the user cancels.</summary>
    Public Function GetLibName(ByVal strComponentID As String, ByVal strCavityName As String, ByVal strUnits As String, ByVal bIsFootPrint As Boolean) As String
        Dim strFolder As String = New LayoutVariables(sA, Nothing).LibraryPath
        If Not IO.Directory.Exists(strFolder) Then Return ""
        For Each strFile As String In IO.Directory.GetFiles(strFolder)
            Dim strExtension As String = IO.Path.GetExtension(strFile).ToLowerInvariant
            If strExtension = ".mdb" OrElse strExtension = ".accdb" Then lstLibraries.Items.Add(IO.Path.GetFileNameWithoutExtension(strFile))
        Next
        If lstLibraries.Items.Count = 0 Then Return ""
        If lstLibraries.Items.Count = 1 Then Return lstLibraries.Items(0).ToString
        lstLibraries.SelectedIndex = 0
        If ShowDialog() <> DialogResult.OK OrElse lstLibraries.SelectedItem Is Nothing Then Return ""
        Return lstLibraries.SelectedItem.ToString
    End Function
End Class

''' <summary>Machining Sequence: the cavity's seven machining operations and tools, edited in a grid.</summary>
Public Class frmMachiningSequence
    Inherits System.Windows.Forms.Form

    Private Shared resManager As ResManager
    Private ReadOnly oCavity As VelviNex.Cavity
    Public SWHandle As Integer
    Public SWApp As SldWorks
    Friend WithEvents dgvSequence As New DataGridView With {.Location = New Point(12, 12), .Size = New Size(320, 190), .AllowUserToAddRows = False}
    Friend WithEvents cmdOK As New Button With {.Text = "OK", .Location = New Point(12, 210), .DialogResult = DialogResult.OK}
    Friend WithEvents cmdCancel As New Button With {.Text = "Cancel", .Location = New Point(100, 210), .DialogResult = DialogResult.Cancel}

    Public Sub New(ByVal oMachinedCavity As VelviNex.Cavity)
        oCavity = oMachinedCavity
        dgvSequence.Columns.Add("Operation", "Operation")
        dgvSequence.Columns.Add("Tool", "Tool")
        For i As Short = 1 To 7
            dgvSequence.Rows.Add(oCavity.GetMachineOperation(i), oCavity.GetMachineTool(i))
        Next
        Controls.AddRange(New Control() {dgvSequence, cmdOK, cmdCancel})
        ClientSize = New Size(345, 245)
        Text = "Machining Sequence"
        AcceptButton = cmdOK
        CancelButton = cmdCancel
    End Sub

    Public Shared Sub SetResourceManager(ByVal oResManager As ResManager)
        resManager = oResManager
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        For i As Short = 1 To 7
            oCavity.SetMachineOperation(i, CStr(dgvSequence.Rows(i - 1).Cells(0).Value))
            oCavity.SetMachineTool(i, CStr(dgvSequence.Rows(i - 1).Cells(1).Value))
        Next
    End Sub
End Class
