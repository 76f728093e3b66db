' Part of the SQL Server stand-in (see Server.vb): one client connection, speaking TDS 7.4 with no
' encryption: pre-login, login (SQL login or an integrated login carrying a Kerberos ticket),
' SQL batches, RPC calls, transaction requests, and the tokens that answer them.
Imports System.Net.Sockets

Public Class RpcParam
    Public Name As String
    Public Value As Object
    Public Output As Boolean
End Class

Public Class Session
    Private ReadOnly Client As TcpClient
    Private ReadOnly Net As NetworkStream
    Private PacketSize As Integer = 4096
    Private Out As BinaryWriter
    Public LoginName As String
    Public Integrated As Boolean
    Public CurrentDatabase As String
    Private LoginDatabase As String
    Private Snapshot As DataSet
    Private TransactionId As Long
    Private Shared ReadOnly Collation() As Byte = {&H9, &H4, &HD0, &H0, &H34}

    Public Sub New(ByVal Client As TcpClient)
        Me.Client = Client
        Net = Client.GetStream()
    End Sub

    Public Sub Run()
        Try
            Do
                Dim Type As Byte, Status As Byte
                Dim Message() As Byte = ReadMessage(Type, Status)
                If Message Is Nothing Then Exit Do
                Out = New BinaryWriter(New MemoryStream)
                SyncLock Server.Lock
                    ' A connection reset here only returns to the login database and keeps any
                    ' open transaction's snapshot, whereas SQL Server also ends open transactions.
                    If (Status And 8) <> 0 Then CurrentDatabase = LoginDatabase
                    Select Case Type
                        Case &H12 : PreLogin()
                        Case &H10 : If Not Login(Message) Then Send() : Exit Do
                        Case &H1 : Batch(Message)
                        Case &H3 : Rpc(Message)
                        Case &HE : TransactionRequest(Message)
                        Case &H6 : Done(&HFD, &H20, 0, 0)
                    End Select
                End SyncLock
                Send()
            Loop
        Catch ex As IOException
        Finally
            Client.Close()
        End Try
    End Sub

    Private Function ReadMessage(ByRef Type As Byte, ByRef Status As Byte) As Byte()
        Dim Message As New MemoryStream
        Do
            Dim Header() As Byte = ReadExactly(8)
            If Header Is Nothing Then Return Nothing
            Type = Header(0)
            Status = Header(1)
            Dim Body() As Byte = ReadExactly(Header(2) * 256 + Header(3) - 8)
            If Body Is Nothing Then Return Nothing
            Message.Write(Body, 0, Body.Length)
            If (Status And 1) <> 0 Then Return Message.ToArray
        Loop
    End Function

    Private Function ReadExactly(ByVal Count As Integer) As Byte()
        Dim Buffer(Count - 1) As Byte
        Dim Done As Integer = 0
        While Done < Count
            Dim N As Integer = Net.Read(Buffer, Done, Count - Done)
            If N = 0 Then Return Nothing
            Done += N
        End While
        Return Buffer
    End Function

    ''' <summary>
    ''' Sends what the handlers wrote as tabular-result packets of the agreed size.
    ''' </summary>
    Private Sub Send()
        Dim Data() As Byte = CType(Out.BaseStream, MemoryStream).ToArray
        Dim Offset As Integer = 0, Id As Byte = 1
        Do
            Dim Size As Integer = Math.Min(PacketSize - 8, Data.Length - Offset)
            Dim Last As Boolean = Offset + Size >= Data.Length
            Dim Packet(Size + 7) As Byte
            Packet(0) = 4
            Packet(1) = If(Last, 1, 0)
            Packet(2) = CByte((Size + 8) >> 8)
            Packet(3) = CByte((Size + 8) And 255)
            Packet(6) = Id
            Array.Copy(Data, Offset, Packet, 8, Size)
            Net.Write(Packet, 0, Packet.Length)
            Offset += Size
            Id = CByte((Id + 1) Mod 256)
            If Last Then Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' Pre-login always answers that encryption is not supported, so a client that requires
    ''' encryption cannot connect, whereas SQL Server can offer it.
    ''' </summary>
    Private Sub PreLogin()
        ' VERSION, ENCRYPTION (not supported), INSTOPT, THREADID, MARS (off).
        Dim Values()() As Byte = {New Byte() {15, 0, 7, 208, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {0, 0, 0, 0}, New Byte() {0}}
        Dim Offset As Integer = Values.Length * 5 + 1
        For I As Integer = 0 To Values.Length - 1
            Out.Write(CByte(I))
            Out.Write(CByte(Offset >> 8)) : Out.Write(CByte(Offset And 255))
            Out.Write(CByte(0)) : Out.Write(CByte(Values(I).Length))
            Offset += Values(I).Length
        Next
        Out.Write(CByte(&HFF))
        For Each V As Byte() In Values
            Out.Write(V)
        Next
    End Sub

    Private Shared Function LoginText(ByVal M() As Byte, ByVal At As Integer) As String
        Return Encoding.Unicode.GetString(M, BitConverter.ToUInt16(M, At), BitConverter.ToUInt16(M, At + 2) * 2)
    End Function

    Private Function Login(ByVal M() As Byte) As Boolean
        PacketSize = Math.Max(512, Math.Min(32767, BitConverter.ToInt32(M, 8)))
        Dim User As String = LoginText(M, 40)
        Dim Database As String = LoginText(M, 68)
        Try
            If (M(25) And &H80) <> 0 Then
                ' An integrated login is taken on the Kerberos ticket it carries.
                If BitConverter.ToUInt16(M, 80) = 0 Then Throw New SqlError(18452, 14, "Login failed. The login is from an untrusted domain and cannot be used with Integrated authentication.")
                ' Any integrated login whose SSPI block is not empty is accepted and named after
                ' the account this process runs under. Unlike SQL Server, this stub never checks
                ' the ticket.
                Integrated = True
                LoginName = Environment.UserName
            Else
                ' The password is sent with each byte's nibbles swapped and XORed with A5.
                Dim P() As Byte = New Byte(BitConverter.ToUInt16(M, 46) * 2 - 1) {}
                Array.Copy(M, BitConverter.ToUInt16(M, 44), P, 0, P.Length)
                For I As Integer = 0 To P.Length - 1
                    Dim B As Integer = P(I) Xor &HA5
                    P(I) = CByte(((B << 4) Or (B >> 4)) And 255)
                Next
                Dim Row As DataRow = Server.LoginRow(User)
                If Row Is Nothing OrElse CStr(Row("Password")) <> Encoding.Unicode.GetString(P) Then Throw New SqlError(18456, 14, "Login failed for user '" & User & "'.")
                LoginName = CStr(Row("Name"))
                If Database = "" Then Database = CStr(Row("DefaultDatabase"))
            End If
            If Database = "" Then Database = "master"
            UseDatabase(Database)
        Catch ex As SqlError
            ErrorToken(ex)
            If ex.Number = 4060 Then ErrorToken(New SqlError(18456, 14, "Login failed for user '" & If(Integrated, LoginName, User) & "'."))
            Done(&HFD, 2, 0, 0)
            Return False
        End Try
        LoginDatabase = CurrentDatabase
        EnvChange(1, Unicode(CurrentDatabase), Unicode("master"))
        EnvChange(7, Collation, New Byte() {})
        EnvChange(4, Unicode(CStr(PacketSize)), Unicode(CStr(PacketSize)))
        Dim Name() As Byte = Unicode("Microsoft SQL Server")
        ' The login acknowledgement always names TDS 7.4 and the same server version, whatever the
        ' client asked for.
        Out.Write(CByte(&HAD))
        Out.Write(CUShort(1 + 4 + 1 + Name.Length + 4))
        Out.Write(CByte(1))
        Out.Write(New Byte() {&H74, 0, 0, 4})
        Out.Write(CByte(Name.Length \ 2)) : Out.Write(Name)
        Out.Write(New Byte() {15, 0, 7, 208})
        Done(&HFD, 0, 0, 0)
        Return True
    End Function

    ''' <summary>
    ''' Opens a database for this session: a SQL login needs a user in it (master is open to all).
    ''' </summary>
    Private Sub UseDatabase(ByVal Name As String)
        Dim Db As DataSet
        Try
            Db = Server.Database(Name)
        Catch ex As SqlError
            Throw New SqlError(4060, 11, "Cannot open database """ & Name & """ requested by the login. The login failed.")
        End Try
        If Not Integrated AndAlso Not Name.Equals("master", StringComparison.OrdinalIgnoreCase) AndAlso
            Not (Db.Tables.Contains("Users") AndAlso Db.Tables("Users").Rows.Cast(Of DataRow).Any(Function(R) String.Equals(CStr(R("Login")), LoginName, StringComparison.OrdinalIgnoreCase))) Then
            Throw New SqlError(4060, 11, "Cannot open database """ & Name & """ requested by the login. The login failed.")
        End If
        CurrentDatabase = CStr(Server.CatalogRow(Name)("Name"))
    End Sub

    Private Shared Function Unicode(ByVal S As String) As Byte()
        Return Encoding.Unicode.GetBytes(S)
    End Function

    Private Shared Function SkipHeaders(ByVal M() As Byte) As Integer
        Return BitConverter.ToInt32(M, 0)
    End Function

    Private Sub Batch(ByVal M() As Byte)
        Dim At As Integer = SkipHeaders(M)
        Dim Text As String = Encoding.Unicode.GetString(M, At, M.Length - At)
        Try
            Dim Result As DataTable = Engine.RunText(Me, Text, New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase))
            If Result IsNot Nothing Then ResultSet(Result, &HFD, 0) Else Done(&HFD, 0, 0, 0)
        Catch ex As Exception
            ErrorToken(ex)
            Done(&HFD, 2, 0, 0)
        End Try
        Server.SaveDatabase(CurrentDatabase)
    End Sub

    Private Sub Rpc(ByVal M() As Byte)
        Dim R As New BinaryReader(New MemoryStream(M))
        R.BaseStream.Position = SkipHeaders(M)
        Dim Name As String
        Dim Length As Integer = R.ReadUInt16()
        If Length = &HFFFF Then
            Dim Id As Integer = R.ReadUInt16()
            ' Of the procedure numbers, only sp_executesql's is recognized. Any other number
            ' becomes a name that no procedure matches, so the call fails with error 2812.
            Name = If(Id = 10, "sp_executesql", "procedure " & Id)
        Else
            Name = Encoding.Unicode.GetString(R.ReadBytes(Length * 2))
        End If
        R.ReadUInt16()
        Dim Params As New List(Of RpcParam)
        While R.BaseStream.Position < M.Length
            Dim P As New RpcParam
            P.Name = Encoding.Unicode.GetString(R.ReadBytes(R.ReadByte() * 2))
            P.Output = (R.ReadByte() And 1) <> 0
            P.Value = ReadValue(R)
            Params.Add(P)
        End While
        Try
            Dim Result As DataTable
            If Name = "sp_executesql" Then
                Dim Values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                ' Arguments from the third on are taken as parameters without checking them
                ' against the declaration string in the second, a check SQL Server does make.
                For Each P As RpcParam In Params.Skip(2)
                    Values(P.Name) = P.Value
                Next
                Result = Engine.RunText(Me, CStr(Params(0).Value), Values)
            Else
                Result = Engine.RunProcedure(Me, Name, Params)
            End If
            If Result IsNot Nothing Then ResultSet(Result, &HFF, 1)
            Out.Write(CByte(&H79)) : Out.Write(0)
            For I As Integer = 0 To Params.Count - 1
                If Params(I).Output Then ReturnValue(I, Params(I))
            Next
            Done(&HFE, 0, &HE0, 0)
        Catch ex As Exception
            ErrorToken(ex)
            Done(&HFE, 2, &HE0, 0)
        End Try
        Server.SaveDatabase(CurrentDatabase)
    End Sub

    ''' <summary>
    ''' Reads a parameter's TYPE_INFO and value.
    ''' </summary>
    Private Shared Function ReadValue(ByVal R As BinaryReader) As Object
        Dim Type As Byte = R.ReadByte()
        Select Case Type
            Case &H26, &H68, &H6D, &H6E, &H6F, &H24, &H6A, &H6C
                R.ReadByte()
                If Type = &H6A Or Type = &H6C Then R.ReadBytes(2)
                Dim B() As Byte = R.ReadBytes(R.ReadByte())
                If B.Length = 0 Then Return DBNull.Value
                Select Case Type
                    Case &H68 : Return B(0) <> 0
                    Case &H26
                        Select Case B.Length
                            Case 1 : Return CInt(B(0))
                            Case 2 : Return CInt(BitConverter.ToInt16(B, 0))
                            Case 4 : Return BitConverter.ToInt32(B, 0)
                            Case Else : Return BitConverter.ToInt64(B, 0)
                        End Select
                    Case &H6D : Return If(B.Length = 4, BitConverter.ToSingle(B, 0), BitConverter.ToDouble(B, 0))
                    Case Else : Return B
                End Select
            Case &HE7, &HEF, &HA7, &HAF, &HA5, &HAD
                Dim MaxLength As Integer = R.ReadUInt16()
                If Type <> &HA5 And Type <> &HAD Then R.ReadBytes(5)
                Dim B() As Byte
                If MaxLength = &HFFFF Then
                    If R.ReadInt64() = -1 Then Return DBNull.Value
                    Dim Parts As New MemoryStream
                    Do
                        Dim Chunk As Integer = R.ReadInt32()
                        If Chunk = 0 Then Exit Do
                        Parts.Write(R.ReadBytes(Chunk), 0, Chunk)
                    Loop
                    B = Parts.ToArray
                Else
                    Dim Length As Integer = R.ReadUInt16()
                    If Length = &HFFFF Then Return DBNull.Value
                    B = R.ReadBytes(Length)
                End If
                Select Case Type
                    Case &HE7, &HEF : Return Encoding.Unicode.GetString(B)
                    Case &HA7, &HAF : Return Encoding.GetEncoding(1252).GetString(B)
                    Case Else : Return B
                End Select
            Case &H28
                Return R.ReadBytes(R.ReadByte())
            Case &H29, &H2A, &H2B
                R.ReadByte()
                Return R.ReadBytes(R.ReadByte())
            Case Else
                ' Parameter types outside these cases are refused with error 8016 here, though SQL
                ' Server accepts them.
                Throw New SqlError(8016, 16, "The incoming tabular data stream (TDS) remote procedure call (RPC) protocol stream is incorrect. Parameter type 0x" & Hex(Type) & " is not supported.")
        End Select
    End Function

    ''' <summary>
    ''' Begin (5), commit (7) and rollback (8) of a transaction; rollback puts the database back as
    ''' it was at the beginning.
    ''' </summary>
    Private Sub TransactionRequest(ByVal M() As Byte)
        Dim Id() As Byte = BitConverter.GetBytes(TransactionId)
        Select Case BitConverter.ToUInt16(M, SkipHeaders(M))
            Case 5
                TransactionId += 1
                Id = BitConverter.GetBytes(TransactionId)
                ' Each begin takes a fresh snapshot of the current database only, replacing any
                ' earlier one. As a result, nested transactions and changes made to other
                ' databases are not rolled back as SQL Server would roll them back.
                Snapshot = Server.Database(CurrentDatabase).Copy()
                EnvChange(8, Id, New Byte() {})
            Case 7
                Snapshot = Nothing
                EnvChange(9, New Byte() {}, Id)
            Case 8
                If Snapshot IsNot Nothing Then Server.ReplaceDatabase(CurrentDatabase, Snapshot)
                Snapshot = Nothing
                EnvChange(10, New Byte() {}, Id)
        End Select
        Done(&HFD, 0, 0, 0)
    End Sub

    Private Sub EnvChange(ByVal Type As Byte, ByVal NewValue() As Byte, ByVal OldValue() As Byte)
        ' Names go as character counts, binary values as byte counts.
        Dim Unit As Integer = If(Type = 7 Or Type >= 8, 1, 2)
        Out.Write(CByte(&HE3))
        Out.Write(CUShort(3 + NewValue.Length + OldValue.Length))
        Out.Write(Type)
        Out.Write(CByte(NewValue.Length \ Unit)) : Out.Write(NewValue)
        Out.Write(CByte(OldValue.Length \ Unit)) : Out.Write(OldValue)
    End Sub

    Private Sub Done(ByVal Token As Byte, ByVal Status As UShort, ByVal Command As UShort, ByVal Rows As Long)
        Out.Write(Token) : Out.Write(Status) : Out.Write(Command) : Out.Write(Rows)
    End Sub

    Private Sub ErrorToken(ByVal ex As Exception)
        Dim E As SqlError = TryCast(ex, SqlError)
        If E Is Nothing Then E = New SqlError(50000, 16, ex.Message)
        Dim Text() As Byte = Unicode(E.Message), ServerName() As Byte = Unicode(Environment.MachineName & "\" & Server.Instance)
        Out.Write(CByte(&HAA))
        Out.Write(CUShort(4 + 1 + 1 + 2 + Text.Length + 1 + ServerName.Length + 1 + 4))
        Out.Write(E.Number) : Out.Write(CByte(1)) : Out.Write(E.Severity)
        Out.Write(CUShort(Text.Length \ 2)) : Out.Write(Text)
        Out.Write(CByte(ServerName.Length \ 2)) : Out.Write(ServerName)
        Out.Write(CByte(0))
        Out.Write(1)
    End Sub

    ''' <summary>
    ''' Columns go as int, bit, varbinary(max) or nvarchar(max), after their DataColumn's type.
    ''' </summary>
    Private Sub WriteType(ByVal T As Type)
        If T Is GetType(Integer) Then
            Out.Write(New Byte() {&H26, 4})
        ElseIf T Is GetType(Boolean) Then
            Out.Write(New Byte() {&H68, 1})
        ElseIf T Is GetType(Byte()) Then
            Out.Write(New Byte() {&HA5, &HFF, &HFF})
        Else
            Out.Write(New Byte() {&HE7, &HFF, &HFF}) : Out.Write(Collation)
        End If
    End Sub

    Private Sub WriteValue(ByVal T As Type, ByVal V As Object)
        Dim IsNull As Boolean = V Is Nothing OrElse IsDBNull(V)
        If T Is GetType(Integer) Then
            If IsNull Then Out.Write(CByte(0)) Else Out.Write(CByte(4)) : Out.Write(CInt(V))
        ElseIf T Is GetType(Boolean) Then
            If IsNull Then Out.Write(CByte(0)) Else Out.Write(CByte(1)) : Out.Write(CByte(If(CBool(V), 1, 0)))
        ElseIf IsNull Then
            Out.Write(-1L)
        Else
            Dim B() As Byte = If(T Is GetType(Byte()), CType(V, Byte()), Unicode(CStr(V)))
            Out.Write(CLng(B.Length))
            If B.Length > 0 Then Out.Write(B.Length) : Out.Write(B)
            Out.Write(0)
        End If
    End Sub

    Private Sub ResultSet(ByVal T As DataTable, ByVal DoneToken As Byte, ByVal DoneStatus As UShort)
        Out.Write(CByte(&H81))
        Out.Write(CUShort(T.Columns.Count))
        For Each C As DataColumn In T.Columns
            Out.Write(0) : Out.Write(CUShort(1))
            WriteType(C.DataType)
            Out.Write(CByte(C.ColumnName.Length)) : Out.Write(Unicode(C.ColumnName))
        Next
        For Each Row As DataRow In T.Rows
            Out.Write(CByte(&HD1))
            For Each C As DataColumn In T.Columns
                WriteValue(C.DataType, Row(C))
            Next
        Next
        Done(DoneToken, CUShort(DoneStatus Or &H10), &HC1, T.Rows.Count)
    End Sub

    Private Sub ReturnValue(ByVal Ordinal As Integer, ByVal P As RpcParam)
        Dim T As Type = If(TypeOf P.Value Is Integer OrElse TypeOf P.Value Is Long, GetType(Integer), If(IsDBNull(P.Value), GetType(String), P.Value.GetType))
        Out.Write(CByte(&HAC))
        Out.Write(CUShort(Ordinal))
        Out.Write(CByte(P.Name.Length)) : Out.Write(Unicode(P.Name))
        Out.Write(CByte(1))
        Out.Write(0) : Out.Write(CUShort(1))
        WriteType(T)
        WriteValue(T, P.Value)
    End Sub
End Class
