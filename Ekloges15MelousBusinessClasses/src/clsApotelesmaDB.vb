' Recomputes a school year's first-round election result from its stored ballots, reads it back,
' and derives from it the praktiko and the groups of tied candidates for a runoff.
' ComputeApotelesmaPsifoforiaFirst first counts the ballots on one connection. In a first
' transaction it clears every first-round, praktiko and runoff table for the year, then writes one
' statistics row and one vote row per candidate. After that commit, GetApotelesmaOfSxolikoEtos
' reloads the results ordered by votes, ComputeTheseisInPraktiko assigns positions and member
' types, and a second transaction writes the praktiko rows and the tied candidates. The Boolean
' helpers report a failure by returning False, which the caller turns into a rollback or an early
' stop; every one of them except ComputeTheseisInPraktiko first shows a message box.
Imports System.Data.OleDb
Imports System.Windows
Imports Sellemex.WPF.Classes

Partial Public Class clsApotelesmaDB

#Region "Publics"

    ''' <summary>
    ''' Recomputes the first-round result of one school year from its stored ballots. retVal
    ''' starts at 2, becomes 1 once the first-round transaction commits, becomes 0 once the
    ''' praktiko transaction commits, and goes back to 1 if the praktiko transaction rolls back.
    ''' Precondition: ypopsifioiIDs(i) is the ID of the candidate numbered i + 1, because votes
    ''' for number n are counted in psifoi(n - 1) and SaveApotelesmaFirst pairs the two arrays by
    ''' index.
    ''' </summary>
    Public Shared Function ComputeApotelesmaPsifoforiaFirst(ByVal strConn As String, ByVal sxolikoEtosID As Long, ByVal ypopsifioiIDs As Long()) As Byte
        ' This is declared outside the Try so that the Catch can reach it. It stays Nothing until
        ' the ballots have been counted and BeginTransaction has run.
        Dim transaction As OleDbTransaction
        Dim retVal As Byte = 2 ' Den ekane tipota

        Try
            Dim psifoi() As Integer
            Dim egyra As Integer
            Dim akyra As Integer
            Dim leyka As Integer
            Dim apotelesmata As List(Of clsApotelesma)

            Dim synolo As Integer

            Dim i As Integer
            Dim j As Integer
            Dim praktikoTaktika As List(Of clsPraktikoMelos)
            Dim praktikoAnaplirom As List(Of clsPraktikoMelos)
            Dim apotelesmaTaktika As List(Of clsApotelesma)
            Dim apotelesmaAnaplirom As List(Of clsApotelesma)
            Dim cmdApotelesmaFirst() As OleDbCommand
            Dim cmdPraktikoMelos() As OleDbCommand
            Dim cmdYpopsifioiRepeated() As OleDbCommand
            Dim l As Integer
            Dim arithmosApotelesmaton As Integer
            Dim arithmosPraktikonMelon As Integer
            Dim arithmosIsobathmon As Integer
            Dim m As Integer
            Dim k As Integer
            Dim cmdStatistikaFirst As OleDbCommand
            Dim transactionPraktiko As OleDbTransaction

            ' One result per candidate ID. For example, 20 IDs give 20, and ReDim psifoi(20)
            ' then gives 21 slots, 0 to 20, of which 0 to 19 are counted.
            arithmosApotelesmaton = ypopsifioiIDs.Length
            synolo = 0
            egyra = 0
            akyra = 0
            leyka = 0
            ReDim psifoi(arithmosApotelesmaton)
            For i = 0 To arithmosApotelesmaton - 1
                ' Ta arxikopoio se 0, 8a ginei metrisi apo ta psifodeltia Protis.
                psifoi(i) = 0
            Next i

            Using conn As New OleDbConnection(strConn)
                conn.Open()
                If conn.State = ConnectionState.Open Then
                    ' The ballots are read on this connection before any transaction is begun.
                    ' Every counter and psifoi entry is added to, not set, so they must start at
                    ' zero. On False nothing below runs and nothing is deleted.
                    If GetPsifodeltiaAndCountApotelesmaFirst(conn, sxolikoEtosID, synolo, egyra, akyra, leyka, psifoi) Then

                        ' The deletes, the statistics row and the vote rows all share this
                        ' transaction, so a failure in any one of them restores the year's
                        ' previous results, praktiko and runoff data together.
                        transaction = conn.BeginTransaction()
                        ' Each delete gets its own command. The commands are created here and
                        ' disposed after the branches below, whichever way
                        ' PrepareTablesForComputingPsifoforiaFirstResult and the saves turn out.
                        Dim cmdDeleteApotelesmaFirst As OleDbCommand = conn.CreateCommand()
                        Dim cmdDeleteStatistikaFirst As OleDbCommand = conn.CreateCommand()
                        Dim cmdDeletePaktikoEforeftikis As OleDbCommand = conn.CreateCommand()
                        Dim cmdDeleteYpopsifioiRepeated As OleDbCommand = conn.CreateCommand()
                        Dim cmdDeletePsifodeltiaRepeated As OleDbCommand = conn.CreateCommand()

                        ' Sbinw afto pou yparxei
                        Dim cmdDeleteApotelesmaRepeated As OleDbCommand = conn.CreateCommand()
                        Dim cmdDeleteStatistikaRepeated As OleDbCommand = conn.CreateCommand()
                        Dim cmdDeletePaktikoEforeftikisRepeated As OleDbCommand = conn.CreateCommand()

                        Dim cmdDeleteYpopsifioiRepeatedKlirosi As OleDbCommand = conn.CreateCommand()
                        Dim cmdDeletePaktikoEforeftikisRepeatedKlirosi As OleDbCommand = conn.CreateCommand()

                        ' Runoff data built from an earlier count of the first round is discarded
                        ' together with the old first-round rows, so nothing left behind refers to
                        ' the old count.
                        If PrepareTablesForComputingPsifoforiaFirstResult(conn, transaction, cmdDeleteApotelesmaFirst, cmdDeleteStatistikaFirst, cmdDeletePaktikoEforeftikis, cmdDeleteYpopsifioiRepeated, cmdDeletePsifodeltiaRepeated, cmdDeleteApotelesmaRepeated, cmdDeleteStatistikaRepeated, cmdDeletePaktikoEforeftikisRepeated, cmdDeleteYpopsifioiRepeatedKlirosi, cmdDeletePaktikoEforeftikisRepeatedKlirosi, sxolikoEtosID) Then

                            ' Ksekina na grafei sta Stats tis metrites tou Psifodeltiou Protis
                            cmdStatistikaFirst = conn.CreateCommand()
                            If SaveStatistikaFirst(conn, transaction, cmdStatistikaFirst, sxolikoEtosID, egyra, akyra, leyka) Then
                                ' ReDim with n gives n + 1 slots. Only the first n get a command,
                                ' one per candidate, and the last slot stays Nothing and is never
                                ' used or disposed.
                                ReDim cmdApotelesmaFirst(arithmosApotelesmaton)

                                ' Assign n commands
                                For i = 0 To arithmosApotelesmaton - 1
                                    cmdApotelesmaFirst(i) = conn.CreateCommand()
                                Next i
                                ' Call sub-save to grapsi
                                If SaveApotelesmaFirst(conn, transaction, cmdApotelesmaFirst, sxolikoEtosID, ypopsifioiIDs, psifoi) Then

                                    transaction.Commit()
                                    retVal = 1

                                Else
                                    ' On rollback retVal stays 2 and the deletes are undone as
                                    ' well, so the year keeps everything it had before this call.
                                    transaction.Rollback()

                                End If

                                For k = 0 To arithmosApotelesmaton - 1
                                    cmdApotelesmaFirst(k).Dispose()
                                Next k

                                ' This reads through a new connection from strConn, so it must
                                ' come after the commit to see the rows just written. The rows
                                ' come back ordered by votes descending, then by surname and
                                ' name, and ComputeTheseisInPraktiko depends on that order for
                                ' positions. After a rollback the praktiko is not rebuilt.
                                apotelesmata = GetApotelesmaOfSxolikoEtos(strConn, sxolikoEtosID)
                                ' A read error gives Nothing, which skips this block with retVal
                                ' still 1. An empty list, as with an empty ypopsifioiIDs, still
                                ' goes through and commits an empty praktiko with the runoff
                                ' status set to NotRequired.
                                If retVal = 1 AndAlso apotelesmata IsNot Nothing Then
                                    praktikoTaktika = New List(Of clsPraktikoMelos)
                                    praktikoAnaplirom = New List(Of clsPraktikoMelos)
                                    apotelesmaTaktika = New List(Of clsApotelesma)
                                    apotelesmaAnaplirom = New List(Of clsApotelesma)

                                    ' All four lists are filled in place. The praktiko lists hold
                                    ' the type 1 and type 2 members with their positions, and the
                                    ' apotelesma lists hold the last group of equal votes of each
                                    ' type.
                                    If ComputeTheseisInPraktiko(apotelesmata, sxolikoEtosID, praktikoTaktika, praktikoAnaplirom, apotelesmaTaktika, apotelesmaAnaplirom) Then
                                        ' Both lists share one command array because
                                        ' SavePraktikoFromApotelesma places the type 2 members
                                        ' right after the type 1 members in that array.
                                        arithmosPraktikonMelon = praktikoTaktika.Count + praktikoAnaplirom.Count
                                        ReDim cmdPraktikoMelos(arithmosPraktikonMelon)

                                        ' Assign commands gia to praktiko
                                        For j = 0 To arithmosPraktikonMelon - 1
                                            cmdPraktikoMelos(j) = conn.CreateCommand()
                                        Next j

                                        ' The first transaction has already committed at this
                                        ' point. The praktiko rows and the tied candidates
                                        ' therefore succeed or fail together without touching the
                                        ' committed first-round rows.
                                        transactionPraktiko = conn.BeginTransaction()
                                        If SavePraktikoFromApotelesma(conn, transactionPraktiko, cmdPraktikoMelos, sxolikoEtosID, praktikoTaktika, praktikoAnaplirom) Then

                                            ' A tie list holding a single candidate is no tie
                                            ' (only groups of two or more are flagged), so it
                                            ' makes no runoff.
                                            If apotelesmaTaktika.Count = 1 Then apotelesmaTaktika.Clear()
                                            If apotelesmaAnaplirom.Count = 1 Then apotelesmaAnaplirom.Clear()
                                            arithmosIsobathmon = apotelesmaTaktika.Count + apotelesmaAnaplirom.Count

                                            ' For example, two candidates tied at the last type 1
                                            ' position and no type 2 tie give 2 commands, at
                                            ' indexes 0 and 1.
                                            If arithmosIsobathmon > 0 Then
                                                ReDim cmdYpopsifioiRepeated(arithmosIsobathmon)
                                                For m = 0 To arithmosIsobathmon - 1
                                                    cmdYpopsifioiRepeated(m) = conn.CreateCommand()
                                                Next m

                                                If SaveYpopsifioiRepeated(conn, transactionPraktiko, cmdYpopsifioiRepeated, sxolikoEtosID, apotelesmaTaktika, apotelesmaAnaplirom) Then

                                                    transactionPraktiko.Commit()
                                                    retVal = 0
                                                    ' The status is written through strConn on a
                                                    ' separate connection after the commit. Its outcome
                                                    ' does not change retVal.
                                                    clsSxolikoEtosDB.SetStatusPsifoforiaRepeated(strConn, sxolikoEtosID, clsSxolikoEtos.StatusPsifoforiaRepeatedEnum.Pending)

                                                Else
                                                    ' The praktiko and runoff tables were already
                                                    ' emptied and committed by the first transaction, so
                                                    ' after this rollback the year has first-round
                                                    ' results but no praktiko rows, and its runoff
                                                    ' status is left unchanged.
                                                    transactionPraktiko.Rollback()
                                                    retVal = 1

                                                End If

                                                For m = 0 To arithmosIsobathmon - 1
                                                    cmdYpopsifioiRepeated(m).Dispose()
                                                Next m

                                            Else
                                                ' Den yparxei epanaliptiki
                                                transactionPraktiko.Commit()
                                                retVal = 0
                                                clsSxolikoEtosDB.SetStatusPsifoforiaRepeated(strConn, sxolikoEtosID, clsSxolikoEtos.StatusPsifoforiaRepeatedEnum.NotRequired)

                                            End If
                                        Else
                                            ' Only the praktiko inserts are undone here. No runoff
                                            ' candidate has been saved yet, and the first-round
                                            ' rows stay committed.
                                            transactionPraktiko.Rollback()
                                            retVal = 1

                                        End If
                                        transactionPraktiko.Dispose()
                                        ' Dispose all Praktiko commands.
                                        For l = 0 To arithmosPraktikonMelon - 1
                                            cmdPraktikoMelos(l).Dispose()
                                        Next l

                                        ' Dispose lists
                                        praktikoTaktika.Clear()
                                        praktikoTaktika = Nothing
                                        praktikoAnaplirom.Clear()
                                        praktikoAnaplirom = Nothing
                                        apotelesmaTaktika.Clear()
                                        apotelesmaTaktika = Nothing
                                        apotelesmaAnaplirom.Clear()
                                        apotelesmaAnaplirom = Nothing
                                    End If
                                End If
                            Else
                                transaction.Rollback()

                            End If
                            cmdStatistikaFirst.Dispose()

                        Else
                            transaction.Rollback()

                        End If
                        cmdDeleteApotelesmaFirst.Dispose()
                        cmdDeleteStatistikaFirst.Dispose()
                        cmdDeletePaktikoEforeftikis.Dispose()
                        cmdDeleteYpopsifioiRepeated.Dispose()
                        cmdDeletePsifodeltiaRepeated.Dispose()
                        cmdDeleteApotelesmaRepeated.Dispose()
                        cmdDeleteStatistikaRepeated.Dispose()
                        cmdDeletePaktikoEforeftikisRepeated.Dispose()
                        cmdDeleteYpopsifioiRepeatedKlirosi.Dispose()
                        cmdDeletePaktikoEforeftikisRepeatedKlirosi.Dispose()
                        transaction.Dispose()
                    End If
                End If
                conn.Close()
            End Using

            ' A failed ballot count, or a connection that did not open, also returns 2, because no
            ' transaction was begun in either case.
            Return retVal


        Catch ex As Exception
            Try
                ' The inner Try absorbs the error raised when transaction is still Nothing or has
                ' already been committed or rolled back. The method therefore still returns
                ' retVal, which reflects the last stage that committed.
                transaction.Rollback()
            Catch
            End Try
            Return retVal

        End Try

    End Function

#End Region

#Region "Get"

    ''' <summary>
    ''' Returns the year's first-round vote rows joined with each candidate's columns from
    ''' ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ, read on a connection of its own. It gives Nothing for -1 or for a read
    ''' error (after a message box), an empty list when no row matches or the connection did not
    ''' open, and otherwise one clsApotelesma per row in query order.
    ''' </summary>
    Public Shared Function GetApotelesmaOfSxolikoEtos(ByVal strConn As String, ByVal sxolikoEtosID As Long) As List(Of clsApotelesma)
        Dim strSql As String
        Dim apotelesma As clsApotelesma
        Dim apotelesmata As List(Of clsApotelesma)
        Dim reader As OleDbDataReader

        If sxolikoEtosID = -1 Then
            Return Nothing
        End If

        Try
            'Προετοίμασε το αποτέλεσμα πρώτης ψηφοφορίας με περιεχόμενα αποτελέσματος πρώτης ψηφοφορίας και υποψηφίων πρώτης ψηφοφορίας
            strSql = "SELECT " & _
                                    "ΑΠΟΤΕΛΕΣΜΑ_ΠΡΩΤΗΣ.ID AS ΑΠΟΤΕΛΕΣΜΑ__ID, " & _
                                    "ΑΠΟΤΕΛΕΣΜΑ_ΠΡΩΤΗΣ.ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID AS ΑΠΟΤΕΛΕΣΜΑ__ΥΠΟΨΗΦΙΟΣ_ID, " & _
                                    " ΑΠΟΤΕΛΕΣΜΑ_ΠΡΩΤΗΣ.ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID AS ΑΠΟΤΕΛΕΣΜΑ__ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID, " & _
                                    "ΑΠΟΤΕΛΕΣΜΑ_ΠΡΩΤΗΣ.ΑΡΙΘΜΟΣ_ΨΗΦΩΝ AS ΑΠΟΤΕΛΕΣΜΑ__ΑΡΙΘΜΟΣ_ΨΗΦΩΝ, " & _
                                    " ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ AS ΥΠΟΨΗΦΙΟΙ__ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ, " & _
                                    "ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΕΠΩΝΥΜΟ AS ΥΠΟΨΗΦΙΟΙ__ΕΠΩΝΥΜΟ, " & _
                                    "ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΟΝΟΜΑ AS ΥΠΟΨΗΦΙΟΙ__ΟΝΟΜΑ, " & _
                                    " ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΤΜΗΜΑ AS ΥΠΟΨΗΦΙΟΙ__ΤΜΗΜΑ " & _
                                    "FROM ΑΠΟΤΕΛΕΣΜΑ_ΠΡΩΤΗΣ INNER JOIN ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ ON ΑΠΟΤΕΛΕΣΜΑ_ΠΡΩΤΗΣ.ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID = ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ID WHERE ΑΠΟΤΕΛΕΣΜΑ_ΠΡΩΤΗΣ.ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=? " & _
                                    "ORDER BY ΑΠΟΤΕΛΕΣΜΑ_ΠΡΩΤΗΣ.ΑΡΙΘΜΟΣ_ΨΗΦΩΝ DESC , ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΕΠΩΝΥΜΟ, ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΟΝΟΜΑ;"

            ' Each column gets an alias with a double underscore so that the ID and school-year
            ' columns of both tables can be told apart by name. SetApotelesmaObject reads exactly
            ' these aliases. The inner join leaves out any result row whose candidate has no row
            ' in ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.
            Using conn As New OleDbConnection(strConn)
                Using cmd As New OleDbCommand(strSql, conn)
                    cmd.CommandType = CommandType.Text

                    ' OleDb binds by position, so this name is only a label for the single ?
                    ' placeholder.
                    cmd.Parameters.AddWithValue("ΑΠΟΤΕΛΕΣΜΑ_ΠΡΩΤΗΣ.ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)

                    apotelesmata = New List(Of clsApotelesma)
                    conn.Open()
                    If conn.State = ConnectionState.Open Then

                        reader = cmd.ExecuteReader
                        Do While reader.Read
                            apotelesma = New clsApotelesma
                            SetApotelesmaObject(apotelesma, reader)
                            apotelesmata.Add(apotelesma)
                        Loop
                        reader.Close()
                        conn.Close()

                    End If

                    Return apotelesmata
                End Using
            End Using

        Catch ex As Exception
            clsWindowsTools.SetNormalCursor()
            Xceed.Wpf.Toolkit.MessageBox.Show("Σφάλμα στο διάβασμα του Αποτελέσματος από τη Βάση." & vbNewLine & ex.Message, "Ανάγνωση Αποτελέσματος", MessageBoxButton.OK, MessageBoxImage.Asterisk)

            Return Nothing
        End Try

    End Function


#End Region

#Region "Privates"

    ''' <summary>
    ''' Maps one joined row into apotelesma, using the aliases set in GetApotelesmaOfSxolikoEtos.
    ''' Every object built here starts with Status set to Normal.
    ''' </summary>
    Private Shared Sub SetApotelesmaObject(ByRef apotelesma As clsApotelesma, ByRef reader As OleDbDataReader)

        With apotelesma
            .ID = clsDataTools.GetDBValueLong(reader("ΑΠΟΤΕΛΕΣΜΑ__ID"))
            .SxolikoEtosID = clsDataTools.GetDBValueLong(reader("ΑΠΟΤΕΛΕΣΜΑ__ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID"))

            .YpopsifiosID = clsDataTools.GetDBValueLong(reader("ΑΠΟΤΕΛΕΣΜΑ__ΥΠΟΨΗΦΙΟΣ_ID"))
            .ArithmosYpopsifiou = clsDataTools.GetDBValueInteger(reader("ΥΠΟΨΗΦΙΟΙ__ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ"))
            ' ToString on a database null returns an empty string, so these three text fields
            ' never throw on a null.
            .Epwnymo = reader("ΥΠΟΨΗΦΙΟΙ__ΕΠΩΝΥΜΟ").ToString
            .Onoma = reader("ΥΠΟΨΗΦΙΟΙ__ΟΝΟΜΑ").ToString
            .Tmima = reader("ΥΠΟΨΗΦΙΟΙ__ΤΜΗΜΑ").ToString
            .ArithmosPsifon = clsDataTools.GetDBValueInteger(reader("ΑΠΟΤΕΛΕΣΜΑ__ΑΡΙΘΜΟΣ_ΨΗΦΩΝ"))
            .Status = clsApotelesma.StatusEnum.Normal
        End With

    End Sub


    ''' <summary>
    ''' Reads every first-round ballot of the year on the given open connection, with no
    ''' transaction, and adds to the ByRef counters. Synolo counts every ballot, Akyra those not
    ''' marked Egyro, and Egyra the rest. Leyka counts the Egyra ballots whose seven choices are all
    ''' zero or less. On failure it shows a message box and returns False, and the counters may then
    ''' be partly filled.
    ''' </summary>
    Private Shared Function GetPsifodeltiaAndCountApotelesmaFirst(ByRef conn As OleDbConnection, ByVal sxolikoEtosID As Long, ByRef Synolo As Integer, ByRef Egyra As Integer, ByRef Akyra As Integer, ByRef Leyka As Integer, ByRef Psifoi() As Integer) As Boolean
        Dim reader As OleDbDataReader
        Dim oPsifodeltio As clsPsifodeltio

        'Διάβασμα αντικειμένων από τα Ψηφοδελτία Πρώτης
        Try
            Using cmd As New OleDbCommand("SELECT * FROM ΨΗΦΟΔΕΛΤΙΑ_ΠΡΩΤΗΣ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=? ", conn)
                cmd.CommandType = CommandType.Text

                cmd.Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)

                reader = cmd.ExecuteReader
                Do While reader.Read
                    Synolo += 1

                    oPsifodeltio = New clsPsifodeltio

                    ' The seven ArithmosYpopsifiou fields are candidate numbers; a value of zero
                    ' or less is not counted.
                    clsPsifodeltioDB.SetPsifodeltioObject(oPsifodeltio, reader)

                    With oPsifodeltio
                        ' Ean Egyro metra diaforetika.
                        If .Egyro Then
                            Egyra += 1

                            If .ArithmosYpopsifiou1 <= 0 And
                                .ArithmosYpopsifiou2 <= 0 And
                                .ArithmosYpopsifiou3 <= 0 And
                                .ArithmosYpopsifiou4 <= 0 And
                                .ArithmosYpopsifiou5 <= 0 And
                                .ArithmosYpopsifiou6 <= 0 And
                                .ArithmosYpopsifiou7 <= 0 Then
                                Leyka += 1
                            Else
                                ' Candidate number n adds one to Psifoi(n - 1). For example, a
                                ' valid ballot holding 3 and 5, with the rest 0, adds one to
                                ' Psifoi(2) and one to Psifoi(4), and nothing to Leyka. A number
                                ' past the array's upper bound throws, which ends the count with
                                ' False.
                                If .ArithmosYpopsifiou1 > 0 Then Psifoi(.ArithmosYpopsifiou1 - 1) += 1
                                If .ArithmosYpopsifiou2 > 0 Then Psifoi(.ArithmosYpopsifiou2 - 1) += 1
                                If .ArithmosYpopsifiou3 > 0 Then Psifoi(.ArithmosYpopsifiou3 - 1) += 1
                                If .ArithmosYpopsifiou4 > 0 Then Psifoi(.ArithmosYpopsifiou4 - 1) += 1
                                If .ArithmosYpopsifiou5 > 0 Then Psifoi(.ArithmosYpopsifiou5 - 1) += 1
                                If .ArithmosYpopsifiou6 > 0 Then Psifoi(.ArithmosYpopsifiou6 - 1) += 1
                                If .ArithmosYpopsifiou7 > 0 Then Psifoi(.ArithmosYpopsifiou7 - 1) += 1
                            End If


                        Else
                            ' Se periptosi pou einai akyro
                            Akyra += 1

                        End If

                    End With        ' Edw kleinei to With gia to psifodeltio

                Loop
                reader.Close()
            End Using

            Return True

        Catch ex As Exception
            Xceed.Wpf.Toolkit.MessageBox.Show("Πρόβλημα στην ανάγνωση των ψηφοδελτίων από τη Βάση." & vbNewLine & ex.Message, "Υπολογισμός αποτελέσματος", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

        Return False


    End Function

    ''' <summary>
    ''' Deletes the year's rows from ten tables inside the caller's transaction: the first-round
    ''' results and statistics, ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ, and the seven tables with ΕΠΑΝΑΛΗΠΤΙΚΗΣ in
    ''' their names. Each delete runs on its own command, which the caller supplies and disposes.
    ''' The first failing delete skips the rest and returns False after a message box, and the
    ''' caller's rollback then undoes the earlier deletes.
    ''' </summary>
    Private Shared Function PrepareTablesForComputingPsifoforiaFirstResult(ByRef conn As OleDbConnection, ByRef transaction As OleDbTransaction, ByRef cmdDeleteApotelesmaFirst As OleDbCommand, ByRef cmdDeleteStatistikaFirst As OleDbCommand, ByRef cmdDeletePaktikoEforeftikis As OleDbCommand, ByRef cmdDeleteYpopsifioiRepeated As OleDbCommand, ByRef cmdDeletePsifodeltiaRepeated As OleDbCommand, ByRef cmdDeleteApotelesmaRepeated As OleDbCommand, ByRef cmdDeleteStatistikaRepeated As OleDbCommand, ByRef cmdDeletePaktikoEforeftikisRepeated As OleDbCommand, ByRef cmdDeleteYpopsifioiRepeatedKlirosi As OleDbCommand, ByRef cmdDeletePaktikoEforeftikisRepeatedKlirosi As OleDbCommand, ByVal sxolikoEtosID As Long) As Boolean

        Try
            ' Delete existing Apotelesma, Statistika, Paktiko
            With cmdDeleteApotelesmaFirst
                .CommandText = "DELETE FROM ΑΠΟΤΕΛΕΣΜΑ_ΠΡΩΤΗΣ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=?"
                .CommandType = CommandType.Text
                .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
                ' OleDb rejects a command run on a connection with a pending transaction unless
                ' the command is enlisted in it, so each delete sets Transaction before executing.
                .Transaction = transaction
                .ExecuteNonQuery()
            End With

            With cmdDeleteStatistikaFirst
                .CommandText = "DELETE FROM ΣΤΑΤΙΣΤΙΚΑ_ΠΡΩΤΗΣ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=?"
                .CommandType = CommandType.Text
                .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
                .Transaction = transaction
                .ExecuteNonQuery()
            End With

            ' Delete existing Paktiko, Ypopsifioi_Epanaliptikis, Psifodeltia, Apotelesma, Statistika EPANALIPTIKIS
            With cmdDeletePaktikoEforeftikis
                .CommandText = "DELETE FROM ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=?"
                .CommandType = CommandType.Text
                .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
                .Transaction = transaction
                .ExecuteNonQuery()
            End With

            With cmdDeleteYpopsifioiRepeated
                .CommandText = "DELETE FROM ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=?"
                .CommandType = CommandType.Text
                .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
                .Transaction = transaction
                .ExecuteNonQuery()
            End With

            With cmdDeletePsifodeltiaRepeated
                .CommandText = "DELETE FROM ΨΗΦΟΔΕΛΤΙΑ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=?"
                .CommandType = CommandType.Text
                .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
                .Transaction = transaction
                .ExecuteNonQuery()
            End With

            With cmdDeleteApotelesmaRepeated
                .CommandText = "DELETE FROM ΑΠΟΤΕΛΕΣΜΑ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=?"
                .CommandType = CommandType.Text
                .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
                .Transaction = transaction
                .ExecuteNonQuery()
            End With

            With cmdDeleteStatistikaRepeated
                .CommandText = "DELETE FROM ΣΤΑΤΙΣΤΙΚΑ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=?"
                .CommandType = CommandType.Text
                .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
                .Transaction = transaction
                .ExecuteNonQuery()
            End With

            With cmdDeletePaktikoEforeftikisRepeated
                .CommandText = "DELETE FROM ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=?"
                .CommandType = CommandType.Text
                .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
                .Transaction = transaction
                .ExecuteNonQuery()
            End With

            With cmdDeleteYpopsifioiRepeatedKlirosi
                .CommandText = "DELETE FROM ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ_ΚΛΗΡΩΣΗ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=?"
                .CommandType = CommandType.Text
                .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
                .Transaction = transaction
                .ExecuteNonQuery()
            End With

            With cmdDeletePaktikoEforeftikisRepeatedKlirosi
                .CommandText = "DELETE FROM ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ_ΚΛΗΡΩΣΗ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=?"
                .CommandType = CommandType.Text
                .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
                .Transaction = transaction
                .ExecuteNonQuery()
            End With

            Return True
        Catch ex As Exception
            Xceed.Wpf.Toolkit.MessageBox.Show("Πρόβλημα στον μηδενισμό (προετοιμασία) των δεδομένων των πινάκων στη Βάση." & vbNewLine & ex.Message, "Υπολογισμός αποτελέσματος", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Inserts the year's single statistics row with the three counters, inside the caller's
    ''' transaction. It runs after the delete of the previous row, so a recount leaves one row per
    ''' year.
    ''' </summary>
    Private Shared Function SaveStatistikaFirst(ByRef conn As OleDbConnection, ByRef transaction As OleDbTransaction, ByRef cmdStatistikaFirst As OleDbCommand, ByVal sxolikoEtosID As Long, ByVal Egyra As Integer, ByVal Akyra As Integer, ByVal Leyka As Integer) As Boolean

        Try
            ' Grapse ta Stats Protis Fasis
            With cmdStatistikaFirst
                .CommandText = "INSERT INTO ΣΤΑΤΙΣΤΙΚΑ_ΠΡΩΤΗΣ (ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID, ΕΓΚΥΡΑ, ΑΚΥΡΑ, ΛΕΥΚΑ) VALUES (?,?,?,?)"
                .CommandType = CommandType.Text
                .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
                .Parameters.AddWithValue("ΕΓΚΥΡΑ", Egyra)
                .Parameters.AddWithValue("ΑΚΥΡΑ", Akyra)
                .Parameters.AddWithValue("ΛΕΥΚΑ", Leyka)
                .Transaction = transaction
                .ExecuteNonQuery()
            End With

            Return True

        Catch ex As Exception
            Xceed.Wpf.Toolkit.MessageBox.Show("Πρόβλημα στην εγγραφή των στατιστικών του Αποτελέσματος στη Βάση." & vbNewLine & ex.Message, "Υπολογισμός αποτελέσματος", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Inserts one vote row per candidate, pairing ypopsifioiIDs(i) with Psifoi(i) through
    ''' cmdApotelesmaFirst(i), so all three arrays need at least ypopsifioiIDs.Length entries. A
    ''' candidate with no votes still gets a row with 0. A failure stops at that candidate and
    ''' returns False after a message box.
    ''' </summary>
    Private Shared Function SaveApotelesmaFirst(ByRef conn As OleDbConnection, ByRef transaction As OleDbTransaction, ByRef cmdApotelesmaFirst() As OleDbCommand, ByVal sxolikoEtosID As Long, ByRef ypopsifioiIDs() As Long, ByRef Psifoi() As Integer) As Boolean
        Dim i As Integer
        Dim arithmosApotelesmaton As Integer

        Try
            arithmosApotelesmaton = ypopsifioiIDs.Length

            ' arxise ena-ena na bazeis apotelesmata
            For i = 0 To arithmosApotelesmaton - 1
                With cmdApotelesmaFirst(i)
                    .CommandText = "INSERT INTO ΑΠΟΤΕΛΕΣΜΑ_ΠΡΩΤΗΣ (ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID, ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID, ΑΡΙΘΜΟΣ_ΨΗΦΩΝ) VALUES (?,?,?)"
                    .CommandType = CommandType.Text
                    .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
                    .Parameters.AddWithValue("ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID", ypopsifioiIDs(i))
                    .Parameters.AddWithValue("ΑΡΙΘΜΟΣ_ΨΗΦΩΝ", Psifoi(i))
                    .Transaction = transaction
                    .ExecuteNonQuery()
                End With

            Next

            Return True
        Catch ex As Exception
            Xceed.Wpf.Toolkit.MessageBox.Show("Πρόβλημα στην εγγραφή των ψήφων των Υποψηφίων στη Βάση." & vbNewLine & ex.Message, "Υπολογισμός αποτελέσματος", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Walks the results in their vote-descending order and gives each the next position, so tied
    ''' candidates get consecutive positions, not a shared one. A new vote count at positions 1 to
    ''' 15 is type 1 and at 16 to 20 type 2. A candidate tied with the one before keeps the current
    ''' type whatever its position, so either list can run past 15 or 20. The tie lists end up with
    ''' the last equal-vote group of each type, and a group of two or more is flagged. Any exception
    ''' returns False with no message.
    ''' </summary>
    Private Shared Function ComputeTheseisInPraktiko(ByRef listApotelesmaOfSxolikoEtos As List(Of clsApotelesma), ByVal sxolikoEtosID As Long, ByRef listTaktika As List(Of clsPraktikoMelos), ByRef listAnapliromatika As List(Of clsPraktikoMelos), ByRef listTaktikaIsobathmia As List(Of clsApotelesma), listAnapliromatikaIsobathmia As List(Of clsApotelesma)) As Boolean
        Dim apotelesmaMelos As clsApotelesma
        Dim prevArithmosPsifon, thesiStoPraktiko, arithmosTaktikonMelon, arithmosAnaplirwmatikonMelon, arithmosTaktikonIsobathmon, arithmosAnaplirwmatikonIsobathmon, i, j, k, ii As Integer
        Dim typosMelous As Byte

        Try
            thesiStoPraktiko = 0 ' arxikopoiisi
            ' No count written by SaveApotelesmaFirst is negative, so -1 sends the first result
            ' through the new-count branch.
            prevArithmosPsifon = -1
            typosMelous = 1 ' Arxika einai taktiko melos kai meta allazei se anaplirwmatiko

            For Each apotelesmaMelos In listApotelesmaOfSxolikoEtos
                thesiStoPraktiko = thesiStoPraktiko + 1

                ' A tie with the previous result joins the current type and its tie list, even
                ' past position 15 or 20. For example, if positions 15 and 16 both have 40 votes,
                ' position 16 also becomes type 1 and the type 1 tie list holds both.
                If prevArithmosPsifon = apotelesmaMelos.ArithmosPsifon Then
                    ' Add sto Praktiko analoga me ton typo tou melous kai sto isobathmo gia tin Epanaliptiki
                    If typosMelous = 1 Then
                        ' Add ton pragmatiko taktiko sto praktiko
                        listTaktika.Add(CopyApotelesmaMelosDataToPraktikoMelos(apotelesmaMelos, thesiStoPraktiko, typosMelous))
                        listTaktikaIsobathmia.Add(apotelesmaMelos)
                    Else
                        ' Add ton pragmatiko anaplirwmatiko sto praktiko
                        listAnapliromatika.Add(CopyApotelesmaMelosDataToPraktikoMelos(apotelesmaMelos, thesiStoPraktiko, typosMelous))
                        ' listAnapliromatikaIsobathmia is passed ByVal, but a List is a reference
                        ' type, so these Adds and Clears still reach the caller's list.
                        listAnapliromatikaIsobathmia.Add(apotelesmaMelos)
                    End If
                Else

                    ' Allakse Psifous.
                    prevArithmosPsifon = apotelesmaMelos.ArithmosPsifon

                    ' A new count at positions 1 to 15 restarts the type 1 tie list, so only the
                    ' last group that began at or before position 15 can remain in it.
                    If thesiStoPraktiko <= 15 Then
                        ' Is Taktikos
                        listTaktikaIsobathmia.Clear()

                        ' Add ton pragmatiko taktiko sto praktiko
                        listTaktika.Add(CopyApotelesmaMelosDataToPraktikoMelos(apotelesmaMelos, thesiStoPraktiko, typosMelous))
                        listTaktikaIsobathmia.Add(apotelesmaMelos)

                    ElseIf thesiStoPraktiko <= 20 Then
                        ' A new count at 16 means position 15 is not shared with anyone below it,
                        ' so the type 1 tie list is emptied. At 17 to 20 the list is kept, because
                        ' it may hold a group that already crossed position 15.
                        If thesiStoPraktiko = 16 Then
                            ' Einai thesi 16. Den yparxei isobathmia - clear tin lista ton taktikon
                            listTaktikaIsobathmia.Clear()

                        End If
                        ' Clear panta
                        listAnapliromatikaIsobathmia.Clear()
                        ' Is Anaplirwmatikos - Allagi typou melous
                        typosMelous = 2
                        ' Add ton pragmatiko anaplirwmatiko sto praktiko
                        listAnapliromatika.Add(CopyApotelesmaMelosDataToPraktikoMelos(apotelesmaMelos, thesiStoPraktiko, typosMelous))
                        ' From here on typosMelous stays 2, so later ties become type 2 members.
                        ' Each new count at positions 16 to 20 restarts the type 2 tie list.
                        listAnapliromatikaIsobathmia.Add(apotelesmaMelos)

                    Else
                        ' The first new count past position 20 ends the walk. At 21 it means
                        ' position 20 is not shared, so the type 2 tie list is emptied; later on
                        ' the list is kept, since it holds a group that ran past 20. For example,
                        ' positions 19 to 22 with 5 votes each and 23 with 4 leave four candidates
                        ' in the type 2 tie list.
                        If thesiStoPraktiko = 21 Then
                            listAnapliromatikaIsobathmia.Clear()
                        End If

                        Exit For
                    End If
                End If

            Next apotelesmaMelos

            arithmosTaktikonMelon = listTaktika.Count
            arithmosAnaplirwmatikonMelon = listAnapliromatika.Count

            arithmosTaktikonIsobathmon = listTaktikaIsobathmia.Count
            arithmosAnaplirwmatikonIsobathmon = listAnapliromatikaIsobathmia.Count

            ' Each candidate in a tie list of two or more is found in its praktiko list by
            ' YpopsifiosID and flagged. A single-entry list flags nothing.
            If arithmosTaktikonIsobathmon > 1 Then
                For k = 0 To arithmosTaktikonIsobathmon - 1

                    For ii = arithmosTaktikonMelon - 1 To 0 Step -1
                        If listTaktikaIsobathmia(k).YpopsifiosID = listTaktika(ii).YpopsifiosID Then
                            listTaktika(ii).TeleytaiaThesiIsobathmos = True
                        End If
                    Next ii
                Next k
            End If

            If arithmosAnaplirwmatikonIsobathmon > 1 Then
                For j = 0 To arithmosAnaplirwmatikonIsobathmon - 1

                    For i = arithmosAnaplirwmatikonMelon - 1 To 0 Step -1

                        If listAnapliromatikaIsobathmia(j).YpopsifiosID = listAnapliromatika(i).YpopsifiosID Then
                            listAnapliromatika(i).TeleytaiaThesiIsobathmos = True
                        End If
                    Next i
                Next j
            End If

            Return True

        Catch ex As Exception

        End Try

        Return False

    End Function

    ''' <summary>
    ''' Builds the praktiko row for one result. TeleytaiaThesiIsobathmos is not set here;
    ''' ComputeTheseisInPraktiko flags it afterwards.
    ''' </summary>
    Private Shared Function CopyApotelesmaMelosDataToPraktikoMelos(ByRef apotelesmaMelos As clsApotelesma, ByVal thesiStoPraktiko As Integer, ByVal typosMelous As Byte) As clsPraktikoMelos
        Dim praktikoMelos As clsPraktikoMelos

        praktikoMelos = New clsPraktikoMelos

        With praktikoMelos
            .SxolikoEtosID = apotelesmaMelos.SxolikoEtosID
            .YpopsifiosID = apotelesmaMelos.YpopsifiosID
            .ThesiStoPraktiko = thesiStoPraktiko
            .TyposMelous = typosMelous
        End With

        Return praktikoMelos
    End Function

    ''' <summary>
    ''' Inserts the type 1 members through commands 0 to T - 1 and the type 2 members from index T
    ''' on, where T is listTaktika.Count. cmdPraktikoMelos therefore needs as many created commands
    ''' as both lists hold together. For example, 16 and 5 members use commands 0 to 15 and 16 to
    ''' 20. Position, flag and type come from the clsPraktikoMelos objects.
    ''' </summary>
    Private Shared Function SavePraktikoFromApotelesma(ByRef conn As OleDbConnection, ByRef transaction As OleDbTransaction, ByRef cmdPraktikoMelos() As OleDbCommand, ByVal sxolikoEtosID As Long, ByRef listTaktika As List(Of clsPraktikoMelos), ByRef listAnapliromatika As List(Of clsPraktikoMelos)) As Boolean
        Dim i As Integer
        Dim arithmosTaktikon As Integer
        Dim arithmosAnaplirwmatikon As Integer
        Dim j As Integer

        Try
            ' σώζει ένα ένα όλα τα μέλη του πρακτικού
            arithmosTaktikon = listTaktika.Count
            For i = 0 To arithmosTaktikon - 1
                With cmdPraktikoMelos(i)
                    .CommandText = "INSERT INTO ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ (ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID, ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID, ΘΕΣΗ, ΤΕΛΕΥΤΑΙΑ_ΘΕΣΗ_ΙΣΟΒΑΘΜΟΣ, ΤΥΠΟΣ) VALUES (?,?,?,?,?)"
                    .CommandType = CommandType.Text
                    .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
                    .Parameters.AddWithValue("ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID", listTaktika(i).YpopsifiosID)
                    .Parameters.AddWithValue("ΘΕΣΗ", listTaktika(i).ThesiStoPraktiko)
                    .Parameters.AddWithValue("ΤΕΛΕΥΤΑΙΑ_ΘΕΣΗ_ΙΣΟΒΑΘΜΟΣ", listTaktika(i).TeleytaiaThesiIsobathmos)
                    .Parameters.AddWithValue("ΤΥΠΟΣ", listTaktika(i).TyposMelous)
                    .Transaction = transaction
                    .ExecuteNonQuery()

                End With

            Next

            arithmosAnaplirwmatikon = listAnapliromatika.Count
            For j = 0 To arithmosAnaplirwmatikon - 1
                With cmdPraktikoMelos(j + arithmosTaktikon)
                    .CommandText = "INSERT INTO ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ (ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID, ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID, ΘΕΣΗ, ΤΕΛΕΥΤΑΙΑ_ΘΕΣΗ_ΙΣΟΒΑΘΜΟΣ, ΤΥΠΟΣ) VALUES (?,?,?,?,?)"
                    .CommandType = CommandType.Text
                    .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
                    .Parameters.AddWithValue("ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID", listAnapliromatika(j).YpopsifiosID)
                    .Parameters.AddWithValue("ΘΕΣΗ", listAnapliromatika(j).ThesiStoPraktiko)
                    .Parameters.AddWithValue("ΤΕΛΕΥΤΑΙΑ_ΘΕΣΗ_ΙΣΟΒΑΘΜΟΣ", listAnapliromatika(j).TeleytaiaThesiIsobathmos)
                    .Parameters.AddWithValue("ΤΥΠΟΣ", listAnapliromatika(j).TyposMelous)
                    .Transaction = transaction
                    .ExecuteNonQuery()

                End With

            Next

            Return True
        Catch ex As Exception
            Xceed.Wpf.Toolkit.MessageBox.Show("Πρόβλημα στην εγγραφή του Πρακτικού." & vbNewLine & ex.Message, "Υπολογισμός αποτελέσματος", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Inserts each tied candidate with type 1 or 2 according to the list it came from, using the
    ''' same offset layout as SavePraktikoFromApotelesma: type 2 entries start at command index
    ''' listTaktikaIsobathmia.Count. The caller has already emptied single-entry lists, so each
    ''' stored group has at least two candidates.
    ''' </summary>
    Private Shared Function SaveYpopsifioiRepeated(ByRef conn As OleDbConnection, ByRef transaction As OleDbTransaction, ByRef cmdYpopsifioiRepeated() As OleDbCommand, ByVal sxolikoEtosID As Long, ByRef listTaktikaIsobathmia As List(Of clsApotelesma), ByRef listAnapliromatikaIsobathmia As List(Of clsApotelesma)) As Boolean
        Dim i As Integer
        Dim arithmosTaktikonIsobathmon As Integer
        Dim arithmosAnaplirwmatikonIsobathmon As Integer
        Dim j As Integer

        ' Apo8ikevei tous ypopsifious pou diekdikoyn tin epanaliptiki.
        Try

            ' Typos Isovathmias - 1 = Taktikos, 2 = Anaplirwmatikos
            arithmosTaktikonIsobathmon = listTaktikaIsobathmia.Count
            For i = 0 To arithmosTaktikonIsobathmon - 1
                With cmdYpopsifioiRepeated(i)
                    .CommandText = "INSERT INTO ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ (ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID, ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID, ΤΥΠΟΣ) VALUES (?,?,?)"
                    .CommandType = CommandType.Text
                    .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
                    .Parameters.AddWithValue("ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID", listTaktikaIsobathmia(i).YpopsifiosID)
                    .Parameters.AddWithValue("ΤΥΠΟΣ", 1) ' Taktikos 
                    .Transaction = transaction
                    .ExecuteNonQuery()
                End With

            Next

            arithmosAnaplirwmatikonIsobathmon = listAnapliromatikaIsobathmia.Count
            For j = 0 To arithmosAnaplirwmatikonIsobathmon - 1
                With cmdYpopsifioiRepeated(j + arithmosTaktikonIsobathmon)
                    .CommandText = "INSERT INTO ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ (ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID, ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID, ΤΥΠΟΣ) VALUES (?,?,?)"
                    .CommandType = CommandType.Text
                    .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
                    .Parameters.AddWithValue("ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID", listAnapliromatikaIsobathmia(j).YpopsifiosID)
                    .Parameters.AddWithValue("ΤΥΠΟΣ", 2) ' Anaplirwmatikos
                    .Transaction = transaction
                    .ExecuteNonQuery()
                End With

            Next

            Return True
        Catch ex As Exception
            Xceed.Wpf.Toolkit.MessageBox.Show("Πρόβλημα στην εγγραφή των ισόβαθμων Υποψηφίων για την Επαναληπτική ψηφοφορία." & vbNewLine & ex.Message, "Υπολογισμός αποτελέσματος", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

        Return False

    End Function
#End Region
End Class
