Imports System.Drawing

''' <summary>
''' Update packages: scripts (SQLDataBaseUpdate), grid and print layouts and filters
''' (PackageUpdatesform.GridLayout), the package window and the picture viewer.
''' </summary>
Public Class PackageTests
    Private Shared Function Files(ByVal ParamArray NamesAndTexts() As String) As String
        Files = NewFolder()
        For I As Integer = 0 To NamesAndTexts.Length - 2 Step 2
            File.WriteAllText(Files & NamesAndTexts(I), NamesAndTexts(I + 1))
        Next
    End Function

    ''' <summary>
    ''' Sorted, so assertions do not depend on the order rows are stored in.
    ''' </summary>
    Private Shared Function Names(ByVal FileName As String, ByVal Table As String, ByVal Column As String) As String()
        Return Rows(FileName, Table).Select(Function(R) CStr(R(Column))).OrderBy(Function(N) N).ToArray
    End Function

    ''' <summary>
    ''' The list is returned from inside the Using, and it stays readable after Dispose. A handler
    ''' failure still throws at Dispose before the caller gets it.
    ''' </summary>
    Private Shared Function Run(ByVal Switch As String, ByVal Folder As String) As List(Of String)
        Using F As New MainForm, D As New Dialogs
            F.DoCommand(Switch, Folder)
            Return D.Shown
        End Using
    End Function

    <Fact>
    Public Sub UpdateSwitchRunsEachTopLevelScriptOnceInNameOrder()
        Dim FileName As String = Nothing
        SaveDefault(NewDatabase(FileName))
        ' b.sql has "GO" and "go" separator lines and a trailing one; notes.txt and sub/c.sql must
        ' be skipped. The expected three batches show that case-insensitive name order puts A.sql
        ' before b.sql and that no empty batch is added after the last separator.
        Dim Folder As String = Files("b.sql", "print 'b1'" & vbCrLf & "GO" & vbCrLf & "print 'b2'" & vbCrLf & "go" & vbCrLf, "A.sql", "print 'a'", "notes.txt", "print 'no'")
        Directory.CreateDirectory(Folder & "sub")
        File.WriteAllText(Folder & "sub/c.sql", "print 'c'")
        ' A successful update shows no message box at all.
        Assert.Empty(Run("update", Folder))
        Assert.Equal({"print 'a'", "print 'b1'", "print 'b2'"}, Batches(FileName))
        ' A second update on an empty folder must leave the three earlier batches untouched.
        Run("update", NewFolder())
        Assert.Equal(3, Batches(FileName).Length)
    End Sub

    <Fact>
    Public Sub UpdateOnAMissingFolderShowsTheErrorAndTheNextSwitchRuns()
        Dim FileName As String = Nothing
        SaveDefault(NewDatabase(FileName))
        Dim Folder As String = Files("a.sql", "print 'next'")
        Using F As New MainForm, D As New Dialogs
            ' The first switch names a folder that does not exist. Its error must mention it and
            ' be the only message, and /uploadfiles must still run.
            CallPrivate(F, "InitializeProgram", " /update=" & CommandPath(Folder & "missing") & " /uploadfiles=" & CommandPath(Folder))
            Assert.Contains("missing", D.Shown.Single)
        End Using
        Assert.Equal({"print 'next'"}, Batches(FileName))
    End Sub

    <Fact>
    Public Sub AFailingScriptShowsItsErrorAndStopsTheRestOfThePackage()
        Dim FileName As String = Nothing
        SaveDefault(NewDatabase(FileName))
        ' 2.sql raises a severity 16 error. Only 1.sql's batch may remain, and no grid or print
        ' layout may be loaded, so the failure stops every later step of the package.
        Dim Folder As String = Files("1.sql", "print 'one'", "2.sql", "raiserror('column missing', 16, 1)", "3.sql", "print 'three'", "grid.1", "<layout />", "report.p1", "<print />")
        Dim Shown As List(Of String) = Run("package+", Folder)
        Assert.Contains("2.sql", Shown.Single)
        Assert.Contains("column missing", Shown.Single)
        Assert.Equal({"print 'one'"}, Batches(FileName))
        Assert.Empty(Rows(FileName, "GridLayouts"))
        Assert.Empty(Rows(FileName, "PrintLayouts"))
    End Sub

    <Fact>
    Public Sub PackageNewRunsTheScriptsOnceThenAddsOnlyNewLayouts()
        Dim FileName As String = Nothing
        SaveDefault(NewDatabase(FileName))
        ' Preloads grid layout "old". The package then has a second "old", a "new" one, a print
        ' layout, a filter and a script.
        Run("addlayouts", Files("old.1", "<old />"))
        Dim Folder As String = Files("1.sql", "print 'one'", "old.1", "<old again />", "new.1", "<new />", "report.p2", "<print />", "sums.f3", "/*Sums/*" & vbCrLf & "Amount" & vbCrLf & "" & vbCrLf & "Amount > 0" & vbCrLf)
        Run("packagenew", Folder)
        Assert.Equal({"print 'one'"}, Batches(FileName))
        ' Exactly one "old" row survives next to "new", so packagenew skips layouts whose name
        ' already exists.
        Assert.Equal({"new", "old"}, Names(FileName, "GridLayouts", "LayoutName"))
        Assert.Equal({"report"}, Names(FileName, "PrintLayouts", "LayoutName"))
        Assert.Equal({"Sums"}, Names(FileName, "GridLayoutFilters", "DisplayText"))
    End Sub

    <Fact>
    Public Sub LayoutModesAddAllAddOnlyNewOrReplaceTheCategory()
        Dim FileName As String = Nothing
        SaveDefault(NewDatabase(FileName))
        ' The number after the dot becomes the layout's FKID category, as the FKIDs 7, 7 and 8
        ' checked below show. x.txt is not a layout and is ignored.
        Dim Folder As String = Files("x.7", "<x />", "y.7", "<y />", "z.8", "<z />", "x.txt", "not a layout")
        Run("addlayouts", Files("kept.8", "<kept />"))
        ' One kept.8 row plus two full addlayouts runs of three gives 7 rows, so addlayouts adds
        ' duplicates. Each run reports the number it added.
        Assert.Equal({String.Format(Texts.UpdateGridLayoutsComplete, 3)}, Run("addlayouts", Folder))
        Run("addlayouts", Folder)
        Assert.Equal(7, Rows(FileName, "GridLayouts").Length)
        ' Every name already exists, so addnewlayouts adds nothing and shows no message.
        Assert.Empty(Run("addnewlayouts", Folder))
        Assert.Equal(7, Rows(FileName, "GridLayouts").Length)
        ' Replacing clears categories 7 and 8 before adding, so kept.8 and the duplicates go,
        ' leaving x, y and z with FKIDs 7, 7 and 8.
        Run("replacelayouts", Folder)
        Assert.Equal({"x", "y", "z"}, Names(FileName, "GridLayouts", "LayoutName"))
        Assert.Equal({7, 7, 8}, Rows(FileName, "GridLayouts").Select(Function(R) CInt(R("FKID"))).OrderBy(Function(N) N).ToArray)
    End Sub

    <Fact>
    Public Sub PrintLayoutsGoUnderTheirLowercaseNamesByCategory()
        Dim FileName As String = Nothing
        SaveDefault(NewDatabase(FileName))
        ' Invoice.p12 must be stored as "invoice" with FKID 12, and manual.pdf is ignored. After
        ' the add-new and replace runs there is still a single row.
        Dim Folder As String = Files("Invoice.p12", "<invoice />", "manual.pdf", "not a layout")
        Assert.Equal({String.Format(Texts.UpdatePrintLayoutsComplete, 1)}, Run("addprintlayouts", Folder))
        Run("addnewprintlayouts", Folder)
        Run("replaceprintlayouts", Folder)
        Dim Layout As DataRow = Rows(FileName, "PrintLayouts").Single
        Assert.Equal("invoice", Layout("LayoutName"))
        Assert.Equal(12, CInt(Layout("FKID")))
    End Sub

    <Fact>
    Public Sub AFilterFileArrivesAsOneFilterWithItsRows()
        Dim FileName As String = Nothing
        SaveDefault(NewDatabase(FileName))
        Dim Text As String = "/*Large sales/*" & vbCrLf & "Amount" & vbCrLf & "more than" & vbCrLf & "Amount > 1000" & vbCrLf & "Date" & vbCrLf & "after" & vbCrLf & "Date > '1403/01/01'" & vbCrLf
        Dim Folder As String = Files("sales.f4", Text)
        Assert.Equal({String.Format(Texts.UpdateGridFilterssComplete, 1)}, Run("addfilter", Folder))
        Run("replacefilter", Folder)
        Dim Filter As DataRow = Rows(FileName, "GridLayoutFilters").Single
        Assert.Equal("Large sales", Filter("DisplayText"))
        ' The filter's LayoutId is taken from the .f4 extension. addfilter then replacefilter must
        ' leave one filter, not two.
        Assert.Equal(4, CInt(Filter("LayoutId")))
        Dim Lines = Rows(FileName, "GridLayoutFilterRows").Select(Function(R) CStr(R("Field")) & ": " & CStr(R("FilterText")))
        Assert.Equal({"Amount: Amount > 1000", "Date: Date > '1403/01/01'"}, Lines)
    End Sub

    <Fact>
    Public Sub PackageWindowCountsTheFolderAndLoadsTheCheckedParts()
        Dim FileName As String = Nothing
        SaveDefault(NewDatabase(FileName))
        Dim Folder As String = Files("1.sql", "print 'one'", "2.sql", "print 'two'", "sql.txt", "Adds the sums", "grid.3", "<grid />", "report.p3", "<print />", "sums.f3", "/*Sums/*" & vbCrLf & "Amount" & vbCrLf & "" & vbCrLf & "Amount > 0" & vbCrLf)
        Dim Counts As String = Nothing, Cleared As String = Nothing
        Using Main As New MainForm, D As New Dialogs(Sub(F, Text)
                                   If TypeOf F Is PackageUpdatesform Then
                                       Dim P As PackageUpdatesform = CType(F, PackageUpdatesform)
                                       P.PackagePath.Text = Folder
                                       ' Setting the path fills the counts: 2 scripts, then 1 each
                                       ' of grid, print and filter. Both checkboxes start checked,
                                       ' and the text of sql.txt becomes the description rather
                                       ' than running as a script.
                                       Counts = String.Join(",", P.SqlQtyLbl.Text, P.GridLayQtyLbl.Text, P.PrintLayQtyLbl.Text, P.FilterQtyLbl.Text, P.SqlUpdateChk.Checked, P.GridLayChk.Checked, P.SqlUpdateDesciptionTxt.Text)
                                       ' With filters unchecked and LayRepOpt chosen, OK must load
                                       ' the scripts and layouts but no filters.
                                       P.FilterChk.Checked = False
                                       P.LayRepOpt.Checked = True
                                       Raise(P.OkBtn)
                                       ' A missing folder must clear the script count to empty and
                                       ' disable OK.
                                       P.PackagePath.Text = Folder & "missing"
                                       Cleared = String.Join(",", P.SqlQtyLbl.Text, P.OkBtn.Enabled)
                                       P.DialogResult = DialogResult.Cancel
                                   Else
                                       Dialogs.Answer(F, DialogResult.OK)
                                   End If
                               End Sub)
            Raise(Main.PackageIMG)
        End Using
        Assert.Equal("2,1,1,1,True,True,Adds the sums", Counts)
        Assert.Equal(",False", Cleared)
        Assert.Equal({"print 'one'", "print 'two'"}, Batches(FileName))
        Assert.Equal({"grid"}, Names(FileName, "GridLayouts", "LayoutName"))
        Assert.Equal({"report"}, Names(FileName, "PrintLayouts", "LayoutName"))
        Assert.Empty(Rows(FileName, "GridLayoutFilters"))
    End Sub

    <Fact>
    Public Sub PackageWindowShowsThePicturesAndTheViewerStepsThroughThem()
        Dim Folder As String = NewFolder()
        Dim Pictures() As String = {"lay", "lay1", "lay2", "print"}
        For I As Integer = 0 To 3
            ' Four bitmaps 10 to 13 pixels wide, so each picture is told apart by its width;
            ' lay.txt holds the grid pictures' caption.
            Using B As New Bitmap(10 + I, 8)
                B.Save(Folder & Pictures(I) & ".bmp", Imaging.ImageFormat.Bmp)
            End Using
        Next
        File.WriteAllText(Folder & "lay.txt", "Grid layouts")
        Dim Shown As New List(Of String)
        Dim Steps As New List(Of String)
        Dim Viewed As New List(Of Integer)
        Using Main As New MainForm, D As New Dialogs(Sub(F, Text)
                                   If TypeOf F Is PackageUpdatesform Then
                                       Dim P As PackageUpdatesform = CType(F, PackageUpdatesform)
                                       ' Records both image widths, the caption and whether the
                                       ' grid image's Tag is empty. The Shown entries are compared
                                       ' below: with pictures, the widths 10 and 13 come from
                                       ' lay.bmp and print.bmp, and before any folder and with an
                                       ' empty one the window shows the same.
                                       Dim Look = Sub() Shown.Add(P.GridLayImg.Image.Width & "," & P.PrintLayImg.Image.Width & "," & P.LayCommentBox.Text & "," & (P.GridLayImg.Tag Is Nothing))
                                       Look()
                                       P.PackagePath.Text = CommandPath(Folder)
                                       Look()
                                       ' Clicking the grid picture opens LayImgViewerFrm, which
                                       ' the Else branch handles.
                                       Raise(P.GridLayImg)
                                       P.PackagePath.Text = CommandPath(NewFolder())
                                       Look()
                                       P.DialogResult = DialogResult.Cancel
                                   Else
                                       Dim V As LayImgViewerFrm = CType(F, LayImgViewerFrm)
                                       Dim Look = Sub()
                                                      Steps.Add(V.PrevBtn.Enabled & "," & V.NextBtn.Enabled)
                                                      Viewed.Add(V.IMG.Image.Width)
                                                  End Sub
                                       Look()
                                       ' Next, Next, Prev, Prev: Prev starts disabled and Next
                                       ' disables on the third picture. The three distinct widths
                                       ' seen mean lay, lay1 and lay2 are the grid pictures
                                       ' stepped through.
                                       For Each B As Button In {V.NextBtn, V.NextBtn, V.PrevBtn, V.PrevBtn}
                                           B.PerformClick()
                                           Look()
                                       Next
                                       V.DialogResult = DialogResult.Cancel
                                   End If
                               End Sub)
            Raise(Main.PackageIMG)
        End Using
        Assert.Equal("10,13,Grid layouts,False", Shown(1))
        Assert.Equal(Shown(0), Shown(2))
        Assert.Equal({"False,True", "True,True", "True,False", "True,True", "False,True"}, Steps)
        Assert.Equal(3, Viewed.Distinct.Count)
    End Sub
End Class
