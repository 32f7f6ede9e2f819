''' <summary>
''' Gives COM clients one connection test per link: serial, Ethernet, modem and FTP. Each test
''' forwards only its link settings to the matching TestConnect_LIB function and sends no payload.
''' Serial, Ethernet and Modem return a String, while FTP returns an Object that arrives as a
''' Variant, so callers must handle that result type separately.
''' </summary>
<Microsoft.VisualBasic.ComClass("75442b68-4faf-4479-a9cc-80f42ecd2964", "920ea303-306d-4920-8032-57cec10a8096", "cd5dc735-4523-4b54-8878-a00de53d1ba3")> Public Class TestConnect
  Public Const ClassId As String = "75442b68-4faf-4479-a9cc-80f42ecd2964"
  Public Const InterfaceId As String = "920ea303-306d-4920-8032-57cec10a8096"
  Public Const EventsId As String = "cd5dc735-4523-4b54-8878-a00de53d1ba3"


  ''' <summary>
  ''' The parameters match Modem's except for the missing ModemNo. The String result is assigned
  ''' through the function name and returned as it is.
  ''' </summary>
  Public Function Serial(ByVal WorkingDirectory As String, ByVal COMPort As Integer, ByVal BaudRate As Integer, ByVal DataBits As Integer, ByVal StopBits As String, ByVal Parity As String, ByVal BlockCheck As Integer) As String

    Serial = TestConnect_LIB.Serial_FUNC(WorkingDirectory, COMPort, BaudRate, DataBits, StopBits, Parity, BlockCheck)
  End Function

  Public Function Ethernet(ByVal WorkingDirectory As String, ByVal IPAddress As String, ByVal PortNo As Integer) As String
    Ethernet = TestConnect_LIB.Ethernet_FUNC(WorkingDirectory, IPAddress, PortNo)
  End Function

  Public Function Modem(ByVal WorkingDirectory As String, ByVal COMPort As Integer, ByVal BaudRate As Integer, ByVal DataBits As Integer, ByVal StopBits As String, ByVal Parity As String, ByVal BlockCheck As Integer, ByVal ModemNo As Integer) As String
    Modem = TestConnect_LIB.Modem_FUNC(WorkingDirectory, COMPort, BaudRate, DataBits, StopBits, Parity, BlockCheck, ModemNo)
  End Function

  Public Function FTP(ByVal WorkingDirectory As String, ByVal IPAddress As String, ByVal PortNo As Integer, ByVal Username As String, ByVal Password As String) As Object
    FTP = TestConnect_LIB.FTP_FUNC(WorkingDirectory, IPAddress, PortNo, Username, Password)
  End Function
End Class
