' Reads and writes candidate rows of the ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ table over OLE DB through shared
' functions, each of which opens its own connection from the connection string it is passed. The
' read methods turn rows into clsYpopsifios objects through SetYpopsifiosObject, which marks each
' one Normal. Callers then edit those objects and set their Status, and SaveChanges maps each
' Status to an INSERT, UPDATE or DELETE. Each public query method catches its own exceptions,
' restores the normal cursor, shows a message box and returns a fallback value instead of
' rethrowing. Parameters are positional "?" placeholders, so the order of the AddWithValue calls
' must match the order of the placeholders in the SQL.
Imports System.Data.OleDb
Imports Sellemex.WPF.Classes
Imports System.Text
Imports System.Collections.ObjectModel
Imports System.Collections.Generic
Imports Xceed.Wpf.Toolkit

''' <summary>
''' Holds only shared members and keeps no state between calls, so every call needs the connection
''' string again.
''' </summary>
Public Class clsYpopsifiosDB
    '****************************************************************************************************
    Public Shared Function GetYpopsifios(ByVal strConn As String, ByVal ID As Long) As clsYpopsifios
        Try
            Using dbConnection As New OleDbConnection(strConn)

                Using dbCommand As New OleDbCommand("SELECT * FROM ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ WHERE ID=?", dbConnection)

                    dbCommand.CommandType = CommandType.Text
                    ' The name "ID" is only a label; OLE DB binds this value to the single "?" by
                    ' position.
                    dbCommand.Parameters.AddWithValue("ID", ID)

                    dbConnection.Open()
                    If dbConnection.State = ConnectionState.Open Then
                        ' SingleRow tells the provider that only the first matching row is wanted,
                        ' so if several rows shared an ID only the first would be returned.
                        Dim reader As OleDbDataReader = dbCommand.ExecuteReader(CommandBehavior.SingleRow)
                        If reader.Read Then
                            Dim ypopsifios As New clsYpopsifios
                            With ypopsifios
                                SetYpopsifiosObject(ypopsifios, reader)
                            End With
                            Return ypopsifios
                        Else
                            ' No row with that ID gives Nothing, the same value an error gives, so
                            ' a caller cannot tell "not found" from "failed".
                            Return Nothing
                        End If
                    End If
                End Using
                ' Reached only when Open returned without the connection being in the Open state.
                Return Nothing
            End Using

        Catch ex As Exception
            ' The cursor is reset before the message box so a wait cursor set by the caller does
            ' not stay up behind the dialog.
            clsWindowsTools.SetNormalCursor()
            MessageBox.Show("Σφάλμα στην εύρεση του Υποψηφίου με ID=" & ID & vbCrLf & ex.Message, "Εύρεση Υποψηφίου", Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Information)
            Return Nothing
        End Try
    End Function
    '****************************************************************************************************
    Public Shared Function GetAllYpopsifioiOfSxolikoEtos(ByVal strConn As String, ByVal sxolikoEtosID As Long) As ObservableCollection(Of clsYpopsifios)
        Try
            Using dbConnection As New OleDbConnection(strConn)

                ' Rows come back sorted by surname and then first name, which is the order the
                ' returned collection keeps.
                Using dbCommand As New OleDbCommand("SELECT * FROM ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=? ORDER BY ΕΠΩΝΥΜΟ,ΟΝΟΜΑ", dbConnection)
                    dbCommand.CommandType = CommandType.Text
                    dbCommand.Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)

                    ' The collection is created before the connection opens, so no matching rows
                    ' gives an empty collection, while only an exception gives Nothing; callers
                    ' have to handle both.
                    Dim obsYpopsifiosOfSxolikoEtos As New ObservableCollection(Of clsYpopsifios)
                    dbConnection.Open()
                    If dbConnection.State = ConnectionState.Open Then
                        Dim reader As OleDbDataReader = dbCommand.ExecuteReader()

                        While reader.Read()
                            Dim ypopsifios As New clsYpopsifios
                            With ypopsifios
                                SetYpopsifiosObject(ypopsifios, reader)
                            End With
                            obsYpopsifiosOfSxolikoEtos.Add(ypopsifios)
                        End While
                        reader.Close()
                        dbConnection.Close()
                    End If
                    Return obsYpopsifiosOfSxolikoEtos
                End Using
            End Using

        Catch ex As Exception
            clsWindowsTools.SetNormalCursor()
            MessageBox.Show("Σφάλμα στο διάβασμα των Υποψηφίων" & vbCrLf & ex.Message, "Εύρεση των Υποψηφίων", Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Information)
            Return Nothing
        End Try
    End Function
    '****************************************************************************************************
    Public Shared Function GetAllYpopsifioiForApotelesmaInProgress(ByVal strConn As String, ByVal sxolikoEtosID As Long) As List(Of clsApotelesmaInProgress)
        Try
            Using dbConnection As New OleDbConnection(strConn)

                ' Only six columns are selected, so the setter in clsApotelesmaInProgressDB must
                ' read no other column. Sorting by candidate number first puts the list in
                ' ballot-number order.
                Using dbCommand As New OleDbCommand("SELECT ID, ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID, ΕΠΩΝΥΜΟ,ΟΝΟΜΑ, ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ, ΤΜΗΜΑ FROM ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=? ORDER BY ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ,ΕΠΩΝΥΜΟ,ΟΝΟΜΑ", dbConnection)
                    dbCommand.CommandType = CommandType.Text
                    dbCommand.Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)

                    Dim ypopsifioiOfSxolikoEtos As New List(Of clsApotelesmaInProgress)
                    dbConnection.Open()
                    If dbConnection.State = ConnectionState.Open Then
                        Dim reader As OleDbDataReader = dbCommand.ExecuteReader()

                        While reader.Read()
                            Dim ypopsifios As New clsApotelesmaInProgress
                            With ypopsifios
                                ' Filling the object is handed to clsApotelesmaInProgressDB, which
                                ' knows the shape of clsApotelesmaInProgress.
                                clsApotelesmaInProgressDB.SetYpopsifiosForApotelesmaInProgressObject(ypopsifios, reader)
                            End With
                            ypopsifioiOfSxolikoEtos.Add(ypopsifios)
                        End While
                        reader.Close()
                        dbConnection.Close()
                    End If
                    ' The list keeps the ORDER BY order: candidate number, then surname, then
                    ' first name.
                    Return ypopsifioiOfSxolikoEtos
                End Using
            End Using

        Catch ex As Exception
            clsWindowsTools.SetNormalCursor()
            MessageBox.Show("Σφάλμα στο διάβασμα των Υποψηφίων για την εμφάνιση της προοόδου καταχώρησης των Ψηφοδελτίων " & vbCrLf & ex.Message, "Εύρεση των Υποψηφίων", Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Information)
            Return Nothing
        End Try
    End Function
    '****************************************************************************************************
    Public Shared Function GetAllYpopsifioiIDsOfSxolikoEtos(ByVal strConn As String, ByVal sxolikoEtosID As Long) As Long()
        Try
            Using dbConnection As New OleDbConnection(strConn)

                ' Uses the same filter and ORDER BY as GetAllYpopsifioiForApotelesmaInProgress, so
                ' both return candidates in the same sequence.
                Using dbCommand As New OleDbCommand("SELECT ID FROM ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=? ORDER BY ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ,ΕΠΩΝΥΜΟ,ΟΝΟΜΑ", dbConnection)

                    dbCommand.CommandType = CommandType.Text
                    dbCommand.Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)

                    ' An upper bound of -1 declares a zero-length array, so a school year with no
                    ' candidates returns an empty array, not Nothing.
                    Dim dbIDs(-1) As Long
                    Dim nIDs As Integer = 0
                    dbConnection.Open()

                    If dbConnection.State = ConnectionState.Open Then
                        Dim reader As OleDbDataReader = dbCommand.ExecuteReader()
                        While reader.Read()
                            Dim dbID As Long = clsDataTools.GetDBValueLong(reader("ID"))
                            nIDs += 1
                            ' The array grows by one for each row. For example, after the third
                            ' row nIDs is 3 and the upper bound is 2, and the ID is stored at
                            ' index 2. Each ReDim Preserve copies the array.
                            ReDim Preserve dbIDs(nIDs - 1)
                            dbIDs(nIDs - 1) = dbID
                        End While
                        reader.Close()
                        dbConnection.Close()
                    End If
                    Return dbIDs
                End Using
            End Using

        Catch ex As Exception
            clsWindowsTools.SetNormalCursor()
            MessageBox.Show("Σφάλμα στο διάβασμα των IDs των Υποψηφίων από τη Βάση" & vbCrLf & ex.Message, "Εύρεση των IDs των Υποψηφίων", Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Information)
            ' The error fallback is an empty array, the same result as a school year with no
            ' candidates.
            Return New Long() {}
        End Try
    End Function
    '****************************************************************************************************
    Public Shared Function SaveChanges(ByVal strConn As String _
            , ByVal sxolikoEtosID As Long _
            , ByVal obsYpopsifioiOfSxolikoEtos As ObservableCollection(Of clsYpopsifios) _
            , Optional ByVal HasChangedNumbering As Boolean = False) As String
        ' Returns Empty on success or the Error String otherwise
        If sxolikoEtosID = -1 Then
            ' A school year ID of -1 writes nothing and returns "", which the caller reads as
            ' success.
            Return ""
        End If

        ' The normal cursor is restored in this method only in the outer Catch; after a normal
        ' return the caller must restore it.
        clsWindowsTools.SetWaitCursor()
        ' Collects one line for each row that failed, so a failing row is reported without
        ' stopping the rest.
        Dim sbResult As New StringBuilder
        Try
            Using dbConnection As New OleDb.OleDbConnection(strConn)
                Dim sSQL As String
                sSQL = ""
                dbConnection.Open()
                If dbConnection.State = ConnectionState.Open Then
                    ' Rows are written one statement at a time with no transaction, so rows saved
                    ' before a failure stay saved.
                    For Each ypopsifios As clsYpopsifios In obsYpopsifioiOfSxolikoEtos
                        ' A row with a blank surname is skipped unless it is Deleted, so a
                        ' cleared surname does not keep a deleted row in the database.
                        If ypopsifios.Status = clsYpopsifios.StatusEnum.Deleted OrElse Not String.IsNullOrWhiteSpace(ypopsifios.Epwnymo) Then
                            ' Status alone picks the statement. Added rows are inserted, Edited
                            ' rows updated, Deleted rows removed, and Normal rows are touched only
                            ' when renumbering.
                            Select Case ypopsifios.Status
                                Case clsYpopsifios.StatusEnum.Added
                                    ' ID is left out so the database assigns it. The school year
                                    ' comes from the sxolikoEtosID argument, not from the object's
                                    ' SxolikoEtosID.
                                    sSQL = "INSERT INTO ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ (ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID, ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ, ΕΠΩΝΥΜΟ, ΟΝΟΜΑ, ΤΜΗΜΑ) VALUES (?,?,?,?,?)"
                                    Using dbCommand As OleDb.OleDbCommand = dbConnection.CreateCommand()
                                        With dbCommand
                                            .CommandType = CommandType.Text
                                            .CommandText = sSQL
                                            .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
                                            .Parameters.AddWithValue("ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ", ypopsifios.ArithmosYpopsifiou)
                                            .Parameters.AddWithValue("ΕΠΩΝΥΜΟ", ypopsifios.Epwnymo)
                                            .Parameters.AddWithValue("ΟΝΟΜΑ", ypopsifios.Onoma)
                                            .Parameters.AddWithValue("ΤΜΗΜΑ", ypopsifios.Tmima)

                                            ' This inner Try keeps one bad row from aborting the
                                            ' loop; only the row's ToString text is recorded, and
                                            ' the exception message is dropped.
                                            Try
                                                Dim nRes As Integer = .ExecuteNonQuery()
                                                ' Zero affected rows is reported separately from an
                                                ' exception, with its own message.
                                                If nRes = 0 Then
                                                    sbResult.AppendLine("Δεν έγινε η αποθήκευση της προσθήκης του Υποψηφίου: " & ypopsifios.ToString())
                                                End If
                                            Catch
                                                sbResult.AppendLine("Σφάλμα στην αποθήκευση της προσθήκης του Υποψηφίου: " & ypopsifios.ToString())
                                            End Try
                                        End With
                                    End Using
                                Case clsYpopsifios.StatusEnum.Edited
                                    ' The ID placeholder comes last, so ID must be the last
                                    ' parameter added, after number, surname, name and section.
                                    sSQL = "UPDATE ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ SET ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ=?, ΕΠΩΝΥΜΟ=?, ΟΝΟΜΑ=?, ΤΜΗΜΑ=?  WHERE ID=?"
                                    Using dbCommand As OleDb.OleDbCommand = dbConnection.CreateCommand()
                                        With dbCommand
                                            .CommandType = CommandType.Text
                                            .CommandText = sSQL
                                            .Parameters.AddWithValue("ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ", ypopsifios.ArithmosYpopsifiou)
                                            .Parameters.AddWithValue("ΕΠΩΝΥΜΟ", ypopsifios.Epwnymo)
                                            .Parameters.AddWithValue("ΟΝΟΜΑ", ypopsifios.Onoma)
                                            .Parameters.AddWithValue("ΤΜΗΜΑ", ypopsifios.Tmima)
                                            .Parameters.AddWithValue("ID", ypopsifios.ID)
                                            Try
                                                Dim nRes As Integer = .ExecuteNonQuery()
                                                ' Zero rows means no row had this ID, for example
                                                ' because it was deleted elsewhere.
                                                If nRes = 0 Then
                                                    sbResult.AppendLine("Δεν αποθηκεύθηκε η διόρθωση του Υποψηφίου: " & ypopsifios.ToString())
                                                End If
                                            Catch
                                                sbResult.AppendLine("Σφάλμα στην αποθήκευση της διόρθωσης του Υποψηφίου: " & ypopsifios.ToString())
                                            End Try
                                        End With
                                    End Using
                                Case clsYpopsifios.StatusEnum.Deleted
                                    ' The delete is keyed only on the object's ID, so an object
                                    ' that was never saved cannot match an existing row unless its
                                    ' ID happens to equal one.
                                    sSQL = "DELETE FROM ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ WHERE ID=?"
                                    Using dbCommand As OleDb.OleDbCommand = dbConnection.CreateCommand()
                                        With dbCommand
                                            .CommandType = CommandType.Text
                                            .CommandText = sSQL
                                            .Parameters.AddWithValue("ID", ypopsifios.ID)
                                            Try
                                                Dim nRes As Integer = .ExecuteNonQuery()
                                                ' A row that is already gone deletes nothing and is
                                                ' reported here, not as an error.
                                                If nRes = 0 Then
                                                    sbResult.AppendLine("Δεν εκτελέστηκε η διαγραφή του Υποψηφίου: " & ypopsifios.ToString())
                                                End If
                                            Catch
                                                sbResult.AppendLine("Σφάλμα στη διαγραφή του Υποψηφίου: " & ypopsifios.ToString())
                                            End Try
                                        End With
                                    End Using
                                Case clsYpopsifios.StatusEnum.Normal
                                    ' Unchanged rows are rewritten only when the caller says the
                                    ' numbering changed. Then only the number is written; for
                                    ' example, after renumbering 1 to N every Normal row gets its
                                    ' new number.
                                    If HasChangedNumbering Then
                                        ' update only the Αριθμός
                                        sSQL = "UPDATE ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ SET ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ=? WHERE ID=?"
                                        Using dbCommand As OleDb.OleDbCommand = dbConnection.CreateCommand()
                                            With dbCommand
                                                .CommandType = CommandType.Text
                                                .CommandText = sSQL
                                                .Parameters.AddWithValue("ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ", ypopsifios.ArithmosYpopsifiou)
                                                .Parameters.AddWithValue("ID", ypopsifios.ID)
                                                Try
                                                    Dim nRes As Integer = .ExecuteNonQuery()
                                                    If nRes = 0 Then
                                                        sbResult.AppendLine("Δεν αποθηκεύθηκε ο Αριθμός του Υποψηφίου: " & ypopsifios.ToString())
                                                    End If
                                                Catch ex As Exception
                                                    sbResult.AppendLine("Σφάλμα στην αποθήκευση του Αριθμού του Υποψηφίου: " & ypopsifios.ToString())
                                                End Try
                                            End With
                                        End Using
                                    End If
                            End Select
                        End If
                    Next
                End If
                ' The Using block would also close the connection; this just closes it explicitly
                ' on the normal path.
                dbConnection.Close()
            End Using
            ' An empty string means every statement affected a row; otherwise there is one line
            ' per failed row.
            Return sbResult.ToString
        Catch ex As Exception
            clsWindowsTools.SetNormalCursor()
            MessageBox.Show("Σφάλμα στην αποθήκευση των αλλαγών." & vbCrLf & ex.Message, "Αποθήκευση των στοιχείων των Υποψηφίων", Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Information)
            ' An error outside the per-row Try returns its message after the message box has been
            ' shown, so the caller does not take it for success.
            Return "Σφάλμα στην αποθήκευση των αλλαγών." & vbCrLf & ex.Message
        End Try
    End Function
    '****************************************************************************************************
    Public Shared Function GetPlithosYpopsifioiOfSxolikoEtos(ByVal strConn As String, ByVal sxolikoEtosID As Long) As Integer
        ' Returns -1 in case of failure
        Try
            ' Stays 0 when the connection is not Open, so 0 can mean either no candidates or no
            ' query run.
            Dim nPlithos As Integer = 0
            Using dbConnection As New OleDbConnection(strConn)

                Using dbCommand As New OleDbCommand("SELECT COUNT(*) FROM ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=?", dbConnection)
                    dbCommand.CommandType = CommandType.Text
                    dbCommand.Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)

                    dbConnection.Open()
                    If dbConnection.State = ConnectionState.Open Then
                        ' ExecuteScalar returns the single COUNT value as Object, which is
                        ' converted implicitly to Integer here.
                        nPlithos = dbCommand.ExecuteScalar()
                        dbConnection.Close()
                    End If
                End Using
            End Using
            Return nPlithos
        Catch ex As Exception
            clsWindowsTools.SetNormalCursor()
            MessageBox.Show("Σφάλμα στο διάβασμα του πλήθους των Υποψηφίων" & vbCrLf & ex.Message, "Πλήθος Υποψηφίων", Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Information)
            ' -1 marks failure, distinct from any real count, which is zero or more.
            Return -1
        End Try
    End Function
    '****************************************************************************************************
    Public Shared Function HasAllArithmousYpopsifion(ByVal strConn As String, ByVal sxolikoEtosID As Long) As Integer
        Try
            ' Holds the number of rows whose candidate number is zero or negative.
            Dim nPlithos As Integer = 0
            Using dbConnection As New OleDbConnection(strConn)

                ' Check for 0 or Negative Arithmos Ypopsifiou
                Using dbCommand As New OleDbCommand("SELECT COUNT(*) FROM ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=? AND ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ<=0", dbConnection)
                    dbCommand.CommandType = CommandType.Text
                    dbCommand.Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)

                    dbConnection.Open()
                    If dbConnection.State = ConnectionState.Open Then
                        ' Counts only rows of this school year, so candidates of other years do
                        ' not affect the result.
                        nPlithos = dbCommand.ExecuteScalar()
                        dbConnection.Close()
                    End If
                End Using
            End Using
            ' True when no row lacks a positive number, which includes a school year with no
            ' candidates at all.
            Return If(nPlithos = 0, True, False)
        Catch ex As Exception
            clsWindowsTools.SetNormalCursor()
            MessageBox.Show("Σφάλμα στον έλεγχο για τους Αριθμούς Υποψηφίων." & vbCrLf & ex.Message, "Έλεγχος Υποψηφίων", Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Information)
            ' An error returns False, the same value as "some numbers are missing".
            Return False
        End Try
    End Function
    '****************************************************************************************************
    Public Shared Function CopyFrom(ByRef ypopsifiosFrom As clsYpopsifios) As clsYpopsifios
        ' Copies every field, including ID and Status, into a new object, so saving the copy
        ' through SaveChanges acts on the same database row as the source.
        Try
            If ypopsifiosFrom Is Nothing Then
                ' A Nothing source gives Nothing rather than an empty candidate.
                Return Nothing
            End If

            Dim ypopCopiedTo As New clsYpopsifios
            With ypopsifiosFrom
                ypopCopiedTo.ID = .ID
                ypopCopiedTo.SxolikoEtosID = .SxolikoEtosID
                ypopCopiedTo.ArithmosYpopsifiou = .ArithmosYpopsifiou
                ypopCopiedTo.Epwnymo = .Epwnymo
                ypopCopiedTo.Onoma = .Onoma
                ypopCopiedTo.Tmima = .Tmima
                ypopCopiedTo.Status = .Status
            End With
            Return ypopCopiedTo
        Catch
            ' Any exception during the copy returns Nothing without a message box, unlike the
            ' query methods.
            Return Nothing
        End Try
    End Function
    '****************************************************************************************************
    Private Shared Sub SetYpopsifiosObject(ByRef ypopsifios As clsYpopsifios, ByRef reader As OleDbDataReader)
        ' The reader must be on a row that has the columns ID, ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID, ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ,
        ' ΕΠΩΝΥΜΟ, ΟΝΟΜΑ and ΤΜΗΜΑ, as the SELECT * queries above provide; reading a missing
        ' column by name throws.
        With ypopsifios
            .ID = clsDataTools.GetDBValueLong(reader("ID"))
            .SxolikoEtosID = clsDataTools.GetDBValueLong(reader("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID"))
            .ArithmosYpopsifiou = clsDataTools.GetDBValueInteger(reader("ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ"))
            ' A database null becomes an empty string through DBNull.ToString, so such a row has a
            ' blank surname, and SaveChanges skips it unless it is Deleted.
            .Epwnymo = reader("ΕΠΩΝΥΜΟ").ToString
            .Onoma = reader("ΟΝΟΜΑ").ToString
            .Tmima = reader("ΤΜΗΜΑ").ToString
            ' Freshly loaded objects start as Normal, so SaveChanges ignores them until they are
            ' edited, deleted or renumbered.
            .Status = clsYpopsifios.StatusEnum.Normal
        End With
    End Sub
    '****************************************************************************************************
End Class
