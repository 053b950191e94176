' Builds SolidWorks dimensions and Advanced Hole element data for the CavityByRevolution class.
' The dimension methods select two sketch entities, map a text position from sketch space into
' model space with the transform they are given, add a dimension to the active document and then
' restyle its text. They use the class members swSelData, swMathUtil and swApp, which must be set
' before any call. The hole methods fill an AdvancedHoleElementData from the model's Extension,
' pick a standard and size by length unit, override diameter, depth and angle with the caller's
' values, and return it cast to the specific element type. ObjectArrayToDispatchWrapperArray wraps
' objects for COM calls that take IDispatch arrays.
Imports System
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.swdocumentmgr
Imports IxmeMex
Imports VESTCavityStructure985
Imports RalmeRa985

Imports System.Runtime.InteropServices.Marshal
Imports System.Math
Imports VESTColorCavity985.ColorCavity
Imports RalbeRia985
Imports FenleVio
Imports VelveZo985
Imports ValraRo985
Imports MisaTo985
Imports ZaltaTorGraphics985
Imports VelviNex
Imports IxviRoSettings985
Imports VestLocalization
Imports FENROZA985
Imports RalvoDor
Imports Cavity.UI
Imports Cavity

Partial Public Class CavityByRevolution
    '********************************************************************************************************************
    'This function is used to create Dimensions
    '********************************************************************************************************************
    Public Function CreateDimensionNew(ByVal oObj1 As SketchPoint, ByVal oObj2 As SketchSegment, ByVal X As Double, ByVal Y As Double, ByVal Z As Double, ByVal sketchToModeltransform As MathTransform, Optional ByRef IsHorizontal As Boolean = False) As DisplayDimension
        ' Any exception is swallowed and the function returns Nothing; entities selected before
        ' the failure stay selected.
        Try
            Dim swDispDim As DisplayDimension
            Dim annot As Annotation
            Dim tFormat As TextFormat
            Dim boolstatus As Boolean
            Dim swPoint(2) As Double
            Dim swmathpnt As MathPoint
            ' Append False clears any earlier selection, and the second call appends, so the
            ' dimension command sees exactly these two entities in this order.
            boolstatus = oObj1.Select4(False, swSelData)
            boolstatus = oObj2.Select4(True, swSelData)
            swPoint(0) = X
            swPoint(1) = Y
            swPoint(2) = Z
            ' X, Y, Z are in sketch coordinates, but AddDimension2 places text at a model-space
            ' point, so the point goes through sketchToModeltransform first; with an identity
            ' transform (0.01, 0.02, 0) stays unchanged.
            swmathpnt = swMathUtil.CreatePoint(swPoint)
            swmathpnt = swmathpnt.MultiplyTransform(sketchToModeltransform)
            ' IsHorizontal is ByRef but only read; False lets SolidWorks choose the dimension type
            ' from the selection, and True forces a horizontal dimension.
            If IsHorizontal = False Then
                swDispDim = swApp.ActiveDoc.AddDimension2(swmathpnt.ArrayData(0), swmathpnt.ArrayData(1), swmathpnt.ArrayData(2))
            Else
                swDispDim = swApp.ActiveDoc.AddHorizontalDimension2(swmathpnt.ArrayData(0), swmathpnt.ArrayData(1), swmathpnt.ArrayData(2))
            End If
            Application.DoEvents()     '//this allows the GUI to refresh
            Application.DoEvents()     '//this allows the GUI to refresh

            ' When SolidWorks creates no dimension, the return value stays Nothing, but both
            ' entities are still deselected below.
            If Not swDispDim Is Nothing Then
                annot = swDispDim.GetAnnotation
                ' The text format count is used as the index for both the read and the write, so
                ' the same format entry is changed; SetTextFormat with False applies it to this
                ' annotation instead of the document default.
                tFormat = annot.GetTextFormat(annot.GetTextFormatCount)
                tFormat.CharHeightInPts = 10
                boolstatus = annot.SetTextFormat(annot.GetTextFormatCount(), False, tFormat)
                CreateDimensionNew = swDispDim
            End If
            ' Deselecting leaves a clean selection for the next dimension call, because each call
            ' starts with a non-appending Select4.
            oObj1.DeSelect()
            oObj2.DeSelect()
            swDispDim = Nothing
            annot = Nothing
            tFormat = Nothing
            swmathpnt = Nothing
        Catch e As Exception

        End Try
    End Function
    ''' <summary>
    ''' Same steps as the point-to-segment overload, but both entities are segments, for example two
    ''' lines whose distance or angle is dimensioned.
    ''' </summary>
    Public Function CreateDimensionNew(ByVal oObj1 As SketchSegment, ByVal oObj2 As SketchSegment, ByVal X As Double, ByVal Y As Double, ByVal Z As Double, ByVal sketchToModeltransform As MathTransform, Optional ByRef IsHorizontal As Boolean = False) As DisplayDimension
        Try
            Dim swDispDim As DisplayDimension
            Dim annot As Annotation
            Dim tFormat As TextFormat
            Dim boolstatus As Boolean
            Dim swPoint(2) As Double
            Dim swmathpnt As MathPoint

            boolstatus = oObj1.Select4(False, swSelData)
            boolstatus = oObj2.Select4(True, swSelData)
            swPoint(0) = X
            swPoint(1) = Y
            swPoint(2) = Z
            swmathpnt = swMathUtil.CreatePoint(swPoint)
            swmathpnt = swmathpnt.MultiplyTransform(sketchToModeltransform)
            If IsHorizontal = False Then
                swDispDim = swApp.ActiveDoc.AddDimension2(swmathpnt.ArrayData(0), swmathpnt.ArrayData(1), swmathpnt.ArrayData(2))
            Else
                swDispDim = swApp.ActiveDoc.AddHorizontalDimension2(swmathpnt.ArrayData(0), swmathpnt.ArrayData(1), swmathpnt.ArrayData(2))
            End If
            Application.DoEvents()     '//this allows the GUI to refresh
            Application.DoEvents()     '//this allows the GUI to refresh

            If Not swDispDim Is Nothing Then
                annot = swDispDim.GetAnnotation
                tFormat = annot.GetTextFormat(annot.GetTextFormatCount)
                tFormat.CharHeightInPts = 10
                boolstatus = annot.SetTextFormat(annot.GetTextFormatCount(), False, tFormat)
                CreateDimensionNew = swDispDim
            End If
            oObj1.DeSelect()
            oObj2.DeSelect()
            swDispDim = Nothing
            annot = Nothing
            tFormat = Nothing
            swmathpnt = Nothing
        Catch e As Exception

        End Try
    End Function
    '*************************************************************************************
    'This function is used to create Dimensions with Bold text
    '*************************************************************************************

    Public Function CreateDimensionBold(ByVal oObj1 As SketchPoint, ByVal oObj2 As SketchPoint, ByVal X As Double, ByVal Y As Double, ByVal Z As Double, ByVal sketchToModeltransform As MathTransform) As DisplayDimension
        ' Dimensions two sketch points with 14 pt bold text instead of 10 pt. There is no Nothing
        ' check, so a failed AddDimension2 throws at GetAnnotation, the Catch returns Nothing, and
        ' the points stay selected.
        Try
            Dim swDispDim As DisplayDimension
            Dim annot As Annotation
            Dim tFormat As TextFormat
            Dim boolstatus As Boolean
            Dim swPoint(2) As Double
            Dim swmathpnt As MathPoint

            boolstatus = oObj1.Select4(False, swSelData)
            boolstatus = oObj2.Select4(True, swSelData)
            swPoint(0) = X
            swPoint(1) = Y
            swPoint(2) = Z
            swmathpnt = swMathUtil.CreatePoint(swPoint)
            swmathpnt = swmathpnt.MultiplyTransform(sketchToModeltransform)
            swDispDim = swApp.ActiveDoc.AddDimension2(swmathpnt.ArrayData(0), swmathpnt.ArrayData(1), swmathpnt.ArrayData(2))
            Application.DoEvents()     '//this allows the GUI to refresh
            Application.DoEvents()     '//this allows the GUI to refresh

            annot = swDispDim.GetAnnotation
            tFormat = annot.GetTextFormat(annot.GetTextFormatCount)
            tFormat.CharHeightInPts = 14
            tFormat.Bold = True
            boolstatus = annot.SetTextFormat(annot.GetTextFormatCount(), False, tFormat)
            CreateDimensionBold = swDispDim
            oObj1.DeSelect()
            oObj2.DeSelect()
            swDispDim = Nothing
            annot = Nothing
            tFormat = Nothing
            swmathpnt = Nothing
        Catch e As Exception

        End Try
    End Function


    '*************************************************************************************
    'This function is used to create Advanced Holes Data
    '*************************************************************************************

    Public Function CreateCylinderUsingAdvancedHole(ByVal swModel As ModelDoc2, ByRef diameter As Double, ByRef depth As Double, ByVal angle As Double, ByVal IsFlatBottom As Boolean, ByVal LengthUnit As swLengthUnit_e) As StraightElementData
        Try
            Dim selData As AdvancedHoleElementData
            ' The element type code passed here has to match the StraightElementData cast further
            ' down; if the cast fails, the Catch returns Nothing.
            selData = swModel.Extension.CreateAdvancedHoleElementData(2)
            selData.Orientation = 0
            ' Only swINCHES takes the inch standard; every other unit falls to the metric branch.
            ' The size is only a starting value, because the diameter is overridden below.
            If LengthUnit = swLengthUnit_e.swINCHES Then
                selData.Standard = 0
                selData.FastenerType = 18
                selData.Size = "1/4"
            Else
                selData.Standard = 1
                selData.FastenerType = 39
                selData.Size = "Ø5.0"
            End If         'end of standard selection

            ' diameter and depth are ByRef but only read. DiameterOverride makes the hole use this
            ' diameter instead of the one tied to the chosen size.
            selData.Diameter = diameter
            selData.BlindDepth = depth
            selData.EndCondition = swEndConditions_e.swEndCondBlind
            selData.DiameterOverride = True
            Dim sthole As StraightElementData
            sthole = selData
            '****************************************************************************************
            'In case it is elliptical use cone end shape at far end and conical end in indent
            'If drill "Flat Bottom" - then depth is the drill point
            '****************************************************************************************
            If IsFlatBottom = False Then
                sthole.EndShape = 0
                ' angle is taken as a half-angle, so it is doubled into the included drill point
                ' angle: 1.0297 rad (about 59°) gives 2.0594 rad.
                sthole.DrillPointAngle = 2 * angle
                sthole.DrillPointAngleOverride = True
            Else
                sthole.EndShape = 0
                ' An included angle of about π (180°) gives a flat tip, which is how the
                ' flat-bottom case is built with the same EndShape as the pointed case.
                sthole.DrillPointAngle = 3.141593
                sthole.DrillPointAngleOverride = True
            End If
            '*************************************************************************************
            CreateCylinderUsingAdvancedHole = sthole
        Catch
            ' On any failure the caller gets Nothing and must check for it before adding the
            ' element to a hole feature.
            Return Nothing
        End Try
    End Function

    '*************************************************************************************
    'This function is used to create Countersink Data
    '*************************************************************************************
    Public Function CreateConeFrustumUsingAdvancedHole(ByVal swModel As ModelDoc2, ByRef diameter As Double, ByRef depth As Double, ByRef angle As Double, ByVal LengthUnit As swLengthUnit_e) As CountersinkElementData
        ' Declared outside the Try so the Catch can reset it. The function's return value is still
        ' Nothing on failure because it is never assigned.
        Dim swCountersinkHole As AdvancedHoleElementData
        Try
            swCountersinkHole = swModel.Extension.CreateAdvancedHoleElementData(1)
            swCountersinkHole.Orientation = 0
            ' Same unit rule as the straight element: inches take the inch branch and all other
            ' units take the metric branch.
            If LengthUnit = swLengthUnit_e.swINCHES Then
                swCountersinkHole.Standard = 0
                swCountersinkHole.FastenerType = 16
                swCountersinkHole.Size = "1/4"
            Else
                swCountersinkHole.Standard = 1
                swCountersinkHole.FastenerType = 37
                swCountersinkHole.Size = "M5"
            End If
            swCountersinkHole.Diameter = diameter
            swCountersinkHole.BlindDepth = depth
            swCountersinkHole.EndCondition = swEndConditions_e.swEndCondBlind
            swCountersinkHole.DiameterOverride = True
            Dim CounterBore As CountersinkElementData
            CounterBore = swCountersinkHole
            ' The overrides make the element use the caller's angle and end condition instead of
            ' the values from the standard.
            CounterBore.EndConditionOverride = True
            CounterBore.AngleOverride = True
            ' The half-angle is doubled into the included countersink angle: 0.785398 rad (45°)
            ' gives 1.570796 rad (90°).
            CounterBore.Angle = 2 * angle
            CreateConeFrustumUsingAdvancedHole = CounterBore
        Catch
            swCountersinkHole = Nothing
        End Try
    End Function
    '-----------------------------------------------------------------------------------------------------------
    'This creates a hole with Ellitptical Pads at the entry and angled at the far side
    '-----------------------------------------------------------------------------------------------------------
    Public Function CreateConeFrustumFarSideUsingAdvancedHole(ByVal swModel As ModelDoc2, ByRef diameter As Double, ByRef depth As Double, ByRef angle As Double, ByVal LengthUnit As swLengthUnit_e) As CountersinkElementData
        Dim swCountersinkHole As AdvancedHoleElementData
        Try
            swCountersinkHole = swModel.Extension.CreateAdvancedHoleElementData(1)
            ' This is the only difference from CreateConeFrustumUsingAdvancedHole: Orientation 1
            ' instead of 0, which places the cone at the far side of the hole, as the header says.
            swCountersinkHole.Orientation = 1

            If LengthUnit = swLengthUnit_e.swINCHES Then
                swCountersinkHole.Standard = 0
                swCountersinkHole.FastenerType = 16
                swCountersinkHole.Size = "1/4"
            Else
                swCountersinkHole.Standard = 1
                swCountersinkHole.FastenerType = 37
                swCountersinkHole.Size = "M5"
            End If
            swCountersinkHole.Diameter = diameter
            swCountersinkHole.BlindDepth = depth
            swCountersinkHole.EndCondition = swEndConditions_e.swEndCondBlind
            swCountersinkHole.DiameterOverride = True
            Dim CounterBore As CountersinkElementData
            CounterBore = swCountersinkHole
            CounterBore.EndConditionOverride = True
            CounterBore.AngleOverride = True
            CounterBore.Angle = 2 * angle
            CreateConeFrustumFarSideUsingAdvancedHole = CounterBore
        Catch
            swCountersinkHole = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Wraps each object in a DispatchWrapper so COM interop marshals the array as IDispatch
    ''' pointers. A Nothing array throws here, because nothing is caught.
    ''' </summary>
    Public Function ObjectArrayToDispatchWrapperArray(ByVal Objects() As Object) As DispatchWrapper()

        Dim counter As Integer = 0
        ' For three objects upper is 2, and wrappedArray(upper + 1 - 1) holds indices 0 to 2, so
        ' the output is the same length as the input; an empty array gives upper -1 and an empty
        ' result.
        Dim upper As Integer = Objects.GetUpperBound(0)

        ' This returns an array of Wrapped Object.
        Dim wrappedArray(upper + 1 - 1) As DispatchWrapper

        ' Dimension the array so that it contains ugp elements(0 to ugp -1)
        For counter = 0 To upper
            ' The lob[counter] object is packed into the Dispatch Wrapper and finally
            ' Added as an array item.
            wrappedArray(counter) = New DispatchWrapper(Objects(counter))
        Next counter

        ' Return the wrapped Array as output for the return Value.
        Return wrappedArray
    End Function

End Class
