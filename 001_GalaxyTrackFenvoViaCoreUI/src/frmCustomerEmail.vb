''' <summary>
''' Declares frmCustomerEmail as a public class with an empty body.
''' </summary>
Public Class frmCustomerEmail

End Class
