' Builds and refreshes SolidWorks preview graphics for placing a cavity and a slot on a part,
' copies cavity data into the structures the graphics code reads, and writes the slot's net name
' onto cavity ports. DrawCavityPreviewGraphics fills the cached oCavityStruct once (through
' CopyCircleDataInStructure and, for footprints, PopulateFPDataNew), builds the graphics at the
' insert point and shifts them onto the cavity centre. UpdateCavityGraphics moves the graphics
' that call left in oCavityGraphics, so it needs DrawCavityPreviewGraphics to have run first. The
' slot preview keeps its own graphics object in oSlotGraphics, and the remaining handlers adjust
' grid placement and images for high-DPI displays.
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.sldworks
Imports VESTCavityGraphics985
Imports VESTCavityStructure985
Imports VestLocalization
Imports VESTReadCavityData985.Extensions.classes
Imports VESTReadCavityData985._4kUtils
Imports IxmeMex

Partial Class frmCreateSlot
    Inherits System.Windows.Forms.Form

#Region "Variables"
#End Region

#Region "GraphicsPreview"

#Region "DrawCavityPreviewGraphicsAndTheirMethods"
    Public Sub DrawCavityPreviewGraphics(oPointToInsert As MathPoint, oNewCavityCenterPt As MathPoint)
        ' The old preview is removed before the early exit below, so a call that exits leaves no
        ' cavity preview and oCavityGraphics set to Nothing.
        If oCavityGraphics IsNot Nothing Then oCavityGraphics.CleanUP()
        oCavityGraphics = Nothing

        ' Exits when the insert point matches oNewCPointForCavity on every axis within 0.0001
        ' after rounding to 6 places. For example, x values 0.0123456 and 0.0123999 differ by
        ' about 0.000054, so that axis counts as equal.
        If Math.Abs(Math.Round(oPointToInsert.ArrayData(0), 6) - Math.Round(oNewCPointForCavity.ArrayData(0), 6)) < 0.0001 And _
            Math.Abs(Math.Round(oPointToInsert.ArrayData(1), 6) - Math.Round(oNewCPointForCavity.ArrayData(1), 6)) < 0.0001 And _
            Math.Abs(Math.Round(oPointToInsert.ArrayData(2), 6) - Math.Round(oNewCPointForCavity.ArrayData(2), 6)) < 0.0001 Then Exit Sub

        oCavityGraphics = New CreateGraphics(oApp, oPartDoc, LengthUnit)

        ' The structure is built only while the field is Nothing, so later calls reuse it until
        ' something else clears it.
        If oCavityStruct Is Nothing Then
            oCavityStruct = New CCavityStructure
            CopyCircleDataInStructure(oCavity, oCavityStruct, True)
            oCavityStruct.FPEnvelopeAngle = CStr(oCavity.GetFootprintRotationAngle)
            If oCavity.IsFootPrint Then
                ' Replaces the shared oCavityStructColl field, because the collection is passed
                ' ByRef.
                PopulateFPDataNew(oApp, oPartDoc, oCavity, oCavityStructColl, LengthUnit)
            End If
        End If

        If oFaceToInsert Is Nothing Then oCavity.GetCavityFace2(oFaceToInsert)

        ' Body throws error for footprint cavity 
        Dim oCenterPt As MathPoint = oNewCavityCenterPt
        ' A cavity whose FootPrintID differs from its own CavityID belongs to another footprint,
        ' so the parent footprint's centre is used as the target point.
        If oCavity.IsFootPrint And oCavity.FootPrintID <> oCavity.CavityID Then
            oCenterPt = GetFPParentCenterFootprint(oApp, Model, oCavity.FootPrintID, oNewCPointForCavity, oPointToInsert)
        End If
        oCavityGraphics.CreateGraphicsFromData(Nothing, oCavityStruct, oCavityStructColl, oPointToInsert, oFaceToInsert, False, False)
        ' The transform has identity axes and scale 1, so it only translates by centre minus
        ' insert point. An insert point at (0.01, 0, 0) and a centre at (0.03, 0.02, 0) shift the
        ' graphics by (0.02, 0.02, 0).
        oCavityGraphics.TransformGraphics(swMathUtil.ComposeTransform(CreateVector(swMathUtil, 1, 0, 0), CreateVector(swMathUtil, 0, 1, 0), CreateVector(swMathUtil, 0, 0, 1), CreateVector(swMathUtil, -oPointToInsert.ArrayData(0) + oCenterPt.ArrayData(0), -oPointToInsert.ArrayData(1) + oCenterPt.ArrayData(1), -oPointToInsert.ArrayData(2) + oCenterPt.ArrayData(2)), 1))

        oCavityGraphics.showGraphics()
    End Sub

    ''' <summary>
    ''' Rebuilds the collection from scratch by reading each feature of the footprint as a cavity.
    ''' Features that fail PrepareCavityForRead are skipped, and an empty feature list leaves an
    ''' empty collection.
    ''' </summary>
    Public Sub PopulateFPDataNew(ByVal swApp As SldWorks, ByVal partDoc As ModelDoc2, ByVal oCavity As VESTReadCavityData985.Extensions.classes.CavityData, ByRef oCavityStructColl As CCavityStructs, ByVal LengthUnit As swLengthUnit_e, Optional ByVal IncludeParent As Boolean = True, Optional ByVal IsChangeGuid As Boolean = False)
        oCavityStructColl = Nothing
        oCavityStructColl = New CCavityStructs
        Dim oCavCopy As CavityData
        Dim oCavStruct As CCavityStructure
        Dim oFP As Feature
        Dim strFootPrintID As String = oCavity.FootPrintID
        Dim ColFP As New Collection
        oCavity.GetAllCavitiesOfFootprint(ColFP)
        For Each oFP In ColFP
            oCavCopy = New CavityData(swApp, oFP, partDoc, LengthUnit)
            If oCavCopy.PrepareCavityForRead Then
                ' A cavity is kept only if it has the same footprint ID. When IncludeParent is
                ' False, the parent (whose CavityID equals the footprint ID) is dropped.
                If oCavCopy.FootPrintID = strFootPrintID And (oCavCopy.CavityID <> strFootPrintID Or IncludeParent) Then
                    oCavStruct = New CCavityStructure
                    oCavCopy.CopyDataInStructure(oCavStruct, True)
                    ' Gives the copy a new GUID so it does not share an ID with the existing
                    ' cavity.
                    If IsChangeGuid Then oCavStruct.CavityID = SetAttribute.GetGUID
                    oCavityStructColl.Add(oCavStruct, "")
                    oCavStruct = Nothing
                End If
            End If
            oCavCopy = Nothing
        Next oFP
        oCavCopy = Nothing
        oCavStruct = Nothing
        oFP = Nothing
    End Sub
#End Region

#Region "DrawSlotPreviewGraphicsAndTheMethod"
    ''' <summary>
    ''' Exits silently when diameter or width is not positive, or when the point or cavity is
    ''' missing.
    ''' </summary>
    Public Sub DrawSlotPreviewGraphics(oPointToInsert As MathPoint)
        If EvaluateToDouble(TxtSlDia.Text) <= 0 Then Exit Sub
        If EvaluateToDouble(TxtSlwidth.Text) <= 0 Then Exit Sub
        If oPointToInsert Is Nothing Then Exit Sub
        If oCavity Is Nothing Then Exit Sub
        If oFaceToInsert Is Nothing Then oCavity.GetCavityFace(oFaceToInsert)

        Dim Slot_depth As Double
        Slot_depth = EvaluateToDouble(TxtSlDepth.Text)

        ' Only an exact zero is replaced by the default, so a negative depth is passed on
        ' unchanged.
        If Slot_depth = 0 Then
            If LengthUnit = swLengthUnit_e.swINCHES Then
                Slot_depth = 0.01 '' default  0.01 in 
            Else : Slot_depth = 0.254 'Default 10 mil 
            End If
        End If
        ' Errors from CleanUP are swallowed. The Finally block still clears the field and redraws
        ' the model, so the old slot is gone before the new one is built.
        Try
            If oSlotGraphics IsNot Nothing Then oSlotGraphics.CleanUP()
        Catch ex As Exception
        Finally
            oSlotGraphics = Nothing
            UpdatedSolidworksGraphicRedraw(Model)
        End Try

        oSlotGraphics = New CreateGraphics(oApp, oPartDoc, LengthUnit)
        ' The orientation is 0 degrees when Option0 is checked and 90 otherwise. The alpha and
        ' beta tilt angles come from the cavity.
        oSlotGraphics.CreateSlotGraphics(EvaluateToDouble(TxtSlDia.Text), Slot_depth, EvaluateToDouble(TxtSlwidth.Text), _
                                         CDbl(IIf(Option0.Checked, 0, 90)), CDbl((oCavity.AngleAlpha)), _
                                         CDbl((oCavity.AngleBeta)), _
                                         oPointToInsert, oFaceToInsert, False)

    End Sub
#End Region

#Region "CopyDataInStructure"


    ''' <summary>
    ''' Copies circle, port and general data from the cavity into the structure. bFpData chooses
    ''' between the footprint size fields and the LS depth fields.
    ''' </summary>
    Public Sub CopyCircleDataInStructure(ByRef oCavData As CavityData, ByRef oCavityStruct As CCavityStructure, Optional ByRef bFpData As Boolean = False)
        Dim i As Short = 0
        ' Runs for i = 0 through 12, which is 13 circle entries.
        Do
            oCavityStruct.SetCircleDia(i, oCavData.GetCircleDia(i))
            oCavityStruct.SetCircleDepth(i, oCavData.GetCircleDepth(i))
            oCavityStruct.SetCircleAngle(i, oCavData.GetCircleAngle(i))
            i = i + 1
        Loop Until i > 12

        oCavityStruct.CavityType = oCavData.CavityType

        i = 0

        ' Ports are numbered from 1, and the loop copies ports 1 through 6.
        i = 1
        Do
            oCavityStruct.SetPortNetName(i, oCavData.GetPortNetName(i))
            oCavityStruct.SetPortDepth(i, oCavData.GetPortDepth(i))
            oCavityStruct.SetPortDiameter(i, oCavData.GetPortDiameter(i))
            oCavityStruct.SetPortFlow(i, oCavData.GetPortFlow(i))
            oCavityStruct.SetPortType(i, oCavData.GetPortType(i))
            oCavityStruct.SetPortRank(i, oCavData.GetPortRank(i))
            i = i + 1
        Loop Until i > 6

        oCavityStruct.PreferredFaces = oCavData.PreferredFaces
        oCavityStruct.IsFootPrint = oCavData.IsFootPrint
        oCavityStruct.IsSunCavity = oCavData.IsSunCavity
        oCavityStruct.MaxCircle12Dia = oCavData.MaxCircle12Dia
        oCavityStruct.Free3 = oCavData.Free3
        oCavityStruct.Free6 = oCavData.Free6
        ' An empty envelope angle becomes "0". DrawCavityPreviewGraphics then overwrites this
        ' field with the footprint rotation angle.
        If oCavData.FPEnvelopeAngle <> "" Then
            oCavityStruct.FPEnvelopeAngle = oCavData.FPEnvelopeAngle
        Else
            oCavityStruct.FPEnvelopeAngle = CStr(0)
        End If

        If bFpData Then
            oCavityStruct.CavityXDim = oCavData.CavityXDim
            oCavityStruct.CavityYDim = oCavData.CavityYDim
            oCavityStruct.EnvelopDimensions = oCavData.EnvelopDimensions
        Else
            oCavityStruct.LSDepth = oCavData.LSDepth
            ' An empty LSCircleNumber leaves the structure's existing value in place.
            If oCavData.LSCircleNumber <> "" Then oCavityStruct.LSCircleNumber = oCavData.LSCircleNumber
        End If
    End Sub

#End Region

#Region "UpdateCavityGraphics"
    Private Sub UpdateCavityGraphics(oNewCavityCenterPt As MathPoint)
        ' Uses the oPointToInsert field, not a parameter, and applies no footprint parent-centre
        ' substitution.
        oCavityGraphics.TransformGraphics(swMathUtil.ComposeTransform(CreateVector(swMathUtil, 1, 0, 0), CreateVector(swMathUtil, 0, 1, 0), CreateVector(swMathUtil, 0, 0, 1), CreateVector(swMathUtil, -oPointToInsert.ArrayData(0) + oNewCavityCenterPt.ArrayData(0), -oPointToInsert.ArrayData(1) + oNewCavityCenterPt.ArrayData(1), -oPointToInsert.ArrayData(2) + oNewCavityCenterPt.ArrayData(2)), 1))

        oCavityGraphics.showGraphics()
    End Sub
#End Region
#End Region

#Region "UpdateCavityData"

    ''' <summary>
    ''' Writes the slot net name onto the chosen port of the connecting cavity and onto a port of
    ''' the slot's own cavity. Names are written only when they differ.
    ''' </summary>
    Private Sub UpdateCavityNet(ByVal SlotNetName As String)
        Dim oExistingCavity As VESTReadCavityData985.Extensions.classes.CavityData
        oExistingCavity = New VESTReadCavityData985.Extensions.classes.CavityData(oApp, oConnectingCavity, Model, LengthUnit)
        Dim Port As Short
        ' CShort throws if the combo text is not a whole number in Short range.
        Port = CShort(ComboConnectingCavity1Port.Text)
        If oExistingCavity.PrepareCavityForRead Then
            ' Only the stored name is trimmed before the comparison. For example, " net1" against
            ' "NET1" compares equal, so nothing is written.
            If oExistingCavity.GetPortNetName(Port).Trim.ToUpperInvariant <> SlotNetName.ToUpperInvariant Then
                oExistingCavity.SetPortNetName(Port, SlotNetName)
            End If
        End If



        ' A zero port 1 diameter means port 1 takes the net. Otherwise the highest-numbered port,
        ' whose index is NumberOfPorts, takes it.
        If EvaluateToDouble(oCavity.Port1Diameter) = 0 Then
            If oCavity.Port1NetName.Trim.ToUpperInvariant <> SlotNetName.ToUpperInvariant Then
                oCavity.Port1NetName = SlotNetName
            End If
        Else
            If oCavity.GetPortNetName(CShort(oCavity.NumberOfPorts)).Trim.ToUpperInvariant <> SlotNetName.ToUpperInvariant Then
                oCavity.SetPortNetName(CShort(oCavity.NumberOfPorts), SlotNetName)
            End If
        End If

        ' Virtual cavities need an explicit Update for the new net name to be saved.
        If oCavity.IsVirtual Then oCavity.Update(True)
    End Sub


#End Region

#Region "SHOWN Event"
    Private Sub frmCreateSlot_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Issue: new row was not appearing in grid
        If Not IsTendsToZero(ChangeValAccToDPI(DataGridView1.Height) - DataGridView1.Height) Then
            DataGridView1.BorderStyle = BorderStyle.None
            DataGridView2.Location = New Drawing.Point(DataGridView2.Location.X, DataGridView2.Location.Y - 1)
        End If
    End Sub
#End Region

#Region "KEYPRESS Event"
    Private Sub TextSFName_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextSFName.KeyPress
        Dim KeyChar As Char = e.KeyChar
        ' Setting Handled stops the character from reaching the text box whenever
        ' IntFeild_onkeyPress returns True.
        If IntFeild_onkeyPress(KeyChar, TextSFName) Then e.Handled = True
    End Sub
#End Region

#Region "LAYOUT Event"
    ''' <summary>
    ''' Any exception is swallowed, so a failure leaves the default layout.
    ''' </summary>
    Private Sub frmCreateSlot_Layout(sender As Object, e As LayoutEventArgs) Handles Me.Layout
        Try
            Dim g As Drawing.Graphics = Me.CreateGraphics()
            Dim scale As Single = g.DpiX / StandardDpi         ' factor of scaling.
            Dim dpiXd As Single = g.DpiX                       ' DPI of X 
            Dim dpiYd As Single = g.DpiY                       '  DPI of Y
            Dim DpiScaleX As Single = dpiXd / StandardDpi      ' factor of scaling.
            Dim DpiScaleY As Single = dpiYd / StandardDpi      ' factor of scaling.
            Dim oldX As Integer = 9                            ' old X position of Control 
            Dim oldY As Integer = 18                           ' old Y position of Control 

            ' The DPI values are already copied into locals, so the Graphics object can be
            ' released here.
            g.Dispose()
            If scale >= HighScaleFactor Then
                ' Converting Single to Integer rounds half to even. With a factor of 1.5, the
                ' point (9, 18) becomes (14, 27), because 13.5 rounds to 14.
                Dim newX As Integer = oldX * DpiScaleX 'changed conversion from single to integer
                Dim newY As Integer = oldY * DpiScaleY 'changed conversion from single to integer
                DataGridView2.Location = New Drawing.Point(newX, newY)
                SetControlBackgroundImage(chkCavity, My.Resources.chkCavity_high)
                SetControlBackgroundImage(ChkConnecSlotTo, My.Resources.chkCavity_high)
            End If
        Catch ex As Exception
        End Try
    End Sub
#End Region

End Class
