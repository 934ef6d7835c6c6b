' A child dialog that fills its error text box from one of three sources: an exception, a page URI
' that was not found, or a message with details. The OK button sets DialogResult to close it.
Imports System.Windows
Imports System.Windows.Controls
Public Partial Class ErrorWindow
    Inherits ChildWindow

    Public Sub New(e As Exception)
        InitializeComponent()
        If e IsNot Nothing Then
            ' Shows the message, a blank line, then the stack trace. A null exception leaves the
            ' box as the XAML set it.
            Me.ErrorTextBox.Text = e.Message & Environment.NewLine & Environment.NewLine & e.StackTrace
        End If
    End Sub
    Public Sub New(uri As System.Uri)
        InitializeComponent()
        If uri IsNot Nothing Then
            Me.ErrorTextBox.Text = "Page not found: """ & uri.ToString & """"
        End If
    End Sub

    Public Sub New(message As String, details As String)
        InitializeComponent()
        Me.ErrorTextBox.Text = message & Environment.NewLine & Environment.NewLine & details
    End Sub

    Private Sub OKButton_Click(sender As Object, e As RoutedEventArgs)
        Me.DialogResult = True
    End Sub

End Class
