''' <summary>
''' A fault found while reading or building nets (CNetList), carrying its NetListErrorID; callers
''' show its Message to the user.
''' </summary>
Public Class CreateNetException
    Inherits System.Exception

    Private mvarErrorID As CNetList.NetListErrorID

    Public Sub New(ByVal Message As String, ByVal ErrorID As CNetList.NetListErrorID)
        MyBase.New(Message)
        mvarErrorID = ErrorID
    End Sub

    Public ReadOnly Property ErrorID() As CNetList.NetListErrorID
        Get
            Return mvarErrorID
        End Get
    End Property
End Class
