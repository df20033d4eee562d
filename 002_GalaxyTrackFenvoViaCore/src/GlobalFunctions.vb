''' <summary>
''' The service's data folder and its connection strings, built from App.Configuration. The
''' service's SQL uses explicit transactions only; Enlist=False keeps a connection out of any
''' ambient transaction that Mono's WCF leaves on a pool thread.
''' </summary>

Public Module GlobalFunctions

    Public Const ActionType_LocationDeposit As String = "Location_Deposit"
    Public Const ActionType_LocationPick As String = "Location_Pick"

    Friend Function CoreAppDataPath() As String
        Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
                               My.Application.Info.CompanyName, My.Application.Info.ProductName)
    End Function

    Public Function GetGalaxyTrackConnectionString() As String
        Return BuildConnectionString(App.Configuration.SQLGalaxyTrackInitialCatalog)
    End Function

    Public Function GetSage500ConnectionString() As String
        Return BuildConnectionString(App.Configuration.SQLSage500InitialCatalog)
    End Function

    Private Function BuildConnectionString(Catalog As String) As String
        Dim cfg = App.Configuration
        Return New SqlClient.SqlConnectionStringBuilder() With {
            .DataSource = cfg.SQLServerAddress & "," & cfg.SQLServerPort,
            .InitialCatalog = Catalog,
            .UserID = cfg.SQLUserName,
            .Password = cfg.SQLPassword,
            .Encrypt = False,
            .Enlist = False
        }.ConnectionString


    End Function

End Module
