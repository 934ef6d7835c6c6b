' Holds one candidate record in a single value-type structure, so the IEditableObject members can
' snapshot and roll back every field with a plain struct copy. Each property setter ignores an
' unchanged value and otherwise raises a change notice through the base class. Epwnymo and Onoma
' also notify FullName. CancelEdit and EndEdit do nothing unless BeginEdit was called first.
Imports System.ComponentModel

Public Class clsYpopsifios
    Inherits clsNotifyPropertyChangedBase
    Implements IEditableObject

#Region "Enums"
    ' Possible restricted values for the Status property.
    Public Enum StatusEnum
        Normal
        Added
        Edited
        Deleted
        AddedAndDeleted
    End Enum
#End Region

#Region "Data Structure"
    ' The following structure contains the property values.
    ' (This is what gets saved/restored when cancelling an edit.)
    Structure YpopsifiosDataStruct
        Friend ID As Long
        Friend SxolikoEtosID As Long
        Friend ArithmosYpopsifiou As Integer
        Friend Epwnymo As String
        Friend Onoma As String
        Friend Tmima As String
        Friend Status As StatusEnum
    End Structure

    ' Actual storage for the above property values:
    Private YpopsifiosData As YpopsifiosDataStruct
    ''' <summary>
    ''' Snapshot taken by BeginEdit. Because the structure is a value type, the assignment copies
    ''' every field, and later edits to YpopsifiosData leave it untouched.
    ''' </summary>
    Private backupData As YpopsifiosDataStruct
#End Region

    ''' <summary>
    ''' True from BeginEdit until EndEdit or CancelEdit. A second BeginEdit while it is true returns
    ''' early, so the first snapshot is the one that is kept.
    ''' </summary>
    Private inTxn As Boolean = False

#Region "Properties"
    Public Property ID As Long
        Get
            Return YpopsifiosData.ID
        End Get
        Set(value As Long)
            If YpopsifiosData.ID = value Then Exit Property
            YpopsifiosData.ID = value
            OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("ID"))
        End Set
    End Property

    Public Property SxolikoEtosID As Long
        Get
            Return YpopsifiosData.SxolikoEtosID
        End Get
        Set(value As Long)
            If YpopsifiosData.SxolikoEtosID = value Then Exit Property
            YpopsifiosData.SxolikoEtosID = value
            OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("SxolikoEtosID"))
        End Set
    End Property

    Public Property Epwnymo As String
        Get
            Return YpopsifiosData.Epwnymo
        End Get
        Set(value As String)
            ' VB string equality treats Nothing and "" as equal, so assigning Nothing over an
            ' empty value raises no notice and stores nothing.
            If YpopsifiosData.Epwnymo = value Then Return
            YpopsifiosData.Epwnymo = value
            OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Epwnymo"))
            OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("FullName"))
        End Set
    End Property

    Public Property Onoma As String
        Get
            Return YpopsifiosData.Onoma
        End Get
        Set(value As String)
            If YpopsifiosData.Onoma = value Then Return
            YpopsifiosData.Onoma = value
            OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Onoma"))
            OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("FullName"))
        End Set
    End Property

    ''' <summary>
    ''' Computed on each read; Epwnymo and Onoma raise its change notice.
    ''' </summary>
    Public ReadOnly Property FullName As String
        Get
            ' Both parts empty give a single space. Epwnymo "A" and Onoma "B" give "A B".
            Return (Epwnymo & " " & Onoma)
        End Get
    End Property

    Public Property Tmima As String
        Get
            Return YpopsifiosData.Tmima
        End Get
        Set(value As String)
            If YpopsifiosData.Tmima = value Then Return
            YpopsifiosData.Tmima = value
            OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Tmima"))
        End Set
    End Property

    Public Property ArithmosYpopsifiou As Integer
        Get
            Return YpopsifiosData.ArithmosYpopsifiou
        End Get
        Set(value As Integer)
            If YpopsifiosData.ArithmosYpopsifiou = value Then Exit Property
            YpopsifiosData.ArithmosYpopsifiou = value
            OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("ArithmosYpopsifiou"))
        End Set
    End Property

    Public Property Status As StatusEnum
        Get
            Return YpopsifiosData.Status
        End Get
        Set(ByVal value As StatusEnum)
            If YpopsifiosData.Status = value Then Exit Property
            YpopsifiosData.Status = value
            OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Status"))
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Writes the structure directly, so no change notices fire here. Strings start empty rather
    ''' than Nothing, and Status starts as Added rather than Normal.
    ''' </summary>
    Public Sub New()
        With YpopsifiosData
            .ID = -1
            .SxolikoEtosID = -1
            .ArithmosYpopsifiou = 0
            .Epwnymo = String.Empty
            .Onoma = String.Empty
            .Tmima = String.Empty
            .Status = StatusEnum.Added
        End With
    End Sub

#Region "IEditableObject Members"
    Public Sub BeginEdit() Implements IEditableObject.BeginEdit
        If inTxn Then Exit Sub
        ' Struct copy of all current values.
        backupData = YpopsifiosData
        inTxn = True
    End Sub

    Public Sub CancelEdit() Implements IEditableObject.CancelEdit
        If inTxn Then
            ' Replaces the whole structure directly, so the restored values raise no change
            ' notices.
            YpopsifiosData = backupData
            inTxn = False
        End If
    End Sub

    Public Sub EndEdit() Implements IEditableObject.EndEdit
        If inTxn Then
            ' Resets the snapshot to the structure's default: zero IDs, Nothing strings and Status
            ' Normal, the enum's first value.
            backupData = Nothing
            inTxn = False
        End If
    End Sub

#End Region

    Public Overrides Function ToString() As String
        ' Unlike FullName, this appends Tmima and reads the fields directly. Epwnymo "A", Onoma
        ' "B" and Tmima "C" give "A B C".
        Return YpopsifiosData.Epwnymo + " " + YpopsifiosData.Onoma + " " + YpopsifiosData.Tmima
    End Function
End Class
