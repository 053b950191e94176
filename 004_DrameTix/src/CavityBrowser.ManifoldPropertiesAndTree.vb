Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Windows.Forms
Imports System.Xml
Imports Microsoft.VisualBasic.Interaction
Imports IxmeMex
Imports VelviNex
Imports Acad = Autodesk.AutoCAD.ApplicationServices.Application
Imports AcadDB = Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.Runtime
Imports System.ComponentModel
Imports VestLocalization
Imports HyDrawCAD_NetList
Partial Public Class CavityBrowser
    Inherits System.Windows.Forms.UserControl

#Region " Constants"

#End Region

#Region " Declarations"

#End Region

#Region " Methods Used Internally"

    ''' <summary>
    ''' Rebuilds the stored text by joining only the binary chunks in order. The regapp name entry
    ''' that GetBufferFromString puts first is therefore skipped. An empty string comes back when
    ''' there is no buffer.
    ''' </summary>
    Private Function GetStrFromBuffer(ByVal myResBuffer As ResultBuffer) As String
        If myResBuffer Is Nothing Then Return String.Empty
        Dim strData As String = String.Empty

        For Each tv As TypedValue In myResBuffer
            ' Chunks are decoded one at a time and appended, so the chunk order in the buffer must
            ' match the order they were written in.
            If tv.TypeCode = CInt(AcadDB.DxfCode.ExtendedDataBinaryChunk) Then
                strData += ByteArrayToStr(CType(tv.Value, Byte()))
            End If
        Next

        Try
            ' ASCII decoding turns each non-ASCII byte into "?". A leading "???" is therefore
            ' removed so the text can be parsed as XML, unless the text already opens with an XML
            ' declaration.
            If Not strData.StartsWith("<?") Then
                If strData.StartsWith("???") Then strData = strData.Remove(0, 3)
            End If

        Catch ex As System.Exception
            'do nothing
        End Try

        Return strData
    End Function

    ''' <summary>
    ''' Uses ASCII to match GetBufferFromString. Any byte above 127 comes back as "?", so only ASCII
    ''' text survives a save and read unchanged.
    ''' </summary>
    Private Function ByteArrayToStr(ByVal dBytes() As Byte) As String

        Dim oEncoding As New ASCIIEncoding()

        ByteArrayToStr = oEncoding.GetString(dBytes)

    End Function

    ''' <summary>
    ''' Writes the given text into the drawing. The buffer is built before the document lock is
    ''' taken, and the lock is needed because a panel edits the database from outside a command. The
    ''' record goes under the named objects dictionary's extension dictionary, so it belongs to the
    ''' drawing and not to any entity.
    ''' </summary>
    Private Sub SaveManifoldProperies(ByVal UserData As String)
        Dim oResBuf As ResultBuffer = GetBufferFromString(UserData, QMUserDataAppName)
        Dim oDocLock As DocumentLock = acDoc.LockDocument()
        Dim MfldID As ObjectId
        MfldID = acDoc.Database.NamedObjectsDictionaryId
        AddToExtDictionary(MfldID, QMUserDataAppName, oResBuf)
        oDocLock.Dispose()
    End Sub

    ''' <summary>
    ''' Splits the text into ASCII binary chunks of at most 127 bytes after a leading regapp name
    ''' entry. Example: 300 bytes gives a loop bound of CInt(299/127) = 2, so three passes: two full
    ''' chunks at offsets 0 and 127, then a final chunk of 46 bytes from offset 254.
    ''' </summary>
    Private Function GetBufferFromString(ByVal xmlStr As String, ByVal AppName As String) As ResultBuffer

        Dim xdata_buf As New ResultBuffer()
        xdata_buf.Add(New TypedValue(CInt(AcadDB.DxfCode.ExtendedDataRegAppName), AppName))
        Dim enc As ASCIIEncoding = New ASCIIEncoding
        Dim b(126) As Byte
        Dim byData() As Byte
        Dim iStartIndex As Integer = 0

        byData = enc.GetBytes(xmlStr)
        ' The loop bound is rounded, so it can run one pass more than there is data. For 254 bytes
        ' the bound is 2, and the third pass finds iStartIndex = 254 and adds nothing. For an
        ' empty string one pass runs and only the regapp entry is returned.
        For i As Integer = 0 To CInt((byData.Length - 1) / 127)
            ' Full chunks are taken while more than 127 bytes remain. The remainder, which can be
            ' up to 127 bytes, goes into a buffer sized exactly to it.
            If iStartIndex < byData.Length - 127 Then
                Array.Copy(byData, iStartIndex, b, 0, 127)
                xdata_buf.Add(New TypedValue(CInt(AcadDB.DxfCode.ExtendedDataBinaryChunk), b))
                iStartIndex += 127
            Else
                If iStartIndex < byData.Length Then
                    Dim iBalLen As Integer = byData.Length - iStartIndex
                    ReDim b(iBalLen - 1)
                    Array.Copy(byData, iStartIndex, b, 0, iBalLen)
                    xdata_buf.Add(New TypedValue(CInt(AcadDB.DxfCode.ExtendedDataBinaryChunk), b))
                    iStartIndex += 127
                End If
            End If

        Next
        Return xdata_buf

    End Function

    ''' <summary>
    ''' Creates or overwrites one xrecord named AppXDataName in the extension dictionary of
    ''' EntityID, all in one transaction. Any exception aborts the whole transaction silently, so
    ''' the caller gets no sign that nothing was stored.
    ''' </summary>
    Private Sub AddToExtDictionary(ByVal EntityID As ObjectId, _
                             ByVal AppXDataName As String, _
                             ByVal DataToStore As ResultBuffer)

        'Start a transaction
        Using tr As Transaction = EntityID.Database.TransactionManager.StartTransaction()
            Try

                'Ensure that the regapp "AppName" is present in the regapp table
                'and if it is not there then add it
                RegisterXDataApp(acDoc, tr, AppXDataName)

                'Get the entity
                Dim ent As DBObject = tr.GetObject(EntityID, OpenMode.ForRead)

                'If no extension dictionary exists the create one
                If ent.ExtensionDictionary.IsNull Then
                    ' The object was opened for read, so it must be upgraded before an extension
                    ' dictionary can be created, and it is then downgraded to match the read-only
                    ' use that follows.
                    ent.UpgradeOpen()
                    ent.CreateExtensionDictionary()
                    ent.DowngradeOpen()
                End If

                'Get the extension dictionary
                Dim extDict As DBDictionary = tr.GetObject(ent.ExtensionDictionary, OpenMode.ForRead)

                Dim qtSaveRecord As Xrecord

                ' Any exception here is treated as a missing entry, not only the one from GetAt,
                ' so an existing record that fails to open is replaced by a new one under the same
                ' key.
                Try
                    'This will throw an exception if the dictionary entry is not there
                    Dim xRecID As ObjectId = extDict.GetAt(AppXDataName)

                    'Open the xrecord 
                    qtSaveRecord = tr.GetObject(xRecID, OpenMode.ForRead)
                    qtSaveRecord.UpgradeOpen()

                    'Store the data in this xrecord 
                    qtSaveRecord.Data = DataToStore

                    'Close the Xrecord
                    qtSaveRecord.DowngradeOpen()

                Catch

                    'The dictionary entry is not there so add a new xrecord
                    qtSaveRecord = New Xrecord()

                    'Store the data in this xrecord 
                    qtSaveRecord.Data = DataToStore

                    'Add the dictionary entry
                    extDict.UpgradeOpen()
                    ' SetAt must come before AddNewlyCreatedDBObject so the new xrecord is owned
                    ' by the dictionary when the transaction takes it.
                    extDict.SetAt(AppXDataName, qtSaveRecord)
                    extDict.DowngradeOpen()

                    'Add the entry to transaction 
                    tr.AddNewlyCreatedDBObject(qtSaveRecord, True)
                End Try

                'Commit the transaction
                tr.Commit()

            Catch ex As System.Exception
                'Abort the transaction
                tr.Abort()
            End Try
        End Using
    End Sub


    ''' <summary>
    ''' Adds the regapp name once. The table is opened through ObjectId.GetObject, which uses the
    ''' top transaction, so this must be called while a transaction such as the one in
    ''' AddToExtDictionary is open.
    ''' </summary>
    Private Sub RegisterXDataApp(ByVal acDocument As Document, ByVal oTrans As Transaction, ByVal AppName As String)
        Dim RegAppTable As RegAppTable = acDocument.Database.RegAppTableId.GetObject(OpenMode.ForWrite)

        If (Not RegAppTable.Has(AppName)) Then
            Dim RegAppTableRcd As New RegAppTableRecord

            RegAppTableRcd.Name = AppName
            RegAppTable.Add(RegAppTableRcd)
            oTrans.AddNewlyCreatedDBObject(RegAppTableRcd, True)
        End If
    End Sub

#End Region

#Region " Methods Which Can Be Private"

    ''' <summary>
    ''' Reads the stored properties XML from ReadManifoldProperties and copies it into objManifoldHI
    ''' and the form's controls. When there is no stored text, only the pressure fallback at the end
    ''' runs. The root needs the six listed attributes, and its Mounting_Hole and Face_Properties
    ''' children must exist; ManifoldPressure is the only attribute read inside its own Try.
    ''' </summary>
    Public Function PopulateManifoldProperties() As Boolean
        Dim XMLString As String = ReadManifoldProperties()
        Dim XmlManifoldProperties As XmlDocument
        If XMLString.Trim <> String.Empty Then
            XmlManifoldProperties = New XmlDocument
            XmlManifoldProperties.LoadXml(XMLString)
            If XmlManifoldProperties.ChildNodes.Count > 0 Then

                ' The document element is taken as the root element.
                Dim rootNode As XmlNode = XmlManifoldProperties.DocumentElement
                ' Check if Attributes exist for the Node
                If rootNode.Attributes.Count > 0 Then
                    objManifoldHI.BlockMaterial = rootNode.Attributes.GetNamedItem("Manifold_Material").InnerText
                    objManifoldHI.MountingFace = rootNode.Attributes.GetNamedItem("Mounting_Face").InnerText
                    objManifoldHI.SlendernessRatio = rootNode.Attributes.GetNamedItem("Slenderness_Ratio").InnerText
                    objManifoldHI.XDrillLibraryName = rootNode.Attributes.GetNamedItem("XDrill_Standard_To_Use").InnerText
                    objManifoldHI.MaterialXSectionListName = rootNode.Attributes.GetNamedItem("Blank_Sizes_To_Use").InnerText
                    objManifoldHI.DrillDiaListName = rootNode.Attributes.GetNamedItem("Drill_Sizes_To_Use").InnerText

                    Try
                        TxtManifoldPressure.Text = rootNode.Attributes.GetNamedItem("ManifoldPressure").InnerText
                    Catch ex As System.Exception
                        'do nothing
                    End Try

                End If

                Dim MountingHoleProperties As XmlNode = rootNode.SelectSingleNode("Mounting_Hole")
                Dim strIsThrough As String = ""

                If MountingHoleProperties.Attributes.Count > 0 Then

                    Try
                        ' The value maps to a radio button: "0" none, "1" through, "2" threaded.
                        ' Threaded and none both set IsThrough to False, so only the radio buttons
                        ' tell them apart. Any other value leaves the buttons unchanged.
                        strIsThrough = MountingHoleProperties.Attributes.GetNamedItem("is_Through").InnerText


                        If strIsThrough = "0" Then
                            NoneRdioBtn.Checked = True
                            MountingHole.IsThrough = False

                        ElseIf strIsThrough = "1" Then
                            MountingHole.IsThrough = True
                            thruRdBtn.Checked = True

                        ElseIf strIsThrough = "2" Then
                            ThrdedRdBtn.Checked = True
                            MountingHole.IsThrough = False

                        End If

                        MountingHole.NoOfHoles = CShort(MountingHoleProperties.Attributes.GetNamedItem("No_Of_Holes").InnerText)

                    Catch ex As System.Exception
                        ' A missing attribute or a hole count that will not convert to Short lands
                        ' here and resets to no holes.
                        NoneRdioBtn.Checked = True
                        MountingHole.IsThrough = False
                        MountingHole.NoOfHoles = 0
                    End Try

                    ' Builds the default cavity when there are holes and puts MountingHole into
                    ' the manifold. The stored CavityName then replaces the default "BH" name on
                    ' that same cavity object.
                    addcavityToMountingHole()

                    If MountingHoleProperties.Attributes.GetNamedItem("CavityName") IsNot Nothing Then
                        If MountingHole.NoOfHoles > 0 And MountingHole.CCavity IsNot Nothing Then
                            MountingHole.CCavity.CavityName = MountingHoleProperties.Attributes.GetNamedItem("CavityName").InnerText
                        End If
                    End If

                    ' Both branches end with the manifold holding exactly this one mounting hole.
                    ' Existing holes are cleared first so repeated loads do not pile up.
                    If objManifoldHI.NoOfMountingHoles >= 1 Then
                        objManifoldHI.RemoveAllMountingHoles()
                        objManifoldHI.AddMountingHoles(MountingHole)
                    Else
                        objManifoldHI.AddMountingHoles(MountingHole)
                    End If
                End If
                Dim FacePropertiesNode As XmlNode = rootNode.SelectSingleNode("Face_Properties")
                If FacePropertiesNode.ChildNodes.Count > 0 Then
                    Dim FacePropertyNodes As XmlNodeList = FacePropertiesNode.ChildNodes
                    Dim FacePropertyNode As XmlNode

                    For Each FacePropertyNode In FacePropertyNodes
                        If FacePropertyNode.Attributes.Count > 0 Then
                            Dim _strFaceIndex As String = FacePropertyNode.Attributes.GetNamedItem("Face_Index").InnerText
                            ' The text is converted with VB's implicit Boolean conversion, so
                            ' "True", "False" or numeric text is accepted. Each face index must
                            ' convert to Short.
                            Dim _isFreeOfPorts As Boolean = FacePropertyNode.Attributes.GetNamedItem("Is_Free_Of_Ports").InnerText
                            Try
                                ' A failure is reported for this face only, and the loop goes on
                                ' with the remaining faces and with the valves flag.
                                objManifoldHI.SetIsFaceFreeOfPorts(CShort(_strFaceIndex), _isFreeOfPorts)
                            Catch ex As System.Exception
                                MsgBox(ex.Message, , PublicFunctions.msgboxCaption)
                            End Try

                            Dim _isFreeOfValves As Boolean = FacePropertyNode.Attributes.GetNamedItem("Is_Free_Of_Valves").InnerText
                            Try
                                objManifoldHI.SetIsFaceFreeOfValves(CShort(_strFaceIndex), _isFreeOfValves)
                            Catch ex As System.Exception
                                MsgBox(ex.Message, , PublicFunctions.msgboxCaption)
                            End Try
                        End If
                    Next
                End If
            End If
        End If
        ' Finds the highest pressure across all nets, skipping blank values. Each string is
        ' compared and stored through implicit Double conversion. Example: nets "150", "" and
        ' "210" give 210.
        Dim NetPressure As Double = 0.0
        For Each _net As HyDrawCAD_NetList.NetList In NetLists
            If _net.NetPressure IsNot Nothing Then
                If _net.NetPressure.Trim <> "" Then
                    If NetPressure < _net.NetPressure Then
                        NetPressure = _net.NetPressure
                    End If
                End If

            End If

        Next

        ' The net pressure is used only when no pressure was loaded or it is "0", so a stored
        ' manifold pressure always wins.
        If TxtManifoldPressure.Text = "" Or TxtManifoldPressure.Text = "0" Then
            TxtManifoldPressure.Text = NetPressure
        End If

    End Function

    ''' <summary>
    ''' Copies every collected emboss text into the manifold in collection order, using 1-based
    ''' indexes to match the VB Collection.
    ''' </summary>
    Private Sub AddStampingText()
        Dim Index As Integer
        Dim ocnt As Integer
        ocnt = EmbossTextCollHI.Count
        For Index = 1 To ocnt
            objManifoldHI.AddEmbossText(CType(EmbossTextCollHI(Index), EmbossText))
        Next Index
    End Sub

    ''' <summary>
    ''' Compares case-insensitively against the manifold's emboss texts, using 1-based indexes.
    ''' Example: "p1" matches a stored "P1".
    ''' </summary>
    Private Function IsStampingTextExist(ByVal oText As String) As Boolean
        Dim i As Integer
        For i = 1 To objManifoldHI.NumberOfEmbossText
            If objManifoldHI.GetEmbossText(CShort(i)).Text.ToUpperInvariant = oText.ToUpperInvariant Then
                Return True
            End If
        Next i
        Return False
    End Function

    ''' <summary>
    ''' Gives the mounting hole a default "BH" cavity only when there is at least one hole, then
    ''' replaces the manifold's mounting holes with MountingHole. With zero holes the hole is still
    ''' added, just without a new cavity.
    ''' </summary>
    Private Sub addcavityToMountingHole()
        If MountingHole.NoOfHoles > 0 Then
            Dim Cavity As New PrideLia.Cavity
            Dim oGuid As System.Guid = System.Guid.NewGuid()


            Cavity.CavityID = oGuid.ToString
            Cavity.CavityName = "BH"
            Cavity.Circle0Dia = 1
            Cavity.Circle0Depth = 1
            Cavity.Circle0Angle = 59
            Cavity.CavityType = "BH"
            MountingHole.CCavity = Cavity
            Cavity = Nothing
        End If
        If objManifoldHI.NoOfMountingHoles >= 1 Then
            objManifoldHI.RemoveAllMountingHoles()
            objManifoldHI.AddMountingHoles(MountingHole)
        Else
            objManifoldHI.AddMountingHoles(MountingHole)
        End If

    End Sub

    ''' <summary>
    ''' Fills the material combo box from the material library when it is available. Any error while
    ''' reading is ignored, and the connection is closed in Finally either way. If nothing was
    ''' added, four fixed entries are used instead.
    ''' </summary>
    Private Sub PopulateMaterial()
        BlankSizeComb.Items.Clear()

        If IsMDToolsLibAvail Then
            Dim oLib1 As MaterialLibrary = Nothing
            Try
                Dim materialsarray1(0 To 0) As String
                oLib1 = New MaterialLibrary(MDToolsLibraryPath, objManifoldHI.LengthUnit)
                ' GetMaterialList fills materialsarray1, and every element it ends up with becomes
                ' a combo item.
                oLib1.GetMaterialList(materialsarray1)
                Dim iIndex As Integer
                For iIndex = 0 To materialsarray1.Length - 1
                    BlankSizeComb.Items.Add(materialsarray1(iIndex))
                Next

            Catch ex As System.Exception

            Finally
                If oLib1 IsNot Nothing Then
                    oLib1.CloseConn()
                    oLib1 = Nothing
                End If

            End Try

        End If

        If BlankSizeComb.Items.Count = 0 Then
            BlankSizeComb.Items.Add("{None}")
            BlankSizeComb.Items.Add("Aluminum")
            BlankSizeComb.Items.Add("Ductile iron")
            BlankSizeComb.Items.Add("Steel")
            BlankSizeComb.Text = "{None}"
        End If
        ' The first item is selected in both cases. With the fixed entries this is "{None}", the
        ' same as the line above.
        BlankSizeComb.Text = BlankSizeComb.Items.Item(0)
    End Sub

    ''' <summary>
    ''' Runs after the user picks a file. It clears the manifold, rebuilds the tree's parent nodes,
    ''' and loads the file into a new Manifold. Only after a successful read are the groups shown
    ''' and the browser, form and inserted-cavity state populated, in that order.
    ''' </summary>
    Private Sub btnBrowseHI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowseHI.Click

        If strLibraryPath = "" Or strDesignUnit = "" Then
        End If
        If FileBrowser.ShowDialog(Me) <> DialogResult.OK Then
        Else
            Try
                ' Cleared first so that a failure before the new Manifold is created leaves no
                ' manifold from the previous file.
                objManifoldHI = Nothing

                btnBrowseHI.Enabled = False
                Me.UseWaitCursor = True
                Me.Focus()
                Cursor.Current = Cursors.WaitCursor
                btnBrowseHI.Enabled = False
                txtSchematicNameHI.Text = FileBrowser.FileName

                PopulateParentNodesHI()

                lblCavityBrowserHI.Text = "Cavity Browser"
                ' Sizes the menu panel to the label plus room for two picture widths.
                panelMenuControl2.Width = lblCavityBrowserHI.Width + Picture2.Width * 2

                objManifoldHI = New Manifold

                ' A False result from ReadFromXML leaves an empty new Manifold in objManifoldHI
                ' and the groups in their previous visibility.
                If objManifoldHI.ReadFromXML(FileBrowser.FileName) Then
                    ShowHideHyDrawSTabControls(True)
                    showCavityInfoControlHI()
                    PopulateCavityBrowserAndFormHI()
                    UpdateBrowserforInsertedCavityHI()
                Else
                    MsgBox("Invalid File.", MsgBoxStyle.Critical, "HyDraw")
                End If
            Catch ex As System.Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical, "HyDraw")
            Finally

                ' PopulateCavityBrowserAndFormHI disables the control while it works, so the
                ' control and button are re-enabled here on every path, including after an
                ' exception.
                Me.Enabled = True
                btnBrowseHI.Enabled = True
                Me.UseWaitCursor = False
                Cursor.Current = Cursors.Default
            End Try

        End If
    End Sub

    Private Sub UserControl_Terminate()


    End Sub

    ''' <summary>
    ''' Returns one byte of a 24-bit value, with Num 1, 2 or 3 picking the lowest, middle or highest
    ''' byte. Example: RGBVal = 1193046 and Num = 2 gives 1193046 \ 256 = 4660, and 4660 And 255 =
    ''' 52. A value outside 0 to 16777215 is retried with only its low 24 bits; a Num outside 1 to 3
    ''' picks no byte and gives 0.
    ''' </summary>
    Private Function GetRGB(ByRef RGBVal As Integer, ByRef Num As Short) As Integer
        'Either color is passed or brightness component is passed
        If Num > 0 And Num < 4 And RGBVal > -1 And RGBVal < 16777216 Then
            'Shift by 256 to arrive at the RBG R-256*B-256*256*G
            Return CInt((RGBVal \ Math.Pow(256, Num - 1)) And 255)
        ElseIf Num > 0 And Num < 4 Then
            Return GetRGB(((RGBVal Mod 16777216) + 16777216) Mod 16777216, Num)
        End If 'End of Range If/Else
        Return 0
    End Function

    ''' <summary>
    ''' Shows or hides all manifold groups and panels together, so they never show partly.
    ''' </summary>
    Private Sub ShowHideHyDrawSTabControls(ByVal Value As Boolean)

        cGroupManifoldHI.Visible = Value
        cGroupCompPortHI.Visible = Value
        Panel5.Visible = Value
        Panel6.Visible = Value
        Panel4.Visible = Value
        cGroupMHHI.Visible = Value
    End Sub

    ''' <summary>
    ''' Finds the Components and External Ports root nodes by key and creates only those that are
    ''' missing, so repeated calls never duplicate them. The found nodes are kept in
    ''' ComponentsNodeHI and ExternalPortsNodeHI for the populate code.
    ''' </summary>
    Private Sub PopulateParentNodesHI()
        If Me.ManifoldBrowserHI.Nodes.Item("nodeComponents") Is Nothing Then
            ComponentsNodeHI = Me.ManifoldBrowserHI.Nodes.Add("nodeComponents", resManager.GetString("Components") + "           ", "Tree", "Tree")
            Me.ComponentsNodeHI.NodeFont = lblBold.Font
            Me.ComponentsNodeHI.EnsureVisible()
        Else
            ComponentsNodeHI = Me.ManifoldBrowserHI.Nodes.Item("nodeComponents")
        End If

        If Me.ManifoldBrowserHI.Nodes.Item("nodeExternalPorts") Is Nothing Then
            ExternalPortsNodeHI = Me.ManifoldBrowserHI.Nodes.Add("nodeExternalPorts", resManager.GetString("Ports") + "           ", "Tree", "Tree")
            Me.ExternalPortsNodeHI.NodeFont = lblBold.Font
            Me.ExternalPortsNodeHI.EnsureVisible()
        Else
            ExternalPortsNodeHI = Me.ManifoldBrowserHI.Nodes.Item("nodeExternalPorts")

        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the whole tree from objManifoldHI. A footprint becomes a parent node with its
    ''' cavities as children, while other cavities become single nodes under Ports or Components. It
    ''' then rebuilds the emboss text collection and recomputes face preferences. When
    ''' UpdateBrowserOnly is False, it also sets up the mounting-hole controls.
    ''' </summary>
    Private Sub PopulateCavityBrowserAndFormHI(Optional ByVal UpdateBrowserOnly As Boolean = False)
        Try
            If objManifoldHI Is Nothing Then Exit Sub

            Me.Enabled = False
            ' Only a unit of "INCH", in any case, is shown as the manifold's own unit text; every
            ' other unit is shown as "MM".
            If objManifoldHI.LengthUnit.ToUpperInvariant = "INCH" Then

                txtUnitHI.Text = objManifoldHI.LengthUnit

            Else
                txtUnitHI.Text = "MM"

            End If
            lblManifoldUnitHI.Enabled = IIf(txtUnitHI.Text.Trim = String.Empty, False, True)
            ' Paired with EndUpdate in Finally, so the tree redraws once at the end, even after an
            ' error.
            Me.ManifoldBrowserHI.BeginUpdate()
            ' Clearing removes the parent nodes too, so PopulateParentNodesHI creates them again.
            ManifoldBrowserHI.Nodes.Clear()
            ManifoldBrowserHI.ShowRootLines = False
            PopulateParentNodesHI()

            Dim node2 As TreeNode


            'Populate Nodes
            Dim NewNode As TreeNode
            ComponentsNodeHI.Nodes.Clear()
            ExternalPortsNodeHI.Nodes.Clear()
            Dim i As Integer, ocnt As Integer
            Dim oCavity As Cavity

            Dim Radius As Double

            Dim NoofPorts As Int16
            ocnt = objManifoldHI.NumberOfCavities

            For i = 1 To ocnt
                ' Counts "DH" cavities for this component. A footprint also matches its own
                ' FootPrintID in the loop below, so it is listed as its own child, but its type is
                ' counted only here.
                NoofPorts = 0

                oCavity = objManifoldHI.GetCavity(CShort(i))

                If oCavity.CavityType = "DH" Then
                    NoofPorts += 1
                End If

                ' Only the cavity whose ID equals its FootPrintID gets a top-level node. The
                ' footprint's other cavities appear only as its children.
                If oCavity.IsFootPrint Then
                    If oCavity.CavityID = oCavity.FootPrintID Then
                        NewNode = ComponentsNodeHI.Nodes.Add(oCavity.ComponentID)

                        With NewNode
                            .Text = oCavity.ComponentID
                            .Name = oCavity.CavityID 'CavityID unique no., newNode.key function fails is key starts with a no.
                            .EnsureVisible()
                            .ImageKey = "Footprint"
                            .SelectedImageKey = "Footprint"
                            ' Tag holds the 1-based cavity index, so a node can be mapped back
                            ' through GetCavity.
                            .Tag = i
                        End With
                        Dim portname As String = ""

                        For k As Integer = 1 To objManifoldHI.NumberOfCavities
                            Dim objCavity As Cavity = objManifoldHI.GetCavity(CShort(k))
                            If objCavity.FootPrintID = oCavity.CavityID Then
                                ' Check valve cavities are labelled by application name, and all
                                ' others by the first port's display name.
                                If objCavity.CavityType = "CV" Then
                                    portname = objCavity.PortApplicationName
                                Else
                                    portname = objCavity.Port1DisplayName
                                End If


                                node2 = NewNode.Nodes.Add(portname)

                                If objCavity.CavityType = "DH" And k <> i Then NoofPorts += 1

                                With node2
                                    .Text = portname
                                    .Name = objCavity.CavityID 'CavityID unique no., newNode.key function fails is key starts with a no.
                                    .ImageKey = "Cavity"
                                    .SelectedImageKey = "Cavity"
                                    .ForeColor = NewNode.ForeColor
                                    .Collapse()
                                    .Tag = k
                                    .EnsureVisible()
                                End With
                            End If
                        Next
                        If oCavity.CavityType <> "CV" Then
                            ' A non-"CV" footprint whose count is exactly 1 is treated as an
                            ' external port. Example: a footprint of another type with one "DH"
                            ' child counts 1 and is moved from Components to Ports.
                            If NoofPorts = 1 Then
                                ComponentsNodeHI.Nodes.Remove(NewNode)
                                ExternalPortsNodeHI.Nodes.Add(NewNode)
                            End If
                        End If

                        NewNode.Collapse()
                    End If
                Else

                    ' Compared case-insensitively, so "port", "Port" and "DH" all go to the Ports
                    ' group.
                    If oCavity.CavityType.ToLowerInvariant = "Port".ToLowerInvariant Or oCavity.CavityType.ToLowerInvariant = "DH".ToLowerInvariant Then
                        NewNode = ExternalPortsNodeHI.Nodes.Add(oCavity.ComponentID)
                    Else
                        NewNode = ComponentsNodeHI.Nodes.Add(oCavity.ComponentID)
                    End If

                    With NewNode
                        .Text = oCavity.ComponentID
                        .Name = oCavity.CavityID 'CavityID unique no., newNode.key function fails is key starts with a no.
                        .EnsureVisible()

                        .ImageKey = "Cavity"
                        .SelectedImageKey = "Cavity"
                        .EnsureVisible()
                        .Tag = i
                    End With

                End If

            Next i
            ' Set group headers
            ClearCavityInfoGroupHI()


            cGroupCompPortHI.Enabled = True
            ' The collection is rebuilt from scratch each time, so texts from an earlier file
            ' never carry over.
            If EmbossTextCollHI IsNot Nothing Then
                EmbossTextCollHI.Clear()
                EmbossTextCollHI = Nothing
            End If
            EmbossTextCollHI = New Collection

            ' Default stamping text height depends on the unit: 5 for MM and 0.2 for INCH.
            Radius = 5

            If txtUnitHI.Text.ToUpperInvariant = "INCH" Then Radius = 0.2

            ' With no emboss text in the manifold, one text is generated per cavity. Otherwise the
            ' manifold's own texts are loaded, and nothing is generated.
            If objManifoldHI.NumberOfEmbossText = 0 Then
                For i = 1 To objManifoldHI.NumberOfCavities
                    Dim _cavity As PrideLia.Cavity = objManifoldHI.GetCavity(CShort(i))
                    If _cavity IsNot Nothing Then
                        If Not EmbossTextCollHI.Contains(_cavity.ComponentID) Then
                            Dim oEmbossText As EmbossText = New PrideLia.EmbossText()
                            oEmbossText.Text = GetStampingText(_cavity)
                            oEmbossText.AttachedCavityID = _cavity.CavityID
                            oEmbossText.Font = "Arial"
                            oEmbossText.Rotation = 0
                            oEmbossText.TextHeight = Radius
                            ' Footprint cavities attach their text to the footprint ID. All
                            ' cavities of one footprint then share a key, so only the first one
                            ' keeps a text.
                            If _cavity.IsFootPrint Then
                                oEmbossText.AttachedCavityID = _cavity.FootPrintID
                            End If
                            Try
                                ' Adding a key that already exists throws and is swallowed, so the
                                ' first text for each lowercase attached cavity ID wins.
                                EmbossTextCollHI.Add(oEmbossText, oEmbossText.AttachedCavityID.ToLowerInvariant)
                            Catch ex As System.Exception

                            End Try
                        End If
                    End If


                Next

            Else
                ' Existing texts are only gathered into the collection here. AddStampingText is
                ' what puts collection contents into the manifold.
                For i = 1 To objManifoldHI.NumberOfEmbossText
                    Dim oEmbossText As EmbossText = objManifoldHI.GetEmbossText(CShort(i))
                    Try
                        EmbossTextCollHI.Add(oEmbossText, oEmbossText.AttachedCavityID.ToLowerInvariant)
                    Catch ex As System.Exception

                    End Try
                    oEmbossText = Nothing
                Next
            End If


            ' Face preference is recomputed for every cavity on each rebuild, so earlier values
            ' are always overwritten.
            For i = 1 To objManifoldHI.NumberOfCavities()

                Dim _cavity As PrideLia.Cavity
                _cavity = objManifoldHI.GetCavity(CShort(i))
                If _cavity IsNot Nothing Then
                    _cavity.FacePreference = GetFacePreferancefromQM(_cavity)
                End If
            Next i



            ' A browser-only refresh leaves the mounting-hole controls as they are.
            If UpdateBrowserOnly = False Then

                ' With no holes the None option is selected. With holes, the radio buttons keep
                ' whatever was set earlier, for example by PopulateManifoldProperties.
                If objManifoldHI.NoOfMountingHoles = 0 Then
                    NoneRdioBtn.Checked = True

                ElseIf objManifoldHI.NoOfMountingHoles >= 1 Then

                End If

                cGroupMHHI.Enabled = True
                cGroupMHHI.Visible = True
            End If
        Catch ex As System.Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "HyDraw")
        Finally
            ' Finally also runs on the early exit for a missing manifold. Sort orders every level
            ' of the tree by node text, so insertion order, including moved port nodes, does not
            ' affect the final order.
            Me.ManifoldBrowserHI.EndUpdate()
            Me.ManifoldBrowserHI.Sort()
            Me.ComponentsNodeHI.Expand()
            Me.ExternalPortsNodeHI.Expand()
            Me.ManifoldBrowserHI.Refresh()
            Me.Enabled = True
            ' Marks that the browser has been populated at least once.
            IsCavityBrowserHI = True
        End Try
    End Sub


#End Region

End Class
