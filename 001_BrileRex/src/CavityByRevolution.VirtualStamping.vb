' Places engraved text beside a cavity created in virtual mode. CreateStampingInVirtualMode finds
' the cavity's feature and reads text size, rotation and the layout's engraving font. It shifts
' the cavity point beyond the cavity rim and back by half the text's estimated length, then hands
' the result to a Stamping object. Tree, graphics and display flags on the active document are
' suspended during the work and restored in a Finally block, so they come back even if stamping
' throws.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.swcommands
Imports SolidWorks.Interop.swpublished
Imports System.Math
Imports System
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic
Imports FenleVio
Imports VelviNex

Imports VESTCavityStructure985
Imports IxmeMex
Imports VESTEmbossText985

Imports CavityXSectionControl985
Imports VESTVirtualFeature985

Partial Public Class CavityByRevolution
    '-------------------------------- ADDITION----------------------------------
    '  Reason: Embossing Solidworks
    '--------------------------------------------------------------
    Public Sub CreateStampingInVirtualMode(ByRef oCavityStruct As CCavityStructure, ByVal oPoint As MathPoint, ByVal oface As Face2, Optional ByVal EmbossText As VelviNex.EmbossText = Nothing)
        ' Nothing happens without EmbossText; footprints are looked up under ComponentID, then
        ' "-", then PortApplicationName, and other cavities under ComponentID alone.
        If Not EmbossText Is Nothing Then
            Dim oSketch As Object
            If oCavityStruct.IsFootPrint = False Then
                oSketch = partDoc.FeatureByName(oCavityStruct.ComponentID)
            Else
                oSketch = partDoc.FeatureByName(oCavityStruct.ComponentID & "-" & oCavityStruct.PortApplicationName)
            End If

            swApp.ActiveDoc.ActiveView.EnableGraphicsUpdate = False
            swApp.ActiveDoc.FeatureManager.EnableFeatureTree = False
            swApp.ActiveDoc.FeatureManager.EnableFeatureTreeWindow = False
            swApp.ActiveDoc.SetAddToDB(True)
            swApp.ActiveDoc.SetDisplayWhenAdded(False)

            Try
            ' If no feature is found, no text is made, but the Finally block still restores the
            ' flags.
            If Not oSketch Is Nothing Then
                Dim oCstamping As New VESTEmbossText985.Stamping(swApp, partDoc, partDoc, LengthUnit)
                Dim oLayoutVariables As New VESTReadCavityData985.Extensions.classes.LayoutVariables(swApp, partDoc)

                oCstamping.StampingTextSize = EmbossText.TextHeight
                ' An empty layout font name falls back to Arial.
                oCstamping.StampingTextFontName = IIf(oLayoutVariables.EngravingFontName <> String.Empty, oLayoutVariables.EngravingFontName, "Arial")

                oCstamping.TxtRotation = CDouble(EmbossText.Rotation).ToString
                ' Style is compared by equality, so a combined Bold and Italic style matches
                ' neither branch and gives plain text.
                If oLayoutVariables.EngravingFontStyle = Drawing.FontStyle.Bold Then
                    oCstamping.txtFontBold = True
                    oCstamping.txtFontItalic = False
                ElseIf oLayoutVariables.EngravingFontStyle = Drawing.FontStyle.Italic Then
                    oCstamping.txtFontBold = False
                    oCstamping.txtFontItalic = True
                Else
                    oCstamping.txtFontBold = False
                    oCstamping.txtFontItalic = False
                End If

                oLayoutVariables = Nothing
                Dim dx As Double = 0.0
                Dim dy As Double = 0.0
                Dim dz As Double = 0.0
                Dim Ischangedx As Boolean = False
                Dim Ischangedy As Boolean = False
                Dim Ischangedz As Boolean = False
                ' The face letter picks the two axes to shift. One axis moves past the rim by
                ' Circle0Dia/2 plus text height plus 0.00075 internal units. The other moves by
                ' half the estimated text width, which is text height × character count × 0.6667.
                ' With Circle0Dia 10, height 2 and text "P1", the rim shift is 7 units plus
                ' 0.00075 and the width shift is 1.333 units.
                Select Case DecideFaceSide(oface)
                    Case "B"
                        dy = -ChangeValueInInternalUnit(evaluateCircleDia(oCavityStruct.Circle0Dia) * 0.5 + evaluateCircleDia(EmbossText.TextHeight), LengthUnit) - 0.00075
                        dx = -ChangeValueInInternalUnit(evaluateCircleDia(EmbossText.TextHeight) * Len(EmbossText.Text) * 0.6667, LengthUnit) / 2
                        Ischangedy = True
                        Ischangedx = True
                    Case "C"
                        dz = -ChangeValueInInternalUnit(evaluateCircleDia(oCavityStruct.Circle0Dia) * 0.5 + evaluateCircleDia(EmbossText.TextHeight), LengthUnit) - 0.00075
                        dx = -ChangeValueInInternalUnit(evaluateCircleDia(EmbossText.TextHeight) * Len(EmbossText.Text) * 0.6667, LengthUnit) / 2
                        Ischangedz = True
                        Ischangedx = True
                    Case "D"
                        dy = -ChangeValueInInternalUnit(evaluateCircleDia(oCavityStruct.Circle0Dia) * 0.5 + evaluateCircleDia(EmbossText.TextHeight), LengthUnit) - 0.00075
                        dz = -ChangeValueInInternalUnit(evaluateCircleDia(EmbossText.TextHeight) * Len(EmbossText.Text) * 0.6667, LengthUnit) / 2
                        Ischangedy = True
                        Ischangedz = True
                    Case "E"
                        dy = -ChangeValueInInternalUnit(evaluateCircleDia(oCavityStruct.Circle0Dia) * 0.5 + evaluateCircleDia(EmbossText.TextHeight), LengthUnit) - 0.00075
                        dz = ChangeValueInInternalUnit(evaluateCircleDia(EmbossText.TextHeight) * Len(EmbossText.Text) * 0.6667, LengthUnit) / 2
                        Ischangedy = True
                        Ischangedz = True
                    Case "F"
                        dy = -ChangeValueInInternalUnit(evaluateCircleDia(oCavityStruct.Circle0Dia) * 0.5 + evaluateCircleDia(EmbossText.TextHeight), LengthUnit) - 0.00075
                        dx = ChangeValueInInternalUnit(evaluateCircleDia(EmbossText.TextHeight) * Len(EmbossText.Text) * 0.6667, LengthUnit) / 2
                        Ischangedy = True
                        Ischangedx = True
                    Case Else
                        dz = ChangeValueInInternalUnit(evaluateCircleDia(oCavityStruct.Circle0Dia) * 0.5 + evaluateCircleDia(EmbossText.TextHeight), LengthUnit) + 0.00075
                        dx = -ChangeValueInInternalUnit(evaluateCircleDia(EmbossText.TextHeight) * Len(EmbossText.Text) * 0.6667, LengthUnit) / 2
                        Ischangedz = True
                        Ischangedx = True
                End Select

                ' Only shifted coordinates are rounded: each is converted to LengthUnit, rounded
                ' to nDecimalLocation digits and converted back, and the untouched axis stays
                ' exactly as in oPoint.
                Dim pnts() As Double = {(oPoint.ArrayData(0) + dx), (oPoint.ArrayData(1) + dy), (oPoint.ArrayData(2) + dz)}
                If Ischangedx = True Then
                    pnts(0) = ChangeValueInInternalUnit(Math.Round(GetValueFromInternalUnit(pnts(0), LengthUnit), nDecimalLocation), LengthUnit)
                End If

                If Ischangedy = True Then
                    pnts(1) = ChangeValueInInternalUnit(Math.Round(GetValueFromInternalUnit(pnts(1), LengthUnit), nDecimalLocation), LengthUnit)
                End If

                If Ischangedz = True Then
                    pnts(2) = ChangeValueInInternalUnit(Math.Round(GetValueFromInternalUnit(pnts(2), LengthUnit), nDecimalLocation), LengthUnit)
                End If


                Dim oPoint1 As MathPoint
                oPoint1 = swMathUtil.CreatePoint(pnts)

                ' Rotation is passed as an integer through CInt, which rounds halves to even, so
                ' 45.6 becomes 46, while TxtRotation above keeps the decimal text.
                oCstamping.CreateStampingText(oPoint1, oface, EmbossText.Text, oSketch, CInt(CDouble(EmbossText.Rotation)), False, Nothing, True, Nothing, 0.00001)
                oCstamping = Nothing
                EmbossText = Nothing
                oPoint1 = Nothing
            End If
            Finally
                ' Settings are restored in the reverse order of their suspension.
                swApp.ActiveDoc.SetDisplayWhenAdded(True)
                swApp.ActiveDoc.SetAddToDB(False)
                swApp.ActiveDoc.FeatureManager.EnableFeatureTreeWindow = True

                swApp.ActiveDoc.FeatureManager.EnableFeatureTree = True
                swApp.ActiveDoc.ActiveView.EnableGraphicsUpdate = True
            End Try
        End If
    End Sub


End Class
