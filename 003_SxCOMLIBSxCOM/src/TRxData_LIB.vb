''' <summary>
''' TRxData Library
''' Private Functions Library to handle Data Transfer (TRxData) SxCOM API
''' </summary>
Friend Class TRxData_LIB

    ''' <summary>
    ''' Serial Function
    ''' </summary>
    ''' <returns>0 if succeeded, 1 if error occured</returns>
    Friend Shared Function Serial_FUNC(ByVal WorkingDirectory As String, ByVal COMPort As Integer, ByVal BaudRate As Integer, ByVal DataBits As Integer, ByVal StopBits As String, ByVal Parity As String, ByVal Blockcheck As Integer, ByVal Data As String) As Integer
        ' Unlike the later checks, this one writes no error file, because GenerateErrorFile_FUNC
        ' is always given the working directory and here there is none. The caller learns of the
        ' failure from the message box and the return value of 1.
        If WorkingDirectory = "" Then
            MsgBox("Missing Parameter: Working Directory")
            Return 1
        End If

        'Check if Working Directory is valid. If not, create it
        WorkingDirectory = Utilities_LIB.CheckSlash_FUNC(WorkingDirectory)
        ' The existence test uses the path as given, while creation uses its full form; a relative
        ' path resolves against the current directory either way. A failed create is swallowed, so
        ' a folder that cannot be made is caught later, at the latest by the swc_bat.exe check,
        ' which then returns 1.
        If Not System.IO.Directory.Exists(WorkingDirectory) Then
            Try
                System.IO.Directory.CreateDirectory(System.IO.Path.GetFullPath(WorkingDirectory))
            Catch
                'No Action Directory already exists
            End Try
        End If

        'Delete any residue Error file
        If System.IO.File.Exists(WorkingDirectory & "swc_err.log") Then
            ' This must happen before the run, because afterwards the mere presence of swc_err.log
            ' is read as failure. A log left by an earlier run would make a good transfer return
            ' 1.
            System.IO.File.Delete(WorkingDirectory & "swc_err.log")
        End If

        'Check StopBits
        Dim cwStopBits As Single
        Try
            ' Parsed with the invariant culture, so "1.5" reads the same on every system. A null
            ' string gives 0 rather than an error, so range checks are left to
            ' VerifySerialParameters_FUNC.
            cwStopBits = Convert.ToSingle(StopBits, Globalization.CultureInfo.InvariantCulture)
        Catch
            ' Reached for text such as "one" that the invariant culture cannot read as a number.
            ' The call ends before any file is written or any tool is started.
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Error on Stopbits Parameter")
            Return 1
        End Try

        'Check Parity
        Dim cwParity As Char
        Try
            ' Convert.ToChar on a string needs exactly one character. "E" gives 'E', while "",
            ' "EV" or Nothing throw and end the call here with an error file.
            cwParity = Convert.ToChar(Parity)
        Catch
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Error on Parity Parameter")
            Return 1
        End Try

        'Verify Serial Parameters
        If Utilities_LIB.VerifySerialParameters_FUNC(WorkingDirectory, COMPort, BaudRate, DataBits, cwStopBits, cwParity, Blockcheck) = 1 Then Return 1

        'Check if swc_bat exists
        If Not System.IO.File.Exists(WorkingDirectory & "swc_bat.exe") Then
            ' Both the message box and the error file show the full path, so a relative working
            ' directory appears resolved against the current directory.
            MsgBox("swc_bat.exe does not exist in " & System.IO.Path.GetFullPath(WorkingDirectory))
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "swc_bat.exe does not exist in " & System.IO.Path.GetFullPath(WorkingDirectory))
            Return 1
        End If

        'Check if fce32.dll exists
        If Not System.IO.File.Exists(WorkingDirectory & "fce32.dll") Then
            ' This code only checks that fce32.dll is present; nothing here loads it or passes it
            ' on.
            MsgBox("fce32.dll does not exist in " & System.IO.Path.GetFullPath(WorkingDirectory))
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "fce32.dll does not exist in " & System.IO.Path.GetFullPath(WorkingDirectory))
            Return 1
        End If

        'Generate swc_vor.dat file
        If GenerateSwcVor_LIB.GenerateSwcVor_FUNC(WorkingDirectory) = 1 Then
            ' Only a return of 1 counts as failure. The file this step produces is removed at the
            ' end of a successful run only; each return 1 below leaves it in place.
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Error Writing SWC_VOR.DAT")
            Return 1
        End If

        'Execute SWC_BAT.EXE
        Dim sCurDir As String
        Try
            ' The current directory is saved first inside the Try so that the Catch can restore
            ' it. The request file is written before the directory changes, so GenerateSwcAnw_LIB
            ' is handed the working folder explicitly rather than relying on the current
            ' directory.
            sCurDir = CurDir()
            'Generate SWC_ANW.ANW file
            GenerateSwcAnw_LIB.Serial_FUNC(WorkingDirectory, COMPort, BaudRate, DataBits, cwStopBits, cwParity, Blockcheck, Data)
            ' swc_bat.exe and swc_anw.anw are named without a path, so they are found only because
            ' the working directory is current by now. This change must stay before Process.Start.
            System.IO.Directory.SetCurrentDirectory(WorkingDirectory)
            Dim p As Process
            p = Process.Start("swc_bat.exe", "swc_anw.anw")

            ' WaitForExit has no timeout, so the call returns only when swc_bat.exe ends. The exit
            ' code is never read; success is judged only by the log test below.
            p.WaitForExit()
            p.Close()
            ' CurDir() is still the working directory here, so this tests the same path cleared at
            ' the top. Each early return restores the saved directory first, because the current
            ' directory is shared by the whole process and the caller's relative paths would
            ' otherwise resolve inside the working folder.
            If System.IO.File.Exists(Utilities_LIB.CheckSlash_FUNC(CurDir()) & "swc_err.log") Then
                System.IO.Directory.SetCurrentDirectory(sCurDir)
                Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Error Executing swc_bat.exe")
                Return 1
            End If
        Catch
            ' Covers a missing or unstartable executable as well as failures while the request
            ' file is written. The original directory is restored before the error file is
            ' written.
            System.IO.Directory.SetCurrentDirectory(sCurDir)
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Error Executing swc_bat.exe")
            Return 1
        End Try
        ' Every path out of the run restores the current directory. The delete below uses the
        ' full working-folder path, so it does not depend on which directory is current.
        System.IO.Directory.SetCurrentDirectory(sCurDir)
        'Delete swc_vor.dat
        Try
            ' File.Delete does not throw for a file that is absent, so this Catch only absorbs
            ' errors such as a locked or read-only file. A leftover file does not change the
            ' result.
            System.IO.File.Delete(WorkingDirectory & "SWC_VOR.DAT")
        Catch
            'No Action
        End Try

        ' Reached only when swc_bat.exe ended without leaving swc_err.log in the working folder.
        Return 0
    End Function

    ''' <summary>
    ''' Ethernet Function
    ''' </summary>
    ''' <returns>0 if succeeded , 1 if error occured</returns>
    Friend Shared Function Ethernet_FUNC(ByVal WorkingDirectory As String, ByVal IpAddress As String, ByVal PortNo As Integer, ByVal Data As String) As Integer
        ' Follows the same steps as Serial_FUNC. There is no text to parse, so the address and
        ' port go straight to VerifyEthernetParameters_FUNC.
        If WorkingDirectory = "" Then
            MsgBox("Missing Parameter: Working Directory")
            Return 1
        End If

        'Check if Working Directory is valid. If not, create it
        WorkingDirectory = Utilities_LIB.CheckSlash_FUNC(WorkingDirectory)
        If Not System.IO.Directory.Exists(WorkingDirectory) Then
            Try
                System.IO.Directory.CreateDirectory(System.IO.Path.GetFullPath(WorkingDirectory))
            Catch
                'No Action Directory already exists
            End Try
        End If

        'Delete any residue Error file
        If System.IO.File.Exists(WorkingDirectory & "swc_err.log") Then
            ' Cleared before verification, so even a call that fails on its parameters starts from
            ' an empty log.
            System.IO.File.Delete(WorkingDirectory & "swc_err.log")
        End If

        'Verify Ethernet Parameters
        If Utilities_LIB.VerifyEthernetParameters_FUNC(WorkingDirectory, IpAddress, PortNo) = 1 Then Return 1

        'Check if swc_bat exists
        If Not System.IO.File.Exists(WorkingDirectory & "swc_bat.exe") Then
            MsgBox("swc_bat.exe does not exist in " & System.IO.Path.GetFullPath(WorkingDirectory))
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "swc_bat.exe does not exist in " & System.IO.Path.GetFullPath(WorkingDirectory))
            Return 1
        End If

        'Check if fce32.dll exists
        If Not System.IO.File.Exists(WorkingDirectory & "fce32.dll") Then
            MsgBox("fce32.dll does not exist in " & System.IO.Path.GetFullPath(WorkingDirectory))
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "fce32.dll does not exist in " & System.IO.Path.GetFullPath(WorkingDirectory))
            Return 1
        End If

        'Generate swc_vor.dat file
        If GenerateSwcVor_LIB.GenerateSwcVor_FUNC(WorkingDirectory) = 1 Then
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Error Writing SWC_VOR.DAT")
            Return 1
        End If

        'Execute SWC_BAT.EXE
        Dim sCurDir As String
        Try
            ' The request file here carries the address, port and data instead of serial settings.
            ' It is still written before the directory changes.
            sCurDir = CurDir()
            'Generate SWC_ANW.ANW file
            GenerateSwcAnw_LIB.Ethernet_FUNC(WorkingDirectory, IpAddress, PortNo, Data)
            System.IO.Directory.SetCurrentDirectory(WorkingDirectory)

            Dim p As Process
            p = Process.Start("swc_bat.exe", "swc_anw.anw")
            p.WaitForExit()
            p.Close()

            If System.IO.File.Exists(Utilities_LIB.CheckSlash_FUNC(CurDir()) & "swc_err.log") Then
                System.IO.Directory.SetCurrentDirectory(sCurDir)
                Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Error Executing swc_bat.exe")
                Return 1
            End If
        Catch
            System.IO.Directory.SetCurrentDirectory(sCurDir)
            ' Unlike Serial_FUNC, this Catch also shows a message box, which is modal, so the call
            ' does not return until a user dismisses it.
            MsgBox("Execution Failed!")
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Error Executing swc_bat.exe")
            Return 1
        End Try
        System.IO.Directory.SetCurrentDirectory(sCurDir)
        'delete swc_vor.dat
        Try
            System.IO.File.Delete(WorkingDirectory & "SWC_VOR.DAT")
        Catch
            'No Action
        End Try

        Return 0

    End Function

    ''' <summary>
    ''' Modem Function
    ''' </summary>
    ''' <returns>0 if succeeded, 1 if error occured </returns>
    Friend Shared Function Modem_FUNC(ByVal WorkingDirectory As String, ByVal ComPort As Integer, ByVal BaudRate As Integer, ByVal DataBits As Integer, ByVal StopBits As String, ByVal Parity As String, ByVal BlockCheck As Integer, ByVal ModemNo As Integer, ByVal SxParameters As String) As Integer
        ' Follows Serial_FUNC, but parity is parsed before stop bits, and the modem number is
        ' added to both the checks and the request file.
        If WorkingDirectory = "" Then
            MsgBox("Missing Parameter: Working Directory")
            Return 1
        End If

        'Check if Working Directory is valid. If not, create it
        WorkingDirectory = Utilities_LIB.CheckSlash_FUNC(WorkingDirectory)
        If Not System.IO.Directory.Exists(WorkingDirectory) Then
            Try
                System.IO.Directory.CreateDirectory(System.IO.Path.GetFullPath(WorkingDirectory))
            Catch
                'No Action.  Directory exists
            End Try
        End If

        'Delete any residue Error file
        If System.IO.File.Exists(WorkingDirectory & "swc_err.log") Then
            System.IO.File.Delete(WorkingDirectory & "swc_err.log")
        End If

        'Verify Parameters
        Dim cwParity As Char
        Try
            ' Parity is converted first, so when both texts are bad, the error file names parity
            ' rather than stop bits.
            cwParity = Convert.ToChar(Parity)
        Catch
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Error on Parity Parameter")
            Return 1
        End Try

        Dim cwStopBits As Single
        Try
            ' Same invariant-culture parse as in Serial_FUNC: "1.5" gives 1.5 and Nothing gives 0,
            ' which is left to VerifyModemParameters_FUNC to reject or accept.
            cwStopBits = Convert.ToSingle(StopBits, Globalization.CultureInfo.InvariantCulture)
        Catch
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Error on StopBits Parameter")
            Return 1
        End Try

        'Verify Modem Parameters
        If Utilities_LIB.VerifyModemParameters_FUNC(WorkingDirectory, ComPort, BaudRate, DataBits, cwStopBits, cwParity, BlockCheck, ModemNo) = 1 Then Return 1

        'Check if swc_bat exists
        If Not System.IO.File.Exists(WorkingDirectory & "swc_bat.exe") Then
            MsgBox("swc_bat.exe does not exist in " & System.IO.Path.GetFullPath(WorkingDirectory))
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "swc_bat.exe does not exist in " & System.IO.Path.GetFullPath(WorkingDirectory))
            Return 1
        End If

        'Check if fce32.dll exists
        If Not System.IO.File.Exists(WorkingDirectory & "fce32.dll") Then
            MsgBox("fce32.dll does not exist in " & System.IO.Path.GetFullPath(WorkingDirectory))
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "fce32.dll does not exist in " & System.IO.Path.GetFullPath(WorkingDirectory))
            Return 1
        End If

        'Generate swc_vor.dat file
        If GenerateSwcVor_LIB.GenerateSwcVor_FUNC(WorkingDirectory) = 1 Then
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Error Writing SWC_VOR.DAT")
            Return 1
        End If

        'Execute SWC_BAT.EXE
        Dim sCurDir As String
        Try
            ' SxParameters goes unchanged to the request file; nothing in this method checks it.
            sCurDir = CurDir()
            'Generate SWC_ANW.ANW file
            GenerateSwcAnw_LIB.Modem_FUNC(WorkingDirectory, ComPort, BaudRate, DataBits, cwStopBits, cwParity, BlockCheck, ModemNo, SxParameters)
            System.IO.Directory.SetCurrentDirectory(WorkingDirectory)

            Dim p As Process
            p = Process.Start("swc_bat.exe", "swc_anw.anw")
            p.WaitForExit()
            p.Close()

            If System.IO.File.Exists(Utilities_LIB.CheckSlash_FUNC(CurDir()) & "swc_err.log") Then
                System.IO.Directory.SetCurrentDirectory(sCurDir)
                Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Error Executing swc_bat.exe")
                Return 1
            End If
        Catch
            System.IO.Directory.SetCurrentDirectory(sCurDir)
            ' As in Ethernet_FUNC, a modal message box appears before the error file is written
            ' and 1 is returned.
            MsgBox("Execution Failed!")
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Error Executing swc_bat.exe")
            Return 1
        End Try
        System.IO.Directory.SetCurrentDirectory(sCurDir)
        'delete swc_vor.dat
        Try
            System.IO.File.Delete(WorkingDirectory & "SWC_VOR.DAT")
        Catch
            'No Action
        End Try

        Return 0
    End Function

    ''' <summary>
    ''' FTP Function
    ''' </summary>
    ''' <returns>0s if succeeded, 1 if error occured</returns>
    Friend Shared Function FTP_FUNC(ByVal WorkingDirectory As String, ByVal IpAddress As String, ByVal PortNo As Integer, ByVal UserName As String, ByVal Password As String, ByVal Data As String) As Integer
        ' Same sequence as Ethernet_FUNC, with the user name and password added.
        If WorkingDirectory = "" Then
            MsgBox("Missing Parameter: Working Directory")
            Return 1
        End If

        'Check if Working Directory is valid. If not, create it
        WorkingDirectory = Utilities_LIB.CheckSlash_FUNC(WorkingDirectory)
        If Not System.IO.Directory.Exists(WorkingDirectory) Then
            Try
                System.IO.Directory.CreateDirectory(System.IO.Path.GetFullPath(WorkingDirectory))
            Catch
                'No Action Directory already exists
            End Try
        End If

        'Delete any residue Error file
        If System.IO.File.Exists(WorkingDirectory & "swc_err.log") Then
            System.IO.File.Delete(WorkingDirectory & "swc_err.log")
        End If

        'Verify FTP Parameters
        If Utilities_LIB.VerifyFTPParameters_FUNC(WorkingDirectory, IpAddress, PortNo, UserName) = 1 Then Return 1

        'Check if swc_bat exists
        If Not System.IO.File.Exists(WorkingDirectory & "swc_bat.exe") Then
            ' Reached only after VerifyFTPParameters_FUNC, which receives the user name but not
            ' the password, so an empty password passes the checks.
            MsgBox("swc_bat.exe does not exist in " & System.IO.Path.GetFullPath(WorkingDirectory))
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "swc_bat.exe does not exist in " & System.IO.Path.GetFullPath(WorkingDirectory))
            Return 1
        End If

        'Check if fce32.dll exists
        If Not System.IO.File.Exists(WorkingDirectory & "fce32.dll") Then
            MsgBox("fce32.dll does not exist in " & System.IO.Path.GetFullPath(WorkingDirectory))
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "fce32.dll does not exist in " & System.IO.Path.GetFullPath(WorkingDirectory))
            Return 1
        End If

        'Generate swc_vor.dat file
        If GenerateSwcVor_LIB.GenerateSwcVor_FUNC(WorkingDirectory) = 1 Then
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Error Writing SWC_VOR.DAT")
            Return 1
        End If

        'Execute SWC_BAT.EXE
        Dim sCurDir As String
        Try
            ' The user name and password are handed to GenerateSwcAnw_LIB.FTP_FUNC along with the
            ' data; swc_bat.exe itself receives only the request file name.
            sCurDir = CurDir()
            'Generate SWC_ANW.ANW file
            GenerateSwcAnw_LIB.FTP_FUNC(WorkingDirectory, IpAddress, PortNo, UserName, Password, Data)
            System.IO.Directory.SetCurrentDirectory(WorkingDirectory)

            Dim p As Process
            p = Process.Start("swc_bat.exe", "swc_anw.anw")
            p.WaitForExit()
            p.Close()

            ' As with the other transfers, the existence of the log alone decides the result; its
            ' content is never read.
            If System.IO.File.Exists(Utilities_LIB.CheckSlash_FUNC(CurDir()) & "swc_err.log") Then
                System.IO.Directory.SetCurrentDirectory(sCurDir)
                Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Error Executing swc_bat.exe")
                Return 1
            End If
        Catch
            System.IO.Directory.SetCurrentDirectory(sCurDir)
            MsgBox("Execution Failed!")
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Error Executing swc_bat.exe")
            Return 1
        End Try
        System.IO.Directory.SetCurrentDirectory(sCurDir)
        'delete swc_vor.dat
        Try
            ' Runs only on success, and this method deletes only SWC_VOR.DAT; the request file
            ' stays in the working folder.
            System.IO.File.Delete(WorkingDirectory & "SWC_VOR.DAT")
        Catch
            'No Action
        End Try

        Return 0
    End Function

End Class
