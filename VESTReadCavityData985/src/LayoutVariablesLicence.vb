Imports System.IO
Imports System.Xml

Namespace Extensions.classes

    ''' <summary>
    ''' The MDTools licence settings (ServerName, PortNumber, LicenseType) kept in the same
    ''' Settings.xml as the other options; MDToolsLicenseManagerSettings reads and sets them.
    ''' </summary>
    Partial Public Class LayoutVariables

        ''' <summary>Reads Settings.xml again, so the values reflect the file as it is now.</summary>
        Public Sub ReadConfig()
            oSettings.RemoveAll()
            If File.Exists(SettingsFile) Then oSettings.Load(SettingsFile)
        End Sub

        Private Sub SetSetting(ByVal strName As String, ByVal strValue As String)
            If oSettings.DocumentElement Is Nothing Then oSettings.AppendChild(oSettings.CreateElement("UtilityParam"))
            Dim oNode As XmlNode = oSettings.DocumentElement.SelectSingleNode(strName)
            If oNode Is Nothing Then oNode = oSettings.DocumentElement.AppendChild(oSettings.CreateElement(strName))
            oNode.InnerText = strValue
            Directory.CreateDirectory(Path.GetDirectoryName(SettingsFile))
            oSettings.Save(SettingsFile)
        End Sub

        ''' <summary>The licence server's name.</summary>
        Public Property ServerName() As String
            Get
                Return GetSetting("ServerName", "")
            End Get
            Set(ByVal value As String)
                SetSetting("ServerName", value)
            End Set
        End Property

        ''' <summary>The licence server's port.</summary>
        Public Property PortNumber() As String
            Get
                Return GetSetting("PortNumber", "")
            End Get
            Set(ByVal value As String)
                SetSetting("PortNumber", value)
            End Set
        End Property

        ''' <summary>The licensing model (ClsCommonLicensing.ClientLicensingModel).</summary>
        Public Property LicenseType() As String
            Get
                Return GetSetting("LicenseType", "")
            End Get
            Set(ByVal value As String)
                SetSetting("LicenseType", value)
            End Set
        End Property

    End Class

End Namespace
