' Part of EditCavity that opens forms for mounting holes, cavity moves, angular connection holes
' and schematic-driven cavity insertion, and toggles envelope visibility. Most public entry points
' first check IsInitialised and silently return when it is False, then build a form or helper from
' the shared swApp, model and LengthUnit fields and hand control to it. Schematic insertion checks
' the component ID for duplicates, resolves a library name and then routes to an orifice form or
' the general insert form. Class_Terminate_Renamed releases the shared references.
#Region "Imports Directives"
Imports System.Runtime.InteropServices
Imports VESTCavityStructure985
Imports VelviNex
Imports Microsoft.VisualBasic.FileIO
Imports VESTSelect985
Imports VESTMDToolsSettings985
Imports VESTColorCavity985
Imports RalvoDor
Imports VestLocalization
Imports VESTReadCavityData985
Imports VESTReadCavityData985.Extensions.classes
Imports VESTCavityGraphics985
Imports VESTDRC985
Imports IxmeMex
Imports VESTCavityBrowser985
Imports VESTNetColor985
Imports VESTAssyEnvelope985
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports VESTEmbossText985
Imports FenleVio
Imports VESTORingGroove985
Imports VESTVirtualFeature985
#End Region

Partial Public Class EditCavity

#Region "Variable Declaration"
#Region "Private Variable Declaration"
#End Region

#Region "Public Variable Declaration"
#End Region

#End Region

#Region "Methods"
    Public Sub InsertMountingHoles()
        If IsInitialised = False Then Return
        frmInsetMHnew.SetResourceManager(resManager)
        ' GetInstance can return Nothing, in which case no form is shown and the call ends
        ' quietly.
        Dim otmp = frmInsetMHnew.GetInstance(swApp, model, LengthUnit)
        If otmp Is Nothing Then
            Return
        End If
        otmp.DisplayForm()
        otmp = Nothing
    End Sub

    ''' <summary>
    ''' Same flow as InsertMountingHoles, but the form is preloaded with the target cavity, hole
    ''' count, through flag, library option and distance before it is displayed.
    ''' </summary>
    Public Sub InsertMountingHolesHyDrawInterface(ByVal oCavity As Cavity, ByVal nHoles As Integer, ByVal IsThrough As Boolean, ByVal PopulateDataFromLibrary As Boolean, ByVal Dist As Double)
        If IsInitialised = False Then Return
        frmInsetMHnew.SetResourceManager(resManager)
        Dim otmp = frmInsetMHnew.GetInstance(swApp, model, LengthUnit)
        If otmp Is Nothing Then
            Return
        End If
        otmp.oMHoleCavity = oCavity
        otmp.NumberofMH = nHoles
        otmp.chkThrough.Checked = IsThrough
        otmp.PopulateDataFromLibrary = PopulateDataFromLibrary
        ' The Double is converted implicitly to text, so its format follows the current culture.
        otmp.txtDist.Text = Dist
        otmp.DisplayForm()
        otmp = Nothing
    End Sub

    Public Sub MoveCavity(Optional ByVal oCavityObjectCollection As Collection = Nothing)
        ' Errors before the blocking check jump to errHandler, which just exits; once inside the
        ' check, On Error Resume Next skips any failing statement instead.
        On Error GoTo errHandler
        'move a cavity
        Dim oFrmMove As frmMove
        If IsInitialised = False Then Return

        ' Work happens only when GetBlockingState is 0; otherwise the sub ends without a message.
        If model.GetBlockingState = 0 Then
            On Error Resume Next

            ' A supplied collection replaces the shared oCollection field, so it also becomes the
            ' selection seen by later calls that pass nothing.
            If oCavityObjectCollection Is Nothing Then
            Else
                oCollection = oCavityObjectCollection
            End If

            Dim oTemp
            If oCollection IsNot Nothing Then
                ' Only the last item is acted on. If the collection is empty, Item(0) fails,
                ' Resume Next skips the assignment and oTemp stays Nothing, which leads to the
                ' message below.
                oTemp = oCollection.Item(oCollection.Count)
            Else
                oTemp = Nothing
            End If
            If oTemp Is Nothing Then
                MsgBox(resManager.GetString("PreviousCommandIsStillActivePleaseWait"), MsgBoxStyle.Information, "MDTools")
                Exit Sub
            End If

            Dim ofeatureObj As Feature
            Dim oFaceObj As Face2
            ' A face selection opens the move form directly, with no suppression check.
            If TypeOf oCollection(oCollection.Count) Is Face2 Then
                oFaceObj = oCollection(oCollection.Count)
                oFrmMove = New frmMove(swApp, model, oFaceObj, LengthUnit)
                oFrmMove.Visible = False
                oFrmMove.ShowForm()
                oFrmMove = Nothing
                Exit Sub

            Else
                ' IsSuppressed2 returns one entry per configuration name passed; only the last
                ' entry is compared with "True".
                Dim objCavNamesTemp = oTemp.IsSuppressed2(swInConfigurationOpts_e.swThisConfiguration, model.GetConfigurationNames)
                If objCavNamesTemp(UBound(objCavNamesTemp)) = "True" Then
                    MsgBox(resManager.GetString("CannotMoveASuppressedCavity"), MsgBoxStyle.Information, "MDTools")
                    Exit Sub
                End If
                ofeatureObj = oCollection(oCollection.Count)
                oFrmMove = New frmMove(swApp, model, ofeatureObj, LengthUnit)
                oTemp = Nothing
                ofeatureObj = Nothing
            End If


            ' Reached only from the feature branch, since the face branch exits early.
            oFrmMove.Visible = False
            oFrmMove.ShowForm()
            oFrmMove = Nothing
        End If
        Exit Sub
errHandler:
        Exit Sub
    End Sub


    ''' <summary>
    ''' Clears the shared references so the application, document and layout objects are no longer
    ''' held by this instance.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()

        oCollection = Nothing
        swApp = Nothing
        model = Nothing

        oLayoutVariables = Nothing
    End Sub
    Public Sub InsertCavityAngularHoleConnection(ByRef FaceObj As Face2, ByRef oPoint As MathPoint, ByVal drillDia As Double, ByVal drillDepth As Double, ByVal drillAngle As Double, ByVal AlphaAngle As Double, ByVal BetaAngle As Double, ByVal strFootPrintName As String, ByVal Port1Name As String, ByVal Port1NetName As String)
        If IsInitialised = False Then Return
        ' All placement geometry and naming is delegated unchanged to CavityByRevolution.
        Dim ObjCavityByRevolution = New CavityByRevolution(swApp, model, LengthUnit)
        ObjCavityByRevolution.InsertAngularConnectionHole(FaceObj, oPoint, drillDia, drillDepth, drillAngle, AlphaAngle, BetaAngle, strFootPrintName, Port1Name, Port1NetName)
    End Sub
    ''' <summary>
    ''' Returns the "ManifoldData" string parameter of the "VESTSchematicData" attribute feature, or
    ''' an empty string when that feature is absent or any step throws.
    ''' </summary>
    Private Function GetStoredManifoldData() As String
        Dim strMnfData As String
        Dim attManifoldData As Attribute
        Dim changeParameter As Parameter
        Try

            ' CObj makes FeatureByName a late-bound call on the document.
            If CObj(model).FeatureByName("VESTSchematicData") Is Nothing Then
                strMnfData = String.Empty
                Return strMnfData
            End If
            attManifoldData = CObj(model).FeatureByName("VESTSchematicData").GetSpecificFeature2
            changeParameter = attManifoldData.GetParameter("ManifoldData")
            strMnfData = changeParameter.GetStringValue
        Catch ex As Exception
            strMnfData = String.Empty
        End Try
        Return strMnfData
    End Function
    Private Function CheckDuplicateCompForInsertFromSchematic(ByVal strCompId As String) As Boolean
        'Check for duplicate component name
        Dim objfeatureMangr As FeatureManager
        Dim objFeaturenames() As String
        Dim tmpTxt As String
        Dim lngindex As Integer
        Dim blnFound As Boolean
        Dim strFeatName() As String
        Dim strmessage As String
        ' If an exception is caught, it is passed on to the caller.
        Try
            objfeatureMangr = model.FeatureManager
            objFeaturenames = CType(objfeatureMangr.FeatureStatistics.FeatureNames, Object())
            strCompId = Trim(strCompId)
            blnFound = False
            ' In virtual mode the manifold tree nodes are searched; otherwise the document's
            ' feature names are.
            Dim isVirtualMode As Boolean = LayoutVariables.IsVirtualMode(swApp, model, False)
            If isVirtualMode Then
                ' If a child node named "2023" exists, only its children are searched; otherwise
                ' the direct children are. These comparisons are exact and case-sensitive, unlike
                ' the feature-name path.
                Dim nodes = oManifoldNode.Nodes.Cast(Of TreeNode)().Where(Function(node) node.Text = "2023")
                If nodes.Any() Then
                    blnFound = nodes.SelectMany(Function(node) node.Nodes.Cast(Of TreeNode)()).Where(Function(node) node.Text = strCompId).Any()
                Else
                    blnFound = oManifoldNode.Nodes.Cast(Of TreeNode)().Where(Function(node) node.Text = strCompId).Any()
                End If
            Else
                For lngindex = LBound(objFeaturenames) To UBound(objFeaturenames)
                    tmpTxt = objFeaturenames(lngindex)
                    ' Strips the last hyphen-separated part: "P1-Cav-3" splits into three parts,
                    ' the last "3" has length 1, so Left drops 2 characters and gives "P1-Cav" for
                    ' comparison.
                    strFeatName = Split(tmpTxt, "-")
                    If UBound(strFeatName) > 0 Then
                        strmessage = Microsoft.VisualBasic.Left(tmpTxt, Microsoft.VisualBasic.Len(tmpTxt) - (Microsoft.VisualBasic.Len(strFeatName(UBound(strFeatName))) + 1))
                    Else
                        strmessage = tmpTxt
                    End If
                    If UCaseN(strmessage) = UCaseN(strCompId) Then
                        blnFound = True
                        Exit For
                    End If

                    ' The full feature name is also compared, so an ID that itself contains a
                    ' hyphen still matches.
                    If UCaseN(tmpTxt) = UCaseN(strCompId) Then
                        blnFound = True
                        Exit For
                    End If
                Next
            End If
            If blnFound Then
                Return blnFound
            Else
                Return blnFound
            End If
        Catch ex As Exception
            ' Errors are rethrown; InsertCavityfromSchematic catches them and falls back to
            ' another duplicate check.
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Only the first cavity's component ID, cavity name and library name drive the lookups.
    ''' success is reset to False first and is set only by the downstream forms; the outer Try
    ''' swallows every exception, leaving success False.
    ''' </summary>
    Public Sub InsertCavityfromSchematic(ByVal oCavity() As Cavity, ByRef success As Boolean, ByVal UseLibraryData As Boolean, Optional ByVal AttachedStampingText As VelviNex.EmbossText = Nothing, Optional ByVal CreateOutline As Boolean = False, Optional ByVal FlushXDrill As Boolean = False)
        Try
            success = False
            If IsInitialised = False Then Return

            Try
                If CheckDuplicateCompForInsertFromSchematic(oCavity(0).ComponentID) Then
                    MsgBox(resManager.GetString("ComponentIdAlreadyExists") & resManager.GetString("PleaseEnterADifferentComponentId"), MsgBoxStyle.Information, "MDTools")
                    Return
                End If
            Catch ex As Exception

                ' Fallback check through EnumAndConst, used only when the tree-based check throws.
                If EnumAndConst.CheckDuplicateCompID(swApp, oCavity(0).ComponentID) Then
                    MsgBox(resManager.GetString("ComponentIdAlreadyExists") & resManager.GetString("PleaseEnterADifferentComponentId"), MsgBoxStyle.Information, "MDTools")
                    Return
                End If

            End Try

            Dim strUnits As String
            Dim strCavNames As String
            Dim oFrminsertCavity As frmInsertCavity
            Dim strLibName As String
            If LengthUnit = swLengthUnit_e.swMM Then
                strUnits = "MM"
            Else
                strUnits = "Inch"
            End If

            strCavNames = oCavity(0).CavityName

            frmMultipleLib.SetResourceManager(resManager)
            Dim ofrm As New frmMultipleLib
            ofrm.sA = swApp

            strLibName = oCavity(0).LibraryName
            ' A blank library name is resolved by frmMultipleLib only when library data is
            ' requested.
            If strLibName.Trim() = String.Empty And UseLibraryData Then
                strLibName = ofrm.GetLibName(oCavity(0).ComponentID, strCavNames, strUnits, oCavity(0).IsFootPrint)
            End If

            ' Continues when a library name exists or library data is not used; a blank name with
            ' UseLibraryData True ends here without a message.
            If Not strLibName = String.Empty Or UseLibraryData = False Then

                Try

                    If Not AttachedStampingText Is Nothing Then
                        ' A non-positive stamping text height defaults to 5 for millimetres or 0.2
                        ' for inches; conversion errors are ignored and leave the height
                        ' unchanged.
                        If CDouble(AttachedStampingText.TextHeight) <= 0 Then
                            If LengthUnit = swLengthUnit_e.swMM Then
                                AttachedStampingText.TextHeight = 5
                            Else
                                AttachedStampingText.TextHeight = 0.2
                            End If
                        End If
                    End If


                Catch ex As Exception

                End Try

                ' Single-port orifice cavities go to the orifice selection form; all other
                ' cavities go to the general insert form.
                If oCavity(0).IsOrifice And oCavity(0).NumberOfPorts = 1 Then
                    Dim objFormSelectOrifice As frmSelectOrificeCavity
                    objFormSelectOrifice = frmSelectOrificeCavity.GetInstance(swApp, model, LengthUnit)
                    If objFormSelectOrifice IsNot Nothing Then
                        objFormSelectOrifice.PopulateOrificeValue(strCavNames, strLibName, oCavity, success, UseLibraryData, AttachedStampingText)
                        objFormSelectOrifice.ShowForm()
                    End If
                    objFormSelectOrifice = Nothing
                Else
                    oFrminsertCavity = New frmInsertCavity(swApp, model, LengthUnit)
                    ' The mirror flag is copied to the form only when it is True.
                    If MirrorFPCallHydrawSchematic = True Then
                        oFrminsertCavity.MirrorFPCallHydrawSchematic = True
                    End If

                    oFrminsertCavity.InsertCavityforSchmInt(strCavNames, strLibName, oCavity, success, UseLibraryData, AttachedStampingText, FlushXDrill)
                    oFrminsertCavity = Nothing
                End If

            End If

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Uses the passed document rather than the shared model, and unlike the other entry points it
    ''' does not check IsInitialised.
    ''' </summary>
    Public Sub ManageAssyEnvelopeVisibility(ByVal ObjModelDoc As ModelDoc2, ByVal ShowEnevelope As Boolean)
        frmDisplayFPEnvelope.SetResourceManager(resManager)
        Dim ofrmDisplayFPEnvelope = New frmDisplayFPEnvelope(swApp, ObjModelDoc, LengthUnit)
        ofrmDisplayFPEnvelope.ManageAssyEnvelop(ObjModelDoc, ShowEnevelope)
        ofrmDisplayFPEnvelope = Nothing
    End Sub
    ''' <summary>
    ''' Same as ManageAssyEnvelopeVisibility, but toggles the footprint envelope instead of the
    ''' assembly envelope.
    ''' </summary>
    Public Sub ManageFPEnvelopeVisibility(ByVal ObjModelDoc As ModelDoc2, ByVal ShowEnevelope As Boolean)
        frmDisplayFPEnvelope.SetResourceManager(resManager)
        Dim ofrmDisplayFPEnvelope = New frmDisplayFPEnvelope(swApp, ObjModelDoc, LengthUnit)
        ofrmDisplayFPEnvelope.ManageFootprintEnvelop(ObjModelDoc, ShowEnevelope)
        ofrmDisplayFPEnvelope = Nothing
    End Sub
#End Region


End Class
