' Holds the licensing settings shared across the program. GetWindow wraps a native frame handle so
' Windows Forms dialogs can use it as their owner. Common exposes fixed feature, caption,
' storage-folder and validation-period values as read-only properties. Server name, port and
' license type are not stored in the module: each get or set creates one shared LayoutVariables
' object if needed, calls ReadConfig, then reads or writes the matching member. ClsCommonLicensing
' declares the licensing-model and timer-option enums.
Imports System.Runtime.CompilerServices
Imports Microsoft.VisualBasic.CompilerServices
Imports System.Net.NetworkInformation
Imports System.Windows.Forms

''' <summary>
''' Lets a raw window handle act as an IWin32Window, so it can be passed as the owner argument of
''' Windows Forms calls such as MessageBox.Show.
''' </summary>
Public Class GetWindow
    Implements IWin32Window
    Private m_hWnd As Int64 'because HWND is 64-bit in a 64-bit environment

    Public Sub New(ByVal hWnd As Long)
        ' Constructing a wrapper also overwrites the module-wide swAppFrameHwnd, so code reading
        ' that field sees the handle most recently wrapped.
        swAppFrameHwnd = hWnd
        m_hWnd = hWnd
    End Sub

    Public ReadOnly Property Handle() As IntPtr Implements IWin32Window.Handle
        Get
            ' The Int64 is converted to IntPtr here; in a 32-bit process a value outside the
            ' 32-bit range makes this conversion throw OverflowException.
            Return m_hWnd
        End Get
    End Property
End Class
Public Module Common
    Declare Function SetForegroundWindow Lib "user32" (ByVal hWnd As Integer) As IntPtr
    Public swAppFrameHwnd As IntPtr
    Private Const vDesiredFeatureName As String = "MDToolsSW"
    Private Const vDesiredFeatureVersion As String = "985"
    Private Const vMsgBoxCaption As String = "MDTools"
    Private Const vTSFolder As String = "MDTools900"
    Private Const vLicenseEnvironmentP As String = "Production"
    Private Const vLicenseEnvironmentUAT As String = "UAT"

    Dim IsUATVersionLicense As Boolean = False

    ''' <summary>
    ''' Reactivation periods are in days: 30 for monthly and 365 for yearly.
    ''' </summary>
    Private vReActivateSAMonthly As Short = 30
    Private Const vReActivateSAYearly As Short = 365
    Private Const vSALicenseValidationTimeInDays As Short = 14
    Private Const vSARenewalValidationTimeInDays As Short = 14
    Private Const vMaxSycnInterval As Integer = 72

    ''' <summary>
    ''' The three cloud validation thresholds step down in days: 7, then 3, then 1.
    ''' </summary>
    Private Const vCloudLicenseFirstValidationTimeInDays As Short = 7
    Private Const vCloudLicenseSecondValidationTimeInDays As Short = 3
    Private Const vCloudLicenseThirdValidationTimeInDays As Short = 1
    Private Const vDisplayExpiryDate As String = "Permanent"
    ''' <summary>
    ''' Shared by ServerID, PortNumber and LicenseType; whichever of them runs first creates it, and
    ''' the rest reuse the same instance.
    ''' </summary>
    Private oUtill As VESTReadCavityData985.Extensions.classes.LayoutVariables
    Sub Main()

    End Sub
    Public ReadOnly Property _DisplayExpiryDate As String
        Get
            _DisplayExpiryDate = vDisplayExpiryDate
        End Get
    End Property

    Public ReadOnly Property DesiredFeatureName As String
        Get
            DesiredFeatureName = vDesiredFeatureName
        End Get
    End Property

    Public ReadOnly Property DesiredFeatureVersion As String
        Get
            DesiredFeatureVersion = vDesiredFeatureVersion
        End Get
    End Property

    Public ReadOnly Property ReActivateSAYearly As Short
        Get
            ReActivateSAYearly = vReActivateSAYearly
        End Get
    End Property

    Public ReadOnly Property ReActivateSAMonthly As Short
        Get
            ReActivateSAMonthly = vReActivateSAMonthly
        End Get
    End Property

    Public ReadOnly Property MsgBoxCaption As String
        Get
            MsgBoxCaption = vMsgBoxCaption
        End Get
    End Property

    Public ReadOnly Property TrustedStorageLocationFolder As String
        Get
            TrustedStorageLocationFolder = vTSFolder
        End Get
    End Property

    ''' <summary>
    ''' The flag starts False and nothing here changes it, so this returns "Production" unless
    ''' IsUATVersionLicense is set to True.
    ''' </summary>
    Public ReadOnly Property LicenseEnvironment As String
        Get
            If IsUATVersionLicense Then
                LicenseEnvironment = vLicenseEnvironmentUAT
            Else
                LicenseEnvironment = vLicenseEnvironmentP
            End If
        End Get
    End Property

    Public ReadOnly Property SALicenseValidationTimeInDays As Short
        Get
            SALicenseValidationTimeInDays = vSALicenseValidationTimeInDays
        End Get
    End Property

    Public ReadOnly Property SALicenseRenewalValidationTimeInDays As Short
        Get
            SALicenseRenewalValidationTimeInDays = vSARenewalValidationTimeInDays
        End Get
    End Property

    Public ReadOnly Property CloudFirstLicenseValidationTimeInDays As Short
        Get
            CloudFirstLicenseValidationTimeInDays = vCloudLicenseFirstValidationTimeInDays
        End Get
    End Property
    Public ReadOnly Property CloudSecondLicenseValidationTimeInDays As Short
        Get
            CloudSecondLicenseValidationTimeInDays = vCloudLicenseSecondValidationTimeInDays
        End Get
    End Property
    Public ReadOnly Property CloudThirdLicenseValidationTimeInDays As Short
        Get
            CloudThirdLicenseValidationTimeInDays = vCloudLicenseThirdValidationTimeInDays
        End Get
    End Property
    Public Property ServerID As String
        Get
            ' The getter calls ReadConfig on every access, so the returned name comes from the
            ' configuration at call time and not from an earlier read.
            ServerID = Nothing
            If oUtill Is Nothing Then
                oUtill = New VESTReadCavityData985.Extensions.classes.LayoutVariables(Nothing, Nothing)
            End If
            oUtill.ReadConfig()
            ServerID = oUtill.ServerName
        End Get
        Set(ByVal value As String)
            ' The setter reloads the configuration before assigning, so only ServerName changes
            ' and the other loaded values stay as read. No save is called here.
            If oUtill Is Nothing Then
                oUtill = New VESTReadCavityData985.Extensions.classes.LayoutVariables(Nothing, Nothing)
            End If
            oUtill.ReadConfig()
            ' Surrounding spaces are removed, so " srv01 " is stored as "srv01".
            oUtill.ServerName = Trim(value)
        End Set
    End Property
    Public Property PortNumber As String
        Get
            PortNumber = Nothing
            If oUtill Is Nothing Then
                oUtill = New VESTReadCavityData985.Extensions.classes.LayoutVariables(Nothing, Nothing)
            End If
            oUtill.ReadConfig()
            PortNumber = oUtill.PortNumber
        End Get
        Set(ByVal value As String)
            If oUtill Is Nothing Then
                oUtill = New VESTReadCavityData985.Extensions.classes.LayoutVariables(Nothing, Nothing)
            End If
            oUtill.ReadConfig()
            ' Trimming applies to the port text as well, so " 27000 " becomes "27000". The value
            ' stays a string and is not checked as a number.
            oUtill.PortNumber = Trim(value)
        End Set
    End Property

    Public Property LicenseType As String
        Get
            LicenseType = Nothing
            If oUtill Is Nothing Then
                oUtill = New VESTReadCavityData985.Extensions.classes.LayoutVariables(Nothing, Nothing)
            End If
            oUtill.ReadConfig()
            LicenseType = oUtill.LicenseType
        End Get
        Set(ByVal value As String)
            If oUtill Is Nothing Then
                oUtill = New VESTReadCavityData985.Extensions.classes.LayoutVariables(Nothing, Nothing)
            End If
            oUtill.ReadConfig()
            ' Same reload-then-assign order as ServerID and PortNumber, with the trimmed value
            ' written to LicenseType.
            oUtill.LicenseType = Trim(value)
        End Set
    End Property

    Public ReadOnly Property MaxSycnInterval As Integer
        Get
            MaxSycnInterval = vMaxSycnInterval
        End Get
    End Property
End Module
Public Module ClsCommonLicensing
    ''' <summary>
    ''' Module-level values shared by any code that records the current timer action or licensing
    ''' model.
    ''' </summary>
    Public oTimerOptions As TimerOptions
    Public oLicenseType As ClientLicensingModel
    ''' <summary>
    ''' The members have fixed numbers from 0 to 3, so code that stores or compares the model as an
    ''' integer depends on this order.
    ''' </summary>
    Enum ClientLicensingModel
        NetworkCloud = 0
        NetworkLocal = 1
        StandAlone = 2
        Evaluation = 3
    End Enum
    ''' <summary>
    ''' RestartTimer is 0, StopTimer is 1 and DoNothing is 2. As with the model enum, code using the
    ''' numbers relies on these values.
    ''' </summary>
    Enum TimerOptions
        RestartTimer = 0
        StopTimer = 1
        DoNothing = 2
    End Enum
End Module
