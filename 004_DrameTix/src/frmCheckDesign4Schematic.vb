Partial Public Class frmCheckDesign4Schematic

    ''' <summary>
    ''' Builds a read-only report of the manifold model passed to the constructor: components with
    ''' their ports, the external ports, and the net list. Each section appears both as rows in a
    ''' grid user control and as tab-aligned plain text. On Load, CreateReport puts the header into
    ''' the off-screen DummyRTBox and calls ComponentReportInGrid to fill the grids and TextReport.
    ''' It then appends that text to DummyRTBox and bolds the heading lines whose indexes were
    ''' collected in collBoldLineNo. btnView saves DummyRTBox as rich text in the temp folder and
    ''' opens it in WordPad. SetResourceManager must run before the constructor, because every
    ''' caption and heading is looked up through the shared resManager.
    ''' </summary>
    Dim isInitialised As Boolean = False
    Dim strUnit As String
    ''' <summary>
    ''' Shared across all instances; both FormClosed handlers dispose it and set it back to Nothing.
    ''' </summary>
    Private Shared myInstance As frmCheckDesign4Schematic
    Dim FAccessCode As String
    ''' <summary>
    ''' Holds the full report (header plus sections) that btnView writes to disk. CreateReport and
    ''' CreateSchematicReport dispose it and create a new one, so each run starts with no leftover
    ''' text or bold formatting.
    ''' </summary>
    Friend DummyRTBox As RichTextBox
    ''' <summary>
    ''' Keyed by component ID and holding mCavityFP items. ExtraCavitiesList and NetMismatchList
    ''' look entries up with Contains and Item by that key, and CreateSchematicReport resets this
    ''' collection and DesignCavityColl to empty.
    ''' </summary>
    Dim SchematicCavityColl As Collection
    Dim DesignCavityColl As Collection
    ''' <summary>
    ''' Set by the constructor and read by ComponentReportInGrid, which walks its cavities by a
    ''' 1-based index from 1 to NumberOfCavities.
    ''' </summary>
    Dim objManifoldHI As PrideLia.Manifold

    ''' <summary>
    ''' These lists give the iteration order for the comparison reports. The keyed collections give
    ''' the lookup.
    ''' </summary>
    Dim DesignCavityCompIDList As List(Of String)
    Dim SchematicCavityCompIDList As List(Of String)

    Dim SchematicMHColl As Collection
    Dim DesignMHColl As Collection
    Dim CheckConstructionPortinSchematic As Boolean
    Dim CheckFlowinSchematic As Boolean
    Dim CheckPreferredfaceInSchematic As Boolean
    Dim CheckPortTypeInSchematic As Boolean

    ''' <summary>
    ''' Separator line written under every title and column heading in the text report.
    ''' </summary>
    Public LongLineString As String = "------------------------------------------------------------------------------------------------------------------------------------------------------"

    ''' <summary>
    ''' Caption of the error box shown by btnView_Click. The constructor sets it from resManager.
    ''' </summary>
    Dim DIALOGBOXCAPTION As String
    ''' <summary>
    ''' Enumerated by ComponentReportInGrid to produce one grid row and one text row per net.
    ''' </summary>
    Dim Netlist As HyDrawCAD_NetList.NetLists
    ''' <summary>
    ''' Items expose AttachedCavityID and Text and are read late-bound by GetStampingText. The items
    ''' are 1-based, like every VB Collection.
    ''' </summary>
    Dim EmbossTextCollHI As Collection
    ''' <summary>
    ''' Shared, so a single SetResourceManager call localizes every instance. Almost every method
    ''' here dereferences it, so it must be set before the form is built.
    ''' </summary>
    Private Shared resManager As VestLocalization.ResManager
    ''' <summary>
    ''' Line indexes to bold in TextReport and DummyRTBox. CreateReport recreates it and passes it
    ''' ByRef into the section builders, which add to it.
    ''' </summary>
    Dim collBoldLineNo As Collection
    Dim CheckMH As Boolean = False

    ''' <summary>
    ''' Gates the bolding loop in CreateReport. Load clears it, CreateReport sets it to True before
    ''' building, and the comparison lists also set it when they write a mismatch.
    ''' </summary>
    Dim IssuesFound As Boolean = False

    Public Function SchematicCheckReportHeader() As String
        Dim oDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim strHeader As String = String.Empty
        strHeader = strHeader & resManager.GetString("ExportToMdtoolsReport") & vbCrLf
        strHeader = strHeader & vbCrLf
        strHeader = strHeader & LongLineString & vbCrLf
        strHeader = strHeader & resManager.GetString("DrawingName") & ": " & oDoc.Name & vbCrLf
        strHeader = strHeader & resManager.GetString("DateTime") & ": " & CStr(Today) & " " & CStr(TimeOfDay) & vbCrLf
        strHeader = strHeader & resManager.GetString("Revision") & ": " & vbCrLf
        strHeader = strHeader & LongLineString & vbCrLf & vbCrLf
        Return strHeader
    End Function

    ''' <summary>
    ''' Rebuilds the whole report. It resets DummyRTBox, writes the header, and lets
    ''' ComponentReportInGrid fill the three grid controls and append the section text to
    ''' TextReport. That text is then copied into DummyRTBox and the recorded heading lines are
    ''' bolded in both boxes.
    ''' </summary>
    Private Sub CreateReport()
        If DummyRTBox IsNot Nothing Then
            DummyRTBox.Dispose()
            DummyRTBox = Nothing
        End If
        ' WordWrap off keeps each report row on one line, so the line indexes used by BoldLine
        ' stay the same as the logical lines.
        DummyRTBox = New RichTextBox
        DummyRTBox.WordWrap = False

        ' Cleared because ComponentReportInGrid appends to TextReport rather than replacing its
        ' text. With an empty box, the first bold index it records is 0.
        TextReport.Text = String.Empty
        TextReport.Font = New Font(TextReport.Font, FontStyle.Regular)
        ' The dummy box copies TextReport's font and layout properties, so BoldLine derives the
        ' bold font from the same base font in both boxes.
        DummyRTBox.Font = TextReport.Font
        DummyRTBox.BulletIndent = TextReport.BulletIndent
        DummyRTBox.Width = TextReport.Width
        DummyRTBox.Height = TextReport.Height
        DummyRTBox.BorderStyle = TextReport.BorderStyle
        collBoldLineNo = New Collection
        DummyRTBox.Text = SchematicCheckReportHeader()
        LabelStatus1.Text = "Creating Report..."
        LabelStatus1.Visible = True
        ProgressBar1.Value = 0
        ProgressBar1.Visible = True

        ' Forced to True here, so the bolding loop below runs on every report no matter what the
        ' sections found.
        IssuesFound = True
        ComponentReportInGrid(ComponentUC, TextReport, collBoldLineNo)
        ' Only the plain Text is appended, so any formatting in TextReport is not carried over.
        ' The bolding below is applied to both boxes separately for that reason.
        Dim headerLineCount As Integer = DummyRTBox.Lines.Length - 1
        DummyRTBox.Text = DummyRTBox.Text & TextReport.Text

        'Print Heading
        BoldLine(DummyRTBox, 0)

        If IssuesFound Then
            'Print Heading
            For Each i As Integer In collBoldLineNo
                ' In DummyRTBox the recorded indexes are shifted past the header lines.
                BoldLine(TextReport, i)
                BoldLine(DummyRTBox, i + headerLineCount)
            Next
        End If

        ProgressBar1.Value = 100

        LabelStatus1.Text = "Completed"
        TextReport.SelectionStart = 0
    End Sub
    ''' <summary>
    ''' Bolds one whole line. It finds the line's first character with GetFirstCharIndexFromLine,
    ''' selects Lines(lineNo).Length characters, and sets a bold font built from the box's base
    ''' Font. A line index outside the box makes Lines(lineNo) throw, and the empty Catch then
    ''' leaves the box unchanged.
    ''' </summary>
    Public Sub BoldLine(ByVal oTextBox As RichTextBox, ByVal lineNo As Integer)
        'Make the specified line bold.

        Dim index As Integer
        Try

            'Select the line to be modified
            oTextBox.DeselectAll()
            index = oTextBox.GetFirstCharIndexFromLine(lineNo)
            oTextBox.Select(index, oTextBox.Lines(lineNo).Length)

            'Make the selected text bold
            oTextBox.SelectionFont = New Font(oTextBox.Font, FontStyle.Bold)

            ' Clears the selection so the box is not left showing a highlighted line.
            oTextBox.DeselectAll()
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Resets the comparison collections and ID lists to empty and replaces objManifoldHI with a
    ''' new empty Manifold. It then recreates DummyRTBox holding only the "Conformance to Schematic"
    ''' heading and returns at the Exit Sub.
    ''' </summary>
    Public Sub CreateSchematicReport(ByRef oBoldLineColl As Collection, ByVal Manifoldxml As String)
        SchematicCavityColl = New Collection
        DesignCavityColl = New Collection

        DesignCavityCompIDList = New List(Of String)
        SchematicCavityCompIDList = New List(Of String)

        SchematicMHColl = New Collection
        DesignMHColl = New Collection

        objManifoldHI = New PrideLia.Manifold

        If DummyRTBox IsNot Nothing Then
            DummyRTBox.Dispose()
            DummyRTBox = Nothing
        End If
        DummyRTBox = New RichTextBox
        DummyRTBox.WordWrap = False

        DummyRTBox.Text = vbCrLf & "Conformance to Schematic " & vbCrLf
        Exit Sub

    End Sub
    ''' <summary>
    ''' Joins the FileName of every linked CAD document with commas, for example "a.dwg" and
    ''' "b.step" give "a.dwg,b.step". It returns an empty string when LinkedCADFiles is Nothing or
    ''' empty.
    ''' </summary>
    Private Function ReadCADFiles(ByVal oCavity As PrideLia.Cavity) As String
        Dim CADFilesString As String = ""
        If oCavity.ComponentProperties.LinkedCADFiles IsNot Nothing Then
            For Each Document As PrideLia.Cavity.Documents In oCavity.ComponentProperties.LinkedCADFiles
                If CADFilesString = "" Then
                    CADFilesString = Document.FileName
                Else
                    CADFilesString = CADFilesString & "," & Document.FileName
                End If
            Next
        End If
        Return CADFilesString
    End Function
    ''' <summary>
    ''' Fills the three grid controls and builds the matching text. The first pass over the cavities
    ''' writes component rows and external-port grid rows. The second pass writes the external-port
    ''' text rows, and a net section follows. The grid work always happens. The accumulated text
    ''' and the bold indexes reach oTextBox after the net section, whether or not there are nets.
    ''' The method works on the form's own ComponentUC and ExternalPortUC fields.
    ''' </summary>
    Private Sub ComponentReportInGrid(ByRef MissingCompAndPort As ShowComponentReportUserControl, ByRef oTextBox As RichTextBox, ByRef BoldLineColl As Collection)
        Dim ReportContent As String = String.Empty
        ReportContent = ReportContent & resManager.GetString("ComponentsAndOrifices") & vbCrLf
        ReportContent = ReportContent & LongLineString & vbCrLf
        ' Each grid is cleared and kept hidden until the first cavity switches it on. With no
        ' cavities the controls show only their titles.
        Me.ComponentUC.ShowReportDatagrid.Rows.Clear()
        Me.ComponentUC.Visible = True
        Me.ComponentUC.ShowReportDatagrid.Visible = False
        Me.ComponentUC.lblTitle.Text = resManager.GetString("ComponentsAndOrifices")
        Me.ComponentUC.PnlTitlename.BackColor = SystemColors.Control

        Me.ExternalPortUC.ShowReportDatagrid.Rows.Clear()
        Me.ExternalPortUC.Visible = True
        Me.ExternalPortUC.ShowReportDatagrid.Visible = False
        Me.ExternalPortUC.lblTitle.Text = " " & resManager.GetString("ExternalPorts")
        Me.ExternalPortUC.PnlTitlename.BackColor = SystemColors.Control

        ' Makes the grid column headers and the text heading get written once, on the first
        ' cavity, whatever its type.
        Dim bPrintHeading As Boolean = True
        If Me.objManifoldHI.NumberOfCavities > 0 Then
            For i As Integer = 1 To Me.objManifoldHI.NumberOfCavities
                Dim oCavity As PrideLia.Cavity = Me.objManifoldHI.GetCavity(i)
                'CAVITIES
                'Print Component ID
                If bPrintHeading Then
                    ComponentUC.ShowReportDatagrid.Visible = True
                    ComponentUC.lblnoissuesfound.Visible = False
                    ComponentUC.ShowReportDatagrid.Columns(0).HeaderText = resManager.GetString("ItemID")
                    ComponentUC.ShowReportDatagrid.Columns(1).HeaderText = resManager.GetString("CavityNameHeading")
                    ComponentUC.ShowReportDatagrid.Columns(2).HeaderText = resManager.GetString("PortName")
                    ComponentUC.ShowReportDatagrid.Columns(3).HeaderText = resManager.GetString("Flow")
                    ComponentUC.ShowReportDatagrid.Columns(4).HeaderText = resManager.GetString("Type")
                    ComponentUC.ShowReportDatagrid.Columns(5).HeaderText = resManager.GetString("NetName")
                    ComponentUC.ShowReportDatagrid.Columns(6).HeaderText = resManager.GetString("Engraving")
                    ComponentUC.ShowReportDatagrid.Columns(7).HeaderText = resManager.GetString("CADFiles")
                    ComponentUC.ShowReportDatagrid.Columns(8).HeaderText = resManager.GetString("FacePreferance")

                    ExternalPortUC.ShowReportDatagrid.Visible = True
                    ExternalPortUC.lblnoissuesfound.Visible = False
                    ExternalPortUC.ShowReportDatagrid.Columns(0).HeaderText = resManager.GetString("PortName")
                    ExternalPortUC.ShowReportDatagrid.Columns(1).HeaderText = resManager.GetString("CavityNameHeading")
                    ExternalPortUC.ShowReportDatagrid.Columns(2).HeaderText = resManager.GetString("Type")
                    ExternalPortUC.ShowReportDatagrid.Columns(3).HeaderText = resManager.GetString("Flow")
                    ExternalPortUC.ShowReportDatagrid.Columns(4).HeaderText = resManager.GetString("NetName")
                    ExternalPortUC.ShowReportDatagrid.Columns(5).HeaderText = resManager.GetString("Engraving")
                    ExternalPortUC.ShowReportDatagrid.Columns(6).HeaderText = resManager.GetString("CADFiles")
                    ExternalPortUC.ShowReportDatagrid.Columns(7).HeaderText = resManager.GetString("FacePreferance")


                    ' The first text columns are joined with fixed spaces and the rest go through
                    ' AddColumnSeparator, which pads short values with tabs or spaces to roughly
                    ' line up the columns.
                    ReportContent = ReportContent & resManager.GetString("ItemID")
                    ReportContent = ReportContent & " " & resManager.GetString("CavityNameHeading")
                    ReportContent = ReportContent & "    " & resManager.GetString("PortName")
                    ReportContent = ReportContent & "  " & resManager.GetString("Flow")
                    ReportContent = ReportContent & AddColumnSeparator(resManager.GetString("Type"))


                    ReportContent = ReportContent & AddColumnSeparator(resManager.GetString("NetName"))
                    ReportContent = ReportContent & AddColumnSeparator(resManager.GetString("Engraving"))
                    ReportContent = ReportContent & AddColumnSeparator(resManager.GetString("CADFiles"))
                    ReportContent = ReportContent & AddColumnSeparator(resManager.GetString("FacePreferance"))
                    ReportContent = ReportContent & vbCrLf & LongLineString & vbCrLf
                    bPrintHeading = False
                End If

                ' Engraving, CAD files and face are looked up once per outer cavity. For a
                ' footprint they come from the footprint cavity itself and are reused for every
                ' member row.
                Dim CADFiles As String = ReadCADFiles(oCavity)
                Dim strEdgeEngraving As String = GetStampingText(oCavity)
                ' Cleared after the first row written for this cavity, so only that first row
                ' carries the preferred face. For a footprint this spans all of its members.
                Dim FaceName As String = GetNewFaceName(oCavity.FacePreference)

                ' A footprint emits rows only from the cavity whose CavityID equals its
                ' FootPrintID. That cavity rescans every cavity and writes a row for each one
                ' pointing at it, itself included. The other members add nothing when the outer
                ' loop reaches them.
                If oCavity.IsFootPrint Then

                    If oCavity.CavityID = oCavity.FootPrintID Then
                        For j As Integer = 1 To Me.objManifoldHI.NumberOfCavities
                            Dim oPrevCavity As PrideLia.Cavity = Me.objManifoldHI.GetCavity(j)
                            'CAVITIES
                            If oPrevCavity.FootPrintID = oCavity.CavityID Then

                                ' A member whose component ID contains "&" and whose port
                                ' application name is CV gets two rows, labelled CV-1 and CV-2,
                                ' from ports 1 and 2. Any other member gets one row from port 1,
                                ' labelled with its port application name.
                                If oPrevCavity.ComponentID.Contains("&") And oPrevCavity.PortApplicationName.ToUpper = "CV" Then
                                    For k As Integer = 1 To 2
                                        ' The grid row takes the component ID and cavity name from
                                        ' the member cavity, while the text row takes them from
                                        ' the footprint cavity.
                                        ComponentUC.PopulateGrid(oPrevCavity.ComponentID, oPrevCavity.CavityName, "CV-" & k, CStr(oPrevCavity.GetPortFlow(k)), oPrevCavity.GetPortConnectionType(k), oPrevCavity.GetPortNetName(k), strEdgeEngraving, CADFiles, FaceName)
                                        ReportContent = ReportContent & AddColumnSeparator(oCavity.ComponentID) & AddColumnSeparator(oCavity.CavityName) & AddColumnSeparator("CV-" & k) & AddColumnSeparator(CStr(oPrevCavity.GetPortFlow(k))) & AddColumnSeparator(oPrevCavity.GetPortConnectionType(k)) & AddColumnSeparator(oPrevCavity.GetPortNetName(k)) & AddColumnSeparator(strEdgeEngraving) & AddColumnSeparator(CADFiles) & vbTab & AddColumnSeparator(FaceName) & vbCrLf
                                        FaceName = ""
                                    Next
                                Else
                                    ComponentUC.PopulateGrid(oPrevCavity.ComponentID, oPrevCavity.CavityName, oPrevCavity.PortApplicationName, CStr(oPrevCavity.GetPortFlow(1)), oPrevCavity.GetPortConnectionType(1), oPrevCavity.GetPortNetName(1), strEdgeEngraving, CADFiles, FaceName)
                                    ReportContent = ReportContent & AddColumnSeparator(oCavity.ComponentID) & AddColumnSeparator(oCavity.CavityName) & AddColumnSeparator(oPrevCavity.PortApplicationName) & AddColumnSeparator(CStr(oPrevCavity.GetPortFlow(1))) & AddColumnSeparator(oPrevCavity.GetPortConnectionType(1)) & AddColumnSeparator(oPrevCavity.GetPortNetName(1)) & AddColumnSeparator(strEdgeEngraving) & AddColumnSeparator(CADFiles) & vbTab & AddColumnSeparator(FaceName) & vbCrLf
                                    FaceName = ""
                                End If
                            End If
                        Next
                    End If
                Else
                    'EXTRNAL PORT
                    If oCavity.CavityType.ToLowerInvariant = "Port".ToLowerInvariant Or oCavity.CavityType.ToLowerInvariant = "DH".ToLowerInvariant And Not oCavity.IsFootPrint Then
                        ExternalPortUC.PopulateGrid(oCavity.ComponentID, oCavity.CavityName, oCavity.GetPortConnectionType(1), CStr(oCavity.GetPortFlow(1)), oCavity.GetPortNetName(1), strEdgeEngraving, CADFiles, FaceName)
                        ExternalPortUC.ShowReportDatagrid.CurrentCell = Nothing
                        ExternalPortUC.IssuesFound = True

                        'Preffered Component-Ports
                    ElseIf oCavity.CavityType.ToUpper = "CV" And oCavity.ComponentID.Contains("&") Then
                        For j As Integer = 1 To 2
                            ComponentUC.PopulateGrid(oCavity.ComponentID, oCavity.CavityName, oCavity.PortApplicationName, CStr(oCavity.GetPortFlow(j)), oCavity.GetPortConnectionType(j), oCavity.GetPortNetName(j), strEdgeEngraving, CADFiles, FaceName)
                            ReportContent = ReportContent & AddColumnSeparator(oCavity.ComponentID) & AddColumnSeparator(oCavity.CavityName) & AddColumnSeparator(oCavity.PortApplicationName) & AddColumnSeparator(CStr(oCavity.GetPortFlow(j))) & AddColumnSeparator(oCavity.GetPortConnectionType(j)) & AddColumnSeparator(oCavity.GetPortNetName(j)) & vbTab & AddColumnSeparator(strEdgeEngraving) & AddColumnSeparator(CADFiles) & vbTab & AddColumnSeparator(FaceName) & vbCrLf
                            FaceName = ""
                        Next
                        'NON-PREFFERED CONS-PORT 
                    ElseIf oCavity.CavityType.ToUpper = "CV" Then
                        For j As Integer = 1 To oCavity.NumberOfPorts
                            ComponentUC.PopulateGrid(oCavity.ComponentID, oCavity.CavityName, "Port-" & j, CStr(oCavity.GetPortFlow(j)), oCavity.GetPortConnectionType(j), oCavity.GetPortNetName(j), strEdgeEngraving, CADFiles, FaceName)
                            ReportContent = ReportContent & AddColumnSeparator(oCavity.ComponentID) & AddColumnSeparator(oCavity.CavityName) & AddColumnSeparator("Port-" & j) & AddColumnSeparator(CStr(oCavity.GetPortFlow(j))) & AddColumnSeparator(oCavity.GetPortConnectionType(j)) & AddColumnSeparator(oCavity.GetPortNetName(j)) & vbTab & AddColumnSeparator(strEdgeEngraving) & AddColumnSeparator(CADFiles) & vbTab & AddColumnSeparator(FaceName) & vbCrLf
                            FaceName = ""
                        Next
                    End If
                End If
            Next
        End If

        ' The first height assignment is replaced by the next statement. The height that takes
        ' effect is the grid's Top plus its PreferredSize height minus 16, for example 30 + 200 -
        ' 16 = 214.
        Dim rowheight As Integer = Me.ComponentUC.ShowReportDatagrid.Rows(0).Height
        Dim columnHeaderheight As Integer = Me.ComponentUC.ShowReportDatagrid.ColumnHeadersHeight
        Dim totalrowCount As Integer = Me.ComponentUC.ShowReportDatagrid.RowCount
        Me.ComponentUC.Height = ((rowheight * (totalrowCount + 1)) + (columnHeaderheight) + 10)

        Me.ComponentUC.Height = Me.ComponentUC.ShowReportDatagrid.Top + Me.ComponentUC.ShowReportDatagrid.PreferredSize.Height - 16

        ReportContent = ReportContent & vbCrLf
        ReportContent = ReportContent & resManager.GetString("ExternalPorts") & vbCrLf
        ReportContent = ReportContent & LongLineString & vbCrLf

        'Add External Ports
        Dim bPrintHeading_XPort As Boolean = True
        If Me.objManifoldHI.NumberOfCavities > 0 Then
            For i As Integer = 1 To Me.objManifoldHI.NumberOfCavities
                Dim oCavity As PrideLia.Cavity = Me.objManifoldHI.GetCavity(i)
                'EXTRNAL PORT
                If (oCavity.CavityType.ToLowerInvariant = "Port".ToLowerInvariant Or oCavity.CavityType.ToLowerInvariant = "DH".ToLowerInvariant) And Not oCavity.IsFootPrint Then
                    'CAVITIES
                    'Print Component ID
                    If bPrintHeading_XPort Then
                        ' The port-name and cavity-name headings are joined with nothing between
                        ' them. From the type column on, AddExtPortColumnSeparator pads each
                        ' heading.
                        ReportContent = ReportContent & resManager.GetString("PortName")
                        ReportContent = ReportContent & resManager.GetString("CavityNameHeading")
                        ReportContent = ReportContent & vbTab & AddExtPortColumnSeparator(resManager.GetString("Type"))
                        ReportContent = ReportContent & AddExtPortColumnSeparator(resManager.GetString("Flow"))
                        ReportContent = ReportContent & AddExtPortColumnSeparator(resManager.GetString("NetName"))
                        ReportContent = ReportContent & AddExtPortColumnSeparator(resManager.GetString("Engraving"))
                        ReportContent = ReportContent & AddExtPortColumnSeparator(resManager.GetString("CADFiles"))
                        ReportContent = ReportContent & AddExtPortColumnSeparator(resManager.GetString("FacePreferance"))
                        ReportContent = ReportContent & vbCrLf & LongLineString & vbCrLf
                        bPrintHeading_XPort = False
                    End If
                    Dim CADFiles As String = ReadCADFiles(oCavity)
                    Dim FaceName As String = GetNewFaceName(oCavity.FacePreference)
                    Dim strEdgeEngraving As String = GetStampingText(oCavity)
                    ' The component ID fills the port-name column. The face is appended without a
                    ' separator because it is the last column.
                    ReportContent = ReportContent & AddExtPortColumnSeparator(oCavity.ComponentID) & AddExtPortColumnSeparator(oCavity.CavityName) & vbTab & AddExtPortColumnSeparator(oCavity.GetPortConnectionType(1)) & AddExtPortColumnSeparator(CStr(oCavity.GetPortFlow(1))) & AddExtPortColumnSeparator(oCavity.GetPortNetName(1)) & AddExtPortColumnSeparator(strEdgeEngraving) & AddExtPortColumnSeparator(CADFiles) & vbTab & FaceName & vbCrLf
                End If
            Next
        End If

        ' GridCount of 0 hides the whole external-port control; otherwise it is sized the same way
        ' as the component grid.
        If ExternalPortUC.GridCount = 0 Then
            ExternalPortUC.Visible = False
        Else
            Dim rowheight_XPort As Integer = Me.ExternalPortUC.ShowReportDatagrid.Rows(0).Height
            Dim columnHeaderheight_XPort As Integer = Me.ExternalPortUC.ShowReportDatagrid.ColumnHeadersHeight
            Dim totalrowCount_XPort As Integer = Me.ExternalPortUC.ShowReportDatagrid.RowCount

            Me.ExternalPortUC.Height = ((rowheight_XPort * (totalrowCount_XPort + 1)) + (columnHeaderheight_XPort) + 10)
            Me.ExternalPortUC.Height = Me.ExternalPortUC.ShowReportDatagrid.Top + Me.ExternalPortUC.ShowReportDatagrid.PreferredSize.Height - 16
        End If

        ' The net section is built only when the model has nets.
        If Me.objManifoldHI.NumberOfNets > 0 Then
            Me.NetListUC.ShowReportDatagrid.Rows.Clear()
            Me.NetListUC.Visible = True
            Me.NetListUC.ShowReportDatagrid.Visible = False
            Me.NetListUC.lblTitle.Text = " " & resManager.GetString("NetList")
            Me.NetListUC.PnlTitlename.BackColor = SystemColors.Control

            Me.NetListUC.ShowReportDatagrid.Visible = True
            Me.NetListUC.lblnoissuesfound.Visible = False
            Me.NetListUC.ShowReportDatagrid.Columns(0).HeaderText = resManager.GetString("NetName")
            Me.NetListUC.ShowReportDatagrid.Columns(1).HeaderText = resManager.GetString("NetList")
            Me.NetListUC.ShowReportDatagrid.Columns(2).HeaderText = resManager.GetString("NetPressure")

            ReportContent = ReportContent & LongLineString & vbCrLf
            ReportContent = ReportContent & resManager.GetString("NetInformation") & vbCrLf
            ReportContent = ReportContent & LongLineString & vbCrLf
            ReportContent = ReportContent & resManager.GetString("NetName")       '"Net Name"
            ReportContent = ReportContent & vbTab & resManager.GetString("NetList")  '"Connected Cavities/ports in the net"
            ReportContent = ReportContent & vbTab & vbTab & vbTab & resManager.GetString("NetPressure")  '"Pressure"
            ReportContent = ReportContent & vbCrLf & LongLineString & vbCrLf

            ' Rows come from the Netlist passed to the constructor, not from the manifold. A
            ' missing pressure is written as "0" in the text but passed to the grid unchanged.
            For Each net As HyDrawCAD_NetList.NetList In Me.Netlist
                NetListUC.PopulateGrid(net.NetName, net.NetListString, net.NetPressure)
                NetListUC.ShowReportDatagrid.CurrentCell = Nothing
                Dim strNetPressure As String = "0"
                If Not net.NetPressure Is Nothing Then strNetPressure = net.NetPressure
                ReportContent = ReportContent & AddNetListColumnSeparator(net.NetName) & AddNetListColumnSeparator(net.NetListString) & vbTab & AddNetListColumnSeparator(strNetPressure) & vbCrLf
            Next
            NetListUC.IssuesFound = True

            If NetListUC.GridCount = 0 Then
                NetListUC.Visible = False
            End If

            Dim rowheight_Net As Integer = Me.NetListUC.ShowReportDatagrid.Rows(0).Height
            Dim columnHeaderheight_Net As Integer = Me.NetListUC.ShowReportDatagrid.ColumnHeadersHeight
            Dim totalrowCount_Net As Integer = Me.NetListUC.ShowReportDatagrid.RowCount

            Me.NetListUC.Height = ((rowheight_Net * (totalrowCount_Net + 1)) + (columnHeaderheight_Net) + 10)
            Me.NetListUC.Height = Me.NetListUC.ShowReportDatagrid.Top + Me.NetListUC.ShowReportDatagrid.PreferredSize.Height - 16
        End If

            BoldLineColl.Add(oTextBox.Lines.Length)

            If oTextBox.Text.Trim <> String.Empty Then
                oTextBox.Text = oTextBox.Text & vbCrLf
            End If
            Try
                BoldLineColl.Add(oTextBox.Lines.Length)


            Catch ex As Exception

            End Try
            oTextBox.Text = oTextBox.Text & ReportContent
    End Sub

    ''' <summary>
    ''' Linear search returning the Text of the first engraving whose AttachedCavityID matches
    ''' either the cavity's own ID or its footprint ID. It returns an empty string when none match.
    ''' Count is read from EmbossTextCollHI, so the constructor must receive a collection.
    ''' </summary>
    Private Function GetStampingText(ByVal oCav As PrideLia.Cavity) As String

        Dim EmbossColCount As Integer = Me.EmbossTextCollHI.Count()
        For j As Integer = 1 To EmbossColCount
            If Me.EmbossTextCollHI(j).AttachedCavityID = oCav.CavityID Or Me.EmbossTextCollHI(j).AttachedCavityID = oCav.FootPrintID Then
                Return CStr(Me.EmbossTextCollHI(j).Text)
            End If
        Next
        Return String.Empty
    End Function

    ''' <summary>
    ''' Lists design-side component IDs that have no entry in SchematicCavityColl. Entries flagged
    ''' IsXPort are skipped unless IncludeXPorts is True. Each listed ID sets both the local and the
    ''' form-level issue flags. The section title line is recorded for bolding and written even when
    ''' nothing is found.
    ''' </summary>
    Private Sub ExtraCavitiesList(ByRef oTextBox As RichTextBox, ByRef BoldLineColl As Collection, ByVal IncludeXPorts As Boolean)
        Dim bIssueFound As Boolean = False
        Dim ReportContent As String
        ReportContent = String.Empty
        ReportContent = ReportContent & "Extra Components and Ports" & vbCrLf
        ReportContent = ReportContent & LongLineString & vbCrLf
        Dim bPrintHeading As Boolean = True

        For Each Cavity As String In DesignCavityCompIDList
            If ((Not SchematicCavityColl.Contains(Cavity))) Then
                ' Item(Cavity) is a late-bound lookup by key, and the item's IsXPort and
                ' CavityName are read as mCavityFP members.
                If DesignCavityColl.Item(Cavity).IsXPort = False Or IncludeXPorts Then
                    If bPrintHeading Then
                        ReportContent = ReportContent & AddColumnSeparator("Component ID")
                        ReportContent = ReportContent & "Cavity Name" & vbCrLf
                        ReportContent = ReportContent & LongLineString & vbCrLf
                        bPrintHeading = False
                    End If
                    ReportContent = ReportContent & AddColumnSeparator(Cavity) & DesignCavityColl.Item(Cavity).CavityName & vbCrLf
                    IssuesFound = True
                    bIssueFound = True
                End If
            End If
        Next

        Try
            ' The index is the line count before the separating line break is added. The empty
            ' Catch keeps a failure here from stopping the section being written.
            BoldLineColl.Add(oTextBox.Lines.Length)


        Catch ex As Exception

        End Try

        If oTextBox.Text.Trim <> String.Empty Then
            oTextBox.Text = oTextBox.Text & vbCrLf
        End If

        ' With no issues, the title and separator are still written, followed by " No Issues
        ' Found", another separator and a blank line.
        If bIssueFound Then
            oTextBox.Text = oTextBox.Text & ReportContent
        Else
            ReportContent = ReportContent & " No Issues Found" & vbCrLf
            ReportContent = ReportContent & LongLineString & vbCrLf
            ReportContent = ReportContent & vbCrLf
            oTextBox.Text = oTextBox.Text & ReportContent
        End If

    End Sub

    ''' <summary>
    ''' Upper-cases with a CultureInfo built from identifier 1. Every comparison that uses it
    ''' upper-cases both sides this way, so the two sides match each other. A Nothing input throws.
    ''' </summary>
    Public Function UCaseN(ByVal Input As String) As String
        Return Input.ToUpper(New Globalization.CultureInfo(1))
    End Function

    ''' <summary>
    ''' Port Attributes List
    ''' </summary>
    ''' <param name="oTextBox"></param>
    ''' <param name="BoldLineColl"></param>
    ''' <param name="PropType">Net Name/ Type/ Flow</param>
    ''' <remarks></remarks>
    Private Sub NetMismatchList(ByRef oTextBox As RichTextBox, ByRef BoldLineColl As Collection, ByVal PropType As PortProp)
        ' For each component ID in SchematicCavityCompIDList that both collections contain,
        ' compares one port property port by port. It checks the parent cavity first, then each
        ' child cavity of a footprint in port-application-name order. Mismatch rows are added
        ' under the "Wrong ..." heading, and the section ends with " No Issues Found" if none are
        ' found.
        Dim isIssuesFound As Boolean = False
        Dim ReportContent As String = String.Empty
        Dim PortPropName As String
        ' The three If/Else If arms cover every PortProp value. Any other value exits before
        ' anything is written.
        If PropType = PortProp.NetName Then PortPropName = "Net Name" _
            Else If PropType = PortProp.Type Then PortPropName = "Port Type" _
            Else If PropType = PortProp.Flow Then PortPropName = "Flow" Else Exit Sub
        ReportContent = ReportContent & "Wrong " & PortPropName & vbCrLf
        ReportContent = ReportContent & LongLineString & vbCrLf


        Dim oCavDesign, oCavSchematic As mCavityFP
        Dim oPortDesign, oPortSchematic As Integer
        Dim strPropDesign, strPropSchematic As String
        Dim bPrintHeading As Boolean = True

        For Each Cavity As String In SchematicCavityCompIDList
            If DesignCavityColl.Contains(Cavity) And SchematicCavityColl.Contains(Cavity) Then
                oCavSchematic = SchematicCavityColl.Item(Cavity)
                oCavDesign = DesignCavityColl.Item(Cavity)

                oPortDesign = 0
                oPortSchematic = 0

                Dim oPortCavityDes, oPortCavitySch As Object

                ' The cavity held in oPortCavityDes comes from the schematic entry's parent, and
                ' oPortCavitySch from the design entry, found by the same port application name.
                ' If the design entry has no cavity with that name, its parent is used instead.
                oPortCavityDes = oCavSchematic.ParentCavity
                oPortCavitySch = oCavDesign.GetCavityByPAN(oPortCavityDes.PortApplicationName)

                If oPortCavitySch Is Nothing Then oPortCavitySch = DesignCavityColl.Item(Cavity).ParentCavity

                ' Port and DH cavities count as 1 port and CV uses NumberOfPorts. Any other type
                ' gives 0, so that cavity's parent is not compared.
                If UCaseN(oPortCavityDes.CavityType) = UCaseN("Port") Or UCaseN(oPortCavityDes.CavityType) = UCaseN("DH") Then
                    oPortDesign = 1
                ElseIf UCaseN(oPortCavityDes.CavityType) = UCaseN("CV") Then
                    oPortDesign = oPortCavityDes.NumberOfPorts
                End If

                If UCaseN(oPortCavitySch.CavityType) = UCaseN("Port") Or UCaseN(oPortCavitySch.CavityType) = UCaseN("DH") Then
                    oPortSchematic = 1
                ElseIf UCaseN(oPortCavitySch.CavityType) = UCaseN("CV") Then
                    oPortSchematic = oPortCavitySch.NumberOfPorts
                End If

                If oPortDesign > 0 Then
                    For i = 1 To oPortDesign
                        If PropType = PortProp.NetName Then
                            strPropDesign = Trim(oPortCavityDes.GetPortNetName(i))
                        ElseIf PropType = PortProp.Type Then
                            strPropDesign = Trim(oPortCavityDes.GetPortConnectionType(i))
                        ElseIf PropType = PortProp.Flow Then
                            ' Flows are rounded to 3 decimals before the string comparison, so
                            ' 12.3456 and 12.3461 both become 12.346 and do not count as a
                            ' mismatch.
                            strPropDesign = CStr(Math.Round(oPortCavityDes.GetPortFlow(i), 3))
                        End If

                        If strPropDesign Is Nothing Then strPropDesign = String.Empty
                        ' Blank or Nothing becomes "Undefined" on both sides, so two missing
                        ' values compare equal and produce no row.
                        If strPropDesign = String.Empty Then strPropDesign = "Undefined"

                        ' When the other cavity has fewer ports, that side stays an empty string
                        ' rather than "Undefined", so it always differs. For example, a 3-port CV
                        ' against a 1-port counterpart reports ports 2 and 3.
                        If oPortSchematic < i Then
                            strPropSchematic = String.Empty
                        Else
                            If PropType = PortProp.NetName Then
                                strPropSchematic = Trim(oPortCavitySch.GetPortNetName(i))
                            ElseIf PropType = PortProp.Type Then
                                ' For the Type property this side reads GetPortType, while the
                                ' other side reads GetPortConnectionType.
                                strPropSchematic = Trim(oPortCavitySch.GetPortType(i))
                            ElseIf PropType = PortProp.Flow Then
                                strPropSchematic = CStr(Math.Round(oPortCavitySch.GetPortFlow(i), 3))
                            End If
                            If strPropSchematic Is Nothing Then strPropSchematic = String.Empty
                            If strPropSchematic = String.Empty Then strPropSchematic = "Undefined"
                        End If

                        ' Row label: component ID, plus "-" and the port application name for a
                        ' footprint, plus "-" and the port number for multi-port cavities. For
                        ' example, V1 with name P and port 2 gives "V1-P-2".
                        Dim strCavity As String
                        If oCavDesign.IsFootprint Then
                            strCavity = oCavSchematic.ComponentID & "-" & oPortCavitySch.PortApplicationName
                        Else
                            strCavity = oCavSchematic.ComponentID
                        End If
                        If oPortDesign > 1 Then
                            strCavity = strCavity & "-" & i
                        End If

                        If strPropDesign <> strPropSchematic Then
                            If bPrintHeading Then
                                ReportContent = ReportContent & AddColumnSeparator("Cavities/Ports")
                                ReportContent = ReportContent & AddColumnSeparator(PortPropName & " in Model ") & PortPropName & " in Schematic" & vbCrLf
                                ReportContent = ReportContent & LongLineString & vbCrLf
                                bPrintHeading = False
                            End If
                            ' Under the "in Model" heading the value from oPortCavitySch is
                            ' printed, followed by the value from oPortCavityDes.
                            ReportContent = ReportContent & AddColumnSeparator(strCavity) & AddColumnSeparator(strPropSchematic) & strPropDesign & vbCrLf
                            IssuesFound = True
                            isIssuesFound = True
                        End If
                    Next
                End If

                ' Child cavities are collected by port application name and sorted with
                ' StringSorter when there are two or more. Each name is then looked up in both
                ' entries.
                If oCavSchematic.IsFootprint And Not oCavSchematic.ChildCavities Is Nothing Then
                    Dim CavitySortedList As List(Of String) = New List(Of String)
                    For Each oChildCavity As Object In oCavSchematic.ChildCavities
                        CavitySortedList.Add(oChildCavity.PortApplicationName)
                    Next
                    If CavitySortedList.Count > 1 Then CavitySortedList.Sort(New StringSorter)
                    For Each strPortAppName As String In CavitySortedList
                        Dim oChildDesign, oChildSchematic As Object
                        ' ChildCavities is keyed by port application name, so Contains and the
                        ' indexer use the same string that was collected above.
                        If oCavSchematic.ChildCavities.Contains(strPortAppName) Then oChildDesign = oCavSchematic.ChildCavities(strPortAppName)
                        oChildSchematic = oCavDesign.GetCavityByPAN(strPortAppName)
                        ' A child that has no cavity with the same port application name in the
                        ' design entry is skipped entirely.
                        If oChildSchematic Is Nothing Then
                            Continue For
                        End If

                        oPortDesign = 0
                        oPortSchematic = 0

                        ' If the schematic entry had no child under that key, oChildDesign is
                        ' Nothing, the port count stays 0, and no comparison runs for it.
                        If Not oChildDesign Is Nothing Then
                            If UCaseN(oChildDesign.CavityType) = UCaseN("Port") Or UCaseN(oChildDesign.CavityType) = UCaseN("DH") Then
                                oPortDesign = 1
                            ElseIf UCaseN(oChildDesign.CavityType) = UCaseN("CV") Then
                                oPortDesign = oChildDesign.NumberOfPorts
                            End If
                        End If
                        If Not oChildSchematic Is Nothing Then
                            If UCaseN(oChildSchematic.CavityType) = UCaseN("Port") Or UCaseN(oChildSchematic.CavityType) = UCaseN("DH") Then
                                oPortSchematic = 1
                            ElseIf UCaseN(oChildSchematic.CavityType) = UCaseN("CV") Then
                                oPortSchematic = oChildSchematic.NumberOfPorts
                            End If
                        End If

                        If oPortDesign > 0 Then
                            For i = 1 To oPortDesign
                                If PropType = PortProp.NetName Then
                                    strPropDesign = Trim(oChildDesign.GetPortNetName(i))
                                ElseIf PropType = PortProp.Type Then
                                    strPropDesign = Trim(oChildDesign.GetPortConnectionType(i))
                                ElseIf PropType = PortProp.Flow Then
                                    strPropDesign = CStr(Math.Round(oChildDesign.GetPortFlow(i), 3))
                                End If

                                If strPropDesign Is Nothing Then strPropDesign = String.Empty
                                If strPropDesign = String.Empty Then strPropDesign = "Undefined"

                                If oPortSchematic < i Then
                                    strPropSchematic = String.Empty
                                Else
                                    If PropType = PortProp.NetName Then
                                        strPropSchematic = Trim(oChildSchematic.GetPortNetName(i))
                                    ElseIf PropType = PortProp.Type Then
                                        strPropSchematic = Trim(oChildSchematic.GetPortType(i))
                                    ElseIf PropType = PortProp.Flow Then
                                        strPropSchematic = CStr(Math.Round(oChildSchematic.GetPortFlow(i), 3))
                                    End If
                                    If strPropSchematic Is Nothing Then strPropSchematic = String.Empty
                                    If strPropSchematic = String.Empty Then strPropSchematic = "Undefined"
                                End If

                                ' Child rows are always labelled componentID-portApplicationName,
                                ' with "-i" added for multi-port children.
                                Dim strCavity As String = oCavSchematic.ComponentID & "-" & strPortAppName

                                If oPortDesign > 1 Then
                                    strCavity = strCavity & "-" & i
                                End If

                                If strPropDesign <> strPropSchematic Then
                                    If bPrintHeading Then
                                        ReportContent = ReportContent & AddColumnSeparator("Cavities/Ports")
                                        ReportContent = ReportContent & AddColumnSeparator(PortPropName & " in Model ") & PortPropName & " in Schematic" & vbCrLf
                                        ReportContent = ReportContent & LongLineString & vbCrLf
                                        bPrintHeading = False
                                    End If
                                    ReportContent = ReportContent & AddColumnSeparator(strCavity) & AddColumnSeparator(strPropSchematic) & strPropDesign & vbCrLf

                                    IssuesFound = True
                                    isIssuesFound = True
                                End If
                            Next
                        End If
                        ' A VB local declared inside a loop without an initializer keeps its value
                        ' from the previous pass. Resetting it here means a missing key on the
                        ' next child leaves Nothing instead of the previous child.
                        oChildDesign = Nothing
                        oChildSchematic = Nothing
                    Next
                End If
            End If
        Next

        Try
            ' Records the section title's line index. A failure is ignored so the section is still
            ' written.
            BoldLineColl.Add(oTextBox.Lines.Length)
        Catch ex As Exception
        End Try
        If oTextBox.Text.Trim <> String.Empty Then
            oTextBox.Text = oTextBox.Text & vbCrLf
        End If

        If isIssuesFound Then
            oTextBox.Text = oTextBox.Text & ReportContent
        Else
            ReportContent = ReportContent & " No Issues Found" & vbCrLf
            ReportContent = ReportContent & LongLineString & vbCrLf
            ReportContent = ReportContent & vbCrLf
            oTextBox.Text = oTextBox.Text & ReportContent
        End If
    End Sub

    ''' <summary>
    ''' Pads a net-list column: 8 characters or fewer get two tabs, 9 to 15 get one tab, and 16 or
    ''' more get nothing. For example, "P1" becomes "P1" followed by two tabs. A Nothing input
    ''' throws, which is why net pressure is replaced with "0" before the call.
    ''' </summary>
    Public Function AddNetListColumnSeparator(ByVal PreviousColumnText As String) As String
        If PreviousColumnText.Length <= 8 Then Return PreviousColumnText & vbTab & vbTab
        If PreviousColumnText.Length < 16 Then Return PreviousColumnText & vbTab
        Return PreviousColumnText
    End Function
    ''' <summary>
    ''' Pads an external-port column: under 8 characters gets a tab, under 16 gets three spaces, and
    ''' longer values are returned as is. A Nothing input returns Nothing, which VB's &amp; operator
    ''' joins as an empty string.
    ''' </summary>
    Public Function AddExtPortColumnSeparator(ByVal PreviousColumnText As String) As String
        If Not PreviousColumnText Is Nothing Then
            If PreviousColumnText.Length < 8 Then Return PreviousColumnText & vbTab
            If PreviousColumnText.Length < 16 Then Return PreviousColumnText & "   "
            Return PreviousColumnText
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Pads a component column: a blank value gets a tab, under 3 characters a tab and a space,
    ''' under 8 a tab, under 16 three spaces, and 16 or more nothing. For example, "CV" becomes "CV"
    ''' plus a tab and a space, and "Engraving" becomes "Engraving" plus three spaces. Trim is
    ''' called first, so the value must not be Nothing.
    ''' </summary>
    Public Function AddColumnSeparator(ByVal PreviousColumnText As String) As String
        If PreviousColumnText.Trim = "" Then Return PreviousColumnText & vbTab
        If PreviousColumnText.Length < 3 Then Return PreviousColumnText & vbTab & " "
        If PreviousColumnText.Length < 8 Then Return PreviousColumnText & vbTab
        If PreviousColumnText.Length < 16 Then Return PreviousColumnText & "   "
        Return PreviousColumnText
    End Function

    ''' <summary>
    ''' Clears the given control, keeps its grid hidden and sets its title. MissingPort is False and
    ''' never changes, so the control is always left at height 43 with IssuesFound False.
    ''' </summary>
    Private Sub XPortListReportInGrid(ByRef NonPrefferedConsPort As ShowReportUserControl)
        NonPrefferedConsPort.ShowReportDatagrid.Rows.Clear()
        Dim MissingPort As Boolean = False

        NonPrefferedConsPort.Visible = True
        NonPrefferedConsPort.ShowReportDatagrid.Visible = False
        NonPrefferedConsPort.PnlTitlename.BackColor = SystemColors.Control
        NonPrefferedConsPort.lblTitle.Text = " Non-Preferred Construction Ports"

        NonPrefferedConsPort.IssuesFound = MissingPort

        If MissingPort Then
            NonPrefferedConsPort.Height = NonPrefferedConsPort.ShowReportDatagrid.Top + NonPrefferedConsPort.ShowReportDatagrid.PreferredSize.Height - 16
        Else
            NonPrefferedConsPort.Height = 43
        End If
    End Sub
    ''' <summary>
    ''' Deletes the schematic-check report file from the temp folder if it exists, then disposes
    ''' DummyRTBox. The second block disposes the shared instance and the form, then forces a
    ''' collection. Its Catch still clears myInstance, so a Nothing or already-disposed instance
    ''' does not leave a stale reference.
    ''' </summary>
    Private Sub frmCheckDesign4Schematic_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        Try
            Dim strCheckReport As String
            strCheckReport = My.Computer.FileSystem.SpecialDirectories.Temp
            ' The temp path may or may not end in a backslash, so exactly one is inserted before
            ' the file name.
            If strCheckReport.EndsWith("\") Then
                strCheckReport = strCheckReport & "MDTools Schematic Check Report.wri"
            Else
                strCheckReport = strCheckReport & "\MDTools Schematic Check Report.wri"
            End If
            If My.Computer.FileSystem.FileExists(strCheckReport) Then
                My.Computer.FileSystem.DeleteFile(strCheckReport)
            End If
            If DummyRTBox IsNot Nothing Then
                DummyRTBox.Dispose()
                DummyRTBox = Nothing
            End If
        Catch ex As Exception

        End Try

        Try
            myInstance.Dispose()
            myInstance = Nothing
            MyBase.Dispose()
            GC.Collect()
        Catch ex As Exception
            myInstance = Nothing
            GC.Collect()
        End Try
    End Sub
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Turns a preferred-face mask into a comma-separated list of localized face names in the order
    ''' Top, Bottom, Front, Back, Left, Right. A value of 0 or 63 gives "All". For example, 5 gives
    ''' "Top,Bottom": bit 1 marks Top, and 4 is what remains after Top's bit is removed, which
    ''' IsPreferedFace matches to Bottom.
    ''' </summary>
    Private Function GetNewFaceName(ByVal Index As Integer) As String
        Dim WallFaceFlag As Integer = Index Mod 2
        If Index = 63 Or Index = 0 Then
            Return resManager.GetString("All")
        End If

        Dim DefaultFaceString As String = String.Empty
        If IsPreferedFace(Index, resManager.GetString("Top")) Then DefaultFaceString = DefaultFaceString & resManager.GetString("Top")
        If IsPreferedFace(Index, resManager.GetString("Bottom")) Then
            If DefaultFaceString.Trim = "" Then
                DefaultFaceString = DefaultFaceString & resManager.GetString("Bottom")
            Else
                DefaultFaceString = DefaultFaceString & "," & resManager.GetString("Bottom")
            End If
        End If
        If IsPreferedFace(Index, resManager.GetString("Front")) Then
            If DefaultFaceString.Trim = "" Then
                DefaultFaceString = DefaultFaceString & resManager.GetString("Front")
            Else
                DefaultFaceString = DefaultFaceString & "," & resManager.GetString("Front")
            End If
        End If
        If IsPreferedFace(Index, resManager.GetString("BackMDTools")) Then
            If DefaultFaceString.Trim = "" Then
                DefaultFaceString = DefaultFaceString & resManager.GetString("BackMDTools")
            Else
                DefaultFaceString = DefaultFaceString & "," & resManager.GetString("BackMDTools")
            End If
        End If
        If IsPreferedFace(Index, resManager.GetString("LeftMDTools")) Then
            If DefaultFaceString.Trim = "" Then
                DefaultFaceString = DefaultFaceString & resManager.GetString("LeftMDTools")
            Else
                DefaultFaceString = DefaultFaceString & "," & resManager.GetString("LeftMDTools")
            End If
        End If
        If IsPreferedFace(Index, resManager.GetString("RightMDTools")) Then
            If DefaultFaceString.Trim = "" Then
                DefaultFaceString = DefaultFaceString & resManager.GetString("RightMDTools")
            Else
                DefaultFaceString = DefaultFaceString & "," & resManager.GetString("RightMDTools")
            End If
        End If
        Return DefaultFaceString

    End Function

    ''' <summary>
    ''' Bit 1 is tested first and decides Top. The remainder is then tested against 32 (Back), 16
    ''' (Right), 8 (Left), 4 (Bottom) and 2 (Front), subtracting each bit that is present. The
    ''' function returns as soon as it reaches the step for the requested face. A name that matches
    ''' none of the six reaches the end without a Return and so gives False.
    ''' </summary>
    Private Function IsPreferedFace(ByVal FPIndex As Integer, ByVal FaceName As String) As Boolean
        Dim Flag As Integer = FPIndex Mod 2

        ' An even mask has no Top bit, so Top is False. An odd mask removes that bit before the
        ' higher bits are tested.
        If Flag = 0 Then 'Wall
            If FaceName.ToUpper = resManager.GetString("Top").ToUpper Then
                Return False
            End If
        Else 'Face
            FPIndex = FPIndex - 1
            If FaceName.ToUpper = resManager.GetString("Top").ToUpper Then
                Return True
            End If
        End If


        If FPIndex - 32 >= 0 Then
            If FaceName.ToUpper = resManager.GetString("BackMDTools").ToUpper Then
                Return True
            End If
            FPIndex = FPIndex - 32
        Else
            If FaceName.ToUpper = resManager.GetString("BackMDTools").ToUpper Then
                Return False
            End If
        End If

        If FPIndex - 16 >= 0 Then
            If FaceName.ToUpper = resManager.GetString("RightMDTools").ToUpper Then
                Return True
            End If
            FPIndex = FPIndex - 16
        Else
            If FaceName.ToUpper = resManager.GetString("RightMDTools").ToUpper Then
                Return False
            End If
        End If


        If FPIndex - 8 >= 0 Then
            If FaceName.ToUpper = resManager.GetString("LeftMDTools").ToUpper Then
                Return True
            End If
            FPIndex = FPIndex - 8
        Else
            If FaceName.ToUpper = resManager.GetString("LeftMDTools").ToUpper Then
                Return False
            End If
        End If

        If FPIndex - 4 >= 0 Then
            If FaceName.ToUpper = resManager.GetString("Bottom").ToUpper Then
                Return True
            End If
            FPIndex = FPIndex - 4
        Else
            If FaceName.ToUpper = resManager.GetString("Bottom").ToUpper Then
                Return False
            End If
        End If

        If FPIndex - 2 >= 0 Then
            If FaceName.ToUpper = resManager.GetString("Front").ToUpper Then
                Return True
            End If
            FPIndex = FPIndex - 2
        Else
            If FaceName.ToUpper = resManager.GetString("Front").ToUpper Then
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Maps a single face bit to its upper-cased localized name. Any other value, including a mix
    ''' of bits such as 6, gives "ALL".
    ''' </summary>
    Private Function jPreferredFaces(ByVal intFaces As Integer) As String

        If intFaces = 32 Then    'Rear
            Return resManager.GetString("Back").ToUpper
        ElseIf intFaces = 16 Then   'Right
            Return resManager.GetString("Right").ToUpper
        ElseIf intFaces = 8 Then    'Left
            Return resManager.GetString("Left").ToUpper
        ElseIf intFaces = 4 Then    'Bottom
            Return resManager.GetString("Bottom").ToUpper
        ElseIf intFaces = 2 Then   'Front
            Return resManager.GetString("Front").ToUpper
        ElseIf intFaces = 1 Then      'Face
            Return resManager.GetString("Top").ToUpper
        Else
            Return resManager.GetString("All").ToUpper
        End If
    End Function

    ''' <summary>
    ''' Maps face letters to English face names in either case through UCaseN. An unknown letter
    ''' gives an empty string. The letters follow the bit order used by IsOnPreferredFace: A=1 Top,
    ''' B=2 Front, C=4 Bottom, D=8 Left, E=16 Right, F=32 Back.
    ''' </summary>
    Private Function FaceIDToName(ByVal FaceID As String) As String
        Select Case UCaseN(FaceID)
            Case "A"
                Return "Top"
            Case "B"
                Return "Front"
            Case "C"
                Return "Bottom"
            Case "D"
                Return "Left"
            Case "E"
                Return "Right"
            Case "F"
                Return "Back"
        End Select
        Return String.Empty
    End Function

    ''' <summary>
    ''' Writes DummyRTBox as rich text over any earlier temp copy and opens it in WordPad. Any
    ''' failure, including DummyRTBox being Nothing, is shown in a critical message box.
    ''' </summary>
    Private Sub btnView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnView.Click
        Try
            Dim RName As String

            RName = My.Computer.FileSystem.SpecialDirectories.Temp
            If RName.EndsWith("\") Then
                RName = RName & "Export to MDTools Report.wri"
            Else
                RName = RName & "\Export to MDTools Report.wri"
            End If

            If My.Computer.FileSystem.FileExists(RName) Then
                My.Computer.FileSystem.DeleteFile(RName)
            End If

            DummyRTBox.SaveFile(RName, RichTextBoxStreamType.RichText)
            ' Lets pending window messages run after the save and before WordPad is started.
            Application.DoEvents()
            ' The path is wrapped in quotes so the spaces in the file name reach WordPad as one
            ' argument.
            Process.Start("WordPad.exe", """" & RName & """")
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, DIALOGBOXCAPTION)
        End Try
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Dim strFilename As String
        Try
            ' The report is offered under the drawing's name, without its extension, in the save dialog.
            strFilename = IO.Path.ChangeExtension(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Name, Nothing)
            Dim Length As Integer = strFilename.Length
            ' UCase on both sides makes the ".ipt" check case-insensitive.
            If UCase(Microsoft.VisualBasic.Right(strFilename, 4)) = UCase(".ipt") Then
                Length = Length - 4
            End If

            strFilename = strFilename.Substring(0, Length)
            strFilename = strFilename & "_Schematic_Check_Report.wri"
            CommonDialog1Save.FileName = strFilename
            If CommonDialog1Save.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Exit Sub

            DummyRTBox.SaveFile(CommonDialog1Save.FileName, RichTextBoxStreamType.RichText)

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, DIALOGBOXCAPTION)
        End Try
    End Sub

    ''' <summary>
    ''' A mask of 0 or less, 63 or more, or a blank face letter, counts as no restriction and
    ''' returns True. Otherwise it tests the letter from the highest bit down, F=32 to A=1, using
    ''' Mod to drop each higher bit. For example, 10 with "B": 10 Mod 8 = 2, so B is True, while "A"
    ''' reaches 10 Mod 2 = 0 and is False. Letters are compared exactly, so lower-case "b" returns
    ''' False.
    ''' </summary>
    Public Function IsOnPreferredFace(ByVal faceName As String, ByVal intPreferredFaces As Integer) As Boolean
        If intPreferredFaces <= 0 Then
            Return True

        ElseIf intPreferredFaces >= 63 Then
            Return True

        ElseIf faceName.Trim = String.Empty Then
            Return True

        ElseIf intPreferredFaces >= 32 And faceName = "F" Then
            Return True

        Else
            intPreferredFaces = intPreferredFaces Mod 32

            If intPreferredFaces >= 16 And faceName = "E" Then
                Return True
            Else
                intPreferredFaces = intPreferredFaces Mod 16

                If intPreferredFaces >= 8 And faceName = "D" Then
                    Return True
                Else
                    intPreferredFaces = intPreferredFaces Mod 8

                    If intPreferredFaces >= 4 And faceName = "C" Then
                        Return True
                    Else
                        intPreferredFaces = intPreferredFaces Mod 4

                        If intPreferredFaces >= 2 And faceName = "B" Then
                            Return True
                        Else
                            intPreferredFaces = intPreferredFaces Mod 2

                            If intPreferredFaces = 1 And faceName = "A" Then
                                Return True
                            Else
                                Return False
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' The handler bound to FormClosed. It disposes the shared instance only if one is set.
    ''' </summary>
    Private Sub frmCheckDesign4Schematic_FormClosed1(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        If myInstance IsNot Nothing Then
            myInstance.Dispose()
            myInstance = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Disables the buttons while CreateReport runs. The inner Try swallows report failures, so the
    ''' buttons are enabled again and the status bar is hidden even when the report fails partway.
    ''' </summary>
    Private Sub frmCheckDesign4Schematic_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            LabelStatus1.Text = String.Empty
            LabelStatus1.Visible = True
            ProgressBar1.Value = 0
            ProgressBar1.Visible = True
            btnView.Enabled = False
            btnSave.Enabled = False

            ' Reset here, although CreateReport sets it back to True before any section is built.
            IssuesFound = False

            Try
                CreateReport()
            Catch ex As Exception
            End Try

            btnView.Enabled = True
            btnSave.Enabled = True

            Me.cmdCancel.Text = resManager.GetString("Close")
            LabelStatus1.Text = resManager.GetString("CompletedExcel")
            ProgressBar1.Value = 100

            LabelStatus1.Visible = False
            ProgressBar1.Visible = False

            ToolTip1.SetToolTip(Me.btnView, resManager.GetString("ViewInATextFile"))
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The handler bound to cmdCancel.Click. Closing the form runs the FormClosed cleanup.
    ''' </summary>
    Private Sub cmdCancel_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Pairs a parent cavity with its child cavities for the comparison reports. The cavities are
    ''' held as Object and used late-bound. ChildCavities is keyed by port application name, and
    ''' IsXPort is the flag ExtraCavitiesList filters on.
    ''' </summary>
    Private Class mCavityFP
        Public ComponentID As String
        Public CavityName As String
        Public CavityID As String
        Public ParentCavity As Object 'Parent
        Public ChildCavities As Collection
        Public IsFootprint As Boolean
        Public IsXPort As Boolean

#Region "Methods"
        ''' <summary>
        ''' Compares port application names case-insensitively, checking ParentCavity first and then
        ''' each child. It returns the first match, or Nothing when none match. ParentCavity is read
        ''' without a check, so it must be set.
        ''' </summary>
        Public Function GetCavityByPAN(ByVal StrPAN As String) As Object
            If ParentCavity.PortApplicationName.ToString.ToUpper = StrPAN.ToUpper Then
                Return ParentCavity
            Else
                If Not ChildCavities Is Nothing Then
                    For Each oCavity As Object In Me.ChildCavities
                        If oCavity.PortApplicationName.ToString.ToUpper = StrPAN.ToUpper Then
                            Return oCavity
                        End If
                    Next
                End If
            End If
            Return Nothing
        End Function
#End Region

    End Class
    ''' <summary>
    ''' Comparer used to sort child port-application names in NetMismatchList. Its Compare returns 0
    ''' for every pair.
    ''' </summary>
    Private Class StringSorter
        Implements IComparer(Of String)

        Public Function Compare(ByVal x As String, ByVal y As String) As Integer Implements System.Collections.Generic.IComparer(Of String).Compare
            Return 0
        End Function
    End Class
    ''' <summary>
    ''' Chooses which port property NetMismatchList compares and the wording of its headings.
    ''' </summary>
    Private Enum PortProp
        NetName
        Type
        Flow
    End Enum
    ''' <summary>
    ''' Stores the resource manager for every instance of the form. It must be called before New,
    ''' which uses it straight away.
    ''' </summary>
    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        resManager = oResourceManager
    End Sub
    Public Sub New(ByVal objManifold As PrideLia.Manifold, ByVal ONetList As HyDrawCAD_NetList.NetLists, ByVal oEmbossTextCollHI As Collection)
        InitializeComponent()

        ' Runs after InitializeComponent, so the controls it relabels already exist.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)


        ' The model, net list and engraving collection are only stored here. They are read when
        ' Load runs CreateReport.
        Me.objManifoldHI = objManifold
        Netlist = ONetList
        Me.EmbossTextCollHI = oEmbossTextCollHI
        DIALOGBOXCAPTION = resManager.GetString("ExportToMDTools")
    End Sub

End Class
