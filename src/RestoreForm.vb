Imports PelvaVel.MySqlServer

''' <summary>
''' Restores a backup file (*.hbk.bak) into a connection's database.
''' </summary>
Public Class RestoreForm
    Private Cnn As MyConnection

    ''' <summary>
    ''' Lets the user pick the backup file, then restores it.
    ''' </summary>
    Public Shared Sub CustomShow(ByVal Cnn As MyConnection)
        Dim F As New RestoreForm
        F.Cnn = Cnn
        F.ServerNameBox.EditValue = Cnn.ServerName
        F.DatabaseNameBox.EditValue = Cnn.DatabaseName
        F.ShowDialog()
        F.Dispose()
    End Sub

    ''' <summary>
    ''' Restores BackupFile at once; the caller has already asked the user.
    ''' </summary>
    Public Shared Sub CustomShow(ByVal Cnn As MyConnection, ByVal BackupFile As String)
        Dim M As New MouseCursor
        If New BelroroRestore(Cnn).Restore(BackupFile) Then MyMsgBox(My.Resources.SuccecfulAction)
        M.Release()
    End Sub

    Private Sub BackupPath_ButtonClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles BackupPath.ButtonClick
        OpenFileDialog1.Filter = "Bakup file (*.hbk.bak)|*.hbk.bak"
        OpenFileDialog1.CheckFileExists = True
        OpenFileDialog1.Title = Me.Text
        If OpenFileDialog1.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then BackupPath.Text = OpenFileDialog1.FileName
    End Sub

    Private Sub RestoreBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RestoreBtn.Click
        If Not IO.File.Exists(BackupPath.Text) Then
            BackupPath.Focus()
            Exit Sub
        End If
        Dim M As New MouseCursor(Me, Nothing)
        Dim Restored As Boolean = New BelroroRestore(Cnn).Restore(BackupPath.Text)
        M.Release()
        If Restored Then
            MyMsgBox(My.Resources.SuccecfulAction)
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub
End Class
