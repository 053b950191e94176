' Enumerations and one structure that name FlexNet licensing values: where activation requests go,
' how far a licence record is trusted, how it was fulfilled, the result of loading the licensing
' library, activation modes, activation errors and borrow status attributes. Some members carry a
' DescriptionAttribute holding user-readable text.
Imports System.ComponentModel
Imports System.Runtime.InteropServices

Namespace FlexNet

    ''' <summary>Where activation requests go.</summary>
    Public Enum CommunicationTypes
        none
        operationsServer
        licenseServer
    End Enum

    ''' <summary>How far trusted storage trusts a licence record; fullyTrusted has every flag.</summary>
    <Flags>
    Public Enum TrustFlags
        <Description("Not trusted")> none = 0
        <Description("Host trusted")> trustHost = 1
        <Description("Restore trusted")> trustRestore = 2
        <Description("Time trusted")> trustTime = 4
        ''' <summary>
        ''' fullyTrusted is 7, the OR of trustHost, trustRestore and trustTime (1 + 2 + 4), so a
        ''' value HasFlag(fullyTrusted) only when all three bits are set.
        ''' </summary>
        <Description("Fully trusted")> fullyTrusted = 7
    End Enum

    Public Enum FulfillmentTypes
        unknown
        trial
        publisherActivation
        servedActivation
    End Enum

    Public Enum InitReturnValues
        success
        alreadyLoaded
        <Description("The licensing library could not be loaded.")> loadFailed
    End Enum

    Public Enum ActivationModes
        application
        temporary
    End Enum

    Public Enum ActivationMajorErrors
        <Description("No error.")> none
        <Description("The licensing service is not available.")> serviceUnavailable
        <Description("No licence server could be reached.")> serverUnreachable
        <Description("No licence for this product was found.")> noLicense
        <Description("No trial licence is available.")> noTrial
        <Description("The request or response is not valid.")> invalidData
    End Enum

    ''' <summary>
    ''' Sequential layout keeps majorError, minorError and sysError in their declared order in
    ''' memory for marshalling to or from unmanaged code.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure ActivationError
        Public majorError As ActivationMajorErrors
        Public minorError As Integer
        Public sysError As Integer
    End Structure

    Public Enum FlxActBorrowStatusAttribute
        kActBorrowStatusAttributeProductId
        kActBorrowStatusAttributeFulfillmentId
        kActBorrowStatusAttributeExpiration
    End Enum

End Namespace
