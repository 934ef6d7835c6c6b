' Defines a navigable page whose OnNavigatedTo override is empty and does not call the base
' method.
Imports System.Windows.Controls
Imports System.Windows.Navigation
Public Partial Class About
    Inherits Page
    Public Sub New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub OnNavigatedTo(ByVal e As NavigationEventArgs)

    End Sub
End Class
