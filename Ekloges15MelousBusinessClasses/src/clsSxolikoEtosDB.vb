' Provides shared data-access functions for the ΣΧΟΛΙΚΑ_ΕΤΗ table and for the per-year election
' tables keyed by ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID, over an OleDb connection string passed to each call. Readers
' map rows to clsSxolikoEtos through the private SetSxolikoEtosObject. Writers either open their
' own connection, or, in the overloads that take a connection and a transaction, run inside one
' transaction so that several deletes commit or roll back together. Most catch blocks reset the
' cursor and show a message box, and every one returns a fallback value (Nothing, False, an empty
' string or -1) instead of letting the exception escape. Nothing is kept between calls: each
' database call opens and disposes its own connection unless one is handed in.
Option Strict On
Option Explicit On
Imports System.Data.OleDb
Imports Sellemex.WPF.Classes
Imports Xceed.Wpf.Toolkit
Imports MessageBoxButton = System.Windows.MessageBoxButton
Imports MessageBoxImage = System.Windows.MessageBoxImage

''' <summary>
''' MessageBox in this class resolves to the Xceed WPF toolkit's MessageBox, which is why
''' MessageBoxButton and MessageBoxImage are imported as aliases of the System.Windows enums that
''' its Show overload takes.
''' </summary>
Public Class clsSxolikoEtosDB

    ''' <summary>
    ''' Loads the school year whose ID column equals ID. It returns the filled object when a row
    ''' matches. It returns Nothing when no row matches or the connection did not reach the Open
    ''' state, and also Nothing, after showing a message, when any exception occurs. SingleRow makes
    ''' the reader deliver at most the first matching row.
    ''' </summary>
    Public Shared Function GetSxolikoEtos(ByVal strConn As String, ByVal ID As Long) As clsSxolikoEtos
        Try
            Using conn = New OleDbConnection(strConn)
                Using command = New OleDbCommand("SELECT * FROM ΣΧΟΛΙΚΑ_ΕΤΗ WHERE ID=?", conn)
                    command.CommandType = Data.CommandType.Text
                    ' OleDb binds ? markers by position, not by name; the parameter name is only a
                    ' label, so the order of AddWithValue calls must follow the order of the ?
                    ' markers in the SQL.
                    command.Parameters.AddWithValue("ID", ID)

                    conn.Open()
                    If conn.State = Data.ConnectionState.Open Then
                        Dim reader As OleDbDataReader
                        reader = command.ExecuteReader(Data.CommandBehavior.SingleRow)

                        If (reader.Read()) Then
                            Dim sxolikoEtos As New clsSxolikoEtos
                            With sxolikoEtos
                                SetSxolikoEtosObject(sxolikoEtos, reader)
                            End With
                            Return sxolikoEtos
                        Else
                            Return Nothing
                        End If
                    End If
                End Using
            End Using
            ' Reached only when Open returned without leaving the connection in the Open state.
            Return Nothing
        Catch ex As Exception
            ' The cursor is reset before the dialog so that a wait cursor set by the caller does
            ' not stay up behind the message.
            clsWindowsTools.SetNormalCursor()
            MessageBox.Show("Σφάλμα στην εύρεση του Σχολικού Έτους με ID=" & ID.ToString & vbCrLf & ex.Message, "Εύρεση Σχολικού Έτους", MessageBoxButton.OK, MessageBoxImage.Information)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the ΠΕΡΙΓΡΑΦΗ text of one school year with caption put in front. The outcomes
    ''' differ: Nothing when no row has that ID, String.Empty when an exception was caught (after
    ''' the message), and the text otherwise. Example: caption "X: " and stored description "ABC"
    ''' give "X: ABC"; an empty caption returns "ABC" unchanged. caption must not be Nothing, since
    ''' its Length is read.
    ''' </summary>
    Public Shared Function GetSxolikoEtosPerigrafi(ByVal strConn As String, ByVal ID As Long, ByVal caption As String) As String
        Dim perigrafi As String = String.Empty
        Try
            Using conn = New OleDbConnection(strConn)
                Using command = New OleDbCommand("SELECT ΠΕΡΙΓΡΑΦΗ FROM ΣΧΟΛΙΚΑ_ΕΤΗ WHERE ID=?", conn)
                    command.CommandType = Data.CommandType.Text
                    command.Parameters.AddWithValue("ID", ID)

                    conn.Open()
                    If conn.State = Data.ConnectionState.Open Then
                        Dim reader As OleDbDataReader
                        reader = command.ExecuteReader(Data.CommandBehavior.SingleRow)

                        If (reader.Read()) Then
                            ' Item(0) is the one selected column; ToString turns a DBNull into an
                            ' empty string, so a null description with a caption yields the
                            ' caption alone.
                            perigrafi = reader.Item(0).ToString
                            If caption.Length > 0 Then
                                perigrafi = caption & perigrafi
                            End If
                        Else
                            ' Returning here leaves both Using blocks, which dispose the
                            ' connection; the explicit Close calls below are reached only on the
                            ' found path.
                            Return Nothing
                        End If

                        reader.Close()
                        conn.Close()
                    End If
                End Using
            End Using
        Catch ex As Exception
            clsWindowsTools.SetNormalCursor()
            MessageBox.Show("Σφάλμα στην εύρεση της περιγραφής του Σχολικού Έτους με ID=" & ID.ToString & vbCrLf & ex.Message, "Εύρεση της περιγραφής του Σχολικού Έτους", MessageBoxButton.OK, MessageBoxImage.Information)
        End Try
        Return perigrafi
    End Function

    ''' <summary>
    ''' Lists every school year of one school, sorted by the text of ΠΕΡΙΓΡΑΦΗ. An empty list means
    ''' no rows or a connection that never opened; Nothing means an exception was caught and a
    ''' message shown, so callers must check for both.
    ''' </summary>
    Public Shared Function GetAllSxolikaEtiOfSxoleio(ByVal strConn As String, ByVal sxoleioID As Long) As List(Of clsSxolikoEtos)
        Try
            Using conn = New OleDbConnection(strConn)
                Using command = New OleDbCommand("SELECT * FROM ΣΧΟΛΙΚΑ_ΕΤΗ WHERE ΣΧΟΛΕΙΟ_ID=? ORDER BY ΠΕΡΙΓΡΑΦΗ", conn)
                    command.CommandType = Data.CommandType.Text
                    command.Parameters.AddWithValue("ΣΧΟΛΕΙΟ_ID", sxoleioID)

                    Dim sxolikaEtiList = New List(Of clsSxolikoEtos)

                    conn.Open()
                    If conn.State = Data.ConnectionState.Open Then
                        Dim reader As OleDbDataReader
                        reader = command.ExecuteReader

                        ' Each row gets a fresh object; reusing one instance would make every list
                        ' entry the same reference holding the last row.
                        While (reader.Read)
                            Dim sxolikoEtos As New clsSxolikoEtos
                            With sxolikoEtos
                                SetSxolikoEtosObject(sxolikoEtos, reader)
                                sxolikaEtiList.Add(sxolikoEtos)
                            End With

                        End While

                        reader.Close()
                        conn.Close()
                    End If

                    Return sxolikaEtiList

                End Using
            End Using
        Catch ex As Exception
            clsWindowsTools.SetNormalCursor()
            MessageBox.Show("Σφάλμα στο διάβασμα των Σχολικών Ετών του Σχολείου" & vbCrLf & ex.Message, "Εύρεση Σχολικών Ετών", MessageBoxButton.OK, MessageBoxImage.Information)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Inserts a new row when IsNew is True, otherwise updates the row whose ID equals
    ''' sxolikoEtos.ID. A Nothing object counts as nothing to save and returns True without touching
    ''' the database. False comes only from a caught exception; the affected-row count is not read,
    ''' so an update that matches no row still returns True.
    ''' </summary>
    Public Shared Function SaveSxolikoEtos(ByVal strConn As String, ByVal sxolikoEtos As clsSxolikoEtos, ByVal IsNew As Boolean) As Boolean
        If sxolikoEtos Is Nothing Then Return True

        Try
            Using conn = New OleDbConnection(strConn)
                Dim sql As String

                ' The insert carries ΣΧΟΛΕΙΟ_ID but the update does not, so an existing year keeps
                ' its school through this method; ID is never written, only matched in the update.
                If IsNew Then
                    sql = "INSERT INTO ΣΧΟΛΙΚΑ_ΕΤΗ ( ΠΕΡΙΓΡΑΦΗ, ΣΧΟΛΕΙΟ_ID, ΕΠΙΛΕΓΜΕΝΟ, ΕΠΙΒΛΕΠΩΝ_ΚΑΘΗΓΗΤΗΣ, ΗΜΕΡΟΜΗΝΙΑ_ΕΚΛΟΓΩΝ, ΚΛΕΙΔΩΜΑ_ΑΛΛΑΓΩΝ, ΚΑΤΑΣΤΑΣΗ_ΠΡΩΤΗΣ, ΚΑΤΑΣΤΑΣΗ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ, ΚΑΤΑΣΤΑΣΗ_ΚΛΗΡΩΣΗΣ)" & _
                          "    VALUES (?,?,?,?,?,?,?,?,?)"
                Else
                    sql = "UPDATE ΣΧΟΛΙΚΑ_ΕΤΗ SET ΠΕΡΙΓΡΑΦΗ = ?, ΕΠΙΛΕΓΜΕΝΟ=?,ΕΠΙΒΛΕΠΩΝ_ΚΑΘΗΓΗΤΗΣ=?, ΗΜΕΡΟΜΗΝΙΑ_ΕΚΛΟΓΩΝ=?, ΚΛΕΙΔΩΜΑ_ΑΛΛΑΓΩΝ=?, ΚΑΤΑΣΤΑΣΗ_ΠΡΩΤΗΣ=?, ΚΑΤΑΣΤΑΣΗ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ=?, ΚΑΤΑΣΤΑΣΗ_ΚΛΗΡΩΣΗΣ=?" & _
                          "   WHERE ID=?"
                End If

                Using command = New OleDbCommand(sql, conn)
                    With command
                        .CommandType = Data.CommandType.Text

                        ' Parameters are positional. ΠΕΡΙΓΡΑΦΗ comes first in both statements,
                        ' ΣΧΟΛΕΙΟ_ID second only for the insert, and then the seven shared columns
                        ' in the order both SQL texts list them. ID comes last, only for the
                        ' update, to fill its WHERE marker. Adding, removing or reordering a
                        ' column means changing both SQL texts and this list in step.
                        .Parameters.AddWithValue("ΠΕΡΙΓΡΑΦΗ", sxolikoEtos.Perigrafi)
                        If IsNew Then
                            .Parameters.AddWithValue("ΣΧΟΛΕΙΟ_ID", sxolikoEtos.SxoleioID)
                        End If
                        .Parameters.AddWithValue("ΕΠΙΛΕΓΜΕΝΟ", sxolikoEtos.Epilegmeno)
                        .Parameters.AddWithValue("ΕΠΙΒΛΕΠΩΝ_ΚΑΘΗΓΗΤΗΣ", sxolikoEtos.EpivleponKathigitis)
                        ' A missing election date is written as DBNull; the non-null value is
                        ' boxed to Object so both branches of If share one type.
                        .Parameters.AddWithValue("ΗΜΕΡΟΜΗΝΙΑ_ΕΚΛΟΓΩΝ", If(sxolikoEtos.HmeromhniaEklogon Is Nothing, DBNull.Value, CType(sxolikoEtos.HmeromhniaEklogon, Object)))
                        .Parameters.AddWithValue("ΚΛΕΙΔΩΜΑ_ΑΛΛΑΓΩΝ", sxolikoEtos.KleidomaAllagon)
                        .Parameters.AddWithValue("ΚΑΤΑΣΤΑΣΗ_ΠΡΩΤΗΣ", sxolikoEtos.StatusPsifoforiaFirst)
                        .Parameters.AddWithValue("ΚΑΤΑΣΤΑΣΗ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ", sxolikoEtos.StatusPsifoforiaRepeated)
                        .Parameters.AddWithValue("ΚΑΤΑΣΤΑΣΗ_ΚΛΗΡΩΣΗΣ", sxolikoEtos.StatusKlirosi)

                        ' Single-line If: ID is added only for the update, to match its trailing
                        ' WHERE ID=? marker.
                        If Not IsNew Then .Parameters.AddWithValue("ID", sxolikoEtos.ID)

                        conn.Open()
                        If conn.State = Data.ConnectionState.Open Then
                            .ExecuteNonQuery()
                            conn.Close()
                        End If

                    End With
                End Using
            End Using
            Return True
        Catch ex As Exception
            clsWindowsTools.SetNormalCursor()
            MessageBox.Show("Σφάλμα στην αποθήκευση των αλλαγών." & vbCrLf & ex.Message, "Αποθήκευση στοιχείων Σχολικού Έτους", MessageBoxButton.OK, MessageBoxImage.Information)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Opens its own connection and transaction around the delete overload that takes a
    ''' transaction. It commits when that overload reports success and rolls back otherwise, and
    ''' then shows a message and returns False. The wait cursor is set here and reset on both exit
    ''' paths.
    ''' </summary>
    Public Shared Function DeleteSxolikoEtos(ByVal strConn As String, ByVal ID As Long) As Boolean
        clsWindowsTools.SetWaitCursor()
        ' transaction starts as Nothing so the Rollback in the Catch can still be attempted when
        ' the failure came before BeginTransaction; the empty Catch around it absorbs the error
        ' that attempt then raises.
        Dim transaction As OleDbTransaction = Nothing
        Dim deleted As Boolean = False
        Try
            Using conn = New OleDbConnection(strConn)
                conn.Open()
                If conn.State = ConnectionState.Open Then
                    ' One transaction spans every table the overload clears, so the year and its
                    ' dependent rows go together or not at all.
                    transaction = conn.BeginTransaction
                    If DeleteSxolikoEtos(conn, transaction, ID) Then
                        transaction.Commit()
                        deleted = True
                    Else
                        ' The overload swallows its own errors and returns False, so this rollback
                        ' is the only undo of the deletes it had already run.
                        transaction.Rollback()
                    End If
                End If
                conn.Close()
            End Using
            clsWindowsTools.SetNormalCursor()
            ' This message covers a False result without an exception: either the overload failed
            ' inside its own Try, or the connection did not open.
            If Not deleted Then MessageBox.Show("Σφάλμα στη διαγραφή του Σχολικού Έτους.", "Διαγραφή Σχολικού Έτους", MessageBoxButton.OK, MessageBoxImage.Information)
            Return deleted
        Catch ex As Exception
            clsWindowsTools.SetNormalCursor()
            MessageBox.Show("Σφάλμα στη διαγραφή του Σχολικού Έτους." & vbCrLf & ex.Message, "Διαγραφή Σχολικού Έτους", MessageBoxButton.OK, MessageBoxImage.Information)
            Try
                transaction.Rollback()
            Catch

            End Try
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes a school year, and every row of the listed per-year tables with ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID =
    ''' ID, through the caller's connection and transaction. It neither commits nor rolls back; the
    ''' caller does, as the strConn overload above shows. An exception stops the sequence at that
    ''' statement and returns False with no message, and earlier deletes stay pending until the
    ''' caller rolls back. Tables with no matching rows still count as success.
    ''' </summary>
    Public Shared Function DeleteSxolikoEtos(ByVal conn As OleDbConnection, ByVal transaction As OleDbTransaction, ByVal ID As Long) As Boolean
        Try
            Dim command As OleDbCommand

            command = conn.CreateCommand
            With command
                .CommandText = "DELETE FROM ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=?"
                .CommandType = Data.CommandType.Text
                .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", ID)
                ' Each command must be given the transaction; ADO.NET refuses to run a command on
                ' a connection with a pending local transaction unless its Transaction property is
                ' set to it.
                .Transaction = transaction
                .ExecuteNonQuery()
            End With

            command = conn.CreateCommand
            With command
                .CommandText = "DELETE FROM ΑΠΟΤΕΛΕΣΜΑ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=?"
                .CommandType = Data.CommandType.Text
                .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", ID)
                .Transaction = transaction
                .ExecuteNonQuery()
            End With

            command = conn.CreateCommand
            With command
                .CommandText = "DELETE FROM ΑΠΟΤΕΛΕΣΜΑ_ΠΡΩΤΗΣ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=?"
                .CommandType = Data.CommandType.Text
                .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", ID)
                .Transaction = transaction
                .ExecuteNonQuery()
            End With

            command = conn.CreateCommand
            With command
                .CommandText = "DELETE FROM ΨΗΦΟΔΕΛΤΙΑ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=?"
                .CommandType = Data.CommandType.Text
                .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", ID)
                .Transaction = transaction
                .ExecuteNonQuery()
            End With

            command = conn.CreateCommand
            With command
                .CommandText = "DELETE FROM ΨΗΦΟΔΕΛΤΙΑ_ΠΡΩΤΗΣ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=?"
                .CommandType = Data.CommandType.Text
                .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", ID)
                .Transaction = transaction
                .ExecuteNonQuery()
            End With

            command = conn.CreateCommand
            With command
                .CommandText = "DELETE FROM ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=?"
                .CommandType = Data.CommandType.Text
                .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", ID)
                .Transaction = transaction
                .ExecuteNonQuery()
            End With

            command = conn.CreateCommand
            With command
                .CommandText = "DELETE FROM ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=?"
                .CommandType = Data.CommandType.Text
                .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", ID)
                .Transaction = transaction
                .ExecuteNonQuery()
            End With

            command = conn.CreateCommand
            With command
                .CommandText = "DELETE FROM ΕΦΟΡΕΥΤΙΚΗ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=?"
                .CommandType = Data.CommandType.Text
                .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", ID)
                .Transaction = transaction
                .ExecuteNonQuery()
            End With

            ' The statistics, the runoff minutes, the draw and the voter codes of the year go too.
            For Each table In {"ΣΤΑΤΙΣΤΙΚΑ_ΠΡΩΤΗΣ", "ΣΤΑΤΙΣΤΙΚΑ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ", "ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ", "ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ_ΚΛΗΡΩΣΗ", "ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ_ΚΛΗΡΩΣΗ", "ΚΩΔΙΚΟΙ_ΨΗΦΟΦΟΡΩΝ"}
                command = conn.CreateCommand
                With command
                    ' Only the fixed table names from the array are joined into the SQL text; the
                    ' year ID still goes through the ? parameter.
                    .CommandText = "DELETE FROM " & table & " WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=?"
                    .CommandType = Data.CommandType.Text
                    .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", ID)
                    .Transaction = transaction
                    .ExecuteNonQuery()
                End With
            Next

            command = conn.CreateCommand
            With command
                ' The ΣΧΟΛΙΚΑ_ΕΤΗ row goes last, after every table that refers to it through
                ' ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID, and it is matched on its own ID column.
                .CommandText = "DELETE FROM ΣΧΟΛΙΚΑ_ΕΤΗ WHERE ID=?"
                .CommandType = Data.CommandType.Text
                .Parameters.AddWithValue("ID", ID)
                .Transaction = transaction
                .ExecuteNonQuery()
            End With

            Return True
        Catch
            Return False
        End Try
    End Function

#Region " Επιλεγμένο Σχολικό Έτος "

    ''' <summary>
    ''' Returns the school's year whose ΕΠΙΛΕΓΜΕΝΟ flag is TRUE. With SingleRow only the first
    ''' matching row is read, so if more than one year were flagged, the provider's row order
    ''' decides which one comes back. No match, an unopened connection and any exception all return
    ''' Nothing; unlike most methods here, no message is shown on error.
    ''' </summary>
    Public Shared Function GetEpilegmenoSxolikoEtos(ByVal strConn As String, ByVal sxoleioID As Long) As clsSxolikoEtos
        Try
            Using conn = New OleDbConnection(strConn)
                Dim sql As String = "SELECT * FROM ΣΧΟΛΙΚΑ_ΕΤΗ WHERE ΣΧΟΛΕΙΟ_ID=? AND ΕΠΙΛΕΓΜΕΝΟ=TRUE"

                Using command = New OleDbCommand(sql, conn)
                    With command
                        .CommandType = Data.CommandType.Text
                        .Parameters.AddWithValue("ΣΧΟΛΕΙΟ_ID", sxoleioID)

                        conn.Open()
                        If conn.State = Data.ConnectionState.Open Then
                            Dim reader As OleDbDataReader
                            reader = .ExecuteReader(Data.CommandBehavior.SingleRow)

                            If (reader.Read()) Then
                                Dim sxolikoEtos As New clsSxolikoEtos
                                With sxolikoEtos
                                    SetSxolikoEtosObject(sxolikoEtos, reader)
                                End With
                                Return sxolikoEtos
                            Else
                                Return Nothing
                            End If
                        End If

                    End With
                End Using
            End Using
            Return Nothing
        Catch ex As Exception
            clsWindowsTools.SetNormalCursor()
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Moves the selected flag from one year to another inside one transaction, so the clear and
    ''' the set are committed together or not at all. Passing -1 as the old ID skips the clear, for
    ''' a school with no selected year yet. If both IDs are equal, the row ends up TRUE because the
    ''' set runs after the clear.
    ''' </summary>
    Public Shared Function SetEpilegmenoSxolikoEtos(ByVal strConn As String, ByVal sxolikoEtosOLDEpilegmenoID As Long, ByVal sxolikoEtosNewEpilegmenoID As Long) As Boolean
        Dim transaction As OleDbTransaction = Nothing
        Try
            Using conn = New OleDbConnection(strConn)
                Dim sqlOLD As String = "UPDATE ΣΧΟΛΙΚΑ_ΕΤΗ SET ΕΠΙΛΕΓΜΕΝΟ = FALSE WHERE ID=?"
                Dim sqlNew As String = "UPDATE ΣΧΟΛΙΚΑ_ΕΤΗ SET ΕΠΙΛΕΓΜΕΝΟ = TRUE WHERE ID=?"

                conn.Open()
                If conn.State = Data.ConnectionState.Open Then
                    transaction = conn.BeginTransaction

                    Dim commandOLD As OleDbCommand = conn.CreateCommand
                    If sxolikoEtosOLDEpilegmenoID <> -1 Then
                        With commandOLD
                            .CommandText = sqlOLD
                            .CommandType = Data.CommandType.Text
                            .Transaction = transaction
                            .Parameters.AddWithValue("ID", sxolikoEtosOLDEpilegmenoID)
                            .ExecuteNonQuery()
                        End With
                    End If

                    Dim commandNew As OleDbCommand = conn.CreateCommand
                    With commandNew
                        .CommandText = sqlNew
                        .CommandType = Data.CommandType.Text
                        .Transaction = transaction
                        .Parameters.AddWithValue("ID", sxolikoEtosNewEpilegmenoID)
                        .ExecuteNonQuery()
                    End With

                    ' The commit comes only after both updates succeeded; an exception in either
                    ' one jumps to the Catch, which rolls back.
                    transaction.Commit()

                    commandOLD = Nothing
                    commandNew = Nothing
                End If

                conn.Close()

            End Using

            ' True is also returned when the connection did not open and nothing was changed.
            Return True
        Catch ex As Exception
            clsWindowsTools.SetNormalCursor()
            MessageBox.Show("Σφάλμα στην αλλαγή του επιλεγμένου Σχολικού Έτους" & vbCrLf & ex.Message, "Αλλαγή επιλεγμένου Σχολικού Έτους", MessageBoxButton.OK, MessageBoxImage.Information)
            Try
                transaction.Rollback()
            Catch

            End Try
            Return False
        End Try

    End Function

#End Region

#Region " Διαγραφή Ψηφοφοριών "

    ''' <summary>
    ''' Clears the first vote of a school year. Its ballots, result and committee minutes are always
    ''' deleted; committee members and first-vote candidates only when the matching flags are set.
    ''' Then the whole runoff is cleared through DeleteRepeatedPsifoforia, with its candidates
    ''' included. All of this runs in one transaction whose commit happens inside that overload, so
    ''' the first-vote deletes are committed only if the runoff deletes succeed too. result stays
    ''' False if the connection never opened.
    ''' </summary>
    Public Shared Function DeleteFirstPsifoforia(ByVal strConn As String, ByVal sxolikoEtosID As Long, ByVal DeleteMeliEforeftiki As Boolean, ByVal DeleteYpopsifioi As Boolean) As Boolean
        Dim result As Boolean = False
        Dim transaction As OleDbTransaction = Nothing

        Try
            Using conn = New OleDbConnection(strConn)
                conn.Open()
                If conn.State = Data.ConnectionState.Open Then
                    transaction = conn.BeginTransaction

                    Dim commandPsifodeltia As OleDbCommand = conn.CreateCommand
                    With commandPsifodeltia
                        .CommandText = "DELETE FROM ΨΗΦΟΔΕΛΤΙΑ_ΠΡΩΤΗΣ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=?"
                        .CommandType = Data.CommandType.Text
                        .Transaction = transaction

                        .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)

                        .ExecuteNonQuery()
                    End With

                    Dim commandApotelesma As OleDbCommand = conn.CreateCommand
                    With commandApotelesma
                        .CommandText = "DELETE FROM ΑΠΟΤΕΛΕΣΜΑ_ΠΡΩΤΗΣ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=?"
                        .CommandType = Data.CommandType.Text
                        .Transaction = transaction

                        .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)

                        .ExecuteNonQuery()
                    End With

                    Dim commandPraktikoEforeftikis As OleDbCommand = conn.CreateCommand
                    With commandPraktikoEforeftikis
                        .CommandText = "DELETE FROM ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=?"
                        .CommandType = Data.CommandType.Text
                        .Transaction = transaction

                        .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)

                        .ExecuteNonQuery()
                    End With

                    ' Without this flag the committee rows are kept, although their minutes were
                    ' deleted above.
                    If DeleteMeliEforeftiki Then
                        Dim commandMelosEforeftikis As OleDbCommand = conn.CreateCommand
                        With commandMelosEforeftikis
                            .CommandText = "DELETE FROM ΕΦΟΡΕΥΤΙΚΗ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=?"
                            .CommandType = Data.CommandType.Text
                            .Transaction = transaction

                            .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)

                            .ExecuteNonQuery()
                        End With
                    End If

                    If DeleteYpopsifioi Then
                        Dim commandYpopsifioiPrwths As OleDbCommand = conn.CreateCommand
                        With commandYpopsifioiPrwths
                            .CommandText = "DELETE FROM ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=?"
                            .CommandType = Data.CommandType.Text
                            .Transaction = transaction

                            .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)

                            .ExecuteNonQuery()
                        End With
                    End If

                    ' deleteYpopsifioi is passed as True whatever DeleteYpopsifioi holds, so
                    ' runoff candidates are removed even when first-vote candidates are kept. The
                    ' overload commits the shared transaction on success. On failure it rolls
                    ' back, shows its own message and returns False, so no exception reaches the
                    ' Catch below.
                    result = DeleteRepeatedPsifoforia(conn, transaction, sxolikoEtosID, True)

                    commandPsifodeltia = Nothing
                    commandApotelesma = Nothing
                    commandPraktikoEforeftikis = Nothing

                End If

                conn.Close()

            End Using

            Return result
        Catch ex As Exception
            clsWindowsTools.SetNormalCursor()
            MessageBox.Show("Σφάλμα στη διαγραφή της Πρώτης ψηφοφορίας." & vbCrLf & ex.Message, "Διαγραφή Πρώτης ψηφοφορίας", MessageBoxButton.OK, MessageBoxImage.Information)
            Try
                transaction.Rollback()
            Catch

            End Try
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Opens a connection and a transaction and hands both to the overload below, which does the
    ''' deletes, the commit and, on its own errors, the rollback and message. This method's Catch
    ''' covers failures in opening the connection or beginning the transaction.
    ''' </summary>
    Public Shared Function DeleteRepeatedPsifoforia(ByVal strConn As String, ByVal sxolikoEtosID As Long, ByVal DeleteYpopsifioi As Boolean) As Boolean
        Dim result As Boolean = False
        Dim transaction As OleDbTransaction = Nothing

        Try
            Using conn = New OleDbConnection(strConn)
                conn.Open()
                If conn.State = Data.ConnectionState.Open Then
                    transaction = conn.BeginTransaction

                    result = DeleteRepeatedPsifoforia(conn, transaction, sxolikoEtosID, DeleteYpopsifioi)

                End If

                conn.Close()

            End Using

            Return result
        Catch ex As Exception
            clsWindowsTools.SetNormalCursor()
            MessageBox.Show("Σφάλμα στη διαγραφή της Επαναληπτικής ψηφοφορίας." & vbCrLf & ex.Message, "Διαγραφή Επαναληπτικής ψηφοφορίας", MessageBoxButton.OK, MessageBoxImage.Information)
            Try
                transaction.Rollback()
            Catch

            End Try
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes the runoff data of one school year through the caller's connection: ballots, result,
    ''' statistics, committee minutes, draw candidates and draw minutes, plus runoff candidates when
    ''' deleteYpopsifioi is True. Unlike DeleteSxolikoEtos(conn, transaction, ID), this overload
    ''' commits the given transaction itself, including any statements the caller ran in it earlier.
    ''' On error it rolls back and shows a message, so callers must not commit or roll back the same
    ''' transaction afterwards.
    ''' </summary>
    Public Shared Function DeleteRepeatedPsifoforia(ByVal conn As OleDbConnection, ByVal transaction As OleDbTransaction, ByVal sxolikoEtosID As Long, ByVal deleteYpopsifioi As Boolean) As Boolean
        Try

            Dim commandPsifodeltia As OleDbCommand = conn.CreateCommand
            With commandPsifodeltia
                .CommandText = "DELETE FROM ΨΗΦΟΔΕΛΤΙΑ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=?"
                .CommandType = Data.CommandType.Text
                .Transaction = transaction

                .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)

                .ExecuteNonQuery()
            End With

            Dim commandApotelesma As OleDbCommand = conn.CreateCommand
            With commandApotelesma
                .CommandText = "DELETE FROM ΑΠΟΤΕΛΕΣΜΑ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=?"
                .CommandType = Data.CommandType.Text
                .Transaction = transaction

                .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)

                .ExecuteNonQuery()
            End With

            Dim commandStatistika As OleDbCommand = conn.CreateCommand
            With commandStatistika
                .CommandText = "DELETE FROM ΣΤΑΤΙΣΤΙΚΑ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=?"
                .CommandType = Data.CommandType.Text
                .Transaction = transaction

                .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)

                .ExecuteNonQuery()
            End With

            Dim commandPraktikoEforeftikis As OleDbCommand = conn.CreateCommand
            With commandPraktikoEforeftikis
                .CommandText = "DELETE FROM ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=?"
                .CommandType = Data.CommandType.Text
                .Transaction = transaction

                .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)

                .ExecuteNonQuery()
            End With

            Dim commandYpopsifioiRepeated As OleDbCommand = conn.CreateCommand
            If deleteYpopsifioi Then
                With commandYpopsifioiRepeated
                    .CommandText = "DELETE FROM ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=?"
                    .CommandType = Data.CommandType.Text
                    .Transaction = transaction

                    .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)

                    .ExecuteNonQuery()
                End With
            End If

            ' The draw candidates are deleted outright here, whereas DeleteKlirosi only resets
            ' their ΚΛΗΡΩΘΗΚΕ flag.
            Dim commandYpopsifiosKlirosi As OleDbCommand = conn.CreateCommand
            With commandYpopsifiosKlirosi
                .CommandText = "DELETE FROM ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ_ΚΛΗΡΩΣΗ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=?"
                .CommandType = Data.CommandType.Text
                .Transaction = transaction

                .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)

                .ExecuteNonQuery()
            End With

            Dim commandPraktikoEforeftikisKlirosi As OleDbCommand = conn.CreateCommand
            With commandPraktikoEforeftikisKlirosi
                .CommandText = "DELETE FROM ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ_ΚΛΗΡΩΣΗ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=?"
                .CommandType = Data.CommandType.Text
                .Transaction = transaction

                .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)

                .ExecuteNonQuery()
            End With

            ' This commit ends the caller's transaction; when called from DeleteFirstPsifoforia it
            ' also commits the first-vote deletes made before the call.
            transaction.Commit()

            commandPsifodeltia = Nothing
            commandApotelesma = Nothing
            commandStatistika = Nothing
            commandPraktikoEforeftikis = Nothing
            commandYpopsifioiRepeated = Nothing
            commandYpopsifiosKlirosi = Nothing
            commandPraktikoEforeftikisKlirosi = Nothing

            Return True
        Catch ex As Exception
            clsWindowsTools.SetNormalCursor()
            MessageBox.Show("Σφάλμα στη διαγραφή της Επαναληπτικής ψηφοφορίας." & vbCrLf & ex.Message, "Διαγραφή Επαναληπτικής ψηφοφορίας", MessageBoxButton.OK, MessageBoxImage.Information)
            Try
                transaction.Rollback()
            Catch

            End Try
            Return False
        End Try
    End Function

#End Region

#Region " ΚΛΗΡΩΣΗ "

    ''' <summary>
    ''' Undoes a draw without removing its candidates. Every draw candidate row of the year gets
    ''' ΚΛΗΡΩΘΗΚΕ = FALSE, and the draw minutes are deleted, both in one transaction. The year's
    ''' ΚΑΤΑΣΤΑΣΗ_ΚΛΗΡΩΣΗΣ column is not changed here; SetStatusKlirosi writes it separately. True
    ''' is also returned when the connection did not open.
    ''' </summary>
    Public Shared Function DeleteKlirosi(ByVal strConn As String, ByVal sxolikoEtosID As Long) As Boolean
        Dim transaction As OleDbTransaction = Nothing
        Try
            Using conn = New OleDbConnection(strConn)
                conn.Open()
                If conn.State = Data.ConnectionState.Open Then
                    transaction = conn.BeginTransaction

                    Dim commandYpopsifiosKlirosi As OleDbCommand = conn.CreateCommand
                    With commandYpopsifiosKlirosi
                        .CommandText = "UPDATE ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ_ΚΛΗΡΩΣΗ " & _
                                       "  SET ΚΛΗΡΩΘΗΚΕ=FALSE " & _
                                       "  WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=?"
                        .CommandType = Data.CommandType.Text
                        .Transaction = transaction

                        .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)

                        .ExecuteNonQuery()
                    End With

                    Dim commandPraktikoEforeftikisKlirosi As OleDbCommand = conn.CreateCommand
                    With commandPraktikoEforeftikisKlirosi
                        .CommandText = "DELETE FROM ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ_ΚΛΗΡΩΣΗ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=?"
                        .CommandType = Data.CommandType.Text
                        .Transaction = transaction

                        .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)

                        .ExecuteNonQuery()
                    End With

                    transaction.Commit()

                    commandYpopsifiosKlirosi = Nothing
                    commandPraktikoEforeftikisKlirosi = Nothing

                End If

                conn.Close()

            End Using
            Return True
        Catch ex As Exception
            clsWindowsTools.SetNormalCursor()
            MessageBox.Show("Σφάλμα στη διαγραφή των δεδομένων της Κλήρωσης." & vbCrLf & ex.Message, "Διαγραφή της Κλήρωσης", MessageBoxButton.OK, MessageBoxImage.Information)
            Try
                transaction.Rollback()
            Catch

            End Try
            Return False
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Tells whether the school already has a year with this exact ΠΕΡΙΓΡΑΦΗ. A COUNT(*) of 2 gives
    ''' nRows 2 and True; 0 gives False. Any exception also yields False with no message, so a
    ''' database failure looks the same as no match.
    ''' </summary>
    Public Shared Function ExistsSxolikoEtos(ByVal strConn As String, ByVal sxoleioID As Long, ByVal strPerigrafi As String) As Boolean
        Dim result As Boolean = False
        Dim nRows As Integer = 0

        Try
            Using conn = New OleDbConnection(strConn)
                ' ΠΕΡΙΓΡΑΦΗ is added before ΣΧΟΛΕΙΟ_ID to match the order of the two ? markers in
                ' the WHERE clause.
                Using command = New OleDbCommand("SELECT COUNT(*) FROM ΣΧΟΛΙΚΑ_ΕΤΗ WHERE ΠΕΡΙΓΡΑΦΗ=? and ΣΧΟΛΕΙΟ_ID=?", conn)
                    command.CommandType = Data.CommandType.Text
                    command.Parameters.AddWithValue("ΠΕΡΙΓΡΑΦΗ", strPerigrafi)
                    command.Parameters.AddWithValue("ΣΧΟΛΕΙΟ_ID", sxoleioID)

                    conn.Open()

                    If conn.State = Data.ConnectionState.Open Then
                        ' ExecuteScalar returns the count as Object; Option Strict requires the
                        ' explicit CInt.
                        nRows = CInt(command.ExecuteScalar)
                        If nRows > 0 Then result = True
                    End If

                    conn.Close()

                End Using
            End Using
            Return result
        Catch ex As Exception
            Return False
        End Try
    End Function

#Region " Copy Sxoliko etos object "

    ''' <summary>
    ''' Builds a new clsSxolikoEtos carrying the same ten property values, so the copy can be edited
    ''' without changing the original object. These are the same ten properties that
    ''' SetSxolikoEtosObject fills and SaveSxolikoEtos writes, so a new property needs a line in all
    ''' three places. The ByRef parameter is only read. A Nothing input, or any exception raised by
    ''' a property, returns Nothing.
    ''' </summary>
    Public Shared Function CopyFrom(ByRef sxolikoEtosFrom As clsSxolikoEtos) As clsSxolikoEtos
        Try
            If sxolikoEtosFrom Is Nothing Then
                Return Nothing
            Else
                Dim sxolikoEtos As New clsSxolikoEtos
                With sxolikoEtosFrom
                    sxolikoEtos.ID = .ID
                    sxolikoEtos.SxoleioID = .SxoleioID
                    sxolikoEtos.Perigrafi = .Perigrafi
                    sxolikoEtos.Epilegmeno = .Epilegmeno
                    sxolikoEtos.EpivleponKathigitis = .EpivleponKathigitis
                    sxolikoEtos.HmeromhniaEklogon = .HmeromhniaEklogon
                    sxolikoEtos.KleidomaAllagon = .KleidomaAllagon
                    sxolikoEtos.StatusPsifoforiaFirst = .StatusPsifoforiaFirst
                    sxolikoEtos.StatusPsifoforiaRepeated = .StatusPsifoforiaRepeated
                    sxolikoEtos.StatusKlirosi = .StatusKlirosi

                End With

                Return sxolikoEtos
            End If
        Catch
            Return Nothing
        End Try
    End Function

#End Region

#Region " Status Psifoforia "

    ''' <summary>
    ''' Display labels for the first-vote status: three entries in a fixed order. A new list is
    ''' built on each call, so a caller may change its copy freely.
    ''' </summary>
    Public Shared Function GetStatusPsifoforiaList() As List(Of String)
        Dim statusPsifoforiaList As New List(Of String)
        statusPsifoforiaList.AddRange(New String() {"Εκκρεμής", _
                                                    "Ολοκληρώθηκε", _
                                                    "Κλειδωμένη"})
        Return statusPsifoforiaList
    End Function

    ''' <summary>
    ''' The same labels as the first-vote list with one extra entry at the front, four in all; the
    ''' draw list below holds the same four labels.
    ''' </summary>
    Public Shared Function GetStatusPsifoforiaRepeatedList() As List(Of String)
        Dim statusPsifoforiaList As New List(Of String)
        statusPsifoforiaList.AddRange(New String() {"Δεν απαιτείται", _
                                                    "Εκκρεμής", _
                                                    "Ολοκληρώθηκε", _
                                                    "Κλειδωμένη"})
        Return statusPsifoforiaList
    End Function

    Public Shared Function GetStatusKlirosiList() As List(Of String)
        Dim statusKlirosiList As New List(Of String)
        statusKlirosiList.AddRange(New String() {"Δεν απαιτείται", _
                                                    "Εκκρεμής", _
                                                    "Ολοκληρώθηκε", _
                                                    "Κλειδωμένη"})
        Return statusKlirosiList
    End Function

    ''' <summary>
    ''' Reads only the runoff status of one year. The result starts as -1 cast to the enum and stays
    ''' -1 when no row matches, the connection does not open or an exception is caught. Callers can
    ''' therefore test for -1 to tell a failed read from a stored value. No message is shown on
    ''' error.
    ''' </summary>
    Public Shared Function GetStatusPsifoforiaRepeated(ByVal strConn As String, ByVal sxolikoEtosID As Long) As clsSxolikoEtos.StatusPsifoforiaRepeatedEnum
        Dim statusPsifoforiaRepeated As clsSxolikoEtos.StatusPsifoforiaRepeatedEnum = CType(-1, clsSxolikoEtos.StatusPsifoforiaRepeatedEnum)

        Try
            Using conn = New OleDbConnection(strConn)
                Dim sql As String = "SELECT ΚΑΤΑΣΤΑΣΗ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ FROM ΣΧΟΛΙΚΑ_ΕΤΗ WHERE ID=?"
                Using command = New OleDbCommand(sql, conn)
                    With command
                        .CommandType = Data.CommandType.Text
                        .Parameters.AddWithValue("ID", sxolikoEtosID)
                        conn.Open()
                        If conn.State = Data.ConnectionState.Open Then
                            Dim reader As OleDbDataReader
                            reader = .ExecuteReader(Data.CommandBehavior.SingleRow)

                            If (reader.Read()) Then
                                statusPsifoforiaRepeated = CType(clsDataTools.GetDBValueByte(reader("ΚΑΤΑΣΤΑΣΗ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ")), clsSxolikoEtos.StatusPsifoforiaRepeatedEnum)
                            End If

                            reader.Close()
                            conn.Close()
                        End If

                    End With
                End Using
            End Using
            Return statusPsifoforiaRepeated
        Catch ex As Exception
            clsWindowsTools.SetNormalCursor()
            Return statusPsifoforiaRepeated
        End Try
    End Function

    ''' <summary>
    ''' Sets one status column of a year to Completed. When psifoforiaType equals "First",
    ''' ΚΑΤΑΣΤΑΣΗ_ΠΡΩΤΗΣ is updated; any other string, Nothing included, updates
    ''' ΚΑΤΑΣΤΑΣΗ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ. An ID of -1 returns False before any connection is made.
    ''' </summary>
    Public Shared Function SetStatusPsifoforiaToCompleted(ByVal strConn As String, ByVal sxolikoEtosID As Long, psifoforiaType As String) As Boolean
        If sxolikoEtosID = -1 Then Return False

        Try
            Using conn = New OleDbConnection(strConn)
                Using command = conn.CreateCommand
                    With command
                        .CommandType = System.Data.CommandType.Text
                        If psifoforiaType = "First" Then
                            .CommandText = "UPDATE ΣΧΟΛΙΚΑ_ΕΤΗ " & _
                                           "SET ΚΑΤΑΣΤΑΣΗ_ΠΡΩΤΗΣ=?  " & _
                                           "WHERE ID=?"
                            ' Each branch adds its status parameter before ID, so the two ?
                            ' markers are filled in order: status first, then the WHERE key.
                            .Parameters.AddWithValue("ΚΑΤΑΣΤΑΣΗ_ΠΡΩΤΗΣ", clsSxolikoEtos.StatusPsifoforiaEnum.Completed)
                        Else
                            .CommandText = "UPDATE ΣΧΟΛΙΚΑ_ΕΤΗ " & _
                                           "SET ΚΑΤΑΣΤΑΣΗ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ=?  " & _
                                           "WHERE ID=?"
                            .Parameters.AddWithValue("ΚΑΤΑΣΤΑΣΗ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ", clsSxolikoEtos.StatusPsifoforiaRepeatedEnum.Completed)
                        End If
                        .Parameters.AddWithValue("ID", sxolikoEtosID)

                        conn.Open()
                        If conn.State = ConnectionState.Open Then
                            .ExecuteNonQuery()
                            conn.Close()
                        End If

                    End With
                End Using
            End Using

            Return True
        Catch ex As Exception
            clsWindowsTools.SetNormalCursor()
            MessageBox.Show("Σφάλμα στην αποθήκευση της κατάστασης της Ψηφοφορίας." & vbCrLf & ex.Message, "Αποθήκευση κατάστασης ψηφοφορίας", MessageBoxButton.OK, MessageBoxImage.Information)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes any runoff status value, whereas SetStatusPsifoforiaToCompleted writes only
    ''' Completed. An ID of -1 returns False at once; otherwise the result is True unless an
    ''' exception is caught.
    ''' </summary>
    Public Shared Function SetStatusPsifoforiaRepeated(ByVal strConn As String, ByVal sxolikoEtosID As Long, newStatus As clsSxolikoEtos.StatusPsifoforiaRepeatedEnum) As Boolean
        If sxolikoEtosID = -1 Then Return False

        Try

            Using conn = New OleDbConnection(strConn)
                Using command = conn.CreateCommand
                    With command
                        .CommandType = System.Data.CommandType.Text
                        .CommandText = "UPDATE ΣΧΟΛΙΚΑ_ΕΤΗ " & _
                                           "SET ΚΑΤΑΣΤΑΣΗ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ=?  " & _
                                           "WHERE ID=?"
                        .Parameters.AddWithValue("ΚΑΤΑΣΤΑΣΗ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ", newStatus)

                        .Parameters.AddWithValue("ID", sxolikoEtosID)

                        conn.Open()
                        If conn.State = ConnectionState.Open Then
                            .ExecuteNonQuery()
                            conn.Close()
                        End If

                    End With
                End Using
            End Using

            Return True
        Catch ex As Exception
            clsWindowsTools.SetNormalCursor()
            MessageBox.Show("Σφάλμα στην αποθήκευση της κατάστασης της Ψηφοφορίας Επαναληπτικής." & vbCrLf & ex.Message, "Αποθήκευση κατάστασης ψηφοφορίας Επαναληπτικής", MessageBoxButton.OK, MessageBoxImage.Information)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Follows the same pattern as SetStatusPsifoforiaRepeated, for ΚΑΤΑΣΤΑΣΗ_ΚΛΗΡΩΣΗΣ.
    ''' DeleteKlirosi does not touch this column, so clearing a draw and resetting its status take
    ''' two separate calls.
    ''' </summary>
    Public Shared Function SetStatusKlirosi(ByVal strConn As String, ByVal sxolikoEtosID As Long, newStatus As clsSxolikoEtos.StatusKlirosiEnum) As Boolean
        If sxolikoEtosID = -1 Then Return False

        Try

            Using conn = New OleDbConnection(strConn)
                Using command = conn.CreateCommand
                    With command
                        .CommandType = System.Data.CommandType.Text
                        .CommandText = "UPDATE ΣΧΟΛΙΚΑ_ΕΤΗ " & _
                                           "SET ΚΑΤΑΣΤΑΣΗ_ΚΛΗΡΩΣΗΣ=?  " & _
                                           "WHERE ID=?"
                        .Parameters.AddWithValue("ΚΑΤΑΣΤΑΣΗ_ΚΛΗΡΩΣΗΣ", newStatus)

                        .Parameters.AddWithValue("ID", sxolikoEtosID)

                        conn.Open()
                        If conn.State = ConnectionState.Open Then
                            .ExecuteNonQuery()
                            conn.Close()
                        End If

                    End With
                End Using
            End Using

            Return True
        Catch ex As Exception
            clsWindowsTools.SetNormalCursor()
            MessageBox.Show("Σφάλμα στην αποθήκευση της κατάστασης της Κλήρωσης." & vbCrLf & ex.Message, "Αποθήκευση κατάστασης Κλήρωσης", MessageBoxButton.OK, MessageBoxImage.Information)
            Return False
        End Try
    End Function

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Copies the reader's current row into sxolikoEtos, looking up each column by name. Any SELECT
    ''' that feeds it must return all ten columns used here; a missing one throws and lands in the
    ''' caller's Catch. GetSxolikoEtos, GetAllSxolikaEtiOfSxoleio and GetEpilegmenoSxolikoEtos call
    ''' it after SELECT *. The ByRef parameters are only read, never reassigned.
    ''' </summary>
    Private Shared Sub SetSxolikoEtosObject(ByRef sxolikoEtos As clsSxolikoEtos, ByRef reader As OleDbDataReader)
        With sxolikoEtos
            .ID = clsDataTools.GetDBValueLong(reader("ID"))
            .SxoleioID = clsDataTools.GetDBValueLong(reader("ΣΧΟΛΕΙΟ_ID"))
            ' ToString gives an empty string for a DBNull value, so Perigrafi and
            ' EpivleponKathigitis are never Nothing after a read.
            .Perigrafi = reader("ΠΕΡΙΓΡΑΦΗ").ToString
            .Epilegmeno = clsDataTools.GetDBValueBoolean(reader("ΕΠΙΛΕΓΜΕΝΟ"))
            .EpivleponKathigitis = reader("ΕΠΙΒΛΕΠΩΝ_ΚΑΘΗΓΗΤΗΣ").ToString
            ' HmeromhniaEklogon is nullable; SaveSxolikoEtos writes a Nothing value back as
            ' DBNull.
            .HmeromhniaEklogon = clsDataTools.GetDBValueDateTimeNullable(reader("ΗΜΕΡΟΜΗΝΙΑ_ΕΚΛΟΓΩΝ"))
            .KleidomaAllagon = clsDataTools.GetDBValueBoolean(reader("ΚΛΕΙΔΩΜΑ_ΑΛΛΑΓΩΝ"))

            ' Status columns are read as bytes and cast straight to their enums. A VB enum cast
            ' does no range check, so a stored number outside the enum's members is kept as that
            ' number.
            .StatusPsifoforiaFirst = CType(clsDataTools.GetDBValueByte(reader("ΚΑΤΑΣΤΑΣΗ_ΠΡΩΤΗΣ")), clsSxolikoEtos.StatusPsifoforiaEnum)
            .StatusPsifoforiaRepeated = CType(clsDataTools.GetDBValueByte(reader("ΚΑΤΑΣΤΑΣΗ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ")), clsSxolikoEtos.StatusPsifoforiaRepeatedEnum)
            .StatusKlirosi = CType(clsDataTools.GetDBValueByte(reader("ΚΑΤΑΣΤΑΣΗ_ΚΛΗΡΩΣΗΣ")), clsSxolikoEtos.StatusKlirosiEnum)

        End With
    End Sub

#End Region

End Class
