''' <summary>
''' Lets COM clients call Generate with a working directory. The call goes straight to
''' GenerateSwcVor_LIB.GenerateSwcVor_FUNC, and its Object result comes back to the client as a
''' Variant.
''' </summary>
<Microsoft.VisualBasic.ComClass("ab0b8934-e5bb-4711-8584-542401d74c69", "8cd970f4-c831-4378-bf2d-08337a9f349b", "de008d53-42dd-433e-9ce1-67a49f4f94e0")> Public Class GenerateSwcVor
  Public Const ClassId As String = "ab0b8934-e5bb-4711-8584-542401d74c69"
  Public Const InterfaceId As String = "8cd970f4-c831-4378-bf2d-08337a9f349b"
  Public Const EventsId As String = "de008d53-42dd-433e-9ce1-67a49f4f94e0"

  Public Function Generate(ByVal WorkingDirectory As String) As Object
    Generate = GenerateSwcVor_LIB.GenerateSwcVor_FUNC(WorkingDirectory)
  End Function
End Class
