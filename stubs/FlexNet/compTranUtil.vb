' Stand-in for the FlexNet composite-transaction utility and the activation server behind it,
' which can't be had here. It writes the request a user would send, and refuses every response:
' no response file can activate, repair or return a licence.

''' <summary>The kinds of request the licence wizard builds.</summary>
Public Enum Action
    Fulfill
    Repair
    CureonTrustedDevice
End Enum

''' <summary>Builds activation, repair and return requests and processes the server's responses.</summary>
Public Class compTranUtil

    Private ReadOnly vendorData As Dictionary(Of String, String)

    Public Sub New(ByVal appHandle As IntPtr, ByVal isTemporary As Boolean)
        Me.New(New Dictionary(Of String, String), appHandle, isTemporary)
    End Sub

    Public Sub New(ByVal vendorDictionary As Dictionary(Of String, String), ByVal appHandle As IntPtr, ByVal isTemporary As Boolean)
        vendorData = vendorDictionary
    End Sub

    ''' <summary>The request text: the action, the fulfilment ID and the user's details, one per line.</summary>
    Public Function GenerateRequest(ByVal requestAction As Action, ByVal fulfillmentId As String, ByVal entitlementId As String, ByVal productId As String) As String
        Dim request As New System.Text.StringBuilder
        request.AppendLine("Action=" & requestAction.ToString())
        request.AppendLine("FulfillmentId=" & fulfillmentId)
        For Each item In vendorData
            request.AppendLine(item.Key & "=" & item.Value)
        Next
        Return request.ToString()
    End Function

    ''' <summary>No activation server stands behind this machine, so no response is accepted.</summary>
    Public Function ProcessResponse(ByVal response As IntPtr, ByRef errorMessage As String) As Boolean
        errorMessage = "The response was not accepted: no activation server issued it."
        Return False
    End Function

End Class
