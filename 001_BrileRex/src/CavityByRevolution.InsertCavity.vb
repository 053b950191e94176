' Inserts one cavity into the active part at the face and point held in mdlInsertCavity, then
' repairs the resulting feature and adds its extras. Before any geometry work, it pushes pending
' override depth, diameter and net name into the cavity structure and writes the cavity name onto
' every footprint entry. The part is then locked, undo recording starts, and tree and graphics
' updates are switched off, so both exits after that point reverse those settings. Feature
' creation is chosen by CavityVersion. Afterwards, failed features are shifted and recolored,
' mandatory O-rings, undercuts and an envelope are added, and optional embossed text is stamped
' beside the cavity.
Option Strict Off
Option Explicit On
Imports LayoutVariables = VESTReadCavityData985.Extensions.classes.LayoutVariables
Imports CavityData = VESTReadCavityData985.Extensions.classes.CavityData

Partial Public Class CavityByRevolution


    ''' <summary>
    '''This Below function applies to stackup manifold
    '''it creates a axis,planes and points at the same 
    '''location where the axis,planes and points were 
    '''there is manifold.
    ''' </summary>
    ''' <param name="oCavityStruct"></param>
    ''' <param name="strCavityName"></param>
    ''' <param name="dAngleBeta"></param>
    ''' <param name="dAngleAlpha"></param>
    ''' <returns>Always true.</returns>
    ''' <remarks></remarks>
    Friend Function InsertCavity(ByRef oCavityStruct As VESTCavityStructure985.CCavityStructure,
                                 ByRef oFootPrintStructure As VESTCavityStructure985.CCavityStructs,
                                 ByRef strCavityName As String,
                                 Optional ByRef dAngleBeta As Double = 0,
                                 Optional ByRef dAngleAlpha As Double = 0,
                                 Optional ByVal EmbossText As VelviNex.EmbossText = Nothing) As Boolean
        ' With On Error Resume Next a failing call is skipped and execution carries on, so each
        ' path still reaches an assignment of True, and after Lock it still reaches one of the two
        ' restore blocks.
        On Error Resume Next

        Dim bErrorCreatingCavity As Boolean

        ' These port and net name fields are class-level state; clearing them keeps values from an
        ' earlier insertion out of this cavity.
        strP1Name = ""
        strP1NetName = ""
        strP2Name = ""
        strP2NetName = ""
        strP3Name = ""
        strP3NetName = ""
        strP4Name = ""
        strP4NetName = ""
        strP5Name = ""
        strP5Netname = ""
        strP6Name = ""
        strP6NetName = ""

        'TR 3048 Assigning the Macro featw=ure variable to class level variable
        strComponentFootprintID = oCavityStruct.ComponentID
        strCavName = strCavityName

        'Orifice assignmnet of depth and dia to the circle0 or Circle12 entries in CavityStruct
        If NewCavityDepth > 0 Then
            ' Override depth and diameter go to Circle0 only when neither Circle1 nor Circle12 has
            ' a diameter, and to Circle12 when it has one; when only Circle1 has a diameter,
            ' neither branch matches and the structure is left unchanged.
            If oCavityStruct.Circle1Dia = "" And oCavityStruct.Circle12Dia = "" Then
                oCavityStruct.Circle0Depth = NewCavityDepth
                oCavityStruct.Circle0Dia = NewCavityDia
            ElseIf oCavityStruct.Circle12Dia <> "" Then
                oCavityStruct.Circle12Depth = NewCavityDepth
                oCavityStruct.Circle12Dia = NewCavityDia
            End If
        End If

        ' The type is compared upper-cased, so "dh", "Port" or "cv" match as well; DH and PORT
        ' cavities take the override net name on Port1 only.
        If NewCavityNetname <> "" Then
            If oCavityStruct.CavityType.ToUpperInvariant = "DH" Then
                oCavityStruct.Port1NetName = NewCavityNetname
            ElseIf oCavityStruct.CavityType.ToUpperInvariant = "PORT" Then
                oCavityStruct.Port1NetName = NewCavityNetname
            ElseIf oCavityStruct.CavityType.ToUpperInvariant = "CV" Then
                ' For CV cavities a port gets the net name only when its diameter evaluates to
                ' zero while its depth is nonzero; for example, a port with no diameter and depth
                ' 12 is renamed, while a port with both values set keeps its name.
                If evaluateCircleDia(oCavityStruct.Port1Diameter) = 0 And evaluateCircleDia(oCavityStruct.Port1Depth) <> 0 Then
                    oCavityStruct.Port1NetName = NewCavityNetname
                End If
                If evaluateCircleDia(oCavityStruct.Port2Diameter) = 0 And evaluateCircleDia(oCavityStruct.Port2Depth) <> 0 Then
                    oCavityStruct.Port2NetName = NewCavityNetname
                End If
                If evaluateCircleDia(oCavityStruct.Port3Diameter) = 0 And evaluateCircleDia(oCavityStruct.Port3Depth) <> 0 Then
                    oCavityStruct.Port3NetName = NewCavityNetname
                End If
                If evaluateCircleDia(oCavityStruct.Port4Diameter) = 0 And evaluateCircleDia(oCavityStruct.Port4Depth) <> 0 Then
                    oCavityStruct.Port4NetName = NewCavityNetname
                End If
                If evaluateCircleDia(oCavityStruct.Port5Diameter) = 0 And evaluateCircleDia(oCavityStruct.Port5Depth) <> 0 Then
                    oCavityStruct.Port5NetName = NewCavityNetname
                End If
                If evaluateCircleDia(oCavityStruct.Port6Diameter) = 0 And evaluateCircleDia(oCavityStruct.Port6Depth) <> 0 Then
                    oCavityStruct.Port6NetName = NewCavityNetname
                End If
            End If
        End If


        ' The two calls differ only in the fifth flag, which is True for PORT cavities and False
        ' otherwise.
        If UCaseN(oCavityStruct.CavityType) = "PORT" Then
            ''v5.0For Port Case we Need to Set the Change Identifier as Assy Since Port Depth is Just A Reference
            VESTReadCavityData985.DrawingAnnotations.StoreChangeIdentifier(swApp, partDoc, VESTReadCavityData985.DrawingAnnotations.eChangeInPart.eChangeInPartAsSymbol, False, True, False, False, False, False, False, False)
        Else
            VESTReadCavityData985.DrawingAnnotations.StoreChangeIdentifier(swApp, partDoc, VESTReadCavityData985.DrawingAnnotations.eChangeInPart.eChangeInPartAsSymbol, False, False, False, False, False, False, False, False)
        End If

        ''TR 3048 Changes to add PartId as Prefix to Feature Name Commented and Added a Variable strComponentFootprintID instead of access from CavityStruct
        Dim lFootPrintStructureCount As Integer = oFootPrintStructure.Count, ilCounter As Integer

        ' Footprint entries are indexed from 1 to Count; an empty collection skips the loop.
        For ilCounter = 1 To lFootPrintStructureCount
            oFootPrintStructure(ilCounter).CavityName = oCavityStruct.CavityName
        Next ilCounter

        Dim oFaceToInsert As SolidWorks.Interop.sldworks.Face2
        Dim oPointToInsert As SolidWorks.Interop.sldworks.MathPoint
        Dim swFeatureManager As SolidWorks.Interop.sldworks.FeatureManager

        ' Face and point come from module-level selections rather than parameters, so they must be
        ' set before this function is called.
        oFaceToInsert = mdlInsertCavity.oFaceToInsert
        oPointToInsert = mdlInsertCavity.oPointToInsert

        '//Info  Check if a  Selection for Orientation
        If oFaceToInsert Is Nothing Then
            ' A missing face returns True with no message, while a missing point shows a localized
            ' critical message first; both checks precede Lock, so nothing needs restoring on
            ' these exits.
            InsertCavity = True
            Exit Function
        End If

        If oPointToInsert Is Nothing Then
            MsgBox(resManager.GetString("NoPointSelected"), MsgBoxStyle.Critical, "MDTools")
            InsertCavity = True
            Exit Function
        End If

        ' From here until either exit, the document stays locked, an undo object is being
        ' recorded, and tree and graphics updates are off.
        partDoc.Lock()

        swFeatureManager = partDoc.FeatureManager
        partDoc.Extension.StartRecordingUndoObject()

        oModelView.SuppressWaitCursorDuringRedraw = False
        swFeatureManager.EnableFeatureTree = False
        swFeatureManager.EnableFeatureTreeWindow = False
        oModelView.EnableGraphicsUpdate = False
        ' With SetAddToDB(True) and SetDisplayWhenAdded(False), sketch entities go straight into
        ' the model without being drawn during creation; both flags are reset on exit.
        partDoc.SetAddToDB(True)
        partDoc.SetDisplayWhenAdded(False)

        ' Browser refresh is deferred while features are added and performed once at exit.
        If objMDToolsBrowser IsNot Nothing Then objMDToolsBrowser.differUpdate = True

        System.Windows.Forms.Application.DoEvents()

        CreateAxisPlanes()


        '//Adding Note as an Attribute for the Cavity
        System.Windows.Forms.Application.DoEvents()
        ' Attname joins the component ID and the port application name; for example, ID "P12" and
        ' name "IN" give "AttP12-IN". The same pair without the "Att" prefix is used below to find
        ' the created feature.
        Attname = "Att" & strComponentFootprintID & "-" & oCavityStruct.PortApplicationName

        System.Windows.Forms.Application.DoEvents()
        ' CavityVersion is compared as a string. A value that is not above "2.0" creates nothing
        ' and leaves bErrorCreatingCavity False.
        If CavityVersion > "5.0" Then
            ''5.0
            ''Below If Condition is Added For
            ''If ASM has Beta Angle ,Then with New Cavity Creation 
            ''with no dimension ration .
            ''I need to call the Old 4.5 code 
            ''Creating Cavity 
            If oCavityStruct.AngleBeta > 0 And oCavityStruct.IsFootPrint = False Then 'v5 fp R
                ' Above "5.0", a non-footprint cavity with a positive beta angle takes the
                ' structure-data path; footprints and cavities with zero or negative beta take the
                ' hole path.
                bErrorCreatingCavity = CreateCavityFromStructureData(oFaceToInsert, oPointToInsert, oCavityStruct,
                                                                     strComponentFootprintID, Attname, oFootPrintStructure, False, Nothing, "", False)
            Else
                bErrorCreatingCavity = CreateCavityFromStructureDataHole(oFaceToInsert, oPointToInsert, oCavityStruct,
                                                                     strComponentFootprintID, Attname, oFootPrintStructure, False, Nothing, "", False, False)
            End If

        ElseIf CavityVersion > "2.0" Then
            '3.0
            'Creating Cavity 
            bErrorCreatingCavity = CreateCavityFromStructureData(oFaceToInsert, oPointToInsert, oCavityStruct,
                                                                    strComponentFootprintID, Attname, oFootPrintStructure, False, Nothing, "", False)
        End If  'endif for cavity version.

        ' Repair, O-rings, undercuts, envelope and emboss below run only when the creation call
        ' returned True. A False result restores the document here, unlocking last and leaving the
        ' status bar untouched, and returns.
        If bErrorCreatingCavity = False Then
            InsertCavity = True
            swFeatureManager.EnableFeatureTree = True
            swFeatureManager.EnableFeatureTreeWindow = True
            oModelView.EnableGraphicsUpdate = True
            partDoc.SetDisplayWhenAdded(True)
            partDoc.SetAddToDB(False)
            oModelView.SuppressWaitCursorDuringRedraw = True
            partDoc.Extension.FinishRecordingUndoObject(resManager.GetString("InsertCavity"))
            partDoc.ClearUndoList()
            partDoc.UnLock()
            If objMDToolsBrowser IsNot Nothing Then objMDToolsBrowser.differUpdate = False
            If objMDToolsBrowser IsNot Nothing Then objMDToolsBrowser.UpdateBrowser()
            Exit Function
        End If
        Dim swFeat As Object
        Dim skipDimFeature As Boolean

        skipDimFeature = False
        ' The feature is looked up first as "ID-PortApplicationName" and then by the bare ID; if
        ' neither exists, repair is skipped and swFeat stays Nothing.
        swFeat = partDoc.FeatureByName(String.Concat(strComponentFootprintID, "-", oCavityStruct.PortApplicationName))
        If swFeat Is Nothing Then
            swFeat = partDoc.FeatureByName(strComponentFootprintID)
        End If

        ' Writes back the ID captured at entry, so the structure carries the same ID used for the
        ' lookup above.
        oCavityStruct.ComponentID = strComponentFootprintID

        If swFeat IsNot Nothing Then
            Dim LayoutVars As New LayoutVariables(swApp, partDoc)
            Dim ObjColor As VESTColorCavity985.Coloring

            ' A nonzero error code on the main feature sends it straight to repair; otherwise the
            ' layout helper reports which feature in the block failed, and that one is repaired
            ' instead.
            If (swFeat.GetErrorCode() <> 0) Then
                ''Fixing Center and IA for Cavity.
                Dim swDimensionFeature As SolidWorks.Interop.sldworks.Feature

                Dim oPortFeatureData As New CavityData(swApp, swFeat, partDoc, LengthUnit)
                ' CavityData is built before the shift, and its feature's name is used to fetch
                ' the feature again from the active document once the shift is done.
                LayoutVars.ShiftCavityCenterOrIncreaseiaToResolveFeatureError(swApp, partDoc, swFeat, swFeat.Name, False)
                swDimensionFeature = swApp.ActiveDoc.FeatureByName(oPortFeatureData.swFeature.Name)

                ' Only advanced hole wizard features are recolored after repair; any other type
                ' sets skipDimFeature and coloring is skipped.
                If swDimensionFeature.GetTypeName().Trim.ToUpperInvariant <> "AdvHoleWzd".ToUpperInvariant Then
                    skipDimFeature = True
                End If
                swDimensionFeature = Nothing

                If Not skipDimFeature Then
                    ObjColor = New VESTColorCavity985.Coloring(swApp, partDoc, LengthUnit)
                    If ObjColor.ColorCavityWithCavityObject(swFeat, "", Nothing, Nothing, True) Then
                    End If
                End If

            Else
                Dim skipDimFeatureFailed As Boolean = False
                Dim myfeature_Failed_In_Block As String = LayoutVars.GetFeatureFailedInBlock(swApp, partDoc, skipDimFeatureFailed)
                Dim swDimFeature As Object
                ' An empty or Nothing name means no failed feature was reported, so no repair or
                ' coloring happens.
                If myfeature_Failed_In_Block IsNot Nothing And myfeature_Failed_In_Block <> "" Then
                    swDimFeature = partDoc.FeatureByName(myfeature_Failed_In_Block)
                    Dim oPortFeatureData As New CavityData(swApp, swDimFeature, partDoc, LengthUnit)
                    LayoutVars.ShiftCavityCenterOrIncreaseiaToResolveFeatureError(swApp, partDoc, swDimFeature, myfeature_Failed_In_Block, skipDimFeatureFailed)
                    Dim feat As SolidWorks.Interop.sldworks.Feature = swApp.ActiveDoc.FeatureByName(oPortFeatureData.swFeature.Name)

                    If feat.GetTypeName().Trim.ToUpperInvariant <> "AdvHoleWzd".ToUpperInvariant Then
                        skipDimFeature = True
                    End If

                    feat = Nothing

                    If Not skipDimFeature Then
                        ObjColor = New VESTColorCavity985.Coloring(swApp, partDoc, LengthUnit)
                        If ObjColor.ColorCavityWithCavityObject(swDimFeature, "", Nothing, Nothing, True) Then
                        End If
                    End If
                End If
                swDimFeature = Nothing
            End If
            ObjColor = Nothing
            LayoutVars = Nothing
        End If
        System.Windows.Forms.Application.DoEvents()
        'code modified for insertion of snap rings/under cut feature
        InsertMandatoryORingIfExistForCavity(oCavityStruct, oFootPrintStructure)
        InsertMandatoryUnderCutIfExistForCavity(oCavityStruct, oFootPrintStructure)
        'When one prompt asks whether to create envelope then fp/dh cavity shld have one envelope.
        'So avoiding app of env to all cvs.

        If (oCavityStruct.IsFootPrint = False) Or (oCavityStruct.CavityID.ToLowerInvariant = oCavityStruct.FootPrintID.ToLowerInvariant) Then
            If oCavityStruct.CavityType.ToLowerInvariant <> "BH".ToLowerInvariant Or (oCavityStruct.IsFootPrint = True) Then
                'RR 399- All blind/through holes get envs even though free7 cvs donot have envs.
                'BH c/ringvwith env produced even if free7 is not there in ini.Added check for this.
                If oCavityStruct.Free9 Is Nothing Then oCavityStruct.Free9 = String.Empty
                If oCavityStruct.Free9 <> String.Empty Then
                    Dim oEnvelopeFeature As New VESTAssyEnvelope985.CreateEnvelope(swApp, partDoc, LengthUnit)
                    oEnvelopeFeature.CreateEnvelope(swFeat, oCavityStruct.Free9, False, True)
                    oEnvelopeFeature = Nothing
                End If
            End If
        End If
        ' The feature is fetched again by the same two names after the O-ring, undercut and
        ' envelope steps; this reference is the one passed to the stamping calls.
        swFeat = partDoc.FeatureByName(String.Concat(strComponentFootprintID, "-", oCavityStruct.PortApplicationName))
        If swFeat Is Nothing Then
            swFeat = partDoc.FeatureByName(strComponentFootprintID)
        End If

        If EmbossText IsNot Nothing Then
            oModelView.EnableGraphicsUpdate = False
            Dim oStampingInsertion As New VESTEmbossText985.Stamping(swApp, partDoc, partDoc, LengthUnit)
            Dim LayoutVars As New LayoutVariables(swApp, partDoc)
            Dim oTextInsertionPtMath As SolidWorks.Interop.sldworks.MathPoint

            oStampingInsertion.StampingTextSize = EmbossText.TextHeight
            ' The font falls back to Arial when the layout's engraving font name is empty, and the
            ' rotation is passed as the string of its numeric value.
            oStampingInsertion.StampingTextFontName = CStr(IIf(LayoutVars.EngravingFontName <> String.Empty, LayoutVars.EngravingFontName, "Arial"))
            oStampingInsertion.TxtRotation = CommonFunctions.CDouble(EmbossText.Rotation).ToString
            ' Only exactly Bold or exactly Italic sets a flag; a combined Bold Italic style, or
            ' any other style, leaves both flags False.
            If LayoutVars.EngravingFontStyle = System.Drawing.FontStyle.Bold Then
                oStampingInsertion.txtFontBold = True
                oStampingInsertion.txtFontItalic = False
            ElseIf LayoutVars.EngravingFontStyle = System.Drawing.FontStyle.Italic Then
                oStampingInsertion.txtFontBold = False
                oStampingInsertion.txtFontItalic = True
            Else
                oStampingInsertion.txtFontBold = False
                oStampingInsertion.txtFontItalic = False
            End If
            LayoutVars = Nothing

            oTextInsertionPtMath = Nothing
            ' When GetInsertionPointForEmboss supplies a point, CreateStampingText_New is used;
            ' when it returns Nothing, a point is computed from the selected point and the older
            ' CreateStampingText is used.
            oTextInsertionPtMath = GetInsertionPointForEmboss(oCavityStruct, EmbossText, mdlInsertCavity.oFaceToInsert)

            If Not oTextInsertionPtMath Is Nothing Then
                oStampingInsertion.CreateStampingText_New(oTextInsertionPtMath, oFaceToInsert, EmbossText.Text, swFeat,
                                                          CommonFunctions.CDouble(EmbossText.Rotation), False, Nothing, True, Nothing, 0.00001, Nothing, Nothing, "", Nothing, Nothing, 0, False)
                oTextInsertionPtMath = Nothing
            Else
                Dim objArrayDatum As Double()
                Dim ptY, ptZ, ptX As Double
                Dim updateX, updateY, updateZ As Boolean

                ptX = 0
                ptY = 0
                ptZ = 0
                updateX = False
                updateY = False
                updateZ = False

                ' The face side letter picks two axes. One axis moves past the cavity edge by the
                ' Circle0 radius plus the text height, then a further 0.00075 in internal units.
                ' The other shifts by half the estimated text width, taken as height × character
                ' count × 0.6667. The edge offset is negative for B to F and positive otherwise,
                ' and the width shift is positive only for E and F.
                Select Case CommonFunctions.DecideFaceSide(oFaceToInsert)
                    Case "B"
                        ' For example, with Circle0Dia 10, TextHeight 2 and text "P1" on side B,
                        ' ptY is −(5 + 2) converted, minus 0.00075, and ptX is −(2 × 2 × 0.6667) /
                        ' 2 ≈ −1.33 before conversion. In millimetres with metre internal units,
                        ' these are about −0.00775 and −0.00133.
                        ptY = -utility.ChangeValueInInternalUnit(evaluateCircleDia(oCavityStruct.Circle0Dia) * 0.5 + evaluateCircleDia(EmbossText.TextHeight), LengthUnit) - 0.00075
                        ptX = -utility.ChangeValueInInternalUnit(evaluateCircleDia(EmbossText.TextHeight) * Len(EmbossText.Text) * 0.6667, LengthUnit) / 2
                        updateY = True
                        updateX = True
                    Case "C"
                        ptZ = -utility.ChangeValueInInternalUnit(evaluateCircleDia(oCavityStruct.Circle0Dia) * 0.5 + evaluateCircleDia(EmbossText.TextHeight), LengthUnit) - 0.00075
                        ptX = -utility.ChangeValueInInternalUnit(evaluateCircleDia(EmbossText.TextHeight) * Len(EmbossText.Text) * 0.6667, LengthUnit) / 2
                        updateZ = True
                        updateX = True
                    Case "D"
                        ptY = -utility.ChangeValueInInternalUnit(evaluateCircleDia(oCavityStruct.Circle0Dia) * 0.5 + evaluateCircleDia(EmbossText.TextHeight), LengthUnit) - 0.00075
                        ptZ = -utility.ChangeValueInInternalUnit(evaluateCircleDia(EmbossText.TextHeight) * Len(EmbossText.Text) * 0.6667, LengthUnit) / 2
                        updateY = True
                        updateZ = True
                    Case "E"
                        ptY = -utility.ChangeValueInInternalUnit(evaluateCircleDia(oCavityStruct.Circle0Dia) * 0.5 + evaluateCircleDia(EmbossText.TextHeight), LengthUnit) - 0.00075
                        ptZ = utility.ChangeValueInInternalUnit(evaluateCircleDia(EmbossText.TextHeight) * Len(EmbossText.Text) * 0.6667, LengthUnit) / 2

                        updateY = True
                        updateZ = True
                    Case "F"
                        ptY = -utility.ChangeValueInInternalUnit(evaluateCircleDia(oCavityStruct.Circle0Dia) * 0.5 + evaluateCircleDia(EmbossText.TextHeight), LengthUnit) - 0.00075
                        ptX = utility.ChangeValueInInternalUnit(evaluateCircleDia(EmbossText.TextHeight) * Len(EmbossText.Text) * 0.6667, LengthUnit) / 2
                        updateY = True
                        updateX = True
                    Case Else
                        ptZ = utility.ChangeValueInInternalUnit(evaluateCircleDia(oCavityStruct.Circle0Dia) * 0.5 + evaluateCircleDia(EmbossText.TextHeight), LengthUnit) + 0.00075
                        ptX = -utility.ChangeValueInInternalUnit(evaluateCircleDia(EmbossText.TextHeight) * Len(EmbossText.Text) * 0.6667, LengthUnit) / 2
                        updateZ = True
                        updateX = True
                End Select

                ReDim objArrayDatum(2)

                ' Offsets are added to the stored point's coordinates; an axis without an offset
                ' keeps its original value and is not rounded below.
                objArrayDatum(0) = mdlInsertCavity.oPointToInsert.ArrayData(0) + ptX
                objArrayDatum(1) = mdlInsertCavity.oPointToInsert.ArrayData(1) + ptY
                objArrayDatum(2) = mdlInsertCavity.oPointToInsert.ArrayData(2) + ptZ

                ' Each offset coordinate is converted to the model's length unit, rounded to
                ' nDecimalLocation places and converted back. For example, 0.0077512 in
                ' millimetres at 2 places becomes 7.75, stored as 0.00775.
                If updateX = True Then objArrayDatum(0) = utility.ChangeValueInInternalUnit(System.Math.Round(utility.GetValueFromInternalUnit(objArrayDatum(0), LengthUnit), nDecimalLocation), LengthUnit)
                If updateY = True Then objArrayDatum(1) = utility.ChangeValueInInternalUnit(System.Math.Round(utility.GetValueFromInternalUnit(objArrayDatum(1), LengthUnit), nDecimalLocation), LengthUnit)
                If updateZ = True Then objArrayDatum(2) = utility.ChangeValueInInternalUnit(System.Math.Round(utility.GetValueFromInternalUnit(objArrayDatum(2), LengthUnit), nDecimalLocation), LengthUnit)

                ' swMathUtil turns the three-element coordinate array into the MathPoint that
                ' CreateStampingText takes.
                oTextInsertionPtMath = swMathUtil.CreatePoint(objArrayDatum)
                oStampingInsertion.CreateStampingText(oTextInsertionPtMath, oFaceToInsert, EmbossText.Text, swFeat,
                                                  CommonFunctions.CDouble(EmbossText.Rotation), False, Nothing, True, Nothing, 0.00001)
                oTextInsertionPtMath = Nothing
            End If


            oStampingInsertion = Nothing
            EmbossText = Nothing
        End If

        ' Reverses every setting made before creation, then makes the status bar pane visible.
        partDoc.UnLock()
        partDoc.SetDisplayWhenAdded(True)
        partDoc.SetAddToDB(False)

        swFeatureManager.EnableFeatureTree = True
        swFeatureManager.EnableFeatureTreeWindow = True
        oModelView.EnableGraphicsUpdate = True
        oModelView.SuppressWaitCursorDuringRedraw = True
        swApp.IFrameObject.GetStatusBarPane.Visible = True
        ' The undo object is closed under the localized InsertCavity name and the undo list is
        ' then cleared, so no undo entries remain after the insertion.
        partDoc.Extension.FinishRecordingUndoObject(resManager.GetString("InsertCavity"))
        partDoc.ClearUndoList()

        swFeatureManager = Nothing
        oFaceToInsert = Nothing
        oPointToInsert = Nothing

        ' Ends the deferred browser update and refreshes the browser once now that all features
        ' exist.
        If objMDToolsBrowser IsNot Nothing Then objMDToolsBrowser.differUpdate = False
        If objMDToolsBrowser IsNot Nothing Then objMDToolsBrowser.UpdateBrowser()

        swFeat = Nothing
        InsertCavity = True
    End Function


End Class
