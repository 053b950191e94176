' Copies slot and orifice features from a source cavity onto a destination cavity, and reads
' embossed text attached to a cavity back into stamp records. CopySlots and CopyOrifice both wrap
' the destination feature in CavityData. They expand a footprint into its member cavities and look
' up each member's source cavity ID in CavIDColl. They then hand the per-cavity work to
' CopySlotIfExistsForCavity or CopyOrificePlugWithCavity. ReadEmbossText walks the numbered emboss
' attribute features and matches each attribute's text segment and cavity ID, recording text,
' style, depth and offset from the cavity centre while updating CavityFaceMapping.
Imports System
Imports System.Runtime.InteropServices
Imports CavityXSectionControl985
Imports System.Math

Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.swpublished
Imports VESTVirtualFeature985
Imports VESTDRC985
Imports VESTNetColor985
Imports VESTReadCavityData985
Imports VESTReadCavityData985.Extensions.classes
Imports FenleVio
Imports VESTSelect985
Imports VelviNex
Imports VESTColorCavity985
Imports VESTEmbossText985
Imports VESTCavityGraphics985
Imports VESTAssyEnvelope985
Imports VESTORingGroove985
Imports VESTMDToolsSettings985
Imports IxmeMex
Imports VESTCavityStructure985
Imports VestLocalization
Imports RalvoDor
Partial Public Class CavityByRevolution
    ''' <summary>
    ''' Copies every slot in SlotColl whose parent matches a source cavity ID onto oCavity, or onto
    ''' each cavity of oCavity's footprint. Nothing happens when SlotColl is empty or when the
    ''' cavity cannot be prepared for reading. CutAndPaste is passed through unchanged and decides
    ''' whether copied slots keep their names and IDs.
    ''' </summary>
    Public Sub CopySlots(ByVal CavIDColl As Collection, ByVal oCavity As SolidWorks.Interop.sldworks.Feature, ByVal SlotColl As Collection, ByVal CutAndPaste As Boolean)
        Try
            If SlotColl.Count > 0 Then

                Dim oData As CavityData = Nothing
                Dim oFootPrintColl As New Collection
                oData = New CavityData(Me.swApp, oCavity, Me.partDoc, Me.LengthUnit)
                If oData.PrepareCavityForRead = False Then Exit Sub

                If oData.IsFootPrint Then
                    oData.GetAllCavitiesOfFootprint(oFootPrintColl)

                    If oFootPrintColl.Count > 0 Then
                        For Each oFeat As SolidWorks.Interop.sldworks.Feature In oFootPrintColl
                            Dim oTempData As New CavityData(Me.swApp, oFeat, Me.partDoc, Me.LengthUnit)
                            If oTempData.PrepareCavityForRead = False Then Continue For
                            ' For a footprint, the source ID is looked up by the key "k-" plus the
                            ' member cavity's port application name, so a port named P reads
                            ' CavIDColl("k-P"). A missing key makes the Collection throw, which
                            ' ends the loop and is reported by the message box below.
                            CopySlotIfExistsForCavity(CavIDColl("k-" & oTempData.PortApplicationName), oTempData, SlotColl, CutAndPaste)
                        Next oFeat
                    End If
                Else
                    ' A single cavity takes the first entry of CavIDColl, since VB Collection
                    ' indexes start at 1.
                    CopySlotIfExistsForCavity(CavIDColl(1), oData, SlotColl, CutAndPaste)
                End If
            End If
        Catch ex As Exception
            ' Any failure, including a missing key, is shown to the user and not rethrown.
            MsgBox(ex.Message, MsgBoxStyle.Critical, "MDTools")
        End Try
    End Sub
    ''' <summary>
    ''' Copies orifice plugs and their engravings onto oCavity or onto each footprint member, using
    ''' the same key lookup as CopySlots. Unlike the slot copy, this only runs when CutAndPaste is
    ''' True (its default), so a plain copy leaves orifices alone.
    ''' </summary>
    Public Sub CopyOrifice(ByVal CavIDColl As Collection, ByVal oCavity As SolidWorks.Interop.sldworks.Feature, ByVal OrificeColl As Collection, ByVal EngravingColl As Collection, Optional ByVal CutAndPaste As Boolean = True)
        If CutAndPaste Then
            If OrificeColl.Count > 0 Then
                Try
                    Dim oFootPrintColl As New Collection
                    Dim oData As CavityData = Nothing
                    oData = New CavityData(Me.swApp, oCavity, Me.partDoc, Me.LengthUnit)
                    If oData.PrepareCavityForRead = False Then Exit Sub
                    If oData.IsFootPrint Then
                        oData.GetAllCavitiesOfFootprint(oFootPrintColl)
                        If oFootPrintColl.Count > 0 Then
                            For Each oFeat As SolidWorks.Interop.sldworks.Feature In oFootPrintColl
                                Dim oCavData As New CavityData(Me.swApp, oFeat, Me.partDoc, Me.LengthUnit)
                                If oCavData.PrepareCavityForRead = False Then Continue For
                                ' A member cavity that cannot be prepared is skipped quietly; the
                                ' remaining members still get their plugs.
                                CopyOrificePlugWithCavity(CavIDColl("k-" & oCavData.PortApplicationName), oCavData, OrificeColl, EngravingColl)
                            Next oFeat
                        End If
                    Else
                        CopyOrificePlugWithCavity(CavIDColl(1), oData, OrificeColl, EngravingColl)
                    End If

                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Critical, "MDTools")
                End Try
            End If
        End If
    End Sub
    ''' <summary>
    ''' Recreates each slot in SlotColl whose ParentCavityID equals oSourceCavID on the destination
    ''' cavity. A slot is drawn at oTargetPoint when one is given, otherwise at its stored
    ''' model-space centre when one is recorded, and otherwise through the location-free creation
    ''' calls. The new slot is then read back and given the source's machining data.
    ''' </summary>
    Public Sub CopySlotIfExistsForCavity(ByVal oSourceCavID As String, ByVal oDestinationCavData As CavityData, ByVal SlotColl As Collection, ByVal CutAndPaste As Boolean, Optional ByVal oTargetPoint As MathPoint = Nothing)
        Try
            Dim num As Integer = 1
            If SlotColl.Count > 0 Then
                ' Num2 numbers the renamed copies from 0 within this call, so the suffix restarts
                ' at _SL_0 for every destination cavity.
                Dim Num2 As Short = 0
                For Each SLotItem As CSlot In SlotColl
                    If SLotItem.ParentCavityID = oSourceCavID Then
                        Dim dia As Double = evaluateCircleDia(SLotItem.Diameter)
                        Dim depth As Double = evaluateCircleDia(SLotItem.Depth)
                        Dim width As Double = evaluateCircleDia(SLotItem.Width)
                        Dim Compname As String = SLotItem.ComponentID
                        Dim SlotId As String = SLotItem.Free9
                        ' A plain copy (not cut-and-paste) gets a new name, a fresh GUID and
                        ' MachiningID "?". Cut-and-paste keeps the source's ComponentID and Free9
                        ' ID.
                        If CutAndPaste = False Then
                            If oDestinationCavData.IsFootPrint = True Then
                                ' Example: ComponentID C1 on a footprint with port P gives
                                ' C1_P_SL_0, then C1_P_SL_1. A non-footprint cavity gives C1_SL_0.
                                Compname = oDestinationCavData.ComponentID & "_" & oDestinationCavData.PortApplicationName & "_SL_" & Num2.ToString
                            Else
                                Compname = oDestinationCavData.ComponentID & "_SL_" & Num2.ToString
                            End If
                            Num2 = Num2 + 1
                            SlotId = EnumAndConst.GetGUID
                            ' This writes to the source CSlot item itself, so the change is still
                            ' visible in SlotColl after the call.
                            SLotItem.MachiningID = "?"
                        End If
                        Dim oDestLoc As MathPoint
                        ' Location lookup is best effort: any exception here is swallowed and the
                        ' slot is still created.
                        Try
                            Dim oUtility As New VESTReadCavityData985.Extensions.classes.Utility
                            Dim swMathUtil As MathUtility = DirectCast(swApp.GetMathUtility(), MathUtility)
                            Dim pArr(2) As Double
                            ' Stored centre coordinates are in LengthUnit and are converted to
                            ' internal units before the MathPoint is built.
                            pArr(0) = oUtility.ChangeValueInInternalUnit(SLotItem.SlotCenterModelCord.X, LengthUnit)
                            pArr(1) = oUtility.ChangeValueInInternalUnit(SLotItem.SlotCenterModelCord.Y, LengthUnit)
                            pArr(2) = oUtility.ChangeValueInInternalUnit(SLotItem.SlotCenterModelCord.Z, LengthUnit)
                            ' An all-zero centre counts as no stored location and no point is
                            ' created. For example, (0, 0, 0) skips the point while (0, 5, 0)
                            ' creates one.
                            If (SLotItem.SlotCenterModelCord.X = 0 And SLotItem.SlotCenterModelCord.Y = 0 And SLotItem.SlotCenterModelCord.Z = 0) = False Then
                                oDestLoc = DirectCast(swMathUtil.CreatePoint(pArr), MathPoint)
                            End If
                            oUtility = Nothing
                        Catch
                        End Try

                        ' The Boolean result of this call is not checked here.
                        oDestinationCavData.CavityCenterModelCord(oDestLoc)
                        ' A caller-supplied target point overrides any stored centre.
                        If oTargetPoint IsNot Nothing Then
                            oDestLoc = oTargetPoint
                        End If

                        Dim oNewSlot As SolidWorks.Interop.sldworks.Feature
                        ' Virtual cavities get a VirtualSlot built from the evaluated sizes as
                        ' they are, without the internal-unit conversion applied in the other
                        ' branch.
                        If oDestinationCavData.IsVirtual = True Then
                            Dim oVirtualSlot As New VirtualSlot(Me.swApp, Me.swApp.ActiveDoc, Me.LengthUnit, oDestinationCavData, _
                                                            dia, width, depth, _
                                                            evaluateCircleDia(SLotItem.Rotation), Compname, SLotItem.MachiningID, SLotItem.NetName)
                            ' The kept or newly generated slot ID is set before creation, so it is
                            ' in place when CreateSlot or CreateSlotAtLocation runs.
                            oVirtualSlot.SetSlotId(SlotId)
                            If oDestLoc Is Nothing Then
                                oNewSlot = oVirtualSlot.CreateSlot(True)
                            Else
                                oNewSlot = oVirtualSlot.CreateSlotAtLocation(True, oDestLoc, Nothing)
                            End If
                            oVirtualSlot = Nothing
                        Else
                            ' Real cavities get their diameter, depth and width converted to
                            ' internal units before DrawSlotFeature is called.
                            Dim oUtility As New VESTReadCavityData985.Extensions.classes.Utility
                            dia = oUtility.ChangeValueInInternalUnit(dia, LengthUnit)
                            depth = oUtility.ChangeValueInInternalUnit(depth, LengthUnit)
                            width = oUtility.ChangeValueInInternalUnit(width, LengthUnit)
                            oUtility = Nothing
                            Dim oSlots As New FenleVio.Slots(swApp, swApp.ActiveDoc, "1000")
                            If oDestLoc Is Nothing Then
                                ' DrawSlotFeature hands the created feature back through oNewSlot.
                                ' The location argument is only passed when a point exists.
                                oSlots.DrawSlotFeature(oDestinationCavData.swFeature, Compname, width, depth, dia, _
                                                       SLotItem.Rotation, SLotItem.NetName, SlotId, _
                                                       SLotItem.MachiningID, oNewSlot)
                            Else
                                oSlots.DrawSlotFeature(oDestinationCavData.swFeature, Compname, width, depth, dia, _
                                                       SLotItem.Rotation, SLotItem.NetName, SlotId, _
                                                       SLotItem.MachiningID, oNewSlot, , oDestLoc)
                            End If
                            oSlots = Nothing
                        End If

                        ' When creation produced no feature, no machining data is copied and the
                        ' slot is skipped.
                        If oNewSlot IsNot Nothing Then

                            Dim oNewData As New CavityData(Me.swApp, oNewSlot, Me.partDoc, Me.LengthUnit)
                            If oNewData.PrepareCavityForRead Then
                                ' Machining steps 1 to 7 (operation, tool, diameter and depth) are
                                ' copied one index at a time from the source slot to the new
                                ' feature.
                                For index As Short = 1 To 7
                                    oNewData.SetMachineOperation(index, SLotItem.GetMachineOperation(index))
                                    oNewData.SetMachineTool(index, SLotItem.GetMachineTool(index))
                                    oNewData.SetMachineDia(index, SLotItem.GetMachineDia(index))
                                    oNewData.SetMachineDepth(index, SLotItem.GetMachineDepth(index))
                                Next index
                            End If
                            ' Update(True) runs even when the new feature could not be prepared,
                            ' in which case no machining data was set on it.
                            oNewData.Update(True)
                        End If
                        num += 1
                    End If
                Next
            End If
        Catch ex As Exception
            ' An error stops the remaining slots and is shown without the MDTools caption used by
            ' the callers.
            MsgBox(ex.Message, , )
        End Try
    End Sub
    ''' <summary>
    ''' Reads the emboss texts linked to CavityData's cavity into EmbossTextColl as stamp records.
    ''' Each emboss is found through a feature named VESTATTRIBUTEEMBOSS followed by its number,
    ''' from 1 to the count from GetNumberOfEmbossings. Its attribute parameters tie one sketch text
    ''' segment to a cavity ID and give the text rotation.
    ''' </summary>
    Public Sub ReadEmbossText(ByVal oApp As SolidWorks.Interop.sldworks.SldWorks, ByRef EmbossTextColl As Collection, CavityData As CavityData, ByVal oPartDoc As SolidWorks.Interop.sldworks.ModelDoc2)
        Dim oUtility As New VESTReadCavityData985.Extensions.classes.Utility
        Dim embossFeat As SolidWorks.Interop.sldworks.Feature
        Dim Att As SolidWorks.Interop.sldworks.Attribute
        Dim swFeat As SolidWorks.Interop.sldworks.Feature
        Dim swSketch As SolidWorks.Interop.sldworks.Sketch
        Dim swSketchSegm As SolidWorks.Interop.sldworks.SketchSegment
        Dim swparam As SolidWorks.Interop.sldworks.Parameter
        Dim ChildFeat1, ChildFeat As SolidWorks.Interop.sldworks.Feature
        ' One stampinfo is created here and reused for every match. Fields that a later match does
        ' not set, such as the offsets when the reference entity is neither a face nor a plane,
        ' keep their values from an earlier match.
        Dim stampinfo As New CavityByRevolution.stampinfo
        Dim crvModel As SolidWorks.Interop.sldworks.MathPoint
        Dim CenterPoint As SolidWorks.Interop.sldworks.MathPoint = Nothing
        Dim placedOn As String = ""
        Dim oLayoutVariables As New LayoutVariables(oApp, oPartDoc)
        Dim parentFaceID As Integer
        Dim numEmbossings As Short = GetNumberOfEmbossings(oPartDoc)
        Dim isSilHol As Boolean
        Dim cavityFace As SolidWorks.Interop.sldworks.Face2
        If numEmbossings > 0 Then
            ' The centre used for offsets comes from the model-space centre for ordinary cavities
            ' and from the centre point on the face for sun cavities. It is only computed when at
            ' least one emboss exists.
            If CavityData.IsSunCavity = False Then
                If CavityData.CavityCenterModelCord(CenterPoint) Then
                End If
            Else
                CenterPoint = CavityData.getCavityCenterPointOnFace(DirectCast(swApp.GetMathUtility, SolidWorks.Interop.sldworks.MathUtility))
            End If
            ' The face side is recorded per cavity ID. Assigning through Item when the key exists
            ' avoids the duplicate-key error that Add would raise when the same cavity is read
            ' again.
            If CavityData.GetCavityFace2(cavityFace) Then
                placedOn = CommonFunctions.DecideActualFaceSide(cavityFace)
                If CavityFaceMapping.ContainsKey(CavityData.CavityID) = False Then
                    CavityFaceMapping.Add(CavityData.CavityID, placedOn)
                Else
                    CavityFaceMapping.Item(CavityData.CavityID) = placedOn
                End If
            End If
        End If

        isSilHol = True
        For i As Short = 1 To numEmbossings Step 1
            Try
                ' The call is late bound through CObj. A number with no matching feature gives
                ' Nothing and is skipped.
                embossFeat = CObj(oPartDoc).FeatureByName("VESTATTRIBUTEEMBOSS" & i)
                If embossFeat IsNot Nothing Then
                    ' The numbered feature is an attribute; its owner feature is the sketch that
                    ' holds the emboss text.
                    Att = embossFeat.GetSpecificFeature2
                    embossFeat = embossFeat.GetOwnerFeature()
                    Dim o As Object = embossFeat.GetParents()
                    If Not IsNothing(o) Then
                        swFeat = embossFeat
                        ' Only sketches (type ProfileFeature) are processed; other owner types are
                        ' ignored.
                        If swFeat.GetTypeName = "ProfileFeature" Then
                            swSketch = swFeat.GetSpecificFeature2

                            Try
                                Dim ownerFeatName As String = String.Empty
                                Dim enFt3 As Feature = swSketch
                                ChildFeat1 = Nothing
                                Try
                                    ' The sketch's first child is taken as the feature that uses
                                    ' it. With no children the indexing throws and ChildFeat1
                                    ' stays Nothing.
                                    ChildFeat1 = enFt3.GetChildren()(0)
                                Catch
                                End Try
                                ' isSilHol is True when no child feature consumes the sketch, and
                                ' DepthOfCut then stays 0.
                                If ChildFeat1 Is Nothing Then
                                    ownerFeatName = enFt3.Name
                                    isSilHol = True
                                Else
                                    ownerFeatName = ChildFeat1.Name
                                    isSilHol = False
                                End If
                                enFt3 = Nothing
                            Catch
                            End Try
                            Dim ImgArr As Object = Nothing
                            ImgArr = swSketch.GetSketchSegments()
                            If ImgArr Is Nothing Then
                                Continue For
                            End If
                            Dim EtyCnt As Short = 0
                            For inx As Object = LBound(ImgArr) To UBound(ImgArr)
                                swSketchSegm = ImgArr(inx)
                                ' Only text segments are read; the same segments are cast to
                                ' SketchText further down.
                                If swSketchSegm.GetType = swSketchSegments_e.swSketchTEXT Then
                                    EtyCnt = EtyCnt + 1
                                End If
                            Next
                            For Each entity As Object In ImgArr
                                swSketchSegm = entity
                                If swSketchSegm.GetType = swSketchSegments_e.swSketchTEXT Then
                                    Dim coOrdinat As String
                                    Dim obj As Object

                                    obj = swSketchSegm.GetID

                                    swparam = Att.GetParameter("VESTPARAM_1")
                                    If swparam Is Nothing Then
                                        Continue For
                                    End If

                                    coOrdinat = swparam.GetStringValue()

                                    swparam = Nothing
                                    ' VESTPARAM_1 stores the text segment's two ID parts joined as
                                    ' a string. A segment with ID parts 3 and 17 therefore matches
                                    ' only the value "317".
                                    If (obj(0) & "") & obj(1) = coOrdinat Then
                                        ' VESTPARAM_2 holds the cavity ID that the text belongs
                                        ' to.
                                        swparam = Att.GetParameter("VESTPARAM_2")
                                        If swparam Is Nothing Then
                                            Continue For
                                        End If

                                        coOrdinat = swparam.GetStringValue()
                                        swparam = Nothing

                                        Dim tempstr As String
                                        tempstr = CObj(swSketchSegm).Text
                                        parentFaceID = parentFaceID + 1

                                        Try
                                            ' Cavity IDs are compared trimmed and
                                            ' case-insensitively, so " c12 " matches "C12".
                                            If CavityData.CavityID.ToUpperInvariant = coOrdinat.Trim.ToUpperInvariant Then
                                                Dim oReferenceEntity As Entity
                                                ' Offsets are computed only when the sketch's
                                                ' reference entity at index 2 is a face or a datum
                                                ' plane.
                                                oReferenceEntity = swSketch.GetReferenceEntity(2)
                                                If oReferenceEntity.GetType = swSelectType_e.swSelFACES Or oReferenceEntity.GetType = swSelectType_e.swSelDATUMPLANES Then
                                                    Dim objpt As Object
                                                    Dim swsktxt As SolidWorks.Interop.sldworks.SketchText
                                                    swsktxt = CType(swSketchSegm, SketchText)
                                                    objpt = swsktxt.GetCoordinates()
                                                    Dim xform As SolidWorks.Interop.sldworks.MathTransform
                                                    xform = swSketch.ModelToSketchTransform
                                                    crvModel = CType(swMathUtil.CreatePoint(objpt), SolidWorks.Interop.sldworks.MathPoint)
                                                    ' Text coordinates are in sketch space; applying the
                                                    ' inverse of ModelToSketchTransform brings them into
                                                    ' model space.
                                                    crvModel = CType(crvModel.MultiplyTransform(xform.Inverse), SolidWorks.Interop.sldworks.MathPoint)
                                                    xform = Nothing
                                                    swsktxt = Nothing
                                                    objpt = Nothing
                                                    Dim crvVect1 As MathVector = CType(crvModel.ConvertToVector, MathVector)
                                                    Dim crvVect3 As MathVector
                                                    ' The stored offset is the text position minus the
                                                    ' cavity centre, in internal units. For example,
                                                    ' text at (0.02, 0.01, 0) with centre (0.02, 0, 0)
                                                    ' gives (0, 0.01, 0). If no centre was found,
                                                    ' CenterPoint is Nothing, the exception is swallowed
                                                    ' below and this text is not recorded.
                                                    crvVect3 = crvVect1.Subtract(CenterPoint.ConvertToVector)
                                                    Dim Xcor, Ycor, Zcor As Double
                                                    Xcor = crvVect3.ArrayData(0)
                                                    Ycor = crvVect3.ArrayData(1)
                                                    Zcor = crvVect3.ArrayData(2)
                                                    stampinfo.DiffInXCor = Xcor
                                                    stampinfo.DiffInYcor = Ycor
                                                    stampinfo.DiffInZcor = Zcor

                                                End If
                                                stampinfo.AttachedCavityID = coOrdinat
                                                tempstr = CObj(swSketchSegm).Text

                                                ' Surrounding double quotes are stripped one at a
                                                ' time: a quoted "ABC" becomes ABC, and a text with
                                                ' only a trailing quote loses just that one.
                                                If Strings.Right(CObj(swSketchSegm).Text, 1) = """" Then
                                                    tempstr = Strings.Left(tempstr, Strings.Len(tempstr) - 1)
                                                End If

                                                If Strings.Left(CObj(swSketchSegm).Text, 1) = """" Then
                                                    tempstr = Strings.Right(tempstr, Strings.Len(tempstr) - 1)
                                                End If
                                                stampinfo.StampName = tempstr
                                                stampinfo.DepthOfCut = 0
                                                ' Depth is read only when a child feature uses the
                                                ' sketch. An Emboss child gives its Thickness and
                                                ' any other child gives GetDepth(True), both through
                                                ' late binding.
                                                If isSilHol = False Then
                                                    Dim depthCommand As String = ""
                                                    If Not ChildFeat1 Is Nothing AndAlso ChildFeat1.GetTypeName2.ToLowerInvariant = "Emboss".ToLowerInvariant Then
                                                        depthCommand = ChildFeat1.GetDefinition.Thickness
                                                        stampinfo.DepthOfCut = CDbl(depthCommand)
                                                    Else
                                                        depthCommand = ChildFeat1.GetDefinition.GetDepth(True)
                                                        stampinfo.DepthOfCut = CDbl(depthCommand)
                                                    End If
                                                End If
                                                Dim swTextFormt As SolidWorks.Interop.sldworks.TextFormat
                                                swTextFormt = CObj(swSketchSegm).GetTextFormat
                                                stampinfo.TextFont = swTextFormt.TypeFaceName
                                                stampinfo.IsBold = swTextFormt.Bold
                                                stampinfo.IsItalic = swTextFormt.Italic
                                                stampinfo.IsUnderline = swTextFormt.Underline
                                                stampinfo.IsFontStrikeThru = swTextFormt.Strikeout
                                                stampinfo.FontColor = swSketchSegm.Color
                                                Dim txtht As String
                                                txtht = swTextFormt.CharHeight
                                                ' Character height is converted from internal units
                                                ' to LengthUnit before it is stored.
                                                txtht = oUtility.GetValueFromInternalUnit(txtht, LengthUnit)
                                                stampinfo.TextHeight = CDbl(txtht)
                                                swparam = Att.GetParameter("VESTPARAM_3")
                                                ' Val parses leading numeric text and returns 0 when
                                                ' there is none, so a non-numeric rotation is stored
                                                ' as "0". A missing VESTPARAM_3 throws instead, and
                                                ' this text is not recorded.
                                                stampinfo.TextRotation = CStr(Val(swparam.GetStringValue))


                                                EmbossTextColl.Add(stampinfo)
                                                ' Exit For leaves the segment loop, so at most one
                                                ' text per emboss sketch is recorded.
                                                Exit For
                                            End If
                                        Catch
                                        End Try
                                    End If
                                End If
                            Next
                        End If
                        swFeat = Nothing
                    End If
                End If
            Catch
            End Try
        Next
        ' No error is ever reported to the caller, because each emboss's failures are swallowed in
        ' its own Try; the references are released here.
        oLayoutVariables = Nothing
        swSketch = Nothing
        swSketchSegm = Nothing
        embossFeat = Nothing
        swSketch = Nothing
        swSketchSegm = Nothing
        Att = Nothing
        swFeat = Nothing
        swparam = Nothing
        ChildFeat = Nothing
    End Sub
End Class
