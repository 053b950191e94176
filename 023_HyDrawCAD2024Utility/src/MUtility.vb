''' <summary>
''' A Module's members are implicitly Shared and can be used without qualification wherever this
''' namespace is imported. Each Public Const value is copied into any calling assembly when that
''' assembly is compiled, so after changing a constant every assembly that uses it must be rebuilt.
''' </summary>
Module MUtility
#Region "Version & Products Info"

    Public Const CSQLPROVIDER As String = "SQLOLEDB"
    ''' <summary>
    ''' The text after the semicolon is a separate connection-string keyword, so this value only
    ''' works when it is spliced into a full connection string, not when it is used as a bare
    ''' provider name.
    ''' </summary>
    Public Const CACCESSPROVIDER As String = "Microsoft.ACE.OLEDB.16.0; OLE DB Services = -4"
    ''' <summary>
    ''' These are bare file names with no folder, so a directory has to be combined with them before
    ''' a database can be opened.
    ''' </summary>
    Public Const CLIBRARYNAME As String = "HyDrawData.mdb"
    Public Const CSUBSYSTEMDATABASENAME As String = "MyStacksData.mdb"
    Public Const CUserLibraryData As String = "ComponentData.mdb"

    ''' <summary>
    ''' Because this is a Const, any test on it is settled at compile time.
    ''' </summary>
    Public Const ReleaseVersion As Boolean = True

    'This constant is used for setting the product flag name
    Public Const CProductName As String = "HyDraw CAD 2024"
    'This constant is used for identifying the computer
    Public Const CompName As String = "CONTOSO"
    ''' <summary>
    ''' The product, build and OEM strings carry the same release year as the lock names and
    ''' registry keys below.
    ''' </summary>
    Public Const CProductVersion As String = "CAD 2024 R"
    Public Const CProductBuildVersion As String = "2024.0.0.1"
    Public Const COEMVersion As String = "R2024"
    Public Const CCompanyName As String = "Contoso, Inc."
    Public Const CCopyRightInfo As String = "2023 Contoso, Inc."
    Public Const CCompanyEmail As String = "Support@contoso.example"
    Public Const CEmailAddressProductActivate As String = "Support@contoso.example"
    Public Const CHyDrawPaymentPage As String = "http://www.contoso.example/HyDrawA500Buy.asp"
    Public Const HelpLink As String = "https://www.contoso.example/Help/HyDraw-CAD-2024/index.htm#t=Home.htm"
    'IMPORTANT 05/15/2020: The Lock Feature and Version Name must be changed according to the CRM
    'The "CAD2019" was being used for all versions.  Not appropriately any more.
    'Following are some sample assignments based on HyDraw versions
    'For CAD 2019 Flat = "HyDrawCAD2019" Isometric = "HyDrawCAD2019_Iso"
    'For CAD 2020 Flat = "HyDrawCAD2020" Isometric = "HyDrawCAD2020_Iso"
    'May need a few code changes when recompiling for each year's release 
    'Code space: computername Variable (CSendConfirmationEmail Subroutine) or Version (UserRegisterForm)

#End Region

    ''' <summary>
    ''' 22.0 / 7.0 is Double division done at compile time and gives about 3.142857, slightly above
    ''' Math.PI (3.141593).
    ''' </summary>
    Public Const CPI As Double = 22.0 / 7.0

    ''' <summary>
    ''' These option defaults are held as the text "1", so code reading them must either compare
    ''' text or convert the value first.
    ''' </summary>
    Public Const CAlignTextHorizontly As String = "1"
    Public Const CNamingStyle As String = "1"
    Public Const CPortAlignment As String = "1"
    ''' <summary>
    ''' The inch and millimetre defaults are rounded pairs, not exact conversions. For example,
    ''' 0.125 in is 3.175 mm but is paired with "3", and the 0.2 in grid is 5.08 mm but is paired
    ''' with "6".
    ''' </summary>
    Public Const CDisplayTextSizeInch As String = "0.125"
    Public Const CDisplayTextSizeMM As String = "3"
    Public Const CDisplayItemNoTextInch As String = "0.125"
    Public Const CDisplayItemNoTextMM As String = "3"
    Public Const CInterLineGridSpacingInch As String = "0.2"
    ''' <summary>
    ''' A 0.04 in connector radius is 1.016 mm against the metric "1". A 0.06 in jumper radius is
    ''' 1.524 mm against the metric "1.5".
    ''' </summary>
    Public Const CConnectorRadiusInch As String = "0.04"
    Public Const CJumperRadiusInch As String = "0.06"
    Public Const CInterLineGridSpacingMm As String = "6"
    Public Const CConnectorRadiusMm As String = "1"
    Public Const CJumperRadiusMm As String = "1.5"

#Region "Default Settings for Layer Features and LineTypes"

    'Note: Default Layer Names
    Public Const CDefaultLayerName As String = "0"
    ''' <summary>
    ''' In AutoCAD, layer "0" is always present in a drawing, but these named layers must be created
    ''' before anything can be placed on them.
    ''' </summary>
    Public Const CDefaultLayerNamePressure As String = "Pressure"
    Public Const CDefaultLayerNameTank As String = "Tank"
    Public Const CDefaultLayerNameSuction As String = "Suction"
    Public Const CDefaultLayerNamePilot As String = "Pilot"
    Public Const CDefaultLayerNameDrain As String = "Drain"
    Public Const CDefaultLayerNameEnvelope As String = "Envelope"


    'We will use layer 0 as system layer and all objects to be on this layer as default
    Public Const CDefaultLayerColor As String = "ByLayer"
    ''' <summary>
    ''' "ByLayer" makes an entity take its colour and linetype from the layer it sits on.
    ''' </summary>
    Public Const CDefaultLineType As String = "ByLayer"

    ''' <summary>
    ''' The lineweight text includes its unit, and the scale is the text "1", so both need parsing
    ''' before they can be used as numbers.
    ''' </summary>
    Public Const CDefaultLineWeight As String = "0.00 mm"
    Public Const CDefaultLineTypeScale As String = "1"


    Public Const CDefaultPressureLineByLayerLineType As String = "Continuous"
    Public Const CDefaultTankLineByLayerLineType As String = "Continuous"
    Public Const CDefaultSuctionLineByLayerLineType As String = "Continuous"
    ''' <summary>
    ''' Except for Continuous, a linetype has to exist in the drawing's linetype table before a
    ''' layer can be given it.
    ''' </summary>
    Public Const CDefaultPilotLineByLayerLineType As String = "Hidden"
    Public Const CDefaultDrainlineByLayerLineType As String = "Hidden"
    Public Const CDefaultEnvelopeLineByLayerLineType As String = "ACAD_ISO08W100"

    ''' <summary>
    ''' Each colour is three space-separated numbers from 0 to 255. Tank and Drain share the same
    ''' value, "0 255 0".
    ''' </summary>
    Public Const CDefaultPressureLineByLayerColor As String = "255 0 0"
    Public Const CDefaultTankLineByLayerColor As String = "0 255 0"
    Public Const CDefaultSuctionLineByLayerColor As String = "0 0 255"
    Public Const CDefaultPilotLineByLayerColor As String = "255 0 255"
    Public Const CDefaultDrainlineByLayerColor As String = "0 255 0"
    Public Const CDefaultEnvelopeLineByLayerColor As String = "255 255 255"


    ''' <summary>
    ''' Triggers in UtilityBatchForm when the current application is something other than HyDraw CAD
    ''' </summary>
    ''' <remarks></remarks>
    Public Const CAutoCADLTCaption As String = "AutoCAD LT"

    ''' <summary>
    ''' '(by default the value is "1" meaning show the symbols once component data items are clicked when collection
    '''  the info and not allowing user preference set and remember the status of it by registry save).
    ''' </summary>
    ''' <remarks></remarks>
    Public Const CShowSymbolsWithCompData As String = "0"

    Public Const CDefaultCompTypeDisplayName As String = "Miscellaneous"

    '''<summary>
    '''Set to HyDraw CAD 2024, for our users to download latest updates from this directory for their correct version and release
    ''' </summary>
    ''' <remarks></remarks>
    Public Const CLockHyDrawFeatureName As String = "HyDrawCAD2024" 'for HyDraw app version number and for looking down the new updates based on the version
    ''' <summary>
    ''' This holds the same "CAD 2024" text that begins CProductVersion.
    ''' </summary>
    Public Const CLockHyDrawVersion As String = "CAD 2024" 'this is for the realtime customization number; You need to contact your HyDraw supervisor to get it correct for your client; Users will see new updates every time created for their version only

    ''' <summary>
    ''' This constant is needed to substitute registry path key for accessing application info on pc, which is mainly used in software upgrader
    ''' Current Entries: R2024\HyDraw-7101:409 and R2024\HyDraw-7101:410
    ''' </summary>
    ''' <remarks></remarks>
    Public Const CurrentRegKeyEN As String = "R2024\HyDraw-7101:409"
    ''' <summary>
    ''' The EN and IT keys differ only in the suffix after the colon.
    ''' </summary>
    Public Const CurrentRegKeyIT As String = "R2024\HyDraw-7101:410"

    ''' <summary>
    ''' This constant is needed to substitute backward compatible registry path key for accessing application info on pc, which is mainly used in software upgrader
    ''' Previous Entries: 2020\HyDraw-6100:409 and 2020\HyDraw-6100:410
    ''' Current entries: R2022\HyDraw-5101:409 and R2022\HyDraw-5101:410
    ''' </summary>
    ''' <remarks></remarks>
    Public Const PreviousRegKeyEN As String = "R2022\HyDraw-5101:409"
    ''' <summary>
    ''' This pair keeps the earlier release's keys next to the current ones, so both the old and the
    ''' new registry locations can be looked up.
    ''' </summary>
    Public Const PreviousRegKeyIT As String = "R2022\HyDraw-5101:410"

    ''' <summary>
    ''' This is the only writable member here. It is shared by all code in the process and holds
    ''' String.Empty until something assigns it.
    ''' </summary>
    Public AppLocalSettingsPath As String = String.Empty

#End Region

End Module
