Imports HyDrawCAD2024_Utility

Partial Friend Class FSettings
    Inherits System.Windows.Forms.Form

#Region "ItemID Tab: Get Component Settings"
    ''' <summary>
    ''' Pushes the item ID settings from oConfig into ItemIDCtl1. The Select Case sets the controls
    ''' for each naming style, and the block after it then sets shared fields that apply to every
    ''' style.
    ''' </summary>
    Private Sub LoadItemIDTabSettings()

        'Fill Separator Combobox
        Me.ItemIDCtl1.FillSeparatorComboBox(oConfig)

        With Me.ItemIDCtl1
            ' A naming style matching no case leaves the style controls as they were and goes
            ' straight to the common settings after End Select.
            Select Case oConfig.NamingStyle
                Case Settings.EnumNamingStyle.ISO
                    .OptionNameStyleISO.Checked = True
                    'DISABLE OPTIONS
                    .ChkComponentCode.Enabled = False
                    .chkCompIdenticalGrouping.Enabled = False
                    .CmbComponentSeparator.Enabled = False
                    .CmbComponentCount.Enabled = False
                    ' Exceptions from these selections are swallowed here, so a failed selection
                    ' leaves the combo box unchanged and loading carries on.
                    Try
                        If oConfig.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.Dash Then
                            .CmbComponentSeparator.SelectedItem = resManager.GetString("Dash")
                        ElseIf oConfig.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.Dot Then
                            .CmbComponentSeparator.SelectedItem = resManager.GetString("Dot")
                        Else
                            .CmbComponentSeparator.SelectedItem = resManager.GetString("None")
                        End If
                        If oConfig.ComponentItemIDCount = Settings.EnumItemIDCount.Alphabetic Then
                            .CmbComponentCount.SelectedItem = resManager.GetString("Alphabetic")
                        ElseIf oConfig.ComponentItemIDCount = Settings.EnumItemIDCount.Numeric Then
                            .CmbComponentCount.SelectedItem = resManager.GetString("Numeric")
                        Else
                            .CmbComponentCount.SelectedItem = resManager.GetString("None")
                        End If
                    Catch
                    End Try

                ' The four custom options ignore the stored separator and count and use fixed
                ' pairs. Option 1 is None/None, option 2 is None/Alphabetic, option 3 is
                ' Dot/Numeric and option 4 is Dash/Numeric.
                Case Settings.EnumNamingStyle.CustomOption1
                    .ChkComponentCode.Checked = oConfig.GroupByComponentCode
                    .chkCompIdenticalGrouping.Checked = True
                    .CmbComponentSeparator.Enabled = True
                    .CmbComponentCount.Enabled = True
                    .OptionNameStyleSequential.Checked = True
                    .CmbComponentSeparator.SelectedItem = resManager.GetString("None")
                    .CmbComponentCount.SelectedItem = resManager.GetString("None")

                Case Settings.EnumNamingStyle.CustomOption2
                    .ChkComponentCode.Checked = oConfig.GroupByComponentCode
                    .chkCompIdenticalGrouping.Checked = True
                    .CmbComponentSeparator.Enabled = True
                    .CmbComponentCount.Enabled = True
                    .OptionNameStyleSequential.Checked = True
                    .CmbComponentSeparator.SelectedItem = resManager.GetString("None")
                    .CmbComponentCount.SelectedItem = resManager.GetString("Alphabetic")

                Case Settings.EnumNamingStyle.CustomOption3
                    .ChkComponentCode.Checked = oConfig.GroupByComponentCode
                    .chkCompIdenticalGrouping.Checked = True
                    .CmbComponentSeparator.Enabled = True
                    .CmbComponentCount.Enabled = True
                    .OptionNameStyleSequential.Checked = True
                    .CmbComponentSeparator.SelectedItem = resManager.GetString("Dot")
                    .CmbComponentCount.SelectedItem = resManager.GetString("Numeric")

                Case Settings.EnumNamingStyle.CustomOption4
                    .ChkComponentCode.Checked = oConfig.GroupByComponentCode
                    .chkCompIdenticalGrouping.Checked = True
                    .CmbComponentSeparator.Enabled = True
                    .CmbComponentCount.Enabled = True
                    .OptionNameStyleSequential.Checked = True
                    .CmbComponentSeparator.SelectedItem = resManager.GetString("Dash")
                    .CmbComponentCount.SelectedItem = resManager.GetString("Numeric")

                ' In the sequential style the combo boxes show the stored separator and count.
                ' Whether they stay enabled is decided after End Select.
                Case Settings.EnumNamingStyle.Sequential
                    .OptionNameStyleSequential.Checked = True
                    .chkCompIdenticalGrouping.Checked = False
                    .chkCompIdenticalGrouping.Enabled = True
                    .CmbComponentSeparator.Enabled = False
                    .CmbComponentCount.Enabled = False

                    If oConfig.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.Dash Then
                        .CmbComponentSeparator.SelectedItem = resManager.GetString("Dash")
                    ElseIf oConfig.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.Dot Then
                        .CmbComponentSeparator.SelectedItem = resManager.GetString("Dot")
                    Else
                        .CmbComponentSeparator.SelectedItem = resManager.GetString("None")
                    End If
                    If oConfig.ComponentItemIDCount = Settings.EnumItemIDCount.Alphabetic Then
                        .CmbComponentCount.SelectedItem = resManager.GetString("Alphabetic")
                    ElseIf oConfig.ComponentItemIDCount = Settings.EnumItemIDCount.Numeric Then
                        .CmbComponentCount.SelectedItem = resManager.GetString("Numeric")
                    Else
                        .CmbComponentCount.SelectedItem = resManager.GetString("None")
                    End If

                    ' Grouping by component code is offered only when the start value passes
                    ' IsNumeric. For example, "100" enables the check box, while "A1" disables and
                    ' clears it.
                    If (IsNumeric(oConfig.CompItemIDStartWith)) Then
                        .ChkComponentCode.Enabled = True
                        .ChkComponentCode.Checked = oConfig.GroupByComponentCode
                    Else
                        .ChkComponentCode.Enabled = False
                        .ChkComponentCode.Checked = False
                    End If

            End Select

            .TxtCompItemID.Text = oConfig.CompItemIDStartWith
            ' Runs after the Select Case and overrides the grouping check box and the enabled
            ' state of both component combo boxes for every style, including ISO. Any change to
            ' those states inside the cases is lost unless this block changes too.
            If oConfig.CompGroupIdenticalItems Then
                .chkCompIdenticalGrouping.Checked = True
                .CmbComponentSeparator.Enabled = True
                .CmbComponentCount.Enabled = True
            Else
                .chkCompIdenticalGrouping.Checked = False
                .CmbComponentSeparator.Enabled = False
                .CmbComponentCount.Enabled = False
            End If
            If oConfig.HoseItemIDSameAsComponent Then
                .ChkHoseIDSameAsComp.Checked = True
            Else
                .ChkHoseIDSameAsComp.Checked = False
            End If
            .TxtHoseID.Text = oConfig.HoseItemIDStartWith
            If oConfig.HoseGroupIdenticalItems Then
                .chkHoseIdenticalGrouping.Checked = True
            Else
                .chkHoseIdenticalGrouping.Checked = False
            End If
            If oConfig.HoseItemIDSeparator = Settings.EnumItemIDSeparator.Dash Then
                .CmbHoseSeparator.SelectedItem = resManager.GetString("Dash")
            ElseIf oConfig.HoseItemIDSeparator = Settings.EnumItemIDSeparator.Dot Then
                .CmbHoseSeparator.SelectedItem = resManager.GetString("Dot")
            Else
                .CmbHoseSeparator.SelectedItem = resManager.GetString("None")
            End If

            If oConfig.HoseItemIDCount = Settings.EnumItemIDCount.Alphabetic Then
                .cmbHoseCount.SelectedItem = resManager.GetString("Alphabetic")
            ElseIf oConfig.HoseItemIDCount = Settings.EnumItemIDCount.Numeric Then
                .cmbHoseCount.SelectedItem = resManager.GetString("Numeric")
            Else
                .cmbHoseCount.SelectedItem = resManager.GetString("None")
            End If

            ' Only the tooltip title is set here, taken from the localized "ComponentGroupTooltip"
            ' entry.
            .ToolTipSettings.ToolTipTitle = resManager.GetString("ComponentGroupTooltip")

            If oConfig.DisplayAccessoryItemID Then
                .chkDiaplyAccryID.Checked = True
            Else
                .chkDiaplyAccryID.Checked = False
            End If

            If oConfig.DisplayAssemblyID Then
                .ChkDispAssemblyID.Checked = True
            Else
                .ChkDispAssemblyID.Checked = False
            End If

            If oConfig.DisplayAccessoryItemIDAsPerComponent Then
                .ChkAccessoryIdAsComp.Checked = True
            Else
                .ChkAccessoryIdAsComp.Checked = False
            End If

            ' Both flags must be set to check this box. For example, DisplayItemIDAsNo1 = True
            ' with DisplayAccessoryItemIDAsPerComponent = False leaves it cleared.
            If oConfig.DisplayItemIDAsNo1 And oConfig.DisplayAccessoryItemIDAsPerComponent Then
                .ChkCompItemNo1.Checked = True
            Else
                .ChkCompItemNo1.Checked = False
            End If

            If oConfig.ItemIDSeparator = Settings.EnumItemIDSeparator.Dash Then
                .CmbItemIDSeparator.SelectedItem = resManager.GetString("Dash")
            ElseIf oConfig.ItemIDSeparator = Settings.EnumItemIDSeparator.Dot Then
                .CmbItemIDSeparator.SelectedItem = resManager.GetString("Dot")
            Else
                .CmbItemIDSeparator.SelectedItem = resManager.GetString("None")
            End If

            If oConfig.AccessoryItemIDCount = Settings.EnumItemIDCount.Alphabetic Then
                .cmbAccessoryID.SelectedItem = resManager.GetString("Alphabetic")
            ElseIf oConfig.AccessoryItemIDCount = Settings.EnumItemIDCount.Numeric Then
                .cmbAccessoryID.SelectedItem = resManager.GetString("Numeric")
            Else
                .cmbAccessoryID.SelectedItem = resManager.GetString("None")
            End If


            ' Any stacking value other than horizontal selects the vertical radio button.
            If oConfig.AutoStackAccID = Settings.EnumAutoStackAccessoryID.horizontal Then
                .RadAccIDH.Checked = True
            Else
                .RadAccIDV.Checked = True
            End If

            If oConfig.AutomaticNumbering Then
                .ChkAutoNumbering.Checked = True
            Else
                .ChkAutoNumbering.Checked = False
            End If

        End With

    End Sub
#End Region

#Region "ItemID Tab: Save Component Settings"
    ''' <summary>
    ''' Reads ItemIDCtl1 back into oConfig, the reverse of LoadItemIDTabSettings. Combo boxes are
    ''' mapped by comparing their Text with the localized strings, and text that matches neither
    ''' Dash/Dot nor Alphabetic/Numeric is saved as None.
    ''' </summary>
    Private Sub SaveItemIDTabSettings()
        ' Every save marks the naming preference as custom, whatever was stored before.
        oConfig.NamingPreference = Settings.EnumNamingPreference.Custom

        If Me.ItemIDCtl1.OptionNameStyleISO.Checked Then
            oConfig.NamingStyle = Settings.EnumNamingStyle.ISO
            ' Both values set here stay False for ISO; the check boxes below are saved only for
            ' the other styles.
            oConfig.CompGroupIdenticalItems = False
            oConfig.GroupByComponentCode = False
        ElseIf Me.ItemIDCtl1.OptionNameStyleSequential.Checked Then
            ' Which of the five non-ISO styles is saved depends only on the radio button's Tag
            ' string. A Tag matching none of these leaves NamingStyle unchanged, as does having
            ' neither radio button checked.
            If Me.ItemIDCtl1.OptionNameStyleSequential.Tag = "kOption0" Then
                oConfig.NamingStyle = Settings.EnumNamingStyle.CustomOption1
            ElseIf Me.ItemIDCtl1.OptionNameStyleSequential.Tag = "kOption1" Then
                oConfig.NamingStyle = Settings.EnumNamingStyle.CustomOption2
            ElseIf Me.ItemIDCtl1.OptionNameStyleSequential.Tag = "kOption2" Then
                oConfig.NamingStyle = Settings.EnumNamingStyle.CustomOption3
            ElseIf Me.ItemIDCtl1.OptionNameStyleSequential.Tag = "kOption3" Then
                oConfig.NamingStyle = Settings.EnumNamingStyle.CustomOption4
            ElseIf Me.ItemIDCtl1.OptionNameStyleSequential.Tag = "kOptionSequential" Then
                oConfig.NamingStyle = Settings.EnumNamingStyle.Sequential
            End If
        End If

        ' Saves the check boxes for every style except ISO, which keeps the cleared values.
        oConfig.CompGroupIdenticalItems = Me.ItemIDCtl1.chkCompIdenticalGrouping.Checked And Not Me.ItemIDCtl1.OptionNameStyleISO.Checked

        oConfig.GroupByComponentCode = Me.ItemIDCtl1.ChkComponentCode.Checked And Not Me.ItemIDCtl1.OptionNameStyleISO.Checked
        ' The start text is saved as typed. On the next load it decides, through IsNumeric,
        ' whether component-code grouping can be enabled in the sequential style.
        oConfig.CompItemIDStartWith = Me.ItemIDCtl1.TxtCompItemID.Text
        ' Only the horizontal radio button is checked here; every other state saves vertical.
        If Me.ItemIDCtl1.RadAccIDH.Checked Then
            oConfig.AutoStackAccID = Settings.EnumAutoStackAccessoryID.horizontal
        Else
            oConfig.AutoStackAccID = Settings.EnumAutoStackAccessoryID.vertical
        End If
        ' Reads Text instead of SelectedItem, so whatever the combo box shows is what gets saved.
        If Me.ItemIDCtl1.CmbComponentSeparator.Text = resManager.GetString("Dash") Then
            oConfig.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.Dash
        ElseIf Me.ItemIDCtl1.CmbComponentSeparator.Text = resManager.GetString("Dot") Then
            oConfig.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.Dot
        Else
            oConfig.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.None
        End If
        If Me.ItemIDCtl1.CmbComponentCount.Text = resManager.GetString("Alphabetic") Then
            oConfig.ComponentItemIDCount = Settings.EnumItemIDCount.Alphabetic
        ElseIf Me.ItemIDCtl1.CmbComponentCount.Text = resManager.GetString("Numeric") Then
            oConfig.ComponentItemIDCount = Settings.EnumItemIDCount.Numeric
        Else
            oConfig.ComponentItemIDCount = Settings.EnumItemIDCount.None
        End If

        oConfig.DisplayAssemblyID = Me.ItemIDCtl1.ChkDispAssemblyID.Checked

        oConfig.HoseItemIDSameAsComponent = Me.ItemIDCtl1.ChkHoseIDSameAsComp.Checked
        oConfig.HoseItemIDStartWith = Me.ItemIDCtl1.TxtHoseID.Text
        oConfig.HoseGroupIdenticalItems = Me.ItemIDCtl1.chkHoseIdenticalGrouping.Checked
        If Me.ItemIDCtl1.CmbHoseSeparator.Text = resManager.GetString("Dash") Then
            oConfig.HoseItemIDSeparator = Settings.EnumItemIDSeparator.Dash
        ElseIf Me.ItemIDCtl1.CmbHoseSeparator.Text = resManager.GetString("Dot") Then
            oConfig.HoseItemIDSeparator = Settings.EnumItemIDSeparator.Dot
        Else
            oConfig.HoseItemIDSeparator = Settings.EnumItemIDSeparator.None
        End If
        If Me.ItemIDCtl1.cmbHoseCount.Text = resManager.GetString("Alphabetic") Then
            oConfig.HoseItemIDCount = Settings.EnumItemIDCount.Alphabetic
        ElseIf Me.ItemIDCtl1.cmbHoseCount.Text = resManager.GetString("Numeric") Then
            oConfig.HoseItemIDCount = Settings.EnumItemIDCount.Numeric
        Else
            oConfig.HoseItemIDCount = Settings.EnumItemIDCount.None
        End If

        ' The check box value maps straight onto the setting; unchecked saves False.
        If Me.ItemIDCtl1.chkDiaplyAccryID.Checked = False Then
            oConfig.DisplayAccessoryItemID = False
        Else
            oConfig.DisplayAccessoryItemID = True
        End If

        If Me.ItemIDCtl1.ChkAccessoryIdAsComp.Checked Then
            oConfig.DisplayAccessoryItemIDAsPerComponent = True
        Else
            oConfig.DisplayAccessoryItemIDAsPerComponent = False
        End If

        If Me.ItemIDCtl1.ChkCompItemNo1.Checked Then
            oConfig.DisplayItemIDAsNo1 = True
        Else
            oConfig.DisplayItemIDAsNo1 = False
        End If

        If Me.ItemIDCtl1.cmbAccessoryID.Text = resManager.GetString("Alphabetic") Then
            oConfig.AccessoryItemIDCount = Settings.EnumItemIDCount.Alphabetic
        ElseIf Me.ItemIDCtl1.cmbAccessoryID.Text = resManager.GetString("Numeric") Then
            oConfig.AccessoryItemIDCount = Settings.EnumItemIDCount.Numeric
        Else
            oConfig.AccessoryItemIDCount = Settings.EnumItemIDCount.None
        End If

        If Me.ItemIDCtl1.CmbItemIDSeparator.Text = resManager.GetString("Dash") Then
            oConfig.ItemIDSeparator = Settings.EnumItemIDSeparator.Dash
        ElseIf Me.ItemIDCtl1.CmbItemIDSeparator.Text = resManager.GetString("Dot") Then
            oConfig.ItemIDSeparator = Settings.EnumItemIDSeparator.Dot
        Else
            oConfig.ItemIDSeparator = Settings.EnumItemIDSeparator.None
        End If

        If Me.ItemIDCtl1.ChkAutoNumbering.Checked Then
            oConfig.AutomaticNumbering = True
        Else
            oConfig.AutomaticNumbering = False
        End If

    End Sub
#End Region

#Region "Connections: Load"
    ''' <summary>
    ''' Fills ConnectionCtl1 from a new ConnectionConfig and from the values in oConfig.
    ''' </summary>
    Private Sub LoadConnectionLineData()
        ' Each call builds a new ConnectionConfig, so the line list reflects that object as
        ' created now and not a copy kept by the form.
        Dim oConnectionConfig As New ConnectionConfig
        Dim oConnectionLines As ConnectionConfig.Connections = oConnectionConfig.ConnectionLines

        Me.ConnectionCtl1.LoadConnectionLines(oConnectionLines, acDoc)

        Me.ConnectionCtl1.TxtPressureLineVelocity.Text = oConfig.PressureLineVelocity
        Me.ConnectionCtl1.TxtReturnLineVelocity.Text = oConfig.ReturnLineVelocity
        ' The unit text is worked out once from the drawing unit and copied to the second label,
        ' so both velocity fields always show the same unit.
        Me.ConnectionCtl1.lblVelocityUnit1.Text = CUtility.GetVelocityUnit(oConfig.DrawingUnit)
        Me.ConnectionCtl1.lblVelocityUnit2.Text = Me.ConnectionCtl1.lblVelocityUnit1.Text
        Me.ConnectionCtl1.chkCircuitType.Checked = oConfig.CircuitType
        Me.ConnectionCtl1.chkGridSquare.Checked = oConfig.GridSquare
        Me.ConnectionCtl1.chkAutoInsert.Checked = oConfig.AutoInsert
        ' The check box holds the inverse of the setting. JumperOnIntersection = True leaves "no
        ' jumper" unchecked.
        If oConfig.JumperOnIntersection Then
            Me.ConnectionCtl1.ChkNoJumper.Checked = False
        Else
            Me.ConnectionCtl1.ChkNoJumper.Checked = True
        End If
        ' Only Inch selects the inch sizes; every other drawing unit shows the millimetre values.
        If oConfig.DrawingUnit = Settings.EnumUnitType.Inch Then
            Me.ConnectionCtl1.TxtJumperSize.Text = oConfig.JumperRadiusIN
            Me.ConnectionCtl1.TxtDotSize.Text = oConfig.ConnectorSizeIN
        Else
            Me.ConnectionCtl1.TxtJumperSize.Text = oConfig.JumperRadiusMM
            Me.ConnectionCtl1.TxtDotSize.Text = oConfig.ConnectorSizeMM
        End If

    End Sub
#End Region

    ''' <summary>
    ''' Creates LayerName in the drawing's layer table when no layer of that name exists, giving it
    ''' the colour decoded from LayerColor and the weight LayerWeight. Work happens in one
    ''' transaction: it is committed on success, aborted on any exception, and disposed in every
    ''' case.
    ''' </summary>
    Private Sub CheckLayerExist(ByVal LayerName As String, ByVal LayerColor As Integer, ByVal LayerWeight As Double)

        Dim actTrans As Autodesk.AutoCAD.DatabaseServices.Transaction = acDoc.Database.TransactionManager.StartTransaction()

        Try
            ' PORT_SYM and DEFPOINTS are skipped whatever their case. Leaving here still runs the
            ' Finally block, which disposes the transaction without committing it.
            If LayerName.ToUpper = "PORT_SYM" Or LayerName.ToUpper = "DEFPOINTS" Then
                Exit Sub
            End If

            Dim isExisting As Boolean = False

            Dim acLyrTbl As Autodesk.AutoCAD.DatabaseServices.LayerTable
            Dim acLydRecord As Autodesk.AutoCAD.DatabaseServices.LayerTableRecord
            acLyrTbl = actTrans.GetObject(acDoc.Database.LayerTableId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)

            ' Linear scan of every layer record. The name comparison ignores case, like the
            ' upper-cased check above.
            For Each objId As Autodesk.AutoCAD.DatabaseServices.ObjectId In acLyrTbl
                acLydRecord = actTrans.GetObject(objId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                If String.Equals(acLydRecord.Name, LayerName, StringComparison.OrdinalIgnoreCase) Then
                    isExisting = True
                    Exit For
                End If
            Next


            If Not isExisting Then
                ' The table was opened for read, and it must be upgraded to write before a record
                ' can be added.
                acLyrTbl.UpgradeOpen()

                Dim newColor As Autodesk.AutoCAD.Colors.Color

                ' GetRGB takes the low byte of LayerColor as red, the middle byte as green and the
                ' high byte as blue. For example, 65535 gives red 255, green 255 and blue 0.
                newColor = Autodesk.AutoCAD.Colors.Color.FromRgb(GetRGB(LayerColor, 1), GetRGB(LayerColor, 2), GetRGB(LayerColor, 3))

                acLydRecord = New Autodesk.AutoCAD.DatabaseServices.LayerTableRecord()

                acLydRecord.Name = LayerName
                acLydRecord.Color = newColor
                acLydRecord.LineWeight = LayerWeight

                acLyrTbl.Add(acLydRecord)

                ' Registers the new record with the transaction so it is written to the database
                ' when the commit succeeds.
                actTrans.AddNewlyCreatedDBObject(acLydRecord, True)
            End If

            actTrans.Commit()
        Catch ex As System.Exception
            actTrans.Abort()
        Finally
            actTrans.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Makes sure LineTypeName is in the drawing's line type table, loading it from a line type
    ''' file only when it is absent.
    ''' </summary>
    Private Sub LoadLineType(ByVal LineTypeName As String)
        Dim actTrans As Autodesk.AutoCAD.DatabaseServices.Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Try
            Dim acLineTbl As Autodesk.AutoCAD.DatabaseServices.LinetypeTable
            acLineTbl = actTrans.GetObject(acDoc.Database.LinetypeTableId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
            ' The name is upper-cased both for the check and for the load.
            If Not acLineTbl.Has(LineTypeName.ToUpper) Then
                Try
                    ' Any exception from the first file leads to a second attempt with HyDraw.lin.
                    ' If that also fails, the outer Catch aborts the transaction.
                    acDoc.Database.LoadLineTypeFile(LineTypeName.ToUpper, "HyDrawiso.lin")
                Catch
                    acDoc.Database.LoadLineTypeFile(LineTypeName.ToUpper, "HyDraw.lin")
                End Try
            End If
            actTrans.Commit()
        Catch ex As System.Exception
            actTrans.Abort()
        Finally
            actTrans.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Returns byte Num of a 24-bit colour: 1 is the low byte, 2 the middle and 3 the high. For
    ''' example, RGBVal 0x123456 with Num 2 gives (0x123456 \ 256) And 255 = 0x34. Values of
    ''' 16777216 and above, or below 0, keep only their low 24 bits, so
    ''' 16777471 gives the same bytes as 255.
    ''' </summary>
    Private Function GetRGB(ByRef RGBVal As Integer, ByRef Num As Short) As Integer
        If Num > 0 And Num < 4 And RGBVal > -1 And RGBVal < 16777216 Then
            ' The ^ operator binds tighter than \, so this divides by 1, 256 or 65536 before
            ' masking to the lowest byte.
            Return ((RGBVal \ 256 ^ (Num - 1)) And 255)
        Else
            Return GetRGB(((RGBVal Mod 16777216) + 16777216) Mod 16777216, Num)
        End If
    End Function

    ''' <summary>
    ''' Appends the drawing's layer and line type names to MiscClt1's envelope combo boxes inside
    ''' one read-only transaction. Nothing is cleared first, so the lists grow if this runs again on
    ''' the same controls.
    ''' </summary>
    Private Sub PopulateLayerAndLineType()
        Dim actTrans As Autodesk.AutoCAD.DatabaseServices.Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Try
            Dim acLydTbl As Autodesk.AutoCAD.DatabaseServices.LayerTable
            Dim acLnTypeTbl As Autodesk.AutoCAD.DatabaseServices.LinetypeTable
            acLydTbl = actTrans.GetObject(acDoc.Database.LayerTableId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
            acLnTypeTbl = actTrans.GetObject(acDoc.Database.LinetypeTableId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)


            Dim acLyrTblRec As Autodesk.AutoCAD.DatabaseServices.LayerTableRecord

            For Each objId As Autodesk.AutoCAD.DatabaseServices.ObjectId In acLydTbl
                acLyrTblRec = actTrans.GetObject(objId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)

                ' Defpoints is left out in any letter case, and every other layer is added without
                ' a duplicate check.
                If acLyrTblRec.Name.ToLower <> "defpoints" Then
                    MiscClt1.ComEnvelopeLayer.Items.Add(acLyrTblRec.Name)
                End If

            Next

            Dim acLnTypeTblRec As Autodesk.AutoCAD.DatabaseServices.LinetypeTableRecord

            For Each objId As Autodesk.AutoCAD.DatabaseServices.ObjectId In acLnTypeTbl

                acLnTypeTblRec = actTrans.GetObject(objId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)

                ' Only the exact name "ByBlock" is excluded. The Contains check keeps a name that
                ' is already listed from being added twice.
                If acLnTypeTblRec.Name <> "ByBlock" Then

                    If Not (MiscClt1.ComEnvelopeLineType.Items.Contains(acLnTypeTblRec.Name)) Then
                        MiscClt1.ComEnvelopeLineType.Items.Add(acLnTypeTblRec.Name)
                    End If

                End If

            Next
            ' The transaction only reads, so the commit changes nothing in the drawing; the Catch
            ' still aborts it if any record fails to open.
            actTrans.Commit()
        Catch ex As System.Exception
            actTrans.Abort()
        Finally
            actTrans.Dispose()
        End Try
    End Sub

End Class
