' Shared constants, module-wide settings and helper routines for a SolidWorks add-in that works
' with stepped cavities, their ports, undercuts and machining rows. Diameter text may be decimal,
' a fraction such as "3/4" or a mixed value such as "1-3/4". The parsing, key-filtering and
' validation helpers accept those forms both while the user types and once an entry is complete.
' The geometry helpers walk a cavity profile of circles 0 to 12 and turn a depth into a diameter,
' or an undercut's depth band into a port index and an overlap verdict. SetUnitMultiplier
' overwrites the module fields MDToolsUnitString, nDecimalDepth, nDecimalDia and DatabasePath, so
' code that reads them sees the declared defaults until it has run.
Option Strict Off
Option Explicit On

Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports System.Runtime.InteropServices
Imports VESTReadCavityData985
Imports VESTReadCavityData985.Extensions.classes
Imports VESTCavityGraphics985

Module Variables_functions

    ''' <summary>
    ''' Angle conversions in this module use Math.PI directly rather than this constant.
    ''' </summary>
    Public Const Pi As Double = 3.14159265358979
    ''' <summary>
    ''' Tolerance for IsTendsToZero: an absolute value strictly below it counts as zero.
    ''' </summary>
    Public Const IsTendsToZeroConst As Double = 5.07695699642333E-07
    ''' <summary>
    ''' Every message box raised in this module uses this caption.
    ''' </summary>
    Public Const DIALOGBOXCAPTION As String = "MDTools"
    Public Const SoftwareVersion As String = "985"
    Public Const CavityVersion As String = "2"
    Public Const Face_Transparency As Short = 0
    Public Const Face_Ambience As Short = 1
    Public Const Face_Diffusion As Short = 1
    Public Const Face_Specularity As Double = 0.5
    Public Const Face_Shininess As Double = 0.31
    Public Const Face_Emissivity As Short = 0

    Public Const UndercutOffset As String = "UndercutOffset"
    Public Const UndercutDiameter As String = "UndercutDiameter"
    Public Const UndercutDepth As String = "UndercutDepth"
    Public Const UndercutHeight As String = "UndercutHeight"

    ''' <summary>
    ''' Win32 SetParent, declared with 32-bit Integer window handles: it makes hWndNewParent the
    ''' parent of hWndChild and returns the previous parent handle, or zero on failure.
    ''' </summary>
    Public Declare Ansi Function SetParent Lib "user32" (ByVal hWndChild As Integer, ByVal hWndNewParent As Integer) As Integer

    ''' <summary>
    ''' Supplies localized message fragments through GetString. The blank-row messages join the
    ''' "MachiningRow" text, a row key from "A0" to "A5" and the "CanNotBeBlank" text.
    ''' </summary>
    Private resManager As New VestLocalization.ResManager
    ''' <summary>
    ''' DatabasePath and MDToolsUnitString stay at their initial values until SetUnitMultiplier
    ''' fills them from the layout settings.
    ''' </summary>
    Public DatabasePath As String = ""
    Public MDToolsUnitString As String
    ''' <summary>
    ''' nDecimalDepth is replaced by the current depth precision in SetUnitMultiplier and is used by
    ''' GetMaxDrillDia to round a sun cavity's insertion depth.
    ''' </summary>
    Public nDecimalLocation As Integer = 3 '3 decimal places for plane locations
    Public nDecimalDepth As Integer = 3 '3 decimal places for slot sketch
    ''' <summary>
    ''' nDecimalDia becomes 4 for an "INCH" unit string and 3 for "MM"; any other unit string leaves
    ''' the current value in place.
    ''' </summary>
    Public nDecimalDia As Int16 = 3 '3 decimal places
    Public dtSlots As DataTable
    Public dtSlotMachiningInfo As DataTable
    Public dParentCavityOffset As Double
    Public IsUndercutBuild As Boolean = True
    Public dtCavityUnderCuts As DataTable
    Public dtUnderCutMachiningInfo As DataTable

    ''' <summary>
    ''' A strict less-than comparison, so a value exactly equal to the tolerance is not treated as
    ''' zero; AreCavitiesParallel applies it to each vector-component difference and sum.
    ''' </summary>
    Public Function IsTendsToZero(ByVal Value As Double) As Boolean
        If Math.Abs(Value) < IsTendsToZeroConst Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Enforces that the seven machining rows (grid rows 0 to 6) are filled without gaps: when a
    ''' row has content, every row above it must have content too. The search starts at the highest
    ''' filled row and works down, so the message names the highest blank row below the last filled
    ''' one. Example: rows 0 and 2 filled and row 1 empty reaches the sThirdRow branch and reports
    ''' the "A1" key. The grid must have at least seven rows and four columns, or the indexing
    ''' throws to the caller.
    ''' </summary>
    Public Function ValidateMachiningInfo(ByVal oDataGridView As DataGridView) As Boolean

        ' Starts as True, so a grid with no gaps, including an entirely empty one, falls through
        ' every branch and passes.
        ValidateMachiningInfo = True
        ' Each row is reduced to the concatenation of its first four cells; & treats Nothing as
        ' empty text, so a row of empty cells gives "". Only the seventh row is trimmed before
        ' testing, so a cell holding just spaces makes rows 0 to 5 count as filled.
        Dim sFirstRow As String = CStr(oDataGridView.Rows.Item(0).Cells(0).Value) & CStr(oDataGridView.Rows.Item(0).Cells(1).Value) & CStr(oDataGridView.Rows.Item(0).Cells(2).Value) & CStr(oDataGridView.Rows.Item(0).Cells(3).Value)
        Dim sSecondRow As String = CStr(oDataGridView.Rows.Item(1).Cells(0).Value) & CStr(oDataGridView.Rows.Item(1).Cells(1).Value) & CStr(oDataGridView.Rows.Item(1).Cells(2).Value) & CStr(oDataGridView.Rows.Item(1).Cells(3).Value)
        Dim sThirdRow As String = CStr(oDataGridView.Rows.Item(2).Cells(0).Value) & CStr(oDataGridView.Rows.Item(2).Cells(1).Value) & CStr(oDataGridView.Rows.Item(2).Cells(2).Value) & CStr(oDataGridView.Rows.Item(2).Cells(3).Value)
        Dim sFourthRow As String = CStr(oDataGridView.Rows.Item(3).Cells(0).Value) & CStr(oDataGridView.Rows.Item(3).Cells(1).Value) & CStr(oDataGridView.Rows.Item(3).Cells(2).Value) & CStr(oDataGridView.Rows.Item(3).Cells(3).Value)
        Dim sFifthRow As String = CStr(oDataGridView.Rows.Item(4).Cells(0).Value) & CStr(oDataGridView.Rows.Item(4).Cells(1).Value) & CStr(oDataGridView.Rows.Item(4).Cells(2).Value) & CStr(oDataGridView.Rows.Item(4).Cells(3).Value)
        Dim sSixthRow As String = CStr(oDataGridView.Rows.Item(5).Cells(0).Value) & CStr(oDataGridView.Rows.Item(5).Cells(1).Value) & CStr(oDataGridView.Rows.Item(5).Cells(2).Value) & CStr(oDataGridView.Rows.Item(5).Cells(3).Value)
        Dim sSeventhRow As String = CStr(oDataGridView.Rows.Item(6).Cells(0).Value) & CStr(oDataGridView.Rows.Item(6).Cells(1).Value) & CStr(oDataGridView.Rows.Item(6).Cells(2).Value) & CStr(oDataGridView.Rows.Item(6).Cells(3).Value)

        ' Row index 6 is filled, so rows 5 down to 0 are checked in that order and the first blank
        ' one is reported.
        If sSeventhRow.Trim <> "" Then

            If sSixthRow = "" Then
                Dim a5 As String = CStr(resManager.GetString("MachiningRow")) & CStr(resManager.GetString("A5")) & CStr(resManager.GetString("CanNotBeBlank"))
                MsgBox(a5, MsgBoxStyle.OkOnly, DIALOGBOXCAPTION)
                ' This is the only branch that also highlights the offending row in the grid.
                oDataGridView.Rows(5).Selected = True
                Return False
            ElseIf sFifthRow = "" Then
                Dim A4 As String = CStr(resManager.GetString("MachiningRow")) & CStr(resManager.GetString("A4")) & CStr(resManager.GetString("CanNotBeBlank"))
                MsgBox(A4, MsgBoxStyle.OkOnly, DIALOGBOXCAPTION)
                Return False
            ElseIf sFourthRow = "" Then
                Dim A3 As String = CStr(resManager.GetString("MachiningRow")) & CStr(resManager.GetString("A3")) & CStr(resManager.GetString("CanNotBeBlank"))
                MsgBox(A3, MsgBoxStyle.OkOnly, DIALOGBOXCAPTION)
                Return False
            ElseIf sThirdRow = "" Then
                Dim A2 As String = CStr(resManager.GetString("MachiningRow")) & CStr(resManager.GetString("A2")) & CStr(resManager.GetString("CanNotBeBlank"))
                MsgBox(A2, MsgBoxStyle.OkOnly, DIALOGBOXCAPTION)
                Return False
            ElseIf sSecondRow = "" Then
                Dim A1 As String = CStr(resManager.GetString("MachiningRow")) & CStr(resManager.GetString("A1")) & CStr(resManager.GetString("CanNotBeBlank"))
                MsgBox(A1, MsgBoxStyle.OkOnly, DIALOGBOXCAPTION)
                Return False
            ElseIf sFirstRow = "" Then
                Dim A0 As String = CStr(resManager.GetString("MachiningRow")) & CStr(resManager.GetString("A0")) & CStr(resManager.GetString("CanNotBeBlank"))
                MsgBox(A0, MsgBoxStyle.OkOnly, DIALOGBOXCAPTION)
                Return False
            End If
        Else
            ' Row 6 is blank, so the ElseIf chain locates the highest filled row among 5 to 1 and
            ' then checks each row beneath it, highest first.
            If sSixthRow <> "" Then
                If sFifthRow = "" Then
                    Dim A4 As String = CStr(resManager.GetString("MachiningRow")) & CStr(resManager.GetString("A4")) & CStr(resManager.GetString("CanNotBeBlank"))
                    MsgBox(A4, MsgBoxStyle.OkOnly, DIALOGBOXCAPTION)
                    Return False
                ElseIf sFourthRow = "" Then
                    Dim A3 As String = CStr(resManager.GetString("MachiningRow")) & CStr(resManager.GetString("A3")) & CStr(resManager.GetString("CanNotBeBlank"))
                    MsgBox(A3, MsgBoxStyle.OkOnly, DIALOGBOXCAPTION)
                    Return False
                ElseIf sThirdRow = "" Then
                    Dim A2 As String = CStr(resManager.GetString("MachiningRow")) & CStr(resManager.GetString("A2")) & CStr(resManager.GetString("CanNotBeBlank"))
                    MsgBox(A2, MsgBoxStyle.OkOnly, DIALOGBOXCAPTION)
                    Return False
                ElseIf sSecondRow = "" Then
                    Dim A1 As String = CStr(resManager.GetString("MachiningRow")) & CStr(resManager.GetString("A1")) & CStr(resManager.GetString("CanNotBeBlank"))
                    MsgBox(A1, MsgBoxStyle.OkOnly, DIALOGBOXCAPTION)
                    Return False
                ElseIf sFirstRow = "" Then
                    Dim A0 As String = CStr(resManager.GetString("MachiningRow")) & CStr(resManager.GetString("A0")) & CStr(resManager.GetString("CanNotBeBlank"))
                    MsgBox(A0, MsgBoxStyle.OkOnly, DIALOGBOXCAPTION)
                    Return False
                End If
            ElseIf sFifthRow <> "" Then
                If sFourthRow = "" Then
                    Dim A3 As String = CStr(resManager.GetString("MachiningRow")) & CStr(resManager.GetString("A3")) & CStr(resManager.GetString("CanNotBeBlank"))
                    MsgBox(A3, MsgBoxStyle.OkOnly, DIALOGBOXCAPTION)
                    Return False
                ElseIf sThirdRow = "" Then
                    Dim A2 As String = CStr(resManager.GetString("MachiningRow")) & CStr(resManager.GetString("A2")) & CStr(resManager.GetString("CanNotBeBlank"))
                    MsgBox(A2, MsgBoxStyle.OkOnly, DIALOGBOXCAPTION)
                    Return False
                ElseIf sSecondRow = "" Then
                    Dim A1 As String = CStr(resManager.GetString("MachiningRow")) & CStr(resManager.GetString("A1")) & CStr(resManager.GetString("CanNotBeBlank"))
                    MsgBox(A1, MsgBoxStyle.OkOnly, DIALOGBOXCAPTION)
                    Return False
                ElseIf sFirstRow = "" Then
                    Dim A0 As String = CStr(resManager.GetString("MachiningRow")) & CStr(resManager.GetString("A0")) & CStr(resManager.GetString("CanNotBeBlank"))
                    MsgBox(A0, MsgBoxStyle.OkOnly, DIALOGBOXCAPTION)
                    Return False
                End If
            ElseIf sFourthRow <> "" Then
                If sThirdRow = "" Then
                    Dim A2 As String = CStr(resManager.GetString("MachiningRow")) & CStr(resManager.GetString("A2")) & CStr(resManager.GetString("CanNotBeBlank"))
                    MsgBox(A2, MsgBoxStyle.OkOnly, DIALOGBOXCAPTION)
                    Return False
                ElseIf sSecondRow = "" Then
                    Dim A1 As String = CStr(resManager.GetString("MachiningRow")) & CStr(resManager.GetString("A1")) & CStr(resManager.GetString("CanNotBeBlank"))
                    MsgBox(A1, MsgBoxStyle.OkOnly, DIALOGBOXCAPTION)
                    Return False
                ElseIf sFirstRow = "" Then
                    Dim A0 As String = CStr(resManager.GetString("MachiningRow")) & CStr(resManager.GetString("A0")) & CStr(resManager.GetString("CanNotBeBlank"))
                    MsgBox(A0, MsgBoxStyle.OkOnly, DIALOGBOXCAPTION)
                    Return False
                End If
            ElseIf sThirdRow <> "" Then
                If sSecondRow = "" Then
                    Dim A1 As String = CStr(resManager.GetString("MachiningRow")) & CStr(resManager.GetString("A1")) & CStr(resManager.GetString("CanNotBeBlank"))
                    MsgBox(A1, MsgBoxStyle.OkOnly, DIALOGBOXCAPTION)
                    Return False
                ElseIf sFirstRow = "" Then
                    Dim A0 As String = CStr(resManager.GetString("MachiningRow")) & CStr(resManager.GetString("A0")) & CStr(resManager.GetString("CanNotBeBlank"))
                    MsgBox(A0, MsgBoxStyle.OkOnly, DIALOGBOXCAPTION)
                    Return False
                End If
            ElseIf sSecondRow <> "" Then
                ' Only row 1 is filled at this point, so the single remaining requirement is that
                ' row 0 is not blank.
                If sFirstRow = "" Then
                    Dim A0 As String = CStr(resManager.GetString("MachiningRow")) & CStr(resManager.GetString("A0")) & CStr(resManager.GetString("CanNotBeBlank"))
                    MsgBox(A0, MsgBoxStyle.OkOnly, DIALOGBOXCAPTION)
                    Return False
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Places objCSystem at the cavity centre on the cavity's face. Sun cavities ask CavityData for
    ''' the centre on the face through the application's MathUtility. Other cavities, or a sun
    ''' cavity whose lookup throws, fall back to the centre in model coordinates. The face fixes the
    ''' orientation, the origin is then set to that centre and the triad is drawn. Any error is
    ''' swallowed, so a failure just leaves nothing shown. objCSystem is passed ByVal and is not
    ''' cleaned up here, so the caller keeps ownership of it.
    ''' </summary>
    Public Sub ShowCoordinateSystematCavityCenter(ByVal objSWApp As SldWorks, ByVal objCavity As CavityData, ByVal objCSystem As CoordinateSystem)
        Try
            Dim oCurrentCavityFace As Face2 = Nothing
            Dim oTempCenterP As MathPoint = Nothing
            ' Fills oCurrentCavityFace through the call's reference argument; the face is needed
            ' below to orient the coordinate system.
            objCavity.GetCavityFace(oCurrentCavityFace)
            Try
                If objCavity.IsSunCavity Then
                    oTempCenterP = objCavity.getCavityCenterPointOnFace(objSWApp.GetMathUtility)
                Else
                    objCavity.CavityCenterModelCord(oTempCenterP)
                End If
            Catch ex As Exception
                objCavity.CavityCenterModelCord(oTempCenterP)
            End Try
            objCSystem.GetCoordinateSystemFromFace(oCurrentCavityFace, oTempCenterP, False)
            objCSystem.Origin = oTempCenterP
            objCSystem.DoNotShow(1017)
            objCSystem.showTriad()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Maps a face's normal to a side letter by checking, in this order, +Z "B", +Y "A", +X "E", -Z
    ''' "F", -Y "C" and -X "D", and taking the first component beyond 0.707 in that direction.
    ''' Example: normal (0, 0.8, 0.6) fails the Z test and passes the +Y test, giving "A". A Nothing
    ''' face gives "". When no component passes any test, no letter is assigned and the String
    ''' default Nothing is returned.
    ''' </summary>
    Public Function DecideFaceSide(ByRef InputFace As Face2) As String
        On Error Resume Next
        If Not InputFace Is Nothing Then
            Dim vNormal1 As Object = InputFace.Normal
            If (vNormal1(2) > 0.707) Then
                DecideFaceSide = "B"

            ElseIf (vNormal1(1) > 0.707) Then
                DecideFaceSide = "A"

            ElseIf (vNormal1(0) > 0.707) Then
                DecideFaceSide = "E"

            ElseIf (vNormal1(2) < -0.707) Then
                DecideFaceSide = "F"

            ElseIf (vNormal1(1) < -0.707) Then
                DecideFaceSide = "C"

            ElseIf (vNormal1(0) < -0.707) Then
                DecideFaceSide = "D"
            End If
        Else
            DecideFaceSide = ""

        End If

    End Function
    'This Function is used to return a MathPoint object pointing to the closest point on the face from the point directly below the selected point on model.
    'This function was incorrectly wokring for a swept Face, so the code is chnaged to return the closest point from the passed point itself
    Public Function GetNearestPointOnFace(ByRef swMathUtil As MathUtility, ByRef oface As Face2, ByVal X As Double, ByVal Y As Double, ByVal Z As Double) As MathPoint
        ' Treats the face's surface as a plane: PlaneParams gives the normal in entries 0 to 2 and
        ' a root point in entries 3 to 5. The input point is projected onto that plane, and the
        ' projection is returned when it lies inside the face's bounding box. Otherwise the face's
        ' own closest point is used.
        Dim planeEquationParm(3) As Double
        Dim pointOnPlane(2) As Double
        Dim oFaceBox, oFacePoint, oFacePlane As Object
        Dim dparms As Object

        oFaceBox = oface.GetBox
        oFacePlane = oface.GetSurface

        dparms = oFacePlane.PlaneParams

        planeEquationParm(0) = dparms(0)
        planeEquationParm(1) = dparms(1)
        planeEquationParm(2) = dparms(2)
        ' Fourth plane coefficient d = -(n·p), so that n·x + d = 0 holds for every point x on the
        ' plane. Example: normal (0,0,1) and root (0,0,2) give d = -2.
        planeEquationParm(3) = -((dparms(0) * dparms(3)) + (dparms(1) * dparms(4)) + (dparms(2) * dparms(5)))

        ' Orthogonal projection x - n(n·x + d), exact when the normal has unit length. Continuing
        ' the example, point (1,1,5) has signed distance 5 - 2 = 3 and projects to (1,1,2).
        pointOnPlane(0) = (X) - (planeEquationParm(0) * ((planeEquationParm(0) * (X)) + (planeEquationParm(1) * (Y)) + (planeEquationParm(2) * (Z)) + planeEquationParm(3)))
        pointOnPlane(1) = (Y) - (planeEquationParm(1) * ((planeEquationParm(0) * (X)) + (planeEquationParm(1) * (Y)) + (planeEquationParm(2) * (Z)) + planeEquationParm(3)))
        pointOnPlane(2) = (Z) - (planeEquationParm(2) * ((planeEquationParm(0) * (X)) + (planeEquationParm(1) * (Y)) + (planeEquationParm(2) * (Z)) + planeEquationParm(3)))

        ' GetBox returns the minimum corner in entries 0 to 2 and the maximum in entries 3 to 5;
        ' each coordinate of the projection must fall within its range, bounds included.
        If ((pointOnPlane(0) >= oFaceBox(0)) And (pointOnPlane(0) <= oFaceBox(3))) And ((pointOnPlane(1) >= oFaceBox(1)) And (pointOnPlane(1) <= oFaceBox(4))) And ((pointOnPlane(2) >= oFaceBox(2)) And (pointOnPlane(2) <= oFaceBox(5))) Then
            GetNearestPointOnFace = swMathUtil.CreatePoint(pointOnPlane)
        Else
            ' GetClosestPointOn returns an array whose first three entries are the coordinates of
            ' the closest point on the face.
            oFacePoint = oface.GetClosestPointOn(X, Y, Z)

            GetNearestPointOnFace = CreatePoint(swMathUtil, oFacePoint(0), oFacePoint(1), oFacePoint(2))
        End If


    End Function

    ''' <summary>
    ''' Packs three coordinates into the three-element array that MathUtility.CreatePoint expects.
    ''' </summary>
    Public Function CreatePoint(ByRef swMathUtil As MathUtility, ByVal X As Double, ByVal Y As Double, ByVal Z As Double) As MathPoint
        Dim retPoint(2) As Double

        retPoint(0) = X
        retPoint(1) = Y
        retPoint(2) = Z
        CreatePoint = swMathUtil.CreatePoint(retPoint)
    End Function

    ''' <summary>
    ''' Copies the seven machining entries, numbered 1 to 7 in the cavity data, into grid rows 0 to
    ''' 6. Columns are 0 operation, 1 diameter, 2 depth and 3 tool, the same four cells
    ''' ValidateMachiningInfo joins per row. An exception stops the copy silently, leaving any rows
    ''' already filled in place.
    ''' </summary>
    Public Sub GetMachinInfoFromPart(ByVal oUCData As CavityData, ByRef oDataGridView As DataGridView)
        Try
            For i As Int16 = 0 To 6
                oDataGridView.Item(0, i).Value = CStr(oUCData.GetMachineOperation(i + 1))
                oDataGridView.Item(3, i).Value = CStr(oUCData.GetMachineTool(i + 1))
                oDataGridView.Item(1, i).Value = CStr(oUCData.GetMachineDia(i + 1))
                oDataGridView.Item(2, i).Value = CStr(oUCData.GetMachineDepth(i + 1))
            Next
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Reverse of GetMachinInfoFromPart with the same row numbering and column mapping; raw cell
    ''' values are handed to the setters unconverted, and a failure partway leaves the earlier
    ''' entries already written.
    ''' </summary>
    Public Sub SetMachinInfoInPart(ByVal oUnderCutData As CavityData, ByVal oDataGridView As DataGridView)
        Try
            For i As Int16 = 0 To 6
                oUnderCutData.SetMachineOperation(i + 1, oDataGridView.Item(0, i).Value)
                oUnderCutData.SetMachineTool(i + 1, oDataGridView.Item(3, i).Value)
                oUnderCutData.SetMachineDia(i + 1, oDataGridView.Item(1, i).Value)
                oUnderCutData.SetMachineDepth(i + 1, oDataGridView.Item(2, i).Value)
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Finds the net name of the parent-cavity port that an undercut meets. For "CV" cavities this
    ''' is the net of the matched port; for "PORT" and "DH" cavities it is always Port1NetName. ""
    ''' comes back when there is no parent or no port matches.
    ''' </summary>
    Public Function GetPortNetName(ByVal oParentCavity As CavityData, ByVal UCDepthFormSpotface As Double, ByVal UCHeight As Double) As String
        If oParentCavity Is Nothing Then Return ""
        If oParentCavity.IsSunCavity = True Then
            ' For a sun cavity the depth of its LSCircleNumber circle is added to the undercut
            ' depth before the port search. The parameter is ByVal, so the caller's value is
            ' unchanged.
            UCDepthFormSpotface = UCDepthFormSpotface + oParentCavity.GetCircleDepth(oParentCavity.LSCircleNumber)
        End If
        Dim PortNo As Short
        PortNo = GetParentCavityPortIndexofUC(oParentCavity, UCDepthFormSpotface, UCHeight)
        If PortNo <> -1 Then
            If oParentCavity.CavityType.ToUpperInvariant = "CV".ToUpperInvariant Then
                Return oParentCavity.GetPortNetName(PortNo)
            ElseIf oParentCavity.CavityType.ToUpperInvariant = "PORT".ToUpperInvariant Or oParentCavity.CavityType.ToUpperInvariant = "DH".ToUpperInvariant Then
                Return oParentCavity.Port1NetName
            End If
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Walks the faces of the feature, selecting each through the shared SelectData and then
    ''' clearing the selection. Nothing happens when the feature is Nothing or reports no faces.
    ''' </summary>
    Public Sub ColorFeature(ByRef Model As ModelDoc2, ByRef swSelMgr As SelectionMgr, ByRef ofeature As Feature, ByRef lColor As Int32)
        Dim refFace As Face2
        Dim faceArray As Object
        Dim swSelData As SelectData
        swSelData = swSelMgr.CreateSelectData
        If Not ofeature Is Nothing Then
            faceArray = ofeature.GetFaces
            If Not IsNothing(faceArray) Then
                For Each refFace In faceArray
                    CType(refFace, Entity).Select4(False, swSelData)
                    Model.ClearSelection2(True)
                    refFace = refFace.GetNextFace
                Next
            End If
        End If
        swSelData = Nothing
    End Sub
    ''' <summary>
    ''' Converts diameter text to a number. "" gives 0; plain numeric text converts directly, e.g.
    ''' "12.5" to 12.5 or "-2" to -2. One dash is read as whole-dash-fraction: "1-1/2" gives 1 + 1/2
    ''' = 1.5. Text without a dash but with one slash is a fraction: "3/4" gives 0.75. Anything
    ''' else, such as "1-2-3", gives 0. A single dash whose second part has no slash, e.g. "1-2",
    ''' indexes past the split array and throws to the caller.
    ''' </summary>
    Public Function EvaluateToDouble(ByVal CDia As String) As Double
        Dim strDia() As String
        Dim iDia As String
        Dim Numerator As String
        Dim Denominator As String
        Select Case CDia
            Case ""
                Return 0
            Case Else
                If IsNumeric(CDia) Then
                    ' Option Strict Off lets the numeric string convert implicitly to the Double
                    ' result.
                    Return CDia
                Else
                    If Not IsNumeric(CDia) Then
                        strDia = Split(CDia, "-")
                        If UBound(strDia) = 1 Then
                            iDia = strDia(0)
                            strDia = Split(strDia(1), "/")
                            Numerator = strDia(0)
                            Denominator = strDia(1)
                            Return CDbl(iDia) + (CDbl(Numerator) / CDbl(Denominator))
                        Else
                            strDia = Split(CDia, "/")
                            If UBound(strDia) = 1 Then
                                Numerator = strDia(0)
                                Denominator = strDia(1)
                                Return CDbl(Numerator) / CDbl(Denominator)
                            Else
                                Return 0
                            End If
                        End If
                    End If
                End If
        End Select
    End Function
    ''' <summary>
    ''' Accepts the partial forms that can appear while a diameter is still being typed. Traced
    ''' results: "", ".", "7", "1-3", "1-3/", "1-3/4", "1-3/.", "3/", "3/4" and "3/." give True.
    ''' "1-", "/4" and "1-2-3" give False. This is looser than validateCircleDia, which rejects the
    ''' incomplete forms.
    ''' </summary>
    Public Function ValidateEntry(ByVal CDia As String) As Boolean
        ValidateEntry = False
        Select Case CDia
            Case "", "."
                ValidateEntry = True
            Case Else
                If IsNumeric(CDia) Then
                    ValidateEntry = True
                    Exit Function
                Else
                    If Not IsNumeric(CDia) Then
                        Dim strDia() As String
                        strDia = Split(CDia, "-")
                        If UBound(strDia) = 1 Then
                            If IsNumeric(strDia(0)) Then
                                strDia = Split(strDia(1), "/")
                                If UBound(strDia) = 1 Then
                                    ' VB And does not short-circuit, but both split parts exist
                                    ' whenever UBound is 1, so every operand can be evaluated.
                                    If IsNumeric(strDia(0)) And strDia(1) = "" Then
                                        ValidateEntry = True
                                    ElseIf IsNumeric(strDia(0)) And IsNumeric(strDia(1)) Then
                                        ValidateEntry = True
                                    ElseIf IsNumeric(strDia(0)) And strDia(1) = "." Then
                                        ValidateEntry = True
                                    End If
                                ElseIf UBound(strDia) = 0 Then
                                    If IsNumeric(strDia(0)) Then
                                        ValidateEntry = True
                                    End If
                                End If
                            End If
                        ElseIf UBound(strDia) = 0 Then
                            ' No dash at all, so the entry is judged as a plain fraction; text
                            ' with no slash reaching here is non-numeric and stays False.
                            strDia = Split(CDia, "/")
                            If UBound(strDia) = 1 Then
                                If IsNumeric(strDia(0)) And strDia(1) = "" Then
                                    ValidateEntry = True
                                ElseIf IsNumeric(strDia(0)) And IsNumeric(strDia(1)) Then
                                    ValidateEntry = True
                                ElseIf IsNumeric(strDia(0)) And strDia(1) = "." Then
                                    ValidateEntry = True
                                End If
                            End If
                        Else
                            ValidateEntry = False
                        End If
                    End If
                End If
        End Select
    End Function
    ''' <summary>
    ''' Colours the text red and caps MaxLength at the current length while the entry is invalid, so
    ''' the user cannot append characters until the text is corrected. A valid entry is shown in
    ''' black and gets a limit of 10 characters. MaxLength only limits typing, not text assigned in
    ''' code.
    ''' </summary>
    Public Sub ValidateTextbox(ByRef oTextbox As TextBox)
        If ValidateEntry(oTextbox.Text) = False Then
            oTextbox.ForeColor = ColorTranslator.FromOle(RGB(255, 0, 0))
            oTextbox.MaxLength = Len(oTextbox.Text)
        Else
            oTextbox.ForeColor = ColorTranslator.FromOle(RGB(0, 0, 0))
            oTextbox.MaxLength = 10
        End If
    End Sub
    ''' <summary>
    ''' Only plain numbers count here, so fraction forms such as "3/4" are shown red.
    ''' </summary>
    Public Sub ValidateNumericData(ByVal textBoxFeild As TextBox)
        If IsNumeric(textBoxFeild.Text) Then
            textBoxFeild.ForeColor = Color.Black
        Else
            textBoxFeild.ForeColor = Color.Red
        End If
    End Sub
    ''' <summary>
    ''' Colours the box by the result of validateCircleDia, which may also rewrite the box text into
    ''' its normalized form.
    ''' </summary>
    Public Sub ValidateDiaNumericData(ByVal textBoxFeild As TextBox)
        If validateCircleDia(textBoxFeild) Then
            textBoxFeild.ForeColor = Color.Black
        Else
            textBoxFeild.ForeColor = Color.Red
        End If
    End Sub
    ''' <summary>
    ''' Validates a complete diameter entry and writes it back normalized. Leading spaces are
    ''' dropped; "" is invalid and clears the box. A plain number is valid. "a-b/c" and "b/c" are
    ''' valid when every part is numeric, and the parts are rewritten trimmed. Example: "  1-3/4"
    ''' becomes "1-3/4" and returns True, while "1-2" and "1-" return False.
    ''' </summary>
    Public Function validateCircleDia(ByRef vField As TextBox) As Boolean
        Dim sValue As String = LTrim(vField.Text)
        Dim strDia() As String
        Dim bValid As Boolean = False
        Dim iDia, Numerator, Denominator As String

        If sValue = "" Then
            bValid = False
            validateCircleDia = bValid
            vField.Text = ""
        ElseIf IsNumeric(sValue) Then
            bValid = True
            validateCircleDia = bValid
            vField.Text = sValue
        Else
            strDia = Split(sValue, "-")
            If UBound(strDia) = 1 Then
                ' The whole part must be numeric and the remainder must not be, so the remainder
                ' is expected to hold the fraction.
                If Not IsNumeric(strDia(0)) And Not IsNumeric(strDia(1)) Then
                    bValid = False
                ElseIf IsNumeric(strDia(0)) And Not IsNumeric(strDia(1)) Then
                    iDia = Trim(strDia(0))
                    strDia = Split(strDia(1), "/")
                    If UBound(strDia) = 1 Then
                        If Not IsNumeric(strDia(0)) And Not IsNumeric(strDia(1)) Then
                            bValid = False
                        ElseIf IsNumeric(strDia(0)) And Not IsNumeric(strDia(1)) Then
                            bValid = False
                        ElseIf Not IsNumeric(strDia(0)) And IsNumeric(strDia(1)) Then
                            bValid = False
                        ElseIf IsNumeric(strDia(0)) And IsNumeric(strDia(1)) Then
                            Numerator = Trim(strDia(0))
                            Denominator = Trim(strDia(1))
                            vField.Text = iDia & "-" & Numerator & "/" & Denominator
                            bValid = True
                        End If
                    Else
                        bValid = False
                    End If
                ElseIf Not IsNumeric(strDia(0)) And IsNumeric(strDia(1)) Then
                    bValid = False
                ElseIf IsNumeric(strDia(0)) And IsNumeric(strDia(1)) Then
                    bValid = False
                End If
            Else
                strDia = Split(sValue, "/")
                If UBound(strDia) = 1 Then
                    If Not IsNumeric(strDia(0)) And Not IsNumeric(strDia(1)) Then
                        bValid = False
                    ElseIf IsNumeric(strDia(0)) And Not IsNumeric(strDia(1)) Then
                        bValid = False
                    ElseIf Not IsNumeric(strDia(0)) And IsNumeric(strDia(1)) Then
                        bValid = False
                    ElseIf IsNumeric(strDia(0)) And IsNumeric(strDia(1)) Then
                        Numerator = Trim(strDia(0))
                        Denominator = Trim(strDia(1))
                        vField.Text = Numerator & "/" & Denominator
                        bValid = True
                    End If
                Else
                    bValid = False
                End If
            End If
            validateCircleDia = bValid
        End If
    End Function
    ''' <summary>
    ''' KeyPress filter working on ASCII codes; setting KeyAscii to 0 rejects the key, so the caller
    ''' must apply the changed value. With neither "-" nor "/" present, codes 45 to 57 ("-", ".",
    ''' "/" and digits) are allowed. Once "-" is present, only "/" and digits are. Once "/" is
    ''' present without "-", digits and "." are allowed, and with both present, only digits.
    ''' Backspace (8) always passes.
    ''' </summary>
    Public Sub ValidateKeys(ByRef KeyAscii As Short, ByRef oTextbox As TextBox)
        Dim strDash, strDiv, SelectedText As String
        Dim lDash, lDiv As Short
        Dim SelStart As Short
        SelStart = oTextbox.SelectionStart
        SelectedText = oTextbox.SelectedText
        ' The selection is removed before searching for "-" and "/", so a separator that the
        ' keystroke would overwrite does not count. The selection is then reinserted and
        ' reselected, leaving the box as it was.
        oTextbox.SelectedText = ""
        strDash = "-"
        strDiv = "/"
        lDash = InStr(1, oTextbox.Text, strDash)
        lDiv = InStr(1, oTextbox.Text, strDiv)
        oTextbox.SelectedText = SelectedText
        oTextbox.SelectionStart = SelStart
        oTextbox.SelectionLength = Len(SelectedText)

        If lDash = 0 And lDiv = 0 Then
            If (KeyAscii < 45 Or KeyAscii > 57) And KeyAscii <> 8 Then
                KeyAscii = 0
            End If
        Else
            If lDiv = 0 Then
                If (KeyAscii < 47 Or KeyAscii > 57) And KeyAscii <> 8 Then
                    KeyAscii = 0
                End If
            Else
                If lDash = 0 Then
                    If (KeyAscii < 48 Or KeyAscii > 57) And KeyAscii <> 8 And KeyAscii <> 46 Then
                        KeyAscii = 0
                    End If
                Else
                    If (KeyAscii < 48 Or KeyAscii > 57) And KeyAscii <> 8 Then
                        KeyAscii = 0
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Recolours every cavity through the Coloring component. With CheckFlag set, this happens only
    ''' when the layout's UpdateNetFlag trims to "1"; without CheckFlag it always runs. The view is
    ''' refreshed first, and an error from the colouring call is shown as a localized message plus
    ''' its description instead of being raised.
    ''' </summary>
    Public Sub DoColorAllCavities(ByRef oApp As SldWorks, ByRef Model As ModelDoc2, _
                                    ByVal LengthUnit As swLengthUnit_e, _
                                    ByVal CheckFlag As Boolean)
        Dim DoColor As Boolean
        Dim Layout As New VESTReadCavityData985.Extensions.classes.LayoutVariables(Nothing, Nothing)
        If CheckFlag = True Then
            'Color Flag is with set 1 or no color only with 2.
            If Trim(Layout.UpdateNetFlag) = "1" Then
                DoColor = True
            Else
                DoColor = False
            End If
        Else
            DoColor = True
        End If
        Layout = Nothing

        Dim oColor As New VESTColorCavity985.Coloring(oApp, Model, LengthUnit)
        If DoColor = True Then
            ' Late-bound through CObj, which Option Strict Off permits.
            CObj(oApp).ActiveView.Update()
            On Error Resume Next
            Err.Clear()
            oColor.DoColorAllCavities(oApp.ToString, True)
            If Err.Number <> 0 Then
                Dim Message As String
                Message = resManager.GetString("ErrorOccuredWhileUpdatingTheColor") & vbCrLf & CStr(Err.Description)
                MsgBox(Message, MsgBoxStyle.OkOnly, DIALOGBOXCAPTION)
                Err.Clear()
            End If
            ' Restores normal exception handling, so errors after this point are no longer
            ' suppressed.
            On Error GoTo 0
        End If
        oColor = Nothing

    End Sub
    ''' <summary>
    ''' Same UpdateNetFlag test as DoColorAllCavities with CheckFlag set, letting callers ask
    ''' whether colouring is wanted without triggering it.
    ''' </summary>
    Public Function ColoringReqSetting() As Boolean
        Dim DoColor As Boolean
        'Color Flag is with set 1 or no color only with 2.
        If Trim(New VESTReadCavityData985.Extensions.classes.LayoutVariables(Nothing, Nothing).UpdateNetFlag) = "1" Then
            DoColor = True
        Else
            DoColor = False
        End If
        Return DoColor
    End Function
    ''' <summary>
    ''' Extracts byte Num of a colour integer, with 1 the lowest byte. With VB's RGB packing that is
    ''' red, 2 green and 3 blue. Example: 1193046 with Num 2 gives 1193046 \ 256 = 4660, And 255 =
    ''' 52. An out-of-range colour is wrapped into 0 to 16777215 first, e.g. -1 becomes 16777215,
    ''' and the call repeats.
    ''' </summary>
    Private Function GetRGB(ByRef RGBVal As Integer, ByRef Num As Short) As Byte
        If Num > 0 And Num < 4 And RGBVal > -1 And RGBVal < 16777216 Then
            GetRGB = (RGBVal \ (256 ^ (Num - 1))) And 255
        Else
            Dim CV2 As Integer = ((RGBVal Mod 16777216) + 16777216) Mod 16777216
            GetRGB = GetRGB(CV2, Num)
        End If
    End Function
    ''' <summary>
    ''' Reports whether any feature in the active document matches strCompId, compared after UCaseN
    ''' on both sides. Each feature name is tried with its last "-suffix" removed and also whole.
    ''' Example: "VALVE-12-3" is tried as "VALVE-12" and as "VALVE-12-3". strCompId is ByRef, so the
    ''' caller's variable comes back trimmed.
    ''' </summary>
    Public Function CheckDuplicateCompID(ByRef oApp As SldWorks, ByRef strCompId As String) As Boolean
        Dim vFeatureNames() As String
        Dim sFeatureName As String
        Dim FeatName As String
        Dim vFeatureData() As String
        Dim iFound As Boolean

        Dim nindex As Integer

        ' Read outside the Try, so a missing active document throws to the caller, while errors
        ' inside the loop just end the search with False.
        vFeatureNames = CType(oApp.ActiveDoc, ModelDoc2).FeatureManager.FeatureStatistics.FeatureNames
        strCompId = Trim(strCompId)
        iFound = False
        Try
            For nindex = LBound(vFeatureNames) To UBound(vFeatureNames)
                sFeatureName = vFeatureNames(nindex)
                vFeatureData = Split(sFeatureName, "-")
                If UBound(vFeatureData) > 0 Then
                    ' Drops the text after the last dash plus the dash itself: for "VALVE-12-3"
                    ' the last part has length 1, so 2 characters are removed.
                    FeatName = Left(sFeatureName, Len(sFeatureName) - (Len(vFeatureData(UBound(vFeatureData))) + 1))
                Else
                    FeatName = sFeatureName
                End If
                If UCaseN(FeatName) = UCaseN(strCompId) Then ' compare with the Component Name
                    iFound = True
                    Exit For
                ElseIf UCaseN(sFeatureName) = UCaseN(strCompId) Then ' compare with the Feature Name
                    iFound = True
                    Exit For
                End If
            Next
        Catch ex As Exception

        End Try

        If iFound Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Diameter of the cavity profile at a depth measured from the top. In the profile, circle
    ''' depths 0 and 12 are absolute and depths 1 to 11 are offsets added to circle 0's depth. Each
    ''' circle keeps its diameter down to its depth, then narrows along a cone at its angle towards
    ''' the next populated diameter. It narrows towards circle 12 when the next is empty, and to the
    ''' axis when circle 12 is empty too. Example: diameter 20 at depth 10, angle 45, next diameter
    ''' 10 gives a cone of height 5, so depth 12 yields 20 - 2*(2*5/5) = 16. No matching depth
    ''' returns 0.
    ''' </summary>
    Public Function GetDiaAtDepth(ByVal oCavityData As CavityData, ByVal DepthVal As Double) As Double
        Dim Depth, Depth1, DiaDiff As Double
        GetDiaAtDepth = 0
        'Adjust the InsertionDepth
        If oCavityData.NumberOfSteps > 1 Then DepthVal = DepthVal + EvaluateToDouble(oCavityData.GetCircleDepth(0))


        ' Beyond circle 12's depth, when circle 12 has a diameter, the loop is skipped and 0 is
        ' returned.
        If EvaluateToDouble(oCavityData.GetCircleDia(12)) <= 0 Or DepthVal <= EvaluateToDouble(oCavityData.GetCircleDepth(12)) Then
            For jIndex As Integer = 0 To 12
                Try
                    If jIndex = 0 Or jIndex = 12 Then
                        Depth = EvaluateToDouble(oCavityData.GetCircleDepth(jIndex))
                    Else
                        Depth = EvaluateToDouble(oCavityData.GetCircleDepth(jIndex)) + EvaluateToDouble(oCavityData.GetCircleDepth(0))
                    End If

                    If jIndex = 12 Then
                        DiaDiff = EvaluateToDouble(oCavityData.GetCircleDia(jIndex)) / 2
                    Else
                        If EvaluateToDouble(oCavityData.GetCircleDia(jIndex + 1)) > 0 Then
                            DiaDiff = (EvaluateToDouble(oCavityData.GetCircleDia(jIndex)) - _
                                      EvaluateToDouble(oCavityData.GetCircleDia(jIndex + 1))) / 2
                        Else
                            If EvaluateToDouble(oCavityData.GetCircleDia(12)) > 0 Then
                                DiaDiff = (EvaluateToDouble(oCavityData.GetCircleDia(jIndex)) - _
                                      EvaluateToDouble(oCavityData.GetCircleDia(12))) / 2
                            Else
                                DiaDiff = EvaluateToDouble(oCavityData.GetCircleDia(jIndex)) / 2
                            End If

                        End If

                    End If

                    Dim Height As Double
                    ' An angle that rounds to 90.0 is a flat shoulder with no cone height. IIf
                    ' evaluates both branches, but Double division by a zero tangent yields
                    ' infinity instead of throwing.
                    Height = IIf(Math.Round(EvaluateToDouble(oCavityData.GetCircleAngle(jIndex)), 1) = 90, 0, DiaDiff / Math.Tan(EvaluateToDouble(oCavityData.GetCircleAngle(jIndex)) * Math.PI / 180))
                    Depth1 = Depth + Height
                    If DepthVal <= Depth Then
                        Return EvaluateToDouble(oCavityData.GetCircleDia(jIndex))
                    Else
                        If DepthVal <= Depth1 Then
                            Dim Dist1, Dist2 As Double
                            Dist1 = DepthVal - Depth
                            Dist2 = Height
                            ' Linear interpolation inside the cone: Dist1*DiaDiff/Dist2 is the
                            ' radial drop after Dist1 of depth, doubled to give a diameter change.
                            Return EvaluateToDouble(oCavityData.GetCircleDia(jIndex)) - (2 * ((Dist1 * DiaDiff) / Dist2))
                        End If
                    End If
                Catch ex As Exception

                End Try
            Next jIndex
        End If
    End Function

    ''' <summary>
    ''' Numeric counterpart of validateCircleDia with the same accepted forms, returning 0 for ""
    ''' and for anything else it rejects. Unlike EvaluateToDouble, malformed text returns 0 instead
    ''' of throwing. A mixed value is computed as (whole*den + num)/den, e.g. "2-3/8" gives (16 +
    ''' 3)/8 = 2.375. "-3/8" splits into an empty whole part and also yields 0.
    ''' </summary>
    Public Function evaluateCircleDia(ByVal Value As String) As Double
        Dim iDia As String
        Dim strDia() As String
        Dim Numerator, Denominator As String
        Dim sValue As String = LTrim(Value)

        Select Case sValue
            Case ""
                Return 0
            Case Else
                If IsNumeric(sValue) Then
                    Return CDbl(sValue)
                Else
                    strDia = Split(sValue, "-")
                    If UBound(strDia) = 1 Then
                        If Not IsNumeric(strDia(0)) And Not IsNumeric(strDia(1)) Then
                            Return 0
                        ElseIf IsNumeric(strDia(0)) And Not IsNumeric(strDia(1)) Then
                            iDia = Trim(strDia(0))
                            strDia = Split(strDia(1), "/")
                            If UBound(strDia) = 1 Then
                                If Not IsNumeric(strDia(0)) And Not IsNumeric(strDia(1)) Then
                                    Return 0
                                ElseIf IsNumeric(strDia(0)) And Not IsNumeric(strDia(1)) Then
                                    Return 0
                                ElseIf Not IsNumeric(strDia(0)) And IsNumeric(strDia(1)) Then
                                    Return 0
                                ElseIf IsNumeric(strDia(0)) And IsNumeric(strDia(1)) Then
                                    Numerator = Trim(strDia(0))
                                    Denominator = Trim(strDia(1))
                                    Return ((CDbl(iDia) * CDbl(Denominator)) + CDbl(Numerator)) / CDbl(Denominator)
                                End If
                            Else
                                Return 0
                            End If
                        ElseIf Not IsNumeric(strDia(0)) And IsNumeric(strDia(1)) Then
                            Return 0
                        ElseIf IsNumeric(strDia(0)) And IsNumeric(strDia(1)) Then
                            Return 0
                        End If
                    Else
                        strDia = Split(sValue, "/")
                        If UBound(strDia) = 1 Then
                            If Not IsNumeric(strDia(0)) And Not IsNumeric(strDia(1)) Then
                                Return 0
                            ElseIf IsNumeric(strDia(0)) And Not IsNumeric(strDia(1)) Then
                                Return 0
                            ElseIf Not IsNumeric(strDia(0)) And IsNumeric(strDia(1)) Then
                                Return 0
                            ElseIf IsNumeric(strDia(0)) And IsNumeric(strDia(1)) Then
                                Numerator = Trim(strDia(0))
                                Denominator = Trim(strDia(1))
                                Return CDbl(Numerator) / CDbl(Denominator)
                            End If
                        Else
                            Return 0
                        End If
                    End If
                End If
        End Select
    End Function

    ''' <summary>
    ''' Stepwise diameter lookup that also reports which step the depth falls in and whether it hits
    ''' that step's cone. The optional flags are only ever set to True here, never cleared, so
    ''' reused variables need resetting by the caller. Depth 0 or less gives circle 0's diameter
    ''' with AtStartOfStep. A depth past the full cavity, tip cone included, gives 0 with
    ''' AtEndOfStep. Sun cavities have every depth reduced by OffsetDistance.
    ''' </summary>
    Public Function GetDiameterAtDepth(ByVal oCavityData As CavityData, ByVal Depth As Double, ByRef StepIndex As Integer, ByRef IntersectsAtCone As Boolean, Optional ByRef AtStartOfStep As Boolean = False, Optional ByRef AtEndOfStep As Boolean = False) As Double
        Dim NextStepHeight As Double
        Dim NextStepDia As Double
        Dim StepDepth As Double
        Dim PreviousNextStepDepth As Double
        Dim TotalDepth As Double
        If Depth <= 0 Then
            AtStartOfStep = True
            Return EvaluateToDouble(oCavityData.Circle0Dia)
        End If
        If Math.Round(EvaluateToDouble(oCavityData.GetCircleAngle(12)), 1) <> 90 Then
            ' Full depth is circle 12's depth plus its tip cone, radius divided by the tangent of
            ' its angle; e.g. diameter 10 at 45 degrees adds 5.
            TotalDepth = (EvaluateToDouble(oCavityData.GetCircleDepth(12)) + ((EvaluateToDouble(oCavityData.GetCircleDia(12)) / 2) / Math.Tan((EvaluateToDouble(oCavityData.GetCircleAngle(12)) * Math.PI / 180))))
        Else
            TotalDepth = EvaluateToDouble(oCavityData.GetCircleDepth(12))
        End If
        If oCavityData.IsSunCavity Then TotalDepth = TotalDepth - EvaluateToDouble(oCavityData.OffsetDistance)
        If Depth > TotalDepth Then
            AtEndOfStep = True
            Return 0
        End If
        TotalDepth = 0
        PreviousNextStepDepth = 0
        For iIndex As Integer = 0 To 12
            ' Circles with no positive depth are skipped, so the walk moves only over populated
            ' steps.
            If EvaluateToDouble(oCavityData.GetCircleDepth(iIndex)) > 0 Then

                NextStepDia = EvaluateToDouble(oCavityData.GetCircleDia(iIndex))

                If iIndex = 0 Or iIndex = 12 Then
                    StepDepth = EvaluateToDouble(oCavityData.GetCircleDepth(iIndex))
                Else
                    StepDepth = EvaluateToDouble(oCavityData.GetCircleDepth(iIndex)) + EvaluateToDouble(oCavityData.GetCircleDepth(0))
                End If
                TotalDepth = 0 'reset cone depth
                If oCavityData.IsSunCavity Then StepDepth = StepDepth - EvaluateToDouble(oCavityData.OffsetDistance)
                ' A depth inside the cylindrical part returns that step's diameter. A depth
                ' exactly at a step that has a cone also counts as the cylinder, so
                ' IntersectsAtCone is False there.
                If Depth < StepDepth Or (Depth = StepDepth And Math.Round(EvaluateToDouble(oCavityData.GetCircleAngle(iIndex)), 1) < 90) Then
                    StepIndex = iIndex
                    IntersectsAtCone = False
                    If Math.Round(Depth, 4) = Math.Round(PreviousNextStepDepth, 4) Then AtStartOfStep = True
                    Return NextStepDia
                End If
                If Math.Round(EvaluateToDouble(oCavityData.GetCircleAngle(iIndex)), 1) < 90 Then
                    Dim PrevDia As Double = GetNextStepDia(iIndex, oCavityData)
                    ' The cone ends where the diameter reaches the next populated step's diameter,
                    ' (D - d)/2/tan(angle) below StepDepth. Example: 20 to 10 at 45 degrees from
                    ' depth 10 ends at 15, and depth 12 returns 20 - 2*2*1 = 16, matching
                    ' GetDiaAtDepth.
                    TotalDepth = StepDepth + ((NextStepDia - PrevDia) / 2 / Math.Tan((EvaluateToDouble(oCavityData.GetCircleAngle(iIndex))) * Math.PI / 180))
                    If Depth <= TotalDepth Then
                        StepIndex = iIndex
                        IntersectsAtCone = True
                        If Math.Round(Depth, 4) = Math.Round(TotalDepth, 4) Then AtEndOfStep = True
                        NextStepHeight = (Depth - StepDepth) * Math.Tan(EvaluateToDouble(oCavityData.GetCircleAngle(iIndex)) * Math.PI / 180) * 2
                        Return NextStepDia - NextStepHeight
                    End If
                End If
                ' Remembers where this step ended, at the cone end or at the step depth, so the
                ' next step can set AtStartOfStep when the depth lands exactly there at 4
                ' decimals.
                If TotalDepth > 0 Then
                    PreviousNextStepDepth = TotalDepth
                Else
                    PreviousNextStepDepth = StepDepth
                End If
            End If
        Next
        StepIndex = 12
        IntersectsAtCone = True
        Return 0
    End Function

    ''' <summary>
    ''' Diameter that the cone below StepIndex narrows to. This is the next circle when it has a
    ''' positive depth, otherwise circle 12 when that has a positive depth, otherwise 0. A StepIndex
    ''' of 12 also gives 0.
    ''' </summary>
    Private Function GetNextStepDia(ByVal StepIndex As Integer, ByVal oCavityData As CavityData) As Double
        GetNextStepDia = 0
        If StepIndex < 12 Then
            If EvaluateToDouble(oCavityData.GetCircleDepth(StepIndex + 1)) > 0 Then
                Return EvaluateToDouble(oCavityData.GetCircleDia(StepIndex + 1))
            ElseIf EvaluateToDouble(oCavityData.GetCircleDepth(12)) > 0 Then
                Return EvaluateToDouble(oCavityData.GetCircleDia(12))
            End If
        End If
    End Function

    Public Function ChangeNegativeValueToZero(ByVal Value As Double) As Double
        If Value < 0 Then
            Return 0
        Else
            Return Value
        End If
    End Function

    ''' <summary>
    ''' Largest drill diameter of the cavity. MaxCircle12Dia is used when it parses above 0.
    ''' Otherwise an insertion depth is found and passed to the stepwise GetDiameterAtDepth. "PORT"
    ''' cavities take InsertionDepth, or circle 0's depth when that is blank. Other types take the
    ''' first port without a diameter, whose depth plus circle 0's depth is used, or 0 when every
    ''' port has one.
    ''' </summary>
    Public Function GetMaxDrillDia(ByVal oCavData As CavityData) As Double
        Dim StepIndex As Short
        Dim IntersectsAtCone As Boolean
        If EvaluateToDouble(oCavData.MaxCircle12Dia) <= 0 Then
            Dim InsertionDepth As Double
            If oCavData.CavityType.ToUpperInvariant = "PORT".ToUpperInvariant Then
                If oCavData.InsertionDepth.Trim <> "" Then
                    InsertionDepth = CDbl(oCavData.InsertionDepth)
                Else
                    InsertionDepth = CDbl(oCavData.Circle0Depth)
                End If
            Else
                Dim NoOfports As Short
                NoOfports = CShort(oCavData.NumberOfPorts)
                For port As Short = 1 To NoOfports
                    If oCavData.GetPortDiameter(port).Trim = "" Then
                        InsertionDepth = EvaluateToDouble(oCavData.GetPortDepth(port)) + EvaluateToDouble(oCavData.GetCircleDepth(0))
                        Exit For
                    End If
                Next
            End If
            If oCavData.IsSunCavity Then
                ' Sun cavities shift the insertion depth by the difference of OffsetDistance and
                ' circle 0's depth, rounded to the module-wide depth precision.
                InsertionDepth = Math.Round(InsertionDepth - (oCavData.OffsetDistance - oCavData.GetCircleDepth(0)), nDecimalDepth)
            End If
            Return GetDiameterAtDepth(oCavData, InsertionDepth, StepIndex, IntersectsAtCone)
        Else
            Return EvaluateToDouble(oCavData.MaxCircle12Dia)
        End If
    End Function

    ''' <summary>
    ''' Both vectors are normalized, and because they are ByRef the caller's variables are replaced
    ''' with the normalized vectors. They count as parallel when every component pair differs by
    ''' less than the tolerance, or sums to less than it for opposite directions. VB gives And
    ''' priority over Or, so the two triples are tested separately. Example: (0,0,2) and (0,0,-5)
    ''' normalize to opposites and return True; a Nothing vector returns False.
    ''' </summary>
    Public Function AreCavitiesParallel(ByRef oCav1Axis As MathVector, ByRef oCav2Axis As MathVector) As Boolean
        AreCavitiesParallel = False
        If oCav1Axis Is Nothing = False And oCav2Axis Is Nothing = False Then
            oCav1Axis = oCav1Axis.Normalise
            oCav2Axis = oCav2Axis.Normalise

            If IsTendsToZero(oCav1Axis.ArrayData(0) - oCav2Axis.ArrayData(0)) = True And IsTendsToZero(oCav1Axis.ArrayData(1) - oCav2Axis.ArrayData(1)) = True And IsTendsToZero(oCav1Axis.ArrayData(2) - oCav2Axis.ArrayData(2)) = True Or IsTendsToZero(oCav1Axis.ArrayData(0) + oCav2Axis.ArrayData(0)) = True And IsTendsToZero(oCav1Axis.ArrayData(1) + oCav2Axis.ArrayData(1)) = True And IsTendsToZero(oCav1Axis.ArrayData(2) + oCav2Axis.ArrayData(2)) = True Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Packs three components into the array MathUtility.CreateVector expects.
    ''' </summary>
    Public Function CreateVector(ByRef swMathUtil As MathUtility, ByVal X As Double, ByVal Y As Double, ByVal Z As Double) As MathVector

        Dim retVector(2) As Double

        retVector(0) = X
        retVector(1) = Y
        retVector(2) = Z

        CreateVector = swMathUtil.CreateVector(retVector)

    End Function

    Public Function GetCavityMinDrillDepth(ByVal CavityData As CavityData, ByVal precisionDepth As Short) As Double
        Dim DrillDepth As Double
        DrillDepth = GetMinDrillDepth(CavityData, precisionDepth)
        GetCavityMinDrillDepth = DrillDepth
    End Function
    ''' <summary>
    ''' With a drill circle (Circle12Dia not blank), the result is the depth to the end of the last
    ''' step's cone plus allowance. For sun cavities the rounded OffsetDistance is then subtracted.
    ''' In every other case, including a single-circle cavity, the Double default 0 stays, and the
    ''' result is rounded to 5 decimals.
    ''' </summary>
    Private Function GetMinDrillDepth(ByVal CavityData As CavityData, ByVal precisionDepth As Short) As Double
        If Not CavityData.Circle12Dia = "" Then
            GetMinDrillDepth = GetMinStep12Depth(CavityData, precisionDepth)
            If CavityData.IsSunCavity = True Then
                Dim SunCavAdjustmentDepth As Double
                SunCavAdjustmentDepth = Math.Round(CDbl(CavityData.OffsetDistance), 6)
                GetMinDrillDepth = GetMinDrillDepth - SunCavAdjustmentDepth
            End If
        ElseIf Not CavityData.Circle0Dia = "" And CavityData.Circle1Dia = "" Then
            GetMinDrillDepth = 0
        End If
        GetMinDrillDepth = Math.Round(GetMinDrillDepth, 5)
    End Function
    ''' <summary>
    ''' numSteps is the index of the last circle above the drill, two less than NumberOfSteps. For
    ''' two steps the cone runs from circle 0; for more it starts at circle numSteps, whose offset
    ''' depth is added to circle 0's depth. Example: NumberOfSteps 3 uses circle 1. A negative
    ''' numSteps matches neither branch and leaves 0.
    ''' </summary>
    Private Function GetMinStep12Depth(ByVal cavity As CavityData, ByVal precisionDepth As Short) As Double

        Dim numSteps As Integer = CInt(cavity.NumberOfSteps - 2)
        If numSteps = 0 Then
            GetMinStep12Depth = EvaluateToDouble(cavity.Circle0Depth) + (GetConeDepth(cavity.Circle12Dia, cavity.Circle0Dia, CDbl(cavity.Circle0Angle), precisionDepth))
        ElseIf numSteps > 0 Then
            GetMinStep12Depth = cavity.GetCircleDepth(numSteps) + EvaluateToDouble(cavity.Circle0Depth) + (GetConeDepth(cavity.Circle12Dia, cavity.GetCircleDia(numSteps), cavity.GetCircleAngle(numSteps), precisionDepth))
        End If
        GetMinStep12Depth = Math.Round(GetMinStep12Depth, 4)
    End Function
    ''' <summary>
    ''' Axial length of the cone between the diameter above and the drill diameter: radius
    ''' difference times cos/sin of the angle, i.e. divided by its tangent. An allowance is then
    ''' added by precisionDepth: 0 adds 1, 1 adds 0.1, 2 adds 0.01 and any other value 0.001.
    ''' Example: radii 10 and 5 at 45 degrees with precision 2 give 5.01.
    ''' </summary>
    Private Function GetConeDepth(ByVal CDrillDia As String, ByVal CDiaAboveDrill As String, ByVal AngleAboveDrill As Double, ByVal precisionDepth As Short) As Double
        Dim iDrillRad As Double = EvaluateToDouble(CDrillDia) / 2
        Dim iDiaAbove As Double = EvaluateToDouble(CDiaAboveDrill) / 2
        Dim iAngleRad As Double = (Math.PI / 180) * AngleAboveDrill 'Convert to degrees to radians.

        Dim side1Top As Double

        side1Top = ((iDiaAbove - iDrillRad) / Math.Sin(iAngleRad)) * Math.Cos(iAngleRad)

        If precisionDepth = 1 Then
            side1Top = side1Top + 0.1
        ElseIf precisionDepth = 0 Then
            side1Top = side1Top + 1
        ElseIf precisionDepth = 2 Then
            side1Top = side1Top + 0.01
        Else
            side1Top = side1Top + 0.001
        End If

        Return side1Top

    End Function

    ''' <summary>
    ''' Any existing system is cleaned up, and a new one is built on swFace with its origin at
    ''' oCenteP and handed back in objCSystem, so the next call cleans it up. Errors are swallowed,
    ''' so a failure shows nothing.
    ''' </summary>
    Public Sub ShowCoordinateSystemAtPoint(ByVal objSWApp As SldWorks, ByVal objSWModel As ModelDoc2, ByVal swFace As Face2, ByVal oCenteP As MathPoint, ByRef objCSystem As CoordinateSystem)
        Try
            'Creating New instance of CoordinateSystem with passed location and Drawing the CSYS
            If Not (objCSystem Is Nothing) Then
                objCSystem.CleanUP()
            End If
            objCSystem = Nothing
            objCSystem = New CoordinateSystem(objSWApp, objSWModel)

            objCSystem.GetCoordinateSystemFromFace(swFace, oCenteP, False)
            objCSystem.Origin = oCenteP
            objCSystem.DoNotShow(1017)
            objCSystem.showTriad()  'show the Fece CSYS
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Beta angle of the cavity. For a footprint cavity the data is re-read by its CavityID, and
    ''' the angle is returned only when that read succeeds and the re-read cavity's CavityID equals
    ''' its FootPrintID. Every other footprint outcome ends without a Return and gives the Double
    ''' default 0.
    ''' </summary>
    Public Function GetBetaAngle(ByVal swApp As SldWorks, ByVal partdoc As ModelDoc2, ByVal oParentCavity As CavityData) As Double
        If oParentCavity.IsFootPrint Then
            Dim oFPCavity As CavityData
            oFPCavity = New LayoutVariables(Nothing, Nothing).GetCavityDataWithGUID(swApp, partdoc, oParentCavity.CavityID)
            If oFPCavity.PrepareCavityForRead Then
                If oFPCavity.CavityID = oFPCavity.FootPrintID Then
                    Return CDbl(oFPCavity.AngleBeta)
                End If
            End If
        Else
            Return CDbl(oParentCavity.AngleBeta)
        End If
    End Function
    ''' <summary>
    ''' Simpler overload: sun cavities have LSDepth added, and the lookup goes through GetDiaAtDepth
    ''' rather than the stepwise overload, so no step or cone details come back.
    ''' </summary>
    Public Function GetDiameterAtDepth(ByVal oCavityData As CavityData, ByVal Depth As Double) As Double
        If oCavityData.IsSunCavity Then Depth = Depth + oCavityData.LSDepth
        Return GetDiaAtDepth(oCavityData, Depth)
    End Function

    ''' <summary>
    ''' Index of the port an undercut meets, or -1. For "CV" cavities, ports are tried from 1 and
    ''' the first hit wins. A port with a diameter occupies depth to plus or minus half its
    ''' diameter, e.g. depth 20 and diameter 8 give 16 to 24. The undercut hits it when either end
    ''' lies in that band or it spans the band; undercut 10 with height 20 spans it. A port without
    ''' a diameter is hit once the undercut's end reaches its depth. "DH" always gives 1.
    ''' </summary>
    Public Function GetParentCavityPortIndexofUC(ByVal CavityData As CavityData, ByVal UCDepth As Double, ByVal UCHeight As Double, Optional ByVal nDecimalDepth As Int16 = 4) As Int16
        Dim nReturnPort As Int16
        nReturnPort = -1
        If CavityData.CavityType.ToUpperInvariant = "CV".ToUpperInvariant Then
            Dim nPort As Int16
            For nPort = 1 To CavityData.NumberOfPorts
                Dim dPortStartDepth, dPortEndDepth As Double
                If CavityData.GetPortDiameter(nPort) <> "" And CavityData.GetPortDiameter(nPort) <> "0" And CavityData.GetPortDiameter(nPort) <> String.Empty Then
                    dPortStartDepth = EvaluateToDouble(CavityData.GetPortDepth(nPort)) - EvaluateToDouble(CavityData.GetPortDiameter(nPort)) / 2
                    dPortEndDepth = EvaluateToDouble(CavityData.GetPortDepth(nPort)) + EvaluateToDouble(CavityData.GetPortDiameter(nPort)) / 2
                    If UCDepth >= dPortStartDepth And UCDepth <= dPortEndDepth Or UCDepth + UCHeight >= dPortStartDepth And UCDepth + UCHeight <= EvaluateToDouble(CStr(dPortEndDepth)) Then
                        nReturnPort = nPort
                        Exit For
                    ElseIf UCDepth <= dPortStartDepth And UCDepth + UCHeight > dPortEndDepth Then
                        nReturnPort = nPort
                        Exit For
                    End If
                Else
                    Dim dPortDepth As Double
                    dPortDepth = EvaluateToDouble(CavityData.GetPortDepth(nPort))
                    If UCDepth + UCHeight >= dPortDepth Then
                        nReturnPort = nPort
                        Exit For
                    End If
                End If
            Next
        ElseIf CavityData.CavityType.ToUpperInvariant = "PORT".ToUpperInvariant Then
            Dim PortDepth As Double
            If CavityData.InsertionDepth.Trim <> "" Then
                PortDepth = EvaluateToDouble(CavityData.InsertionDepth)
            Else
                PortDepth = EvaluateToDouble(CavityData.Circle0Depth)
                ' A "PORT" cavity with blank InsertionDepth gives port 1 without looking at the
                ' undercut's depth.
                nReturnPort = 1
                Return nReturnPort
            End If
            If PortDepth <= UCDepth Or UCDepth + UCHeight > PortDepth Then nReturnPort = 1
        ElseIf CavityData.CavityType.ToUpperInvariant = "DH".ToUpperInvariant Then
            nReturnPort = 1
        End If
        Return nReturnPort
    End Function
    ''' <summary>
    ''' Returns True when the undercut crosses a port boundary, a start strictly before a boundary
    ''' and an end strictly after it. The port band is depth plus or minus half the diameter,
    ''' rounded to nDecimalDepth. Example: band 16 to 24, undercut 14 with height 4 crosses 16 and
    ''' gives True, while 18 with height 4 stays inside and gives False. Without a port index, only
    ''' "PORT" cavities are tested, against the insertion depth or circle 0's depth. The undercut's
    ''' end depth is rounded but its start is not.
    ''' </summary>
    Public Function ValidateUCOverlapingWithDeadArea(ByVal nPortIndex As Int16, ByVal CavityData As CavityData, ByVal UCDepth As Double, ByVal UCHeight As Double, Optional ByVal nDecimalDepth As Int16 = 3) As Boolean
        Dim UndercutEndDepth As Double
        UndercutEndDepth = Math.Round(UCDepth + UCHeight, nDecimalDepth)
        If nPortIndex <> -1 Then
            If CavityData.CavityType = "CV" Then
                Dim dPortStartDepth, dPortEndDepth As Double
                If CavityData.GetPortDiameter(nPortIndex) <> "" And CavityData.GetPortDiameter(nPortIndex) <> "0" And CavityData.GetPortDiameter(nPortIndex) <> String.Empty Then
                    dPortStartDepth = CDbl(CavityData.GetPortDepth(nPortIndex)) - CDbl(CavityData.GetPortDiameter(nPortIndex) / 2)
                    dPortEndDepth = CDbl(CavityData.GetPortDepth(nPortIndex)) + CDbl(CavityData.GetPortDiameter(nPortIndex) / 2)
                    dPortStartDepth = Math.Round(dPortStartDepth, nDecimalDepth)
                    dPortEndDepth = Math.Round(dPortEndDepth, nDecimalDepth)
                    'Check for Overlaping with port's App Space
                    If ((UCDepth < dPortStartDepth) And (UndercutEndDepth > dPortStartDepth)) Or ((UCDepth < dPortStartDepth) And (UndercutEndDepth > dPortEndDepth)) Or ((UCDepth < dPortEndDepth) And (UndercutEndDepth > dPortEndDepth)) Then
                        Return True
                    End If
                Else
                    ' A port without a diameter conflicts only when its depth lies strictly inside
                    ' the undercut.
                    Dim PortDepth As Double
                    PortDepth = CDbl(CavityData.GetPortDepth(nPortIndex))
                    PortDepth = Math.Round(PortDepth, nDecimalDepth)
                    If PortDepth > UCDepth And PortDepth < UndercutEndDepth Then Return True
                End If
            End If
        Else
            If CavityData.CavityType.ToUpperInvariant = "PORT".ToUpperInvariant Then
                Dim PortDepth As Double
                If CavityData.InsertionDepth.Trim <> "" Then
                    PortDepth = CDbl(CavityData.InsertionDepth)
                Else
                    PortDepth = CDbl(CavityData.Circle0Depth)
                End If
                PortDepth = Math.Round(PortDepth, nDecimalDepth)
                If (UCDepth < PortDepth) And (UndercutEndDepth > PortDepth) Then
                    Return True
                End If
            ElseIf CavityData.CavityType.ToUpperInvariant = "DH".ToUpperInvariant Then

                'Currently Invoked only for the UC or SS parented by Holes, as here the Hole ApplicatioNSpace is considered as the UC/SS edge map.
            End If
        End If

        Return False
    End Function
    ''' <summary>
    ''' Returns False, after telling the user, on the first conflict with another undercut of the
    ''' same port, and True otherwise, including for an empty collection. Entries with the same
    ''' UndercutID are skipped, so an undercut is not compared with itself. Concentric undercuts
    ''' conflict when depth ranges overlap at 4 decimals, and merely touching ranges pass. Example:
    ''' existing depth 10 with height 5 blocks a new depth 12 but allows 15, or 7 with height 3.
    ''' Other undercuts conflict only when both offset and rotation match. These messages are
    ''' literal text, not read from resManager.
    ''' </summary>
    Public Function ValidateUCOverlappingWithOtherUndercutInSamePort(ByVal oApp As SldWorks, ByVal ExistingUCCollOfCavity As Collection, _
                            ByVal CurrentPortIndex As Int16, ByVal CurrentUCIndex As String, ByVal CurrentDepth As Double, ByVal CurrentHeight As Double, ByVal CurrentOffset As Double, ByVal CurrentRotation As Int16, ByVal IsConcentricUC As Boolean) As Boolean
        If ExistingUCCollOfCavity.Count > 0 Then
            Dim sMessagetoUser As String = "Undercut is overlapping with other undercut."
            For Each ouc As mUndercutData In ExistingUCCollOfCavity
                If ouc.ParentCavityPortIndex = CurrentPortIndex Then
                    If ouc.UndercutID <> CurrentUCIndex Then
                        If IsConcentricUC = True Then
                            If Math.Round(CurrentDepth, 4) = Math.Round(EvaluateToDouble(ouc.Depth), 4) Then
                                MsgBox(sMessagetoUser, MsgBoxStyle.OkOnly, DIALOGBOXCAPTION)
                                Return False
                            ElseIf Math.Round(CurrentDepth, 4) > Math.Round(EvaluateToDouble(ouc.Depth), 4) Then
                                If Math.Round(CurrentDepth, 4) < Math.Round(EvaluateToDouble(ouc.Depth), 4) + Math.Round(EvaluateToDouble(ouc.Height), 4) Then
                                    MsgBox(sMessagetoUser, MsgBoxStyle.OkOnly, DIALOGBOXCAPTION)
                                    Return False
                                End If
                            ElseIf Math.Round(CurrentDepth, 4) < Math.Round(EvaluateToDouble(ouc.Depth), 4) Then
                                If Math.Round(CurrentDepth, 4) + Math.Round(CurrentHeight, 4) > Math.Round(EvaluateToDouble(ouc.Depth), 4) Then
                                    MsgBox(sMessagetoUser, MsgBoxStyle.OkOnly, DIALOGBOXCAPTION)
                                    Return False
                                End If
                            End If
                        Else
                            If Math.Round(CurrentOffset, 4) = Math.Round(EvaluateToDouble(ouc.Offset), 4) And Math.Round(CurrentRotation, 4) = Math.Round(EvaluateToDouble(ouc.Rotation), 4) Then
                                MsgBox("Undercut already exists at same location.", MsgBoxStyle.OkOnly, DIALOGBOXCAPTION)
                                Return False
                            End If
                        End If
                    End If
                End If
            Next
        End If
        Return True
    End Function
    ''' <summary>
    ''' Copies undercut data into the CUnderCut object, rounding depth to 6, offset to 4 and
    ''' rotation to 3 decimals, and storing the parent port index in Free10. Nothing is done when
    ''' either argument is Nothing.
    ''' </summary>
    Public Sub PopulateUCData(ByRef mUndercut As VelviNex.CUnderCut, ByVal UndercutData As mUndercutData)
        If mUndercut Is Nothing = False And UndercutData Is Nothing = False Then
            mUndercut.Diameter = EvaluateToDouble(UndercutData.Diameter)
            mUndercut.Depth = Math.Round(EvaluateToDouble(UndercutData.Depth), 6)
            mUndercut.Height = EvaluateToDouble(UndercutData.Height)
            mUndercut.OffsetDistance = Math.Round(EvaluateToDouble(UndercutData.Offset), 4)
            mUndercut.IsBuiltInCavity = UndercutData.IsBuiltInCavity
            mUndercut.Free10 = UndercutData.ParentCavityPortIndex
            mUndercut.Rotation = Math.Round(UndercutData.Rotation, 3)

        End If
    End Sub
    ''' <summary>
    ''' One net per port, with port i stored at index i - 1. Zero ports give an empty array. A
    ''' Nothing net name becomes "" before the colour lookup, which returns the colour through its
    ''' ByRef argument.
    ''' </summary>
    Public Function getNets(ByVal oApp As SldWorks, ByVal oPartDoc As ModelDoc2, ByVal cavityData As CavityData) As VelviNex.Net()
        Dim inet() As VelviNex.Net = New VelviNex.Net(CInt(cavityData.NumberOfPorts - 1)) {}
        For i As Integer = 1 To CInt(cavityData.NumberOfPorts)
            Dim anet As New VelviNex.Net()
            anet.NetName = cavityData.GetPortNetName(i)
            Dim oNC As New VESTNetColor985.CNetColor
            Dim color As Integer
            If (anet.NetName = Nothing) Then
                anet.NetName = ""
            End If
            oNC.GetNetColor(anet.NetName, color, oApp, oPartDoc)
            anet.Netcolor = color
            inet(i - 1) = anet
        Next
        Return inet
    End Function
    ''' <summary>
    ''' Copies cavity data into the VelviNex cavity object and always returns True; exceptions reach
    ''' the caller. Several optional text fields are copied only when not blank, so values already
    ''' on the target stay otherwise. Circle angles and depths pass through CDbl rather than
    ''' EvaluateToDouble, so fraction text there would throw. Circles are copied only where a
    ''' diameter exists, and ports 1 to 6 only where each value exists.
    ''' </summary>
    Public Function PopulateCavityObject(ByRef oCavData As CavityData, ByRef oCavityObject As VelviNex.Cavity) As Boolean

        If oCavData.AngleAlpha <> "" Then oCavityObject.AngleAlpha = EvaluateToDouble(oCavData.AngleAlpha).ToString
        If oCavData.AngleBeta <> "" Then oCavityObject.AngleBeta = EvaluateToDouble(oCavData.AngleBeta).ToString
        oCavityObject.AssemblyName = oCavData.AssemblyName
        ' The component ID is written both as the cavity feature name and as the component ID.
        oCavityObject.CavityFeatureName = oCavData.ComponentID
        oCavityObject.ComponentID = oCavData.ComponentID
        oCavityObject.CavityID = oCavData.CavityID
        oCavityObject.CavityIDMachining = oCavData.CavityIDMachining
        oCavityObject.CavityName = oCavData.CavityName
        oCavityObject.CavityType = oCavData.CavityType
        If oCavData.CavityXDim <> "" Then
            oCavityObject.CavityXDim = oCavData.CavityXDim
        End If
        If oCavData.CavityYDim <> "" Then
            oCavityObject.CavityYDim = oCavData.CavityYDim
        End If
        For i As Short = 0 To 12
            If oCavData.GetCircleDia(i) <> "" Then
                oCavityObject.SetCircleAngle(i, Math.Round(CDbl(oCavData.GetCircleAngle(i)), 6))
                oCavityObject.SetCircleDepth(i, Math.Round(CDbl(oCavData.GetCircleDepth(i)), 6))
                oCavityObject.SetCircleDia(i, oCavData.GetCircleDia(i))
            End If
        Next
        If oCavData.EnvelopDimensions <> "" Then
            oCavityObject.EnvelopDimensions = oCavData.EnvelopDimensions
        End If
        If oCavData.FPEnvelopeAngle <> "" Then
            oCavityObject.FPEnvelopeAngle = Math.Round(EvaluateToDouble(oCavData.FPEnvelopeAngle), 3).ToString
        End If
        oCavityObject.FaceLocation = oCavData.FaceLocation
        oCavityObject.FootPrintID = oCavData.FootPrintID
        oCavityObject.FootPrintOEMName = oCavData.FootPrintOEMName
        If oCavData.Free1 <> "" Then
            oCavityObject.Free1 = oCavData.Free1
        End If
        If oCavData.Free1 <> "" Then
            oCavityObject.Free1 = oCavData.Free1
        End If
        If oCavData.Free2 <> "" Then
            oCavityObject.Free2 = oCavData.Free2
        End If
        If oCavData.Free3 <> "" Then
            oCavityObject.Free3 = oCavData.Free3
        End If
        If oCavData.Free4 <> "" Then
            oCavityObject.Free4 = oCavData.Free4
        End If
        If oCavData.Free5 <> "" Then
            oCavityObject.Free5 = oCavData.Free5
        End If
        If oCavData.Free6 <> "" Then
            oCavityObject.Free6 = oCavData.Free6
        End If

        If oCavData.Free7 <> "" Then
            oCavityObject.Free7 = oCavData.Free7
        End If
        If oCavData.Free8 <> "" Then
            oCavityObject.Free8 = oCavData.Free8
        End If
        If oCavData.Free9 <> "" Then
            oCavityObject.Free9 = oCavData.Free9
        End If
        If oCavData.Free10 <> "" Then
            oCavityObject.Free10 = oCavData.Free10
        End If
        If oCavData.InsertionDepth.Trim <> "" Then
            oCavityObject.InsertionDepth = Math.Round(EvaluateToDouble(oCavData.InsertionDepth), 5).ToString
        End If
        oCavityObject.IsDimensionedFromThisCav = oCavData.IsDimensionedFromThisCav
        oCavityObject.IsFootPrint = oCavData.IsFootPrint
        oCavityObject.IsSunCavity = oCavData.IsSunCavity
        oCavityObject.LSCircleNumber = oCavData.LSCircleNumber
        If oCavData.IsSunCavity Then
            ' Sun-cavity LSDepth follows the profile convention: circles 1 to 11 are offsets added
            ' to circle 0's depth, while 0 and 12 are absolute, and OffsetDistance is subtracted
            ' in both. Example: LS circle 2 at depth 5, circle 0 at depth 10 and offset 3 give 12.
            If EvaluateToDouble(oCavData.LSCircleNumber) > 0 And EvaluateToDouble(oCavData.LSCircleNumber) < 12 Then
                oCavityObject.LSDepth = Math.Round(EvaluateToDouble(oCavData.GetCircleDepth(CShort(oCavData.LSCircleNumber))) + EvaluateToDouble(oCavData.GetCircleDepth(CShort(0))) - EvaluateToDouble(oCavData.OffsetDistance), 5)
            Else
                oCavityObject.LSDepth = Math.Round(EvaluateToDouble(oCavData.GetCircleDepth(CShort(oCavData.LSCircleNumber))) - EvaluateToDouble(oCavData.OffsetDistance), 5)
            End If
            oCavityObject.MinLSDepth = oCavData.LSDepth
        End If
        If oCavData.MaxCircle12Dia <> "" Then
            oCavityObject.MaxCircle12Dia = oCavData.MaxCircle12Dia
        End If
        oCavityObject.MaxPressure = oCavData.MaxPressure
        oCavityObject.PlugHeadHeight = oCavData.PlugHeadHeight
        oCavityObject.PlugPort = oCavData.PlugPort
        For i As Short = 1 To 6
            If oCavData.GetPortDepth(i) <> "" Then
                oCavityObject.SetPortDepth(i, Math.Round(EvaluateToDouble(oCavData.GetPortDepth(i)), 5).ToString)
            End If
            If oCavData.GetPortDiameter(i) <> "" Then
                oCavityObject.SetPortDia(i, Math.Round(EvaluateToDouble(oCavData.GetPortDiameter(i)), 5).ToString)
            End If
            If oCavData.GetPortNetName(i) <> "" Then oCavityObject.SetPortNetName(i, oCavData.GetPortNetName(i))
            If oCavData.GetPortType(i) <> "" Then oCavityObject.SetPortConnectionType(i, oCavData.GetPortType(i))
        Next
        oCavityObject.FacePreference = oCavData.PreferredFaces
        oCavityObject.PortApplicationName = oCavData.PortApplicationName
        oCavityObject.StandardSpotfaceDepth = oCavData.StandardSpotfaceDepth
        ' Free6 set to "1" marks a construction port; any other value clears the flag.
        If oCavData.Free6 = "1" Then oCavityObject.IsConstructionPort = True Else oCavityObject.IsConstructionPort = False
        oCavityObject.PlugHeadHeight = oCavData.PlugHeadHeight
        If oCavData.IsSunCavity Then oCavityObject.IsSunCavity = True Else oCavityObject.IsSunCavity = False
        Return True
    End Function

    ''' <summary>
    ''' For a positive beta angle, the ByRef Offset is scaled by cos(beta) and the depth is
    ''' increased by the scaled offset times tan(beta), which equals offset times sin(beta).
    ''' Example: beta 30 and offset 10 give an offset of 8.660 and a depth increase of 5. For beta 0
    ''' or less, both come back unchanged.
    ''' </summary>
    Public Function ChangeDepthValueAccordingToIncAngleFromModelToUI(ByVal CavityData As CavityData, ByVal Depth As Double, ByRef Offset As Double) As Double
        If EvaluateToDouble(CavityData.AngleBeta) > 0 Then
            'Below change is taled from developer as Offset is always gets calculated from non tilted model.
            Offset = Offset * Math.Cos(DegreesToRadians(CavityData.AngleBeta))
            Return Depth + (Offset * Math.Tan(DegreesToRadians(CavityData.AngleBeta)))
        Else
            Return Depth
        End If
    End Function

    ''' <summary>
    ''' Dividing by 180/pi is the same as multiplying by pi/180, so 180 degrees gives pi.
    ''' </summary>
    Private Function DegreesToRadians(ByVal degrees As Double) As Double
        Return degrees / (180 / Math.PI)
    End Function
    ''' <summary>
    ''' Loads unit, depth precision and library path from the layout settings into the module
    ''' fields, then chooses the diameter precision from the unit string.
    ''' </summary>
    Public Sub SetUnitMultiplier(ByVal oApp As SldWorks, ByVal partdoc As ModelDoc2)
        Dim oLayoutVariables As New VESTReadCavityData985.Extensions.classes.LayoutVariables(Nothing, Nothing)
        MDToolsUnitString = oLayoutVariables.GetDatabaseUnit(oApp, partdoc, True)
        nDecimalDepth = oLayoutVariables.GetCurrentPrecision(oApp, partdoc, VESTReadCavityData985.PrecisionType.cDepth)
        DatabasePath = oLayoutVariables.LibraryPath

        If MDToolsUnitString = "INCH" Then
            nDecimalDia = 4
        ElseIf MDToolsUnitString = "MM" Then
            nDecimalDia = 3
        End If
    End Sub
    ''' <summary>
    ''' Finds the face that anchors a sketch. The sketch's reference entity is read as a reference
    ''' plane, and the selections in that plane's definition are searched. The first sketch point
    ''' that belongs to a sketch supplies that sketch's reference entity as a face. When the plane,
    ''' its definition or a suitable sketch point is missing, the function ends without a Return and
    ''' gives Nothing.
    ''' </summary>
    Public Function GetFaceFromParentCavitySketch(ByVal oSelectionsketch As Sketch) As Face2
        Dim swRefplane As RefPlane
        With oSelectionsketch
            swRefplane = CType(.GetReferenceEntity(219), RefPlane)
        End With
        If Not swRefplane Is Nothing Then
            Dim swrefplanefeat As RefPlaneFeatureData
            swrefplanefeat = CType(CObj(swRefplane).GetDefinition, RefPlaneFeatureData)
            If Not swrefplanefeat Is Nothing Then
                Dim swRefobject As Object
                Dim swPoint As SketchPoint
                Dim swsketch As Sketch
                Dim swFace As Face2
                For Each swRefobject In CType(swrefplanefeat.Selections, Object())
                    If TypeOf swRefobject Is SketchPoint Then
                        swPoint = CType(swRefobject, SketchPoint)
                        If Not swPoint Is Nothing Then
                            swsketch = swPoint.GetSketch
                            If Not swsketch Is Nothing Then
                                swFace = Nothing
                                swFace = CType(swsketch.GetReferenceEntity(2), Face2)
                                Return swFace
                            End If
                        End If
                    End If
                Next
            End If
        End If
    End Function

End Module
