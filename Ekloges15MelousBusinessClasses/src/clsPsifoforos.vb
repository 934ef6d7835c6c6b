''' <summary>
''' Holds one voter code record of a school year, together with a Status value that records its
''' change state. All fields live in a single structure, so IEditableObject can take a snapshot by
''' value copy in BeginEdit, restore it in CancelEdit and drop it in EndEdit. Each property setter
''' writes into that structure and raises PropertyChanged only when the value actually differs.
''' </summary>
Public Class clsPsifoforos
   Inherits clsNotifyPropertyChangedBase
   Implements System.ComponentModel.IEditableObject

   ''' <summary>
   ''' Change state of the record. Within this class only the constructor sets a state, and it sets
   ''' Added.
   ''' </summary>
   Public Enum StatusEnum
      Normal = 0
      Added = 1
      Edited = 2
      Deleted = 3
      AddedAndDeleted = 4
   End Enum

   ''' <summary>
   ''' Because this is a value type, assigning it copies every field. Its one String field is
   ''' immutable, so a copy cannot change when the live data is edited.
   ''' </summary>
   Public Structure PsifoforosDataStruct
      Friend ID As Long
      Friend SxolikoEtosID As Long
      Friend TyposPsifoforias As Byte
      Friend KodikosPsifoforou As String
      Friend Used As Boolean
      Friend Status As StatusEnum
   End Structure

   Private PsifoforosData, backupData As PsifoforosDataStruct
   ''' <summary>
   ''' True between BeginEdit and the matching EndEdit or CancelEdit; it keeps a later BeginEdit
   ''' from overwriting the snapshot.
   ''' </summary>
   Private inTxn As Boolean

   ''' <summary>
   ''' A new record starts with ID and SxolikoEtosID of -1, an empty code, Used False,
   ''' TyposPsifoforias 0 and Status Added.
   ''' </summary>
   Sub New()
      inTxn = False
      PsifoforosData = New PsifoforosDataStruct
      With PsifoforosData
         .ID = -1
         .SxolikoEtosID = -1
         .KodikosPsifoforou = String.Empty
         .Used = False
         .Status = clsPsifoforos.StatusEnum.Added
      End With
   End Sub

   Public Property ID As Long
      Get
         Return Me.PsifoforosData.ID
      End Get
      Set(ByVal value As Long)
         If value <> PsifoforosData.ID Then
            PsifoforosData.ID = value
            Me.OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("ID"))
         End If
      End Set
   End Property

   Public Property SxolikoEtosID As Long
      Get
         Return PsifoforosData.SxolikoEtosID
      End Get
      Set(ByVal value As Long)
         If value <> PsifoforosData.SxolikoEtosID Then
            PsifoforosData.SxolikoEtosID = value
            Me.OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("SxolikoEtosID"))
         End If
      End Set
   End Property

   Public Property TyposPsifoforias As Byte
      Get
         Return PsifoforosData.TyposPsifoforias
      End Get
      Set(ByVal value As Byte)
         If value <> PsifoforosData.TyposPsifoforias Then
            PsifoforosData.TyposPsifoforias = value
            Me.OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("TyposPsifoforias"))
         End If
      End Set
   End Property

   Public Property KodikosPsifoforou As String
      Get
         Return PsifoforosData.KodikosPsifoforou
      End Get
      Set(ByVal value As String)
         ' VB string comparison treats Nothing as equal to an empty string. Setting Nothing over
         ' an empty code therefore changes nothing and raises no event.
         If PsifoforosData.KodikosPsifoforou <> value Then
            PsifoforosData.KodikosPsifoforou = value
            Me.OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("KodikosPsifoforou"))
         End If
      End Set
   End Property

   Public Property Used As Boolean
      Get
         Return PsifoforosData.Used
      End Get
      Set(ByVal value As Boolean)
         If value <> PsifoforosData.Used Then
            PsifoforosData.Used = value
            Me.OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Used"))
         End If
      End Set
   End Property

   Public Property Status As StatusEnum
      Get
         Return PsifoforosData.Status
      End Get
      Set(ByVal value As StatusEnum)
         If value <> PsifoforosData.Status Then
            PsifoforosData.Status = value
            Me.OnPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Status"))
         End If
      End Set
   End Property

   Public Sub BeginEdit() Implements System.ComponentModel.IEditableObject.BeginEdit
      ' A second BeginEdit before EndEdit or CancelEdit is ignored, so the snapshot stays the one
      ' taken at the first call.
      If Not inTxn Then
         backupData = PsifoforosData
         inTxn = True
      End If
   End Sub

   Public Sub CancelEdit() Implements System.ComponentModel.IEditableObject.CancelEdit
      If inTxn Then
         ' Restores all fields at once and bypasses the setters, so no PropertyChanged is raised
         ' for the reverted values.
         PsifoforosData = backupData
         inTxn = False
      End If
   End Sub

   Public Sub EndEdit() Implements System.ComponentModel.IEditableObject.EndEdit
      If inTxn Then
         backupData = Nothing
         inTxn = False
      End If
   End Sub

   ''' <summary>
   ''' Returns the voter code text rather than the type name.
   ''' </summary>
   Public Overloads Overrides Function ToString() As String
      Return PsifoforosData.KodikosPsifoforou
   End Function
End Class
