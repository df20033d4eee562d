Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  Strongly-typed access to the messages in Resources.resx.
    '''</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("RenleTro.GalaxyTrack.FenvoVia.Core.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property ERR_NOT_AUTHED() As String
            Get
                Return ResourceManager.GetString("ERR_NOT_AUTHED", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ERR_DEFAULT() As String
            Get
                Return ResourceManager.GetString("ERR_DEFAULT", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ERR_NOT_AUTH_VENDOR() As String
            Get
                Return ResourceManager.GetString("ERR_NOT_AUTH_VENDOR", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ERR_SRV_DEFAULT() As String
            Get
                Return ResourceManager.GetString("ERR_SRV_DEFAULT", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ERR_CART_FAILED_TO_ADD_ITEM() As String
            Get
                Return ResourceManager.GetString("ERR_CART_FAILED_TO_ADD_ITEM", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ERR_BASE64_ENCODE2() As String
            Get
                Return ResourceManager.GetString("ERR_BASE64_ENCODE2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ERR_SRV_CONNECT_EXEPTION() As String
            Get
                Return ResourceManager.GetString("ERR_SRV_CONNECT_EXEPTION", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
