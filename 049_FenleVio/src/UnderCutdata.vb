' Wraps one undercut feature in a part and exposes its cavity data as properties. Values are read
' from and written to the attribute parameters stored under the feature or, when the document is
' in virtual mode, a CavityData object used in their place. The constructor picks the mode, finds
' the cavity sketch and attribute set, and sets IsPopulated, which PrepareCavityForRead reports.
' Most getters cache into an mvar field on first read, and setters update that cache before
' writing to the attribute and, for dimension-backed values, to a sketch dimension. Alpha, face
' and offset values depend on GetSelectionSketch, which finds a related sketch two parent levels
' up, and on GetChangeinAlphaValue, which derives an orientation offset from FaceLocation.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports System.Runtime.InteropServices
Imports System.Runtime
Imports VestLocalization
Imports VESTReadCavityData985.Extensions
Imports VESTVirtualFeature985
<ProgId("UnderCutdata_NET.UnderCutdata")>
Partial Public Class UnderCutdata


    ''' <summary>
    ''' String caches for the attribute-backed properties. An empty string means "not read yet", so
    ''' a getter goes to the attribute only while its field is "" and returns the cached text
    ''' afterwards. Changes made to the attribute by other code after the first read are therefore
    ''' not seen through this object.
    ''' </summary>
    Private mvarCavityName As String
    Private mvarCavityType As String
    Private mvarMachineOperation1 As String
    Private mvarMachineTool1 As String
    Private mvarMachineDia1 As String
    Private mvarMachineDepth1 As String
    Private mvarFootPrintOEMName As String
    ''' <summary>
    ''' These Short flags use 2 as an "unread" marker, set in Class_Initialize_Renamed. After the
    ''' first read they hold the attribute's numeric value, and the getters treat any nonzero value
    ''' as True.
    ''' </summary>
    Private mvarIsDimensionedFromThisCav As Short
    Private mvarIsSunCavity As Short
    Private mvarIsFootPrint As Short
    Private mvarIsConstrained As Short
    ''' <summary>
    ''' Assigned on every get and set of IsActiveCavity. The getter recomputes it from the
    ''' suppression state each time instead of returning the stored value.
    ''' </summary>
    Private mvarIsActiveCavity As Boolean
    Private mvarPortApplicationName As String
    Private mvarCircle0Dia As String
    Private mvarCircle0Depth As String
    Private mvarCircle0Angle As String
    Private mvarXcord As String
    Private mvarYcord As String
    Private mvarZcord As String
    Private mvarNumberofPorts As Single
    Private mvarCavityID As String
    Private mvarCavityVersion As String
    Private mvarSoftwareVersion As String
    Private mvarAngleAlpha As String
    Private mvarPort1NetName As String
    Private mvarFaceLocation As String
    Private mvarCavityIDMachining As String
    Private mvarToolChartOperation1 As String
    Private mvarToolChartDepth1 As String
    Private mvarToolChartDia1 As String
    Private mvarToolChartTool1 As String
    Private mvarConstrainedWithCavity As String
    Private mvarConstrainedWithFaces As String
    Private mvarOffsetDistance As String
    ''' <summary>
    ''' Filled from the feature name, not from an attribute; see ComponentID.
    ''' </summary>
    Private mvarComponentID As String

    ''' <summary>
    ''' True only while GetCavityFace queries the selection sketch's reference entity, and set back
    ''' to False afterwards. It is Friend, so other code in the assembly can test it during that
    ''' window.
    ''' </summary>
    Friend ToIgnoreSelectionNotify As Boolean = False

    ''' <summary>
    ''' Unit passed to the constructor and used for every length conversion through oUtil. It is not
    ''' read again from the document, so later unit changes in the document are not reflected here.
    ''' </summary>
    Private LengthUnit As swLengthUnit_e

    ''' <summary>
    ''' Receives the SetStringValue2 results. No setter branches on it.
    ''' </summary>
    Private bRet As Boolean

    ''' <summary>
    ''' Attribute set found as the second subfeature of the undercut feature. Every non-virtual
    ''' attribute read and write goes through it. It stays Nothing in virtual mode and when
    ''' construction did not find it.
    ''' </summary>
    Private oAttset As Attribute
    ''' <summary>
    ''' Scratch reference to the parameter currently being read or written. Accessors overwrite it
    ''' and most reset it to Nothing, so it carries no state between calls.
    ''' </summary>
    Private oAttParam As Parameter

    ''' <summary>
    ''' Application object. It supplies the math utility in the constructor and the ActiveDoc that
    ''' IsActiveCavity suppresses or unsuppresses.
    ''' </summary>
    Private oApp As SldWorks
    ''' <summary>
    ''' Part document. It supplies the equation manager for AngleAlpha, the configuration names for
    ''' IsActiveCavity, and the rebuild in Update.
    ''' </summary>
    Private oPartDoc As ModelDoc2
    ''' <summary>
    ''' Creates the vectors and points used by GetChangeinAlphaValue, CavityCenterModelCord and
    ''' CavityAxis.
    ''' </summary>
    Private swMathUtil As MathUtility
    ''' <summary>
    ''' The undercut feature itself. Its name carries ComponentID, its suppression state drives
    ''' IsActiveCavity, and its parents are searched by GetSelectionSketch.
    ''' </summary>
    Private oCavity As Feature
    ''' <summary>
    ''' Sketch taken from the feature's first subfeature. The diameter, depth and angle dimensions
    ''' are looked up on it, while alpha and offset use the sketch returned by GetSelectionSketch
    ''' instead.
    ''' </summary>
    Private oCavitySketch As Sketch
    ''' <summary>
    ''' When set, GetSelectionSketch returns it directly and skips the parent search.
    ''' Class_Initialize_Renamed clears it.
    ''' </summary>
    Private oCavityOffsetSketch As Sketch
    Private oFootprintParentCavity As Feature
    ''' <summary>
    ''' Becomes True only when the constructor found the attribute set, or when the virtual data
    ''' reported itself ready. PrepareCavityForRead returns it.
    ''' </summary>
    Private IsPopulated As Boolean = False
    Private oResManager As New VestLocalization.ResManager
    ''' <summary>
    ''' Decided once in the constructor. When True, every accessor delegates to VirtualUnderCutData,
    ''' and oAttset and oCavitySketch are never assigned.
    ''' </summary>
    Private IsVirtual As Boolean = False
    Private oUtil As VESTReadCavityData985.Extensions.classes.Utility
    ''' <summary>
    ''' Created only in virtual mode; Nothing otherwise.
    ''' </summary>
    Private VirtualUnderCutData As VESTReadCavityData985.Extensions.classes.CavityData

    Public ReadOnly Property IsDimensionedFromThisCav() As Boolean
        Get
            On Error Resume Next

            ' The first call sees the unread marker 2 and reads the attribute's double into the
            ' Short cache. Virtual mode returns the virtual value directly and leaves the cache at
            ' 2, so it asks the virtual data again on every call.
            If mvarIsDimensionedFromThisCav = 2 Then
                If IsVirtual Then
                    IsDimensionedFromThisCav = VirtualUnderCutData.IsDimensionedFromThisCav
                    Exit Property
                End If
                oAttParam = oAttset.GetParameter("IsDimensionedFromThisCav")
                mvarIsDimensionedFromThisCav = oAttParam.GetDoubleValue
                If Err.Number <> 0 Then
                    Err.Clear()
                End If
            End If

            If mvarIsDimensionedFromThisCav = 0 Then
                IsDimensionedFromThisCav = False
            Else
                IsDimensionedFromThisCav = True
            End If
            oAttParam = Nothing
        End Get
    End Property

    ''' <summary>
    ''' Reads IsBuiltInCavity on every call without caching. A missing parameter, or an exception
    ''' while fetching it, gives False; any nonzero double gives True.
    ''' </summary>
    Public ReadOnly Property IsBulitInCavity() As Boolean
        Get
            'The value returned by this property can always be trusted as cavities do not migrate
            oAttParam = Nothing
            Try


                If IsVirtual Then
                    IsBulitInCavity = VirtualUnderCutData.IsBulitInUC
                    Exit Property
                End If
                oAttParam = oAttset.GetParameter("IsBuiltInCavity")
            Catch ex As Exception
            End Try
            If oAttParam Is Nothing Then
                IsBulitInCavity = False
            Else
                If oAttParam.GetDoubleValue = 0 Then
                    IsBulitInCavity = False
                Else
                    IsBulitInCavity = True
                End If
                oAttParam = Nothing
            End If

        End Get
    End Property

    ''' <summary>
    ''' Reads the Free1 parameter, trimmed, on every call without caching. In virtual mode it
    ''' returns the virtual Free1 untrimmed. A missing parameter yields an empty string.
    ''' </summary>
    Public ReadOnly Property ParentCavityID() As String
        Get
            oAttParam = Nothing
            Try
                If IsVirtual Then
                    ParentCavityID = VirtualUnderCutData.Free1
                    Exit Property
                End If

                oAttParam = oAttset.GetParameter("Free1")
            Catch ex As Exception
            End Try

            If oAttParam Is Nothing Then
                ParentCavityID = ""
            Else
                ParentCavityID = Trim(oAttParam.GetStringValue)
            End If
            If Err.Number <> 0 Then
                Err.Clear()
            End If
            oAttParam = Nothing
            oAttParam = Nothing

        End Get
    End Property

    Public Property CavityIDMachining() As String
        Get
            On Error Resume Next
            ' Cached after the first non-empty read. A stored value that trims to "" keeps the
            ' cache empty, so the attribute is queried again on the next call.
            If mvarCavityIDMachining = "" Then
                If IsVirtual Then
                    mvarCavityIDMachining = Trim(VirtualUnderCutData.CavityIDMachining)
                    CavityIDMachining = mvarCavityIDMachining
                    Exit Property
                End If

                oAttParam = oAttset.GetParameter("CavityIDMachining")
                mvarCavityIDMachining = Trim(oAttParam.GetStringValue)
                If Err.Number <> 0 Then
                    Err.Clear()
                End If
                CavityIDMachining = mvarCavityIDMachining
                oAttParam = Nothing
            Else
                CavityIDMachining = mvarCavityIDMachining
            End If


        End Get
        Set(ByVal Value As String)
            On Error Resume Next
            ' The value is trimmed before it is cached and written, so the getter returns the
            ' trimmed text.
            Value = Trim(Value)
            mvarCavityIDMachining = Value
            If IsVirtual Then
                VirtualUnderCutData.CavityIDMachining = mvarCavityIDMachining
                Exit Property
            End If

            oAttParam = oAttset.GetParameter("CavityIDMachining")
            ' An empty value is written as a single space. Because the getters Trim, it reads back
            ' as "". Errors from a missing parameter are cleared and do not reach the caller.
            bRet = oAttParam.SetStringValue2(IIf(Value = "", " ", Value), swInConfigurationOpts_e.swAllConfiguration, "")
            If Err.Number <> 0 Then
                Err.Clear()
            End If
            oAttParam = Nothing

        End Set
    End Property

    Public ReadOnly Property FaceLocation() As String
        Get
            ' Derived from the normal of the face the cavity sits on, not from an attribute, and
            ' cached once a letter is found.
            If mvarFaceLocation = "" Then
                Dim oface As Face2
                Dim oFaceNormal As Object
                If GetCavityFace(oface) = True AndAlso oface IsNot Nothing Then
                    oFaceNormal = oface.Normal
                    oface = Nothing

                    ' The unit normal is matched against the six axis directions with a 1e-6
                    ' tolerance: +X gives E, −X D, +Y A, −Y C, +Z B, −Z F. For example, a normal
                    ' of (0, −1, 0) fails the first three tests and matches the fourth, giving
                    ' "C".
                    If Math.Abs(oFaceNormal(0) - 1) < 0.000001 Then
                        mvarFaceLocation = "E"
                    ElseIf Math.Abs(oFaceNormal(0) + 1) < 0.000001 Then
                        mvarFaceLocation = "D"
                    ElseIf Math.Abs(oFaceNormal(1) - 1) < 0.000001 Then
                        mvarFaceLocation = "A"
                    ElseIf Math.Abs(oFaceNormal(1) + 1) < 0.000001 Then
                        mvarFaceLocation = "C"
                    ElseIf Math.Abs(oFaceNormal(2) - 1) < 0.000001 Then
                        mvarFaceLocation = "B"
                    ElseIf Math.Abs(oFaceNormal(2) + 1) < 0.000001 Then
                        mvarFaceLocation = "F"
                    Else
                        ' A normal that lies along no axis leaves the cache empty, so the face is
                        ' looked up again on every later call.
                        mvarFaceLocation = ""
                    End If

                    FaceLocation = mvarFaceLocation
                Else
                    ' When no face is found, a message is shown and the property returns Nothing.
                    ' The cache stays empty.
                    MsgBox(oResManager.GetString("ForThisCavityTheFacelocationIsNotImplemented"), MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "MDTools")
                End If
            Else
                FaceLocation = mvarFaceLocation
            End If
        End Get
    End Property

    Public Property Port1NetName() As String
        Get
            On Error Resume Next
            ' Same cache-then-attribute pattern as CavityIDMachining; the trimmed value is kept
            ' once it is non-empty.
            If mvarPort1NetName = "" Then
                If IsVirtual Then
                    mvarPort1NetName = Trim(VirtualUnderCutData.Port1NetName)
                    Port1NetName = mvarPort1NetName
                    Exit Property
                End If

                oAttParam = oAttset.GetParameter("Port1NetName")
                mvarPort1NetName = Trim(oAttParam.GetStringValue)
                If Err.Number <> 0 Then
                    Err.Clear()
                End If
                Port1NetName = mvarPort1NetName
                oAttParam = Nothing
            Else
                Port1NetName = mvarPort1NetName
            End If

        End Get
        Set(ByVal Value As String)
            ' The value is trimmed before On Error is enabled; the cache is then updated even if
            ' the attribute write that follows fails.
            mvarPort1NetName = Trim(Value)
            On Error Resume Next
            If IsVirtual Then
                VirtualUnderCutData.Port1NetName = mvarPort1NetName
                Exit Property
            End If


            oAttParam = oAttset.GetParameter("Port1NetName")
            bRet = oAttParam.SetStringValue2(IIf(mvarPort1NetName = "", " ", mvarPort1NetName), swInConfigurationOpts_e.swAllConfiguration, "")


            If Err.Number <> 0 Then
                Err.Clear()
            End If
            oAttParam = Nothing

        End Set
    End Property

    Public Property AngleAlpha() As String
        Get
            On Error Resume Next
            If mvarAngleAlpha = "" Then
                If IsVirtual Then
                    mvarAngleAlpha = VirtualUnderCutData.AngleAlpha
                    AngleAlpha = mvarAngleAlpha
                    AngleAlpha = ConvertToCurrentDecimalSeperator(AngleAlpha)
                    Exit Property
                End If

                oAttParam = oAttset.GetParameter("AngleAlpha")
                ' The attribute holds "dimensionName;alpha". Splitting on ';' keeps only the name,
                ' for example "D1;30" gives "D1". An error from a missing parameter is cleared
                ' below, and sParamName stays empty.
                Dim sParamName As String = Trim(oAttParam.GetStringValue)
                sParamName = Split(sParamName, ";")(0)
                If Err.Number <> 0 Then
                    Err.Clear()
                End If
                If sParamName <> "" Then
                    Dim oDisp As Dimension
                    Dim oDispFeat As Feature
                    Dim oSelectionSketch As Sketch
                    ' When no selection sketch is found, the cache stays empty and the getter
                    ' returns an empty string.
                    If GetSelectionSketch(oSelectionSketch) = True Then
                        oDispFeat = oSelectionSketch
                        oDisp = oDispFeat.Parameter(sParamName)
                        Dim sEqn As String
                        Dim oEqnMgr As EquationMgr
                        oEqnMgr = oPartDoc.GetEquationMgr
                        sEqn = ""
                        For iEqn As Short = 0 To oEqnMgr.GetCount - 1
                            ' Equations name the dimension as a quoted "name@sketch" on the left
                            ' side, so only an equation whose text starts with that quoted pair
                            ' belongs to this alpha dimension. The first match wins.
                            If oEqnMgr(iEqn).StartsWith("""" & sParamName & "@" & oSelectionSketch.Name & """") Then
                                sEqn = oEqnMgr(iEqn)
                                Exit For
                            End If
                        Next
                        If sEqn.Trim <> "" Then
                            Dim sValues() As String
                            ' For an equation such as "D1@Sketch5" = "D2@Sketch3" + "15",
                            ' splitting on '+' gives two parts. The second part with its quotes
                            ' removed, " 15", becomes the cached alpha text.
                            sValues = sEqn.Split("+"c)
                            If sValues.Length > 1 Then
                                mvarAngleAlpha = sValues(1).Replace("""", "")
                            Else
                                Dim vData As Object
                                vData = oDisp.GetSystemValue3(swInConfigurationOpts_e.swThisConfiguration, "")
                                ' Without a '+' term, alpha comes from the dimension's system
                                ' value plus the face orientation offset. The sum is folded into
                                ' one turn, converted to degrees through oUtil, and rounded to one
                                ' decimal.
                                mvarAngleAlpha = Math.Round(oUtil.GetValueFromInternalUnitAngle(PositiveAngleValue(vData(0) + GetChangeinAlphaValue(oSelectionSketch, False), False), swAngleUnit_e.swDEGREES), 1).ToString
                            End If
                        Else
                            Dim vData As Object
                            vData = oDisp.GetSystemValue3(swInConfigurationOpts_e.swThisConfiguration, "")
                            mvarAngleAlpha = Math.Round(oUtil.GetValueFromInternalUnitAngle(PositiveAngleValue(vData(0) + GetChangeinAlphaValue(oSelectionSketch, False), False), swAngleUnit_e.swDEGREES), 1).ToString
                        End If
                    End If
                    oDisp = Nothing
                    oDispFeat = Nothing
                    oSelectionSketch = Nothing
                Else
                    ' An attribute with no dimension name gives an alpha of 0. It is cached as the
                    ' string "0", so the attribute is not read again.
                    mvarAngleAlpha = 0
                End If
                AngleAlpha = mvarAngleAlpha
            Else
                AngleAlpha = mvarAngleAlpha
            End If
            ' Both cached and freshly read values pass through ConvertToCurrentDecimalSeperator
            ' before they are returned.
            AngleAlpha = ConvertToCurrentDecimalSeperator(AngleAlpha)
        End Get
        Set(ByVal Value As String)
            On Error Resume Next
            ' Blank input sets alpha to 0. Non-numeric input shows a message and returns before
            ' anything is cached or written.
            If Value.Trim = "" Then
                mvarAngleAlpha = 0
            Else
                If IsNumeric(Value) = False Then
                    MsgBox(oResManager.GetString("TheAlphaAngleShouldBeNumeric"), MsgBoxStyle.Information, oResManager.GetString("CavityData"))
                    Exit Property
                End If
                mvarAngleAlpha = Trim(Value)
            End If
            ' In virtual mode only the virtual data receives the value; no sketch or equation is
            ' touched.
            If IsVirtual Then
                VirtualUnderCutData.AngleAlpha = mvarAngleAlpha
                Exit Property
            End If

            oAttParam = oAttset.GetParameter("AngleAlpha")
            Dim sParamName As String = Trim(oAttParam.GetStringValue)
            ' Same "name;alpha" split as in the getter. The full parameter text is overwritten
            ' below only when the dimension itself is set.
            sParamName = Split(sParamName, ";")(0)
            If Err.Number <> 0 Then
                Err.Clear()
            End If
            If sParamName <> "" Then
                Dim oDisp As Dimension
                Dim oDispFeat As Feature
                Dim oSelectionSketch As Sketch
                If GetSelectionSketch(oSelectionSketch) = True Then
                    oDispFeat = oSelectionSketch
                    oDisp = oDispFeat.Parameter(sParamName)
                    Dim sEqn As String
                    Dim oEqnMgr As EquationMgr
                    oEqnMgr = oPartDoc.GetEquationMgr
                    sEqn = ""
                    ' Remembers which equation matched so that the same slot can be rewritten.
                    Dim iEqnFound As Short = 0
                    For iEqn As Short = 0 To oEqnMgr.GetCount - 1
                        If oEqnMgr(iEqn).StartsWith("""" & sParamName & "@" & oSelectionSketch.Name & """") Then
                            sEqn = oEqnMgr(iEqn)
                            iEqnFound = iEqn
                            Exit For
                        End If
                    Next
                    If sEqn.Trim <> "" Then
                        Dim sValues() As String
                        sValues = sEqn.Split("+"c)
                        If sValues.Length > 1 Then
                            ' Only the second term of the equation is replaced. For example,
                            ' "D1@Sketch5" = "D2@Sketch3" + "15" with alpha 30 becomes
                            ' "D1@Sketch5" = "D2@Sketch3" + "30". The attribute is not rewritten
                            ' in this branch.
                            sEqn = sValues(0) & " + """ & mvarAngleAlpha & """"
                            oEqnMgr(iEqnFound) = sEqn
                            oEqnMgr = Nothing
                        Else
                            ' The sketch dimension receives alpha plus the orientation offset,
                            ' folded into one turn and rounded to 6 places. The attribute below
                            ' keeps only alpha in degrees, without the offset. A nonzero
                            ' SetSystemValue3 result leaves the attribute unchanged.
                            If oDisp.SetSystemValue3(Math.Round(PositiveAngleValue(oUtil.ChangeValueInInternalUnitAngle(CDbl(mvarAngleAlpha), swAngleUnit_e.swDEGREES) + GetChangeinAlphaValue(oSelectionSketch, False), False), 6), swInConfigurationOpts_e.swThisConfiguration, "") = 0 Then
                                ' Str always formats with a '.' decimal point and a leading space
                                ' for positive numbers, which Trim removes. Alpha 30.5 is
                                ' therefore stored as "D1;30.5" whatever the current culture is.
                                bRet = oAttParam.SetStringValue2(sParamName & ";" & Trim(Str(CDbl(mvarAngleAlpha))), swInConfigurationOpts_e.swAllConfiguration, "")
                            Else
                                MsgBox(oResManager.GetString("UnableToAssignTheAlphaAngle"), MsgBoxStyle.Critical, oResManager.GetString("CavityData"))
                                Exit Property
                            End If
                        End If
                    Else
                        ' Same write as the no-'+' branch above, used when no equation refers to
                        ' the dimension.
                        If oDisp.SetSystemValue3(Math.Round(PositiveAngleValue(oUtil.ChangeValueInInternalUnitAngle(CDbl(mvarAngleAlpha), swAngleUnit_e.swDEGREES) + GetChangeinAlphaValue(oSelectionSketch, False), False), 6), swInConfigurationOpts_e.swThisConfiguration, "") = 0 Then
                            bRet = oAttParam.SetStringValue2(sParamName & ";" & Trim(Str(CDbl(mvarAngleAlpha))), swInConfigurationOpts_e.swAllConfiguration, "")
                        Else
                            MsgBox(oResManager.GetString("UnableToAssignTheAlphaAngle"), MsgBoxStyle.Critical, oResManager.GetString("CavityData"))
                            Exit Property
                        End If
                    End If
                End If
                ' When GetSelectionSketch fails, nothing is written and no message is shown,
                ' although the cache already holds the new alpha.
                oSelectionSketch = Nothing
                oDisp = Nothing
                oDispFeat = Nothing
            Else
                ' No dimension name is stored, so the model cannot receive the angle.
                ' mvarAngleAlpha was already updated above, so later gets return the new value.
                MsgBox(oResManager.GetString("UnableToAssignTheAlphaAngleBecauseTheCorrespondingParameterIsNotAvailable"), MsgBoxStyle.Critical, oResManager.GetString("CavityData"))
            End If

        End Set
    End Property

    ''' <summary>
    ''' Returns the angle, 0, 90°/π/2, 180°/π or 270°/3π/2, between the sketch's X axis and a
    ''' reference direction chosen by the face letter. AngleAlpha adds it to convert between the
    ''' stored alpha and the sketch dimension. AngleUnitDegree selects degrees or radians;
    ''' AngleAlpha always passes False.
    ''' </summary>
    Private Function GetChangeinAlphaValue(ByVal objSketch As Sketch, ByVal AngleUnitDegree As Boolean) As Double
        Dim vXDir(2) As Double
        Dim vYdir(2) As Double
        Dim VZdir(2) As Double
        Dim swMathTrans As MathTransform
        swMathTrans = objSketch.ModelToSketchTransform
        Dim swMathVector As MathVector
        ' Reading FaceLocation can call GetCavityFace and GetSelectionSketch and show a message if
        ' no face is found. Any letter outside A–F returns an offset of 0 below.
        Dim sFaceLocation As String = Me.FaceLocation
        ' Each face letter sets a model-space direction triple. Only vXDir affects the result; it
        ' is mapped into sketch space to see where the sketch places it.
        If sFaceLocation.Trim.ToUpperInvariant = "A" Then
            vXDir(0) = 1
            vXDir(1) = 0
            vXDir(2) = 0
            vYdir(0) = 0
            vYdir(1) = 0
            vYdir(2) = -1
            VZdir(0) = 0
            VZdir(1) = 1
            VZdir(2) = 0
        ElseIf sFaceLocation.Trim.ToUpperInvariant = "B" Then
            vXDir(0) = 1
            vXDir(1) = 0
            vXDir(2) = 0
            vYdir(0) = 0
            vYdir(1) = 1
            vYdir(2) = 0
            VZdir(0) = 0
            VZdir(1) = 0
            VZdir(2) = 1
        ElseIf sFaceLocation.Trim.ToUpperInvariant = "C" Then
            vXDir(0) = 1
            vXDir(1) = 0
            vXDir(2) = 0
            vYdir(0) = 0
            vYdir(1) = 0
            vYdir(2) = 1
            VZdir(0) = 0
            VZdir(1) = -1
            VZdir(2) = 0
        ElseIf sFaceLocation.Trim.ToUpperInvariant = "D" Then
            vXDir(0) = 0
            vXDir(1) = 0
            vXDir(2) = 1
            vYdir(0) = 0
            vYdir(1) = 1
            vYdir(2) = 0
            VZdir(0) = -1
            VZdir(1) = 0
            VZdir(2) = 0
        ElseIf sFaceLocation.Trim.ToUpperInvariant = "E" Then
            vXDir(0) = 0
            vXDir(1) = 0
            vXDir(2) = -1
            vYdir(0) = 0
            vYdir(1) = 1
            vYdir(2) = 0
            VZdir(0) = 1
            VZdir(1) = 0
            VZdir(2) = 0
        ElseIf sFaceLocation.Trim.ToUpperInvariant = "F" Then
            vXDir(0) = -1
            vXDir(1) = 0
            vXDir(2) = 0
            vYdir(0) = 0
            vYdir(1) = 1
            vYdir(2) = 0
            VZdir(0) = 0
            VZdir(1) = 0
            VZdir(2) = -1
        Else
            GetChangeinAlphaValue = 0
            Exit Function
        End If

        ' The model X reference direction is carried into sketch coordinates by
        ' ModelToSketchTransform and normalised, so its components can be compared with ±1.
        swMathVector = swMathUtil.CreateVector(vXDir)
        swMathVector = swMathVector.MultiplyTransform(swMathTrans)
        swMathVector = swMathVector.Normalise
        swMathUtil.CreateVector(vYdir).MultiplyTransform(swMathTrans).Normalise()
        swMathUtil.CreateVector(VZdir).MultiplyTransform(swMathTrans).Normalise()

        'Calculation of angle alpha

        Dim dChangeinAngle As Double = 0
        ' Components are rounded to 6 places before they are compared. For example, a transformed
        ' direction of (0.0000001, 0.9999999, 0) rounds to (0, 1, 0), which fails the first test
        ' and passes the second, giving π/2.
        If Math.Round(swMathVector.ArrayData(0), 6) = 1 Then
            If AngleUnitDegree = True Then
                dChangeinAngle = 0
            Else
                dChangeinAngle = 0
            End If
        ElseIf Math.Round(swMathVector.ArrayData(1), 6) = 1 Then
            If AngleUnitDegree = True Then
                dChangeinAngle = 90
            Else
                dChangeinAngle = Math.PI / 2
            End If
        ElseIf Math.Round(swMathVector.ArrayData(0), 6) = -1 Then
            If AngleUnitDegree = True Then
                dChangeinAngle = 180
            Else
                dChangeinAngle = Math.PI
            End If
        ElseIf Math.Round(swMathVector.ArrayData(1), 6) = -1 Then
            If AngleUnitDegree = True Then
                dChangeinAngle = 270
            Else
                dChangeinAngle = (3 * Math.PI) / 2
            End If
        End If
        GetChangeinAlphaValue = dChangeinAngle
    End Function

    ''' <summary>
    ''' Folds an angle into one turn: 360 for degrees, 2π for radians. The sign is dropped first, so
    ''' −1.0 becomes 1.0. Full turns are then subtracted until the value, rounded to 6 places, is
    ''' below one turn. For example, 7.0 rad becomes 7.0 − 6.283185 = 0.716815.
    ''' </summary>
    Private Function PositiveAngleValue(ByVal inputVal As Double, ByVal AngleUnitDegree As Boolean) As Double
        Dim dAngleValue, dConvVal, result As Double
        dAngleValue = Math.Abs(inputVal)
        If AngleUnitDegree = True Then
            dConvVal = 360
        Else
            dConvVal = (2 * Math.PI)
        End If
        ' Both sides are rounded to 6 places, so a value within rounding of a full turn is reduced
        ' by one more turn, to roughly zero.
        Do Until Math.Round(dAngleValue, 6) < Math.Round(dConvVal, 6)
            dAngleValue = dAngleValue - dConvVal
        Loop

        If Math.Round(dAngleValue, 6) >= 0 Then
            result = dAngleValue
        Else
            result = dConvVal - dAngleValue
        End If
        PositiveAngleValue = result
    End Function
    Public Property SoftwareVersion() As String
        Get
            On Error Resume Next
            ' Same cache-then-attribute pattern. In virtual mode the value is taken untrimmed from
            ' the virtual data.
            If mvarSoftwareVersion = "" Then
                If IsVirtual Then
                    mvarSoftwareVersion = VirtualUnderCutData.SoftwareVersion
                    SoftwareVersion = mvarSoftwareVersion
                    Exit Property
                End If

                oAttParam = oAttset.GetParameter("SoftwareVersion")
                mvarSoftwareVersion = Trim(oAttParam.GetStringValue)
                If Err.Number <> 0 Then
                    Err.Clear()
                End If
                SoftwareVersion = mvarSoftwareVersion
                oAttParam = Nothing
            Else
                SoftwareVersion = mvarSoftwareVersion
            End If

        End Get
        Set(ByVal Value As String)
            On Error Resume Next
            ' The value is trimmed and cached before the virtual/attribute split, so the getter
            ' returns it immediately. An empty value is written as a single space.
            mvarSoftwareVersion = Trim(Value)
            If IsVirtual Then
                VirtualUnderCutData.SoftwareVersion = mvarSoftwareVersion
                Exit Property
            End If

            oAttParam = oAttset.GetParameter("SoftwareVersion")
            bRet = oAttParam.SetStringValue2(IIf(mvarSoftwareVersion = "", " ", mvarSoftwareVersion), swInConfigurationOpts_e.swAllConfiguration, "")
            If Err.Number <> 0 Then
                Err.Clear()
            End If
            oAttParam = Nothing

        End Set
    End Property

    Public Property CavityVersion() As String
        Get
            On Error Resume Next
            ' Cached once non-empty; virtual values are trimmed before caching.
            If mvarCavityVersion = "" Then

                If IsVirtual Then
                    mvarCavityVersion = Trim(VirtualUnderCutData.CavityVersion)
                    CavityVersion = mvarCavityVersion
                    Exit Property
                End If

                oAttParam = oAttset.GetParameter("CavityVersion")
                mvarCavityVersion = Trim(oAttParam.GetStringValue)
                If Err.Number <> 0 Then
                    Err.Clear()
                End If
                CavityVersion = mvarCavityVersion
                oAttParam = Nothing
            Else
                CavityVersion = mvarCavityVersion
            End If
        End Get
        Set(ByVal Value As String)
            On Error Resume Next
            ' Trimmed and cached first; then written either to the virtual data or to the
            ' attribute, with "" stored as a space.
            mvarCavityVersion = Trim(Value)

            If IsVirtual Then
                VirtualUnderCutData.CavityVersion = mvarCavityVersion
                Exit Property
            End If


            oAttParam = oAttset.GetParameter("CavityVersion")
            bRet = oAttParam.SetStringValue2(IIf(mvarCavityVersion = "", " ", mvarCavityVersion), swInConfigurationOpts_e.swAllConfiguration, "")


            If Err.Number <> 0 Then
                Err.Clear()
            End If
            oAttParam = Nothing

        End Set
    End Property

    Public ReadOnly Property CavityID() As String
        Get
            On Error Resume Next
            ' Read-only and cached after the first read. GetSelectionSketch uses it as the key to
            ' match against the REFFEATUREID parameter of candidate sketches.
            If mvarCavityID = "" Then
                If IsVirtual Then
                    mvarCavityID = Trim(VirtualUnderCutData.CavityID)
                    CavityID = mvarCavityID
                    Exit Property
                End If
                oAttParam = oAttset.GetParameter("CavityID")
                mvarCavityID = Trim(oAttParam.GetStringValue)
                If Err.Number <> 0 Then
                    Err.Clear()
                End If
                CavityID = mvarCavityID
                oAttParam = Nothing
            Else
                CavityID = mvarCavityID
            End If

        End Get
    End Property

    Public Property Circle0Angle() As String
        'Return the value in degrees - return always in current document decimals settings
        Get
            ' No On Error is active in this getter, so an unexpected attribute or dimension
            ' failure propagates to the caller.
            If mvarCircle0Angle = "" Then

                If IsVirtual Then
                    mvarCircle0Angle = Trim(VirtualUnderCutData.Circle0Angle)
                    Circle0Angle = mvarCircle0Angle
                    Circle0Angle = ConvertToCurrentDecimalSeperator(Circle0Angle)
                    Exit Property
                End If


                Dim mvarDimension As Dimension
                Dim mvarFeature As Feature
                oAttParam = oAttset.GetParameter("CircleAngle0")
                ' The attribute holds "dimensionName;value". For example, "D3;2.5" gives
                ' nSemiColon 3, sDimType = Right(…, 6 − 3) = "2.5" and sName = "D3".
                Dim sName As String = Trim(oAttParam.GetStringValue)
                Dim nSemiColon As Short
                Dim sDimType As String
                If sName <> "" Then

                    ' Texts of a single character are skipped, which leaves the cache empty and
                    ' the result empty.
                    If Len(sName) > 1 Then 'This is to handle the case when there are cavities from DB between 8.1 u6 and 8.3
                        'Compatibility logic goes here
                        nSemiColon = InStr(1, sName, ";")
                        sDimType = Right(sName, Len(sName) - nSemiColon)
                        sName = Left(sName, nSemiColon - 1)
                        If sName <> "" Then
                            mvarFeature = oCavitySketch
                            mvarDimension = mvarFeature.Parameter(sName)

                            Dim vData As Object
                            vData = mvarDimension.GetSystemValue3(swInConfigurationOpts_e.swThisConfiguration, "")

                            ' When the dimension still matches the stored text within 0.0001, the
                            ' stored text is returned, so the caller's own wording is kept.
                            ' Otherwise the dimension's converted value is returned. With
                            ' "D3;2.5", a dimension of 2.5 returns "2.5", and one changed to 3 in
                            ' the model returns 3.
                            If Math.Abs(oUtil.GetValueFromInternalUnit(vData(0), LengthUnit) - oUtil.EvaluateCircleDia(sDimType)) > 0.0001 Then
                                mvarCircle0Angle = oUtil.GetValueFromInternalUnit(vData(0), LengthUnit)
                            Else
                                mvarCircle0Angle = sDimType
                            End If
                        End If
                    End If
                End If

            End If
            Circle0Angle = mvarCircle0Angle
            Circle0Angle = ConvertToCurrentDecimalSeperator(Circle0Angle)
        End Get
        Set(ByVal Value As String)

            ' Virtual mode stores the value as given, without trimming or the numeric checks
            ' applied below.
            If IsVirtual Then
                mvarCircle0Angle = Value
                VirtualUnderCutData.Circle0Angle = Value
                Exit Property
            End If


            Dim nSemiColon As Integer
            Dim mvarDimension As Dimension
            Dim mvarFeature As Feature
            oAttParam = oAttset.GetParameter("CircleAngle0")
            Dim sName As String = Trim(oAttParam.GetStringValue)
            If sName <> "" Then
                If Len(sName) > 1 Then 'This is to handle the case when there are cavities from DB between 8.1 u6 and 8.3
                    'Compatibility logic goes here
                    If IsNumeric(Value) AndAlso CDbl(Value) <> 0 Then
                        nSemiColon = InStr(1, sName, ";")
                        sName = Left(sName, nSemiColon - 1)
                        mvarCircle0Angle = Value

                        If sName <> "" Then
                            mvarFeature = oCavitySketch
                            mvarDimension = mvarFeature.Parameter(sName)
                            ' When the dimension rejects the value, a message is shown and the
                            ' attribute keeps its old text, although mvarCircle0Angle already
                            ' holds the new value.
                            If mvarDimension.SetSystemValue3(oUtil.ChangeValueInInternalUnit(CDbl(Value), LengthUnit), swInConfigurationOpts_e.swThisConfiguration, "") <> 0 Then
                                MsgBox(oResManager.GetString("ErrorInSettingAngularDimensionValue"), MsgBoxStyle.Critical, "MDTools")
                                Exit Property
                            End If

                            oAttParam = oAttset.GetParameter("CircleAngle0")
                            ' The attribute stores the value after oUtil's unit conversion, not
                            ' the text that was typed, so a later get compares the dimension
                            ' against this converted number.
                            bRet = oAttParam.SetStringValue2(sName & ";" & Trim(oUtil.ChangeValueInInternalUnit(CDbl(Value), LengthUnit)), swInConfigurationOpts_e.swAllConfiguration, "")

                        End If
                    End If
                Else
                    ' A one-character dimension name cannot be split. A nonzero value then shows a
                    ' message, while blank or zero input is ignored.
                    If Trim(Value) <> "" Then
                        If CDbl(Value) <> 0 Then
                            MsgBox(oResManager.GetString("DimensionNameIsNotCorrect"), MsgBoxStyle.Information, "MDTools")
                        End If
                    End If
                End If
            End If
        End Set
    End Property

    Public Property Circle0Depth() As String
        Get
            If mvarCircle0Depth = "" Then

                If IsVirtual Then
                    mvarCircle0Depth = Trim(VirtualUnderCutData.Circle0Depth)
                    Circle0Depth = mvarCircle0Depth
                    Circle0Depth = ConvertToCurrentDecimalSeperator(Circle0Depth)
                    Exit Property
                End If

                oAttParam = oAttset.GetParameter("CircleDepth0")
                Dim mvarDimension As Dimension
                Dim mvarFeature As Feature
                Dim sName As String = Trim(oAttParam.GetStringValue)
                Dim sDimType As String
                Dim nSemiColon As Short
                ' Same "name;value" parsing as Circle0Angle, applied to the CircleDepth0
                ' attribute.
                If sName <> "" Then
                    If Len(sName) > 1 Then 'This is to handle the case when there are cavities from DB between 8.1 u6 and 8.3
                        'Compatibility logic goes here
                        nSemiColon = InStr(1, sName, ";")
                        sDimType = Right(sName, Len(sName) - nSemiColon)
                        sName = Left(sName, nSemiColon - 1)
                        If sName <> "" Then
                            mvarFeature = oCavitySketch
                            mvarDimension = mvarFeature.Parameter(sName)

                            Dim vData As Object
                            vData = mvarDimension.GetSystemValue3(swInConfigurationOpts_e.swThisConfiguration, "")

                            If Math.Abs(oUtil.GetValueFromInternalUnit(vData(0), LengthUnit) - oUtil.EvaluateCircleDia(sDimType)) > 0.0001 Then
                                mvarCircle0Depth = oUtil.GetValueFromInternalUnit(vData(0), LengthUnit)
                                ' In millimetres, a depth at or below 0.0007 is reported as 0, so
                                ' very small residual values read as no depth.
                                If LengthUnit = swLengthUnit_e.swMM And mvarCircle0Depth <= 0.0007 Then
                                    mvarCircle0Depth = 0
                                End If
                            Else
                                mvarCircle0Depth = sDimType
                            End If
                        End If
                    End If
                End If
            End If
            Circle0Depth = mvarCircle0Depth
            Circle0Depth = ConvertToCurrentDecimalSeperator(Circle0Depth)
        End Get
        Set(ByVal Value As String)
            On Error GoTo ErrVar

            ' Zero input returns without any change. Non-numeric text fails this comparison and
            ' jumps to ErrVar, which shows the error description.
            If Value = 0 Then Exit Property

            If IsVirtual Then
                mvarCircle0Depth = Value
                VirtualUnderCutData.Circle0Depth = Value
                Exit Property
            End If

            Dim nSemiColon As Integer
            Dim mvarDimension As Dimension
            Dim mvarFeature As Feature
            ' The semicolon position is used only to cut the dimension name; the old value part of
            ' the attribute text is discarded and replaced below.
            oAttParam = oAttset.GetParameter("CircleDepth0")
            Dim sName As String = Trim(oAttParam.GetStringValue)
            If sName <> "" Then
                If Len(sName) > 1 Then 'This is to handle the case when there are cavities from DB between 8.1 u6 and 8.3
                    'Compatibility logic goes here
                    nSemiColon = InStr(1, sName, ";")
                    sName = Left(sName, nSemiColon - 1)
                    mvarCircle0Depth = Value
                    If sName <> "" Then
                        mvarFeature = oCavitySketch
                        mvarDimension = mvarFeature.Parameter(sName)
                        If mvarDimension.SetSystemValue3(oUtil.ChangeValueInInternalUnit(CDbl(Value), LengthUnit), swInConfigurationOpts_e.swThisConfiguration, "") <> 0 Then
                            MsgBox(oResManager.GetString("ErrorOccuredInEnteringSystemValue"), MsgBoxStyle.Critical, "MDTools")
                            Exit Property
                        End If

                        ' Written only after the dimension accepted the value, so the attribute
                        ' and the model stay in step on success.
                        bRet = oAttParam.SetStringValue2(sName & ";" & Trim(oUtil.ChangeValueInInternalUnit(CDbl(Value), LengthUnit)), swInConfigurationOpts_e.swAllConfiguration, "")
                    End If
                End If
            End If

            Exit Property
ErrVar:
            ' Any runtime error in the setter ends here with the error text shown; partial changes
            ' made before the error are not undone.
            MsgBox(Err.Description, MsgBoxStyle.Critical, "MDTools")
        End Set
    End Property
    Public Property Circle0Dia() As String
        Get
            If mvarCircle0Dia = "" Then
                If IsVirtual Then
                    mvarCircle0Dia = Trim(VirtualUnderCutData.Circle0Dia)
                    Circle0Dia = mvarCircle0Dia
                    Circle0Dia = ConvertToCurrentDecimalSeperator(Circle0Dia)
                    Exit Property
                End If

                oAttParam = oAttset.GetParameter("CircleDia0")
                Dim mvarDimension As Dimension
                Dim mvarFeature As Feature
                Dim sDimType As String
                Dim nSemiColon As Short
                Dim sName As String = Trim(oAttParam.GetStringValue)
                If sName <> "" Then
                    If Len(sName) > 1 Then 'This is to handle the case when there are cavities from DB between 8.1 u6 and 8.3
                        'Compatibility logic goes here
                        nSemiColon = InStr(1, sName, ";")
                        sDimType = Right(sName, Len(sName) - nSemiColon)
                        sName = Left(sName, nSemiColon - 1)
                        If sName <> "" Then
                            mvarFeature = oCavitySketch
                            mvarDimension = mvarFeature.Parameter(sName)
                            Dim value As Object
                            value = mvarDimension.GetSystemValue3(swInConfigurationOpts_e.swThisConfiguration, "")

                            ' The dimension value is doubled before it is compared with the stored
                            ' text. With attribute "D5;6" and a dimension of 3, 2 × 3 = 6 matches,
                            ' so "6" is returned. A dimension of 3.5 gives 7, no match, so 3.5 is
                            ' returned.
                            If Math.Abs(2 * oUtil.GetValueFromInternalUnit(value(0), LengthUnit) - oUtil.EvaluateCircleDia(sDimType)) < (0.0001) Then
                                mvarCircle0Dia = sDimType
                            Else
                                mvarCircle0Dia = oUtil.GetValueFromInternalUnit(value(0), LengthUnit)
                            End If
                        Else
                            ' An attribute text whose name part is empty shows a message and
                            ' returns Nothing, leaving the cache empty.
                            MsgBox(oResManager.GetString("TheParameterForUndercutDiaDoesNotExit"), MsgBoxStyle.Critical, "MDTools")
                            Exit Property
                        End If

                    End If
                End If
            End If
            Circle0Dia = mvarCircle0Dia
            Circle0Dia = ConvertToCurrentDecimalSeperator(Circle0Dia)
        End Get
        Set(ByVal Value As String)
            On Error GoTo ErrVar
            If IsVirtual Then
                mvarCircle0Dia = Value
                VirtualUnderCutData.Circle0Dia = Value
                Exit Property
            End If


            oAttParam = oAttset.GetParameter("CircleDia0")
            Dim nSemiColon As Integer
            Dim mvarDimension As Dimension
            Dim mvarFeature As Feature
            Dim sName As String = Trim(oAttParam.GetStringValue)
            If sName <> "" Then
                If Len(sName) > 1 Then 'This is to handle the case when there are cavities from DB between 8.1 u6 and 8.3
                    'Compatibility logic goes here

                    If oUtil.EvaluateCircleDia(Value) <> 0 Then
                        nSemiColon = InStr(1, sName, ";")
                        sName = Left(sName, nSemiColon - 1)
                        mvarCircle0Dia = Value
                        If sName <> "" Then
                            mvarFeature = oCavitySketch
                            mvarDimension = mvarFeature.Parameter(sName)
                            ' The dimension receives the evaluated value converted to internal
                            ' units. On refusal a message is shown and the attribute is left
                            ' alone.
                            If mvarDimension.SetSystemValue3(oUtil.ChangeValueInInternalUnit(oUtil.EvaluateCircleDia(Value), LengthUnit), swInConfigurationOpts_e.swThisConfiguration, "") <> 0 Then
                                MsgBox(oResManager.GetString("ErrorOccuredInEnteringSystemValue"), MsgBoxStyle.Critical, "MDTools")
                                Exit Property
                            End If

                            ' The attribute stores the name plus CDbl(Value) in internal units.
                            bRet = oAttParam.SetStringValue2(sName & ";" & Trim(oUtil.ChangeValueInInternalUnit(CDbl(Value), LengthUnit)), swInConfigurationOpts_e.swAllConfiguration, "")
                        End If

                    Else
                        MsgBox(oResManager.GetString("TheDiaOfUndercutCantBeZero"), MsgBoxStyle.Information, "MDTools")
                        Exit Property

                    End If
                Else
                    ' With a one-character name the value cannot be applied. A nonzero value shows
                    ' a message; zero is ignored silently.
                    If oUtil.EvaluateCircleDia(Value) <> 0 Then
                        MsgBox(oResManager.GetString("DimensionNameIsNotCorrect"), MsgBoxStyle.Information, "MDTools")
                        Exit Property
                    End If
                End If
            End If

            Exit Property
ErrVar:
            MsgBox(Err.Description, MsgBoxStyle.Information, "MDTools")

        End Set
    End Property

    Public Property PortApplicationName() As String
        Get
            On Error Resume Next
            ' Cached after the first non-empty read. For footprint cavities ComponentID also
            ' relies on this value to strip the name suffix.
            If mvarPortApplicationName = "" Then

                If IsVirtual Then
                    mvarPortApplicationName = Trim(VirtualUnderCutData.PortApplicationName)
                    PortApplicationName = mvarPortApplicationName
                    Exit Property
                End If

                oAttParam = oAttset.GetParameter("PortApplicationName")
                mvarPortApplicationName = Trim(oAttParam.GetStringValue)
                If Err.Number <> 0 Then
                    Err.Clear()
                End If
            End If
            PortApplicationName = mvarPortApplicationName
        End Get
        Set(ByVal Value As String)
            On Error Resume Next
            ' Trimmed and cached first. An empty value is written as a single space so that the
            ' attribute is never set to an empty string.
            mvarPortApplicationName = Trim(Value)
            If IsVirtual Then
                VirtualUnderCutData.PortApplicationName = mvarPortApplicationName
            Else
                oAttParam = oAttset.GetParameter("PortApplicationName")
                bRet = oAttParam.SetStringValue2(IIf(mvarPortApplicationName = "", " ", mvarPortApplicationName), swInConfigurationOpts_e.swAllConfiguration, "")

            End If
        End Set
    End Property

    Public ReadOnly Property IsFootPrint() As Boolean
        Get
            On Error Resume Next
            ' The constructor normally fills this cache, so the attribute read here runs only when
            ' the constructor exited early or ran in virtual mode.
            If mvarIsFootPrint = 2 Then
                If IsVirtual Then
                    IsFootPrint = VirtualUnderCutData.IsFootPrint
                    Exit Property
                End If

                oAttParam = oAttset.GetParameter("IsFootPrint")
                mvarIsFootPrint = oAttParam.GetDoubleValue
                If Err.Number <> 0 Then
                    Err.Clear()
                End If
            End If

            If mvarIsFootPrint = 0 Then
                IsFootPrint = False
            Else
                IsFootPrint = True
            End If
        End Get
    End Property

    Public ReadOnly Property IsSunCavity() As Boolean
        Get
            On Error Resume Next
            ' Same pattern as IsFootPrint; the constructor usually replaces the unread marker 2
            ' with the attribute value.
            If mvarIsSunCavity = 2 Then
                If IsVirtual Then
                    IsSunCavity = VirtualUnderCutData.IsSunCavity
                    Exit Property
                End If

                oAttParam = oAttset.GetParameter("IsSunCavity")
                mvarIsSunCavity = oAttParam.GetDoubleValue
                If Err.Number <> 0 Then
                    Err.Clear()
                End If
            End If
            If mvarIsSunCavity = 0 Then
                IsSunCavity = False
            Else
                IsSunCavity = True
            End If
        End Get
    End Property

    Public Property FootPrintOEMName() As String
        Get
            On Error Resume Next
            ' Cached once non-empty; virtual values are trimmed before caching.
            If mvarFootPrintOEMName = "" Then
                If IsVirtual Then
                    mvarFootPrintOEMName = Trim(VirtualUnderCutData.FootPrintOEMName)
                    FootPrintOEMName = mvarFootPrintOEMName
                    Exit Property
                End If

                oAttParam = oAttset.GetParameter("FootPrintOEMName")
                mvarFootPrintOEMName = Trim(oAttParam.GetStringValue)
                If Err.Number <> 0 Then
                    Err.Clear()
                End If
            End If
            FootPrintOEMName = mvarFootPrintOEMName
        End Get
        Set(ByVal Value As String)
            On Error Resume Next
            ' Trimmed and cached, then written to the virtual data or to the attribute, with ""
            ' stored as a space.
            mvarFootPrintOEMName = Trim(Value)
            If IsVirtual Then
                VirtualUnderCutData.FootPrintOEMName = mvarFootPrintOEMName
            Else
                oAttParam = oAttset.GetParameter("FootPrintOEMName")
                bRet = oAttParam.SetStringValue2(IIf(mvarFootPrintOEMName = "", " ", mvarFootPrintOEMName), swInConfigurationOpts_e.swAllConfiguration, "")
            End If

        End Set
    End Property

    Public Property CavityType() As String
        Get
            On Error Resume Next
            ' For non-footprint cavities ComponentID compares the feature name's last segment with
            ' this value, and its setter appends it to the new name.
            If mvarCavityType = "" Then
                If IsVirtual Then
                    mvarCavityType = Trim(VirtualUnderCutData.CavityType)
                    CavityType = mvarCavityType
                    Exit Property
                End If

                oAttParam = oAttset.GetParameter("CavityType")
                mvarCavityType = Trim(oAttParam.GetStringValue)
                If Err.Number <> 0 Then
                    Err.Clear()
                End If
            End If
            CavityType = mvarCavityType
        End Get
        Set(ByVal Value As String)
            On Error Resume Next
            ' Changing the type does not rename the feature; a later ComponentID get will only
            ' strip a suffix that matches the new type.
            mvarCavityType = Trim(Value)
            If IsVirtual Then
                VirtualUnderCutData.CavityType = mvarCavityType
            Else
                oAttParam = oAttset.GetParameter("CavityType")
                bRet = oAttParam.SetStringValue2(IIf(mvarCavityType = "", " ", mvarCavityType), swInConfigurationOpts_e.swAllConfiguration, "")
            End If

        End Set
    End Property

    Public Property CavityName() As String
        Get
            On Error Resume Next
            ' Cached once non-empty; in virtual mode the trimmed virtual value is cached.
            If mvarCavityName = "" Then
                If IsVirtual Then
                    mvarCavityName = Trim(VirtualUnderCutData.CavityName)
                    CavityName = mvarCavityName
                    Exit Property
                End If


                oAttParam = oAttset.GetParameter("CavityName")
                mvarCavityName = Trim(oAttParam.GetStringValue)
                If Err.Number <> 0 Then
                    Err.Clear()
                End If
            End If
            CavityName = mvarCavityName
        End Get
        Set(ByVal Value As String)
            On Error Resume Next
            ' Trimmed and cached, then written to the virtual data or to the attribute, with ""
            ' stored as a space.
            mvarCavityName = Trim(Value)
            If IsVirtual Then
                VirtualUnderCutData.CavityName = mvarCavityName
            Else
                oAttParam = oAttset.GetParameter("CavityName")
                bRet = oAttParam.SetStringValue2(IIf(mvarCavityName = "", " ", mvarCavityName), swInConfigurationOpts_e.swAllConfiguration, "")
            End If

        End Set
    End Property

    Public Property ComponentID() As String
        Get
            On Error Resume Next
            If mvarComponentID = "" Then
                If IsVirtual Then
                    mvarComponentID = Trim(VirtualUnderCutData.ComponentID)
                    ComponentID = mvarComponentID
                    Exit Property
                End If

                ' The ID is taken from the feature name by cutting off a trailing "-suffix" when
                ' that suffix equals CavityType, or PortApplicationName for footprints, compared
                ' with UCaseN on both sides. For example, "BLOCK-12-CAV1" with type "CAV1" becomes
                ' "BLOCK-12". A name without a matching suffix is returned unchanged.
                mvarComponentID = oCavity.Name
                Dim sNameGroup() As String
                sNameGroup = Split(mvarComponentID, "-")
                If Me.IsFootPrint = False Then
                    If UCaseN(sNameGroup(UBound(sNameGroup))) = UCaseN(Me.CavityType) Then
                        ' Removes the suffix and the dash before it: the last segment's length
                        ' plus one character.
                        mvarComponentID = Left(mvarComponentID, Len(mvarComponentID) - (Len(sNameGroup(UBound(sNameGroup))) + 1))
                    End If
                Else
                    If UCaseN(sNameGroup(UBound(sNameGroup))) = UCaseN(Me.PortApplicationName) Then
                        mvarComponentID = Left(mvarComponentID, Len(mvarComponentID) - (Len(sNameGroup(UBound(sNameGroup))) + 1))
                    End If
                End If
                If Err.Number <> 0 Then
                    Err.Clear()
                End If
            End If
            ComponentID = mvarComponentID
        End Get
        Set(ByVal Value As String)
            On Error Resume Next
            mvarComponentID = Trim(Value)
            If IsVirtual Then
                VirtualUnderCutData.ComponentID = mvarComponentID
            Else
                ' The feature is renamed to ID, dash and suffix, which is the form the getter
                ' strips again. A rename the document refuses is cleared silently, while the cache
                ' still holds the new ID.
                If Me.IsFootPrint = False Then
                    oCavity.Name = mvarComponentID & "-" & Me.CavityType
                    If Err.Number <> 0 Then
                        Err.Clear()
                    End If
                Else
                    oCavity.Name = mvarComponentID & "-" & Me.PortApplicationName
                    If Err.Number <> 0 Then
                        Err.Clear()
                    End If
                End If
            End If
        End Set
    End Property

    Public Property OffsetDistance() As String
        Get
            On Error GoTo ErrVar


            ' The virtual branch returns directly through Return, so it caches the raw virtual
            ' text but returns it after ConvertToCurrentDecimalSeperator.
            If mvarOffsetDistance = "" Then
                If IsVirtual Then
                    mvarOffsetDistance = VirtualUnderCutData.Free5
                    OffsetDistance = mvarOffsetDistance
                    Return ConvertToCurrentDecimalSeperator(OffsetDistance)
                End If

                Dim oDimension As Dimension
                Dim oDimFeature As Feature

                ' The Centeroffset attribute uses the same "name;value" form. Its dimension is
                ' looked up on the selection sketch, not on the cavity sketch.
                oAttParam = oAttset.GetParameter("Centeroffset")
                Dim sName As String = Trim(oAttParam.GetStringValue)
                Dim nSemiColon As Short
                Dim sDimType As String
                If sName <> "" Then
                    If Len(sName) > 1 Then 'This is to handle the case when there are cavities from DB between 8.1 u6 and 8.3
                        'Compatibility logic goes here
                        nSemiColon = InStr(1, sName, ";")
                        sDimType = Right(sName, Len(sName) - nSemiColon)
                        sName = Left(sName, nSemiColon - 1)
                        If sName <> "" Then
                            Dim oSketchObj As Sketch
                            ' Without a selection sketch the cache stays empty and the getter
                            ' returns an empty string.
                            If GetSelectionSketch(oSketchObj) = True Then
                                oDimFeature = oSketchObj
                                oDimension = oDimFeature.Parameter(sName)

                                Dim vData As Object
                                vData = oDimension.GetSystemValue3(swInConfigurationOpts_e.swThisConfiguration, "")

                                ' Same doubled comparison as Circle0Dia. The stored text is
                                ' returned when twice the dimension value matches it within
                                ' 0.0001; otherwise the dimension's converted value is returned.
                                If Math.Abs(2 * oUtil.GetValueFromInternalUnit(vData(0), LengthUnit) - oUtil.EvaluateCircleDia(sDimType)) < 0.0001 Then
                                    mvarOffsetDistance = sDimType
                                Else
                                    mvarOffsetDistance = oUtil.GetValueFromInternalUnit(vData(0), LengthUnit)
                                End If
                            End If

                        End If
                    End If
                End If
            End If
            OffsetDistance = mvarOffsetDistance
            OffsetDistance = ConvertToCurrentDecimalSeperator(OffsetDistance)
            Exit Property

ErrVar:
            ' Any runtime error while reading shows its description, and the getter returns
            ' Nothing.
            MsgBox(Err.Description, MsgBoxStyle.Critical, "MDTools")
        End Get
        Set(ByVal Value As String)
            On Error GoTo err_var

            If IsVirtual Then
                mvarOffsetDistance = Value
                VirtualUnderCutData.Free5 = Value
                Exit Property
            End If

            Dim oDimension As Dimension
            Dim oDimFeature As Feature


            oAttParam = oAttset.GetParameter("Centeroffset")
            Dim sName As String = Trim(oAttParam.GetStringValue)
            ' With no Centeroffset text the setter returns without caching or writing anything.
            If sName = "" Then
                Exit Property
            End If
            Dim nSemiColon As Short
            If Len(sName) > 1 Then 'This is to handle the case when there are cavities from DB between 8.1 u6 and 8.3
                'Compatibility logic goes here
                If oUtil.EvaluateCircleDia(Value) <> 0 Then
                    nSemiColon = InStr(1, sName, ";")
                    sName = Left(sName, nSemiColon - 1)
                    mvarOffsetDistance = Value
                    If sName <> "" Then
                        Dim oSketchObj As Sketch
                        If GetSelectionSketch(oSketchObj) = True Then
                            oDimFeature = oSketchObj
                            oDimension = oDimFeature.Parameter(sName)
                            ' A refused value only shows a message. Execution continues, so the
                            ' attribute below is still written.
                            If oDimension.SetSystemValue3(oUtil.ChangeValueInInternalUnit(oUtil.EvaluateCircleDia(Value), LengthUnit), swInConfigurationOpts_e.swThisConfiguration, "") <> 0 Then
                                MsgBox(oResManager.GetString("ErrorOccuredInEnteringSystemValue"), MsgBoxStyle.Critical, "MDTools")
                            End If
                        End If

                    End If
                    ' The attribute is written with the evaluated value in internal units after
                    ' the name. This happens once the value is nonzero, whether or not a selection
                    ' sketch was found.
                    bRet = oAttParam.SetStringValue2(sName & ";" & Trim(oUtil.ChangeValueInInternalUnit(oUtil.EvaluateCircleDia(Value), LengthUnit)), swInConfigurationOpts_e.swAllConfiguration, "")

                Else
                    MsgBox(oResManager.GetString("TheOffsetValueCantBeZero"), MsgBoxStyle.Information, "MDTools")
                    Exit Property
                End If
            Else
                If oUtil.EvaluateCircleDia(Value) <> 0 Then
                    MsgBox(oResManager.GetString("DimsensionNameIsNotCorrect"), MsgBoxStyle.Information, "MDTools")
                    Exit Property
                End If
            End If


            Exit Property
err_var:
            MsgBox(Err.Description, MsgBoxStyle.Information, "MDTools")

        End Set
    End Property

    ''' <summary>
    ''' Suppression is read with swThisConfiguration. The getter looks only at the last entry of the
    ''' returned array to decide whether the feature is active.
    ''' </summary>
    Public Property IsActiveCavity() As Boolean
        Get
            'Cavity Activity is assumed to be same across all the configurations
            Dim sConfigArray, vConfigState As Object
            sConfigArray = oPartDoc.GetConfigurationNames
            vConfigState = oCavity.IsSuppressed2(swInConfigurationOpts_e.swThisConfiguration, sConfigArray)
            ' IsSuppressed2 returns one Boolean per configuration name passed in. A last entry
            ' that is not True counts as active.
            If vConfigState(UBound(vConfigState)) <> True Then
                mvarIsActiveCavity = True
            Else
                mvarIsActiveCavity = False
            End If
            IsActiveCavity = mvarIsActiveCavity
        End Get
        Set(ByVal Value As Boolean)
            'Cavity Activity is assumed to be same across all the configurations

            Dim sConfigArray, vConfigState As Object
            sConfigArray = oPartDoc.GetConfigurationNames
            vConfigState = oCavity.IsSuppressed2(swInConfigurationOpts_e.swThisConfiguration, sConfigArray)

            If Value = True Then
                ' This branch runs when the last state is suppressed, so unsuppressing happens
                ' only when needed.
                If Not vConfigState(UBound(vConfigState)) <> True Then
                    ' Select2 with Append False replaces the current selection, so the suppress or
                    ' unsuppress command that follows acts on this feature alone. It acts on
                    ' oApp.ActiveDoc, not on oPartDoc.
                    oCavity.Select2(False, 0)
                    oApp.ActiveDoc.EditUnsuppress2()
                End If
                mvarIsActiveCavity = True

            Else

                ' Suppresses only when the feature is currently active; an already suppressed
                ' feature is left alone.
                If vConfigState(UBound(vConfigState)) <> True Then
                    oCavity.Select2(False, 0)
                    oApp.ActiveDoc.EditSuppress2()
                End If
                mvarIsActiveCavity = False

            End If
        End Set
    End Property

    ''' <summary>
    ''' Finds the sketch that locates this cavity. It searches the parents of each parent of the
    ''' undercut feature for a ProfileFeature whose first subfeature is named with "Cavity-ID" and
    ''' carries a REFFEATUREID equal to CavityID. It returns True and sets oSketch on the first
    ''' match; on no match it returns False and leaves oSketch untouched.
    ''' </summary>
    Public Function GetSelectionSketch(ByRef oSketch As Sketch) As Boolean
        'This function would check for the cavity-id attribute and return the appropriate
        'selection sketch
        Dim oFeature As Feature
        Dim oAtt As Attribute
        Dim oParam As Parameter

        If oCavityOffsetSketch Is Nothing Then

            Dim sCavityID As String = CavityID
            Dim bNotFound As Boolean = True
            Dim sref As String = "Cavity-ID"
            Dim sAttName As String
            'First check if the current cavity is a child of any other cavity.
            'Use it as selection sketch if it is so.
            Dim oChildren As Object
            ' Despite its name, oChildren holds the feature's parents. Its entries are then
            ' searched one level further up.
            oChildren = oCavity.GetParents

            If IsNothing(oChildren) = False Then
                Dim parentcount As Object = LBound(oChildren)
                ' Both loops test bNotFound, so the search stops at the first matching sketch.
                Do While parentcount <= UBound(oChildren) And bNotFound
                    Dim oChildren1 As Object
                    oChildren1 = CType(oChildren(parentcount), Feature).GetParents
                    If IsNothing(oChildren1) = False Then
                        Dim count As Short = LBound(oChildren1)
                        Do While count <= UBound(oChildren1) And bNotFound
                            Dim oFeat As Feature
                            oFeat = oChildren1(count)
                            If oFeat.GetTypeName = "ProfileFeature" Then
                                oFeature = oFeat.GetFirstSubFeature
                                If oFeature Is Nothing = False Then
                                    oAtt = oFeature.GetSpecificFeature2
                                    If (oAtt Is Nothing) = False Then
                                        oParam = oAtt.GetParameter("REFFEATUREID")
                                        If (oParam Is Nothing) = False Then
                                            ' Only the first 9 characters of the subfeature name
                                            ' are compared, so any subfeature named "Cavity-ID…"
                                            ' qualifies once its REFFEATUREID matches.
                                            sAttName = Left(oFeature.Name, 9)
                                            If oParam.GetStringValue = sCavityID And sAttName = sref Then
                                                bNotFound = False
                                                oSketch = oFeat.GetSpecificFeature2
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            count += 1
                        Loop
                    End If
                    parentcount = parentcount + 1
                Loop
            End If
            If bNotFound = True Then
                GetSelectionSketch = False
            Else
                GetSelectionSketch = True
            End If
            oAtt = Nothing
            oParam = Nothing
            oFeature = Nothing

        Else
            oSketch = oCavityOffsetSketch
            GetSelectionSketch = True

        End If
    End Function
    ''' <summary>
    ''' Virtual mode delegates the update to the virtual data. Otherwise it forces a rebuild with
    ''' TopOnly True, so only top-level features are rebuilt. Errors are reported in a message box,
    ''' not raised.
    ''' </summary>
    Public Sub Update()
        On Error Resume Next

        If IsVirtual Then
            VirtualUnderCutData.Update(True)
        Else
            oPartDoc.ForceRebuild3(True)
        End If
        If Err.Number <> 0 Then
            MsgBox(Err.Description, MsgBoxStyle.Critical, "MDTools")
        End If
    End Sub

    ''' <summary>
    ''' Returns the state the constructor left: True only if the attribute set, or the virtual data,
    ''' was ready.
    ''' </summary>
    Public Function PrepareCavityForRead() As Boolean
        Return IsPopulated
    End Function

    ''' <summary>
    ''' Resets all string caches to "" and the Short flags to the unread marker 2, so that the first
    ''' get of each property reads from the model. The constructor calls it before assigning
    ''' anything.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        mvarCavityName = ""
        mvarCavityType = ""
        mvarMachineOperation1 = ""
        mvarMachineTool1 = ""
        mvarMachineDia1 = ""
        mvarMachineDepth1 = ""
        mvarFootPrintOEMName = ""
        mvarIsSunCavity = 2
        mvarIsFootPrint = 2
        mvarPortApplicationName = ""
        mvarCircle0Dia = ""
        mvarCircle0Depth = ""
        mvarCircle0Angle = ""
        mvarNumberofPorts = 0
        mvarCavityID = ""
        mvarCavityVersion = ""
        mvarSoftwareVersion = ""
        mvarAngleAlpha = ""
        mvarPort1NetName = ""
        mvarFaceLocation = ""
        mvarCavityIDMachining = ""
        mvarIsDimensionedFromThisCav = 2
        oAttParam = Nothing
        swMathUtil = Nothing
        oCavitySketch = Nothing
        oCavityOffsetSketch = Nothing
        oAttset = Nothing
        oPartDoc = Nothing
        oUtil = Nothing
        oCavity = Nothing

    End Sub

    ''' <summary>
    ''' The arguments are declared ByRef but never reassigned here. A failed lookup leaves
    ''' IsPopulated False, and callers are expected to check PrepareCavityForRead.
    ''' </summary>
    Sub New(ByRef value As SldWorks, ByRef oUnderCutFeature As Feature, ByRef oPartDocumentObj As ModelDoc2, ByRef nLengthUnit As swLengthUnit_e)
        MyBase.New()
        Class_Initialize_Renamed()
        oApp = value
        oPartDoc = oPartDocumentObj
        swMathUtil = oApp.GetMathUtility
        oUtil = New classes.Utility
        oCavity = oUnderCutFeature
        ' The error handler starts only here, so a failure in GetMathUtility or in creating the
        ' Utility above reaches the caller.
        On Error GoTo errvar
        LengthUnit = nLengthUnit

        ' In virtual mode all data is served by a CavityData built from the same arguments, and
        ' the subfeature lookup below is skipped.
        IsVirtual = classes.LayoutVariables.IsVirtualMode(value, oPartDocumentObj, False)

        If IsVirtual = True Then
            IsVirtual = True
            VirtualUnderCutData = New classes.CavityData(value, oUnderCutFeature, oPartDocumentObj, nLengthUnit)
            If VirtualUnderCutData.PrepareCavityForRead = False Then
                Exit Sub
            End If
            IsPopulated = True
            Exit Sub
        End If

        Dim Feature As Feature
        ' The expected layout is a sketch as the first subfeature and an Attribute as the second.
        ' Anything else leaves the object unpopulated.
        Feature = oCavity.GetFirstSubFeature

        oCavitySketch = Feature.GetSpecificFeature2
        Feature = Feature.GetNextSubFeature
        If Not Feature Is Nothing Then
            If Feature.GetTypeName = "Attribute" Then
                oAttset = Feature.GetSpecificFeature2
            Else
                IsPopulated = False
                Exit Sub
            End If
        Else
            IsPopulated = False
            Exit Sub
        End If
        If oAttset Is Nothing Then
            IsPopulated = False
            Exit Sub
        End If
        ' The two flags are read eagerly, replacing the unread marker, because ComponentID and
        ' other callers depend on IsFootPrint.
        oAttParam = oAttset.GetParameter("IsSunCavity")
        mvarIsSunCavity = oAttParam.GetDoubleValue

        oAttParam = oAttset.GetParameter("IsFootPrint")
        mvarIsFootPrint = oAttParam.GetDoubleValue



        Feature = Nothing

        IsPopulated = True
        Exit Sub
errvar:
        ' Any error during setup is cleared and swallowed; IsPopulated keeps whatever value it had
        ' reached, normally False.
        Err.Clear()
    End Sub

    ''' <summary>
    ''' Only step index 0 exists. Any other index shows a message and returns Nothing.
    ''' </summary>
    Public Function GetCircleDepth(ByVal index As Short) As String

        Select Case index
            Case 0
                GetCircleDepth = Circle0Depth
            Case Else
                MsgBox(oResManager.GetString("TheStepIndex") & index & oResManager.GetString("ForReadingDepthIsNotAValidIndex"), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "MDTools")
                Exit Function

        End Select
    End Function

    ''' <summary>
    ''' Index 0 goes through the Circle0Depth setter with all its checks; other indices only show a
    ''' message.
    ''' </summary>
    Public Sub SetCircleDepth(ByVal index As Short, ByVal vData As String)
        Select Case index
            Case 0
                Circle0Depth = vData
            Case Else
                MsgBox(oResManager.GetString("TheStepIndex") & index & oResManager.GetString("ForWritingDepthIsNotAValidIndex"), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "MDTools")
        End Select
    End Sub

    ''' <summary>
    ''' Only index 0 is valid. Other indices show a message and return Nothing.
    ''' </summary>
    Public Function GetCircleDia(ByVal index As Short) As String

        Select Case index
            Case 0
                GetCircleDia = Circle0Dia
            Case Else
                MsgBox(oResManager.GetString("TheStepIndex") & index & oResManager.GetString("ForReadingDiaIsNotAValidIndex"), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "MDTools")
                Exit Function

        End Select

    End Function

    Public Sub SetCircleDia(ByVal index As Short, ByVal vData As String)
        Select Case index
            Case 0
                Circle0Dia = vData
            Case Else
                MsgBox(oResManager.GetString("TheStepIndex") & index & oResManager.GetString("ForWritingDiaIsNotAValidIndex"), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "MDTools")
        End Select
    End Sub

    ''' <summary>
    ''' Only index 0 is valid and delegates to Circle0Angle. Other indices show a message and return
    ''' Nothing.
    ''' </summary>
    Public Function GetCircleAngle(ByVal index As Short) As String
        'Return the value in degrees - return always in current document decimals settings

        Select Case index
            Case 0
                GetCircleAngle = Circle0Angle
            Case Else
                MsgBox(oResManager.GetString("TheStepIndex") & index & oResManager.GetString("ForReadingAngleIsNotAValidIndex"), MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, "MDTools")
                Exit Function

        End Select

    End Function

    Public Sub SetCircleAngle(ByVal index As Short, ByVal vData As String)
        Select Case index
            Case 0
                Circle0Angle = vData
            Case Else
                MsgBox(oResManager.GetString("TheStepIndex") & index & oResManager.GetString("ForWritingAngleIsNotAValidIndex"), MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, "MDTools")
        End Select
    End Sub

    ''' <summary>
    ''' Port numbering starts at 1 here. Only index 1 is valid; any other index shows a message and
    ''' returns Nothing.
    ''' </summary>
    Public Function GetPortNetName(ByVal index As Short) As String

        Select Case index
            Case 1
                GetPortNetName = Port1NetName
            Case Else
                MsgBox(oResManager.GetString("TheStepIndex") & index & oResManager.GetString("ForReadingPortNetnameIsNotAValidIndex"), MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, "MDTools")
                Exit Function
        End Select

    End Function

    Public Sub SetPortNetName(ByVal index As Short, ByVal vData As String)
        Select Case index
            Case 1
                Port1NetName = vData
            Case Else
                MsgBox(oResManager.GetString("TheStepIndex") & index & oResManager.GetString("ForWritingPortNetnameIsNotAValidIndex"), MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, "MDTools")
        End Select
    End Sub

    ''' <summary>
    ''' The CavityCenterData attribute holds "x;y;z". Each part is converted with CDbl, which
    ''' follows the current culture, and the three numbers become a MathPoint in model coordinates.
    ''' </summary>
    Public Function CavityCenterModelCord(ByRef oPoint As MathPoint) As Boolean
        On Error Resume Next
        If IsVirtual Then
            If VirtualUnderCutData.CavityCenterModelCord(oPoint) = True Then
                CavityCenterModelCord = True
            End If
            Exit Function
        End If

        Dim sVarName As String
        oAttParam = oAttset.GetParameter("CavityCenterData")
        sVarName = Trim(oAttParam.GetStringValue)

        Dim vCoord As Object
        vCoord = Split(sVarName, ";")
        Dim dcoord(2) As Double
        dcoord(0) = CDbl(vCoord(0))
        dcoord(1) = CDbl(vCoord(1))
        dcoord(2) = CDbl(vCoord(2))
        oPoint = swMathUtil.CreatePoint(dcoord)

        CavityCenterModelCord = True
        If Err.Number <> 0 Then
            Err.Clear()
        End If

    End Function

    ''' <summary>
    ''' Same "x;y;z" parsing as CavityCenterModelCord, applied to CavityAxisData, but the result is
    ''' built as a MathVector.
    ''' </summary>
    Public Function CavityAxis(ByRef oPoint As MathVector) As Boolean
        On Error Resume Next

        If IsVirtual Then
            If VirtualUnderCutData.CavityAxis(oPoint) = True Then
                CavityAxis = True
            End If
            Exit Function
        End If

        Dim sVarName As String
        oAttParam = oAttset.GetParameter("CavityAxisData")
        sVarName = Trim(oAttParam.GetStringValue)

        Dim vCoord As Object
        vCoord = Split(sVarName, ";")
        Dim dcoord(2) As Double
        dcoord(0) = CDbl(vCoord(0))
        dcoord(1) = CDbl(vCoord(1))
        dcoord(2) = CDbl(vCoord(2))
        oPoint = swMathUtil.CreateVector(dcoord)
        CavityAxis = True
        If Err.Number <> 0 Then
            Err.Clear()
        End If
    End Function

    ''' <summary>
    ''' Finds the face the cavity is placed on from the selection sketch's reference entity. If that
    ''' entity is a face it is returned directly. If it is a reference plane, or the query throws,
    ''' GetFaceFromParentCavitySketch supplies the face. Without a selection sketch it shows a
    ''' message and returns False.
    ''' </summary>
    Public Function GetCavityFace(ByRef oface As Face2) As Boolean
        If IsVirtual Then
            If VirtualUnderCutData.GetCavityFace(oface) = True Then
                GetCavityFace = True
            End If
            Exit Function
        End If

        Dim oSel As Sketch
        If GetSelectionSketch(oSel) = True Then
            GetCavityFace = True
        Else
            GetCavityFace = False
            MsgBox(oResManager.GetString("FaceNotFound"), MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "MDTools")
            Exit Function
        End If
        ' The flag is raised before the reference-entity queries and lowered after the Try block,
        ' so it reads True only while they run.
        ToIgnoreSelectionNotify = True
        Try
            ' The reference entity is fetched twice: once for the type test and once for the
            ' assignment.
            If TypeOf oSel.GetReferenceEntity(swSelectType_e.swSelFACES) Is Face2 Then
                oface = oSel.GetReferenceEntity(swSelectType_e.swSelFACES)
            ElseIf TypeOf oSel.GetReferenceEntity(219) Is SolidWorks.Interop.sldworks.RefPlane Then
                oface = GetFaceFromParentCavitySketch(oSel)
            End If
        Catch ex As Exception
            ' Any exception from the reference-entity queries falls back to the parent-sketch
            ' lookup, which provides the face in the same way as the reference-plane case.
            oface = GetFaceFromParentCavitySketch(oSel)
        End Try
        ToIgnoreSelectionNotify = False
        oSel = Nothing
    End Function

    ''' <summary>
    ''' Select2 with Append True adds the feature to the existing selection under the given mark and
    ''' returns its success flag.
    ''' </summary>
    Public Function SelectCavity(Optional ByVal Mark As Integer = 0) As Boolean
        Dim bRet As Boolean
        bRet = oCavity.Select2(True, Mark)
        SelectCavity = bRet
    End Function

    ''' <summary>
    ''' Works backwards from a selection sketch to its undercut feature. It reads the REFFEATUREID
    ''' from the sketch's first attribute subfeature, finds a ProfileFeature child with the same ID,
    ''' and passes that to GetUnderCutFromSketch. Any missing piece ends the search with Nothing.
    ''' </summary>
    Public Function GetCavityFromSelectionSketch(ByRef oSketch As Sketch) As Feature
        If oSketch Is Nothing Then Exit Function
        Dim oUnderCutfeat As Feature
        oUnderCutfeat = oSketch
        '2. Loop through the sketch's subfeature searching for an attribute Cavity-ID
        oUnderCutfeat = oUnderCutfeat.GetFirstSubFeature
        If oUnderCutfeat Is Nothing Then Exit Function
        If oUnderCutfeat.GetTypeName = "Attribute" Then
            Dim oAtt As Attribute
            Dim oParameter As Parameter
            Dim oCavitySketch As Sketch
            oAtt = oUnderCutfeat.GetSpecificFeature2
            If oAtt Is Nothing Then Exit Function
            oParameter = oAtt.GetParameter("REFFEATUREID")
            oAtt = Nothing
            If oParameter Is Nothing Then Exit Function
            Dim sRefID As String = oParameter.GetStringValue
            oParameter = Nothing
            '3. Get the parent sketch object
            '3.1 Loop through the sketch's parent feature searching for a feature Sun-Cavity-###
            If Not Left(oUnderCutfeat.Name, 9) = "Cavity-ID" And Not Left(oUnderCutfeat.Name, 21) = "FOOTPRINTREFFEATUREID" Then
                GetCavityFromSelectionSketch = Nothing
                Exit Function
            End If
            oUnderCutfeat = oSketch
            Dim vParentArray As Object
            ' Despite the variable name, these are the selection sketch's children. The loop stops
            ' at the first ProfileFeature whose attribute carries the same REFFEATUREID.
            vParentArray = oUnderCutfeat.GetChildren
            Dim bNotFound As Boolean = True
            If IsNothing(vParentArray) = False Then
                bNotFound = True
                Dim count As Short = LBound(vParentArray)
                Do While count <= UBound(vParentArray) And bNotFound

                    oUnderCutfeat = vParentArray(count)
                    If oUnderCutfeat.GetTypeName = "ProfileFeature" Then
                        Dim oUnderCutAttFeat As Feature
                        oUnderCutAttFeat = oUnderCutfeat.GetFirstSubFeature
                        If Not oUnderCutAttFeat Is Nothing Then
                            If oUnderCutAttFeat.GetTypeName = "Attribute" Then
                                oAtt = oUnderCutAttFeat.GetSpecificFeature2
                                If oAtt Is Nothing = False Then
                                    oParameter = oAtt.GetParameter("REFFEATUREID")
                                    If oParameter Is Nothing = False Then
                                        If oParameter.GetStringValue = sRefID Then
                                            oCavitySketch = oUnderCutfeat.GetSpecificFeature2
                                            bNotFound = False

                                        End If

                                        oParameter = Nothing
                                    End If
                                End If
                                oAtt = Nothing
                            End If
                        End If
                        oUnderCutAttFeat = Nothing
                    End If
                    count += 1
                Loop
            End If
            If bNotFound = False Then
                GetCavityFromSelectionSketch = GetUnderCutFromSketch(oCavitySketch)
            Else
                GetCavityFromSelectionSketch = Nothing
            End If
            oAtt = Nothing

        End If
    End Function

    ''' <summary>
    ''' Scans the sketch's children for RevCut features whose second subfeature is an Attribute. The
    ''' loop keeps going after a match, so the last passing RevCut is returned. A RevCut that fails
    ''' the subfeature checks ends the function at once, returning any match found before it.
    ''' </summary>
    Private Function GetUnderCutFromSketch(ByRef oSketch As Sketch) As Feature
        Dim oUnderCutfeat As Feature
        Dim oUnderCutAttFeat As Feature
        Dim oAtt As Attribute


        '3.2 Get the first child of the feature searching for the undercut

        oUnderCutfeat = oSketch
        Dim vChildArray As Object
        vChildArray = oUnderCutfeat.GetChildren


        If IsNothing(vChildArray) = False Then
            For count As Short = LBound(vChildArray) To UBound(vChildArray)
                oUnderCutfeat = vChildArray(count)
                If oUnderCutfeat.GetTypeName = "RevCut" Then
                    oUnderCutAttFeat = oUnderCutfeat.GetFirstSubFeature
                    oUnderCutAttFeat = oUnderCutAttFeat.GetNextSubFeature
                    If oUnderCutAttFeat Is Nothing Then Exit Function
                    If oUnderCutAttFeat.GetTypeName <> "Attribute" Then Exit Function
                    oAtt = oUnderCutAttFeat.GetSpecificFeature2
                    oUnderCutAttFeat = Nothing
                    If oAtt Is Nothing Then Exit Function
                    GetUnderCutFromSketch = oUnderCutfeat
                End If
            Next
        End If
        oUnderCutfeat = Nothing
        oUnderCutAttFeat = Nothing
        oAtt = Nothing
    End Function

    ''' <summary>
    ''' In virtual mode the existing virtual data is passed on. Otherwise a new CavityData is built
    ''' from the same feature and document on each call and handed to SetMachinInfoInPart with the
    ''' grid.
    ''' </summary>
    Public Sub SetMachiningInfoInPart(ByRef oDataGridView As Windows.Forms.DataGridView)
        If IsVirtual = True Then
            SetMachinInfoInPart(VirtualUnderCutData, oDataGridView)
        Else
            Dim oCavityData As New classes.CavityData(oApp, oCavity, oPartDoc, LengthUnit)
            SetMachinInfoInPart(oCavityData, oDataGridView)
        End If
    End Sub

End Class
