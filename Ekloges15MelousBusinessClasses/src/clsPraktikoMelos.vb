' Wraps a single PraktikoMelosDataStruct value behind change-notifying properties and lets a bound
' editor snapshot and roll back edits through IEditableObject. Every property reads and writes the
' one private structure PraktikoMelosData. Each setter calls the inherited OnPropertyChanged only
' when the new value differs from the stored one. Because the whole state is one value-type
' structure, BeginEdit can back it up and CancelEdit can restore it with plain assignment. The
' inTxn flag makes BeginEdit followed by CancelEdit or EndEdit the only order that has any effect.
Imports System.ComponentModel

Public Class clsPraktikoMelos
    Inherits clsNotifyPropertyChangedBase
    Implements IEditableObject

#Region " Constructors "
    Public Sub New()
        ' Starts the object with Status Added and -1 in ID, SxolikoEtosID, YpopsifiosID and
        ' ArithmosPsifonRepeated. The strings are empty rather than Nothing, so ToString and
        ' FullName concatenate without gaps, and FullName of a new object is a single space.
        ' Proeleysi receives an enum member that is narrowed into the Byte field.
        PraktikoMelosData = New PraktikoMelosDataStruct With {.ID = -1, _
                                                              .SxolikoEtosID = -1, _
                                                              .YpopsifiosID = -1, _
                                                              .ArithmosYpopsifiou = 0, _
                                                              .Epwnymo = String.Empty, _
                                                              .Onoma = String.Empty, _
                                                              .Tmima = String.Empty, _
                                                              .ArithmosPsifon = 0, _
                                                              .ArithmosPsifonRepeated = -1, _
                                                              .ThesiStoPraktiko = 0, _
                                                              .TeleytaiaThesiIsobathmos = False, _
                                                              .TyposMelous = 0, _
                                                              .TyposMelousArxika = 0, _
                                                              .Proeleysi = clsYpopsifiosRepeatedKlirosi.ProeleysiEnum.CATEGORY_MONIMOS, _
                                                              .Status = StatusEnum.Added _
                                                         }
    End Sub

#End Region

#Region " Properties "
    ''' <summary>
    ''' Being a Structure, assigning it copies every field, which is what makes the snapshot in
    ''' BeginEdit independent of later edits. The strings are copied as references, but .NET strings
    ''' are immutable, so the copy is still unaffected. The fields are Friend, so code in the same
    ''' assembly can change them without raising PropertyChanged.
    ''' </summary>
    Public Structure PraktikoMelosDataStruct
        Friend ID As Long
        Friend SxolikoEtosID As Long
        Friend YpopsifiosID As Long
        Friend ArithmosYpopsifiou As Integer
        Friend Epwnymo As String
        Friend Onoma As String
        Friend Tmima As String
        Friend ArithmosPsifon As Integer
        Friend ArithmosPsifonRepeated As Integer
        Friend ThesiStoPraktiko As Integer
        Friend TeleytaiaThesiIsobathmos As Boolean
        ''' <summary>
        ''' TyposMelous, TyposMelousArxika and Proeleysi are stored as Byte but exposed as Integer
        ''' properties, which limits them to 0 to 255.
        ''' </summary>
        Friend TyposMelous As Byte
        Friend TyposMelousArxika As Byte
        Friend Proeleysi As Byte
        Friend Status As StatusEnum
    End Structure

    ''' <summary>
    ''' Live values that every property reads and writes.
    ''' </summary>
    Private PraktikoMelosData As PraktikoMelosDataStruct
    ''' <summary>
    ''' Copy taken by BeginEdit. It only means something while inTxn is True.
    ''' </summary>
    Private backupData As PraktikoMelosDataStruct

    Public Property ID() As Long
        Get
            Return PraktikoMelosData.ID
        End Get
        Set(ByVal value As Long)
            ' This guard keeps repeated assignments of the same value from raising notices, which
            ' would otherwise cause redundant refreshes in bound views.
            If Not PraktikoMelosData.ID = value Then
                PraktikoMelosData.ID = value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("ID"))
            End If
        End Set
    End Property

    Public Property SxolikoEtosID() As Long
        Get
            Return PraktikoMelosData.SxolikoEtosID
        End Get
        Set(ByVal value As Long)
            If Not PraktikoMelosData.SxolikoEtosID = value Then
                PraktikoMelosData.SxolikoEtosID = value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("SxolikoEtosID"))
            End If
        End Set
    End Property

    Public Property YpopsifiosID() As Long
        Get
            Return PraktikoMelosData.YpopsifiosID
        End Get
        Set(ByVal value As Long)
            If Not PraktikoMelosData.YpopsifiosID = value Then
                PraktikoMelosData.YpopsifiosID = value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("YpopsifiosID"))
            End If
        End Set
    End Property

    Public Property Epwnymo() As String
        Get
            Return PraktikoMelosData.Epwnymo
        End Get
        Set(ByVal value As String)
            ' VB's string operators treat Nothing and an empty string as equal. Assigning Nothing
            ' over String.Empty therefore changes nothing and raises no notice.
            If PraktikoMelosData.Epwnymo <> value Then
                PraktikoMelosData.Epwnymo = value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("Epwnymo"))
                OnPropertyChanged(Me, New PropertyChangedEventArgs("FullName"))
            End If
        End Set
    End Property

    Public Property Onoma() As String
        Get
            Return PraktikoMelosData.Onoma
        End Get
        Set(ByVal value As String)
            If PraktikoMelosData.Onoma <> value Then
                PraktikoMelosData.Onoma = value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("Onoma"))
                OnPropertyChanged(Me, New PropertyChangedEventArgs("FullName"))
            End If
        End Set
    End Property

    ''' <summary>
    ''' This property is computed on each read. Epwnymo and Onoma raise its change notice, so bound
    ''' views of FullName refresh with them.
    ''' </summary>
    Public ReadOnly Property FullName() As String
        Get
            Return Epwnymo & " " & Onoma
        End Get
    End Property

    Public Property Tmima() As String
        Get
            Return PraktikoMelosData.Tmima
        End Get
        Set(ByVal value As String)
            If PraktikoMelosData.Tmima <> value Then
                PraktikoMelosData.Tmima = value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("Tmima"))
            End If
        End Set
    End Property

    Public Property ArithmosYpopsifiou() As Integer
        Get
            Return PraktikoMelosData.ArithmosYpopsifiou
        End Get
        Set(ByVal value As Integer)
            If Not PraktikoMelosData.ArithmosYpopsifiou = value Then
                PraktikoMelosData.ArithmosYpopsifiou = value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("ArithmosYpopsifiou"))
            End If
        End Set
    End Property

    Public Property ArithmosPsifon() As Integer
        Get
            Return PraktikoMelosData.ArithmosPsifon
        End Get
        Set(ByVal value As Integer)
            If Not PraktikoMelosData.ArithmosPsifon = value Then
                PraktikoMelosData.ArithmosPsifon = value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("ArithmosPsifon"))
            End If
        End Set
    End Property

    Public Property ArithmosPsifonRepeated() As Integer
        Get
            Return PraktikoMelosData.ArithmosPsifonRepeated
        End Get
        Set(ByVal value As Integer)
            If Not PraktikoMelosData.ArithmosPsifonRepeated = value Then
                PraktikoMelosData.ArithmosPsifonRepeated = value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("ArithmosPsifonRepeated"))
            End If
        End Set
    End Property

    Public Property ThesiStoPraktiko() As Integer
        Get
            Return PraktikoMelosData.ThesiStoPraktiko
        End Get
        Set(ByVal value As Integer)
            If Not PraktikoMelosData.ThesiStoPraktiko = value Then
                PraktikoMelosData.ThesiStoPraktiko = value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("ThesiStoPraktiko"))
            End If
        End Set
    End Property

    Public Property TeleytaiaThesiIsobathmos() As Boolean
        Get
            Return PraktikoMelosData.TeleytaiaThesiIsobathmos
        End Get
        Set(ByVal value As Boolean)
            If Not PraktikoMelosData.TeleytaiaThesiIsobathmos = value Then
                PraktikoMelosData.TeleytaiaThesiIsobathmos = value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("TeleytaiaThesiIsobathmos"))
            End If
        End Set
    End Property

    Public Property TyposMelous() As Integer
        Get
            Return PraktikoMelosData.TyposMelous
        End Get
        Set(ByVal value As Integer)
            ' The comparison widens the Byte to Integer, so an out-of-range value such as 300
            ' counts as different. CByte then throws an OverflowException before the field or the
            ' notice is touched. The same applies to TyposMelousArxika and Proeleysi.
            If Not PraktikoMelosData.TyposMelous = value Then
                PraktikoMelosData.TyposMelous = CByte(value)
                OnPropertyChanged(Me, New PropertyChangedEventArgs("TyposMelous"))
            End If
        End Set
    End Property

    Public Property TyposMelousArxika() As Integer
        Get
            Return PraktikoMelosData.TyposMelousArxika
        End Get
        Set(ByVal value As Integer)
            If Not PraktikoMelosData.TyposMelousArxika = value Then
                PraktikoMelosData.TyposMelousArxika = CByte(value)
                OnPropertyChanged(Me, New PropertyChangedEventArgs("TyposMelousArxika"))
            End If
        End Set
    End Property

    Public Property Proeleysi() As Integer
        Get
            Return PraktikoMelosData.Proeleysi
        End Get
        Set(ByVal value As Integer)
            If Not PraktikoMelosData.Proeleysi = value Then
                PraktikoMelosData.Proeleysi = CByte(value)
                OnPropertyChanged(Me, New PropertyChangedEventArgs("Proeleysi"))
            End If
        End Set
    End Property

    Public Property Status() As StatusEnum
        Get
            Return PraktikoMelosData.Status
        End Get
        Set(ByVal value As StatusEnum)
            If Not PraktikoMelosData.Status = value Then
                PraktikoMelosData.Status = value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("Status"))
            End If
        End Set
    End Property

#End Region

#Region " Obcject Model "
    ''' <summary>
    ''' The members take values 0 to 4 in declaration order, so Normal is 0, the value a defaulted
    ''' structure holds. New objects use Added, set in the constructor.
    ''' </summary>
    Public Enum StatusEnum
        Normal
        Added
        Edited
        Deleted
        AddedAndDeleted
    End Enum

#End Region

#Region " Interface members "

    ''' <summary>
    ''' Tracks whether a BeginEdit is pending. It makes nested or repeated BeginEdit calls keep the
    ''' first snapshot, as the IEditableObject contract expects from binding code that calls
    ''' BeginEdit more than once.
    ''' </summary>
    Private inTxn As Boolean = False

    Public Sub BeginEdit() Implements System.ComponentModel.IEditableObject.BeginEdit
        If Not inTxn Then
            ' Structure assignment copies all fields at this moment, so later setter calls change
            ' only PraktikoMelosData.
            backupData = PraktikoMelosData
            inTxn = True
        End If
    End Sub

    Public Sub CancelEdit() Implements System.ComponentModel.IEditableObject.CancelEdit
        If inTxn Then
            ' Restores every field at once. No PropertyChanged is raised here, so bound views keep
            ' showing the edited values until they reread the properties. Without a prior
            ' BeginEdit this call does nothing.
            PraktikoMelosData = backupData
            inTxn = False
        End If
    End Sub

    Public Sub EndEdit() Implements System.ComponentModel.IEditableObject.EndEdit
        If inTxn Then
            ' Assigning Nothing to a structure resets every field to its default, dropping the
            ' string references held by the snapshot. The live data stays as edited, which commits
            ' the changes.
            backupData = Nothing
            inTxn = False
        End If
    End Sub
#End Region

#Region " Overrides "
    Public Overrides Function ToString() As String
        ' N0 formats with the current culture's group separator and no decimals. For example,
        ' Epwnymo "A", Onoma "B", Tmima "C", ArithmosPsifon 1234 and ThesiStoPraktiko 2 give "A B
        ' C 1,234 2" under an English culture. The fields are read directly, bypassing the
        ' property getters.
        ToString = PraktikoMelosData.Epwnymo & " " & _
                   PraktikoMelosData.Onoma & " " & _
                   PraktikoMelosData.Tmima & " " & _
                   PraktikoMelosData.ArithmosPsifon.ToString("N0") & " " & _
                   PraktikoMelosData.ThesiStoPraktiko.ToString("N0")
    End Function
#End Region

End Class
