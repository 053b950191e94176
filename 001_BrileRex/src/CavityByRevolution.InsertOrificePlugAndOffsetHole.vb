Imports SolidWorks.Interop
Imports SolidWorks.Interop.sldworks
Imports VestLocalization.ResManager

Partial Public Class CavityByRevolution

    ''''''Inserts an orifice plug on the selected cavity
    ''''''''Inputs: The Orifice plug form object with the plug CID.....
    '''''''''orificePlugCavity is used when orifice plug is nested in another cavtiy. The orifice plug will be combined with the orificePlugCavity if specified
    Friend Function InsertOrificePlugOnCavity(ByRef oOrificePlugFormObj As FInsertOrificePlugOnCavity, ByRef orificePlugCavity As VelviNex.Cavity, _
                                            Optional ByRef dAngleBeta As Double = 0, Optional ByRef dAngleAlpha As Double = 0) As Boolean

        ''''''Sometimes part gets converted to an assy if another part is active in this internal LR doc.Internal LR doc type is 1..So return in this case
        If partDoc Is Nothing OrElse partDoc.GetType() <> SwConst.swDocumentTypes_e.swDocPART Then
            ' partDoc is cleared before returning, so it has to be set again before the next
            ' command in this class uses it.
            partDoc = Nothing
            MsgBox(resManager.GetString("APartDocumentShouldBeOpenedForThisCommandToRunProperly"), vbInformation, "MDTools")
            Return False
        End If

        '''''''Check if Cavity Name already exists.
        If oOrificePlugFormObj.optMergeCavities.CheckState = System.Windows.Forms.CheckState.Unchecked Then
            ' The ID is checked only when merging is off. With merging on, the plug may reuse an
            ' existing ID.
            If (CheckDuplicateCompID(swApp, Trim(oOrificePlugFormObj.txtComponentID.Text)) = True) Then
                MsgBox(resManager.GetString("CavityIdAlreadyExists") & resManager.GetString("PleaseEnterADifferentCavityId"), vbInformation, "MDTools")
                Return False
            End If
        End If

        ''''''Check if cavity type is either BH or LP
        ''''''''If yes, return. We cannot insert an orifice plug in these types of cavity
        If UCaseN(selectedCavityData.CavityType) = "BH" Or UCaseN(selectedCavityData.CavityType) = "LP" Then
            ' Case is ignored, so "bh" or "Lp" are turned away as well.
            MsgBox(resManager.GetString("CannotInsertAOrificePlugInThisTypeOfCavity"), vbInformation, "MDTools")
            Return False
        End If

        ''If the cavity is a drill hole, show a warnign as to angularts of the plug may not be them same as the hole
        If UCaseN(selectedCavityData.CavityType) = "DH" And selectedCavityData.IsFootPrint = False Then
            ' This prompt appears only for a drill hole that is not a footprint.
            If MsgBox(resManager.GetString("InsertingOrificePlugInADrillHoleContinue") & vbNewLine & vbNewLine & resManager.GetString("DoYouWantToContinue"), MsgBoxStyle.YesNo Or MsgBoxStyle.Information, "MDTools") = MsgBoxResult.No Then
                ' Answering No returns True, the same result as a finished insert, yet no plug is
                ' built and the selection stays set.
                Return True
            End If
        End If

        'Set Alpha and Beta angles
        If Not Trim(selectedCavityData.AngleAlpha) = "" Then
            ' The passed angle is always replaced because the parameter is ByRef. Blank or
            ' all-space text gives 0, and " 30 " gives 30. Text that is not a number makes CDbl
            ' raise an error.
            dAngleAlpha = CDbl(Trim(selectedCavityData.AngleAlpha))
        Else
            dAngleAlpha = 0
        End If

        If Not Trim(selectedCavityData.AngleBeta) = "" Then
            dAngleBeta = CDbl(Trim(selectedCavityData.AngleBeta))
        Else
            dAngleBeta = 0
        End If



        ''''''If everything is fine, create the orifice plug on cavity
        If CreatePlaneOrificePlugOnCavity(oOrificePlugFormObj, orificePlugCavity, dAngleBeta, dAngleAlpha) Then
            'Reset the select module variables
            selectedCavityData = Nothing
            ' The selection is cleared only on success. If creation fails, the same cavity stays
            ' selected.
            selectedFeature = Nothing
            Return True
        Else
            Return False
        End If

    End Function

    ''''''Inserts an orifice plug on the selected cavity
    ''''''''Inputs: The Orifice plug from cavity form object with the plug CID
    '''''''''orificePlugCavity is the parent cavity in which orifice plug is being inserted. The orifice plug will be combined with the orificePlugCavity if specified
    Friend Function InsertOrificePlugOnCavityHI(ByRef oOrificePlugFormObj As frmSelectOrificeCavity, ByRef orificePlugCavity As VelviNex.Cavity, _
                                            Optional ByRef dAngleBeta As Double = 0, Optional ByRef dAngleAlpha As Double = 0, _
                                            Optional ByRef oEmbossText As VelviNex.EmbossText = Nothing) As Boolean


        'Set Alpha and Beta angles
        If Not Trim(selectedCavityData.AngleAlpha) = "" Then
            ' This variant skips the document, duplicate ID and cavity type checks and goes
            ' straight to reading the angles.
            dAngleAlpha = CDbl(Trim(selectedCavityData.AngleAlpha))
        Else
            dAngleAlpha = 0
        End If

        If Not Trim(selectedCavityData.AngleBeta) = "" Then
            dAngleBeta = CDbl(Trim(selectedCavityData.AngleBeta))
        Else
            dAngleBeta = 0
        End If



        ''''''If everything is fine, create the orifice plug on cavity
        If CreatePlaneOrificePlugOnCavityHI(oOrificePlugFormObj, orificePlugCavity, dAngleBeta, dAngleAlpha, oEmbossText) Then
            'Reset the select module variables
            selectedCavityData = Nothing
            ' The selection is cleared only on success, the same as the non-HI path.
            selectedFeature = Nothing
            Return True
        Else
            Return False
        End If

    End Function


    ''''''Inserts an offset hole on the selected cavity
    ''''''''Inputs: The offset hole form object with the hole CID and offset distnace..... and offset datum
    Friend Function InsertOffsetHole(ByRef oOffsetHoleFormObj As FInsertOffsetHole, ByRef offsetHoleCavity As VelviNex.Cavity, _
                                            Optional ByRef dAngleBeta As Double = 0, Optional ByRef dAngleAlpha As Double = 0, _
                                            Optional ByRef oface As Face2 = Nothing, _
                                            Optional ByRef oInsertionPoint As MathPoint = Nothing) As Boolean

        ''''''Sometimes part gets converted to an assy if another part is active in this internal LR doc.Internal LR doc type is 1..So return in this case
        If partDoc IsNot Nothing AndAlso partDoc.GetType() <> SwConst.swDocumentTypes_e.swDocPART Then Return False


        If partDoc Is Nothing Then
            MsgBox(resManager.GetString("APartDocumentShouldBeOpenedForThisCommandToRunProperly"), vbInformation, "MDTools")
            Return False
        End If

        ' ''''''Check if Cavity Name already exists.
        If (CheckDuplicateCompID(swApp, Trim(oOffsetHoleFormObj.txtComponentID.Text)) = True) Then
            MsgBox(resManager.GetString("CavityIdAlreadyExists") & resManager.GetString("EnterADifferentCavityId"), vbInformation, "MDTools")
            Return False
        End If

        'Set Alpha and Beta angles
        If Not Trim(selectedCavityData.AngleAlpha) = "" Then
            ' An empty angle gives 0. Otherwise the trimmed text is converted, and the caller's
            ' value is overwritten.
            dAngleAlpha = CDbl(Trim(selectedCavityData.AngleAlpha))
        Else
            dAngleAlpha = 0
        End If

        If Not Trim(selectedCavityData.AngleBeta) = "" Then
            dAngleBeta = CDbl(Trim(selectedCavityData.AngleBeta))
        Else
            dAngleBeta = 0
        End If


        ''''''If everything is fine, create the offset hole on cavity
        If CreatePlaneOffsetHole(oOffsetHoleFormObj, offsetHoleCavity, dAngleBeta, dAngleAlpha, oface, oInsertionPoint) Then
            ' Unlike the plug inserts, this path leaves selectedCavityData and selectedFeature set
            ' after success.
            Return True
        Else
            Return False
        End If

    End Function
End Class
