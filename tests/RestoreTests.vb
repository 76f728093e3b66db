''' <summary>
''' Restoring a backup: RestoreOptionFrm, RestoreForm, BelroroRestore and the /restore switch.
''' </summary>
Public Class RestoreTests
    Private Shared Function Backup() As String
        Backup = NewFolder() & "last.hbk.bak"
        WriteDatabaseFile(Backup, "print 'from the backup'")
    End Function

    ''' <summary>
    ''' Restores through the restore picture's window, on the given tab.
    ''' </summary>
    Private Shared Function RestoreThroughTheWindow(ByVal Current As MyConnection, ByVal Advanced As String) As List(Of String)
        ' The backup is written before SaveDefault, so the default connection that MainForm loads
        ' is Current, and the basic tab restores into that database.
        Dim File As String = Backup()
        SaveDefault(Current)
        ' The handler runs once for each dialog that opens. The option window chooses the tab and
        ' starts the restore, RestoreForm gets the backup path, and any other dialog, such as a
        ' message box, is answered OK.
        Using Main As New MainForm, D As New Dialogs(Sub(F, Text)
                                   If TypeOf F Is RestoreOptionFrm Then
                                       Dim O As RestoreOptionFrm = CType(F, RestoreOptionFrm)
                                       If Advanced IsNot Nothing Then
                                           O.RestoreTab.SelectedTab = O.AdvTab
                                           O.RestoreDatabaseTxt.Text = Advanced
                                       End If
                                       ' Clicking restore here opens RestoreForm, which the next
                                       ' branch handles. Setting Cancel afterwards closes the
                                       ' option window so that the click on the picture can
                                       ' return.
                                       Raise(O.RestoreBtn)
                                       O.DialogResult = DialogResult.Cancel
                                   ElseIf TypeOf F Is RestoreForm Then
                                       Dim R As RestoreForm = CType(F, RestoreForm)
                                       R.BackupPath.Text = File
                                       Raise(R.RestoreBtn)
                                   Else
                                       Dialogs.Answer(F, DialogResult.OK)
                                   End If
                               End Sub)
            Raise(Main.RestoreIMG)
            ' Shown holds the texts of the dialogs in the order they appeared, so callers can
            ' check the final message.
            Return D.Shown
        End Using
    End Function

    <Fact>
    Public Sub BasicTabRestoresIntoTheCurrentDatabase()
        Dim FileName As String = Nothing
        Dim Cnn As MyConnection = NewDatabase(FileName)
        ' Passing Nothing leaves the basic tab selected, so the restore goes into the current
        ' database.
        Dim Shown As List(Of String) = RestoreThroughTheWindow(Cnn, Nothing)
        ' The database must now hold exactly the one batch written by Backup, so the two strings
        ' have to stay equal.
        Assert.Equal({"print 'from the backup'"}, Batches(FileName))
        Assert.Equal(Texts.SuccecfulAction, Shown.Last)
    End Sub

    <Fact>
    Public Sub AdvancedTabRestoresIntoTheChosenDatabase()
        Dim CurrentFile As String = Nothing, ChosenFile As String = Nothing
        Dim Current As MyConnection = NewDatabase(CurrentFile)
        Dim Chosen As MyConnection = NewDatabase(ChosenFile)
        ' Passing the chosen database's name switches to the advanced tab and enters that name as
        ' the restore target.
        RestoreThroughTheWindow(Current, Chosen.DatabaseName)
        ' The current database stays empty, which shows the restore went only into the chosen one.
        Assert.Empty(Batches(CurrentFile))
        Assert.Equal({"print 'from the backup'"}, Batches(ChosenFile))
    End Sub

    <Fact>
    Public Sub RestoreSwitchAsksAndRestoresOnYesOnly()
        Dim FileName As String = Nothing
        SaveDefault(NewDatabase(FileName))
        Dim File As String = Backup()
        Using F As New MainForm
            ' Answering No to the confirmation must leave the database untouched, which the next
            ' assertion checks.
            Using New Dialogs(Sub(Box, Text) Dialogs.Answer(Box, DialogResult.No))
                F.DoCommand("restore", File)
            End Using
            Assert.Empty(Batches(FileName))
            ' With no handler the restore still goes ahead, and the shown texts must be exactly
            ' the question followed by the success message.
            Using D As New Dialogs
                F.DoCommand("restore", File)
                Assert.Equal({Texts.RestoreAsk, Texts.SuccecfulAction}, D.Shown)
            End Using
        End Using
        Assert.Equal({"print 'from the backup'"}, Batches(FileName))
    End Sub

    <Fact>
    Public Sub RestoreSwitchWithoutAFileOpensTheRestoreWindow()
        Dim Cnn As MyConnection = NewDatabase()
        SaveDefault(Cnn)
        Dim Database As String = Nothing
        Using F As New MainForm, D As New Dialogs(Sub(Box, Text)
                                                 Database = CType(Box, RestoreForm).DatabaseNameBox.Text
                                                 Box.DialogResult = DialogResult.Cancel
                                             End Sub)
            ' Calling the switch without a file opens RestoreForm. The handler reads the prefilled
            ' database name and cancels, and that name must match the default connection's
            ' database.
            F.DoCommand("restore")
        End Using
        Assert.Equal(Cnn.DatabaseName, Database)
    End Sub

    <Fact>
    Public Sub AMissingBackupShowsTheServersErrorAndRestoresNothing()
        Dim FileName As String = Nothing
        Dim Cnn As MyConnection = NewDatabase(FileName)
        Using D As New Dialogs
            ' The path does not exist, so Restore returns False and shows one dialog carrying the
            ' server's error text; the database must stay empty.
            Assert.False(New BelroroRestore(Cnn).Restore("/nonexistent/last.hbk.bak"))
            Assert.Contains("Cannot open backup device", D.Shown.Single)
        End Using
        Assert.Empty(Batches(FileName))
    End Sub
End Class
