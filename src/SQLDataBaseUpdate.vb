Imports System.Text.RegularExpressions
Imports PelvaVel.MySqlServer

''' <summary>
''' Runs a folder's top-level .sql scripts on a database, in name order, batch by batch at the
''' GO lines.
''' </summary>
Public Class SQLDataBaseUpdate
    Private ReadOnly Cnn As MyConnection
    Private ReadOnly Folder As String

    Public Sub New(ByVal Cnn As MyConnection, ByVal Folder As String)
        Me.Cnn = Cnn
        Me.Folder = Folder
    End Sub

    ''' <summary>
    ''' True when every script ran; on the first failure, or a folder that cannot be read, the
    ''' error is shown, the rest do not run and False is returned.
    ''' </summary>
    Public Function Update() As Boolean
        Dim Script As String = Folder
        Try
            Dim Scripts() As String = IO.Directory.GetFiles(Folder, "*.sql", IO.SearchOption.TopDirectoryOnly)
            Array.Sort(Scripts, StringComparer.OrdinalIgnoreCase)
            For Each Script In Scripts
                For Each Batch As String In Regex.Split(IO.File.ReadAllText(Script), "^\s*go\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                    If Batch.Trim <> "" Then
                        Dim Cm As New CustomCommand(Batch, Cnn, CommandType.Text, Nothing, False, True, Cnn.CommandTimeOut)
                        Cm.Execute(False)
                    End If
                Next
            Next
        Catch ex As Exception
            MyErrorMsgBox(ex, IO.Path.GetFileName(Script), False)
            Return False
        End Try
        Return True
    End Function
End Class
