' Keeps one bindable record with an ID, the text OnomaSxoleiou and the flag Epilegmeno. Each
' setter raises PropertyChanged only on a real change, and ToString returns OnomaSxoleiou so list
' controls can show it directly.
Imports System
Imports Sellemex.WPF.Classes

Public Class clsSxoleio
    Inherits clsNotifyPropertyChangedBase

    Public Property ID As Long
        Get
            Return _ID

        End Get
        Set(value As Long)
            If _ID <> value Then
                _ID = value
                OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("ID"))

            End If

        End Set
    End Property : Private _ID As Long


    Public Property OnomaSxoleiou As String
        Get
            Return _OnomaSxoleiou

        End Get
        Set(value As String)
            ' VB string comparison treats Nothing and "" as equal, so assigning Nothing over ""
            ' stores nothing and raises no notification.
            If _OnomaSxoleiou <> value Then
                _OnomaSxoleiou = value
                OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("OnomaSxoleiou"))

            End If

        End Set
    End Property : Private _OnomaSxoleiou As String


    Public Property Epilegmeno As Boolean
        Get
            Return _Epilegmeno

        End Get
        Set(value As Boolean)
            If _Epilegmeno <> value Then
                _Epilegmeno = value
                OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Epilegmeno"))

            End If

        End Set
    End Property : Private _Epilegmeno As Boolean

    ''' <summary>
    ''' ID starts at -1, the same starting value clsStatistika gives its IDs.
    ''' </summary>
    Public Sub New()
        _ID = -1
        _OnomaSxoleiou = ""
        _Epilegmeno = False

    End Sub

    Public Overrides Function ToString() As String
        Return _OnomaSxoleiou

    End Function
End Class
