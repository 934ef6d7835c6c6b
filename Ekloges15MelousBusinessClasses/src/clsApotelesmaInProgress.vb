' Builds a ranked, running tally for one SxolikoEtosID from the rows of ΨΗΦΟΔΕΛΤΙΑ_ΠΡΩΤΗΣ.
' clsApotelesmaInProgress adds a rank (AA) and a share (PosostoPsifon) to the base result, and the
' share feeds a formatted caption and a bar width. clsApotelesmaInProgressDB maps reader rows onto
' these objects. GetScreenshotApotelesmaFirst counts every row, writes totals into the caller's
' clsStatistika and stores counts and shares on the caller's list. It then numbers the entries by
' descending ArithmosPsifon and returns the top ones. The list must already be loaded so that
' position i holds ArithmosYpopsifiou i+1.
Imports System.Data.OleDb
Imports System.ComponentModel
Imports Sellemex.WPF.Classes

Public Class clsApotelesmaInProgress
    Inherits clsApotelesma


#Region "1. Privates"
    ''' <summary>
    ''' Rank set by GetScreenshotApotelesmaFirst: 1 for the highest ArithmosPsifon, then counting
    ''' up.
    ''' </summary>
    Private _AA As Integer = 0
    ''' <summary>
    ''' Stored as a fraction, not a percentage; the P2 format below multiplies it by 100.
    ''' </summary>
    Private _PosostoPsifon As Double = 0.0
    Private _PosostoPsifonWithCaption As String
#End Region


    ''' <summary>
    ''' Bar length for a share of 1.0; a share of 0.25 gives a RectangleWidth of 125.
    ''' </summary>
    Private Const _CONST_MAX_RECTANGLE_WIDTH As Double = 500.0


#Region "2. Properties"

    Public Property AA As Integer
        Get
            Return _AA
        End Get
        Set(value As Integer)
            If (_AA <> value) Then
                _AA = value
                OnPropertyChanged(Me, New PropertyChangedEventArgs("AA"))
            End If
        End Set
    End Property
    Public Property PosostoPsifon As Double
        Get
            Return _PosostoPsifon
        End Get
        Set(value As Double)
            If (_PosostoPsifon <> value) Then
                _PosostoPsifon = value
                ' The caption and RectangleWidth are computed from this value on every read, so
                ' bound views are told to re-read them too.
                OnPropertyChanged(Me, New PropertyChangedEventArgs("PosostoPsifon"))
                OnPropertyChanged(Me, New PropertyChangedEventArgs("PosostoPsifonWithCaption"))
                OnPropertyChanged(Me, New PropertyChangedEventArgs("RectangleWidth"))
            End If
        End Set
    End Property
    ''' <summary>
    ''' Default indexed property: obj(caption) returns the caption followed by the share in P2
    ''' format, so 0.1234 shows as 12.34 with the current culture's percent sign.
    ''' </summary>
    Default Public ReadOnly Property PosostoPsifonWithCaption(ByVal caption As String) As String
        Get
            Return String.Format("{0}{1}", caption, _PosostoPsifon.ToString("P2"))
        End Get
    End Property

    Public ReadOnly Property RectangleWidth() As Double
        Get
            Return _CONST_MAX_RECTANGLE_WIDTH * PosostoPsifon
        End Get
    End Property

#End Region

    Public Sub New()
        MyBase.New()
    End Sub
End Class

Public Class clsApotelesmaInProgressDB
    Private Shared nbrYpopsifioiForApotelesmaInProgressToShow As Integer = 25


    ''' <summary>
    ''' Copies the identifying columns of one reader row onto an existing object; ArithmosPsifon and
    ''' AA are left as they were, and Status is forced to Normal.
    ''' </summary>
    Public Shared Sub SetYpopsifiosForApotelesmaInProgressObject(ByRef ypopsifiosForApotelesmaInProgress As clsApotelesmaInProgress, ByRef reader As OleDbDataReader)
        With ypopsifiosForApotelesmaInProgress
            .YpopsifiosID = clsDataTools.GetDBValueLong(reader("ID"))
            .SxolikoEtosID = clsDataTools.GetDBValueLong(reader("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID"))
            .ArithmosYpopsifiou = clsDataTools.GetDBValueInteger(reader("ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ"))
            .Epwnymo = reader("ΕΠΩΝΥΜΟ").ToString
            .Onoma = reader("ΟΝΟΜΑ").ToString
            .Tmima = reader("ΤΜΗΜΑ").ToString
            .Status = clsApotelesma.StatusEnum.Normal
        End With
    End Sub


    ''' <summary>
    ''' Returns False on any exception, which is swallowed, and the caller's objects may already be
    ''' partly updated by then. Returns True after a completed tally, and also when the connection
    ''' does not reach the Open state, in which case nothing is changed. statistika must not be
    ''' Nothing.
    ''' </summary>
    Public Shared Function GetScreenshotApotelesmaFirst(ByVal strConn As String,
                                                             ByVal sxolikoEtosID As Long,
                                                             ByVal nbrYpopsifioiToShow As Integer,
                                                             ByRef listYpopsifioiForApotelesmaInProgress As List(Of clsApotelesmaInProgress),
                                                             ByRef statistika As clsStatistika,
                                                             ByRef newListYpopsifioiForApotelesmaInProgressSortedByAAandFiltered As List(Of clsApotelesmaInProgress)) As Boolean
        Try
            Dim synoloPsifodeltionInt As Integer = 0
            Dim synoloEgyrwnPsifodeltion As Integer = 0
            Dim synoloAkyrwnPsifodeltion As Integer = 0
            Dim synoloLefkwnPsifodeltion As Integer = 0

            ' VB array bounds are inclusive, so this has Count+1 slots; a slot is addressed as
            ' ArithmosYpopsifiou - 1, so number 1 maps to position 0.
            Dim nbrPsifwnYpopsifiou(listYpopsifioiForApotelesmaInProgress.Count) As Integer
            For iCounter As Integer = 0 To listYpopsifioiForApotelesmaInProgress.Count - 1
                nbrPsifwnYpopsifiou(iCounter) = 0
            Next
            Using conn As New OleDbConnection(strConn)
                conn.Open()
                If (conn.State = ConnectionState.Open) Then
                    ' OLE DB parameters are positional (?), so the name passed to AddWithValue is
                    ' only a label.
                    Using cmd As OleDbCommand = New OleDbCommand("SELECT * FROM ΨΗΦΟΔΕΛΤΙΑ_ΠΡΩΤΗΣ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=? ", conn)
                        cmd.CommandType = CommandType.Text
                        cmd.Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
                        Dim reader As OleDbDataReader = cmd.ExecuteReader()

                        ' Each row is classified once: rows that are not Egyro count as Akyra, and
                        ' Egyro rows with all seven slots at zero or below count as Lefka. In
                        ' every other row, each positive slot adds one to that number's counter.
                        While (reader.Read())
                            synoloPsifodeltionInt += 1
                            Dim psifodeltio As New clsPsifodeltio
                            clsPsifodeltioDB.SetPsifodeltioObject(psifodeltio, reader)
                            With psifodeltio
                                If (.Egyro) Then
                                    synoloEgyrwnPsifodeltion += 1
                                    If (.ArithmosYpopsifiou1 <= 0 And .ArithmosYpopsifiou2 <= 0 And .ArithmosYpopsifiou3 <= 0 And .ArithmosYpopsifiou4 <= 0 And .ArithmosYpopsifiou5 <= 0 And .ArithmosYpopsifiou6 <= 0 And .ArithmosYpopsifiou7 <= 0) Then
                                        synoloLefkwnPsifodeltion += 1
                                    Else
                                        ' Slots 3, 5, 0, 0, 0, 0, 0 add one to positions 2 and 4;
                                        ' a number beyond the array throws, and the call returns
                                        ' False.
                                        If (.ArithmosYpopsifiou1 > 0) Then
                                            nbrPsifwnYpopsifiou(.ArithmosYpopsifiou1 - 1) += 1
                                        End If
                                        If (.ArithmosYpopsifiou2 > 0) Then
                                            nbrPsifwnYpopsifiou(.ArithmosYpopsifiou2 - 1) += 1
                                        End If
                                        If (.ArithmosYpopsifiou3 > 0) Then
                                            nbrPsifwnYpopsifiou(.ArithmosYpopsifiou3 - 1) += 1
                                        End If
                                        If (.ArithmosYpopsifiou4 > 0) Then
                                            nbrPsifwnYpopsifiou(.ArithmosYpopsifiou4 - 1) += 1
                                        End If
                                        If (.ArithmosYpopsifiou5 > 0) Then
                                            nbrPsifwnYpopsifiou(.ArithmosYpopsifiou5 - 1) += 1
                                        End If
                                        If (.ArithmosYpopsifiou6 > 0) Then
                                            nbrPsifwnYpopsifiou(.ArithmosYpopsifiou6 - 1) += 1
                                        End If
                                        If (.ArithmosYpopsifiou7 > 0) Then
                                            nbrPsifwnYpopsifiou(.ArithmosYpopsifiou7 - 1) += 1
                                        End If
                                    End If
                                Else
                                    synoloAkyrwnPsifodeltion += 1
                                End If
                            End With
                        End While
                        conn.Close()

                        ' Only Egyra, Akyra and Lefka are assigned; the SynoloPsifodeltion read
                        ' below comes from clsStatistika itself.
                        With statistika
                            .SxolikoEtosID = sxolikoEtosID
                            .Egyra = synoloEgyrwnPsifodeltion
                            .Akyra = synoloAkyrwnPsifodeltion
                            .Lefka = synoloLefkwnPsifodeltion
                        End With
                        ' Walks the list in its stored order so entry i takes counter i, which is
                        ' why the list order must match ArithmosYpopsifiou.
                        Dim iCounter1 As Integer = -1
                        For Each aypops In listYpopsifioiForApotelesmaInProgress
                            iCounter1 += 1
                            With aypops
                                .ArithmosPsifon = nbrPsifwnYpopsifiou(iCounter1)
                                ' The share is zero when the total is zero, so there is no
                                ' division by zero; 30 out of 120 gives 0.25.
                                .PosostoPsifon = If(statistika.SynoloPsifodeltion > 0, .ArithmosPsifon / statistika.SynoloPsifodeltion, 0.0)
                            End With
                        Next

                        ' The sorted list holds the same objects, so ranks also appear on the
                        ' caller's list. OrderByDescending is stable, so entries with equal counts
                        ' keep their list order and get consecutive ranks: counts 10, 30, 20 give
                        ' AA 3, 1, 2.
                        Dim sortedListYpopsifioiForApotelesmaInProgressByAA As List(Of clsApotelesmaInProgress) = listYpopsifioiForApotelesmaInProgress.OrderByDescending(Function(ypops As clsApotelesmaInProgress) ypops.ArithmosPsifon).ToList
                        Dim iCounter2 As Integer = 0
                        For Each ypops In sortedListYpopsifioiForApotelesmaInProgressByAA
                            iCounter2 += 1
                            ypops.AA = iCounter2
                        Next

                        ' Ranks run 1 to Count with no gaps, so this keeps exactly the first
                        ' nbrYpopsifioiToShow entries (all of them if there are fewer); zero or
                        ' less yields an empty list.
                        newListYpopsifioiForApotelesmaInProgressSortedByAAandFiltered = sortedListYpopsifioiForApotelesmaInProgressByAA.OrderBy(Function(ypops As clsApotelesmaInProgress) ypops.AA).Where(Function(ypops As clsApotelesmaInProgress) (ypops.AA <= nbrYpopsifioiToShow)).ToList

                        Return True
                    End Using
                End If
            End Using

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
