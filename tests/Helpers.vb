Imports System.Reflection

''' <summary>
''' Answers the program's modal message boxes and dialogs while a test's call runs: each form that
''' opens is handed, with a message box's text, to the test's handler, which works its controls
''' or sets its DialogResult. What was shown is kept in Shown.
''' </summary>
Public Class Dialogs
    Implements IDisposable
    Public ReadOnly Shown As New List(Of String)
    Private ReadOnly Handler As Action(Of Form, String)
    Private ReadOnly Handled As New List(Of Form)
    Private WithEvents Ticker As New Timer With {.Interval = 100}

    ''' <summary>
    ''' Without a handler, every message box is answered with OK or Yes.
    ''' </summary>
    Public Sub New(Optional ByVal Handler As Action(Of Form, String) = Nothing)
        Me.Handler = If(Handler, Sub(F, T) Answer(F, DialogResult.Yes))
        Ticker.Start()
    End Sub

    Public Shared Sub Answer(ByVal F As Form, ByVal Result As DialogResult)
        If Result = DialogResult.Yes AndAlso Not F.Controls.OfType(Of Button).Any(Function(B) B.Text = "Yes") Then Result = DialogResult.OK
        F.DialogResult = Result
    End Sub

    Private Sub Ticker_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Ticker.Tick
        For Each F As Form In Application.OpenForms.Cast(Of Form).ToList
            If Not F.Visible OrElse Handled.Contains(F) Then Continue For
            Handled.Add(F)
            Dim Field As FieldInfo = F.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            Dim Text As String = If(Field Is Nothing, F.Name, CStr(Field.GetValue(F)))
            Shown.Add(Text)
            ' Run from the message loop, not inside the tick, so a dialog the handler opens is
            ' answered in turn.
            F.BeginInvoke(Sub() Handle(F, Text))
        Next
    End Sub

    ''' <summary>
    ''' A handler's failed assertion closes its dialog and fails the test at Dispose.
    ''' </summary>
    Private Sub Handle(ByVal F As Form, ByVal Text As String)
        Try
            Handler(F, Text)
        Catch ex As Exception
            If Failure Is Nothing Then Failure = ex
            F.DialogResult = DialogResult.Cancel
        End Try
    End Sub

    Private Failure As Exception

    ''' <summary>
    ''' Disposes the dialogs it answered, last first, while their owners are alive: Mono's
    ''' finalizer of a form whose owner is gone fails.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Ticker.Dispose()
        For Each F As Form In Enumerable.Reverse(Handled)
            F.Dispose()
        Next
        If Failure IsNot Nothing Then Throw New Exception("A dialog's handler failed", Failure)
    End Sub
End Class

''' <summary>
''' Databases on the SQL Server stand-in for the tests, and ways to reach the program's handlers.
''' </summary>
Public Module Fixture
    Public Const Server As String = "BELRORO"

    Sub New()
        MyConnection.R_ConnectionUserPass = BelroroSqlSetting.mehruserpass()
    End Sub

    ''' <summary>
    ''' A fresh folder whose name, lowercase, can also go on the command line.
    ''' </summary>
    Public Function NewFolder() As String
        Dim Folder As String = Path.Combine(Path.GetTempPath(), "pelvavel-tests", Guid.NewGuid.ToString("N").Substring(0, 12))
        Directory.CreateDirectory(Folder)
        Return Folder & "/"
    End Function

    ''' <summary>
    ''' The command line's form of a path: lowercase, with "\" for "/".
    ''' </summary>
    Public Function CommandPath(ByVal FilePath As String) As String
        Return FilePath.Replace("/", "\").ToLower
    End Function

    ''' <summary>
    ''' A new, empty data file and a lowercase database name for it.
    ''' </summary>
    Public Function NewDataFile(ByRef Name As String) As String
        Name = "t" & Guid.NewGuid.ToString("N").Substring(0, 10)
        NewDataFile = NewFolder() & "mehrdata_" & Name & ".mdf"
        File.WriteAllText(NewDataFile, "<NewDataSet />")
    End Function

    ''' <summary>
    ''' Attaches a new, empty database with the program's user in it; returns its SQL-login
    ''' connection. FileName is set to its data file.
    ''' </summary>
    Public Function NewDatabase(Optional ByRef FileName As String = Nothing) As MyConnection
        Dim Name As String = Nothing
        FileName = NewDataFile(Name)
        BelroroSqlSetting.AttachDB(Server, Name, FileName)
        Using New Dialogs
            BelroroSqlSetting.MakeDatabaseUser(New MyConnection(".", Server, Name, 5, True, False, False, 30, 0))
        End Using
        Return New MyConnection(".", Server, Name, 5, False, False, False, 30, 0)
    End Function

    ''' <summary>
    ''' Writes a database file (or backup, the same XML) holding the program's user and batches.
    ''' </summary>
    Public Sub WriteDatabaseFile(ByVal FileName As String, ByVal ParamArray BatchTexts() As String)
        Dim Ds As New DataSet
        Dim Users As DataTable = Ds.Tables.Add("Users")
        Users.Columns.Add("Name") : Users.Columns.Add("Login") : Users.Columns.Add("Roles")
        Users.Rows.Add("mehr", "mehr", "db_owner")
        Dim Batches As DataTable = Ds.Tables.Add("Batches")
        Batches.Columns.Add("Text")
        For Each B As String In BatchTexts
            Batches.Rows.Add(B)
        Next
        Ds.WriteXml(FileName, XmlWriteMode.WriteSchema)
    End Sub

    ''' <summary>
    ''' The database's content as the stand-in keeps it in its file.
    ''' </summary>
    Public Function Content(ByVal FileName As String) As DataSet
        Content = New DataSet
        Content.ReadXml(FileName, XmlReadMode.ReadSchema)
    End Function

    Public Function Rows(ByVal FileName As String, ByVal Table As String) As DataRow()
        Dim Ds As DataSet = Content(FileName)
        If Not Ds.Tables.Contains(Table) Then Return New DataRow() {}
        Return Ds.Tables(Table).Rows.Cast(Of DataRow).ToArray
    End Function

    Public Function Batches(ByVal FileName As String) As String()
        Return Rows(FileName, "Batches").Select(Function(R) CStr(R("Text")).Trim).ToArray
    End Function

    ''' <summary>
    ''' Raises a control's event as the user would: Raise(Box, "OnDropDown").
    ''' </summary>
    Public Sub Raise(ByVal C As Control, Optional ByVal OnEvent As String = "OnClick")
        C.GetType.GetMethod(OnEvent, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(C, {EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' Calls a private member of the program, such as MainForm.InitializeProgram.
    ''' </summary>
    Public Function CallPrivate(ByVal Target As Object, ByVal Name As String, ParamArray Args() As Object) As Object
        Return Target.GetType.GetMethod(Name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Target, Args)
    End Function

    ''' <summary>
    ''' Makes Cnn the saved default connection, as the program keeps it.
    ''' </summary>
    Public Sub SaveDefault(ByVal Cnn As MyConnection)
        BelroroSqlSetting.SaveAsDefaultCnnString(Cnn.CnnStringDisplay)
    End Sub
End Module
