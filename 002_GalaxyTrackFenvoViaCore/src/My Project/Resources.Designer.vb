Option Strict On
Option Explicit On

' Typed access to My Project\Resources.resx, embedded as GalaxyTrack.FenvoVia.Core.Resources.resources.
Namespace My.Resources

    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("GalaxyTrack.FenvoVia.Core.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property GetSageSalesOrders() As String
            Get
                Return ResourceManager.GetString("GetSageSalesOrders", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GetSageSalesOrdersForChangeProcessing() As String
            Get
                Return ResourceManager.GetString("GetSageSalesOrdersForChangeProcessing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UpdateInventoryQty() As String
            Get
                Return ResourceManager.GetString("UpdateInventoryQty", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DeleteInventoryRecord() As String
            Get
                Return ResourceManager.GetString("DeleteInventoryRecord", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InsertItemMaster() As String
            Get
                Return ResourceManager.GetString("InsertItemMaster", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UpdateItemMaster() As String
            Get
                Return ResourceManager.GetString("UpdateItemMaster", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GetItemMaster() As String
            Get
                Return ResourceManager.GetString("GetItemMaster", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GetItemMasters() As String
            Get
                Return ResourceManager.GetString("GetItemMasters", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InsertItemUnitMeasure() As String
            Get
                Return ResourceManager.GetString("InsertItemUnitMeasure", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ServerErrMsg_GENERAL() As String
            Get
                Return ResourceManager.GetString("ServerErrMsg_GENERAL", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ServerErrMsg_InventoryHasNoRecords() As String
            Get
                Return ResourceManager.GetString("ServerErrMsg_InventoryHasNoRecords", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ServerErrMsg_CUSTOMQUERYRECEIVEACTIVITY() As String
            Get
                Return ResourceManager.GetString("ServerErrMsg_CUSTOMQUERYRECEIVEACTIVITY", resourceCulture)
            End Get
        End Property

    End Module

End Namespace
