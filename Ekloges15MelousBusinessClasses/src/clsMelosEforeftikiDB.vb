' Moves member records between an OLE DB table and clsMelosEforeftiki objects. The two readers
' open a short-lived connection, run a parameterised SELECT and fill each object through
' SetMelosEforeftikiObject, which marks it Normal. SaveChanges walks a collection and turns each
' member's Status into an INSERT, UPDATE or DELETE on one open connection, collecting per-member
' failures as text instead of stopping. On an exception a method resets the cursor and shows an
' Xceed message box; the readers then return Nothing. CopyFrom builds an independent object with
' the same values and Status.
Imports System.Collections.ObjectModel
Imports System.Data.OleDb
Imports System.Windows
Imports System.Text
Imports Sellemex.WPF.Classes



Public Class clsMelosEforeftikiDB

    ''' <summary>
    ''' Returns the member with this ID, or Nothing when no row matches, when the connection does
    ''' not reach the Open state, or after reporting any exception.
    ''' </summary>
    Public Shared Function GetMelosEforeftiki(strConn As String, ID As Long) As clsMelosEforeftiki
        Try
            Using olecon As New OleDb.OleDbConnection(strConn)
                ' OLE DB binds ? placeholders by position, not by name, so parameters must be
                ' added in the order the placeholders appear.
                Using cmd As New OleDb.OleDbCommand("SELECT * FROM ΕΦΟΡΕΥΤΙΚΗ WHERE ID=?", olecon)
                    cmd.CommandType = CommandType.Text
                    cmd.Parameters.AddWithValue("ID", ID)
                    olecon.Open()
                    If olecon.State = ConnectionState.Open Then
                        ' SingleRow asks the provider for at most one row, since only the first
                        ' row is read.
                        Dim reader As OleDbDataReader = cmd.ExecuteReader(CommandBehavior.SingleRow)
                        If reader.Read Then
                            Dim melosEforeftiki As New clsMelosEforeftiki()
                            With melosEforeftiki
                                SetMelosEforeftikiObject(melosEforeftiki, reader)
                            End With
                            Return melosEforeftiki
                        Else
                            Return Nothing
                        End If
                    End If
                End Using
                ' Reached only when the connection did not open.
                Return Nothing
            End Using
        Catch ex As Exception
            clsWindowsTools.SetNormalCursor()
            Xceed.Wpf.Toolkit.MessageBox.Show("Σφάλμα στην εύρεση του Μέλους της Εφορευτικής με ID=" & ID & vbCrLf & ex.Message, "Εύρεση Μέλους Εφορευτικής", MessageBoxButton.OK, MessageBoxImage.Information)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the members of the given SxolikoEtosID ordered by ΤΜΗΜΑ, then ΕΠΩΝΥΜΟ, then ΟΝΟΜΑ.
    ''' An empty collection means no rows or an unopened connection, while Nothing means an
    ''' exception was reported.
    ''' </summary>
    Public Shared Function GetAllMeliEforeftikiOfSxolikoEtos(strConn As String, sxolikoEtosID As Long) As ObservableCollection(Of clsMelosEforeftiki)
        Try
            Using olecon As New OleDb.OleDbConnection(strConn)
                Using cmd As New OleDb.OleDbCommand("SELECT * FROM ΕΦΟΡΕΥΤΙΚΗ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=? ORDER BY ΤΜΗΜΑ,ΕΠΩΝΥΜΟ,ΟΝΟΜΑ", olecon)
                    cmd.CommandType = CommandType.Text
                    cmd.Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
                    ' Created before opening, so a connection that never opens still yields an
                    ' empty, non-null collection.
                    Dim observMelosEforeftiki As New ObservableCollection(Of clsMelosEforeftiki)
                    olecon.Open()
                    If olecon.State = ConnectionState.Open Then
                        Dim reader As OleDbDataReader = cmd.ExecuteReader()
                        While reader.Read
                            Dim melosEforeftiki As New clsMelosEforeftiki()
                            With melosEforeftiki
                                SetMelosEforeftikiObject(melosEforeftiki, reader)
                            End With
                            ' Items are appended in reader order, so the collection keeps the SQL
                            ' sort.
                            observMelosEforeftiki.Add(melosEforeftiki)
                        End While
                        reader.Close()
                        olecon.Close()
                    End If
                    Return observMelosEforeftiki
                End Using
            End Using
        Catch ex As Exception
            clsWindowsTools.SetNormalCursor()
            Xceed.Wpf.Toolkit.MessageBox.Show("Σφάλμα στο διάβασμα των μελών της Εφορευτικής Επιτροπής" & vbCrLf & ex.Message, "Εύρεση μελών της Εφορευτικής Επιτροπής", MessageBoxButton.OK, MessageBoxImage.Information)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the collected per-member error lines, which are empty when every statement
    ''' succeeded. It also returns empty without touching the database when sxolikoEtosID is -1.
    ''' A connection-level failure is reported in a message box and its message is returned.
    ''' </summary>
    Public Shared Function SaveChanges(strConn As String, sxolikoEtosID As Long, obsMeliEforeftikiOfSxolikoEtos As ObservableCollection(Of clsMelosEforeftiki)) As String
        ' -1 is the constructor's placeholder ID; returning "" here gives the same result as a
        ' save with no errors.
        If sxolikoEtosID = -1 Then
            Return ""
        End If
        ' In this method, only the exception path below restores the normal cursor.
        Call clsWindowsTools.SetWaitCursor()
        ' Collects one line per failed statement. Each statement catches its own errors, so later
        ' members are still processed.
        Dim errSB As New StringBuilder()
        Try
            Using olecon As New OleDb.OleDbConnection(strConn)
                Dim strIns As String = ""
                Dim affectedRows As Integer
                olecon.Open()
                If olecon.State = ConnectionState.Open Then
                    ' Statements run one by one with no transaction, so earlier successes stay in
                    ' the database when a later statement fails.
                    For Each melosEforeftiki As clsMelosEforeftiki In obsMeliEforeftikiOfSxolikoEtos
                        ' Members with a blank surname are skipped, except pending deletions.
                        If melosEforeftiki.Status = clsMelosEforeftiki.StatusEnum.Deleted OrElse Not String.IsNullOrWhiteSpace(melosEforeftiki.Epwnymo) Then
                            ' Normal and AddedAndDeleted have no Case and produce no statement.
                            ' Nothing here changes a member's Status or ID after a successful
                            ' save.
                            Select Case melosEforeftiki.Status
                                Case clsMelosEforeftiki.StatusEnum.Added
                                    ' The row is tied to the sxolikoEtosID argument, not to the
                                    ' member's own SxolikoEtosID, and no ID is sent.
                                    strIns = "INSERT INTO ΕΦΟΡΕΥΤΙΚΗ ( ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID, ΕΠΩΝΥΜΟ, ΟΝΟΜΑ, ΤΜΗΜΑ, ΚΩΔΙΚΟΣ_ΕΙΣΟΔΟΥ) VALUES (?,?,?,?,?)"
                                    Using command As OleDbCommand = olecon.CreateCommand
                                        With command
                                            .CommandType = CommandType.Text
                                            .CommandText = strIns
                                            .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
                                            .Parameters.AddWithValue("ΕΠΩΝΥΜΟ", melosEforeftiki.Epwnymo)
                                            .Parameters.AddWithValue("ΟΝΟΜΑ", melosEforeftiki.Onoma)
                                            .Parameters.AddWithValue("ΤΜΗΜΑ", melosEforeftiki.Tmima)
                                            .Parameters.AddWithValue("ΚΩΔΙΚΟΣ_ΕΙΣΟΔΟΥ", melosEforeftiki.EntryCode)
                                            Try
                                                affectedRows = .ExecuteNonQuery
                                                ' Zero affected rows is recorded as a failure even
                                                ' though no exception occurred.
                                                If affectedRows = 0 Then
                                                    errSB.AppendLine("Δεν έγινε η αποθήκευση της προσθήκης του Μέλους: " & melosEforeftiki.ToString)
                                                End If
                                            Catch
                                                ' The exception text is not kept; only the member's
                                                ' ToString text identifies the failure.
                                                errSB.AppendLine("Σφάλμα στην αποθήκευση της προσθήκης του Μέλους: " & melosEforeftiki.ToString)
                                            End Try
                                        End With
                                    End Using
                                Case clsMelosEforeftiki.StatusEnum.Edited
                                    ' The four SET values come first and ID comes last, so ID must
                                    ' be the last parameter added.
                                    strIns = "UPDATE ΕΦΟΡΕΥΤΙΚΗ SET ΕΠΩΝΥΜΟ=?, ΟΝΟΜΑ=?, ΤΜΗΜΑ=?, ΚΩΔΙΚΟΣ_ΕΙΣΟΔΟΥ=? WHERE ID=?"
                                    Using command As OleDbCommand = olecon.CreateCommand
                                        With command
                                            .CommandType = CommandType.Text
                                            .CommandText = strIns
                                            .Parameters.AddWithValue("ΕΠΩΝΥΜΟ", melosEforeftiki.Epwnymo)
                                            .Parameters.AddWithValue("ΟΝΟΜΑ", melosEforeftiki.Onoma)
                                            .Parameters.AddWithValue("ΤΜΗΜΑ", melosEforeftiki.Tmima)
                                            .Parameters.AddWithValue("ΚΩΔΙΚΟΣ_ΕΙΣΟΔΟΥ", melosEforeftiki.EntryCode)
                                            .Parameters.AddWithValue("ID", melosEforeftiki.ID)
                                            Try
                                                affectedRows = .ExecuteNonQuery
                                                ' Zero rows means no row had this ID, for example
                                                ' when the member still carries -1 and no row has
                                                ' that ID.
                                                If affectedRows = 0 Then
                                                    errSB.AppendLine("Δεν αποθηκεύθηκε η διόρθωση του Μέλους: " & melosEforeftiki.ToString)
                                                End If
                                            Catch
                                                errSB.AppendLine("Σφάλμα στην αποθήκευση της διόρθωσης του Μέλους: " & melosEforeftiki.ToString)
                                            End Try
                                        End With
                                    End Using

                                ' Reached even for a blank surname, because the filter above lets
                                ' Deleted members through.
                                Case clsMelosEforeftiki.StatusEnum.Deleted
                                    strIns = "DELETE FROM ΕΦΟΡΕΥΤΙΚΗ WHERE ID=?"
                                    Using command As OleDbCommand = olecon.CreateCommand
                                        With command
                                            .CommandType = CommandType.Text
                                            .CommandText = strIns
                                            .Parameters.AddWithValue("ID", melosEforeftiki.ID)
                                            Try
                                                affectedRows = .ExecuteNonQuery
                                                If affectedRows = 0 Then
                                                    errSB.AppendLine("Δεν εκτελέστηκε η διαγραφή του Μέλους: " & melosEforeftiki.ToString)
                                                End If
                                            Catch
                                                errSB.AppendLine("Σφάλμα στη διαγραφή του Μέλους: " & melosEforeftiki.ToString)
                                            End Try
                                        End With
                                    End Using
                            End Select
                        End If
                    Next
                End If
                ' Closes the connection explicitly; leaving the Using block would also dispose it.
                olecon.Close()
            End Using
            ' Empty when every statement succeeded.
            Return errSB.ToString()
        Catch ex As Exception
            clsWindowsTools.SetNormalCursor()
            Xceed.Wpf.Toolkit.MessageBox.Show("Σφάλμα στην αποθήκευση των αλλαγών." & vbCrLf & ex.Message, "Αποθήκευση των στοιχείων των Μελών Εφορευτικής", MessageBoxButton.OK, MessageBoxImage.Information)
            ' The same text is both shown and returned, so the caller gets a non-empty result.
            Return "Σφάλμα στην αποθήκευση των αλλαγών." & vbCrLf & ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Copies through the public setters onto a fresh instance, and the source's Status replaces
    ''' the constructor's Added. The copy has no edit snapshot of its own, and the ByRef argument is
    ''' never reassigned. Returns Nothing for a Nothing source or any exception.
    ''' </summary>
    Public Shared Function CopyFrom(ByRef melosEforeftikiFrom As clsMelosEforeftiki) As clsMelosEforeftiki
        Try
            If melosEforeftikiFrom Is Nothing Then
                Return Nothing
            End If
            Dim MeliEforeftikiTo As New clsMelosEforeftiki
            With melosEforeftikiFrom
                MeliEforeftikiTo.ID = .ID
                MeliEforeftikiTo.SxolikoEtosID = .SxolikoEtosID
                MeliEforeftikiTo.Epwnymo = .Epwnymo
                MeliEforeftikiTo.Onoma = .Onoma
                MeliEforeftikiTo.Tmima = .Tmima
                MeliEforeftikiTo.EntryCode = .EntryCode
                MeliEforeftikiTo.Status = .Status
            End With
            Return MeliEforeftikiTo
        Catch
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Assigns through the setters, so each value raises PropertyChanged on the new object. Calling
    ''' ToString on a DBNull column yields "", so empty text columns load as empty strings. Status
    ''' is set to Normal last, replacing the constructor's Added, so SaveChanges will not insert a
    ''' freshly loaded member again.
    ''' </summary>
    Private Shared Sub SetMelosEforeftikiObject(ByRef melosEforeftiki As clsMelosEforeftiki, ByRef reader As OleDbDataReader)
        With melosEforeftiki
            .ID = clsDataTools.GetDBValueLong(reader("ID"))
            .SxolikoEtosID = clsDataTools.GetDBValueLong(reader("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID"))
            .Epwnymo = reader("ΕΠΩΝΥΜΟ").ToString
            .Onoma = reader("ΟΝΟΜΑ").ToString
            .Tmima = reader("ΤΜΗΜΑ").ToString
            .EntryCode = reader("ΚΩΔΙΚΟΣ_ΕΙΣΟΔΟΥ").ToString
            .Status = clsMelosEforeftiki.StatusEnum.Normal
        End With
    End Sub
End Class
