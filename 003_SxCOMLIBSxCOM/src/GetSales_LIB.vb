' Drives a full sales read from a scale over a serial line, Ethernet or a modem, and all three
' entry points run the same chain of steps. Each checks the directory, the link settings and that
' Swc_Bat.exe and Fce32.dll are present, then runs GenerateSwcVor_FUNC and turns SalesID into a
' semicolon-separated list of block names. Next it fetches and converts those parameter blocks,
' builds read commands for the blocks that have a converted file, and writes the Swc_ANW.anw input
' through GenerateSwcAnw_LIB. Finally it runs GenerateSwcVor_FUNC again and runs Swc_Bat.exe. Each
' step returns 1 on failure and the chain stops there, and the Shared fields that carry state
' between steps are overwritten by every call.
Imports System.IO

Friend Class GetSales_LIB

    ''' <summary>
    ''' Loop counter for the command-building loops. Because it is a Shared field, after a call it
    ''' holds one past the last list index.
    ''' </summary>
    Friend Shared SalesDatasBlockIndex_MVAR As Integer
    ''' <summary>
    ''' This is captured again at the start of each call. Every run restores this directory.
    ''' </summary>
    Friend Shared CurrentDirectory_MVAR As String = CurDir()
    ''' <summary>
    ''' Holds the Swc_Bat.exe process of the latest call; the Finally blocks close it.
    ''' </summary>
    Friend Shared SxCOMProcess_MVAR As Process
    ''' <summary>
    ''' Semicolon-separated block names returned by ConvertSalesIdToSalesData_FUNC, for example
    ''' "PLUM;WGUM".
    ''' </summary>
    Friend Shared SalesData_MVAR As String = Nothing
    Friend Shared SalesDatas_MVAR() As String = Nothing
    ''' <summary>
    ''' Command list handed to GenerateSwcAnw_LIB. It stays Nothing when no block has a converted
    ''' "_P" file.
    ''' </summary>
    Friend Shared SalesParameters_MVAR As String = Nothing

#Region "Serial"

    ''' <summary>
    ''' Returns 1 when a step fails, with its message in the error file, and also when the directory
    ''' check returns Nothing. Returns 0 after Swc_Bat has run successfully.
    ''' </summary>
    Friend Shared Function Serial_FUNC(WorkingDirectory As String, COMPort As Integer, BaudRate As Integer, DataBits As Integer, StopBits As String, Parity As String, BlockCheck As Integer, SalesID As String, DeleteSales As Boolean) As Integer

        ' The directory check runs twice. Its second result, used as a prefix joined directly to
        ' file names, replaces the argument for the rest of the call.
        If Utilities_LIB.VerifyWorkingDirectory_FUNC(WorkingDirectory) = Nothing Then Return 1
        WorkingDirectory = Utilities_LIB.VerifyWorkingDirectory_FUNC(WorkingDirectory)
        CurrentDirectory_MVAR = CurDir()

        Dim ConvertedStopBits As Single
        Dim ConvertedParity As Char

        Try
            ' Parsed with the invariant culture, so "1.5" reads the same on every machine.
            ConvertedStopBits = Convert.ToSingle(StopBits, Globalization.CultureInfo.InvariantCulture)
        Catch
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Error on StopBits Parameter")
            Return 1
        End Try

        Try
            ' Convert.ToChar needs a string of exactly one character, such as "N". An empty,
            ' longer or Nothing string throws, and the call returns 1.
            ConvertedParity = Convert.ToChar(Parity)
        Catch
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Error on Parity Parameter")
            Return 1
        End Try

        ' Range checks run only after both conversions succeed, so a string that cannot be parsed
        ' is reported as a parameter error before any range check.
        If Utilities_LIB.VerifySerialParameters_FUNC(WorkingDirectory, COMPort, BaudRate, DataBits, ConvertedStopBits, ConvertedParity, BlockCheck) = 1 Then Return 1

        If File.Exists(WorkingDirectory & "Swc_Bat.exe") = False Then Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Swc_Bat.exe does not exist.") : Return 1

        If File.Exists(WorkingDirectory & "Fce32.dll") = False Then Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Fce32.dll does not exist.") : Return 1

        ' GenerateSwcVor_FUNC runs here and again just before Swc_Bat.exe starts, after
        ' GenerateSwcAnw_LIB has written its file.
        If GenerateSwcVor_LIB.GenerateSwcVor_FUNC(WorkingDirectory) = 1 Then Return 1

        ' The returned list names the blocks that GetSxParameters_LIB fetches,
        ' ConvertSxParameters_LIB converts and the loop below turns into commands.
        SalesData_MVAR = Utilities_LIB.ConvertSalesIdToSalesData_FUNC(WorkingDirectory, SalesID)

        ' GetSxParameters_LIB receives the converted stop bits but the Parity string exactly as
        ' passed in.
        If GetSxParameters_LIB.Serial_FUNC(WorkingDirectory, COMPort, BaudRate, DataBits, ConvertedStopBits, Parity, BlockCheck, SalesData_MVAR) = 1 Then Return 1

        ' ConvertSxParameters_LIB returns 1 only for setup failures. A block whose conversion
        ' failed can still get a command below if its "_P" file exists.
        If ConvertSxParameters_LIB.ConvertSxParameters_FUNC(WorkingDirectory, SalesData_MVAR, DeleteSales) = 1 Then Return 1

        SalesDatas_MVAR = Split(SalesData_MVAR, ";")

        ' Reset because the field is Shared and the loop appends to it, so a list from an earlier
        ' call would otherwise carry over.
        SalesParameters_MVAR = Nothing

        ' Builds one "H <name> /PARA=<name>_P" command per block whose "_P" file exists, joined by
        ' semicolons. With "PLUM;WGUM" and both files present, the result is "H PLUM
        ' /PARA=PLUM_P;H WGUM /PARA=WGUM_P". A missing file just drops that block.
        For SalesDatasBlockIndex_MVAR = 0 To UBound(SalesDatas_MVAR)

            If File.Exists(WorkingDirectory & SalesDatas_MVAR(SalesDatasBlockIndex_MVAR) & "_P") Then
                If SalesParameters_MVAR = Nothing Then
                    SalesParameters_MVAR = "H " & SalesDatas_MVAR(SalesDatasBlockIndex_MVAR) & " /PARA=" & SalesDatas_MVAR(SalesDatasBlockIndex_MVAR) & "_P"
                Else
                    SalesParameters_MVAR = SalesParameters_MVAR & ";H " & SalesDatas_MVAR(SalesDatasBlockIndex_MVAR) & " /PARA=" & SalesDatas_MVAR(SalesDatasBlockIndex_MVAR) & "_P"
                End If
            End If

        Next

        If GenerateSwcAnw_LIB.Serial_FUNC(WorkingDirectory, COMPort, BaudRate, DataBits, ConvertedStopBits, ConvertedParity, BlockCheck, SalesParameters_MVAR) = 1 Then Return 1

        If GenerateSwcVor_LIB.GenerateSwcVor_FUNC(WorkingDirectory) = 1 Then Return 1

        Try

            ' Swc_Bat.exe and Swc_ANW.anw are relative names, so the working directory must be
            ' current while the process starts. The caller's directory is restored once the
            ' process has exited.
            Directory.SetCurrentDirectory(WorkingDirectory)
            SxCOMProcess_MVAR = Process.Start("Swc_Bat.exe", "Swc_ANW.anw")
            SxCOMProcess_MVAR.WaitForExit()
            Directory.SetCurrentDirectory(CurrentDirectory_MVAR)
            ' Swc_Bat ends with a nonzero exit code when it fails, for example when no scale
            ' answers; the error file then keeps the reason.
            If SxCOMProcess_MVAR.ExitCode <> 0 Then Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Error Executing Swc_Bat.exe") : Return 1

            ' CleanUpAll_FUNC is called only after a zero exit code. A failed run returns above
            ' without it.
            Utilities_LIB.CleanUpAll_FUNC(WorkingDirectory)

            ' After a successful run, a leftover SxCOM_LIB.err is removed. If the deletion fails,
            ' its message goes through GenerateErrorFile_FUNC, but the call still returns 0.
            If File.Exists(WorkingDirectory & "SxCOM_LIB.err") Then
                Try
                    File.Delete(WorkingDirectory & "SxCOM_LIB.err")
                Catch ex As Exception
                    Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, ex.Message.ToString)
                End Try
            End If

            Return 0

        Catch ex As Exception
            ' Restores the caller's directory because the exception may occur after the switch
            ' above and before the normal restore, for example when Process.Start throws.
            Directory.SetCurrentDirectory(CurrentDirectory_MVAR)
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, ex.Message.ToString)
            Return 1
        Finally
            ' Runs on every exit from the Try, including the early Return 1 after a nonzero exit
            ' code. The ?. skips Close while the field is still Nothing.
            SxCOMProcess_MVAR?.Close()
        End Try

    End Function

#End Region

#Region "Ethernet"

    ''' <summary>
    ''' Runs the same chain as Serial_FUNC with no stop bit or parity parsing.
    ''' VerifyEthernetParameters_FUNC checks the address and port, which are then passed to the
    ''' fetch and GenerateSwcAnw_LIB steps.
    ''' </summary>
    Friend Shared Function Ethernet_FUNC(WorkingDirectory As String, IPAddress As String, PortNo As Integer, SalesID As String, DeleteSales As Boolean) As Integer

        If Utilities_LIB.VerifyWorkingDirectory_FUNC(WorkingDirectory) = Nothing Then Return 1
        WorkingDirectory = Utilities_LIB.VerifyWorkingDirectory_FUNC(WorkingDirectory)
        CurrentDirectory_MVAR = CurDir()

        If Utilities_LIB.VerifyEthernetParameters_FUNC(WorkingDirectory, IPAddress, PortNo) = 1 Then Return 1

        If File.Exists(WorkingDirectory & "Swc_Bat.exe") = False Then Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Swc_Bat.exe does not exist.") : Return 1

        If File.Exists(WorkingDirectory & "Fce32.dll") = False Then Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Fce32.dll does not exist.") : Return 1

        If GenerateSwcVor_LIB.GenerateSwcVor_FUNC(WorkingDirectory) = 1 Then Return 1

        SalesData_MVAR = Utilities_LIB.ConvertSalesIdToSalesData_FUNC(WorkingDirectory, SalesID)

        If GetSxParameters_LIB.Ethernet_FUNC(WorkingDirectory, IPAddress, PortNo, SalesData_MVAR) = 1 Then Return 1

        If ConvertSxParameters_LIB.ConvertSxParameters_FUNC(WorkingDirectory, SalesData_MVAR, DeleteSales) = 1 Then Return 1

        SalesDatas_MVAR = Split(SalesData_MVAR, ";")

        SalesParameters_MVAR = Nothing

        ' Builds commands the same way as in Serial_FUNC: only blocks whose "_P" file exists after
        ' conversion are listed.
        For SalesDatasBlockIndex_MVAR = 0 To UBound(SalesDatas_MVAR)

            If File.Exists(WorkingDirectory & SalesDatas_MVAR(SalesDatasBlockIndex_MVAR) & "_P") Then
                If SalesParameters_MVAR = Nothing Then
                    SalesParameters_MVAR = "H " & SalesDatas_MVAR(SalesDatasBlockIndex_MVAR) & " /PARA=" & SalesDatas_MVAR(SalesDatasBlockIndex_MVAR) & "_P"
                Else
                    SalesParameters_MVAR = SalesParameters_MVAR & ";H " & SalesDatas_MVAR(SalesDatasBlockIndex_MVAR) & " /PARA=" & SalesDatas_MVAR(SalesDatasBlockIndex_MVAR) & "_P"
                End If
            End If

        Next

        If GenerateSwcAnw_LIB.Ethernet_FUNC(WorkingDirectory, IPAddress, PortNo, SalesParameters_MVAR) = 1 Then Return 1

        If GenerateSwcVor_LIB.GenerateSwcVor_FUNC(WorkingDirectory) = 1 Then Return 1

        Try

            ' The current directory is switched here for the relative names. It is restored on
            ' both the normal path and the Catch path.
            Directory.SetCurrentDirectory(WorkingDirectory)
            SxCOMProcess_MVAR = Process.Start("Swc_Bat.exe", "Swc_ANW.anw")
            SxCOMProcess_MVAR.WaitForExit()
            Directory.SetCurrentDirectory(CurrentDirectory_MVAR)
            ' Swc_Bat ends with a nonzero exit code when it fails, for example when no scale
            ' answers; the error file then keeps the reason.
            If SxCOMProcess_MVAR.ExitCode <> 0 Then Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Error Executing Swc_Bat.exe") : Return 1

            ' Reached only with a zero exit code, so CleanUpAll_FUNC and the SxCOM_LIB.err removal
            ' run only after Swc_Bat.exe succeeded.
            Utilities_LIB.CleanUpAll_FUNC(WorkingDirectory)

            If File.Exists(WorkingDirectory & "SxCOM_LIB.err") Then
                Try
                    File.Delete(WorkingDirectory & "SxCOM_LIB.err")
                Catch ex As Exception
                    Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, ex.Message.ToString)
                End Try
            End If

            Return 0

        Catch ex As Exception
            Directory.SetCurrentDirectory(CurrentDirectory_MVAR)
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, ex.Message.ToString)
            Return 1
        Finally
            ' Closes the process on every exit from the Try, including the Return 1 after a
            ' nonzero exit code.
            SxCOMProcess_MVAR?.Close()
        End Try

    End Function

#End Region

#Region "Modem"

    ''' <summary>
    ''' Runs the serial chain with a modem number added. ModemNo is checked together with the line
    ''' settings and passed to the fetch and GenerateSwcAnw_LIB steps.
    ''' </summary>
    Friend Shared Function Modem_FUNC(WorkingDirectory As String, COMPort As Integer, BaudRate As Integer, DataBits As Integer, StopBits As String, Parity As String, BlockCheck As Integer, ModemNo As Integer, SalesID As String, DeleteSales As Boolean) As Integer

        If Utilities_LIB.VerifyWorkingDirectory_FUNC(WorkingDirectory) = Nothing Then Return 1
        WorkingDirectory = Utilities_LIB.VerifyWorkingDirectory_FUNC(WorkingDirectory)
        CurrentDirectory_MVAR = CurDir()

        Dim ConvertedStopBits As Single
        Dim ConvertedParity As Char

        Try
            ConvertedStopBits = Convert.ToSingle(StopBits, Globalization.CultureInfo.InvariantCulture)
        Catch
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Error on StopBits Parameter")
            Return 1
        End Try

        Try
            ConvertedParity = Convert.ToChar(Parity)
        Catch
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Error on Parity Parameter")
            Return 1
        End Try

        ' Range checks run only after both strings have been converted, so an unparsable value is
        ' reported before any range check.
        If Utilities_LIB.VerifyModemParameters_FUNC(WorkingDirectory, COMPort, BaudRate, DataBits, ConvertedStopBits, ConvertedParity, BlockCheck, ModemNo) = 1 Then Return 1

        If File.Exists(WorkingDirectory & "Swc_Bat.exe") = False Then Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Swc_Bat.exe does not exist.") : Return 1

        If File.Exists(WorkingDirectory & "Fce32.dll") = False Then Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Fce32.dll does not exist.") : Return 1

        If GenerateSwcVor_LIB.GenerateSwcVor_FUNC(WorkingDirectory) = 1 Then Return 1

        SalesData_MVAR = Utilities_LIB.ConvertSalesIdToSalesData_FUNC(WorkingDirectory, SalesID)

        ' GetSxParameters_LIB.Modem_FUNC receives StopBits and Parity as the original strings,
        ' while GenerateSwcAnw_LIB below receives the converted values.
        If GetSxParameters_LIB.Modem_FUNC(WorkingDirectory, COMPort, BaudRate, DataBits, StopBits, Parity, BlockCheck, ModemNo, SalesData_MVAR) = 1 Then Return 1

        If ConvertSxParameters_LIB.ConvertSxParameters_FUNC(WorkingDirectory, SalesData_MVAR, DeleteSales) = 1 Then Return 1

        SalesDatas_MVAR = Split(SalesData_MVAR, ";")

        SalesParameters_MVAR = Nothing

        ' Same command building as in the other two entry points: for example, with "PLUM;WGUM"
        ' and only PLUM_P present, the list is "H PLUM /PARA=PLUM_P".
        For SalesDatasBlockIndex_MVAR = 0 To UBound(SalesDatas_MVAR)

            If File.Exists(WorkingDirectory & SalesDatas_MVAR(SalesDatasBlockIndex_MVAR) & "_P") Then
                If SalesParameters_MVAR = Nothing Then
                    SalesParameters_MVAR = "H " & SalesDatas_MVAR(SalesDatasBlockIndex_MVAR) & " /PARA=" & SalesDatas_MVAR(SalesDatasBlockIndex_MVAR) & "_P"
                Else
                    SalesParameters_MVAR = SalesParameters_MVAR & ";H " & SalesDatas_MVAR(SalesDatasBlockIndex_MVAR) & " /PARA=" & SalesDatas_MVAR(SalesDatasBlockIndex_MVAR) & "_P"
                End If
            End If

        Next

        If GenerateSwcAnw_LIB.Modem_FUNC(WorkingDirectory, COMPort, BaudRate, DataBits, ConvertedStopBits, ConvertedParity, BlockCheck, ModemNo, SalesParameters_MVAR) = 1 Then Return 1

        ' Runs again after GenerateSwcAnw_LIB, so both files are written by this call before
        ' Swc_Bat.exe starts.
        If GenerateSwcVor_LIB.GenerateSwcVor_FUNC(WorkingDirectory) = 1 Then Return 1

        Try
            Directory.SetCurrentDirectory(WorkingDirectory)
            SxCOMProcess_MVAR = Process.Start("Swc_Bat.exe", "Swc_ANW.anw")
            SxCOMProcess_MVAR.WaitForExit()
            Directory.SetCurrentDirectory(CurrentDirectory_MVAR)
            ' Swc_Bat ends with a nonzero exit code when it fails, for example when no scale
            ' answers; the error file then keeps the reason.
            If SxCOMProcess_MVAR.ExitCode <> 0 Then Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Error Executing Swc_Bat.exe") : Return 1

            Utilities_LIB.CleanUpAll_FUNC(WorkingDirectory)

            If File.Exists(WorkingDirectory & "SxCOM_LIB.err") Then
                Try
                    File.Delete(WorkingDirectory & "SxCOM_LIB.err")
                Catch ex As Exception
                    Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, ex.Message.ToString)
                End Try
            End If

            Return 0

        Catch ex As Exception
            ' Restores the caller's directory because the exception may occur between the switch
            ' above and the normal restore.
            Directory.SetCurrentDirectory(CurrentDirectory_MVAR)
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, ex.Message.ToString)
            Return 1
        Finally
            ' Closes the process on every exit from the Try. The ?. skips Close while the field is
            ' still Nothing.
            SxCOMProcess_MVAR?.Close()
        End Try

    End Function

#End Region

End Class
