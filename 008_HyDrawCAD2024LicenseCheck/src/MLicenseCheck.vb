Imports System.IO

''' <summary>
''' Shared state and helpers of the licence check: the settings object that says standalone or
''' network and which server, the wizard's activity modes, and small helpers the FlexNet wrapper uses.
''' </summary>
Public Module MLicenseCheck

    ''' <summary>Lock settings (LockIsStandAlone, LockServerPort, LockComputerName) of the product.</summary>
    Public oUtility As New HyDrawCAD2024_Utility.CUtility

    ''' <summary>Caption of the licence administration message boxes.</summary>
    Public ReadOnly Property LicenseAdminMsgboxCaption As String
        Get
            Return GetProductDisplayName(My.Resources.ProductID)
        End Get
    End Property

    Public Enum ActivityModes
        Activation
        RReturn
        Repair
    End Enum

    ''' <summary>Status hook of the activation wizard: lets every status change go on.</summary>
    Public Function MStatusCallback(ByVal oldStatus As UInteger, ByVal newStatus As UInteger) As Boolean
        Return True
    End Function

    ''' <summary>The product name a user reads for a FlexNet product ID.</summary>
    Public Function GetProductDisplayName(ByVal productId As String) As String
        If productId = My.Resources.ProductID Then Return My.Resources.ProductDisplayName
        Return productId
    End Function

    ''' <summary>Reads a licence rights file (such as the trial ASR) that ships beside this assembly.</summary>
    Public Function GetBufferstringFromFile(ByVal fileName As String) As String
        Return File.ReadAllText(Path.Combine(Path.GetDirectoryName(GetType(MLicenseCheck).Assembly.Location), fileName))
    End Function

End Module

Public Enum LicenseType
    None
    Trial
    Permanent
End Enum

Public Enum LicenseStatus
    Valid
    Broken
    Expired
End Enum
