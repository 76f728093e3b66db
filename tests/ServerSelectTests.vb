''' <summary>
''' Picking the server and database (ServerSelectForm, SqlEnginesInfo) and the recent list.
''' </summary>
Public Class ServerSelectTests
    <Fact>
    Public Sub OkWithAWorkingDatabaseMakesItCurrentAndFirstInTheRecentList()
        Dim Cnn As MyConnection = NewDatabase()
        Dim Old As New MyConnection(".", Server, "olddatabase", 15, False, False, False, 30, 0)
        ' Clearing the local setting lines first means that, after SaveDefault, the recent list
        ' holds only Old.
        MySetting.SaveAllLocalSettingLines({})
        SaveDefault(Old)
        Dim Lists As New List(Of Object)
        Dim Chosen As MyConnection
        Using Main As New MainForm, D As New Dialogs(Sub(F, Text)
                              Dim S As ServerSelectForm = CType(F, ServerSelectForm)
                              ' Opening the computer and server drop-downs fills the server list,
                              ' whose items are collected to check that Server appears.
                              Raise(S.CompuresBox, "OnDropDown")
                              Raise(S.ServersBox, "OnDropDown")
                              Lists.AddRange(S.ServersBox.Items.Cast(Of Object))
                              ' With the unknown host "nohost" the database drop-down must come up
                              ' empty instead of failing.
                              S.CompuresBox.Text = "nohost"
                              S.ServersBox.Text = Server
                              Raise(S.DatabasesBox, "OnDropDown")
                              Assert.Empty(S.DatabasesBox.Items)
                              ' Clearing the host lets the database list fill from Server, and
                              ' those names are also collected.
                              S.CompuresBox.Text = ""
                              Raise(S.DatabasesBox, "OnDropDown")
                              Lists.AddRange(S.DatabasesBox.Items.Cast(Of Object))
                              S.DatabasesBox.Text = Cnn.DatabaseName
                              ' OK with a working database closes the window and returns the new
                              ' connection to MainForm.
                              Raise(S.OKBTN)
                          End Sub)
            Raise(Main.ServerSelectIMG)
            Chosen = Main.CurrentCNN
            ' The chosen connection becomes MainForm's current connection and is the very same
            ' object as CustomCommand.R_DefaultConnection.
            Assert.Same(Chosen, CustomCommand.R_DefaultConnection)
        End Using
        Assert.Contains(Server, Lists)
        Assert.Contains(Cnn.DatabaseName, Lists)
        Assert.Equal(Cnn.DatabaseName, Chosen.DatabaseName)
        ' The lines are keyed cnnstring00, cnnstring01 and so on. The new choice takes 00 and Old
        ' moves to 01, so the recent list runs newest first. Exactly two lines means nothing else
        ' was stored.
        Assert.Equal({"0*/cnnstring00/*" & Chosen.CnnStringDisplay, "0*/cnnstring01/*" & Old.CnnStringDisplay}, MySetting.GetAllLocalSettingLines)
        ' Reading the default back from the settings gives the new database, so the choice was
        ' saved and not only held in memory.
        Assert.Equal(Cnn.DatabaseName, BelroroSqlSetting.GetDefaultConnection(False).DatabaseName)
    End Sub

    <Fact>
    Public Sub OkWithAWrongDatabaseShowsTheNoConnectionMessage()
        SaveDefault(NewDatabase())
        Dim Chosen As MyConnection
        Using D As New Dialogs(Sub(F, Text)
                                   If TypeOf F Is ServerSelectForm Then
                                       Dim S As ServerSelectForm = CType(F, ServerSelectForm)
                                       S.ServersBox.Text = Server
                                       S.DatabasesBox.Text = "nosuchdatabase"
                                       ' The timeout box is set to 5 so the failing connection
                                       ' attempt stays short.
                                       S.ConnectionTimeOutTxt.EditValue = 5D
                                       Raise(S.OKBTN)
                                       ' A failed connection keeps the window open, so the handler
                                       ' must cancel it itself.
                                       Assert.True(S.Visible)
                                       S.DialogResult = DialogResult.Cancel
                                   Else
                                       Dialogs.Answer(F, DialogResult.OK)
                                   End If
                               End Sub)
            Dim Current As MyConnection = BelroroSqlSetting.GetDefaultConnection(False)
            Chosen = New ServerSelectForm().CustomShow(Current)
            ' Cancelling returns the same connection object that was passed in.
            Assert.Same(Current, Chosen)
            ' The select window is the first entry in Shown, so the no-connection message is the
            ' second.
            Assert.Equal(Texts.ErrMSGNoAvailableConnection, D.Shown(1))
        End Using
    End Sub

    <Fact>
    Public Sub RemoveFromListRefusesTheDefaultAndRemovesAnother()
        Dim Other As New MyConnection(".", Server, "otherdatabase", 15, False, False, False, 30, 0)
        ' The recent list starts with two entries, with defaultdatabase at 00, which is the
        ' default connection.
        MySetting.SaveAllLocalSettingLines({"0*/cnnstring00/*" & New MyConnection(".", Server, "defaultdatabase", 15, False, False, False, 30, 0).CnnStringDisplay, "0*/cnnstring01/*" & Other.CnnStringDisplay})
        Using D As New Dialogs(Sub(F, Text)
                                   If TypeOf F Is ServerSelectForm Then
                                       Dim S As ServerSelectForm = CType(F, ServerSelectForm)
                                       S.RecentConfigBox.SelectedIndex = 1
                                       ' Selecting a recent entry fills the database box from that
                                       ' entry.
                                       Assert.Equal("otherdatabase", S.DatabasesBox.Text)
                                       S.RecentConfigBox.SelectedIndex = 0
                                       ' Removing entry 0, the default, is refused with a message
                                       ' and leaves the list unchanged.
                                       Raise(S.RemoveFromListBtn)
                                       S.RecentConfigBox.SelectedIndex = 1
                                       ' Removing entry 1 succeeds, which leaves exactly one item.
                                       Raise(S.RemoveFromListBtn)
                                       Assert.Equal(1, S.RecentConfigBox.Items.Count)
                                       S.DialogResult = DialogResult.Cancel
                                   Else
                                       Dialogs.Answer(F, DialogResult.OK)
                                   End If
                               End Sub)
            ' Passing Nothing shows the window without a current connection.
            Call New ServerSelectForm().CustomShow(Nothing)
            Assert.Equal(Texts.ErrMsgDefaultConnectionStrCantRemove, D.Shown(1))
        End Using
        ' The default is still defaultdatabase, and only one setting line remains, so the removal
        ' was saved.
        Assert.Equal("defaultdatabase", BelroroSqlSetting.GetDefaultConnection(False).DatabaseName)
        Assert.Single(MySetting.GetAllLocalSettingLines)
    End Sub
End Class
