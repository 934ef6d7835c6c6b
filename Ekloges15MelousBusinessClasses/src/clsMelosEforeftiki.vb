' Holds one member record (Epwnymo, Onoma, Tmima, entry code, SxolikoEtosID, ID and a change
' Status) for data binding. Every real value change raises PropertyChanged through the base class,
' and so do changes to the computed name properties. All state lives in one structure, so
' IEditableObject can snapshot it in BeginEdit by a plain value copy and restore it in CancelEdit,
' while EndEdit simply drops the snapshot. A new instance starts as Added with IDs of -1, and the
' database loader sets Status to Normal, so Status tells SaveChanges which statement a member
' needs.
Imports System.ComponentModel
Public Class clsMelosEforeftiki
    Inherits clsNotifyPropertyChangedBase
    Implements IEditableObject

    ''' <summary>
    ''' A value type, so assigning it to backupData copies every field at once; the String fields
    ''' share references, but strings are immutable.
    ''' </summary>
    Structure MeliEforeftikiDataStruct
        Friend ID As Long
        Friend SxolikoEtosID As Long
        Friend Epwnymo As String
        Friend Onoma As String
        Friend Tmima As String
        Friend EntryCode As String
        Friend Status As StatusEnum
    End Structure

    ''' <summary>
    ''' The live values that every property reads and writes.
    ''' </summary>
    Private meliEforeftikiData As MeliEforeftikiDataStruct
    ''' <summary>
    ''' The snapshot taken by BeginEdit; its content matters only while inTxn is True.
    ''' </summary>
    Private backupData As MeliEforeftikiDataStruct
    ''' <summary>
    ''' Stays True from BeginEdit until EndEdit or CancelEdit, so a second BeginEdit cannot
    ''' overwrite the first snapshot.
    ''' </summary>
    Private inTxn As Boolean

    Public Property ID As Long
        Get
            Return meliEforeftikiData.ID
        End Get
        Set(value As Long)
            If Not meliEforeftikiData.ID = value Then
                meliEforeftikiData.ID = value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("ID"))
            End If
        End Set
    End Property

    Public Property SxolikoEtosID As Long
        Get
            Return meliEforeftikiData.SxolikoEtosID
        End Get
        Set(value As Long)
            If Not meliEforeftikiData.SxolikoEtosID = value Then
                meliEforeftikiData.SxolikoEtosID = value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("SxolikoEtosID"))
            End If
        End Set
    End Property

    Public Property Epwnymo As String
        Get
            Return meliEforeftikiData.Epwnymo
        End Get
        Set(value As String)
            ' VB string equality treats Nothing and "" as equal, so assigning Nothing to an empty
            ' surname changes nothing and raises no event.
            If Not meliEforeftikiData.Epwnymo = value Then
                meliEforeftikiData.Epwnymo = value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("Epwnymo"))
                ' FullName and FullNameWithTmima are computed from this value, so bindings to them
                ' are told to refresh as well.
                OnPropertyChanged(Me, New PropertyChangedEventArgs("FullName"))
                OnPropertyChanged(Me, New PropertyChangedEventArgs("FullNameWithTmima"))
            End If
        End Set
    End Property

    Public Property Onoma As String
        Get
            Return meliEforeftikiData.Onoma
        End Get
        Set(value As String)
            If Not meliEforeftikiData.Onoma = value Then
                meliEforeftikiData.Onoma = value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("Onoma"))
                OnPropertyChanged(Me, New PropertyChangedEventArgs("FullName"))
                OnPropertyChanged(Me, New PropertyChangedEventArgs("FullNameWithTmima"))
            End If
        End Set
    End Property

    Public Property Tmima As String
        Get
            Return meliEforeftikiData.Tmima
        End Get
        Set(value As String)
            If Not meliEforeftikiData.Tmima = value Then
                meliEforeftikiData.Tmima = value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("Tmima"))
                ' Only FullNameWithTmima depends on Tmima, so FullName is not announced.
                OnPropertyChanged(Me, New PropertyChangedEventArgs("FullNameWithTmima"))
            End If
        End Set
    End Property

    ReadOnly Property FullName As String
        Get
            ' Computed on each read: Epwnymo "A" and Onoma "B" give "A B", and an empty Onoma
            ' still leaves the separator, giving "A ".
            Return String.Join(" ", Epwnymo, Onoma)
        End Get
    End Property

    ReadOnly Property FullNameWithTmima As String
        Get
            ' Epwnymo "A", Onoma "B" and an empty Tmima give "A B " with a trailing space.
            Return String.Join(" ", Epwnymo, Onoma, Tmima)
        End Get
    End Property

    Public Property EntryCode As String
        Get
            Return meliEforeftikiData.EntryCode
        End Get
        Set(value As String)
            If Not meliEforeftikiData.EntryCode = value Then
                meliEforeftikiData.EntryCode = value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("EntryCode"))
            End If
        End Set
    End Property

    Public Property Status As StatusEnum
        Get
            Return meliEforeftikiData.Status
        End Get
        Set(value As StatusEnum)
            If Not meliEforeftikiData.Status = value Then
                meliEforeftikiData.Status = value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("Status"))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Normal comes from a database load and Added from the constructor; SaveChanges issues SQL
    ''' only for Added, Edited and Deleted, so it leaves Normal and AddedAndDeleted members alone.
    ''' </summary>
    Public Enum StatusEnum
        Normal
        Added
        Edited
        Deleted
        AddedAndDeleted
    End Enum


    ''' <summary>
    ''' Writes the fields directly instead of going through the setters, so construction raises no
    ''' PropertyChanged. The value -1 is the ID placeholder.
    ''' </summary>
    Public Sub New()
        inTxn = False
        meliEforeftikiData = New MeliEforeftikiDataStruct
        meliEforeftikiData.ID = -1
        meliEforeftikiData.SxolikoEtosID = -1
        meliEforeftikiData.Epwnymo = String.Empty
        meliEforeftikiData.Onoma = String.Empty
        meliEforeftikiData.Tmima = String.Empty
        meliEforeftikiData.EntryCode = String.Empty
        meliEforeftikiData.Status = StatusEnum.Added
    End Sub

    Public Sub BeginEdit() Implements IEditableObject.BeginEdit
        ' A nested BeginEdit is ignored, so the earliest snapshot is the one kept.
        If Not inTxn Then
            backupData = meliEforeftikiData
            inTxn = True
        End If
    End Sub

    Public Sub CancelEdit() Implements IEditableObject.CancelEdit
        If inTxn Then
            ' Restores the whole record in one assignment, including Status.
            meliEforeftikiData = backupData
            inTxn = False
        End If
    End Sub

    Public Sub EndEdit() Implements IEditableObject.EndEdit
        If inTxn Then
            ' Replaces the snapshot with an empty structure and keeps the committed values in
            ' meliEforeftikiData.
            backupData = New MeliEforeftikiDataStruct()
            inTxn = False
        End If
    End Sub

    Public Overrides Function ToString() As String
        ' Gives the same text as FullNameWithTmima, built by concatenation; SaveChanges appends it
        ' to its error lines to identify the member.
        Return meliEforeftikiData.Epwnymo & " " & _
               meliEforeftikiData.Onoma & " " & _
               meliEforeftikiData.Tmima
    End Function

End Class
