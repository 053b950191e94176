Imports VelviNex.Manifold
Imports VelviNex
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports System.ComponentModel
Imports System.Xml
Imports VestLocalization

Partial Public Class ExportToMDTools
    Inherits System.Windows.Forms.UserControl

#Region "Declaration"
    Private hydSysComp As New HyDrawSystem.Components()
    Private hydSysPort As New HyDrawSystem.Ports()
    Private hydSysOrifice As New HyDrawSystem.Components()
    Private hydSysPropSpecs As New HyDrawSystem.PropertySpec()
    Private Manifold As New Manifold()
    Private MountingHole As New MountingHole()
    Private SelectedMountingFace As String = String.Empty
    Dim ActivePageSelection As Boolean = True
    Private MDToolsMode As Boolean = True
    Private Const SymbolPortBlockName As String = "PORT"
    Private mvarUseCrossPilotConnection As Boolean = True
    Private mvarUseangleHole As Boolean = False
    Private mvarNoCompoundAngle As Boolean = False
    Private mvarUseangleHoleForPilotNDrainOnly As Boolean = False
    Private mvarUseXPortAtAngle As Boolean = False
    Private CheckedSymbol As New Collection()

    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
        resManager = oResourceManager
    End Sub

#End Region

    Private Sub SubmitToAutoDesignUC_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Disposed
        Try
            If (Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("LWDISPLAY") = 1) Then
                Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("LWDISPLAY", 0)
            End If
        Catch
        End Try
        If Not IsDisposed Then MyBase.Dispose()
    End Sub


    ''' <summary>
    ''' Runs when the control first loads. It copies the four angle-hole and cross-port preferences
    ''' from the user settings into their fields and brings both tab controls to their first page.
    ''' </summary>
    Private Sub SubmitToAutoDesign_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        TabControl1.SelectedTab = TabControl1.TabPages(0)

        mvarUseangleHole = My.Settings.UseAngleHole
        mvarNoCompoundAngle = My.Settings.NoCompoundAngle
        mvarUseangleHoleForPilotNDrainOnly = My.Settings.UseAngleHoleForPilotAndDrainOnly

        mvarUseXPortAtAngle = My.Settings.UseXportAtAngle
        TabControlEX1.SelectedTab = TabControlEX1.TabPages(0)
    End Sub

    ''' <summary>
    ''' Each added item's index follows this order, from Front at 0 to None at 6, and the entries
    ''' are resolved through the shared resManager.
    ''' </summary>
    Private Sub PopulateMountFaceComb()
        MountFaceComb.Items.Add(resManager.GetString("Front"))
        MountFaceComb.Items.Add(resManager.GetString("Top"))
        MountFaceComb.Items.Add(resManager.GetString("Bottom"))
        MountFaceComb.Items.Add(resManager.GetString("LeftMDTools"))
        MountFaceComb.Items.Add(resManager.GetString("RightMDTools"))
        MountFaceComb.Items.Add(resManager.GetString("BackMDTools"))
        MountFaceComb.Items.Add(resManager.GetString("None"))
    End Sub

    ''' <summary>
    ''' Requires SetResourceManager to have been called first, because the shared resManager field
    ''' is used right after the designer controls are created.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Called only after the export data has loaded. It sets the localized tab captions and gives
    ''' each face check box a numeric Tag.
    ''' </summary>
    Private Sub setInterfaceSettings()
        TabPageGeometry.Text = resManager.GetString("Geometry_DesignJob")
        ' The Design and Submit captions are padded with a space on each side. The other two
        ' captions are not padded.
        TabPageDesign.Text = " " & resManager.GetString("Design") & " "
        TabPageConstraints.Text = resManager.GetString("Constraints_DesignJob")
        TabPageSubmit.Text = " " & resManager.GetString("Submit") & " "

        ' The view Tags are distinct powers of two, so any set of checked faces adds up to a
        ' unique total. For example, Top plus Bottom gives 1 + 4 = 5.
        TopVChk.Tag = 1
        FrontVChk.Tag = 2
        BtmVchk.Tag = 4
        LftVChk.Tag = 8
        RightChk.Tag = 16
        BckVChk.Tag = 32

        ' The port-face check boxes use the same face-to-value table as the view check boxes, so a
        ' face has one value whichever group it is checked in.
        TopPChk.Tag = 1
        FrntPChk.Tag = 2
        BtmPChk.Tag = 4
        LftPChk.Tag = 8
        RghtPChk.Tag = 16
        BckPChk.Tag = 32
        DataGridComponents.Show()

    End Sub

    ''' <summary>
    ''' Runs the whole export preparation in a fixed order and returns True only when every step
    ''' succeeds. It gets the manifold data, reads the drawing, checks item IDs and nets, loads
    ''' properties, and then checks footprints, routability and cavity names. Only after that does
    ''' it fill the grids and faces. Every failure after the status message appears hides it before
    ''' returning False.
    ''' </summary>
    Public Function ShowExportToMDTools() As Boolean
        Dim util As New HyDrawCAD2024_Utility.CUtility()
        ' MDToolsMode is forced to True here. Later steps read it to choose the status text and
        ' the mounting-hole cavity name.
        MDToolsMode = True
        MDToolsLibraryPath = util.MDToolLibraryPath
        util = Nothing

        TxtMDToolsPath.Text = MDToolsLibraryPath
        Control.CheckForIllegalCrossThreadCalls = False
        Dim msgStr As String = ""
        Dim Command As New HyDrawCAD_CommonFunction.CCommand()
        Try
            Dim Manifoldinterface As New HyDrawCAD_ManifoldInterface.ManifoldInterface(msgboxCaption)

            If Manifoldinterface.GetManifoldData(Manifold) Then
                ' The snapshot goes to the roaming application-data folder and is named from the
                ' drawing number. For example, DWGNumber M100 gives M100_Rev1.xml.
                Dim XmlFile As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & Manifold.DWGNumber & "_Rev1.xml"
                Manifold.WriteToXML(XmlFile)
            Else
                Return False
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(resManager.GetString("FollowingErrorOccurredWhileReadingTheDrawing"),, msgboxCaption)
            Return False
        End Try


        Command.ShowStatusMessage(resManager.GetString("ReadingDataFromTheDrawing"))
        ReadDrawing()

        ' A zero cavity count after reading the drawing means there is nothing to export, so the
        ' user is told and the export stops.
        If (Manifold.NumberOfCavities = 0) Then
            Command.HideStausMessage()
            MsgBox(resManager.GetString("ThereIsNoValidComponentOrPortInTheSchematic"),, msgboxCaption)
            Return False
        End If

        ' Both checks always run, so the user sees every duplicate-ID and net-list problem in one
        ' message instead of fixing them one at a time.
        Dim SameItemMsgStr As String = ChkForSameItemID()
        Dim NetListMsgStr As String = ChkNetList()
        If SameItemMsgStr <> String.Empty Then
            If NetListMsgStr <> String.Empty Then
                SameItemMsgStr &= Environment.NewLine & NetListMsgStr
            End If
        Else
            If NetListMsgStr <> String.Empty Then
                SameItemMsgStr = NetListMsgStr
            End If
        End If
        If SameItemMsgStr <> String.Empty Then
            Command.HideStausMessage()
            MsgBox(resManager.GetString("FixTheFollowingErrorsAndResubmit") & Environment.NewLine & Environment.NewLine & SameItemMsgStr, , msgboxCaption)
            Return False
        End If

        PopulateDataGridPatternFace()
        PopulateMountFaceComb()
        ' Loads properties after the grids and the mount-face list are filled. When no property
        ' XML is returned, design defaults are applied instead.
        PopulateManifoldProperties()

        If SetIsFootprintByCavityForComponentsAndPorts() = False Then
            Command.HideStausMessage()
            Return False
        End If

        ' ValidateCavityNameOfFootprintSymbols looks up IsRoutable in CavitiesDetailsTable, so
        ' this step must finish before validation.
        If PopulateIsRoutableInCavitiesDetailsTable() = False Then
            Command.HideStausMessage()
            Return False
        End If
        Dim msgString As String = String.Empty
        If ValidateCavityNameOfFootprintSymbols(msgString) = False Then
            MsgBox(msgString, , msgboxCaption)
            Command.HideStausMessage()
            Return False
        End If


        SetNumberofCVsandPatterns()
        SetNoOfThrdedPortsAndFlanges()
        If MDToolsMode = False Then
            Command.UpdateStausMessage(resManager.GetString("ReadingDefaultValuesFromQuickmanifolds"))
        Else
            Command.UpdateStausMessage(resManager.GetString("ReadingDefaultValuesFromMdtoolsLibrary"))
        End If
        ' Each DoEvents call pumps pending window messages. This lets the updated status text
        ' paint before the long population steps that follow.
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()
        PopulateCrossPilotInformation()
        PopulateComponents()
        PopulatePorts()
        PopulateOrifice()
        If PopulateForm() = False Then
            Command.HideStausMessage()
            Return False
        End If

        PopulateDataGrids()
        PopulateValvesFace()
        PopulatePortsFace()

        Command.HideStausMessage()
        Call setInterfaceSettings()
        ' Without any orifice components, the lower half of the port/orifice splitter is hidden so
        ' the ports grid gets the full height.
        If hydSysOrifice.Count = 0 Then
            SplitContainerPortNOrifice.Panel2Collapsed = True
        Else
            SplitContainerPortNOrifice.Panel2Collapsed = False
        End If
        Return True

    End Function
    ''' <summary>
    ''' Checks every component symbol that is not yet a footprint. If it has at least two port
    ''' sub-blocks whose PORT_NAME is not numeric, its CavityName must not name a routable cavity.
    ''' Returns True with no components or no offenders. Otherwise it puts a localized list of the
    ''' offending item IDs in msgString and returns False.
    ''' </summary>
    Private Function ValidateCavityNameOfFootprintSymbols(ByRef msgString As String) As Boolean


        If hydSysComp.Count = 0 Then
            Return True
        End If
        Dim ItemIDsWithNonNumericPortNamesSameCavityName As New BindingList(Of String)
        Dim ItemIndex As Integer = 0
        Dim portName As String
        Dim PortCount As Integer
        Dim acTrans As Transaction
        ' Requires acDoc to reference the open drawing. The transaction and lock are both released
        ' in Finally on every path.
        acTrans = acDoc.Database.TransactionManager.StartTransaction()
        ' The document is locked for the whole scan. An AutoCAD exception aborts the transaction,
        ' and the function then ends without an explicit return, which yields False.
        Dim acLckDoc As Autodesk.AutoCAD.ApplicationServices.DocumentLock = acDoc.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.ProtectedAutoWrite, "Edit Property", "Edit Property", False)
        Try
            Dim count As Integer = 0
            Dim blkRef As BlockReference
            For count = 0 To hydSysComp.Count - 1

                blkRef = GetEntityFromHandle(acTrans, hydSysComp(count).Symbol.ShapeID)
                Dim PortObjIds As ObjectIdCollection = GetPortObjIds(acTrans, blkRef)
                PortCount = 0
                For index As Integer = 0 To PortObjIds.Count - 1
                    Dim blkRef1 As BlockReference
                    blkRef1 = acTrans.GetObject(PortObjIds(index), OpenMode.ForRead)
                    Dim FPAttributes As New Collection
                    portName = Nothing

                    ' Reads only the first attribute whose tag is PORT_NAME, compared
                    ' case-insensitively.
                    For Each attId As ObjectId In blkRef1.AttributeCollection
                        'Loop Through Collection;
                        Dim attRef As AttributeReference
                        attRef = acTrans.GetObject(attId, OpenMode.ForRead)
                        If attRef.Tag.ToUpper = "PORT_NAME" Then
                            portName = attRef.TextString
                            Exit For
                        End If
                    Next
                    blkRef1.Dispose()

                    ' Numeric names such as 1 or 2 are ignored. The check is triggered when a
                    ' second non-numeric name appears. For example, ports P, 1 and T trigger at T,
                    ' while 1, 2 and P never trigger.
                    If portName IsNot Nothing AndAlso (Not IsNumeric(portName)) Then ' Is NonNumeric
                        PortCount = PortCount + 1
                        If PortCount > 1 Then ' NonNumeric Ports>
                            ' Components whose IsFootPrint property is missing or already True are
                            ' never changed or reported here.
                            If hydSysComp(count).InternalProperties.Item("IsFootPrint") IsNot Nothing Then
                                If hydSysComp(count).InternalProperties.Item("IsFootPrint").Value = "False" Then

                                    Dim IsRoutableValue As Boolean = GetRoutableValueFromCavityName(hydSysComp(count).ModelData.Item("CavityName").Value.Trim)
                                    ItemIndex = ItemIndex + 1

                                    ' A named routable cavity conflicts with the non-numeric
                                    ' ports, so the item is reported. An empty or non-routable
                                    ' cavity name instead turns the symbol into a footprint.
                                    If (hydSysComp(count).ModelData.Item("CavityName").Value.Trim <> String.Empty) And IsRoutableValue = True Then ' If CavityName is specified.
                                        ItemIDsWithNonNumericPortNamesSameCavityName.Add(hydSysComp(count).Symbol.ItemID.Value)
                                    Else
                                        hydSysComp(count).InternalProperties.Item("IsFootPrint").Value = "True"
                                    End If
                                    ' Once the component has been decided, its remaining ports are
                                    ' skipped and the next component is checked.
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                Next
            Next


            If ItemIDsWithNonNumericPortNamesSameCavityName.Count > 0 Then
                ' A single offender uses a one-item sentence. Several offenders are joined with
                ' commas, with && before the last. For example, V1, V2 and V3 become "V1, V2 &&
                ' V3" under a heading line.
                If ItemIDsWithNonNumericPortNamesSameCavityName.Count = 1 Then
                    msgString = resManager.GetString("ScrewInCartridgeCavityNameIsAssignedForItem") & ItemIDsWithNonNumericPortNamesSameCavityName(0) & resManager.GetString("WithNonNumericPortNames")
                Else
                    For i As Integer = 0 To ItemIDsWithNonNumericPortNamesSameCavityName.Count - 1
                        If i = 0 Then
                            msgString = ItemIDsWithNonNumericPortNamesSameCavityName(i)
                        ElseIf ItemIDsWithNonNumericPortNamesSameCavityName.Count > 1 Then
                            If i = ItemIDsWithNonNumericPortNamesSameCavityName.Count - 1 Then
                                msgString = msgString & " && " & ItemIDsWithNonNumericPortNamesSameCavityName(i)
                            Else
                                msgString = msgString & ", " & ItemIDsWithNonNumericPortNamesSameCavityName(i)
                            End If
                        End If

                    Next
                    msgString = resManager.GetString("ScrewInCartridgeCavityNameIsAssignedForTheFollowingItemsWithNonNumericPortNames") & Environment.NewLine & msgString
                End If

                Return False
            End If
            Return True
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            acTrans.Abort()
            msgString = ex.Message
        Finally
            acTrans.Dispose()
            acLckDoc.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Does a linear search of CavitiesDetailsTable and returns the IsRoutable flag of the first
    ''' row whose CavityName equals the trimmed argument. An unknown name returns False. Only the
    ''' argument is trimmed; stored names must match exactly.
    ''' </summary>
    Private Function GetRoutableValueFromCavityName(ByVal CavityName As String) As Boolean
        For index As Integer = 0 To CavitiesDetailsTable.Rows.Count - 1
            If CavitiesDetailsTable.Rows(index)("CavityName") = CavityName.Trim Then
                Return CBool(CavitiesDetailsTable.Rows(index)("IsRoutable"))
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Enumerates the block definition behind the reference, not the inserted instance. It collects
    ''' nested block references named PORT in any letter case, so every insert of the same symbol
    ''' yields the same port IDs.
    ''' </summary>
    Private Function GetPortObjIds(ByVal acTrans As Transaction, ByVal blkRef As BlockReference) As ObjectIdCollection
        Dim acBlockTblRec As BlockTableRecord
        acBlockTblRec = acTrans.GetObject(blkRef.BlockTableRecord, OpenMode.ForRead)
        Dim oEntitiesInBlock As BlockTableRecordEnumerator = acBlockTblRec.GetEnumerator()
        Dim PortObjIDs As New ObjectIdCollection()
        Dim PortCount As Integer = 0
        While oEntitiesInBlock.MoveNext()
            Dim acEnt As DBObject
            acEnt = acTrans.GetObject(oEntitiesInBlock.Current, OpenMode.ForRead)
            If TypeOf acEnt Is BlockReference Then
                Dim blkDef As BlockReference = acEnt
                If blkDef.Name.ToUpper = SymbolPortBlockName Then
                    PortObjIDs.Add(blkDef.ObjectId)
                    PortCount = PortCount + 1
                End If
            End If

        End While
        Return PortObjIDs
    End Function

    ''' <summary>
    ''' Fills the Manifold, MountingHole and wall fields from the property XML. When that XML is
    ''' blank it applies design defaults instead, passing AutoCAD exceptions to
    ''' ProcessServiceException. The root's children are read by position: title block at 0, wall at
    ''' 1, mounting hole at 2 and mounting faces at 3.
    ''' </summary>
    Public Function PopulateManifoldProperties() As Boolean
        Dim msgStr As String = ReadManifoldProperties()
        If msgStr.Trim = String.Empty Then

            Try
                SetDesignDefaults()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                PublicFunctions.ProcessServiceException(ex)
            End Try
            Exit Function
        End If
        Dim MfldProperties As New XmlDocument
        MfldProperties.LoadXml(msgStr)
        If MfldProperties.ChildNodes.Count > 0 Then
            'Manifold Node
            Dim ManifoldNode As XmlNode = MfldProperties.DocumentElement
            If ManifoldNode.Attributes.Count > 0 Then
                ' These attribute strings are assigned to the manifold properties directly,
                ' relying on Visual Basic implicit conversion where a property is numeric.
                Manifold.MountingFace = ManifoldNode.Attributes.GetNamedItem("Mounting_Face").InnerText
                Manifold.SlendernessRatio = ManifoldNode.Attributes.GetNamedItem("Slenderness_Ratio").InnerText
                Manifold.XDrillLibraryName = ManifoldNode.Attributes.GetNamedItem("XDrill_Standard_To_Use").InnerText
                Manifold.MaterialXSectionListName = ManifoldNode.Attributes.GetNamedItem("Blank_Sizes_To_Use").InnerText
                Manifold.DrillDiaListName = ManifoldNode.Attributes.GetNamedItem("Drill_Sizes_To_Use").InnerText
            End If
            Dim TitleBlockNode As XmlNode = ManifoldNode.ChildNodes.Item(0)
            If TitleBlockNode.Attributes.Count > 0 Then
                Manifold.DWGNumber = TitleBlockNode.Attributes.GetNamedItem("DWG_No").InnerText
                Manifold.DWGTitle = TitleBlockNode.Attributes.GetNamedItem("Title").InnerText
                Manifold.TitleCustomer = TitleBlockNode.Attributes.GetNamedItem("Customer").InnerText
                Manifold.TitleCheckedBy = TitleBlockNode.Attributes.GetNamedItem("CheckedBy").InnerText
                Manifold.TitleApprovedBy = TitleBlockNode.Attributes.GetNamedItem("ApprovedBy").InnerText
                Manifold.TitleDrawnBy = TitleBlockNode.Attributes.GetNamedItem("DrawnBy").InnerText
                Manifold.ProjectionType = TitleBlockNode.Attributes.GetNamedItem("Projection_Type").InnerText

            End If
            ' Only the In_Same_Net and Nose_To_Side_Port attributes are optional. When either is
            ' absent, its field keeps its earlier value.
            Dim WallNode As XmlNode = ManifoldNode.ChildNodes.Item(1)

            If WallNode.Attributes.Count > 0 Then
                Manifold.MCAllwInnerBlockThick = WallNode.Attributes.GetNamedItem("Inside_Block").InnerText
                Manifold.MCAllwSurfaceThick = WallNode.Attributes.GetNamedItem("Block_Surface").InnerText
            End If

            If WallNode.Attributes.GetNamedItem("In_Same_Net") IsNot Nothing Then
                ' The attribute text is converted implicitly to Double. For example, "2.5" becomes
                ' 2.5.
                mvarWallSameNet = WallNode.Attributes.GetNamedItem("In_Same_Net").InnerXml
            End If

            If WallNode.Attributes.GetNamedItem("Nose_To_Side_Port") IsNot Nothing Then
                mvarWallNoseToSide = WallNode.Attributes.GetNamedItem("Nose_To_Side_Port").InnerXml
            End If

            Dim MountHoleNode As XmlNode = ManifoldNode.ChildNodes.Item(2)
            Dim IsThrough As String = ""
            If MountHoleNode.Attributes.Count > 0 Then
                IsThrough = MountHoleNode.Attributes.GetNamedItem("is_Through").InnerText
                ' Only "0" and "1" are recognized. Any other value leaves MountingHole.IsThrough
                ' unchanged.
                If IsThrough = "0" Then
                    MountingHole.IsThrough = False
                ElseIf IsThrough = "1" Then
                    MountingHole.IsThrough = True
                End If

                ' NoOfHoles is set before addcavityToMountingHole is called, and the cavity name
                ' is copied only when there is at least one hole and a cavity object exists.
                MountingHole.NoOfHoles = MountHoleNode.Attributes.GetNamedItem("No_Of_Holes").InnerText
                addcavityToMountingHole()

                If MountHoleNode.Attributes.GetNamedItem("CavityName") IsNot Nothing Then
                    MountingHoleCavityName = MountHoleNode.Attributes.GetNamedItem("CavityName").InnerText
                    If MountingHole.NoOfHoles > 0 And MountingHole.CCavity IsNot Nothing Then
                        MountingHole.CCavity.CavityName = MountHoleNode.Attributes.GetNamedItem("CavityName").InnerText
                    End If
                End If
                ' Outside MDTools mode, the stored cavity name is replaced with BH whatever the
                ' XML says.
                If MDToolsMode = False Then
                    MountingHoleCavityName = "BH"
                End If
                ' Existing mounting holes are removed before adding, so the manifold is not given
                ' a second copy of the same MountingHole on a repeated load.
                If Manifold.NoOfMountingHoles >= 1 Then
                    Manifold.RemoveAllMountingHoles()
                    Manifold.AddMountingHoles(MountingHole)
                Else
                    Manifold.AddMountingHoles(MountingHole)
                End If

            End If

            Dim MountigFaceNode As XmlNode = ManifoldNode.ChildNodes.Item(3)
            Dim FaceSelectedIndex As String
            If MountigFaceNode.ChildNodes.Count > 0 Then
                For Each FaceNode As Xml.XmlNode In MountigFaceNode.ChildNodes
                    If FaceNode.Attributes.Count > 0 Then
                        ' Face_Index text is converted to Integer and then to Short. For example,
                        ' "3" becomes 3. Each setter's AutoCAD exception is shown to the user, and
                        ' the loop goes on to the next face.
                        FaceSelectedIndex = FaceNode.Attributes.GetNamedItem("Face_Index").InnerText
                        ' CBool accepts True or False text as well as numeric text, where 0 means
                        ' False and any other number means True.
                        Dim IsFreeOfPorts As Boolean = CBool(FaceNode.Attributes.GetNamedItem("Is_Free_Of_Ports").InnerText)
                        Try
                            Manifold.SetIsFaceFreeOfPorts(CShort(CInt(FaceSelectedIndex)), IsFreeOfPorts)
                        Catch ex As Autodesk.AutoCAD.Runtime.Exception
                            MsgBox(ex.Message,, msgboxCaption)
                        End Try
                        Dim IsFreeOfValves As Boolean = CBool(FaceNode.Attributes.GetNamedItem("Is_Free_Of_Valves").InnerText)
                        Try
                            Manifold.SetIsFaceFreeOfValves(CShort(CInt(FaceSelectedIndex)), IsFreeOfValves)
                        Catch ex As Autodesk.AutoCAD.Runtime.Exception
                            MsgBox(ex.Message,, msgboxCaption)
                        End Try
                    End If
                Next
            End If
        End If

    End Function
End Class
