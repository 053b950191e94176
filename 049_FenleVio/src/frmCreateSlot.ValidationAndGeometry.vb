' Validates the slot dialog's inputs and computes the geometry needed to place a slot between a
' selected cavity and a connecting cavity port. The point helpers turn SolidWorks MathPoints from
' meters into document units and measure distances. The depth helpers project the offset between
' the parent cavity point and the connecting port onto the parent axis, and read circle and port
' data from CavityData. The slot diameter, width and depth validators compare text box values
' against limits from cavity data. On failure they show a localized message, restore the box from
' its Tag and return False.
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swcommands
Imports SolidWorks.Interop.swpublished
Imports Microsoft.Win32
Imports System
Imports System.Runtime.InteropServices
Imports System.Math
Imports VESTCavityStructure985
Imports VESTReadCavityData985.Extensions.classes
Imports VestLocalization
Imports IxmeMex
Imports VESTNetColor985
Imports VESTColorCavity985.Interfaces
Imports RalvoDor
Imports VESTVirtualFeature985
Imports VESTCavityGraphics985
Imports VelviNex

Partial Friend Class frmCreateSlot
    Inherits System.Windows.Forms.Form

#Region "Class Level variables/constants"

#End Region

    'This function is used to transform the given point
    Public Function TransformPoint(ByVal swMathUtil As MathUtility, ByVal oPoint As MathPoint, ByRef nUnit As Integer) As MathPoint
        ' The MathPoint is taken as meters. The result is a new point in inches when nUnit is 3
        ' and in millimeters for any other value; for example, 0.0254 m with nUnit 3 gives 1.0.
        Dim daArray(2) As Double

        Dim nMeters As Double
        If nUnit = 3 Then
            nMeters = 39.37007874015748 'inches
        Else
            nMeters = 1000 'mm
        End If

        'Scale the Point
        daArray(0) = nMeters * oPoint.ArrayData(0) 'convert from meters
        daArray(1) = nMeters * oPoint.ArrayData(1)
        daArray(2) = nMeters * oPoint.ArrayData(2)

        ' oPoint is passed ByVal, so this reassignment leaves the caller's point untouched.
        oPoint = swMathUtil.CreatePoint(daArray)
        TransformPoint = oPoint

    End Function
    Private Sub GetPortDiaAndDepth(ByVal PortNumber As Short, ByRef PortDia As Double, ByRef PortDepthFromSurface As Double, ByRef CavityDiaAtPortDepth As Double, ByRef oCavity As CavityData, ByRef LengthUnit As Integer)
        Dim PortDepthFromCircle As Double
        Dim conversionFactor As Double

        ' Cavity data values are in document units and the factor converts them to meters. For any
        ' unit other than millimeters or inches the factor stays 0, so every output computed below
        ' becomes 0.
        If LengthUnit = swLengthUnit_e.swMM Then
            conversionFactor = 0.001 ' (from mm to m)
        ElseIf LengthUnit = swLengthUnit_e.swINCHES Then
            conversionFactor = 0.0254 ' (from in to m)
        End If

        ' Only CV cavities are processed; for other types the ByRef outputs keep whatever the
        ' caller passed in.
        If UCase(oCavity.CavityType) = "CV" Then
            'Port Depth Here we are considering the port depth which is >= selected slot depth
            PortDepthFromCircle = CDbl(oCavity.GetPortDepth(PortNumber))
            ' Port depth is stored relative to circle 0, so circle 0's depth is added to get the
            ' depth from the surface. For example, port depth 5 and Circle0Depth 2 in millimeters
            ' give (5+2)*0.001 = 0.007 m.
            PortDepthFromSurface = (CDbl(oCavity.GetPortDepth(PortNumber)) + CDbl(oCavity.Circle0Depth)) * conversionFactor
            'Port diameter
            PortDia = evaluateCircleDia(oCavity.GetPortDiameter(PortNumber)) * conversionFactor
            If PortDia <> 0 Then
                ' Circles 1 to 12 are scanned in order, comparing unconverted values, and the
                ' first circle whose depth reaches the port depth supplies the diameter. Blank
                ' circle depths are skipped, and if no circle reaches the port depth,
                ' CavityDiaAtPortDepth keeps its incoming value.
                For i As Short = 1 To 12
                    If oCavity.GetCircleDepth(i) <> "" Then
                        If CDbl(oCavity.GetCircleDepth(i)) >= PortDepthFromCircle Then
                            CavityDiaAtPortDepth = evaluateCircleDia(oCavity.GetCircleDia(i)) * conversionFactor
                            Exit For
                        End If
                    End If
                Next
            End If

            ' For a sun cavity the converted offset distance is subtracted from the surface depth.
            If oCavity.IsSunCavity() = True Then
                Dim iOffset As Double
                iOffset = CDbl(oCavity.OffsetDistance) * conversionFactor
                PortDepthFromSurface = PortDepthFromSurface - iOffset
            End If
        End If
    End Sub

    Private Function ValidateNetSelection(ByVal oConnectedCavityData As CavityData) As Boolean
        Dim nPortNumber As Short = CShort(ComboConnectingCavity1Port.Text)
        Dim ParentPortNetName As String = ""
        ' The parent side uses port 1's net when port 1's diameter evaluates to 0. Otherwise it
        ' uses the port whose number equals NumberOfPorts.
        Dim connectedPortNetName As String = ""

        'Name for port between two cavities
        If EvaluateToDouble(oCavity.Port1Diameter) = 0 Then
            ParentPortNetName = oCavity.Port1NetName
        Else
            ParentPortNetName = oCavity.GetPortNetName(CShort(oCavity.NumberOfPorts))
        End If

        ' The comparison below ignores case and surrounding spaces.
        connectedPortNetName = oConnectedCavityData.GetPortNetName(nPortNumber)
        'Check Net Name
        If connectedPortNetName.Trim.ToUpperInvariant <> ParentPortNetName.Trim.ToUpperInvariant _
                And ParentPortNetName.Trim <> "" And connectedPortNetName.Trim <> "" Then

            ' When both names are set and differ, the user must confirm. Declining returns False;
            ' accepting records the accepted mismatch and gives the slot the connecting port's
            ' net.
            If MsgBox(resManager.GetString("ConnectingPortsAreInDifferentNets") & vbCrLf & resManager.GetString("DoYouWantToContinue"), MsgBoxStyle.YesNo, "MDTools") <> MsgBoxResult.Yes Then
                Return False
            Else
                NetMismatchExist = True
                NetMisMatchedAccepted = True
                SlotNetName = connectedPortNetName
            End If

        ElseIf ParentPortNetName.Trim = "" And connectedPortNetName.Trim <> "" Then
            ' When only one side has a net name, the slot takes that name. NetMismatchExist is set
            ' but NetMisMatchedAccepted is not.
            SlotNetName = connectedPortNetName
            NetMismatchExist = True
        ElseIf ParentPortNetName.Trim <> "" And connectedPortNetName.Trim = "" Then
            SlotNetName = ParentPortNetName
            NetMismatchExist = True
        Else
            ' Reached when the names match or both are blank; the slot gets no net name in either
            ' case.
            SlotNetName = ""
        End If
        ' Every path except a declined prompt returns True.
        Return True
    End Function

    Public Function GetDistanceBetweenPoints(ByRef oPt1 As MathPoint, ByRef oPt2 As MathPoint) As Double
        ' If either point is Nothing the function returns 0, the default Double.
        If Not oPt1 Is Nothing And Not oPt2 Is Nothing Then
            ' Euclidean distance in the points' own units; for example, (0,0,0) to (3,4,0) gives
            ' 5.
            GetDistanceBetweenPoints = (((oPt1.ArrayData(0) - oPt2.ArrayData(0)) ^ 2 + (oPt1.ArrayData(1) - oPt2.ArrayData(1)) ^ 2 + (oPt1.ArrayData(2) - oPt2.ArrayData(2)) ^ 2) ^ 0.5)

        End If
    End Function
    Private Function GetCavTotalDepth(ByRef oCavData As CavityData) As Double

        Dim i As Integer
        Dim iIndex As Integer
        ' Finds the highest circle index from 0 to 12 with a non-blank depth; if all are blank,
        ' iIndex stays 0.
        For i = 0 To 12
            If oCavData.GetCircleDepth(i) <> "" Then iIndex = i
        Next

        Dim dTotalDepth As Double
        dTotalDepth = EvaluateCircleDia(oCavData.GetCircleDepth(iIndex))
        ' Depths of circles 1 to 11 are relative to circle 0, so Circle0Depth is added; circle 0
        ' and circle 12 depths are used as they are. For example, last circle 3 with depth 10 and
        ' Circle0Depth 4 gives 14.
        If iIndex <> 0 And iIndex <> 12 Then
            dTotalDepth = dTotalDepth + CDbl(oCavData.Circle0Depth)
        End If
        GetCavTotalDepth = Math.Round(dTotalDepth, nDecimalDepth)
    End Function
    Private Function GetSlotDepth(ByVal swMathUtil As MathUtility, ByVal oParentCavityPoint As MathPoint, ByVal oConnCavityPortCPoint As MathPoint, ByVal oParentCavAxis As MathVector) As Double
        Dim vDirectionVector As MathVector
        ' Offset from the parent cavity point to the connecting port point.
        vDirectionVector = CreateVector(swMathUtil, oConnCavityPortCPoint.ArrayData(0) - oParentCavityPoint.ArrayData(0), oConnCavityPortCPoint.ArrayData(1) - oParentCavityPoint.ArrayData(1), oConnCavityPortCPoint.ArrayData(2) - oParentCavityPoint.ArrayData(2))
        Dim vParentCavAxis As MathVector
        vParentCavAxis = CreateVector(swMathUtil, oParentCavAxis.ArrayData(0), oParentCavAxis.ArrayData(1), oParentCavAxis.ArrayData(2))

        Dim dAngle As Double
        ' dAngle holds the cosine of the angle between offset and axis, not an angle.
        dAngle = vDirectionVector.Normalise.Dot(vParentCavAxis.Normalise)
        ' Length times cosine projects the offset onto the parent axis, with the sign dropped. For
        ' example, offset (3,0,4) with axis (0,0,1) gives 5*0.8 = 4.
        GetSlotDepth = Math.Abs(Math.Abs(vDirectionVector.GetLength) * dAngle)


    End Function
    Private Function GetRotationAngle(ByVal oParentCavAxis As MathVector, ByVal oConCavAxis As MathVector) As Double


        ' The parent axis is tested for a Z, then X, then Y component rounded to 4 places, and one
        ' component of the connecting axis then selects 0 or 90. For example, parent (0,0,1) with
        ' connecting (1,0,0) gives 90. A parent axis whose components all round to 0 returns 0.
        If Math.Round(oParentCavAxis.ArrayData(2), 4) <> 0 Then
            If Math.Round(oConCavAxis.ArrayData(0), 4) <> 0 Then
                GetRotationAngle = 90
            Else
                GetRotationAngle = 0
            End If
        ElseIf Math.Round(oParentCavAxis.ArrayData(0), 4) <> 0 Then
            If Math.Round(oConCavAxis.ArrayData(1), 4) <> 0 Then
                GetRotationAngle = 0
            Else
                GetRotationAngle = 90
            End If
        ElseIf Math.Round(oParentCavAxis.ArrayData(1), 4) <> 0 Then
            If Math.Round(oConCavAxis.ArrayData(2), 4) <> 0 Then
                GetRotationAngle = 0
            Else
                GetRotationAngle = 90
            End If
        End If
    End Function
    Private Function ValidateSlotDia(ByVal SlotDia As String) As Boolean
        ' A blank entry returns False without a message, as does every failed check below.
        If SlotDia.Trim <> "" Then
            Dim SlDiameter As Double
            SlDiameter = EvaluateToDouble(SlotDia)
            If Not oConnectingCavity Is Nothing Then
                ' With no connecting port chosen yet, the entry is accepted without the port or
                ' width checks.
                If ComboConnectingCavity1Port.Text.Trim = "" Then
                    Return True
                Else
                    Dim iPortNumber As Short
                    iPortNumber = CShort(ComboConnectingCavity1Port.Text)
                    Dim oConnectedFeatData As New CavityData(oApp, oConnectingCavity, Model, LengthUnit)
                    ' If the connected cavity can't be read, the port diameter limit is skipped
                    ' and only the width check runs.
                    If oConnectedFeatData.PrepareCavityForRead = True Then
                        Dim PortDia As Double
                        PortDia = EvaluateToDouble(oConnectedFeatData.GetPortDiameter(iPortNumber))
                        ' The slot diameter may not exceed the connecting port's diameter.
                        If SlDiameter > PortDia Then
                            MsgBox(resManager.GetString("SlotDiameterCantBeGreaterThan") & " " & PortDia & resManager.GetString("AS4"), vbOKOnly, "MDTools")
                            TxtSlDia.Text = CStr(TxtSlDia.Tag)
                            Exit Function
                        End If
                    End If
                End If
            End If


            ' Re-checks the combined diameter and width using the current width. False is passed
            ' so the diameter box, not the width box, is restored if the sum is too large.
            If ValidateSlotWidth(EvaluateToDouble(TxtSlwidth.Text), False) = False Then
                TxtSlDia.Text = CStr(TxtSlDia.Tag)
                Exit Function
            Else
                Return True
            End If
        End If
    End Function

    Private Function ValidateSlotWidth(ByVal strSlotWidth As String, Optional ByVal IsWidthTextBox As Boolean = True) As Boolean
        ' A blank entry returns False.
        If strSlotWidth.Trim <> "" Then
            ' DH cavities skip the limit and are accepted.
            If oCavity.CavityType.ToUpperInvariant <> "DH".ToUpperInvariant Then
                Dim SlotWidth As Double
                SlotWidth = EvaluateToDouble(strSlotWidth)
                If Not oSelectedCavity Is Nothing Then
                    ' The slot diameter plus width, rounded to 6 places, may not exceed the
                    ' cavity's maximum drill diameter. For example, diameter 3 and width 2 against
                    ' a maximum of 4.5 fail.
                    If Math.Round(EvaluateToDouble(TxtSlDia.Text) + SlotWidth, 6) > GetMaxDrillDia(oCavity) Then
                        MsgBox(resManager.GetString("SumOfSlotDiameterAndSlotWidthCantBeGreaterThan") & " " & Math.Round(EvaluateToDouble(GetMaxDrillDia(oCavity)), nDecimalDia) & resManager.GetString("AS4"), vbOKOnly, "MDTools")
                        ' The width box is restored only when the call comes from the width box
                        ' itself.
                        If IsWidthTextBox Then TxtSlwidth.Text = CStr(TxtSlwidth.Tag)
                        Return False
                    End If
                End If
            End If
            Return True
        End If
    End Function
    Private Function ValidateSlotDepth(ByVal strSlotDepth As String) As Boolean

        ' A blank entry returns False.
        If strSlotDepth.Trim <> "" Then
            Dim SlotDepth As Double
            SlotDepth = EvaluateToDouble(strSlotDepth)
            ' With no selected cavity, any non-blank depth passes.
            If Not oSelectedCavity Is Nothing Then
                If Not oConnectingCavity Is Nothing Then
                    ' With a connecting cavity the limit is MinSlotDepth rounded to 6 places,
                    ' while the message shows the unrounded value.
                    If SlotDepth < Math.Round(MinSlotDepth, 6) Then
                        MsgBox(resManager.GetString("SlotDepthCantBeLessThan") & " " & MinSlotDepth & resManager.GetString("AS4"), vbOKOnly, "MDTools")
                        TxtSlDepth.Text = CStr(TxtSlDepth.Tag)
                        Exit Function
                    End If
                Else
                    Dim dCavityMinDrillDepth As Double
                    ' Without a connecting cavity the limit is the cavity's minimum drill depth
                    ' rounded to nDecimalDepth.
                    dCavityMinDrillDepth = Math.Round(GetCavityMinDrillDepth(oCavity, nDecimalDepth), nDecimalDepth)
                    If SlotDepth < dCavityMinDrillDepth Then
                        MsgBox(resManager.GetString("SlotDepthCantBeLessThan") & " " & dCavityMinDrillDepth & resManager.GetString("AS4"), vbOKOnly, "MDTools")
                        TxtSlDepth.Text = CStr(TxtSlDepth.Tag)
                        Exit Function
                    End If
                End If
            End If
            Return True
        End If

    End Function
    Private Sub ChkConnecSlotTo_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles ChkConnecSlotTo.CheckedChanged
        ChangeAppearanceOfCheckBoxForWin11(ChkConnecSlotTo)
        Try
            ' Connecting the slot and chkCavity are kept mutually exclusive, and stale port
            ' numbers are cleared before cavity selection filters are set.
            If ChkConnecSlotTo.Checked = True Then
                If chkCavity.Checked = True Then chkCavity.Checked = False
                Try
                    ' A failed clear is ignored so the filters are still set.
                    ComboConnectingCavity1Port.Items.Clear()
                Catch ex As Exception
                End Try
                SetCavitySelectionFilters(oApp)
            Else
                ' Unchecking resets the selection filters; any error in this handler is swallowed.
                ResetSelectionFilters(oApp)
            End If
        Catch ex As Exception
        End Try

    End Sub

End Class
