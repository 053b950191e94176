' Holds the working state for building revolved cavity features in a SolidWorks part and prepares
' the model for them. The constructor captures the application and part document, derives the math
' utility, selection manager, feature manager and active view from them, creates the layout
' helpers and clears the pending cavity values. CreateAxisPlanes fills XAxis, YAxis and ZAxis,
' which start as Nothing. It either reuses three named reference axes or builds them from the
' part's reference planes, and in both cases it switches off sketch inference and automatic
' constraints.
Option Strict Off
Option Explicit On
Imports RalvoDor.Extensions
Imports System.Text.RegularExpressions
Imports System.Math
Imports System.Collections.Generic
Imports VESTWinXSection985
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst


<System.Runtime.InteropServices.ProgId("CavityByRevolution_NET.CavityByRevolution")>
Partial Public Class CavityByRevolution

    ''' <summary>
    ''' Unit system passed into the constructor, kept for later conversion of cavity dimensions.
    ''' </summary>
    Private LengthUnit As swLengthUnit_e

    'Array definition as per new template change
    Private featureColl() As Feature   'Capture the Features in PID)
    Public parentFeature As Feature  'Capture the resync Parent feature

    Private swApp As SldWorks
    Private oModeler As Modeler
    Private partDoc As ModelDoc2
    Private utility As VESTReadCavityData985.Extensions.classes.Utility
    Private layoutVariables As VESTReadCavityData985.Extensions.classes.LayoutVariables
    Private NetNameColl As Collection
    Private tmpStructureToStoreAddedOP As VESTCavityStructure985.CCavityStructure
    ''' <summary>
    ''' Each instance copies the shared cavity version constant when it is created.
    ''' </summary>
    Private CavityVersion As String = EnumAndConst.CavityVersion

    Private swMathUtil As MathUtility
    Private swSelMgr As SelectionMgr
    Public oModelView As ModelView
    Private oCavityFeatColl As Collection

    Private XYPlane As Feature
    Private YZPlane As Feature
    Private ZXPlane As Feature
    Public XAxis As RefAxis
    Public YAxis As RefAxis
    Public ZAxis As RefAxis

    Private swSketch As Sketch
    Private CenterSketch As Sketch
    Private Transform As MathTransform
    Private InvTransform As MathTransform
    Public swSketchRelMan As SketchRelationManager
    Private swsketchrel As SketchRelation
    Private swSelData As SelectData
    Private swDisplayDimension As DisplayDimension

    Private oSkAttSets As AttributeDef
    Private oSkAtt As Attribute
    Private oSkParam As Parameter

    Private otempFeat As Feature
    Private oWorkPlaneFeature As Feature
    Private swfeatmngr As FeatureManager


    Private oRevfeature As Feature
    Private oAdvHolefeature As Feature

    Private FPConLn As SketchSegment      'Object for Footprint Construction Line
    Private FPAngParam As Dimension       'Object for Footprint Angle Parameter
    Private AngBetaDimension As Dimension
    Private AngAlphaParameter As Dimension

    Private cavityLibrary As IxmeMex.CavityLibrary
    Private strFootPID As String
    Private bIsFootprint As Boolean
    Private Attname As String
    Private CavityTableName As String
    Private CavityTableName1 As String
    Public oParametersName As Collection
    Public oPortDimParametersName(,) As String
    Private strCavName As String
    Private strCavName1 As String
    Private FPEnvelopeID As String
    Private strCavID As String
    Private SOFTWAREVERSION As String

    Private strAngBetaParamName As String
    Private strAngAlphaParamName As String
    Private strCircle0ParamName As String
    Private strFPConLn As String
    Private strComponentFootprintID As String
    Private AttachedStampings As Dictionary(Of String, String) 'Stamping ID & Cavity ID 
    Private strP1Name As String
    Private strP1NetName As String
    Private strP2Name As String
    Private strP2NetName As String
    Private strP3Name As String
    Private strP3NetName As String
    Private strP4Name As String
    Private strP4NetName As String
    Private strP5Name As String
    Private strP5Netname As String
    Private strP6Name As String
    Private strP6NetName As String
    Dim resManager As VestLocalization.ResManager

    Public Property IsOffsetHole() As Boolean
        Get
            Return mvrIsOffsetHole
        End Get
        Set(value As Boolean)
            mvrIsOffsetHole = value
        End Set
    End Property

    Public Property IsFeatureFailedCCR() As Boolean
        Get
            Return mvarIsFeatureFailedCCR
        End Get
        Set(value As Boolean)
            mvarIsFeatureFailedCCR = value
        End Set
    End Property

    ''' <summary>
    ''' The backing field is typed Object, so the getter converts it with CBool; the setter always
    ''' stores a Boolean, so the getter returns exactly what was last set, or False by default.
    ''' </summary>
    Public Property IsCalledFromCopyMultiple() As Boolean
        Get
            Return CBool(mvarIsCopyMultipleActive)
        End Get
        Set(value As Boolean)
            mvarIsCopyMultipleActive = value
        End Set
    End Property

    Public MirrorFootprintCall As Boolean = False

    Private _listOfBHsFailedOnConvert As List(Of String) = Nothing
    ''' <summary>
    ''' Read-only view of the backing list, which starts as Nothing, so callers must test for
    ''' Nothing before iterating.
    ''' </summary>
    ReadOnly Property ListOfBHsFailedOnConvert As List(Of String)
        Get
            Return _listOfBHsFailedOnConvert
        End Get
    End Property

#Region "Cavity By Revolution Property"
    ''' <summary>
    ''' Everything taken from the document here (selection manager, feature manager, active view)
    ''' belongs to the document passed in, so one instance serves one part.
    ''' </summary>
    Public Sub New(ByRef Value As SldWorks, ByRef oDocument As ModelDoc2, eLengthUnit As swLengthUnit_e)

        If resManager Is Nothing Then
            resManager = New VestLocalization.ResManager
        End If
        Me.SOFTWAREVERSION = My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor

        swApp = Value
        partDoc = oDocument
        swMathUtil = swApp.GetMathUtility
        swSelMgr = partDoc.SelectionManager
        swfeatmngr = partDoc.FeatureManager
        oModelView = partDoc.ActiveView
        utility = New VESTReadCavityData985.Extensions.classes.Utility
        layoutVariables = New VESTReadCavityData985.Extensions.classes.LayoutVariables(swApp, partDoc)
        LengthUnit = eLengthUnit
        NewCavityDepth = 0
        NewCavityDia = ""
        NewCavityNetname = ""
    End Sub
#End Region

    Dim IsCallFromConvert As Boolean = False

    Public Sub CreateAxisPlanes()
        Dim otempFeat As Feature

        ' Or evaluates all three lookups, and if any one axis name is missing, all three axes are
        ' inserted again.
        If (partDoc.FeatureByName("VESTXAXIS") Is Nothing) Or (partDoc.FeatureByName("VESTYAXIS") Is Nothing) _
        Or (partDoc.FeatureByName("VESTZAXIS") Is Nothing) Then
            ' Takes the first RefPlane in the feature tree as XY and the next two features as ZX
            ' and YZ, so those three planes must sit consecutively in that order.
            otempFeat = partDoc.FirstFeature()
            Do While otempFeat.GetTypeName <> "RefPlane"
                otempFeat = otempFeat.GetNextFeature()
            Loop
            XYPlane = otempFeat
            otempFeat = otempFeat.GetNextFeature()
            ZXPlane = otempFeat
            otempFeat = otempFeat.GetNextFeature()
            YZPlane = otempFeat
            otempFeat = Nothing

            Dim retVal As Boolean
            ' Select2 with False replaces the selection and with True appends, so exactly the two
            ' planes are selected; InsertAxis2 then puts the axis on their intersection, here XY
            ' with ZX giving the X direction.
            retVal = XYPlane.Select2(False, 0)
            retVal = ZXPlane.Select2(True, 0)
            partDoc.InsertAxis2(True)
            otempFeat = partDoc.Extension.GetLastFeatureAdded
            XAxis = otempFeat.GetSpecificFeature2
            ' Renaming lets the next call find the axes by name and take the reuse branch instead
            ' of inserting more axes.
            otempFeat.Name = "VESTXAXIS"
            otempFeat.SetUIState(1, True)

            retVal = XYPlane.Select2(False, 0)
            ' XY with YZ intersect along the Y direction.
            retVal = YZPlane.Select2(True, 0)
            partDoc.InsertAxis2(True)
            otempFeat = partDoc.Extension.GetLastFeatureAdded
            YAxis = otempFeat.GetSpecificFeature2
            otempFeat.Name = "VESTYAXIS"
            otempFeat.SetUIState(1, True)


            retVal = YZPlane.Select2(False, 0)
            ' YZ with ZX intersect along the Z direction.
            retVal = ZXPlane.Select2(True, 0)
            partDoc.InsertAxis2(True)
            otempFeat = partDoc.Extension.GetLastFeatureAdded
            ZAxis = otempFeat.GetSpecificFeature2
            otempFeat.Name = "VESTZAXIS"
            otempFeat.SetUIState(1, True)
        Else
            ' Axes already exist, so only their RefAxis objects are fetched.
            otempFeat = partDoc.FeatureByName("VESTXAXIS")
            XAxis = otempFeat.GetSpecificFeature2
            otempFeat = partDoc.FeatureByName("VESTYAXIS")
            YAxis = otempFeat.GetSpecificFeature2
            otempFeat = partDoc.FeatureByName("VESTZAXIS")
            ZAxis = otempFeat.GetSpecificFeature2
        End If
        ' Runs on both branches so later sketch geometry is placed exactly where it is drawn,
        ' without inferred snaps or automatic relations altering it.
        partDoc.SetUserPreferenceToggle(swUserPreferenceToggle_e.swSketchInference, False)
        partDoc.SetUserPreferenceToggle(swUserPreferenceToggle_e.swConstrainWhenCreatingNewSketches, False)
        otempFeat = Nothing

    End Sub

    Dim mvrIsOffsetHole As Boolean = False

    Dim mvarIsFeatureFailedCCR As Boolean = False
    ''' <summary>
    ''' Created with each instance, so it starts empty.
    ''' </summary>
    Dim oSuppressedCavColl As New Collection
    Dim vSuppressionState As Object

    ''' <summary>
    ''' Stored as Object but only ever assigned a Boolean, which the property reads back through
    ''' CBool.
    ''' </summary>
    Dim mvarIsCopyMultipleActive As Object = False

    Dim ReplaceInfo As ReplacingCavityFootprintInfo = Nothing

    ''' <summary>
    ''' Created empty per instance and keyed by string.
    ''' </summary>
    Dim CavityFaceMapping As New Dictionary(Of String, String)
    Private oringColl() As ORing

    Dim SkipColoringOnInsert As Boolean = False

End Class
