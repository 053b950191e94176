Imports VelviNex
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Partial Public Class CavityXSectionControl
	Inherits UserControl
	''' <summary>
	''' Outline stroked without fill over the filled areas; Draw and DrawCavity rebuild it on every
	''' call, and ShowCenterLine draws nothing while it is still Nothing.
	''' </summary>
	Private cavityOutline As XSectionControlCavity
	''' <summary>
	''' The undercut that edits and the concentric checkbox act on; set by GetOptionalUCInfo
	''' and DrawTopViewOfUndercut.
	''' </summary>
	Private _Undercut As CUnderCut
	''' <summary>
	''' Set by DisplayDimensionUC when a sun cavity's LS depth lies below the top of the undercut's
	''' parent port; DimensionUC then measures the undercut depth upwards from the LS step, and
	''' UpdateUCDimension subtracts a typed depth from the LS circle depth instead of adding it.
	''' Only EraseDrawing clears it.
	''' </summary>
	Dim IsUCAboveLS As Boolean = False
	''' <summary>
	''' True until DrawWithUndercuts first computes a scale for the undercut top view; afterwards
	''' the existing scaleFactor is kept, so redraws made while editing keep the same zoom. No shown
	''' code sets it back to True.
	''' </summary>
	Dim IsUCFirstTime As Boolean = True
	''' <summary>
	''' Set by DrawUndercuts when the undercut chosen for the top view had its depth multiplied by
	''' toleranceInStep12Depth; DimensionUC applies the same factor to the depth dimension's end
	''' point and clears the flag, so the dimension meets the drawn undercut.
	''' </summary>
	Dim IsToleranceRequired As Boolean = False
	'''<summary>
	''' Clears the cavity section drawing.
	'''</summary>
	Public Sub EraseDrawing()
		drawingSurface.Children.Clear()
		Utility.dimensions.Clear()
		' Reset the ID from which the programmatically generated drawing attributes start
		Utility.dimensionValueID = 1
		' DisplayDimensionUC only ever sets this flag, so it is cleared here to let the next
		' drawing decide it afresh.
		IsUCAboveLS = False
	End Sub

	''' <summary>
	''' Pixels per drawing unit from the last scale calculation; the same kind of value
	''' DrawUndercutTopView takes as CavityPreviewScaleFactor.
	''' </summary>
	Public ReadOnly Property GetScaleFactor() As Double
		Get
			Return scaleFactor
		End Get
	End Property


	'''<summary>
	''' Draws the cavity section.
	'''</summary>
	Public Sub Draw()
		' Cleared here so only edits made after this drawing make the update handlers raise
		' NeedsRefresh.
		refreshRequired = False
		If _cavityToDraw Is Nothing Then
			Throw New System.ArgumentNullException("CavityToDraw")
		End If

		' Both copies start from the cavity, discarding any shortening from an earlier scale
		' calculation; only geometryForRendering is altered later, so dimension values read from
		' actualGeometry stay real.
		actualGeometry = New CavityGeometry(_cavityToDraw)
		geometryForRendering = New CavityGeometry(_cavityToDraw)
		' Used only for measuring: it feeds CalculateScaleFactor and GetAABBForDimensioning, and
		' is built with -1 and no break symbol.
		cavityForBoundingBox = New XSectionControlCavity(geometryForRendering, _showPlugProfile, -1, False)
		' Must run before the outline and dead area are built, because it may shorten
		' geometryForRendering's step 12 or step 0 and set drawBreakSymbol, which those shapes
		' take at construction.
		CalculateScaleFactor()

		' For sun cavities with the LS label on, the outline is given the LS circle number instead
		' of -1, plus a horizontal centerline at that step's depth running from the axis to its
		' left wall.
		If _showLSLabel And _cavityToDraw.IsSunCavity Then
			cavityOutline = New XSectionControlCavity(geometryForRendering, _showPlugProfile, _cavityToDraw.LSCircleNumber, drawBreakSymbol)
			' X goes to minus half the LS step diameter, so a step of diameter 1.0 at depth 1.5
			' gives a line from (0, 1.5) to (-0.5, 1.5).
			Dim lsDiaCenterline As New CenterLine(New Point(0, geometryForRendering.GetStepDepthFromTop(_cavityToDraw.LSCircleNumber)), New Point(-Parse(geometryForRendering(_cavityToDraw.LSCircleNumber)) / 2, geometryForRendering.GetStepDepthFromTop(_cavityToDraw.LSCircleNumber)), 18)
			cavityOutline.AddChild(lsDiaCenterline, False)

		Else
			cavityOutline = New XSectionControlCavity(geometryForRendering, _showPlugProfile, -1, drawBreakSymbol)
		End If

		' Same profile as the outline but filled with the dead area colour and drawn first, so
		' port fills and the stroked outline lie over it; like the other section shapes it sits at
		' the horizontal centre, topBottomMargin pixels down.
		Dim deadArea As New XSectionControlCavity(geometryForRendering, _showPlugProfile, -1, drawBreakSymbol)
		deadArea.Location = New Point(_width / 2, topBottomMargin)
		deadArea.Stroke = Brushes.Black
		deadArea.Fill = (New SolidColorBrush(_deadAreaColor))
		deadArea.PlugFill = Nothing
		deadArea.ScaleFactor = scaleFactor
		deadArea.Draw(Me.drawingSurface, wcs)

		Dim portNumber As Short
		Dim isPortAtBottom As Boolean
		Dim portDepth As Double
		Dim netname As String
		' Ports are numbered from 1. Each port's depth is measured from the cavity top: 0 for
		' "DH", the insertion depth plus step 0's depth from top for "PORT", otherwise the port
		' depth plus step 0's depth; e.g. port depth 2.0 with step 0 depth 0.25 gives 2.25.
		For portNumber = 1 To _cavityToDraw.NumberOfPorts
			If _cavityToDraw.GetIsBottomPort(portNumber) Then
				isPortAtBottom = True
			Else
				isPortAtBottom = False
			End If
			' If the port is a bottom facing port, the port is represented by a shallow counter bore
			If _cavityToDraw.CavityType.ToUpper().Trim() = "DH" Then
				portDepth = 0
			ElseIf _cavityToDraw.CavityType.ToUpper().Trim() = "PORT" Then
				portDepth = Parse(_cavityToDraw.InsertionDepth)
				portDepth = portDepth + geometryForRendering.GetStepDepthFromTop(0)
			Else
				portDepth = Parse(_cavityToDraw.GetPortDepth(portNumber)) + Parse(geometryForRendering.StepDepth(0))
			End If
			' Maps the real depth into the drawing when step 12 has been shortened; without it,
			' ports below the break would sit too deep.
			ProportionallyAdjustDepth(portDepth)
			' Netname can be warning message like No port assigned
			Dim portColor As New Color()
			' A new Color has every channel, alpha included, at zero, so alpha is set to keep the
			' net colour opaque.
			portColor.A = 255
			' Pick the right color and netname for the port, if none available, use the default
			If Not _nets Is Nothing AndAlso _nets.Length >= portNumber Then
				netname = _nets(portNumber - 1).Netname
				portColor.R = Utility.GetColorComponent(_nets(portNumber - 1).Netcolor, Utility.ColorComponentEnum.Red)
				portColor.G = Utility.GetColorComponent(_nets(portNumber - 1).Netcolor, Utility.ColorComponentEnum.Green)
				portColor.B = Utility.GetColorComponent(_nets(portNumber - 1).Netcolor, Utility.ColorComponentEnum.Blue)
			Else
				netname = ""
				portColor = _workingAreaColor
			End If
			' Lets the port's dimension text boxes send lost-focus edits to UpdateDimension.
			Dim dimensionHandler As New System.Windows.Input.KeyboardFocusChangedEventHandler(AddressOf UpdateDimension)
			Dim portToDraw As New CavityPort(actualGeometry, geometryForRendering, Parse(_cavityToDraw.GetPortDia(portNumber)), portDepth, isPortAtBottom, _showPlugProfile, netname, portNumber, drawBreakSymbol, _showNetName, _showPortName, True, dimensionHandler)
			portToDraw.Location = New Point(_width / 2, topBottomMargin)
			portToDraw.Fill = New SolidColorBrush(portColor)
			portToDraw.ScaleFactor = scaleFactor
			portToDraw.Draw(Me.drawingSurface, Me.wcs)
		Next

		' The surface line is drawn before the outline, and for sun cavities
		' DrawCavityAboveManifoldSurface then paints in the background colour over the port fills.
		If _showManifoldSurface = True Then
			DrawManifoldSurface()
			DrawCavityAboveManifoldSurface()
		End If

		' Fill is Nothing so the outline only strokes edges over the fills drawn before it.
		cavityOutline.Location = New Point(_width / 2, topBottomMargin)
		cavityOutline.ScaleFactor = scaleFactor
		cavityOutline.Fill = Nothing
		cavityOutline.Stroke = Brushes.Black

		' The axis centerline runs from the top to the cavity bottom, lengthened by the plug shift
		' when the plug profile is shown so it spans the shifted cavity.
		Dim cavityLowerEnd As New Point(0, 0)
		cavityLowerEnd.X = 0
		If _showPlugProfile Then
			cavityLowerEnd.Y = geometryForRendering.GetCavityHeight() + geometryForRendering.ShiftDueToPlug
		Else
			cavityLowerEnd.Y = geometryForRendering.GetCavityHeight()
		End If
		Dim cavityCenterline As New CenterLine(New Point(0, 0), cavityLowerEnd, 5)
		cavityOutline.AddChild(cavityCenterline, False)
		cavityOutline.Draw(Me.drawingSurface, Me.wcs)

		' Dimensions queued by the Dimension* methods before this call are rendered last so they
		' sit over the outline; each keeps the scale and positions current when it was created.
		For Each item As Dimension In Utility.dimensions
			item.Draw(Me.drawingSurface, Me.wcs)
		Next

		' Set focus to the appropriate text box if needed.
		For Each item As UIElement In drawingSurface.Children
			' Redrawing replaces every text box, so the one whose Tag matches
			' Utility.focusToSetToID, recorded by the update handlers or SetFocusToTextBox, gets
			' keyboard focus back.
			If TypeOf item Is TextBox Then
				Dim arrowedTextbox As TextBox = CType(item, TextBox)
				If CInt(arrowedTextbox.Tag) = Utility.focusToSetToID Then
					arrowedTextbox.Focus()
				End If
			End If
		Next
	End Sub

	''' <summary>
	''' Set True by the scale routines when they shorten step 12 of geometryForRendering; it is
	''' passed to the outline, dead area and port shapes and enables ProportionallyAdjustDepth, and
	''' is cleared by UpdateDimension and the ShowPlugProfile and CavityToDraw setters.
	''' </summary>
	Dim drawBreakSymbol As Boolean = False
	''' <summary>
	''' Ratio of the shortened to the real distance from step 0 (or the LS step for sun cavities)
	''' down to step 12; 1 means no shortening. For step 0 at depth 1 and step 12 at 10 shortened to
	''' 4 it is (4 - 1) / (10 - 1) = 0.333, and DrawUndercuts and DimensionUC multiply undercut
	''' depths by it.
	''' </summary>
	Dim toleranceInStep12Depth As Double = 1
	''' <summary>
	''' These fields hold the last DrawWithUndercuts arguments so ReloadUCWithCavity can repeat the
	''' same drawing after an edit or a checkbox change.
	''' </summary>
	Dim _DrawMandatoryUC As Boolean
	Dim _DrawOptionalUC As Boolean
	Dim _UndercutColl As Collection
	Dim _ShowCenterlineForMandatoryUC As Boolean = True
	Dim _ShowCenterlineForOptionalUC As Boolean = False
	''' <summary>
	''' One-based position in the whole undercut collection, mandatory entries included, of the
	''' undercut shown in top view and dimensioned.
	''' </summary>
	Dim _UndercutIndexForShowingTopView As Short = 1
	Dim _ShowTopViewofcavity As Boolean = False
	Dim _IsUCReadOnlyDim As Boolean = True
	''' <summary>
	''' Last non-concentric offset, restored when the concentric box is unchecked; UpdateUCDimension
	''' also keeps it in step with typed offsets.
	''' </summary>
	Dim _UCoffset As Double = 0
	''' <summary>
	''' Substituted for zero lengths and offsets so dimensions and lines are not built with a zero
	''' extent.
	''' </summary>
	Dim ZeroTolerence As Double = 0.000000000001

	''' <summary>
	''' Draws the cavity section and its undercuts, optionally with a top view of one optional
	''' undercut above it. Unlike Draw it builds the geometries only when they are missing, so a
	''' step already shortened by an earlier scale calculation stays shortened. With a top view, the
	''' first call computes a scale that includes the top view, and SideMargin becomes the downward
	''' shift DrawUndercuts applies to make room for it.
	''' </summary>
	Public Sub DrawWithUndercuts(ByVal DrawMandatoryUC As Boolean, ByVal DrawOptionalUC As Boolean, ByVal UndercutColl As Collection, Optional ByVal ShowCenterlineForMandatoryUC As Boolean = True, Optional ByVal ShowCenterlineForOptionalUC As Boolean = False, Optional ByVal UndercutIndexForShowingTopView As Short = 1, Optional ByVal ShowTopViewofcavity As Boolean = False, Optional ByVal IsUCReadOnlyDim As Boolean = True)
		refreshRequired = False
		Me._UndercutColl = UndercutColl
		' Below code used by Redraw method for redraw the control
		StoreUCsValuesForRedraw(DrawMandatoryUC, DrawOptionalUC, Me._UndercutColl, ShowCenterlineForMandatoryUC, ShowCenterlineForOptionalUC, UndercutIndexForShowingTopView, ShowTopViewofcavity, IsUCReadOnlyDim)

		Dim UndercutStepIndex As Short
		Dim UndercutDia As Double, UndercutOffet As Double
		Dim UndercutEndDepth As Double
		Dim MarginFromCavity As Double = 0

		If _cavityToDraw Is Nothing Then
			Throw New System.ArgumentNullException("CavityToDraw")
		End If

		Dim IsConcentric As Boolean
		Dim SideMargin As Double = 0

		If actualGeometry Is Nothing Then
			actualGeometry = New CavityGeometry(_cavityToDraw)
		End If
		If geometryForRendering Is Nothing Then
			geometryForRendering = New CavityGeometry(_cavityToDraw)
		End If
		' Rebuilt from the current rendering geometry so bounding boxes used for scale and
		' dimension placement match any shortening already applied.
		cavityForBoundingBox = New XSectionControlCavity(geometryForRendering, _showPlugProfile, -1, False)


		' GetOptionalUCInfo returns False when no optional undercut sits at the requested index;
		' then neither the scale nor SideMargin changes and the section is drawn at the existing
		' scale with no shift.
		If ShowTopViewofcavity = True Then
			If GetOptionalUCInfo(Me._UndercutColl, UndercutStepIndex, UndercutDia, UndercutEndDepth, UndercutOffet, IsConcentric, UndercutIndexForShowingTopView) Then
				Dim StepDia As Double = Parse(geometryForRendering(UndercutStepIndex))
				' The gap between section and top view is one length unit in INCH units and 25.4
				' otherwise, one inch expressed in millimetres.
				If units = "INCH" Then
					MarginFromCavity = 1
				Else
					MarginFromCavity = 25.4
				End If

				' All three branches compute the scale the same way; they differ only in
				' SideMargin, which uses the undercut diameter for an offset undercut and the
				' larger of undercut and step diameter for a concentric one. E.g. diameter 1.2,
				' gap 1 and scale 50 give a shift of (1.2 + 1) * 50 = 110 pixels.
				If IsConcentric = False Then
					If IsUCFirstTime = True Then
						CalculateScaleFactorIncludingUndercutTopView(StepDia, UndercutDia, UndercutEndDepth, UndercutOffet, MarginFromCavity)
						IsUCFirstTime = False
					End If
					SideMargin = (UndercutDia + MarginFromCavity) * scaleFactor
				Else
					If UndercutDia > StepDia Then
						If IsUCFirstTime = True Then
							CalculateScaleFactorIncludingUndercutTopView(StepDia, UndercutDia, UndercutEndDepth, UndercutOffet, MarginFromCavity)
							IsUCFirstTime = False
						End If
						SideMargin = (UndercutDia + MarginFromCavity) * scaleFactor
					Else
						If IsUCFirstTime = True Then
							CalculateScaleFactorIncludingUndercutTopView(StepDia, UndercutDia, UndercutEndDepth, UndercutOffet, MarginFromCavity)
							IsUCFirstTime = False
						End If
						SideMargin = (StepDia + MarginFromCavity) * scaleFactor
					End If
				End If
			End If


		Else
			' Without a top view the plain fit is used, which may shorten the rendering geometry.
			CalculateScaleFactor()
		End If

		' Order matters: DrawCavity lays down the section, then DrawUndercuts paints undercuts
		' over it and, for a top view, shifts every existing canvas child down.
		DrawCavity(actualGeometry, geometryForRendering, cavityForBoundingBox, ShowTopViewofcavity)
		DrawUndercuts(DrawMandatoryUC, DrawOptionalUC, Me._UndercutColl, ShowCenterlineForMandatoryUC, ShowCenterlineForOptionalUC, UndercutIndexForShowingTopView, SideMargin, MarginFromCavity, ShowTopViewofcavity, IsUCReadOnlyDim)

	End Sub
	''' <summary>
	''' Draws the undercut top view only.This is used for managing undercut tool command
	''' </summary>
	''' <param name="DrawMandatoryUC"></param>
	''' <param name="DrawOptionalUC"></param>
	''' <param name="UndercutColl"></param>
	''' <param name="ShowCenterlineForUC"></param>
	''' <param name="ShowCenterlineForCavity"></param>
	''' <param name="UndercutIndexForShowingTopView"></param>
	''' <param name="CavityPreviewScaleFactor"></param>
	Public Sub DrawUndercutTopView(ByVal DrawMandatoryUC As Boolean, ByVal DrawOptionalUC As Boolean, ByVal UndercutColl As Collection, Optional ByVal ShowCenterlineForUC As Boolean = True, Optional ByVal ShowCenterlineForCavity As Boolean = False, Optional ByVal UndercutIndexForShowingTopView As Short = 1, Optional ByVal CavityPreviewScaleFactor As Double = 1, Optional ByVal IsUCReadOnlyDim As Boolean = False)
		refreshRequired = False

		Dim TopShift As Double = 0
		If Me._cavityToDraw Is Nothing Then
			Throw New System.ArgumentNullException("CavityToDraw")
		End If
		scaleFactor = CavityPreviewScaleFactor
		actualGeometry = New CavityGeometry(_cavityToDraw)

		ShowTopViewOfUndercut(DrawMandatoryUC, DrawOptionalUC, UndercutColl, ShowCenterlineForUC, ShowCenterlineForCavity, UndercutIndexForShowingTopView, TopShift, IsUCReadOnlyDim)
	End Sub

	Dim actualGeometry As CavityGeometry
	Dim geometryForRendering As CavityGeometry
	''' <summary>
	''' Pixel margins: 40 above and below the drawing, 55 on each side, subtracted from the control
	''' size when fitting the scale.
	''' </summary>
	Const topBottomMargin As Double = 40
	Const leftRightMargin As Double = 55
	Dim cavityForBoundingBox As XSectionControlCavity
	''' <summary>
	''' Same layering as Draw, but without rebuilding geometry or recomputing the scale, so the
	''' caller's scale and any shortening are kept; IsForUCCommand swaps the manifold line for the
	''' DrawManifoldSurfaceForUC variant, and the ports are built with False where Draw passes True.
	''' </summary>
	Private Sub DrawCavity(ByVal actualGeometry As CavityGeometry, ByVal geometryForRendering As CavityGeometry, ByVal cavityForBoundingBox As XSectionControlCavity, Optional ByVal IsForUCCommand As Boolean = False)
		If _showLSLabel And _cavityToDraw.IsSunCavity Then
			cavityOutline = New XSectionControlCavity(geometryForRendering, _showPlugProfile, _cavityToDraw.LSCircleNumber, drawBreakSymbol)
			Dim lsDiaCenterline As New CenterLine(New Point(0, geometryForRendering.GetStepDepthFromTop(_cavityToDraw.LSCircleNumber)), New Point(-Parse(geometryForRendering(_cavityToDraw.LSCircleNumber)) / 2, geometryForRendering.GetStepDepthFromTop(_cavityToDraw.LSCircleNumber)), 18)
			cavityOutline.AddChild(lsDiaCenterline, False)
		Else
			cavityOutline = New XSectionControlCavity(geometryForRendering, _showPlugProfile, -1, drawBreakSymbol)
		End If

		Dim deadArea As New XSectionControlCavity(geometryForRendering, _showPlugProfile, -1, drawBreakSymbol)
		deadArea.Location = New Point(_width / 2, topBottomMargin)
		deadArea.Stroke = Brushes.Black
		deadArea.Fill = (New SolidColorBrush(_deadAreaColor))
		deadArea.PlugFill = Nothing
		deadArea.ScaleFactor = scaleFactor
		deadArea.Draw(Me.drawingSurface, wcs)

		Dim portNumber As Short
		Dim isPortAtBottom As Boolean
		Dim portDepth As Double
		Dim netname As String
		For portNumber = 1 To _cavityToDraw.NumberOfPorts
			If _cavityToDraw.GetIsBottomPort(portNumber) Then
				isPortAtBottom = True
			Else
				isPortAtBottom = False
			End If
			' If the port is a bottom facing port, the port is represented by a shallow counter bore
			If _cavityToDraw.CavityType.ToUpper().Trim() = "DH" Then
				portDepth = 0
			ElseIf _cavityToDraw.CavityType.ToUpper().Trim() = "PORT" Then
				portDepth = Parse(_cavityToDraw.InsertionDepth)
				portDepth = portDepth + geometryForRendering.GetStepDepthFromTop(0)
			Else
				portDepth = Parse(_cavityToDraw.GetPortDepth(portNumber)) + Parse(geometryForRendering.StepDepth(0))
			End If
			ProportionallyAdjustDepth(portDepth)
			' Netname can be warning message like No port assigned
			Dim portColor As New Color()
			portColor.A = 255
			' Pick the right color and netname for the port, if none available, use the default
			If Not _nets Is Nothing AndAlso _nets.Length >= portNumber Then
				netname = _nets(portNumber - 1).Netname
				portColor.R = Utility.GetColorComponent(_nets(portNumber - 1).Netcolor, Utility.ColorComponentEnum.Red)
				portColor.G = Utility.GetColorComponent(_nets(portNumber - 1).Netcolor, Utility.ColorComponentEnum.Green)
				portColor.B = Utility.GetColorComponent(_nets(portNumber - 1).Netcolor, Utility.ColorComponentEnum.Blue)
			Else
				netname = ""
				portColor = _workingAreaColor
			End If
			Dim dimensionHandler As New System.Windows.Input.KeyboardFocusChangedEventHandler(AddressOf UpdateDimension)
			Dim portToDraw As New CavityPort(actualGeometry, geometryForRendering, Parse(_cavityToDraw.GetPortDia(portNumber)), portDepth, isPortAtBottom, _showPlugProfile, netname, portNumber, drawBreakSymbol, _showNetName, _showPortName, False, dimensionHandler)
			portToDraw.Location = New Point(_width / 2, topBottomMargin)
			portToDraw.Fill = New SolidColorBrush(portColor)
			portToDraw.ScaleFactor = scaleFactor
			portToDraw.Draw(Me.drawingSurface, Me.wcs)
		Next

		If _showManifoldSurface = True Then
			If IsForUCCommand = False Then
				DrawManifoldSurface()
			Else
				DrawManifoldSurfaceForUC()
			End If
			DrawCavityAboveManifoldSurface()
		End If

		cavityOutline.Location = New Point(_width / 2, topBottomMargin)
		cavityOutline.ScaleFactor = scaleFactor
		cavityOutline.Fill = Nothing
		cavityOutline.Stroke = Brushes.Black

		Dim cavityLowerEnd As New Point(0, 0)
		cavityLowerEnd.X = 0
		If _showPlugProfile Then
			cavityLowerEnd.Y = geometryForRendering.GetCavityHeight() + geometryForRendering.ShiftDueToPlug
		Else
			cavityLowerEnd.Y = geometryForRendering.GetCavityHeight()
		End If
		Dim cavityCenterline As New CenterLine(New Point(0, 0), cavityLowerEnd, 5)
		cavityOutline.AddChild(cavityCenterline, False)
		cavityOutline.Draw(Me.drawingSurface, Me.wcs)

		For Each item As Dimension In Utility.dimensions
			item.Draw(Me.drawingSurface, Me.wcs)
		Next

		' Set focus to the appropriate text box if needed.
		For Each item As UIElement In drawingSurface.Children
			If TypeOf item Is TextBox Then
				Dim arrowedTextbox As TextBox = CType(item, TextBox)
				If CInt(arrowedTextbox.Tag) = Utility.focusToSetToID Then
					arrowedTextbox.Focus()
				End If
			End If
		Next
	End Sub
	''' <summary>
	''' Paints mandatory (built-in) undercuts first and records each one's parent port in Free10, -1
	''' when none, then optional ones, whose depth is pulled up by toleranceInStep12Depth below a
	''' step-12 break. Afterwards it adds port centerlines, the depth and height dimensions of the
	''' chosen undercut and, when requested, the shifted top view with its concentric checkbox.
	''' ShowPortCenterLineForUC and DisplayDimensionUC skip undercuts whose Free10 is blank.
	''' </summary>
	Private Sub DrawUndercuts(ByVal DrawMandatoryUC As Boolean, ByVal DrawOptionalUC As Boolean, ByVal UndercutColl As Collection, Optional ByVal IsCenterlineForMandatoryUC As Boolean = True, Optional ByVal IsCenterlineForOptionalUC As Boolean = False, Optional ByVal UndercutIndexForShowingTopView As Short = 1, Optional ByVal topShiftValue As Double = 0, Optional ByVal MarginFromCavity As Double = 0, Optional ByVal IsShowTopViewOfUC As Boolean = False, Optional ByVal IsUCReadOnlyDim As Boolean = True)
		Dim IsCenterlineAdded As Boolean
		Dim UndercutIndex As Short = 1
		For Each UC As CUnderCut In UndercutColl
			If UC.IsBuiltInCavity = True And DrawMandatoryUC = True Then
				Dim port As Short = GetParentCavityPortIndexofUC(_cavityToDraw, UC.Depth, UC.Height)
				Dim ucColor As Color
				If port > 0 Then
					ucColor = GetUCNetColor(port)
					UC.Free10 = port
				Else
					ucColor = GetUCNetColor(-1)
					UC.Free10 = -1
				End If

				DrawUndercut(UC.Diameter, UC.Depth, UC.Height, UC.OffsetDistance, ucColor)
				IsCenterlineAdded = True
			End If
		Next
		' IsCenterlineAdded reflects only the mandatory pass at this point, so an extra axis
		' centerline is drawn over the undercut fills only when a built-in undercut was painted.
		ShowCenterLine(IsCenterlineAdded)
		' Cleared before the optional pass so only the undercut at the top-view index can set it.
		IsToleranceRequired = False
		' Counts every collection entry, mandatory ones included, matching the numbering used by
		' DisplayDimensionUC and the top-view loop.
		Dim UCIndexInColl As Short = 0
		For Each UC As CUnderCut In UndercutColl
			UCIndexInColl = UCIndexInColl + 1
			If DrawOptionalUC = True And UC.IsBuiltInCavity = False Then
				Dim port As Short = GetParentCavityPortIndexofUC(_cavityToDraw, UC.Depth, UC.Height)
				Dim ucColor As Color
				If port > 0 Then
					ucColor = GetUCNetColor(port)
				Else
					ucColor = GetUCNetColor(-1)
				End If
				Dim UC_Depth As Double = UC.Depth
				' Below a break the drawn depth is scaled when the top of the step preceding 12
				' lies at or above the scaled depth; with factor 0.333, depth 6 and that step
				' starting at 1.5, 1.5 <= 2.0 so the undercut is drawn at depth 2.0.
				If drawBreakSymbol = True Then
					Dim StepIndex As Short = geometryForRendering.GetPreviousExistingStep(12)
					Dim TopStartDepth As Double = geometryForRendering.GetStepDepthFromTop(StepIndex)
					If TopStartDepth <= UC_Depth * toleranceInStep12Depth Then
						UC_Depth = UC_Depth * toleranceInStep12Depth
						' Flags DimensionUC to scale the same way, but only for the undercut it
						' will dimension.
						If UCIndexInColl = UndercutIndexForShowingTopView Then IsToleranceRequired = True
					End If
				End If
				DrawUndercut(UC.Diameter, UC_Depth, UC.Height, UC.OffsetDistance, ucColor)
				IsCenterlineAdded = True
			End If
		Next

		' Drawn after the fills so centerlines and dimensions sit on top; DisplayDimensionUC is
		' given True, so only optional undercuts are dimensioned.
		ShowPortCenterLineForUC(IsCenterlineAdded, IsCenterlineForMandatoryUC, IsCenterlineForOptionalUC, UndercutColl, _showPlugProfile)
		DisplayDimensionUC(UndercutIndexForShowingTopView, True, UndercutColl, _showPlugProfile, IsUCReadOnlyDim)

		' Canvas.GetTop yields NaN for children never given a top, which is treated as 0; every
		' child, dimension text boxes included, moves down by the shift so the top view fits
		' above, e.g. a child at 40 moves to 150 for a shift of 110.
		If IsShowTopViewOfUC = True Then
			If topShiftValue > 0 Then
				For Each item As UIElement In drawingSurface.Children
					If Not item Is Nothing Then
						Dim top As Double = Canvas.GetTop(item)
						If Double.IsNaN(top) Then top = 0
						top = top + topShiftValue
						Canvas.SetTop(item, top)
					End If
				Next
			End If


			' The checkbox is created at (10, 30 + shift) and AddCheckBox lifts it by twice its
			' height, so a shift of 110 puts it at y = 100; it starts checked when the offset is
			' 0. The top view then receives the shift minus the top margin.
			For Each UC As CUnderCut In UndercutColl
				If DrawOptionalUC = True And UC.IsBuiltInCavity = False Then
					If UndercutIndex = UndercutIndexForShowingTopView Then
						Dim lastusedpoint As Point() = New Point() {New Point((10), (30 + topShiftValue))}
						chkIsConcentric = AddCheckBox(lastusedpoint(0), "ChkConcentric", CBool(IIf(UC.OffsetDistance = 0, True, False)))
						DrawTopViewOfUndercut(UC, _showPlugProfile, scaleFactor, IsShowTopViewOfUC, True, IsUCReadOnlyDim, (topShiftValue - topBottomMargin))
					End If
				End If
				UndercutIndex = UndercutIndex + 1
			Next

		End If
		' Text boxes already at top padding 1.4 keep it and all others get 1.5.
		For Each item As UIElement In drawingSurface.Children
			If TypeOf item Is TextBox Then
				Dim arrowedTextbox As TextBox = CType(item, TextBox)
				If arrowedTextbox.Padding.Top <> 1.4 Then
					arrowedTextbox.Padding = New Thickness(0, 1.5, 0, 0)
				End If
			End If
		Next
	End Sub
	''' <summary>
	''' For bottom port, input value should be 0
	''' </summary>
	''' <param name="CavityData"></param>
	''' <param name="UCDepth"></param>
	''' <param name="UCHeight"></param>
	''' <param name="nDecimalDepth"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetParentCavityPortIndexofUC(ByVal CavityData As Cavity, ByVal UCDepth As Double, ByVal UCHeight As Double, Optional ByVal nDecimalDepth As Short = 4) As Short
		Dim iPortIndex As Short = -1
		If CavityData.CavityType.ToUpper() = "CV".ToUpper Then
			For Port As Short = 1 To CavityData.NumberOfPorts

				If CavityData.GetPortDia(Port) <> "" And CavityData.GetPortDia(Port) <> "0" And CavityData.GetPortDia(Port) <> String.Empty Then
					Dim PortTopLocation As Double = CavityData.GetPortDepth(Port) - (CavityData.GetPortDia(Port) / 2)
					Dim PortEndLocation As Double = CavityData.GetPortDepth(Port) + (CavityData.GetPortDia(Port) / 2)

					'only location for undercut or cylindrical step.Bottom location of cylindrical step doesn't put effect for undercut. 

					'Subcase 1 :When UC Start before PortTopLocation 
					If UCDepth >= PortTopLocation And UCDepth <= PortEndLocation Or (UCDepth + UCHeight) >= PortTopLocation And (UCDepth + UCHeight) <= PortEndLocation Then
						iPortIndex = Port
						Exit For
					ElseIf UCDepth <= PortTopLocation And (UCDepth + UCHeight) > PortEndLocation Then
						iPortIndex = Port
						Exit For
					End If
				Else
					' A port with a blank or "0" diameter matches once the undercut end reaches
					' its depth.
					Dim PortBottom As Double = CavityData.GetPortDepth(Port)
					If UCDepth + UCHeight >= PortBottom Then
						iPortIndex = Port
						Exit For
					End If
				End If
			Next

		ElseIf CavityData.CavityType.ToUpper() = "PORT".ToUpper Then
			Dim iportDepth As Double
			' For "PORT" cavities a blank insertion depth returns port 1 at once; otherwise port 1
			' matches when the insertion depth is at or above the undercut start or the undercut
			' end passes it.
			If CavityData.InsertionDepth.Trim <> "" Then
				iportDepth = CavityData.InsertionDepth
			Else
				iportDepth = CavityData.Circle0Depth
				iPortIndex = 1
				GoTo EndOfFunction
			End If
			If iportDepth <= UCDepth Or (UCDepth + UCHeight > iportDepth) Then
				iPortIndex = 1
			End If
		ElseIf CavityData.CavityType.ToUpper() = "DH".ToUpper Then
			' "DH" cavities report port 1 regardless of the undercut.
			iPortIndex = 1
		End If
EndOfFunction:
		Return iPortIndex
	End Function
	''' <summary>
	''' Draws the top view of the undercut at the given one-based collection index, counting every
	''' entry. The kind filter allows mandatory undercuts when asked, but DrawTopViewOfUndercut acts
	''' only on undercuts that are not built in, and the ByRef flag it sets is a local that is
	''' discarded.
	''' </summary>
	Public Sub ShowTopViewOfUndercut(ByVal TopViewOfMandatoryUC As Boolean, ByVal TopViewOfOptionalUC As Boolean, ByVal UndercutColl As Collection, Optional ByVal IsCenterlineForMandatoryUC As Boolean = True, Optional ByVal IsCenterlineForOptionalUC As Boolean = False, Optional ByVal UndercutIndexForShowingTopView As Short = 1, Optional ByVal topShiftValue As Double = 0, Optional ByVal IsDimensionReadOnly As Boolean = False)
		Dim IsTopviewDrawn As Boolean = False
		Dim UndercutIndex As Short = 1

		For Each UC As CUnderCut In UndercutColl
			' And binds tighter than Or, so this reads (optional and optional views on) or
			' (built-in and mandatory views on).
			If TopViewOfOptionalUC = True And UC.IsBuiltInCavity = False Or TopViewOfMandatoryUC = True And UC.IsBuiltInCavity = True Then
				If UndercutIndex = UndercutIndexForShowingTopView Then
					DrawTopViewOfUndercut(UC, _showPlugProfile, scaleFactor, IsTopviewDrawn, True, IsDimensionReadOnly, (topShiftValue - topBottomMargin))
				End If

			End If
			UndercutIndex = UndercutIndex + 1
		Next
		TextAlignmentOfTextBox(drawingSurface)
	End Sub

	''' <summary>
	''' Sets top padding 1.4 on each text box on the canvas not already at 1.4.
	''' </summary>
	Private Sub TextAlignmentOfTextBox(ByVal drawingSurface As System.Windows.Controls.Canvas)
		For Each item As UIElement In drawingSurface.Children
			If TypeOf item Is TextBox Then
				Dim arrowedTextbox As TextBox = CType(item, TextBox)
				If arrowedTextbox.Padding.Top <> 1.4 Then
					arrowedTextbox.Padding = New Thickness(0, 1.4, 0, 0)
				End If
			End If
		Next
	End Sub
	''' <summary>
	''' Dimensions the optional undercut at the given one-based index, counting every entry, but
	''' only when Free10 holds a parent port. For sun cavities IsUCAboveLS is set when the LS depth
	''' exceeds the port's top edge: port depth 2 and diameter 0.5 put that edge at 1.75, so an LS
	''' depth of 1.9 sets it.
	''' </summary>
	Public Sub DisplayDimensionUC(ByVal DimensioningUCIndex As Short, ByVal ShowForOptionalUndercut As Boolean, ByVal UndercutColl As Collection, ByVal ParentCavityIsPlug As Boolean, Optional ByVal IsReadOnlyDim As Boolean = True)
		Dim CurrentUCIndex As Short = 1
		For Each UC As CUnderCut In UndercutColl

			If UC.IsBuiltInCavity = False And ShowForOptionalUndercut = True And DimensioningUCIndex = CurrentUCIndex Then 'Optional Undercut
				If UC.Free10.Trim <> "" Then
					Dim UCDepthFromPorTop As Double = UC.Depth
					Dim UCTotalHeight As Double = UC.Height
					Dim UCDia As Double = UC.Diameter
					Dim UCOffset As Double = UC.OffsetDistance
					If _cavityToDraw.IsSunCavity Then
						If UC.Free10 > 0 AndAlso _cavityToDraw.LSDepth > _cavityToDraw.GetPortDepth(UC.Free10) - _cavityToDraw.GetPortDia(Math.Abs(CShort(UC.Free10))) / 2 Then
							IsUCAboveLS = True
						End If
						' Subtracted so the dimension shows depth from the LS circle; for an
						' undercut above that circle the result is negative, and DimensionUC uses
						' its absolute value.
						UCDepthFromPorTop = UCDepthFromPorTop - _cavityToDraw.GetCircleDepth(_cavityToDraw.LSCircleNumber)
					End If
					DimensionUC(UCDepthFromPorTop, UCTotalHeight, UCDia, UCOffset, IsReadOnlyDim, IsUCAboveLS)
				End If
			End If
			CurrentUCIndex = CurrentUCIndex + 1

		Next
	End Sub
	''' <summary>
	''' Draws two vertical dimensions straight onto the canvas instead of queueing them: the
	''' undercut depth on the left, from the reference level to the undercut start, and the undercut
	''' height on the right, chained from the depth's end point. The reference is the LS step when
	''' sun-cavity depths are shown from LS, near zero for "DH" and otherwise step 0's depth from
	''' top; both edit through UpdateUCDimension.
	''' </summary>
	Private Sub DimensionUC(ByVal UCDepth As Double, ByVal UCHeight As Double, ByVal UCDiameter As Double, ByVal UCOffset As Double, Optional ByVal readOnlyDimension As Boolean = True, Optional ByVal IsUCISBeforeLS As Boolean = False)


		Dim IdentifyingNameVrtdimBottom As String
		Dim dimensionVrtdimBottom As Dimension
		Dim fromVrtdimTop As New System.Windows.Point()
		Dim toVrtdimBottom As New System.Windows.Point()

		' The shown depth is rounded to four decimals and made positive; UCDepth itself keeps its
		' sign for positioning.
		Dim UndercutAbsoluteDepth As Double = Math.Round(System.Math.Abs(UCDepth), 4)
		Dim UndercutAbsoluteHeight As Double = System.Math.Abs(UCHeight)

		' A zero depth would give a zero-length dimension, so both the position and the shown
		' value use ZeroTolerence.
		If UCDepth = 0 Then
			UCDepth = ZeroTolerence
			UndercutAbsoluteDepth = ZeroTolerence
		End If
		If _showDimensionFromLS = True And _cavityToDraw.IsSunCavity = True Then
			fromVrtdimTop.X = Parse(geometryForRendering(_cavityToDraw.LSCircleNumber)) / 2
			' An undercut above the LS step is measured upwards, so the end point lies at the LS
			' depth minus the undercut depth.
			If IsUCISBeforeLS = True Then
				fromVrtdimTop.Y = geometryForRendering.GetStepDepthFromTop(_cavityToDraw.LSCircleNumber)
				toVrtdimBottom.Y = fromVrtdimTop.Y - UndercutAbsoluteDepth
				If IsToleranceRequired = True Then
					toVrtdimBottom.Y = fromVrtdimTop.Y - (UndercutAbsoluteDepth * toleranceInStep12Depth)
					IsToleranceRequired = False
				End If
			Else

				fromVrtdimTop.Y = geometryForRendering.GetStepDepthFromTop(_cavityToDraw.LSCircleNumber)
				toVrtdimBottom.Y = fromVrtdimTop.Y + UndercutAbsoluteDepth
				If IsToleranceRequired = True Then
					toVrtdimBottom.Y = (UndercutAbsoluteDepth * toleranceInStep12Depth) + fromVrtdimTop.Y
					IsToleranceRequired = False
				End If
			End If

		Else

			fromVrtdimTop.X = Parse(geometryForRendering(0)) / 2
			If _cavityToDraw.CavityType.ToUpper() = "DH" Then
				fromVrtdimTop.Y = ZeroTolerence
			Else
				fromVrtdimTop.Y = geometryForRendering.GetStepDepthFromTop(0)
			End If
			' E.g. undercut depth 1.5 below step 0 at 0.25 puts the end at 1.75; with the
			' tolerance flag and factor 0.5 it becomes 1.0.
			toVrtdimBottom.Y = UCDepth + fromVrtdimTop.Y
			If IsToleranceRequired = True Then
				toVrtdimBottom.Y = (UCDepth * toleranceInStep12Depth) + fromVrtdimTop.Y
				IsToleranceRequired = False
			End If
		End If
		' Built from the cavity's extent; the adjustments below widen it for "DH" and "PORT"
		' cavities.
		Dim boundingbox As AxisAlignedBoundingBox = GetAABBForDimensioning()


		' The depth dimension ends at offset plus diameter; offset 0.2 and diameter 0.6 give X =
		' 0.8.
		toVrtdimBottom.X = UCOffset + UCDiameter
		If _cavityToDraw.CavityType.ToUpper() = "DH" Then
			boundingbox.MinX = boundingbox.MinX - UCDiameter / 4
		ElseIf _cavityToDraw.CavityType.ToUpper() = "PORT" Then
			boundingbox.MinX = boundingbox.MinX - UCDiameter / 4
		End If
		IdentifyingNameVrtdimBottom = "UndercutDepth"
		If _showDimensionFromLS = True And _cavityToDraw.IsSunCavity = True Then
			IdentifyingNameVrtdimBottom = IdentifyingNameVrtdimBottom & "FromLS"
		End If
		' Only the start point passes through ProportionallyAdjustDepth; the end point's
		' shortening comes from the tolerance branches above. Both points then move down by the
		' plug shift when the plug profile is shown.
		ProportionallyAdjustDepth(fromVrtdimTop.Y)
		If _showPlugProfile Then
			fromVrtdimTop.Y = fromVrtdimTop.Y + geometryForRendering.ShiftDueToPlug
			toVrtdimBottom.Y = toVrtdimBottom.Y + geometryForRendering.ShiftDueToPlug
		End If
		dimensionVrtdimBottom = New Dimension(UndercutAbsoluteDepth, Dimension.DimensionType.Vertical, fromVrtdimTop, toVrtdimBottom, boundingbox, Dimension.Side.Left, readOnlyDimension, IdentifyingNameVrtdimBottom, New System.Windows.Input.KeyboardFocusChangedEventHandler(AddressOf UpdateUCDimension))
		dimensionVrtdimBottom.Stroke = Brushes.Black
		dimensionVrtdimBottom.Location = New Point(_width / 2, topBottomMargin)
		dimensionVrtdimBottom.ScaleFactor = scaleFactor
		dimensionVrtdimBottom.Draw(Me.drawingSurface, Me.wcs)


		' A zero height is swapped for ZeroTolerence so the second dimension has length; its shown
		' value still comes from the absolute height taken earlier.
		If UCHeight = 0 Then UCHeight = ZeroTolerence
		IdentifyingNameVrtdimBottom = "UndercutHeight"
		fromVrtdimTop = toVrtdimBottom
		' The height dimension starts where the depth dimension ended; an end at 2.0 with height
		' 0.3 and factor 1 gives 2.3, and UndercutHeightScaleFactor keeps it in step with the
		' height DrawUndercut paints.
		toVrtdimBottom.Y = fromVrtdimTop.Y + UCHeight * UndercutHeightScaleFactor
		' The offset is compared after rounding to six decimals, so tiny offsets count as
		' concentric here. For "DH" with diameter 0.6 and offset 0.2 the end X is 0.8 and the box
		' widens by 0.5.
		If Math.Round(UCOffset, 6) <> 0 Then
			If _cavityToDraw.CavityType.ToUpper() = "DH" Then
				toVrtdimBottom.X = UCDiameter + UCOffset
				boundingbox.MaxX = boundingbox.MaxX + UCOffset + (UCDiameter / 2)
			ElseIf _cavityToDraw.CavityType.ToUpper() = "PORT" Then
				toVrtdimBottom.X = UCDiameter - (UCDiameter / 3) + UCOffset
				boundingbox.MaxX = boundingbox.MaxX + (UCDiameter / 3)
			Else
				toVrtdimBottom.X = UCDiameter / 2 + UCOffset
			End If
		Else
			If _cavityToDraw.CavityType.ToUpper() = "DH" Or _cavityToDraw.CavityType.ToUpper() = "PORT" Then
				toVrtdimBottom.X = UCDiameter / 2
				boundingbox.MaxX = boundingbox.MaxX + (UCDiameter / 4)

			Else
				toVrtdimBottom.X = UCDiameter / 2 + UCOffset

			End If
		End If
		dimensionVrtdimBottom = New Dimension(UndercutAbsoluteHeight, Dimension.DimensionType.Vertical, fromVrtdimTop, toVrtdimBottom, boundingbox, Dimension.Side.Right, readOnlyDimension, IdentifyingNameVrtdimBottom, New System.Windows.Input.KeyboardFocusChangedEventHandler(AddressOf UpdateUCDimension))
		dimensionVrtdimBottom.Stroke = Brushes.Black
		dimensionVrtdimBottom.Location = New Point(_width / 2, topBottomMargin)
		dimensionVrtdimBottom.ScaleFactor = scaleFactor
		dimensionVrtdimBottom.Draw(Me.drawingSurface, Me.wcs)
	End Sub
	''' <summary>
	''' Draws the top view: a black circle with crosshair for the cavity step at the undercut's
	''' depth and a blue one for the undercut moved sideways by its offset, both centred at y = 40 +
	''' shift / 3. It stores the undercut in _Undercut for later edits and, when asked, adds an
	''' offset dimension unless the concentric box is checked, and a diameter dimension. Built-in
	''' undercuts are not drawn.
	''' </summary>
	Private Sub DrawTopViewOfUndercut(ByVal oUndercut As CUnderCut, ByVal ParentCavityIsPlug As Boolean, ByVal scaleFactor As Double, ByRef TopViewDispalyed As Boolean, Optional ByVal IsDrawDimensionForUC As Boolean = False, Optional ByVal readOnlyDimension As Boolean = True, Optional ByVal topShiftValue As Double = 0)

		If oUndercut.IsBuiltInCavity = False Then 'Optional Undercut
			_Undercut = oUndercut
			Dim UCDepthFromPorTop As Double = oUndercut.Depth
			Dim UCTotalHeight As Double = oUndercut.Height
			' Holds the radius, half the diameter, which DrawTopView expects.
			Dim UCDia As Double = oUndercut.Diameter / 2
			Dim UCOffset As Double = oUndercut.OffsetDistance
			' Fixed at 0, so cosine terms are 1, sine terms 0 and each angle test below takes its
			' first branch.
			Dim AngleOfRotation As Double = 0
			Dim UCDepthFromCircleTop As Double
			' For "DH" cavities the depth stays 0, so the top view uses the step found at the top.
			If _cavityToDraw.CavityType.ToUpper().Trim() <> "DH" Then
				UCDepthFromCircleTop = UCDepthFromPorTop + Parse(_cavityToDraw.GetCircleDepth(0))
			End If

			' Subtracted only when the LS depth does not exceed the port's top edge, matching the
			' test in DisplayDimensionUC.
			If _cavityToDraw.IsSunCavity = True Then
				If oUndercut.Free10.Trim <> "" AndAlso (oUndercut.Free10 > 0) Then

					If Not _cavityToDraw.LSDepth > _cavityToDraw.GetPortDepth(oUndercut.Free10) - _cavityToDraw.GetPortDia(oUndercut.Free10) / 2 Then
						Dim LSCircleNo As Short = _cavityToDraw.LSCircleNumber
						UCDepthFromCircleTop = UCDepthFromCircleTop - Parse(_cavityToDraw.GetCircleDepth(LSCircleNo))
					End If
				End If
			End If
			ProportionallyAdjustDepth(UCDepthFromCircleTop)
			TopViewDispalyed = True
			' When no step contains the depth, step 12 is used if present; otherwise the loop runs
			' from 11 down to 1 and keeps overwriting, ending on the smallest existing step
			' number, e.g. 2 when steps 2 and 5 exist.
			Dim StepIndex As Short = geometryForRendering.GetStepNumberAtDepth(UCDepthFromCircleTop)
			If StepIndex = -1 Then
				If geometryForRendering.StepExists(12) Then
					StepIndex = 12
				Else
					Dim index As Short = 11
					While index >= 1

						If geometryForRendering.StepExists(index) Then
							StepIndex = index
						End If
						index = index - 1
					End While

				End If
			End If
			' Also a radius despite its name.
			Dim StepDiameter As Double = Parse(geometryForRendering(StepIndex)) / 2
			' With the shift of 70 that DrawUndercuts passes for a 110-pixel side margin, the
			' centre lies at 40 + 70 / 3 ≈ 63.3.
			Dim stepTopView As New Point(_width / 2, (topBottomMargin + topShiftValue / 3))
			DrawTopView(StepDiameter, stepTopView, scaleFactor, True)

			' The undercut circle's centre moves right by the offset in pixels; offset 0.4 at
			' scale 50 moves it 20 pixels.
			Dim UndercutTopview As New Point(_width / 2 + UCOffset * scaleFactor * Math.Cos(DegreesToRadians(AngleOfRotation)), (topBottomMargin + topShiftValue / 3))
			DrawTopView(UCDia, UndercutTopview, scaleFactor, False)

			If IsDrawDimensionForUC = True Then
				Dim boundingbox As AxisAlignedBoundingBox = GetAABBForDimensioning()

				Dim fromPointForOffset As New Point()
				fromPointForOffset.X = 0
				fromPointForOffset.Y = 0
				Dim toPointForOffset As New Point()
				toPointForOffset.X = UCOffset * Math.Cos(DegreesToRadians(AngleOfRotation))
				toPointForOffset.Y = UCOffset * Math.Sin(DegreesToRadians(AngleOfRotation))
				' The offset dimension is skipped while the checkbox is checked or when none was
				' created.
				If Not chkIsConcentric Is Nothing Then
					If Not chkIsConcentric.IsChecked Then
						' A zero offset is replaced so the dimension still has length.
						If toPointForOffset.X = 0 And toPointForOffset.Y = 0 Then
							toPointForOffset.X = ZeroTolerence
							toPointForOffset.Y = ZeroTolerence
						End If
						ProportionallyAdjustDepth(toPointForOffset.X)
						ProportionallyAdjustDepth(toPointForOffset.Y)
						Dim Identifyingname As String = "UndercutOffset"
						Dim OffsetHandler As New System.Windows.Input.KeyboardFocusChangedEventHandler(AddressOf UpdateUCDimension)
						Dim dimensiontype As Dimension.DimensionType
						Dim side As Dimension.Side
						If AngleOfRotation >= 0 And AngleOfRotation < 45 Then
							dimensiontype = Dimension.DimensionType.Horizontal
							side = Dimension.Side.Top
						Else
							dimensiontype = Dimension.DimensionType.Vertical
							side = Dimension.Side.Right
						End If
						Dim offsetDim As New Dimension(UCOffset, dimensiontype, fromPointForOffset, toPointForOffset, boundingbox, side, readOnlyDimension, Identifyingname, OffsetHandler)
						offsetDim.Stroke = Brushes.Black
						offsetDim.Location = New Point(_width / 2 - 10 * Math.Sin(DegreesToRadians(AngleOfRotation)), topBottomMargin)
						offsetDim.ScaleFactor = scaleFactor
						offsetDim.Draw(Me.drawingSurface, Me.wcs)
					End If
				End If
				' The diameter line crosses the undercut circle at 315 degrees; for radius 0.5 it
				' runs from (0.354, -0.354) to (-0.354, 0.354). The value shown is the full
				' diameter.
				Dim diameterHandle As Double = 45
				If UCDia = 0 Then UCDia = ZeroTolerence
				Dim fromPoint As New Point()
				fromPoint.X = UCDia * Math.Cos(DegreesToRadians(AngleOfRotation + 360 - diameterHandle))
				fromPoint.Y = UCDia * Math.Sin(DegreesToRadians(AngleOfRotation + 360 - diameterHandle))
				Dim toPoint As New Point()
				toPoint.X = -UCDia * Math.Cos(DegreesToRadians(AngleOfRotation + 360 - diameterHandle))
				toPoint.Y = -UCDia * Math.Sin(DegreesToRadians(AngleOfRotation + 360 - diameterHandle))
				Dim updatedidentifiername As String = "UndercutDiameter"
				Dim DiameterHandler As New System.Windows.Input.KeyboardFocusChangedEventHandler(AddressOf UpdateUCDimension)
				Dim updatedDimensiontype As Dimension.DimensionType
				Dim updatedSide As Dimension.Side
				If AngleOfRotation >= 0 And AngleOfRotation < 45 Then
					updatedDimensiontype = Dimension.DimensionType.Vertical
					updatedSide = Dimension.Side.Right
				Else
					updatedDimensiontype = Dimension.DimensionType.Vertical
					updatedSide = Dimension.Side.Left

				End If
				Dim diameterDim As Dimension = New Dimension(oUndercut.Diameter, updatedDimensiontype, fromPoint, toPoint, boundingbox, updatedSide, readOnlyDimension, updatedidentifiername, DiameterHandler, Nothing, True)
				diameterDim.Stroke = Brushes.Black
				' Placed at the undercut circle's centre so the diameter line crosses that circle.
				diameterDim.Location = New Point(_width / 2 + UCOffset * scaleFactor * Math.Cos(DegreesToRadians(AngleOfRotation)), topBottomMargin + (topShiftValue / 3))
				diameterDim.ScaleFactor = scaleFactor
				diameterDim.Draw(Me.drawingSurface, Me.wcs)
			End If
		End If
	End Sub

	''' <summary>
	''' Divides by 180 / π; 45 degrees gives about 0.785.
	''' </summary>
	Private Function DegreesToRadians(ByVal degrees As Double) As Double
		Return degrees / (180.0 / Math.PI)
	End Function
	Private Function GetStepTopViewBoundingBox(ByVal StepRadius As Double, ByVal PreviewPoint As Point, ByVal scaleFactor As Double) As AxisAlignedBoundingBox
		Dim retBoundingBox As New AxisAlignedBoundingBox
		Dim fromPoint As New Point(0, -StepRadius)
		Dim toPoint As New Point(0, StepRadius)
		Dim Verticalcenterline As New CenterLine(fromPoint, toPoint, 5)
		Verticalcenterline.Location = PreviewPoint
		Verticalcenterline.Stroke = Brushes.Blue
		Verticalcenterline.ScaleFactor = scaleFactor
		Dim boundingbox1 As AxisAlignedBoundingBox = Verticalcenterline.GetAxisAlignedBoundingBox()

		fromPoint = New Point(-StepRadius, 0)
		toPoint = New Point(StepRadius, 0)
		Dim Horizontalcenterline As New CenterLine(fromPoint, toPoint, 5)
		Horizontalcenterline.Location = PreviewPoint
		Horizontalcenterline.Stroke = Brushes.Black
		Horizontalcenterline.ScaleFactor = scaleFactor
		Dim boundingbox2 As AxisAlignedBoundingBox = Verticalcenterline.GetAxisAlignedBoundingBox()


		Dim maxBoundingbox As AxisAlignedBoundingBox = GetMaximumBoundingBox(boundingbox1, boundingbox2)
		Dim stepEllipse As New Ellipse(PreviewPoint, StepRadius * 2 * scaleFactor)
		stepEllipse.Location = PreviewPoint
		stepEllipse.ScaleFactor = scaleFactor
		stepEllipse.Stroke = Brushes.Black

		Dim boundingbox3 As AxisAlignedBoundingBox = Verticalcenterline.GetAxisAlignedBoundingBox()
		maxBoundingbox = GetMaximumBoundingBox(maxBoundingbox, boundingbox3)

		Return retBoundingBox
	End Function
	''' <summary>
	''' Returns a new box spanning both inputs; (0..2, 0..1) with (-1..1, 0.5..3) gives (-1..2,
	''' 0..3). The arguments are only read.
	''' </summary>
	Public Function GetMaximumBoundingBox(ByRef ShapeBoundingBox1 As AxisAlignedBoundingBox, ByRef ShapeBoundingBox2 As AxisAlignedBoundingBox) As AxisAlignedBoundingBox
		Dim MaxBoundingBox As New AxisAlignedBoundingBox()
		MaxBoundingBox.MinX = ShapeBoundingBox1.MinX
		MaxBoundingBox.MaxX = ShapeBoundingBox1.MaxX
		MaxBoundingBox.MinY = ShapeBoundingBox1.MinY
		MaxBoundingBox.MaxY = ShapeBoundingBox1.MaxY

		If ShapeBoundingBox2.MinX < ShapeBoundingBox1.MinX Then
			MaxBoundingBox.MinX = ShapeBoundingBox2.MinX
		End If
		If ShapeBoundingBox2.MaxX > ShapeBoundingBox1.MaxX Then
			MaxBoundingBox.MaxX = ShapeBoundingBox2.MaxX
		End If
		If ShapeBoundingBox2.MinY < ShapeBoundingBox1.MinY Then
			MaxBoundingBox.MinY = ShapeBoundingBox2.MinY
		End If
		If ShapeBoundingBox2.MaxY > ShapeBoundingBox1.MaxY Then
			MaxBoundingBox.MaxY = ShapeBoundingBox2.MaxY
		End If
		Return MaxBoundingBox
	End Function
	''' <summary>
	''' Draws a crosshair of two centerlines, each twice the radius long, and a circle, all centred
	''' on PreviewPoint; black for the cavity step, blue for the undercut.
	''' </summary>
	Private Sub DrawTopView(ByVal StepRadius As Double, ByVal PreviewPoint As Point, ByVal scaleFactor As Double, Optional ByVal ForCavity As Boolean = True)
		Dim fromPoint As New Point(0, -StepRadius)
		Dim toPoint As New Point(0, StepRadius)
		Dim Verticalcenterline As New CenterLine(fromPoint, toPoint, 5)
		Verticalcenterline.Location = PreviewPoint
		If ForCavity = True Then
			Verticalcenterline.Stroke = Brushes.Black
		Else
			Verticalcenterline.Stroke = Brushes.Blue
		End If

		Verticalcenterline.ScaleFactor = scaleFactor
		Verticalcenterline.Draw(Me.drawingSurface, wcs)

		fromPoint = New Point(-StepRadius, 0)
		toPoint = New Point(StepRadius, 0)
		Dim Horizontalcenterline As New CenterLine(fromPoint, toPoint, 5)
		Horizontalcenterline.Location = PreviewPoint
		If ForCavity = True Then
			Horizontalcenterline.Stroke = Brushes.Black
		Else
			Horizontalcenterline.Stroke = Brushes.Blue
		End If
		Horizontalcenterline.ScaleFactor = scaleFactor
		Horizontalcenterline.Draw(Me.drawingSurface, wcs)

		Dim topViewEllipse As New Ellipse(PreviewPoint, StepRadius * 2 * scaleFactor)
		If ForCavity = True Then
			topViewEllipse.Stroke = Brushes.Black
		Else
			topViewEllipse.Stroke = Brushes.Blue
		End If
		topViewEllipse.Location = PreviewPoint
		topViewEllipse.ScaleFactor = scaleFactor
		topViewEllipse.Draw(Me.drawingSurface, wcs)
	End Sub
	'public events
	Public Event NeedsRefresh()
	''' <summary>
	''' Carries the zero-based net index of the edited port.
	''' </summary>
	Public Event NetnameChanged(ByRef index As Integer)
	''' <summary>
	''' Raised only for the spot-face and drill diameter text boxes, with the text box's Name.
	''' </summary>
	Public Event DimensionGainedKeyboardFocus(ByVal dimensionName As String)
	''' <summary>
	''' UpdateUCDimension raises it with an empty value for invalid input and with the typed text
	''' after a change.
	''' </summary>
	Public Event DimensionLostKeyboardFocus(ByVal dimensionName As String, ByVal dimensionValue As String)
	''' <summary>
	''' Receives the checkbox state seen before the click toggled it.
	''' </summary>
	Public Event ConcentricCheckboxChecked(ByVal IsChecked As Boolean)
	''' <summary>
	''' Set by the Update helpers only when a value actually changed; UpdateDimension raises
	''' NeedsRefresh when it is set, and UpdateUCDimension redraws itself instead.
	''' </summary>
	Dim refreshRequired As Boolean 'Redraw the Control in IU

	''' <summary>
	''' Declared WithEvents so the Checked and Unchecked handlers follow whichever checkbox
	''' DrawUndercuts last assigned.
	''' </summary>
	Private WithEvents chkIsConcentric As System.Windows.Controls.CheckBox

	''' <summary>
	''' Draws a separate axis centerline straight onto the canvas after undercut fills so it stays
	''' visible; its location is lowered by the plug shift when the plug profile is shown.
	''' </summary>
	Private Sub ShowCenterLine(ByVal IsShowCenterLine As Boolean)
		If IsShowCenterLine = True Then
			If Not cavityOutline Is Nothing Then
				Dim cavityLowerEnd As New Point()
				cavityLowerEnd.X = 0
				Dim shiftToAdd As Double = 0
				If _showPlugProfile = True Then
					cavityLowerEnd.Y = geometryForRendering.GetCavityHeight() + geometryForRendering.ShiftDueToPlug
					shiftToAdd = geometryForRendering.ShiftDueToPlug
				Else
					cavityLowerEnd.Y = geometryForRendering.GetCavityHeight()
					shiftToAdd = 0
				End If
				Dim cavityCenterline As New CenterLine(New Point(0, 0), cavityLowerEnd, 5)
				cavityCenterline.Location = New Point(_width / 2, shiftToAdd + topBottomMargin)
				cavityCenterline.ScaleFactor = scaleFactor
				cavityCenterline.Stroke = Brushes.Black
				cavityCenterline.Draw(drawingSurface, wcs)
			End If
		End If
	End Sub
	''' <summary>
	''' For each enabled undercut with a known parent port, draws a horizontal centerline at the
	''' port depth when that depth falls inside the undercut span. Its half-length is the larger of
	''' the cavity step radius at that depth and the undercut radius, plus the offset for optional
	''' undercuts; step radius 0.4 against diameter 1.0 with offset 0.2 gives 0.7, a line from -0.7
	''' to 0.7.
	''' </summary>
	Private Sub ShowPortCenterLineForUC(ByVal IsShowCenterLine As Boolean, ByVal ShowForMandatoryUC As Boolean, ByVal ShowForOptionalUndercut As Boolean, ByVal UndercutColl As Collection, ByVal ParentCavityIsPlug As Boolean)
		If IsShowCenterLine = True Then

			For Each UC As CUnderCut In UndercutColl

				If UC.IsBuiltInCavity = True And ShowForMandatoryUC = True Or UC.IsBuiltInCavity = False And ShowForOptionalUndercut = True Then
					If UC.Free10.Trim = "" Then
						Continue For
					End If
					Dim PortIndex As Short = UC.Free10
					Dim PortDepth As Double
					Dim UCDepthFromPorTop As Double = UC.Depth
					Dim UCTotalHeight As Double = UC.Height
					Dim UCDia As Double = UC.Diameter / 2
					If Not UC.IsBuiltInCavity Then
						UCDia = UCDia + UC.OffsetDistance
					End If

					'***To find out cavity step index at ucdepth
					If _cavityToDraw.CavityType.ToUpper().Trim() = "DH" Then
						PortDepth = 0
					ElseIf _cavityToDraw.CavityType.ToUpper().Trim() = "PORT" Then
						PortDepth = Parse(_cavityToDraw.InsertionDepth)
					Else
						PortDepth = Parse(_cavityToDraw.GetPortDepth(PortIndex))
					End If
					ProportionallyAdjustDepth(PortDepth)
					' The test compares port and undercut in depth below the port reference,
					' before step 0's depth is added.
					If PortDepth >= UCDepthFromPorTop And PortDepth <= UCDepthFromPorTop + UCTotalHeight Then
						' For sun cavities the LS circle depth is taken off only for the step
						' lookup and added back after it.
						If _cavityToDraw.IsSunCavity Then
							PortDepth = PortDepth + geometryForRendering.GetStepDepthFromTop(0)
							Dim cirIndex As Short = _cavityToDraw.LSCircleNumber
							PortDepth = PortDepth - Parse(_cavityToDraw.GetCircleDepth(cirIndex))
						Else
							If Not _cavityToDraw.CavityType.ToUpper().Trim() = "DH" Then

								PortDepth = PortDepth + geometryForRendering.GetStepDepthFromTop(0)
							End If
						End If

						' Same fallback as in DrawTopViewOfUndercut when no step contains the
						' depth.
						Dim StepIndex As Short = geometryForRendering.GetStepNumberAtDepth(PortDepth)
						If StepIndex = -1 Then
							If geometryForRendering.StepExists(12) Then
								StepIndex = 12
							Else
								Dim index As Short = 11
								While index >= 1

									If geometryForRendering.StepExists(index) Then
										StepIndex = index
									End If
									index = index - 1
								End While

							End If
						End If

						Dim StepDiameter As Double = Parse(geometryForRendering(StepIndex)) / 2

						If _cavityToDraw.IsSunCavity Then
							Dim LSCirIndex As Short = _cavityToDraw.LSCircleNumber
							PortDepth = PortDepth + Parse(_cavityToDraw.GetCircleDepth(LSCirIndex))
						End If

						If StepDiameter < UCDia Then
							StepDiameter = UCDia
						End If

						Dim from As New Point
						Dim toPoint As New Point

						from.X = -StepDiameter
						toPoint.X = StepDiameter

						If ParentCavityIsPlug = True Then
							from.Y = PortDepth + geometryForRendering.ShiftDueToPlug
							toPoint.Y = PortDepth + geometryForRendering.ShiftDueToPlug
						Else
							from.Y = PortDepth
							toPoint.Y = PortDepth
						End If
						Dim UCCenterline As New CenterLine(from, toPoint, 5)
						UCCenterline.Location = New Point(_width / 2, topBottomMargin)
						UCCenterline.ScaleFactor = scaleFactor
						UCCenterline.Stroke = Brushes.Black
						UCCenterline.Draw(Me.drawingSurface, wcs)

					End If
				End If
			Next

		End If
	End Sub
	''' <summary>
	''' Maps a parent port to a fill colour: -1 gives the dead area colour, a port with a net gives
	''' that net's colour, and any other port the working area colour.
	''' </summary>
	Private Function GetUCNetColor(ByVal PortIndex As Short) As Color
		Dim netColor As New System.Windows.Media.Color
		' Alpha is set because a new Color starts fully transparent; the -1 and fallback branches
		' replace the whole colour, alpha included.
		netColor.A = 255

		If PortIndex = -1 Then
			netColor = _deadAreaColor
		ElseIf Not _nets Is Nothing AndAlso _nets.Length >= PortIndex Then
			netColor.R = Utility.GetColorComponent(_nets(PortIndex - 1).Netcolor, Utility.ColorComponentEnum.Red)
			netColor.G = Utility.GetColorComponent(_nets(PortIndex - 1).Netcolor, Utility.ColorComponentEnum.Green)
			netColor.B = Utility.GetColorComponent(_nets(PortIndex - 1).Netcolor, Utility.ColorComponentEnum.Blue)
		Else
			netColor = _workingAreaColor
		End If
		Return netColor
	End Function
	''' <summary>
	''' Paints one undercut as a filled CavityStep, its top at the scaled start depth and its centre
	''' moved right by the offset. For non-"DH" cavities the circle 0 depth is added first; start
	''' 1.5, circle 0 depth 0.25 and scale 40 give 70 pixels, so the top sits 110 pixels down
	''' without a plug. The height is multiplied by UndercutHeightScaleFactor.
	''' </summary>
	Private Sub DrawUndercut(ByVal Diameter As Double, ByVal UndercutStartDepth As Double, ByVal Height As Double, ByVal offset As Double, ByVal NetColor As System.Windows.Media.Color)
		refreshRequired = False
		Dim portDepth As Double
		If _cavityToDraw.CavityType.ToUpper().Trim() = "DH" Then
			portDepth = UndercutStartDepth * scaleFactor
		Else
			portDepth = (UndercutStartDepth + Parse(_cavityToDraw.Circle0Depth)) * scaleFactor
		End If

		Dim offsetPx As Double = offset * scaleFactor
		Dim ShiftDue_To_Plug As Double = 0
		If _showPlugProfile Then
			ShiftDue_To_Plug = geometryForRendering.ShiftDueToPlug
		Else
			ShiftDue_To_Plug = 0
		End If
		Dim undercutStep As New CavityStep(Height * UndercutHeightScaleFactor, 0, 90, Diameter)
		Dim cavityDepthOffset As Double = ShiftDue_To_Plug + topBottomMargin + portDepth
		undercutStep.Location = New Point(_width / 2 + offsetPx, cavityDepthOffset)
		undercutStep.ScaleFactor = scaleFactor
		undercutStep.Stroke = Brushes.Black
		undercutStep.Fill = (New SolidColorBrush(NetColor))
		undercutStep.Draw(drawingSurface, wcs)
	End Sub
	''' <summary>
	''' Multiplies undercut heights in DrawUndercut and DimensionUC; stays 1 unless the top-view
	''' scale routine shortens step 0, when it becomes the new over the old step 0 depth, e.g. 10 /
	''' 20 = 0.5.
	''' </summary>
	Private UndercutHeightScaleFactor As Double = 1
	''' <summary>
	''' Finds the optional undercut at the one-based index, counting every entry, copies its
	''' diameter, end depth and offset, marks it concentric when its offset is 0 and finds the step
	''' at its depth with the same fallback as elsewhere. It then enlarges the diameter to at least
	''' 1.5 times a reference step's diameter and the offset to at least that step's radius, so the
	''' top-view scale leaves room. Returns False when no optional undercut is at that index.
	''' </summary>
	Private Function GetOptionalUCInfo(ByVal UndercutColl As Collection, ByRef StepIndex As Short, ByRef UndercutDia As Double, ByRef UndercutEndDepth As Double, ByRef Undercutoffset As Double, ByRef IsConcentric As Boolean, Optional ByVal UndercutIndexForShowingTopView As Short = 1) As Boolean
		Dim UndercutIndex As Short = 1
		For Each UC As CUnderCut In UndercutColl
			If UC.IsBuiltInCavity = False Then 'Optional Undercut
				If UndercutIndex = UndercutIndexForShowingTopView Then

					_Undercut = UC
					Dim UCDepthFromPorTop As Double = UC.Depth
					Dim UCTotalHeight As Double = UC.Height
					Dim UCOffset As Double = UC.OffsetDistance
					' IsConcentric is only ever set here, so the caller's initial False stands for
					' offset undercuts.
					If UCOffset = 0 Then
						IsConcentric = True
					End If
					Dim UCDepthFromCircleTop As Double

					Dim AngleOfRotation As Double = (UC.Rotation)
					UndercutDia = UC.Diameter
					Undercutoffset = UCOffset
					' End depth is depth plus height, e.g. 1.5 + 0.3 = 1.8.
					UndercutEndDepth = UC.Depth + UC.Height
					If Not _cavityToDraw.CavityType.ToUpper().Trim() = "DH" Then
						UCDepthFromCircleTop = UCDepthFromPorTop + geometryForRendering.GetStepDepthFromTop(0)
					End If
					If _cavityToDraw.IsSunCavity = True Then

						Dim LSCircleNo As Short = _cavityToDraw.LSCircleNumber
						UCDepthFromCircleTop = UCDepthFromCircleTop - Parse(_cavityToDraw.GetCircleDepth(LSCircleNo))
						' The absolute value keeps undercuts above the LS circle at a positive
						' depth for the step lookup.
						UCDepthFromCircleTop = Math.Abs(UCDepthFromCircleTop)
					End If
					ProportionallyAdjustDepth(UCDepthFromCircleTop)
					StepIndex = geometryForRendering.GetStepNumberAtDepth(UCDepthFromCircleTop)
					If StepIndex = -1 Then
						If geometryForRendering.StepExists(12) Then
							StepIndex = 12
						Else
							Dim index As Short = 11
							While index >= 1

								If geometryForRendering.StepExists(index) Then
									StepIndex = index
								End If
								index = index - 1
							End While
						End If
					End If
					Dim CavityStepIndex As Short
					' The reference step is 0 for "DH", the step at step 0 depth plus the plug
					' insertion depth for "PORT", and for "CV" the step at the depth of the
					' shallowest port with a diameter; for other types it stays 0.
					If _cavityToDraw.CavityType.ToUpper().Trim() = "DH" Then
						CavityStepIndex = 0
					ElseIf _cavityToDraw.CavityType.ToUpper().Trim() = "PORT" Then
						CavityStepIndex = geometryForRendering.GetStepNumberAtDepth(CDbl(geometryForRendering.StepDepth(0)) + geometryForRendering.PlugInsertionDepth)
					ElseIf _cavityToDraw.CavityType.ToUpper().Trim() = "CV" Then
						Dim MaximumDepthportIndex As Short = CavityToDraw.NumberOfPorts()
						Dim PortDepth As Double = CavityToDraw.GetPortDepth(MaximumDepthportIndex)
						' Starting from the last port, keeps the one with the smallest depth among
						' ports whose diameter is not blank.
						For Port As Short = 1 To CavityToDraw.NumberOfPorts
							If CavityToDraw.GetPortDia(Port) <> "" Then
								If PortDepth > CavityToDraw.GetPortDepth(Port) Then
									MaximumDepthportIndex = Port
									PortDepth = CavityToDraw.GetPortDepth(Port)
								End If
							End If
						Next
						CavityStepIndex = geometryForRendering.GetStepNumberAtDepth(PortDepth)
					End If
					Dim UndercutStepDiameter As Double
					Dim CavityStepRadius As Double
					UndercutStepDiameter = CDbl(geometryForRendering(CavityStepIndex))

					CavityStepRadius = UndercutStepDiameter / 2
					' E.g. a reference step of diameter 0.8 raises an undercut diameter of 1.0 to
					' 1.2 and an offset of 0.1 to the radius 0.4.
					UndercutStepDiameter = UndercutStepDiameter * 1.5
					If UndercutDia < UndercutStepDiameter Then
						UndercutDia = UndercutStepDiameter
					End If
					If Undercutoffset < CavityStepRadius Then
						Undercutoffset = CavityStepRadius
					End If
					Return True
				End If
			End If
			UndercutIndex = UndercutIndex + 1
		Next
		Return False
	End Function

	''' <summary>
	''' Draws the plug head height and insertion depth
	''' </summary>
	Public Sub DimensionPlugHeight(Optional ByVal readOnlyDimension As Boolean = True)
		If _showPlugProfile Then
			Dim fromPoint As New Point()
			Dim toPoint As New Point()
			Dim startingY As Double

			'Added for pull-through heads
			If geometryForRendering.ShiftDueToPlug(True) > 0 Then
				startingY = geometryForRendering.ShiftDueToPlug(True)
			Else
				startingY = 0
			End If

			fromPoint.Y = startingY
			fromPoint.X = 0

			toPoint.Y = geometryForRendering.PlugHeadHeight + startingY
			toPoint.X = fromPoint.X
			Dim distance As Double = Math.Abs(actualGeometry.PlugHeadHeight)

			' Identify the name of the property from which this was created.
			Dim identifyingName As String = "PlugHeight"
			Dim PlugHeadHandler As New System.Windows.Input.KeyboardFocusChangedEventHandler(AddressOf UpdateDimension)
			Dim plugDimension As New Dimension(distance, Dimension.DimensionType.Vertical, fromPoint, toPoint, GetAABBForDimensioning(), Dimension.Side.Left, readOnlyDimension, identifyingName, PlugHeadHandler)
			plugDimension.Stroke = Brushes.Black
			plugDimension.Location = New Point(_width / 2, topBottomMargin)
			plugDimension.ScaleFactor = scaleFactor
			Utility.dimensions.Add(plugDimension)

			fromPoint.Y = geometryForRendering.PlugHeadHeight + startingY
			fromPoint.X = 0
			toPoint.Y = geometryForRendering.PlugInsertionDepth + geometryForRendering.PlugHeadHeight + startingY
			toPoint.X = fromPoint.X
			distance = Math.Abs(actualGeometry.PlugInsertionDepth)
			identifyingName = "PlugInsertionDepth"
			plugDimension = New Dimension(distance, Dimension.DimensionType.Vertical, fromPoint, toPoint, GetAABBForDimensioning(), Dimension.Side.Right, readOnlyDimension, identifyingName, PlugHeadHandler)
			plugDimension.Stroke = Brushes.Black
			plugDimension.Location = New Point(_width / 2, topBottomMargin)
			plugDimension.ScaleFactor = scaleFactor
			Utility.dimensions.Add(plugDimension)
		End If
	End Sub
	''' <summary>
	''' For sun cavities, draws a port shape of diameter OffsetDistance filled with the background
	''' colour, after the ports and before the outline, so it paints over the fills it covers.
	''' </summary>
	Private Sub DrawCavityAboveManifoldSurface()


		If _cavityToDraw.IsSunCavity = True Then
			Dim diameter As Double = Parse(_cavityToDraw.OffsetDistance)
			Dim cavityAboveSurface As New CavityPort(actualGeometry, actualGeometry, diameter, diameter / 2, False, _showPlugProfile, "", -1, drawBreakSymbol, False, False, False, Nothing)
			cavityAboveSurface.Location = New Point(_width / 2, topBottomMargin)
			cavityAboveSurface.Fill = New SolidColorBrush(_backgroundColor)
			cavityAboveSurface.Stroke = Brushes.Black
			cavityAboveSurface.ScaleFactor = scaleFactor
			cavityAboveSurface.Draw(Me.drawingSurface, Me.wcs)
		End If
	End Sub


	''' <summary>
	''' Queues a left-side dimension from the manifold surface level, OffsetDistance, to the top of
	''' the LS step, showing the real distance; an LS step at 1.5 with offset 0.5 shows 1.0. Only
	''' sun cavities get it.
	''' </summary>
	Public Sub DimensionLSDepth(Optional ByVal readOnlyDimension As Boolean = True)
		If _cavityToDraw.IsSunCavity = True Then

			Dim fromPoint As New Point()
			Dim toPoint As New Point()

			fromPoint.Y = Parse(_cavityToDraw.OffsetDistance)
			fromPoint.X = 0
			toPoint.Y = geometryForRendering.GetStepDepthFromTop(_cavityToDraw.LSCircleNumber)
			toPoint.X = 0
			Dim distance As Double = Math.Abs(actualGeometry.GetStepDepthFromTop(_cavityToDraw.LSCircleNumber) - fromPoint.Y)

			Dim handlerBottom As New System.Windows.Input.KeyboardFocusChangedEventHandler(AddressOf UpdateDimension)
			Dim lsDimension As New Dimension(distance, Dimension.DimensionType.Vertical, fromPoint, toPoint, GetAABBForDimensioning(), Dimension.Side.Left, readOnlyDimension, "LSDepth", handlerBottom)
			lsDimension.Stroke = Brushes.Black
			lsDimension.Location = New Point(_width / 2, topBottomMargin)
			lsDimension.ScaleFactor = scaleFactor
			Utility.dimensions.Add(lsDimension)
		End If

	End Sub
	''' <summary>
	''' Adds a full-width black line in pixels straight to the canvas, OffsetDistance below the top
	''' margin and lowered by the plug shift when shown; offset 0.5 at scale 40 puts it at y = 60.
	''' </summary>
	Private Sub DrawManifoldSurface()

		Dim fromPoint As New Point()
		Dim toPoint As New Point()
		Dim surface As System.Windows.Shapes.Line = New System.Windows.Shapes.Line()

		fromPoint.X = 0
		fromPoint.Y = topBottomMargin + (Parse(_cavityToDraw.OffsetDistance) * scaleFactor)
		If _showPlugProfile Then
			fromPoint.Y = fromPoint.Y + actualGeometry.ShiftDueToPlug * scaleFactor
		End If
		toPoint.X = _width
		toPoint.Y = fromPoint.Y

		surface.X1 = fromPoint.X
		surface.Y1 = fromPoint.Y
		surface.X2 = toPoint.X
		surface.Y2 = toPoint.Y
		surface.Stroke = Brushes.Black
		surface.SnapsToDevicePixels = True
		drawingSurface.Children.Add(surface)

	End Sub

	''' <summary>
	''' Same line in light gray, used by DrawCavity when drawing for the undercut command.
	''' </summary>
	Private Sub DrawManifoldSurfaceForUC()

		Dim fromPoint As New Point()
		Dim toPoint As New Point()
		Dim surface As System.Windows.Shapes.Line = New System.Windows.Shapes.Line()
		fromPoint.X = 0
		fromPoint.Y = topBottomMargin + (Parse(_cavityToDraw.OffsetDistance) * scaleFactor)
		If _showPlugProfile Then
			fromPoint.Y = fromPoint.Y + actualGeometry.ShiftDueToPlug * scaleFactor
		End If
		toPoint.X = _width
		toPoint.Y = fromPoint.Y

		surface.X1 = fromPoint.X
		surface.Y1 = fromPoint.Y
		surface.X2 = toPoint.X
		surface.Y2 = toPoint.Y
		surface.Stroke = Brushes.LightGray
		surface.SnapsToDevicePixels = True
		drawingSurface.Children.Add(surface)
	End Sub
	''' <summary>
	''' Dimensions the step specified.
	''' </summary>
	''' <param name="stepNumber">The index of the step to be dimensioned.</param>
	''' <remarks></remarks>
	Public Sub DimensionStep(ByVal stepNumber As Integer, Optional ByVal readOnlyDimension As Boolean = True)
		If stepNumber < 0 Or stepNumber > 12 Then
			Throw New System.ArgumentOutOfRangeException("stepNumber")
		End If

		Dim boundingBox As AxisAlignedBoundingBox = GetAABBForDimensioning()
		DimensionStepDiameter(stepNumber, readOnlyDimension, boundingBox)
		DimensionStepDepth(stepNumber, readOnlyDimension, boundingBox)
	End Sub
	''' <summary>
	''' Input value should be 0
	''' </summary>
	''' <param name="readOnlyDimension"></param>
	''' <remarks></remarks>
	Public Sub DimensionSpotFaceDiameter(Optional ByVal readOnlyDimension As Boolean = True)
		Dim boundingBox As AxisAlignedBoundingBox = GetAABBForDimensioning()
		Dim handler As New System.Windows.Input.KeyboardFocusChangedEventHandler(AddressOf RaiseGotKeyboardFocusEvent)
		DimensionStepDiameter(0, readOnlyDimension, boundingBox, handler)
	End Sub
	''' <summary>
	''' Input value should be 12
	''' </summary>
	''' <param name="readOnlyDimension"></param>
	''' <remarks></remarks>
	Public Sub DimensionDrillDiameter(Optional ByVal readOnlyDimension As Boolean = True)
		Dim boundingBox As AxisAlignedBoundingBox = GetAABBForDimensioning()
		Dim handler As New System.Windows.Input.KeyboardFocusChangedEventHandler(AddressOf RaiseGotKeyboardFocusEvent)

		' For single step instruments, there is no 12th step
		If (actualGeometry.StepExists(12) = True) Then
			DimensionStepDiameter(12, readOnlyDimension, boundingBox, handler)
		Else
			DimensionStepDiameter(0, readOnlyDimension, boundingBox, handler)
		End If
	End Sub
	''' <summary>
	''' Forwards the focused text box's Name; other senders are ignored.
	''' </summary>
	Private Sub RaiseGotKeyboardFocusEvent(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
		If TypeOf (sender) Is TextBox Then
			Dim senderTextBox As TextBox = CType(sender, TextBox)
			RaiseEvent DimensionGainedKeyboardFocus(senderTextBox.Name)
		End If
	End Sub
	''' <summary>
	''' Input value should be 0
	''' </summary>
	''' <param name="readOnlyDimension"></param>
	''' <remarks></remarks>
	Public Sub DimensionSpotFaceDepth(Optional ByVal readOnlyDimension As Boolean = True)
		Dim boundingBox As AxisAlignedBoundingBox = GetAABBForDimensioning()
		DimensionStepDepth(0, readOnlyDimension, boundingBox)
	End Sub
	''' <summary>
	''' Returns a box centred on the axis with the cavity's width and height, its top at 0; a cavity
	''' box from x = 1 to 3 becomes -1 to 1.
	''' </summary>
	Private Function GetAABBForDimensioning() As AxisAlignedBoundingBox
		Dim boundingBox As AxisAlignedBoundingBox = cavityForBoundingBox.GetAxisAlignedBoundingBox()
		Dim stepDepthRelatedAABB As New AxisAlignedBoundingBox()
		stepDepthRelatedAABB.MinX = -1 * boundingBox.GetWidth() / 2
		stepDepthRelatedAABB.MaxX = boundingBox.GetWidth() / 2
		stepDepthRelatedAABB.MinY = 0
		stepDepthRelatedAABB.MaxY = boundingBox.GetHeight()
		Return stepDepthRelatedAABB
	End Function

	''' <summary>
	''' Dimensions the Drill Depth
	''' </summary>
	''' <remarks>
	''' For single step instruments, Drill Depth is the step 0 depth.
	''' For two step instruments, Drill Depth is the step 12 depth.
	''' </remarks>
	Public Sub DimensionDrillDepth(Optional ByVal depthToTip As Boolean = False, Optional ByVal readOnlyDimension As Boolean = True)
		Dim boundingBox As AxisAlignedBoundingBox = GetAABBForDimensioning()
		Dim fromPoint As New Point()
		Dim toPoint As New Point()
		Dim distance As Double
		Dim coneHeight As Double = 0
		If depthToTip = True Then
			If actualGeometry.StepExists(12) Then
				coneHeight = actualGeometry.GetConeHeight(12)
			Else
				coneHeight = actualGeometry.GetConeHeight(0)
			End If
			toPoint.X = 0
		End If

		' For single step instruments, Drill Depth is the step 0 depth.
		' For two step instruments, Drill Depth is the step 12 depth.
		If (actualGeometry.StepExists(12) = True) Then
			toPoint.X = -Parse(geometryForRendering(12)) / 2
			toPoint.Y = geometryForRendering.GetStepDepthFromTop(12) + coneHeight
			distance = Parse(actualGeometry.StepDepth(12)) + coneHeight
			If depthToTip = True Then
				distance = Math.Round(distance, 3)
			Else
				distance = Math.Round(distance, 5)
			End If

		Else
			distance = Parse(actualGeometry.StepDepth(0)) + coneHeight
			toPoint.X = -Parse(geometryForRendering(0)) / 2
			toPoint.Y = geometryForRendering.GetStepDepthFromTop(0) + coneHeight
			If depthToTip = True Then
				distance = Math.Round(distance, 3)
			Else
				distance = Math.Round(distance, 5)
			End If

		End If
		If _showPlugProfile Then
			toPoint.Y = toPoint.Y + geometryForRendering.ShiftDueToPlug
		End If

		' We also need to draw the From Point which is on the manifold surface.
		If _cavityToDraw.IsSunCavity = True Then
			fromPoint.X = -Parse(geometryForRendering(_cavityToDraw.LSCircleNumber)) / 2
			fromPoint.Y = Parse(_cavityToDraw.OffsetDistance)
			distance = distance - Parse(_cavityToDraw.OffsetDistance)
			If depthToTip = True Then
				distance = Math.Round(distance, 3)
			Else
				distance = Math.Round(distance, 5)
			End If
		Else
			fromPoint.X = -Parse(geometryForRendering(0)) / 2
			fromPoint.Y = 0
			If _showPlugProfile Then
				fromPoint.Y = fromPoint.Y + geometryForRendering.ShiftDueToPlug
			End If
		End If

		Dim identifyingName As String = "DrillDepth"
		If depthToTip = True Then
			toPoint.X = 0
			identifyingName = identifyingName & "ToTip"
		End If

		Dim handler As New System.Windows.Input.KeyboardFocusChangedEventHandler(AddressOf UpdateDimension)
		Dim DrillDepthDim As New Dimension(distance, Dimension.DimensionType.Vertical, fromPoint, toPoint, boundingBox, Dimension.Side.Left, readOnlyDimension, identifyingName, handler)
		DrillDepthDim.Stroke = Brushes.Black
		DrillDepthDim.Location = New Point(_width / 2, topBottomMargin)
		DrillDepthDim.ScaleFactor = scaleFactor
		Utility.dimensions.Add(DrillDepthDim)
	End Sub

	''' <summary>
	''' Dimensions the step diameter for the step number specified.
	''' </summary>
	''' <param name="stepNumber">The index of the step to be dimensioned.</param>
	''' <param name="outsideBoundingBox">The bounding box to be used for placement of dimensions.</param>
	''' <remarks>There is no validation of existence of a step at the index specified. The index is not
	''' equal to the step number, but the step depth at which it occurs, in case of instruments whose
	''' step numbers have been renumbered.</remarks>
	Private Sub DimensionStepDiameter(ByVal stepNumber As Integer, ByVal readOnlyDimension As Boolean, ByVal outsideBoundingBox As AxisAlignedBoundingBox, Optional ByVal focusGainedHandler As System.Windows.Input.KeyboardFocusChangedEventHandler = Nothing)
		Dim fromPoint As New Point()
		Dim toPoint As New Point()

		fromPoint.X = -Parse(geometryForRendering(stepNumber)) / 2
		toPoint.X = Parse(geometryForRendering(stepNumber)) / 2
		fromPoint.Y = geometryForRendering.GetStepDepthFromTop(stepNumber)
		toPoint.Y = geometryForRendering.GetStepDepthFromTop(stepNumber)
		If _showPlugProfile Then
			fromPoint.Y = fromPoint.Y + geometryForRendering.ShiftDueToPlug
			toPoint.Y = toPoint.Y + geometryForRendering.ShiftDueToPlug
		End If
		Dim dimensionSide As Dimension.Side
		If fromPoint.Y < geometryForRendering.GetCavityHeight() - fromPoint.Y Then
			dimensionSide = Dimension.Side.Top
		Else
			dimensionSide = Dimension.Side.Bottom
		End If
		Dim identifyingName As String = "Step" & stepNumber.ToString() & "Diameter"
		Dim handler As New System.Windows.Input.KeyboardFocusChangedEventHandler(AddressOf UpdateDimension)
		Dim StepDiameterDim As New Dimension(Parse(actualGeometry(stepNumber)), Dimension.DimensionType.Horizontal, fromPoint, toPoint, outsideBoundingBox, dimensionSide, readOnlyDimension, identifyingName, handler, focusGainedHandler)
		StepDiameterDim.Stroke = Brushes.Black
		StepDiameterDim.Location = New Point(_width / 2, topBottomMargin)
		StepDiameterDim.ScaleFactor = scaleFactor
		Utility.dimensions.Add(StepDiameterDim)
	End Sub

	''' <summary>
	''' Dimensions the step depth for the step number specified.
	''' </summary>
	''' <param name="stepNumber">The index of the step to be dimensioned.</param>
	''' <param name="outsideBoundingBox">The bounding box to be used for placement of dimensions.</param>
	''' <remarks>There is no validation of existence of a step at the index specified. The index is not
	''' equal to the step number, but the step depth at which it occurs, in case of instruments whose
	''' step numbers have been renumbered.</remarks>
	Private Sub DimensionStepDepth(ByVal stepNumber As Integer, ByVal readOnlyDimension As Boolean, ByVal outsideBoundingBox As AxisAlignedBoundingBox)
		Dim fromPoint As New Point()
		Dim toPoint As New Point()
		Dim distance As Double
		If _showDimensionFromLS = True And _cavityToDraw.IsSunCavity = True Then
			fromPoint.X = -Parse(geometryForRendering(_cavityToDraw.LSCircleNumber)) / 2
			fromPoint.Y = geometryForRendering.GetStepDepthFromTop(_cavityToDraw.LSCircleNumber)
			distance = Math.Abs(actualGeometry.GetStepDepthFromTop(stepNumber) - actualGeometry.GetStepDepthFromTop(_cavityToDraw.LSCircleNumber))
		Else
			fromPoint.X = -Parse(geometryForRendering(0)) / 2
			If stepNumber = 0 Or stepNumber = 12 Then
				fromPoint.Y = 0
			Else
				fromPoint.Y = geometryForRendering.GetStepDepthFromTop(0)
			End If
			distance = Parse(actualGeometry.StepDepth(stepNumber))
		End If

		toPoint.X = -Parse(geometryForRendering(stepNumber)) / 2
		toPoint.Y = geometryForRendering.GetStepDepthFromTop(stepNumber)


		If (_showPlugProfile = True) Then
			fromPoint.Y = fromPoint.Y + geometryForRendering.ShiftDueToPlug
			toPoint.Y = toPoint.Y + geometryForRendering.ShiftDueToPlug
		End If

		Dim handler As New System.Windows.Input.KeyboardFocusChangedEventHandler(AddressOf UpdateDimension)
		Dim identifyingName As String = "Step" & stepNumber.ToString() & "Depth"
		If _showDimensionFromLS = True And _cavityToDraw.IsSunCavity = True Then
			identifyingName = identifyingName & "FromLS"
		End If

		Dim StepDepthDim As New Dimension(distance, Dimension.DimensionType.Vertical, fromPoint, toPoint, outsideBoundingBox, Dimension.Side.Left, readOnlyDimension, identifyingName, handler)

		StepDepthDim.Stroke = Brushes.Black
		StepDepthDim.Location = New Point(_width / 2, topBottomMargin)
		StepDepthDim.ScaleFactor = scaleFactor
		Utility.dimensions.Add(StepDepthDim)
	End Sub

	''' <summary>
	''' Dimensions the port specified.
	''' </summary>
	''' <param name="portNumber">The index of the port to be dimensioned.</param>
	Public Sub DimensionPort(ByVal portNumber As Integer, Optional ByVal readOnlyDimension As Boolean = True)
		If (Me._cavityToDraw.CavityType.ToUpper().Trim() = "DH") Then
			Return ' Drill Holes do not have a port.
		End If
		If ((Me._cavityToDraw.CavityType.ToUpper().Trim() = "PORT") And (Parse(Me._cavityToDraw.InsertionDepth) = 0)) Then
			Return ' Tips with no insertion does not have a port
		End If
		If (portNumber < 1 Or portNumber > 6) Then
			Throw New System.ArgumentOutOfRangeException("portNumber", "Port number should be between 1 and 6")
		End If
		If (Parse(Me._cavityToDraw.GetPortDepth(portNumber)) = 0) Then
			' if the port doesn't exist, don't show the dimension lines.
			Return
		End If
		If (Me.actualGeometry.StepExists(12) = False) Then
			' If step 12 doesn't exist, we are dealing with an Rx-Type of instrument.
			' In such cases, we don't have a port height.
			Return
		End If

		Dim fromPoint As New System.Windows.Point()
		Dim toPoint As New System.Windows.Point()
		Dim value As Double
		If _showDimensionFromLS = True And _cavityToDraw.IsSunCavity = True Then
			fromPoint.X = Parse(geometryForRendering(_cavityToDraw.LSCircleNumber)) / 2
			fromPoint.Y = geometryForRendering.GetStepDepthFromTop(_cavityToDraw.LSCircleNumber)

			value = Math.Abs(Parse(_cavityToDraw.GetPortDepth(portNumber)) - Parse(actualGeometry.StepDepth(_cavityToDraw.LSCircleNumber)))
		Else
			fromPoint.X = Parse(geometryForRendering(0)) / 2
			fromPoint.Y = geometryForRendering.GetStepDepthFromTop(0)
			value = Parse(_cavityToDraw.GetPortDepth(portNumber))
		End If
		If _cavityToDraw.CavityType.ToUpper().Trim() = "PORT" Then
			toPoint.Y = Parse(_cavityToDraw.InsertionDepth) + geometryForRendering.GetStepDepthFromTop(0)
			toPoint.X = Parse(geometryForRendering(actualGeometry.GetStepNumberAtDepth(toPoint.Y))) / 2
			value = Parse(_cavityToDraw.InsertionDepth)
		Else
			toPoint.Y = Parse(_cavityToDraw.GetPortDepth(portNumber)) + geometryForRendering.GetStepDepthFromTop(0)
			toPoint.X = Parse(geometryForRendering(actualGeometry.GetStepNumberAtDepth(toPoint.Y))) / 2
		End If


		Dim boundingBox As AxisAlignedBoundingBox = GetAABBForDimensioning()
		Dim identifyingName As String = "Port" & portNumber.ToString() & "Depth"
		If _showDimensionFromLS = True And _cavityToDraw.IsSunCavity = True Then
			identifyingName = identifyingName & "FromLS"
		End If
		ProportionallyAdjustDepth(fromPoint.Y)
		ProportionallyAdjustDepth(toPoint.Y)
		If _showPlugProfile = True Then
			fromPoint.Y = fromPoint.Y + geometryForRendering.ShiftDueToPlug
			toPoint.Y = toPoint.Y + geometryForRendering.ShiftDueToPlug
		End If
		Dim handler As New System.Windows.Input.KeyboardFocusChangedEventHandler(AddressOf UpdateDimension)
		Dim PortDim As New Dimension(value, Dimension.DimensionType.Vertical, fromPoint, toPoint, boundingBox, Dimension.Side.Right, readOnlyDimension, identifyingName, handler)
		PortDim.Stroke = Brushes.Black
		PortDim.Location = New Point(_width / 2, topBottomMargin)
		PortDim.ScaleFactor = scaleFactor
		Utility.dimensions.Add(PortDim)
		If Not Me._cavityToDraw.GetIsBottomPort(portNumber) Then
			Dim edFromPoint As New System.Windows.Point()
			Dim edToPoint As New System.Windows.Point()
			Dim portDia As Double = Parse(_cavityToDraw.GetPortDia(portNumber))
			Dim portDepth As Double = Parse(_cavityToDraw.GetPortDepth(portNumber)) + geometryForRendering.GetStepDepthFromTop(0)
			Dim portDiameter As Double = Parse(_cavityToDraw.GetPortDia(portNumber))
			edFromPoint.Y = portDepth - (portDiameter / 2)
			edFromPoint.X = -Parse(geometryForRendering(geometryForRendering.GetStepNumberAtDepth(edFromPoint.Y))) / 2
			edToPoint.Y = portDepth + portDiameter / 2

			edToPoint.X = -Parse(geometryForRendering(geometryForRendering.GetStepNumberAtDepth(edToPoint.Y))) / 2
			If _showPlugProfile Then
				edFromPoint.Y = edFromPoint.Y + geometryForRendering.ShiftDueToPlug
				edToPoint.Y = edToPoint.Y + geometryForRendering.ShiftDueToPlug
			End If

			Dim edPortDia As New Dimension(portDia, Dimension.DimensionType.Vertical, edFromPoint, edToPoint, boundingBox, Dimension.Side.Left, readOnlyDimension, "Port" & portNumber.ToString() & "Diameter", handler)
			edPortDia.Stroke = Brushes.Black
			edPortDia.Location = New Point(_width / 2, topBottomMargin)
			edPortDia.ScaleFactor = scaleFactor
			Utility.dimensions.Add(edPortDia)
		End If

	End Sub
	''' <summary>
	''' Does nothing unless drawBreakSymbol is set. A depth in step 12's cylinder is compressed
	''' linearly into the shrunk length, and a depth in its cone moves up by the removed length.
	''' With the previous step starting at 1.0, cone 0.2, cylinder 8 and shrunk length 2, depth 5.2
	''' maps to 1.2 + 2 × 4 / 8 = 2.2; depths in other steps are unchanged.
	''' </summary>
	Private Sub ProportionallyAdjustDepth(ByRef depthToAdjust As Double)
		If drawBreakSymbol = True Then
			Dim StepIndex As Short = actualGeometry.GetStepNumberAtDepth(depthToAdjust)
			Dim ConstituentIndex As CavityStep.CavityStepConstituent
			ConstituentIndex = actualGeometry.GetStepConstituentAtDepth(depthToAdjust)
			If StepIndex = 12 And ConstituentIndex = CavityStep.CavityStepConstituent.Cylinder Then
				Dim TotalCylinderHeight As Double = actualGeometry.GetCylinderHeight(12)
				Dim PreviousExistingStepNo As Short = actualGeometry.GetPreviousExistingStep(12)
				Dim PreviousStepStartDepth As Double = actualGeometry.GetStepDepthFromTop(PreviousExistingStepNo)
				Dim PreviousStepConeHeight As Double = actualGeometry.GetConeHeight(PreviousExistingStepNo)
				Dim TotalDepthOfCylidrcal As Double = (depthToAdjust - PreviousStepStartDepth - PreviousStepConeHeight)
				TotalDepthOfCylidrcal = Utility.GetShrunkDepthOfStep12Cylinder(actualGeometry(0)) * TotalDepthOfCylidrcal / TotalCylinderHeight
				depthToAdjust = PreviousStepStartDepth + PreviousStepConeHeight + TotalDepthOfCylidrcal
			ElseIf StepIndex = 12 And ConstituentIndex = CavityStep.CavityStepConstituent.ConeFrustum Then
				Dim PreviousExistingStepNo As Short = actualGeometry.GetPreviousExistingStep(12)
				Dim PreviousStepStartDepth As Double = actualGeometry.GetStepDepthFromTop(PreviousExistingStepNo)
				Dim PreviousStepConeHeight As Double = actualGeometry.GetConeHeight(PreviousExistingStepNo)
				Dim ConeFrustumDepth As Double = depthToAdjust - actualGeometry.GetStepDepthFromTop(12)
				depthToAdjust = PreviousStepStartDepth + PreviousStepConeHeight + Utility.GetShrunkDepthOfStep12Cylinder(actualGeometry(0)) + ConeFrustumDepth
			End If
		End If
	End Sub
	Const centerLineExtension As Double = 5
	''' <summary>
	''' Calculates the scale factor to be used for drawing on the design surface.
	''' </summary>
	''' <remarks></remarks>
	Private Function CalculateScaleFactor() As Double

		Dim CavityOnlyBoundingBox As AxisAlignedBoundingBox = cavityForBoundingBox.GetAxisAlignedBoundingBox()
		Dim WidthAvailable As Double = _width - leftRightMargin * 2
		Dim HeightAvailable As Double = _height - (topBottomMargin * 2)
		Dim ActualCavityWidth As Double = CavityOnlyBoundingBox.GetWidth()
		Dim ActualCavityHeight As Double = CavityOnlyBoundingBox.GetHeight()


		'By default break symbol will be used if it is tip.when creating  updating sun cavity and user move ls far away .In this case break symbol will not be used.
		scaleFactor = WidthAvailable / ActualCavityWidth
		Dim HeightRequired As Double = ActualCavityHeight * scaleFactor

		' Multi-step case: the cylinder below the previous step's cone is capped at the shrunk
		' length, drawBreakSymbol set and toleranceInStep12Depth recorded.
		If (geometryForRendering.StepExists(12) = True And geometryForRendering.StepExists(1) = True) Then
			Dim PreviousExistingStepNo As Short = geometryForRendering.GetPreviousExistingStep(12)
			Dim PreviousStepStartDepth As Double = geometryForRendering.GetStepDepthFromTop(PreviousExistingStepNo)
			Dim PreviousStepConeHeight As Double = geometryForRendering.GetConeHeight(PreviousExistingStepNo)
			Dim Step12CylinderDepth As Double = Parse(geometryForRendering.StepDepth(12))
			If (geometryForRendering.GetStepDepthFromTop(12) - PreviousStepStartDepth - PreviousStepConeHeight > Utility.GetShrunkDepthOfStep12Cylinder(geometryForRendering(0))) Then
				' The new depth is the previous step's start plus its cone plus the shrunk length,
				' e.g. 1.0 + 0.2 + 2 = 3.2.
				geometryForRendering.StepDepth(12) = PreviousStepStartDepth + PreviousStepConeHeight + Utility.GetShrunkDepthOfStep12Cylinder(geometryForRendering(0))
				drawBreakSymbol = True
				cavityForBoundingBox = New XSectionControlCavity(geometryForRendering, _showPlugProfile, -1, False)

				If _cavityToDraw.IsSunCavity = True Then
					' Depth ratio measured from the LS step here and from step 0 below; step 0 at
					' 1 with step 12 at 10 shortened to 4 gives 0.333.
					toleranceInStep12Depth = (Parse(geometryForRendering.StepDepth(12)) - geometryForRendering.GetStepDepthFromTop(_cavityToDraw.LSCircleNumber)) / (Step12CylinderDepth - geometryForRendering.GetStepDepthFromTop(_cavityToDraw.LSCircleNumber))
				Else
					toleranceInStep12Depth = (Parse(geometryForRendering.StepDepth(12)) - Parse(geometryForRendering.StepDepth(0))) / (Step12CylinderDepth - Parse(geometryForRendering.StepDepth(0)))
				End If

			End If
			' Refetch the axis aligned bounding box, because  of the adjustment of the step.
			' The adjustment might be before or after the optimum range.
			CavityOnlyBoundingBox = cavityForBoundingBox.GetAxisAlignedBoundingBox()
			ActualCavityWidth = CavityOnlyBoundingBox.GetWidth()
			ActualCavityHeight = CavityOnlyBoundingBox.GetHeight()
			scaleFactor = WidthAvailable / ActualCavityWidth
			HeightRequired = ActualCavityHeight * scaleFactor
			If (HeightRequired > HeightAvailable) Then
				scaleFactor = (HeightAvailable) / ActualCavityHeight
			End If

		Else
			Dim stepDiameter As Double
			If (geometryForRendering.StepExists(12) = True) Then


				stepDiameter = Parse(geometryForRendering(12))
				' Only steps 12 and 0: more than ten diameters below step 0 is cut to ten;
				' diameter 1, step 0 at 1 and step 12 at 15 give 14 > 10, so step 12 becomes 11.
				If ((Parse(geometryForRendering.StepDepth(12)) - Parse(geometryForRendering.StepDepth(0))) / stepDiameter > 10) Then
					Dim step12BreakDepth As Double = stepDiameter * 10 + Parse(geometryForRendering.StepDepth(0))
					geometryForRendering.StepDepth(12) = step12BreakDepth
					drawBreakSymbol = True
					cavityForBoundingBox = New XSectionControlCavity(geometryForRendering, _showPlugProfile, -1, False)
				End If

				CavityOnlyBoundingBox = cavityForBoundingBox.GetAxisAlignedBoundingBox()
				ActualCavityWidth = CavityOnlyBoundingBox.GetWidth()
				ActualCavityHeight = CavityOnlyBoundingBox.GetHeight()
				scaleFactor = WidthAvailable / ActualCavityWidth
				HeightRequired = ActualCavityHeight * scaleFactor
				If (HeightRequired > HeightAvailable) Then
					scaleFactor = (HeightAvailable) / ActualCavityHeight
				End If
			Else
				stepDiameter = Parse(geometryForRendering(0))
				If ((Parse(geometryForRendering.StepDepth(0))) / stepDiameter > 10) Then
					Dim step0BreakDepth As Double = stepDiameter * 10
					geometryForRendering.StepDepth(0) = step0BreakDepth
					' Shortening step 0 leaves drawBreakSymbol False, so ProportionallyAdjustDepth
					' makes no adjustment.
					drawBreakSymbol = False
					cavityForBoundingBox = New XSectionControlCavity(geometryForRendering, _showPlugProfile, -1, False)
				End If
				' Refetch the AABB because of the change in depth of step 0 and the adjustment of width
				CavityOnlyBoundingBox = cavityForBoundingBox.GetAxisAlignedBoundingBox()
				ActualCavityWidth = CavityOnlyBoundingBox.GetWidth()
				ActualCavityHeight = CavityOnlyBoundingBox.GetHeight()
				' A single-step cavity is fitted to half the available width.
				scaleFactor = (WidthAvailable * 0.5) / ActualCavityWidth
				HeightRequired = ActualCavityHeight * scaleFactor
				If (HeightRequired > HeightAvailable) Then
					scaleFactor = HeightAvailable / ActualCavityHeight
				End If
			End If
		End If
		Return scaleFactor
	End Function

	''' <summary>
	''' Same fitting as CalculateScaleFactor, but the width fit uses the larger of the cavity width
	''' and MaxUcDia; it does not update toleranceInStep12Depth.
	''' </summary>
	Private Function CalculateScaleFactorIncludingMandatoryUC(ByVal MaxUcDia As Double) As Double

		Dim CavityOnlyBoundingBox As AxisAlignedBoundingBox = cavityForBoundingBox.GetAxisAlignedBoundingBox()
		Dim WidthAvailable As Double = _width - leftRightMargin * 2
		Dim HeightAvailable As Double = _height - (topBottomMargin * 2)
		Dim ActualCavityWidth As Double = CavityOnlyBoundingBox.GetWidth()
		Dim ActualCavityHeight As Double = CavityOnlyBoundingBox.GetHeight()

		If (MaxUcDia > ActualCavityWidth) Then
			scaleFactor = WidthAvailable / MaxUcDia
		Else
			scaleFactor = WidthAvailable / ActualCavityWidth
		End If

		Dim HeightRequired As Double = ActualCavityHeight * scaleFactor

		If (geometryForRendering.StepExists(12) = True And geometryForRendering.StepExists(1) = True) Then
			Dim PreviousExistingStepNo As Short = geometryForRendering.GetPreviousExistingStep(12)
			Dim PreviousStepStartDepth As Double = geometryForRendering.GetStepDepthFromTop(PreviousExistingStepNo)
			Dim PreviousStepConeHeight As Double = geometryForRendering.GetConeHeight(PreviousExistingStepNo)
			If (geometryForRendering.GetStepDepthFromTop(12) - PreviousStepStartDepth - PreviousStepConeHeight > Utility.GetShrunkDepthOfStep12Cylinder(geometryForRendering(0))) Then
				geometryForRendering.StepDepth(12) = PreviousStepStartDepth + PreviousStepConeHeight + Utility.GetShrunkDepthOfStep12Cylinder(geometryForRendering(0))
				drawBreakSymbol = True
				cavityForBoundingBox = New XSectionControlCavity(geometryForRendering, _showPlugProfile, -1, False)
			End If
			' Refetch the axis aligned bounding box, because  of the adjustment of the step.
			' The adjustment might be before or after the optimum range.
			CavityOnlyBoundingBox = cavityForBoundingBox.GetAxisAlignedBoundingBox()
			ActualCavityWidth = CavityOnlyBoundingBox.GetWidth()
			ActualCavityHeight = CavityOnlyBoundingBox.GetHeight()
			If (MaxUcDia > ActualCavityWidth) Then
				scaleFactor = WidthAvailable / MaxUcDia
			Else
				scaleFactor = WidthAvailable / ActualCavityWidth
			End If
			HeightRequired = ActualCavityHeight * scaleFactor
			If (HeightRequired > HeightAvailable) Then
				scaleFactor = (HeightAvailable) / ActualCavityHeight
			End If

		Else
			Dim stepDiameter As Double
			If (geometryForRendering.StepExists(12) = True) Then
				' Check the Aspect ratio of only step 12 here.
				' Regard it as a single step instrument if it does not have a cylinder (Case 6 condition).
				stepDiameter = Parse(geometryForRendering(12))
				If ((Parse(geometryForRendering.StepDepth(12)) - Parse(geometryForRendering.StepDepth(0))) / stepDiameter > 10) Then
					Dim step12BreakDepth As Double = stepDiameter * 10 + Parse(geometryForRendering.StepDepth(0))
					geometryForRendering.StepDepth(12) = step12BreakDepth
					drawBreakSymbol = True
					cavityForBoundingBox = New XSectionControlCavity(geometryForRendering, _showPlugProfile, -1, False)
				End If
				' Refetch the AABB because of the change in depth of step 12 and the adjustment of width
				CavityOnlyBoundingBox = cavityForBoundingBox.GetAxisAlignedBoundingBox()
				ActualCavityWidth = CavityOnlyBoundingBox.GetWidth()
				ActualCavityHeight = CavityOnlyBoundingBox.GetHeight()
				If (MaxUcDia > ActualCavityWidth) Then
					scaleFactor = WidthAvailable / MaxUcDia
				Else
					scaleFactor = WidthAvailable / ActualCavityWidth
				End If
				HeightRequired = ActualCavityHeight * scaleFactor
				If (HeightRequired > HeightAvailable) Then
					scaleFactor = (HeightAvailable) / ActualCavityHeight
				End If
			Else
				stepDiameter = Parse(geometryForRendering(0))
				If ((Parse(geometryForRendering.StepDepth(0))) / stepDiameter > 10) Then
					Dim step0BreakDepth As Double = stepDiameter * 10
					geometryForRendering.StepDepth(0) = step0BreakDepth
					drawBreakSymbol = False
					cavityForBoundingBox = New XSectionControlCavity(geometryForRendering, _showPlugProfile, -1, False)
				End If
				' Refetch the AABB because of the change in depth of step 0 and the adjustment of width
				CavityOnlyBoundingBox = cavityForBoundingBox.GetAxisAlignedBoundingBox()
				ActualCavityWidth = CavityOnlyBoundingBox.GetWidth()
				ActualCavityHeight = CavityOnlyBoundingBox.GetHeight()
				If (MaxUcDia > ActualCavityWidth) Then
					scaleFactor = (WidthAvailable * 0.5) / MaxUcDia
				Else
					scaleFactor = (WidthAvailable * 0.5) / ActualCavityWidth
				End If

				HeightRequired = ActualCavityHeight * scaleFactor
				If (HeightRequired > HeightAvailable) Then
					scaleFactor = HeightAvailable / ActualCavityHeight
				End If
			End If

		End If

		Return scaleFactor
	End Function
	''' <summary>
	''' Fits section and top view together: the width uses the larger of the cavity width and offset
	''' + undercut diameter + margin, and the height must hold the larger of the cavity height and
	''' the undercut end plus half the margin, plus step diameter + undercut diameter + margin for
	''' the top view. With 190 by 320 available, cavity 1.0 by 4, step 0.8, undercut 1.2, offset 0.4
	''' and margin 1, width gives 190 / 2.6 ≈ 73.1, height needs 4 + 3 = 7, so 320 / 7 ≈ 45.7.
	''' </summary>
	Private Function CalculateScaleFactorIncludingUndercutTopView(Optional ByVal CavityStepDia As Double = 0, Optional ByVal UCDia As Double = 0, Optional ByVal UCEndDepth As Double = 0, Optional ByVal UCoffset As Double = 0, Optional ByVal MarginBetweenCavAndUCPreview As Double = 0.5) As Double

		Dim CavityOnlyBoundingBox As AxisAlignedBoundingBox = cavityForBoundingBox.GetAxisAlignedBoundingBox()
		Dim WidthAvailable As Double = _width - leftRightMargin * 2
		Dim HeightAvailable As Double = _height - (topBottomMargin * 2)
		Dim ActualCavityWidth As Double = CavityOnlyBoundingBox.GetWidth()
		Dim ActualCavityHeight As Double = CavityOnlyBoundingBox.GetHeight()
		Dim StepDia As Double = UCoffset + UCDia + (MarginBetweenCavAndUCPreview)

		scaleFactor = WidthAvailable / CDbl(IIf(ActualCavityWidth > (StepDia), ActualCavityWidth, (StepDia)))
		UCEndDepth = UCEndDepth + MarginBetweenCavAndUCPreview / 2
		' Reset on each call so only a step 0 shortening below changes it.
		UndercutHeightScaleFactor = 1
		Dim ActualHeight As Double = IIf(ActualCavityHeight > UCEndDepth, ActualCavityHeight, UCEndDepth)
		Dim HeightRequired As Double = ActualCavityHeight * scaleFactor

		If (geometryForRendering.StepExists(12) = True And geometryForRendering.StepExists(1) = True) Then
			Dim PreviousExistingStepNo As Short = geometryForRendering.GetPreviousExistingStep(12)
			Dim PreviousStepStartDepth As Double = geometryForRendering.GetStepDepthFromTop(PreviousExistingStepNo)
			Dim PreviousStepConeHeight As Double = geometryForRendering.GetConeHeight(PreviousExistingStepNo)
			If (geometryForRendering.GetStepDepthFromTop(12) - PreviousStepStartDepth - PreviousStepConeHeight > Utility.GetShrunkDepthOfStep12Cylinder(geometryForRendering(0))) Then
				geometryForRendering.StepDepth(12) = (PreviousStepStartDepth + PreviousStepConeHeight + Utility.GetShrunkDepthOfStep12Cylinder(geometryForRendering(0)))
				drawBreakSymbol = True
				cavityForBoundingBox = New XSectionControlCavity(geometryForRendering, _showPlugProfile, -1, False)
			End If
			' Refetch the axis aligned bounding box, because  of the adjustment of the step.
			' The adjustment might be before or after the optimum range.
			CavityOnlyBoundingBox = cavityForBoundingBox.GetAxisAlignedBoundingBox()

			ActualCavityWidth = CavityOnlyBoundingBox.GetWidth()
			ActualCavityHeight = CavityOnlyBoundingBox.GetHeight()
			scaleFactor = WidthAvailable / CDbl(IIf(ActualCavityWidth > (StepDia), ActualCavityWidth, (StepDia)))

			ActualHeight = IIf(ActualCavityHeight > UCEndDepth, ActualCavityHeight, UCEndDepth)
			If (ActualHeight + (CavityStepDia + UCDia + (MarginBetweenCavAndUCPreview))) * scaleFactor > HeightAvailable Then
				scaleFactor = (HeightAvailable) / ((ActualHeight) + (CavityStepDia + UCDia + (MarginBetweenCavAndUCPreview)))
			End If
		Else
			Dim stepDiameter As Double
			If (geometryForRendering.StepExists(12) = True) Then
				' Check the Aspect ratio of only step 12 here.
				' Regard it as a single step instrument if it does not have a cylinder (Case 6 condition).
				stepDiameter = Parse(geometryForRendering(12))
				' The top-view size is added to the step 12 length before the ten-diameter test.
				If ((Parse(geometryForRendering.StepDepth(12)) - Parse(geometryForRendering.StepDepth(0)) + (CavityStepDia + UCDia + MarginBetweenCavAndUCPreview)) / stepDiameter > 10) Then
					Dim step12BreakDepth As Double = stepDiameter * 10 + Parse(geometryForRendering.StepDepth(0))
					geometryForRendering.StepDepth(12) = step12BreakDepth
					drawBreakSymbol = True
					cavityForBoundingBox = New XSectionControlCavity(geometryForRendering, _showPlugProfile, -1, False)
				End If
				' Refetch the AABB because of the change in depth of step 12 and the adjustment of width
				CavityOnlyBoundingBox = cavityForBoundingBox.GetAxisAlignedBoundingBox()
				ActualCavityWidth = CavityOnlyBoundingBox.GetWidth()
				ActualCavityHeight = CavityOnlyBoundingBox.GetHeight()
				scaleFactor = WidthAvailable / CDbl(IIf(ActualCavityWidth > (StepDia), ActualCavityWidth, (StepDia)))
				ActualHeight = IIf(ActualCavityHeight > UCEndDepth, ActualCavityHeight, UCEndDepth)
				If (ActualHeight + (CavityStepDia + UCDia + (MarginBetweenCavAndUCPreview))) * scaleFactor > HeightAvailable Then
					scaleFactor = (HeightAvailable) / ((ActualHeight) + (CavityStepDia + UCDia + (MarginBetweenCavAndUCPreview)))
				End If
			Else
				stepDiameter = Parse(geometryForRendering(0))
				If ((Parse(geometryForRendering.StepDepth(0)) + (CavityStepDia + UCDia + MarginBetweenCavAndUCPreview)) / stepDiameter > 10) Then
					' Recorded before step 0 is cut to ten diameters so undercut heights shrink by
					' the same ratio; step 0 at 20 with diameter 1 gives 0.5.
					UndercutHeightScaleFactor = (stepDiameter * 10) / CDbl(geometryForRendering.StepDepth(0))
					geometryForRendering.StepDepth(0) = stepDiameter * 10
					drawBreakSymbol = False
					cavityForBoundingBox = New XSectionControlCavity(geometryForRendering, _showPlugProfile, -1, False)
				End If
				' Refetch the AABB because of the change in depth of step 0 and the adjustment of width
				CavityOnlyBoundingBox = cavityForBoundingBox.GetAxisAlignedBoundingBox()
				ActualCavityWidth = CavityOnlyBoundingBox.GetWidth()
				ActualCavityHeight = CavityOnlyBoundingBox.GetHeight()
				scaleFactor = (WidthAvailable * 0.5) / CDbl(IIf(ActualCavityWidth > (StepDia), ActualCavityWidth, (StepDia)))
				ActualHeight = IIf(ActualCavityHeight > UCEndDepth, ActualCavityHeight, UCEndDepth)
				If (ActualHeight + (CavityStepDia + UCDia + MarginBetweenCavAndUCPreview)) * scaleFactor > HeightAvailable Then
					scaleFactor = (HeightAvailable) / ((ActualHeight) + (CavityStepDia + UCDia + MarginBetweenCavAndUCPreview))
				End If
			End If
		End If
		Return scaleFactor
	End Function


	''' <summary>
	''' Constructor for the control.
	''' </summary>
	''' <param name="width">Width of the control.</param>
	''' <param name="height">Height of the control.</param>
	''' <param name="cavityToDraw">Cavity specifics to be passed to the control for drawing the cavity step diagram.</param>
	Public Sub New(ByVal width As Double, ByVal height As Double, ByVal cavityToDraw As Cavity, ByVal lengthUnit As String)
		InitializeComponent()
		Me._width = width
		Me._height = height
		' ScA = 1 makes the colour opaque, since a Color field starts with alpha 0.
		Me._deadAreaColor.ScA = 1
		Me._deadAreaColor.R = 102
		Me._deadAreaColor.G = 102
		Me._deadAreaColor.B = 102
		Me._workingAreaColor.ScA = 1
		Me._workingAreaColor.R = 255
		Me._workingAreaColor.G = 0
		Me._workingAreaColor.B = 0
		Me._backgroundColor.A = 255
		Me._backgroundColor.R = 236
		Me._backgroundColor.G = 233
		Me._backgroundColor.B = 216
		Utility.BackgroundColor = Me._backgroundColor
		' The colours and Utility.BackgroundColor are already set when this throws.
		If (cavityToDraw Is Nothing) Then
			Throw New System.ArgumentNullException("cavityToDraw")
		End If
		Me._cavityToDraw = cavityToDraw
		actualGeometry = New CavityGeometry(cavityToDraw)
		geometryForRendering = New CavityGeometry(cavityToDraw)
		cavityForBoundingBox = New XSectionControlCavity(geometryForRendering, _showPlugProfile, -1, False)
		units = lengthUnit
		' Needs _width and _height, assigned above.
		CalculateScaleFactor()
		dimensionValueID = 1
	End Sub
	''' <summary>
	''' Handles LostKeyboardFocus for any textbox on drawingsuface i.e; dimension's value,name and nomenclature
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="e"></param>
	Private Sub UpdateDimension(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
		If Not e.Handled Then
			If TypeOf (sender) Is TextBox Then
				Dim arrowedTextbox As TextBox = CType(sender, TextBox)
				Dim identifyingName As String = arrowedTextbox.Name
				Dim dimensionInput As String = arrowedTextbox.Text
				Dim controlChild As TextBox
				' The box losing focus is not the focused one, so this finds the newly focused box
				' and stores its Tag.
				For Each item As UIElement In drawingSurface.Children
					If TypeOf item Is TextBox Then
						controlChild = CType(item, TextBox)
						If controlChild.IsKeyboardFocused Then
							Utility.focusToSetToID = controlChild.Tag
						End If
					End If
				Next
				If identifyingName = "PlugHeight" Then ' plugheight
					UpdatePlugHeight(identifyingName, dimensionInput)
				ElseIf identifyingName = "LSDepth" Then
					UpdateLSDepth(identifyingName, dimensionInput)
				ElseIf identifyingName.StartsWith("DrillDepth") Then
					UpdateDrillDepth(identifyingName, dimensionInput)
				ElseIf identifyingName.StartsWith("Step") Then
					UpdateStepDimension(identifyingName, dimensionInput)
				ElseIf identifyingName.StartsWith("Port") Then
					UpdatePortDimension(identifyingName, dimensionInput)
				ElseIf identifyingName.StartsWith("NetNameOfPortNumber") Then

					UpdateNetName(identifyingName, dimensionInput)

				End If

				' Rebuilt and refitted after every edit, changed or not.
				actualGeometry.CommitDimensions()
				geometryForRendering = New CavityGeometry(_cavityToDraw)
				cavityForBoundingBox = New XSectionControlCavity(geometryForRendering, _showPlugProfile, -1, False)
				drawBreakSymbol = False
				CalculateScaleFactor()
			End If
			If refreshRequired = True Then
				RaiseEvent NeedsRefresh()
			End If
			e.Handled = True
		End If
	End Sub
	''' <summary>
	''' Update the Undercut properties ,handles lost keyboard focus event on drawingsurface for undercut's textbox
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="e"></param>
	Private Sub UpdateUCDimension(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
		If Not e.Handled Then
			' Cleared first so only a change made in this handler triggers the redraw.
			refreshRequired = False
			Dim arrowedTextBox As TextBox
			If TypeOf (sender) Is TextBox Then
				arrowedTextBox = CType(sender, TextBox)
				Dim identifyingName As String = arrowedTextBox.Name
				Dim dimensionInput As String = arrowedTextBox.Text
				Dim controlChild As System.Windows.Controls.TextBox
				For Each item As UIElement In drawingSurface.Children
					If TypeOf item Is TextBox Then
						controlChild = CType(item, TextBox)
						If controlChild.IsKeyboardFocused Then
							Utility.focusToSetToID = controlChild.Tag
						End If
					End If
				Next

				' This branch marks the event handled and returns before refreshRequired is
				' checked, so no redraw happens.
				If Not ValidateValue(dimensionInput) Then
					e.Handled = True
					Select Case arrowedTextBox.Name
						Case "UndercutOffset"
							_Undercut.OffsetDistance = 0
						Case "UndercutDiameter"
							_Undercut.Diameter = 0
						Case "UndercutDepth"
							_Undercut.Depth = 0
						Case "UndercutHeight"
							_Undercut.Height = 0
					End Select
					arrowedTextBox.Foreground = Brushes.Red
					RaiseEvent DimensionLostKeyboardFocus(arrowedTextBox.Name, "")
					Return
				End If
				' Name comparisons here ignore case.
				If identifyingName.ToUpper() = "UndercutOffset".ToUpper Then
					If _Undercut.OffsetDistance <> Parse(dimensionInput) Then
						Dim IsValidFlag As Boolean = True
						If _cavityToDraw.CavityType = "DH" Then
							If Not ValidateValue(dimensionInput) Then
								IsValidFlag = False
							End If
						Else
							If Not ValidateValueExcludingZero(dimensionInput) Then
								IsValidFlag = False
							End If
						End If
						If IsValidFlag = False Then
							arrowedTextBox.Foreground = Brushes.Red
						Else
							arrowedTextBox.Foreground = Brushes.Black
						End If
						refreshRequired = True
						_Undercut.OffsetDistance = Parse(dimensionInput)
						_UCoffset = _Undercut.OffsetDistance
					End If
				ElseIf identifyingName.StartsWith("UndercutDepth") Then
					If _Undercut.Depth <> Parse(dimensionInput) Then
						Dim IsValidFlag As Boolean = True
						If _cavityToDraw.CavityType = "DH" Then
							If Not ValidateValue(dimensionInput) Then
								IsValidFlag = False
							End If
						Else
							If Not ValidateValueExcludingZero(dimensionInput) Then
								IsValidFlag = False
							End If
						End If
						If IsValidFlag = False Then
							arrowedTextBox.Foreground = Brushes.Red
						Else
							arrowedTextBox.Foreground = Brushes.Black
						End If
						refreshRequired = True
						' The typed depth is relative to the LS circle; with the circle at 1.5 and
						' 0.4 typed, the stored depth becomes 1.1 above the LS or 1.9 below.
						If _cavityToDraw.IsSunCavity Then

							If IsUCAboveLS = True Then
								_Undercut.Depth = Parse(_cavityToDraw.GetCircleDepth(_cavityToDraw.LSCircleNumber)) - Parse(dimensionInput)
							Else
								_Undercut.Depth = Parse(_cavityToDraw.GetCircleDepth(_cavityToDraw.LSCircleNumber)) + Parse(dimensionInput)
							End If
						Else
							_Undercut.Depth = Parse(dimensionInput)
						End If
					End If

				ElseIf identifyingName.ToUpper() = "UndercutDiameter".ToUpper Then
					If _Undercut.Diameter <> Parse(dimensionInput) Then
						If Not ValidateValueExcludingZero(dimensionInput) Then
							arrowedTextBox.Foreground = Brushes.Red
						Else
							arrowedTextBox.Foreground = Brushes.Black
						End If
						_Undercut.Diameter = Parse(dimensionInput)
						refreshRequired = True
					End If
				ElseIf identifyingName.ToUpper() = "UndercutHeight".ToUpper Then
					If _Undercut.Height <> Parse(dimensionInput) Then
						If Not ValidateValueExcludingZero(dimensionInput) Then
							arrowedTextBox.Foreground = Brushes.Red
						Else
							arrowedTextBox.Foreground = Brushes.Black
						End If
						_Undercut.Height = Parse(dimensionInput)
						refreshRequired = True
					End If
				End If
			End If
			If refreshRequired = True Then
				If Not arrowedTextBox Is Nothing And arrowedTextBox.Text.Trim() <> "" Then

					RaiseEvent DimensionLostKeyboardFocus(arrowedTextBox.Name, arrowedTextBox.Text)
					ReloadUCWithCavity()
				End If

			End If
			e.Handled = True
		End If


	End Sub
	''' <summary>
	''' Ignores non-numeric or negative input and writes the typed string only when its value
	''' differs.
	''' </summary>
	Private Sub UpdatePlugHeight(ByVal identifyingName As String, ByVal value As String)

		If IsNumeric(value) Then
			If Parse(value) < 0 Then
				Exit Sub
			End If
			If Not Parse(_cavityToDraw.PlugHeadHeight) = Parse(value) Then
				_cavityToDraw.PlugHeadHeight = value

				refreshRequired = True
			End If
		End If

	End Sub
	''' <summary>
	''' Accepts a value from MinLSDepth to MaxLSDepth inclusive; with 0.5 to 3, a value of 3.2 is
	''' ignored.
	''' </summary>
	Private Sub UpdateLSDepth(ByVal identifyingName As String, ByVal value As String)
		If IsNumeric(value) Then
			If Parse(value) < 0 Then
				Exit Sub
			End If
			Dim mininumLSdepth As Double = Parse(_cavityToDraw.MinLSDepth)
			If Parse(value) > _cavityToDraw.MaxLSDepth Or Parse(value) < mininumLSdepth Then
				Exit Sub
			End If
			If Not Parse(_cavityToDraw.LSDepth) = Parse(value) Then
				_cavityToDraw.LSDepth = value
				refreshRequired = True
			End If
		End If

	End Sub
	''' <summary>
	''' Accepts numeric text of zero or more; the next function also rejects zero.
	''' </summary>
	Private Function ValidateValue(ByVal value As String) As Boolean

		If Not IsNumeric(value) Then
			Return False
		End If
		If Parse(value) < 0 Then
			Return False
		End If
		Return True
	End Function
	Private Function ValidateValueExcludingZero(ByVal value As String) As Boolean
		If Not IsNumeric(value) Then
			Return False
		End If
		If Parse(value) <= 0 Then
			Return False
		End If
		Return True
	End Function
	''' <summary>
	''' Writes step 12 when it exists, else step 0, ignoring zero or negative input. For step 12 the
	''' new depth must lie below the end of the previous step plus its cone, plus step 12's cone
	''' when measured to the tip; sun cavities add OffsetDistance because the dimension starts at
	''' the manifold surface. Changes under Utility.tolerance are ignored; with the previous step 0
	''' at 1.0 and cone 0.2, typing 3.0 stores 3.0, or 2.7 to the tip with cone 0.3.
	''' </summary>
	Private Sub UpdateDrillDepth(ByVal identifyingName As String, ByVal value As String)

		If IsNumeric(value) Then
			If Parse(value) <= 0 Then
				Exit Sub
			End If
			Dim StepIndexOfDrill As Integer
			If (actualGeometry.StepExists(12) = True) Then
				StepIndexOfDrill = 12
			Else
				StepIndexOfDrill = 0
			End If

			If StepIndexOfDrill = 12 Then
				Dim DepthToCompare As Double
				Dim LastStep As Short = actualGeometry.GetPreviousExistingStep(StepIndexOfDrill)
				Dim coneHeight As Double = actualGeometry.GetConeHeight(LastStep)

				' Step depths other than step 0's are stored relative to step 0, so its depth from
				' top is added.
				If LastStep = 0 Then
					DepthToCompare = Parse(actualGeometry.StepDepth(LastStep))
				Else
					DepthToCompare = Parse(actualGeometry.StepDepth(LastStep)) + actualGeometry.GetStepDepthFromTop(0)
				End If
				Dim offset As Double
				Dim DepthofDrill As Double
				If _cavityToDraw.IsSunCavity = True Then
					offset = Parse(_cavityToDraw.OffsetDistance)
					DepthofDrill = Parse(value) + offset
				Else
					offset = 0
					DepthofDrill = Parse(value)
				End If
				If identifyingName.EndsWith("ToTip") Then
					Dim coneHeight12 As Double = actualGeometry.GetConeHeight(StepIndexOfDrill)
					If Not DepthofDrill <= DepthToCompare + coneHeight + coneHeight12 Then
						If Math.Abs(Parse(actualGeometry.StepDepth(StepIndexOfDrill)) - (DepthofDrill - coneHeight12)) > Utility.tolerance Then

							actualGeometry.StepDepth(StepIndexOfDrill) = DepthofDrill - coneHeight12
							refreshRequired = True
						End If
					End If
				Else
					If Not (DepthofDrill <= DepthToCompare + coneHeight) Then
						If Math.Abs(Parse(actualGeometry.StepDepth(StepIndexOfDrill)) - (DepthofDrill)) > Utility.tolerance Then

							actualGeometry.StepDepth(StepIndexOfDrill) = DepthofDrill
							refreshRequired = True
						End If
					End If
				End If
			Else
				If identifyingName.EndsWith("ToTip") Then
					Dim coneHeight As Double = actualGeometry.GetConeHeight(StepIndexOfDrill)
					If Not (Parse(value) <= coneHeight) Then
						If Math.Abs(Parse(actualGeometry.StepDepth(StepIndexOfDrill)) - (Parse(value) - coneHeight)) > Utility.tolerance Then
							actualGeometry.StepDepth(StepIndexOfDrill) = Parse(value) - coneHeight
							refreshRequired = True
						End If
					End If
				Else
					If Parse(actualGeometry.StepDepth(StepIndexOfDrill)) <> Parse(value) Then
						actualGeometry.StepDepth(StepIndexOfDrill) = value
						refreshRequired = True
					End If
				End If
			End If
		End If

	End Sub
	''' <summary>
	''' Parses the step number from names such as "Step3Diameter": dropping the 8-character suffix
	''' leaves "Step3", and the text after the four-character "Step" gives 3. An
	''' ArgumentOutOfRangeException from the geometry indexer is swallowed, so that edit is ignored.
	''' </summary>
	Private Sub UpdateStepDimension(ByVal identifyingName As String, ByVal value As String)
		If IsNumeric(value) Then
			' Identify whether we have a change in depth or diameter
			If identifyingName.EndsWith("Diameter") Then
				identifyingName = identifyingName.Substring(0, identifyingName.Length - 8)
				' Extract the step number from the Identifying Name
				Dim editedStep As Integer = identifyingName.Substring(4)
				Try
					' Here we need to validate the face diameter against the centerline diameter also.
					If Parse(actualGeometry(editedStep)) <> Parse(value) Then

						actualGeometry(editedStep) = value
						refreshRequired = True
					End If
				Catch e As System.ArgumentOutOfRangeException
				End Try
			ElseIf identifyingName.EndsWith("Depth") Then
				identifyingName = identifyingName.Substring(0, identifyingName.Length - 5)
				' Extract the step number from the Identifying Name
				Dim editedStep As Integer = identifyingName.Substring(4)
				Try
					If Parse(actualGeometry.StepDepth(editedStep)) <> Parse(value) Then

						actualGeometry.StepDepth(editedStep) = value
						refreshRequired = True
					End If
				Catch e As System.ArgumentOutOfRangeException
				End Try
			End If
		End If
	End Sub
	''' <summary>
	''' Rejects zero or negative input. A new port diameter must leave the radius short of the
	''' nearer of step 0's top and the cavity bottom; with step 0 at 0.25, port depth 1 and height 4
	''' the nearer is 1.0 above, so diameter 2.0 is refused.
	''' </summary>
	Private Sub UpdatePortDimension(ByVal identifyingName As String, ByVal value As String)
		If IsNumeric(value) Then
			If Parse(value) <= 0 Then
				Exit Sub
			End If
			If identifyingName.EndsWith("Diameter") Then
				identifyingName = identifyingName.Substring(0, identifyingName.Length - 8)
				' Extract the port number from the Identifying Name
				Dim editedPort As Integer = identifyingName.Substring(4)
				Dim portDepth As Double = Parse(_cavityToDraw.GetPortDepth(editedPort)) + Parse(actualGeometry.StepDepth(0))
				If ((portDepth - actualGeometry.GetStepDepthFromTop(0)) < (actualGeometry.GetCavityHeight() - portDepth)) Then
					If (Parse(value) / 2 >= (portDepth - actualGeometry.GetStepDepthFromTop(0))) Then
						Return
					End If
				Else
					If (Parse(value) / 2 >= (actualGeometry.GetCavityHeight() - portDepth)) Then
						Return
					End If
				End If
				If (Parse(_cavityToDraw.GetPortDia(editedPort)) <> Parse(value)) Then
					_cavityToDraw.SetPortDia(editedPort, value)
					refreshRequired = True
				End If
			ElseIf identifyingName.EndsWith("Depth") Then
				identifyingName = identifyingName.Substring(0, identifyingName.Length - 5)
				' Extract the port number from the Identifying Name
				Dim editedPort As Integer = identifyingName.Substring(4)
				' Bottom ports must stay shallower than the cavity height less step 0's depth; for
				' "PORT" cavities the insertion depth follows the port depth.
				If (_cavityToDraw.GetIsBottomPort(editedPort)) Then
					If Parse(value) >= actualGeometry.GetCavityHeight() - actualGeometry.GetStepDepthFromTop(0) Then
						Return
					End If
					If (Parse(_cavityToDraw.GetPortDepth(editedPort)) <> Parse(value)) Then
						_cavityToDraw.SetPortDepth(editedPort, value)
						If _cavityToDraw.CavityType.ToUpper().Trim() = "PORT" Then
							_cavityToDraw.InsertionDepth = value
						End If
						refreshRequired = True
					End If
				Else

					' Side ports must keep their whole span, depth ± half the diameter, between
					' step 0's top and the cavity bottom.
					Dim portDepth As Double = Parse(value) + Parse(actualGeometry.StepDepth(0))
					Dim _upperlimit As Double = portDepth - (Parse(_cavityToDraw.GetPortDia(editedPort)) / 2)
					Dim _bottomlimit As Double = portDepth + (Parse(_cavityToDraw.GetPortDia(editedPort)) / 2)
					If Not _upperlimit < actualGeometry.GetStepDepthFromTop(0) Then
						If Not _bottomlimit >= actualGeometry.GetCavityHeight() Then
							If (Parse(_cavityToDraw.GetPortDepth(editedPort)) <> Parse(value)) Then
								_cavityToDraw.SetPortDepth(editedPort, value)
								refreshRequired = True
							End If
						End If
					End If
				End If
			End If
		End If
	End Sub
	''' <summary>
	''' Skips the 19-character "NetNameOfPortNumber" prefix to read the port; "NetNameOfPortNumber2"
	''' edits _nets(1).
	''' </summary>
	Private Sub UpdateNetName(ByVal identifyingName As String, ByVal value As String)
		Dim editedPort As Integer = identifyingName.Substring(19)
		If Not _nets Is Nothing AndAlso _nets.Length >= editedPort Then
			If Not _nets(editedPort - 1).Netname = value Then
				_nets(editedPort - 1).Netname = value
				refreshRequired = True
				' This will happen only if we are dealing with Update of SS or a CM.
				RaiseEvent NetnameChanged(editedPort - 1)
			End If
		End If
	End Sub
	''' <summary>
	''' Adds a checkbox for the undercut tool.
	''' </summary>
	''' <param name="location">The point where the checkbox's top left corner is to be placed. The point is on the drawing surface.</param>
	''' <param name="identifyingName">The name that will be used to identify the checkbox, in future.</param>
	''' <returns>The inserted checkbox.</returns>
	Private Function AddCheckBox(ByVal location As Point, ByVal identifyingName As String, ByVal IsChecked As Boolean) As CheckBox
		Dim chk As New CheckBox()

		chk.Content = "Concentric"
		chk.VerticalContentAlignment = VerticalAlignment.Center
		chk.VerticalAlignment = VerticalAlignment.Center
		chk.Height = 20

		chk.Padding = New Thickness(4, 2, 0, 0)
		chk.Name = identifyingName

		chk.Foreground = Brushes.Black
		chk.IsChecked = IsChecked

		chk.RenderTransform = New TranslateTransform(location.X, location.Y - chk.Height * 2)

		drawingSurface.Children.Add(chk)

		AddHandler chk.PreviewMouseLeftButtonUp, AddressOf RaiseCheckboxCheckedEvent

		Return chk
	End Function

	''' <summary>
	''' Runs before the click toggles the box, so IsChecked holds the old state. Becoming concentric
	''' saves the offset and sets it to 0; becoming offset restores the saved offset, or
	''' ZeroTolerence when it was 0, so the offset dimension has length.
	''' </summary>
	Private Sub RaiseCheckboxCheckedEvent(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
		If TypeOf (sender) Is CheckBox Then

			Dim senderCheckbox As CheckBox = CType(sender, CheckBox)
			If Not senderCheckbox.IsChecked Then
				_UCoffset = _Undercut.OffsetDistance
				_Undercut.OffsetDistance = 0
			Else
				If _UCoffset = 0 Then
					_UCoffset = ZeroTolerence

				End If
				_Undercut.OffsetDistance = _UCoffset
			End If

			' Sends the pre-toggle state.
			RaiseEvent ConcentricCheckboxChecked(senderCheckbox.IsChecked.Value)

		End If
	End Sub

	''' <summary>
	''' Gets/sets the showing of plug profile on the drawing.
	''' </summary>
	Public Property ShowPlugProfile() As Boolean
		Get
			Return _showPlugProfile
		End Get
		Set(ByVal value As Boolean)
			_showPlugProfile = value
			' The geometryForRendering has a plug offset applied to the top, if a plug exists.
			' Since the ShowPlugProfile property is not in sync with the plug existence criteria, after change in value
			' of this property, the plug existence criteria should be synchronized, hence a new variable for gemoetryForRendering
			' is set.
			geometryForRendering = New CavityGeometry(_cavityToDraw)
			cavityForBoundingBox = New XSectionControlCavity(geometryForRendering, _showPlugProfile, -1, False)
			' The break flag is cleared and the scale refitted, but nothing is redrawn until the
			' next Draw.
			drawBreakSymbol = False
			CalculateScaleFactor()
		End Set
	End Property
	''' <summary>
	''' Gets/sets the showing of  manifold surface
	''' </summary>
	Public Property ShowManifoldSurface() As Boolean
		Get
			Return _showManifoldSurface
		End Get
		Set(ByVal value As Boolean)
			' Takes effect on the next Draw or DrawCavity; nothing is redrawn here.
			_showManifoldSurface = value

		End Set
	End Property
	''' <summary>
	''' Gets/sets to show LS label or not 
	''' </summary>
	Public Property ShowLSLabel() As Boolean
		Get
			Return _showLSLabel
		End Get
		Set(ByVal value As Boolean)
			_showLSLabel = value

		End Set
	End Property
	''' <summary>
	''' Gets/sets the Cavity assigned to this control
	''' </summary>
	Public Property CavityToDraw() As Cavity
		Get
			Return _cavityToDraw
		End Get
		Set(ByVal value As Cavity)
			_cavityToDraw = value
			actualGeometry = New CavityGeometry(_cavityToDraw)
			' The geometryForRendering has a plug offset applied to the top, if a plug exists.
			' Since the ShowPlugProfile property is not in sync with the plug existence criteria, after change in value
			' of this property, the plug existence criteria should be synchronized, hence a new variable for gemoetryForRendering
			' is set.
			geometryForRendering = New CavityGeometry(_cavityToDraw)
			cavityForBoundingBox = New XSectionControlCavity(geometryForRendering, _showPlugProfile, -1, False)
			drawBreakSymbol = False
			CalculateScaleFactor()
			dimensionValueID = 0
		End Set
	End Property
	''' <summary>
	'''Returns the width of the drawing
	'''</summary>
	Public Property Width() As Double
		Get
			Return _width
		End Get
		Set(ByVal value As Double)
			_width = value
		End Set
	End Property
	''' <summary>
	'''Returns the height of the drawing
	'''</summary>
	Public Property Height() As Double
		Get
			Return _height
		End Get
		Set(ByVal value As Double)
			_height = value
		End Set
	End Property
	''' <summary>
	'''Gets/sets the color used to shade the dead area
	'''</summary>
	Public Property DeadAreaColor() As Integer
		Get
			' Colours pass through Utility as packed integers; the setter changes only R, G and B,
			' so alpha keeps its value.
			Return Utility.GetColor(_deadAreaColor.R, _deadAreaColor.G, _deadAreaColor.B)
		End Get
		Set(ByVal value As Integer)
			_deadAreaColor.R = Utility.GetColorComponent(value, Utility.ColorComponentEnum.Red)
			_deadAreaColor.G = Utility.GetColorComponent(value, Utility.ColorComponentEnum.Green)
			_deadAreaColor.B = Utility.GetColorComponent(value, Utility.ColorComponentEnum.Blue)
		End Set
	End Property
	''' <summary>
	'''Gets/sets the color used to shade the working area
	'''</summary>
	Public Property WorkingAreaColor() As Integer
		Get
			Return Utility.GetColor(_workingAreaColor.R, _workingAreaColor.G, _workingAreaColor.B)
		End Get
		Set(ByVal value As Integer)
			_workingAreaColor.R = Utility.GetColorComponent(value, Utility.ColorComponentEnum.Red)
			_workingAreaColor.G = Utility.GetColorComponent(value, Utility.ColorComponentEnum.Green)
			_workingAreaColor.B = Utility.GetColorComponent(value, Utility.ColorComponentEnum.Blue)
		End Set
	End Property
	''' <summary>
	'''Gets/sets the color used to shade the background
	'''</summary>
	Public Property BackgroundColor() As Integer
		Get
			Return Utility.GetColor(_backgroundColor.R, _backgroundColor.G, _backgroundColor.B)
		End Get
		Set(ByVal value As Integer)
			_backgroundColor.R = Utility.GetColorComponent(value, Utility.ColorComponentEnum.Red)
			_backgroundColor.G = Utility.GetColorComponent(value, Utility.ColorComponentEnum.Green)
			_backgroundColor.B = Utility.GetColorComponent(value, Utility.ColorComponentEnum.Blue)
			' Utility.BackgroundColor is refreshed along with the field, as in the constructor.
			Utility.BackgroundColor = Me._backgroundColor
		End Set
	End Property
	''' <summary>
	''' Gets/sets the Net to be used for constructing the control.
	''' </summary>
	Public Property Nets() As Net()
		Get
			Return _nets
		End Get
		Set(ByVal value As Net())
			' Indexed by port number minus one in the drawing and net-name code.
			_nets = value
		End Set
	End Property
	''' <summary>
	''' Gets/sets whether depths are dimensioned from the LS circle.
	'''</summary>
	Public Property ShowDimensionFromLS() As Boolean
		Get
			Return _showDimensionFromLS
		End Get
		Set(ByVal value As Boolean)
			' Only has an effect for sun cavities, where step, port and undercut depths are then
			' measured from the LS step.
			_showDimensionFromLS = value
		End Set
	End Property
	''' <summary>
	'''Show or hide port Name
	'''</summary>
	Public Property ShowPortName() As Boolean
		Get
			Return _showPortName
		End Get
		Set(ByVal value As Boolean)
			_showPortName = value
		End Set
	End Property
	''' <summary>
	'''Show or hide net name
	'''</summary>
	Public Property ShowNetName() As Boolean
		Get
			Return _showNetName
		End Get
		Set(ByVal value As Boolean)
			_showNetName = value
		End Set
	End Property

	Private _cavityToDraw As Cavity
	Private _showPlugProfile As Boolean
	Private _showManifoldSurface As Boolean
	Private _showLSLabel As Boolean
	Private _width As Double
	Private _height As Double
	Private _deadAreaColor As Color
	Private _workingAreaColor As Color
	Private _backgroundColor As Color
	Private _nets As Net()
	Private _showDimensionFromLS As Boolean
	Private _showPortName As Boolean
	Private _showNetName As Boolean
	''' <summary>
	'''The WorldCoordinateSystem, which is the transform that converts the drawing units from points to inches.
	''' The scale factor parameter is used in the transform only when the descendant is to be drawn, not when doing measurements, since measurements
	'''happen in inches/mm.
	''' </summary>
	Private wcs As New Matrix(1, 0, 0, 1, 0, 0)
	''' <summary>
	''' Pixels per drawing unit, recomputed by the scale routines or supplied to
	''' DrawUndercutTopView.
	''' </summary>
	Private scaleFactor As Double

	''' <summary>
	''' Saves DrawWithUndercuts' arguments for ReloadUCWithCavity.
	''' </summary>
	Private Sub StoreUCsValuesForRedraw(ByVal DrawMandatoryUC As Boolean, ByVal DrawOptionalUC As Boolean, ByVal UndercutColl As Collection, Optional ByVal ShowCenterlineForMandatoryUC As Boolean = True, Optional ByVal ShowCenterlineForOptionalUC As Boolean = False, Optional ByVal UndercutIndexForShowingTopView As Short = 1, Optional ByVal ShowTopViewofcavity As Boolean = False, Optional ByVal IsUCReadOnlyDim As Boolean = True)
		_DrawMandatoryUC = DrawMandatoryUC
		_DrawOptionalUC = DrawOptionalUC
		_UndercutColl = UndercutColl
		_ShowCenterlineForMandatoryUC = ShowCenterlineForMandatoryUC
		_ShowCenterlineForOptionalUC = ShowCenterlineForOptionalUC
		_UndercutIndexForShowingTopView = UndercutIndexForShowingTopView
		_ShowTopViewofcavity = ShowTopViewofcavity
		_IsUCReadOnlyDim = IsUCReadOnlyDim

	End Sub

	''' <summary>
	''' Redraws with the offset RaiseCheckboxCheckedEvent has just changed.
	''' </summary>
	Private Sub chkIsConcentric_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles chkIsConcentric.Checked
		If chkIsConcentric.IsChecked Then
			ReloadUCWithCavity()
		End If
	End Sub

	Private Sub chkIsConcentric_Unchecked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles chkIsConcentric.Unchecked
		If Not chkIsConcentric.IsChecked Then
			ReloadUCWithCavity()
		End If
	End Sub

	''' <summary>
	''' Redraw the control with undercut added
	''' </summary>
	Public Sub ReloadUCWithCavity()

		EraseDrawing()
		DrawWithUndercuts(_DrawMandatoryUC, _DrawOptionalUC, _UndercutColl, _ShowCenterlineForMandatoryUC, _ShowCenterlineForOptionalUC, _UndercutIndexForShowingTopView, _ShowTopViewofcavity, _IsUCReadOnlyDim)

	End Sub

	''' <summary>
	''' Returns current undercut values converted to strings; for sun cavities the depth is given
	''' relative to the LS circle, so 1.9 with the circle at 1.5 gives 0.4. Returns an empty string
	''' with no undercut and Nothing for unknown names.
	''' </summary>
	Public Function GetUndercutUpdatedValue(ByVal IdentifierName As String) As String
		If Not _Undercut Is Nothing Then
			Select Case IdentifierName

				Case "UndercutOffset"
					Return _Undercut.OffsetDistance

				Case "UndercutDiameter"
					Return _Undercut.Diameter

				Case "UndercutDepth"
					Dim value As Double = _Undercut.Depth
					If _cavityToDraw.IsSunCavity Then
						value = value - Parse(_cavityToDraw.GetCircleDepth(_cavityToDraw.LSCircleNumber))
					End If
					Return value

				Case "UndercutHeight"
					Return _Undercut.Height

				Case "ChkConcentric"
					Return chkIsConcentric.IsChecked.Value
			End Select
		Else
			Return ""
		End If
		Return Nothing
	End Function
	''' <summary>
	''' Sets Focus to the TextBox
	''' </summary>
	''' <param name="IndentifierName"></param>
	Public Sub SetFocusToTextBox(ByVal IndentifierName As String)
		If Not drawingSurface Is Nothing Then
			For Each item As UIElement In drawingSurface.Children
				If TypeOf item Is TextBox Then
					Dim arrowedTextbox As TextBox = CType(item, TextBox)
					If arrowedTextbox.Name = IndentifierName Then
						Utility.focusToSetToID = arrowedTextbox.Tag
						arrowedTextbox.Focus()
					End If
				End If
			Next
		End If
	End Sub
End Class
