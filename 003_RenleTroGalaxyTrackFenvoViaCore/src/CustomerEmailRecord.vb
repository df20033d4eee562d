Imports System.Runtime.Serialization

''' <summary>
''' A class representing a customer email object
''' </summary>
<Serializable()>
<DataContract()>
Public Class CustomerEmailRecord

    ''' <summary>
    ''' The table of these records and its column names, which are also the SQL parameter names.
    ''' </summary>
    Public Const TABLE_NAME As String = "CustomerEmail"
    Public Const PROP_CUST_ID As String = "CustID"
    Public Const PROP_CUST_NAME As String = "CustName"
    Public Const PROP_EMAIL_ADDRESSES As String = "EmailAddresses"
    Public Const PROP_CC_EMAIL_ADDRESSES As String = "CCEmailAddresses"
    Public Const PROP_REPLY_TO_EMAIL_ADDRESS As String = "ReplyToEmailAddress"
    Public Const PROP_SUBJECT As String = "Subject"
    Public Const PROP_TEXT_BODY As String = "TextBody"
    Public Const PROP_CREATED_DATE As String = "CreatedDate"
    Public Const PROP_LAST_PROCESSED As String = "LastProcessed"


    ''' <summary>
    ''' The customer number
    ''' </summary>
    <DataMember()>
    Public Property CustID As String

    ''' <summary>
    ''' The customer name
    ''' </summary>
    <DataMember()>
    Public Property CustName As String

    ''' <summary>
    ''' The email addresses as delimited string
    ''' </summary>
    <DataMember()>
    Public Property EmailAddresses As String

    ''' <summary>
    ''' The CC email addresses as delimited string
    ''' </summary>
    <DataMember()>
    Public Property CCEmailAddresses As String

    ''' <summary>
    ''' The Reply to email address
    ''' </summary>
    <DataMember()>
    Public Property ReplyToEmailAddress As String

    ''' <summary>
    ''' The email subject line
    ''' </summary>
    <DataMember()>
    Public Property Subject As String

    ''' <summary>
    ''' The email body text
    ''' </summary>
    <DataMember()>
    Public Property TextBody As String

    ''' <summary>
    ''' The DateTime when the record was created
    ''' </summary>
    <DataMember()>
    Public Property CreatedDate As Date

    ''' <summary>
    ''' The DateTime when the messgae template record was last modified
    ''' </summary>
    <DataMember()>
    Public Property ModifiedDate As Date


    ''' <summary>
    ''' Creates a new instance of a CustomerEmailRecord given reply to email address, subject and TextBody
    ''' </summary>
    ''' <param name="ReplyToEmailAddress">The reply to email address</param>
    ''' <param name="Subject">The email subject line</param>
    ''' <param name="TextBody">The email text body</param>
    Public Sub New(ByVal ReplyToEmailAddress As String, ByVal Subject As String, ByVal TextBody As String)
        ' The parameters share the property names, so the MyClass qualifier is what makes these
        ' assignments reach the properties instead of the parameters. The parameterless
        ' constructor runs first so both date stamps are set.
        MyClass.New()
        MyClass.ReplyToEmailAddress = ReplyToEmailAddress
        MyClass.Subject = Subject
        MyClass.TextBody = TextBody
    End Sub

    ''' <summary>
    ''' Creates a new instance of a CustomerEmailRecord
    ''' </summary>
    Public Sub New()
        ' Local time, not UTC, and read by two separate Date.Now calls, so the stamps may differ
        ' slightly. Deserialized records skip this constructor and keep only the transmitted
        ' dates.
        CreatedDate = Date.Now
        ModifiedDate = Date.Now
    End Sub

    ''' <summary>
    ''' Returns a list of EmailAddresses
    ''' </summary>
    ''' <value>EmailAddressList</value>
    ''' <returns>Returns a list of EmailAddresses</returns>
    ''' <remarks>Returns a list of EmailAddresses</remarks>
    Public ReadOnly Property EmailAddressList() As List(Of String)
        Get
            Dim s As New List(Of String)
            ' Splits on comma or semicolon. Empty pieces are dropped before trimming, so "a@x;;
            ' b@y" gives "a@x" and "b@y", but "a@x, ;b@y" also yields an empty entry from the
            ' space-only piece. An EmailAddresses of Nothing gives an empty list.
            For Each AddressLine In If(EmailAddresses, String.Empty).Split(",;".ToCharArray(), StringSplitOptions.RemoveEmptyEntries).ToList
                s.Add(AddressLine.Trim)
            Next
            ' A new list is built on each read, so changes to it never write back to
            ' EmailAddresses.
            Return s
        End Get
    End Property

    ''' <summary>
    ''' Returns a list of cc EmailAddresses
    ''' </summary>
    ''' <value>CCEmailAddressList</value>
    ''' <returns>Returns a list of cc EmailAddresses</returns>
    ''' <remarks>Returns a list of CC EmailAddresses</remarks>
    Public ReadOnly Property CCEmailAddressList() As List(Of String)
        Get
            Dim s As New List(Of String)
            ' Same parsing rules as EmailAddressList. A CCEmailAddresses of Nothing gives an empty list.
            For Each AddressLine In If(CCEmailAddresses, String.Empty).Split(",;".ToCharArray(), StringSplitOptions.RemoveEmptyEntries).ToList
                s.Add(AddressLine.Trim)
            Next
            Return s
        End Get
    End Property

    ''' <summary>
    ''' Returns a <see cref="System.String" /> that represents this instance.
    ''' </summary>
    ''' <returns>
    ''' A <see cref="System.String" /> that represents this instance.
    ''' </returns>
    Public Overrides Function ToString() As String
        Return String.Format("CustID:{0}, CustName:{1}, EmailAddresses:{2}, CCEmailAddresses:{3}, ReplyToEmailAddress:{4}, Subject:{5}, TextBody:{6}, CreatedDate:{7}, ModifiedDate:{8}", CustID, CustName, EmailAddresses, CCEmailAddresses, ReplyToEmailAddress, Subject, TextBody, CreatedDate, ModifiedDate)
    End Function
End Class
