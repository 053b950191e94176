Imports System.Data.OleDb
Imports VelviNex

''' <summary>
''' Completes the partial input XML that the export to MDTools writes (004 ExportToMDTools): the
''' drawing gives each cavity its name, place and nets, and the tooling library that the connection
''' string opens gives its geometry. Each cavity is looked up by name in the libraries of
''' LibraryNameIndex, in their order; a cavity of a footprint takes the data of the footprint's
''' cavity with the same port application name.
''' </summary>
Public Class XmlDataPopulator

    ''' <summary>
    ''' Reads the XML, fills its cavities from the library and writes it back. Returns False with the
    ''' reason in ErrMsg when the XML or the library cannot be read or a cavity is not in the library;
    ''' the file is then left as it was.
    ''' </summary>
    Public Function AddDataToPartialXml(ByVal XmlPath As String, ByRef ErrMsg As String, ByVal ConnectionString As String) As Boolean
        Dim oManifold As New Manifold
        If Not oManifold.ReadFromXML(XmlPath) Then
            ErrMsg = "The input XML " & XmlPath & " could not be read."
            Return False
        End If
        Dim oLibrary As CavityLibrary
        Dim aLibraries() As String = Nothing
        Try
            oLibrary = New CavityLibrary(New OleDbConnection(ConnectionString))
            oLibrary.PopulateLibraryName(aLibraries)
        Catch ex As Exception
            ErrMsg = ex.Message
            Return False
        End Try
        Try
            For n As Short = 1 To oManifold.NumberOfCavities
                Dim oCavity As Cavity = oManifold.GetCavity(n)
                Dim oFound As Cavity = Nothing
                For Each LibName As String In aLibraries
                    Dim aFootprint() As Cavity = Nothing
                    oFound = oLibrary.GetSelectedCavity(LibName, oCavity.CavityName, aFootprint)
                    If oFound IsNot Nothing AndAlso oCavity.IsFootPrint Then
                        oFound = If(aFootprint, {}).FirstOrDefault(Function(c) c.PortApplicationName.ToUpper = oCavity.PortApplicationName.ToUpper)
                    End If
                    If oFound IsNot Nothing Then Exit For
                Next
                If oFound Is Nothing Then
                    ErrMsg = "Cavity " & oCavity.CavityName & " " & oCavity.PortApplicationName & " does not exist in the MDTools library."
                    Return False
                End If
                For Each Name As String In LibraryDataNames
                    Dim Value As Object = CallByName(oFound, Name, CallType.Get)
                    If Value IsNot Nothing AndAlso CStr(Value) <> String.Empty Then CallByName(oCavity, Name, CallType.Let, Value)
                Next
            Next
        Finally
            oLibrary.CloseConn()
        End Try
        Return oManifold.WriteToXML(XmlPath)
    End Function

    ''' <summary>The cavity members that the library's rows fill (CavityLibrary.copyData): steps, threads, ports, plug and machining.</summary>
    Private Shared ReadOnly Property LibraryDataNames As IEnumerable(Of String)
        Get
            Dim Names As New List(Of String)({"Step0Dia", "Step0Depth", "Step0Angle", "MinLSDepth", "LSDepth", "LSCircleNumber",
                "ThreadSize1", "ThreadPitch1", "ThreadCircle1", "ThreadClass1", "ThreadSize2", "ThreadPitch2", "ThreadCircle2", "ThreadClass2",
                "PlugHeadHeight", "InsertionDepth", "MaxPressure", "CavityXDim", "CavityYDim", "EnvelopDimensions", "MaxCircle12Dia"})
            For i As Integer = 0 To 12
                Names.AddRange({"Circle" & i & "Dia", "Circle" & i & "Depth", "Circle" & i & "Angle"})
            Next
            For i As Integer = 1 To 6
                Names.AddRange({"Port" & i & "Diameter", "Port" & i & "Depth"})
            Next
            For i As Integer = 1 To 7
                Names.AddRange({"MachineDepth" & i, "MachineDia" & i, "MachineOperation" & i, "MachineTool" & i})
            Next
            Return Names
        End Get
    End Property
End Class

Partial Public Class CavityLibrary
    ''' <summary>The library that an OLE DB connection string names, opened (XmlDataPopulator's).</summary>
    Friend Sub New(ByVal Connection As OleDbConnection)
        oDatabaseconn = Connection
        oDatabaseconn.Open()
    End Sub
End Class
