Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Drawing
Imports HyDrawControls
Imports System.Resources
Imports HyDrawCAD2024_Utility
Imports System.Windows.Forms
Imports VestLocalization

Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Windows


''' <summary>
''' Loads a connection configuration into a grid, lets the user edit each connection's name, type,
''' layer, line type, scale, weight, colour and ISO flag, and writes the rows back to the same
''' configuration object. ImperialUnit must be set before LoadConnectionLines runs, because the unit
''' decides which weight labels are loaded and how stored weights are matched. LoadConnectionLines
''' fills the layer and line type drop-downs from the drawing and adds the colour, ISO and line type
''' columns before it adds any row. LineTypDict, the shared ConnectionLineType items and the
''' parallel weight arrays convert between stored values and the text shown, for loading, saving,
''' reset and the cell events alike. The reset button rebuilds rows from the library table, creating
''' missing layers and loading missing line types in the active drawing.
''' </summary>
Public Class ConnectionAppCtl
    ''' <summary>
    ''' Maps an uppercase line type name to the exact text shown in the line type drop-down
    ''' (preview, two spaces, name). SaveConnectionLines searches its values to turn a chosen item
    ''' back into a name, so any item a row can hold needs an entry here. Dictionary.Add throws if a
    ''' name is registered twice.
    ''' </summary>
    Dim LineTypDict As New Dictionary(Of String, String)
    Public acLineTypeTbl As LinetypeTable
    Public acLineTypeTblRec As LinetypeTableRecord
    ''' <summary>
    ''' Line type column created in code rather than in the designer. AddColorColumn inserts it at
    ''' column index 2, and its Items list is shared by every row, with the localized Others entry
    ''' kept last.
    ''' </summary>
    Public WithEvents ConnectionLineType As New DataGridViewComboBoxColumn
    ''' <summary>
    ''' Set through ImperialUnit. It picks the inch or mm tables in LoadConnectionLines,
    ''' UpdateConnectionLines, GetLineWeight, GetLineWeightFromDrpdown and the reset.
    ''' </summary>
    Private oImperial As Boolean
    Private oUnit As String = "inch"

    Dim Isloadcomplete As Boolean = False
    ''' <summary>
    ''' The four weight arrays are parallel: the same index means the same weight in each, and index
    ''' 0 is BYLAYER. For example, index 8 is "0.25", "0.010", "0.25 mm" and "0.010 inch", which is
    ''' how a label is converted between units by position.
    ''' </summary>
    Dim LineWeightMetric() As String = {"BYLAYER", "0.00", "0.05", "0.09", "0.13", "0.15", "0.18", "0.20", "0.25", "0.30", "0.35", "0.40", "0.50", "0.53", "0.60", "0.70", "0.80", "0.90", "1.00", "1.06", "1.20", "1.40", "1.58", "2.00", "2.11"}
    Dim LineWeightImperial() As String = {"BYLAYER", "0.00", "0.002", "0.004", "0.005", "0.006", "0.007", "0.008", "0.010", "0.012", "0.014", "0.016", "0.020", "0.021", "0.024", "0.028", "0.031", "0.035", "0.039", "0.042", "0.047", "0.055", "0.062", "0.079", "0.083"}
    ''' <summary>
    ''' These labelled lists are what the weight drop-down shows. Lookups compare against them with
    ''' exact string equality, so a cell value must match these texts character for character.
    ''' </summary>
    Dim LineWeightMetricWithMM() As String = {"BYLAYER", "0.00 mm", "0.05 mm", "0.09 mm", "0.13 mm", "0.15 mm", "0.18 mm", "0.20 mm", "0.25 mm", "0.30 mm", "0.35 mm", "0.40 mm", "0.50 mm", "0.53 mm", "0.60 mm", "0.70 mm", "0.80 mm", "0.90 mm", "1.00 mm", "1.06 mm", "1.20 mm", "1.40 mm", "1.58 mm", "2.00 mm", "2.11 mm"}
    Dim LineWeightImperialwithINCH() As String = {"BYLAYER", "0.00 inch", "0.002 inch", "0.004 inch", "0.005 inch", "0.006 inch", "0.007 inch", "0.008 inch", "0.010 inch", "0.012 inch", "0.014 inch", "0.016 inch", "0.020 inch", "0.021 inch", "0.024 inch", "0.028 inch", "0.031 inch", "0.035 inch", "0.039 inch", "0.042 inch", "0.047 inch", "0.055 inch", "0.062 inch", "0.079 inch", "0.083 inch"}

    Dim resManager As ResManager
    Dim msgCaption As String

    ''' <summary>
    ''' Added by AddColorColumn under the name "Color". Its cells hold either a System.Drawing.Color
    ''' or the string "BYLAYER".
    ''' </summary>
    Dim ColColorPick As New ColorPickerCombo.ColorPickerColumn


    ''' <summary>
    ''' Connections shown by the last LoadConnectionLines call, keyed by internal name and rebuilt
    ''' on each load.
    ''' </summary>
    Dim TempConnectionColl As Dictionary(Of String, ConnectionConfig.ConnectionType)
    Dim outil As New Settings
    Public Sub New()
        InitializeComponent()
        ' InitializeComponent must run first, because the resource manager calls walk the controls
        ' and tooltips it creates in order to replace their texts with localized ones.
        resManager = New ResManager
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
        resManager.UpdateToolTipFromResourseFile(Me.Controls, Me.ToolTipSettings)
        ' Caption for the reset confirmation box.
        msgCaption = resManager.GetString("HyDrawOptions")

    End Sub

    ''' <summary>
    ''' Fills the layer and line type drop-downs from the given drawing inside one transaction. Any
    ''' exception aborts the transaction and leaves both lists only partly filled, without the
    ''' Others entry.
    ''' </summary>
    Private Sub PopulateLayerAndLineType(ByVal acDoc As Document)
        Dim myFont As New System.Drawing.Font("Microsoft Sans Serif", 8.25)
        Dim text As String = "_______"
        ' initialX is the measured width of seven underscores in the grid font. Each preview grows
        ' until it is wider than this, so every preview takes about the same width in the
        ' drop-down.
        Dim initialX As Size = TextRenderer.MeasureText(text, myFont)
        Dim currentX As New Size
        'Below Combobox items are added in DXF defined order.
        ConnectionLineType.Items.Clear()
        LineTypDict.Clear()
        ConnectionLayer.Items.Clear()
        Dim number_of_spaces As Integer

        Using trans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
            Try
                ' These layers are left out of the layer list, compared in upper case, as are
                ' hidden layers and DEFPOINTS in any case.
                Dim Layers As String() = {"ISO_TEX_DES_EU", "ISO_TEX_DES_US", "ISO_LIN_ASS", "ISO_TEX_IDE", "PORT_SYM"}
                Dim LayerTable As LayerTable = CType(trans.GetObject(acDoc.Database.LayerTableId, OpenMode.ForRead), LayerTable)
                Dim LineTypeTable As LinetypeTable = CType(trans.GetObject(acDoc.Database.LinetypeTableId, OpenMode.ForRead), LinetypeTable)
                Dim LayerTableRecord As LayerTableRecord
                For Each LayerId As ObjectId In LayerTable
                    LayerTableRecord = CType(trans.GetObject(LayerId, OpenMode.ForRead), LayerTableRecord)
                    ' Only visible layers are offered. LoadConnectionLines and the reset add the
                    ' layers of stored connections separately.
                    If Not LayerTableRecord.IsHidden Then
                        If Not Layers.Contains(LayerTableRecord.Name.ToUpperInvariant()) Then
                            If Not LayerTableRecord.Name.ToLowerInvariant = "defpoints" Then
                                ConnectionLayer.Items.Add(LayerTableRecord.Name)
                            End If
                        End If
                    End If
                Next
                For Each LinetTypeTableID As ObjectId In LineTypeTable
                    acLineTypeTblRec = CType(trans.GetObject(LinetTypeTableID, OpenMode.ForRead), LinetypeTableRecord)
                    ' BYBLOCK is never offered as a connection line type;
                    ' ComboBox_SelectionChangeCommitted maps a BYBLOCK pick to the first item.
                    If Not acLineTypeTblRec.Name.ToUpperInvariant() = "ByBlock".ToUpperInvariant Then
                        If Not ConnectionLineType.Items.Contains(acLineTypeTblRec.Name.ToUpperInvariant()) Then
                            If acLineTypeTblRec.Name.ToUpperInvariant() = "BYLAYER" Then
                                currentX.Width = 0
                                Dim linePreview As String = String.Empty

                                ' Underscores are added until the text is wider than initialX.
                                ' Seven underscores measure exactly initialX, so the loop stops
                                ' after the eighth, and BYLAYER and CONTINUOUS show eight
                                ' underscores.
                                While (currentX.Width <= initialX.Width)
                                    linePreview += "_"
                                    currentX = TextRenderer.MeasureText(linePreview, myFont)
                                End While

                                ConnectionLineType.Items.Add(linePreview + "  " + acLineTypeTblRec.Name.ToUpperInvariant())
                                LineTypDict.Add(acLineTypeTblRec.Name.ToUpperInvariant(), linePreview + "  " + acLineTypeTblRec.Name.ToUpperInvariant())
                            ElseIf acLineTypeTblRec.Name.ToUpperInvariant() = "Continuous".ToUpperInvariant() Then
                                currentX.Width = 0
                                Dim linePreview As String = String.Empty

                                While (currentX.Width <= initialX.Width)
                                    linePreview += "_"
                                    currentX = TextRenderer.MeasureText(linePreview, myFont)
                                End While
                                ConnectionLineType.Items.Add(linePreview + "  " + acLineTypeTblRec.Name.ToUpperInvariant())
                                LineTypDict.Add(acLineTypeTblRec.Name.ToUpperInvariant(), linePreview + "  " + acLineTypeTblRec.Name.ToUpperInvariant())
                            ElseIf acLineTypeTblRec.Name.ToUpperInvariant() = "DASHED" Then
                                ' The counter starts at 1 and a space is added whenever it is a
                                ' multiple of 4. This gives three underscores, a space, three
                                ' underscores and so on, until the text is wider than initialX.
                                number_of_spaces = 1
                                currentX.Width = 0
                                Dim linePreview As String = String.Empty

                                While (currentX.Width <= initialX.Width)
                                    If number_of_spaces Mod 4 = 0 Then
                                        linePreview += " "
                                    Else
                                        linePreview += "_"
                                    End If
                                    currentX = TextRenderer.MeasureText(linePreview, myFont)
                                    number_of_spaces = number_of_spaces + 1
                                End While
                                ConnectionLineType.Items.Add(linePreview + "  " + acLineTypeTblRec.Name.ToUpperInvariant())
                                LineTypDict.Add(acLineTypeTblRec.Name.ToUpperInvariant(), linePreview + "  " + acLineTypeTblRec.Name.ToUpperInvariant())
                            Else
                                ' Other line types use their description text as the preview.
                                ' Characters are prepended from its end until the text is wider
                                ' than initialX or the description runs out, so a long description
                                ' shows only its tail and an empty one leaves just the two spaces
                                ' and the name.
                                number_of_spaces = acLineTypeTblRec.Comments.Length - 1
                                Dim linePreview As String = String.Empty
                                currentX.Width = 0

                                While (currentX.Width <= initialX.Width) AndAlso number_of_spaces >= 0
                                    linePreview = acLineTypeTblRec.Comments(number_of_spaces) + linePreview
                                    number_of_spaces = number_of_spaces - 1
                                    currentX = TextRenderer.MeasureText(linePreview, myFont)
                                End While

                                ConnectionLineType.Items.Add(linePreview + "  " + acLineTypeTblRec.Name.ToUpperInvariant())
                                ' The value equals the drop-down item just added, so a lookup from
                                ' the name and the reverse search from the item text find the same
                                ' string.
                                LineTypDict.Add(acLineTypeTblRec.Name.ToUpperInvariant(), linePreview + "  " + acLineTypeTblRec.Name.ToUpperInvariant())
                            End If
                        End If
                    End If
                Next
                'at last additional lintypes are added.


                ConnectionLineType.Items.Add(resManager.GetString("Others"))
                ' The Others entry was added after every name, which is why AddLinePattern and
                ' ComboBox_SelectionChangeCommitted insert new patterns at Count - 1.
                trans.Commit()


            Catch ex As System.Exception
                trans.Abort()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Scales a size given for 96 DPI to the screen's horizontal DPI; at 144 DPI a value of 90
    ''' becomes 135. Callers assign the Double to integer width properties, so any fraction is
    ''' rounded by the implicit conversion.
    ''' </summary>
    Private Function ChangeDimValueAccordingToDPI(Value As Double) As Double
        Dim g As System.Drawing.Graphics
        Dim ScaleFact As Double
        g = Me.CreateGraphics()
        'find scale factor using current DPI with default DPI i.e 96 .
        ScaleFact = g.DpiX / 96
        g.Dispose()
        Return Value * ScaleFact
    End Function
    ''' <summary>
    ''' Adds the colour, ISO and line type columns only when they are absent, so repeated loads
    ''' leave one of each. The resulting column indexes are ConnectionName 0, Type 1,
    ''' ConnectionLineType 2, ConnectionScale 3, ConnectionLayer 4, ConnectionLineWeight 5,
    ''' InternalName 6, Color 7 and ISO 8.
    ''' </summary>
    Private Sub AddColorColumn()
        If Not DGVConnections.Columns.Contains("Color") Then
            ColColorPick.Name = "Color"
            ColColorPick.HeaderText = resManager.GetString("Color")
            DGVConnections.SuspendLayout()
            DGVConnections.Columns.Add(ColColorPick)
            DGVConnections.Columns("Color").Width = ChangeDimValueAccordingToDPI(90)
            DGVConnections.Columns("Color").MinimumWidth = ChangeDimValueAccordingToDPI(90)
            DGVConnections.Columns("Color").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        End If
        If Not DGVConnections.Columns.Contains("ISO") Then
            Dim IsISO As New DataGridViewCheckBoxColumn
            IsISO.Name = "ISO"
            DGVConnections.Columns.Add(IsISO)
            DGVConnections.Columns("ISO").Selected = False
            DGVConnections.Columns("ISO").Width = ChangeDimValueAccordingToDPI(32)
            DGVConnections.Columns("ISO").MinimumWidth = ChangeDimValueAccordingToDPI(25)
        End If

        ' The line type column is inserted only after Color and ISO have been appended, so the
        ' insert at 2 pushes them to 7 and 8. Changing this order would change the numeric indexes
        ' used in DGVConnections_CellValueChanged and DGVConnections_EditingControlShowing.
        If Not DGVConnections.Columns.Contains("ConnectionLineType") Then
            ConnectionLineType.Name = "ConnectionLineType"
            'to preserve the sequnce in datagridview the column is inserted at position 2
            DGVConnections.Columns.Insert(2, ConnectionLineType)
            DGVConnections.Columns("ConnectionLineType").HeaderText = resManager.GetString("LineType")
            DGVConnections.Columns("ConnectionLineType").Selected = False
            DGVConnections.Columns("ConnectionLineType").MinimumWidth = ChangeDimValueAccordingToDPI(160)
            DGVConnections.Columns("ConnectionLineType").Width = ChangeDimValueAccordingToDPI(160)
            ' DGVConnections.Columns("ConnectionLineType") is this same column object, so these
            ' later settings win. The column ends with a width and minimum width of 120 until
            ' LoadConnectionLines raises the minimum to 160 again.
            ConnectionLineType.MinimumWidth = ChangeDimValueAccordingToDPI(120)
            ConnectionLineType.Width = ChangeDimValueAccordingToDPI(120)
            ConnectionLineType.FlatStyle = FlatStyle.Flat
            ConnectionLineType.DropDownWidth = ChangeDimValueAccordingToDPI(130) 'Setting as 130 coz in 1080p monitor 130 is looking good.
            ' DisplayStyle Nothing hides the drop-down arrow; DGVConnections_SelectionChanged
            ' shows it only on the current row.
            ConnectionLineType.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
        End If
    End Sub
    ''' <summary>
    ''' The weight list, drop-downs and columns are all prepared before any row is added, so cell
    ''' values can be set against them. One row is added per connection, in configuration order. Any
    ''' exception, including one from a malformed stored value, ends the load silently and keeps the
    ''' rows added so far.
    ''' </summary>
    Public Sub LoadConnectionLines(ByVal oConnData As ConnectionConfig.Connections, ByVal acDoc As Document)
        Isloadcomplete = False
        Try
            ' The mm unit is forced here for metric; for inch the method relies on ImperialUnit
            ' having set oUnit already.
            If Not oImperial Then oUnit = "mm"
            SetLineWeightDropdownlist(oImperial)
            PopulateLayerAndLineType(acDoc)
            AddColorColumn()
            If Not oConnData Is Nothing Then
                TempConnectionColl = New Dictionary(Of String, ConnectionConfig.ConnectionType)
                For Each oconn As ConnectionConfig.ConnectionType In oConnData.ConnectionTypes
                    Dim row As Integer = DGVConnections.Rows.Add()
                    ' The hidden InternalName cell is the key that saving, reset and the ISO logic
                    ' use to match a row with its configuration entry.
                    DGVConnections.Rows(row).Cells("InternalName").Value = oconn.InternalName
                    DGVConnections.Rows(row).Cells("ConnectionName").Value = oconn.ConnectionTypeName
                    Try
                        ' The type text is renamed on the configuration object itself, which
                        ' TempConnectionColl also keeps, so Tank becomes Reservoir and Pilot
                        ' becomes Control before display.
                        If oconn.ConnectionType = "Tank" Then
                            oconn.ConnectionType = "Reservoir"
                        ElseIf oconn.ConnectionType = "Pilot" Then
                            oconn.ConnectionType = "Control"
                        End If
                        If oconn.ConnectionType Is Nothing Then
                            DGVConnections.Rows(row).Cells("Type").Value = resManager.GetString("Pressure")
                        ElseIf oconn.ApplicationID = 1 Then
                            AddConnectionTypeDGV()
                            DGVConnections.Rows(row).Cells("Type").Value = oconn.ConnectionType
                            DGVConnections.Rows(row).Cells("Type").Tag = "Hydraulic"
                        ElseIf oconn.ApplicationID = 3 Then
                            DGVConnections.Rows(row).Cells("Type") = New DataGridViewTextBoxCell()
                            DGVConnections.Rows(row).Cells("Type").Value = resManager.GetString("Electrical")
                            DGVConnections.Rows(row).Cells("Type").Tag = "Electrical"
                        Else
                            AddConnectionTypeDGV()
                            DGVConnections.Rows(row).Cells("Type").Value = oconn.ConnectionType
                            DGVConnections.Rows(row).Cells("Type").Tag = "Hydraulic"
                        End If
                    Catch ex As System.Exception
                        ' If setting the type fails in any way, the row falls back to the
                        ' localized Pressure.
                        DGVConnections.Rows(row).Cells("Type").Value = resManager.GetString("Pressure")
                    End Try

                    ' Whatever CheckLayer returns, the layer name is added to the drop-down if it
                    ' is missing. CheckLayer also creates the layer in the drawing when it is
                    ' absent, using the stored colour and weight.
                    If Not CheckLayer(acDoc, oconn.Layer.ToString, oconn.ConnectionLineColor.ToString, oconn.LineWeight) Then
                        If Not ConnectionLayer.Items.Contains(oconn.Layer) Then
                            ConnectionLayer.Items.Add(oconn.Layer)
                        End If
                    Else
                        If Not ConnectionLayer.Items.Contains(oconn.Layer) Then
                            ConnectionLayer.Items.Add(oconn.Layer)
                        End If
                    End If
                    ' Loads the pattern from the add-in's .lin files when the drawing lacks it,
                    ' before the grid entry for it is resolved below.
                    LoadLineType(oconn.LinePattern, acDoc)
                    DGVConnections.Rows(row).Cells("ConnectionLayer").Value = oconn.Layer

                    ' Colours are stored as BYLAYER or as an OLE colour integer in text; for
                    ' example, "255" becomes red. Integer.Parse throws on any other text, which
                    ' ends the load.
                    If oconn.ConnectionLineColor.ToString.ToUpperInvariant = "BYLAYER" Then
                        DGVConnections.Rows(row).Cells("Color").Value = oconn.ConnectionLineColor.ToString.ToUpperInvariant

                    Else
                        DGVConnections.Rows(row).Cells("Color").Value = System.Drawing.ColorTranslator.FromOle(Integer.Parse(oconn.ConnectionLineColor))
                    End If
                    DGVConnections.Rows(row).Cells("ConnectionScale").Value = oconn.LineTypeScale
                    If oconn.LineWeight.ToString.ToUpperInvariant = "BYLAYER" Then
                        DGVConnections.Rows(row).Cells("ConnectionLineWeight").Value = "BYLAYER"
                    Else
                        ' The Boolean overload matches the stored number against the metric
                        ' numeric table, but it returns the label at that index from the drop-down
                        ' loaded above. With inch units, a stored 0.25 therefore shows as "0.010
                        ' inch". A value with no match shows the 0.00 item.
                        DGVConnections.Rows(row).Cells("ConnectionLineWeight").Value = GetLineWeightIndex(oconn.LineWeight, True)
                    End If
                    ' The weight cell's Tag carries the ApplicationID back to SaveConnectionLines,
                    ' which reads it with CInt.
                    DGVConnections.Rows(row).Cells("ConnectionLineWeight").Tag = oconn.ApplicationID
                    ' A pattern missing from LineTypDict was not in the drawing when the lists
                    ' were built. Once it is loaded, AddLinePattern adds its preview just before
                    ' Others and registers it.
                    If LineTypDict.ContainsKey(oconn.LinePattern.ToUpperInvariant) = False Then
                        LoadLineType(oconn.LinePattern.ToUpperInvariant, acDoc)
                        AddLinePattern(oconn)
                    End If

                    ' Selects the pattern's preview item; if the list does not have it, the row
                    ' gets the first line type item.
                    If LineTypDict.ContainsKey(oconn.LinePattern.ToUpperInvariant) AndAlso ConnectionLineType.Items.Contains(LineTypDict(oconn.LinePattern.ToUpperInvariant)) Then
                        DGVConnections.Rows(row).Cells("ConnectionLineType").Value = LineTypDict(oconn.LinePattern.ToUpperInvariant)
                    Else
                        DGVConnections.Rows(row).Cells("ConnectionLineType").Value = ConnectionLineType.Items(0)
                    End If

                    ' A repeated internal name makes Dictionary.Add throw, which ends the load at
                    ' that row.
                    TempConnectionColl.Add(oconn.InternalName, oconn)

                    ' Only these six built-in internal names get an ISO checkbox. Rows that are
                    ' checked have every editable cell locked. The Type of a built-in row is
                    ' always locked and is set from the connection name when that name is one of
                    ' the Type items.
                    If oconn.InternalName.ToUpperInvariant = "PRESSURE" Or oconn.InternalName.ToUpperInvariant = "DRAIN" Or
                        oconn.InternalName.ToUpperInvariant = "TANK" Or oconn.InternalName.ToUpperInvariant = "PILOT" Or
                        oconn.InternalName.ToUpperInvariant = "SUCTION" Or oconn.InternalName.ToUpperInvariant = "WORKING" Then
                        ' Setting this value raises DGVConnections_CellValueChanged for column 8.
                        ' A checked row therefore also receives the ISO layer and the BYLAYER line
                        ' type, colour and weight written by that handler.
                        DGVConnections.Rows(row).Cells("ISO").Value = oconn.IsISOChecked
                        If oconn.IsISOChecked Then
                            DGVConnections.Rows(row).Cells("ConnectionName").ReadOnly = True
                            DGVConnections.Rows(row).Cells("ConnectionLineType").ReadOnly = True
                            DGVConnections.Rows(row).Cells("ConnectionLineWeight").ReadOnly = True
                            DGVConnections.Rows(row).Cells("ConnectionScale").ReadOnly = True
                            DGVConnections.Rows(row).Cells("Color").ReadOnly = True
                            DGVConnections.Rows(row).Cells("ConnectionLayer").ReadOnly = True
                        End If
                        DGVConnections.Rows(row).Cells("Type").ReadOnly = True
                        If Type.Items.Contains(oconn.ConnectionTypeName) Then
                            DGVConnections.Rows(row).Cells("Type").Value = oconn.ConnectionTypeName
                        Else
                            DGVConnections.Rows(row).Cells("Type").Value = Type.Items(0)
                        End If
                    Else
                        ' Other rows get an empty read-only text cell in place of the checkbox, so
                        ' there is nothing to tick, and SaveConnectionLines stores IsISOChecked as
                        ' False for them.
                        Dim dgtxtcell As New DataGridViewTextBoxCell
                        dgtxtcell.Value = ""
                        DGVConnections.Rows(row).Cells("ISO") = dgtxtcell
                        DGVConnections.Rows(row).Cells("ISO").ReadOnly = True
                    End If
                Next
            End If
            Isloadcomplete = True
            DGVConnections.ClearSelection()
            DGVConnections.Columns("ConnectionLineType").MinimumWidth = ChangeDimValueAccordingToDPI(160)
            ' DisplayIndex only moves the ISO column to the left on screen; its index in Columns
            ' stays 8.
            DGVConnections.Columns("ISO").DisplayIndex = 0
        Catch ex As System.Exception
        End Try
    End Sub
    ''' <summary>
    ''' Builds the description-tail preview for one pattern in the same way as
    ''' PopulateLayerAndLineType, but reads the active document rather than a document passed in.
    ''' Only the first record whose uppercase name matches is used. It is inserted at Count - 1 so
    ''' Others stays last. A failure aborts the transaction, and no item is added.
    ''' </summary>
    Private Sub AddLinePattern(ByVal oconn As ConnectionConfig.ConnectionType)


        Dim myFont As New System.Drawing.Font("Microsoft Sans Serif", 8.25)
        Dim text As String = "_______"
        Dim initialX As Size = TextRenderer.MeasureText(text, myFont)
        Dim currentX As New Size

        Dim linpattext As String
        Dim NumSpace As Integer

        Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument

        Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
            Try
                acLineTypeTbl = acTrans.GetObject(acDoc.Database.LinetypeTableId, OpenMode.ForRead)
                For Each aclinetypeid As ObjectId In acLineTypeTbl
                    acLineTypeTblRec = acTrans.GetObject(aclinetypeid, OpenMode.ForRead)
                    If acLineTypeTblRec.Name.ToUpperInvariant = oconn.LinePattern.ToUpperInvariant Then
                        NumSpace = acLineTypeTblRec.Comments.Length - 1
                        linpattext = String.Empty
                        While (currentX.Width <= initialX.Width) AndAlso NumSpace >= 0
                            linpattext = acLineTypeTblRec.Comments(NumSpace) + linpattext
                            NumSpace = NumSpace - 1
                            currentX = TextRenderer.MeasureText(linpattext, myFont)
                        End While
                        ConnectionLineType.Items.Insert(ConnectionLineType.Items.Count - 1, linpattext + "  " + acLineTypeTblRec.Name.ToUpperInvariant())
                        LineTypDict.Add(acLineTypeTblRec.Name.ToUpperInvariant(), linpattext + "  " + acLineTypeTblRec.Name.ToUpperInvariant())
                        Exit For
                    End If
                Next
                acTrans.Commit()

            Catch ex As System.Exception
                acTrans.Abort()
            End Try
        End Using
    End Sub
    ''' <summary>
    ''' Clears and refills the Type column's item list with the localized hydraulic names. It is
    ''' called once for each hydraulic row, so the list is rebuilt each time but ends with the same
    ''' five entries.
    ''' </summary>
    Private Sub AddConnectionTypeDGV()

        Type.Items.Clear()
        Type.Items.Add(resManager.GetString("Pressure"))
        Type.Items.Add(resManager.GetString("Tank"))
        Type.Items.Add(resManager.GetString("Pilot"))
        Type.Items.Add(resManager.GetString("Drain"))
        Type.Items.Add(resManager.GetString("Suction"))
    End Sub
    ''' <summary>
    ''' Replaces the weight drop-down items with the inch or mm labelled list. The parameter
    ''' decides, not the field of the same name.
    ''' </summary>
    Public Sub SetLineWeightDropdownlist(oImperial As Boolean)
        ConnectionLineWeight.Items.Clear()
        If oImperial Then
            ConnectionLineWeight.Items.AddRange(LineWeightImperialwithINCH)
        Else
            ConnectionLineWeight.Items.AddRange(LineWeightMetricWithMM)
        End If
    End Sub
    ''' <summary>
    ''' Converts every row's weight label to the other unit by array position; for example, "0.25
    ''' mm" is index 8 and becomes "0.010 inch". The list is reloaded from the oImperial field, so
    ''' ImperialUnit must already hold the new unit. The unit text "MM" in any case means metric,
    ''' and anything else means inch.
    ''' </summary>
    Public Sub UpdateConnectionLines(ByVal ToUnit As String, ByVal fromUnit As String)
        SetLineWeightDropdownlist(oImperial)
        For RowNumber As Integer = 0 To DGVConnections.RowCount - 1
            ' A label not found in the fromUnit list gives index 0, so that row becomes BYLAYER.
            Dim acTopEntity As Integer = GetLineWeightIndex(CStr(DGVConnections.Rows(RowNumber).Cells("ConnectionLineWeight").Value), fromUnit)
            DGVConnections.Rows(RowNumber).Cells("ConnectionLineWeight").Value = GetLineWeightByIndex(acTopEntity, ToUnit)
        Next
    End Sub

    ''' <summary>
    ''' Finds a grid row by internal name, ignoring case. oindex receives the first matching row, or
    ''' 0 when there is none, so callers must check the return value before using it.
    ''' </summary>
    Private Function ExitsInDataGrid(ByVal InternalName As String, ByRef oindex As Integer) As Boolean

        oindex = 0
        For RowNumber As Integer = 0 To DGVConnections.RowCount - 1
            If DGVConnections.Rows(RowNumber).Cells("InternalName").Value.ToString.ToUpperInvariant = InternalName.ToUpperInvariant Then
                oindex = RowNumber
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Column 8 of the library table holds the internal name, which is compared ignoring case.
    ''' </summary>
    Private Function ExitsinDataTable(ByVal otemptable As DataTable, ByVal InternalName As String) As Boolean
        For RowNumber As Integer = 0 To otemptable.Rows.Count - 1
            If otemptable.Rows(RowNumber).Item(8).ToString.ToUpperInvariant = InternalName.ToUpperInvariant Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Removes configuration entries whose internal name has no grid row. Walking from the end
    ''' keeps the indexes of entries not yet visited valid after a delete.
    ''' </summary>
    Private Sub DeleteConnectionLines(ByRef oConnData As ConnectionConfig.Connections)
        Dim Oindex As Integer
        For RowNumber As Integer = oConnData.ConnectionTypes.Count - 1 To 0 Step -1
            If ExitsInDataGrid(oConnData.ConnectionTypes(RowNumber).InternalName, Oindex) Then
            Else
                oConnData.DeleteConnectionType(oConnData.ConnectionTypes(RowNumber).InternalName)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Removes grid rows whose internal name is absent from the library table, again walking
    ''' backwards so that RemoveAt does not skip the row after each removal.
    ''' </summary>
    Private Sub DeleteConnectionLines(ByVal tempData As DataTable)

        For RowNumber As Integer = DGVConnections.RowCount - 1 To 0 Step -1
            If ExitsinDataTable(tempData, DGVConnections.Rows(RowNumber).Cells("InternalName").Value) Then
            Else
                DGVConnections.Rows.RemoveAt(RowNumber)
            End If
        Next
    End Sub

    ''' <summary>
    ''' When the last load completed, entries for rows no longer in the grid are deleted first; then each row either updates the
    ''' entry with its internal name or adds a new entry. Any exception stops the save silently,
    ''' leaving earlier rows written and later ones untouched.
    ''' </summary>
    Public Sub SaveConnectionLines(ByRef oConnData As ConnectionConfig.Connections)

        Try
            If Not oConnData Is Nothing Then
                If Isloadcomplete Then DeleteConnectionLines(oConnData)
                For RowNumber As Integer = 0 To DGVConnections.RowCount - 1
                    If oConnData.ConnectionExists(DGVConnections.Rows(RowNumber).Cells("InternalName").Value) Then
                        'UPDATE EXISTING RECORD WITH NEW PROPERTIES
                        For index As Integer = 0 To oConnData.ConnectionTypes.Count - 1
                            ' This match uses ordinary string equality, so the internal name must
                            ' match in case as well.
                            If oConnData.ConnectionTypes(index).InternalName = DGVConnections.Rows(RowNumber).Cells("InternalName").Value Then
                                oConnData.ConnectionTypes(index).ConnectionTypeName = CStr(DGVConnections.Rows(RowNumber).Cells("ConnectionName").Value)
                                oConnData.ConnectionTypes(index).ConnectionType = CStr(DGVConnections.Rows(RowNumber).Cells("Type").Value)
                                oConnData.ConnectionTypes(index).InternalName = CStr(DGVConnections.Rows(RowNumber).Cells("InternalName").Value)

                                Try
                                    ' A colour cell holds BYLAYER text or a System.Drawing.Color.
                                    ' A Color whose Name is "0", as an empty Color has, is also
                                    ' stored as BYLAYER; other colours are stored as the OLE
                                    ' integer text, for example red as "255". If anything here
                                    ' throws, the entry keeps its previous colour.
                                    If DGVConnections.Rows(RowNumber).Cells("Color").Value.ToString = "BYLAYER" Then
                                        oConnData.ConnectionTypes(index).ConnectionLineColor = "BYLAYER"
                                    Else
                                        If DGVConnections.Rows(RowNumber).Cells("Color").Value.Name = "0" Then
                                            oConnData.ConnectionTypes(index).ConnectionLineColor = "BYLAYER"
                                        Else
                                            Dim ConnectionLineColor As System.Drawing.Color = CType(DGVConnections.Rows(RowNumber).Cells("Color").Value, System.Drawing.Color)
                                            oConnData.ConnectionTypes(index).ConnectionLineColor = CStr(System.Drawing.ColorTranslator.ToOle(ConnectionLineColor))
                                        End If
                                    End If
                                Catch ex As System.Exception

                                End Try


                                'get linpattern name from linepatterndic
                                For Each linedictvalue As KeyValuePair(Of String, String) In LineTypDict
                                    ' Reverse lookup from drop-down text to line type name. If no
                                    ' value matches, the existing entry keeps its previous
                                    ' LinePattern.
                                    If linedictvalue.Value = DGVConnections.Rows(RowNumber).Cells("ConnectionLineType").Value Then
                                        oConnData.ConnectionTypes(index).LinePattern = linedictvalue.Key
                                        Exit For
                                    End If
                                Next

                                ' Any weight text other than BYLAYER is turned back into a number
                                ' by its position in the labelled list.
                                If Not DGVConnections.Rows(RowNumber).Cells("ConnectionLineWeight").Value.ToString = "BYLAYER" Then

                                    oConnData.ConnectionTypes(index).LineWeight = GetLineWeightFromDrpdown(CStr(DGVConnections.Rows(RowNumber).Cells("ConnectionLineWeight").Value))
                                Else
                                    oConnData.ConnectionTypes(index).LineWeight = "BYLAYER"
                                End If
                                ' ApplicationID comes from the weight cell's Tag, set at load or
                                ' reset; a row with no Tag gives 0.
                                oConnData.ConnectionTypes(index).ApplicationID = CInt(DGVConnections.Rows(RowNumber).Cells("ConnectionLineWeight").Tag)
                                oConnData.ConnectionTypes(index).Layer = CStr(DGVConnections.Rows(RowNumber).Cells("ConnectionLayer").Value)
                                oConnData.ConnectionTypes(index).LineTypeScale = CStr(DGVConnections.Rows(RowNumber).Cells("ConnectionScale").Value)
                                Dim colname As String = DGVConnections.Rows(RowNumber).Cells("InternalName").Value
                                ' The ISO flag is kept only for the six built-in names; every
                                ' other entry is saved unchecked.
                                If colname.ToUpperInvariant = "PRESSURE" Or colname.ToUpperInvariant = "DRAIN" Or colname.ToUpperInvariant = "TANK" _
                                    Or colname.ToUpperInvariant = "PILOT" Or colname.ToUpperInvariant = "SUCTION" Or colname.ToUpperInvariant = "WORKING" Then

                                    oConnData.ConnectionTypes(index).IsISOChecked = CBool(DGVConnections.Rows(RowNumber).Cells("ISO").Value)
                                Else : oConnData.ConnectionTypes(index).IsISOChecked = False
                                End If
                                Exit For
                            End If
                        Next
                    Else
                        'INSERT NEW CONNECTIONTYPE
                        Dim oConn As New ConnectionConfig.ConnectionType
                        ' Rows without a matching entry come from the reset, which can append
                        ' library connections missing from the configuration.
                        oConn.InternalName = CStr(DGVConnections.Rows(RowNumber).Cells("InternalName").Value)
                        oConn.ConnectionTypeName = CStr(DGVConnections.Rows(RowNumber).Cells("ConnectionName").Value)
                        oConn.ConnectionType = CStr(DGVConnections.Rows(RowNumber).Cells("Type").Value)
                        oConn.Layer = CStr(DGVConnections.Rows(RowNumber).Cells("ConnectionLayer").Value)

                        If DGVConnections.Rows(RowNumber).Cells("Color").Value.ToString = "BYLAYER" Then
                            oConn.ConnectionLineColor = "BYLAYER"
                        Else
                            Dim ConnectionLineColor As System.Drawing.Color = CType(DGVConnections.Rows(RowNumber).Cells("Color").Value, System.Drawing.Color)
                            oConn.ConnectionLineColor = CStr(System.Drawing.ColorTranslator.ToOle(ConnectionLineColor))
                        End If
                        'getting value from linepatterndic  
                        Dim FoundKey As Boolean = False
                        For Each linedictvalue As KeyValuePair(Of String, String) In LineTypDict
                            If linedictvalue.Value = DGVConnections.Rows(RowNumber).Cells("ConnectionLineType").Value Then
                                oConn.LinePattern = CStr(linedictvalue.Key)
                                FoundKey = True
                                Exit For
                            End If
                        Next
                        ' When LineTypDict has no value equal to the item, the name is taken as
                        ' the text after the last space: "___ ___  DASHED" gives DASHED. A bare
                        ' name without spaces gives the whole text, since LastIndexOf returns -1.
                        If FoundKey = False Then
                            oConn.LinePattern = DGVConnections.Rows(RowNumber).Cells("ConnectionLineType").Value.ToString.Substring(DGVConnections.Rows(RowNumber).Cells("ConnectionLineType").Value.ToString.LastIndexOf(" ") + 1)
                        End If

                        ' The mixed-case "ByLAYER" stored here reads back as BYLAYER, because
                        ' LoadConnectionLines compares the weight in upper case.
                        If DGVConnections.Rows(RowNumber).Cells("ConnectionLineWeight").Value = "BYLAYER" Then
                            oConn.LineWeight = "ByLAYER"
                        Else
                            oConn.LineWeight = GetLineWeightFromDrpdown(CStr(DGVConnections.Rows(RowNumber).Cells("ConnectionLineWeight").Value))
                        End If
                        oConn.ApplicationID = CInt(DGVConnections.Rows(RowNumber).Cells("ConnectionLineWeight").Tag)
                        oConn.LineTypeScale = DGVConnections.Rows(RowNumber).Cells("ConnectionScale").Value
                        ' New entries always start with the ISO flag off.
                        oConn.IsISOChecked = False
                        oConnData.AddConnectionType(oConn)
                    End If
                Next
            End If

        Catch ex As System.Exception
        End Try

    End Sub

    ''' <summary>
    ''' Returns whether a layer with exactly this name already existed, and creates it if not. The
    ''' new layer's colour comes from the OLE integer text or is ByLayer, and its weight is chosen
    ''' from the weight text. PORT_SYM and DEFPOINTS are never created and report False. Any failure
    ''' aborts and returns what had been found so far.
    ''' </summary>
    Public Shared Function CheckLayer(ByVal acDoc As Document, ByVal LayerName As String, ByVal LayerColor As String, ByVal LayerWeight As String) As Boolean
        Dim LayerFound As Boolean = False
        Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
            Try

                ' Exit Try skips Commit. The Using block then disposes the transaction without
                ' committing it, so nothing in it is kept.
                If LayerName.ToUpperInvariant = "PORT_SYM" Or LayerName.ToUpperInvariant = "DEFPOINTS" Then Exit Try
                Dim acLyrTbl As LayerTable
                acLyrTbl = acTrans.GetObject(acDoc.Database.LayerTableId, OpenMode.ForRead)
                Dim acLyrTblRec As LayerTableRecord
                For Each acObjId As ObjectId In acLyrTbl
                    acLyrTblRec = acTrans.GetObject(acObjId, OpenMode.ForRead)
                    ' Plain string equality is used here, so names that differ only in case count
                    ' as missing and a second layer would be requested.
                    If acLyrTblRec.Name = LayerName Then
                        LayerFound = True
                        Exit For
                    End If
                Next
                If Not LayerFound Then
                    acLyrTbl.UpgradeOpen()
                    acLyrTblRec = New LayerTableRecord()
                    acLyrTblRec.Name = LayerName

                    Dim color As Autodesk.AutoCAD.Colors.Color
                    ' GetRGB splits the OLE integer into bytes: 1 is the lowest byte, 2 the next
                    ' and 3 the third, in the red, green, blue order of an OLE colour. For 65280,
                    ' red is 0, green is 255 and blue is 0.
                    If LayerColor.ToUpperInvariant <> "BYLAYER" Then
                        Dim RedVal As Byte = CByte(GetRGB(LayerColor, 1))
                        Dim GreenVal As Byte = CByte(GetRGB(LayerColor, 2))
                        color = Autodesk.AutoCAD.Colors.Color.FromRgb(RedVal, GreenVal, CByte(GetRGB(LayerColor, 3)))
                    Else
                        color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(ColorMethod.ByLayer, 255)
                    End If
                    acLyrTblRec.Color = color

                    ' 9999 is the weight value that the reset shows as BYLAYER; only it gives the
                    ' new layer a ByLayer weight, and every other value gives it the default
                    ' weight.
                    If Not LayerWeight.ToUpperInvariant = "9999" Then
                        acLyrTblRec.LineWeight = Autodesk.AutoCAD.DatabaseServices.LineWeight.ByLineWeightDefault
                    Else
                        acLyrTblRec.LineWeight = Autodesk.AutoCAD.DatabaseServices.LineWeight.ByLayer
                    End If

                    ' The table was upgraded to write mode above. AddNewlyCreatedDBObject
                    ' registers the new record with the transaction so that Commit writes it to
                    ' the drawing.
                    acLyrTbl.Add(acLyrTblRec)
                    acTrans.AddNewlyCreatedDBObject(acLyrTblRec, True)
                End If
                acTrans.Commit()
            Catch ex As System.Exception
                acTrans.Abort()
            End Try
        End Using
        Return LayerFound
    End Function
    ''' <summary>
    ''' Extracts byte Num (1 to 3) of an OLE colour value by integer division by 256^(Num-1), then
    ''' masking with &amp;HFF. For 65280 and Num 2, 65280 \ 256 = 255. Values of 16777216 or more
    ''' or below 0 keep only their low 24 bits and are tried again. Callers pass colour text, which
    ''' VB converts to Integer.
    ''' </summary>
    Private Shared Function GetRGB(ByRef RGBVal As Integer, ByRef Num As Short) As Integer
        If Num > 0 And Num < 4 And RGBVal > -1 And RGBVal < 16777216 Then
            Return CInt((RGBVal \ (256 ^ (Num - 1)) And &HFF))
        Else
            Return GetRGB(((RGBVal Mod 16777216) + 16777216) Mod 16777216, Num)
        End If
    End Function

    ''' <summary>
    ''' Makes sure the named line type exists in the drawing. If it is missing, it is loaded from
    ''' HyDrawiso.lin, or from HyDraw.lin if that first load throws. Returns True when the type was
    ''' already present or one load succeeded, and False when both loads fail.
    ''' </summary>
    Private Function LoadLineType(ByVal LineTypeName As String, ByVal acDoc As Document) As Boolean
        Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
            Try
                Dim acLineTypeTbl As LinetypeTable
                acLineTypeTbl = acTrans.GetObject(acDoc.Database.LinetypeTableId, OpenMode.ForRead)

                If acLineTypeTbl.Has(LineTypeName.ToUpperInvariant) = False Then
                    'Find out LineName in lin file
                    Try
                        acDoc.Database.LoadLineTypeFile(LineTypeName.ToUpperInvariant, "HyDrawiso.lin")
                    Catch ex As System.Exception
                        acDoc.Database.LoadLineTypeFile(LineTypeName.ToUpperInvariant, "HyDraw.lin")
                    End Try
                End If
                acTrans.Commit()
                Return True
            Catch ex As System.Exception
                acTrans.Abort()
                Return False
            End Try
        End Using

    End Function

    Private Sub BtnReset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnReset.Click
        'Connection Type, Layer, Line Type, Line Color, Line Weight and Connection Scale are 
        'restored from the library defaults, the same settings as a fresh installation.
        'Settings will have to be saved after clicking on this reset button by user.
        If (MsgBox(resManager.GetString("ThisWillRestoreAllTheDefaultLineProperties"), MsgBoxStyle.OkCancel, msgCaption) = MsgBoxResult.Ok) Then
            ' The library table drives the whole reset. Grid rows absent from it are removed, rows
            ' present in both are reset in place, and library rows missing from the grid are
            ' appended. Any exception ends the reset silently, keeping the changes made so far.
            Try
                'The default connection lines are updated again here as someone might have modified 
                'the default settings externally. So connection lines are restored as per the latest library data.
                Dim oData As New TalvaBex.HyDrawGenData
                ' The library data is refreshed before it is read below, so the reset uses the
                ' latest defaults.
                oData.UpdateConnectionLineAsperISO()

                oData.Dispose()
                oData = Nothing

                ' Stays Nothing if the library read throws. In that case the grid is left
                ' unchanged apart from the cleared selection.
                Dim OriginalConnectionData As DataTable = Nothing
                Dim oConnLineData As New TalvaBex.ConnectionLineData

                Try
                    ' The library is queried in the unit currently shown, so its weights match the
                    ' tables used for that unit.
                    If Me.oImperial Then
                        OriginalConnectionData = oConnLineData.GetConnectionTypes(HyDrawSystem.Utilities.EnumUnitType.Imperial)
                    Else : OriginalConnectionData = oConnLineData.GetConnectionTypes(HyDrawSystem.Utilities.EnumUnitType.Metric)
                    End If

                Catch ex As System.Exception

                End Try


                oConnLineData.Dispose()
                oConnLineData = Nothing

                ' Selection is cleared before rows are replaced or removed.
                DGVConnections.ClearSelection()

                ' Collects connection name to pattern for each line type that could not be loaded,
                ' for the single message at the end.
                Dim LineTypeNotloadedColl As New Dictionary(Of String, String)
                Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument

                ' The library columns used below are: 1 display name, 2 layer, 3 colour, 4 line
                ' pattern, 5 line weight, 6 application id, 7 only-ISO flag and 8 internal name.
                If Not OriginalConnectionData Is Nothing Then
                    DeleteConnectionLines(OriginalConnectionData)
                    For RowNumber As Integer = 0 To OriginalConnectionData.Rows.Count - 1
                        Dim Oindex As Integer
                        ' Oindex is valid only when this returns True; otherwise a new row index
                        ' is taken from Rows.Add.
                        If ExitsInDataGrid(OriginalConnectionData.Rows(RowNumber).Item(8).ToString, Oindex) Then

                            Dim colname As String = OriginalConnectionData.Rows(RowNumber).Item(8).ToString
                            If colname.ToUpperInvariant = "PRESSURE" Or colname.ToUpperInvariant = "DRAIN" Or colname.ToUpperInvariant = "TANK" _
                                Or colname.ToUpperInvariant = "PILOT" Or colname.ToUpperInvariant = "SUCTION" Or colname.ToUpperInvariant = "WORKING" Then
                                If DGVConnections.Rows(Oindex).Cells("ISO").Value = True Then
                                    'An ISO compliant connection keeps its layer, type, line color and line type; only the
                                    'application id and, for connections that are only ISO compliant, the name are restored.
                                    'The name of the connection is not reset otherwise, since other connection types in the
                                    'connection configuration refer to it by the same internal name.
                                    DGVConnections.Rows(Oindex).Cells("ConnectionLineWeight").Tag = OriginalConnectionData.Rows(RowNumber).Item(6)
                                    If OriginalConnectionData.Rows(RowNumber).Item(7) = True Then 'It means its only ISO compliant 
                                        DGVConnections.Rows(Oindex).Cells("ConnectionName").Value = OriginalConnectionData.Rows(RowNumber).Item(1)
                                    End If
                                Else
                                    ' A DBNull layer leaves the row's layer as it is.
                                    If Not TypeOf OriginalConnectionData.Rows(RowNumber).Item(2) Is DBNull Then
                                        If CheckLayer(acDoc, CStr(OriginalConnectionData.Rows(RowNumber).Item(2)), CStr(OriginalConnectionData.Rows(RowNumber).Item(3)), CStr(OriginalConnectionData.Rows(RowNumber).Item(5))) = False Then
                                            If Not ConnectionLayer.Items.Contains(OriginalConnectionData.Rows(RowNumber).Item(2)) Then
                                                ConnectionLayer.Items.Add(OriginalConnectionData.Rows(RowNumber).Item(2))
                                            End If
                                        Else
                                            If Not ConnectionLayer.Items.Contains(OriginalConnectionData.Rows(RowNumber).Item(2)) Then
                                                ConnectionLayer.Items.Add(OriginalConnectionData.Rows(RowNumber).Item(2))
                                            End If
                                        End If
                                        DGVConnections.Rows(Oindex).Cells("ConnectionLayer").Value = OriginalConnectionData.Rows(RowNumber).Item(2)
                                    End If
                                    ' A weight of 9999 shows as BYLAYER. Other weights go through
                                    ' the Boolean overload; a metric 0.25 shows "0.25 mm", and an
                                    ' unmatched value shows the 0.00 item.
                                    If OriginalConnectionData.Rows(RowNumber).Item(5) = 9999 Then
                                        DGVConnections.Rows(Oindex).Cells("ConnectionLineWeight").Value = "BYLAYER"
                                    Else
                                        DGVConnections.Rows(Oindex).Cells("ConnectionLineWeight").Value = GetLineWeightIndex(CStr(OriginalConnectionData.Rows(RowNumber).Item(5)), Not oImperial)
                                    End If
                                    DGVConnections.Rows(Oindex).Cells("ConnectionLineWeight").Tag = OriginalConnectionData.Rows(RowNumber).Item(6)

                                    ' The Type cell is replaced whatever id is stored. Id 3 gets a
                                    ' read-only Electrical text cell, and every other id gets an
                                    ' editable combo showing Pressure. The library's own type text
                                    ' is not read.
                                    If OriginalConnectionData.Rows(RowNumber).Item(6) = 1 Then
                                        DGVConnections.Rows(Oindex).Cells("Type") = New DataGridViewComboBoxCell()

                                        Dim oComboBoxCell As DataGridViewComboBoxCell
                                        oComboBoxCell = CType(DGVConnections.Rows(Oindex).Cells("Type"), DataGridViewComboBoxCell)
                                        oComboBoxCell.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing

                                        AddConnectionTypeDGV()
                                        DGVConnections.Rows(Oindex).Cells("Type").Value = resManager.GetString("Pressure")
                                        DGVConnections.Rows(Oindex).Cells("Type").Tag = "Hydraulic"
                                        DGVConnections.Rows(Oindex).Cells("Type").ReadOnly = False
                                    ElseIf OriginalConnectionData.Rows(RowNumber).Item(6) = 3 Then
                                        DGVConnections.Rows(Oindex).Cells("Type") = New DataGridViewTextBoxCell()
                                        DGVConnections.Rows(Oindex).Cells("Type").Value = resManager.GetString("Electrical")
                                        DGVConnections.Rows(Oindex).Cells("Type").ReadOnly = True
                                        DGVConnections.Rows(Oindex).Cells("Type").Tag = "Electrical"
                                    Else
                                        DGVConnections.Rows(Oindex).Cells("Type") = New DataGridViewComboBoxCell()

                                        Dim oComboBoxCell As DataGridViewComboBoxCell
                                        oComboBoxCell = CType(DGVConnections.Rows(Oindex).Cells("Type"), DataGridViewComboBoxCell)
                                        oComboBoxCell.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing

                                        AddConnectionTypeDGV()
                                        DGVConnections.Rows(Oindex).Cells("Type").Value = resManager.GetString("Pressure")
                                        DGVConnections.Rows(Oindex).Cells("Type").Tag = "Hydraulic"
                                        DGVConnections.Rows(Oindex).Cells("Type").ReadOnly = False
                                    End If

                                    ' BYLAYER and BYBLOCK both show as BYLAYER. Any other text
                                    ' must parse as an OLE colour integer; otherwise Integer.Parse
                                    ' throws and ends the reset.
                                    If OriginalConnectionData.Rows(RowNumber).Item(3).ToString.ToUpperInvariant = "BYLAYER" Or OriginalConnectionData.Rows(RowNumber).Item(3) = "BYBLOCK" Then
                                        DGVConnections.Rows(Oindex).Cells("Color").Value = "BYLAYER"
                                    Else
                                        DGVConnections.Rows(Oindex).Cells("Color").Value = System.Drawing.ColorTranslator.FromOle(Integer.Parse(CStr(OriginalConnectionData.Rows(RowNumber).Item(3))))
                                    End If
                                    If OriginalConnectionData.Rows(RowNumber).Item(7) = True Then 'It means its only ISO compliant 
                                        DGVConnections.Rows(Oindex).Cells("ConnectionName").Value = OriginalConnectionData.Rows(RowNumber).Item(1)
                                    End If
                                    ' If the pattern loads and LineTypDict has it, its preview is
                                    ' chosen. Otherwise the bare uppercase name is registered, inserted
                                    ' before Others and chosen. A pattern that fails to load is recorded
                                    ' for the message, and the cell keeps its current value.
                                    If LoadLineType(OriginalConnectionData.Rows(RowNumber).Item(4).ToString.ToUpperInvariant, Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument) Then
                                        If LineTypDict.ContainsKey(OriginalConnectionData.Rows(RowNumber).Item(4).ToString.ToUpperInvariant) Then
                                            DGVConnections.Rows(Oindex).Cells("ConnectionLineType").Value = LineTypDict(OriginalConnectionData.Rows(RowNumber).Item(4).ToString.ToUpperInvariant)
                                        Else
                                            LineTypDict.Add(OriginalConnectionData.Rows(RowNumber).Item(4).ToString.ToUpperInvariant, OriginalConnectionData.Rows(RowNumber).Item(4).ToString.ToUpperInvariant)
                                            ConnectionLineType.Items.Insert(ConnectionLineType.Items.Count - 1, OriginalConnectionData.Rows(RowNumber).Item(4).ToString.ToUpperInvariant)
                                            DGVConnections.Rows(Oindex).Cells("ConnectionLineType").Value = OriginalConnectionData.Rows(RowNumber).Item(4).ToString.ToUpperInvariant
                                        End If
                                    Else
                                        LineTypeNotloadedColl.Add(CStr(OriginalConnectionData.Rows(RowNumber).Item(1)), OriginalConnectionData.Rows(RowNumber).Item(4).ToString.ToUpperInvariant)
                                    End If
                                End If
                            Else
                                'As the connection names are unique, the layer of the connection is added to the combobox
                                'if it is not present yet. A layer that does not exist is created with the default properties.
                                If Not TypeOf OriginalConnectionData.Rows(RowNumber).Item(2) Is DBNull Then
                                    If CheckLayer(acDoc, CStr(OriginalConnectionData.Rows(RowNumber).Item(2)), CStr(OriginalConnectionData.Rows(RowNumber).Item(3)), CStr(OriginalConnectionData.Rows(RowNumber).Item(5))) = False Then
                                        If Not ConnectionLayer.Items.Contains(OriginalConnectionData.Rows(RowNumber).Item(2)) Then
                                            ConnectionLayer.Items.Add(OriginalConnectionData.Rows(RowNumber).Item(2))
                                        End If
                                    Else
                                        If Not ConnectionLayer.Items.Contains(OriginalConnectionData.Rows(RowNumber).Item(2)) Then
                                            ConnectionLayer.Items.Add(OriginalConnectionData.Rows(RowNumber).Item(2))
                                        End If
                                    End If
                                    DGVConnections.Rows(Oindex).Cells("ConnectionLayer").Value = OriginalConnectionData.Rows(RowNumber).Item(2)
                                End If
                                If OriginalConnectionData.Rows(RowNumber).Item(5) = 9999 Then
                                    DGVConnections.Rows(Oindex).Cells("ConnectionLineWeight").Value = "BYLAYER"
                                Else
                                    DGVConnections.Rows(Oindex).Cells("ConnectionLineWeight").Value = GetLineWeightIndex(CStr(OriginalConnectionData.Rows(RowNumber).Item(5)), Not oImperial)
                                End If
                                DGVConnections.Rows(Oindex).Cells("ConnectionLineWeight").Tag = OriginalConnectionData.Rows(RowNumber).Item(6)

                                If OriginalConnectionData.Rows(RowNumber).Item(6) = 1 Then
                                    DGVConnections.Rows(Oindex).Cells("Type") = New DataGridViewComboBoxCell()

                                    Dim oComboBoxCell As DataGridViewComboBoxCell
                                    oComboBoxCell = CType(DGVConnections.Rows(Oindex).Cells("Type"), DataGridViewComboBoxCell)
                                    oComboBoxCell.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing

                                    AddConnectionTypeDGV()
                                    DGVConnections.Rows(Oindex).Cells("Type").Value = resManager.GetString("Pressure")
                                    DGVConnections.Rows(Oindex).Cells("Type").Tag = "Hydraulic"
                                    DGVConnections.Rows(Oindex).Cells("Type").ReadOnly = False
                                ElseIf OriginalConnectionData.Rows(RowNumber).Item(6) = 3 Then
                                    'Electrical is shown in a textbox cell, greyed out, instead of the combobox cell of the column.
                                    DGVConnections.Rows(Oindex).Cells("Type") = New DataGridViewTextBoxCell()
                                    DGVConnections.Rows(Oindex).Cells("Type").Value = resManager.GetString("Electrical")
                                    DGVConnections.Rows(Oindex).Cells("Type").ReadOnly = True
                                    DGVConnections.Rows(Oindex).Cells("Type").Tag = "Electrical"
                                Else
                                    DGVConnections.Rows(Oindex).Cells("Type") = New DataGridViewComboBoxCell()

                                    Dim oComboBoxCell As DataGridViewComboBoxCell
                                    oComboBoxCell = CType(DGVConnections.Rows(Oindex).Cells("Type"), DataGridViewComboBoxCell)
                                    oComboBoxCell.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing

                                    AddConnectionTypeDGV()
                                    DGVConnections.Rows(Oindex).Cells("Type").Value = resManager.GetString("Pressure")
                                    DGVConnections.Rows(Oindex).Cells("Type").Tag = "Hydraulic"
                                    DGVConnections.Rows(Oindex).Cells("Type").ReadOnly = False
                                End If

                                If OriginalConnectionData.Rows(RowNumber).Item(3).ToString.ToUpperInvariant = "BYLAYER" Or OriginalConnectionData.Rows(RowNumber).Item(3) = "BYBLOCK" Then
                                    DGVConnections.Rows(Oindex).Cells("Color").Value = "BYLAYER"
                                Else
                                    DGVConnections.Rows(Oindex).Cells("Color").Value = System.Drawing.ColorTranslator.FromOle(Integer.Parse(CStr(OriginalConnectionData.Rows(RowNumber).Item(3))))
                                End If
                                If OriginalConnectionData.Rows(RowNumber).Item(7) = True Then 'It means its only ISO compliant 
                                    DGVConnections.Rows(Oindex).Cells("ConnectionName").Value = OriginalConnectionData.Rows(RowNumber).Item(1)
                                End If
                                If LoadLineType(OriginalConnectionData.Rows(RowNumber).Item(4).ToString.ToUpperInvariant, Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument) Then
                                    If LineTypDict.ContainsKey(OriginalConnectionData.Rows(RowNumber).Item(4).ToString.ToUpperInvariant) Then
                                        DGVConnections.Rows(Oindex).Cells("ConnectionLineType").Value = LineTypDict(OriginalConnectionData.Rows(RowNumber).Item(4).ToString.ToUpperInvariant)
                                    Else
                                        'LinePattern Does not exists in Combobox so register it and add it just before Others.
                                        LineTypDict.Add(OriginalConnectionData.Rows(RowNumber).Item(4).ToString.ToUpperInvariant, OriginalConnectionData.Rows(RowNumber).Item(4).ToString.ToUpperInvariant)
                                        ConnectionLineType.Items.Insert(ConnectionLineType.Items.Count - 1, OriginalConnectionData.Rows(RowNumber).Item(4).ToString.ToUpperInvariant)
                                        DGVConnections.Rows(Oindex).Cells("ConnectionLineType").Value = OriginalConnectionData.Rows(RowNumber).Item(4).ToString.ToUpperInvariant
                                    End If
                                Else
                                    'LinePattern could not be loaded, it is reported to the user below.
                                    LineTypeNotloadedColl.Add(CStr(OriginalConnectionData.Rows(RowNumber).Item(1)), OriginalConnectionData.Rows(RowNumber).Item(4).ToString.ToUpperInvariant)
                                End If
                            End If
                        Else
                            ' Library rows with no grid row are appended with the library name,
                            ' scale 1 and a blank read-only ISO cell, the same as non-built-in
                            ' rows at load.
                            Oindex = DGVConnections.Rows.Add()
                            DGVConnections.Rows(Oindex).Cells("InternalName").Value = OriginalConnectionData.Rows(RowNumber).Item(8).ToString
                            DGVConnections.Rows(Oindex).Cells("ConnectionName").Value = OriginalConnectionData.Rows(RowNumber).Item(1)

                            If Not TypeOf OriginalConnectionData.Rows(RowNumber).Item(2) Is DBNull Then
                                If CheckLayer(acDoc, CStr(OriginalConnectionData.Rows(RowNumber).Item(2)), CStr(OriginalConnectionData.Rows(RowNumber).Item(3)), CStr(OriginalConnectionData.Rows(RowNumber).Item(5))) = False Then
                                    If Not ConnectionLayer.Items.Contains(OriginalConnectionData.Rows(RowNumber).Item(2)) Then
                                        ConnectionLayer.Items.Add(OriginalConnectionData.Rows(RowNumber).Item(2))
                                    End If
                                End If
                                ' A new row takes the library layer when the drop-down has it, and
                                ' otherwise the first layer in the list.
                                If ConnectionLayer.Items.Contains(OriginalConnectionData.Rows(RowNumber).Item(2)) Then
                                    DGVConnections.Rows(Oindex).Cells("ConnectionLayer").Value = OriginalConnectionData.Rows(RowNumber).Item(2)
                                Else
                                    DGVConnections.Rows(Oindex).Cells("ConnectionLayer").Value = ConnectionLayer.Items(0)
                                End If
                            End If
                            If OriginalConnectionData.Rows(RowNumber).Item(3).ToString.ToUpperInvariant = "BYLAYER" Or OriginalConnectionData.Rows(RowNumber).Item(3) = "BYBLOCK" Then
                                DGVConnections.Rows(Oindex).Cells("Color").Value = "BYLAYER"
                            Else
                                DGVConnections.Rows(Oindex).Cells("Color").Value = System.Drawing.ColorTranslator.FromOle(Integer.Parse(CStr(OriginalConnectionData.Rows(RowNumber).Item(3))))
                            End If
                            DGVConnections.Rows(Oindex).Cells("ConnectionScale").Value = 1
                            If OriginalConnectionData.Rows(RowNumber).Item(5) = 9999 Then
                                DGVConnections.Rows(Oindex).Cells("ConnectionLineWeight").Value = "BYLAYER"
                            Else
                                DGVConnections.Rows(Oindex).Cells("ConnectionLineWeight").Value = GetLineWeightIndex(CStr(OriginalConnectionData.Rows(RowNumber).Item(5)), Not oImperial)
                            End If
                            DGVConnections.Rows(Oindex).Cells("ConnectionLineWeight").Tag = OriginalConnectionData.Rows(RowNumber).Item(6)

                            If LoadLineType(OriginalConnectionData.Rows(RowNumber).Item(4).ToString.ToUpperInvariant, Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument) Then
                                If LineTypDict.ContainsKey(OriginalConnectionData.Rows(RowNumber).Item(4).ToString.ToUpperInvariant) Then
                                    DGVConnections.Rows(Oindex).Cells("ConnectionLineType").Value = LineTypDict(OriginalConnectionData.Rows(RowNumber).Item(4).ToString.ToUpperInvariant)
                                Else
                                    ' Registering the bare name as both key and value lets
                                    ' SaveConnectionLines map this item back to the name.
                                    LineTypDict.Add(OriginalConnectionData.Rows(RowNumber).Item(4).ToString.ToUpperInvariant, OriginalConnectionData.Rows(RowNumber).Item(4).ToString.ToUpperInvariant)
                                    ConnectionLineType.Items.Insert(ConnectionLineType.Items.Count - 1, OriginalConnectionData.Rows(RowNumber).Item(4).ToString.ToUpperInvariant)
                                    DGVConnections.Rows(Oindex).Cells("ConnectionLineType").Value = OriginalConnectionData.Rows(RowNumber).Item(4).ToString.ToUpperInvariant
                                End If
                            Else
                                ' If the pattern cannot be loaded, the new row falls back to the
                                ' first line type item and the pattern is reported at the end.
                                DGVConnections.Rows(Oindex).Cells("ConnectionLineType").Value = ConnectionLineType.Items(0)
                                LineTypeNotloadedColl.Add(OriginalConnectionData.Rows(RowNumber).Item(1).ToString, OriginalConnectionData.Rows(RowNumber).Item(4).ToString.ToUpperInvariant)
                            End If

                            If OriginalConnectionData.Rows(RowNumber).Item(6) = 1 Then
                                DGVConnections.Rows(Oindex).Cells("Type") = New DataGridViewComboBoxCell()

                                Dim oComboBoxCell As DataGridViewComboBoxCell
                                oComboBoxCell = CType(DGVConnections.Rows(Oindex).Cells("Type"), DataGridViewComboBoxCell)
                                oComboBoxCell.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing

                                AddConnectionTypeDGV()
                                DGVConnections.Rows(Oindex).Cells("Type").Value = resManager.GetString("Pressure")
                                DGVConnections.Rows(Oindex).Cells("Type").Tag = "Hydraulic"
                                DGVConnections.Rows(Oindex).Cells("Type").ReadOnly = False
                            ElseIf OriginalConnectionData.Rows(RowNumber).Item(6) = 3 Then
                                DGVConnections.Rows(Oindex).Cells("Type") = New DataGridViewTextBoxCell()
                                DGVConnections.Rows(Oindex).Cells("Type").Value = resManager.GetString("Electrical")
                                DGVConnections.Rows(Oindex).Cells("Type").ReadOnly = True
                                DGVConnections.Rows(Oindex).Cells("Type").Tag = "Electrical"
                            Else
                                DGVConnections.Rows(Oindex).Cells("Type") = New DataGridViewComboBoxCell()

                                Dim oComboBoxCell As DataGridViewComboBoxCell
                                oComboBoxCell = CType(DGVConnections.Rows(Oindex).Cells("Type"), DataGridViewComboBoxCell)
                                oComboBoxCell.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing

                                AddConnectionTypeDGV()
                                DGVConnections.Rows(Oindex).Cells("Type").Value = resManager.GetString("Pressure")
                                DGVConnections.Rows(Oindex).Cells("Type").Tag = "Hydraulic"
                                DGVConnections.Rows(Oindex).Cells("Type").ReadOnly = False
                            End If
                            Dim dgtxtcell As New DataGridViewTextBoxCell
                            dgtxtcell.Value = ""
                            DGVConnections.Rows(Oindex).Cells("ISO") = dgtxtcell
                            DGVConnections.Rows(Oindex).Cells("ISO").ReadOnly = True

                        End If
                    Next
                    DGVConnections.Columns("ConnectionLineType").MinimumWidth = ChangeDimValueAccordingToDPI(160)
                    ' As at load, ISO is shown first on screen while its column index stays 8.
                    DGVConnections.Columns("ISO").DisplayIndex = 0
                End If

                ' One message is shown: the distinct patterns in a single quoted comma list, then
                ' the affected connection names.
                If LineTypeNotloadedColl.Count > 0 Then
                    Dim TitleString As String = resManager.GetString("FollowingLineTypesAreNotExist")
                    Dim UniqLinePattern As String = String.Empty
                    Dim OConnectionNames As String = String.Empty
                    For Each lintyp In LineTypeNotloadedColl.Values.Distinct()
                        If UniqLinePattern = String.Empty Then
                            UniqLinePattern = "'" & lintyp
                        Else : UniqLinePattern = UniqLinePattern + "," + lintyp
                        End If
                    Next
                    UniqLinePattern = UniqLinePattern + "'"

                    ' Names are joined with commas, with a space and the localized And before the
                    ' last. For A, B and C the text is 'A,B then a space, the And text and C. A
                    ' single name gives just 'A'.
                    For index As Integer = 0 To LineTypeNotloadedColl.Keys.Count - 1
                        If index = 0 Then
                            OConnectionNames = "'" & LineTypeNotloadedColl.Keys(index)
                        ElseIf index = LineTypeNotloadedColl.Count - 1 Then
                            OConnectionNames = OConnectionNames & " " + resManager.GetString("And") + LineTypeNotloadedColl.Keys(index)
                        Else : OConnectionNames = OConnectionNames & "," + LineTypeNotloadedColl.Keys(index)
                        End If
                    Next
                    OConnectionNames = OConnectionNames + "'"

                    MsgBox(TitleString + System.Environment.NewLine + UniqLinePattern + " " + resManager.GetString("ForConnectionLine") + System.Environment.NewLine + OConnectionNames + ".", MsgBoxStyle.OkOnly)
                End If
            Catch ex As System.Exception
            End Try
        End If

    End Sub
    ''' <summary>
    ''' Returns the OLE integer of the colour of the first layer whose name matches, ignoring case.
    ''' If none matches or the read fails, the default Color value is converted instead.
    ''' </summary>
    Private Function GetColorByLayer(ByVal LayerName As String) As Integer

        Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim acLyrColor As System.Drawing.Color
        Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
            Try
                Dim acLyrTbl As LayerTable
                acLyrTbl = acTrans.GetObject(acDoc.Database.LayerTableId, OpenMode.ForRead)
                Dim acLyrTblRec As LayerTableRecord
                For Each acObjId As ObjectId In acLyrTbl
                    acLyrTblRec = CType(acTrans.GetObject(acObjId, OpenMode.ForRead), LayerTableRecord)
                    If acLyrTblRec.Name.ToUpperInvariant = LayerName.ToUpperInvariant Then
                        acLyrColor = acLyrTblRec.Color.ColorValue
                        Exit For
                    End If
                Next
                acTrans.Commit()

            Catch ex As System.Exception
                acTrans.Abort()
            End Try
        End Using
        Return System.Drawing.ColorTranslator.ToOle(acLyrColor)
    End Function


    ''' <summary>
    ''' Gives the position of a weight label in the mm list when oUnitText is "MM" in any case, and
    ''' in the inch list otherwise. No exact match gives 0, the BYLAYER position.
    ''' </summary>
    Private Function GetLineWeightIndex(ByVal value As String, ByVal oUnitText As String) As Integer
        If oUnitText.ToUpperInvariant = "MM" Then
            For index = 0 To LineWeightMetric.Length - 1
                If value.Equals(LineWeightMetricWithMM(index)) Then
                    Return index
                End If
            Next
        Else
            For index = 0 To LineWeightImperial.Length - 1
                If value.Equals(LineWeightImperialwithINCH(index)) Then
                    Return index
                End If
            Next
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Inverse of the overload above: returns the label at that position in the unit's list. An
    ''' index outside 0 to 24 throws.
    ''' </summary>
    Private Function GetLineWeightByIndex(ByVal index As Integer, ByVal oUnitText As String) As String
        If oUnitText.ToUpperInvariant = "MM" Then
            Return LineWeightMetricWithMM(index)
        Else
            Return LineWeightImperialwithINCH(index)
        End If

    End Function
    ''' <summary>
    ''' Parses the stored weight with CDbl and compares it numerically with the metric or inch table
    ''' from index 1, so "0.250" still matches 0.25. The label comes from the current drop-down
    ''' items at that index, so it follows the list SetLineWeightDropdownlist loaded last. No match
    ''' gives item 1. CDbl throws on BYLAYER, so callers test for it first.
    ''' </summary>
    Private Function GetLineWeightIndex(ByVal value As String, Optional ByVal isMetric As Boolean = True) As String
        If isMetric Then
            For index = 1 To LineWeightMetric.Length - 1 'USed to directly show the weight value in cmb
                If CDbl(value).Equals(CDbl(LineWeightMetric(index))) Then
                    Return CStr(ConnectionLineWeight.Items(index))
                End If
            Next
            Return CStr(ConnectionLineWeight.Items(1))
        Else
            For index = 1 To LineWeightImperial.Length - 1
                If CDbl(value).Equals(CDbl(LineWeightImperial(index))) Then
                    Return CStr(ConnectionLineWeight.Items(index))
                End If
            Next
            Return CStr(ConnectionLineWeight.Items(1))
        End If
    End Function
    ''' <summary>
    ''' Rounds the value to three decimals before comparing, so 0.2504 matches 0.25 at index 8. The
    ''' table used follows oImperial, and an unmatched value returns item 0, BYLAYER.
    ''' </summary>
    Private Function GetLineWeight(ByVal value As Double) As String
        Dim Item As  Integer=0
        value = Math.Round(value, 3)
        If Not oImperial Then
            For index = 1 To LineWeightMetric.Length - 1
                If value.Equals(CDbl(LineWeightMetric(index))) Then
                    Item = index
                    'previously we were returning value as per string format(weight_mm,index). Here we want to show only value based if combo so return index as item.
                    Return CStr(ConnectionLineWeight.Items(Item))
                End If
            Next
        Else
            For index = 1 To LineWeightImperial.Length - 1
                If value.Equals(CDbl(LineWeightImperial(index))) Then
                    Item = index
                    Return CStr(ConnectionLineWeight.Items(Item))
                End If
            Next
        End If
        Return CStr(ConnectionLineWeight.Items(Item))
    End Function


    ''' <summary>
    ''' Turns a drop-down label back into a number: it finds the label's position in the labelled
    ''' list and reads the numeric metric table at that position, so "0.25 mm" gives 0.25. An
    ''' unmatched label gives 0.00. BYLAYER at position 0 would fail CDbl, so callers handle it
    ''' before calling.
    ''' </summary>
    Private Function GetLineWeightFromDrpdown(ByVal value As String) As Double
        If Not oImperial Then
            For index = 0 To LineWeightMetricWithMM.Length - 1
                If value.Equals(LineWeightMetricWithMM(index)) Then
                    Return CDbl(LineWeightMetric(index))
                End If
            Next
            Return CDbl(LineWeightMetric(1))
        Else
            For index = 0 To LineWeightImperialwithINCH.Length - 1
                If value.Equals(LineWeightImperialwithINCH(index)) Then
                    Return CDbl(LineWeightMetric(index))
                End If
            Next
            Return CDbl(LineWeightMetric(1))
        End If
    End Function

    ''' <summary>
    ''' Must be set before LoadConnectionLines and UpdateConnectionLines, since both read oImperial.
    ''' Setting it also keeps oUnit at "mm" or "inch".
    ''' </summary>
    Public WriteOnly Property ImperialUnit() As Boolean
        Set(ByVal value As Boolean)
            oImperial = value
            If Not oImperial Then
                oUnit = "mm"
            Else
                oUnit = "inch"
            End If

        End Set
    End Property

    ''' <summary>
    ''' Reacts only to column index 8, the ISO column, on a real row. Ticking a built-in row writes
    ''' its ISO layer and BYLAYER values and locks every cell. Unticking unlocks the style cells,
    ''' keeps name and type locked and leaves the ISO values in place. On rows whose ISO cell is a
    ''' text cell the checkbox cast fails, and the empty Catch ignores it.
    ''' </summary>
    Private Sub DGVConnections_CellValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DGVConnections.CellValueChanged
        Try
            If DGVConnections.Rows.Count > 0 Then

                If e.ColumnIndex = 8 And e.RowIndex <> -1 Then

                    Dim IsISOCell As DataGridViewCheckBoxCell = CType(DGVConnections.Rows(e.RowIndex).Cells("ISO"), DataGridViewCheckBoxCell)
                    Dim IsISOchecked As Boolean = CBool(IsISOCell.Value)
                    If IsISOchecked Then
                        Dim ColName As String = CStr(DGVConnections.Rows(e.RowIndex).Cells("InternalName").Value)
                        If ColName.ToUpperInvariant = "PRESSURE" Or ColName.ToUpperInvariant = "DRAIN" Or ColName.ToUpperInvariant = "TANK" _
                            Or ColName.ToUpperInvariant = "PILOT" Or ColName.ToUpperInvariant = "SUCTION" Or ColName.ToUpperInvariant = "WORKING" Then
                            If ColName.ToUpperInvariant = "PRESSURE" Then
                                DGVConnections.Rows(e.RowIndex).Cells("ConnectionLayer").Value = "ISO_LIN_PRE"
                            ElseIf ColName.ToUpperInvariant = "DRAIN" Then
                                DGVConnections.Rows(e.RowIndex).Cells("ConnectionLayer").Value = "ISO_LIN_DRA"
                            ElseIf ColName.ToUpperInvariant = "TANK" Then
                                DGVConnections.Rows(e.RowIndex).Cells("ConnectionLayer").Value = "ISO_LIN_RES"
                            ElseIf ColName.ToUpperInvariant = "PILOT" Then
                                DGVConnections.Rows(e.RowIndex).Cells("ConnectionLayer").Value = "ISO_LIN_CON"
                            ElseIf ColName.ToUpperInvariant = "SUCTION" Then
                                ' TANK and SUCTION both use the ISO_LIN_RES layer.
                                DGVConnections.Rows(e.RowIndex).Cells("ConnectionLayer").Value = "ISO_LIN_RES"
                            ElseIf ColName.ToUpperInvariant = "WORKING" Then
                                DGVConnections.Rows(e.RowIndex).Cells("ConnectionLayer").Value = "ISO_LIN_WOR"
                            End If
                            ' LineTypDict("BYLAYER") is the BYLAYER preview built by
                            ' PopulateLayerAndLineType, so the cell gets the exact item text that
                            ' saving can map back.
                            DGVConnections.Rows(e.RowIndex).Cells("ConnectionLineType").Value = LineTypDict("BYLAYER")
                            DGVConnections.Rows(e.RowIndex).Cells("Color").Value = "BYLAYER"
                            DGVConnections.Rows(e.RowIndex).Cells("ConnectionLineWeight").Value = "BYLAYER"
                            DGVConnections.Rows(e.RowIndex).Cells("ConnectionName").ReadOnly = True
                            DGVConnections.Rows(e.RowIndex).Cells("ConnectionLineType").ReadOnly = True
                            DGVConnections.Rows(e.RowIndex).Cells("ConnectionLineWeight").ReadOnly = True
                            DGVConnections.Rows(e.RowIndex).Cells("ConnectionScale").ReadOnly = True
                            DGVConnections.Rows(e.RowIndex).Cells("Color").ReadOnly = True
                            DGVConnections.Rows(e.RowIndex).Cells("ConnectionLayer").ReadOnly = True
                            DGVConnections.Rows(e.RowIndex).Cells("Type").ReadOnly = True
                        End If
                    ElseIf (Not IsISOchecked) Then
                        Dim ColName As String = CStr(DGVConnections.Rows(e.RowIndex).Cells("InternalName").Value)
                        If ColName.ToUpperInvariant = "PRESSURE" Or ColName.ToUpperInvariant = "DRAIN" Or ColName.ToUpperInvariant = "TANK" _
                            Or ColName.ToUpperInvariant = "PILOT" Or ColName.ToUpperInvariant = "SUCTION" Or ColName.ToUpperInvariant = "WORKING" Then
                            'then enable linetype, color, layer, lineweight and scale
                            DGVConnections.Rows(e.RowIndex).Cells("ConnectionName").ReadOnly = True
                            DGVConnections.Rows(e.RowIndex).Cells("Type").ReadOnly = True
                            DGVConnections.Rows(e.RowIndex).Cells("ConnectionLineType").ReadOnly = False
                            DGVConnections.Rows(e.RowIndex).Cells("ConnectionLineWeight").ReadOnly = False
                            DGVConnections.Rows(e.RowIndex).Cells("ConnectionScale").ReadOnly = False
                            DGVConnections.Rows(e.RowIndex).Cells("Color").ReadOnly = False
                            DGVConnections.Rows(e.RowIndex).Cells("ConnectionLayer").ReadOnly = False
                        End If
                    End If
                End If
            End If
        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Shows drop-down arrows on the current row's weight, layer, line type and hydraulic Type
    ''' cells, and hides them on every other row, so arrows appear on only one row at a time.
    ''' </summary>
    Private Sub DGVConnections_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DGVConnections.SelectionChanged
        If Not DGVConnections.RowCount <= 0 Then
            Dim row As DataGridViewRow = DGVConnections.CurrentRow
            For Each row In DGVConnections.Rows
                If row.Index = DGVConnections.CurrentRow.Index Then
                    Dim cmbcellWeight As DataGridViewComboBoxCell
                    cmbcellWeight = CType(row.Cells("ConnectionLineWeight"), DataGridViewComboBoxCell)
                    cmbcellWeight.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
                    Dim cmbcellLayer As DataGridViewComboBoxCell
                    cmbcellLayer = CType(row.Cells("ConnectionLayer"), DataGridViewComboBoxCell)
                    cmbcellLayer.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton

                    Dim cmbcellLinetype As DataGridViewComboBoxCell
                    cmbcellLinetype = CType(row.Cells("ConnectionLineType"), DataGridViewComboBoxCell)
                    cmbcellLinetype.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
                    ' The Electrical Tag marks a Type text cell, which cannot be cast to a combo
                    ' cell, so it is only kept read-only.
                    If row.Cells("Type").Tag = "Electrical" Then
                        Dim Elecell As DataGridViewTextBoxCell
                        Elecell = CType(row.Cells("Type"), DataGridViewTextBoxCell)
                        Elecell.ReadOnly = True
                    Else : Dim cmbcell As DataGridViewComboBoxCell
                        cmbcell = CType(row.Cells("Type"), DataGridViewComboBoxCell)
                        cmbcell.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
                    End If

                Else
                    Dim cmbcellWeight As DataGridViewComboBoxCell
                    cmbcellWeight = CType(row.Cells("ConnectionLineWeight"), DataGridViewComboBoxCell)
                    cmbcellWeight.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
                    Dim cmbcellLayer As DataGridViewComboBoxCell
                    cmbcellLayer = CType(row.Cells("ConnectionLayer"), DataGridViewComboBoxCell)
                    cmbcellLayer.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing

                    Dim cmbcellLinetype As DataGridViewComboBoxCell
                    cmbcellLinetype = CType(row.Cells("ConnectionLineType"), DataGridViewComboBoxCell)
                    cmbcellLinetype.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
                    If row.Cells("Type").Tag = "Electrical" Then
                        Dim Elecell As DataGridViewTextBoxCell
                        Elecell = CType(row.Cells("Type"), DataGridViewTextBoxCell)
                        Elecell.ReadOnly = True
                    Else : Dim cmbcell As DataGridViewComboBoxCell
                        cmbcell = CType(row.Cells("Type"), DataGridViewComboBoxCell)
                        cmbcell.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
                    End If

                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Forces every combo editor to DropDownList, so only listed values can be chosen. Column index
    ''' 2 is the line type column, the only one that gets the commit handler.
    ''' </summary>
    Private Sub DGVConnections_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles DGVConnections.EditingControlShowing
        Dim cb As ComboBox
        If TypeOf e.Control Is ComboBox Then
            cb = CType(e.Control, ComboBox)
            cb.DropDownStyle = ComboBoxStyle.DropDownList
            If Me.DGVConnections.CurrentCell.ColumnIndex = 2 Then
                Dim oComboBox As ComboBox = CType(e.Control, ComboBox)
                ' The grid reuses its editing control, so the handler is removed before it is
                ' added; this way one selection runs it once.
                RemoveHandler oComboBox.SelectionChangeCommitted, New EventHandler(AddressOf ComboBox_SelectionChangeCommitted)
                AddHandler oComboBox.SelectionChangeCommitted, New EventHandler(AddressOf ComboBox_SelectionChangeCommitted)
                ' The taller items make room for the preview text.
                cb.ItemHeight = cb.ItemHeight * 2
            End If
            cb = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Acts only when the Others item is committed. It opens the drawing's line type dialog and, on
    ''' OK, selects the chosen type, adding a preview item for it first when it is new. Cancelling
    ''' leaves Others selected.
    ''' </summary>
    Private Sub ComboBox_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim myFont As New System.Drawing.Font("Microsoft Sans Serif", 8.25)
        Dim text As String = "_______"
        Dim initialX As Size = TextRenderer.MeasureText(text, myFont)
        Dim currentX As New Size
        Dim cbo As ComboBox = CType(sender, ComboBox)
        If cbo.SelectedItem.ToString = resManager.GetString("Others") Then
            Dim dlgLineTp As New LinetypeDialog()
            Dim dlgResult As DialogResult = dlgLineTp.ShowDialog()
            If dlgResult = DialogResult.OK Then
                Dim linepatid = dlgLineTp.Linetype
                Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
                Using acTrans As OpenCloseTransaction = acDoc.Database.TransactionManager.StartOpenCloseTransaction()
                    Try
                        acLineTypeTblRec = acTrans.GetObject(linepatid, OpenMode.ForRead)
                        If LineTypDict.ContainsKey(acLineTypeTblRec.Name.ToUpperInvariant) Then
                            cbo.SelectedItem = LineTypDict(acLineTypeTblRec.Name.ToUpperInvariant)

                        ElseIf acLineTypeTblRec.Name.ToUpperInvariant = "BYBLOCK" Then
                            ' BYBLOCK is not offered, so picking it in the dialog selects the
                            ' first item instead.
                            cbo.SelectedIndex = 0
                        Else
                            Dim NumSpace As Integer = acLineTypeTblRec.Comments.Length - 1
                            Dim linepatstring As String = String.Empty
                            ' currentX starts at zero, so at least one character of the
                            ' description is always taken when there is one.
                            Do While (currentX.Width <= initialX.Width) AndAlso NumSpace >= 0
                                linepatstring = acLineTypeTblRec.Comments(NumSpace) + linepatstring
                                NumSpace = NumSpace - 1
                                currentX = TextRenderer.MeasureText(linepatstring, myFont)
                            Loop
                            ' The new entry goes into both the column and the open editor. After
                            ' the column insert, Others sits at Count - 1, so Count - 2 is the new
                            ' item: [A, B, Others] becomes [A, B, New, Others], and index 2 is
                            ' selected.
                            ConnectionLineType.Items.Insert(ConnectionLineType.Items.Count - 1, linepatstring + "  " + acLineTypeTblRec.Name.ToUpperInvariant())
                            cbo.Items.Insert(ConnectionLineType.Items.Count - 2, linepatstring + "  " + acLineTypeTblRec.Name.ToUpperInvariant())
                            LineTypDict.Add(acLineTypeTblRec.Name.ToUpperInvariant(), linepatstring + "  " + acLineTypeTblRec.Name.ToUpperInvariant())
                            cbo.SelectedIndex = ConnectionLineType.Items.Count - 2
                        End If
                        acTrans.Commit()
                    Catch ex As System.Exception
                        acTrans.Abort()
                    End Try
                End Using
            End If
        End If
    End Sub

    ''' <summary>
    ''' Cancelling stops the grid's default error dialog, so a cell value that is not in its combo
    ''' list, such as a type text outside the Type items, does not interrupt the user.
    ''' </summary>
    Private Sub DGVConnections_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles DGVConnections.DataError
        e.Cancel = True

    End Sub
End Class
