' Holds one ballot record in a single value-type structure and exposes its fields as properties
' that raise a change notification through the base class only when a value actually differs.
' BeginEdit, CancelEdit and EndEdit implement IEditableObject by copying that whole structure to a
' backup and copying it back on cancel, with a flag marking an open edit. New instances start with
' -1 placeholders and the Added status. ToString shows the ballot number, or empty text while it
' is unset.
Imports System.ComponentModel

Public Class clsPsifodeltioRepeated
  Inherits clsNotifyPropertyChangedBase
  Implements IEditableObject

#Region "Fields and enums"

  ''' <summary>
  ''' Because this is a structure, assigning it copies every field at once, and its one String field
  ''' is immutable. That is what lets BeginEdit take a snapshot that later property changes cannot
  ''' alter.
  ''' </summary>
  Public Structure PsifodeltioDataStruct
    Friend ID As Long
    Friend SxolikoEtosID As Long
    Friend MelosEforeftikiID As Long
    Friend KodikosPsifoforou As String

    Friend Egyro As Boolean
    Friend ArithmosPsifodeltiou As Int32
    Friend ArithmosYpopsifiouForTaktika As Int32
    Friend ArithmosYpopsifiouForAnapliromatika As Int32

    Friend Status As StatusEnum
  End Structure

  ''' <summary>
  ''' This class sets Status to Added only in the constructor; every other transition is made by
  ''' callers through the Status property.
  ''' </summary>
  Public Enum StatusEnum
    Normal
    Added
    Edited
    Deleted
    AddedAndDeleted
  End Enum

#End Region

#Region "Fields"

  Private PsifodeltioData As PsifodeltioDataStruct

  'holds a backup copy of the object's state 
  'when a transaction is started
  Private backupData As PsifodeltioDataStruct
  ''' <summary>
  ''' True from BeginEdit until the next EndEdit or CancelEdit.
  ''' </summary>
  Private inTxn As Boolean = False

#End Region

#Region " IEditableObject fucntions and class data "

  'IEditableObject function
  Public Sub BeginEdit() Implements IEditableObject.BeginEdit
    ' A second BeginEdit during an open edit is ignored, so the backup stays the state from the
    ' first call. For example, BeginEdit, set ID to 5, BeginEdit again, then CancelEdit restores
    ' the ID from before the first call.
    If Not inTxn Then
      'make a backup copy of the current object state
      backupData = Me.PsifodeltioData
      inTxn = True
    End If
  End Sub

  'IEditableObject function
  Public Sub CancelEdit() Implements IEditableObject.CancelEdit
    ' Outside an edit this does nothing. Inside one it restores every field at once, Status
    ' included, by assigning the structure directly rather than through the setters, so no
    ' PropertyChanged events are raised for the restored values.
    If inTxn Then
      'replace the original data values 
      Me.PsifodeltioData = backupData
      inTxn = False
    End If
  End Sub

  'IEditableObject function
  Public Sub EndEdit() Implements IEditableObject.EndEdit
    If inTxn Then
      'discard the backup copy
      backupData = Nothing
      inTxn = False
    End If
  End Sub

#End Region

#Region "Properties"

  Public Property ID As Long
    Get
      Return Me.PsifodeltioData.ID
    End Get
    Set(value As Long)
      ' Setters compare first, so assigning the current value raises no notification.
      If Me.PsifodeltioData.ID <> value Then
        Me.PsifodeltioData.ID = value
        MyBase.OnPropertyChanged(Me, New PropertyChangedEventArgs("ID"))
      End If
    End Set
  End Property

  Public Property SxolikoEtosID As Long
    Get
      Return Me.PsifodeltioData.SxolikoEtosID
    End Get
    Set(value As Long)
      If Me.PsifodeltioData.SxolikoEtosID <> value Then
        Me.PsifodeltioData.SxolikoEtosID = value
        MyBase.OnPropertyChanged(Me, New PropertyChangedEventArgs("SxolikoEtosID"))
      End If
    End Set
  End Property

  Public Property MelosEforeftikiID As Long
    Get
      Return Me.PsifodeltioData.MelosEforeftikiID
    End Get
    Set(value As Long)
      If Me.PsifodeltioData.MelosEforeftikiID <> value Then
        Me.PsifodeltioData.MelosEforeftikiID = value
        MyBase.OnPropertyChanged(Me, New PropertyChangedEventArgs("MelosEforeftikiID"))
      End If
    End Set
  End Property

  Public Property KodikosPsifoforou As String
    Get
      Return Me.PsifodeltioData.KodikosPsifoforou
    End Get
    Set(value As String)
      ' The VB string <> operator treats Nothing and empty text as equal, so switching between
      ' them neither stores the value nor raises an event.
      If Me.PsifodeltioData.KodikosPsifoforou <> value Then
        Me.PsifodeltioData.KodikosPsifoforou = value
        MyBase.OnPropertyChanged(Me, New PropertyChangedEventArgs("KodikosPsifoforou"))
      End If
    End Set
  End Property

  Public Property Egyro As Boolean
    Get
      Return Me.PsifodeltioData.Egyro
    End Get
    Set(value As Boolean)
      If Me.PsifodeltioData.Egyro <> value Then
        Me.PsifodeltioData.Egyro = value
        MyBase.OnPropertyChanged(Me, New PropertyChangedEventArgs("Egyro"))
      End If
    End Set
  End Property

  Public Property ArithmosPsifodeltiou As Int32
    Get
      Return Me.PsifodeltioData.ArithmosPsifodeltiou
    End Get
    Set(value As Int32)
      If Me.PsifodeltioData.ArithmosPsifodeltiou <> value Then
        Me.PsifodeltioData.ArithmosPsifodeltiou = value
        MyBase.OnPropertyChanged(Me, New PropertyChangedEventArgs("ArithmosPsifodeltiou"))
      End If
    End Set
  End Property

  Public Property ArithmosYpopsifiouForTaktika As Int32
    Get
      Return Me.PsifodeltioData.ArithmosYpopsifiouForTaktika
    End Get
    Set(value As Int32)
      If Me.PsifodeltioData.ArithmosYpopsifiouForTaktika <> value Then
        Me.PsifodeltioData.ArithmosYpopsifiouForTaktika = value
        MyBase.OnPropertyChanged(Me, New PropertyChangedEventArgs("ArithmosYpopsifiouForTaktika"))
      End If
    End Set
  End Property

  Public Property ArithmosYpopsifiouForAnapliromatika As Int32
    Get
      Return Me.PsifodeltioData.ArithmosYpopsifiouForAnapliromatika
    End Get
    Set(value As Int32)
      If Me.PsifodeltioData.ArithmosYpopsifiouForAnapliromatika <> value Then
        Me.PsifodeltioData.ArithmosYpopsifiouForAnapliromatika = value
        MyBase.OnPropertyChanged(Me, New PropertyChangedEventArgs("ArithmosYpopsifiouForAnapliromatika"))
      End If
    End Set
  End Property


  Public Property Status As StatusEnum
    Get
      Return Me.PsifodeltioData.Status
    End Get
    Set(value As StatusEnum)
      If Me.PsifodeltioData.Status <> value Then
        Me.PsifodeltioData.Status = value
        MyBase.OnPropertyChanged(Me, New PropertyChangedEventArgs("Status"))
      End If
    End Set
  End Property


#End Region

#Region "New"

  Public Sub New()
    ' A value of -1 marks an ID or number not yet assigned, Egyro starts as True, and Status
    ' starts as Added.
    Me.PsifodeltioData = New PsifodeltioDataStruct
    Me.PsifodeltioData.ID = -1
    Me.PsifodeltioData.SxolikoEtosID = -1
    Me.PsifodeltioData.MelosEforeftikiID = -1
    Me.PsifodeltioData.KodikosPsifoforou = String.Empty
    Me.PsifodeltioData.Egyro = True
    Me.PsifodeltioData.ArithmosPsifodeltiou = -1
    Me.PsifodeltioData.ArithmosYpopsifiouForTaktika = -1
    Me.PsifodeltioData.ArithmosYpopsifiouForAnapliromatika = -1

    Me.PsifodeltioData.Status = StatusEnum.Added
  End Sub

#End Region

#Region "Overrides ToString"

  Public Overrides Function ToString() As String
    ' While the number is negative, as with the constructor's -1, this returns empty text; a
    ' number of 12 returns "12".
    If Me.PsifodeltioData.ArithmosPsifodeltiou < 0 Then
      Return ""
    End If

    Return Me.PsifodeltioData.ArithmosPsifodeltiou.ToString()
  End Function

#End Region


End Class
