' Creates the undercut and O-ring groove features attached to a cavity in the active SolidWorks
' part. After each feature is created, a new CavityData is built over it and the source item's
' machining operations, tools, diameters and depths are written onto it. Virtual cavities go
' through VirtualUC or the virtual groove call, while other cavities convert lengths to internal
' units and draw through Slots or the regular groove call. For a replaced cavity, a library unit
' is chosen, two library connections are opened, mandatory O-rings and then undercuts are
' inserted, and both connections are closed in Finally.
Option Strict Off
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports System
Imports System.Runtime.InteropServices
Imports VESTCavityStructure985
Imports VelviNex
Imports VESTReadCavityData985.Extensions.constants
Imports VESTReadCavityData985.Extensions.functions
Imports VESTReadCavityData985.Extensions
Imports VESTReadCavityData985.Extensions.classes
Imports IxmeMex
Imports RalvoDor
Imports VESTORingGroove985
Imports VESTVirtualFeature985
Partial Public Class CavityByRevolution


    ''' <summary>
    ''' Handles each undercut in turn: it evaluates the undercut's values with evaluateCircleDia,
    ''' creates the feature, and rebuilds the part. If a feature came back, machining steps 1 to 7
    ''' are copied onto it. An empty list does nothing.
    ''' </summary>
    Private Sub CreateUndercutsAttachedToThisCavity(ByVal UCAttachedToCavity As System.Collections.Generic.List(Of CUnderCut), _
                                                    ByVal tmpCavData As classes.CavityData)
        Dim uc As CUnderCut
        Dim ucDia As Double
        Dim ucDepth As Double
        Dim ucWidth As Double
        Dim ucHeight As Double
        Dim OffsetDist As Double
        Dim Rotation As Double
        Dim ComponentID As String
        Dim CavityId As String
        Dim nFeat As Feature
        For Each uc In UCAttachedToCavity
            'Create the undercut now
            OffsetDist = MOrificePlug.evaluateCircleDia(uc.OffsetDistance)
            ucDia = MOrificePlug.evaluateCircleDia(uc.Diameter)
            ucDepth = MOrificePlug.evaluateCircleDia(uc.Depth)
            ' For sun cavities the depth is re-referenced: the depth of the LS circle is
            ' subtracted and the LS depth is added. For example, a depth of 10 with circle depth 4
            ' and LS depth 2 gives 8.
            If tmpCavData.IsSunCavity Then
                'Subtract the pitch diameter depth
                ucDepth = ucDepth - CDbl(tmpCavData.GetCircleDepth(CShort(tmpCavData.LSCircleNumber)))
                'Add the LS Depth
                ucDepth = ucDepth + MOrificePlug.evaluateCircleDia(tmpCavData.LSDepth)
            End If
            ucHeight = MOrificePlug.evaluateCircleDia(uc.Height)
            Rotation = MOrificePlug.evaluateCircleDia(uc.Rotation)
            ComponentID = uc.ComponentID
            ' The undercut's Free9 value is used as the cavity ID given to the new feature.
            CavityId = uc.Free9
            nFeat = Nothing
            ' The virtual branch passes the evaluated values as they are, without the
            ' internal-unit conversion done in the other branch.
            If tmpCavData.IsVirtual Then
                'Undercut for Virtual cavity
                Dim tmpVirtualUC As New VirtualUC(swApp, CType(swApp.ActiveDoc, ModelDoc2), LengthUnit, tmpCavData, _
                                                 ucDia, ucHeight, OffsetDist, ucDepth, _
                                                 Rotation, ComponentID, uc.MachiningID, _
                                                 uc.NetName, uc.IsBuiltInCavity)
                tmpVirtualUC.CavityID = CavityId
                nFeat = tmpVirtualUC.CreateUC()
                tmpVirtualUC = Nothing
            Else
                'Undercut for Revolve and Adv Hole
                Dim util1 As New Utility
                OffsetDist = util1.ChangeValueInInternalUnit(OffsetDist, LengthUnit)
                ' The converted diameter is halved, so DrawUndercutFeature receives half of it; a
                ' converted 0.02 becomes 0.01.
                ucDia = util1.ChangeValueInInternalUnit(ucDia, LengthUnit) / 2
                ucDepth = util1.ChangeValueInInternalUnit(ucDepth, LengthUnit)
                ucHeight = util1.ChangeValueInInternalUnit(ucHeight, LengthUnit)
                util1 = Nothing
                'Create CSlot object
                Dim slots1 As New FenleVio.Slots(swApp, _
                                     CType(swApp.ActiveDoc, ModelDoc2), "1000")
                ' Here the undercut's own Rotation value is passed, not the evaluated Rotation
                ' variable, which only the virtual branch uses.
                slots1.DrawUndercutFeature(tmpCavData.swFeature, ComponentID, OffsetDist, ucHeight, ucDepth, _
                                           ucDia, uc.Rotation, uc.NetName, CavityId, uc.MachiningID, False, nFeat, uc.IsBuiltInCavity)
                slots1 = Nothing
            End If
            ' The part is rebuilt after each undercut and before the new feature is read back for
            ' machining data.
            partDoc.EditRebuild3()
            ' When no feature was produced, the machining data is skipped and the loop moves to
            ' the next undercut.
            If nFeat IsNot Nothing Then
                'write the machining info of UC
                Dim tmpCavData1 As New classes.CavityData(swApp, nFeat, _
                                                         CType(swApp.ActiveDoc, ModelDoc2), LengthUnit)
                ' Machining data is written only when PrepareCavityForRead returns True. Update
                ' then commits all seven step slots at once.
                If tmpCavData1.PrepareCavityForRead Then
                    For k As Short = 1 To 7
                        tmpCavData1.SetMachineOperation(k, _
                                uc.GetMachineOperation(k))
                        tmpCavData1.SetMachineTool(k, uc.GetMachineTool(k))
                        tmpCavData1.SetMachineDia(k, uc.GetMachineDia(k))
                        tmpCavData1.SetMachineDepth(k, uc.GetMachineDepth(k))
                    Next
                    tmpCavData1.Update()
                End If

                tmpCavData1 = Nothing
                nFeat = Nothing
            End If
        Next
    End Sub


    ''' <summary>
    ''' Each O-ring gets a new OringGroove carrying the built-in flag and the O-ring dimensions.
    ''' Virtual cavities receive machining steps 1 and 2 as an array inside the groove call. Other
    ''' cavities have those steps and the machining ID written afterwards through CavityData.
    ''' isSeparateOringID is passed through in both cases.
    ''' </summary>
    Private Sub CreateOringsAttachedToThisCavity(ByVal OringAttachedToThisCavity As System.Collections.Generic.List(Of CORing), _
                                                 ByVal tmpCavData As classes.CavityData, _
                                                 ByVal isSeparateOringID As Boolean)
        Dim outFeature As Feature = Nothing
        Dim tmpOringGroove As OringGroove = Nothing
        For Each [oR] As CORing In OringAttachedToThisCavity
            tmpOringGroove = New OringGroove(swApp, CType(swApp.ActiveDoc, ModelDoc2), LengthUnit)
            tmpOringGroove.bIsBuiltInOR = [oR].IsBuiltInOR
            tmpOringGroove.OringInnerDia = [oR].OringInnerDia
            tmpOringGroove.OringOuterDia = [oR].OringOuterDia
            tmpOringGroove.OringWidth = [oR].OringWidth
            If tmpCavData.IsVirtual Then
                ' The array order is operation, tool, diameter and depth for step 1, then the same
                ' four for step 2.
                Dim MachiningOpn() As String = {[oR].MachineOperation1, [oR].MachineTool1, _
                                                [oR].MachineDia1, [oR].MachineDepth1, _
                                                [oR].MachineOperation2, [oR].MachineTool2, _
                                                [oR].MachineDia2, [oR].MachineDepth2}


                ' Circle0Dia is turned into a string and evaluated by evaluateCircleDia, the same
                ' way the undercut values are.
                tmpOringGroove.CreateOringVirtualGroove(tmpCavData, [oR].GrooveRadius, [oR].Diameter, [oR].GrooveWidth, [oR].GrooveDepth, _
                                                [oR].OringDashNumber, [oR].IsCounterbore, MOrificePlug.evaluateCircleDia(CStr(tmpCavData.Circle0Dia)), "", _
                                                outFeature, MachiningOpn, isSeparateOringID, [oR].MachiningID)

            Else
                'Create Oring Grooves now
                tmpOringGroove.CreateOringGroove(tmpCavData, [oR].GrooveRadius, [oR].Diameter, [oR].GrooveWidth, [oR].GrooveDepth, _
                                                   [oR].OringDashNumber, [oR].IsCounterbore, MOrificePlug.evaluateCircleDia(CStr(tmpCavData.Circle0Dia)), "", _
                                                   outFeature, isSeparateOringID, [oR].MachiningID)
                'Write machining info on the Oring groove
                If outFeature IsNot Nothing Then
                    Dim tmpCavData1 As New classes.CavityData(swApp, outFeature, _
                                                            CType(swApp.ActiveDoc, ModelDoc2), LengthUnit)
                    If tmpCavData1.PrepareCavityForRead Then
                        tmpCavData1.SetMachineOperation(1, [oR].MachineOperation1)
                        tmpCavData1.SetMachineTool(1, [oR].MachineTool1)
                        tmpCavData1.SetMachineDia(1, [oR].MachineDia1)
                        tmpCavData1.SetMachineDepth(1, [oR].MachineDepth1)
                        tmpCavData1.SetMachineOperation(2, [oR].MachineOperation2)
                        tmpCavData1.SetMachineTool(2, [oR].MachineTool2)
                        tmpCavData1.SetMachineDia(2, [oR].MachineDia2)
                        tmpCavData1.SetMachineDepth(2, [oR].MachineDepth2)
                        tmpCavData1.CavityIDMachining = [oR].MachiningID
                        tmpCavData1.Update()
                    End If
                    tmpCavData1 = Nothing
                End If
            End If
            'End if for IsVirtual
            outFeature = Nothing
            tmpOringGroove = Nothing
        Next
    End Sub

    ''' <summary>
    ''' MM is used unless the layout variables report a database unit of INCH. Features of type
    ''' Basebody go to the virtual replacement helpers in mdlCutOrCopyAndPasteCavity, and all other
    ''' features go to this class's CheckAndInsert methods. In both branches O-rings are inserted
    ''' before undercuts.
    ''' </summary>
    Private Sub InsertMandatoryOringAndUndercutInReplace(ByVal Feat As Feature, ByVal CavStructure As CCavityStructure)
        Dim objOringlibrary As CavityLibrary = Nothing
        Dim objCavityAddOns As CavityAddOns = Nothing
        Dim objlayoutvariables As classes.LayoutVariables = Nothing

        Try
            objlayoutvariables = New classes.LayoutVariables(Nothing, Nothing)
            Dim lengthUnit__1 As swLengthUnit_e = swLengthUnit_e.swMM
            Dim databaseUnit As String = "MM"
            ' The comparison ignores case, and any unit string other than INCH leaves both values
            ' at MM.
            If objlayoutvariables.GetDatabaseUnit(swApp, Nothing, True).ToUpperInvariant() = "INCH".ToUpperInvariant() Then
                lengthUnit__1 = swLengthUnit_e.swINCHES
                databaseUnit = "INCH"
            End If
            objOringlibrary = New CavityLibrary(objlayoutvariables.LibraryPath, databaseUnit)
            objCavityAddOns = New CavityAddOns(objlayoutvariables.LibraryPath, databaseUnit)

            If Feat.GetTypeName().ToUpperInvariant() = "Basebody".ToUpperInvariant() Then
                mdlCutOrCopyAndPasteCavity.InsertMandatoryORingInVirtualForReplace(swApp, Feat, CavStructure, objOringlibrary, objCavityAddOns, lengthUnit__1)
                mdlCutOrCopyAndPasteCavity.InsertMandatoryUndercutInVirtualForReplace(swApp, Feat, CavStructure, objOringlibrary, objCavityAddOns, lengthUnit__1)
            Else
                CheckAndInsertORingForCavityStructure(CavStructure, Feat, objOringlibrary, objCavityAddOns)
                CheckAndInsertUnderCutForCavity(CavStructure, Feat, objOringlibrary, objCavityAddOns)
            End If
        Catch ex As Exception

        Finally
            If (objlayoutvariables IsNot Nothing) Then
                objlayoutvariables = Nothing
            End If
            ' Each connection is closed only if its object was created. If the CavityAddOns
            ' constructor fails, the CavityLibrary connection opened before it is still closed.
            If (objOringlibrary IsNot Nothing) Then
                objOringlibrary.CloseConn()
                objOringlibrary = Nothing
            End If
            If (objCavityAddOns IsNot Nothing) Then
                objCavityAddOns.CloseConn()
                objCavityAddOns = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Groups three stepped diameter, depth and angle sets, two thread sets and two machining sets
    ''' for a bolt hole, each stored as a string, together with its cavity structures.
    ''' </summary>
    Structure BoltHole
        Dim Step0Dia As String
        Dim Step0Depth As String
        Dim Step0Angle As String
        Dim Step1Dia As String
        Dim Step1Depth As String
        Dim Step1Angle As String
        Dim Step12Dia As String
        Dim Step12Depth As String
        Dim Step12Angle As String

        Dim ThreadStep0 As String
        Dim ThreadSize0 As String
        Dim ThreadClass0 As String
        Dim ThreadPitch0 As String
        Dim ThreadStep1 As String
        Dim ThreadSize1 As String
        Dim ThreadClass1 As String
        Dim ThreadPitch1 As String

        Dim MSOperation0, MSDia0, MSDepth0, MSRemarks0 As String
        Dim MSOperation1, MSDia1, MSDepth1, MSRemarks1 As String
        Dim Comments As String
        Dim MaxPilotDia As String
        Dim CavityID As String
        Dim PortAppName As String
        Dim CavityStructures As CCavityStructs
        Dim Free7 As String
    End Structure

    ''' <summary>
    ''' Holds numeric O-ring geometry and counterbore flag with the parent cavity ID; machining
    ''' operations are kept as string arrays.
    ''' </summary>
    Structure ORing
        Dim Dia As Double
        Dim Width As Double
        Dim Height As Double
        Dim GrooveRad As Double
        Dim ParentCavID As String
        Dim IsCounterBore As Boolean
        Dim OringDashNumber As Integer
        Dim MachiningOpn1() As String
        Dim MachiningOpn2() As String
    End Structure

    ''' <summary>
    ''' Describes a stamped text: font and style flags, height, rotation, cut depth, X/Y/Z offsets
    ''' and the target face.
    ''' </summary>
    Structure stampinfo
        Dim StampName As String
        Dim AttachedCavityID As String
        Dim TextFont As String
        Dim TextFontSize As Double
        Dim TextFontStyle As String
        Dim TextHeight As Double
        Dim TextRotation As Double
        Dim DepthOfCut As Double
        Dim DiffInXCor As Double
        Dim DiffInYcor As Double
        Dim DiffInZcor As Double
        Dim FaceName As String
        Dim FormattedText As String
        Dim Face As Face2
        Dim IsItalic As Boolean
        Dim IsUnderline As Boolean
        Dim IsBold As Boolean
        Dim IsFontStrikeThru As Boolean
        Dim FontColor As Integer
    End Structure
End Class
