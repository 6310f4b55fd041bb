' Starts the library as a caller does:
'   Example.exe moduleNumber serverNames LMS|DONGLE [licenseReaderApp]
' and prints one line for each of its public operations.

Module Example

    ''' <summary>
    ''' Returns 1 with a usage line when fewer than three arguments are given, and 0 after printing
    ''' every result; a non-numeric module number makes CInt throw, and an unknown order name makes
    ''' Enum.Parse throw.
    ''' </summary>
    Function Main(args As String()) As Integer
        If args.Length < 3 Then
            Console.Error.WriteLine("usage: Example.exe moduleNumber serverNames LMS|DONGLE [licenseReaderApp]")
            Return 1
        End If
        Dim moduleNumber As Integer = CInt(args(0))
        Dim serverNames As String = args(1)
        ' The parse ignores case, so "dongle" and "Dongle" both give ENUM_READ_LICENSE.DONGLE.
        Dim readOrder As ENUM_READ_LICENSE = CType([Enum].Parse(GetType(ENUM_READ_LICENSE), args(2), True), ENUM_READ_LICENSE)
        Dim licenseReaderApp As String = If(args.Length > 3, args(3), "LicenseReader.exe")
        Const moduleParam As Integer = 0

        ' The constructor reads the licence at once; IsLicensePresent is True only when one of the
        ' two flags is True.
        Dim licenseModule As New HexagonLicenseModule(moduleNumber, serverNames, licenseReaderApp, readOrder)
        Console.WriteLine($"HexagonLicenseModule: ReadOk={licenseModule.ReadOk} IsPresentOnLMS={licenseModule.IsPresentOnLMS} IsPresentOnDongle={licenseModule.IsPresentOnDongle} IsLicensePresent={licenseModule.IsLicensePresent}")

        Dim helper As HexagonLicensingHelper = HexagonLicensingHelper.Default
        ' DONGLE initialises the helper for the dongle, and every other order initialises it for
        ' the server list. This happens before ModuleIsLicensed, which is given no source of its
        ' own.
        If readOrder = ENUM_READ_LICENSE.DONGLE Then
            helper.InitHasp()
        Else
            helper.InitLMS(serverNames)
        End If
        Console.WriteLine($"ModuleIsLicensed: {helper.ModuleIsLicensed(moduleNumber, moduleParam)}")
        Console.WriteLine($"ModuleIsLicensedOnLMS: {helper.ModuleIsLicensedOnLMS(CType(moduleNumber, ENUM_MODULE_NUMBER), moduleParam, serverNames)}")
        Console.WriteLine($"ModuleIsLicensedOnDongle: {helper.ModuleIsLicensedOnDongle(CType(moduleNumber, ENUM_MODULE_NUMBER), moduleParam)}")

        Dim flags = helper.ModuleReadAllMethodsFromDongle(moduleNumber, moduleParam)
        ' The ?. operators leave both counts blank if the call returns Nothing.
        Console.WriteLine($"ModuleReadAllMethodsFromDongle: {flags?.Count} entries, {flags?.Values.Where(Function(licensed) licensed).Count()} licensed")
        Dim methods = helper.ModuleReadAllMethodsFromLMS(moduleNumber, moduleParam)
        Console.WriteLine($"ModuleReadAllMethodsFromLMS: {If(methods Is Nothing, "", String.Join(" ", methods.Select(Function(m) m.Name)))}")

        Dim options As New List(Of LicenseOptionHelper)
        ' Interpolation evaluates its holes left to right, so options.Count is read after
        ' GetOptions has filled the list.
        Console.WriteLine($"GetOptions: {helper.GetOptions(Product.None, OptionType.None, options)}, {options.Count} options")
        For Each licenseOption In options
            Console.WriteLine($"  {licenseOption} isLicensed={licenseOption.isLicensed}")
        Next
        Console.WriteLine($"GetOptionTypeName: {helper.GetOptionTypeName(OptionType.None)}")
        Return 0
    End Function

End Module
