' Helpers for a partial class that builds revolved cavities in a SolidWorks part, all working
' through class-level fields (swApp, swMathUtil, swSelData, swDisplayDimension, partDoc and the
' port and footprint strings) rather than their own state. Some routines handle cavity
' bookkeeping: copying a structure's added operations onto cavity data, matching features by type
' and name, and renaming a cavity feature. The rest are geometry routines: dimensioning two sketch
' segments, comparing points within a tolerance, deriving a step radius, offsetting a point along
' a normal, and finding which model axis maps onto the sketch X axis. InsertAngularConnectionHole
' needs swApp and partDoc set beforehand, fills a plain drilled cavity and passes it to
' CreatePlaneAngularConnection.
Imports System.Math
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swpublished
Imports SolidWorks.Interop.swcommands
Imports SolidWorksTools

Imports VESTCavityStructure985
Imports VESTReadCavityData985.Extensions.classes
Imports VESTCavityGraphics985
Imports IxmeMex
Imports VESTVirtualFeature985
Imports VESTEmbossText985
Imports FenleVio
Imports VelviNex
Imports VestLocalization

Partial Public Class CavityByRevolution
#Region "Variables"
    ' Cavity 
    'Model 

#End Region
    ' *********************************************************************************************
    Private Sub UpdateAddedOperations(ByVal oFeature As SolidWorks.Interop.sldworks.Feature, ByVal oStructure As CCavityStructure)
        ' *********************************************************************************************
        Dim tmpCavitydata As New CavityData(swApp, oFeature, swApp.ActiveDoc, Me.LengthUnit)
        ' Operations are copied only when the cavity data reports it is ready for reading;
        ' otherwise the structure's operations and orifice data are ignored and the sub returns
        ' without a message.
        If tmpCavitydata.PrepareCavityForRead = True Then
            ' Slots 1 through 12 are scanned, and a StepIndex of -1 marks an empty slot that is
            ' skipped, so only populated operations reach AddOperation.
            For i As Integer = 1 To 12
                If oStructure.GetAddedOperation(i).StepIndex <> -1 Then
                    tmpCavitydata.AddOperation(oStructure.GetAddedOperation(i), False)
                End If
            Next
            tmpCavitydata.AddedOrificeData = oStructure.AddedOrificeData
        End If

    End Sub
    ' *********************************************************************************************
    Private Sub UpdateAddedOperations(ByVal tmpCavitydata As CavityData, ByVal oStructure As CCavityStructure)
        ' *********************************************************************************************
        For i As Integer = 1 To 12
            ' This overload copies onto an already built CavityData without calling
            ' PrepareCavityForRead, so the caller must have prepared it.
            If oStructure.GetAddedOperation(i).StepIndex <> -1 Then
                tmpCavitydata.AddOperation(oStructure.GetAddedOperation(i), False)
            End If
        Next
        tmpCavitydata.AddedOrificeData = oStructure.AddedOrificeData
    End Sub

    ' *********************************************************************************************
    Public Function FeatureExistinCollection(ByVal feat As SolidWorks.Interop.sldworks.Feature, ByVal featColl() As SolidWorks.Interop.sldworks.Feature) As Boolean
        ' *********************************************************************************************
        Try
            ' The result starts as False, so an exception inside the loop, such as a Nothing entry
            ' in featColl, is swallowed by the empty Catch and reported as not found.
            FeatureExistinCollection = False
            For i As Integer = LBound(featColl) To UBound(featColl)
                ' A match needs both the type name and the feature name equal after each passes
                ' through UCaseN; the first match ends the search.
                If UCaseN(feat.GetTypeName) = UCaseN(featColl(i).GetTypeName) Then
                    If UCaseN(feat.Name) = UCaseN(featColl(i).Name) Then
                        FeatureExistinCollection = True
                        Exit Function
                    End If
                End If
            Next
        Catch ex As Exception
        End Try
    End Function

    ' *********************************************************************************************
    Private Function CreateAngularDimension(ByVal ol1 As SolidWorks.Interop.sldworks.SketchSegment, _
                    ByVal ol2 As SolidWorks.Interop.sldworks.SketchSegment, _
                    ByRef osketchToModelTransform As SolidWorks.Interop.sldworks.MathTransform) As SolidWorks.Interop.sldworks.Dimension
        ' *********************************************************************************************
        Dim swAnno As SolidWorks.Interop.sldworks.Annotation
        Dim swTextFormat As SolidWorks.Interop.sldworks.TextFormat
        Dim vTextPoint(2) As Double
        Dim bRetVal As Boolean
        Dim stPoints() As String
        Dim swTextPointOrig As SolidWorks.Interop.sldworks.MathPoint
        Dim oSketchPoint1 As SolidWorks.Interop.sldworks.SketchPoint
        Dim oSketchPoint2 As SolidWorks.Interop.sldworks.SketchPoint

        Try
            ' CObj makes the calls late bound, so GetEndPoint2 and GetStartPoint2 are resolved at
            ' run time on the actual segment objects.
            oSketchPoint1 = CObj(ol1).GetEndPoint2()
            oSketchPoint2 = CObj(ol2).GetStartPoint2()
            ' The first Select4 replaces the selection and the second appends to it, so exactly
            ' these two segments are selected when AddDimension2 runs.
            bRetVal = ol1.Select4(False, swSelData)
            bRetVal = ol2.Select4(True, swSelData)
            'For Creating Of Angular Dimension
            vTextPoint(0) = (oSketchPoint1.X + oSketchPoint2.X) / 2
            ' The text sits midway between the first segment's end and the second's start: end
            ' (0,0) and start (0.02,0.01) give (0.01,0.005,0) in sketch space, with Z fixed at 0.
            vTextPoint(1) = (oSketchPoint1.Y + oSketchPoint2.Y) / 2
            vTextPoint(2) = 0

            swTextPointOrig = swMathUtil.CreatePoint(vTextPoint)
            ' AddDimension2 takes model coordinates, so the sketch-space point is mapped through
            ' the supplied transform first.
            swTextPointOrig = swTextPointOrig.MultiplyTransform(osketchToModelTransform)
            ' The display dimension goes into the shared swDisplayDimension field, so each call
            ' overwrites it.
            swDisplayDimension = swApp.ActiveDoc.AddDimension2(swTextPointOrig.ArrayData(0), swTextPointOrig.ArrayData(1), swTextPointOrig.ArrayData(2))
            swAnno = swDisplayDimension.GetAnnotation()
            ' The format at index GetTextFormatCount is read, its height set to 10 points, and
            ' written back; the height change only applies through SetTextFormat.
            swTextFormat = swAnno.GetTextFormat(swAnno.GetTextFormatCount)
            swTextFormat.CharHeightInPts = 10
            bRetVal = swAnno.SetTextFormat(swAnno.GetTextFormatCount, False, swTextFormat)
            CreateAngularDimension = swDisplayDimension.GetDimension()
            swAnno = Nothing
            ol1.DeSelect()
            ol2.DeSelect()
            swTextFormat = Nothing
            oSketchPoint1 = Nothing
            swTextPointOrig = Nothing
            oSketchPoint2 = Nothing
        Catch ex As Exception
            ' On any failure the message is shown and the function returns Nothing, and the
            ' deselect steps above are skipped.
            MsgBox(ex.Message, , "CreateAngularDimension")
        End Try
    End Function

    ' *********************************************************************************************
    Public Function NameCavity(ByRef strCompId As String, _
                ByRef strPortAppName As String, _
                ByRef oCav As SolidWorks.Interop.sldworks.Feature, _
                ByRef IsDataFromXML As Boolean) As Boolean
        ' *********************************************************************************************
        On Error Resume Next
        ' Data from XML names the cavity by the component ID alone; otherwise ID and port
        ' application name are joined by a hyphen, so "C1" and "P" give "C1-P".
        If IsDataFromXML = True Then
            oCav.Name = strCompId 'Sets cavity feature name
        Else
            oCav.Name = strCompId & "-" & strPortAppName 'Sets cavity feature name
        End If
        Dim icount As Short
        icount = 0
        ' Under On Error Resume Next a rejected name leaves Err set instead of throwing; the loop
        ' exits on its first pass, so it acts as a single check that returns False.
        While Err.Number <> 0
            icount = icount + 1
            NameCavity = False
            Exit Function
        End While
        NameCavity = True
    End Function
    ' *********************************************************************************************
    Public Function IsPointsEqual(ByRef oPoint1 As SolidWorks.Interop.sldworks.MathPoint, _
                                  ByRef oPoint2 As SolidWorks.Interop.sldworks.MathPoint) As Boolean
        ' *********************************************************************************************
        If Math.Abs(oPoint1.ArrayData(0) - oPoint2.ArrayData(0)) < 0.0001 And _
            Math.Abs(oPoint1.ArrayData(1) - oPoint2.ArrayData(1)) < 0.0001 And _
                    Math.Abs(oPoint1.ArrayData(2) - oPoint2.ArrayData(2)) < 0.0001 Then
            ' Each coordinate must differ by less than 0.0001; otherwise the function keeps its
            ' default False. The And operators do not short-circuit, so all three axes are
            ' evaluated.
            IsPointsEqual = True
        End If
    End Function
    ' *********************************************************************************************
    Private Function GetRadius(ByRef dStepRad As Double, _
                                     ByRef dAngHeight As Double, _
                                           ByRef dStepAngle As Double, _
                                                ByRef dNextStepRad As Double) As Double
        ' *********************************************************************************************
        Dim dRadius As Double

        ' Math.Cos takes radians, so a near-zero cosine means an angle near 90 degrees, where the
        ' tangent is undefined and the next step's radius is used.
        If Math.Abs(Math.Cos(dStepAngle)) < 0.000001 Then
            ' * when edge is perpendicular to the Thta line *
            Return dNextStepRad
        Else
            ' Otherwise the radius shrinks by height times tan(angle): radius 5, height 2 and
            ' angle 0.7854 (45 degrees) give 5 - 2 × 1 = 3.
            dRadius = (dAngHeight * Math.Sin(dStepAngle)) / Math.Cos(dStepAngle)
            Return dStepRad - dRadius
        End If
    End Function

    ' *********************************************************************************************
    Public Function InsertAngularConnectionHole(ByRef FaceObj As SolidWorks.Interop.sldworks.Face2, _
                                    ByRef oPoint As SolidWorks.Interop.sldworks.MathPoint, _
                                    ByVal drillDia As Double, ByVal drillDepth As Double, _
                                    ByVal drillAngle As Double, ByVal AlphaAngle As Double, _
                                    ByVal BetaAngle As Double, ByVal strFootPrintName As String, _
                                    ByVal Port1Name As String, ByVal Port1NetName As String) As Boolean
        ' *********************************************************************************************
        Dim oVirtCav As Cavity
        Dim bRetVal As Boolean
        Dim oModelDoc As SolidWorks.Interop.sldworks.ModelDoc2

        ' Any runtime error jumps to ErrorHandler, which clears it and leaves the default False,
        ' so callers only ever see True or False.
        On Error GoTo ErrorHandler

        ' These fields are set before any validation, so they keep the new values even when a
        ' check below aborts.
        strP1Name = Port1Name
        strP1NetName = Port1NetName
        strComponentFootprintID = strFootPrintName
        If swApp Is Nothing Then
            MsgBox(resManager.GetString("FirstSetTheSolidworksApplicationObjectThenCallThisMethod"), MsgBoxStyle.Critical, "MDTools")
            Exit Function
        End If
        ' Many other properties too such as SketchSelected, swSelData etc
        ' we mat need to check these values before proceeding
        ' Last Check If Active Document is a Part Document
        If partDoc Is Nothing Then
            ' The checks run in order (application, open document, part type, unique footprint
            ' ID), and each failure shows a localized message and returns False.
            MsgBox(resManager.GetString("APartDocumentShouldBeOpenedForThisCommandToRunProperly"), MsgBoxStyle.Critical, "MDTools")
            Exit Function
        End If
        If partDoc.GetType() <> SolidWorks.Interop.swconst.swDocumentTypes_e.swDocPART Then
            MsgBox(resManager.GetString("ThisCommandIsOnlyApplicableToPartDocument"), MsgBoxStyle.Critical, "MDTools")
            Exit Function
        End If
        If EnumAndConst.CheckDuplicateCompID(swApp, strFootPrintName) = True Then
            MsgBox(resManager.GetString("CavityIdAlreadyExists") + " " + resManager.GetString("EnterADifferentCavityId"), MsgBoxStyle.Information, "MDTools")
            Exit Function
        End If
        oVirtCav = New Cavity
        ' Slot 0 holds the single drill step, each value rounded to 6 decimals, so 0.0123456789
        ' becomes 0.012346.
        oVirtCav.SetCircleDia(0, (Math.Round(drillDia, 6)))
        oVirtCav.SetCircleDepth(0, Math.Round(drillDepth, 6))
        oVirtCav.SetCircleAngle(0, Math.Round(drillAngle, 6))
        oVirtCav.FootPrintOEMName = "PlainDrill"
        oVirtCav.CavityType = "DH"
        oVirtCav.MachineOperation1 = "DRILL"
        oVirtCav.MachineTool1 = ""
        oVirtCav.MachineDia1 = "$STEP0"
        oVirtCav.MachineDepth1 = "$STEP0"
        oVirtCav.PortApplicationName = "DH"
        oVirtCav.IsDimensionedFromThisCav = True
        ' The angles are passed as BetaAngle then AlphaAngle, the reverse of this method's
        ' parameter order, and True is returned whenever the call raises no error.
        Call CreatePlaneAngularConnection(oVirtCav, FaceObj, oPoint, BetaAngle, AlphaAngle)
        Return True
ErrorHandler:
        ' Close the error again.
        Err.Clear()
        Exit Function
    End Function

    ' *********************************************************************************************
    Public Function GetPointPerToFace(ByVal oStartPoint As SolidWorks.Interop.sldworks.MathPoint, _
                                       ByVal oNormVect As SolidWorks.Interop.sldworks.MathVector, _
                                         ByRef dLength As Double) As SolidWorks.Interop.sldworks.MathPoint
        ' *********************************************************************************************
        Dim oNormalisedVector As SolidWorks.Interop.sldworks.MathVector
        Dim oPoint1VectAdd As SolidWorks.Interop.sldworks.MathVector
        Dim oPoint1Vect As SolidWorks.Interop.sldworks.MathVector
        Dim oEndPoint As SolidWorks.Interop.sldworks.MathPoint
        Dim Pointspacing As Double

        Pointspacing = dLength

        oNormalisedVector = oNormVect.Normalise()

        ' The start point becomes a position vector so it can be offset by vector addition;
        ' ConvertToPoint turns the sum back into a point.
        oPoint1Vect = swMathUtil.CreateVector(oStartPoint.ArrayData)
        ' The end point is the start point plus the unit normal scaled by dLength, so it lies
        ' dLength model units along it. For example, start (0,0,0), normal (0,0,2) and length 1 give (0,0,1).
        oNormalisedVector = oNormalisedVector.Scale(Pointspacing)
        oPoint1VectAdd = oPoint1Vect.Add(oNormalisedVector)

        oEndPoint = oPoint1VectAdd.ConvertToPoint()
        oNormalisedVector = Nothing
        oPoint1VectAdd = Nothing
        Return oEndPoint
    End Function

    ' *********************************************************************************************
    Public Function AxisToProject(ByVal oPlSketch As SolidWorks.Interop.sldworks.Sketch) As String
        ' *********************************************************************************************
        Dim oCoor(2) As Double
        Dim oOriginPoint As SolidWorks.Interop.sldworks.MathPoint
        Dim oNewPoint As SolidWorks.Interop.sldworks.MathPoint
        Dim ModeltoSketchTransform As SolidWorks.Interop.sldworks.MathTransform
        Dim SketchtoModelTransform As SolidWorks.Interop.sldworks.MathTransform
        Dim dAxisvalue As Double
        Dim oModelSketchpoint As SolidWorks.Interop.sldworks.MathPoint
        ' The sketch origin is taken into model space by inverting ModelToSketchTransform, and
        ' unit offsets from it along model X, Y and Z are then mapped back into the sketch in that
        ' order.
        ModeltoSketchTransform = oPlSketch.ModelToSketchTransform
        oCoor(0) = 0
        oCoor(1) = 0
        oCoor(2) = 0
        oOriginPoint = swMathUtil.CreatePoint(oCoor)
        SketchtoModelTransform = ModeltoSketchTransform.Inverse()
        oNewPoint = oOriginPoint.MultiplyTransform(SketchtoModelTransform)
        oCoor(0) = oNewPoint.ArrayData(0) + 1
        oCoor(1) = oNewPoint.ArrayData(1)
        oCoor(2) = oNewPoint.ArrayData(2)
        oNewPoint.ArrayData = oCoor
        ' oCoor is restored after each assignment so the next test offsets the origin along one
        ' model axis only.
        oCoor(0) = oCoor(0) - 1
        oModelSketchpoint = oNewPoint.MultiplyTransform(ModeltoSketchTransform)
        ' An axis is chosen when its unit offset lands on the sketch X axis: sketch x beyond
        ' 0.0001 either way, sketch y within 1e-7; sketch z is not checked.
        If Abs(oModelSketchpoint.ArrayData(0)) > 0.0001 And Abs(oModelSketchpoint.ArrayData(1)) < 0.0000001 Then
            AxisToProject = "X"
            oNewPoint = Nothing
            oOriginPoint = Nothing
            ModeltoSketchTransform = Nothing
            oModelSketchpoint = Nothing
            Exit Function
        End If
        oCoor(1) = oCoor(1) + 1
        oNewPoint.ArrayData = oCoor
        oCoor(1) = oCoor(1) - 1
        oModelSketchpoint = oNewPoint.MultiplyTransform(ModeltoSketchTransform)
        ' Because the X test runs first, Y is returned only when model X failed and model Y maps
        ' onto the sketch X axis, in either direction.
        If Abs(oModelSketchpoint.ArrayData(0)) > 0.0001 And Abs(oModelSketchpoint.ArrayData(1)) < 0.0000001 Then
            AxisToProject = "Y"
            oNewPoint = Nothing
            oOriginPoint = Nothing
            ModeltoSketchTransform = Nothing
            oModelSketchpoint = Nothing
            Exit Function
        End If
        oCoor(2) = oCoor(2) + 1
        oNewPoint.ArrayData = oCoor
        oCoor(2) = oCoor(2) - 1
        oModelSketchpoint = oNewPoint.MultiplyTransform(ModeltoSketchTransform)
        ' If model +Z maps to sketch (-1,0,0), the first two tests fail and "Z" is returned.
        If Abs(oModelSketchpoint.ArrayData(0)) > 0.0001 And Abs(oModelSketchpoint.ArrayData(1)) < 0.0000001 Then
            AxisToProject = "Z"
            oNewPoint = Nothing
            oOriginPoint = Nothing
            ModeltoSketchTransform = Nothing
            oModelSketchpoint = Nothing
            Exit Function
        End If
        ' When no axis qualifies, the function returns Nothing, the default String value.
        oModelSketchpoint = Nothing
        oNewPoint = Nothing
        oOriginPoint = Nothing
        ModeltoSketchTransform = Nothing
    End Function
End Class
