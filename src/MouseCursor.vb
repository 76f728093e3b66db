''' <summary>
''' Shows the wait cursor over Owner (the whole program when Owner is Nothing) until Release.
''' </summary>
Public Class MouseCursor
    Private ReadOnly Owner As Control
    Private ReadOnly OldCursor As Cursor

    Public Sub New(ByVal Owner As Control, ByVal NewCursor As Cursor)
        Me.Owner = Owner
        If NewCursor Is Nothing Then NewCursor = Cursors.WaitCursor
        If Owner Is Nothing Then
            OldCursor = Cursor.Current
            Cursor.Current = NewCursor
        Else
            OldCursor = Owner.Cursor
            Owner.Cursor = NewCursor
        End If
    End Sub

    Public Sub New()
        Me.New(Nothing, Nothing)
    End Sub

    Public Shared Sub MouseWait(ByVal Owner As Control)
        Dim M As New MouseCursor(Owner, Nothing)
    End Sub

    Public Sub Release()
        If Owner Is Nothing Then Cursor.Current = OldCursor Else Owner.Cursor = OldCursor
    End Sub
End Class
