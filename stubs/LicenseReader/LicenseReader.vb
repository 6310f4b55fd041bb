' Stand-in for LicenseReader.exe, the external licence-reader program that
' HexagonLicensingHelper.GetLicenseForModuleNumber runs once per source. It prints the arguments it
' was given (MODULE=.. ORDER=.. SERVERNAME=..) and always answers 2, no licence (1 would be a licence).

Module LicenseReader

    Private Const NoLicense As Integer = 2

    Function Main(args As String()) As Integer
        Console.WriteLine("LicenseReader " & String.Join(" ", args))
        Return NoLicense
    End Function

End Module
