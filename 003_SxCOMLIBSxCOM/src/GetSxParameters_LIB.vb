' Runs the external Swc_Bat.exe program in a working folder to fetch named parameter blocks over a
' serial line, Ethernet or modem, and returns 0 on success or 1 on any failure. All three
' functions follow the same order: verify the folder, check the link settings, normalise the block
' names, confirm Swc_Bat.exe and Fce32.dll are present, call GenerateSwcVor_LIB, build one command
' per block name, have GenerateSwcAnw_LIB write Swc_ANW.anw, then run the program from that folder
' and wait for it to finish. When this code finds a failure itself, it writes an error file
' through Utilities_LIB.GenerateErrorFile_FUNC instead of throwing. The Shared fields hold the
' loop state, the built command list and the running process, so each call overwrites them.
Imports System.IO
Class GetSxParameters_LIB
    '#########################################################################################
    Friend Shared SxParametersBlockIndex_MVAR As Integer
    ''' <summary>
    ''' This is read again at the start of each call. After every run the process directory goes
    ''' back to this value, the one that was current when the call began.
    ''' </summary>
    Friend Shared CurrentDirectory_MVAR As String = CurDir()
    ''' <summary>
    ''' Holds the process started for Swc_Bat.exe; the null-conditional Close in each Finally copes
    ''' with Process.Start returning Nothing.
    ''' </summary>
    Friend Shared SxCOMProcess_MVAR As System.Diagnostics.Process
    ''' <summary>
    ''' Block names split on semicolons; empty entries stay in the array and are skipped when the
    ''' command list is built.
    ''' </summary>
    Friend Shared SxParameters_MVAR() As String = Nothing
    ''' <summary>
    ''' Reset to Nothing before each build, so the first non-empty name starts the list without a
    ''' leading semicolon.
    ''' </summary>
    Friend Shared FinalSxParameters_MVAR As String = Nothing
    '#########################################################################################
    ' Serial
    '#########################################################################################
    Friend Shared Function Serial_FUNC(ByVal WorkingDirectory As String, ByVal COMPort As Integer, ByVal BaudRate As Integer, ByVal DataBits As Integer, ByVal StopBits As Single, ByVal Parity As String, ByVal BlockCheck As Integer, ByVal SxParameters As String) As Integer
        ' Returns 0 only when Swc_Bat.exe runs and exits with code 0; every other path returns 1.
        ' Here StopBits arrives as a Single, while the modem path takes it as text.
        Dim TmpStopBits As Single
        Dim TmpParity As Char

        ' If the folder does not verify, the function returns 1 and does nothing else.
        ' Otherwise the verified form replaces the argument. File names are appended to it
        ' directly, so it must end with a path separator.
        If Utilities_LIB.VerifyWorkingDirectory_FUNC(WorkingDirectory) = Nothing Then
            Serial_FUNC = 1
            Exit Function
        Else
            ' The check is called a second time to get the verified form; because the test uses =
            ' Nothing, a returned empty string also counts as failure.
            WorkingDirectory = Utilities_LIB.VerifyWorkingDirectory_FUNC(WorkingDirectory)
            ' Captured after verification and before any directory change, so the restore after
            ' the run returns to the caller's directory.
            CurrentDirectory_MVAR = CurDir()
        End If
        Try
            TmpStopBits = Convert.ToSingle(StopBits)
        Catch
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Error on StopBits Parameter")
            Serial_FUNC = 1
            Exit Function
        End Try
        Try
            ' Convert.ToChar on a string succeeds only for exactly one character, so "N" passes,
            ' while "" or "NO" land in the Catch.
            TmpParity = Convert.ToChar(Parity)
        Catch
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Error on Parity Parameter")
            Serial_FUNC = 1
            Exit Function
        End Try
        ' The converted values, not the raw arguments, are checked here and later passed to
        ' GenerateSwcAnw_LIB, so both see the same stop bits and parity.
        If Utilities_LIB.VerifySerialParameters_FUNC(WorkingDirectory, COMPort, BaudRate, DataBits, TmpStopBits, TmpParity, BlockCheck) = 1 Then
            Serial_FUNC = 1
            Exit Function
        End If
        ' The returned name list replaces the argument. An empty result counts as rejection,
        ' because in VB a string compared with = Nothing is also true for "".
        SxParameters = Utilities_LIB.VerifySxNames_FUNC(WorkingDirectory, SxParameters)
        If SxParameters = Nothing Then
            Serial_FUNC = 1
            Exit Function
        End If
        ' Both files are found by plain concatenation, which is why WorkingDirectory must carry
        ' its trailing separator.
        If System.IO.File.Exists(WorkingDirectory & "Swc_Bat.exe") = False Then
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Swc_Bat.exe does not exist.")
            Serial_FUNC = 1
            Exit Function
        End If
        If System.IO.File.Exists(WorkingDirectory & "Fce32.dll") = False Then
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Fce32.dll does not exist.")
            Serial_FUNC = 1
            Exit Function
        End If
        ' Reached only after every input check has passed, so invalid arguments return before this
        ' step runs.
        If GenerateSwcVor_LIB.GenerateSwcVor_FUNC(WorkingDirectory) = 1 Then
            Serial_FUNC = 1
            Exit Function
        End If
        SxParameters_MVAR = Split(SxParameters, ";")
        FinalSxParameters_MVAR = Nothing
        ' Worked example: "AB;;CD" splits into "AB", "" and "CD". The empty entry is skipped,
        ' giving "N PARA /PAR=AB_P > .\AB_P;N PARA /PAR=CD_P > .\CD_P". The Shared index field is
        ' the loop variable, so it holds UBound+1 afterwards.
        For SxParametersBlockIndex_MVAR = 0 To UBound(SxParameters_MVAR)
            If SxParameters_MVAR(SxParametersBlockIndex_MVAR) <> Nothing Then
                If FinalSxParameters_MVAR = Nothing Then
                    ' Each block name X becomes one command naming X_P and redirecting to the file
                    ' .\X_P, which is relative to the folder Swc_Bat.exe runs in.
                    FinalSxParameters_MVAR = "N PARA /PAR=" & SxParameters_MVAR(SxParametersBlockIndex_MVAR) & "_P > .\" & SxParameters_MVAR(SxParametersBlockIndex_MVAR) & "_P"
                Else
                    FinalSxParameters_MVAR = FinalSxParameters_MVAR & ";" & "N PARA /PAR=" & SxParameters_MVAR(SxParametersBlockIndex_MVAR) & "_P > .\" & SxParameters_MVAR(SxParametersBlockIndex_MVAR) & "_P"
                End If
            End If
        Next SxParametersBlockIndex_MVAR
        ' GenerateSwcAnw_LIB receives the semicolon-joined command list together with the link
        ' settings; a result of 1 stops the call before any process starts.
        If GenerateSwcAnw_LIB.Serial_FUNC(WorkingDirectory, COMPort, BaudRate, DataBits, TmpStopBits, TmpParity, BlockCheck, FinalSxParameters_MVAR) = 1 Then
            Serial_FUNC = 1
            Exit Function
        End If
        Try
            ' Swc_Bat.exe and Swc_ANW.anw are given as bare names, so they resolve against the
            ' directory set here, and relative output paths such as .\X_P are relative to it as
            ' well.
            Directory.SetCurrentDirectory(WorkingDirectory)
            SxCOMProcess_MVAR = System.Diagnostics.Process.Start("Swc_Bat.exe", "Swc_ANW.anw")
            SxCOMProcess_MVAR.WaitForExit()
            ' Restored straight after the wait and before the exit code is checked, so the early
            ' Return 1 below also leaves the caller's directory in place.
            Directory.SetCurrentDirectory(CurrentDirectory_MVAR)
            ' Swc_Bat ends with a nonzero exit code when it fails, for example when no scale
            ' answers or a block is missing; the error file then keeps the reason.
            If SxCOMProcess_MVAR.ExitCode <> 0 Then Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Error Executing Swc_Bat.exe") : Return 1
            ' Cleanup runs only after a zero exit code; a failed run returns early and leaves the
            ' folder's files as they are.
            Utilities_LIB.CleanUpSystem_FUNC(WorkingDirectory)
            ' A leftover error file from an earlier call is removed, so a successful call does not
            ' leave an older error file behind.
            If System.IO.File.Exists(WorkingDirectory & "SxCOM_LIB.err") = True Then
                Try
                    System.IO.File.Delete(WorkingDirectory & "SxCOM_LIB.err")
                Catch ex1 As Exception
                    ' If the delete throws, its message is written through GenerateErrorFile_FUNC,
                    ' yet the function still goes on to return 0.
                    Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, ex1.Message.ToString())
                End Try
            End If
            Serial_FUNC = 0
        Catch ex2 As Exception
            ' Any exception after the directory change, including one from Process.Start or the
            ' cleanup, restores the caller's directory here before the message goes into the error
            ' file.
            Directory.SetCurrentDirectory(CurrentDirectory_MVAR)
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, ex2.Message.ToString())
            Serial_FUNC = 1
        Finally
            ' Finally also runs after the early Return 1, so the process handle is released on
            ' every path that reached this Try.
            SxCOMProcess_MVAR?.Close()
        End Try
    End Function
    '#########################################################################################
    ' Ethernet
    '#########################################################################################
    Friend Shared Function Ethernet_FUNC(ByVal WorkingDirectory As String, ByVal IPAddress As String, ByVal PortNo As Integer, ByVal SxParameters As String) As Integer
        ' Same rule as the serial path: an unverified folder returns 1.
        If Utilities_LIB.VerifyWorkingDirectory_FUNC(WorkingDirectory) = Nothing Then
            Ethernet_FUNC = 1
            Exit Function
        Else
            WorkingDirectory = Utilities_LIB.VerifyWorkingDirectory_FUNC(WorkingDirectory)
            CurrentDirectory_MVAR = CurDir()
        End If
        ' This path checks only the address and port; it converts no stop bits or parity.
        If Utilities_LIB.VerifyEthernetParameters_FUNC(WorkingDirectory, IPAddress, PortNo) = 1 Then
            Ethernet_FUNC = 1
            Exit Function
        End If
        SxParameters = Utilities_LIB.VerifySxNames_FUNC(WorkingDirectory, SxParameters)
        If SxParameters = Nothing Then
            Ethernet_FUNC = 1
            Exit Function
        End If
        If System.IO.File.Exists(WorkingDirectory & "Swc_Bat.exe") = False Then
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Swc_Bat.exe does not exist.")
            Ethernet_FUNC = 1
            Exit Function
        End If
        If System.IO.File.Exists(WorkingDirectory & "Fce32.dll") = False Then
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Fce32.dll does not exist.")
            Ethernet_FUNC = 1
            Exit Function
        End If
        If GenerateSwcVor_LIB.GenerateSwcVor_FUNC(WorkingDirectory) = 1 Then
            Ethernet_FUNC = 1
            Exit Function
        End If
        SxParameters_MVAR = Split(SxParameters, ";")
        FinalSxParameters_MVAR = Nothing
        For SxParametersBlockIndex_MVAR = 0 To UBound(SxParameters_MVAR)
            If SxParameters_MVAR(SxParametersBlockIndex_MVAR) <> Nothing Then
                If FinalSxParameters_MVAR = Nothing Then
                    FinalSxParameters_MVAR = "N PARA /PAR=" & SxParameters_MVAR(SxParametersBlockIndex_MVAR) & "_P > .\" & SxParameters_MVAR(SxParametersBlockIndex_MVAR) & "_P"
                Else
                    FinalSxParameters_MVAR = FinalSxParameters_MVAR & ";" & "N PARA /PAR=" & SxParameters_MVAR(SxParametersBlockIndex_MVAR) & "_P > .\" & SxParameters_MVAR(SxParametersBlockIndex_MVAR) & "_P"
                End If
            End If
        Next SxParametersBlockIndex_MVAR
        ' GenerateSwcAnw_LIB.Ethernet_FUNC gets the address, the port and the built command list;
        ' a result of 1 ends the call before the run.
        If GenerateSwcAnw_LIB.Ethernet_FUNC(WorkingDirectory, IPAddress, PortNo, FinalSxParameters_MVAR) = 1 Then
            Ethernet_FUNC = 1
            Exit Function
        End If
        ' The run, restore and cleanup steps match the serial path exactly, including returning 0
        ' when deleting the old error file fails.
        Try
            Directory.SetCurrentDirectory(WorkingDirectory)
            SxCOMProcess_MVAR = System.Diagnostics.Process.Start("Swc_Bat.exe", "Swc_ANW.anw")
            SxCOMProcess_MVAR.WaitForExit()
            Directory.SetCurrentDirectory(CurrentDirectory_MVAR)
            ' Swc_Bat ends with a nonzero exit code when it fails, for example when no scale
            ' answers or a block is missing; the error file then keeps the reason.
            If SxCOMProcess_MVAR.ExitCode <> 0 Then Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Error Executing Swc_Bat.exe") : Return 1
            Utilities_LIB.CleanUpSystem_FUNC(WorkingDirectory)
            If System.IO.File.Exists(WorkingDirectory & "SxCOM_LIB.err") = True Then
                Try
                    System.IO.File.Delete(WorkingDirectory & "SxCOM_LIB.err")
                Catch ex3 As Exception
                    Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, ex3.Message.ToString())
                End Try
            End If
            Ethernet_FUNC = 0
        Catch ex4 As Exception
            Directory.SetCurrentDirectory(CurrentDirectory_MVAR)
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, ex4.Message.ToString())
            Ethernet_FUNC = 1
        Finally
            SxCOMProcess_MVAR?.Close()
        End Try
    End Function
    '#########################################################################################
    '##### modem
    '#########################################################################################
    Friend Shared Function Modem_FUNC(ByVal WorkingDirectory As String, ByVal COMPort As Integer, ByVal BaudRate As Integer, ByVal DataBits As Integer, ByVal StopBits As String, ByVal Parity As String, ByVal BlockCheck As Integer, ByVal ModemNo As Integer, ByVal SxParameters As String) As Integer
        ' StopBits arrives here as text, not as a Single, so it is parsed below, and text that
        ' does not parse becomes an error file rather than a conversion failure at the caller.
        Dim TmpParity As Char
        Dim TmpStopBits As Single

        If Utilities_LIB.VerifyWorkingDirectory_FUNC(WorkingDirectory) = Nothing Then
            Modem_FUNC = 1
            Exit Function
        Else
            WorkingDirectory = Utilities_LIB.VerifyWorkingDirectory_FUNC(WorkingDirectory)
            CurrentDirectory_MVAR = CurDir()
        End If
        Try
            ' Parsed with the invariant culture, so "1.5" parses as 1.5 on every machine, and
            ' text that does not parse writes an error file and returns 1.
            TmpStopBits = Convert.ToSingle(StopBits, Globalization.CultureInfo.InvariantCulture)
        Catch
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Error on StopBits Parameter")
            Modem_FUNC = 1
            Exit Function
        End Try
        Try
            ' The same one-character rule as the serial path applies.
            TmpParity = Convert.ToChar(Parity)
        Catch
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Error on Parity Parameter")
            Modem_FUNC = 1
            Exit Function
        End Try
        ' CChar(Parity) yields the first character of the string; since Convert.ToChar above
        ' succeeds only for a one-character string, it equals TmpParity.
        If Utilities_LIB.VerifyModemParameters_FUNC(WorkingDirectory, COMPort, BaudRate, DataBits, TmpStopBits, CChar(Parity), BlockCheck, ModemNo) = 1 Then
            Modem_FUNC = 1
            Exit Function
        End If
        SxParameters = Utilities_LIB.VerifySxNames_FUNC(WorkingDirectory, SxParameters)
        If SxParameters = Nothing Then
            Modem_FUNC = 1
            Exit Function
        End If
        If System.IO.File.Exists(WorkingDirectory & "Swc_Bat.exe") = False Then
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Swc_Bat.exe does not exist.")
            Modem_FUNC = 1
            Exit Function
        End If
        If System.IO.File.Exists(WorkingDirectory & "Fce32.dll") = False Then
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Fce32.dll does not exist.")
            Modem_FUNC = 1
            Exit Function
        End If
        If GenerateSwcVor_LIB.GenerateSwcVor_FUNC(WorkingDirectory) = 1 Then
            Modem_FUNC = 1
            Exit Function
        End If
        SxParameters_MVAR = Split(SxParameters, ";")
        FinalSxParameters_MVAR = Nothing
        For SxParametersBlockIndex_MVAR = 0 To UBound(SxParameters_MVAR)
            If SxParameters_MVAR(SxParametersBlockIndex_MVAR) <> Nothing Then
                If FinalSxParameters_MVAR = Nothing Then
                    FinalSxParameters_MVAR = "N PARA /PAR=" & SxParameters_MVAR(SxParametersBlockIndex_MVAR) & "_P > .\" & SxParameters_MVAR(SxParametersBlockIndex_MVAR) & "_P"
                Else
                    FinalSxParameters_MVAR = FinalSxParameters_MVAR & ";" & "N PARA /PAR=" & SxParameters_MVAR(SxParametersBlockIndex_MVAR) & "_P > .\" & SxParameters_MVAR(SxParametersBlockIndex_MVAR) & "_P"
                End If
            End If
        Next SxParametersBlockIndex_MVAR
        ' ModemNo is passed on unchanged to GenerateSwcAnw_LIB.Modem_FUNC after being checked with
        ' the other settings above.
        If GenerateSwcAnw_LIB.Modem_FUNC(WorkingDirectory, COMPort, BaudRate, DataBits, TmpStopBits, CChar(Parity), BlockCheck, ModemNo, FinalSxParameters_MVAR) = 1 Then
            Modem_FUNC = 1
            Exit Function
        End If
        Try
            Directory.SetCurrentDirectory(WorkingDirectory)
            ' The launch command is identical on all three paths; only the function that wrote
            ' Swc_ANW.anw differs.
            SxCOMProcess_MVAR = System.Diagnostics.Process.Start("Swc_Bat.exe", "Swc_ANW.anw")
            SxCOMProcess_MVAR.WaitForExit()
            Directory.SetCurrentDirectory(CurrentDirectory_MVAR)
            ' Swc_Bat ends with a nonzero exit code when it fails, for example when no scale
            ' answers or a block is missing; the error file then keeps the reason.
            If SxCOMProcess_MVAR.ExitCode <> 0 Then Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Error Executing Swc_Bat.exe") : Return 1
            Utilities_LIB.CleanUpSystem_FUNC(WorkingDirectory)
            If System.IO.File.Exists(WorkingDirectory & "SxCOM_LIB.err") = True Then
                Try
                    System.IO.File.Delete(WorkingDirectory & "SxCOM_LIB.err")
                Catch ex5 As Exception
                    Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, ex5.Message.ToString())
                End Try
            End If
            Modem_FUNC = 0
        Catch ex6 As Exception
            ' As on the other paths, any exception in the run restores the caller's directory,
            ' records the message and returns 1.
            Directory.SetCurrentDirectory(CurrentDirectory_MVAR)
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, ex6.Message.ToString())
            Modem_FUNC = 1
        Finally
            ' Releases the handle of whichever process this call stored, on success, on early
            ' return and on exception.
            SxCOMProcess_MVAR?.Close()
        End Try
    End Function
    '#########################################################################################

End Class
