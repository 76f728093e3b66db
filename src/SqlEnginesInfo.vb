''' <summary>
''' Fills combo boxes with SQL Server instances, the other computers that host them, and the
''' databases on one instance. FillSqlServers runs "sqlcmd -L" once, guarded by MustFillSqlServer,
''' and caches the listed names in the shared Servers array. FillServers and FillComputers both read
''' that cache. FillServers and FillDatabases set the combo box Tag to "load", so later calls leave
''' that box as it is until its Tag is cleared. Errors are swallowed, which keeps any items already
''' added.
''' </summary>
Public Class SqlEnginesInfo
    Friend Shared MustFillSqlServer As Boolean = True
    Private Shared Servers() As String = {}
    Private Shared AppCurrentDir As String = myTools.IOTools.AppCurrentDir()
    Private Shared Sub FillSqlServers()
        ' The flag is cleared in Finally, so a scan that failed or found nothing is not run again
        ' unless the flag is set back to True.
        If Not MustFillSqlServer Then Exit Sub
        Dim ms As New MouseCursor(Nothing, Nothing)
        Dim srRun As IO.StreamReader
        Dim str As String
        Dim canAdd As Boolean
        Try
            srRun = myTools.IOTools.RunAFile("sqlcmd.exe", " -L")
            While Not srRun.EndOfStream
                str = Trim(srRun.ReadLine())
                ' Lines before the one containing "servers:" are skipped. After it, each non-blank
                ' trimmed line is stored.
                If canAdd Then
                    If str <> "" Then
                        ' Grows the array by one for each name, e.g. a length of 2 becomes 3 and
                        ' the new name goes into index 2.
                        ReDim Preserve Servers(Servers.Length)
                        Servers(Servers.Length - 1) = str
                    End If
                ElseIf str.ToLower.Contains("servers:") Then
                    canAdd = True
                End If
            End While
            srRun.Close()

        Catch
        Finally
            MustFillSqlServer = False
            ms.Release()
        End Try
    End Sub
    Friend Shared Sub FillServers(ByVal computer As String, ByVal CMB As ComboBox)
        FillSqlServers()
        If CMB.Tag IsNot Nothing Then Exit Sub
        CMB.Items.Clear()
        Dim ms As New MouseCursor(Nothing, Nothing)

        Try
            ' An empty or "." computer means this machine. For example, "PC1\SQLEXPRESS" is shown
            ' as "SQLEXPRESS" when this computer is PC1.
            If computer = "" Or computer = "." Then
                computer = My.Computer.Name
            End If
            For Each str As String In Servers
                If str Is Nothing Then Continue For
                If str.StartsWith(computer & "\") Then
                    CMB.Items.Add(str.Remove(0, (computer & "\").Length))
                ElseIf Not str.Contains("\") And computer = My.Computer.Name Then
                    CMB.Items.Add(str)
                End If
            Next
        Catch
        Finally
            CMB.Tag = "load"
            ms.Release()
        End Try
    End Sub
    ''' <summary>
    ''' Reads the Servers of the one scan, which the first of this or FillServers runs.
    ''' </summary>
    Friend Shared Sub FillComputers(ByVal CMB As ComboBox)
        FillSqlServers()
        CMB.Items.Clear()
        Dim ms As New MouseCursor(Nothing, Nothing)
        Try
            Dim comp As String
            For Each str As String In Servers
                If str IsNot Nothing Then
                    If str.Contains("\") Then
                        ' Keeps the part before the first backslash. Duplicates and the local
                        ' computer are skipped, and entries without a backslash are never listed.
                        comp = str.Split("\"c)(0)
                        If CMB.Items.Contains(comp) = False And comp <> My.Computer.Name Then
                            CMB.Items.Add(comp)
                        End If
                    End If
                End If
            Next

        Catch
        Finally
            ms.Release()
        End Try
    End Sub
    Friend Shared Sub FillDatabases(ByVal computer As String, ByVal server As String, ByVal CMB As ComboBox, ByVal ConnectWithUser As Boolean)
        If CMB.Tag IsNot Nothing Then Exit Sub
        Dim ms As New MouseCursor(Nothing, Nothing)
        Dim cmm As MySqlServer.CustomCommand
        Dim Conn As MySqlServer.MyConnection
        Dim dat As DataTable

        Try
            CMB.Items.Clear()
            ' An empty server name leaves the box empty, but Finally still tags it "load".
            If server = "" Then Exit Sub
            Conn = New MySqlServer.MyConnection(computer, server, "master", 10, ConnectWithUser, False, False, 30, 0)
            ' Uses a connection to master and lists every database whose owner_sid is not 0x01,
            ' adding each first column value as an item.
            cmm = New MySqlServer.CustomCommand("select name from sys.databases where owner_sid<>0x01", Conn, CommandType.Text, Nothing, True, True, 10)
            dat = cmm.Fill()
            For Each Row As DataRow In dat.Rows
                CMB.Items.Add(Row(0))
            Next

        Catch ex As Exception
        Finally
            CMB.Tag = "load"
            ms.Release()
        End Try

    End Sub

End Class
