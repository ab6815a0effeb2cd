' Stand-in for System.Data.OleDb, which works on Windows only: the few members that the
' project calls, handed on to PostgreSQL through Npgsql.
Imports System.Data
Imports System.Data.Common
Imports Npgsql

Namespace System.Data.OleDb

    Public Class OleDbConnection
        Friend ReadOnly Inner As NpgsqlConnection

        'The Provider part names the OleDb driver; Npgsql takes the rest.
        Public Sub New(ByVal connectString As String)
            Dim builder As New DbConnectionStringBuilder() With {.ConnectionString = connectString}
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

    Public Class OleDbParameterCollection
        Private ReadOnly mInner As NpgsqlParameterCollection

        Friend Sub New(ByVal inner As NpgsqlParameterCollection)
            mInner = inner
        End Sub

        'OleDb binds by position, so the name is not passed on.
        Public Sub AddWithValue(ByVal name As String, ByVal value As Object)
            mInner.AddWithValue(value)
        End Sub
    End Class

    Public Class OleDbCommand
        Private ReadOnly mInner As NpgsqlCommand
        Public ReadOnly Parameters As OleDbParameterCollection

        'Each ? marker becomes $1, $2 … in its order.
        Public Sub New(ByVal sql As String, ByVal connection As OleDbConnection)
            Dim parts As String() = sql.Split("?"c)
            Dim text As New Text.StringBuilder(parts(0))
            For i As Integer = 1 To parts.Length - 1
                text.Append("$" & i).Append(parts(i))
            Next
            mInner = New NpgsqlCommand(text.ToString(), connection.Inner)
            Parameters = New OleDbParameterCollection(mInner.Parameters)
        End Sub

        Public Function ExecuteScalar() As Object
            Return mInner.ExecuteScalar()
        End Function

        Public Function ExecuteReader() As DbDataReader
            Return mInner.ExecuteReader()
        End Function

        Public Function ExecuteNonQuery() As Integer
            Return mInner.ExecuteNonQuery()
        End Function
    End Class

End Namespace
