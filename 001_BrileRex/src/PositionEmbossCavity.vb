' Builds, for one face of a part, the outlines that embossed text and cavities occupy, so the
' engraving can be placed between them. Emboss boxes come from lvar and are converted into the
' document length unit, then stored in collStampText. Cavities on the face are filtered and turned
' into circles or rectangles, each widened by the engraving clearance, and stored in
' collFPBoundingBox. GetManifoldDimensions sets that clearance and GetFaceLocationEnum sets
' oFaceLocation. Both must run, and FaceName, isFlatFace and LengthUnit must be set, before the
' cavity pass reads them.
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.sldworks

Imports VESTReadCavityData985.Extensions.classes


Partial Public Class PositionEmbossCavity

    ''' <summary>
    ''' Engraving offset in the document length unit, rounded to 4 decimals. It is added to every
    ''' circle radius and to every side of a flat-face envelope rectangle. It stays zero until
    ''' GetManifoldDimensions runs with a non-Nothing lvar.
    ''' </summary>
    Private modifiedClearanceAsPerBlockUnit As Double
    Private iswApp As SolidWorks.Interop.sldworks.SldWorks
    Private oModelDoc As SolidWorks.Interop.sldworks.ModelDoc2
    Private FaceName As String
    Private LengthUnit As SolidWorks.Interop.swconst.swLengthUnit_e
    Private isFlatFace As Boolean
    ''' <summary>
    ''' Emboss boxes for the face, zero-based, grown one slot at a time by ReDim Preserve; Nothing
    ''' until the first box is stored.
    ''' </summary>
    Private collStampText() As PositionEmbossCavity.EmbossBoundingBox
    ''' <summary>
    ''' One entry per accepted cavity or footprint, at the index given by the count shared across
    ''' GetBoundingBoxOfCavity calls.
    ''' </summary>
    Private collFPBoundingBox() As PositionEmbossCavity.FPBoundingBox
    Private oManifoldDimensions As PositionEmbossCavity.ManifoldDimensions
    ''' <summary>
    ''' Copied into each collFPBoundingBox entry; keeps its previous value when the face name is not
    ''' A to F.
    ''' </summary>
    Private oFaceLocation As PositionEmbossCavity.FaceLocation


#Region " Get Emboss Boundingbox on face "

    ''' <summary>
    ''' Each item from lvar holds six values: the lower corner x, y, z, then the upper corner x, y,
    ''' z, all in internal units. Each value is converted to LengthUnit before it is stored. If
    ''' anything throws, the rest of the list is abandoned and the boxes already stored are kept.
    ''' </summary>
    Private Sub GetEmbossCollectionOnInsertionFace()
        Try
            Dim lstBBox As Collection
            Dim utility As New VESTReadCavityData985.Extensions.classes.Utility
            Dim item As Object

            lstBBox = lvar.GetEmbossBoundingBox(Me.iswApp,
                                                CType(Me.oModelDoc, SolidWorks.Interop.sldworks.PartDoc),
                                                Me.LengthUnit,
                                                Me.FaceName)

            Dim counter As Short = 0
            ' VB Collection indices start at 1. An empty collection skips the loop and leaves
            ' collStampText as it was.
            For ctr As Integer = 1 To lstBBox.Count

                Dim oBBox As New EmbossBoundingBox

                item = lstBBox.Item(ctr)

                oBBox.LowerDiagonalX = utility.GetValueFromInternalUnit(item(0), Me.LengthUnit)
                oBBox.LowerDiagonalY = utility.GetValueFromInternalUnit(item(1), Me.LengthUnit)
                oBBox.LowerDiagonalZ = utility.GetValueFromInternalUnit(item(2), Me.LengthUnit)

                oBBox.UpperDiagonalX = utility.GetValueFromInternalUnit(item(3), Me.LengthUnit)
                oBBox.UpperDiagonalY = utility.GetValueFromInternalUnit(item(4), Me.LengthUnit)
                oBBox.UpperDiagonalZ = utility.GetValueFromInternalUnit(item(5), Me.LengthUnit)

                ' Because counter restarts at zero on each call, a repeat call overwrites from
                ' index 0, and this ReDim truncates the array to the new box count.
                ReDim Preserve Me.collStampText(0 To counter)

                Me.collStampText(counter) = oBBox
                counter += 1

                item = Nothing
                oBBox = Nothing
            Next
            lstBBox = Nothing
            utility = Nothing

        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region " Set FC Alphabet as Enum of the face in which is being checked"

    ''' <summary>
    ''' Case-insensitive match of a single letter. Any other name leaves oFaceLocation unchanged,
    ''' and a Nothing name throws on ToUpperInvariant and lands in the Catch.
    ''' </summary>
    Private Sub GetFaceLocationEnum(ByVal facename As String)
        Try
            If facename.ToUpperInvariant = "A".ToUpperInvariant Then
                oFaceLocation = FaceLocation.A
            ElseIf facename.ToUpperInvariant = "B".ToUpperInvariant Then
                oFaceLocation = FaceLocation.B
            ElseIf facename.ToUpperInvariant = "C".ToUpperInvariant Then
                oFaceLocation = FaceLocation.C
            ElseIf facename.ToUpperInvariant = "D".ToUpperInvariant Then
                oFaceLocation = FaceLocation.D
            ElseIf facename.ToUpperInvariant = "E".ToUpperInvariant Then
                oFaceLocation = FaceLocation.E
            ElseIf facename.ToUpperInvariant = "F".ToUpperInvariant Then
                oFaceLocation = FaceLocation.F
            End If
        Catch ex As Exception
            facename = ""
        End Try
    End Sub

#End Region

#Region " Get the Manifold Dimensions "

    ''' <summary>
    ''' Always replaces oManifoldDimensions with a new object, but fills it only when
    ''' GetManifoldSize returns True through its ByRef extents. With a Nothing lvar, the clearance
    ''' is also left untouched.
    ''' </summary>
    Private Sub GetManifoldDimensions(ByVal lvar As LayoutVariables)
        Me.oManifoldDimensions = New ManifoldDimensions

        Dim xMax As Double
        Dim yMax As Double
        Dim zMax As Double
        Dim xMin As Double
        Dim yMin As Double
        Dim zMin As Double

        If lvar Is Nothing = False Then
            If lvar.GetManifoldSize(Me.iswApp,
                                    Me.oModelDoc,
                                    xMax,
                                    yMax,
                                    zMax,
                                    xMin,
                                    yMin,
                                    zMin) = True Then


                ' Length, width and height are the x, y and z extents; for example, xMax 0.25 and
                ' xMin -0.05 give a Length of 0.3.
                Me.oManifoldDimensions.Length = Math.Round((xMax - xMin), 4)
                Me.oManifoldDimensions.Width = Math.Round((yMax - yMin), 4)
                Me.oManifoldDimensions.Height = Math.Round((zMax - zMin), 4)
            End If
            ' Read even when GetManifoldSize fails, so the clearance is set whenever lvar exists.
            Dim offset As Double = lvar.EngravingOffsetInMetres

            ' The offset in metres is turned into a string, evaluated back by EvaluateToDoubleT,
            ' converted from internal units to LengthUnit and rounded to 4 places. The result is
            ' then mirrored into clearance.
            Dim utility As New VESTReadCavityData985.Extensions.classes.Utility

            'As per the Block Unit
            Me.modifiedClearanceAsPerBlockUnit = Math.Round(utility.GetValueFromInternalUnit(EvaluateToDoubleT(CStr(offset)), Me.LengthUnit), 4)
            Me.clearance = modifiedClearanceAsPerBlockUnit
        End If

    End Sub
#End Region

#Region " Get Bounding Box Of Cavities "

    ''' <summary>
    ''' Gets every cavity through lvar, which fills lstAllCavity, and keeps those on this face. It
    ''' routes each kept cavity to GetBoundingBoxOfCavity with a count that starts at 0, so
    ''' collFPBoundingBox is rebuilt from index 0 on every pass.
    ''' </summary>
    Private Sub GetBoundingBoxForCavitiesOnInsertingFace()
        Try
            Dim colAllCavity As New Collection
            Dim lstAllCavity As New List(Of VESTReadCavityData985.Extensions.classes.CavityData)
            Dim lstCavity As Object
            Dim count As Integer

            colAllCavity = lvar.GetAllCavityDataCollectionList(Me.iswApp, Me.oModelDoc, lstAllCavity)

            'Inserting Face, only normal stamp cavities considered, not the slot, 
            'surfaced and ambiguous cavities, Middle Platemark etc
            If Me.isFlatFace = True Then
                ' The LINQ query is deferred and runs when the For Each below enumerates it. A
                ' flat face matches on FaceLocation and any other face on ApparentFaceLocation.
                ' Both exclude slot and undercut cavities, case-insensitively. The conditions use
                ' And, so all of them are evaluated for every cavity.
                lstCavity = From cavity In lstAllCavity
                            Where cavity.FaceLocation.ToUpperInvariant = Me.FaceName.ToUpperInvariant _
                            And cavity.CavityType.ToUpperInvariant <> "SLOT".ToUpperInvariant _
                            And cavity.CavityType.ToUpperInvariant <> "UNDERCUT".ToUpperInvariant
            Else
                lstCavity = From cavity In lstAllCavity
                            Where cavity.ApparentFaceLocation.ToUpperInvariant = Me.FaceName.ToUpperInvariant _
                            And cavity.CavityType.ToUpperInvariant <> "SLOT".ToUpperInvariant _
                            And cavity.CavityType.ToUpperInvariant <> "UNDERCUT".ToUpperInvariant
            End If

            ' Footprint cavities go straight through. For other cavities, a non-empty Free1 skips
            ' the cavity entirely. A non-empty Free9 marks an envelope and goes straight through.
            ' Otherwise any attached O-ring grooves stand in for the cavity itself.
            For Each cavitydata As CavityData In lstCavity
                If cavitydata.IsFootPrint Then
                    GetBoundingBoxOfCavity(cavitydata, count)
                Else
                    If cavitydata.Free1 = "" Then
                        If cavitydata.Free9 <> "" Then
                            'Here Avoid the Footprint based Stamp Cavity, which has the envelope q/ value.
                            GetBoundingBoxOfCavity(cavitydata, count)
                        Else
                            Dim lstOrings As New Collection
                            lstOrings = cavitydata.GetAllORingGroovesAttachedToCavity()

                            ' Each groove gets its own circle, and the host cavity adds none. A
                            ' cavity with no grooves is boxed as itself.
                            If lstOrings.Count > 0 Then
                                For Each cavity As CavityData In lstOrings
                                    GetBoundingBoxOfCavity(cavity, count)
                                Next
                            Else
                                GetBoundingBoxOfCavity(cavitydata, count)
                            End If
                            lstOrings = Nothing
                        End If
                    End If
                End If
                cavitydata = Nothing
            Next

            colAllCavity = Nothing
            lstAllCavity = Nothing
            lstCavity = Nothing
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Appends one entry at index count and increments the ByRef count, so successive calls fill
    ''' consecutive slots. A non-footprint cavity always adds an entry. A footprint member adds one
    ''' only when it is the footprint itself (CavityID equals FootPrintID), so each footprint
    ''' appears once.
    ''' </summary>
    Private Sub GetBoundingBoxOfCavity(ByVal cavitydata As VESTReadCavityData985.Extensions.classes.CavityData, _
                                       ByRef count As Integer)
        If cavitydata.IsFootPrint = False Then

            ReDim Preserve collFPBoundingBox(0 To count)
            collFPBoundingBox(count).FPID = cavitydata.CavityID
            ' A non-empty Free9 hands the shape to GetBoundingBoxOfAssemblyEnvelope instead of
            ' building a circle.
            If cavitydata.Free9 <> String.Empty Then
                GetBoundingBoxOfAssemblyEnvelope(cavitydata, count)
            Else

                collFPBoundingBox(count).curveType = CurveType.Circle
                Dim circle As New PositionEmbossCavity.Circle

                ' Worked case: a face diameter of 10 with a clearance of 2 gives a radius of 10 /
                ' 2 + 2 = 7 around the 2D centre.
                circle.centerPoint = GetCenter2D(cavitydata)

                'Considering One Radius Out For Normal Cavities
                If cavitydata.CavityType.ToUpperInvariant = "ORING".ToUpperInvariant Then
                    'Ring Diameter + One Radius Out, Clearance
                    circle.radius = ((GetOringDia(cavitydata) / 2) + modifiedClearanceAsPerBlockUnit)
                Else
                    'Normal Cavity
                    circle.radius = ((Me.getDiaOnFace(cavitydata) / 2) + modifiedClearanceAsPerBlockUnit)
                End If

                collFPBoundingBox(count).Circle = circle

            End If
            ' Set after either branch, so envelope entries are tagged with the face too.
            collFPBoundingBox(count).FaceLocation = oFaceLocation

            count += 1
        Else
            ' Other members of the footprint return without adding an entry and leave count
            ' unchanged.
            If cavitydata.CavityID = cavitydata.FootPrintID Then

                ReDim Preserve collFPBoundingBox(0 To count)
                collFPBoundingBox(count).FPID = cavitydata.CavityID

                If cavitydata.Free9 <> String.Empty Then
                    GetBoundingBoxOfAssemblyEnvelope(cavitydata, count)
                Else

                    collFPBoundingBox(count).curveType = CurveType.Rectangle

                    Dim rectangle As New PositionEmbossCavity.Rectangle
                    Dim point1 As New PositionEmbossCavity.Point3D
                    Dim point2 As New PositionEmbossCavity.Point3D

                    ' Fills point1 and point2 ByRef. On a flat face the rectangle is already
                    ' offset by the centre and the clearance when it comes back.
                    Me.getEnvelopeBoundingBox(cavitydata, point1, point2)

                    rectangle.minPoint = point1
                    rectangle.maxPoint = point2

                    collFPBoundingBox(count).Rectangle = rectangle
                End If
                collFPBoundingBox(count).FaceLocation = oFaceLocation

                count += 1
            End If
        End If

    End Sub

#End Region

#Region "getOringDia()"

    ''' <summary>
    ''' The O-ring diameter arrives as text and is evaluated to a number, with no unit conversion
    ''' here.
    ''' </summary>
    Private Function GetOringDia(ByVal cavitydata As CavityData) As Double
        Return EvaluateToDoubleT(cavitydata.ORingInformation.diameter)
    End Function
#End Region


#Region " get dia on face "

    ''' <summary>
    ''' A plain cavity uses Circle0Dia. A sun cavity walks its stepped circles to find the diameter
    ''' at depth OffsetDistance. For step i, the code takes the drop from diameter i to diameter
    ''' i+1, times the cotangent of angle i (degrees / 57.29578 gives radians), halved; that is the
    ''' depth the taper spans. If no step matches, the loop ends without a Return and the function
    ''' yields 0.
    ''' </summary>
    Private Function getDiaOnFace(ByVal oCavity As VESTReadCavityData985.Extensions.classes.CavityData) As Double

        If oCavity.IsSunCavity = False Then
            Return EvaluateToDoubleT(oCavity.Circle0Dia)
        Else
            Dim i As Integer
            Dim dblCurrentDia As Double
            Dim dblCurrentCord As Double
            Dim dblCavDepth As Double
            Dim intLSCircleNumber As Short

            Dim dblAngle As Double

            ' CShort and CType throw on non-numeric text, and the exception reaches the caller's
            ' Catch.
            intLSCircleNumber = CShort(oCavity.LSCircleNumber)

            dblCavDepth = CType(oCavity.OffsetDistance, Double)

            For i = 0 To intLSCircleNumber
                dblCurrentDia = (EvaluateToDoubleT(oCavity.GetCircleDia(CShort(i))) -
                                 EvaluateToDoubleT(oCavity.GetCircleDia(CShort(i + 1)))) *
                                cot(EvaluateToDoubleT(oCavity.GetCircleAngle(CShort(i))) / 57.29578) / 2

                If i = 0 Then
                    ' Step 0 starts at its own depth; later steps add Circle0Depth to their depth.
                    dblCurrentCord = CType(oCavity.GetCircleDepth(CShort(i)), Double)
                Else
                    dblCurrentCord = CType(oCavity.GetCircleDepth(CShort(i)), Double) _
                                        + CType(oCavity.Circle0Depth, Double)
                End If

                ' Above the taper start, the step diameter applies unchanged.
                If dblCavDepth <= dblCurrentCord Then
                    Return EvaluateToDoubleT(oCavity.GetCircleDia(CShort(i)))
                ElseIf dblCavDepth < (dblCurrentCord + Math.Abs(dblCurrentDia)) Then
                    dblAngle =
                        (((dblCavDepth - dblCurrentCord) *
                          (EvaluateToDoubleT(oCavity.GetCircleDia(CShort(i))) - _
                           EvaluateToDoubleT(oCavity.GetCircleDia(CShort(i + 1)))))) / dblCurrentDia

                    Return EvaluateToDoubleT(oCavity.GetCircleDia(CShort(i))) - Math.Abs(dblAngle)
                End If
            Next

        End If

    End Function

#End Region
#Region " Get Center 2D "

    ''' <summary>
    ''' Gets the cavity centre in model coordinates and converts each coordinate to LengthUnit.
    ''' Non-footprint cavities on a non-flat face get the 3D point as is. Otherwise the point is
    ''' projected onto the named face's 2D axes and z is not set.
    ''' </summary>
    Private Function GetCenter2D(ByVal oCavity As VESTReadCavityData985.Extensions.classes.CavityData) As Point3D
        Dim oCenter As New Point3D
        Dim oMathPoint As MathPoint
        Dim oCavityPoint As VelviNex.Cavity.CenterPoint

        Dim utility As New VESTReadCavityData985.Extensions.classes.Utility
        If oCavity.CavityCenterModelCord(oMathPoint) Then

            Dim data As Double() = New Double(2) {}

            data(0) = utility.GetValueFromInternalUnit((oMathPoint.ArrayData)(0), Me.LengthUnit)
            data(1) = utility.GetValueFromInternalUnit((oMathPoint.ArrayData)(1), Me.LengthUnit)
            data(2) = utility.GetValueFromInternalUnit((oMathPoint.ArrayData)(2), Me.LengthUnit)

            ' Writes the converted values back so MathPointToUnitPoint sees LengthUnit values
            ' rather than internal units.
            oMathPoint.ArrayData = data
            oCavityPoint = utility.MathPointToUnitPoint(oMathPoint)
        End If
        utility = Nothing

        'If Not On Inserting Face, then no need of Updated Cordinates
        If Me.isFlatFace = False And oCavity.IsFootPrint = False Then
            oCenter.x = oCavityPoint.X
            oCenter.y = oCavityPoint.Y
            oCenter.z = oCavityPoint.Z
        Else
            ' Each face picks two model axes, some negated. Example: model point (1, 2, 3) gives
            ' (1, -3) on A, (3, 2) on D and (-1, 2) on F. A face name other than A to F leaves x
            ' and y at their defaults.
            Select Case Me.FaceName.Trim.ToUpper
                Case "A"
                    oCenter.x = oCavityPoint.X
                    oCenter.y = -oCavityPoint.Z
                Case "B"
                    oCenter.x = oCavityPoint.X
                    oCenter.y = oCavityPoint.Y
                Case "C"
                    oCenter.x = oCavityPoint.X
                    oCenter.y = oCavityPoint.Z
                Case "D"
                    oCenter.x = oCavityPoint.Z
                    oCenter.y = oCavityPoint.Y
                Case "E"
                    oCenter.x = -oCavityPoint.Z
                    oCenter.y = oCavityPoint.Y
                Case "F"
                    oCenter.x = -oCavityPoint.X
                    oCenter.y = oCavityPoint.Y
            End Select
        End If
        Return oCenter
    End Function

#End Region

#Region " Get Envelope Bounding Box "

    ''' <summary>
    ''' The envelope text comes from Free9 first. For a footprint, it comes from the first member
    ''' cavity, read in metres, whose PortApplicationName equals "BH1" case-insensitively. Otherwise
    ''' the method exits and leaves the points untouched. The text is split on semicolons and its 2D
    ''' extents are accumulated, then rotated by the envelope angle and placed on the face.
    ''' </summary>
    Private Sub getEnvelopeBoundingBox(ByVal oCavityData As VESTReadCavityData985.Extensions.classes.CavityData,
                                       ByRef minPoint As Point3D,
                                       ByRef maxPoint As Point3D)
        Dim envelopeDim As String

        If oCavityData.Free9 <> String.Empty Then
            envelopeDim = oCavityData.Free9
        ElseIf oCavityData.IsFootPrint Then

            Dim collCavityFeatures As New Collection

            Dim obj As Object = collCavityFeatures
            Dim cavityData As VESTReadCavityData985.Extensions.classes.CavityData
            oCavityData.GetAllCavitiesOfFootprint(obj)
            collCavityFeatures = DirectCast(obj, Collection)

            If collCavityFeatures.Count <> 0 AndAlso collCavityFeatures Is Nothing = False Then
                For Each feat As SolidWorks.Interop.sldworks.Feature In collCavityFeatures
                    cavityData = New VESTReadCavityData985.Extensions.classes.CavityData(Me.iswApp, _
                                                                feat, _
                                                                Nothing, _
                                                                SolidWorks.Interop.swconst.swLengthUnit_e.swMETER)

                    ' Members that fail PrepareCavityForRead are passed over.
                    If cavityData.PrepareCavityForRead() = True Then
                        If cavityData.PortApplicationName.ToUpperInvariant _
                            = "BH1".ToUpperInvariant Then

                            envelopeDim = cavityData.EnvelopDimensions


                            Exit For
                        End If
                    End If
                Next
            End If
            cavityData = Nothing
            collCavityFeatures = Nothing
        Else
            Exit Sub
        End If

        ' True until the first segment is read. The first segment seeds the extents, and later
        ' segments only widen them.
        Dim isLineFlag As Boolean = True
        Dim minx As Double
        Dim maxx As Double
        Dim miny As Double
        Dim maxy As Double

        ' These flags record whether each current extreme came from an arc (True) or a line
        ' (False).
        Dim isMinX As Boolean
        Dim isMaxX As Boolean
        Dim isMinY As Boolean
        Dim isMaxY As Boolean


        Dim arrEnvelopeDim As String() = Split(envelopeDim, ";")

        ' Changing i inside the For loop skips tokens: "A" plus 6 numbers and "L" plus 4 numbers.
        ' The loop's own step then moves past the last number. Unrecognised tokens are stepped
        ' over one at a time.
        For i As Integer = 0 To UBound(arrEnvelopeDim)
            'to tackle arc
            If arrEnvelopeDim(i) = "A" Then
                Dim p1 As New Point2D
                p1.X = CType(arrEnvelopeDim(i + 1), Double)
                p1.Y = CType(arrEnvelopeDim(i + 2), Double)

                Dim p2 As New Point2D
                p2.X = CType(arrEnvelopeDim(i + 3), Double)
                p2.Y = CType(arrEnvelopeDim(i + 4), Double)

                Dim p3 As New Point2D
                p3.X = CType(arrEnvelopeDim(i + 5), Double)
                p3.Y = CType(arrEnvelopeDim(i + 6), Double)

                Dim pn1 As New Point2D
                Dim pn2 As New Point2D

                ' The three arc points are passed third point first. The returned pn1 and pn2 are
                ' the arc's lower and upper corners.
                Call GetBoundingBoxOfCurve(p3, p1, p2, pn1, pn2)
                If isLineFlag Then
                    isMinX = True
                    isMaxX = True
                    minx = pn1.X
                    maxx = pn2.X

                    isMinY = True
                    isMaxY = True
                    miny = pn1.Y
                    maxy = pn2.Y
                    isLineFlag = False
                Else
                    If minx > pn1.X Then
                        minx = pn1.X
                        isMinX = True
                    End If
                    If maxx < pn2.X Then
                        maxx = pn2.X
                        isMaxX = True
                    End If
                    If miny > pn1.Y Then
                        miny = pn1.Y
                        isMinY = True
                    End If
                    If maxy < pn2.Y Then
                        maxy = pn2.Y
                        isMaxY = True
                    End If
                End If

                i = i + 6
            ElseIf arrEnvelopeDim(i) = "L" Then
                If isLineFlag Then

                    isMinX = False
                    isMaxX = False

                    'x dimension
                    If CType(arrEnvelopeDim(i + 1), Double) > CType(arrEnvelopeDim(i + 3), Double) Then
                        minx = CType(arrEnvelopeDim(i + 3), Double)
                        maxx = CType(arrEnvelopeDim(i + 1), Double)
                    Else
                        minx = CType(arrEnvelopeDim(i + 1), Double)
                        maxx = CType(arrEnvelopeDim(i + 3), Double)
                    End If

                    'y dimension
                    isMinY = False
                    isMaxY = False

                    If CType(arrEnvelopeDim(i + 2), Double) > CType(arrEnvelopeDim(i + 4), Double) Then
                        miny = CType(arrEnvelopeDim(i + 4), Double)
                        maxy = CType(arrEnvelopeDim(i + 2), Double)
                    Else
                        miny = CType(arrEnvelopeDim(i + 2), Double)
                        maxy = CType(arrEnvelopeDim(i + 4), Double)
                    End If
                    isLineFlag = False
                Else
                    'x dimension
                    If CType(arrEnvelopeDim(i + 1), Double) > CType(arrEnvelopeDim(i + 3), Double) Then
                        If minx > CType(arrEnvelopeDim(i + 3), Double) Then
                            minx = CType(arrEnvelopeDim(i + 3), Double)
                            isMinX = False
                        End If
                        If maxx < CType(arrEnvelopeDim(i + 1), Double) Then
                            maxx = CType(arrEnvelopeDim(i + 1), Double)
                            isMaxX = False
                        End If
                    Else
                        If minx > CType(arrEnvelopeDim(i + 1), Double) Then
                            minx = CType(arrEnvelopeDim(i + 1), Double)
                            isMinX = False
                        End If
                        If maxx < CType(arrEnvelopeDim(i + 3), Double) Then
                            maxx = CType(arrEnvelopeDim(i + 3), Double)
                            isMaxX = False
                        End If
                    End If

                    'y dimension
                    If CType(arrEnvelopeDim(i + 2), Double) > CType(arrEnvelopeDim(i + 4), Double) Then
                        If miny > CType(arrEnvelopeDim(i + 4), Double) Then
                            miny = CType(arrEnvelopeDim(i + 4), Double)
                            isMinY = False
                        End If
                        If maxy < CType(arrEnvelopeDim(i + 2), Double) Then
                            maxy = CType(arrEnvelopeDim(i + 2), Double)
                            isMaxY = False
                        End If
                    Else
                        If miny > CType(arrEnvelopeDim(i + 2), Double) Then
                            miny = CType(arrEnvelopeDim(i + 2), Double)
                            isMinY = False
                        End If
                        If maxy < CType(arrEnvelopeDim(i + 4), Double) Then
                            maxy = CType(arrEnvelopeDim(i + 4), Double)
                            isMaxY = False
                        End If
                    End If
                End If
                i = i + 4
            End If
        Next

        ' Only exact angles of 0, 90, 180 and 270 rotate the box about the origin,
        ' counterclockwise. Any other angle keeps it unrotated. Example at 90: x 0..10 and y 0..5
        ' become x -5..0 and y 0..10.
        Dim intEnvelopeAngle As Double = MOrificePlug.evaluateCircleDia(oCavityData.FPEnvelopeAngle)
        If intEnvelopeAngle = 0 Then
            minPoint.x = minx
            minPoint.y = miny
            maxPoint.x = maxx
            maxPoint.y = maxy
        ElseIf intEnvelopeAngle = 90 Then
            minPoint.x = -maxy
            minPoint.y = minx
            maxPoint.x = -miny
            maxPoint.y = maxx
        ElseIf intEnvelopeAngle = 180 Then
            minPoint.x = -maxx
            minPoint.y = -maxy
            maxPoint.x = -minx
            maxPoint.y = -miny
        ElseIf intEnvelopeAngle = 270 Then
            minPoint.x = miny
            minPoint.y = -maxx
            maxPoint.x = maxy
            maxPoint.y = -minx
        Else
            minPoint.x = minx
            minPoint.y = miny
            maxPoint.x = maxx
            maxPoint.y = maxy
        End If

        'set the min point and max point in XY on 3D face.  
        Dim oMp As MathPoint
        ' On a non-flat face, the rotated box and the model-space centre go to
        ' GetCavityBoundingBoxOnChamfer. In this method the clearance is added only in the
        ' flat-face branch.
        If Me.isFlatFace = False Then
            If oCavityData.CavityCenterModelCord(oMp) Then
                Call GetCavityBoundingBoxOnChamfer(minPoint, maxPoint, oMp)
                oMp = Nothing
            End If
        Else

            ' The box is moved to the face centre and grown by the clearance on each side.
            ' Example: centre (100, 50), box x -5..0 and y 0..10, clearance 2 give x 93..102 and y
            ' 48..62.
            Dim center As Point3D = GetCenter2D(oCavityData)

            'Offsetting the FP Envelope Boundig Box Distance by Clearance
            minPoint.x = center.x + minPoint.x - modifiedClearanceAsPerBlockUnit
            minPoint.y = center.y + minPoint.y - modifiedClearanceAsPerBlockUnit
            maxPoint.x = center.x + maxPoint.x + modifiedClearanceAsPerBlockUnit
            maxPoint.y = center.y + maxPoint.y + modifiedClearanceAsPerBlockUnit

        End If
    End Sub

#End Region
End Class
