' Shows, one at a time in a modal window, the .bmp files of one folder whose names start with a
' given prefix, with Next and Previous buttons stepping through them. CustomShow fills a new
' form's file list, shows the first picture, then disposes the last image and the form once the
' dialog closes.
Imports System.IO

Public Class LayImgViewerFrm

    Private PicList As String()
    ''' <summary>
    ''' Starting at -1 makes the first ShowNextImg call land on index 0.
    ''' </summary>
    Private CurrentImgIndex As Integer = -1
    Private Sub CancelBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelBtn.Click

    End Sub

    Private Sub LayImgViewerFrm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub
    Public Sub CustomShow(ByVal Path As String, ByVal FileInitial As String)
        Try
            ' Only the top folder is searched; with no match nothing is shown.
            Dim Pictures As String() = IO.Directory.GetFiles(Path, FileInitial & "*.bmp", SearchOption.TopDirectoryOnly)
            If Pictures.Length = 0 Then Exit Sub
            Dim frm As New LayImgViewerFrm
            frm.PicList = Pictures
            frm.ShowNextImg()
            frm.PrevBtn.Enabled = False
            frm.ShowDialog()
            ' ShowCurrentImg disposes each replaced image, so only the one still shown is left
            ' here.
            frm.IMG.Image.Dispose()
            frm.Dispose()
        Catch ex As Exception
            MyErrorMsgBox(ex, "", False)
        End Try
    End Sub

    Private Sub ShowNextImg() Handles NextBtn.Click
        CurrentImgIndex += 1
        ' With 3 files, index 3 is clamped back to 2 and that image reloads.
        If CurrentImgIndex >= PicList.Length Then
            CurrentImgIndex = PicList.Length - 1
        End If
        ShowCurrentImg()
    End Sub
    Private Sub ShowPrevImg() Handles PrevBtn.Click
        CurrentImgIndex -= 1
        If CurrentImgIndex < 0 Then CurrentImgIndex = 0
        ShowCurrentImg()
    End Sub
    ''' <summary>
    ''' Shows the picture at CurrentImgIndex, disposes the one it replaces, and enables each
    ''' button while there is a picture on its side.
    ''' </summary>
    Private Sub ShowCurrentImg()
        Dim OldImage As Image = IMG.Image
        IMG.Image = Image.FromFile(IO.Path.GetFullPath(PicList(CurrentImgIndex)))
        If OldImage IsNot Nothing Then OldImage.Dispose()
        NextBtn.Enabled = (CurrentImgIndex <> PicList.Length - 1)
        PrevBtn.Enabled = CurrentImgIndex > 0
    End Sub
End Class
