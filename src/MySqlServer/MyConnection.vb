Imports System.Data.SqlClient

Namespace MySqlServer
    ''' <summary>
    ''' A SQL Server database: computer, instance and database. "" or "." is this computer.
    ''' The callers decide how it signs in: with the Windows user (integrated security) when they
    ''' ask for it, through ConnectWithUser or SuspendUser (which every command-line job sets, since
    ''' it runs as the installing user); otherwise with the program's own SQL login,
    ''' R_ConnectionUserPass ("User ID=...;Password=...").
    ''' </summary>
    Public Class MyConnection
        Public Shared R_ConnectionUserPass As String

        Public Enum ConectionConectivityEnum
            NotConected = 0
            Valid = 1
        End Enum

        Public ComputerName As String
        Public ServerName As String
        Public DatabaseName As String
        Public ConnectionTimeOut As Integer
        Public ConnectWithUser As Boolean
        Public SuspendUser As Boolean
        Public Pooling As Boolean
        ''' <summary>
        ''' Seconds a long statement (restore, scripts) may take on this connection.
        ''' </summary>
        Public CommandTimeOut As Integer
        Public MinPoolSize As Integer

        Public Sub New(ByVal ComputerName As String, ByVal ServerName As String, ByVal DatabaseName As String, ByVal ConnectionTimeOut As Integer, ByVal ConnectWithUser As Boolean, ByVal SuspendUser As Boolean, ByVal Pooling As Boolean, ByVal CommandTimeOut As Integer, ByVal MinPoolSize As Integer)
            Me.ComputerName = ComputerName
            Me.ServerName = ServerName
            Me.DatabaseName = DatabaseName
            Me.ConnectionTimeOut = ConnectionTimeOut
            Me.ConnectWithUser = ConnectWithUser
            Me.SuspendUser = SuspendUser
            Me.Pooling = Pooling
            Me.CommandTimeOut = CommandTimeOut
            Me.MinPoolSize = MinPoolSize
        End Sub

        ''' <summary>
        ''' Reads back what CnnStringDisplay wrote.
        ''' </summary>
        Public Sub New(ByVal CnnStringDisplay As String, ByVal ConnectWithUser As Boolean, ByVal SuspendUser As Boolean, ByVal Pooling As Boolean, ByVal CommandTimeOut As Integer, ByVal MinPoolSize As Integer)
            Me.New("", "", "", 0, ConnectWithUser, SuspendUser, Pooling, CommandTimeOut, MinPoolSize)
            Dim B As New SqlConnectionStringBuilder(CnnStringDisplay)
            Dim Source() As String = B.DataSource.Split("\"c)
            ComputerName = Source(0)
            If Source.Length > 1 Then ServerName = Source(1)
            DatabaseName = B.InitialCatalog
            ConnectionTimeOut = B.ConnectTimeout
        End Sub

        Public Function CnnStringDisplay() As String
            Return "Data Source=" & ComputerName & "\" & ServerName & ";Initial Catalog=" & DatabaseName & ";Connect Timeout=" & ConnectionTimeOut
        End Function

        Public Function ConnectionString() As String
            Dim B As New SqlConnectionStringBuilder(If(ConnectWithUser Or SuspendUser, "", R_ConnectionUserPass))
            B.DataSource = If(ComputerName = "" Or ComputerName = ".", "localhost", ComputerName) & If(ServerName = "", "", "\" & ServerName)
            B.InitialCatalog = DatabaseName
            B.ConnectTimeout = ConnectionTimeOut
            B.IntegratedSecurity = ConnectWithUser Or SuspendUser
            B.Pooling = Pooling
            B.MinPoolSize = MinPoolSize
            Return B.ConnectionString
        End Function

        Public Function TestConectivity() As ConectionConectivityEnum
            Try
                Using C As New SqlConnection(ConnectionString)
                    C.Open()
                End Using
                Return ConectionConectivityEnum.Valid
            Catch ex As Exception
                Return ConectionConectivityEnum.NotConected
            End Try
        End Function

        ''' <summary>
        ''' The path of the database's data file, as the server knows it.
        ''' </summary>
        Public Function PhyisicalName() As String
            Dim Cm As New CustomCommand("select physical_name from sys.database_files where type = 0", Me, CommandType.Text, Nothing, True, True, 0)
            Return CStr(Cm.Fill.Rows(0)(0))
        End Function
    End Class
End Namespace
