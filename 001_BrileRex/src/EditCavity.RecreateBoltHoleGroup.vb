' Rebuilds the bolt-hole ("BH") cavities of one footprint in a SolidWorks part.
' ReCreateBHGroupToRevNew finds the footprint's parent cavity and reads envelope data from the
' member named BH1 through GetEnvelopeDataOfFootprint. It then deletes the existing bolt holes and
' envelope, recreates each BH cavity from structure data, and redraws the envelope sketch and the
' optional assembly envelope. Feature-tree, graphics and add-to-DB settings are switched off for
' the rebuild and restored at the end or in the catch. GetEnvelopeSketch finds the envelope
' profile sketch that the rebuild tags with an "EID" name and the cavity ID.
#Region "Imports"

Imports System.Runtime.InteropServices
Imports System.Drawing
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.swpublished
Imports SolidWorks.Interop.swcommands
Imports VESTCavityGraphics985.VESTCavityGraphics
Imports VESTCavityStructure985
Imports CavityXSectionControl985
Imports VestLocalization.VestLocalization
Imports VESTNetColor985.ColorFunctions
Imports VESTSelect985.SelectAndCheckEntity
Imports VESTCavityBrowser985

Imports VESTReadCavityData985.Extensions.classes
Imports VESTColorCavity985.VESTColorCavity
Imports VESTMDToolsSettings985.MDToolsSettings
Imports RalvoDor.CheckLock

Imports VESTORingGroove985.ORingGroove
Imports VESTReadCavityData985.Extensions.classes.ReadMdData
Imports VESTEmbossText985
Imports VESTVirtualFeature985.VirtualFeatureHandling
Imports VESTAssyEnvelope985
Imports VESTReadCavityData985.Extensions.classes.CavityUtility
Imports VESTReadCavityData985.Extensions.classes.LayoutVariables
Imports VESTORingGroove985
#End Region

Partial Public Class EditCavity

    ''' <summary>
    ''' Converts oTargetPoint into sketch space with ModelToSketchTransform and returns that
    ''' converted point through oInsertPoint. It then scans the sketch points for the first one
    ''' whose X, Y and Z each differ from it by an amount that, rounded to 5 decimals,
    ''' MOrificePlug.IsTendsToZero accepts. Returns True when oSketchPoint holds a point on exit.
    ''' </summary>
    Public Function GetTargetSketchPoint(ByVal oTargetPoint As SolidWorks.Interop.sldworks.MathPoint, _
                                ByVal swSelectionFpSketch As SolidWorks.Interop.sldworks.Sketch, _
                                ByRef oSketchPoint As SolidWorks.Interop.sldworks.SketchPoint, _
                                ByVal swMathUtil As SolidWorks.Interop.sldworks.MathUtility, _
                                ByRef oInsertPoint As SolidWorks.Interop.sldworks.MathPoint) As Boolean

        Dim oSketchPointsArr As Object()
        Dim dPoint As Double()
        Dim oPoint As SolidWorks.Interop.sldworks.MathPoint
        Dim oTransform As SolidWorks.Interop.sldworks.MathTransform

        ' Three slots, indices 0 to 2, hold X, Y and Z for CreatePoint.
        ReDim dPoint(2)

        oSketchPointsArr = swSelectionFpSketch.GetSketchPoints2()
        oTransform = swSelectionFpSketch.ModelToSketchTransform
        ' oTargetPoint is ByVal, so reassigning it here does not replace the caller's reference;
        ' the converted point reaches the caller only through oInsertPoint.
        oTargetPoint = oTargetPoint.MultiplyTransform(oTransform)
        oInsertPoint = oTargetPoint

        For Each oCurrentPoint As SolidWorks.Interop.sldworks.SketchPoint In oSketchPointsArr
            dPoint(0) = oCurrentPoint.X
            dPoint(1) = oCurrentPoint.Y
            dPoint(2) = oCurrentPoint.Z
            oPoint = swMathUtil.CreatePoint(dPoint)
            ' Example: a difference of 0.000004 rounds to 0.00000 and counts as equal, while
            ' 0.00001 stays nonzero after rounding.
            If (MOrificePlug.IsTendsToZero(Math.Round(oTargetPoint.ArrayData(0) - oPoint.ArrayData(0), 5)) And MOrificePlug.IsTendsToZero(Math.Round(oTargetPoint.ArrayData(1) - oPoint.ArrayData(1), 5)) And MOrificePlug.IsTendsToZero(Math.Round(oTargetPoint.ArrayData(2) - oPoint.ArrayData(2), 5))) Then
                oSketchPoint = oCurrentPoint
                Exit For
            End If
        Next

        If Not oSketchPoint Is Nothing Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' The two flags isCallFromParentBH and isParentRevCut change which delete options are used and
    ''' skip the footprint envelope redraw. isParentRevCut also skips the assembly envelope.
    ''' IsFailedFeature is copied into a module-wide flag for the duration of the BH creation.
    ''' </summary>
    Public Sub ReCreateBHGroupToRevNew(ByVal swApp As SldWorks, ByVal oPartDoc As ModelDoc2, ByVal oCavityData As Object, ByVal oLengthUnit As swLengthUnit_e, Optional ByVal oParentFeat As Feature = Nothing, Optional ByVal IsFailedFeature As Boolean = False, Optional ByVal isCallFromParentBH As Boolean = False, Optional ByVal isParentRevCut As Boolean = False)
        Dim oCavityByRevolution As CavityByRevolution = Nothing
        Dim bUpdatesDisabled As Boolean = False
        Try
            Dim oSelFace As Face = Nothing
            Dim oCenterPoint As MathPoint = Nothing
            Dim oSelCollection As New Collection
            Dim oMainCavityData As CavityData = Nothing
            oCavityByRevolution = New CavityByRevolution(swApp, oPartDoc, oLengthUnit)
            Dim oCavityStructure As CCavityStructure = Nothing
            Dim FootPrintName As String = Nothing
            Dim sNameOfCavity As String = oCavityData.ComponentID
            Dim oLayOutVariables As New LayoutVariables(swApp, oPartDoc)
            Dim BHFeather As Feature = Nothing

            Dim oCavStruct4FpEnvelope As CCavityStructure
            Dim oCavStruct As CCavityStructs = New CCavityStructs()

            'if call for child BH
            'to get main cavity to read metal value via footprint
            If oCavityData.CavityID = oCavityData.FootPrintID Then
                'parent cavity
                oMainCavityData = oCavityData
                ' A cavity whose CavityID equals its FootPrintID is the footprint parent itself,
                ' so its own feature becomes the parent feature.
                oParentFeat = oCavityData.swFeature
            Else
                ' A child cavity finds its parent through GetFootPrintParentCavity unless the
                ' caller supplied one. oMainCavityData is set only when that parent's FootPrintID
                ' equals its CavityID; otherwise it stays Nothing and the envelope redraw below is
                ' skipped.
                If oParentFeat Is Nothing Then
                    If oCavityData.GetFootPrintParentCavity(oParentFeat) Then
                        Dim oCavityObj As New CavityData(swApp, oParentFeat)
                        If oCavityObj.PrepareCavityForRead Then
                            If oCavityObj.FootPrintID = oCavityObj.CavityID Then
                                oMainCavityData = oCavityObj
                            End If
                        End If
                    End If
                Else
                    Dim oCavityObj As New CavityData(swApp, oParentFeat)
                    If oCavityObj.PrepareCavityForRead Then
                        If oCavityObj.FootPrintID = oCavityObj.CavityID Then
                            oMainCavityData = oCavityObj
                        End If
                    End If
                End If
            End If
            ' This one collection of footprint members feeds both the BH1 envelope lookup and the
            ' bolt-hole gathering.
            Dim oColFootPrintCavity As Collection = New Collection
            oCavityData.GetAllCavitiesOfFootprint(oColFootPrintCavity)

            'get envelope data of footprint
            oCavStruct4FpEnvelope = GetEnvelopeDataOfFootprint(oColFootPrintCavity)

            oCavityByRevolution.ReadEmbossText(swApp, oSelCollection, oCavityData, oPartDoc)
            oCavityData.GetCavityFace2(oSelFace)
            oCavityData.CavityCenterModelCord(oCenterPoint)
            ' Leaving here happens before any document setting is changed, so there is nothing to
            ' restore.
            If oSelFace Is Nothing Or (oCenterPoint Is Nothing) Then
                Exit Sub
            End If


            ' The structure is filled from the current cavity and passed to
            ' GetAllBoltHolesWhichArePartOfFootprint together with the footprint members.
            If oCavityStructure Is Nothing Then
                oCavityStructure = New CCavityStructure
                mdlCutOrCopyAndPasteCavity.CopyDataInStructureFromCavity(oCavityData, oCavityStructure, True, False)
                oCavityStructure.FootPrintID = oCavityData.FootPrintID
                oCavityStructure.FPEnvelopeAngle = oCavityData.FPEnvelopeAngle
                oCavityStructure.FaceLocation = oCavityData.FaceLocation
                oCavityStructure.CavityIDMachining = oCavityData.CavityIDMachining
            End If
            ' From here until the restore block, feature-tree and graphics updates are off;
            ' bUpdatesDisabled tells the catch that it must turn them back on.
            oCavityByRevolution.oModelView.SuppressWaitCursorDuringRedraw = False
            oPartDoc.SetAddToDB(True)
            oPartDoc.SetDisplayWhenAdded(False)
            oPartDoc.FeatureManager.EnableFeatureTree = False
            oPartDoc.FeatureManager.EnableFeatureTreeWindow = False
            oCavityByRevolution.oModelView.EnableGraphicsUpdate = False
            bUpdatesDisabled = True
            Dim oEntity As Entity
            oEntity = oSelFace
            oEntity = oEntity.GetSafeEntity
            Dim oSketchPoint As MathPoint = Nothing
            Dim oColCavBodies As Collection = New Collection
            Dim oColRevCavityFeatures As Collection = New Collection

            ' Besides the per-hole structures, this fills oColCavBodies and oColRevCavityFeatures,
            ' which the delete call then consumes.
            oCavStruct = GetAllBoltHolesWhichArePartOfFootprint(oColFootPrintCavity, oCavityStructure, oPartDoc, oColCavBodies, oColRevCavityFeatures)

            'delete BH created which are part of foot print
            If Not isCallFromParentBH And Not isParentRevCut Then
                DeleteBHsAndEnvelope(oLayOutVariables, oColCavBodies, oColRevCavityFeatures, oPartDoc, oParentFeat, False, False)

            Else
                ' Parent-BH and revolve-cut calls pass True for both delete options; all other
                ' calls pass False.
                DeleteBHsAndEnvelope(oLayOutVariables, oColCavBodies, oColRevCavityFeatures, oPartDoc, oParentFeat, True, True)
            End If

            oSelFace = oEntity
            mdlCutOrCopyAndPasteCavity.IsFeatureFailedCutOrCopy = IsFailedFeature
            ' Only entries whose CavityType is "BH" (compared case-insensitively) are rebuilt.
            ' FootPrintName is "Att" + cavity name + "-" + port name; for example "C1" with "BH2"
            ' gives "AttC1-BH2". The Boolean result is ignored, and BHFeather and oSketchPoint are
            ' passed along from one iteration to the next.
            For Cnt = 1 To oCavStruct.Count
                oCavityStructure = oCavStruct.Item(Cnt)
                If oCavityStructure.CavityType.ToUpperInvariant = "BH".ToUpperInvariant Then
                    FootPrintName = "Att" & sNameOfCavity & "-" & oCavityStructure.PortApplicationName
                    oCavityStructure.GetCavityCenterModelCord(oCenterPoint)
                    If CreateChildInclinedCavityFromStructureDataHole(swApp, oPartDoc, oLengthUnit, oSelFace, oCenterPoint, _
                                                                            oCavityStructure, sNameOfCavity, FootPrintName, oMainCavityData, BHFeather, oSketchPoint) Then

                    End If
                End If
            Next
            ' The envelope is redrawn only outside the parent-BH and revolve-cut paths, and only
            ' when BH1 data and the main cavity data were found.
            If Not isCallFromParentBH And Not isParentRevCut Then
                If Not oCavStruct4FpEnvelope Is Nothing AndAlso Not oMainCavityData Is Nothing Then
                    'Create Obh BASE ENVELOPE and add reference of cavity ID 
                    Dim oFeature As Feature
                    Dim oSketch As Sketch
                    Dim objCoords = Nothing
                    Dim oSketchPoint1 As SketchPoint
                    Dim oFpEnvelopeFeat As Feature
                    Dim oMathTransform As MathTransform
                    Dim oSketchPoint11 As SketchPoint
                    Dim i As Short
                    Dim Color(8) As Double
                    Dim sFpCavifyID As String
                    Dim vRes As Object
                    Dim bRes As Boolean
                    Dim oSelMgr As SelectionMgr
                    Dim oSelData As SelectData
                    Dim swEntity As Entity
                    Dim FpBodyName As String = ""

                    ' The parent's first sub-feature is read as a sketch, and its first sketch
                    ' point becomes the anchor that the new envelope sketch is tied to.
                    oFeature = oParentFeat.GetFirstSubFeature
                    oSelMgr = oPartDoc.SelectionManager
                    oSelData = oSelMgr.CreateSelectData
                    oSketch = oFeature.GetSpecificFeature2
                    objCoords = oSketch.GetSketchPoints2
                    oSketchPoint1 = objCoords(0)
                    ' If selecting the saved face or opening the sketch throws, a face is looked
                    ' up by FpBodyName among the existing body's faces, and the sketch is opened
                    ' on that face instead.
                    Try
                        swEntity = oSelFace
                        bRes = swEntity.Select4(False, oSelData)
                        swEntity = Nothing
                        oPartDoc.InsertSketch2(True)
                    Catch ex As Exception
                        vRes = oCavityByRevolution.GetFacesFromExistingBody(oPartDoc)
                        oSelFace = oCavityByRevolution.getBlockFaceByName(vRes, FpBodyName)
                        swEntity = oSelFace
                        bRes = swEntity.Select4(False, oSelData)
                        swEntity = Nothing
                        oPartDoc.InsertSketch2(True)
                    End Try
                    oSketch = oPartDoc.GetActiveSketch2
                    oMathTransform = oSketch.ModelToSketchTransform
                    ' A point is placed at the new sketch's origin; closing the sketch on the next
                    ' line creates the feature that GetLastFeatureAdded returns.
                    oSketchPoint11 = oPartDoc.CreatePoint2(0, 0, 0)
                    oPartDoc.InsertSketch2(True)

                    oFpEnvelopeFeat = oPartDoc.Extension.GetLastFeatureAdded
                    For i = 0 To 8
                        Color(i) = 0
                    Next
                    ' The new sketch feature gets all-zero material property values from the
                    ' nine-element array.
                    oFpEnvelopeFeat.SetMaterialPropertyValues2(Color, 2, "")

                    sFpCavifyID = oMainCavityData.CavityID
                    ' The name "EID-<cavity>-<port>" and the main cavity ID are the keys
                    ' GetEnvelopeSketch later matches on: the first three characters of the name
                    ' and the REFFEATUREID parameter. The result is not acted on.
                    If oCavityByRevolution.AddRefIDToFeature(oFpEnvelopeFeat, "EID" & "-" & sNameOfCavity & "-" & oMainCavityData.PortApplicationName, sFpCavifyID) Then

                    Else

                    End If
                    oPartDoc.EditSketch()
                    oSketch = oPartDoc.GetActiveSketch2()
                    vRes = oSketch.GetSketchPoints()
                    ' The last sketch point is the origin point created above. Making it
                    ' coincident with the parent's first sketch point ties the new sketch to that
                    ' point.
                    oSketchPoint11 = vRes(UBound(vRes))
                    bRes = oSketchPoint11.Select4(False, oSelData)
                    bRes = oSketchPoint1.Select4(True, oSelData)
                    oPartDoc.SketchAddConstraints("sgCOINCIDENT")

                    ' The envelope geometry is drawn from the BH1 structure into the open sketch,
                    ' which the next line closes.
                    CreateEnvelope(oCavStruct4FpEnvelope, oSketchPoint1, oPartDoc, oSelData, FpBodyName)
                    oPartDoc.InsertSketch2(True)
                    oPartDoc.ClearSelection2(True)
                End If
            End If
            ' The assembly envelope is built only when the main cavity's Free9 is non-empty. Any
            ' exception here, including one from a missing oMainCavityData, is absorbed so that
            ' the settings below are still restored.
            Try
                If Not isParentRevCut Then
                    If Not oMainCavityData.Free9 Is Nothing Then
                        If oMainCavityData.Free9 <> "" Then
                            Dim ocavtobereversed As New VESTAssyEnvelope985.CreateEnvelope(swApp, oPartDoc, LengthUnit)
                            If isCallFromParentBH Then
                                ' On the parent-BH path the parent feature is fetched again from
                                ' the document by name rather than using the reference held in
                                ' oParentFeat.
                                ocavtobereversed.CreateEnvelope(oPartDoc.FeatureByName(oParentFeat.Name), oMainCavityData.Free9, True, False)
                            Else
                                ocavtobereversed.CreateEnvelope(oParentFeat, oMainCavityData.Free9, True, False)
                            End If
                            ocavtobereversed = Nothing
                        End If
                    End If
                End If
            Catch ex As Exception
            End Try
            ' Settings are restored in roughly the reverse order they were disabled, and then the
            ' document is unlocked and rebuilt.
            mdlCutOrCopyAndPasteCavity.IsFeatureFailedCutOrCopy = False
            oPartDoc.FeatureManager.EnableFeatureTree = True
            oPartDoc.FeatureManager.EnableFeatureTreeWindow = True
            oCavityByRevolution.oModelView.EnableGraphicsUpdate = True
            oPartDoc.SetDisplayWhenAdded(True)
            oPartDoc.SetAddToDB(False)
            oCavityByRevolution.oModelView.SuppressWaitCursorDuringRedraw = True
            oPartDoc.UnLock()
            oPartDoc.EditRebuild3()

        Catch ex As Exception
            ' The failure path restores the same settings only if they were disabled, and it does
            ' not unlock or rebuild the document.
            If bUpdatesDisabled Then
                mdlCutOrCopyAndPasteCavity.IsFeatureFailedCutOrCopy = False
                oPartDoc.FeatureManager.EnableFeatureTree = True
                oPartDoc.FeatureManager.EnableFeatureTreeWindow = True
                oCavityByRevolution.oModelView.EnableGraphicsUpdate = True
                oPartDoc.SetDisplayWhenAdded(True)
                oPartDoc.SetAddToDB(False)
                oCavityByRevolution.oModelView.SuppressWaitCursorDuringRedraw = True
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Starts from the cavity's selection sketch and scans its children for a ProfileFeature. That
    ''' feature's first sub-feature must carry a REFFEATUREID parameter equal to the cavity ID and a
    ''' name starting with "EID", or with "ENVELOPESKETCHID" when CheckingForOuter is set. Returns
    ''' the first match, or Nothing when none matches or an exception occurs.
    ''' </summary>
    Public Function GetEnvelopeSketch(ByRef oApp As SldWorks, ByRef oPartDoc As ModelDoc2, ByRef oCavToDelete As Feature, Optional ByVal CheckingForOuter As Boolean = False) As Sketch

        Dim oSketch As Sketch
        Dim oFeature As Feature
        Dim oSubFeature As Feature
        Dim oFeatureAttribute As SolidWorks.Interop.sldworks.Attribute
        Dim oParameter As Parameter
        Dim oCavityObj As CavityData
        Dim sCavityID As String

        Try

            oCavityObj = New CavityData(oApp, oCavToDelete, oPartDoc)
            If oCavityObj.PrepareCavityForRead Then
                sCavityID = oCavityObj.CavityID
                If oCavityObj.GetCavitySelectionSketch(oSketch) Then
                    oFeature = oSketch
                End If
            End If

            Dim IsAttName As String
            If Not CheckingForOuter Then
                IsAttName = "EID"
            Else
                IsAttName = "ENVELOPESKETCHID"
            End If

            Dim sFeatureName As String
            Dim oChildren = oFeature.GetChildren
            Dim blnToContinue As Boolean = True
            If Not IsNothing(oChildren) Then
                ' The prefix lengths compared below are 3 and 16, the lengths of "EID" and
                ' "ENVELOPESKETCHID", so only the name's prefix decides the match.
                Dim lEnvFeatCnt As Short = LBound(oChildren)
                ' blnToContinue stops the loop at the first matching child.
                While lEnvFeatCnt <= UBound(oChildren) And blnToContinue
                    oFeature = oChildren(lEnvFeatCnt)
                    If oFeature.GetTypeName = "ProfileFeature" Then
                        oSubFeature = oFeature.GetFirstSubFeature
                        If Not oSubFeature Is Nothing Then
                            oFeatureAttribute = oSubFeature.GetSpecificFeature2()
                            If Not oFeatureAttribute Is Nothing Then
                                oParameter = oFeatureAttribute.GetParameter("REFFEATUREID")
                                If Not oParameter Is Nothing Then
                                    If Not CheckingForOuter Then
                                        sFeatureName = Left(oSubFeature.Name, 3)
                                    Else
                                        sFeatureName = Left(oSubFeature.Name, 16)
                                    End If
                                    If oParameter.GetStringValue() = sCavityID And sFeatureName = IsAttName Then
                                        blnToContinue = False
                                        oSketch = oFeature.GetSpecificFeature2
                                        GetEnvelopeSketch = oSketch
                                    End If
                                End If
                            End If
                        End If
                    End If
                    lEnvFeatCnt += 1
                End While
            End If
            oSketch = Nothing
            oFeature = Nothing
            oSubFeature = Nothing
            oFeatureAttribute = Nothing
            oParameter = Nothing
            oCavityObj = Nothing
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Looks through the footprint members for the first readable cavity whose PortApplicationName
    ''' is "BH1" (compared case-insensitively). It copies that cavity's data into the returned
    ''' structure, which serves as the envelope source for the whole footprint. Returns whatever
    ''' CopyDataInStructure left in the structure, or Nothing when no BH1 member exists or an
    ''' exception occurs.
    ''' </summary>
    Private Function GetEnvelopeDataOfFootprint(ByVal oFpColl As Collection) As CCavityStructure

        Dim oCavStruct4FpEnvelope As CCavityStructure
        Dim oCavityObj As CavityData
        Dim oCavity As Feature
        Try
            'envelope will be read from the BH1 and created for all other BHs
            If oFpColl.Count <> 0 Then
                If Not oFpColl Is Nothing Then
                    For Each oCavity In oFpColl
                        ' Each member is read through the class's swApp rather than an application
                        ' passed in as a parameter.
                        oCavityObj = New CavityData(swApp, oCavity)
                        If oCavityObj.PrepareCavityForRead Then
                            If oCavityObj.PortApplicationName.ToUpperInvariant = "BH1".ToUpperInvariant Then
                                oCavityObj.CopyDataInStructure(oCavStruct4FpEnvelope, True)
                                Exit For
                            End If
                        End If
                    Next
                End If
            End If
            Return oCavStruct4FpEnvelope
        Catch ex As Exception
        End Try
    End Function

End Class
