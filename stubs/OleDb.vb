' Stand-in for the OLE DB provider and the company's database server, which can't be had here:
' the OleDb classes that the project calls, handing on to PostgreSQL through Npgsql.
Imports Npgsql

Namespace System.Data.OleDb

    Public Class OleDbConnection
        Friend ReadOnly Inner As NpgsqlConnection

        ' An OLE DB connection string: its Provider is dropped and the rest goes to Npgsql.
        Public Sub New(ByVal connectionString As String)
            Dim builder As New Common.DbConnectionStringBuilder With {.ConnectionString = connectionString}
            builder.Remove("Provider")
            Inner = New NpgsqlConnection(builder.ConnectionString)
        End Sub

        Public ReadOnly Property State As ConnectionState
            Get
                Return Inner.State
            End Get
        End Property

        Public Sub Open()
            Inner.Open()
        End Sub

        Public Sub Close()
            Inner.Close()
        End Sub
    End Class

    Public Class OleDbCommand
        Friend ReadOnly Inner As NpgsqlCommand
        Public ReadOnly Parameters As OleDbParameterCollection

        ' Each ? outside a quoted literal becomes Npgsql's positional $1, $2, ... in the order written.
        Public Sub New(ByVal commandText As String, ByVal connection As OleDbConnection)
            Dim sql As New Text.StringBuilder
            Dim quoted As Boolean, count As Integer
            For Each c As Char In commandText
                If c = "'"c Then quoted = Not quoted
                If c = "?"c AndAlso Not quoted Then
                    count += 1
                    sql.Append("$" & count)
                Else
                    sql.Append(c)
                End If
            Next
            Inner = New NpgsqlCommand(sql.ToString, connection?.Inner)
            Parameters = New OleDbParameterCollection(Inner.Parameters)
        End Sub

        Public Function ExecuteScalar() As Object
            Return Inner.ExecuteScalar()
        End Function

        Public Function ExecuteNonQuery() As Integer
            Return Inner.ExecuteNonQuery()
        End Function

        Public Function ExecuteReader() As OleDbDataReader
            Return New OleDbDataReader(Inner.ExecuteReader())
        End Function
    End Class

    ' Binds values by position, as OLE DB does: the name given is not used.
    Public Class OleDbParameterCollection
        Private ReadOnly Inner As NpgsqlParameterCollection

        Friend Sub New(ByVal parameters As NpgsqlParameterCollection)
            Inner = parameters
        End Sub

        Public Sub AddWithValue(ByVal parameterName As String, ByVal value As Object)
            Inner.Add(New NpgsqlParameter With {.Value = value})
        End Sub
    End Class

    Public Class OleDbDataReader
        Private ReadOnly Inner As NpgsqlDataReader

        Friend Sub New(ByVal reader As NpgsqlDataReader)
            Inner = reader
        End Sub

        Public Function Read() As Boolean
            Return Inner.Read()
        End Function

        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return Inner(name)
            End Get
        End Property

        Public Sub Close()
            Inner.Close()
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Private ReadOnly Inner As NpgsqlDataAdapter

        Public Sub New(ByVal selectCommand As OleDbCommand)
            Inner = New NpgsqlDataAdapter(selectCommand.Inner)
        End Sub

        Public Function Fill(ByVal table As DataTable) As Integer
            Return Inner.Fill(table)
        End Function
    End Class

End Namespace
