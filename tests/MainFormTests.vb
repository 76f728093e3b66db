''' <summary>
''' The main window's pictures and the command line as MainForm reads it.
''' </summary>
Public Class MainFormTests
    <Fact>
    Public Sub StartShowsTheMainWindowWithTheSavedDefaultConnection()
        ' NewDatabase attaches the file and adds the program's user, so the saved default is a
        ' working SQL-login connection.
        Dim Cnn As MyConnection = NewDatabase()
        SaveDefault(Cnn)
        Using F As New MainForm
            F.Show()
            Assert.True(F.Visible)
            Assert.Equal(Cnn.DatabaseName, F.CurrentCNN.DatabaseName)
            ' The server name may come back in another case, so it is compared ignoring case.
            Assert.Equal(Server, F.CurrentCNN.ServerName, ignoreCase:=True)
            ' Same checks identity, not equal values: the form and CustomCommand must share one
            ' connection object.
            Assert.Same(F.CurrentCNN, CustomCommand.R_DefaultConnection)
        End Using
    End Sub

    <Fact>
    Public Sub CommandLineSplitsIntoSwitchesRunInOrder()
        Dim FileName As String = Nothing
        SaveDefault(NewDatabase(FileName))
        ' Each folder holds an a.sql with different text. The batch order proves that /update ran
        ' before /uploadfiles, matching their order on the line. CommandPath gives the lowercase,
        ' backslash form the command line uses.
        Dim First As String = NewFolder(), Second As String = NewFolder()
        File.WriteAllText(First & "a.sql", "print 'first'")
        File.WriteAllText(Second & "a.sql", "print 'second'")
        Using F As New MainForm
            CallPrivate(F, "InitializeProgram", " /update=" & CommandPath(First) & " /uploadfiles=" & CommandPath(Second))
        End Using
        Assert.Equal({"print 'first'", "print 'second'"}, Batches(FileName))
    End Sub

    <Fact>
    Public Sub HelpBoxComesFirstThenTheOtherSwitches()
        Dim FileName As String = Nothing
        SaveDefault(NewDatabase(FileName))
        Dim Folder As String = NewFolder()
        File.WriteAllText(Folder & "a.sql", "print 'after help'")
        ' The handler runs while the help box is open and asserts that no batch was written yet,
        ' so /? must be shown and closed before /update runs. A failed assertion here fails the
        ' test at Dispose.
        Using F As New MainForm, D As New Dialogs(Sub(Box, Text)
                                                       Assert.Empty(Batches(FileName))
                                                       Dialogs.Answer(Box, DialogResult.OK)
                                                   End Sub)
            CallPrivate(F, "InitializeProgram", " /? /update=" & CommandPath(Folder))
            ' Single also requires the help box to be the only dialog shown.
            Assert.Contains("sqlserver=<Name of sql server instance", D.Shown.Single)
        End Using
        Assert.Equal({"print 'after help'"}, Batches(FileName))
    End Sub

    <Fact>
    Public Sub SqlServerSwitchesAttachTheDataFileAndSaveTheDefault()
        Dim Name As String = Nothing
        Dim FileName As String = NewDataFile(Name)
        Using F As New MainForm
            ' Only a data file and name are given; afterwards the file must be attached under
            ' Name, used by the form and saved as the default, which is checked after the form is
            ' gone.
            CallPrivate(F, "InitializeProgram", " /sqlserver=.\belroro /catalogname=" & Name & " /datapath=" & CommandPath(FileName))
            Assert.Equal(Name, F.CurrentCNN.DatabaseName)
        End Using
        Dim Databases As New ComboBox
        SqlEnginesInfo.FillDatabases("", Server, Databases, True)
        Assert.Contains(Name, Databases.Items.Cast(Of String))
        Assert.Equal(Name, BelroroSqlSetting.GetDefaultConnection(False).DatabaseName)
    End Sub

    <Fact>
    Public Sub TestPictureTellsAValidConnectionFromABadOne()
        SaveDefault(NewDatabase())
        Using F As New MainForm, D As New Dialogs
            ' The first click uses a working default. The default is then replaced by a connection
            ' to a database that is not attached, and CurrentCNN is reloaded from it. The two
            ' messages must appear in that order.
            Raise(F.TestPic)
            SaveDefault(New MyConnection(".", Server, "nosuchdatabase", 5, False, False, False, 30, 0))
            F.CurrentCNN = BelroroSqlSetting.GetDefaultConnection(False)
            Raise(F.TestPic)
            Assert.Equal({Texts.CnnTestSuccess, Texts.NoValidCnnSelectCnnStr}, D.Shown)
        End Using
    End Sub

    <Fact>
    Public Sub LoginSwitchMakesTheProgramsUserAndThePictureMakesItAgain()
        Dim Name As String = Nothing
        Dim FileName As String = NewDataFile(Name)
        ' Attached directly, without MakeDatabaseUser as NewDatabase does, so the SQL-login
        ' connection fails until the "login" command makes the program's user.
        BelroroSqlSetting.AttachDB(Server, Name, FileName)
        Dim Cnn As New MyConnection(".", Server, Name, 5, False, False, False, 30, 0)
        SaveDefault(Cnn)
        Assert.Equal(MyConnection.ConectionConectivityEnum.NotConected, Cnn.TestConectivity)
        Using F As New MainForm, D As New Dialogs
            F.DoCommand("login")
            Assert.Equal(MyConnection.ConectionConectivityEnum.Valid, Cnn.TestConectivity)
            ' The picture makes the user again on a database that already has it. Both runs report
            ' success, and the Users table still ends with a single db_owner row.
            Raise(F.BelroroUserLoginPic)
            Assert.Equal({Texts.SuccecfulAction, Texts.SuccecfulAction}, D.Shown)
        End Using
        Assert.Equal("db_owner", Rows(FileName, "Users").Single()("Roles"))
    End Sub

    ''' <summary>
    ''' The program itself, started with a switch, keeps the setting in the database and ends.
    ''' </summary>
    <Fact>
    Public Sub MiladiDateSwitchStoresTheSettingInTheDatabase()
        Dim FileName As String = Nothing
        SaveDefault(NewDatabase(FileName))
        ' Runs the built program under mono in its own process from the test's output folder,
        ' killing it after 60 seconds. The setting is then read straight from the database file.
        Dim Program As Process = Process.Start(New ProcessStartInfo("mono", "PelvaVel.exe /miladidate=true") With {.UseShellExecute = False, .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory})
        If Not Program.WaitForExit(60000) Then Program.Kill()
        Dim Setting As DataRow = Rows(FileName, "StyleSetting").Single
        Assert.Equal("Style.miladidate", Setting("Name"))
        Assert.Equal("true", Setting("Value"))
    End Sub
End Class
