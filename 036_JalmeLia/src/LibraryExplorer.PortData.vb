Imports System.Collections.ObjectModel
Imports System.Drawing
Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD_CommonFunction
Imports HyDrawCAD_Connections
Imports TalvaBex
Imports HyDrawCAD2024_Utility
Imports VestLocalization
Imports System.Windows.Forms

Partial Public Class LibraryExplorer
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Mirrors the block reference in place and commits in its own transaction. The mirror line
    ''' runs along +X through the insertion point, so Y values are reflected about the insertion
    ''' point's Y while X is kept. The length of the offset taken from the extents only gives the
    ''' line its direction.
    ''' </summary>
    Private Sub Flip(oInsertedBlkRefID As ObjectId)
        Using oActiveTransaction As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction()
            Dim oSymbolBlkRef As BlockReference = oActiveTransaction.GetObject(oInsertedBlkRefID, OpenMode.ForWrite)
            Dim symbolmaxpt As Point3d = oSymbolBlkRef.GeometricExtents.MaxPoint
            Dim symbolminpt As Point3d = oSymbolBlkRef.GeometricExtents.MinPoint
            Dim SecondPoint As New Point3d(oSymbolBlkRef.Position.X + (symbolmaxpt.X - symbolminpt.X), oSymbolBlkRef.Position.Y, 0)
            Dim oMirrorLine As New Line3d(oSymbolBlkRef.Position, SecondPoint)
            oSymbolBlkRef.TransformBy(Matrix3d.Mirroring(oMirrorLine))
            oActiveTransaction.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Runs inside the caller's transaction. It first collects the name and world position of every
    ''' nested block named PORT in the new symbol. Then, for each pending connection, it picks a
    ''' port, moves the polyline end there through reDrawConnections, and removes that port from the
    ''' list, so no port receives two connections.
    ''' </summary>
    Private Sub ConnectionReCreation(otrans As Transaction, SymbolObjId As ObjectId)
        Dim newBlkRef As BlockReference = otrans.GetObject(SymbolObjId, OpenMode.ForRead)
        Dim ports As New List(Of KeyValuePair(Of String, Point3d))
        Dim newBLkRecord As BlockTableRecord = otrans.GetObject(newBlkRef.BlockTableRecord, OpenMode.ForRead)
        Dim entity As DBObject = Nothing
        Dim block As BlockReference = Nothing
        Dim btrenumerator As BlockTableRecordEnumerator = newBLkRecord.GetEnumerator()
        Do While btrenumerator.MoveNext()
            entity = otrans.GetObject(btrenumerator.Current, OpenMode.ForRead)
            If TypeOf entity Is BlockReference Then
                block = entity
                If block.Name.ToUpper() = "PORT" Then
                    ' Nested positions are in block space, so the outer block transform is applied
                    ' to get drawing coordinates. Example: a port at (2,0) in a block inserted at
                    ' (10,5) with no rotation or scale ends up at (12,5).
                    Dim blkpos As Point3d = block.Position.TransformBy(newBlkRef.BlockTransform)
                    Dim signAttrs As AttributeCollection = block.AttributeCollection
                    For Each metaId As ObjectId In signAttrs
                        Dim metaAttr As AttributeReference = otrans.GetObject(metaId, OpenMode.ForRead)
                        If metaAttr.Tag = "PORT_NAME" Then
                            ' Names are upper-cased here and in the lookup below, so the matching
                            ' ignores case.
                            ports.Add(New KeyValuePair(Of String, Point3d)(CType(metaAttr, DBText).TextString.ToUpper(), blkpos))
                        End If
                    Next
                End If
            End If
        Loop
        ' The loop works on a snapshot because reDrawConnections removes entries from polyLineList
        ' while this loop is still running.
        For Each poly In polyLineList.ToList()
            Dim polydata = poly.Value
            Dim datasplit = polydata.Split("@")
            ' An entry without an "@" gives no port name and is left untouched.
            If datasplit.Length < 2 Then
                Continue For
            End If
            Dim porttoChange = datasplit(1).ToUpper()
            Dim porttopos = Point3d.Origin
            Dim ind = -1
            For i = 0 To ports.Count - 1
                If ports(i).Key = porttoChange Then
                    ind = i
                    porttopos = ports(i).Value
                    Exit For
                End If
            Next
            ' No port with that name exists. The fallback point is the port's old position from
            ' portsPositionDict, or else the current end of the polyline. The nearest remaining
            ' port to that point is then used.
            If ind = -1 Then
                Dim connportpos = Point3d.Origin
                If porttoChange <> String.Empty Then
                    For Each curport In portsPositionDict
                        If curport.Value.ToUpper() = porttoChange Then
                            connportpos = curport.Key
                            Exit For
                        End If
                    Next
                End If
                ' Point3d.Origin marks "not found" here, so an old port that was really at the
                ' origin is treated the same as a missing one.
                If connportpos = Point3d.Origin Then
                    Dim mPnt As Point3d = Point3d.Origin
                    Dim pline As Polyline = TryCast(otrans.GetObject(poly.Key, OpenMode.ForRead), Polyline)
                    If pline IsNot Nothing Then
                        If String.Equals(datasplit(0), "StartPoint", StringComparison.OrdinalIgnoreCase) Then
                            mPnt = pline.StartPoint
                        Else
                            mPnt = pline.EndPoint
                        End If
                    End If
                    connportpos = mPnt
                End If
                ' Nearest-port search. Example: with ports at (0,10) and (5,5) and a fallback
                ' point of (6,6), the distances are about 7.2 and 1.4, so the port at (5,5) is
                ' chosen. If no ports are left, ind stays -1 and the polyline is not moved.
                Dim mindistance As Double = Double.MaxValue
                For i = 0 To ports.Count - 1
                    Dim curdistance = ports(i).Value.DistanceTo(connportpos)
                    If curdistance < mindistance Then
                        mindistance = curdistance
                        ind = i
                        porttopos = ports(i).Value
                    End If
                Next
            End If
            If ind >= 0 Then
                reDrawConnections(otrans, polyLineList, polydata, porttopos)
                ports.RemoveAt(ind)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Handles only the first key whose value equals strVal exactly. That polyline's start vertex
    ''' (index 0) or end vertex (last index) is moved to the given position, and the polyline is
    ''' then dropped from the shared polyLineList.
    ''' </summary>
    Private Sub reDrawConnections(otrans As Transaction, ListColl As Dictionary(Of ObjectId, String), strVal As String, position As Point3d)
        For Each key In ListColl.Keys
            If ListColl(key) = strVal Then
                Dim strarr = strVal.Split("@")
                Dim pline As Polyline = otrans.GetObject(key, OpenMode.ForRead)
                Dim isStartPointfirst As Boolean
                isStartPointfirst = String.Equals(strarr(0), "StartPoint", StringComparison.OrdinalIgnoreCase)
                If isStartPointfirst Then
                    pline.UpgradeOpen()
                    pline.SetPointAt(0, New Point2d(position.X, position.Y))
                Else
                    pline.UpgradeOpen()
                    pline.SetPointAt(pline.NumberOfVertices - 1, New Point2d(position.X, position.Y))
                End If
                ' The entry is removed before the right-angle step, so this polyline is treated as
                ' re-attached from here on.
                polyLineList.Remove(key)
                CCommand.ChangeToRightAngleConnections(oActiveDocument, pline)
                ' After the right-angle step, the polyline is opened for write again if needed,
                ' and the same end is placed on the port a second time. The end stays on the port
                ' whatever that step did to the vertices. The stored connection data is then
                ' updated.
                If Not pline.IsWriteEnabled Then
                    pline.UpgradeOpen()
                End If
                If isStartPointfirst Then
                    pline.SetPointAt(0, New Point2d(position.X, position.Y))
                Else
                    pline.SetPointAt(pline.NumberOfVertices - 1, New Point2d(position.X, position.Y))
                End If
                ConnectionsManager.UpdateConnectionInfo(pline, oActiveDocument)
                pline.Dispose()
                ' The loop stops after one match, so the dictionary is not enumerated any further
                ' after the removal above.
                Exit For
            End If
        Next
    End Sub


    ''' <summary>
    ''' Populate Ports Image
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub PopulatePortImages(Optional ByVal IsSelected As Boolean = False, Optional ByVal SelectedDrawingName As String = "")
        Dim oCustomObj As CUtility
        Dim CustomListView As HyDrawSymbolListView
        Dim listOfFiles As New Collection(Of String)
        Dim strSymbolType() As String
        Dim SymbolPath As String
        Dim dInfo As DirectoryInfo
        Dim fInfo() As FileInfo
        Dim fCount As Integer

        Try
            oCustomObj = New CUtility

            CustomListView = Me.ListViewPort

            DrawingSettings = CUtility.ReadData(oActiveDocument)

            ' Selecting a symbol adds "Custom" to the drawing's semicolon-separated symbol list
            ' once, and saves it to the drawing. Later calls then list the custom folder as well.
            If Not DrawingSettings.PortSymbol.ToUpper.Contains("CUSTOM") And IsSelected = True Then
                DrawingSettings.PortSymbol = DrawingSettings.PortSymbol & ";" & "Custom"
                CUtility.SaveData(DrawingSettings, oActiveDocument)
            End If
            strSymbolType = DrawingSettings.PortSymbol.Split(";")

            If strSymbolType(0) Is Nothing Then
                strSymbolType(0) = "Circle"
            End If

            Try

                ' Each known type adds two list entries. Each entry wraps a symbol name in "@" and
                ' follows it with the library subfolder, the same format built for custom files
                ' below. Type names that are not recognised add nothing.
                For ind As Integer = 0 To strSymbolType.Length - 1
                    If strSymbolType(ind).ToUpper = "Circle".ToUpper() Then
                        listOfFiles.Add("@00148Circle@\Miscellaneous Symbols")
                        listOfFiles.Add("@00148Circle1@\Miscellaneous Symbols")
                    ElseIf strSymbolType(ind).ToUpper = "DoubleLine".ToUpper Then
                        listOfFiles.Add("@00148D Line@\Miscellaneous Symbols")
                        listOfFiles.Add("@00148D Line1@\Miscellaneous Symbols")
                    ElseIf strSymbolType(ind).ToUpper = "Oval".ToUpper Then
                        listOfFiles.Add("@00148Elipse@\Miscellaneous Symbols")
                        listOfFiles.Add("@00148Elipse1@\Miscellaneous Symbols")
                    ElseIf strSymbolType(ind).ToUpper = "Rectangle".ToUpper Then
                        listOfFiles.Add("@00148Rectangle@\Miscellaneous Symbols")
                        listOfFiles.Add("@00148Rectangle1@\Miscellaneous Symbols")
                    ElseIf strSymbolType(ind).ToUpper = "Square".ToUpper Then
                        listOfFiles.Add("@00148Square@\Miscellaneous Symbols")
                        listOfFiles.Add("@00148Square1@\Miscellaneous Symbols")
                    ElseIf strSymbolType(ind).ToUpper = "Custom".ToUpper Then

                        ' Custom symbols are found by scanning the dwg folder. Example:
                        ' "Valve.dwg" becomes "@Valve@\Miscellaneous Symbols\Custom". A missing
                        ' folder adds nothing.
                        SymbolPath = oCustomObj.SymbolLibraryPath & "\Miscellaneous Symbols\Custom\dwg"

                        If Directory.Exists(SymbolPath) Then
                            dInfo = My.Computer.FileSystem.GetDirectoryInfo(SymbolPath)
                            fInfo = dInfo.GetFiles()

                            For fCount = 0 To fInfo.Length - 1
                                If fInfo(fCount).Name.Contains(".dwg") Then
                                    listOfFiles.Add("@" & fInfo(fCount).Name.Replace(fInfo(fCount).Extension, "") & "@" & "\Miscellaneous Symbols\Custom")
                                End If
                            Next
                        End If

                    End If
                Next

                ' The list is 32 pixels high for each symbol type in the setting, not for each
                ' symbol shown.
                CustomListView.Height = 32 * strSymbolType.Length

            Catch ex As Exception
                ' Errors while collecting the default symbols (i.e. circle, square, etc) are ignored
                ' Most likely path for default symbols are not pointing to the right folder
            End Try

            '// Convert to Array of Symbol Names
            Dim vntSymbols() As String
            ReDim vntSymbols(listOfFiles.Count)

            For ind As Integer = 0 To listOfFiles.Count - 1
                vntSymbols(ind) = listOfFiles(ind)
            Next

            CustomListView.SearchedFrom = "Port"

            ' A plain refresh displays the symbols as not selected. After a selection, the given
            ' drawing name is passed on (an empty name gives the same call as the inner first
            ' branch) and the edit and delete buttons are enabled.
            If Not IsSelected Then
                CustomListView.DisplaySymbols(oCustomObj.SymbolLibraryPath, vntSymbols, False, "", False, Nothing) 'Custom Symbols
            Else
                If SelectedDrawingName.Equals("") Then
                    Me.ListViewPort.DisplaySymbols(oCustomObj.SymbolLibraryPath, vntSymbols, True, "", False, Nothing)
                Else
                    Me.ListViewPort.DisplaySymbols(oCustomObj.SymbolLibraryPath, vntSymbols, True, SelectedDrawingName, False, Nothing)
                End If

                Me.Btn_EditPort.Enabled = True
                Me.Btn_DeletePort.Enabled = True
            End If

            oCustomObj = Nothing

        Catch Ex As Exception
            MsgBox(Ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Returns one byte of a packed colour value, where Num 1 is the lowest byte and 3 the highest.
    ''' Example: RGBVal &amp;H123456 with Num 2 gives &amp;H1234 after the divide, and And 255
    ''' leaves &amp;H34, which is 52. Values of &amp;H1000000 or more, or below 0, keep their low
    ''' 24 bits and are tried again.
    ''' </summary>
    Private Shared Function GetRGB(ByRef RGBVal As Integer, ByRef Num As Short) As Integer

        If Num > 0 And Num < 4 And RGBVal > -1 And RGBVal < 16777216 Then
            GetRGB = CLng(RGBVal \ (256 ^ (Num - 1))) And 255
        Else
            Dim diff As Integer = ((RGBVal Mod &H1000000) + &H1000000) Mod &H1000000
            GetRGB = GetRGB(diff, Num)
        End If

    End Function

    ''' <summary>
    ''' Fills the port type combo from the first column of each row returned by the port data
    ''' source. "SAE Flange" is used when the drawing has no default port type. Size data is then
    ''' refreshed for the current type.
    ''' </summary>
    Private Sub PopulatePortTypeList()
        Dim drawOtherPortSymbols As Boolean
        Dim defaultPortType As String
        Dim customObj As CUtility
        customObj = New CUtility
        DrawingSettings = CUtility.ReadData(oActiveDocument)
        defaultPortType = DrawingSettings.DefaultPortType
        customObj = Nothing
        If defaultPortType = "" Then
            defaultPortType = "SAE Flange"
        End If

        'fill port type list
        Dim oExternalPortData As ExternalPortData
        Dim dtPortType As DataTable

        oExternalPortData = New ExternalPortData

        ' The table is kept after the data object is disposed, and only the table is used from
        ' then on.
        dtPortType = oExternalPortData.GetPortType()

        If Not oExternalPortData Is Nothing Then
            oExternalPortData.Dispose()
            oExternalPortData = Nothing
        End If

        drawOtherPortSymbols = False
        If Not dtPortType Is Nothing Then
            Dim ind As Integer
            For ind = 0 To dtPortType.Rows.Count - 1
                ComboPortType.Items.Add(dtPortType.Rows(ind).Item(0))

                If UCase(defaultPortType) = UCase(dtPortType.Rows(ind).Item(0)) Then
                    drawOtherPortSymbols = True
                End If
            Next
        End If

        If drawOtherPortSymbols = True Then
            Me.DataGridPort.Rows(2).Cells(1).Value = defaultPortType
        End If

        PortDataRefresh()

    End Sub

    ''' <summary>
    ''' Uses these grid rows in column 1: row 0 pressure, row 1 flow, row 2 port type, row 3 port
    ''' size, row 4 description. It queries sizes for the type, pressure and line kind, lists them
    ''' in ComboPortSize ordered by flow, and picks the size matching the flow into rows 3 and 4.
    ''' </summary>
    Private Sub PortDataRefresh()

        Dim oPortType As String
        Dim oPressurLine As Boolean
        Dim oPress As String
        Dim oFlow As String

        If Me.ClearingPortData Then
            Exit Sub
        End If

        If Me.ComboPortType.Text = String.Empty Then
            Exit Sub
        End If

        Me.DataGridPort.Rows(2).Cells(1).Value = Me.ComboPortType.Text

        oPortType = Me.DataGridPort.Rows(2).Cells(1).Value
        oPressurLine = Me.RadPressureLine.Checked

        oPress = Me.DataGridPort.Rows(0).Cells(1).Value
        oFlow = Me.DataGridPort.Rows(1).Cells(1).Value

        ' An empty pressure or flow is accepted and passed on as empty. A non-numeric value shows
        ' a message, clears the cell, and stops before any query.
        If oPress = "" Then
        ElseIf Not IsNumeric(oPress) Then
            MsgBox(resManager.GetString("EnterNumericValueForPressure"), , MsgCaption)
            Me.DataGridPort.Rows(0).Cells(1).Value = String.Empty
            Exit Sub
        End If

        If oFlow = "" Then
        ElseIf Not IsNumeric(oFlow) Then
            MsgBox(resManager.GetString("EnterNumericValueForFlow"), , MsgCaption)
            Me.DataGridPort.Rows(1).Cells(1).Value = String.Empty
            Exit Sub
        End If

        DrawingSettings = CUtility.ReadData(oActiveDocument)

        Dim oExternalPortData As New ExternalPortData

        ' Pressure and flow go in at positions 1 and 4 of the array, beside the column names used
        ' for rated pressure and pressure-line max flow.
        GetConvertedValue(oExternalPortData, New String() {"", oPress, "", "", oFlow, "", "", "", "", "",
                                                            "RatedPressure", "", "", "PressureLineMaxFlow", ""}, False)

        ' RadPressureLine picks pressure-line rather than return-line data, and the drawing unit
        ' from the settings goes with the query.
        Dim dtPortSize As DataTable = oExternalPortData.GetPortSizeData(oPressurLine, oPortType, oPress, 0, DrawingSettings.DrawingUnit)

        If Not oExternalPortData Is Nothing Then
            oExternalPortData.Dispose()
            oExternalPortData = Nothing
        End If

        If Not oPortSizeList Is Nothing Then
            oPortSizeList = Nothing
        End If

        Me.ComboPortSize.Items.Clear()
        Me.ComboPortSize.Text = String.Empty
        oPortSizeList = New CPortSizeList

        Dim I As Integer
        If Not dtPortSize Is Nothing Then

            For I = 0 To dtPortSize.Rows.Count - 1
                ' The assignments that follow AddItem fill in the entry that was just added.
                oPortSizeList.AddItem()
                oPortSizeList.ID = dtPortSize.Rows(I)("PortSizeID")
                oPortSizeList.CavityFootprintName = ""
                oPortSizeList.Description = dtPortSize.Rows(I)("Description")
                oPortSizeList.MaxPressurePSI = dtPortSize.Rows(I)("RatedPressure")
                oPortSizeList.PortSize = dtPortSize.Rows(I)("PortSize")
                oPortSizeList.PortType = oPortType
                oPortSizeList.PressureMaxFlowGPM = dtPortSize.Rows(I)("PressureLineMaxFlow")
                oPortSizeList.ReturnMaxFlowGPM = dtPortSize.Rows(I)("ReturnLineMaxFlow")
                oPortSizeList.CavityFootprintName = dtPortSize.Rows(I)("CavityName")
                oPortSizeList.Mounting = dtPortSize.Rows(I)("Mounting").ToString
                oPortSizeList.NominalID = dtPortSize.Rows(I)("NominalID").ToString
                oPortSizeList.WithOring = dtPortSize.Rows(I)("WithOring")
                oPortSizeList.WithThroughBoltHoles = dtPortSize.Rows(I)("WithThroughBoltHoles")

            Next
        End If

        ' The list is sorted on flow before the combo is filled. Because the combo is filled in
        ' list order, combo position n always matches list Index n + 1.
        oPortSizeList.SortAscOnFlow()
        For I = 1 To oPortSizeList.Count
            oPortSizeList.Index = I
            Me.ComboPortSize.Items.Add(oPortSizeList.PortSize)
        Next

        '' check index
        If Not Me.ComboPortType.Text = String.Empty Then
            Dim intIndex As Integer

            intIndex = 1

            If oFlow <> String.Empty Then
                ' The indexer returns a 1-based size index for the line kind and flow, and an
                ' empty flow is looked up as 0. Example: a result of 2 puts the second combo item
                ' into row 3. A result of 0 or less leaves row 3 empty.
                intIndex = oPortSizeList(oPressurLine, CDbl(oFlow))
            Else
                intIndex = oPortSizeList(oPressurLine, 0)
            End If

            oPortSizeList.Index = intIndex

            If Me.ComboPortSize.Items.Count > 0 Then
                If intIndex > 0 Then
                    Me.DataGridPort.Rows(3).Cells(1).Value = Me.ComboPortSize.Items.Item(intIndex - 1).ToString()
                    Me.ComboPortSize.Text = Me.ComboPortSize.Items.Item(intIndex - 1).ToString()
                Else
                    Me.DataGridPort.Rows(3).Cells(1).Value = String.Empty
                End If
            Else
                Me.DataGridPort.Rows(3).Cells(1).Value = String.Empty
            End If
            Me.DataGridPort.Rows(4).Cells(1).Value = String.Empty
            If oPortSizeList.Count > 0 Then
                Me.DataGridPort.Rows(4).Cells(1).Value = oPortSizeList.Description
            Else
                Me.DataGridPort.Rows(4).Cells(1).Value = String.Empty
            End If
        End If

        ' The type combo is an overlay shown only while row 2 is being edited, so it is hidden
        ' once the data has been refreshed.
        Me.ComboPortType.Visible = False
    End Sub

    Private Sub ComboPortSize_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboPortSize.SelectedIndexChanged

        ' Row 3 takes the combo text even when nothing is selected, so a cleared or typed value
        ' still reaches the grid.
        Me.DataGridPort.Rows(3).Cells(1).Value = Me.ComboPortSize.Text
        If Me.ComboPortSize.SelectedIndex < 0 Then
            Exit Sub
        End If

        ' Converts the 0-based combo position to the list's 1-based Index, so Description then
        ' reads the chosen size.
        oPortSizeList.Index = Me.ComboPortSize.SelectedIndex + 1

        Me.DataGridPort.Rows(4).Cells(1).Value = oPortSizeList.Description

        If Me.ComboPortSize.Tag <> Me.ComboPortSize.Text Then
            Err.Clear()
        End If

        Me.ComboPortSize.Visible = False
    End Sub

    Private Sub ComboPortType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboPortType.SelectedIndexChanged
        ' PortDataRefresh writes row 2 again and rebuilds the size list, so changing the type
        ' resets the chosen size to the one that matches the flow.
        DataGridPort.Rows(2).Cells(1).Value = Me.ComboPortType.Text
        PortDataRefresh()
        If Me.ComboPortType.Tag <> Me.ComboPortType.Text Then
            Err.Clear()
        End If

    End Sub

    ''' <summary>
    ''' Places a combo over column 1 of the port type row (2) or the port size row (3), and hides
    ''' both combos for any other row.
    ''' </summary>
    Private Sub DataGridPort_CellEnter(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridPort.CellEnter

        ComboPortSize.Visible = False
        ComboPortType.Visible = False

        If e.RowIndex = 2 Then

            Dim iLeft As Integer

            iLeft = DataGridPort.Left
            Dim i1Size As Size = DataGridPort.Rows(2).Cells(0).Size
            Dim iSize As Size = DataGridPort.Rows(2).Cells(1).Size

            ' The left edge works out to grid left + column 0 width + 2. Example: with the grid at
            ' 5 and column 0 at 100 wide, the combo starts at 107 and is 2 pixels narrower than
            ' the cell.
            Dim Width As Integer = iLeft + i1Size.Width + iSize.Width

            ' The top is the row height times the row index plus the grid top, so it matches the
            ' cell only while all rows share that height. Example: height 22 on row 2 with the
            ' grid top at 10 gives 54.
            Dim height As Integer = i1Size.Height * DataGridPort.CurrentCell.RowIndex + DataGridPort.Top

            ComboPortType.Left = Width - iSize.Width + 2
            ComboPortType.Top = height
            ComboPortType.Width = iSize.Width - 2
            ComboPortType.Visible = True
            ComboPortType.Select()
            ComboPortType.Focus()
        ElseIf e.RowIndex = 3 Then

            Dim iLeft As Integer

            iLeft = DataGridPort.Left
            Dim i1Size As Size = DataGridPort.Rows(3).Cells(0).Size
            Dim iSize As Size = DataGridPort.Rows(3).Cells(1).Size

            Dim Width As Integer = iLeft + i1Size.Width + iSize.Width

            Dim height As Integer = i1Size.Height * DataGridPort.CurrentCell.RowIndex + DataGridPort.Top

            ComboPortSize.Left = Width - iSize.Width + 2
            ComboPortSize.Top = height
            ComboPortSize.Width = iSize.Width - 2
            ComboPortSize.Visible = True
            ComboPortSize.Select()
            ComboPortSize.Focus()
        End If

    End Sub

    ''' <summary>
    ''' Selects the whole text, from 0 to its length, and gives the combo focus, so the next
    ''' keystroke replaces the value.
    ''' </summary>
    Private Sub SelectText(ByRef oComBox As ComboBox)
        oComBox.SelectionStart = 0
        oComBox.SelectionLength = Len(oComBox.Text)
        oComBox.Select()
        oComBox.Focus()
    End Sub

End Class
