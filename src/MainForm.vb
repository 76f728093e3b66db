' Serves as the main window and as the command-line entry point for preparing a SQL Server
' database. The constructor loads the saved default connection into CurrentCNN, and its setter
' also makes that connection CustomCommand's default. CheckEnviorment then looks for slash
' switches. If any exist, it runs them through InitializeProgram and DoCommand and ends the
' process before the form appears. Without switches, Load sets the shared library values, and the
' image click handlers open dialogs against CurrentCNN, with ValidConnection guarding the actions
' that need a working connection.
Imports PelvaVel.MySqlServer
Imports PelvaVel.MyMsg
Imports System.IO
Imports System.Reflection.Assembly

Friend Class MainForm

    ''' <summary>
    ''' Backing field, assigned only inside the CurrentCNN setter, so it always matches
    ''' CustomCommand.R_DefaultConnection.
    ''' </summary>
    Private _Cnn As MyConnection
    Public Property CurrentCNN() As MyConnection
        Get
            Return _Cnn
        End Get
        Set(ByVal Value As MyConnection)
            _Cnn = Value
            ' Every assignment to CurrentCNN (constructor, command line, server selection, new
            ' period) passes through here, so both references stay in step.
            MySqlServer.CustomCommand.R_DefaultConnection = _Cnn
        End Set
    End Property

    Private Sub InitializeDllVariables()
        ' This runs from Load, and from CheckEnviorment for unattended mode, where the
        ' constructor ends the process before Load fires.
        PelvaVel.MySqlServer.MyConnection.R_ConnectionUserPass = BelroroSqlSetting.mehruserpass()
        MyMsg.R_DefaultTitle = My.Resources.DefaultTitle
        MySqlServer.CustomCommand.R_QueryTimeOut = 100
    End Sub

    Private Sub RestoreIMG_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RestoreIMG.Click
        RestoreOptionFrm.CustomShow(CurrentCNN)
    End Sub

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Loaded before CheckEnviorment so the form has a connection when no switches are given;
        ' in unattended mode InitializeProgram may save a new default and reload it.
        CurrentCNN = BelroroSqlSetting.GetDefaultConnection(False)
        Call CheckEnviorment()

    End Sub

    Private Sub CheckEnviorment()
        ' Any slash after the program's own path switches to unattended mode. After processing,
        ' End stops the process, so the form is never shown.
        Dim S As String = Mid(System.Environment.CommandLine, Len(System.Environment.GetCommandLineArgs()(0)) + 1)
        If S.Contains("/") = False Then Return
        InitializeDllVariables()
        Call InitializeProgram(S)
        End
    End Sub

    ''' <summary>
    ''' Runs one switch: Key is the lowercased text before '=', Param the text after it or Nothing.
    ''' Keys with no case here, such as sqlserver, catalogname and datapath, do nothing. The layout
    ''' and filter cases pass three flags to GridLayout: add variants set the first, addnew variants
    ''' the second, replace variants the third.
    ''' </summary>
    Public Sub DoCommand(ByVal Key As String, Optional ByVal Param As String = Nothing)

        Select Case Key

            Case "miladidate"
                ' Param is saved as given, so a bare /miladidate saves Nothing.
                MySetting.SqlSaveSetting("Style.miladidate", Param, MySetting.SettingType.Style)

            Case "login"
                Try
                    ' Reads the saved default connection rather than CurrentCNN.
                    Dim Cnn As MyConnection = BelroroSqlSetting.GetDefaultConnection(False)
                    Cnn.SuspendUser = True
                    If Cnn.TestConectivity() = MyConnection.ConectionConectivityEnum.Valid Then
                        If Cnn Is Nothing Then Exit Sub
                        BelroroSqlSetting.MakeDatabaseUser(Cnn)
                    Else
                        MyErrorMsgBox(My.Resources.CnnTestNotSuccess, Nothing)
                    End If

                Catch ex As Exception
                    ' The error is reported and DoCommand returns normally, so InitializeProgram
                    ' goes on with the remaining switches.
                    MyErrorMsgBox(ex, "", False)
                End Try

            Case "restore"
                Dim Cnn As MyConnection = BelroroSqlSetting.GetDefaultConnection(False)
                If Cnn.TestConectivity() = MyConnection.ConectionConectivityEnum.Valid Then
                    ' With a backup path the user must confirm, with No as the default button,
                    ' before the restore starts; without a path the restore form opens with the
                    ' connection only.
                    If Not Param Is Nothing Then
                        If MyMsgBox(My.Resources.RestoreAsk, MsgBoxStyle.Critical Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "", Nothing) = MsgBoxResult.Yes Then
                            MouseCursor.MouseWait(Nothing)
                            RestoreForm.CustomShow(Cnn, Param)
                        End If
                    Else
                        RestoreForm.CustomShow(Cnn)
                    End If
                Else
                    MyMsgBox(My.Resources.CnnTestNotSuccess, MsgBoxStyle.OkOnly, "", Nothing)
                End If
            Case "update"
                ' No Try block surrounds this case, so exceptions from the update leave DoCommand.
                If Not Param Is Nothing Then
                    CurrentCNN.SuspendUser = True
                    Dim RU As New SQLDataBaseUpdate(CurrentCNN, Param)
                    RU.Update()
                End If

            Case "replacelayouts"
                ' SuspendUser is set even when Param is Nothing and nothing else runs.
                CurrentCNN.SuspendUser = True
                Try
                    If Not Param Is Nothing Then
                        PackageUpdatesform.GridLayout.UpdateGridLays(Param, CurrentCNN, False, False, True)
                    End If
                Catch ex As Exception
                    MyErrorMsgBox(ex, "", False)
                End Try

            Case "replaceprintlayouts"
                CurrentCNN.SuspendUser = True
                Try
                    If Not Param Is Nothing Then
                        PackageUpdatesform.GridLayout.UpdatePrintLays(Param, CurrentCNN, False, False, True)
                    End If
                Catch ex As Exception
                    MyErrorMsgBox(ex, "", False)
                End Try

            Case "addprintlayouts"
                CurrentCNN.SuspendUser = True
                Try
                    If Not Param Is Nothing Then
                        PackageUpdatesform.GridLayout.UpdatePrintLays(Param, CurrentCNN, True, False, False)
                    End If
                Catch ex As Exception
                    MyErrorMsgBox(ex, "", False)
                End Try

            Case "addlayouts"
                CurrentCNN.SuspendUser = True
                Try
                    If Not Param Is Nothing Then
                        PackageUpdatesform.GridLayout.UpdateGridLays(Param, CurrentCNN, True, False, False)
                    End If
                Catch ex As Exception
                    MyErrorMsgBox(ex, "", False)
                End Try

            Case "addnewprintlayouts"
                CurrentCNN.SuspendUser = True
                Try
                    If Not Param Is Nothing Then
                        PackageUpdatesform.GridLayout.UpdatePrintLays(Param, CurrentCNN, False, True, False)
                    End If
                Catch ex As Exception
                    MyErrorMsgBox(ex, "", False)
                End Try

            Case "addnewlayouts"
                CurrentCNN.SuspendUser = True
                Try
                    If Not Param Is Nothing Then
                        PackageUpdatesform.GridLayout.UpdateGridLays(Param, CurrentCNN, False, True, False)
                    End If
                Catch ex As Exception
                    MyErrorMsgBox(ex, "", False)
                End Try

            Case "addfilter"
                CurrentCNN.SuspendUser = True
                Try
                    If Not Param Is Nothing Then
                        PackageUpdatesform.GridLayout.UpdateFilters(Param, CurrentCNN, True, False, False)
                    End If
                Catch ex As Exception
                    MyErrorMsgBox(ex, "", False)
                End Try

            Case "replacefilter"
                CurrentCNN.SuspendUser = True
                Try
                    If Not Param Is Nothing Then
                        PackageUpdatesform.GridLayout.UpdateFilters(Param, CurrentCNN, False, False, True)
                    End If
                Catch ex As Exception
                    MyErrorMsgBox(ex, "", False)
                End Try

            Case "package"
                CurrentCNN.SuspendUser = True
                Try
                    If Not Param Is Nothing Then
                        Dim RU As New SQLDataBaseUpdate(CurrentCNN, Param)
                        ' Layouts, print layouts and filters from the same path are applied only
                        ' when the database update returns True, all with the replace flag.
                        If RU.Update() Then
                            PackageUpdatesform.GridLayout.UpdateGridLays(Param, CurrentCNN, False, False, True)
                            PackageUpdatesform.GridLayout.UpdatePrintLays(Param, CurrentCNN, False, False, True)
                            PackageUpdatesform.GridLayout.UpdateFilters(Param, CurrentCNN, False, False, True)
                        End If
                    End If
                Catch ex As Exception
                    MyErrorMsgBox(ex, "", False)
                End Try

            Case "uploadfiles"
                CurrentCNN.SuspendUser = True
                Try
                    If Not Param Is Nothing Then
                        ' Only the database update runs; its Boolean result is ignored.
                        Dim RU As New SQLDataBaseUpdate(CurrentCNN, Param)
                        RU.Update()
                    End If
                Catch ex As Exception
                    MyErrorMsgBox(ex, "", False)
                End Try

            Case "package+"
                CurrentCNN.SuspendUser = True
                Try
                    If Not Param Is Nothing Then
                        Dim RU As New SQLDataBaseUpdate(CurrentCNN, Param)
                        ' Same sequence as package, but every step uses the add flag.
                        If RU.Update() Then
                            PackageUpdatesform.GridLayout.UpdateGridLays(Param, CurrentCNN, True, False, False)
                            PackageUpdatesform.GridLayout.UpdatePrintLays(Param, CurrentCNN, True, False, False)
                            PackageUpdatesform.GridLayout.UpdateFilters(Param, CurrentCNN, True, False, False)
                        End If
                    End If
                Catch ex As Exception
                    MyErrorMsgBox(ex, "", False)
                End Try

            Case "packagenew"
                CurrentCNN.SuspendUser = True
                Try
                    If Not Param Is Nothing Then
                        Dim RU As New SQLDataBaseUpdate(CurrentCNN, Param)
                        ' Same sequence again, with the addnew flag.
                        If RU.Update() Then
                            PackageUpdatesform.GridLayout.UpdateGridLays(Param, CurrentCNN, False, True, False)
                            PackageUpdatesform.GridLayout.UpdatePrintLays(Param, CurrentCNN, False, True, False)
                            PackageUpdatesform.GridLayout.UpdateFilters(Param, CurrentCNN, False, True, False)
                        End If
                    End If
                Catch ex As Exception
                    MyErrorMsgBox(ex, "", False)
                End Try

        End Select

    End Sub

    ''' <summary>
    ''' Parses the switch text and applies the connection switches before any other command.
    ''' Example: ' /sqlserver=Pc1\MSSql /catalogname=Hesab /login' splits into ' ',
    ''' 'sqlserver=pc1\mssql ', 'catalogname=hesab ' and 'login'. Server and catalog are saved as
    ''' the default, CurrentCNN is reloaded, and then each segment goes to DoCommand, where only
    ''' 'login' matches a case.
    ''' </summary>
    Private Sub InitializeProgram(ByVal Command As String)

        ' The help text is shown, but parsing still continues with any other switches on the line.
        If Command.Contains("/?") Then
            MsgBox(vbCrLf & "sqlserver=<Name of sql server instance Ex.(/SqlServer=Pc1\MSSqlServer) >" & vbCrLf & _
            "CatalogName=<A name which you can specify database Ex.(/CatalogName=Hesab) >" & vbCrLf & _
            "FirstTime=<For first time of use you must choose this switch>" & vbCrLf & _
            "Login=<For make connection to database specialy after restore database>" & vbCrLf & _
            "AddLayouts=<Path of new layouts to add Ex. (/layouts=c:\AddLayouts)>" & vbCrLf & _
            "ReplaceLayouts=<Path of new layouts to replace Ex. (/layouts=c:\ReplaceLayouts)>" & vbCrLf & _
            "AddPrintLayouts=<Path of new print layouts to add Ex. (/layouts=c:\AddPrintLayouts)>" & vbCrLf & _
            "ReplacePrintLayouts=<Path of new print layouts to replace Ex. (/layouts=c:\ReplacePrintLayouts)>" & vbCrLf & _
            "addfilter=<Path of newlayout filters to add Ex. (/addfilter=c:\FiltersDir)>" & vbCrLf & _
            "UpLoadFiles=<Path of directory for upload all layouts and filters Ex. (/UpLoadFiles=c:\UpLoadFilesDir)>" & vbCrLf & _
            "Update=<Path of new updates file Ex. (/Update=c:\update)>" & vbCrLf & _
            "Detach=<Detach database from sql server>" & vbCrLf & _
            "IranKhodro=<Iran khodr data file path (Special for IranKhodro agents)>" & vbCrLf & _
            "Restore=<Restore data base if path and bakcup file exist , will be restored automatically>" & vbCrLf & _
            "Package=<Update , ReplaceLayouts , ReplacePrintLayouts,Update>" & vbCrLf & _
            "Package+=<Update , AddLayouts , AddPrintLayouts,Update>" & vbCrLf & _
            "Setting=<Setting form>" & vbCrLf & _
            "MiladiDate=True | False" & vbCrLf)
        End If

        ' Lowercasing makes switch names case-insensitive, and it also lowercases every parameter,
        ' paths included.
        Dim S As String = Strings.LCase(Command)
        Dim SqlServer As String
        Dim SV() As String = S.Split("/"c)
        Dim DataBase As String
        Dim DataPath As String
        SqlServer = FindInArray(SV, "sqlserver=")
        DataBase = FindInArray(SV, "catalogname=")
        DataPath = FindInArray(SV, "datapath=")

        Try

            ' Attaching uses the instance part after the backslash, so a sqlserver value without
            ' one makes Split(...)(1) throw; the Catch reports it and ends the process.
            If DataPath IsNot Nothing And DataBase IsNot Nothing And SqlServer IsNot Nothing Then
                BelroroSqlSetting.AttachDataBastToBelroro _
                (SqlServer.Split("\"c)(1), DataBase, DataPath)
            End If

            If SqlServer IsNot Nothing And DataBase IsNot Nothing Then
                ' Server name and instance are taken from either side of the backslash in the
                ' sqlserver value.
                Dim Cnn As New MyConnection(SqlServer.Split("\"c)(0), SqlServer.Split("\"c)(1), DataBase, 30, False, False, False, 30, 0)
                ' Saved as the default connection string before CurrentCNN is reloaded below.
                BelroroSqlSetting.SaveAsDefaultCnnString(Cnn.CnnStringDisplay())
            End If

        Catch ex As Exception
            MyErrorMsgBox(ex, "", False)
            End
        End Try

        ' Reloaded even when no connection switches were given, so the commands use whatever
        ' default is currently saved.
        CurrentCNN = BelroroSqlSetting.GetDefaultConnection(False)

        Dim A As String
        ' Segments are dispatched in command-line order. This includes the connection switches and
        ' the text before the first slash, which match no case.
        For Each A In SV
            DoCommand(getKey(A), getParam(A))
        Next
    End Sub

    ''' <summary>
    ''' Returns only the part between the first and second '=': 'update=c:\a=b' gives 'c:\a'.
    ''' Returns Nothing when there is no '='.
    ''' </summary>
    Private Function getParam(ByVal S As String) As String
        If S.Contains("=") Then Return Trim(S.Split("="c)(1))
        Return Nothing
    End Function

    ''' <summary>
    ''' The key is everything before the first '=', or the whole trimmed segment for bare switches
    ''' such as 'login'.
    ''' </summary>
    Private Function getKey(ByVal S As String) As String
        If S.Contains("=") Then Return Trim(S.Split("="c)(0))
        Return Trim(S)
    End Function

    ''' <summary>
    ''' Returns the text after Key from the first trimmed element starting with it, or Nothing.
    ''' Example: 'catalogname=hesab ' trims to 'catalogname=hesab' and yields 'hesab'.
    ''' 'catalogname=' yields an empty string, not Nothing.
    ''' </summary>
    Private Function FindInArray(ByVal Ary() As String, ByVal Key As String) As String

        For Each A As String In Ary
            A = A.Trim
            If A.StartsWith(Key) Then
                Return A.Substring(Len(Key), Len(A) - Len(Key))
            End If
        Next
        Return Nothing
    End Function

    Private Sub ServerSelectIMG_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ServerSelectIMG.Click
        ' Assigning through the property also moves CustomCommand's default connection to the
        ' chosen one.
        CurrentCNN = My.Forms.ServerSelectForm.CustomShow(CurrentCNN)
    End Sub

    Private Sub AttachDetachIMG_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AttachDetachIMG.Click
        AttachDetachFrm.CustomShow(CurrentCNN)
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        InitializeDllVariables() 'Call Initialize Class variables
        ' Centering happens only in interactive mode, since unattended runs end before Load.
        Me.CenterToScreen()
    End Sub

    Private Sub BelroroUserLoginPic_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BelroroUserLoginPic.Click
        ' When ValidConnection returns Nothing it has already shown a message, so the handler just
        ' stops.
        Dim Cnn As MyConnection = ValidConnection()
        If Cnn Is Nothing Then Exit Sub
        BelroroSqlSetting.MakeDatabaseUser(Cnn)
    End Sub


    Private Sub TestPic_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TestPic.Click
        Dim Cnn As MyConnection = ValidConnection()
        If Cnn Is Nothing Then Exit Sub
        MyMsgBox(My.Resources.CnnTestSuccess, MsgBoxStyle.OkOnly, "", Nothing)
    End Sub

    ''' <summary>
    ''' Returns CurrentCNN only if its connectivity test is Valid. Otherwise it shows a warning, or
    ''' the caught error (for example when CurrentCNN is Nothing), and returns Nothing.
    ''' </summary>
    Private Function ValidConnection() As MyConnection
        Try
            Dim Cnn As MyConnection = CurrentCNN
            If Cnn.TestConectivity() = MyConnection.ConectionConectivityEnum.Valid Then
                Return Cnn
            Else
                MyMsgBox(My.Resources.NoValidCnnSelectCnnStr, MsgBoxStyle.Exclamation, "", Nothing)
            End If
        Catch ex As Exception
            MyErrorMsgBox(ex, "", False)
        End Try
        Return Nothing
    End Function
    Private Sub PackageIMG_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PackageIMG.Click
        ' Opens the same form whose GridLayout methods the command-line layout cases call.
        PackageUpdatesform.CustomShow(CurrentCNN)
    End Sub
  
    Private Sub NewPeriodIMG_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewPeriodIMG.Click
        ' A True result from the dialog triggers a reload of the saved default connection into
        ' CurrentCNN.
        If My.Forms.NewDatabaseForm.CustomShow(CurrentCNN, Me) Then
            CurrentCNN = BelroroSqlSetting.GetDefaultConnection(False)
        End If
    End Sub

End Class
