''' <summary>
''' The user cancelled a step the operation needs.
''' </summary>
Public Class UserCanceledException
    Inherits Exception
End Class

''' <summary>
''' Stops an operation whose reason was already shown to the user.
''' </summary>
Public Class NullException
    Inherits Exception
End Class
