''' <summary>
''' School year of a school, with the state of its votes and draw. Each setter raises
''' PropertyChanged only when the value actually changes.
''' </summary>
Public Class clsSxolikoEtos
    Inherits clsNotifyPropertyChangedBase

    ''' <summary>
    ''' In the order of clsSxolikoEtosDB.GetStatusPsifoforiaList.
    ''' </summary>
    Public Enum StatusPsifoforiaEnum
        ''' <summary>
        ''' Members take implicit values from 0, so Pending is 0, Completed 1 and Locked 2. An
        ''' unassigned StatusPsifoforiaFirst field therefore starts as Pending.
        ''' </summary>
        Pending
        Completed
        Locked
    End Enum

    ''' <summary>
    ''' In the order of clsSxolikoEtosDB.GetStatusPsifoforiaRepeatedList.
    ''' </summary>
    Public Enum StatusPsifoforiaRepeatedEnum
        ''' <summary>
        ''' NotRequired takes value 0, so StatusPsifoforiaRepeated reads NotRequired on a new
        ''' instance until its setter is called. Reordering these members shifts every numeric value
        ''' after the moved one.
        ''' </summary>
        NotRequired
        Pending
        Completed
        Locked
    End Enum

    ''' <summary>
    ''' In the order of clsSxolikoEtosDB.GetStatusKlirosiList.
    ''' </summary>
    Public Enum StatusKlirosiEnum
        ''' <summary>
        ''' Same layout as the repeated-vote enum: NotRequired is 0, Pending 1, Completed 2 and
        ''' Locked 3. The field's default is NotRequired.
        ''' </summary>
        NotRequired
        Pending
        Completed
        Locked
    End Enum

    Public Property ID As Long
        Get
            Return _ID

        End Get
        Set(value As Long)
            If _ID <> value Then
                _ID = value
                ' The string in the event args must match the property name exactly, since
                ' listeners see only this text and not the property itself.
                OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("ID"))

            End If

        End Set
    End Property : Private _ID As Long

    ''' <summary>
    ''' The constructor does not set this, so it stays at the Long default of 0 until assigned.
    ''' </summary>
    Public Property SxoleioID As Long
        Get
            Return _SxoleioID

        End Get
        Set(value As Long)
            If _SxoleioID <> value Then
                _SxoleioID = value
                OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("SxoleioID"))

            End If

        End Set
    End Property : Private _SxoleioID As Long

    Public Property Perigrafi As String
        Get
            Return _Perigrafi

        End Get
        Set(value As String)
            ' VB string inequality treats Nothing and "" as equal. Assigning Nothing while the
            ' field holds "" raises no event and leaves the field as "".
            If _Perigrafi <> value Then
                _Perigrafi = value
                OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Perigrafi"))

            End If

        End Set
    End Property : Private _Perigrafi As String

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

    Public Property EpivleponKathigitis As String
        Get
            Return _EpivleponKathigitis

        End Get
        Set(value As String)
            If _EpivleponKathigitis <> value Then
                _EpivleponKathigitis = value
                OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("EpivleponKathigitis"))

            End If

        End Set
    End Property : Private _EpivleponKathigitis As String

    Public Property HmeromhniaEklogon As Date?
        Get
            Return _HmeromhniaEklogon

        End Get
        Set(value As Date?)
            ' Nullable.Equals is used because <> on two Date? values yields Nothing when either
            ' side is Nothing, and the If treats that as False. With Nullable.Equals, clearing the
            ' date or setting it from Nothing counts as a change, while two Nothing values count
            ' as equal.
            If Not Nullable.Equals(_HmeromhniaEklogon, value) Then
                _HmeromhniaEklogon = value
                OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("HmeromhniaEklogon"))

            End If

        End Set
    End Property : Private _HmeromhniaEklogon As Date?

    Public Property KleidomaAllagon As Boolean
        Get
            Return _KleidomaAllagon

        End Get
        Set(value As Boolean)
            If _KleidomaAllagon <> value Then
                _KleidomaAllagon = value
                OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("KleidomaAllagon"))

            End If

        End Set
    End Property : Private _KleidomaAllagon As Boolean

    ''' <summary>
    ''' The comparison is on the enum's underlying value. Assigning the member the field already
    ''' holds raises nothing.
    ''' </summary>
    Public Property StatusPsifoforiaFirst As StatusPsifoforiaEnum
        Get
            Return _StatusPsifoforiaFirst

        End Get
        Set(value As StatusPsifoforiaEnum)
            If _StatusPsifoforiaFirst <> value Then
                _StatusPsifoforiaFirst = value
                OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("StatusPsifoforiaFirst"))

            End If

        End Set
    End Property : Private _StatusPsifoforiaFirst As StatusPsifoforiaEnum

    Public Property StatusPsifoforiaRepeated As StatusPsifoforiaRepeatedEnum
        Get
            Return _StatusPsifoforiaRepeated

        End Get
        Set(value As StatusPsifoforiaRepeatedEnum)
            If _StatusPsifoforiaRepeated <> value Then
                _StatusPsifoforiaRepeated = value
                OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("StatusPsifoforiaRepeated"))

            End If

        End Set
    End Property : Private _StatusPsifoforiaRepeated As StatusPsifoforiaRepeatedEnum

    Public Property StatusKlirosi As StatusKlirosiEnum
        Get
            Return _StatusKlirosi

        End Get
        Set(value As StatusKlirosiEnum)
            If _StatusKlirosi <> value Then
                _StatusKlirosi = value
                OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("StatusKlirosi"))

            End If

        End Set
    End Property : Private _StatusKlirosi As StatusKlirosiEnum

    ''' <summary>
    ''' ID -1 marks an instance that has not been given a database ID.
    ''' </summary>
    Public Sub New()
        ' Fields are written directly rather than through the properties, so building an instance
        ' raises no PropertyChanged. The two strings start as "", so ToString on a fresh instance
        ' returns "" rather than Nothing.
        _ID = -1
        _Perigrafi = ""
        _EpivleponKathigitis = ""

    End Sub

    Public Overrides Function ToString() As String
        ' Returns the raw field. This can be Nothing if Perigrafi was later set to Nothing while
        ' it held a non-empty string.
        Return _Perigrafi

    End Function
End Class
