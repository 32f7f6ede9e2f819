''' <summary>
''' Gives COM clients a Convert method that passes the working directory, the SalesData string and
''' DeleteSalesFlag to ConvertSxParameters_LIB.ConvertSxParameters_FUNC. It returns that function's
''' Object result, which COM clients see as a Variant.
''' </summary>
<Microsoft.VisualBasic.ComClass("d2bbcfab-ccac-4749-b490-b1aa7efbbc1f", "7ef4df6c-4366-42d7-a4d8-d9bd7ccbcfbf", "c5ab3182-6c24-4f50-b7fb-87ddfd4024a8")> Public Class ConvertSxParameters
  Public Const ClassId As String = "d2bbcfab-ccac-4749-b490-b1aa7efbbc1f"
  Public Const InterfaceId As String = "7ef4df6c-4366-42d7-a4d8-d9bd7ccbcfbf"
  Public Const EventsId As String = "c5ab3182-6c24-4f50-b7fb-87ddfd4024a8"

  Public Function Convert(ByVal WorkingDirectory As String, ByVal SalesData As String, ByVal DeleteSalesFlag As Boolean) As Object
    Convert = ConvertSxParameters_LIB.ConvertSxParameters_FUNC(WorkingDirectory, SalesData, DeleteSalesFlag)
  End Function
End Class
