' Adds a Startup handler to the application class; it does nothing.
Namespace My

    Partial Friend Class MyApplication

        ''' <summary>
        ''' Raised once at launch, before the startup form is created.
        ''' </summary>
        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As ApplicationServices.StartupEventArgs) Handles Me.Startup
        End Sub

    End Class

End Namespace
