Imports System.Runtime.Serialization

''' <summary>
''' A class representing an alert email object
''' </summary>
<Serializable()>
<DataContract()>
Public Class AlertEmailRecord

    ''' <summary>
    ''' The email alert type
    ''' </summary>
    <DataMember()>
    Public Property emailAlertType As Integer

    ''' <summary>
    ''' The email alert description
    ''' </summary>
    <DataMember()>
    Public Property emailAlertDescription As String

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
    ''' Creates a new instance of an AlertEmailRecord given reply to email address
    ''' </summary>
    ''' <param name="ReplyToEmailAddress">The reply to email address</param>
    Public Sub New(ByVal ReplyToEmailAddress As String)
        ' The parameter shadows the property, so MyClass is needed to assign the property. The
        ' parameterless constructor runs first to set CreatedDate and ModifiedDate.
        MyClass.New()
        MyClass.ReplyToEmailAddress = ReplyToEmailAddress
    End Sub

    ''' <summary>
    ''' Creates a new instance of an AlertEmailRecord
    ''' </summary>
    Public Sub New()
        ' Local time from two separate Date.Now calls. DataContract deserialization does not run
        ' this, so loaded records keep their transmitted dates.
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
            ' Splits on comma or semicolon and trims afterward. An all-space piece such as in
            ' "a@x, ;b@y" survives RemoveEmptyEntries and becomes an empty entry. EmailAddresses
            ' must not be Nothing, or Split throws.
            For Each AddressLine In EmailAddresses.Split(",;".ToCharArray(), StringSplitOptions.RemoveEmptyEntries).ToList
                s.Add(AddressLine.Trim)
            Next
            ' Each read builds a fresh list. Editing it does not change EmailAddresses.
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
            ' Same parsing as EmailAddressList. CCEmailAddresses must not be Nothing.
            For Each AddressLine In CCEmailAddresses.Split(",;".ToCharArray(), StringSplitOptions.RemoveEmptyEntries).ToList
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
        Return String.Format("emailAlertType:{0}, emailAlertDescription:{1}, EmailAddresses:{2}, CCEmailAddresses:{3}, ReplyToEmailAddress:{4}, CreatedDate:{5}, ModifiedDate:{6}", emailAlertType, emailAlertDescription, EmailAddresses, CCEmailAddresses, ReplyToEmailAddress, CreatedDate, ModifiedDate)
    End Function
End Class
