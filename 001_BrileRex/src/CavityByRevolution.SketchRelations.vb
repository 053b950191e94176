' Builds revolved cavities in the active SolidWorks part and gives the sketch helpers used to
' constrain and dimension them. CreatePlaneAngularConnection wraps a single cavity insertion in a
' locked, non-redrawing edit and then restores the document state, going through either a virtual
' footprint or the full feature path. ExtractCavityData turns a cavity structure's text values
' into numeric tables in internal units: circle rows plus a depth-sorted port table. The
' AddRelationOfType overloads add sketch relations through swSketchRelMan. The dimension builders
' map a sketch-space position into model space, select the entities, place the dimension there and
' set its text to 10 points.
Imports System.Runtime.InteropServices
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swcommands
Imports System.Math
Imports VESTCavityStructure985
Imports VESTReadCavityData985.DrawingAnnotations

Imports VESTORingGroove985
Imports VESTEmbossText985
Imports VelviNex
Imports VESTColorCavity985
Imports VESTVirtualFeature985

Imports VESTReadCavityData985.Extensions.classes.SolidworksCommon
Imports VESTReadCavityData985.Extensions.classes

Partial Public Class CavityByRevolution

#Region "Common Variables"

#End Region

    ''' <summary>
    ''' Inserts a cavity with the given alpha and beta angles at a point on a face. Errors are
    ''' suppressed for the whole routine, and the trailing Err.Clear keeps any error from reaching
    ''' the caller. Port 1 takes its net name from strP1NetName rather than from the cavity passed
    ''' in.
    ''' </summary>
    Private Sub CreatePlaneAngularConnection(ByVal oCavity As VelviNex.Cavity, ByRef oface As Face2, ByRef oPoint As MathPoint, Optional ByRef dAngleBeta As Double = 0, Optional ByRef dAngleAlpha As Double = 0)
        On Error Resume Next
        ' Without a face or a point the routine leaves before the document is locked or any
        ' display setting changes, so nothing needs restoring.
        If oface Is Nothing Then
            Return
        End If
        If oPoint Is Nothing Then
            Return
        End If
        Dim oCavityStruct As New CCavityStructure
        CopyDataInStructure(oCavity, oCavityStruct)
        oCavityStruct.AngleAlpha = dAngleAlpha
        oCavityStruct.AngleBeta = dAngleBeta
        oCavityStruct.SetPortNetName(1, strP1NetName)
        partDoc.Lock()
        Dim featureM As FeatureManager = partDoc.FeatureManager
        Dim bIsVirtual As Boolean = VESTReadCavityData985.Extensions.classes.LayoutVariables.IsVirtualMode(swApp, partDoc, False)
        ' Undo recording is started only in virtual mode, but FinishRecordingUndoObject is called
        ' on every exit path below.
        If bIsVirtual Then
            partDoc.Extension.StartRecordingUndoObject()
        End If
        oModelView.SuppressWaitCursorDuringRedraw = False
        ' With add-to-database on and display, feature tree and graphics updates off, the geometry
        ' goes straight into the model without a redraw for each entity. The blocks below must
        ' undo each of these settings.
        partDoc.SetAddToDB(True)
        partDoc.SetDisplayWhenAdded(False)
        featureM.EnableFeatureTree = False
        featureM.EnableFeatureTreeWindow = False
        oModelView.EnableGraphicsUpdate = False
        If bIsVirtual Then
            ' In virtual mode the cavity goes in as a VirtualFootprint tied to
            ' strComponentFootprintID instead of being built as real features.
            changePortInformation(oCavityStruct)
            oCavityStruct.ComponentID = strComponentFootprintID
            Dim oVFootprint = New VirtualFootprint(swApp, partDoc, LengthUnit, oCavityStruct, Nothing)
            If (oVFootprint IsNot Nothing) Then
                oVFootprint.ComponetID = strComponentFootprintID
                oVFootprint.InsertCavity(oface, oPoint)
            End If
            oVFootprint = Nothing
        Else
            Call CreateAxisPlanes()
            ' The attribute name joins the component ID and the port application name. For
            ' example, ID "12" and port name "P" give "Att12-P".
            Attname = "Att" + strComponentFootprintID + "-" + oCavityStruct.PortApplicationName
            ' On failure this block restores every display and tree setting, closes the undo
            ' object and unlocks the part before leaving. Exiting without it would leave the part
            ' locked with graphics updates off.
            If Not CreateCavityFromStructureData(oface, oPoint, oCavityStruct, strComponentFootprintID, Attname, Nothing, False, Nothing, "", False) Then
                featureM.EnableFeatureTree = True
                featureM.EnableFeatureTreeWindow = True
                oModelView.EnableGraphicsUpdate = True
                partDoc.SetDisplayWhenAdded(True)
                partDoc.SetAddToDB(False)
                oModelView.SuppressWaitCursorDuringRedraw = True
                partDoc.Extension.FinishRecordingUndoObject(resManager.GetString("AngularConnection"))
                partDoc.UnLock()
                Exit Sub
            End If
            ' Records a cavity modification only after the real-feature path succeeds.
            VESTReadCavityData985.DrawingAnnotations.StoreChangeIdentifier(swApp, partDoc, eChangeInPart.Cavity_Modification)
        End If
        partDoc.SetDisplayWhenAdded(True)
        partDoc.SetAddToDB(False)
        featureM.EnableFeatureTree = True
        featureM.EnableFeatureTreeWindow = True
        oModelView.EnableGraphicsUpdate = True
        oModelView.SuppressWaitCursorDuringRedraw = True
        partDoc.Extension.FinishRecordingUndoObject(resManager.GetString("AngularConnection"))
        partDoc.UnLock()
        UpdatedSolidworksGraphicRedraw(partDoc)
        oCavityStruct = Nothing
        featureM = Nothing
        If Err.Number Then Err.Clear()
    End Sub


    ''' <summary>
    ''' Fills dCavityData with 13 rows of diameter, depth and angle values, and dPortData with one
    ''' row per port. Both tables are late-bound arrays that the caller must size for these indices.
    ''' NumberOfPorts and BottomPortIndex are returned by reference, and BottomPortIndex is changed
    ''' only when a port with no radius is found.
    ''' </summary>
    Private Sub ExtractCavityData(ByRef oCavityStruct As CCavityStructure, ByRef dCavityData As Object, ByRef dPortData As Object, ByRef NumberOfPorts As Short, ByRef BottomPortIndex As Short)

        Dim i As Short, j As Short, dPortRadius As Double, dBottomCavityPos As Double, dBottomPlaneOffset As Double, CurrentIndex As Short

        Dim CavityType As String, dTempSwapValue As Double
        CavityType = oCavityStruct.CavityType
        ' Column 0 holds the diameter and column 1 the depth, both converted from LengthUnit.
        ' Column 2 holds the angle, read as degrees and converted to the internal angle unit.
        For i = 0 To 12

            dCavityData(i, 0) = utility.ChangeValueInInternalUnit(evaluateCircleDia(oCavityStruct.GetCircleDia(i)), LengthUnit)
            dCavityData(i, 1) = utility.ChangeValueInInternalUnit(evaluateCircleDia(oCavityStruct.GetCircleDepth(i)), LengthUnit)
            dCavityData(i, 2) = utility.ChangeValueInInternalUnitAngle(evaluateCircleDia(oCavityStruct.GetCircleAngle(i)), swAngleUnit_e.swDEGREES)
        Next
        ' The depth in row 0 is the base position. Later depths and port positions are measured
        ' from it.
        dBottomCavityPos = dCavityData(0, 1)

        ' Rows with zero diameter are treated as unused and keep their raw depth.
        For i = 1 To 11
            If dCavityData(i, 0) = 0 Then
            Else
                dCavityData(i, 1) = dCavityData(i, 1) + dBottomCavityPos
            End If
        Next
        CurrentIndex = 12
        ' Walks up from row 12 to the last row with a nonzero diameter, which is the bottom of the
        ' cavity.
        Do While CurrentIndex >= 0 And dCavityData(CurrentIndex, 0) = 0 ' find bottom most index
            CurrentIndex = CurrentIndex - 1
        Loop
        ' A 90° bottom angle gives a flat bottom, so the plane sits at that row's depth. Otherwise
        ' the cone point is added. For example, diameter 0.01, depth 0.02 and 45° give 0.02 +
        ' 0.01/(2·tan 45°) = 0.025.
        If dCavityData(CurrentIndex, 2) = (PI / 2) Then
            dBottomPlaneOffset = dCavityData(CurrentIndex, 1)
        Else
            dBottomPlaneOffset = dCavityData(CurrentIndex, 1) + (dCavityData(CurrentIndex, 0) / (2 * Tan(dCavityData(CurrentIndex, 2))))
        End If
        If UCaseN(CavityType) = "CV" Then
            NumberOfPorts = oCavityStruct.NumberofPorts
            ' Column 0 holds a port's start and column 1 its end. For depth 10 and diameter 4, the
            ' span is base + 8 to base + 12 in internal units.
            For i = 1 To NumberOfPorts
                If oCavityStruct.GetPortDiameter(i) <> "" Then
                    dPortRadius = evaluateCircleDia(oCavityStruct.GetPortDiameter(i)) / 2
                Else
                    dPortRadius = 0
                End If
                If dPortRadius <> 0 Then
                    dPortData(i, 0) = dBottomCavityPos + utility.ChangeValueInInternalUnit(oCavityStruct.GetPortDepth(i) - dPortRadius, LengthUnit)
                    dPortData(i, 1) = dBottomCavityPos + utility.ChangeValueInInternalUnit(oCavityStruct.GetPortDepth(i) + dPortRadius, LengthUnit)
                Else
                    dPortData(i, 0) = dBottomCavityPos + utility.ChangeValueInInternalUnit(oCavityStruct.GetPortDepth(i), LengthUnit)
                    dPortData(i, 1) = dBottomPlaneOffset
                    BottomPortIndex = i
                End If
                ' Column 2 keeps the port's original number, so rows can be matched back to their
                ' ports after sorting.
                dPortData(i, 2) = i ' Entity Table
            Next

            ' An exchange sort orders the ports by end position, smallest first. All three columns
            ' are swapped together so each row stays whole.
            For i = 1 To NumberOfPorts
                For j = i + 1 To NumberOfPorts
                    If dPortData(i, 1) > dPortData(j, 1) Then
                        dTempSwapValue = dPortData(i, 1)
                        dPortData(i, 1) = dPortData(j, 1)
                        dPortData(j, 1) = dTempSwapValue

                        dTempSwapValue = dPortData(i, 2)
                        dPortData(i, 2) = dPortData(j, 2)
                        dPortData(j, 2) = dTempSwapValue

                        dTempSwapValue = dPortData(i, 0)
                        dPortData(i, 0) = dPortData(j, 0)
                        dPortData(j, 0) = dTempSwapValue
                    End If
                Next
            Next
        ElseIf UCaseN(CavityType) = "PORT" Then
            NumberOfPorts = 1
            ' A PORT cavity has one port, starting at the insertion depth (blank counts as 0) and
            ' ending at the bottom plane.
            dPortData(1, 0) = dBottomCavityPos + utility.ChangeValueInInternalUnit(IIf(oCavityStruct.InsertionDepth <> "", oCavityStruct.InsertionDepth, 0), LengthUnit)
            ' A computed start of exactly zero is replaced with 0.0001, so the start is never
            ' zero.
            If dPortData(1, 0) = 0 Then
                dPortData(1, 0) = 0.0001
            End If
            dPortData(1, 1) = dBottomPlaneOffset
            dPortData(1, 2) = 1
            BottomPortIndex = 1
        End If
    End Sub


        ''' <summary>
        ''' Each AddRelationOfType overload that returns a relation packs its two entities into a
        ''' two-element array. It then calls swSketchRelMan.AddRelation with the requested
        ''' constraint type.
        ''' </summary>
        Public Function AddRelationOfType(ByVal oObject1 As SketchPoint, ByVal oObject2 As SketchPoint, ByVal swrelationtype As swConstraintType_e) As SketchRelation
            Dim swObjs(1) As SketchPoint
            swObjs(0) = oObject1
            swObjs(1) = oObject2
            AddRelationOfType = swSketchRelMan.AddRelation(swObjs, swrelationtype)
        End Function

        Public Function AddRelationOfType(ByVal oObject1 As SketchSegment, ByVal oObject2 As SketchSegment, ByVal swrelationtype As swConstraintType_e) As SketchRelation
            Dim swObjs(1) As SketchSegment
            swObjs(0) = oObject1
            swObjs(1) = oObject2
            AddRelationOfType = swSketchRelMan.AddRelation(swObjs, swrelationtype)
        End Function

        ''' <summary>
        ''' Relates a reference axis to a sketch segment through the current selection. Selecting
        ''' the axis feature replaces the selection and the segment is then appended to it. Only
        ''' PARALLEL is handled. Any other type leaves both selected and adds nothing, and no
        ''' relation object is returned.
        ''' </summary>
        Public Sub AddRelationOfType(ByVal oObject1 As RefAxis, ByVal oObject2 As SketchSegment, ByVal swrelationtype As swConstraintType_e)
            Dim oAxisFeat As Feature
            Dim bRet As Boolean
            oAxisFeat = CType(oObject1, Feature)
            bRet = oAxisFeat.Select2(False, 0)
            oObject2.Select(True)
            Select Case swrelationtype
                Case swConstraintType_e.swConstraintType_PARALLEL
                    partDoc.SketchAddConstraints("sgPARALLEL")
            End Select
        End Sub


        ''' <summary>
        ''' Object-typed overload for entity pairs that match none of the typed signatures above.
        ''' </summary>
        Public Function AddRelationOfType(ByVal oObject1 As Object, ByVal oObject2 As Object, ByVal swrelationtype As swConstraintType_e) As SketchRelation
            Dim swObjs(1) As Object
            swObjs(0) = oObject1
            swObjs(1) = oObject2
            AddRelationOfType = swSketchRelMan.AddRelation(swObjs, swrelationtype)
        End Function


#Region "Create Dim"
        ''' <summary>
        ''' Places a radial dimension on an arc at a position given in sketch coordinates. Any
        ''' exception is swallowed, and the function then returns Nothing, as it does when no
        ''' dimension is created.
        ''' </summary>
        Private Function CreateRadialDimension(ByVal oModelDoc As ModelDoc2, ByVal oArc As SketchSegment, _
                                      ByVal DimX As Double, ByVal DimY As Double, ByVal DimZ As Double, ByVal sketchToModeltransform As MathTransform) As Object
            Dim retVal As Boolean
            Dim pDispDiplomatic As DisplayDimension
            Dim pNote As Annotation
            Dim pTxtFormat As TextFormat
            Dim modelpoint As MathPoint
            Try
                Dim point(2) As Double
                point(0) = DimX
                point(1) = DimY
                point(2) = DimZ
                modelpoint = swMathUtil.CreatePoint(point)
                ' Maps the sketch-space point into model space, because AddRadialDimension2 takes
                ' model coordinates.
                modelpoint = modelpoint.MultiplyTransform(sketchToModeltransform)
                retVal = oArc.Select4(False, swSelData)
                pDispDiplomatic = oModelDoc.AddRadialDimension2(modelpoint.ArrayData(0), modelpoint.ArrayData(1), modelpoint.ArrayData(2))
                Application.DoEvents()
                If Not pDispDiplomatic Is Nothing Then
                    pNote = pDispDiplomatic.GetAnnotation
                    ' The last text format, indexed by its count, is changed to 10-point text and
                    ' written back to the same index.
                    pTxtFormat = pNote.GetTextFormat(pNote.GetTextFormatCount)

                    pTxtFormat.CharHeightInPts = 10 ' Adjust to requirement
                    retVal = pNote.SetTextFormat(pNote.GetTextFormatCount, False, pTxtFormat)
                    CreateRadialDimension = CType(pDispDiplomatic, Object)
                End If
                retVal = oArc.DeSelect
                pDispDiplomatic = Nothing
                pNote = Nothing
                pTxtFormat = Nothing
                modelpoint = Nothing
            Catch ex As Exception
            End Try
        End Function
#End Region

        ''' <summary>
        ''' Dimensions two sketch points. The first selection replaces any existing one and the
        ''' second is appended. IsHorizontal picks AddHorizontalDimension2 over AddDimension2. The
        ''' dimension is added to swApp.ActiveDoc rather than to a passed document, so the part
        ''' being edited must be the active one.
        ''' </summary>
        Public Function CreateDimensionNew(ByVal oObj1 As SketchPoint, ByVal oObj2 As SketchPoint, _
                                         ByVal X As Double, ByVal Y As Double, _
                              ByVal Z As Double, ByVal sketchToModeltransform As MathTransform, Optional ByRef IsHorizontal As Boolean = False) As DisplayDimension
            Try
                Dim retVal As Boolean
                Dim modelpoint As MathPoint
                Dim pDispDiplomatic As DisplayDimension
                Dim pNote As Annotation
                Dim pTxtFormat As TextFormat
                Dim point(2) As Double
                retVal = oObj1.Select4(False, swSelData)
                retVal = oObj2.Select4(True, swSelData)
                point(0) = X
                point(1) = Y
                point(2) = Z
                modelpoint = swMathUtil.CreatePoint(point)
                modelpoint = modelpoint.MultiplyTransform(sketchToModeltransform)
                If Not IsHorizontal Then
                    pDispDiplomatic = swApp.ActiveDoc.AddDimension2(modelpoint.ArrayData(0), modelpoint.ArrayData(1), modelpoint.ArrayData(2))
                Else
                    pDispDiplomatic = swApp.ActiveDoc.AddHorizontalDimension2(modelpoint.ArrayData(0), modelpoint.ArrayData(1), modelpoint.ArrayData(2))
                End If
                Application.DoEvents()
                Application.DoEvents()
                If Not pDispDiplomatic Is Nothing Then
                    pNote = pDispDiplomatic.GetAnnotation
                    pTxtFormat = pNote.GetTextFormat(pNote.GetTextFormatCount)

                    pTxtFormat.CharHeightInPts = 10 ' Adjust to requirement
                    retVal = pNote.SetTextFormat(pNote.GetTextFormatCount, False, pTxtFormat)
                    CreateDimensionNew = pDispDiplomatic
                End If
                ' Both entities are deselected whether or not a dimension was created. Returns the
                ' display dimension, or Nothing on failure.
                oObj1.DeSelect()
                oObj2.DeSelect()
                pDispDiplomatic = Nothing
                pNote = Nothing
                pTxtFormat = Nothing
                modelpoint = Nothing
            Catch ex As Exception
            End Try
        End Function

        ''' <summary>
        ''' Same as the point-to-point version, but dimensions a sketch segment against a sketch
        ''' point. The selection, placement and text formatting steps are identical.
        ''' </summary>
        Public Function CreateDimensionNew(ByVal oObj1 As SketchSegment, ByVal oObj2 As SketchPoint, _
                                          ByVal X As Double, ByVal Y As Double, _
                               ByVal Z As Double, ByVal sketchToModeltransform As MathTransform, Optional ByRef IsHorizontal As Boolean = False) As DisplayDimension
            Try
                Dim retVal As Boolean
                Dim modelpoint As MathPoint
                Dim pDispDiplomatic As DisplayDimension
                Dim pNote As Annotation
                Dim pTxtFormat As TextFormat
                Dim point(2) As Double
                retVal = oObj1.Select4(False, swSelData)
                retVal = oObj2.Select4(True, swSelData)
                point(0) = X
                point(1) = Y
                point(2) = Z
                modelpoint = swMathUtil.CreatePoint(point)
                modelpoint = modelpoint.MultiplyTransform(sketchToModeltransform)
                If Not IsHorizontal Then
                    pDispDiplomatic = swApp.ActiveDoc.AddDimension2(modelpoint.ArrayData(0), modelpoint.ArrayData(1), modelpoint.ArrayData(2))
                Else
                    pDispDiplomatic = swApp.ActiveDoc.AddHorizontalDimension2(modelpoint.ArrayData(0), modelpoint.ArrayData(1), modelpoint.ArrayData(2))
                End If
                Application.DoEvents()
                Application.DoEvents()
                If Not pDispDiplomatic Is Nothing Then
                    pNote = pDispDiplomatic.GetAnnotation
                    pTxtFormat = pNote.GetTextFormat(pNote.GetTextFormatCount)

                    pTxtFormat.CharHeightInPts = 10 ' Adjust to requirement
                    retVal = pNote.SetTextFormat(pNote.GetTextFormatCount, False, pTxtFormat)
                    CreateDimensionNew = pDispDiplomatic
                End If
                oObj1.DeSelect()
                oObj2.DeSelect()
                pDispDiplomatic = Nothing
                pNote = Nothing
                pTxtFormat = Nothing
                modelpoint = Nothing
            Catch ex As Exception
            End Try
        End Function
End Class
