' Builds two kinds of machined feature on an existing cavity through the CAD host's API: a
' revolve-cut undercut and an extruded-cut slot. The public Create and Edit entry points check
' access, give the localized resource manager to a dialog form, and open it. Some forms receive
' this instance so they can call back into DrawUndercutFeature or DrawSlotFeature. Those draw
' methods read the parent cavity, build hidden reference planes and sketches, tie the new geometry
' to the parent with relations, dimensions and equations, cut the feature, tag what they create
' with one shared ID, store attributes and recolor. Every method works on the application,
' document, managers and length unit captured once in New. The relation helpers read the
' oswSketchRelMan field, so it must hold the relation manager of the sketch being edited before a
' relation is added.
Imports SldWorks = SolidWorks.Interop.sldworks
Imports SWConst = SolidWorks.Interop.swconst
Imports System.Math
Imports System.IO
Imports System.Drawing.Color
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports ASMLVR = VESTReadCavityData985.Extensions.classes


''' <summary>
''' Registers the class for COM under this ProgId, so clients outside .NET can create it by name.
''' </summary>
<ProgId("Slots_NET.Slots")>
Public Class Slots
    ''' <summary>
    ''' The application, document, selection manager, feature manager, math utility and view fields
    ''' are set once in New, and every method here uses them, so one instance works on one document.
    ''' </summary>
    Dim oApp As SldWorks.SldWorks
    Dim Model As SldWorks.ModelDoc2
    Dim swSelMgr As SldWorks.SelectionMgr
    ''' <summary>
    ''' Each draw method reassigns this to the relation manager of the sketch it is editing. All
    ''' AddRelationByType overloads add their relations through it, so it must be refreshed every
    ''' time a different sketch becomes active.
    ''' </summary>
    Dim oswSketchRelMan As SldWorks.SketchRelationManager
    ''' <summary>
    ''' This is created once in New. CreatePoint, the dimension helpers, AxisToProject and
    ''' GetPointPerToFace all build their math points and vectors from it.
    ''' </summary>
    Dim swMathUtil As SldWorks.MathUtility
    Dim swSeldata As SldWorks.SelectData
    Dim swfeatmngr As SldWorks.FeatureManager
    Dim oModelview As SldWorks.ModelView
    ''' <summary>
    ''' The unit comes from the layout settings read in New. Parent cavity values such as the sun
    ''' offset and the circle depth are converted from it into the host's internal units before they
    ''' are used in geometry.
    ''' </summary>
    Private LengthUnit As SWConst.swLengthUnit_e
    ''' <summary>
    ''' Each form receives this manager before GetInstance is called, and every message box in this
    ''' class reads its text from it.
    ''' </summary>
    Private oResManager As VestLocalization.ResManager
    ''' <summary>
    ''' New replaces this default with a localized title. The lock check uses it as the title of its
    ''' message.
    ''' </summary>
    Dim CavityLimitMsgTitle As String = "MDTools (Eval) Version"


#Region "Structures and Variables "

    ''' <summary>
    ''' IsOperationAllowed compares this code with a fixed value before it falls back to the lock
    ''' check.
    ''' </summary>
    Public AccessCode As String
    ''' <summary>
    ''' This helper supplies the unit conversions and the ArcCos, CosAngle and SinAngle calls used
    ''' in the undercut geometry.
    ''' </summary>
    Dim oUtility As ASMLVR.Utility
#End Region

#Region "Public Functions For Creation and Editing"
    ''' <summary>
    ''' The access check runs first, so when it fails no form is opened at all.
    ''' </summary>
    Public Sub CreateUndercut()
        If IsOperationAllowed() = False Then
            Exit Sub
        End If

        'Pass the language neutral resource manager to the form to read strings from the assembly resource file
        frmSelectCavity.SetResourceManager(oResManager)

        ' The form receives the access code and this instance, which lets it call back into this
        ' class for the drawing work.
        frmSelectCavity.GetInstance(oApp, Model, AccessCode, Me).ShowForm()
    End Sub

    ''' <summary>
    ''' Unlike the other entry points, this one does not call IsOperationAllowed before it opens the
    ''' form.
    ''' </summary>
    Public Sub CreateUndercutShowDialog(Optional ByRef Ofeature As SldWorks.Feature = Nothing)
        Dim swUC As frmCreateUnderCut
        frmCreateUnderCut.SetResourceManager(oResManager)
        ' The caller's feature reaches the form only while the shared IsUndercutBuild flag is set.
        ' Otherwise the form opens with Nothing, even when a feature was passed in.
        If Variables_functions.IsUndercutBuild = True Then
            swUC = frmCreateUnderCut.GetInstance(oApp, Model, LengthUnit, Me, Ofeature)
        Else
            swUC = frmCreateUnderCut.GetInstance(oApp, Model, LengthUnit, Me, Nothing)
        End If


        swUC.ShowForm()
        swUC = Nothing


    End Sub
    ''' <summary>
    ''' This is gated by the access check. The form receives Nothing where the create forms receive
    ''' this instance, and the feature to edit goes to ShowForm instead.
    ''' </summary>
    Public Sub EditUnderCut(Optional ByRef ofeature As SldWorks.Feature = Nothing)
        Dim swEUC As frmEditUnderCut

        If IsOperationAllowed() = False Then
            Exit Sub
        End If

        frmEditUnderCut.SetResourceManager(oResManager)

        ' SetResourceManager is called on the form type before GetInstance, which lets the form
        ' read its strings.
        swEUC = frmEditUnderCut.GetInstance(oApp, Model, LengthUnit, Nothing)
        swEUC.ShowForm(ofeature)
        swEUC = Nothing
    End Sub
    ''' <summary>
    ''' The slot form receives this instance, so its callback ends in DrawSlotFeature.
    ''' </summary>
    Public Sub CreateSlot()
        Dim swcs As frmCreateSlot

        If IsOperationAllowed() = False Then
            Exit Sub
        End If

        frmCreateSlot.SetResourceManager(oResManager)

        swcs = frmCreateSlot.GetInstance(oApp, Model, LengthUnit, Me)
        swcs.ShowForm()
        swcs = Nothing
    End Sub

    ''' <summary>
    ''' The slot edit form opens with no feature chosen (Nothing).
    ''' </summary>
    Public Sub EditSlot()

        If IsOperationAllowed() = False Then
            Exit Sub
        End If

        frmEditSlot.SetResourceManager(oResManager)

        frmEditSlot.GetInstance(oApp, Model, LengthUnit).ShowForm(Nothing)
    End Sub

    ''' <summary>
    ''' Returns True straight away when AccessCode matches the fixed code. In every other case it
    ''' returns whatever the lock checker reports for create access.
    ''' </summary>
    Private Function IsOperationAllowed() As Boolean
        Dim lkchk As RalvoDor.CLockCheck
        Dim lktype As RalvoDor.CLockCheck.AccessType
        IsOperationAllowed = False
        ' Both sides pass through UCaseN before the comparison, so letter case makes no difference
        ' to the match.
        If CommonFunctions.UCaseN(AccessCode) = CommonFunctions.UCaseN("1000") Then
            IsOperationAllowed = True
            Exit Function
        End If

        ' A new lock checker is built on each call. No state is carried between checks.
        lkchk = New RalvoDor.CLockCheck

        lktype = RalvoDor.CLockCheck.AccessType.AccType_CREATE
        If lkchk.CheckAccess(lktype, CavityLimitMsgTitle, oApp) = True Then
            IsOperationAllowed = True
        Else
            IsOperationAllowed = False
        End If

    End Function
#End Region

#Region "Public Function To Flip Plane Normal"
    'This function select plane and calls command flip normal
    Function FlipPlaneNormal(ByVal swApp As SldWorks.SldWorks, ByVal RefPlane As SldWorks.Feature) As Boolean
        ' Passing False to Select2 replaces any earlier selection. The numbered host command that
        ' follows therefore acts on this plane alone, and its Boolean result is returned as the
        ' function's result.
        RefPlane.Select2(False, 0)
        FlipPlaneNormal = swApp.RunCommand(3113, "")
    End Function
#End Region


#Region "Drawing Undercut Feature"
    'DrawUndercutFeature function Creates Undercut Feature
    Public Function DrawUndercutFeature(ByVal ParentCavity As Object, _
                                        ByVal strComponentID As String, _
                                        ByVal CenterOffset As Double, _
                                        ByVal UnderCutHeight As Double, _
                                        ByVal UnderCutDepth As Double, _
                                        ByVal UnderCutRadius As Double, _
                                        ByVal UnderCutAlphaAngle As Double, _
                                        Optional ByRef NetName As String = "", _
                                        Optional ByRef CavityID As String = "", _
                                        Optional ByRef MachiningID As String = "", _
                                        Optional ByVal IsDataFromXML As Boolean = False, _
                                        Optional ByRef oRevfeature As SldWorks.Feature = Nothing, _
                                        Optional ByVal IsBuiltInCavity As Boolean = False, Optional DisableUpdateGraphics As Boolean = False) As Boolean
        ' The undercut is built in four stages. First, a sketch on the cavity's plane holds a
        ' construction line from the parent center, set by CenterOffset and an angle. Second, a
        ' plane at the parent's offset gets a placement sketch with a radius line parallel to that
        ' first line. Third, a plane is made at 90 degrees through the line, and the closed
        ' profile is drawn on it. Fourth, a full revolve cut is made. Each sketch and plane is
        ' tagged with cntStrId. The method returns True only on the complete path.
        Dim cntStrId As String
        Dim E6 As String
        Dim M3 As String
        Dim strParentCavityID As String
        Dim swPlFace As SldWorks.Face2
        Dim swPlanMathPt As SldWorks.MathPoint
        Dim PlanePerpendicular As SldWorks.MathPoint
        Dim swEntity As SldWorks.Entity
        Dim objdimOld As SldWorks.Dimension
        Dim ptOnUCSk As SldWorks.SketchPoint
        Dim ptOnRefPlaneSk As SldWorks.SketchPoint
        Dim UCPlaneNormal As SldWorks.MathVector
        Dim ptCenterOnSketch As SldWorks.MathPoint
        Dim PlaneOffsetFeature As SldWorks.Feature
        Dim ptProjectedOnPlane As SldWorks.MathPoint
        Dim Pl2PointDist As SldWorks.MathPoint
        Dim swProfileLine As SldWorks.SketchSegment
        Dim RevLine As SldWorks.SketchSegment
        Dim NewPt1 As SldWorks.MathPoint
        Dim NewPt2 As SldWorks.MathPoint
        Dim pt1Updated, pt2Updated As SldWorks.SketchPoint
        Dim ucLineDirVect As SldWorks.MathVector
        Dim swUCSketch As SldWorks.Sketch
        Dim oTranform As SldWorks.MathTransform
        Dim hDiamDim As SldWorks.DisplayDimension
        Dim TrfransformP As SldWorks.MathTransform
        Dim WorkPlaneFeature As SldWorks.Feature
        Dim sketchFeature53 As SldWorks.Feature
        Dim SingleDegree As Double
        Dim Oldrevdimstr As String
        Dim UcLineDirection(2) As Double
        Dim SketchSegCollection As Object
        'angle of rotation
        Dim xRotation As Double
        Dim sngSunCaviyOffset As Double
        Dim attIndex As String
        Dim objParentCavityData As ASMLVR.CavityData
        Dim IsDeadAreaCase As Boolean
        Dim indexSide As Short
        Dim CavitySelectionSk As SldWorks.Sketch
        Dim swRefPlane As SldWorks.RefPlane
        Dim swcylindaxis As Object
        Dim ptCavityCenterSk As SldWorks.SketchPoint
        Dim swCavityAxisVect As SldWorks.MathVector
        Dim swCavityFace As SldWorks.Face2
        Dim ParentSelectionSk As SldWorks.Sketch
        Dim ptParentCenterSk As SldWorks.SketchPoint
        Dim UCLine As SldWorks.SketchSegment
        Dim DimentionDangle As SldWorks.Dimension
        Dim attname1 As String
        Dim swAlphaDimName As String
        Dim swEquMgr As SldWorks.EquationMgr
        Dim ucEQA As String
        Dim stralpha1 As String
        Dim SwModelPt As SldWorks.MathPoint
        Dim CavOffStp As SldWorks.SketchPoint
        Dim ptPerToPl As SldWorks.MathPoint
        Dim flipSKPt As SldWorks.SketchPoint
        Dim swUnderCutHeight As SldWorks.SketchSegment
        Dim UndercutLoweSidePart As SldWorks.SketchSegment
        Dim segCurrent As SldWorks.SketchSegment
        Dim ptSegStart, ptSegEnd As SldWorks.SketchPoint
        Dim seg31 As SldWorks.SketchSegment
        Dim UnderCutBottom As SldWorks.SketchSegment
        Dim ptBottomStart, ptBottomEnd As SldWorks.SketchPoint
        Dim UndercutTopLine As SldWorks.SketchLine
        Dim iInputDimValOnCreate As Integer
        Dim NewToUhdimval As Double
        Dim swNewToUhDimName, swUndercutParallelZ, swTopUndercutDimName As String
        Dim attdef9 As SldWorks.AttributeDef
        Dim attinst9 As SldWorks.Attribute
        Dim UnderCutLine1 As String
        Dim first As String
        Dim second As Short
        Dim objUnderCutData As UnderCutdata
        Dim objNetColor As VESTNetColor985.CNetColor
        Dim clrcolor As Integer
        Dim CavityOffSketch As SldWorks.Sketch
        Dim ptUCToTP As SldWorks.MathVector

        ' Any runtime error jumps to ErrHandler, which shows the error text and restores graphics
        ' unless the caller has disabled that.
        On Error GoTo ErrHandler

        ' A caller-supplied CavityID is reused, for example when a cavity is rebuilt from stored
        ' data. Otherwise a new GUID is made. The same ID tags every sketch, plane and attribute
        ' created below.
        If Trim(CavityID) <> "" Then
            cntStrId = Trim(CavityID)
        Else
            cntStrId = SetAttribute.GetGUID()
        End If

        ' A depth that rounds to zero at six decimals is replaced by a tiny positive length, so
        ' the depth line drawn later still has length. For example, 0.0000004 rounds to 0 and
        ' becomes 0.000000255.
        If Round(UnderCutDepth, 6) = 0.0 Then
            UnderCutDepth = 0.000000255
        End If

        'get information from the parent cavity whose surface has been selected
        objParentCavityData = New ASMLVR.CavityData(oApp, ParentCavity, Model, LengthUnit)
        ' If the parent cannot be read, the method returns False before any graphics setting has
        ' been changed, so there is nothing to restore.
        If objParentCavityData.PrepareCavityForRead Then
            E6 = objParentCavityData.AngleBeta
            M3 = objParentCavityData.AngleAlpha
            strParentCavityID = objParentCavityData.CavityID
        Else
            DrawUndercutFeature = False
            objParentCavityData = Nothing
            Exit Function
        End If

        IsDeadAreaCase = False
        'To Get the port side or Non parent cavity index to color the undercut
        indexSide = CommonFunctions.GetParentCavityPortIndexForUCV1(objParentCavityData, UnderCutDepth, UnderCutHeight, True, LengthUnit)
        If indexSide <> -1 Then
            If NetName Is Nothing Then
                NetName = String.Empty
            End If
            ' A net name passed in by the caller is kept. Only a blank or Nothing name is filled
            ' from the port at indexSide.
            If NetName.Trim = String.Empty Then
                NetName = objParentCavityData.GetPortNetName(indexSide)
            End If
        Else
            IsDeadAreaCase = True
            NetName = ""
        End If

        ' When the caller passes True, it manages redraw itself. Every restore call in this method
        ' is skipped under the same flag, so the two settings stay paired.
        If DisableUpdateGraphics = False Then
            'Set operations to ignore graphics to get fast results
            oModelview.SuppressWaitCursorDuringRedraw = False
            Model.SetAddToDB(True)
            Model.SetDisplayWhenAdded(False)

            swfeatmngr.EnableFeatureTree = False
            swfeatmngr.EnableFeatureTreeWindow = False
            oModelview.EnableGraphicsUpdate = False
        End If

        ' This face supplies the plane normal below and serves as the sketch support when no
        ' axis-based reference plane can be made.
        objParentCavityData.GetCavityFace(swPlFace)

        objParentCavityData.CavityCenterModelCord(swPlanMathPt)

        ' For a sun cavity, the parent's offset distance is converted to internal units and used
        ' later as the offset plane's distance. For any other cavity it stays 0, so that plane
        ' coincides with its support.
        sngSunCaviyOffset = 0.0
        If objParentCavityData.IsSunCavity Then
            sngSunCaviyOffset = oUtility.ChangeValueInInternalUnit(objParentCavityData.OffsetDistance, LengthUnit)
        End If

        ' The face normal is the fallback projection direction for the flip test in the third
        ' sketch, used when the parent has no readable axis.
        UCPlaneNormal = swMathUtil.CreateVector(swPlFace.Normal)
        Model.ClearSelection2(True)

        'Condition check to select Cavity Axis
        If GetCavityAxis(ParentCavity, swcylindaxis) = True Then

            ' The parent center point is found in one of three ways. A cavity that is not a
            ' footprint uses the first point of its selection sketch. A footprint whose ID differs
            ' from the cavity ID (a non-parent) uses the dedicated lookup. A footprint parent uses
            ' its selection sketch again. The lookup's Boolean result is ignored, so
            ' ptCavityCenterSk can stay Nothing.
            If objParentCavityData.IsFootPrint = False Then

                objParentCavityData.GetCavitySelectionSketch(CavitySelectionSk)
                ptCavityCenterSk = CavitySelectionSk.GetSketchPoints2(0)
                objParentCavityData.CavityAxis(swCavityAxisVect)

            ElseIf objParentCavityData.FootPrintID <> objParentCavityData.CavityID Then
                'For Non-Parent Advance Hole or Revolve
                If objParentCavityData.GetFPNonParentCavityCenterSketchPoint(ptCavityCenterSk) Then

                End If
            Else
                objParentCavityData.GetCavitySelectionSketch(CavitySelectionSk)
                ptCavityCenterSk = CavitySelectionSk.GetSketchPoints2(0)
            End If
        End If

        'To Query and select faces for advanced hole
        swCavityFace = Nothing
        objParentCavityData.GetCavityFace(swCavityFace)
        ' A hidden reference plane through the axis and the center point is built only when both
        ' were found. Otherwise the cavity face itself becomes the sketch support. Either way,
        ' swEntity keeps the support so it can be selected again for the offset plane.
        If swcylindaxis IsNot Nothing And ptCavityCenterSk IsNot Nothing Then
            ' For an advance hole, the cavity face is used with the center point instead of an
            ' axis, so a different set of plane constraints is passed.
            If objParentCavityData.IsAdvanceHoleCavity = True Then
                If swCavityFace IsNot Nothing Then
                    CType(swCavityFace, SldWorks.Entity).Select2(True, 0)
                    ptCavityCenterSk.Select2(True, 1)
                    swRefPlane = Model.FeatureManager.InsertRefPlane(1, 0, 4, 0, 0, 0)
                End If
            Else
                swcylindaxis.Select2(False, 0)
                ptCavityCenterSk.Select2(True, 1)
                swRefPlane = Model.FeatureManager.InsertRefPlane(2, 0, 4, 0, 0, 0)
            End If
            ' The plane is hidden in the feature tree, which keeps the helper plane out of the
            ' user's view of the part.
            CObj(swRefPlane).SetUIState(SWConst.swUIStates_e.swIsHiddenInFeatureMgr, True)
            Model.ClearSelection2(True)
            CObj(swRefPlane).Select2(False, 0)
            ' The plane is reselected through its Entity interface with swSeldata, so
            ' CreateSketchAndModifyOrigin opens its sketch on it.
            swEntity = swRefPlane
            swEntity.Select4(False, swSeldata)
        Else
            swEntity = swPlFace
            swEntity.Select4(False, swSeldata)
        End If

        ' The helper opens a sketch on the selected support, puts a point at its origin and moves
        ' the sketch so that point lands on the parent's center. In the shown helper it reaches
        ' True whenever it finishes without an error.
        If CreateSketchAndModifyOrigin(Model, swPlanMathPt, swUCSketch, ptOnUCSk) = False Then
            DrawUndercutFeature = False
            objParentCavityData = Nothing
            Exit Function
        End If

        ' The sketch is selected and opened again, and the active sketch is fetched again, because
        ' the earlier reference was taken before the helper translated it.
        CObj(swUCSketch).Select2(False, 0)
        Model.EditSketch()
        swUCSketch = Model.GetActiveSketch2()

        'get menu reference to the model coordinate system
        oTranform = swUCSketch.ModelToSketchTransform
        ' The parent center is mapped into this sketch's coordinates, which gives the start point
        ' for the construction lines.
        ptCenterOnSketch = swPlanMathPt.MultiplyTransform(oTranform)

        'set relation managers
        oswSketchRelMan = swUCSketch.RelationManager

        ' The same three-way lookup is repeated. This time the parent center point is needed as an
        ' entity that can take a coincident relation from this sketch.
        If objParentCavityData.IsFootPrint = False Then
            objParentCavityData.GetCavitySelectionSketch(ParentSelectionSk)
            ptParentCenterSk = ParentSelectionSk.GetSketchPoints2(0)
        ElseIf objParentCavityData.FootPrintID <> objParentCavityData.CavityID Then
            If objParentCavityData.GetFPNonParentCavityCenterSketchPoint(ptParentCenterSk) Then

            End If
        Else
            objParentCavityData.GetCavitySelectionSketch(ParentSelectionSk)
            ptParentCenterSk = ParentSelectionSk.GetSketchPoints2(0)
        End If

        ' Making the moved origin point coincident with the parent's center keeps this sketch
        ' attached to the cavity when the cavity moves.
        AddRelationByType(SWConst.swConstraintType_e.swConstraintType_COINCIDENT, ptOnUCSk, ptParentCenterSk)
        ParentSelectionSk = Nothing
        swPlanMathPt = Nothing

        ' Ten degrees is about 0.1745 radians. It only gives the line a starting direction; the
        ' angle dimension added below, and its equation, decide the final direction.
        xRotation = 10 * 3.14159265358979 / 180
        'Draws a construction line for replacing origin
        If Round(CenterOffset, 6) <> 0.0 Then
            ' With a non-zero offset, the line is exactly CenterOffset long. For example, 0.005 at
            ' 10 degrees ends about (+0.004924, +0.000868) from the center. With a zero offset, a
            ' 0.00001 stub is drawn instead, and attname1 is left empty so no offset dimension
            ' name is stored.
            UCLine = Model.CreateLine2(ptCenterOnSketch.ArrayData(0), ptCenterOnSketch.ArrayData(1), ptCenterOnSketch.ArrayData(2), ptCenterOnSketch.ArrayData(0) + (CenterOffset * Cos(xRotation)), ptCenterOnSketch.ArrayData(1) + (CenterOffset * Sin(xRotation)), ptCenterOnSketch.ArrayData(2))
        Else
            UCLine = Model.CreateLine2(ptCenterOnSketch.ArrayData(0), ptCenterOnSketch.ArrayData(1), ptCenterOnSketch.ArrayData(2), ptCenterOnSketch.ArrayData(0) + (0.00001 * Cos(xRotation)), ptCenterOnSketch.ArrayData(1) + (0.00001 * Sin(xRotation)), ptCenterOnSketch.ArrayData(2))
        End If


        ' The line becomes construction geometry, so it guides the later sketches without being
        ' part of a cut profile.
        UCLine.ConstructionGeometry = True
        pt1Updated = CObj(UCLine).GetStartPoint2()
        pt2Updated = CObj(UCLine).GetEndPoint2()

        ' The start of the line is tied to the origin point. Its length is then dimensioned, with
        ' the text placed at the midpoint and converted back to model coordinates through the
        ' inverse transform.
        AddRelationByType(SWConst.swConstraintType_e.swConstraintType_COINCIDENT, pt1Updated, ptOnUCSk)
        Dim actPointUpdatedX1, actPointUpdatedY1, actPointUpdatedZ1 As Double
        actPointUpdatedX1 = (pt1Updated.X + pt2Updated.X) / 2
        actPointUpdatedY1 = (pt1Updated.Y + pt2Updated.Y) / 2
        actPointUpdatedZ1 = 0.0#
        hDiamDim = CreateDimensionNew(pt1Updated, pt2Updated, actPointUpdatedX1, actPointUpdatedY1, actPointUpdatedZ1, CType(oTranform.Inverse, SldWorks.MathTransform), False)
        DimentionDangle = hDiamDim.GetDimension
        If Round(CenterOffset, 6) <> 0.0 Then
            attname1 = DimentionDangle.Name
        Else
            attname1 = ""
        End If

        'construction line for revolve cut
        RevLine = Model.CreateLine2(pt1Updated.X, pt1Updated.Y, 0.0#, pt1Updated.X + 0.0021000000000000003, pt1Updated.Y, 0.0#)
        ' RevLine is a short horizontal construction line starting at the parent center. Its fixed
        ' direction is the reference from which the angle of UCLine is measured.
        RevLine.ConstructionGeometry = True
        pt1Updated = CObj(RevLine).GetStartPoint2()
        pt2Updated = CObj(RevLine).GetEndPoint2()
        Dim actPointUpdatedX, actPointUpdatedY, actPointUpdatedZ As Double
        actPointUpdatedX = (pt1Updated.X + pt2Updated.X) / 2
        actPointUpdatedY = (pt1Updated.Y + pt2Updated.Y) / 2
        actPointUpdatedZ = 0.0#
        hDiamDim = CreateDimensionNew(pt1Updated, pt2Updated, actPointUpdatedX, actPointUpdatedY, actPointUpdatedZ, CType(oTranform.Inverse, SldWorks.MathTransform), False)

        'coincide to point to get axis
        AddRelationByType(SWConst.swConstraintType_e.swConstraintType_COINCIDENT, pt1Updated, ptParentCenterSk)
        ' The horizontal relation goes through the single-segment overload, which selects the line
        ' and adds the constraint to the current selection.
        AddRelationByType(SWConst.swConstraintType_e.swConstraintType_HORIZONTAL, RevLine)

        ' The far ends of UCLine and RevLine fix where the angle dimension's text is placed.
        pt1Updated = CObj(UCLine).GetEndPoint2()
        pt2Updated = CObj(RevLine).GetEndPoint2()

        Dim actPointUpdatedX2, actPointUpdatedY2, actPointUpdatedZ2 As Double
        actPointUpdatedX2 = (pt1Updated.X + pt2Updated.X) / 2
        actPointUpdatedY2 = (pt1Updated.Y + pt2Updated.Y) / 2
        actPointUpdatedZ2 = 0.0#

        ' Dimensioning two lines gives an angle between RevLine and UCLine. Its name is kept in
        ' swAlphaDimName so the attribute can find it later.
        hDiamDim = CreateDimensionNew(RevLine, UCLine, actPointUpdatedX2, actPointUpdatedY2, actPointUpdatedZ2, CType(oTranform.Inverse, SldWorks.MathTransform), False)
        swAlphaDimName = CType(hDiamDim.GetDimension, SldWorks.Dimension).Name

        swEquMgr = Model.GetEquationMgr
        ' The new dimension is selected before the equation is added. The equation has the form
        ' "<this dimension> = <alpha parameter>@<parent offset sketch> + 0", so the undercut's
        ' angle follows the parent's alpha.
        Model.Extension.SelectByID2(hDiamDim.GetNameForSelection, "DIMENSION", 0, 0, 0, False, 0, Nothing, 0)
        stralpha1 = objParentCavityData.GetAngleAlphaParamName()
        ' When the parent has no alpha parameter name, or no offset sketch, no equation is added,
        ' and the angle keeps the value the sketch produced.
        If stralpha1 <> String.Empty Then

            objParentCavityData.GetCavityOffsetSketch(CavityOffSketch)

            If CavityOffSketch IsNot Nothing Then
                ucEQA = """" & hDiamDim.GetNameForSelection & """ = """ & stralpha1 & "@" & CObj(CavityOffSketch).Name & """ + """ & CStr(0) & """"
                swEquMgr.Add2(-1, ucEQA, True)
            End If
            CavityOffSketch = Nothing

        End If
        swEquMgr = Nothing

        ' The point that carries the undercut axis is the far end of UCLine when there is an
        ' offset, and the start of the line otherwise. Its model position becomes the origin of
        ' the placement sketch.
        If Round(CenterOffset, 6) <> 0.0 Then
            CavOffStp = CObj(UCLine).GetEndPoint2()
        Else
            CavOffStp = CObj(UCLine).GetStartPoint2()
        End If

        ' The point is built from sketch coordinates and then taken to model space through the
        ' inverse transform, because the next sketch lies on a different plane.
        SwModelPt = CreatePoint(CavOffStp.X, CavOffStp.Y, CavOffStp.Z)
        SwModelPt = SwModelPt.MultiplyTransform(oTranform.Inverse)

        'insert the sketch
        Model.InsertSketch2(True)

        ' InsertSketch2(True) closes the sketch, so the last feature added is this sketch feature.
        sketchFeature53 = Model.Extension.GetLastFeatureAdded()


        ' The tag name has the form "Cavity-ID-<component>-UNDERCUT". The deeper stages run only
        ' when tagging succeeds.
        If SetAttribute.AddRefIDToFeature(oApp, sketchFeature53, "Cavity-ID-" & strComponentID & "-UNDERCUT", cntStrId) = True Then

            sketchFeature53.Select2(False, 0)
            ' The finished sketch is blanked so it does not show in the part.
            Model.BlankSketch() 'FINISHED SKETCH
            ptParentCenterSk = Nothing

            Model.ClearSelection2(True)

            ' The original support, the reference plane or the face, is selected again so the
            ' offset plane is built from it.
            swEntity.Select4(False, swSeldata)

            swEntity = Nothing
            swPlFace = Nothing

            'Create offset plane
            Model.CreatePlaneAtOffset3(0.0#, False, False)
            ' The offset plane is created at distance zero. Its D1 dimension is then set to the
            ' sun offset, which is 0 for any other cavity. The dimension's name is stored in the
            ' attribute as Oldrevdimstr.
            PlaneOffsetFeature = Model.Extension.GetLastFeatureAdded

            objdimOld = PlaneOffsetFeature.Parameter("D1")
            Oldrevdimstr = objdimOld.Name

            ' For a sun cavity, D1 is also bound by an equation to the parent's offset-distance
            ' parameter, so the plane follows later changes to that parameter.
            objdimOld.SetSystemValue3(sngSunCaviyOffset, 1, "")


            If objParentCavityData.IsSunCavity Then
                swEquMgr = Model.GetEquationMgr

                Model.Extension.SelectByID2(objdimOld.GetNameForSelection, "DIMENSION", 0, 0, 0, False, 0, Nothing, 0)

                stralpha1 = objParentCavityData.GetOffsetDistanceParamName()

                If stralpha1 <> String.Empty Then
                    ucEQA = """" & objdimOld.GetNameForSelection & """ = """ & stralpha1 & """"
                    swEquMgr.Add2(-1, ucEQA, True)
                End If
                swEquMgr = Nothing
            End If
            objdimOld = Nothing


            ' The plane tag uses the form "OFFSETPLANEID-<component>-UNDERCUT" with the same
            ' cntStrId.
            If SetAttribute.AddRefIDToFeature(oApp, PlaneOffsetFeature, "OFFSETPLANEID-" & strComponentID & "-UNDERCUT", cntStrId) = True Then


                ' The plane is hidden and blanked. It is then selected again, which is what the
                ' placement sketch needs.
                PlaneOffsetFeature.SetUIState(1, True)
                PlaneOffsetFeature.Select2(False, 0)
                Model.BlankRefGeom()
                Model.ClearSelection2(True)
                If PlaneOffsetFeature.Select2(False, 0) Then

                    ' The placement sketch is opened on the offset plane with its origin moved to
                    ' SwModelPt, the axis point from the first sketch.
                    If CreateSketchAndModifyOrigin(Model, SwModelPt, swUCSketch, ptOnRefPlaneSk) = False Then
                        DrawUndercutFeature = False
                        objParentCavityData = Nothing
                        Exit Function
                    End If

                    CObj(swUCSketch).Select2(False, 0)
                    Model.EditSketch()
                    swUCSketch = Model.GetActiveSketch2()

                    ' TrfransformP (sketch to model) is kept, because several dimensions below
                    ' need their text positions in model coordinates.
                    oTranform = swUCSketch.ModelToSketchTransform
                    TrfransformP = oTranform.Inverse

                    'set relation managers
                    oswSketchRelMan = swUCSketch.RelationManager
                    'add relation at cavity center
                    AddRelationByType(SWConst.swConstraintType_e.swConstraintType_COINCIDENT, ptOnRefPlaneSk, CavOffStp)

                    ' ptPerToPl is the model position of the placement origin. The third sketch
                    ' later centers on it.
                    ptPerToPl = CreatePoint(ptOnRefPlaneSk.X, ptOnRefPlaneSk.Y, ptOnRefPlaneSk.Z)

                    ptPerToPl = ptPerToPl.MultiplyTransform(TrfransformP)
                    Pl2PointDist = ptPerToPl

                    ' The flip-test point lies one unit from ptPerToPl. It is taken along the
                    ' reversed, normalized cavity axis when the parent reports an axis, and along
                    ' the face normal otherwise.
                    If objParentCavityData IsNot Nothing Then
                        If objParentCavityData.CavityAxis(ptUCToTP) = True Then
                            Dim ptUCToTPSP(2) As Double
                            ptUCToTPSP(0) = ptUCToTP.ArrayData(0) * -1
                            ptUCToTPSP(1) = ptUCToTP.ArrayData(1) * -1
                            ptUCToTPSP(2) = ptUCToTP.ArrayData(2) * -1

                            Dim ptUCToTPForSp As SldWorks.MathVector
                            ptUCToTPForSp = swMathUtil.CreateVector(ptUCToTPSP)
                            ptUCToTPForSp = ptUCToTPForSp.Normalise()

                            ptProjectedOnPlane = GetPointPerToFace(Pl2PointDist, ptUCToTPForSp, 1.0)
                        Else
                            ptProjectedOnPlane = GetPointPerToFace(Pl2PointDist, UCPlaneNormal, 1.0)
                        End If

                    Else
                        ptProjectedOnPlane = GetPointPerToFace(Pl2PointDist, UCPlaneNormal, 1.0)
                    End If

                    ' The profile line runs UnderCutRadius along sketch X from the origin point.
                    ' The parallel relation to UCLine that follows makes it turn with the angle
                    ' set by the alpha equation.
                    swProfileLine = Model.CreateLine2(ptOnRefPlaneSk.X, ptOnRefPlaneSk.Y, 0.0#, ptOnRefPlaneSk.X + (UnderCutRadius), ptOnRefPlaneSk.Y, 0.0#)
                    pt1Updated = CObj(swProfileLine).GetStartPoint2()
                    pt2Updated = CObj(swProfileLine).GetEndPoint2()

                    Dim actPoint25updatedX1, actPoint25updatedY1, actPoint25updatedZ1 As Double
                    actPoint25updatedX1 = (pt1Updated.X + pt2Updated.X) / 2
                    actPoint25updatedY1 = (pt1Updated.Y + pt2Updated.Y) / 2
                    actPoint25updatedZ1 = 0.0#


                    hDiamDim = CreateDimensionNew(pt1Updated, pt2Updated, actPoint25updatedX1, actPoint25updatedY1, actPoint25updatedZ1, TrfransformP, False)

                    AddRelationByType(SWConst.swConstraintType_e.swConstraintType_COINCIDENT, pt1Updated, ptOnRefPlaneSk)
                    AddRelationByType(SWConst.swConstraintType_e.swConstraintType_PARALLEL, swProfileLine, UCLine)

                    ' Both ends of the profile line are saved in model coordinates. After being
                    ' mapped into the third sketch, they give the direction that sketch must be
                    ' rotated to.
                    NewPt1 = CreatePoint(CObj(swProfileLine).GetStartPoint2().X, CObj(swProfileLine).GetStartPoint2().Y, CObj(swProfileLine).GetStartPoint2().Z)
                    NewPt1 = NewPt1.MultiplyTransform(TrfransformP)
                    NewPt2 = CreatePoint(CObj(swProfileLine).GetEndPoint2().X, CObj(swProfileLine).GetEndPoint2().Y, CObj(swProfileLine).GetEndPoint2().Z)
                    NewPt2 = NewPt2.MultiplyTransform(TrfransformP)

                    'save sketch
                    Model.InsertSketch2(True)
                    sketchFeature53 = Model.Extension.GetLastFeatureAdded()


                    ' The placement sketch is tagged "PLANEPLACEMENTSKETCH-<component>-UNDERCUT".
                    ' Only when tagging succeeds does the work plane get built.
                    If SetAttribute.AddRefIDToFeature(oApp, sketchFeature53, "PLANEPLACEMENTSKETCH-" & strComponentID & "-UNDERCUT", cntStrId) = True Then

                        sketchFeature53.Select2(False, 0)
                        Model.BlankSketch() 'FINISHED SKETCH
                        SwModelPt = Nothing
                        CavOffStp = Nothing

                        'select to constrain point and line
                        UCLine.Select4(False, swSeldata)

                        ' UCLine is selected first. Adding the offset plane to the selection lets
                        ' the next call build a plane through the line at pi/2 radians (90
                        ' degrees) to that plane.
                        Model.Extension.SelectByID2(PlaneOffsetFeature.Name, "PLANE", 0, 0, 0, True, 0, Nothing, 0)
                        Model.CreatePlaneAtAngle3(3.14159265358979 / 2, False, False)

                        ' The new plane is tagged, hidden and blanked like the offset plane. The
                        ' profile sketch will be placed on it.
                        WorkPlaneFeature = Model.Extension.GetLastFeatureAdded()


                        If SetAttribute.AddRefIDToFeature(oApp, WorkPlaneFeature, "WORKPLANEID-" & strComponentID & "-UNDERCUT", cntStrId) = True Then
                            WorkPlaneFeature.SetUIState(1, True)
                            WorkPlaneFeature.Select2(False, 0)
                            Model.BlankRefGeom()
                            If WorkPlaneFeature.Select2(False, 0) Then

                                ' A sketch is opened on the work plane. It will hold only a point
                                ' at first, and is then translated and rotated so its X axis lies
                                ' along the profile line.
                                Model.InsertSketch2(True)

                                'Performs editing to sketch
                                swUCSketch = Model.GetActiveSketch2()

                                ' The projected placement center and both profile-line ends are
                                ' mapped into this sketch's coordinates.
                                oTranform = swUCSketch.ModelToSketchTransform
                                ptCenterOnSketch = ptPerToPl.MultiplyTransform(oTranform)
                                NewPt1 = NewPt1.MultiplyTransform(oTranform)
                                NewPt2 = NewPt2.MultiplyTransform(oTranform)

                                ' The normalized direction from NewPt1 to NewPt2 is the profile
                                ' direction. SingleDegree becomes its angle from sketch X.
                                UcLineDirection(0) = NewPt2.ArrayData(0) - NewPt1.ArrayData(0)
                                UcLineDirection(1) = NewPt2.ArrayData(1) - NewPt1.ArrayData(1)
                                UcLineDirection(2) = NewPt2.ArrayData(2) - NewPt1.ArrayData(2)

                                ucLineDirVect = swMathUtil.CreateVector(UcLineDirection)
                                ucLineDirVect = ucLineDirVect.Normalise

                                ' If CosAngle and SinAngle act as cosine and sine, here is how the
                                ' two checks settle the quadrant. For direction (0.5, -0.866),
                                ' ArcCos gives pi/3 and the cosine already matches. The sine,
                                ' 0.866, does not match, so the angle becomes 2*pi - pi/3 =
                                ' 5*pi/3.
                                SingleDegree = oUtility.ArcCos(ucLineDirVect.ArrayData(0))

                                If Not Variables_functions.IsTendsToZero(oUtility.CosAngle(SingleDegree) - ucLineDirVect.ArrayData(0)) Then
                                    SingleDegree = 3.14159265358979 - SingleDegree
                                End If

                                'rotate if z direction of plane is not tally with axis z direction
                                If Not Variables_functions.IsTendsToZero(oUtility.SinAngle(SingleDegree) - ucLineDirVect.ArrayData(1)) Then
                                    SingleDegree = (2 * 3.14159265358979) - (SingleDegree)
                                End If

                                ' Create point
                                flipSKPt = Model.CreatePoint2(0, 0, 0)

                                ' (0,1,0) is where the flip-test point is expected to land in
                                ' sketch coordinates once the sketch has been placed.
                                PlanePerpendicular = CreatePoint(0, 1, 0)
                                Model.InsertSketch2(True)
                                sketchFeature53 = Model.Extension.GetLastFeatureAdded()

                                sketchFeature53.Select2(False, 0)
                                ' The sketch is moved so its origin sits on the projected
                                ' placement center. It is then rotated by SingleDegree. When that
                                ' angle is exactly 0, the sketch is flipped with option 1 only if
                                ' the direction's X component is not 1.
                                Model.SketchModifyTranslate(0.0#, 0.0#, ptCenterOnSketch.ArrayData(0), ptCenterOnSketch.ArrayData(1))

                                If SingleDegree = 0 Then
                                    If Not Variables_functions.IsTendsToZero(ucLineDirVect.ArrayData(0) - 1) Then
                                        Model.SketchModifyFlip(1)
                                    End If
                                Else
                                    Model.SketchModifyRotate(0.0#, 0.0#, SingleDegree)
                                End If

                                ' The transform is read again after the move, because the
                                ' translate and rotate change it.
                                swUCSketch = sketchFeature53.GetSpecificFeature2()
                                oTranform = swUCSketch.ModelToSketchTransform
                                ptProjectedOnPlane = ptProjectedOnPlane.MultiplyTransform(oTranform)

                                ' Points count as equal within 0.0001 per coordinate. If the
                                ' projected point is not at sketch (0,1,0), the sketch is flipped
                                ' with option 2.
                                If IsPointsEqual(ptProjectedOnPlane, PlanePerpendicular) = False Then
                                    Model.SketchModifyFlip(2)
                                End If

                                ucLineDirVect = Nothing
                                PlaneOffsetFeature = Nothing
                                WorkPlaneFeature = Nothing
                                ' The sketch is opened again for editing, now in its final
                                ' position, so the profile can be drawn.
                                sketchFeature53.Select2(False, 0)
                                Model.EditSketch()

                                ' The host toggle numbered 9 is saved and switched off while the
                                ' profile dimensions are added. The saved value is restored once
                                ' this sketch is closed.
                                iInputDimValOnCreate = CInt(oApp.GetUserPreferenceToggle(9))
                                oApp.SetUserPreferenceToggle(9, False)

                                'After Creating Sketch that contains Profile Sketch i.e UndercutSketch
                                swUCSketch = Model.GetActiveSketch2
                                ' The transform pair is refreshed here, after the flips, because
                                ' every dimension added below converts its text position with
                                ' TrfransformP.
                                oTranform = swUCSketch.ModelToSketchTransform
                                TrfransformP = oTranform.Inverse

                                'point the last point in sketch
                                SketchSegCollection = swUCSketch.GetSketchPoints
                                ' The last point in the sketch is the point created at its origin.
                                ' Making it coincident with ptOnRefPlaneSk ties this profile to
                                ' the placement sketch.
                                flipSKPt = SketchSegCollection(UBound(SketchSegCollection))
                                oswSketchRelMan = swUCSketch.RelationManager
                                ' From here, every relation added below goes into this sketch
                                ' through the refreshed oswSketchRelMan.
                                AddRelationByType(SWConst.swConstraintType_e.swConstraintType_COINCIDENT, ptOnRefPlaneSk, flipSKPt)


                                'Vertical Line for Undercut
                                If Variables_functions.EvaluateToDouble(objParentCavityData.Circle0Depth) = 0.0# Or objParentCavityData.CavityType.ToUpperInvariant() = "DH".ToUpperInvariant() Then
                                    ' The parent has no circle-0 depth, or its type is DH, so only
                                    ' a minimal stub is drawn downward.
                                    UnderCutBottom = Model.CreateLine2(flipSKPt.X, flipSKPt.Y, 0.0#, flipSKPt.X, flipSKPt.Y - 0.000000255, 0.0#)
                                Else
                                    ' Otherwise the line runs down by the parent's circle-0 depth,
                                    ' converted to internal units. This puts the profile's top at
                                    ' that depth below the placement point.
                                    UnderCutBottom = Model.CreateLine2(flipSKPt.X, flipSKPt.Y, 0.0#, flipSKPt.X, flipSKPt.Y - oUtility.ChangeValueInInternalUnit(Variables_functions.EvaluateToDouble(objParentCavityData.Circle0Depth), LengthUnit), 0.0#)
                                End If

                                ptBottomStart = CObj(UnderCutBottom).GetStartPoint2()
                                ptBottomEnd = CObj(UnderCutBottom).GetEndPoint2()
                                ' The line is made perpendicular to the profile line, tied to the
                                ' origin point, and marked as construction.
                                AddRelationByType(SWConst.swConstraintType_e.swConstraintType_PERPENDICULAR, UnderCutBottom, swProfileLine)
                                AddRelationByType(SWConst.swConstraintType_e.swConstraintType_COINCIDENT, ptBottomStart, flipSKPt)
                                UnderCutBottom.ConstructionGeometry = True

                                NewToUhdimval = (ptBottomEnd.Y + ptBottomStart.Y) / 2
                                ' Each profile dimension puts its text 0.0127 to the left of its
                                ' line, at the line's mid height.
                                hDiamDim = CreateDimensionNew(ptBottomStart, ptBottomEnd, ptBottomEnd.X - 0.0127, NewToUhdimval, 0.0#, TrfransformP, False)

                                'Add Dimension Equation For Circle Depth
                                swEquMgr = Model.GetEquationMgr

                                ' The depth dimension is selected before the equation is added.
                                ' The equation index is reset to -1 first, so callers can tell
                                ' when no equation was made.
                                Model.Extension.SelectByID2(hDiamDim.GetNameForSelection, "DIMENSION", 0, 0, 0, False, 0, Nothing, 0)

                                stralpha1 = objParentCavityData.GetCircleDepthParamName(0)
                                SetAttribute.UndercutEquationIndex = -1
                                ' A non-DH parent with a circle-depth parameter gets an equation
                                ' binding this dimension to that parameter in the parent's profile
                                ' sketch. A non-DH parent without one gets a fixed
                                ' "0.0000001016m". A DH parent gets no equation.
                                If stralpha1 <> String.Empty And objParentCavityData.CavityType.ToUpperInvariant() <> "DH".ToUpperInvariant() Then
                                    ucEQA = """" & hDiamDim.GetNameForSelection & """ = """ & stralpha1 & "@" & objParentCavityData.GetProfileSketchName() & """"
                                    SetAttribute.UndercutEquationIndex = swEquMgr.Add2(-1, ucEQA, True)
                                ElseIf stralpha1 = String.Empty And objParentCavityData.CavityType.ToUpperInvariant() <> "DH".ToUpperInvariant() Then
                                    ucEQA = """" & hDiamDim.GetNameForSelection & """ = ""0.0000001016m"""
                                    SetAttribute.UndercutEquationIndex = swEquMgr.Add2(-1, ucEQA, True)
                                End If
                                swEquMgr = Nothing
                                UnderCutBottom = Nothing

                                'UnderCutHeight Dimension
                                swUnderCutHeight = Model.CreateLine2(ptBottomEnd.X, ptBottomEnd.Y, 0.0#, ptBottomEnd.X, ptBottomEnd.Y - UnderCutDepth, 0.0#)
                                ' The undercut's depth runs down from the bottom end by
                                ' UnderCutDepth, as construction, perpendicular to the profile
                                ' line. Its dimension name is stored in swNewToUhDimName.
                                AddRelationByType(SWConst.swConstraintType_e.swConstraintType_PERPENDICULAR, swUnderCutHeight, swProfileLine)
                                AddRelationByType(SWConst.swConstraintType_e.swConstraintType_COINCIDENT, GetStartPointFromSketchSegment(swUnderCutHeight), ptBottomEnd)
                                flipSKPt = Nothing

                                ' The depth line is construction geometry. The closed profile is
                                ' made from the four lines drawn after it.
                                segCurrent = swUnderCutHeight
                                segCurrent.ConstructionGeometry = True
                                ptSegStart = CObj(segCurrent).GetStartPoint2()
                                ptSegEnd = CObj(segCurrent).GetEndPoint2()
                                'to find the top point of UnderCut
                                NewToUhdimval = (ptSegEnd.Y + ptSegStart.Y) / 2
                                hDiamDim = CreateDimensionNew(ptSegStart, ptSegEnd, ptSegEnd.X - 0.0127, NewToUhdimval, 0.0#, TrfransformP, False)
                                swNewToUhDimName = CType(hDiamDim.GetDimension, SldWorks.Dimension).Name

                                'Undercut Half Width Dimension
                                seg31 = Model.CreateLine2(ptSegEnd.X, ptSegEnd.Y, 0.0#, ptSegEnd.X + UnderCutRadius, ptSegEnd.Y, 0.0#)
                                ' The top edge runs UnderCutRadius from the depth line's end and
                                ' is perpendicular to it. Its 14 pt bold dimension name is stored
                                ' in swUndercutParallelZ.
                                AddRelationByType(SWConst.swConstraintType_e.swConstraintType_PERPENDICULAR, seg31, swUnderCutHeight)

                                ' Each new segment's start is made coincident with the previous
                                ' end, so the profile stays joined when dimensions change.
                                segCurrent = seg31
                                ptSegStart = CObj(segCurrent).GetStartPoint2()
                                AddRelationByType(SWConst.swConstraintType_e.swConstraintType_COINCIDENT, ptSegStart, ptSegEnd)
                                ptSegEnd = CObj(segCurrent).GetEndPoint2()

                                ' The bold dimension's text is placed 0.0127 above the middle of
                                ' the top edge.
                                hDiamDim = CreateDimensionBold(ptSegStart, ptSegEnd, (ptSegEnd.X + ptSegStart.X) / 2, (ptSegEnd.Y + ptSegStart.Y) / 2 + (0.0127), 0.0#, TrfransformP)
                                swUndercutParallelZ = CType(hDiamDim.GetDimension, SldWorks.Dimension).Name

                                ' The far side runs down by UnderCutHeight, parallel to the depth
                                ' line. Its dimension is stored in swTopUndercutDimName.
                                segCurrent = Model.CreateLine2(ptSegEnd.X, ptSegEnd.Y, 0.0#, ptSegEnd.X, ptSegEnd.Y - UnderCutHeight, 0.0#)
                                AddRelationByType(SWConst.swConstraintType_e.swConstraintType_PARALLEL, segCurrent, swUnderCutHeight)

                                ptSegStart = CObj(segCurrent).GetStartPoint2()
                                AddRelationByType(SWConst.swConstraintType_e.swConstraintType_COINCIDENT, ptSegStart, ptSegEnd)
                                ptSegEnd = CObj(segCurrent).GetEndPoint2()

                                ' The text reuses NewToUhdimval, the depth line's mid height, so
                                ' the two height dimensions line up side by side.
                                hDiamDim = CreateDimensionNew(ptSegStart, ptSegEnd, (ptSegEnd.X - (0.0127)), NewToUhdimval, 0.0#, TrfransformP, False)
                                swTopUndercutDimName = CType(hDiamDim.GetDimension, SldWorks.Dimension).Name

                                ' The lower edge runs back by UnderCutRadius and is perpendicular
                                ' to the far side. For radius 0.003, depth 0.002 and height 0.001,
                                ' the rectangle spans x 0 to 0.003 and lies 0.002 to 0.003 below
                                ' the bottom end.
                                UndercutLoweSidePart = Model.CreateLine2(ptSegEnd.X, ptSegEnd.Y, 0.0#, ptSegEnd.X - UnderCutRadius, ptSegEnd.Y, 0.0#)
                                ptSegEnd = CObj(UndercutLoweSidePart).GetEndPoint2()
                                AddRelationByType(SWConst.swConstraintType_e.swConstraintType_COINCIDENT, GetStartPointFromSketchSegment(UndercutLoweSidePart), GetEndPointFromSketchSegment(segCurrent))
                                AddRelationByType(SWConst.swConstraintType_e.swConstraintType_PERPENDICULAR, UndercutLoweSidePart, segCurrent)

                                ' The closing side rises by UnderCutHeight and is collinear with
                                ' the depth line, so the rectangle's inner edge lies on that line.
                                UndercutTopLine = Model.CreateLine2(ptSegEnd.X, ptSegEnd.Y, 0.0#, ptSegEnd.X, ptSegEnd.Y + UnderCutHeight, 0.0#)
                                AddRelationByType(SWConst.swConstraintType_e.swConstraintType_COLINEAR, GetSketchSegmentFromSketchLine(UndercutTopLine), swUnderCutHeight)
                                AddRelationByType(SWConst.swConstraintType_e.swConstraintType_PERPENDICULAR, UndercutLoweSidePart, GetSketchSegmentFromSketchLine(UndercutTopLine))

                                ' The local references are dropped so the objects they point to
                                ' can be freed.
                                ptBottomEnd = Nothing
                                UCPlaneNormal = Nothing
                                swUnderCutHeight = Nothing
                                UndercutLoweSidePart = Nothing
                                segCurrent = Nothing
                                ptSegStart = Nothing
                                ptSegEnd = Nothing
                                seg31 = Nothing
                                NewPt1 = Nothing
                                NewPt2 = Nothing
                                UndercutTopLine = Nothing
                                ' The sketch is closed before the toggle is restored from its
                                ' saved value.
                                Model.InsertSketch2(True)
                                ' CBool turns the saved integer back into the toggle's earlier
                                ' state.
                                oApp.SetUserPreferenceToggle(9, CBool(iInputDimValOnCreate))
                            Else
                                ' When the work plane cannot be selected, the user is told,
                                ' graphics are restored unless disabled, and the method returns
                                ' False.
                                MsgBox(oResManager.GetString("WorkPlaneDoesNotExist"), MsgBoxStyle.Critical, "MDTools")
                                If DisableUpdateGraphics = False Then RestoreGraphicsUpdate()
                                Return False
                            End If

                            ' The profile sketch is tagged
                            ' "WORKPLANESKETCHID-<component>-UNDERCUT". CreateCutRevoleFeature
                            ' returns the new revolve through oRevfeature.
                            If SetAttribute.AddRefIDToFeature(oApp, swUCSketch, "WORKPLANESKETCHID-" & strComponentID & "-UNDERCUT", cntStrId) Then
                                ' If the revolve fails, graphics are restored unless disabled, and
                                ' the method returns False.
                                If CreateCutRevoleFeature(Model, oRevfeature, swUCSketch) = False Then
                                    If DisableUpdateGraphics = False Then RestoreGraphicsUpdate()
                                    Return False
                                End If

                                'NameCavity function is used to name features
                                If NameCavity(strComponentID, "UNDERCUT", oRevfeature, IsDataFromXML) = False Then
                                    ' A failed rename is reported to the user, graphics are
                                    ' restored unless disabled, and the method returns False.
                                    MsgBox(oResManager.GetString("ErrorWhileNamingTheCavityFeature"), MsgBoxStyle.Critical, oResManager.GetString("InsertCavity"))
                                    If DisableUpdateGraphics = False Then RestoreGraphicsUpdate()
                                    Return False
                                End If

                                ' The part is rebuilt so the new revolve and its equations are
                                ' evaluated before attributes are attached.
                                Model.EditRebuild3()

                                pt1Updated = Nothing
                                pt2Updated = Nothing
                                swUCSketch = Nothing
                                oswSketchRelMan = Nothing
                                oTranform = Nothing
                                TrfransformP = Nothing
                                ptCenterOnSketch = Nothing
                                ptOnUCSk = Nothing
                                sketchFeature53 = Nothing
                                UCLine = Nothing
                                DimentionDangle = Nothing
                                hDiamDim = Nothing
                                RevLine = Nothing
                                ptPerToPl = Nothing
                                ptOnRefPlaneSk = Nothing
                                ptProjectedOnPlane = Nothing
                                PlanePerpendicular = Nothing
                                swProfileLine = Nothing

                                'create attributes for undercut
                                UnderCutLine1 = "Att" & strComponentID & "-UnderCut"
                                ' The attribute name is made unique by adding a counter. second
                                ' starts at 0, so if "Att12-UnderCut" exists, "Att12-UnderCut0" is
                                ' tried next, then "Att12-UnderCut1".
                                first = UnderCutLine1
                                Do While CObj(Model).FeatureByName(first) IsNot Nothing
                                    first = UnderCutLine1 & CStr(second)
                                    second += 1
                                Loop
                                UnderCutLine1 = first
                                ' The attribute instance is attached to the revolve, so the stored
                                ' parameters travel with that feature.
                                attdef9 = oApp.DefineAttribute("MDToolsUnderCutAttributes940")
                                attinst9 = attdef9.CreateInstance5(Model, oRevfeature, UnderCutLine1, 1, 1)
                                ' An empty MachiningID is stored as "?". The parameter is ByRef,
                                ' so the caller sees the change.
                                If MachiningID = String.Empty Then
                                    MachiningID = "?"
                                End If
                                ' If the instance could not be created, the definition's
                                ' parameters are set up and creation is tried again. If an
                                ' instance exists but has no CavityID parameter, it is deleted and
                                ' rebuilt the same way.
                                If attinst9 Is Nothing Then
                                    SetAttribute.CreateAttributeForUnderCut(attdef9)
                                    attinst9 = attdef9.CreateInstance5(Model, oRevfeature, UnderCutLine1, 1, 1)

                                    If SetAttribute.AddAttributeValueForUnderCut(attinst9, cntStrId, MachiningID, swAlphaDimName, Str(UnderCutAlphaAngle), attIndex, Str(CDbl(E6)), swUndercutParallelZ, Str(UnderCutRadius), swNewToUhDimName, Str(UnderCutDepth), swTopUndercutDimName, Str(UnderCutHeight), attname1, Str(CenterOffset), NetName, Oldrevdimstr, strParentCavityID, CInt(IIf(IsBuiltInCavity, 1, 0))) = False Then
                                        MsgBox(oResManager.GetString("DataCouldNotBeSetToTheCavity"), MsgBoxStyle.Critical, oResManager.GetString("InsertCavity"))
                                    End If
                                ElseIf CType(attinst9.GetParameter("CavityID"), SldWorks.Parameter) Is Nothing Then
                                    ' The instance missing CavityID is deleted before the
                                    ' definition is set up again, so the name can be used for the
                                    ' rebuilt instance.
                                    attinst9.Delete(True)
                                    SetAttribute.CreateAttributeForUnderCut(attdef9)
                                    attinst9 = attdef9.CreateInstance5(Model, oRevfeature, UnderCutLine1, 1, 1)
                                    If SetAttribute.AddAttributeValueForUnderCut(attinst9, cntStrId, MachiningID, swAlphaDimName, Str(UnderCutAlphaAngle), attIndex, Str(CDbl(E6)), swUndercutParallelZ, Str(UnderCutRadius), swNewToUhDimName, Str(UnderCutDepth), swTopUndercutDimName, Str(UnderCutHeight), attname1, Str(CenterOffset), NetName, Oldrevdimstr, strParentCavityID, CInt(IIf(IsBuiltInCavity, 1, 0))) = False Then
                                        MsgBox(oResManager.GetString("DataCouldNotBeSetToTheCavity"), MsgBoxStyle.Critical, oResManager.GetString("InsertCavity"))
                                    End If
                                End If
                                attdef9 = Nothing
                                attinst9 = Nothing

                                ' The new undercut is read back through its data class to set its
                                ' alpha. For a parent on apparent face E or F, a correction from
                                ' CommonFunctions is added to the alpha.
                                objUnderCutData = New UnderCutdata(oApp, oRevfeature, Model, LengthUnit)
                                If objUnderCutData.PrepareCavityForRead() Then
                                    ' For any other apparent face, the alpha angle is stored
                                    ' unchanged.
                                    If objParentCavityData.ApparentFaceLocation = "E" Or objParentCavityData.ApparentFaceLocation = "F" Then
                                        objUnderCutData.AngleAlpha = CStr(CDbl(CStr(UnderCutAlphaAngle)) + CommonFunctions.GetAlphaAngleCorrectonValue(objParentCavityData))
                                    Else
                                        objUnderCutData.AngleAlpha = CStr(UnderCutAlphaAngle)
                                    End If
                                End If


                                ' Graphics, the feature tree and database mode are turned back on
                                ' here, before the rebuild and the coloring, unless the caller
                                ' manages them.
                                If DisableUpdateGraphics = False Then
                                    swfeatmngr.EnableFeatureTree = True
                                    swfeatmngr.EnableFeatureTreeWindow = True
                                    Model.SetDisplayWhenAdded(True)
                                    Model.SetAddToDB(False)
                                    oModelview.SuppressWaitCursorDuringRedraw = True
                                    Model.UnLock()
                                    oModelview.EnableGraphicsUpdate = True
                                End If

                                ' The part is rebuilt once more, after graphics are back on.
                                Model.EditRebuild3()

                                ' The color comes from the net, or from the dead-area setting when
                                ' no port matched.
                                objNetColor = New VESTNetColor985.CNetColor()
                                If IsDeadAreaCase Then
                                    objNetColor.GetDeadAreaColor(clrcolor, oApp, Model)
                                Else
                                    objNetColor.GetNetColor(NetName, clrcolor, oApp, Model)
                                End If
                                objNetColor = Nothing

                                ' The revolve gets that color. The parent cavity is then
                                ' recolored, because the cut changes its faces.
                                Dim objColorUndercut As New VESTColorCavity985.Coloring(oApp, Model, LengthUnit)
                                ' ColorAFeature applies clrcolor to the new revolve only.
                                objColorUndercut.ColorAFeature(Model, oRevfeature, clrcolor)
                                'Correct the coloring for parent cavity
                                objColorUndercut.ColorCavityWithCavityObject(ParentCavity, "", Nothing, Nothing, True)

                                'Store the type of change detected in the ChangeIdentifier attribute.
                                VESTReadCavityData985.DrawingAnnotations.StoreChangeIdentifier(oApp, Model, CType(2, VESTReadCavityData985.DrawingAnnotations.eChangeInPart), False, False, False, False, False, True, False, False)

                                ' The method returns True here. It is the only place the result is
                                ' set to True.
                                DrawUndercutFeature = True
                                objParentCavityData = Nothing
                                swPlFace = Nothing
                                swPlanMathPt = Nothing
                                swEntity = Nothing
                                objdimOld = Nothing
                                UCPlaneNormal = Nothing
                                ptCenterOnSketch = Nothing
                                PlaneOffsetFeature = Nothing
                                Pl2PointDist = Nothing
                                NewPt1 = Nothing
                                NewPt2 = Nothing
                                ucLineDirVect = Nothing
                                WorkPlaneFeature = Nothing
                                objParentCavityData = Nothing
                                ParentSelectionSk = Nothing
                                ptParentCenterSk = Nothing
                                SwModelPt = Nothing
                                CavOffStp = Nothing
                                ptPerToPl = Nothing
                                flipSKPt = Nothing
                                swUnderCutHeight = Nothing
                                UndercutLoweSidePart = Nothing
                                segCurrent = Nothing
                                ptSegStart = Nothing
                                ptSegEnd = Nothing
                                seg31 = Nothing
                                UnderCutBottom = Nothing
                                ptBottomStart = Nothing
                                ptBottomEnd = Nothing
                                UndercutTopLine = Nothing
                                Exit Function
                            End If
                        End If
                    End If
                End If
            End If
        End If
' Besides runtime errors, control also reaches this label when any nested condition above is
' false, because those paths end without Exit Function. The result then stays False.
ErrHandler:
        ' The user sees the error description appended to a localized message.
        MsgBox(oResManager.GetString("TheFollowingErrorOccuredWhileInsertingTheCavity") + vbNewLine + Err.Description, MsgBoxStyle.Critical, oResManager.GetString("InsertUndercut"))
        Err.Clear()
        ' Graphics are restored only when this method was the one that disabled them.
        If DisableUpdateGraphics = False Then RestoreGraphicsUpdate()
    End Function

    ''' <summary>
    ''' Returns the start point only when the segment is a line. Any other segment type gives
    ''' Nothing.
    ''' </summary>
    Private Function GetStartPointFromSketchSegment(ByVal oSketchSegment As SldWorks.SketchSegment) As SldWorks.SketchPoint
        If oSketchSegment.GetType = SWConst.swSketchSegments_e.swSketchLINE Then
            Dim oSketchLine As SldWorks.SketchLine
            oSketchLine = oSketchSegment
            If oSketchLine IsNot Nothing Then
                GetStartPointFromSketchSegment = oSketchLine.GetStartPoint2
            End If
            oSketchLine = Nothing
        End If
    End Function
    ''' <summary>
    ''' Same rule as the start-point helper, but it returns the end point.
    ''' </summary>
    Private Function GetEndPointFromSketchSegment(ByVal oSketchSegment As SldWorks.SketchSegment) As SldWorks.SketchPoint
        If oSketchSegment.GetType = SWConst.swSketchSegments_e.swSketchLINE Then
            Dim oSketchLine As SldWorks.SketchLine
            oSketchLine = oSketchSegment
            If oSketchLine IsNot Nothing Then
                GetEndPointFromSketchSegment = oSketchLine.GetEndPoint2
            End If
            oSketchLine = Nothing
        End If
    End Function
    Private Function GetSketchLineFromSketchSegment(ByVal oSketchSegment As SldWorks.SketchSegment) As SldWorks.SketchLine
        If oSketchSegment.GetType = SWConst.swSketchSegments_e.swSketchLINE Then
            GetSketchLineFromSketchSegment = oSketchSegment
        End If
    End Function
    ''' <summary>
    ''' The cast only changes the interface type, so the segment-based AddRelationByType overload is
    ''' the one called.
    ''' </summary>
    Private Function GetSketchSegmentFromSketchLine(ByVal oSketchLine As SldWorks.SketchLine) As SldWorks.SketchSegment
        GetSketchSegmentFromSketchLine = oSketchLine
    End Function
    Private Function GetSketchSegmentFromSketchArc(ByVal oSketchArc As SldWorks.SketchArc) As SldWorks.SketchSegment
        GetSketchSegmentFromSketchArc = oSketchArc
    End Function
    ''' <summary>
    ''' Opens a sketch on the current selection and puts a point at its origin. The sketch is then
    ''' closed, translated so that point sits on oOriginMathPt, and rotated half a turn if needed.
    ''' oSketch and oPointOnSketch are returned to the caller.
    ''' </summary>
    Private Function CreateSketchAndModifyOrigin(ByVal oPartDoc As SldWorks.ModelDoc2, ByVal oOriginMathPt As SldWorks.MathPoint, ByRef oSketch As SldWorks.Sketch, ByRef oPointOnSketch As SldWorks.SketchPoint) As Boolean
        ' The target position is mapped into sketch coordinates while the sketch is still
        ' untransformed. The translation amount comes from that mapped position.
        oPartDoc.InsertSketch2(True)
        oSketch = oPartDoc.GetActiveSketch2()
        Dim oTranform As SldWorks.MathTransform
        oTranform = oSketch.ModelToSketchTransform
        Dim oPtOnSk As SldWorks.MathPoint
        ' This is the mapped origin target used by the translation.
        oPtOnSk = oOriginMathPt.MultiplyTransform(oTranform)
        oPointOnSketch = oPartDoc.CreatePoint2(0, 0, 0)
        oPartDoc.InsertSketch2(True)
        Dim oSketchFeat As SldWorks.Feature
        oSketchFeat = oPartDoc.Extension.GetLastFeatureAdded()
        oSketchFeat.Select2(False, 0)
        ' The translation moves the sketch's origin, and the point sitting on it, to the mapped
        ' position.
        oPartDoc.SketchModifyTranslate(0, 0, oPtOnSk.ArrayData(0), oPtOnSk.ArrayData(1))
        'get the plane rotate angle properly
        oSketch = oSketchFeat.GetSpecificFeature2()
        oTranform = oSketch.ModelToSketchTransform
        Dim oPlaneLocation_MathPt_Coord(2) As Double
        Dim io As String

        ' AxisToProject reports which model axis maps onto the sketch's X axis.
        io = AxisToProject(oSketch)

        ' For an X or Z result, a unit point on that model axis is tested. If it lands at negative
        ' sketch X, the sketch is rotated pi radians about its origin. A Y result, or no result,
        ' leaves the sketch as it is.
        If io = "X" Then
            oPlaneLocation_MathPt_Coord(0) = 1
            oPlaneLocation_MathPt_Coord(1) = 0
            oPlaneLocation_MathPt_Coord(2) = 0
            Dim oMathPt As SldWorks.MathPoint
            oMathPt = swMathUtil.CreatePoint(oPlaneLocation_MathPt_Coord)
            oMathPt = oMathPt.MultiplyTransform(oTranform)
            ' The rotation makes the chosen model axis point along positive sketch X.
            If oMathPt.ArrayData(0) < 0 Then
                oSketchFeat.Select2(False, 0)
                oPartDoc.SketchModifyRotate(0, 0, 3.14159265358979)
            End If
        ElseIf io = "Y" Then

        ElseIf io = "Z" Then
            oPlaneLocation_MathPt_Coord(0) = 0
            oPlaneLocation_MathPt_Coord(1) = 0
            oPlaneLocation_MathPt_Coord(2) = 1
            Dim oMathPt1 As SldWorks.MathPoint
            oMathPt1 = swMathUtil.CreatePoint(oPlaneLocation_MathPt_Coord)
            oMathPt1 = oMathPt1.MultiplyTransform(oTranform)
            If oMathPt1.ArrayData(0) < 0 Then
                oSketchFeat.Select2(False, 0)
                oPartDoc.SketchModifyRotate(0, 0, 3.14159265358979)
            End If

        End If

        ' The result is set to True whenever the steps complete. An error raised inside passes to
        ' the caller's handler.
        CreateSketchAndModifyOrigin = True
        oTranform = Nothing
        oPtOnSk = Nothing
        oSketchFeat = Nothing
    End Function
    ''' <summary>
    ''' Turns the profile sketch into a full 360-degree revolve cut and returns the feature through
    ''' oRevFeat. It returns False, with a message, when the sketch fails the feature-use check or
    ''' the host returns no feature.
    ''' </summary>
    Private Function CreateCutRevoleFeature(ByRef oPartDoc As SldWorks.ModelDoc2, ByRef oRevFeat As SldWorks.Feature, ByVal oTempFeat As SldWorks.Feature) As Boolean
        Dim sTempFeatName As String
        Dim iStatus As Integer
        Dim iStatus2 As Integer
        sTempFeatName = oTempFeat.Name

        ' CheckFeatureUse is asked about feature type 13. Any non-zero answer stops the method
        ' before anything is selected.
        If CType(oTempFeat.GetSpecificFeature2(), SldWorks.Sketch).CheckFeatureUse(13, iStatus, iStatus2) <> 0 Then
            MsgBox(oResManager.GetString("SketchIsNotFitForThisFeature"), MsgBoxStyle.Critical, "MDTools")
            CreateCutRevoleFeature = False
            Exit Function
        End If

        oPartDoc.ClearSelection2(True)
        ' Failed features may be created while the revolve is attempted. The setting is set back
        ' whether or not the cut is made.
        oApp.AllowFailedFeatureCreation(True)
        ' With contour selection on, selecting the sketch by name picks its whole region. The
        ' setting is switched off straight after, so later selections behave normally.
        swSelMgr.EnableContourSelection = True
        oPartDoc.Extension.SelectByID2(sTempFeatName, "SKETCH", 0, 0, 0, False, 0, Nothing, 0)
        swSelMgr.EnableContourSelection = False
        ' The sketch segment named Line1 is added with selection mark 4, which the revolve call
        ' takes as its axis.
        oPartDoc.Extension.SelectByID2("Line1" & "@" & sTempFeatName, "EXTSKETCHSEGMENT", 0, 0, 0, True, 4, Nothing, 0)
        ' The angle 2*pi makes a full-turn revolve.
        oRevFeat = swfeatmngr.FeatureRevolveCut(2 * 3.14159265358979, False, 0, 0, 0, True, True)

        ' Failed-feature creation is switched off again on both the failure and success paths.
        If oRevFeat Is Nothing Then
            oApp.AllowFailedFeatureCreation(False)
            MsgBox(oResManager.GetString("UnableToCreateCavity") + vbNewLine + oResManager.GetString("CavityMayBeLyingOutsideManifoldBlock"), MsgBoxStyle.Critical, "MDTools")
            CreateCutRevoleFeature = False
            Exit Function
        End If

        oApp.AllowFailedFeatureCreation(False)
        CreateCutRevoleFeature = True
        oTempFeat = Nothing
    End Function
#End Region

#Region "Drawing Slot Feature"
    ''' <summary>
    ''' Builds a slot on the selected cavity. The sketch sits on a hidden axis plane, or on the
    ''' face. Two perpendicular construction lines set the rotation, and an outline of two lines and
    ''' two arcs is dimensioned to width, length and angle. The sketch is cut to SlotDepth, tagged,
    ''' named after SlotCompID, given attributes and colored. The method returns True on success.
    ''' </summary>
    Public Function DrawSlotFeature(ByVal oSelectCav As SldWorks.Feature, ByVal SlotCompID As String, ByVal SlotLength As Double, ByVal SlotDepth As Double, ByVal SlotRadius As Double, ByVal SlotRotation As Double, Optional ByVal NetName As String = "", Optional ByRef CavityID As String = "", Optional ByVal MachiningID As String = "", Optional ByRef oCutFeature As SldWorks.Feature = Nothing, Optional ByVal SlotFace As SldWorks.Face2 = Nothing, Optional ByVal CenterPoint As SldWorks.MathPoint = Nothing) As Boolean
        Dim objReadCavity As ASMLVR.CavityData
        Dim swPlFace As SldWorks.Face2
        Dim vMathPt As SldWorks.MathVector
        Dim oFeatMgr As SldWorks.FeatureManager
        Dim ModelView As SldWorks.ModelView
        Dim CavityPoint As SldWorks.Sketch
        Dim swParentBeforSk As Object
        Dim swRefPoint As SldWorks.SketchPoint
        Dim strLengthDimName As String
        Dim strRadiusDimName As String
        Dim strDepthDimName As String
        Dim strAngleDimName As String
        Dim swCutAxis As Object
        Dim iStatus As Integer
        Dim iStatus2 As Integer
        Dim clrcolor As Integer
        Dim ParentSketch As SldWorks.Sketch
        Dim ParentCenterPt As SldWorks.SketchPoint

        ' This reader supplies the face, center, axis and parent ID for everything below.
        objReadCavity = New ASMLVR.CavityData(oApp, oSelectCav, Model, LengthUnit)
        ' If the cavity cannot be read, a message is shown and the method returns False before
        ' graphics are touched.
        If objReadCavity.PrepareCavityForRead = False Then
            MsgBox(oResManager.GetString("UnableToPrepareThisCavity"), MsgBoxStyle.Information, "MDTools")
        Else
            Dim JunkThingRight, JunkThingLeft, JunkThing, JunkThingArrLine As SldWorks.SketchLine
            Dim swSketch As SldWorks.Sketch
            Dim oTranform As SldWorks.MathTransform
            Dim swPlMathPt, swPlanMathPt As SldWorks.MathPoint
            Dim swDimension As SldWorks.Dimension
            Dim swDimText As SldWorks.DisplayDimension
            Dim revfeature As SldWorks.Feature
            Dim blnConstrain As Boolean = False
            ' Any exception inside this block shows a message and jumps to LastCleanup, which
            ' turns the tree and graphics back on.
            Try
                ModelView = Model.ActiveView
                oFeatMgr = Model.FeatureManager

                ' Graphics, the feature tree and display updates are turned off while the geometry
                ' is built.
                ModelView.SuppressWaitCursorDuringRedraw = False
                Model.SetAddToDB(True)
                Model.SetDisplayWhenAdded(False)

                oFeatMgr.EnableFeatureTree = False
                oFeatMgr.EnableFeatureTreeWindow = False
                ModelView.EnableGraphicsUpdate = False

                'if Advance hole face is passed then don't query
                If SlotFace Is Nothing Then
                    objReadCavity.GetCavityFace(swPlFace)
                Else
                    swPlFace = SlotFace
                End If

                Dim strParentCavityID As String
                Dim ReferencePlaneSeg As SldWorks.RefPlane
                Dim objPt, objPt1 As SldWorks.SketchPoint
                Dim SlotLineBottom, SlotLineTop As SldWorks.SketchLine
                Dim SlotArcLeft, SlotArcRight As SldWorks.SketchArc
                Dim strCavityID As String
                Dim oSlotSelData As SldWorks.SelectData
                Dim swCutDispDim As SldWorks.DisplayDimension
                Dim attdef1 As SldWorks.AttributeDef
                Dim attinst1 As SldWorks.Attribute
                Dim A As String
                Dim second As Short
                Dim first As String

                'For Advance Hole case the center point is passed
                If CenterPoint Is Nothing Then
                    ' When no center is passed, the reader computes the cavity center on its face.
                    swPlanMathPt = objReadCavity.getCavityCenterPointOnFace(CType(oApp.GetMathUtility(), SldWorks.MathUtility))
                Else
                    swPlanMathPt = CenterPoint
                End If

                ' vMathPt, the cavity axis, and swPlanMathPt, the center, are both stored in the
                ' slot attribute later.
                objReadCavity.CavityAxis(vMathPt)
                strParentCavityID = objReadCavity.CavityID

                ' Errors while finding the center point are swallowed. swRefPoint can then stay
                ' Nothing, and the sketch falls back to the face.
                If GetCavityAxis(oSelectCav, swParentBeforSk) = True Then
                    Try
                        If objReadCavity.IsFootPrint = False Then
                            objReadCavity.GetCavitySelectionSketch(CavityPoint)
                            swRefPoint = CavityPoint.GetSketchPoints2(0)
                        ElseIf objReadCavity.FootPrintID <> objReadCavity.CavityID Then
                            If objReadCavity.GetFPNonParentCavityCenterSketchPoint(swRefPoint) Then

                            End If
                        Else
                            objReadCavity.GetCavitySelectionSketch(CavityPoint)
                            swRefPoint = CavityPoint.GetSketchPoints2(0)
                        End If
                    Catch ex As Exception
                    End Try
                End If

                ' The hidden reference plane needs both the axis and the center point. Without
                ' them, the sketch is opened directly on the face.
                If swParentBeforSk IsNot Nothing And swRefPoint IsNot Nothing Then
                    ' For an advance hole, the plane is built from the face alone, using a
                    ' different set of plane constraints.
                    If objReadCavity.IsAdvanceHoleCavity = True Then
                        CType(swPlFace, SldWorks.Entity).Select2(False, 0)
                        ReferencePlaneSeg = Model.FeatureManager.InsertRefPlane(4, 0, 1, 0, 0, 0)
                    Else
                        swParentBeforSk.Select2(False, 0)
                        swRefPoint.Select2(True, 1)
                        ReferencePlaneSeg = Model.FeatureManager.InsertRefPlane(2, 0, 4, 0, 0, 0)
                    End If

                    ' The plane is hidden in the tree and selected, and a sketch is opened on it.
                    CObj(ReferencePlaneSeg).SetUIState(SWConst.swUIStates_e.swIsHiddenInFeatureMgr, True)
                    Model.ClearSelection2(True)
                    CObj(ReferencePlaneSeg).Select2(False, 0)
                    Model.InsertSketch2(True)
                Else
                    ' This is the fallback path: the sketch is opened directly on the face.
                    CObj(swPlFace).Select2(False, 0)
                    Model.InsertSketch2(True)
                End If

                swSketch = Model.GetActiveSketch2

                'get Transform matrix, convert the model reference w.r.t sketch reference
                oTranform = swSketch.ModelToSketchTransform()
                swPlMathPt = swPlanMathPt.MultiplyTransform(oTranform)

                ' If no sketch became active, the tree and graphics are turned back on, the
                ' document is unlocked, and the method returns False.
                If swSketch IsNot Nothing Then
                    ' revfeature holds the sketch as a Feature, so the failure paths can select
                    ' and delete it.
                    revfeature = swSketch
                Else
                    MsgBox(oResManager.GetString("SomeErrorOccurWhileCreatingSketch"), MsgBoxStyle.Information)
                    DrawSlotFeature = False
                    oFeatMgr.EnableFeatureTree = True
                    oFeatMgr.EnableFeatureTreeWindow = True
                    ModelView.EnableGraphicsUpdate = True
                    Model.SetDisplayWhenAdded(True)
                    Model.SetAddToDB(False)
                    ModelView.SuppressWaitCursorDuringRedraw = True
                    Model.UnLock()
                    GoTo ExitFun
                End If

                'Draw the horizontal and vertical construction lines
                JunkThing = Model.CreateLine2(swPlMathPt.ArrayData(0), swPlMathPt.ArrayData(1), swPlMathPt.ArrayData(2), swPlMathPt.ArrayData(0) + 0.025, swPlMathPt.ArrayData(1), swPlMathPt.ArrayData(2))
                CObj(JunkThing).ConstructionGeometry = True
                ' JunkThing (horizontal, 0.025 long) and JunkThingArrLine (vertical) are fixed
                ' reference lines through the center. The slot's rotation angle is measured from
                ' JunkThing.
                JunkThingArrLine = Model.CreateLine2(swPlMathPt.ArrayData(0), swPlMathPt.ArrayData(1), swPlMathPt.ArrayData(2), swPlMathPt.ArrayData(0), swPlMathPt.ArrayData(1) + 0.025, swPlMathPt.ArrayData(2))
                CObj(JunkThingArrLine).ConstructionGeometry = True

                ' Relations from here on are added to this sketch through the field.
                oswSketchRelMan = swSketch.RelationManager
                AddRelationByType(SWConst.swConstraintType_e.swConstraintType_HORIZONTAL, GetSketchSegmentFromSketchLine(JunkThing))
                AddRelationByType(SWConst.swConstraintType_e.swConstraintType_VERTICAL, GetSketchSegmentFromSketchLine(JunkThingArrLine))

                ' Errors are swallowed here, so a missing parent point just leaves the sketch
                ' without this relation.
                Try
                    If objReadCavity.IsFootPrint = False Then
                        objReadCavity.GetCavitySelectionSketch(ParentSketch)
                        ParentCenterPt = ParentSketch.GetSketchPoints2(0)
                    ElseIf objReadCavity.FootPrintID <> objReadCavity.CavityID Then
                        If objReadCavity.GetFPNonParentCavityCenterSketchPoint(ParentCenterPt) Then

                        End If
                    Else
                        objReadCavity.GetCavitySelectionSketch(ParentSketch)
                        ParentCenterPt = ParentSketch.GetSketchPoints2(0)
                    End If

                    Dim ptCavCenter As SldWorks.MathPoint
                    ptCavCenter = objReadCavity.getCavityCenterPointOnFace(CType(oApp.GetMathUtility(), SldWorks.MathUtility))
                    ' The center used for the slot is compared with the cavity's own face center,
                    ' with a tolerance of 0.0001 per axis. If they match, the reference lines are
                    ' tied to the parent center. If, for example, a passed CenterPoint differs by
                    ' 0.002 in X, ConstrainCavity dimensions the sketch after the cut instead.
                    If Abs(Round(ptCavCenter.ArrayData(0), 6) - Round(swPlanMathPt.ArrayData(0), 6)) < 0.0001 And Abs(Round(ptCavCenter.ArrayData(1), 6) - Round(swPlanMathPt.ArrayData(1), 6)) < 0.0001 And Abs(Round(ptCavCenter.ArrayData(2), 6) - Round(swPlanMathPt.ArrayData(2), 6)) < 0.0001 Then
                        AddRelationByType(SWConst.swConstraintType_e.swConstraintType_COINCIDENT, CType(JunkThing.GetStartPoint2(), SldWorks.SketchPoint), ParentCenterPt)
                        blnConstrain = False
                    Else
                        ' blnConstrain is checked after the rebuild to decide whether
                        ' ConstrainCavity runs.
                        blnConstrain = True
                    End If
                    ptCavCenter = Nothing
                    ParentSketch = Nothing
                    ParentCenterPt = Nothing
                Catch ex As Exception
                End Try

                ' JunkThingRight starts slightly tilted, at (0.0325, 0.001), so it is not caught
                ' as horizontal. JunkThingLeft is perpendicular to it. Both lines share the
                ' center, so the pair turns as one.
                JunkThingRight = Model.CreateLine2(swPlMathPt.ArrayData(0), swPlMathPt.ArrayData(1), swPlMathPt.ArrayData(2), swPlMathPt.ArrayData(0) + 0.0325, swPlMathPt.ArrayData(1) + 0.001, swPlMathPt.ArrayData(2))
                CObj(JunkThingRight).ConstructionGeometry = True
                JunkThingLeft = Model.CreateLine2(swPlMathPt.ArrayData(0), swPlMathPt.ArrayData(1), swPlMathPt.ArrayData(2), swPlMathPt.ArrayData(0), swPlMathPt.ArrayData(1) + 0.0325, swPlMathPt.ArrayData(2))
                CObj(JunkThingLeft).ConstructionGeometry = True

                ' Both lines' start points are made coincident with the start of JunkThing, so the
                ' rotating pair shares the slot's center.
                objPt = JunkThingRight.GetStartPoint2()
                AddRelationByType(SWConst.swConstraintType_e.swConstraintType_COINCIDENT, objPt, CType(JunkThing.GetStartPoint2(), SldWorks.SketchPoint))
                objPt1 = JunkThingLeft.GetStartPoint2()
                AddRelationByType(SWConst.swConstraintType_e.swConstraintType_COINCIDENT, objPt, objPt1)
                objPt = Nothing
                objPt1 = Nothing
                ' The perpendicular relation keeps the two lines at right angles while the pair
                ' turns.
                AddRelationByType(SWConst.swConstraintType_e.swConstraintType_PERPENDICULAR, GetSketchSegmentFromSketchLine(JunkThingRight), GetSketchSegmentFromSketchLine(JunkThingLeft))

                ' SlotRadius is used as the full distance between the straight edges. For length
                ' 0.01 and radius 0.004, the corners lie at x ±0.005 and y ±0.002 around the
                ' center.
                Dim pt1_par(1), pt2_par(1), pt3_par(1), pt4_par(1) As Double
                pt1_par(0) = swPlMathPt.ArrayData(0) - SlotLength / 2
                pt1_par(1) = swPlMathPt.ArrayData(1) - SlotRadius / 2
                pt2_par(0) = swPlMathPt.ArrayData(0) + SlotLength / 2
                pt2_par(1) = swPlMathPt.ArrayData(1) - SlotRadius / 2
                pt3_par(0) = swPlMathPt.ArrayData(0) + SlotLength / 2
                pt3_par(1) = swPlMathPt.ArrayData(1) + SlotRadius / 2
                pt4_par(0) = swPlMathPt.ArrayData(0) - SlotLength / 2
                pt4_par(1) = swPlMathPt.ArrayData(1) + SlotRadius / 2

                ' The bottom and top edges are drawn from the computed corners. Relations added
                ' below then keep them equal, tangent and symmetric.
                SlotLineBottom = Model.CreateLine2(pt1_par(0), pt1_par(1), 0.0#, pt2_par(0), pt2_par(1), 0.0#)
                SlotLineTop = Model.CreateLine2(pt3_par(0), pt3_par(1), 0.0#, pt4_par(0), pt4_par(1), 0.0#)
                ' The arcs are centered on the slot's ends and join the corners. The last
                ' arguments, -1 and 1, set each arc's direction.
                SlotArcLeft = Model.CreateArc2(swPlMathPt.ArrayData(0) - SlotLength / 2, swPlMathPt.ArrayData(1), 0.0#, pt1_par(0), pt1_par(1), 0.0#, pt4_par(0), pt4_par(1), 0.0#, -1)
                SlotArcRight = Model.CreateArc2(swPlMathPt.ArrayData(0) + SlotLength / 2, swPlMathPt.ArrayData(1), 0.0#, pt2_par(0), pt2_par(1), 0.0#, pt3_par(0), pt3_par(1), 0.0#, 1)

                ' Equal lengths, tangency, and symmetry of the lines about JunkThingRight and the
                ' arcs about JunkThingLeft make the outline follow the rotating pair.
                AddRelationByType(SWConst.swConstraintType_e.swConstraintType_SAMELENGTH, GetSketchSegmentFromSketchLine(SlotLineBottom), GetSketchSegmentFromSketchLine(SlotLineTop))
                AddRelationByType(SWConst.swConstraintType_e.swConstraintType_SAMELENGTH, GetSketchSegmentFromSketchArc(SlotArcLeft), GetSketchSegmentFromSketchArc(SlotArcRight))
                AddRelationByType(SWConst.swConstraintType_e.swConstraintType_TANGENT, GetSketchSegmentFromSketchArc(SlotArcLeft), GetSketchSegmentFromSketchLine(SlotLineTop))
                AddRelationByType(SWConst.swConstraintType_e.swConstraintType_TANGENT, GetSketchSegmentFromSketchArc(SlotArcRight), GetSketchSegmentFromSketchLine(SlotLineBottom))
                ' Lines symmetric about JunkThingRight keep the slot centered on its long axis.
                AddRelationByType(SWConst.swConstraintType_e.swConstraintType_SYMMETRIC, GetSketchSegmentFromSketchLine(SlotLineBottom), GetSketchSegmentFromSketchLine(SlotLineTop), GetSketchSegmentFromSketchLine(JunkThingRight))
                AddRelationByType(SWConst.swConstraintType_e.swConstraintType_SYMMETRIC, GetSketchSegmentFromSketchArc(SlotArcLeft), GetSketchSegmentFromSketchArc(SlotArcRight), GetSketchSegmentFromSketchLine(JunkThingLeft))

                'Slot rotation dimension
                GetSketchSegmentFromSketchLine(JunkThing).Select4(False, Nothing)
                ' The angle between JunkThing and JunkThingLeft is set to SlotRotation + 90
                ' degrees. With JunkThingRight perpendicular to JunkThingLeft, the slot's long
                ' axis then lies at SlotRotation: 30 puts JunkThingLeft at 120 and the slot at 30.
                GetSketchSegmentFromSketchLine(JunkThingLeft).Select4(True, Nothing)
                swDimText = Model.AddDimension2(swPlMathPt.ArrayData(0) + 0.025, swPlMathPt.ArrayData(1) + 0.025, 0.0#)
                If swDimText IsNot Nothing Then
                    Dim swAngleDim As SldWorks.Dimension
                    swAngleDim = swDimText.GetDimension
                    ' The angle is converted from degrees to internal units before it is set.
                    swAngleDim.SetSystemValue3(oUtility.ChangeValueInInternalUnitAngle(SlotRotation + 90, SWConst.swAngleUnit_e.swDEGREES), 1, "")
                    strAngleDimName = swAngleDim.Name
                End If

                'Slot width dimension
                GetSketchSegmentFromSketchLine(SlotLineBottom).Select4(False, Nothing)
                ' The width dimension, between the two lines, is set to SlotRadius. Its name is
                ' kept for the attribute.
                GetSketchSegmentFromSketchLine(SlotLineTop).Select4(True, Nothing)
                swDimText = Model.AddDimension2(0.05, 0.05, 0.0#)
                If swDimText IsNot Nothing Then
                    swDimension = swDimText.GetDimension
                    ' SetSystemValue3 writes the value in internal units.
                    swDimension.SetSystemValue3(SlotRadius, 1, "")
                    strRadiusDimName = swDimension.Name
                End If

                'Slot length dimension
                GetSketchSegmentFromSketchArc(SlotArcLeft).Select4(False, Nothing)
                ' The dimension between the two arcs is set to SlotLength.
                GetSketchSegmentFromSketchArc(SlotArcRight).Select4(True, Nothing)
                swDimText = Model.AddDimension2(0.05, 0.05, 0.0#)
                If swDimText IsNot Nothing Then
                    swDimension = swDimText.GetDimension
                    ' The length dimension's name is stored for the attribute.
                    swDimension.SetSystemValue3(SlotLength, 1, "")
                    strLengthDimName = swDimension.Name
                End If

                ' The local references are dropped before the sketch is closed.
                swPlFace = Nothing
                oTranform = Nothing
                swPlMathPt = Nothing
                oswSketchRelMan = Nothing
                JunkThingRight = Nothing
                JunkThingLeft = Nothing
                SlotLineBottom = Nothing
                SlotLineTop = Nothing
                SlotArcLeft = Nothing
                SlotArcLeft = Nothing
                swDimText = Nothing

                'save sketch
                Model.InsertSketch2(True)

                ' A given CavityID is reused. Otherwise a new GUID is made for the tag and the
                ' attribute.
                If Trim(CavityID) <> "" Then
                    strCavityID = Trim(CavityID)
                Else
                    strCavityID = SetAttribute.GetGUID()
                End If

                ' If tagging fails, the method skips the cut and goes to LastCleanup, which turns
                ' the tree and graphics back on.
                If SetAttribute.AddRefIDToFeature(oApp, swSketch, "SLOTSKETCHID-" & SlotCompID & "-SLOT", strCavityID) = False Then
                    GoTo LastCleanup
                End If

                'Cut Extrude for Slot
                oSlotSelData = Model.SelectionManager.CreateSelectData
                ' The axis is selected with mark 16 for the cut.
                oSlotSelData.Mark = 16
                ' The cut runs only when CheckFeatureUse finds no problem with feature type 11 and
                ' the cavity axis can be found.
                If swSketch.CheckFeatureUse(11, iStatus, iStatus2) = 0 Then
                    ' The sketch and the axis are selected together, so FeatureCut receives both.
                    If GetCavityAxis(oSelectCav, swCutAxis) = True Then

                        CObj(swSketch).Select2(False, 0)
                        swCutAxis.Select4(True, oSlotSelData)

                        ' The cut is blind to SlotDepth.
                        oCutFeature = Model.FeatureManager.FeatureCut(False, False, False, SWConst.swEndConditions_e.swEndCondBlind, SWConst.swEndConditions_e.swEndCondBlind, SlotDepth, SlotDepth, False, False, False, False, 0.0#, 0.0#, False, False, False, False, False, False, True)

                        If oCutFeature IsNot Nothing Then
                            DrawSlotFeature = True
                        Else
                            ' On every failure path here, the sketch is deleted with option 3,
                            ' graphics are turned back on, the document is unlocked, and the
                            ' method returns False.
                            MsgBox(oResManager.GetString("UnableToCreateSlot"), MsgBoxStyle.Information, "MDTools")
                            If revfeature IsNot Nothing Then
                                revfeature.Select2(False, 0)
                                Model.Extension.DeleteSelection2(3)
                            End If

                            oFeatMgr.EnableFeatureTree = True
                            oFeatMgr.EnableFeatureTreeWindow = True
                            ModelView.EnableGraphicsUpdate = True
                            Model.SetDisplayWhenAdded(True)
                            Model.SetAddToDB(False)
                            ModelView.SuppressWaitCursorDuringRedraw = True
                            Model.UnLock()

                            GoTo ExitFun
                        End If

                    Else
                        MsgBox(oResManager.GetString("UnableToCreateSlot"), MsgBoxStyle.Information, "MDTools")

                        If revfeature IsNot Nothing Then
                            revfeature.Select2(False, 0)
                            Model.Extension.DeleteSelection2(3)
                        End If

                        oFeatMgr.EnableFeatureTree = True
                        oFeatMgr.EnableFeatureTreeWindow = True
                        ModelView.EnableGraphicsUpdate = True
                        Model.SetDisplayWhenAdded(True)
                        Model.SetAddToDB(False)
                        ModelView.SuppressWaitCursorDuringRedraw = True
                        Model.UnLock()
                        GoTo ExitFun
                    End If

                Else
                    ' The sketch failed the feature-use check, so the method returns False and the
                    ' sketch is deleted.
                    DrawSlotFeature = False
                    MsgBox(oResManager.GetString("SketchIsNotFitForFeature"), MsgBoxStyle.OkOnly, "MDTools")
                    If revfeature IsNot Nothing Then
                        revfeature.Select2(False, 0)
                        Model.Extension.DeleteSelection2(3)
                    End If

                    oFeatMgr.EnableFeatureTree = True
                    oFeatMgr.EnableFeatureTreeWindow = True
                    ModelView.EnableGraphicsUpdate = True
                    Model.SetDisplayWhenAdded(True)
                    Model.SetAddToDB(False)
                    ModelView.SuppressWaitCursorDuringRedraw = True
                    Model.UnLock()
                    GoTo ExitFun
                End If

                swCutAxis = Nothing
                oSlotSelData = Nothing

                'Give the cut feature the slot component name
                If Not oCutFeature Is Nothing Then

                    ' The cut takes the component ID as its name.
                    oCutFeature.Name = SlotCompID

                    ' The first display dimension of the cut that has a Dimension gives the depth
                    ' dimension's name.
                    swCutDispDim = CType(oCutFeature.GetFirstDisplayDimension(), SldWorks.DisplayDimension)

                    ' The loop ends at the first dimension found, or when the cut has none left.
                    Do Until swCutDispDim Is Nothing
                        swDimension = CType(swCutDispDim.GetDimension, SldWorks.Dimension)
                        If Not swDimension Is Nothing Then
                            strDepthDimName = swDimension.Name
                            Exit Do
                        End If
                        swCutDispDim = CType(oCutFeature.GetNextDisplayDimension(swCutDispDim), SldWorks.DisplayDimension)
                    Loop

                End If
                swCutDispDim = Nothing
                swDimension = Nothing

                'create Attributes for slot
                A = "Att" & SlotCompID & "-Slot"

                ' The attribute name is made unique with a counter starting at 1, so if
                ' "Att5-Slot" exists, "Att5-Slot1" is tried next.
                second = 1
                first = A
                ' FeatureByName finding nothing marks the first free name.
                Do While CObj(Model).FeatureByName(first) IsNot Nothing
                    first = A & CStr(second)
                    second += 1
                Loop

                A = first
                ' The slot attribute goes on the cut feature.
                attdef1 = oApp.DefineAttribute("MDToolsSlotAttributes1")
                ' This follows the undercut pattern. If the instance cannot be made, the
                ' definition is set up and creation is tried again. If it lacks CavityID, it is
                ' deleted and rebuilt.
                attinst1 = attdef1.CreateInstance5(Model, oCutFeature, A, 1, 2)

                ' This branch covers the case where the instance could not be created.
                If attinst1 Is Nothing Then
                    SetAttribute.CreateAttributeForSlot(attdef1)
                    attinst1 = attdef1.CreateInstance5(Model, oCutFeature, A, 1, 2)

                    If SetAttribute.AddAttributeValueForSlot(attinst1, strCavityID, strRadiusDimName, Str(SlotRadius), strDepthDimName, Str(SlotDepth), strLengthDimName, Str(SlotLength), strAngleDimName, Str(SlotRotation), SlotCompID, NetName, MachiningID, "", vMathPt, swPlanMathPt, strParentCavityID) = False Then
                        MsgBox(oResManager.GetString("DataCouldNotBeSetToTheSlot"), MsgBoxStyle.Critical, oResManager.GetString("InsertSlot"))
                    End If

                ElseIf CType(attinst1.GetParameter("CavityID"), SldWorks.Parameter) Is Nothing Then
                    ' The instance without CavityID is removed before it is rebuilt.
                    attinst1.Delete(True)
                    SetAttribute.CreateAttributeForSlot(attdef1)
                    attinst1 = attdef1.CreateInstance5(Model, oCutFeature, A, 1, 2)

                    If SetAttribute.AddAttributeValueForSlot(attinst1, strCavityID, strRadiusDimName, Str(SlotRadius), strDepthDimName, Str(SlotDepth), strLengthDimName, Str(SlotLength), strAngleDimName, Str(SlotRotation), SlotCompID, NetName, MachiningID, "", vMathPt, swPlanMathPt, strParentCavityID) = False Then
                        MsgBox(oResManager.GetString("DataCouldNotBeSetToTheSlot"), MsgBoxStyle.Critical, oResManager.GetString("InsertSlot"))
                    End If
                End If

                ' The part is rebuilt first, so ConstrainCavity dimensions the sketch in its final
                ' state.
                Model.EditRebuild3()
                ' ConstrainCavity runs only when the center did not match the parent's face
                ' center.
                If blnConstrain = True Then
                    ConstrainCavity(swSketch, objReadCavity)
                End If

                ' clrcolor is filled from the net name, for the cut's color.
                Dim oncolor_net As New VESTNetColor985.CNetColor
                oncolor_net.GetNetColor(NetName, clrcolor, oApp, Model)


                ' Graphics and the tree are turned back on before coloring.
                oFeatMgr.EnableFeatureTree = True
                oFeatMgr.EnableFeatureTreeWindow = True
                ModelView.EnableGraphicsUpdate = True
                Model.SetDisplayWhenAdded(True)
                Model.SetAddToDB(False)
                ModelView.SuppressWaitCursorDuringRedraw = True
                Model.UnLock()

                'Coloring the Slot
                Try
                    ' Errors while recoloring the parent cavity are ignored.
                    Dim ColorSocketHead As New VESTColorCavity985.Coloring(oApp, Model, LengthUnit)
                    ColorSocketHead.ColorCavityWithCavityObject(oSelectCav, "", Nothing, Nothing, True)
                Catch ex As Exception

                End Try

                ' DoEvents lets pending window messages run between the two coloring steps.
                Application.DoEvents()
                Try
                    Dim objColorBossCavity As New VESTColorCavity985.Coloring(oApp, Model, LengthUnit)
                    objColorBossCavity.ColorAFeature(Model, oCutFeature, clrcolor)
                Catch ex As Exception

                End Try

                swPlanMathPt = Nothing
                attinst1 = Nothing
                attdef1 = Nothing
                swSketch = Nothing
                oFeatMgr = Nothing
                ModelView = Nothing
                swCutAxis = Nothing
                oSlotSelData = Nothing
                JunkThingRight = Nothing
                JunkThingLeft = Nothing
                JunkThing = Nothing
                JunkThingArrLine = Nothing
                oTranform = Nothing
                swPlMathPt = Nothing
                swPlFace = Nothing
                swDimension = Nothing
                swDimText = Nothing
                vMathPt = Nothing
                revfeature = Nothing
                objReadCavity = Nothing
                SlotLineBottom = Nothing
                SlotLineTop = Nothing
                SlotArcLeft = Nothing
                SlotArcRight = Nothing
                ' The result is True only when this block completes.
                DrawSlotFeature = True
            Catch ex As Exception
                ' The message shows the exception text. Cleanup then turns the tree and graphics
                ' back on.
                MsgBox(oResManager.GetString("TheFollowingErrorOccuredWhileInsertingTheCavity") + vbNewLine + ex.Message, MsgBoxStyle.Critical, oResManager.GetString("InsertSlot"))
                GoTo LastCleanup
            End Try
            ' The success path jumps past LastCleanup, because graphics are already back on.
            GoTo ExitFun
' This label is reached on a failed tag or an exception.
LastCleanup:
            ' This part is wrapped in a Try because the feature manager or view may not be set if
            ' the failure came early.
            Try
                oFeatMgr.EnableFeatureTree = True
                oFeatMgr.EnableFeatureTreeWindow = True
                ModelView.EnableGraphicsUpdate = True
            Catch ex As Exception
            End Try

            ' Display and database modes and the wait cursor are restored outside the Try.
            Model.SetDisplayWhenAdded(True)
            Model.SetAddToDB(False)
            ModelView.SuppressWaitCursorDuringRedraw = True
        End If
' Every path that has already handled its own cleanup jumps here.
ExitFun:
    End Function
#End Region

#Region "Private Function To Add Relation By Type"
    ''' <summary>
    ''' Adds a relation between two sketch points. It works through the oswSketchRelMan field, so
    ''' that field must hold the active sketch's relation manager.
    ''' </summary>
    Private Function AddRelationByType(ByRef swrelationtype As SWConst.swConstraintType_e, ByRef oObject1 As SldWorks.SketchPoint, ByRef oObject2 As SldWorks.SketchPoint) As SldWorks.SketchRelation
        Dim avPtArr(1) As SldWorks.SketchPoint
        avPtArr(0) = oObject1
        avPtArr(1) = oObject2
        ' The relation type is passed as its integer value.
        AddRelationByType = oswSketchRelMan.AddRelation(avPtArr, CInt(swrelationtype))
    End Function
    ''' <summary>
    ''' Adds a relation between two segments. When a third segment is given, as the symmetric
    ''' relations in DrawSlotFeature do, it is added at index 2.
    ''' </summary>
    Private Function AddRelationByType(ByRef swrelationtype As SWConst.swConstraintType_e, ByRef oObject1 As SldWorks.SketchSegment, ByRef oObject2 As SldWorks.SketchSegment, Optional ByRef oObject3 As SldWorks.SketchSegment = Nothing) As SldWorks.SketchRelation
        Dim avSegArr(1) As SldWorks.SketchSegment
        avSegArr(0) = oObject1
        avSegArr(1) = oObject2
        If Not oObject3 Is Nothing Then
            ' The array grows to three slots only when the third segment is present.
            ReDim Preserve avSegArr(2)
            avSegArr(2) = oObject3
        End If
        AddRelationByType = oswSketchRelMan.AddRelation(avSegArr, CInt(swrelationtype))
    End Function

    ''' <summary>
    ''' This overload applies only HORIZONTAL, VERTICAL and FIXED, through the current selection. Other types
    ''' select the segment and add no relation. It always returns Nothing.
    ''' </summary>
    Private Function AddRelationByType(ByRef swrelationtype As SWConst.swConstraintType_e, ByRef oObject1 As SldWorks.SketchSegment) As SldWorks.SketchRelation
        ' Select(False) replaces the current selection, so the constraint applies to this segment
        ' alone.
        oObject1.Select(False)
        Select Case swrelationtype
            Case SWConst.swConstraintType_e.swConstraintType_HORIZONTAL : Model.SketchAddConstraints("sgHORIZONTAL2D")
            Case SWConst.swConstraintType_e.swConstraintType_VERTICAL : Model.SketchAddConstraints("sgVERTICAL2D")
            Case SWConst.swConstraintType_e.swConstraintType_FIXED : Model.SketchAddConstraints("sgFIXED")
        End Select
    End Function
    ''' <summary>
    ''' Late-bound overload: it builds an array of one to three objects, so points and segments can
    ''' be mixed.
    ''' </summary>
    Private Function AddRelationByType(ByRef swrelationtype As SWConst.swConstraintType_e, ByRef oObject1 As Object, Optional ByRef oObject2 As Object = Nothing, Optional ByRef oObject3 As Object = Nothing) As SldWorks.SketchRelation
        Dim avSegOrPtArr() As Object
        ' The array starts with one slot and grows only when the next optional argument is
        ' present.
        ReDim Preserve avSegOrPtArr(0)
        avSegOrPtArr(0) = oObject1
        If Not oObject2 Is Nothing Then
            ReDim Preserve avSegOrPtArr(1)
            avSegOrPtArr(1) = oObject2
        End If
        If Not oObject3 Is Nothing Then
            ReDim Preserve avSegOrPtArr(2)
            avSegOrPtArr(2) = oObject3
        End If
        AddRelationByType = oswSketchRelMan.AddRelation(avSegOrPtArr, CInt(swrelationtype))
    End Function
#End Region


    ''' <summary>
    ''' Works out which model axis maps onto the sketch's X axis. It starts from the sketch origin
    ''' in model space, adds one unit along X, then Y, then Z, and maps each point back into the
    ''' sketch. The first axis that lands on sketch X wins.
    ''' </summary>
    Private Function AxisToProject(ByRef oPlSketch As SldWorks.Sketch) As String

        Dim oPlaneLocation_MathPt_Coord(2) As Double
        Dim oPlaneLocation_MathPt As SldWorks.MathPoint
        Dim TransformPln As SldWorks.MathTransform


        'get Transform matrix
        TransformPln = oPlSketch.ModelToSketchTransform()

        'find the substracting factor
        oPlaneLocation_MathPt_Coord(0) = 0.0#
        oPlaneLocation_MathPt_Coord(1) = 0.0#
        oPlaneLocation_MathPt_Coord(2) = 0.0#

        ' The origin point (0,0,0) is the starting point for every probe.
        oPlaneLocation_MathPt = swMathUtil.CreatePoint(oPlaneLocation_MathPt_Coord)
        ' The inverse of the model-to-sketch transform gives the sketch origin in model space.
        oPlaneLocation_MathPt = oPlaneLocation_MathPt.MultiplyTransform(TransformPln.Inverse)

        ' A point one unit along model X from that origin is mapped back into sketch coordinates.
        oPlaneLocation_MathPt_Coord(0) = oPlaneLocation_MathPt.ArrayData(0) + 1.0#
        oPlaneLocation_MathPt_Coord(1) = oPlaneLocation_MathPt.ArrayData(1)
        oPlaneLocation_MathPt_Coord(2) = oPlaneLocation_MathPt.ArrayData(2)

        'substract the factor
        oPlaneLocation_MathPt.ArrayData = oPlaneLocation_MathPt_Coord
        ' Each probe's offset is removed straight after use, so the next probe starts from the
        ' origin again.
        oPlaneLocation_MathPt_Coord(0) = oPlaneLocation_MathPt_Coord(0) - 1.0#
        Dim oModelPt As SldWorks.MathPoint
        oModelPt = oPlaneLocation_MathPt.MultiplyTransform(TransformPln)

        ' A probe counts as a match when its mapped X exceeds 0.0001 in size and its Y is under
        ' 1e-7 in size, meaning the model axis lies along sketch X.
        If Abs(oModelPt.ArrayData(0)) > 0.0001 And Abs(oModelPt.ArrayData(1)) < 0.0000001 Then
            AxisToProject = "X"
        Else
            ' The Y and Z probes repeat the same test. If none of the three matches, the function
            ' returns Nothing.
            oPlaneLocation_MathPt_Coord(1) = oPlaneLocation_MathPt_Coord(1) + 1.0#
            oPlaneLocation_MathPt.ArrayData = oPlaneLocation_MathPt_Coord
            oPlaneLocation_MathPt_Coord(1) = oPlaneLocation_MathPt_Coord(1) - 1.0#
            oModelPt = oPlaneLocation_MathPt.MultiplyTransform(TransformPln)

            If Abs(oModelPt.ArrayData(0)) > 0.0001 And Abs(oModelPt.ArrayData(1)) < 0.0000001 Then
                AxisToProject = "Y"
            Else
                oPlaneLocation_MathPt_Coord(2) = oPlaneLocation_MathPt_Coord(2) + 1.0#
                oPlaneLocation_MathPt.ArrayData = oPlaneLocation_MathPt_Coord
                oPlaneLocation_MathPt_Coord(2) = oPlaneLocation_MathPt_Coord(2) - 1.0#
                oModelPt = oPlaneLocation_MathPt.MultiplyTransform(TransformPln)

                ' A Z match returns "Z", the last of the three probes.
                If Abs(oModelPt.ArrayData(0)) > 0.0001 And Abs(oModelPt.ArrayData(1)) < 0.0000001 Then
                    AxisToProject = "Z"
                End If
            End If
        End If
        oPlaneLocation_MathPt = Nothing
        TransformPln = Nothing
        oModelPt = Nothing
    End Function

    ''' <summary>
    ''' Selects two segments and adds a dimension whose text position is given in sketch
    ''' coordinates, then mapped to model space. Its text is set to 10 pt. It returns Nothing if the
    ''' host made no dimension.
    ''' </summary>
    Public Function CreateDimensionNew(ByRef oObj1 As SldWorks.SketchSegment, ByRef oObj2 As SldWorks.SketchSegment, ByVal X As Double, ByVal Y As Double, ByVal Z As Double, ByVal sketchToModeltransform As SldWorks.MathTransform, Optional ByRef IsHorizontal As Boolean = False) As SldWorks.DisplayDimension
        Dim coord(2) As Double
        Dim objTextFormat1 As SldWorks.TextFormat
        ' The first segment replaces the selection and the second is added to it.
        oObj1.Select4(False, swSeldata)
        oObj2.Select4(True, swSeldata)
        coord(0) = X
        coord(1) = Y
        coord(2) = Z
        Dim oSwModelPt As SldWorks.MathPoint
        oSwModelPt = swMathUtil.CreatePoint(coord)
        ' The transform passed in maps the text position from sketch to model, where AddDimension2
        ' expects it.
        oSwModelPt = oSwModelPt.MultiplyTransform(sketchToModeltransform)


        Dim objDangle As SldWorks.DisplayDimension
        If IsHorizontal = False Then
            objDangle = Model.AddDimension2(oSwModelPt.ArrayData(0), oSwModelPt.ArrayData(1), oSwModelPt.ArrayData(2))
        Else
            objDangle = Model.AddHorizontalDimension2(oSwModelPt.ArrayData(0), oSwModelPt.ArrayData(1), oSwModelPt.ArrayData(2))
        End If

        If Not objDangle Is Nothing Then
            Dim dimDAnnote As SldWorks.Annotation
            dimDAnnote = objDangle.GetAnnotation
            ' The format at index GetTextFormatCount is read, resized to 10 pt, and written back
            ' to the same index.
            objTextFormat1 = dimDAnnote.GetTextFormat(dimDAnnote.GetTextFormatCount)
            objTextFormat1.CharHeightInPts = 10
            dimDAnnote.SetTextFormat(dimDAnnote.GetTextFormatCount, False, objTextFormat1)

            CreateDimensionNew = objDangle
        End If
        objDangle = Nothing
        objTextFormat1 = Nothing
        oSwModelPt = Nothing

    End Function

    ''' <summary>
    ''' Point-based twin of the segment version, with the same placement, text size and Nothing
    ''' result.
    ''' </summary>
    Public Function CreateDimensionNew(ByRef oObj1 As SldWorks.SketchPoint, ByRef oObj2 As SldWorks.SketchPoint, ByVal X As Double, ByVal Y As Double, ByVal Z As Double, ByVal sketchToModeltransform As SldWorks.MathTransform, Optional ByRef IsHorizontal As Boolean = False) As SldWorks.DisplayDimension
        Dim coord(2) As Double
        Dim objTextFormat1 As SldWorks.TextFormat

        oObj1.Select4(False, swSeldata)

        oObj2.Select4(True, swSeldata)

        coord(0) = X
        coord(1) = Y
        coord(2) = Z
        Dim oSwModelPt As SldWorks.MathPoint
        oSwModelPt = swMathUtil.CreatePoint(coord)

        ' ModelPt location to MathPt location in the SketchPt
        oSwModelPt = oSwModelPt.MultiplyTransform(sketchToModeltransform)

        Dim objDangle As SldWorks.DisplayDimension
        If IsHorizontal = False Then
            objDangle = Model.AddDimension2(oSwModelPt.ArrayData(0), oSwModelPt.ArrayData(1), oSwModelPt.ArrayData(2))
        Else
            objDangle = Model.AddHorizontalDimension2(oSwModelPt.ArrayData(0), oSwModelPt.ArrayData(1), oSwModelPt.ArrayData(2))
        End If

        If objDangle IsNot Nothing Then
            Dim dimDAnnote As SldWorks.Annotation
            dimDAnnote = objDangle.GetAnnotation
            objTextFormat1 = dimDAnnote.GetTextFormat(dimDAnnote.GetTextFormatCount)
            objTextFormat1.CharHeightInPts = 10
            dimDAnnote.SetTextFormat(dimDAnnote.GetTextFormatCount, False, objTextFormat1)

            CreateDimensionNew = objDangle
        End If
        objDangle = Nothing
        objTextFormat1 = Nothing
        oSwModelPt = Nothing

    End Function

    ''' <summary>
    ''' Returns the start point moved one unit along the normalized vector. For start (0,0,0) and
    ''' vector (0,0,2), it returns (0,0,1).
    ''' </summary>
    Private Function GetPointPerToFace(ByVal oStartPoint As SldWorks.MathPoint, ByVal oNormVect As SldWorks.MathVector, ByRef dLength As Double) As SldWorks.MathPoint
        Dim UCPlaneNormal As SldWorks.MathVector


        UCPlaneNormal = oNormVect.Normalise()

        ' The point is turned into a vector, the unit vector is added, and the sum is turned back
        ' into a point.
        GetPointPerToFace = CType(CType(swMathUtil.CreateVector(oStartPoint.ArrayData), SldWorks.MathVector).Add(UCPlaneNormal), SldWorks.MathVector).ConvertToPoint()

        UCPlaneNormal = Nothing

    End Function
    ''' <summary>
    ''' Two points count as equal when each coordinate differs by under 0.0001. (0.00005, 1, 0)
    ''' equals (0, 1, 0).
    ''' </summary>
    Private Function IsPointsEqual(ByRef oPoint1 As SldWorks.MathPoint, ByRef oPoint2 As SldWorks.MathPoint) As Boolean
        If Math.Abs(oPoint1.ArrayData(0) - oPoint2.ArrayData(0)) < 0.0001 And Math.Abs(oPoint1.ArrayData(1) - oPoint2.ArrayData(1)) < 0.0001 And Math.Abs(oPoint1.ArrayData(2) - oPoint2.ArrayData(2)) < 0.0001 Then
            IsPointsEqual = True
        Else
            IsPointsEqual = False
        End If
    End Function

    ''' <summary>
    ''' Works like the point version of CreateDimensionNew, but the text is 14 pt bold, and the
    ''' result is not checked for Nothing.
    ''' </summary>
    Private Function CreateDimensionBold(ByRef oObj1 As SldWorks.SketchPoint, ByRef oObj2 As SldWorks.SketchPoint, ByVal X As Double, ByVal Y As Double, ByVal Z As Double, ByVal sketchToModeltransform As SldWorks.MathTransform) As SldWorks.DisplayDimension
        Dim coord(2) As Double
        oObj1.Select4(False, swSeldata)
        oObj2.Select4(True, swSeldata)
        coord(0) = X
        coord(1) = Y
        coord(2) = Z
        Dim oSwModelPt As SldWorks.MathPoint
        oSwModelPt = swMathUtil.CreatePoint(coord)

        ' ModelPt location to MathPt location in the SketchPt
        oSwModelPt = oSwModelPt.MultiplyTransform(sketchToModeltransform)

        Dim objDangle As SldWorks.DisplayDimension
        objDangle = Model.AddDimension2(oSwModelPt.ArrayData(0), oSwModelPt.ArrayData(1), oSwModelPt.ArrayData(2))
        Dim dimDAnnote As SldWorks.Annotation
        dimDAnnote = objDangle.GetAnnotation
        Dim objTextFormat1 As SldWorks.TextFormat
        objTextFormat1 = dimDAnnote.GetTextFormat(dimDAnnote.GetTextFormatCount)
        ' The text is 14 pt and bold, which sets it apart from the other profile dimensions.
        objTextFormat1.CharHeightInPts = 14
        objTextFormat1.Bold = True
        dimDAnnote.SetTextFormat(dimDAnnote.GetTextFormatCount, False, objTextFormat1)

        CreateDimensionBold = objDangle
        objDangle = Nothing
        objTextFormat1 = Nothing

        oSwModelPt = Nothing

    End Function


#Region "NAME CAVITY "
    ''' <summary>
    ''' Renames the revolve to the component ID. It returns False when the rename raises an error,
    ''' caught by Resume Next.
    ''' </summary>
    Private Function NameCavity(ByRef strCompId As String, ByRef strPortAppName As String, ByRef oCav As SldWorks.Feature, ByRef IsDataFromXML As Boolean) As Boolean
        'Set cavity feature name same as UNIQUE CABINET NAME
        'IMPORTANT
        'THIS IS VERY IMPORTANT SINCE IT WILL BE USED MANY OF THE SUBSEQUENT FUNCTIONS

        On Error Resume Next
        ' Both branches set the same name.
        If IsDataFromXML Then
            oCav.Name = strCompId
        Else
            oCav.Name = strCompId
        End If

        ' Err.Number tells whether the name assignment failed.
        If Err.Number <> 0 Then
            NameCavity = False
        Else
            NameCavity = True
        End If

    End Function

#End Region

#Region "Public function to get Cavity Axis"
    ''' <summary>
    ''' Returns the cavity's axis as an object: a reference axis, an edge or a sketch segment. The
    ''' result is True when one is found. A hole-wizard cavity is handled through its profile sketch
    ''' instead.
    ''' </summary>
    Private Function GetCavityAxis(ByRef oCavityFeat As SldWorks.Feature, ByRef oCylinderAxis As Object) As Boolean
        'Get cylindrical axis of the cavity feature
        On Error GoTo ErrHandler
        ' The type name is compared without regard to case.
        If oCavityFeat.GetTypeName.ToUpperInvariant = "AdvHoleWzd".ToUpperInvariant Then
            If GetCavityAxisForAdvHole(oApp, oCavityFeat, oCylinderAxis) = False Then
                Exit Function
            Else
                Return True
            End If
        End If
        ' For a revolve, the definition's selections must be accessed before its Axis can be read.
        ' Access is released again afterward.
        Dim oRevFeatData As SldWorks.RevolveFeatureData2
        oRevFeatData = oCavityFeat.GetDefinition()
        ' AccessSelections must come before Axis is read.
        oRevFeatData.AccessSelections(Model, Nothing)
        Dim revaxistype As Integer

        Dim objPolycurve As SldWorks.SketchSegment
        Dim objcptaxis As SldWorks.Entity

        ' Axis types 5, 1 and 10 are cast to a reference axis, an edge and a sketch segment. Any
        ' other type leaves the result Nothing and the function False.
        revaxistype = oRevFeatData.GetAxisType()

        ' The Select Case maps each supported axis type to its cast.
        Select Case revaxistype
            Case 5
                objcptaxis = CType(oRevFeatData.Axis, SldWorks.RefAxis)
                oCylinderAxis = objcptaxis
            Case 1
                objcptaxis = CType(oRevFeatData.Axis, SldWorks.Edge)
                oCylinderAxis = objcptaxis
            Case 10
                objPolycurve = CType(oRevFeatData.Axis, SldWorks.SketchSegment)
                oCylinderAxis = objPolycurve
        End Select

        ' True is returned only when one of the cases set an axis.
        If Not oCylinderAxis Is Nothing Then
            GetCavityAxis = True
        End If

        'release the selected Entity
        oRevFeatData.ReleaseSelectionAccess()
        oRevFeatData = Nothing
        objPolycurve = Nothing
        objcptaxis = Nothing

        Exit Function
' Errors are reported with their description, and the function returns False.
ErrHandler:
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "MDTools")
        Err.Clear()
        Exit Function

    End Function

#End Region

#Region "To Get the Cavity Axis When We Are Selecting The Face rather than RevolveAxis"
    ''' <summary>
    ''' Finds the first construction segment in the hole's profile sketch. It reads the profile from
    ''' the Model field, not from a parameter.
    ''' </summary>
    Public Function GetCavityAxisForAdvHole(ByRef oApp As SldWorks.SldWorks, ByVal oCavityFeat As SldWorks.Feature, ByRef oCylinderAxis As Object) As Boolean
        Dim ObjSldHole As New ASMLVR.CavityData(oApp, oCavityFeat, Nothing, SWConst.swLengthUnit_e.swMETER)

        ' The profile sketch is read only when the cavity data can be prepared.
        If ObjSldHole.PrepareCavityForRead Then
            Dim SketchName As String = ObjSldHole.GetProfileSketchName
            Dim objAdvSketch As SldWorks.Sketch
            'select the profile sketch and find its construction line
            objAdvSketch = CType(CType(Model, SldWorks.PartDoc).FeatureByName(SketchName), SldWorks.Feature).GetSpecificFeature

            Try
                ' Errors for each segment are swallowed, so one unreadable segment does not stop
                ' the search.
                For Each sketchsegment As SldWorks.SketchSegment In objAdvSketch.GetSketchSegments
                    Try
                        ' The first construction segment found becomes the axis.
                        If sketchsegment.ConstructionGeometry Then
                            oCylinderAxis = sketchsegment
                            Exit For
                        End If
                    Catch ex As Exception
                    End Try
                Next
            Catch ex As Exception
            End Try
        End If

        ' True is returned only when a construction segment was found.
        If Not oCylinderAxis Is Nothing Then
            GetCavityAxisForAdvHole = True
        End If
    End Function

#End Region

#Region "Get Transformation as per Location"
    ''' <summary>
    ''' Builds a transform from a face letter, A to F, each with fixed X and Y directions. The
    ''' caller's vector is the Z direction and Location is the translation, at scale 1. For "B", X
    ''' is (1,0,0) and Y is (0,1,0).
    ''' </summary>
    Public Function GetTransformationAsPerLocation(ByVal swApp As SldWorks.SldWorks, ByVal strFace As String, ByVal FaceNormalInverse As SldWorks.MathVector, ByVal Location As SldWorks.MathPoint) As SldWorks.MathTransform
        'Function for located the plane
        Dim oplaneXvector As SldWorks.MathVector
        Dim oplaneYvector As SldWorks.MathVector
        ' The letter is compared through UCaseN. Any other letter leaves both vectors Nothing.
        Select Case CommonFunctions.UCaseN(strFace)
            Case "A"
                oplaneXvector = Variables_functions.CreateVector(CType(swApp.GetMathUtility(), SldWorks.MathUtility), 1, 0, 0)
                oplaneYvector = Variables_functions.CreateVector(CType(swApp.GetMathUtility(), SldWorks.MathUtility), 0, 0, -1)
            Case "B"
                oplaneXvector = Variables_functions.CreateVector(CType(swApp.GetMathUtility(), SldWorks.MathUtility), 1, 0, 0)
                oplaneYvector = Variables_functions.CreateVector(CType(swApp.GetMathUtility(), SldWorks.MathUtility), 0, 1, 0)
            Case "C"
                oplaneXvector = Variables_functions.CreateVector(CType(swApp.GetMathUtility(), SldWorks.MathUtility), 1, 0, 0)
                oplaneYvector = Variables_functions.CreateVector(CType(swApp.GetMathUtility(), SldWorks.MathUtility), 0, 0, 1)
            Case "D"
                oplaneXvector = Variables_functions.CreateVector(CType(swApp.GetMathUtility(), SldWorks.MathUtility), 0, 0, 1)
                oplaneYvector = Variables_functions.CreateVector(CType(swApp.GetMathUtility(), SldWorks.MathUtility), 0, 1, 0)
            Case "E"
                oplaneXvector = Variables_functions.CreateVector(CType(swApp.GetMathUtility(), SldWorks.MathUtility), 0, 0, -1)
                oplaneYvector = Variables_functions.CreateVector(CType(swApp.GetMathUtility(), SldWorks.MathUtility), 0, 1, 0)
            Case "F"
                oplaneXvector = Variables_functions.CreateVector(CType(swApp.GetMathUtility(), SldWorks.MathUtility), -1, 0, 0)
                oplaneYvector = Variables_functions.CreateVector(CType(swApp.GetMathUtility(), SldWorks.MathUtility), 0, 1, 0)
        End Select

        ' ComposeTransform takes the X, Y and Z vectors, the translation vector and a scale of 1.
        GetTransformationAsPerLocation = CType(swApp.GetMathUtility(), SldWorks.MathUtility).ComposeTransform(oplaneXvector, oplaneYvector, FaceNormalInverse, CType(Location.ConvertToVector(), SldWorks.MathVector), 1)

    End Function
#End Region

    ''' <summary>
    ''' Wraps three coordinates in a math point from the shared math utility.
    ''' </summary>
    Private Function CreatePoint(ByVal X As Double, ByVal Y As Double, ByVal Z As Double) As SldWorks.MathPoint
        Dim coord(2) As Double
        coord(0) = X
        coord(1) = Y
        coord(2) = Z

        CreatePoint = swMathUtil.CreatePoint(coord)
    End Function

    ''' <summary>
    ''' Undoes the graphics, tree and database settings made at the start of DrawUndercutFeature,
    ''' and unlocks the document.
    ''' </summary>
    Private Sub RestoreGraphicsUpdate()
        swfeatmngr.EnableFeatureTree = True
        swfeatmngr.EnableFeatureTreeWindow = True
        Model.SetDisplayWhenAdded(True)
        Model.SetAddToDB(False)
        oModelview.SuppressWaitCursorDuringRedraw = True
        ' The document is unlocked before graphics updates are enabled.
        Model.UnLock()
        oModelview.EnableGraphicsUpdate = True
    End Sub

    ''' <summary>
    ''' Drops the application, document and manager references held in the fields.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()

        swMathUtil = Nothing
        swfeatmngr = Nothing
        oModelview = Nothing
        oswSketchRelMan = Nothing
        oApp = Nothing
        Model = Nothing
        swSelMgr = Nothing
        swSeldata = Nothing
        oUtility = Nothing
    End Sub

    ''' <summary>
    ''' The order matters. Model must be set before the selection manager, feature manager and view
    ''' are read from it. The resource manager must exist before the localized title is built.
    ''' </summary>
    Public Sub New(ByRef Value As SldWorks.SldWorks, ByRef oDocument As SldWorks.ModelDoc2, ByVal strAccessCode As String)

        'assigned application object to variable of Class
        oApp = Value
        ' The resource manager is created first, because the title on the next line reads from it.
        oResManager = New VestLocalization.ResManager()
        CavityLimitMsgTitle = "MDTools" & oResManager.GetString("EvalVersion")

        'INITIALIZE THE MATH UTILITY VARIABLE SINCE IT WILL BE USED MULTIPLE TIMES
        swMathUtil = CType(oApp.GetMathUtility(), SldWorks.MathUtility)

        'SET THE MODEL
        Model = oDocument

        'GET THE SELECTION MANAGER PROPERTY
        swSelMgr = CType(Model.SelectionManager, SldWorks.SelectionMgr)

        ' The feature manager and view are cached for the graphics toggles in the undercut path.
        swfeatmngr = Model.FeatureManager
        oModelview = CType(Model.ActiveView, SldWorks.ModelView)

        Dim objtempLayout As New VESTReadCavityData985.Extensions.classes.LayoutVariables(oApp, Model)
        ' The length unit is read from the layout settings for this document.
        LengthUnit = objtempLayout.getMDToolsUnitOfMeasurement(oApp, Model, True)
        objtempLayout = Nothing
        oUtility = New VESTReadCavityData985.Extensions.classes.Utility

        ' AccessCode is stored last and checked by every gated entry point.
        AccessCode = strAccessCode

    End Sub
    ''' <summary>
    ''' Ties the slot sketch's first point to the parent selection sketch's first point. It adds a
    ''' horizontal and a vertical dimension between them. When either dimension cannot be added, it
    ''' adds the matching points constraint instead.
    ''' </summary>
    Private Sub ConstrainCavity(ByVal oSketch As SldWorks.Sketch, ByVal oParentCavityData As VESTReadCavityData985.Extensions.classes.CavityData)
        Dim swSketchSplSPt As SldWorks.SketchPoint
        Dim swSketchSplSPt2 As SldWorks.Sketch = Nothing
        Dim swSelectData As SldWorks.SelectData
        Dim swDcampdim As SldWorks.DisplayDimension
        Dim swSketchArcEP As SldWorks.SketchPoint
        swSketchSplSPt = Nothing
        swSketchSplSPt2 = Nothing
        ' Nothing happens when no sketch is passed.
        If Not oSketch Is Nothing Then
            'get parent sketch base
            oParentCavityData.GetCavitySelectionSketch(swSketchSplSPt2)

            ' The first point of each sketch is the one that gets dimensioned.
            swSketchSplSPt = swSketchSplSPt2.GetSketchPoints()(0)
            swSketchArcEP = oSketch.GetSketchPoints()(0)
            CType(oSketch, SldWorks.Feature).Select2(False, 0)

            ' A new select data is made for each pair of selections.
            swSelectData = swSelMgr.CreateSelectData
            swSketchArcEP.Select4(False, swSelectData)
            swSketchSplSPt.Select4(True, swSelectData)
            ' The text is placed at the midpoint of the two points.
            swDcampdim = Model.AddHorizontalDimension2((swSketchArcEP.X + swSketchSplSPt.X) / 2, (swSketchArcEP.Y + swSketchSplSPt.Y) / 2, (swSketchArcEP.Z + swSketchSplSPt.Z) / 2)
            ' When no horizontal dimension is made, the pair is selected again and given the
            ' vertical-points constraint.
            If swDcampdim Is Nothing Then
                swSketchArcEP.Select4(False, swSelectData)
                swSketchSplSPt.Select4(True, swSelectData)
                Model.SketchAddConstraints("sgVERTPOINTS")
            End If

            swSelectData = swSelMgr.CreateSelectData
            swSketchArcEP.Select4(False, swSelectData)
            swSketchSplSPt.Select4(True, swSelectData)
            ' The vertical dimension follows the same rule, falling back to the horizontal-points
            ' constraint.
            swDcampdim = Model.AddVerticalDimension2((swSketchArcEP.X + swSketchSplSPt.X) / 2, (swSketchArcEP.Y + swSketchSplSPt.Y) / 2, (swSketchArcEP.Z + swSketchSplSPt.Z) / 2)

            ' This is the fallback for a vertical dimension that could not be made.
            If swDcampdim Is Nothing Then
                swSketchArcEP.Select4(False, swSelectData)
                swSketchSplSPt.Select4(True, swSelectData)
                Model.SketchAddConstraints("sgHORIZPOINTS")
            End If
        End If
        swSketchArcEP = Nothing
        swSketchSplSPt = Nothing
        swSketchSplSPt2 = Nothing
        swSelectData = Nothing
    End Sub
End Class
