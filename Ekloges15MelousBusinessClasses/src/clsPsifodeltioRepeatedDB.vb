' Reads, writes and deletes rows of the ΨΗΦΟΔΕΛΤΙΑ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ table through OleDb and maps them
' to clsPsifodeltioRepeated objects. Every method that returns ballots passes each row through
' SetPsifodeltioRepeatedObject, so the column-to-property mapping lives in one place. Each call
' opens its own connection from the passed connection string, and no connection or state is shared
' between calls. The database methods do not throw: on an exception they reset the cursor, show a
' message box and return Nothing or False. Saving a ballot can also flag a voter code as used in
' ΚΩΔΙΚΟΙ_ΨΗΦΟΦΟΡΩΝ within the same transaction.
Imports System.Data.OleDb
Imports Sellemex.WPF.Classes
Imports System.Collections.ObjectModel
Imports Xceed.Wpf.Toolkit


Public Class clsPsifodeltioRepeatedDB

   ''' <summary>
   ''' Loads one ballot by primary key. It returns Nothing when no row matches, when the connection
   ''' did not open, or after an error has been shown to the user.
   ''' </summary>
   Public Shared Function GetPsifodeltioRepeated(strConn As String, ID As Long) As clsPsifodeltioRepeated

      Try
         Using cn As New OleDbConnection(strConn)
            ' OleDb binds ? placeholders by position, not by name, so the parameter name given
            ' below only labels the value. The same holds for every command in this class.
            Using cmd As New OleDbCommand("SELECT * FROM ΨΗΦΟΔΕΛΤΙΑ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ WHERE ID=?", cn)
               With cmd
                  .CommandType = CommandType.Text
                  .Parameters.AddWithValue("ID", ID)
               End With
               cn.Open()
               If cn.State = ConnectionState.Open Then
                  ' SingleRow asks the provider for at most one row, since the ID selects a single
                  ' ballot.
                  Dim reader As OleDbDataReader = cmd.ExecuteReader(CommandBehavior.SingleRow)
                  If reader.Read Then
                     Dim obj As New clsPsifodeltioRepeated
                     SetPsifodeltioRepeatedObject(obj, reader)
                     Return obj
                  Else
                     Return Nothing
                  End If
               End If
            End Using
            Return Nothing
         End Using

      Catch ex As Exception
         clsWindowsTools.SetNormalCursor()
         MessageBox.Show("Σφάλμα στην εύρεση του Ψηφοδελτίου Επαναληπτικής με ID = " & ID & vbCrLf & ex.Message, "Εύρεση Ψηφοδελτίου Επαναληπτικής", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information)
         Return Nothing
      End Try

   End Function

   ''' <summary>
   ''' Returns all ballots of one school year, ordered by ballot number. An empty collection means
   ''' there were no rows, while Nothing means the read failed.
   ''' </summary>
   Public Shared Function GetAllPsifodeltiaRepeatedOfSxolikoEtos(strConn As String, sxolikoEtosID As Long) As ObservableCollection(Of clsPsifodeltioRepeated)

      Dim obj As clsPsifodeltioRepeated
      Dim objColl As ObservableCollection(Of clsPsifodeltioRepeated)
      Dim reader As OleDbDataReader

      Try
         Using cn As New OleDbConnection(strConn)
            Using cmd As New OleDbCommand("SELECT * FROM ΨΗΦΟΔΕΛΤΙΑ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=? ORDER BY ΑΡΙΘΜΟΣ_ΨΗΦΟΔΕΛΤΙΟΥ", cn)
               With cmd
                  .CommandType = CommandType.Text
                  .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
               End With
               objColl = New ObservableCollection(Of clsPsifodeltioRepeated)
               cn.Open()
               If cn.State = ConnectionState.Open Then
                  reader = cmd.ExecuteReader()
                  Do While reader.Read
                     obj = New clsPsifodeltioRepeated
                     SetPsifodeltioRepeatedObject(obj, reader)
                     objColl.Add(obj)
                  Loop
                  reader.Close()
                  cn.Close()
               End If
            End Using
         End Using
         Return objColl

      Catch ex As Exception
         clsWindowsTools.SetNormalCursor()
         MessageBox.Show("Σφάλμα στο διάβασμα των Ψηφοδελτίων Επαναληπτικής από τη Βάση." & vbCrLf & ex.Message, "Εύρεση Ψηφοδελτίων Επαναληπτικής", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information)
         Return Nothing
      End Try

   End Function

   ''' <summary>
   ''' Works like the school-year query but is narrowed to the ballots of one committee member,
   ''' still ordered by ballot number.
   ''' </summary>
   Public Shared Function GetAllPsifodeltiaRepeatedMelousOfSxolikoEtos(strConn As String,
                                                                       sxolikoEtosID As Long,
                                                                       melosEforeftikiID As Long) _
                                                               As ObservableCollection(Of clsPsifodeltioRepeated)

      Dim obj As clsPsifodeltioRepeated
      Dim objColl As ObservableCollection(Of clsPsifodeltioRepeated)
      Dim reader As OleDbDataReader

      Try
         Using cn As New OleDbConnection(strConn)
            Using cmd As New OleDbCommand("SELECT * FROM ΨΗΦΟΔΕΛΤΙΑ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=? AND ΜΕΛΟΣ_ΕΦΟΡΕΥΤΙΚΗΣ_ID=? ORDER BY ΑΡΙΘΜΟΣ_ΨΗΦΟΔΕΛΤΙΟΥ", cn)
               With cmd
                  .CommandType = CommandType.Text
                  .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
                  .Parameters.AddWithValue("ΜΕΛΟΣ_ΕΦΟΡΕΥΤΙΚΗΣ_ID", melosEforeftikiID)
               End With
               objColl = New ObservableCollection(Of clsPsifodeltioRepeated)
               cn.Open()
               If cn.State = ConnectionState.Open Then
                  reader = cmd.ExecuteReader()
                  Do While reader.Read
                     ' The member is also the filter argument; SetPsifodeltioRepeatedObject
                     ' reads the same value from the row.
                     obj = New clsPsifodeltioRepeated() With {.MelosEforeftikiID = melosEforeftikiID}
                     SetPsifodeltioRepeatedObject(obj, reader)
                     objColl.Add(obj)
                  Loop
                  reader.Close()
                  cn.Close()
               End If
            End Using
         End Using
         Return objColl

      Catch ex As Exception
         clsWindowsTools.SetNormalCursor()
         MessageBox.Show("Σφάλμα στο διάβασμα των Ψηφοδελτίων Επαναληπτικής του Μέλους με ID = " & melosEforeftikiID & vbCrLf & ex.Message,
                         "Εύρεση Ψηφοδελτίων Επαναληπτικής του Μέλους της Εφορευτικής",
                         System.Windows.MessageBoxButton.OK,
                         System.Windows.MessageBoxImage.Information)
         Return Nothing
      End Try

   End Function

   ''' <summary>
   ''' Saves a ballot without marking any voter code as used. A Nothing ballot counts as nothing to
   ''' save and reports success.
   ''' </summary>
   Public Shared Function SavePsifodeltioRepeated(strConn As String, psifodeltioRepeated As clsPsifodeltioRepeated, IsNew As Boolean, ByRef outputID As Long) As Boolean

      If psifodeltioRepeated Is Nothing Then Return True
      Return SavePsifodeltioRepeated(strConn, psifodeltioRepeated, Nothing, IsNew, outputID)

   End Function

   ''' <summary>
   ''' Inserts or updates a ballot inside one transaction. When psifoforos is given, it also marks
   ''' that voter code as used in the same transaction, so both changes commit together or neither
   ''' does. On insert the new key comes back through outputID; on update outputID is left
   ''' untouched. It returns False after showing the error and attempting a rollback.
   ''' </summary>
   Public Shared Function SavePsifodeltioRepeated(strConn As String, psifodeltioRepeated As clsPsifodeltioRepeated, psifoforos As clsPsifoforos, IsNew As Boolean, ByRef outputID As Long) As Boolean

      If psifodeltioRepeated Is Nothing Then Return True

      Dim txn As OleDbTransaction
      Dim cn As OleDbConnection
      Dim sql, sqlSelect As String
      Dim cmd, cmdGetId, cmdUse As OleDbCommand

      Try
         cn = New OleDbConnection(strConn)
         Try
            sqlSelect = ""
            If IsNew Then
               ' The INSERT writes all seven columns, including the school year and the voter
               ' code, which the UPDATE below never changes.
               sql = "INSERT INTO ΨΗΦΟΔΕΛΤΙΑ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ " &
                     "(ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID, ΚΩΔΙΚΟΣ_ΨΗΦΟΦΟΡΟΥ, ΜΕΛΟΣ_ΕΦΟΡΕΥΤΙΚΗΣ_ID, " &
                     "ΕΓΚΥΡΟ, ΑΡΙΘΜΟΣ_ΨΗΦΟΔΕΛΤΙΟΥ, ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ_ΤΑΚΤΙΚΟ, " &
                     "ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ_ΑΝΑΠΛΗΡΩΜΑΤΙΚΟ) " &
                     "VALUES (?,?,?,?,?,?,?)"
               ' @@IDENTITY returns the last identity generated on this connection, so it must run
               ' on the same connection and transaction right after the INSERT.
               sqlSelect = "SELECT @@IDENTITY"
            Else
               sql = "UPDATE ΨΗΦΟΔΕΛΤΙΑ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ " &
                     "SET ΜΕΛΟΣ_ΕΦΟΡΕΥΤΙΚΗΣ_ID=?, ΕΓΚΥΡΟ=?, ΑΡΙΘΜΟΣ_ΨΗΦΟΔΕΛΤΙΟΥ=?, " &
                     "ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ_ΤΑΚΤΙΚΟ=?, ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ_ΑΝΑΠΛΗΡΩΜΑΤΙΚΟ=? " &
                     "WHERE ID=?"
            End If

            cn.Open()

            If cn.State = ConnectionState.Open Then

               txn = cn.BeginTransaction()

               cmd = cn.CreateCommand
               With cmd
                  .CommandText = sql
                  .CommandType = CommandType.Text
                  ' Parameters are added in the exact order of the ? marks. For INSERT the two
                  ' leading columns come first; for UPDATE the shared five are followed by ID for
                  ' the WHERE clause. Reordering these lines writes values into the wrong columns
                  ' without any error.
                  If IsNew Then
                     .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", psifodeltioRepeated.SxolikoEtosID)
                     .Parameters.AddWithValue("ΚΩΔΙΚΟΣ_ΨΗΦΟΦΟΡΟΥ", psifodeltioRepeated.KodikosPsifoforou)
                  End If
                  .Parameters.AddWithValue("ΜΕΛΟΣ_ΕΦΟΡΕΥΤΙΚΗΣ_ID", psifodeltioRepeated.MelosEforeftikiID)
                  .Parameters.AddWithValue("ΕΓΚΥΡΟ", psifodeltioRepeated.Egyro)
                  .Parameters.AddWithValue("ΑΡΙΘΜΟΣ_ΨΗΦΟΔΕΛΤΙΟΥ", psifodeltioRepeated.ArithmosPsifodeltiou)
                  .Parameters.AddWithValue("ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ_ΤΑΚΤΙΚΟ", psifodeltioRepeated.ArithmosYpopsifiouForTaktika)
                  .Parameters.AddWithValue("ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ_ΑΝΑΠΛΗΡΩΜΑΤΙΚΟ", psifodeltioRepeated.ArithmosYpopsifiouForAnapliromatika)
                  If Not IsNew Then .Parameters.AddWithValue("ID", psifodeltioRepeated.ID)
                  .Transaction = txn
                  .ExecuteNonQuery()
               End With

               cmdGetId = cn.CreateCommand
               If IsNew Then
                  With cmdGetId
                     .CommandText = sqlSelect
                     .CommandType = CommandType.Text
                     .Transaction = txn
                     ' ExecuteScalar returns an Object that CLng converts. For example, if the
                     ' insert produced key 57, outputID becomes 57.
                     outputID = CLng(.ExecuteScalar)
                  End With
               End If

               cmdUse = cn.CreateCommand
               If psifoforos IsNot Nothing Then
                  With cmdUse
                     .CommandType = CommandType.Text
                     ' Sets the used flag on the voter code row whose ID matches the given
                     ' psifoforos.
                     .CommandText = "UPDATE ΚΩΔΙΚΟΙ_ΨΗΦΟΦΟΡΩΝ SET ΧΡΗΣΙΜΟΠΟΙΗΘΗΚΕ=TRUE WHERE ID=?"
                     .Parameters.AddWithValue("ID", psifoforos.ID)
                     .Transaction = txn
                     .ExecuteNonQuery()
                  End With
               End If

               ' The commit is reached only after the insert or update, the identity read and the
               ' voter-code update have all succeeded. Any exception before this point jumps to
               ' the outer Catch.
               txn.Commit()
               cn.Close()
               cmd.Dispose()
               cmd = Nothing
               cmdGetId.Dispose()
               cmdGetId = Nothing
               cmdUse.Dispose()
               cmdUse = Nothing

            End If
         Finally
            ' Runs whether the block succeeded or threw, releasing the connection before control
            ' reaches Return True or the outer Catch.
            If cn IsNot Nothing Then cn.Dispose()
         End Try
         Return True

      Catch ex As Exception
         clsWindowsTools.SetNormalCursor()
         MessageBox.Show("Σφάλμα στην αποθήκευση του Ψηφοδελτίου Επαναληπτικής." & vbCrLf & ex.Message, "Αποθήκευση στοιχείων Ψηφοδελτίου Επαναληπτικής", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information)
         Try
            txn.Rollback()
         Catch
         End Try
         Return False
      End Try

   End Function

   ''' <summary>
   ''' Deletes a ballot by ID while a wait cursor is shown. It returns True even when no row had
   ''' that ID, because the affected-row count is not checked.
   ''' </summary>
   Public Shared Function DeletePsifodeltioRepeated(strConn As String, ID As Long) As Boolean

      clsWindowsTools.SetWaitCursor()

      Dim cmdDel As OleDbCommand

      Try
         Using cn As New OleDbConnection(strConn)
            cn.Open()
            If cn.State = ConnectionState.Open Then
               cmdDel = cn.CreateCommand()
               With cmdDel
                  .CommandText = "DELETE FROM ΨΗΦΟΔΕΛΤΙΑ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ WHERE ID=?"
                  .CommandType = CommandType.Text
                  .Parameters.AddWithValue("ID", ID)
                  .ExecuteNonQuery()
               End With
               cmdDel.Dispose()
            End If
            cn.Close()
         End Using
         clsWindowsTools.SetNormalCursor()
         Return True

      Catch ex As Exception
         clsWindowsTools.SetNormalCursor()
         MessageBox.Show("Σφάλμα στη διαγραφή του Ψηφοδελτίου Επαναληπτικής." & vbCrLf & ex.Message, "Διαγραφή Ψηφοδελτίου Επαναληπτικής", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information)
         Return False
      End Try

   End Function

   ''' <summary>
   ''' Checks whether a ballot number is already taken within a school year. It returns True for a
   ''' clash and False for none. It returns Nothing if the connection did not open or the query
   ''' failed.
   ''' </summary>
   Public Shared Function ExistsArithmosPsifodeltiouRepeatedOfSxolikoEtos(strConn As String, sxolikoEtosID As Long, oldArithmosPsifodeltiou As Integer, arithmosPsifodeltiou As Integer, isNew As Boolean) As Boolean?

      Dim count As Integer

      Try
         Dim exists As Boolean? = False
         Using cn As New OleDbConnection(strConn)
            Using cmd As New OleDbCommand("SELECT COUNT(*) FROM ΨΗΦΟΔΕΛΤΙΑ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=? AND ΑΡΙΘΜΟΣ_ΨΗΦΟΔΕΛΤΙΟΥ=?", cn)
               With cmd
                  .CommandType = CommandType.Text
                  .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
                  .Parameters.AddWithValue("ΑΡΙΘΜΟΣ_ΨΗΦΟΔΕΛΤΙΟΥ", arithmosPsifodeltiou)
               End With
               cn.Open()
               If cn.State = ConnectionState.Open Then
                  count = CInt(cmd.ExecuteScalar)
                  ' A new ballot clashes with any existing row that carries the same number.
                  If isNew Then
                     exists = count <> 0
                  Else
                     ' When editing with the number unchanged, the edited row itself is counted,
                     ' so only a second row is a clash. Keeping number 12 with a count of 1 gives
                     ' False; a count of 2 gives True. If the number changed, for example from 12
                     ' to 15, any row already numbered 15 is a clash.
                     If oldArithmosPsifodeltiou = arithmosPsifodeltiou Then
                        exists = count > 1
                     Else
                        exists = count <> 0
                     End If
                  End If
               Else
                  ' Assigning Nothing to a Boolean? leaves it without a value, which callers must
                  ' handle separately from False.
                  exists = Nothing
               End If
            End Using
         End Using
         Return exists

      Catch ex As Exception
         clsWindowsTools.SetNormalCursor()
         MessageBox.Show("Σφάλμα στον έλεγχο ύπαρξης του Αριθμού Ψηφοδελτίου Επαναληπτικής στη Βάση" & vbCrLf & ex.Message, "'Ελεγχος Αριθμού Ψηοδελτίου Επαναληπτικής στη Βάση.", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information)
         Return Nothing
      End Try

   End Function

   ''' <summary>
   ''' Builds a separate object carrying the ballot's ID, school year, member, number, validity,
   ''' candidate numbers and Status. It returns Nothing for a Nothing input or on any exception.
   ''' </summary>
   Public Shared Function CopyFrom(ByRef psifodeltioRepeatedFrom As clsPsifodeltioRepeated) As clsPsifodeltioRepeated

      Try
         If psifodeltioRepeatedFrom Is Nothing Then Return Nothing
         Dim obj As New clsPsifodeltioRepeated
         With psifodeltioRepeatedFrom
            obj.ID = .ID
            obj.SxolikoEtosID = .SxolikoEtosID
            obj.MelosEforeftikiID = .MelosEforeftikiID
            obj.ArithmosPsifodeltiou = .ArithmosPsifodeltiou
            obj.Egyro = .Egyro
            obj.ArithmosYpopsifiouForTaktika = .ArithmosYpopsifiouForTaktika
            obj.ArithmosYpopsifiouForAnapliromatika = .ArithmosYpopsifiouForAnapliromatika
            obj.Status = .Status
         End With
         Return obj
      Catch
         Return Nothing
      End Try

   End Function

   ''' <summary>
   ''' Fills the object from the current reader row and marks it Normal, since it matches the stored
   ''' row. ΚΩΔΙΚΟΣ_ΨΗΦΟΦΟΡΟΥ is not read here.
   ''' </summary>
   Public Shared Sub SetPsifodeltioRepeatedObject(ByRef psifodeltioRepeated As clsPsifodeltioRepeated, ByRef reader As OleDbDataReader)

      ' Column names must match the table exactly, because these readers come from SELECT *. The
      ' clsDataTools helpers turn each field into the property's type.
      With psifodeltioRepeated
         .ID = clsDataTools.GetDBValueLong(reader("ID"))
         .SxolikoEtosID = clsDataTools.GetDBValueLong(reader("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID"))
         .MelosEforeftikiID = clsDataTools.GetDBValueLong(reader("ΜΕΛΟΣ_ΕΦΟΡΕΥΤΙΚΗΣ_ID"))
         .Egyro = clsDataTools.GetDBValueBoolean(reader("ΕΓΚΥΡΟ"))
         .ArithmosPsifodeltiou = clsDataTools.GetDBValueInteger(reader("ΑΡΙΘΜΟΣ_ΨΗΦΟΔΕΛΤΙΟΥ"))
         .ArithmosYpopsifiouForTaktika = clsDataTools.GetDBValueInteger(reader("ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ_ΤΑΚΤΙΚΟ"))
         .ArithmosYpopsifiouForAnapliromatika = clsDataTools.GetDBValueInteger(reader("ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ_ΑΝΑΠΛΗΡΩΜΑΤΙΚΟ"))
         .Status = clsPsifodeltioRepeated.StatusEnum.Normal
      End With

   End Sub

End Class
