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

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each file In Directory.GetFiles(IO.Path.GetDirectoryName(Path), IO.Path.GetFileName(Path) & "*")
            IO.File.Delete(file)
        Next
    End Sub
End Class
