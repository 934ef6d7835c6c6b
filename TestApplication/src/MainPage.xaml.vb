' The root shell, exported through MEF so that App can import it as RootVisual. After each frame
' navigation it restyles the link buttons. It shows a navigation failure in an ErrorWindow.
Imports System.ComponentModel.Composition
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Browser
Imports System.Windows.Navigation

<Export(GetType(MainPage))> _
Partial Public Class MainPage
    Inherits UserControl

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub ContentFrame_Navigated(ByVal sender As Object, ByVal e As NavigationEventArgs) Handles ContentFrame.Navigated
        ' Update the selected link in the links collection when navigating.
        For Each child As UIElement In Me.LinksStackPanel.Children
            ' Only hyperlink buttons that have a NavigateUri take part. Other children are
            ' skipped.
            Dim hb As HyperlinkButton = TryCast(child, HyperlinkButton)
            If hb IsNot Nothing AndAlso hb.NavigateUri IsNot Nothing Then
                ' Uses Uri equality, so the link whose URI matches the new address gets ActiveLink
                ' and each other link gets InactiveLink.
                If hb.NavigateUri = e.Uri Then
                    VisualStateManager.GoToState(hb, "ActiveLink", True)
                Else
                    VisualStateManager.GoToState(hb, "InactiveLink", True)
                End If
            End If
        Next
    End Sub
    Private Sub ContentFrame_NavigationFailed(ByVal sender As Object, ByVal e As NavigationFailedEventArgs) Handles ContentFrame.NavigationFailed
        e.Handled = True
        Dim errorWindow As ChildWindow = New ErrorWindow(e.Uri)
        errorWindow.Show()
    End Sub

End Class
