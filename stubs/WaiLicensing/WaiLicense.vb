' Stand-in for WaiLicensing.dll, the maker's licensing library, which asks a licence server or a
' dongle. Neither can be had here, so it always refuses: no module is licensed, no dongle is found,
' no option is listed. It holds only the members that Common.HexagonLicensing calls by reflection;
' the root namespace WaiLicensing gives WaiLicensing.WaiLicense and WaiLicensing.LicenseOption.

Public Class WaiLicense

    ''' <summary>HaspIsOk's status when no dongle answers; 0 would mean a dongle is present.</summary>
    Private Const NoDongle As Integer = 1

    ''' <summary>Server mode with a list of server names, or dongle mode.</summary>
    Public Shared Sub Init(useServer As Boolean, serverNames As String)
    End Sub

    ''' <summary>The module number comes as an Integer or as any caller's enum.</summary>
    Public Shared Function ModuleIsLicensed(moduleNumber As Object, moduleParam As Integer) As Boolean
        Return False
    End Function

    Public Shared Function HaspIsOk() As Integer
        Return NoDongle
    End Function

    ''' <summary>Fills options with the product's options of that type; it has none.</summary>
    Public Shared Function GetOptions(product As [Enum], optionType As [Enum], options As List(Of LicenseOption)) As Boolean
        Return False
    End Function

    Public Shared Function GetOptionTypeName(optionType As [Enum]) As String
        Return optionType.ToString()
    End Function

End Class

Public Class LicenseOption
    Public ReadOnly Property isLicensed As Boolean
    Public ReadOnly Property OptionName As String
    Public ReadOnly Property OptionTypeName As String
End Class
