' Stand-in for the two members of System.ServiceModel.Discovery that the service's SvcMain uses.
' Mono 6.8 refuses the real UdpDiscoveryEndpoint before any host opens, and UDP discovery got no
' answer here; this endpoint answers nothing and lets the hosts open.
Imports System.ServiceModel
Imports System.ServiceModel.Channels
Imports System.ServiceModel.Description

Namespace System.ServiceModel.Discovery

    ''' <summary>
    ''' Adds nothing to the host.
    ''' </summary>
    Public Class ServiceDiscoveryBehavior
        Implements IServiceBehavior

        Public Sub AddBindingParameters(serviceDescription As ServiceDescription, serviceHostBase As ServiceHostBase, endpoints As ObjectModel.Collection(Of ServiceEndpoint), bindingParameters As BindingParameterCollection) Implements IServiceBehavior.AddBindingParameters
        End Sub

        Public Sub ApplyDispatchBehavior(serviceDescription As ServiceDescription, serviceHostBase As ServiceHostBase) Implements IServiceBehavior.ApplyDispatchBehavior
        End Sub

        Public Sub Validate(serviceDescription As ServiceDescription, serviceHostBase As ServiceHostBase) Implements IServiceBehavior.Validate
        End Sub

    End Class

    <ServiceContract(Name:="TargetService")>
    Public Interface ITargetService
        <OperationContract(IsOneWay:=True)>
        Sub Probe(message As Message)
    End Interface

    ''' <summary>
    ''' An endpoint on a free loopback port whose binding carries the namespace that Mono's host
    ''' skips when it checks that the service implements each endpoint's contract.
    ''' </summary>
    Public Class UdpDiscoveryEndpoint
        Inherits ServiceEndpoint

        Public Sub New()
            MyBase.New(ContractDescription.GetContract(GetType(ITargetService)),
                       New CustomBinding(New BinaryMessageEncodingBindingElement(), New TcpTransportBindingElement()) With {.Namespace = "http://schemas.microsoft.com/ws/2005/02/mex/bindings"},
                       New EndpointAddress("net.tcp://127.0.0.1:" & FreePort() & "/discovery"))
        End Sub

        Private Shared Function FreePort() As Integer
            Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
            listener.Start()
            FreePort = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
            listener.Stop()
        End Function

    End Class


End Namespace
