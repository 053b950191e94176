' Replaces a drill diameter string with the nearest drill from a tool library, but only when the
' active part is set to use standard diameters. PickTool opens the library for the current length
' unit, reads the drill list, closes the connection, then scans entries of the form name;depth. A
' candidate must reach the required depth, and the optional flags decide which diameters qualify.
' Any exception leaves strDrillDia unchanged.
Imports VESTReadCavityData985.Extensions
Imports IxmeMex

Module mdlFromToolingDatabase
    Public FlatBottomDrill As Boolean
    Public Sub PickTool(ByVal swApp As SolidWorks.Interop.sldworks.SldWorks, ByVal lengthUnit As SolidWorks.Interop.swconst.swLengthUnit_e, ByRef strDrillDia As String, ByVal drillDepth As Double, Optional ByVal BiggerDiaAllowed As Boolean = False, Optional ByVal ChooseBiggerDiaOnly As Boolean = False)
        Try

            Dim varLayout As New classes.LayoutVariables(swApp)
            If (varLayout.GetUseStandardDiaInPart(swApp, swApp.ActiveDoc) = False) Then Exit Sub

            Dim LibPath As String = varLayout.LibraryPath
            If LibPath = "" Then Exit Sub
            varLayout = Nothing

            Dim strUnit As String = ""
            If lengthUnit = SolidWorks.Interop.swconst.swLengthUnit_e.swMM Then
                strUnit = "MM"
            Else
                strUnit = "Inch"
            End If

            Dim objToolLib As ToolLibrary
            Try
                objToolLib = New ToolLibrary(LibPath, strUnit)
            Catch ex As Exception
                Exit Sub
            End Try

            Dim objToolList() As String = Nothing
            ' The connection is closed as soon as the list is read; the loop below works only on
            ' objToolList.
            objToolLib.GetToolsList(ToolLibrary.VestToolType.VestDrillTool, 0, 999999, objToolList)

            If objToolLib IsNot Nothing Then objToolLib.CloseConn()
            objToolLib = Nothing

            If objToolList Is Nothing Then Exit Sub

            Dim curToolSize As Double = MOrificePlug.evaluateCircleDia(strDrillDia) 'Hope this will work in both units
            Dim ToolSize As String = 0
            ' -1 means no candidate yet, so the first qualifying tool is always taken.
            Dim DiaDifference As Double = -1

            For i As Integer = LBound(objToolList) To UBound(objToolList)

                ' An entry without a ';' makes arr(1) throw, which the outer Catch swallows,
                ' abandoning the whole pick.
                Dim arr() As String = Split(objToolList(i), ";")

                Dim Toolnm As String = arr(0)
                Dim checkdiameter As Double = MOrificePlug.evaluateCircleDia(Toolnm)
                Dim checkdepth As Double = MOrificePlug.evaluateCircleDia(arr(1))

                ' ChooseBiggerDiaOnly overrides BiggerDiaAllowed. For a current diameter of 10 and
                ' deep-enough tools of 8 and 12, this branch picks 12 and the default picks 8.
                If ChooseBiggerDiaOnly = True Then
                    If checkdiameter >= curToolSize And checkdepth >= drillDepth Then
                        Dim DiaDiff As Double = Math.Abs(checkdiameter - curToolSize)
                        ' The strict < keeps the earlier tool when two are equally close.
                        If DiaDiff < DiaDifference Or DiaDifference < 0 Then
                            DiaDifference = DiaDiff
                            ToolSize = Toolnm
                        End If
                    End If
                Else
                    If (checkdiameter <= curToolSize Or BiggerDiaAllowed = True) And checkdepth >= drillDepth Then
                        Dim DiaDiff As Double = Math.Abs(checkdiameter - curToolSize)
                        If DiaDiff < DiaDifference Or DiaDifference < 0 Then
                            DiaDifference = DiaDiff
                            ToolSize = Toolnm
                        End If
                    End If
                End If

            Next

            ' The caller's string is replaced only when the chosen tool parses to a positive
            ' diameter.
            If MOrificePlug.evaluateCircleDia(ToolSize) > 0 Then strDrillDia = ToolSize

        Catch ex As Exception
        End Try
    End Sub

End Module
