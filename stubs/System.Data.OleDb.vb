' Stands in for System.Data.OleDb over the Access (Jet) database: the members the business
' classes call, handed on to SQLite through Microsoft.Data.Sqlite. The Data Source of the
' connection string names the SQLite file. It keeps the Jet behaviour the given SQL relies on:
' ? placeholders bound by position, TRUE as -1 and FALSE as 0 (Boolean values are stored so),
' and SELECT @@IDENTITY giving the last id inserted on the connection.
Imports System.Data.Common
Imports System.Text
Imports Microsoft.Data.Sqlite

Namespace System.Data.OleDb

    Public Class OleDbConnection
        Implements IDisposable

        Friend ReadOnly Sqlite As SqliteConnection

        ''' <summary>
        ''' The Provider keyword is ignored, so this opens without the ACE or Jet provider
        ''' installed, which System.Data.OleDb needs.
        ''' </summary>
        Public Sub New(connectionString As String)
            Dim ole As New DbConnectionStringBuilder With {.ConnectionString = connectionString}
            ' ReadWrite: a missing file fails to open, as a missing .mdb does.
            Dim builder As New SqliteConnectionStringBuilder With {
                .DataSource = CStr(ole("Data Source")),
                .Mode = SqliteOpenMode.ReadWrite,
                .Pooling = False}
            Sqlite = New SqliteConnection(builder.ToString)
        End Sub

        Public ReadOnly Property State As ConnectionState
            Get
                Return Sqlite.State
            End Get
        End Property

        Public Sub Open()
            Sqlite.Open()
        End Sub

        Public Sub Close()
            Sqlite.Close()
        End Sub

        Public Function BeginTransaction() As OleDbTransaction
            Return New OleDbTransaction(Sqlite.BeginTransaction())
        End Function

        Public Function CreateCommand() As OleDbCommand
            Return New OleDbCommand(String.Empty, Me)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Sqlite.Dispose()
        End Sub
    End Class

    Public Class OleDbTransaction
        Implements IDisposable

        Friend ReadOnly Sqlite As SqliteTransaction

        Friend Sub New(transaction As SqliteTransaction)
            Sqlite = transaction
        End Sub

        Public Sub Commit()
            Sqlite.Commit()
        End Sub

        Public Sub Rollback()
            Sqlite.Rollback()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Sqlite.Dispose()
        End Sub
    End Class

    Public Class OleDbParameterCollection
        Inherits List(Of Object)

        ''' <summary>
        ''' Unlike System.Data.OleDb, which returns the OleDbParameter it creates, this returns the
        ''' value itself, so a caller cannot set a type, size or direction on it.
        ''' </summary>
        Public Function AddWithValue(parameterName As String, value As Object) As Object
            ' The name is a label only: Jet binds by position.
            Add(value)
            Return value
        End Function
    End Class

    Public Class OleDbCommand
        Implements IDisposable

        Public Property CommandText As String
        ''' <summary>
        ''' CommandType is stored but never read, so every command runs as text, whereas
        ''' System.Data.OleDb honours StoredProcedure and TableDirect.
        ''' </summary>
        Public Property CommandType As CommandType = CommandType.Text
        Public Property Connection As OleDbConnection
        Public Property Transaction As OleDbTransaction
        Public ReadOnly Property Parameters As New OleDbParameterCollection
        Private ReadOnly _executed As New List(Of SqliteCommand)

        Public Sub New(commandText As String, connection As OleDbConnection)
            Me.CommandText = commandText
            Me.Connection = connection
        End Sub

        Public Function ExecuteNonQuery() As Integer
            Return ToSqlite().ExecuteNonQuery()
        End Function

        Public Function ExecuteScalar() As Object
            Return ToSqlite().ExecuteScalar()
        End Function

        Public Function ExecuteReader() As OleDbDataReader
            Return New OleDbDataReader(ToSqlite().ExecuteReader())
        End Function

        Public Function ExecuteReader(behavior As CommandBehavior) As OleDbDataReader
            Return New OleDbDataReader(ToSqlite().ExecuteReader(behavior))
        End Function

        ''' <summary>
        ''' Rewrites the Jet SQL for SQLite outside quoted text: each ? becomes @pN (N its
        ''' position), TRUE -1, FALSE 0, @@IDENTITY last_insert_rowid().
        ''' </summary>
        Private Function ToSqlite() As SqliteCommand
            Dim sql As New StringBuilder
            Dim word As New StringBuilder
            Dim position As Integer = 0
            Dim quote As Char = Nothing
            For Each c As Char In CommandText & " "
                If quote = Nothing AndAlso (Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "@"c) Then
                    word.Append(c)
                    Continue For
                End If
                If word.Length > 0 Then
                    Select Case word.ToString.ToUpperInvariant
                        Case "TRUE" : sql.Append("-1")
                        Case "FALSE" : sql.Append("0")
                        Case "@@IDENTITY" : sql.Append("last_insert_rowid()")
                        Case Else : sql.Append(word)
                    End Select
                    word.Clear()
                End If
                If quote = Nothing AndAlso c = "?"c Then
                    position += 1
                    sql.Append("@p" & position)
                    Continue For
                End If
                If quote = Nothing AndAlso (c = "'"c OrElse c = """"c) Then
                    quote = c
                ElseIf c = quote Then
                    quote = Nothing
                End If
                sql.Append(c)
            Next

            Dim command As SqliteCommand = Connection.Sqlite.CreateCommand()
            command.CommandText = sql.ToString
            If Transaction IsNot Nothing Then command.Transaction = Transaction.Sqlite
            For i As Integer = 0 To Parameters.Count - 1
                Dim value As Object = Parameters(i)
                If TypeOf value Is Boolean Then value = If(CBool(value), -1, 0)
                command.Parameters.AddWithValue("@p" & (i + 1), value)
            Next
            _executed.Add(command)
            Return command
        End Function

        ' Disposing the command releases the readers it left open.
        Public Sub Dispose() Implements IDisposable.Dispose
            For Each executed As SqliteCommand In _executed
                executed.Dispose()
            Next
            _executed.Clear()
        End Sub
    End Class

    Public Class OleDbDataReader
        Implements IDisposable

        Private ReadOnly _reader As SqliteDataReader

        Friend Sub New(reader As SqliteDataReader)
            _reader = reader
        End Sub

        Default Public ReadOnly Property Item(name As String) As Object
            Get
                Return _reader(name)
            End Get
        End Property

        Default Public ReadOnly Property Item(ordinal As Integer) As Object
            Get
                Return _reader(ordinal)
            End Get
        End Property

        Public Function Read() As Boolean
            Return _reader.Read()
        End Function

        Public Sub Close()
            _reader.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            _reader.Dispose()
        End Sub
    End Class

End Namespace
