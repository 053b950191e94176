Imports System.Data.OleDb
Imports System.IO
Imports System.Xml
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Colors
Imports Microsoft.Win32
Imports VelviNex.Manifold
Imports VestLocalization
Imports System.Math
Imports IxmeMex


Partial Public Class CavityBrowser
    Inherits System.Windows.Forms.UserControl

#Region "Quick Manifolds Extended Data Members"
#End Region

    ''' <summary>
    ''' Copies a cavity's data onto a port. Identity values go into ModelData: cavity name, base
    ''' model from Free1, cavity GUID and manufacturer. The shape ID and item ID go onto the symbol,
    ''' and layout values go into InternalProperties. Later steps look up "CavityName" in ModelData,
    ''' so that key must stay there.
    ''' </summary>
    Private Sub PopulatePortDataInHydPort(ByRef cavity As PrideLia.Cavity, ByRef oHydPort As HyDrawSystem.Port)
        Dim oPopProp As New HyDrawSystem.PropertySpec

        oPopProp.InternalName = "CavityName"
        oPopProp.Name = "CavityName"
        oPopProp.Displayable = False
        oPopProp.Value = cavity.CavityName
        oHydPort.ModelData.AddProperty(oPopProp)

        oPopProp = New HyDrawSystem.PropertySpec
        oPopProp.InternalName = "BaseModel"
        oPopProp.Name = "BaseModel"
        oPopProp.Displayable = False
        oPopProp.Value = cavity.ComponentProperties.Free1
        oHydPort.ModelData.AddProperty(oPopProp)

        oHydPort.Symbol.ShapeID = cavity.ComponentProperties.Free15

        oPopProp = New HyDrawSystem.PropertySpec
        oPopProp.InternalName = "CavityGUID"
        oPopProp.Name = "CavityGUID"
        oPopProp.Displayable = False
        oPopProp.Value = cavity.CavityID
        oHydPort.ModelData.AddProperty(oPopProp)

        oPopProp = New HyDrawSystem.PropertySpec
        oPopProp.InternalName = "Manufacturer"
        oPopProp.Name = "Manufacturer"
        oPopProp.Displayable = False
        oPopProp.Value = cavity.ComponentProperties.Manufacturer
        oHydPort.ModelData.AddProperty(oPopProp)

        oPopProp = New HyDrawSystem.PropertySpec
        oPopProp.InternalName = "ItemID"
        oPopProp.Name = "ItemID"
        oPopProp.Displayable = False
        oPopProp.Value = cavity.ComponentID

        ' The item ID is kept on the symbol as the whole PropertySpec rather than being added to a
        ' property collection.
        oHydPort.Symbol.ItemID = oPopProp

        oPopProp = New HyDrawSystem.PropertySpec
        oPopProp.InternalName = "ComponentType"
        oPopProp.Name = "ComponentType"
        oPopProp.Displayable = False
        oPopProp.Value = cavity.ComponentProperties.Free2
        oHydPort.InternalProperties.AddProperty(oPopProp)


        ' QMCavityName, TypeOfCompOutline and FaceConstraints are always added here with empty
        ' values, and FPEnvelopeAngle with 0.
        oPopProp = New HyDrawSystem.PropertySpec
        oPopProp.InternalName = "QMCavityName"
        oPopProp.Name = "QMCavityName"
        oPopProp.Displayable = False
        oPopProp.Value = String.Empty
        oHydPort.InternalProperties.AddProperty(oPopProp)

        oPopProp = New HyDrawSystem.PropertySpec
        oPopProp.InternalName = "CavityType"
        oPopProp.Name = "CavityType"
        oPopProp.Displayable = False
        oPopProp.Value = cavity.CavityType
        oHydPort.InternalProperties.AddProperty(oPopProp)

        oPopProp = New HyDrawSystem.PropertySpec
        oPopProp.InternalName = "NoOfPorts"
        oPopProp.Name = "NoOfPorts"
        oPopProp.Displayable = False
        oPopProp.Value = cavity.NumberOfPorts
        oHydPort.InternalProperties.AddProperty(oPopProp)

        oPopProp = New HyDrawSystem.PropertySpec
        oPopProp.InternalName = "NoOfWorkingPorts"
        oPopProp.Name = "NoOfWorkingPorts"

        oPopProp.Displayable = False
        oHydPort.InternalProperties.AddProperty(oPopProp)

        'Add ComponentOutline
        oPopProp = New HyDrawSystem.PropertySpec
        oPopProp.InternalName = "ComponentOutline"
        oPopProp.Name = "Component Outline"
        oPopProp.Displayable = False
        oPopProp.Value = cavity.EnvelopDimensions
        oHydPort.InternalProperties.AddProperty(oPopProp)

        'Add StampingText
        oPopProp = New HyDrawSystem.PropertySpec
        oPopProp.InternalName = "StampingText"
        oPopProp.Name = "Stamping Text"
        oPopProp.Displayable = False
        ' When emboss texts exist, the stamping text is the text of the first emboss whose
        ' attached cavity ID matches this cavity's ID. Both IDs are upper-cased first, so "ab12"
        ' matches an emboss attached to "AB12". Emboss indices run from 1 to the count. When there
        ' are no emboss texts at all, the component ID is used.
        If objManifoldHI.NumberOfEmbossText > 0 Then
            For i = 1 To objManifoldHI.NumberOfEmbossText
                If cavity.CavityID.ToUpperInvariant = objManifoldHI.GetEmbossText(i).AttachedCavityID.ToUpperInvariant Then
                    oPopProp.Value = objManifoldHI.GetEmbossText(i).Text
                    Exit For
                End If
            Next i
        Else
            oPopProp.Value = cavity.ComponentID
        End If
        oHydPort.InternalProperties.AddProperty(oPopProp)

        'Add Footprint envelope angle
        oPopProp = New HyDrawSystem.PropertySpec
        oPopProp.InternalName = "FPEnvelopeAngle"
        oPopProp.Name = "FPEnvelopeAngle"
        ' FPEnvelopeAngle and TypeOfCompOutline are marked displayable, unlike the other internal
        ' properties set in this method.
        oPopProp.Displayable = True
        oPopProp.Value = 0
        oHydPort.InternalProperties.AddProperty(oPopProp)


        'Add TypeOfCompOutline which is useful for drawing components which do not have fixed  footprint such as spacer, blind cover etc
        oPopProp = New HyDrawSystem.PropertySpec
        oPopProp.InternalName = "TypeOfCompOutline"
        oPopProp.Name = "TypeOfCompOutline"
        oPopProp.Displayable = True
        oPopProp.Value = String.Empty
        oHydPort.InternalProperties.AddProperty(oPopProp)

        'Add Preferred face constraints
        oPopProp = New HyDrawSystem.PropertySpec
        oPopProp.InternalName = "FaceConstraints"
        oPopProp.Name = "Face Constraints"
        oPopProp.Displayable = False
        oPopProp.Value = String.Empty
        oHydPort.InternalProperties.AddProperty(oPopProp)

    End Sub

    ''' <summary>
    ''' Same mapping as PopulatePortDataInHydPort, applied to a component. Keep the two in step,
    ''' because SetIsFootprintByCavityForComponentsAndPorts and
    ''' PopulateIsRoutableInCavitiesDetailsTable read the same ModelData keys from ports and
    ''' components alike.
    ''' </summary>
    Private Sub PopulateComponentDataInHydComponent(ByRef cavity As PrideLia.Cavity, ByRef oHydComponent As HyDrawSystem.Component)
        Dim oPopProp As New HyDrawSystem.PropertySpec

        oPopProp.InternalName = "CavityName"
        oPopProp.Name = "CavityName"
        oPopProp.Displayable = False
        oPopProp.Value = cavity.CavityName
        oHydComponent.ModelData.AddProperty(oPopProp)

        oPopProp = New HyDrawSystem.PropertySpec
        oPopProp.InternalName = "BaseModel"
        oPopProp.Name = "BaseModel"
        oPopProp.Displayable = False
        oPopProp.Value = cavity.ComponentProperties.Free1
        oHydComponent.ModelData.AddProperty(oPopProp)

        oPopProp = New HyDrawSystem.PropertySpec
        oPopProp.InternalName = "CavityGUID"
        oPopProp.Name = "CavityGUID"
        oPopProp.Displayable = False
        oPopProp.Value = cavity.CavityID
        oHydComponent.ModelData.AddProperty(oPopProp)

        oPopProp = New HyDrawSystem.PropertySpec
        oPopProp.InternalName = "Manufacturer"
        oPopProp.Name = "Manufacturer"
        oPopProp.Displayable = False
        oPopProp.Value = cavity.ComponentProperties.Manufacturer
        oHydComponent.ModelData.AddProperty(oPopProp)

        oPopProp = New HyDrawSystem.PropertySpec
        oPopProp.InternalName = "ItemID"
        oPopProp.Name = "ItemID"
        oPopProp.Displayable = False
        oPopProp.Value = cavity.ComponentID

        oHydComponent.Symbol.ItemID = oPopProp

        oPopProp = New HyDrawSystem.PropertySpec
        oPopProp.InternalName = "QMCavityName"
        oPopProp.Name = "QMCavityName"
        oPopProp.Displayable = False
        oPopProp.Value = String.Empty
        oHydComponent.InternalProperties.AddProperty(oPopProp)

        oPopProp = New HyDrawSystem.PropertySpec
        oPopProp.InternalName = "ComponentType"
        oPopProp.Name = "ComponentType"
        oPopProp.Displayable = False
        oPopProp.Value = cavity.ComponentProperties.Free2
        oHydComponent.InternalProperties.AddProperty(oPopProp)

        oHydComponent.Symbol.ShapeID = cavity.ComponentProperties.Free15

        oPopProp = New HyDrawSystem.PropertySpec
        oPopProp.InternalName = "CavityType"
        oPopProp.Name = "CavityType"
        oPopProp.Displayable = False
        oPopProp.Value = cavity.CavityType
        oHydComponent.InternalProperties.AddProperty(oPopProp)

        oPopProp = New HyDrawSystem.PropertySpec
        oPopProp.InternalName = "NoOfPorts"
        oPopProp.Name = "NoOfPorts"
        oPopProp.Displayable = False
        oPopProp.Value = cavity.NumberOfPorts
        oHydComponent.InternalProperties.AddProperty(oPopProp)

        oPopProp = New HyDrawSystem.PropertySpec
        oPopProp.InternalName = "NoOfWorkingPorts"
        oPopProp.Name = "NoOfWorkingPorts"

        oPopProp.Displayable = False
        oHydComponent.InternalProperties.AddProperty(oPopProp)

        'Add ComponentOutline
        oPopProp = New HyDrawSystem.PropertySpec
        oPopProp.InternalName = "ComponentOutline"
        oPopProp.Name = "Component Outline"
        oPopProp.Displayable = False
        oPopProp.Value = cavity.EnvelopDimensions
        oHydComponent.InternalProperties.AddProperty(oPopProp)

        'Add StampingText
        oPopProp = New HyDrawSystem.PropertySpec
        oPopProp.InternalName = "StampingText"
        oPopProp.Name = "Stamping Text"
        oPopProp.Displayable = False
        If objManifoldHI.NumberOfEmbossText <> 0 Then
            For i = 1 To objManifoldHI.NumberOfEmbossText
                If cavity.CavityID.ToUpperInvariant = objManifoldHI.GetEmbossText(i).AttachedCavityID.ToUpperInvariant Then
                    oPopProp.Value = objManifoldHI.GetEmbossText(i).Text
                    Exit For
                End If
            Next i
        Else
            oPopProp.Value = cavity.ComponentID
        End If
        oHydComponent.InternalProperties.AddProperty(oPopProp)

        'Add Footprint envelope angle
        oPopProp = New HyDrawSystem.PropertySpec
        oPopProp.InternalName = "FPEnvelopeAngle"
        oPopProp.Name = "FPEnvelopeAngle"
        oPopProp.Displayable = True
        oPopProp.Value = 0
        oHydComponent.InternalProperties.AddProperty(oPopProp)

        'Add TypeOfCompOutline which is useful for drawing components which do not have fixed  footprint such as spacer, blind cover etc
        oPopProp = New HyDrawSystem.PropertySpec
        oPopProp.InternalName = "TypeOfCompOutline"
        oPopProp.Name = "TypeOfCompOutline"
        oPopProp.Displayable = True
        oPopProp.Value = String.Empty
        oHydComponent.InternalProperties.AddProperty(oPopProp)

        'Add Preferred face constraints
        oPopProp = New HyDrawSystem.PropertySpec
        oPopProp.InternalName = "FaceConstraints"
        oPopProp.Name = "Face Constraints"
        oPopProp.Displayable = False
        oPopProp.Value = String.Empty
        oHydComponent.InternalProperties.AddProperty(oPopProp)
    End Sub

    ''' <summary>
    ''' Returns the inner text of the first element named oPropName in the XML stored as extended
    ''' data under QMsymbolDataAppName on the block reference. It returns an empty string when the
    ''' block has no such data, the text is blank, the document's first child node has no children,
    ''' or no element of that name exists.
    ''' </summary>
    Private Function ReadUserPropValue(ByVal blkRef As Autodesk.AutoCAD.DatabaseServices.BlockReference, ByVal oPropName As String) As String
        Dim entiryXData As Autodesk.AutoCAD.DatabaseServices.ResultBuffer = blkRef.GetXDataForApplication(QMsymbolDataAppName)
        Dim strMfgr As String
        If Not (entiryXData Is Nothing) Then
            strMfgr = GetStrFromBuffer(entiryXData)
            ' Blank text is rejected before parsing because LoadXml throws on an empty document.
            ' Any other text must be well-formed XML, since a parse failure in LoadXml is not
            ' caught here.
            If (strMfgr.Trim = String.Empty) Then
                Return String.Empty
            End If
            Dim xmlDoc As XmlDocument = New System.Xml.XmlDocument
            xmlDoc.LoadXml(strMfgr)
            If xmlDoc.ChildNodes.Count > 0 Then
                Dim node As XmlNode = xmlDoc.ChildNodes.Item(0)
                If Not node.ChildNodes.Count <= 0 Then
                    Try
                        ' GetElementsByTagName searches the whole document, not only under the
                        ' first node. When nothing matches, Item(0) returns Nothing, and reading
                        ' InnerText raises the NullReferenceException caught below.
                        Return xmlDoc.GetElementsByTagName(oPropName).Item(0).InnerText
                    Catch ex As System.NullReferenceException
                        Return String.Empty
                    End Try
                End If
            End If
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' Returns False only when three things hold: the library is available, it is file based rather
    ''' than SQL, and the .mdb for the manifold unit is missing from MDToolsLibraryPath. Every other
    ''' combination returns True, including an unavailable library.
    ''' </summary>
    Private Function ISvalidMDToolsPath() As Boolean

        Dim bResult As Boolean = False

        If IsMDToolsLibAvail = True Then
            If UseMDToolsSQLDB = False Then
                ' The unit is compared without regard to case. "INCH" or "inch" picks
                ' InchVESTMDToolsLibrary.mdb; any other unit, such as "mm", picks
                ' MMVESTMDToolsLibrary.mdb.
                If (objManifoldHI.LengthUnit.ToLowerInvariant = "Inch".ToLowerInvariant) Then
                    If File.Exists(MDToolsLibraryPath & "\InchVESTMDToolsLibrary.mdb") = False Then
                        Return False
                    End If
                Else
                    If File.Exists(MDToolsLibraryPath & "\MMVESTMDToolsLibrary.mdb") = False Then
                        Return False
                    End If
                End If
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Runs the whole preparation in a fixed order: material and manifold properties, reading the
    ''' drawing, the item-ID and net-list checks, footprint flags, the routability table, then
    ''' filling the form. It returns False at the first step that stops the flow, and the form is
    ''' then left unfilled.
    ''' </summary>
    Private Function PopulateExportToMDTools() As Boolean

        PopulateMaterial()
        PopulateManifoldProperties()

        ReadDrawing()
        ' The cavity count is only tested after ReadDrawing has run. A drawing with no cavities
        ' hides the status message and shows a warning.
        If objManifoldHI.NumberOfCavities = 0 Then
            mStatus.HideStausMessage()
            MsgBox(resManager.GetString("ThereIsNoValidComponentOrPortInTheSchematic"), , msgboxCaption)
            Return False
        End If
        ' Both checks run before either result is examined.
        Dim strOldItemIDPorts As String = ChkForSameItemID()
        Dim strOldNetList As String = ChkNetList()

        ' Only a non-empty net-list result returns False here. A non-empty item-ID result together
        ' with an empty net-list result lets the flow continue.
        If (strOldItemIDPorts <> String.Empty) Then
            If (strOldNetList <> String.Empty) Then
                strOldItemIDPorts += Environment.NewLine + strOldNetList
                mStatus.HideStausMessage()
                MsgBox(strOldItemIDPorts, , msgboxCaption)
                Return False
            End If
        Else
            If (strOldNetList <> String.Empty) Then
                strOldItemIDPorts = strOldNetList
                mStatus.HideStausMessage()
                MsgBox(strOldItemIDPorts, , msgboxCaption)
                Return False
            End If
        End If
        ' Footprint flags are set only when the library is available, while the routability table
        ' below is built in both cases.
        If IsMDToolsLibAvail = True Then
            If Not SetIsFootprintByCavityForComponentsAndPorts() Then
                mStatus.HideStausMessage()
                Return False
            End If
        End If
        'Add column in cavityDetailsTable for adding routingStatus of cavity
        If Not PopulateIsRoutableInCavitiesDetailsTable() Then
            ' The routability step has already shown its own library message on failure, so only
            ' the status message is hidden here.
            mStatus.HideStausMessage()
            Return False
        End If
        PopulateForm()

        Return True
    End Function
    ''' <summary>
    ''' Turns lineweight display on, copies the block material into BlankSizeComb when one is set,
    ''' refills the face list, shows the tab controls, then refreshes the browser.
    ''' UpdateCavityBrowser runs last and sets LWDISPLAY again, so the final lineweight setting
    ''' depends on which tab is selected.
    ''' </summary>
    Private Sub PopulateForm()
        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("LWDISPLAY", 1)
        If objManifoldHI.BlockMaterial Is Nothing = False Then
            BlankSizeComb.Text = objManifoldHI.BlockMaterial
        End If
        PopulatePreferaedFace()
        ShowHideHyDrawSTabControls(True)
        UpdateBrowserforInsertedCavityHI()
        UpdateCavityBrowser()

    End Sub

    ''' <summary>
    ''' One TreeView serves both tabs. Tab index 0 shows the cavity tree with lineweight display
    ''' off; any other index shows the net tree with lineweight display on. AccessibleName records
    ''' which tree is currently loaded.
    ''' </summary>
    Private Sub UpdateCavityBrowser()
        If (TabControlCavityNetHS.SelectedIndex = 0) Then
            ManifoldBrowserHI.AccessibleName = "ManifoldCavityTree"
            ' A failure to set LWDISPLAY is ignored, so the tree is still filled.
            Try
                Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("LWDISPLAY", 0)
            Catch ex As System.Exception

            End Try

            PopulateCavityBrowserAndFormHI(True)
            showCavityInfoControlHI()
            ' Net highlighting is cleared whenever the cavity view is shown.
            UnHighLightAllNet()

        Else
            ManifoldBrowserHI.AccessibleName = "ManifoldNetTree"
            Try
                Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("LWDISPLAY", 1)
            Catch ex As System.Exception

            End Try

            PopulateConnectivityBrowserHI()
            UpdateBrowserforInsertedCavityHI()
            ShowNetInfoControlHI()
        End If

    End Sub

    ''' <summary>
    ''' Opens the cavity library once and adds an "IsFootPrint" flag to every component and port,
    ''' looked up by the cavity name stored in ModelData. After showing a message, it returns False
    ''' if the library cannot be opened or a lookup throws.
    ''' </summary>
    Private Function SetIsFootprintByCavityForComponentsAndPorts() As Boolean
        Dim mdToolsCavityLib As CavityLibrary = Nothing
        Try
            mdToolsCavityLib = New CavityLibrary(MDToolsLibraryPath, objManifoldHI.LengthUnit)
        Catch ex As FileNotFoundException
            MsgBox(resManager.GetString("MdtoolsCavityLibraryCouldNotBeOpenedPleaseCheckTheLibraryExistsAtSpecifiedLibraryPath"), , msgboxCaption)
            mdToolsCavityLib = Nothing
            Return False
        Catch ex As System.Exception
            MsgBox(resManager.GetString("MdtoolsCavityLibraryCouldNotBeOpenedPleaseCheckTheLibraryExistsAtSpecifiedLibraryPath"), , msgboxCaption)
            mdToolsCavityLib = Nothing
            Return False
        End Try
        Dim iCountfCmpInNetsTree As Integer = hydSysComp.Count - 1
        Dim ILoopCmp As Integer

        For ILoopCmp = 0 To iCountfCmpInNetsTree
            ' Items that already carry the flag are skipped. After each lookup, the result is
            ' copied onto later items with the same cavity name, so each distinct name is queried
            ' once.
            If hydSysComp(ILoopCmp).InternalProperties.PropertyExists("IsFootPrint") Then
                Continue For
            End If
            Dim strCavityName As String = CType(hydSysComp(ILoopCmp).ModelData.Item("CavityName"), HyDrawSystem.PropertySpec).Value
            Dim oPopPortProp As New HyDrawSystem.PropertySpec
            oPopPortProp.InternalName = "IsFootPrint"
            oPopPortProp.Name = "Is FootPrint"
            oPopPortProp.Displayable = True
            Try
                ' A component with an empty cavity name gets False without a library query. The
                ' port pass below has no such test and always queries.
                If strCavityName <> String.Empty Then
                    oPopPortProp.Value = CType(mdToolsCavityLib.IsFootPrint(strCavityName), String)
                Else
                    oPopPortProp.Value = False
                End If
            Catch ex As System.Exception
                ' The message shows only the type name of the exception.
                MsgBox(ex.GetType.ToString, , msgboxCaption)
                mdToolsCavityLib.CloseConn()
                Return False
            End Try

            hydSysComp(ILoopCmp).InternalProperties.AddProperty(oPopPortProp)
            ' Each matching item gets its own new PropertySpec carrying the same value. For
            ' example, if components 0, 3 and 5 share cavity "A", one lookup at index 0 flags all
            ' three, and the check above then skips indices 3 and 5.
            For iLoopCmpNet As Integer = ILoopCmp To (hydSysComp.Count - 1)
                If CType(hydSysComp(iLoopCmpNet).ModelData.Item("CavityName"), HyDrawSystem.PropertySpec).Value = strCavityName Then
                    Dim isFP1 As New HyDrawSystem.PropertySpec
                    isFP1.InternalName = "IsFootPrint"
                    isFP1.Name = "Is FootPrint"
                    isFP1.Displayable = True
                    isFP1.Value = oPopPortProp.Value
                    hydSysComp(iLoopCmpNet).InternalProperties.AddProperty(isFP1)
                    isFP1 = Nothing
                End If
            Next iLoopCmpNet
            oPopPortProp = Nothing
        Next

        ' Ports follow the same once-per-name pattern. The two passes are independent, so a cavity
        ' name shared by a port and a component is queried once in each pass.
        Dim ICountOfPortInNetsTree As Integer = hydSysPort.Count - 1
        Dim ILoopPort As Integer

        For ILoopPort = 0 To ICountOfPortInNetsTree
            If hydSysPort(ILoopPort).InternalProperties.PropertyExists("IsFootPrint") Then
                Continue For
            End If
            Dim strCavityName As String = CType(hydSysPort(ILoopPort).ModelData.Item("CavityName"), HyDrawSystem.PropertySpec).Value
            Dim oPopPortProp As New HyDrawSystem.PropertySpec
            oPopPortProp.InternalName = "IsFootPrint"
            oPopPortProp.Name = "Is FootPrint"
            oPopPortProp.Displayable = True
            Try
                oPopPortProp.Value = CType(mdToolsCavityLib.IsFootPrint(strCavityName), String)
            Catch ex As System.Exception
                MsgBox(ex.GetType.ToString, , msgboxCaption)
                mdToolsCavityLib.CloseConn()
                Return False
            End Try
            hydSysPort(ILoopPort).InternalProperties.AddProperty(oPopPortProp)
            For iLoopPortNet As Integer = ILoopPort To (hydSysPort.Count - 1)
                If CType(hydSysPort(iLoopPortNet).ModelData.Item("CavityName"), HyDrawSystem.PropertySpec).Value = strCavityName Then
                    Dim isFP1 As New HyDrawSystem.PropertySpec
                    isFP1.InternalName = "IsFootPrint"
                    isFP1.Name = "Is FootPrint"
                    isFP1.Displayable = True
                    isFP1.Value = oPopPortProp.Value
                    hydSysPort(iLoopPortNet).InternalProperties.AddProperty(isFP1)
                    isFP1 = Nothing
                End If
            Next iLoopPortNet
            oPopPortProp = Nothing
        Next
        ' The connection is closed only after both passes finish.
        If mdToolsCavityLib Is Nothing = False Then
            mdToolsCavityLib.CloseConn()
            mdToolsCavityLib = Nothing
        End If
        Return True

    End Function

    ''' <summary>
    ''' Creates a fresh table on every call, so rows from an earlier pass never carry over. The
    ''' three columns are added without a type and therefore hold strings.
    ''' </summary>
    Private Sub AddColumnsToCavitiesDetailsTable()
        CavitiesDetailsTable = New System.Data.DataTable("CavitiesDetailsTable")
        CavitiesDetailsTable.Columns.Add("CavityName")
        CavitiesDetailsTable.Columns.Add("IsRoutable")
        CavitiesDetailsTable.Columns.Add("CavityType")
    End Sub

    ''' <summary>
    ''' Fills CavitiesDetailsTable with one row per port, component and orifice, in that order. When
    ''' the library is available, it then hands the table to the library's GetCavitiesAvailability.
    ''' It returns False only when that library step throws.
    ''' </summary>
    Private Function PopulateIsRoutableInCavitiesDetailsTable() As Boolean
        AddColumnsToCavitiesDetailsTable()
        Dim nRow As System.Data.DataRow
        Dim oPort As New HyDrawSystem.Port

        For Each oPort In hydSysPort

            nRow = CavitiesDetailsTable.NewRow()
            nRow(0) = CType(oPort.ModelData.Item("CavityName"), HyDrawSystem.PropertySpec).Value
            ' A port with cavity name "C1" becomes the row ("C1", "0", "0"). The same name gives
            ' ("C1", "0", "1") on a component and ("C1", "0", "2") on an orifice. Duplicate names
            ' give duplicate rows.
            nRow(1) = 0     'Default value of status is 0
            nRow(2) = 0
            CavitiesDetailsTable.Rows.Add(nRow)

        Next

        Dim oCmp As New HyDrawSystem.Component
        For Each oCmp In hydSysComp

            nRow = CavitiesDetailsTable.NewRow()
            nRow(0) = CType(oCmp.ModelData.Item("CavityName"), HyDrawSystem.PropertySpec).Value
            nRow(1) = 0     'Default value of status is 0
            nRow(2) = 1
            CavitiesDetailsTable.Rows.Add(nRow)
        Next

        Dim ObjOrifice As New HyDrawSystem.Component
        For Each ObjOrifice In hydSysOrifice

            nRow = CavitiesDetailsTable.NewRow()
            nRow(0) = CType(ObjOrifice.ModelData.Item("CavityName"), HyDrawSystem.PropertySpec).Value
            nRow(1) = 0     'Default value of status is 0
            nRow(2) = 2
            CavitiesDetailsTable.Rows.Add(nRow)

        Next

        ' Without the library, every row keeps status "0".
        If IsMDToolsLibAvail = True Then
            Dim mdToolsCavityLib As CavityLibrary = Nothing
            Try
                mdToolsCavityLib = New CavityLibrary(MDToolsLibraryPath, objManifoldHI.LengthUnit)
                mdToolsCavityLib.GetCavitiesAvailability(CavitiesDetailsTable)
            Catch ex As System.Exception
                MsgBox(resManager.GetString("UnableToFetchCavitiesAvailabilityFromMdtoolsCavityLibrary"), , msgboxCaption)
                Return False
            Finally
                If mdToolsCavityLib Is Nothing = False Then
                    mdToolsCavityLib.CloseConn()
                    mdToolsCavityLib = Nothing
                End If
            End Try
        End If
        Return True
    End Function

    ''' <summary>
    ''' Item order matters: index 0 is "All" and indices 1 to 6 are the six faces, all localized.
    ''' The list starts hidden.
    ''' </summary>
    Private Sub PopulatePreferaedFace()
        oFaceListBox.Items.Clear()
        oFaceListBox.Items.Add(resManager.GetString("All"))
        oFaceListBox.Items.Add(resManager.GetString("Front"))
        oFaceListBox.Items.Add(resManager.GetString("Top"))
        oFaceListBox.Items.Add(resManager.GetString("Bottom"))
        oFaceListBox.Items.Add(resManager.GetString("LeftMDTools"))
        oFaceListBox.Items.Add(resManager.GetString("RightMDTools"))
        oFaceListBox.Items.Add(resManager.GetString("BackMDTools"))

        oFaceListBox.Visible = False
    End Sub

    ''' <summary>
    ''' Joins the checked face names with commas, in list order, and makes that string the only item
    ''' of the PreferaedFace column. With Top and Bottom checked the result is "Top,Bottom"; with
    ''' nothing checked it is a single empty item. The stored text follows the UI language because
    ''' the names are localized.
    ''' </summary>
    Private Sub UpdateFaceSelectText()
        Dim Fas1 As Object
        StrFaceSelect = String.Empty
        For Each Fas1 In oFaceListBox.CheckedItems
            If StrFaceSelect = "" Then
                StrFaceSelect += Fas1.ToString
            Else
                StrFaceSelect += "," & Fas1.ToString
            End If
        Next Fas1
        PreferaedFace.Items.Clear()
        PreferaedFace.Items.Add(StrFaceSelect)
    End Sub

    ''' <summary>
    ''' Reads the QMUserDataAppName xrecord from the extension dictionary of the named objects
    ''' dictionary and returns its text. It returns an empty string when there is no extension
    ''' dictionary or when any read throws, because the Catch aborts the transaction and the value
    ''' stays empty.
    ''' </summary>
    Private Function ReadManifoldProperties() As String
        'Open the NOD in the database for read
        Dim resBufMFGCart As String = String.Empty
        Dim trans As Autodesk.AutoCAD.DatabaseServices.Transaction = acDoc.TransactionManager.StartTransaction()
        Using (trans)
            Try
                Dim masterDict As Autodesk.AutoCAD.DatabaseServices.DBDictionary
                masterDict = acDoc.Database.NamedObjectsDictionaryId.GetObject(Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                Dim extDictID As Autodesk.AutoCAD.DatabaseServices.ObjectId = masterDict.ExtensionDictionary()
                If Not extDictID.IsNull Then
                    Dim sysAppDict As Autodesk.AutoCAD.DatabaseServices.DBDictionary
                    sysAppDict = extDictID.GetObject(Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                    resBufMFGCart = ReadDictionary(sysAppDict, QMUserDataAppName)
                End If
                ' Commit is reached only when every read succeeded. Objects are opened for read
                ' only, so commit and abort both leave the drawing unchanged.
                trans.Commit()
            Catch ex As System.Exception
                trans.Abort()
            End Try
        End Using

        Return resBufMFGCart
    End Function

    ''' <summary>
    ''' Must run inside an open transaction, because the ObjectId.GetObject calls here use the top
    ''' transaction. It has no error handling of its own: any exception, such as one from GetAt,
    ''' goes up to ReadManifoldProperties, whose Catch turns it into an empty result.
    ''' </summary>
    Private Function ReadDictionary(ByVal DictionaryIn As Autodesk.AutoCAD.DatabaseServices.DBDictionary, ByVal XRecordName As String) As String
        Dim resBuf As String = String.Empty
        Dim XRec As Autodesk.AutoCAD.DatabaseServices.Xrecord = DictionaryIn.GetAt(XRecordName).GetObject(Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
        Dim XrecData As Autodesk.AutoCAD.DatabaseServices.ResultBuffer = XRec.Data
        resBuf = GetStrFromBuffer(XrecData)
        Return resBuf
    End Function

End Class
