' Collects faces of a solid body and picks block faces by their unit normal. It also copies
' cavity-structure values into BoltHole records and decides whether two records describe the same
' hole. GetFacesFromExistingBody returns a 0-based Object array of Face2, which is the shape
' getBlockFaceByName walks with LBound/UBound. PopulateBHs and PopulateABH share one field
' mapping; the first writes into an array slot it may grow, and the second writes into a single
' record. IsBHSame compares the stepped diameters, depths and angles, then applies a rule on
' Free7.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swcommands
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.VCOtherReporting
Imports SolidWorks.Interop.VCProperty
Imports SolidWorks.Interop.VSTAVestaEngineeringHiddenCommands

Imports System
Imports System.Windows.Forms
Imports Microsoft.Office.Interop.Excel
Partial Public Class CavityByRevolution
    ''' <summary>
    ''' Returns Nothing when the document has no solid bodies or no face qualifies, because arFaces
    ''' is never dimensioned in those cases. Only one body is scanned: the first whose index-0
    ''' feature is an Extrusion, or else the last body, since the loop leaves bBase on the last
    ''' element when it never exits early.
    ''' </summary>
    Function GetFacesFromExistingBody(ByRef oPartDoc As ModelDoc2)
        Dim vSolids As Object
        Dim bBase As Body2
        Dim face As Face2
        Dim vBase As Object
        Dim nface As Face2
        Dim vNext As Object
        Dim tBase As Object
        Dim ii As Integer
        Dim jj As Short
        Dim arFaces() As Object
        Dim nSCode As Short 'Functions Return Error Code

        ' The False argument asks GetBodies2 for hidden solid bodies as well as visible ones.
        vSolids = oPartDoc.GetBodies2(swBodyType_e.swSolidBody, False)
        If Not IsNothing(vSolids) Then
            bBase = vSolids(0)

            For jj = LBound(vSolids) To UBound(vSolids)
                bBase = vSolids(jj)
                If bBase.GetFeatures(0).GetTypeName().ToString().ToUpperInvariant() = UCaseN("Extrusion") Then Exit For
            Next

            If Not bBase Is Nothing Then
                face = bBase.GetFirstFace
                nSCode = 0
                While Not face Is Nothing

                    ' A face is kept only when its owning feature's type is Extrusion, Cut or
                    ' Chamfer; faces of any other feature type are passed over.
                    If UCaseN(face.GetFeature.GetTypeName)=UCaseN("Extrusion") Or UCaseN(face.GetFeature.GetTypeName)=UCaseN("Cut") Or UCaseN(face.GetFeature.GetTypeName)=UCaseN("Chamfer") Then
                        If UCaseN(face.GetFeature.GetTypeName)=UCaseN("Cut") Then
                            ' Cut faces that layoutVariables.IsStamping accepts are skipped. The
                            ' face must be advanced before Continue While, or the loop would test
                            ' the same face forever.
                            If layoutVariables.IsStamping(face.GetFeature) Then
                                face = face.GetNextFace
                                Continue While
                            End If
                        End If
                        ' The array grows by one slot per accepted face and nSCode counts them.
                        ' For example, on the third accepted face ReDim makes index 2 the last
                        ' slot, the face goes there, and nSCode becomes 3.
                        ReDim Preserve arFaces(nSCode)
                        arFaces(nSCode) = face
                        nSCode = nSCode + 1
                    End If
                    face = face.GetNextFace
                End While
            End If

            bBase = Nothing
        End If

        bBase = Nothing
        nface = Nothing

        ' The result keeps the order of the body's face walk, so callers that take the first match
        ' depend on that order.
        GetFacesFromExistingBody = arFaces
    End Function
    ''' <summary>
    ''' Maps a letter to an axis-aligned normal: A is +Y, B is +Z, C is -Y, D is -X, E is +X and F
    ''' is -Z. The name is trimmed and upper-cased first, and the first face in array order whose
    ''' normal component is within 1e-6 of the target wins. For example, " f" with a face normal of
    ''' (0, 0, -1) gives |(-1) - (-1)| = 0, so that face is returned. An unknown letter or no match
    ''' returns Nothing.
    ''' </summary>
    Public Function getBlockFaceByName(ByVal faces As Object, ByVal FaceName As String) As Face2
        Dim i As Integer
        Dim nface As Face2 = Nothing
        Dim vNext As Object
        Dim util As New VESTReadCavityData985.Extensions.classes.Utility

        For i = LBound(faces) To UBound(faces)
            nface = faces(i)
            ' Nothing entries in the array are skipped rather than read.
            If Not nface Is Nothing Then
                vNext = nface.Normal
                Select Case FaceName.Trim.ToUpperInvariant
                    Case "A"
                        If Math.Abs(vNext(1) - 1) < 0.000001 Then
                            Return nface
                        End If
                    Case "B"
                        If Math.Abs(vNext(2) - 1) < 0.000001 Then
                            Return nface
                        End If
                    Case "C"
                        If Math.Abs(vNext(1) - (-1)) < 0.000001 Then
                            Return nface
                        End If
                    Case "D"
                        If Math.Abs(vNext(0) - (-1)) < 0.000001 Then
                            Return nface
                        End If
                    Case "E"
                        If Math.Abs(vNext(0) - 1) < 0.000001 Then
                            Return nface
                        End If
                    Case "F"
                        If Math.Abs(vNext(2) - (-1)) < 0.000001 Then
                            Return nface
                        End If
                End Select

            End If
        Next i
        Return Nothing
    End Function

    ''' <summary>
    ''' When IndexofBH is past the current upper bound, ReDim Preserve extends the array to that
    ''' index. Existing entries are kept, and any slots between the old end and the new index get
    ''' default values. Here Comments comes from Free8.
    ''' </summary>
    Private Function PopulateBHs(ByRef BHs() As BoltHole, ByVal IndexofBH As Int16, BHCavityStructure As VESTCavityStructure985.CCavityStructure)
        If IndexofBH > UBound(BHs) Then
            ReDim Preserve BHs(IndexofBH)
        End If

        BHs(IndexofBH).Step0Dia = BHCavityStructure.Circle0Dia
        BHs(IndexofBH).Step0Depth = BHCavityStructure.Circle0Depth
        BHs(IndexofBH).Step0Angle = BHCavityStructure.Circle0Angle
        BHs(IndexofBH).Step1Dia = BHCavityStructure.Circle1Dia
        BHs(IndexofBH).Step1Depth = BHCavityStructure.Circle1Depth
        BHs(IndexofBH).Step1Angle = BHCavityStructure.Circle1Angle
        BHs(IndexofBH).Step12Dia = BHCavityStructure.Circle12Dia
        BHs(IndexofBH).Step12Depth = BHCavityStructure.Circle12Depth
        BHs(IndexofBH).Step12Angle = BHCavityStructure.Circle12Angle
        BHs(IndexofBH).ThreadStep0 = BHCavityStructure.ThreadCircle
        BHs(IndexofBH).ThreadSize0 = BHCavityStructure.ThreadSize
        BHs(IndexofBH).ThreadClass0 = BHCavityStructure.ThreadClass
        BHs(IndexofBH).ThreadPitch0 = BHCavityStructure.ThreadPitch
        BHs(IndexofBH).ThreadStep1 = BHCavityStructure.ThreadCircle1
        BHs(IndexofBH).ThreadSize1 = BHCavityStructure.ThreadSize1
        BHs(IndexofBH).ThreadClass1 = BHCavityStructure.ThreadClass1
        BHs(IndexofBH).ThreadPitch1 = BHCavityStructure.ThreadPitch1
        BHs(IndexofBH).MSOperation0 = BHCavityStructure.MachineOperation1
        BHs(IndexofBH).MSDia0 = BHCavityStructure.MachineDia1
        BHs(IndexofBH).MSDepth0 = BHCavityStructure.MachineDepth1
        BHs(IndexofBH).MSRemarks0 = BHCavityStructure.MachineTool1
        BHs(IndexofBH).MSOperation1 = BHCavityStructure.MachineOperation2
        BHs(IndexofBH).MSDia1 = BHCavityStructure.MachineDia2
        BHs(IndexofBH).MSDepth1 = BHCavityStructure.MachineDepth2
        BHs(IndexofBH).MSRemarks1 = BHCavityStructure.MachineTool2
        BHs(IndexofBH).Comments = BHCavityStructure.Free8
        BHs(IndexofBH).MaxPilotDia = BHCavityStructure.MaxCircle12Dia
        BHs(IndexofBH).CavityID = BHCavityStructure.CavityID
        BHs(IndexofBH).PortAppName = BHCavityStructure.PortApplicationName
        ' Free7 is always set to a string, so a Nothing or empty Free8 both become "". IsBHSame
        ' depends on Free7 in its last check.
        If BHCavityStructure.Free8 Is Nothing Then
            BHs(IndexofBH).Free7 = ""
        Else
            If BHCavityStructure.Free8 = "" Then
                BHs(IndexofBH).Free7 = ""
            Else
                BHs(IndexofBH).Free7 = BHCavityStructure.Free8
            End If
        End If

        ' Each call replaces the collection with a new one holding only this cavity structure,
        ' keyed by its CavityID. Anything previously in the slot's collection is dropped.
        BHs(IndexofBH).CavityStructures = New VESTCavityStructure985.CCavityStructs
        BHs(IndexofBH).CavityStructures.Add(BHCavityStructure, BHCavityStructure.CavityID)

    End Function
    ''' <summary>
    ''' Applies the same mapping as PopulateBHs to one record passed ByRef, with no array growth.
    ''' Unlike PopulateBHs, Comments is taken from Free7 here.
    ''' </summary>
    Private Sub PopulateABH(ByRef BHs As BoltHole, BHCavityStructure As VESTCavityStructure985.CCavityStructure)

        BHs.Step0Dia = BHCavityStructure.Circle0Dia
        BHs.Step0Depth = BHCavityStructure.Circle0Depth
        BHs.Step0Angle = BHCavityStructure.Circle0Angle
        BHs.Step1Dia = BHCavityStructure.Circle1Dia
        BHs.Step1Depth = BHCavityStructure.Circle1Depth
        BHs.Step1Angle = BHCavityStructure.Circle1Angle
        BHs.Step12Dia = BHCavityStructure.Circle12Dia
        BHs.Step12Depth = BHCavityStructure.Circle12Depth
        BHs.Step12Angle = BHCavityStructure.Circle12Angle
        BHs.ThreadStep0 = BHCavityStructure.ThreadCircle
        BHs.ThreadSize0 = BHCavityStructure.ThreadSize
        BHs.ThreadClass0 = BHCavityStructure.ThreadClass
        BHs.ThreadPitch0 = BHCavityStructure.ThreadPitch
        BHs.ThreadStep1 = BHCavityStructure.ThreadCircle1
        BHs.ThreadSize1 = BHCavityStructure.ThreadSize1
        BHs.ThreadClass1 = BHCavityStructure.ThreadClass1
        BHs.ThreadPitch1 = BHCavityStructure.ThreadPitch1
        BHs.MSOperation0 = BHCavityStructure.MachineOperation1
        BHs.MSDia0 = BHCavityStructure.MachineDia1
        BHs.MSDepth0 = BHCavityStructure.MachineDepth1
        BHs.MSRemarks0 = BHCavityStructure.MachineTool1
        BHs.MSOperation1 = BHCavityStructure.MachineOperation2
        BHs.MSDia1 = BHCavityStructure.MachineDia2
        BHs.MSDepth1 = BHCavityStructure.MachineDepth2
        BHs.MSRemarks1 = BHCavityStructure.MachineTool2
        BHs.Comments = BHCavityStructure.Free7
        BHs.MaxPilotDia = BHCavityStructure.MaxCircle12Dia
        BHs.CavityID = BHCavityStructure.CavityID
        BHs.PortAppName = BHCavityStructure.PortApplicationName
        ' The collection is rebuilt before Free7 is set, but the values written match PopulateBHs
        ' apart from Comments.
        BHs.CavityStructures = New VESTCavityStructure985.CCavityStructs
        BHs.CavityStructures.Add(BHCavityStructure, BHCavityStructure.CavityID)

        If BHCavityStructure.Free8 Is Nothing Then
            BHs.Free7 = ""
        Else
            If BHCavityStructure.Free8 = "" Then
                BHs.Free7 = ""
            Else
                BHs.Free7 = BHCavityStructure.Free8
            End If
        End If
    End Sub

    ''' <summary>
    ''' Any single mismatch returns False. Diameters and depths must be exactly equal, while angles
    ''' are first evaluated to doubles and rounded to three decimals.
    ''' </summary>
    Public Function IsBHSame(ByVal BH1 As BoltHole, ByVal BH2 As BoltHole) As Boolean
        If BH1.Step0Dia = BH2.Step0Dia Then
            If BH1.Step0Depth = BH2.Step0Depth Then
                ' Rounding to three places lets small differences pass. For example, 118.0004 and
                ' 117.9996 both round to 118.000 and match, but 118.0004 and 118.0006 round to
                ' 118.000 and 118.001 and do not.
                If Math.Round(CommonFunctions.EvaluateToDoubleT(BH1.Step0Angle), 3) = Math.Round(CommonFunctions.EvaluateToDoubleT(BH2.Step0Angle), 3) Then
                    If BH1.Step1Dia = BH2.Step1Dia Then
                        If BH1.Step1Depth = BH2.Step1Depth Then
                            If Math.Round(CommonFunctions.EvaluateToDoubleT(BH1.Step1Angle), 3) = Math.Round(CommonFunctions.EvaluateToDoubleT(BH2.Step1Angle), 3) Then
                                If (BH1.Step12Dia) = (BH2.Step12Dia) Then
                                    If BH1.Step12Depth = BH2.Step12Depth Then
                                        If Math.Round(CommonFunctions.EvaluateToDoubleT(BH1.Step12Angle), 3) = Math.Round(CommonFunctions.EvaluateToDoubleT(BH2.Step12Angle), 3) Then
                                            Try
                                                ' Free7 rule: if only one record has a value, they
                                                ' differ only when that value is "false" in any
                                                ' letter case. If both have values, they must be
                                                ' equal ignoring case, and BH2 being "false" rejects
                                                ' outright. If both are Nothing, the records are the
                                                ' same.
                                                If BH1.Free7 Is Nothing And BH2.Free7 Is Nothing = False Then
                                                    If BH2.Free7.ToUpperInvariant = "False".ToUpperInvariant Then
                                                        Return False
                                                    End If
                                                ElseIf BH2.Free7 Is Nothing And BH1.Free7 Is Nothing = False Then
                                                    If BH1.Free7.ToUpperInvariant = "False".ToUpperInvariant Then
                                                        Return False
                                                    End If
                                                ElseIf BH2.Free7 Is Nothing = False And BH1.Free7 Is Nothing = False Then
                                                    If BH2.Free7.ToUpperInvariant = "False".ToUpperInvariant Then
                                                        Return False
                                                    End If
                                                    If BH1.Free7.ToUpperInvariant <> BH2.Free7.ToUpperInvariant Then
                                                        Return False
                                                    End If
                                                End If

                                            Catch ex As Exception

                                            End Try

                                            ' Reached when all nine step values match and no Free7
                                            ' rule has rejected the pair.
                                            Return True
                                        Else
                                            Return False
                                        End If
                                    Else
                                        Return False
                                    End If
                                Else
                                    Return False
                                End If

                            Else
                                Return False
                            End If
                        Else
                            Return False
                        End If
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function

 
End Class
