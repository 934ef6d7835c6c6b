' Shared functions that read repeated-round candidate data from an OleDb database for one school
' year, joining each ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ or ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ_ΚΛΗΡΩΣΗ row to
' ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ to get the candidate number, surname, name and class. Each function opens its
' own connection from the given connection string, binds positional ? parameters, and turns the
' result into a list or a count. On any exception each function resets the cursor, shows a message
' box, and returns Nothing, or -1 for the count. A type value of 3 is special in the count and in
' the in-progress list: there the type filter is dropped and every type for the year is covered.
' Each row of the draw-table read is turned into an object by the private setter at the end, so
' its column names are tied to the SELECT aliases.
Imports System.Windows
Imports Sellemex.WPF.Classes.clsWindowsTools
Imports Sellemex.WPF.Classes.clsDataTools

Public Class clsYpopsifiosRepeatedKlirosiDB

    ' Businness class for table "ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ_ΚΛΗΡΩΣΗ".


    '--------------------------------------------------------------------------------------------
    ' ΕΚΤΕΛΕΣΗ ΚΛΗΡΩΣΗΣ ΥΠΟΨΗΦΙΩΝ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ
    '--------------------------------------------------------------------------------------------

#Region "SELECT FROM ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ_ΚΛΗΡΩΣΗ"
    ''' <summary>
    ''' Returns every ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ_ΚΛΗΡΩΣΗ row of the school year, ordered by type, then
    ''' candidate number, surname and name. The INNER JOIN leaves out any row whose
    ''' ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID has no match in ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ. An empty list means no rows, and
    ''' Nothing means an error.
    ''' </summary>
    Public Shared Function GetAllYpopsifioiRepeatedKlirosiOfSxolikoEtos(ByVal strConn As String, ByVal sxolikoEtosID As Long) As List(Of clsYpopsifiosRepeatedKlirosi)

        Try
            Using conn As New OleDb.OleDbConnection(strConn)

                ' The double-underscore aliases are the exact names that
                ' SetYpopsifiosRepeatedKlirosiObject reads. If an alias here is renamed without
                ' changing it there, the reader lookup throws, and the Catch turns that into
                ' Nothing.
                Dim sql As String = "SELECT ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ_ΚΛΗΡΩΣΗ.ID AS ΥΠΟΨΗΦΙΟΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ_ΚΛΗΡΩΣΗ__ID, ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ_ΚΛΗΡΩΣΗ.ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID As ΣΧΟΛΙΚΟ_ΕΤΟΣ__ID ," _
                                               & " ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ_ΚΛΗΡΩΣΗ.ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID As ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ__ID ," _
                                               & " ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ_ΚΛΗΡΩΣΗ.ΤΥΠΟΣ AS ΤΥΠΟΣ, ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ_ΚΛΗΡΩΣΗ.ΚΛΗΡΩΘΗΚΕ AS ΚΛΗΡΩΘΗΚΕ," _
                                               & " ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ AS ΑΡΙΘΜΟΣ__ΥΠΟΨΗΦΙΟΥ ," _
                                               & " ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΕΠΩΝΥΜΟ AS ΥΠΟΨΗΦΙΟΣ__ΕΠΩΝΥΜΟ, ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΟΝΟΜΑ AS ΥΠΟΨΗΦΙΟΣ__ΟΝΟΜΑ, ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΤΜΗΜΑ AS ΥΠΟΨΗΦΙΟΣ__ΤΜΗΜΑ   " _
                                               & " FROM ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ_ΚΛΗΡΩΣΗ INNER JOIN ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ ON ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ_ΚΛΗΡΩΣΗ.ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID = ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ID    " _
                                               & " WHERE ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ_ΚΛΗΡΩΣΗ.ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=?   " _
                                               & " ORDER BY  ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ_ΚΛΗΡΩΣΗ.ΤΥΠΟΣ, ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ, ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΕΠΩΝΥΜΟ, ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΟΝΟΜΑ;"

                Using comm As New OleDb.OleDbCommand(sql, conn)

                    comm.CommandType = CommandType.Text
                    ' OleDb binds ? placeholders by position, not by name, so this name is only a
                    ' label. The order of the AddWithValue calls is what has to match the
                    ' placeholders.
                    comm.Parameters.AddWithValue("ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ_ΚΛΗΡΩΣΗ.ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)

                    Dim list As New List(Of clsYpopsifiosRepeatedKlirosi)

                    conn.Open()
                    ' If the connection does not report Open, no query runs and the empty list is
                    ' returned as if there were no rows.
                    If conn.State = ConnectionState.Open Then

                        Dim reader As OleDb.OleDbDataReader
                        reader = comm.ExecuteReader()

                        Do While reader.Read()
                            Dim ypopsifiosRepeatedKlriosi As New clsYpopsifiosRepeatedKlirosi
                            ' The reader is passed while positioned on the current row, so the
                            ' setter must be called only after Read has returned True.
                            SetYpopsifiosRepeatedKlirosiObject(ypopsifiosRepeatedKlriosi, reader)
                            list.Add(ypopsifiosRepeatedKlriosi)
                        Loop

                        ' Close reader
                        reader.Close()
                        ' Close connection
                        conn.Close()
                    End If

                    ' Returning from inside the Using blocks still disposes the command and the
                    ' connection.
                    Return list
                End Using
            End Using


        Catch ex As Exception
            ' The caller gets Nothing rather than an empty list, so it has to test for Nothing
            ' before using the result.
            SetNormalCursor()
            Xceed.Wpf.Toolkit.MessageBox.Show("Σφάλμα στο διάβασμα των Υποψηφίων της Επαναληπτικής για Κλήρωση" & vbCrLf & ex.Message, "Εύρεση των Υποψηφίων της Επαναληπτικής για Κλήρωση", MessageBoxButton.OK, MessageBoxImage.Information)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ, not the ΚΛΗΡΩΣΗ table, and returns the matching
    ''' ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ ids for one year and one type, in candidate-number order. Unlike the count
    ''' function, type 3 gets no special handling here, so it filters on ΤΥΠΟΣ=3 like any other
    ''' value.
    ''' </summary>
    Public Shared Function GetIDsYpopsifionRepeatedOfSxolikoEtos(ByVal strConn As String, ByVal sxolikoEtosID As Long,
                                                                 ByVal typosYpopsifiouRepeated As Byte) As List(Of Long)

        Try
            Using conn As New OleDb.OleDbConnection(strConn)

                Dim sql As String = "SELECT ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ID AS ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ__ID FROM ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ INNER JOIN ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ ON ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID = ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ID WHERE ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=? AND ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΤΥΠΟΣ=?  ORDER BY ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΤΥΠΟΣ, ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ"

                Using comm As New OleDb.OleDbCommand(sql, conn)

                    comm.CommandType = CommandType.Text
                    comm.Parameters.AddWithValue("ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
                    ' The placeholders are positional, so the year must be added first and the
                    ' type second, matching their order in the WHERE clause.
                    comm.Parameters.AddWithValue("ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΤΥΠΟΣ", typosYpopsifiouRepeated)

                    Dim list As New List(Of Long)

                    conn.Open()
                    If conn.State = ConnectionState.Open Then

                        Dim reader As OleDb.OleDbDataReader
                        reader = comm.ExecuteReader()

                        Do While reader.Read()
                            ' The column is read by the alias ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ__ID given in the
                            ' SELECT, not by the table-qualified column name.
                            list.Add(GetDBValueInteger(reader("ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ__ID")))
                        Loop

                        ' Close reader
                        reader.Close()
                        ' Close connection
                        conn.Close()
                    End If

                    Return list
                End Using
            End Using


        Catch ex As Exception
            SetNormalCursor()
            Xceed.Wpf.Toolkit.MessageBox.Show("Σφάλμα στο διάβασμα των IDs των Υποψηφίων Επαναληπτικής από τη Βάση" & vbCrLf & ex.Message, "Εύρεση των IDs των Υποψηφίων Επαναληπτικής", MessageBoxButton.OK, MessageBoxImage.Information)
            ' Nothing tells the caller that the read failed; an empty list would mean the year and
            ' type have no candidates.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Uses the same join, filter and order as the ids function but returns candidate numbers.
    ''' Because only one type is selected, the list comes back sorted by ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ.
    ''' </summary>
    Public Shared Function GetArithmoiYpopsifionRepeatedOfSxolikoEtos(ByVal strConn As String, ByVal sxolikoEtosID As Long,
                                                                      ByVal typosYpopsifiouRepeated As Byte) As List(Of Integer)

        Try
            Using conn As New OleDb.OleDbConnection(strConn)

                Dim sql As String = "SELECT ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ AS ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ__ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ FROM ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ INNER JOIN ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ ON ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID = ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ID WHERE ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=? AND ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΤΥΠΟΣ=?  ORDER BY ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΤΥΠΟΣ, ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ"

                Using comm As New OleDb.OleDbCommand(sql, conn)

                    comm.CommandType = CommandType.Text
                    comm.Parameters.AddWithValue("ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
                    ' As above, the year must bind before the type because OleDb ignores these
                    ' names.
                    comm.Parameters.AddWithValue("ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΤΥΠΟΣ", typosYpopsifiouRepeated)

                    Dim list As New List(Of Integer)

                    conn.Open()
                    If conn.State = ConnectionState.Open Then

                        Dim reader As OleDb.OleDbDataReader
                        reader = comm.ExecuteReader()

                        Do While reader.Read()
                            list.Add(GetDBValueInteger(reader("ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ__ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ")))
                        Loop

                        ' Close reader
                        reader.Close()
                        ' Close connection
                        conn.Close()
                    End If

                    Return list
                End Using
            End Using


        Catch ex As Exception
            SetNormalCursor()
            ' This handler uses the System.Windows MessageBox imported at the top, while the other
            ' functions call the Xceed one; both take the same text, caption, button and icon
            ' arguments.
            MessageBox.Show("Σφάλμα στο διάβασμα των Αριθμών των Υποψηφίων Επαναληπτικής από τη Βάση" & vbCrLf & ex.Message, "Εύρεση των Αριθμών των Υποψηφίων Επαναληπτικής", MessageBoxButton.OK, MessageBoxImage.Information)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Counts ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ rows for the year. For example, type 1 counts only rows with
    ''' ΤΥΠΟΣ=1, while type 3 counts the rows of every type for that year. The result is 0 if the
    ''' connection never opens and -1 on an exception, so callers can tell a failure from an empty
    ''' year.
    ''' </summary>
    Public Shared Function GetPlithosYpopsifionRepeatedOfSxolikoEtos(ByVal strConn As String, ByVal sxolikoEtosID As Long,
                                                                     ByVal typosYpopsifiouRepeated As Byte) As Integer

        Try
            Dim retVal As Integer = 0

            Using conn As New OleDb.OleDbConnection(strConn)

                Dim sql As String = ""
                ' The same type test appears again when parameters are added. Both tests must
                ' agree, or the number of ? placeholders will not match the number of parameters.
                If typosYpopsifiouRepeated <> 3 Then
                    ' Τυπικοί Αντικαταστάτες
                    sql = "SELECT COUNT(*) FROM ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=? AND ΤΥΠΟΣ=?"
                Else
                    ' Αναπληρωματικοί
                    sql = "SELECT COUNT(*) FROM ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=?"
                End If

                Using comm As New OleDb.OleDbCommand(sql, conn)

                    comm.CommandType = CommandType.Text
                    comm.Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
                    If typosYpopsifiouRepeated <> 3 Then
                        comm.Parameters.AddWithValue("ΤΥΠΟΣ", typosYpopsifiouRepeated)
                    End If

                    conn.Open()
                    If conn.State = ConnectionState.Open Then
                        ' COUNT(*) without GROUP BY always yields exactly one row, so
                        ' ExecuteScalar returns a number that CInt can convert.
                        retVal = CInt(comm.ExecuteScalar())

                        conn.Close()
                    End If
                End Using
            End Using

            Return retVal


        Catch ex As Exception
            SetNormalCursor()
            MessageBox.Show("Σφάλμα στον υπολογισμό του πλήθους των Υποψηφίων Επαναληπτικής από τη Βάση" & vbCrLf & ex.Message, "Υπολογισμός πλήθους των Υποψηφίων Επαναληπτικής", MessageBoxButton.OK, MessageBoxImage.Information)
            ' -1 is outside the range of any real count, which is what lets it act as the error
            ' signal.
            Return -1
        End Try
    End Function


    ''' <summary>
    ''' Builds the list shown while repeated-round ballots are being entered. Type 3 returns all
    ''' types for the year, ordered by type and then candidate number; any other value returns only
    ''' that type. Turning each row into an object is left to
    ''' clsApotelesmaRepeatedInProgressDB.SetYpopsifiosRepeatedForApotelesmaRepeatedInProgressObject,
    ''' which reads the single-underscore aliases selected here.
    ''' </summary>
    Public Shared Function GetAllYpopsifioiRepeatedForApotelesmaRepeatedInProgress(ByVal strConn As String,
                                                                           ByVal sxolikoEtosID As Long,
                                                                           ByVal typosYpopsifiou As Byte) As List(Of clsApotelesmaInProgress)

        Try
            Using conn As New OleDb.OleDbConnection(strConn)

                Dim sql As String
                ' The two SQL strings differ only in their WHERE clause. The type-3 version has a
                ' single placeholder, which is why the type parameter further down is added only
                ' when the type is not 3.
                If typosYpopsifiou <> 3 Then
                    sql = "SELECT ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ID AS ID, ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID AS ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID, " _
                          & " ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID AS ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID ," _
                          & " ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΤΥΠΟΣ AS ΤΥΠΟΣ ," _
                          & " ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ AS ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ, ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΕΠΩΝΥΜΟ AS ΕΠΩΝΥΜΟ, ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΟΝΟΜΑ AS ΟΝΟΜΑ, ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΤΜΗΜΑ AS ΤΜΗΜΑ" _
                          & " FROM ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ INNER JOIN ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ ON ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID = ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ID" _
                          & " WHERE ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=? AND ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΤΥΠΟΣ=? " _
                          & " ORDER BY ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΤΥΠΟΣ, ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ;"
                Else
                    ' Αναπληρωματικοί - Επιλαχόντες
                    sql = "SELECT ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ID AS ID, ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID AS ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID, " _
                          & " ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID AS ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID ," _
                          & " ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΤΥΠΟΣ AS ΤΥΠΟΣ ," _
                          & " ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ AS ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ, ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΕΠΩΝΥΜΟ AS ΕΠΩΝΥΜΟ, ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΟΝΟΜΑ AS ΟΝΟΜΑ, ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΤΜΗΜΑ AS ΤΜΗΜΑ" _
                          & " FROM ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ INNER JOIN ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ ON ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID = ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ID" _
                          & " WHERE ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=? " _
                          & " ORDER BY ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΤΥΠΟΣ, ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ;"
                End If

                Using comm As New OleDb.OleDbCommand(sql, conn)

                    comm.CommandType = CommandType.Text
                    ' The year is always the first placeholder in both SQL variants, so it is
                    ' added unconditionally and first.
                    comm.Parameters.AddWithValue("ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
                    If typosYpopsifiou <> 3 Then
                        ' Τυπικοί Αντικαταστάτες
                        comm.Parameters.AddWithValue("ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΤΥΠΟΣ", typosYpopsifiou)
                    End If

                    Dim list As New List(Of clsApotelesmaInProgress)

                    conn.Open()
                    If conn.State = ConnectionState.Open Then

                        Dim reader As OleDb.OleDbDataReader
                        reader = comm.ExecuteReader()

                        Do While reader.Read()
                            Dim ypopsifiosRepeatedInProgress As New clsApotelesmaInProgress
                            clsApotelesmaRepeatedInProgressDB.SetYpopsifiosRepeatedForApotelesmaRepeatedInProgressObject(ypopsifiosRepeatedInProgress, reader)
                            list.Add(ypopsifiosRepeatedInProgress)
                        Loop

                        ' Close reader
                        reader.Close()
                        ' Close connection
                        conn.Close()
                    End If

                    Return list
                End Using
            End Using


        Catch ex As Exception
            SetNormalCursor()
            Xceed.Wpf.Toolkit.MessageBox.Show("Σφάλμα στο διάβασμα των Υποψήφιων Επαναληπτικής για την εμφάνιση της προοόδου καταχώρησης των Ψηφοδελτίων Επαναληπτικής " & vbCrLf & ex.Message, "Εύρεση των Υποψηφίων Επαναληπτικής", MessageBoxButton.OK, MessageBoxImage.Information)
            ' Nothing again marks failure, as distinct from an empty list for a year with no
            ' candidates.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies one reader row into the object, using the aliases from
    ''' GetAllYpopsifioiRepeatedKlirosiOfSxolikoEtos. Ids go through GetDBValueLong, the number
    ''' through GetDBValueInteger, the type through GetDBValueByte and the drawn flag through
    ''' GetDBValueBoolean. The text columns use ToString, so a DBNull comes out as an empty string.
    ''' </summary>
    Private Shared Sub SetYpopsifiosRepeatedKlirosiObject(ByRef ypopsifiosRepeatedKlirosi As clsYpopsifiosRepeatedKlirosi,
                                                          ByRef reader As OleDb.OleDbDataReader)
        With ypopsifiosRepeatedKlirosi
            .ID = GetDBValueLong(reader("ΥΠΟΨΗΦΙΟΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ_ΚΛΗΡΩΣΗ__ID"))
            .SxolikoEtosID = GetDBValueLong(reader("ΣΧΟΛΙΚΟ_ΕΤΟΣ__ID"))
            .YpopsifiosID = GetDBValueLong(reader("ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ__ID"))
            ' ΑΡΙΘΜΟΣ__ΥΠΟΨΗΦΙΟΥ is the alias of ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ from the
            ' joined table, not a column of the draw table itself.
            .ArithmosYpopsifiou = GetDBValueInteger(reader("ΑΡΙΘΜΟΣ__ΥΠΟΨΗΦΙΟΥ"))
            .Epwnymo = reader("ΥΠΟΨΗΦΙΟΣ__ΕΠΩΝΥΜΟ").ToString()
            .Onoma = reader("ΥΠΟΨΗΦΙΟΣ__ΟΝΟΜΑ").ToString()
            .Tmima = reader("ΥΠΟΨΗΦΙΟΣ__ΤΜΗΜΑ").ToString()
            .Typos = GetDBValueByte(reader("ΤΥΠΟΣ"))
            .Klirothike = GetDBValueBoolean(reader("ΚΛΗΡΩΘΗΚΕ"))
            ' Status is not a database column; every object loaded here starts as Normal from
            ' clsYpopsifiosRepeated.StatusEnum, whatever is stored in the row.
            .Status = clsYpopsifiosRepeated.StatusEnum.Normal
        End With
    End Sub
#End Region

End Class
