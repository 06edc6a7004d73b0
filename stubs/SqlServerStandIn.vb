' STAND-IN for SQL Server (it can't be had here): a DbConnection handed to LINQ to SQL. It says it is
' SQL Server 2008, so LINQ to SQL emits T-SQL, and rewrites each statement for PostgreSQL before
' running it through Npgsql. Only the forms that the extension's statements use are rewritten.
Imports System.Data.Common
Imports System.Text.RegularExpressions
Imports Npgsql

Namespace SqlServerStandIn
    Public Class PgConnection
        Inherits DbConnection
        Friend ReadOnly Inner As NpgsqlConnection

        Public Sub New(connectionString As String)
            Inner = New NpgsqlConnection(connectionString)
        End Sub

        Public Overrides Property ConnectionString As String
            Get
                Return Inner.ConnectionString
            End Get
            Set(value As String)
                Inner.ConnectionString = value
            End Set
        End Property

        Public Overrides ReadOnly Property Database As String
            Get
                Return Inner.Database
            End Get
        End Property

        Public Overrides ReadOnly Property DataSource As String
            Get
                Return Inner.DataSource
            End Get
        End Property

        Public Overrides ReadOnly Property ServerVersion As String
            Get
                ' A fixed version whether open or closed; SqlConnection reports the version of the
                ' server it is connected to and throws while closed.
                Return "10.00.1600"
            End Get
        End Property

        Public Overrides ReadOnly Property State As ConnectionState
            Get
                Return Inner.State
            End Get
        End Property

        Public Overrides Sub ChangeDatabase(databaseName As String)
            Inner.ChangeDatabase(databaseName)
        End Sub

        Public Overrides Sub Open()
            Inner.Open()
        End Sub

        Public Overrides Sub Close()
            Inner.Close()
        End Sub

        Protected Overrides Function BeginDbTransaction(isolationLevel As IsolationLevel) As DbTransaction
            Return New PgTransaction(Me, Inner.BeginTransaction(isolationLevel))
        End Function

        Protected Overrides Function CreateDbCommand() As DbCommand
            Return New PgCommand With {.Connection = Me}
        End Function

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then Inner.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    Public Class PgTransaction
        Inherits DbTransaction
        Private ReadOnly _connection As PgConnection
        Friend ReadOnly Inner As NpgsqlTransaction

        Public Sub New(connection As PgConnection, inner As NpgsqlTransaction)
            _connection = connection
            Me.Inner = inner
        End Sub

        Protected Overrides ReadOnly Property DbConnection As DbConnection
            Get
                Return _connection
            End Get
        End Property

        Public Overrides ReadOnly Property IsolationLevel As IsolationLevel
            Get
                Return Inner.IsolationLevel
            End Get
        End Property

        Public Overrides Sub Commit()
            Inner.Commit()
        End Sub

        Public Overrides Sub Rollback()
            Inner.Rollback()
        End Sub
    End Class

    Public Class PgCommand
        Inherits DbCommand
        Private ReadOnly inner As New NpgsqlCommand
        Private _connection As PgConnection
        Private _transaction As PgTransaction

        Public Overrides Property CommandText As String
        Public Overrides Property CommandTimeout As Integer
        Public Overrides Property CommandType As CommandType
        Public Overrides Property DesignTimeVisible As Boolean
        Public Overrides Property UpdatedRowSource As UpdateRowSource

        Protected Overrides Property DbConnection As DbConnection
            Get
                Return _connection
            End Get
            Set(value As DbConnection)
                _connection = CType(value, PgConnection)
            End Set
        End Property

        Protected Overrides Property DbTransaction As DbTransaction
            Get
                Return _transaction
            End Get
            Set(value As DbTransaction)
                _transaction = CType(value, PgTransaction)
            End Set
        End Property

        Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
            Get
                Return inner.Parameters
            End Get
        End Property

        Protected Overrides Function CreateDbParameter() As DbParameter
            Return New NpgsqlParameter
        End Function

        ''' <summary>Rewrites the T-SQL text for PostgreSQL and readies the Npgsql command.</summary>
        Private Function Prepared() As NpgsqlCommand
            Dim sql As String = CommandText
            ' EXEC @RETURN_VALUE = [dbo].[p] @a = @p0, @b = @p1 OUTPUT  ->  CALL "dbo"."p"(@p0, @p1)
            Dim exec As Match = Regex.Match(sql, "^EXEC @RETURN_VALUE = (\S+)(.*)$", RegexOptions.Singleline)
            If exec.Success Then
                Dim args = From m As Match In Regex.Matches(exec.Groups(2).Value, "@\w+ = (@\w+)") Select m.Groups(1).Value
                sql = String.Format("CALL {0}({1})", exec.Groups(1).Value, String.Join(", ", args))
            End If
            ' SELECT [DISTINCT] TOP (n) ...  ->  SELECT [DISTINCT] ... LIMIT n, at the end of that SELECT
            Dim top As Match = Regex.Match(sql, "SELECT (DISTINCT )?TOP \((\d+)\) ")
            While top.Success
                Dim f As Integer = Fin(sql, top.Index + top.Length)
                sql = sql.Substring(0, top.Index) & "SELECT " & top.Groups(1).Value & sql.Substring(top.Index + top.Length, f - top.Index - top.Length) & " LIMIT " & top.Groups(2).Value & sql.Substring(f)
                top = Regex.Match(sql, "SELECT (DISTINCT )?TOP \((\d+)\) ")
            End While
            ' CONVERT(type,x)  ->  CAST(x AS type)
            Dim c As Integer = sql.IndexOf("CONVERT(")
            While c >= 0
                Dim v As Integer = Fin(sql, c + 8, True), f As Integer = Fin(sql, v + 1)
                sql = sql.Substring(0, c) & "CAST(" & sql.Substring(v + 1, f - v - 1) & " AS " & sql.Substring(c + 8, v - c - 8) & sql.Substring(f)
                c = sql.IndexOf("CONVERT(")
            End While
            sql = Regex.Replace(sql, "\[(\w+)\]", """$1""")
            sql = sql.Replace("SCOPE_IDENTITY()", "lastval()")
            ' The insert and the read of its key, written as two batches, become two statements.
            sql = Regex.Replace(sql, "(\r?\n){2,}", ";" & vbLf)
            inner.CommandText = sql
            inner.CommandTimeout = CommandTimeout
            inner.Connection = _connection.Inner
            inner.Transaction = If(_transaction Is Nothing, Nothing, _transaction.Inner)
            Return inner
        End Function

        ''' <summary>The index of the ")" that closes the parenthesis open before start (or of the first "," inside it), else the text's end.</summary>
        Private Shared Function Fin(sql As String, start As Integer, Optional virgule As Boolean = False) As Integer
            Dim depth As Integer = 0
            For i As Integer = start To sql.Length - 1
                If sql(i) = "("c Then depth += 1
                If sql(i) = ")"c Then depth -= 1
                If depth < 0 OrElse (virgule AndAlso depth = 0 AndAlso sql(i) = ","c) Then Return i
            Next
            Return sql.Length
        End Function

        Protected Overrides Function ExecuteDbDataReader(behavior As CommandBehavior) As DbDataReader
            Return Prepared().ExecuteReader(behavior)
        End Function

        ''' <summary>A procedure call reads back the INOUT values that the CALL returns into the OUTPUT parameters.</summary>
        Public Overrides Function ExecuteNonQuery() As Integer
            Dim cmd As NpgsqlCommand = Prepared()
            If Not cmd.CommandText.StartsWith("CALL ") Then Return cmd.ExecuteNonQuery()
            Dim sorties = (From p As NpgsqlParameter In cmd.Parameters Where p.Direction <> ParameterDirection.Input AndAlso p.ParameterName <> "@RETURN_VALUE").ToList
            Using r = cmd.ExecuteReader()
                If r.Read() Then
                    For i As Integer = 0 To sorties.Count - 1
                        ' Output values are taken from the first row by position, in the order the
                        ' parameters were added, whereas SQL Server binds them by name.
                        sorties(i).Value = r.GetValue(i)
                    Next
                End If
            End Using
            ' The return value is always 0 and the count -1 for a call, whatever the procedure
            ' does, whereas SQL Server passes back its RETURN code; so sls_DuplicateBLClient and
            ' UpdateBL give 0 here.
            cmd.Parameters("@RETURN_VALUE").Value = 0
            Return -1
        End Function

        Public Overrides Function ExecuteScalar() As Object
            Return Prepared().ExecuteScalar()
        End Function

        Public Overrides Sub Cancel()
            inner.Cancel()
        End Sub

        ''' <summary>
        ''' Does nothing, whereas SqlCommand.Prepare makes a prepared statement on the server.
        ''' </summary>
        Public Overrides Sub Prepare()
        End Sub
    End Class
End Namespace
