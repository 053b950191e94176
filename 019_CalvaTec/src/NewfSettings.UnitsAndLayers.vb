Imports System.Windows.Forms
Imports System.Collections.Generic
Imports System.Linq
Imports System.Text
Imports System.Resources
Imports System.Data
Imports System.Data.OleDb
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Geometry
Imports Microsoft.Win32
Imports HyDrawCAD2024_Utility
Imports Autodesk.AutoCAD.EditorInput

Partial Public Class NewfSettings
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every UnitImperialChanged event but acts only after isInitialise is True, so events
    ''' raised before that leave all controls untouched.
    ''' </summary>
    Public Sub UnitImperialChanged() Handles UnitsCtl1.UnitImperialChanged
        If isInitialise = False Then
            Return
        End If

        ' The event can also fire when the imperial option is being cleared; checking Checked
        ' means the work runs only when imperial is the new selection.
        If UnitsCtl1.RadImperial.Checked = True Then

            ' The flag is assigned before SetDistanceBetweenLines is called, so that call runs
            ' with the unit already switched.
            ConnectionDocCtl1.IsImperial = True
            ConnectionDocCtl1.SetDistanceBetweenLines()

            ConnectionAppCtl1.ImperialUnit = True
            ListsCtl1.IsMetricUnitType = False
            GaugePortCtl1.LblUnitDstFrmPort.Text = "inch"
            GaugePortCtl1.LblUnitConnDst.Text = "inch"


            MiscDocClt1.LblUnitCaption1.Text = "inch"
            MiscDocClt1.LblUnitCaption2.Text = "inch"
            MiscDocClt1.LblUnitCaption4.Text = "inch"
            MiscDocClt1.LblEnvelopeUnit.Text = "inch"
            ConnectionDocCtl1.Lbldotsizeunit.Text = "inch"
            ConnectionDocCtl1.Lbljumperunit.Text = "inch"
            ConnectionDocCtl1.LblUnitDistanceBwLine.Text = "inch"
            ConnectionDocCtl1.LblMinLengthUnit.Text = "inch"

            ' The advanced unit display is refreshed only when its check box is on; otherwise it
            ' keeps its current contents.
            If UnitsCtl1.ChkAdvancedUnit.Checked = True Then
                UnitsCtl1.DisplayUnits()
            End If


            ' The second velocity label copies the first, so both always show the same unit text.
            ConnectionDocCtl1.lblVelocityUnit1.Text = CUtility.GetVelocityUnit(Settings.EnumUnitType.Imperial)
            ConnectionDocCtl1.lblVelocityUnit2.Text = ConnectionDocCtl1.lblVelocityUnit1.Text

            ' Maximum is lowered before the values are assigned. NumericUpDown clamps its current
            ' Value down to a new, smaller Maximum, so a metric value such as 10 first becomes 2.
            ' Each oConfig inch size must then lie within Minimum..2, or the assignment throws,
            ' and nothing here catches it.
            MiscDocClt1.NumericItemID.Maximum = 2
            MiscDocClt1.NumericDisplayProp.Maximum = 2
            MiscDocClt1.NumericSolTextProp.Maximum = 2

            MiscDocClt1.NumericItemID.Value = oConfig.ItemNoTextSizeIN
            MiscDocClt1.NumericDisplayProp.Value = oConfig.DisplayTextSizeIN
            MiscDocClt1.NumericSolTextProp.Value = oConfig.SolenoidTextSizeIN

            ' The config values are converted to strings implicitly when they are assigned to the
            ' Text properties.
            GaugePortCtl1.TxtDstfrmPort.Text = oConfig.PortDistanceIN
            GaugePortCtl1.TxtConnDist.Text = oConfig.ConnectionDistanceIN

            ConnectionDocCtl1.TxtDotSize.Text = oConfig.ConnectorSizeIN
            ConnectionDocCtl1.TxtJumperSize.Text = oConfig.JumperRadiusIN
            ConnectionDocCtl1.TxtMinLength.Text = oConfig.ConnectionLengthDispTextIN
            ' Distancebwlines is a numeric control, so the inch value must fit its current range,
            ' just as the text sizes above must.
            ConnectionDocCtl1.Distancebwlines.Value = oConfig.DistanceBwLinesIN

            ' The first GetTextSize failure or out-of-range value stops the remaining assignments.
            ' The controls after it keep their previous values, and the exception is swallowed.
            Try
                ListsCtl1.PartListTextSize.Value = ListsCtl1.GetTextSize("PARTLIST", "INCH")
                ListsCtl1.PortListTextSize.Value = ListsCtl1.GetTextSize("PORTLIST", "INCH")
                ListsCtl1.HoseAssemblyListTextSize.Value = ListsCtl1.GetTextSize("HOSEASSEMBLYLIST", "INCH")
                ListsCtl1.NetListTextSize.Value = ListsCtl1.GetTextSize("NETLIST", "INCH")
                ListsCtl1.ActuationListTextSize.Value = ListsCtl1.GetTextSize("ACTUATIONLIST", "INCH")
                ListsCtl1.DesignNoteTextSize.Value = ListsCtl1.GetTextSize("DESIGNLIST", "INCH")
                ListsCtl1.Pipe_TubeTextSize.Value = ListsCtl1.GetTextSize("PIPEANDTUBELIST", "INCH")
                ListsCtl1.HoseConnectorTextSize.Value = ListsCtl1.GetTextSize("HOSECONNECTORLIST", "INCH")
            Catch ex As Exception

            End Try

            ListsCtl1.LblUnit1.Text = "inch"
            ListsCtl1.LblUnit2.Text = "inch"
            ListsCtl1.LblUnit3.Text = "inch"
            ListsCtl1.LblUnit4.Text = "inch"
            ListsCtl1.LblUnit5.Text = "inch"
            ListsCtl1.LblUnit6.Text = "inch"

            ListsCtl1.LblPipe_TubeUnit.Text = "inch"
            ListsCtl1.LblHoseConnectorUnit.Text = "inch"

            ' SetLineWeightDropdownlist clears and refills ComboEnvLweight for the new unit, so it
            ' must run before SelectedIndex is set. An index chosen earlier would be lost when
            ' Items.Clear runs.
            ListsCtl1.PopulateFormatsSettingsValue(String.Empty)
            SetLineWeightDropdownlist()
            MiscDocClt1.ComboEnvLweight.SelectedIndex = GetLineWeightindex(Convert.ToString(oConfig.EnvelopeLineWeight), True)
            ' The first argument is the unit just selected and the second is the one being left;
            ' the metric handler passes the same pair reversed.
            ConnectionAppCtl1.UpdateConnectionLines("Imperial", "MM")

        End If
    End Sub

    ''' <summary>
    ''' Change the unit to metric.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UnitMetricChanged() Handles UnitsCtl1.UnitMetricChanged
        ' Same gate as the imperial handler: nothing changes until isInitialise is True.
        If isInitialise = False Then
            Return
        End If

        ' Acts only when metric is the newly checked option, so clearing the metric radio does not
        ' rerun this work.
        If UnitsCtl1.RadMetric.Checked = True Then
            ConnectionDocCtl1.IsImperial = False
            ConnectionDocCtl1.SetDistanceBetweenLines()

            ConnectionAppCtl1.ImperialUnit = False
            ListsCtl1.IsMetricUnitType = True
            GaugePortCtl1.LblUnitDstFrmPort.Text = "mm"
            GaugePortCtl1.LblUnitConnDst.Text = "mm"

            MiscDocClt1.LblUnitCaption1.Text = "mm"
            MiscDocClt1.LblUnitCaption2.Text = "mm"
            MiscDocClt1.LblUnitCaption4.Text = "mm"
            MiscDocClt1.LblEnvelopeUnit.Text = "mm"
            ConnectionDocCtl1.Lbljumperunit.Text = "mm"
            ConnectionDocCtl1.Lbldotsizeunit.Text = "mm"
            ConnectionDocCtl1.LblUnitDistanceBwLine.Text = "mm"
            ConnectionDocCtl1.LblMinLengthUnit.Text = "mm"

            If UnitsCtl1.ChkAdvancedUnit.Checked = True Then
                UnitsCtl1.DisplayUnits()
            End If

            ConnectionDocCtl1.lblVelocityUnit1.Text = CUtility.GetVelocityUnit(Settings.EnumUnitType.Metric)
            ConnectionDocCtl1.lblVelocityUnit2.Text = ConnectionDocCtl1.lblVelocityUnit1.Text

            ' The limit is raised from the imperial 2 to 50 before the values are set, so
            ' millimetre sizes above 2 can be assigned without going out of range.
            MiscDocClt1.NumericItemID.Maximum = 50
            MiscDocClt1.NumericDisplayProp.Maximum = 50
            MiscDocClt1.NumericSolTextProp.Maximum = 50

            MiscDocClt1.NumericItemID.Value = oConfig.ItemNoTextSizeMM
            MiscDocClt1.NumericDisplayProp.Value = oConfig.DisplayTextSizeMM
            MiscDocClt1.NumericSolTextProp.Value = oConfig.SolenoidTextSizeMM

            GaugePortCtl1.TxtDstfrmPort.Text = oConfig.PortDistanceMM
            GaugePortCtl1.TxtConnDist.Text = oConfig.ConnectionDistanceMM

            ConnectionDocCtl1.TxtDotSize.Text = oConfig.ConnectorSizeMM
            ConnectionDocCtl1.TxtJumperSize.Text = oConfig.JumperRadiusMM
            ConnectionDocCtl1.TxtMinLength.Text = oConfig.ConnectionLengthDispTextMM
            ConnectionDocCtl1.Distancebwlines.Value = oConfig.DistanceBwLinesMM

            ' The list text-size controls are capped at 25 before their millimetre values are
            ' loaded. A stored value above 25 throws, and the Try below catches it.
            ListsCtl1.PartListTextSize.Maximum = CDec(25)
            ListsCtl1.PortListTextSize.Maximum = CDec(25)
            ListsCtl1.NetListTextSize.Maximum = CDec(25)
            ListsCtl1.HoseAssemblyListTextSize.Maximum = CDec(25)
            ListsCtl1.ActuationListTextSize.Maximum = CDec(25)
            ListsCtl1.DesignNoteTextSize.Maximum = CDec(25)
            ListsCtl1.Pipe_TubeTextSize.Maximum = CDec(25)
            ListsCtl1.HoseConnectorTextSize.Maximum = CDec(25)

            ' As in the imperial branch, the first failing lookup or assignment stops the rest and
            ' is swallowed.
            Try

                ListsCtl1.PartListTextSize.Value = ListsCtl1.GetTextSize("PARTLIST", "MM")
                ListsCtl1.PortListTextSize.Value = ListsCtl1.GetTextSize("PORTLIST", "MM")
                ListsCtl1.HoseAssemblyListTextSize.Value = ListsCtl1.GetTextSize("HOSEASSEMBLYLIST", "MM")
                ListsCtl1.NetListTextSize.Value = ListsCtl1.GetTextSize("NETLIST", "MM")
                ListsCtl1.ActuationListTextSize.Value = ListsCtl1.GetTextSize("ACTUATIONLIST", "MM")
                ListsCtl1.DesignNoteTextSize.Value = ListsCtl1.GetTextSize("DESIGNLIST", "MM")
                ListsCtl1.Pipe_TubeTextSize.Value = ListsCtl1.GetTextSize("PIPEANDTUBELIST", "MM")
                ListsCtl1.HoseConnectorTextSize.Value = ListsCtl1.GetTextSize("HOSECONNECTORLIST", "MM")

            Catch ex As Exception

            End Try

            ListsCtl1.LblUnit1.Text = "mm"
            ListsCtl1.LblUnit2.Text = "mm"
            ListsCtl1.LblUnit3.Text = "mm"
            ListsCtl1.LblUnit4.Text = "mm"
            ListsCtl1.LblUnit5.Text = "mm"
            ListsCtl1.LblUnit6.Text = "mm"

            ListsCtl1.LblPipe_TubeUnit.Text = "mm"
            ListsCtl1.LblHoseConnectorUnit.Text = "mm"

            ' The order matches the imperial branch: the line-weight list is refilled with the
            ' metric set before the envelope weight index is looked up and selected.
            ListsCtl1.PopulateFormatsSettingsValue(String.Empty)
            SetLineWeightDropdownlist()
            MiscDocClt1.ComboEnvLweight.SelectedIndex = GetLineWeightindex(Convert.ToString(oConfig.EnvelopeLineWeight), True)

            ' The arguments are reversed compared with the imperial handler: metric is the target
            ' unit, imperial the source.
            ConnectionAppCtl1.UpdateConnectionLines("MM", "Imperial")
        End If
    End Sub

    ''' <summary>
    ''' Adds five fixed ISO layers to the active drawing in one transaction, all with a 0.20 mm line
    ''' weight. PRE and CON use colour index 30, RES and DRA use 140, and WOR uses 70; CON and DRA
    ''' also get the DASHED line type. Failures are swallowed, so callers get no error signal.
    ''' </summary>
    Private Sub LoadISOLayers()
        Try

            ' The connection grid is emptied first, so this happens even when the layers already
            ' exist or creation fails.
            ConnectionAppCtl1.DGVConnections.Rows.Clear()

            Using objTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
                Try

                    Dim bRec As Boolean = False
                    Dim acLyrTbl As LayerTable
                    acLyrTbl = objTrans.GetObject(acDoc.Database.LayerTableId, OpenMode.ForRead)

                    ' Only ISO_LIN_PRE is tested. If it exists, the method returns without
                    ' checking or creating the other four layers.
                    If acLyrTbl.Has("ISO_LIN_PRE") = True Then
                        objTrans.Commit()
                        Return
                    End If

                    ' The table was opened ForRead, so it must be upgraded to write before Add is
                    ' called.
                    acLyrTbl.UpgradeOpen()

                    Dim CollectionLayer As New Dictionary(Of String, Integer)

                    Dim CurColor As Color = Color.FromColorIndex(ColorMethod.ByAci, 30)

                    Dim acLyrTblRec As New LayerTableRecord
                    acLyrTblRec.Name = "ISO_LIN_PRE"
                    acLyrTblRec.Color = CurColor
                    acLyrTblRec.LineWeight = LineWeight.LineWeight020
                    acLyrTbl.Add(acLyrTblRec)
                    ' Registers the new record with the transaction, so it is committed or rolled
                    ' back together with the other changes.
                    objTrans.AddNewlyCreatedDBObject(acLyrTblRec, True)
                    CollectionLayer.Add("ISO_LIN_PRE", 30)

                    CurColor = Color.FromColorIndex(ColorMethod.ByAci, 140)
                    acLyrTblRec = New LayerTableRecord
                    acLyrTblRec.Name = "ISO_LIN_RES"
                    acLyrTblRec.Color = CurColor
                    acLyrTblRec.LineWeight = LineWeight.LineWeight020

                    acLyrTbl.Add(acLyrTblRec)
                    objTrans.AddNewlyCreatedDBObject(acLyrTblRec, True)
                    CollectionLayer.Add("ISO_LIN_RES", 140)

                    CurColor = Color.FromColorIndex(ColorMethod.ByAci, 30)
                    acLyrTblRec = New LayerTableRecord
                    acLyrTblRec.Name = "ISO_LIN_CON"
                    acLyrTblRec.Color = CurColor
                    acLyrTblRec.LineWeight = LineWeight.LineWeight020
                    ' The line-type table is opened in the same transaction so that DASHED can be
                    ' looked up by name.
                    Dim acLineTypTbl As LinetypeTable
                    acLineTypTbl = objTrans.GetObject(acDoc.Database.LinetypeTableId, OpenMode.ForRead)

                    ' When DASHED is missing, LoadLineType loads it in a transaction nested inside
                    ' this one. If that load fails, Item("DASHED") throws, and the Catch below
                    ' aborts the whole transaction, including the layers already added.
                    If acLineTypTbl.Has("DASHED") = True Then
                        acLyrTblRec.LinetypeObjectId = acLineTypTbl.Item("DASHED")
                    Else
                        LoadLineType("DASHED")
                        acLyrTblRec.LinetypeObjectId = acLineTypTbl.Item("DASHED")
                    End If

                    acLyrTbl.Add(acLyrTblRec)
                    objTrans.AddNewlyCreatedDBObject(acLyrTblRec, True)
                    CollectionLayer.Add("ISO_LIN_CON", 30)

                    CurColor = Color.FromColorIndex(ColorMethod.ByAci, 140)
                    acLyrTblRec = New LayerTableRecord
                    acLyrTblRec.Name = "ISO_LIN_DRA"
                    acLyrTblRec.Color = CurColor
                    acLyrTblRec.LineWeight = LineWeight.LineWeight020

                    ' DASHED was normally loaded for ISO_LIN_CON just above, so the Else branch
                    ' here runs only if that load did not add it.
                    If acLineTypTbl.Has("DASHED") = True Then
                        acLyrTblRec.LinetypeObjectId = acLineTypTbl.Item("DASHED")
                    Else
                        LoadLineType("DASHED")
                        acLyrTblRec.LinetypeObjectId = acLineTypTbl.Item("DASHED")
                    End If

                    acLyrTbl.Add(acLyrTblRec)
                    objTrans.AddNewlyCreatedDBObject(acLyrTblRec, True)
                    CollectionLayer.Add("ISO_LIN_DRA", 140)

                    acLineTypTbl.Dispose()

                    CurColor = Color.FromColorIndex(ColorMethod.ByAci, 70)
                    acLyrTblRec = New LayerTableRecord
                    acLyrTblRec.Name = "ISO_LIN_WOR"
                    acLyrTblRec.Color = CurColor
                    acLyrTblRec.LineWeight = LineWeight.LineWeight020

                    acLyrTbl.Add(acLyrTblRec)
                    objTrans.AddNewlyCreatedDBObject(acLyrTblRec, True)
                    CollectionLayer.Add("ISO_LIN_WOR", 70)

                    ' This single commit makes all five layers appear together. An exception
                    ' anywhere before it aborts every one of them.
                    objTrans.Commit()

                Catch
                    objTrans.Abort()
                End Try
            End Using
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Upper-cases the name with the invariant culture, both for the existence check and for the
    ''' load. It tries HyDrawiso.lin first and falls back to HyDraw.lin only if the first load
    ''' throws. If the fallback throws as well, the outer Catch aborts the transaction and the line
    ''' type stays missing.
    ''' </summary>
    Private Sub LoadLineType(ByVal LineTypeName As String)

        Using objTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
            Try

                Dim acLyrTbl As LinetypeTable
                acLyrTbl = objTrans.GetObject(acDoc.Database.LinetypeTableId, OpenMode.ForRead)

                If acLyrTbl.Has(LineTypeName.ToUpperInvariant()) = False Then
                    Try
                        acDoc.Database.LoadLineTypeFile(LineTypeName.ToUpperInvariant(), "HyDrawiso.lin")
                    Catch
                        acDoc.Database.LoadLineTypeFile(LineTypeName.ToUpperInvariant(), "HyDraw.lin")
                    End Try
                End If

                objTrans.Commit()

            Catch ex As Exception
                objTrans.Abort()
            End Try
        End Using

    End Sub

    ''' <summary>
    ''' Reads the connection-line collection from a new ConnectionConfig and hands it to the
    ''' application control together with acDoc. Any exception is swallowed, leaving the grid as it
    ''' was.
    ''' </summary>
    Private Sub LoadConnectionLineData()
        Try
            Dim oConConfig As New ConnectionConfig

            Dim cnCollection As ConnectionConfig.Connections = oConConfig.ConnectionLines

            ConnectionAppCtl1.LoadConnectionLines(cnCollection, acDoc)

        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Populate the layer
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub PopulateLayerAndLineType()

        ' Appends to the envelope layer and line-type combos without clearing them first. Only
        ' line types are checked for duplicates, so repeated calls add each layer name again.
        Using trans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
            Try

                Dim layerTable As LayerTable = CType(trans.GetObject(acDoc.Database.LayerTableId, OpenMode.ForRead),  _
                     LayerTable)

                Dim LineType As LinetypeTable = CType(trans.GetObject(acDoc.Database.LinetypeTableId, OpenMode.ForRead),  _
                    LinetypeTable)

                For Each layerId As ObjectId In layerTable
                    Dim record As LayerTableRecord = CType(trans.GetObject(layerId, OpenMode.ForRead), LayerTableRecord)
                    ' The comparison uses a lower-cased copy, so Defpoints is left out whatever
                    ' its case.
                    If Not record.Name.ToLowerInvariant() = "defpoints" Then
                        MiscDocClt1.ComEnvelopeLayer.Items.Add(record.Name)
                    End If
                Next

                For Each ObjeID As ObjectId In LineType
                    Dim Record As LinetypeTableRecord = CType(trans.GetObject(ObjeID, OpenMode.ForRead),  _
                     LinetypeTableRecord)

                    ' Only an exact, case-sensitive match of ByBlock is skipped; ByLayer and every
                    ' other line type are listed.
                    If Not Record.Name = "ByBlock" Then
                        If Not MiscDocClt1.ComEnvelopeLineType.Items.Contains(Record.Name) Then
                            MiscDocClt1.ComEnvelopeLineType.Items.Add(Record.Name)
                        End If
                    End If
                Next

                trans.Commit()

            Catch ex As Exception
                trans.Abort()
            End Try
        End Using

        Return
    End Sub

    ''' <summary>
    ''' Reads the proxy settings.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ReadConnectionSettings()
        ' The locals are handed to ReadProxySettings, and their trimmed values are copied into the
        ' internet control only when it returns True. Otherwise the controls and both proxy flags
        ' keep their previous state, and any exception is swallowed.
        Try

            Dim Host As String = String.Empty
            Dim Port As String = String.Empty
            Dim UserName As String = String.Empty
            Dim Password As String = String.Empty
            Dim oUtility As New CUtility

            Dim blnIsProConnection As Boolean
            Dim blnIsProxyAuth As Boolean

            If (oUtility.ReadProxySettings(Host, Port, UserName, Password, blnIsProConnection, blnIsProxyAuth) = True) Then
                InternetSettingCtl1.TxtHost.Text = Host.Trim()
                InternetSettingCtl1.TxtPort.Text = Port.Trim()
                InternetSettingCtl1.TxtUserName.Text = UserName.Trim()
                InternetSettingCtl1.TxtPwd.Text = Password.Trim()
                IsProxyConn = blnIsProConnection
                IsProxyAuth = blnIsProxyAuth

                ' Both radio buttons are set explicitly, so exactly one reflects the stored
                ' connection mode.
                If IsProxyConn = True Then
                    InternetSettingCtl1.RadDirectConn.Checked = False
                    InternetSettingCtl1.RadProxy.Checked = True
                Else
                    InternetSettingCtl1.RadDirectConn.Checked = True
                    InternetSettingCtl1.RadProxy.Checked = False
                End If

                ' The user name and password fields are enabled only when authentication is on.
                ' Their text is still filled above even when they end up disabled.
                If IsProxyAuth = True Then
                    InternetSettingCtl1.ChkAuth.Checked = True
                    InternetSettingCtl1.TxtUserName.Enabled = True
                    InternetSettingCtl1.TxtPwd.Enabled = True
                Else
                    InternetSettingCtl1.ChkAuth.Checked = False
                    InternetSettingCtl1.TxtUserName.Enabled = False
                    InternetSettingCtl1.TxtPwd.Enabled = False
                End If

            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Clearing the items also resets the selection, so callers must choose an index afterwards.
    ''' Any state other than metric checked gets the imperial weight list.
    ''' </summary>
    Private Sub SetLineWeightDropdownlist()
        Try
            MiscDocClt1.ComboEnvLweight.Items.Clear()
            If UnitsCtl1.RadMetric.Checked = True Then
                MiscDocClt1.ComboEnvLweight.Items.AddRange(CommonFunc.LineWeightMetric)
            Else
                MiscDocClt1.ComboEnvLweight.Items.AddRange(CommonFunc.LineWeightImperial)
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when all three text sizes pass. The positive-value checks run for item ID,
    ''' display, then solenoid, followed by the blank-text checks in the same order. The first
    ''' failure shows a resource message under msgCaption, focuses that control and returns False.
    ''' For example, with item ID 0.5 and display 0, the display control gets focus and the solenoid
    ''' size is never checked.
    ''' </summary>
    Private Function ValidateMiscData() As Boolean
        Dim ErrMsg As String

        ' The control's Decimal Value is converted to Double, so zero and any negative value are
        ' both rejected.
        If Convert.ToDouble(MiscDocClt1.NumericItemID.Value) <= 0 Then
            ErrMsg = resManager.GetString("TextSizeShouldNotBeZero")
            MsgBox(ErrMsg, MsgBoxStyle.OkOnly, msgCaption)
            MiscDocClt1.NumericItemID.Focus()
            Return False
        End If

        If Convert.ToDouble(MiscDocClt1.NumericDisplayProp.Value) <= 0 Then
            ErrMsg = resManager.GetString("TextSizeShouldNotBeZero")
            MsgBox(ErrMsg, MsgBoxStyle.OkOnly, msgCaption)
            MiscDocClt1.NumericDisplayProp.Focus()
            Return False
        End If

        If Convert.ToDouble(MiscDocClt1.NumericSolTextProp.Value) <= 0 Then
            ErrMsg = resManager.GetString("TextSizeShouldNotBeZero")
            MsgBox(ErrMsg, MsgBoxStyle.OkOnly, msgCaption)
            MiscDocClt1.NumericSolTextProp.Focus()
            Return False
        End If

        ' The text is trimmed first, so a field holding only spaces counts as blank.
        If String.IsNullOrEmpty(Trim(MiscDocClt1.NumericItemID.Text)) = True Then
            ErrMsg = resManager.GetString("TextSizeCanNotBeBlank")
            MsgBox(ErrMsg, MsgBoxStyle.OkOnly, msgCaption)
            MiscDocClt1.NumericItemID.Focus()
            Return False
        End If

        If String.IsNullOrEmpty(Trim(MiscDocClt1.NumericDisplayProp.Text)) = True Then
            ErrMsg = resManager.GetString("TextSizeCanNotBeBlank")
            MsgBox(ErrMsg, MsgBoxStyle.OkOnly, msgCaption)
            MiscDocClt1.NumericDisplayProp.Focus()
            Return False
        End If

        If String.IsNullOrEmpty(Trim(MiscDocClt1.NumericSolTextProp.Text)) = True Then
            ErrMsg = resManager.GetString("TextSizeCanNotBeBlank")
            MsgBox(ErrMsg, MsgBoxStyle.OkOnly, msgCaption)
            MiscDocClt1.NumericSolTextProp.Focus()
            Return False
        End If


        Return True
    End Function


End Class
