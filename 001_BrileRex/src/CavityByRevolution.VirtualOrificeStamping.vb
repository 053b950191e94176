' Adds three kinds of extra geometry or data for cavities in a SolidWorks part: embossed stamping
' text beside a cavity, an envelope outline around a component feature, and the O-ring, undercut
' and slot cavities that belong to a parent cavity, gathered into caller collections. The stamping
' and outline methods find their target feature by name in the same way. For a footprint the name
' is ComponentID joined to PortApplicationName by "-", otherwise ComponentID alone. They rely on
' class-level state such as partDoc, swApp, oModelView, LengthUnit and nDecimalLocation.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports System.Runtime.InteropServices
Imports VESTReadCavityData985.Extensions.classes
Imports VelviNex
Imports VESTCavityStructure985

Partial Public Class CavityByRevolution

    ''' <summary>
    ''' Returns at once when no EmbossText is given. Otherwise it builds a stamping only when the
    ''' named feature exists. The text's anchor is oPoint shifted on two axes: one shift clears the
    ''' circle, the other centres the text along the face.
    ''' </summary>
    Public Sub CreateStampingInVirtualModeForOR(ByRef oCavityStruct As CCavityStructure, ByVal oPoint As MathPoint, ByVal oface As Face2, ByVal ParentCavityData As CavityData, Optional ByVal EmbossText As VelviNex.EmbossText = Nothing)
        If EmbossText Is Nothing Then Exit Sub
        Dim swFeat As Object
        If Not oCavityStruct.IsFootPrint Then
            swFeat = CType(partDoc, Object).FeatureByName(oCavityStruct.ComponentID)
        Else
            swFeat = CType(partDoc, Object).FeatureByName(oCavityStruct.ComponentID & "-" & oCavityStruct.PortApplicationName)
        End If

        ' Graphics updates on the shared view are switched off while the text is built, and the
        ' Finally block always switches them back on.
        oModelView.EnableGraphicsUpdate = False
        Try

        If Not swFeat Is Nothing Then
            Dim oEmb As New VESTEmbossText985.Stamping(swApp, partDoc, partDoc, LengthUnit)
            Dim oLayoutVar As New LayoutVariables(swApp, partDoc)

            oEmb.StampingTextSize = EmbossText.TextHeight
            ' When the layout gives no engraving font name, the text falls back to Arial.
            oEmb.StampingTextFontName = IIf(oLayoutVar.EngravingFontName <> String.Empty, oLayoutVar.EngravingFontName, "Arial")
            ' The rotation goes through CommonFunctions.CDouble, then a string, then back to
            ' Double before it is stored.
            oEmb.TxtRotation = CDbl(CommonFunctions.CDouble(EmbossText.Rotation).ToString)

            ' Only an exact Bold or Italic style is matched. A combined Bold and Italic value
            ' matches neither branch, so the text comes out regular.
            If oLayoutVar.EngravingFontStyle = System.Drawing.FontStyle.Bold Then
                oEmb.txtFontBold = True
                oEmb.txtFontItalic = False
            ElseIf oLayoutVar.EngravingFontStyle = System.Drawing.FontStyle.Italic Then
                oEmb.txtFontBold = False
                oEmb.txtFontItalic = True
            Else
                oEmb.txtFontBold = False
                oEmb.txtFontItalic = False
            End If
            oLayoutVar = Nothing
            Dim dXOffset As Double = 0
            Dim dYOffset As Double = 0
            Dim dZOffset As Double = 0

            Dim isApplyXOffset As Boolean = False
            Dim isApplyYOffset As Boolean = False
            Dim isApplyZOffset As Boolean = False
            ' The face side letter picks which two axes are shifted. The clearance shift is half
            ' the evaluated Circle0Dia plus the evaluated text height, converted to internal
            ' units, less 0.00075. The centring shift is minus half the estimated width, which is
            ' height × character count × 0.6667. For an evaluated height of 2 and a 3-character
            ' text, the width estimate is about 4.0 and the shift is about 2.0 before conversion.
            Select Case CommonFunctions.DecideFaceSide(oface)
                Case "B"
                    dYOffset = utility.ChangeValueInInternalUnit(MOrificePlug.evaluateCircleDia(ParentCavityData.Circle0Dia) * 0.5 + MOrificePlug.evaluateCircleDia(EmbossText.TextHeight), LengthUnit) - 0.00075
                    dXOffset = -utility.ChangeValueInInternalUnit((MOrificePlug.evaluateCircleDia(EmbossText.TextHeight) * Len(EmbossText.Text) * 0.6667), LengthUnit) / 2
                    isApplyYOffset = True
                    isApplyXOffset = True
                Case "C"
                    dZOffset = utility.ChangeValueInInternalUnit(MOrificePlug.evaluateCircleDia(ParentCavityData.Circle0Dia) * 0.5 + MOrificePlug.evaluateCircleDia(EmbossText.TextHeight), LengthUnit) - 0.00075
                    dXOffset = -utility.ChangeValueInInternalUnit((MOrificePlug.evaluateCircleDia(EmbossText.TextHeight) * Len(EmbossText.Text) * 0.6667), LengthUnit) / 2
                    isApplyZOffset = True
                    isApplyXOffset = True
                Case "D"
                    dYOffset = utility.ChangeValueInInternalUnit(MOrificePlug.evaluateCircleDia(ParentCavityData.Circle0Dia) * 0.5 + MOrificePlug.evaluateCircleDia(EmbossText.TextHeight), LengthUnit) - 0.00075
                    dZOffset = -utility.ChangeValueInInternalUnit((MOrificePlug.evaluateCircleDia(EmbossText.TextHeight) * Len(EmbossText.Text) * 0.6667), LengthUnit) / 2
                    isApplyYOffset = True
                    isApplyZOffset = True
                Case "E"
                    dYOffset = utility.ChangeValueInInternalUnit(MOrificePlug.evaluateCircleDia(ParentCavityData.Circle0Dia) * 0.5 + MOrificePlug.evaluateCircleDia(EmbossText.TextHeight), LengthUnit) - 0.00075
                    ' Side E is the only case that centres along positive Z. Side D centres along
                    ' negative Z.
                    dZOffset = utility.ChangeValueInInternalUnit((MOrificePlug.evaluateCircleDia(EmbossText.TextHeight) * Len(EmbossText.Text) * 0.6667), LengthUnit) / 2
                    isApplyYOffset = True
                    isApplyZOffset = True
                Case "F"
                    dYOffset = utility.ChangeValueInInternalUnit(MOrificePlug.evaluateCircleDia(ParentCavityData.Circle0Dia) * 0.5 + MOrificePlug.evaluateCircleDia(EmbossText.TextHeight), LengthUnit) - 0.00075
                    ' Side F centres along positive X, while sides B, C and the default centre
                    ' along negative X.
                    dXOffset = utility.ChangeValueInInternalUnit((MOrificePlug.evaluateCircleDia(EmbossText.TextHeight) * Len(EmbossText.Text) * 0.6667), LengthUnit) / 2
                    isApplyYOffset = True
                    isApplyXOffset = True
                ' Any other side letter shifts along negative Z and negative X. Here 0.00075 is
                ' added back rather than subtracted, because the clearance runs the other way.
                Case Else
                    dZOffset = -utility.ChangeValueInInternalUnit(MOrificePlug.evaluateCircleDia(ParentCavityData.Circle0Dia) * 0.5 + MOrificePlug.evaluateCircleDia(EmbossText.TextHeight), LengthUnit) + 0.00075
                    dXOffset = -utility.ChangeValueInInternalUnit(MOrificePlug.evaluateCircleDia(EmbossText.TextHeight) * Len(EmbossText.Text) * 0.6667, LengthUnit) / 2
                    isApplyZOffset = True
                    isApplyXOffset = True
            End Select

            Dim arrData(2) As Double
            arrData(0) = oPoint.ArrayData(0) + dXOffset
            arrData(1) = oPoint.ArrayData(1) + dYOffset
            arrData(2) = oPoint.ArrayData(2) + dZOffset
            ' Only the shifted axes are rounded. Each is converted to the user length unit,
            ' rounded to nDecimalLocation decimals and converted back. Unshifted axes keep
            ' oPoint's raw value.
            If isApplyXOffset Then _
                arrData(0) = utility.ChangeValueInInternalUnit(Math.Round(utility.GetValueFromInternalUnit(arrData(0), LengthUnit), nDecimalLocation), LengthUnit)
            If isApplyYOffset Then _
                arrData(1) = utility.ChangeValueInInternalUnit(Math.Round(utility.GetValueFromInternalUnit(arrData(1), LengthUnit), nDecimalLocation), LengthUnit)
            If isApplyZOffset Then _
                arrData(2) = utility.ChangeValueInInternalUnit(Math.Round(utility.GetValueFromInternalUnit(arrData(2), LengthUnit), nDecimalLocation), LengthUnit)

            Dim TextPoint As MathPoint = DirectCast(swMathUtil.CreatePoint(arrData), MathPoint)
            ' The rotation is passed again here as a number, alongside the TxtRotation set
            ' earlier.
            oEmb.CreateStampingText(TextPoint, oface, EmbossText.Text, swFeat, CommonFunctions.CDouble(EmbossText.Rotation), False, Nothing, True, Nothing, 0.00001)
            oEmb = Nothing


            EmbossText = Nothing
            TextPoint = Nothing
            ' Updates are also re-enabled here, and the Finally repeats this for the path where
            ' swFeat is Nothing or an exception escapes.
            oModelView.EnableGraphicsUpdate = True
        End If
        Finally
            oModelView.EnableGraphicsUpdate = True
        End Try

    End Sub

    ''' <summary>
    ''' Builds an envelope only when the feature exists and Free9 holds text, which is passed to
    ''' CreateEnvelope. Footprints qualify only when CavityID equals FootPrintID, ignoring case.
    ''' Non-footprint cavities of type BH are skipped.
    ''' </summary>
    Public Sub CreateVirtualComponentOutline(ByRef oCavityStruct As CCavityStructure)
        Dim oFeat As Object
        If Not oCavityStruct.IsFootPrint Then
            oFeat = CType(partDoc, Object).FeatureByName(oCavityStruct.ComponentID)
        Else
            oFeat = CType(partDoc, Object).FeatureByName(oCavityStruct.ComponentID & "-" & oCavityStruct.PortApplicationName)
        End If
        If oFeat Is Nothing Then Exit Sub
        ' Or does not short-circuit, so CavityID and FootPrintID are lowered even when IsFootPrint
        ' is False. Both must therefore be non-null.
        If oCavityStruct.IsFootPrint = False Or (oCavityStruct.CavityID.ToLowerInvariant = oCavityStruct.FootPrintID.ToLowerInvariant) = True Then
            If oCavityStruct.CavityType.ToLowerInvariant <> "BH".ToLowerInvariant Or oCavityStruct.IsFootPrint = True Then
                ' A null Free9 is normalised to empty, so the check below treats it as "no
                ' envelope".
                If (oCavityStruct.Free9 Is Nothing) Then oCavityStruct.Free9 = String.Empty
                If oCavityStruct.Free9 <> String.Empty Then

                    Dim oEnv As New VESTAssyEnvelope985.CreateEnvelope(swApp, partDoc, LengthUnit)

                    oEnv.CreateEnvelope(oFeat, oCavityStruct.Free9, False, True)

                    oEnv = Nothing

                End If
            End If
        End If
    End Sub

    Private Sub WriteToLog(ByVal [Str] As String)
        ' Opens the log in append mode, so each call adds one line and creates the file if it is
        ' missing. Using closes the writer after every line.
        Using sw As New System.IO.StreamWriter("C:\WELRITO\ConvertManifold.txt", True)
            sw.WriteLine([Str])
        End Using
    End Sub

    ''' <summary>
    ''' Adds to the caller's collections without clearing them, so repeated calls accumulate
    ''' entries. Cavities of any type other than UNDERCUT, SLOT or ORING are ignored.
    ''' </summary>
    Public Sub PopulateDataForOringAndUnderCutsOfCavity(ByVal ParentCavityID As String, ByVal AllCavityCollection As Collection, _
                                                        ByRef OringColl As Collection, ByRef oUnderCutCavityColl As Collection, _
                                                        Optional ByRef oSlotCavityCollection As Collection = Nothing, _
                                                        Optional ByVal CutAndPaste As Boolean = False, _
                                                        Optional ByVal IsChangeModelCord As Boolean = False, _
                                                        Optional ByVal oCavityCP As MathPoint = Nothing, _
                                                        Optional ByVal OtherCavityID As String = "", Optional ByVal AddBuiltInCav As Boolean = True)
        Dim oOringCollection As New Collection
        Dim oUnderCutCollection As New Collection
        Dim oSlotCollection As New Collection

        Dim oCavity As CavityData
        ' The cavity type is compared case-insensitively to split the input into three local lists
        ' before any matching against the parent.
        For Each oCavity In AllCavityCollection
            If oCavity.CavityType.ToUpperInvariant = "UNDERCUT".ToUpperInvariant Then
                oUnderCutCollection.Add(oCavity)
            ElseIf oCavity.CavityType.ToUpperInvariant = "SLOT".ToUpperInvariant Then
                oSlotCollection.Add(oCavity)
            ElseIf oCavity.CavityType.ToUpperInvariant = "ORING".ToUpperInvariant Then
                oOringCollection.Add(oCavity)
            End If
        Next

        Try
            'Populating Oring Data
            Dim oOringData As CavityData
            For Each oOringData In oOringCollection
                Dim oOringStruct As New VelviNex.CORing
                oOringData.PopulateCavityObject(oOringStruct)
                ' O-rings match on Free1 exactly, with case and spaces significant. Undercuts, by
                ' contrast, are trimmed and compared ignoring case.
                If oOringData.Free1 = ParentCavityID Then
                    oOringStruct.IsBuiltInOR = oOringData.IsBulitInOR
                    OringColl.Add(oOringStruct)
                End If
            Next

            'Populating Undercut Data
            Dim oUnderCutCavstruct As CavityData
            For Each oUnderCutCavstruct In oUnderCutCollection
                ' When AddBuiltInCav is False, built-in undercuts are left out entirely.
                If Not AddBuiltInCav AndAlso oUnderCutCavstruct.IsBulitInUC Then Continue For
                Dim oUCStruct As New CCavityStructure
                If (Trim(oUnderCutCavstruct.Free1).ToUpperInvariant = Trim(ParentCavityID).ToUpperInvariant) And _
                    (UCase(oUnderCutCavstruct.CavityType) = UCase("UNDERCUT")) Then
                    Call mdlCutOrCopyAndPasteCavity.CopyDataInStructureFromCavity(oUnderCutCavstruct, oUCStruct, False, False)
                    oUCStruct.IsBuiltInUC = oUnderCutCavstruct.IsBulitInUC
                    ' Free5 receives the computed under offset only for non-virtual undercuts.
                    ' Virtual ones keep whatever CopyDataInStructureFromCavity copied.
                    If Not oUnderCutCavstruct.IsVirtual Then oUCStruct.Free5 = CommonFunctions.GetUnderOffset(oUnderCutCavstruct, LengthUnit)
                    oUnderCutCavityColl.Add(oUCStruct)
                    oUCStruct = Nothing
                End If
                oUnderCutCavstruct = Nothing
            Next

            ' Slots are processed when the caller supplied a slot collection or asked for
            ' CutAndPaste. A slot matches when its trimmed Free1 equals ParentCavityID, compared
            ' case-sensitively.
            If Not oSlotCavityCollection Is Nothing Or CutAndPaste = True Then
                Dim oSlotCavity As CavityData
                For Each oSlotCavity In oSlotCollection
                    If Trim(oSlotCavity.Free1) = ParentCavityID And UCase(oSlotCavity.CavityType) = "SLOT" Then
                        Dim oSlotCavstruct As New CCavityStructure
                        ' The slot's data is copied into a structure first, so it survives the
                        ' feature deletion that CutAndPaste performs next.
                        Call mdlCutOrCopyAndPasteCavity.CopyDataInStructureFromCavity(oSlotCavity, oSlotCavstruct, False, False)
                        oSlotCavstruct.IsBuiltInUC = oSlotCavity.IsBulitInUC

                        If Not oSlotCavityCollection Is Nothing Then oSlotCavityCollection.Add(oSlotCavstruct)
                        If CutAndPaste Then
                            ' The return value of the delete is not acted on, so a failed delete
                            ' leaves the slot in the model.
                            If layoutVariables.DeleteCavityOrFootPrint(swApp, partDoc, oSlotCavity.swFeature, True, True, True) Then

                            End If
                        End If
                        oSlotCavstruct = Nothing
                    End If

                Next
            End If

        Catch ex As Exception
            ' Any exception is reported in a message box and swallowed. OringColl and the other
            ' collections may then hold only part of the results.
            MsgBox("Error in Populating O-Ring and Undercut information. " & ex.Message)
        End Try

    End Sub

End Class
