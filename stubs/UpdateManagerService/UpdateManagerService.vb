' Stand-in for the update manager's SOAP service that 029 DalriRio calls (WELRITOUpdateManagerServiceRefrenceSoap,
' a server that can't be had here): a small working replacement on 127.0.0.1 that serves a folder of updates laid out
' as <folder>/<product>/<version>/<update file>. GetProductXML answers the folder's catalogue in 053 ProductXML's
' format; GetUpdatepath answers where the folder holds the update at the given path. An update's BuildNumber,
' UpdateInstallInfo and RegistryPath, and a version's RegistryPath, are NAME=VALUE lines of the file
' <update file>.properties beside the update, or <version>.properties beside the version's folder.
' Start: mono UpdateManagerService.exe http://127.0.0.1:PORT/UpdateManagerService.asmx FOLDER ; the client's address
' is the endpoint in 029's App.config.
Imports System.IO
Imports System.ServiceModel
Imports System.ServiceModel.Channels
Imports System.Xml.Serialization
Imports ProductXML

''' <summary>The client's requests, answered by the operation their body names (SOAP 1.1).</summary>
<ServiceContract([Namespace]:="http://tempuri.org/")>
Public Interface IUpdateManagerService
    <OperationContract(Action:="*", ReplyAction:="*")>
    Function Answer(ByVal Request As Message) As Message
End Interface

<ServiceBehavior(InstanceContextMode:=InstanceContextMode.Single, UseSynchronizationContext:=False)>
Public Class UpdateManagerWebService
    Implements IUpdateManagerService
    Private Const Tempuri As String = "http://tempuri.org/"
    ' The client's body types (GetUpdatepathRequestBody, ...) have no data contract: their fields are in the namespace
    ' of their CLR namespace, under a Body element in the operation's wrapper.
    Private Const BodyNamespace As String = "http://schemas.datacontract.org/2004/07/DalriRio.WELRITOUpdateManagerServiceReference"
    Private ReadOnly Folder As String

    Public Sub New(ByVal Folder As String)
        Me.Folder = Path.GetFullPath(Folder)
    End Sub

    ''' <summary>GetUpdatepath(FromPath) or GetProductXML(), answered in the shape of the client's response contracts.</summary>
    Public Function Answer(ByVal Request As Message) As Message Implements IUpdateManagerService.Answer
        Dim oRequest = CType(XNode.ReadFrom(Request.GetReaderAtBodyContents()), XElement)
        Dim sOperation As String = oRequest.Name.LocalName
        Dim sResult As String = If(sOperation = "GetUpdatepath", GetUpdatepath(oRequest.Descendants(XName.Get("FromPath", BodyNamespace)).First().Value), GetProductXML())
        Dim oReply As New XElement(XName.Get(sOperation & "Response", Tempuri),
                                   New XElement(XName.Get("Body", Tempuri), New XElement(XName.Get(sOperation & "Result", BodyNamespace), sResult)))
        Return Message.CreateMessage(Request.Version, Request.Headers.Action & "Response", oReply.CreateReader())
    End Function

    ''' <summary>One Product per folder, one ProductVersion per folder in it (VersionName: product and version), one Update per file in that
    ''' (its .properties file aside).</summary>
    Public Function GetProductXML() As String
        Dim nUpdate As Integer = 0
        Dim oSetting As New ProductSetting With {.Products = New Products With {.Product =
            Directory.GetDirectories(Folder).OrderBy(Function(d) d).Select(Function(sProduct) New Product With {
                .ProductName = Path.GetFileName(sProduct), .FullName = Path.GetFileName(sProduct),
                .ProductVersion = Directory.GetDirectories(sProduct).OrderBy(Function(d) d).Select(Function(sVersion) New ProductVersion With {
                    .Version = Path.GetFileName(sVersion), .VersionName = Path.GetFileName(sProduct) & Path.GetFileName(sVersion),
                    .RegistryPath = Setting(sVersion, "RegistryPath"),
                    .Updates = New Updates With {.Update = Directory.GetFiles(sVersion).Where(Function(f) Not f.EndsWith(".properties")).OrderBy(Function(f) f).Select(Function(sFile)
                        nUpdate += 1
                        Return New Update With {.UpdateID = "U" & nUpdate, .UpdateName = Path.GetFileNameWithoutExtension(sFile),
                            .Size = SizeText(New FileInfo(sFile).Length), .ReleaseDate = File.GetLastWriteTime(sFile).Date,
                            .Detail = GetUpdatepath(sFile.Substring(Folder.Length + 1)), .Buildnumber = Setting(sFile, "BuildNumber"),
                            .UpdateInstallInfo = Setting(sFile, "UpdateInstallInfo"), .RegistryPath = Setting(sFile, "RegistryPath")}
                    End Function).ToArray}}).ToArray}).ToArray}}
        Using oWriter As New StringWriter
            Call New XmlSerializer(GetType(ProductSetting)).Serialize(oWriter, oSetting)
            Return oWriter.ToString
        End Using
    End Function

    ''' <summary>A size as 029 reads it (CheckfileIsOk) and shows it: a number with a decimal point and its unit, KB under a megabyte, else MB.</summary>
    Private Shared Function SizeText(ByVal nLength As Long) As String
        Dim bKB As Boolean = nLength < 1048576
        Return (nLength / If(bKB, 1024, 1048576)).ToString("0.##", Globalization.CultureInfo.InvariantCulture) & If(bKB, " KB", " MB")
    End Function

    ''' <summary>The value of NAME=VALUE in the file PATH.properties; Nothing where there is none.</summary>
    Private Shared Function Setting(ByVal sPath As String, ByVal sName As String) As String
        If Not File.Exists(sPath & ".properties") Then Return Nothing
        Return File.ReadLines(sPath & ".properties").Where(Function(l) l.StartsWith(sName & "=")).Select(Function(l) l.Substring(sName.Length + 1).Trim).FirstOrDefault
    End Function

    ''' <summary>The address (file URI) of the update at a path in the folder, as the client downloads it, unescaped: the client saves
    ''' the download under its last part and later opens it as &lt;update name&gt;.exe. Empty when the folder holds none there.</summary>
    Public Function GetUpdatepath(ByVal FromPath As String) As String
        Dim sFile As String = Path.Combine(Folder, FromPath.Replace("\"c, "/"c))
        Return If(File.Exists(sFile), Uri.UnescapeDataString(New Uri(sFile).AbsoluteUri), "")
    End Function
End Class

Public Class UpdateManagerServiceHost
    ''' <summary>Serves the folder at the address (SOAP 1.1, as the client's basicHttpBinding sends).</summary>
    Public Shared Function Start(ByVal Address As String, ByVal Folder As String) As ServiceHost
        Dim oHost As New ServiceHost(New UpdateManagerWebService(Folder), New Uri(Address))
        oHost.AddServiceEndpoint(GetType(IUpdateManagerService), New BasicHttpBinding With {.MaxReceivedMessageSize = Integer.MaxValue}, "")
        oHost.Open()
        Return oHost
    End Function

    Public Shared Sub Main(ByVal Args() As String)
        Dim oHost As ServiceHost = Start(Args(0), Args(1))
        Console.WriteLine("Update manager service at " & Args(0) & " serving " & Args(1) & "; end with Ctrl+D.")
        While Console.ReadLine() IsNot Nothing
        End While
        oHost.Close()
    End Sub
End Class
