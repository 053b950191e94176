' Carries bolt holes and their attached O-rings and undercuts through revolve-based cavity work:
' it ties each bolt hole's sketch to its opposite-face cavity, finds bolt hole features or cavity
' data for a footprint, picks unused "-MBolt" component IDs, halves drill depths for holes drilled
' from both ends, and inserts bolt holes as real or virtual features. During a replace,
' PopulateFPDataReplaceForRevolve copies a footprint's cavities into structures and fills O-ring
' and undercut dictionaries. InsertOringAndUndercutInReplaceIfReplacingCavityisNotFP later passes
' those dictionaries to InsertOptionalOringsAndUndercutsInReplace, which looks them up by cavity
' ID. The methods share class state such as partDoc, swApp, LengthUnit, oModelView and the
' selection fields. Several of them catch and discard every exception, so a failure ends the step
' without any message.
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.sldworks
Imports VESTSelect985.SelectPropMgr
Imports VESTCavityBrowser985
Imports System.Windows.Forms
Imports VESTReadCavityData985.Extensions.classes
Imports System.Collections.Generic
Imports VESTCavityStructure985
Imports IxmeMex.DataBaseClasses
Imports VelviNex
Imports System.Linq
Imports RalvoDor
Imports VestLocalization
Imports VESTCavityGraphics985.CavityGraphics
Imports FenleVio
Imports VESTCavityGraphics985
Imports VESTVirtualFeature985
Imports VESTCavityStructure985.CavityStructure
Imports FenleVio.CreateSlot

Partial Public Class CavityByRevolution

    ''' <summary>
    ''' Adds a coincident relation between the first sketch point of a bolt hole's own selection
    ''' sketch and the point that marks the bolt hole center in the opposite-face cavity's sketch.
    ''' If any step fails, nothing is constrained.
    ''' </summary>
    Private Sub ConstrainBoltHolWithParentCavityForMirrorFootprint(ByVal swPartDoc As ModelDoc2, _
                                                           ByVal BoltHoleFeature As CCavityStructure, _
                                                    ByVal BoltHoleOppositeFaceMap As Dictionary(Of String, CavityData), _
                                                            ByVal BoltHolePointsData As Dictionary(Of String, MathPoint))
        Try
            ' The feature is found by the name "ComponentID-PortApplicationName" through a
            ' late-bound call on the document.
            Dim BoltHoleFeatureObj As Feature = CObj(swPartDoc).FeatureByName(String.Concat(BoltHoleFeature.ComponentID, "-", BoltHoleFeature.PortApplicationName))
            ' If the map has no entry for this CavityID, the indexer throws and the Catch below
            ' ends the method quietly.
            Dim oppositeCavData As CavityData = BoltHoleOppositeFaceMap(BoltHoleFeature.CavityID)

            If oppositeCavData.PrepareCavityForRead = True Then
                Dim boltHoleCavity As New CavityData(swApp, BoltHoleFeatureObj, swPartDoc, LengthUnit)
                If boltHoleCavity.PrepareCavityForRead = True Then
                    ''Calculating Axis of Moiton of BoltHole
                    Dim boltHoleSketch As Sketch = Nothing
                    Dim boltHoleCenterInSketch As MathPoint = Nothing
                    Dim transBoltHole As MathTransform
                    ' Whatever the variable names say, the sketch searched for the center belongs
                    ' to the opposite-face cavity, and the center is read in model coordinates.
                    oppositeCavData.GetCavitySelectionSketch(boltHoleSketch)
                    transBoltHole = boltHoleSketch.ModelToSketchTransform
                    oppositeCavData.CavityCenterModelCord(boltHoleCenterInSketch)
                    ''Somehow BH centers are getting deleted, so we need to regenerate it from the point data which was picked before creating BHs.
                    If boltHoleCenterInSketch Is Nothing Then
                        ' Falls back to the point recorded for this CavityID when the bolt holes
                        ' were placed, so a missing center still gives a point to match.
                        boltHoleCenterInSketch = BoltHolePointsData(BoltHoleFeature.CavityID)
                    End If
                    ' SketchPoint X/Y/Z are in sketch space, so the model-space center must pass
                    ' through ModelToSketchTransform before the tolerance comparison below.
                    boltHoleCenterInSketch = boltHoleCenterInSketch.MultiplyTransform(transBoltHole)

                    ''Finding Coinciding point selected in sketch of BoltHole
                    Dim arBoltHoleSketchPts As Object = boltHoleSketch.GetSketchPoints()
                    Dim ipoints As Int16
                    Dim boHoleCenter As SketchPoint = Nothing
                    Dim bCenterFound As Boolean = False
                    ' Each coordinate is compared with IsTendsToZero rather than exact equality,
                    ' because transformed values carry rounding error.
                    For ipoints = 0 To UBound(arBoltHoleSketchPts)
                        boHoleCenter = arBoltHoleSketchPts(ipoints)
                        ''Comparing with the center of BoltHole
                        If (IsTendsToZero(boltHoleCenterInSketch.ArrayData(0) - boHoleCenter.X) And _
                                   IsTendsToZero(boltHoleCenterInSketch.ArrayData(1) - boHoleCenter.Y) And _
                                   IsTendsToZero(boltHoleCenterInSketch.ArrayData(2) - boHoleCenter.Z)) _
                                     Then
                            ' Pushing the counter past the upper bound ends the loop and keeps
                            ' boHoleCenter on the matching point. If nothing matches, the
                            ' constraint is skipped.
                            bCenterFound = True
                            ipoints = UBound(arBoltHoleSketchPts) + 1
                        End If
                    Next

                    transBoltHole = Nothing
                    ' With no matching point there is nothing to constrain, so the method returns
                    ' before it selects or edits anything.
                    If Not bCenterFound Then
                        Return
                    End If

                    Dim oppositeCavitySketch As Sketch = Nothing
                    ' The sketch that gets edited is the bolt hole feature's own selection sketch,
                    ' not the one searched above.
                    boltHoleCavity.GetCavitySelectionSketch(oppositeCavitySketch)
                    Dim arpoints As Object = oppositeCavitySketch.GetSketchPoints()

                    ' Only the first point of this sketch is used as the partner in the coincident
                    ' relation.
                    Dim spCounterBored As SketchPoint = arpoints(0)


                    ''Select the sketch first
                    otempFeat = oppositeCavitySketch
                    ' Selecting the sketch feature first lets EditSketch open this sketch, not
                    ' whatever was active before.
                    otempFeat.Select2(False, 0)

                    ''Edit the Parent feature's sketch
                    swPartDoc.EditSketch()
                    swSelData = swSelMgr.CreateSelectData

                    ' Select4 with False clears the selection before adding the first point; the
                    ' center point is then appended with True, so exactly two points are selected
                    ' when the relation is added.
                    spCounterBored.Select4(False, swSelData)

                    ''Do the same for the feature point
                    boHoleCenter.Select4(True, swSelData)

                    ' The coincident relation applies to the two points currently selected, so the
                    ' two selections above must come first.
                    swPartDoc.SketchAddConstraints("sgCOINCIDENT")
                End If
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' In normal mode, returns the names of unsuppressed RevCut or AdvHoleWzd features whose name
    ''' contains "BHGroup". In virtual mode, the returned list stays empty and matching cavities are
    ''' appended to BHCavList instead, so the caller must pass a list that is not Nothing.
    ''' </summary>
    Private Function GetBHListForGivenFootPrintID(ByVal oApp As SldWorks, ByVal oPartDoc As ModelDoc2, ByVal LengthUnit As swLengthUnit_e, _
                                                        ByVal FootPrintID As String, ByRef BHCavList As List(Of CavityData), Optional ByVal isVirtual As Boolean = False) As List(Of String)

        Dim BHFeatureList As New List(Of String)


        Dim configArr As Object
        ' All configuration names are passed to IsSuppressed2, which returns one suppression flag
        ' per name.
        configArr = oPartDoc.GetConfigurationNames
        Dim vFeatures = oPartDoc.FeatureManager.GetFeatures(True)
        Dim vfeat As Feature
        Dim CavObject As CavityData

        For Each vfeat In vFeatures
            If isVirtual = False Then
                If vfeat.GetTypeName.ToLowerInvariant = "RevCut".ToLowerInvariant Or vfeat.GetTypeName.ToUpperInvariant = "AdvHoleWzd".ToUpperInvariant Then
                    Dim suppre As Object
                    suppre = vfeat.IsSuppressed2(swInConfigurationOpts_e.swInThisConfiguration, configArr)
                    ' Only the last flag in the returned array decides whether the feature counts
                    ' as unsuppressed.
                    If suppre(UBound(suppre)) <> True Then
                        If vfeat.Name.Contains("BHGroup") Then
                            BHFeatureList.Add(vfeat.Name)
                        End If
                    End If


                End If
            Else

                ' Virtual bolt holes are body or profile features, not cut features, so a
                ' different set of type names is matched here.
                If vfeat.GetTypeName.ToUpperInvariant = "Basebody".ToUpperInvariant Or vfeat.GetTypeName.ToUpperInvariant = "ProfileFeature".ToUpperInvariant Then
                    If vfeat IsNot Nothing Then
                        CavObject = New CavityData(oApp, vfeat, oPartDoc, LengthUnit)
                        If CavObject.PrepareCavityForRead = True Then
                            ' A cavity qualifies only if it is a footprint of type BH whose
                            ' FootPrintID matches the requested one, compared without regard to
                            ' case.
                            If CavObject.IsFootPrint = True And CavObject.CavityType.ToUpperInvariant = "BH".ToUpperInvariant And CavObject.FootPrintID.ToUpperInvariant = FootPrintID.ToUpperInvariant Then
                                BHCavList.Add(CavObject)
                            End If
                        End If
                    End If
                End If
            End If
        Next

        vFeatures = Nothing
        GetBHListForGivenFootPrintID = BHFeatureList
        vfeat = Nothing
        CavObject = Nothing
    End Function

    ''' <summary>
    ''' Builds "CompID-MBolt" and appends the first counter from 1 upward whose name is not already
    ''' a feature name. For example, with CompID "C1" and "C1-MBolt1" present, the result is
    ''' "C1-MBolt2". Returns "" if reading the feature names throws.
    ''' </summary>
    Private Function GenerateUniqueBoltHoleID(ByVal CompID As String, _
                                                ByVal BHCompID As String, _
                                                    ByVal isVirtual As Boolean, _
                                                        ByVal partDoc As ModelDoc2) As String
        Try
            Dim arrFeatNames() As String
            arrFeatNames = partDoc.FeatureManager.FeatureStatistics.FeatureNames
            Dim bolID As String
            ''If MBolt with same ComponentID exists then we need to generate new component id
            bolID = String.Format("{0}-MBolt", CompID)
            Dim bolIDCnt As Integer = 1
            If isVirtual Then
                ' Virtual footprints are checked with the local helper below; real ones use the
                ' shared check in EnumAndConst.
                While CheckDuplicateCompIDForMirrorFP(arrFeatNames, String.Format("{0}{1}", bolID, bolIDCnt))
                    bolIDCnt = bolIDCnt + 1
                End While
            Else
                While EnumAndConst.CheckDuplicateCompID(arrFeatNames, String.Format("{0}{1}", bolID, bolIDCnt))
                    bolIDCnt = bolIDCnt + 1
                End While
            End If

            Return String.Format("{0}{1}", bolID, bolIDCnt)
        Catch ex As Exception
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Returns True when any feature name equals the candidate, ignoring case and the candidate's
    ''' surrounding spaces.
    ''' </summary>
    Public Function CheckDuplicateCompIDForMirrorFP(ByVal strFeatNames() As String, _
                                       ByVal strCompId As String) As Boolean
        Dim i As Integer
        Dim bDuplicaterFound As Boolean = False
        Dim strComp As String
        ' Only the candidate is trimmed, so a feature name with padding will not match.
        strCompId = Trim(strCompId)
        Try

            ' A Nothing array makes LBound throw inside the Try, which is caught, so the result is
            ' False.
            For i = LBound(strFeatNames) To UBound(strFeatNames)
                strComp = CStr(strFeatNames(i))
                If strComp.ToUpperInvariant = strCompId.ToUpperInvariant Then
                    bDuplicaterFound = True
                    Exit For
                End If
            Next i

        Catch ex As Exception
        End Try
        If bDuplicaterFound Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' For a BH structure, sets the depth of the highest-index circle that has a diameter to half
    ''' of DepthToSet plus a small margin. Two drills of that depth from opposite ends then overlap
    ''' by twice the margin.
    ''' </summary>
    Private Sub SetBHDepthForDrillFromBothEnds(ByRef oCavStructure As CCavityStructure, ByVal DepthToSet As Double)
        ' The margin is 0.01 in the default unit and 0.0004 when the document uses inches.
        Dim dTolerance As Double = 0.005 * 2
        If LengthUnit = swLengthUnit_e.swINCHES Then
            dTolerance = 0.0002 * 2
        End If
        Dim dValOld As Double
        Dim dValNew As Double
        Dim iActualCircleDepthIndex As Integer

        ''Fetching the index of the last defined circle to set the depth for partial drills.
        If oCavStructure.CavityType.Trim.Equals("BH", StringComparison.OrdinalIgnoreCase) Then
            Dim oUtility As Utility
            ' Circle slots are scanned from 12 down to 0, so the last defined circle is the one
            ' found.
            Dim iCircleStructStartIndex As Integer = 12
            While iCircleStructStartIndex >= 0
                If oCavStructure.GetCircleDia(CShort(iCircleStructStartIndex)) <> "" Then
                    dValOld = EvaluateToDoubleT(oCavStructure.GetCircleDia(CType(iCircleStructStartIndex, Int16)))
                    dValNew = EvaluateToDoubleT(oCavStructure.GetCircleDepth(CShort(iCircleStructStartIndex)))
                    ' If no slot has a diameter, the loop ends without setting this index, so it
                    ' stays 0 and the depth is written to circle 0.
                    iActualCircleDepthIndex = iCircleStructStartIndex
                    Exit While
                Else
                    iCircleStructStartIndex -= 1
                End If
            End While

            oUtility = New Utility()
            ' DepthToSet arrives in internal units and is converted to the document unit before it
            ' is halved.
            DepthToSet = oUtility.GetValueFromInternalUnit(DepthToSet, LengthUnit)
            ' Example in millimetres: a converted depth of 40 gives 40 / 2 + 0.01 = 20.01.
            dValNew = (DepthToSet / 2) + dTolerance
            oUtility = Nothing
            oCavStructure.SetCircleDepth(iActualCircleDepthIndex, CStr(dValNew))

        End If

    End Sub

    ''' <summary>
    ''' Places one bolt hole on the given face at the given point, either as a virtual footprint
    ''' cavity or as a real feature built from the structure data. A missing face or point shows a
    ''' message and changes nothing.
    ''' </summary>
    Private Sub InsertBoltHoles(ByVal oBHStructure As CCavityStructure, _
                            ByRef oface As Face2, _
                            ByRef oPoint As MathPoint, _
                            ByVal ComponentID As String, _
                            ByVal isVirtual As Boolean, _
                    Optional ByRef dAngleBeta As Double = 0.0, _
                    Optional ByRef dAngleAlpha As Double = 0.0)

        If oface Is Nothing Then
            MsgBox(resManager.GetString("NoFaceSelected"), MsgBoxStyle.Critical, "MDTools")
            Return
        End If
        If oPoint Is Nothing Then
            MsgBox(resManager.GetString("NoPointSelected"), MsgBoxStyle.Critical, "MDTools")
            Return
        End If


        Dim ComponentPort As String
        If isVirtual Then
            ' The virtual path stamps the component ID on the structure before the footprint reads
            ' it.
            oBHStructure.ComponentID = ComponentID
            Dim VirtualFp As VirtualFootprint
            VirtualFp = New VirtualFootprint(swApp, partDoc, LengthUnit, oBHStructure, Nothing)
            VirtualFp.ComponetID = ComponentID
            VirtualFp.InsertCavity(oface, oPoint, 0, True, True)
            VirtualFp = Nothing
            oBHStructure = Nothing
        Else

            ' Locks the document and turns off the feature tree, its window and graphics updates
            ' while the hole is built; both exit paths below turn the same settings back on.
            partDoc.Lock()
            Dim oFeatMgr As FeatureManager
            oFeatMgr = partDoc.FeatureManager
            oModelView.SuppressWaitCursorDuringRedraw = False
            ' SetAddToDB(True) adds sketch entities directly to the database without snapping or
            ' inference, and SetDisplayWhenAdded(False) hides them until they are restored.
            partDoc.SetAddToDB(True)
            partDoc.SetDisplayWhenAdded(False)
            oFeatMgr.EnableFeatureTree = False
            oFeatMgr.EnableFeatureTreeWindow = False
            oModelView.EnableGraphicsUpdate = False
            CreateAxisPlanes()
            ' For example, ComponentID "C1" and port application name "P" give the port name
            ' "AttC1-P".
            ComponentPort = "Att" & ComponentID & "-" & oBHStructure.PortApplicationName
            ' On failure, the editing state is restored the same way as on success, and the method
            ' returns early.
            If CreateCavityFromStructureDataHole(oface, oPoint, oBHStructure, ComponentID, ComponentPort, Nothing, False, Nothing, "", False, False) = False Then
                oFeatMgr.EnableFeatureTree = True
                oFeatMgr.EnableFeatureTreeWindow = True
                oModelView.EnableGraphicsUpdate = True
                partDoc.SetDisplayWhenAdded(True)
                partDoc.SetAddToDB(False)
                oModelView.SuppressWaitCursorDuringRedraw = True
                partDoc.UnLock()
                Return
            End If

            partDoc.SetDisplayWhenAdded(True)
            partDoc.SetAddToDB(False)
            oFeatMgr.EnableFeatureTree = True
            oFeatMgr.EnableFeatureTreeWindow = True
            oModelView.EnableGraphicsUpdate = True
            oModelView.SuppressWaitCursorDuringRedraw = True
            partDoc.UnLock()
            oFeatMgr = Nothing
            oBHStructure = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Returns the first structure whose CavityName equals the given name (the comparison is
    ''' case-sensitive), or Nothing when there is no collection or no match.
    ''' </summary>
    Private Function GetPreferredCavityForOppsiteFace(ByVal oCounterBoreColl As CCavityStructs, ByVal oCBCavityName As String) As CCavityStructure
        If oCounterBoreColl IsNot Nothing Then
            Dim oPreferredCav As CCavityStructure = oCounterBoreColl. _
            Cast(Of CCavityStructure).FirstOrDefault(Function(s) s.CavityName = oCBCavityName)

            Return oPreferredCav
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Rebuilds oCavityStructColl with a structure for each cavity of oCavity's footprint. A
    ''' BHGroup feature adds one structure per unique face. While doing so, it collects the O-rings
    ''' and undercuts of non-BH cavities into the two dictionaries for later re-insertion.
    ''' </summary>
    Private Sub PopulateFPDataReplaceForRevolve(ByVal swApp As SldWorks, _
                                             ByVal partDoc As ModelDoc2, _
                                             ByVal oCavity As CavityData, _
                                               ByRef oCavityStructColl As CCavityStructs, _
                                               ByVal LengthUnit As swLengthUnit_e, _
                                        ByVal OringData As Dictionary(Of String, List(Of CORing)), _
                                        ByVal UndercutData As Dictionary(Of String, List(Of CUnderCut)), _
                                        Optional ByVal IncludeParentOring As Boolean = False, _
                                        Optional ByVal IncludeParent As Boolean = True, _
                                        Optional ByVal IsChangeGuid As Boolean = False)


        ' The caller's collection is replaced, not appended to, so earlier contents are lost.
        oCavityStructColl = Nothing
        oCavityStructColl = New CCavityStructs
        Dim strFpId As String
        strFpId = oCavity.FootPrintID

        Dim oCavColl As Microsoft.VisualBasic.Collection
        oCavColl = New Microsoft.VisualBasic.Collection
        oCavity.GetAllCavitiesOfFootprint(oCavColl)
        Dim oCav As Feature
        For Each oCav In oCavColl
            ' A grouped bolt hole feature can hold several holes, so it is split into one cavity
            ' per unique face when possible.
            If oCav.Name.Contains("BHGroup") Then
                Dim sCavfaceColl As Microsoft.VisualBasic.Collection
                sCavfaceColl = New Microsoft.VisualBasic.Collection
                sCavfaceColl = GetUniqueCavitiesFaceFromGroupBHFeature(swApp, oCav)
                ' When no face collection comes back, the group feature is read as a single
                ' cavity.
                If sCavfaceColl Is Nothing Then
                    Dim oCavDat As CavityData
                    oCavDat = New CavityData(swApp, oCav, partDoc, LengthUnit)
                    If oCavDat.PrepareCavityForRead Then
                        ' Keeps cavities of this footprint only; the parent, whose CavityID equals
                        ' the footprint ID, is kept only when IncludeParent is True. This
                        ' comparison is case-sensitive.
                        If oCavDat.FootPrintID = strFpId And (oCavDat.CavityID <> strFpId Or IncludeParent = True) Then
                            Dim oCavStruct As New CCavityStructure
                            oCavDat.CopyDataInStructure(oCavStruct, True)

                            If IsChangeGuid Then
                                ' A fresh GUID gives the copied structure its own identity,
                                ' separate from the cavity it was read from.
                                oCavStruct.CavityID = GetGUID()
                            End If

                            oCavStruct.FootPrintID = strFpId
                            ' Free7 holds the active state as the text "True" or "False".
                            oCavStruct.Free7 = oCavDat.IsActiveCavity.ToString
                            oCavityStructColl.Add(oCavStruct, "")

                            oCavStruct = Nothing

                        End If

                    End If
                Else
                    Dim sface As Face2

                    For Each sface In sCavfaceColl
                        Dim oCavDat As CavityData

                        ' Each face is read with the face-based constructor, so every hole in the
                        ' group becomes its own structure.
                        oCavDat = New CavityData(sface, swApp, LengthUnit, partDoc)
                        If oCavDat.PrepareCavityForRead Then
                            If oCavDat.FootPrintID = strFpId And (oCavDat.CavityID <> strFpId Or IncludeParent = True) Then
                                Dim oCavStruct As New CCavityStructure
                                oCavDat.CopyDataInStructure(oCavStruct, True)
                                If IsChangeGuid Then
                                    oCavStruct.CavityID = GetGUID()
                                End If

                                oCavStruct.FootPrintID = strFpId
                                oCavStruct.Free7 = oCavDat.IsActiveCavity.ToString
                                oCavityStructColl.Add(oCavStruct, "")

                                oCavStruct = Nothing

                            End If

                        End If
                        oCavDat = Nothing
                    Next

                End If
            Else
                Dim oCavDat As CavityData
                oCavDat = New CavityData(swApp, oCav, partDoc, LengthUnit)
                If oCavDat.PrepareCavityForRead Then
                    If oCavDat.FootPrintID = strFpId And (oCavDat.CavityID <> strFpId Or IncludeParent = True) Then
                        Dim oCavStruct As New CCavityStructure
                        oCavDat.CopyDataInStructure(oCavStruct, True)

                        If IsChangeGuid Then
                            oCavStruct.CavityID = GetGUID()
                        End If

                        oCavStruct.FootPrintID = strFpId
                        oCavStruct.Free7 = oCavDat.IsActiveCavity.ToString
                        oCavityStructColl.Add(oCavStruct, "")

                        ' Collects O-rings and undercuts only for cavities that are neither the
                        ' passed-in cavity nor bolt holes, comparing IDs without regard to case.
                        If oCavDat.CavityID.ToUpperInvariant <> oCavity.CavityID.ToUpperInvariant AndAlso oCavDat.CavityType.ToUpperInvariant <> "BH".ToUpperInvariant Then
                            ''We are not creating Oring on parent cavity in case of replace for revolve
                            ''So we need to copy Oring for parent cavity only if parent of BH is part of replace. 
                            ''i.e we are not just replacing BHs and structure was already copied in oCavity object
                            oCavDat.CollectWELRITOManifoldOringObjects(swApp, OringData)
                            oCavDat.CollectWELRITOManifoldUndercutObjects(swApp, UndercutData)

                        End If

                        oCavStruct = Nothing

                    ElseIf IncludeParentOring AndAlso oCavDat.CavityID.ToUpperInvariant = strFpId.ToUpperInvariant _
                        AndAlso oCavDat.CavityType.ToUpperInvariant <> "BH".ToUpperInvariant Then

                        ' This branch is reached only when the cavity failed the filter above, for
                        ' example the parent when IncludeParent is False. It collects only for the
                        ' parent, and only if IncludeParentOring is set.
                        oCavDat.CollectWELRITOManifoldOringObjects(swApp, OringData)
                        oCavDat.CollectWELRITOManifoldUndercutObjects(swApp, UndercutData)

                    End If
                End If
                oCavDat = Nothing
            End If

        Next
        oCav = Nothing
    End Sub


    ''' <summary>
    ''' Finds the new feature by the name built from strComponentFootprintID and the port
    ''' application name. It then adds the optional O-rings and undercuts from the dictionaries,
    ''' followed by the mandatory ones from the structure.
    ''' </summary>
    Private Sub InsertOringAndUndercutInReplaceIfReplacingCavityisNotFP(ByVal ReplacingCavityWithoutFP As CCavityStructure, _
                                         ByVal OringData As Dictionary(Of String, List(Of CORing)), _
                                         ByVal UndercutData As Dictionary(Of String, List(Of CUnderCut)))

        Try
            Dim oNewCavityFeat As Feature = CObj(partDoc).FeatureByName(String.Concat(strComponentFootprintID, "-", ReplacingCavityWithoutFP.PortApplicationName))

            ' Both calls share one Try, so an exception from the optional insertion also skips the
            ' mandatory one.
            InsertOptionalOringsAndUndercutsInReplace(OringData, UndercutData, oNewCavityFeat)

            InsertMandatoryOringAndUndercutInReplace(oNewCavityFeat, ReplacingCavityWithoutFP)

            oNewCavityFeat = Nothing

        Catch ex As Exception
        End Try
     
    End Sub

    ''' <summary>
    ''' For each non-bolt-hole cavity of the footprint that the feature belongs to, re-creates the
    ''' O-rings and undercuts stored under that cavity's ID. Both dictionaries must already be
    ''' filled, as PopulateFPDataReplaceForRevolve does.
    ''' </summary>
    Private Sub InsertOptionalOringsAndUndercutsInReplace(ByVal OringData As Dictionary(Of String, List(Of CORing)), _
                                                         ByVal UndercutData As Dictionary(Of String, List(Of CUnderCut)), _
                                                                    ByVal oCavity As Feature)
        Dim oCavColl As Microsoft.VisualBasic.Collection = Nothing
        Dim oCavData As CavityData = Nothing
        Dim oLayoutVariables As LayoutVariables = Nothing
        Dim oListOring As List(Of CORing) = Nothing
        Dim oListUndercut As List(Of CUnderCut) = Nothing
        Dim IsSeparateIDForOring As Boolean
        Try
            ' With both dictionaries empty there is nothing to create; a Nothing dictionary throws
            ' here and is caught by the outer Try.
            If OringData.Count = 0 AndAlso UndercutData.Count = 0 Then
                Exit Sub
            End If
            oCavColl = New Microsoft.VisualBasic.Collection
            oCavData = New CavityData(swApp, oCavity, partDoc, LengthUnit)
            oLayoutVariables = New LayoutVariables(swApp, swApp.ActiveDoc)
            ' The separate-ID setting comes from the layout variables of the active document and
            ' is passed to every O-ring creation.
            IsSeparateIDForOring = oLayoutVariables.IsSeparateIDForOring

            oLayoutVariables = Nothing

            If oCavData.PrepareCavityForRead Then
                ' Only a footprint feature has child cavities to walk; any other feature leaves
                ' the method without changes.
                If oCavData.IsFootPrint Then
                    oCavData.GetAllCavitiesOfFootprint(oCavColl)
                    If oCavColl.Count > 0 Then
                        Dim oCav As Feature
                        For Each oCav In oCavColl
                            ' Grouped bolt hole features are skipped, and single cavities of type
                            ' BH are filtered out below.
                            If oCav.Name.Contains("BHGroup") Then
                            Else
                                oListOring = Nothing
                                oListUndercut = Nothing
                                Dim oCavStruct As CavityData = New CavityData(swApp, oCav, partDoc, LengthUnit)
                                If oCavStruct.PrepareCavityForRead Then
                                    If oCavStruct.CavityType.ToUpperInvariant <> "BH".ToUpperInvariant Then

                                        If OringData.TryGetValue(oCavStruct.CavityID, oListOring) AndAlso oListOring IsNot Nothing Then

                                            ' Each creation has its own Try, so a failure on one
                                            ' cavity does not stop the others.
                                            Try
                                                CreateOringsAttachedToThisCavity(oListOring, oCavStruct, IsSeparateIDForOring)

                                            Catch ex As Exception

                                            End Try

                                        End If

                                        If UndercutData.TryGetValue(oCavStruct.CavityID, oListUndercut) AndAlso oListUndercut IsNot Nothing Then
                                            Try
                                                CreateUndercutsAttachedToThisCavity(oListUndercut, oCavStruct)
                                            Catch ex As Exception

                                            End Try
                                        End If

                                    End If
                                End If

                            End If
                        Next

                    End If
                End If
            End If
        Catch ex As Exception

        Finally
            ' References are released in Finally, so they are cleared on both the normal and the
            ' exception path.
            oCavColl = Nothing
            oCavData = Nothing
            oListOring = Nothing
            oListUndercut = Nothing
        End Try
     
    End Sub


End Class
