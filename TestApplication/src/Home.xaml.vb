' A navigation page that loads its markup and does nothing on arrival.
Imports System.Windows.Controls
Imports System.Windows.Navigation

Partial Public Class Home
    Inherits Page

    Public Sub New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub OnNavigatedTo(e As NavigationEventArgs)

    End Sub
End Class
