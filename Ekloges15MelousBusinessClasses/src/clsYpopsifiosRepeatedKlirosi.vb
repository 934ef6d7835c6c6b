Public Class clsYpopsifiosRepeatedKlirosi
    Inherits clsYpopsifiosRepeated

    ''' <summary>
    ''' ΠΡΟΕΛΕΥΣΗ of a member in the minutes after the draw: carried over from the first-round
    ''' minutes, taken from the runoff result, or drawn.
    ''' </summary>
    Public Enum ProeleysiEnum
        CATEGORY_MONIMOS = 1
        CATEGORY_APPOINTED = 2
        CATEGORY_YPOPSIFIWTEROS = 3
    End Enum

    Private _Klirothike As Boolean = False
    Public Property Klirothike As Int64
        Get
            ' True reads back as -1, False as 0.
            Return CLng(Me._Klirothike)
        End Get
        Set(value As Int64)
            If CLng(Me._Klirothike) <> value Then
                ' Any nonzero value sets the flag true; setting 1 still raises the event.
                Me._Klirothike = CBool(value)
                Me.OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Klirothike"))
            End If
        End Set
    End Property


End Class
