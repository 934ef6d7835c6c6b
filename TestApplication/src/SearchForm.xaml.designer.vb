<Global.Microsoft.VisualBasic.CompilerServices.DesignerGeneratedAttribute()> _
Partial Public Class SearchForm
    Inherits Global.System.Windows.Controls.ChildWindow
    
    Friend WithEvents LayoutRoot As Global.System.Windows.Controls.Grid
    
    Friend WithEvents searchDataForm As Global.System.Windows.Controls.DataForm
    
    Friend WithEvents CancelButton As Global.System.Windows.Controls.Button
    
    Friend WithEvents OKButton As Global.System.Windows.Controls.Button
    
    Private _contentLoaded As Boolean
    
    '''<summary>
    '''InitializeComponent
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Sub InitializeComponent()
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = true
        Global.System.Windows.Application.LoadComponent(Me, New Global.System.Uri("/TestApplication;component/Views/SearchForm.xaml", Global.System.UriKind.Relative))
        Me.LayoutRoot = CType(Me.FindName("LayoutRoot"),Global.System.Windows.Controls.Grid)
        Me.searchDataForm = CType(Me.FindName("searchDataForm"),Global.System.Windows.Controls.DataForm)
        Me.CancelButton = CType(Me.FindName("CancelButton"),Global.System.Windows.Controls.Button)
        Me.OKButton = CType(Me.FindName("OKButton"),Global.System.Windows.Controls.Button)
    End Sub
End Class
