''' <summary>
''' Offers COM clients the same three links as the sales reader: serial, Ethernet and modem. Each
''' method sends the SxParameters string to the matching GetSxParameters_LIB function instead of a
''' sales ID. The class holds nothing but its ID constants, and each method returns the library's
''' Object result unchanged as a Variant.
''' </summary>
<Microsoft.VisualBasic.ComClass("1f279c8e-463e-457e-af5e-4f58b35fe507", "a1c0bdc8-9512-40be-91fb-b7b797520c18", "ce2e4347-b16a-447d-88e4-7ee5fcfd6604")> Public Class GetSxParameters
    Public Const ClassId As String = "1f279c8e-463e-457e-af5e-4f58b35fe507"
    Public Const InterfaceId As String = "a1c0bdc8-9512-40be-91fb-b7b797520c18"
    Public Const EventsId As String = "ce2e4347-b16a-447d-88e4-7ee5fcfd6604"

    ''' <summary>
    ''' Serial and Modem take the port settings in the same order, with StopBits and Parity as
    ''' strings and BlockCheck as an integer. Modem adds ModemNo just before SxParameters.
    ''' </summary>
    Public Function Serial(ByVal WorkingDirectory As String, ByVal COMPort As Integer, ByVal BaudRate As Integer, ByVal DataBits As Integer, ByVal StopBits As String, ByVal Parity As String, ByVal BlockCheck As Integer, ByVal SxParameters As String) As Object
        Serial = GetSxParameters_LIB.Serial_FUNC(WorkingDirectory, COMPort, BaudRate, DataBits, StopBits, Parity, BlockCheck, SxParameters)
    End Function

    Public Function Ethernet(ByVal WorkingDirectory As String, ByVal IPAddress As String, ByVal PortNo As Integer, ByVal SxParameters As String) As Object
        Ethernet = GetSxParameters_LIB.Ethernet_FUNC(WorkingDirectory, IPAddress, PortNo, SxParameters)
    End Function

    Public Function Modem(ByVal WorkingDirectory As String, ByVal COMPort As Integer, ByVal BaudRate As Integer, ByVal DataBits As Integer, ByVal StopBits As String, ByVal Parity As String, ByVal BlockCheck As Integer, ByVal ModemNo As Integer, ByVal SxParameters As String) As Object
        Modem = GetSxParameters_LIB.Modem_FUNC(WorkingDirectory, COMPort, BaudRate, DataBits, StopBits, Parity, BlockCheck, ModemNo, SxParameters)
    End Function
End Class
