Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports VESTCavityStructure985

Namespace Extensions.classes

    ''' <summary>
    ''' The cavity commands' part-wide services: settings of engraving and libraries (Settings.xml
    ''' of the MDTools options; the active library of a part is its custom property
    ''' MDToolsActiveLibrary), the cavities of a part by kind, deleting, moving and suppressing
    ''' cavities, stampings (cut features whose attribute has CavityType "Stamping" and whose Free1 holds their cavity's ID, CavityType "Stamping").
    ''' </summary>
    Partial Public Class LayoutVariables

        Public Shared ReadOnly Property BrowserGroupByFace() As Boolean
            Get
                Return New LayoutVariables().GetSetting("BrowserGroupByFace", "0") = "1"
            End Get
        End Property

        Public ReadOnly Property EngravingFontName() As String
            Get
                Return GetSetting("EngravingFontName", "")
            End Get
        End Property

        Public ReadOnly Property EngravingFontStyle() As FontStyle
            Get
                Return CType(Val(GetSetting("EngravingFontStyle", "0")), FontStyle)
            End Get
        End Property

        ''' <summary>How deep an engraving is cut (EngravingOffset, in millimetres).</summary>
        Public ReadOnly Property EngravingOffsetInMetres() As Double
            Get
                Return Val(GetSetting("EngravingOffset", "0.5")) / 1000
            End Get
        End Property

        ''' <summary>O-ring grooves get their own IDs rather than their cavity's.</summary>
        Public ReadOnly Property IsSeparateIDForOring() As Boolean
            Get
                Return GetSetting("SeparateIDForOring", "0") = "1"
            End Get
        End Property

        Public ReadOnly Property XDrillDefaultID() As String
            Get
                Return GetSetting("XDrillDefaultID", "XD")
            End Get
        End Property

        ''' <summary>The number of the last cross drill of the part (custom property LastXDrillIndex).</summary>
        Public Property LastXDrillIndex() As String
            Get
                If PartDocument Is Nothing Then Return "0"
                Return If(PartDocument.CustomInfo2("", "LastXDrillIndex") = "", "0", PartDocument.CustomInfo2("", "LastXDrillIndex"))
            End Get
            Set(ByVal value As String)
                PartDocument.DeleteCustomInfo2("", "LastXDrillIndex")
                PartDocument.AddCustomInfo3("", "LastXDrillIndex", swCustomInfoType_e.swCustomInfoText, value)
            End Set
        End Property

        Public Function GetUseStandardDiaInPart(ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2) As Boolean
            Return GetSetting("UseStandardDia", "0") = "1"
        End Function

        Public Function GetActiveLibraryName(ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2) As String
            If oDoc IsNot Nothing AndAlso oDoc.CustomInfo2("", "MDToolsActiveLibrary") <> "" Then Return oDoc.CustomInfo2("", "MDToolsActiveLibrary")
            Return GetSetting("ActiveLibrary", "")
        End Function

        ''' <summary>The library used from now on: in the part when one is given, else in the settings.</summary>
        Public Sub SetActiveLibraryName(ByVal strName As String, ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2)
            If oDoc Is Nothing Then
                SetSetting("ActiveLibrary", strName)
            Else
                oDoc.DeleteCustomInfo2("", "MDToolsActiveLibrary")
                oDoc.AddCustomInfo3("", "MDToolsActiveLibrary", swCustomInfoType_e.swCustomInfoText, strName)
            End If
        End Sub

        ''' <summary>The manifold block's size (custom properties ManifoldLength, ManifoldWidth, ManifoldThickness, in the part's unit).</summary>
        Public Function GetManifoldSize(ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2, ByRef dLength As Double, ByRef dWidth As Double, ByRef dThickness As Double, Optional ByRef dX As Double = 0, Optional ByRef dY As Double = 0, Optional ByRef dZ As Double = 0) As Boolean
            dLength = Val(oDoc.CustomInfo2("", "ManifoldLength"))
            dWidth = Val(oDoc.CustomInfo2("", "ManifoldWidth"))
            dThickness = Val(oDoc.CustomInfo2("", "ManifoldThickness"))
            Return dLength > 0 AndAlso dWidth > 0 AndAlso dThickness > 0
        End Function

        ''' <summary>Every cavity of the part as CavityData, read in the given unit (-1: millimetres).</summary>
        Public Function GetAllCavityDataCollection(ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e) As Collection
            Dim col As New Collection
            If nLengthUnit < 0 Then nLengthUnit = swLengthUnit_e.swMM
            For Each oFeature As Feature In GetCavityFeatures(swApp, oDoc, nLengthUnit)
                col.Add(New CavityData(swApp, oFeature, oDoc, nLengthUnit))
            Next
            Return col
        End Function

        Public Function GetAllCavityDataCollectionList(ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2, ByRef lstCavities As List(Of CavityData)) As Collection
            Dim col As Collection = GetAllCavityDataCollection(swApp, oDoc, -1)
            lstCavities = col.Cast(Of CavityData)().ToList()
            Return col
        End Function

        ''' <summary>The orifice plugs of the part (cavity type "OP").</summary>
        Public Function GetAllOrificeCavityCollection(ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e) As Collection
            Dim col As New Collection
            For Each oCavity As CavityData In GetAllCavityDataCollection(swApp, oDoc, -1)
                If oCavity.CavityType.ToUpperInvariant() = "OP" Then col.Add(oCavity)
            Next
            Return col
        End Function

        Public Function GetCavityWithGUID(ByVal swApp As SldWorks, ByVal strCavityID As String) As Feature
            Dim oCavity As CavityData = GetCavityDataWithGUID(swApp, swApp.ActiveDoc, strCavityID)
            Return If(oCavity Is Nothing, Nothing, oCavity.swFeature)
        End Function

        Public Function IsStamping(ByVal oFeature As Feature) As Boolean
            If oFeature Is Nothing Then Return False
            Dim oStamp As New CavityData(oApp, oFeature, If(PartDocument, oApp.ActiveDoc), swLengthUnit_e.swMM)
            Return oStamp.PrepareCavityForRead() AndAlso oStamp.CavityType = "Stamping"
        End Function

        Private Function StampingsOf(ByVal oDoc As ModelDoc2, ByVal strCavityID As String) As List(Of Feature)
            Dim lst As New List(Of Feature)
            Dim oFeature As Feature = oDoc.FirstFeature()
            While oFeature IsNot Nothing
                If IsStamping(oFeature) AndAlso New CavityData(oApp, oFeature, oDoc, swLengthUnit_e.swMM).Free1 = strCavityID Then lst.Add(oFeature)
                oFeature = oFeature.GetNextFeature()
            End While
            Return lst
        End Function

        ''' <summary>The stampings of the cavity (or of its footprint's cavities), by their feature names.</summary>
        Public Function IsStampingAttachedToCavityOrFP(ByVal oCavity As CavityData, ByRef colStampings As Collection) As Boolean
            For Each oStamping As Feature In StampingsOf(PartDocument, oCavity.CavityID)
                colStampings.Add(oStamping, oStamping.Name)
            Next
            Return colStampings.Count > 0
        End Function

        Public Function IsStampingAttachedToVirtualCavity(ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2, ByVal oCavity As CavityData, ByRef colStampings As Collection, ByVal nLengthUnit As swLengthUnit_e, ByVal colCavities As Collection) As Boolean
            For Each oStamping As Feature In StampingsOf(oDoc, oCavity.CavityID)
                colStampings.Add(oStamping, oStamping.Name)
            Next
            Return colStampings.Count > 0
        End Function

        Public Function GetAttachedStampingChildFeatureIDs(ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2, ByVal oCavity As CavityData, ByVal nLengthUnit As swLengthUnit_e, ByVal colCavities As Object) As List(Of String)
            Return StampingsOf(oDoc, oCavity.CavityID).Select(Function(f) CStr(f.GetID())).ToList()
        End Function

        ''' <summary>The last stamping of the part; Nothing when there is none.</summary>
        Public ReadOnly Property EmbossFeature() As Feature
            Get
                Dim oLast As Feature = Nothing
                Dim oFeature As Feature = PartDocument.FirstFeature()
                While oFeature IsNot Nothing
                    If IsStamping(oFeature) Then oLast = oFeature
                    oFeature = oFeature.GetNextFeature()
                End While
                Return oLast
            End Get
        End Property

        ''' <summary>The bounding boxes (low x, y, z, high x, y, z) of the stampings on the face.</summary>
        Public Function GetEmbossBoundingBox(ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e, ByVal strFace As String) As Collection
            Dim col As New Collection
            Dim oFeature As Feature = oDoc.FirstFeature()
            While oFeature IsNot Nothing
                Dim oStamp As New CavityData(swApp, oFeature, oDoc, nLengthUnit)
                If IsStamping(oFeature) AndAlso oStamp.PrepareCavityForRead() AndAlso oStamp.FaceLocation.ToUpperInvariant() = strFace.ToUpperInvariant() Then
                    Dim dCenter As MathPoint = Nothing
                    If oStamp.CavityCenterModelCord(dCenter) Then
                        Dim d() As Double = dCenter.ArrayData
                        Dim dHalfX As Double = Val(oStamp.CavityXDim) / 2000, dHalfY As Double = Val(oStamp.CavityYDim) / 2000
                        col.Add(New Double() {d(0) - dHalfX, d(1) - dHalfY, d(2), d(0) + dHalfX, d(1) + dHalfY, d(2)})
                    End If
                End If
                oFeature = oFeature.GetNextFeature()
            End While
            Return col
        End Function

        ''' <summary>The index of the structure's drill: its last circle with a diameter.</summary>
        Public Function GetDrillIndexFromStructure(ByVal oStructure As CCavityStructure) As Integer
            Return Math.Max(0, oStructure.NumberOfSteps - 1)
        End Function

        ''' <summary>
        ''' A drill depth rounded to the depth precision; a drill with a point angle (degrees) is
        ''' measured to the end of its cylinder, so the cone's height is taken off first.
        ''' </summary>
        Public Function GetDrillDepthAccToPrecision(ByVal strDepth As String, ByVal dDia As Double, ByVal strAngle As String, ByVal nLengthUnit As swLengthUnit_e) As String
            Dim dDepth As Double = Val(strDepth)
            Dim dAngle As Double = Val(strAngle)
            If dAngle > 0 AndAlso dAngle < 180 Then dDepth -= dDia / 2 / Math.Tan(dAngle * Math.PI / 360)
            Return Math.Round(dDepth, GetCurrentPrecision(oApp, PartDocument, PrecisionType.Depth)).ToString()
        End Function

        ''' <summary>The cavity that an offset hole (a DH cavity) without a parent stands in: the structure whose centre axis it lies on.</summary>
        Public Sub GetUnConstraintOffsetHoleParentCavity(ByVal oHole As CCavityStructure, ByVal colStructures As IEnumerable, ByRef oTarget As CCavityStructure)
            oTarget = Nothing
            Dim dCenter() As Double = oHole.GetCavityCenterModelCord()
            If dCenter Is Nothing Then Exit Sub
            For Each oStructure As CCavityStructure In colStructures
                Dim dOther() As Double = oStructure.GetCavityCenterModelCord()
                If oStructure IsNot oHole AndAlso dOther IsNot Nothing AndAlso oStructure.FaceLocation = oHole.FaceLocation AndAlso Math.Abs(dOther(0) - dCenter(0)) < 0.000001 AndAlso Math.Abs(dOther(1) - dCenter(1)) < 0.000001 Then
                    oTarget = oStructure
                    Exit Sub
                End If
            Next
        End Sub

        ''' <summary>The name of the first suppressed feature of the part (a failed one); "" when there is none.</summary>
        Public Function GetFeatureFailedInBlock(ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2, ByRef bSkipDimFeature As Boolean) As String
            Dim oFeature As Feature = oDoc.FirstFeature()
            While oFeature IsNot Nothing
                If oFeature.GetErrorCode() <> 0 Then Return oFeature.Name
                oFeature = oFeature.GetNextFeature()
            End While
            Return ""
        End Function

        ''' <summary>Moves the cavity (its attribute's centre) to the point.</summary>
        Public Sub MoveCavityToPoint(ByVal swApp As SldWorks, ByVal oFeature As Feature, ByVal oPoint As MathPoint)
            Dim oCavity As New CavityData(swApp, oFeature, swApp.ActiveDoc, swLengthUnit_e.swMM)
            If oCavity.PrepareCavityForRead() Then oCavity.MoveCavity(oPoint, False)
        End Sub

        Private Function ShiftCenter(ByVal oFeature As Feature, ByVal dDistance As Double) As Boolean
            Dim oCavity As New CavityData(oApp, oFeature, PartDocument, swLengthUnit_e.swMM)
            Dim oCenter As MathPoint = Nothing
            If Not oCavity.CavityCenterModelCord(oCenter) Then Return False
            Dim d() As Double = oCenter.ArrayData
            d(0) += dDistance
            oCenter.ArrayData = d
            oCavity.MoveCavity(oCenter, True)
            Return oFeature.GetErrorCode() = 0
        End Function

        ''' <summary>
        ''' A feature in error is mended by moving its cavity centre a micrometre (by the
        ''' multiplier), and back to where it was; True when the feature is then without error.
        ''' </summary>
        Public Function ShiftCavityCenterPointToResolveFeatureError(ByVal oFeature As Feature, ByVal nLengthUnit As swLengthUnit_e) As Boolean
            Return oFeature.GetErrorCode() = 0 OrElse ShiftCenter(oFeature, 0.000001)
        End Function

        Public Function ShiftCavityCenterPointToResolveFeatureErrorOnConvert(ByVal oFeature As Feature, ByVal nLengthUnit As swLengthUnit_e) As Boolean
            Return ShiftCavityCenterPointToResolveFeatureError(oFeature, nLengthUnit)
        End Function

        Public Function ShiftCavityCenterPointToResolveFeatureErrorByMultipler(ByVal oFeature As Feature, ByVal nLengthUnit As swLengthUnit_e, ByVal nMultiplier As Integer) As Boolean
            Return oFeature.GetErrorCode() = 0 OrElse ShiftCenter(oFeature, 0.000001 * nMultiplier)
        End Function

        Public Function ShiftCavityCenterPointToResolveFeatureErrorToOriginalPosition(ByVal oFeature As Feature, ByVal nLengthUnit As swLengthUnit_e, ByVal nMultiplier As Integer) As Boolean
            Return ShiftCenter(oFeature, -0.000001 * nMultiplier)
        End Function

        Public Function ShiftCavityCenterOrIncreaseiaToResolveFeatureError(ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2, ByVal oFeature As Feature, ByVal strName As String, ByVal bIncreaseDia As Boolean) As Boolean
            Return ShiftCavityCenterPointToResolveFeatureError(oFeature, swLengthUnit_e.swMM)
        End Function

        ''' <summary>Suppresses the cavity when it is unsuppressed, else unsuppresses it; with bWholeFootprint every cavity of its footprint likewise.</summary>
        Public Function SuppressUnSuppressCavityOrFP(ByVal swApp As SldWorks, ByVal oFeature As Feature, ByVal bWholeFootprint As Boolean) As Boolean
            Dim oDoc As ModelDoc2 = swApp.ActiveDoc
            Dim colCavities As New Collection
            Dim oCavity As New CavityData(swApp, oFeature, oDoc, swLengthUnit_e.swMM)
            If bWholeFootprint AndAlso oCavity.PrepareCavityForRead() AndAlso oCavity.IsFootPrint Then oCavity.GetAllCavitiesOfFootprint(colCavities) Else colCavities.Add(oFeature)
            Dim vSuppressed As Object = oFeature.IsSuppressed2(swInConfigurationOpts_e.swThisConfiguration, Nothing)
            oDoc.ClearSelection2(True)
            For Each oMember As Feature In colCavities
                oMember.Select2(True, 0)
            Next
            Dim bDone As Boolean = If(CBool(vSuppressed(UBound(vSuppressed))), oDoc.EditUnsuppress2(), oDoc.EditSuppress2())
            oDoc.ClearSelection2(True)
            Return bDone
        End Function

        ''' <summary>Suppresses (or unsuppresses) the feature and, when asked, the features made from it.</summary>
        Public Sub SupressUnSupressBodiesUsingParent(ByVal oFeature As Feature, ByVal oDoc As ModelDoc2, ByVal bSuppress As Boolean, ByVal bWithChildren As Boolean, ByVal bClearSelection As Boolean)
            If oFeature Is Nothing Then Exit Sub
            If bClearSelection Then oDoc.ClearSelection2(True)
            oFeature.Select2(True, 0)
            If bWithChildren AndAlso oFeature.GetChildren() IsNot Nothing Then
                For Each oChild As Feature In oFeature.GetChildren()
                    oChild.Select2(True, 0)
                Next
            End If
            If bSuppress Then oDoc.EditSuppress2() Else oDoc.EditUnsuppress2()
        End Sub

        ''' <summary>Deletes a cavity; True when deleted.</summary>
        Public Function DeleteCavity(ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2, ByVal oFeature As Feature, ByVal bWholeFootprint As Boolean, ByVal bSilent As Boolean, ByVal oCavity As CavityData, ByVal bWithUndercuts As Boolean) As Boolean
            Return DeleteCavityOrFootPrint(swApp, oDoc, oFeature, bWholeFootprint AndAlso oCavity IsNot Nothing AndAlso oCavity.IsFootPrint, bSilent, bWithUndercuts)
        End Function

        ''' <summary>Deletes every cavity (CavityData or feature) of the collection; True when all were deleted.</summary>
        Public Function DeleteCollection(ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2, ByVal colCavities As Collection, ByVal bWholeFootprint As Boolean, ByVal bSilent As Boolean) As Boolean
            Dim bAll As Boolean = True
            For Each oItem As Object In colCavities
                Dim oFeature As Feature = If(TypeOf oItem Is CavityData, CType(oItem, CavityData).swFeature, CType(oItem, Feature))
                bAll = DeleteCavityOrFootPrint(swApp, oDoc, oFeature, bWholeFootprint, bSilent, True) AndAlso bAll
            Next
            Return bAll
        End Function

    End Class

End Namespace
