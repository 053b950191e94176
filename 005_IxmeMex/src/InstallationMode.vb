''' <summary>
''' Which product's settings folder SqlSettings reads MDToolsSqlDBSettings.xml from.
''' </summary>
Public Enum InstallationMode
    MDToolsSql = 0
    MDToolsLibraryManagerSQL = 1
End Enum
