' Reads and writes the one ΠΡΟΤΙΜΗΣΕΙΣ row with ID=1 through OleDb, and each method opens and
' disposes its own connection from the given connection string. GetPreferences builds a
' clsPreferences from that row via SetPreferencesObject, while GetAdminCodeHash and the two save
' methods touch only the ΚΩΔΙΚΟΣ_ΔΙΑΧΕΙΡΙΣΤΗ column. No method throws: every caught failure
' restores the normal cursor, shows an Xceed message box with the exception text and is reported
' through the return value (Nothing, an empty string or False).
Imports System.Windows
Imports Sellemex.WPF.Classes

Public Class clsPreferencesDB

#Region "GET"
    Public Shared Function GetPreferences(ByVal strConn As String) As clsPreferences
        Try
            Using conn As OleDb.OleDbConnection = New OleDb.OleDbConnection(strConn)
                Dim sql As String = "SELECT * FROM ΠΡΟΤΙΜΗΣΕΙΣ WHERE ID=1"
                Using cmd As OleDb.OleDbCommand = New OleDb.OleDbCommand(sql, conn)
                    cmd.CommandType = CommandType.Text
                    conn.Open()
                    ' If the connection is not open after Open, control falls through to the
                    ' Return Nothing after the Using blocks.
                    If (conn.State = ConnectionState.Open) Then
                        Dim dr As OleDb.OleDbDataReader = cmd.ExecuteReader(Data.CommandBehavior.SingleRow)
                        If (dr.Read) Then
                            Dim Preferences As New clsPreferences
                            SetPreferencesObject(Preferences, dr)

                            Return Preferences
                        Else
                            ' Nothing here means there is no row with ID=1, but the catch below
                            ' also returns Nothing, so callers cannot tell a missing row from a
                            ' failure.
                            Return Nothing
                        End If
                    End If
                End Using
            End Using
            Return Nothing
        Catch ex As Exception
            clsWindowsTools.SetNormalCursor()
            Xceed.Wpf.Toolkit.MessageBox.Show("Σφάλμα στην εύρεση των Προτιμήσεων" & vbNewLine & _
                ex.Message, _
                "Εύρεση Προτιμήσεων", _
                MessageBoxButton.OK, MessageBoxImage.Information)
            Return Nothing
        End Try
    End Function

    Public Shared Function GetAdminCodeHash(ByVal strConn As String) As String
        Dim adminCodeHash As String = String.Empty
        Try
            Using conn As OleDb.OleDbConnection = New OleDb.OleDbConnection(strConn)
                Dim sql As String = "SELECT ΚΩΔΙΚΟΣ_ΔΙΑΧΕΙΡΙΣΤΗ FROM ΠΡΟΤΙΜΗΣΕΙΣ WHERE ID=1"
                Using cmd As OleDb.OleDbCommand = New OleDb.OleDbCommand(sql, conn)
                    cmd.CommandType = CommandType.Text
                    conn.Open()
                    If (conn.State = ConnectionState.Open) Then
                        Dim dr As OleDb.OleDbDataReader = cmd.ExecuteReader(Data.CommandBehavior.SingleRow)
                        If (dr.Read) Then
                            ' Reads the first and only selected column, and a DBNull value becomes
                            ' an empty string through ToString, which is the same result as no row
                            ' or an error.
                            adminCodeHash = dr(0).ToString
                        End If
                        dr.Close()
                        conn.Close()
                    End If
                End Using
            End Using
        Catch ex As Exception
            clsWindowsTools.SetNormalCursor()
            Xceed.Wpf.Toolkit.MessageBox.Show("Σφάλμα στην εύρεση του κωδικού διαχειριστή από τη Βάση" & vbNewLine & _
                ex.Message, _
                "Εύρεση κωδικού διαχειριστή", _
                MessageBoxButton.OK, MessageBoxImage.Information)
        End Try
        Return adminCodeHash
    End Function

#End Region

#Region "SET"
    Public Shared Function SavePreferences(ByVal strConn As String, ByVal preferences As clsPreferences) As Boolean
        ' A Nothing object counts as success and nothing is written.
        If (preferences Is Nothing) Then Return True

        Try
            Using conn As OleDb.OleDbConnection = New OleDb.OleDbConnection(strConn)
                ' Only the admin code column is updated, and always in row ID=1, whatever
                ' preferences.ID holds; ID and Status are not saved.
                Dim sql As String = "UPDATE ΠΡΟΤΙΜΗΣΕΙΣ SET ΚΩΔΙΚΟΣ_ΔΙΑΧΕΙΡΙΣΤΗ = ?  " & _
                    " WHERE ID=1"
                Using cmd As OleDb.OleDbCommand = New OleDb.OleDbCommand(sql, conn)
                    With cmd
                        .CommandType = CommandType.Text
                        ' OleDb binds ? placeholders by position, so the parameter name is only a
                        ' label and this value fills the single ? in the statement.
                        .Parameters.AddWithValue("ΚΩΔΙΚΟΣ_ΔΙΑΧΕΙΡΙΣΤΗ", preferences.adminCodeHash)
                        conn.Open()
                        If (conn.State = ConnectionState.Open) Then
                            ' The affected-row count is ignored, so True is returned even if no
                            ' row with ID=1 exists.
                            cmd.ExecuteNonQuery()
                            conn.Close()
                        End If
                    End With
                End Using
            End Using

            Return True
        Catch ex As Exception
            clsWindowsTools.SetNormalCursor()
            Xceed.Wpf.Toolkit.MessageBox.Show("Σφάλμα στην αποθήκευση των αλλαγών." & vbNewLine & _
                ex.Message, _
                "Αποθήκευση των Προτιμήσεων", _
                    MessageBoxButton.OK, MessageBoxImage.Information)
            Return False
        End Try
    End Function

    Public Shared Function SaveAdminCodeHash(ByVal strConn As String, ByVal adminCodeHash As String) As Boolean
        ' An empty hash returns True without writing, so this method cannot set the stored hash to
        ' empty.
        If (adminCodeHash.Length = 0) Then Return True

        Try
            Using conn As OleDb.OleDbConnection = New OleDb.OleDbConnection(strConn)
                Dim sql As String = "UPDATE ΠΡΟΤΙΜΗΣΕΙΣ SET ΚΩΔΙΚΟΣ_ΔΙΑΧΕΙΡΙΣΤΗ = ?  " & _
                    " WHERE ID=1"
                Using cmd As OleDb.OleDbCommand = New OleDb.OleDbCommand(sql, conn)
                    With cmd
                        .CommandType = CommandType.Text
                        .Parameters.AddWithValue("ΚΩΔΙΚΟΣ_ΔΙΑΧΕΙΡΙΣΤΗ", adminCodeHash)
                        conn.Open()
                        If (conn.State = ConnectionState.Open) Then
                            cmd.ExecuteNonQuery()
                            conn.Close()
                        End If
                    End With
                End Using
            End Using

            Return True
        Catch ex As Exception
            clsWindowsTools.SetNormalCursor()
            Xceed.Wpf.Toolkit.MessageBox.Show("Σφάλμα στην αποθήκευση του κωδικού διαχειριστή." & vbNewLine & _
                ex.Message, _
                "Αποθήκευση κωδικού διαχειριστή", _
                    MessageBoxButton.OK, MessageBoxImage.Information)
            Return False
        End Try
    End Function

#End Region

#Region "Private methods"
    ''' <summary>
    ''' Copies the current reader row into the object through its setters and then marks it Normal,
    ''' replacing the Added status set by the constructor; the reader must already be positioned on
    ''' a row by Read.
    ''' </summary>
    Private Shared Sub SetPreferencesObject(ByRef preferences As clsPreferences, ByRef reader As OleDb.OleDbDataReader)
        With preferences
            .ID = clsDataTools.GetDBValueLong(reader("ID"))
            .adminCodeHash = reader("ΚΩΔΙΚΟΣ_ΔΙΑΧΕΙΡΙΣΤΗ").ToString
            .Status = clsPreferences.StatusEnum.Normal
        End With
    End Sub

#End Region

End Class
