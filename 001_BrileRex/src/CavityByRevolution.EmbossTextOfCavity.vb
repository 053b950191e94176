' Reads emboss text that a part stores as sketch text segments, each tied to a cavity through an
' attribute feature, and turns it into stamp records or sketch-name-to-cavity pairs.
' GetNumberOfEmbossings reads a stored count, and both readers do nothing further when that count
' is zero. ReadEmbossTextAttachedToCavity checks one named attribute, matches it to a text segment
' by segment ID, and for the requested cavity appends a stampinfo holding the offset from the
' cavity center, depth, font and rotation. ReadEmbossText walks the numbered attributes and pairs
' sketch names with the ID of a given orifice plug cavity. Along the way the class-level
' CavityFaceMapping dictionary is updated with the cavity's face side.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports VESTCavityBrowser985
Imports IxmeMex
Imports System.Runtime.InteropServices
Imports VestLocalization.VESTUtil
Imports VESTColorCavity985
Imports VESTAssyEnvelope985
Imports VESTEmbossText985
Imports FenleVio
Imports VESTORingGroove985
Imports System.Security.Cryptography
Imports SolidWorks.Interop.sldliveshared
Imports SolidWorks.Interop.swpublished
Imports VESTVirtualFeature985
Imports VESTNetColor985
Imports VestLocalization
Imports VESTDRC985
Imports VelviNex.Cavity
Imports VelviNex
Imports System.Xml.XPath
Imports RalvoDor
Imports CavityXSectionControl985
Imports VESTReadCavityData985.Extensions
Imports VESTReadCavityData985.Extensions.classes

Partial Public Class CavityByRevolution

    ''' <summary>
    ''' Adds at most one stampinfo per call. It returns without adding anything in these cases: the
    ''' emboss count is zero, the named attribute feature is missing, its owner has no parents or no
    ''' segments, or any step throws, since exceptions are swallowed. The attribute's owner must be
    ''' a "ProfileFeature" (a sketch) for any text to be read.
    ''' </summary>
    Public Sub ReadEmbossTextAttachedToCavity(ByVal oApp As SolidWorks.Interop.sldworks.SldWorks, ByRef EmbossTextColl As Collection, ByVal CavityData As CavityData, ByVal oPartDoc As ModelDoc2, ByVal oAttributeName As String)
        Dim nFt As Feature
        Dim nFeat As Feature
        Dim nAtt As Attribute
        Dim nSketch As Sketch
        Dim nSegment As SketchSegment
        Dim nextFeatExtsketch As Feature
        Dim VESTUTIL As New VESTReadCavityData985.Extensions.classes.Utility
        Dim i1 As Object
        Dim i As Object
        Dim txtname As String
        Dim j As Object
        Dim nswParam As Parameter
        Dim a As LayoutVariables
        Dim k As Integer
        Dim Count As Object
        Dim tNote As String
        Dim ExtSketch As Feature
        Dim ExtSketchXy As SolidWorks.Interop.sldworks.MathPoint
        Dim nEnt As SolidWorks.Interop.sldworks.Entity
        Dim ExtSketchLength As String
        Dim ExtstmpinfoArray As stampinfo
        Dim ObjXYZArr As Object
        Dim CavityCenterView As SolidWorks.Interop.sldworks.MathPoint
        Dim ExtSketchTextName As String
        Dim nTxtFormat As TextFormat
        Dim embosstextheight As String
        Dim samecavitylayoutback As Boolean
        Dim CavityFace As Face2
        Dim strFaceId As String = ""
        a = New LayoutVariables(oApp, oPartDoc)
        ' The count gates both the cavity center and face lookup and the text scan; with zero, the
        ' method only clears its locals.
        Dim NoOFembss As Short = GetNumberOfEmbossings(oPartDoc)
        If NoOFembss > 0 Then
            ' The reference point for the offset comes from one of two sources. For a non-sun
            ' cavity, CavityCenterView is passed to CavityCenterModelCord, whose boolean result is
            ' not acted on. For a sun cavity, the center point on the cavity face is used instead.
            If Not CavityData.IsSunCavity Then
                If CavityData.CavityCenterModelCord(CavityCenterView) Then
                End If
            Else
                CavityCenterView = CavityData.getCavityCenterPointOnFace(swApp.GetMathUtility)
            End If

            ' Stores the face side in the shared CavityFaceMapping. An existing entry for the same
            ' cavity ID is overwritten, so the latest read wins. When GetCavityFace2 returns
            ' False, the mapping is left as it was.
            If CavityData.GetCavityFace2(CavityFace) Then
                strFaceId = CommonFunctions.DecideActualFaceSide(CavityFace)
                If Not CavityFaceMapping.ContainsKey(CavityData.CavityID) Then
                    CavityFaceMapping.Add(CavityData.CavityID, strFaceId)
                Else
                    CavityFaceMapping(CavityData.CavityID) = strFaceId
                End If

            End If
        End If

        ' Assumes the sketch drives no feature until its children are checked below.
        samecavitylayoutback = True

        If NoOFembss > 0 Then
            Try
                ' The caller supplies the attribute name. The attribute's owner feature is
                ' expected to be the sketch that holds the text.
                nFeat = oPartDoc.FeatureByName(oAttributeName)
                If nFeat Is Nothing Then
                    Exit Sub
                Else
                    nAtt = nFeat.GetSpecificFeature2
                    ExtSketch = nFeat.GetOwnerFeature

                    ' A sketch with no parents is treated as unusable and the method returns.
                    i1 = ExtSketch.GetParents

                    If IsNothing(i1) Then
                        Exit Sub
                    End If

                    nFt = ExtSketch
                    If nFt.GetTypeName = "ProfileFeature" Then
                        nSketch = nFt.GetSpecificFeature2
                        Try


                            ExtSketchTextName = String.Empty
                            'Get ExtSketchTextName. Will be used in further steps
                            Dim nextFeat As Feature = nSketch
                            nextFeatExtsketch = Nothing
                            ' If the sketch has no child, the indexing throws and is swallowed,
                            ' leaving nextFeatExtsketch Nothing. With a child, such as an emboss
                            ' built on the sketch, samecavitylayoutback becomes False, which later
                            ' enables reading the depth from that child.
                            Try
                                nextFeatExtsketch = nextFeat.GetChildren()(0)
                            Catch ex As Exception

                            End Try
                            If nextFeatExtsketch Is Nothing Then
                                ExtSketchTextName = nextFeat.Name
                                samecavitylayoutback = True
                            Else
                                ExtSketchTextName = nextFeatExtsketch.Name
                                samecavitylayoutback = False
                            End If
                            nextFeat = Nothing
                        Catch ex As Exception

                        End Try

                        ObjXYZArr = Nothing
                        ' A sketch without segments yields no record.
                        ObjXYZArr = nSketch.GetSketchSegments
                        If ObjXYZArr Is Nothing Then
                            Return
                        End If
                        Dim sketchSegmentCounter As Short = 0
                        For Count = LBound(ObjXYZArr) To UBound(ObjXYZArr)
                            nSegment = ObjXYZArr(Count)
                            If nSegment.GetType() = swSketchSegments_e.swSketchTEXT Then
                                sketchSegmentCounter = sketchSegmentCounter + 1
                            End If
                        Next
                        ' Every segment is visited, but only text segments are matched against the
                        ' attribute.
                        For Each i In ObjXYZArr

                            nSegment = i
                            If nSegment.GetType() = swSketchSegments_e.swSketchTEXT Then
                                j = nSegment.GetID
                                ' VESTPARAM_1 names the text segment the attribute belongs to. It
                                ' is compared with the segment ID's two parts joined with no
                                ' separator; for example, ID parts 3 and 12 must match "312". A
                                ' missing parameter skips the segment.
                                nswParam = nAtt.GetParameter("VESTPARAM_1")
                                If nswParam Is Nothing Then
                                    Continue For
                                Else

                                    txtname = nswParam.GetStringValue
                                    nswParam = Nothing
                                End If

                                If txtname = j(0) & "" & j(1) Then
                                    ' VESTPARAM_2 holds the ID of the cavity the text is attached
                                    ' to. It replaces txtname, so from here on txtname is a cavity
                                    ' ID rather than a segment ID.
                                    nswParam = nAtt.GetParameter("VESTPARAM_2")

                                    If nswParam Is Nothing Then
                                        Continue For
                                    Else

                                        txtname = nswParam.GetStringValue
                                        nswParam = Nothing
                                    End If
                                    tNote = nSegment.Text
                                    k = k + 1

                                    Try
                                        ' The comparison ignores case and trims the stored ID but
                                        ' not CavityData.CavityID. Text for another cavity is not
                                        ' recorded, and the scan moves on to the next segment.
                                        If CavityData.CavityID.ToUpperInvariant() = txtname.Trim.ToUpperInvariant() Then

                                            ' The offset is only computed when the sketch's
                                            ' reference entity is an ellipse or text; otherwise
                                            ' the DiffIn fields are not set here.
                                            nEnt = nSketch.GetReferenceEntity(2)

                                            If nEnt.GetType = swSketchSegments_e.swSketchELLIPSE Or nEnt.GetType = swSketchSegments_e.swSketchTEXT Then

                                                Dim objCoordinates As Object
                                                ' The text coordinates are in sketch space.
                                                ' Multiplying by the inverse of
                                                ' ModelToSketchTransform maps them into model space
                                                ' so they can be compared with the model-space
                                                ' cavity center. swMathUtil is the class-level math
                                                ' utility.
                                                With DirectCast(nSegment, SketchText)
                                                    objCoordinates = .GetCoordinates()
                                                    With nSketch.ModelToSketchTransform
                                                        ExtSketchXy = swMathUtil.CreatePoint(objCoordinates)
                                                        ExtSketchXy = ExtSketchXy.MultiplyTransform(.Inverse)
                                                    End With
                                                End With
                                                objCoordinates = Nothing
                                                Dim objmathvector As MathVector = ExtSketchXy.ConvertToVector
                                                ' Offset is the text point minus the cavity center
                                                ' on each axis. For example, text at (0.05, 0.02, 0)
                                                ' and a center at (0.04, 0.02, 0) give DiffInXCor
                                                ' 0.01 and zero on the other axes, in SolidWorks
                                                ' internal units (meters).
                                                Dim diffvect As MathVector = objmathvector.Subtract(CavityCenterView.ConvertToVector)
                                                Dim DiffInXcor As Double = diffvect.ArrayData(0)
                                                Dim DiffInYcor As Double = diffvect.ArrayData(1)
                                                Dim DiffInZcor As Double = diffvect.ArrayData(2)
                                                ExtstmpinfoArray.DiffInXCor = DiffInXcor
                                                ExtstmpinfoArray.DiffInYcor = DiffInYcor
                                                ExtstmpinfoArray.DiffInZcor = DiffInZcor
                                            End If
                                            ExtstmpinfoArray.AttachedCavityID = txtname

                                            ' Strips one trailing and then one leading double
                                            ' quote. For example, the text "ABC" with quotes is
                                            ' stored as ABC, and text without quotes is stored
                                            ' unchanged. Both checks look at the original segment
                                            ' text.
                                            ExtSketchLength = nSegment.Text
                                            If Right(nSegment.Text, 1) = """" Then
                                                ExtSketchLength = Left(ExtSketchLength, Len(ExtSketchLength) - 1)
                                            End If

                                            If Left(nSegment.Text, 1) = """" Then
                                                ExtSketchLength = Right(ExtSketchLength, Len(ExtSketchLength) - 1)
                                            End If
                                            ExtstmpinfoArray.StampName = ExtSketchLength

                                            ' Depth stays zero when the sketch drives no feature.
                                            ExtstmpinfoArray.DepthOfCut = 0


                                            If samecavitylayoutback = False Then

                                                Dim centerDist As String = ""
                                                ' For an emboss child, depth is its definition's
                                                ' Thickness. Any other child is read through
                                                ' GetDepth(True), the forward-direction depth. Both
                                                ' values go through CDbl, so a non-numeric value
                                                ' throws and the record is dropped.
                                                If nextFeatExtsketch IsNot Nothing AndAlso nextFeatExtsketch?.GetTypeName2.ToLowerInvariant = "Emboss".ToLowerInvariant Then
                                                    centerDist = nextFeatExtsketch.GetDefinition.Thickness
                                                    ExtstmpinfoArray.DepthOfCut = CDbl(centerDist)

                                                Else
                                                    centerDist = nextFeatExtsketch.GetDefinition.GetDepth(True)
                                                    ExtstmpinfoArray.DepthOfCut = CDbl(centerDist)

                                                End If
                                            End If
                                            ' Font and style come from the segment's text format;
                                            ' the color comes from the segment itself.
                                            nTxtFormat = nSegment.GetTextFormat
                                            ExtstmpinfoArray.TextFont = nTxtFormat.TypeFaceName
                                            ExtstmpinfoArray.IsBold = nTxtFormat.Bold
                                            ExtstmpinfoArray.IsItalic = nTxtFormat.Italic
                                            ExtstmpinfoArray.IsUnderline = nTxtFormat.Underline
                                            ExtstmpinfoArray.IsFontStrikeThru = nTxtFormat.Strikeout
                                            ExtstmpinfoArray.FontColor = nSegment.Color
                                            ' CharHeight is in internal units and is passed
                                            ' through GetValueFromInternalUnit with the
                                            ' class-level LengthUnit before being stored.
                                            embosstextheight = nTxtFormat.CharHeight
                                            embosstextheight = VESTUTIL.GetValueFromInternalUnit(embosstextheight, LengthUnit)
                                            ExtstmpinfoArray.TextHeight = embosstextheight
                                            ' VESTPARAM_3 holds the rotation. Val reads only the
                                            ' leading number, so "45deg" is stored as "45" and
                                            ' non-numeric text as "0". A missing parameter throws,
                                            ' and nothing is added.
                                            nswParam = nAtt.GetParameter("VESTPARAM_3")
                                            ExtstmpinfoArray.TextRotation = CStr(Val(nswParam.GetStringValue))
                                            ' Exit For stops the scan after the first matching
                                            ' text, so one attribute yields at most one record.
                                            EmbossTextColl.Add(ExtstmpinfoArray)

                                            Exit For
                                        End If
                                    Catch ex As Exception

                                    End Try
                                End If

                            End If
                        Next

                    End If
                    nFt = Nothing
                End If
            Catch ex As Exception

            End Try

        End If

        ' Drops the references held in locals.
        a = Nothing
        nSketch = Nothing
        nSegment = Nothing
        nFeat = Nothing
        nSketch = Nothing
        nSegment = Nothing
        nAtt = Nothing
        nFt = Nothing
        nswParam = Nothing
    End Sub

    ''' <summary>
    ''' Returns the count stored as a string in VESTEMPOSSVALUEPARAM_1 of the
    ''' "VESTEMBOSSATTRIBUTECOUNTNUMBER" attribute feature, or 0 when that feature is absent.
    ''' Because of Resume Next, a missing parameter leaves the result 0. Val parses leading digits,
    ''' so "3" gives 3, and a value beyond the Short range fails and also leaves 0.
    ''' </summary>
    Public Function GetNumberOfEmbossings(ByRef oPartDoc As ModelDoc2) As Short
        On Error Resume Next

        Dim nFeat As Feature
        Dim nAtt As Attribute
        Dim nswParam As Parameter


        nFeat = oPartDoc.FeatureByName("VESTEMBOSSATTRIBUTECOUNTNUMBER")
        If Not nFeat Is Nothing Then
            nAtt = nFeat.GetSpecificFeature2
            nswParam = nAtt.GetParameter("VESTEMPOSSVALUEPARAM_1")
        Else
            GetNumberOfEmbossings = 0
            Exit Function
        End If

        GetNumberOfEmbossings = Val(nswParam.GetStringValue)
        ' Clears any error raised above so it does not reach the caller's Err state.
        If Err.Number Then
            Err.Clear()
        End If

        nFeat = Nothing
        nAtt = Nothing
        nswParam = Nothing

    End Function

    ''' <summary>
    ''' Builds a map from sketch name to cavity ID. An entry is added only when OrificePlugCavity is
    ''' given, its CavityID exactly equals the attribute's cavity ID, and GetCavityWithGUID finds
    ''' that cavity; with no OrificePlugCavity nothing is added. Unlike the other reader, a sketch
    ''' without segments or a missing parameter shows a message box and processing goes on.
    ''' </summary>
    Private Sub ReadEmbossText(ByRef AttachedEmbossTextColl As Dictionary(Of String, String), ByVal oPartDoc As ModelDoc2, Optional ByVal OrificePlugCavity As Cavity = Nothing)
        Dim nFt As Feature
        Dim nFeat As Feature
        Dim nextFeat As Feature
        Dim nextFeatExtsketch As Feature
        Dim nAtt As Attribute
        Dim nSketch As Sketch
        Dim nSegment As SketchSegment
        Dim instCavObject As Feature
        Dim i1 As Object
        Dim i As Object
        Dim txtname As String
        Dim j As Object
        Dim nswParam As Parameter
        Dim a As LayoutVariables
        Dim k As Integer
        Dim Count As Object
        Dim tNote As String
        Dim ExtSketch As Feature
        Dim nSegmentType As Object
        Dim ObjXYZArr As Object
        Dim CavObjCenView As CavityData
        Dim ExtSketchTextName As String
        Dim noOfEmbosstext As Short
        Dim EmbossNumber As Short
        a = New LayoutVariables(swApp, oPartDoc)
        noOfEmbosstext = GetNumberOfEmbossings(oPartDoc)

        ' Attribute features are named "VESTATTRIBUTEEMBOSS" plus a number, starting at 1. A
        ' missing number is skipped, and an exception in one attribute is swallowed before the
        ' next is tried.
        For EmbossNumber = 1 To noOfEmbosstext
            Try
                nFeat = oPartDoc.FeatureByName("VESTATTRIBUTEEMBOSS" & CStr(EmbossNumber))
                If nFeat Is Nothing Then
                    Continue For
                Else
                    nAtt = nFeat.GetSpecificFeature2
                    ExtSketch = nFeat.GetOwnerFeature

                    i1 = ExtSketch.GetParents

                    If IsNothing(i1) Then
                        Continue For
                    End If

                    nFt = ExtSketch
                    If nFt.GetTypeName = "ProfileFeature" Then
                        nSketch = nFt.GetSpecificFeature2
                        Try


                            ExtSketchTextName = String.Empty
                            'Get ExtSketchTextName. Will be used in further steps
                            nextFeat = nSketch
                            Try
                                nextFeatExtsketch = nextFeat.GetChildren()(0)
                            Catch ex As Exception

                            End Try
                            If nextFeatExtsketch Is Nothing Then
                                ExtSketchTextName = nextFeat.Name
                            Else
                                ExtSketchTextName = nextFeatExtsketch.Name
                            End If
                            nextFeatExtsketch = Nothing
                            nextFeat = Nothing
                        Catch ex As Exception

                        End Try

                        ObjXYZArr = nSketch.GetSketchSegments
                        If ObjXYZArr Is Nothing Then
                            ' The message is assembled from localized resource strings and blocks
                            ' until the user dismisses it. The sketch is then skipped.
                            MsgBox(resManager.GetString("SketchSegmentsNotFound") & resManager.GetString("AS6") & ExtSketchTextName & resManager.GetString("AS7") & resManager.GetString("AS4"), vbOKOnly, "MDTools")
                            Continue For
                        End If
                        Dim sketchSegmentCounter As Short = 0
                        For Count = LBound(ObjXYZArr) To UBound(ObjXYZArr)
                            nSegment = ObjXYZArr(Count)
                            If nSegment.GetType() = swSketchSegments_e.swSketchTEXT Then
                                sketchSegmentCounter = sketchSegmentCounter + 1
                            End If
                        Next
                        For Each i In ObjXYZArr

                            nSegment = i
                            If nSegment.GetType() = swSketchSegments_e.swSketchTEXT Then
                                j = nSegment.GetID
                                nswParam = nAtt.GetParameter("VESTPARAM_1")
                                If nswParam Is Nothing Then
                                    MsgBox("MDTools" & resManager.GetString("AttributeParameter") & resManager.GetString("AS6") & "VESTPARAM_1" & resManager.GetString("AS7") & resManager.GetString("NotFoundIn") & ExtSketchTextName & resManager.GetString("AS4"), vbOKOnly, "MDTools")

                                Else

                                    txtname = nswParam.GetStringValue
                                    nswParam = Nothing

                                    ' Same segment match as the other reader: the two ID parts
                                    ' joined, such as "312" for parts 3 and 12.
                                    If txtname = j(0) & "" & j(1) Then

                                        nswParam = nAtt.GetParameter("VESTPARAM_2")
                                        If nswParam Is Nothing Then
                                            MsgBox("MDTools" & resManager.GetString("AttributeParameter") & resManager.GetString("AS6") & "VESTPARAM_2" & resManager.GetString("AS7") & resManager.GetString("NotFoundIn") & ExtSketchTextName & resManager.GetString("AS4"), vbOKOnly, "MDTools")

                                        Else

                                            txtname = nswParam.GetStringValue
                                            nswParam = Nothing

                                            tNote = nSegment.Text
                                            k = k + 1

                                            instCavObject = Nothing
                                            Try
                                                ' A blank cavity ID adds nothing.
                                                If txtname.Trim <> String.Empty Then

                                                    If Not OrificePlugCavity Is Nothing Then
                                                        ' This comparison is exact and case-sensitive,
                                                        ' unlike the trimmed, case-insensitive check in
                                                        ' ReadEmbossTextAttachedToCavity.
                                                        If OrificePlugCavity.CavityID = txtname Then
                                                            instCavObject = a.GetCavityWithGUID(swApp, txtname)
                                                        End If
                                                    End If
                                                    If instCavObject IsNot Nothing Then
                                                        ' Dictionary.Add throws on a duplicate sketch name.
                                                        ' The exception is caught, so the first cavity ID
                                                        ' recorded for a sketch is kept.
                                                        AttachedEmbossTextColl.Add(nSketch.Name(), txtname)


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
                    nFt = Nothing
                End If
            Catch ex As Exception

            End Try

        Next

        Try


        Catch ex As Exception

        End Try



        ' Drops the references held in locals, including the cavity found for the last attribute.
        a = Nothing
        nSketch = Nothing
        nSegment = Nothing
        nFeat = Nothing
        nSketch = Nothing
        nSegment = Nothing
        nAtt = Nothing
        nFt = Nothing
        nswParam = Nothing

        instCavObject = Nothing

    End Sub
End Class
