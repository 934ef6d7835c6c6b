' Holds the single preferences record (an ID, an admin code hash and an edit status) as a bindable
' object whose setters raise PropertyChanged only when a value really changes. All values live in
' one structure, so BeginEdit can take a snapshot with a single value copy and CancelEdit can
' restore it, while EndEdit discards the snapshot. New instances start as Added with ID -1, and
' the loading code in clsPreferencesDB sets Status to Normal after filling the fields.
Imports System.ComponentModel

Public Class clsPreferences
    Inherits clsNotifyPropertyChangedBase
    Implements IEditableObject

#Region "Data Struct"
    Public Structure PreferencesDataStruct
        Friend ID As Long

        Friend AdminCodeHash As String
        Friend Status As clsPreferences.StatusEnum
    End Structure
#End Region

#Region "Private Members"
    ''' <summary>
    ''' backupData holds the copy taken by BeginEdit and is only meaningful while inTxn is True.
    ''' </summary>
    Private PreferencesData As PreferencesDataStruct, backupData As PreferencesDataStruct
    Private inTxn As Boolean
#End Region

#Region "Public Properties"
    Public Property [ID]() As Long
        Get
            Return PreferencesData.ID
        End Get
        Set(value As Long)
            If (PreferencesData.ID <> Value) Then
                PreferencesData.ID = Value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("ID"))
            End If
        End Set
    End Property

    Public Property [AdminCodeHash]() As String
        Get
            Return PreferencesData.AdminCodeHash
        End Get
        Set(value As String)
            ' VB string inequality treats Nothing and an empty string as equal, so changing the
            ' hash from "" to Nothing neither stores it nor raises PropertyChanged.
            If (PreferencesData.AdminCodeHash <> Value) Then
                PreferencesData.AdminCodeHash = Value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("AdminCodeHash"))
            End If
        End Set
    End Property

    Public Property [Status]() As clsPreferences.StatusEnum
        Get
            Return PreferencesData.Status
        End Get
        Set(value As clsPreferences.StatusEnum)
            If (PreferencesData.Status <> Value) Then
                PreferencesData.Status = Value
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
        PreferencesData = New PreferencesDataStruct()
        PreferencesData.Id = -1
        PreferencesData.AdminCodeHash = String.Empty
        PreferencesData.Status = StatusEnum.Added
    End Sub
#End Region

#Region "IEditable.Object"

    Public Sub BeginEdit() Implements IEditableObject.BeginEdit
        ' A second BeginEdit during an open edit is ignored, so CancelEdit reverts to the state
        ' from before the first call.
        If (inTxn) Then Return
        backupData = PreferencesData
        inTxn = True
    End Sub

    Public Sub CancelEdit() Implements IEditableObject.CancelEdit
        If Not inTxn Then Return
        ' Restores by assigning the whole structure and bypasses the setters, so no
        ' PropertyChanged is raised for the reverted values.
        PreferencesData = backupData
        inTxn = False
    End Sub

    Public Sub EndEdit() Implements IEditableObject.EndEdit
        If Not inTxn Then Return
        backupData = New PreferencesDataStruct()
        inTxn = False
    End Sub
#End Region

#Region "Override Methods"
    Public Overrides Function ToString() As String
        Return PreferencesData.ID.ToString
    End Function
#End Region

End Class
