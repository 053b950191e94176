Imports System.IO
Imports HyDrawCAD2024_Utility
Imports TalvaBex

Partial Class FSettings
    Inherits System.Windows.Forms.Form

#Region "Global Variable Declaration"

#End Region

#Region "Connections"

    ''' <summary>
    ''' Copies the connection tab into oConfig and into a new ConnectionConfig. Call it only after
    ''' ValidateConnData has returned True, because the conversions below throw on non-numeric text.
    ''' The two velocity boxes go through CInt, which rounds to the nearest even integer on a tie:
    ''' "12.5" gives 12 and "13.5" gives 14.
    ''' </summary>
    Private Sub SaveConnectionLineData()
        Dim ocon As New ConnectionConfig
        ' The line collection comes from a fresh ConnectionConfig, the control edits it in
        ' SaveConnectionLines, and the edited value is then handed back through the property.
        Dim ConnectionLines As ConnectionConfig.Connections = ocon.ConnectionLines
        ConnectionCtl1.SaveConnectionLines(ConnectionLines)
        If IsNumeric(ConnectionCtl1.TxtPressureLineVelocity.Text.Trim()) Then
            oConfig.PressureLineVelocity = CInt(ConnectionCtl1.TxtPressureLineVelocity.Text.Trim())
        End If
        If IsNumeric(ConnectionCtl1.TxtReturnLineVelocity.Text.Trim()) Then
            oConfig.ReturnLineVelocity = CInt(ConnectionCtl1.TxtReturnLineVelocity.Text.Trim())
        End If
        ' Assigning back through the property makes ConnectionConfig's setter receive the edited
        ' lines whether Connections is a reference type or a value type.
        ocon.ConnectionLines = ConnectionLines
        ' Only the pair for the selected unit is written, and the other unit's stored sizes stay
        ' unchanged. For example, with Imperial checked and "0.125" in the jumper box,
        ' JumperRadiusIN becomes 0.125 and JumperRadiusMM keeps its old value.
        If RadImperial.Checked = True Then
            oConfig.JumperRadiusIN = Convert.ToDouble(ConnectionCtl1.TxtJumperSize.Text)
            oConfig.ConnectorSizeIN = Convert.ToDouble(ConnectionCtl1.TxtDotSize.Text)
        Else
            oConfig.JumperRadiusMM = Convert.ToDouble(ConnectionCtl1.TxtJumperSize.Text)
            oConfig.ConnectorSizeMM = Convert.ToDouble(ConnectionCtl1.TxtDotSize.Text)
        End If
        ' The check box is the inverse of the setting: ticking the "no jumper" box stores
        ' JumperOnIntersection as False, and clearing it stores True.
        If ConnectionCtl1.ChkNoJumper.Checked = True Then
            oConfig.JumperOnIntersection = False
        Else
            oConfig.JumperOnIntersection = True
        End If
        oConfig.CircuitType = ConnectionCtl1.chkCircuitType.Checked
        oConfig.GridSquare = ConnectionCtl1.chkGridSquare.Checked()
        oConfig.AutoInsert = ConnectionCtl1.chkAutoInsert.Checked()
    End Sub

    Private Sub UpdateConnectonDot()
    End Sub

    ''' <summary>
    ''' Fills a 24 by 7 bitmap with solid blue and writes it to a fixed file path. It then draws an
    ''' existing bitmap from a fixed install path onto a 24 by 24 canvas and writes that to another
    ''' fixed path. Save throws if the target folder is missing, and Image.FromFile throws if the
    ''' source file is absent. Nothing here catches either exception.
    ''' </summary>
    Private Sub DrawRectAngleImages()
        Using outbmp As New Bitmap(24, 7), outgraph As Graphics = Graphics.FromImage(outbmp)

            Dim rect As New Rectangle(0, 0, 24, 7)
            Dim cadcolor As Color = Color.Blue
            Using blubrush As New SolidBrush(cadcolor)
                outgraph.FillRectangle(blubrush, rect)
            End Using
            ' A transparent pen leaves the pixels unchanged, so the bitmap written next is the solid
            ' blue fill alone.
            outgraph.DrawRectangle(Pens.Transparent, 0, 0, 24, 7)

            outbmp.Save("d:\sss.bmp")
        End Using

        Using inbitmap As New Bitmap(24, 24), inGraph As Graphics = Graphics.FromImage(inbitmap)
            ' The image is drawn at (0, 0) at its own size, so any part beyond 24 by 24 pixels is cut
            ' off.
            Using srcImage As Image = Image.FromFile("C:\Program Files\HyDraw V415\Pictures\OldConnectionLine.bmp")
                inGraph.DrawImage(srcImage, 0, 0)
            End Using

            inbitmap.Save("d:\AAA.bmp")
        End Using
    End Sub

#End Region

#Region "Port Data"

    ''' <summary>
    ''' Turns oConfig.PortSymbol back into ticked shape boxes. It accepts the semicolon-separated
    ''' format that SavePortsettings writes. Names must match exactly, including case. Entries that
    ''' match no name, such as the empty piece left by a trailing semicolon, are skipped. Boxes for
    ''' names that are absent are never cleared, so they keep whatever state they already had.
    ''' </summary>
    Private Sub LoadPortSettings()
        ' Splitting on semicolons turns "Circle;Square" into two entries, which tick chkCircle and
        ' ChkSquare. A null PortSymbol throws here.
        Dim PortList As String() = oConfig.PortSymbol.Split(";"c)
        For i As Integer = 0 To PortList.Length - 1
            If PortList(i).ToString() = "Circle" Then
                ExtrnalPortCtl1.chkCircle.Checked = True
            ElseIf PortList(i).ToString() = "Oval" Then
                ExtrnalPortCtl1.chkOval.Checked = True
            ElseIf PortList(i).ToString() = "Rectangle" Then
                ExtrnalPortCtl1.ChkRectangle.Checked = True
            ElseIf PortList(i).ToString() = "Square" Then
                ExtrnalPortCtl1.ChkSquare.Checked = True
            ElseIf PortList(i).ToString() = "DoubleLine" Then
                ExtrnalPortCtl1.ChkDline.Checked = True
            ElseIf PortList(i).ToString() = "Custom" Then
                ExtrnalPortCtl1.ChkCustom.Checked = True
            End If
        Next
        ' Mirrors the stored flag onto the check box in both directions, so a False value clears a
        ' box that was ticked earlier.
        If oConfig.ShowPortConfigDialouge = True Then
            ExtrnalPortCtl1.ChkPortDialog.Checked = True
        Else
            ExtrnalPortCtl1.ChkPortDialog.Checked = False
        End If
        ' The default-shape list is filled before SelectedValue is set, so the stored shape name
        ' has items to match against.
        ExtrnalPortCtl1.PopulateDefaultPortImage()
        ExtrnalPortCtl1.CmbDefaultExtPort.SelectedValue = oConfig.DefaultPortShapeName
    End Sub

    ''' <summary>
    ''' Rebuilds PortSymbol from the six shape boxes. The order is always Circle, Oval, Rectangle,
    ''' Square, DoubleLine, Custom, whatever order the boxes were ticked in. For example, ticking
    ''' Custom and then Oval stores "Oval;Custom". With no box ticked, String.Empty is stored. The
    ''' result is the format LoadPortSettings reads.
    ''' </summary>
    Private Sub SavePortsettings()
        Dim strPortsymbol As String = String.Empty
        If ExtrnalPortCtl1.chkCircle.Checked = True Then
            strPortsymbol = "Circle"
        End If
        If ExtrnalPortCtl1.chkOval.Checked = True Then
            ' A separator is added only when a name is already present, so the string never starts
            ' with a semicolon.
            If strPortsymbol <> String.Empty Then
                strPortsymbol += ";" + "Oval"
            Else
                strPortsymbol = "Oval"
            End If
        End If
        If ExtrnalPortCtl1.ChkRectangle.Checked = True Then
            If strPortsymbol <> String.Empty Then
                strPortsymbol += ";" + "Rectangle"
            Else
                strPortsymbol = "Rectangle"
            End If
        End If
        If ExtrnalPortCtl1.ChkSquare.Checked = True Then
            If strPortsymbol <> String.Empty Then
                strPortsymbol += ";" + "Square"
            Else
                strPortsymbol = "Square"
            End If
        End If
        If ExtrnalPortCtl1.ChkDline.Checked = True Then
            If strPortsymbol <> String.Empty Then
                strPortsymbol += ";" + "DoubleLine"
            Else
                strPortsymbol = "DoubleLine"
            End If
        End If
        If ExtrnalPortCtl1.ChkCustom.Checked = True Then
            If strPortsymbol <> String.Empty Then
                strPortsymbol += ";" + "Custom"
            Else
                strPortsymbol = "Custom"
            End If
        End If
        oConfig.PortSymbol = strPortsymbol
        oConfig.DefaultPortShapeName = CStr(ExtrnalPortCtl1.CmbDefaultExtPort.SelectedValue)
        ' Stores the check box state both ways, mirroring what LoadPortSettings reads back.
        If ExtrnalPortCtl1.ChkPortDialog.Checked = True Then
            oConfig.ShowPortConfigDialouge = True
        Else
            oConfig.ShowPortConfigDialouge = False
        End If
    End Sub

#End Region

#Region "Connection Settings"

    ''' <summary>
    ''' Fills the proxy boxes, radio buttons and authentication check box from
    ''' CUtility.ReadProxySettings, which returns its values through ByRef arguments. When that call
    ''' returns False, no control changes and IsProxyConn and IsProxyAuth keep their earlier values.
    ''' </summary>
    Private Sub ReadConnectionSettings()
        Dim strHostName As String = String.Empty
        Dim strPortNo As String = String.Empty
        Dim strUserName As String = String.Empty
        Dim strMDToolPath As String = String.Empty
        Dim blnProxyConn As Boolean
        Dim blnProxyAuth As Boolean
        ' The proxy values are read through a new CUtility instance that is separate from
        ' oUtility.
        Dim UTIL As New CUtility()
        ' Each local starts as String.Empty, so the Trim calls below work even if the call leaves
        ' a string argument unassigned.
        If UTIL.ReadProxySettings(strHostName, strPortNo, strUserName, strMDToolPath, blnProxyConn, blnProxyAuth) Then
            TxtHost.Text = strHostName.Trim()
            TxtPort.Text = strPortNo.Trim()
            TxtUserName.Text = strUserName.Trim()
            TxtPwd.Text = strMDToolPath.Trim()
            Me.IsProxyConn = blnProxyConn
            Me.IsProxyAuth = blnProxyAuth
            ' Both radio buttons are set explicitly, so exactly one of them is checked after
            ' loading.
            If Me.IsProxyConn = True Then
                RadDirectConn.Checked = False
                RadProxy.Checked = True
            Else
                RadDirectConn.Checked = True
                RadProxy.Checked = False
            End If
            ' The user name and password boxes are enabled only when authentication is on, so the
            ' user can't type credentials that would not be used.
            If Me.IsProxyAuth = True Then
                ChkAuth.Checked = True
                TxtUserName.Enabled = True
                TxtPwd.Enabled = True
            Else
                ChkAuth.Checked = False
                TxtUserName.Enabled = False
                TxtPwd.Enabled = False
            End If
        End If
    End Sub

#End Region

#Region "Data Path"

    ''' <summary>
    ''' Writes the path boxes into oUtility. In SQL mode the component box holds the server name,
    ''' and the library and sub-system boxes go to both the SQL properties and the ordinary path
    ''' properties. Otherwise both the local and the corporate path sets are written whichever
    ''' library is chosen, and the radio button only sets IsLocalData.
    ''' </summary>
    Private Sub SaveDataPath()
        If oUtility.UseSQLLibrary = True Then
            oUtility.SQLServerName = DataPathCtl1.TextCompDataPath.Text.Trim()
            oUtility.SQLSymbolLibrary = DataPathCtl1.TextLibraryDataPath.Text.Trim()
            oUtility.SQLSubSystemLibrary = DataPathCtl1.TextStackDataPath.Text.Trim()
            oUtility.SymbolLibraryPath = DataPathCtl1.TextLibraryDataPath.Text.Trim()
            oUtility.SubSystemDataPath = DataPathCtl1.TextStackDataPath.Text.Trim()
        Else
            oUtility.LocalDataPath = DataPathCtl1.TextCompDataPath.Text.Trim()
            oUtility.LocalSymbolLibraryPath = DataPathCtl1.TextLibraryDataPath.Text.Trim()
            oUtility.LocalSubSystemDataPath = DataPathCtl1.TextStackDataPath.Text.Trim()
            oUtility.CorporateDataPath = DataPathCtl1.TextCorporateDataPath.Text.Trim()
            oUtility.CorporateSymbolLibraryPath = DataPathCtl1.TextCorporateSymLibPath.Text.Trim()
            oUtility.CorporateSubSystemDataPath = DataPathCtl1.TextCorporateSubSysPath.Text.Trim()
            ' The component database is updated only when the path control reports a change, and
            ' the flag is then cleared so a second save does not repeat the update. It uses
            ' LocalDataPath as assigned a few lines above, so that assignment must come first.
            If DataPathCtl1.DataChanged = True Then
                UpdatesForCAD2018(oUtility.LocalDataPath, oUtility.LocalSubSystemDataPath)
                DataPathCtl1.DataChanged = False
            End If
            If DataPathCtl1.RBtnLocalLibrary.Checked = True Then
                oUtility.IsLocalData = True
            Else
                oUtility.IsLocalData = False
            End If
            ' The two permission flags are written only outside SQL mode. In SQL mode they keep
            ' their previous values.
            oUtility.IsLocalDataPermission = DataPathCtl1.ChkIsLocalDataAccess.Checked
            oUtility.IsCorporateDataPermission = DataPathCtl1.ChkIsCorporateDataAccess.Checked
        End If
    End Sub

    ''' <summary>
    ''' An empty path is stored as is, since ValidateMDToolsData accepts a blank box.
    ''' </summary>
    Private Sub SaveMDToolPath()
        If (oUtility.UseMDToolsSQLLibrary = False) Then
            oUtility.MDToolLibraryPath = TextMDToolPath.Text.Trim()
        End If
    End Sub


#End Region

#Region "Data Validation"

    ''' <summary>
    ''' Checks the jumper and dot boxes in a fixed order, first that they are numeric and then that
    ''' they are positive. The numeric test runs first so CDbl below can never throw. "abc" stops at
    ''' the first test, while "0" and "-1" pass it and stop at the second. The first failure shows a
    ''' message, focuses that box and returns False. The tab page is not changed.
    ''' </summary>
    Private Function ValidateConnData() As Boolean
        If Not IsNumeric(ConnectionCtl1.TxtJumperSize.Text.Trim()) Then
            MsgBox(resManager.GetString("JumperSizeShouldBeNumeric"), MsgBoxStyle.OkOnly, msgCaption)
            ConnectionCtl1.TxtJumperSize.Focus()
            Return False
        End If
        If Not IsNumeric(ConnectionCtl1.TxtDotSize.Text.Trim()) Then
            MsgBox(resManager.GetString("DotSizeShouldBeNumeric"), MsgBoxStyle.OkOnly, msgCaption)
            ConnectionCtl1.TxtDotSize.Focus()
            Return False
        End If
        If CDbl(ConnectionCtl1.TxtJumperSize.Text.Trim()) <= 0 Then
            MsgBox(resManager.GetString("JumperSizeShouldNotBeZero"), MsgBoxStyle.OkOnly, msgCaption)
            ConnectionCtl1.TxtJumperSize.Focus()
            Return False
        End If
        If CDbl(ConnectionCtl1.TxtDotSize.Text.Trim()) <= 0 Then
            MsgBox(resManager.GetString("DotSizeShouldNotBeZero"), MsgBoxStyle.OkOnly, msgCaption)
            ConnectionCtl1.TxtDotSize.Focus()
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Rejects any of the four text-size spinners that is zero or negative, showing the same
    ''' message key for each. It checks them in order and stops at the first failure, which it
    ''' focuses.
    ''' </summary>
    Private Function ValidateMiscData() As Boolean
        If Convert.ToDouble(MiscClt1.NumericItemID.Value) <= 0 Then
            MsgBox(resManager.GetString("TextSizeShouldNotBeZero"), MsgBoxStyle.OkOnly, msgCaption)
            MiscClt1.NumericItemID.Focus()
            Return False
        End If
        If Convert.ToDouble(MiscClt1.NumericDisplayProp.Value) <= 0 Then
            MsgBox(resManager.GetString("TextSizeShouldNotBeZero"), MsgBoxStyle.OkOnly, msgCaption)
            MiscClt1.NumericDisplayProp.Focus()
            Return False
        End If
        If Convert.ToDouble(MiscClt1.NumericList.Value) <= 0 Then
            MsgBox(resManager.GetString("TextSizeShouldNotBeZero"), MsgBoxStyle.OkOnly, msgCaption)
            MiscClt1.NumericList.Focus()
            Return False
        End If
        If Convert.ToDouble(MiscClt1.NumericSolTextProp.Value) <= 0 Then
            MsgBox(resManager.GetString("TextSizeShouldNotBeZero"), MsgBoxStyle.OkOnly, msgCaption)
            MiscClt1.NumericSolTextProp.Focus()
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Checks the path boxes for one of three modes: SQL library, local library, or corporate
    ''' library when the local radio is not checked. In each mode the checks run in the order blank,
    ''' then folder exists, then required content. The first failure returns False after a message
    ''' and a focus. In SQL mode the component box holds a server name, so it is checked only for
    ''' being blank and never as a folder.
    ''' </summary>
    Private Function ValidateData() As Boolean
        ' If User is using SQL Library
        If oUtility.UseSQLLibrary = True Then
            'Check for the compoent data , Symbollibrary Path and Sub system library is blank or not
            If DataPathCtl1.TextCompDataPath.Text.Trim() = String.Empty Then
                ' The tab at index 5 is brought forward so the focused path box can be seen. Every
                ' failed blank or folder check in this method does the same.
                MsgBox(resManager.GetString("ComponentDataPathIsBlank"), MsgBoxStyle.OkOnly, msgCaption)
                TabSettings.SelectedIndex = 5
                DataPathCtl1.TextCompDataPath.Focus()
                Return False
            End If
            If DataPathCtl1.TextLibraryDataPath.Text.Trim() = String.Empty Then
                MsgBox(resManager.GetString("SymbolLibraryPathIsEmpty"), MsgBoxStyle.OkOnly, msgCaption)
                TabSettings.SelectedIndex = 5
                DataPathCtl1.TextLibraryDataPath.Focus()
                Return False
            End If
            If DataPathCtl1.TextStackDataPath.Text.Trim() = String.Empty Then
                MsgBox(resManager.GetString("SubSystemsPathIsEmpty"), MsgBoxStyle.OkOnly, msgCaption)
                TabSettings.SelectedIndex = 5
                DataPathCtl1.TextStackDataPath.Focus()
                Return False
            End If
            ' If data, symbol library and sub system library folder doest not exists
            If Not Directory.Exists(DataPathCtl1.TextLibraryDataPath.Text.Trim()) Then
                MsgBox(resManager.GetString("LibraryDataFolderDoesNotExist"), MsgBoxStyle.OkOnly, msgCaption)
                DataPathCtl1.TextLibraryDataPath.Focus()
                'after checking symbollibrary valid path, change the tabselected index to Path Tab one.
                TabSettings.SelectedIndex = 5
                Return False
            End If
            If Not Directory.Exists(DataPathCtl1.TextStackDataPath.Text.Trim()) Then
                MsgBox(resManager.GetString("SubSystemsFolderDoesNotExist"), MsgBoxStyle.OkOnly, msgCaption)
                DataPathCtl1.TextStackDataPath.Focus()
                TabSettings.SelectedIndex = 5
                Return False
            End If
            ' If Symbol Libray and Sub system don't exits 
            If Not Directory.Exists(DataPathCtl1.TextLibraryDataPath.Text.Trim() & "\" & "Miscellaneous Symbols") Then
                ' The library folder must contain a "Miscellaneous Symbols" subfolder. "C:\Lib" is
                ' tested as "C:\Lib\Miscellaneous Symbols", and a trailing backslash only doubles
                ' the separator, which Windows accepts.
                MsgBox(resManager.GetString("InvalidSymbolLibraryFolderHyDrawSymbolsFolderDoesNotExist"), MsgBoxStyle.OkOnly, msgCaption)
                DataPathCtl1.TextLibraryDataPath.Focus()
                Return False
            End If
        Else
            ' If User is using Local library
            If DataPathCtl1.RBtnLocalLibrary.Checked = True Then
                'Check for the compoent data , Symbollibrary Path and Sub system library is blank or not
                If DataPathCtl1.TextCompDataPath.Text.Trim() = String.Empty Then
                    MsgBox(resManager.GetString("ComponentDataPathIsBlank"), MsgBoxStyle.OkOnly, msgCaption)
                    TabSettings.SelectedIndex = 5
                    DataPathCtl1.TextCompDataPath.Focus()
                    Return False
                End If
                If DataPathCtl1.TextLibraryDataPath.Text.Trim() = String.Empty Then
                    MsgBox(resManager.GetString("SymbolLibraryPathIsEmpty"), MsgBoxStyle.OkOnly, msgCaption)
                    TabSettings.SelectedIndex = 5
                    DataPathCtl1.TextLibraryDataPath.Focus()
                    Return False
                End If
                If DataPathCtl1.TextStackDataPath.Text.Trim() = String.Empty Then
                    MsgBox(resManager.GetString("SubSystemsPathIsEmpty"), MsgBoxStyle.OkOnly, msgCaption)
                    TabSettings.SelectedIndex = 5
                    DataPathCtl1.TextStackDataPath.Focus()
                    Return False
                End If
                ' If data, symbol library and sub system library folder doest not exists
                If Not Directory.Exists(DataPathCtl1.TextCompDataPath.Text.Trim()) Then
                    ' Unlike SQL mode, local mode requires the component box to name an existing
                    ' folder, because it is saved as LocalDataPath.
                    MsgBox(resManager.GetString("DataFolderDoesNotExist"), MsgBoxStyle.OkOnly, msgCaption)
                    DataPathCtl1.TextCompDataPath.Focus()
                    TabSettings.SelectedIndex = 5
                    Return False
                End If
                If Not Directory.Exists(DataPathCtl1.TextLibraryDataPath.Text.Trim()) Then
                    MsgBox(resManager.GetString("LibraryDataFolderDoesNotExist"), MsgBoxStyle.OkOnly, msgCaption)
                    DataPathCtl1.TextLibraryDataPath.Focus()
                    'after checking symbollibrary valid path, change the tabselected index to Path Tab one.
                    TabSettings.SelectedIndex = 5
                    Return False
                End If
                If Not Directory.Exists(DataPathCtl1.TextStackDataPath.Text.Trim()) Then
                    MsgBox(resManager.GetString("SubSystemsFolderDoesNotExist"), MsgBoxStyle.OkOnly, msgCaption)
                    DataPathCtl1.TextStackDataPath.Focus()
                    TabSettings.SelectedIndex = 5
                    Return False
                End If
                ' If Component Data file, Symbol Libray and Sub system don't exits 
                If Not File.Exists(DataPathCtl1.TextCompDataPath.Text.Trim() + "\HyDrawData.mdb") Then
                    ' The component folder must hold HyDrawData.mdb directly: "D:\Data" is tested
                    ' as "D:\Data\HyDrawData.mdb".
                    MsgBox(resManager.GetString("InvalidDataLibraryFolderDataFileDoesNotExist"), MsgBoxStyle.OkOnly, msgCaption)
                    DataPathCtl1.TextCompDataPath.Focus()
                    Return False
                End If
                If Not Directory.Exists(DataPathCtl1.TextLibraryDataPath.Text.Trim() & "\" & "Miscellaneous Symbols") Then
                    MsgBox(resManager.GetString("InvalidSymbolLibraryFolderHyDrawSymbolsFolderDoesNotExist"), MsgBoxStyle.OkOnly, msgCaption)
                    DataPathCtl1.TextLibraryDataPath.Focus()
                    Return False
                End If
                If Not File.Exists(DataPathCtl1.TextStackDataPath.Text.Trim() + "\MenuData\SubsystemData.mdb") Then
                    ' The sub-system folder must hold a MenuData subfolder containing
                    ' SubsystemData.mdb: "D:\Sub" is tested as
                    ' "D:\Sub\MenuData\SubsystemData.mdb".
                    MsgBox(resManager.GetString("InvalidSubSystemsFolderSubSystemDataDoesNotExist"), MsgBoxStyle.OkOnly, msgCaption)
                    DataPathCtl1.TextStackDataPath.Focus()
                    Return False
                End If
            Else
                ' If User is using Corporate library
                'Check for the compoent data , Symbollibrary Path and Sub system library is blank or not
                If DataPathCtl1.TextCorporateDataPath.Text.Trim() = String.Empty Then
                    ' The corporate branch runs whenever the local radio is not checked. It
                    ' repeats the local checks against the three corporate boxes, in the same
                    ' order and with the same message keys.
                    MsgBox(resManager.GetString("ComponentDataPathIsBlank"), MsgBoxStyle.OkOnly, msgCaption)
                    TabSettings.SelectedIndex = 5
                    DataPathCtl1.TextCorporateDataPath.Focus()
                    Return False
                End If
                If DataPathCtl1.TextCorporateSymLibPath.Text.Trim() = String.Empty Then
                    MsgBox(resManager.GetString("SymbolLibraryPathIsEmpty"), MsgBoxStyle.OkOnly, msgCaption)
                    TabSettings.SelectedIndex = 5
                    DataPathCtl1.TextCorporateSymLibPath.Focus()
                    Return False
                End If
                If DataPathCtl1.TextCorporateSubSysPath.Text.Trim() = String.Empty Then
                    MsgBox(resManager.GetString("SubSystemsPathIsEmpty"), MsgBoxStyle.OkOnly, msgCaption)
                    TabSettings.SelectedIndex = 5
                    DataPathCtl1.TextCorporateSubSysPath.Focus()
                    Return False
                End If
                ' If data, symbol library and sub system library folder doest not exists
                If Not Directory.Exists(DataPathCtl1.TextCorporateDataPath.Text.Trim()) Then
                    MsgBox(resManager.GetString("DataFolderDoesNotExist"), MsgBoxStyle.OkOnly, msgCaption)
                    DataPathCtl1.TextCorporateDataPath.Focus()
                    TabSettings.SelectedIndex = 5
                    Return False
                End If
                If Not Directory.Exists(DataPathCtl1.TextCorporateSymLibPath.Text.Trim()) Then
                    MsgBox(resManager.GetString("LibraryDataFolderDoesNotExist"), MsgBoxStyle.OkOnly, msgCaption)
                    DataPathCtl1.TextCorporateSymLibPath.Focus()
                    TabSettings.SelectedIndex = 5
                    Return False
                End If
                If Not Directory.Exists(DataPathCtl1.TextCorporateSubSysPath.Text.Trim()) Then
                    MsgBox(resManager.GetString("SubSystemsFolderDoesNotExist"), MsgBoxStyle.OkOnly, msgCaption)
                    DataPathCtl1.TextCorporateSubSysPath.Focus()
                    TabSettings.SelectedIndex = 5
                    Return False
                End If
                ' If Component Data file, Symbol Libray and Sub system don't exits 
                If Not File.Exists(DataPathCtl1.TextCorporateDataPath.Text.Trim() + "\HyDrawData.mdb") Then
                    ' The same data-file rule as local mode, applied to the corporate component
                    ' folder.
                    MsgBox(resManager.GetString("InvalidDataLibraryFolderDataFileDoesNotExist"), MsgBoxStyle.OkOnly, msgCaption)
                    DataPathCtl1.TextCorporateDataPath.Focus()
                    Return False
                End If
                If Not Directory.Exists(DataPathCtl1.TextCorporateSymLibPath.Text.Trim() + "\" & "Miscellaneous Symbols") Then
                    MsgBox(resManager.GetString("InvalidSymbolLibraryFolderHyDrawSymbolsFolderDoesNotExist"), MsgBoxStyle.OkOnly, msgCaption)
                    DataPathCtl1.TextCorporateSymLibPath.Focus()
                    Return False
                End If
                If Not File.Exists(DataPathCtl1.TextCorporateSubSysPath.Text.Trim() + "\MenuData\SubsystemData.mdb") Then
                    MsgBox(resManager.GetString("InvalidSubSystemsFolderSubSystemDataDoesNotExist"), MsgBoxStyle.OkOnly, msgCaption)
                    DataPathCtl1.TextCorporateSubSysPath.Focus()
                    Return False
                End If
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Skipped entirely when the tools library comes from SQL. Otherwise a blank path is accepted,
    ''' and a non-blank one must name an existing folder.
    ''' </summary>
    Private Function ValidateMDToolsData() As Boolean
        If (oUtility.UseMDToolsSQLLibrary = False) Then
            If TextMDToolPath.Text.Trim() <> String.Empty Then
                If Not Directory.Exists(TextMDToolPath.Text.Trim()) Then
                    MsgBox(resManager.GetString("MdtoolsLibraryPathDoesNotExist"), MsgBoxStyle.OkOnly, Me.Text)
                    TextMDToolPath.Focus()
                    Return False
                End If
            End If
        End If
        Return True
    End Function

#End Region

#Region "Load Miscellaneous Settings"

    ''' <summary>
    ''' Fills the miscellaneous tab from oConfig. The whole body is one Try block, so an exception
    ''' at any step shows its message and leaves every later control unfilled.
    ''' </summary>
    Sub LoadMiscellaneousSettings()
        Try
            ' FromOle reads the stored integer as an OLE colour in blue-green-red order from the
            ' high byte down, so 255 gives pure red.
            MiscClt1.ButtEnvelopeColor.BackColor = System.Drawing.ColorTranslator.FromOle(oConfig.EnvelopeLineColor)
            ' A stored value that is not among the offered items is added first, so assigning Text
            ' can show and select it.
            If MiscClt1.ComEnvelopeLineType.Items.Contains(oConfig.EnvelopeLineType) = False Then
                MiscClt1.ComEnvelopeLineType.Items.Add(oConfig.EnvelopeLineType)
            End If
            MiscClt1.ComEnvelopeLineType.Text = oConfig.EnvelopeLineType
            If MiscClt1.ComEnvelopeLayer.Items.Contains(oConfig.EnvelopeLineLayer) = False Then
                MiscClt1.ComEnvelopeLayer.Items.Add(oConfig.EnvelopeLineLayer)
            End If
            MiscClt1.ComEnvelopeLayer.Text = oConfig.EnvelopeLineLayer
            MiscClt1.TxtEnvelopeLineTypeScale.Text = CStr(oConfig.EnvelopeLineTypeScale)
            ' The stored line weight is passed as a string to GetLineWeightindex, and the index it
            ' returns selects the combo entry.
            MiscClt1.ComboEnvLweight.SelectedIndex = GetLineWeightindex(CStr(oConfig.EnvelopeLineWeight), True)
            CheckLayerExist(oConfig.EnvelopeLineLayer, oConfig.EnvelopeLineColor, oConfig.EnvelopeLineWeight)
            MiscClt1.ChkCommandLine.Checked = oConfig.UseCommandLine
            ' The check box is the inverse of the setting: it is ticked when ChangeSymbolColor is
            ' False.
            MiscClt1.chkChangeSymbolColor.Checked = Not oConfig.ChangeSymbolColor
            MiscClt1.ChkExplorerLoadbehavior.Checked = oConfig.ExplorerLoadAtStartup
            MiscClt1.ChkPropertyLoadbehavior.Checked = oConfig.PropertyManagerLoadAtStartup
            ' The drawing unit decides which stored text sizes fill the spinners and which unit
            ' the labels show. A stored size outside a spinner's Minimum to Maximum range makes
            ' setting Value throw, which the Catch turns into a message.
            If oConfig.DrawingUnit = Settings.EnumUnitType.Imperial Then
                MiscClt1.NumericItemID.Value = CDec(oConfig.ItemNoTextSizeIN)
                MiscClt1.NumericDisplayProp.Value = CDec(oConfig.DisplayTextSizeIN)
                MiscClt1.NumericList.Value = CDec(oConfig.ListTextSizeIN)
                MiscClt1.NumericSolTextProp.Value = CDec(oConfig.SolenoidTextSizeIN)
                MiscClt1.LblUnitCaption1.Text = "inch"
                MiscClt1.LblUnitCaption2.Text = "inch"
                MiscClt1.LblUnitCaption3.Text = "inch"
                MiscClt1.LblUnitCaption4.Text = "inch"
                MiscClt1.LblEnvelopeUnit.Text = "inch"
            Else
                MiscClt1.NumericItemID.Value = CDec(oConfig.ItemNoTextSizeMM)
                MiscClt1.NumericDisplayProp.Value = CDec(oConfig.DisplayTextSizeMM)
                MiscClt1.NumericList.Value = CDec(oConfig.ListTextSizeMM)
                MiscClt1.NumericSolTextProp.Value = CDec(oConfig.SolenoidTextSizeMM)
                MiscClt1.LblUnitCaption1.Text = "mm"
                MiscClt1.LblUnitCaption2.Text = "mm"
                MiscClt1.LblUnitCaption3.Text = "mm"
                MiscClt1.LblUnitCaption4.Text = "mm"
                MiscClt1.LblEnvelopeUnit.Text = "mm"
            End If
            ' A naming style of 0 selects the US option. Any other value, including an unexpected
            ' one, selects the European option.
            If oConfig.SolinoidNamingStyle = 0 Then
                MiscClt1.RadUs.Checked = True
            Else
                MiscClt1.RadEurope.Checked = True
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, msgCaption)
        End Try

    End Sub

#End Region

End Class
