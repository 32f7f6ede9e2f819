''' <summary>
''' Publishes three COM methods that make the same request over different links: a serial port, an
''' IP address and port, or a modem. Each method passes its link settings, the SalesID and the
''' DeleteSales flag to the matching GetSales_LIB function. The class keeps no fields of its own,
''' and each result is returned exactly as the library gives it.
''' </summary>
<Microsoft.VisualBasic.ComClass("56d9a42d-5392-4803-8ad7-8714c9584600", "80377ed1-22f9-4a14-96b9-1a3e5ecf92a6", "2c050c2e-726a-438a-b504-2380f3371889")> Public Class GetSales
  ''' <summary>
  ''' These constants must match the GUIDs in the ComClass attribute. Changing either side breaks
  ''' COM clients that are already bound to the old class, interface or events ID.
  ''' </summary>
  Public Const ClassId As String = "56d9a42d-5392-4803-8ad7-8714c9584600"
  Public Const InterfaceId As String = "80377ed1-22f9-4a14-96b9-1a3e5ecf92a6"
  Public Const EventsId As String = "2c050c2e-726a-438a-b504-2380f3371889"

  Public Function Serial(ByVal WorkingDirectory As String, ByVal COMPort As Integer, ByVal BaudRate As Integer, ByVal DataBits As Integer, ByVal StopBits As String, ByVal Parity As String, ByVal BlockCheck As Integer, ByVal SalesID As String, ByVal DeleteSales As Boolean) As Object
    Serial = GetSales_LIB.Serial_FUNC(WorkingDirectory, COMPort, BaudRate, DataBits, StopBits, Parity, BlockCheck, SalesID, DeleteSales)
  End Function

  Public Function Ethernet(ByVal WorkingDirectory As String, ByVal IPAddress As String, ByVal PortNo As Integer, ByVal SalesID As String, ByVal DeleteSales As Boolean) As Object
    Ethernet = GetSales_LIB.Ethernet_FUNC(WorkingDirectory, IPAddress, PortNo, SalesID, DeleteSales)
  End Function

  Public Function Modem(ByVal WorkingDirectory As String, ByVal COMPort As Integer, ByVal BaudRate As Integer, ByVal DataBits As Integer, ByVal StopBits As String, ByVal Parity As String, ByVal BlockCheck As Integer, ByVal ModemNo As Integer, ByVal SalesID As String, ByVal DeleteSales As Boolean) As Object
    Modem = GetSales_LIB.Modem_FUNC(WorkingDirectory, COMPort, BaudRate, DataBits, StopBits, Parity, BlockCheck, ModemNo, SalesID, DeleteSales)
  End Function
End Class
