' Exposes a license option object of unknown type through typed properties, reading isLicensed,
' OptionName and OptionTypeName by name through reflection on every access rather than caching
' them. With no wrapped object, these return False or Nothing instead of calling reflection.
' ProductName is kept locally and never read from the wrapped object.
Imports System.Reflection

Public Class LicenseOptionHelper

    Private _licenseOption As Object = Nothing

    Public Sub New(licenseOption As Object)
        _licenseOption = licenseOption
    End Sub

    Public ReadOnly Property isLicensed() As Boolean
        Get
            If _licenseOption Is Nothing Then
                Return False
            Else
                ' The property is looked up on the object's runtime type, so any object with a
                ' readable isLicensed property works; CBool then converts the returned value.
                Return CBool(_licenseOption.GetType().InvokeMember("isLicensed", BindingFlags.GetProperty, Nothing, _licenseOption, Nothing))
            End If
        End Get
    End Property

    Public ReadOnly Property OptionName() As String
        Get
            If _licenseOption Is Nothing Then
                Return Nothing
            Else
                ' DirectCast only accepts a String or Nothing here; any other returned type throws
                ' InvalidCastException.
                Return DirectCast(_licenseOption.GetType().InvokeMember("OptionName", BindingFlags.GetProperty, Nothing, _licenseOption, Nothing), String)
            End If
        End Get
    End Property

    Public ReadOnly Property OptionTypeName() As String
        Get
            If _licenseOption Is Nothing Then
                Return Nothing
            Else
                Return DirectCast(_licenseOption.GetType().InvokeMember("OptionTypeName", BindingFlags.GetProperty, Nothing, _licenseOption, Nothing), String)
            End If
        End Get
    End Property

    Private _ProductName As String
    Property ProductName() As String
        Get
            Return _ProductName
        End Get
        Set(ByVal value As String)
            _ProductName = value
        End Set
    End Property

    Public Overrides Function ToString() As String
        ' For example, OptionName "Viewer" and OptionTypeName "Floating" give "Viewer (Floating)";
        ' with no wrapped object both are Nothing and the result is " ()".
        Return String.Format("{0} ({1})", OptionName, OptionTypeName)
    End Function
End Class
