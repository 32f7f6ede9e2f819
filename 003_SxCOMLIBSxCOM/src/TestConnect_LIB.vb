' Asks an external scale tool which devices answer over a serial, Ethernet, modem or FTP link, and
' returns the answer as "ON:<online>|OFF:<offline>". Each of the four entry points follows the
' same path. It resets the shared result fields and checks its parameters through Utilities_LIB.
' It then writes the tool's control files through GenerateSwcVor_LIB and GenerateSwcAnw_LIB and
' runs Swc_bat.exe. If that run leaves a WARE file, it runs sxascii.exe to turn WARE into
' WARE.txt. The text read back is split at "|" into the online and offline lists, written to a
' status CSV, and then the temporary files are deleted. All working state is held in Shared fields
' and in the process-wide current directory, so two calls must never run at the same time.
Imports System.IO

Class TestConnect_LIB

    ''' <summary>
    ''' Holds whichever external tool is running at the moment; each run is waited for and closed
    ''' before the next start.
    ''' </summary>
    Private Shared Process_MVAR As Process
    ''' <summary>
    ''' Result of the current call; it is returned only if the CSV step and the cleanup step both
    ''' succeed.
    ''' </summary>
    Private Shared Returnvalue_MVAR As String = Nothing
    ''' <summary>
    ''' Captured again at the start of each call, and restored after each tool run.
    ''' </summary>
    Private Shared CurDirectory_MVAR As String = CurDir()
    ''' <summary>
    ''' Trimmed text from Utilities_LIB.InterpretWare_FUNC; the part before the first "|" becomes
    ''' the online list and the rest becomes the offline list.
    ''' </summary>
    Private Shared InterpretedWare_MVAR As String = Nothing
    ''' <summary>
    ''' 1-based character position, as Mid expects, used while splitting InterpretedWare_MVAR.
    ''' </summary>
    Private Shared counter_MVAR As Integer = 0
    ''' <summary>
    ''' "0" means no online device has been found, so a call with no online devices reports "ON:0".
    ''' </summary>
    Private Shared OnlineDevices_MVAR As String = "0"
    ''' <summary>
    ''' "0" means no offline device has been found, so a call with no offline devices reports
    ''' "OFF:0".
    ''' </summary>
    Private Shared OfflineDevices_MVAR As String = "0"
    ''' <summary>
    ''' Stays at 1 while the online section is being read; each "|" lowers it, and any value other
    ''' than 1 sends characters to the offline list.
    ''' </summary>
    Private Shared indicator_MVAR As Integer = 1

    ''' <summary>
    ''' For testing the connection of Devices
    ''' </summary>
    ''' <param name="WorkingDirectory">Working directory path, ex: "C:\Temp"</param>
    ''' <param name="COMPort">Serial port number of the computer: 1 or 2</param>
    ''' <param name="BaudRate">Transmission speed: 150 to 115400</param>
    ''' <param name="DataBits">Bits containing information: 7 or 8 bits</param>
    ''' <param name="StopBits">Indicates the end of transmited data: 1, 1.5, 2</param>
    ''' <param name="Parity">Parity bit value: 0  = disabled</param>
    ''' <param name="BlockCheck">Check sum or CRC</param>
    ''' <returns>Returns List of Online and Offline devices</returns>
    Friend Shared Function Serial_FUNC(ByVal WorkingDirectory As String, ByVal COMPort As Integer, ByVal BaudRate As Integer, ByVal DataBits As Integer, ByVal StopBits As String, ByVal Parity As String, ByVal BlockCheck As Integer) As String

        ' Reset at the start of every call because the fields are Shared; without this, a call
        ' would append to the lists and split state left by the previous call.
        indicator_MVAR = 1
        OnlineDevices_MVAR = "0"
        OfflineDevices_MVAR = "0"
        CurDirectory_MVAR = CurDir()

        ' In VB, comparing a string with "= Nothing" is also true for "", so either Nothing or an
        ' empty string from the check ends the call; the value from the second call is then used
        ' as a direct prefix for names such as "WARE".
        If Utilities_LIB.VerifyWorkingDirectory_FUNC(WorkingDirectory) = Nothing Then Return Nothing
        WorkingDirectory = Utilities_LIB.VerifyWorkingDirectory_FUNC(WorkingDirectory)

        Dim ParityChar As Char
        Dim StopBitsSingle As Single
        Try
            ' Parsed with the invariant culture, so the documented "1.5" reads the same on every
            ' machine.
            StopBitsSingle = Convert.ToSingle(StopBits, Globalization.CultureInfo.InvariantCulture)
        Catch
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Error on StopBits Parameter")
            GoTo Endfunc
        End Try

        Try
            ' Convert.ToChar(String) accepts exactly one character; "", Nothing or a longer string
            ' such as "00" throws and goes to the Catch.
            ParityChar = Convert.ToChar(Parity)
        Catch
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Error on Parity Parameter")
            GoTo Endfunc
        End Try

        ' The Utilities_LIB checks return 1 on failure; the parsed Single and Char are checked
        ' here, not the original strings.
        If Utilities_LIB.VerifySerialParameters_FUNC(WorkingDirectory, COMPort, BaudRate, DataBits, StopBitsSingle, ParityChar, BlockCheck) = 1 Then Return Nothing
        ' Swc_bat.exe and sxascii.exe are started below by bare name from this directory, so their
        ' presence is checked before any control file is written.
        If Utilities_LIB.VerifyFileExistence_FUNC(WorkingDirectory, "SWC_BAT.EXE|FCE32.DLL|SXASCII.EXE") = 1 Then Return Nothing


        ' A leftover "WARE" from an earlier run would make the existence check below report scales
        ' that did not answer this time.
        If File.Exists(WorkingDirectory + "WARE") = True Then File.Delete(WorkingDirectory + "WARE")

        'START: Getting connected scales
        If GenerateSwcVor_LIB.GenerateSwcVor_FUNC(WorkingDirectory) = 1 Then Return Nothing
        ' The serial settings go into the control file that Swc_bat.exe reads; all four methods
        ' pass the same "N WARE" argument.
        If GenerateSwcAnw_LIB.Serial_FUNC(WorkingDirectory, COMPort, BaudRate, DataBits, StopBitsSingle, ParityChar, BlockCheck, "N WARE") = 1 Then Return Nothing

        ' Process.Start gets relative names, so the working directory is made current first, which
        ' lets "Swc_bat.exe" and "SWC_ANW.anw" resolve there.
        Directory.SetCurrentDirectory(WorkingDirectory)
        Process_MVAR = Process.Start("Swc_bat.exe", "SWC_ANW.anw")
        ' Blocks until the tool exits, so the WARE check below sees the finished result.
        Process_MVAR.WaitForExit()
        Process_MVAR.Close()
        ' Restores the directory that was current when this call began.
        Directory.SetCurrentDirectory(CurDirectory_MVAR)

        ' With no WARE file the error file is written but the call does not return early; both
        ' lists stay "0", so the result is "ON:0|OFF:0" and the CSV records that.
        If File.Exists(WorkingDirectory + "WARE") = False Then
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "No Scale Connected.")

        Else
            ' WARE.IF must exist before sxascii.exe runs because its command line names WARE.IF as
            ' an input.
            If Utilities_LIB.GenerateWareIf_FUNC(WorkingDirectory) = 1 Then Return Nothing

            Directory.SetCurrentDirectory(WorkingDirectory)
            ' Converts WARE into WARE.txt using WARE.IF; the current directory is switched again
            ' so the relative names resolve.
            Process_MVAR = Process.Start("sxascii.exe", "/in1WARE /out1WARE.txt WARE.IF")
            Process_MVAR.WaitForExit()
            Process_MVAR.Close()
            Directory.SetCurrentDirectory(CurDirectory_MVAR)


            ' The converter's exit code is not read, so the presence of WARE.txt is the only
            ' success test.
            If File.Exists(WorkingDirectory + "WARE.txt") = False Then
                Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Error in converting sx file to text file.")
                Return Nothing
            End If

            ' Trimmed so that leading or trailing spaces are not copied into either list.
            InterpretedWare_MVAR = Trim(Utilities_LIB.InterpretWare_FUNC(WorkingDirectory))

            ' For "12|34", positions 1 and 2 go online; at position 3 the "|" sets the indicator
            ' to 0 and moves the counter to 4, so "3" and "4" go offline; the result is
            ' "ON:12|OFF:34". An empty string skips the loop.
            For counter_MVAR = 1 To Len(InterpretedWare_MVAR)
                If Mid(InterpretedWare_MVAR, counter_MVAR, 1) = "|" Then
                    indicator_MVAR -= 1
                    ' Advancing the loop variable here skips the "|" itself; if "|" is the last
                    ' character, Mid past the end returns "" and nothing is added.
                    counter_MVAR += 1
                End If

                If indicator_MVAR = 1 Then
                    ' The "0" placeholder is cleared before the first append (Nothing + text gives
                    ' just the text), so a list that receives characters does not keep a leading
                    ' "0".
                    If OnlineDevices_MVAR = "0" Then OnlineDevices_MVAR = Nothing
                    OnlineDevices_MVAR += Mid(InterpretedWare_MVAR, counter_MVAR, 1)
                Else
                    ' Any indicator below 1, including after a second "|", still sends characters
                    ' to the offline list.
                    If OfflineDevices_MVAR = "0" Then OfflineDevices_MVAR = Nothing
                    OfflineDevices_MVAR += Mid(InterpretedWare_MVAR, counter_MVAR, 1)
                End If
            Next
        End If

        ' Built before the CSV and cleanup steps; if either of them returns 1, the caller gets
        ' Nothing instead of this string.
        Returnvalue_MVAR = "ON:" + OnlineDevices_MVAR + "|OFF:" + OfflineDevices_MVAR
        If Utilities_LIB.GenerateStatusCSVFile_FUNC(WorkingDirectory, OnlineDevices_MVAR, OfflineDevices_MVAR) = 1 Then Return Nothing
        ' Runs after both the scale-found path and the no-scale path, clearing the intermediate
        ' files from the working directory.
        If Utilities_LIB.DelFiles_FUNC(WorkingDirectory, "WARE.IF|WARE.txt|WARE|SxCOM_LIB.err") = 1 Then Return Nothing
        Return Returnvalue_MVAR

' Reached only when StopBits or Parity fails to parse; the Integer 1 becomes the string "1", so
' callers get "1" here but Nothing from every other failure.
Endfunc:
        Return 1
    End Function

    ''' <summary>
    ''' For testing the connection of Devices
    ''' </summary>
    ''' <param name="WorkingDirectory">Working directory path, ex: "C:\Temp"</param>
    ''' <param name="IPAddress">Scale's IP Address</param>
    ''' <param name="PortNo">Scale's Port No</param>
    ''' <returns>Returns List of Online and Offline devices</returns>
    Friend Shared Function Ethernet_FUNC(ByVal WorkingDirectory As String, ByVal IPAddress As String, ByVal PortNo As Integer) As String

        ' Same per-call reset as the serial entry point, needed because every field is Shared.
        indicator_MVAR = 1
        OnlineDevices_MVAR = "0"
        OfflineDevices_MVAR = "0"
        CurDirectory_MVAR = CurDir()

        If Utilities_LIB.VerifyWorkingDirectory_FUNC(WorkingDirectory) = Nothing Then Return Nothing
        WorkingDirectory = Utilities_LIB.VerifyWorkingDirectory_FUNC(WorkingDirectory)

        ' No string parameters need parsing here, so this method has no "1" return path; every
        ' failure returns Nothing.
        If Utilities_LIB.VerifyEthernetParameters_FUNC(WorkingDirectory, IPAddress, PortNo) = 1 Then Return Nothing
        If Utilities_LIB.VerifyFileExistence_FUNC(WorkingDirectory, "SWC_BAT.EXE|FCE32.DLL|SXASCII.EXE") = 1 Then Return Nothing


        ' Removing a leftover WARE keeps the existence check after the tool run tied to this call.
        If File.Exists(WorkingDirectory + "WARE") = True Then File.Delete(WorkingDirectory + "WARE")

        'START: Getting connected scales
        If GenerateSwcVor_LIB.GenerateSwcVor_FUNC(WorkingDirectory) = 1 Then Return Nothing
        ' The Ethernet control file carries the IP address and port in place of serial settings;
        ' every later step matches the other entry points.
        If GenerateSwcAnw_LIB.Ethernet_FUNC(WorkingDirectory, IPAddress, PortNo, "N WARE") = 1 Then Return Nothing

        ' The working directory is made current only for the tool run and is restored right after
        ' it.
        Directory.SetCurrentDirectory(WorkingDirectory)
        Process_MVAR = Process.Start("Swc_bat.exe", "SWC_ANW.anw")
        Process_MVAR.WaitForExit()
        Process_MVAR.Close()
        Directory.SetCurrentDirectory(CurDirectory_MVAR)

        ' No WARE means no scale answered; the result falls through as "ON:0|OFF:0".
        If File.Exists(WorkingDirectory + "WARE") = False Then
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "No Scale Connected.")

        Else
            If Utilities_LIB.GenerateWareIf_FUNC(WorkingDirectory) = 1 Then Return Nothing

            Directory.SetCurrentDirectory(WorkingDirectory)
            Process_MVAR = Process.Start("sxascii.exe", "/in1WARE /out1WARE.txt WARE.IF")
            Process_MVAR.WaitForExit()
            Process_MVAR.Close()
            Directory.SetCurrentDirectory(CurDirectory_MVAR)

            If File.Exists(WorkingDirectory + "WARE.txt") = False Then
                Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Error in converting sx file to text file.")
                Return Nothing
            End If

            InterpretedWare_MVAR = Trim(Utilities_LIB.InterpretWare_FUNC(WorkingDirectory))

            ' Same split as in the serial path: characters before the first "|" are online
            ' devices, and characters after it are offline devices.
            For counter_MVAR = 1 To Len(InterpretedWare_MVAR)
                If Mid(InterpretedWare_MVAR, counter_MVAR, 1) = "|" Then
                    indicator_MVAR -= 1
                    counter_MVAR += 1
                End If

                If indicator_MVAR = 1 Then
                    If OnlineDevices_MVAR = "0" Then OnlineDevices_MVAR = Nothing
                    OnlineDevices_MVAR += Mid(InterpretedWare_MVAR, counter_MVAR, 1)
                Else
                    If OfflineDevices_MVAR = "0" Then OfflineDevices_MVAR = Nothing
                    OfflineDevices_MVAR += Mid(InterpretedWare_MVAR, counter_MVAR, 1)
                End If
            Next
        End If

        Returnvalue_MVAR = "ON:" + OnlineDevices_MVAR + "|OFF:" + OfflineDevices_MVAR
        ' A failure here or in the cleanup returns Nothing even though the scan itself succeeded.
        If Utilities_LIB.GenerateStatusCSVFile_FUNC(WorkingDirectory, OnlineDevices_MVAR, OfflineDevices_MVAR) = 1 Then Return Nothing
        If Utilities_LIB.DelFiles_FUNC(WorkingDirectory, "WARE.IF|WARE.txt|WARE|SxCOM_LIB.err") = 1 Then Return Nothing
        Return Returnvalue_MVAR

    End Function

    ''' <summary>
    ''' For testing the connection of Devices
    ''' </summary>
    ''' <param name="WorkingDirectory">Working directory path, ex: "C:\Temp"</param>
    ''' <param name="COMPort">Serial port number of the computer: 1 or 2</param>
    ''' <param name="BaudRate">Transmission speed: 150 to 115400</param>
    ''' <param name="DataBits">Bits containing information: 7 or 8 bits</param>
    ''' <param name="StopBits">Indicates the end of transmited data: 1, 1.5, 2</param>
    ''' <param name="Parity">Parity bit value: 0  = disabled</param>
    ''' <param name="BlockCheck">Check sum or CRC</param>
    ''' <param name="ModemNo">Modem number</param>
    ''' <returns>Returns List of Online and Offline devices</returns>
    Friend Shared Function Modem_FUNC(ByVal WorkingDirectory As String, ByVal COMPort As Integer, ByVal BaudRate As Integer, ByVal DataBits As Integer, ByVal StopBits As String, ByVal Parity As String, ByVal BlockCheck As Integer, ByVal ModemNo As Integer) As String

        ' Same per-call reset of the Shared fields and the saved directory.
        indicator_MVAR = 1
        OnlineDevices_MVAR = "0"
        OfflineDevices_MVAR = "0"
        CurDirectory_MVAR = CurDir()

        If Utilities_LIB.VerifyWorkingDirectory_FUNC(WorkingDirectory) = Nothing Then Return Nothing
        WorkingDirectory = Utilities_LIB.VerifyWorkingDirectory_FUNC(WorkingDirectory)

        Dim StopBitsSingle As Single
        Dim ParityChar As Char
        ' StopBits and Parity are parsed as in the serial path; a failure jumps to Endfunc and the
        ' call returns "1".
        Try
            StopBitsSingle = Convert.ToSingle(StopBits, Globalization.CultureInfo.InvariantCulture)
        Catch
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Error on StopBits Parameter")
            GoTo Endfunc
        End Try

        Try
            ParityChar = Convert.ToChar(Parity)
        Catch
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Error on Parity Parameter")
            GoTo Endfunc
        End Try

        ' ModemNo is checked together with the serial line settings before any file is written.
        If Utilities_LIB.VerifyModemParameters_FUNC(WorkingDirectory, COMPort, BaudRate, DataBits, StopBitsSingle, ParityChar, BlockCheck, ModemNo) = 1 Then Return Nothing
        If Utilities_LIB.VerifyFileExistence_FUNC(WorkingDirectory, "SWC_BAT.EXE|FCE32.DLL|SXASCII.EXE") = 1 Then Return Nothing

        If File.Exists(WorkingDirectory + "WARE") = True Then File.Delete(WorkingDirectory + "WARE")

        'START: Getting connected scales
        If GenerateSwcVor_LIB.GenerateSwcVor_FUNC(WorkingDirectory) = 1 Then Return Nothing
        ' The modem control file receives both the serial settings and ModemNo.
        If GenerateSwcAnw_LIB.Modem_FUNC(WorkingDirectory, COMPort, BaudRate, DataBits, StopBitsSingle, ParityChar, BlockCheck, ModemNo, "N WARE") = 1 Then Return Nothing

        Directory.SetCurrentDirectory(WorkingDirectory)
        Process_MVAR = Process.Start("Swc_bat.exe", "SWC_ANW.anw")
        Process_MVAR.WaitForExit()
        Process_MVAR.Close()
        Directory.SetCurrentDirectory(CurDirectory_MVAR)

        If File.Exists(WorkingDirectory + "WARE") = False Then
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "No Scale Connected.")

        Else
            If Utilities_LIB.GenerateWareIf_FUNC(WorkingDirectory) = 1 Then Return Nothing

            ' The directory switch is needed again because sxascii.exe and its file arguments are
            ' given as relative names.
            Directory.SetCurrentDirectory(WorkingDirectory)
            Process_MVAR = Process.Start("sxascii.exe", "/in1WARE /out1WARE.txt WARE.IF")
            Process_MVAR.WaitForExit()
            Process_MVAR.Close()
            Directory.SetCurrentDirectory(CurDirectory_MVAR)

            If File.Exists(WorkingDirectory + "WARE.txt") = False Then
                Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Error in converting sx file to text file.")
                Return Nothing
            End If

            InterpretedWare_MVAR = Trim(Utilities_LIB.InterpretWare_FUNC(WorkingDirectory))

            ' Same "|"-driven split into the online and offline lists as in the other entry
            ' points.
            For counter_MVAR = 1 To Len(InterpretedWare_MVAR)
                If Mid(InterpretedWare_MVAR, counter_MVAR, 1) = "|" Then
                    indicator_MVAR -= 1
                    counter_MVAR += 1
                End If

                If indicator_MVAR = 1 Then
                    If OnlineDevices_MVAR = "0" Then OnlineDevices_MVAR = Nothing
                    OnlineDevices_MVAR += Mid(InterpretedWare_MVAR, counter_MVAR, 1)
                Else
                    If OfflineDevices_MVAR = "0" Then OfflineDevices_MVAR = Nothing
                    OfflineDevices_MVAR += Mid(InterpretedWare_MVAR, counter_MVAR, 1)
                End If
            Next
        End If

        Returnvalue_MVAR = "ON:" + OnlineDevices_MVAR + "|OFF:" + OfflineDevices_MVAR
        If Utilities_LIB.GenerateStatusCSVFile_FUNC(WorkingDirectory, OnlineDevices_MVAR, OfflineDevices_MVAR) = 1 Then Return Nothing
        If Utilities_LIB.DelFiles_FUNC(WorkingDirectory, "WARE.IF|WARE.txt|WARE|SxCOM_LIB.err") = 1 Then Return Nothing
        Return Returnvalue_MVAR

Endfunc:
        ' Reached only from the StopBits and Parity parse failures; the caller receives the string
        ' "1".
        Return 1
    End Function

    ''' <summary>
    ''' For testing the connection of Devices
    ''' </summary>
    ''' <param name="WorkingDirectory">Working directory path, ex: "C:\Temp"</param>
    ''' <param name="IPAddress">Scale's IP Address</param>
    ''' <param name="PortNo">Scale's Port No</param>
    ''' <param name="Username">FTP Username</param>
    ''' <param name="Password">FTP Password</param>
    ''' <returns>Returns List of Online and Offline devices</returns>
    Friend Shared Function FTP_FUNC(ByVal WorkingDirectory As String, ByVal IPAddress As String, ByVal PortNo As Integer, ByVal Username As String, ByVal Password As String) As String

        ' Same per-call reset of the Shared fields and the saved directory.
        indicator_MVAR = 1
        OnlineDevices_MVAR = "0"
        OfflineDevices_MVAR = "0"
        CurDirectory_MVAR = CurDir()

        If Utilities_LIB.VerifyWorkingDirectory_FUNC(WorkingDirectory) = Nothing Then Return Nothing
        WorkingDirectory = Utilities_LIB.VerifyWorkingDirectory_FUNC(WorkingDirectory)

        ' Username is checked here, while Password is only passed on to the control-file builder
        ' below.
        If Utilities_LIB.VerifyFTPParameters_FUNC(WorkingDirectory, IPAddress, PortNo, Username) = 1 Then Return Nothing
        If Utilities_LIB.VerifyFileExistence_FUNC(WorkingDirectory, "SWC_BAT.EXE|FCE32.DLL|SXASCII.EXE") = 1 Then Return Nothing


        If File.Exists(WorkingDirectory + "WARE") = True Then File.Delete(WorkingDirectory + "WARE")

        'START: Getting connected scales
        If GenerateSwcVor_LIB.GenerateSwcVor_FUNC(WorkingDirectory) = 1 Then Return Nothing
        ' The FTP control file carries the address, port and credentials; the later steps match
        ' the other entry points.
        If GenerateSwcAnw_LIB.FTP_FUNC(WorkingDirectory, IPAddress, PortNo, Username, Password, "N WARE") = 1 Then Return Nothing

        Directory.SetCurrentDirectory(WorkingDirectory)
        Process_MVAR = Process.Start("Swc_bat.exe", "SWC_ANW.anw")
        Process_MVAR.WaitForExit()
        Process_MVAR.Close()
        Directory.SetCurrentDirectory(CurDirectory_MVAR)

        ' With no WARE file the result is "ON:0|OFF:0", and the status CSV is still written.
        If File.Exists(WorkingDirectory + "WARE") = False Then
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "No Scale Connected.")

        Else
            If Utilities_LIB.GenerateWareIf_FUNC(WorkingDirectory) = 1 Then Return Nothing

            Directory.SetCurrentDirectory(WorkingDirectory)
            Process_MVAR = Process.Start("sxascii.exe", "/in1WARE /out1WARE.txt WARE.IF")
            Process_MVAR.WaitForExit()
            Process_MVAR.Close()
            Directory.SetCurrentDirectory(CurDirectory_MVAR)

            If File.Exists(WorkingDirectory + "WARE.txt") = False Then
                Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Error in converting sx file to text file.")
                Return Nothing
            End If

            InterpretedWare_MVAR = Trim(Utilities_LIB.InterpretWare_FUNC(WorkingDirectory))

            ' Same split as above; for "|7", the online list stays "0" and the offline list
            ' becomes "7".
            For counter_MVAR = 1 To Len(InterpretedWare_MVAR)
                If Mid(InterpretedWare_MVAR, counter_MVAR, 1) = "|" Then
                    indicator_MVAR -= 1
                    counter_MVAR += 1
                End If

                If indicator_MVAR = 1 Then
                    If OnlineDevices_MVAR = "0" Then OnlineDevices_MVAR = Nothing
                    OnlineDevices_MVAR += Mid(InterpretedWare_MVAR, counter_MVAR, 1)
                Else
                    If OfflineDevices_MVAR = "0" Then OfflineDevices_MVAR = Nothing
                    OfflineDevices_MVAR += Mid(InterpretedWare_MVAR, counter_MVAR, 1)
                End If
            Next
        End If

        Returnvalue_MVAR = "ON:" + OnlineDevices_MVAR + "|OFF:" + OfflineDevices_MVAR
        If Utilities_LIB.GenerateStatusCSVFile_FUNC(WorkingDirectory, OnlineDevices_MVAR, OfflineDevices_MVAR) = 1 Then Return Nothing
        ' Cleanup failure returns Nothing, so a caller only gets the result string once the
        ' temporary files have been removed.
        If Utilities_LIB.DelFiles_FUNC(WorkingDirectory, "WARE.IF|WARE.txt|WARE|SxCOM_LIB.err") = 1 Then Return Nothing
        Return Returnvalue_MVAR

    End Function

End Class
