' Reads the first-round statistics row of a school year from ΣΤΑΤΙΣΤΙΚΑ_ΠΡΩΤΗΣ into a
' clsStatistika, in the form SaveStatistikaFirst writes it. GetStatistikaOfSxolikoEtos runs the
' query on its own connection and passes the current reader row to SetStatistikaObject, which maps
' the columns by name.
Imports System.Data.OleDb
Imports System.Windows
Imports Sellemex.WPF.Classes

Partial Public Class clsApotelesmaDB


#Region "Get"

    Public Shared Function GetStatistikaOfSxolikoEtos(ByVal strConn As String, ByVal sxolikoEtosID As Long) As clsStatistika
        Dim strSql As String
        Dim reader As OleDbDataReader
        Dim statistika As clsStatistika

        ' An ID of -1 gives Nothing, which is the same result as a year with no row or a read
        ' error, so a caller cannot tell these cases apart.
        If sxolikoEtosID = -1 Then
            Return Nothing
        End If

        Try
            strSql = "SELECT * FROM ΣΤΑΤΙΣΤΙΚΑ_ΠΡΩΤΗΣ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=?"

            Using conn As New OleDbConnection(strConn)
                Using cmd As New OleDbCommand(strSql, conn)
                    cmd.CommandType = CommandType.Text

                    ' OleDb binds parameters by position to the ? placeholders, so the name given
                    ' here is only a label.
                    cmd.Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)


                    conn.Open()
                    If conn.State = ConnectionState.Open Then

                        reader = cmd.ExecuteReader
                        Do While reader.Read

                            statistika = New clsStatistika
                            SetStatistikaObject(statistika, reader)

                            ' Only the first matching row is used. Returning inside the loop still
                            ' disposes the command and connection through the Using blocks.
                            Return statistika

                        Loop
                        reader.Close()
                        conn.Close()

                    End If
                End Using
            End Using

            Return Nothing

        Catch ex As Exception
            clsWindowsTools.SetNormalCursor()
            Xceed.Wpf.Toolkit.MessageBox.Show("Σφάλμα στο διάβασμα των Στατιστικών από τη Βάση." & vbNewLine & ex.Message, "Ανάγνωση Στατιστικών", MessageBoxButton.OK, MessageBoxImage.Asterisk)

            Return Nothing
        End Try

    End Function

#End Region

#Region "Privates"

    ''' <summary>
    ''' The reader must already be positioned on a row by Read. Numeric columns are converted
    ''' through clsDataTools rather than cast directly.
    ''' </summary>
    Private Shared Sub SetStatistikaObject(ByRef statistika As clsStatistika, ByRef reader As OleDbDataReader)

        With statistika
            .ID = clsDataTools.GetDBValueLong(reader("ID"))
            .SxolikoEtosID = clsDataTools.GetDBValueLong(reader("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID"))
            .Egyra = clsDataTools.GetDBValueInteger(reader("ΕΓΚΥΡΑ"))
            .Akyra = clsDataTools.GetDBValueInteger(reader("ΑΚΥΡΑ"))
            .Lefka = clsDataTools.GetDBValueInteger(reader("ΛΕΥΚΑ"))
        End With

    End Sub

#End Region
End Class
