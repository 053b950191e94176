Imports System.Math
Imports System.Text
Imports System.Configuration
Imports System.IO
Imports HyDrawSystem
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime.Exception
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Windows
Imports System.Globalization
Imports System.Threading
Imports ObvaRia
Imports VelviNex
Imports System.Data


Partial Public Class ExportToMDTools
    Inherits System.Windows.Forms.UserControl


#Region "Member Variables and Constants"

#End Region

    ''' <summary>
    ''' Both the submit and export buttons use this handler. They share the same validation and XML
    ''' build, and only the last step depends on which button raised the event. Every early exit
    ''' re-enables the control, resets the cursor and hides the status message, so any new exit path
    ''' must do the same.
    ''' </summary>
    Private Sub SbmtAutoDesgBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SbmtAutoDesgBtn.Click, BtnExport.Click
        ' The thread culture is set to de-DE only long enough to read its decimal separator, a
        ' comma, into Manifold. The user's culture and UI culture are then restored at once, and
        ' the separator is set again from the restored culture just before the XML is written.
        Dim usEnglishCultureInfo As New Globalization.CultureInfo("de-DE")
        Dim _TempCurrentCultureInfo As System.Globalization.CultureInfo = Nothing
        Dim _TempCurrentUICultureInfo As System.Globalization.CultureInfo = Nothing

        _TempCurrentCultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        _TempCurrentUICultureInfo = Threading.Thread.CurrentThread.CurrentUICulture

        Threading.Thread.CurrentThread.CurrentCulture = usEnglishCultureInfo
        Threading.Thread.CurrentThread.CurrentUICulture = usEnglishCultureInfo
        Manifold.DecimalSeparatorForOutPut = Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator
        Threading.Thread.CurrentThread.CurrentCulture = _TempCurrentCultureInfo
        Threading.Thread.CurrentThread.CurrentUICulture = _TempCurrentUICultureInfo

        Dim isCommitTransaction As Boolean = True
        Dim isSubmitCompleted As Boolean = False
        Dim _ErrorMessage As String
        Dim isValidated As Boolean

        Dim mdtoolsValidation As Boolean
        Dim xmlDataPopulator As Object = New IxmeMex.XmlDataPopulator

        ' Disabling the control keeps a second click from starting another run while this one is
        ' still going.
        Me.Enabled = False
        Dim objhyd_Command As HyDrawCAD_CommonFunction.CCommand
        objhyd_Command = New HyDrawCAD_CommonFunction.CCommand
        objhyd_Command.ShowStatusMessage(resManager.GetString("ValidatingInput"))
        ' The repeated DoEvents calls let the status message and the disabled state paint before
        ' validation takes over the UI thread.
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

        isValidated = validation()
        If Not isValidated Then
            Me.Enabled = True
            Me.Cursor = Cursors.Default
            objhyd_Command.HideStausMessage()
            Exit Sub
        End If

        ' mdtoolsValidation starts False, so outside MDToolsMode the handler ends here even when
        ' validation passed.
        mdtoolsValidation = False
        If MDToolsMode Then
            mdtoolsValidation = ValidationOfMDToolscavities()
        End If
        If Not mdtoolsValidation Then
            Me.Enabled = True
            Me.Cursor = Cursors.Default
            objhyd_Command.HideStausMessage()
            Exit Sub
        End If


        ' Both the duplicate item ID check and the net list check always run, so the user sees
        ' every problem at once. With messages A and B the box shows A, a line break, then B; with
        ' only B it shows B alone.
        _ErrorMessage = ChkForSameItemID()
        Dim netListError As String = ChkNetList()

        If _ErrorMessage <> String.Empty Then
            If netListError <> String.Empty Then
                _ErrorMessage = _ErrorMessage + Environment.NewLine + netListError
            End If
        Else
            If netListError <> String.Empty Then
                _ErrorMessage = netListError
            End If
        End If


        If _ErrorMessage <> String.Empty Then
            MsgBox(resManager.GetString("FixTheFollowingErrorAndResubmit") + System.Environment.NewLine + System.Environment.NewLine + _ErrorMessage, MsgBoxStyle.OkOnly, msgboxCaption)
            Me.Enabled = True
            Me.Cursor = Cursors.Default
            objhyd_Command.HideStausMessage()
            Exit Sub
        End If

        ' Emboss texts are cleared first because the cavity steps below add one for each stamped
        ' symbol, and a second run would otherwise add them twice.
        Manifold.RemoveAllEmbossTexts()
        SaveEnvelopeAngle()

        If Not SubmitDesignSaveFaceConst() Then
            objhyd_Command.HideStausMessage()
            Me.Enabled = True
            Me.Cursor = Cursors.Default
            Exit Sub
        End If

        ' Cavities for components, ports and orifices are filled before the constraint pass. That
        ' pass looks cavities up by component ID and rewrites names with their FootPrintID values,
        ' so it needs them in place.
        addComponentCavity()
        addPortsCavity()

        'Add  Orifice Cavity
        addOrificeCavity()

        'Update the constrained cavity name WRT to componentid
        AddCavityCavityConstraints(hydSysPort)
        AddCavityCavityConstraints(hydSysComp)

        PopulatePageSheet()
        PopulateManifoldProperties()

        Manifold.WallthicknessInSameNet = mvarWallSameNet
        Manifold.NoseToSidePortClearance = mvarWallNoseToSide
        Manifold.CavitySinkIncrement = mvarLSSinkIncrement

        ' Old cross pilot connections are dropped so that only the ones AddCrossPilotData adds now
        ' remain. That step runs when either cross pilot connections or angle holes are on, and if
        ' it fails the export ends.
        Manifold.RemoveAllCrossPilotConnections()
        'Moved here to add Hole data before processing the cross pilot data
        If mvarUseCrossPilotConnection = True Or mvarUseangleHole = True Then
            'Populates crosspilot connection 
            Dim isCrossPilotDataAdded As Boolean
            isCrossPilotDataAdded = AddCrossPilotData()
            If Not isCrossPilotDataAdded Then
                objhyd_Command.HideStausMessage()
                Me.Enabled = True
                Me.Cursor = Cursors.Default
                Exit Sub
            End If
        End If
        'Updates cavity name
        UpdateOrificeCavityName()

        SaveQMDataToComponentPortAndOrificesymbol()
        setDesignUnits()


        'Saves Design default setting to database
        If MDToolsMode = True Then
            ' Design defaults are stored only in MDToolsMode; other modes skip this save.
            SaveDesignDefaultSettings()
        End If
        'Sets the Mdtools cost factors for the xml file
        Manifold.CostFactorBlockSize = 100.0
        Manifold.CostFactorDrillLength = 10.0
        ' The default is three axes. With angle holes the value becomes three fields separated by
        ' semicolons: 5 when compound angles are allowed or 4 when they are not, then 1 if angle
        ' holes are kept to pilot and drain lines, then 1 if the X port may be angled. For
        ' example, angle holes on, compound angles off, all lines allowed and the X port angled
        ' gives 4;0;1.
        Manifold.NumberOfAxis = 3
        If mvarUseangleHole Then
            If Not mvarNoCompoundAngle Then
                If mvarUseangleHoleForPilotNDrainOnly Then
                    If mvarUseXPortAtAngle Then
                        Manifold.NumberOfAxis = "5;1;1"
                    Else
                        Manifold.NumberOfAxis = "5;1;0"
                    End If
                Else
                    If mvarUseXPortAtAngle Then
                        Manifold.NumberOfAxis = "5;0;1"
                    Else
                        Manifold.NumberOfAxis = "5;0;0"
                    End If
                End If
            Else
                If mvarUseangleHoleForPilotNDrainOnly Then
                    If mvarUseXPortAtAngle Then
                        Manifold.NumberOfAxis = "4;1;1"
                    Else
                        Manifold.NumberOfAxis = "4;1;0"
                    End If
                Else
                    If mvarUseXPortAtAngle Then
                        Manifold.NumberOfAxis = "4;0;1"
                    Else
                        Manifold.NumberOfAxis = "4;0;0"
                    End If
                End If
            End If
        End If

        Manifold.DecimalSeparatorForOutPut = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator

        ' The model is written to the user's application data folder as DWGNumber plus _Rev1.xml,
        ' so drawing M100 gives M100_Rev1.xml. tmpxmlPath rebuilds the same path for the steps
        ' that follow.
        Manifold.WriteToXML(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) + "\" + Manifold.DWGNumber + "_Rev1.xml")

        Dim tmpxmlPath As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) + "\" + Manifold.DWGNumber + "_Rev1.xml"
        If MDToolsMode Then
            objhyd_Command.UpdateStausMessage(resManager.GetString("PopulatingDataFromMdtoolsLibrary"))
            ' The library folder gets a trailing backslash if it lacks one. The inch or millimetre
            ' database is then chosen by a case-insensitive test of LengthUnit against INCH, and
            ' any other unit uses the mm file. For example, folder Lib with unit inch gives
            ' Lib\InchVESTMDToolsLibrary.mdb inside the ACE connection string.
            Dim localstr As String = MDToolsLibraryPath
            If Not localstr.EndsWith("\") Then
                localstr = localstr + "\"
            End If

            Dim libraryDbPath As String = String.Empty
            If Manifold.LengthUnit.ToUpper = "INCH" Then
                libraryDbPath = localstr & "InchVESTMDToolsLibrary.mdb"
            Else
                libraryDbPath = localstr & "mmVESTMDToolsLibrary.mdb"
            End If

            ' Create the ConnectionString used to connect to the library database
            ' through the ACE OLE DB provider.
            libraryDbPath = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source =  " + libraryDbPath

            Dim ErrMsg As String = String.Empty
            If xmlDataPopulator.AddDataToPartialXml(tmpxmlPath, ErrMsg, libraryDbPath) = False Then
                MsgBox(ErrMsg, MsgBoxStyle.Information, resManager.GetString("PopulatingInputXml"))
                objhyd_Command.HideStausMessage()
                Me.Enabled = True
                Me.Cursor = Cursors.Default
                Exit Sub
            End If

            ' This step reopens the written file and writes it back with the library drills and
            ' material sections, so it must run after the file exists. On failure, ErrMsg carries
            ' the reason shown to the user.
            If Not AddMaterialXSectionsAndDrills(tmpxmlPath, ErrMsg) Then
                MsgBox(ErrMsg, MsgBoxStyle.Information, resManager.GetString("MaterialXSectionsAndDrills"))
                objhyd_Command.HideStausMessage()
                Me.Enabled = True
                Me.Cursor = Cursors.Default
                Exit Sub
            End If


        End If

        ' The sender's name picks the export path. Exporting copies the temporary file to a place
        ' the user chooses and ends here without submitting, leaving the temporary file where it
        ' is.
        If sender.Name = BtnExport.Name Then
            objhyd_Command.UpdateStausMessage(resManager.GetString("ExportingInputAsAFile"))
            ExportFileAsXML(tmpxmlPath)
            objhyd_Command.HideStausMessage()
            Me.Enabled = True
            Me.Cursor = Cursors.Default
            Exit Sub
        End If


        objhyd_Command.UpdateStausMessage(resManager.GetString("SubmittingToQuickmanifolds"))
        Dim errorstring As String = ""

        Try
            Dim fs As FileStream = New FileStream(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) + "\" + Manifold.DWGNumber + "_Rev1.xml", FileMode.Open)
            Dim b(fs.Length - 1) As Byte
            fs.Read(b, 0, fs.Length)

            fs.Close()

            If IO.File.Exists(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) + "\" + Manifold.DWGNumber + "_Rev1.xml") Then
                IO.File.Delete(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) + "\" + Manifold.DWGNumber + "_Rev1.xml")
            End If

            isSubmitCompleted = False
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            objhyd_Command.HideStausMessage()
            ProcessServiceException(ex)
            isSubmitCompleted = True
        End Try

        If Not isCommitTransaction Then
            errorstring = resManager.GetString("ErrorInDesign") + errorstring
            MsgBox(errorstring, MsgBoxStyle.OkOnly, msgboxCaption)

            objhyd_Command.HideStausMessage()
            Me.Enabled = True
            Me.Cursor = Cursors.Default
            Exit Sub
        End If


        ' isSubmitCompleted is set True only in the catch above, after ProcessServiceException has
        ' reported the problem. So True ends quietly, while False shows the success message.
        If isSubmitCompleted Then
            objhyd_Command.HideStausMessage()
            Me.Enabled = True
            Me.Cursor = Cursors.Default
            Exit Sub
        Else
            Dim message As String = resManager.GetString("YourJobHasBeenSubmittedSuccessfully")
            MsgBox(message, MsgBoxStyle.OkOnly, msgboxCaption)
            objhyd_Command.HideStausMessage()
            Me.Enabled = True
            Me.Cursor = Cursors.Default
        End If

    End Sub

    ''' <summary>
    ''' Rewrites each item's first cavity constraint so that it names the partner cavity by
    ''' footprint ID instead of component ID. The text is split on the pipe sign, and the result is
    ''' stored on the item's own cavity; for example C12|X, where C12's cavity has footprint FP7,
    ''' becomes FP7|X. Entries without a pipe sign are left alone. The parameter is late bound so
    ''' that it accepts both the port and the component collections.
    ''' </summary>
    Private Sub AddCavityCavityConstraints(ByVal PortsOrComponents As Object)
        Dim port As HyDrawSystem.ComponentBase
        For Each port In PortsOrComponents
            Dim strCompId As String = port.Symbol.ItemID.Value
            Dim updatedName As String = String.Empty
            updatedName = port.InternalProperties.Item("Constraint_W_Cavity_ID1").Value
            If updatedName <> String.Empty Then
                Dim oldcavName() As String = updatedName.Trim.Split("|")
                If oldcavName.Length > 1 Then
                    Try
                        ' The first field is taken as a component ID. Its cavity's FootPrintID
                        ' replaces every occurrence of that text in the string, not only the first
                        ' field. An AutoCAD exception here skips the entry.
                        Dim newcavName As String = Manifold.GetCavityByComponentID(oldcavName(0)).FootPrintID
                        updatedName = updatedName.Replace(oldcavName(0), newcavName)
                        Manifold.GetCavityByComponentID(strCompId).ConstrainedWithCavity1 = updatedName
                    Catch exp As Autodesk.AutoCAD.Runtime.Exception
                        ' not possible
                    End Try
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Offers the temporary file under a name without _Rev1, so M100_Rev1.xml is suggested as
    ''' M100.xml, and copies it to the chosen path. Cancelling returns without copying. Because the
    ''' dialog already asks before overwriting, File.Copy is allowed to replace the target. On a
    ''' copy error the message is shown and the cursor is left for the caller, which resets it.
    ''' </summary>
    Private Sub ExportFileAsXML(ByVal FilePath As String)
        Dim fileInf As New FileInfo(FilePath)
        Dim saveXML As New System.Windows.Forms.SaveFileDialog
        saveXML.FileName = fileInf.Name.Replace("_Rev1.xml", ".xml")
        Dim strFilter As String = resManager.GetString("InputFile")
        saveXML.Filter = strFilter & " (" & fileInf.Extension & ")|*" & fileInf.Extension
        saveXML.CheckPathExists = True
        saveXML.OverwritePrompt = True
        saveXML.Title = resManager.GetString("SaveInputFile")
        saveXML.RestoreDirectory = True

        If saveXML.ShowDialog = System.Windows.Forms.DialogResult.OK Then
        Else
            Exit Sub
        End If

        Me.Cursor = Cursors.WaitCursor
        Try
            File.Copy(FilePath, saveXML.FileName, True)
        Catch ex As System.Exception
            MsgBox(resManager.GetString("FollowingErrorOccurredWhileSavingTheFile") & System.Environment.NewLine & ex.Message, MsgBoxStyle.OkOnly, msgboxCaption)
            Exit Sub
        End Try

        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Loads the written file into a fresh model, adds the library drills and then the material
    ''' sections, and writes the file back only when both steps succeed. When either step fails, its
    ''' message is kept after a general could-not-be-generated line. When the file cannot be read,
    ''' False is returned and the message is left as it was.
    ''' </summary>
    Private Function AddMaterialXSectionsAndDrills(ByVal filePath As String, ByRef LocalCompleteValidationString As String) As Boolean
        Dim isXmlGenerated As Object = False
        Dim tmpManifoldObj As PrideLia.Manifold = New PrideLia.Manifold
        If tmpManifoldObj.ReadFromXML(filePath) Then
            'Retrieve data from xml and populate drills
            Dim drillDiameterListName As String = tmpManifoldObj.DrillDiaListName
            Dim materialName As String = tmpManifoldObj.MaterialXSectionListName

            If AddDrillDiameters(tmpManifoldObj, drillDiameterListName, LocalCompleteValidationString) Then
                If AddMaterialXSections(tmpManifoldObj, materialName, LocalCompleteValidationString) Then
                    tmpManifoldObj.WriteToXML(filePath)
                    isXmlGenerated = True
                Else
                    LocalCompleteValidationString = resManager.GetString("InputXmlCouldNotBeGenerated") & Environment.NewLine & LocalCompleteValidationString
                End If
            Else
                LocalCompleteValidationString = resManager.GetString("InputXmlCouldNotBeGenerated") & Environment.NewLine & LocalCompleteValidationString
            End If
        End If

        Return isXmlGenerated
    End Function

    ''' <summary>
    ''' Replaces the model's drills with every drill tool in the library for the model's length
    ''' unit. Each drill is named from its diameter and maximum depth, so a tool of diameter 6.8 and
    ''' depth 120 becomes D:6.8|L:120. A drill that AddDrill rejects is skipped without a message,
    ''' and success needs only a non-empty tool list. Once the library has opened, Finally closes
    ''' its connection on every path.
    ''' </summary>
    Private Function AddDrillDiameters(ByRef manifoldBlock As PrideLia.Manifold, ByVal drillDiameterListName As String, ByRef LocalCompleteValidationString As String) As Boolean
        Dim isSuccessful As Boolean = False
        Dim toolLib As GarsaVan.ToolLibrary
        Try
            toolLib = New GarsaVan.ToolLibrary(MDToolsLibraryPath, manifoldBlock.LengthUnit)
        Catch e As Autodesk.AutoCAD.Runtime.Exception
            LocalCompleteValidationString = resManager.GetString("UnableToPopulateDrillToolsInInputPleaseCheckTheSpecifiedLibraryPath")
            toolLib = Nothing
            Return isSuccessful
        End Try

        Dim tools() As GarsaVan.ToolLibrary.VESTTool = Nothing
        Try

            toolLib.GetTools(GarsaVan.ToolLibrary.VestToolType.VestDrillTool, tools)
            ' Existing drills are removed before the tool list is checked, so an empty library
            ' leaves the model with no drills.
            manifoldBlock.RemoveAllDrills()
            If tools.Length > 0 Then
                For Each t As GarsaVan.ToolLibrary.VESTTool In tools
                    Dim toolName As String = "D:" & t.Dia & "|L:" & t.maxDepth
                    Try
                        manifoldBlock.AddDrill(toolName, t.Dia, t.maxDepth, String.Empty, String.Empty, String.Empty)
                    Catch ex As System.ArgumentException

                    Catch exp As Autodesk.AutoCAD.Runtime.Exception

                    End Try
                Next
                isSuccessful = True
            Else
                LocalCompleteValidationString = resManager.GetString("NoDrillToolWasFoundPleasePopulateTheToolsLibrary")
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            LocalCompleteValidationString = resManager.GetString("UnableToPopulateDrillToolsInInputPleaseCheckTheSpecifiedLibraryPath")
        Finally
            If Not toolLib Is Nothing Then
                toolLib.CloseConn()
                toolLib = Nothing
            End If
        End Try
        Return isSuccessful
    End Function

    ''' <summary>
    ''' A material name of {NONE}, in any case, clears the block material and its sections and
    ''' counts as success. Otherwise the sections for that material are read from the library, and
    ''' the material name is set and old sections removed before the list is checked. An empty list
    ''' therefore leaves the name set with no sections and returns False without a new message.
    ''' </summary>
    Private Function AddMaterialXSections(ByRef manifoldBlock As PrideLia.Manifold, ByVal materialName As String, ByRef LocalCompleteValidationString As String) As Boolean
        Dim isSuccessful As Boolean = False
        If materialName.ToUpper = "{NONE}" Then
            manifoldBlock.RemoveAllMaterialXSections()
            manifoldBlock.BlockMaterial = String.Empty
            isSuccessful = True
        Else
            Dim mtrLib As GarsaVan.MaterialLibrary = Nothing
            Try
                mtrLib = New GarsaVan.MaterialLibrary(MDToolsLibraryPath, manifoldBlock.LengthUnit)
                Dim xsectionList() As GarsaVan.MaterialXSection = Nothing
                mtrLib.PopulateXSectionList(materialName, xsectionList)
                manifoldBlock.BlockMaterial = materialName
                manifoldBlock.RemoveAllMaterialXSections()

                If xsectionList.Length > 0 Then
                    For Each x As GarsaVan.MaterialXSection In xsectionList
                        Try
                            ' Each section is added from its two sides. A section that raises an
                            ' AutoCAD exception is skipped, and the rest are still added.
                            manifoldBlock.AddMaterialXSection(x.Side1, x.Side2)
                        Catch ex As Autodesk.AutoCAD.Runtime.Exception
                            ' Nothing 
                        End Try
                    Next
                    isSuccessful = True
                End If
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                LocalCompleteValidationString = resManager.GetString("UnableToPopulateMaterialXSectionsInInputPleaseCheckTheSpecifiedLibraryPath")
            Finally
                If Not mtrLib Is Nothing Then
                    mtrLib.CloseConn()
                    mtrLib = Nothing
                End If
            End Try
        End If

        Return isSuccessful
    End Function

    ''' <summary>
    ''' Gives the mounting hole group a BH cavity of unit diameter and depth when there is at least
    ''' one hole. With no holes the group is left unchanged.
    ''' </summary>
    Private Sub addcavityToMountingHole()
        Dim NoOfHoles As Integer = MountingHole.NoOfHoles
        If NoOfHoles > 0 Then
            Dim hamcav_MH As PrideLia.Cavity = New PrideLia.Cavity
            hamcav_MH.CavityID = System.Guid.NewGuid().ToString
            hamcav_MH.CavityName = "BH"
            hamcav_MH.Circle0Dia = 1
            hamcav_MH.Circle0Depth = 1
            hamcav_MH.Circle0Angle = 59
            hamcav_MH.CavityType = "BH"
            MountingHole.CCavity = hamcav_MH
            hamcav_MH = Nothing
        End If
        Exit Sub
    End Sub

    ''' <summary>
    ''' Copies each orifice symbol's name, outline and face constraints onto the cavity found by its
    ''' CavityGUID, and tags that cavity as ORIFICE PLUG. Orifice cavities are always marked as
    ''' non-footprint, so they get the CV type and application name. Non-empty stamping text becomes
    ''' an emboss text attached to the cavity's CavityID; empty text adds nothing.
    ''' </summary>
    Private Sub addOrificeCavity()

        Dim OrificeIndex As Integer
        For OrificeIndex = 0 To hydSysOrifice.Count - 1

            Dim blockGUID As String
            blockGUID = hydSysOrifice(OrificeIndex).ModelData.Item("CavityGUID").Value

            Manifold.GetCavityByCavityID(blockGUID).CavityName = hydSysOrifice(OrificeIndex).ModelData.Item("CavityName").Value
            Manifold.GetCavityByCavityID(blockGUID).AssemblyEnvelopDimensions = hydSysOrifice(OrificeIndex).InternalProperties.Item("ComponentOutline").Value
            Manifold.GetCavityByCavityID(blockGUID).FacePreference = hydSysOrifice(OrificeIndex).InternalProperties.Item("FaceConstraints").Value
            Manifold.GetCavityByCavityID(blockGUID).IsFootPrint = False
            Manifold.GetCavityByCavityID(blockGUID).Free10 = "ORIFICE PLUG"

            ' Footprint Only Properties
            If Manifold.GetCavityByCavityID(blockGUID).IsFootPrint Then
                Manifold.GetCavityByCavityID(blockGUID).FPEnvelopeAngle = hydSysOrifice(OrificeIndex).InternalProperties.Item("FPEnvelopeAngle").Value
                Dim stampingText As String = hydSysOrifice(OrificeIndex).InternalProperties.Item("StampingText").Value
                If stampingText = String.Empty Then
                    'Do nothing
                Else
                    Dim tmpEmbossText As PrideLia.EmbossText = New PrideLia.EmbossText
                    tmpEmbossText.Text = stampingText
                    tmpEmbossText.AttachedCavityID = Manifold.GetCavityByCavityID(blockGUID).CavityID
                    Me.Manifold.AddEmbossText(tmpEmbossText)
                End If
            Else
                'Cavity Only Properties
                Manifold.GetCavityByCavityID(blockGUID).CavityType = "CV"
                Manifold.GetCavityByCavityID(blockGUID).PortApplicationName = "CV"
                Dim stampingText As String = hydSysOrifice(OrificeIndex).InternalProperties.Item("StampingText").Value
                If stampingText = String.Empty Then
                    'Do nothing
                Else
                    Dim tmpEmbossText As PrideLia.EmbossText = New PrideLia.EmbossText
                    tmpEmbossText.Text = stampingText
                    tmpEmbossText.AttachedCavityID = Manifold.GetCavityByCavityID(blockGUID).CavityID
                    Me.Manifold.AddEmbossText(tmpEmbossText)
                End If
            End If
        Next
        Return
    End Sub

    ''' <summary>
    ''' Copies each component symbol's settings onto the cavity found by its CavityGUID and collects
    ''' each component's block reference ID into a new ManifoldLists. The block references are
    ''' opened through one transaction. An AutoCAD exception aborts it and ends the loop, so later
    ''' components are not handled. The cavity edits are made on Manifold, not through the
    ''' transaction, so the abort does not undo them.
    ''' </summary>
    Private Sub addComponentCavity()
        Dim ComponentIndex As Integer
        hydInsertSymb = New SymbolProperty(acDoc)
        ManifoldLists = New ObjectIdCollection
        Dim tm As Autodesk.AutoCAD.DatabaseServices.Transaction = acDoc.Database.TransactionManager.StartTransaction
        Try

            For ComponentIndex = 0 To hydSysComp.Count - 1

                Dim blockGUID As String
                blockGUID = hydSysComp(ComponentIndex).ModelData.Item("CavityGUID").Value

                ' Solenoid valve cavities are marked as not sinkable; all other cavities keep
                ' their current setting.
                If isSolenoidValve(hydSysComp(ComponentIndex).ComponentType) Then
                    Manifold.GetCavityByCavityID(blockGUID).IsSinkable = False
                End If

                ' UseMaxPortDia is applied only when the property exists and is not blank. Its
                ' text is converted with CType, so values such as True or False are expected;
                ' other text raises an InvalidCastException, which the AutoCAD catch does not
                ' handle.
                If hydSysComp(ComponentIndex).InternalProperties.PropertyExists("UseMaxPortDia") Then
                    If (hydSysComp(ComponentIndex).InternalProperties.Item("UseMaxPortDia").Value.Trim() <> String.Empty) Then
                        Manifold.GetCavityByCavityID(blockGUID).UseMaxPortDiameter = CType(hydSysComp(ComponentIndex).InternalProperties.Item("UseMaxPortDia").Value, Boolean)
                    End If
                End If

                Manifold.GetCavityByCavityID(blockGUID).CavityName = hydSysComp(ComponentIndex).ModelData.Item("CavityName").Value
                Manifold.GetCavityByCavityID(blockGUID).AssemblyEnvelopDimensions = hydSysComp(ComponentIndex).InternalProperties.Item("ComponentOutline").Value
                Manifold.GetCavityByCavityID(blockGUID).FacePreference = hydSysComp(ComponentIndex).InternalProperties.Item("FaceConstraints").Value
                ' A blank IsFootPrint counts as False, and any other text is converted to Boolean.
                ' The result chooses the footprint branch, which takes the envelope angle, or the
                ' cavity branch, which sets type CV.
                If hydSysComp(ComponentIndex).InternalProperties.Item("IsFootPrint").Value.Trim() = String.Empty Then
                    Manifold.GetCavityByCavityID(blockGUID).IsFootPrint = False
                Else
                    Manifold.GetCavityByCavityID(blockGUID).IsFootPrint = hydSysComp(ComponentIndex).InternalProperties.Item("IsFootPrint").Value
                End If
                Manifold.GetCavityByCavityID(blockGUID).ConstrainedWithEdge1 = hydSysComp(ComponentIndex).InternalProperties.Item("Constraint_W_Edge1").Value
                Manifold.GetCavityByCavityID(blockGUID).ConstrainedWithEdge2 = hydSysComp(ComponentIndex).InternalProperties.Item("Constraint_W_Edge2").Value


                ' Footprint Only Properties
                If Manifold.GetCavityByCavityID(blockGUID).IsFootPrint Then
                    Manifold.GetCavityByCavityID(blockGUID).FPEnvelopeAngle = hydSysComp(ComponentIndex).InternalProperties.Item("FPEnvelopeAngle").Value
                    Dim stampingText As String = hydSysComp(ComponentIndex).InternalProperties.Item("StampingText").Value
                    If stampingText = String.Empty Then
                        'Do nothing
                    Else
                        Dim tmpEmbossText As PrideLia.EmbossText = New PrideLia.EmbossText
                        tmpEmbossText.Text = stampingText
                        tmpEmbossText.AttachedCavityID = Manifold.GetCavityByCavityID(blockGUID).CavityID
                        Me.Manifold.AddEmbossText(tmpEmbossText)
                    End If
                Else
                    'Cavity Only Properties
                    Manifold.GetCavityByCavityID(blockGUID).CavityType = "CV"
                    Manifold.GetCavityByCavityID(blockGUID).PortApplicationName = "CV"
                    Dim stampingText As String = hydSysComp(ComponentIndex).InternalProperties.Item("StampingText").Value
                    If stampingText = String.Empty Then
                        'Do nothing
                    Else
                        Dim tmpEmbossText As PrideLia.EmbossText = New PrideLia.EmbossText
                        tmpEmbossText.Text = stampingText
                        tmpEmbossText.AttachedCavityID = Manifold.GetCavityByCavityID(blockGUID).CavityID
                        Me.Manifold.AddEmbossText(tmpEmbossText)
                    End If
                End If

                ' ShapeID is resolved to its block reference inside tm, and that reference's
                ' ObjectId is added to ManifoldLists.
                Dim blockRef As BlockReference = GetEntityFromHandle(tm, hydSysComp(ComponentIndex).Symbol.ShapeID)
                ManifoldLists.Add(blockRef.ObjectId)
            Next
            ' Commit runs only after every component has been visited. Finally disposes the
            ' transaction on every path, including exceptions the catch does not handle.
            tm.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            tm.Abort()
        Finally
            tm.Dispose()
        End Try

        Return
    End Sub

End Class
