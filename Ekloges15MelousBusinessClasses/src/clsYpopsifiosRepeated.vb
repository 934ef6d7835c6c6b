''' <summary>
''' Wraps one record whose values all live in a single private structure, and exposes each field
''' through a property that writes the structure and calls OnPropertyChanged only when the new value
''' differs. Edit transactions from IEditableObject copy that whole structure. BeginEdit takes a
''' snapshot, CancelEdit copies the snapshot back, and EndEdit discards it. Because the structure is
''' a value type, one assignment captures every field, so any field added to the structure is
''' covered by the backup with no extra code. A new instance starts with placeholder values and
''' Status set to Added.
''' </summary>
Public Class clsYpopsifiosRepeated
    Inherits clsNotifyPropertyChangedBase
    Implements System.ComponentModel.IEditableObject

    ''' <summary>
    ''' Each member has an explicit integer value, so the stored numbers stay fixed even if members
    ''' are reordered or new ones are added.
    ''' </summary>
    Public Enum StatusEnum
        Normal = 0
        Added = 1
        Edited = 2
        Deleted = 3
        AddedAndDeleted = 4
    End Enum

#Region "YpopsifiosRepeatedData"

    ''' <summary>
    ''' A value type, so assigning it copies every field; this is what lets BeginEdit take a full
    ''' snapshot with a single assignment. Its fields are Friend, so code in the same assembly can
    ''' change them directly, bypassing the properties and any change notification.
    ''' </summary>
    Public Structure YpopsifiosRepeatedDataStruct

        Friend ID As Long

        Friend YpopsifiosID As Long

        Friend SxolikoEtosID As Long

        Friend ArithmosYpopsifiou As Integer

        Friend Epwnymo As String

        Friend Onoma As String

        Friend Tmima As String

        Friend Typos As Byte

        Friend ArithmosPsifon As Integer

        Friend ThesiStoPraktiko As Integer

        ''' <summary>
        ''' Kept inside the structure with the data, so CancelEdit rolls Status back together with
        ''' the other fields.
        ''' </summary>
        Friend Status As StatusEnum

    End Structure
  
#End Region

    Public Property ID As Long
        Get
            Return YpopsifiosRepeatedData.ID
        End Get
        Set(ByVal value As Long)
            ' Skipping equal values avoids redundant notifications, for example when a binding
            ' writes back the value it has just read.
            If YpopsifiosRepeatedData.ID <> value Then
                YpopsifiosRepeatedData.ID = value
                OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("ID"))
            End If
        End Set
    End Property

    Public Property YpopsifiosID As Long
        Get
            Return YpopsifiosRepeatedData.YpopsifiosID
        End Get
        Set(ByVal value As Long)
            If YpopsifiosRepeatedData.YpopsifiosID <> value Then
                YpopsifiosRepeatedData.YpopsifiosID = value
                OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("YpopsifiosID"))
            End If
        End Set
    End Property

    Public Property SxolikoEtosID As Long
        Get
            Return YpopsifiosRepeatedData.SxolikoEtosID
        End Get
        Set(ByVal value As Long)
            If YpopsifiosRepeatedData.SxolikoEtosID <> value Then
                YpopsifiosRepeatedData.SxolikoEtosID = value
                OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("SxolikoEtosID"))
            End If
        End Set
    End Property

    Public Property Epwnymo As String
        Get
            Return YpopsifiosRepeatedData.Epwnymo
        End Get
        Set(ByVal value As String)
            ' Visual Basic string comparison treats Nothing and String.Empty as equal, so
            ' assigning Nothing over an empty value is ignored and the field stays empty.
            If YpopsifiosRepeatedData.Epwnymo <> value Then
                YpopsifiosRepeatedData.Epwnymo = value
                OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Epwnymo"))
                ' FullName has no stored field of its own, so listeners are notified about it here
                ' whenever one of its parts changes.
                OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("FullName"))
            End If
        End Set
    End Property

    Public Property Onoma As String
        Get
            Return YpopsifiosRepeatedData.Onoma
        End Get
        Set(ByVal value As String)
            If YpopsifiosRepeatedData.Onoma <> value Then
                YpopsifiosRepeatedData.Onoma = value
                OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Onoma"))
                OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("FullName"))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Computed on each read; changing Epwnymo or Onoma raises PropertyChanged for FullName too.
    ''' </summary>
    Public ReadOnly Property FullName As String
        Get
            ' If Epwnymo is "A" and Onoma is empty, the result is "A " with a trailing space. If
            ' both are empty, the result is a single space.
            Return Me.Epwnymo + " " + Me.Onoma
        End Get
    End Property

    Public Property Tmima As String
        Get
            Return YpopsifiosRepeatedData.Tmima
        End Get
        Set(ByVal value As String)
            If YpopsifiosRepeatedData.Tmima <> value Then
                YpopsifiosRepeatedData.Tmima = value
                OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Tmima"))
            End If
        End Set
    End Property


    Public Property ArithmosYpopsifiou As Integer
        Get
            Return YpopsifiosRepeatedData.ArithmosYpopsifiou
        End Get
        Set(ByVal value As Integer)
            If YpopsifiosRepeatedData.ArithmosYpopsifiou <> value Then
                YpopsifiosRepeatedData.ArithmosYpopsifiou = value
                OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("ArithmosYpopsifiou"))
            End If
        End Set
    End Property


    Public Property Typos As Byte
        Get
            Return YpopsifiosRepeatedData.Typos
        End Get
        Set(ByVal value As Byte)
            If YpopsifiosRepeatedData.Typos <> value Then
                YpopsifiosRepeatedData.Typos = value
                OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Typos"))
            End If
        End Set
    End Property


    Public Property ArithmosPsifon As Integer
        Get
            Return YpopsifiosRepeatedData.ArithmosPsifon
        End Get
        Set(ByVal value As Integer)
            If YpopsifiosRepeatedData.ArithmosPsifon <> value Then
                YpopsifiosRepeatedData.ArithmosPsifon = value
                OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("ArithmosPsifon"))
            End If
        End Set
    End Property

    Public Property ThesiStoPraktiko As Integer
        Get
            Return YpopsifiosRepeatedData.ThesiStoPraktiko
        End Get
        Set(ByVal value As Integer)
            If YpopsifiosRepeatedData.ThesiStoPraktiko <> value Then
                YpopsifiosRepeatedData.ThesiStoPraktiko = value
                OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("ThesiStoPraktiko"))
            End If
        End Set
    End Property

    Public Property Status As StatusEnum
        Get
            Return YpopsifiosRepeatedData.Status
        End Get
        Set(ByVal value As StatusEnum)
            If YpopsifiosRepeatedData.Status <> value Then
                YpopsifiosRepeatedData.Status = value
                OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Status"))
            End If
        End Set
    End Property

    Public Sub New()
        ' Writes the structure directly instead of using the properties, so no notifications fire
        ' during construction.
        Me.YpopsifiosRepeatedData = New YpopsifiosRepeatedDataStruct
        Me.YpopsifiosRepeatedData.ID = -1
        Me.YpopsifiosRepeatedData.ArithmosYpopsifiou = -1
        ' ID and SxolikoEtosID start at -1, while YpopsifiosID keeps the structure's default of 0.
        Me.YpopsifiosRepeatedData.SxolikoEtosID = -1

        Me.YpopsifiosRepeatedData.ArithmosYpopsifiou = 0
        Me.YpopsifiosRepeatedData.Epwnymo = String.Empty
        Me.YpopsifiosRepeatedData.Onoma = String.Empty
        Me.YpopsifiosRepeatedData.Tmima = String.Empty
        ' ArithmosPsifon and ThesiStoPraktiko start at -1, while Typos starts at 0.
        Me.YpopsifiosRepeatedData.ArithmosPsifon = -1
        Me.YpopsifiosRepeatedData.Typos = 0
        Me.YpopsifiosRepeatedData.ThesiStoPraktiko = -1
        ' Every new instance is flagged Added until other code changes Status.
        Me.YpopsifiosRepeatedData.Status = StatusEnum.Added

    End Sub

#Region "IEditableObject interface functions"
    Private YpopsifiosRepeatedData As YpopsifiosRepeatedDataStruct
    Private backupData As YpopsifiosRepeatedDataStruct
    Private inTxn As Boolean = False

    Public Sub BeginEdit() Implements System.ComponentModel.IEditableObject.BeginEdit
        ' Repeated BeginEdit calls while a transaction is open are ignored, so the snapshot always
        ' holds the state from the first call.
        If Not inTxn Then
            Me.backupData = YpopsifiosRepeatedData
            inTxn = True
        End If
    End Sub


    Public Sub CancelEdit() Implements System.ComponentModel.IEditableObject.CancelEdit
        ' Without an open transaction there is no snapshot, so the call does nothing and does not
        ' overwrite the data with default values.
        If inTxn Then
            ' Restores every field in one assignment without going through the setters, so no
            ' PropertyChanged is raised for the restored values.
            Me.YpopsifiosRepeatedData = backupData
            inTxn = False
        End If
    End Sub


    Public Sub EndEdit() Implements System.ComponentModel.IEditableObject.EndEdit
        If inTxn Then
            ' Assigning Nothing to a structure resets its fields to their default values; the
            ' current data is left as edited.
            backupData = Nothing
            inTxn = False
        End If
    End Sub

#End Region

    Public Overrides Function ToString() As String
        ' Reads the structure directly and, unlike FullName, also appends Tmima. For example,
        ' Epwnymo "A", Onoma "B" and Tmima "C" give "A B C".
        Return YpopsifiosRepeatedData.Epwnymo + " " + YpopsifiosRepeatedData.Onoma + " " + YpopsifiosRepeatedData.Tmima
    End Function

End Class
