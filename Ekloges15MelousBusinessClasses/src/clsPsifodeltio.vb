' Holds one record made of Long IDs, a code string, the Egyro flag, an ArithmosPsifodeltiou number
' and seven integer slots ArithmosYpopsifiou1 to 7, as an object that data binding can watch and
' edit. Every property reads and writes a field of one private structure, and each setter raises
' PropertyChanged with its own name only when the value actually changes. BeginEdit, CancelEdit
' and EndEdit use a value copy of that structure to give single-level undo. A new instance starts
' with -1 in every numeric field, an empty code, Egyro True and Status Added.
Imports System.ComponentModel

Public Class clsPsifodeltio
    Inherits clsNotifyPropertyChangedBase
    Implements IEditableObject

#Region "Data Struct"
    ''' <summary>
    ''' Keeping every value in one structure lets BeginEdit take a snapshot and CancelEdit restore
    ''' the whole record with a single assignment, since assigning a structure copies all its
    ''' fields.
    ''' </summary>
    Public Structure PsifodeltioDataStruct
        Friend Id As Long
        Friend SxolikoEtosID As Long
        Friend MelosEforeftikiID As Long
        Friend KodikosPsifoforou As String
        ''' <summary>
        ''' Egyro is the only field that the constructor does not start at -1 or empty; a new record
        ''' begins with it True.
        ''' </summary>
        Friend Egyro As Boolean

        Friend ArithmosPsifodeltiou As Integer
        ''' <summary>
        ''' The seven ArithmosYpopsifiou fields are separate members rather than an array, so each
        ''' has its own property and its own PropertyChanged name, and adding an eighth means a new
        ''' field, property and constructor line.
        ''' </summary>
        Friend ArithmosYpopsifiou1 As Integer
        Friend ArithmosYpopsifiou2 As Integer
        Friend ArithmosYpopsifiou3 As Integer
        Friend ArithmosYpopsifiou4 As Integer
        Friend ArithmosYpopsifiou5 As Integer
        Friend ArithmosYpopsifiou6 As Integer
        Friend ArithmosYpopsifiou7 As Integer

        Friend Status As clsPsifodeltio.StatusEnum
    End Structure
#End Region

#Region "Private Members"
    ''' <summary>
    ''' backupData is only meaningful while inTxn is True, and EndEdit resets it to a default
    ''' structure.
    ''' </summary>
    Private PsifodeltioData As PsifodeltioDataStruct, backupData As PsifodeltioDataStruct
    Private inTxn As Boolean
#End Region

#Region "Public Properties"
    ''' <summary>
    ''' Each property below follows the same pattern: the getter returns the structure field, and
    ''' the setter compares first so that assigning an equal value raises no PropertyChanged; for
    ''' example, setting ArithmosYpopsifiou3 to 4 when it already holds 4 changes nothing and
    ''' notifies nobody.
    ''' </summary>
    Public Property [ID]() As Long
        Get
            Return PsifodeltioData.ID
        End Get
        Set(value As Long)
            If (PsifodeltioData.ID <> Value) Then
                PsifodeltioData.ID = Value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("ID"))
            End If
        End Set
    End Property

    Public Property [SxolikoEtosID]() As Long
        Get
            Return PsifodeltioData.SxolikoEtosID
        End Get
        Set(value As Long)
            If (PsifodeltioData.SxolikoEtosID <> Value) Then
                PsifodeltioData.SxolikoEtosID = Value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("SxolikoEtosID"))
            End If
        End Set
    End Property

    Public Property [MelosEforeftikiID]() As Long
        Get
            Return PsifodeltioData.MelosEforeftikiID
        End Get
        Set(value As Long)
            If (PsifodeltioData.MelosEforeftikiID <> Value) Then
                PsifodeltioData.MelosEforeftikiID = Value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("MelosEforeftikiID"))
            End If
        End Set
    End Property

    Public Property [KodikosPsifoforou]() As String
        Get
            Return PsifodeltioData.KodikosPsifoforou
        End Get
        Set(value As String)
            ' VB string inequality treats Nothing and an empty string as equal, so replacing the
            ' constructor's empty code with Nothing neither stores it nor notifies.
            If (PsifodeltioData.KodikosPsifoforou <> Value) Then
                PsifodeltioData.KodikosPsifoforou = Value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("KodikosPsifoforou"))
            End If
        End Set
    End Property

    Public Property [Egyro]() As Boolean
        Get
            Return PsifodeltioData.Egyro
        End Get
        Set(value As Boolean)
            If (PsifodeltioData.Egyro <> Value) Then
                PsifodeltioData.Egyro = Value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("Egyro"))
            End If
        End Set
    End Property

    Public Property [ArithmosPsifodeltiou]() As Integer
        Get
            Return PsifodeltioData.ArithmosPsifodeltiou
        End Get
        Set(value As Integer)
            If (PsifodeltioData.ArithmosPsifodeltiou <> Value) Then
                PsifodeltioData.ArithmosPsifodeltiou = Value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("ArithmosPsifodeltiou"))
            End If
        End Set
    End Property

    Public Property [ArithmosYpopsifiou1]() As Integer
        Get
            Return PsifodeltioData.ArithmosYpopsifiou1
        End Get
        Set(value As Integer)
            If (PsifodeltioData.ArithmosYpopsifiou1 <> Value) Then
                PsifodeltioData.ArithmosYpopsifiou1 = Value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("ArithmosYpopsifiou1"))
            End If
        End Set
    End Property

    Public Property [ArithmosYpopsifiou2]() As Integer
        Get
            Return PsifodeltioData.ArithmosYpopsifiou2
        End Get
        Set(value As Integer)
            If (PsifodeltioData.ArithmosYpopsifiou2 <> Value) Then
                PsifodeltioData.ArithmosYpopsifiou2 = Value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("ArithmosYpopsifiou2"))
            End If
        End Set
    End Property

    Public Property [ArithmosYpopsifiou3]() As Integer
        Get
            Return PsifodeltioData.ArithmosYpopsifiou3
        End Get
        Set(value As Integer)
            If (PsifodeltioData.ArithmosYpopsifiou3 <> Value) Then
                PsifodeltioData.ArithmosYpopsifiou3 = Value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("ArithmosYpopsifiou3"))
            End If
        End Set
    End Property

    Public Property [ArithmosYpopsifiou4]() As Integer
        Get
            Return PsifodeltioData.ArithmosYpopsifiou4
        End Get
        Set(value As Integer)
            If (PsifodeltioData.ArithmosYpopsifiou4 <> Value) Then
                PsifodeltioData.ArithmosYpopsifiou4 = Value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("ArithmosYpopsifiou4"))
            End If
        End Set
    End Property

    Public Property [ArithmosYpopsifiou5]() As Integer
        Get
            Return PsifodeltioData.ArithmosYpopsifiou5
        End Get
        Set(value As Integer)
            If (PsifodeltioData.ArithmosYpopsifiou5 <> Value) Then
                PsifodeltioData.ArithmosYpopsifiou5 = Value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("ArithmosYpopsifiou5"))
            End If
        End Set
    End Property

    Public Property [ArithmosYpopsifiou6]() As Integer
        Get
            Return PsifodeltioData.ArithmosYpopsifiou6
        End Get
        Set(value As Integer)
            If (PsifodeltioData.ArithmosYpopsifiou6 <> Value) Then
                PsifodeltioData.ArithmosYpopsifiou6 = Value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("ArithmosYpopsifiou6"))
            End If
        End Set
    End Property

    Public Property [ArithmosYpopsifiou7]() As Integer
        Get
            Return PsifodeltioData.ArithmosYpopsifiou7
        End Get
        Set(value As Integer)
            If (PsifodeltioData.ArithmosYpopsifiou7 <> Value) Then
                PsifodeltioData.ArithmosYpopsifiou7 = Value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("ArithmosYpopsifiou7"))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Status changes only when it is assigned from outside, because the other setters never move
    ''' it from Normal to Edited on their own.
    ''' </summary>
    Public Property [Status]() As clsPsifodeltio.StatusEnum
        Get
            Return PsifodeltioData.Status
        End Get
        Set(value As clsPsifodeltio.StatusEnum)
            If (PsifodeltioData.Status <> Value) Then
                PsifodeltioData.Status = Value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("Status"))
            End If
        End Set
    End Property

#End Region

    Public Enum StatusEnum
        Normal
        Added
        Edited
        Deleted
        AddedAndDeleted
    End Enum

#Region "Constructors"
    Public Sub New()
        inTxn = False
        ' Starts from a default structure and then overwrites every field, so the defaults of 0,
        ' Nothing and False never show through.
        PsifodeltioData = New PsifodeltioDataStruct()

        PsifodeltioData.ID = -1
        PsifodeltioData.SxolikoEtosID = -1
        PsifodeltioData.MelosEforeftikiID = -1
        PsifodeltioData.KodikosPsifoforou = String.Empty
        PsifodeltioData.Egyro = True
        ' With -1 here, ToString returns an empty string until a number of 0 or more is set.
        PsifodeltioData.ArithmosPsifodeltiou = -1
        PsifodeltioData.ArithmosYpopsifiou1 = -1
        PsifodeltioData.ArithmosYpopsifiou2 = -1
        PsifodeltioData.ArithmosYpopsifiou3 = -1
        PsifodeltioData.ArithmosYpopsifiou4 = -1
        PsifodeltioData.ArithmosYpopsifiou5 = -1
        PsifodeltioData.ArithmosYpopsifiou6 = -1
        PsifodeltioData.ArithmosYpopsifiou7 = -1

        PsifodeltioData.Status = StatusEnum.Added
    End Sub
#End Region

#Region "IEditable.Object"

    Public Sub BeginEdit() Implements IEditableObject.BeginEdit
        ' Nested BeginEdit calls are ignored, so the snapshot keeps the state from before the
        ' first call.
        If (inTxn) Then Return
        backupData = PsifodeltioData
        inTxn = True
    End Sub

    Public Sub CancelEdit() Implements IEditableObject.CancelEdit
        If Not inTxn Then Return
        ' Restores by assigning the saved structure directly and bypasses the setters, so no
        ' PropertyChanged is raised for the reverted values.
        PsifodeltioData = backupData
        inTxn = False
    End Sub

    Public Sub EndEdit() Implements IEditableObject.EndEdit
        If Not inTxn Then Return
        ' Committing keeps the current values and only drops the snapshot; a later CancelEdit
        ' without a new BeginEdit does nothing because inTxn is False.
        backupData = New PsifodeltioDataStruct()
        inTxn = False
    End Sub
#End Region

#Region "Override Methods"
    Public Overrides Function ToString() As String
        ' Any negative number gives an empty string: a new record holding -1 shows "", while 12
        ' shows "12".
        If (PsifodeltioData.ArithmosPsifodeltiou < 0) Then
            Return ""
        Else
            Return PsifodeltioData.ArithmosPsifodeltiou.ToString
        End If
    End Function
#End Region

End Class
