' Base for bindable classes: OnPropertyChanged raises PropertyChanged with Me as sender, ignores
' its sender argument and skips Nothing event args.
Imports System.ComponentModel
Public Class clsNotifyPropertyChangedBase
    Implements INotifyPropertyChanged
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Public Sub OnPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        If Not e Is Nothing Then
            RaiseEvent PropertyChanged(Me, e)
        End If
    End Sub
End Class
