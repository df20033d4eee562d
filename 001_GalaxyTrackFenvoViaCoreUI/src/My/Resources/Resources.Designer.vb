Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("GalaxyTrack.FenvoVia.CoreUI.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Error adding a station: {0}.
        '''</summary>
        Friend ReadOnly Property DBManager_AddStation() As String
            Get
                Return ResourceManager.GetString("DBManager_AddStation", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Error adding a user: {0}.
        '''</summary>
        Friend ReadOnly Property DBManager_AddUserRec() As String
            Get
                Return ResourceManager.GetString("DBManager_AddUserRec", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Error adding a customer e-mail record: {0}.
        '''</summary>
        Friend ReadOnly Property DBMANAGER_ADD_CUSTOMER_EMAIL_ERROR_TEXT() As String
            Get
                Return ResourceManager.GetString("DBMANAGER_ADD_CUSTOMER_EMAIL_ERROR_TEXT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Error deleting a customer e-mail record: {0}.
        '''</summary>
        Friend ReadOnly Property DBManager_DeleteCustomerEmail() As String
            Get
                Return ResourceManager.GetString("DBManager_DeleteCustomerEmail", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Error deleting a station: {0}.
        '''</summary>
        Friend ReadOnly Property DBManager_DeleteStation() As String
            Get
                Return ResourceManager.GetString("DBManager_DeleteStation", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Error deleting a user: {0}.
        '''</summary>
        Friend ReadOnly Property DBManager_DeleteUser() As String
            Get
                Return ResourceManager.GetString("DBManager_DeleteUser", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Error deleting a sales order: {0}.
        '''</summary>
        Friend ReadOnly Property DBManager_DeletingSalesOrder() As String
            Get
                Return ResourceManager.GetString("DBManager_DeletingSalesOrder", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Error getting the customer e-mail list: {0}.
        '''</summary>
        Friend ReadOnly Property DBManager_GetCustomerEmail() As String
            Get
                Return ResourceManager.GetString("DBManager_GetCustomerEmail", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Error getting sales order headers: {0}.
        '''</summary>
        Friend ReadOnly Property DBManager_GetOrdHdr() As String
            Get
                Return ResourceManager.GetString("DBManager_GetOrdHdr", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Error getting the station list: {0}.
        '''</summary>
        Friend ReadOnly Property DBManager_GetStationList() As String
            Get
                Return ResourceManager.GetString("DBManager_GetStationList", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Error getting the user list: {0}.
        '''</summary>
        Friend ReadOnly Property DBManager_GetUserList() As String
            Get
                Return ResourceManager.GetString("DBManager_GetUserList", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Error getting the Sage customer list: {0}.
        '''</summary>
        Friend ReadOnly Property DBMANAGER_GET_SAGE_CUSTOMER_LIST_ERROR_TEXT() As String
            Get
                Return ResourceManager.GetString("DBMANAGER_GET_SAGE_CUSTOMER_LIST_ERROR_TEXT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Error getting the SMTP server settings: {0}.
        '''</summary>
        Friend ReadOnly Property DBMANAGER_GET_SMTP_SERVER_SETTINGS_ERROR_TEXT() As String
            Get
                Return ResourceManager.GetString("DBMANAGER_GET_SMTP_SERVER_SETTINGS_ERROR_TEXT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Error updating a customer e-mail record: {0}.
        '''</summary>
        Friend ReadOnly Property DBManager_UpdateCustomerEmail() As String
            Get
                Return ResourceManager.GetString("DBManager_UpdateCustomerEmail", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Error updating a station: {0}.
        '''</summary>
        Friend ReadOnly Property DBManager_UpdateStation() As String
            Get
                Return ResourceManager.GetString("DBManager_UpdateStation", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Error updating a user: {0}.
        '''</summary>
        Friend ReadOnly Property DBManager_UpdateUser() As String
            Get
                Return ResourceManager.GetString("DBManager_UpdateUser", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Error updating the SMTP server settings: {0}.
        '''</summary>
        Friend ReadOnly Property DBMANAGER_UPDATE_SMTP_SERVER_SETTINGS_ERROR_TEXT() As String
            Get
                Return ResourceManager.GetString("DBMANAGER_UPDATE_SMTP_SERVER_SETTINGS_ERROR_TEXT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Customer Email.
        '''</summary>
        Friend ReadOnly Property frmCustomerEmail_Text() As String
            Get
                Return ResourceManager.GetString("frmCustomerEmail_Text", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
