' Stands in for WPF's message box (PresentationFramework): no window here, so Show writes the
' caption and the message to standard error and returns at once.
Namespace System.Windows

    Public Enum MessageBoxButton
        OK = 0
    End Enum

    Public Enum MessageBoxImage
        [Error] = 16
        Information = 64
        Asterisk = 64
    End Enum

    Public NotInheritable Class MessageBox
        Public Shared Sub Show(messageBoxText As String, caption As String, button As MessageBoxButton, icon As MessageBoxImage)
            Console.Error.WriteLine(caption & ": " & messageBoxText)
        End Sub
    End Class

End Namespace
