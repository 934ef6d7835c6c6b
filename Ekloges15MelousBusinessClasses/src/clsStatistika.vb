' Holds three counts, Egyra, Akyra and Lefka, with an ID and a SxolikoEtosID for data binding, and
' derives from them a total and three percentage strings. All stored values live in one
' StatistikaDataStruct, so the IEditableObject methods can snapshot and restore them with a single
' struct copy. Each setter raises PropertyChanged only on a real change, and also for every
' derived property that depends on the changed count. The caption properties give ready formatted
' text for labels.
Imports System
Imports System.ComponentModel
Imports Sellemex.WPF.Classes

Public Class clsStatistika
    Inherits clsNotifyPropertyChangedBase
    Implements IEditableObject

    Public Property ID As Long
        Get
            Return StatistikaData.ID

        End Get
        Set(value As Long)
            If StatistikaData.ID <> value Then
                StatistikaData.ID = value
                OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("ID"))

            End If

        End Set
    End Property


    Public Property SxolikoEtosID As Long
        Get
            Return StatistikaData.SxolikoEtosID

        End Get
        Set(value As Long)
            If StatistikaData.SxolikoEtosID <> value Then
                StatistikaData.SxolikoEtosID = value
                OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("SxolikoEtosID"))

            End If

        End Set
    End Property


    Public Property Egyra As Integer
        Get
            Return StatistikaData.Egyra

        End Get
        Set(value As Integer)
            If StatistikaData.Egyra <> value Then
                StatistikaData.Egyra = value
                OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Egyra"))
                ' The total and every share are derived from Egyra, so bound views of them must
                ' be told to refresh as well.
                OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("SynoloPsifodeltion"))
                OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("EgyraPososto"))
                OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("AkyraPososto"))
                OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("LefkaPososto"))

            End If

        End Set
    End Property

    ''' <summary>
    ''' Akyra counts toward the total, so, like Egyra, it must notify the total and all three
    ''' shares.
    ''' </summary>
    Public Property Akyra As Integer
        Get
            Return StatistikaData.Akyra

        End Get
        Set(value As Integer)
            If StatistikaData.Akyra <> value Then
                StatistikaData.Akyra = value
                OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Akyra"))
                OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("SynoloPsifodeltion"))
                OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("EgyraPososto"))
                OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("AkyraPososto"))
                OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("LefkaPososto"))

            End If

        End Set
    End Property


    Public Property Lefka As Integer
        Get
            Return StatistikaData.Lefka

        End Get
        Set(value As Integer)
            If StatistikaData.Lefka <> value Then
                StatistikaData.Lefka = value
                ' Lefka is not part of the total, so no total notification is raised here; only
                ' its own share changes.
                OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Lefka"))
                OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("LefkaPososto"))

            End If

        End Set
    End Property


    ''' <summary>
    ''' The total is Egyra plus Akyra only. LefkaPososto is Lefka measured against this total, so
    ''' the three shares need not add up to 100 percent.
    ''' </summary>
    Public ReadOnly Property SynoloPsifodeltion As Integer
        Get
            Return StatistikaData.Egyra + StatistikaData.Akyra

        End Get
    End Property


    Public ReadOnly Property EgyraPososto As String
        Get
            ' The share is computed as a Double, narrowed to Single and formatted with "P2", which
            ' multiplies by 100 and uses the current culture's percent sign. For example, Egyra 90
            ' and Akyra 10 give 0.9, shown as 90.00 percent. A total of 0 yields 0 instead of a
            ' division by zero.
            Return CType(If(SynoloPsifodeltion > 0, Egyra / SynoloPsifodeltion, 0), Single).ToString("P2")

        End Get
    End Property


    Public ReadOnly Property AkyraPososto As String
        Get
            Return CType(If(SynoloPsifodeltion > 0, Akyra / SynoloPsifodeltion, 0), Single).ToString("P2")

        End Get
    End Property


    Public ReadOnly Property LefkaPososto As String
        Get
            ' With Egyra 90, Akyra 10 and Lefka 5 this gives 5 / 100, shown as 5.00 percent. When
            ' Egyra and Akyra are both 0, it shows 0 whatever Lefka is.
            Return CType(If(SynoloPsifodeltion > 0, Lefka / SynoloPsifodeltion, 0), Single).ToString("P2")

        End Get
    End Property


    ''' <summary>
    ''' caption is put in front as it is; braces inside it are plain text. The number gets group
    ''' separators and no decimals, e.g. "Total: " with 1234 gives "Total: 1,234" in an English
    ''' culture.
    ''' </summary>
    Default Public ReadOnly Property SynoloPsifodeltionWithCaption(caption As String) As String
        Get
            Return String.Format("{0}{1}", caption, SynoloPsifodeltion.ToString("N0"))

        End Get
    End Property


    ''' <summary>
    ''' Uses the same caption-then-N0 format as the default property, applied to Egyra alone; only
    ''' one property can be the default, so these are called by name.
    ''' </summary>
    Public ReadOnly Property EgyraWithCaption(caption As String) As String
        Get
            Return String.Format("{0}{1}", caption, StatistikaData.Egyra.ToString("N0"))

        End Get
    End Property


    Public ReadOnly Property AkyraWithCaption(caption As String) As String
        Get
            Return String.Format("{0}{1}", caption, StatistikaData.Akyra.ToString("N0"))

        End Get
    End Property


    Public ReadOnly Property LefkaWithCaption(caption As String) As String
        Get
            Return String.Format("{0}{1}", caption, StatistikaData.Lefka.ToString("N0"))

        End Get
    End Property


    ''' <summary>
    ''' A value-type structure lets one assignment copy the whole record, which is what BeginEdit
    ''' and CancelEdit rely on.
    ''' </summary>
    Structure StatistikaDataStruct
        Friend ID As Long
        Friend SxolikoEtosID As Long
        Friend Egyra As Integer
        Friend Akyra As Integer
        Friend Lefka As Integer

    End Structure

    Private StatistikaData As StatistikaDataStruct
    Private backupData As StatistikaDataStruct
    Private inTxn As Boolean = False

    ''' <summary>
    ''' IDs start at -1, the value CreateKodikous in clsPsifoforosDB rejects, and all counts start
    ''' at 0.
    ''' </summary>
    Public Sub New()
        StatistikaData = New StatistikaDataStruct
        StatistikaData.ID = -1
        StatistikaData.SxolikoEtosID = -1
        StatistikaData.Egyra = 0
        StatistikaData.Akyra = 0
        StatistikaData.Lefka = 0

    End Sub

    ''' <summary>
    ''' Only the first BeginEdit takes a snapshot; later calls before EndEdit or CancelEdit keep it,
    ''' so a cancel returns to the values from before that first call.
    ''' </summary>
    Public Sub BeginEdit() Implements System.ComponentModel.IEditableObject.BeginEdit
        If (Not inTxn) Then
            backupData = StatistikaData
            inTxn = True

        End If

    End Sub

    ''' <summary>
    ''' Restores all values with one struct copy but raises no PropertyChanged, so bound views are
    ''' not told of the restored values.
    ''' </summary>
    Public Sub CancelEdit() Implements System.ComponentModel.IEditableObject.CancelEdit
        If inTxn Then
            StatistikaData = backupData
            inTxn = False

        End If

    End Sub

    ''' <summary>
    ''' Keeps the edited values and clears the snapshot. Without a prior BeginEdit, both EndEdit and
    ''' CancelEdit do nothing.
    ''' </summary>
    Public Sub EndEdit() Implements System.ComponentModel.IEditableObject.EndEdit
        If inTxn Then
            backupData = New StatistikaDataStruct()
            inTxn = False

        End If

    End Sub

    ''' <summary>
    ''' For example, ID 5 with Egyra 1000 and Akyra 234 gives "5  1,234" in an English culture, with
    ''' two spaces between the numbers.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return StatistikaData.ID.ToString("N0") & "  " & SynoloPsifodeltion.ToString("N0")

    End Function

End Class
