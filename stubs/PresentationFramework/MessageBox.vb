' Stand-in for WPF's PresentationFramework 4.0.0.0, which does not run under Mono. The library
' compiles against the real reference assemblies; this assembly is only copied next to the example
' and the tests. MessageBox.Show writes "caption: text" to standard error and answers OK.

Namespace System.Windows

    Public NotInheritable Class MessageBox

        Public Shared Function Show(messageBoxText As String, caption As String, button As MessageBoxButton, icon As MessageBoxImage) As MessageBoxResult
            Console.Error.WriteLine(caption & ": " & messageBoxText)
            Return MessageBoxResult.OK
        End Function

    End Class

    Public Enum MessageBoxButton
        OK = 0
    End Enum

    Public Enum MessageBoxImage
        Exclamation = 48
        Warning = 48
    End Enum

    Public Enum MessageBoxResult
        OK = 1
    End Enum

End Namespace
