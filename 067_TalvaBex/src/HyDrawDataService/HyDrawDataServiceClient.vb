Namespace HyDrawDataService
    ''' <summary>
    ''' The client of IHyDrawDataService, with the constructor HyDrawDataServiceClientConfigurator
    ''' builds it by (binding and address from the configuration).
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Partial Public Class HyDrawDataServiceClient
        Inherits System.ServiceModel.ClientBase(Of TalvaBex.HyDrawDataService.IHyDrawDataService)

        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub

        ''' <summary>The channel the operations are called through.</summary>
        Friend ReadOnly Property Service As TalvaBex.HyDrawDataService.IHyDrawDataService
            Get
                Return MyBase.Channel
            End Get
        End Property
    End Class
End Namespace
