Imports System.Data.OleDb

''' <summary>
''' Shared data-access routines for the ΣΧΟΛΕΙΑ table. Each call opens and closes its own OleDb
''' connection from strConn. Errors are shown in a message box and turned into Nothing, False or an
''' empty string rather than rethrown.
''' </summary>
Public Class clsSxoleioDB

    ''' <summary>
    ''' Routine που επιστρέφει ένα Σχολείο
    ''' </summary>
    ''' <param name="strConn">Το Connection String</param>
    ''' <param name="ID">Tο ID του Σχολείου που θα επιστραφεί</param>
    ''' <returns>Ένα αντικείμενο Σχολείο</returns>
    Public Shared Function GetSxoleio(ByVal strConn As String, ByVal ID As Long) As clsSxoleio
        Try
            Using conn As New OleDb.OleDbConnection(strConn)
                Using cmd As New OleDb.OleDbCommand("SELECT * FROM ΣΧΟΛΕΙΑ WHERE ID=?", conn)
                    With cmd
                        .CommandType = CommandType.Text
                        .Parameters.AddWithValue("ID", ID)
                        conn.Open()
                        If conn.State = ConnectionState.Open Then
                            ' ID selects at most one school; when no row matches, Nothing is
                            ' returned.
                            Dim reader As OleDb.OleDbDataReader = .ExecuteReader(CommandBehavior.SingleRow)
                            If reader.Read() Then
                                Dim sxoleio As New clsSxoleio
                                With sxoleio
                                    SetSxoleioObject(sxoleio, reader)
                                End With
                                Return sxoleio
                            Else
                                Return Nothing
                            End If
                        End If
                    End With
                End Using
                ' Reached only when the connection did not reach the Open state.
                Return Nothing
            End Using
        Catch ex As Exception
            Call Sellemex.WPF.Classes.clsWindowsTools.SetNormalCursor()
            Xceed.Wpf.Toolkit.MessageBox.Show("Σφάλμα στην εύρεση του Σχολείου με ID=" & CStr(ID) & vbCrLf &
                                              ex.Message, "Εύρεση Σχολείου", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information)
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Routine που επιστρέφει το όνομα ενός Σχολείου
    ''' </summary>
    ''' <param name="strConn">Το Connection String</param>
    ''' <param name="ID">Tο ID του Σχολείου που θα επιστραφεί το όνομα του</param>
    ''' <returns>To όνομα του Σχολείου</returns>
    Public Shared Function GetSxoleioName(ByVal strConn As String, ByVal ID As Long) As String
        ' An empty string is returned both when no row matches and after an error, so callers
        ' cannot tell the two apart.
        Dim strOnomaSxoleiou As String = String.Empty
        Try
            Using conn As New OleDb.OleDbConnection(strConn)
                Using cmd As New OleDb.OleDbCommand("SELECT ΟΝΟΜΑ_ΣΧΟΛΕΙΟΥ FROM ΣΧΟΛΕΙΑ WHERE ID=?", conn)
                    With cmd
                        .CommandType = CommandType.Text
                        .Parameters.AddWithValue("ID", ID)
                        conn.Open()
                        If conn.State = ConnectionState.Open Then
                            Dim reader As OleDb.OleDbDataReader = .ExecuteReader(CommandBehavior.SingleRow)
                            If reader.Read() Then
                                strOnomaSxoleiou = reader(0).ToString
                            End If
                            reader.Close()
                            conn.Close()
                        End If
                    End With
                End Using
            End Using
        Catch ex As Exception
            Call Sellemex.WPF.Classes.clsWindowsTools.SetNormalCursor()
            Xceed.Wpf.Toolkit.MessageBox.Show("Σφάλμα στην εύρεση του ονόματος του Σχολείου με ID=" & CStr(ID) & vbCrLf &
                                              ex.Message, "Εύρεση ονόματος Σχολείου", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information)
        End Try
        Return strOnomaSxoleiou
    End Function

    ''' <summary>
    ''' Routine που επιστρέφει όλα τα Σχολεία
    ''' </summary>
    ''' <param name="strConn">Το Connection String</param>
    ''' <returns>Μια λίστα με Σχολεία</returns>
    Public Shared Function GetAllSxoleia(ByVal strConn As String) As List(Of clsSxoleio)
        Try
            Using conn As New OleDb.OleDbConnection(strConn)
                ' Schools are returned ordered by name, which is the order callers receive in the
                ' list.
                Using cmd As New OleDb.OleDbCommand("SELECT * FROM ΣΧΟΛΕΙΑ ORDER BY ΟΝΟΜΑ_ΣΧΟΛΕΙΟΥ", conn)
                    With cmd
                        .CommandType = CommandType.Text
                        Dim sxoleia As New List(Of clsSxoleio)
                        conn.Open()
                        If conn.State = ConnectionState.Open Then
                            Dim reader As OleDb.OleDbDataReader = .ExecuteReader()
                            Do While reader.Read()
                                Dim sxoleio As New clsSxoleio
                                With sxoleio
                                    SetSxoleioObject(sxoleio, reader)
                                End With
                                sxoleia.Add(sxoleio)
                            Loop
                            reader.Close()
                            conn.Close()
                        End If
                        ' An empty list means there are no schools; Nothing, returned from the
                        ' Catch, means the read failed.
                        Return sxoleia
                    End With
                End Using
            End Using
        Catch ex As Exception
            Call Sellemex.WPF.Classes.clsWindowsTools.SetNormalCursor()
            Xceed.Wpf.Toolkit.MessageBox.Show("Σφάλμα στο διάβασμα των Σχολείων" & vbCrLf &
                                              ex.Message, "Εύρεση Σχολείων", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Routine που αποθηκεύει ένα Σχολείο.
    ''' </summary>
    ''' <param name="strConn">Το Connection String</param>
    ''' <param name="sxoleio">Το αντικείμενο που περιέχει τα δεδομένα</param>
    ''' <param name="IsNew">True αν είναι νέο το αντικείμενο, False σε διαφορετική περίπτωση (update)</param>
    ''' <returns>True αν η διαδικασία εκτελέστηκε επιτυχώς, False σε διαφορετική περίπτωση</returns>
    Public Shared Function SaveSxoleio(ByVal strConn As String, ByVal sxoleio As clsSxoleio, ByVal IsNew As Boolean) As Boolean
        ' A Nothing school counts as success, and nothing is written.
        If sxoleio Is Nothing Then
            Return True
        End If
        Try
            Using conn As New OleDb.OleDbConnection(strConn)
                Dim strSQL As String
                If IsNew Then
                    ' The ID is left to the database on insert, and the new value is not read back
                    ' into sxoleio.
                    strSQL = "INSERT INTO ΣΧΟΛΕΙΑ (ΟΝΟΜΑ_ΣΧΟΛΕΙΟΥ, ΕΠΙΛΕΓΜΕΝΟ) VALUES (?,?)"
                Else
                    strSQL = "UPDATE ΣΧΟΛΕΙΑ SET ΟΝΟΜΑ_ΣΧΟΛΕΙΟΥ = ?, ΕΠΙΛΕΓΜΕΝΟ=? WHERE ID=?"
                End If
                Using cmd As New OleDb.OleDbCommand(strSQL, conn)
                    With cmd
                        .CommandType = CommandType.Text
                        ' OleDb binds the ? placeholders by position, not by name. Parameters must
                        ' be added in placeholder order: name, then selected, then ID for the
                        ' UPDATE.
                        .Parameters.AddWithValue("ΟΝΟΜΑ_ΣΧΟΛΕΙΟΥ", sxoleio.OnomaSxoleiou)
                        .Parameters.AddWithValue("ΕΠΙΛΕΓΜΕΝΟ", sxoleio.Epilegmeno)
                        If Not IsNew Then
                            .Parameters.AddWithValue("ID", sxoleio.ID)
                        End If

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
            Call Sellemex.WPF.Classes.clsWindowsTools.SetNormalCursor()
            Xceed.Wpf.Toolkit.MessageBox.Show("Σφάλμα στην αποθήκευση των αλλαγών." & vbCrLf &
                                              ex.Message, "Αποθήκευση στοιχείων Σχολείου", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Routine που διαγράφει το Σχολείο με συγκεκριμένο ID. Διαγράφονται όλα τα Σχολικά Έτη, όλα τα Περίπτερα
    ''' και όλα τα Τμήματα του Σχολείου.
    ''' </summary>
    ''' <param name="strConn">Το Connection String</param>
    ''' <param name="ID">Το ID του Σχολείου</param>
    ''' <returns>True αν η διαδικασία εκτελέστηκε επιτυχώς, False σε διαφορετική περίπτωση</returns>
    ''' <remarks>O Χρήστης πριν κληθεί η Routine πρέπει να έχει ρωτηθεί από τον χρήστη </remarks>
    Public Shared Function DeleteSxoleio(ByVal strConn As String, ByVal ID As Long) As Boolean
        Dim transaction As OleDb.OleDbTransaction = Nothing
        ' The wait cursor set here is restored on every exit path, both after the Using block and
        ' in the Catch.
        Call Sellemex.WPF.Classes.clsWindowsTools.SetWaitCursor()
        Dim bRes As Boolean = True
        Try
            Using conn As New OleDb.OleDbConnection(strConn)
                conn.Open()
                If conn.State = ConnectionState.Open Then
                    transaction = conn.BeginTransaction()

                    'Πάρε όλα τα Σχολικά Έτη του Σχολείου...
                    Dim lstSxolikaEti As List(Of clsSxolikoEtos) = BusinessClasses.clsSxolikoEtosDB.GetAllSxolikaEtiOfSxoleio(strConn, ID)
                    ' When the list is Nothing, neither the years nor the school are deleted and
                    ' the method returns False; closing the connection drops the transaction.
                    If Not lstSxolikaEti Is Nothing Then
                        'Διέγραψέ τα ένα-ένα...
                        For Each sxolikoEtos As BusinessClasses.clsSxolikoEtos In lstSxolikaEti
                            Dim IDSxolikoEtos As Long = sxolikoEtos.ID
                            ' Each year is deleted on the same connection and transaction. If one
                            ' fails, the Rollback below also undoes the years already deleted in
                            ' this loop.
                            If Not clsSxolikoEtosDB.DeleteSxolikoEtos(conn, transaction, IDSxolikoEtos) Then
                                Call Sellemex.WPF.Classes.clsWindowsTools.SetNormalCursor()
                                System.Windows.MessageBox.Show("Σφάλμα στη διαγραφή του Σχολικού Έτους: " & sxolikoEtos.Perigrafi,
                                                               "Διαγραφή Σχολικού Έτους",
                                                               System.Windows.MessageBoxButton.OK,
                                                               System.Windows.MessageBoxImage.Information)
                                bRes = False
                                Exit For
                            End If
                        Next

                        'Τελικά θα διαγραφεί το Σχολείο
                        If bRes Then
                            Dim cmd As OleDb.OleDbCommand = conn.CreateCommand()
                            With cmd
                                .CommandText = "DELETE FROM ΣΧΟΛΕΙΑ WHERE ID=?"
                                .CommandType = CommandType.Text
                                ' OleDb will not execute a command on a connection with a pending
                                ' transaction unless the command is given that transaction, so
                                ' this assignment is required.
                                .Transaction = transaction
                                .Parameters.AddWithValue("ID", ID)
                                .ExecuteNonQuery()
                            End With
                            ' Commit comes only after the school row is deleted. The years and the
                            ' school are therefore removed together, or none of them is.
                            transaction.Commit()
                        Else
                            transaction.Rollback()
                        End If
                    Else
                        bRes = False
                    End If
                    conn.Close()
                End If
            End Using
            Call Sellemex.WPF.Classes.clsWindowsTools.SetNormalCursor()
            Return bRes
        Catch ex As Exception
            Call Sellemex.WPF.Classes.clsWindowsTools.SetNormalCursor()
            Xceed.Wpf.Toolkit.MessageBox.Show("Σφάλμα στη διαγραφή του Σχολείου." & vbCrLf &
                                              ex.Message, "Διαγραφή Σχολείου", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information)
            ' transaction is still Nothing if the error happened before BeginTransaction, and it
            ' may already be committed. The empty Catch swallows whatever Rollback then throws.
            Try
                transaction.Rollback()
            Catch
            End Try
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Routine που επιστρέφει το Επιλεγμένο Σχολείο
    ''' </summary>
    ''' <param name="strConn">Το Connection String</param>
    ''' <returns>Το Επιλεγμένο Σχολείο</returns>
    Public Shared Function GetEpilegmenoSxoleio(ByVal strConn As String) As clsSxoleio
        Dim strSQL As String
        Try
            Using conn As New OleDb.OleDbConnection(strConn)
                strSQL = "SELECT * FROM ΣΧΟΛΕΙΑ WHERE ΕΠΙΛΕΓΜΕΝΟ=TRUE"
                Using cmd As New OleDb.OleDbCommand(strSQL, conn)
                    With cmd
                        .CommandType = CommandType.Text
                        conn.Open()
                        If conn.State = ConnectionState.Open Then
                            ' SingleRow yields one row even when several schools are marked
                            ' selected. With no ORDER BY, this query does not fix which one that
                            ' is.
                            Dim reader As OleDb.OleDbDataReader = .ExecuteReader(CommandBehavior.SingleRow)
                            If reader.Read() Then
                                Dim sxoleio As New clsSxoleio
                                With sxoleio
                                    SetSxoleioObject(sxoleio, reader)
                                End With
                                Return sxoleio
                            Else
                                Return Nothing
                            End If
                        End If
                    End With
                End Using
                Return Nothing
            End Using
        Catch ex As Exception
            ' Unlike the other readers, this method shows no message on error. It returns the same
            ' Nothing as when no school is selected.
            Call Sellemex.WPF.Classes.clsWindowsTools.SetNormalCursor()
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Routine που θέτει ένα Σχολείο ως επιλεγμένο.
    ''' </summary>
    ''' <param name="strConn">Το Connection String</param>
    ''' <param name="sxoleioOLDEpilegmenoID">To ID του παλιού Επιλεγμένου (θα γίνει αυτόματα μη επιλεγμένο)</param>
    ''' <param name="sxoleioNewEpilegmenoID">Το ID του Σχολείου που θα γίνει Επιλεγμένο</param>
    ''' <returns>True αν η διαδικασία εκτελέστηκε επιτυχώς, False σε διαφορετική περίπτωση</returns>
    Public Shared Function SetEpilegmenoSxoleio(ByVal strConn As String,
                                                ByVal sxoleioOLDEpilegmenoID As Long,
                                                ByVal sxoleioNewEpilegmenoID As Long) As Boolean
        Dim transaction As OleDb.OleDbTransaction = Nothing
        Try
            Using conn As New OleDb.OleDbConnection(strConn)
                Dim strSQLUpdateOLDEpilegmeno As String = "UPDATE ΣΧΟΛΕΙΑ SET ΕΠΙΛΕΓΜΕΝΟ = FALSE WHERE ID=?"
                Dim strSQLUpdateNewEpilegmeno As String = "UPDATE ΣΧΟΛΕΙΑ SET ΕΠΙΛΕΓΜΕΝΟ = TRUE WHERE ID=?"
                conn.Open()
                If conn.State = ConnectionState.Open Then
                    transaction = conn.BeginTransaction()
                    Dim cmd1 As OleDb.OleDbCommand = conn.CreateCommand()
                    ' -1 means there is no previously selected school, so only the new one is
                    ' marked.
                    If sxoleioOLDEpilegmenoID <> -1 Then
                        With cmd1
                            .CommandText = strSQLUpdateOLDEpilegmeno
                            .CommandType = CommandType.Text
                            ' The command must carry the open transaction, or OleDb refuses to
                            ' execute it on this connection.
                            .Transaction = transaction
                            .Parameters.AddWithValue("ID", sxoleioOLDEpilegmenoID)
                            .ExecuteNonQuery()
                        End With
                    End If
                    Dim cmd2 As OleDb.OleDbCommand = conn.CreateCommand()
                    With cmd2
                        .CommandText = strSQLUpdateNewEpilegmeno
                        .CommandType = CommandType.Text
                        .Transaction = transaction
                        .Parameters.AddWithValue("ID", sxoleioNewEpilegmenoID)
                        .ExecuteNonQuery()
                    End With
                    ' Both updates share one transaction. On success both are kept; an error
                    ' before this point leaves neither applied.
                    transaction.Commit()
                End If
                conn.Close()
            End Using
            ' If the connection does not reach the Open state, nothing is updated and True is
            ' still returned.
            Return True
        Catch ex As Exception
            Call Sellemex.WPF.Classes.clsWindowsTools.SetNormalCursor()
            Xceed.Wpf.Toolkit.MessageBox.Show("Σφάλμα στην αλλαγή του επιλεγμένου Σχολείου." & vbCrLf &
                                              ex.Message, "Αλλαγή επιλεγμένου Σχολείου", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information)
            Try
                transaction.Rollback()
            Catch
            End Try
            Return False
        End Try
    End Function


#Region "Public- Private Shared Functions"
    ''' <summary>
    ''' Routine που ελέγχει αν υπάρχει συγκεριμένο Σχολείο, χρησιμοποιώντας το όνομα του Σχολείου.
    ''' </summary>
    ''' <param name="strConn">Το Connection String</param>
    ''' <param name="strOnomaSxoleiou">Tο όνομα Σχολείου</param>
    ''' <returns>True αν το Σχολείο υπάρχει, False σε διαφορετική περίπτωση</returns>
    Public Overloads Shared Function ExistsSxoleio(ByVal strConn As String, ByVal strOnomaSxoleiou As String) As Boolean
        Dim bExistsSxoleio As Boolean = False
        Dim count As Integer = 0
        Try
            Using conn As New OleDb.OleDbConnection(strConn)
                Using cmd As New OleDb.OleDbCommand("SELECT COUNT(*) FROM ΣΧΟΛΕΙΑ WHERE ΟΝΟΜΑ_ΣΧΟΛΕΙΟΥ=?", conn)
                    With cmd
                        .CommandType = CommandType.Text
                        .Parameters.AddWithValue("ΟΝΟΜΑ_ΣΧΟΛΕΙΟΥ", strOnomaSxoleiou)
                        conn.Open()
                        If conn.State = ConnectionState.Open Then
                            ' COUNT(*) returns a single number, converted here so that any count
                            ' above zero means the name exists.
                            count = CType(.ExecuteScalar(), Integer)
                            If count > 0 Then
                                bExistsSxoleio = True
                            End If
                        End If
                        conn.Close()
                    End With
                End Using
            End Using
            Return bExistsSxoleio
        Catch ex As Exception
            ' An error also gives False, so a failed check looks the same as the name not being in
            ' use.
            Return False ' επέστρεψε οτιδήποτε
        End Try
    End Function

    ''' <summary>
    ''' Routine που ελέγχει αν υπάρχει συγκεριμένο Σχολείο με βάση τα υπάρχοντα ονόματα των Σχολείων
    ''' </summary>
    ''' <param name="lstSxoleiaNames">Το όνομα του Σχολείου</param>
    ''' <param name="strOnomaSxoleiou">Το όνομα του Σχολείου</param>
    ''' <returns>True αν το Σχολείο υπάρχει, False σε διαφορετική περίπτωση</returns>
    Public Overloads Shared Function ExistsSxoleio(ByVal lstSxoleiaNames As List(Of String),
                                               ByVal strOnomaSxoleiou As String) As Boolean
        With lstSxoleiaNames
            ' IndexOf uses exact, case-sensitive string equality. A Nothing list throws to the
            ' caller, since this overload has no Try.
            If .IndexOf(strOnomaSxoleiou) > -1 Then Return True
        End With
        Return False
    End Function

    ''' <summary>
    ''' Εκτελεί αντιγραφή ενός Σχολείου σε άλλο
    ''' </summary>
    ''' <param name="sxoleioFrom">Το Σχολείο για αντιγραφή</param>
    ''' <returns>Ένα αντικείμενο Σχολείο</returns>
    Public Shared Function CopyFrom(ByRef sxoleioFrom As clsSxoleio) As clsSxoleio
        Try
            If sxoleioFrom Is Nothing Then
                Return Nothing
            End If

            ' Only the ID, the name and the selected flag are copied. The result is a new object,
            ' so changes to it do not touch sxoleioFrom.
            Dim sxoleioTo As New clsSxoleio
            With sxoleioFrom
                sxoleioTo.ID = .ID
                sxoleioTo.OnomaSxoleiou = .OnomaSxoleiou
                sxoleioTo.Epilegmeno = .Epilegmeno
            End With
            Return sxoleioTo
        Catch
            Return Nothing
        End Try
    End Function
#End Region

#Region "Private Shared Functions"
    ''' <summary>
    ''' Θέτει τα στοιχεία ενός αντικειμένου Sxoleio από το Reader
    ''' </summary>
    ''' <param name="sxoleio">Το αντικείμενο που θα γεμίσει</param>
    ''' <param name="reader">Το Reader με τα δεδομένα</param>
    Private Shared Sub SetSxoleioObject(ByRef sxoleio As clsSxoleio, ByRef reader As OleDbDataReader)
        ' Columns are read by name, so the column order from SELECT * does not matter, but all
        ' three columns must be present. A NULL name becomes an empty string through ToString.
        With sxoleio
            .ID = Sellemex.WPF.Classes.clsDataTools.GetDBValueLong(reader("ID"))
            .OnomaSxoleiou = reader("ΟΝΟΜΑ_ΣΧΟΛΕΙΟΥ").ToString
            .Epilegmeno = Sellemex.WPF.Classes.clsDataTools.GetDBValueBoolean(reader("ΕΠΙΛΕΓΜΕΝΟ"))
        End With
    End Sub

#End Region
End Class
