' Draws a cavity envelope as sketch arcs and lines placed relative to a reference sketch point,
' and computes a unit axis direction from a sketch line. Both CreateEnvelope overloads run the
' same routine. They split a semicolon-separated string, copy the six values after each "A" marker
' and the four after each "L" marker into flat arrays, and reject the data if a marker landed in a
' value slot. Each record then becomes one arc or one line whose points are dimensioned or
' constrained to the reference point. The overloads differ only in the source of the string: the
' cavity structure's EnvelopDimensions or a string passed by the caller. GetCavityAxis does not
' touch the envelope code; it works only from its own line and transform.
Option Explicit On
Imports System.Runtime.InteropServices
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports VestLocalization
Imports VeldeRo
Imports VESTColorCavity985
Imports VelviNex
Imports FenleVio
Imports VESTEmbossText985
Imports CALRATRO
Imports FendeLia
Imports VESTVirtualFeature985

Partial Public Class CavityByRevolution

    '---------------------------------------------------------------------
    ' Purpose:      This function gets the envelope data from the cavity
    '               structure and creates the envelope in the sketch
    '---------------------------------------------------------------------
    Private Function CreateEnvelope(ByRef oCavstruct As VESTCavityStructure985.CCavityStructure, ByRef oRefpt As SketchPoint, Optional ByVal Face As String = "A") As Boolean

        Dim EnvelopeData As String
        Dim iCtr As Short
        Dim iOuterCntr As Short
        Dim iInnerCntr As Short
        Dim iLineCntr As Short
        ' Each array has 301 slots. Values are packed end to end, six per area record and four per
        ' line record, so up to 50 area records and 75 line records fit.
        Dim sAreaDim(300) As String
        Dim sLineDim(300) As String
        Dim sSplitArray As Object
        Dim bRetVal As Boolean
        Dim oLine As SketchSegment
        Dim oArc As SketchArc
        Dim MidPntArc As SketchPoint
        Dim MidPntLine As SketchPoint
        Dim Dispdim As DisplayDimension

        ' Every arc, line, constraint and dimension below is created through the active document,
        ' positioned from oRefpt's coordinates.
        PartDoc = swApp.ActiveDoc

        EnvelopeData = oCavstruct.EnvelopDimensions
        ' An empty string leaves the function without any message and with its default result of
        ' False.
        If EnvelopeData = "" Then
            GoTo ExitFunction
        End If

        If EnvelopeData <> "" Then

            ' Example: "A;0;10;10;0;0;0;L;0;0;0;5" splits into 12 tokens. The "A" at index 0
            ' copies tokens 1 to 6 into sAreaDim(0..5), and the "L" at index 7 copies tokens 8 to
            ' 11 into sLineDim(0..3). A trailing ";" only adds an empty token, which matches
            ' neither marker.
            sSplitArray = Split(EnvelopeData, ";")
            For iCtr = 0 To UBound(sSplitArray)
                ' The scan visits every token, including tokens already copied as values, so a
                ' value equal to a marker also starts another record. A marker with fewer tokens
                ' after it than its record needs reads past the end of the split array and raises
                ' an exception before the checks below.
                If sSplitArray(iCtr) = "A" Then

                    'Populating sAreaDim array with the values following "A"
                    For iOuterCntr = 1 To 6
                        ' iInnerCntr starts at 0 as a Short and is never reset, so each area
                        ' record is appended right after the previous one.
                        sAreaDim(iInnerCntr) = sSplitArray(iCtr + iOuterCntr)
                        iInnerCntr = iInnerCntr + 1
                    Next
                End If
                If sSplitArray(iCtr) = "L" Then

                    'Populating sLineDim array with the values following "L"
                    For iOuterCntr = 1 To 4
                        ' iLineCntr packs line records the same way, four slots per record,
                        ' independently of the area counter.
                        sLineDim(iLineCntr) = sSplitArray(iCtr + iOuterCntr)
                        iLineCntr = iLineCntr + 1
                    Next
                End If
            Next

        Else
            MsgBox(resManager.GetString("NoDataAvailableToCreateEnvelope"), MsgBoxStyle.Information, resManager.GetString("InsertCavity"))
            GoTo ExitFunction
        End If

        For iCtr = 0 To UBound(sAreaDim)
            ' A marker in a value slot means a record had fewer values than its marker requires.
            ' The message is shown once, and the method exits without drawing.
            If sAreaDim(iCtr) = "A" Or sAreaDim(iCtr) = "L" Then
                MsgBox(resManager.GetString("InvalidEnvelopeData"), MsgBoxStyle.Critical, "MDTools")
                GoTo ExitFunction
            End If
        Next
        ' Area values are checked before line values, so when both arrays are bad only one message
        ' is shown.
        For iCtr = 0 To UBound(sLineDim)
            If sLineDim(iCtr) = "A" Or sLineDim(iCtr) = "L" Then
                MsgBox(resManager.GetString("InvalidEnvelopeData"), MsgBoxStyle.Critical, "MDTools")
                GoTo ExitFunction
            End If
        Next

        ' These buffers are reused for every record. Each Z coordinate is taken unchanged from
        ' oRefpt, so all geometry shares the reference point's Z.
        Dim startPoint(2) As Double
        Dim endPoint(2) As Double
        Dim arcPoint(2) As Double

        'Getting the data from the Array to Create the Area envelope
        For iCtr = 0 To UBound(sAreaDim) Step 6
            ' Records start at multiples of six, so each step lands on a record's first value.
            ' With two area records, iCtr 0 and 6 draw, and slots 12 to 300 are empty and skipped.
            If sAreaDim(iCtr) <> "" Then
                ' Face "C" subtracts every offset, mirroring the shape through oRefpt. An offset
                ' pair of 10 and 5, after ChangeValueInInternalUnit with LengthUnit, lands at
                ' X-10, Y-5 instead of X+10, Y+5. CDbl parses by the current culture and throws on
                ' text that is not numeric.
                If Face = "C" Then
                    startPoint(0) = oRefpt.X - ChangeValueInInternalUnit(CDbl(sAreaDim(iCtr)), LengthUnit)
                    startPoint(1) = oRefpt.Y - ChangeValueInInternalUnit(CDbl(sAreaDim(iCtr + 1)), LengthUnit)
                    startPoint(2) = oRefpt.Z + 0.0
                    endPoint(0) = oRefpt.X - ChangeValueInInternalUnit(CDbl(sAreaDim(iCtr + 2)), LengthUnit)
                    endPoint(1) = oRefpt.Y - ChangeValueInInternalUnit(CDbl(sAreaDim(iCtr + 3)), LengthUnit)
                    endPoint(2) = oRefpt.Z + 0.0
                    arcPoint(0) = oRefpt.X - ChangeValueInInternalUnit(CDbl(sAreaDim(iCtr + 4)), LengthUnit)
                    arcPoint(1) = oRefpt.Y - ChangeValueInInternalUnit(CDbl(sAreaDim(iCtr + 5)), LengthUnit)
                    arcPoint(2) = oRefpt.Z + 0.0
                Else
                    startPoint(0) = oRefpt.X + ChangeValueInInternalUnit(CDbl(sAreaDim(iCtr)), LengthUnit)
                    startPoint(1) = oRefpt.Y + ChangeValueInInternalUnit(CDbl(sAreaDim(iCtr + 1)), LengthUnit)
                    startPoint(2) = oRefpt.Z + 0.0
                    endPoint(0) = oRefpt.X + ChangeValueInInternalUnit(CDbl(sAreaDim(iCtr + 2)), LengthUnit)
                    endPoint(1) = oRefpt.Y + ChangeValueInInternalUnit(CDbl(sAreaDim(iCtr + 3)), LengthUnit)
                    endPoint(2) = oRefpt.Z + 0.0
                    arcPoint(0) = oRefpt.X + ChangeValueInInternalUnit(CDbl(sAreaDim(iCtr + 4)), LengthUnit)
                    arcPoint(1) = oRefpt.Y + ChangeValueInInternalUnit(CDbl(sAreaDim(iCtr + 5)), LengthUnit)
                    arcPoint(2) = oRefpt.Z + 0.0
                End If

                ' The third value pair goes in CreateArc2's centre slot, the end coordinates go
                ' before the start coordinates, and the direction is -1, which CreateArc2 takes as
                ' clockwise. The arc therefore runs clockwise from the record's end point to its
                ' start point.
                oArc = PartDoc.CreateArc2(arcPoint(0), arcPoint(1), arcPoint(2), endPoint(0), endPoint(1), endPoint(2), startPoint(0), startPoint(1), startPoint(2), -1)
                MidPntArc = oArc.GetCenterPoint2()
                ' Select4 with False replaces the selection and with True adds to it. This leaves
                ' exactly the arc point and oRefpt selected for the constraint or dimension that
                ' follows.
                bRetVal = MidPntArc.Select4(False, swSelData)
                bRetVal = oRefpt.Select4(True, swSelData)
                ' If the arc centre matches oRefpt on all three axes within IsTendsToZero, the two
                ' points are made coincident. Otherwise they are dimensioned horizontally and
                ' vertically.
                If IsTendsToZero(MidPntArc.X - oRefpt.X) And IsTendsToZero(MidPntArc.Y - oRefpt.Y) And IsTendsToZero(MidPntArc.Z - oRefpt.Z) Then
                    PartDoc.SketchAddConstraints("sgCOINCIDENT")

                Else
                    ' Every dimension in both overloads passes the origin as its text position.
                    Dispdim = PartDoc.AddHorizontalDimension2(0.0, 0.0, 0.0)
                    ' The pair is selected again so the vertical dimension does not depend on what
                    ' the horizontal dimension call left selected.
                    bRetVal = MidPntArc.Select4(False, swSelData)
                    bRetVal = oRefpt.Select4(True, swSelData)
                    Dispdim = PartDoc.AddVerticalDimension2(0.0, 0.0, 0.0)
                End If

                ' The arc's start point is tied to oRefpt by both a horizontal and a vertical
                ' dimension.
                MidPntArc = oArc.GetStartPoint2()
                bRetVal = MidPntArc.Select4(False, swSelData)
                bRetVal = oRefpt.Select4(True, swSelData)
                Dispdim = PartDoc.AddHorizontalDimension2(0.0, 0.0, 0.0)
                bRetVal = MidPntArc.Select4(False, swSelData)
                bRetVal = oRefpt.Select4(True, swSelData)
                Dispdim = PartDoc.AddVerticalDimension2(0.0, 0.0, 0.0)

                MidPntArc = oArc.GetEndPoint2()
                bRetVal = MidPntArc.Select4(False, swSelData)
                bRetVal = oRefpt.Select4(True, swSelData)
                Dispdim = PartDoc.AddHorizontalDimension2(0.0, 0.0, 0.0)

            End If
        Next

        'Getting the data from the Array to Create the Line envelope
        For iCtr = 0 To UBound(sLineDim) Step 4
            ' Line records are four values apart, so each step of four lands on a record's first
            ' value, and empty slots are skipped.
            If sLineDim(iCtr) <> "" Then
                If Face = "C" Then
                    startPoint(0) = oRefpt.X - ChangeValueInInternalUnit(CDbl(sLineDim(iCtr)), LengthUnit)
                    startPoint(1) = oRefpt.Y - ChangeValueInInternalUnit(CDbl(sLineDim(iCtr + 1)), LengthUnit)
                    startPoint(2) = oRefpt.Z + 0.0
                    endPoint(0) = oRefpt.X - ChangeValueInInternalUnit(CDbl(sLineDim(iCtr + 2)), LengthUnit)
                    endPoint(1) = oRefpt.Y - ChangeValueInInternalUnit(CDbl(sLineDim(iCtr + 3)), LengthUnit)
                    endPoint(2) = oRefpt.Z + 0.0
                Else
                    startPoint(0) = oRefpt.X + ChangeValueInInternalUnit(CDbl(sLineDim(iCtr)), LengthUnit)
                    startPoint(1) = oRefpt.Y + ChangeValueInInternalUnit(CDbl(sLineDim(iCtr + 1)), LengthUnit)
                    startPoint(2) = oRefpt.Z + 0.0
                    endPoint(0) = oRefpt.X + ChangeValueInInternalUnit(CDbl(sLineDim(iCtr + 2)), LengthUnit)
                    endPoint(1) = oRefpt.Y + ChangeValueInInternalUnit(CDbl(sLineDim(iCtr + 3)), LengthUnit)
                    endPoint(2) = oRefpt.Z + 0.0
                End If
                ' Zero-length lines are skipped. Both coordinate differences are compared with
                ' 0.00001 after unit conversion. For example, the record 5;5;5;5 draws nothing and
                ' adds no dimensions.
                If Math.Abs(startPoint(0) - endPoint(0)) < 0.00001 And Math.Abs(startPoint(1) - endPoint(1)) < 0.00001 Then
                    Continue For
                End If

                ' Unlike the arc centre, each line end is always dimensioned to oRefpt and never
                ' constrained, even when it falls on oRefpt.
                oLine = PartDoc.CreateLine2(startPoint(0), startPoint(1), startPoint(2), endPoint(0), endPoint(1), endPoint(2))

                MidPntLine = oLine.GetStartPoint2()
                bRetVal = MidPntLine.Select4(False, swSelData)
                bRetVal = oRefpt.Select4(True, swSelData)
                Dispdim = PartDoc.AddHorizontalDimension2(0.0, 0.0, 0.0)
                bRetVal = MidPntLine.Select4(False, swSelData)
                bRetVal = oRefpt.Select4(True, swSelData)
                Dispdim = PartDoc.AddVerticalDimension2(0.0, 0.0, 0.0)
                MidPntLine = oLine.GetEndPoint2()
                bRetVal = MidPntLine.Select4(False, swSelData)
                bRetVal = oRefpt.Select4(True, swSelData)
                Dispdim = PartDoc.AddHorizontalDimension2(0.0, 0.0, 0.0)
                bRetVal = MidPntLine.Select4(False, swSelData)
                bRetVal = oRefpt.Select4(True, swSelData)
                Dispdim = PartDoc.AddVerticalDimension2(0.0, 0.0, 0.0)

            End If
        Next

        ' Only this path sets the result to True. Every GoTo ExitFunction jump skips it and leaves
        ' the default False.
        CreateEnvelope = True
        oLine = Nothing
        oArc = Nothing
        Dispdim = Nothing
        MidPntArc = Nothing
        MidPntLine = Nothing

ExitFunction:
    End Function

    ''' <summary>
    ''' Runs the same parsing, checks and drawing as the structure-based overload, but takes the
    ''' envelope string directly. EnvelopDim is only read, even though it is passed ByRef.
    ''' </summary>
    Public Function CreateEnvelope(ByRef EnvelopDim As String, ByRef oRefpt As SketchPoint, Optional ByVal Face As String = "A") As Boolean

        Dim EnvelopeData As String
        Dim iCtr As Short
        Dim iOuterCntr As Short
        Dim iInnerCntr As Short
        Dim iLineCntr As Short
        Dim sAreaDim(300) As String
        Dim sLineDim(300) As String
        Dim sSplitArray As Object
        Dim bRetVal As Boolean
        Dim oLine As SketchSegment
        Dim oArc As SketchArc
        Dim MidPntArc As SketchPoint
        Dim MidPntLine As SketchPoint
        Dim Dispdim As DisplayDimension

        PartDoc = swApp.ActiveDoc
        EnvelopeData = EnvelopDim
        If EnvelopeData = "" Then
            GoTo ExitFunction
        End If

        If EnvelopeData <> "" Then

            ' Same split and marker scan as above, with the same rules: the record needs its full
            ' token count after the marker, and the arrays hold at most 50 area and 75 line
            ' records.
            sSplitArray = Split(EnvelopeData, ";")
            For iCtr = 0 To UBound(sSplitArray)
                If sSplitArray(iCtr) = "A" Then

                    'Populating sAreaDim array with the values following "A"
                    For iOuterCntr = 1 To 6
                        sAreaDim(iInnerCntr) = sSplitArray(iCtr + iOuterCntr)
                        iInnerCntr = iInnerCntr + 1
                    Next
                End If
                If sSplitArray(iCtr) = "L" Then

                    'Populating sLineDim array with the values following "L"
                    For iOuterCntr = 1 To 4
                        sLineDim(iLineCntr) = sSplitArray(iCtr + iOuterCntr)
                        iLineCntr = iLineCntr + 1
                    Next
                End If
            Next

        Else
            MsgBox(resManager.GetString("NoDataAvailableToCreateEnvelope"), MsgBoxStyle.Information, resManager.GetString("InsertCavity"))
            GoTo ExitFunction
        End If

        ' A marker found in a value slot means a record came up short, so the whole envelope is
        ' rejected before anything is drawn.
        For iCtr = 0 To UBound(sAreaDim)
            If sAreaDim(iCtr) = "A" Or sAreaDim(iCtr) = "L" Then
                MsgBox(resManager.GetString("InvalidEnvelopeData"), MsgBoxStyle.Critical, "MDTools")
                GoTo ExitFunction
            End If
        Next
        For iCtr = 0 To UBound(sLineDim)
            If sLineDim(iCtr) = "A" Or sLineDim(iCtr) = "L" Then
                MsgBox(resManager.GetString("InvalidEnvelopeData"), MsgBoxStyle.Critical, "MDTools")
                GoTo ExitFunction
            End If
        Next

        Dim startPoint(2) As Double
        Dim endPoint(2) As Double
        Dim arcPoint(2) As Double

        'Getting the data from the Array to Create the Area envelope
        For iCtr = 0 To UBound(sAreaDim) Step 6
            ' Each non-empty slot at a multiple of six starts one arc record of start, end and
            ' centre pairs.
            If sAreaDim(iCtr) <> "" Then
                If Face = "C" Then
                    startPoint(0) = oRefpt.X - ChangeValueInInternalUnit(CDbl(sAreaDim(iCtr)), LengthUnit)
                    startPoint(1) = oRefpt.Y - ChangeValueInInternalUnit(CDbl(sAreaDim(iCtr + 1)), LengthUnit)
                    startPoint(2) = oRefpt.Z + 0.0
                    endPoint(0) = oRefpt.X - ChangeValueInInternalUnit(CDbl(sAreaDim(iCtr + 2)), LengthUnit)
                    endPoint(1) = oRefpt.Y - ChangeValueInInternalUnit(CDbl(sAreaDim(iCtr + 3)), LengthUnit)
                    endPoint(2) = oRefpt.Z + 0.0
                    arcPoint(0) = oRefpt.X - ChangeValueInInternalUnit(CDbl(sAreaDim(iCtr + 4)), LengthUnit)
                    arcPoint(1) = oRefpt.Y - ChangeValueInInternalUnit(CDbl(sAreaDim(iCtr + 5)), LengthUnit)
                    arcPoint(2) = oRefpt.Z + 0.0
                Else
                    startPoint(0) = oRefpt.X + ChangeValueInInternalUnit(CDbl(sAreaDim(iCtr)), LengthUnit)
                    startPoint(1) = oRefpt.Y + ChangeValueInInternalUnit(CDbl(sAreaDim(iCtr + 1)), LengthUnit)
                    startPoint(2) = oRefpt.Z + 0.0
                    endPoint(0) = oRefpt.X + ChangeValueInInternalUnit(CDbl(sAreaDim(iCtr + 2)), LengthUnit)
                    endPoint(1) = oRefpt.Y + ChangeValueInInternalUnit(CDbl(sAreaDim(iCtr + 3)), LengthUnit)
                    endPoint(2) = oRefpt.Z + 0.0
                    arcPoint(0) = oRefpt.X + ChangeValueInInternalUnit(CDbl(sAreaDim(iCtr + 4)), LengthUnit)
                    arcPoint(1) = oRefpt.Y + ChangeValueInInternalUnit(CDbl(sAreaDim(iCtr + 5)), LengthUnit)
                    arcPoint(2) = oRefpt.Z + 0.0
                End If

                ' As in the other overload, the end coordinates come first with direction -1, so
                ' the arc runs clockwise from the record's end point to its start point.
                oArc = PartDoc.CreateArc2(arcPoint(0), arcPoint(1), arcPoint(2), endPoint(0), endPoint(1), endPoint(2), startPoint(0), startPoint(1), startPoint(2), -1)
                MidPntArc = oArc.GetCenterPoint2()
                bRetVal = MidPntArc.Select4(False, swSelData)
                bRetVal = oRefpt.Select4(True, swSelData)
                ' A centre that matches oRefpt gets a coincident constraint; otherwise it gets
                ' horizontal and vertical dimensions to oRefpt.
                If IsTendsToZero(MidPntArc.X - oRefpt.X) And IsTendsToZero(MidPntArc.Y - oRefpt.Y) And IsTendsToZero(MidPntArc.Z - oRefpt.Z) Then
                    PartDoc.SketchAddConstraints("sgCOINCIDENT")

                Else
                    Dispdim = PartDoc.AddHorizontalDimension2(0.0, 0.0, 0.0)
                    bRetVal = MidPntArc.Select4(False, swSelData)
                    bRetVal = oRefpt.Select4(True, swSelData)
                    Dispdim = PartDoc.AddVerticalDimension2(0.0, 0.0, 0.0)
                End If

                MidPntArc = oArc.GetStartPoint2()
                bRetVal = MidPntArc.Select4(False, swSelData)
                bRetVal = oRefpt.Select4(True, swSelData)
                Dispdim = PartDoc.AddHorizontalDimension2(0.0, 0.0, 0.0)
                bRetVal = MidPntArc.Select4(False, swSelData)
                bRetVal = oRefpt.Select4(True, swSelData)
                Dispdim = PartDoc.AddVerticalDimension2(0.0, 0.0, 0.0)

                ' The arc's end point is selected with oRefpt and receives a horizontal dimension.
                MidPntArc = oArc.GetEndPoint2()
                bRetVal = MidPntArc.Select4(False, swSelData)
                bRetVal = oRefpt.Select4(True, swSelData)
                Dispdim = PartDoc.AddHorizontalDimension2(0.0, 0.0, 0.0)

            End If
        Next

        'Getting the data from the Array to Create the Line envelope
        For iCtr = 0 To UBound(sLineDim) Step 4
            ' Each non-empty slot at a multiple of four starts one line record of start and end
            ' pairs.
            If sLineDim(iCtr) <> "" Then
                If Face = "C" Then
                    startPoint(0) = oRefpt.X - ChangeValueInInternalUnit(CDbl(sLineDim(iCtr)), LengthUnit)
                    startPoint(1) = oRefpt.Y - ChangeValueInInternalUnit(CDbl(sLineDim(iCtr + 1)), LengthUnit)
                    startPoint(2) = oRefpt.Z + 0.0
                    endPoint(0) = oRefpt.X - ChangeValueInInternalUnit(CDbl(sLineDim(iCtr + 2)), LengthUnit)
                    endPoint(1) = oRefpt.Y - ChangeValueInInternalUnit(CDbl(sLineDim(iCtr + 3)), LengthUnit)
                    endPoint(2) = oRefpt.Z + 0.0
                Else
                    startPoint(0) = oRefpt.X + ChangeValueInInternalUnit(CDbl(sLineDim(iCtr)), LengthUnit)
                    startPoint(1) = oRefpt.Y + ChangeValueInInternalUnit(CDbl(sLineDim(iCtr + 1)), LengthUnit)
                    startPoint(2) = oRefpt.Z + 0.0
                    endPoint(0) = oRefpt.X + ChangeValueInInternalUnit(CDbl(sLineDim(iCtr + 2)), LengthUnit)
                    endPoint(1) = oRefpt.Y + ChangeValueInInternalUnit(CDbl(sLineDim(iCtr + 3)), LengthUnit)
                    endPoint(2) = oRefpt.Z + 0.0
                End If
                ' Lines whose ends coincide within 0.00001 in both X and Y are skipped, so no
                ' zero-length segment is created or dimensioned.
                If Math.Abs(startPoint(0) - endPoint(0)) < 0.00001 And Math.Abs(startPoint(1) - endPoint(1)) < 0.00001 Then
                    Continue For
                End If
                oLine = PartDoc.CreateLine2(startPoint(0), startPoint(1), startPoint(2), endPoint(0), endPoint(1), endPoint(2))

                ' Each line end is selected again with oRefpt before each dimension, giving four
                ' dimensions per line.
                MidPntLine = oLine.GetStartPoint2()
                bRetVal = MidPntLine.Select4(False, swSelData)
                bRetVal = oRefpt.Select4(True, swSelData)
                Dispdim = PartDoc.AddHorizontalDimension2(0.0, 0.0, 0.0)
                bRetVal = MidPntLine.Select4(False, swSelData)
                bRetVal = oRefpt.Select4(True, swSelData)
                Dispdim = PartDoc.AddVerticalDimension2(0.0, 0.0, 0.0)
                MidPntLine = oLine.GetEndPoint2()
                bRetVal = MidPntLine.Select4(False, swSelData)
                bRetVal = oRefpt.Select4(True, swSelData)
                Dispdim = PartDoc.AddHorizontalDimension2(0.0, 0.0, 0.0)
                bRetVal = MidPntLine.Select4(False, swSelData)
                bRetVal = oRefpt.Select4(True, swSelData)
                Dispdim = PartDoc.AddVerticalDimension2(0.0, 0.0, 0.0)
            End If
        Next

        ' Reached only after both drawing loops finish; every early exit returns False.
        CreateEnvelope = True
        oLine = Nothing
        oArc = Nothing
        Dispdim = Nothing
        MidPntArc = Nothing
        MidPntLine = Nothing

ExitFunction:
    End Function


    '---------------------------------------------------------------------
    ' Purpose:      This Function Calculates the Cavity Axis
    ' Inputs:       oAxisLine   - (I) line Object
    '               oAxix       - (O) Axis of the Line
    '               Transform   - (I) 
    '---------------------------------------------------------------------
    Public Sub GetCavityAxis(ByRef oAxisLine As SketchSegment, _
                            ByRef oAxis As MathVector, _
                            ByRef Transform As MathTransform)
        ' dPnt is filled with the line's start point before the first CreatePoint call and
        ' refilled with the end point before the second.
        Dim dPnt(2) As Double
        Dim sPnt As MathPoint
        Dim ePnt As MathPoint

        ' The line's endpoints are read in sketch coordinates and moved by Transform below. oAxis
        ' therefore describes the direction in whatever space Transform maps into.
        dPnt(0) = oAxisLine.GetStartPoint2().X
        dPnt(1) = oAxisLine.GetStartPoint2().Y
        dPnt(2) = oAxisLine.GetStartPoint2().Z
        sPnt = swMathUtil.CreatePoint(dPnt)

        dPnt(0) = oAxisLine.GetEndPoint2().X
        dPnt(1) = oAxisLine.GetEndPoint2().Y
        dPnt(2) = oAxisLine.GetEndPoint2().Z
        ePnt = swMathUtil.CreatePoint(dPnt)

        ' The transformed points replace sPnt and ePnt, so the subtraction works in the
        ' transformed space.
        sPnt = sPnt.MultiplyTransform(Transform)
        ePnt = ePnt.MultiplyTransform(Transform)

        Dim sPntVector As MathVector
        Dim endPntVector As MathVector
        sPntVector = sPnt.ConvertToVector()
        endPntVector = ePnt.ConvertToVector()
        ' The direction runs from start to end. For example, transformed points (1,0,0) and
        ' (1,0,4) give (0,0,4), which Normalise turns into (0,0,1). Swapping the line's ends
        ' reverses the axis.
        oAxis = endPntVector.Subtract(sPntVector)
        oAxis = oAxis.Normalise()
        sPnt = Nothing
        ePnt = Nothing
        sPntVector = Nothing
        endPntVector = Nothing
    End Sub

End Class
