' Reads the candidates stored in ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ for one school year from an OleDb
' database. It returns them as clsYpopsifiosRepeated objects, clsApotelesmaInProgress objects,
' plain ID or number lists, or a row count. Each public query opens its own connection from the
' given connection string, binds positional ? parameters, reads with a forward-only data reader
' and closes everything before returning, so calls share no connection or state. On an exception
' each query restores the normal cursor, shows a message box and returns Nothing, or -1 for the
' count, so callers must check for that before using the result.
Imports System.Collections.ObjectModel
Imports System.Data.OleDb
Imports System.Windows
Imports Sellemex.WPF.Classes

Public Class clsYpopsifiosRepeatedDB

    ''' <summary>
    ''' Returns every repeat candidate of the given school year, of all types, joined with the
    ''' person's ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ data, the ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ position and the ΑΠΟΤΕΛΕΣΜΑ_ΠΡΩΤΗΣ
    ''' vote count. An empty collection means no matching rows or a connection that did not reach
    ''' the open state. Nothing means the query failed and the user has already seen an error box.
    ''' </summary>
    Public Shared Function GetAllYpopsifioiRepeatedOfSxolikoEtos(ByVal strConn As String, _
                                                   ByVal sxolikoEtosID As Long) _
                            As ObservableCollection(Of clsYpopsifiosRepeated)

        Try
            ' The Using blocks dispose the connection and command even when the Return inside them
            ' or an exception leaves early, so the explicit Close calls below only release them
            ' sooner.
            Using cnn As New OleDbConnection(strConn)

                ' SELECT
                Dim sqlText As String
                ' The double-underscore aliases are the exact names SetYpopsifiosRepeatedObject
                ' looks up. Renaming one here without changing it there makes the reader lookup
                ' throw, and the method then returns Nothing. Because all three joins are INNER, a
                ' candidate with no ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ or ΑΠΟΤΕΛΕΣΜΑ_ΠΡΩΤΗΣ row is left out, and
                ' one with two matching rows in either table appears once per combination. Rows
                ' come sorted by ΤΥΠΟΣ, then candidate number, surname and first name, so all rows
                ' of the lowest type come first.
                sqlText = "SELECT " & _
                          "ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ID As ΥΠΟΨΗΦΙΟΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ__ID ," & _
                          " ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID As ΣΧΟΛΙΚΟ_ΕΤΟΣ__ID ," & _
                          " ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID As ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ__ID ," & _
                          " ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΤΥΠΟΣ As ΤΥΠΟΣ," & _
                          " ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ As ΑΡΙΘΜΟΣ__ΥΠΟΨΗΦΙΟΥ ," & _
                          " ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΕΠΩΝΥΜΟ As ΥΠΟΨΗΦΙΟΣ__ΕΠΩΝΥΜΟ," & _
                          " ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΟΝΟΜΑ As ΥΠΟΨΗΦΙΟΣ__ΟΝΟΜΑ," & _
                          " ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΤΜΗΜΑ As ΥΠΟΨΗΦΙΟΣ__ΤΜΗΜΑ," & _
                          " ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ.ΘΕΣΗ As ΠΡΑΚΤΙΚΟ__ΘΕΣΗ," & _
                          " ΑΠΟΤΕΛΕΣΜΑ_ΠΡΩΤΗΣ.ΑΡΙΘΜΟΣ_ΨΗΦΩΝ As ΑΠΟΤΕΛΕΣΜΑ__ΑΡΙΘΜΟΣ_ΨΗΦΩΝ" & _
                          " FROM ((ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ" & _
                          " INNER JOIN ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ ON ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID = ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ.ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID)" & _
                          " INNER JOIN ΑΠΟΤΕΛΕΣΜΑ_ΠΡΩΤΗΣ ON ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ.ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID = ΑΠΟΤΕΛΕΣΜΑ_ΠΡΩΤΗΣ.ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID)" & _
                          " INNER JOIN ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ ON ΑΠΟΤΕΛΕΣΜΑ_ΠΡΩΤΗΣ.ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID = ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ID" & _
                          " WHERE ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=?" & _
                          " ORDER BY ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΤΥΠΟΣ, ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ, ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΕΠΩΝΥΜΟ, ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΟΝΟΜΑ;"

                Using cmd As New OleDbCommand(sqlText, cnn)
                    ' OleDb ignores parameter names and binds values to the ? markers strictly in
                    ' the order they are added, so the name given to AddWithValue is only a label.
                    cmd.CommandType = CommandType.Text

                    ' Parameters
                    cmd.Parameters.AddWithValue("ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)

                    ' Executing
                    Dim ypopsifioiList As New ObservableCollection(Of clsYpopsifiosRepeated)

                    Dim dataReader As OleDbDataReader
                    Dim ypopsifiosNew As clsYpopsifiosRepeated

                    ' Open throws if the connection string is invalid or the database cannot be
                    ' reached, and that exception goes to the Catch below.
                    cnn.Open()
                    ' If this check fails the read loop is skipped and an empty collection is
                    ' returned, which looks the same to the caller as a year with no candidates.
                    If cnn.State = ConnectionState.Open Then
                        dataReader = cmd.ExecuteReader
                        While dataReader.Read
                            ypopsifiosNew = New clsYpopsifiosRepeated
                            ' Each row gets a fresh object, so every entry in the collection is a
                            ' separate instance with Status set to Normal.
                            SetYpopsifiosRepeatedObject(ypopsifiosNew, dataReader)

                            ypopsifioiList.Add(ypopsifiosNew)
                        End While
                        ' The reader is closed before the connection because an open reader keeps
                        ' the connection busy.
                        dataReader.Close()
                        cnn.Close()
                    End If
                    ' An ObservableCollection lets a WPF control bound to the result see later Add
                    ' and Remove calls without being rebound.
                    Return ypopsifioiList
                End Using
            End Using

        Catch ex As Exception
            clsWindowsTools.SetNormalCursor()
            Xceed.Wpf.Toolkit.MessageBox.Show("Σφάλμα στο διάβασμα των Υποψηφίων της Επαναληπτικής" & vbCrLf & ex.Message, _
                            "Εύρεση των Υποψηφίων της Επαναληπτικής", MessageBoxButton.OK, MessageBoxImage.Information)
            ' The exception is reported here and not rethrown, so this Nothing is the only failure
            ' signal the caller receives.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Uses the same join, aliases and row mapping as GetAllYpopsifioiRepeatedOfSxolikoEtos, but
    ''' keeps only rows whose ΤΥΠΟΣ equals the given Byte. No value is treated specially here:
    ''' unlike the count method, 3 matches only rows whose type is 3.
    ''' </summary>
    Public Shared Function GetYpopsifioiRepeatedOfSxolikoEtos(ByVal strConn As String, _
                                                              ByVal sxolikoEtosID As Long, _
                                                              ByVal typosYpopsifiouRepeated As Byte) _
                                                       As ObservableCollection(Of clsYpopsifiosRepeated)

        Try
            Using cnn As New OleDbConnection(strConn)

                ' SELECT
                Dim sqlText As String
                ' Because the WHERE clause fixes ΤΥΠΟΣ, the sort starts at the candidate number.
                ' The extra spaces inside the string pieces are only whitespace in the SQL.
                sqlText = "SELECT " & _
                          "ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ID As ΥΠΟΨΗΦΙΟΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ__ID ," & _
                          " ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID As ΣΧΟΛΙΚΟ_ΕΤΟΣ__ID ," & _
                          " ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID As ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ__ID ," & _
                          " ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΤΥΠΟΣ As ΤΥΠΟΣ," & _
                          " ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ As ΑΡΙΘΜΟΣ__ΥΠΟΨΗΦΙΟΥ ," & _
                          " ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΕΠΩΝΥΜΟ As ΥΠΟΨΗΦΙΟΣ__ΕΠΩΝΥΜΟ," & _
                          " ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΟΝΟΜΑ As ΥΠΟΨΗΦΙΟΣ__ΟΝΟΜΑ," & _
                          " ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΤΜΗΜΑ As ΥΠΟΨΗΦΙΟΣ__ΤΜΗΜΑ," & _
                          " ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ.ΘΕΣΗ As ΠΡΑΚΤΙΚΟ__ΘΕΣΗ," & _
                          " ΑΠΟΤΕΛΕΣΜΑ_ΠΡΩΤΗΣ.ΑΡΙΘΜΟΣ_ΨΗΦΩΝ As ΑΠΟΤΕΛΕΣΜΑ__ΑΡΙΘΜΟΣ_ΨΗΦΩΝ" & _
                          " FROM ((ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ" & _
                          " INNER JOIN ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ ON ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID = ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ.ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID)" & _
                          " INNER JOIN ΑΠΟΤΕΛΕΣΜΑ_ΠΡΩΤΗΣ ON ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ.ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID = ΑΠΟΤΕΛΕΣΜΑ_ΠΡΩΤΗΣ.ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID)" & _
                          " INNER JOIN ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ ON ΑΠΟΤΕΛΕΣΜΑ_ΠΡΩΤΗΣ.ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID = ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ID    " & _
                          " WHERE ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=? " & _
                          " AND ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΤΥΠΟΣ=?   " & _
                          " ORDER BY ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ, ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΕΠΩΝΥΜΟ, ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΟΝΟΜΑ;"

                Using cmd As New OleDbCommand(sqlText, cnn)
                    cmd.CommandType = CommandType.Text

                    ' Parameters
                    cmd.Parameters.AddWithValue("ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
                    ' This value must stay after the school year because it binds to the second ?,
                    ' the ΤΥΠΟΣ test. Swapping the two AddWithValue calls would compare the year
                    ' column with the type and the type column with the year.
                    cmd.Parameters.AddWithValue("ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΤΥΠΟΣ", typosYpopsifiouRepeated)

                    ' Executing
                    Dim ypopsifioiList As New ObservableCollection(Of clsYpopsifiosRepeated)

                    Dim dataReader As OleDbDataReader
                    Dim ypopsifiosNew As clsYpopsifiosRepeated

                    cnn.Open()
                    If cnn.State = ConnectionState.Open Then
                        dataReader = cmd.ExecuteReader
                        While dataReader.Read
                            ypopsifiosNew = New clsYpopsifiosRepeated
                            SetYpopsifiosRepeatedObject(ypopsifiosNew, dataReader)

                            ypopsifioiList.Add(ypopsifiosNew)
                        End While
                        dataReader.Close()
                        cnn.Close()
                    End If
                    ' The result is empty when nothing matches. It is Nothing only when the Catch
                    ' runs.
                    Return ypopsifioiList
                End Using
            End Using

        Catch ex As Exception
            clsWindowsTools.SetNormalCursor()
            Xceed.Wpf.Toolkit.MessageBox.Show("Σφάλμα στο διάβασμα των Υποψηφίων της Επαναληπτικής" & vbCrLf & ex.Message, _
                            "Εύρεση των Υποψηφίων της Επαναληπτικής", MessageBoxButton.OK, MessageBoxImage.Information)
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Returns only the ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ IDs of the repeat candidates of one year and type. It
    ''' skips the ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ and ΑΠΟΤΕΛΕΣΜΑ_ΠΡΩΤΗΣ joins, so a candidate is listed even
    ''' without rows in those tables. The IDs come in candidate-number order.
    ''' </summary>
    Public Shared Function GetIDsYpopsifionRepeatedOfSxolikoEtos(ByVal strConn As String, _
                                                   ByVal sxolikoEtosID As Long, _
                                                   ByVal typosYpopsifiouRepeated As Byte) _
                            As List(Of Long)

        Try
            Using cnn As New OleDbConnection(strConn)

                ' SELECT
                Dim sqlText As String
                ' The selected ID is ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ID, not the repeat row's own ID. It
                ' corresponds to the YpopsifiosID field that SetYpopsifiosRepeatedObject fills,
                ' not to its ID field.
                sqlText = "SELECT ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ID AS ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ__ID FROM " & _
                          "ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ INNER JOIN ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ ON ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID = ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ID" & _
                          " WHERE ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=? AND ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΤΥΠΟΣ=? " & _
                          " ORDER BY ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΤΥΠΟΣ, ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ"

                Using cmd As New OleDbCommand(sqlText, cnn)
                    cmd.CommandType = CommandType.Text

                    ' Parameters
                    cmd.Parameters.AddWithValue("ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
                    cmd.Parameters.AddWithValue("ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΤΥΠΟΣ", typosYpopsifiouRepeated)

                    ' Executing
                    Dim ypopsifioiIDsList As New List(Of Long)

                    Dim dataReader As OleDbDataReader

                    cnn.Open()
                    If cnn.State = ConnectionState.Open Then
                        dataReader = cmd.ExecuteReader
                        While dataReader.Read
                            ' The value is read through clsDataTools.GetDBValueInteger and widened
                            ' to Long when it is added to the list.
                            ypopsifioiIDsList.Add(clsDataTools.GetDBValueInteger(dataReader("ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ__ID")))
                        End While
                        dataReader.Close()
                        cnn.Close()
                    End If
                    Return ypopsifioiIDsList
                End Using
            End Using

        Catch ex As Exception
            clsWindowsTools.SetNormalCursor()
            Xceed.Wpf.Toolkit.MessageBox.Show("Σφάλμα στο διάβασμα των IDs των Υποψηφίων Επαναληπτικής από τη Βάση" & vbCrLf & ex.Message, _
                            "Εύρεση των IDs των Υποψηφίων Επαναληπτικής", MessageBoxButton.OK, MessageBoxImage.Information)
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Returns the ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ values of one year and type in ascending order, using the same
    ''' two-table join as GetIDsYpopsifionRepeatedOfSxolikoEtos. Repeated numbers are kept, one
    ''' entry per matching row.
    ''' </summary>
    Public Shared Function GetArithmoiYpopsifionRepeatedOfSxolikoEtos(ByVal strConn As String, _
                                                       ByVal sxolikoEtosID As Long, _
                                                       ByVal typosYpopsifiouRepeated As Byte) _
                            As List(Of Integer)

        Try
            Using cnn As New OleDbConnection(strConn)

                ' SELECT
                Dim sqlText As String
                sqlText = "SELECT ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ AS ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ__ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ" & _
                          " FROM ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ" & _
                          " INNER JOIN ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ ON ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID = ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ID" & _
                          " WHERE ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=? AND ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΤΥΠΟΣ=? " & _
                          " ORDER BY ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΤΥΠΟΣ, ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ"

                Using cmd As New OleDbCommand(sqlText, cnn)
                    cmd.CommandType = CommandType.Text

                    ' Parameters
                    cmd.Parameters.AddWithValue("ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
                    cmd.Parameters.AddWithValue("ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΤΥΠΟΣ", typosYpopsifiouRepeated)

                    ' Executing
                    Dim arithmoiYpopsifionList As New List(Of Integer)

                    Dim dataReader As OleDbDataReader

                    cnn.Open()
                    If cnn.State = ConnectionState.Open Then
                        dataReader = cmd.ExecuteReader
                        While dataReader.Read
                            ' The column name read here must match the AS alias in the SQL above,
                            ' or the lookup throws and the method returns Nothing.
                            arithmoiYpopsifionList.Add(clsDataTools.GetDBValueInteger(dataReader("ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ__ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ")))
                        End While
                        dataReader.Close()
                        cnn.Close()
                    End If
                    Return arithmoiYpopsifionList
                End Using
            End Using

        Catch ex As Exception
            clsWindowsTools.SetNormalCursor()
            Xceed.Wpf.Toolkit.MessageBox.Show("Σφάλμα στο διάβασμα των Αριθμών των Υποψηφίων Επαναληπτικής από τη Βάση" & vbCrLf & ex.Message, _
                            "Εύρεση των Αριθμών των Υποψηφίων Επαναληπτικής", MessageBoxButton.OK, MessageBoxImage.Information)
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Counts the ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ rows of one school year directly, with no join, so rows
    ''' lacking related records in the other tables are counted too. A type value of 3 drops the
    ''' ΤΥΠΟΣ filter and counts every type. The result is -1 on error and 0 when the connection does
    ''' not open.
    ''' </summary>
    Public Shared Function GetPlithosYpopsifionRepeatedOfSxolikoEtos(ByVal strConn As String, _
                                                    ByVal sxolikoEtosID As Long, _
                                                    ByVal typosYpopsifiouRepeated As Byte) _
                            As Integer

        Dim plithos As Integer

        Try
            plithos = 0

            Using cnn As New OleDbConnection(strConn)

                ' SELECT
                Dim sqlText As String
                sqlText = ""

                ' Example: type 1 builds the two-marker query and binds both the year and the
                ' type. Type 3 builds the one-marker query, and the matching If below then skips
                ' the type parameter, which keeps the number of bound values equal to the number
                ' of ? markers.
                If typosYpopsifiouRepeated <> 3 Then
                    sqlText = "SELECT COUNT(*) FROM ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=? AND ΤΥΠΟΣ=?"
                Else
                    sqlText = "SELECT COUNT(*) FROM ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=?"
                End If

                Using cmd As New OleDbCommand(sqlText, cnn)
                    cmd.CommandType = CommandType.Text

                    ' Parameters
                    cmd.Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
                    If typosYpopsifiouRepeated <> 3 Then cmd.Parameters.AddWithValue("ΤΥΠΟΣ", typosYpopsifiouRepeated)

                    ' Executing =======================================================================
                    cnn.Open()
                    If cnn.State = ConnectionState.Open Then
                        ' ExecuteScalar returns the COUNT as an Object, which is converted
                        ' implicitly to Integer. COUNT(*) yields 0, not null, when no rows match.
                        plithos = cmd.ExecuteScalar
                        cnn.Close()
                    End If
                End Using
            End Using

            ' plithos is still 0 here when the open-state check failed, because it was set before
            ' the connection was created.
            Return plithos

        Catch ex As Exception
            clsWindowsTools.SetNormalCursor()
            Xceed.Wpf.Toolkit.MessageBox.Show("Σφάλμα στον υπολογισμό του πλήθους των Υποψηφίων Επαναληπτικής από τη Βάση" & vbCrLf & ex.Message, _
                            "Υπολογισμός πλήθους των Υποψηφίων Επαναληπτικής", MessageBoxButton.OK, MessageBoxImage.Information)
            Return -1
        End Try
    End Function


    ''' <summary>
    ''' Returns repeat candidates of one year as clsApotelesmaInProgress objects, joined only with
    ''' ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ. As in the count method, a typosYpopsifiou value of 3 removes the type
    ''' filter. Sorting by ΤΥΠΟΣ first matters only in that case: it groups the rows by type before
    ''' ordering them by candidate number.
    ''' </summary>
    Public Shared Function GetAllYpopsifioiRepeatedForApotelesmaRepeatedInProgress(ByVal strConn As String, _
                                                                                   ByVal sxolikoEtosID As Long, _
                                                                                   ByVal typosYpopsifiou As Byte) _
                            As List(Of clsApotelesmaInProgress)

        Try
            Using cnn As New OleDbConnection(strConn)

                ' SELECT
                Dim sqlText As String

                ' These aliases are plain column names, unlike the double-underscore ones above.
                ' The rows go to
                ' clsApotelesmaRepeatedInProgressDB.SetYpopsifiosRepeatedForApotelesmaRepeatedInProgressObject
                ' rather than to SetYpopsifiosRepeatedObject, so the names here must suit that
                ' method, and the two row setters are not interchangeable.
                If typosYpopsifiou <> 3 Then
                    sqlText = "SELECT ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ID AS ID, ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID AS ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID, " & _
                            " ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID AS ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID ," & _
                            " ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΤΥΠΟΣ AS ΤΥΠΟΣ ," & _
                            " ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ AS ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ," & _
                            " ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΕΠΩΝΥΜΟ AS ΕΠΩΝΥΜΟ," & _
                            " ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΟΝΟΜΑ AS ΟΝΟΜΑ," & _
                            " ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΤΜΗΜΑ AS ΤΜΗΜΑ" & _
                            " FROM ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ INNER JOIN ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ ON ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID = ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ID" & _
                            " WHERE ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=? AND ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΤΥΠΟΣ=? " & _
                            " ORDER BY ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΤΥΠΟΣ, ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ;"
                Else
                    sqlText = "SELECT ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ID AS ID, ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID AS ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID, " & _
                            " ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID AS ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID ," & _
                            " ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΤΥΠΟΣ AS ΤΥΠΟΣ ," & _
                            " ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ AS ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ," & _
                            " ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΕΠΩΝΥΜΟ AS ΕΠΩΝΥΜΟ," & _
                            " ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΟΝΟΜΑ AS ΟΝΟΜΑ," & _
                            " ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΤΜΗΜΑ AS ΤΜΗΜΑ" & _
                            " FROM ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ INNER JOIN ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ ON ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID = ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ID" & _
                            " WHERE ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=? " & _
                            " ORDER BY ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΤΥΠΟΣ, ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ;"
                End If


                Using cmd As New OleDbCommand(sqlText, cnn)
                    cmd.CommandType = CommandType.Text

                    ' Parameters
                    cmd.Parameters.AddWithValue("ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
                    ' The type value is bound only when the query text contains the second ?,
                    ' following the same rule as the count method.
                    If typosYpopsifiou <> 3 Then cmd.Parameters.AddWithValue("ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΤΥΠΟΣ", typosYpopsifiou)

                    ' Executing
                    Dim ypopsifioiList As New List(Of clsApotelesmaInProgress)

                    Dim dataReader As OleDbDataReader
                    Dim ypopsifiosNew As clsApotelesmaInProgress

                    cnn.Open()
                    If cnn.State = ConnectionState.Open Then
                        dataReader = cmd.ExecuteReader
                        While dataReader.Read
                            ypopsifiosNew = New clsApotelesmaInProgress
                            ' Each row is filled into a new clsApotelesmaInProgress by the other
                            ' class's setter while the reader is positioned on that row.
                            clsApotelesmaRepeatedInProgressDB.SetYpopsifiosRepeatedForApotelesmaRepeatedInProgressObject(ypopsifiosNew, dataReader)

                            ypopsifioiList.Add(ypopsifiosNew)
                        End While
                        dataReader.Close()
                        cnn.Close()
                    End If
                    Return ypopsifioiList
                End Using
            End Using

        Catch ex As Exception
            clsWindowsTools.SetNormalCursor()
            Xceed.Wpf.Toolkit.MessageBox.Show("Σφάλμα στο διάβασμα των Υποψηφίων Επαναληπτικής για την εμφάνιση της προοόδου καταχώρησης των Ψηφοδελτίων Επαναληπτικής " & vbCrLf & ex.Message, _
                            "Εύρεση των Υποψηφίων Επαναληπτικής", MessageBoxButton.OK, MessageBoxImage.Information)
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Builds a new clsYpopsifiosRepeated and assigns every listed field of the source one by one,
    ''' including Status, so the copy keeps the source's state instead of being reset to Normal. It
    ''' returns Nothing for a Nothing source or if any assignment throws. A field added to
    ''' clsYpopsifiosRepeated is not copied until it is also assigned here.
    ''' </summary>
    Public Shared Function CopyFrom(ByRef ypopsifiosRepeatedFrom As clsYpopsifiosRepeated) _
                            As clsYpopsifiosRepeated

        If ypopsifiosRepeatedFrom Is Nothing Then Return Nothing

        Try
            Dim ypopsifiosRepeated As New clsYpopsifiosRepeated

            With ypopsifiosRepeatedFrom
                ypopsifiosRepeated.ID = .ID
                ypopsifiosRepeated.SxolikoEtosID = .SxolikoEtosID
                ypopsifiosRepeated.YpopsifiosID = .YpopsifiosID
                ypopsifiosRepeated.ArithmosYpopsifiou = .ArithmosYpopsifiou
                ypopsifiosRepeated.Epwnymo = .Epwnymo
                ypopsifiosRepeated.Onoma = .Onoma
                ypopsifiosRepeated.Tmima = .Tmima
                ypopsifiosRepeated.ArithmosPsifon = .ArithmosPsifon
                ypopsifiosRepeated.Typos = .Typos
                ypopsifiosRepeated.ThesiStoPraktiko = .ThesiStoPraktiko
                ypopsifiosRepeated.Status = .Status
            End With

            Return ypopsifiosRepeated
        Catch
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Fills an existing clsYpopsifiosRepeated from the current reader row, so Read must already
    ''' have positioned the reader. Columns are looked up by the double-underscore aliases of the
    ''' two clsYpopsifiosRepeated queries. A missing alias makes the reader indexer throw
    ''' IndexOutOfRangeException, which those callers catch.
    ''' </summary>
    Private Shared Sub SetYpopsifiosRepeatedObject(ByRef ypopsifiosRepeated As clsYpopsifiosRepeated, _
                                                   ByRef reader As OleDbDataReader)

        With ypopsifiosRepeated
            .ID = clsDataTools.GetDBValueLong(reader("ΥΠΟΨΗΦΙΟΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ__ID"))
            .SxolikoEtosID = clsDataTools.GetDBValueLong(reader("ΣΧΟΛΙΚΟ_ΕΤΟΣ__ID"))
            .YpopsifiosID = clsDataTools.GetDBValueLong(reader("ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ__ID"))
            .ArithmosYpopsifiou = clsDataTools.GetDBValueInteger(reader("ΑΡΙΘΜΟΣ__ΥΠΟΨΗΦΙΟΥ"))
            ' Text columns go through ToString, so a database null becomes an empty string rather
            ' than Nothing.
            .Epwnymo = reader("ΥΠΟΨΗΦΙΟΣ__ΕΠΩΝΥΜΟ").ToString
            .Onoma = reader("ΥΠΟΨΗΦΙΟΣ__ΟΝΟΜΑ").ToString
            .Tmima = reader("ΥΠΟΨΗΦΙΟΣ__ΤΜΗΜΑ").ToString
            .Typos = clsDataTools.GetDBValueByte(reader("ΤΥΠΟΣ"))
            .ArithmosPsifon = clsDataTools.GetDBValueInteger(reader("ΑΠΟΤΕΛΕΣΜΑ__ΑΡΙΘΜΟΣ_ΨΗΦΩΝ"))
            .ThesiStoPraktiko = clsDataTools.GetDBValueInteger(reader("ΠΡΑΚΤΙΚΟ__ΘΕΣΗ"))
            ' Every object loaded from the database starts with Status Normal, whatever state a
            ' previously loaded copy was in.
            .Status = clsYpopsifiosRepeated.StatusEnum.Normal
        End With

    End Sub

End Class
