''' <summary>
''' Lets the user choose where a restore goes: either the server and database of the connection
''' passed in, or another pair entered on the advanced tab. The restore form is then opened with a
''' new connection built from that choice. CustomShow fills both sets of fields from the given
''' connection and keeps its timeout for later. The drop-down handlers fill the server and database
''' lists only when each list is opened.
''' </summary>
Friend Class RestoreOptionFrm
    ''' <summary>
    ''' Copied from the default connection in CustomShow and left at zero when none is given; both
    ''' connections built on restore reuse it.
    ''' </summary>
    Private ConnectionTimeOut As Integer

    Public Shared Function CustomShow(ByVal DefaultCnn As MySqlServer.MyConnection) As DialogResult
        Dim res As DialogResult = Nothing
        With New RestoreOptionFrm
            Try
                If DefaultCnn IsNot Nothing Then
                    .OldServerNameBox.Text = DefaultCnn.ServerName
                    .OldDatabaseNameBox.Text = DefaultCnn.DatabaseName
                    .RestoreDatabaseTxt.Text = DefaultCnn.DatabaseName
                    .RestoreServerBox.Text = DefaultCnn.ServerName
                    .ConnectionTimeOut = DefaultCnn.ConnectionTimeOut
                End If
                .ShowDialog()
                res = .DialogResult
            Catch ex As Exception
                MyMsg.MyErrorMsgBox(ex, "", False)
                ' An exception while filling or showing the form yields None instead of the
                ' dialog's own result.
                res = DialogResult.None
            Finally
                .Close()
                .Dispose()
            End Try
        End With
        Return res
    End Function
    Private Sub RestoreBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RestoreBtn.Click
        Dim cnn As MySqlServer.MyConnection
        ' Only the advanced tab uses the editable boxes; any other selected tab restores to the
        ' original server and database.
        If RestoreTab.SelectedTab Is AdvTab Then
            cnn = New MySqlServer.MyConnection(String.Empty, _
                                               RestoreServerBox.Text, _
                                               RestoreDatabaseTxt.Text, _
                                               ConnectionTimeOut, _
                                               True, False, False, 30, 0)
        Else

            cnn = New MySqlServer.MyConnection(String.Empty, _
                                               OldServerNameBox.Text, _
                                               OldDatabaseNameBox.Text, _
                                               ConnectionTimeOut, _
                                               True, False, False, 30, 0)
        End If
        RestoreForm.CustomShow(cnn)
    End Sub

    Private Sub RestoreServerBox_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles RestoreServerBox.DropDown
        SqlEnginesInfo.FillServers(".", sender)
    End Sub

    Private Sub RestoreDatabaseTxt_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles RestoreDatabaseTxt.DropDown
        ' Lists the databases of whatever server is currently typed, so the server box should be
        ' set first.
        SqlEnginesInfo.FillDatabases(".", RestoreServerBox.Text, sender, False)
    End Sub

  
    Private Sub RestoreServerBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RestoreServerBox.TextChanged
        RestoreDatabaseTxt.Tag = Nothing
    End Sub
End Class
