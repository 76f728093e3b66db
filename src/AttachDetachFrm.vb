' Gives a modal dialog that attaches a database file to a server or detaches a database from one.
' CustomShow fills the detach fields from a given connection, shows the form and returns its
' result. The attach path closes the form with OK only when AttachDataBastToBelroro returns True.
' Detaching shows a message and leaves the form open. DetachDBNameBox.Tag is cleared after either
' action and whenever a server name changes.
Imports PelvaVel.MySqlServer
Imports PelvaVel.SqlEnginesInfo
Friend Class AttachDetachFrm
    ''' <summary>
    ''' Read once for the type and used as the base for the file dialog's default folder.
    ''' </summary>
    Private Shared AppCurrentDir As String = myTools.IOTools.AppCurrentDir()
    ''' <summary>
    ''' A null connection leaves the detach fields empty. An exception while showing is reported and
    ''' turns into DialogResult.None, and the form is closed in every case.
    ''' </summary>
    Shared Function CustomShow(ByVal CurCnn As MyConnection) As DialogResult
        Dim F As New AttachDetachFrm
        Try
            If CurCnn IsNot Nothing Then
                F.DetachDBNameBox.Text = CurCnn.DatabaseName
                F.DetachServerBox.Text = CurCnn.ServerName
            End If
            F.ShowDialog()
            Return F.DialogResult
        Catch ex As Exception
            MyErrorMsgBox(ex, "", False)
            Return DialogResult.None
        Finally
            F.Close()
        End Try
    End Function
    Private Sub AttachBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AttachBtn.Click
        ' The trimmed values are written back into the boxes, so the user sees what was actually
        ' used. If any of the three is empty, the click does nothing.
        AttachDatabaseTxt.Text = AttachDatabaseTxt.Text.Trim
        DataPathTxt.Text = DataPathTxt.Text.Trim
        AttachServerNameBox.Text = AttachServerNameBox.Text.Trim
        If DataPathTxt.Text <> "" And AttachDatabaseTxt.Text <> "" And AttachServerNameBox.Text <> "" Then
            If AttachDataBastToBelroro(AttachServerNameBox.Text, AttachDatabaseTxt.Text, DataPathTxt.Text) Then
                DetachDBNameBox.Tag = Nothing
                Me.DialogResult = DialogResult.OK
                Me.Close()
            End If
        End If
    End Sub
    Private Sub AttachServerNameBox_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles AttachServerNameBox.DropDown
        FillServers(".", CType(sender, ComboBox))
    End Sub
    Private Sub DetachDBNameBox_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles DetachDBNameBox.DropDown
        FillDatabases("", DetachServerBox.Text, DetachDBNameBox, True)
    End Sub
    Private Sub DetachPathTxt_ButtonClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles DetachPathTxt.ButtonClick
        ' Builds a temporary connection to the chosen server and database only to read its
        ' physical file name into the path box.
        DetachPathTxt.Text = (New MyConnection("", DetachServerBox.Text, DetachDBNameBox.Text, 30, True, False, False, 30, 0)).PhyisicalName()
    End Sub
    Private Sub DetachBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DetachBtn.Click
        Dim MouseCur As New MouseCursor(Me, Nothing)
        Try
            ' A failure skips both the success message and the Tag reset, and is shown in the
            ' error box instead.
            DetachDB(DetachServerBox.Text, DetachDBNameBox.Text)
            MyMsgBox(My.Resources.SuccecfulAction, MsgBoxStyle.OkOnly, "", Nothing)
            DetachDBNameBox.Tag = Nothing
        Catch ex As Exception
            MyErrorMsgBox(ex, "", False)
        Finally
            MouseCur.Release()
        End Try
    End Sub
    Private Sub DataPathTxt_ButtonClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles DataPathTxt.ButtonClick
        Try
            With OpenFileDialog1
                .DefaultExt = "mdf"
                .Filter = "Belroro data files|*.mdf|All files|*.*"
                .Multiselect = False
                .Title = ""
                .CheckFileExists = True
                ' With no path yet, the dialog opens in the data folder under the application
                ' directory; otherwise it starts at the current file.
                If DataPathTxt.Text = "" Then
                    .InitialDirectory = AppCurrentDir & "data"
                Else
                    .FileName = DataPathTxt.Text
                End If
                ' Cancelling or an empty selection keeps the existing path.
                If .ShowDialog() = DialogResult.OK AndAlso .FileName <> "" Then DataPathTxt.Text = .FileName
            End With
        Catch ex As Exception
            MyErrorMsgBox(ex, "", False)
        End Try
    End Sub
    Private Sub DetachServerBox_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles DetachServerBox.DropDown
        FillServers(".", CType(sender, ComboBox))
    End Sub

    ''' <summary>
    ''' This handler covers both server boxes, so editing either one resets the database box's Tag.
    ''' </summary>
    Private Sub AttachServerNameBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AttachServerNameBox.TextChanged, DetachServerBox.TextChanged
        DetachDBNameBox.Tag = Nothing
    End Sub

    Private Sub DataPathTxt_EditValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DataPathTxt.EditValueChanged

    End Sub
End Class
