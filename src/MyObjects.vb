Namespace MyObjects
    ''' <summary>
    ''' A combo box item that shows DisplayText and carries Value.
    ''' </summary>
    Public Class ComboItem
        Public Value As Object
        Public DisplayText As String

        Public Sub New(ByVal Value As Object, ByVal DisplayText As String)
            Me.Value = Value
            Me.DisplayText = DisplayText
        End Sub

        Public Overrides Function ToString() As String
            Return DisplayText
        End Function
    End Class
End Namespace
