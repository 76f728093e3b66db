Imports System.Data.SqlClient
Imports PelvaVel.MySqlServer

''' <summary>
''' The program's connection settings and the server work done as the Windows user: attaching,
''' detaching, and the program's login and database user.
''' </summary>
Module BelroroSqlSetting
    Private Const DefaultCnnKey As String = "0*/cnnstring00/*"

    ''' <summary>
    ''' The program's SQL login, "User ID=...;Password=...", from the program's settings.
    ''' </summary>
    Public Function mehruserpass() As String
        Return My.Settings.MehrUserPass
    End Function

    ''' <summary>
    ''' The default connection (the recent list's cnnstring00), or Nothing when none is saved.
    ''' </summary>
    Public Function GetDefaultConnection(ByVal ConnectWithUser As Boolean) As MyConnection
        For Each Line As String In MySetting.GetAllLocalSettingLines
            If Line.ToLower.StartsWith(DefaultCnnKey) Then Return New MyConnection(Line.Substring(DefaultCnnKey.Length), ConnectWithUser, False, False, 30, 0)
        Next
        Return Nothing
    End Function

    Public Sub SaveAsDefaultCnnString(ByVal CnnString As String)
        Dim Lines As List(Of String) = MySetting.GetAllLocalSettingLines.Where(Function(L) Not L.ToLower.StartsWith(DefaultCnnKey)).ToList
        Lines.Insert(0, DefaultCnnKey & CnnString)
        MySetting.SaveAllLocalSettingLines(Lines.ToArray)
    End Sub

    ''' <summary>
    ''' Makes the program's login on Cnn's server and its user, a db_owner, in Cnn's database;
    ''' what already exists is kept.
    ''' </summary>
    Public Sub MakeDatabaseUser(ByVal Cnn As MyConnection)
        Try
            Dim Login As New SqlConnectionStringBuilder(mehruserpass())
            Dim Master As New MyConnection(Cnn.ComputerName, Cnn.ServerName, "master", Cnn.ConnectionTimeOut, True, True, False, 30, 0)
            Dim Database As New MyConnection(Cnn.ComputerName, Cnn.ServerName, Cnn.DatabaseName, Cnn.ConnectionTimeOut, True, True, False, 30, 0)
            ' 15025: the login exists; 15023: the user exists.
            RunProcedure(Master, "sp_addlogin", 15025, "@loginame", Login.UserID, "@passwd", Login.Password, "@defdb", Cnn.DatabaseName)
            RunProcedure(Database, "sp_grantdbaccess", 15023, "@loginame", Login.UserID)
            RunProcedure(Database, "sp_addrolemember", 0, "@rolename", "db_owner", "@membername", Login.UserID)
            MyMsgBox(My.Resources.SuccecfulAction)
        Catch ex As Exception
            MyErrorMsgBox(ex, "", False)
        End Try
    End Sub

    Private Sub RunProcedure(ByVal Cnn As MyConnection, ByVal Name As String, ByVal ErrorToIgnore As Integer, ByVal ParamArray NamesAndValues() As Object)
        Dim Cm As New CustomCommand(Name, Cnn, CommandType.StoredProcedure, Nothing, False, True, 0)
        Cm.Parameters(NamesAndValues)
        Try
            Cm.Execute(False)
        Catch ex As SqlException When ex.Number = ErrorToIgnore
            Cm.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Attaches the data file on this computer's instance ServerName; errors are thrown.
    ''' </summary>
    Public Sub AttachDB(ByVal ServerName As String, ByVal DatabaseName As String, ByVal DataPath As String)
        RunProcedure(New MyConnection("", ServerName, "master", 30, True, True, False, 30, 0), "sp_attach_db", -1, "@dbname", DatabaseName, "@filename1", DataPath)
    End Sub

    ''' <summary>
    ''' Attaches like AttachDB and shows any error; True when the database was attached.
    ''' </summary>
    Public Function AttachDataBastToBelroro(ByVal ServerName As String, ByVal DatabaseName As String, ByVal DataPath As String) As Boolean
        Try
            AttachDB(ServerName, DatabaseName, DataPath)
            Return True
        Catch ex As Exception
            MyErrorMsgBox(ex, "", False)
            Return False
        End Try
    End Function

    Public Sub DetachDB(ByVal ServerName As String, ByVal DatabaseName As String)
        RunProcedure(New MyConnection("", ServerName, "master", 30, True, True, False, 30, 0), "sp_detach_db", -1, "@dbname", DatabaseName)
    End Sub
End Module
