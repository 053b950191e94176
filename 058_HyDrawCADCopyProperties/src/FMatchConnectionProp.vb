Option Explicit On
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD_CommonFunction.CCommand
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.EditorInput
Imports ObvaRia
Imports HyDrawSystem

Imports HyDrawCAD2024_Utility.CUtility

''' <summary>
''' A single-instance dialog that shows the ConnTypeProp values of one source line and lets the user
''' tick which of them to copy. It then asks for destination lines and rewrites their styling, size
''' text and extended data.
''' </summary>
Public Class FMatchConnectionProp

    ''' <summary>
    ''' The full connection type text passed in by the caller; only the part before the first space
    ''' is shown in the combo.
    ''' </summary>
    Dim SourceConnectionType As String
    Private acDoc As Document
    Private oSymbolProperty As SymbolProperty
    Private oSettings As HyDrawCAD2024_Utility.Settings
 
    ''' <summary>
    ''' Filled by PopulateConnTypeArr starting at index 1. Index 0 is left empty, so ConnTypeCount
    ''' equals the number of usable entries.
    ''' </summary>
    Private ConnTypeArr() As String
    Private ConnTypeCount As Short

    Private SourceSymbolID As ObjectId
    Private SourceHyDrawObject As Object = Nothing
   
    ''' <summary>
    ''' Holds the open dialog so GetInstance can refuse to create a second one; it is cleared in the
    ''' FormClosed handler.
    ''' </summary>
    Friend Shared myInstance As FMatchConnectionProp
    ''' <summary>
    ''' Returns a new dialog only when none is open and otherwise returns Nothing, so callers must
    ''' check the result before showing it.
    ''' </summary>
    Friend Shared Function GetInstance(ByVal SourceObjID As ObjectId, ByVal oConnType As String) As Object
        If myInstance Is Nothing Then
            myInstance = New FMatchConnectionProp(SourceObjID, oConnType)
            Return myInstance
        Else
            Return Nothing
        End If
    End Function

    
    ''' <summary>
    ''' Only stores the source line and its type. Nothing is read from the drawing until Load,
    ''' because acDoc is assigned there.
    ''' </summary>
    Public Sub New(ByVal SorceSymbolID As ObjectId, ByVal oConnectionType As String)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        SourceSymbolID = SorceSymbolID
        SourceConnectionType = oConnectionType

    End Sub

    ''' <summary>
    ''' Clearing myInstance lets GetInstance build a fresh dialog the next time it is called.
    ''' </summary>
    Private Sub FMatchConnectionProp_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        myInstance = Nothing
        acDoc = Nothing
        Finalize()
    End Sub

    ''' <summary>
    ''' Order matters here. acDoc must be set before the helpers below use it, and
    ''' PopulateConnTypeArr must fill ConnTypeArr before PopulateConnTypeList reads it.
    ''' </summary>
    Private Sub FMatchConnectionProp_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Set the document to the active document.
        acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument

        oSymbolProperty = New SymbolProperty(acDoc)
        oSettings = HyDrawCAD2024_Utility.CUtility.ReadData(acDoc)

        PopulateConnTypeArr()


        'get connection line type
        PopulateConnTypeList()

        populateProperty()

    End Sub

    
    ''' <summary>
    ''' Fills the four value labels from the source line's ConnTypeProp data. It then disables any
    ''' option whose value is zero or blank, so that value cannot be copied.
    ''' </summary>
    Private Sub populateProperty()
        Dim tN As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Try

            ' The source id is cast straight to Line. The buffer comes back as Nothing when the
            ' line has no ConnTypeProp data, which leaves all four labels blank.
            Dim resbuf As ResultBuffer = CType(tN.GetObject(SourceSymbolID, OpenMode.ForRead), Line).GetXDataForApplication("ConnTypeProp")

            If (Not (resbuf Is Nothing)) Then
                ' The buffer starts with the 1001 app name, followed by the layout
                ' CopySettingsProperty writes: three 1000 strings (counter, type, size), one 1071
                ' pressure, two 1040 flows and one 1005 text handle. Counting entries by type code
                ' picks out each field.
                Dim n As Integer = 0
                Dim oSize As Integer = 0

                For Each TV In resbuf
                    Try
                        ' Only the third 1000 string is the size; the first two are the counter
                        ' and the connection type name.
                        If TV.TypeCode = 1000 Then
                            oSize = oSize + 1
                            'Size
                            If oSize = 3 Then
                                LabelCPSize.Text = TV.Value
                            End If

                        ElseIf TV.TypeCode = 1071 Then
                            'Pressure
                            LabelCPPressure.Text = TV.Value

                        ElseIf TV.TypeCode = 1040 Then
                            ' The first 1040 value is the flow to actuator and the second is the
                            ' flow to tank; any further 1040 values are ignored.
                            n = n + 1
                            If n = 1 Then
                                'Flow to actuator
                                LabelCPFTA.Text = TV.Value
                            ElseIf n = 2 Then
                                'Flow to tank
                                LabelCPFTT.Text = TV.Value
                            End If
                        End If

                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    End Try

                Next
            End If

            ' A blank or "0" value is treated as absent: the box is unticked and disabled and the
            ' label is emptied, so CopySettingsProperty later writes "0" for it.
            If LabelCPSize.Text.Trim = "0" Or LabelCPSize.Text.Trim = "" Then
                CheckCPsize.Checked = False
                CheckCPsize.Enabled = False
                LabelCPSize.Text = ""
            End If
            If LabelCPPressure.Text.Trim = "0" Or LabelCPPressure.Text.Trim = "" Then
                CheckCPPressure.Checked = False
                CheckCPPressure.Enabled = False
                LabelCPPressure.Text = ""
            End If
            If LabelCPFTA.Text.Trim = "0" Or LabelCPFTA.Text.Trim = "" Then
                CheckCPFTA.Checked = False
                CheckCPFTA.Enabled = False
                LabelCPFTA.Text = ""
            End If

            If LabelCPFTT.Text.Trim = "0" Or LabelCPFTT.Text.Trim = "" Then
                CheckCPFTT.Checked = False
                CheckCPFTT.Enabled = False
                LabelCPFTT.Text = ""
            End If


            ' Nothing was changed here; the commit just ends the read-only transaction.
            tN.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            tN.Abort()

        Finally
            tN.Dispose()
        End Try
    End Sub


    ''' <summary>
    ''' Fills the combo with the configured types and preselects the source type. For example,
    ''' "Pressure Line" is split to "Pressure" and compared, ignoring case, against each entry. If
    ''' no entry matches, it is appended so that setting Text can select it in the drop-down list.
    ''' </summary>
    Private Sub PopulateConnTypeList()

        Dim n As Short
        Dim isConnTypeNameExist As Boolean = False
        Dim sConnTypeArr() As String = SourceConnectionType.Split(" ")

        ' Starts at 1 because slot 0 of ConnTypeArr is never filled; with ConnTypeCount 0 the loop
        ' body does not run.
        For n = 1 To ConnTypeCount
            ComboConnType.Items.Add(ConnTypeArr(n))
            If UCase(ConnTypeArr(n)) = UCase(sConnTypeArr(0)) Then
                isConnTypeNameExist = True
            End If
        Next

        If isConnTypeNameExist = False Then
            ComboConnType.Items.Add(sConnTypeArr(0))
        End If

        ComboConnType.Text = sConnTypeArr(0)

    End Sub


    ''' <summary>
    ''' Rebuilds ConnTypeArr from the connection configuration. It keeps only types whose internal
    ''' name is one of the ten cases below, in configuration order, and stores their display names.
    ''' </summary>
    Public Sub PopulateConnTypeArr()
        Dim ConnectionLine As HyDrawCAD2024_Utility.ConnectionConfig.Connections = New HyDrawCAD2024_Utility.ConnectionConfig().ConnectionLines


        ConnTypeCount = 0
        ' Resets to a one-element array so that repeated calls start from an empty list instead of
        ' appending to the old one.
        ReDim ConnTypeArr(ConnTypeCount)

        If (Not (ConnectionLine Is Nothing)) Then

            ' When the configuration returns Nothing, the array stays empty and the combo ends up
            ' holding only the source type.
            For n As Short = 0 To ConnectionLine.ConnectionTypes.Length - 1
                ' Every case does the same thing, and any other internal name is skipped. For
                ' example, internal names Pressure, Custom and Tank give ConnTypeCount 2, with the
                ' two display names in slots 1 and 2.
                Select Case ConnectionLine.ConnectionTypes(n).InternalName
                    Case "Pressure"
                        ConnTypeCount = ConnTypeCount + 1
                        ReDim Preserve ConnTypeArr(ConnTypeCount)
                        ConnTypeArr(ConnTypeCount) = ConnectionLine.ConnectionTypes(n).ConnectionTypeName
                    Case "Tank"
                        ConnTypeCount = ConnTypeCount + 1
                        ReDim Preserve ConnTypeArr(ConnTypeCount)
                        ConnTypeArr(ConnTypeCount) = ConnectionLine.ConnectionTypes(n).ConnectionTypeName
                    Case "Pilot"
                        ConnTypeCount = ConnTypeCount + 1
                        ReDim Preserve ConnTypeArr(ConnTypeCount)
                        ConnTypeArr(ConnTypeCount) = ConnectionLine.ConnectionTypes(n).ConnectionTypeName
                    Case "Drain"
                        ConnTypeCount = ConnTypeCount + 1
                        ReDim Preserve ConnTypeArr(ConnTypeCount)
                        ConnTypeArr(ConnTypeCount) = ConnectionLine.ConnectionTypes(n).ConnectionTypeName
                    Case "Suction"
                        ConnTypeCount = ConnTypeCount + 1
                        ReDim Preserve ConnTypeArr(ConnTypeCount)
                        ConnTypeArr(ConnTypeCount) = ConnectionLine.ConnectionTypes(n).ConnectionTypeName
                    Case "Line1"
                        ConnTypeCount = ConnTypeCount + 1
                        ReDim Preserve ConnTypeArr(ConnTypeCount)
                        ConnTypeArr(ConnTypeCount) = ConnectionLine.ConnectionTypes(n).ConnectionTypeName
                    Case "Line2"
                        ConnTypeCount = ConnTypeCount + 1
                        ReDim Preserve ConnTypeArr(ConnTypeCount)
                        ConnTypeArr(ConnTypeCount) = ConnectionLine.ConnectionTypes(n).ConnectionTypeName
                    Case "Line3"
                        ConnTypeCount = ConnTypeCount + 1
                        ReDim Preserve ConnTypeArr(ConnTypeCount)
                        ConnTypeArr(ConnTypeCount) = ConnectionLine.ConnectionTypes(n).ConnectionTypeName
                    Case "Line4"
                        ConnTypeCount = ConnTypeCount + 1
                        ReDim Preserve ConnTypeArr(ConnTypeCount)
                        ConnTypeArr(ConnTypeCount) = ConnectionLine.ConnectionTypes(n).ConnectionTypeName
                    Case "Line5"
                        ConnTypeCount = ConnTypeCount + 1
                        ReDim Preserve ConnTypeArr(ConnTypeCount)
                        ConnTypeArr(ConnTypeCount) = ConnectionLine.ConnectionTypes(n).ConnectionTypeName
                End Select
            Next
        End If
    End Sub

    Private Sub CmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdCancel.Click
        Me.Close()
    End Sub


    
    ''' <summary>
    ''' Copies the ticked values to each destination line. It then copies them to every other
    ''' connector line and arc in model space that shares the line's group handle, all inside one
    ''' transaction under a document lock.
    ''' </summary>
    Private Sub CopySettingsProperty(ByVal destinationSymbolsId As ObjectIdCollection)
        Dim oIsConnectorSizeChecked As Boolean
        ' Only slots 0 and 1 are used, holding the midpoint x and y of the current destination
        ' line.
        Dim oConnSettingArr(2) As Double
        Dim oCompSize As String
        Dim oTxtSize As Double
        Dim oConnPressure, oConnFTA, oConnFTT As String
        Dim oConnType As String
        Dim oConnHandle As String
        Dim oCompHandle As String
        Dim XCounter As Short = 1
        Dim oBlockTable As BlockTable
        Dim oBlocktableRecord As BlockTableRecord
        Dim oSourceConnId As String

        Dim oTxt As DBText = Nothing

        ' Each value becomes its label text when ticked and non-blank, and "0" otherwise. A "0"
        ' size later produces empty label text, and "0" is written into the extended data for the
        ' other values.
        If CheckCPsize.Checked = True Then
            oIsConnectorSizeChecked = True
            If LabelCPSize.Text.Trim = "" Then
                oCompSize = "0"
            Else
                oCompSize = LabelCPSize.Text.Trim
            End If

        Else

            oCompSize = "0"
        End If

        Dim iConn As Line
        Dim icomp As Arc
        If CheckCPPressure.Checked = True Then
            If LabelCPPressure.Text.Trim = "" Then
                oConnPressure = "0"
            Else
                oConnPressure = LabelCPPressure.Text.Trim
            End If
        Else
            oConnPressure = "0"
        End If

        If CheckCPFTA.Checked = True Then
            If LabelCPFTA.Text.Trim = "" Then
                oConnFTA = "0"
            Else
                oConnFTA = LabelCPFTA.Text.Trim
            End If

        Else
            oConnFTA = "0"
        End If

        If CheckCPFTT.Checked = True Then
            If LabelCPFTT.Text.Trim = "" Then
                oConnFTT = "0"
            Else
                oConnFTT = LabelCPFTT.Text.Trim
            End If
        Else
            oConnFTT = "0"
        End If

        Dim tN As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        ' The database is edited from a button handler rather than a command, so the document is
        ' locked for the whole copy and released in Finally.
        Dim accLock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)

        Try

            oBlockTable = CType(tN.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead), BlockTable)
            oBlocktableRecord = CType(tN.GetObject(oBlockTable(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)

            Dim iSourceConnector As Line = CType(tN.GetObject(SourceSymbolID, OpenMode.ForRead), Line)
            ' The source line's angle is used as the rotation for every size text, whatever the
            ' destination line's own angle is.
            Dim sourceAngle As Double = iSourceConnector.Angle

            Dim sHandle As Handle
            sHandle = iSourceConnector.Handle
            oSourceConnId = sHandle.ToString

            ' The style values are saved into the class fields so the loop below can apply them.
            ' The loop reads them only when this same box is ticked.
            If CheckConnType.Checked = True Then
                oConnType = ComboConnType.Text.Trim

                Dim connectionInfo As HyDrawCAD2024_Utility.ConnectionConfig.Connections = New HyDrawCAD2024_Utility.ConnectionConfig().ConnectionLines

                ' Each property comes from the configuration entry whose display name equals the
                ' combo text.
                oLineLayer = connectionInfo.ConnectionTypeByDisplayName(oConnType).Layer

                oLineType = connectionInfo.ConnectionTypeByDisplayName(oConnType).LinePattern

                oLineweight = connectionInfo.ConnectionTypeByDisplayName(oConnType).LineWeight

                oLineTypeScale = connectionInfo.ConnectionTypeByDisplayName(oConnType).LineTypeScale

                ColorIndex = connectionInfo.ConnectionTypeByDisplayName(oConnType).LineColor

                ' The layer and the linetype must exist in the drawing before they are assigned to
                ' entities further down.
                CheckLayerExist(oLineLayer, connectionInfo.ConnectionTypeByDisplayName(oConnType).LineColor, connectionInfo.ConnectionTypeByDisplayName(oConnType).LineWeight)

                LoadLineType(oLineType)
                connectionInfo = Nothing
            End If

            ' Each destination is handled completely, including a scan of all of model space,
            ' before the next one starts. The cost therefore grows with the number of destinations
            ' times the number of model space entities.
            For Each destinationConnId As ObjectId In destinationSymbolsId

                iConn = CType(tN.GetObject(destinationConnId, OpenMode.ForWrite), Line)

                ' If the source itself is among the destinations, tN is aborted and the method
                ' returns. Exit Sub still runs the Finally block, which disposes the transaction
                ' and the lock.
                If SourceSymbolID = iConn.ObjectId Then
                    Autodesk.AutoCAD.ApplicationServices.Core.Application.ShowAlertDialog("source connection line is selected.")
                    tN.Abort()
                    Exit Sub
                End If


                Dim CIdentityConnHandle As String
                ' ConnIdentity holds two strings: first the group handle shared by all pieces of
                ' one connection, then the connection type name, as written back further down.
                Dim xDataResultBuffer As ResultBuffer = iConn.GetXDataForApplication("ConnIdentity")
                Dim XCodeCount As Integer = 0

                For Each TV In xDataResultBuffer
                    If TV.TypeCode = 1000 Then
                        XCodeCount = XCodeCount + 1
                        If XCodeCount = 1 Then
                            oConnHandle = TV.Value
                        ElseIf XCodeCount = 2 Then
                            CIdentityConnHandle = TV.Value
                        End If
                    End If
                Next

                ' Stays empty when the line has no label handle stored, which makes the size
                ' branch below create a new label.
                Dim oConnTextHandle As String = String.Empty

                xDataResultBuffer = iConn.GetXDataForApplication("ConnTypeProp")


                If (Not (xDataResultBuffer Is Nothing)) Then

                    For Each TV In xDataResultBuffer
                        Try
                            If TV.TypeCode = 1005 Then
                                ' A handle of "0" means there is no label, so only other values
                                ' are kept. If several 1005 entries exist, the last one wins.
                                If TV.Value = "0" Then
                                Else
                                    oConnTextHandle = TV.Value
                                End If
                            End If
                        Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        End Try

                    Next
                End If


                ' The label height comes from the drawing settings read at Load.
                oTxtSize = oSettings.DisplayTextSize

                ' Rounding to two places catches angles near π. For example, 3.1416 becomes 3.14
                ' and is replaced by 0, so text on a line drawn right to left is not placed upside
                ' down; 3.10 is kept as it is.
                If Math.Round(sourceAngle, 2) = 3.14 Then
                    sourceAngle = 0
                End If

                ' Midpoint of the destination line, where the label is placed and centred. For
                ' example, start (0,0) and end (10,4) give (5,2).
                oConnSettingArr(0) = (iConn.StartPoint.Coordinate(0) + iConn.EndPoint.Coordinate(0)) / 2

                oConnSettingArr(1) = (iConn.StartPoint.Coordinate(1) + iConn.EndPoint.Coordinate(1)) / 2

                'get new objectid
                If oIsConnectorSizeChecked Then

                    ' With a stored handle, the existing label is reused. If it cannot be found or
                    ' opened, oTxt stays Nothing and a new label is created at the midpoint
                    ' instead.
                    If oConnTextHandle <> "" Then

                        Dim oConnTextID As ObjectId
                        Try
                            oConnTextID = acDoc.Database.GetObjectId(False, New Handle(oConnTextHandle), 0)
                            oTxt = CType(tN.GetObject(oConnTextID, OpenMode.ForWrite), DBText)
                        Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        End Try

                        If oTxt Is Nothing Then
                            oConnSettingArr(0) = (iConn.StartPoint.Coordinate(0) + iConn.EndPoint.Coordinate(0)) / 2

                            oConnSettingArr(1) = (iConn.StartPoint.Coordinate(1) + iConn.EndPoint.Coordinate(1)) / 2

                            oTxt = New DBText
                            oTxt.SetDatabaseDefaults()
                            oTxt.Position = New Point3d(oConnSettingArr(0), oConnSettingArr(1), 0.0)
                            oTxt.Height = oTxtSize
                            oTxt.Rotation = sourceAngle
                            ' With a centred horizontal mode the text is placed by AlignmentPoint,
                            ' so both it and Position are set to the midpoint.
                            oTxt.HorizontalMode = TextHorizontalMode.TextCenter
                            oTxt.AlignmentPoint = New Point3d(oConnSettingArr(0), oConnSettingArr(1), 0.0)

                            oBlocktableRecord.AppendEntity(oTxt)
                            ' The new text must be appended to model space and registered with the
                            ' transaction before its handle is read for the extended data.
                            tN.AddNewlyCreatedDBObject(oTxt, True)

                            sHandle = oTxt.Handle
                            oConnTextHandle = sHandle.Value
                        End If


                        If oCompSize = "0" Then
                            oTxt.TextString = ""

                        Else
                            oTxt.TextString = oCompSize

                        End If


                        oConnTextID = Nothing

                    Else
                        oConnSettingArr(0) = (iConn.StartPoint.Coordinate(0) + iConn.EndPoint.Coordinate(0)) / 2

                        oConnSettingArr(1) = (iConn.StartPoint.Coordinate(1) + iConn.EndPoint.Coordinate(1)) / 2

                        oTxt = New DBText
                        oTxt.SetDatabaseDefaults()
                        oTxt.Position = New Point3d(oConnSettingArr(0), oConnSettingArr(1), 0.0)
                        oTxt.Height = oTxtSize

                        If oCompSize = "0" Then
                            oTxt.TextString = ""

                        Else
                            oTxt.TextString = oCompSize

                        End If

                        oTxt.Rotation = sourceAngle
                        oTxt.HorizontalMode = TextHorizontalMode.TextCenter
                        oTxt.AlignmentPoint = New Point3d(oConnSettingArr(0), oConnSettingArr(1), 0.0)

                        oBlocktableRecord.AppendEntity(oTxt)
                        tN.AddNewlyCreatedDBObject(oTxt, True)

                        sHandle = oTxt.Handle
                        oConnTextHandle = sHandle.Value
                    End If

                    ' Cleared so the next destination does not reuse this label.
                    oTxt = Nothing
                End If


                ' When the type box is unticked, the line keeps its style, and its current type
                ' name from ConnIdentity is written back instead.
                If CheckConnType.Checked = True Then
                    iConn.ColorIndex = ColorIndex
                    iConn.Layer = oLineLayer
                    iConn.Linetype = oLineType
                    iConn.LinetypeScale = oLineTypeScale
                    iConn.LineWeight = SelectLineWeight(oLineweight)
                Else
                    oConnType = CIdentityConnHandle
                End If

                ' The full ConnTypeProp record is rebuilt in the order populateProperty reads it.
                ' Unticked values go in as "0", and the counter is always 1.
                xDataResultBuffer = New ResultBuffer
                xDataResultBuffer.Add(New TypedValue(1001, "ConnTypeProp"))

                xDataResultBuffer.Add(New TypedValue(1000, XCounter))
                xDataResultBuffer.Add(New TypedValue(1000, oConnType))
                xDataResultBuffer.Add(New TypedValue(1000, oCompSize))
                xDataResultBuffer.Add(New TypedValue(1071, oConnPressure))
                xDataResultBuffer.Add(New TypedValue(1040, oConnFTA))
                xDataResultBuffer.Add(New TypedValue(1040, oConnFTT))
                xDataResultBuffer.Add(New TypedValue(1005, oConnTextHandle))
                ' AddXData registers the app name first and opens its own transaction while tN is
                ' still open.
                AddXData(iConn.ObjectId, xDataResultBuffer)

                '--Update ConnIdentity
                For Each objID As ObjectId In oBlocktableRecord

                    Dim IobjHyDraw As Entity = CType(tN.GetObject(objID, OpenMode.ForRead), Entity)

                    If TypeOf IobjHyDraw Is Line Then

                        ' Only lines that the symbol helper reports as connectors are considered;
                        ' all other lines are skipped.
                        If oSymbolProperty.IsHyDrawConnector(IobjHyDraw) Then
                            Dim INewConnector As Line = CType(IobjHyDraw, Line)
                            sHandle = INewConnector.Handle
                            sHandle.ToString()
                            XCodeCount = 0
                            xDataResultBuffer = INewConnector.GetXDataForApplication("ConnIdentity")
                            For Each TV In xDataResultBuffer
                                If TV.TypeCode = 1000 Then
                                    XCodeCount = XCodeCount + 1
                                    If XCodeCount = 1 Then
                                        oCompHandle = TV.Value
                                        ' Only the first string, the group handle, is needed, so
                                        ' the scan stops there.
                                        Exit For
                                    End If
                                End If
                            Next

                            If oCompHandle.ToUpper = oConnHandle.ToUpper Then

                                If CheckConnType.Checked = True Then
                                    If Not INewConnector.IsWriteEnabled Then INewConnector.UpgradeOpen()
                                    INewConnector.ColorIndex = ColorIndex
                                    INewConnector.Layer = oLineLayer
                                    INewConnector.Linetype = oLineType
                                    INewConnector.LinetypeScale = oLineTypeScale
                                    INewConnector.LineWeight = SelectLineWeight(oLineweight)

                                End If

                                ' Replaces this connector's ConnIdentity with its group handle and
                                ' the new or unchanged type name.
                                xDataResultBuffer = New ResultBuffer
                                xDataResultBuffer.Add(New TypedValue(1001, "ConnIdentity"))
                                xDataResultBuffer.Add(New TypedValue(1000, oCompHandle))
                                xDataResultBuffer.Add(New TypedValue(1000, oConnType))

                                AddXData(INewConnector.ObjectId, xDataResultBuffer)


                                xDataResultBuffer = New ResultBuffer
                                xDataResultBuffer.Add(New TypedValue(1001, "ConnTypeProp"))
                                xDataResultBuffer.Add(New TypedValue(1000, XCounter))
                                xDataResultBuffer.Add(New TypedValue(1000, oConnType))
                                xDataResultBuffer.Add(New TypedValue(1000, oCompSize))
                                xDataResultBuffer.Add(New TypedValue(1071, oConnPressure))
                                xDataResultBuffer.Add(New TypedValue(1040, oConnFTA))
                                xDataResultBuffer.Add(New TypedValue(1040, oConnFTT))
                                xDataResultBuffer.Add(New TypedValue(1005, oConnTextHandle))

                                AddXData(INewConnector.ObjectId, xDataResultBuffer)


                            End If
                        End If
                    ElseIf TypeOf IobjHyDraw Is Arc Then
                        ' Arcs get style and ConnIdentity only; no ConnTypeProp data is written to
                        ' them.
                        icomp = CType(IobjHyDraw, Arc)
                        XCodeCount = 0
                        xDataResultBuffer = icomp.GetXDataForApplication("ConnIdentity")
                        ' Arcs without ConnIdentity data are skipped.
                        If (Not (xDataResultBuffer Is Nothing)) Then
                            For Each TV In xDataResultBuffer
                                If TV.TypeCode = 1000 Then
                                    XCodeCount = XCodeCount + 1
                                    If XCodeCount = 1 Then
                                        oCompHandle = TV.Value
                                        Exit For
                                    End If
                                End If
                            Next

                            If oCompHandle.ToUpper = oConnHandle.ToUpper Then

                                If CheckConnType.Checked = True Then
                                    If Not icomp.IsWriteEnabled Then icomp.UpgradeOpen()
                                    icomp.ColorIndex = ColorIndex
                                    icomp.Layer = oLineLayer
                                    icomp.Linetype = oLineType
                                    icomp.LinetypeScale = oLineTypeScale
                                    icomp.LineWeight = SelectLineWeight(oLineweight)
                                End If
                                xDataResultBuffer = New ResultBuffer
                                xDataResultBuffer.Add(New TypedValue(1001, "ConnIdentity"))
                                xDataResultBuffer.Add(New TypedValue(1000, oCompHandle))
                                xDataResultBuffer.Add(New TypedValue(1000, oConnType))
                                AddXData(icomp.ObjectId, xDataResultBuffer)
                            End If
                        End If
                    End If


                Next
            Next

            ' Commits the style, text and label changes made through tN.
            tN.Commit()

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            tN.Abort()
            MsgBox("Error occurred while updating properties.", MsgBoxStyle.OkOnly, Text)
        Finally
            tN.Dispose()
            accLock.Dispose()
        End Try

    End Sub
    ''' <summary>
    ''' Style values read from the configuration when the type box is ticked. They are only used
    ''' within the same CopySettingsProperty call that set them.
    ''' </summary>
    Private oLineLayer As String
    Private oLineType As String
    Private oLineweight As String
    Private oLineTypeScale As String
    Private ColorIndex As Integer
    ''' <summary>
    ''' Hides the dialog, lets the user pick lines that carry ConnIdentity data, and passes them on
    ''' to CopySettingsProperty.
    ''' </summary>
    Private Sub CmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdOk.Click
        Try

            Dim PS As PropertySpec = New PropertySpec()
            Dim CP As Properties = New Properties()
            Dim DD As DesignData = New DesignData()
            Dim AC As Accessories = New Accessories()
            Dim LinkDoc As LinkedDocuments = New LinkedDocuments
            Dim destinationConnIdColl As ObjectIdCollection = New ObjectIdCollection

            Dim tN As Transaction = acDoc.Database.TransactionManager.StartTransaction()
            Dim xDataResultBuffer As ResultBuffer
            Dim CIdentityConnHandle As String
            Dim CIdentityConnHandleOld As String


            Try
                ' Hidden so the drawing is free for picking.
                Me.Visible = False

                'Filter the entity type.
                Dim typValues(1) As TypedValue
                ' Together these entries let only LINE entities carrying ConnIdentity data be
                ' picked.
                typValues.SetValue(New TypedValue(DxfCode.Start, "LINE"), 0)

                typValues.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ConnIdentity"), 1)


                Dim selectionFilter As SelectionFilter = New SelectionFilter(typValues)
                Dim selectionOptions As PromptSelectionOptions = New PromptSelectionOptions

                selectionOptions.MessageForAdding = "Select destination Line : "
                ' Picking the same object twice adds it only once.
                selectionOptions.AllowDuplicates = False

                'Ask the user to select a Line.
                Dim selRes As PromptSelectionResult = acDoc.Editor.GetSelection(selectionOptions, selectionFilter)

                If selRes.Status = PromptStatus.OK Then
                    For Each selectedId As ObjectId In selRes.Value.GetObjectIds()


                        ' Only the first ConnIdentity string, the group handle, is read for each
                        ' pick.
                        xDataResultBuffer = CType(tN.GetObject(selectedId, OpenMode.ForRead), Line).GetXDataForApplication("ConnIdentity")
                        Dim XCodeCount As Integer = 0

                        For Each TV In xDataResultBuffer
                            If TV.TypeCode = 1000 Then
                                XCodeCount = XCodeCount + 1
                                If XCodeCount = 1 Then
                                    CIdentityConnHandle = TV.Value
                                    Exit For
                                End If
                            End If
                        Next

                        ' A pick is skipped when its group handle equals that of the pick just
                        ' before it, so consecutive pieces of one connection are processed once.
                        ' The same group picked again later in the list is kept. The stored value
                        ' starts as Nothing, which compares as an empty string.
                        If CIdentityConnHandleOld <> CIdentityConnHandle Then
                            destinationConnIdColl.Add(selectedId)
                        End If

                        CIdentityConnHandleOld = CIdentityConnHandle

                    Next

                    ' The destination edits run in CopySettingsProperty's own transaction; tN here
                    ' is only used to read the picks.
                    CopySettingsProperty(destinationConnIdColl)
                End If

                tN.Commit()

            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                tN.Abort()
                MsgBox("Error occurred while updating properties.", MsgBoxStyle.OkOnly, Text)

            Finally
                tN.Dispose()

            End Try
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ' Any AutoCAD error that escapes the inner block hides and closes the dialog.
            Me.Visible = False
            Me.Close()

        End Try

    End Sub


    ''' <summary>
    ''' Loads the named line type (upper-cased) from HyDrawiso.lin, else HyDraw.lin, when the
    ''' drawing lacks it.
    ''' </summary>
    Private Sub LoadLineType(ByVal LineTypeName As String)
        Using tN As Transaction = acDoc.Database.TransactionManager.StartTransaction()
            Dim oLineTypeTable As LinetypeTable = CType(tN.GetObject(acDoc.Database.LinetypeTableId, OpenMode.ForRead), LinetypeTable)
            If Not oLineTypeTable.Has(LineTypeName.ToUpper) Then
                Try
                    acDoc.Database.LoadLineTypeFile(LineTypeName.ToUpper, "HyDrawiso.lin")
                Catch
                    acDoc.Database.LoadLineTypeFile(LineTypeName.ToUpper, "HyDraw.lin")
                End Try
            End If
            tN.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Creates the named layer when no layer has exactly that name; the comparison is
    ''' case-sensitive. The colour is applied as a colour index, and an existing
    ''' layer is left unchanged.
    ''' </summary>
    Private Sub CheckLayerExist(ByVal LayerName As String, ByVal LayerColor As Integer, ByVal LayerWeight As Double)
        Dim tN As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Try

            Dim LnObjExist As Boolean = False

            Dim oLayerTable As LayerTable
            oLayerTable = CType(tN.GetObject(acDoc.Database.LayerTableId, OpenMode.ForRead), LayerTable)

            For Each oLayerId As ObjectId In oLayerTable
                Dim oLayerTableRecord As LayerTableRecord = CType(tN.GetObject(oLayerId, OpenMode.ForRead), LayerTableRecord)

                If oLayerTableRecord.Name = LayerName Then
                    LnObjExist = True
                    Exit For
                End If
            Next
            If LnObjExist = False Then

                ' Upgraded to write only when a layer must be added, so the usual case stays
                ' read-only.
                oLayerTable.UpgradeOpen()

                Dim ncolor As Autodesk.AutoCAD.Colors.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(ColorMethod.ByAci, CShort(LayerColor))
                Dim newLayerTableRecord As New LayerTableRecord With {.Name = LayerName, .Color = ncolor}

                ' If the line weight cannot be set, the layer is still created with its default
                ' line weight.
                Try
                    newLayerTableRecord.LineWeight = HyDrawCAD_CommonFunction.CCommand.SelectLineWeight(LayerWeight)

                Catch ex As Autodesk.AutoCAD.Runtime.Exception

                End Try
                oLayerTable.Add(newLayerTableRecord)
                tN.AddNewlyCreatedDBObject(newLayerTableRecord, True)
            End If

            tN.Commit()

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            tN.Abort()
        Finally
            tN.Dispose()

        End Try
    End Sub

    ''' <summary>
    ''' First registers the app named in the buffer's first entry, so every buffer passed in must
    ''' start with its 1001 app name. It then writes the buffer to the entity under a lock in its
    ''' own transaction.
    ''' </summary>
    Private Sub AddXData(ByVal EntityID As ObjectId, ByVal BufferIn As ResultBuffer)
        '--Add XDataApp
        AddXDataApp(CStr(BufferIn.AsArray(0).Value))
        Dim acLckDoc As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Dim tN As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Try

            Dim acEnt As Entity = CType(tN.GetObject(EntityID, OpenMode.ForWrite), Entity)
            ' Assigning XData replaces only the data of the app named in the buffer; data from
            ' other apps on the entity is kept.
            acEnt.XData = BufferIn
            tN.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            tN.Abort()

        Finally
            tN.Dispose()
            acLckDoc.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Registers the app name in the drawing when it is missing, because AutoCAD refuses extended
    ''' data stored under an unregistered name.
    ''' </summary>
    Private Sub AddXDataApp(ByVal AppName As String)
        Dim acLckDoc As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Dim tN As Transaction = acDoc.Database.TransactionManager.StartTransaction()

        'XData App

        Try

            ' The table is opened through its ObjectId rather than through tN, which works because
            ' a transaction is open.
            Dim oRegAppTable As RegAppTable = CType(acDoc.Database.RegAppTableId.GetObject(OpenMode.ForWrite), RegAppTable)
            If oRegAppTable.Has(AppName) = False Then
                Dim oRegAppTableRecord As New RegAppTableRecord

                oRegAppTableRecord.Name = AppName
                oRegAppTable.Add(oRegAppTableRecord)
                tN.AddNewlyCreatedDBObject(oRegAppTableRecord, True)

            End If
            tN.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            tN.Abort()

        Finally
            tN.Dispose()
            acLckDoc.Dispose()
        End Try

    End Sub


    ''' <summary>
    ''' Extracts one byte of a packed colour: Num 1 gives the low byte, 2 the middle byte and 3 the
    ''' high byte. For example, &amp;H123456 gives &amp;H56, &amp;H34 and &amp;H12. Values at or
    ''' above &amp;H1000000, or below 0, keep their low 24 bits and are tried again.
    ''' </summary>
    Private Function GetRGB(ByRef RGBVal As Integer, ByRef Num As Short) As Integer
        If Num > 0 And Num < 4 And RGBVal > -1 And RGBVal < &H1000000 Then
            ' Dividing by 256^(Num-1) shifts the wanted byte to the bottom, and And &HFF keeps
            ' only that byte. For example, &H123456 \ 256 = &H1234, and &H1234 And &HFF = &H34.
            Return (RGBVal \ Math.Pow(256, Num - 1)) And &HFF
        Else
            Return GetRGB(((RGBVal Mod &H1000000) + &H1000000) Mod &H1000000, Num)
        End If
    End Function


    ''' <summary>
    ''' Keeps the combo usable only while connection type copying is ticked.
    ''' </summary>
    Private Sub CheckConnType_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckConnType.CheckedChanged
        If CheckConnType.Checked = False Then
            ComboConnType.Enabled = False
        Else
            ComboConnType.Enabled = True
        End If
    End Sub

    
    ''' <summary>
    ''' Positioning runs on Shown, once the form has been laid out.
    ''' </summary>
    Private Sub FMatchConnectionProp_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        GetFormLocationAsPerScreen(Me)
    End Sub


End Class
