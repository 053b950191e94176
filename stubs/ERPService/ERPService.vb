' Stand-in for the ERP web service that 066 HyDrawCAD_ERPInterface calls online (IHyDrawERPInterfaceWebService,
' a server that can't be had here): a small working replacement on 127.0.0.1 that answers from an ERP
' workbook (.xlsx) and the UpdateFromExcelConfiguration.xml beside it, the files the offline path reads.
' Start: mono ERPService.exe http://127.0.0.1:PORT/ERPInterface BOOK.xlsx ; the client's address is the
' first endpoint in HyDrawCADERPInterface.dll.config.
Imports System.IO
Imports System.ServiceModel
Imports System.ServiceModel.Channels
Imports System.Xml.Serialization
Imports HyDrawCAD_ERPInterface
Imports HyDrawCAD_ERPInterface.HyDrawERPInterfaceWebService

<ServiceBehavior(InstanceContextMode:=InstanceContextMode.Single, UseSynchronizationContext:=False)>
Public Class ERPWebService
    Implements IHyDrawERPInterfaceWebService
    Private ReadOnly BookPath As String
    Private ReadOnly PropList As FetchFromERP.ERPPropertiesList

    Public Sub New(ByVal BookPath As String)
        Me.BookPath = BookPath
        Using oReader As New StreamReader(Path.Combine(Path.GetDirectoryName(BookPath), "UpdateFromExcelConfiguration.xml"))
            PropList = CType(New XmlSerializer(GetType(FetchFromERP.ERPPropertiesList)).Deserialize(oReader), FetchFromERP.ERPPropertiesList)
        End Using
    End Sub

    ''' <summary>The sheet column of the model codes.</summary>
    Private ReadOnly Property KeyColumn As String
        Get
            Return PropList.ERPProperties.First(Function(p) p.InternalName.ToUpperInvariant = "MODELCODE").ColumnName.Replace(".", "#")
        End Get
    End Property

    ''' <summary>The configured columns under their internal names, of the rows the condition keeps.</summary>
    Private Function Query(ByVal Condition As String) As DataTable
        Dim Columns As String = String.Join(",", PropList.ERPProperties.Select(Function(p) "[" & p.ColumnName.Replace(".", "#") & "] as " & p.InternalName))
        Dim oTable As DataTable = New HyDrawDataManagerForApp.ERPInterface(BookPath).ReadExcel("Select " & Columns & " from [" & PropList.DataSheetName & "$]" & Condition)
        oTable.TableName = "ModelCodeDetails"
        Return oTable
    End Function

    Public Function GetProperiesValues(ByVal strModelCodes() As String) As DataTable Implements IHyDrawERPInterfaceWebService.GetProperiesValues
        Return Query(" where [" & KeyColumn & "] IN (" & String.Join(",", strModelCodes.Select(Function(c) "'" & c.Replace("'", "''") & "'")) & ")")
    End Function

    ''' <summary>The rows whose model code contains the text.</summary>
    Public Function GetMatchingModelCodes(ByVal strModelCodes As String) As DataTable Implements IHyDrawERPInterfaceWebService.GetMatchingModelCodes
        Dim oTable As DataTable = Query("")
        For Each oRow As DataRow In oTable.Select().Where(Function(r) r("ModelCode").ToString.IndexOf(strModelCodes, StringComparison.OrdinalIgnoreCase) < 0)
            oTable.Rows.Remove(oRow)
        Next
        Return oTable
    End Function

    Public Function GetPropertiesList() As HyDrawERPInterfaceWebServiceERPProperty() Implements IHyDrawERPInterfaceWebService.GetPropertiesList
        Return PropList.ERPProperties.Select(Function(p) New HyDrawERPInterfaceWebServiceERPProperty With {.ColumnNameField = p.ColumnName, .displayNameField = p.DisplayName, .internalNameField = p.InternalName}).ToArray
    End Function

    ''' <summary>The password of the configuration file.</summary>
    Public Function isValidUser(ByVal password As String) As Boolean Implements IHyDrawERPInterfaceWebService.isValidUser
        Return password = PropList.Password
    End Function
End Class

Public Class ERPServiceHost
    ''' <summary>Serves the workbook at the address (SOAP 1.2 with WS-Addressing, as the client's wsHttpBinding without security sends).</summary>
    Public Shared Function Start(ByVal Address As String, ByVal BookPath As String) As ServiceHost
        Dim oHost As New ServiceHost(New ERPWebService(BookPath), New Uri(Address))
        oHost.AddServiceEndpoint(GetType(IHyDrawERPInterfaceWebService), New CustomBinding(New TextMessageEncodingBindingElement(MessageVersion.Soap12WSAddressing10, Text.Encoding.UTF8), New HttpTransportBindingElement With {.MaxReceivedMessageSize = Integer.MaxValue}), "")
        oHost.Open()
        Return oHost
    End Function

    Public Shared Sub Main(ByVal Args() As String)
        Dim oHost As ServiceHost = Start(Args(0), Args(1))
        Console.WriteLine("ERP service at " & Args(0) & "; end with Ctrl+D.")
        While Console.ReadLine() IsNot Nothing
        End While
        oHost.Close()
    End Sub
End Class
