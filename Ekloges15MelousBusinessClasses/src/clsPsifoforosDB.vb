' Reads, replaces and generates the codes held in table ΚΩΔΙΚΟΙ_ΨΗΦΟΦΟΡΩΝ, always scoped by
' sxolikoEtosID and typosPsifoforias. The two Create methods build clsPsifoforos lists in memory
' only. One draws distinct random codes from 1 to 10000 through GetSecureRandom, and the other
' makes a consecutive range. SaveListKodikoiPsifoforon writes such a list in place of whatever the
' table holds for that pair. GetAllKodikoiPsifoforonOfSxolikoEtos reads the codes back sorted,
' turning each row into an object through SetPsifoforosObject. The database methods show any error
' in a message box and signal it by their return value instead of throwing.
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.Data
Imports System.Data.Common
Imports System.Security.Cryptography
Imports System.Windows
Imports Sellemex.WPF.Classes

Public Class clsPsifoforosDB

    ''' <summary>
    ''' Returns the matching rows sorted by code, or an empty list when nothing matches. After any
    ''' error, which has already been shown to the user, it returns Nothing, so callers must tell
    ''' Nothing apart from an empty list.
    ''' </summary>
    Public Shared Function GetAllKodikoiPsifoforonOfSxolikoEtos(strConn As String, sxolikoEtosID As Long, typosPsifoforias As Byte) As List(Of clsPsifoforos)
        Try
            Using sqlCon As New OleDb.OleDbConnection(strConn)
                'Διαβάζουμε τα δεδομένα.
                Using cmd As New OleDb.OleDbCommand("SELECT * FROM ΚΩΔΙΚΟΙ_ΨΗΦΟΦΟΡΩΝ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=? AND ΤΥΠΟΣ_ΨΗΦΟΦΟΡΙΑΣ=?  ORDER BY ΚΩΔΙΚΟΣ_ΨΗΦΟΦΟΡΟΥ", sqlCon)
                    cmd.CommandType = CommandType.Text
                    ' OleDb binds "?" placeholders by position, not by name, so the parameters
                    ' must be added in the same order as they appear in the WHERE clause.
                    cmd.Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
                    cmd.Parameters.AddWithValue("ΤΥΠΟΣ_ΨΗΦΟΦΟΡΙΑΣ", typosPsifoforias)
                    Dim list As New List(Of clsPsifoforos)
                    sqlCon.Open()
                    If sqlCon.State = ConnectionState.Open Then
                        Dim reader = cmd.ExecuteReader()
                        While (reader.Read())
                            Dim psifoforos As New clsPsifoforos()
                            SetPsifoforosObject(psifoforos, reader)
                            list.Add(psifoforos)

                        End While
                        reader.Close()
                        sqlCon.Close()

                    End If
                    Return list

                End Using
            End Using
        Catch ex As Exception
            clsWindowsTools.SetNormalCursor()
            Xceed.Wpf.Toolkit.MessageBox.Show("Σφάλμα στο διάβασμα των Κωδικών των Ψηφοφόρων από τη Βάση." & vbCrLf & ex.Message, "Εύρεση των Κωδικών Ψηφοφόρων", MessageBoxButton.OK, MessageBoxImage.Information)
            Return Nothing

        End Try

    End Function

    ''' <summary>
    ''' Replaces the stored codes for this year and type in one transaction: the old rows are
    ''' deleted and one row is inserted per item, so either the whole new set or the old set
    ''' survives. Only KodikosPsifoforou is taken from each item. Year and type come from the
    ''' arguments, and every row is stored as not used. Returns False after an error and True
    ''' otherwise.
    ''' </summary>
    Public Shared Function SaveListKodikoiPsifoforon(strConn As String,
                                                     listKodikoiPsifoforonOfSxolikoEtos As List(Of clsPsifoforos),
                                                     sxolikoEtosID As Long, typosPsifoforias As Byte) As Boolean

        ' A null or empty list returns True without opening the connection, so this method can
        ' never clear the stored codes.
        If (listKodikoiPsifoforonOfSxolikoEtos Is Nothing) Then Return True
        Dim count = listKodikoiPsifoforonOfSxolikoEtos.Count
        If count = 0 Then Return True

        Dim sqlTrans As OleDb.OleDbTransaction = Nothing

        Try
            Using sqlCon As New OleDb.OleDbConnection(strConn)

                Dim deleteString = "DELETE FROM ΚΩΔΙΚΟΙ_ΨΗΦΟΦΟΡΩΝ  " &
                                   "WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=? AND ΤΥΠΟΣ_ΨΗΦΟΦΟΡΙΑΣ=?"
                Dim insertString = "INSERT INTO ΚΩΔΙΚΟΙ_ΨΗΦΟΦΟΡΩΝ " &
                                   "(ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID, ΤΥΠΟΣ_ΨΗΦΟΦΟΡΙΑΣ, ΚΩΔΙΚΟΣ_ΨΗΦΟΦΟΡΟΥ, ΧΡΗΣΙΜΟΠΟΙΗΘΗΚΕ) " &
                                   "VALUES (?,?,?,?)"

                sqlCon.Open()
                If (sqlCon.State = ConnectionState.Open) Then
                    sqlTrans = sqlCon.BeginTransaction()
                    Dim cmd As OleDb.OleDbCommand = sqlCon.CreateCommand()
                    With cmd
                        .CommandText = deleteString
                        .CommandType = CommandType.Text
                        .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
                        .Parameters.AddWithValue("ΤΥΠΟΣ_ΨΗΦΟΦΟΡΙΑΣ", typosPsifoforias)
                        .Transaction = sqlTrans
                        .ExecuteNonQuery()

                    End With
                    Dim commands(count) As OleDb.OleDbCommand
                    For i As Integer = 0 To count - 1
                        commands(i) = sqlCon.CreateCommand()
                        With commands(i)
                            .CommandText = insertString
                            .CommandType = CommandType.Text
                            .Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
                            .Parameters.AddWithValue("ΤΥΠΟΣ_ΨΗΦΟΦΟΡΙΑΣ", typosPsifoforias)
                            .Parameters.AddWithValue("ΚΩΔΙΚΟΣ_ΨΗΦΟΦΟΡΟΥ", listKodikoiPsifoforonOfSxolikoEtos(i).KodikosPsifoforou)
                            .Parameters.AddWithValue("ΧΡΗΣΙΜΟΠΟΙΗΘΗΚΕ", False)
                            .Transaction = sqlTrans
                            .ExecuteNonQuery()

                        End With
                    Next
                    ' Commit runs only after every insert has succeeded; an exception from any
                    ' insert jumps to the Catch, whose rollback also undoes the delete.
                    sqlTrans.Commit()

                    sqlCon.Close()

                    cmd.Dispose()
                    cmd = Nothing
                    For i As Integer = 0 To count - 1 Step 1
                        commands(i).Dispose()
                        commands(i) = Nothing

                    Next
                    commands = Nothing

                End If

            End Using

            Return True

        Catch ex As Exception
            clsWindowsTools.SetNormalCursor()
            Xceed.Wpf.Toolkit.MessageBox.Show("Σφάλμα στην αποθήκευση της λίστας των Κωδικών των Ψηφοφόρων." & vbCrLf & ex.Message, "Αποθήκευση των Κωδικών Ψηφοφόρων", MessageBoxButton.OK, MessageBoxImage.Information)
            ' The rollback has its own Try because it can fail too, for instance when the error
            ' came before BeginTransaction and sqlTrans is still Nothing; that failure is ignored
            ' so False is still returned.
            Try
                sqlTrans.Rollback()

            Catch
            End Try
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Draws plithosKodikoi distinct codes from the pool 1..10000, formatted to at least four
    ''' digits, so 7 becomes "0007" and 10000 stays "10000". Each pick removes its number from the
    ''' pool and decrements max, so the drawn index stays inside the remaining pool and no code
    ''' repeats. A count of zero or less gives an empty list, and a year ID of -1 gives Nothing.
    ''' </summary>
    Public Shared Function CreateKodikous(sxolikoEtosID As Long, typosPsifoforias As Byte, plithosKodikoi As Integer) As List(Of clsPsifoforos)
        If sxolikoEtosID = -1 Then Return Nothing

        Dim result As New List(Of clsPsifoforos)
        Dim integers As New List(Of Integer)

        For i As Integer = 1 To 10000 Step 1
            integers.Add(i)
        Next

        Dim rnd As New RNGCryptoServiceProvider()
        Dim max = 10000
        Dim index As Integer
        Dim value As Integer

        ' Asking for more than 10000 codes empties the pool: on the 10001st pass max is 0,
        ' GetSecureRandom returns 0 and integers(0) throws. The Catch then returns Nothing rather
        ' than a partial list.
        Try
            For j As Integer = 1 To plithosKodikoi Step 1
                index = GetSecureRandom(rnd, 0, max)
                value = integers(index)
                result.Add(New clsPsifoforos With {
                           .SxolikoEtosID = sxolikoEtosID,
                           .TyposPsifoforias = typosPsifoforias,
                           .KodikosPsifoforou = value.ToString("0000")})
                integers.Remove(value)
                max -= 1

            Next

        Catch
            result = Nothing
        End Try

        Return result

    End Function

    ''' <summary>
    ''' Returns a uniform integer in [minValue, maxValue), using rejection sampling so the Mod adds
    ''' no bias. With range 10000, UInteger.MaxValue Mod 10000 is 7295, so limit is 4294960000.
    ''' Draws at or above that are redrawn, and the accepted values form whole blocks of 10000 in
    ''' which every remainder is equally likely. An empty or reversed range returns minValue without
    ''' drawing.
    ''' </summary>
    Private Shared Function GetSecureRandom(rng As RNGCryptoServiceProvider, minValue As Integer, maxValue As Integer) As Integer
        If maxValue <= minValue Then Return minValue
        Dim range = CUInt(maxValue - minValue)
        Dim limit = UInteger.MaxValue - (UInteger.MaxValue Mod range)
        Dim bytes(3) As Byte
        Dim number As UInteger
        Do
            rng.GetBytes(bytes)
            number = BitConverter.ToUInt32(bytes, 0)
        Loop While number >= limit
        Return CInt(minValue + (number Mod range))

    End Function

    ''' <summary>
    ''' Builds one code per integer from minValue to maxValue inclusive; for example, 1 and 3 give
    ''' "0001", "0002" and "0003". A minValue above maxValue gives an empty list, and nothing is
    ''' written to the database.
    ''' </summary>
    Public Shared Function CreateListKodikonPsifoforon(sxolikoEtosID As Long, typosPsifoforias As Byte, minValue As Integer, maxValue As Integer) As List(Of clsPsifoforos)
        If sxolikoEtosID = -1 Then Return Nothing

        Dim result As New List(Of clsPsifoforos)
        For kwd As Integer = minValue To maxValue Step 1
            Dim psifoforos = New clsPsifoforos With {
                          .SxolikoEtosID = sxolikoEtosID,
                          .TyposPsifoforias = typosPsifoforias,
                          .KodikosPsifoforou = kwd.ToString("0000")}
            result.Add(psifoforos)

        Next
        Return result

    End Function

    ''' <summary>
    ''' Copies the reader's current row into the object by column name, so the SELECT must return
    ''' these columns; every loaded object gets Status Normal.
    ''' </summary>
    Private Shared Sub SetPsifoforosObject(ByRef psifoforos As clsPsifoforos, ByRef reader As OleDb.OleDbDataReader)
        With psifoforos
            .ID = clsDataTools.GetDBValueLong(reader("ID"))
            .SxolikoEtosID = clsDataTools.GetDBValueLong(reader("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID"))
            .TyposPsifoforias = clsDataTools.GetDBValueByte(reader("ΤΥΠΟΣ_ΨΗΦΟΦΟΡΙΑΣ"))
            .KodikosPsifoforou = reader("ΚΩΔΙΚΟΣ_ΨΗΦΟΦΟΡΟΥ").ToString()
            .Used = clsDataTools.GetDBValueBoolean(reader("ΧΡΗΣΙΜΟΠΟΙΗΘΗΚΕ"))
            .Status = clsPsifoforos.StatusEnum.Normal

        End With

    End Sub

End Class
