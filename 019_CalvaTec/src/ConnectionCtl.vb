Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD2024_Utility
Imports HyDrawSystem
Imports TalvaBex

''' <summary>
''' Panel logic for the connection-line grid. LoadConnectionLines fills DGVConnections from a
''' ConnectionConfig.Connections object and from the active drawing's layer and linetype tables. The
''' grid is edited in place. SaveConnectionLines writes the rows back into the same object, and
''' BtnReset_Click overwrites rows with defaults from ConnectionLineData. LineTypDict and the
''' ConnectionLineType items must stay in step, because saving turns a displayed line-type string
''' back into a linetype name only through that dictionary.
''' </summary>
Public Class ConnectionCtl
    ''' <summary>
    ''' Maps an upper-case linetype name to the text shown in the line-type dropdown: a drawn
    ''' preview, two spaces, then the name (for example "DASHED" maps to a run of underscores and
    ''' spaces followed by "  DASHED"). It is filled by PopulateLayerAndLineType, AddLinePattern,
    ''' the reset handler and the Others dialog, and nothing in this class clears it, so entries
    ''' last for the life of the control.
    ''' </summary>
    Private LineTypDict As Dictionary(Of String, String) = New Dictionary(Of String, String)
    ''' <summary>
    ''' Line-type column built in code instead of by InitializeComponent; AddColorColumn inserts it
    ''' at index 2. PopulateLayerAndLineType puts the localized Others entry last, and the inserts
    ''' in AddLinePattern and ComboBox_SelectionChangeCommitted use Count - 1 so that entry stays
    ''' last.
    ''' </summary>
    Public WithEvents ConnectionLineType As DataGridViewComboBoxColumn = New DataGridViewComboBoxColumn
    ''' <summary>
    ''' Scratch fields shared by PopulateLayerAndLineType, AddLinePattern and
    ''' ComboBox_SelectionChangeCommitted; each method overwrites them inside its own transaction,
    ''' so their contents mean nothing outside that call.
    ''' </summary>
    Public acLineTypeTbl As LinetypeTable
    Public acLineTypeTblRec As LinetypeTableRecord
    ''' <summary>
    ''' Unit flag written only through ImperialUnit; SetLineWeightDropdownlist, GetLineWeight,
    ''' GetLineWeightFromDrpdown and the reset handler all branch on it.
    ''' </summary>
    Dim oImperial As Boolean
    Dim oUnit As String = "inch"
    ''' <summary>
    ''' Becomes True only at the end of a LoadConnectionLines run that reaches its last statements
    ''' without an exception.
    ''' </summary>
    Dim Isloadcomplete As Boolean = False
    ''' <summary>
    ''' The four weight arrays are parallel: each holds 25 entries, the same index means the same
    ''' weight, and index 0 is BYLAYER. For example index 8 is "0.25", "0.010", "0.25 mm" and "0.010
    ''' inch". The conversion functions find a value in one array and read another array at the same
    ''' index, so any entry added or removed must be mirrored in all four.
    ''' </summary>
    Private LineWeightMetric As String() = New String() {"BYLAYER", "0.00", "0.05", "0.09", "0.13",
                                                 "0.15", "0.18", "0.20", "0.25",
                                                 "0.30", "0.35", "0.40", "0.50",
                                                 "0.53", "0.60", "0.70", "0.80",
                                                 "0.90", "1.00", "1.06", "1.20",
                                                 "1.40", "1.58", "2.00", "2.11"}

    ''' <summary>
    ''' Numeric weights matched when the unit is imperial; the text the user sees comes from
    ''' LineWeightImperialwithINCH at the same index.
    ''' </summary>
    Private LineWeightImperial As String() = New String() {"BYLAYER", "0.00", "0.002", "0.004", "0.005",
                                                           "0.006", "0.007", "0.008", "0.010",
                                                           "0.012", "0.014", "0.016", "0.020",
                                                           "0.021", "0.024", "0.028", "0.031",
                                                           "0.035", "0.039", "0.042", "0.047",
                                                           "0.055", "0.062", "0.079", "0.083"}

    ''' <summary>
    ''' Display strings loaded into the ConnectionLineWeight dropdown for metric drawings; cell
    ''' values are compared with these exact strings, unit suffix included.
    ''' </summary>
    Private LineWeightMetricWithMM As String() = New String() {"BYLAYER", "0.00 mm", "0.05 mm", "0.09 mm", "0.13 mm",
                                                 "0.15 mm", "0.18 mm", "0.20 mm", "0.25 mm",
                                                 "0.30 mm", "0.35 mm", "0.40 mm", "0.50 mm",
                                                 "0.53 mm", "0.60 mm", "0.70 mm", "0.80 mm",
                                                 "0.90 mm", "1.00 mm", "1.06 mm", "1.20 mm",
                                                 "1.40 mm", "1.58 mm", "2.00 mm", "2.11 mm"}

    ''' <summary>
    ''' Display strings for the imperial dropdown; a cell holding "0.010 inch" is found here at
    ''' index 8.
    ''' </summary>
    Private LineWeightImperialwithINCH As String() = New String() {"BYLAYER", "0.00 inch", "0.002 inch", "0.004 inch", "0.005 inch",
                                                           "0.006 inch", "0.007 inch", "0.008 inch", "0.010 inch",
                                                           "0.012 inch", "0.014 inch", "0.016 inch", "0.020 inch",
                                                           "0.021 inch", "0.024 inch", "0.028 inch", "0.031 inch",
                                                           "0.035 inch", "0.039 inch", "0.042 inch", "0.047 inch",
                                                           "0.055 inch", "0.062 inch", "0.079 inch", "0.083 inch"}
    Private resManager As VestLocalization.ResManager
    Private msgCaption As String
    ''' <summary>
    ''' Colour picker column that AddColorColumn adds under the name "Color"; its cells hold either
    ''' a System.Drawing.Color or the string "BYLAYER".
    ''' </summary>
    Private ColColorPick As New ColorPickerCombo.ColorPickerColumn
    ''' <summary>
    ''' Keyed by InternalName and rebuilt on each LoadConnectionLines call; Dictionary.Add throws on
    ''' a repeated InternalName, and that exception ends the load in its outer Catch.
    ''' </summary>
    Private TempConnectionColl As Dictionary(Of String, ConnectionConfig.ConnectionType)
    ''' <summary>
    ''' Receives the three jumping-reference checkbox states as they change.
    ''' </summary>
    Private outil As New HyDrawCAD2024_Utility.Settings()
#Region "CONNECTION LINES->SETTINGS"
    ''' <summary>
    ''' Localization runs after InitializeComponent because it walks Me.Controls and the tooltip
    ''' component, which exist only once the designer code has built them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        resManager = New VestLocalization.ResManager
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
        resManager.UpdateToolTipFromResourseFile(Me.Controls, Me.ToolTipSettings)
        ' Caption used by every message box this control shows.
        msgCaption = resManager.GetString("HyDrawOptions")

    End Sub
    ' ********************* Initall Data of connection type****************
    Public Sub SetLineWeightDropdownlist(ByVal oImperial As Boolean)
        ' Replaces the weight choices with the unit's display strings. UpdateConnectionLines calls
        ' this first and then rewrites every row's value in the new unit, so that each cell again
        ' holds a string from the fresh list.
        Me.ConnectionLineWeight.Items.Clear()
        If oImperial Then
            Me.ConnectionLineWeight.Items.AddRange(Me.LineWeightImperialwithINCH)
        Else
            Me.ConnectionLineWeight.Items.AddRange(Me.LineWeightMetricWithMM)
        End If
    End Sub
    ''' <summary>
    ''' Methode to populate layer and Linetype using dwg file in Datagrid
    ''' </summary>
    ''' <param name="acDoc"></param>
    ''' <remarks></remarks>
    Private Sub PopulateLayerAndLineType(ByVal acDoc As Document)
        ' Each preview is grown one character at a time until it is wider than seven underscores
        ' in this font, so every dropdown entry starts with a preview of about the same width
        ' before the name.
        Dim sFont As Font = New Font("Microsoft Sans Serif", 8.25)
        Dim oTextSize As Size = TextRenderer.MeasureText("_______", sFont)
        Dim rFlagSize As New Size
        Dim nCounter As Integer
        Dim LineDesc As String
        ' Both item lists and LineTypDict are emptied.
        Me.ConnectionLineType.Items.Clear()
        Me.LineTypDict.Clear()
        Me.ConnectionLayer.Items.Clear()
        Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
            Try
                ' Layers with these upper-case names are left out of the layer dropdown, together
                ' with hidden layers and defpoints (compared in lower case).
                Dim arrValue() As String = New String() {
                    "ISO_TEX_DES_EU",
                    "ISO_TEX_DES_US",
                    "ISO_LIN_ASS",
                    "ISO_TEX_IDE",
                    "PORT_SYM"
                    }
                Dim acLyrTbl As LayerTable
                acLyrTbl = acTrans.GetObject(acDoc.Database.LayerTableId, OpenMode.ForRead)

                Dim acLineTypTbl As LinetypeTable
                acLineTypTbl = acTrans.GetObject(acDoc.Database.LinetypeTableId, OpenMode.ForRead)

                For Each acObjId As ObjectId In acLyrTbl
                    Dim acLyrTblRec As LayerTableRecord
                    acLyrTblRec = acTrans.GetObject(acObjId, OpenMode.ForRead)
                    If acLyrTblRec.IsHidden Then Continue For
                    If arrValue.Contains(acLyrTblRec.Name.ToUpper) Then Continue For
                    If acLyrTblRec.Name.ToLower = "defpoints" Then Continue For


                    Me.ConnectionLayer.Items.Add(acLyrTblRec.Name)

                Next

                ' For every linetype except BYBLOCK, a display string is built, added as a
                ' dropdown item, and stored in LineTypDict under the upper-case name.
                For Each acObjId As ObjectId In acLineTypTbl

                    acLineTypeTblRec = acTrans.GetObject(acObjId, OpenMode.ForRead)


                    If Not acLineTypeTblRec.Name.ToUpper = "ByBlock".ToUpper Then
                        If Me.ConnectionLineType.Items.Contains(acLineTypeTblRec.Name.ToUpper) Then Continue For
                        ' BYLAYER and CONTINUOUS get a solid run of underscores; the loop stops at
                        ' the first string wider than the seven-underscore reference.
                        If acLineTypeTblRec.Name.ToUpper = "BYLAYER" Then
                            rFlagSize.Width = 0
                            LineDesc = String.Empty
                            While rFlagSize.Width <= oTextSize.Width
                                LineDesc = LineDesc + "_"
                                rFlagSize = TextRenderer.MeasureText(LineDesc, sFont)
                            End While
                            Me.ConnectionLineType.Items.Add(LineDesc + "  " + acLineTypeTblRec.Name.ToUpper)
                            Me.LineTypDict.Add(acLineTypeTblRec.Name.ToUpper, LineDesc + "  " + acLineTypeTblRec.Name.ToUpper)


                        ElseIf acLineTypeTblRec.Name.ToUpper = "Continuous".ToUpper Then
                            rFlagSize.Width = 0
                            LineDesc = String.Empty
                            While rFlagSize.Width <= oTextSize.Width
                                LineDesc = LineDesc + "_"
                                rFlagSize = TextRenderer.MeasureText(LineDesc, sFont)
                            End While
                            Me.ConnectionLineType.Items.Add(LineDesc + "  " + acLineTypeTblRec.Name.ToUpper)
                            Me.LineTypDict.Add(acLineTypeTblRec.Name.ToUpper, LineDesc + "  " + acLineTypeTblRec.Name.ToUpper)

                        ElseIf acLineTypeTblRec.Name.ToUpper = "DASHED" Then
                            ' DASHED previews put a space at every fourth character; nCounter
                            ' starts at 1, so the first space is the fourth character and the text
                            ' reads "___ ___ ...".
                            nCounter = 1
                            rFlagSize.Width = 0
                            LineDesc = String.Empty
                            While rFlagSize.Width <= oTextSize.Width
                                If nCounter Mod 4 = 0 Then
                                    LineDesc = LineDesc + " "
                                Else
                                    LineDesc = LineDesc + "_"
                                End If
                                rFlagSize = TextRenderer.MeasureText(LineDesc, sFont)
                                nCounter = nCounter + 1
                            End While
                            Me.ConnectionLineType.Items.Add(LineDesc + "  " + acLineTypeTblRec.Name.ToUpper)
                            Me.LineTypDict.Add(acLineTypeTblRec.Name.ToUpper, LineDesc + "  " + acLineTypeTblRec.Name.ToUpper)
                        Else
                            ' Any other linetype uses its Comments text, read from the end
                            ' backwards and prepended one character at a time, so the preview is
                            ' the rightmost part of the description that is just wide enough. If
                            ' the description is too short to reach that width, the whole
                            ' description is used.
                            nCounter = acLineTypeTblRec.Comments.Length - 1
                            LineDesc = String.Empty
                            rFlagSize.Width = 0
                            While rFlagSize.Width <= oTextSize.Width AndAlso nCounter >= 0
                                LineDesc = acLineTypeTblRec.Comments(nCounter) + LineDesc
                                nCounter = nCounter - 1
                                rFlagSize = TextRenderer.MeasureText(LineDesc, sFont)
                            End While
                            Me.ConnectionLineType.Items.Add(LineDesc + "  " + acLineTypeTblRec.Name.ToUpper)
                            Me.LineTypDict.Add(acLineTypeTblRec.Name.ToUpper, LineDesc + "  " + acLineTypeTblRec.Name.ToUpper)
                        End If

                    End If
                Next
                ' Others is added last; choosing it in the cell editor opens the AutoCAD linetype
                ' dialog through ComboBox_SelectionChangeCommitted.
                Me.ConnectionLineType.Items.Add(resManager.GetString("Others"))
                ' The transaction only reads, so committing just ends it.
                acTrans.Commit()
            Catch ex As Exception
                ' Population stops at the failing record; items already added stay in both lists.
                acTrans.Abort()
            End Try
        End Using
        sFont.Dispose()
    End Sub

    ''' <summary>
    ''' Adds the columns that InitializeComponent does not create, each only if it is missing, so
    ''' repeated loads do not duplicate them. The order matters: Color and ISO are appended after
    ''' the six designer columns, then ConnectionLineType is inserted at 2. This gives
    ''' ConnectionName 0, Type 1, ConnectionLineType 2, ConnectionScale 3, ConnectionLayer 4,
    ''' ConnectionLineWeight 5, InternalName 6, Color 7 and ISO 8. The grid handlers test indexes 2
    ''' and 8 directly.
    ''' </summary>
    Private Sub AddColorColumn()
        If Not Me.DGVConnections.Columns.Contains("Color") Then
            Me.ColColorPick.Name = "Color"
            Me.ColColorPick.HeaderText = resManager.GetString("Color")
            Me.DGVConnections.SuspendLayout()
            Me.DGVConnections.Columns.Add(Me.ColColorPick)
            Me.DGVConnections.Columns.Item("Color").Width = 105
            Me.DGVConnections.Columns.Item("Color").MinimumWidth = 90
            Me.DGVConnections.Columns.Item("Color").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        End If

        If Not Me.DGVConnections.Columns.Contains("ISO") Then
            Dim oColumnCheck As New DataGridViewCheckBoxColumn
            oColumnCheck.Name = "ISO"
            Me.DGVConnections.Columns.Add(oColumnCheck)

            Me.DGVConnections.Columns.Item("ISO").Selected = False
            Me.DGVConnections.Columns.Item("ISO").Width = 32
            Me.DGVConnections.Columns.Item("ISO").MinimumWidth = 25
        End If

        If Not Me.DGVConnections.Columns.Contains("ConnectionLineType") Then
            Me.ConnectionLineType.Name = "ConnectionLineType"
            Me.DGVConnections.Columns.Insert(2, Me.ConnectionLineType)
            Me.DGVConnections.Columns.Item("ConnectionLineType").HeaderText = resManager.GetString("LineType")
            Me.DGVConnections.Columns.Item("ConnectionLineType").Selected = False
            Me.DGVConnections.Columns.Item("ConnectionLineType").MinimumWidth = 120
            Me.DGVConnections.Columns.Item("ConnectionLineType").Width = 120
            Me.ConnectionLineType.MinimumWidth = 120
            Me.ConnectionLineType.Width = 120
            Me.ConnectionLineType.FlatStyle = FlatStyle.Flat
            Me.ConnectionLineType.DropDownWidth = 130
            ' DisplayStyle Nothing hides the arrow; DGVConnections_SelectionChanged shows arrows
            ' only on the current row.
            Me.ConnectionLineType.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
        End If
    End Sub

    ''' <summary>
    ''' Order matters here. The weight list, the layers and linetypes from the drawing, and the
    ''' extra columns must all exist before rows are filled, because row values are matched against
    ''' those item lists and the Color, ISO and line-type cells are addressed by name. Rows are
    ''' appended to any rows the grid already has.
    ''' </summary>
    Public Sub LoadConnectionLines(ByVal oConnData As ConnectionConfig.Connections, ByVal acDoc As Document)
        ' Any exception inside ends the whole load in the outer Catch: the remaining rows are not
        ' added and Isloadcomplete stays False.
        Isloadcomplete = False
        Try
            If Not (Me.oImperial) Then
                oUnit = "mm"
            End If
            ' Reads the oImperial field, so ImperialUnit must already be set by the caller.
            SetLineWeightDropdownlist(oImperial)
            PopulateLayerAndLineType(acDoc)
            AddColorColumn()
            If Not (oConnData Is Nothing) Then
                TempConnectionColl = New Dictionary(Of String, ConnectionConfig.ConnectionType)
                ' One grid row per ConnectionType, in the order of ConnectionTypes.
                For Each oType As ConnectionConfig.ConnectionType In oConnData.ConnectionTypes
                    Dim index As Integer = Me.DGVConnections.Rows.Add()
                    Me.DGVConnections.Rows(index).Cells("InternalName").Value = oType.InternalName
                    Me.DGVConnections.Rows(index).Cells("ConnectionName").Value = oType.ConnectionTypeName
                    Dim ocolor As Color
                    Try
                        ' The stored words "Tank" and "Pilot" are rewritten to "Reservoir" and
                        ' "Control" on oType itself, the same object later kept in
                        ' TempConnectionColl.
                        If oType.ConnectionType = "Tank" Then
                            oType.ConnectionType = "Reservoir"
                        ElseIf oType.ConnectionType = "Pilot" Then
                            oType.ConnectionType = "Control"
                        End If


                        ' A missing type shows the localized Pressure text and leaves the cell
                        ' without a Tag.
                        If oType.ConnectionType Is Nothing Then
                            Me.DGVConnections.Rows(index).Cells("Type").Value = resManager.GetString("Pressure")

                            'Insert combobox for Connection type
                            'If the line is power then a combobox is replaced with a textbox type
                            'If the line is hydraulic then a combobox is added again with proper values
                        ElseIf oType.ApplicationID = 1 Then
                            ' AddConnectionTypeDGV resets the Type column's shared item list each
                            ' time, so every combo cell in the column uses the same localized
                            ' list.
                            AddConnectionTypeDGV()
                            Me.DGVConnections.Rows(index).Cells("Type").Value = oType.ConnectionType
                            Me.DGVConnections.Rows(index).Cells("Type").Tag = "Hydraulic"
                        ElseIf oType.ApplicationID = 3 Then
                            ' ApplicationID 3 rows replace the combo cell with a plain text cell.
                            ' The "Electrical" Tag is what DGVConnections_SelectionChanged checks
                            ' before casting, because a text cell cannot be cast to
                            ' DataGridViewComboBoxCell.
                            Me.DGVConnections.Rows(index).Cells("Type") = New DataGridViewTextBoxCell
                            Me.DGVConnections.Rows(index).Cells("Type").Value = resManager.GetString("Electrical")
                            Me.DGVConnections.Rows(index).Cells("Type").Tag = "Electrical"
                        Else

                            AddConnectionTypeDGV()
                            Me.DGVConnections.Rows(index).Cells("Type").Value = oType.ConnectionType
                            Me.DGVConnections.Rows(index).Cells("Type").Tag = "Hydraulic"

                        End If

                    Catch ex As Exception
                        ' If anything above throws, the row falls back to the localized Pressure
                        ' text.
                        Me.DGVConnections.Rows(index).Cells("Type").Value = resManager.GetString("Pressure")
                    End Try

                    ' CheckLayer creates the layer in the drawing when it is missing and returns
                    ' whether it already existed. Both branches then add the name to the layer
                    ' list if it is absent, so the list gets it either way; the call matters for
                    ' creating the layer.
                    If Not (CheckLayer(acDoc, oType.Layer.ToString, oType.ConnectionLineColor.ToString, oType.LineWeight)) Then
                        If Not (Me.ConnectionLayer.Items.Contains(oType.Layer)) Then
                            Me.ConnectionLayer.Items.Add(oType.Layer)
                        End If
                    ElseIf Not (Me.ConnectionLayer.Items.Contains(oType.Layer)) Then
                        Me.ConnectionLayer.Items.Add(oType.Layer)
                    End If

                    ' Loads the pattern into the drawing from the add-in's .lin files if it is not
                    ' there yet; AddLinePattern reads the drawing table afterwards.
                    LoadLineType(oType.LinePattern, acDoc)

                    Me.DGVConnections.Rows(index).Cells("ConnectionLayer").Value = oType.Layer
                    ' Colours are stored as the text BYLAYER or as an OLE colour integer in text
                    ' form. For example "255" becomes Color.Red through ColorTranslator.FromOle,
                    ' because OLE order puts red in the low byte.
                    If oType.ConnectionLineColor.ToString.ToUpper = "BYLAYER" Then
                        Me.DGVConnections.Rows(index).Cells("Color").Value = oType.ConnectionLineColor.ToString.ToUpper
                    Else
                        Me.DGVConnections.Rows(index).Cells("Color").Value = System.Drawing.ColorTranslator.FromOle(Integer.Parse(oType.ConnectionLineColor))
                        ocolor = System.Drawing.ColorTranslator.FromOle(Integer.Parse(oType.ConnectionLineColor))
                        Dim str_color = ocolor.R & "," & ocolor.G & "," & ocolor.B

                    End If
                    Me.DGVConnections.Rows(index).Cells("ConnectionScale").Value = oType.LineTypeScale
                    ' The BYLAYER test must come first, since CDbl("BYLAYER") would throw in
                    ' GetLineWeightIndex. Stored weights are numbers from LineWeightMetric
                    ' whatever the unit (see GetLineWeightFromDrpdown), so the lookup uses
                    ' isMetric True and returns the dropdown item at the matched index. For
                    ' example, stored "0.25" shows as "0.25 mm" or "0.010 inch", depending on
                    ' which list is loaded.
                    If oType.LineWeight.ToString.ToUpper = "BYLAYER" Then
                        Me.DGVConnections.Rows(index).Cells("ConnectionLineWeight").Value = "BYLAYER"
                    Else
                        Me.DGVConnections.Rows(index).Cells("ConnectionLineWeight").Value = Me.GetLineWeightIndex(oType.LineWeight, True)
                    End If
                    ' The weight cell's Tag carries the ApplicationID, and SaveConnectionLines
                    ' reads it back only from there, so this Tag must survive any change made to
                    ' the cell.
                    Me.DGVConnections.Rows(index).Cells("ConnectionLineWeight").Tag = oType.ApplicationID
                    ' A pattern not yet in LineTypDict is loaded into the drawing and given a
                    ' preview entry before the lookup below, which would otherwise throw
                    ' KeyNotFoundException.
                    If Not (Me.LineTypDict.ContainsKey(oType.LinePattern.ToUpper)) Then
                        LoadLineType(oType.LinePattern.ToUpper, acDoc)
                        AddLinePattern(oType)
                    End If

                    ' If the display string is not among the column items, the first item is shown
                    ' instead.
                    If Me.LineTypDict.ContainsKey(oType.LinePattern.ToUpper) AndAlso Me.ConnectionLineType.Items.Contains(LineTypDict(oType.LinePattern.ToUpper)) Then
                        Me.DGVConnections.Rows(index).Cells("ConnectionLineType").Value = LineTypDict(oType.LinePattern.ToUpper)
                    Else
                        Me.DGVConnections.Rows(index).Cells("ConnectionLineType").Value = Me.ConnectionLineType.Items(0)
                    End If

                    Me.TempConnectionColl.Add(oType.InternalName, oType)

                    ' Only these six internal names get a real ISO checkbox; every other row gets
                    ' an empty read-only text cell instead.
                    If oType.InternalName.ToUpper = "PRESSURE" Or oType.InternalName.ToUpper = "DRAIN" Or oType.InternalName.ToUpper = "TANK" Or oType.InternalName.ToUpper = "PILOT" Or oType.InternalName.ToUpper = "SUCTION" Or oType.InternalName.ToUpper = "WORKING" Then

                        ' Setting this value raises CellValueChanged for column 8, so
                        ' DGVConnections_CellValueChanged runs for this row at once. When the
                        ' value is True, that handler replaces the layer, line type, colour and
                        ' weight set above with the ISO values and locks the cells.
                        Me.DGVConnections.Rows(index).Cells("ISO").Value = oType.IsISOChecked
                        If oType.IsISOChecked = True Then
                            Me.DGVConnections.Rows(index).Cells("ConnectionName").ReadOnly = True
                            Me.DGVConnections.Rows(index).Cells("ConnectionLineType").ReadOnly = True
                            Me.DGVConnections.Rows(index).Cells("ConnectionLineWeight").ReadOnly = True
                            Me.DGVConnections.Rows(index).Cells("ConnectionScale").ReadOnly = True
                            Me.DGVConnections.Rows(index).Cells("Color").ReadOnly = True
                            Me.DGVConnections.Rows(index).Cells("ConnectionLayer").ReadOnly = True
                        End If
                        ' Standard rows have a locked Type cell that shows ConnectionTypeName when
                        ' it is one of the Type items, and otherwise the first item.
                        Me.DGVConnections.Rows(index).Cells("Type").ReadOnly = True
                        If Me.Type.Items.Contains(oType.ConnectionTypeName) Then
                            Me.DGVConnections.Rows(index).Cells("Type").Value = oType.ConnectionTypeName
                        Else
                            Me.DGVConnections.Rows(index).Cells("Type").Value = Me.Type.Items(0)
                        End If

                    Else '****Hide combobox that is not connectable in export-component
                        Dim ocelltext As New DataGridViewTextBoxCell
                        ocelltext.Value = ""
                        Me.DGVConnections.Rows(index).Cells("ISO") = ocelltext
                        Me.DGVConnections.Rows(index).Cells("ISO").ReadOnly = True
                    End If
                Next
            End If
            Isloadcomplete = True
            ' Clears the highlight; DGVConnections_SelectionChanged decides which row shows
            ' dropdown arrows.
            Me.DGVConnections.ClearSelection()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, msgCaption)
        End Try
    End Sub
    ''' <summary>
    ''' Builds the preview string for one linetype already in the drawing's table, inserts it just
    ''' before the trailing Others item, and adds it to LineTypDict. It reads MdiActiveDocument
    ''' rather than the document given to LoadConnectionLines, so the two must be the same drawing.
    ''' If no record matches the name, nothing is added.
    ''' </summary>
    Private Sub AddLinePattern(ByVal oconn As ConnectionConfig.ConnectionType)
        Dim sFont As Font = New Font("Microsoft Sans Serif", 8.25)
        Dim oTextSize As Size = TextRenderer.MeasureText("_______", sFont)
        Dim rFlagSize As New Size
        Dim LineDesc As String
        Dim nCount As Integer

        Dim acDoc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
            Try
                acLineTypeTbl = acTrans.GetObject(acDoc.Database.LinetypeTableId, OpenMode.ForRead)

                For Each acObjId As ObjectId In acLineTypeTbl
                    acLineTypeTblRec = acTrans.GetObject(acObjId, OpenMode.ForRead)

                    If acLineTypeTblRec.Name.ToUpper = oconn.LinePattern.ToUpper Then
                        nCount = acLineTypeTblRec.Comments.Length - 1
                        LineDesc = String.Empty
                        ' rFlagSize starts at zero width, so the loop runs at least once unless
                        ' Comments is empty; it walks Comments backwards in the same way as
                        ' PopulateLayerAndLineType.
                        While rFlagSize.Width <= oTextSize.Width AndAlso nCount >= 0
                            LineDesc = acLineTypeTblRec.Comments(nCount) + LineDesc
                            nCount = nCount - 1
                            rFlagSize = TextRenderer.MeasureText(LineDesc, sFont)
                        End While
                        ' Count - 1 keeps Others as the last item.
                        Me.ConnectionLineType.Items.Insert(Me.ConnectionLineType.Items.Count - 1, LineDesc + "  " + acLineTypeTblRec.Name.ToUpper)
                        Me.LineTypDict.Add(acLineTypeTblRec.Name.ToUpper, LineDesc + "  " + acLineTypeTblRec.Name.ToUpper)
                        Exit For
                    End If
                Next
                acTrans.Commit()
            Catch ex As Exception
                acTrans.Abort()
            End Try
        End Using
        sFont.Dispose()
    End Sub

    ''' <summary>
    ''' Resets the Type column to the five localized hydraulic type names; the items belong to the
    ''' column, so every combo cell in it is affected.
    ''' </summary>
    Private Sub AddConnectionTypeDGV()
        Me.Type.Items.Clear()
        Me.Type.Items.Add(resManager.GetString("Pressure"))
        Me.Type.Items.Add(resManager.GetString("Tank"))
        Me.Type.Items.Add(resManager.GetString("Pilot"))
        Me.Type.Items.Add(resManager.GetString("Drain"))
        Me.Type.Items.Add(resManager.GetString("Suction"))

    End Sub
    ''' <summary>
    ''' Converts every row's weight text from one unit's list to the other's by index. For example,
    ''' "0.25 mm" with fromUnit "mm" is index 8 and becomes "0.010 inch" with ToUnit "inch". BYLAYER
    ''' stays BYLAYER as index 0, and unmatched text also falls to index 0 and so becomes BYLAYER.
    ''' Unit text is compared upper-cased with "MM"; any other text means inches.
    ''' </summary>
    Public Sub UpdateConnectionLines(ByVal ToUnit As String, ByVal fromUnit As String)
        Dim index As Integer
        ' The dropdown list is swapped first from oImperial, so ImperialUnit must already hold the
        ' target unit.
        SetLineWeightDropdownlist(oImperial)

        For nRow As Integer = 0 To DGVConnections.RowCount - 1 'update linewidt value as per unit change
            index = GetLineWeightIndex(CStr(DGVConnections.Rows(nRow).Cells("ConnectionLineWeight").Value), fromUnit)
            Me.DGVConnections.Rows(nRow).Cells("ConnectionLineWeight").Value = Me.GetLineWeightByIndex(index, ToUnit)
        Next
    End Sub

    ''' <summary>
    ''' Case-insensitive search of the hidden InternalName column. oindex receives the first
    ''' matching row, or 0 when nothing matches, so callers must check the return value before using
    ''' it.
    ''' </summary>
    Private Function ExitsInDataGrid(ByVal InternalName As String, ByRef oindex As Integer) As Boolean
        Dim nRowCount As Integer = Me.DGVConnections.RowCount - 1
        oindex = 0
        For nRow As Integer = 0 To nRowCount
            If Me.DGVConnections.Rows(nRow).Cells("InternalName").Value.ToString.ToUpper = InternalName.ToUpper Then
                oindex = nRow
                Return True
            End If
        Next

        Return False

    End Function
    Private Function ExitsinDataTable(ByVal otemptable As System.Data.DataTable, ByVal InternalName As String) As Boolean
        For nRow As Integer = 0 To otemptable.Rows.Count - 1
            ' Column 8 of the defaults table holds the internal name, the same value the reset
            ' handler writes into InternalName.
            If otemptable.Rows(nRow).Item(8).ToString.ToUpper = InternalName.ToUpper Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Check the line is available in Connection type Class , it will delete lines
    ''' </summary>
    ''' <param name="oConnData"></param>
    ''' <remarks></remarks>
    Private Sub DeleteConnectionLines(ByRef oConnData As ConnectionConfig.Connections)
        Dim oindex As Integer
        ' Walking from the end keeps the unvisited indexes stable when a deletion shortens
        ' ConnectionTypes.
        For nIndex As Integer = oConnData.ConnectionTypes.Count - 1 To 0 Step -1
            If Not (ExitsInDataGrid(oConnData.ConnectionTypes(nIndex).InternalName, oindex)) Then
                oConnData.DeleteConnectionType(oConnData.ConnectionTypes(nIndex).InternalName)
            End If
        Next
    End Sub
    Private Sub DeleteConnectionLines(ByVal tempData As System.Data.DataTable)
        ' Removes grid rows whose internal name is absent from the defaults table; counting down
        ' keeps the remaining indexes valid as RemoveAt shifts later rows.
        For nIndex As Integer = DGVConnections.RowCount - 1 To 0 Step -1
            If Not (ExitsinDataTable(tempData, CStr(DGVConnections.Rows(nIndex).Cells("InternalName").Value))) Then
                Me.DGVConnections.Rows.RemoveAt(nIndex)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Works in two passes. First, when the last load completed, types missing from the grid are
    ''' deleted from oConnData. Then
    ''' each grid row either updates its existing type, matched by InternalName, or is added as a
    ''' new one. Any exception ends the save with a message and leaves oConnData partly updated.
    ''' </summary>
    Public Sub SaveConnectionLines(ByRef oConnData As ConnectionConfig.Connections)
        Try
            If Not (oConnData Is Nothing) Then
                If Isloadcomplete Then Me.DeleteConnectionLines(oConnData)
                For nRow As Integer = 0 To DGVConnections.RowCount - 1
                    If oConnData.ConnectionExists(CStr(DGVConnections.Rows(nRow).Cells("InternalName").Value)) Then

                        For nIndex As Integer = 0 To oConnData.ConnectionTypes.Count - 1

                            If oConnData.ConnectionTypes(nIndex).InternalName = DGVConnections.Rows(nRow).Cells("InternalName").Value Then

                                oConnData.ConnectionTypes(nIndex).ConnectionTypeName = CStr(Me.DGVConnections.Rows(nRow).Cells("ConnectionName").Value)
                                ' For electrical rows this stores the localized Electrical text
                                ' shown in the cell.
                                oConnData.ConnectionTypes(nIndex).ConnectionType = CStr(Me.DGVConnections.Rows(nRow).Cells("Type").Value)
                                oConnData.ConnectionTypes(nIndex).InternalName = CStr(Me.DGVConnections.Rows(nRow).Cells("InternalName").Value)
                                Dim oColor As Color
                                Try
                                    ' The colour cell holds either the string BYLAYER or a Color.
                                    ' A Color whose Name is "0", as Color.Empty has, is also saved
                                    ' as BYLAYER. Other colours become an OLE integer (Color.Red
                                    ' saves as 255). If this step throws, the previous colour
                                    ' stays.
                                    If Me.DGVConnections.Rows(nRow).Cells("Color").Value.ToString = "BYLAYER" Then
                                        oConnData.ConnectionTypes(nIndex).ConnectionLineColor = "BYLAYER"
                                    ElseIf DGVConnections.Rows(nRow).Cells("Color").Value.Name = "0" Then
                                        oConnData.ConnectionTypes(nIndex).ConnectionLineColor = "BYLAYER"
                                    Else
                                        oColor = CType(Me.DGVConnections.Rows(nRow).Cells("Color").Value, System.Drawing.Color)
                                        oConnData.ConnectionTypes(nIndex).ConnectionLineColor = System.Drawing.ColorTranslator.ToOle(oColor)
                                    End If

                                Catch ex As Exception
                                End Try

                                ' Turns the displayed string back into a linetype name by
                                ' searching LineTypDict values; when none matches, the type's
                                ' previous LinePattern is kept.
                                For Each ostr In LineTypDict
                                    If (ostr.Value = DGVConnections.Rows(nRow).Cells("ConnectionLineType").Value) Then
                                        oConnData.ConnectionTypes(nIndex).LinePattern = ostr.Key
                                        Exit For
                                    End If
                                Next

                                ' BYLAYER is stored as text; any other weight goes through
                                ' GetLineWeightFromDrpdown and is stored as the text of a
                                ' LineWeightMetric number.
                                If Me.DGVConnections.Rows(nRow).Cells("ConnectionLineWeight").Value.ToString = "BYLAYER" Then
                                    oConnData.ConnectionTypes(nIndex).LineWeight = "BYLAYER"
                                Else
                                    oConnData.ConnectionTypes(nIndex).LineWeight = CStr(GetLineWeightFromDrpdown(CStr(Me.DGVConnections.Rows(nRow).Cells("ConnectionLineWeight").Value)))
                                End If
                                ' The ApplicationID comes from the weight cell's Tag, set during
                                ' load and reset.
                                oConnData.ConnectionTypes(nIndex).ApplicationID = DGVConnections.Rows(nRow).Cells("ConnectionLineWeight").Tag
                                oConnData.ConnectionTypes(nIndex).Layer = CStr(Me.DGVConnections.Rows(nRow).Cells("ConnectionLayer").Value)
                                oConnData.ConnectionTypes(nIndex).LineTypeScale = Me.DGVConnections.Rows(nRow).Cells("ConnectionScale").Value
                                Dim oString As String = Me.DGVConnections.Rows(nRow).Cells("InternalName").Value
                                ' Only the six standard rows have a checkbox cell; every other row
                                ' has an empty text cell, so its ISO flag is forced to False.
                                If oString.ToUpper = "PRESSURE" Or oString.ToUpper = "DRAIN" Or oString.ToUpper = "TANK" Or oString.ToUpper = "PILOT" Or oString.ToUpper = "SUCTION" Or oString.ToUpper = "WORKING" Then

                                    oConnData.ConnectionTypes(nIndex).IsISOChecked = DGVConnections.Rows(nRow).Cells("ISO").Value
                                Else
                                    oConnData.ConnectionTypes(nIndex).IsISOChecked = False
                                End If

                                Exit For

                            End If
                        Next

                    Else ' new added line 
                        ' Rows not found in oConnData, such as those the reset handler appends,
                        ' become new ConnectionType objects.
                        Dim ootype As New ConnectionConfig.ConnectionType
                        ootype.InternalName = Me.DGVConnections.Rows(nRow).Cells("InternalName").Value
                        ootype.ConnectionTypeName = CStr(Me.DGVConnections.Rows(nRow).Cells("ConnectionName").Value)
                        ootype.ConnectionType = CStr(Me.DGVConnections.Rows(nRow).Cells("Type").Value)

                        ootype.Layer = CStr(Me.DGVConnections.Rows(nRow).Cells("ConnectionLayer").Value)
                        Dim oColor As Color
                        If Me.DGVConnections.Rows(nRow).Cells("Color").Value.ToString = "BYLAYER" Then
                            ootype.ConnectionLineColor = "BYLAYER"
                        Else
                            oColor = CType(Me.DGVConnections.Rows(nRow).Cells("Color").Value, System.Drawing.Color)
                            ootype.ConnectionLineColor = System.Drawing.ColorTranslator.ToOle(oColor)
                        End If

                        Dim oFlag As Boolean = False
                        For Each ostr In LineTypDict
                            If (ostr.Value = DGVConnections.Rows(nRow).Cells("ConnectionLineType").Value) Then
                                ootype.LinePattern = ostr.Key
                                oFlag = True
                                Exit For
                            End If
                        Next
                        ' When the display string is not in LineTypDict, the name is taken as the
                        ' text after the last space, so "____  DASHED2" gives "DASHED2".
                        If oFlag = False Then
                            ootype.LinePattern = DGVConnections.Rows(nRow).Cells("ConnectionLineType").Value.ToString.Substring(DGVConnections.Rows(nRow).Cells("ConnectionLineType").Value.ToString.LastIndexOf(" ") + 1)
                        End If

                        If DGVConnections.Rows(nRow).Cells("ConnectionLineWeight").Value = "BYLAYER" Then
                            ' Written as "ByLAYER"; LoadConnectionLines upper-cases before
                            ' comparing, so it reads back as BYLAYER.
                            ootype.LineWeight = "ByLAYER"
                        Else
                            ootype.LineWeight = CStr(GetLineWeightFromDrpdown(CStr(Me.DGVConnections.Rows(nRow).Cells("ConnectionLineWeight").Value)))
                        End If
                        ootype.ApplicationID = DGVConnections.Rows(nRow).Cells("ConnectionLineWeight").Tag
                        ootype.LineTypeScale = Me.DGVConnections.Rows(nRow).Cells("ConnectionScale").Value
                        ' New rows always start with ISO off.
                        ootype.IsISOChecked = False
                        oConnData.AddConnectionType(ootype)
                    End If
                Next

            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, msgCaption)
        End Try
    End Sub
    ''' <summary>
    ''' Makes sure a layer exists in the drawing. It returns True when a layer whose name equals
    ''' LayerName is already in the table. Otherwise it creates the layer with the given colour and
    ''' a weight chosen from LayerWeight, and returns False. PORT_SYM and DEFPOINTS are never
    ''' created and return False. On any failure the transaction is aborted, nothing is added, and
    ''' the result is False.
    ''' </summary>
    Shared Function CheckLayer(ByVal acDoc As Document, ByVal LayerName As String, ByVal LayerColor As String, ByVal LayerWeight As String) As Boolean
        Dim Flag As Boolean = False
        Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
            Try
                ' Returning here leaves the Using block without Commit, so the transaction is
                ' disposed uncommitted; nothing had been changed.
                If LayerName.ToUpper = "PORT_SYM" Or LayerName.ToUpper = "DEFPOINTS" Then
                    Return Flag
                Else
                    Dim acLyrTbl As LayerTable
                    acLyrTbl = acTrans.GetObject(acDoc.Database.LayerTableId, OpenMode.ForRead)

                    Dim acLyrTblRec As LayerTableRecord
                    For Each acObjId As ObjectId In acLyrTbl
                        acLyrTblRec = acTrans.GetObject(acObjId, OpenMode.ForRead)
                        If acLyrTblRec.Name = LayerName Then
                            Flag = True
                            Exit For
                        End If
                    Next

                    If Not Flag Then
                        ' The table was opened for read; UpgradeOpen switches it to write before
                        ' Add.
                        acLyrTbl.UpgradeOpen()

                        Dim oColor As Autodesk.AutoCAD.Colors.Color

                        acLyrTblRec = New LayerTableRecord

                        acLyrTblRec.Name = LayerName

                        ' Colour text other than BYLAYER is an OLE integer that GetRGB splits into
                        ' bytes with red lowest: "255" gives R 255, G 0, B 0, and "65280" gives G
                        ' 255.
                        If LayerColor.ToUpper = "BYLAYER" Then
                            oColor = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByLayer, 255)
                        Else
                            Dim nR As Integer = CInt(LayerColor)
                            Dim R As Byte = GetRGB(nR, 1)
                            Dim nG As Integer = CInt(LayerColor)
                            Dim G As Byte = GetRGB(nG, 2)
                            Dim nB As Integer = CInt(LayerColor)
                            Dim B As Byte = GetRGB(nB, 3)
                            oColor = Autodesk.AutoCAD.Colors.Color.FromRgb(R, G, B)
                        End If

                        If Not oColor.IsByLayer Then acLyrTblRec.Color = oColor

                        ' Any weight other than the text "9999" gives the new layer
                        ' ByLineWeightDefault, and only "9999" gives ByLayer; the weight number
                        ' itself is not applied.
                        If Not (LayerWeight.ToUpper = "9999") Then
                            acLyrTblRec.LineWeight = LineWeight.ByLineWeightDefault
                        Else
                            acLyrTblRec.LineWeight = LineWeight.ByLayer
                        End If
                        acLyrTbl.Add(acLyrTblRec)

                        ' The new record has to be registered with the transaction so that Commit
                        ' writes it.
                        acTrans.AddNewlyCreatedDBObject(acLyrTblRec, True)
                    End If
                End If
                acTrans.Commit()
            Catch ex As Exception
                acTrans.Abort()
            End Try
        End Using
        Return Flag
    End Function

    ''' <summary>
    ''' Extracts one byte of an OLE colour integer: Num 1 divides by 1, Num 2 by 256 and Num 3 by
    ''' 65536, then the low eight bits are kept. For 3368703 (0x3366FF), Num 1 gives 255, Num 2
    ''' gives 102 and Num 3 gives 51.
    ''' </summary>
    Private Shared Function GetRGB(ByRef RGBVal As Integer, ByRef Num As Short) As Integer
        'RGBVal : accept the Color long value from AutoCAD
        'Num : 1 indicates Red, 2 indicates Green, 3 indicates Blue

        If Num > 0 And Num < 4 And RGBVal > -1 And RGBVal < 16777216 Then
            GetRGB = CInt(RGBVal \ CLng(256 ^ (Num - 1)) And 255)
        Else
            GetRGB = GetRGB(((RGBVal Mod 16777216) + 16777216) Mod 16777216, Num)
        End If

    End Function
    ''' <summary>
    ''' Loads a linetype into the drawing when its table lacks the upper-case name, trying
    ''' HyDrawiso.lin first and HyDraw.lin if that throws. It returns True when the linetype was
    ''' already present or a load returned normally, and False when both loads fail or anything else
    ''' throws. It never touches LineTypDict or the dropdown; callers do that.
    ''' </summary>
    Private Function LoadLineType(ByVal LineTypeName As String, ByVal acDoc As Document) As Boolean
        Dim acLineTypTbl As LinetypeTable

        Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
            Try
                acLineTypTbl = acTrans.GetObject(acDoc.Database.LinetypeTableId, OpenMode.ForRead)
                If Not (acLineTypTbl.Has(LineTypeName.ToUpper)) Then
                    Try
                        acDoc.Database.LoadLineTypeFile(LineTypeName.ToUpper, "HyDrawiso.lin")
                    Catch
                        acDoc.Database.LoadLineTypeFile(LineTypeName.ToUpper, "HyDraw.lin")
                    End Try

                End If
                acTrans.Commit()
                Return True
            Catch ex As Exception
                acTrans.Abort()
                Return False
            End Try
        End Using


    End Function
    ''' <summary>
    ''' Method to update default Conneciton line in DataGrid and AutoCAD Dwg file if ISO check is true
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub BtnReset_Click(sender As Object, e As EventArgs) Handles BtnReset.Click
        ' Nothing happens unless the user confirms with OK.
        If MsgBox(resManager.GetString("ThisWillRestoreAllTheDefaultLineProperties"), MsgBoxStyle.OkCancel, msgCaption) = MsgBoxResult.Ok Then
            Try

                Dim oHydrawClass As New TalvaBex.HyDrawGenData
                ' Runs before the defaults are read, so the table fetched below reflects whatever
                ' this call changes.
                oHydrawClass.UpdateConnectionLineAsperISO()
                oHydrawClass.Dispose()

                ' Columns of the defaults table as used below: 1 display name, 2 layer, 3 colour
                ' text, 4 linetype name, 5 weight (9999 shown as BYLAYER), 6 application id, 7
                ' flag for replacing the displayed name, 8 internal name. If the fetch throws,
                ' oData stays Nothing and the grid is left untouched.
                Dim oData As System.Data.DataTable = Nothing
                Dim oClass As New TalvaBex.ConnectionLineData
                Try
                    If (oImperial) Then
                        oData = oClass.GetConnectionTypes(HyDrawSystem.Utilities.EnumUnitType.imperial)
                    Else
                        oData = oClass.GetConnectionTypes(HyDrawSystem.Utilities.EnumUnitType.metric)
                    End If

                Catch ex As Exception
                End Try
                oClass.Dispose()
                oClass = Nothing

                Dim index As Integer
                Me.DGVConnections.ClearSelection()
                ' Maps a connection display name to a linetype that LoadLineType could not load,
                ' for the closing message. Keys are display names, so a later failure with the same
                ' display name replaces the earlier entry.
                Dim otemp As New Dictionary(Of String, String)
                Dim acDoc As Document = Core.Application.DocumentManager.MdiActiveDocument
                If Not (oData Is Nothing) Then
                    ' Rows missing from the defaults are removed first, so the loop below only
                    ' updates or appends.
                    Me.DeleteConnectionLines(oData)

                    For nRow As Integer = 0 To oData.Rows.Count - 1

                        ' There are three paths. A standard row with ISO on keeps its locked ISO
                        ' values and gets only a new Tag and perhaps a name. A standard row with
                        ' ISO off, or any other existing row, gets layer, weight, type, colour,
                        ' name and line type from the defaults. An unknown internal name becomes a
                        ' new row.
                        If ExitsInDataGrid(oData.Rows(nRow).Item(8).ToString, index) Then
                            Select Case oData.Rows(nRow).Item(8).ToString.ToUpper
                                Case "PRESSURE".ToUpper, "DRAIN".ToUpper, "TANK".ToUpper, "PILOT".ToUpper, "SUCTION".ToUpper, "WORKING".ToUpper
                                    If Me.DGVConnections.Rows(index).Cells("ISO").Value = True Then
                                        Me.DGVConnections.Rows(index).Cells("ConnectionLineWeight").Tag = oData.Rows(nRow).Item(6)

                                        If oData.Rows(nRow).Item(7) = True Then
                                            Me.DGVConnections.Rows(index).Cells("ConnectionName").Value = oData.Rows(nRow).Item(1)
                                        End If
                                    Else

                                        If Not (IsDBNull(oData.Rows(nRow).Item(2))) Then

                                            ' CheckLayer creates the default layer in the drawing
                                            ' if needed; both branches make sure the name is in
                                            ' the layer list before the cell is set, because a
                                            ' combo cell's value is expected to be one of its
                                            ' items.
                                            If Not (Me.CheckLayer(acDoc, oData.Rows(nRow).Item(2), oData.Rows(nRow).Item(3), oData.Rows(nRow).Item(5))) Then
                                                If Not (Me.ConnectionLayer.Items.Contains(oData.Rows(nRow).Item(2))) Then
                                                    Me.ConnectionLayer.Items.Add(oData.Rows(nRow).Item(2))
                                                End If
                                            ElseIf Not (Me.ConnectionLayer.Items.Contains(oData.Rows(nRow).Item(2))) Then
                                                Me.ConnectionLayer.Items.Add(oData.Rows(nRow).Item(2))
                                            End If
                                            Me.DGVConnections.Rows(index).Cells("ConnectionLayer").Value = oData.Rows(nRow).Item(2)
                                        End If
                                        If oData.Rows(nRow).Item(5) = 9999 Then
                                            Me.DGVConnections.Rows(index).Cells("ConnectionLineWeight").Value = "BYLAYER"
                                        Else
                                            ' Not(oImperial) matches the database weight against
                                            ' the current unit's numbers, whereas
                                            ' LoadConnectionLines always matches against the
                                            ' metric list.
                                            Me.DGVConnections.Rows(index).Cells("ConnectionLineWeight").Value = GetLineWeightIndex(oData.Rows(nRow).Item(5), Not (oImperial))
                                        End If

                                        Me.DGVConnections.Rows(index).Cells("ConnectionLineWeight").Tag = oData.Rows(nRow).Item(6)

                                        If oData.Rows(nRow).Item(6) = 1 Then

                                            ' A fresh combo cell replaces whatever was there,
                                            ' because an earlier electrical setting may have left
                                            ' a text cell. The value is then reset to Pressure, so
                                            ' the row's previous hydraulic type is not kept.
                                            Me.DGVConnections.Rows(index).Cells("Type") = New DataGridViewComboBoxCell
                                            CType(Me.DGVConnections.Rows(index).Cells("Type"), DataGridViewComboBoxCell).DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
                                            AddConnectionTypeDGV()
                                            Me.DGVConnections.Rows(index).Cells("Type").Value = resManager.GetString("Pressure")
                                            Me.DGVConnections.Rows(index).Cells("Type").Tag = "Hydraulic"
                                            Me.DGVConnections.Rows(index).Cells("Type").ReadOnly = False

                                        ElseIf oData.Rows(nRow).Item(6) = 3 Then

                                            ' Electrical rows get a locked text cell tagged
                                            ' Electrical.
                                            Me.DGVConnections.Rows(index).Cells("Type") = New DataGridViewTextBoxCell
                                            Me.DGVConnections.Rows(index).Cells("Type").Value = resManager.GetString("Electrical")
                                            Me.DGVConnections.Rows(index).Cells("Type").ReadOnly = True
                                            Me.DGVConnections.Rows(index).Cells("Type").Tag = "Electrical"
                                        Else
                                            Me.DGVConnections.Rows(index).Cells("Type") = New DataGridViewComboBoxCell
                                            CType(Me.DGVConnections.Rows(index).Cells("Type"), DataGridViewComboBoxCell).DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
                                            AddConnectionTypeDGV()
                                            Me.DGVConnections.Rows(index).Cells("Type").Value = resManager.GetString("Pressure")
                                            Me.DGVConnections.Rows(index).Cells("Type").Tag = "Hydraulic"
                                            Me.DGVConnections.Rows(index).Cells("Type").ReadOnly = False
                                        End If
                                        ' BYLAYER and BYBLOCK colours both display as BYLAYER;
                                        ' anything else is parsed as an OLE integer.
                                        If oData.Rows(nRow).Item(3).ToString.ToUpper = "BYLAYER" Or oData.Rows(nRow).Item(3) = "BYBLOCK" Then
                                            Me.DGVConnections.Rows(index).Cells("Color").Value = "BYLAYER"
                                        Else
                                            Me.DGVConnections.Rows(index).Cells("Color").Value = System.Drawing.ColorTranslator.FromOle(Integer.Parse(oData.Rows(nRow).Item(3)))
                                        End If
                                        ' Item 7 True means the default display name replaces the
                                        ' grid's name; False keeps the user's name.
                                        If oData.Rows(nRow).Item(7) = True Then
                                            Me.DGVConnections.Rows(index).Cells("ConnectionName").Value = oData.Rows(nRow).Item(1)
                                        End If
                                        ' When the linetype loads, the row shows its LineTypDict
                                        ' string if one exists. Otherwise it shows the bare
                                        ' upper-case name, registered in LineTypDict and inserted
                                        ' before Others so the cell can hold it.
                                        If Me.LoadLineType(oData.Rows(nRow).Item(4).ToString.ToUpper, Core.Application.DocumentManager.MdiActiveDocument) Then
                                            If Me.LineTypDict.ContainsKey(oData.Rows(nRow).Item(4).ToString.ToUpper) Then
                                                Me.DGVConnections.Rows(index).Cells("ConnectionLineType").Value = LineTypDict(oData.Rows(nRow).Item(4).ToString.ToUpper)
                                            Else
                                                Me.LineTypDict.Add(oData.Rows(nRow).Item(4).ToString.ToUpper, oData.Rows(nRow).Item(4).ToString.ToUpper)
                                                Me.ConnectionLineType.Items.Insert(Me.ConnectionLineType.Items.Count - 1, oData.Rows(nRow).Item(4).ToString.ToUpper)
                                                Me.DGVConnections.Rows(index).Cells("ConnectionLineType").Value = oData.Rows(nRow).Item(4).ToString.ToUpper
                                            End If

                                        Else
                                            otemp(CStr(oData.Rows(nRow).Item(1))) = oData.Rows(nRow).Item(4).ToString.ToUpper

                                        End If

                                    End If
                                ' Non-standard existing rows get the same refresh as a standard
                                ' row with ISO off; their ISO cell stays the empty text cell.
                                Case Else
                                    If Not (IsDBNull(oData.Rows(nRow).Item(2))) Then

                                        If Not (Me.CheckLayer(acDoc, oData.Rows(nRow).Item(2), oData.Rows(nRow).Item(3), oData.Rows(nRow).Item(5))) Then
                                            If Not (Me.ConnectionLayer.Items.Contains(oData.Rows(nRow).Item(2))) Then
                                                Me.ConnectionLayer.Items.Add(oData.Rows(nRow).Item(2))
                                            End If
                                        ElseIf Not (Me.ConnectionLayer.Items.Contains(oData.Rows(nRow).Item(2))) Then
                                            Me.ConnectionLayer.Items.Add(oData.Rows(nRow).Item(2))
                                        End If
                                        Me.DGVConnections.Rows(index).Cells("ConnectionLayer").Value = oData.Rows(nRow).Item(2)
                                    End If

                                    If oData.Rows(nRow).Item(5) = 9999 Then
                                        Me.DGVConnections.Rows(index).Cells("ConnectionLineWeight").Value = "BYLAYER"
                                    Else
                                        Me.DGVConnections.Rows(index).Cells("ConnectionLineWeight").Value = GetLineWeightIndex(oData.Rows(nRow).Item(5), Not (oImperial))
                                    End If
                                    Me.DGVConnections.Rows(index).Cells("ConnectionLineWeight").Tag = oData.Rows(nRow).Item(6)

                                    If oData.Rows(nRow).Item(6) = 1 Then

                                        Me.DGVConnections.Rows(index).Cells("Type") = New DataGridViewComboBoxCell
                                        CType(Me.DGVConnections.Rows(index).Cells("Type"), DataGridViewComboBoxCell).DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
                                        AddConnectionTypeDGV()
                                        Me.DGVConnections.Rows(index).Cells("Type").Value = resManager.GetString("Pressure")
                                        Me.DGVConnections.Rows(index).Cells("Type").Tag = "Hydraulic"
                                        Me.DGVConnections.Rows(index).Cells("Type").ReadOnly = False

                                    ElseIf oData.Rows(nRow).Item(6) = 3 Then

                                        Me.DGVConnections.Rows(index).Cells("Type") = New DataGridViewTextBoxCell
                                        Me.DGVConnections.Rows(index).Cells("Type").Value = resManager.GetString("Electrical")
                                        Me.DGVConnections.Rows(index).Cells("Type").ReadOnly = True
                                        Me.DGVConnections.Rows(index).Cells("Type").Tag = "Electrical"
                                    Else
                                        Me.DGVConnections.Rows(index).Cells("Type") = New DataGridViewComboBoxCell
                                        CType(Me.DGVConnections.Rows(index).Cells("Type"), DataGridViewComboBoxCell).DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
                                        AddConnectionTypeDGV()
                                        Me.DGVConnections.Rows(index).Cells("Type").Value = resManager.GetString("Pressure")
                                        Me.DGVConnections.Rows(index).Cells("Type").Tag = "Hydraulic"
                                        Me.DGVConnections.Rows(index).Cells("Type").ReadOnly = False
                                    End If

                                    If oData.Rows(nRow).Item(3).ToString.ToUpper = "BYLAYER" Or oData.Rows(nRow).Item(3) = "BYBLOCK" Then
                                        Me.DGVConnections.Rows(index).Cells("Color").Value = "BYLAYER"
                                    Else
                                        Me.DGVConnections.Rows(index).Cells("Color").Value = System.Drawing.ColorTranslator.FromOle(Integer.Parse(oData.Rows(nRow).Item(3)))
                                    End If

                                    If oData.Rows(nRow).Item(7) = True Then
                                        Me.DGVConnections.Rows(index).Cells("ConnectionName").Value = oData.Rows(nRow).Item(1)
                                    End If
                                    If Me.LoadLineType(oData.Rows(nRow).Item(4).ToString.ToUpper, Core.Application.DocumentManager.MdiActiveDocument) Then
                                        If Me.LineTypDict.ContainsKey(oData.Rows(nRow).Item(4).ToString.ToUpper) Then
                                            Me.DGVConnections.Rows(index).Cells("ConnectionLineType").Value = LineTypDict(oData.Rows(nRow).Item(4).ToString.ToUpper)
                                        Else
                                            Me.LineTypDict.Add(oData.Rows(nRow).Item(4).ToString.ToUpper, oData.Rows(nRow).Item(4).ToString.ToUpper)
                                            Me.ConnectionLineType.Items.Insert(Me.ConnectionLineType.Items.Count - 1, oData.Rows(nRow).Item(4).ToString.ToUpper)
                                            Me.DGVConnections.Rows(index).Cells("ConnectionLineType").Value = oData.Rows(nRow).Item(4).ToString.ToUpper
                                        End If
                                    Else
                                        otemp(CStr(oData.Rows(nRow).Item(1))) = oData.Rows(nRow).Item(4).ToString.ToUpper
                                    End If
                            End Select
                        Else

                            ' Appends a row for a default whose InternalName is not in the grid;
                            ' the scale starts at 1.
                            index = Me.DGVConnections.Rows.Add()
                            Me.DGVConnections.Rows(index).Cells("InternalName").Value = oData.Rows(nRow).Item(8).ToString
                            Me.DGVConnections.Rows(index).Cells("ConnectionName").Value = oData.Rows(nRow).Item(1)

                            If Not (IsDBNull(oData.Rows(nRow).Item(2))) Then

                                ' Here the name is added to the list only when CheckLayer created
                                ' the layer; an existing layer that the list left out (such as a
                                ' hidden one) makes the cell fall back to the first layer item.
                                If Not (Me.CheckLayer(acDoc, oData.Rows(nRow).Item(2), oData.Rows(nRow).Item(3), oData.Rows(nRow).Item(5))) Then
                                    If Not (Me.ConnectionLayer.Items.Contains(oData.Rows(nRow).Item(2))) Then
                                        Me.ConnectionLayer.Items.Add(oData.Rows(nRow).Item(2))
                                    End If
                                End If

                                If Me.ConnectionLayer.Items.Contains(oData.Rows(nRow).Item(2)) Then
                                    Me.DGVConnections.Rows(index).Cells("ConnectionLayer").Value = oData.Rows(nRow).Item(2)
                                Else
                                    Me.DGVConnections.Rows(index).Cells("ConnectionLayer").Value = Me.ConnectionLayer.Items(0)
                                End If
                            End If

                            If oData.Rows(nRow).Item(3).ToString.ToUpper = "BYLAYER" Or oData.Rows(nRow).Item(3) = "BYBLOCK" Then
                                Me.DGVConnections.Rows(index).Cells("Color").Value = "BYLAYER"
                            Else
                                Me.DGVConnections.Rows(index).Cells("Color").Value = System.Drawing.ColorTranslator.FromOle(Integer.Parse(oData.Rows(nRow).Item(3)))
                            End If
                            Me.DGVConnections.Rows(index).Cells("ConnectionScale").Value = 1

                            If oData.Rows(nRow).Item(5) = 9999 Then
                                Me.DGVConnections.Rows(index).Cells("ConnectionLineWeight").Value = "BYLAYER"
                            Else
                                Me.DGVConnections.Rows(index).Cells("ConnectionLineWeight").Value = GetLineWeightIndex(oData.Rows(nRow).Item(5), Not (oImperial))
                            End If
                            Me.DGVConnections.Rows(index).Cells("ConnectionLineWeight").Tag = oData.Rows(nRow).Item(6)

                            If Me.LoadLineType(oData.Rows(nRow).Item(4).ToString.ToUpper, Core.Application.DocumentManager.MdiActiveDocument) Then
                                If Me.LineTypDict.ContainsKey(oData.Rows(nRow).Item(4).ToString.ToUpper) Then
                                    Me.DGVConnections.Rows(index).Cells("ConnectionLineType").Value = LineTypDict(oData.Rows(nRow).Item(4).ToString.ToUpper)
                                Else
                                    ' On this path the bare name is also put into LineTypDict,
                                    ' mapped to itself, so SaveConnectionLines can turn it back
                                    ' into a linetype name.
                                    Me.LineTypDict.Add(oData.Rows(nRow).Item(4).ToString.ToUpper, oData.Rows(nRow).Item(4).ToString.ToUpper)
                                    Me.ConnectionLineType.Items.Insert(Me.ConnectionLineType.Items.Count - 1, oData.Rows(nRow).Item(4).ToString.ToUpper)
                                    Me.DGVConnections.Rows(index).Cells("ConnectionLineType").Value = oData.Rows(nRow).Item(4).ToString.ToUpper
                                End If

                            Else
                                ' An unloadable linetype shows the first item and is recorded for
                                ' the message.
                                Me.DGVConnections.Rows(index).Cells("ConnectionLineType").Value = Me.ConnectionLineType.Items(0)
                                otemp(oData.Rows(nRow).Item(1).ToString) = oData.Rows(nRow).Item(4).ToString.ToUpper

                            End If

                            If oData.Rows(nRow).Item(6) = 1 Then
                                Me.DGVConnections.Rows(index).Cells("Type") = New DataGridViewComboBoxCell
                                CType(Me.DGVConnections.Rows(index).Cells("Type"), DataGridViewComboBoxCell).DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
                                AddConnectionTypeDGV()
                                Me.DGVConnections.Rows(index).Cells("Type").Value = resManager.GetString("Pressure")

                                Me.DGVConnections.Rows(index).Cells("Type").Tag = "Hydraulic"
                                Me.DGVConnections.Rows(index).Cells("Type").ReadOnly = False
                            ElseIf oData.Rows(nRow).Item(6) = 3 Then

                                Me.DGVConnections.Rows(index).Cells("Type") = New DataGridViewTextBoxCell

                                Me.DGVConnections.Rows(index).Cells("Type").Value = resManager.GetString("Electrical")
                                Me.DGVConnections.Rows(index).Cells("Type").ReadOnly = True
                                Me.DGVConnections.Rows(index).Cells("Type").Tag = "Electrical"
                            Else
                                Me.DGVConnections.Rows(index).Cells("Type") = New DataGridViewComboBoxCell
                                CType(Me.DGVConnections.Rows(index).Cells("Type"), DataGridViewComboBoxCell).DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
                                AddConnectionTypeDGV()
                                Me.DGVConnections.Rows(index).Cells("Type").Value = resManager.GetString("Pressure")
                                Me.DGVConnections.Rows(index).Cells("Type").Tag = "Hydraulic"
                                Me.DGVConnections.Rows(index).Cells("Type").ReadOnly = False
                            End If
                            ' Appended rows never get an ISO checkbox.
                            Dim ocelltext As New DataGridViewTextBoxCell
                            ocelltext.Value = ""
                            Me.DGVConnections.Rows(index).Cells("ISO") = ocelltext
                            Me.DGVConnections.Rows(index).Cells("ISO").ReadOnly = True

                        End If
                    Next
                End If
                ' The message lists the distinct missing linetypes in one quoted, comma-separated
                ' group, then the affected connection names.
                If (otemp.Count > 0) Then
                    Dim ostr As String = resManager.GetString("FollowingLineTypesAreNotExist")
                    Dim builderstr As String = Nothing
                    Dim builder As String = Nothing
                    For Each st As String In otemp.Values.Distinct
                        ' builderstr starts as Nothing, and VB's = treats Nothing as equal to
                        ' String.Empty, so the first linetype takes the opening-quote branch.
                        If builderstr = String.Empty Then
                            builderstr = "'" & st
                        Else
                            builderstr = builderstr & "," & st
                        End If
                    Next
                    builderstr = builderstr & "'"
                    ' For names P, Q and R this builds 'P,Q followed by a space, the localized And
                    ' text and R, then the closing quote; a single name gives 'P'.
                    For nCount As Integer = 0 To otemp.Keys.Count - 1
                        If nCount = 0 Then
                            builder = "'" & otemp.Keys(nCount)
                        ElseIf nCount = otemp.Count - 1 Then
                            builder = builder & " " & resManager.GetString("And") & otemp.Keys(nCount)
                        Else
                            builder = builder & "," & otemp.Keys(nCount)
                        End If
                    Next
                    builder = builder & "'"
                    MsgBox(ostr + Environment.NewLine + builderstr + " " + resManager.GetString("ForConnectionLine") + Environment.NewLine + builder + ".")
                End If
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.OkOnly, msgCaption)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Returns the OLE integer of the named layer's colour, matching the name case-insensitively.
    ''' If no layer matches or an exception occurs, lColor keeps its default Color value.
    ''' </summary>
    Private Function GetColorByLayer(ByVal LayerName As String) As Integer
        Dim lColor As System.Drawing.Color
        Dim acDoc As Document = Core.Application.DocumentManager.MdiActiveDocument

        Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
            Try
                Dim acLyrTbl As LayerTable
                acLyrTbl = acTrans.GetObject(acDoc.Database.LayerTableId, OpenMode.ForRead)

                For Each acObjId As ObjectId In acLyrTbl
                    Dim acLyrTblRec As LayerTableRecord
                    acLyrTblRec = acTrans.GetObject(acObjId, OpenMode.ForRead)
                    If acLyrTblRec.Name.ToUpper = LayerName.ToUpper Then
                        lColor = acLyrTblRec.Color.ColorValue
                        Exit For
                    End If
                Next
                acTrans.Commit()
            Catch ex As Exception
                acTrans.Abort()
            End Try
        End Using
        Return CInt(System.Drawing.ColorTranslator.ToOle(lColor))
    End Function
    ''' <summary>
    ''' Finds the index of a display string such as "0.25 mm" or "0.010 inch" in the list for the
    ''' given unit text; "MM" in any case selects metric, and any other text selects imperial. No
    ''' match returns 0, the BYLAYER index.
    ''' </summary>
    Private Function GetLineWeightIndex(ByVal value As String, ByVal oUnitText As String) As Integer
        If oUnitText.ToUpper = "MM" Then
            For nIndex As Integer = 0 To LineWeightMetric.Length - 1
                If value.Equals(LineWeightMetricWithMM(nIndex)) Then
                    Return nIndex
                End If
            Next
            Return 0
        Else
            For nIndex As Integer = 0 To LineWeightImperial.Length - 1
                If value.Equals(LineWeightImperialwithINCH(nIndex)) Then
                    Return nIndex
                End If
            Next
            Return 0

        End If

    End Function
    ''' <summary>
    ''' Reverse of the lookup above; index must be 0 to 24, or the array access throws.
    ''' </summary>
    Private Function GetLineWeightByIndex(ByVal index As Integer, ByVal oUnitText As String) As String

        If oUnitText.ToUpper = "MM" Then
            Return (LineWeightMetricWithMM(index))
        Else

            Return (LineWeightImperialwithINCH(index))
        End If
    End Function
    ''' <summary>
    ''' Matches a numeric weight string against one number list from index 1 up, comparing as Double
    ''' so "0.250" matches "0.25", and returns the dropdown item at that index. The item comes from
    ''' whichever list SetLineWeightDropdownlist loaded, so a metric match for 0.25 returns "0.010
    ''' inch" when the dropdown is imperial. Unmatched values give item 1, the zero weight.
    ''' CDbl("BYLAYER") throws, which is why callers test for BYLAYER first.
    ''' </summary>
    Private Function GetLineWeightIndex(ByVal value As String, Optional isMetric As Boolean = True) As String
        If (isMetric) Then
            For nIndex As Integer = 1 To Me.LineWeightMetric.Length - 1
                If CDbl(value).Equals(CDbl(Me.LineWeightMetric(nIndex))) Then
                    Return (Me.ConnectionLineWeight.Items(nIndex))
                End If
            Next

            Return (Me.ConnectionLineWeight.Items(1))
        Else

            For nIndex As Integer = 1 To Me.LineWeightImperial.Length - 1
                If CDbl(value).Equals(CDbl(Me.LineWeightImperial(nIndex))) Then
                    Return (Me.ConnectionLineWeight.Items(nIndex))
                End If
            Next

            Return (Me.ConnectionLineWeight.Items(1))
        End If

    End Function
    ''' <summary>
    ''' Rounds to three decimals, then matches against the current unit's number list; 0.2504 rounds
    ''' to 0.25 and returns item 8. No match returns item 0, BYLAYER.
    ''' </summary>
    Private Function GetLineWeight(ByVal value As Double) As String
        Dim nIndex As Integer = 0
        value = Math.Round(value, 3)
        If Not (oImperial) Then
            For index As Integer = 1 To Me.LineWeightMetric.Length - 1
                If value.Equals(CDbl(Me.LineWeightMetric(index))) Then
                    nIndex = index
                    Return (Me.ConnectionLineWeight.Items(nIndex))

                End If
            Next
        Else
            For index As Integer = 1 To Me.LineWeightImperial.Length - 1
                If value.Equals(CDbl(Me.LineWeightImperial(index))) Then
                    nIndex = index
                    Return (Me.ConnectionLineWeight.Items(nIndex))

                End If
            Next

        End If
        Return (Me.ConnectionLineWeight.Items(nIndex))
    End Function

    ''' <summary>
    ''' Turns a dropdown string back into a number. In both branches the number is read from
    ''' LineWeightMetric at the matched index, so imperial "0.010 inch" (index 8) yields 0.25, the
    ''' same as "0.25 mm". Stored weights are therefore values from the metric list, which matches
    ''' how LoadConnectionLines reads them back with isMetric True. An unmatched string gives 0, and
    ''' BYLAYER would match index 0 and throw in CDbl, so callers handle it first.
    ''' </summary>
    Private Function GetLineWeightFromDrpdown(ByVal value As String) As Double
        If Not (oImperial) Then
            For index As Integer = 0 To Me.LineWeightMetricWithMM.Length - 1
                If value.Equals(Me.LineWeightMetricWithMM(index)) Then

                    Return (CDbl(Me.LineWeightMetric(index)))

                End If
            Next
            Return (CDbl(Me.LineWeightMetric(1)))

        Else
            For index As Integer = 0 To Me.LineWeightImperialwithINCH.Length - 1
                If value.Equals(Me.LineWeightImperialwithINCH(index)) Then
                    Return (CDbl(Me.LineWeightMetric(index)))
                End If
            Next

            Return (CDbl(Me.LineWeightMetric(1)))

        End If
    End Function
    ''' <summary>
    ''' Must be set before LoadConnectionLines and UpdateConnectionLines, which read oImperial to
    ''' choose the weight list.
    ''' </summary>
    Public WriteOnly Property ImperialUnit As Boolean

        Set(value As Boolean)
            oImperial = value
            If Not (oImperial) Then
                oUnit = "mm"
            Else
                oUnit = "inch"

            End If

        End Set
    End Property
    ''' <summary>
    ''' Both jumper images sit at the same point, so switching their visibility swaps the picture;
    ''' the size box is disabled while None is checked.
    ''' </summary>
    Private Sub ChkNoJumper_CheckedChanged(sender As Object, e As EventArgs) Handles ChkNoJumper.CheckedChanged
        If ChkNoJumper.Checked Then
            TxtJumperSize.Enabled = False
            ImageLjump.Visible = False
            ImageNjump.Visible = True
        Else
            TxtJumperSize.Enabled = True
            ImageLjump.Visible = True
            ImageNjump.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Blank, non-numeric, zero or negative text shows a message and puts focus back in the box.
    ''' The &gt; 0 test runs only after IsNumeric has passed, and VB converts the text to a number
    ''' for the comparison: "0.05" passes, while "0" and "-1" get the greater-than-zero message.
    ''' </summary>
    Private Sub TxtJumperSize_Leave(sender As Object, e As EventArgs) Handles TxtJumperSize.Leave
        If String.IsNullOrEmpty(Trim(TxtJumperSize.Text)) Then
            MsgBox(resManager.GetString("JumperSizeCannotBeBlank"), MsgBoxStyle.OkOnly, msgCaption)
            TxtJumperSize.Focus()
        ElseIf Not IsNumeric(TxtJumperSize.Text) Then
            MsgBox(resManager.GetString("JumperSizeShouldBeNumericValue"), MsgBoxStyle.OkOnly, msgCaption)
            TxtJumperSize.Focus()
        ElseIf Not (TxtJumperSize.Text > 0) Then
            MsgBox(resManager.GetString("JumperSizeShouldBeGreaterThanZero"), MsgBoxStyle.OkOnly, msgCaption)
            TxtJumperSize.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Same checks and messages as the jumper size box, for the dot size.
    ''' </summary>
    Private Sub TxtDotSize_Leave(sender As Object, e As EventArgs) Handles TxtDotSize.Leave
        If String.IsNullOrEmpty(Trim(TxtDotSize.Text)) Then
            MsgBox(resManager.GetString("DotSizeCannotBeBlank"), MsgBoxStyle.OkOnly, msgCaption)
            TxtDotSize.Focus()
        ElseIf Not IsNumeric(TxtDotSize.Text) Then
            MsgBox(resManager.GetString("DotSizeShouldBeNumericValue"), MsgBoxStyle.OkOnly, msgCaption)
            TxtDotSize.Focus()
        ElseIf Not (TxtDotSize.Text > 0) Then
            MsgBox(resManager.GetString("DotSizeShouldBeGreaterThanZero"), MsgBoxStyle.OkOnly, msgCaption)
            TxtDotSize.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Checking ISO on a standard row sets the layer by internal name, sets line type, colour and
    ''' weight to BYLAYER, and locks every editable cell; unchecking unlocks everything except name
    ''' and type. The handler also runs when code sets the ISO value, as LoadConnectionLines does.
    ''' Exceptions, such as a missing BYLAYER key in LineTypDict, are swallowed.
    ''' </summary>
    Private Sub DGVConnections_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles DGVConnections.CellValueChanged
        Try
            ' Column 8 is ISO once AddColorColumn has inserted ConnectionLineType at index 2;
            ' RowIndex -1 is the header.
            If (Me.DGVConnections.Rows.Count > 0 AndAlso e.ColumnIndex = 8 And e.RowIndex <> -1) Then
                ' Non-standard rows hold a text cell in this column, so the cast throws there and
                ' the Catch ends the handler without changes.
                Dim checkcell As DataGridViewCheckBoxCell = CType(Me.DGVConnections.Rows(e.RowIndex).Cells("ISO"), DataGridViewCheckBoxCell)

                Dim CheckValue As Boolean = CBool(checkcell.Value)
                If CheckValue = True Then


                    Dim InternalName = CStr(Me.DGVConnections.Rows(e.RowIndex).Cells("InternalName").Value)
                    Select Case InternalName.ToUpper

                        Case "PRESSURE".ToUpper, "DRAIN".ToUpper, "TANK".ToUpper, "PILOT".ToUpper, "SUCTION".ToUpper, "WORKING".ToUpper
                            If (InternalName.ToUpper = "PRESSURE") Then

                                ' TANK and SUCTION both map to ISO_LIN_RES.
                                Me.DGVConnections.Rows(e.RowIndex).Cells("ConnectionLayer").Value = "ISO_LIN_PRE"

                            ElseIf (InternalName.ToUpper = "DRAIN") Then


                                Me.DGVConnections.Rows(e.RowIndex).Cells("ConnectionLayer").Value = "ISO_LIN_DRA"


                            ElseIf (InternalName.ToUpper = "TANK") Then

                                Me.DGVConnections.Rows(e.RowIndex).Cells("ConnectionLayer").Value = "ISO_LIN_RES"

                            ElseIf InternalName.ToUpper = "PILOT" Then

                                Me.DGVConnections.Rows(e.RowIndex).Cells("ConnectionLayer").Value = "ISO_LIN_CON"

                            ElseIf InternalName.ToUpper = "SUCTION" Then

                                Me.DGVConnections.Rows(e.RowIndex).Cells("ConnectionLayer").Value = "ISO_LIN_RES"

                            ElseIf InternalName.ToUpper = "WORKING" Then

                                Me.DGVConnections.Rows(e.RowIndex).Cells("ConnectionLayer").Value = "ISO_LIN_WOR"

                            End If


                            ' Relies on BYLAYER having been in the drawing's linetype table when
                            ' PopulateLayerAndLineType ran.
                            Me.DGVConnections.Rows(e.RowIndex).Cells("ConnectionLineType").Value = LineTypDict("BYLAYER")
                            Me.DGVConnections.Rows(e.RowIndex).Cells("Color").Value = "BYLAYER"
                            Me.DGVConnections.Rows(e.RowIndex).Cells("ConnectionLineWeight").Value = "BYLAYER"
                            Me.DGVConnections.Rows(e.RowIndex).Cells("ConnectionName").ReadOnly = True
                            Me.DGVConnections.Rows(e.RowIndex).Cells("ConnectionLineType").ReadOnly = True
                            Me.DGVConnections.Rows(e.RowIndex).Cells("ConnectionLineWeight").ReadOnly = True
                            Me.DGVConnections.Rows(e.RowIndex).Cells("ConnectionScale").ReadOnly = True
                            Me.DGVConnections.Rows(e.RowIndex).Cells("Color").ReadOnly = True
                            Me.DGVConnections.Rows(e.RowIndex).Cells("ConnectionLayer").ReadOnly = True
                            Me.DGVConnections.Rows(e.RowIndex).Cells("Type").ReadOnly = True

                    End Select
                ElseIf CheckValue = False Then

                    Dim InternalName = CStr(Me.DGVConnections.Rows(e.RowIndex).Cells("InternalName").Value)
                    Select Case InternalName.ToUpper

                        Case "PRESSURE".ToUpper, "DRAIN".ToUpper, "TANK".ToUpper, "PILOT".ToUpper, "SUCTION".ToUpper, "WORKING".ToUpper
                            ' Name and type stay locked even with ISO off, matching how
                            ' LoadConnectionLines sets up standard rows.
                            Me.DGVConnections.Rows(e.RowIndex).Cells("ConnectionName").ReadOnly = True
                            Me.DGVConnections.Rows(e.RowIndex).Cells("Type").ReadOnly = True
                            Me.DGVConnections.Rows(e.RowIndex).Cells("ConnectionLineType").ReadOnly = False
                            Me.DGVConnections.Rows(e.RowIndex).Cells("ConnectionLineWeight").ReadOnly = False
                            Me.DGVConnections.Rows(e.RowIndex).Cells("ConnectionScale").ReadOnly = False
                            Me.DGVConnections.Rows(e.RowIndex).Cells("Color").ReadOnly = False
                            Me.DGVConnections.Rows(e.RowIndex).Cells("ConnectionLayer").ReadOnly = False

                    End Select

                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Shows dropdown arrows only on the current row and hides them on all others. Type cells
    ''' tagged Electrical are text cells, so they are only marked read-only rather than cast to
    ''' combo cells.
    ''' </summary>
    Private Sub DGVConnections_SelectionChanged(sender As Object, e As EventArgs) Handles DGVConnections.SelectionChanged

        If (Me.DGVConnections.RowCount > 0) Then
            Dim orow As DataGridViewRow = Me.DGVConnections.CurrentRow
            For Each orow In DGVConnections.Rows

                If orow.Index = DGVConnections.CurrentRow.Index Then

                    CType(orow.Cells("ConnectionLineWeight"), DataGridViewComboBoxCell).DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
                    CType(orow.Cells("ConnectionLayer"), DataGridViewComboBoxCell).DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
                    CType(orow.Cells("ConnectionLineType"), DataGridViewComboBoxCell).DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
                    If orow.Cells("Type").Tag = "Electrical" Then CType(orow.Cells("Type"), DataGridViewTextBoxCell).ReadOnly = True Else _
                        CType(orow.Cells("Type"), DataGridViewComboBoxCell).DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
                Else
                    CType(orow.Cells("ConnectionLineWeight"), DataGridViewComboBoxCell).DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
                    CType(orow.Cells("ConnectionLayer"), DataGridViewComboBoxCell).DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
                    CType(orow.Cells("ConnectionLineType"), DataGridViewComboBoxCell).DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
                    If orow.Cells("Type").Tag = "Electrical" Then CType(orow.Cells("Type"), DataGridViewTextBoxCell).ReadOnly = True Else _
                       CType(orow.Cells("Type"), DataGridViewComboBoxCell).DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Forces every combo editor to DropDownList, so typed text cannot become a value outside the
    ''' items.
    ''' </summary>
    Private Sub DGVConnections_EditingControlShowing(ByVal sender As Object, ByVal e As DataGridViewEditingControlShowingEventArgs) Handles DGVConnections.EditingControlShowing

        If (TypeOf e.Control Is ComboBox) Then
            Dim cb As ComboBox = CType(e.Control, ComboBox)

            cb.DropDownStyle = ComboBoxStyle.DropDownList
            ' Column 2 is ConnectionLineType. The grid reuses its editing control, so the handler
            ' is removed before it is added, leaving one subscription; the item height is doubled
            ' for this editor.
            If Me.DGVConnections.CurrentCell.ColumnIndex = 2 Then
                Dim Combo = CType(e.Control, ComboBox)
                RemoveHandler Combo.SelectionChangeCommitted, New EventHandler(AddressOf ComboBox_SelectionChangeCommitted)
                AddHandler Combo.SelectionChangeCommitted, New EventHandler(AddressOf ComboBox_SelectionChangeCommitted)
                cb.ItemHeight = cb.ItemHeight * 2
            End If
            ' Only clears the local reference; the editing control itself is untouched.
            cb = Nothing
            Exit Sub
        End If
    End Sub


    ''' <summary>
    ''' Each of these checkbox handlers copies its box's state straight into the matching outil
    ''' property.
    ''' </summary>
    Private Sub chkCircuitType_CheckedChanged(sender As Object, e As EventArgs) Handles chkCircuitType.CheckedChanged
        If chkCircuitType.Checked Then
            outil.CircuitType = True
        Else
            outil.CircuitType = False
        End If
    End Sub

    Private Sub chkGridSquare_CheckedChanged(sender As Object, e As EventArgs) Handles chkGridSquare.CheckedChanged
        If chkGridSquare.Checked Then
            outil.GridSquare = True
        Else
            outil.GridSquare = False
        End If
    End Sub

    Private Sub chkAutoInsert_CheckedChanged(sender As Object, e As EventArgs) Handles chkAutoInsert.CheckedChanged
        If chkAutoInsert.Checked Then
            outil.AutoInsert = True
        Else
            outil.AutoInsert = False
        End If
    End Sub


    ''' <summary>
    ''' Acts only when the committed item is Others. It opens AutoCAD's linetype dialog and, on OK,
    ''' reads the chosen record. A name already in LineTypDict selects its existing string, and
    ''' BYBLOCK selects the first item. Any other name gets a preview built from its Comments, as in
    ''' PopulateLayerAndLineType, which is added to the column, to this editor and to LineTypDict,
    ''' and then selected.
    ''' </summary>
    Private Sub ComboBox_SelectionChangeCommitted(sender As Object, e As EventArgs)
        Dim sFont As Font = New Font("Microsoft Sans Serif", 8.25)
        Dim oTextSize As Size = TextRenderer.MeasureText("_______", sFont)
        Dim rFlagSize As New Size
        Dim Combo = CType(sender, ComboBox)

        If Combo.SelectedItem.ToString = resManager.GetString("Others") Then
            Dim oLinetypeDialog As New Autodesk.AutoCAD.Windows.LinetypeDialog()
            Dim oResult As System.Windows.Forms.DialogResult
            Dim LineDesc As String
            oResult = oLinetypeDialog.ShowDialog()
            If oResult = System.Windows.Forms.DialogResult.OK Then
                Dim acLineTyp As Object
                acLineTyp = oLinetypeDialog.Linetype

                ' Read-only use of the record; Commit just closes the transaction.
                Using acTrans As OpenCloseTransaction = Core.Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartOpenCloseTransaction
                    Try
                        acLineTypeTblRec = acTrans.GetObject(acLineTyp, OpenMode.ForRead)
                        If Me.LineTypDict.ContainsKey(acLineTypeTblRec.Name.ToUpper) Then
                            Combo.SelectedItem = LineTypDict(acLineTypeTblRec.Name.ToUpper)
                        ElseIf acLineTypeTblRec.Name.ToUpper = "BYBLOCK" Then
                            Combo.SelectedIndex = 0
                        Else
                            Dim nCount As Integer = acLineTypeTblRec.Comments.Length - 1

                            LineDesc = String.Empty
                            While rFlagSize.Width <= oTextSize.Width AndAlso nCount >= 0
                                LineDesc = acLineTypeTblRec.Comments(nCount) + LineDesc
                                nCount = nCount - 1
                                rFlagSize = TextRenderer.MeasureText(LineDesc, sFont)
                            End While
                            Me.ConnectionLineType.Items.Insert(Me.ConnectionLineType.Items.Count - 1, LineDesc + "  " + acLineTypeTblRec.Name.ToUpper)
                            ' The column insert above has already grown the column by one, so
                            ' Count - 2 is the slot just before Others in this editor, which still
                            ' has the old count. With four linetypes plus Others, the column goes
                            ' from 5 to 6 items, the editor gets the new string at 4, and index 4
                            ' is selected.
                            Combo.Items.Insert(Me.ConnectionLineType.Items.Count - 2, LineDesc + "  " + acLineTypeTblRec.Name.ToUpper)
                            Me.LineTypDict.Add(acLineTypeTblRec.Name.ToUpper, LineDesc + "  " + acLineTypeTblRec.Name.ToUpper)
                            Combo.SelectedIndex = Me.ConnectionLineType.Items.Count - 2
                        End If
                        acTrans.Commit()
                    Catch
                        acTrans.Abort()
                    End Try
                End Using

            End If
        End If
    End Sub
#End Region

End Class
