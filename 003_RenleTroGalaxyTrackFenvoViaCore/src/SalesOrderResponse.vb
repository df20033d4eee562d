Imports System.Runtime.Serialization
Imports System.ServiceModel

<Serializable()>
<DataContract>
Public Class SalesOrderResponse
    Inherits CoreMessage


    <DataMember> Public SageSalesOrder As SageOrder
    ''' <summary>
    ''' Lets clients offer a reset only when the service allows one.
    ''' </summary>
    <DataMember> Public IsResettable As Boolean 'Indicates whether the order can be reset. Used by the WMS to determine wether to show the Reset Order Button.

    Sub New()

    End Sub

    ''' <summary>
    ''' Builds an error response. MyClass makes this call use the SetError this class sees, ignoring
    ''' any override in a derived class.
    ''' </summary>
    Sub New(ErrCode As ErrorCode, ErrMsg As String)
        Me.New
        MyClass.SetError(ErrCode, ErrMsg)
    End Sub


End Class
