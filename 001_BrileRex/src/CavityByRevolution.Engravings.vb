' Places stored text engravings onto a face of a cavity in the part. CopyEngravings resolves the
' target cavity, expanding a footprint cavity into all of its member cavities, and passes each
' prepared CavityData to InsertEngraving. InsertEngraving matches engravings to the cavity by ID,
' finds the cavity centre and shifts it by the engraving's offset, which CavityFaceMapping may
' correct. It then creates the stamped text using the class's shared swApp, partDoc, oModelView
' and LengthUnit. Every cavity must pass PrepareCavityForRead before its data is used.
Imports VESTColorCavity985
Imports EvroBex
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.swpublished
Imports VESTEmbossText985
Imports VESTReadCavityData985.Extensions.classes
Imports LorviZa
Imports CavityXSectionControl985
Imports FenleVio
Imports RalvoDor
Imports CALRATRO
Imports EvraVik
Imports FendeLia
Imports VelviNex
Imports VESTVirtualFeature985.VESTVirtualFeature985
Imports LanneTec
Imports FenvaTix


Partial Public Class CavityByRevolution


#Region "Stamping "
    ''' <summary>
    ''' Does nothing when the engraving collection is empty. Any exception raised while resolving
    ''' cavities or inserting engravings is caught here and shown in a critical message box instead
    ''' of being propagated.
    ''' </summary>
    Public Sub CopyEngravings(ByVal oCavity As Feature, ByVal oface As Face2, ByVal EngravingColl As Collection)

        Dim ProcessedCavityCol As Collection
        Try

            If EngravingColl.Count > 0 Then
                ProcessedCavityCol = New Collection
                Dim CavityData As New CavityData(swApp, oCavity, partDoc, LengthUnit)
                ' A cavity that cannot be prepared for reading gets no engravings.
                If CavityData.PrepareCavityForRead Then
                    If CavityData.IsFootPrint Then

                        'One engraving will applied on all cavities as footprint , hence we need to change the center point
                        CavityData.GetAllCavitiesOfFootprint(ProcessedCavityCol)
                        If ProcessedCavityCol.Count > 0 Then
                            ' Footprint members that fail preparation are skipped one by one, so
                            ' the remaining members still receive the engravings.
                            For Each FootprintCavitity As Feature In ProcessedCavityCol
                                Dim FootCavityData As New CavityData(swApp, FootprintCavitity, partDoc, LengthUnit)
                                If FootCavityData.PrepareCavityForRead Then
                                    InsertEngraving(EngravingColl, oface, FootCavityData)
                                End If
                            Next
                        End If
                    Else
                        InsertEngraving(EngravingColl, oface, CavityData)

                    End If

                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message, vbCritical, "MDTools")
        End Try


    End Sub

    ''' <summary>
    ''' Only engravings whose AttachedCavityID matches the cavity's ID are inserted, ignoring case
    ''' and the spaces around the engraving's ID. All other engravings are passed over.
    ''' </summary>
    Public Sub InsertEngraving(ByVal EngravingColl As Collection, ByVal oface As Face2, ByVal oCavity As CavityData)
        Dim oUtility As New VESTReadCavityData985.Extensions.classes.Utility
        For Each StampEng As stampinfo In EngravingColl
            If StampEng.AttachedCavityID.Trim.ToUpperInvariant = oCavity.CavityID.ToUpperInvariant Then
                ' Before each insertion, database insertion is turned on and display, feature tree
                ' and graphics updates are turned off, so the text is built without redrawing the
                ' model.
                oModelView.SuppressWaitCursorDuringRedraw = False
                partDoc.SetAddToDB(True)
                partDoc.SetDisplayWhenAdded(False)
                partDoc.FeatureManager.EnableFeatureTree = False
                partDoc.FeatureManager.EnableFeatureTreeWindow = False
                oModelView.EnableGraphicsUpdate = False

                Dim Obj As New VESTEmbossText985.Stamping(swApp, partDoc, partDoc, LengthUnit)

                Dim pntFound As Boolean
                Dim oCenterpnt As MathPoint
                ' A regular cavity uses its model-space centre, and the engraving is skipped if no
                ' centre is found. A sun cavity takes its centre point on the face instead.
                If Not oCavity.IsSunCavity Then
                    pntFound = oCavity.CavityCenterModelCord(oCenterpnt)
                    If pntFound Then

                    Else
                        Continue For
                    End If
                Else
                    oCenterpnt = oCavity.getCavityCenterPointOnFace(swApp.GetMathUtility)
                End If

                Dim X, Y, z As Double
                X = 0
                Y = 0
                z = 0
                ' Without a face mapping for the cavity, the engraving keeps its own offset.
                Dim vPoints() As Double = {StampEng.DiffInXCor, StampEng.DiffInYcor, StampEng.DiffInZcor}

                'XSL
                Dim facename As String = CommonFunctions.DecideActualFaceSide(oface)

                Dim cavitysideMb As String = ""
                Try
                    ' When the cavity has a face mapping, CalculateFaceDifferences may rewrite the
                    ' offset array in place for the face side being stamped. Any failure here is
                    ' ignored, and the offsets are used as they then stand.
                    If CavityFaceMapping.ContainsKey(oCavity.CavityID) Then
                        cavitysideMb = CavityFaceMapping(oCavity.CavityID)
                        CalculateFaceDifferences(cavitysideMb, facename, StampEng, vPoints)
                    End If
                Catch ex As Exception

                End Try
                'XEL


                Dim pts(2) As Double
                ' The stamp point is the centre plus the offset. For example, centre (0.01, 0.02,
                ' 0) with offset (0.005, 0, 0) gives (0.015, 0.02, 0).
                pts(0) = oCenterpnt.ArrayData(0) + vPoints(0)
                pts(1) = oCenterpnt.ArrayData(1) + vPoints(1)
                pts(2) = oCenterpnt.ArrayData(2) + vPoints(2)
                Dim Cpnt As MathPoint = swMathUtil.CreatePoint(pts)
                Dim SideOSketchPlane As Boolean = True
                ' A positive cut depth switches the stamp to the other side of the sketch plane. A
                ' depth of zero or less keeps the default side.
                If StampEng.DepthOfCut > 0 Then
                    SideOSketchPlane = False
                End If

                Obj.StampingTextSize = CStr(StampEng.TextHeight)
                ' An empty font name falls back to Arial.
                Obj.StampingTextFontName = IIf(StampEng.TextFont <> String.Empty, StampEng.TextFont, "Arial")
                Obj.TxtRotation = CommonFunctions.CDouble(CStr(StampEng.TextRotation)).ToString
                Obj.StampingTextColor = StampEng.FontColor
                Obj.TxtHAlignment = swTextJustification_e.swTextJustificationLeft
                Obj.TxtVAlignment = swTextAlignmentVertical_e.swTextAlignmentMiddle
                Obj.txtFontBold = StampEng.IsBold
                Obj.txtFontItalic = StampEng.IsItalic
                Obj.txtFontUnderLine = StampEng.IsUnderline
                Obj.txtFontStrikeThru = StampEng.IsFontStrikeThru
                ' Events are attached only around the stamping call, and the Finally block
                ' detaches them even when CreateStampingText throws.
                oUtility.AttachSWEvents(partDoc, 1)
                Try
                    Obj.CreateStampingText(Cpnt, oface, StampEng.StampName, oCavity.swFeature, CommonFunctions.CDouble(CStr(StampEng.TextRotation)), False, Nothing, SideOSketchPlane, Nothing, StampEng.DepthOfCut)
                Finally
                    oUtility.AttachSWEvents(partDoc, 0)
                End Try


                ' References are released so that each pass of the loop builds a fresh Stamping
                ' object.
                Obj = Nothing
                StampEng = Nothing
                Cpnt = Nothing

            End If
        Next
    End Sub
#End Region

End Class
