' One test for each public operation of the library, called as the example calls it. The
' library reports its errors through MessageBox, which the stand-in writes to standard error, so
' each in-process call to the library is also asserted to show no message box.

Public Class LibraryTests

    ''' <summary>
    ''' CType keeps the value 5 even though ENUM_MODULE_NUMBER names only None.
    ''' </summary>
    Private Const ModuleNumber As Integer = 5
    Private Const ModuleParam As Integer = 0

    ''' <summary>
    ''' Swaps Console.Error for a StringWriter while the action runs. Finally restores the real
    ''' writer even if the action throws, and an empty result means nothing reached standard error.
    ''' </summary>
    Private Shared Function MessageBoxesDuring(action As Action) As String
        Dim errors As New StringWriter()
        Dim standardError As TextWriter = Console.Error
        Console.SetError(errors)
        Try
            action()
        Finally
            Console.SetError(standardError)
        End Try
        Return errors.ToString()
    End Function

    ''' <summary>
    ''' Runs Example.exe in its own process under mono. Each case expects the reader to be asked
    ''' first in the given order and then in the other, e.g. DONGLE gives ORDER=DONGLE and then
    ''' ORDER=LMS.
    ''' </summary>
    <Theory>
    <InlineData("LMS", "ORDER=LMS", "ORDER=DONGLE")>
    <InlineData("DONGLE", "ORDER=DONGLE", "ORDER=LMS")>
    Public Sub LicenseModule_AsksTheReaderInTheGivenOrder(readOrder As String, first As String, second As String)
        Dim folder As String = Path.GetDirectoryName(GetType(LibraryTests).Assembly.Location)
        Dim info As New ProcessStartInfo("mono", $"""{Path.Combine(folder, "Example.exe")}"" {ModuleNumber} srv1 {readOrder}") With {
            .UseShellExecute = False, .RedirectStandardOutput = True}
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Dim lines As List(Of String)
        Using example As Process = Process.Start(info)
            ' The output is read to its end before WaitForExit, so the child cannot block on a
            ' full output pipe. Splitting on LF and trimming the line ends removes any CR left by
            ' CRLF output.
            lines = example.StandardOutput.ReadToEnd().Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(l) l.TrimEnd()).ToList()
            example.WaitForExit()
        End Using

        Dim asked = lines.Where(Function(l) l.StartsWith("LicenseReader ")).ToList()
        ' Equality over the list demands exactly two reader lines, in this order.
        Assert.Equal({$"LicenseReader MODULE={ModuleNumber} {first} SERVERNAME=srv1", $"LicenseReader MODULE={ModuleNumber} {second} SERVERNAME=srv1"}, asked)
        ' ReadOk=True with both flags False means the read succeeded but neither source reported a
        ' licence.
        Assert.Contains("HexagonLicenseModule: ReadOk=True IsPresentOnLMS=False IsPresentOnDongle=False IsLicensePresent=False", lines)
    End Sub

    <Fact>
    Public Sub LicenseModule_WithAReaderThatDoesNotExist_ReadsNothing()
        Dim licenseModule As HexagonLicenseModule = Nothing
        ' The constructor catches its own errors and shows them as a message box, so an empty
        ' capture shows it caught nothing. The flags stay Nothing because they are copied only
        ' when ReadOk is True.
        Assert.Empty(MessageBoxesDuring(Sub() licenseModule = New HexagonLicenseModule(ModuleNumber, "srv1", "Missing.exe", ENUM_READ_LICENSE.LMS)))
        Assert.False(licenseModule.ReadOk)
        Assert.Null(licenseModule.IsPresentOnLMS)
        Assert.Null(licenseModule.IsPresentOnDongle)
    End Sub

    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub ModuleIsLicensed_AfterInit_AsksTheLicensingLibrary(dongle As Boolean)
        ' Starts True so that the later False proves the call assigned it.
        Dim licensed As Boolean = True
        Assert.Empty(MessageBoxesDuring(
            Sub()
                If dongle Then
                    HexagonLicensingHelper.Default.InitHasp()
                Else
                    HexagonLicensingHelper.Default.InitLMS("srv1")
                End If
                ' Runs inside the same captured action as the Init call, so a message box from
                ' either one fails the test.
                licensed = HexagonLicensingHelper.Default.ModuleIsLicensed(ModuleNumber, ModuleParam)
            End Sub))
        Assert.False(licensed)
    End Sub

    <Fact>
    Public Sub ModuleIsLicensedOnLMS_AsksTheLicensingLibrary()
        Dim licensed As Boolean = True
        ' No Init precedes this call; the server names go in directly.
        Assert.Empty(MessageBoxesDuring(Sub() licensed = HexagonLicensingHelper.Default.ModuleIsLicensedOnLMS(CType(ModuleNumber, ENUM_MODULE_NUMBER), ModuleParam, "srv1")))
        Assert.False(licensed)
    End Sub

    <Fact>
    Public Sub ModuleIsLicensedOnDongle_AsksTheLicensingLibrary()
        Dim licensed As Boolean = True
        Assert.Empty(MessageBoxesDuring(Sub() licensed = HexagonLicensingHelper.Default.ModuleIsLicensedOnDongle(CType(ModuleNumber, ENUM_MODULE_NUMBER), ModuleParam)))
        Assert.False(licensed)
    End Sub

    <Fact>
    Public Sub ModuleReadAllMethodsFromDongle_ReadsModules0To200()
        Dim flags As Dictionary(Of Integer, Boolean) = Nothing
        Assert.Empty(MessageBoxesDuring(Sub() flags = HexagonLicensingHelper.Default.ModuleReadAllMethodsFromDongle(ModuleNumber, ModuleParam)))
        ' Enumerable.Range(0, 201) yields the 201 keys 0 through 200, in order.
        Assert.Equal(Enumerable.Range(0, 201), flags.Keys)
        Assert.DoesNotContain(True, flags.Values)
    End Sub

    <Fact>
    Public Sub ModuleReadAllMethodsFromLMS_ListsTheLicensingLibrarysMethods()
        Dim methods As Reflection.MethodInfo() = Nothing
        Assert.Empty(MessageBoxesDuring(Sub() methods = HexagonLicensingHelper.Default.ModuleReadAllMethodsFromLMS(ModuleNumber, ModuleParam)))
        ' The five names must all appear among the returned method names, and extra methods are
        ' allowed.
        Assert.Subset(New HashSet(Of String)(methods.Select(Function(m) m.Name)), New HashSet(Of String)({"Init", "ModuleIsLicensed", "HaspIsOk", "GetOptions", "GetOptionTypeName"}))
    End Sub

    <Fact>
    Public Sub GetOptions_WhenTheLibraryListsNone_LeavesTheCallersListAsItWas()
        ' The list is filled beforehand, so a call that lists nothing must leave it unchanged
        ' rather than clear it.
        Dim kept As New LicenseOptionHelper(Nothing)
        Dim options As New List(Of LicenseOptionHelper) From {kept}
        Dim listed As Boolean = True
        Assert.Empty(MessageBoxesDuring(Sub() listed = HexagonLicensingHelper.Default.GetOptions(Product.None, OptionType.None, options)))
        Assert.False(listed)
        Assert.Equal({kept}, options)
    End Sub

    <Fact>
    Public Sub GetOptionTypeName_NamesTheOptionType()
        Dim name As String = Nothing
        Assert.Empty(MessageBoxesDuring(Sub() name = HexagonLicensingHelper.Default.GetOptionTypeName(OptionType.None)))
        Assert.Equal("None", name)
    End Sub

    <Fact>
    Public Sub LicenseOptionHelper_ReadsAnyOptionByName()
        ' Any object with these three properties works, since they are read by name; an anonymous
        ' type is enough here.
        Dim licenseOption As New LicenseOptionHelper(New With {.isLicensed = False, .OptionName = "Name", .OptionTypeName = "Type"})
        Assert.False(licenseOption.isLicensed)
        Assert.Equal("Name (Type)", licenseOption.ToString())
    End Sub

End Class
