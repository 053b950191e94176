Imports VestLocalization
Imports TalvaBex
Imports HyDrawCAD2024_Utility
'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
''' <summary>
''' Property display control
''' </summary>
Public Class PropertyDisplayCtl

    ''' <summary>
    ''' Reads the saved choices into CommonFunc.dispSettings, the shared object that
    ''' WriteDisplaySetttings later serializes, then refills the three grids from it. Any exception,
    ''' such as a missing file or malformed XML, is caught and ignored, so the grids keep whatever
    ''' rows they already had.
    ''' </summary>
    Public Sub LoadDisplaySettings()
        'load display settings from the file
        Try
            Dim xmlReader As System.Xml.Serialization.XmlSerializer = New System.Xml.Serialization.XmlSerializer(GetType(DisplaySettings))
            'Get the displays details file name
            Dim DispsettingsFilename As String = CommonFunc.oUtility.DispSettingsFile
            Dim fileStream As System.IO.StreamReader = Nothing
            'Build the filestream for *.xml file
            fileStream = New System.IO.StreamReader(DispsettingsFilename)
            Try
                'Deserialize the xml file
                CommonFunc.dispSettings = xmlReader.Deserialize(fileStream)
            Finally
                fileStream.Close()
            End Try
            'build display property list
            If Not CommonFunc.dispSettings.Properties Is Nothing Then
                Call PopulateDisplayList()
            Else
                ' With no property groups in the file, all three grids are emptied rather than
                ' left showing rows from an earlier load.
                CompDataGridView.Rows.Clear()
                PortDataGridView.Rows.Clear()
                ConnDataGridView.Rows.Clear()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same flow as LoadDisplaySettings, but reads XML embedded in the assembly that
    ''' holds CUtility and replaces CommonFunc.dispSettings with it. Nothing is written to disk
    ''' here.
    ''' </summary>
    Public Sub LoadDefaultDisplaySettings()
        'load default display settings from the embedded resource
        Try
            Dim xmlReader As System.Xml.Serialization.XmlSerializer = New System.Xml.Serialization.XmlSerializer(GetType(DisplaySettings))
            'Get the displays details resource stream
            Dim oStream As System.IO.Stream
            ' The culture name must equal "it-IT" exactly. Any other culture, including other
            ' Italian regions, gets the default resource.
            If CommonFunc.resManager.GetCurrentCulture().ToString = "it-IT" Then 'Italian
                oStream = System.Reflection.Assembly.GetAssembly(GetType(CUtility)).GetManifestResourceStream("HyDrawCAD2024_Utility.DisplaySettings_IT.xml")
            Else
                oStream = System.Reflection.Assembly.GetAssembly(GetType(CUtility)).GetManifestResourceStream("HyDrawCAD2024_Utility.DisplaySettings.xml")
            End If
            'Deserialize the xml file
            CommonFunc.dispSettings = xmlReader.Deserialize(oStream)
            oStream.Close()
            'build display property list
            If Not CommonFunc.dispSettings.Properties Is Nothing Then
                Call PopulateDisplayList()
            Else
                CompDataGridView.Rows.Clear()
                PortDataGridView.Rows.Clear()
                ConnDataGridView.Rows.Clear()
            End If
            xmlReader = Nothing
            oStream = Nothing
        Catch ex As Exception

        End Try
    End Sub

    'Build Dataset of Property Names and ShowHide state
    Private Sub PopulateDisplayList()
        ' These hold the component, port and connection groups, taken from Properties at positions
        ' 0, 1 and 2 in that fixed order.
        Dim dispColl() As oProperty
        Dim portcoll() As oProperty
        Dim connColl() As oProperty
        Dim bShow As Boolean
        Dim i As Integer

        'Clear the existing values from the datagridview
        CompDataGridView.Rows.Clear()
        PortDataGridView.Rows.Clear()
        ConnDataGridView.Rows.Clear()

        ' If Properties has fewer than three groups, the first index out of range throws and is
        ' caught, which leaves that array and any later ones Nothing. For example, with two groups
        ' the component and port grids fill while the connection grid stays empty.
        Try
            dispColl = CommonFunc.dispSettings.Properties(0).DisplayProperty
            portcoll = CommonFunc.dispSettings.Properties(1).DisplayProperty
            connColl = CommonFunc.dispSettings.Properties(2).DisplayProperty
        Catch ex As Exception
        End Try
        ' bShow stays True only when no property in any of the three groups is checked. It then
        ' makes the toggle button below offer to select everything.
        bShow = True
        'Populate component display properties
        If Not IsNothing(dispColl) Then
            For i = 0 To dispColl.Length - 1
                ' The rows were cleared above, so the row just added always sits at index i.
                ' Filling by index depends on that, and on sorting only after every row is in.
                CompDataGridView.Rows.Add()
                CompDataGridView.Rows.Item(i).Cells(0).Value = dispColl(i).DisplayName 'DisplayName
                ' Value holds the display name shown to the user, and the cell Tag keeps the
                ' internal name. Both belong to the same cell, so they stay paired when the grid
                ' is sorted.
                CompDataGridView.Rows.Item(i).Cells(0).Tag = dispColl(i).InternalName
                If dispColl(i).CheckStatus = False Then
                    ' The Show column stores the integers 1 and 0 rather than Booleans.
                    ' BtnSelectDispProp_Click writes values in the same integer form.
                    CompDataGridView.Rows.Item(i).Cells(1).Value = 0 'Show State
                Else
                    CompDataGridView.Rows.Item(i).Cells(1).Value = 1 'Show State
                    bShow = False
                End If

            Next i
        End If
        'Populate Port display properties
        If Not IsNothing(portcoll) Then
            For i = 0 To portcoll.Length - 1
                PortDataGridView.Rows.Add()
                PortDataGridView.Rows.Item(i).Cells(0).Value = portcoll(i).DisplayName 'DisplayName
                PortDataGridView.Rows.Item(i).Cells(0).Tag = portcoll(i).InternalName 'InternalName
                If portcoll(i).CheckStatus = True Then
                    PortDataGridView.Rows.Item(i).Cells(1).Value = 1 'Show State
                    bShow = False
                Else
                    PortDataGridView.Rows.Item(i).Cells(1).Value = 0 'Show State
                End If
            Next i
        End If
        'Populate connection display properties
        If Not IsNothing(connColl) Then
            For i = 0 To connColl.Length - 1
                ConnDataGridView.Rows.Add()
                ConnDataGridView.Rows.Item(i).Cells(0).Value = connColl(i).DisplayName 'DisplayName
                ConnDataGridView.Rows.Item(i).Cells(0).Tag = connColl(i).InternalName
                If connColl(i).CheckStatus = True Then
                    ConnDataGridView.Rows.Item(i).Cells(1).Value = 1 'Show State
                    bShow = False
                Else
                    ConnDataGridView.Rows.Item(i).Cells(1).Value = 0 'Show State
                End If
            Next i
        End If
        'Center Column alignment
        CompDataGridView.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        'Sort datagridview entries
        CompDataGridView.Sort(CompDataGridView.Columns.Item(0), System.ComponentModel.ListSortDirection.Ascending)
        PortDataGridView.Sort(PortDataGridView.Columns.Item(0), System.ComponentModel.ListSortDirection.Ascending)
        ConnDataGridView.Sort(ConnDataGridView.Columns.Item(0), System.ComponentModel.ListSortDirection.Ascending)

        ' Tag records what the next click of BtnSelectDispProp will apply: 1 checks every row and
        ' 0 clears every row. For example, if one port property is checked, bShow is False, so the
        ' button reads "None" and a click clears all three grids.
        If bShow = True Then
            BtnSelectDispProp.Text = CommonFunc.resManager.GetString("SelectAll")
            BtnSelectDispProp.Tag = 1
        Else
            BtnSelectDispProp.Text = CommonFunc.resManager.GetString("None")
            BtnSelectDispProp.Tag = 0
        End If
    End Sub

    'Write value to file
    Public Sub WriteDisplaySetttings()
        ' Serializes whatever CommonFunc.dispSettings currently holds and overwrites the settings
        ' file. Unlike the two loaders, this method catches nothing, so I/O or serialization
        ' errors reach the caller.
        Dim xmlReader As System.Xml.Serialization.XmlSerializer = New System.Xml.Serialization.XmlSerializer(GetType(DisplaySettings))
        Dim writer As System.IO.StreamWriter = New System.IO.StreamWriter(CommonFunc.oUtility.DispSettingsFile)
        xmlReader.Serialize(writer, CommonFunc.dispSettings)
        writer.Close()
    End Sub


    'Reset Dataset with ModelDB Data
    Private Sub BtnReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnReset.Click
        ' The grids are cleared first because LoadDisplayFormat adds rows and addresses them by
        ' index starting from 0.
        Call CompDataGridView.Rows.Clear()
        Call PortDataGridView.Rows.Clear()
        Call ConnDataGridView.Rows.Clear()
        'Load display details
        Call LoadDisplayFormat()
        BtnSelectDispProp.Text = CommonFunc.resManager.GetString("None")
        BtnSelectDispProp.Tag = 0
        Return

    End Sub

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Sub LoadDisplayFormat()
        ' Rebuilds the grids from the library definitions, with every property checked. It expects
        ' empty grids, which BtnReset_Click provides. It changes neither CommonFunc.dispSettings
        ' nor the toggle button's Tag or text.
        Dim ocomp As ComponentData = New ComponentData
        Dim oPort As ExternalPortData = New ExternalPortData
        Dim oConn As ConnectionLineData = New ConnectionLineData
        Dim CompDispDT As DataTable = Nothing
        Dim portDispDT As DataTable = Nothing
        Dim ConnDispDT As DataTable = Nothing
        Try
            'Get the display properties
            CompDispDT = ocomp.GetDisplayProperties()
            portDispDT = oPort.GetDisplayProperties()
            ConnDispDT = oConn.GetConnectionDisplayProperties()

            'Populate component display properties
            If Not CompDispDT Is Nothing Then
                For i As Integer = 0 To CompDispDT.Rows.Count - 1
                    CompDataGridView.Rows.Add()
                    ' Column 2 of each returned row supplies the visible name and column 1 the
                    ' internal name kept in the Tag. This gives the same cell layout that
                    ' PopulateDisplayList produces.
                    CompDataGridView.Rows.Item(i).Cells(0).Value = CompDispDT.Rows(i)(2)
                    CompDataGridView.Rows.Item(i).Cells(0).Tag = CompDispDT.Rows(i)(1)
                    CompDataGridView.Rows.Item(i).Cells(1).Value = 1
                Next
            End If

            'Populate port display properties
            If Not portDispDT Is Nothing Then
                For i As Integer = 0 To portDispDT.Rows.Count - 1
                    PortDataGridView.Rows.Add()
                    PortDataGridView.Rows.Item(i).Cells(0).Value = portDispDT.Rows(i)(2)
                    PortDataGridView.Rows.Item(i).Cells(0).Tag = portDispDT.Rows(i)(1)
                    PortDataGridView.Rows.Item(i).Cells(1).Value = 1
                Next
            End If

            'Populate connection display properties
            If Not ConnDispDT Is Nothing Then
                For i As Integer = 0 To ConnDispDT.Rows.Count - 1
                    ConnDataGridView.Rows.Add()
                    ConnDataGridView.Rows.Item(i).Cells(0).Value = ConnDispDT.Rows(i)(2)
                    ConnDataGridView.Rows.Item(i).Cells(0).Tag = ConnDispDT.Rows(i)(1)
                    ConnDataGridView.Rows.Item(i).Cells(1).Value = 1
                Next
            End If

            'Sort datagridview entries
            CompDataGridView.Sort(CompDataGridView.Columns.Item(0), System.ComponentModel.ListSortDirection.Ascending)
            PortDataGridView.Sort(PortDataGridView.Columns.Item(0), System.ComponentModel.ListSortDirection.Ascending)
            ConnDataGridView.Sort(ConnDataGridView.Columns.Item(0), System.ComponentModel.ListSortDirection.Ascending)

        Catch ex As Exception
        Finally
            ' The three data objects are disposed whether or not filling or sorting the grids
            ' failed.
            ocomp.Dispose()
            oConn.Dispose()
            oPort.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Writes the button's current Tag to every Show cell in all three grids, then flips Tag and
    ''' text so the next click does the opposite. Tag 1 checks everything and leaves the button
    ''' offering "None"; Tag 0 clears everything and leaves it offering select all.
    ''' </summary>
    Private Sub BtnSelectDispProp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSelectDispProp.Click
        Dim i As Integer
        For i = 0 To CompDataGridView.Rows.Count - 1
            CompDataGridView.Rows.Item(i).Cells(1).Value = CInt(BtnSelectDispProp.Tag)
        Next

        For i = 0 To PortDataGridView.Rows.Count - 1
            PortDataGridView.Rows.Item(i).Cells(1).Value = CInt(BtnSelectDispProp.Tag)
        Next

        For i = 0 To ConnDataGridView.Rows.Count - 1
            ConnDataGridView.Rows.Item(i).Cells(1).Value = CInt(BtnSelectDispProp.Tag)
        Next

        If BtnSelectDispProp.Tag = 1 Then
            BtnSelectDispProp.Tag = 0
            BtnSelectDispProp.Text = CommonFunc.resManager.GetString("None")
        Else
            BtnSelectDispProp.Tag = 1
            BtnSelectDispProp.Text = CommonFunc.resManager.GetString("SelectAll")
        End If

    End Sub

    ''' <summary>
    ''' Resource tooltips are applied only after InitializeComponent, because Me.Controls and
    ''' ToolTipSettings must already exist when they are looked up.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        'Update tooltip from resource file.
        CommonFunc.resManager.UpdateToolTipFromResourseFile(Me.Controls, Me.ToolTipSettings)
    End Sub
End Class
