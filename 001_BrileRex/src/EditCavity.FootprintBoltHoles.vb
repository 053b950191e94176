' Gathers the bolt holes that belong to a footprint so that they can be turned into cavity
' structures and later deleted along with the footprint's envelope sketches.
' GetAllBoltHolesWhichArePartOfFootprint sorts the footprint features into two caller-owned ByRef
' collections: bolt-hole group features and individual bolt-hole cavity data. It then converts
' both into one CCavityStructs set that carries the parent cavity's alpha and beta angles.
' DeleteBHsAndEnvelope takes those same two collections, so it expects the gathering function to
' have filled them first.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports VESTCavityStructure985
Imports VestLocalization.SharedLanguage
Imports VESTReadCavityData985.Extensions
Imports VESTReadCavityData985.Extensions.classes
Imports VESTEmbossText985
Imports VelviNex
Imports VESTColorCavity985
Imports VESTAssyEnvelope985
Imports FenleVio
Imports VESTVirtualFeature985
Imports VESTCavityGraphics985
Imports VESTORingGroove985
Imports VESTNetColor985
Imports RalvoDor
Imports VESTDRC985
Imports VESTSelect985

Partial Public Class EditCavity

    ''' <summary>
    ''' Returns one structure per active bolt hole, taken from individual features and from faces
    ''' inside bolt-hole groups. Both ByRef collections are appended to and never cleared, so
    ''' entries the caller already put there are processed too.
    ''' </summary>
    Private Function GetAllBoltHolesWhichArePartOfFootprint(ByVal oFpColl As Collection, _
                                                            ByVal oCavityStruct As CCavityStructure, _
                                                            ByVal oPartDoc As ModelDoc2, _
                                                            ByRef BoltHoleGroupCollInFP As Collection,
                                                            ByRef IndividualBoltHoleCollection As Collection) As CCavityStructs

        Dim oCavityStructAdd As CCavityStructure
        Dim oMathCord As MathPoint
        Dim oMathCoordbh As MathPoint

        Try

            Dim vConfNames As Object
            Dim CavColl As Collection = Nothing
            Dim oCavityData As classes.CavityData
            Dim oCavityStructs As New CCavityStructs

            If oFpColl.Count <> 0 Then
                If oFpColl IsNot Nothing Then

                    For Each oFeature As Feature In oFpColl

                        ''CHeck whether the Footprint Feature is a Group -BHGroup? 
                        If oFeature.Name.Contains("BHGroup") Then

                            ' IsSuppressed2 returns one suppression flag per configuration name of
                            ' the active document. Only the last flag is checked, so a group is
                            ' kept when it is unsuppressed in the last listed configuration.
                            vConfNames = oFeature.IsSuppressed2(1, swApp.ActiveDoc.GetConfigurationNames)
                            If vConfNames(UBound(vConfNames)) = False Then

                                BoltHoleGroupCollInFP.Add(oFeature)
                            End If
                        Else
                            oCavityData = New classes.CavityData(swApp, oFeature, oPartDoc, LengthUnit)
                            If oCavityData.PrepareCavityForRead = True Then

                                ' A feature counts as an individual bolt hole only when its type
                                ' is "BH" in any letter case, it is active, and its ID differs
                                ' from the footprint ID. The ID test leaves out the footprint's
                                ' own cavity. VB's non-short-circuit And evaluates all three
                                ' tests.
                                If oCavityData.CavityType.ToUpperInvariant = "BH".ToUpperInvariant And _
                                    Not oCavityData.CavityID = oCavityData.FootPrintID And _
                                    oCavityData.IsActiveCavity = True Then

                                    ' RevCut bolt holes get the parent angles on their cavity data
                                    ' but are not added to IndividualBoltHoleCollection. They
                                    ' therefore do not appear in the result and are not deleted by
                                    ' DeleteBHsAndEnvelope.
                                    If oFeature.GetTypeName.ToUpperInvariant = "RevCut".ToUpperInvariant Then

                                        oCavityData.AngleBeta = oCavityStruct.AngleBeta
                                        oCavityData.AngleAlpha = oCavityStruct.AngleAlpha
                                    Else

                                        IndividualBoltHoleCollection.Add(oCavityData)

                                    End If


                                End If

                            End If

                        End If
                    Next
                    oCavityData = Nothing
                End If

            End If

            If IndividualBoltHoleCollection.Count > 0 Then

                ' Each active cavity is copied into a fresh structure and stamped with the
                ' parent's angles, so all returned holes share the footprint's orientation.
                For Each oCavDat As CavityData In IndividualBoltHoleCollection
                    If oCavDat.IsActiveCavity = True Then
                        oCavityStructAdd = New CCavityStructure
                        oCavDat.CopyDataInStructure(oCavityStructAdd, True)
                        ''assign angle information inside oCAvitystrucure
                        oCavityStructAdd.AngleBeta = oCavityStruct.AngleBeta
                        oCavityStructAdd.AngleAlpha = oCavityStruct.AngleAlpha

                        ' The model-space center is set only when CavityCenterModelCord reports
                        ' success. Otherwise the structure keeps whatever CopyDataInStructure
                        ' wrote.
                        If oCavDat.CavityCenterModelCord(oMathCord) = True Then

                            oCavityStructAdd.SetCavityCenterModelCord(oMathCord)

                        End If

                        oCavityStructs.Add(oCavityStructAdd, "")
                        oCavityStructAdd = Nothing
                    End If

                Next
            End If

            If BoltHoleGroupCollInFP.Count > 0 Then

                For Each oFeat As Feature In BoltHoleGroupCollInFP
                    ' A group feature is expanded into its unique cavity faces, and each face
                    ' builds its own CavityData through the face-based constructor.
                    CavColl = CommonFunctions.GetUniqueCavitiesFaceFromGroupBHFeature(swApp, oFeat)

                    For Each oFaceCav As Face2 In CavColl
                        oCavityData = New classes.CavityData(oFaceCav, swApp, LengthUnit, oPartDoc)

                        If oCavityData.PrepareCavityForRead = True Then
                            If oCavityData.IsActiveCavity = True Then
                                oCavityStructAdd = New CCavityStructure
                                oCavityData.CopyDataInStructure(oCavityStructAdd, True)

                                ''assign angle information inside oCAvitystrucure
                                oCavityStructAdd.AngleBeta = oCavityStruct.AngleBeta
                                oCavityStructAdd.AngleAlpha = oCavityStruct.AngleAlpha

                                If oCavityData.CavityCenterModelCord(oMathCoordbh) = True Then

                                    oCavityStructAdd.SetCavityCenterModelCord(oMathCoordbh)

                                End If

                                oCavityStructs.Add(oCavityStructAdd, "")

                            End If

                        End If
                        oCavityData = Nothing

                    Next


                Next
                oCavityStructAdd = Nothing
            End If
            ' If any step throws, the empty Catch ends the function without a return value, so the
            ' caller receives Nothing instead of a partial set.
            Return oCavityStructs
        Catch ex As Exception

        End Try

    End Function
    ''' <summary>
    ''' Delete Envelope Sketches and Individual Bolt Holes When Tran
    ''' </summary>
    ''' <param name="oLayVar"></param>
    ''' <param name="BoltHoleGroupCollInFP"></param>
    ''' <param name="IndividualBoltHoleCollection"></param>
    ''' <param name="oPartDoc"></param>
    ''' <param name="oParentFeat"></param>
    ''' <remarks></remarks>
    Private Sub DeleteBHsAndEnvelope(oLayVar As classes.LayoutVariables, BoltHoleGroupCollInFP As Collection, IndividualBoltHoleCollection As Collection, oPartDoc As ModelDoc2, oParentFeat As Feature, Optional ByVal isCallfromBH As Boolean = False, Optional ByVal isPRevCut As Boolean = False)

        ' Deletes the group features first, then the envelope sketches unless a flag says
        ' otherwise, and then the individual bolt holes. Any failure is passed up to the caller.
        Try

            If BoltHoleGroupCollInFP.Count > 0 Then

                For Each oFeature As Feature In BoltHoleGroupCollInFP
                    ' The Boolean result of each deletion is ignored, so one failed group does not
                    ' stop the remaining groups from being deleted.
                    If oLayVar.DeleteCavityOrFootPrint(swApp, oPartDoc, oFeature, False, True, False) = True Then

                    End If
                Next
            End If

            'Delete all envelope for BH
            If Not isCallfromBH And Not isPRevCut Then

                Dim oEnv As Sketch
                Dim oEnvelope As Sketch

                ' The two calls differ only in the final flag, which fetches two separate envelope
                ' sketches of the parent feature. Either one may be Nothing.
                oEnv = GetEnvelopeSketch(swApp, oPartDoc, oParentFeat, False)
                oEnvelope = GetEnvelopeSketch(swApp, oPartDoc, oParentFeat, True)
                ' Clearing the selection first ensures that DeleteSelection removes only the
                ' envelope sketches.
                oPartDoc.ClearSelection2(True)
                If oEnv IsNot Nothing Then
                    With CType(oEnv, Entity)
                        ' Select4 with False replaces the selection with this sketch. The second
                        ' sketch uses True so that it is appended, and both go in one delete.
                        .Select4(False, Nothing)
                    End With
                End If
                If oEnvelope IsNot Nothing Then
                    With CType(oEnvelope, Entity)
                        .Select4(True, Nothing)
                    End With
                End If
                oPartDoc.DeleteSelection(False)
            End If

            If IndividualBoltHoleCollection.Count > 0 Then


                For Each oCav As CavityData In IndividualBoltHoleCollection
                    ' Each hole is deleted through its own swFeature in the currently active
                    ' document, not through oPartDoc.
                    If oLayVar.DeleteCavity(swApp, CType(swApp.ActiveDoc, ModelDoc2), oCav.swFeature, True, True, oCav, True) = True Then

                    End If

                Next

            End If


        Catch ex As Exception
            ' A bare Throw rethrows the exception with its original stack trace.
            Throw
        End Try

    End Sub
End Class
