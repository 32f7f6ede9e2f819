''' <summary>
''' Exposes four ways to pass a string through TRxData_LIB: a serial port, an IP address and port, a
''' modem, and FTP with a user name and password. Each method is a single call that returns the
''' library's Integer result. COM clients see that result as a 32-bit long.
''' </summary>
<Microsoft.VisualBasic.ComClass("4b47a46f-3c81-42b6-8635-44d2f1306aab", "b82e5579-9023-49cd-b263-bb12de9c811a", "532454ca-b190-4bb7-8dbd-7bfd5b82fdeb")> Public Class TRxData
    Public Const ClassId As String = "4b47a46f-3c81-42b6-8635-44d2f1306aab"
    Public Const InterfaceId As String = "b82e5579-9023-49cd-b263-bb12de9c811a"
    Public Const EventsId As String = "532454ca-b190-4bb7-8dbd-7bfd5b82fdeb"

    Public Function Serial(ByVal WorkingDirectory As String, ByVal COMPort As Integer, ByVal BaudRate As Integer, ByVal DataBits As Integer, ByVal StopBits As String, ByVal Parity As String, ByVal Blockcheck As Integer, ByVal Data As String) As Integer
        Serial = TRxData_LIB.Serial_FUNC(WorkingDirectory, COMPort, BaudRate, DataBits, StopBits, Parity, Blockcheck, Data)
    End Function

    Public Function Ethernet(ByVal WorkingDirectory As String, ByVal IpAddress As String, ByVal PortNo As Integer, ByVal Data As String) As Integer
        Ethernet = TRxData_LIB.Ethernet_FUNC(WorkingDirectory, IpAddress, PortNo, Data)
    End Function

    ''' <summary>
    ''' Modem takes its last argument in a parameter named SxParameters, where the other methods use
    ''' Data. It is forwarded in the same last position.
    ''' </summary>
    Public Function Modem(ByVal WorkingDirectory As String, ByVal ComPort As Integer, ByVal BaudRate As Integer, ByVal DataBits As Integer, ByVal StopBits As String, ByVal Parity As String, ByVal BlockCheck As Integer, ByVal ModemNo As Integer, ByVal SxParameters As String) As Integer
        Modem = TRxData_LIB.Modem_FUNC(WorkingDirectory, ComPort, BaudRate, DataBits, StopBits, Parity, BlockCheck, ModemNo, SxParameters)
    End Function

    ''' <summary>
    ''' UserName and Password are forwarded to FTP_FUNC as given, ahead of the Data string.
    ''' </summary>
    Public Function FTP(ByVal WorkingDirectory As String, ByVal IpAddress As String, ByVal PortNo As Integer, ByVal UserName As String, ByVal Password As String, ByVal Data As String) As Integer
        FTP = TRxData_LIB.FTP_FUNC(WorkingDirectory, IpAddress, PortNo, UserName, Password, Data)
    End Function
End Class
