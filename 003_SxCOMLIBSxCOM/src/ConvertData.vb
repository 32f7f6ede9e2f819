''' <summary>
''' Exposes one conversion call to COM clients: Convert hands the working directory and the input,
''' output and formula file names to ConvertData_LIB.ConvertData_FUNC and returns that function's
''' Integer result unchanged.
''' </summary>
<Microsoft.VisualBasic.ComClass("97ba5bed-b3f5-4696-ac21-24f7d65fe81a", "8987dad8-2a1d-47b7-8d99-b1eb0965290e", "3f67d029-c13c-4ca8-a168-5b4b873b0466")> Public Class ConvertData
  Public Const ClassId As String = "97ba5bed-b3f5-4696-ac21-24f7d65fe81a"
  Public Const InterfaceId As String = "8987dad8-2a1d-47b7-8d99-b1eb0965290e"
  Public Const EventsId As String = "3f67d029-c13c-4ca8-a168-5b4b873b0466"

  Public Function Convert(ByVal WorkingDirectory As String, ByVal Inputfile As String, ByVal Outputfile As String, ByVal Formulafile As String) As Integer
    Convert = ConvertData_LIB.ConvertData_FUNC(WorkingDirectory, Inputfile, Outputfile, Formulafile)
  End Function
End Class
