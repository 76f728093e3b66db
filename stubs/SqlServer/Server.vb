' Stand-in for Microsoft SQL Server, which can't be had here: one console program that speaks TDS
' on a loopback TCP port and answers the browser service (SSRP) on loopback UDP 1434, enough for
' Mono's System.Data.SqlClient and for what PelvaVel sends. The master catalog and every database
' are DataSet XML; a database lives in its .mdf file (attach reads it, detach leaves it, restore
' copies a backup's content into it, and a backup is the same XML). Batches it does not know are
' kept, in order, in the database's Batches table.
Imports System.Net
Imports System.Net.Sockets
Imports System.Configuration

Module Server
    Public ReadOnly Lock As New Object
    Public Instance As String
    Public Port As Integer
    Public Master As DataSet
    Private MasterFile As String
    Private ReadOnly Loaded As New Dictionary(Of String, DataSet)(StringComparer.OrdinalIgnoreCase)

    Sub Main()
        Instance = ConfigurationManager.AppSettings("Instance")
        Port = CInt(ConfigurationManager.AppSettings("Port"))
        Dim DataDir As String = ConfigurationManager.AppSettings("DataDir")
        If DataDir = "" Then DataDir = Path.Combine(Path.GetTempPath(), "PelvaVelSqlServer")
        Directory.CreateDirectory(DataDir)
        MasterFile = Path.Combine(DataDir, "master.mdf")
        If File.Exists(MasterFile) Then
            Master = ReadDatabase(MasterFile)
        Else
            Master = New DataSet("master")
            Dim Dbs As DataTable = Master.Tables.Add("Databases")
            Dbs.Columns.Add("Name")
            Dbs.Columns.Add("FileName")
            Dbs.Columns.Add("OwnerSid")
            Dbs.Rows.Add("master", MasterFile, "0x01")
            Dim Logins As DataTable = Master.Tables.Add("Logins")
            Logins.Columns.Add("Name")
            Logins.Columns.Add("Password")
            Logins.Columns.Add("DefaultDatabase")
            SaveMaster()
        End If
        Loaded("master") = Master

        Dim Browser As New Threading.Thread(AddressOf Browse) With {.IsBackground = True}
        Browser.Start()
        Dim Listener As New TcpListener(IPAddress.Loopback, Port)
        Listener.Start()
        Console.WriteLine("SQL Server stand-in: instance " & Instance & " on port " & Port & ", data in " & DataDir)
        Do
            Dim Client As TcpClient = Listener.AcceptTcpClient()
            Dim S As New Session(Client)
            Dim T As New Threading.Thread(AddressOf S.Run) With {.IsBackground = True}
            T.Start()
        Loop
    End Sub

    ''' <summary>
    ''' SSRP: a unicast request for this instance (0x04) or for all instances (0x02, 0x03) gets
    ''' the instance's description with its TCP port.
    ''' </summary>
    Private Sub Browse()
        Dim Udp As New UdpClient(New IPEndPoint(IPAddress.Loopback, 1434))
        Dim Answer As String = "ServerName;" & Environment.MachineName & ";InstanceName;" & Instance & ";IsClustered;No;Version;15.0.2000.5;tcp;" & Port & ";;"
        Do
            Dim From As New IPEndPoint(IPAddress.Any, 0)
            Dim Request() As Byte = Udp.Receive(From)
            If Request.Length = 0 Then Continue Do
            If Request(0) = 4 AndAlso Not String.Equals(Encoding.ASCII.GetString(Request, 1, Request.Length - 1).TrimEnd(ChrW(0)), Instance, StringComparison.OrdinalIgnoreCase) Then Continue Do
            If Request(0) <> 2 And Request(0) <> 3 And Request(0) <> 4 Then Continue Do
            Dim Body() As Byte = Encoding.ASCII.GetBytes(Answer)
            Dim Reply(Body.Length + 2) As Byte
            Reply(0) = 5
            BitConverter.GetBytes(CUShort(Body.Length)).CopyTo(Reply, 1)
            Body.CopyTo(Reply, 3)
            Udp.Send(Reply, Reply.Length, From)
        Loop
    End Sub

    Public Function ReadDatabase(ByVal FileName As String) As DataSet
        Dim Ds As New DataSet
        Ds.ReadXml(FileName, XmlReadMode.ReadSchema)
        Return Ds
    End Function

    Public Sub SaveMaster()
        Master.AcceptChanges()
        Master.WriteXml(MasterFile, XmlWriteMode.WriteSchema)
    End Sub

    Public Function CatalogRow(ByVal Name As String) As DataRow
        Return Master.Tables("Databases").Rows.Cast(Of DataRow).FirstOrDefault(Function(R) String.Equals(CStr(R("Name")), Name, StringComparison.OrdinalIgnoreCase))
    End Function

    Public Function LoginRow(ByVal Name As String) As DataRow
        Return Master.Tables("Logins").Rows.Cast(Of DataRow).FirstOrDefault(Function(R) String.Equals(CStr(R("Name")), Name, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' An attached database, read from its file on first use.
    ''' </summary>
    Public Function Database(ByVal Name As String) As DataSet
        Dim Row As DataRow = CatalogRow(Name)
        If Row Is Nothing Then Throw New SqlError(911, 16, "Database '" & Name & "' does not exist. Make sure that the name is entered correctly.")
        If Not Loaded.ContainsKey(Name) Then Loaded(Name) = ReadDatabase(CStr(Row("FileName")))
        Return Loaded(Name)
    End Function

    Public Sub SaveDatabase(ByVal Name As String)
        If Not Loaded.ContainsKey(Name) Then Return
        Loaded(Name).AcceptChanges()
        Loaded(Name).WriteXml(CStr(CatalogRow(Name)("FileName")), XmlWriteMode.WriteSchema)
    End Sub

    Public Sub ReplaceDatabase(ByVal Name As String, ByVal Content As DataSet)
        Loaded(Name) = Content
        SaveDatabase(Name)
    End Sub

    Public Sub Attach(ByVal Name As String, ByVal FileName As String)
        If CatalogRow(Name) IsNot Nothing Then Throw New SqlError(1801, 16, "Database '" & Name & "' already exists. Choose a different database name.")
        If Not File.Exists(FileName) Then Throw New SqlError(5120, 16, "Unable to open the physical file """ & FileName & """. Operating system error 2: ""2(The system cannot find the file specified.)"".")
        Try
            Loaded(Name) = ReadDatabase(FileName)
        Catch ex As Exception
            Throw New SqlError(5172, 16, "The header for file '" & FileName & "' is not a valid database file header.")
        End Try
        Master.Tables("Databases").Rows.Add(Name, FileName, "0x" & Guid.NewGuid.ToString("N"))
        SaveMaster()
    End Sub

    Public Sub Detach(ByVal Name As String)
        Dim Row As DataRow = CatalogRow(Name)
        If Row Is Nothing OrElse CStr(Row("OwnerSid")) = "0x01" Then Throw New SqlError(15010, 16, "The database '" & Name & "' does not exist. Supply a valid database name.")
        SaveDatabase(Name)
        Loaded.Remove(Name)
        Row.Delete()
        SaveMaster()
    End Sub

    ''' <summary>
    ''' The table of a database, made with the given columns when it is not there yet.
    ''' </summary>
    Public Function Table(ByVal Ds As DataSet, ByVal Name As String, ByVal ParamArray Columns() As Object) As DataTable
        If Ds.Tables.Contains(Name) Then Return Ds.Tables(Name)
        Dim T As DataTable = Ds.Tables.Add(Name)
        For I As Integer = 0 To Columns.Length - 2 Step 2
            T.Columns.Add(CStr(Columns(I)), CType(Columns(I + 1), Type))
        Next
        Return T
    End Function
End Module

''' <summary>
''' An error as SQL Server reports it: number, severity (class) and message.
''' </summary>
Public Class SqlError
    Inherits Exception
    Public ReadOnly Number As Integer
    Public ReadOnly Severity As Byte

    Public Sub New(ByVal Number As Integer, ByVal Severity As Byte, ByVal Message As String)
        MyBase.New(Message)
        Me.Number = Number
        Me.Severity = Severity
    End Sub
End Class
