Imports System.Data.SQLite

''' <summary>
''' SQLite helpers: errors come back as text in the error argument instead of exceptions.
''' </summary>
Public Module SQLiteClass

    Public Function GetSQLiteConnection(ByVal connectionString As String) As SQLiteConnection
        Dim conn As New SQLiteConnection(connectionString)
        conn.Open()
        Return conn
    End Function

    ''' <summary>
    ''' Runs a statement, with the parameters and transaction when given; returns the rows changed,
    ''' or -1 with the error text in strError.
    ''' </summary>
    Public Function ExecuteNoneQuery(ByVal sql As String, ByVal conn As SQLiteConnection, ByVal parameters As SQLiteParameter(), ByVal tran As SQLiteTransaction, ByRef strError As String) As Integer
        Try
            Using cmd As New SQLiteCommand(sql, conn, tran)
                If parameters IsNot Nothing Then cmd.Parameters.AddRange(parameters)
                Return cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            strError = ex.Message
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' The rows of a query, or Nothing with the error text in strError.
    ''' </summary>
    Public Function ExecuteSQL(ByVal sql As String, ByVal conn As SQLiteConnection, ByRef strError As String) As DataTable
        Try
            Dim table As New DataTable()
            Using adapter As New SQLiteDataAdapter(sql, conn)
                adapter.Fill(table)
            End Using
            Return table
        Catch ex As Exception
            strError = ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The text made safe inside a single-quoted SQL literal.
    ''' </summary>
    Public Function ReplaceSQL(ByVal text As String) As String
        Return If(text, "").Replace("'", "''")
    End Function
End Module
