''' <summary>
''' Lets the user pick a computer, server instance and database, tests the resulting connection, and
''' keeps a most-recent-first list of connection strings in the local settings lines. CustomShow
''' drives the flow. It opens a fresh instance as a dialog and loads the list through FillRecentBox.
''' After OKBTN_Click accepts a connection that tests valid, CustomShow rebuilds that connection
''' from the same fields, moves it to the top of the list and rewrites the stored lines with
''' SaveAllRecent. Each selection box fills on drop-down from the boxes above it, and picking a
''' recent entry copies its parsed parts into them.
''' </summary>
Friend Class ServerSelectForm
    Private Shared DefaultConnection As PelvaVel.MySqlServer.MyConnection
    Private Shared AppCurrentDir As String = myTools.IOTools.AppCurrentDir

    Private Sub ServerSelectForm_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        ' Shift+Enter acts as pressing OK, while Enter inside the selection boxes only moves
        ' focus.
        If Asc(e.KeyChar) = Keys.Enter And My.Computer.Keyboard.ShiftKeyDown Then
            Me.InvokeOnClick(Me.OKBTN, New System.EventArgs)
        End If
    End Sub

    Private Sub FillRecentBox()
        Me.RecentConfigBox.Items.Clear()
        Try
            Dim s() As String = MySetting.GetAllLocalSettingLines

            For Each line As String In s
                If line.ToLower.StartsWith("0*/cnnstring") Then
                    Dim n As New PelvaVel.MyObjects.ComboItem(line.ToLower.Substring(3, "cnnstring00".Length), line.Remove(0, "0*/cnnstring00/*".Length))
                    Me.RecentConfigBox.Items.Add(n)
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ServersBox_DropDown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ServersBox.DropDown
        SqlEnginesInfo.FillServers(Me.CompuresBox.Text.Trim, CType(sender, System.Windows.Forms.ComboBox))
    End Sub

    Private Sub CompuresBox_DropDown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CompuresBox.DropDown
        SqlEnginesInfo.FillComputers(CType(sender, System.Windows.Forms.ComboBox))
        ' Computers are gathered only on the first drop-down, and unhooking the handler keeps that
        ' list for later openings.
        RemoveHandler Me.CompuresBox.DropDown, AddressOf CompuresBox_DropDown
    End Sub

    Private Sub CompuresBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CompuresBox.TextChanged
        ' Tags on the dependent boxes are cleared so they do not carry over to another computer.
        Me.ServersBox.Tag = Nothing
        Me.DatabasesBox.Tag = Nothing
    End Sub

    Private Sub OKBTN_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKBTN.Click
        Try
            ' A failed test keeps the dialog open so the user can correct the fields.
            Dim conn As New MySqlServer.MyConnection(Me.CompuresBox.Text, Me.ServersBox.Text, Me.DatabasesBox.Text, CType(Me.ConnectionTimeOutTxt.EditValue, Integer), False, False, False, 30, 0)
            Select Case conn.TestConectivity
                Case MySqlServer.MyConnection.ConectionConectivityEnum.Valid
                    Me.DialogResult = Windows.Forms.DialogResult.OK
                    ' CustomShow reads SelectForm's controls after ShowDialog returns, so the form
                    ' must not be disposed here.
                    Me.Hide()
                Case Else
                    MyMsg.MyErrorMsgBox(My.Resources.Resources.ErrMSGNoAvailableConnection, Nothing)
            End Select
        Catch ex As Exception
            MyMsg.MyErrorMsgBox(ex, "", False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the connection built from the dialog's fields, the CurrentConnection passed in if
    ''' the user cancels, or Nothing on an exception. Me only owns the wait cursor.
    ''' </summary>
    Public Function CustomShow( _
        ByVal CurrentConnection As PelvaVel.MySqlServer.MyConnection _
        ) _
        As PelvaVel.MySqlServer.MyConnection

        Dim SelectForm As New ServerSelectForm
        Dim M As New MouseCursor(Me, Nothing)
        Try
            SelectForm.FillRecentBox()
            If CurrentConnection IsNot Nothing Then
                SelectForm.OldServerNameBox.Text = CurrentConnection.ComputerName & "\" & CurrentConnection.ServerName
                SelectForm.OldDatabaseNameBox.Text = CurrentConnection.DatabaseName
            End If

            SelectForm.ShowDialog()
            ' The Finally block still releases the cursor and disposes the form on this early
            ' return.
            If SelectForm.DialogResult <> DialogResult.OK Then SelectForm.Close() : Return CurrentConnection

            Dim NewConnection As New PelvaVel.MySqlServer.MyConnection( _
            SelectForm.CompuresBox.Text, _
            SelectForm.ServersBox.Text, _
            SelectForm.DatabasesBox.Text, _
            CType(SelectForm.ConnectionTimeOutTxt.EditValue, Integer), False, False, False, 30, 0)

            ' The match ignores case, so reusing an entry moves it to the top. From B, A, C,
            ' choosing A gives A, B, C.
            Dim NewCnnString As String = NewConnection.CnnStringDisplay.ToLower
            For Each Item As MyObjects.ComboItem In SelectForm.RecentConfigBox.Items
                If Item.DisplayText.ToLower = NewCnnString Then
                    SelectForm.RecentConfigBox.Items.Remove(Item)
                    Exit For
                End If
            Next
            ' The new item has no key. SaveAllRecent numbers entries by position, so after a save
            ' the top entry is stored as cnnstring00, which RemoveFromListBtn_Click refuses to
            ' remove.
            SelectForm.RecentConfigBox.Items.Insert(0, New PelvaVel.MyObjects.ComboItem(Nothing, NewConnection.CnnStringDisplay))
            SelectForm.SaveAllRecent()

            Return NewConnection
        Catch ex As Exception
            MyMsg.MyErrorMsgBox(ex, "", False)
            Return Nothing
        Finally
            M.Release()
            SelectForm.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Keeps all non-connection lines in their order and replaces every connection line with the
    ''' items of RecentConfigBox.
    ''' </summary>
    Private Sub SaveAllRecent()
        Dim AllLines() As String = MySetting.GetAllLocalSettingLines
        Dim NewLines(AllLines.Length - 1) As String

        Dim NextLine As Integer = 0
        Dim CnnLines As Integer

        ' Moves non-connection lines to the front. For example, with 5 lines of which 2 are
        ' connections, 3 are kept and CnnLines is 2.
        For i As Integer = 0 To AllLines.Length - 1
            If Not AllLines(i).ToLower.StartsWith("0*/cnnstring") Then
                ' i - CnnLines is the next free slot, because each connection line already seen
                ' shifts later lines down by one.
                NewLines(i - CnnLines) = AllLines(i)
            Else
                CnnLines += 1
            End If
        Next

        ReDim Preserve NewLines(NewLines.Length - CnnLines - 1)
        NextLine = NewLines.Length

        ReDim Preserve NewLines(NewLines.Length + Me.RecentConfigBox.Items.Count - 1)

        For i As Integer = 0 To Me.RecentConfigBox.Items.Count - 1
            ' With 3 kept lines and 2 items, indexes 3 and 4 get cnnstring00 and cnnstring01. Keys
            ' follow list position, not the keys the items were loaded with.
            NewLines(NextLine) = "0*/cnnstring" + Format(i, "00") + "/*" & Me.RecentConfigBox.Items.Item(i).DisplayText
            NextLine += 1
        Next

        MySetting.SaveAllLocalSettingLines(NewLines)

    End Sub

    Private Sub RemoveFromListBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveFromListBtn.Click
        Try
            If Me.RecentConfigBox.SelectedIndex >= 0 Then
                Dim c As PelvaVel.MyObjects.ComboItem = CType(Me.RecentConfigBox.SelectedItem, PelvaVel.MyObjects.ComboItem)
                If c.Value = "cnnstring00" Then
                    MyMsg.MyErrorMsgBox(My.Resources.Resources.ErrMsgDefaultConnectionStrCantRemove, Nothing)
                    Exit Sub
                End If
                ' The stored line is deleted before the item leaves the list, so if the deletion
                ' throws, the list is unchanged.
                MySetting.FileDeleteSetting(CStr(c.Value), MySetting.SettingType.Local)
                Me.RecentConfigBox.Items.Remove(RecentConfigBox.SelectedItem)
            End If
        Catch ex As Exception
            MyMsg.MyErrorMsgBox(ex, "", False)
        End Try
    End Sub

    Private Sub RecentConfigBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles CompuresBox.KeyPress, DatabasesBox.KeyPress, RecentConfigBox.KeyPress, _
        ServersBox.KeyPress
        If e.KeyChar = vbCr Then
            myTools.VisualTools.NextFocus(Me, sender)
        End If
    End Sub

    Private Sub RecentConfigBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RecentConfigBox.SelectedIndexChanged
        Try
            If Me.RecentConfigBox.SelectedIndex >= 0 Then

                Dim Item As PelvaVel.MyObjects.ComboItem = CType(Me.RecentConfigBox.SelectedItem, PelvaVel.MyObjects.ComboItem)
                ' The stored text is parsed back into its parts, and if parsing throws, the fields
                ' keep their values. Changing the computer text first fires
                ' CompuresBox_TextChanged before the other boxes are set.
                Dim C As New PelvaVel.MySqlServer.MyConnection(Item.DisplayText, False, False, False, 30, 0)
                Me.ConnectionTimeOutTxt.EditValue = C.ConnectionTimeOut

                Me.CompuresBox.Text = C.ComputerName

                Me.ServersBox.Text = C.ServerName

                Me.DatabasesBox.Text = C.DatabaseName

            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ServersBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ServersBox.TextChanged
        Me.DatabasesBox.Tag = Nothing
    End Sub

    Private Sub DatabasesBox_DropDown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DatabasesBox.DropDown
        SqlEnginesInfo.FillDatabases(Me.CompuresBox.Text.Trim, Me.ServersBox.Text, DatabasesBox, False)
    End Sub

    Public Shared Function UserMakesNewConnection() As PelvaVel.MySqlServer.MyConnection
        ' The default instance only hosts the call. Passing Nothing makes a cancel return Nothing.
        Return My.Forms.ServerSelectForm.CustomShow(Nothing)
    End Function
End Class
