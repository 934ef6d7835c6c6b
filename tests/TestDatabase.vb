Imports System.Data.OleDb
Imports System.IO

''' <summary>
''' A fresh database file made from the schema that ships with the business classes, through the
''' OleDb look-alike. Each test gets its own and deletes it when done.
''' </summary>
Public Class TestDatabase
    Implements IDisposable

    Public ReadOnly Path As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".db")
    Public ReadOnly Conn As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Path

    Public Sub New()
        File.WriteAllBytes(Path, Array.Empty(Of Byte)())
        Using connection As New OleDbConnection(Conn)
            Using command As New OleDbCommand(File.ReadAllText(IO.Path.Combine(AppContext.BaseDirectory, "Ekloges15Melous.sql")), connection)
                connection.Open()
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' The rows left that name the school year, over every table of the schema that has the column.
    ''' </summary>
    Public Function RowsOfSxolikoEtos(etosID As Long) As Integer
        Dim rows = 0
        Using connection As New OleDbConnection(Conn)
            connection.Open()
            Dim tables As New List(Of String)
            Using command As New OleDbCommand("SELECT m.name FROM sqlite_master m, pragma_table_info(m.name) c WHERE m.type='table' AND c.name='ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID'", connection), reader = command.ExecuteReader()
                While reader.Read()
                    tables.Add(reader(0).ToString())
                End While
            End Using
            For Each table In tables
                Using command As New OleDbCommand("SELECT COUNT(*) FROM " & table & " WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=?", connection)
                    command.Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", etosID)
                    rows += CInt(command.ExecuteScalar())
                End Using
            Next
        End Using
        Return rows
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each file In Directory.GetFiles(IO.Path.GetDirectoryName(Path), IO.Path.GetFileName(Path) & "*")
            IO.File.Delete(file)
        Next
    End Sub
End Class
