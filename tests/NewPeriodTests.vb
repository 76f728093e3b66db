''' <summary>
''' The new period's database (NewDatabaseForm), from the main window's picture.
''' </summary>
Public Class NewPeriodTests
    ''' <summary>
    ''' A current database whose folder holds the empty database files and the DataTransfer
    ''' scripts; returns the folder.
    ''' </summary>
    Private Shared Function PeriodFolder(ByRef Current As MyConnection) As String
        ' The empty database file, its log and DataTransfer/1.sql are written beside the current
        ' database's own data file. Assigning PeriodFolder first lets the later lines build on the
        ' function's own return value.
        Dim FileName As String = Nothing
        Current = NewDatabase(FileName)
        SaveDefault(Current)
        PeriodFolder = Path.GetDirectoryName(FileName) & "/"
        File.WriteAllText(PeriodFolder & "emptydata.mdf", "<NewDataSet />")
        File.WriteAllText(PeriodFolder & "emptydata_log.ldf", "")
        Directory.CreateDirectory(PeriodFolder & "DataTransfer")
        File.WriteAllText(PeriodFolder & "DataTransfer/1.sql", "print 'transfer'")
    End Function

    <Fact>
    Public Sub NewPeriodIsAttachedFilledRunAndMadeTheDefault()
        Dim Current As MyConnection = Nothing
        Dim Folder As String = PeriodFolder(Current)
        Dim Backup As String = Folder & "last.hbk.bak"
        ' The backup uses the same XML as a data file, with one batch that should reach the new
        ' period first.
        WriteDatabaseFile(Backup, "print 'last period'")
        Dim Name As String = "p" & Guid.NewGuid.ToString("N").Substring(0, 10)
        Dim Period As NewDatabaseForm = Nothing
        Using Main As New MainForm, D As New Dialogs(Sub(F, Text)
                                                         If TypeOf F Is NewDatabaseForm Then
                                                             Dim N As NewDatabaseForm = CType(F, NewDatabaseForm)
                                                             Period = N
                                                             ' The name is padded with spaces; CurrentCNN's
                                                             ' DatabaseName must equal the bare Name afterwards,
                                                             ' so the form trims it.
                                                             N.DatabaseNameBox.Text = " " & Name & " "
                                                             N.BackupPath.Text = Backup
                                                             Raise(N.OkBtn)
                                                         Else
                                                             Dialogs.Answer(F, DialogResult.OK)
                                                         End If
                                                     End Sub)
            Raise(Main.NewPeriodIMG)
            ' After OK the form must be disposed, the last message must be the success text, and
            ' the main window must have switched to the new database.
            Assert.True(Period.IsDisposed)
            Assert.Equal(Texts.SuccecfulAction, D.Shown.Last)
            Assert.Equal(Name, Main.CurrentCNN.DatabaseName)
        End Using
        ' The new file goes in the same folder as mehrdata_ plus the name plus .mdf. Its batches
        ' show the backup's content came first, then the DataTransfer script ran.
        Assert.Equal({"print 'last period'", "print 'transfer'"}, Batches(Folder & "mehrdata_" & Name & ".mdf"))
        ' The second local setting line must hold the previous connection's display string after
        ' the cnnstring01 prefix, so the old connection is kept in the settings while the new one
        ' becomes the default.
        Assert.Equal("0*/cnnstring01/*" & Current.CnnStringDisplay, MySetting.GetAllLocalSettingLines()(1))
    End Sub

    <Fact>
    Public Sub NewPeriodStopsOnAMissingBackupAndOnAnExistingName()
        Dim Current As MyConnection = Nothing
        Dim Folder As String = PeriodFolder(Current)
        ' A file already named as the "taken" database would be named, to trip the existing-name
        ' check.
        File.WriteAllText(Folder & "mehrdata_taken.mdf", "<NewDataSet />")
        Dim Focused As New List(Of String)
        Dim Result As Boolean
        Dim Period As NewDatabaseForm = Nothing
        Using Main As New MainForm, D As New Dialogs(Sub(F, Text)
                                                         If TypeOf F Is NewDatabaseForm Then
                                                             Dim N As NewDatabaseForm = CType(F, NewDatabaseForm)
                                                             Period = N
                                                             N.DatabaseNameBox.Text = "taken"
                                                             N.BackupPath.Text = Folder & "missing.hbk.bak"
                                                             ' The first OK, with a missing backup, must move
                                                             ' focus to BackupPath. The second uses a backup that
                                                             ' exists, so the name check is reached, and focus
                                                             ' moves to DatabaseNameBox with the existing-file
                                                             ' message.
                                                             Raise(N.OkBtn)
                                                             Focused.Add(N.ActiveControl.Name)
                                                             N.BackupPath.Text = Folder & "emptydata.mdf"
                                                             Raise(N.OkBtn)
                                                             Focused.Add(N.ActiveControl.Name)
                                                             N.DialogResult = DialogResult.Cancel
                                                         Else
                                                             Dialogs.Answer(F, DialogResult.OK)
                                                         End If
                                                     End Sub)
            ' Called directly, CustomShow returns False when the form is cancelled. The saved
            ' default must still be the current database.
            Result = New NewDatabaseForm().CustomShow(Main.CurrentCNN, Main)
            Assert.True(Period.IsDisposed)
            Assert.Equal(Texts.EXCFileWithThisDatabaseNameExist, D.Shown.Last)
        End Using
        Assert.False(Result)
        Assert.Equal({"BackupPath", "DatabaseNameBox"}, Focused)
        Assert.Equal(Current.DatabaseName, BelroroSqlSetting.GetDefaultConnection(False).DatabaseName)
    End Sub
End Class
