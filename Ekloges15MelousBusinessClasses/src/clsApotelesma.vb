' Holds one result row (IDs, candidate name, section, vote count, type and status) as a bindable
' object whose setters raise PropertyChanged only when a value actually changes. All field values
' live in one structure, so BeginEdit can snapshot the whole row with a single value copy and
' CancelEdit can put it back the same way. The Status field records where the row is in its add,
' edit and delete cycle; these setters never change it. A newly constructed row starts as Added.
Imports System.ComponentModel

Public Class clsApotelesma
    Inherits clsNotifyPropertyChangedBase
    Implements IEditableObject

#Region "Data"
    ''' <summary>
    ''' Every editable value sits in this one structure, so one assignment copies or restores all of
    ''' them together.
    ''' </summary>
    Private ApotelesmaData As ApotelesmaDataStruct
    ''' <summary>
    ''' Holds meaningful data only while inTxn is True.
    ''' </summary>
    Private backupData As ApotelesmaDataStruct

    ''' <summary>
    ''' Keeps a second BeginEdit from overwriting the snapshot taken by the first. It also makes
    ''' CancelEdit and EndEdit do nothing when no edit is open.
    ''' </summary>
    Private inTxn As Boolean = False
#End Region

    Public Structure ApotelesmaDataStruct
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

#Region "Implementation"

    Public Property ID As Long
        Get
            Return ApotelesmaData.ID
        End Get
        Set(value As Long)
            If ApotelesmaData.ID <> value Then
                ApotelesmaData.ID = value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("ID"))
            End If
        End Set
    End Property

    Public Property SxolikoEtosID As Long
        Get
            Return ApotelesmaData.SxolikoEtosID
        End Get
        Set(value As Long)
            If ApotelesmaData.SxolikoEtosID <> value Then
                ApotelesmaData.SxolikoEtosID = value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("SxolikoEtosID"))
            End If
        End Set
    End Property

    Public Property YpopsifiosID As Long
        Get
            Return ApotelesmaData.YpopsifiosID
        End Get
        Set(value As Long)
            If ApotelesmaData.YpopsifiosID <> value Then
                ApotelesmaData.YpopsifiosID = value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("YpopsifiosID"))
            End If
        End Set
    End Property

    Public Property Epwnymo As String
        Get
            Return ApotelesmaData.Epwnymo
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing and String.Empty as equal, so switching between
            ' those two values raises no notification.
            If ApotelesmaData.Epwnymo <> value Then
                ApotelesmaData.Epwnymo = value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("Epwnymo"))
                ' FullName is derived from Epwnymo, so bound views are also told to re-read it.
                OnPropertyChanged(Me, New PropertyChangedEventArgs("FullName"))
            End If
        End Set
    End Property

    Public Property Onoma As String
        Get
            Return ApotelesmaData.Onoma
        End Get
        Set(value As String)
            If ApotelesmaData.Onoma <> value Then
                ApotelesmaData.Onoma = value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("Onoma"))
                ' Raises FullName here as well, because either name part changes it.
                OnPropertyChanged(Me, New PropertyChangedEventArgs("FullName"))
            End If
        End Set
    End Property

    Public ReadOnly Property FullName As String
        Get
            ' Joins the two parts with one space. For example, "X" and "Y" give "X Y", and two
            ' empty parts give a single space.
            Return Epwnymo + " " + Onoma
        End Get
    End Property

    Public Property Tmima As String
        Get
            Return ApotelesmaData.Tmima
        End Get
        Set(value As String)
            If ApotelesmaData.Tmima <> value Then
                ApotelesmaData.Tmima = value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("Tmima"))
            End If
        End Set
    End Property

    Public Property ArithmosYpopsifiou As Integer
        Get
            Return ApotelesmaData.ArithmosYpopsifiou
        End Get
        Set(value As Integer)
            If ApotelesmaData.ArithmosYpopsifiou <> value Then
                ApotelesmaData.ArithmosYpopsifiou = value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("ArithmosYpopsifiou"))
            End If
        End Set
    End Property

    Public Property ArithmosPsifon As Integer
        Get
            Return ApotelesmaData.ArithmosPsifon
        End Get
        Set(value As Integer)
            If ApotelesmaData.ArithmosPsifon <> value Then
                ApotelesmaData.ArithmosPsifon = value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("ArithmosPsifon"))
            End If
        End Set
    End Property

    Public Property TyposYpopsifiou As Byte
        Get
            Return ApotelesmaData.TyposYpopsifiou
        End Get
        Set(value As Byte)
            If ApotelesmaData.TyposYpopsifiou <> value Then
                ApotelesmaData.TyposYpopsifiou = value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("TyposYpopsifiou"))
            End If
        End Set
    End Property

    Public Property Status As StatusEnum
        Get
            Return ApotelesmaData.Status
        End Get
        Set(value As StatusEnum)
            If ApotelesmaData.Status <> value Then
                ApotelesmaData.Status = value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("Status"))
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

    Sub New()
        ' The strings start as String.Empty rather than Nothing, and the status starts as Added.
        ' Changing a property later leaves Status at Added unless a caller sets it.
        ApotelesmaData = New ApotelesmaDataStruct()
        ApotelesmaData.ID = -1
        ApotelesmaData.SxolikoEtosID = -1
        ApotelesmaData.YpopsifiosID = -1
        ApotelesmaData.ArithmosYpopsifiou = 0
        ApotelesmaData.Epwnymo = String.Empty
        ApotelesmaData.Onoma = String.Empty
        ApotelesmaData.Tmima = String.Empty
        ApotelesmaData.ArithmosPsifon = 0
        ApotelesmaData.TyposYpopsifiou = 1
        ApotelesmaData.Status = StatusEnum.Added
    End Sub

#Region "Transactions"
    Public Sub BeginEdit() Implements System.ComponentModel.IEditableObject.BeginEdit
        If Not inTxn Then
            ' Assigning a structure copies every field. Strings are immutable, so later setter
            ' calls replace references in ApotelesmaData and leave the snapshot as it was.
            backupData = ApotelesmaData
            inTxn = True
        End If
    End Sub

    Public Sub CancelEdit() Implements System.ComponentModel.IEditableObject.CancelEdit
        If inTxn Then
            ' Restores every field in one assignment without going through the setters, so this
            ' method raises no PropertyChanged events.
            ApotelesmaData = backupData
            inTxn = False
        End If
    End Sub

    Public Sub EndEdit() Implements System.ComponentModel.IEditableObject.EndEdit
        If inTxn Then
            ' Setting a structure to Nothing resets all its fields to their default values. This
            ' discards the snapshot and keeps the current values.
            backupData = Nothing
            inTxn = False
        End If
    End Sub

#End Region

    Public Overrides Function ToString() As String
        ' The "N0" format adds group separators and no decimals. For example, 12345 votes appear
        ' as "12,345" in a culture that uses a comma as the group separator.
        Return ApotelesmaData.Epwnymo + " " + ApotelesmaData.Onoma + " " + ApotelesmaData.Tmima + " " + ApotelesmaData.ArithmosPsifon.ToString("N0")
    End Function

#End Region


End Class
