' Inserts bolt holes opposite to footprint bolt holes in a SolidWorks part, first for the given
' cavity and then for each BH cavity in the collection. For each source cavity it casts a ray
' along the cavity axis from just inside the hole wall to find the face across the body. It
' accepts the face only if it belongs to an extrusion, or to a cut that is not a stamping. It then
' inserts a through or counterbore hole at the point of that face nearest the cavity centre, with
' its depth taken from that distance. Each new hole is recorded with its source cavity data and
' centre, and constraints are applied only after all insertions, and only for non-virtual runs.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Imports System.Math
Imports System.Runtime.InteropServices
Imports System.Collections.ObjectModel
Imports VESTCavityStructure985
Imports FenleVio
Imports VESTReadCavityData985.Extensions.classes
Imports VESTReadCavityData985.ReadCavity
Imports VESTDRC985.Extensions.classes
Imports VestLocalization.Localization
Imports VESTNetColor985.App.NetColoring
Imports VelviNex
Imports VESTORingGroove985
Imports VESTAssyEnvelope985
Imports VESTReadCavityData985.Base
Imports System.Windows.Forms

Partial Public Class CavityByRevolution


#Region "InsertBHForPartDocument"


    ''' <summary>
    ''' isBHCounterBore chooses the hole template: False takes a through hole from ThroughBHList,
    ''' and True takes one from CounterBoreColl. When False and a face is hit, ThroughBHList must be
    ''' set and must hold an entry whose ComponentID contains neither DRL nor PLG, because the first
    ''' such entry is used without a null check.
    ''' </summary>
    Public Sub InsertThroughorCounterBoreBoltHoleForMirrorFootprint(ByVal PartDoc As ModelDoc2, ByVal InsertingFace As Face2, ByVal FaceName As String, ByVal oCavityStruct As CCavityStructure, ByVal oCavityStructColl As CCavityStructs, ByVal CounterBoreColl As CCavityStructs, ByVal isBHCounterBore As Boolean, ByVal isVirtual As Boolean, Optional ByVal ThroughBHList As List(Of CCavityStructure) = Nothing)

        ' Filled by GetBHListForGivenFootPrintID and searched by CavityID in virtual runs, where
        ' no feature faces are read.
        Dim ListForCavityDatainFootPrint As New List(Of CavityData)
        ' Maps each new hole's CavityID to the CavityData of the cavity it was placed opposite;
        ' ConstrainBoltHolWithParentCavityForMirrorFootprint reads it at the end.
        Dim CBHPropertyDict As New Dictionary(Of String, CavityData)
        ' Maps each new hole's CavityID to its source cavity centre; an entry is added only when
        ' CavityCenterModelCord succeeds, so it can hold fewer keys than CBHPropertyDict.
        Dim CBHPosDict As New Dictionary(Of String, MathPoint)
        ' Names of the footprint's BH features; in non-virtual runs the loop below scans their
        ' faces to match cavities by ID.
        Dim BHidList As List(Of String) = GetBHListForGivenFootPrintID(swApp, PartDoc, LengthUnit, oCavityStruct.FootPrintID, ListForCavityDatainFootPrint, isVirtual)

        Dim CBHCavityStructCollection As New List(Of CCavityStructure)

        ' The cavity passed in is handled first and on its own; the collection loop below repeats
        ' the same steps for every BH entry.
        If oCavityStruct.CavityType.ToUpper = "BH" Then
            Dim BHFeat As Feature
            ' The library feature is looked up by the name ComponentID & "-" &
            ' PortApplicationName; if no such feature exists, only the collection loop runs.
            Dim libraryBHFeat As Feature = CType(PartDoc.FeatureByName(oCavityStruct.ComponentID & "-" & oCavityStruct.PortApplicationName), Feature)
            If libraryBHFeat IsNot Nothing Then
                'this is code piece to find through BH if available for the counter bore
                Dim oBHCavity As New CavityData(swApp, libraryBHFeat, PartDoc, LengthUnit)
                Dim stepOff As Double = 0.00001
                Dim CBHHlpointsArr(0 To 6) As Double
                Dim CBHAxisVect As MathVector = Nothing
                ' Ray radius for MultiSelectByRay, 0.0045 in internal units; the initial stepOff
                ' value is replaced two lines down.
                Dim TolForRayCast As Double = 4.5 / 1000
                Dim circlecenter As MathPoint = Nothing
                oBHCavity.CavityCenterModelCord(circlecenter)
                oBHCavity.CavityAxis(CBHAxisVect)
                Dim tempUtilityClass As New VESTReadCavityData985.Extensions.classes.Utility
                ' Ray start offset: half of circle 12's diameter, converted to internal units,
                ' minus 0.00002. Example: if circle 12 is 10 mm and converts to 0.010, stepOff is
                ' 0.005 - 0.00002 = 0.00498, so the ray starts just inside the hole wall.
                stepOff = tempUtilityClass.ChangeValueInInternalUnit(MOrificePlug.evaluateCircleDia(oBHCavity.GetCircleDia(12)), LengthUnit) / 2 - 0.00002
                CBHHlpointsArr(0) = circlecenter.ArrayData(0)
                CBHHlpointsArr(1) = circlecenter.ArrayData(1)
                CBHHlpointsArr(2) = circlecenter.ArrayData(2)
                ' The face name sets the side of the offset: A shifts -X, C shifts +X, B and E
                ' shift -Y, D and F shift +Y. Any other name leaves the ray on the cavity centre,
                ' and Z is never shifted.
                If Trim(FaceName).ToUpperInvariant = "A".ToUpperInvariant Then
                    CBHHlpointsArr(0) = circlecenter.ArrayData(0) - stepOff
                ElseIf Trim(FaceName).ToUpperInvariant = "B".ToUpperInvariant Then
                    CBHHlpointsArr(1) = circlecenter.ArrayData(1) - stepOff
                ElseIf Trim(FaceName).ToUpperInvariant = "C".ToUpperInvariant Then
                    CBHHlpointsArr(0) = circlecenter.ArrayData(0) + stepOff
                ElseIf Trim(FaceName).ToUpperInvariant = "D".ToUpperInvariant Then
                    CBHHlpointsArr(1) = circlecenter.ArrayData(1) + stepOff
                ElseIf Trim(FaceName).ToUpperInvariant = "E".ToUpperInvariant Then
                    CBHHlpointsArr(1) = circlecenter.ArrayData(1) - stepOff
                ElseIf Trim(FaceName).ToUpperInvariant = "F".ToUpperInvariant Then
                    CBHHlpointsArr(1) = circlecenter.ArrayData(1) + stepOff
                End If
                ' Items 3 to 5 give the ray direction, taken from the cavity axis, and item 6
                ' gives the ray radius, matching the seven-value layout that MultiSelectByRay
                ' expects.
                CBHHlpointsArr(3) = CBHAxisVect.ArrayData(0)
                CBHHlpointsArr(4) = CBHAxisVect.ArrayData(1)
                CBHHlpointsArr(5) = CBHAxisVect.ArrayData(2)
                CBHHlpointsArr(6) = TolForRayCast
                ' Clearing first means the selection count afterwards reflects only what the ray
                ' picked.
                PartDoc.ClearSelection2(True)

                ' Type 2 limits the ray pick to faces, and True appends each hit to the selection.
                Dim RayFaceSel As Boolean = PartDoc.MultiSelectByRay(CBHHlpointsArr, 2, True)
                Dim FoundFaceObject As Face2 = Nothing
                If RayFaceSel Then
                    If swSelMgr.GetSelectedObjectCount > 0 Then
                        ' GetSelectedObject5 is 1-based, so passing the count takes the last face
                        ' the ray selected.
                        FoundFaceObject = CType(swSelMgr.GetSelectedObject5(swSelMgr.GetSelectedObjectCount), Face2)
                        If FoundFaceObject IsNot Nothing Then
                            BHFeat = CType(FoundFaceObject.GetFeature, Feature)
                        End If
                        If (BHFeat IsNot Nothing) Then
                            ' Only an extrusion or cut face is accepted as the opposite face, and
                            ' a cut that is a stamping is rejected. Each Exit Sub ends the whole
                            ' run before any hole is inserted; in the loop below the same checks
                            ' end the loop, and the holes inserted so far are still constrained.
                            If (BHFeat.GetTypeName.ToUpperInvariant = "Extrusion".ToUpperInvariant) Or (BHFeat.GetTypeName.ToUpperInvariant = "Cut".ToUpperInvariant) Then
                                If (BHFeat.GetTypeName.ToUpperInvariant = "Cut".ToUpperInvariant) Then
                                    Dim layoutvariables As New LayoutVariables
                                    If layoutvariables.IsStamping(BHFeat) Then
                                        Exit Sub
                                    End If
                                End If
                            Else
                                Exit Sub
                            End If
                        Else
                            Exit Sub
                        End If
                    End If
                End If


                Dim mathUtility As MathUtility = CType(swApp.GetMathUtility, MathUtility)
                ' The nearest point is computed only when a face was found; it serves both as the
                ' insertion point and as the depth reference.
                Dim NearestPt As MathPoint = If(FoundFaceObject Is Nothing, Nothing, GetNearestPointOnFace(mathUtility, FoundFaceObject, circlecenter.ArrayData(0), circlecenter.ArrayData(1), circlecenter.ArrayData(2)))
                If FoundFaceObject IsNot Nothing AndAlso Not isBHCounterBore Then
                    ' Entries whose ComponentID contains DRL or PLG are skipped, and the first
                    ' remaining entry becomes the through-hole template.
                    Dim ThroughCCavityStructure As CCavityStructure = ThroughBHList.FirstOrDefault(Function(t) t.ComponentID.ToUpperInvariant.Contains("DRL") = False AndAlso t.ComponentID.ToUpperInvariant.Contains("PLG") = False)
                    ' A fresh GUID, an empty FootPrintID and IsFootPrint False make the inserted
                    ' hole a standalone bolt hole rather than another footprint member.
                    ThroughCCavityStructure.CavityID = GetGUID()
                    ThroughCCavityStructure.FootPrintID = ""
                    ThroughCCavityStructure.IsFootPrint = False
                    ThroughCCavityStructure.PortApplicationName = "BH"
                    ThroughCCavityStructure.ComponentID = GenerateUniqueBoltHoleID(oCavityStruct.ComponentID, oCavityStruct.PortApplicationName, isVirtual, PartDoc)
                    ' Depth is the straight distance from the cavity centre to the nearest point
                    ' on the opposite face.
                    Dim CBHThroughBHMindepth As Double = GetDistanceBetweenPoints(circlecenter, NearestPt)

                    SetBHDepthForDrillFromBothEnds(ThroughCCavityStructure, CBHThroughBHMindepth)
                    ' The two trailing zeros are passed unchanged on every call in this method.
                    InsertBoltHoles(ThroughCCavityStructure, FoundFaceObject, NearestPt, ThroughCCavityStructure.ComponentID, isVirtual, 0, 0)
                    CBHCavityStructCollection.Add(ThroughCCavityStructure)

                    ' The dictionaries are keyed by the new hole's CavityID, so every inserted
                    ' hole carries its own GUID.
                    CBHPropertyDict.Add(ThroughCCavityStructure.CavityID, oBHCavity)
                    Dim CBHPOS As MathPoint = Nothing
                    If oBHCavity.CavityCenterModelCord(CBHPOS) Then
                        CBHPosDict.Add(ThroughCCavityStructure.CavityID, CBHPOS)
                    End If


                ElseIf FoundFaceObject IsNot Nothing Then
                    ' Each counterbore entry is read back from its string, which leaves
                    ' CounterBoreColl itself untouched.
                    For Each CCStruct As CCavityStructure In CounterBoreColl
                        Dim tempCCstrct As CCavityStructure = CCavityStructure.ReadFromString(CCStruct.GetString)

                        Dim tempDia As String = ""
                        ' Scans circles 12 down to 1 and keeps the first non-blank one. Example:
                        ' if circles 12 to 4 are blank and circle 3 holds a value, circle 3's
                        ' diameter is compared; if all are blank, tempDia ends as circle 1's blank
                        ' value.
                        For j As Int16 = 12 To 1 Step -1
                            tempDia = tempCCstrct.GetCircleDia(j)
                            If tempDia.Trim <> "" Then
                                Exit For
                            End If
                        Next

                        ' An entry's diameter only opens the choice. The hole actually inserted is
                        ' whatever GetPreferredCavityForOppsiteFace returns for the whole
                        ' collection and the cavity's Free10 value.
                        If MOrificePlug.evaluateCircleDia(tempDia) >= MOrificePlug.evaluateCircleDia(oCavityStruct.Circle0Dia) Then
                            tempCCstrct = GetPreferredCavityForOppsiteFace(CounterBoreColl, oCavityStruct.Free10)

                            If tempCCstrct IsNot Nothing Then
                                tempCCstrct.CavityID = GetGUID()
                                tempCCstrct.FootPrintID = ""
                                tempCCstrct.IsFootPrint = False
                                tempCCstrct.PortApplicationName = "BH"
                                tempCCstrct.ComponentID = GenerateUniqueBoltHoleID(oCavityStruct.ComponentID, oCavityStruct.PortApplicationName, isVirtual, PartDoc)
                                Dim CBHThroughBHMindepth As Double = GetDistanceBetweenPoints(circlecenter, NearestPt)
                                SetBHDepthForDrillFromBothEnds(tempCCstrct, CBHThroughBHMindepth)
                                InsertBoltHoles(tempCCstrct, FoundFaceObject, NearestPt, tempCCstrct.ComponentID, isVirtual, 0, 0)

                                ' The collection receives a structure re-read from the inserted
                                ' hole's string, stored under the same CavityID used as the
                                ' dictionary key.
                                Dim tempCarity0Str2 As String = tempCCstrct.GetString
                                Dim tempCarity0StrCollCavityItem As CCavityStructure = CCavityStructure.ReadFromString(tempCarity0Str2)
                                CBHCavityStructCollection.Add(tempCarity0StrCollCavityItem)

                                CBHPropertyDict.Add(tempCarity0StrCollCavityItem.CavityID, oBHCavity)
                                Dim CBHPOS As MathPoint = Nothing
                                If oBHCavity.CavityCenterModelCord(CBHPOS) Then
                                    CBHPosDict.Add(tempCarity0StrCollCavityItem.CavityID, CBHPOS)
                                End If
                                tempCarity0StrCollCavityItem = Nothing

                                tempCCstrct = Nothing
                                ' At most one counterbore is inserted per source cavity. If the
                                ' preferred lookup returns Nothing, the loop moves on to the next
                                ' entry and tries again.
                                Exit For
                            End If
                        End If
                    Next
                End If
            End If
        End If
        ' Non-BH entries are ignored. A missing cavity or a ray that hits no face skips only that
        ' entry, but a rejected face feature ends the whole loop.
        For Each CCavityDataItem As CCavityStructure In oCavityStructColl
            If CCavityDataItem.CavityType.ToUpper = "BH" Then
                Dim TempOCavityDat As CavityData
                If isVirtual Then
                    ' The virtual lookup compares CavityID exactly, while the non-virtual search
                    ' below ignores case.
                    TempOCavityDat = ListForCavityDatainFootPrint.FirstOrDefault(Function(s) s.CavityID = CCavityDataItem.CavityID)

                Else
                    Dim tempcol As New Collection
                    Dim Loopexit As Boolean = False
                    For Each BHFeatName In BHidList
                        ' Each BH feature may group several cavities; every unique cavity face is
                        ' read until one matches as a footprint BH with this CavityID.
                        tempcol = GetUniqueCavitiesFaceFromGroupBHFeature(swApp, PartDoc.FeatureByName(BHFeatName))
                        For Each tempcavfac As Face2 In tempcol
                            TempOCavityDat = New CavityData(tempcavfac, swApp, LengthUnit, PartDoc)
                            If TempOCavityDat.PrepareCavityForRead Then
                                ' Only a footprint cavity of type BH with the same ID counts as a
                                ' match.
                                If (TempOCavityDat.IsFootPrint = True) And (TempOCavityDat.CavityType.ToUpperInvariant = "BH".ToUpperInvariant) And (TempOCavityDat.CavityID.ToUpperInvariant = CCavityDataItem.CavityID.ToUpperInvariant) Then
                                    Loopexit = True
                                    Exit For
                                End If
                            End If

                        Next
                        ' Loopexit carries the match out of the inner face loop so that the
                        ' feature loop also stops.
                        If Loopexit Then Exit For
                    Next
                    ' TempOCavityDat still holds the last face read when nothing matched, so it is
                    ' cleared to make the entry skip.
                    If Not Loopexit Then TempOCavityDat = Nothing
                End If
                If TempOCavityDat Is Nothing Then Continue For


                Dim stepOff As Double = 0.00001
                Dim CBHHlpointsArr(0 To 6) As Double
                Dim CBHAxisVect As MathVector = Nothing
                Dim TolForRayCast As Double = 4.5 / 1000
                Dim circlecenter As MathPoint = Nothing
                TempOCavityDat.CavityCenterModelCord(circlecenter)
                TempOCavityDat.CavityAxis(CBHAxisVect)
                Dim tempUtilityClass As New VESTReadCavityData985.Extensions.classes.Utility
                ' Same offset rule as for the single cavity, using this cavity's circle 12
                ' diameter.
                stepOff = tempUtilityClass.ChangeValueInInternalUnit(MOrificePlug.evaluateCircleDia(TempOCavityDat.GetCircleDia(12)), LengthUnit) / 2 - 0.00002
                CBHHlpointsArr(0) = circlecenter.ArrayData(0)
                CBHHlpointsArr(1) = circlecenter.ArrayData(1)
                CBHHlpointsArr(2) = circlecenter.ArrayData(2)
                If Trim(FaceName).ToUpperInvariant = "A".ToUpperInvariant Then
                    CBHHlpointsArr(0) = circlecenter.ArrayData(0) - stepOff
                ElseIf Trim(FaceName).ToUpperInvariant = "B".ToUpperInvariant Then
                    CBHHlpointsArr(1) = circlecenter.ArrayData(1) - stepOff
                ElseIf Trim(FaceName).ToUpperInvariant = "C".ToUpperInvariant Then
                    CBHHlpointsArr(0) = circlecenter.ArrayData(0) + stepOff
                ElseIf Trim(FaceName).ToUpperInvariant = "D".ToUpperInvariant Then
                    CBHHlpointsArr(1) = circlecenter.ArrayData(1) + stepOff
                ElseIf Trim(FaceName).ToUpperInvariant = "E".ToUpperInvariant Then
                    CBHHlpointsArr(1) = circlecenter.ArrayData(1) - stepOff
                ElseIf Trim(FaceName).ToUpperInvariant = "F".ToUpperInvariant Then
                    CBHHlpointsArr(1) = circlecenter.ArrayData(1) + stepOff
                End If
                CBHHlpointsArr(3) = CBHAxisVect.ArrayData(0)
                CBHHlpointsArr(4) = CBHAxisVect.ArrayData(1)
                CBHHlpointsArr(5) = CBHAxisVect.ArrayData(2)
                CBHHlpointsArr(6) = TolForRayCast
                PartDoc.ClearSelection2(True)

                Dim RayFaceSel As Boolean = PartDoc.MultiSelectByRay(CBHHlpointsArr, 2, True)
                Dim FoundFaceObject As Face2 = Nothing
                Dim BHFeat As Feature
                If RayFaceSel Then
                    If swSelMgr.GetSelectedObjectCount > 0 Then
                        ' As above, the last face picked by the ray is taken.
                        FoundFaceObject = CType(swSelMgr.GetSelectedObject5(swSelMgr.GetSelectedObjectCount), Face2)
                        If FoundFaceObject IsNot Nothing Then
                            BHFeat = CType(FoundFaceObject.GetFeature, Feature)
                        End If

                        If (BHFeat IsNot Nothing) Then
                            If (BHFeat.GetTypeName.ToUpperInvariant = "Extrusion".ToUpperInvariant) Or (BHFeat.GetTypeName.ToUpperInvariant = "Cut".ToUpperInvariant) Then
                                If BHFeat.GetTypeName.ToUpperInvariant = "Cut".ToUpperInvariant Then
                                    Dim layoutvariables As New LayoutVariables
                                    If layoutvariables.IsStamping(BHFeat) Then
                                        Exit For
                                    End If
                                End If
                            Else
                                Exit For
                            End If
                        Else
                            Exit For
                        End If
                    End If

                End If
                ' A missed ray skips only this cavity.
                If FoundFaceObject Is Nothing Then Continue For
                Dim mathUtility As MathUtility = CType(swApp.GetMathUtility, MathUtility)
                Dim NearestPt As MathPoint = GetNearestPointOnFace(mathUtility, FoundFaceObject, circlecenter.ArrayData(0), circlecenter.ArrayData(1), circlecenter.ArrayData(2))

                If Not isBHCounterBore Then
                    ' The template is read back from its string before its ID, name and footprint
                    ' fields are overwritten.
                    Dim ThroughCCavityStructure As CCavityStructure = CCavityStructure.ReadFromString(ThroughBHList.FirstOrDefault(Function(t) t.ComponentID.ToUpperInvariant.Contains("DRL") = False AndAlso t.ComponentID.ToUpperInvariant.Contains("PLG") = False).GetString)
                    ThroughCCavityStructure.CavityID = GetGUID()
                    ThroughCCavityStructure.FootPrintID = ""
                    ThroughCCavityStructure.IsFootPrint = False
                    ThroughCCavityStructure.PortApplicationName = "BH"
                    ' The port part of the generated ID comes from the collection item, while the
                    ' component part still comes from the cavity passed in.
                    ThroughCCavityStructure.ComponentID = GenerateUniqueBoltHoleID(oCavityStruct.ComponentID, CCavityDataItem.PortApplicationName, isVirtual, PartDoc)

                    Dim CBHThroughBHMindepth As Double = GetDistanceBetweenPoints(circlecenter, NearestPt)

                    SetBHDepthForDrillFromBothEnds(ThroughCCavityStructure, CBHThroughBHMindepth)

                    InsertBoltHoles(ThroughCCavityStructure, FoundFaceObject, NearestPt, ThroughCCavityStructure.ComponentID, isVirtual, 0, 0)
                    CBHCavityStructCollection.Add(ThroughCCavityStructure)

                    CBHPropertyDict.Add(ThroughCCavityStructure.CavityID, TempOCavityDat)
                    Dim CBHPOS As MathPoint = Nothing
                    If TempOCavityDat.CavityCenterModelCord(CBHPOS) Then
                        CBHPosDict.Add(ThroughCCavityStructure.CavityID, CBHPOS)
                    End If
                Else
                    ' Counterbore choice mirrors the single-cavity branch, but the diameter check
                    ' and Free10 come from this collection item.
                    For Each CCStruct As CCavityStructure In CounterBoreColl
                        Dim tempCCstrct As CCavityStructure = CCavityStructure.ReadFromString(CCStruct.GetString)

                        Dim tempDia As String = ""
                        For j As Int16 = 12 To 1 Step -1
                            tempDia = tempCCstrct.GetCircleDia(j)
                            If tempDia.Trim <> "" Then
                                Exit For
                            End If
                        Next

                        ' The comparison uses this item's Circle0Dia, so different items can open
                        ' or close the choice for the same counterbore entry.
                        If MOrificePlug.evaluateCircleDia(tempDia) >= MOrificePlug.evaluateCircleDia(CCavityDataItem.Circle0Dia) Then
                            tempCCstrct = GetPreferredCavityForOppsiteFace(CounterBoreColl, CCavityDataItem.Free10)

                            If tempCCstrct IsNot Nothing Then
                                tempCCstrct.CavityID = GetGUID()
                                tempCCstrct.FootPrintID = ""
                                tempCCstrct.IsFootPrint = False
                                tempCCstrct.PortApplicationName = "BH"
                                tempCCstrct.ComponentID = GenerateUniqueBoltHoleID(oCavityStruct.ComponentID, CCavityDataItem.PortApplicationName, isVirtual, PartDoc)
                                Dim CBHThroughBHMindepth As Double = GetDistanceBetweenPoints(circlecenter, NearestPt)
                                SetBHDepthForDrillFromBothEnds(tempCCstrct, CBHThroughBHMindepth)
                                InsertBoltHoles(tempCCstrct, FoundFaceObject, NearestPt, tempCCstrct.ComponentID, isVirtual, 0, 0)

                                Dim tempCarity0Str2 As String = tempCCstrct.GetString
                                Dim tempCarity0StrCollCavityItem As CCavityStructure = CCavityStructure.ReadFromString(tempCarity0Str2)
                                CBHCavityStructCollection.Add(tempCarity0StrCollCavityItem)

                                CBHPropertyDict.Add(tempCarity0StrCollCavityItem.CavityID, TempOCavityDat)
                                Dim CBHPOS As MathPoint = Nothing
                                If TempOCavityDat.CavityCenterModelCord(CBHPOS) Then
                                    CBHPosDict.Add(tempCarity0StrCollCavityItem.CavityID, CBHPOS)
                                End If
                                tempCarity0StrCollCavityItem = Nothing

                                tempCCstrct = Nothing
                                Exit For
                            End If
                        End If
                    Next
                End If

                ' Pumps the Windows message queue between cavities so SolidWorks and the UI can
                ' process pending work from the insertion before the next ray cast.
                System.Windows.Forms.Application.DoEvents()
                System.Windows.Forms.Application.DoEvents()
                System.Windows.Forms.Application.DoEvents()
                System.Windows.Forms.Application.DoEvents()
                System.Windows.Forms.Application.DoEvents()
                System.Windows.Forms.Application.DoEvents()


            End If
        Next
        ' Constraints are applied only after every hole exists, and only in non-virtual runs;
        ' virtual holes are inserted but never constrained here.
        If CBHCavityStructCollection.Count > 0 Then
            If (isVirtual = False) Then
                For Each oCbhCavityStruct As CCavityStructure In CBHCavityStructCollection
                    ' Graphics updates are switched off before each constraint call and switched
                    ' back on only once, after the loop.
                    PartDoc.ActiveView.EnableGraphicsUpdate = False
                    ConstrainBoltHolWithParentCavityForMirrorFootprint(PartDoc, oCbhCavityStruct, CBHPropertyDict, CBHPosDict)
                Next
            End If
        End If
        ' This runs on every path that reaches the end, including virtual runs and runs with
        ' nothing inserted, so the view is always left updating.
        PartDoc.ActiveView.EnableGraphicsUpdate = True
        CBHCavityStructCollection = Nothing
        ListForCavityDatainFootPrint = Nothing
        BHidList = Nothing
        CBHPropertyDict = Nothing
    End Sub


#End Region

End Class
