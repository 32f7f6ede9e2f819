''' <summary>
''' Writes a text file named Swc_ANW.anw into a working directory. The file holds two fixed lines,
''' then one comma-separated settings line built from the caller's link parameters (serial,
''' Ethernet, modem or FTP), then the caller's data split on semicolons into one line per block.
''' Every function follows the same path: normalise the directory through Utilities_LIB, delete any
''' earlier output, verify the parameters, write the header, append the data lines, and finally
''' remove SxCOM_LIB.err. A function returns 1 after passing a message to
''' Utilities_LIB.GenerateErrorFile_FUNC, and its other exits return 0. The shared fields and VB
''' file number 1 are reused by all four functions, so calls must not overlap.
''' </summary>
Friend Class GenerateSwcAnw_LIB

#Region "MODULE VARIABLES"
    ''' <summary>
    ''' Holds the semicolon-separated blocks of the current call's Data. It is overwritten on every
    ''' call because it is Shared.
    ''' </summary>
    Friend Shared Data_MVAR() As String = Nothing
    ''' <summary>
    ''' Loop counter over Data_MVAR. It is Shared rather than local, so two overlapping calls would
    ''' disturb each other's loop.
    ''' </summary>
    Friend Shared DataBlockIndex_MVAR As Integer
#End Region


#Region "SERIAL_FUNC"
    ''' <summary>
    ''' Builds a serial-link Swc_ANW.anw. COMPort, BaudRate, DataBits, StopBits, Parity and
    ''' BlockCheck go in that order into the settings line, after the "D 2,S," prefix.
    ''' </summary>
    Friend Shared Function Serial_FUNC(ByVal WorkingDirectory As String, ByVal COMPort As Integer, ByVal BaudRate As Integer, ByVal DataBits As Integer, ByVal StopBits As Single, ByVal Parity As Char, ByVal BlockCheck As Integer, ByVal Data As String) As Integer

        ' If the directory check yields Nothing, the function exits at once and touches no files.
        ' Otherwise the normalised path is used as a prefix that file names are concatenated onto.
        If Utilities_LIB.VerifyWorkingDirectory_FUNC(WorkingDirectory) = Nothing Then Return 0
        WorkingDirectory = Utilities_LIB.VerifyWorkingDirectory_FUNC(WorkingDirectory)

        ' Every later write opens the file in Append mode, so a leftover file has to be deleted
        ' first. Without this, a new header and data would be added after the old contents.
        If System.IO.File.Exists(String.Concat(WorkingDirectory, "Swc_ANW.anw")) Then
            Try
                System.IO.File.Delete(String.Concat(WorkingDirectory, "Swc_ANW.anw"))
            Catch ex As Exception
                Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, ex.Message.ToString)
                Return 1
            End Try
        End If

        ' Runs after the deletion, so parameters that fail the check leave no stale Swc_ANW.anw
        ' behind.
        If Utilities_LIB.VerifySerialParameters_FUNC(WorkingDirectory, COMPort, BaudRate, DataBits, StopBits, Parity, BlockCheck) = 1 Then Return 1

        If Data Is Nothing Then
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Invalid Data.")
            Return 1
        End If

        Try
            ' The file is opened and closed around this block and again for each data line. File
            ' number 1 is always released before the next FileOpen.
            FileOpen(1, WorkingDirectory & "Swc_ANW.anw", OpenMode.Append, OpenAccess.ReadWrite, OpenShare.Shared)
            PrintLine(1, "/*   *** SWC_ANW.anw ***")
            PrintLine(1, "/*")
            ' StopBits is formatted with the invariant culture, so 1.5 is written as "1.5". A
            ' culture that uses a decimal comma would write "1,5" and add an extra comma-separated
            ' field. The field after BlockCheck stays empty here (",,").
            PrintLine(1, "D 2,S," & COMPort & "," & BaudRate & "," & DataBits & "," & StopBits.ToString(Globalization.CultureInfo.InvariantCulture) & "," & Parity & "," & BlockCheck & ",,O,N,UHR,24,C,2,1,0,0,0,0,1,5,0,0,0,0")
            FileClose(1)
        Catch ex As Exception
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, ex.Message.ToString)
            Return 1
        End Try

        ' Each block becomes its own line, in order. For example, "A;B;;C" gives four lines: A, B,
        ' an empty line, and C. If a write fails partway through, the lines already written stay
        ' in the file and 1 is returned.
        Data_MVAR = Split(Data, ";")
        For DataBlockIndex_MVAR = 0 To UBound(Data_MVAR)
            Try
                FileOpen(1, String.Concat(WorkingDirectory, "Swc_ANW.anw"), OpenMode.Append, OpenAccess.ReadWrite, OpenShare.Shared)
                PrintLine(1, Data_MVAR(DataBlockIndex_MVAR))
                FileClose(1)
            Catch ex As Exception
                Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, ex.Message.ToString)
                Return 1
            End Try
        Next DataBlockIndex_MVAR

        ' SxCOM_LIB.err is removed only after all writes have succeeded. If this deletion fails,
        ' the error is reported but the function still returns 0.
        If System.IO.File.Exists(String.Concat(WorkingDirectory, "SxCOM_LIB.err")) Then
            Try
                System.IO.File.Delete(String.Concat(WorkingDirectory, "SxCOM_LIB.err"))
            Catch ex As Exception
                Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, ex.Message.ToString)
            End Try
        End If
        Return 0
    End Function
#End Region

#Region "ETHERNET_FUNC"
    ''' <summary>
    ''' Builds an Ethernet-link Swc_ANW.anw. The IP address is written as given, and the port goes
    ''' into a later field in hexadecimal.
    ''' </summary>
    Friend Shared Function Ethernet_FUNC(ByVal WorkingDirectory As String, ByVal IPAddress As String, ByVal PortNo As Integer, ByVal Data As String) As Integer

        If Utilities_LIB.VerifyWorkingDirectory_FUNC(WorkingDirectory) = Nothing Then Return 0
        WorkingDirectory = Utilities_LIB.VerifyWorkingDirectory_FUNC(WorkingDirectory)

        If System.IO.File.Exists(String.Concat(WorkingDirectory, "Swc_ANW.anw")) Then
            Try
                System.IO.File.Delete(String.Concat(WorkingDirectory, "Swc_ANW.anw"))
            Catch ex As Exception
                Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, ex.Message.ToString)
                Return 1
            End Try
        End If

        If Utilities_LIB.VerifyEthernetParameters_FUNC(WorkingDirectory, IPAddress, PortNo) = 1 Then Return 1
        ' Formats the port as uppercase hex with no prefix, for example 8080 becomes "1F90". The
        ' conversion happens only after VerifyEthernetParameters_FUNC has accepted PortNo.
        Dim PortNoHex As String = PortNo.ToString("X")

        If Data Is Nothing Then
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Invalid Data.")
            Return 1
        End If

        Try
            FileOpen(1, WorkingDirectory & "Swc_ANW.anw", OpenMode.Append, OpenAccess.ReadWrite, OpenShare.Shared)
            PrintLine(1, "/*   *** SWC_ANW.anw ***")
            PrintLine(1, "/*")
            ' Unlike the serial header, this line carries no COM settings: those positions are
            ' fixed zeros, and IPAddress fills the field that is empty in the serial form.
            PrintLine(1, "D 1,S,0,0,0,0,N,0," & IPAddress & ",O,N,UHR,25,C,3,3,0,0,0,0,0,0,0," & PortNoHex & ",0,0")
            FileClose(1)
        Catch ex As Exception
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, ex.Message.ToString)
            Return 1
        End Try

        Data_MVAR = Split(Data, ";")
        For DataBlockIndex_MVAR = 0 To UBound(Data_MVAR)
            Try
                FileOpen(1, String.Concat(WorkingDirectory, "Swc_ANW.anw"), OpenMode.Append, OpenAccess.ReadWrite, OpenShare.Shared)
                PrintLine(1, Data_MVAR(DataBlockIndex_MVAR))
                FileClose(1)
            Catch ex As Exception
                Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, ex.Message.ToString)
                Return 1
            End Try
        Next DataBlockIndex_MVAR

        If System.IO.File.Exists(String.Concat(WorkingDirectory, "SxCOM_LIB.err")) Then
            Try
                System.IO.File.Delete(String.Concat(WorkingDirectory, "SxCOM_LIB.err"))
            Catch ex As Exception
                Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, ex.Message.ToString)
            End Try
        End If
        Return 0
    End Function
#End Region

#Region "MODEM_FUNC"
    ''' <summary>
    ''' Builds the same file as Serial_FUNC, and also checks and writes ModemNo.
    ''' </summary>
    Friend Shared Function Modem_FUNC(ByVal WorkingDirectory As String, ByVal COMPort As Integer, ByVal BaudRate As Integer, ByVal DataBits As Integer, ByVal StopBits As Single, ByVal Parity As Char, ByVal BlockCheck As Integer, ByVal ModemNo As Integer, ByVal Data As String) As Integer

        If Utilities_LIB.VerifyWorkingDirectory_FUNC(WorkingDirectory) = Nothing Then Return 0
        WorkingDirectory = Utilities_LIB.VerifyWorkingDirectory_FUNC(WorkingDirectory)

        If System.IO.File.Exists(String.Concat(WorkingDirectory, "Swc_ANW.anw")) Then
            Try
                System.IO.File.Delete(String.Concat(WorkingDirectory, "Swc_ANW.anw"))
            Catch ex As Exception
                Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, ex.Message.ToString)
                Return 1
            End Try
        End If

        If Utilities_LIB.VerifyModemParameters_FUNC(WorkingDirectory, COMPort, BaudRate, DataBits, StopBits, Parity, BlockCheck, ModemNo) = 1 Then Return 1

        If Data Is Nothing Then
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Invalid Data.")
            Return 1
        End If

        Try
            FileOpen(1, WorkingDirectory & "Swc_ANW.anw", OpenMode.Append, OpenAccess.ReadWrite, OpenShare.Shared)
            PrintLine(1, "/*   *** SWC_ANW.anw ***")
            PrintLine(1, "/*")
            ' Matches the serial header except in the field after BlockCheck, which holds "T"
            ' followed by ModemNo. For example, ModemNo 3 writes ",T3," where Serial_FUNC writes
            ' ",,".
            PrintLine(1, "D 2,S," & COMPort & "," & BaudRate & "," & DataBits & "," & StopBits.ToString(Globalization.CultureInfo.InvariantCulture) & "," & Parity & "," & BlockCheck & ",T" & ModemNo & ",O,N,UHR,24,C,2,1,0,0,0,0,1,5,0,0,0,0")
            FileClose(1)
        Catch ex As Exception
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, ex.Message.ToString)
            Return 1
        End Try

        Data_MVAR = Split(Data, ";")
        For DataBlockIndex_MVAR = 0 To UBound(Data_MVAR)
            Try
                FileOpen(1, String.Concat(WorkingDirectory, "Swc_ANW.anw"), OpenMode.Append, OpenAccess.ReadWrite, OpenShare.Shared)
                PrintLine(1, Data_MVAR(DataBlockIndex_MVAR))
                FileClose(1)
            Catch ex As Exception
                Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, ex.Message.ToString)
                Return 1
            End Try
        Next DataBlockIndex_MVAR

        If System.IO.File.Exists(String.Concat(WorkingDirectory, "SxCOM_LIB.err")) Then
            Try
                System.IO.File.Delete(String.Concat(WorkingDirectory, "SxCOM_LIB.err"))
            Catch ex As Exception
                Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, ex.Message.ToString)
            End Try
        End If
        Return 0
    End Function
#End Region

#Region "FTP_FUNC"
    ''' <summary>
    ''' Builds an FTP-link Swc_ANW.anw and also a separate SWC.PWD file that holds only the password
    ''' line.
    ''' </summary>
    Friend Shared Function FTP_FUNC(ByVal WorkingDirectory As String, ByVal IPAddress As String, ByVal PortNo As Integer, ByVal Username As String, ByVal Password As String, ByVal Data As String) As Integer

        If Utilities_LIB.VerifyWorkingDirectory_FUNC(WorkingDirectory) = Nothing Then Return 0
        WorkingDirectory = Utilities_LIB.VerifyWorkingDirectory_FUNC(WorkingDirectory)

        If System.IO.File.Exists(String.Concat(WorkingDirectory, "Swc_ANW.anw")) Then
            Try
                System.IO.File.Delete(String.Concat(WorkingDirectory, "Swc_ANW.anw"))
            Catch ex As Exception
                Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, ex.Message.ToString)
                Return 1
            End Try
        End If

        ' SWC.PWD is also written in Append mode, so it is deleted up front for the same reason as
        ' Swc_ANW.anw.
        If System.IO.File.Exists(String.Concat(WorkingDirectory, "SWC.PWD")) Then
            Try
                System.IO.File.Delete(String.Concat(WorkingDirectory, "SWC.PWD"))
            Catch ex As Exception
                Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, ex.Message.ToString)
                Return 1
            End Try
        End If

        ' Only IPAddress, PortNo and Username are passed for checking; Password is not part of
        ' this check.
        If Utilities_LIB.VerifyFTPParameters_FUNC(WorkingDirectory, IPAddress, PortNo, Username) = 1 Then Return 1
        Dim PortNoHex As String = PortNo.ToString("X")

        If Data Is Nothing Then
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Invalid Data.")
            Return 1
        End If

        Try
            FileOpen(1, String.Concat(WorkingDirectory, "Swc_ANW.anw"), OpenMode.Append, OpenAccess.ReadWrite, OpenShare.Shared)
            PrintLine(1, "/*   *** SWC_ANW.anw ***")
            PrintLine(1, "/*")
            ' Username is placed directly into the settings line after IPAddress, and the port is
            ' written in hex, as in Ethernet_FUNC.
            PrintLine(1, "D 4,S,0,0,0,0,N,0," & IPAddress & ",S, ," & Username & ",3,C,3,3,0,0,0,0,0,0,0," & PortNoHex & ",0,0")
            FileClose(1)
        Catch ex As Exception
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, ex.Message.ToString)
            Return 1
        End Try

        Data_MVAR = Split(Data, ";")
        For DataBlockIndex_MVAR = 0 To UBound(Data_MVAR)
            Try
                FileOpen(1, String.Concat(WorkingDirectory, "Swc_ANW.anw"), OpenMode.Append, OpenAccess.ReadWrite, OpenShare.Shared)
                PrintLine(1, Data_MVAR(DataBlockIndex_MVAR))
                FileClose(1)
            Catch ex As Exception
                Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, ex.Message.ToString)
                Return 1
            End Try
        Next DataBlockIndex_MVAR

        ' The password is written only after the full Swc_ANW.anw has been produced. A failure in
        ' any earlier step therefore leaves no SWC.PWD.
        Try
            FileOpen(1, String.Concat(WorkingDirectory, "SWC.PWD"), OpenMode.Append, OpenAccess.ReadWrite, OpenShare.Shared)
            PrintLine(1, Password)
            FileClose(1)
        Catch ex As Exception
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, ex.Message.ToString)
            Return 1
        End Try

        ' Reached only when both files were written. A failed delete here still leads to a return
        ' value of 0.
        If System.IO.File.Exists(String.Concat(WorkingDirectory, "SxCOM_LIB.err")) Then
            Try
                System.IO.File.Delete(String.Concat(WorkingDirectory, "SxCOM_LIB.err"))
            Catch ex As Exception
                Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, ex.Message.ToString)
            End Try
        End If
        Return 0
    End Function
#End Region

End Class
