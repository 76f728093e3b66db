Module MainFormMdl
   ' Digs up the path information for this location.
   Function ImagePath() As String
      Dim Path As String = System.AppDomain.CurrentDomain.BaseDirectory
      ' BaseDirectory ends in a separator, so C:\App\ becomes C:\App\Images.
      Path &= "Images"
      Return Path
   End Function 'ImagePath

End Module
