''' <summary>
''' The program's settings. Local settings are lines "TYPE*/KEY/*VALUE" of Setting.ini in the
''' program's folder, TYPE being the SettingType number (0 for Local).
''' </summary>
Module MySetting
    Public Enum SettingType
        Local = 0
        Style = 1
    End Enum

    Private ReadOnly Property LocalSettingFile As String
        Get
            Return myTools.IOTools.AppCurrentDir & "Setting.ini"
        End Get
    End Property

    Public Function GetAllLocalSettingLines() As String()
        If Not IO.File.Exists(LocalSettingFile) Then Return New String() {}
        Return IO.File.ReadAllLines(LocalSettingFile)
    End Function

    Public Sub SaveAllLocalSettingLines(ByVal Lines() As String)
        IO.File.WriteAllLines(LocalSettingFile, Lines)
    End Sub

    Public Sub FileDeleteSetting(ByVal Key As String, ByVal Type As SettingType)
        Dim Prefix As String = CInt(Type) & "*/" & Key.ToLower & "/*"
        SaveAllLocalSettingLines(GetAllLocalSettingLines.Where(Function(L) Not L.ToLower.StartsWith(Prefix)).ToArray)
    End Sub

    ''' <summary>
    ''' A setting of the user's registry, or DefaultValue when it is not there.
    ''' </summary>
    Public Function RegGetSetting(ByVal Key As String, ByVal DefaultValue As String) As String
        Return GetSetting(Application.ProductName, "Setting", Key, DefaultValue)
    End Function

    ''' <summary>
    ''' Keeps the setting in the current database, in the table of its type (e.g. StyleSetting).
    ''' </summary>
    Public Sub SqlSaveSetting(ByVal Key As String, ByVal Value As String, ByVal Type As SettingType)
        Dim Cm As New MySqlServer.CustomCommand("update [" & Type.ToString & "Setting] set [Value] = @Value where [Name] = @Name " &
            "if @@rowcount = 0 insert into [" & Type.ToString & "Setting] ([Name], [Value]) values (@Name, @Value)",
            Nothing, CommandType.Text, Nothing, False, True, 0)
        Try
            Cm.Parameters("@Name", Key, "@Value", Value)
            Cm.Execute(False)
        Catch ex As Exception
            MyErrorMsgBox(ex, "", False)
        End Try
    End Sub
End Module
