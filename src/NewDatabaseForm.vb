' Creates a new database beside the current connection's data file and fills it from a chosen
' backup. CustomShow opens a fresh dialog seeded from an existing connection. The OK handler
' checks the input, then runs a fixed sequence: it copies an empty database file pair under the
' new name and attaches it, restores the backup into it, applies update scripts from a
' DataTransfer folder, and saves the new connection as the first connection-string setting. Any
' step can throw to stop the sequence, and the dialog reports success only after the last step.
Imports PelvaVel.MySqlServer
Imports PelvaVel.MyObjects
Imports System.IO

Public Class NewDatabaseForm

    ''' <summary>
    ''' Starts as the connection given to CustomShow and is replaced by the new database's
    ''' connection once the restore succeeds, so the later steps act on the new database.
    ''' </summary>
    Private CurrentCnn As MyConnection
    ''' <summary>
    ''' Folder of the current database's physical file, kept with a trailing backslash so file names
    ''' can be appended directly.
    ''' </summary>
    Private CurrentDataPath As String

    ''' <summary>
    ''' Works on a new instance, not on this one. It returns True only when that dialog ends with
    ''' OK, which the OK handler sets after every step has succeeded. The instance is disposed
    ''' whether or not an error occurred.
    ''' </summary>
    Public Function CustomShow(ByVal Cnn As MyConnection, ByVal OwnerForm As Form) As Boolean
        Dim NewDatabase As New NewDatabaseForm
        Try

            NewDatabase.CurrentCnn = Cnn
            NewDatabase.CurrentDataPath = System.IO.Path.GetDirectoryName(Cnn.PhyisicalName)
            If Not NewDatabase.CurrentDataPath.EndsWith("\") Then NewDatabase.CurrentDataPath &= "\"
            NewDatabase.OldDatabaseNameBox.EditValue = Cnn.DatabaseName
            NewDatabase.ServerNameBox.EditValue = Cnn.ServerName
            NewDatabase.BackupPath.EditValue = MySetting.RegGetSetting("BackUpPath", "c:\")

            NewDatabase.ShowDialog(OwnerForm)
            Return NewDatabase.DialogResult = Windows.Forms.DialogResult.OK

        Catch ex As Exception
            MyErrorMsgBox(ex)
            NewDatabase.Close()
            Return False
        Finally
            NewDatabase.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' A failed check only moves focus and returns, so the dialog stays open. The steps must run in
    ''' this order: the restore needs the attached database, and the scripts and the saved
    ''' connection need the restored data.
    ''' </summary>
    Private Sub OkBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkBtn.Click

        Dim MouseCur As New MouseCursor

        Try
            'بررسی درستی و آماده بودن اطلاعات ورودی
            If Not System.IO.File.Exists(BackupPath.EditValue) Then
                BackupPath.Focus()
                Exit Sub
            End If
            If DatabaseNameBox.EditValue Is Nothing OrElse DatabaseNameBox.EditValue.ToString.Trim = "" Then
                DatabaseNameBox.Focus()
                Exit Sub
            End If
            DatabaseNameBox.EditValue = DatabaseNameBox.EditValue.ToString.Trim

            AttachNewDataBase() 'کپی کردن فایلهای دیتابیس و اتچ نمودن دیتابیس خالی
            Dim NewCnn As New MyConnection(CurrentCnn.ComputerName, CurrentCnn.ServerName, DatabaseNameBox.EditValue, 60, True, True, True, 1000, 0)
            Dim rs As New BelroroRestore(NewCnn)
            ' If Restore reports failure, the handler stops without closing the dialog.
            If Not rs.Restore(BackupPath.EditValue) Then Exit Sub 'ریستور بک اپ موقت بر روی دیتابیس خالی
            CurrentCnn = NewCnn
            RunScripts() 'اعمال تغییرات توسعه دیتابیس
            MakeDefCnn()
            MyMsgBox(My.Resources.SuccecfulAction)
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()

        Catch ex As Exception
            MyErrorMsgBox(ex)
        Finally
            MouseCur.Release()
        End Try
    End Sub


    ''' <summary>
    ''' Keeps asking for a folder until an existing one is picked. Cancelling throws
    ''' UserCanceledException and a failed update throws NullException, and either one ends the OK
    ''' handler's sequence.
    ''' </summary>
    Private Sub RunScripts()
        Dim DataTransferDir As String = CurrentDataPath & "DataTransfer\"
        While Not System.IO.Directory.Exists(DataTransferDir)
            FolderBrowserDialog1.Description = Me.Text
            If FolderBrowserDialog1.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                DataTransferDir = FolderBrowserDialog1.SelectedPath
            Else
                Throw New UserCanceledException
            End If
        End While

        'اعمال تغییرات توسعه دیتابیس
        Dim UpdateDatabase As New SQLDataBaseUpdate(CurrentCnn, DataTransferDir)
        If Not UpdateDatabase.Update Then
            Throw New NullException
        End If

    End Sub

    ''' <summary>
    ''' Finds the empty database pair, asking the user whenever either file is missing. It refuses a
    ''' name whose files already exist, then copies the pair under the new name and attaches the
    ''' copy.
    ''' </summary>
    Private Sub AttachNewDataBase()

        Dim EmptyDBFile As String = CurrentDataPath & "emptydata.mdf"
        Dim EmptyDBLogFile As String = CurrentDataPath & "emptydata_log.ldf"

        While Not (System.IO.File.Exists(EmptyDBFile) And System.IO.File.Exists(EmptyDBLogFile))
            MyMsgBox(My.Resources.EXCEmptyFileNotFound)
            OpenFileDialog1.Filter = "Sql database file (*.mdf)|*.mdf"
            OpenFileDialog1.DefaultExt = "mdf"
            OpenFileDialog1.CheckFileExists = True
            OpenFileDialog1.Title = Me.Text
            OpenFileDialog1.FileName = Nothing
            If OpenFileDialog1.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                EmptyDBFile = OpenFileDialog1.FileName
                ' The log file name is derived from the chosen data file, for example
                ' D:\db\empty.mdf gives D:\db\empty_log.ldf. The loop checks again that both files
                ' exist.
                EmptyDBLogFile = EmptyDBFile.Remove(EmptyDBFile.Length - 4, 4) & "_log.ldf"
            Else
                Throw New UserCanceledException
            End If
        End While


        ' If either target file already exists, nothing is copied. The throw ends OkBtn_Click
        ' before anything is attached.
        If IO.File.Exists(CurrentDataPath & "mehrdata_" & DatabaseNameBox.EditValue & ".mdf") _
                Or IO.File.Exists(CurrentDataPath & "mehrdata_" & DatabaseNameBox.EditValue & "_log.ldf") Then
            MyErrorMsgBox(My.Resources.EXCFileWithThisDatabaseNameExist)
            DatabaseNameBox.Focus()
            Throw New NullException
        End If


        IO.File.Copy(EmptyDBFile, CurrentDataPath & "mehrdata_" & DatabaseNameBox.EditValue & ".mdf")
        IO.File.Copy(EmptyDBLogFile, CurrentDataPath & "mehrdata_" & DatabaseNameBox.EditValue & "_log.ldf")

        BelroroSqlSetting.AttachDB( _
                    CurrentCnn.ServerName, _
                    DatabaseNameBox.EditValue, _
                    CurrentDataPath & "mehrdata_" & DatabaseNameBox.EditValue & ".mdf")

    End Sub

    ''' <summary>
    ''' Rebuilds the connection-string lines of the local settings so the new database comes first.
    ''' A failed connectivity test leaves the settings unchanged. Errors are shown here rather than
    ''' thrown, so they do not stop the success message in OkBtn_Click.
    ''' </summary>
    Sub MakeDefCnn()

        Try


            Dim NewCnn As New MyConnection( _
                    CurrentCnn.ComputerName, _
                    CurrentCnn.ServerName, _
                    DatabaseNameBox.EditValue, _
                    CurrentCnn.ConnectionTimeOut, False, False, False, 30, 0)

            If Not NewCnn.TestConectivity = MyConnection.ConectionConectivityEnum.Valid Then
                MyErrorMsgBox(My.Resources.EXCNewConnectionHasProblem)
                Exit Sub
            End If


            Dim NewCnnStr As String = NewCnn.CnnStringDisplay
            Dim AllLines() As String = MySetting.GetAllLocalSettingLines()

            Dim Lines As New Collection
            ' The new string is added first so that it gets index 00.
            Lines.Add(NewCnnStr)
            Dim LCnnStr As String
            For Each LCnnStr In AllLines
                If LCnnStr.ToLower.StartsWith("0*/cnnstring") Then
                    ' Strips the whole prefix, which is 16 characters and assumes a two-digit
                    ' index. The rest is kept as it was written.
                    Lines.Add(LCnnStr.Remove(0, "0*/cnnstring00/*".Length))
                End If
            Next
            ' Moves every non-connection line forward in its original order. For example, with 5
            ' lines of which 2 are connection entries, the 3 kept lines land at 0 to 2 and the
            ' array is cut to 3.
            Dim NewSettingLines(AllLines.Length - 1) As String
            Dim DeletedLines As Integer
            For i As Integer = 0 To AllLines.Length - 1
                If Not AllLines(i).ToLower.StartsWith("0*/cnnstring") Then
                    NewSettingLines(i - DeletedLines) = AllLines(i)
                Else
                    DeletedLines += 1
                End If
            Next
            Array.Resize(NewSettingLines, NewSettingLines.Length - DeletedLines)
            Dim k As Integer = NewSettingLines.Length
            ' Appends room for every collected string. With 2 old entries plus the new one,
            ' indexes 00, 01 and 02 are written, with the new connection at 00.
            Array.Resize(NewSettingLines, NewSettingLines.Length + Lines.Count)
            For j As Integer = 0 To Lines.Count - 1
                ' Lines(j + 1) allows for the Collection being 1-based, and Format pads the index
                ' to two digits.
                NewSettingLines(k) = "0*/cnnstring" & Format(j, "00") & "/*" & Lines(j + 1)
                k += 1
            Next
            MySetting.SaveAllLocalSettingLines(NewSettingLines)
        Catch ex As Exception
            MyErrorMsgBox(ex)
        End Try


    End Sub

    ''' <summary>
    ''' Opens the picker in the folder of the typed path, if there is one, and lists only .hbk.bak
    ''' files. The path is replaced only when the user confirms a file.
    ''' </summary>
    Private Sub BackupPath_ButtonClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles BackupPath.ButtonClick
        Try
            If BackupPath.Text <> "" Then
                OpenFileDialog1.InitialDirectory = IO.Path.GetDirectoryName(BackupPath.Text)
            End If

            OpenFileDialog1.Filter = "Bakup file (*.hbk.bak)|*.hbk.bak"
            OpenFileDialog1.DefaultExt = "hbk.bak"
            OpenFileDialog1.CheckFileExists = True
            OpenFileDialog1.Title = Me.Text
            If OpenFileDialog1.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                BackupPath.Text = OpenFileDialog1.FileName
            End If
        Catch ex As Exception
            MyErrorMsgBox(ex)
            Exit Sub
        End Try
    End Sub

    Private Sub BackupPath_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BackupPath.EditValueChanged

    End Sub
End Class
