' Copies or moves a cavity, or a whole footprint of cavities, in a SolidWorks part to a new face
' and point, carrying along its undercuts, O-ring grooves, slots, stampings and attached orifice
' cavities. The source is read through CavityData into typed insert collections and a
' CCavityStructure (plus CCavityStructs for footprint members). Then, with the part locked and
' tree and graphics updates off, the source is optionally deleted, and the new cavity is built
' through VirtualFootprint or CreateCavityFromStructureData/Hole. The children are reattached to
' the new feature, which is found by names built from strComponentFootprintID. Display state is
' then restored, the part rebuilt, an envelope made from Free9, the browser refreshed and the
' change recorded, with class fields such as partDoc, oModelView, FootPrintRotation and the
' NewCavity* overrides steering each step.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports System.Runtime.InteropServices
Imports SolidWorks.Interop.swcommands
Imports ConverterTool
Imports VESTCavityBrowser985.Extensions.classes
Imports VESTColorCavity985
Imports VESTColorCavity985.Extensions.classes
Imports FenleVio.Extensions.classes
Imports VESTAssyEnvelope985.Extensions.classes
Imports VESTCavityGraphics985.Extensions.classes
Imports VESTMDToolsSettings985.Extensions.classes
Imports WELRITOEmbossTextParameters.Extensions.classes
Imports IxmeMex.Extensions.classes
Imports WelritoEnums.Extensions.classes
Imports BrileRex.Extensions
Imports VectorMath.VectorUtils
Imports VESTEmbossText985.Extensions.classes
Imports VESTOCXLib
Imports VESTNetColor985.Extensions.classes
Imports VESTORingGroove985.Extensions.classes
Imports VESTReadCavityData985.Extensions.classes
Imports VelviNex
Imports VESTReadCavityData985
Imports VESTCavityStructure985
Imports IxmeMex
Imports VESTEmbossText985
Imports VESTAssyEnvelope985
Imports VESTVirtualFeature985
Imports VESTNetColor985
Imports VESTORingGroove985
Imports VESTDRC985
Imports VelviNex.Extensions
Imports RalvoDor
Imports VestLocalization
Imports sw = SolidWorks.Interop.sldworks
Imports swconst = SolidWorks.Interop.swconst
Imports FenleVio
Imports VESTSelect985

Partial Public Class CavityByRevolution

#Region "Public Functions"

    ''' <summary>
    ''' Returns True when the copy is placed and False when no source structure can be read or the
    ''' cavity builder fails. oCav is the source cavity feature, oface and oPoint the target.
    ''' BCutCavity turns the copy into a move: the source and its matching orifice cavities are
    ''' deleted and IDs are kept. A caller-supplied oCavityStruct is used as is instead of being
    ''' read from oCav. oFPStruct receives the member structures when the source is a footprint.
    ''' IsCopyAttachedSlot controls whether slots attached to the source are collected at all.
    ''' </summary>
    Public Function CreateCopyofCavity(ByVal oface As sw.Face2, ByVal oPoint As sw.MathPoint, ByVal oCav As Object, Optional ByVal StrComponentID As String = "", Optional ByRef BCutCavity As Boolean = False, Optional ByRef oCavityStruct As CCavityStructure = Nothing, Optional ByRef oFPStruct As CCavityStructs = Nothing, Optional ByVal IsCopyAttachedSlot As Boolean = True) As Boolean
        ' Stored in the class field so every feature name, attribute name and ComponentID assigned
        ' below is built from this value; each FeatureByName lookup later depends on it.
        strComponentFootprintID = StrComponentID

        ' Every path below that reaches Exitfunc calls UnLock before leaving, so any new early
        ' exit must unlock as well.
        partDoc.Lock()

        ' ouCCol holds undercut features, oORGrooveCol holds O-ring groove CavityData objects and
        ' oSlotCol holds slot features, each refilled per source cavity and consumed immediately.
        Dim ouCCol As New Collection
        Dim oORGrooveCol As New Collection
        Dim oSlotCol As New Collection
        ' Orifice features queued for deletion when cutting, keyed by their cavity ID.
        Dim OCavStructCollforRedo As New Collection

        ' These record whether the source carried attachments; the undercut, O-ring groove and
        ' stamping flags are passed to StoreChangeIdentifier at the end.
        Dim UCcomesfromDimPlacement As Boolean = False
        Dim OrificecomesfromDimPlacement As Boolean = False
        Dim orGroovecomesfromDimPlacement As Boolean = False
        Dim StampingcomesfromDimPlacement As Boolean = False

        ' oEmbossCol gathers emboss text read from the source for CopyEngravings and CopyOrifice;
        ' AttachedStampingsCol receives the names of stampings attached to the source.
        Dim oEmbossCol As New Collection
        Dim AttachedStampingsCol As New Collection

        ' Decides both how slots are read (VM variant) and whether insertion goes through
        ' VirtualFootprint or the feature builders.
        IsVirtualCavity = LayoutVariables.IsVirtualMode(swApp, partDoc, False)

        ' Unkeyed lists of CUnderCut, CORing and CSlot objects to recreate on the new feature,
        ' plus orifice structures keyed by cavity ID for CopyOrifice.
        Dim oColforInsert As New Collection
        Dim oORColforInsert As New Collection
        Dim oSlotColforInsert As New Collection
        Dim OCavityStructCollection As New Collection

        Dim oCavData As CavityData
        Dim oCavFPMain As CavityData = Nothing
        Dim oCavCollFootPrint As Collection = Nothing
        Dim oFeatout As Object = Nothing
        Dim SwEnt As Entity = Nothing
        ' Zero-based array of footprint member structures; filled only on the virtual footprint
        ' path.
        Dim oVStructCavity() As CCavityStructure = Nothing
        Dim BhasManifold As Boolean = False

        'check for hidden manifold data
        Dim oManifold As Manifold = Nothing
        ' Hidden manifold data: when the stored string is non-blank and parses as XML,
        ' BhasManifold later triggers SuppressCavityAndDrawCircle on the new cavity.
        Dim oManifoldstr As String = GetStoredManifoldDataHI(partDoc)

        Dim blnchecker As Boolean = oManifoldstr.Trim <> String.Empty

        If blnchecker Then
            oManifold = New Manifold
            Dim bln As Boolean = oManifold.ReadFromXMLString(oManifoldstr.Trim)
            If bln Then
                BhasManifold = True
            End If
        End If
        ' Only the parse success is kept; the Manifold object itself is not used further.
        oManifold = Nothing

        Dim oCavCollection As New Collection
        Dim oCVOrificeCollFootPrint As New Collection
        ' All orifice cavities in the part; when cutting, those whose Free1 names a copied cavity
        ' are moved along with it.
        oCVOrificeCollFootPrint = layoutVariables.GetAllOrificeCavityCollection(swApp, partDoc, LengthUnit)

        Dim oCavData1 As CavityData
        ' Wraps the source for reading; if PrepareCavityForRead fails, no attachments are
        ' collected and only the structure read further down can still succeed.
        oCavData1 = New CavityData(swApp, oCav, partDoc, LengthUnit)
        If oCavData1.PrepareCavityForRead Then

            ' Footprint source: each member feature is read in turn, so attachments of every
            ' member end up in the shared insert collections.
            If oCavData1.IsFootPrint Then
                oCavData1.GetAllCavitiesOfFootprint(oCavCollFootPrint)
                ' GetAllCavitiesOfFootprint fills oCavCollFootPrint through its argument; with no
                ' members the footprint branch collects nothing.
                If oCavCollFootPrint.Count > 0 Then
                    For Each swFootprint As Feature In oCavCollFootPrint
                        Dim OVD As New Collection
                        ' A BHGroup feature can hold several cavities, so its unique faces are
                        ' read one by one, each as its own cavity.
                        If swFootprint.Name.Contains("BHGroup") Then
                            OVD = CommonFunctions.GetUniqueCavitiesFaceFromGroupBHFeature(swApp, swFootprint)
                            ' An absent result is turned into an empty collection so the Count
                            ' test below cannot fail on Nothing.
                            If OVD Is Nothing Then
                                OVD = New Collection
                            End If
                        End If

                        If swFootprint.Name.Contains("BHGroup") And OVD.Count > 0 Then
                            For Each swFace As sw.Face2 In OVD
                                ' This constructor reads the cavity from a face rather than from a
                                ' feature.
                                oCavData = New CavityData(swFace, swApp, LengthUnit, partDoc)
                                If oCavData.PrepareCavityForRead Then

                                    'get cavity data from footprint
                                    oCavCollection.Add(oCavData.CavityID, "k-" & oCavData.PortApplicationName)

                                    ' Overwritten for each member; the undercuts are consumed in
                                    ' the loops just below, before the next member replaces them.
                                    ouCCol = oCavData.GetAllUnderCutsAttachedToCavity
                                    If ouCCol.Count > 0 Then
                                        UCcomesfromDimPlacement = True
                                    End If

                                    oORGrooveCol = oCavData.GetAllORingGroovesAttachedToCavity

                                    If oORGrooveCol.Count > 0 Then
                                        orGroovecomesfromDimPlacement = True
                                    End If
                                    ' When slot copying is off, oSlotCol stays as last assigned
                                    ' (initially empty), and no slots are added.
                                    If IsCopyAttachedSlot Then
                                        If IsVirtualCavity Then
                                            oSlotCol = oCavData.GetAllSlotsAttachedToThisCavityVM
                                        Else
                                            oSlotCol = oCavData.GetAllSlotSketchesAttachedToCavity
                                            If oSlotCol.Count > 0 Then
                                                OrificecomesfromDimPlacement = True
                                            End If
                                        End If

                                        ' Finds the main footprint cavity once: the member whose
                                        ' CavityID equals its FootPrintID. If no member matches,
                                        ' the last member read remains in oCavFPMain. It serves as
                                        ' the reference for slot offsets.
                                        If oCavFPMain Is Nothing Then
                                            For Each obj As Feature In oCavCollFootPrint
                                                oCavFPMain = New CavityData(swApp, obj, partDoc, LengthUnit)

                                                If oCavFPMain.PrepareCavityForRead Then
                                                    If oCavFPMain.CavityID = oCavFPMain.FootPrintID Then
                                                        Exit For
                                                    End If
                                                End If
                                            Next
                                        End If
                                    End If

                                    ' Only active undercuts are copied; each keeps the source
                                    ' undercut ID in Free9 and its AngleAlpha as rotation.
                                    For Each obj As Feature In ouCCol
                                        'get all undercuts under footprint(std)
                                        Dim oUCData As New CavityData(swApp, obj, partDoc, LengthUnit)
                                        Dim oUCCavity As New CUnderCut
                                        oUCData.PopulateCavityObject(oUCCavity)

                                        If oUCData.IsActiveCavity Then
                                            If IsCalledFromCopyMultiple Then
                                                ' In copy-multiple mode the machining ID is replaced
                                                ' with "?" so copies do not keep the source's
                                                ' machining ID.
                                                oUCCavity.MachiningID = "?"
                                            End If

                                            oUCCavity.Free9 = oUCData.CavityID
                                            oUCCavity.Rotation = oUCData.AngleAlpha
                                            ' Added with a blank key, so items are kept in
                                            ' insertion order and duplicates are allowed.
                                            oColforInsert.Add(oUCCavity, )
                                        End If
                                    Next

                                    ' O-ring grooves arrive as CavityData objects, not features;
                                    ' the built-in flag is copied separately after population.
                                    For Each oORData As CavityData In oORGrooveCol
                                        'get oring groove(Std) under footprint
                                        Dim oORCavity As New CORing
                                        oORData.PopulateCavityObject(oORCavity)
                                        oORCavity.IsBuiltInOR = oORData.IsBulitInOR
                                        If IsCalledFromCopyMultiple Then
                                            oORCavity.MachiningID = "?"
                                        End If

                                        oORColforInsert.Add(oORCavity, )
                                    Next

                                    For Each obj As Feature In oSlotCol
                                        'get orifice sketches(std) under footprint
                                        Dim oSlotData As New CavityData(swApp, obj, partDoc, LengthUnit)
                                        Dim oOrificeN As New CSlot
                                        oSlotData.PopulateCavityObject(oOrificeN)

                                        If oSlotData.IsActiveCavity Then
                                            If IsCalledFromCopyMultiple Then
                                                oOrificeN.MachiningID = "?"
                                            End If

                                            oOrificeN.Free9 = oSlotData.CavityID
                                            oOrificeN.Rotation = oSlotData.AngleAlpha
                                            ' Moves the slot's center point according to the
                                            ' offset between the main footprint cavity and the
                                            ' target point oPoint.
                                            ChangeSlotCPAccordingToOffset(oCavFPMain, oOrificeN, oPoint)
                                            oSlotColforInsert.Add(oOrificeN, )
                                        End If
                                    Next

                                    ' When moving, orifice cavities attached to this member are
                                    ' found by comparing Free1 with the cavity ID, trimmed and
                                    ' upper-cased; for example Free1 " cv12 " and ID "CV12" both
                                    ' become "CV12" and match. Each match is queued for deletion,
                                    ' its emboss text is read and its structure is stored for
                                    ' CopyOrifice.
                                    If BCutCavity Then
                                        If Not oCVOrificeCollFootPrint Is Nothing Then
                                            For Each obj As CavityData In oCVOrificeCollFootPrint
                                                If obj.Free1.ToUpperInvariant.Trim = oCavData.CavityID.ToUpperInvariant.Trim Then
                                                    Dim oOStruct As New VESTCavityStructure985.CCavityStructure
                                                    OCavStructCollforRedo.Add(obj.swFeature, obj.CavityID)
                                                    ReadEmbossText(swApp, oEmbossCol, obj, partDoc)
                                                    ' Same flag pair as the moving branch of the main
                                                    ' structure read further down, so the orifice copy
                                                    ' keeps its IDs.
                                                    CopyDataInStructureFromCavity(obj, oOStruct, False, False)
                                                    OCavityStructCollection.Add(oOStruct, obj.CavityID)
                                                    oOStruct = Nothing
                                                End If
                                            Next
                                        End If

                                    End If
                                End If
                            Next
                        Else
                            ' Plain member feature: the Contains test skips members whose port
                            ' application key is already present, so each port application is read
                            ' once.
                            oCavData = New CavityData(swApp, swFootprint, partDoc, LengthUnit)
                            ' And (not AndAlso) means PrepareCavityForRead always runs, even when
                            ' the key is already present.
                            If oCavData.PrepareCavityForRead And Not oCavCollection.Contains("k-" & oCavData.PortApplicationName) Then

                                'get cavity data from footprint
                                oCavCollection.Add(oCavData.CavityID, "k-" & oCavData.PortApplicationName)

                                ' From here the steps mirror the BHGroup face branch above:
                                ' collect undercuts, grooves and slots, then build insert objects.
                                ouCCol = oCavData.GetAllUnderCutsAttachedToCavity
                                If ouCCol.Count > 0 Then
                                    UCcomesfromDimPlacement = True
                                End If

                                oORGrooveCol = oCavData.GetAllORingGroovesAttachedToCavity

                                If oORGrooveCol.Count > 0 Then
                                    orGroovecomesfromDimPlacement = True
                                End If
                                If IsCopyAttachedSlot Then
                                    If IsVirtualCavity Then
                                        oSlotCol = oCavData.GetAllSlotsAttachedToThisCavityVM
                                    Else
                                        oSlotCol = oCavData.GetAllSlotSketchesAttachedToCavity
                                        If oSlotCol.Count > 0 Then
                                            OrificecomesfromDimPlacement = True
                                        End If
                                    End If

                                    If oCavFPMain Is Nothing Then
                                        For Each obj As Feature In oCavCollFootPrint
                                            oCavFPMain = New CavityData(swApp, obj, partDoc, LengthUnit)

                                            If oCavFPMain.PrepareCavityForRead Then
                                                If oCavFPMain.CavityID = oCavFPMain.FootPrintID Then
                                                    Exit For
                                                End If
                                            End If
                                        Next
                                    End If
                                End If

                                ' Undercuts of this member, filtered by activity and rotated by
                                ' AngleAlpha as in the face branch.
                                For Each obj As Feature In ouCCol
                                    'get all undercuts under footprint(std)
                                    Dim oUCData As New CavityData(swApp, obj, partDoc, LengthUnit)
                                    Dim oUCCavity As New CUnderCut
                                    oUCData.PopulateCavityObject(oUCCavity)

                                    If oUCData.IsActiveCavity Then
                                        If IsCalledFromCopyMultiple Then
                                            oUCCavity.MachiningID = "?"
                                        End If

                                        oUCCavity.Free9 = oUCData.CavityID
                                        oUCCavity.Rotation = oUCData.AngleAlpha
                                        oColforInsert.Add(oUCCavity, )
                                    End If
                                Next

                                ' The built-in flag and machining ID are set here in the opposite
                                ' order from the face branch; the result is the same.
                                For Each oORData As CavityData In oORGrooveCol
                                    'get oring groove(Std) under footprint
                                    Dim oORCavity As New CORing
                                    oORData.PopulateCavityObject(oORCavity)
                                    If IsCalledFromCopyMultiple Then
                                        oORCavity.MachiningID = "?"
                                    End If

                                    oORCavity.IsBuiltInOR = oORData.IsBulitInOR
                                    oORColforInsert.Add(oORCavity, )
                                Next

                                ' Slot offsets again use the main footprint cavity as reference,
                                ' not this member.
                                For Each obj As Feature In oSlotCol
                                    'get orifice sketches(std) under footprint
                                    Dim oSlotData As New CavityData(swApp, obj, partDoc, LengthUnit)
                                    Dim oOrificeN As New CSlot
                                    oSlotData.PopulateCavityObject(oOrificeN)

                                    If oSlotData.IsActiveCavity Then
                                        If IsCalledFromCopyMultiple Then
                                            oOrificeN.MachiningID = "?"
                                        End If
                                        oOrificeN.Free9 = oSlotData.CavityID
                                        oOrificeN.Rotation = oSlotData.AngleAlpha
                                        ChangeSlotCPAccordingToOffset(oCavFPMain, oOrificeN, oPoint)
                                        oSlotColforInsert.Add(oOrificeN, )
                                    End If
                                Next

                                ' Attached orifices of this member are collected for the move
                                ' exactly as in the face branch.
                                If BCutCavity Then
                                    If Not oCVOrificeCollFootPrint Is Nothing Then
                                        For Each obj As CavityData In oCVOrificeCollFootPrint
                                            If obj.Free1.ToUpperInvariant.Trim = oCavData.CavityID.ToUpperInvariant.Trim Then
                                                Dim oOStruct As New VESTCavityStructure985.CCavityStructure
                                                OCavStructCollforRedo.Add(obj.swFeature, obj.CavityID)
                                                ReadEmbossText(swApp, oEmbossCol, obj, partDoc)
                                                CopyDataInStructureFromCavity(obj, oOStruct, False, False)
                                                OCavityStructCollection.Add(oOStruct, obj.CavityID)
                                                oOStruct = Nothing
                                            End If
                                        Next
                                    End If

                                End If
                            End If
                        End If

                    Next

                    ' Stampings are collected for footprints whether or not the cavity is moved.
                    ' Errors are swallowed, so a failure leaves oEmbossCol partly filled and the
                    ' copy continues without those engravings.
                    Try
                        Dim icount As Short = 0
                        icount = Me.GetNumberOfEmbossings(partDoc)

                        If icount > 0 Then
                            If oCavData1.IsVirtual Then
                                ' The virtual lookup fills AttachedStampingsCol but its result
                                ' does not set StampingcomesfromDimPlacement.
                                layoutVariables.IsStampingAttachedToVirtualCavity(swApp, partDoc, oCavData1, AttachedStampingsCol, LengthUnit, oCavCollFootPrint)
                            Else
                                If layoutVariables.IsStampingAttachedToCavityOrFP(oCavData1, AttachedStampingsCol) Then
                                    StampingcomesfromDimPlacement = True
                                End If
                            End If

                            If AttachedStampingsCol.Count > 0 Then
                                ' Each stamping name is searched against every member; for example
                                ' 2 stampings and 3 members give 6 ReadEmbossTextAttachedToCavity
                                ' calls.
                                For Each item As String In AttachedStampingsCol
                                    For Each obj As Feature In oCavCollFootPrint
                                        oCavData = New CavityData(swApp, obj, partDoc, LengthUnit)
                                        If oCavData.PrepareCavityForRead Then
                                            ReadEmbossTextAttachedToCavity(swApp, oEmbossCol, oCavData, partDoc, item)
                                        End If
                                    Next
                                Next
                            End If
                        End If
                        ' Assigning Nothing to a Short sets it to 0.
                        icount = Nothing

                    Catch ex As Exception

                    End Try
                End If
            Else
                ' Single cavity: the key uses the cavity type rather than the port application
                ' name, so child matching here works on keys such as "k-CV".
                oCavCollection.Add(oCavData1.CavityID, "k-" & oCavData1.CavityType)

                ouCCol = oCavData1.GetAllUnderCutsAttachedToCavity
                If ouCCol.Count > 0 Then
                    UCcomesfromDimPlacement = True
                End If

                oORGrooveCol = oCavData1.GetAllORingGroovesAttachedToCavity

                If oORGrooveCol.Count > 0 Then
                    orGroovecomesfromDimPlacement = True
                End If
                If IsCopyAttachedSlot Then

                    If IsVirtualCavity Then
                        oSlotCol = oCavData1.GetAllSlotsAttachedToThisCavityVM
                    Else
                        oSlotCol = oCavData1.GetAllSlotSketchesAttachedToCavity
                        If oSlotCol.Count > 0 Then
                            OrificecomesfromDimPlacement = True
                        End If
                    End If
                End If
                ' In this branch activity is checked before the undercut is populated.
                For Each obj As Feature In ouCCol
                    'get all undercuts under footprint(std)
                    oCavData = New CavityData(swApp, obj, partDoc, LengthUnit)
                    Dim oUCCavity As New CUnderCut
                    If oCavData.IsActiveCavity Then
                        oCavData.PopulateCavityObject(oUCCavity)

                        If IsCalledFromCopyMultiple Then
                            oUCCavity.MachiningID = "?"
                        End If

                        oUCCavity.Free9 = oCavData.CavityID
                        ' Faces "E" and "F" keep AngleAlpha as the rotation; any other apparent
                        ' face converts it through GetCorrectFPEnvelopeAngle.
                        If oCavData.ApparentFaceLocation = "E" Or oCavData.ApparentFaceLocation = "F" Then
                            oUCCavity.Rotation = oCavData.AngleAlpha
                        Else
                            oUCCavity.Rotation = oCavData.GetCorrectFPEnvelopeAngle(oCavData.AngleAlpha, True)
                        End If

                        oColforInsert.Add(oUCCavity, )
                    End If
                Next

                For Each oORData As CavityData In oORGrooveCol
                    'get oring groove(Std) under footprint
                    Dim oORCavity As New CORing
                    oORData.PopulateCavityObject(oORCavity)
                    oORCavity.IsBuiltInOR = oORData.IsBulitInOR
                    If IsCalledFromCopyMultiple Then
                        oORCavity.MachiningID = "?"
                    End If

                    oORColforInsert.Add(oORCavity, )
                Next

                ' Slots here are filtered by the populated CSlot's IsActive and offset against the
                ' source cavity itself.
                For Each obj As Feature In oSlotCol
                    'get orifice sketches(std) under footprint
                    oCavData = New CavityData(swApp, obj, partDoc, LengthUnit)
                    Dim oOrificeN As New CSlot
                    oCavData.PopulateCavityObject(oOrificeN)
                    If oOrificeN.IsActive Then

                        If IsCalledFromCopyMultiple Then
                            oOrificeN.MachiningID = "?"
                        End If
                        oOrificeN.Free9 = oCavData.CavityID
                        oOrificeN.Rotation = oCavData.AngleAlpha
                        ChangeSlotCPAccordingToOffset(oCavData1, oOrificeN, oPoint)
                        oSlotColforInsert.Add(oOrificeN, )
                    End If
                Next

                ' For a single cavity, stampings and attached orifices are collected only when
                ' moving.
                If BCutCavity Then

                    Try
                        Dim icount As Short = 0
                        icount = Me.GetNumberOfEmbossings(partDoc)

                        If icount > 0 Then
                            If oCavData1.IsVirtual Then
                                ' No footprint member collection exists here, so Nothing is
                                ' passed.
                                layoutVariables.IsStampingAttachedToVirtualCavity(swApp, partDoc, oCavData1, AttachedStampingsCol, LengthUnit, Nothing)
                            Else
                                If layoutVariables.IsStampingAttachedToCavityOrFP(oCavData1, AttachedStampingsCol) Then
                                    StampingcomesfromDimPlacement = True
                                End If
                            End If

                            If AttachedStampingsCol.Count > 0 Then
                                For Each item As String In AttachedStampingsCol
                                    ReadEmbossTextAttachedToCavity(swApp, oEmbossCol, oCavData1, partDoc, item)
                                Next
                            End If
                        End If
                        icount = Nothing

                    Catch ex As Exception

                    End Try
                    ' Same Free1 match as in the footprint branches, applied to the single source
                    ' cavity.
                    If Not oCVOrificeCollFootPrint Is Nothing Then
                        For Each obj As CavityData In oCVOrificeCollFootPrint
                            If obj.Free1.ToUpperInvariant.Trim = oCavData1.CavityID.ToUpperInvariant.Trim Then
                                Dim oOStruct As New VESTCavityStructure985.CCavityStructure
                                OCavStructCollforRedo.Add(obj.swFeature, obj.CavityID)
                                ReadEmbossText(swApp, oEmbossCol, obj, partDoc)
                                CopyDataInStructureFromCavity(obj, oOStruct, False, False)
                                OCavityStructCollection.Add(oOStruct, obj.CavityID)
                                oOStruct = Nothing
                            End If
                        Next
                    End If
                End If

            End If

        End If

        oCavData1 = Nothing

        ' The structure is read only when the caller did not supply one; a supplied structure, and
        ' any supplied oFPStruct, skip this block.
        If oCavityStruct Is Nothing Then
            oCavData = New CavityData(swApp, oCav, partDoc, LengthUnit)

            If oCavData.PrepareCavityForRead Then  'read as standard cavity

                oCavityStruct = New CCavityStructure

                ' Moving keeps the source IDs. Copying uses the other flag pair, blanks the
                ' machining ID in copy-multiple mode and makes the copy its own footprint by
                ' setting FootPrintID to its CavityID.
                If BCutCavity Then
                    CopyDataInStructureFromCavity(oCavData, oCavityStruct, False, False)
                Else
                    CopyDataInStructureFromCavity(oCavData, oCavityStruct, False, True)
                    If IsCalledFromCopyMultiple Then
                        oCavityStruct.CavityIDMachining = "?"
                    End If
                    oCavityStruct.FootPrintID = oCavityStruct.CavityID
                End If


                ' For a footprint, the rotation angle is saved for FootPrintRotation later and the
                ' members are read into oFPStruct, a one-based collection.
                If oCavData.IsFootPrint Then
                    oCavityStruct.FPEnvelopeAngle = oCavData.GetFootprintRotationAngle
                    oFPStruct = New CCavityStructs
                    If BCutCavity Then

                        PopulateFPDataNew(swApp, partDoc, oCavData, oFPStruct, LengthUnit, False, False)

                    Else
                        PopulateFPDataNew(swApp, partDoc, oCavData, oFPStruct, LengthUnit, False, True)

                        ' When copying, every member is re-parented to the new main cavity's ID so
                        ' the group stays linked.
                        Dim icount As Integer = oFPStruct.Count
                        For index As Integer = 1 To icount
                            If IsCalledFromCopyMultiple Then
                                oFPStruct.Item(index).CavityIDMachining = "?"
                            End If
                            oFPStruct.Item(index).FootPrintID = oCavityStruct.CavityID
                        Next
                    End If

                End If
            End If
        End If

        ' Nothing could be read, so the part is unlocked and the function returns False without
        ' touching the model.
        If oCavityStruct Is Nothing Then
            partDoc.UnLock()
            GoTo Exitfunc
        End If

        If Not oCavityStruct.IsFootPrint Then ' insert call for cavity, footprint insert call is in create cavity from structure call

            ' A new net name overrides the source's. DH and PORT cavities take it on port 1. CV
            ' cavities take it on each of ports 1 to 6 whose diameter evaluates to 0 while its
            ' depth does not; for example Port2Diameter "0" and Port2Depth "5" set Port2NetName,
            ' while Port3Diameter "3" leaves port 3 alone.
            If NewCavityNetname <> "" Then 'portapplication

                If oCavityStruct.CavityType.ToUpperInvariant = "DH" Then 'drainhole
                    oCavityStruct.Port1NetName = NewCavityNetname

                ElseIf oCavityStruct.CavityType.ToUpperInvariant = "PORT" Then 'port
                    oCavityStruct.Port1NetName = NewCavityNetname

                ElseIf oCavityStruct.CavityType.ToUpperInvariant = "CV" Then
                    If MOrificePlug.evaluateCircleDia(oCavityStruct.Port1Diameter) = 0.0# And MOrificePlug.evaluateCircleDia(oCavityStruct.Port1Depth) <> 0.0# Then
                        oCavityStruct.Port1NetName = NewCavityNetname
                    End If
                    If MOrificePlug.evaluateCircleDia(oCavityStruct.Port2Diameter) = 0.0# And MOrificePlug.evaluateCircleDia(oCavityStruct.Port2Depth) <> 0.0# Then
                        oCavityStruct.Port2NetName = NewCavityNetname
                    End If
                    If MOrificePlug.evaluateCircleDia(oCavityStruct.Port3Diameter) = 0.0# And MOrificePlug.evaluateCircleDia(oCavityStruct.Port3Depth) <> 0.0# Then
                        oCavityStruct.Port3NetName = NewCavityNetname
                    End If
                    If MOrificePlug.evaluateCircleDia(oCavityStruct.Port4Diameter) = 0.0# And MOrificePlug.evaluateCircleDia(oCavityStruct.Port4Depth) <> 0.0# Then
                        oCavityStruct.Port4NetName = NewCavityNetname
                    End If
                    If MOrificePlug.evaluateCircleDia(oCavityStruct.Port5Diameter) = 0.0# And MOrificePlug.evaluateCircleDia(oCavityStruct.Port5Depth) <> 0.0# Then
                        oCavityStruct.Port5NetName = NewCavityNetname
                    End If
                    If MOrificePlug.evaluateCircleDia(oCavityStruct.Port6Diameter) = 0.0# And MOrificePlug.evaluateCircleDia(oCavityStruct.Port6Depth) <> 0.0# Then
                        oCavityStruct.Port6NetName = NewCavityNetname
                    End If
                End If
            End If

            ' A new depth goes to circle 0 when Circle1Dia is empty, otherwise to circle 12 when
            ' Circle12Dia is set. With Circle1Dia "8" and Circle12Dia "" neither is changed.
            If NewCavityDepth > 0.0# Then

                If oCavityStruct.Circle1Dia = "" Then
                    oCavityStruct.Circle0Depth = NewCavityDepth
                    oCavityStruct.Circle0Dia = NewCavityDia
                ElseIf oCavityStruct.Circle12Dia <> "" Then
                    oCavityStruct.Circle12Depth = NewCavityDepth
                    oCavityStruct.Circle12Dia = NewCavityDia
                End If
            End If

            ' Suspends redraw and tree updates while features are added; SetAddToDB(True) adds
            ' entities straight to the model database. Each path after this restores the same
            ' settings before unlocking.
            oModelView.SuppressWaitCursorDuringRedraw = False
            partDoc.SetAddToDB(True)
            partDoc.SetDisplayWhenAdded(False)
            partDoc.FeatureManager.EnableFeatureTree = False
            partDoc.FeatureManager.EnableFeatureTreeWindow = False
            oModelView.EnableGraphicsUpdate = False

            ' differUpdate defers browser refreshes until it is reset and UpdateBrowser is called.
            If Not objMDToolsBrowser Is Nothing Then
                objMDToolsBrowser.differUpdate = True
            End If

            ' Deleting the source invalidates the face pointer, so the target face is kept through
            ' GetSafeEntity and put back into oface after the deletions.
            If BCutCavity Then
                SwEnt = oface
                SwEnt = SwEnt.GetSafeEntity
                ' The delete results are ignored; the copy proceeds either way.
                If layoutVariables.DeleteCavityOrFootPrint(swApp, partDoc, oCav, True, True, BCutCavity) Then

                End If

                If BCutCavity Then
                    For Each obj As Feature In OCavStructCollforRedo
                        If layoutVariables.DeleteCavityOrFootPrint(swApp, partDoc, obj, True, True, BCutCavity) Then

                        End If
                    Next
                End If
                OCavStructCollforRedo = Nothing
                oface = SwEnt
            End If

            ' Virtual single cavity: ports are adjusted, the component ID is assigned, and
            ' VirtualFootprint inserts it at the face and point using FootPrintRotation.
            If IsVirtualCavity Then
                changePortInformation(oCavityStruct)
                oCavityStruct.ComponentID = strComponentFootprintID

                Dim oVirtualFootprint As VirtualFootprint = New VirtualFootprint(swApp, partDoc, LengthUnit, oCavityStruct, Nothing)
                If oVirtualFootprint IsNot Nothing Then
                    oVirtualFootprint.ComponetID = strComponentFootprintID
                    oVirtualFootprint.InsertCavity(oface, oPoint, FootPrintRotation, True, True)
                End If
                oVirtualFootprint = Nothing

                ' The new feature is expected under "<component ID>-<cavity type>", for example
                ' "C7-CV" for ID "C7" and type "CV".
                oFeatout = CObj(partDoc).FeatureByName(strComponentFootprintID & "-" & oCavityStruct.CavityType)

                ' BHGroup(AdvHoleWzd) & (Single-FaceCavity or FootPrint with single Face BHGroup) are same
                If oFeatout Is Nothing Then
                    oFeatout = CObj(partDoc).FeatureByName(strComponentFootprintID)
                End If
                ' Child copy errors are shown in a message box but do not stop the remaining
                ' steps.
                Try
                    CopyUCAndOrings(oCavCollection, oFeatout, oColforInsert, oORColforInsert, True, BCutCavity)
                    CopySlots(oCavCollection, oFeatout, oSlotColforInsert, BCutCavity)

                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Critical, "MDTools")
                End Try

                ' Engravings are copied only when moving; their errors are swallowed.
                If BCutCavity Then
                    Try
                        CopyEngravings(oFeatout, oface, oEmbossCol)
                    Catch ex As Exception

                    End Try

                End If

                If BCutCavity Then
                    Try
                        CopyOrifice(oCavCollection, oFeatout, OCavityStructCollection, oEmbossCol, True)
                    Catch ex As Exception
                        MsgBox(ex.Message, MsgBoxStyle.Critical, "MDTools")
                    End Try
                End If

                ' Display state is restored before unlocking and rebuilding, matching the settings
                ' switched off above.
                partDoc.FeatureManager.EnableFeatureTree = True
                partDoc.FeatureManager.EnableFeatureTreeWindow = True
                oModelView.EnableGraphicsUpdate = True
                partDoc.SetDisplayWhenAdded(True)
                partDoc.SetAddToDB(False)
                oModelView.SuppressWaitCursorDuringRedraw = True

                partDoc.UnLock()
                partDoc.EditRebuild3()

                ' When moving, the browser is refreshed only if it is grouped by face; when
                ' copying, it is always refreshed.
                Try
                    If BCutCavity Then
                        If LayoutVariables.BrowserGroupByFace Then
                            If Not objMDToolsBrowser Is Nothing Then
                                objMDToolsBrowser.differUpdate = False
                            End If

                            If Not objMDToolsBrowser Is Nothing Then
                                objMDToolsBrowser.UpdateBrowser()
                            End If
                        End If
                    Else
                        If Not objMDToolsBrowser Is Nothing Then
                            objMDToolsBrowser.differUpdate = False
                        End If

                        If Not objMDToolsBrowser Is Nothing Then
                            objMDToolsBrowser.UpdateBrowser()
                        End If
                    End If

                    ' if single cv, then add Free9
                    If Not oCavityStruct.IsFootPrint Or oCavityStruct.CavityID.ToLowerInvariant = oCavityStruct.FootPrintID.ToLowerInvariant Then

                        ' A missing Free9 is normalised so the comparison below works; a non-empty
                        ' value is passed to CreateEnvelope for the new feature.
                        If oCavityStruct.Free9 Is Nothing Then
                            oCavityStruct.Free9 = String.Empty
                        End If

                        If oCavityStruct.Free9 <> String.Empty Then
                            Dim oEnvelope = New CreateEnvelope(swApp, partDoc, LengthUnit)
                            oEnvelope.CreateEnvelope(oFeatout, oCavityStruct.Free9, False, True)
                            oEnvelope = Nothing
                        End If
                    End If
                Catch ex As Exception
                    ' do nothing
                End Try
                ' Returns True here, so the virtual path skips the shared tail: no error shift and
                ' no StoreChangeIdentifier call.
                CreateCopyofCavity = True
                GoTo Exitfunc


            Else
                ' Non-virtual single cavity: axis planes are created first, and the attribute name
                ' is built as "Att", then the component ID, "-" and the port application name.
                CreateAxisPlanes()

                Attname = "Att" & strComponentFootprintID & "-" & oCavityStruct.PortApplicationName 'new attr format
                Dim Ibln As Boolean = False

                ' Above version "5.0", cavities with a positive beta angle, or with
                ' IsFeatureFailedCCR set, use CreateCavityFromStructureData and the rest use the
                ' Hole builder. Between "2.0" and "5.0" the Data builder is always used. Otherwise
                ' neither runs, Ibln stays False and the function returns False.
                If EnumAndConst.CavityVersion > "5.0" Then
                    If (oCavityStruct.AngleBeta > 0 Or IsFeatureFailedCCR) And Not oCavityStruct.IsFootPrint Then
                        Ibln = CreateCavityFromStructureData(oface, oPoint, oCavityStruct, strComponentFootprintID, Attname, Nothing, False, Nothing, "", False)
                    Else
                        Ibln = CreateCavityFromStructureDataHole(oface, oPoint, oCavityStruct, strComponentFootprintID, Attname, Nothing, False, Nothing, "", False, False)
                    End If
                ElseIf EnumAndConst.CavityVersion > "2.0" Then
                    Ibln = CreateCavityFromStructureData(oface, oPoint, oCavityStruct, strComponentFootprintID, Attname, Nothing, False, Nothing, "", False)
                End If
                ' Builder failure: display is restored, the part unlocked and the browser
                ' refreshed, then the function returns False without a rebuild.
                If Not Ibln Then
                    partDoc.FeatureManager.EnableFeatureTree = True
                    partDoc.FeatureManager.EnableFeatureTreeWindow = True
                    oModelView.EnableGraphicsUpdate = True
                    partDoc.SetDisplayWhenAdded(True)
                    partDoc.SetAddToDB(False)
                    oModelView.SuppressWaitCursorDuringRedraw = True

                    partDoc.UnLock()

                    Try
                        If BCutCavity Then
                            If LayoutVariables.BrowserGroupByFace Then
                                If Not objMDToolsBrowser Is Nothing Then
                                    objMDToolsBrowser.differUpdate = False
                                End If

                                If Not objMDToolsBrowser Is Nothing Then
                                    objMDToolsBrowser.UpdateBrowser()
                                End If
                            End If
                        Else
                            If Not objMDToolsBrowser Is Nothing Then
                                objMDToolsBrowser.differUpdate = False
                            End If

                            If Not objMDToolsBrowser Is Nothing Then
                                objMDToolsBrowser.UpdateBrowser()
                            End If
                        End If
                    Catch ex As Exception
                        ' do nothing
                    End Try
                    GoTo Exitfunc

                End If
                Try
                    oCavityStruct.ComponentID = strComponentFootprintID
                Catch ex As Exception

                End Try

                ' After creation any feature error is resolved. A failed feature is shifted or
                ' enlarged and recoloured. Otherwise the block is asked which feature failed, and
                ' that one is handled instead.
                oFeatout = CObj(partDoc).FeatureByName(strComponentFootprintID & "-" & oCavityStruct.CavityType)

                Try
                    If Not oFeatout Is Nothing Then

                        Dim LayoutFuncs As New LayoutVariables(swApp, partDoc)
                        Dim oClrCavity As Coloring = Nothing

                        If Not oFeatout.GetErrorCode = 0 Then
                            LayoutFuncs.ShiftCavityCenterOrIncreaseiaToResolveFeatureError(swApp, partDoc, oFeatout, (oFeatout.Name), False)

                            oClrCavity = New Coloring(swApp, partDoc, LengthUnit)
                            If oClrCavity.ColorCavityWithCavityObject(oFeatout, "", Nothing, Nothing, True) Then

                            End If
                        Else
                            Dim isfeaturefailedinBlock As Boolean = False
                            Dim sfeat As String = LayoutFuncs.GetFeatureFailedInBlock(swApp, partDoc, isfeaturefailedinBlock)

                            ' And evaluates both sides, but comparing Nothing with "" in Visual
                            ' Basic treats Nothing as empty, so a missing name simply skips the
                            ' fix.
                            If Not sfeat Is Nothing And sfeat <> "" Then
                                LayoutFuncs.ShiftCavityCenterOrIncreaseiaToResolveFeatureError(swApp, partDoc, oFeatout, sfeat, isfeaturefailedinBlock)

                                oClrCavity = New Coloring(swApp, partDoc, LengthUnit)
                                If oClrCavity.ColorCavityWithCavityObject(oFeatout, "", Nothing, Nothing, True) Then

                                End If
                            End If
                        End If
                        oClrCavity = Nothing

                        LayoutFuncs = Nothing
                    End If
                Catch ex As Exception
                    ' do nothing
                End Try

                ' BHGroup(AdvHoleWzd) & (Single-FaceCavity or FootPrint with single Face BHGroup) are same
                If oFeatout Is Nothing Then
                    oFeatout = CObj(partDoc).FeatureByName(strComponentFootprintID)
                End If
                Try
                    ' Children are attached to whichever feature the name lookups found; a Nothing
                    ' oFeatout is left to the copy helpers.
                    CopyUCAndOrings(oCavCollection, oFeatout, oColforInsert, oORColforInsert, True, BCutCavity)
                    CopySlots(oCavCollection, oFeatout, oSlotColforInsert, BCutCavity)

                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Critical, "MDTools")
                End Try

                If BCutCavity Then
                    Try
                        CopyEngravings(oFeatout, oface, oEmbossCol)
                    Catch ex As Exception

                    End Try

                End If

                If BCutCavity Then
                    Try
                        CopyOrifice(oCavCollection, oFeatout, OCavityStructCollection, oEmbossCol, True)
                    Catch ex As Exception
                        MsgBox(ex.Message, MsgBoxStyle.Critical, "MDTools")
                    End Try
                End If
                ' Display state is restored here; unlocking and rebuilding happen in the shared
                ' tail after the branch.
                partDoc.SetDisplayWhenAdded(True)
                partDoc.SetAddToDB(False)
                partDoc.FeatureManager.EnableFeatureTree = True
                partDoc.FeatureManager.EnableFeatureTreeWindow = True
                oModelView.EnableGraphicsUpdate = True
                oModelView.SuppressWaitCursorDuringRedraw = True

                ' Looked up again after the child copies, so the envelope and final error check
                ' use the current feature.
                oFeatout = CObj(partDoc).FeatureByName(strComponentFootprintID & "-" & oCavityStruct.CavityType)
                ' BHGroup(AdvHoleWzd) & (Single-FaceCavity or FootPrint with single Face BHGroup) are same
                If oFeatout Is Nothing Then
                    oFeatout = CObj(partDoc).FeatureByName(strComponentFootprintID)
                End If
            End If

        Else  'foot print
            ' Footprint source: FPEnvelopeAngle, from the read structure or a caller-supplied one,
            ' becomes the rotation in radians used when inserting.
            FootPrintRotation = MOrificePlug.evaluateCircleDia(oCavityStruct.FPEnvelopeAngle) 'in rad

            ' Same depth override as for a single cavity.
            If NewCavityDepth > 0.0# Then

                If oCavityStruct.Circle1Dia = "" Then
                    oCavityStruct.Circle0Depth = NewCavityDepth
                    oCavityStruct.Circle0Dia = NewCavityDia
                ElseIf oCavityStruct.Circle12Dia <> "" Then
                    oCavityStruct.Circle12Depth = NewCavityDepth
                    oCavityStruct.Circle12Dia = NewCavityDia
                End If

            End If

            ' Same net name rules as for a single cavity, applied to the footprint's main
            ' structure only.
            If NewCavityNetname <> "" Then

                If oCavityStruct.CavityType.ToUpperInvariant = "DH" Then
                    oCavityStruct.Port1NetName = NewCavityNetname

                ElseIf oCavityStruct.CavityType.ToUpperInvariant = "PORT" Then
                    oCavityStruct.Port1NetName = NewCavityNetname

                ElseIf UCaseN(oCavityStruct.CavityType) = "CV" Then
                    If MOrificePlug.evaluateCircleDia(oCavityStruct.Port1Diameter) = 0.0# And MOrificePlug.evaluateCircleDia(oCavityStruct.Port1Depth) <> 0.0# Then
                        oCavityStruct.Port1NetName = NewCavityNetname
                    End If
                    If MOrificePlug.evaluateCircleDia(oCavityStruct.Port2Diameter) = 0.0# And MOrificePlug.evaluateCircleDia(oCavityStruct.Port2Depth) <> 0.0# Then
                        oCavityStruct.Port2NetName = NewCavityNetname
                    End If
                    If MOrificePlug.evaluateCircleDia(oCavityStruct.Port3Diameter) = 0.0# And MOrificePlug.evaluateCircleDia(oCavityStruct.Port3Depth) <> 0.0# Then
                        oCavityStruct.Port3NetName = NewCavityNetname
                    End If
                    If MOrificePlug.evaluateCircleDia(oCavityStruct.Port4Diameter) = 0.0# And MOrificePlug.evaluateCircleDia(oCavityStruct.Port4Depth) <> 0.0# Then
                        oCavityStruct.Port4NetName = NewCavityNetname
                    End If
                    If MOrificePlug.evaluateCircleDia(oCavityStruct.Port5Diameter) = 0.0# And MOrificePlug.evaluateCircleDia(oCavityStruct.Port5Depth) <> 0.0# Then
                        oCavityStruct.Port5NetName = NewCavityNetname
                    End If
                    If MOrificePlug.evaluateCircleDia(oCavityStruct.Port6Diameter) = 0.0# And MOrificePlug.evaluateCircleDia(oCavityStruct.Port6Depth) <> 0.0# Then
                        oCavityStruct.Port6NetName = NewCavityNetname
                    End If
                End If
            End If

            ' Same suspension of redraw and tree updates as in the single cavity branch.
            oModelView.SuppressWaitCursorDuringRedraw = False
            partDoc.SetAddToDB(True)
            partDoc.SetDisplayWhenAdded(False)
            partDoc.FeatureManager.EnableFeatureTree = False
            partDoc.FeatureManager.EnableFeatureTreeWindow = False
            oModelView.EnableGraphicsUpdate = False

            ' Unlike the single cavity branch, deferring browser updates is switched on only when
            ' moving.
            If BCutCavity Then
                If Not objMDToolsBrowser Is Nothing Then
                    objMDToolsBrowser.differUpdate = True
                End If

                SwEnt = oface
                SwEnt = SwEnt.GetSafeEntity
                If layoutVariables.DeleteCavityOrFootPrint(swApp, partDoc, oCav, True, True, BCutCavity) Then

                End If

                ' In virtual mode the queued orifice features are not deleted here.
                If BCutCavity And IsVirtualCavity = False Then
                    For Each obj As Feature In OCavStructCollforRedo
                        If layoutVariables.DeleteCavityOrFootPrint(swApp, partDoc, obj, True, True, BCutCavity) Then

                        End If
                    Next
                End If
                ' The browser is refreshed right after the deletions when grouping by face, before
                ' the new footprint is inserted.
                Try
                    If LayoutVariables.BrowserGroupByFace Then
                        If Not objMDToolsBrowser Is Nothing Then
                            objMDToolsBrowser.differUpdate = False
                        End If

                        If Not objMDToolsBrowser Is Nothing Then
                            objMDToolsBrowser.UpdateBrowser()
                        End If
                    End If
                Catch ex As Exception
                    ' do nothing
                End Try
                oface = SwEnt
            End If
            ' Virtual footprint: each one-based oFPStruct member is copied into the zero-based
            ' array, so 3 members fill indices 0 to 2. Each member is re-parented to the main
            ' cavity and has its ports adjusted.
            If IsVirtualCavity Then
                If Not oFPStruct Is Nothing And oCavityStruct.IsFootPrint Then
                    Dim ifpCount As Integer = oFPStruct.Count
                    For index As Integer = 1 To ifpCount
                        Dim oVCavityStruct As New CCavityStructure
                        oVCavityStruct = oFPStruct.Item(index)

                        ReDim Preserve oVStructCavity(index - 1)
                        oVCavityStruct.FootPrintID = oCavityStruct.CavityID
                        changePortInformation(oVCavityStruct)
                        oVStructCavity(index - 1) = oVCavityStruct
                    Next
                End If
                changePortInformation(oCavityStruct)
                oCavityStruct.FootPrintID = oCavityStruct.CavityID
                oCavityStruct.ComponentID = strComponentFootprintID
                ' The main structure and the member array are inserted together at the face and
                ' point with FootPrintRotation.
                Dim oVirtualFootprint As VirtualFootprint = New VirtualFootprint(swApp, partDoc, LengthUnit, oCavityStruct, oVStructCavity)
                If oVirtualFootprint IsNot Nothing Then
                    oVirtualFootprint.ComponetID = strComponentFootprintID
                    oVirtualFootprint.InsertCavity(oface, oPoint, FootPrintRotation, True, True)
                End If

                ' The lookup tries "<ID>-<port application>", then "<ID>-<cavity type>", then the
                ' bare ID, stopping at the first feature found.
                If oCavityStruct.IsFootPrint Then
                    oFeatout = CObj(partDoc).FeatureByName(strComponentFootprintID & "-" & oCavityStruct.PortApplicationName)
                End If

                If oFeatout Is Nothing Then
                    oFeatout = CObj(partDoc).FeatureByName(strComponentFootprintID & "-" & oCavityStruct.CavityType)
                End If

                If oFeatout Is Nothing Then
                    oFeatout = CObj(partDoc).FeatureByName(strComponentFootprintID)
                End If

                Try
                    CopyUCAndOrings(oCavCollection, oFeatout, oColforInsert, oORColforInsert, True, BCutCavity)
                    CopySlots(oCavCollection, oFeatout, oSlotColforInsert, BCutCavity)

                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Critical, "MDTools")
                End Try

                ' Unlike the other engraving calls, this one is not inside a Try.
                If BCutCavity Then

                    CopyEngravings(oFeatout, oface, oEmbossCol)

                End If

                If BCutCavity Then
                    Try
                        CopyOrifice(oCavCollection, oFeatout, OCavityStructCollection, oEmbossCol, True)
                    Catch ex As Exception
                        MsgBox(ex.Message, MsgBoxStyle.Critical, "MDTools")
                    End Try
                End If

                ' When hidden manifold data was found, the new cavities are suppressed and drawn
                ' as circles.
                If BhasManifold Then
                    If IsVirtualCavity Then
                        SuppressCavityAndDrawCircle(oCavityStruct, oFPStruct, False, LengthUnit)
                    Else
                        SuppressCavityAndDrawCircle(oCavityStruct, oFPStruct, True, LengthUnit)
                    End If
                End If


                ' Always called on the virtual footprint path, with or without manifold data.
                SuppressCavityAndDrawCircleVirtual(oCavityStruct, oFPStruct, LengthUnit)

                oVirtualFootprint = Nothing

                partDoc.FeatureManager.EnableFeatureTree = True
                partDoc.FeatureManager.EnableFeatureTreeWindow = True
                oModelView.EnableGraphicsUpdate = True
                partDoc.SetDisplayWhenAdded(True)
                partDoc.SetAddToDB(False)
                oModelView.SuppressWaitCursorDuringRedraw = True

                partDoc.UnLock()
                partDoc.EditRebuild3()

                Try
                    If BCutCavity Then
                        If LayoutVariables.BrowserGroupByFace Then
                            If Not objMDToolsBrowser Is Nothing Then
                                objMDToolsBrowser.differUpdate = False
                            End If

                            If Not objMDToolsBrowser Is Nothing Then
                                objMDToolsBrowser.UpdateBrowser()
                            End If
                        End If
                    Else
                        If Not objMDToolsBrowser Is Nothing Then
                            objMDToolsBrowser.differUpdate = False
                        End If

                        If Not objMDToolsBrowser Is Nothing Then
                            objMDToolsBrowser.UpdateBrowser()
                        End If
                    End If

                    ' if single cv, then add Free9
                    If Not oCavityStruct.IsFootPrint Or oCavityStruct.CavityID.ToLowerInvariant = oCavityStruct.FootPrintID.ToLowerInvariant Then

                        If oCavityStruct.Free9 Is Nothing Then
                            oCavityStruct.Free9 = String.Empty
                        End If

                        If oCavityStruct.Free9 <> String.Empty Then
                            Dim oEnvelope = New CreateEnvelope(swApp, partDoc, LengthUnit)
                            oEnvelope.CreateEnvelope(oFeatout, oCavityStruct.Free9, False, True)
                            oEnvelope = Nothing
                        End If
                    End If
                Catch ex As Exception
                    ' do nothing
                End Try

                ' Returns True and skips the shared tail, as on the virtual single cavity path.
                CreateCopyofCavity = True
                GoTo Exitfunc


            Else
                ' Non-virtual footprint: builder choice depends on whether the main cavity or any
                ' member has a positive beta angle; the member scan stops at the first one.
                CreateAxisPlanes()

                Attname = "Att" & strComponentFootprintID & "-" & oCavityStruct.PortApplicationName 'new attr format
                Dim Ibln As Boolean = False
                Dim IbHasBetaAngles As Boolean = False

                If oCavityStruct.AngleBeta > 0 Then
                    IbHasBetaAngles = True
                End If

                If IbHasBetaAngles = False Then
                    If Not oFPStruct Is Nothing Then
                        ' Int16 count and index limit this scan to 32767 members.
                        Dim icount As Int16 = oFPStruct.Count
                        For index As Int16 = 1 To icount
                            If oFPStruct.Item(index).AngleBeta > 0 Then
                                IbHasBetaAngles = True
                                Exit For
                            End If
                        Next
                    End If
                End If

                ' In this branch IsFootPrint is true, so above version "5.0" the Hole builder is
                ' always chosen, even with beta angles; between "2.0" and "5.0" the Data builder
                ' is used.
                If EnumAndConst.CavityVersion > "5.0" Then
                    If IbHasBetaAngles And Not oCavityStruct.IsFootPrint Then
                        Ibln = CreateCavityFromStructureData(oface, oPoint, oCavityStruct, strComponentFootprintID, Attname, oFPStruct, False, Nothing, "", False)
                    Else
                        Ibln = CreateCavityFromStructureDataHole(oface, oPoint, oCavityStruct, strComponentFootprintID, Attname, oFPStruct, False, Nothing, "", False, False)
                    End If
                ElseIf EnumAndConst.CavityVersion > "2.0" Then
                    Ibln = CreateCavityFromStructureData(oface, oPoint, oCavityStruct, strComponentFootprintID, Attname, oFPStruct, False, Nothing, "", False)
                End If
                ' Same failure path as for a single cavity: restore, unlock, refresh, return
                ' False.
                If Not Ibln Then
                    partDoc.FeatureManager.EnableFeatureTree = True
                    partDoc.FeatureManager.EnableFeatureTreeWindow = True
                    oModelView.EnableGraphicsUpdate = True
                    partDoc.SetDisplayWhenAdded(True)
                    partDoc.SetAddToDB(False)
                    oModelView.SuppressWaitCursorDuringRedraw = True

                    partDoc.UnLock()

                    Try
                        If BCutCavity Then
                            If LayoutVariables.BrowserGroupByFace Then
                                If Not objMDToolsBrowser Is Nothing Then
                                    objMDToolsBrowser.differUpdate = False
                                End If

                                If Not objMDToolsBrowser Is Nothing Then
                                    objMDToolsBrowser.UpdateBrowser()
                                End If
                            End If
                        Else
                            If Not objMDToolsBrowser Is Nothing Then
                                objMDToolsBrowser.differUpdate = False
                            End If

                            If Not objMDToolsBrowser Is Nothing Then
                                objMDToolsBrowser.UpdateBrowser()
                            End If
                        End If
                    Catch ex As Exception
                        ' do nothing
                    End Try
                    GoTo Exitfunc

                End If
                ' Footprints are first looked up under "<ID>-<port application>".
                If oCavityStruct.IsFootPrint Then
                    oFeatout = CObj(partDoc).FeatureByName(strComponentFootprintID & "-" & oCavityStruct.PortApplicationName)
                End If

                Try
                    If Not oFeatout Is Nothing Then
                        Dim LayoutFuncs As New LayoutVariables(swApp, partDoc)
                        Dim oColorCavities As Coloring = Nothing

                        ' Errors are resolved as for a single cavity. Recolouring happens only
                        ' when the active document's feature of that name has type AdvHoleWzd,
                        ' compared upper-cased.
                        If Not oFeatout.GetErrorCode = 0 Then
                            LayoutFuncs.ShiftCavityCenterOrIncreaseiaToResolveFeatureError(swApp, partDoc, oFeatout, (oFeatout.Name), False)

                            Dim oAdvFeat As Feature = swApp.ActiveDoc.FeatureByName(oFeatout.swFeature.Name)
                            If oAdvFeat.GetTypeName.Trim.ToUpperInvariant = "AdvHoleWzd".ToUpperInvariant Then

                                oColorCavities = New Coloring(swApp, partDoc, LengthUnit)

                                If oColorCavities.ColorCavityWithCavityObject(oFeatout, "", Nothing, Nothing, True) Then

                                End If
                            End If
                            oAdvFeat = Nothing

                        Else
                            Dim isfeaturefailedinBlock As Boolean = False
                            Dim sfeat As String = LayoutFuncs.GetFeatureFailedInBlock(swApp, partDoc, isfeaturefailedinBlock)

                            If Not sfeat Is Nothing And sfeat <> "" Then
                                LayoutFuncs.ShiftCavityCenterOrIncreaseiaToResolveFeatureError(swApp, partDoc, oFeatout, sfeat, isfeaturefailedinBlock)

                                Dim oAdvFeat As Feature = swApp.ActiveDoc.FeatureByName(oFeatout.swFeature.Name)

                                If oAdvFeat.GetTypeName.Trim.ToUpperInvariant = "AdvHoleWzd".ToUpperInvariant Then
                                    oColorCavities = New Coloring(swApp, partDoc, LengthUnit)

                                    If oColorCavities.ColorCavityWithCavityObject(oFeatout, "", Nothing, Nothing, True) Then

                                    End If
                                End If
                                oAdvFeat = Nothing
                            End If
                        End If
                        oColorCavities = Nothing

                        LayoutFuncs = Nothing
                    End If
                Catch ex As Exception
                    ' do nothing
                End Try

                ' The same fallback names as elsewhere when the port application name finds
                ' nothing.
                If oFeatout Is Nothing Then
                    oFeatout = CObj(partDoc).FeatureByName(strComponentFootprintID & "-" & oCavityStruct.CavityType)
                End If
                ' BHGroup(AdvHoleWzd) & (Single-FaceCavity or FootPrint with single Face BHGroup) are same
                If oFeatout Is Nothing Then
                    oFeatout = CObj(partDoc).FeatureByName(strComponentFootprintID)
                End If
                Try
                    CopyUCAndOrings(oCavCollection, oFeatout, oColforInsert, oORColforInsert, True, BCutCavity)
                    CopySlots(oCavCollection, oFeatout, oSlotColforInsert, BCutCavity)

                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Critical, "MDTools")
                End Try
                ' In this branch IsVirtualCavity is false, so rotation depends only on the
                ' rotation angle, the feature type and the cavity version. For example, rotation
                ' 0.5 rad, version "5.2" and a non hole wizard feature give a rotation.
                If Not oFeatout Is Nothing Then
                    ' If feature is not Single Face CV
                    If Not IsVirtualCavity Then
                        Dim oFeat As Feature = oFeatout
                        ' rotate unless the feature is a hole wizard feature or the cavity version rotates with the face
                        If (FootPrintRotation <> 0.0) And (Not (oFeat.GetTypeName.ToUpperInvariant = "AdvHoleWzd".ToUpperInvariant Or (EvaluateToDoubleT(oCavityStruct.CavityVersion) >= 6.0))) Then
                            ' Rotate Feature
                            EnumAndConst.RotateFootprintByAngle(swApp, partDoc, oFeatout, FootPrintRotation)
                        End If
                    End If
                End If

                ' Engravings and orifices follow the parent only when moving.
                If BCutCavity Then

                    CopyEngravings(oFeatout, oface, oEmbossCol)

                End If

                If BCutCavity Then
                    Try
                        CopyOrifice(oCavCollection, oFeatout, OCavityStructCollection, oEmbossCol, True)
                    Catch ex As Exception
                        MsgBox(ex.Message, MsgBoxStyle.Critical, "MDTools")
                    End Try
                End If


                ' Manifold handling as on the virtual path, but the third argument is True here.
                If BhasManifold Then
                    If IsVirtualCavity Then
                        SuppressCavityAndDrawCircle(oCavityStruct, oFPStruct, False, LengthUnit)
                    Else
                        SuppressCavityAndDrawCircle(oCavityStruct, oFPStruct, True, LengthUnit)
                    End If
                End If

                ' Display state is restored; unlocking and rebuilding follow in the shared tail.
                partDoc.SetDisplayWhenAdded(True)
                partDoc.SetAddToDB(False)
                partDoc.FeatureManager.EnableFeatureTree = True
                partDoc.FeatureManager.EnableFeatureTreeWindow = True
                oModelView.EnableGraphicsUpdate = True
                oModelView.SuppressWaitCursorDuringRedraw = True
            End If
        End If

        ' Shared tail for both non-virtual branches: unlock first, then rebuild so the new
        ' features are evaluated before the envelope and error checks.
        partDoc.UnLock()


        partDoc.EditRebuild3()

        SwEnt = Nothing

        ' if single cv, then add Free9
        If Not oCavityStruct.IsFootPrint Or oCavityStruct.CavityID.ToLowerInvariant = oCavityStruct.FootPrintID.ToLowerInvariant Then ' If not multi cav or single cav of footprint

            If oCavityStruct.Free9 Is Nothing Then
                oCavityStruct.Free9 = String.Empty
            End If

            ' Runs for a single cavity or a footprint's own main cavity; a non-empty Free9 is
            ' turned into an envelope on the new feature.
            If oCavityStruct.Free9 <> String.Empty Then
                Dim oEnvelope = New CreateEnvelope(swApp, partDoc, LengthUnit)
                oEnvelope.CreateEnvelope(oFeatout, oCavityStruct.Free9, False, True)
                oEnvelope = Nothing
            End If
        End If

        ' The Finally block resets differUpdate even if the refresh throws, so the browser is not
        ' left deferring updates.
        Try
            If BCutCavity Then
                If LayoutVariables.BrowserGroupByFace Then
                    If Not objMDToolsBrowser Is Nothing Then
                        objMDToolsBrowser.differUpdate = False
                    End If
                    If Not objMDToolsBrowser Is Nothing Then
                        objMDToolsBrowser.UpdateBrowser()
                    End If
                End If
            Else
                If Not objMDToolsBrowser Is Nothing Then
                    objMDToolsBrowser.differUpdate = False
                End If

                If Not objMDToolsBrowser Is Nothing Then
                    objMDToolsBrowser.UpdateBrowser()
                End If
            End If
        Catch ex As Exception
            ' do nothing
        Finally
            If Not objMDToolsBrowser Is Nothing Then
                objMDToolsBrowser.differUpdate = False
            End If
        End Try

        Try
            Dim blnCalledFromFullRead As Boolean = True ' To prevent log message if error code is 2 or 5
            ' GetErrorCode2 can change blnCalledFromFullRead; only when it comes back False is the
            ' center point shifted and the cavity recoloured.
            If Not oFeatout Is Nothing AndAlso oFeatout.GetErrorCode2(blnCalledFromFullRead) <> 0 Then
                If blnCalledFromFullRead = False Then
                    Dim oLayoutVars As New LayoutVariables(swApp, partDoc)
                    oLayoutVars.ShiftCavityCenterPointToResolveFeatureError(oFeatout, LengthUnit)
                    oLayoutVars = Nothing
                    Dim oClrCavity As New Coloring(swApp, partDoc, LengthUnit)
                    oClrCavity.ColorCavityWithCavityObject(oFeatout, "", Nothing, Nothing, True)
                    oClrCavity = Nothing
                End If
            End If
            ' Copying records InsertCavity and moving records EditCavity; only the edit passes the
            ' stamping flag. Free6 "1" and a positive beta angle are passed as booleans.
            If Not BCutCavity Then
                If Not oCavityStruct Is Nothing Then
                    StoreChangeIdentifier(swApp, partDoc, eChangeInPart.InsertCavity, oCavityStruct.IsFootPrint, _
                        IIf(oCavityStruct.Free6 = "1", True, False), IIf(oCavityStruct.AngleBeta > 0, True, False), False, False, UCcomesfromDimPlacement, False, orGroovecomesfromDimPlacement)
                Else
                    StoreChangeIdentifier(swApp, partDoc, eChangeInPart.InsertCavity, False, False, False, False, False, UCcomesfromDimPlacement, False, orGroovecomesfromDimPlacement)
                End If
            Else
                If Not oCavityStruct Is Nothing Then
                    StoreChangeIdentifier(swApp, partDoc, eChangeInPart.EditCavity, oCavityStruct.IsFootPrint, _
                                                IIf(oCavityStruct.Free6 = "1", True, False), IIf(oCavityStruct.AngleBeta > 0, True, False), False, False, UCcomesfromDimPlacement, StampingcomesfromDimPlacement, orGroovecomesfromDimPlacement)
                Else
                    StoreChangeIdentifier(swApp, partDoc, eChangeInPart.EditCavity, False, False, False, False, False, UCcomesfromDimPlacement, StampingcomesfromDimPlacement, orGroovecomesfromDimPlacement)
                End If
            End If

        Catch ex As Exception
            ' Errors while recording are shown but do not change the result.
            MsgBox(ex.Message, MsgBoxStyle.Critical, "MDTools")
        End Try


        oFeatout = Nothing
        ' The non-virtual paths return True here, after the rebuild and the change record.
        CreateCopyofCavity = True

' Every GoTo lands here; the return value stays False unless a path set it to True first.
Exitfunc:
    End Function


#End Region


End Class
