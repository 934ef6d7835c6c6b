' Computes the repeat-ballot outcome for one school year (sxolikoEtosID) in an OLE DB database and
' reads back its stored results and statistics. ComputeApotelesmaPsifoforiRepeated drives the
' whole flow. It tallies the repeat ballots, then in one transaction clears the year's earlier
' rows and writes the statistics and per-candidate vote counts. It then reloads the sorted results
' with the first-ballot minutes, assigns minutes positions, and in a second transaction writes the
' new minutes plus any tied candidates for a draw. Each private helper takes the open connection
' and the current transaction, shows a message box on error and returns False, so the caller only
' chooses between commit and rollback. Candidate data moves through parallel collections indexed
' alike: an ID list, a candidate-number list and a vote-count array, one set for type 1 and one
' for type 2.
Imports System.Data.OleDb
Imports System.Windows
Imports Sellemex.WPF.Classes
Imports Sellemex.WPF.Classes.clsDataTools
Imports Sellemex.WPF.Classes.clsWindowsTools
Imports Xceed.Wpf.Toolkit.MessageBox

''' <summary>
''' Holds only Shared members and keeps no state between calls; every call gets the connection
''' string or an open connection and the school-year ID from its caller.
''' </summary>
Public Class clsApotelesmaRepeatedDB


    ''' <summary>
    ''' Returns 2 if the tally or any write before the first commit fails. Returns 1 if results and
    ''' statistics were committed but the minutes were not. Returns 0 once the minutes, and the draw
    ''' list when one is needed, are committed. Each ID list must have the same length and order as
    ''' the number list of the same type, because votes are matched by number and stored against the
    ''' ID at the same index.
    ''' </summary>
    Public Shared Function ComputeApotelesmaPsifoforiRepeated(ByVal strConn As String, ByVal sxolikoEtosID As Long,
                                                          ByRef listIDsYpopsfioiRepeatedForTaktika As List(Of Long), ByRef listArithmoiYpopsfioiRepeatedForTaktika As List(Of Integer),
                                                          ByRef listIDsYpopsfioiRepeatedForAnapliromatika As List(Of Long), ByRef listArithmoiYpopsfioiRepeatedForAnapliromatika As List(Of Integer)) As Byte

        ' Moves only downward as stages succeed (2, then 1, then 0), so the Catch block returns
        ' the last stage reached rather than a fixed failure code.
        Dim result As Byte = 2

        ' Declared outside the Try so the Catch can reach it. It is still Nothing if the failure
        ' comes before BeginTransaction, and the inner Try in the Catch absorbs that error.
        Dim transaction As OleDbTransaction = Nothing

        Try

            ' Counts come from the ID lists. The number lists used for matching must be as long,
            ' or a vote found at an index past the ID count would land in an unused slot.
            Dim cntYpopsifoiForTaktika As Integer = listIDsYpopsfioiRepeatedForTaktika.Count
            Dim cntYpopsifoiForAnapliromatika As Integer = listIDsYpopsfioiRepeatedForAnapliromatika.Count

            Dim Synolo As Integer = 0
            Dim CntEgyra As Integer = 0
            Dim CntAkyra As Integer = 0
            Dim CntLeyka As Integer = 0

            ' VB sizes arrays by upper bound, so 3 type-1 candidates give 4 slots (0..3); only
            ' 0..2 are filled and later read.
            Dim cntPsifoiForTaktika(cntYpopsifoiForTaktika) As Integer
            Dim cntPsifoiForAnapliromatika(cntYpopsifoiForAnapliromatika) As Integer

            For i = 0 To cntYpopsifoiForTaktika - 1
                cntPsifoiForTaktika(i) = 0
            Next

            For i = 0 To cntYpopsifoiForAnapliromatika - 1
                cntPsifoiForAnapliromatika(i) = 0
            Next

            ' Everything up to the minutes runs on this one connection; the two transactions are
            ' opened on it one after the other, never at the same time.
            Using conn As New OleDbConnection(strConn)

                conn.Open()

                If conn.State = ConnectionState.Open Then
                    ' The ballots are read before any transaction begins, so this reader's command
                    ' needs no Transaction. On False nothing is written and result stays 2.
                    If GetPsifodeltiaAndCountApotelesmaRepeated(conn, sxolikoEtosID, Synolo, CntEgyra, CntAkyra, CntLeyka,
                                                     listArithmoiYpopsfioiRepeatedForTaktika, listArithmoiYpopsfioiRepeatedForAnapliromatika,
                                                     cntPsifoiForTaktika, cntPsifoiForAnapliromatika) Then
                        ' From here every command executed on conn must have its Transaction set
                        ' to this one, because OleDb rejects commands without it while a local
                        ' transaction is pending.
                        transaction = conn.BeginTransaction
                        Dim cmdDeleteApotelesmaRepeated As OleDbCommand = conn.CreateCommand
                        Dim cmdDeleteStatistikaRepeated As OleDbCommand = conn.CreateCommand
                        Dim cmdDeletePaktikoEforeftikisRepeated As OleDbCommand = conn.CreateCommand
                        Dim cmdDeleteYpopsifioiRepeatedKlirosi As OleDbCommand = conn.CreateCommand
                        Dim cmdDeleteApotelesmaRepeatedKlirosi As OleDbCommand = conn.CreateCommand
                        Dim cmdDeletePaktikoEforeftikisRepeatedKlirosi As OleDbCommand = conn.CreateCommand
                        ' Deleting first makes the computation repeatable. Running it again for
                        ' the same year replaces the earlier results, statistics, minutes and draw
                        ' rows instead of adding to them.
                        If PrepareTablesForComputingPsifoforiaRepeatedResult(conn, transaction,
                                                                             cmdDeleteApotelesmaRepeated,
                                                                             cmdDeleteStatistikaRepeated,
                                                                             cmdDeletePaktikoEforeftikisRepeated,
                                                                             cmdDeleteYpopsifioiRepeatedKlirosi,
                                                                             cmdDeleteApotelesmaRepeatedKlirosi,
                                                                             cmdDeletePaktikoEforeftikisRepeatedKlirosi,
                                                                             sxolikoEtosID) Then
                            Dim cmdStatistikaRepeated As OleDbCommand = conn.CreateCommand
                            ' Only the valid, invalid and blank counts are stored; the Synolo
                            ' total is kept in this method only.
                            If SaveStatistikaRepeated(conn, transaction, cmdStatistikaRepeated, sxolikoEtosID, CntEgyra, CntAkyra, CntLeyka) Then
                                ' One command per candidate. The arrays line up by index with the
                                ' ID lists and vote arrays that SaveApotelesmaRepeated walks.
                                Dim cmdApotelesmaRepeatedForTaktika(cntYpopsifoiForTaktika) As OleDbCommand
                                For i = 0 To cntYpopsifoiForTaktika - 1
                                    cmdApotelesmaRepeatedForTaktika(i) = conn.CreateCommand
                                Next

                                Dim cmdApotelesmaRepeatedForAnapliromatika(cntYpopsifoiForAnapliromatika) As OleDbCommand
                                For i = 0 To cntYpopsifoiForAnapliromatika - 1
                                    cmdApotelesmaRepeatedForAnapliromatika(i) = conn.CreateCommand
                                Next


                                If SaveApotelesmaRepeated(conn, transaction, listIDsYpopsfioiRepeatedForTaktika, listIDsYpopsfioiRepeatedForAnapliromatika,
                                                          cntPsifoiForTaktika, cntPsifoiForAnapliromatika, cmdApotelesmaRepeatedForTaktika,
                                                          cmdApotelesmaRepeatedForAnapliromatika, sxolikoEtosID) Then

                                    ' After this commit the first transaction is finished. That
                                    ' lets a second one be begun on the same connection further
                                    ' down, since OleDbConnection does not allow parallel
                                    ' transactions.
                                    transaction.Commit()
                                    result = 1
                                Else
                                    transaction.Rollback()
                                End If
                                For i = 0 To cntYpopsifoiForTaktika - 1
                                    cmdApotelesmaRepeatedForTaktika(i).Dispose()
                                Next
                                For i = 0 To cntYpopsifoiForAnapliromatika - 1
                                    cmdApotelesmaRepeatedForAnapliromatika(i).Dispose()
                                Next


                                ' This reads through a new connection, so it sees only committed
                                ' rows. After a rollback the minutes are not rebuilt.
                                Dim listApotelesmaRepeated = GetApotelesmaRepeatedOfSxolikoEtos(strConn, sxolikoEtosID)
                                ' The reload comes back ordered by type, then votes descending,
                                ' then surname and name. Each filtered list is therefore already
                                ' in ranking order, which ComputeTheseisInPraktikoRepeated relies
                                ' on.
                                Dim listApotelesmaRepeatedForTaktika As List(Of clsApotelesmaRepeated) = listApotelesmaRepeated.Where(Function(apot) apot.TyposYpopsifiou = 1).ToList()
                                Dim listApotelesmaRepeatedForAnapliromatika As List(Of clsApotelesmaRepeated) = listApotelesmaRepeated.Where(Function(apot) apot.TyposYpopsifiou = 2).ToList()
                                ' The type 1 members of the first-ballot minutes are passed in
                                ' full, and the position logic itself keeps the non-tied ones. The
                                ' type 2 members are filtered on the next line so only those not
                                ' tied for last place are carried over.
                                Dim listPraktikoFirst = clsPraktikoMelosDB.GetPraktikoOfSxolikoEtos(strConn, sxolikoEtosID)
                                Dim listPraktikoFirstForTaktika As List(Of clsPraktikoMelos) = listPraktikoFirst.Where(Function(praktMelos) praktMelos.TyposMelous = 1).ToList
                                Dim listPraktikoFirstForAnapliromatikaNotIsobathmoi As List(Of clsPraktikoMelos) = listPraktikoFirst.Where(Function(praktMelos) (praktMelos.TyposMelous = 2) And (Not praktMelos.TeleytaiaThesiIsobathmos)).ToList()
                                ' result = 1 means the first transaction committed. With 2 the
                                ' minutes step is skipped entirely, and the rollback has left the
                                ' year's previous rows in place.
                                If result = 1 And (Not listApotelesmaRepeated Is Nothing) And (Not listPraktikoFirst Is Nothing) Then
                                    Dim listPraktikoRepeatedForTaktika As New List(Of clsPraktikoMelos) 'Ενδεικτική
                                    Dim listPraktikoRepeatedForAnapliromatika As New List(Of clsPraktikoMelos) 'Rezerva
                                    '===================ΚΛΗΡΩΣΗ========================
                                    Dim listTaktikaIsobathmia As New List(Of clsApotelesmaRepeated)
                                    Dim listAnapliromatikaIsobathmia As New List(Of clsApotelesmaRepeated)
                                    ' SaveYpopsifioiRepeatedKlirosi writes the regular ties as
                                    ' type 1 and the substitute ties as type 2.
                                    If ComputeTheseisInPraktikoRepeated(listApotelesmaRepeatedForTaktika, listApotelesmaRepeatedForAnapliromatika,
                                                               sxolikoEtosID,
                                                               listPraktikoFirstForTaktika, listPraktikoFirstForAnapliromatikaNotIsobathmoi,
                                                               listPraktikoRepeatedForTaktika, listPraktikoRepeatedForAnapliromatika,
                                                               listTaktikaIsobathmia, listAnapliromatikaIsobathmia) Then
                                        ' Type 1 members take command slots 0..count-1 and type 2
                                        ' members follow, matching the offset used in
                                        ' SavePraktikoRepeatedFromApotelesma.
                                        Dim cntPraktikoMelos As Integer = listPraktikoRepeatedForTaktika.Count + listPraktikoRepeatedForAnapliromatika.Count
                                        Dim cmdPraktikoRepeatedMelos(cntPraktikoMelos) As OleDbCommand
                                        For i = 0 To cntPraktikoMelos - 1
                                            cmdPraktikoRepeatedMelos(i) = conn.CreateCommand
                                        Next
                                        ' The minutes and the draw list share this transaction, so
                                        ' they are committed or rolled back together while the
                                        ' already committed results stay.
                                        Dim transactionPraktiko As OleDbTransaction = conn.BeginTransaction()
                                        If SavePraktikoRepeatedFromApotelesma(conn, transactionPraktiko,
                                                                     cmdPraktikoRepeatedMelos, sxolikoEtosID,
                                                                     listPraktikoRepeatedForTaktika, listPraktikoRepeatedForAnapliromatika) Then
                                            ' A single candidate left in a tie list is no tie,
                                            ' so it goes to no draw.
                                            If listTaktikaIsobathmia.Count = 1 Then listTaktikaIsobathmia.Clear()
                                            If listAnapliromatikaIsobathmia.Count = 1 Then listAnapliromatikaIsobathmia.Clear()
                                            Dim cntYpopsifoiForKlirosi As Integer = listTaktikaIsobathmia.Count + listAnapliromatikaIsobathmia.Count
                                            ' When some tie remains, the year is marked as waiting
                                            ' for a draw. Only without a tie is the ballot marked
                                            ' completed.
                                            If cntYpopsifoiForKlirosi > 0 Then
                                                ' Type 1 ties take the first slots and type 2 ties
                                                ' the rest, the same order
                                                ' SaveYpopsifioiRepeatedKlirosi uses to index them.
                                                Dim cmdYpopsifoiKlirosi(cntYpopsifoiForKlirosi) As OleDbCommand
                                                For i = 0 To cntYpopsifoiForKlirosi - 1
                                                    cmdYpopsifoiKlirosi(i) = conn.CreateCommand
                                                Next

                                                If SaveYpopsifioiRepeatedKlirosi(conn, transactionPraktiko,
                                                                        cmdYpopsifoiKlirosi, sxolikoEtosID,
                                                                        listTaktikaIsobathmia, listAnapliromatikaIsobathmia) Then
                                                    transactionPraktiko.Commit()
                                                    result = 0
                                                Else
                                                    transactionPraktiko.Rollback()
                                                    ' result falls back to 1: the vote results stay
                                                    ' committed, but neither the minutes nor the draw
                                                    ' rows are.
                                                    result = 1
                                                End If
                                                For i = 0 To cntYpopsifoiForKlirosi - 1
                                                    cmdYpopsifoiKlirosi(i).Dispose()
                                                Next
                                                ' Runs after either outcome of the save above,
                                                ' through its own connection built from strConn.
                                                clsSxolikoEtosDB.SetStatusKlirosi(strConn, sxolikoEtosID, clsSxolikoEtos.StatusKlirosiEnum.Pending)
                                            Else
                                                transactionPraktiko.Commit()
                                                result = 0
                                                ' Reached only when the minutes committed and no tie
                                                ' list holds two or more candidates.
                                                clsSxolikoEtosDB.SetStatusPsifoforiaToCompleted(strConn, sxolikoEtosID, "Repeated")
                                            End If
                                        Else
                                            transactionPraktiko.Rollback()
                                            ' A failed minutes save leaves result at 1 and changes
                                            ' no year status.
                                            result = 1
                                        End If
                                        transactionPraktiko.Dispose()
                                        For i = 0 To cntPraktikoMelos - 1
                                            cmdPraktikoRepeatedMelos(i).Dispose()
                                        Next
                                        listPraktikoRepeatedForTaktika.Clear()
                                        listPraktikoRepeatedForTaktika = Nothing
                                        listPraktikoRepeatedForAnapliromatika.Clear()
                                        listPraktikoRepeatedForAnapliromatika = Nothing
                                        listTaktikaIsobathmia.Clear()
                                        listTaktikaIsobathmia = Nothing
                                        listAnapliromatikaIsobathmia.Clear()
                                        listAnapliromatikaIsobathmia = Nothing
                                    End If
                                End If

                            Else
                                ' Statistics failed. The rollback also undoes the deletes above,
                                ' so the year's earlier rows survive and result stays 2.
                                transaction.Rollback()
                            End If
                            cmdStatistikaRepeated.Dispose()
                        Else
                            ' Prepare failed partway; the rollback undoes any delete that had
                            ' already run.
                            transaction.Rollback()
                        End If
                        cmdDeleteApotelesmaRepeated.Dispose()
                        cmdDeleteStatistikaRepeated.Dispose()
                        cmdDeletePaktikoEforeftikisRepeated.Dispose()
                        cmdDeleteYpopsifioiRepeatedKlirosi.Dispose()
                        cmdDeleteApotelesmaRepeatedKlirosi.Dispose()
                        cmdDeletePaktikoEforeftikisRepeatedKlirosi.Dispose()


                        transaction.Dispose()
                    End If
                End If
                conn.Close()
            End Using
            Return result
        Catch ex As Exception
            Try
                ' Rolls back only the first transaction. Any error here, such as a Nothing
                ' transaction or one already finished, is ignored so the stage-based result is
                ' still returned.
                transaction.Rollback()
            Catch
            End Try
            Return result
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing for the -1 ID or after a read error (shown in a message box). Returns an
    ''' empty list when the year has no rows. Each row joins a result with its ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ
    ''' record for the candidate number, names and class.
    ''' </summary>
    Public Shared Function GetApotelesmaRepeatedOfSxolikoEtos(ByVal strConn As String, ByVal sxolikoEtosID As Long) As List(Of clsApotelesmaRepeated)

        If sxolikoEtosID = -1 Then Return Nothing

        Try

            ' Sorts by type, then votes descending, then surname and name. The position logic
            ' depends on the descending votes, and among equal votes the alphabetical order
            ' decides who gets the lower position number.
            Dim sql As String = "" _
            & "SELECT ΑΠΟΤΕΛΕΣΜΑ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ID AS ΑΠΟΤΕΛΕΣΜΑ__ID, ΑΠΟΤΕΛΕΣΜΑ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID AS ΑΠΟΤΕΛΕΣΜΑ__ΥΠΟΨΗΦΙΟΣ_ID, " _
            & " ΑΠΟΤΕΛΕΣΜΑ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΤΥΠΟΣ AS ΑΠΟΤΕΛΕΣΜΑ__ΤΥΠΟΣ, ΑΠΟΤΕΛΕΣΜΑ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID AS ΑΠΟΤΕΛΕΣΜΑ__ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID," _
            & " ΑΠΟΤΕΛΕΣΜΑ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΑΡΙΘΜΟΣ_ΨΗΦΩΝ AS ΑΠΟΤΕΛΕΣΜΑ__ΑΡΙΘΜΟΣ_ΨΗΦΩΝ, " _
            & " ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ AS ΥΠΟΨΗΦΙΟΙ__ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ, ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΕΠΩΝΥΜΟ AS ΥΠΟΨΗΦΙΟΙ__ΕΠΩΝΥΜΟ, ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΟΝΟΜΑ AS ΥΠΟΨΗΦΙΟΙ__ΟΝΟΜΑ, " _
            & " ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΤΜΗΜΑ AS ΥΠΟΨΗΦΙΟΙ__ΤΜΗΜΑ " _
            & "FROM ΑΠΟΤΕΛΕΣΜΑ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ INNER JOIN ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ ON ΑΠΟΤΕΛΕΣΜΑ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID = ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ID " _
            & "WHERE ΑΠΟΤΕΛΕΣΜΑ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=? " _
            & "ORDER BY ΑΠΟΤΕΛΕΣΜΑ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΤΥΠΟΣ, ΑΠΟΤΕΛΕΣΜΑ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΑΡΙΘΜΟΣ_ΨΗΦΩΝ DESC , ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΕΠΩΝΥΜΟ, ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΟΝΟΜΑ;"
            Dim listApotelesmaRepeated As New List(Of clsApotelesmaRepeated)
            Using conn As New System.Data.OleDb.OleDbConnection(strConn)
                Using cmd As New OleDbCommand(sql, conn)
                    cmd.CommandType = CommandType.Text
                    ' OleDb binds ? placeholders by position, not by name; the name given here is
                    ' only a label.
                    cmd.Parameters.AddWithValue("ΑΠΟΤΕΛΕΣΜΑ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
                    conn.Open()
                    If conn.State = ConnectionState.Open Then
                        Dim reader As OleDbDataReader
                        reader = cmd.ExecuteReader()
                        Do While reader.Read()
                            Dim apotelesmaRepeated As New clsApotelesmaRepeated()
                            SetApotelesmaRepeatedObject(apotelesmaRepeated, reader)
                            listApotelesmaRepeated.Add(apotelesmaRepeated)
                        Loop
                        reader.Close()
                        conn.Close()
                    End If
                End Using
            End Using

            Return listApotelesmaRepeated

        Catch ex As Exception
            clsWindowsTools.SetNormalCursor()
            Show("Σφάλμα στο διάβασμα του Αποτελέσματος Επαναληπτικής από τη Βάση." & vbCrLf & ex.Message, "Ανάγνωση Αποτελέσματος Επαναληπτικής", MessageBoxButton.OK, MessageBoxImage.Information)
            Return Nothing

        End Try

    End Function

    ''' <summary>
    ''' Copies one joined row using the aliases defined in the SELECT above, so renaming an alias
    ''' there means changing it here as well. Every row loaded this way gets Status Normal.
    ''' </summary>
    Private Shared Sub SetApotelesmaRepeatedObject(ByRef apotelesmaRepeated As clsApotelesmaRepeated, ByRef reader As OleDbDataReader)

        With apotelesmaRepeated

            .ID = GetDBValueLong(reader.Item("ΑΠΟΤΕΛΕΣΜΑ__ID"))
            .SxolikoEtosID = GetDBValueLong(reader.Item("ΑΠΟΤΕΛΕΣΜΑ__ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID"))
            .YpopsifiosID = GetDBValueLong(reader.Item("ΑΠΟΤΕΛΕΣΜΑ__ΥΠΟΨΗΦΙΟΣ_ID"))
            .ArithmosYpopsifiou = GetDBValueInteger(reader.Item("ΥΠΟΨΗΦΙΟΙ__ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ"))
            .Epwnymo = reader.Item("ΥΠΟΨΗΦΙΟΙ__ΕΠΩΝΥΜΟ").ToString
            .Onoma = reader.Item("ΥΠΟΨΗΦΙΟΙ__ΟΝΟΜΑ").ToString
            .Tmima = reader.Item("ΥΠΟΨΗΦΙΟΙ__ΤΜΗΜΑ").ToString
            .ArithmosPsifon = GetDBValueInteger(reader.Item("ΑΠΟΤΕΛΕΣΜΑ__ΑΡΙΘΜΟΣ_ΨΗΦΩΝ"))
            ' Holds the ΤΥΠΟΣ value SaveApotelesmaRepeated wrote (1 or 2); the caller splits the
            ' reloaded list on exactly these two values.
            .TyposYpopsifiou = GetDBValueByte(reader.Item("ΑΠΟΤΕΛΕΣΜΑ__ΤΥΠΟΣ"))
            .Status = clsApotelesmaRepeated.StatusEnum.Normal
        End With

    End Sub

    ''' <summary>
    ''' Adds to the ByRef counters rather than resetting them, so callers pass zeros. Example: 10
    ''' rows, 2 not Egyro and 1 Egyro with no choice give Synolo 10, Egyra 8, Akyra 2, Leyka 1; a
    ''' blank ballot stays inside Egyra.
    ''' </summary>
    Private Shared Function GetPsifodeltiaAndCountApotelesmaRepeated(ByRef conn As OleDbConnection, ByVal sxolikoEtosID As Long,
                                                ByRef Synolo As Integer, ByRef Egyra As Integer, ByRef Akyra As Integer, ByRef Leyka As Integer,
                                                ByRef listArithmoiYpopsfioiRepeatedForTaktika As List(Of Integer),
                                                ByVal listArithmoiYpopsfioiRepeatedForAnapliromatika As List(Of Integer),
                                                ByRef cntPsifoiForTaktika() As Integer,
                                                ByRef cntPsifoiForAnapliromatika() As Integer) As Boolean
        Try
            ' Runs on the caller's open connection with no transaction, before any rows are
            ' deleted.
            Dim cmd As New OleDbCommand("SELECT * FROM ΨΗΦΟΔΕΛΤΙΑ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ " _
            & "WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=? ", conn)

            Dim index1 As Integer
            Dim index2 As Integer
            Using cmd
                cmd.CommandType = CommandType.Text
                cmd.Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
                Dim reader As OleDbDataReader = cmd.ExecuteReader()
                index1 = 0
                index2 = 0
                Do While reader.Read()
                    Synolo += 1
                    Dim psifodeltio As New clsPsifodeltioRepeated
                    clsPsifodeltioRepeatedDB.SetPsifodeltioRepeatedObject(psifodeltio, reader)
                    With psifodeltio
                        If .Egyro Then
                            Egyra += 1
                            ' A number of 0 or less means no choice on that side; only when both
                            ' sides are empty is the ballot blank.
                            If (.ArithmosYpopsifiouForTaktika <= 0 And .ArithmosYpopsifiouForAnapliromatika <= 0) Then
                                Leyka += 1
                            Else
                                ' A valid ballot can add one vote on each side, because the type-1
                                ' and type-2 numbers are counted independently.
                                If .ArithmosYpopsifiouForTaktika > 0 Then
                                    ' Matches by candidate number, not ID. A number missing from
                                    ' the list gives -1, so the vote is dropped while the ballot
                                    ' still counts as Egyra. With duplicate numbers IndexOf picks
                                    ' the first.
                                    index1 = listArithmoiYpopsfioiRepeatedForTaktika.IndexOf(.ArithmosYpopsifiouForTaktika)
                                    If index1 >= 0 Then
                                        cntPsifoiForTaktika(index1) += 1
                                    End If
                                End If

                                If .ArithmosYpopsifiouForAnapliromatika > 0 Then
                                    index2 = listArithmoiYpopsfioiRepeatedForAnapliromatika.IndexOf(.ArithmosYpopsifiouForAnapliromatika)
                                    If index2 >= 0 Then
                                        cntPsifoiForAnapliromatika(index2) += 1
                                    End If
                                End If
                            End If
                        Else
                            Akyra += 1
                        End If
                    End With
                Loop
                reader.Close()
            End Using
            Return True
        Catch ex As Exception
            ' The error is shown here and turned into False, so the caller only has to skip the
            ' writes.
            Show("Πρόβλημα στην ανάγνωση των ψηφοδελτίων Επαναληπτικής από τη Βάση." & vbCrLf & ex.Message, "Υπολογισμός αποτελέσματος Επαναληπτικής", MessageBoxButton.OK, MessageBoxImage.Error)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Deletes the year's rows from five tables inside the caller's transaction, so a later failure
    ''' rolls back these deletes as well. The caller creates and disposes the commands.
    ''' </summary>
    Private Shared Function PrepareTablesForComputingPsifoforiaRepeatedResult(ByRef conn As OleDbConnection, ByRef transaction As OleDbTransaction,
                                                                     ByRef cmdDeleteApotelesmaRepeated As OleDbCommand,
                                                                     ByRef cmdDeleteStatistikaRepeated As OleDbCommand,
                                                                     ByRef cmdDeletePaktikoEforeftikisRepeated As OleDbCommand,
                                                                     ByRef cmdDeleteYpopsifioiRepeatedKlirosi As OleDbCommand,
                                                                     ByVal cmdDeleteApotelesmaRepeatedKlirosi As OleDbCommand,
                                                                     ByRef cmdDeletePaktikoEforeftikisRepeatedKlirosi As OleDbCommand,
                                                                     ByVal sxolikoEtosID As Long) As Boolean

        Try
            With cmdDeleteApotelesmaRepeated
                .CommandText = "DELETE FROM ΑΠΟΤΕΛΕΣΜΑ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ " _
                 & "WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=?"
                .CommandType = System.Data.CommandType.Text
                .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)

                .Transaction = transaction
                .ExecuteNonQuery()
            End With
            With cmdDeleteStatistikaRepeated
                .CommandText = "DELETE FROM ΣΤΑΤΙΣΤΙΚΑ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ " _
                 & "WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=?"
                .CommandType = System.Data.CommandType.Text
                .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)

                .Transaction = transaction
                .ExecuteNonQuery()
            End With
            With cmdDeletePaktikoEforeftikisRepeated
                .CommandText = "DELETE FROM ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ " _
                 & "WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=?"
                .CommandType = System.Data.CommandType.Text
                .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)

                .Transaction = transaction
                .ExecuteNonQuery()
            End With
            '===================ΚΛΗΡΩΣΗ========================
            With cmdDeleteYpopsifioiRepeatedKlirosi
                .CommandText = "DELETE FROM ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ_ΚΛΗΡΩΣΗ " _
                  & "WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=?"
                .CommandType = System.Data.CommandType.Text
                .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
                .Transaction = transaction
                .ExecuteNonQuery()
            End With
            With cmdDeletePaktikoEforeftikisRepeatedKlirosi
                .CommandText = "DELETE FROM ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ_ΚΛΗΡΩΣΗ " _
                  & "WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=?"
                .CommandType = System.Data.CommandType.Text
                .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
                .Transaction = transaction
                .ExecuteNonQuery()
            End With
            Return True
        Catch ex As Exception
            Show("Πρόβλημα στον μηδενισμό (προετοιμασία) των δεδομένων των πινάκων στη Βάση." & vbCrLf & ex.Message, "Υπολογισμός αποτελέσματος Επαναληπτικής", MessageBoxButton.OK, MessageBoxImage.Error)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Writes one statistics row. PrepareTablesForComputingPsifoforiaRepeatedResult removed the
    ''' earlier row in the same transaction, so a committed run leaves one row per year for
    ''' GetStatistikaRepeatedOfSxolikoEtos.
    ''' </summary>
    Private Shared Function SaveStatistikaRepeated(ByRef conn As OleDbConnection, ByRef transaction As OleDbTransaction,
                                          ByRef cmdStatistikaRepeated As OleDbCommand,
                                          ByVal sxolikoEtosID As Long, ByVal Egyra As Integer, ByVal Akyra As Integer, ByVal Leyka As Integer) As Boolean
        Try
            With cmdStatistikaRepeated
                .CommandText = "INSERT INTO ΣΤΑΤΙΣΤΙΚΑ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ (ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID, ΕΓΚΥΡΑ, ΑΚΥΡΑ, ΛΕΥΚΑ) " _
                & "VALUES (?,?,?,?)"
                .CommandType = System.Data.CommandType.Text
                .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
                .Parameters.AddWithValue("ΕΓΚΥΡΑ", Egyra)
                .Parameters.AddWithValue("ΑΚΥΡΑ", Akyra)
                .Parameters.AddWithValue("ΛΕΥΚΑ", Leyka)
                .Transaction = transaction
                .ExecuteNonQuery()
            End With
            Return True
        Catch ex As Exception
            Show("Πρόβλημα στην εγγραφή των στατιστικών του Αποτελέσματος Επαναληπτικής στη Βάση." & vbCrLf & ex.Message, "Υπολογισμός αποτελέσματος Επαναληπτικής", MessageBoxButton.OK, MessageBoxImage.Error)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Inserts one row per candidate, zero-vote candidates included. The ID at index i is paired
    ''' with the votes at index i, which were counted by the number at that index. Example: IDs [41,
    ''' 57], numbers [3, 7] and two ballots for 7 give rows (41, 0) and (57, 2).
    ''' </summary>
    Private Shared Function SaveApotelesmaRepeated(ByRef conn As OleDbConnection, ByRef transaction As OleDbTransaction,
                                          ByRef listIDsYpopsfioiRepeatedForTaktika As List(Of Long), ByRef listIDsYpopsfioiRepeatedForAnapliromatika As List(Of Long),
                                          ByRef cntPsifoiForTaktika() As Integer,
                                          ByRef cntPsifoiForAnapliromatika() As Integer,
                                          ByRef cmdApotelesmaRepeatedForTaktika() As OleDbCommand,
                                          ByRef cmdApotelesmaRepeatedForAnapliromatika() As OleDbCommand,
                                          ByVal sxolikoEtosID As Long) As Boolean
        Try
            Dim cntForTaktika As Integer
            Dim cntForAnapliromtika As Integer

            cntForTaktika = listIDsYpopsfioiRepeatedForTaktika.Count
            cntForAnapliromtika = listIDsYpopsfioiRepeatedForAnapliromatika.Count

            For i = 0 To cntForTaktika - 1
                With cmdApotelesmaRepeatedForTaktika(i)
                    .CommandText = "INSERT INTO ΑΠΟΤΕΛΕΣΜΑ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ (ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID, ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID, ΑΡΙΘΜΟΣ_ΨΗΦΩΝ, ΤΥΠΟΣ) " _
                     & "VALUES (?,?,?,?)"
                    .CommandType = System.Data.CommandType.Text
                    .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
                    .Parameters.AddWithValue("ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID", listIDsYpopsfioiRepeatedForTaktika(i))
                    .Parameters.AddWithValue("ΑΡΙΘΜΟΣ_ΨΗΦΩΝ", cntPsifoiForTaktika(i))
                    .Parameters.AddWithValue("ΤΥΠΟΣ", 1)
                    .Transaction = transaction
                    .ExecuteNonQuery()
                End With
            Next

            For i = 0 To cntForAnapliromtika - 1
                With cmdApotelesmaRepeatedForAnapliromatika(i)
                    .CommandText = "INSERT INTO ΑΠΟΤΕΛΕΣΜΑ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ (ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID, ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID, ΑΡΙΘΜΟΣ_ΨΗΦΩΝ, ΤΥΠΟΣ) " _
                    & "VALUES (?,?,?,?)"
                    .CommandType = System.Data.CommandType.Text
                    .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
                    .Parameters.AddWithValue("ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID", listIDsYpopsfioiRepeatedForAnapliromatika(i))
                    .Parameters.AddWithValue("ΑΡΙΘΜΟΣ_ΨΗΦΩΝ", cntPsifoiForAnapliromatika(i))
                    .Parameters.AddWithValue("ΤΥΠΟΣ", 2)
                    .Transaction = transaction
                    .ExecuteNonQuery()
                End With
            Next
            Return True

        Catch ex As Exception
            Show("Πρόβλημα στην εγγραφή των ψήφων των Υποψήφιων Επαναληπτικής στη Βάση." & vbCrLf & ex.Message, "Υπολογισμός αποτελέσματος Επαναληπτικής", MessageBoxButton.OK, MessageBoxImage.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds the repeat-ballot minutes in memory. Positions run continuously through type 1 and
    ''' then type 2, with the last type 1 place at 15 and the last type 2 place at 20. It also
    ''' collects the candidates tied across each cutoff. The result lists must be sorted by votes
    ''' descending. The caller passes the four output lists empty, and carried-over first-ballot
    ''' objects are changed in place.
    ''' </summary>
    Private Shared Function ComputeTheseisInPraktikoRepeated(ByRef listApotelesmaRepeatedForTaktika As List(Of clsApotelesmaRepeated),
                                                    ByRef listApotelesmaRepeatedForAnapliromatika As List(Of clsApotelesmaRepeated),
                                                    ByVal sxolikoEtosID As Long,
                                                    ByRef listPraktikoMelosFirstForTaktika As List(Of clsPraktikoMelos),
                                                    ByRef listPraktikoMelosFirstForAnapliromatikaNotIsobathmoi As List(Of clsPraktikoMelos),
                                                    ByRef listPraktikoMelosRepeatedForTaktika As List(Of clsPraktikoMelos),
                                                    ByRef listPraktikoMelosRepeatedForAnapliromatika As List(Of clsPraktikoMelos),
                                                    ByRef listTaktikaIsobathmia As List(Of clsApotelesmaRepeated),
                                                    ByVal listAnapliromatikaIsobathmia As List(Of clsApotelesmaRepeated)) As Boolean

        Try
            Dim cntTaktikaIsobathmoi As Integer = 0
            Dim cntTaktikaNotIsobathmoi As Integer = 0


            Dim cntPraktikoFirstForTaktika As Integer = listPraktikoMelosFirstForTaktika.Count
            Dim cntApotelesmaRepeatedForTaktika As Integer = listApotelesmaRepeatedForTaktika.Count

            ' The first-ballot regular members not tied for last place are kept; the tied ones are
            ' left out.
            For Each praktikoMelos In listPraktikoMelosFirstForTaktika
                If (Not praktikoMelos.TeleytaiaThesiIsobathmos) Then 'προφανώς stepped
                    praktikoMelos.Proeleysi = clsYpopsifiosRepeatedKlirosi.ProeleysiEnum.CATEGORY_MONIMOS
                    listPraktikoMelosRepeatedForTaktika.Add(praktikoMelos)
                    cntTaktikaNotIsobathmoi += 1
                Else
                    cntTaktikaIsobathmoi += 1
                End If
            Next

            ' Repeat-ballot positions continue after the kept members: with 12 kept, the first
            ' repeat candidate gets position 13.
            Dim theseiStoPraktikoTaktikas As Integer = cntTaktikaNotIsobathmoi
            ' -1 never equals a vote count, so the first candidate always opens a new vote group.
            Dim prevSynoloPsifonForTaktika As Integer = -1
            Dim newTypos As Byte = 1
            ' prevTypos turns 2 once a new vote group starts past position 15. Later candidates
            ' with the same votes then go to type 2 instead of joining the tie.
            Dim prevTypos As Byte = 1

            ' Example with 12 kept and votes 10,8,8,8,5. Position 13 (10 votes) and position 14 (8
            ' votes) each open a group within 15, so each resets the tie list. Positions 15 and 16
            ' share 8 votes while prevTypos is 1, so they stay type 1 and join, giving ties
            ' [14,15,16]. Position 17 (5 votes) opens a group past 15 and becomes type 2.
            For Each apotelesmaRepeated In listApotelesmaRepeatedForTaktika '*1
                theseiStoPraktikoTaktikas += 1
                If prevSynoloPsifonForTaktika = apotelesmaRepeated.ArithmosPsifon Then
                    If prevTypos = 1 Then
                        ' newTypos is 1 throughout this loop. Equal votes keep a candidate in type
                        ' 1 even past 15, so a group that crosses the cutoff stays whole for the
                        ' draw.
                        listPraktikoMelosRepeatedForTaktika.Add(CopyApotelesmaRepeatedMelosDataToPraktikoMelos(apotelesmaRepeated, theseiStoPraktikoTaktikas, newTypos))
                        listTaktikaIsobathmia.Add(apotelesmaRepeated)
                    Else
                        ' Once the cutoff has been passed, equal-vote followers go to type 2 and
                        ' never enter the tie list.
                        listPraktikoMelosRepeatedForAnapliromatika.Add(CopyApotelesmaRepeatedMelosDataToPraktikoMelos(apotelesmaRepeated, theseiStoPraktikoTaktikas, 2))
                    End If
                Else
                    prevSynoloPsifonForTaktika = apotelesmaRepeated.ArithmosPsifon

                    ' A new group starting at or before 15 is still inside the type 1 places. The
                    ' tie list restarts with it, because every earlier group now fits fully.
                    If theseiStoPraktikoTaktikas <= 15 Then 'THE LAST ONE
                        listTaktikaIsobathmia.Clear()
                        listPraktikoMelosRepeatedForTaktika.Add(CopyApotelesmaRepeatedMelosDataToPraktikoMelos(apotelesmaRepeated, theseiStoPraktikoTaktikas, newTypos))
                        listTaktikaIsobathmia.Add(apotelesmaRepeated)
                    Else
                        ' A new count starting exactly at position 16 means the cutoff fell
                        ' between two groups, so no regular tie remains. From here on every
                        ' further candidate, tied or not, becomes an APPOINTED substitute.
                        If theseiStoPraktikoTaktikas = 16 Then
                            listTaktikaIsobathmia.Clear()
                        End If
                        ' Its position keeps counting from the type 1 sequence, so type 2 rows
                        ' made here come before the carried-over first-ballot type 2 members.
                        listPraktikoMelosRepeatedForAnapliromatika.Add(CopyApotelesmaRepeatedMelosDataToPraktikoMelos(apotelesmaRepeated, theseiStoPraktikoTaktikas, 2))
                        prevTypos = 2
                    End If
                End If
            Next

            ' The first-ballot type 2 members are placed after all type 1 rows and any overflow
            ' above. They keep their own TyposMelous, get new positions, and are marked MONIMOS.
            For Each praktikoMelos In listPraktikoMelosFirstForAnapliromatikaNotIsobathmoi
                theseiStoPraktikoTaktikas += 1
                praktikoMelos.ThesiStoPraktiko = theseiStoPraktikoTaktikas
                praktikoMelos.Proeleysi = clsYpopsifiosRepeatedKlirosi.ProeleysiEnum.CATEGORY_MONIMOS
                listPraktikoMelosRepeatedForAnapliromatika.Add(praktikoMelos)
            Next

            ' Second pass over the type 2 repeat results. Grouping works as before, but the cutoff
            ' is 20 and every row is type 2.
            prevSynoloPsifonForTaktika = -1
            newTypos = 2
            ' Example with 18 positions used and votes 6,4,4,4,2. Positions 19 (6 votes) and 20 (4
            ' votes) open groups within 20. Positions 21 and 22 share 4 votes and join, giving
            ' ties [20,21,22]. Position 23 (2 votes) opens a group past 20 and stops the loop.
            For Each apotelesmaRepeated In listApotelesmaRepeatedForAnapliromatika '*2
                theseiStoPraktikoTaktikas += 1

                ' Equal votes always join here, even past 20, because only a new vote group can
                ' stop this loop.
                If prevSynoloPsifonForTaktika = apotelesmaRepeated.ArithmosPsifon Then
                    listPraktikoMelosRepeatedForAnapliromatika.Add(CopyApotelesmaRepeatedMelosDataToPraktikoMelos(apotelesmaRepeated, theseiStoPraktikoTaktikas, newTypos))
                    listAnapliromatikaIsobathmia.Add(apotelesmaRepeated)
                Else
                    prevSynoloPsifonForTaktika = apotelesmaRepeated.ArithmosPsifon

                    If theseiStoPraktikoTaktikas <= 20 Then 'THE LAST ONE
                        listAnapliromatikaIsobathmia.Clear()
                        listPraktikoMelosRepeatedForAnapliromatika.Add(CopyApotelesmaRepeatedMelosDataToPraktikoMelos(apotelesmaRepeated, theseiStoPraktikoTaktikas, newTypos))
                        listAnapliromatikaIsobathmia.Add(apotelesmaRepeated)
                    Else
                        ' Exactly 21 means the cutoff fell between two groups, so the previous
                        ' group holds no tie.
                        If theseiStoPraktikoTaktikas = 21 Then
                            listAnapliromatikaIsobathmia.Clear()
                        End If
                        ' Exit For leaves this candidate and every later one out of the minutes.
                        Exit For
                    End If
                End If
            Next

            Dim cntPraktikoForTaktikas As Integer = listPraktikoMelosRepeatedForTaktika.Count
            Dim cntPraktikoForAnapliromtika As Integer = listPraktikoMelosRepeatedForAnapliromatika.Count
            Dim cntIsobathmiaTaktikas As Integer = listTaktikaIsobathmia.Count
            Dim cntIsobathmiaAnapliromatikas As Integer = listAnapliromatikaIsobathmia.Count

            ' A list of one is no tie. With two or more, each listed candidate's minutes row is
            ' flagged, so ΤΕΛΕΥΤΑΙΑ_ΘΕΣΗ_ΙΣΟΒΑΘΜΟΣ is stored as True.
            If (cntIsobathmiaTaktikas > 1) Then
                For i = 0 To cntIsobathmiaTaktikas - 1
                    ' Scans the whole list by YpopsifiosID, so every row carrying that ID is
                    ' flagged.
                    For j = cntPraktikoForTaktikas - 1 To 0 Step -1
                        If (listTaktikaIsobathmia(i).YpopsifiosID = listPraktikoMelosRepeatedForTaktika(j).YpopsifiosID) Then
                            listPraktikoMelosRepeatedForTaktika(j).TeleytaiaThesiIsobathmos = True
                        End If
                    Next
                Next
            End If

            If (cntIsobathmiaAnapliromatikas > 1) Then
                For i = 0 To cntIsobathmiaAnapliromatikas - 1
                    For j = cntPraktikoForAnapliromtika - 1 To 0 Step -1
                        If (listAnapliromatikaIsobathmia(i).YpopsifiosID = listPraktikoMelosRepeatedForAnapliromatika(j).YpopsifiosID) Then
                            listPraktikoMelosRepeatedForAnapliromatika(j).TeleytaiaThesiIsobathmos = True
                        End If
                    Next
                Next
            End If


            Return True
        Catch ex As Exception
            Show("Πρόβλημα στον καθορισμό των θέσεων των Υποψηφίων της Επαναληπτικής στο Πρακτικό." & vbCrLf & ex.Message, "Υπολογισμός αποτελέσματος Επαναληπτικής", MessageBoxButton.OK, MessageBoxImage.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Makes a minutes row for a repeat-ballot candidate. TeleytaiaThesiIsobathmos is not touched
    ''' here; the tie marking in ComputeTheseisInPraktikoRepeated sets it when needed.
    ''' </summary>
    Private Shared Function CopyApotelesmaRepeatedMelosDataToPraktikoMelos(ByRef apotelesmaMelosRepeated As clsApotelesmaRepeated, ByVal thesiStoPraktiko As Integer, ByVal typosMelous As Byte) As clsPraktikoMelos

        Dim praktikoMelosRepeated As New clsPraktikoMelos

        With praktikoMelosRepeated
            .SxolikoEtosID = apotelesmaMelosRepeated.SxolikoEtosID
            .YpopsifiosID = apotelesmaMelosRepeated.YpopsifiosID
            .ThesiStoPraktiko = thesiStoPraktiko
            .TyposMelous = typosMelous
            ' A row taken from the repeat-ballot result is APPOINTED. Rows carried over from the
            ' first-ballot minutes are MONIMOS.
            .Proeleysi = clsYpopsifiosRepeatedKlirosi.ProeleysiEnum.CATEGORY_APPOINTED
        End With

        Return praktikoMelosRepeated
    End Function

    ''' <summary>
    ''' Writes every minutes row in the given transaction. Type 1 members use command slots 0..n-1
    ''' and type 2 members slots n onward, so the array needs at least both counts added. Position,
    ''' tie flag, type and Proeleysi are stored as ComputeTheseisInPraktikoRepeated left them.
    ''' </summary>
    Private Shared Function SavePraktikoRepeatedFromApotelesma(ByRef conn As OleDbConnection, ByRef transaction As OleDbTransaction,
                                                    ByRef cmdPraktikoRepeatedMelos() As OleDbCommand,
                                                    ByVal sxolikoEtosID As Long,
                                                    ByRef listPraktikoMelosForTaktika As List(Of clsPraktikoMelos),
                                                    ByRef listPraktikoMelosForAnapliromatika As List(Of clsPraktikoMelos)) As Boolean
        Try
            Dim cntPraktikoMelos As Integer

            cntPraktikoMelos = listPraktikoMelosForTaktika.Count

            For i = 0 To cntPraktikoMelos - 1
                With cmdPraktikoRepeatedMelos(i)
                    .CommandText = "INSERT INTO ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ (ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID, ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID, ΘΕΣΗ, ΤΕΛΕΥΤΑΙΑ_ΘΕΣΗ_ΙΣΟΒΑΘΜΟΣ, ΤΥΠΟΣ, ΠΡΟΕΛΕΥΣΗ) " _
                    & "VALUES (?,?,?,?,?,?)"
                    .CommandType = System.Data.CommandType.Text
                    .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
                    .Parameters.AddWithValue("ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID", listPraktikoMelosForTaktika(i).YpopsifiosID)
                    .Parameters.AddWithValue("ΘΕΣΗ", listPraktikoMelosForTaktika(i).ThesiStoPraktiko)
                    .Parameters.AddWithValue("ΤΕΛΕΥΤΑΙΑ_ΘΕΣΗ_ΙΣΟΒΑΘΜΟΣ", listPraktikoMelosForTaktika(i).TeleytaiaThesiIsobathmos)
                    .Parameters.AddWithValue("ΤΥΠΟΣ", listPraktikoMelosForTaktika(i).TyposMelous)
                    .Parameters.AddWithValue("ΠΡΟΕΛΕΥΣΗ", listPraktikoMelosForTaktika(i).Proeleysi)
                    .Transaction = transaction
                    .ExecuteNonQuery()
                End With
            Next

            Dim cntForAnapliromatika = listPraktikoMelosForAnapliromatika.Count

            For i = 0 To cntForAnapliromatika - 1
                ' Offset by the type 1 count so the two groups never share a command.
                With cmdPraktikoRepeatedMelos(i + cntPraktikoMelos)
                    .CommandText = "INSERT INTO ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ (ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID, ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID, ΘΕΣΗ, ΤΕΛΕΥΤΑΙΑ_ΘΕΣΗ_ΙΣΟΒΑΘΜΟΣ, ΤΥΠΟΣ, ΠΡΟΕΛΕΥΣΗ) " _
                    & "VALUES (?,?,?,?,?,?)"
                    .CommandType = System.Data.CommandType.Text
                    .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
                    .Parameters.AddWithValue("ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID", listPraktikoMelosForAnapliromatika(i).YpopsifiosID)
                    .Parameters.AddWithValue("ΘΕΣΗ", listPraktikoMelosForAnapliromatika(i).ThesiStoPraktiko)
                    .Parameters.AddWithValue("ΤΕΛΕΥΤΑΙΑ_ΘΕΣΗ_ΙΣΟΒΑΘΜΟΣ", listPraktikoMelosForAnapliromatika(i).TeleytaiaThesiIsobathmos)
                    .Parameters.AddWithValue("ΤΥΠΟΣ", listPraktikoMelosForAnapliromatika(i).TyposMelous)
                    .Parameters.AddWithValue("ΠΡΟΕΛΕΥΣΗ", listPraktikoMelosForAnapliromatika(i).Proeleysi)
                    .Transaction = transaction
                    .ExecuteNonQuery()
                End With
            Next
            Return True
        Catch ex As Exception
            Show("Πρόβλημα στην εγγραφή του Πρακτικού." & vbCrLf & ex.Message, "Υπολογισμός αποτελέσματος Επαναληπτικής", MessageBoxButton.OK, MessageBoxImage.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Called only when at least one tie list is non-empty, inside the minutes transaction. Type 1
    ''' ties fill the first command slots and type 2 ties follow, so the array must hold both
    ''' counts.
    ''' </summary>
    Private Shared Function SaveYpopsifioiRepeatedKlirosi(ByRef conn As OleDbConnection, ByRef transaction As OleDbTransaction,
                                                    ByRef cmdYpopsifioiRepeatedKlirosi() As OleDbCommand,
                                                    ByVal sxolikoEtosID As Long,
                                                    ByRef listTaktikaIsobathmia As List(Of clsApotelesmaRepeated),
                                                    ByRef listAnapliromatikaIsobathmia As List(Of clsApotelesmaRepeated)) As Boolean
        Try
            Dim cntTaktikaIsobathmes As Integer

            cntTaktikaIsobathmes = listTaktikaIsobathmia.Count

            For i = 0 To cntTaktikaIsobathmes - 1
                With cmdYpopsifioiRepeatedKlirosi(i)
                    .CommandText = "INSERT INTO ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ_ΚΛΗΡΩΣΗ (ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID, ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID, ΤΥΠΟΣ) VALUES (?,?,?)"
                    .CommandType = System.Data.CommandType.Text
                    .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
                    .Parameters.AddWithValue("ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID", listTaktikaIsobathmia(i).YpopsifiosID)
                    .Parameters.AddWithValue("ΤΥΠΟΣ", 1)
                    .Transaction = transaction
                    .ExecuteNonQuery()
                End With
            Next

            Dim cntAnapliromatikaIsobathmes As Integer = listAnapliromatikaIsobathmia.Count

            For i = 0 To cntAnapliromatikaIsobathmes - 1
                ' Offset by the type 1 tie count, matching the slot layout the caller sized the
                ' array for.
                With cmdYpopsifioiRepeatedKlirosi(i + cntTaktikaIsobathmes)
                    .CommandText = "INSERT INTO ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ_ΚΛΗΡΩΣΗ (ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID, ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID, ΤΥΠΟΣ) VALUES (?,?,?)"
                    .CommandType = System.Data.CommandType.Text
                    .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
                    .Parameters.AddWithValue("ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID", listAnapliromatikaIsobathmia(i).YpopsifiosID)
                    .Parameters.AddWithValue("ΤΥΠΟΣ", 2)
                    .Transaction = transaction
                    .ExecuteNonQuery()
                End With
            Next
            Return True
        Catch ex As Exception
            Show("Πρόβλημα στην εγγραφή των ισόβαθμων Υποψηφίων Επαναληπτικής ψηφοφορίας για Κλήρωση." & vbCrLf & ex.Message, "Υπολογισμός αποτελέσματος Επαναληπτικής", MessageBoxButton.OK, MessageBoxImage.Error)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Returns the first statistics row for the year, or Nothing for the -1 ID, for no row, or
    ''' after a read error shown in a message box.
    ''' </summary>
    Public Shared Function GetStatistikaRepeatedOfSxolikoEtos(ByVal strConn As String, ByVal sxolikoEtosID As Long) As clsStatistika

        If sxolikoEtosID = -1 Then Return Nothing

        Try

            Dim sql As String = "" _
            & "SELECT * " _
            & "FROM ΣΤΑΤΙΣΤΙΚΑ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ " _
            & "WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=?"
            Using conn As New System.Data.OleDb.OleDbConnection(strConn)
                Using cmd As New System.Data.OleDb.OleDbCommand(sql, conn)
                    cmd.CommandType = CommandType.Text
                    cmd.Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
                    conn.Open()
                    If conn.State = ConnectionState.Open Then
                        Dim reader As OleDbDataReader = cmd.ExecuteReader()
                        Do While reader.Read()
                            Dim statstk As New clsStatistika
                            SetStatistikaObject(statstk, reader)
                            ' Returning from inside the loop leaves both Using blocks, which
                            ' disposes the command and closes the connection.
                            Return statstk
                        Loop
                        reader.Close()
                        conn.Close()
                    End If
                End Using
            End Using

            Return Nothing

        Catch ex As Exception
            clsWindowsTools.SetNormalCursor()
            Show("Σφάλμα στο διάβασμα των Στατιστικών Επαναληπτικής από τη Βάση." & vbCrLf & ex.Message, "Ανάγνωση Στατιστικών Επαναληπτικής", MessageBoxButton.OK, MessageBoxImage.Information)
            Return Nothing

        End Try
    End Function

    ''' <summary>
    ''' Reads the table's own column names because the query uses SELECT *; a renamed column must be
    ''' changed here.
    ''' </summary>
    Private Shared Sub SetStatistikaObject(ByRef statistika As clsStatistika, ByRef reader As OleDbDataReader)

        With statistika

            .ID = GetDBValueLong(reader.Item("ID"))
            .SxolikoEtosID = GetDBValueLong(reader.Item("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID"))
            .Egyra = GetDBValueInteger(reader.Item("ΕΓΚΥΡΑ"))
            .Akyra = GetDBValueInteger(reader.Item("ΑΚΥΡΑ"))
            .Lefka = GetDBValueInteger(reader.Item("ΛΕΥΚΑ"))

        End With

    End Sub

End Class
