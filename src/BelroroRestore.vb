Imports PelvaVel.MySqlServer

''' <summary>
''' Restores a backup file into a connection's database, from that server's master database.
''' </summary>
Public Class BelroroRestore
    Private ReadOnly Cnn As MyConnection

    Public Sub New(ByVal Cnn As MyConnection)
        Me.Cnn = Cnn
    End Sub

    ''' <summary>
    ''' True when the database was restored; otherwise the error is shown and False returned.
    ''' </summary>
    Public Function Restore(ByVal BackupFile As String) As Boolean
        Try
            Dim Master As New MyConnection(Cnn.ComputerName, Cnn.ServerName, "master", Cnn.ConnectionTimeOut, Cnn.ConnectWithUser, Cnn.SuspendUser, False, Cnn.CommandTimeOut, 0)
            Dim Cm As New CustomCommand("restore database @Database from disk = @BackupFile with replace", Master, CommandType.Text, Nothing, False, True, Cnn.CommandTimeOut)
            Cm.Parameters("@Database", Cnn.DatabaseName, "@BackupFile", BackupFile)
            Cm.Execute(False)
            Return True
        Catch ex As Exception
            MyErrorMsgBox(ex, "", False)
            Return False
        End Try
    End Function
End Class
