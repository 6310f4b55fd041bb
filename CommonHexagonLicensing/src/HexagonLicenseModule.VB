Imports System.ComponentModel
Imports System.Windows

Public Class HexagonLicenseModule
    Implements INotifyPropertyChanged

    Sub New()

    End Sub
    Sub New(_modulNummer As Integer, _serverName As String, _licenseReaderApp As String, _enumReadOrder As ENUM_READ_LICENSE)
        Dim methodname As String = $"HexagonLicensingHelper - Sub New()"

        Try

            _ModuleNumber = _modulNummer

            ReadOrder = _enumReadOrder

            LicenseReaderApp = _licenseReaderApp

            '' get license Status
            Dim lmsPresent As Boolean? = Nothing
            Dim donglePresent As Boolean? = Nothing

            ReadOk = HexagonLicensingHelper.GetLicenseForModuleNumber(_modulNummer, _serverName, _licenseReaderApp, lmsPresent, donglePresent, _enumReadOrder)

            If ReadOk Then
                IsPresentOnLMS = lmsPresent
                IsPresentOnDongle = donglePresent
            End If

            OnPropertyChanged("IsPresentOnLMS")
            OnPropertyChanged("IsPresentOnDongle")

        Catch ex As Exception
            MessageBox.Show(ex.Message, methodname, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub


    Private _ModuleNumber As Integer
    Public Property ModuleNumber As Integer
        Get
            Return _ModuleNumber
        End Get
        Set(value As Integer)
            _ModuleNumber = value
        End Set
    End Property

    Private licenseReaderAppValue As String
    Public Property LicenseReaderApp As String
        Get
            Return licenseReaderAppValue
        End Get
        Set(value As String)
            licenseReaderAppValue = value
        End Set
    End Property

    Private _ReadOk As Boolean
    Public Property ReadOk As Boolean
        Get
            Return _ReadOk
        End Get
        Set(value As Boolean)
            _ReadOk = value
        End Set
    End Property

    Private _ReadOrder As ENUM_READ_LICENSE
    Public Property ReadOrder As ENUM_READ_LICENSE
        Get
            Return _ReadOrder
        End Get
        Set(value As ENUM_READ_LICENSE)
            _ReadOrder = value
        End Set
    End Property

    Private _IsPresentOnLMS As Boolean? = Nothing
    Public Property IsPresentOnLMS As Boolean?
        Get
            Return _IsPresentOnLMS
        End Get
        Set(value As Boolean?)
            _IsPresentOnLMS = value
            OnPropertyChanged("IsPresentOnLMS")
        End Set
    End Property

    Private _IsPresentOnDongle As Boolean? = Nothing
    Public Property IsPresentOnDongle As Boolean?
        Get
            Return _IsPresentOnDongle
        End Get
        Set(value As Boolean?)
            _IsPresentOnDongle = value
            OnPropertyChanged("IsPresentOnDongle")
        End Set
    End Property

    Public ReadOnly Property IsLicensePresent As Boolean
        Get
            Dim licensePresent As Boolean? = IsPresentOnLMS OrElse IsPresentOnDongle
            Return IIf(licensePresent.GetValueOrDefault(), True, False)
        End Get
    End Property

    Protected Overridable Sub OnPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

End Class
