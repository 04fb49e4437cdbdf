' Wraps a SQLite connection to a repository database, with a shared instance and lock object. A
' helper reads database values with a fallback, and Dispose closes the connection.
Imports System.Data.SQLite

Partial Public Class RepoDB
    Implements IDisposable

    Private debConnection As SQLiteConnection
    Private debDBPath As String

    Private Shared instance As RepoDB
    Private Shared ReadOnly locker As New Object

    ''' <summary>
    ''' Nothing, DBNull or a failed conversion all give defaultValue: "12" as Integer gives 12,
    ''' while "abc" gives the default.
    ''' </summary>
    Private Function GetValue(Of T)(ByVal DBData As Object, ByVal defaultValue As Object) As T
        Try
            If DBData Is Nothing OrElse TypeOf DBData Is DBNull Then
                Return defaultValue
            Else
                Return CType(Convert.ChangeType(DBData, GetType(T)), T)
            End If
        Catch
            Return defaultValue
        End Try
    End Function

    ''' <summary>
    ''' Closes the connection to the repository database.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Setting the field to Nothing makes later Dispose calls do nothing.
        If debConnection IsNot Nothing Then
            debConnection.Close()
            debConnection = Nothing
        End If
    End Sub
End Class
