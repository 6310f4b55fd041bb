' The rules the library rests on: the three-valued licence flags and their change events, and how
' LicenseOptionHelper reads a missing option or an object that lacks a property.

Imports System.ComponentModel

Public Class RuleTests

    ''' <summary>
    ''' VB three-valued OrElse: Nothing OrElse Nothing and Nothing OrElse False both give Nothing,
    ''' which GetValueOrDefault turns into False. Nothing OrElse True and True OrElse Nothing both
    ''' give True.
    ''' </summary>
    <Theory>
    <InlineData(Nothing, Nothing, False)>
    <InlineData(Nothing, False, False)>
    <InlineData(Nothing, True, True)>
    <InlineData(True, Nothing, True)>
    Public Sub IsLicensePresent_IsTrueOnlyWhenAFlagIsTrue(onLMS As Boolean?, onDongle As Boolean?, present As Boolean)
        ' The parameterless constructor reads nothing, so only the initializer sets the flags.
        Dim licenseModule As New HexagonLicenseModule() With {.IsPresentOnLMS = onLMS, .IsPresentOnDongle = onDongle}
        Assert.Equal(present, licenseModule.IsLicensePresent)
    End Sub

    <Fact>
    Public Sub SettingAFlag_RaisesPropertyChangedWithItsName()
        Dim licenseModule As New HexagonLicenseModule()
        Dim changed As New List(Of String)
        AddHandler licenseModule.PropertyChanged, Sub(sender As Object, e As PropertyChangedEventArgs) changed.Add(e.PropertyName)
        licenseModule.IsPresentOnLMS = False
        licenseModule.IsPresentOnDongle = False
        ' Each setter raises its own property name, in the order of assignment.
        Assert.Equal({"IsPresentOnLMS", "IsPresentOnDongle"}, changed)
    End Sub

    <Fact>
    Public Sub LicenseOptionHelper_WithNoOption_IsNotLicensedAndNamesNothing()
        Dim licenseOption As New LicenseOptionHelper(Nothing)
        Assert.False(licenseOption.isLicensed)
        Assert.Null(licenseOption.OptionName)
        Assert.Null(licenseOption.OptionTypeName)
        ' Nothing names concatenate as empty text, leaving only the space and the parentheses.
        Assert.Equal(" ()", licenseOption.ToString())
    End Sub

    <Fact>
    Public Sub LicenseOptionHelper_OverAnObjectLackingAProperty_ThrowsWhenItIsRead()
        ' Construction succeeds even though OptionTypeName is missing; the late-bound read fails
        ' only when the property is accessed, and it fails with MissingMethodException.
        Dim licenseOption As New LicenseOptionHelper(New With {.isLicensed = False, .OptionName = "Name"})
        Assert.Equal("Name", licenseOption.OptionName)
        Assert.Throws(Of MissingMethodException)(Function() licenseOption.OptionTypeName)
    End Sub

End Class
