''' <summary>
''' Holds trial identity bytes for use within this assembly.
''' </summary>
Module TrialLicense

    ''' <summary>
    ''' ASCII-encoded once; ReadOnly fixes the array reference, not its contents.
    ''' </summary>
    Friend ReadOnly TrialIdentityData As Byte() = System.Text.Encoding.ASCII.GetBytes("YOUR_TRIAL_IDENTITY_DATA")

End Module
