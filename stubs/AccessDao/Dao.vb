' Stand-in for the Access DAO interop (Microsoft.Office.Interop.Access.Dao), holding only the
' members the project calls. No Access database engine can run here, so opening a database
' fails with NotSupportedException, as it would on a machine without the engine.
Namespace Microsoft.Office.Interop.Access.Dao

    Public Class DBEngine
        Private ReadOnly oWorkspaces As New List(Of Workspace) From {New Workspace}

        Public ReadOnly Property Workspaces(ByVal Index As Integer) As Workspace
            Get
                Return oWorkspaces(Index)
            End Get
        End Property
    End Class

    Public Class Workspace
        Public Function OpenDatabase(ByVal Name As String) As Database
            Throw New NotSupportedException("The Access database engine is not available to open " & Name)
        End Function
    End Class

    Public MustInherit Class Database
        Public MustOverride ReadOnly Property TableDefs As TableDefs
    End Class

    Public MustInherit Class TableDefs
        Public MustOverride ReadOnly Property Item(ByVal Name As String) As TableDef
    End Class

    Public MustInherit Class TableDef
        Public MustOverride Property Name As String
    End Class
End Namespace
