Namespace myTools
    Public Class IOTools
        ''' <summary>
        ''' The program's folder, ending in a separator.
        ''' </summary>
        Public Shared Function AppCurrentDir() As String
            Dim Dir As String = AppDomain.CurrentDomain.BaseDirectory
            ' Ending in a separator lets callers append a bare file name, as MySetting does with
            ' "Setting.ini".
            If Not Dir.EndsWith(IO.Path.DirectorySeparatorChar) Then Dir &= IO.Path.DirectorySeparatorChar
            Return Dir
        End Function

        ''' <summary>
        ''' Runs a program and returns its standard output.
        ''' </summary>
        Public Shared Function RunAFile(ByVal FileName As String, ByVal Arguments As String) As IO.StreamReader
            Dim Info As New ProcessStartInfo(FileName, Arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True, .CreateNoWindow = True}
            ' Only standard output is redirected, and the reader comes back unread; the process is
            ' not waited for, so the caller reads the output and decides when it is done.
            Return Process.Start(Info).StandardOutput
        End Function
    End Class

    Public Class VisualTools
        Public Shared Sub NextFocus(ByVal Form As Form, ByVal Control As Control)
            ' Moves forward to the next control that is a tab stop, looking inside containers and
            ' wrapping from the last control to the first.
            Form.SelectNextControl(Control, True, True, True, True)
        End Sub
    End Class
End Namespace
