' Stand-in for System.Data.OleDb, which Mono does not implement: the shop database is an SQLite
' file named by the connection string's Data Source, and ? placeholders are bound by position.
Imports Mono.Data.Sqlite

Namespace System.Data.OleDb

    Public Enum OleDbType
        [Integer] = 3
        [Decimal] = 14
        Guid = 72
        VarWChar = 202
    End Enum

    Public NotInheritable Class OleDbConnection
        Implements IDisposable

        Public Property ConnectionString As String
        Friend Connection As SqliteConnection

        Public Sub Open()
            Dim builder As New Common.DbConnectionStringBuilder With {.ConnectionString = ConnectionString}
            ' Only Data Source is read, so Provider and other keys are ignored, unlike OleDb,
            ' which loads the named provider.
            Connection = New SqliteConnection(New SqliteConnectionStringBuilder With {.DataSource = CStr(builder("Data Source")), .BinaryGUID = False, .FailIfMissing = True}.ConnectionString)
            Connection.Open()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If Connection IsNot Nothing Then Connection.Dispose()
        End Sub

    End Class

    Public NotInheritable Class OleDbParameter

        Public Property Value As Object

        ''' <summary>
        ''' The name and OleDbType are dropped and the value is bound as it stands, whereas OleDb
        ''' converts it to the declared type.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal dataType As OleDbType)
        End Sub

    End Class

    Public NotInheritable Class OleDbParameterCollection
        Inherits Collections.ObjectModel.Collection(Of OleDbParameter)

        Public Sub AddRange(ByVal values() As OleDbParameter)
            For Each value As OleDbParameter In values
                Add(value)
            Next
        End Sub

    End Class

    Public NotInheritable Class OleDbCommand
        Implements IDisposable

        Public Property CommandText As String
        Public Property Connection As OleDbConnection
        Public ReadOnly Property Parameters As New OleDbParameterCollection

        ''' <summary>
        ''' The SQLite command with the parameters' current values bound in order.
        ''' </summary>
        Friend Function CreateCommand() As SqliteCommand
            ' Access takes table-qualified columns in an UPDATE's SET list; SQLite takes bare names.
            Dim sql As String = Text.RegularExpressions.Regex.Replace(CommandText, "^UPDATE (\w+) SET .*", Function(m) m.Value.Replace(m.Groups(1).Value & ".", String.Empty))
            Dim command As New SqliteCommand(sql, Connection.Connection)
            For Each parameter As OleDbParameter In Parameters
                command.Parameters.Add(New SqliteParameter With {.Value = If(parameter.Value, DBNull.Value)})
            Next
            Return command
        End Function

        Public Function ExecuteScalar() As Object
            Using command As SqliteCommand = CreateCommand()
                Return command.ExecuteScalar()
            End Using
        End Function

        Public Function ExecuteNonQuery() As Integer
            Using command As SqliteCommand = CreateCommand()
                Return command.ExecuteNonQuery()
            End Using
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

    Public NotInheritable Class OleDbDataAdapter
        Implements IDisposable

        Private ReadOnly _selectCommand As OleDbCommand

        Public Sub New(ByVal selectCommand As OleDbCommand)
            _selectCommand = selectCommand
        End Sub

        Public Function Fill(ByVal dataSet As DataSet, ByVal srcTable As String) As Integer
            Using command As SqliteCommand = _selectCommand.CreateCommand(), reader As SqliteDataReader = command.ExecuteReader()
                ' Tables.Add throws if the DataSet already has a table of this name, whereas
                ' OleDb's Fill appends rows to that table.
                Dim table As DataTable = dataSet.Tables.Add(srcTable)
                table.Load(reader)
                Return table.Rows.Count
            End Using
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

End Namespace
