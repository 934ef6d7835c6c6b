' Holds one editable result row whose fields live in a single value-type structure, so the whole
' record can be saved and restored by plain assignment. Each setter writes into that structure and
' raises PropertyChanged only when the value actually changes; Epwnymo and Onoma also announce
' FullName. BeginEdit, CancelEdit and EndEdit use a copy of the structure to give edit
' transactions, with one level active at a time.
Imports System.ComponentModel


Public Class clsApotelesmaRepeated
    Inherits clsNotifyPropertyChangedBase
    Implements IEditableObject

#Region "1. Privates"
    ''' <summary>
    ''' Live field values; because this is a Structure, assigning it to backupData copies every
    ''' field.
    ''' </summary>
    Private ApotelesmaRepeatedData As ApotelesmaRepeatedDataStruct
    Private backupData As ApotelesmaRepeatedDataStruct
    ''' <summary>
    ''' True between BeginEdit and EndEdit or CancelEdit; it stops a nested BeginEdit from
    ''' overwriting the saved copy.
    ''' </summary>
    Private inTxn As Boolean = False
#End Region


#Region "2. Properties"
    Public Property ID() As Long
        Get
            Return ApotelesmaRepeatedData.ID
        End Get
        Set(ByVal value As Long)
            If (ApotelesmaRepeatedData.ID <> value) Then
                ApotelesmaRepeatedData.ID = value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("ID"))
            End If
        End Set
    End Property

    Public Property SxolikoEtosID() As Long
        Get
            Return ApotelesmaRepeatedData.SxolikoEtosID
        End Get
        Set(ByVal value As Long)
            If (ApotelesmaRepeatedData.SxolikoEtosID <> value) Then
                ApotelesmaRepeatedData.SxolikoEtosID = value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("SxolikoEtosID"))
            End If
        End Set
    End Property

    Public Property YpopsifiosID() As Long
        Get
            Return ApotelesmaRepeatedData.YpopsifiosID
        End Get
        Set(ByVal value As Long)
            If (ApotelesmaRepeatedData.YpopsifiosID <> value) Then
                ApotelesmaRepeatedData.YpopsifiosID = value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("YpopsifiosID"))
            End If
        End Set
    End Property

    Public Property Epwnymo() As String
        Get
            Return ApotelesmaRepeatedData.Epwnymo
        End Get
        Set(ByVal value As String)
            ' VB string comparison treats Nothing and an empty string as equal, so switching
            ' between them raises no notification.
            If (ApotelesmaRepeatedData.Epwnymo <> value) Then
                ApotelesmaRepeatedData.Epwnymo = value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("Epwnymo"))
                OnPropertyChanged(Me, New PropertyChangedEventArgs("FullName"))
            End If
        End Set
    End Property

    Public Property Onoma() As String
        Get
            Return ApotelesmaRepeatedData.Onoma
        End Get
        Set(ByVal value As String)
            If (ApotelesmaRepeatedData.Onoma <> value) Then
                ApotelesmaRepeatedData.Onoma = value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("Onoma"))
                OnPropertyChanged(Me, New PropertyChangedEventArgs("FullName"))
            End If
        End Set
    End Property
    ''' <summary>
    ''' Computed on each read with no stored copy, which is why the Epwnymo and Onoma setters raise
    ''' FullName themselves.
    ''' </summary>
    Public ReadOnly Property FullName() As String
        Get
            Return Epwnymo & " " & Onoma
        End Get
    End Property
    Public Property Tmima() As String
        Get
            Return ApotelesmaRepeatedData.Tmima
        End Get
        Set(ByVal value As String)
            If (ApotelesmaRepeatedData.Tmima <> value) Then
                ApotelesmaRepeatedData.Tmima = value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("Tmima"))
            End If
        End Set
    End Property

    Public Property ArithmosYpopsifiou() As Integer
        Get
            Return ApotelesmaRepeatedData.ArithmosYpopsifiou
        End Get
        Set(ByVal value As Integer)
            If (ApotelesmaRepeatedData.ArithmosYpopsifiou <> value) Then
                ApotelesmaRepeatedData.ArithmosYpopsifiou = value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("ArithmosYpopsifiou"))
            End If
        End Set
    End Property

    Public Property ArithmosPsifon() As Integer
        Get
            Return ApotelesmaRepeatedData.ArithmosPsifon
        End Get
        Set(ByVal value As Integer)
            If (ApotelesmaRepeatedData.ArithmosPsifon <> value) Then
                ApotelesmaRepeatedData.ArithmosPsifon = value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("ArithmosPsifon"))
            End If
        End Set
    End Property


    Public Property TyposYpopsifiou() As Byte
        Get
            Return ApotelesmaRepeatedData.TyposYpopsifiou
        End Get
        Set(ByVal value As Byte)
            If (ApotelesmaRepeatedData.TyposYpopsifiou <> value) Then
                ApotelesmaRepeatedData.TyposYpopsifiou = value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("TyposYpopsifiou"))
            End If
        End Set
    End Property

    Public Enum StatusEnum
        Normal = 0
        Added = 1
        Edited = 2
        Deleted = 3
        AddedAndDeleted = 4
    End Enum

    Public Property Status() As StatusEnum
        Get
            Return ApotelesmaRepeatedData.Status
        End Get
        Set(ByVal value As StatusEnum)
            If (ApotelesmaRepeatedData.Status <> value) Then
                ApotelesmaRepeatedData.Status = value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("Status"))
            End If
        End Set
    End Property

#End Region


    ''' <summary>
    ''' New objects start with IDs of -1, empty strings rather than Nothing, and Status Added; code
    ''' that fills an object from stored data has to set Status itself to get a different state.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        With ApotelesmaRepeatedData
            .ID = -1
            .SxolikoEtosID = -1
            .YpopsifiosID = -1
            .ArithmosYpopsifiou = 0
            .Epwnymo = String.Empty
            .Onoma = String.Empty
            .Tmima = String.Empty
            .ArithmosPsifon = 0
            .TyposYpopsifiou = 0
            .Status = StatusEnum.Added
        End With
    End Sub

#Region "1. IEditableObject"
    ''' <summary>
    ''' A second BeginEdit while a transaction is open is ignored, so the copy from the first call
    ''' is kept.
    ''' </summary>
    Public Sub BeginEdit() Implements IEditableObject.BeginEdit
        If Not inTxn Then
            Me.backupData = ApotelesmaRepeatedData
            inTxn = True
        End If
    End Sub 'BeginEdit

    Public Sub CancelEdit() Implements IEditableObject.CancelEdit
        If inTxn Then
            ' Restores all fields in one assignment without going through the setters, so no
            ' PropertyChanged is raised for the reverted values.
            Me.ApotelesmaRepeatedData = backupData
            inTxn = False
        End If
    End Sub 'CancelEdit

    Public Sub EndEdit() Implements IEditableObject.EndEdit
        If inTxn Then
            ' Drops the saved copy by resetting it to a default structure; the edited values stay
            ' in effect.
            Me.backupData = New clsApotelesmaRepeated.ApotelesmaRepeatedDataStruct()
            inTxn = False
        End If
    End Sub 'EndEdit

    ''' <summary>
    ''' N0 formats the count with group separators and no decimals, so 1234 becomes 1,234 in an
    ''' English culture.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Me.ApotelesmaRepeatedData.Epwnymo + " " + Me.ApotelesmaRepeatedData.Onoma + " " + Me.ApotelesmaRepeatedData.Tmima + " " _
                   + Me.ApotelesmaRepeatedData.ArithmosPsifon.ToString("N0")
    End Function

#End Region

    ''' <summary>
    ''' Friend fields keep the raw storage reachable within the assembly, while outside code goes
    ''' through the notifying properties.
    ''' </summary>
    Public Structure ApotelesmaRepeatedDataStruct
        Friend ID As Long
        Friend SxolikoEtosID As Long
        Friend YpopsifiosID As Long
        Friend ArithmosYpopsifiou As Integer
        Friend Epwnymo As String
        Friend Onoma As String
        Friend Tmima As String
        Friend ArithmosPsifon As Integer
        Friend TyposYpopsifiou As Byte
        Friend Status As StatusEnum
    End Structure
End Class
