' Part of the SQL Server stand-in (see Server.vb): what the statements and procedures that
' PelvaVel sends do to the catalog and the databases. Every other batch is kept in order in the
' database's Batches table.
Imports System.Text.RegularExpressions

''' <summary>
''' Matches each batch against a few fixed statement shapes and runs each known procedure against
''' the in-memory catalog and databases. Unlike SQL Server, a batch that matches none of them is not
''' executed; it is appended to the current database's Batches table.
''' </summary>
Module Engine
    Private Const Opts As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Singleline

    ''' <summary>
    ''' A name or value in a statement: @parameter, N'text' or [name].
    ''' </summary>
    Private Function Operand(ByVal Text As String, ByVal Params As Dictionary(Of String, Object)) As String
        If Text.StartsWith("@") Then
            If Not Params.ContainsKey(Text) Then Throw New SqlError(137, 15, "Must declare the scalar variable """ & Text & """.")
            Return CStr(Params(Text))
        End If
        Return Regex.Replace(Text, "^N?'(.*)'$|^\[(.*)\]$", "$1$2").Replace("''", "'")
    End Function

    Public Function RunText(ByVal S As Session, ByVal Text As String, ByVal Params As Dictionary(Of String, Object)) As DataTable
        Dim M As Match = Regex.Match(Text, "^\s*select\s+name\s+from\s+sys\.databases(\s+where\s+owner_sid\s*<>\s*0x01)?\s*$", Opts)
        If M.Success Then
            Dim T As New DataTable
            T.Columns.Add("name")
            For Each Row As DataRow In Server.Master.Tables("Databases").Rows
                If Not M.Groups(1).Success OrElse CStr(Row("OwnerSid")) <> "0x01" Then T.Rows.Add(Row("Name"))
            Next
            Return T
        End If

        If Regex.IsMatch(Text, "^\s*select\s+physical_name\s+from\s+sys\.database_files\s+where\s+type\s*=\s*0\s*$", Opts) Then
            Dim T As New DataTable
            T.Columns.Add("physical_name")
            T.Rows.Add(Server.CatalogRow(S.CurrentDatabase)("FileName"))
            Return T
        End If

        ' The optional WITH REPLACE is matched but ignored, and Restore needs the database to be
        ' in the catalog already. SQL Server's RESTORE instead creates a missing database and
        ' refuses some overwrites without REPLACE.
        M = Regex.Match(Text, "^\s*restore\s+database\s+(\S+)\s+from\s+disk\s*=\s*(\S+)(\s+with\s+replace)?\s*$", Opts)
        If M.Success Then
            Restore(Operand(M.Groups(1).Value, Params), Operand(M.Groups(2).Value, Params))
            Return Nothing
        End If

        ' update T set V = @v where N = @n if @@rowcount = 0 insert into T (N, V) values (@n, @v)
        M = Regex.Match(Text, "^\s*update\s+\[?(\w+)\]?\s+set\s+\[?(\w+)\]?\s*=\s*(@\w+)\s+where\s+\[?(\w+)\]?\s*=\s*(@\w+)\s+if\s+@@rowcount\s*=\s*0\s+insert\s+into\s+\[?\1\]?\s*\([^)]*\)\s*values\s*\([^)]*\)\s*$", Opts)
        ' The INSERT's column list is never read, so a new row gets only the key column and the
        ' value column.
        If M.Success Then
            Dim T As DataTable = Server.Table(Server.Database(S.CurrentDatabase), M.Groups(1).Value, M.Groups(4).Value, GetType(String), M.Groups(2).Value, GetType(String))
            Dim Key As String = Operand(M.Groups(5).Value, Params)
            Dim Row As DataRow = T.Rows.Cast(Of DataRow).FirstOrDefault(Function(R) String.Equals(CStr(R(M.Groups(4).Value)), Key, StringComparison.OrdinalIgnoreCase))
            If Row Is Nothing Then
                Row = T.NewRow
                Row(M.Groups(4).Value) = Key
                T.Rows.Add(Row)
            End If
            Row(M.Groups(2).Value) = Operand(M.Groups(3).Value, Params)
            Return Nothing
        End If

        ' Severity is capped at 18, and a severity of 10 or less is dropped without a word,
        ' whereas SQL Server returns such a message as information.
        M = Regex.Match(Text, "raiserror\s*\(\s*N?'((?:[^']|'')*)'\s*,\s*(\d+)\s*,\s*\d+\s*\)", Opts)
        If M.Success AndAlso CInt(M.Groups(2).Value) > 10 Then Throw New SqlError(50000, CByte(Math.Min(CInt(M.Groups(2).Value), 18)), M.Groups(1).Value.Replace("''", "'"))

        Server.Table(Server.Database(S.CurrentDatabase), "Batches", "Text", GetType(String)).Rows.Add(Text)
        Return Nothing
    End Function

    Private Sub Restore(ByVal Name As String, ByVal BackupFile As String)
        Server.Database(Name)
        If Not File.Exists(BackupFile) Then Throw New SqlError(3201, 16, "Cannot open backup device '" & BackupFile & "'. Operating system error 2(The system cannot find the file specified.)." & vbCrLf & "RESTORE DATABASE is terminating abnormally.")
        Dim Content As DataSet
        Try
            Content = Server.ReadDatabase(BackupFile)
        Catch ex As Exception
            Throw New SqlError(3241, 16, "The media family on device '" & BackupFile & "' is incorrectly formed. SQL Server cannot process this media family." & vbCrLf & "RESTORE DATABASE is terminating abnormally.")
        End Try
        Server.ReplaceDatabase(CStr(Server.CatalogRow(Name)("Name")), Content)
    End Sub

    Private Function Value(ByVal Procedure As String, ByVal Params As List(Of RpcParam), ByVal Name As String) As RpcParam
        Dim P As RpcParam = Params.FirstOrDefault(Function(X) String.Equals(X.Name, Name, StringComparison.OrdinalIgnoreCase))
        If P Is Nothing Then Throw New SqlError(201, 16, "Procedure or function '" & Procedure & "' expects parameter '" & Name & "', which was not supplied.")
        Return P
    End Function

    Public Function RunProcedure(ByVal S As Session, ByVal Name As String, ByVal Params As List(Of RpcParam)) As DataTable
        Dim Proc As String = Regex.Replace(Name, "^(\[?dbo\]?\.)?\[?([^\]]*)\]?$", "$2", RegexOptions.IgnoreCase)
        Dim V = Function(P As String) Value(Proc, Params, P).Value
        Select Case Proc.ToLower
            Case "sp_attach_db"
                Server.Attach(CStr(V("@dbname")), CStr(V("@filename1")))
                Return Nothing
            Case "sp_detach_db"
                Server.Detach(CStr(V("@dbname")))
                Return Nothing
            Case "sp_addlogin"
                ' Only an integrated session may add a login in this stub, whereas SQL Server
                ' checks the caller's permissions instead.
                If Not S.Integrated Then Throw New SqlError(15247, 16, "User does not have permission to perform this action.")
                If Server.LoginRow(CStr(V("@loginame"))) IsNot Nothing Then Throw New SqlError(15025, 16, "The server principal '" & CStr(V("@loginame")) & "' already exists.")
                Server.Master.Tables("Logins").Rows.Add(V("@loginame"), V("@passwd"), V("@defdb"))
                Server.SaveMaster()
                Return Nothing
        End Select

        Dim Db As DataSet = Server.Database(S.CurrentDatabase)
        Dim Users As DataTable = Server.Table(Db, "Users", "Name", GetType(String), "Login", GetType(String), "Roles", GetType(String))
        Select Case Proc.ToLower
            Case "sp_grantdbaccess"
                Dim Login As String = CStr(V("@loginame"))
                If Server.LoginRow(Login) Is Nothing Then Throw New SqlError(15007, 16, "'" & Login & "' is not a valid login or you do not have permission.")
                If Users.Select("Name = '" & Login.Replace("'", "''") & "'").Length > 0 Then Throw New SqlError(15023, 16, "User, group, or role '" & Login & "' already exists in the current database.")
                ' The user name is always the login name, and an @name_in_db argument is ignored.
                Users.Rows.Add(Login, Login, "")
                Return Nothing
            Case "sp_addrolemember"
                Dim User() As DataRow = Users.Select("Name = '" & CStr(V("@membername")).Replace("'", "''") & "'")
                If User.Length = 0 Then Throw New SqlError(15410, 11, "User or role '" & CStr(V("@membername")) & "' does not exist in this database.")
                ' The role is not checked to exist, whereas SQL Server rejects a role that is not
                ' defined.
                If Not CStr(User(0)("Roles")).Split(","c).Contains(CStr(V("@rolename"))) Then User(0)("Roles") = (CStr(User(0)("Roles")) & "," & CStr(V("@rolename"))).TrimStart(","c)
                Return Nothing
        End Select

        ' The accounting database's layout and filter procedures.
        If Not S.CurrentDatabase.Equals("master", StringComparison.OrdinalIgnoreCase) Then
            Select Case Proc.ToLower
                Case "getgridlayouts", "getprintlayouts"
                    Dim T As DataTable = Layouts(Db, Proc)
                    Dim Result As New DataView(T, "FKID = " & CInt(V("@FKID")), If(Proc.ToLower = "getprintlayouts" AndAlso CBool(V("@NoSort")), "", "LayoutName"), DataViewRowState.CurrentRows)
                    Return Result.ToTable(False, "ID", "LayoutName")
                Case "addgridlayout", "addprintlayout"
                    Dim T As DataTable = Layouts(Db, Proc)
                    Dim Id As RpcParam = Value(Proc, Params, "@ID")
                    Dim Row As DataRow = T.Rows.Find(Id.Value)
                    If Row Is Nothing Then
                        Row = T.NewRow
                        Row("ID") = If(T.Rows.Count = 0, 1, CInt(T.Compute("max(ID)", "")) + 1)
                        T.Rows.Add(Row)
                    End If
                    Row("FKID") = V("@FKID")
                    Row("LayoutName") = V("@LayoutName")
                    Row("XmlData") = V("@XmlData")
                    Row("PrimaryLayout") = V("@PrimaryLayout")
                    Id.Value = Row("ID")
                    Return Nothing
                Case "deletelayouts", "deleteprintlayouts"
                    For Each Row As DataRow In Layouts(Db, Proc).Select("FKID = " & CInt(V("@FKID")))
                        Row.Delete()
                    Next
                    Return Nothing
                Case "stplistgridlayoutfilter"
                    Return New DataView(Filters(Db), "LayoutId = " & CInt(V("@LayoutId")), "", DataViewRowState.CurrentRows).ToTable(False, "FilterId", "DisplayText")
                Case "stpcreategridlayoutfilter"
                    Dim T As DataTable = Filters(Db)
                    Dim Id As RpcParam = Value(Proc, Params, "@FilterId")
                    If T.Rows.Find(Id.Value) Is Nothing Then
                        Id.Value = If(T.Rows.Count = 0, 1, CInt(T.Compute("max(FilterId)", "")) + 1)
                        T.Rows.Add(Id.Value, V("@LayoutId"), V("@DisplayText"))
                    End If
                    FilterRows(Db).Rows.Add(Id.Value, V("@Field"), V("@FilterText"))
                    Return Nothing
                Case "stpdeletefilters"
                    For Each Row As DataRow In Filters(Db).Select("LayoutId = " & CInt(V("@layoutid")))
                        For Each Line As DataRow In FilterRows(Db).Select("FilterId = " & CInt(Row("FilterId")))
                            Line.Delete()
                        Next
                        Row.Delete()
                    Next
                    Return Nothing
            End Select
        End If
        Throw New SqlError(2812, 16, "Could not find stored procedure '" & Name & "'.")
    End Function

    Private Function Layouts(ByVal Db As DataSet, ByVal Proc As String) As DataTable
        Dim T As DataTable = Server.Table(Db, If(Proc.ToLower.Contains("print"), "PrintLayouts", "GridLayouts"), "ID", GetType(Integer), "FKID", GetType(Integer), "LayoutName", GetType(String), "XmlData", GetType(Byte()), "PrimaryLayout", GetType(Boolean))
        T.PrimaryKey = {T.Columns("ID")}
        Return T
    End Function

    Private Function Filters(ByVal Db As DataSet) As DataTable
        Dim T As DataTable = Server.Table(Db, "GridLayoutFilters", "FilterId", GetType(Integer), "LayoutId", GetType(Integer), "DisplayText", GetType(String))
        T.PrimaryKey = {T.Columns("FilterId")}
        Return T
    End Function

    Private Function FilterRows(ByVal Db As DataSet) As DataTable
        Return Server.Table(Db, "GridLayoutFilterRows", "FilterId", GetType(Integer), "Field", GetType(String), "FilterText", GetType(String))
    End Function
End Module
