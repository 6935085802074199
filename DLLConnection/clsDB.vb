' One SQLite connection and transaction, shared by every step of a void; the connection string
' comes from the environment variable DB_CONNECTION.
Public Class clsDB

    Private clsErr As New clsErrorLog
    Private msConnStr As String = Environment.GetEnvironmentVariable("DB_CONNECTION")
    Private mConn As SqliteConnection
    Private mTrans As SqliteTransaction

    '----------------------------------
    '   Description: Begin a transaction, on a new connection when pbOpen
    '   Remark: SQLite transactions have no name: psName is not used
    '----------------------------------
    Public Sub beginTransaction(ByVal pbOpen As Boolean, ByVal psName As String)

        If pbOpen Then
            If mConn IsNot Nothing Then mConn.Dispose()
            mConn = New SqliteConnection(msConnStr)
            mConn.Open()
        End If
        mTrans = mConn.BeginTransaction()

    End Sub
    '----------------------------------
    '   Description: Run one statement in the transaction, values as @p0, @p1, ...
    '   Return: rows changed
    '----------------------------------
    Public Function iExecute(ByVal psSQL As String, ByVal ParamArray pValues() As Object) As Integer

        Using cmd As SqliteCommand = mConn.CreateCommand()
            cmd.Transaction = mTrans
            cmd.CommandText = psSQL
            For i As Integer = 0 To pValues.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, If(pValues(i), DBNull.Value))
            Next
            Return cmd.ExecuteNonQuery()
        End Using

    End Function
    '----------------------------------
    '   Description: Commit, and close the connection when pbClose
    '   Return: True/False
    '----------------------------------
    Public Function bCommitTransaction(ByVal pbClose As Boolean) As Boolean

        Try
            mTrans.Commit()
            If pbClose Then mConn.Close()
            Return True

        Catch ex As Exception
            clsErr.errLog(ex, "")
            Return False
        End Try

    End Function
    '----------------------------------
    '   Description: Close the connection, rolling back what is not committed
    '----------------------------------
    Public Sub closeConnection()

        mConn?.Dispose()

    End Sub

End Class
