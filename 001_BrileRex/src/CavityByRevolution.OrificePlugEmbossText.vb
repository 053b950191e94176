' Reads emboss-text attributes in a SolidWorks part to pair each text sketch with a cavity ID, and
' then ties those stamping sketches to their cavities in the feature tree. Both reader methods
' follow the same path. They go from an attribute feature to its owner sketch, then to that
' sketch's text segments. A segment matches when its ID equals VESTPARAM_1, and VESTPARAM_2 then
' supplies the cavity ID. Matches go into a dictionary keyed by sketch name.
' ConstrainStampingWithCavity then works through the AttachedStampings name-to-GUID pairs: it
' either records sketch IDs on a virtual cavity or builds constraints and reorders features, with
' tree and graphics updates switched off until its Finally block. Most errors are caught and
' ignored, so one bad item leaves the rest running.
Imports VestLocalization
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports VESTReadCavityData985
Imports VESTReadCavityData985.Extensions.classes
Imports VESTEmbossText985
Imports FenleVio
Imports VelviNex
Imports VESTORingGroove985
Imports VESTCavityStructure985
Partial Public Class CavityByRevolution


    ''' <summary>
    ''' Checks one attribute feature, named by oAttributeName, and adds sketch name to cavity ID to
    ''' AttachedEmbossTextColl when a text segment in the attribute's sketch matches VESTPARAM_1 and
    ''' VESTPARAM_2 equals OrificePlugCavity.CavityID. An entry is added only when oCavFeat is not
    ''' Nothing. oCavFeat is never read otherwise.
    ''' </summary>
    Private Sub ReadEmbossTextOrificePlug(ByRef AttachedEmbossTextColl As Dictionary(Of String, String), ByVal oPartDoc As ModelDoc2, _
                         ByVal oAttributeName As String, ByVal oCavFeat As Feature, Optional ByVal OrificePlugCavity As Cavity = Nothing)
        Dim oAttribute As SolidWorks.Interop.sldworks.Attribute
        Dim oFeature As Feature
        Dim swSketch As Sketch
        Dim swSketchSegment As SketchSegment
        Dim swFeat As Feature
        Dim swParam As Parameter
        Dim tmpFeat, childF As Feature
        Dim oSketchName As String
        Dim vSketchSegs As Object
        Dim attObjectId As Object
        Dim s As Integer
        Dim val1 As String
        Dim swLayoutVariables As New LayoutVariables(swApp, oPartDoc)
        Dim txt As String
        Dim totEmbText As Short
        Dim osketchSegmentType As Object
        Dim nSketchSegmentType As Short
        Dim osketchSegNum As Object

        ' With zero embossings in the part, the whole lookup is skipped and the dictionary is left
        ' as it came in.
        totEmbText = GetNumberOfEmbossings(oPartDoc)
        If totEmbText > 0 Then
            Try
                ' If no feature has this name, oFeature is Nothing and the method ends without
                ' adding anything.
                oFeature = oPartDoc.FeatureByName(oAttributeName)
                If Not oFeature Is Nothing Then
                    ' The attribute object is kept for its parameters before oFeature is replaced
                    ' by the owner feature, the one the attribute is attached to.
                    oAttribute = oFeature.GetSpecificFeature2
                    oFeature = oFeature.GetOwnerFeature
                    Dim parents As Object
                    parents = oFeature.GetParents
                    '--------note the parent feature
                    If Not IsNothing(parents) Then
                        swFeat = oFeature
                        ' Only an owner of type ProfileFeature, a sketch, is searched; any other
                        ' owner type adds nothing.
                        If swFeat.GetTypeName = "ProfileFeature" Then
                            swSketch = swFeat.GetSpecificFeature2
                            Try
                                oSketchName = String.Empty
                                tmpFeat = swSketch
                                ' A sketch with no child makes GetChildren return nothing to
                                ' index, so this throws and is caught. childF stays Nothing and
                                ' the sketch's own name is used instead. The name only appears in
                                ' messages.
                                Try
                                    childF = tmpFeat.GetChildren(0)
                                Catch ex As Exception

                                End Try
                                If childF Is Nothing Then
                                    oSketchName = tmpFeat.Name
                                Else
                                    oSketchName = childF.Name
                                End If
                                childF = Nothing
                                tmpFeat = Nothing
                            Catch ex As Exception

                            End Try

                            vSketchSegs = swSketch.GetSketchSegments
                            If vSketchSegs Is Nothing Then
                                ' A sketch without segments ends the method entirely, since only
                                ' one attribute is checked here.
                                MsgBox(resManager.GetString("SketchSegmentsNotFound") & resManager.GetString("AS6") & oSketchName & resManager.GetString("AS7") & resManager.GetString("AS4"), 0, "MDTools")
                                Exit Sub
                            End If
                            nSketchSegmentType = 0
                            For osketchSegNum = LBound(vSketchSegs) To UBound(vSketchSegs)
                                swSketchSegment = vSketchSegs(osketchSegNum)
                                If swSketchSegment.GetType = swSketchSegments_e.swSketchTEXT Then
                                    nSketchSegmentType = nSketchSegmentType + 1
                                End If
                            Next


                            ' Each segment is re-examined, and only text segments take part in
                            ' matching.
                            For Each osketchSegmentType In vSketchSegs
                                swSketchSegment = osketchSegmentType
                                If swSketchSegment.GetType = swSketchSegments_e.swSketchTEXT Then

                                    attObjectId = swSketchSegment.GetID
                                    swParam = oAttribute.GetParameter("VESTPARAM_1")
                                    If swParam Is Nothing Then
                                        MsgBox("MDTools" & resManager.GetString("AttributeParameter") & _
                                               resManager.GetString("AS6") & "VESTPARAM_1" & resManager.GetString("AS7") & resManager.GetString("NotFoundIn") & oSketchName & resManager.GetString("AS4"), 0, "MDTools")
                                    Else
                                        val1 = swParam.GetStringValue
                                        swParam = Nothing
                                        ' The segment ID comes back as two parts joined with no
                                        ' separator, so parts 3 and 12 become "312", which must
                                        ' equal VESTPARAM_1 exactly.
                                        If val1 = attObjectId(0) & "" & attObjectId(1) Then
                                            ' VESTPARAM_2 holds the cavity ID that this text
                                            ' belongs to.
                                            swParam = oAttribute.GetParameter("VESTPARAM_2")
                                            If swParam Is Nothing Then
                                                MsgBox("MDTools" & resManager.GetString("AttributeParameter") & _
                                                       resManager.GetString("AS6") & "VESTPARAM_2" & resManager.GetString("AS7") & resManager.GetString("NotFoundIn") & oSketchName & resManager.GetString("AS4"), 0, "MDTools")
                                            Else
                                                val1 = swParam.GetStringValue
                                                swParam = Nothing
                                                txt = swSketchSegment.Text

                                                s = s + 1
                                                Try

                                                    ' A blank cavity ID never matches, so the segment is
                                                    ' skipped.
                                                    If Not val1.Trim = String.Empty Then
                                                        If OrificePlugCavity.CavityID = val1 Then

                                                            If Not OrificePlugCavity Is Nothing Then


                                                                If Not oCavFeat Is Nothing Then
                                                                    ' Dictionary.Add throws on a key already present;
                                                                    ' the surrounding Try swallows it, so a second match
                                                                    ' in the same sketch leaves the first entry in
                                                                    ' place.
                                                                    AttachedEmbossTextColl.Add(swSketch.Name, val1)

                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                Catch ex As Exception

                                                End Try
                                            End If
                                        End If
                                    End If
                                End If
                            Next

                        End If
                        swFeat = Nothing
                    End If
                End If

            Catch ex As Exception

            End Try
        End If
CloseApp:
        Try

        Catch ex As Exception

        End Try
        ' Releases the COM references held by the method; the dictionary is the only result,
        ' returned ByRef.
        swLayoutVariables = Nothing
        swSketch = Nothing
        swSketchSegment = Nothing
        oFeature = Nothing
        swSketch = Nothing
        swSketchSegment = Nothing
        oAttribute = Nothing
        swFeat = Nothing
        swParam = Nothing
        oCavFeat = Nothing
    End Sub

    ''' <summary>
    ''' Runs the same matching as ReadEmbossTextOrificePlug over every numbered emboss attribute,
    ''' not one named attribute. For a count of 3 it looks up VESTATTRIBUTEEMBOSS1,
    ''' VESTATTRIBUTEEMBOSS2 and VESTATTRIBUTEEMBOSS3. A count of 0 skips the loop. An entry is
    ''' added only when the cavity ID also resolves to a cavity feature in the model.
    ''' </summary>
    Private Sub ReadEmbossText(ByRef AttachedEmbossTextColl As Dictionary(Of String, String), ByVal oPartDoc As ModelDoc2, _
                         Optional ByVal OrificePlugCavity As CCavityStructure = Nothing)
        Dim oAttribute As SolidWorks.Interop.sldworks.Attribute
        Dim oFeature As Feature
        Dim swSketch As Sketch
        Dim swSketchSegment As SketchSegment
        Dim swFeat As Feature
        Dim swParam As Parameter
        Dim tmpFeat, childF, swFeature As Feature
        Dim oSketchName As String
        Dim vSketchSegs As Object
        Dim attObjectId As Object
        Dim k As Integer
        Dim s As Short
        Dim val1 As String
        Dim swLayoutVariables As New LayoutVariables(swApp, oPartDoc)
        Dim txt As String
        Dim totEmbText As Short
        Dim osketchSegmentType As Object
        Dim nSketchSegmentType As Short
        Dim osketchSegNum As Object

        totEmbText = GetNumberOfEmbossings(oPartDoc)
        For s = 1 To totEmbText
            ' Each numbered attribute has its own Try, so an error on one moves straight on to the
            ' next number.
            Try
                ' A missing number, such as a deleted attribute in the middle, gives Nothing here
                ' and is skipped rather than ending the loop.
                oFeature = oPartDoc.FeatureByName(("VESTATTRIBUTEEMBOSS" & s))
                If Not oFeature Is Nothing Then
                    oAttribute = oFeature.GetSpecificFeature2
                    oFeature = oFeature.GetOwnerFeature
                    Dim parents As Object
                    parents = oFeature.GetParents
                    '--------note the parent feature
                    If Not IsNothing(parents) Then
                        swFeat = oFeature
                        If swFeat.GetTypeName = "ProfileFeature" Then
                            swSketch = swFeat.GetSpecificFeature2
                            Try
                                oSketchName = String.Empty
                                tmpFeat = swSketch
                                Try
                                    childF = tmpFeat.GetChildren(0)
                                Catch ex As Exception

                                End Try
                                If childF Is Nothing Then
                                    oSketchName = tmpFeat.Name
                                Else
                                    oSketchName = childF.Name
                                End If
                                childF = Nothing
                                tmpFeat = Nothing
                            Catch ex As Exception

                            End Try

                            vSketchSegs = swSketch.GetSketchSegments
                            If vSketchSegs Is Nothing Then
                                MsgBox(resManager.GetString("SketchSegmentsNotFound") & resManager.GetString("AS6") & oSketchName & resManager.GetString("AS7") & resManager.GetString("AS4"), 0, "MDTools")
                                ' Unlike the single-attribute method, a sketch without segments
                                ' only skips this attribute.
                                Continue For
                            End If
                            nSketchSegmentType = 0
                            For osketchSegNum = LBound(vSketchSegs) To UBound(vSketchSegs)
                                swSketchSegment = vSketchSegs(osketchSegNum)
                                If swSketchSegment.GetType = swSketchSegments_e.swSketchTEXT Then
                                    nSketchSegmentType = nSketchSegmentType + 1
                                End If
                            Next


                            For Each osketchSegmentType In vSketchSegs
                                swSketchSegment = osketchSegmentType
                                If swSketchSegment.GetType = swSketchSegments_e.swSketchTEXT Then

                                    attObjectId = swSketchSegment.GetID
                                    swParam = oAttribute.GetParameter("VESTPARAM_1")
                                    If swParam Is Nothing Then
                                        MsgBox("MDTools" & resManager.GetString("AttributeParameter") & _
                                               resManager.GetString("AS6") & "VESTPARAM_1" & resManager.GetString("AS7") & resManager.GetString("NotFoundIn") & oSketchName & resManager.GetString("AS4"), 0, "MDTools")
                                    Else
                                        val1 = swParam.GetStringValue
                                        swParam = Nothing
                                        If val1 = attObjectId(0) & "" & attObjectId(1) Then
                                            swParam = oAttribute.GetParameter("VESTPARAM_2")
                                            If swParam Is Nothing Then
                                                MsgBox("MDTools" & resManager.GetString("AttributeParameter") & _
                                                       resManager.GetString("AS6") & "VESTPARAM_2" & resManager.GetString("AS7") & resManager.GetString("NotFoundIn") & oSketchName & resManager.GetString("AS4"), 0, "MDTools")
                                            Else
                                                val1 = swParam.GetStringValue
                                                swParam = Nothing
                                                txt = swSketchSegment.Text

                                                k = k + 1
                                                ' Reset for each text segment so that a feature
                                                ' found for an earlier segment cannot cause an entry
                                                ' for this one.
                                                swFeature = Nothing
                                                Try

                                                    If Not val1.Trim = String.Empty Then
                                                        If OrificePlugCavity.CavityID = val1 Then

                                                            If Not OrificePlugCavity Is Nothing Then
                                                                ' The cavity is resolved by its GUID in the model;
                                                                ' if that returns Nothing, no entry is made even
                                                                ' though the IDs matched.
                                                                swFeature = swLayoutVariables.GetCavityWithGUID(swApp, val1)

                                                            End If
                                                        End If
                                                        If Not swFeature Is Nothing Then

                                                            ' As in the other reader, a duplicate sketch name
                                                            ' throws, the exception is caught, and the earlier
                                                            ' value is kept.
                                                            AttachedEmbossTextColl.Add(swSketch.Name, val1)
                                                        End If
                                                    End If
                                                Catch ex As Exception

                                                End Try
                                            End If
                                        End If
                                    End If
                                End If
                            Next

                        End If
                        swFeat = Nothing
                    End If
                End If

            Catch ex As Exception

            End Try
        Next
CloseApp:
        Try

        Catch ex As Exception

        End Try
        swLayoutVariables = Nothing
        swSketch = Nothing
        swSketchSegment = Nothing
        oFeature = Nothing
        swSketch = Nothing
        swSketchSegment = Nothing
        oAttribute = Nothing
        swFeat = Nothing
        swParam = Nothing
        swFeature = Nothing
    End Sub
    ''' <summary>
    ''' For each stamping in AttachedStampings, finds the cavity feature by GUID and the stamping
    ''' sketch by name. A virtual model only records the sketch ID on the cavity. Otherwise the
    ''' method builds constraints via CreateConstrain and moves the stamping and attached sketches
    ''' relative to the cavity feature. The UI switches set on partDoc and oModelView are restored
    ''' in Finally whatever happens.
    ''' </summary>
    Private Sub ConstrainStampingWithCavity(ByVal swApp As SldWorks, ByVal oPartdoc As ModelDoc2, ByRef AttachedEmbossTextColl As Dictionary(Of String, String))
        Dim i As Integer = 0
        Dim swLayoutVariables As New LayoutVariables(swApp, oPartdoc)
        Dim swCavityFeat As Sketch
        Try
            Dim IsVirtualModelDoc As Boolean
            ' Decides for the whole batch whether cavities are handled through stored virtual
            ' attributes or through real feature data.
            IsVirtualModelDoc = LayoutVariables.IsVirtualMode(swApp, oPartdoc, True)
            ' Turns off display, tree and graphics updates while features are added and reordered;
            ' the Finally block sets each back.
            oModelView.SuppressWaitCursorDuringRedraw = False
            partDoc.SetAddToDB(True)
            partDoc.SetDisplayWhenAdded(False)
            partDoc.FeatureManager.EnableFeatureTree = False
            partDoc.FeatureManager.EnableFeatureTreeWindow = False
            oModelView.EnableGraphicsUpdate = False
            ' AttachedStampings pairs sketch names (keys) with cavity GUIDs (values); Keys(i) and
            ' Values(i) line up because both enumerate in the same order. An exception while
            ' handling one stamping ends only that stamping; the loop goes on with the next.
            For i = 0 To AttachedStampings.Count - 1
                Try
                ' Values(i) is the cavity GUID; when it resolves to nothing, this stamping is
                ' skipped entirely.
                Dim swFeature As Feature = swLayoutVariables.GetCavityWithGUID(swApp, AttachedStampings.Values(i))
                Dim swSketchfeat As Sketch
                Dim oSketchName As String
                ' GetSketchByName returns Nothing for an unknown name; the virtual branch then
                ' throws on GetID, and the per-stamping catch skips that stamping.
                swSketchfeat = GetSketchByName(oPartdoc, AttachedStampings.Keys(i))
                oSketchName = GetAttachedSketch(swSketchfeat)
                If Not swFeature Is Nothing Then
                    Dim obj As String
                    If IsVirtualModelDoc Then

                        ' VirtualChildFeatureID holds a semicolon-separated list of sketch IDs. A
                        ' blank list becomes the bare ID; otherwise the ID is appended, so "7"
                        ' with sketch ID 9 becomes "7;9".
                        obj = CommonFunctions.GetStoredVirtualCavAttribute(swApp, oPartdoc, swFeature, "VirtualChildFeatureID")
                        If obj.Trim = "" Then
                            obj = swSketchfeat.GetID
                        Else
                            obj = obj & ";" & swSketchfeat.GetID
                        End If
                        CommonFunctions.SetVirtualCavAttribute(swApp, oPartdoc, swFeature, "VirtualChildFeatureID", obj)

                    Else
                        Dim swCavdata As CavityData
                        swCavdata = New CavityData(swApp, swFeature, oPartdoc, LengthUnit)
                        ' If the cavity data cannot be prepared, nothing is constrained or
                        ' reordered for this stamping.
                        If swCavdata.PrepareCavityForRead = True Then
                            ' A footprint cavity whose own ID differs from its footprint ID is
                            ' replaced by the footprint's data, so the constraint goes to the
                            ' footprint cavity instead.
                            If swCavdata.IsFootPrint And swCavdata.CavityID <> swCavdata.FootPrintID Then

                                swCavdata = swLayoutVariables.GetCavityDataWithGUID(swApp, oPartdoc, swCavdata.FootPrintID)
                                Me.CreateConstrain(swApp, oSketchName, swCavdata, swCavityFeat)
                            Else
                                Me.CreateConstrain(swApp, oSketchName, swCavdata, swCavityFeat)
                            End If
                            Dim bRet As Boolean
                            ' swCavityFeat starts as Nothing and is passed to CreateConstrain; if
                            ' it is still Nothing here, reading Name throws and the remaining
                            ' steps for this stamping are skipped.
                            Dim swCavityFeatName As String = swCavityFeat.Name
                            ' The stamping sketch and then the attached sketch are each selected
                            ' and reordered against the cavity feature's name; the Boolean results
                            ' are overwritten and not checked.
                            bRet = oPartdoc.Extension.SelectByID2(AttachedStampings.Keys(i), "SKETCH", 0, 0, 0, False, 0, Nothing, 0)
                            bRet = oPartdoc.ReorderFeature(AttachedStampings.Keys(i), swCavityFeatName)
                            bRet = oPartdoc.Extension.SelectByID2(oSketchName, "SKETCH", 0, 0, 0, False, 0, Nothing, 0)
                            bRet = oPartdoc.ReorderFeature(oSketchName, swCavityFeatName)
                            Dim swStampingSketchFeature As Feature
                            swStampingSketchFeature = swSketchfeat
                            Dim swFeat As Feature
                            Try
                                ' GetChildren(0) throws when the stamping sketch has no child
                                ' feature; the catch leaves swFeat as Nothing, so the next reorder
                                ' is skipped.
                                swFeat = swStampingSketchFeature.GetChildren(0)
                            Catch ex As Exception

                            End Try
                            If Not swFeat Is Nothing Then
                                ' Only when the stamping sketch already drives a feature is the
                                ' cavity feature reordered against the feature named
                                ' "Boss-Extrude1"; if no feature has that name the call simply
                                ' fails.
                                bRet = oPartdoc.ReorderFeature(swCavityFeatName, "Boss-Extrude1")
                            End If
                            Try
                                ' Clears the selections made for reordering so they do not carry
                                ' into the next stamping's SelectByID2 calls.
                                oPartdoc.ClearSelection2(True)
                            Catch ex As Exception

                            End Try
                            swCavdata = Nothing
                            swStampingSketchFeature = Nothing
                            swFeat = Nothing
                        End If
                    End If
                End If
                Catch ex As Exception

                End Try
            Next

        Catch ex As Exception

        Finally
            ' Runs even after an exception, restoring the tree, graphics and display settings in
            ' roughly the reverse of the order they were changed.
            partDoc.FeatureManager.EnableFeatureTree = True
            partDoc.FeatureManager.EnableFeatureTreeWindow = True
            oModelView.EnableGraphicsUpdate = True
            partDoc.SetDisplayWhenAdded(True)
            partDoc.SetAddToDB(False)
            oModelView.SuppressWaitCursorDuringRedraw = True
        End Try
    End Sub
    ''' <summary>
    ''' Looks a feature up by name and returns its specific object as a Sketch; when no feature has
    ''' that name, the result is Nothing.
    ''' </summary>
    Private Function GetSketchByName(ByVal oPartDoc As ModelDoc2, ByVal SketchName As String) As Sketch
        Dim swFeat As Feature
        Dim swSketch As Sketch
        swFeat = oPartDoc.FeatureByName(SketchName)
        If Not swFeat Is Nothing Then
            swSketch = swFeat.GetSpecificFeature2
        End If

        GetSketchByName = swSketch
    End Function

End Class
