' Copies or cuts cavity features inside a part and adds the O-ring grooves and undercuts that the
' cavity library requires for virtual cavities. It also covers replaced cavities and mirrored
' footprints. FindInformationNeededForThisCavity first turns a cavity into library indices. The
' add-ons library then says whether a groove or undercut exists and supplies its dimensions and
' machining rows, which are flattened four strings per row before the groove or undercut object
' builds the feature. The public insertion entry points open both libraries themselves and close
' them in Finally, while the replace routines use libraries the caller opened. CopyCavity reads
' the IsFeatureFailedCutOrCopy flag that callers set beforehand and leaves the cut flag and
' component ID in module fields.
Option Strict Off
Option Explicit On
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swpublished
Imports SolidWorks.Interop.swdocumentmgr
Imports System.Runtime.InteropServices
Imports System.Type

Module mdlCutOrCopyAndPasteCavity
    Private strAngBetaParamName As String
    Private strAngAlphaParamName As String
    Private strCavID As String
    Private FPEnvelopeID As String
    Private strCircle0ParamName As String
    ''' <summary>
    ''' Component ID given to the copy made by CopyCavity. Each call sets it from the strCompId
    ''' argument when that is not blank, otherwise from the source cavity's own ComponentID.
    ''' </summary>
    Private StrComponentID As String
    Private bIsFootP As Boolean
    Private strFPID As String
    Private strFPConLn As String
    ''' <summary>
    ''' Cut flag of the latest CopyCavity call. It is passed to CreateCopyofCavity and decides
    ''' whether CutCavity or CopyCavity is recorded as the change in the part.
    ''' </summary>
    Private bCutCav As Boolean
    Private strCavName As String
    Public SwapCavityArrCount As Short
    ''' <summary>
    ''' Supplies the localized texts shown in this module's message boxes.
    ''' </summary>
    Private resManager As New VestLocalization.ResManager
    Public IsVirtualCavity As Boolean = False
    ''' <summary>
    ''' Backing field for IsFeatureFailedCutOrCopy. CopyCavity copies the property into the
    ''' revolution object's IsFeatureFailedCCR before it creates the copy, so callers must set it
    ''' before calling CopyCavity.
    ''' </summary>
    Private mvarIsFeatureFailedCutOrCopy As Boolean = False
    Public Property IsFeatureFailedCutOrCopy() As Boolean
        Get
            Return mvarIsFeatureFailedCutOrCopy
        End Get
        Set(ByVal Value As Boolean)
            mvarIsFeatureFailedCutOrCopy = Value
        End Set
    End Property
    ''' <summary>
    ''' Adds the mandatory library O-ring groove to the DH cavities of a virtual cavity. For a
    ''' footprint, every non-BH member of the collection is checked; otherwise only the structure
    ''' passed in is checked. Errors in this routine are dropped without a message.
    ''' </summary>
    Public Sub InsertMandatoryORingIfExistForVirtualCavity(ByRef swApp As SldWorks, _
                                                           ByVal oCavityStruct As VESTCavityStructure985.CCavityStructure, _
                                                           Optional ByVal oCavityStructColl As VESTCavityStructure985.CCavityStructs = Nothing)

        ' Set when a visited collection entry is its own footprint, meaning its CavityID equals
        ' its FootPrintID. The structure passed in is then not processed a second time after the
        ' loop.
        Dim bIsFootPrintCopied As Boolean = False

        Dim oCavityLibrary As IxmeMex.CavityLibrary
        Dim oCavityLibraryAddOns As IxmeMex.CavityAddOns

        ' Created with no application or document only to read the library path and the database
        ' unit.
        Dim oLayoutVariables As New VESTReadCavityData985.Extensions.classes.LayoutVariables(Nothing, Nothing)

        Try
            ' Both connections are opened with the same path and unit. Finally closes them whether
            ' insertion succeeded or not.
            oCavityLibrary = New IxmeMex.CavityLibrary(oLayoutVariables.LibraryPath, _
                                                       oLayoutVariables.GetDatabaseUnit(swApp, Nothing, True))
            oCavityLibraryAddOns = New IxmeMex.CavityAddOns(oLayoutVariables.LibraryPath, _
                                                                           oLayoutVariables.GetDatabaseUnit(swApp, Nothing, True))
            ' For a footprint structure the collection is walked, so oCavityStructColl must be
            ' supplied in that case.
            If oCavityStruct.IsFootPrint Then
                ' The collection is 1-based, and Indx is also advanced inside the loop body by the
                ' BH skip below.
                For Indx As Short = 1 To oCavityStructColl.Count
                    ' Skips a run of consecutive BH entries; if the skip passes the last item, the
                    ' whole For ends. Example: with three items where items 2 and 3 are BH, Indx
                    ' goes 2, 3, 4 and the loop exits without touching either.
                    While oCavityStructColl.Item(Indx).CavityType.ToUpperInvariant = "BH".ToUpperInvariant
                        Indx += 1
                        If oCavityStructColl.Count < Indx Then Exit For
                    End While
                    If oCavityStructColl.Item(Indx).CavityID = oCavityStructColl.Item(Indx).FootPrintID Then bIsFootPrintCopied = True
                    ' Only DH members get an O-ring check; other non-BH types are only tested for
                    ' the self-footprint flag.
                    If oCavityStructColl.Item(Indx).CavityType.ToLowerInvariant = "DH".ToLowerInvariant Then
                        CheckAndInsertORingForCavityStructureVIrtual(swApp, oCavityStructColl.Item(Indx), oCavityLibrary, oCavityLibraryAddOns)
                    End If
                Next

            End If
            ' The passed structure is handled by itself when it is not a footprint, or when no
            ' visited member was its own footprint. Again only a DH type qualifies.
            If Not bIsFootPrintCopied Then
                If oCavityStruct.CavityType.ToLowerInvariant = "DH".ToLowerInvariant Then
                    CheckAndInsertORingForCavityStructureVIrtual(swApp, oCavityStruct, oCavityLibrary, oCavityLibraryAddOns)
                End If
            End If

        Catch ex As Exception

        Finally
            ' Runs even after an error swallowed by the empty Catch. Each connection is closed
            ' only if its constructor succeeded, so a failed open does not raise a second error
            ' here.
            If oCavityLibrary IsNot Nothing Then oCavityLibrary.CloseConn()
            oCavityLibrary = Nothing
            If oCavityLibraryAddOns IsNot Nothing Then oCavityLibraryAddOns.CloseConn()
            oCavityLibraryAddOns = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Looks up the library O-ring groove for one cavity structure. When the library defines one,
    ''' it builds a virtual built-in groove on the cavity data found by the structure's CavityID in
    ''' the active document. Library connections are borrowed from the caller and are not closed
    ''' here.
    ''' </summary>
    Private Sub CheckAndInsertORingForCavityStructureVIrtual(ByRef swApp As SldWorks, _
                                              ByVal oCavityStruct As VESTCavityStructure985.CCavityStructure, _
                                              ByVal oCavityLibrary As IxmeMex.CavityLibrary, _
                                              ByVal oCavityLibAddOns As IxmeMex.CavityAddOns)


        Dim Feat As Feature
        Dim oLayoutVariables As New VESTReadCavityData985.Extensions.classes.LayoutVariables(Nothing, Nothing)
        Dim CavityORingGroovePropertyData As New IxmeMex.CavityOringGrooveProperty
        Dim PortApplication As String = oCavityStruct.PortApplicationName
        ' A BH footprint member never gets a groove: the method leaves before any library lookup.
        If oCavityStruct.IsFootPrint Then
            If oCavityStruct.CavityType.ToUpperInvariant = "BH".ToUpperInvariant Then
                If oCavityStruct.PortApplicationName.ToUpperInvariant <> oCavityStruct.CavityType.ToUpperInvariant Then
                    PortApplication = oCavityStruct.CavityType.ToUpperInvariant
                End If

                Exit Sub
            End If
        End If

        ' Continues only when the library resolves the cavity name, library name and port
        ' application into library code, cavity index and footprint index, which are written into
        ' CavityORingGroovePropertyData.
        If FindInformationNeededForThisCavity(swApp, oCavityStruct.CavityName, oCavityStruct.LibraryName, _
                                              PortApplication, CavityORingGroovePropertyData, oCavityLibrary) Then

            Dim Length As swLengthUnit_e
            ' The groove is built in inches when the database unit reads INCH in any letter case,
            ' and in millimetres for any other unit text.
            If oLayoutVariables.GetDatabaseUnit(swApp, Nothing, True).ToUpperInvariant = "INCH".ToUpperInvariant Then
                Length = swLengthUnit_e.swINCHES
            Else
                Length = swLengthUnit_e.swMM
            End If

            Try
                ' The three indices select whether a groove exists. Its O-ring index is then the
                ' key for both the groove dimensions and the machining rows table.
                If oCavityLibAddOns.IsOringGrooveExistForCavity(CavityORingGroovePropertyData.LibraryCode, _
                        CavityORingGroovePropertyData.CavityIndex, CavityORingGroovePropertyData.FootprintIndex) Then
                    CavityORingGroovePropertyData.OringIndex = oCavityLibAddOns.GetOringIndexForCavity(CavityORingGroovePropertyData.LibraryCode, _
                                                                                                        CavityORingGroovePropertyData.CavityIndex, _
                                                                                                        CavityORingGroovePropertyData.FootprintIndex)
                    Dim OringGrooveProperty As New IxmeMex.OringGrooveProperty
                    Dim oDataTable As New DataTable
                    OringGrooveProperty = oCavityLibAddOns.GetOringGrooveInfo(CavityORingGroovePropertyData.OringIndex)
                    oCavityLibAddOns.GetOringMachiningInfo(oDataTable, CavityORingGroovePropertyData.OringIndex)

                    ' Each library dimension is passed through MOrificePlug.evaluateCircleDia to
                    ' get a Double before it is handed to the groove builder.
                    Dim sngOringOuterDia As Double = MOrificePlug.evaluateCircleDia(OringGrooveProperty.GrooveOuterDia)
                    Dim sngGrooveWidth As Double = MOrificePlug.evaluateCircleDia(OringGrooveProperty.GrooveWidth)
                    Dim sngGrooveLength As Double = MOrificePlug.evaluateCircleDia(OringGrooveProperty.GrooveLength)
                    Dim sngGrooveRadius As Double = MOrificePlug.evaluateCircleDia(OringGrooveProperty.GrooveRadius)
                    Dim bIsCounterBore As Boolean = OringGrooveProperty.IsCounterBore

                    ' The cavity is read again by GUID from the active document, so the groove is
                    ' attached to the model's cavity data rather than to the structure.
                    Dim oCavityData As VESTReadCavityData985.Extensions.classes.CavityData = oLayoutVariables.GetCavityDataWithGUID(swApp, swApp.ActiveDoc, oCavityStruct.CavityID)

                    Dim mStrMachineOperations As String = String.Empty
                    Dim oOringGroove As VESTORingGroove985.OringGroove = New VESTORingGroove985.OringGroove(swApp, swApp.ActiveDoc, Length)
                    ' Marked as built-in, unlike the mirrored-footprint path, which sets this to
                    ' False.
                    oOringGroove.bIsBuiltInOR = True
                    oOringGroove.OringInnerDia = OringGrooveProperty.OringInnerDia
                    oOringGroove.OringOuterDia = OringGrooveProperty.OringOuterDia
                    oOringGroove.OringWidth = OringGrooveProperty.OringWidth
                    Dim MachineOperations() As String
                    Try
                        If oDataTable.Rows.Count > 0 Then
                            For Indx As Integer = 0 To oDataTable.Rows.Count - 1
                                ' Each machining row takes four slots: operation, tool, diameter,
                                ' depth. For two rows the array grows to upper bound 7, with row 0
                                ' in slots 0 to 3 and row 1 in slots 4 to 7. A database null
                                ' becomes an empty string.
                                ReDim Preserve MachineOperations(4 * Indx + 3)
                                If IsDBNull(oDataTable.Rows(Indx).Item("MachiningOperation")) Then
                                    MachineOperations(4 * Indx + 0) = ""
                                Else
                                    MachineOperations(4 * Indx + 0) = CStr(oDataTable.Rows(Indx).Item("MachiningOperation"))
                                End If
                                If IsDBNull(oDataTable.Rows(Indx).Item("MachiningToolName")) Then
                                    MachineOperations(4 * Indx + 1) = ""
                                Else
                                    MachineOperations(4 * Indx + 1) = CStr(oDataTable.Rows(Indx).Item("MachiningToolName"))
                                End If
                                If IsDBNull(oDataTable.Rows(Indx).Item("MachiningDiameter")) Then
                                    MachineOperations(4 * Indx + 2) = ""
                                Else
                                    MachineOperations(4 * Indx + 2) = CStr(oDataTable.Rows(Indx).Item("MachiningDiameter"))
                                End If
                                If IsDBNull(oDataTable.Rows(Indx).Item("MachiningDepth")) Then
                                    MachineOperations(4 * Indx + 3) = ""
                                Else
                                    MachineOperations(4 * Indx + 3) = CStr(oDataTable.Rows(Indx).Item("MachiningDepth"))
                                End If

                            Next Indx
                        Else
                            ' With no machining rows, an eight-entry array of unset strings is
                            ' still passed, sized like two groups of four.
                            ReDim MachineOperations(7)
                        End If
                        ' An error while reading rows is swallowed, and the array keeps whatever
                        ' was filled before the error.
                        oDataTable = Nothing
                    Catch ex As Exception

                    End Try

                    ' Builds the virtual groove from the converted dimensions, the dash number,
                    ' the counterbore flag and the structure's Circle0Dia, together with the
                    ' flattened machining array.
                    oOringGroove.CreateOringVirtualGroove(oCavityData, sngGrooveRadius, sngOringOuterDia, sngGrooveWidth, _
                                    sngGrooveLength, OringGrooveProperty.DashNumber, bIsCounterBore, _
                                    MOrificePlug.evaluateCircleDia(oCavityStruct.Circle0Dia), mStrMachineOperations, Feat, MachineOperations, False, "?", Nothing, True)
                    oOringGroove = Nothing

                End If
            Catch ex As Exception
                ' Any failure in the lookup or the build is reported with the localized O-ring
                ' message plus Err.Description, and the method then returns normally.
                MsgBox(resManager.GetString("TheFollowingErrorOccuredWhileInsertingTheCavityOringGroove") & vbCrLf & Err.Description, MsgBoxStyle.OkOnly, "MDTools")
            Finally
                Length = swLengthUnit_e.swMM
            End Try
        End If


    End Sub
    ''' <summary>
    ''' Resolves a cavity to library indices. The library returns them joined by semicolons; for
    ''' example "L;5;-1" gives LibraryCode "L", CavityIndex "5" and FootprintIndex "-1". CavityInfo
    ''' is typed Object and bound late, so the same code fills both the O-ring and the undercut
    ''' property types.
    ''' </summary>
    Private Function FindInformationNeededForThisCavity(ByRef swApp As SldWorks, _
                                  ByVal CavityName As String, ByVal LibraryName As String, _
                                  ByVal PortApplicationName As String, ByRef CavityInfo As Object, _
                                  ByVal oCavityLibrary As IxmeMex.CavityLibrary) As Boolean
        Dim Result As Boolean = False
        Try
            Dim LibraryCode_CavityIndex_HoleIndex As String = _
                oCavityLibrary.GetLibraryCodeCavityIndexAndFootPrintIndex(LibraryName, _
                                                    CavityName, PortApplicationName)
            ' Either comparison is true for any non-empty result. An empty result skips the split
            ' and returns False.
            If LibraryCode_CavityIndex_HoleIndex <> "" Or LibraryCode_CavityIndex_HoleIndex <> String.Empty Then

                Dim Splits() As String = Split(LibraryCode_CavityIndex_HoleIndex, ";")
                ' Fewer than three parts raise an index error here. The Catch below then shows a
                ' message and the function returns False.
                CavityInfo.LibraryCode = Splits(0)
                CavityInfo.CavityIndex = Splits(1)
                CavityInfo.FootprintIndex = Splits(2)
                ' Set only after all three fields were assigned, so a partial fill never reports
                ' success.
                Result = True

            End If


        Catch ex As Exception
            ' The message names the O-ring groove even when the caller is adding undercuts.
            MsgBox(resManager.GetString("TheFollowingErrorOccuredWhileInsertingTheCavityOringGroove") & vbCrLf & Err.Description, MsgBoxStyle.OkOnly, "MDTools")
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Undercut counterpart of InsertMandatoryORingIfExistForVirtualCavity. It walks the footprint
    ''' the same way, but only CV members qualify, and errors are shown with the exception text
    ''' instead of being dropped.
    ''' </summary>
    Public Sub InsertMandatoryUnderCutIfExistForVirtualCavity(ByRef swApp As SldWorks, _
                                                              ByVal oCavityStruct As VESTCavityStructure985.CCavityStructure, _
                                                              Optional ByVal oCavityStructColl As VESTCavityStructure985.CCavityStructs = Nothing)

        Dim oCavityLibrary As IxmeMex.CavityLibrary
        Dim oCavityLibraryAddOns As IxmeMex.CavityAddOns


        Try
            Dim bIsFootPrintCopied As Boolean = False

            ' Only LibraryPath and the database unit are read from this instance.
            Dim oLayoutVariables As New VESTReadCavityData985.Extensions.classes.LayoutVariables(Nothing, Nothing)

            oCavityLibrary = New IxmeMex.CavityLibrary(oLayoutVariables.LibraryPath, _
                                                       oLayoutVariables.GetDatabaseUnit(swApp, Nothing, True))
            oCavityLibraryAddOns = New IxmeMex.CavityAddOns(oLayoutVariables.LibraryPath, _
                                                                           oLayoutVariables.GetDatabaseUnit(swApp, Nothing, True))
            If oCavityStruct.IsFootPrint Then
                ' Same walk as in the O-ring routine: 1-based, runs of BH entries skipped, and
                ' Exit For when the skip passes the last item.
                For Indx As Short = 1 To oCavityStructColl.Count
                    While oCavityStructColl.Item(Indx).CavityType.ToUpperInvariant = "BH".ToUpperInvariant
                        Indx += 1
                        If oCavityStructColl.Count < Indx Then Exit For
                    End While
                    ' A member that is its own footprint stops the passed structure from being
                    ' handled again after the loop.
                    If oCavityStructColl.Item(Indx).CavityID = oCavityStructColl.Item(Indx).FootPrintID Then bIsFootPrintCopied = True
                    If oCavityStructColl.Item(Indx).CavityType.ToLowerInvariant = "CV".ToLowerInvariant Then
                        CheckAndInsertUnderCutForVirtualCavity(swApp, oCavityStructColl.Item(Indx), oCavityLibrary, oCavityLibraryAddOns)
                    End If
                Next

            End If
            ' Reached for a non-footprint structure, or for a footprint whose members are not
            ' their own footprints. Only a CV type gets undercuts.
            If Not bIsFootPrintCopied Then
                If oCavityStruct.CavityType.ToLowerInvariant = "CV".ToLowerInvariant Then
                    CheckAndInsertUnderCutForVirtualCavity(swApp, oCavityStruct, oCavityLibrary, oCavityLibraryAddOns)
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            ' Closes each connection that was opened, both after success and after an error that
            ' was shown by the Catch.
            If oCavityLibrary IsNot Nothing Then oCavityLibrary.CloseConn()
            oCavityLibrary = Nothing
            If oCavityLibraryAddOns IsNot Nothing Then oCavityLibraryAddOns.CloseConn()
            oCavityLibraryAddOns = Nothing
        End Try


    End Sub
    ''' <summary>
    ''' Adds every undercut the library defines for a cavity as a virtual undercut feature. Each
    ''' feature is named from the cavity's ComponentID and linked to the port whose band contains
    ''' the undercut depth.
    ''' </summary>
    Private Sub CheckAndInsertUnderCutForVirtualCavity(ByRef swApp As SldWorks, _
                                              ByVal oCavityStruct As VESTCavityStructure985.CCavityStructure, _
                                              ByVal oCavityLibrary As IxmeMex.CavityLibrary, _
                                              ByVal oCavityAddon As IxmeMex.CavityAddOns)


        Dim oLayoutVariables As New VESTReadCavityData985.Extensions.classes.LayoutVariables(Nothing, Nothing)

        Dim CavityUnderCutPropertyData As New IxmeMex.CavityUnderCutProperty

        Dim PortApplication As String = oCavityStruct.PortApplicationName
        ' For a BH footprint member, the BH type replaces the port application in the lookup.
        ' Unlike the O-ring routine, the method does not stop here.
        If oCavityStruct.IsFootPrint Then
            If oCavityStruct.CavityType.ToUpperInvariant = "BH".ToUpperInvariant Then
                If oCavityStruct.PortApplicationName.ToUpperInvariant <> oCavityStruct.CavityType.ToUpperInvariant Then
                    PortApplication = oCavityStruct.CavityType.ToUpperInvariant

                End If
            End If
        End If

        If FindInformationNeededForThisCavity(swApp, oCavityStruct.CavityName, oCavityStruct.LibraryName, _
                                              PortApplication, CavityUnderCutPropertyData, oCavityLibrary) Then
            'Validate the data for Undercuts info
            If CavityUnderCutPropertyData.FootprintIndex = -1 Then
                ' Reached only when the lookup reported footprint index -1; any other footprint
                ' index adds no undercut. The unit is chosen from the database unit as in the
                ' O-ring routine.
                Dim Length As swLengthUnit_e
                If oLayoutVariables.GetDatabaseUnit(swApp, Nothing, True).ToUpperInvariant = "INCH".ToUpperInvariant Then
                    Length = swLengthUnit_e.swINCHES
                Else
                    Length = swLengthUnit_e.swMM
                End If

                Try
                    ' True is passed both to the existence check and to the index query below, so
                    ' both ask the library the same way.
                    If oCavityAddon.IsUnderCutExistForCavity(CavityUnderCutPropertyData.LibraryCode, _
                                                             CavityUnderCutPropertyData.CavityIndex, _
                                                             True) Then

                        Dim UndercutsArray() As String
                        ' Fills UndercutsArray by reference with undercut indices. A Nothing array
                        ' means no undercut is created even though the existence check passed.
                        oCavityAddon.GetCavityUnderCutIndices(UndercutsArray, CavityUnderCutPropertyData.LibraryCode, _
                                                             CavityUnderCutPropertyData.CavityIndex, True)
                        Dim UndercutProperty As New IxmeMex.UnderCutProperty
                        If Not UndercutsArray Is Nothing Then
                            ' One virtual feature is made per index, in the order the library
                            ' returned them.
                            For cnt As Short = 0 To UndercutsArray.Length - 1
                                CavityUnderCutPropertyData.UnderCutIndex = UndercutsArray(cnt)
                                UndercutProperty = oCavityAddon.GetUnderCutInfo(CavityUnderCutPropertyData.UnderCutIndex)
                                Dim sngUCHeight As Double = UndercutProperty.UnderCutCenterOffset
                                Dim sngUCOffset As Double = UndercutProperty.UnderCutHeight
                                Dim sngUCDepth As Double = UndercutProperty.UnderCutDepth
                                Dim sngUCDiameter As Double = UndercutProperty.UnderCutDiameter
                                Dim sngUCAngle As Double = UndercutProperty.UnderCutRotationAngle
                                ' Undercut IDs are numbered from 1. For ComponentID "C4", the
                                ' first two undercuts become "C4_UC_1" and "C4_UC_2", and each
                                ' also gets a fresh GUID.
                                Dim strCompID As String = oCavityStruct.ComponentID & "_UC_" & (cnt + 1).ToString
                                Dim strUCID As String = EnumAndConst.GetGUID()
                                ' The cavity data is read by GUID again inside the loop, once for
                                ' each undercut.
                                Dim oCavityData As VESTReadCavityData985.Extensions.classes.CavityData = oLayoutVariables.GetCavityDataWithGUID(swApp, swApp.ActiveDoc, oCavityStruct.CavityID)
                                Dim strPortNetName As String = ""
                                ' The port whose band contains the undercut depth supplies the net
                                ' name. When no port matches, the name stays empty.
                                Dim iPortNo As Short = SelectUCPortNumber(oCavityData, sngUCDepth)
                                If iPortNo <> -1 Then
                                    strPortNetName = oCavityData.GetPortNetName(iPortNo)
                                End If
                                Dim oVirtualUC As VESTVirtualFeature985.VirtualUC = New VESTVirtualFeature985.VirtualUC(swApp, swApp.ActiveDoc, _
                                                                        Length, oCavityData, sngUCDiameter, _
                                                                        sngUCOffset, sngUCHeight, sngUCDepth, sngUCAngle, _
                                                                        strCompID, strUCID, strPortNetName, True)
                                ' Creates the feature; the object is released right afterwards and
                                ' nothing from it is kept.
                                oVirtualUC.CreateUC(True)
                                oVirtualUC = Nothing
                            Next
                        End If
                    End If
                Catch ex As Exception
                    ' Any failure stops the remaining undercuts and is reported with the localized
                    ' undercut message.
                    MsgBox(resManager.GetString("TheFollowingErrorOccuredWhileInsertingTheCavityUndercut") & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "MDTools")
                Finally
                    Length = swLengthUnit_e.swMM
                End Try

            End If

        End If

    End Sub
    ''' <summary>
    ''' Copies grid columns 0 to 3 (operation, tool, diameter, depth) of the first seven rows into
    ''' machining slots 1 to 7 of the cavity data, with row 0 going to slot 1. An exception, for
    ''' example from a grid with fewer than seven rows, ends the copy at that row without a message.
    ''' </summary>
    Private Sub SetMachinInfoInPart(ByVal oUnderCutData As VESTReadCavityData985.Extensions.classes.CavityData, _
                                    ByVal oDataGridView As Windows.Forms.DataGridView)
        Try
            For Indx As Short = 0 To 6

                oUnderCutData.SetMachineOperation(CShort(Indx + 1), CStr(oDataGridView.Item(0, Indx).Value))
                oUnderCutData.SetMachineTool(CShort(Indx + 1), CStr(oDataGridView.Item(1, Indx).Value))
                oUnderCutData.SetMachineDia(CShort(Indx + 1), CStr(oDataGridView.Item(2, Indx).Value))
                oUnderCutData.SetMachineDepth(CShort(Indx + 1), CStr(oDataGridView.Item(3, Indx).Value))
            Next Indx
        Catch ex As Exception
            'do nothing
        End Try
    End Sub
    ''' <summary>
    ''' Returns the 1-based number of the first port whose band contains the undercut depth, or -1
    ''' when none does. The band runs from port depth minus half the diameter to depth plus half.
    ''' Example: depth 10 and diameter 4 give 8 to 12, so an undercut depth of 9 picks that port.
    ''' </summary>
    Public Function SelectUCPortNumber(ByVal oCavityData As VESTReadCavityData985.Extensions.classes.CavityData, ByVal UCDepth As Double) As Short
        Dim UpperNoOfPorts As Short = CShort(oCavityData.NumberOfPorts)
        For Indx As Short = 1 To UpperNoOfPorts
            ' The blank test comes first because CDbl would throw on an empty string. Ports with a
            ' zero diameter are skipped as well.
            If oCavityData.GetPortDiameter(Indx) <> "" Then
                If CDbl(oCavityData.GetPortDiameter(Indx)) <> 0 Then
                    Dim PortToROEnd As Double = MOrificePlug.evaluateCircleDia(oCavityData.GetPortDepth(Indx)) - _
                                                (MOrificePlug.evaluateCircleDia(oCavityData.GetPortDiameter(Indx)) / 2)

                    Dim PortOutEnd As Double = MOrificePlug.evaluateCircleDia(oCavityData.GetPortDepth(Indx)) + _
                                                (MOrificePlug.evaluateCircleDia(oCavityData.GetPortDiameter(Indx)) / 2)
                    ' Both ends are inclusive, and every value is rounded to four decimals first,
                    ' so a depth of 12.00004 still matches a band ending at 12.
                    If Math.Round(PortToROEnd, 4) <= Math.Round(UCDepth, 4) And Math.Round(UCDepth, 4) <= Math.Round(PortOutEnd, 4) Then
                        Return Indx
                    End If
                End If
            End If
        Next Indx
        Return -1
    End Function
    ''' <summary>
    ''' Same band test as the CavityData overload, but port depth and diameter are read from a
    ''' cavity structure.
    ''' </summary>
    Public Function SelectUCPortNumber(ByVal oCavityData As VESTCavityStructure985.CCavityStructure, ByVal UCDepth As Double) As Short
        Dim UpperNoOfPorts As Short = oCavityData.NumberofPorts
        For Indx As Short = 1 To UpperNoOfPorts
            If oCavityData.GetPortDiameter(Indx) <> "" Then
                If CDbl(oCavityData.GetPortDiameter(Indx)) <> 0 Then
                    Dim PortToROEnd As Double = MOrificePlug.evaluateCircleDia(oCavityData.GetPortDepth(Indx)) - _
                                                (MOrificePlug.evaluateCircleDia(oCavityData.GetPortDiameter(Indx)) / 2)

                    Dim PortOutEnd As Double = MOrificePlug.evaluateCircleDia(oCavityData.GetPortDepth(Indx)) + _
                                                (MOrificePlug.evaluateCircleDia(oCavityData.GetPortDiameter(Indx)) / 2)
                    If Math.Round(PortToROEnd, 4) <= Math.Round(UCDepth, 4) And Math.Round(UCDepth, 4) <= Math.Round(PortOutEnd, 4) Then
                        Return Indx
                    End If
                End If
            End If
        Next Indx
        Return -1
    End Function


    ''' <summary>
    ''' Copies or cuts one cavity feature to a target point on a face. Each failed check ends the
    ''' call with a message: a face and a point must be given, the cavity must read as valid, it
    ''' must be version 2 or later unless virtual, and it must not be an undercut slot. A missing
    ''' oCav or oCavityStruct ends the call without a message.
    ''' </summary>
    Public Sub CopyCavity(ByRef swApp As SldWorks, ByRef partDoc As ModelDoc2, _
                            ByVal oCav As Object, _
                            ByRef oTargetPoint As MathPoint, ByRef oface As Face2, _
                            ByVal LengthUnit As swLengthUnit_e, _
                            Optional ByVal strCompId As String = "", _
                            Optional ByRef bCut As Boolean = False, Optional ByRef oCavityStruct As VESTCavityStructure985.CCavityStructure = Nothing, _
                            Optional ByRef oFPStruct As VESTCavityStructure985.CCavityStructs = Nothing, _
                            Optional ByVal IsCopyAttachedSlot As Boolean = True)

        If oface Is Nothing Then
            MsgBox(resManager.GetString("InvalidFaceSelection"), MsgBoxStyle.Critical, "MDTools")
            Exit Sub
        End If
        If oTargetPoint Is Nothing Then
            MsgBox(resManager.GetString("NoPointSelected"), MsgBoxStyle.Critical, "MDTools")
            Exit Sub
        End If

        ' Stored in the module field, where it stays after this call and picks the change
        ' identifier recorded at the end.
        bCutCav = bCut
        If oCav Is Nothing Or oCavityStruct Is Nothing Then Exit Sub
        ' Reads the source feature with the caller's length unit. PrepareCavityForRead must
        ' succeed before any property is used.
        Dim oCavityData As VESTReadCavityData985.Extensions.classes.CavityData = New VESTReadCavityData985.Extensions.classes.CavityData(swApp, oCav, partDoc, LengthUnit)

        If oCavityData.PrepareCavityForRead = False Then

            MsgBox(resManager.GetString("TheSelectedCavityIsNotAValidCavity"), MsgBoxStyle.Critical, "MDTools")
            Exit Sub
        End If

        Dim dCavVersion As Double = oCavityData.CavityVersion
        ' A version below 2 blocks only non-virtual cavities; a virtual cavity passes whatever its
        ' version.
        If dCavVersion < 2 And Not oCavityData.IsVirtual Then
            MsgBox(resManager.GetString("OldVersionCavity") & vbCrLf & resManager.GetString("PleaseUpdateTheCavitiesBeforeRunningThisCommand"), MsgBoxStyle.Critical, "MDTools")
            Exit Sub
        Else
            'do nothing
        End If

        If CommonFunctions.UCaseN(oCavityData.CavityType) = "UNDERCUT" Then
            MsgBox(resManager.GetString("ThisCommandCannotCopyUnderCutSlot"), MsgBoxStyle.Critical, "MDTools")
            Exit Sub
        End If
        ' A non-blank strCompId overrides the source's ComponentID for the copy.
        If Trim(strCompId) <> "" Then
            StrComponentID = strCompId
        Else
            StrComponentID = oCavityData.ComponentID
        End If
        Dim oCav_rev As CavityByRevolution = New CavityByRevolution(swApp, partDoc, LengthUnit)

        ' Offset-hole detection applies only to a non-virtual, non-footprint DH whose AngleAlpha
        ' evaluates to 0.
        If oCavityStruct.CavityType.ToUpperInvariant = "DH".ToUpperInvariant And _
            CommonFunctions.EvaluateToDoubleT(oCavityStruct.AngleAlpha) = 0 And Not oCavityData.IsVirtual And Not oCavityStruct.IsFootPrint Then
            Dim oLayout As VESTReadCavityData985.Extensions.classes.LayoutVariables = New VESTReadCavityData985.Extensions.classes.LayoutVariables(swApp, partDoc)
            Dim oCavityDataStructs As Collection
            Dim oTargetHole As Object = Nothing
            oCavityDataStructs = oLayout.GetAllCavityDataCollection(swApp, partDoc, LengthUnit)
            ' The structure gets the target point and the source face location before the parent
            ' search, so the search works from the new position.
            oCavityStruct.SetCavityCenterModelCord(oTargetPoint)
            oCavityStruct.FaceLocation = oCavityData.FaceLocation
            oLayout.GetUnConstraintOffsetHoleParentCavity(oCavityStruct, oCavityDataStructs, oTargetHole)
            ' A non-blank Free1, or a found unconstrained parent hole for a DH, marks the copy as
            ' an offset hole.
            If Trim(oCavityStruct.Free1) <> "" Or (oTargetHole IsNot Nothing And CommonFunctions.UCaseN(oCavityStruct.CavityType) = "DH") Then
                oCav_rev.IsOffsetHole = True
            End If
            oCavityDataStructs = Nothing
        End If
        ' Passes on the flag that callers set through IsFeatureFailedCutOrCopy.
        oCav_rev.IsFeatureFailedCCR = IsFeatureFailedCutOrCopy

        ' The Boolean result is not acted on. The change identifier below is stored whether or not
        ' the copy returned True.
        If oCav_rev.CreateCopyofCavity(oface, oTargetPoint, oCav, StrComponentID, bCutCav, oCavityStruct, oFPStruct, IsCopyAttachedSlot) Then

        End If
        ' Records the change as CopyCavity or CutCavity depending on the stored cut flag; all
        ' other flags passed are False.
        If Not bCutCav Then
            VESTReadCavityData985.DrawingAnnotations.StoreChangeIdentifier(swApp, partDoc, VESTReadCavityData985.DrawingAnnotations.eChangeInPart.CopyCavity, False, False, False, False, False, False, False, False)
        Else
            VESTReadCavityData985.DrawingAnnotations.StoreChangeIdentifier(swApp, partDoc, VESTReadCavityData985.DrawingAnnotations.eChangeInPart.CutCavity, False, False, False, False, False, False, False, False)
        End If
        oCavityData = Nothing

    End Sub
    ''' <summary>
    ''' Fills a cavity structure from feature data and, by default, gives it a new GUID so the
    ''' structure no longer carries the source's CavityID. Passing bCreateNewGUID False keeps
    ''' whatever CavityID CopyDataInStructure wrote.
    ''' </summary>
    Public Sub CopyDataInStructureFromCavity(ByVal selCavityData As VESTReadCavityData985.Extensions.classes.CavityData, _
                                             ByRef oCavityStruct As VESTCavityStructure985.CCavityStructure, _
                                             Optional ByRef bFpData As Boolean = False, Optional ByVal bCreateNewGUID As Boolean = True)
        'Using the VESTCavityStructure's methods copy the data into Structure of Selected Cavity
        selCavityData.CopyDataInStructure(oCavityStruct, bFpData)
        If bCreateNewGUID Then
            oCavityStruct.CavityID = EnumAndConst.GetGUID()
        End If
        ' Free7 holds the source's active state as its ToString text.
        oCavityStruct.Free7 = selCavityData.IsActiveCavity.ToString()
    End Sub
    ''' <summary>
    ''' Packs flow, type and rank of ports 1 to 6 into XML stored in Free4, then clears port 1's
    ''' diameter when it evaluates to 0.
    ''' </summary>
    Public Sub changePortInformation(ByRef oCavityStructure As VESTCavityStructure985.CCavityStructure)
        Dim changeObject As VESTReadCavityData985.EECavityProperites = New VESTReadCavityData985.EECavityProperites
        ' Upper bound 5 gives six slots; port number ind maps to slot ind - 1, so port 1 is slot
        ' 0.
        Dim ports(5) As VESTReadCavityData985.EEPortProperites
        For ind As Short = 1 To 6
            ports(ind - 1) = New VESTReadCavityData985.EEPortProperites
            ports(ind - 1).Flow = oCavityStructure.GetPortFlow(ind)
            ports(ind - 1).PortType = oCavityStructure.GetPortType(ind)
            ports(ind - 1).Rank = oCavityStructure.GetPortRank(ind)
        Next ind
        changeObject.Ports = ports
        ' Free4 keeps its previous value when the XML text is blank.
        If (changeObject.GetXMLString.Trim <> "") Then
            oCavityStructure.Free4 = changeObject.GetXMLString
        End If
        ' AndAlso skips the diameter lookup when NumberofPorts is 0 or less. A port 1 diameter
        ' that evaluates to 0 is replaced with an empty string.
        If oCavityStructure.NumberofPorts > 0 AndAlso _
            MOrificePlug.evaluateCircleDia(oCavityStructure.GetPortDiameter(1)) = 0 Then
            oCavityStructure.SetPortDiameter(1, "")
        End If
        changeObject = Nothing
    End Sub

    ''' <summary>
    ''' For each given grid row, whose Tag carries an OringInfo with groove dimensions and machining
    ''' rows, builds an O-ring groove on the feature of the port application named in the row's
    ''' first cell. The groove is virtual or real depending on isVirtual. Any exception ends all
    ''' remaining rows through the outer Catch, without a message.
    ''' </summary>
    Public Sub InsertOringForMirrorFootprint(ByVal swApp As SldWorks, ByVal partDoc As ModelDoc2, _
                                             ByVal LengthUnit As swLengthUnit_e, _
                                             ByVal oCavityStruct As VESTCavityStructure985.CCavityStructure, _
                                             ByVal oCavityStructColl As VESTCavityStructure985.CCavityStructs, _
                                             ByVal faceToInsert As Face2, _
                                             ByVal dataRows As IEnumerable(Of Windows.Forms.DataGridViewRow), _
                                             ByVal isVirtual As Boolean)
        Try
            For Each dataRow As Windows.Forms.DataGridViewRow In dataRows
                Dim oOringInfo As OringInfo = CType(dataRow.Tag, OringInfo)
                Dim oOringGroove As VESTORingGroove985.OringGroove = New VESTORingGroove985.OringGroove(swApp, partDoc, LengthUnit) With { _
                    .OringInnerDia = oOringInfo.oOringGrooveProperty.OringInnerDia, _
                    .OringOuterDia = oOringInfo.oOringGrooveProperty.OringOuterDia, _
                    .OringWidth = oOringInfo.oOringGrooveProperty.OringWidth}
                ' Not built-in here, in contrast to the mandatory-groove paths.
                oOringGroove.bIsBuiltInOR = False

                Dim sngOringOuterDia As Double = MOrificePlug.evaluateCircleDia(oOringInfo.oOringGrooveProperty.GrooveOuterDia)
                Dim sngGrooveWidth As Double = MOrificePlug.evaluateCircleDia(oOringInfo.oOringGrooveProperty.GrooveWidth)
                Dim sngGrooveLength As Double = MOrificePlug.evaluateCircleDia(oOringInfo.oOringGrooveProperty.GrooveLength)
                Dim sngGrooveRadius As Double = MOrificePlug.evaluateCircleDia(oOringInfo.oOringGrooveProperty.GrooveRadius)

                Dim Feat As Feature = Nothing
                ' The main structure is used when its port application matches the row (trimmed,
                ' case-insensitive); otherwise the first matching member of the collection is
                ' used. With no match, the row is skipped.
                Dim oPortCavityStruct As VESTCavityStructure985.CCavityStructure = _
                    If(oCavityStruct.PortApplicationName.ToUpperInvariant = Trim(CStr(dataRow.Cells(0).Value)).ToUpperInvariant, _
                       oCavityStruct, _
                       CType(oCavityStructColl, IEnumerable).Cast(Of VESTCavityStructure985.CCavityStructure).FirstOrDefault( _
                           Function(oStruct) oStruct.PortApplicationName.ToUpperInvariant = Trim(CStr(dataRow.Cells(0).Value)).ToUpperInvariant))
                If oPortCavityStruct Is Nothing Then Continue For
                If oPortCavityStruct IsNot Nothing Then
                    ' The feature is found by the name "ComponentID-PortApplicationName", using
                    ' the main structure's ComponentID even when the port structure came from the
                    ' collection. For example, ComponentID "C7" and port application "A" give
                    ' "C7-A".
                    Feat = CType(partDoc, Object).FeaturebyName(String.Format("{0}-{1}", oCavityStruct.ComponentID, oPortCavityStruct.PortApplicationName))
                End If
                ' Cavity data is read from that named feature with the caller's length unit.
                Dim oCavityData As VESTReadCavityData985.Extensions.classes.CavityData = New VESTReadCavityData985.Extensions.classes.CavityData(swApp, Feat, partDoc, LengthUnit)

                Dim MachineOperations() As String
                Try
                    If oOringInfo.MachiningInfo.Rows.Count > 0 Then
                        For Indx As Integer = 0 To oOringInfo.MachiningInfo.Rows.Count - 1
                            ' Same flattening as in the mandatory O-ring routine: four slots per
                            ' machining row, and a database null becomes an empty string.
                            ReDim Preserve MachineOperations(4 * Indx + 3)
                            If IsDBNull(oOringInfo.MachiningInfo.Rows(Indx).Item("MachiningOperation")) Then
                                MachineOperations(4 * Indx + 0) = ""
                            Else
                                MachineOperations(4 * Indx + 0) = CStr(oOringInfo.MachiningInfo.Rows(Indx).Item("MachiningOperation"))
                            End If
                            If IsDBNull(oOringInfo.MachiningInfo.Rows(Indx).Item("MachiningToolName")) Then
                                MachineOperations(4 * Indx + 1) = ""
                            Else
                                MachineOperations(4 * Indx + 1) = CStr(oOringInfo.MachiningInfo.Rows(Indx).Item("MachiningToolName"))
                            End If
                            If IsDBNull(oOringInfo.MachiningInfo.Rows(Indx).Item("MachiningDiameter")) Then
                                MachineOperations(4 * Indx + 2) = ""
                            Else
                                MachineOperations(4 * Indx + 2) = CStr(oOringInfo.MachiningInfo.Rows(Indx).Item("MachiningDiameter"))
                            End If
                            If IsDBNull(oOringInfo.MachiningInfo.Rows(Indx).Item("MachiningDepth")) Then
                                MachineOperations(4 * Indx + 3) = ""
                            Else
                                MachineOperations(4 * Indx + 3) = CStr(oOringInfo.MachiningInfo.Rows(Indx).Item("MachiningDepth"))
                            End If
                        Next Indx
                    Else
                        ReDim MachineOperations(7)
                    End If
                    ' The machining table is dropped from the OringInfo once it has been
                    ' flattened.
                    oOringInfo.MachiningInfo = Nothing
                Catch ex As Exception

                End Try

                Dim mStrMachineOperations As String = String.Empty
                Dim newFeat As Feature = Nothing
                ' A virtual groove receives the whole machining array. A real groove is created
                ' first, and then up to two machining groups are written onto the new feature.
                If isVirtual Then
                    oOringGroove.CreateOringVirtualGroove(oCavityData, sngGrooveRadius, sngOringOuterDia, sngGrooveWidth, _
                                    sngGrooveLength, oOringInfo.oOringGrooveProperty.DashNumber, oOringInfo.oOringGrooveProperty.IsCounterBore, _
                                    MOrificePlug.evaluateCircleDia(oPortCavityStruct.Circle0Dia), mStrMachineOperations, newFeat, MachineOperations, False, "?", Nothing, True)
                Else
                    oOringGroove.CreateOringGroove(oCavityData, sngGrooveRadius, sngOringOuterDia, sngGrooveWidth, _
                                    sngGrooveLength, oOringInfo.oOringGrooveProperty.DashNumber, oOringInfo.oOringGrooveProperty.IsCounterBore, _
                                    MOrificePlug.evaluateCircleDia(oPortCavityStruct.Circle0Dia), mStrMachineOperations, newFeat, False, "?", Nothing, True)
                    Dim oGrooveData As VESTReadCavityData985.Extensions.classes.CavityData = New VESTReadCavityData985.Extensions.classes.CavityData(swApp, newFeat, partDoc, LengthUnit)
                    ' Group one (slots 0 to 3) is written when the array reaches upper bound 3,
                    ' and group two (slots 4 to 7) at upper bound 7. Rows beyond the second are
                    ' not written. The eight-slot array made when there are no rows passes both
                    ' tests.
                    If UBound(MachineOperations, 1) >= 3 Then
                        oGrooveData.SetMachineOperation(1, Trim(MachineOperations(0)))
                        oGrooveData.SetMachineTool(1, Trim(MachineOperations(1)))
                        oGrooveData.SetMachineDia(1, Trim(MachineOperations(2)))
                        oGrooveData.SetMachineDepth(1, Trim(MachineOperations(3)))
                    End If
                    If UBound(MachineOperations, 1) >= 7 Then
                        oGrooveData.SetMachineOperation(2, Trim(MachineOperations(4)))
                        oGrooveData.SetMachineTool(2, Trim(MachineOperations(5)))
                        oGrooveData.SetMachineDia(2, Trim(MachineOperations(6)))
                        oGrooveData.SetMachineDepth(2, Trim(MachineOperations(7)))
                    End If
                    oGrooveData = Nothing
                End If
                oOringGroove = Nothing
            Next
        Catch ex As Exception

        End Try
    End Sub

#Region "Replace Cavity"
    ''' <summary>
    ''' Replace-time variant of the mandatory O-ring insertion. It works on a given feature, uses
    ''' libraries the caller opened and leaves open, and swallows all errors silently.
    ''' </summary>
    Friend Sub InsertMandatoryORingInVirtualForReplace(ByVal swApp As SldWorks, _
                                                       ByVal Feat As SolidWorks.Interop.sldworks.Feature, _
                                            ByVal oCavityStruct As VESTCavityStructure985.CCavityStructure, _
                                            ByVal oCavityLibrary As IxmeMex.CavityLibrary, _
                                             ByVal oCavityLibAddOns As IxmeMex.CavityAddOns, _
                                             ByVal LengthUnit As swLengthUnit_e)
        Dim CavityORingGroovePropertyData As New IxmeMex.CavityOringGrooveProperty
        Dim PortApplication As String = oCavityStruct.PortApplicationName
        ' A BH footprint member ends the call. For a DH footprint member whose library entry is a
        ' non-footprint DH, CavityType replaces the port application in the lookup when the two
        ' differ.
        If oCavityStruct.IsFootPrint Then
            If oCavityStruct.CavityType.ToUpperInvariant = "BH".ToUpperInvariant Then
                If oCavityStruct.PortApplicationName.ToUpperInvariant <> oCavityStruct.CavityType.ToUpperInvariant Then
                    PortApplication = oCavityStruct.CavityType.ToUpperInvariant
                End If

                Exit Sub
            ElseIf oCavityStruct.CavityType.ToUpperInvariant = "DH".ToUpperInvariant Then
                ' Empty array that GetSelectedCavity receives by argument; only the returned
                ' cavity is used.
                Dim oCavities(-1) As VelviNex.Cavity
                Dim oCavity As VelviNex.Cavity = oCavityLibrary.GetSelectedCavity(oCavityStruct.LibraryName, oCavityStruct.CavityName, oCavities)
                If oCavity IsNot Nothing Then
                    If Not oCavity.IsFootPrint AndAlso oCavity.CavityType.ToUpperInvariant = "DH".ToUpperInvariant Then
                        If oCavityStruct.PortApplicationName.ToUpperInvariant <> oCavityStruct.CavityType.ToUpperInvariant Then
                            PortApplication = oCavityStruct.CavityType.ToUpperInvariant
                        End If
                    End If
                End If
                oCavity = Nothing
                oCavities = Nothing
            End If


        End If
        If FindInformationNeededForThisCavity(swApp, oCavityStruct.CavityName, oCavityStruct.LibraryName, _
                                              PortApplication, CavityORingGroovePropertyData, oCavityLibrary) Then

            Try
                If oCavityLibAddOns.IsOringGrooveExistForCavity(CavityORingGroovePropertyData.LibraryCode, _
                        CavityORingGroovePropertyData.CavityIndex, CavityORingGroovePropertyData.FootprintIndex) Then
                    CavityORingGroovePropertyData.OringIndex = oCavityLibAddOns.GetOringIndexForCavity(CavityORingGroovePropertyData.LibraryCode, _
                                                                                                        CavityORingGroovePropertyData.CavityIndex, _
                                                                                                        CavityORingGroovePropertyData.FootprintIndex)
                    Dim OringGrooveProperty As New IxmeMex.OringGrooveProperty
                    Dim oDataTable As New DataTable
                    OringGrooveProperty = oCavityLibAddOns.GetOringGrooveInfo(CavityORingGroovePropertyData.OringIndex)
                    oCavityLibAddOns.GetOringMachiningInfo(oDataTable, CavityORingGroovePropertyData.OringIndex)

                    Dim sngOringOuterDia As Double = MOrificePlug.evaluateCircleDia(OringGrooveProperty.GrooveOuterDia)
                    Dim sngGrooveWidth As Double = MOrificePlug.evaluateCircleDia(OringGrooveProperty.GrooveWidth)
                    Dim sngGrooveLength As Double = MOrificePlug.evaluateCircleDia(OringGrooveProperty.GrooveLength)
                    Dim sngGrooveRadius As Double = MOrificePlug.evaluateCircleDia(OringGrooveProperty.GrooveRadius)
                    Dim bIsCounterBore As Boolean = OringGrooveProperty.IsCounterBore
                    ' Cavity data comes from the passed feature with no document and the meter
                    ' unit, while the groove object uses the active document and the caller's
                    ' LengthUnit.
                    Dim oCavityData As VESTReadCavityData985.Extensions.classes.CavityData = New VESTReadCavityData985.Extensions.classes.CavityData(swApp, Feat, Nothing, swLengthUnit_e.swMETER)
                    Dim mStrMachineOperations As String = String.Empty
                    Dim oOringGroove As VESTORingGroove985.OringGroove = New VESTORingGroove985.OringGroove(swApp, swApp.ActiveDoc, LengthUnit)
                    oOringGroove.bIsBuiltInOR = True
                    oOringGroove.OringInnerDia = OringGrooveProperty.OringInnerDia
                    oOringGroove.OringOuterDia = OringGrooveProperty.OringOuterDia
                    oOringGroove.OringWidth = OringGrooveProperty.OringWidth
                    ' Flattened four slots per machining row, exactly as in the other O-ring
                    ' routines, or eight unset slots when there are no rows.
                    Dim MachineOperations() As String
                    Try
                        If oDataTable.Rows.Count > 0 Then
                            For Indx As Integer = 0 To oDataTable.Rows.Count - 1
                                ReDim Preserve MachineOperations(4 * Indx + 3)
                                If IsDBNull(oDataTable.Rows(Indx).Item("MachiningOperation")) Then
                                    MachineOperations(4 * Indx + 0) = ""
                                Else
                                    MachineOperations(4 * Indx + 0) = CStr(oDataTable.Rows(Indx).Item("MachiningOperation"))
                                End If
                                If IsDBNull(oDataTable.Rows(Indx).Item("MachiningToolName")) Then
                                    MachineOperations(4 * Indx + 1) = ""
                                Else
                                    MachineOperations(4 * Indx + 1) = CStr(oDataTable.Rows(Indx).Item("MachiningToolName"))
                                End If
                                If IsDBNull(oDataTable.Rows(Indx).Item("MachiningDiameter")) Then
                                    MachineOperations(4 * Indx + 2) = ""
                                Else
                                    MachineOperations(4 * Indx + 2) = CStr(oDataTable.Rows(Indx).Item("MachiningDiameter"))
                                End If
                                If IsDBNull(oDataTable.Rows(Indx).Item("MachiningDepth")) Then
                                    MachineOperations(4 * Indx + 3) = ""
                                Else
                                    MachineOperations(4 * Indx + 3) = CStr(oDataTable.Rows(Indx).Item("MachiningDepth"))
                                End If

                            Next Indx
                        Else
                            ReDim MachineOperations(7)
                        End If
                        oDataTable = Nothing
                    Catch ex As Exception

                    End Try
                    Dim newFeat As Feature
                    ' The new groove feature is returned through newFeat; nothing else is written
                    ' onto it here.
                    oOringGroove.CreateOringVirtualGroove(oCavityData, sngGrooveRadius, sngOringOuterDia, sngGrooveWidth, _
                                    sngGrooveLength, OringGrooveProperty.DashNumber, bIsCounterBore, _
                                    MOrificePlug.evaluateCircleDia(oCavityStruct.Circle0Dia), mStrMachineOperations, newFeat, MachineOperations, False, "?", Nothing, True)
                    oOringGroove = Nothing

                End If
            Catch ex As Exception
            Finally
            End Try
        End If


    End Sub
    ''' <summary>
    ''' Replace-time undercut insertion. It works like CheckAndInsertUnderCutForVirtualCavity, but
    ''' the cavity data comes from the passed feature, the unit comes from the caller, and errors
    ''' are dropped silently.
    ''' </summary>
    Friend Sub InsertMandatoryUndercutInVirtualForReplace(ByVal swApp As SldWorks, _
                                                          ByVal Feat As SolidWorks.Interop.sldworks.Feature, _
                                              ByVal oCavityStruct As VESTCavityStructure985.CCavityStructure, _
                                              ByVal oCavityLibrary As IxmeMex.CavityLibrary, _
                                              ByVal oCavityAddon As IxmeMex.CavityAddOns, _
                                               ByVal LengthUnit As swLengthUnit_e)


        Dim oLayoutVariables As New VESTReadCavityData985.Extensions.classes.LayoutVariables(Nothing, Nothing)

        Dim CavityUnderCutPropertyData As New IxmeMex.CavityUnderCutProperty

        Dim PortApplication As String = oCavityStruct.PortApplicationName
        ' BH members are handled as in the non-replace routine. For a CV footprint member whose
        ' library entry is a non-footprint CV, CavityType replaces the port application when the
        ' two differ.
        If oCavityStruct.IsFootPrint Then
            If oCavityStruct.CavityType.ToUpperInvariant = "BH".ToUpperInvariant Then
                If oCavityStruct.PortApplicationName.ToUpperInvariant <> oCavityStruct.CavityType.ToUpperInvariant Then
                    PortApplication = oCavityStruct.CavityType.ToUpperInvariant

                End If
            ElseIf oCavityStruct.CavityType.ToUpperInvariant = "CV".ToUpperInvariant Then
                Dim oCavities(-1) As VelviNex.Cavity
                Dim oCavity As VelviNex.Cavity = oCavityLibrary.GetSelectedCavity(oCavityStruct.LibraryName, oCavityStruct.CavityName, oCavities)
                If oCavity IsNot Nothing Then
                    If Not oCavity.IsFootPrint AndAlso oCavity.CavityType.ToUpperInvariant = "CV".ToUpperInvariant Then
                        If oCavityStruct.PortApplicationName.ToUpperInvariant <> oCavityStruct.CavityType.ToUpperInvariant Then
                            PortApplication = oCavityStruct.CavityType.ToUpperInvariant
                        End If
                    End If
                End If
                oCavity = Nothing
                oCavities = Nothing
            End If
        End If

        If FindInformationNeededForThisCavity(swApp, oCavityStruct.CavityName, oCavityStruct.LibraryName, _
                                              PortApplication, CavityUnderCutPropertyData, oCavityLibrary) Then
            'Validate the data for Undercuts info
            If CavityUnderCutPropertyData.FootprintIndex = -1 Then

                ' Reached only when the lookup reported footprint index -1.
                Try
                    If oCavityAddon.IsUnderCutExistForCavity(CavityUnderCutPropertyData.LibraryCode, _
                                                             CavityUnderCutPropertyData.CavityIndex, _
                                                             True) Then

                        Dim UndercutsArray() As String
                        oCavityAddon.GetCavityUnderCutIndices(UndercutsArray, CavityUnderCutPropertyData.LibraryCode, _
                                                             CavityUnderCutPropertyData.CavityIndex, True)
                        Dim UndercutProperty As New IxmeMex.UnderCutProperty
                        If Not UndercutsArray Is Nothing Then
                            For cnt As Short = 0 To UndercutsArray.Length - 1
                                CavityUnderCutPropertyData.UnderCutIndex = UndercutsArray(cnt)
                                UndercutProperty = oCavityAddon.GetUnderCutInfo(CavityUnderCutPropertyData.UnderCutIndex)
                                Dim sngUCHeight As Double = UndercutProperty.UnderCutCenterOffset
                                Dim sngUCOffset As Double = UndercutProperty.UnderCutHeight
                                Dim sngUCDepth As Double = UndercutProperty.UnderCutDepth
                                Dim sngUCDiameter As Double = UndercutProperty.UnderCutDiameter
                                Dim sngUCAngle As Double = UndercutProperty.UnderCutRotationAngle
                                ' Numbered from 1 per cavity, for example "C4_UC_1", and each
                                ' undercut also gets a fresh GUID.
                                Dim strCompID As String = oCavityStruct.ComponentID & "_UC_" & (cnt + 1).ToString
                                Dim strUCID As String = EnumAndConst.GetGUID()
                                ' Read from Feat with no document and the meter unit, rebuilt for
                                ' every undercut in the loop.
                                Dim oCavityData As VESTReadCavityData985.Extensions.classes.CavityData = New VESTReadCavityData985.Extensions.classes.CavityData(swApp, Feat, Nothing, swLengthUnit_e.swMETER)
                                Dim strPortNetName As String = ""
                                Dim iPortNo As Short = SelectUCPortNumber(oCavityData, sngUCDepth)
                                If iPortNo <> -1 Then
                                    strPortNetName = oCavityData.GetPortNetName(iPortNo)
                                End If
                                ' Built in the active document with the caller's LengthUnit, as
                                ' the non-replace routine does with its database-derived unit.
                                Dim oVirtualUC As VESTVirtualFeature985.VirtualUC = New VESTVirtualFeature985.VirtualUC(swApp, swApp.ActiveDoc, _
                                                                        LengthUnit, oCavityData, sngUCDiameter, _
                                                                        sngUCOffset, sngUCHeight, sngUCDepth, sngUCAngle, _
                                                                        strCompID, strUCID, strPortNetName, True)
                                oVirtualUC.CreateUC(True)
                                oVirtualUC = Nothing
                            Next
                        End If
                    End If
                Catch ex As Exception
                Finally
                End Try

            End If

        End If

    End Sub
#End Region
End Module
