''' <summary>
''' The program's message boxes. An empty title gives R_DefaultTitle.
''' </summary>
Module MyMsg
    Public R_DefaultTitle As String = ""

    Public Function MyMsgBox(ByVal Prompt As String, Optional ByVal Buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional ByVal Title As String = "", Optional ByVal Owner As IWin32Window = Nothing) As MsgBoxResult
        If Title = "" Then Title = R_DefaultTitle
        ' MsgBoxStyle keeps the button, icon and default-button bits at the values MessageBox uses.
        Return CType(MessageBox.Show(Owner, Prompt, Title, CType(Buttons And &H7, MessageBoxButtons), CType(Buttons And &H70, MessageBoxIcon), CType(Buttons And &H300, MessageBoxDefaultButton)), MsgBoxResult)
    End Function

    ''' <summary>
    ''' Shows the error with Message above it. NullException (its message was already shown) and
    ''' UserCanceledException (the user cancelled) show nothing.
    ''' </summary>
    Public Sub MyErrorMsgBox(ByVal ex As Exception, Optional ByVal Message As String = "", Optional ByVal ShowDetails As Boolean = False)
        If TypeOf ex Is NullException OrElse TypeOf ex Is UserCanceledException Then Return
        If Message <> "" Then Message &= vbCrLf
        Message &= ex.Message
        If ShowDetails Then Message &= vbCrLf & ex.StackTrace
        MyErrorMsgBox(Message)
    End Sub

    Public Sub MyErrorMsgBox(ByVal Message As String, Optional ByVal Owner As IWin32Window = Nothing)
        MyMsgBox(Message, MsgBoxStyle.Critical, "", Owner)
    End Sub
End Module
