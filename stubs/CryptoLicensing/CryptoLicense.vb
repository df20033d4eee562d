' Stand-in for LogicNP.CryptoLicensing's CryptoLicense. It validates nothing: no licence key
' yields a machine code, so the station licence check always refuses.
Namespace LogicNP.CryptoLicensing

    Public Class CryptoLicense

        Public Sub New(LicenseCode As String, ValidationKey As String)
        End Sub

        Public ReadOnly Property MachineCodeAsString As String
            Get
                Return String.Empty
            End Get
        End Property

    End Class

End Namespace
