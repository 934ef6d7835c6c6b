' Loads, saves, deletes and checks ballot rows of table ΨΗΦΟΔΕΛΤΙΑ_ΠΡΩΤΗΣ through OLE DB, mapping
' each row to a clsPsifodeltio. Each read method opens its own connection from the given
' connection string and runs a parameterized query. It passes each row to SetPsifodeltioObject, so
' that method fixes which columns every SELECT must return. Saving runs the ballot insert or
' update, the new-ID lookup and the optional voter-code update in one transaction, so they commit
' or roll back together. On an exception the methods restore the normal cursor, show a message box
' and return Nothing or False instead of throwing, so callers must check the result.
Imports System.Collections.ObjectModel
Imports System.Data
Imports System.Data.OleDb
Imports System.Windows
Imports Ekloges15Melous
Imports Sellemex.WPF.Classes
Imports MessageBox = Xceed.Wpf.Toolkit.MessageBox

Public Class clsPsifodeltioDB

    ''' <summary>
    ''' Looks up one ballot by primary key. It returns Nothing both when no row has that ID and
    ''' after an error, because the Catch reports the error itself and does not rethrow.
    ''' </summary>
    Public Shared Function GetPsifodeltio(ByVal strConn As String, ByVal ID As Long) As clsPsifodeltio

        Try

            Using conn As New OleDbConnection(strConn)

                Using cmd As New OleDbCommand("SELECT * FROM ΨΗΦΟΔΕΛΤΙΑ_ΠΡΩΤΗΣ WHERE ID=?", conn)

                    cmd.CommandType = CommandType.Text
                    ' OLE DB binds ? placeholders by position, not by the name given here, so
                    ' parameters must be added in the same order as the placeholders in the SQL
                    ' text.
                    cmd.Parameters.AddWithValue("ID", ID)

                    conn.Open()

                    If conn.State = ConnectionState.Open Then

                        ' SingleRow tells the provider that only the first row is needed, which
                        ' suits a lookup by primary key.
                        Dim rd As OleDbDataReader = cmd.ExecuteReader(CommandBehavior.SingleRow)

                        If rd.Read Then

                            Dim psifodeltio As New clsPsifodeltio
                            clsPsifodeltioDB.SetPsifodeltioObject(psifodeltio, rd)

                            Return psifodeltio

                        Else
                            Return Nothing
                        End If

                    End If

                End Using

                ' Reached only when the connection did not end up in the Open state.
                Return Nothing

            End Using

        Catch ex As Exception
            clsWindowsTools.SetNormalCursor()
            MessageBox.Show("Σφάλμα στην εύρεση του Ψηφοδελτίου με ID = " & ID & vbCrLf & ex.Message, "Εύρεση Ψηφοδελτίου", MessageBoxButton.OK, MessageBoxImage.Information)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns every ballot of a school year, sorted by ballot number, as an ObservableCollection.
    ''' An empty collection means no matching rows, while Nothing means an error was already shown
    ''' to the user.
    ''' </summary>
    Public Shared Function GetAllPsifodeltiaOfSxolikoEtos(ByVal strConn As String, ByVal sxolikoEtosID As Long) As ObservableCollection(Of clsPsifodeltio)

        Try
            Using conn As New OleDbConnection(strConn)

                Using cmd As New OleDbCommand("SELECT * FROM ΨΗΦΟΔΕΛΤΙΑ_ΠΡΩΤΗΣ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=? ORDER BY ΑΡΙΘΜΟΣ_ΨΗΦΟΔΕΛΤΙΟΥ", conn)

                    cmd.CommandType = CommandType.Text
                    cmd.Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)

                    Dim tmpList = New ObservableCollection(Of clsPsifodeltio)

                    conn.Open()

                    If conn.State = ConnectionState.Open Then

                        Dim reader As OleDbDataReader = cmd.ExecuteReader()

                        While reader.Read

                            Dim psifodeltio As New clsPsifodeltio
                            SetPsifodeltioObject(psifodeltio, reader)
                            tmpList.Add(psifodeltio)

                        End While

                        reader.Close()
                        conn.Close()

                    End If

                    ' If the connection did not open, the collection comes back empty, which looks
                    ' the same to the caller as a year with no ballots.
                    Return tmpList

                End Using

            End Using

        Catch ex As Exception
            clsWindowsTools.SetNormalCursor()
            MessageBox.Show("Σφάλμα στο διάβασμα των Ψηφοδελτίων από τη Βάση." & vbCrLf & _
                         ex.Message, _
                         "Εύρεση Ψηφοδελτίων", MessageBoxButton.OK, MessageBoxImage.Information)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Works like GetAllPsifodeltiaOfSxolikoEtos but keeps only rows that match both the school
    ''' year and the committee member. Placeholders are bound in that order, year first and member
    ''' second.
    ''' </summary>
    Public Shared Function GetAllPsifodeltiaMelousOfSxolikoEtos(ByVal strConn As String, ByVal sxolikoEtosID As Long, ByVal melosEforeftikiID As Long) As ObservableCollection(Of clsPsifodeltio)

        Try
            Using conn As New OleDbConnection(strConn)

                Using cmd As New OleDbCommand("SELECT * FROM ΨΗΦΟΔΕΛΤΙΑ_ΠΡΩΤΗΣ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=? AND ΜΕΛΟΣ_ΕΦΟΡΕΥΤΙΚΗΣ_ID=? ORDER BY ΑΡΙΘΜΟΣ_ΨΗΦΟΔΕΛΤΙΟΥ", conn)

                    With cmd
                        .CommandType = CommandType.Text
                        .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
                        .Parameters.AddWithValue("ΜΕΛΟΣ_ΕΦΟΡΕΥΤΙΚΗΣ_ID", melosEforeftikiID)
                    End With

                    Dim tmpList = New ObservableCollection(Of clsPsifodeltio)

                    conn.Open()

                    If conn.State = ConnectionState.Open Then

                        Dim reader As OleDbDataReader = cmd.ExecuteReader()

                        While reader.Read

                            ' MelosEforeftikiID is set from the filter value, and
                            ' SetPsifodeltioObject reads the same value from the row.
                            Dim psifodeltio As New clsPsifodeltio With { _
                                    .MelosEforeftikiID = melosEforeftikiID}
                            SetPsifodeltioObject(psifodeltio, reader)
                            tmpList.Add(psifodeltio)

                        End While

                        reader.Close()
                        conn.Close()

                    End If

                    Return tmpList

                End Using

            End Using

        Catch ex As Exception
            clsWindowsTools.SetNormalCursor()
            MessageBox.Show("Σφάλμα στο διάβασμα των Ψηφοδελτίων του Μέλους με ID = " & melosEforeftikiID & vbCrLf & _
                         ex.Message, _
                         "Εύρεση Ψηφοδελτίων του Μέλους της Εφορευτικής", MessageBoxButton.OK, MessageBoxImage.Information)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Αποθήκευση Ψηφοδελτίου και αποθήκευση Ψηφοφόρου ο οποιος έχει χρησιμοποιήσει το Ψηφοδέλτιο
    ''' </summary>
    ''' <param name="strConn">Το String σύνδεσης με την Βάση</param>
    ''' <param name="psifodeltio">Το Αντικείμενο Ψηφοδελτίο που θα αποθηκευθεί</param>
    ''' <param name="IsNew">Ειναι Νέο Ψηφοδέλτίο</param>
    ''' <param name="outputID">Επιστρέφει το ID του Νέου Ψηφοδελτίου που αποθηκεύθηκε στη Βάση</param>
    ''' <returns>True - αν αποθηκευθεί επιτυχώς, False - αν Σφάλμα</returns>
    ''' <remarks></remarks>
    Public Shared Function SavePsifodeltio(ByVal strConn As String, ByVal psifodeltio As clsPsifodeltio, ByVal IsNew As Boolean, ByRef outputID As Long) As Boolean

        ' A missing ballot counts as nothing to save. The method reports success without opening a
        ' connection.
        If psifodeltio Is Nothing Then Return True

        ' Passes Nothing as the voter, so the voter-code update step is skipped and only the
        ' ballot itself is written.
        Return SavePsifodeltio(strConn, psifodeltio, Nothing, IsNew, outputID)

    End Function

    ''' <summary>
    ''' Αποθήκευση Ψηφοδελτίου και αποθήκευση Ψηφοφόρου ο οποιος έχει χρησιμοποιήσει το Ψηφοδέλτιο
    ''' </summary>
    ''' <param name="strConn">Το String σύνδεσης με την Βάση</param>
    ''' <param name="psifodeltio">Το Αντικείμενο Ψηφοδελτίο που θα αποθηκευθεί</param>
    ''' <param name="psifoforos">To αντικείμενο Ψηφοφόρος του οποίου το flag ΧΡΗΣΙΜΟΠΟΙΗΘΗΚΕ μπαίνει True</param>
    ''' <param name="IsNew">Ειναι Νέο Ψηφοδέλτίο</param>
    ''' <param name="outputID">Επιστρέφει το ID του Νέου Ψηφοδελτίου που αποθηκεύθηκε στη Βάση</param>
    ''' <returns>True - αν αποθηκευθεί επιτυχώς, False - αν Σφάλμα</returns>
    ''' <remarks></remarks>
    Public Shared Function SavePsifodeltio(ByVal strConn As String, ByVal psifodeltio As clsPsifodeltio, ByVal psifoforos As clsPsifoforos, ByVal IsNew As Boolean, ByRef outputID As Long) As Boolean

        If psifodeltio Is Nothing Then Return True

        ' Declared outside the Try so the Catch can roll back. It stays Nothing if the failure
        ' happens before BeginTransaction runs.
        Dim objTran As OleDbTransaction = Nothing
        Try
            Using conn As New OleDbConnection(strConn)

                Dim cmdInsertReplaceText As String
                Dim cmdGetIDText As String = ""

                ' An insert also writes the school year and the voter code. An update never
                ' changes those two columns and finds the row by ID.
                If IsNew Then

                    cmdInsertReplaceText = "INSERT INTO ΨΗΦΟΔΕΛΤΙΑ_ΠΡΩΤΗΣ " & _
                        "(ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID, ΚΩΔΙΚΟΣ_ΨΗΦΟΦΟΡΟΥ, ΜΕΛΟΣ_ΕΦΟΡΕΥΤΙΚΗΣ_ID, " & _
                                            "ΕΓΚΥΡΟ, ΑΡΙΘΜΟΣ_ΨΗΦΟΔΕΛΤΙΟΥ, ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ_1, " & _
                                            "ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ_2, ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ_3, ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ_4, " & _
                                            "ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ_5, ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ_6, ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ_7) " & _
                                            "VALUES (?,?,?,?,?,?,?,?,?,?,?,?)"

                    ' Returns the last identity value generated on this connection, so it has to
                    ' run on the same connection, after the insert.
                    cmdGetIDText = "SELECT @@IDENTITY"

                Else

                    cmdInsertReplaceText = "UPDATE ΨΗΦΟΔΕΛΤΙΑ_ΠΡΩΤΗΣ SET " & _
                            "ΜΕΛΟΣ_ΕΦΟΡΕΥΤΙΚΗΣ_ID=?, " & _
                            "ΕΓΚΥΡΟ=?, " & _
                            "ΑΡΙΘΜΟΣ_ΨΗΦΟΔΕΛΤΙΟΥ=?, " & _
                            "ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ_1=?, " & _
                            "ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ_2=?," & _
                            "ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ_3=?, " & _
                            "ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ_4=?, " & _
                            "ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ_5=?, " & _
                            "ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ_6=?, " & _
                            "ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ_7=? " & _
                        "WHERE ID=?"
                End If

                conn.Open()

                If conn.State = ConnectionState.Open Then

                    objTran = conn.BeginTransaction

                    Dim cmdInsertReplace = conn.CreateCommand

                    With cmdInsertReplace
                        .CommandText = cmdInsertReplaceText
                        .CommandType = CommandType.Text
                        ' Parameter order must follow the placeholders of the chosen statement.
                        ' For an insert the two extra columns come first, and for an update the ID
                        ' is added last to match WHERE ID=?.
                        If IsNew Then
                            .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", psifodeltio.SxolikoEtosID)
                            .Parameters.AddWithValue("ΚΩΔΙΚΟΣ_ΨΗΦΟΦΟΡΟΥ", psifodeltio.KodikosPsifoforou)
                        End If
                        .Parameters.AddWithValue("ΜΕΛΟΣ_ΕΦΟΡΕΥΤΙΚΗΣ_ID", psifodeltio.MelosEforeftikiID)
                        .Parameters.AddWithValue("ΕΓΚΥΡΟ", psifodeltio.Egyro)
                        .Parameters.AddWithValue("ΑΡΙΘΜΟΣ_ΨΗΦΟΔΕΛΤΙΟΥ", psifodeltio.ArithmosPsifodeltiou)
                        .Parameters.AddWithValue("ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ_1", psifodeltio.ArithmosYpopsifiou1)
                        .Parameters.AddWithValue("ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ_2", psifodeltio.ArithmosYpopsifiou2)
                        .Parameters.AddWithValue("ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ_3", psifodeltio.ArithmosYpopsifiou3)
                        .Parameters.AddWithValue("ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ_4", psifodeltio.ArithmosYpopsifiou4)
                        .Parameters.AddWithValue("ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ_5", psifodeltio.ArithmosYpopsifiou5)
                        .Parameters.AddWithValue("ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ_6", psifodeltio.ArithmosYpopsifiou6)
                        .Parameters.AddWithValue("ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ_7", psifodeltio.ArithmosYpopsifiou7)
                        If Not IsNew Then .Parameters.AddWithValue("ID", psifodeltio.ID)

                        ' While a local transaction is pending on the connection, OleDb requires
                        ' each command to be enlisted in it, or execution throws.
                        .Transaction = objTran
                        .ExecuteNonQuery()
                    End With

                    Dim cmdGetIDCommand = conn.CreateCommand

                    If IsNew Then
                        With cmdGetIDCommand
                            .CommandText = cmdGetIDText
                            .CommandType = CommandType.Text

                            .Transaction = objTran
                            ' outputID is written only for a new ballot; on an update it keeps
                            ' whatever value the caller passed in. Example: if the insert produces
                            ' identity 42, ExecuteScalar returns 42 and outputID becomes 42.
                            outputID = CLng(.ExecuteScalar)
                        End With
                    End If

                    Dim InsertUpdatePsifoforos = conn.CreateCommand

                    ' The voter-code flag shares the ballot's transaction. If saving the ballot
                    ' fails, the flag is not set, and if setting the flag fails, the ballot insert
                    ' or update is rolled back.
                    If Not psifoforos Is Nothing Then

                        With InsertUpdatePsifoforos
                            .CommandType = CommandType.Text
                            .CommandText = "UPDATE ΚΩΔΙΚΟΙ_ΨΗΦΟΦΟΡΩΝ " & _
                                           "SET ΧΡΗΣΙΜΟΠΟΙΗΘΗΚΕ=TRUE " & _
                                           "WHERE ID=?"
                            .Parameters.AddWithValue("ID", psifoforos.ID)

                            .Transaction = objTran
                            .ExecuteNonQuery()
                        End With

                    End If


                    ' Commit runs only after every statement above has succeeded. Any exception
                    ' before it skips the commit and leads to the rollback in the Catch.
                    objTran.Commit()
                    conn.Close()

                    cmdInsertReplace.Dispose()
                    cmdInsertReplace = Nothing

                    cmdGetIDCommand.Dispose()
                    cmdGetIDCommand = Nothing

                    InsertUpdatePsifoforos.Dispose()
                    InsertUpdatePsifoforos = Nothing

                End If
            End Using

            Return True

        Catch ex As Exception
            clsWindowsTools.SetNormalCursor()
            MessageBox.Show("Σφάλμα στην αποθήκευση του Ψηφοδελτίου." & _
                            vbCrLf & ex.Message, "Αποθήκευση στοιχείων Ψηφοδελτίου", MessageBoxButton.OK, MessageBoxImage.Information)

            ' The rollback is wrapped in its own Try so that a failing rollback, or objTran still
            ' being Nothing, cannot throw a second exception out of the handler.
            Try
                objTran.Rollback()
            Catch
            End Try

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Deletes one ballot by ID and shows a wait cursor while it runs, restoring the normal cursor
    ''' on both the success and the error path. The affected row count is not checked, so an ID with
    ''' no row still returns True.
    ''' </summary>
    Public Shared Function DeletePsifodeltio(ByVal strConn As String, ByVal ID As Long) As Boolean

        clsWindowsTools.SetWaitCursor()

        Try

            Using conn As New OleDbConnection(strConn)
                conn.Open()
                If conn.State = ConnectionState.Open Then

                    Dim cmdDeleteObj = conn.CreateCommand

                    With cmdDeleteObj
                        .CommandText = "DELETE FROM ΨΗΦΟΔΕΛΤΙΑ_ΠΡΩΤΗΣ " & _
                                       "WHERE ID=?"
                        .CommandType = CommandType.Text
                        .Parameters.AddWithValue("ID", ID)

                        .ExecuteNonQuery()
                    End With

                    cmdDeleteObj.Dispose()

                End If
                conn.Close()
            End Using

            clsWindowsTools.SetNormalCursor()

            Return True

        Catch ex As Exception
            clsWindowsTools.SetNormalCursor()
            MessageBox.Show("Σφάλμα στη διαγραφή του Ψηφοδελτίου." & _
                            vbCrLf & ex.Message, "Διαγραφή Ψηφοδελτίου", MessageBoxButton.OK, MessageBoxImage.Information)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Tells whether a ballot number is already used within a school year. It returns True if used,
    ''' False if free, and Nothing if the connection did not open or an error occurred. When editing
    ''' with the number unchanged, the ballot's own row is counted, so only a count above 1 means a
    ''' duplicate. Example: editing ballot 5 and keeping 5 with a count of 1 gives False. Changing
    ''' it to 6 while one row already has 6 gives True.
    ''' </summary>
    Public Shared Function ExistsArithmosPsifodeltiouOfSxolikoEtos(ByVal strConn As String, ByVal sxolikoEtosID As Long, ByVal oldArithmosPsifodeltiou As Integer, ByVal arithmosPsifodeltiou As Integer, ByVal isNew As Boolean) As Boolean?

        Const baseSelectCommandText = "SELECT COUNT(*) FROM ΨΗΦΟΔΕΛΤΙΑ_ΠΡΩΤΗΣ " & _
                                      "WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=? AND ΑΡΙΘΜΟΣ_ΨΗΦΟΔΕΛΤΙΟΥ=?"

        Try
            Dim result As Integer

            ' Starts as False and is overwritten by the branches below. It becomes Nothing only if
            ' the connection did not reach the Open state.
            Dim tmpRes As Boolean? = False

            Using conn As New OleDbConnection(strConn)

                Using cmd As New OleDbCommand(baseSelectCommandText, conn)

                    cmd.CommandType = CommandType.Text
                    cmd.Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
                    cmd.Parameters.AddWithValue("ΑΡΙΘΜΟΣ_ΨΗΦΟΔΕΛΤΙΟΥ", arithmosPsifodeltiou)

                    conn.Open()
                    If conn.State = ConnectionState.Open Then
                        ' COUNT(*) returns exactly one row and one column, so ExecuteScalar gives
                        ' the count directly.
                        result = CInt(cmd.ExecuteScalar)
                        ' For a new ballot any existing row with this number is a clash. Example:
                        ' a count of 0 gives False, and a count of 1 gives True.
                        If isNew Then
                            tmpRes = (result <> 0)
                        Else
                            If oldArithmosPsifodeltiou = arithmosPsifodeltiou Then
                                tmpRes = (result > 1)
                            Else
                                tmpRes = (result <> 0)
                            End If
                        End If
                    Else
                        tmpRes = Nothing
                    End If

                End Using

            End Using

            Return tmpRes

        Catch ex As Exception
            clsWindowsTools.SetNormalCursor()
            MessageBox.Show("Σφάλμα στον έλεγχο ύπαρξης του Αριθμού Ψηφοδελτίου στη Βάση" & vbCrLf & _
                         ex.Message, _
                         "'Ελεγχος Αριθμού Ψηοδελτίου στη Βάση.", MessageBoxButton.OK, MessageBoxImage.Information)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Builds a field-by-field copy, including ID and Status, so changes to the copy leave the
    ''' source object as it was. Nothing in gives Nothing out, and the Catch also turns any
    ''' exception during copying into Nothing.
    ''' </summary>
    Public Shared Function CopyFrom(ByRef psifodeltioFrom As clsPsifodeltio) As clsPsifodeltio

        Try
            If psifodeltioFrom Is Nothing Then
                Return Nothing
            End If

            Dim tmpPsifodeltio As New clsPsifodeltio

            With psifodeltioFrom
                tmpPsifodeltio.ID = .ID
                tmpPsifodeltio.SxolikoEtosID = .SxolikoEtosID
                tmpPsifodeltio.MelosEforeftikiID = .MelosEforeftikiID
                tmpPsifodeltio.KodikosPsifoforou = .KodikosPsifoforou
                tmpPsifodeltio.ArithmosPsifodeltiou = .ArithmosPsifodeltiou
                tmpPsifodeltio.Egyro = .Egyro
                tmpPsifodeltio.ArithmosYpopsifiou1 = .ArithmosYpopsifiou1
                tmpPsifodeltio.ArithmosYpopsifiou2 = .ArithmosYpopsifiou2
                tmpPsifodeltio.ArithmosYpopsifiou3 = .ArithmosYpopsifiou3
                tmpPsifodeltio.ArithmosYpopsifiou4 = .ArithmosYpopsifiou4
                tmpPsifodeltio.ArithmosYpopsifiou5 = .ArithmosYpopsifiou5
                tmpPsifodeltio.ArithmosYpopsifiou6 = .ArithmosYpopsifiou6
                tmpPsifodeltio.ArithmosYpopsifiou7 = .ArithmosYpopsifiou7
                ' Status is copied as it is, unlike in SetPsifodeltioObject, which resets it.
                tmpPsifodeltio.Status = .Status
            End With

            Return tmpPsifodeltio

        Catch
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Maps the current reader row onto an existing ballot object, overwriting the properties set
    ''' here. The reader must already be positioned on a row by Read, and the query must return
    ''' every column named here, or Item throws.
    ''' </summary>
    Public Shared Sub SetPsifodeltioObject(ByRef psifodeltio As clsPsifodeltio, ByRef reader As OleDbDataReader)

        With psifodeltio
            .ID = clsDataTools.GetDBValueLong(reader.Item("ID"))
            .SxolikoEtosID = clsDataTools.GetDBValueLong(reader.Item("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID"))
            ' This overwrites any MelosEforeftikiID the caller set before the call, using the
            ' value stored in the row.
            .MelosEforeftikiID = clsDataTools.GetDBValueLong(reader.Item("ΜΕΛΟΣ_ΕΦΟΡΕΥΤΙΚΗΣ_ID"))
            .Egyro = clsDataTools.GetDBValueBoolean(reader.Item("ΕΓΚΥΡΟ"))
            .ArithmosPsifodeltiou = clsDataTools.GetDBValueInteger(reader.Item("ΑΡΙΘΜΟΣ_ΨΗΦΟΔΕΛΤΙΟΥ"))
            .ArithmosYpopsifiou1 = clsDataTools.GetDBValueInteger(reader.Item("ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ_1"))
            .ArithmosYpopsifiou2 = clsDataTools.GetDBValueInteger(reader.Item("ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ_2"))
            .ArithmosYpopsifiou3 = clsDataTools.GetDBValueInteger(reader.Item("ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ_3"))
            .ArithmosYpopsifiou4 = clsDataTools.GetDBValueInteger(reader.Item("ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ_4"))
            .ArithmosYpopsifiou5 = clsDataTools.GetDBValueInteger(reader.Item("ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ_5"))
            .ArithmosYpopsifiou6 = clsDataTools.GetDBValueInteger(reader.Item("ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ_6"))
            .ArithmosYpopsifiou7 = clsDataTools.GetDBValueInteger(reader.Item("ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ_7"))

            ' The voter code is read as text through ToString rather than through a clsDataTools
            ' conversion like the other columns.
            .KodikosPsifoforou = reader.Item("ΚΩΔΙΚΟΣ_ΨΗΦΟΦΟΡΟΥ").ToString
            ' An object just filled from the database is marked Normal, whatever Status it had
            ' before.
            .Status = clsPsifodeltio.StatusEnum.Normal
        End With

    End Sub

End Class
