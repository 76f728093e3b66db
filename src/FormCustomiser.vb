''' <summary>
''' Gives a form the program's common keys: Escape closes it.
''' </summary>
Public Class FormCustomiser
    Inherits System.ComponentModel.Component
    Private WithEvents mMainForm As Form

    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        ' Joining the container lets it dispose this component along with everything else it
        ' holds.
        Container.Add(Me)
    End Sub

    Public Property MainForm As Form
        Get
            Return mMainForm
        End Get
        Set(ByVal value As Form)
            mMainForm = value
            ' KeyPreview lets the form see KeyDown before its focused control does, so Escape
            ' closes it from any control; value must not be Nothing.
            mMainForm.KeyPreview = True
        End Set
    End Property

    Private Sub mMainForm_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles mMainForm.KeyDown
        If e.KeyCode = Keys.Escape Then mMainForm.Close()
    End Sub
End Class
