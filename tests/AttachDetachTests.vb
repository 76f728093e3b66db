''' <summary>
''' The attach / detach window (AttachDetachFrm) over BelroroSqlSetting, from its picture.
''' </summary>
Public Class AttachDetachTests
    ''' <summary>
    ''' Fills a throwaway combo box through FillDatabases and reads its items back as strings, so
    ''' each test can check whether a database name is on the server before and after the window
    ''' acts.
    ''' </summary>
    Private Shared Function DatabaseList() As String()
        Dim Box As New ComboBox
        SqlEnginesInfo.FillDatabases("", Server, Box, True)
        Return Box.Items.Cast(Of String).ToArray
    End Function

    <Fact>
    Public Sub AttachShowsTheDatabaseAndDetachRemovesIt()
        SaveDefault(NewDatabase())
        Dim Name As String = Nothing
        Dim FileName As String = NewDataFile(Name)
        ' The handler fills the attach fields with the server, the new data file and its lowercase
        ' name, then clicks Attach; it runs while the window opened by the picture click below is
        ' modal.
        Using Main As New MainForm, D As New Dialogs(Sub(F, Text)
                                                         Dim A As AttachDetachFrm = CType(F, AttachDetachFrm)
                                                         A.AttachServerNameBox.Text = Server
                                                         A.DataPathTxt.Text = FileName
                                                         A.AttachDatabaseTxt.Text = Name
                                                         Raise(A.AttachBtn)
                                                     End Sub)
            Raise(Main.AttachDetachIMG)
        End Using
        Assert.Contains(Name, DatabaseList)

        ' In the second half the saved default names the database just attached, which the detach
        ' side of the window is expected to pick up.
        SaveDefault(New MyConnection(".", Server, Name, 5, False, False, False, 30, 0))
        Dim PathShown As String = Nothing
        Using Main As New MainForm, D As New Dialogs(Sub(F, Text)
                                                         If TypeOf F Is AttachDetachFrm Then
                                                             Dim A As AttachDetachFrm = CType(F, AttachDetachFrm)
                                                             ' Clicking the path box's first button must fill in
                                                             ' the database's data file, compared with FileName
                                                             ' after the form closes. After detaching, Cancel
                                                             ' closes the window, and every other form, such as
                                                             ' the confirmation and result boxes, is answered OK.
                                                             A.DetachPathTxt.PerformClick(A.DetachPathTxt.Properties.Buttons(0))
                                                             PathShown = A.DetachPathTxt.Text
                                                             Raise(A.DetachBtn)
                                                             A.DialogResult = DialogResult.Cancel
                                                         Else
                                                             Dialogs.Answer(F, DialogResult.OK)
                                                         End If
                                                     End Sub)
            Raise(Main.AttachDetachIMG)
            ' Shown(0) is the window itself, recorded by its Name since it has no msgbox_text, so
            ' Shown(1) is the first message box after it.
            Assert.Equal(Texts.SuccecfulAction, D.Shown(1))
        End Using
        Assert.Equal(FileName, PathShown)
        Assert.DoesNotContain(Name, DatabaseList)
    End Sub

    <Fact>
    Public Sub AnEmptyFieldAttachesNothingAndABadFileShowsItsError()
        ' A fresh lowercase name that is never created on disk, so no database by it can exist
        ' beforehand.
        Dim Name As String = "t" & Guid.NewGuid.ToString("N").Substring(0, 10)
        Dim StillOpen As Boolean
        Using D As New Dialogs(Sub(F, Text)
                                   If TypeOf F Is AttachDetachFrm Then
                                       Dim A As AttachDetachFrm = CType(F, AttachDetachFrm)
                                       A.AttachServerNameBox.Text = Server
                                       A.AttachDatabaseTxt.Text = Name
                                       ' The first click has an empty data path. The second names
                                       ' a file that does not exist, and StillOpen records that
                                       ' the window stays visible after the server's error.
                                       Raise(A.AttachBtn)
                                       A.DataPathTxt.Text = "/nonexistent/hesab.mdf"
                                       Raise(A.AttachBtn)
                                       StillOpen = A.Visible
                                       A.DialogResult = DialogResult.Cancel
                                   Else
                                       Dialogs.Answer(F, DialogResult.OK)
                                   End If
                               End Sub)
            ' CustomShow(Nothing) opens the window without a main form. Exactly two entries are
            ' expected: the window and one message box. So the empty-path click showed nothing,
            ' and only the bad file brought up the server's text.
            AttachDetachFrm.CustomShow(Nothing)
            Assert.Equal(2, D.Shown.Count)
            Assert.Contains("Unable to open the physical file", D.Shown(1))
        End Using
        Assert.True(StillOpen)
        Assert.DoesNotContain(Name, DatabaseList)
    End Sub
End Class
