' Stands in for the Xceed WPF Toolkit's message box: no window here, so Show writes the caption
' and the message to standard error and returns at once.
Imports System.Windows

Namespace Xceed.Wpf.Toolkit

    Public NotInheritable Class MessageBox
        Public Shared Sub Show(messageText As String, caption As String, button As MessageBoxButton, icon As MessageBoxImage)
            System.Windows.MessageBox.Show(messageText, caption, button, icon)
        End Sub
    End Class

End Namespace
