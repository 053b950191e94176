Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports VestLocalization
Imports VESTReadCavityData985.Extensions.classes
Imports FenleVio
Imports VESTCavityStructure985

''' <summary>
''' Show/Hide Envelope: shows or hides the footprint envelopes (sketches whose attribute is named
''' "EID...") and the assembly envelopes ("ENVELOPESKETCHID...").
''' </summary>
Public Class frmDisplayFPEnvelope
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The single instance handed out by GetInstance; it is replaced only once it is Nothing or
    ''' disposed.
    ''' </summary>
    Private Shared myInstance As frmDisplayFPEnvelope
    ''' <summary>
    ''' Shared, so one SetResourceManager call serves every instance of this form.
    ''' </summary>
    Private Shared resManager As ResManager
    Private swApp As SldWorks
    Private partDoc As ModelDoc2
    ''' <summary>
    ''' Both boxes start checked, so OK with no change shows both kinds of envelope.
    ''' </summary>
    Friend WithEvents chkFootprintEnvelope As New CheckBox With {.Text = "Footprint envelopes", .Location = New Point(12, 12), .AutoSize = True, .Checked = True}
    Friend WithEvents chkAssemblyEnvelope As New CheckBox With {.Text = "Assembly envelopes", .Location = New Point(12, 38), .AutoSize = True, .Checked = True}
    ''' <summary>
    ''' Its DialogResult closes the form after cmdOK_Click has run when the form is shown modally.
    ''' </summary>
    Friend WithEvents cmdOK As New Button With {.Text = "OK", .Location = New Point(12, 68), .DialogResult = DialogResult.OK}

    Public Sub New(ByVal value As SldWorks, ByVal oDocument As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e)
        swApp = value
        partDoc = oDocument
        Controls.AddRange(New Control() {chkFootprintEnvelope, chkAssemblyEnvelope, cmdOK})
        Text = "Show/Hide Envelope"
        ' Enter presses OK, which applies both check box states at once.
        AcceptButton = cmdOK
    End Sub

    Public Shared Sub SetResourceManager(ByVal oResManager As ResManager)
        resManager = oResManager
    End Sub

    ''' <summary>
    ''' An existing, undisposed instance is returned as it is and the new arguments are ignored, so
    ''' it keeps the document it was first built for.
    ''' </summary>
    Public Shared Function GetInstance(ByVal value As SldWorks, ByVal oDocument As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e) As frmDisplayFPEnvelope
        If myInstance Is Nothing OrElse myInstance.IsDisposed Then myInstance = New frmDisplayFPEnvelope(value, oDocument, nLengthUnit)
        Return myInstance
    End Function

    Public Sub ManageFootprintEnvelop(ByVal oDoc As ModelDoc2, ByVal bShow As Boolean)
        ' Footprint envelopes are the sketches whose first sub-feature name, upper-cased, starts
        ' with "EID".
        ShowHideEnvelopes(oDoc, "EID", bShow)
    End Sub

    Public Sub ManageAssyEnvelop(ByVal oDoc As ModelDoc2, ByVal bShow As Boolean)
        ' Assembly envelopes use the same test with the prefix "ENVELOPESKETCHID".
        ShowHideEnvelopes(oDoc, "ENVELOPESKETCHID", bShow)
    End Sub

    ''' <summary>
    ''' The whole feature tree is gathered first, and only then are the sketches shown or hidden,
    ''' one at a time.
    ''' </summary>
    Private Sub ShowHideEnvelopes(ByVal oDoc As ModelDoc2, ByVal strPrefix As String, ByVal bShow As Boolean)
        Dim colSketches As New List(Of Feature)
        Dim oFeature As Feature = oDoc.FirstFeature()
        Do While oFeature IsNot Nothing
            CollectEnvelopeSketches(oFeature, strPrefix, colSketches)
            oFeature = oFeature.GetNextFeature()
        Loop
        For Each oSketch As Feature In colSketches
            ' Each sketch is selected alone, because BlankSketch and UnblankSketch act on the
            ' current selection.
            oDoc.ClearSelection2(True)
            oSketch.Select2(False, 0)
            If bShow Then oDoc.UnblankSketch() Else oDoc.BlankSketch()
        Next
        ' Leaves nothing selected once the last sketch is done.
        oDoc.ClearSelection2(True)
    End Sub

    ''' <summary>
    ''' Depth-first walk over the sub-features of oFeature. A sketch (type "ProfileFeature")
    ''' qualifies when its first sub-feature's name, upper-cased, starts with strPrefix. The prefix
    ''' itself is not upper-cased, so callers must pass it in capitals, as both callers do.
    ''' </summary>
    Private Sub CollectEnvelopeSketches(ByVal oFeature As Feature, ByVal strPrefix As String, ByVal colSketches As List(Of Feature))
        Dim oSubFeature As Feature = oFeature.GetFirstSubFeature()
        Do While oSubFeature IsNot Nothing
            If oSubFeature.GetTypeName() = "ProfileFeature" Then
                Dim oAttribute As Feature = oSubFeature.GetFirstSubFeature()
                ' Sub-feature sketches are added here, and the recursion below then visits their
                ' own sub-features.
                If oAttribute IsNot Nothing AndAlso oAttribute.Name.ToUpperInvariant.StartsWith(strPrefix) Then colSketches.Add(oSubFeature)
            End If
            CollectEnvelopeSketches(oSubFeature, strPrefix, colSketches)
            oSubFeature = oSubFeature.GetNextSubFeature()
        Loop
        ' Top-level sketches are caught here. A sketch that was met as a sub-feature has an owner
        ' feature, so this test does not add it a second time when the recursion visits it.
        If oFeature.GetTypeName() = "ProfileFeature" AndAlso oFeature.GetOwnerFeature() Is Nothing Then
            Dim oAttribute As Feature = oFeature.GetFirstSubFeature()
            If oAttribute IsNot Nothing AndAlso oAttribute.Name.ToUpperInvariant.StartsWith(strPrefix) Then colSketches.Add(oFeature)
        End If
    End Sub

    ''' <summary>
    ''' Each group is shown or hidden independently of the other, on the document this form was
    ''' built for.
    ''' </summary>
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
    ''' <summary>
    ''' Must be set before GetLibName, because LayoutVariables reads the library folder through it.
    ''' </summary>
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
        ' The library folder comes from the layout settings, read with no document. A missing
        ' folder gives "" without showing anything.
        Dim strFolder As String = New LayoutVariables(sA, Nothing).LibraryPath
        If Not IO.Directory.Exists(strFolder) Then Return ""
        ' Only files directly in the folder are listed. The extension is lower-cased, so ".MDB"
        ' and ".Accdb" match too.
        For Each strFile As String In IO.Directory.GetFiles(strFolder)
            Dim strExtension As String = IO.Path.GetExtension(strFile).ToLowerInvariant
            If strExtension = ".mdb" OrElse strExtension = ".accdb" Then lstLibraries.Items.Add(IO.Path.GetFileNameWithoutExtension(strFile))
        Next
        ' With no library found the result is "".
        If lstLibraries.Items.Count = 0 Then Return ""
        ' A single library is returned straight away and the dialog is never shown.
        If lstLibraries.Items.Count = 1 Then Return lstLibraries.Items(0).ToString
        ' The first entry is preselected, so OK alone picks it.
        lstLibraries.SelectedIndex = 0
        ' Shown modally here. Cancel, closing the window, or no selection all give "".
        If ShowDialog() <> DialogResult.OK OrElse lstLibraries.SelectedItem Is Nothing Then Return ""
        Return lstLibraries.SelectedItem.ToString
    End Function
End Class

''' <summary>Machining Sequence: the cavity's seven machining operations and tools, edited in a grid.</summary>
Public Class frmMachiningSequence
    Inherits System.Windows.Forms.Form

    Private Shared resManager As ResManager
    ''' <summary>
    ''' Edits go back into this same cavity object, and only when OK is pressed.
    ''' </summary>
    Private ReadOnly oCavity As VelviNex.Cavity
    Public SWHandle As Integer
    Public SWApp As SldWorks
    ''' <summary>
    ''' With no new-row line the grid holds exactly seven rows, which keeps cmdOK_Click's row
    ''' indexes 0 to 6 valid.
    ''' </summary>
    Friend WithEvents dgvSequence As New DataGridView With {.Location = New Point(12, 12), .Size = New Size(320, 190), .AllowUserToAddRows = False}
    Friend WithEvents cmdOK As New Button With {.Text = "OK", .Location = New Point(12, 210), .DialogResult = DialogResult.OK}
    Friend WithEvents cmdCancel As New Button With {.Text = "Cancel", .Location = New Point(100, 210), .DialogResult = DialogResult.Cancel}

    Public Sub New(ByVal oMachinedCavity As VelviNex.Cavity)
        oCavity = oMachinedCavity
        dgvSequence.Columns.Add("Operation", "Operation")
        dgvSequence.Columns.Add("Tool", "Tool")
        ' Operation and tool number i go to row i − 1.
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

    ''' <summary>
    ''' Writes all seven rows back, changed or not. Cancel writes nothing, so the cavity keeps its
    ''' old sequence.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        For i As Short = 1 To 7
            oCavity.SetMachineOperation(i, CStr(dgvSequence.Rows(i - 1).Cells(0).Value))
            oCavity.SetMachineTool(i, CStr(dgvSequence.Rows(i - 1).Cells(1).Value))
        Next
    End Sub
End Class

''' <summary>
''' Insert Orifice Plug on a cavity: its choices (component ID, merged or separate) are what
''' CavityByRevolution.InsertOrificePlugOnCavity reads.
''' </summary>
Public Class FInsertOrificePlugOnCavity
    Inherits System.Windows.Forms.Form

    Public ComponentID As String = ""
    Friend WithEvents txtComponentID As New TextBox With {.Location = New Point(110, 12), .Width = 150}
    ''' <summary>
    ''' Merging is the default choice.
    ''' </summary>
    Friend WithEvents optMergeCavities As New CheckBox With {.Text = "Merge with cavity", .Location = New Point(12, 42), .Checked = True, .AutoSize = True}

    Public Sub New()
        Controls.AddRange(New Control() {New Label With {.Text = "Component ID", .Location = New Point(12, 15), .AutoSize = True},
                                         txtComponentID, optMergeCavities})
        Text = "Insert Orifice Plug"
    End Sub
End Class

''' <summary>Insert Offset Hole: the component ID and whether the hole is dimensioned to its parent.</summary>
Public Class FInsertOffsetHole
    Inherits System.Windows.Forms.Form

    Friend WithEvents txtComponentID As New TextBox With {.Location = New Point(110, 12), .Width = 150}
    ''' <summary>
    ''' Unchecked by default, so the hole is not constrained unless the user asks for it.
    ''' </summary>
    Friend WithEvents chkISConstrained As New CheckBox With {.Text = "Constrained", .Location = New Point(12, 42), .AutoSize = True}

    Public Sub New()
        Controls.AddRange(New Control() {New Label With {.Text = "Component ID", .Location = New Point(12, 15), .AutoSize = True},
                                         txtComponentID, chkISConstrained})
        Text = "Insert Offset Hole"
    End Sub
End Class

''' <summary>Insert Mounting Hole: the component ID and the distance from the edge.</summary>
Public Class frmInsertMountingHole
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Friend, so frmInsetMHnew.cmdOK_Click can fill this box and pass the form on without ever
    ''' showing it.
    ''' </summary>
    Friend WithEvents txtComponentID As New TextBox With {.Location = New Point(110, 12), .Width = 150}
    Friend WithEvents TextDistEdge As New TextBox With {.Location = New Point(110, 42), .Width = 150}

    Public Sub New()
        Controls.AddRange(New Control() {New Label With {.Text = "Component ID", .Location = New Point(12, 15), .AutoSize = True}, txtComponentID,
                                         New Label With {.Text = "Edge distance", .Location = New Point(12, 45), .AutoSize = True}, TextDistEdge})
        Text = "Insert Mounting Hole"
    End Sub
End Class

''' <summary>
''' Insert Mounting Holes: the number of holes, through or not, the distance from the edges, the
''' component ID and the hole cavity, handed on or chosen from the tooling library's bolt holes; OK
''' runs CavityByRevolution.MountingHoles with a mounting-hole form holding them.
''' </summary>
Public Class frmInsetMHnew
    Inherits System.Windows.Forms.Form

    Private Shared myInstance As frmInsetMHnew
    Private Shared resManager As ResManager
    Private swApp As SldWorks
    Private partDoc As ModelDoc2
    Private lengthUnit As swLengthUnit_e

    ''' <summary>
    ''' Starts at four holes.
    ''' </summary>
    Public NumberofMH As Integer = 4
    Public PopulateDataFromLibrary As Boolean
    ''' <summary>
    ''' Set either by the caller before DisplayForm or by picking in lstCavityName; a pick replaces
    ''' a cavity that was handed in. OK inserts nothing while it is Nothing.
    ''' </summary>
    Public oMHoleCavity As VelviNex.Cavity
    Friend WithEvents chkThrough As New CheckBox With {.Text = "Through", .Location = New Point(12, 12), .AutoSize = True}
    Friend WithEvents txtDist As New TextBox With {.Location = New Point(110, 40), .Width = 100}
    Friend WithEvents txtComponentID As New TextBox With {.Location = New Point(110, 68), .Width = 100}
    Friend WithEvents lstLibraryName As New ListBox With {.Location = New Point(12, 96), .Size = New Size(120, 80)}
    Friend WithEvents lstCavityName As New ListBox With {.Location = New Point(140, 96), .Size = New Size(120, 80)}
    Friend WithEvents cmdOK As New Button With {.Text = "OK", .Location = New Point(12, 184)}
    ''' <summary>
    ''' Opened in the Load handler and closed in FormClosed.
    ''' </summary>
    Private oCavityLibrary As IxmeMex.CavityLibrary

    ''' <summary>
    ''' Private, so new forms come only from GetInstance.
    ''' </summary>
    Private Sub New(ByVal value As SldWorks, ByVal oDocument As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e)
        swApp = value
        partDoc = oDocument
        lengthUnit = nLengthUnit
        Controls.AddRange(New Control() {chkThrough, New Label With {.Text = "Edge distance", .Location = New Point(12, 43), .AutoSize = True}, txtDist,
                                         New Label With {.Text = "Component ID", .Location = New Point(12, 71), .AutoSize = True}, txtComponentID, lstLibraryName, lstCavityName, cmdOK})
        Text = "Insert Mounting Holes"
    End Sub

    Public Shared Sub SetResourceManager(ByVal oResManager As ResManager)
        resManager = oResManager
    End Sub

    Public Shared Function GetInstance(ByVal value As SldWorks, ByVal oDocument As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e) As frmInsetMHnew
        ' Unlike most of these forms, a request made while an instance is still open returns
        ' Nothing, and callers must check for it. Otherwise a fresh form is built each time.
        If myInstance IsNot Nothing AndAlso Not myInstance.IsDisposed Then Return Nothing
        myInstance = New frmInsetMHnew(value, oDocument, nLengthUnit)
        Return myInstance
    End Function

    Public Sub DisplayForm()
        ' A cavity handed in before showing supplies the default component ID.
        If oMHoleCavity IsNot Nothing Then txtComponentID.Text = oMHoleCavity.ComponentID
        Show(New SolidWorksWindow(CLng(swApp.Frame.GetHWnd())))
    End Sub

    ''' <summary>The tooling library's bolt-hole cavities (type BH) are offered as the hole cavity.</summary>
    Private Sub frmInsetMHnew_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim strLibraryPath As String = New VESTReadCavityData985.Extensions.classes.LayoutVariables(swApp, partDoc).LibraryPath
        Try
            ' The unit string is "MM" only for a millimetre part. Any other unit, centimetres or
            ' metres included, opens the library as "INCH".
            oCavityLibrary = New IxmeMex.CavityLibrary(strLibraryPath, If(lengthUnit = swLengthUnit_e.swMM, "MM", "INCH"))
            ' Only bolt-hole ("BH") libraries are listed.
            lstLibraryName.Items.AddRange(oCavityLibrary.GetLibraries(False, 0, False, "BH"))
        Catch ex As Exception
            ' When opening fails, oCavityLibrary stays Nothing and the library list stays empty,
            ' so no selection can reach the handlers below.
            MsgBox(resManager.GetString("InvalidLibraryPath") & strLibraryPath & vbNewLine & resManager.GetString("SpecifyTheCorrectLibraryPath"), MsgBoxStyle.Information, "MDTools")
        End Try
    End Sub

    Private Sub lstLibraryName_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstLibraryName.SelectedIndexChanged
        ' Cleared first, so only the newly chosen library's bolt-hole cavities appear.
        lstCavityName.Items.Clear()
        lstCavityName.Items.AddRange(oCavityLibrary.GetCavitiesInALibrary(lstLibraryName.Text, False, 0, False, "BH"))
    End Sub

    Private Sub lstCavityName_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstCavityName.SelectedIndexChanged
        oMHoleCavity = oCavityLibrary.GetSelectedCavity(lstLibraryName.Text, lstCavityName.Text, Nothing)
    End Sub

    Private Sub frmInsetMHnew_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        ' Closes the library connection however the form is closed.
        If oCavityLibrary IsNot Nothing Then oCavityLibrary.CloseConn()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        ' An unshown mounting-hole form carries the component ID and the edge distance into
        ' MountingHoles.
        Dim oHoleForm As New frmInsertMountingHole
        oHoleForm.txtComponentID.Text = txtComponentID.Text
        oHoleForm.TextDistEdge.Text = txtDist.Text
        If oMHoleCavity IsNot Nothing Then
            ' A new CavityByRevolution is made for each click.
            Call New CavityByRevolution(swApp, partDoc, lengthUnit).MountingHoles(oHoleForm, oMHoleCavity)
        End If
        ' Closes whether or not a cavity was inserted.
        Close()
    End Sub
End Class

''' <summary>
''' Align Cavities: the first cavity is handed in (or picked), the second is picked in the part;
''' OK moves the second cavity's centre onto the first's along the chosen model axis, with what Move takes along.
''' </summary>
Public Class frmAllignCavity
    Inherits System.Windows.Forms.Form

    Private Shared myInstance As frmAllignCavity
    Private swApp As SldWorks
    Private partDoc As ModelDoc2
    Private lengthUnit As swLengthUnit_e
    ''' <summary>
    ''' Set by ProcessFirstCavitySelection; AlignSelectedCavity fails while it is Nothing.
    ''' </summary>
    Private oFirstCavity As Feature

    Friend WithEvents txtFirstCavity As TextBox
    Friend WithEvents optX As RadioButton
    Friend WithEvents optY As RadioButton
    Friend WithEvents optZ As RadioButton
    Friend WithEvents cmdOK As Button
    Friend WithEvents cmdCancel As Button

    Private Sub New(ByVal value As SldWorks, ByVal oDocument As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e)
        swApp = value
        partDoc = oDocument
        lengthUnit = nLengthUnit
        txtFirstCavity = New TextBox With {.Name = "txtFirstCavity", .Location = New Point(12, 12), .Width = 170, .ReadOnly = True}
        ' X is preselected as the axis.
        optX = New RadioButton With {.Name = "optX", .Text = "X", .Location = New Point(12, 42), .Checked = True, .AutoSize = True}
        optY = New RadioButton With {.Name = "optY", .Text = "Y", .Location = New Point(62, 42), .AutoSize = True}
        optZ = New RadioButton With {.Name = "optZ", .Text = "Z", .Location = New Point(112, 42), .AutoSize = True}
        cmdOK = New Button With {.Name = "cmdOK", .Text = "OK", .Location = New Point(12, 72)}
        cmdCancel = New Button With {.Name = "cmdCancel", .Text = "Cancel", .Location = New Point(100, 72)}
        Controls.AddRange(New Control() {txtFirstCavity, optX, optY, optZ, cmdOK, cmdCancel})
        Text = "Align Cavities"
        ClientSize = New Size(195, 105)
        FormBorderStyle = FormBorderStyle.FixedDialog
    End Sub

    Public Shared Function GetInstance(ByVal value As SldWorks, ByVal oDocument As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e) As frmAllignCavity
        ' Reused while open, keeping the document it was first built for.
        If myInstance Is Nothing OrElse myInstance.IsDisposed Then myInstance = New frmAllignCavity(value, oDocument, nLengthUnit)
        Return myInstance
    End Function

    Public Sub ShowForm()
        Show(New SolidWorksWindow(CLng(swApp.Frame.GetHWnd())))
    End Sub

    Public Sub ProcessFirstCavitySelection(ByVal oCavity As Feature)
        oFirstCavity = oCavity
        txtFirstCavity.Text = oCavity.Name
        ' Clearing the selection makes the next pick in the part the first selected object, which
        ' AlignSelectedCavity reads as the cavity to move.
        partDoc.ClearSelection2(True)
    End Sub

    ''' <summary>Aligns the selected cavity with the first one; False when either is missing.</summary>
    Public Function AlignSelectedCavity() As Boolean
        ' TryCast gives Nothing when the pick is not a feature, a face for example, and the method
        ' then returns False.
        Dim oSecond As Feature = TryCast(CType(partDoc.SelectionManager, SelectionMgr).GetSelectedObject6(1, -1), Feature)
        If oFirstCavity Is Nothing OrElse oSecond Is Nothing Then Return False
        Dim oFirstData As New CavityData(swApp, oFirstCavity, partDoc, lengthUnit)
        Dim oSecondData As New CavityData(swApp, oSecond, partDoc, lengthUnit)
        Dim oFirstCenter As MathPoint = Nothing, oSecondCenter As MathPoint = Nothing
        ' AndAlso stops at the first failure, so a cavity that cannot be prepared is never asked
        ' for its centre.
        If Not (oFirstData.PrepareCavityForRead() AndAlso oSecondData.PrepareCavityForRead() AndAlso
                oFirstData.CavityCenterModelCord(oFirstCenter) AndAlso oSecondData.CavityCenterModelCord(oSecondCenter)) Then Return False
        Dim arrData() As Double = {0, 0, 0}
        ' Y or Z when checked, otherwise X.
        Dim nAxis As Integer = If(optX.Checked, 0, If(optY.Checked, 1, 2))
        ' Only the chosen axis gets a non-zero offset, the first centre minus the second. For
        ' example, X with centres at x = 0.05 and x = 0.02 gives {0.03, 0, 0}, so the second
        ' cavity lands on x = 0.05 and keeps its y and z.
        arrData(nAxis) = oFirstCenter.ArrayData(nAxis) - oSecondCenter.ArrayData(nAxis)
        Return frmMove.MoveWithAttached(swApp, partDoc, lengthUnit, oSecond, arrData)
    End Function

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        ' Any failure shows this message, including a cavity whose centre could not be read.
        If AlignSelectedCavity() Then Close() Else MsgBox("Select the cavity to align.", MsgBoxStyle.Information, "MDTools")
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        Close()
    End Sub
End Class

''' <summary>
''' Copy Cavity: the cavity to copy is handed in (or picked), then the face and the point where the
''' copy goes are picked in the part; OK makes the copy with CavityByRevolution.CreateCopyofCavity
''' under the component ID typed in txtComponentID. One instance at a time.
''' </summary>
Public Class frmCopyCavity
    Inherits System.Windows.Forms.Form

    Private Shared myInstance As frmCopyCavity
    ''' <summary>
    ''' Protected, so frmCutPaste shares these fields.
    ''' </summary>
    Protected swApp As SldWorks
    Protected partDoc As ModelDoc2
    Protected lengthUnit As swLengthUnit_e
    ''' <summary>True for Cut and Paste: the source cavity is removed once copied.</summary>
    Protected bCutCavity As Boolean

    ''' <summary>
    ''' Kept between shows of the reused instance until a new cavity is handed in.
    ''' </summary>
    Public oCav As Feature
    ''' <summary>
    ''' When True, ShowForm places the form at XLoc, YLoc in screen coordinates.
    ''' </summary>
    Public ShowAtMouseLocation As Boolean
    Public XLoc As Integer
    Public YLoc As Integer

    Friend WithEvents lblCavity As Label
    Friend WithEvents txtCavity As TextBox
    Friend WithEvents lblComponentID As Label
    Friend WithEvents txtComponentID As TextBox
    Friend WithEvents cmdOK As Button
    Friend WithEvents cmdCancel As Button

    ''' <summary>
    ''' Protected, so only GetInstance and frmCutPaste can build one.
    ''' </summary>
    Protected Sub New(ByVal value As SldWorks, ByVal oDocument As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e)
        swApp = value
        partDoc = oDocument
        lengthUnit = nLengthUnit
        lblCavity = New Label With {.Name = "lblCavity", .Text = "Cavity", .Location = New Point(12, 15), .AutoSize = True}
        txtCavity = New TextBox With {.Name = "txtCavity", .Location = New Point(110, 12), .Width = 160, .ReadOnly = True}
        lblComponentID = New Label With {.Name = "lblComponentID", .Text = "Component ID", .Location = New Point(12, 45), .AutoSize = True}
        txtComponentID = New TextBox With {.Name = "txtComponentID", .Location = New Point(110, 42), .Width = 160}
        cmdOK = New Button With {.Name = "cmdOK", .Text = "OK", .Location = New Point(110, 75)}
        cmdCancel = New Button With {.Name = "cmdCancel", .Text = "Cancel", .Location = New Point(195, 75), .DialogResult = DialogResult.Cancel}
        Controls.AddRange(New Control() {lblCavity, txtCavity, lblComponentID, txtComponentID, cmdOK, cmdCancel})
        Text = "Copy Cavity"
        ClientSize = New Size(285, 110)
        FormBorderStyle = FormBorderStyle.FixedDialog
        AcceptButton = cmdOK
        CancelButton = cmdCancel
    End Sub

    Public Shared Function GetInstance(ByVal value As SldWorks, ByVal oDocument As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e) As frmCopyCavity
        ' frmCopyCavity and frmCutPaste keep separate myInstance fields, so a copy dialog and a
        ' cut dialog can be open at the same time.
        If myInstance Is Nothing OrElse myInstance.IsDisposed Then myInstance = New frmCopyCavity(value, oDocument, nLengthUnit)
        Return myInstance
    End Function

    ''' <summary>Shown modeless over SolidWorks, at the mouse position when asked.</summary>
    Public Sub ShowForm()
        If ShowAtMouseLocation Then
            ' Manual start position is needed, or Show ignores Location.
            StartPosition = FormStartPosition.Manual
            Location = New Point(XLoc, YLoc)
        End If
        Show(New SolidWorksWindow(CLng(swApp.Frame.GetHWnd())))
    End Sub

    ''' <summary>Takes the cavity to copy: the one given, else the first selected feature.</summary>
    Public Sub ProcessSelectedCavity(Optional ByVal SelectedCav As Feature = Nothing)
        ' A given cavity replaces the stored one. Without one, the stored cavity is kept, and only
        ' when there is none is the first selected object read.
        If SelectedCav IsNot Nothing Then oCav = SelectedCav
        If oCav Is Nothing Then oCav = TryCast(CType(partDoc.SelectionManager, SelectionMgr).GetSelectedObject6(1, -1), Feature)
        If oCav IsNot Nothing Then txtCavity.Text = oCav.Name
    End Sub

    ''' <summary>
    ''' Copies oCav to the face selected in the part at the selection point. Returns False when no
    ''' cavity, face or point is there.
    ''' </summary>
    Public Function PlaceCavity() As Boolean
        Dim oSelMgr As SelectionMgr = partDoc.SelectionManager
        Dim oFace As Face2 = Nothing
        Dim oPoint As MathPoint = Nothing
        ' Every selected face is checked and the last one wins, together with its own selection
        ' point.
        For i As Integer = 1 To oSelMgr.GetSelectedObjectCount2(-1)
            If TypeOf oSelMgr.GetSelectedObject6(i, -1) Is Face2 Then
                oFace = oSelMgr.GetSelectedObject6(i, -1)
                oPoint = oSelMgr.GetSelectionPoint2(i, -1)
            End If
        Next
        ' All three are needed; otherwise nothing is copied and False asks the user to select
        ' again.
        If oCav Is Nothing OrElse oFace Is Nothing OrElse oPoint Is Nothing Then Return False
        Dim oCavity As New CavityByRevolution(swApp, partDoc, lengthUnit)
        ' CreateCopyofCavity's own messages tell a failure.
        oCavity.CreateCopyofCavity(oFace, oPoint, oCav, Trim(txtComponentID.Text), bCutCavity)
        ' True even when the copy itself failed, so the form closes after CreateCopyofCavity's own
        ' messages.
        Return True
    End Function

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        If PlaceCavity() Then
            Close()
        Else
            MsgBox("Select the cavity, then the face and point where it goes.", MsgBoxStyle.Information, "MDTools")
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        Close()
    End Sub
End Class

''' <summary>Cut and Paste: the copy dialog, moving the cavity (the source is removed).</summary>
Public Class frmCutPaste
    Inherits frmCopyCavity

    ''' <summary>
    ''' Separate from the base class's instance, so GetInstance on each class returns its own form.
    ''' </summary>
    Private Shared myInstance As frmCutPaste

    Private Sub New(ByVal value As SldWorks, ByVal oDocument As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e)
        MyBase.New(value, oDocument, nLengthUnit)
        ' Set after the base constructor, so only this dialog removes the source cavity.
        bCutCavity = True
        Text = "Cut and Paste Cavity"
    End Sub

    ''' <summary>
    ''' Shadows hides the base GetInstance. A call through the frmCopyCavity type still returns the
    ''' copy dialog.
    ''' </summary>
    Public Shared Shadows Function GetInstance(ByVal value As SldWorks, ByVal oDocument As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e) As frmCutPaste
        If myInstance Is Nothing OrElse myInstance.IsDisposed Then myInstance = New frmCutPaste(value, oDocument, nLengthUnit)
        Return myInstance
    End Function
End Class

''' <summary>
''' Move Cavity: moves the cavity (a cavity feature, or the cavity a picked face belongs to) by the
''' distances typed along the model's X, Y and Z axes, in the part's length unit; its centre point
''' moves and the part is rebuilt.
''' </summary>
Public Class frmMove
    Inherits System.Windows.Forms.Form

    Private swApp As SldWorks
    Private partDoc As ModelDoc2
    Private lengthUnit As swLengthUnit_e
    ''' <summary>
    ''' The feature that moves. For a face it is the face's owning feature.
    ''' </summary>
    Private oCavityFeature As Feature

    Friend WithEvents txtX As TextBox
    Friend WithEvents txtY As TextBox
    Friend WithEvents txtZ As TextBox
    Friend WithEvents cmdOK As Button
    Friend WithEvents cmdCancel As Button

    ''' <summary>
    ''' Public and without GetInstance, so each caller builds its own form for one cavity.
    ''' </summary>
    Public Sub New(ByVal value As SldWorks, ByVal oDocument As ModelDoc2, ByVal oCavityOrFace As Object, ByVal nLengthUnit As swLengthUnit_e)
        swApp = value
        partDoc = oDocument
        lengthUnit = nLengthUnit
        If TypeOf oCavityOrFace Is Face2 Then
            oCavityFeature = CType(oCavityOrFace, Face2).GetFeature()
        Else
            oCavityFeature = oCavityOrFace
        End If
        ' All offsets start at 0.
        txtX = New TextBox With {.Name = "txtX", .Location = New Point(40, 12), .Width = 90, .Text = "0"}
        txtY = New TextBox With {.Name = "txtY", .Location = New Point(40, 40), .Width = 90, .Text = "0"}
        txtZ = New TextBox With {.Name = "txtZ", .Location = New Point(40, 68), .Width = 90, .Text = "0"}
        cmdOK = New Button With {.Name = "cmdOK", .Text = "OK", .Location = New Point(150, 12)}
        cmdCancel = New Button With {.Name = "cmdCancel", .Text = "Cancel", .Location = New Point(150, 42)}
        Controls.AddRange(New Control() {New Label With {.Text = "dX", .Location = New Point(12, 15), .AutoSize = True}, txtX,
                                         New Label With {.Text = "dY", .Location = New Point(12, 43), .AutoSize = True}, txtY,
                                         New Label With {.Text = "dZ", .Location = New Point(12, 71), .AutoSize = True}, txtZ, cmdOK, cmdCancel})
        Text = "Move Cavity"
        ClientSize = New Size(240, 100)
        FormBorderStyle = FormBorderStyle.FixedDialog
        AcceptButton = cmdOK
    End Sub

    Public Sub ShowForm()
        Visible = False
        Show(New SolidWorksWindow(CLng(swApp.Frame.GetHWnd())))
    End Sub

    ''' <summary>Moves the cavity by the typed distances; False when it has no centre or a value is no number.</summary>
    Public Function MoveByOffsets() As Boolean
        ' All three values are checked before any conversion, so CDbl never sees text that is not
        ' a number.
        If Not (IsNumeric(txtX.Text) AndAlso IsNumeric(txtY.Text) AndAlso IsNumeric(txtZ.Text)) Then Return False
        Dim oUtil As New Utility
        ' Typed values are in the part's unit and are converted to internal units. For example, 5
        ' in a millimetre part becomes 0.005 (metres).
        Return MoveWithAttached(swApp, partDoc, lengthUnit, oCavityFeature, {oUtil.ChangeValueInInternalUnit(CDbl(txtX.Text), lengthUnit),
                                oUtil.ChangeValueInInternalUnit(CDbl(txtY.Text), lengthUnit), oUtil.ChangeValueInInternalUnit(CDbl(txtZ.Text), lengthUnit)})
    End Function

    ''' <summary>Moves the cavity by the offset (metres), a footprint's cavity with its whole footprint (as 049 moves a footprint's
    ''' cavity through the footprint), each with its O-ring grooves and undercuts (their Free1 its ID; 049 ties an undercut's sketch to its
    ''' cavity's centre), for Move and Align Cavities; False when it has no centre.</summary>
    Friend Shared Function MoveWithAttached(ByVal swApp As SldWorks, ByVal partDoc As ModelDoc2, ByVal lengthUnit As swLengthUnit_e, ByVal oCavityFeature As Feature, ByVal arrData() As Double) As Boolean
        ' Shared so Align Cavities can reuse it. It fails only when the given cavity cannot be
        ' prepared or has no centre.
        Dim oData As New CavityData(swApp, oCavityFeature, partDoc, lengthUnit)
        Dim oCenter As MathPoint = Nothing
        If Not oData.PrepareCavityForRead() OrElse Not oData.CavityCenterModelCord(oCenter) Then Return False
        Dim oMathUtil As MathUtility = swApp.GetMathUtility()
        ' Each returned feature is moved by the same vector from its own centre, so the members
        ' keep their positions relative to one another.
        For Each oMember As Feature In oData.GetCavitiesWithAttached(True, True)
            Dim oMemberData As New CavityData(swApp, oMember, partDoc, lengthUnit)
            ' oCenter is read again for each member and becomes that member's target: its centre
            ' plus arrData. A member with no readable centre is skipped without a message, and the
            ' result stays True.
            If oMemberData.CavityCenterModelCord(oCenter) Then oMemberData.MoveCavity(oCenter.AddVector(oMathUtil.CreateVector(arrData)), False)
        Next
        ' Updated once, after all members have moved.
        oData.Update(True)
        Return True
    End Function

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        ' A failed move shows this message too, even when the numbers were valid.
        If MoveByOffsets() Then Close() Else MsgBox("Enter the distances as numbers.", MsgBoxStyle.Information, "MDTools")
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        Close()
    End Sub
End Class

''' <summary>
''' Insert Orifice (from the schematic): the orifice cavity handed in goes onto the cavity picked in
''' the part, merged with it or as its own cavity (optMergeCavities), under the component ID typed;
''' OK runs CavityByRevolution.InsertOrificePlugOnCavityHI. One instance at a time.
''' </summary>
Public Class frmSelectOrificeCavity
    Inherits System.Windows.Forms.Form

    Private Shared myInstance As frmSelectOrificeCavity
    Private swApp As SldWorks
    Private partDoc As ModelDoc2
    Private lengthUnit As swLengthUnit_e
    ''' <summary>
    ''' Both are set by PopulateOrificeValue and passed to InsertOrificePlugOnCavityHI on OK.
    ''' </summary>
    Private oOrificeCavity As VelviNex.Cavity
    Private oEmbossText As VelviNex.EmbossText

    ''' <summary>
    ''' Holds the orifice's own ID until OK replaces it with the trimmed text. The form passes
    ''' itself to InsertOrificePlugOnCavityHI, which can read it there.
    ''' </summary>
    Public ComponentID As String = ""
    Friend WithEvents txtComponentID As TextBox
    Friend WithEvents optMergeCavities As CheckBox
    Friend WithEvents optSeparateCavity As RadioButton
    Friend WithEvents cmdOK As Button
    Friend WithEvents cmdCancel As Button

    Private Sub New(ByVal value As SldWorks, ByVal oDocument As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e)
        swApp = value
        partDoc = oDocument
        lengthUnit = nLengthUnit
        txtComponentID = New TextBox With {.Name = "txtComponentID", .Location = New Point(110, 12), .Width = 150}
        optMergeCavities = New CheckBox With {.Name = "optMergeCavities", .Text = "Merge with cavity", .Location = New Point(12, 42), .Checked = True, .AutoSize = True}
        ' A radio button next to a check box: checking it does not clear optMergeCavities.
        optSeparateCavity = New RadioButton With {.Name = "optSeparateCavity", .Text = "Separate cavity", .Location = New Point(140, 42), .AutoSize = True}
        cmdOK = New Button With {.Name = "cmdOK", .Text = "OK", .Location = New Point(110, 72)}
        cmdCancel = New Button With {.Name = "cmdCancel", .Text = "Cancel", .Location = New Point(190, 72)}
        Controls.AddRange(New Control() {New Label With {.Text = "Component ID", .Location = New Point(12, 15), .AutoSize = True},
                                         txtComponentID, optMergeCavities, optSeparateCavity, cmdOK, cmdCancel})
        Text = "Insert Orifice"
        ClientSize = New Size(275, 105)
        FormBorderStyle = FormBorderStyle.FixedDialog
    End Sub

    Public Shared Function GetInstance(ByVal value As SldWorks, ByVal oDocument As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e) As frmSelectOrificeCavity
        ' Returns Nothing while an earlier instance is open; callers must check for it.
        If myInstance IsNot Nothing AndAlso Not myInstance.IsDisposed Then Return Nothing
        myInstance = New frmSelectOrificeCavity(value, oDocument, nLengthUnit)
        Return myInstance
    End Function

    ''' <summary>Takes the orifice cavity (the first of oCavity) and its engraving; success tells whether it could be taken.</summary>
    Public Sub PopulateOrificeValue(ByVal strCavNames As String, ByVal strLibName As String, ByVal oCavity() As VelviNex.Cavity,
                                    ByRef success As Boolean, ByVal UseLibraryData As Boolean, ByVal AttachedStampingText As VelviNex.EmbossText)
        ' Nothing or an empty array gives False and leaves the earlier cavity and engraving in
        ' place.
        success = oCavity IsNot Nothing AndAlso oCavity.Length > 0
        If Not success Then Exit Sub
        ' Only the first cavity of the array is used.
        oOrificeCavity = oCavity(0)
        oEmbossText = AttachedStampingText
        ComponentID = oOrificeCavity.ComponentID
        txtComponentID.Text = ComponentID
    End Sub

    Public Sub ShowForm()
        Show(New SolidWorksWindow(CLng(swApp.Frame.GetHWnd())))
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        ComponentID = Trim(txtComponentID.Text)
        Dim oCavity As New CavityByRevolution(swApp, partDoc, lengthUnit)
        ' The form stays open when the insert returns False, so the user can pick again and retry.
        If oCavity.InsertOrificePlugOnCavityHI(Me, oOrificeCavity, 0, 0, oEmbossText) Then Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        Close()
    End Sub
End Class

''' <summary>
''' Show/Hide Cavity ID: Show puts a note with each cavity's component ID at the cavity's centre,
''' Hide removes those notes. The notes are named "CavityID_" and the cavity feature's name.
''' </summary>
Public Class frmShowID
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Any top-level feature whose name starts with this text, compared case-sensitively, is
    ''' treated as one of these notes.
    ''' </summary>
    Private Const NotePrefix As String = "CavityID_"
    Private Shared myInstance As frmShowID
    Private Shared resManager As ResManager
    Private swApp As SldWorks
    Private partDoc As ModelDoc2
    Private lengthUnit As swLengthUnit_e

    Friend WithEvents optShow As RadioButton
    Friend WithEvents optHide As RadioButton
    Friend WithEvents cmdOK As Button
    Friend WithEvents cmdCancel As Button

    Private Sub New(ByVal value As SldWorks, ByVal oDocument As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e)
        swApp = value
        partDoc = oDocument
        lengthUnit = nLengthUnit
        optShow = New RadioButton With {.Name = "optShow", .Text = "Show", .Location = New Point(12, 12), .Checked = True, .AutoSize = True}
        optHide = New RadioButton With {.Name = "optHide", .Text = "Hide", .Location = New Point(12, 38), .AutoSize = True}
        cmdOK = New Button With {.Name = "cmdOK", .Text = "OK", .Location = New Point(110, 10)}
        cmdCancel = New Button With {.Name = "cmdCancel", .Text = "Cancel", .Location = New Point(110, 40)}
        Controls.AddRange(New Control() {optShow, optHide, cmdOK, cmdCancel})
        Text = "Show/Hide Cavity ID"
        ClientSize = New Size(200, 75)
        FormBorderStyle = FormBorderStyle.FixedDialog
        AcceptButton = cmdOK
    End Sub

    Public Shared Sub SetResourceManager(ByVal oResManager As ResManager)
        resManager = oResManager
    End Sub

    Public Shared Function GetInstance(ByVal value As SldWorks, ByVal oDocument As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e) As frmShowID
        If myInstance Is Nothing OrElse myInstance.IsDisposed Then myInstance = New frmShowID(value, oDocument, nLengthUnit)
        Return myInstance
    End Function

    Public Sub ShowForm()
        Show(New SolidWorksWindow(CLng(swApp.Frame.GetHWnd())))
    End Sub

    ''' <summary>Shows or hides the IDs; returns the number of notes made or removed.</summary>
    Public Function ShowHideIDs(ByVal bShow As Boolean) As Integer
        ' Old notes are always removed first, so Show replaces the notes instead of adding a
        ' second set. Hide returns the number deleted, and Show returns the number created.
        Dim nCount As Integer = 0
        Dim oFeature As Feature = partDoc.FirstFeature()
        Dim colNotes As New List(Of Feature)
        ' Notes are gathered before any is deleted, so the walk never continues from a deleted
        ' feature.
        Do While oFeature IsNot Nothing
            If oFeature.Name.StartsWith(NotePrefix) Then colNotes.Add(oFeature)
            oFeature = oFeature.GetNextFeature()
        Loop
        For Each oNote As Feature In colNotes
            ' Select2 with False replaces the selection, so EditDelete removes this note only.
            oNote.Select2(False, 0)
            partDoc.EditDelete()
            nCount += 1
        Next
        If Not bShow Then Return nCount
        ' The deletions are not counted in Show's result.
        nCount = 0
        Dim oLayout As New LayoutVariables(swApp, partDoc)
        For Each oData As CavityData In oLayout.GetAllCavityDataCollection(swApp, partDoc, lengthUnit)
            Dim oCenter As MathPoint = Nothing
            ' A cavity with no readable centre gets no note.
            If oData.CavityCenterModelCord(oCenter) Then
                Dim oNote As Note = partDoc.InsertNote(oData.ComponentID)
                ' The name carries the prefix, so the next call finds and removes this note.
                oNote.SetName(NotePrefix & oData.swFeature.Name)
                ' Placed at the cavity centre in model coordinates.
                oNote.GetAnnotation().SetPosition(oCenter.ArrayData(0), oCenter.ArrayData(1), oCenter.ArrayData(2))
                nCount += 1
            End If
        Next
        partDoc.GraphicsRedraw2()
        Return nCount
    End Function

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        ShowHideIDs(optShow.Checked)
        Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        Close()
    End Sub
End Class

''' <summary>
''' Specify Location: after a cavity is chosen in the insert dialog, the face and the point where it
''' goes are picked in the part. OK hands them to mdlInsertCavity (oFaceToInsert, oPointToInsert)
''' and lets the insert dialog place the cavity (InsertSelectedCavity).
''' </summary>
Public Class frmSpecifyLocation
    Inherits System.Windows.Forms.Form

    ''' <summary>A child cavity's original X and Y dimensions in a mirrored footprint.</summary>
    Public Class CavityLocation
        Public Xdim As String
        Public Ydim As String
    End Class

    ''' <summary>What the mirror-copy dialog decided for a mirrored footprint; a value, so an insert that is not mirrored reads it empty.</summary>
    Public Structure MirrorFootprintInfo
        ''' <summary>
        ''' The structure holds the choices of the mirror-copy dialog.
        ''' </summary>
        Public oCounterBoreColl As CCavityStructs
        Public IsThroughCntboreChecked As Boolean
        Public IsDrillFromBothEnds As Boolean
        Public DgvOringRowCollection As IEnumerable(Of DataGridViewRow)
        Public ChildCavityLocationMap As Dictionary(Of String, CavityLocation)
        Public AssemblyEnvelopeDimensions As String
        Public ThroughBoltHoleColl As List(Of CCavityStructure)
    End Structure

    ''' <summary>
    ''' Cleared in FormClosed, so the next GetInstance builds a new form with the new cavity and
    ''' parent form.
    ''' </summary>
    Private Shared myInstance As frmSpecifyLocation
    Private Shared resManager As ResManager
    Private swApp As SldWorks
    Private partDoc As ModelDoc2
    Private lengthUnit As swLengthUnit_e
    Private oCavityStruct As CCavityStructure
    Private oCavityStructs As CCavityStructs
    Private oInsertForm As frmInsertCavity
    ''' <summary>
    ''' Set by SelectFace. "InsertfromSchematic" makes OK pass True to InsertSelectedCavity.
    ''' </summary>
    Private strCommand As String = ""

    Public cavity As VelviNex.Cavity
    Public MirrorFootprintCall As Boolean
    ''' <summary>
    ''' A structure value, so a new form starts with every field Nothing or False until a mirrored
    ''' insert fills it.
    ''' </summary>
    Public oMirrorFootprintInfo As MirrorFootprintInfo

    Friend WithEvents lblPrompt As Label
    Friend WithEvents cmdOK As Button
    Friend WithEvents cmdCancel As Button

    Public Sub New(ByVal value As SldWorks, ByVal oDocument As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e,
                   ByVal oStruct As CCavityStructure, ByVal oStructs As CCavityStructs,
                   ByVal oParentFeature As Feature, ByVal oParentCavity As Object, ByVal oParentForm As frmInsertCavity)
        swApp = value
        partDoc = oDocument
        lengthUnit = nLengthUnit
        oCavityStruct = oStruct
        oCavityStructs = oStructs
        oInsertForm = oParentForm
        lblPrompt = New Label With {.Name = "lblPrompt", .Text = "Select the face and the point for the cavity.", .Location = New Point(12, 12), .AutoSize = True}
        cmdOK = New Button With {.Name = "cmdOK", .Text = "OK", .Location = New Point(12, 40)}
        cmdCancel = New Button With {.Name = "cmdCancel", .Text = "Cancel", .Location = New Point(100, 40)}
        Controls.AddRange(New Control() {lblPrompt, cmdOK, cmdCancel})
        Text = "Specify Location"
        ClientSize = New Size(280, 75)
        FormBorderStyle = FormBorderStyle.FixedDialog
    End Sub

    Public Shared Sub SetResourceManager(ByVal oResManager As ResManager)
        resManager = oResManager
    End Sub

    Public Shared Function GetInstance(ByVal value As SldWorks, ByVal oDocument As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e,
                                       ByVal oStruct As CCavityStructure, ByVal oStructs As CCavityStructs,
                                       ByVal oParentFeature As Feature, ByVal oParentCavity As Object, ByVal oParentForm As frmInsertCavity) As frmSpecifyLocation
        ' While the form is open the existing one is returned, and the new cavity and parent form
        ' arguments are ignored.
        If myInstance Is Nothing OrElse myInstance.IsDisposed Then
            myInstance = New frmSpecifyLocation(value, oDocument, nLengthUnit, oStruct, oStructs, oParentFeature, oParentCavity, oParentForm)
        End If
        Return myInstance
    End Function

    Public Sub showForm(ByVal oOwner As IWin32Window)
        ' The given owner is used when there is one; otherwise the SolidWorks main window owns the
        ' form.
        Show(If(oOwner, New SolidWorksWindow(CLng(swApp.Frame.GetHWnd()))))
    End Sub

    ''' <summary>Starts picking: only faces can be selected until the form closes.</summary>
    Public Sub SelectFace(ByVal strCommandName As String)
        strCommand = strCommandName
        ' The selection is emptied, so the first face picked afterwards is the one TakeLocation
        ' finds.
        partDoc.ClearSelection2(True)
        swApp.SetSelectionFilter(swSelectType_e.swSelFACES, True)
        ' The face-only filter stays on until FormClosed turns it off.
        swApp.SetApplySelectionFilter(True)
    End Sub

    ''' <summary>Takes the picked face and point; False when either is missing.</summary>
    Public Function TakeLocation() As Boolean
        ' The first selected face wins, unlike frmCopyCavity.PlaceCavity, which takes the last.
        Dim oSelMgr As SelectionMgr = partDoc.SelectionManager
        For i As Integer = 1 To oSelMgr.GetSelectedObjectCount2(-1)
            If TypeOf oSelMgr.GetSelectedObject6(i, -1) Is Face2 Then
                ' The shared insert fields are written before the point is checked, so a face with
                ' no point still replaces oFaceToInsert.
                mdlInsertCavity.oFaceToInsert = oSelMgr.GetSelectedObject6(i, -1)
                mdlInsertCavity.oPointToInsert = oSelMgr.GetSelectionPoint2(i, -1)
                Return mdlInsertCavity.oPointToInsert IsNot Nothing
            End If
        Next
        Return False
    End Function

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        If Not TakeLocation() Then
            ' The message comes from resManager, so SetResourceManager must have been called
            ' before the user presses OK with no face picked.
            MsgBox(resManager.GetString("NoPointSelected"), MsgBoxStyle.Information, "MDTools")
            Exit Sub
        End If
        ' Closing first runs FormClosed, which turns off the face filter and releases the instance
        ' before the insert dialog places the cavity.
        Close()
        ' True only when picking was started as "InsertfromSchematic".
        If oInsertForm IsNot Nothing Then oInsertForm.InsertSelectedCavity(strCommand = "InsertfromSchematic")
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        Close()
    End Sub

    ''' <summary>
    ''' Runs for OK, Cancel and the window's close box alike.
    ''' </summary>
    Private Sub frmSpecifyLocation_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        swApp.SetApplySelectionFilter(False)
        myInstance = Nothing
    End Sub
End Class
