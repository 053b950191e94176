' Draws a closed, fully dimensioned cavity profile into the active sketch, starting at oPt1 and
' returning its closing segment through Axis. CreateCavityWithParam gets a step table and a port
' table from ExtractCavityData, draws the top of the profile, then walks the 13 step rows in order
' of increasing depth. For each row it draws the straight wall, then a flat shoulder or a taper
' down to the next step's diameter, and splits those pieces wherever a port's depth range starts
' or ends on them. It records each named dimension either in oParametersName as "name;Label_row"
' or in oPortDimParametersName by port slot and start/end column. User preference toggle 9 is
' switched off for the run; it is put back at the normal end, and every Return False path restores
' it through EndCavityWithParamFailed, which also closes the sketch.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.swpublished
Imports SolidWorks.Interop.swcommands
Imports System.Math
Imports VestLocalization.VESTCommands
Imports VESTReadCavityData985
Imports VESTCavityStructure985
Imports VelviNex
Imports VESTColorCavity985
Imports VESTAssyEnvelope985
Imports VESTEmbossText985
Imports FenleVio
Imports VESTORingGroove985
Imports VESTVirtualFeature985
Imports VESTCavityGraphics985
Imports VESTNetColor985
Imports VESTCavityBrowser985
Imports VESTMDToolsSettings985
Imports VESTDRC985
Imports System.Windows
Imports VESTSelect985
Imports RalvoDor

Partial Public Class CavityByRevolution
    ''' <summary>
    ''' Returns True when the whole profile has been drawn, or False when a required dimension
    ''' cannot be created. The profile's start point is made coincident with oPt1. The first wall is
    ''' kept perpendicular to oLnForPl. Axis receives the segment that runs from the last drawn
    ''' point back to the start, parallel to the first wall. From oCavityStruct the drawing uses
    ''' IsFootPrint and whatever ExtractCavityData takes from it.
    ''' </summary>
    Function CreateCavityWithParam(ByRef oCavityStruct As VESTCavityStructure985.CCavityStructure, ByRef oPt1 As SolidWorks.Interop.sldworks.SketchPoint, ByRef Axis As SolidWorks.Interop.sldworks.SketchSegment, ByRef oLnForPl As SolidWorks.Interop.sldworks.SketchSegment) As Boolean

        ' With On Error Resume Next, a failing API call does not stop the method: the statement is
        ' skipped and the variable it would have set keeps its old value. Only the explicit
        ' Nothing checks below turn such a failure into a False result.
        On Error Resume Next
        Dim bUseHiddenLines As Integer
        ' The current state of toggle 9 is saved before it is switched off, so that both the
        ' normal end and EndCavityWithParamFailed can put it back.
        bUseHiddenLines = swApp.GetUserPreferenceToggle(9)
        swApp.SetUserPreferenceToggle(9, False)
        ' oParametersName is rebuilt on every call. Each entry is a dimension name and a label
        ' such as CircleDia_0, CircleDepth_3 or CircleAngle_5, joined by a semicolon; the number
        ' is a row of PortDimData.
        oParametersName = New Collection
        ' PortDimData has rows 0 to 12. As used below, column 0 is the step diameter (zero means
        ' an empty row), column 1 is the depth where the step's straight wall ends, and column 2
        ' is the taper angle in radians, measured so that pi/2 gives a flat shoulder.
        Dim PortDimData(12, 2) As Double
        ' Only rows 1 to iNrPorts are read. Column 0 is a port's start depth, column 1 its end
        ' depth, and column 2 the slot in oPortDimParametersName that receives that port's
        ' dimension names.
        Dim PortData(6, 2) As Double
        Dim iCounter As Short
        Dim iNrPorts As Short
        Dim iCounter1 As Short
        Dim iCounter2 As Short
        Dim iCounter3 As Short
        Dim Rad0 As Double 'Radius of circle 0
        Dim Rad0n As Double
        Dim RotAngle As Double 'Rotation angle of the core, used for tapered circles.
        Dim PortDistMax As Double
        Dim SinMax As Double
        Dim PortDepthMin As Double
        Dim RadMin As Double
        Dim ArrayofPoints As Object
        Dim PointData(1) As Object
        Dim suc As Boolean
        Dim PortDmeterMin As Double
        Dim arrLeaveCh(12) As Short
        ' oPortDimParametersName(slot, 1) receives the dimension at a port's start depth and
        ' (slot, 2) the one at its end depth. Because slot comes from PortData column 2, it must
        ' lie between 0 and 6.
        ReDim oPortDimParametersName(6, 2)
        Dim CurMPort As Boolean
        Dim FirstPort As Boolean
        Dim PortDiaMin As Double
        Dim PortDiaMax As Double
        Dim oline1 As SolidWorks.Interop.sldworks.SketchSegment
        Dim oline3 As SolidWorks.Interop.sldworks.SketchSegment
        Dim oline2 As SolidWorks.Interop.sldworks.SketchSegment = Nothing
        Dim oline As SolidWorks.Interop.sldworks.SketchSegment
        Dim ListThings As Object
        Dim ListSegments As Object
        Dim P0 As SolidWorks.Interop.sldworks.SketchPoint
        Dim P1 As SolidWorks.Interop.sldworks.SketchPoint
        Dim oLastPoint As SolidWorks.Interop.sldworks.SketchPoint
        Dim Lx As Object
        Dim oLineDia As SolidWorks.Interop.sldworks.SketchSegment
        Dim oDim As SolidWorks.Interop.sldworks.DisplayDimension
        Dim Dim1 As SolidWorks.Interop.sldworks.Dimension
        Dim Dim2 As SolidWorks.Interop.sldworks.Dimension
        Dim DimTotal As SolidWorks.Interop.sldworks.Dimension = Nothing
        Dim DeltaDim As Double
        ' DeltaDim is counted in inches. Each depth dimension first adds 0.1, then is placed at
        ' DeltaDim * 0.0254 metres in X. So the first one sits at 0.6 in (0.01524 m), and each
        ' later one 2.54 mm further out, keeping the stacked depth dimensions apart.
        DeltaDim = 0.5
        Dim Dim3 As SolidWorks.Interop.sldworks.Dimension
        Dim Dim4 As SolidWorks.Interop.sldworks.Dimension
        Dim Dim5 As SolidWorks.Interop.sldworks.Dimension
        Dim Dim6 As SolidWorks.Interop.sldworks.Dimension
        Dim oPoint As SolidWorks.Interop.sldworks.SketchPoint
        Dim OneVal As Double
        Dim iPo As Short
        Dim PortsDepth(12) As Double
        Dim PortsDepthMax(2) As Double


        RotAngle = (oCavityStruct.AngleBeta * 3.14159265358979) / 180
        Dim oMathPoint As SolidWorks.Interop.sldworks.MathPoint
        Dim oRelPoint As SolidWorks.Interop.sldworks.SketchPoint
        Dim PosX As Double
        Dim Serch As Boolean
        ' From here on, all geometry is driven by PortDimData, PortData and iNrPorts as they stand
        ' after this call, plus IsFootPrint.
        Call ExtractCavityData(oCavityStruct, PortDimData, PortData, iNrPorts, iPo)
        ' 1.2217304763960295 rad is 70 degrees, so Rad0 is D/4 + D·tan 70°. For a first diameter D
        ' of 0.01 this is 0.0025 + 0.0275, about 0.03. Rad0 is the length of the first wall and of
        ' the wall parallel to it.
        Rad0 = PortDimData(0, 0) / 4 + PortDimData(0, 0) * Tan(1.2217304763960295) 'comes from circles tangency relation
        swSketch = partDoc.GetActiveSketch2()
        ' The inverse transform is passed to every dimension helper, together with the
        ' sketch-space placement coordinates computed at each call.
        Transform = swSketch.ModelToSketchTransform
        InvTransform = Transform.Inverse

        'Now Let's continue with the Sketch
        ArrayofPoints = swSketch.GetSketchPoints()
        ' The profile starts from the last point in the sketch's point list. That point is tied
        ' coincident to oPt1, so the profile follows oPt1.
        oLastPoint = ArrayofPoints(UBound(ArrayofPoints))
        swSketchRelMan = swSketch.RelationManager
        swsketchrel = AddRelationOfType(oPt1, oLastPoint, swConstraintType_e.swConstraintType_COINCIDENT)

        'Making first line
        Rad0n = oLastPoint.X
        ' oline1 rises Rad0 from the start point and is the reference for everything after it:
        ' walls are made parallel to it, angles are measured from it, and diameter dimensions are
        ' measured to it. Rad0n, the start X stored just above, is where shoulder and taper lines
        ' aim, at Rad0n + RadMin/2, the next diameter's radius from that X.
        oline1 = partDoc.CreateLine2(oLastPoint.X, oLastPoint.Y, 0, oLastPoint.X, oLastPoint.Y + Rad0, 0) 'First line
        swsketchrel = AddRelationOfType(oline1, oLnForPl, swConstraintType_e.swConstraintType_PERPENDICULAR)
        oRelPoint = oline1.getstartPoint2()
        ' Only the start of oline1 is pinned to oPt1; its length is left to the dimension created
        ' next.
        swsketchrel = AddRelationOfType(oRelPoint, oPt1, swConstraintType_e.swConstraintType_COINCIDENT)
        oline = oline1
        P0 = oline.GetStartPoint2
        P1 = oline.GetEndPoint2
        OneVal = (P1.Y + P0.Y) / 2
        ' The length dimension is placed 0.0127 m (half an inch) left of the line at its
        ' mid-height. It is retried once, and if both attempts return Nothing the sketch is closed
        ' and False returned. Most dimensions below follow the same try-then-fail pattern.
        swDisplayDimension = CreateDimensionNew(P0, P1, P1.X - 0.0127, OneVal, 0, InvTransform, False)
        If swDisplayDimension Is Nothing Then
            swDisplayDimension = CreateDimensionNew(P0, P1, P1.X - 0.0127, OneVal, 0, InvTransform, False)
        End If
        If swDisplayDimension Is Nothing Then Return EndCavityWithParamFailed(bUseHiddenLines)
        Dim6 = swDisplayDimension.GetDimension
        ' oLineDia runs right from the top of oline1 by half the first diameter and is kept
        ' perpendicular to oline1.
        oLineDia = partDoc.CreateLine2(P1.X, P1.Y, 0, P1.X + PortDimData(0, 0) / 2, P1.Y, 0)
        swsketchrel = AddRelationOfType(oLineDia, oline1, swConstraintType_e.swConstraintType_PERPENDICULAR)
        oline = oLineDia
        P0 = oline.GetStartPoint2
        P1 = oline.GetEndPoint2
        swDisplayDimension = CreateDimensionBold(P0, P1, (P1.X + P0.X) / 2, (P1.Y + P0.Y) / 2 + 0.0127, 0, InvTransform)
        Dim4 = swDisplayDimension.GetDimension()
        ' strCircle0ParamName also keeps this name outside the collection. iCounter has not been
        ' assigned yet, so it is still 0 and the label becomes CircleDia_0.
        strCircle0ParamName = Dim4.Name
        oParametersName.Add(strCircle0ParamName & ";" & "CircleDia_" & CStr(iCounter))

        ' This wall drops Rad0 from the right end of oLineDia. The parallel relation and
        ' SAMELENGTH with oline1 tie it to oline1's length, so it ends back at the start point's
        ' height.
        oline = partDoc.CreateLine2(P1.X, P1.Y, 0, P1.X, P1.Y - Rad0, 0)
        swsketchrel = AddRelationOfType(oline, oline1, swConstraintType_e.swConstraintType_PARALLEL)
        ' SketchAddConstraints acts on the current selection. The first Select4 with False
        ' replaces anything already selected, and the second with True adds to it, so the
        ' constraint gets exactly these two segments. Every selection pair below keeps this order.
        suc = oline.Select4(False, swSelData)
        suc = oline1.Select4(True, swSelData)
        partDoc.SketchAddConstraints("sgSAMELENGTH")

        P1 = oline.GetEndPoint2
        ' oline3 runs back from the bottom of the right wall to the start point and is made
        ' construction geometry. It is the datum that rows 0 and 12 measure their closing depths
        ' from. Its start point oPoint supplies the Y that is averaged with each new end point to
        ' centre depth dimension text.
        oline3 = partDoc.CreateLine2(P1.X, P1.Y, 0, oLastPoint.X, oLastPoint.Y, 0)
        oRelPoint = oline3.getendpoint2
        swsketchrel = AddRelationOfType(oRelPoint, oPt1, swConstraintType_e.swConstraintType_COINCIDENT)
        oline3.ConstructionGeometry = True
        oPoint = oline3.GetStartPoint2
        ' SinMax is the depth where the current row's wall begins. PortDmeterMin is the depth the
        ' drawn chain has reached, taken as the absolute sketch Y of its end. Both start at zero.
        SinMax = 0
        PortDmeterMin = 0

        ' Each pass handles one step row. P1 always holds the current end of the chain, so every
        ' new segment starts where the last one ended. That order also means depth dimensions and
        ' labels are produced row by row, from the top of the cavity downward.
        For iCounter = 0 To 12
            Serch = False
            RadMin = 0
            ' SinMax takes the previous pass's PortDepthMin. PortDepthMin is cleared on every pass
            ' but set only by non-empty rows, so after an empty row SinMax keeps the last drawn
            ' row's value. Example: row 2 ends at 0.03 and row 3 is empty, so row 4's wall still
            ' starts at 0.03.
            If PortDepthMin <> 0 Then
                SinMax = PortDepthMin
            End If
            PortDistMax = 0
            PortDepthMin = 0
            If PortDimData(iCounter, 0) <> 0 Then
                PortDistMax = PortDimData(iCounter, 1)
                ' This scan finds the next non-empty row after iCounter: RadMin gets its diameter
                ' and iCounter2 its index. Setting iCounter1 to 13 ends the loop early. When no
                ' later row exists, RadMin stays 0 and the last shoulder or taper runs to the
                ' start X.
                For iCounter1 = iCounter To 12
                    If RadMin = 0 And PortDimData(iCounter1, 0) <> 0 And iCounter <> iCounter1 Then
                        RadMin = PortDimData(iCounter1, 0)
                        iCounter2 = iCounter1
                        iCounter1 = 13
                    End If
                Next iCounter1

                ' An angle of pi/2 means a flat shoulder, so the taper ends at the wall's end
                ' depth. Otherwise PortDepthMin is where the cone reaches RadMin: the radius falls
                ' by (D - RadMin)/2 over (D - RadMin)/(2·tan angle) of depth. Example: D 0.02,
                ' RadMin 0.01, angle pi/4 (tan 1) and PortDistMax 0.04 give PortDepthMin 0.045.
                If IsTendsToZero(PortDimData(iCounter, 2) - 1.570796326794895) Then
                    PortDepthMin = PortDistMax
                Else
                    PortDepthMin = PortDistMax + (PortDimData(iCounter, 0) - RadMin) / (2 * Tan(PortDimData(iCounter, 2)))
                End If
                ' When the wall has zero length (its start depth equals its end depth), no wall or
                ' port pieces are drawn for this row. Row 0 then keeps oline3 as oline2, so the
                ' datum line further down is not created.
                If IsTendsToZero(SinMax - PortDistMax) Then
                    If iCounter = 0 Then
                        oline2 = oline3
                    End If
                Else
                    ' FilletRadius is a tiny notch size in metres, doubled when IsFootPrint is
                    ' set. A port boundary on the wall is drawn as a short arc between two
                    ' collinear segments, so the boundary gets its own sketch points that can be
                    ' dimensioned.
                    Dim FilletRadius As Double = 1.0E-07 * IIf(oCavityStruct.IsFootPrint, 2, 1)
                    ' Row 0 ports are measured from oline3 until the wall-end line exists.
                    If iCounter = 0 Then oline2 = oline3
                    ' Each port falls into one of three exclusive cases, or is skipped. It either
                    ' lies wholly on this wall, starts on the wall and ends deeper than
                    ' PortDistMax, or ends on the wall after starting above SinMax.
                    For iCounter3 = 1 To iNrPorts
                        ' First case: the start depth is at least SinMax and the end depth at most
                        ' PortDistMax, with near-equal values counted through IsTendsToZero.
                        If (PortData(iCounter3, 0) > SinMax Or IsTendsToZero(PortData(iCounter3, 0) - SinMax)) And (PortData(iCounter3, 1) < PortDistMax Or IsTendsToZero(PortData(iCounter3, 1) - PortDistMax)) Then
                            'Lines must be drawn and dimensioned.
                            Dim PDMin As Double
                            ' A boundary that coincides with the wall's start or end is moved 1e-6
                            ' inside the wall, so that the notch does not land on a corner point.
                            If IsTendsToZero(PortData(iCounter3, 0) - SinMax) Then
                                PDMin = SinMax + 1.0E-06
                            Else
                                PDMin = PortData(iCounter3, 0)
                            End If
                            Dim PDMax As Double
                            If IsTendsToZero(PortData(iCounter3, 1) - PortDistMax) Then
                                PDMax = PortDistMax - 1.0E-06
                            Else
                                PDMax = PortData(iCounter3, 1)
                            End If
                            ' This segment runs from the chain end down to FilletRadius above the
                            ' port start, leaving room for the arc. It is made parallel to oline1
                            ' and dimensioned from oline2, and the dimension's name goes to the
                            ' port's start column.
                            oline = partDoc.CreateLine2(P1.X, P1.Y, 0, P1.X, -PDMin + FilletRadius, 0)
                            Dim oline4 As SolidWorks.Interop.sldworks.SketchSegment = oline
                            P1 = oline.GetEndPoint2
                            suc = oline.Select4(False, swSelData)
                            suc = oline1.Select4(True, swSelData)
                            partDoc.SketchAddConstraints("sgPARALLEL")
                            DeltaDim = DeltaDim + 0.1
                            oDim = CreateDimensionNew(oline2, P1, DeltaDim * 0.0254, (oPoint.Y + P1.Y) / 2, 0, InvTransform, False)
                            If oDim Is Nothing Then
                                oDim = CreateDimensionNew(oline2, P1, DeltaDim * 0.0254, (oPoint.Y + P1.Y) / 2, 0, InvTransform, False)
                            End If
                            If oDim Is Nothing Then Return EndCavityWithParamFailed(bUseHiddenLines)
                            Dim1 = oDim.GetDimension()
                            ' PortData column 2 is a Double used here as an array index, so Visual
                            ' Basic converts it to an integer by rounding.
                            oPortDimParametersName(PortData(iCounter3, 2), 1) = Dim1.Name
                            ' CreateArc2 takes a centre, start, end and direction. This arc runs
                            ' from FilletRadius above to FilletRadius below the port start, with
                            ' its centre 10·FilletRadius to the right. A linear dimension across
                            ' its ends and a radial dimension are added to hold it.
                            Dim oArc1 As SolidWorks.Interop.sldworks.SketchSegment = partDoc.CreateArc2(P1.X + FilletRadius * 10, -PDMin, 0, P1.X, -PDMin + FilletRadius, 0, P1.X, -PDMin - FilletRadius, 0, 1)
                            P0 = oArc1.GetStartPoint2()
                            P1 = oArc1.GetEndPoint2()
                            'Code directly coming from a record macro .
                            OneVal = (P1.Y + P0.Y) / 2
                            swDisplayDimension = CreateDimensionNew(P0, P1, P1.X - 0.0127, OneVal, 0, InvTransform, False)
                            If swDisplayDimension Is Nothing Then
                                swDisplayDimension = CreateDimensionNew(P0, P1, P1.X - 0.0127, OneVal, 0, InvTransform, False)
                            End If
                            CreateRadialDimension(partDoc, oArc1, P1.X - 0.0127, OneVal, 0, InvTransform)
                            P1 = oArc1.GetEndPoint2()
                            ' The next segment goes from the arc's lower end to 2·FilletRadius
                            ' above the port end. It is made parallel to oline1 and collinear with
                            ' the segment above the notch, so both pieces stay on one wall line.
                            oline = partDoc.CreateLine2(P1.X, P1.Y, 0, P0.X, -PDMax + FilletRadius * 2, 0)
                            P0 = oline.GetStartPoint2
                            Dim oline5 As SolidWorks.Interop.sldworks.SketchSegment = oline
                            P1 = oline.GetEndPoint2
                            suc = oline.Select4(False, swSelData)
                            suc = oline1.Select4(True, swSelData)
                            partDoc.SketchAddConstraints("sgPARALLEL")
                            suc = oline4.Select4(False, swSelData)
                            suc = oline.Select4(True, swSelData)
                            partDoc.SketchAddConstraints("sgCOLINEAR")
                            ' After the port loop, this depth is compared with PortDistMax to
                            ' decide whether a closing wall segment is still needed.
                            PortDmeterMin = Abs(P1.Y)
                            DeltaDim = DeltaDim + 0.1
                            oDim = CreateDimensionNew(oline2, P1, DeltaDim * 0.0254, (oPoint.Y + P1.Y) / 2, 0, InvTransform, False)
                            If oDim Is Nothing Then
                                oDim = CreateDimensionNew(oline2, P1, DeltaDim * 0.0254, (oPoint.Y + P1.Y) / 2, 0, InvTransform, False)
                            End If
                            If oDim Is Nothing Then Return EndCavityWithParamFailed(bUseHiddenLines)
                            Dim2 = oDim.GetDimension()
                            oPortDimParametersName(PortData(iCounter3, 2), 2) = Dim2.Name
                            ' When the port ends exactly at the wall end, its end dimension also
                            ' gives the row's depth. DimTotal keeps it so that, if no closing
                            ' segment is drawn, it is recorded as CircleDepth for this row.
                            If IsTendsToZero(PortDistMax - PortData(iCounter3, 1)) Then
                                DimTotal = Dim2
                            End If
                            Serch = True
                            ' The second notch arc runs from 2·FilletRadius above the port end
                            ' down to the end depth itself, so the chain finishes exactly at
                            ' PDMax.
                            Dim oArc2 As SolidWorks.Interop.sldworks.SketchSegment = partDoc.CreateArc2(P1.X + FilletRadius * 10, -PDMax + FilletRadius, 0, P1.X, -PDMax + FilletRadius * 2, 0, P1.X, -PDMax, 0, 1)
                            P0 = oArc2.GetStartPoint2()
                            P1 = oArc2.GetEndPoint2()
                            OneVal = (P1.Y + P0.Y) / 2
                            swDisplayDimension = CreateDimensionNew(P0, P1, P1.X - 0.0127, OneVal, 0, InvTransform, False)
                            If swDisplayDimension Is Nothing Then
                                swDisplayDimension = CreateDimensionNew(P0, P1, P1.X - 0.0127, OneVal, 0, InvTransform, False)
                            End If
                            CreateRadialDimension(partDoc, oArc2, P1.X - 0.0127, OneVal, 0, InvTransform)
                        Else
                            ' Second case: the port starts on this wall (at or below SinMax and
                            ' above PortDistMax) but ends deeper than PortDistMax, so only its
                            ' start boundary lies on this wall.
                            If (PortData(iCounter3, 0) > SinMax Or IsTendsToZero(PortData(iCounter3, 0) - SinMax)) And PortData(iCounter3, 0) < PortDistMax And PortData(iCounter3, 1) > PortDistMax Then
                                Dim PDMin As Double
                                Dim oline6 As SolidWorks.Interop.sldworks.SketchSegment
                                Dim oArc3 As SolidWorks.Interop.sldworks.SketchSegment
                                ' On row 12, when no earlier port was drawn on this wall, a start
                                ' within 2·FilletRadius of SinMax is pushed to SinMax +
                                ' 3·FilletRadius. Example with FilletRadius 1e-7: SinMax 0.02 and
                                ' start 0.02000015 give PDMin 0.0200003.
                                If iCounter = 12 And Serch = False Then
                                    If Abs(PortData(iCounter3, 0) - SinMax) <= 2 * FilletRadius Then
                                        PDMin = SinMax + 3 * FilletRadius
                                    Else
                                        PDMin = PortData(iCounter3, 0)
                                    End If
                                    oline = partDoc.CreateLine2(P1.X, P1.Y, 0, P1.X, -PDMin + FilletRadius, 0)
                                    Dim oline4 As SolidWorks.Interop.sldworks.SketchSegment = oline
                                    P1 = oline.GetEndPoint2
                                    suc = oline.Select4(False, swSelData)
                                    suc = oline1.Select4(True, swSelData)
                                    partDoc.SketchAddConstraints("sgPARALLEL")
                                    DeltaDim = DeltaDim + 0.1
                                    oDim = CreateDimensionNew(oline2, P1, DeltaDim * 0.0254, (oPoint.Y + P1.Y) / 2, 0, InvTransform, False)
                                    If oDim Is Nothing Then
                                        oDim = CreateDimensionNew(oline2, P1, DeltaDim * 0.0254, (oPoint.Y + P1.Y) / 2, 0, InvTransform, False)
                                    End If
                                    If oDim Is Nothing Then Return EndCavityWithParamFailed(bUseHiddenLines)
                                    Dim1 = oDim.GetDimension()
                                    oPortDimParametersName(PortData(iCounter3, 2), 1) = Dim1.Name
                                    Dim oArc1 As SolidWorks.Interop.sldworks.SketchSegment = partDoc.CreateArc2(P1.X + FilletRadius * 10, -PDMin, 0, P1.X, -PDMin + FilletRadius, 0, P1.X, -PDMin - FilletRadius, 0, 1)
                                    ' If the arc was not created, P1 stays at the segment end and
                                    ' the finishing segment starts from there.
                                    If oArc1 IsNot Nothing Then
                                        P0 = oArc1.GetStartPoint2()
                                        P1 = oArc1.GetEndPoint2()
                                        OneVal = (P1.Y + P0.Y) / 2
                                        swDisplayDimension = CreateDimensionNew(P0, P1, P1.X - 0.0127, OneVal, 0, InvTransform, False)
                                        If swDisplayDimension Is Nothing Then
                                            swDisplayDimension = CreateDimensionNew(P0, P1, P1.X - 0.0127, OneVal, 0, InvTransform, False)
                                        End If
                                        CreateRadialDimension(partDoc, oArc1, P1.X - 0.0127, OneVal, 0, InvTransform)
                                    End If
                                    ' The wall is finished from just below the notch down to
                                    ' PortDistMax, and this dimension is recorded as the row's
                                    ' CircleDepth. Rows 0 and 12 measure from oline3 and the
                                    ' others from oline2, with three attempts before giving up.
                                    oline = partDoc.CreateLine2(P1.X, -PDMin - FilletRadius, 0, P1.X, -PortDistMax, 0)
                                    P0 = oline.GetStartPoint2
                                    P1 = oline.GetEndPoint2
                                    suc = oline.Select4(False, swSelData)
                                    suc = oline1.Select4(True, swSelData)
                                    partDoc.SketchAddConstraints("sgPARALLEL")
                                    suc = oline4.Select4(False, swSelData)
                                    suc = oline.Select4(True, swSelData)
                                    partDoc.SketchAddConstraints("sgCOLINEAR")
                                    PortDmeterMin = Abs(P1.Y)
                                    DeltaDim = DeltaDim + 0.1
                                    If iCounter = 0 Or iCounter = 12 Then
                                        oDim = CreateDimensionNew(oline3, P1, DeltaDim * 0.0254, (oPoint.Y + P1.Y) / 2, 0, InvTransform, False)
                                    Else
                                        oDim = CreateDimensionNew(oline2, P1, DeltaDim * 0.0254, (oPoint.Y + P1.Y) / 2, 0, InvTransform, False)
                                    End If
                                    If oDim Is Nothing Then
                                        If iCounter = 0 Or iCounter = 12 Then
                                            oDim = CreateDimensionNew(oline3, P1, DeltaDim * 0.0254, (oPoint.Y + P1.Y) / 2, 0, InvTransform, False)
                                        Else
                                            oDim = CreateDimensionNew(oline2, P1, DeltaDim * 0.0254, (oPoint.Y + P1.Y) / 2, 0, InvTransform, False)
                                        End If
                                    End If
                                    If oDim Is Nothing Then
                                        If iCounter = 0 Or iCounter = 12 Then
                                            oDim = CreateDimensionNew(oline3, P1, DeltaDim * 0.0254, (oPoint.Y + P1.Y) / 2, 0, InvTransform, False)
                                        Else
                                            oDim = CreateDimensionNew(oline2, P1, DeltaDim * 0.0254, (oPoint.Y + P1.Y) / 2, 0, InvTransform, False)
                                        End If
                                    End If
                                    If oDim Is Nothing Then Return EndCavityWithParamFailed(bUseHiddenLines)
                                    Dim4 = oDim.GetDimension()
                                    oParametersName.Add(Dim4.Name & ";" & "CircleDepth_" & CStr(iCounter))
                                    ' DimTotal is cleared because the row depth has just been
                                    ' recorded. The chain now ends at PortDistMax, so the check
                                    ' after the port loop skips both the closing segment and the
                                    ' DimTotal reuse.
                                    DimTotal = Nothing
                                    Serch = True
                                Else
                                    ' A start that equals SinMax is moved 1e-6 deeper. The same
                                    ' notch-and-finish sequence then runs, ending at PortDistMax
                                    ' with a CircleDepth dimension.
                                    If IsTendsToZero(PortData(iCounter3, 0) - SinMax) Then
                                        PDMin = SinMax + 1.0E-06
                                        oline = partDoc.CreateLine2(P1.X, P1.Y, 0, P1.X, -PDMin + FilletRadius, 0)
                                        Dim oline4 As SolidWorks.Interop.sldworks.SketchSegment = oline
                                        P1 = oline.GetEndPoint2
                                        suc = oline.Select4(False, swSelData)
                                        suc = oline1.Select4(True, swSelData)
                                        partDoc.SketchAddConstraints("sgPARALLEL")
                                        DeltaDim = DeltaDim + 0.1
                                        oDim = CreateDimensionNew(oline2, P1, DeltaDim * 0.0254, (oPoint.Y + P1.Y) / 2, 0, InvTransform, False)
                                        If oDim Is Nothing Then
                                            oDim = CreateDimensionNew(oline2, P1, DeltaDim * 0.0254, (oPoint.Y + P1.Y) / 2, 0, InvTransform, False)
                                        End If
                                        If oDim Is Nothing Then
                                            oDim = CreateDimensionNew(oline2, P1, DeltaDim * 0.0254, (oPoint.Y + P1.Y) / 2, 0, InvTransform, False)
                                        End If
                                        If oDim Is Nothing Then Return EndCavityWithParamFailed(bUseHiddenLines)
                                        Dim1 = oDim.GetDimension()
                                        oPortDimParametersName(PortData(iCounter3, 2), 1) = Dim1.Name

                                        Dim oArc1 As SolidWorks.Interop.sldworks.SketchSegment = partDoc.CreateArc2(P1.X + FilletRadius * 10, -PDMin, 0, P1.X, -PDMin + FilletRadius, 0, P1.X, -PDMin - FilletRadius, 0, 1)
                                        P0 = oArc1.GetStartPoint2()
                                        P1 = oArc1.GetEndPoint2()
                                        OneVal = (P1.Y + P0.Y) / 2
                                        swDisplayDimension = CreateDimensionNew(P0, P1, P1.X - 0.0127, OneVal, 0, InvTransform, False)
                                        If swDisplayDimension Is Nothing Then
                                            swDisplayDimension = CreateDimensionNew(P0, P1, P1.X - 0.0127, OneVal, 0, InvTransform, False)
                                        End If
                                        CreateRadialDimension(partDoc, oArc1, P1.X - 0.0127, OneVal, 0, InvTransform)
                                        oline = partDoc.CreateLine2(P1.X, P1.Y, 0, P1.X, -PortDistMax, 0)
                                        P0 = oline.GetStartPoint2
                                        P1 = oline.GetEndPoint2
                                        suc = oline.Select4(False, swSelData)
                                        suc = oline1.Select4(True, swSelData)
                                        partDoc.SketchAddConstraints("sgPARALLEL")
                                        suc = oline4.Select4(False, swSelData)
                                        suc = oline.Select4(True, swSelData)
                                        partDoc.SketchAddConstraints("sgCOLINEAR")
                                        PortDmeterMin = Abs(P1.Y)
                                        DeltaDim = DeltaDim + 0.1
                                        If iCounter = 0 Or iCounter = 12 Then
                                            oDim = CreateDimensionNew(oline3, P1, DeltaDim * 0.0254, (oPoint.Y + P1.Y) / 2, 0, InvTransform, False)
                                        Else
                                            oDim = CreateDimensionNew(oline2, P1, DeltaDim * 0.0254, (oPoint.Y + P1.Y) / 2, 0, InvTransform, False)
                                        End If
                                        If oDim Is Nothing Then
                                            If iCounter = 0 Or iCounter = 12 Then
                                                oDim = CreateDimensionNew(oline3, P1, DeltaDim * 0.0254, (oPoint.Y + P1.Y) / 2, 0, InvTransform, False)
                                            Else
                                                oDim = CreateDimensionNew(oline2, P1, DeltaDim * 0.0254, (oPoint.Y + P1.Y) / 2, 0, InvTransform, False)
                                            End If
                                        End If
                                        If oDim Is Nothing Then
                                            If iCounter = 0 Or iCounter = 12 Then
                                                oDim = CreateDimensionNew(oline3, P1, DeltaDim * 0.0254, (oPoint.Y + P1.Y) / 2, 0, InvTransform, False)
                                            Else
                                                oDim = CreateDimensionNew(oline2, P1, DeltaDim * 0.0254, (oPoint.Y + P1.Y) / 2, 0, InvTransform, False)
                                            End If
                                        End If
                                        If oDim Is Nothing Then Return EndCavityWithParamFailed(bUseHiddenLines)
                                        Dim4 = oDim.GetDimension()
                                        oParametersName.Add(Dim4.Name & ";" & "CircleDepth_" & CStr(iCounter))
                                        DimTotal = Nothing
                                        Serch = True
                                    Else
                                        ' A start strictly inside the wall gets only its segment
                                        ' and notch. The wall below the notch is left to the
                                        ' closing segment after the loop, because PortDmeterMin
                                        ' now holds the notch depth rather than PortDistMax.
                                        PDMin = PortData(iCounter3, 0)
                                        oline = partDoc.CreateLine2(P1.X, P1.Y, 0, P1.X, -PDMin + FilletRadius, 0)
                                        oline6 = oline
                                        P1 = oline.GetEndPoint2
                                        DeltaDim = DeltaDim + 0.1
                                        ' This start dimension is optional. After two tries and a
                                        ' third with the point and line swapped, the method
                                        ' carries on even if all of them return Nothing.
                                        oDim = CreateDimensionNew(oline2, P1, DeltaDim * 0.0254, (oPoint.Y + P1.Y) / 2, 0, InvTransform, False)
                                        If oDim Is Nothing Then
                                            oDim = CreateDimensionNew(oline2, P1, DeltaDim * 0.0254, (oPoint.Y + P1.Y) / 2, 0, InvTransform, False)
                                        End If
                                        If oDim Is Nothing Then
                                            oDim = CreateDimensionNew(P1, oline2, DeltaDim * 0.0254, (oPoint.Y + P1.Y) / 2, 0, InvTransform, False)
                                        End If
                                        If oDim IsNot Nothing Then
                                            Dim1 = oDim.GetDimension()
                                            oPortDimParametersName(PortData(iCounter3, 2), 1) = Dim1.Name
                                            If IsTendsToZero(PortDistMax - PortData(iCounter3, 0)) Then
                                                DimTotal = Dim1
                                            End If
                                        End If

                                        oArc3 = partDoc.CreateArc2(P1.X + FilletRadius * 10, -PDMin, 0, P1.X, -PDMin + FilletRadius, 0, P1.X, -PDMin - FilletRadius, 0, 1)
                                        P0 = oArc3.GetStartPoint2()
                                        P1 = oArc3.GetEndPoint2()
                                        OneVal = (P1.Y + P0.Y) / 2
                                        swDisplayDimension = CreateDimensionNew(P0, P1, P1.X - 0.0127, OneVal, 0, InvTransform, False)
                                        If swDisplayDimension Is Nothing Then
                                            swDisplayDimension = CreateDimensionNew(P0, P1, P1.X - 0.0127, OneVal, 0, InvTransform, False)
                                        End If
                                        CreateRadialDimension(partDoc, oArc3, P1.X - 0.0127, OneVal, 0, InvTransform)

                                        suc = oline.Select4(False, swSelData)
                                        suc = oline1.Select4(True, swSelData)
                                        partDoc.SketchAddConstraints("sgPARALLEL")
                                        suc = oline6.Select4(False, swSelData)
                                        suc = oline.Select4(True, swSelData)
                                        partDoc.SketchAddConstraints("sgCOLINEAR")
                                        PortDmeterMin = Abs(P1.Y)
                                        Serch = True
                                    End If
                                End If
                            Else
                                ' Third case: the port ends on this wall after starting above
                                ' SinMax. A segment goes down to 2·FilletRadius above the end,
                                ' gets the end dimension, and is followed by an arc whose lower
                                ' end lies at the port end depth.
                                If PortData(iCounter3, 1) > SinMax And Not IsTendsToZero(PortData(iCounter3, 1) - SinMax) And (PortData(iCounter3, 1) < PortDistMax Or IsTendsToZero(PortData(iCounter3, 1) - PortDistMax)) Then
                                    Dim PDMax As Double
                                    If IsTendsToZero(PortData(iCounter3, 1) - PortDistMax) Then
                                        PDMax = PortDistMax - 1.0E-06
                                    Else
                                        PDMax = PortData(iCounter3, 1)
                                    End If
                                    oline = partDoc.CreateLine2(P1.X, P1.Y, 0, P1.X - 0, -PDMax + FilletRadius * 2, 0)
                                    Dim oline4 As SolidWorks.Interop.sldworks.SketchSegment = oline
                                    P0 = oline.GetStartPoint2
                                    P1 = oline.GetEndPoint2
                                    suc = oline.Select4(False, swSelData)
                                    suc = oline1.Select4(True, swSelData)
                                    partDoc.SketchAddConstraints("sgPARALLEL")
                                    suc = oline4.Select4(False, swSelData)
                                    suc = oline.Select4(True, swSelData)
                                    partDoc.SketchAddConstraints("sgCOLINEAR")
                                    DeltaDim = DeltaDim + 0.1
                                    oDim = CreateDimensionNew(oline2, P1, DeltaDim * 0.0254, (oPoint.Y + P1.Y) / 2, 0, InvTransform, False)
                                    If oDim Is Nothing Then
                                        oDim = CreateDimensionNew(oline2, P1, DeltaDim * 0.0254, (oPoint.Y + P1.Y) / 2, 0, InvTransform, False)
                                    End If
                                    If oDim Is Nothing Then Return EndCavityWithParamFailed(bUseHiddenLines)
                                    Dim2 = oDim.GetDimension()
                                    oPortDimParametersName(PortData(iCounter3, 2), 2) = Dim2.Name
                                    If IsTendsToZero(PortDistMax - PortData(iCounter3, 1)) Then
                                        DimTotal = Dim2
                                    End If
                                    PortDmeterMin = Abs(P1.Y)
                                    ' The arc's centre is FilletRadius below and 10·FilletRadius
                                    ' right of the segment end, and its end is 2·FilletRadius
                                    ' lower, at the port end depth.
                                    Dim oArc1 As SolidWorks.Interop.sldworks.SketchSegment = partDoc.CreateArc2(P1.X + FilletRadius * 10, P1.Y - FilletRadius, 0, P1.X, P1.Y, 0, P1.X, P1.Y - FilletRadius * 2, 0, 1)
                                    P0 = oArc1.GetStartPoint2()
                                    P1 = oArc1.GetEndPoint2()
                                    OneVal = (P1.Y + P0.Y) / 2
                                    swDisplayDimension = CreateDimensionNew(P0, P1, P1.X - 0.0127, OneVal, 0, InvTransform, False)
                                    If swDisplayDimension Is Nothing Then
                                        swDisplayDimension = CreateDimensionNew(P0, P1, P1.X - 0.0127, OneVal, 0, InvTransform, False)
                                    End If
                                    CreateRadialDimension(partDoc, oArc1, P1.X - 0.0127, OneVal, 0, InvTransform)
                                    suc = oline4.Select4(False, swSelData)
                                    suc = oline.Select4(True, swSelData)
                                    partDoc.SketchAddConstraints("sgCOLINEAR")
                                    Serch = True
                                End If
                            End If
                        End If

                    Next iCounter3
                    ' Clearing oline2 for row 0 makes the block after the depth step create the
                    ' wall-end datum line that later rows measure from.
                    If iCounter = 0 Then oline2 = Nothing
                    ' If the chain has not yet reached PortDistMax, a closing wall segment is
                    ' drawn to it and its dimension is recorded as CircleDepth; the fourth attempt
                    ' swaps the point and line arguments. If the chain is already there, DimTotal,
                    ' when set, is recorded as CircleDepth instead.
                    If Not IsTendsToZero(PortDmeterMin - PortDistMax) Then
                        oline = partDoc.CreateLine2(P1.X, P1.Y, 0, P1.X, -PortDistMax, 0)
                        P1 = oline.GetEndPoint2
                        PortDmeterMin = Abs(P1.Y)
                        suc = oline.Select4(False, swSelData)
                        suc = oline1.Select4(True, swSelData)
                        partDoc.SketchAddConstraints("sgPARALLEL")
                        DeltaDim = DeltaDim + 0.1
                        If iCounter = 0 Or iCounter = 12 Then
                            oDim = CreateDimensionNew(oline3, P1, DeltaDim * 0.0254, (oPoint.Y + P1.Y) / 2, 0, InvTransform, False)
                        Else
                            oDim = CreateDimensionNew(oline2, P1, DeltaDim * 0.0254, (oPoint.Y + P1.Y) / 2, 0, InvTransform, False)
                        End If
                        If oDim Is Nothing Then
                            If iCounter = 0 Or iCounter = 12 Then
                                oDim = CreateDimensionNew(oline3, P1, DeltaDim * 0.0254, (oPoint.Y + P1.Y) / 2, 0, InvTransform, False)
                            Else
                                oDim = CreateDimensionNew(oline2, P1, DeltaDim * 0.0254, (oPoint.Y + P1.Y) / 2, 0, InvTransform, False)
                            End If
                        End If
                        If oDim Is Nothing Then
                            If iCounter = 0 Or iCounter = 12 Then
                                oDim = CreateDimensionNew(oline3, P1, DeltaDim * 0.0254, (oPoint.Y + P1.Y) / 2, 0, InvTransform, False)
                            Else
                                oDim = CreateDimensionNew(oline2, P1, DeltaDim * 0.0254, (oPoint.Y + P1.Y) / 2, 0, InvTransform, False)
                            End If
                        End If
                        If oDim Is Nothing Then
                            If iCounter = 0 Or iCounter = 12 Then
                                oDim = CreateDimensionNew(P1, oline3, DeltaDim * 0.0254, (oPoint.Y + P1.Y) / 2, 0, InvTransform, False)
                            Else
                                oDim = CreateDimensionNew(P1, oline2, DeltaDim * 0.0254, (oPoint.Y + P1.Y) / 2, 0, InvTransform, False)
                            End If
                        End If
                        If oDim Is Nothing Then Return EndCavityWithParamFailed(bUseHiddenLines)
                        Dim4 = oDim.GetDimension()
                        oParametersName.Add(Dim4.Name & ";" & "CircleDepth_" & CStr(iCounter))
                    Else
                        If DimTotal IsNot Nothing Then
                            Dim4 = DimTotal
                            oParametersName.Add(Dim4.Name & ";" & "CircleDepth_" & CStr(iCounter))
                        End If
                    End If
                End If
                CurMPort = False
                FirstPort = False
                ' Row 0's datum: a construction line from the bottom of the first wall back to the
                ' start X, parallel to oline3 and equal in length, so that later depth dimensions
                ' are taken from the end of the first step.
                If iCounter = 0 And oline2 Is Nothing Then
                    oline2 = partDoc.CreateLine2(P1.X, P1.Y, 0, P1.X - PortDimData(0, 0) / 2, P1.Y, 0)
                    swsketchrel = AddRelationOfType(oline3, oline2, swConstraintType_e.swConstraintType_PARALLEL)
                    suc = oline2.Select4(False, swSelData)
                    suc = oline3.Select4(True, swSelData)
                    partDoc.SketchAddConstraints("sgSAMELENGTH")
                    oline2.ConstructionGeometry = True
                End If
                ' Flat shoulder: the line runs across from the wall end to the next diameter's
                ' radius. On row 0 with no next row, the end is set 0.000254 m lower, so the line
                ' is not exactly horizontal. Its angle is then fixed at pi/2 below.
                If IsTendsToZero(PortDistMax - PortDepthMin) Then
                    If iCounter = 0 And RadMin = 0 Then
                        oline = partDoc.CreateLine2(P1.X, P1.Y, 0, Rad0n + RadMin / 2, P1.Y - 0.254 / 1000, 0)
                    Else
                        oline = partDoc.CreateLine2(P1.X, P1.Y, 0, Rad0n + RadMin / 2, P1.Y, 0)
                    End If
                    ' The angle between oline1 and the shoulder becomes this row's CircleAngle.
                    Dim3 = CreateAngularDimension(oline1, oline, InvTransform)
                    If Dim3 Is Nothing Then
                        Dim3 = CreateAngularDimension(oline1, oline, InvTransform)
                    End If
                    If Dim3 Is Nothing Then Return EndCavityWithParamFailed(bUseHiddenLines)
                    oParametersName.Add(Dim3.Name & ";" & "CircleAngle_" & CStr(iCounter))
                    P0 = oline.GetStartPoint2
                    P1 = oline.GetEndPoint2
                    ' With a next row, the shoulder's far end sits on that row's radius. Its
                    ' distance to oline1, created with the last flag True, is recorded under the
                    ' next row's index as CircleDia.
                    If RadMin <> 0 Then
                        swDisplayDimension = CreateDimensionNew(P1, oline1, 0.0127, P0.Y, 0, InvTransform, True)
                        If swDisplayDimension Is Nothing Then
                            swDisplayDimension = CreateDimensionNew(P1, oline1, 0.0127, P0.Y, 0, InvTransform, True)
                        End If
                        If swDisplayDimension Is Nothing Then Return EndCavityWithParamFailed(bUseHiddenLines)
                        Dim5 = swDisplayDimension.GetDimension()
                        oParametersName.Add(Dim5.Name & ";" & "CircleDia_" & CStr(iCounter2))
                    Else
                        If iCounter = 0 Then
                            ' Row 0 with no following step has no diameter to hold, so its angle
                            ' is fixed at pi/2 (90 degrees) instead.
                            Dim3.SetSystemValue3(1.570796326794895, 1, "")
                        End If
                    End If
                Else
                    ' Taper: ports whose ranges fall between PortDistMax and PortDepthMin are
                    ' marked by points on the cone. The diameter at depth d is RadMin +
                    ' 2·(PortDepthMin - d)·tan(angle). Example: RadMin 0.01, PortDepthMin 0.03,
                    ' tan 0.5 and d 0.026 give 0.014, so the point lies at Rad0n + 0.007.
                    PosX = P1.X
                    For iCounter3 = 1 To iNrPorts
                        ' Port wholly inside the taper: one taper piece ends at each boundary.
                        ' Each boundary gets a depth dimension from oline2 and a diameter
                        ' dimension to oline1 with flag True. The diameter at the end boundary is
                        ' kept in DimTotal.
                        If Not IsTendsToZero(PortData(iCounter3, 0) - PortDistMax) And Not IsTendsToZero(PortData(iCounter3, 1) - PortDepthMin) And PortData(iCounter3, 0) > PortDistMax And PortData(iCounter3, 1) < PortDepthMin Then
                            Dim PDMin1 As Double = PortData(iCounter3, 0)
                            Dim PDMax1 As Double = PortData(iCounter3, 1)
                            PortDiaMin = RadMin + 2 * (PortDepthMin - PDMin1) * Tan(PortDimData(iCounter, 2))
                            oline = partDoc.CreateLine2(P1.X, P1.Y, 0, Rad0n + PortDiaMin / 2, -PDMin1, 0)
                            P0 = oline.GetStartPoint2()
                            P1 = oline.GetEndPoint2()
                            DeltaDim = DeltaDim + 0.1
                            oDim = CreateDimensionNew(oline2, P1, DeltaDim * 0.0254, (P0.Y + P1.Y) / 2, 0, InvTransform, False)
                            If oDim Is Nothing Then
                                oDim = CreateDimensionNew(oline2, P1, DeltaDim * 0.0254, (P0.Y + P1.Y) / 2, 0, InvTransform, False)
                            End If
                            If oDim Is Nothing Then Return EndCavityWithParamFailed(bUseHiddenLines)
                            Dim1 = oDim.GetDimension()
                            oPortDimParametersName(PortData(iCounter3, 2), 1) = Dim1.Name
                            swDisplayDimension = CreateDimensionNew(P1, oline1, 0.0127, P0.Y, 0, InvTransform, True)
                            If swDisplayDimension Is Nothing Then
                                swDisplayDimension = CreateDimensionNew(P1, oline1, 0.0127, P0.Y, 0, InvTransform, True)
                            End If
                            If swDisplayDimension Is Nothing Then Return EndCavityWithParamFailed(bUseHiddenLines)
                            PortDiaMax = RadMin + 2 * (PortDepthMin - PDMax1) * Tan(PortDimData(iCounter, 2))
                            oline = partDoc.CreateLine2(P1.X, P1.Y, 0, Rad0n + PortDiaMax / 2 + 0, -PDMax1, 0)
                            P0 = oline.GetStartPoint2()
                            P1 = oline.GetEndPoint2()
                            PortDmeterMin = Abs(P1.Y)
                            DeltaDim = DeltaDim + 0.1
                            oDim = CreateDimensionNew(oline2, P1, DeltaDim * 0.0254, (P0.Y + P1.Y) / 2, 0, InvTransform, False)
                            If oDim Is Nothing Then
                                oDim = CreateDimensionNew(oline2, P1, DeltaDim * 0.0254, (P0.Y + P1.Y) / 2, 0, InvTransform, False)
                            End If
                            If oDim Is Nothing Then Return EndCavityWithParamFailed(bUseHiddenLines)
                            Dim2 = oDim.GetDimension()
                            oPortDimParametersName(PortData(iCounter3, 2), 2) = Dim2.Name
                            swDisplayDimension = CreateDimensionNew(P1, oline1, 0.0127, P0.Y, 0, InvTransform, True)
                            If swDisplayDimension Is Nothing Then
                                swDisplayDimension = CreateDimensionNew(P1, oline1, 0.0127, P0.Y, 0, InvTransform, True)
                            End If
                            If swDisplayDimension Is Nothing Then Return EndCavityWithParamFailed(bUseHiddenLines)
                            DimTotal = swDisplayDimension.GetDimension()
                        Else
                            ' Port starting inside the taper and ending at or past its end: only
                            ' the start point is placed, 2.54e-6 m outside the computed radius.
                            ' Its diameter dimension is kept in DimTotal.
                            If PortData(iCounter3, 0) > PortDistMax And PortData(iCounter3, 0) < PortDepthMin And (PortData(iCounter3, 1) > PortDepthMin Or IsTendsToZero(PortData(iCounter3, 1) - PortDepthMin)) Then
                                Dim PDMin1 As Double = PortData(iCounter3, 0)
                                PortDiaMin = RadMin + 2 * (PortDepthMin - PDMin1) * Tan(PortDimData(iCounter, 2))
                                oline = partDoc.CreateLine2(P1.X, P1.Y, 0, Rad0n + PortDiaMin / 2 + 2.54E-06, -PDMin1, 0)
                                P0 = oline.GetStartPoint2()
                                P1 = oline.GetEndPoint2()
                                DeltaDim = DeltaDim + 0.1
                                oDim = CreateDimensionNew(oline2, P1, DeltaDim * 0.0254, (P0.Y + P1.Y) / 2, 0, InvTransform, False)
                                If oDim Is Nothing Then
                                    oDim = CreateDimensionNew(oline2, P1, DeltaDim * 0.0254, (P0.Y + P1.Y) / 2, 0, InvTransform, False)
                                End If
                                If oDim Is Nothing Then Return EndCavityWithParamFailed(bUseHiddenLines)
                                Dim1 = oDim.GetDimension()
                                oPortDimParametersName(PortData(iCounter3, 2), 1) = Dim1.Name
                                PortDmeterMin = Abs(P1.Y)
                                swDisplayDimension = CreateDimensionNew(P1, oline1, 0.0127, P0.Y, 0, InvTransform, True)
                                If swDisplayDimension Is Nothing Then
                                    swDisplayDimension = CreateDimensionNew(P1, oline1, 0.0127, P0.Y, 0, InvTransform, True)
                                End If
                                If swDisplayDimension Is Nothing Then Return EndCavityWithParamFailed(bUseHiddenLines)
                                DimTotal = swDisplayDimension.GetDimension()
                            Else
                                ' Port ending inside the taper after starting at or above
                                ' PortDistMax: only the end point is placed, with the same small
                                ' outward offset.
                                If PortData(iCounter3, 1) > PortDistMax And (PortData(iCounter3, 1) < PortDepthMin And Not IsTendsToZero(PortData(iCounter3, 1) - PortDepthMin)) And (PortData(iCounter3, 0) < PortDistMax Or IsTendsToZero(PortData(iCounter3, 0) - PortDistMax)) Then
                                    Dim PDMax1 As Double = PortData(iCounter3, 1)
                                    PortDiaMin = RadMin + 2 * (PortDepthMin - PDMax1) * Tan(PortDimData(iCounter, 2))
                                    oline = partDoc.CreateLine2(P1.X, P1.Y, 0, Rad0n + PortDiaMin / 2 + 2.54E-06, -PDMax1, 0)
                                    P0 = oline.GetStartPoint2()
                                    P1 = oline.GetEndPoint2()
                                    PortDmeterMin = Abs(P1.Y)
                                    DeltaDim = DeltaDim + 0.1
                                    oDim = CreateDimensionNew(oline2, P1, DeltaDim * 0.0254, (P0.Y + P1.Y) / 2, 0, InvTransform, False)
                                    If oDim Is Nothing Then
                                        oDim = CreateDimensionNew(oline2, P1, DeltaDim * 0.0254, (P0.Y + P1.Y) / 2, 0, InvTransform, False)
                                    End If
                                    If oDim Is Nothing Then Return EndCavityWithParamFailed(bUseHiddenLines)
                                    Dim2 = oDim.GetDimension()
                                    oPortDimParametersName(PortData(iCounter3, 2), 2) = Dim2.Name
                                    swDisplayDimension = CreateDimensionNew(P1, oline1, 0.0127, P0.Y, 0, InvTransform, True)
                                    If swDisplayDimension Is Nothing Then
                                        swDisplayDimension = CreateDimensionNew(P1, oline1, 0.0127, P0.Y, 0, InvTransform, True)
                                    End If
                                    If swDisplayDimension Is Nothing Then Return EndCavityWithParamFailed(bUseHiddenLines)
                                    DimTotal = swDisplayDimension.GetDimension()
                                End If
                            End If
                        End If
                    Next iCounter3
                    ' If the chain has not reached PortDepthMin, the last taper piece runs to the
                    ' next radius at that depth. Its angle to oline1 becomes CircleAngle, and its
                    ' end-to-oline1 dimension becomes the next row's CircleDia when a next row
                    ' exists. Otherwise DimTotal is recorded as that row's CircleDia, and no
                    ' CircleAngle is added.
                    If Not IsTendsToZero(PortDmeterMin - PortDepthMin) Then
                        oline = partDoc.CreateLine2(P1.X, P1.Y, 0, Rad0n + RadMin / 2, -PortDepthMin, 0)
                        P1 = oline.GetEndPoint2
                        PortDmeterMin = Abs(P1.Y)
                        Dim3 = CreateAngularDimension(oline1, oline, InvTransform)
                        If Dim3 Is Nothing Then
                            Dim3 = CreateAngularDimension(oline1, oline, InvTransform)
                        End If
                        If Dim3 Is Nothing Then Return EndCavityWithParamFailed(bUseHiddenLines)
                        oParametersName.Add(Dim3.Name & ";" & "CircleAngle_" & CStr(iCounter))
                        P0 = oline.GetStartPoint2
                        P1 = oline.GetEndPoint2
                        If RadMin <> 0 Then
                            swDisplayDimension = CreateDimensionNew(P1, oline1, 0.0127, P0.Y, 0, InvTransform, True)
                            If swDisplayDimension Is Nothing Then
                                swDisplayDimension = CreateDimensionNew(P1, oline1, 0.0127, P0.Y, 0, InvTransform, True)
                            End If
                            If swDisplayDimension Is Nothing Then Return EndCavityWithParamFailed(bUseHiddenLines)
                            Dim5 = swDisplayDimension.GetDimension()
                            oParametersName.Add(Dim5.Name & ";" & "CircleDia_" & CStr(iCounter2))
                        End If
                    Else
                        Dim4 = DimTotal
                        oParametersName.Add(Dim4.Name & ";" & "CircleDia_" & CStr(iCounter2))
                    End If
                End If
            End If 'If PortDimData(iCounter, 0) <> 0 Then
        Next

        ' Axis runs from the end of the last straight segment held in oline back to the start
        ' point, parallel to oline1, and closes the profile.
        P1 = oline.GetEndPoint2
        Axis = partDoc.CreateLine2(P1.X, P1.Y, P1.Z, oLastPoint.X, oLastPoint.Y, oLastPoint.Z)
        swsketchrel = AddRelationOfType(Axis, oline1, swConstraintType_e.swConstraintType_PARALLEL)

        ' The local references to sketch entities and dimensions are dropped before the sketch is
        ' closed.
        oDim = Nothing
        DimTotal = Nothing
        Dim3 = Nothing
        oRelPoint = Nothing
        oline1 = Nothing
        oline3 = Nothing
        oline2 = Nothing
        oline = Nothing
        P0 = Nothing
        P1 = Nothing
        oLastPoint = Nothing
        Lx = Nothing
        oLineDia = Nothing
        Dim1 = Nothing
        Dim2 = Nothing
        Dim3 = Nothing
        Dim4 = Nothing
        Dim5 = Nothing
        oPoint = Nothing
        ListThings = Nothing
        ListSegments = Nothing
        oMathPoint = Nothing
        Dim6 = Nothing

        ' InsertSketch2(True) closes the active sketch, as EndCavityWithParamFailed does. Only
        ' after that is toggle 9 restored.
        Call partDoc.InsertSketch2(True)
        CreateCavityWithParam = True
        swApp.SetUserPreferenceToggle(9, bUseHiddenLines)
        ' Any error left from statements skipped under Resume Next is cleared, so it does not
        ' reach the caller through Err.
        If Err.Number Then Call Err.Clear()
    End Function

    ' Closes the active sketch and puts back toggle 9 before CreateCavityWithParam gives up.
    Private Function EndCavityWithParamFailed(ByVal bUseHiddenLines As Integer) As Boolean
        ' Callers write Return EndCavityWithParamFailed(...), so the False returned here becomes
        ' CreateCavityWithParam's own result.
        Call partDoc.InsertSketch2(True)
        swApp.SetUserPreferenceToggle(9, bUseHiddenLines)
        Return False
    End Function

End Class
