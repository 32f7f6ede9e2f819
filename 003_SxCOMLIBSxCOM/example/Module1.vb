''' <summary>
''' Example client of the SxCOM library: tests the connection of the scales at an IP address, with
''' Swc_Bat.exe, Fce32.dll and Sxascii.exe in the working directory, and prints the online and
''' offline devices.
''' </summary>
Module Module1

    Sub Main(ByVal Args() As String)
        If Args.Length < 3 Then
            Console.WriteLine("Usage: SxCOMExample WorkingDirectory IPAddress PortNo")
            Return
        End If

        Dim Result As String = New SxCOM_LIB.SxCOM.TestConnect().Ethernet(Args(0), Args(1), CInt(Args(2)))
        If Result Is Nothing Then
            Console.WriteLine("Failed: see SxCOM_LIB.err in " & Args(0))
        Else
            Console.WriteLine(Result)
        End If
    End Sub

End Module
