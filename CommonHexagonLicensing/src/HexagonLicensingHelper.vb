' Wraps a licensing library, WaiLicensing.dll, which is loaded at run time from the folder of this
' assembly and driven only through reflection, so there is no compile-time reference to it. The
' instance methods share one lazily loaded assembly and two cached types, and most public methods
' call LoadAssembly first and then GetWaiLicensingType or GetWaiLicensingoptionType, in that
' order. The OnLMS, OnDongle and ReadAll methods do not use that cache: each loads the DLL itself,
' calls the static Init with a mode flag and optional server names, and then queries the library.
' GetLicenseForModuleNumber takes a separate route: it runs an external reader program and reads
' its exit code. Errors are written to the trace and shown in a message box, not rethrown.
Option Strict Off
Option Explicit On
Imports System.Reflection
Imports System.IO
Imports System.Diagnostics
Imports System.Runtime.InteropServices
Imports System.Linq
Imports System.Windows

''' <summary>
''' Default exposes one shared instance, but New is public, and each instance keeps its own cache of
''' the loaded assembly and types.
''' </summary>
<Serializable()>
Public Class HexagonLicensingHelper


#Region "API-Win32"
    Private Const MaxPath As Integer = 260
#End Region

#Region "Fields"

    ''' <summary>
    ''' Prefix for most trace messages and for some message-box titles.
    ''' </summary>
    Private Const ConstClassName As String = "HexagonLicensingHelper"

    ''' <summary>
    ''' Filled once by LoadAssembly. It stays Nothing if the DLL file was not found, so code that
    ''' reads it has to check it.
    ''' </summary>
    Private _waiLicensingAss As Assembly = Nothing
    ''' <summary>
    ''' Cached WaiLicensing.WaiLicense type, resolved on first use by GetWaiLicensingType. Its
    ''' static members Init, ModuleIsLicensed, GetOptions and GetOptionTypeName are called through
    ''' reflection.
    ''' </summary>
    Private _waiLicensingType As Type = Nothing
    ''' <summary>
    ''' Cached WaiLicensing.LicenseOption type, which GetOptions needs to build a list with the
    ''' right element type.
    ''' </summary>
    Private _waiLicensingOptionType As Type = Nothing

#End Region

#Region "New"

    ''' <summary>
    ''' Created on the first read; the same instance is returned after that. It is stored in
    ''' _default further down.
    ''' </summary>
    Public Shared ReadOnly Property [Default] As HexagonLicensingHelper
        Get
            If _default Is Nothing Then
                _default = New HexagonLicensingHelper()
            End If
            Return _default
        End Get
    End Property
    ''' <summary>
    ''' Asks an external reader program, found next to the running executable, whether a module is
    ''' licensed, trying two sources in turn. The reader gets MODULE, ORDER and SERVERNAME on its
    ''' command line and answers through its exit code, where 1 means the license exists. The first
    ''' source that answers 1 sets its ByRef flag to True and ends the search. A source that is
    ''' tried without success sets its flag to False, and a source that is never tried keeps the
    ''' caller's value. Returns True once the reader has run, licensed or not, and False when a file
    ''' is missing or an exception occurs.
    ''' </summary>
    Public Shared Function GetLicenseForModuleNumber(ByVal _moduleNumber As Integer, ByVal _serverName As String, ByVal _licenseReaderApp As String, ByRef _outIsLicenseOnLMS As Boolean?, ByRef _outIsLicenseOnDongle As Boolean?, ByVal _enumReadOrder As ENUM_READ_LICENSE) As Boolean
        Dim retVal As Boolean = False
        Dim methodName As String = String.Format("{0} - {1}({2})", ConstClassName, "GetLicenseForModuleNumber", _moduleNumber)
        Try
            Trace.WriteLine(methodName)
            ' We need to start the LicenseReader.exe from the Application path
            Dim appfull As String = Environment.GetCommandLineArgs()(0)
            ' Element 0 of the command-line arguments is the path of the running program, so the
            ' reader is looked up in that program's folder.
            Dim app As New FileInfo(appfull)
            If Not app.Exists Then
                ' Should never happen
                Trace.WriteLine($"Current application not found: {app.FullName}")
                retVal = False
                Exit Try
            End If
            ' Plain concatenation with a backslash, so _licenseReaderApp has to be a file name
            ' relative to that folder.
            Dim appLicenseReaderfull As String = app.DirectoryName & "\" & _licenseReaderApp
            Dim appLicenseReader As New FileInfo(appLicenseReaderfull)

            If Not appLicenseReader.Exists Then
                ' Should never happen
                Trace.WriteLine($"License reader app not found: {appLicenseReader.FullName}")
                retVal = False
                Exit Try
            End If
            Trace.WriteLine($"License reader application found: {appLicenseReader.FullName}")

            ' One Process object and one start-info object serve both attempts; only Arguments
            ' changes between them.
            Dim proc As New Process()
            Dim procInfo As New ProcessStartInfo With {.FileName = appLicenseReader.FullName}
            ' LMS comes first by default, and passing DONGLE swaps the order. For example, DONGLE
            ' gives the sequence DONGLE, LMS, so a dongle license is reported without starting the
            ' reader a second time.
            Dim theList As ENUM_READ_LICENSE() = {ENUM_READ_LICENSE.LMS, ENUM_READ_LICENSE.DONGLE}
            If _enumReadOrder = ENUM_READ_LICENSE.DONGLE Then
                theList = {ENUM_READ_LICENSE.DONGLE, ENUM_READ_LICENSE.LMS}
            End If
            For Each readOrder As ENUM_READ_LICENSE In theList.ToList
                ' StartInfo holds a reference to procInfo, so the Arguments set on the next line
                ' still apply when Start runs.
                proc.StartInfo = procInfo
                ' ORDER="LMS"|"DONGLE" defaults to "LMS"
                procInfo.Arguments = String.Format("MODULE={0} ORDER={1} SERVERNAME={2}", _moduleNumber, readOrder, _serverName)
                ' Formatting the enum with {1} writes its name, so for module 12 read from the
                ' dongle the reader sees MODULE=12 ORDER=DONGLE followed by the server name.
                proc.Start()
                ' Only wait for 60 seconds...
                proc.WaitForExit(60000)
                Trace.WriteLine($"Arguments: {procInfo.Arguments}")
                ' If the reader has not exited within the 60-second wait, reading ExitCode throws.
                ' The catch then shows the message and the method returns False.
                Select Case readOrder
                    Case ENUM_READ_LICENSE.DONGLE
                        ' Set to False before the test, so any exit code other than 1 counts as no
                        ' license on the dongle.
                        _outIsLicenseOnDongle = False ' 1|2 License Exists | No License
                        If proc.ExitCode = 1 Then
                            _outIsLicenseOnDongle = True
                            Trace.WriteLine($"IsLicenseOnDongle: {_outIsLicenseOnDongle}")
                            retVal = True
                            ' Exit Try leaves the loop and the Try block at once, which skips the
                            ' second source and the final assignment below.
                            Exit Try
                        End If
                        Trace.WriteLine($"IsLicenseOnDongle: {_outIsLicenseOnDongle}")
                    Case ENUM_READ_LICENSE.LMS
                        _outIsLicenseOnLMS = False    ' 1|2 License Exists | No License
                        If proc.ExitCode = 1 Then
                            _outIsLicenseOnLMS = True
                            Trace.WriteLine($"IsLicenseOnLMS: {_outIsLicenseOnLMS}")
                            retVal = True
                            Exit Try
                        End If
                        Trace.WriteLine($"IsLicenseOnLMS: {_outIsLicenseOnLMS}")
                End Select

            Next
            ' Reached only when neither source returned 1. The run still counts as a success, and
            ' both flags now read False.
            retVal = True

        Catch ex As Exception
            ' retVal is still False here, because it becomes True only on paths that leave the Try
            ' without throwing.
            MessageBox.Show(ex.Message, methodName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return retVal
    End Function

    ''' <summary>
    ''' Resolves WaiLicensing.LicenseOption once and caches it. Returns Nothing when loading fails,
    ''' when the assembly file was absent or when the type is not in it; a later call tries again
    ''' because the cache is still empty.
    ''' </summary>
    Private Function GetWaiLicensingoptionType() As Type
        Dim result As Type = Nothing
        Dim methodName As String = String.Format("{0} - {1}", ConstClassName, "GetWaiLicensingoptionType")
        Try
            Trace.WriteLine("WaiLicensingHelper - GetWaiLicensingoptionType()")
            If _waiLicensingOptionType Is Nothing Then
                If Not LoadAssembly() Then
                    Return Nothing
                End If
                ' LoadAssembly returns True even when WaiLicensing.dll did not exist, so the
                ' assembly reference is checked on its own here.
                If _waiLicensingAss IsNot Nothing Then
                    Trace.WriteLine("WaiLicensingHelper - GetWaiLicensingoptionType() _waiLicensingAss IsNot Nothing")
                    _waiLicensingOptionType = _waiLicensingAss.GetType("WaiLicensing.LicenseOption")
                    If _waiLicensingOptionType Is Nothing Then
                        Trace.WriteLine("WaiLicensingHelper - GetWaiLicensingoptionType() _waiLicensingOptionType Is Nothing")
                    End If
                End If
            End If
            Return _waiLicensingOptionType
        Catch ex As Exception
            MessageBox.Show(ex.Message, methodName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        ' Reached only after an exception, and returns Nothing.
        Return result
    End Function

    ''' <summary>
    ''' Resolves and caches WaiLicensing.WaiLicense. If the DLL was missing, _waiLicensingAss is
    ''' still Nothing and GetType throws; if the type is absent, ToString on the Nothing result
    ''' throws. Either way the catch shows a message and Nothing is returned, and the empty cache
    ''' makes the next call try again.
    ''' </summary>
    Private Function GetWaiLicensingType() As Type
        Dim result As Type = Nothing
        Try
            Trace.WriteLine(String.Format("{0} - {1}", ConstClassName, "GetWaiLicensingType"))
            If _waiLicensingType Is Nothing Then
                If Not LoadAssembly() Then
                    Trace.WriteLine(String.Format("{0} - {1} LoadAssembly is False", ConstClassName, "GetWaiLicensingType"))
                    Return Nothing
                End If
                _waiLicensingType = _waiLicensingAss.GetType("WaiLicensing.WaiLicense")
                Trace.WriteLine(String.Format("{0} - {1} {2}: {3}", ConstClassName, "GetWaiLicensingType", "_waiLicensingType", _waiLicensingType.ToString))
            End If
            Return _waiLicensingType
        Catch ex As Exception
            MessageBox.Show(ex.Message, "GetWaiLicensingType", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Backing store for Default.
    ''' </summary>
    Private Shared _default As HexagonLicensingHelper = Nothing

    ''' <summary>
    ''' Does nothing; loading waits until the first method that needs the licensing assembly.
    ''' </summary>
    Public Sub New()
    End Sub

#End Region
    ''' <summary>
    ''' Loads WaiLicensing.dll from the folder of this assembly on the first call and caches it;
    ''' later calls return True at once. Returns False only when this assembly has no file location
    ''' or when an exception occurs. In every other case it returns True, including when the DLL
    ''' file does not exist and nothing was loaded.
    ''' </summary>
    Private Function LoadAssembly() As Boolean
        Dim result As Boolean = False
        Dim fullAssemblyName As String = String.Empty
        Dim fullLocalAssemblyName As String = String.Empty
        Try
            If _waiLicensingAss Is Nothing Then
                Trace.WriteLine(String.Format("{0} - {1}", ConstClassName, "LoadAssembly"))
                Trace.WriteLine(String.Format("{0} - {1} _waiLicensingAss Is Nothing", ConstClassName, "LoadAssembly"))
                ' Location is empty for an assembly loaded from bytes instead of a file, and then
                ' there is no folder to search.
                Dim location As String = Assembly.GetAssembly(Me.GetType).Location
                Trace.WriteLine(String.Format("{0} - {1} AssemblyLocation: {2}", ConstClassName, "LoadAssembly", location))
                If String.IsNullOrEmpty(location) Then
                    Return result
                End If
                fullLocalAssemblyName = Path.GetDirectoryName(Assembly.GetExecutingAssembly.Location)
                Trace.WriteLine(String.Format("{0} - {1} {2}: {3}", ConstClassName, "LoadAssembly", "ExecutingAssemblyLocation", fullLocalAssemblyName))
                fullAssemblyName = fullLocalAssemblyName & "\" & "WaiLicensing.dll"
                If File.Exists(fullAssemblyName) Then
                    Trace.WriteLine(String.Format("{0} - {1} AssemblyFullname: {2}", ConstClassName, "LoadAssembly", fullAssemblyName))
                    ' LoadFile loads that exact path. The result goes into the shared field, so
                    ' every later cached lookup reuses it.
                    _waiLicensingAss = Assembly.LoadFile(fullAssemblyName)

                    Dim versionInfo = _waiLicensingAss.GetName().Version
                    Trace.WriteLine(String.Format("{0} - {1} AssemblyVersion: {2}", ConstClassName, "LoadAssembly", versionInfo))
                End If
                Trace.WriteLine(String.Format("{0} - {1} All done", ConstClassName, "LoadAssembly"))
            End If
            result = True
        Catch ex As Exception
            Trace.WriteLine(String.Format("{0} - {1} Exception: {2}", ConstClassName, "LoadAssembly", ex.Message))
            MessageBox.Show(ex.Message & Environment.NewLine & Environment.NewLine & fullAssemblyName, "WaiLicensingHelper - LoadAssembly()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Does the same lookup as LoadAssembly but keeps nothing. Each call loads the file with
    ''' LoadFrom and returns the assembly, or Nothing when the location is empty, the file is absent
    ''' or an exception occurs. The result is not stored in _waiLicensingAss.
    ''' </summary>
    Private Function LoadAssemblyNeu() As Assembly
        Dim result As Assembly = Nothing
        Dim fullAssemblyName As String = String.Empty
        Dim fullLocalAssemblyName As String = String.Empty
        Try
            Trace.WriteLine(String.Format("{0} - {1}", ConstClassName, "LoadAssembly"))
            Trace.WriteLine(String.Format("{0} - {1} _waiLicensingAss Is Nothing", ConstClassName, "LoadAssemblyNeu"))
            Dim location As String = Assembly.GetAssembly(Me.GetType).Location
            Trace.WriteLine(String.Format("{0} - {1} AssemblyLocation: {2}", ConstClassName, "LoadAssemblyNeu", location))
            If String.IsNullOrEmpty(location) Then
                Return result
            End If
            fullLocalAssemblyName = Path.GetDirectoryName(Assembly.GetExecutingAssembly.Location)
            Trace.WriteLine(String.Format("{0} - {1} {2}: {3}", ConstClassName, "LoadAssemblyNeu", "ExecutingAssemblyLocation", fullLocalAssemblyName))
            fullAssemblyName = fullLocalAssemblyName & "\" & "WaiLicensing.dll"
            If File.Exists(fullAssemblyName) Then
                Trace.WriteLine(String.Format("{0} - {1} AssemblyFullname: {2}", ConstClassName, "LoadAssemblyNeu", fullAssemblyName))
                ' LoadFrom uses the load-from context, whereas LoadAssembly uses LoadFile, so the
                ' two paths can yield separate Assembly objects for the same file.
                result = Assembly.LoadFrom(fullAssemblyName)

                Dim versionInfo = result.GetName().Version
                Trace.WriteLine(String.Format("{0} - {1} AssemblyVersion: {2}", ConstClassName, "LoadAssemblyNeu", versionInfo))
            End If
            Trace.WriteLine(String.Format("{0} - {1} All done", ConstClassName, "LoadAssemblyNeu"))
        Catch ex As Exception
            Trace.WriteLine(String.Format("{0} - {1} Exception: {2}", ConstClassName, "LoadAssemblyNeu", ex.Message))
            MessageBox.Show(ex.Message & Environment.NewLine & Environment.NewLine & fullAssemblyName, "WaiLicensingHelper - LoadAssembly()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return result
    End Function


    ''' <summary>
    ''' Initializes the licensing library in dongle mode by calling its static Init with False and
    ''' Nothing. If the assembly or the WaiLicense type cannot be obtained, it writes a trace line
    ''' and returns quietly.
    ''' </summary>
    Public Sub InitHasp()
        Try
            Trace.WriteLine(String.Format("{0} - {1}", ConstClassName, "InitHasp"))
            If Not LoadAssembly() Then
                Trace.WriteLine(String.Format("{0} - {1} LoadAssembly() is False", ConstClassName, "InitHasp"))
                Exit Sub
            End If
            Dim waiLicensingType As Type = GetWaiLicensingType()
            If waiLicensingType Is Nothing Then
                Trace.WriteLine(String.Format("{0} - {1} WaiLicensingType Is Nothing", ConstClassName, "InitHasp"))
                Exit Sub
            End If

            ' args(1) declares two elements, indices 0 and 1, to match the two-parameter Init; the
            ' second one stays Nothing here.
            Dim args(1) As Object
            args(0) = False
            Trace.WriteLine(String.Format("{0} - {1} args(0) = {2}", ConstClassName, "InitHasp", args(0)))
            ' With a Nothing target and InvokeMethod, Init is called as a static member of
            ' WaiLicense.
            waiLicensingType.InvokeMember("Init", BindingFlags.InvokeMethod, Nothing, Nothing, args)
            Trace.WriteLine(String.Format("{0} - {1} All done", ConstClassName, "InitHasp"))
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Init", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Initializes the library for license servers: Init gets True and the serverNames string
    ''' unchanged. Returns quietly when the assembly or type is unavailable, and shows a message box
    ''' if Init throws.
    ''' </summary>
    Public Sub InitLMS(ByVal serverNames As String)
        Dim methodName As String = String.Format("{0} - {1}", ConstClassName, "InitLMS")
        Try
            Trace.WriteLine(methodName)
            If Not LoadAssembly() Then
                Exit Sub
            End If
            Dim waiLicensingType As Type = GetWaiLicensingType()
            If waiLicensingType Is Nothing Then
                Exit Sub
            End If
            ' CodeBase records in the trace which file the type was loaded from.
            Trace.WriteLine(String.Format("{0} - {1} WaiLicensingType.Assembly.CodeBase = {2}", ConstClassName, "InitLMS", waiLicensingType.Assembly.CodeBase))
            Dim args(1) As Object
            args(0) = True
            args(1) = serverNames
            Trace.WriteLine(String.Format("{0} - {1} args(0) = {2}", ConstClassName, "InitLMS", args(0)))
            Trace.WriteLine(String.Format("{0} - {1} args(1) = {2}", ConstClassName, "InitLMS", args(1)))
            waiLicensingType.InvokeMember("Init", BindingFlags.InvokeMethod, Nothing, Nothing, args)
            Trace.WriteLine(String.Format("{0} - {1} All done", ConstClassName, "InitLMS"))
        Catch ex As Exception
            MessageBox.Show(ex.Message, methodName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Calls the static ModuleIsLicensed of the cached WaiLicense type with the module number and
    ''' moduleParam. Unlike the OnLMS and OnDongle variants, it does not call Init. Returns False
    ''' when loading fails, when the method is missing or when anything throws.
    ''' </summary>
    Public Function ModuleIsLicensed(ByVal intModuleNumber As Integer, ByVal moduleParam As Integer) As Boolean
        Try
            If Not LoadAssembly() Then
                Trace.WriteLine(String.Format("{0} - {1} LoadAssembly is False", ConstClassName, "ModuleIsLicensed"))
                Return False
            End If

            Dim waiLicensingType As Type = GetWaiLicensingType()
            If waiLicensingType Is Nothing Then
                Return False
            End If

            Dim method As MethodInfo = waiLicensingType.GetMethod("ModuleIsLicensed")
            If method IsNot Nothing Then
                ' CBool converts the boxed result of Invoke by Visual Basic rules; a result it
                ' cannot convert throws into the catch.
                Dim result As Boolean = CBool(method.Invoke(Nothing, New Object() {intModuleNumber, moduleParam}))
                Trace.WriteLine(String.Format("{0} - {1} ModuleIsLicensed({2}) = {3}", ConstClassName, "ModuleIsLicensed", intModuleNumber, result))
                Return result
            End If
            Return False
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ModuleIsLicensed", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A self-contained LMS check. It loads WaiLicensing.dll again with LoadFile instead of using
    ''' the cache, calls Init(True, serverNames) and then ModuleIsLicensed with the enum value and
    ''' moduleParam. The function name doubles as the result variable and starts as False, so any
    ''' early exit or exception reports the module as not licensed.
    ''' </summary>
    Public Function ModuleIsLicensedOnLMS(ByVal _ModuleNumber As ENUM_MODULE_NUMBER, ByVal moduleParam As Integer, ByVal serverNames As String) As Boolean
        Dim methodName As String = String.Format("{0} - {1}", ConstClassName, "ModuleIsLicensedOnLMS")
        ModuleIsLicensedOnLMS = False
        Try
            Dim executingAssemblyLocation As String = Path.GetDirectoryName(Assembly.GetExecutingAssembly.Location)
            Trace.WriteLine(String.Format("{0} {1}: {2}", methodName, "ExecutingAssemblyLocation", executingAssemblyLocation))

            ' LoadFile throws instead of returning Nothing when the file is absent, so that case
            ' ends up in the catch.
            Dim HexagonLicensingDotNetAss As Assembly = Assembly.LoadFile(executingAssemblyLocation & "\" & "WaiLicensing.dll")

            If HexagonLicensingDotNetAss Is Nothing Then
                Return False
            End If
            Dim HexagonLicensingType As Type = HexagonLicensingDotNetAss.GetType("WaiLicensing.WaiLicense")

            If HexagonLicensingType Is Nothing Then
                Return False
            End If
            Dim args(1) As Object
            args(0) = True
            args(1) = serverNames
            Trace.WriteLine(String.Format("{0} args(0) = {1}", methodName, args(0)))
            Trace.WriteLine(String.Format("{0} args(1) = {1}", methodName, args(1)))

            HexagonLicensingType.InvokeMember("Init", BindingFlags.InvokeMethod, Nothing, Nothing, args)
            Trace.WriteLine(String.Format("{0} Init done", methodName))


            Dim method As MethodInfo = HexagonLicensingType.GetMethod("ModuleIsLicensed")

            If method IsNot Nothing Then
                ' With Option Strict Off, the Object returned by Invoke is converted to Boolean
                ' implicitly when assigned.
                ModuleIsLicensedOnLMS = method.Invoke(Nothing, New Object() {_ModuleNumber, moduleParam})

                Trace.WriteLine(String.Format("{0} {1} ({2}) = {3}", methodName, "IsLicensed", _ModuleNumber, ModuleIsLicensedOnLMS))


            End If
            ' Collects, waits for finalizers, then collects again, so objects released by
            ' finalizers during the first pass are reclaimed in the second.
            GC.Collect()
            GC.WaitForPendingFinalizers()
            GC.Collect()
            Trace.WriteLine(String.Format("{0} All done", methodName))
        Catch ex As Exception
            MessageBox.Show(ex.Message, methodName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return ModuleIsLicensedOnLMS
    End Function

    ''' <summary>
    ''' Dongle counterpart of ModuleIsLicensedOnLMS. It does the same fresh load and lookup, but
    ''' Init receives False and Nothing, so no server names are involved.
    ''' </summary>
    Public Function ModuleIsLicensedOnDongle(ByVal _ModuleNumber As ENUM_MODULE_NUMBER, ByVal moduleParam As Integer) As Boolean
        Dim methodName As String = String.Format("{0} - {1}", ConstClassName, "ModuleIsLicensedOnDongle")
        ModuleIsLicensedOnDongle = False
        Try
            Dim executingAssemblyLocation As String = Path.GetDirectoryName(Assembly.GetExecutingAssembly.Location)
            Trace.WriteLine(String.Format("{0} {1} = {2}", methodName, "ExecutingAssemblyLocation", executingAssemblyLocation))
            Dim HexagonLicensingDotNetAss As Assembly = Assembly.LoadFile(executingAssemblyLocation & "\" & "WaiLicensing.dll")
            If HexagonLicensingDotNetAss Is Nothing Then
                Return False
            End If
            Dim HexagonLicensingType As Type = HexagonLicensingDotNetAss.GetType("WaiLicensing.WaiLicense")
            If HexagonLicensingType Is Nothing Then
                Return False
            End If
            Dim args(1) As Object
            args(0) = False
            args(1) = Nothing
            Trace.WriteLine(String.Format("{0} args(0) = {1}", methodName, args(0)))
            Trace.WriteLine(String.Format("{0} args(1) = {1}", methodName, args(1)))
            HexagonLicensingType.InvokeMember("Init", BindingFlags.InvokeMethod, Nothing, Nothing, args)
            Trace.WriteLine(String.Format("{0} Init done", methodName))
            Dim method As MethodInfo = HexagonLicensingType.GetMethod("ModuleIsLicensed")
            If method IsNot Nothing Then
                ModuleIsLicensedOnDongle = method.Invoke(Nothing, New Object() {_ModuleNumber, moduleParam})
                Trace.WriteLine(String.Format("{0} {1}({2}) = {3}", methodName, "ModuleIsLicensedOnDongle", _ModuleNumber, ModuleIsLicensedOnDongle))
            End If
            ' Clears the local reference before the forced collections below, which run in the
            ' same sequence as in the LMS variant.
            HexagonLicensingDotNetAss = Nothing
            GC.Collect()
            GC.WaitForPendingFinalizers()
            GC.Collect()
            Trace.WriteLine(String.Format("{0} All done", methodName))
        Catch ex As Exception
            MessageBox.Show(ex.Message, methodName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return ModuleIsLicensedOnDongle
    End Function

    ''' <summary>
    ''' Initializes in dongle mode, calls HaspIsOk, then asks ModuleIsLicensed about every module
    ''' number from 0 to 200 with the same moduleParam. Returns the answers keyed by module number,
    ''' or Nothing if anything fails before the dictionary is created.
    ''' </summary>
    Public Function ModuleReadAllMethodsFromDongle(ByVal intModuleNumber As Integer, ByVal moduleParam As Integer) As Dictionary(Of Integer, Boolean)
        Dim listLicenses As Dictionary(Of Integer, Boolean) = Nothing
        Try
            Dim HexagonLicensingDotNetAss As Assembly = LoadAssemblyNeu()
            ' LoadAssemblyNeu can return Nothing. GetType on Nothing then throws, and the catch
            ' returns Nothing.
            Dim HexagonLicensingType As Type = HexagonLicensingDotNetAss.GetType("WaiLicensing.WaiLicense")

            Dim methodInfos = HexagonLicensingType.GetMethods
            Dim args(1) As Object
            args(0) = False
            args(1) = Nothing
            Trace.WriteLine(String.Format("{0} - {1} args(0) = {2}", ConstClassName, "ModuleIsLicensedOnDongle", args(0)))
            Trace.WriteLine(String.Format("{0} - {1} args(1) = {2}", ConstClassName, "ModuleIsLicensedOnDongle", args(1)))
            HexagonLicensingType.InvokeMember("Init", BindingFlags.InvokeMethod, Nothing, Nothing, args)
            Trace.WriteLine(String.Format("{0} - {1} All done", ConstClassName, "ModuleIsLicensedOnDongle"))
            Dim HaspIsOk As MethodInfo = HexagonLicensingType.GetMethod("HaspIsOk")
            Dim haspIsOkResult = HaspIsOk.Invoke(Nothing, Nothing)
            Trace.WriteLine(String.Format("{0} - {1} MethodInfoHaspIsOk = {2}", ConstClassName, "ModuleIsLicensedOnDongle", HaspIsOk.ToString))
            ' The result of HaspIsOk is compared with 0 through late binding under Option Strict
            ' Off, and 0 gives True. The value only goes to the trace and does not control the
            ' loop.
            Dim intIsDonglePresent = IIf(haspIsOkResult = 0, True, False)
            Trace.WriteLine(String.Format("{0} - {1} IsDonglePresent = {2}", ConstClassName, "ModuleIsLicensedOnDongle", intIsDonglePresent))
            Dim method As MethodInfo = HexagonLicensingType.GetMethod("ModuleIsLicensed")
            listLicenses = New Dictionary(Of Integer, Boolean)
            ' The bounds are inclusive, giving 201 entries with keys 0 through 200. If an
            ' invocation throws at, say, ii = 57, the catch shows a message and the dictionary
            ' returned holds only keys 0 to 56.
            For ii As Integer = 0 To 200
                Dim tmpResult As Boolean = method.Invoke(Nothing, New Object() {ii, moduleParam})
                listLicenses.Add(ii, tmpResult)
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ModuleReadAllMethodsFromDongle", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return listLicenses
    End Function

    ''' <summary>
    ''' Returns the public methods of WaiLicensing.WaiLicense as reflection metadata. The array is
    ''' taken before Init(True, ...) and HaspIsOk run, so it is still returned if those steps throw.
    ''' Returns Nothing when the assembly cannot be loaded.
    ''' </summary>
    Public Function ModuleReadAllMethodsFromLMS(ByVal intModuleNumber As Integer, ByVal moduleParam As Integer) As MethodInfo()
        Dim methodInfos As MethodInfo() = Nothing
        Try
            Dim HexagonLicensingDotNetAss As Assembly = LoadAssemblyNeu()
            Dim HexagonLicensingType As Type = HexagonLicensingDotNetAss.GetType("WaiLicensing.WaiLicense")

            methodInfos = HexagonLicensingType.GetMethods()
            Dim args(1) As Object
            args(0) = True
            args(1) = ""
            Trace.WriteLine(String.Format("{0} - {1} args(0) = {2}", ConstClassName, "ModuleReadAllMethodsFromLMS", args(0)))
            Trace.WriteLine(String.Format("{0} - {1} args(1) = {2}", ConstClassName, "ModuleReadAllMethodsFromLMS", args(1)))
            HexagonLicensingType.InvokeMember("Init", BindingFlags.InvokeMethod, Nothing, Nothing, args)
            Trace.WriteLine(String.Format("{0} - {1} All done", ConstClassName, "ModuleReadAllMethodsFromLMS"))
            Dim HaspIsOk As MethodInfo = HexagonLicensingType.GetMethod("HaspIsOk")
            Dim haspIsOkResult = HaspIsOk.Invoke(Nothing, Nothing)
            Trace.WriteLine(String.Format("{0} - {1} MethodInfoHaspIsOk = {2}", ConstClassName, "ModuleReadAllMethodsFromLMS", HaspIsOk.ToString))
            ' As in the dongle variant, a 0 from HaspIsOk becomes True, and the value only goes to
            ' the trace.
            Dim intIsDonglePresent = IIf(haspIsOkResult = 0, True, False)
            Trace.WriteLine(String.Format("{0} - {1} IsDonglePresent = {2}", ConstClassName, "ModuleReadAllMethodsFromLMS", intIsDonglePresent))

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ModuleReadAllMethodsFromLMS", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return methodInfos
    End Function

    ''' <summary>
    ''' Fetches license options for a product and option type from WaiLicensing and wraps each one
    ''' in a LicenseOptionHelper. The library's static GetOptions fills a list passed to it. That
    ''' list's element type is the library's own LicenseOption, which is only known at run time, so
    ''' the list is built through reflection. lo is replaced only when GetOptions returns True; on
    ''' every failure path it is left untouched and the method returns False.
    ''' </summary>
    Public Function GetOptions(ByVal pt As Product, ByVal ot As OptionType, ByRef lo As List(Of LicenseOptionHelper)) As Boolean
        Try
            If Not LoadAssembly() Then
                Return False
            End If
            Dim waiLicensingType As Type = GetWaiLicensingType()
            If waiLicensingType Is Nothing Then
                Return False
            End If
            Dim waiLicensingoptionType As Type = GetWaiLicensingoptionType()
            If waiLicensingoptionType Is Nothing Then
                Return False
            End If

            Dim method As MethodInfo = waiLicensingType.GetMethod("GetOptions")
            If method IsNot Nothing Then

                ' Builds List(Of LicenseOption) from the open generic List(Of ) and the loaded
                ' type. The IList view lets this code enumerate it without knowing the element
                ' type.
                Dim options As IList = TryCast(Activator.CreateInstance(GetType(List(Of )).MakeGenericType(waiLicensingoptionType)), IList)

                ' The same list object is passed in, so entries that GetOptions adds to it can be
                ' read from options afterwards.
                If CBool(method.Invoke(Nothing, New Object() {pt, ot, options})) Then
                    ' lo must already be a list: Clear on Nothing throws, and the catch returns
                    ' False.
                    lo.Clear()
                    For Each o In options

                        lo.Add(New LicenseOptionHelper(o))

                    Next
                    Return True
                End If

            End If
            Return False
        Catch ex As Exception
            MessageBox.Show(ex.Message, "GetOptions", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the string that the library's static GetOptionTypeName gives for ot, or Nothing when
    ''' loading fails. If the method is not found, GetMethod returns Nothing and the Invoke call
    ''' throws; the catch then shows a message and returns Nothing.
    ''' </summary>
    Public Function GetOptionTypeName(ByVal ot As OptionType) As String
        Try
            If Not LoadAssembly() Then
                Return Nothing
            End If
            Dim waiLicensingType As Type = GetWaiLicensingType()
            If waiLicensingType Is Nothing Then
                Return Nothing
            End If
            Return DirectCast(waiLicensingType.GetMethod("GetOptionTypeName").Invoke(Nothing, New Object() {ot}), String)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "GetOptionTypeName", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Return Nothing
        End Try
    End Function
End Class
