''' <summary>
''' Builds the per-machine data folder: common application data, then company name, then product
''' name, each with invalid path characters trimmed from its ends only. The path is computed once
''' and then cached.
''' </summary>
Module GlobalFunctions
    Friend Function CoreAppDataPath() As String
        Static mv_strCoreAppDataPath As String = Nothing

        If mv_strCoreAppDataPath Is Nothing Then
            mv_strCoreAppDataPath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData)
            mv_strCoreAppDataPath = System.IO.Path.Combine(mv_strCoreAppDataPath, My.Application.Info.CompanyName.Trim(System.IO.Path.GetInvalidPathChars))
            mv_strCoreAppDataPath = System.IO.Path.Combine(mv_strCoreAppDataPath, My.Application.Info.ProductName.Trim(System.IO.Path.GetInvalidPathChars))
        End If

        Return mv_strCoreAppDataPath
    End Function

End Module
