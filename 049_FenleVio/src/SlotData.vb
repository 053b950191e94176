' Wraps one slot cavity feature of a SolidWorks part and exposes its stored data as properties.
' Each value is read lazily from the Attribute sub-feature under the cavity and cached in an mvar
' field. The constructor must run first. It chooses virtual mode, where the properties forward to
' a CavityData object, or direct mode, where it finds the cavity sketch and attribute set and
' records success in IsPopulated, which PrepareCavityForRead reports. Dimension-backed values such
' as diameter, depth and angle store "dimensionName;text" in the attribute and read or write that
' model dimension, converting with LengthUnit. Face and sketch queries go through GetSlotSketch,
' which searches the cavity's parent features for the tagged slot sketch.
Imports System.Runtime.InteropServices
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports VestLocalization
Imports VESTReadCavityData985.Extensions.classes
Imports VESTReadCavityData985.Extensions

<ProgId("SlotData_NET.SlotData")>
Partial Public Class SlotData

#Region "Variables"

   ''' <summary>
   ''' Cache fields for the attribute values. For string fields an empty string means "not read
   ''' yet", so a getter goes back to the attribute or virtual data whenever its cache is still
   ''' empty.
   ''' </summary>
   Dim mvarCavityName As String
   Dim mvarCavityType As String
   Dim mvarMachineOperation1 As String
   Dim mvarMachineTool1 As String
   Dim mvarMachineDia1 As String
   Dim mvarMachineDepth1 As String
   Dim mvarFootPrintOEMName As String
   ''' <summary>
   ''' Tri-state flags: Class_Initialize_Renamed sets them to 2, meaning "not read yet". After a
   ''' read they hold the attribute's numeric value, and 0 means False while anything else means
   ''' True.
   ''' </summary>
   Dim mvarIsDimensionedFromThisCav As Int16
   Dim mvarIsSunCavity As Int16
   Dim mvarIsFootPrint As Int16
   Dim mvarIsConstrained As Int16
   Dim mvarIsActiveCavity As Boolean
   Dim mvarPortApplicationName As String
   Dim mvarCircle0Dia As String
   Dim mvarCircle0Depth As String
   Dim mvarCircle0Angle As String
   Dim mvarXcord As String
   Dim mvarYcord As String
   Dim mvarZcord As String
   Dim mvarNumberofPorts As Single
   Dim mvarCavityID As String
   Dim mvarCavityVersion As String
   Dim mvarSoftwareVersion As String
   Dim mvarAngleAlpha As String
   Dim mvarPort1NetName As String
   Dim mvarFaceLocation As String
   Dim mvarCavityIDMachining As String
   Dim mvarToolChartOperation1 As String
   Dim mvarToolChartDepth1 As String
   Dim mvarToolChartDia1 As String
   Dim mvarToolChartTool1 As String
   Dim mvarConstrainedWithCavity As String
   Dim mvarConstrainedWithFaces As String
   Dim mvarOffsetDistance As String
   Dim mvarComponentID As String
   ''' <summary>
   ''' Unit that the dimension getters and setters pass to oUtil when converting between the model's
   ''' internal values and the user-facing numbers. The constructor overwrites the mm default set in
   ''' Class_Initialize_Renamed.
   ''' </summary>
   Private LengthUnit As swLengthUnit_e
   Dim AngleUnit As Integer
   Dim bRet As Boolean

   Dim oApp As SldWorks
   Dim oPartDoc As ModelDoc2
   Dim swMathUtil As MathUtility
   ''' <summary>
   ''' Attribute instance found as the cavity's second sub-feature. Every direct-mode property reads
   ''' and writes its named parameters here, so it must be set before any property is used outside
   ''' virtual mode.
   ''' </summary>
   Dim oAttset As SolidWorks.Interop.sldworks.Attribute
   Dim oAttParam As Parameter

   ''' <summary>
   ''' The slot feature this object wraps. oCavitySketch is its first sub-feature, and the dimension
   ''' parameters named in the attribute are looked up on one of these two.
   ''' </summary>
   Dim oCavity As Feature
   Dim oCavitySketch As Sketch
   Dim oCavityOffsetSketch As Sketch
   Dim oFootprintParentCavity As Feature
   ''' <summary>
   ''' True only when the constructor found the data it needs: the virtual CavityData prepared, or
   ''' the attribute sub-feature located. PrepareCavityForRead returns it.
   ''' </summary>
   Dim IsPopulated As Boolean = False

   Dim oResManager As New ResManager

   ''' <summary>
   ''' Decided once in the constructor. When True every property forwards to VirtualSlotData and
   ''' never touches oAttset or the model dimensions.
   ''' </summary>
   Dim IsVirtual As Boolean = False
   Dim oUtil As Utility
   Dim VirtualSlotData As CavityData

#End Region


#Region "Properties"

   ''' <summary>
   ''' Reads the flag once and then serves the cached value. In virtual mode each call returns the
   ''' delegate's value without caching it.
   ''' </summary>
   Public ReadOnly Property IsDimensionedFromThisCav() As Boolean
      Get
         On Error Resume Next
         If mvarIsDimensionedFromThisCav = 2 Then

            If IsVirtual Then
               Return VirtualSlotData.IsDimensionedFromThisCav
            End If
            ' On Error Resume Next means a missing parameter leaves the field at 2. The non-zero
            ' test below then reports True.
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
   ''' Trimmed text read once from the attribute. Because the setter stores a blank as a single
   ''' space, Trim turns it back into "" on read.
   ''' </summary>
   Public Property CavityIDMachining() As String
      Get
         On Error Resume Next
         If mvarCavityIDMachining = "" Then
            If IsVirtual Then
               mvarCavityIDMachining = Trim(VirtualSlotData.CavityIDMachining)
               Return mvarCavityIDMachining
            End If
            oAttParam = oAttset.GetParameter("CavityIDMachining")
            mvarCavityIDMachining = Trim(oAttParam.GetStringValue)
            If Err.Number <> 0 Then
               Err.Clear()
            End If
            ' Inside a Get, assigning to the property name sets the return value; it does not call
            ' the setter.
            CavityIDMachining = mvarCavityIDMachining
            oAttParam = Nothing
         Else
            Return mvarCavityIDMachining
         End If
      End Get
      Set(ByVal Value As String)
         ' Keeps the cache and the stored attribute in step. An empty value is written as " "
         ' because the attribute is given a non-empty string.
         On Error Resume Next
         Value = Trim(Value)
         mvarCavityIDMachining = Value
         If IsVirtual Then
            VirtualSlotData.CavityIDMachining = mvarCavityIDMachining
            Exit Property
         End If
         oAttParam = oAttset.GetParameter("CavityIDMachining")
         bRet = oAttParam.SetStringValue2(IIf(Value = "", " ", Value), 2, "")
         If Err.Number <> 0 Then
            Err.Clear()
         End If
         oAttParam = Nothing
      End Set
   End Property

   ''' <summary>
   ''' Derives a one-letter face code from the normal of the face the slot sits on. Each code is
   ''' tied to one principal axis direction, with a 1e-6 tolerance so small numeric noise in the
   ''' normal still matches.
   ''' </summary>
   Public ReadOnly Property FaceLocation() As String
      Get

         'This is done to remove tolerance
         Dim oFace As Face2

         If mvarFaceLocation = "" Then

            If GetCavityFace(oFace) Then
               Dim SlotFaceNormal As Object
               SlotFaceNormal = oFace.Normal
               oFace = Nothing
               ' Components are checked in order: X, then Y, then Z. For example, a normal of (0,
               ' 0, -1) fails the X and Y tests and matches Z = -1, giving "F". A normal of (0.7,
               ' 0.7, 0) matches none of them and gives "".
               If System.Math.Abs(SlotFaceNormal(0) - 1) < 0.000001 Then
                  'Right
                  mvarFaceLocation = "E"
               ElseIf System.Math.Abs(SlotFaceNormal(0) - (-1)) < 0.000001 Then
                  'Left
                  mvarFaceLocation = "D"

               ElseIf System.Math.Abs(SlotFaceNormal(1) - 1) < 0.000001 Then
                  'Front
                  mvarFaceLocation = "A"
               ElseIf System.Math.Abs(SlotFaceNormal(1) - (-1)) < 0.000001 Then
                  'Back
                  mvarFaceLocation = "C"
               ElseIf System.Math.Abs(SlotFaceNormal(2) - 1) < 0.000001 Then
                  'Top
                  mvarFaceLocation = "B"
               ElseIf System.Math.Abs(SlotFaceNormal(2) - (-1)) < 0.000001 Then
                  'Bottom
                  mvarFaceLocation = "F"
               Else
                  ' An empty result leaves the cache unset, so the normal is evaluated again on
                  ' the next call.
                  mvarFaceLocation = ""
               End If
               Return mvarFaceLocation

            Else
               ' GetCavityFace has already shown its own "FaceNotFound" message when the sketch is
               ' missing, so the user can see two messages. The property then returns Nothing.
               MsgBox(oResManager.GetString("ForThisCavityTheFacelocationIsNotImplemented"), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "MDTools")

            End If
         Else
            Return mvarFaceLocation
         End If
         oFace = Nothing
      End Get
   End Property

   ''' <summary>
   ''' Same cache-then-attribute pattern as CavityIDMachining, for the single port net name.
   ''' GetPortNetName and SetPortNetName reach it through index 1.
   ''' </summary>
   Public Property Port1NetName() As String
      Get
         On Error Resume Next
         If mvarPort1NetName = "" Then
            If IsVirtual Then
               mvarPort1NetName = Trim(VirtualSlotData.Port1NetName)
               Return mvarPort1NetName
            End If
            oAttParam = oAttset.GetParameter("Port1NetName")

            mvarPort1NetName = Trim(oAttParam.GetStringValue)
            If Err.Number <> 0 Then
               Err.Clear()
            End If

            Port1NetName = mvarPort1NetName
            oAttParam = Nothing

         Else
            Return mvarPort1NetName
         End If


      End Get

      Set(ByVal Value As String)
         mvarPort1NetName = Trim(Value)
         On Error Resume Next

         If IsVirtual Then
            VirtualSlotData.Port1NetName = mvarPort1NetName
            Exit Property
         End If

         oAttParam = oAttset.GetParameter("Port1NetName")

         bRet = oAttParam.SetStringValue2(IIf(mvarPort1NetName = "", " ", mvarPort1NetName), 2, "")

         If Err.Number <> 0 Then
            Err.Clear()
         End If
         oAttParam = Nothing

      End Set


   End Property

   ''' <summary>
   ''' The attribute holds "dimensionName;..." and only the part before the first ';' is used. The
   ''' alpha value comes from that dimension on the slot sketch, converted to degrees. The result is
   ''' then formatted with the current decimal separator.
   ''' </summary>
   Public Property AngleAlpha() As String
      Get

         On Error Resume Next


         Dim oSketch As Sketch
         If mvarAngleAlpha = "" Then

            If IsVirtual Then
               mvarAngleAlpha = VirtualSlotData.AngleAlpha
               AngleAlpha = mvarAngleAlpha
               AngleAlpha = ConvertToCurrentDecimalSeperator(AngleAlpha)
               Exit Property
            End If

            oAttParam = oAttset.GetParameter("AngleAlpha")
            Dim strSlotAngleParameter As String

            strSlotAngleParameter = Trim(oAttParam.GetStringValue)
            ' Split on a string with no ';' returns the whole string, so a bare dimension name
            ' also works here.
            strSlotAngleParameter = Split(strSlotAngleParameter, ";")(0)
            If Err.Number <> 0 Then
               Err.Clear()
            End If

            If strSlotAngleParameter <> "" Then

               If GetSlotSketch(oSketch) Then
                  Dim oAlphaAngleDim As Dimension
                  Dim SlotFeature As SolidWorks.Interop.sldworks.Feature
                  ' The sketch COM object is used through its Feature interface so that the named
                  ' dimension can be fetched with Parameter.
                  SlotFeature = oSketch
                  oAlphaAngleDim = SlotFeature.Parameter(strSlotAngleParameter)

                  Dim AlphaAngleDimValue As Object
                  AlphaAngleDimValue = oAlphaAngleDim.GetSystemValue3(swInConfigurationOpts_e.swThisConfiguration, "")
                  mvarAngleAlpha = oUtil.GetValueFromInternalUnitAngle(AlphaAngleDimValue(0), swAngleUnit_e.swDEGREES)

               End If

            Else
               ' No dimension name in the attribute means no alpha dimension, so the angle reads
               ' as 0.
               mvarAngleAlpha = 0


            End If

            AngleAlpha = mvarAngleAlpha
         Else
            AngleAlpha = mvarAngleAlpha
         End If

         AngleAlpha = ConvertToCurrentDecimalSeperator(AngleAlpha)

      End Get

      Set(ByVal Value As String)
         ' A blank value is treated as 0. Any other value must be numeric, or the user sees a
         ' message and nothing is stored.
         Dim oSketch As Sketch
         On Error Resume Next

         If Trim(Value) = "" Then
            mvarAngleAlpha = 0     'Set alpha angle as 90 degrees to Z axis.
         Else
            If Not IsNumeric(Value) Then
               MsgBox(oResManager.GetString("TheAlphaAngleShouldBeNumeric"), MsgBoxStyle.Information, oResManager.GetString("CavityData"))
               Exit Property
            End If
            mvarAngleAlpha = Trim(Value)
         End If

         ' In virtual mode only the delegate is updated. In direct mode the value goes into the
         ' sketch dimension instead of the attribute text.
         If IsVirtual Then
            VirtualSlotData.AngleAlpha = mvarAngleAlpha
            Exit Property
         End If


         oAttParam = oAttset.GetParameter("AngleAlpha")

         Dim strSlotAngleParameter As String
         Dim oAlphaAngleDim As Dimension
         Dim SlotFeature As SolidWorks.Interop.sldworks.Feature
         strSlotAngleParameter = Trim(oAttParam.GetStringValue)
         strSlotAngleParameter = Split(strSlotAngleParameter, ";")(0)
         If Err.Number <> 0 Then
            Err.Clear()
         End If

         If strSlotAngleParameter <> "" Then

            If GetSlotSketch(oSketch) Then
               SlotFeature = oSketch
               oAlphaAngleDim = SlotFeature.Parameter(strSlotAngleParameter)
               ' The dimension receives alpha + 90 degrees; for example, an alpha of 15 writes 105
               ' degrees. SetSystemValue3 returns a status code, and any non-zero status counts as
               ' True here, so the failure message shows for every status other than zero.
               If oAlphaAngleDim.SetSystemValue3(oUtil.ChangeValueInInternalUnitAngle(mvarAngleAlpha + 90, swAngleUnit_e.swDEGREES), swInConfigurationOpts_e.swThisConfiguration, "") Then
                  MsgBox(oResManager.GetString("UnableToAssignTheAlphaAngle"), MsgBoxStyle.Critical, oResManager.GetString("CavityData"))
                  Exit Property
               End If
            End If
         Else
            ' Without a dimension name there is nothing in the model to drive, so the setter stops
            ' after telling the user.
            MsgBox(oResManager.GetString("UnableToAssignTheAlphaAngleBecauseTheCorrespondingParameterIsNotAvailable"), MsgBoxStyle.Critical, oResManager.GetString("CavityData"))
            Exit Property
         End If
         oSketch = Nothing
         oAlphaAngleDim = Nothing
         SlotFeature = Nothing
      End Set
   End Property

   ''' <summary>
   ''' Plain cached string stored in the attribute. A blank is written as " " and trimmed back to ""
   ''' when read.
   ''' </summary>
   Public Property SoftwareVersion() As String
      Get
         On Error Resume Next
         If mvarSoftwareVersion = "" Then
            If IsVirtual Then
               mvarSoftwareVersion = VirtualSlotData.SoftwareVersion
               Return mvarSoftwareVersion
            End If
            oAttParam = oAttset.GetParameter("SoftwareVersion")

            mvarSoftwareVersion = Trim(oAttParam.GetStringValue)
            If Err.Number <> 0 Then
               Err.Clear()
            End If

            SoftwareVersion = mvarSoftwareVersion
            oAttParam = Nothing

         Else
            Return mvarSoftwareVersion
         End If

      End Get
      Set(ByVal Value As String)
         On Error Resume Next
         mvarSoftwareVersion = Trim(Value)
         If IsVirtual Then
            VirtualSlotData.SoftwareVersion = mvarSoftwareVersion
            Exit Property
         End If
         oAttParam = oAttset.GetParameter("SoftwareVersion")
         bRet = oAttParam.SetStringValue2(IIf(mvarSoftwareVersion = "", " ", mvarSoftwareVersion), 2, "")
         If Err.Number <> 0 Then
            Err.Clear()
         End If
         oAttParam = Nothing

      End Set
   End Property
   ''' <summary>
   ''' Same pattern as SoftwareVersion: trimmed on write, blank stored as a single space, cache
   ''' filled on the first successful read.
   ''' </summary>
   Public Property CavityVersion() As String
      Get
         On Error Resume Next
         If mvarCavityVersion = "" Then
            If IsVirtual Then
               mvarCavityVersion = Trim(VirtualSlotData.CavityVersion)
               Return mvarCavityVersion
            End If
            oAttParam = oAttset.GetParameter("CavityVersion")
            mvarCavityVersion = Trim(oAttParam.GetStringValue)
            If Err.Number <> 0 Then
               Err.Clear()
            End If
            CavityVersion = mvarCavityVersion
            oAttParam = Nothing
         Else
            Return mvarCavityVersion
         End If

      End Get
      Set(ByVal Value As String)
         On Error Resume Next
         mvarCavityVersion = Trim(Value)
         If IsVirtual Then
            VirtualSlotData.CavityVersion = mvarCavityVersion
            Exit Property
         End If
         oAttParam = oAttset.GetParameter("CavityVersion")

         bRet = oAttParam.SetStringValue2(IIf(mvarCavityVersion = "", " ", mvarCavityVersion), 2, "")


         If Err.Number <> 0 Then
            Err.Clear()
         End If
         oAttParam = Nothing
      End Set
   End Property

   ''' <summary>
   ''' Read-only. The value is also used by GetSlotSketch to match the slot sketch's REFFEATUREID
   ''' parameter, so it must be readable before a sketch search.
   ''' </summary>
   Public ReadOnly Property CavityID() As String
      Get
         On Error Resume Next
         If mvarCavityID = "" Then
            If IsVirtual Then
               mvarCavityID = Trim(VirtualSlotData.CavityID)
               Return mvarCavityID
            End If
            oAttParam = oAttset.GetParameter("CavityID")
            mvarCavityID = Trim(oAttParam.GetStringValue)
            If Err.Number <> 0 Then
               Err.Clear()
            End If
            CavityID = mvarCavityID
            oAttParam = Nothing
         Else
            Return mvarCavityID
         End If
      End Get
   End Property
   ''' <summary>
   ''' The attribute "CircleAngle0" holds "dimensionName;text", for example "D3@Sketch1;30". The
   ''' text after ';' is kept when the model dimension still matches it within 0.0001. Otherwise the
   ''' live model value, converted with LengthUnit, replaces it.
   ''' </summary>
   Public Property Circle0Angle() As String
      Get

         If mvarCircle0Angle = "" Then
            If IsVirtual Then
               mvarCircle0Angle = Trim(VirtualSlotData.Circle0Angle)
               Circle0Angle = mvarCircle0Angle
               Circle0Angle = ConvertToCurrentDecimalSeperator(Circle0Angle)

               Exit Property
            End If
            oAttParam = oAttset.GetParameter("CircleAngle0")
            Dim strCircleAngleParameter As String = Trim(oAttParam.GetStringValue)
            Dim Index As Int16
            Dim strInt As String

            If Not strCircleAngleParameter = "" Then
               If Len(strCircleAngleParameter) > 1 Then

                  ' Index is the position of the first ';'. Right keeps everything after it and
                  ' Left keeps everything before it.
                  Index = InStr(1, strCircleAngleParameter, ";")
                  strInt = Right(strCircleAngleParameter, Len(strCircleAngleParameter) - Index)
                  strCircleAngleParameter = Left(strCircleAngleParameter, Index - 1)

                  If strCircleAngleParameter <> "" Then
                     Dim oData As Object
                     oData = CType(CType(oCavitySketch, Feature).Parameter(strCircleAngleParameter), Dimension).GetSystemValue3(swInConfigurationOpts_e.swThisConfiguration, "")
                     ' The stored text goes through oUtil.EvaluateCircleDia before the comparison.
                     ' For example, stored "30" with a model value of 30 keeps "30", while a model
                     ' value of 32 makes the getter return 32.
                     If (Math.Abs(oUtil.GetValueFromInternalUnit(oData(0), LengthUnit) - oUtil.EvaluateCircleDia(strInt)) > 0.0001) Then
                        mvarCircle0Angle = oUtil.GetValueFromInternalUnit(oData(0), LengthUnit)
                     Else
                        mvarCircle0Angle = strInt
                     End If
                  End If
               End If
            End If
         End If
         Circle0Angle = mvarCircle0Angle
         Circle0Angle = ConvertToCurrentDecimalSeperator(Circle0Angle)

      End Get
      Set(ByVal Value As String)

         ' In virtual mode the raw value is stored without trimming or validation.
         If IsVirtual Then
            mvarCircle0Angle = Value
            VirtualSlotData.Circle0Angle = Value
            Exit Property
         End If

         oAttParam = oAttset.GetParameter("CircleAngle0")
         Dim strCircleAngleParameter As String = Trim(oAttParam.GetStringValue)
         Dim Index As Int32

         If Not strCircleAngleParameter = "" Then
            If Len(strCircleAngleParameter) > 1 Then
               ' A value of 0 (string compared numerically) changes nothing: neither the dimension
               ' nor the attribute is touched.
               If Value <> 0 Then
                  Index = InStr(1, strCircleAngleParameter, ";")
                  strCircleAngleParameter = Left(strCircleAngleParameter, Index - 1)
                  mvarCircle0Angle = Value
                  If Not strCircleAngleParameter = "" Then
                     ' Drives the named dimension on the cavity sketch. A non-zero status from
                     ' SetSystemValue3 stops the setter before the attribute text is rewritten.
                     If CType(CType(oCavitySketch, Feature).Parameter(strCircleAngleParameter), Dimension).SetSystemValue3(oUtil.ChangeValueInInternalUnit(Value, LengthUnit), swInConfigurationOpts_e.swThisConfiguration, "") Then
                        MsgBox(oResManager.GetString("ErrorInSettingAngularDimensionValue"), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "MDTools")
                        Exit Property
                     End If
                  End If
                  oAttParam = oAttset.GetParameter("CircleAngle0")
                  ' Rewrites the attribute as "dimensionName;value" so that the next read can
                  ' compare the stored text with the model.
                  bRet = oAttParam.SetStringValue2(strCircleAngleParameter & ";" & Trim(Value), 2, "")
               End If

            Else
               ' Reached when the attribute holds a single character, which cannot be "name;text".
               ' The user is told only when a non-zero value was requested.
               If Not Trim(Value) = "" Then
                  If Value <> 0 Then
                     MsgBox(oResManager.GetString("DimensionNameIsNotCorrect"), MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "MDTools")
                  End If
               End If
            End If
         End If

      End Set
   End Property

   ''' <summary>
   ''' Same "dimensionName;text" scheme as Circle0Angle, but the depth dimension is looked up on the
   ''' cavity feature itself rather than its sketch.
   ''' </summary>
   Public Property Circle0Depth() As String
      Get
         If mvarCircle0Depth = "" Then
            If IsVirtual Then
               mvarCircle0Depth = Trim(VirtualSlotData.Circle0Depth)
               Circle0Depth = mvarCircle0Depth
               Circle0Depth = ConvertToCurrentDecimalSeperator(Circle0Depth)
               Exit Property
            End If
            oAttParam = oAttset.GetParameter("CircleDepth0")

            Dim Index As Int16
            Dim strInt As String

            Dim strCircleDepthParameter = Trim(oAttParam.GetStringValue)
            If Not strCircleDepthParameter = "" Then
               If Len(strCircleDepthParameter) > 1 Then
                  Index = InStr(1, strCircleDepthParameter, ";")
                  strInt = Right(strCircleDepthParameter, Len(strCircleDepthParameter) - Index)
                  strCircleDepthParameter = Left(strCircleDepthParameter, Index - 1)

                  If strCircleDepthParameter <> "" Then
                     Dim oData As Object
                     ' GetSystemValue3 returns one value per requested configuration. Only the
                     ' current configuration is asked for, so element 0 is used.
                     oData = CType(oCavity.Parameter(strCircleDepthParameter), Dimension).GetSystemValue3(swInConfigurationOpts_e.swThisConfiguration, "")
                     If (Math.Abs(oUtil.GetValueFromInternalUnit(oData(0), LengthUnit) - oUtil.EvaluateCircleDia(strInt)) > 0.0001) Then
                        mvarCircle0Depth = oUtil.GetValueFromInternalUnit(oData(0), LengthUnit)
                     Else
                        mvarCircle0Depth = strInt
                     End If
                  End If
               End If
            End If
         End If

         Circle0Depth = mvarCircle0Depth
         Circle0Depth = ConvertToCurrentDecimalSeperator(Circle0Depth)
         Exit Property

      End Get
      Set(ByVal Value As String)
         On Error GoTo L0
         ' Any error in this setter jumps to L0 and shows its description. A value of 0 is ignored
         ' before anything is read.
         If Value = 0 Then
            Exit Property
         End If

         If IsVirtual Then
            mvarCircle0Depth = Value
            VirtualSlotData.Circle0Depth = Value
            Exit Property
         End If

         oAttParam = oAttset.GetParameter("CircleDepth0")

         Dim strCircleDepthParameter As String = Trim(oAttParam.GetStringValue)

         Dim Index As Int32

         If Not strCircleDepthParameter = "" Then

            If Len(strCircleDepthParameter) > 1 Then
               Index = InStr(1, strCircleDepthParameter, ";")
               strCircleDepthParameter = Left(strCircleDepthParameter, Index - 1)
               mvarCircle0Depth = Value

               If Not strCircleDepthParameter = "" Then
                  ' The depth dimension receives the value converted from LengthUnit to internal
                  ' units. The attribute text is written afterwards only when this succeeds.
                  If CType(oCavity.Parameter(strCircleDepthParameter), Dimension).SetSystemValue3(oUtil.ChangeValueInInternalUnit(Value, LengthUnit), swInConfigurationOpts_e.swThisConfiguration, "") Then
                     MsgBox(oResManager.GetString("ErrorOccuredInEnteringSystemValue"), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "MDTools")
                     Exit Property
                  End If
               End If
               'Modified for inclusion of the dia and depth to one parameter(ErrorNo:1919 Date:26-Feb-2010)
               bRet = oAttParam.SetStringValue2(strCircleDepthParameter & ";" & Trim(Value), 2, "")
            End If
         End If
         Exit Property
' Error handler for the whole setter; it shows the runtime error text instead of raising it.
L0:      MsgBox(Err.Description, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "MDTools")
      End Set
   End Property

   ''' <summary>
   ''' Diameter read from the cavity sketch dimension named in "CircleDia0". Unlike the depth and
   ''' angle getters, a blank dimension name here shows a message and returns without a value.
   ''' </summary>
   Public Property Circle0Dia() As String
      Get

         If mvarCircle0Dia = "" Then
            If IsVirtual Then
               mvarCircle0Dia = Trim(VirtualSlotData.Circle0Dia)
               Circle0Dia = mvarCircle0Dia
               Circle0Dia = ConvertToCurrentDecimalSeperator(Circle0Dia)
               Exit Property
            End If
            oAttParam = oAttset.GetParameter("CircleDia0")
            Dim strCircleDiaParameter As String = Trim(oAttParam.GetStringValue)
            Dim strInt As String
            Dim Index As Int16
            If Not strCircleDiaParameter = "" Then
               If Len(strCircleDiaParameter) > 1 Then
                  Index = InStr(1, strCircleDiaParameter, ";")
                  strInt = Right(strCircleDiaParameter, Len(strCircleDiaParameter) - Index)
                  strCircleDiaParameter = Left(strCircleDiaParameter, Index - 1)

                  If strCircleDiaParameter <> "" Then
                     Dim oData As Object
                     oData = CType(CType(oCavitySketch, Feature).Parameter(strCircleDiaParameter), Dimension).GetSystemValue3(swInConfigurationOpts_e.swThisConfiguration, "")
                     ' When the model still equals the evaluated stored text within 0.0001, the
                     ' stored text is returned as written. For example, stored "12.5" with a model
                     ' value of 12.5 returns "12.5"; a model value of 13 returns 13.
                     If (Math.Abs(oUtil.GetValueFromInternalUnit(oData(0), LengthUnit) - oUtil.EvaluateCircleDia(strInt)) < 0.0001) Then
                        mvarCircle0Dia = strInt
                     Else
                        mvarCircle0Dia = oUtil.GetValueFromInternalUnit(oData(0), LengthUnit)
                     End If

                  Else
                     MsgBox(oResManager.GetString("TheParameterForSlotDiaDoesNotExits"), MsgBoxStyle.Critical, "MDTools")
                     Exit Property
                  End If
               End If
            End If
         End If

         Circle0Dia = mvarCircle0Dia
         Circle0Dia = ConvertToCurrentDecimalSeperator(Circle0Dia)
         Exit Property
      End Get

      Set(ByVal Value As String)
         On Error GoTo L0
         If IsVirtual Then
            mvarCircle0Dia = Value
            VirtualSlotData.Circle0Dia = Value
            Exit Property
         End If
         oAttParam = oAttset.GetParameter("CircleDia0")

         Dim strCircleDiaParameter As String = Trim(oAttParam.GetStringValue)
         If strCircleDiaParameter = "" Then Exit Property

         If Len(strCircleDiaParameter) > 1 Then
            ' EvaluateCircleDia's result is used as a Boolean, so a value that evaluates to 0
            ' takes the "diameter can't be zero" branch.
            If oUtil.EvaluateCircleDia(Value) Then

               Dim Index As Int32
               Index = InStr(1, strCircleDiaParameter, ";")
               strCircleDiaParameter = Left(strCircleDiaParameter, Index - 1)

               mvarCircle0Dia = Value
               If Not strCircleDiaParameter = "" Then
                  ' The dimension receives the evaluated number, while the attribute keeps the raw
                  ' text the caller passed in, so the original expression survives the round trip.
                  If CType(CType(oCavitySketch, Feature).Parameter(strCircleDiaParameter), Dimension).SetSystemValue3(oUtil.ChangeValueInInternalUnit(oUtil.EvaluateCircleDia(Value), LengthUnit), swInConfigurationOpts_e.swThisConfiguration, "") Then
                     MsgBox(oResManager.GetString("ErrorOccuredInEnteringSystemValue"), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "MDTools")
                     Exit Property
                  End If
               End If
               'Modified for inclusion of the dia and depth to one parameter(ErrorNo:1919 Date:26-Feb-2010)
               bRet = oAttParam.SetStringValue2(strCircleDiaParameter & ";" & Trim(Value), 2, "")


            Else
               MsgBox(oResManager.GetString("TheDiaOfSlotCantBeZero"), MsgBoxStyle.Information, "MDTools")
               Exit Property

            End If
         Else
            ' A single-character attribute cannot hold a dimension name, so a non-zero diameter
            ' request is reported as a naming problem.
            If oUtil.EvaluateCircleDia(Value) Then

               MsgBox(oResManager.GetString("DimsensionNameIsNotCorrect"), MsgBoxStyle.Information, "MDTools")
               Exit Property
            End If
         End If
         Exit Property
L0:      MsgBox(Err.Description, MsgBoxStyle.Information, "MDTools")
      End Set
   End Property

   ''' <summary>
   ''' Cached, trimmed application name. ComponentID also uses it as the name suffix for footprint
   ''' cavities.
   ''' </summary>
   Public Property PortApplicationName() As String
      Get
         On Error Resume Next
         If mvarPortApplicationName = "" Then
            If IsVirtual Then
               mvarPortApplicationName = Trim(VirtualSlotData.PortApplicationName)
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
         Exit Property
      End Get
      Set(ByVal Value As String)
         On Error Resume Next
         mvarPortApplicationName = Trim(Value)
         If IsVirtual Then
            VirtualSlotData.PortApplicationName = mvarPortApplicationName
            Exit Property
         End If
         oAttParam = oAttset.GetParameter("PortApplicationName")
         bRet = oAttParam.SetStringValue2(IIf(mvarPortApplicationName = "", " ", mvarPortApplicationName), 2, "")
      End Set
   End Property

   ''' <summary>
   ''' Cached footprint flag. The constructor already reads it from the attribute, so this usually
   ''' returns the value loaded then.
   ''' </summary>
   Public ReadOnly Property IsFootPrint() As Boolean
      Get
         On Error Resume Next
         If mvarIsFootPrint = 2 Then

            If IsVirtual Then
               Return VirtualSlotData.IsFootPrint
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
         Exit Property
      End Get

   End Property
   ''' <summary>
   ''' Cached flag. The constructor also reads it, replacing the initial value of 2.
   ''' </summary>
   Public ReadOnly Property IsSunCavity() As Boolean
      Get
         On Error Resume Next
         If mvarIsSunCavity = 2 Then

            If IsVirtual Then
               Return VirtualSlotData.IsSunCavity
            End If

            oAttParam = oAttset.GetParameter("IsSunCavity")

            mvarIsSunCavity = (oAttParam.GetDoubleValue)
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

   ''' <summary>
   ''' Cached, trimmed text stored in the attribute, with a blank written as a single space.
   ''' </summary>
   Public Property FootPrintOEMName() As String
      Get
         On Error Resume Next
         If mvarFootPrintOEMName = "" Then
            If IsVirtual Then
               mvarFootPrintOEMName = Trim(VirtualSlotData.FootPrintOEMName)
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
         Exit Property
      End Get
      Set(ByVal Value As String)
         On Error Resume Next
         mvarFootPrintOEMName = Trim(Value)
         If IsVirtual Then
            VirtualSlotData.FootPrintOEMName = mvarFootPrintOEMName
            Exit Property
         End If


         oAttParam = oAttset.GetParameter("FootPrintOEMName")

         bRet = oAttParam.SetStringValue2(IIf(mvarFootPrintOEMName = "", " ", mvarFootPrintOEMName), 2, "")


      End Set
   End Property

   ''' <summary>
   ''' Cached cavity type. ComponentID uses it as the feature-name suffix for cavities that are not
   ''' footprints.
   ''' </summary>
   Public Property CavityType() As String
      Get
         On Error Resume Next
         If mvarCavityType = "" Then
            If IsVirtual Then
               mvarCavityType = Trim(VirtualSlotData.CavityType)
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
         Exit Property
      End Get
      Set(ByVal Value As String)
         On Error Resume Next
         mvarCavityType = Trim(Value)

         If IsVirtual Then
            VirtualSlotData.CavityType = mvarCavityType
            Exit Property
         End If
         oAttParam = oAttset.GetParameter("CavityType")

         bRet = oAttParam.SetStringValue2(IIf(mvarCavityType = "", " ", mvarCavityType), 2, "")
      End Set
   End Property
   ''' <summary>
   ''' Cached, trimmed cavity name stored in the attribute.
   ''' </summary>
   Public Property CavityName() As String
      Get
         On Error Resume Next
         If mvarCavityName = "" Then
            If IsVirtual Then
               mvarCavityName = Trim(VirtualSlotData.CavityName)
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
         Exit Property
      End Get
      Set(ByVal Value As String)
         On Error Resume Next
         mvarCavityName = Trim(Value)
         If IsVirtual Then
            VirtualSlotData.CavityName = mvarCavityName
            Exit Property
         End If

         oAttParam = oAttset.GetParameter("CavityName")

         bRet = oAttParam.SetStringValue2(IIf(mvarCavityName = "", " ", mvarCavityName), 2, "")

      End Set
   End Property
   ''' <summary>
   ''' Derived from the feature name rather than the attribute. A trailing "-suffix" is removed when
   ''' the suffix, compared through UCaseN, equals the cavity type (or the application name for a
   ''' footprint). For example, "BLK12-SLOT" with type "SLOT" gives "BLK12".
   ''' </summary>
   Public Property ComponentID() As String

      Get

         On Error Resume Next

         If mvarComponentID = "" Then

            If IsVirtual Then
               mvarComponentID = Trim(VirtualSlotData.ComponentID)
               ComponentID = mvarComponentID
               Exit Property
            End If

            mvarComponentID = oCavity.Name
            Dim arrStr() As String
            arrStr = Split(mvarComponentID, "-")

            If Not Me.IsFootPrint Then

               If UCaseN(arrStr(UBound(arrStr))) = UCaseN(Me.CavityType) Then
                  ' Removes the last segment and its '-' separator: the length of the segment plus
                  ' one character.
                  mvarComponentID = Left(mvarComponentID, Len(mvarComponentID) - (Len(arrStr(UBound(arrStr))) + 1))
               End If

            Else

               If UCaseN(arrStr(UBound(arrStr))) = UCaseN(Me.PortApplicationName) Then
                  mvarComponentID = Left(mvarComponentID, Len(mvarComponentID) - (Len(arrStr(UBound(arrStr))) + 1))
               End If

            End If

            If Err.Number <> 0 Then
               Err.Clear()
            End If
         End If

         ComponentID = mvarComponentID
         Exit Property

      End Get

      Set(ByVal Value As String)
         On Error Resume Next
         mvarComponentID = Trim(Value)

         If IsVirtual Then
            VirtualSlotData.ComponentID = mvarComponentID

         Else
            ' Renames the feature as id & "-" & suffix, the form the getter strips again. Rename
            ' errors are cleared, so a failed rename leaves only the cache changed.
            If Not Me.IsFootPrint Then
               oCavity.Name = mvarComponentID & "-" & Me.CavityType
               If Err.Number <> 0 Then Err.Clear()
            Else
               oCavity.Name = mvarComponentID & "-" & Me.PortApplicationName
               If Err.Number <> 0 Then Err.Clear()
            End If
         End If
      End Set
   End Property


   ''' <summary>
   ''' Active means not suppressed. Only the last element returned by IsSuppressed2 is checked, so
   ''' the result reflects the last name in GetConfigurationNames.
   ''' </summary>
   Public Property IsActiveCavity() As Boolean
      Get
         Dim vConfigurationNames As Object
         Dim vIsCavitysuppressed As Object
         vConfigurationNames = oPartDoc.GetConfigurationNames
         vIsCavitysuppressed = oCavity.IsSuppressed2(1, vConfigurationNames)

         If vIsCavitysuppressed(UBound(vIsCavitysuppressed)) <> True Then
            mvarIsActiveCavity = True
         Else
            mvarIsActiveCavity = False
         End If

         Return mvarIsActiveCavity

      End Get
      Set(ByVal Value As Boolean)
         Dim vConfigurationNames As Object
         Dim vIsCavitysuppressed As Object
         vConfigurationNames = oPartDoc.GetConfigurationNames
         vIsCavitysuppressed = oCavity.IsSuppressed2(1, vConfigurationNames)

         ' Suppression goes through the selection and oApp.ActiveDoc. The cavity's part therefore
         ' has to be the active document, and the cavity becomes the only selected item.
         If Not Value = True Then

            If vIsCavitysuppressed(UBound(vIsCavitysuppressed)) <> True Then

               oCavity.Select2(False, 0)
               oApp.ActiveDoc.EditSuppress2()

            End If

            mvarIsActiveCavity = False

         Else
            ' Double negative: this unsuppresses only when the last configuration currently
            ' reports the feature as suppressed.
            If Not vIsCavitysuppressed(UBound(vIsCavitysuppressed)) <> True Then
               oCavity.Select2(False, 0)
               oApp.ActiveDoc.EditUnsuppress2()
            End If

            mvarIsActiveCavity = True

         End If

      End Set

   End Property
#End Region


#Region "Functions"

   ''' <summary>
   ''' Finds the sketch tagged for this slot. It scans the cavity feature's parents for a
   ''' ProfileFeature whose first sub-feature is an attribute with REFFEATUREID equal to CavityID
   ''' and whose name starts with "SLOTSKETCHID". The scan stops at the first match and returns
   ''' False when none match.
   ''' </summary>
   Public Function GetSlotSketch(ByRef oSketch As Sketch) As Boolean
      ' A sketch already held in oCavityOffsetSketch is returned directly, with no search.
      If oCavityOffsetSketch Is Nothing Then

         Dim slotID As String
         slotID = CavityID

         Dim strName As String
         strName = "SLOTSKETCHID"
         Dim bFindSketch As Boolean
         Dim oParent As SolidWorks.Interop.sldworks.Feature
         oParent = oCavity
         Dim oFeat As SolidWorks.Interop.sldworks.Feature
         Dim oFeatSubFeat As SolidWorks.Interop.sldworks.Feature
         Dim oFeatAttribute As SolidWorks.Interop.sldworks.Attribute
         Dim oFeatAttributeParam As SolidWorks.Interop.sldworks.Parameter
         Dim objParents As Object
         Dim iLoop As Int16
         Dim vNames As String

         objParents = oParent.GetParents
         bFindSketch = True
         If Not IsNothing(objParents) Then
            iLoop = LBound(objParents)
            Do While iLoop <= UBound(objParents) And bFindSketch
               oFeat = objParents(iLoop)
               If oFeat.GetTypeName = "ProfileFeature" Then
                  oFeatSubFeat = oFeat.GetFirstSubFeature
                  If Not oFeatSubFeat Is Nothing Then
                     oFeatAttribute = oFeatSubFeat.GetSpecificFeature2
                     If Not oFeatAttribute Is Nothing Then
                        oFeatAttributeParam = oFeatAttribute.GetParameter("REFFEATUREID")
                        If Not oFeatAttributeParam Is Nothing Then
                           ' Exactly 12 characters are compared because that is the length of
                           ' "SLOTSKETCHID", so names such as "SLOTSKETCHID3" also match.
                           vNames = Left(oFeatSubFeat.Name, 12)
                           If oFeatAttributeParam.GetStringValue = slotID And vNames = strName Then
                              bFindSketch = False
                              oSketch = oFeat.GetSpecificFeature2
                           End If
                        End If

                     End If
                  End If
               End If
               iLoop += 1
            Loop

         End If

         If bFindSketch Then
            GetSlotSketch = False
         Else
            GetSlotSketch = True
         End If

         oFeat = Nothing
         oFeatAttribute = Nothing
         oFeatAttributeParam = Nothing
         oFeatSubFeat = Nothing
      Else
         oSketch = oCavityOffsetSketch
         GetSlotSketch = True
      End If
      Exit Function
   End Function

   ''' <summary>
   ''' Virtual mode delegates to CavityData.Update(True). Direct mode rebuilds the part with
   ''' ForceRebuild3(True), and errors from either path are shown to the user rather than raised.
   ''' </summary>
   Public Sub Update()
      On Error Resume Next

      If IsVirtual Then
         VirtualSlotData.Update(True)
         If Err.Number <> 0 Then
            MsgBox(Err.Description, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "MDTools")
         End If
         Exit Sub
      End If

      oPartDoc.ForceRebuild3(True)
      If Err.Number <> 0 Then
         MsgBox(Err.Description, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "MDTools")

      End If
   End Sub

   ''' <summary>
   ''' Reports the success flag set by the constructor. Callers should check it before reading
   ''' properties, since a False result means oAttset or the virtual data was not set up.
   ''' </summary>
   Public Function PrepareCavityForRead() As Boolean
      'Check if the slot is populated (this means that the correct slot is 
      'found with the correct reference ID) quickfixes for 908 GA. of Flange Release
      Return IsPopulated
   End Function

   ''' <summary>
   ''' Resets every cache to its "not read" marker ("" for strings, 2 for flags) and releases object
   ''' references. The constructor calls it first, before it assigns the real objects.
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
      oAttParam = Nothing
      oUtil = Nothing
      swMathUtil = Nothing
      oCavitySketch = Nothing
      oCavityOffsetSketch = Nothing
      oAttset = Nothing
      oPartDoc = Nothing
      LengthUnit = swLengthUnit_e.swMM
      oUtil = Nothing
      oCavity = Nothing
      mvarNumberofPorts = 0
      mvarCavityID = ""
      mvarCavityVersion = ""
      mvarSoftwareVersion = ""
      mvarAngleAlpha = ""
      mvarPort1NetName = ""
      mvarFaceLocation = ""
      mvarCavityIDMachining = ""
      mvarIsDimensionedFromThisCav = 2


   End Sub
   ''' <summary>
   ''' Setup order matters. The sentinels are reset first, then the application, document, math
   ''' utility and helper are captured, then the mode is chosen. Direct mode expects the cavity's
   ''' first sub-feature to be its sketch and its second to be the Attribute feature.
   ''' </summary>
   Sub New(ByRef value As SldWorks, ByRef oSlotFeature As Feature, ByRef oPartDocumentObj As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e)
      MyBase.New()
      Class_Initialize_Renamed()
      oApp = value

      oPartDoc = oPartDocumentObj
      swMathUtil = oApp.GetMathUtility

      oUtil = New VESTReadCavityData985.Extensions.classes.Utility

      oCavity = oSlotFeature
      On Error GoTo L1

      LengthUnit = nLengthUnit

      ' Virtual mode is decided by LayoutVariables.IsVirtualMode. When it is on, a CavityData for
      ' the same feature takes over all reads and writes.
      IsVirtual = LayoutVariables.IsVirtualMode(value, oPartDocumentObj, False)

      If IsVirtual Then

         IsVirtual = True
         VirtualSlotData = New CavityData(value, oCavity, oPartDocumentObj, nLengthUnit)
         ' IsPopulated stays False when the virtual data cannot be prepared.
         If Not VirtualSlotData.PrepareCavityForRead Then Exit Sub

         IsPopulated = True
         Exit Sub
      End If


      'Active port 
      Dim oFeat As Feature
      ' A cavity with no sub-features raises an error here, which jumps to L1 and leaves
      ' IsPopulated False.
      oFeat = oCavity.GetFirstSubFeature
      'Cavity Sketch
      oCavitySketch = oFeat.GetSpecificFeature2
      oFeat = oFeat.GetNextSubFeature()
      'Cavity Feature Attribute
      If oFeat Is Nothing Then
         IsPopulated = False
         Exit Sub
      End If
      ' A second sub-feature of any other type means this is not a recognized slot, so
      ' construction stops without data.
      If oFeat.GetTypeName = "Attribute" Then
         oAttset = oFeat.GetSpecificFeature2
      Else
         IsPopulated = False
         Exit Sub
      End If
      If oAttset Is Nothing Then 'the correct slot is not found
         IsPopulated = False
         Exit Sub
      End If

      ' The two flags are read eagerly, so IsSunCavity and IsFootPrint (and ComponentID, which
      ' uses IsFootPrint) normally avoid another attribute lookup.
      oAttParam = oAttset.GetParameter("IsSunCavity")
      mvarIsSunCavity = oAttParam.GetDoubleValue

      oAttParam = oAttset.GetParameter("IsFootPrint")
      mvarIsFootPrint = oAttParam.GetDoubleValue
      oFeat = Nothing
      IsPopulated = True
      Exit Sub

' Any runtime error after On Error GoTo L1 shows its description and leaves the object
' unpopulated.
L1:   MsgBox(Err.Description, vbCritical + vbOKOnly, "MDTools")
   End Sub
   ''' <summary>
   ''' Drops the COM references this object holds and restores the mm default for LengthUnit.
   ''' </summary>
   Private Sub Class_Terminate_Renamed()
      oApp = Nothing
      oFootprintParentCavity = Nothing
      oAttset = Nothing
      oPartDoc = Nothing
      LengthUnit = swLengthUnit_e.swMM
      oUtil = Nothing
      oCavity = Nothing
      oAttset = Nothing
      oUtil = Nothing
      oAttParam = Nothing
      swMathUtil = Nothing
      oCavitySketch = Nothing
      oCavityOffsetSketch = Nothing
   End Sub

   ''' <summary>
   ''' Index-based accessors for a slot with a single circle. Only index 0 is valid for diameter,
   ''' depth and angle; other indexes show a message and return Nothing.
   ''' </summary>
   Public Function GetCircleDepth(ByVal index As Int16) As String
      Select Case index
         Case 0
            GetCircleDepth = Circle0Depth


         Case Else
            MsgBox(oResManager.GetString("TheStepIndex") & index & oResManager.GetString("ForReadingDepthIsNotAValidIndex"), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "MDTools")
            Exit Function
         End Select

   End Function
   Public Sub SetCircleDepth(ByVal index As Int16, ByVal vData As String)
      Select Case index
         Case 0
            Circle0Depth = vData
         Case Else
            MsgBox(oResManager.GetString("TheStepIndex") & index & oResManager.GetString("ForWritingDepthIsNotAValidIndex"), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "MDTools")
      End Select

   End Sub

   Public Function GetCircleDia(ByVal index As Int16) As String
      Select Case index
         Case 0
            GetCircleDia = Circle0Dia
         Case Else
            MsgBox(oResManager.GetString("TheStepIndex") & index & oResManager.GetString("ForReadingDiaIsNotAValidIndex"), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "MDTools")
            Exit Function

      End Select

   End Function
   Public Sub SetCircleDia(ByVal index As Int16, ByVal vData As String)
      Select Case index
         Case 0
            Circle0Dia = vData
         Case Else
            MsgBox(oResManager.GetString("TheStepIndex") & index & oResManager.GetString("ForWritingDiaIsNotAValidIndex"), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "MDTools")

      End Select

   End Sub


   Public Function GetCircleAngle(ByVal index As Int16) As String

      Select Case index
         Case 0
            GetCircleAngle = Circle0Angle
         Case Else
            MsgBox(oResManager.GetString("TheStepIndex") & index & oResManager.GetString("ForReadingAngleIsNotAValidIndex"), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "MDTools")
            Exit Function

      End Select
   End Function
   Public Sub SetCircleAngle(ByVal index As Int16, ByVal vData As String)

      Select Case index
         Case 0
            Circle0Angle = vData
         Case Else
            MsgBox(oResManager.GetString("TheStepIndex") & index & oResManager.GetString("ForWritingAngleIsNotAValidIndex"), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "MDTools")

      End Select
   End Sub

   ''' <summary>
   ''' Port net names are indexed from 1, so only index 1 maps to Port1NetName.
   ''' </summary>
   Public Function GetPortNetName(ByVal index As Int16) As String
      Select Case index
         Case 1
            GetPortNetName = Port1NetName
         Case Else
            MsgBox(oResManager.GetString("TheIndex") & index & oResManager.GetString("ForReadingPortNetnameIsNotAValidIndex"), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "MDTools")
            Exit Function

      End Select
   End Function

   Public Sub SetPortNetName(ByVal index As Int16, ByVal vData As String)
      Select Case index
         Case 1
            Port1NetName = vData
         Case Else
            MsgBox(oResManager.GetString("TheIndex") & index & oResManager.GetString("ForWritingPortNetnameIsNotAValidIndex"), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "MDTools")
      End Select

   End Sub
   ''' <summary>
   ''' Builds a MathPoint from the "CavityCenterData" attribute text, split on ';' into x, y and z.
   ''' In virtual mode the result is True only when the delegate succeeds.
   ''' </summary>
   Public Function CavityCenterModelCord(ByRef oPoint As MathPoint) As Boolean
      On Error Resume Next
      If IsVirtual Then

         If VirtualSlotData.CavityCenterModelCord(oPoint) Then
            CavityCenterModelCord = True

         End If
      Else

         oAttParam = oAttset.GetParameter("CavityCenterData")

         Dim strCircleDepthParameter As String = Trim(oAttParam.GetStringValue)

         Dim vcoord As Object
         ' The three parts are converted implicitly from strings to Double. Errors are resumed and
         ' then cleared at the end of the function.
         vcoord = Split(strCircleDepthParameter, ";")


         Dim pdPoint(2) As Double
         pdPoint(0) = vcoord(0)
         pdPoint(1) = vcoord(1)
         pdPoint(2) = vcoord(2)
         oPoint = swMathUtil.CreatePoint(pdPoint)

         CavityCenterModelCord = True
         If Err.Number <> 0 Then
            Err.Clear()
         End If
      End If
   End Function

   ''' <summary>
   ''' Same parsing as CavityCenterModelCord, but reads "CavityAxisData" and returns a MathVector
   ''' through the ByRef argument.
   ''' </summary>
   Public Function CavityAxis(ByRef oPoint As MathVector) As Boolean
      On Error Resume Next
      If IsVirtual Then

         If VirtualSlotData.CavityAxis(oPoint) Then
            CavityAxis = True

         End If

      Else
         oAttParam = oAttset.GetParameter("CavityAxisData")
         Dim strCircleDepthParameter As String = Trim(oAttParam.GetStringValue)

         Dim vcoord As Object
         vcoord = Split(strCircleDepthParameter, ";")

         Dim pdPoint(2) As Double
         pdPoint(0) = vcoord(0)
         pdPoint(1) = vcoord(1)
         pdPoint(2) = vcoord(2)
         oPoint = swMathUtil.CreateVector(pdPoint)

         CavityAxis = True
         If Err.Number <> 0 Then
            Err.Clear()
         End If

      End If

   End Function
   ''' <summary>
   ''' Returns True once the slot sketch is found, even if no face is resolved afterwards. Callers
   ''' should also check that oface is not Nothing.
   ''' </summary>
   Public Function GetCavityFace(ByRef oface As Face2) As Boolean
      If IsVirtual Then
         If VirtualSlotData.GetCavityFace(oface) Then
            GetCavityFace = True
         End If
      Else

         Dim oSlotSketch As Sketch
         If GetSlotSketch(oSlotSketch) Then
            GetCavityFace = True
         Else
            GetCavityFace = False
            MsgBox(oResManager.GetString("FaceNotFound"), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "MDTools")
            Exit Function
         End If

         Try
            ' Uses the sketch's reference entity when it is a Face2. When it is a reference plane
            ' instead, or the query throws, the face comes from GetFaceFromParentCavitySketch.
            If TypeOf oSlotSketch.GetReferenceEntity(2) Is Face2 Then
               oface = oSlotSketch.GetReferenceEntity(2)
            ElseIf TypeOf oSlotSketch.GetReferenceEntity(219) Is RefPlane Then
               'If this is centered blind cavity then FI reports planar face on which it is placed
               oface = GetFaceFromParentCavitySketch(oSlotSketch)
            End If
         Catch ex As Exception
            oface = GetFaceFromParentCavitySketch(oSlotSketch)
         End Try

         oSlotSketch = Nothing
      End If

   End Function
   ''' <summary>
   ''' Select2 with True adds the cavity to the current selection instead of replacing it. Mark is
   ''' passed through as the selection mark.
   ''' </summary>
   Public Function SelectCavity(Optional ByVal Mark As Integer = 0) As Boolean

      SelectCavity = oCavity.Select2(True, Mark)

   End Function

   'provide a function which adds the machining info to a datagridview control
   Public Sub SetMachiningInfoInPart(ByRef oDataGridView As System.Windows.Forms.DataGridView)

      ' Both branches fill the grid from a CavityData. Direct mode builds a fresh CavityData for
      ' the same feature and unit, while virtual mode reuses the one created in the constructor.
      If Me.IsVirtual Then
         SetMachinInfoInPart(Me.VirtualSlotData, oDataGridView)
      Else
         SetMachinInfoInPart(New CavityData(oApp, oCavity, oPartDoc, Me.LengthUnit), oDataGridView)
      End If

   End Sub

#End Region


End Class
