' Validates, positions and builds offset holes inside a selected cavity, and sets of four mounting
' holes near the corners of a manifold face, as part of the CavityByRevolution class.
' CreatePlaneOffsetHole checks that the new hole fits inside the selected cavity and rounds the
' last step depth. It then either builds a virtual footprint inside one undo block or hands the
' work to CreateOffsetHole. MountingHoles reads the manifold size and the edge distance, picks
' four corner points from the face letter and rejects out-of-face or overlapping layouts. It then
' calls CreateMountingHole once per point. Both paths copy library cavity data into a
' CCavityStructure through CopyDataInStructure and rely on the shared swApp, partDoc, LengthUnit
' and mdlInsertCavity state.
Imports System
Imports System.Runtime.InteropServices
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports Microsoft.VisualBasic
Imports System.Linq
Imports System.Text
Imports System.Math
Imports System.Xml.XPath
Imports VESTCavityStructure985
Imports VESTReadCavityData985.Extensions
Imports VestLocalization.ResManager
Imports VESTDRC985.Extensions

Imports CavityXSectionControl985

Partial Public Class CavityByRevolution

    ''' <summary>
    ''' Returns False only when no face can be found or the hole does not fit inside the selected
    ''' cavity; otherwise it returns True after the virtual or real hole is built. The caller
    ''' supplies the insertion point used in the fit check.
    ''' </summary>
    Private Function CreatePlaneOffsetHole(ByRef oOffsetHoleFormObj As FInsertOffsetHole, ByRef offsetHoleCavity As VelviNex.Cavity, Optional ByRef dAngleBeta As Double = 0, Optional ByRef dAngleAlpha As Double = 0, Optional ByRef oface As Face2 = Nothing, Optional ByRef oInsertionPoint As MathPoint = Nothing) As Boolean

        ' With no face passed in, the selected cavity's own face is used, so the hole lands on the
        ' same face as its parent cavity.
        If oface Is Nothing Then
            If Not MOrificePlug.selectedCavityData.GetCavityFace(oface) Then
                MsgBox(resManager.GetString("CouldNotFindFaceObject"), MsgBoxStyle.Critical, "MDTools")
                Return False
            End If
        End If

        Dim bottomPortNetName As String

        'The offset hole must lie within the selected cavity
        If MOrificePlug.selectedCavityData IsNot Nothing Then
            Dim cavityCenter As MathPoint = Nothing
            If MOrificePlug.selectedCavityData.CavityCenterModelCord(cavityCenter) Then
                cavityCenter = GetNearestPointOnFace(swMathUtil, oface, cavityCenter.ArrayData(0), cavityCenter.ArrayData(1), cavityCenter.ArrayData(2))
                ' Fit rule: the cavity center is projected onto the face, and its distance to the
                ' insertion point (converted to LengthUnit) plus half the smallest offset-hole
                ' diameter must not exceed half the largest existing diameter. For example, max
                ' 20, min 6 and distance 6 give 6 + 3 = 9 ≤ 10, which passes, while distance 8
                ' gives 11 > 10, which is rejected. If the center cannot be computed, the check is
                ' skipped.
                If Not (GetValueFromInternalUnit(GetDistanceBetweenPoints(cavityCenter, oInsertionPoint), LengthUnit) + GetMinDiaOffsetHole(offsetHoleCavity) / 2 <= GetMaxDiaExistingCavity(MOrificePlug.selectedCavityData) / 2) Then
                    MsgBox(resManager.GetString("OffsetHoleMustBeWithinTheSelectedCavity"), MsgBoxStyle.Information, "MDTools")
                    Return False
                End If
            End If
            cavityCenter = Nothing
        End If

        ' Computed once before the branch, so both the virtual and the real path assign the same
        ' bottom-port net name to the new hole.
        bottomPortNetName = GetBottomPortNetName(MOrificePlug.selectedCavityData)

        ' The last step depth of the offset hole is updated from the height computed for the
        ' selected cavity before any depth rounding below.
        UpdateLastStepDepthOffsetHole(offsetHoleCavity, GetCavityHeightForOffsetHole(swApp, partDoc, LengthUnit, MOrificePlug.selectedCavityData))

        ' Circle 12 takes precedence over circle 0. Only the first non-blank depth is rounded,
        ' using that same circle's diameter and angle and nDecimalDepth decimals. A depth that is
        ' blank after trimming counts as unset.
        If offsetHoleCavity.Circle12Depth.Trim() <> "" Then
            offsetHoleCavity.SetCircleDepth(12, CStr(layoutVariables.GetDrillDepthAccToPrecision(CDbl(offsetHoleCavity.Circle12Depth), evaluateCircleDia(offsetHoleCavity.GetCircleDia(12)), CDbl(offsetHoleCavity.GetCircleAngle(12)), mdlFunctions.nDecimalDepth)))
        ElseIf offsetHoleCavity.Circle0Depth.Trim() <> "" Then
            offsetHoleCavity.SetCircleDepth(0, CStr(layoutVariables.GetDrillDepthAccToPrecision(CDbl(offsetHoleCavity.Circle0Depth), evaluateCircleDia(offsetHoleCavity.GetCircleDia(0)), CDbl(offsetHoleCavity.GetCircleAngle(0)), mdlFunctions.nDecimalDepth)))
        End If

        ' In virtual mode the footprint insertion and attribute writes are grouped into one undo
        ' object named by the InsertOffsetHole resource.
        If MOrificePlug.selectedCavityData.IsVirtual Then
            partDoc.Extension.StartRecordingUndoObject()

            Dim offsetHoleStructure As New CCavityStructure
            Dim offsetFootprint As VESTVirtualFeature985.VirtualFootprint

            ' bFpData False copies the full cavity data, and bCreateNewGUID True gives the offset
            ' hole its own ID instead of the library one.
            If CopyDataInStructure(offsetHoleCavity, offsetHoleStructure, False, True) Then
                offsetHoleStructure.ComponentID = Trim(oOffsetHoleFormObj.txtComponentID.Text)
                offsetHoleStructure.AngleAlpha = dAngleAlpha
                offsetHoleStructure.AngleBeta = dAngleBeta
                offsetHoleStructure.Port1NetName = bottomPortNetName
                ' Free1 carries the parent cavity ID only when the constrained box is checked;
                ' otherwise it keeps whatever CopyDataInStructure left there.
                If oOffsetHoleFormObj.chkISConstrained.CheckState = System.Windows.Forms.CheckState.Checked Then offsetHoleStructure.Free1 = MOrificePlug.selectedCavityData.CavityID

                offsetFootprint = New VESTVirtualFeature985.VirtualFootprint(swApp, partDoc, LengthUnit, offsetHoleStructure, Nothing)
                offsetFootprint.ComponetID = Trim(oOffsetHoleFormObj.txtComponentID.Text)
                offsetFootprint.InsertCavity(oface, oInsertionPoint, 0, True, True)

                Dim virtualFeature As Feature = offsetFootprint.GetFeature
                ' The parent feature ID attribute is written in every case. The parent's child
                ' list is updated only when the hole is constrained.
                SetVirtualCavAttribute(swApp, partDoc, virtualFeature, "VirtualParentFeatureID", CStr(MOrificePlug.selectedCavityData.swFeature.GetID()))
                If oOffsetHoleFormObj.chkISConstrained.CheckState = System.Windows.Forms.CheckState.Checked Then offsetFootprint.UpdateChildInfoInParent(CStr(MOrificePlug.selectedCavityData.swFeature.GetID()), CStr(virtualFeature.GetID()))
            End If

            partDoc.Extension.FinishRecordingUndoObject2(resManager.GetString("InsertOffsetHole"), True)
            partDoc.ClearUndoList()

            offsetHoleStructure = Nothing
            offsetFootprint = Nothing
        Else
            ' Non-virtual mode builds a real feature with the same face, point, angles and
            ' computed net name.
            CreateOffsetHole(oOffsetHoleFormObj, offsetHoleCavity, oface, oInsertionPoint, bottomPortNetName, dAngleBeta, dAngleAlpha)
        End If

        Return True

    End Function

    ''' <summary>
    ''' Copies library cavity fields into the structure and always returns True. bFpData selects
    ''' footprint-only fields instead of the full cavity set. bCreateNewGUID chooses a fresh GUID
    ''' over the cavity's own ID.
    ''' </summary>
    Public Function CopyDataInStructure(ByRef cavity As VelviNex.Cavity, ByRef cavityStruct As CCavityStructure, Optional ByRef bFpData As Boolean = False, Optional ByRef bCreateNewGUID As Boolean = True) As Boolean

        If bCreateNewGUID = True Then
            cavityStruct.CavityID = GetGUID()
        Else
            cavityStruct.CavityID = cavity.CavityID    'Not traceable if changed
        End If

        cavityStruct.CavityName = cavity.CavityName
        cavityStruct.CavityType = cavity.CavityType   'SV or SVO or VC or VV
        cavityStruct.CavityIDMachining = cavity.CavityIDMachining

        cavityStruct.LibraryName = cavity.LibraryName

        Dim i As Short
        ' Circles 0 to 12 (13 entries) are copied only when the getter returns something, so
        ' missing values leave the structure's defaults untouched.
        For i = 0 To 12
            If cavity.GetCircleAngle(i) IsNot Nothing Then
                cavityStruct.SetCircleAngle(i, cavity.GetCircleAngle(i))  'Store angle
            End If
            If cavity.GetCircleDepth(i) IsNot Nothing Then
                cavityStruct.SetCircleDepth(i, cavity.GetCircleDepth(i))  'Store depth
            End If
            If cavity.GetCircleDia(i) IsNot Nothing Then
                cavityStruct.SetCircleDia(i, cavity.GetCircleDia(i))  'Store diameter
            End If
        Next

        ' The cavity's first thread set fills the structure's unsuffixed thread fields. In the
        ' full-data branch below, the cavity's second set goes into the structure's "1" fields, so
        ' the suffixes are shifted by one.
        cavityStruct.ThreadSize = cavity.ThreadSize1

        cavityStruct.ThreadPitch = cavity.ThreadPitch1
        cavityStruct.ThreadCircle = cavity.ThreadCircle1
        cavityStruct.ThreadClass = cavity.ThreadClass1

        'Machine
        For i = 1 To 7
            ' Machining steps 1 to 7 are copied unconditionally, including empty values.
            cavityStruct.SetMachineDepth(i, cavity.GetMachineDepth(i))
            cavityStruct.SetMachineDia(i, cavity.GetMachineDia(i))
            cavityStruct.SetMachineOperation(i, cavity.GetMachineOperation(i))
            cavityStruct.SetMachineTool(i, cavity.GetMachineTool(i))
        Next

        'Port Data
        For i = 1 To 6
            ' Each port 1 to 6 is copied inside its own Try. A failing setter drops the remaining
            ' fields of that port only, and the loop continues with the next port regardless of
            ' NumberOfPorts.
            Try
                cavityStruct.SetPortConnectingCavity(i, cavity.GetPortConnectingCavity(i))
                cavityStruct.SetPortDepth(i, cavity.GetPortDepth(i))
                cavityStruct.SetPortDiameter(i, cavity.GetPortDia(i))
                cavityStruct.SetPortType(i, cavity.GetPortConnectionType(i))
                cavityStruct.SetPortFlow(i, cavity.GetPortFlow(i))
            Catch ex As Exception
            End Try
        Next

        'If cavitydata is for footprints then don't write following data 'This data is redundant in FIX version of software
        If bFpData = False Then
            ' Full cavity branch: sun-cavity flag, dome/step, LS, second thread set, plug data and
            ' footprint identity.
            cavityStruct.IsSunCavity = cavity.IsSunCavity

            'Dome/Step Data
            cavityStruct.Step0Dia = cavity.Step0Dia
            cavityStruct.Step0Depth = cavity.Step0Depth
            cavityStruct.Step0Angle = cavity.Step0Angle

            ' The minimum LS depth becomes LSDepth. LSCircleNumber goes through Val, so text
            ' without a leading number yields 0.
            cavityStruct.LSDepth = cavity.MinLSDepth  'LS depth
            cavityStruct.MaxLSDepth = cavity.MaxLSDepth
            cavityStruct.LSCircleNumber = Val(cavity.LSCircleNumber)

            'Thread Data
            cavityStruct.ThreadSize1 = cavity.ThreadSize2
            cavityStruct.ThreadPitch1 = cavity.ThreadPitch2
            cavityStruct.ThreadCircle1 = cavity.ThreadCircle2
            cavityStruct.ThreadClass1 = cavity.ThreadClass2

            'Cavity Identity Data
            cavityStruct.NumberofPorts = cavity.NumberOfPorts

            'Plug Specific Data
            cavityStruct.PlugHeadHeight = cavity.PlugHeadHeight
            cavityStruct.InsertionDepth = cavity.InsertionDepth
            cavityStruct.MaxPressure = cavity.MaxPressure

            cavityStruct.FootPrintOEMName = cavity.FootPrintOEMName
            cavityStruct.IsFootPrint = cavity.IsFootPrint
            cavityStruct.PlugPort = cavity.PlugPort
        Else
            'Here specific data for footprints is written
            cavityStruct.IsFootPrint = True
            ' The footprint branch forces IsFootPrint to True whatever the source says, and copies
            ' the outline dimensions instead of step and plug data.
            cavityStruct.FootPrintOEMName = cavity.FootPrintOEMName
            cavityStruct.CavityXDim = cavity.CavityXDim
            cavityStruct.CavityYDim = cavity.CavityYDim
            cavityStruct.EnvelopDimensions = cavity.EnvelopDimensions
            cavityStruct.NumberofPorts = cavity.NumberOfPorts
        End If

        ' These fields are copied in both branches.
        cavityStruct.PortApplicationName = cavity.PortApplicationName
        cavityStruct.MaxCircle12Dia = cavity.MaxCircle12Dia
        cavityStruct.IsDimensionedFromThisCav = cavity.IsDimensionedFromThisCav

        cavityStruct.Free7 = cavity.Comments
        ' FacePreference is stored as an Integer through CInt.
        cavityStruct.PreferredFaces = CInt(cavity.FacePreference)

        Return True

    End Function

    ''' <summary>
    ''' Non-CV cavities return Port1NetName directly. CV cavities return the net name of the first
    ''' port among 1 to NumberOfPorts whose diameter evaluates to 0. If no such port exists, the
    ''' result stays Nothing.
    ''' </summary>
    Private Function GetBottomPortNetName(Cavity As classes.CavityData) As String
        Dim PortNo As Integer
        If UCaseN(Cavity.CavityType) <> "CV" Then
            GetBottomPortNetName = Cavity.Port1NetName
        Else
            For PortNo = 1 To Cavity.NumberOfPorts
                If evaluateCircleDia(Cavity.GetPortDiameter(PortNo)) = 0 Then
                    GetBottomPortNetName = Cavity.GetPortNetName(PortNo)
                    Exit Function
                End If
            Next
        End If
    End Function

    ''' <summary>
    ''' Returns True after all four holes are inserted. Every validation failure, including the
    ''' early Exit Function paths that never set the result, returns False. When swApp is Nothing,
    ''' the document-type checks are skipped entirely.
    ''' </summary>
    Friend Function MountingHoles(ByRef oMountingFormObj As frmInsertMountingHole,
                                  ByRef boltHoleCavity As VelviNex.Cavity, Optional ByRef dAngleBeta As Double = 0, Optional ByRef dAngleAlpha As Double = 0) As Boolean
        ' Wenn kein Solidworks geöffnet, abbrechen
        If swApp IsNot Nothing Then
            If partDoc IsNot Nothing Then
                ' The active document must be a part, because the holes are built as part
                ' features.
                If Not partDoc.GetType = swDocumentTypes_e.swDocPART Then
                    MsgBox(resManager.GetString("APartDocumentShouldBeOpenedForThisCommandToRunProperly"),
                           MsgBoxStyle.Critical, "MDTools")
                    Exit Function
                End If
            Else
                MsgBox(resManager.GetString("APartDocumentShouldBeOpenedForThisCommandToRunProperly"),
                                       MsgBoxStyle.Critical, "MDTools")
                Exit Function
            End If
        End If
        Randomize()

        ' Die Seite der Fläche wird ermittelt
        Dim face As String
        ' Die Position der Bohrungen auf der Fläche wird ermittelt

        If mdlInsertCavity.oFaceToInsert Is Nothing Then
            MsgBox(resManager.GetString("InvalidFaceSelection"), MsgBoxStyle.Critical,
                   "MDTools")
            Exit Function
        Else
            ' The face letter (A to F) returned here picks the plane and the pair of manifold
            ' dimensions used below.
            face = DecideFaceSide(mdlInsertCavity.oFaceToInsert)

        End If

        ' Variablen für die Position der Bohrungen wird deklariert

        ' Manifoldgeometrie
        Dim thickness As Double
        Dim width As Double
        Dim length As Double
        With layoutVariables
            ' Length, width and thickness are filled by reference and then converted to internal
            ' units, so that they, the edge distance and the hole diameter are compared in one
            ' unit.
            .GetManifoldSize(swApp, partDoc, length, width, thickness, 0, 0, 0)
        End With

        width = ChangeValueInInternalUnit(width, LengthUnit)
        thickness = ChangeValueInInternalUnit(thickness, LengthUnit)
        length = ChangeValueInInternalUnit(length, LengthUnit)

        ' Abstand von Rand und untereinander
        Dim distance As Double
        ' The text box value is converted implicitly, so non-numeric text raises a conversion
        ' exception before any check runs.
        distance = oMountingFormObj.TextDistEdge.Text
        distance = ChangeValueInInternalUnit(distance, LengthUnit)

        ' Radius der Bohrungen
        Dim radius As Double
        ' Holds the converted Circle0 diameter, so radius / 2 in the checks below is half the hole
        ' diameter.
        radius = (ChangeValueInInternalUnit(evaluateCircleDia(boltHoleCavity.Circle0Dia), LengthUnit))

        ' Vector, der bspw. 4 Punkte für 4 Löcher enthält (x,y,z)
        Dim point1() As Double
        Dim point2() As Double
        Dim point3() As Double
        Dim point4() As Double
        ReDim point1(2)
        ReDim point2(2)
        ReDim point3(2)
        ReDim point4(2)


        ' Position = Distance to edge X, distance to edge Y, distance to edge Z
        If UCaseN(face) = UCaseN("A") Or UCaseN(face) = UCaseN("C") Then

            ' Each hole edge must stay inside the face: distance - d/2 > 0 and distance + d/2
            ' below both in-plane dimensions. For example, distance 3 with diameter 8 gives -1,
            ' which is reported as outside the face.
            If (distance - radius / 2) > 0 And (distance + radius / 2) < length And _
               (distance - radius / 2) > 0 And (distance + radius / 2) < width Then

                If UCaseN(face) = UCaseN("A") Then

                    point1(0) = distance
                    point1(1) = 0
                    point1(2) = -distance

                    point2(0) = distance
                    point2(1) = 0
                    point2(2) = -width + distance

                    point3(0) = length - distance
                    point3(1) = 0
                    point3(2) = -distance

                    point4(0) = length - distance
                    point4(1) = 0
                    point4(2) = -width + distance
                Else
                    point1(0) = distance
                    point1(1) = -thickness
                    point1(2) = -distance

                    point2(0) = distance
                    point2(1) = -thickness
                    point2(2) = -width + distance

                    point3(0) = length - distance
                    point3(1) = -thickness
                    point3(2) = -distance

                    point4(0) = length - distance
                    point4(1) = -thickness
                    point4(2) = -width + distance
                End If

                ' The spacing between the two columns (length - 2·distance) and between the two
                ' rows must exceed the diameter. For example, length 100, distance 46 and diameter
                ' 10 give 8 ≤ 10, which is reported as an overlap.
                If Abs(point1(0) - point3(0)) <= radius Or Abs(point1(2) - point2(2)) <= radius Then
                    Call MsgBox(resManager.GetString("HolesOverlapEachOtherEnterCorrectEdgeDistance"), MsgBoxStyle.Information,
                   "MDTools")
                    ' Focus returns to the edge-distance box so the user can correct the value and
                    ' retry.
                    oMountingFormObj.TextDistEdge.Focus()
                    MountingHoles = False
                    Exit Function
                End If

            Else
                MsgBox(resManager.GetString("HolesAreOutsideOfTheManifoldFace"), MsgBoxStyle.Information,
                   "MDTools")
                MountingHoles = False
                Exit Function
            End If
        ElseIf UCaseN(face) = UCaseN("B") Or UCaseN(face) = UCaseN("F") Then

            ' Faces B and F lie in the planes z = 0 and z = -width, so the bounds use length and
            ' thickness instead of width.
            If (distance - radius / 2) > 0 And (distance + radius / 2) < length And _
                (distance - radius / 2) > 0 And (distance + radius / 2) < thickness Then

                If UCaseN(face) = UCaseN("B") Then
                    point1(0) = distance
                    point1(1) = -distance
                    point1(2) = 0

                    point2(0) = distance
                    point2(1) = -thickness + distance
                    point2(2) = 0

                    point3(0) = length - distance
                    point3(1) = -distance
                    point3(2) = 0

                    point4(0) = length - distance
                    point4(1) = -thickness + distance
                    point4(2) = 0
                Else
                    point1(0) = distance
                    point1(1) = -distance
                    point1(2) = -width

                    point2(0) = distance
                    point2(1) = -thickness + distance
                    point2(2) = -width

                    point3(0) = length - distance
                    point3(1) = -distance
                    point3(2) = -width

                    point4(0) = length - distance
                    point4(1) = -thickness + distance
                    point4(2) = -width
                End If
                ' Here the row spacing is measured along y (thickness - 2·distance), because the
                ' face spans x and y.
                If Abs(point1(0) - point3(0)) <= radius Or Abs(point1(1) - point2(1)) <= radius Then
                    Call MsgBox(resManager.GetString("HolesOverlapEachOtherEnterCorrectEdgeDistance"), MsgBoxStyle.Information,
                   "MDTools")
                    oMountingFormObj.TextDistEdge.Focus()
                    MountingHoles = False
                    Exit Function
                End If
            Else
                MsgBox(resManager.GetString("HolesAreOutsideOfTheManifoldFace"), MsgBoxStyle.Information,
                   "MDTools")
                oMountingFormObj.TextDistEdge.Focus()
                MountingHoles = False
                Exit Function
            End If
        ElseIf UCaseN(face) = UCaseN("D") Or UCaseN(face) = UCaseN("E") Then

            ' Faces D and E lie in the planes x = 0 and x = length, so both bounds use width and
            ' thickness.
            If (distance - radius / 2) > 0 And (distance + radius / 2) < width And _
                 (distance - radius / 2) > 0 And (distance + radius / 2) < thickness Then

                If UCaseN(face) = UCaseN("D") Then
                    point1(0) = 0
                    point1(1) = -distance
                    point1(2) = -distance

                    point2(0) = 0
                    point2(1) = -thickness + distance
                    point2(2) = -distance

                    point3(0) = 0
                    point3(1) = -distance
                    point3(2) = -width + distance

                    point4(0) = 0
                    point4(1) = -thickness + distance
                    point4(2) = -width + distance
                Else
                    point1(0) = length
                    point1(1) = -distance
                    point1(2) = -distance

                    point2(0) = length
                    point2(1) = -thickness + distance
                    point2(2) = -distance

                    point3(0) = length
                    point3(1) = -distance
                    point3(2) = -width + distance

                    point4(0) = length
                    point4(1) = -thickness + distance
                    point4(2) = -width + distance
                End If
                ' Column spacing runs along z (width - 2·distance) and row spacing along y
                ' (thickness - 2·distance).
                If Abs(point1(2) - point3(2)) <= radius Or Abs(point1(1) - point2(1)) <= radius Then
                    Call MsgBox(resManager.GetString("HolesOverlapEachOtherEnterCorrectEdgeDistance"), MsgBoxStyle.Information,
                   "MDTools")
                    oMountingFormObj.TextDistEdge.Focus()
                    MountingHoles = False
                    Exit Function
                End If
            Else
                MsgBox(resManager.GetString("HolesAreOutsideOfTheManifoldFace"), MsgBoxStyle.Information,
                   "MDTools")
                oMountingFormObj.TextDistEdge.Focus()
                MountingHoles = False
                Exit Function
            End If
        Else
            ' Any other face letter, including an empty one, stops the command.
            MsgBox(resManager.GetString("FaceCouldNotBeRetrieved"), MsgBoxStyle.Critical,
                   "MDTools")
            MountingHoles = False
            Exit Function
        End If

        'Kill the browser updates while the holes are being created
        If mdlInsertCavity.objMDToolsBrowser IsNot Nothing Then mdlInsertCavity.objMDToolsBrowser.differUpdate = True


        ' Bohrung einfügen
        mdlInsertCavity.oPointToInsert = swMathUtil.CreatePoint(point1)
        ' Each corner becomes a MathPoint in the shared oPointToInsert and is passed on with the
        ' component ID suffixed 1 to 4, so an ID of "MH" yields MH1 to MH4. Failures inside
        ' CreateMountingHole do not change this function's result.
        CreateMountingHole(boltHoleCavity, mdlInsertCavity.oFaceToInsert, mdlInsertCavity.oPointToInsert, oMountingFormObj.txtComponentID.Text & "1", dAngleBeta, dAngleAlpha)
        mdlInsertCavity.oPointToInsert = swMathUtil.CreatePoint(point2)
        CreateMountingHole(boltHoleCavity, mdlInsertCavity.oFaceToInsert, mdlInsertCavity.oPointToInsert, oMountingFormObj.txtComponentID.Text & "2", dAngleBeta, dAngleAlpha)
        mdlInsertCavity.oPointToInsert = swMathUtil.CreatePoint(point3)
        CreateMountingHole(boltHoleCavity, mdlInsertCavity.oFaceToInsert, mdlInsertCavity.oPointToInsert, oMountingFormObj.txtComponentID.Text & "3", dAngleBeta, dAngleAlpha)
        mdlInsertCavity.oPointToInsert = swMathUtil.CreatePoint(point4)
        CreateMountingHole(boltHoleCavity, mdlInsertCavity.oFaceToInsert, mdlInsertCavity.oPointToInsert, oMountingFormObj.txtComponentID.Text & "4", dAngleBeta, dAngleAlpha)

        'Restore the browser updates
        If mdlInsertCavity.objMDToolsBrowser IsNot Nothing Then mdlInsertCavity.objMDToolsBrowser.differUpdate = False
        'update the browser
        If mdlInsertCavity.objMDToolsBrowser IsNot Nothing Then mdlInsertCavity.objMDToolsBrowser.UpdateBrowser()

        ' The shared face and point are cleared, so a later call needs oFaceToInsert set again, or
        ' the face check above stops it.
        mdlInsertCavity.oPointToInsert = Nothing
        swMathUtil = Nothing
        mdlInsertCavity.oFaceToInsert = Nothing

        MountingHoles = True
    End Function

    ''' <summary>
    ''' Builds one hole at the given point. A missing face or point shows a message and returns
    ''' without touching the document.
    ''' </summary>
    Public Sub CreateMountingHole(ByRef boltHoleCavity As VelviNex.Cavity, ByRef oface As Face2, ByRef oPoint As MathPoint, ByVal ComponentID As String, Optional ByRef dAngleBeta As Double = 0, Optional ByRef dAngleAlpha As Double = 0)
        If oface Is Nothing Then MsgBox(resManager.GetString("NoFaceSelected"), MsgBoxStyle.Critical, "MDTools") : Exit Sub
        If oPoint Is Nothing Then MsgBox(resManager.GetString("NoPointSelected"), MsgBoxStyle.Critical, "MDTools") : Exit Sub

        Dim cavityStructure As New CCavityStructure
        Dim dummy As CCavityStructs = New CCavityStructs()

        'Here the relevant cavity data is extracted from the selected cavity and stored in Structure Data
        CopyDataInStructure(boltHoleCavity, cavityStructure, False, True)
        cavityStructure.CavityIDMachining = "?"

        'Here a footprint is created or cavity is created based on if virtual mode is active or not
        Dim VirtualMode As Boolean = layoutVariables.IsVirtualMode(swApp, partDoc, False)

        Dim tmpInternalName As String

        Dim oFeatMgr As FeatureManager

        ' The virtual path sets the component ID on both the structure and the footprint, and
        ' returns before the document is locked.
        If VirtualMode = True Then
            cavityStructure.ComponentID = ComponentID
            Dim obj = New VESTVirtualFeature985.VirtualFootprint(swApp, partDoc, LengthUnit, cavityStructure, Nothing)
            obj.ComponetID = ComponentID
            obj.InsertCavity(oface, oPoint, 0, True, True)
            obj = Nothing
            cavityStructure = Nothing
            dummy = Nothing
            Exit Sub
        End If

        ' From here on the document is locked and the feature tree and graphics are disabled. Both
        ' exits below restore these settings and unlock; otherwise SolidWorks would stay locked
        ' with graphics off.
        partDoc.Lock()    'put solidworks in a lock mode so that no action can be done while its creating cavity
        oFeatMgr = partDoc.FeatureManager
        oModelView.SuppressWaitCursorDuringRedraw = False

        ' Entities are added straight to the model database and hidden until display is re-enabled
        ' after creation.
        partDoc.SetAddToDB(True)
        partDoc.SetDisplayWhenAdded(False)
        oFeatMgr.EnableFeatureTree = False
        oFeatMgr.EnableFeatureTreeWindow = False
        oModelView.EnableGraphicsUpdate = False

        CreateAxisPlanes()

        'Create a cavity from the existing cavity Data

        tmpInternalName = "Att" & ComponentID & "-" & cavityStructure.PortApplicationName

        ' The internal name joins "Att", the component ID, "-" and the port application name. For
        ' example, MH1 and application X give AttMH1-X.
        If CreateCavityFromStructureDataHole(oface, oPoint, cavityStructure, ComponentID, tmpInternalName, dummy, False, Nothing, "", False, False) = False Then

            ' The failure path restores the same UI settings as the success path before unlocking,
            ' so a failed hole leaves SolidWorks usable.
            oFeatMgr.EnableFeatureTree = True
            oFeatMgr.EnableFeatureTreeWindow = True
            oModelView.EnableGraphicsUpdate = True
            partDoc.SetDisplayWhenAdded(True)
            partDoc.SetAddToDB(False)
            oModelView.SuppressWaitCursorDuringRedraw = True
            partDoc.UnLock()

            Exit Sub
        End If

        ' On success display and database mode are restored, then the tree and graphics are
        ' re-enabled before unlocking.
        partDoc.SetDisplayWhenAdded(True)
        partDoc.SetAddToDB(False)
        oFeatMgr.EnableFeatureTree = True
        oFeatMgr.EnableFeatureTreeWindow = True
        oModelView.EnableGraphicsUpdate = True
        oModelView.SuppressWaitCursorDuringRedraw = True
        partDoc.UnLock()


        oFeatMgr = Nothing
        cavityStructure = Nothing
        dummy = Nothing

    End Sub

End Class
