' Lets a user pick a package folder, shows how many SQL scripts, grid layouts, print layouts and
' filters it holds, and imports the checked kinds into the database. Choosing a folder raises
' PackagePath_EditValueChanged, which counts files by extension, ticks each kind that has at least
' one file, and loads the description texts and preview images. OK then runs the SQL update first
' and, only if it succeeds or is unchecked, the grid layout, print layout and filter imports in
' that order. The nested GridLayout class does the importing: each layout or filter file carries
' its target id in its extension, and the Add, New and Replace options decide whether a file is
' skipped or imported, and whether its category is cleared first. CustomShow opens the form and
' sets the connection that OK passes on.
Imports PelvaVel.MySqlServer
Imports System.IO

Public Class PackageUpdatesform
    ''' <summary>
    ''' Picture the designer put in GridLayImg, captured on Load and put back in either preview
    ''' whenever a folder has no matching bitmap or no folder is selected.
    ''' </summary>
    Dim DefaultIMG As Image
    ''' <summary>
    ''' Connection handed to UpdateSql and the GridLayout imports; only CustomShow sets it.
    ''' </summary>
    Dim DefaultCnn As MyConnection
  

    ''' <summary>
    ''' Runs whenever the folder value changes, including when the browse button writes a chosen
    ''' path. An existing folder gets its four counts, check boxes, texts and previews, and OK is
    ''' enabled; any other text, such as a partly typed path, clears the counts, SQL description and
    ''' previews and disables OK, so no import starts from a missing folder.
    ''' </summary>
    Private Sub PackagePath_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PackagePath.EditValueChanged
        Dim CurrentDir As String

        CurrentDir = PackagePath.EditValue

        If IO.Directory.Exists(CurrentDir) Then
            SqlQtyLbl.Text = SqlQty(CurrentDir)
            GridLayQtyLbl.Text = GridLayQty(CurrentDir)
            PrintLayQtyLbl.Text = PrintLayQty(CurrentDir)
            FilterQtyLbl.Text = FilterQty(CurrentDir)

            ' A kind is ticked only when its count is above zero; Val reads the label back, so an
            ' empty label gives 0.
            SqlUpdateChk.Checked = Val(SqlQtyLbl.Text) > 0
            GridLayChk.Checked = Val(GridLayQtyLbl.Text) > 0
            PrintLayChk.Checked = Val(PrintLayQtyLbl.Text) > 0
            FilterChk.Checked = Val(FilterQtyLbl.Text) > 0

            Call FillTextAndImages(CurrentDir)
            OkBtn.Enabled = True
        Else
            OkBtn.Enabled = False
            GridLayImg.Image = DefaultIMG
            PrintLayImg.Image = DefaultIMG
            GridLayImg.Tag = Nothing
            PrintLayImg.Tag = Nothing

            SqlUpdateDesciptionTxt.Text = ""
            SqlQtyLbl.Text = ""
            GridLayQtyLbl.Text = ""
            PrintLayQtyLbl.Text = ""
            FilterQtyLbl.Text = ""
        End If


    End Sub
    ''' <summary>
    ''' Counts top-level files matched by *.sql; subfolders are not searched.
    ''' </summary>
    Private Function SqlQty(ByVal Path As String) As Integer
        Dim Str() As String = IO.Directory.GetFiles(Path, "*.sql", IO.SearchOption.TopDirectoryOnly)

        Return Str.Length

    End Function
    ''' <summary>
    ''' Counts grid layout files: every top-level file whose extension reads as a positive number.
    ''' Val parses the extension with its dot, so "a.12" gives ".12" = 0.12 and counts, while ".txt"
    ''' or ".bmp" give 0 and ".0" is not counted. UpdateGridLays uses the same test, so the label
    ''' matches what gets imported.
    ''' </summary>
    Private Function GridLayQty(ByVal Path As String) As Integer

        Dim Str() As String = IO.Directory.GetFiles(Path, "*.*", IO.SearchOption.TopDirectoryOnly)
        Dim Ext As String
        Dim Qty As Integer = 0
        For Each S As String In Str
            Ext = IO.Path.GetExtension(S)
            If Val(Ext) > 0 Then Qty += 1
        Next
        Return Qty

    End Function
    ''' <summary>
    ''' Counts print layout files, named ".p" plus a number. The extension is lowercased and ".p"
    ''' becomes "00", so ".P12" turns into "0012", Val gives 12 and it counts; "a.pdf" becomes
    ''' "00df", Val stops at the letter and gives 0. UpdatePrintLays applies the same rule.
    ''' </summary>
    Private Function PrintLayQty(ByVal Path As String) As Integer

        Dim Str() As String = IO.Directory.GetFiles(Path, "*.p*", IO.SearchOption.TopDirectoryOnly)
        Dim Ext As String
        Dim Qty As Integer = 0
        For Each S As String In Str
            Ext = IO.Path.GetExtension(S.ToLower).Replace(".p", "00")
            If Val(Ext) > 0 Then Qty += 1
        Next
        Return Qty

    End Function
    ''' <summary>
    ''' Same rule as PrintLayQty for ".f" plus a number: ".f7" becomes "007" and counts, ".fx" gives
    ''' 0. UpdateFilters reads the same files.
    ''' </summary>
    Private Function FilterQty(ByVal Path As String) As Integer
        Dim Str() As String = IO.Directory.GetFiles(Path, "*.f*", IO.SearchOption.TopDirectoryOnly)
        Dim Ext As String
        Dim Qty As Integer = 0
        For Each S As String In Str
            Ext = IO.Path.GetExtension(S.ToLower).Replace(".f", "00")
            If Val(Ext) > 0 Then Qty += 1
        Next
        Return Qty

    End Function
    ''' <summary>
    ''' Loads the optional sql.txt, lay.txt, print.txt and filter.txt into their boxes and lay.bmp
    ''' and print.bmp into the previews, using empty text or the default picture when a file is
    ''' missing.
    ''' </summary>
    Private Sub FillTextAndImages(ByVal Path As String)
        ' The trailing backslash lets file names be appended directly below.
        If Not Path.EndsWith("\") Then Path = Path & "\"
        ' Each text, image and Tag is set for every folder, so nothing of a folder shown before stays.
        SqlUpdateDesciptionTxt.Text = If(IO.File.Exists(Path & "sql.txt"), IO.File.ReadAllText(Path & "sql.txt"), "")
        LayCommentBox.Text = If(IO.File.Exists(Path & "lay.txt"), IO.File.ReadAllText(Path & "lay.txt"), "")
        PrintCommentBox.Text = If(IO.File.Exists(Path & "print.txt"), IO.File.ReadAllText(Path & "print.txt"), "")
        FilterCommentBox.Text = If(IO.File.Exists(Path & "filter.txt"), IO.File.ReadAllText(Path & "filter.txt"), "")

        GridLayImg.Image = If(IO.File.Exists(Path & "lay.bmp"), Image.FromFile(IO.Path.GetFullPath(Path & "lay.bmp")), DefaultIMG)
        ' The Tag holds the folder, not a file, and is set when any lay*.bmp exists even without
        ' lay.bmp itself; GridLayImg_Click opens the viewer only when it is set.
        GridLayImg.Tag = If(IO.Directory.GetFiles(Path, "lay*.bmp").Length > 0, Path, Nothing)
        PrintLayImg.Tag = If(IO.Directory.GetFiles(Path, "print*.bmp").Length > 0, Path, Nothing)
        PrintLayImg.Image = If(IO.File.Exists(Path & "print.bmp"), Image.FromFile(IO.Path.GetFullPath(Path & "print.bmp")), DefaultIMG)

    End Sub

   
    Private Sub PackageUpdatesform_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Must run before any folder is chosen, since both the reset branch and FillTextAndImages
        ' fall back to this picture.
        DefaultIMG = GridLayImg.Image
    End Sub

    Private Sub GridLayImg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GridLayImg.Click
        ' Passes the folder held in the Tag with the "lay" prefix that FillTextAndImages searched
        ' for; a click with no lay*.bmp in the folder does nothing.
        If GridLayImg.Tag IsNot Nothing Then Call LayImgViewerFrm.CustomShow(GridLayImg.Tag, "lay")
    End Sub

    Private Sub PrintLayImg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrintLayImg.Click
        ' Same as GridLayImg_Click, with the "print" prefix.
        If PrintLayImg.Tag IsNot Nothing Then Call LayImgViewerFrm.CustomShow(PrintLayImg.Tag, "print")
    End Sub

    ''' <summary>
    ''' Runs the checked updates for the folder in PackagePath. The SQL result gates the rest: when
    ''' it returns False no layout or filter is imported, while with SQL unchecked the imports run.
    ''' Each GridLayout import shows its own errors and summary, so only errors from the SQL step
    ''' reach this catch.
    ''' </summary>
    Private Sub OkBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkBtn.Click
        Dim CurrentDir As String
        Dim R As Boolean
        Dim SM As New MouseCursor(Nothing, Nothing)

        Try

            CurrentDir = PackagePath.EditValue

            R = True

            If SqlUpdateChk.Checked = True Then
                R = UpdateSql(CurrentDir, DefaultCnn)
            Else
                R = True
            End If

            If R = True Then

                ' Each kind's three option states go in as Add, NewLays and Rep; UpdateGridLays
                ' describes how they combine.
                If GridLayChk.Checked = True Then PackageUpdatesform.GridLayout.UpdateGridLays(CurrentDir, DefaultCnn, LayAddOpt.Checked, LayNewOpt.Checked, LayRepOpt.Checked)
                If PrintLayChk.Checked = True Then PackageUpdatesform.GridLayout.UpdatePrintLays(CurrentDir, DefaultCnn, PrintAddOpt.Checked, PrintNewOpt.Checked, PrintRepOpt.Checked)
                If FilterChk.Checked = True Then PackageUpdatesform.GridLayout.UpdateFilters(CurrentDir, DefaultCnn, FilterAddOpt.Checked, FilterNewOpt.Checked, FilterRepOpt.Checked)

            End If
        Catch ex As Exception
            MyMsg.MyErrorMsgBox(ex, "", False)
        Finally
            SM.Release()
        End Try


    End Sub
    ''' <summary>
    ''' The form is modal and disposed once ShowDialog returns, so each call works on a new instance
    ''' with no folder selected.
    ''' </summary>
    Public Shared Sub CustomShow(ByVal Cnn As MyConnection)

        Try
            Dim F As New PackageUpdatesform

            ' Set before ShowDialog because OkBtn_Click passes this connection to the update
            ' calls. An error while opening the dialog is shown.
            F.DefaultCnn = Cnn

            F.TopMost = True
            F.ShowDialog()
            F.Dispose()
        Catch ex As Exception
            MyMsg.MyErrorMsgBox(ex, "", False)
        End Try
    End Sub
    ''' <summary>
    ''' Hands the folder and connection to SQLDataBaseUpdate and returns its Update result, which
    ''' OkBtn_Click uses to decide whether the imports run.
    ''' </summary>
    Public Shared Function UpdateSql(ByVal Path As String, ByVal CurrentCnn As MyConnection) As Boolean
        Dim SU As New SQLDataBaseUpdate(CurrentCnn, Path)

        Return SU.Update
    End Function
    ''' <summary>
    ''' Starts the dialog at the current text, or at the package folder under the application
    ''' directory when the box is empty. Writing the chosen path into Text raises
    ''' PackagePath_EditValueChanged, which refreshes counts and previews; cancelling changes
    ''' nothing.
    ''' </summary>
    Private Sub PackagePath_ButtonClick(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles PackagePath.ButtonClick
        Try

            If PackagePath.Text <> "" Then
                FolderBrowserDialog1.SelectedPath = PackagePath.Text
            Else
                FolderBrowserDialog1.SelectedPath = myTools.IOTools.AppCurrentDir & "package"
            End If

            If FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                PackagePath.Text = FolderBrowserDialog1.SelectedPath
            End If
        Catch ex As Exception
            MyMsg.MyErrorMsgBox(ex, "", False)
        End Try
    End Sub
    Private Sub Label10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label10.Click

    End Sub

 

#Region "GridLayout"
    ''' <summary>
    ''' Shared import routines used by OkBtn_Click. Each Update method scans the folder's top level,
    ''' takes the target id from each file's extension, and shows how many files were imported when
    ''' at least one was.
    ''' </summary>
    Public Class GridLayout
        ''' <summary>
        ''' Imports each file with a numeric extension as a grid layout named after the file:
        ''' "Sales.12" goes under id 12 as "Sales". Rep clears the id's layouts first and imports
        ''' every file; NewLays sets Add per file, true only when no layout of that name exists
        ''' under the id; Add alone imports every file. Example: with NewLays and id 12 already
        ''' holding "Sales", Add becomes False and "Sales.12" is skipped.
        ''' </summary>
        Public Shared Function UpdateGridLays(ByVal Path As String, ByVal CurrentCnn As MyConnection, ByVal Add As Boolean, ByVal NewLays As Boolean, ByVal Rep As Boolean) As Boolean
            Dim Count As Integer = 0
            Dim Cat As New ArrayList
            Try


                If Not Path.EndsWith("\") Then Path = Path & "\"

                Dim Ext, F, CurrentFile As String

                For Each CurrentFile In IO.Directory.GetFiles(Path, "*.*", SearchOption.TopDirectoryOnly)

                    Ext = IO.Path.GetExtension(CurrentFile)
                    F = IO.Path.GetFileNameWithoutExtension(CurrentFile)


                    ' Val(".12") is 0.12, so any positive numeric extension passes; TrimStart then
                    ' leaves "12" for CInt.
                    If Val(Ext) > 0 Then

                        ' With the replace option, each category is cleared only once, on its
                        ' first file; Cat records the cleared ones so later files in the same
                        ' category are not deleted again. A failed delete stops the import, so
                        ' no layout goes in beside the old ones.
                        If Rep AndAlso Not Cat.Contains(Ext) Then
                            Cat.Add(Ext)

                            Dim Cm As New CustomCommand("[DeleteLayouts]", Nothing, CommandType.StoredProcedure, Nothing, False, False, 0)

                            Cm.Parameters("@FKID", CInt(Ext.TrimStart(".")))

                            Cm.Execute(False)

                        End If

                        If NewLays Then

                            Dim dt As DataTable = LayoutsList(CInt(Ext.TrimStart(".")))
                            Dim E As Boolean = False
                            For Each DR As DataRow In dt.Rows
                                If DR.Item("LayoutName") = F Then
                                    E = True
                                    Exit For
                                End If
                            Next
                            Add = Not E
                        End If

                        ' A failing file asks whether to go on: Yes moves to the next file, No
                        ' ends the loop. Count rises only for stored files.
                        If Add Or Rep Then

                            Try

                                AddLayoutFileToDataBase(CurrentFile, CInt(Ext.TrimStart(".")), F, False, True, True, 0)
                                Count += 1
                            Catch ex As Exception
                                If MyMsg.MyMsgBox(My.Resources.AutoUpdateLayoutCantLoadFromFile & vbCrLf & IO.Path.GetFileName(CurrentFile), MsgBoxStyle.YesNo, ex.Message, Nothing) = MsgBoxResult.No Then Exit For
                            End Try

                        End If

                    End If
                Next
            Catch ex As Exception
                ' Errors outside a single file's import, such as a failed delete or list query,
                ' end the whole loop; files already imported still appear in the summary below.
                MyMsg.MyErrorMsgBox(ex, My.Resources.ErrInUpdateLayouts, False)
            End Try

            If Count > 0 Then MyMsg.MyMsgBox(String.Format(My.Resources.UpdateGridLayoutsComplete, Count), MsgBoxStyle.OkOnly, "", Nothing)

        End Function
        ''' <summary>
        ''' Returns the grid layouts stored under RefID; UpdateGridLays reads only their LayoutName
        ''' column to find duplicates.
        ''' </summary>
        Shared Function LayoutsList(ByVal RefID As Integer) As DataTable

            Dim Cm As New CustomCommand("GetGridLayouts", Nothing, CommandType.StoredProcedure, Nothing, False, False, 0)

            Cm.Parameters("@FKID", RefID)

            LayoutsList = Cm.Fill

            Cm.Dispose()

        End Function

        ''' <summary>
        ''' Reads the whole file into memory and stores it through AddGridLayoutToDataBase,
        ''' returning the id that gives back.
        ''' </summary>
        Shared Function AddLayoutFileToDataBase(ByVal FilePath As String, ByVal RefID As Integer, ByVal LayoutName As String, Optional ByVal DefaultLayout As Boolean = False, Optional ByVal PreLayout As Boolean = False, Optional ByVal ErrorOnDoublicateName As Boolean = True, Optional ByVal OldID As Integer = 0) As Integer

            Dim Str As New MemoryStream(File.ReadAllBytes(FilePath))

            AddLayoutFileToDataBase = AddGridLayoutToDataBase(Str, RefID, LayoutName, DefaultLayout, PreLayout, OldID)


        End Function

        Shared Function AddGridLayoutToDataBase(ByVal S As MemoryStream, ByVal RefID As Integer, ByVal LayoutName As String, ByVal DefaultLayout As Boolean, ByVal PreLayout As Boolean, ByVal OldLayoutId As Integer) As Integer

            ' Rewinds so the whole stream is copied whatever its position; a stream of n bytes
            ' fills an array of n, and an empty file gives an empty array (upper bound -1).
            S.Seek(0, System.IO.SeekOrigin.Begin)
            Dim bytes(CInt(S.Length - 1)) As Byte
            S.Read(bytes, 0, S.Length)

            Dim Cmd As CustomCommand, Result As Integer = 0

            Cmd = New CustomCommand("dbo.AddGridLayout", Nothing, CommandType.StoredProcedure, Nothing, False, False, 0)
            With Cmd
                .Parameters("@FKID", RefID, "@LayoutName", LayoutName, "@XmlData", bytes, "@PrimaryLayout", PreLayout)
                .Parameter("@ID", OldLayoutId, ParameterDirection.InputOutput)

                .Execute(False)

                Result = .Parameter("@ID")
                .Dispose()

            End With


            Return Result

        End Function

     
        ''' <summary>
        ''' Same flow as UpdateGridLays for ".p" files, using the print layout procedures. The
        ''' extension becomes digits as in PrintLayQty: "Invoice.p12" gives "0012", which CInt reads
        ''' as id 12. The path is lowercased first, so the stored name and the duplicate check both
        ''' use the lowercase file name.
        ''' </summary>
        Public Shared Function UpdatePrintLays(ByVal Path As String, ByVal CurrentCnn As MyConnection, ByVal Add As Boolean, ByVal NewLays As Boolean, ByVal Rep As Boolean) As Boolean

            Dim Count As Integer = 0
            Dim Cat As New ArrayList
            Try
                If Not Path.EndsWith("\") Then Path = Path & "\"

                Dim Ext, F, CurrentFile As String

                For Each CurrentFile In IO.Directory.GetFiles(Path, "*.p*", SearchOption.TopDirectoryOnly)

                    CurrentFile = CurrentFile.ToLower

                    Ext = IO.Path.GetExtension(CurrentFile.ToLower).Replace(".p", "00")
                    F = IO.Path.GetFileNameWithoutExtension(CurrentFile)

                    If Val(Ext) > 0 Then

                        If Rep AndAlso Not Cat.Contains(Ext) Then
                            Cat.Add(Ext)

                            Dim Cm As New CustomCommand("[DeletePrintLayouts]", Nothing, CommandType.StoredProcedure, Nothing, False, False, 0)

                            Cm.Parameters("@FKID", CInt(Ext))

                            Cm.Execute(False)

                        End If

                        If NewLays Then

                            ' Only the LayoutName column of the result is compared with the file
                            ' name.
                            Dim dt As DataTable = PrintLayoutsList(CInt(Ext.TrimStart(".")), True)
                            Dim E As Boolean = False
                            For Each DR As DataRow In dt.Rows
                                If DR.Item("LayoutName") = F Then
                                    E = True
                                    Exit For
                                End If
                            Next
                            Add = Not E
                        End If

                        If Add Or Rep Then

                            Try

                                AddPrintLayoutFileToDataBase(CurrentFile, CInt(Ext), F, False, True, True, 0)
                                Count += 1
                            Catch ex As Exception
                                If MyMsg.MyMsgBox(My.Resources.AutoUpdateLayoutCantLoadFromFile & vbCrLf & IO.Path.GetFileName(CurrentFile), MsgBoxStyle.YesNo, ex.Message, Nothing) = MsgBoxResult.No Then Exit For
                            End Try

                        End If

                    End If
                Next
            Catch ex As Exception
                MyMsg.MyErrorMsgBox(ex, My.Resources.ErrInUpdateLayouts, False)
            End Try

            If Count > 0 Then MyMsg.MyMsgBox(String.Format(My.Resources.UpdatePrintLayoutsComplete, Count), MsgBoxStyle.OkOnly, "", Nothing)

        End Function

        ''' <summary>
        ''' Reads the file into memory and stores it through AddPrintLayoutToDataBase, returning the
        ''' id that gives back.
        ''' </summary>
        Public Shared Function AddPrintLayoutFileToDataBase(ByVal FilePath As String, ByVal RefID As Integer, ByVal LayoutName As String, Optional ByVal DefaultLayout As Boolean = False, Optional ByVal PreLayout As Boolean = False, Optional ByVal ErrorOnDoublicateName As Boolean = True, Optional ByVal OldID As Integer = 0) As Integer

            Dim Str As New MemoryStream(File.ReadAllBytes(FilePath))

            AddPrintLayoutFileToDataBase = AddPrintLayoutToDataBase(Str, RefID, LayoutName, DefaultLayout, PreLayout, OldID)


        End Function

        Public Shared Function AddPrintLayoutToDataBase(ByVal S As MemoryStream, ByVal RefID As Integer, ByVal LayoutName As String, ByVal DefaultLayout As Boolean, ByVal PreLayout As Boolean, ByVal OldLayoutId As Integer) As Integer

            S.Seek(0, System.IO.SeekOrigin.Begin)
            Dim bytes(CInt(S.Length - 1)) As Byte
            S.Read(bytes, 0, S.Length)

            Dim Cmd As CustomCommand, Result As Integer = 0

            Cmd = New CustomCommand("dbo.AddPrintLayout", Nothing, CommandType.StoredProcedure, Nothing, False, False, 0)
            With Cmd
                .Parameters("@FKID", RefID, "@LayoutName", LayoutName, "@XmlData", bytes, "@PrimaryLayout", PreLayout)
                .Parameter("@ID", OldLayoutId, ParameterDirection.InputOutput)

                .Execute(False)

                Result = .Parameter("@ID")
                .Dispose()

            End With


            Return Result

        End Function
        Public Shared Function PrintLayoutsList(ByVal RefID As Integer, ByVal NoSort As Boolean) As DataTable

            Dim Cm As New CustomCommand("GetPrintLayouts", Nothing, CommandType.StoredProcedure, Nothing, False, False, 0)

            Cm.Parameters("@FKID", RefID, "@NoSort", NoSort)

            PrintLayoutsList = Cm.Fill

            Cm.Dispose()

        End Function
        ''' <summary>
        ''' Imports ".f" files as filters of the layout whose id follows ".f": "Late.f12" becomes
        ''' "0012", layout 12. Rep runs StpDeleteFilters once per layout id; NewLays skips a file
        ''' when the layout already has a filter whose DisplayText equals the title read from the
        ''' file. Each imported file becomes one filter with one row per field.
        ''' </summary>
        Public Shared Sub UpdateFilters(ByVal Path As String, ByVal CurrentCnn As MyConnection, ByVal Add As Boolean, ByVal NewLays As Boolean, ByVal Rep As Boolean)
            Dim Count As Int16 = 0
            Dim Cat As New ArrayList
            Try


                If Not Path.EndsWith("\") Then Path = Path & "\"

                Dim Ext, F, CurrentFile As String

                ' The ".f" files that FilterQty counts; the extension is lowercased before ".f" is
                ' replaced.
                For Each CurrentFile In IO.Directory.GetFiles(Path, "*.f*", SearchOption.TopDirectoryOnly)

                    CurrentFile = CurrentFile.ToLower

                    Ext = IO.Path.GetExtension(CurrentFile.ToLower).Replace(".f", "00")
                    F = IO.Path.GetFileNameWithoutExtension(CurrentFile)

                    If Val(Ext) > 0 Then

                        If Rep AndAlso Not Cat.Contains(Ext) Then
                            Cat.Add(Ext)

                            Dim Cm As New CustomCommand("[StpDeleteFilters]", Nothing, CommandType.StoredProcedure, Nothing, False, False, 0)

                            Cm.Parameters("@layoutid", CInt(Ext))

                            Cm.Execute(False)

                        End If

                        If NewLays Then

                            Dim Cmd As New CustomCommand("[StpListGridLayoutFilter]", Nothing, CommandType.StoredProcedure, Nothing, False, False, 0)
                            Cmd.Parameters("@LayoutId", CInt(Ext.TrimStart(".")))

                            Dim DT As DataTable = Cmd.Fill
                            ' The file's title is compared with DisplayText, the column
                            ' CreateFilter fills with that same title.
                            Dim FileTitle As String = GetFilterFileTitle(CurrentFile)
                            Dim E As Boolean = False
                            For Each DR As DataRow In DT.Rows
                                If DR.Item("DisplayText") = FileTitle Then
                                    E = True
                                    Exit For
                                End If
                            Next
                            Add = Not E
                        End If


                        If Add Or Rep Then
                            Try

                                ' F, the lowercased file name, is only a fallback title; passing
                                ' True lets a title line in the file win.
                                ImportFilterToFile(CInt(Ext.TrimStart(".")), CurrentFile, F, True)
                                Count += 1
                            Catch ex As Exception
                                If MyMsg.MyMsgBox(My.Resources.AutoUpdateFilterCantLoadFromFile & vbCrLf & IO.Path.GetFileName(CurrentFile), MsgBoxStyle.YesNo, ex.Message, Nothing) = MsgBoxResult.No Then Exit For
                            End Try

                        End If

                    End If
                Next
            Catch ex As Exception
                MyMsg.MyErrorMsgBox(ex, My.Resources.ErrInUpdateFilter, False)
            End Try

            If Count > 0 Then MyMsg.MyMsgBox(String.Format(My.Resources.UpdateGridFilterssComplete, Count), MsgBoxStyle.OkOnly, "", Nothing)

        End Sub
        Shared Sub ImportFilterToFile(ByVal LayId As Integer, ByVal FileName As String, ByVal FilterName As String, Optional ByVal OverwriteFilterTitle As Boolean = False)
            Dim Fields() As String = {}, Filters() As String = {}

            Dim FileText As String = My.Computer.FileSystem.ReadAllText(FileName)
            Dim Str() As String = FileText.Split(New String() {vbCrLf}, System.StringSplitOptions.None)

            Dim S As String
            Dim L As Integer

            For L = 0 To Str.Length - 1 Step 3
                S = Str(L)

                If L = 0 AndAlso S.StartsWith("/*") AndAlso S.EndsWith("/*") Then
                    If OverwriteFilterTitle = True Or FilterName = "" Then FilterName = S.TrimStart("/*".ToCharArray).TrimEnd("/*".ToCharArray)
                    ' Moves past the title so the first block starts on the next line; Step 3 then
                    ' continues from there.
                    L += 1
                    S = Str(L)
                End If
                S = S.Trim
                If S = "" Then Exit For
                ' Both arrays grow together, so index i of Fields always pairs with index i of
                ' Filters.
                ReDim Preserve Fields(0 To Fields.Length)
                ReDim Preserve Filters(0 To Filters.Length)

                Fields(Fields.Length - 1) = S
                ' The expression two lines below the field is what gets stored.
                Filters(Filters.Length - 1) = Str(L + 2)
            Next

            CreateFilter(LayId, FilterName, Fields, Filters)

        End Sub
        Shared Sub CreateFilter(ByVal LayoutId As Integer, ByVal FilterTitle As String, ByVal Fields As String(), ByVal FilterText As String())

            Try
                Dim Cm As New CustomCommand("[StpCreateGridLayoutFilter]", Nothing, CommandType.StoredProcedure, Nothing, False, False, 0)

                With Cm
                    .BeginTrans()
                    Try
                        .Parameter("@FilterId", 0, ParameterDirection.InputOutput)

                        .Parameters("@LayoutId", LayoutId, "@Field", 0, "@DisplayText", FilterTitle, "@FilterText", 0)
                        Dim I As Integer
                        For I = 0 To Fields.Length - 1
                            .ChangeParameters("@Field", Fields(I), "@FilterText", FilterText(I))
                            Cm.Execute(True)
                        Next
                        Cm.Commit()
                    Catch ex As Exception
                        ' RollBack is called before the error is passed on, and Dispose runs in
                        ' every case.
                        Cm.RollBack("")
                        Throw ex
                    Finally
                        Cm.Dispose()
                    End Try

                End With


            Catch ex As Exception
                ' The error is shown here and rethrown, so UpdateFilters does not count the file
                ' and offers to stop.
                MyMsg.MyErrorMsgBox(ex, "", False)
                Throw
            End Try
        End Sub
        Private Shared Function GetFilterFileTitle(ByVal FileName As String) As String


            Dim Fields() As String = {}, Filters() As String = {}

            Dim FileText As String = My.Computer.FileSystem.ReadAllText(FileName)
            Dim Str() As String = FileText.Split(New String() {vbCrLf}, System.StringSplitOptions.None)

            Dim S As String
            Dim L As Integer

            For L = 0 To Str.Length - 1 Step 3
                S = Str(L)

                If L = 0 AndAlso S.StartsWith("/*") AndAlso S.EndsWith("/*") Then
                    GetFilterFileTitle = S.TrimStart("/*".ToCharArray).TrimEnd("/*".ToCharArray)
                    L += 1
                    S = Str(L)
                End If
                S = S.Trim
                If S = "" Then Exit For
                ReDim Preserve Fields(0 To Fields.Length)
                ReDim Preserve Filters(0 To Filters.Length)

                Fields(Fields.Length - 1) = S
                Filters(Filters.Length - 1) = Str(L + 2)

            Next

        End Function
    End Class

#End Region
End Class
