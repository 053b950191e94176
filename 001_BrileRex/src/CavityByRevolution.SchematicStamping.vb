' Stamps text onto a cavity in a SolidWorks part and recolors cavities after unsuppression, as
' members of CavityByRevolution. GetInsertionPointForEmboss yields a point that
' CreateStampingForSchematic can use to stamp text on a face, with the stamp tied to the cavity
' feature looked up by name. Stamping runs with graphics, feature tree and display updates off,
' and a Finally block turns them back on. A diameter-step check over cavity data rows and a
' parent-structure lookup for footprint cavities support this work.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports VESTAssyEnvelope985
Imports VESTEmbossText985
Imports RalvoDor
Imports VESTCavityStructure985
Imports VelviNex
Imports VESTReadCavityData985.Extensions.classes

Partial Public Class CavityByRevolution

    ''' <summary>
    ''' Compared against a difference already rounded to 7 decimals.
    ''' </summary>
    Private Const MinDiaDifference As Double = 0.0000003
    ''' <summary>
    ''' Returns True when the data is missing or has at most one element. Otherwise it walks rows 1
    ''' to 12, so the array needs at least 13 rows. Rows whose first column is zero are skipped, and
    ''' each other row is compared with the last nonzero row before it. For example, 0.0100002
    ''' followed by 0.0100000 gives a difference of 0.0000002, which is within the threshold, so the
    ''' result is False.
    ''' </summary>
    Private Function IsDiaDifferenceValid(ByVal dCavityData) As Boolean
        IsDiaDifferenceValid = True
        If dCavityData Is Nothing OrElse dCavityData.Length <= 1 Then Exit Function
        Dim dDifference As Double = dCavityData(0, 0) - dCavityData(1, 0)
        Dim nPreviousIndex As Short = 0, nCurrentIndex As Short
        For nIndex As Short = 0 To 11
            If dCavityData(nIndex + 1, 0) <> 0 Then
                nCurrentIndex = nIndex + 1
                dDifference = dCavityData(nPreviousIndex, 0) - dCavityData(nCurrentIndex, 0)
                nPreviousIndex = nCurrentIndex
                ' A difference of zero also fails. A negative difference, where the diameter
                ' grows, always passes.
                If (Math.Round(dDifference, 7) <= MinDiaDifference) And (dDifference >= 0) Then
                    IsDiaDifferenceValid = False
                    Exit Function
                End If
            End If
        Next
    End Function
    ''' <summary>
    ''' The position comes from PositionEmbossCavity, built from the current unit, the cavity
    ''' structure, the text and the face.
    ''' </summary>
    Friend Function GetInsertionPointForEmboss(ByVal oCavityStruct As CCavityStructure, _
            ByVal EmbossText As EmbossText, ByVal insertionFace As Face2) As MathPoint
        Dim PositionEmbossCavity As New PositionEmbossCavity(swApp, LengthUnit, oCavityStruct, EmbossText, insertionFace)
        GetInsertionPointForEmboss = PositionEmbossCavity.RepositionEmboss
        PositionEmbossCavity = Nothing
    End Function

    ''' <summary>
    ''' Does nothing without text. A normal cavity's feature is named by ComponentID. A footprint's
    ''' feature uses ComponentID, a dash and PortApplicationName, for example "C1-A". If no feature
    ''' is found, nothing is stamped, but the display flags are still switched and restored.
    ''' </summary>
    Public Sub CreateStampingForSchematic(ByRef oCavityStruct As CCavityStructure, ByVal oPoint As MathPoint, _
            ByVal oface As Face2, Optional ByVal EmbossText As EmbossText = Nothing)
        If EmbossText Is Nothing Then Exit Sub

        Dim retCavityFeature
        If oCavityStruct.IsFootPrint = False Then
            retCavityFeature = partDoc.FeatureByName(oCavityStruct.ComponentID)
        Else
            retCavityFeature = partDoc.FeatureByName(oCavityStruct.ComponentID & "-" & oCavityStruct.PortApplicationName)
        End If

        ' These settings are reversed in the Finally block, even if stamping throws.
        swApp.ActiveDoc.ActiveView.EnableGraphicsUpdate = False
        swApp.ActiveDoc.FeatureManager.EnableFeatureTree = False
        swApp.ActiveDoc.FeatureManager.EnableFeatureTreeWindow = False
        swApp.ActiveDoc.SetAddToDB(True)
        swApp.ActiveDoc.SetDisplayWhenAdded(False)
        Try

        If Not retCavityFeature Is Nothing Then
            Dim mStamping As New Stamping(swApp, partDoc, partDoc, LengthUnit)
            Dim clayoutVariables As New LayoutVariables(swApp, partDoc)
            mStamping.StampingTextSize = EmbossText.TextHeight
            ' Falls back to Arial when the layout gives no engraving font.
            mStamping.StampingTextFontName = IIf(clayoutVariables.EngravingFontName <> String.Empty, clayoutVariables.EngravingFontName, "Arial")

            mStamping.TxtRotation = CDbl(CDouble(EmbossText.Rotation).ToString())

            ' Only an exact Bold or Italic style maps to a flag. A combined Bold and Italic value
            ' matches neither test, so both flags stay False.
            If (clayoutVariables.EngravingFontStyle = System.Drawing.FontStyle.Bold) Then
                mStamping.txtFontBold = True
                mStamping.txtFontItalic = False
            ElseIf clayoutVariables.EngravingFontStyle = Drawing.FontStyle.Italic Then
                mStamping.txtFontBold = False
                mStamping.txtFontItalic = True
            Else
                mStamping.txtFontBold = False
                mStamping.txtFontItalic = False
            End If

            clayoutVariables = Nothing
            ' CInt rounds half to even, so a rotation of 44.5 is passed here as 44.
            mStamping.CreateStampingText_New(oPoint, oface, EmbossText.Text, retCavityFeature, CInt(CDouble(EmbossText.Rotation)), _
                    False, Nothing, True, Nothing, 0.00001, Nothing, Nothing, "", Nothing, Nothing, 0, False)
            mStamping = Nothing
            EmbossText = Nothing
            oPoint = Nothing
        End If

        Finally
        swApp.ActiveDoc.SetDisplayWhenAdded(True)
        swApp.ActiveDoc.SetAddToDB(False)
        swApp.ActiveDoc.FeatureManager.EnableFeatureTreeWindow = True
        swApp.ActiveDoc.FeatureManager.EnableFeatureTree = True
        swApp.ActiveDoc.ActiveView.EnableGraphicsUpdate = True
        End Try
    End Sub

    Private Function GetParentStructureDataFromCavDataForEmbossSchematic(ByVal selectedCavityData As CavityData) As CCavityStructure
        Try

            Dim ParentCavityStructData As CCavityStructure = Nothing

            If selectedCavityData.IsFootPrint = True Then
                If selectedCavityData.CavityID = selectedCavityData.FootPrintID Then
                    selectedCavityData.CopyDataInStructure(ParentCavityStructData, True)
                Else
                    Dim parentCavityFeat As Feature = Nothing
                    selectedCavityData.GetFootPrintParentCavity(parentCavityFeat)
                    Dim parentCavityData As New CavityData(swApp, parentCavityFeat, Nothing, swLengthUnit_e.swMETER)
                    If parentCavityData.PrepareCavityForRead = True Then
                        parentCavityData.CopyDataInStructure(ParentCavityStructData, True)
                    End If
                    parentCavityData = Nothing
                    parentCavityFeat = Nothing
                End If
                ParentCavityStructData.FootPrintID = selectedCavityData.FootPrintID
            Else
                selectedCavityData.CopyDataInStructure(ParentCavityStructData, False)
            End If

            GetParentStructureDataFromCavDataForEmbossSchematic = ParentCavityStructData

        Catch ex As Exception


        End Try

    End Function

    ''' <summary>
    ''' Colors the cavity through Coloring. The boolean result and any exception are ignored.
    ''' </summary>
    Public Sub ColorCavityforUnSuppressCavity(ByVal swApp As SldWorks, ByVal partDoc As ModelDoc2, ByVal oCavity As Feature, ByVal LengthUnit As swLengthUnit_e)

        Dim clsColoring As New VESTColorCavity985.Coloring(swApp, partDoc, LengthUnit)
        Try
            If clsColoring.ColorCavityWithCavityObject(oCavity, "", Nothing, Nothing, True) = False Then
            End If
        Catch ex As Exception
        Finally
            clsColoring = Nothing
        End Try

    End Sub


    ''' <summary>
    ''' Hands off to the shared virtual-feature coloring routine and swallows any error.
    ''' </summary>
    Public Sub ColorCavityforUnSuppressCavityVirtual(ByVal swApp As SldWorks, ByVal partDoc As ModelDoc2, _
                                              ByVal oCavity As Feature, ByVal oCavityStruct As CCavityStructure, ByVal oLocation As MathPoint)
        Try
            VESTVirtualFeature985.Common.ColorACavity(swApp, partDoc, oCavity, oCavityStruct, oLocation)
        Catch ex As Exception
        End Try
    End Sub

End Class
