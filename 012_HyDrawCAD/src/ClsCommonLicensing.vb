Imports System.Runtime.CompilerServices
Imports System.Threading
Imports System.Windows.Forms

''' <summary>
''' Keeps licensing state in public module fields that the whole program shares without creating an
''' instance.
''' </summary>
Module ClsCommonLicensing
#Region "NetworkLocal"

    ''' <summary>
    ''' Members get implicit values 0 to 3 in declaration order, so reordering them changes their
    ''' numbers.
    ''' </summary>
    Public Enum ClientLicensingModel
        NetworkLocal
        MachineLocked
        Trial
        NetworkCloud
    End Enum

    ''' <summary>
    '''  0 = Reset Timer
    '''  1 = Stop Timer
    '''  2 = Do nothing
    ''' </summary>
    Public Enum TimerOptions
        RestartTimer = 0
        StopTimer = 1
        DoNothing = 2
    End Enum
    ''' <summary>
    ''' Defaults to RestartTimer, value 0, until assigned.
    ''' </summary>
    Public oTimerOptions As TimerOptions
#End Region

    ''' <summary>
    ''' Defaults to NetworkLocal, value 0, until assigned.
    ''' </summary>
    Public oLicenseType As ClientLicensingModel

End Module
