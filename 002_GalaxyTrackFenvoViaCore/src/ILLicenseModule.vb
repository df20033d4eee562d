''' <summary>
''' Friend, so visible only inside this assembly; it has no members.
''' </summary>
Friend Class ILLicenseModule
End Class
