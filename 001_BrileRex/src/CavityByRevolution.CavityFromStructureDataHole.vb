' Builds one cavity, or a whole footprint of cavities, in the active SolidWorks part from
' CCavityStructure data placed at a selected face and point. A single structure is cut with
' CreateCavityWithParamHole, or with CreateIntoRevolveIfAdvancefailed when AngleBeta is positive,
' IsFeatureFailedCCR is set or the hole call fails; the new feature is then named, tagged with
' reference IDs and given a cavity attribute. For a footprint, a footprint sketch is placed and
' rotated on the face and one sketch point per member structure is laid out from its
' CavityXDim/CavityYDim. Each member then becomes a hole feature, a point in a shared bolt-hole
' group feature, or a revolve cut built on an offset plane and an angled work plane. Class-level
' state such as partDoc, swSketch, Transform, featureColl, oAdvHolefeature, parentFeature and
' oWorkPlaneFeature is written by one step and read by the next, so the order of sketch edits,
' selections and GetLastFeatureAdded calls matters.
Option Explicit On

Imports VESTReadCavityData985.Extensions
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports System.Math
Imports VESTCavityStructure985.EnumAndConst
Imports VESTCavityStructure985
Imports VESTReadCavityData985
Imports IxmeMex
Imports VESTEmbossText985
Imports VESTORingGroove985
Imports VelviNex
Imports System.Text.RegularExpressions
Imports VestLocalization
Imports System.Resources
Imports VESTNetColor985
Imports System.Windows.Forms
Imports RalvoDor
Partial Public Class CavityByRevolution
    ''' <summary>
    ''' Returns True when the cavity or footprint was built and False on an early exit. Several
    ''' ByRef arguments come back changed: Attname holds the unique attribute name actually used,
    ''' oSelectionFace may be replaced by a face looked up again by side letter, oSelectionPoint is
    ''' overwritten for each revolved footprint member, and cavityStructure is reset to the
    ''' structure first passed in. oCavityStructColl must be given for a footprint, and
    ''' strFPcavitiesNames is read zero-based in step with the one-based oCavityStructColl when
    ''' IsDataFromXML is True.
    ''' </summary>
    Private Function CreateCavityFromStructureDataHole(ByRef oSelectionFace As SolidWorks.Interop.sldworks.Face2,
                                      ByRef oSelectionPoint As SolidWorks.Interop.sldworks.MathPoint,
                                      ByRef cavityStructure As CCavityStructure,
  ByRef strComponentFootprintID As String,
  ByRef Attname As String,
   Optional ByRef oCavityStructColl As CCavityStructs = Nothing,
    Optional ByRef IsDataFromXML As Boolean = False,
  Optional ByRef strFPcavitiesNames As Object = Nothing,
    Optional ByRef SketchName As String = "",
  Optional ByVal SuppressCavityFailureMsg As Boolean = False, Optional ByVal skipRebuild As Boolean = False) As Boolean
        ' Used to turn degree values into radians and to add half turns to sketch rotations; for
        ' example 90 degrees becomes 90 * dPI / 180, about 1.5708 radians.
        Const dPI As Double = 3.14159265358979
        Dim iFPCount As Short
        Dim sunCavLSRef As String = Nothing
        Dim oFeatureSwt As SolidWorks.Interop.sldworks.Feature = Nothing
        Dim oSketchPoint As SolidWorks.Interop.sldworks.MathPoint = Nothing
        Dim oPlanefeature As SolidWorks.Interop.sldworks.RefPlane = Nothing
        Dim swOffsetPlane As SolidWorks.Interop.sldworks.Feature = Nothing
        Dim SkSegBH As SolidWorks.Interop.sldworks.SketchSegment = Nothing
        Dim DimCenterSKPoint As SolidWorks.Interop.sldworks.SketchPoint = Nothing
        Dim oBHFeature As SolidWorks.Interop.sldworks.Feature = Nothing
        Dim fwd As Integer
        Dim eblock As Integer
        Dim m As Short
        Dim FpPontExStex As SolidWorks.Interop.sldworks.SketchPoint = Nothing
        Dim HCCoordinate As SolidWorks.Interop.sldworks.MathPoint = Nothing
        Dim swTempFeat As SolidWorks.Interop.sldworks.Feature = Nothing
        Dim oCavPoint As SolidWorks.Interop.sldworks.MathPoint = Nothing
        Dim bIsSunOrSolid As Boolean = False
        Dim colBHStruct As New Collection
        Dim colFPFeatures As New Collection
        ' Keeps the structure first passed in, because cavityStructure is reassigned to each
        ' footprint member in the loops below; it supplies the shared envelope angle, OEM name and
        ' port name, and is written back to cavityStructure before a successful return.
        Dim oCavityStructStoreCon As CCavityStructure = cavityStructure
        Dim ifeatureCount As Integer = 0
        Dim bHideCavities As Boolean = False
        Dim swCurveArr(2) As Double
        Dim sarBodyArr As Object
        Dim bIsFootPrint As Boolean
        Dim scaCavID As String
        Dim i As Integer
        Dim bStatus As Boolean
        Dim tmpEntity As Entity
        Dim oOffsetDimension As SolidWorks.Interop.sldworks.Dimension
        Dim oCavityCenter As SolidWorks.Interop.sldworks.MathPoint
        Dim oSketchPntTemp As SolidWorks.Interop.sldworks.SketchPoint
        Dim swSketchPnt As SolidWorks.Interop.sldworks.SketchPoint
        Dim Bholepoint0 As SolidWorks.Interop.sldworks.SketchPoint
        Dim oFaceNormal As MathVector
        Dim oFPFeature As SolidWorks.Interop.sldworks.Feature = Nothing
        Dim sketchPnt1 As SolidWorks.Interop.sldworks.SketchPoint
        Dim sketchPnt2 As SolidWorks.Interop.sldworks.SketchPoint
        Dim otempSkSegm As SolidWorks.Interop.sldworks.SketchSegment = Nothing
        Dim dSketchLgth As Double
        Dim sunCavGrooveOffset As Double
        Dim ExtrudeVal1 As Double
        Dim ExtrudeVal As Double
        Dim nLs As Double
        Dim ActualFaceSide As String = ""
        Dim bXYsketch As Boolean = True
        Dim oFPSubFeat As SolidWorks.Interop.sldworks.Feature
        Dim oTempSketch As SolidWorks.Interop.sldworks.Sketch
        Dim vSketchArr As Object
        Dim oSketchFP As SolidWorks.Interop.sldworks.Sketch = Nothing
        Dim oBHSkPnt As SolidWorks.Interop.sldworks.SketchPoint
        Dim orgbh1 As CCavityStructure = Nothing
        Dim oBHSubFeat As SolidWorks.Interop.sldworks.Feature
        Dim varsunCavGrooveFace As Object
        ' Bolt-hole bookkeeping: varBH and varBHPoints are parallel arrays that start with one
        ' empty slot, where varBH(k) holds one group of bolt holes that IsBHSame judges equal and
        ' varBHPoints(k) holds the coordinate arrays of that group's members in the same order.
        Dim oBHstrColl As New Collection
        Dim varBHPoints(0) As Collection
        Dim varBH(0) As BoltHole
        Dim idx As Short = 0
        Dim oPlacementPoint As SolidWorks.Interop.sldworks.MathPoint
        Dim oAxisPoint As SolidWorks.Interop.sldworks.MathPoint
        Dim dirString As String
        Dim NormalPoint As SolidWorks.Interop.sldworks.MathPoint
        Dim PtsOnPlane As SolidWorks.Interop.sldworks.MathPoint
        Dim oSketchSegment As SolidWorks.Interop.sldworks.SketchSegment
        Dim SkSegBH1 As SolidWorks.Interop.sldworks.SketchSegment
        Dim SketchSegLength As Double
        Dim AngleSketchLineSeg As Double
        Dim BHStartPnt As SolidWorks.Interop.sldworks.MathPoint
        Dim BHMathPnt As SolidWorks.Interop.sldworks.MathPoint
        Dim SketchPointFPLnStart As SolidWorks.Interop.sldworks.MathPoint
        Dim SketchPointFPLnEnd As SolidWorks.Interop.sldworks.MathPoint
        Dim VectorLocal As MathVector
        Dim swTempFeatBH As SolidWorks.Interop.sldworks.Feature
        Dim AngAlphaDim As SolidWorks.Interop.sldworks.Dimension
        Dim oDisplayDimension As SolidWorks.Interop.sldworks.Dimension
        Dim PtLocal1 As SolidWorks.Interop.sldworks.MathPoint
        Dim sketchPntLocal As SolidWorks.Interop.sldworks.SketchPoint
        Dim oAngPlane As SolidWorks.Interop.sldworks.RefPlane
        ' Collects footprint members that must be cut by revolution: members with a positive
        ' AngleBeta, members whose hole creation failed, and every member of a bolt-hole group
        ' whose feature could not be created.
        Dim fpCavColl As Collection = Nothing
        Dim sPortApplicationName As String = cavityStructure.PortApplicationName
        Dim Instance As SolidWorks.Interop.sldworks.Attribute
        Dim oAttDef1 As SolidWorks.Interop.sldworks.AttributeDef
        Dim namediffStr As String
        Dim oAttparam As Parameter
        Dim strOldFPID As String
        Dim sFPIDNmVsn As String
        Dim MaterialProperties(8) As Double
        Dim i1 As Short
        Dim oCCRFeature As SolidWorks.Interop.sldworks.Feature = Nothing
        Dim bIsAdvHole_AngleBeta As Boolean = False
        Dim arrOfArrays() As Double
        Dim oFaceNormalInverse As MathVector
        Dim ChangeCavityToCircle As Boolean
        Dim sOutPutString As String
        Dim sInputString As String
        Dim oSelEntity As Entity
        Dim CavityData As VESTReadCavityData985.Extensions.classes.CavityData
        Dim CavityData1 As VESTReadCavityData985.Extensions.classes.CavityData
        Dim swSke As Sketch
        Dim GrooveSkPts As SketchPoint
        Dim oSunSkPnt As SketchPoint
        Dim AdvSolidHoleSkFeature As Feature
        Dim AdvHoleSketch As Sketch
        Dim oGrooveSkPnt As SketchPoint
        Dim Coloring As VESTColorCavity985.Coloring
        Dim LayoutVar As VESTReadCavityData985.Extensions.classes.LayoutVariables
        Dim ChangeTransform As MathTransform
        Dim collcavData As Collection
        Dim SketchPoint_in_MCoord() As Double
        Dim oFPPoint As SolidWorks.Interop.sldworks.MathPoint
        Dim oFPTransform As MathTransform
        Dim oHelp As BoltHole
        Dim bAddSep As Boolean
        Dim kBH As Short
        Dim bhPnts As BoltHole
        Dim iBHPnt As Short
        Dim dictBHPoints As Dictionary(Of String, Object)
        Dim oBHPointSk As SolidWorks.Interop.sldworks.SketchPoint
        Dim oPersistObj As Object
        Dim oPersistRef As Object
        Dim bBHFailed As Boolean
        Dim dBHCord() As Double
        Dim oBHMathPnt As SolidWorks.Interop.sldworks.MathPoint
        Dim iBHGrp As Short
        Dim oBHGroup As BoltHole
        Dim oBHGroupPnts As Collection
        Dim oBHStruct As CCavityStructure
        Dim oBHPntModel As SolidWorks.Interop.sldworks.MathPoint
        Dim oBHPntSketch As SolidWorks.Interop.sldworks.MathPoint
        Dim BHIndex As Short
        Dim sRevSketchName As String
        Dim oCavityAxisVector As MathVector
        Dim iPnt As Short
        Dim nPntCount As Short
        Dim planeNormalVectorAngle As Double
        Dim ExtrudeOffsetvalue As Double
        Dim iSup As Short

        ' One more than the member count; the extra one stands for the parent footprint feature
        ' that joins colFPFeatures when the primary structure's Free8 is FALSE, so the equality
        ' test in the visibility step is true when every member and the parent were collected.
        If cavityStructure.IsFootPrint Then iFPCount = oCavityStructColl.Count + 1

        Try
            ' For a sun cavity, the groove plane offset is the depth to the end of circle
            ' LSCircleNumber minus the groove depth. Example in the structure's length unit:
            ' Circle0Depth 2, depth of that circle 8 and LSDepth 3 give ExtrudeVal 10, ExtrudeVal1
            ' 3 and an offset of 7, all converted to the internal unit. A non-positive LSDepth
            ' counts as zero.
            If cavityStructure.IsSunCavity Then
                'Defining the depth dimension for the groove cavities.
                ExtrudeVal1 = 0
                ExtrudeVal = 0
                If MOrificePlug.evaluateCircleDia(cavityStructure.LSDepth) > 0 Then
                    ExtrudeVal1 = utility.ChangeValueInInternalUnit(MOrificePlug.evaluateCircleDia(cavityStructure.LSDepth), LengthUnit)
                Else
                    ExtrudeVal1 = 0
                End If

                'Grooves do have a LSCircleNo which is the end of the groove
                'The depth of the center hole: the Circle0Depth of the last circle+depth of the last circle
                nLs = cavityStructure.LSCircleNumber
                ExtrudeVal = utility.ChangeValueInInternalUnit(MOrificePlug.evaluateCircleDia(cavityStructure.Circle0Depth) + MOrificePlug.evaluateCircleDia(cavityStructure.GetCircleDepth(CShort(nLs))), LengthUnit)

                ' A non-empty Free3 replaces LSDepth as the depth subtracted, so with Free3 "4"
                ' the example above gives an offset of 6 instead of 7; Free3 must then parse as a
                ' number for CDbl.
                If cavityStructure.Free3 <> "" Then
                    sunCavGrooveOffset = ExtrudeVal - utility.ChangeValueInInternalUnit(CDbl(cavityStructure.Free3), LengthUnit)
                Else
                    sunCavGrooveOffset = ExtrudeVal - ExtrudeVal1
                End If
            Else
                sunCavGrooveOffset = 0.0#
            End If

            bIsFootPrint = cavityStructure.IsFootPrint
            scaCavID = cavityStructure.CavityID
            ' The face normal and the side letter from DecideActualFaceSide drive later choices:
            ' the letter selects the coordinate formula for footprint members, adds a half turn
            ' for side C and is used to look the face up again if selecting it fails.
            oFaceNormal = swMathUtil.CreateVector(oSelectionFace.Normal)
            ActualFaceSide = CommonFunctions.DecideActualFaceSide(oSelectionFace)

            partDoc.ClearSelection2(False)
            'Negate each element of the face normal with "-1"
            arrOfArrays = New Double(2) {}
            arrOfArrays(0) = oFaceNormal.ArrayData(0) * (-1)
            arrOfArrays(1) = oFaceNormal.ArrayData(1) * (-1)
            arrOfArrays(2) = oFaceNormal.ArrayData(2) * (-1)
            oFaceNormalInverse = swMathUtil.CreateVector(arrOfArrays)

            If cavityStructure.IsSunCavity Then
                Try
                    ' If selecting the face throws, the face is found again among the faces of the
                    ' existing body by its side letter and selected; the same fallback pattern
                    ' recurs wherever oSelectionFace is selected below.
                    tmpEntity = oSelectionFace
                    bStatus = tmpEntity.Select4(False, swSelData)
                    tmpEntity = Nothing
                Catch exx As Exception
                    varsunCavGrooveFace = GetFacesFromExistingBody(partDoc)
                    oSelectionFace = getBlockFaceByName(varsunCavGrooveFace, ActualFaceSide)
                    tmpEntity = oSelectionFace
                    bStatus = tmpEntity.Select4(False, swSelData)
                    tmpEntity = Nothing
                End Try

                'Create Offset reference plane on the selected sun cavity 2D Face with the cavity olving depth starting from the outer most surface.
                oPlanefeature = partDoc.CreatePlaneAtOffset3(utility.ChangeValueInInternalUnit(0.0, LengthUnit), False, False)
                swOffsetPlane = partDoc.Extension.GetLastFeatureAdded
                oOffsetDimension = swOffsetPlane.Parameter("D1")
                sunCavLSRef = oOffsetDimension.Name
                oOffsetDimension.SetSystemValue3(sunCavGrooveOffset, 1, "")
                oOffsetDimension = Nothing

                ' The reference tag is built as a prefix, the footprint ID and the port
                ' application name joined by dashes, e.g. footprint "FP1" and port "A" give
                ' "OFFSETPLANEID-FP1-A", paired with the CavityID; a False result from
                ' AddRefIDToFeature aborts the whole insertion.
                sOutPutString = "OFFSETPLANEID" & "-" & strComponentFootprintID & "-" & cavityStructure.PortApplicationName
                sInputString = cavityStructure.CavityID
                If AddRefIDToFeature(swOffsetPlane, sOutPutString, sInputString) Then
                Else
                    CreateCavityFromStructureDataHole = False
                    Exit Function
                End If
                ' Sets UI state 1 on the plane so it does not clutter the feature tree; the same
                ' call follows every helper plane created here.
                swOffsetPlane.SetUIState(1, True)
            End If
            idx = 0

            'Create a new sketch on the selected face for placing the footprint
            If cavityStructure.IsFootPrint Then
                ' The footprint sketch is opened on the selected face with a single point at the
                ' sketch origin, and oSelectionPoint is mapped into this sketch's coordinates so
                ' the whole sketch can later be translated onto the pick point; oFPFeature is the
                ' resulting sketch feature.
                tmpEntity = oSelectionFace
                bStatus = tmpEntity.Select4(False, swSelData)
                tmpEntity = Nothing

                partDoc.InsertSketch2(True)

                oSketchFP = partDoc.GetActiveSketch2
                Transform = oSketchFP.ModelToSketchTransform
                'Convert oSelectionPoint in footprint sketch coorsys.
                oSketchPoint = oSelectionPoint.MultiplyTransform(Transform)

                DimCenterSKPoint = partDoc.CreatePoint2(0, 0, 0)

                partDoc.InsertSketch2(True)
                otempFeat = partDoc.Extension.GetLastFeatureAdded
                swTempFeat = otempFeat

                ' On the angled or CCR path the footprint sketch is moved onto the pick point
                ' right away because CreateIntoRevolveIfAdvancefailed needs it there; otherwise
                ' the move happens later, just before the footprint rotation.
                If cavityStructure.AngleBeta > 0 Or IsFeatureFailedCCR Then
                    bStatus = otempFeat.Select2(False, 0)
                    partDoc.SketchModifyTranslate(0, 0, oSketchPoint.ArrayData(0), oSketchPoint.ArrayData(1))
                End If
                oFPFeature = partDoc.Extension.GetLastFeatureAdded
            End If

            ' For an offset hole a reference plane coincident with the selected face is inserted
            ' and becomes swOffsetPlane, which CreateCavityWithParamHole then receives; the plane
            ' is only taken from GetLastFeatureAdded when InsertRefPlane returned a feature.
            If IsOffsetHole Then
                oSelEntity = oSelectionFace

                If Not oSelEntity Is Nothing Then
                    bStatus = oSelEntity.Select2(True, 0)
                    oPlanefeature = partDoc.FeatureManager.InsertRefPlane(swRefPlaneReferenceConstraints_e.swRefPlaneReferenceConstraint_Coincident, 0.0#, 0, 0.0#, 0, 0.0#)
                End If
                partDoc.ClearSelection2(True)
                If Not oPlanefeature Is Nothing Then
                    swOffsetPlane = partDoc.Extension.GetLastFeatureAdded
                    swOffsetPlane.SetUIState(1, True)
                End If
            End If

            ChangeCavityToCircle = False
            'This is For Ccr option of advance hole
            If cavityStructure.AngleBeta > 0 Or IsFeatureFailedCCR Then

                bIsAdvHole_AngleBeta = True
                If CreateIntoRevolveIfAdvancefailed(oSelectionFace, oSelectionPoint, cavityStructure, strComponentFootprintID, Attname, oSketchPoint, oPlanefeature, swOffsetPlane, oFaceNormal, otempSkSegm, sPortApplicationName, ifeatureCount, oCCRFeature, oWorkPlaneFeature, scaCavID, bIsFootPrint, oCavityStructColl, False, Nothing, "", False, False) = False Then
                    CreateCavityFromStructureDataHole = False
                    Exit Function
                End If
            Else
                ' Straight cavities are first tried as a parametric hole at the pick point; the
                ' steps that follow work on oAdvHolefeature as the new hole, and on failure the
                ' else branch falls back to the revolve builder.
                If CreateCavityWithParamHole(cavityStructure, oSelectionPoint, otempSkSegm, SkSegBH, swOffsetPlane, oFaceNormalInverse, False, Nothing, idx, Nothing) = True Then

                    ' The first sub-feature of the newly added feature is its placement sketch; it
                    ' gets the "Cavity-ID" reference tag so this sketch can be found again by
                    ' footprint and port name.
                    otempFeat = partDoc.Extension.GetLastFeatureAdded
                    otempFeat = otempFeat.GetFirstSubFeature()
                    'SetReference for Cavity sketch
                    sOutPutString = "Cavity-ID" & "-" & strComponentFootprintID & "-" & cavityStructure.PortApplicationName
                    sInputString = cavityStructure.CavityID
                    If AddRefIDToFeature(otempFeat, sOutPutString, sInputString) Then
                    Else
                        CreateCavityFromStructureDataHole = False
                        Exit Function
                    End If

                    ' Only a plain single cavity shows its placement sketch; sun cavities and
                    ' footprint members keep theirs hidden.
                    If cavityStructure.IsSunCavity = False And
                             cavityStructure.IsFootPrint = False Then
                        swSke = otempFeat.GetSpecificFeature2
                        swSke.Select2(False, 0)
                        partDoc.UnblankSketch()
                        partDoc.ClearSelection2(False)
                    End If

                    'Change the cavity Name as per Port Application Name
                    sPortApplicationName = cavityStructure.PortApplicationName
                    ' An empty port application name falls back to the upper-cased cavity type, so
                    ' the feature is always named after something; a naming failure shows a
                    ' message unless SuppressCavityFailureMsg and returns False.
                    If sPortApplicationName.Trim = String.Empty Then
                        sPortApplicationName = CommonFunctions.UCaseN(cavityStructure.CavityType)
                    End If
                    If NameCavity(strComponentFootprintID, sPortApplicationName, oAdvHolefeature, IsDataFromXML) = False Then
                        If Not SuppressCavityFailureMsg Then
                            MsgBox(resManager.GetString("ErrorWhileNamingTheCavityFeature"), MsgBoxStyle.Critical, resManager.GetString("InsertCavity"))
                        End If
                        CreateCavityFromStructureDataHole = False
                        Exit Function
                    End If

                    ' For a sun cavity a second sketch is made on the selected face holding one
                    ' point created from the hole sketch's first point, and that point is then
                    ' made coincident with the hole sketch's last point, linking the groove
                    ' placement to the hole geometry.
                    If cavityStructure.IsSunCavity Then
                        AdvSolidHoleSkFeature = oAdvHolefeature.GetFirstSubFeature
                        AdvHoleSketch = AdvSolidHoleSkFeature.GetSpecificFeature2
                        Transform = AdvHoleSketch.ModelToSketchTransform
                        sarBodyArr = AdvHoleSketch.GetSketchPoints

                        GrooveSkPts = sarBodyArr(0)

                        Try
                            'Selecting 2D Face for Creating Groove in Sun cavity
                            tmpEntity = oSelectionFace
                            bStatus = tmpEntity.Select4(False, swSelData)
                            tmpEntity = Nothing
                            partDoc.InsertSketch2(True)
                        Catch exx As Exception
                            varsunCavGrooveFace = GetFacesFromExistingBody(partDoc)
                            oSelectionFace = getBlockFaceByName(varsunCavGrooveFace, ActualFaceSide)
                            tmpEntity = oSelectionFace
                            bStatus = tmpEntity.Select4(False, swSelData)
                            tmpEntity = Nothing
                            partDoc.InsertSketch2(True)
                        End Try
                        swSketch = partDoc.GetActiveSketch2
                        Transform = swSketch.ModelToSketchTransform
                        oSunSkPnt = partDoc.CreatePoint2(GrooveSkPts.X, GrooveSkPts.Y, GrooveSkPts.Y)

                        partDoc.InsertSketch2(True)

                        swSketchRelMan = swSketch.RelationManager
                        oGrooveSkPnt = sarBodyArr(UBound(sarBodyArr))

                        partDoc.EditSketch()
                        AddRelationOfType(oGrooveSkPnt, oSunSkPnt, swConstraintType_e.swConstraintType_COINCIDENT)
                        bStatus = partDoc.Extension.SelectByID2(swSketch.Name, "SKETCH", 0.0#, 0.0#, 0.0#, False, 0, Nothing, 0)

                        partDoc.UnblankSketch()
                        partDoc.ClearSelection2(False)
                        AdvHoleSketch = Nothing
                        AdvSolidHoleSkFeature = Nothing
                        sarBodyArr = Nothing
                        oGrooveSkPnt = Nothing
                        swSketchRelMan = Nothing

                        partDoc.InsertSketch2(True)

                    End If

                    'Setting Attributes on cavity
                    oAttDef1 = swApp.DefineAttribute("MDToolsS / WCCavityAttributes5_1")

                    'Try to set the Name of the cavityFeature
                    m = 1
                    ' Makes the attribute name unique against feature names: if "AttX" and
                    ' "AttX-1" are both in use, the loop tries "AttX-1" then "AttX-2" and keeps
                    ' "AttX-2", which is also handed back through the ByRef Attname.
                    namediffStr = Attname
                    While partDoc.FeatureManager.IsNameUsed(swNameType_e.swFeatureName, namediffStr)
                        namediffStr = Attname & "-" & m
                        m += 1
                    End While
                    Attname = namediffStr

                    ' When no instance is returned, the attribute parameters are first defined
                    ' from the cavity structure and the instance is created again before the
                    ' structure data is written; a failure to write the data only shows a message
                    ' and does not stop the insertion.
                    Instance = oAttDef1.CreateInstance5(partDoc, oAdvHolefeature, Attname, 1, 1)
                    If (Instance Is Nothing) Then

                        'Create Attribute From CavityStructure (Without Dimensions)
                        CreateAttributeFromCavityStructAdvHole(cavityStructure, oAttDef1)
                        Instance = oAttDef1.CreateInstance5(partDoc, oAdvHolefeature, Attname, 1, 1)
                        'Adding CavityStructure data to the Cavity
                        If Not AddAttributeFromCavityStructAdvHole(cavityStructure, oFaceNormalInverse, Instance, sunCavLSRef) Then
                            If Not SuppressCavityFailureMsg Then
                                MsgBox(resManager.GetString("DataCouldNotBeSetToTheCavity"), MsgBoxStyle.Critical, resManager.GetString("InsertCavity"))
                            End If
                        End If
                    Else
                        ' An existing instance without the FeatureCavityStructure parameter is
                        ' treated as unusable: it is deleted and rebuilt exactly as in the branch
                        ' above.
                        oAttparam = Instance.GetParameter("FeatureCavityStructure")
                        If oAttparam Is Nothing Then
                            bStatus = Instance.Delete(True)

                            'Create Attribute From CavityStructure (Without Dimensions)
                            CreateAttributeFromCavityStructAdvHole(cavityStructure, oAttDef1)
                            Instance = oAttDef1.CreateInstance5(partDoc, oAdvHolefeature, Attname, 1, 1)

                            'Adding CavityStructure data to the Cavity
                            If Not AddAttributeFromCavityStructAdvHole(cavityStructure, oFaceNormalInverse, Instance, sunCavLSRef) Then
                                If Not SuppressCavityFailureMsg Then
                                    MsgBox(resManager.GetString("DataCouldNotBeSetToTheCavity"), MsgBoxStyle.Critical, resManager.GetString("InsertCavity"))
                                End If
                            End If
                        End If

                    End If
                    Instance = Nothing
                    oAttDef1 = Nothing

                    ' parentFeature is the feature the rest of the function treats as the primary
                    ' cavity; the footprint path reads its first sub-feature as the primary sketch
                    ' and passes it to UpdateAddedOperations and the suppression calls.
                    parentFeature = oAdvHolefeature

                    ' For a sun cavity the offset plane is selected before BlankRefGeom so it is
                    ' hidden together with the other selected reference geometry.
                    If cavityStructure.IsSunCavity Then
                        bStatus = swOffsetPlane.Select2(False, 0)
                    End If
                    partDoc.BlankRefGeom()

                    ' AngleAlpha is only written when it rounds to a non-zero tenth, so 0.04 is
                    ' skipped while 0.2 is stored as "0.2".
                    CavityData = New VESTReadCavityData985.Extensions.classes.CavityData(swApp, parentFeature, partDoc, LengthUnit)
                    If Math.Round(cavityStructure.AngleAlpha, 1) <> 0 Then
                        CavityData.AngleAlpha = CStr(cavityStructure.AngleAlpha)
                    End If

                    ' featureColl grows by one slot per created feature; ifeatureCount is its next
                    ' free index and the array is walked at the end to color every feature.
                    ReDim Preserve featureColl(ifeatureCount)
                    featureColl(ifeatureCount) = oAdvHolefeature
                    ifeatureCount = ifeatureCount + 1

                Else

                    'Creating sketch on CA Face form ConvertAdvancedHole
                    If bIsFootPrint = True Then
                        bIsAdvHole_AngleBeta = True
                        bStatus = swTempFeat.Select2(False, 0)
                        partDoc.SketchModifyTranslate(0, 0, oSketchPoint.ArrayData(0), oSketchPoint.ArrayData(1))
                    End If
                    If CreateIntoRevolveIfAdvancefailed(oSelectionFace, oSelectionPoint, cavityStructure, strComponentFootprintID, Attname, oSketchPoint, oPlanefeature, swOffsetPlane, oFaceNormal, otempSkSegm, sPortApplicationName, ifeatureCount, oCCRFeature, oWorkPlaneFeature, scaCavID, bIsFootPrint, oCavityStructColl, False, Nothing, "", False, False) = False Then
                        CreateCavityFromStructureDataHole = False
                        Exit Function
                    End If

                End If

            End If

            ' A single cavity finishes here: the result is set to True first, then the document is
            ' unlocked, rebuilt and colored unless called from Convert or SkipColoringOnInsert is
            ' set, added operations are updated and a Free8 of FALSE suppresses the new feature
            ' before returning.
            If bIsFootPrint = False Then
                'This is for a Parametric Cavity
                CreateCavityFromStructureDataHole = True
                bHideCavities = False
                If ChangeCavityToCircle Then
                    layoutVariables.MoveCavityToPoint(swApp, oAdvHolefeature, oSelectionPoint)
                    If oAdvHolefeature.GetFaceCount = 0 Then
                        layoutVariables.MoveCavityToPoint(swApp, oAdvHolefeature, HCCoordinate)
                        HCCoordinate = Nothing
                    End If
                End If
                ' DoEvents after the rebuild lets the application process pending messages before
                ' the coloring reads the new faces; any coloring exception is ignored so the
                ' cavity still counts as created.
                Try
                    partDoc.UnLock()
                    If Not IsCallFromConvert Then
                        If Not SkipColoringOnInsert Then
                            partDoc.EditRebuild3()
                            System.Windows.Forms.Application.DoEvents()
                            Coloring = New VESTColorCavity985.Coloring(swApp, partDoc, LengthUnit)
                            For ifeatureCount = LBound(featureColl) To UBound(featureColl)
                                Coloring.ColorCavityWithCavityObject(featureColl(ifeatureCount), "", Nothing, Nothing, True)
                            Next
                            Coloring = Nothing
                        End If
                    End If
                Catch exColor As Exception
                End Try
                UpdateAddedOperations(parentFeature, cavityStructure)
                If CommonFunctions.UCaseN(cavityStructure.Free8.Trim) = "FALSE" Then
                    LayoutVar = New VESTReadCavityData985.Extensions.classes.LayoutVariables(Nothing, Nothing)
                    LayoutVar.SuppressUnSuppressCavityOrFP(swApp, parentFeature, False)
                    LayoutVar = Nothing
                End If
                Exit Function
            End If

            ' For a footprint, a primary Free8 of FALSE marks the cavities to be hidden at the end
            ' and records the parent feature in colFPFeatures under its CavityID.
            If CommonFunctions.UCaseN(cavityStructure.Free8.Trim) = "FALSE" Then
                bHideCavities = True
                colFPFeatures.Add(parentFeature, cavityStructure.CavityID)
            Else
                bHideCavities = False
            End If

            ' The primary cavity's sketch, or oCCRFeature on the angled path, provides the point
            ' the footprint origin is tied to; swSketch is pointed at the footprint sketch for the
            ' steps below.
            oCavityFeatColl = New Collection
            partDoc.ClearSelection2(False)

            otempFeat = parentFeature.GetFirstSubFeature

            If bIsAdvHole_AngleBeta Then
                otempFeat = oCCRFeature
            End If

            oTempSketch = otempFeat.GetSpecificFeature2

            dSketchLgth = 0
            swSketch = oSketchFP

            'Code necessary to check whether selected face is front or back
            If CommonFunctions.DecideFlatFaceSide(oSelectionFace) = False Then
                bXYsketch = False
            End If

            'Code necessary to put footprint on the basis of its rotation angle 
            mdlInsertCavity.FootPrintRotation = MOrificePlug.evaluateCircleDia(cavityStructure.FPEnvelopeAngle)

            If CStr(mdlInsertCavity.FootPrintRotation) = "" Then
                dSketchLgth = 0
            Else
                If IsNumeric(Trim(mdlInsertCavity.FootPrintRotation)) = True Then
                    dSketchLgth = Trim(mdlInsertCavity.FootPrintRotation)
                    If dSketchLgth <= 0 Then
                        While dSketchLgth < 0
                            dSketchLgth = dSketchLgth + 360
                        End While
                    End If
                    dSketchLgth = dSketchLgth * dPI / 180
                Else
                    dSketchLgth = 0
                End If
            End If
            ' ChangeTransform is built from the pick point, the rotation angle and the face normal
            ' before the half turn for side C is added, so the side C adjustment affects only the
            ' sketch rotation below and not member positions.
            ChangeTransform = GetRotationTransformMatrix(oSelectionPoint, dSketchLgth, swMathUtil, oFaceNormal)

            ' The footprint sketch is translated onto the pick point unless that already happened
            ' on the angled path, then rotated about its own origin; side C adds a half turn, so
            ' 30 degrees becomes about 0.524 + 3.1416 radians.
            bStatus = oFPFeature.Select2(False, 0)
            If bIsAdvHole_AngleBeta = False Then partDoc.SketchModifyTranslate(0, 0, oSketchPoint.ArrayData(0), oSketchPoint.ArrayData(1))

            If ActualFaceSide = "C" Then
                dSketchLgth = dSketchLgth + dPI
            End If

            partDoc.SketchModifyRotate(0, 0, dSketchLgth)

            vSketchArr = Nothing
            ' The first point of the primary cavity's sketch is the point the footprint origin is
            ' constrained to.
            vSketchArr = oTempSketch.GetSketchPoints2
            oSketchPntTemp = vSketchArr(0) 'Used to get the bottommost point 

            'Adding Reference FOOTPRINTREFFEATUREID-FOOTPRINTID-PortApplicationName to the footprint sketch
            sOutPutString = "FOOTPRINTREFFEATUREID" & "-" & strComponentFootprintID & "-" & cavityStructure.PortApplicationName
            sInputString = cavityStructure.CavityID
            If AddRefIDToFeature(oFPFeature, sOutPutString, sInputString) Then
            Else
                CreateCavityFromStructureDataHole = False
                Exit Function
            End If

            partDoc.ClearSelection2(True)
            ' select the cavity feature.
            bStatus = otempFeat.Select2(False, 0)
            partDoc.EditSketch()
            sarBodyArr = swSketch.GetSketchPoints
            sketchPnt1 = sarBodyArr(UBound(sarBodyArr))
            bStatus = sketchPnt1.Select4(False, swSelData)
            bStatus = oSketchPntTemp.Select4(True, swSelData)
            partDoc.SketchAddConstraints("sgCOINCIDENT")
            partDoc.InsertSketch2(True)
            ' FPEnvelopeID keeps the primary CavityID; it later tags the bolt-hole envelope
            ' sketch.
            FPEnvelopeID = cavityStructure.CavityID

            ' Inside the footprint sketch, one point per member is placed at the origin point plus
            ' the member's converted CavityXDim and CavityYDim, e.g. XDim 5 and YDim -3 give a
            ' point 5 to the right and 3 below the origin; points are keyed by CavityID so members
            ' can later be made coincident with them.
            collcavData = New Collection
            bStatus = oFPFeature.Select2(False, 0)
            partDoc.EditSketch()
            For i = 1 To oCavityStructColl.Count
                cavityStructure = oCavityStructColl.Item(i)

                FpPontExStex = partDoc.CreatePoint2(sketchPnt1.X + utility.ChangeValueInInternalUnit(MOrificePlug.evaluateCircleDia(cavityStructure.CavityXDim), LengthUnit),
                                                   sketchPnt1.Y + utility.ChangeValueInInternalUnit(MOrificePlug.evaluateCircleDia(cavityStructure.CavityYDim), LengthUnit), 0)
                collcavData.Add(FpPontExStex, cavityStructure.CavityID)
                ' Free8 TRUE marks a member that stays visible, setting bIsSunOrSolid; any other
                ' non-empty Free8 value records the member's CavityID in colBHStruct so its
                ' feature can be suppressed later.
                If CommonFunctions.UCaseN(cavityStructure.Free8.Trim) = "TRUE" Then
                    ' Below lines for solid and sun cavity.
                    ' Here FOOTPRINT SCREEN cavities are visible wherein there may or may not be any primary water line.
                    ' Hence this cavity is not to be ignored later in the procedure.
                    bIsSunOrSolid = True
                Else
                    If Not CommonFunctions.UCaseN(cavityStructure.Free8.Trim) Is Nothing And CommonFunctions.UCaseN(cavityStructure.Free8.Trim) <> "" Then
                        ' For Parametric FP checkbox should be unchecked.
                        colBHStruct.Add(cavityStructure.CavityID, cavityStructure.CavityID)
                    End If
                End If
            Next i

            ' Inserting sketch
            partDoc.InsertSketch2(True)

            ' Second pass over the members: each one is named, prepared and either deferred to
            ' fpCavColl, grouped as a bolt hole or cut as its own hole.
            fpCavColl = New Collection

            For i = 1 To oCavityStructColl.Count

                cavityStructure = oCavityStructColl.Item(i)
                ' Every member takes the primary structure's evaluated envelope angle as text, so
                ' all members carry the same footprint rotation.
                cavityStructure.FPEnvelopeAngle = CStr(MOrificePlug.evaluateCircleDia(oCavityStructStoreCon.FPEnvelopeAngle))

                ' Feature name for a member: from XML, the name at index i - 1 of
                ' strFPcavitiesNames is reused when not empty; otherwise it is the footprint ID
                ' and port name, e.g. "FP1-A", and the attribute name is the same text with "Att"
                ' in front.
                If IsDataFromXML Then
                    If strFPcavitiesNames(i - 1) <> "" Then
                        strOldFPID = strFPcavitiesNames(i - 1)
                        sFPIDNmVsn = "Att" & strOldFPID
                    Else
                        strOldFPID = strComponentFootprintID & "-" & cavityStructure.PortApplicationName
                        sFPIDNmVsn = "Att" & strOldFPID
                    End If
                Else
                    strOldFPID = strComponentFootprintID & "-" & cavityStructure.PortApplicationName
                    sFPIDNmVsn = "Att" & strOldFPID
                End If
                ' updateOnly Code Necessary for update operation on Convert and Component Active and inactive and also for Footprint insert on last inserted component
                Try
                    ' The primary structure's FootPrintOEMName is copied to each member when set;
                    ' any exception here is ignored.
                    If Not oCavityStructStoreCon Is Nothing Then
                        If Not oCavityStructStoreCon.FootPrintOEMName Is Nothing Then
                            cavityStructure.FootPrintOEMName = oCavityStructStoreCon.FootPrintOEMName
                        End If
                    End If
                Catch exOEM As Exception

                End Try
                ' Each sun member gets its own groove offset, computed the same way as for the
                ' primary structure.
                If cavityStructure.IsSunCavity Then
                    'Defining the depth dimension for the groove cavities.
                    ExtrudeVal1 = 0
                    ExtrudeVal = 0
                    'If the LSDepth is 0.0 then consider as 0.0 instead of 1.0
                    If MOrificePlug.evaluateCircleDia(cavityStructure.LSDepth) > 0 Then
                        ExtrudeVal1 = utility.ChangeValueInInternalUnit(MOrificePlug.evaluateCircleDia(cavityStructure.LSDepth), LengthUnit)
                    Else
                        ExtrudeVal1 = 0
                    End If

                    'The depth of the center hole: the Circle0Depth of the last circle+depth of the last circle
                    nLs = cavityStructure.LSCircleNumber
                    ExtrudeVal = utility.ChangeValueInInternalUnit(MOrificePlug.evaluateCircleDia(cavityStructure.Circle0Depth) + MOrificePlug.evaluateCircleDia(cavityStructure.GetCircleDepth(CShort(nLs))), LengthUnit)

                    If cavityStructure.Free3 <> "" Then
                        sunCavGrooveOffset = ExtrudeVal - utility.ChangeValueInInternalUnit(CDbl(cavityStructure.Free3), LengthUnit)
                    Else
                        sunCavGrooveOffset = ExtrudeVal - ExtrudeVal1
                    End If

                Else
                    sunCavGrooveOffset = 0.0#
                End If

                ' Members with a positive AngleBeta are never cut here; they wait in fpCavColl for
                ' the revolve pass, and the member with port name BH1 is kept in orgbh1 to build
                ' the bolt-hole envelope later.
                If cavityStructure.AngleBeta > 0 Then
                    fpCavColl.Add(cavityStructure)
                    If CommonFunctions.UCaseN(cavityStructure.PortApplicationName) = "BH1" Then
                        orgbh1 = cavityStructure
                    End If
                Else
                    ' SketchPoint_in_MCoord receives the member position in model coordinates;
                    ' exceptions during this computation are caught and ignored.
                    ReDim SketchPoint_in_MCoord(2)

                    ' Check sketch point shift according to the footprint postion on selected face and get its coordinates
                    Try
                        ' Without an XY sketch the position starts from the footprint sketch's
                        ' origin point plus the member offsets in sketch terms, and is mapped to
                        ' model coordinates with the inverse of the footprint sketch's
                        ' model-to-sketch transform.
                        If bXYsketch = False Then
                            SketchPoint_in_MCoord(0) = utility.ChangeValueInInternalUnit(DimCenterSKPoint.X, LengthUnit) + utility.ChangeValueInInternalUnit(MOrificePlug.evaluateCircleDia(cavityStructure.CavityXDim), LengthUnit)
                            SketchPoint_in_MCoord(1) = utility.ChangeValueInInternalUnit(DimCenterSKPoint.Y, LengthUnit) + utility.ChangeValueInInternalUnit(MOrificePlug.evaluateCircleDia(cavityStructure.CavityYDim), LengthUnit)
                            SketchPoint_in_MCoord(2) = utility.ChangeValueInInternalUnit(DimCenterSKPoint.Z, LengthUnit)

                            ' Create sketch point
                            oFPPoint = swMathUtil.CreatePoint(SketchPoint_in_MCoord)
                            ' Convert point absolute coordinates
                            oFPTransform = oFPFeature.GetSpecificFeature2.ModelToSketchTransform
                            oFPTransform = oFPTransform.Inverse
                            oFPPoint = oFPPoint.MultiplyTransform(oFPTransform)
                            SketchPoint_in_MCoord(0) = oFPPoint.ArrayData(0)
                            SketchPoint_in_MCoord(1) = oFPPoint.ArrayData(1)
                            SketchPoint_in_MCoord(2) = oFPPoint.ArrayData(2)

                        Else
                            ' With an XY sketch, the offsets are added to model axes picked by the
                            ' side letter: B adds XDim to x and YDim to y, F subtracts XDim from
                            ' x, A and C put YDim on z (A subtracts, C adds), and D and E put XDim
                            ' on z (D adds, E subtracts) and YDim on y. Example for side A: pick
                            ' point (10, 0, 5), XDim 2, YDim 3 give (12, 0, 2). Any other letter
                            ' leaves the array at zeros.
                            If ActualFaceSide = "B" Then
                                SketchPoint_in_MCoord(0) = CommonFunctions.EvaluateToDoubleT(oSelectionPoint.ArrayData(0)) + utility.ChangeValueInInternalUnit(MOrificePlug.evaluateCircleDia(cavityStructure.CavityXDim), LengthUnit)
                                SketchPoint_in_MCoord(1) = CommonFunctions.EvaluateToDoubleT(oSelectionPoint.ArrayData(1)) + utility.ChangeValueInInternalUnit(MOrificePlug.evaluateCircleDia(cavityStructure.CavityYDim), LengthUnit)
                                SketchPoint_in_MCoord(2) = CommonFunctions.EvaluateToDoubleT(oSelectionPoint.ArrayData(2))
                            ElseIf ActualFaceSide = "F" Then
                                SketchPoint_in_MCoord(0) = CommonFunctions.EvaluateToDoubleT(oSelectionPoint.ArrayData(0)) - utility.ChangeValueInInternalUnit(MOrificePlug.evaluateCircleDia(cavityStructure.CavityXDim), LengthUnit)
                                SketchPoint_in_MCoord(1) = CommonFunctions.EvaluateToDoubleT(oSelectionPoint.ArrayData(1)) + utility.ChangeValueInInternalUnit(MOrificePlug.evaluateCircleDia(cavityStructure.CavityYDim), LengthUnit)
                                SketchPoint_in_MCoord(2) = CommonFunctions.EvaluateToDoubleT(oSelectionPoint.ArrayData(2))
                            ElseIf ActualFaceSide = "A" Then
                                SketchPoint_in_MCoord(0) = CommonFunctions.EvaluateToDoubleT(oSelectionPoint.ArrayData(0)) + utility.ChangeValueInInternalUnit(MOrificePlug.evaluateCircleDia(cavityStructure.CavityXDim), LengthUnit)
                                SketchPoint_in_MCoord(1) = CommonFunctions.EvaluateToDoubleT(oSelectionPoint.ArrayData(1))
                                SketchPoint_in_MCoord(2) = CommonFunctions.EvaluateToDoubleT(oSelectionPoint.ArrayData(2)) - utility.ChangeValueInInternalUnit(MOrificePlug.evaluateCircleDia(cavityStructure.CavityYDim), LengthUnit)
                            ElseIf ActualFaceSide = "C" Then
                                SketchPoint_in_MCoord(0) = CommonFunctions.EvaluateToDoubleT(oSelectionPoint.ArrayData(0)) + utility.ChangeValueInInternalUnit(MOrificePlug.evaluateCircleDia(cavityStructure.CavityXDim), LengthUnit)
                                SketchPoint_in_MCoord(1) = CommonFunctions.EvaluateToDoubleT(oSelectionPoint.ArrayData(1))
                                SketchPoint_in_MCoord(2) = CommonFunctions.EvaluateToDoubleT(oSelectionPoint.ArrayData(2)) + utility.ChangeValueInInternalUnit(MOrificePlug.evaluateCircleDia(cavityStructure.CavityYDim), LengthUnit)
                            ElseIf ActualFaceSide = "D" Then
                                SketchPoint_in_MCoord(0) = CommonFunctions.EvaluateToDoubleT(oSelectionPoint.ArrayData(0))
                                SketchPoint_in_MCoord(1) = CommonFunctions.EvaluateToDoubleT(oSelectionPoint.ArrayData(1)) + utility.ChangeValueInInternalUnit(MOrificePlug.evaluateCircleDia(cavityStructure.CavityYDim), LengthUnit)
                                SketchPoint_in_MCoord(2) = CommonFunctions.EvaluateToDoubleT(oSelectionPoint.ArrayData(2)) + utility.ChangeValueInInternalUnit(MOrificePlug.evaluateCircleDia(cavityStructure.CavityXDim), LengthUnit)
                            ElseIf ActualFaceSide = "E" Then
                                SketchPoint_in_MCoord(0) = CommonFunctions.EvaluateToDoubleT(oSelectionPoint.ArrayData(0))
                                SketchPoint_in_MCoord(1) = CommonFunctions.EvaluateToDoubleT(oSelectionPoint.ArrayData(1)) + utility.ChangeValueInInternalUnit(MOrificePlug.evaluateCircleDia(cavityStructure.CavityYDim), LengthUnit)
                                SketchPoint_in_MCoord(2) = CommonFunctions.EvaluateToDoubleT(oSelectionPoint.ArrayData(2)) - utility.ChangeValueInInternalUnit(MOrificePlug.evaluateCircleDia(cavityStructure.CavityXDim), LengthUnit)
                            End If

                        End If

                        ' Sun members each get their own offset plane at the member's groove
                        ' offset, tagged with OFFSETPLANEID for that member's port name.
                        If cavityStructure.IsSunCavity Then
                            partDoc.ClearSelection2(True)
                            Try
                                tmpEntity = oSelectionFace
                                bStatus = tmpEntity.Select4(False, swSelData)
                                tmpEntity = Nothing
                            Catch exx As Exception
                                varsunCavGrooveFace = GetFacesFromExistingBody(partDoc)
                                oSelectionFace = getBlockFaceByName(varsunCavGrooveFace, ActualFaceSide)
                                tmpEntity = oSelectionFace
                                bStatus = tmpEntity.Select4(False, swSelData)
                                tmpEntity = Nothing
                            End Try

                            'Create Offset reference plane on the selected sun cavity 2D Face with the cavity olving depth starting from the outer most surface.
                            oPlanefeature = partDoc.CreatePlaneAtOffset3(utility.ChangeValueInInternalUnit(0.0, LengthUnit), False, False)
                            swOffsetPlane = partDoc.Extension.GetLastFeatureAdded
                            oOffsetDimension = swOffsetPlane.Parameter("D1")
                            sunCavLSRef = oOffsetDimension.Name
                            oOffsetDimension.SetSystemValue3(sunCavGrooveOffset, 1, "")
                            oOffsetDimension = Nothing

                            sOutPutString = "OFFSETPLANEID" & "-" & strComponentFootprintID & "-" & cavityStructure.PortApplicationName
                            sInputString = cavityStructure.CavityID
                            If AddRefIDToFeature(swOffsetPlane, sOutPutString, sInputString) Then
                            Else
                                CreateCavityFromStructureDataHole = False
                                Exit Function
                            End If
                            swOffsetPlane.SetUIState(1, True)
                        End If

                        ' Bolt holes, with cavity type BH in any case, are not cut one by one:
                        ' each is put into the first group for which IsBHSame returns True, or
                        ' starts a new group. Example: three BH members where only the first two
                        ' match give two groups, the first holding two points and the second one.
                        If CommonFunctions.UCaseN(cavityStructure.CavityType).ToUpperInvariant() = "BH".ToUpperInvariant() Then
                            oBHstrColl.Add(cavityStructure.CavityID, SketchPoint_in_MCoord(0) & "-" & SketchPoint_in_MCoord(1) & "-" & SketchPoint_in_MCoord(2))
                            ' create an extra bolthole instance
                            oHelp = New BoltHole
                            PopulateABH(oHelp, cavityStructure)
                            ' A null CavityID in varBH(0) marks the still-empty first slot, so the
                            ' first bolt hole fills that slot instead of growing the arrays.
                            If varBH(0).CavityID Is Nothing Then
                                PopulateBHs(varBH, 0, cavityStructure)
                                varBHPoints(0) = New Collection
                                varBHPoints(0).Add(SketchPoint_in_MCoord)
                            Else
                                bAddSep = False
                                For kBH = LBound(varBH) To UBound(varBH)
                                    If (IsBHSame(oHelp, varBH(kBH))) Then
                                        varBHPoints(kBH).Add(SketchPoint_in_MCoord)
                                        varBH(kBH).CavityStructures.Add(cavityStructure, cavityStructure.CavityID)
                                        bAddSep = True
                                        Exit For
                                    End If
                                Next kBH
                                ' A new group grows both arrays by one slot together, which keeps
                                ' varBH(k) and varBHPoints(k) describing the same group.
                                If (bAddSep = False) Then
                                    ReDim Preserve varBHPoints(varBHPoints.Length)
                                    varBHPoints(varBHPoints.Length - 1) = New Collection
                                    varBHPoints(varBHPoints.Length - 1).Add(SketchPoint_in_MCoord)
                                    ReDim Preserve varBH(varBH.Length)
                                    varBH(varBH.Length - 1) = oHelp
                                End If
                            End If

                            ' The BH1 member is remembered for the envelope sketch, then the loop
                            ' moves on without cutting it here; the group feature is created after
                            ' this loop.
                            If CommonFunctions.UCaseN(cavityStructure.PortApplicationName) = "BH1" Then
                                orgbh1 = cavityStructure
                            End If
                            Continue For
                        End If

                        ' With an XY sketch, the position is rotated by ChangeTransform so members
                        ' follow the footprint rotation around the pick point.
                        oCavPoint = swMathUtil.CreatePoint(SketchPoint_in_MCoord)

                    Catch exPnt As Exception
                    End Try

                    idx = 0
                    ' Convert sketch point if necessary (XY-sketch)
                    If bXYsketch Then oCavPoint = oCavPoint.MultiplyTransform(ChangeTransform)
                    ChangeCavityToCircle = False

                    ' A member whose hole cannot be created is not lost: it is added to fpCavColl
                    ' and cut later by revolution.
                    If CreateCavityWithParamHole(cavityStructure, oCavPoint, otempSkSegm, SkSegBH, oWorkPlaneFeature, oFaceNormalInverse, False, Nothing, idx, ActualFaceSide) = False Then
                        fpCavColl.Add(cavityStructure)
                    Else

                        ' After a successful hole, the feature's first sub-feature is its
                        ' placement sketch, and the feature is named from the port name or cavity
                        ' type as for a single cavity.
                        oCavPoint = Nothing
                        otempFeat = partDoc.Extension.GetLastFeatureAdded
                        otempFeat = otempFeat.GetFirstSubFeature

                        'Change the cavity Name as per Port Application Name
                        sPortApplicationName = cavityStructure.PortApplicationName
                        If sPortApplicationName.Trim = String.Empty Then
                            sPortApplicationName = CommonFunctions.UCaseN(cavityStructure.CavityType)
                        End If
                        If NameCavity(strComponentFootprintID, sPortApplicationName, oAdvHolefeature, IsDataFromXML) = False Then
                            If Not SuppressCavityFailureMsg Then
                                MsgBox(resManager.GetString("ErrorWhileNamingTheCavityFeature"), MsgBoxStyle.Critical, resManager.GetString("InsertCavity"))
                            End If
                            CreateCavityFromStructureDataHole = False
                            Exit Function
                        End If

                        ' The new member hole is added to featureColl for coloring.
                        ReDim Preserve featureColl(ifeatureCount)
                        featureColl(ifeatureCount) = oAdvHolefeature
                        ifeatureCount = ifeatureCount + 1

                        ' A sun member is linked to its groove exactly as the primary sun cavity,
                        ' except that the groove sketch is hidden afterwards.
                        If cavityStructure.IsSunCavity Then
                            AdvSolidHoleSkFeature = oAdvHolefeature.GetFirstSubFeature
                            AdvHoleSketch = AdvSolidHoleSkFeature.GetSpecificFeature2
                            Transform = AdvHoleSketch.ModelToSketchTransform
                            sarBodyArr = AdvHoleSketch.GetSketchPoints

                            GrooveSkPts = sarBodyArr(0)

                            Try
                                'Selecting 2D Face for Creating Groove in Sun cavity
                                tmpEntity = oSelectionFace
                                bStatus = tmpEntity.Select4(False, swSelData)
                                tmpEntity = Nothing
                                partDoc.InsertSketch2(True)
                            Catch exx As Exception
                                varsunCavGrooveFace = GetFacesFromExistingBody(partDoc)
                                oSelectionFace = getBlockFaceByName(varsunCavGrooveFace, ActualFaceSide)
                                tmpEntity = oSelectionFace
                                bStatus = tmpEntity.Select4(False, swSelData)
                                tmpEntity = Nothing
                                partDoc.InsertSketch2(True)
                            End Try
                            swSketch = partDoc.GetActiveSketch2
                            Transform = swSketch.ModelToSketchTransform
                            oSunSkPnt = partDoc.CreatePoint2(GrooveSkPts.X, GrooveSkPts.Y, GrooveSkPts.Y)

                            partDoc.InsertSketch2(True)

                            swSketchRelMan = swSketch.RelationManager
                            oGrooveSkPnt = sarBodyArr(UBound(sarBodyArr))

                            partDoc.EditSketch()
                            AddRelationOfType(oGrooveSkPnt, oSunSkPnt, swConstraintType_e.swConstraintType_COINCIDENT)
                            bStatus = partDoc.Extension.SelectByID2(swSketch.Name, "SKETCH", 0.0#, 0.0#, 0.0#, False, 0, Nothing, 0)

                            partDoc.BlankSketch()
                            partDoc.ClearSelection2(False)
                            AdvHoleSketch = Nothing
                            AdvSolidHoleSkFeature = Nothing
                            sarBodyArr = Nothing
                            oGrooveSkPnt = Nothing
                            swSketchRelMan = Nothing

                            partDoc.InsertSketch2(True)

                        End If
                        'Setting Attributes on cavity
                        oAttDef1 = swApp.DefineAttribute("MDToolsS / WCCavityAttributes5_1")

                        'Try to set the Name of the cavityFeature
                        m = 1
                        ' The unique-name search and attribute creation repeat the single-cavity
                        ' rules for this member, again handing the chosen name back through
                        ' Attname.
                        namediffStr = Attname
                        While partDoc.FeatureManager.IsNameUsed(swNameType_e.swFeatureName, namediffStr)
                            namediffStr = Attname & "-" & m
                            m += 1
                        End While
                        Attname = namediffStr

                        Instance = oAttDef1.CreateInstance5(partDoc, oAdvHolefeature, Attname, 1, 1)
                        If (Instance Is Nothing) Then

                            'Create Attribute From CavityStructure (Without Dimensions)
                            CreateAttributeFromCavityStructAdvHole(cavityStructure, oAttDef1)
                            Instance = oAttDef1.CreateInstance5(partDoc, oAdvHolefeature, Attname, 1, 1)
                            'Adding CavityStructure data to the Cavity
                            If Not AddAttributeFromCavityStructAdvHole(cavityStructure, oFaceNormalInverse, Instance, sunCavLSRef) Then
                                If Not SuppressCavityFailureMsg Then
                                    MsgBox(resManager.GetString("DataCouldNotBeSetToTheCavity"), MsgBoxStyle.Critical, resManager.GetString("InsertCavity"))
                                End If
                            End If
                        Else
                            oAttparam = Instance.GetParameter("FeatureCavityStructure")
                            If oAttparam Is Nothing Then
                                bStatus = Instance.Delete(True)

                                'Create Attribute From CavityStructure (Without Dimensions)
                                CreateAttributeFromCavityStructAdvHole(cavityStructure, oAttDef1)
                                Instance = oAttDef1.CreateInstance5(partDoc, oAdvHolefeature, Attname, 1, 1)

                                'Adding CavityStructure data to the Cavity
                                If Not AddAttributeFromCavityStructAdvHole(cavityStructure, oFaceNormalInverse, Instance, sunCavLSRef) Then
                                    If Not SuppressCavityFailureMsg Then
                                        MsgBox(resManager.GetString("DataCouldNotBeSetToTheCavity"), MsgBoxStyle.Critical, resManager.GetString("InsertCavity"))
                                    End If
                                End If
                            End If

                        End If
                        Instance = Nothing
                        oAttDef1 = Nothing
                        If ChangeCavityToCircle Then
                            layoutVariables.MoveCavityToPoint(swApp, oAdvHolefeature, oCavPoint)

                            If oAdvHolefeature.GetFaceCount = 0 Then
                                layoutVariables.MoveCavityToPoint(swApp, oAdvHolefeature, HCCoordinate)
                                HCCoordinate = Nothing
                            End If
                        End If

                        ' Members recorded in colBHStruct have their new feature kept in
                        ' colFPFeatures so they can be suppressed at the end.
                        If colBHStruct.Contains(cavityStructure.CavityID) Then
                            colFPFeatures.Add(oAdvHolefeature, cavityStructure.CavityID)
                        End If

                        ' The footprint point created earlier for this CavityID is the point the
                        ' member's own placement point is tied to.
                        FpPontExStex = collcavData(cavityStructure.CavityID)

                        ' A sun member is tied through the sketch returned by
                        ' GetSunCavitySelectionSketch; other members use the placement sketch of
                        ' the new hole.
                        If cavityStructure.IsSunCavity Then
                            oTempSketch = GetSunCavitySelectionSketch(oAdvHolefeature)
                        Else
                            oTempSketch = otempFeat.GetSpecificFeature2
                        End If

                        ' The first point of that sketch is made coincident with the member's
                        ' footprint point, so the member follows the footprint sketch; the feature
                        ' is then renamed to the footprint-based name strOldFPID.
                        If Not oTempSketch Is Nothing Then
                            vSketchArr = oTempSketch.GetSketchPoints2
                            oSketchPntTemp = vSketchArr(0)
                            swSketchRelMan = oTempSketch.RelationManager
                            bStatus = oSketchPntTemp.Select4(False, swSelData)
                            partDoc.EditSketch()
                            bStatus = FpPontExStex.Select4(True, swSelData)
                            swsketchrel = AddRelationOfType(oSketchPntTemp, FpPontExStex, swConstraintType_e.swConstraintType_COINCIDENT)
                            partDoc.InsertSketch2(False)
                            partDoc.ClearSelection2(False)
                            vSketchArr = Nothing
                            oTempSketch = Nothing
                            oAdvHolefeature.Name = strOldFPID
                        End If
                    End If
                End If
            Next

            'Create one hole feature per group of equal bolt holes
            For BHIndex = LBound(varBH) To UBound(varBH)
                bhPnts = varBH(BHIndex)

                If bhPnts.CavityID IsNot Nothing Then
                    iBHPnt = 0
                    ' Free6 of the group's first structure collects the members it covers,
                    ' starting from empty. Example: members with IDs C1 and C2 and port names BH1
                    ' and BH2 end with Free6 "C1:BH1;C2:BH2".
                    bhPnts.CavityStructures.Item(iBHPnt + 1).Free6 = ""
                    dictBHPoints = New Dictionary(Of String, Object)
                    bBHFailed = False
                    For Each dBHCord In varBHPoints(BHIndex)
                        iBHPnt = iBHPnt + 1
                        ' oBHFeature is Nothing until the group's first point has been cut, so
                        ' only the first point goes through CreateCavityWithParamHole, using the
                        ' structure keyed by the group's CavityID.
                        If oBHFeature Is Nothing Then
                            oBHMathPnt = swMathUtil.CreatePoint(dBHCord)
                            If bXYsketch Then oBHMathPnt = oBHMathPnt.MultiplyTransform(ChangeTransform)
                            ' If the group's feature cannot be created, every structure of this
                            ' group and of all later groups is moved to fpCavColl to be cut one by
                            ' one by revolution, and both loops are left.
                            If Not CreateCavityWithParamHole(bhPnts.CavityStructures.Item(bhPnts.CavityID), oBHMathPnt, otempSkSegm, SkSegBH, oWorkPlaneFeature, oFaceNormalInverse, False, Nothing, 0, Nothing) Then
                                bBHFailed = True
                                'Insert all bolt holes as single cavities
                                For iBHGrp = BHIndex To UBound(varBH)
                                    oBHGroup = varBH(iBHGrp)
                                    oBHGroupPnts = varBHPoints(iBHGrp)
                                    If oBHGroup.CavityID IsNot Nothing Then
                                        For Each oBHStruct In oBHGroup.CavityStructures
                                            fpCavColl.Add(oBHStruct)
                                        Next
                                    End If
                                Next
                            End If
                            If bBHFailed Then
                                Exit For
                            End If
                            ' After the group feature is made, its sketch is opened for editing
                            ' and stays open, so the later points of the group are created
                            ' directly in it; the sketch is translated by the pick point mapped
                            ' into sketch coordinates.
                            oBHFeature = oAdvHolefeature
                            System.Windows.Forms.Application.DoEvents()
                            oBHSubFeat = oBHFeature.GetFirstSubFeature
                            bStatus = oBHSubFeat.Select2(False, 0)
                            partDoc.EditSketch()
                            swSketch = oBHSubFeat.GetSpecificFeature2
                            Transform = swSketch.ModelToSketchTransform
                            oSketchPoint = oSelectionPoint.MultiplyTransform(Transform)
                            bStatus = oBHSubFeat.Select2(False, 0)
                            partDoc.SketchModifyTranslate(0, 0, oSketchPoint.ArrayData(0), oSketchPoint.ArrayData(1))
                            vSketchArr = swSketch.GetSketchPoints2
                            oBHSkPnt = vSketchArr(0)
                            ' Each group member's sketch point is recorded as a persistent
                            ' reference under a key joining CavityID, port name,
                            ' CavityIDMachining, CavityXDim, CavityYDim and
                            ' IsDimensionedFromThisCav with colons, e.g. "C1:BH1:M1:5:0:True"; a
                            ' repeated key would make Dictionary.Add throw.
                            oPersistObj = oBHSkPnt
                            oPersistRef = partDoc.Extension.GetPersistReference3(oPersistObj)
                            dictBHPoints.Add(bhPnts.CavityStructures.Item(iBHPnt).CavityID & ":" &
                                             bhPnts.CavityStructures.Item(iBHPnt).PortApplicationName & ":" &
                                             bhPnts.CavityStructures.Item(iBHPnt).CavityIDMachining & ":" &
                                             bhPnts.CavityStructures.Item(iBHPnt).CavityXDim & ":" &
                                             bhPnts.CavityStructures.Item(iBHPnt).CavityYDim & ":" &
                                             bhPnts.CavityStructures.Item(iBHPnt).IsDimensionedFromThisCav.ToString(), oPersistRef)
                            If bhPnts.CavityStructures.Item(iBHPnt).Free6 = "" Or bhPnts.CavityStructures.Item(iBHPnt).Free6 Is Nothing Then
                                bhPnts.CavityStructures.Item(iBHPnt).Free6 = bhPnts.CavityStructures.Item(iBHPnt).CavityID & ":" & bhPnts.CavityStructures.Item(iBHPnt).PortApplicationName
                            End If
                            oBHMathPnt = Nothing
                        Else
                            ' Later members are mapped from model coordinates into the open group
                            ' sketch with the same ChangeTransform rotation and added as sketch
                            ' points.
                            oBHPntModel = swMathUtil.CreatePoint(dBHCord)
                            If bXYsketch Then oBHPntModel = oBHPntModel.MultiplyTransform(ChangeTransform)
                            Transform = swSketch.ModelToSketchTransform
                            oBHPntSketch = oBHPntModel.MultiplyTransform(Transform)
                            oBHPointSk = partDoc.SketchManager.CreatePoint(oBHPntSketch.ArrayData(0), oBHPntSketch.ArrayData(1), oBHPntSketch.ArrayData(2))
                            oPersistObj = oBHPointSk
                            oPersistRef = partDoc.Extension.GetPersistReference3(oPersistObj)
                            dictBHPoints.Add(bhPnts.CavityStructures.Item(iBHPnt).CavityID & ":" &
                                             bhPnts.CavityStructures.Item(iBHPnt).PortApplicationName & ":" &
                                             bhPnts.CavityStructures.Item(iBHPnt).CavityIDMachining & ":" &
                                             bhPnts.CavityStructures.Item(iBHPnt).CavityXDim & ":" &
                                             bhPnts.CavityStructures.Item(iBHPnt).CavityYDim & ":" &
                                             bhPnts.CavityStructures.Item(iBHPnt).IsDimensionedFromThisCav.ToString(), oPersistRef)
                            If bhPnts.CavityStructures.Item(1).Free6 <> "" Or bhPnts.CavityStructures.Item(1).Free6 IsNot Nothing Then
                                bhPnts.CavityStructures.Item(1).Free6 = bhPnts.CavityStructures.Item(1).Free6 & ";" & bhPnts.CavityStructures.Item(iBHPnt).CavityID & ":" & bhPnts.CavityStructures.Item(iBHPnt).PortApplicationName
                            End If
                        End If
                    Next
                    ' A failed group stops the group loop, because the remaining groups were
                    ' already handed over to fpCavColl.
                    If bBHFailed Then
                        Exit For
                    End If

                    ' Groups are named by one-based position, so the group at index 0 is
                    ' "BHGroup1"; a naming failure aborts the insertion.
                    If Not NameCavity(strComponentFootprintID, "BHGroup" & (BHIndex + 1), oAdvHolefeature, IsDataFromXML) Then
                        If Not SuppressCavityFailureMsg Then
                            MsgBox(resManager.GetString("ErrorWhileNamingTheCavityFeature"), MsgBoxStyle.Critical, resManager.GetString("InsertCavity"))
                        End If
                        CreateCavityFromStructureDataHole = False
                        Exit Function
                    End If

                    ReDim Preserve featureColl(ifeatureCount)
                    featureColl(ifeatureCount) = oAdvHolefeature
                    ifeatureCount = ifeatureCount + 1

                    'Setting Attributes on the bolt hole group
                    oAttDef1 = swApp.DefineAttribute("MDToolsS / WCCavityAttributes5_1")
                    ' The unique-name search continues numbering from the current value of m
                    ' instead of restarting at 1.
                    namediffStr = Attname
                    While partDoc.FeatureManager.IsNameUsed(swNameType_e.swFeatureName, namediffStr)
                        namediffStr = Attname & "-" & m
                        m += 1
                    End While
                    Attname = namediffStr

                    ' The group attribute is built from the group's first structure only, with the
                    ' same create-or-rebuild rules as the single hole attributes.
                    Instance = oAttDef1.CreateInstance5(partDoc, oAdvHolefeature, Attname, 1, 1)
                    If (Instance Is Nothing) Then
                        CreateAttributeFromCavityStructAdvHole(bhPnts.CavityStructures.Item(1), oAttDef1)
                        Instance = oAttDef1.CreateInstance5(partDoc, oAdvHolefeature, Attname, 1, 1)
                        If Not AddAttributeFromCavityStructAdvHole(bhPnts.CavityStructures.Item(1), oFaceNormalInverse, Instance, sunCavLSRef) Then
                            If Not SuppressCavityFailureMsg Then
                                MsgBox(resManager.GetString("DataCouldNotBeSetToTheCavity"), MsgBoxStyle.Critical, resManager.GetString("InsertCavity"))
                            End If
                        End If
                    Else
                        oAttparam = Instance.GetParameter("FeatureCavityStructure")
                        If oAttparam Is Nothing Then
                            bStatus = Instance.Delete(True)
                            CreateAttributeFromCavityStructAdvHole(bhPnts.CavityStructures.Item(1), oAttDef1)
                            Instance = oAttDef1.CreateInstance5(partDoc, oAdvHolefeature, Attname, 1, 1)
                            If Not AddAttributeFromCavityStructAdvHole(bhPnts.CavityStructures.Item(1), oFaceNormalInverse, Instance, sunCavLSRef) Then
                                If Not SuppressCavityFailureMsg Then
                                    MsgBox(resManager.GetString("DataCouldNotBeSetToTheCavity"), MsgBoxStyle.Critical, resManager.GetString("InsertCavity"))
                                End If
                            End If
                        End If
                    End If
                    Instance = Nothing
                    oAttDef1 = Nothing

                    ' The group sketch is closed and reopened, and its i-th point is made
                    ' coincident with the footprint point of the group's (i + 1)-th structure, so
                    ' the order of the sketch points must match the order in which the group's
                    ' structures were added.
                    swSketch.SetAutomaticSolve(True)
                    partDoc.InsertSketch2(True)
                    swSketchRelMan = swSketch.RelationManager
                    vSketchArr = swSketch.GetSketchPoints2
                    bStatus = partDoc.Extension.SelectByID2(swSketch.Name, "SKETCH", 0.0#, 0.0#, 0.0#, False, 0, Nothing, 0)
                    partDoc.EditSketch()
                    For i = 0 To UBound(vSketchArr)
                        oBHSkPnt = vSketchArr(i)
                        FpPontExStex = collcavData(bhPnts.CavityStructures.Item(i + 1).CavityID)
                        swsketchrel = AddRelationOfType(oBHSkPnt, FpPontExStex, swConstraintType_e.swConstraintType_COINCIDENT)
                    Next
                    partDoc.InsertSketch2(True)
                    partDoc.ClearSelection2(False)
                    ' Clearing oBHFeature makes the next group start its own feature;
                    ' AddAttributesForFPBHs then receives the dictionary of persistent point
                    ' references together with the first structure's footprint ID and version.
                    oBHFeature = Nothing
                    AddAttributesForFPBHs(oAdvHolefeature, swSketch, dictBHPoints, bhPnts.CavityStructures.Item(1).FootPrintID, bhPnts.CavityStructures.Item(1).CavityVersion, ActualFaceSide)
                    ' Outside Convert, a group whose key is in colBHStruct is kept for suppression
                    ' at the end.
                    If Not IsCallFromConvert Then
                        If colBHStruct.Contains(bhPnts.CavityID) Then
                            colFPFeatures.Add(oAdvHolefeature, bhPnts.CavityID)
                        End If
                    End If
                End If
            Next

            'Cavities with an angle are created by revolution
            If fpCavColl.Count <> 0 AndAlso fpCavColl IsNot Nothing Then
                For i = 1 To fpCavColl.Count

                    cavityStructure = fpCavColl(i)

                    cavityStructure.FPEnvelopeAngle = CStr(MOrificePlug.evaluateCircleDia(oCavityStructStoreCon.FPEnvelopeAngle))

                    ' For XML data the member's position in oCavityStructColl is found by
                    ' CavityID, and the stored name at that position minus one is reused when not
                    ' empty.
                    If IsDataFromXML Then
                        For iPnt = 1 To oCavityStructColl.Count
                            If oCavityStructColl.Item(iPnt).CavityID = cavityStructure.CavityID Then Exit For
                        Next
                        If strFPcavitiesNames(iPnt - 1) <> "" Then
                            strOldFPID = strFPcavitiesNames(iPnt - 1)
                            sFPIDNmVsn = "Att" & strOldFPID
                        Else
                            strOldFPID = strComponentFootprintID & "-" & cavityStructure.PortApplicationName
                            sFPIDNmVsn = "Att" & strOldFPID
                        End If

                    Else
                        strOldFPID = strComponentFootprintID & "-" & cavityStructure.PortApplicationName
                        sFPIDNmVsn = "Att" & strOldFPID
                    End If
                    ' updateOnly Code Necessary for update operation on Convert and Component Active and inactive and also for Footprint insert on last inserted component
                    Try
                        If Not oCavityStructStoreCon Is Nothing Then
                            If Not oCavityStructStoreCon.FootPrintOEMName Is Nothing Then
                                cavityStructure.FootPrintOEMName = oCavityStructStoreCon.FootPrintOEMName
                            End If
                        End If
                    Catch exOEM As Exception

                    End Try

                    ' Sun members get their groove offset; for every other member it is zero, so
                    ' the offset plane coincides with the selected face.
                    If cavityStructure.IsSunCavity Then
                        'Defining the depth dimension for the groove cavities.
                        ExtrudeVal1 = 0
                        ExtrudeVal = 0
                        'If the LSDepth is 0.0 then consider as 0.0 instead of 1.0
                        If MOrificePlug.evaluateCircleDia(cavityStructure.LSDepth) > 0 Then
                            ExtrudeVal1 = utility.ChangeValueInInternalUnit(MOrificePlug.evaluateCircleDia(cavityStructure.LSDepth), LengthUnit)
                        Else
                            ExtrudeVal1 = 0
                        End If

                        'The depth of the center hole: the Circle0Depth of the last circle+depth of the last circle
                        nLs = cavityStructure.LSCircleNumber
                        ExtrudeVal = utility.ChangeValueInInternalUnit(MOrificePlug.evaluateCircleDia(cavityStructure.Circle0Depth) + MOrificePlug.evaluateCircleDia(cavityStructure.GetCircleDepth(CShort(nLs))), LengthUnit)

                        If cavityStructure.Free3 <> "" Then
                            sunCavGrooveOffset = ExtrudeVal - utility.ChangeValueInInternalUnit(CDbl(cavityStructure.Free3), LengthUnit)
                        Else
                            sunCavGrooveOffset = ExtrudeVal - ExtrudeVal1
                        End If
                    Else
                        sunCavGrooveOffset = 0.0#
                    End If
                    dirString = AxisToProject(swSketch)

                    Try
                        ' select the footprint sketch.
                        bStatus = oFPFeature.Select2(False, 0)
                        partDoc.EditSketch()

                        ' The footprint point for this member is looked up by CavityID in
                        ' collcavData.
                        nPntCount = collcavData.Count
                        For iPnt = 1 To nPntCount
                            If collcavData.Contains(cavityStructure.CavityID) Then
                                FpPontExStex = collcavData(cavityStructure.CavityID)
                                Exit For
                            End If
                        Next

                        oSketchPntTemp = FpPontExStex

                        ' The member's footprint point becomes the new oSelectionPoint, mapped
                        ' with the inverse of the footprint sketch's model-to-sketch transform;
                        ' since oSelectionPoint is ByRef, the caller's point changes too.
                        ConvertSketchPointtoMathPoint(FpPontExStex, oSelectionPoint)

                        Transform = oFPFeature.GetSpecificFeature2.ModelToSketchTransform
                        oSelectionPoint = oSelectionPoint.MultiplyTransform(Transform.Inverse)
                        partDoc.InsertSketch2(True)
                        tmpEntity = oSelectionFace
                        ' The selection data object is created on first use from the selection
                        ' manager.
                        If swSelData Is Nothing Then
                            If swSelMgr Is Nothing Then swSelMgr = partDoc.SelectionManager
                            swSelData = swSelMgr.CreateSelectData
                        End If
                        Try
                            bStatus = tmpEntity.Select4(False, swSelData)
                        Catch exx As Exception
                            varsunCavGrooveFace = GetFacesFromExistingBody(partDoc)
                            oSelectionFace = getBlockFaceByName(varsunCavGrooveFace, ActualFaceSide)
                            tmpEntity = oSelectionFace
                            bStatus = tmpEntity.Select4(False, swSelData)
                            tmpEntity = Nothing
                        End Try
                        tmpEntity = Nothing

                        'Create Offset reference plane on the selected sun cavity 2D Face with the cavity olving depth starting from the outer most surface.
                        oPlanefeature = partDoc.CreatePlaneAtOffset3(utility.ChangeValueInInternalUnit(0.0, LengthUnit), False, False)
                        swOffsetPlane = partDoc.Extension.GetLastFeatureAdded
                        oOffsetDimension = swOffsetPlane.Parameter("D1")
                        sunCavLSRef = oOffsetDimension.Name
                        oOffsetDimension.SetSystemValue3(sunCavGrooveOffset, 1, "")
                        oOffsetDimension = Nothing

                        sOutPutString = "OFFSETPLANEID" & "-" & strComponentFootprintID & "-" & cavityStructure.PortApplicationName
                        sInputString = cavityStructure.CavityID
                        If AddRefIDToFeature(swOffsetPlane, sOutPutString, sInputString) Then
                        Else
                            CreateCavityFromStructureDataHole = False
                            Exit Function
                        End If
                        swOffsetPlane.SetUIState(1, True)
                        partDoc.ClearSelection2(True)
                        ' On the offset plane a placement sketch is opened with one point at its
                        ' origin, then translated so that point sits at the member's position in
                        ' this sketch's coordinates.
                        If swOffsetPlane.Select2(False, 0) Then
                            partDoc.InsertSketch2(True)

                            swSketch = partDoc.GetActiveSketch2()
                            swSketchRelMan = swSketch.RelationManager
                            Transform = swSketch.ModelToSketchTransform
                            InvTransform = Transform.Inverse

                            oSketchPoint = oSelectionPoint.MultiplyTransform(Transform)

                            swSketchPnt = partDoc.CreatePoint2(0, 0, 0)

                            partDoc.InsertSketch2(True)
                            otempFeat = partDoc.Extension.GetLastFeatureAdded

                            otempFeat.Select2(False, 0)
                            partDoc.SketchModifyTranslate(0, 0, oSketchPoint.ArrayData(0), oSketchPoint.ArrayData(1))

                            swSketch = otempFeat.GetSpecificFeature2
                            dirString = AxisToProject(swSketch)
                            Transform = swSketch.ModelToSketchTransform

                            'Turn the sketch so that it points into the block
                            If dirString = "X" Then
                                ' The sketch is half-turned when a probe point on the projection
                                ' axis lands on the wrong side. For X, the point (100, 0, 0) must
                                ' map to a negative sketch x on side F and a positive one
                                ' elsewhere; for Z, (0, 0, 1) is checked the same way with side E;
                                ' a Y axis leaves the sketch as it is.
                                swCurveArr(0) = 100
                                swCurveArr(1) = 0
                                swCurveArr(2) = 0
                                oAxisPoint = swMathUtil.CreatePoint(swCurveArr)
                                oAxisPoint = oAxisPoint.MultiplyTransform(Transform)
                                If CommonFunctions.DecideFaceSide(oSelectionFace) = "F" Then
                                    If oAxisPoint.ArrayData(0) > 0 Then
                                        otempFeat.Select2(False, 0)
                                        partDoc.SketchModifyRotate(0, 0, dPI)
                                    End If
                                ElseIf oAxisPoint.ArrayData(0) < 0 Then
                                    otempFeat.Select2(False, 0)
                                    partDoc.SketchModifyRotate(0, 0, dPI)
                                End If
                            ElseIf dirString = "Y" Then
                            ElseIf dirString = "Z" Then
                                swCurveArr(0) = 0
                                swCurveArr(1) = 0
                                swCurveArr(2) = 1
                                oAxisPoint = swMathUtil.CreatePoint(swCurveArr)
                                oAxisPoint = oAxisPoint.MultiplyTransform(Transform)
                                If CommonFunctions.DecideFaceSide(oSelectionFace) = "E" Then
                                    If oAxisPoint.ArrayData(0) > 0 Then
                                        otempFeat.Select2(False, 0)
                                        partDoc.SketchModifyRotate(0, 0, dPI)
                                    End If
                                ElseIf oAxisPoint.ArrayData(0) < 0 Then
                                    otempFeat.Select2(False, 0)
                                    partDoc.SketchModifyRotate(0, 0, dPI)
                                End If
                            End If
                            oAxisPoint = Nothing
                            ' The reopened sketch's last point is made coincident with the
                            ' footprint point, tying the placement to the footprint.
                            partDoc.EditSketch()
                            swSketch = partDoc.GetActiveSketch2
                            sarBodyArr = swSketch.GetSketchPoints
                            swSketchPnt = sarBodyArr(UBound(sarBodyArr))
                            Transform = swSketch.ModelToSketchTransform
                            InvTransform = Transform.Inverse
                            swsketchrel = AddRelationOfType(swSketchPnt, oSketchPntTemp, swConstraintType_e.swConstraintType_COINCIDENT)
                            ' The placement point is taken back to model coordinates; NormalPoint
                            ' lies one unit along the face normal from it and later decides
                            ' whether the profile sketch must be flipped.
                            swCurveArr(0) = swSketchPnt.X
                            swCurveArr(1) = swSketchPnt.Y
                            swCurveArr(2) = swSketchPnt.Z
                            oPlacementPoint = swMathUtil.CreatePoint(swCurveArr)
                            oPlacementPoint = oPlacementPoint.MultiplyTransform(InvTransform)
                            PtsOnPlane = oPlacementPoint
                            ExtrudeOffsetvalue = 1
                            NormalPoint = GetPointPerToFace(PtsOnPlane, oFaceNormal, ExtrudeOffsetvalue)
                            ' The helper lines are sized from the first circle diameter: with
                            ' Circle0Dia 9 the length is 4, so each line is drawn with a length of
                            ' 2; the first line leaves the placement point at 10 degrees, ending
                            ' about (1.970, 0.347) away.
                            SketchSegLength = utility.ChangeValueInInternalUnit(MOrificePlug.evaluateCircleDia(cavityStructure.Circle0Dia), LengthUnit) * 4 / 9
                            AngleSketchLineSeg = 10 * dPI / 180

                            oSketchSegment = partDoc.CreateLine2(swSketchPnt.X,
                                                                swSketchPnt.Y,
                                                                0,
                                                                swSketchPnt.X + SketchSegLength * Cos(AngleSketchLineSeg) / 2,
                                                                swSketchPnt.Y + SketchSegLength * Sin(AngleSketchLineSeg) / 2,
                                                                0)
                            sketchPnt1 = oSketchSegment.GetStartPoint2
                            sketchPnt2 = oSketchSegment.GetEndPoint2

                            ' Each length dimension is tried twice, and if both tries give Nothing
                            ' the insertion returns False.
                            swDisplayDimension = CreateDimensionNew(sketchPnt1, sketchPnt2, (sketchPnt1.X + sketchPnt2.X) / 2, (sketchPnt1.Y + sketchPnt2.Y) / 2, 0, InvTransform, False)

                            If swDisplayDimension Is Nothing Then
                                swDisplayDimension = CreateDimensionNew(sketchPnt1, sketchPnt2, (sketchPnt1.X + sketchPnt2.X) / 2, (sketchPnt1.Y + sketchPnt2.Y) / 2, 0, InvTransform, False)
                            End If

                            If swDisplayDimension Is Nothing Then
                                CreateCavityFromStructureDataHole = False
                                Exit Function
                            End If
                            swsketchrel = AddRelationOfType(sketchPnt1, swSketchPnt, swConstraintType_e.swConstraintType_COINCIDENT)
                            ' SkSegBH leaves the same start point at 100 degrees, square to the
                            ' first line, and later defines the hinge of the angled work plane.
                            SkSegBH = partDoc.CreateLine2(sketchPnt1.X,
                                                                sketchPnt1.Y,
                                                                0,
                                                                swSketchPnt.X + SketchSegLength * Cos(dPI / 2 + AngleSketchLineSeg) / 2,
                                                                swSketchPnt.Y + SketchSegLength * Sin(dPI / 2 + AngleSketchLineSeg) / 2,
                                                                0)
                            ' SkSegBH1 runs from the start point to a point half a length to the
                            ' right of the first line's end and becomes the construction reference
                            ' along the projection axis.
                            SkSegBH1 = partDoc.CreateLine2(sketchPnt1.X,
                                                               sketchPnt1.Y,
                                                               0,
                                                               sketchPnt2.X + SketchSegLength / 2,
                                                               sketchPnt2.Y,
                                                               0)
                            ' FPConLn leaves the start point at 70 degrees; its angle to SkSegBH1
                            ' becomes a driving dimension whose name goes into the attribute.
                            FPConLn = partDoc.CreateLine2(sketchPnt1.X,
                                                                sketchPnt1.Y,
                                                                0,
                                                                sketchPnt1.X + SketchSegLength * Cos(AngleSketchLineSeg + dPI / 3) / 2,
                                                                sketchPnt1.Y + SketchSegLength * Sin(AngleSketchLineSeg + dPI / 3) / 2,
                                                                0)
                            sketchPnt1 = SkSegBH.GetStartPoint2
                            sketchPnt2 = SkSegBH.GetEndPoint2
                            swDisplayDimension = CreateDimensionNew(sketchPnt1, sketchPnt2, (sketchPnt1.X + sketchPnt2.X) / 2, (sketchPnt1.Y + sketchPnt2.Y) / 2, 0, InvTransform, False)
                            If swDisplayDimension Is Nothing Then
                                swDisplayDimension = CreateDimensionNew(sketchPnt1, sketchPnt2, (sketchPnt1.X + sketchPnt2.X) / 2, (sketchPnt1.Y + sketchPnt2.Y) / 2, 0, InvTransform, False)
                            End If
                            If swDisplayDimension Is Nothing Then
                                CreateCavityFromStructureDataHole = False
                                Exit Function
                            End If
                            sketchPnt1 = SkSegBH1.GetStartPoint2
                            sketchPnt2 = SkSegBH1.GetEndPoint2
                            swDisplayDimension = CreateDimensionNew(sketchPnt1, sketchPnt2, (sketchPnt1.X + sketchPnt2.X) / 2, (sketchPnt1.Y + sketchPnt2.Y) / 2, 0, InvTransform, False)
                            If swDisplayDimension Is Nothing Then
                                swDisplayDimension = CreateDimensionNew(sketchPnt1, sketchPnt2, (sketchPnt1.X + sketchPnt2.X) / 2, (sketchPnt1.Y + sketchPnt2.Y) / 2, 0, InvTransform, False)
                            End If
                            If swDisplayDimension Is Nothing Then
                                CreateCavityFromStructureDataHole = False
                                Exit Function
                            End If
                            sketchPnt1 = FPConLn.GetStartPoint2
                            sketchPnt2 = FPConLn.GetEndPoint2
                            swDisplayDimension = CreateDimensionNew(sketchPnt1, sketchPnt2, (sketchPnt1.X + sketchPnt2.X) / 2, (sketchPnt1.Y + sketchPnt2.Y) / 2, 0, InvTransform, False)
                            If swDisplayDimension Is Nothing Then
                                swDisplayDimension = CreateDimensionNew(sketchPnt1, sketchPnt2, (sketchPnt1.X + sketchPnt2.X) / 2, (sketchPnt1.Y + sketchPnt2.Y) / 2, 0, InvTransform, False)
                            End If
                            If swDisplayDimension Is Nothing Then
                                CreateCavityFromStructureDataHole = False
                                Exit Function
                            End If

                            ' SkSegBH1 is made construction geometry and parallel to the model
                            ' axis named by dirString; any other value shows a model data message
                            ' and aborts.
                            SkSegBH1.ConstructionGeometry = True

                            If dirString = "X" Then
                                AddRelationOfType(XAxis, SkSegBH1, swConstraintType_e.swConstraintType_PARALLEL)
                            ElseIf dirString = "Y" Then
                                AddRelationOfType(YAxis, SkSegBH1, swConstraintType_e.swConstraintType_PARALLEL)
                            ElseIf dirString = "Z" Then
                                AddRelationOfType(ZAxis, SkSegBH1, swConstraintType_e.swConstraintType_PARALLEL)
                            Else
                                MsgBox(resManager.GetString("ProblemWithModelData"), MsgBoxStyle.Critical, "MDTools")
                                CreateCavityFromStructureDataHole = False
                                Exit Function
                            End If

                            ' Making the first line square to SkSegBH and dimensioning its angle
                            ' to SkSegBH1 gives the alpha angle, created with up to three tries;
                            ' it is set to zero and its name is kept for the attribute.
                            AddRelationOfType(oSketchSegment, SkSegBH, swConstraintType_e.swConstraintType_PERPENDICULAR)
                            sketchPnt1 = oSketchSegment.GetEndPoint2()
                            sketchPnt2 = SkSegBH1.GetEndPoint2()
                            swDisplayDimension = CreateDimensionNew(oSketchSegment, SkSegBH1, (sketchPnt1.X + sketchPnt2.X) / 2, (sketchPnt1.Y + sketchPnt2.Y) / 2, 0, InvTransform, False)
                            If swDisplayDimension Is Nothing Then
                                swDisplayDimension = CreateDimensionNew(oSketchSegment, SkSegBH1, (sketchPnt1.X + sketchPnt2.X) / 2, (sketchPnt1.Y + sketchPnt2.Y) / 2, 0, InvTransform, False)
                            End If
                            If swDisplayDimension Is Nothing Then
                                swDisplayDimension = CreateDimensionNew(oSketchSegment, SkSegBH1, (sketchPnt1.X + sketchPnt2.X) / 2, (sketchPnt1.Y + sketchPnt2.Y) / 2, 0, InvTransform, False)
                            End If
                            If swDisplayDimension Is Nothing Then
                                CreateCavityFromStructureDataHole = False
                                Exit Function
                            End If
                            AngAlphaParameter = swDisplayDimension.GetDimension()
                            strAngAlphaParamName = AngAlphaParameter.Name
                            oDisplayDimension = swDisplayDimension.GetDimension()
                            AngAlphaDim = oDisplayDimension
                            AngAlphaDim.Value = 0.0#
                            sketchPnt1 = SkSegBH1.GetEndPoint2()
                            sketchPnt2 = FPConLn.GetEndPoint2()
                            ' The angle between SkSegBH1 and FPConLn is dimensioned, with a third
                            ' try that swaps the two lines, then set to zero; its name is kept in
                            ' strFPConLn.
                            swDisplayDimension = CreateDimensionNew(SkSegBH1, FPConLn, sketchPnt1.X, (sketchPnt1.Y + sketchPnt2.Y) / 2, 0, InvTransform, False)
                            If swDisplayDimension Is Nothing Then
                                swDisplayDimension = CreateDimensionNew(SkSegBH1, FPConLn, sketchPnt1.X, (sketchPnt1.Y + sketchPnt2.Y) / 2, 0, InvTransform, False)
                            End If
                            If swDisplayDimension Is Nothing Then
                                swDisplayDimension = CreateDimensionNew(FPConLn, SkSegBH1, sketchPnt1.X, (sketchPnt1.Y + sketchPnt2.Y) / 2, 0, InvTransform, False)
                            End If
                            If swDisplayDimension Is Nothing Then
                                CreateCavityFromStructureDataHole = False
                                Exit Function
                            End If
                            FPAngParam = swDisplayDimension.GetDimension()
                            strFPConLn = FPAngParam.Name
                            FPAngParam.Value = 0.0#

                            ' The start and end of SkSegBH and of FPConLn are stored in model
                            ' coordinates before the sketch is closed, so they can be mapped into
                            ' the work plane's sketch.
                            swCurveArr(0) = SkSegBH.GetStartPoint2.X
                            swCurveArr(1) = SkSegBH.GetStartPoint2.Y
                            swCurveArr(2) = SkSegBH.GetStartPoint2.Z
                            BHStartPnt = swMathUtil.CreatePoint(swCurveArr)
                            BHStartPnt = BHStartPnt.MultiplyTransform(InvTransform)

                            swCurveArr(0) = SkSegBH.GetEndPoint2.X
                            swCurveArr(1) = SkSegBH.GetEndPoint2.Y
                            swCurveArr(2) = SkSegBH.GetEndPoint2.Z
                            BHMathPnt = swMathUtil.CreatePoint(swCurveArr)
                            BHMathPnt = BHMathPnt.MultiplyTransform(InvTransform)

                            swCurveArr(0) = FPConLn.GetStartPoint2.X
                            swCurveArr(1) = FPConLn.GetStartPoint2.Y
                            swCurveArr(2) = FPConLn.GetStartPoint2.Z
                            SketchPointFPLnStart = swMathUtil.CreatePoint(swCurveArr)
                            SketchPointFPLnStart = SketchPointFPLnStart.MultiplyTransform(InvTransform)

                            swCurveArr(0) = FPConLn.GetEndPoint2.X
                            swCurveArr(1) = FPConLn.GetEndPoint2.Y
                            swCurveArr(2) = FPConLn.GetEndPoint2.Z
                            SketchPointFPLnEnd = swMathUtil.CreatePoint(swCurveArr)
                            SketchPointFPLnEnd = SketchPointFPLnEnd.MultiplyTransform(InvTransform)

                            partDoc.InsertSketch2(True)
                        Else
                            CreateCavityFromStructureDataHole = False
                            Exit Function
                        End If

                        ' The feature right after the offset plane is taken to be the placement
                        ' sketch just closed; it is tagged PLANEPLACEMENTSKETCH and hidden at the
                        ' end of the member's pass.
                        otempFeat = swOffsetPlane.GetNextFeature()
                        swTempFeatBH = otempFeat

                        sOutPutString = "PLANEPLACEMENTSKETCH" & "-" & strComponentFootprintID & "-" & cavityStructure.PortApplicationName
                        sInputString = cavityStructure.CavityID
                        If AddRefIDToFeature(otempFeat, sOutPutString, sInputString) Then
                        Else
                            CreateCavityFromStructureDataHole = False
                            Exit Function
                        End If

                        ' Selecting SkSegBH and the offset plane together creates a plane at 90
                        ' degrees through that line; this work plane's D1 dimension is the beta
                        ' angle, whose name is kept and whose value is set after the revolve.
                        bStatus = SkSegBH.Select4(False, swSelData)

                        bStatus = partDoc.Extension.SelectByID2(swOffsetPlane.Name, "PLANE", 0.0#, 0.0#, 0.0#, True, 0, Nothing, 0)
                        'Select plane and Create Angular Plane 
                        oAngPlane = partDoc.CreatePlaneAtAngle3(dPI / 2, False, False)
                        oWorkPlaneFeature = partDoc.Extension.GetLastFeatureAdded
                        AngBetaDimension = oWorkPlaneFeature.Parameter("D1")
                        strAngBetaParamName = AngBetaDimension.Name
                        sOutPutString = "WORKPLANEID" & "-" & strComponentFootprintID & "-" & cavityStructure.PortApplicationName
                        sInputString = cavityStructure.CavityID
                        If AddRefIDToFeature(oWorkPlaneFeature, sOutPutString, sInputString) Then
                        Else
                            CreateCavityFromStructureDataHole = False
                            Exit Function
                        End If
                        oWorkPlaneFeature.SetUIState(1, True)

                        'Creating a skecth on angular plane
                        If oWorkPlaneFeature.Select2(False, 0) Then
                            ' The direction of SkSegBH is expressed in the work plane's sketch
                            ' coordinates and normalised to find the rotation the profile sketch
                            ' needs.
                            partDoc.InsertSketch2(True)
                            swSketch = partDoc.GetActiveSketch2
                            Transform = swSketch.ModelToSketchTransform
                            oSketchPoint = oPlacementPoint.MultiplyTransform(Transform)
                            BHStartPnt = BHStartPnt.MultiplyTransform(Transform)
                            BHMathPnt = BHMathPnt.MultiplyTransform(Transform)
                            swCurveArr(0) = BHMathPnt.ArrayData(0) - BHStartPnt.ArrayData(0)
                            swCurveArr(1) = BHMathPnt.ArrayData(1) - BHStartPnt.ArrayData(1)
                            swCurveArr(2) = BHMathPnt.ArrayData(2) - BHStartPnt.ArrayData(2)
                            VectorLocal = swMathUtil.CreateVector(swCurveArr)

                            VectorLocal = VectorLocal.Normalise
                            ' The angle starts as the arccosine of the x component and is
                            ' corrected by quadrant. Example: direction (0, -1) gives pi/2; its
                            ' cosine matches 0 but its sine 1 does not match -1, so the angle
                            ' becomes 2 pi minus pi/2, that is 3 pi/2.
                            planeNormalVectorAngle = Round(utility.ArcCos(Round(VectorLocal.ArrayData(0), 7)), 7)

                            BHStartPnt = BHStartPnt.MultiplyTransform(Transform.Inverse)
                            BHMathPnt = BHMathPnt.MultiplyTransform(Transform.Inverse)

                            If MOrificePlug.IsTendsToZero(Round(utility.CosAngle(planeNormalVectorAngle), 5) - Round(VectorLocal.ArrayData(0), 5)) Then
                            Else
                                planeNormalVectorAngle = dPI - planeNormalVectorAngle
                            End If

                            If MOrificePlug.IsTendsToZero(Round(utility.SinAngle(planeNormalVectorAngle), 5) - Round(VectorLocal.ArrayData(1), 5)) Then
                            Else
                                planeNormalVectorAngle = (2 * dPI) - planeNormalVectorAngle
                            End If

                            ' The profile sketch gets one point at its origin, is moved onto the
                            ' placement point and is turned by the computed angle; at angle zero
                            ' it is flipped instead when the x component is not 1.
                            sketchPntLocal = partDoc.CreatePoint2(0, 0, 0)
                            swCurveArr(0) = 0
                            swCurveArr(1) = 1
                            swCurveArr(2) = 0
                            PtLocal1 = swMathUtil.CreatePoint(swCurveArr)

                            partDoc.InsertSketch2(True)
                            otempFeat = partDoc.Extension.GetLastFeatureAdded
                            bStatus = otempFeat.Select2(False, 0)
                            partDoc.SketchModifyTranslate(0, 0, oSketchPoint.ArrayData(0), oSketchPoint.ArrayData(1))
                            If planeNormalVectorAngle = 0 Then
                                If MOrificePlug.IsTendsToZero(Round(VectorLocal.ArrayData(0), 5) - 1) Then
                                Else
                                    partDoc.SketchModifyFlip(1)
                                End If
                            Else
                                partDoc.SketchModifyRotate(0, 0, planeNormalVectorAngle)
                            End If

                            swSketch = otempFeat.GetSpecificFeature2
                            Transform = swSketch.ModelToSketchTransform
                            ' NormalPoint, mapped into the profile sketch, must land on (0, 1, 0);
                            ' otherwise the sketch is flipped the other way so the profile faces
                            ' into the block.
                            NormalPoint = NormalPoint.MultiplyTransform(Transform)

                            If IsPointsEqual(NormalPoint, PtLocal1) Then
                            Else
                                partDoc.SketchModifyFlip(2)
                            End If

                            bStatus = otempFeat.Select2(False, 0)
                            partDoc.EditSketch()
                            ' The member is marked as a footprint cavity before
                            ' CreateCavityWithParam draws the profile into the open sketch at the
                            ' placement point.
                            cavityStructure.IsFootPrint = True

                            If CreateCavityWithParam(cavityStructure, swSketchPnt, otempSkSegm, SkSegBH) = False Then
                                CreateCavityFromStructureDataHole = False
                                Exit Function
                            End If

                        Else
                            If Not SuppressCavityFailureMsg Then
                                MsgBox(resManager.GetString("WorkPlaneDoesNotExist"), MsgBoxStyle.Critical, "MDTools")
                            End If
                            CreateCavityFromStructureDataHole = False
                            Exit Function
                        End If
                        'Creating Revolve cut
                        otempFeat = partDoc.Extension.GetLastFeatureAdded
                        ' The revolve is only made when CheckFeatureUse returns 0 for the profile
                        ' sketch; the sketch is selected with contour selection, and its Line1 is
                        ' added with a separate mark so the revolve cut takes it as the axis.
                        sRevSketchName = otempFeat.Name
                        swSketch = otempFeat.GetSpecificFeature2
                        If swSketch.CheckFeatureUse(13, fwd, eblock) = 0 Then
                            swfeatmngr = partDoc.FeatureManager
                            partDoc.ClearSelection2(True)
                            ' Failed feature creation is allowed only for the revolve call and
                            ' switched off again on both outcomes; a Nothing result shows a
                            ' message that the cavity may lie outside the block and returns False.
                            swApp.AllowFailedFeatureCreation(True)
                            swSelMgr.EnableContourSelection = True
                            bStatus = partDoc.Extension.SelectByID2(sRevSketchName, "SKETCH", 0.0#, 0.0#, 0.0#, False, 0, Nothing, 0)
                            swSelMgr.EnableContourSelection = False

                            bStatus = partDoc.Extension.SelectByID2("Line1@" & sRevSketchName, "EXTSKETCHSEGMENT", 0.0#, 0.0#, 0.0#, True, 4, Nothing, 0)

                            ' A full 2 pi revolution is cut around the axis line.
                            oRevfeature = swfeatmngr.FeatureRevolveCut(2 * dPI, False, 0.0#, 0, 0, True, True)

                            If oRevfeature Is Nothing Then
                                swApp.AllowFailedFeatureCreation(False)
                                If Not SuppressCavityFailureMsg Then
                                    MsgBox(resManager.GetString("UnableToCreateCavity") & vbCrLf & resManager.GetString("CavityMayBeLyingOutsideManifoldBlock"), MsgBoxStyle.Critical, "MDTools")
                                End If
                                CreateCavityFromStructureDataHole = False
                                Exit Function
                            End If
                            swApp.AllowFailedFeatureCreation(False)

                        Else
                            If Not SuppressCavityFailureMsg Then
                                MsgBox(resManager.GetString("SketchIsNotFitForThisFeature"), MsgBoxStyle.Critical, "MDTools")
                            End If
                            CreateCavityFromStructureDataHole = False
                            Exit Function
                        End If

                        'Change the cavity Name as per Port Application Name
                        oRevfeature.Name = strOldFPID
                        'Correct the plane angle so that the cavity is not made with AngleBeta + 90
                        If cavityStructure.AngleBeta <> 0 Then AngBetaDimension.Value = 90 - cavityStructure.AngleBeta

                        ' Before this the revolve takes the footprint-based name and the work
                        ' plane angle becomes 90 minus AngleBeta, e.g. AngleBeta 30 gives a 60
                        ' degree plane, with zero left at 90; the revolve then joins featureColl.
                        ReDim Preserve featureColl(ifeatureCount)
                        featureColl(ifeatureCount) = oRevfeature
                        ifeatureCount = ifeatureCount + 1

                        'Setting Attributes on cavity
                        oAttDef1 = swApp.DefineAttribute("MDToolsS / WCCavityAttributes6_1")

                        'Try to set the Name of the cavityFeature
                        m = 1
                        ' The attribute name starts from "Att" plus the footprint name and gets a
                        ' dash and number while that name is used by a feature.
                        namediffStr = sFPIDNmVsn
                        While partDoc.FeatureManager.IsNameUsed(swNameType_e.swFeatureName, namediffStr)
                            namediffStr = sFPIDNmVsn & "-" & m
                            m += 1
                        End While

                        sFPIDNmVsn = namediffStr
                        ' Revolved members use the newer attribute definition; an instance without
                        ' a CavityID parameter is rebuilt, and one that has it is filled again,
                        ' with the alpha, beta, groove and footprint-angle dimension names passed
                        ' so the attribute can refer to them.
                        Instance = oAttDef1.CreateInstance5(partDoc, oRevfeature, sFPIDNmVsn, 1, 1)

                        If (Instance Is Nothing) Then
                            'Create Attribute From CavityStructure (Without Dimensions)
                            CreateAttributeFromCavityStructNew(cavityStructure, oAttDef1)
                            Instance = oAttDef1.CreateInstance5(partDoc, oRevfeature, sFPIDNmVsn, 1, 1)
                            'Adding CavityStructure data to the Cavity
                            If Not AddAttributeFromCavityStruct(cavityStructure, oParametersName, Instance, scaCavID, strAngAlphaParamName, strAngBetaParamName, sunCavLSRef, strFPConLn, oPortDimParametersName, bIsFootPrint) Then
                                If Not SuppressCavityFailureMsg Then
                                    MsgBox(resManager.GetString("DataCouldNotBeSetToTheCavity"), MsgBoxStyle.Critical, resManager.GetString("InsertCavity"))
                                End If
                            End If
                        Else
                            oAttparam = Instance.GetParameter("CavityID")

                            If oAttparam Is Nothing Then
                                bStatus = Instance.Delete(True)

                                'Create Attribute From CavityStructure (Without Dimensions)
                                CreateAttributeFromCavityStructNew(cavityStructure, oAttDef1)
                                Instance = oAttDef1.CreateInstance5(partDoc, oRevfeature, sFPIDNmVsn, 1, 1)

                                'Adding CavityStructure data to the Cavity
                                If Not AddAttributeFromCavityStruct(cavityStructure, oParametersName, Instance, scaCavID, strAngAlphaParamName, strAngBetaParamName, sunCavLSRef, strFPConLn, oPortDimParametersName, bIsFootPrint) Then
                                    If Not SuppressCavityFailureMsg Then
                                        MsgBox(resManager.GetString("DataCouldNotBeSetToTheCavity"), MsgBoxStyle.Critical, resManager.GetString("InsertCavity"))
                                    End If
                                End If
                            ElseIf Not AddAttributeFromCavityStruct(cavityStructure, oParametersName, Instance, scaCavID, strAngAlphaParamName, strAngBetaParamName, sunCavLSRef, strFPConLn, oPortDimParametersName, bIsFootPrint) Then
                                If Not SuppressCavityFailureMsg Then
                                    MsgBox(resManager.GetString("DataCouldNotBeSetToTheCavity"), MsgBoxStyle.Critical, resManager.GetString("InsertCavity"))
                                End If
                            End If
                        End If
                        Instance = Nothing
                        oAttDef1 = Nothing

                        ' The cavity center and axis are written back in model coordinates from
                        ' the profile sketch's inverse transform, so later steps read them from
                        ' the structure.
                        Transform = swSketch.ModelToSketchTransform

                        Transform = Transform.Inverse

                        swCurveArr(0) = swSketchPnt.X
                        swCurveArr(1) = swSketchPnt.Y
                        swCurveArr(2) = swSketchPnt.Z
                        oCavityCenter = swMathUtil.CreatePoint(swCurveArr)
                        oCavityCenter = oCavityCenter.MultiplyTransform(Transform)

                        oCavityAxisVector = Nothing
                        'Return Cavity axis in machine coordinates.
                        GetCavityAxis(otempSkSegm, oCavityAxisVector, Transform)

                        cavityStructure.SetCavityAxis(oCavityAxisVector)
                        cavityStructure.SetCavityCenterModelCord(oCavityCenter)

                        CavityData1 = New VESTReadCavityData985.Extensions.classes.CavityData(swApp, oRevfeature, partDoc, LengthUnit)
                        If Math.Round(cavityStructure.AngleAlpha, 1) <> 0 Then
                            CavityData1.AngleAlpha = CStr(cavityStructure.AngleAlpha)
                        End If
                        CavityData1 = Nothing

                        'Color calculation for faces of cavity 
                        If IsCallFromConvert = False Then
                            ' Revolved members are colored at once, then again with all features
                            ' at the end; members in colBHStruct are kept for suppression.
                            Coloring = New VESTColorCavity985.Coloring(swApp, partDoc, LengthUnit)
                            If Coloring.ColorCavityWithCavityObject(oRevfeature, "", Nothing, Nothing, True) Then
                            End If
                            Coloring = Nothing
                        End If

                        If colBHStruct.Contains(cavityStructure.CavityID) Then
                            colFPFeatures.Add(oRevfeature, cavityStructure.CavityID)
                        End If

                    Catch exf As Exception
                        ' Any exception while building one revolved member drops that member,
                        ' resets the shared plane and segment variables and continues with the
                        ' next one, skipping the cleanup below.
                        swApp.AllowFailedFeatureCreation(False)
                        oWorkPlaneFeature = Nothing
                        SkSegBH = Nothing
                        otempSkSegm = Nothing
                        Continue For
                    End Try
                    ' After each member the placement sketch is hidden and the shared segment and
                    ' plane variables are cleared so the next member starts fresh.
                    swTempFeatBH.Select2(False, 0)
                    partDoc.BlankSketch()
                    partDoc.ClearSelection2(True)
                    otempSkSegm = Nothing
                    SkSegBH = Nothing
                    oWorkPlaneFeature = Nothing
                Next
            End If

            'Create the envelope sketch of the bolt holes
            If orgbh1 IsNot Nothing Then

                ' When a BH1 member exists, an envelope sketch is made on the selected face with
                ' one point at its origin, tied to the primary cavity's first sketch point, and
                ' CreateEnvelope draws the envelope from the BH1 structure.
                oFPSubFeat = parentFeature.GetFirstSubFeature

                If bIsAdvHole_AngleBeta Then
                    oFPSubFeat = oCCRFeature
                End If
                oTempSketch = oFPSubFeat.GetSpecificFeature2

                vSketchArr = oTempSketch.GetSketchPoints2
                Bholepoint0 = vSketchArr(0)

                Try
                    'Selecting Face to create Solid/helical cavities
                    tmpEntity = oSelectionFace
                    bStatus = tmpEntity.Select4(False, swSelData)
                    tmpEntity = Nothing
                    partDoc.InsertSketch2(True)
                Catch exx As Exception
                    varsunCavGrooveFace = GetFacesFromExistingBody(partDoc)
                    oSelectionFace = getBlockFaceByName(varsunCavGrooveFace, ActualFaceSide)
                    tmpEntity = oSelectionFace
                    bStatus = tmpEntity.Select4(False, swSelData)
                    tmpEntity = Nothing
                    partDoc.InsertSketch2(True)
                End Try

                swSketch = partDoc.GetActiveSketch2
                Transform = swSketch.ModelToSketchTransform

                sketchPnt2 = partDoc.CreatePoint2(0, 0, 0)

                partDoc.InsertSketch2(True)
                oFeatureSwt = partDoc.Extension.GetLastFeatureAdded

                ' All nine material property values are zeroed and applied to the envelope sketch
                ' feature before it is tagged EID with the footprint ID, the primary port name and
                ' FPEnvelopeID.
                For i1 = 0 To 8
                    MaterialProperties(i1) = 0.0
                Next
                oFeatureSwt.SetMaterialPropertyValues2(MaterialProperties, 2, "")

                sOutPutString = "EID" & "-" & strComponentFootprintID & "-" & oCavityStructStoreCon.PortApplicationName
                If AddRefIDToFeature(oFeatureSwt, sOutPutString, FPEnvelopeID) Then
                Else
                    CreateCavityFromStructureDataHole = False
                    Exit Function
                End If
                partDoc.EditSketch()

                swSketch = partDoc.GetActiveSketch2
                sarBodyArr = swSketch.GetSketchPoints
                sketchPnt2 = sarBodyArr(UBound(sarBodyArr))

                bStatus = sketchPnt2.Select4(False, swSelData)
                bStatus = Bholepoint0.Select4(True, swSelData)
                partDoc.SketchAddConstraints("sgCOINCIDENT")
                CreateEnvelope(orgbh1, Bholepoint0, ActualFaceSide)

                partDoc.InsertSketch2(True)
                partDoc.ClearSelection2(True)
            End If

            'Evaluate the rotation angle of the footprint
            If CStr(mdlInsertCavity.FootPrintRotation) = "" Then
                ' The rotation is evaluated again because dSketchLgth was changed by the side C
                ' half turn and the revolve steps.
                dSketchLgth = 0
            Else
                If IsNumeric(Trim(mdlInsertCavity.FootPrintRotation)) = True Then
                    dSketchLgth = Trim(mdlInsertCavity.FootPrintRotation)
                    If dSketchLgth <= 0 Then
                        While dSketchLgth < 0
                            dSketchLgth = dSketchLgth + 360
                        End While
                    End If
                    dSketchLgth = dSketchLgth * dPI / 180

                Else
                    dSketchLgth = 0
                End If
            End If

            ' The envelope sketch is turned by the footprint angle; on side C the half turn is
            ' added and then subtracted in the call, so the sketch turns by the plain angle while
            ' dSketchLgth keeps the extra half turn.
            If Not mdlInsertCavity.FootPrintRotation = 0 Then
                If Not oFeatureSwt Is Nothing Then
                    bStatus = oFeatureSwt.Select2(False, 0)
                    If ActualFaceSide = "C" Then

                        dSketchLgth = dSketchLgth + dPI
                        partDoc.SketchModifyRotate(0, 0, dSketchLgth - dPI)
                    Else

                        partDoc.SketchModifyRotate(0, 0, dSketchLgth)
                    End If
                End If

            End If
            ' The footprint sketch is hidden once all members are placed.
            If Not oFPFeature Is Nothing Then
                bStatus = oFPFeature.Select2(False, 0)

                partDoc.BlankSketch()
            End If

            ' Every collected feature is colored unless called from Convert or
            ' SkipColoringOnInsert is set; the repeated DoEvents calls give the application time
            ' to process between features, and coloring errors are ignored.
            Try
                If IsCallFromConvert = False Then
                    If SkipColoringOnInsert = True Then Exit Try
                    System.Windows.Forms.Application.DoEvents()
                    System.Windows.Forms.Application.DoEvents()
                    Coloring = New VESTColorCavity985.Coloring(swApp, partDoc, LengthUnit)
                    For ifeatureCount = LBound(featureColl) To UBound(featureColl)
                        System.Windows.Forms.Application.DoEvents()
                        System.Windows.Forms.Application.DoEvents()
                        Coloring.ColorCavityWithCavityObject(featureColl(ifeatureCount), "", Nothing, Nothing, True)
                        System.Windows.Forms.Application.DoEvents()
                        System.Windows.Forms.Application.DoEvents()
                    Next
                    Coloring = Nothing
                End If
            Catch exColor As Exception
            End Try

            ' The rebuild can be skipped by the caller, e.g. when several footprints are inserted
            ' in a row.
            If Not skipRebuild Then partDoc.EditRebuild3()

            UpdateAddedOperations(parentFeature, oCavityStructStoreCon)

            'Hide or show the footprint cavities
            If IsCallFromConvert = False Then
                ' Visibility outside Convert: when cavities are hidden and no member stays
                ' visible, the whole footprint is suppressed and its cavities are drawn as
                ' circles; when every member plus the parent was collected, the footprint is
                ' passed to SuppressUnSuppressCavityOrFP with True; otherwise each collected
                ' feature is handled one by one.
                LayoutVar = New VESTReadCavityData985.Extensions.classes.LayoutVariables(Nothing, Nothing)
                If bHideCavities And Not bIsSunOrSolid Then
                    LayoutVar.SuppressUnSuppressCavityOrFP(swApp, parentFeature, False)
                    DisplayCircleForSuppressedFPCavities.DisplaySuppressesFootprintCavityAsCircle(parentFeature, swApp, partDoc, False, False)
                    LayoutVar = Nothing
                ElseIf iFPCount = colFPFeatures.Count And bHideCavities Then
                    LayoutVar.SuppressUnSuppressCavityOrFP(swApp, parentFeature, True)
                    LayoutVar = Nothing
                ElseIf bHideCavities Or bIsSunOrSolid Then
                    If Not colFPFeatures Is Nothing And colFPFeatures.Count <> 0 Then
                        For iSup = 1 To colFPFeatures.Count
                            LayoutVar.SuppressUnSuppressCavityOrFP(swApp, colFPFeatures(iSup), False)
                        Next
                    End If
                    LayoutVar = Nothing
                End If
            End If

            partDoc.UnLock()

            ' True is only set after all footprint steps; an exception anywhere is caught
            ' silently, so the function returns the last value assigned to its name, or False if
            ' none was.
            CreateCavityFromStructureDataHole = True

            oCavityCenter = Nothing
            oSketchPntTemp = Nothing
            swSketchPnt = Nothing
            oFaceNormal = Nothing
            oFaceNormalInverse = Nothing
            ' The ByRef cavityStructure is restored to the primary structure because the loops
            ' left it pointing at the last member handled.
            cavityStructure = oCavityStructStoreCon
        Catch ex As Exception
        End Try
        ' The bolt-hole arrays and collection are cleared on every path that reaches the end,
        ' including after a caught exception.
        varBHPoints = Nothing
        oBHstrColl = Nothing
    End Function

End Class
