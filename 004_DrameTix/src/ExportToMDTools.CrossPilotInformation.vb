Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports HyDrawSystem
Imports System.Data.OleDb
Imports VestLocalization
Imports System.Text
Imports IxmeMex
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports System.IO
Imports Autodesk.AutoCAD.Colors
Imports System.Xml
Imports Autodesk.AutoCAD.BoundaryRepresentation
Imports System.Xml.Linq

Partial Public Class ExportToMDTools
    Inherits System.Windows.Forms.UserControl

#Region "Connect Pilot/Drain Pair"

    ''' <summary>
    ''' For each non-footprint component, walks the nested blocks of its symbol for PORT_NAME
    ''' attributes. For each pilot port it searches later components with the same CavityName for a
    ''' port whose number differs by one, and confirms the pair with isXPilotPair. On a match it
    ''' writes each partner's ItemID into the other's XPilotPairItemID, writes the same
    ''' PilotPortNumber and ConnectingPortNumber on both, and makes sure CenterDistance,
    ''' AngleHoleDia and AlignCavity exist. All reads share one transaction, committed once at the
    ''' end.
    ''' </summary>
    Private Sub PopulateCrossPilotInformation()
        Dim PilotPortNumbers As Collection = New Collection
        Dim PortNumber, ConnectingPort As String
        Dim IsPilotDrainPairFound As Boolean
        ' Every GetObject call in both the outer and the inner scan runs in this one transaction,
        ' so it must stay open until the whole search finishes.
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Try
            ' The outer index stops one short of the end because partners are only searched from
            ' ComponentIndex + 1 onward; with 4 components the outer loop runs 0 to 2 and the
            ' inner loop runs up to 3, so the last component is only ever paired as the second
            ' partner.
            For ComponentIndex = 0 To hydSysComp.Count - 2
                ' Only components whose IsFootPrint text reads "FALSE", compared in uppercase, can
                ' be the first of a pair, so this property must exist on every component.
                If hydSysComp.Item(ComponentIndex).InternalProperties("IsFootPrint").Value.ToUpper = "FALSE" Then
                    Dim EntFirstShape As BlockReference
                    ' The symbol's shape handle resolves to the block reference whose definition
                    ' is walked for nested port blocks; the same reference is later passed to
                    ' ISPilotOrDrainPort and isXPilotPair.
                    EntFirstShape = GetEntityFromHandle(acTrans, hydSysComp.Item(ComponentIndex).Symbol.ShapeID)
                    Dim BlkFirstRec As BlockTableRecord = acTrans.GetObject(EntFirstShape.BlockTableRecord, OpenMode.ForRead)
                    Dim BlkRecEnumeratorFirst As BlockTableRecordEnumerator = BlkFirstRec.GetEnumerator
                    While BlkRecEnumeratorFirst.MoveNext
                        Dim AcadObjFirst As DBObject
                        AcadObjFirst = acTrans.GetObject(BlkRecEnumeratorFirst.Current, OpenMode.ForRead)
                        ' Only nested block references carry port attributes; any other entity in
                        ' the definition is skipped.
                        If TypeOf AcadObjFirst Is BlockReference Then
                            Dim BlockRefFirst As BlockReference
                            BlockRefFirst = AcadObjFirst
                            Dim AttColFirst As New Collection
                            Dim AttCollectionFirst As AttributeCollection
                            AttCollectionFirst = BlockRefFirst.AttributeCollection   '9-5-07
                            For Each objlFirst As ObjectId In AttCollectionFirst
                                Dim acAttRefFirst As AttributeReference
                                acAttRefFirst = acTrans.GetObject(objlFirst, OpenMode.ForRead)
                                ' The tag is compared in uppercase so its case does not matter;
                                ' the attribute's text is taken as the port number.
                                If acAttRefFirst.Tag.ToUpper() = "PORT_NAME" Then
                                    PortNumber = CType(acAttRefFirst, DBText).TextString
                                    ' ISPilotOrDrainPort classifies the port on the first shape;
                                    ' its trimmed, uppercased result must equal the uppercased
                                    ' localized "Pilot" string for the search to start.
                                    If ISPilotOrDrainPort(PortNumber, EntFirstShape).ToUpper.Trim = _
                                                  resManager.GetString("Pilot").ToUpper Then
                                        Dim CavityNameOFPilots As String
                                        CavityNameOFPilots = hydSysComp.Item(ComponentIndex).ModelData("CavityName").Value
                                        ' Cleared for each pilot port, so a match found for an
                                        ' earlier port does not end the search for this one.
                                        IsPilotDrainPairFound = False
                                        For CompIndex = ComponentIndex + 1 To hydSysComp.Count - 1
                                            Dim CavNameOfEachComp As String
                                            CavNameOfEachComp = hydSysComp.Item(CompIndex).ModelData("CavityName").Value
                                            ' Candidates must carry exactly the same CavityName
                                            ' text as the first component; the string comparison
                                            ' here is case-sensitive.
                                            If CavNameOfEachComp = CavityNameOFPilots Then
                                                Dim EntSecondShape As BlockReference
                                                EntSecondShape = GetEntityFromHandle(acTrans, hydSysComp.Item(CompIndex).Symbol.ShapeID)
                                                Dim BlkSecondRec As BlockTableRecord = acTrans.GetObject(EntSecondShape.BlockTableRecord, OpenMode.ForRead)
                                                Dim BlkRecEnumerator As BlockTableRecordEnumerator = BlkSecondRec.GetEnumerator
                                                While BlkRecEnumerator.MoveNext
                                                    Dim AcadObjSecond As DBObject
                                                    AcadObjSecond = acTrans.GetObject(BlkRecEnumerator.Current, OpenMode.ForRead)
                                                    If TypeOf AcadObjSecond Is BlockReference Then
                                                        Dim BlockRefSecond As BlockReference
                                                        BlockRefSecond = AcadObjSecond
                                                        Dim ColAttrCollection As New Collection
                                                        Dim AttCollection As AttributeCollection
                                                        AttCollection = BlockRefSecond.AttributeCollection   '9-5-07
                                                        For Each objl As ObjectId In AttCollection
                                                            Dim acAttRef As AttributeReference
                                                            acAttRef = acTrans.GetObject(objl, OpenMode.ForRead)
                                                            If acAttRef.Tag.ToUpper() = "PORT_NAME" Then
                                                                ConnectingPort = CType(acAttRef, DBText).TextString
                                                                ' Ports must be numbered next to each other. For
                                                                ' example, pilot port 3 accepts connecting port 2 or
                                                                ' 4. Port names that are not numeric are skipped.
                                                                If IsNumeric(ConnectingPort) AndAlso IsNumeric(PortNumber) AndAlso Math.Abs(CInt(ConnectingPort) - CInt(PortNumber)) = 1 Then
                                                                    ' isXPilotPair applies the port-number and net-name
                                                                    ' cross check and opens its own transaction, nested
                                                                    ' inside the one still open here.
                                                                    IsPilotDrainPairFound = isXPilotPair(EntFirstShape, EntSecondShape, PortNumber, ConnectingPort)
                                                                    If IsPilotDrainPairFound Then
                                                                        ' Each property is created only if it is missing and
                                                                        ' then assigned, so running the scan again
                                                                        ' overwrites values instead of adding duplicates.
                                                                        If Not hydSysComp.Item(ComponentIndex).InternalProperties.PropertyExists("XPilotPairItemID") Then
                                                                            hydSysComp.Item(ComponentIndex).InternalProperties.AddProperty(New HyDrawSystem.PropertySpec("XPilotPairItemID", "XPilotPairItemID"))
                                                                        End If
                                                                        ' The two components store each other's ItemID, so
                                                                        ' the pairing can be followed from either side.
                                                                        hydSysComp.Item(ComponentIndex).InternalProperties("XPilotPairItemID").Value = hydSysComp.Item(CompIndex).Symbol.ItemID.Value
                                                                        If Not hydSysComp.Item(CompIndex).InternalProperties.PropertyExists("XPilotPairItemID") Then
                                                                            hydSysComp.Item(CompIndex).InternalProperties.AddProperty(New HyDrawSystem.PropertySpec("XPilotPairItemID", "XPilotPairItemID"))
                                                                        End If
                                                                        hydSysComp.Item(CompIndex).InternalProperties("XPilotPairItemID").Value = hydSysComp.Item(ComponentIndex).Symbol.ItemID.Value

                                                                        If Not hydSysComp.Item(ComponentIndex).InternalProperties.PropertyExists("PilotPortNumber") Then
                                                                            hydSysComp.Item(ComponentIndex).InternalProperties.AddProperty(New HyDrawSystem.PropertySpec("PilotPortNumber", "PilotPortNumber"))
                                                                        End If
                                                                        hydSysComp.Item(ComponentIndex).InternalProperties("PilotPortNumber").Value = PortNumber

                                                                        If Not hydSysComp.Item(CompIndex).InternalProperties.PropertyExists("PilotPortNumber") Then
                                                                            hydSysComp.Item(CompIndex).InternalProperties.AddProperty(New HyDrawSystem.PropertySpec("PilotPortNumber", "PilotPortNumber"))
                                                                        End If
                                                                        hydSysComp.Item(CompIndex).InternalProperties("PilotPortNumber").Value = PortNumber

                                                                        If Not hydSysComp.Item(ComponentIndex).InternalProperties.PropertyExists("ConnectingPortNumber") Then
                                                                            hydSysComp.Item(ComponentIndex).InternalProperties.AddProperty(New HyDrawSystem.PropertySpec("ConnectingPortNumber", "ConnectingPortNumber"))
                                                                        End If
                                                                        hydSysComp.Item(ComponentIndex).InternalProperties("ConnectingPortNumber").Value = ConnectingPort

                                                                        If Not hydSysComp.Item(CompIndex).InternalProperties.PropertyExists("ConnectingPortNumber") Then
                                                                            hydSysComp.Item(CompIndex).InternalProperties.AddProperty(New HyDrawSystem.PropertySpec("ConnectingPortNumber", "ConnectingPortNumber"))
                                                                        End If
                                                                        hydSysComp.Item(CompIndex).InternalProperties("ConnectingPortNumber").Value = ConnectingPort

                                                                        ' CenterDistance and AngleHoleDia are only created
                                                                        ' here and no value is assigned, so a new property
                                                                        ' keeps its default value.
                                                                        If Not hydSysComp.Item(ComponentIndex).InternalProperties.PropertyExists("CenterDistance") Then
                                                                            hydSysComp.Item(ComponentIndex).InternalProperties.AddProperty(New HyDrawSystem.PropertySpec("CenterDistance", "CenterDistance"))
                                                                        End If
                                                                        If Not hydSysComp.Item(CompIndex).InternalProperties.PropertyExists("CenterDistance") Then
                                                                            hydSysComp.Item(CompIndex).InternalProperties.AddProperty(New HyDrawSystem.PropertySpec("CenterDistance", "CenterDistance"))
                                                                        End If

                                                                        If Not hydSysComp.Item(ComponentIndex).InternalProperties.PropertyExists("AngleHoleDia") Then
                                                                            hydSysComp.Item(ComponentIndex).InternalProperties.AddProperty(New HyDrawSystem.PropertySpec("AngleHoleDia", "AngleHoleDia"))
                                                                        End If
                                                                        If Not hydSysComp.Item(CompIndex).InternalProperties.PropertyExists("AngleHoleDia") Then
                                                                            hydSysComp.Item(CompIndex).InternalProperties.AddProperty(New HyDrawSystem.PropertySpec("AngleHoleDia", "AngleHoleDia"))
                                                                        End If

                                                                        ' The Boolean datatype is set only when AlignCavity
                                                                        ' is newly created; an existing property keeps
                                                                        ' whatever datatype it already had.
                                                                        If Not hydSysComp.Item(ComponentIndex).InternalProperties.PropertyExists("AlignCavity") Then
                                                                            hydSysComp.Item(ComponentIndex).InternalProperties.AddProperty(New HyDrawSystem.PropertySpec("AlignCavity", "AlignCavity"))
                                                                            hydSysComp.Item(ComponentIndex).InternalProperties.Item("AlignCavity").Datatype = PropertySpec.EnumDataType.Boolean
                                                                        End If
                                                                        If Not hydSysComp.Item(CompIndex).InternalProperties.PropertyExists("AlignCavity") Then
                                                                            hydSysComp.Item(CompIndex).InternalProperties.AddProperty(New HyDrawSystem.PropertySpec("AlignCavity", "AlignCavity"))
                                                                            hydSysComp.Item(CompIndex).InternalProperties.Item("AlignCavity").Datatype = PropertySpec.EnumDataType.Boolean
                                                                        End If

                                                                        Exit For
                                                                    End If
                                                                End If
                                                            End If
                                                        Next
                                                    End If
                                                    If IsPilotDrainPairFound Then
                                                        Exit While
                                                    End If
                                                End While
                                                ' Once a partner is confirmed, no further components
                                                ' are tried for this pilot port.
                                                If IsPilotDrainPairFound = True Then
                                                    Exit For
                                                End If
                                            End If
                                        Next
                                        ' This ends the first block's attribute loop only. The
                                        ' While over the first symbol continues with its next
                                        ' nested block, so another pilot port there can pair again
                                        ' and overwrite these properties.
                                        If IsPilotDrainPairFound Then
                                            Exit For
                                        End If
                                    End If
                                End If
                            Next
                        End If

                    End While
                End If
            Next
            ' The transaction only read database objects; the pairing data lives in hydSysComp's
            ' property collections, not in the drawing.
            acTrans.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ' On an AutoCAD exception the scan stops silently, and properties already written to
            ' components before the failure stay in place.
            acTrans.Abort()
            Exit Sub
        Finally
            acTrans.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the pilot port is 3, the same port is also a pilot on the second
    ''' symbol, and the nets cross. Port 3 of the first symbol must share a net with port 2 of the
    ''' second, and port 3 of the second with port 2 of the first. For example, first port3=N1 and
    ''' port2=N2 against second port2=N1 and port3=N2 gives True.
    ''' </summary>
    Private Function isXPilotPair(ByVal FirstSymbol As BlockReference, ByVal SecondSymbol As BlockReference, ByVal PilotPort As String, ByVal ConnectingPort As String) As Boolean
        Dim isFound As Boolean
        isFound = False
        ' The port text is compared numerically with 3, so any other pilot port returns False
        ' without opening a transaction.
        If PilotPort <> 3 Then
            Return isFound
        End If
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Try
            ' The same port number must also be classified as a pilot on the second symbol, in
            ' addition to the cavity match the caller already checked.
            If (ISPilotOrDrainPort(PilotPort, SecondSymbol).ToUpper.Trim = _
                                                  resManager.GetString("Pilot").ToUpper) Then
                'Cavity Name is also same here. 
                'from first symbol I should get port3 net number, from SecondSymbol get port2 and check both of them matching
                Dim NetNameOfPort3 As String = GetPortNetNameFromShape(acTrans, FirstSymbol, 3)
                Dim NetNameOfPort2 As String = GetPortNetNameFromShape(acTrans, SecondSymbol, 2)
                Dim NetNameOfSecondPort3 As String = GetPortNetNameFromShape(acTrans, SecondSymbol, 3)
                ' VB's And does not short-circuit, so all four lookups always run. A port with no
                ' net data returns String.Empty, which never counts as a match.
                If NetNameOfPort3 <> String.Empty And NetNameOfPort3 = NetNameOfPort2 And NetNameOfSecondPort3 <> String.Empty And NetNameOfSecondPort3 = _
                                                                      GetPortNetNameFromShape(acTrans, FirstSymbol, 2) Then
                    ' isFound is set only after all four lookups succeed, so an AutoCAD exception
                    ' during a lookup makes the function return False.
                    isFound = True
                End If
            End If
            acTrans.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try
        Return isFound
    End Function

    ''' <summary>
    ''' Parses the XML returned by ReadNetInfoData, whose root's child elements each carry NetName
    ''' and PortName attributes. Returns the NetName of the first child whose PortName text equals
    ''' the requested port and whose net is not blank. Callers pass the integers 3 and 2, which
    ''' convert to "3" and "2", so the match is by exact text.
    ''' </summary>
    Private Function GetPortNetNameFromShape(ByVal acTrans As Transaction, ByVal oEntity As Entity, PortName As String) As String
        Dim strNetName As String = ReadNetInfoData(oEntity)
        If strNetName <> String.Empty Then
            Dim xdoc As New XmlDocument
            Try
                ' Text that is not well-formed XML is treated as "no net" and returns an empty
                ' string.
                xdoc.LoadXml(strNetName)
            Catch ex As System.Exception
                Return String.Empty
            End Try
            If xdoc.ChildNodes.Count > 0 Then
                For Each PortAttribute As XmlNode In xdoc.ChildNodes(0).ChildNodes
                    ' Every child element of the root is expected to carry both a NetName and a
                    ' PortName attribute.
                    Dim NetName As String = PortAttribute.Attributes.GetNamedItem("NetName").InnerText
                    ' Ports listed with a blank net are passed over, so they fall through to
                    ' String.Empty just like unlisted ports.
                    If (NetName.Trim() <> String.Empty) Then
                        Dim strPortNumber As String = PortAttribute.Attributes.GetNamedItem("PortName").InnerText
                        If PortName = strPortNumber Then
                            Return NetName
                        End If
                    End If
                Next
            End If
            xdoc = Nothing
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' Gets the net-info XML from the entity's xdata. For a polyline it takes the first string
    ''' value; for other entities it joins the buffer with GetStrFromBuffer and re-parses the
    ''' result. The function returns String.Empty when there is no xdata or the text does not parse.
    ''' </summary>
    Private Function ReadNetInfoData(ByVal oEntity As Entity) As String
        ' Only xdata registered under the HyDrawNetInfo application name is read; Nothing means
        ' the entity has none.
        Using oRb As ResultBuffer = oEntity.GetXDataForApplication("HyDrawNetInfo")

            If oRb Is Nothing Then
                Return String.Empty
            End If

            Dim strXdata As String = String.Empty
            If TypeOf (oEntity) Is Polyline Then
                For Each tpv As TypedValue In oRb
                    Try
                        ' 1000 is the DXF xdata group code for a string, and only the first such value
                        ' is used.
                        If tpv.TypeCode = 1000 Then
                            strXdata = CType(tpv.Value, String)
                            Exit For
                        End If
                    Catch ex As System.Exception
                    End Try
                Next
            Else
                Dim sBuffer As String = GetStrFromBuffer(oRb)
                Try
                    ' The joined text is parsed so that only well-formed XML is returned; ToString
                    ' gives it back re-serialized, and GetPortNetNameFromShape then loads it again.
                    Dim oxDoc As Linq.XDocument = Linq.XDocument.Parse(sBuffer)
                    strXdata = oxDoc.ToString
                Catch ex As System.Exception
                    Return String.Empty
                End Try

            End If
            Return strXdata
        End Using
    End Function

#End Region

    ''' <summary>
    ''' Process.Start hands the address to the shell, which opens it in the default browser.
    ''' </summary>
    Private Sub LinkLabel1_LinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        System.Diagnostics.Process.Start("http://www.design-portal.example/DesignParameters.aspx")
    End Sub

#Region "MediaControls Button Click"
    ''' <summary>
    ''' Lets the user pick the library folder, starting from the current path. The folder is
    ''' accepted only if all four .mdb files are present; then the path goes into the text box and
    ''' CUtility.MDToolLibraryPath, and MDToolsMode is set.
    ''' </summary>
    Private Sub BtnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnBrowse.Click
        FolderBrowserDialog1.Description = resManager.GetString("SelectMdtoolsLibraryPath")
        If TxtMDToolsPath.Text <> String.Empty Then
            FolderBrowserDialog1.SelectedPath = TxtMDToolsPath.Text
        End If
        ' The new-folder button is hidden because the chosen folder must already contain the
        ' library files.
        FolderBrowserDialog1.ShowNewFolderButton = False
        ' Cancel leaves the path, the text box and MDToolsMode unchanged; any other result goes on
        ' to the file check.
        If FolderBrowserDialog1.ShowDialog(Me) = Windows.Forms.DialogResult.Cancel Then
            Exit Sub
        End If
        Dim SelectedPath As String = FolderBrowserDialog1.SelectedPath
        ' Missing file names collect here, separated by line feeds, and fileCount decides between
        ' the singular and the plural message.
        Dim fileNames As String = String.Empty
        Dim fileCount As Integer = 0
        If Not System.IO.File.Exists(SelectedPath & "\InchVESTMDToolsLibrary.mdb") Then
            ' The first check assigns rather than appends, so the list starts with a bare name
            ' only when this file is missing; otherwise it starts with a line feed.
            fileNames = "InchVESTMDToolsLibrary.mdb"
            fileCount = 1
        End If
        If Not System.IO.File.Exists(SelectedPath & "\MMVESTMDToolsLibrary.mdb") Then
            fileNames &= vbLf & "MMVESTMDToolsLibrary.mdb"
            fileCount += 1
        End If
        If Not System.IO.File.Exists(SelectedPath & "\ToolingAndManufacturing.mdb") Then
            fileNames &= vbLf & "ToolingAndManufacturing.mdb"
            fileCount += 1
        End If
        If Not System.IO.File.Exists(SelectedPath & "\VESTMDToolsMaterialLibrary.mdb") Then
            fileNames &= vbLf & "VESTMDToolsMaterialLibrary.mdb"
            fileCount += 1
        End If

        ' Zero missing files is the only case that changes state; both message branches leave the
        ' previous path and mode as they were.
        If fileCount = 0 Then
            TxtMDToolsPath.Text = FolderBrowserDialog1.SelectedPath
            Dim CUtil As HyDrawCAD2024_Utility.CUtility = New HyDrawCAD2024_Utility.CUtility
            MDToolsMode = True
            CUtil.MDToolLibraryPath = TxtMDToolsPath.Text
            CUtil = Nothing
        ElseIf fileCount = 1 Then
            MsgBox(fileNames & " " & resManager.GetString("FileDoesnotExistInTheSelectedPath"), MsgBoxStyle.OkOnly, msgboxCaption)
        Else
            MsgBox(resManager.GetString("FollowingFilesDoesnotExistInTheSelectedPath") & vbLf & fileNames, _
                       MsgBoxStyle.OkOnly, msgboxCaption)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' When the panel loses focus, lineweight display is switched off if it was on. Any failure
    ''' while reading or setting the system variable is swallowed, so leaving the panel never raises
    ''' an error.
    ''' </summary>
    Private Sub ExportToMDTools_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave
        Try
            If Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("LWDISPLAY") = 1 Then
                Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("LWDISPLAY", 0)
            End If
        Catch
        End Try
    End Sub
End Class
