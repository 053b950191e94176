' Inserts an orifice plug cavity into the open part at a picked face and point. It either adds a
' new cavity on that face or merges the plug into the selected cavity's footprint group. Dialog
' and sheet data are copied into a CCavityStructure, then the code branches on whether the
' selected cavity is virtual. Virtual cavities are handed to VirtualFootprint. Real ones are built
' by CreateCavityFromStructureData or its Hole variant, or by redefining an existing advanced
' hole. Optional emboss text is stamped afterwards. Each path runs inside one undo record with
' display updates switched off, and restores them before it leaves. The code relies on shared
' class state such as partDoc, oModelView, selectedCavityData, tmpStructureToStoreAddedOP,
' NetNameColl and CavityVersion.
Option Strict Off
Option Explicit On

Imports System.Math
Imports System.String
Imports VB = Microsoft.VisualBasic
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports System.Runtime.InteropServices
Imports VESTCavityStructure985
Imports VESTCavityStructure985.CCavityStructure
Imports VESTCavityStructure985.CCavityStructs
Imports VESTReadCavityData985.Extensions.classes
Imports VESTReadCavityData985.Extensions.EnumAndConst
Imports CavityXSectionControl985
Imports RalvoDor.LockCheck
Imports VESTCavityBrowser985
Imports VESTVirtualFeature985
Imports VESTEmbossText985


Imports VESTReadCavityData985

Partial Public Class CavityByRevolution


    ''' <summary>
    ''' Because every parameter is ByRef, assignments here reach the caller. oFPColl and EmbossText
    ''' may be set to Nothing, and oPoint may be replaced by a sketch-space point. oFPColl is read
    ''' only in the merge branch, and a Nothing collection there throws before any undo record is
    ''' opened.
    ''' </summary>
    Private Sub CreateOrificePlugOnCavityHI(ByRef oOrificePlugFormObj As frmSelectOrificeCavity, ByRef orificePlugCavity As VelviNex.Cavity, ByRef oface As SolidWorks.Interop.sldworks.Face2, ByRef oPoint As SolidWorks.Interop.sldworks.MathPoint, Optional ByRef dAngleBeta As Double = 0, Optional ByRef dAngleAlpha As Double = 0, Optional ByRef oFPColl As CCavityStructs = Nothing, Optional ByRef parentCavityStructure As CCavityStructure = Nothing, Optional ByRef CavityXDim As Double = 0, Optional ByRef CavityYDim As Double = 0, Optional ByRef EmbossText As VelviNex.EmbossText = Nothing)
        '* ***********************************************************
        '* Procedure Name     :   CreateOrificePlugOnCavityHI      
        '* Purpose            :   Function to Create Orifice Plug Feature on Cavity              
        '*                                                          
        '* Declaration        :   CreateOrificePlugOnCavityHI(ByRef oOrificePlugFormObj As frmSelectOrificeCavity, _
        '*                                                                  ByRef orificePlugCavity As VelviNex.Cavity, _
        '*                                                                    ByRef oface As SolidWorks.Interop.sldworks.Face2, _
        '*                                                                    ByRef oPoint As SolidWorks.Interop.sldworks.MathPoint, _
        '*                                                                    Optional ByRef dAngleBeta As Double = 0, _
        '*                                                                    Optional ByRef dAngleAlpha As Double = 0, _
        '*                                                                    Optional ByRef oFPColl As CCavityStructs = Nothing, _
        '*                                                                    Optional ByRef parentCavityStructure As CCavityStructure = Nothing, _
        '*                                                                    Optional ByRef CavityXDim As Double = 0, Optional ByRef CavityYDim As Double = 0, _
        '*                                                                    Optional ByRef EmbossText As VelviNex.EmbossText = Nothing)
        '*                                                        
        '* Parameters         :   oOrificePlugFormObj - Object of frmSelectOrificeCavity 
        '*                            orificePlugCavity - Cavity information from the Manifold Sheet
        '*                            oface - Selected face from the model
        '*                            oPoint - Point selected on the face
        '*                            CavityXDim - X Dimension of the Cavity 
        '*                            CavityYDim - Y Dimension of the Cavity 
        '*                            EmbossText - Stamping text for the cavity
        '*                                       
        '* ***********************************************************
        Dim bUndoStarted As Boolean = False
        ' Holds the value of preference toggle 196 read before it is forced off, so the Catch
        ' block can put it back. It stays Nothing on every path that never changes the toggle, and
        ' the Catch block then leaves the preference alone.
        Dim oSavedToggle As Object = Nothing
        Try

            'Get the name of the component and store it in ComponentFootprintID 
            'variable for future use.

            If oOrificePlugFormObj.optMergeCavities.CheckState = CheckState.Unchecked Then
                ' Both branches store the same trimmed ComponentID. It becomes the prefix of every
                ' feature name built later (ComponentID & "-" & application name), so
                ' FeatureByName lookups depend on it matching what the creation routines used.
                strComponentFootprintID = Strings.Trim(oOrificePlugFormObj.ComponentID)
            Else
                'Select the same component which user had selected on the dialog
                strComponentFootprintID = Strings.Trim(oOrificePlugFormObj.ComponentID)
            End If

            ' A missing face returns before any undo recording or display change starts, so there
            ' is nothing to restore.
            If oface Is Nothing Then Exit Sub
            Dim oFP As New CCavityStructure
            ' Collects the structures handed to the creation routines. In the merge branch it
            ' holds every member of the footprint, with the plug's structure substituted for the
            ' matching member.
            Dim oOPColl As New CCavityStructs ' ge 15
            Dim opt1 As SolidWorks.Interop.sldworks.SketchPoint
            Dim opt5 As SolidWorks.Interop.sldworks.SketchPoint = Nothing
            Dim skCvSketchSelection As SolidWorks.Interop.sldworks.Sketch = Nothing
            Dim skFPSketchSelection As SolidWorks.Interop.sldworks.Sketch = Nothing
            Dim oParentOP As CCavityStructure = Nothing
            Dim vSketchPoints As Object
            Dim mTransform As SolidWorks.Interop.sldworks.MathTransform
            Dim i As Short
            Dim bDelOld As Boolean
            Dim stmpFeat As SolidWorks.Interop.sldworks.Feature
            Dim bSelect As Boolean

            Dim iCount As Integer
            Dim iPortCount As Integer

            Dim oVirtual As VirtualFootprint

            Dim fTmpFeat As SolidWorks.Interop.sldworks.Feature
            Dim opt4 As SolidWorks.Interop.sldworks.MathPoint

            'If Orifice plug is inserted on the face of the cavity and new cavity is not inserted
            'Copy the selected face of cavity structure to New cavity structure

            If oOrificePlugFormObj.optMergeCavities.Checked = False Then
                'Copy data from the dialog to the structure

                CopyDataInStructure(orificePlugCavity, oFP, False, True)
                ' The angles passed in by the caller override whatever CopyDataInStructure put
                ' into the structure.
                oFP.AngleAlpha = dAngleAlpha
                oFP.AngleBeta = dAngleBeta

                ' Port cavities take a single net name. CV cavities copy each port's net from 1 to
                ' NumberofPorts, so with zero ports the loop does not run. Any other type keeps
                ' the nets that CopyDataInStructure copied.
                If UCaseN(oFP.CavityType) = UCaseN("Port") Then
                    oFP.Port1NetName = orificePlugCavity.Port1NetName
                ElseIf UCaseN(oFP.CavityType) = UCaseN("CV") Then
                    iPortCount = oFP.NumberofPorts

                    For iCount = 1 To iPortCount
                        oFP.SetPortNetName(iCount, orificePlugCavity.GetPortNetName(iCount))
                    Next
                End If


                'Start recording undo object
                partDoc.Extension.StartRecordingUndoObject()
                ' Marks that an undo record is open. The Catch block closes the record and
                ' restores the display only when this flag is set, because display changes always
                ' come after it is set.
                bUndoStarted = True

                'Emboss Text
                If Not (EmbossText Is Nothing) Then
                    'This function will return the parent structure data of the current cavity.
                    'for the current cavity start point of parent cavity will be used as the insertion point and 
                    'cavity will be insert in the plane which is perpendicuar to the parent face
                    'it will not use the selected face for cavity creation in case of embossed cavity in virtual mode
                    oParentOP = GetParentStructureDataFromCavDataForEmbossSchematic(selectedCavityData)
                End If


                ' In virtual mode no creation routine runs; VirtualFootprint inserts the cavity.
                ' Free1 keeps the selected cavity's ID so the new structure refers back to it.
                If selectedCavityData.IsVirtual Then
                    oFP.Free1 = selectedCavityData.CavityID
                    oFP.ComponentID = strComponentFootprintID

                    ' The last argument is Nothing because a non-merged plug has no footprint
                    ' member array.
                    oVirtual = New VirtualFootprint(swApp, partDoc, LengthUnit, oFP, Nothing)

                    oVirtual.ComponetID = strComponentFootprintID

                    ' The envelope angle is passed as 0 here, unlike the merge branch, which
                    ' passes the footprint envelope angle.
                    oVirtual.InsertCavity(oface, oPoint, 0, True, True)
                    'If Stamping text is available then we will create the stamping 
                    'on selected face.
                    Try
                        If Not (EmbossText Is Nothing) Then
                            opt4 = Nothing
                            'get the insertion point for the stamping text
                            opt4 = GetInsertionPointForEmboss(oParentOP, EmbossText, oface)
                            ' When an insertion point is found, schematic stamping is used.
                            ' Otherwise the fallback uses the point and face stored on
                            ' mdlInsertCavity instead of the oface and oPoint passed in.
                            If Not (opt4 Is Nothing) Then
                                'Insert stamping text on the face using the point
                                'we got from GetInsertionpoint function
                                CreateStampingForSchematic(oFP, opt4, oface, EmbossText)
                            Else
                                'if operation is not performed in schematic structure of model
                                'this function will change the root cavity for the stamping
                                'this function will also change the point for stamping in 
                                'case of orifice plug 
                                'for the cavity which is just above the orifice plug selected cavity
                                CreateStampingInVirtualModeForOR(oFP, mdlInsertCavity.oPointToInsert, mdlInsertCavity.oFaceToInsert, selectedCavityData, EmbossText)
                            End If

                            opt4 = Nothing
                            oParentOP = Nothing
                        End If
                    Catch ex As Exception
                        'Currently As we are unable to Create stamping text on surface of cavity
                    End Try

                    ' Links the new feature to the selected one in both directions. The
                    ' VirtualParentFeatureID attribute on the child holds the parent's ID, and the
                    ' parent records the child's ID.
                    fTmpFeat = oVirtual.GetFeature

                    SetVirtualCavAttribute(swApp, partDoc, fTmpFeat, "VirtualParentFeatureID", selectedCavityData.swFeature.GetID)
                    oVirtual.UpdateChildInfoInParent(selectedCavityData.swFeature.GetID, fTmpFeat.GetID)

                    ' Closes the undo record with the second argument True and then calls
                    ' ClearUndoList, so the virtual insertion leaves the undo list empty.
                    partDoc.Extension.FinishRecordingUndoObject2(resManager.GetString("InsertOrificePlug"), True)
                    partDoc.ClearUndoList()

                    oVirtual = Nothing
                Else
                    'Make Screen Non repaintable
                    oModelView.SuppressWaitCursorDuringRedraw = False

                    partDoc.SetAddToDB(True)
                    partDoc.SetDisplayWhenAdded(False)
                    partDoc.FeatureManager.EnableFeatureTree = False
                    partDoc.FeatureManager.EnableFeatureTreeWindow = False
                    oModelView.EnableGraphicsUpdate = False

                    'CreateAxisPlanes function will create the axis planes at origin of the model.
                    CreateAxisPlanes()

                    Dim bBetaStatus As Boolean = False
                    ' Only a strictly positive beta counts. A zero or negative AngleBeta sends a
                    ' non-footprint cavity to the Hole variant when the version is above "5.0".
                    If oFP.AngleBeta > 0 Then bBetaStatus = True


                    'Check the version of the Cavity data as per that call the function which will do Cavity
                    'creation.

                    If CavityVersion > "5.0" Then
                        If bBetaStatus And (Not oFP.IsFootPrint) Then

                            'Create Cavity
                            bDelOld = False
                            ' A False return means no cavity was made. The display is restored and
                            ' the undo record closed before returning, so the model view is not
                            ' left frozen. The attribute name passed is "Att" + component ID + "-"
                            ' + PortApplicationName.
                            If Not CreateCavityFromStructureData(oface, oPoint, oFP, strComponentFootprintID, "Att" & strComponentFootprintID & "-" & oFP.PortApplicationName, oOPColl, bDelOld, Nothing, "", False) Then
                                'Make screen painting automatic
                                partDoc.FeatureManager.EnableFeatureTree = True
                                partDoc.FeatureManager.EnableFeatureTreeWindow = True
                                oModelView.EnableGraphicsUpdate = True
                                partDoc.SetDisplayWhenAdded(True)
                                partDoc.SetAddToDB(False)

                                oModelView.SuppressWaitCursorDuringRedraw = True
                                partDoc.Extension.FinishRecordingUndoObject(resManager.GetString("InsertOrificePlug"))


                                oFP = Nothing
                                oOPColl = Nothing

                                Exit Sub
                            End If
                        Else

                            'For creating Adv. Holes with every relevant feature in Instances of Orifice as well,
                            'following property should also be true for verifying user intention in creating Orifice from offset hole
                            IsOffsetHole = True

                            bDelOld = False
                            If Not CreateCavityFromStructureDataHole(oface, oPoint, oFP, strComponentFootprintID, "Att" & strComponentFootprintID & "-" & oFP.PortApplicationName, oOPColl, bDelOld, Nothing, "", False, False) Then
                                'Make screen painting automatic
                                partDoc.FeatureManager.EnableFeatureTree = True
                                partDoc.FeatureManager.EnableFeatureTreeWindow = True
                                oModelView.EnableGraphicsUpdate = True
                                partDoc.SetDisplayWhenAdded(True)
                                partDoc.SetAddToDB(False)

                                oModelView.SuppressWaitCursorDuringRedraw = True
                                partDoc.Extension.FinishRecordingUndoObject(resManager.GetString("InsertOrificePlug"))


                                oFP = Nothing
                                oOPColl = Nothing

                                Exit Sub
                            End If
                        End If
                    Else
                        If CavityVersion > "2.0" Then
                            bDelOld = False
                            If Not CreateCavityFromStructureData(oface, oPoint, oFP, strComponentFootprintID, "Att" & strComponentFootprintID & "-" & oFP.PortApplicationName, oOPColl, bDelOld, Nothing, "", False) Then
                                'Make screen painting automatic
                                partDoc.FeatureManager.EnableFeatureTree = True
                                partDoc.FeatureManager.EnableFeatureTreeWindow = True
                                oModelView.EnableGraphicsUpdate = True
                                partDoc.SetDisplayWhenAdded(True)
                                partDoc.SetAddToDB(False)

                                oModelView.SuppressWaitCursorDuringRedraw = True
                                partDoc.Extension.FinishRecordingUndoObject(resManager.GetString("InsertOrificePlug"))


                                oFP = Nothing
                                oOPColl = Nothing

                                Exit Sub
                            End If
                        End If
                    End If

                    'If stamping text is available then we will create the stamping 
                    'on selected face.
                    Try
                        ' Stamping has its own Try, so a failed emboss is ignored and the
                        ' insertion still finishes with the display restored and the undo record
                        ' closed.
                        Dim oStampPoint As SolidWorks.Interop.sldworks.MathPoint = Nothing
                        If Not (EmbossText Is Nothing) Then
                            'get the insertion point for the stamping text
                            oStampPoint = GetInsertionPointForEmboss(oParentOP, EmbossText, oface)
                            'stamp is created on top of cavity
                            oModelView.EnableGraphicsUpdate = False
                            ' LayoutVariables is built with Nothing arguments only to read the
                            ' engraving font name and style.
                            Dim oLayoutData As New LayoutVariables(Nothing, Nothing)
                            Dim objStamp As New Stamping(swApp, partDoc, partDoc, LengthUnit)
                            objStamp.StampingTextSize = EmbossText.TextHeight
                            ' An empty engraving font name falls back to Arial.
                            objStamp.StampingTextFontName = IIf(oLayoutData.EngravingFontName <> String.Empty, oLayoutData.EngravingFontName, "Arial")
                            ' Bold and italic are set as a mutually exclusive pair. A style that
                            ' combines both flags equals neither value and ends up as regular
                            ' text.
                            If oLayoutData.EngravingFontStyle = System.Drawing.FontStyle.Bold Then
                                objStamp.txtFontBold = True
                                objStamp.txtFontItalic = False
                            ElseIf oLayoutData.EngravingFontStyle = System.Drawing.FontStyle.Italic Then
                                objStamp.txtFontBold = False
                                objStamp.txtFontItalic = True
                            Else
                                objStamp.txtFontBold = False
                                objStamp.txtFontItalic = False
                            End If
                            oLayoutData = Nothing
                            objStamp.TxtRotation = CDbl(CDouble(EmbossText.Rotation).ToString)
                            If (Not IsNothing(oStampPoint)) Then
                                Dim ofeatureCavity As Object
                                ' The feature name uses the trimmed PortApplicationName, or
                                ' CavityType when that name is blank. This is the same rule used
                                ' for the lookup after stamping.
                                ofeatureCavity = partDoc.FeatureByName(strComponentFootprintID & "-" & IIf(oFP.PortApplicationName.Trim() <> "", oFP.PortApplicationName.Trim(), oFP.CavityType))
                                ' A computed insertion point goes through CreateStampingText_New.
                                ' The Else branch builds its own offset point and uses
                                ' CreateStampingText instead.
                                objStamp.CreateStampingText_New(oStampPoint, oface, EmbossText.Text, ofeatureCavity, CInt(CDouble(EmbossText.Rotation)), False, Nothing, True, Nothing, 0.00001, Nothing, Nothing, "", Nothing, Nothing, 0, False)

                            Else
                                'get the values from the selected
                                'point and put a stamping on the face

                                Dim dX As Double = 0.0
                                Dim dY As Double = 0.0
                                Dim dZ As Double = 0.0
                                Dim dFactorX As Double = 0.35
                                Dim dFactorXL As Double = 0.33335

                                Const FACTOR_DIA As Double = 0.5
                                Const FACTOR_DIA2 = 2

                                Dim bDoChangeSystemX As Boolean = False
                                Dim bDoChangeSystemY As Boolean = False
                                Dim bDoChangeSystemZ As Boolean = False
                                ' DecideFaceSide returns a face letter. Each case chooses which
                                ' two axes are offset from the picked point and their signs; the
                                ' third coordinate keeps the picked value.
                                Dim strSide As String = DecideFaceSide(oface)

                                Select Case strSide
                                    Case "B"
                                        ' The offset is half the cavity's Circle0Dia plus the text
                                        ' height, converted to internal units, minus 0.35 * 0.001
                                        ' = 0.00035. For example, if the converted sum is 0.006,
                                        ' dY = 0.006 - 0.00035 = 0.00565.
                                        dY = utility.ChangeValueInInternalUnit(evaluateCircleDia(selectedCavityData.Circle0Dia) * FACTOR_DIA + evaluateCircleDia(EmbossText.TextHeight), LengthUnit) - dFactorX * 0.001
                                        ' This is text height times character count times 0.33335,
                                        ' converted, halved and negated. For example, with height
                                        ' 2 and text "OR1" the product is 2 * 3 * 0.33335 =
                                        ' 2.0001. If that converts to 0.002, dX is -0.001.
                                        dX = -utility.ChangeValueInInternalUnit(evaluateCircleDia(EmbossText.TextHeight) * Len(EmbossText.Text) * dFactorXL, LengthUnit) / FACTOR_DIA2
                                        bDoChangeSystemY = True
                                        bDoChangeSystemX = True

                                    Case "C"
                                        dZ = utility.ChangeValueInInternalUnit(evaluateCircleDia(selectedCavityData.Circle0Dia) * FACTOR_DIA + evaluateCircleDia(EmbossText.TextHeight), LengthUnit) - dFactorX * 0.001
                                        dX = -utility.ChangeValueInInternalUnit(evaluateCircleDia(EmbossText.TextHeight) * Len(EmbossText.Text) * dFactorXL, LengthUnit) / FACTOR_DIA2
                                        bDoChangeSystemZ = True
                                        bDoChangeSystemX = True

                                    Case "D"
                                        dY = utility.ChangeValueInInternalUnit(evaluateCircleDia(selectedCavityData.Circle0Dia) * FACTOR_DIA + evaluateCircleDia(EmbossText.TextHeight), LengthUnit) - dFactorX * 0.001
                                        dZ = -utility.ChangeValueInInternalUnit(evaluateCircleDia(EmbossText.TextHeight) * Len(EmbossText.Text) * dFactorXL, LengthUnit) / FACTOR_DIA2
                                        bDoChangeSystemY = True
                                        bDoChangeSystemZ = True

                                    Case "E"
                                        dY = utility.ChangeValueInInternalUnit(evaluateCircleDia(selectedCavityData.Circle0Dia) * FACTOR_DIA + evaluateCircleDia(EmbossText.TextHeight), LengthUnit) - dFactorX * 0.001
                                        dZ = utility.ChangeValueInInternalUnit(evaluateCircleDia(EmbossText.TextHeight) * Len(EmbossText.Text) * dFactorXL, LengthUnit) / FACTOR_DIA2
                                        bDoChangeSystemY = True
                                        bDoChangeSystemZ = True

                                    Case "F"
                                        dY = utility.ChangeValueInInternalUnit(evaluateCircleDia(selectedCavityData.Circle0Dia) * FACTOR_DIA + evaluateCircleDia(EmbossText.TextHeight), LengthUnit) - dFactorX * 0.001
                                        dX = utility.ChangeValueInInternalUnit(evaluateCircleDia(EmbossText.TextHeight) * Len(EmbossText.Text) * dFactorXL, LengthUnit) / FACTOR_DIA2
                                        bDoChangeSystemY = True
                                        bDoChangeSystemX = True

                                    Case Else
                                        ' The default side mirrors the B-to-F pattern along Z. The
                                        ' offset is negative and the 0.00035 is added back, so a
                                        ' converted sum of 0.006 gives dZ = -0.00565.
                                        dZ = -utility.ChangeValueInInternalUnit(evaluateCircleDia(selectedCavityData.Circle0Dia) * FACTOR_DIA + evaluateCircleDia(EmbossText.TextHeight), LengthUnit) + dFactorX * 0.001
                                        dX = -utility.ChangeValueInInternalUnit(evaluateCircleDia(EmbossText.TextHeight) * Len(EmbossText.Text) * dFactorXL, LengthUnit) / FACTOR_DIA2
                                        bDoChangeSystemZ = True
                                        bDoChangeSystemX = True
                                End Select


                                Dim vPoints(2) As Double
                                vPoints(0) = oPoint.ArrayData(0) + dX
                                vPoints(1) = oPoint.ArrayData(1) + dY
                                vPoints(2) = oPoint.ArrayData(2) + dZ

                                ' Each shifted coordinate is converted to user units, rounded to
                                ' nDecimalLocation places and converted back. Coordinates that
                                ' were not shifted keep the raw picked value.
                                If bDoChangeSystemX Then vPoints(0) = utility.ChangeValueInInternalUnit(Math.Round(utility.GetValueFromInternalUnit(vPoints(0), LengthUnit), nDecimalLocation), LengthUnit)
                                If bDoChangeSystemY Then vPoints(1) = utility.ChangeValueInInternalUnit(Math.Round(utility.GetValueFromInternalUnit(vPoints(1), LengthUnit), nDecimalLocation), LengthUnit)
                                If bDoChangeSystemZ Then vPoints(2) = utility.ChangeValueInInternalUnit(Math.Round(utility.GetValueFromInternalUnit(vPoints(2), LengthUnit), nDecimalLocation), LengthUnit)

                                Dim oPoint1 As SolidWorks.Interop.sldworks.MathPoint = CType(swMathUtil.CreatePoint(vPoints), SolidWorks.Interop.sldworks.MathPoint)
                                Dim ofeatureCavity As Object
                                ofeatureCavity = partDoc.FeatureByName(strComponentFootprintID & "-" & IIf(oFP.PortApplicationName.Trim() <> "", oFP.PortApplicationName.Trim(), oFP.CavityType))
                                objStamp.CreateStampingText(oPoint1, oface, EmbossText.Text, ofeatureCavity, CInt(CDouble(EmbossText.Rotation)), False, Nothing, True, Nothing, 0.00001)
                                oPoint1 = Nothing
                            End If
                            objStamp = Nothing
                            ' Clearing EmbossText also clears the caller's reference because the
                            ' parameter is ByRef.
                            EmbossText = Nothing
                        End If
                    Catch ex As Exception
                        'Currently we can not emboss a text on Orifice plug
                    End Try

                    'Make screen painting automatic
                    partDoc.FeatureManager.EnableFeatureTree = True
                    partDoc.FeatureManager.EnableFeatureTreeWindow = True
                    oModelView.EnableGraphicsUpdate = True
                    partDoc.SetDisplayWhenAdded(True)
                    partDoc.SetAddToDB(False)
                    oModelView.SuppressWaitCursorDuringRedraw = True

                    'For Pasting Cavity Make screen repaintable
                    bSelect = swApp.GetUserPreferenceToggle(196)
                    oSavedToggle = bSelect
                    swApp.SetUserPreferenceToggle(196, False)

                    'Not able to select the cavity when sun cavity is inserted using insert cavity toolbar button.
                    'Make Screen Non repaintable
                    oModelView.SuppressWaitCursorDuringRedraw = False
                    partDoc.SetAddToDB(True)
                    partDoc.SetDisplayWhenAdded(False)
                    partDoc.FeatureManager.EnableFeatureTree = False
                    partDoc.FeatureManager.EnableFeatureTreeWindow = False
                    oModelView.EnableGraphicsUpdate = False

                    'Get the feature name for the newly created cavity
                    stmpFeat = partDoc.FeatureByName(strComponentFootprintID & "-" & IIf(oFP.PortApplicationName.Trim() <> "", oFP.PortApplicationName.Trim(), oFP.CavityType))

                    If Not stmpFeat Is Nothing Then
                        'add for cavity browser 3.0
                        Dim oCavinModel As New CavityData(swApp, stmpFeat, partDoc, LengthUnit)
                        'After inserting the new feature,system should refresh the cavity data 
                        If (oCavinModel.PrepareCavityForRead) Then
                        End If
                        oCavinModel.Free1 = selectedCavityData.CavityID


                        ' The selected cavity is a member of a footprint but not the footprint
                        ' itself. The plug's selection point is tied to the footprint sketch point
                        ' that lies at the picked location.
                        If selectedCavityData.IsFootPrint And Not selectedCavityData.CavityID = selectedCavityData.FootPrintID Then

                            selectedCavityData.GetFootPrintSelectionSketch(skFPSketchSelection)

                            mTransform = skFPSketchSelection.ModelToSketchTransform
                            ' The picked point is mapped into footprint sketch space so it can be
                            ' compared with sketch point coordinates. Because oPoint is ByRef, the
                            ' caller's variable now holds the transformed point.
                            oPoint = CType(oPoint.MultiplyTransform(mTransform), SolidWorks.Interop.sldworks.MathPoint)

                            vSketchPoints = skFPSketchSelection.GetSketchPoints()

                            ' Setting i past UBound ends the loop at the first matching point and
                            ' leaves opt5 on it. If no point matches, opt5 ends up as the last
                            ' point visited.
                            For i = 0 To UBound(vSketchPoints)
                                opt5 = CType(vSketchPoints(i), SolidWorks.Interop.sldworks.SketchPoint)

                                ' All three coordinates must match within the IsTendsToZero
                                ' tolerance.
                                If (IsTendsToZero(oPoint.ArrayData(0) - opt5.X) And IsTendsToZero(oPoint.ArrayData(1) - opt5.Y) And IsTendsToZero(oPoint.ArrayData(2) - opt5.Z)) Then
                                    i = UBound(vSketchPoints) + 1
                                End If
                            Next
                            mTransform = Nothing

                            oCavinModel.GetCavitySelectionSketch(skCvSketchSelection)

                            vSketchPoints = skCvSketchSelection.GetSketchPoints()
                            ' The first sketch point of the new cavity's selection sketch is its
                            ' selection point.
                            opt1 = CType(vSketchPoints(0), SolidWorks.Interop.sldworks.SketchPoint)

                            'Set the Points in the default sketch of the curent Cavity & FootPrint selection
                            otempFeat = CType(skCvSketchSelection, SolidWorks.Interop.sldworks.Feature)
                            ' The order matters. The sketch feature is selected and opened for
                            ' editing, the two points are selected (the second appending to the
                            ' first), a coincident relation is added, and InsertSketch2(True)
                            ' closes the sketch.
                            otempFeat.Select2(False, 0)
                            partDoc.EditSketch()
                            swSelData = swSelMgr.CreateSelectData
                            opt1.Select4(False, swSelData)
                            opt5.Select4(True, swSelData)
                            partDoc.SketchAddConstraints("sgCOINCIDENT")
                            partDoc.InsertSketch2(True)
                        Else
                            ' For a stand-alone cavity, or the footprint itself, the first point
                            ' of the selected cavity's selection sketch is used instead of
                            ' searching for a match.
                            selectedCavityData.GetCavitySelectionSketch(skFPSketchSelection)
                            ' Selection Point of the Footprint
                            vSketchPoints = skFPSketchSelection.GetSketchPoints()
                            opt5 = CType(vSketchPoints(0), SolidWorks.Interop.sldworks.SketchPoint)

                            oCavinModel.GetCavitySelectionSketch(skCvSketchSelection)
                            ' Selection Point of the Cavity
                            vSketchPoints = skCvSketchSelection.GetSketchPoints()
                            opt1 = CType(vSketchPoints(0), SolidWorks.Interop.sldworks.SketchPoint)

                            'Make the selection points of the Cavity & FootPrint coincident
                            otempFeat = CType(skCvSketchSelection, SolidWorks.Interop.sldworks.Feature)
                            otempFeat.Select2(False, 0)
                            partDoc.EditSketch()
                            swSelData = swSelMgr.CreateSelectData
                            opt1.Select4(False, swSelData)
                            opt5.Select4(True, swSelData)
                            partDoc.SketchAddConstraints("sgCOINCIDENT")
                            partDoc.InsertSketch2(True)
                        End If


                        ' Advanced-hole cavities are updated again after the constraint so their
                        ' hole data follows the moved selection point.
                        If oCavinModel.IsAdvanceHoleCavity Then
                            oCavinModel.Update(True)
                        End If
                    End If


                    'Make screen painting automatic
                    partDoc.SetDisplayWhenAdded(True)
                    partDoc.SetAddToDB(False)
                    partDoc.FeatureManager.EnableFeatureTree = True
                    partDoc.FeatureManager.EnableFeatureTreeWindow = True
                    oModelView.EnableGraphicsUpdate = True
                    oModelView.SuppressWaitCursorDuringRedraw = True
                    ' Puts toggle 196 back to the value read earlier and rebuilds, so the
                    ' coincident relation takes effect before the undo record closes.
                    swApp.SetUserPreferenceToggle(196, bSelect)
                    partDoc.EditRebuild3()

                    opt1 = Nothing
                    opt5 = Nothing
                    skCvSketchSelection = Nothing
                    skFPSketchSelection = Nothing
                    swSelData = Nothing
                    partDoc.Extension.FinishRecordingUndoObject(resManager.GetString("InsertOrificePlug"))
                End If

            '------------------------------------------------------------------------------------------
            Else
                ' Merge branch, with four cases: footprint without advanced hole, footprint with
                ' advanced hole, or any other selection, which fills a single structure.
                If selectedCavityData.IsFootPrint And Not selectedCavityData.IsAdvanceHoleCavity Then

                    ' The selected cavity is the footprint itself. oFP carries the orifice data
                    ' and takes the footprint's rotation angle, and every footprint member is
                    ' copied into oOPColl unchanged.
                    If selectedCavityData.CavityID = selectedCavityData.FootPrintID Then

                        'copy data from the structure
                        CopyDataInStructure(orificePlugCavity, oFP, False, False)
                        oFP.AddedOrificeData = tmpStructureToStoreAddedOP.AddedOrificeData
                        oFP.AngleAlpha = dAngleAlpha
                        oFP.AngleBeta = dAngleBeta
                        oFP.FPEnvelopeAngle = selectedCavityData.GetFootprintRotationAngle
                        Dim nTotalFps As Short
                        nTotalFps = oFPColl.Count
                        For i = 1 To nTotalFps
                            ' Items are fetched by 1-based position, passed as Object so the
                            ' collection treats the number as an index and not as a key.
                            oOPColl.Add(oFPColl.Item(CObj(i)), "") ' ge 9 15
                        Next
                        oFPColl = Nothing ' ge 9 15
                    Else
                        CopyDataInStructure(orificePlugCavity, oFP, False, False)
                        oFP.AngleAlpha = dAngleAlpha
                        oFP.AngleBeta = dAngleBeta
                        oFP.CavityXDim = CavityXDim
                        oFP.CavityYDim = CavityYDim
                        ' The selected cavity is a member. Every member whose PortApplicationName
                        ' equals the plug's is replaced by oFP in oOPColl, and the others are
                        ' copied as they are.
                        oFP.IsFootPrint = True

                        Dim nNoOfFPs As Short
                        nNoOfFPs = oFPColl.Count

                        For i = 1 To nNoOfFPs
                            If oFPColl.Item(CObj(i)).PortApplicationName = oFP.PortApplicationName Then
                                oFP.AddedOrificeData = tmpStructureToStoreAddedOP.AddedOrificeData
                                oOPColl.Add(oFP, "") ' ge 9 15
                            Else
                                'Selection Point of the Cavity
                                oOPColl.Add(oFPColl.Item(CObj(i)), "") ' ge 9 15
                            End If
                        Next
                        ' After the member collection is built, oFP points to the parent
                        ' structure. All later steps (component ID, net names, creation) then work
                        ' on the parent, so parentCavityStructure must be supplied on this path.
                        oFP = parentCavityStructure
                        oFPColl = Nothing
                    End If

                ElseIf selectedCavityData.IsFootPrint And selectedCavityData.IsAdvanceHoleCavity Then
                    CopyDataInStructure(orificePlugCavity, oFP, False, False)
                    oFP.AngleAlpha = dAngleAlpha
                    oFP.AngleBeta = dAngleBeta
                    oFP.CavityXDim = CavityXDim
                    oFP.CavityYDim = CavityYDim
                    oFP.IsFootPrint = True

                    If selectedCavityData.CavityID = selectedCavityData.FootPrintID Then
                        oFP.AddedOrificeData = tmpStructureToStoreAddedOP.AddedOrificeData
                    End If

                    Dim nNoOfFPs As Short
                    nNoOfFPs = oFPColl.Count

                    For i = 1 To nNoOfFPs
                        If oFPColl.Item(CObj(i)).PortApplicationName = oFP.PortApplicationName Then
                            oFP.AddedOrificeData = tmpStructureToStoreAddedOP.AddedOrificeData
                            oOPColl.Add(oFP, "") ' ge 9 15
                        Else
                            'Selection Point of the Cavity
                            oOPColl.Add(oFPColl.Item(CObj(i)), "") ' ge 9 15
                        End If
                    Next

                Else
                    ' A cavity outside any footprint is handled as one structure, with no member
                    ' collection.
                    CopyDataInStructure(orificePlugCavity, oFP, False, False)
                    oFP.AddedOrificeData = tmpStructureToStoreAddedOP.AddedOrificeData
                    oFP.AngleAlpha = dAngleAlpha
                    oFP.AngleBeta = dAngleBeta

                End If

                oFP.ComponentID = orificePlugCavity.ComponentID
                oFP.Free6 = orificePlugCavity.Free6
                Dim dAngle As Double
                ' The envelope angle is read now because tmpStructureToStoreAddedOP is cleared a
                ' few lines below. dAngle is used later to rotate the new footprint, and zero
                ' means no rotation.
                dAngle = evaluateCircleDia(tmpStructureToStoreAddedOP.FPEnvelopeAngle)

                'Keep the angle unchanged after cutting and pasting
                Try
                    oFP.NoOfAddedOperation = tmpStructureToStoreAddedOP.NoOfAddedOperation
                    Dim iOp As Integer
                    Dim AddOPL As CCavityStructure.AddedOperation
                    ' Slots 1 to 12 are scanned. A slot whose StepIndex is -1 is skipped, leaving
                    ' oFP's own value in that slot.
                    For iOp = 1 To 12
                        AddOPL = tmpStructureToStoreAddedOP.GetAddedOperation(iOp)
                        If Not AddOPL.StepIndex = -1 Then oFP.SetAddedOperation(iOp, AddOPL)
                    Next
                    If selectedCavityData.IsFootPrint And selectedCavityData.IsAdvanceHoleCavity Then
                        oFP.FPEnvelopeAngle = tmpStructureToStoreAddedOP.FPEnvelopeAngle

                    End If
                    ' An inner failure here stops the copying of the remaining fields but still
                    ' lets tmpStructureToStoreAddedOP be cleared.
                    Try
                        oFP.IsSunCavity = tmpStructureToStoreAddedOP.IsSunCavity
                        oFP.LSCircleNumber = tmpStructureToStoreAddedOP.LSCircleNumber
                        oFP.LSDepth = tmpStructureToStoreAddedOP.LSDepth

                        oFP.Free3 = tmpStructureToStoreAddedOP.Free3

                    Catch ex As Exception

                    End Try
                    tmpStructureToStoreAddedOP = Nothing
                Catch ex As Exception

                End Try
                ' Net names come from NetNameColl. When it is Nothing, the nets set by
                ' CopyDataInStructure stay as they are.
                If Not (oFP Is Nothing) And Not (NetNameColl Is Nothing) Then
                    ' For a footprint member, the nets go to the matching entry in oOPColl, not to
                    ' oFP, which may now be the parent structure.
                    If selectedCavityData.IsFootPrint And Not (selectedCavityData.CavityID = selectedCavityData.FootPrintID) Then
                        Dim nNoOfFPs As Short
                        nNoOfFPs = oOPColl.Count

                        For i = 1 To nNoOfFPs
                            If oOPColl.Item(i).PortApplicationName = selectedCavityData.PortApplicationName Then
                                ' A structure with zero ports still receives the first net name on
                                ' port 1.
                                If (oOPColl.Item(i).NumberofPorts = 0) Then
                                    oOPColl.Item(i).SetPortNetName(1, NetNameColl.Item(1))
                                Else
                                    Dim nNetIndex As Integer = NetNameColl.Count
                                    Dim iLoop As Integer
                                    ' Nets are filled from the last port backwards. For example, 4
                                    ' ports and 2 nets give iLoop 4 then 3: port 4 gets net 2 and
                                    ' port 3 gets net 1. With 2 ports and 3 nets the loop runs 2,
                                    ' 1, 0, and the guard skips 0, so net 1 is left unused.
                                    For iLoop = oOPColl.Item(i).NumberofPorts To (oOPColl.Item(i).NumberofPorts - NetNameColl.Count + 1) Step -1
                                        If iLoop > 0 Then
                                            oOPColl.Item(i).SetPortNetName(iLoop, NetNameColl.Item(nNetIndex))
                                            nNetIndex = nNetIndex - 1
                                        End If
                                    Next
                                End If
                                Exit For

                            End If
                        Next
                    Else
                        ' The same backward fill as above, applied directly to oFP.
                        If oFP.NumberofPorts = 0 Then
                            oFP.SetPortNetName(1, NetNameColl.Item(1))
                        Else
                            Dim nNetIndex As Integer = NetNameColl.Count
                            For i = oFP.NumberofPorts To (oFP.NumberofPorts - NetNameColl.Count + 1) Step -1
                                If i > 0 Then
                                    oFP.SetPortNetName(i, NetNameColl.Item(nNetIndex))
                                    nNetIndex = nNetIndex - 1
                                End If
                            Next
                        End If
                    End If

                End If

                oFP.LibraryName = selectedCavityData.LibraryName

                ' Undo recording starts only after all structure preparation, so an exception
                ' earlier in the merge branch just shows the message without touching the display.
                partDoc.Extension.StartRecordingUndoObject()
                bUndoStarted = True

                'Make Screen Non repaintable
                oModelView.SuppressWaitCursorDuringRedraw = False

                partDoc.SetAddToDB(True)
                partDoc.SetDisplayWhenAdded(False)
                partDoc.FeatureManager.EnableFeatureTree = False
                partDoc.FeatureManager.EnableFeatureTreeWindow = False
                oModelView.EnableGraphicsUpdate = False

                'The Model is in Virtual mode.
                'modify the xml of all footprints
                Dim opt3 As SolidWorks.Interop.sldworks.MathPoint = Nothing
                ' Virtual merge. The footprint members are passed to VirtualFootprint as an array
                ' instead of being built by the creation routines.
                If selectedCavityData.IsVirtual Then
                    Dim arrFPData() As CCavityStructure
                    'Insert the orifice plug on the selected footprint
                    If Not (oOPColl Is Nothing) And oFP.IsFootPrint Then
                        Dim nCount As Integer
                        nCount = oOPColl.Count
                        Dim nIndex As Integer
                        For nIndex = 1 To nCount
                            Dim oFPData As New CCavityStructure
                            ' The 1-based collection is copied into a 0-based array that grows by
                            ' one slot per item. Each item gets the selected FootPrintID and
                            ' changePortInformation. If the loop never runs, arrFPData stays
                            ' Nothing.
                            oFPData = oOPColl.Item(CObj(nIndex))
                            oFPData.FootPrintID = selectedCavityData.FootPrintID
                            ReDim Preserve arrFPData(nIndex - 1)
                            changePortInformation(oFPData)
                            arrFPData(nIndex - 1) = oFPData
                        Next
                    End If

                    ' A non-footprint plug is named with the application name "CV", so its feature
                    ' name ends in "-CV".
                    oFP.ComponentID = strComponentFootprintID
                    oFP.FootPrintID = selectedCavityData.FootPrintID
                    If Not oFP.IsFootPrint Then
                        oFP.PortApplicationName = "CV"
                    End If
                    oVirtual = New VirtualFootprint(swApp, partDoc, LengthUnit, oFP, arrFPData)
                    oVirtual.ComponetID = strComponentFootprintID

                    ' Unlike the non-merged virtual insert, the footprint envelope angle is passed
                    ' instead of 0.
                    oVirtual.InsertCavity(oface, oPoint, evaluateCircleDia(oFP.FPEnvelopeAngle), True, True)

                    Try
                        Dim iCounter As Short
                        ' Each member whose Free7 equals "FALSE", compared case-insensitively, and
                        ' whose feature is not suppressed, has its bodies processed through
                        ' SupressUnSupressBodiesUsingParent. The fourth argument is True only for
                        ' the first item. Errors on one item are swallowed so the rest still run.
                        For iCounter = 1 To oOPColl.Count
                            Try
                                If oOPColl.Item(iCounter).Free7.ToUpperInvariant = "FALSE".ToUpperInvariant Then
                                    If partDoc.FeatureByName(strComponentFootprintID & "-" & oOPColl.Item(iCounter).PortApplicationName).IsSuppressed = False Then
                                        layoutVariables.SupressUnSupressBodiesUsingParent(partDoc.FeatureByName(strComponentFootprintID & "-" & oOPColl.Item(iCounter).PortApplicationName), partDoc, True, IIf(Not iCounter = 1, False, True), True)
                                    End If
                                End If
                            Catch ex As Exception

                            End Try

                        Next
                    Catch ex As Exception

                    End Try

                    'If Stamping text is available then we will create the stamping
                    'on the selected face.
                    Try
                        If Not (EmbossText Is Nothing) Then
                            ' Here the insertion point is looked up from oFP itself, not from a
                            ' parent structure as in the non-merged virtual path.
                            opt3 = GetInsertionPointForEmboss(oFP, EmbossText, oface)
                            'Insert stamping text on the face using the point
                            'we got from the getinsertionpoint function
                            If Not (opt3 Is Nothing) Then
                                CreateStampingForSchematic(oFP, opt3, oface, EmbossText)
                            Else
                                CreateStampingInVirtualMode(oFP, oPoint, oface, EmbossText)
                            End If

                        End If

                    Catch ex As Exception
                        'Currently As we are unable to Create stamping text on surface of cavity

                    End Try
                    ' Same two-way parent and child link as in the non-merged virtual path.
                    fTmpFeat = oVirtual.GetFeature

                    SetVirtualCavAttribute(swApp, partDoc, fTmpFeat, "VirtualParentFeatureID", selectedCavityData.swFeature.GetID)
                    oVirtual.UpdateChildInfoInParent(selectedCavityData.swFeature.GetID, fTmpFeat.GetID)

                    oVirtual = Nothing


                    If Not (oOPColl Is Nothing) And oFP.IsFootPrint Then
                        Dim nCount As Integer
                        nCount = oOPColl.Count
                        Dim nIndex As Integer
                        For nIndex = 1 To nCount
                            Dim obj As New CCavityStructure
                            obj = oOPColl.Item(CObj(nIndex))
                        Next
                    End If

                    'Make screen painting automatic
                    partDoc.FeatureManager.EnableFeatureTree = True
                    partDoc.FeatureManager.EnableFeatureTreeWindow = True
                    oModelView.EnableGraphicsUpdate = True
                    partDoc.SetDisplayWhenAdded(True)
                    partDoc.SetAddToDB(False)
                    oModelView.SuppressWaitCursorDuringRedraw = True
                    ' Closes the undo record, empties the undo list and returns, skipping the
                    ' shared cleanup at the end.
                    partDoc.Extension.FinishRecordingUndoObject(resManager.GetString("InsertOrificePlug"))
                    partDoc.ClearUndoList()
                    oFP = Nothing
                    oOPColl = Nothing
                    Exit Sub
                    '----------------------------------------------------------------------------------------------------

                Else

                    ' Non-virtual merge. Non-footprint plugs are again named "CV" so the
                    ' FeatureByName lookups after creation find "-CV".
                    If Not oFP.IsFootPrint Then
                        oFP.PortApplicationName = "CV"
                    End If

                    'CreateAxisPlanes function will create the axis planes at origin of the model.
                    CreateAxisPlanes()

                    Dim bBetaStatus As Boolean = False
                    If oFP.AngleBeta > 0 Then bBetaStatus = True


                    Dim bISadvcavity As Boolean = False

                    ' IsOffsetHole is cleared before any creation routine runs in this branch.
                    IsOffsetHole = False
                    If CavityVersion > "5.0" Then
                        ' When the selection is an advanced hole, no new feature is created; the
                        ' existing hole feature is redefined with the plug's data.
                        If bBetaStatus And (Not oFP.IsFootPrint) Then
                            bDelOld = False
                            If Not CreateCavityFromStructureData(oface, oPoint, oFP, strComponentFootprintID, "Att" & strComponentFootprintID & "-" & oFP.PortApplicationName, oOPColl, bDelOld, Nothing, "", False) Then
                                'Make screen painting automatic
                                partDoc.FeatureManager.EnableFeatureTree = True
                                partDoc.FeatureManager.EnableFeatureTreeWindow = True
                                oModelView.EnableGraphicsUpdate = True
                                partDoc.SetDisplayWhenAdded(True)
                                partDoc.SetAddToDB(False)

                                oModelView.SuppressWaitCursorDuringRedraw = True
                                partDoc.Extension.FinishRecordingUndoObject(resManager.GetString("InsertOrificePlug"))


                                oFP = Nothing
                                oOPColl = Nothing

                                Exit Sub
                            End If
                        ElseIf selectedCavityData.IsAdvanceHoleCavity Then
                            Dim IsRebuildSuccess As Boolean = False
                            ' The hole feature is found by the selected cavity's own component ID
                            ' and application name, not by the new strComponentFootprintID.
                            Dim fFpHole As SolidWorks.Interop.sldworks.Feature = partDoc.FeatureByName(Strings.Trim(selectedCavityData.ComponentID & "-" & selectedCavityData.PortApplicationName))
                            Dim hd As AdvancedHoleFeatureData = fFpHole.GetDefinition
                            ' AccessSelections must be called before the definition is changed.
                            ' ModifyDefinition then applies the new near-side elements that
                            ' EditCreateCavityWithParamHole built from oFP.
                            hd.AccessSelections(partDoc, Nothing)
                            Dim nfos As AdvancedHoleElementData() = Nothing
                            EditCreateCavityWithParamHole(oFP, True, nfos)
                            hd.SetNearSideElements(nfos)

                            If fFpHole.ModifyDefinition(hd, partDoc, Nothing) Then
                                IsRebuildSuccess = True
                            End If

                            ' For a footprint, every cavity in the model is scanned, and the
                            ' stored structure attribute is rewritten for each member of the
                            ' selected footprint.
                            If selectedCavityData.IsFootPrint Then
                                Dim oLayoutVars As New LayoutVariables(swApp, partDoc)
                                Dim cavityColl As Collection = oLayoutVars.GetAllCavityDataCollection(swApp, partDoc, CType(-1, swLengthUnit_e))
                                Dim fp As CavityData
                                For Each fp In cavityColl
                                    Dim oCavStruct As CCavityStructure
                                    Dim iIdx As Integer
                                    ' Resetting oCavStruct to Nothing at the end of each
                                    ' non-matching pass means it holds the structure with the same
                                    ' CavityID (case-insensitive) after the loop, or Nothing if
                                    ' none matched.
                                    For iIdx = 1 To oOPColl.Count
                                        oCavStruct = New CCavityStructure
                                        oCavStruct = oOPColl.Item(iIdx)
                                        If fp.CavityID.ToUpperInvariant = oCavStruct.CavityID.ToUpperInvariant Then
                                            Exit For
                                        End If
                                        oCavStruct = Nothing
                                    Next
                                    Try
                                        If fp.FootPrintID.ToUpperInvariant = selectedCavityData.FootPrintID.ToUpperInvariant And fp.IsFootPrint And Not (oCavStruct Is Nothing) Then
                                            ' this is executed only when the AH based cavity inside this footprint is not the one based on which the orifice is being inserted in the lower foot print. 
                                            fp.ComponentID = strComponentFootprintID
                                            oCavStruct.FootPrintID = selectedCavityData.FootPrintID
                                            ' The FeatureCavityStructure attribute stores the
                                            ' structure serialized by GetString. Other members
                                            ' write their own structure onto their own feature.
                                            SetVirtualCavAttribute(swApp, partDoc, fp.swFeature, "FeatureCavityStructure", oCavStruct.GetString)

                                        ElseIf fp.FootPrintID.ToUpperInvariant = selectedCavityData.FootPrintID.ToUpperInvariant And fp.IsFootPrint Then
                                            ' this is executed only when the AH based cavity inside this footprint is the one based on which the orifice is being inserted in the lower foot print. 
                                            fp.ComponentID = strComponentFootprintID
                                            oFP.FootPrintID = selectedCavityData.FootPrintID
                                            ' The member the plug is based on writes oFP onto the
                                            ' hole feature fFpHole, not onto fp's feature.
                                            SetVirtualCavAttribute(swApp, partDoc, fFpHole, "FeatureCavityStructure", oFP.GetString)
                                        End If
                                    Catch ex As Exception

                                    End Try

                                Next
                            Else
                                ' For a stand-alone hole, the cavity is re-read in meters, marked
                                ' CV with the new component ID and updated before the structure
                                ' attribute is written.
                                selectedCavityData.ComponentID = strComponentFootprintID
                                Dim cvs As New CavityData(swApp, fFpHole, partDoc, swLengthUnit_e.swMETER)
                                cvs.CavityType = "CV"
                                cvs.ComponentID = strComponentFootprintID
                                cvs.Update(True)
                                cvs = Nothing
                                SetVirtualCavAttribute(swApp, partDoc, fFpHole, "FeatureCavityStructure", oFP.GetString)
                            End If

                            ' Built-in undercuts on the cavity get their depth dimension tied by
                            ' equation to the cavity's first circle depth.
                            Dim uUnderCutOnCavityColl As Collection = selectedCavityData.GetAllUnderCutsAttachedToCavity()

                            'Link the depth of the built-in under cuts to the depth of the cavity
                            If uUnderCutOnCavityColl.Count > 0 Then
                                Dim objUtility As New VESTReadCavityData985.Extensions.classes.Utility
                                Dim fd As Feature
                                For Each fd In uUnderCutOnCavityColl
                                    Dim ouc As New CavityData(swApp, fd, partDoc, LengthUnit)

                                    If ouc.IsBulitInUC Then
                                        Dim dimUC As DisplayDimension = fd.GetFirstDisplayDimension
                                        Dim dimUCContent As SolidWorks.Interop.sldworks.Dimension
                                        Dim dirVec As MathVector
                                        ' Get the Dimension Line Direction
                                        selectedCavityData.CavityAxis(dirVec)

                                        ' Display dimensions are walked until one has a line
                                        ' direction equal to the cavity axis and a value equal to
                                        ' Circle0Depth converted to internal units, both within
                                        ' the IsTendsToZero tolerance.
                                        Do While Not dimUC Is Nothing
                                            ' Check if it is the UC Dimension
                                            dimUCContent = dimUC.GetDimension
                                            If Not dimUCContent Is Nothing Then
                                                Dim vDirecn As MathVector
                                                vDirecn = dimUCContent.DimensionLineDirection ' Dimemsion Line Direction Array
                                                If objUtility.IsTendsToZero(vDirecn.ArrayData(0) - dirVec.ArrayData(0)) And _
                                                objUtility.IsTendsToZero(vDirecn.ArrayData(1) - dirVec.ArrayData(1)) And _
                                                objUtility.IsTendsToZero(vDirecn.ArrayData(2) - dirVec.ArrayData(2)) Then

                                                    If objUtility.IsTendsToZero(objUtility.ChangeValueInInternalUnit(selectedCavityData.Circle0Depth, LengthUnit) - dimUCContent.SystemValue) Then

                                                        'b) Clear Selection to unselect what ever is already selected
                                                        partDoc.ClearSelection2(True)
                                                        Dim eme As SolidWorks.Interop.sldworks.EquationMgr
                                                        eme = partDoc.GetEquationMgr

                                                        'c) Select the dimension for which you wish to set the equation.
                                                        Dim boolstatus As Boolean
                                                        boolstatus = partDoc.Extension.SelectByID2(dimUC.GetNameForSelection, "DIMENSION", 0, 0, 0, False, 0, Nothing, 0)

                                                        Dim strDimensionName As String
                                                        Dim strEquation As String

                                                        'd) Set the equation for the dimension.
                                                        strDimensionName = selectedCavityData.GetCircleDepthParamName(0)
                                                        If Not strDimensionName = String.Empty Then
                                                            If ouc.PrepareCavityForRead Then
                                                                If Not ouc.Free10 = "" Then
                                                                    ' Free10 holds the equation index. The old equation
                                                                    ' is deleted and the new one added at the same
                                                                    ' index, so its position in the equation list is
                                                                    ' kept. A non-numeric Free10 makes CInt throw, which
                                                                    ' reaches the outer Catch.
                                                                    eme.Delete((CInt(ouc.Free10)))
                                                                    ' The result reads "undercut dimension" = "depth
                                                                    ' parameter@profile sketch", with Chr(34) supplying
                                                                    ' the quotes.
                                                                    strEquation = Chr(34) & dimUC.GetNameForSelection & Chr(34) & " = " & Chr(34) & strDimensionName & "@" & selectedCavityData.GetProfileSketchName & Chr(34)
                                                                    eme.Add2(CInt(ouc.Free10), strEquation, True)
                                                                End If
                                                            End If
                                                            ouc = Nothing
                                                        End If

                                                        eme = Nothing
                                                        ' Only the first matching dimension of each undercut
                                                        ' is linked.
                                                        Exit Do
                                                    End If
                                                End If
                                            End If
                                            dimUC = fd.GetNextDisplayDimension(dimUC)

                                        Loop
                                    End If
                                Next
                                ' One rebuild after all undercuts are processed makes the new
                                ' equations take effect.
                                partDoc.EditRebuild3()
                                objUtility = Nothing
                            End If
                            uUnderCutOnCavityColl = Nothing

                        Else
                            IsOffsetHole = False

                            bDelOld = False
                            If Not CreateCavityFromStructureDataHole(oface, oPoint, oFP, strComponentFootprintID, "Att" & strComponentFootprintID & "-" & oFP.PortApplicationName, oOPColl, bDelOld, Nothing, "", False, False) Then
                                'Make screen painting automatic
                                partDoc.FeatureManager.EnableFeatureTree = True
                                partDoc.FeatureManager.EnableFeatureTreeWindow = True
                                oModelView.EnableGraphicsUpdate = True
                                partDoc.SetDisplayWhenAdded(True)
                                partDoc.SetAddToDB(False)

                                oModelView.SuppressWaitCursorDuringRedraw = True
                                partDoc.Extension.FinishRecordingUndoObject(resManager.GetString("InsertOrificePlug"))


                                oFP = Nothing
                                oOPColl = Nothing

                                Exit Sub
                            End If
                        End If
                    Else
                        ' The version rule matches the non-merged path. At or below "2.0" no
                        ' cavity is created in this branch.
                        If CavityVersion > "2.0" Then
                            bDelOld = False
                            If Not CreateCavityFromStructureData(oface, oPoint, oFP, strComponentFootprintID, "Att" & strComponentFootprintID & "-" & oFP.PortApplicationName, oOPColl, bDelOld, Nothing, "", False) Then


                                'Make screen painting automatic
                                partDoc.FeatureManager.EnableFeatureTree = True
                                partDoc.FeatureManager.EnableFeatureTreeWindow = True
                                oModelView.EnableGraphicsUpdate = True
                                partDoc.SetDisplayWhenAdded(True)
                                partDoc.SetAddToDB(False)

                                oModelView.SuppressWaitCursorDuringRedraw = True
                                partDoc.Extension.FinishRecordingUndoObject(resManager.GetString("InsertOrificePlug"))


                                oFP = Nothing
                                oOPColl = Nothing

                                Exit Sub


                            End If

                        End If
                    End If

                    'If Stamping text is available then we will create the stamping
                    'on the selected face.
                    Try
                        ' Stamping failures are swallowed here too, so coloring and the undo close
                        ' still run.
                        If Not (EmbossText Is Nothing) Then
                            oModelView.EnableGraphicsUpdate = False
                            Dim objStamp As New Stamping(swApp, partDoc, partDoc, LengthUnit)
                            objStamp.StampingTextSize = EmbossText.TextHeight
                            Dim oLayoutData As New LayoutVariables(Nothing, Nothing)
                            objStamp.StampingTextFontName = IIf(oLayoutData.EngravingFontName <> String.Empty, oLayoutData.EngravingFontName, "Arial")
                            If oLayoutData.EngravingFontStyle = System.Drawing.FontStyle.Bold Then
                                objStamp.txtFontBold = True
                                objStamp.txtFontItalic = False
                            ElseIf oLayoutData.EngravingFontStyle = System.Drawing.FontStyle.Italic Then
                                objStamp.txtFontBold = False
                                objStamp.txtFontItalic = True
                            Else
                                objStamp.txtFontBold = False
                                objStamp.txtFontItalic = False
                            End If
                            oLayoutData = Nothing
                            objStamp.TxtRotation = CDbl(CDouble(EmbossText.Rotation).ToString)
                            ' The insertion point is taken from oFP. The feature name below uses
                            ' PortApplicationName alone, which the merge branch already set to
                            ' "CV" for non-footprints.
                            opt3 = GetInsertionPointForEmboss(oFP, EmbossText, oface)
                            If Not (opt3 Is Nothing) Then
                                Dim ofeatureCavity As Object
                                ofeatureCavity = partDoc.FeatureByName(strComponentFootprintID & "-" & oFP.PortApplicationName)
                                objStamp.CreateStampingText_New(opt3, oface, EmbossText.Text, ofeatureCavity, CInt(CDouble(EmbossText.Rotation)), False, Nothing, True, Nothing, 0.00001, Nothing, Nothing, "", Nothing, Nothing, 0, False)
                            Else
                                Dim dx1 As Double = 0.0
                                Dim dy1 As Double = 0.0
                                Dim dz1 As Double = 0.0
                                Const FACTOR11 As Double = 0.6667


                                Const FACTOR_DIA1 As Double = 0.5
                                Const FACTOR_DIA12 As Double = 2


                                Dim bDoChangeSystem1X As Boolean = False
                                Dim bDoChangeSystem1Y As Boolean = False
                                Dim bDoChangeSystem1Z As Boolean = False

                                Select Case DecideFaceSide(oface)
                                    Case "B"
                                        ' These offsets differ from the non-merged path. The
                                        ' factor 0.6667 is twice 0.33335, and the vertical offset
                                        ' is negated with 0.00075 subtracted. For example, a
                                        ' converted sum of 0.006 gives dy1 = -0.006 - 0.00075 =
                                        ' -0.00675.
                                        dy1 = -utility.ChangeValueInInternalUnit(evaluateCircleDia(oFP.Circle0Dia) * FACTOR_DIA1 + evaluateCircleDia(EmbossText.TextHeight), LengthUnit) - 0.00075
                                        ' With height 2 and 3 characters, the product is 2 * 3 *
                                        ' 0.6667 = 4.0002. If that converts to 0.004, dx1 =
                                        ' -0.002.
                                        dx1 = -utility.ChangeValueInInternalUnit(evaluateCircleDia(EmbossText.TextHeight) * Len(EmbossText.Text) * FACTOR11, LengthUnit) / FACTOR_DIA12
                                        bDoChangeSystem1Y = True
                                        bDoChangeSystem1X = True

                                    Case "C"
                                        dz1 = -utility.ChangeValueInInternalUnit(evaluateCircleDia(oFP.Circle0Dia) * FACTOR_DIA1 + evaluateCircleDia(EmbossText.TextHeight), LengthUnit) - 0.00075
                                        dx1 = -utility.ChangeValueInInternalUnit(evaluateCircleDia(EmbossText.TextHeight) * Len(EmbossText.Text) * FACTOR11, LengthUnit) / FACTOR_DIA12
                                        bDoChangeSystem1Z = True
                                        bDoChangeSystem1X = True

                                    Case "D"
                                        dy1 = -utility.ChangeValueInInternalUnit(evaluateCircleDia(oFP.Circle0Dia) * FACTOR_DIA1 + evaluateCircleDia(EmbossText.TextHeight), LengthUnit) - 0.00075
                                        dz1 = -utility.ChangeValueInInternalUnit(evaluateCircleDia(EmbossText.TextHeight) * Len(EmbossText.Text) * FACTOR11, LengthUnit) / FACTOR_DIA12
                                        bDoChangeSystem1Y = True
                                        bDoChangeSystem1Z = True

                                    Case "E"
                                        dy1 = -utility.ChangeValueInInternalUnit(evaluateCircleDia(oFP.Circle0Dia) * FACTOR_DIA1 + evaluateCircleDia(EmbossText.TextHeight), LengthUnit) - 0.00075
                                        dz1 = utility.ChangeValueInInternalUnit(evaluateCircleDia(EmbossText.TextHeight) * Len(EmbossText.Text) * FACTOR11, LengthUnit) / FACTOR_DIA12
                                        bDoChangeSystem1Y = True
                                        bDoChangeSystem1Z = True

                                    Case "F"
                                        dy1 = -utility.ChangeValueInInternalUnit(evaluateCircleDia(oFP.Circle0Dia) * FACTOR_DIA1 + evaluateCircleDia(EmbossText.TextHeight), LengthUnit) - 0.00075
                                        dx1 = utility.ChangeValueInInternalUnit(evaluateCircleDia(EmbossText.TextHeight) * Len(EmbossText.Text) * FACTOR11, LengthUnit) / FACTOR_DIA12
                                        bDoChangeSystem1Y = True
                                        bDoChangeSystem1X = True

                                    Case Else
                                        ' The default side is positive along Z, with 0.00075
                                        ' added: a converted sum of 0.006 gives 0.00675.
                                        dz1 = utility.ChangeValueInInternalUnit(evaluateCircleDia(oFP.Circle0Dia) * FACTOR_DIA1 + evaluateCircleDia(EmbossText.TextHeight), LengthUnit) + 0.00075
                                        dx1 = -utility.ChangeValueInInternalUnit(evaluateCircleDia(EmbossText.TextHeight) * Len(EmbossText.Text) * FACTOR11, LengthUnit) / FACTOR_DIA12
                                        bDoChangeSystem1Z = True
                                        bDoChangeSystem1X = True
                                End Select


                                Dim vPoints1(2) As Double
                                vPoints1(0) = oPoint.ArrayData(0) + dx1
                                vPoints1(1) = oPoint.ArrayData(1) + dy1
                                vPoints1(2) = oPoint.ArrayData(2) + dz1


                                ' The same unit round-trip rounding as in the non-merged path,
                                ' applied only to shifted axes.
                                If bDoChangeSystem1X Then vPoints1(0) = utility.ChangeValueInInternalUnit(Math.Round(utility.GetValueFromInternalUnit(vPoints1(0), LengthUnit), nDecimalLocation), LengthUnit)
                                If bDoChangeSystem1Y Then vPoints1(1) = utility.ChangeValueInInternalUnit(Math.Round(utility.GetValueFromInternalUnit(vPoints1(1), LengthUnit), nDecimalLocation), LengthUnit)
                                If bDoChangeSystem1Z Then vPoints1(2) = utility.ChangeValueInInternalUnit(Math.Round(utility.GetValueFromInternalUnit(vPoints1(2), LengthUnit), nDecimalLocation), LengthUnit)

                                Dim oPoint1 As SolidWorks.Interop.sldworks.MathPoint
                                oPoint1 = CType(swMathUtil.CreatePoint(vPoints1), SolidWorks.Interop.sldworks.MathPoint)
                                Dim ofeatureCavity As Object
                                ofeatureCavity = partDoc.FeatureByName(strComponentFootprintID & "-" & oFP.PortApplicationName)
                                objStamp.CreateStampingText(oPoint1, oface, EmbossText.Text, ofeatureCavity, CInt(CDouble(EmbossText.Rotation)), False, Nothing, True, Nothing, 0.00001)

                                oPoint1 = Nothing
                            End If
                            objStamp = Nothing
                            EmbossText = Nothing
                        End If
                    Catch ex As Exception
                        'Currently we can not emboss a text on Orifice plug
                    End Try

                    'Make screen painting automatic
                    partDoc.SetDisplayWhenAdded(True)
                    partDoc.SetAddToDB(False)
                    partDoc.FeatureManager.EnableFeatureTree = True
                    partDoc.FeatureManager.EnableFeatureTreeWindow = True
                    oModelView.EnableGraphicsUpdate = True
                    oModelView.SuppressWaitCursorDuringRedraw = True


                    'Get the feature name for the newly created cavity
                    stmpFeat = partDoc.FeatureByName(strComponentFootprintID & "-" & oFP.PortApplicationName)
                    'Store the current cavity data

                    Dim oCurrentCav As New CavityData(swApp, stmpFeat, partDoc, LengthUnit)
                    'After inserting the new feature,system should refresh the cavity data 
                    If (oCurrentCav.PrepareCavityForRead) Then
                    End If

                    ' The rotation captured from tmpStructureToStoreAddedOP is reapplied to
                    ' regular footprints. Advanced holes and a zero angle are skipped.
                    If Not selectedCavityData.IsAdvanceHoleCavity Then
                        If Not dAngle = 0 Then
                            RotateFootprintByAngle(swApp, partDoc, stmpFeat, dAngle)
                        End If
                    End If


                    ' Rebuilding before coloring lets the color step work on the rotated geometry.
                    partDoc.EditRebuild3()

                    'Make screen non repaintable
                    oModelView.SuppressWaitCursorDuringRedraw = False

                    partDoc.SetAddToDB(True)
                    partDoc.SetDisplayWhenAdded(False)
                    partDoc.FeatureManager.EnableFeatureTree = False
                    partDoc.FeatureManager.EnableFeatureTreeWindow = False
                    oModelView.EnableGraphicsUpdate = False

                    Dim oColor As New VESTColorCavity985.Coloring(swApp, partDoc, LengthUnit)
                    ' Coloring errors are swallowed so the display is still restored and the undo
                    ' record closed.
                    Try
                        oColor.ColorCavityWithCavityObject(stmpFeat, "", Nothing, Nothing, True)
                    Catch ex As Exception

                        oColor = Nothing


                    End Try
                    oColor = Nothing

                    partDoc.SetDisplayWhenAdded(True)
                    partDoc.SetAddToDB(False)
                    partDoc.FeatureManager.EnableFeatureTree = True
                    partDoc.FeatureManager.EnableFeatureTreeWindow = True
                    oModelView.EnableGraphicsUpdate = True
                    oModelView.SuppressWaitCursorDuringRedraw = True
                    ' This closes the undo record that was opened before the display was frozen in
                    ' this branch.
                    partDoc.Extension.FinishRecordingUndoObject(resManager.GetString("InsertOrificePlug"))

                End If
            End If
            oFP = Nothing
            oOPColl = Nothing
            opt1 = Nothing
            opt5 = Nothing
            skCvSketchSelection = Nothing
            skFPSketchSelection = Nothing
            mTransform = Nothing
        Catch ex As Exception
            ' The display is restored only when an undo record was opened, because every display
            ' change in this method happens after that point. Earlier exceptions just show the
            ' message.
            If bUndoStarted Then
                partDoc.SetDisplayWhenAdded(True)
                partDoc.SetAddToDB(False)
                partDoc.FeatureManager.EnableFeatureTree = True
                partDoc.FeatureManager.EnableFeatureTreeWindow = True
                oModelView.EnableGraphicsUpdate = True
                oModelView.SuppressWaitCursorDuringRedraw = True
                ' Toggle 196 is restored only if it was saved, which happens only in the
                ' non-virtual, non-merged path.
                If Not (oSavedToggle Is Nothing) Then swApp.SetUserPreferenceToggle(196, CBool(oSavedToggle))
                partDoc.Extension.FinishRecordingUndoObject(resManager.GetString("InsertOrificePlug"))
            End If
            ' Any exception not handled inside is reported to the user with its description in a
            ' critical message box.
            MsgBox(Err.Description, MsgBoxStyle.Critical, "MDTools")
        End Try
    End Sub
End Class
