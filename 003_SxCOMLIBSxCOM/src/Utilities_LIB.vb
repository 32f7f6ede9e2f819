' Validates serial, modem, Ethernet and FTP connection settings, checks and deletes files in a
' working directory, writes the WARE.IF and Status.csv files, decodes WARE.txt into two device
' lists, and translates sales IDs and register names. Nearly every routine first passes its
' directory through VerifyWorkingDirectory_FUNC, which adds a trailing backslash and rejects a
' missing folder. Most failures append a timestamped line to SxCOM_LIB.err through
' GenerateErrorFile_FUNC and then return 1 or Nothing. Integer results use 0 for success, and
' several functions reach 0 only by falling off their end. Every file write uses VB file number 1,
' so each write must close that number before another helper, the error logger included, opens it
' again.
Imports System.IO

Friend Class Utilities_LIB

    ' ----- SUB-MEMBERS -----
    ' Verify Parameters MVARs
    Friend Shared BaudRates_MVAR() As Integer = {1200, 2400, 4800, 9600, 19200, 38400, 57600, 115200}
    ''' <summary>
    ''' The serial and modem verifiers look values up in these arrays with exact equality, so stop
    ''' bits must be exactly 1, 1.5 or 2. The value 1.5 is exact in Single, so the comparison still
    ''' matches.
    ''' </summary>
    Friend Shared StopBits_MVAR() As Single = {1, 1.5, 2}
    ''' <summary>
    ''' Parity is upper-cased before the lookup, so lowercase n, e and o pass too.
    ''' </summary>
    Friend Shared Parities_MVAR() As Char = {"N"c, "E"c, "O"c}

    ' VerifyEthernetParameters_FUNC MVARs
    Friend Shared IPAddress_MVAR() As String = Nothing
    Friend Shared IPAddressBlockIndex_MVAR As Integer = 0
    Friend Shared IPAddressBlockCount_MVAR As Integer = 0


    ' ----- SUB-FUNCTIONS -----
    ' This will verify if files exist in working directory
    Friend Shared Function VerifyFileExistence_FUNC(ByVal WorkingDirectory As String, ByVal FileNames As String) As Integer

        ' Local variables
        Dim LoopCtr As Integer = 1
        ' FoundFile builds the current name one character at a time and is reset to Nothing after
        ' each separator.
        Dim FoundFile As String = Nothing
        Dim SearchFile As String
        ' Result is never assigned, so a run that finds every file returns 0.
        Dim Result As Integer

        ' Check Working Directory
        If VerifyWorkingDirectory_FUNC(WorkingDirectory) = Nothing Then
            ' No log entry is written here. VerifyWorkingDirectory_FUNC logs only when it has just
            ' created a missing folder.
            Return 1
        End If
        ' The second call returns the path with a trailing backslash, which the concatenations
        ' below rely on.
        WorkingDirectory = VerifyWorkingDirectory_FUNC(WorkingDirectory)

        ' Check FileNames
        If FileNames = Nothing Then
            ' Comparing a String with Nothing is also true for an empty string, so "" is rejected
            ' here as well.
            GenerateErrorFile_FUNC(WorkingDirectory, "Invalid Filename...")
            Return 1
        End If
        ' The appended bar ends the last name. "A.txt|B.txt" becomes "A.txt|B.txt|", so each name
        ' is checked when its trailing bar is reached.
        FileNames = FileNames & "|"

        ' Looking for files
        Do While Mid(FileNames, LoopCtr, 1) <> ""
            ' Mid past the end of the string returns "", which ends the Do loop after the final
            ' bar.
            If Mid(FileNames, LoopCtr, 1) <> "|" Then
                FoundFile = FoundFile & Mid(FileNames, LoopCtr, 1)
                LoopCtr = LoopCtr + 1
            Else
                ' An empty segment, as in "A||B", leaves FoundFile as Nothing, so the directory
                ' path itself is tested. File.Exists is false for a directory, so that input fails
                ' with a blank name in the log.
                SearchFile = WorkingDirectory & FoundFile
                If File.Exists(SearchFile) = False Then
                    ' The first missing file stops the scan, and later names are not checked.
                    GenerateErrorFile_FUNC(WorkingDirectory, FoundFile & " does not exist.")
                    Return 1
                Else
                    FoundFile = Nothing
                    LoopCtr = LoopCtr + 1
                End If
            End If
        Loop

        Return Result
    End Function

    ' This will create the WARE.IF
    Friend Shared Function GenerateWareIf_FUNC(ByVal WorkingDirectory As String) As Integer

        ' Local variables
        Dim FileContents As String

        ' Check working directory
        If VerifyWorkingDirectory_FUNC(WorkingDirectory) = Nothing Then
            Return 1
        End If
        WorkingDirectory = VerifyWorkingDirectory_FUNC(WorkingDirectory)

        ' Delete WARE.IF
        If File.Exists(WorkingDirectory & "WARE.IF") = True Then
            ' Deleting first makes the Append open below start an empty file, so the content is
            ' replaced rather than added to.
            File.Delete(WorkingDirectory & "WARE.IF")
        End If

        ' Writing of .IF file
        ' Open WARE.IF
        FileSystem.FileOpen(1, WorkingDirectory & "WARE.IF", OpenMode.Append, OpenAccess.ReadWrite, OpenShare.Shared)

        ' $SWQ
        FileContents = "$SWQ"
        ' Each PrintLine writes one line with a line break. The $ section markers and their field
        ' lines go out in this fixed order.
        FileSystem.PrintLine(1, FileContents)

        ' Blank Lines
        FileContents = ""
        FileSystem.PrintLine(1, FileContents)

        ' $ZIEL
        FileContents = "$ZIEL"
        FileSystem.PrintLine(1, FileContents)

        ' bin1 from T64.if
        FileContents = "bin1, 32, C, 0, 1"
        ' The $CODE section below refers to these names: bin1 and bin2 are assigned from slices of
        ' bin.
        FileSystem.PrintLine(1, FileContents)
        FileContents = "cr, 1, H, 0, 1, 13"
        FileSystem.PrintLine(1, FileContents)
        FileContents = "eol, 1, H, 0, 1, 10"
        FileSystem.PrintLine(1, FileContents)

        ' bin2 from T64.if
        FileContents = "bin2, 32, C, 0, 1"
        FileSystem.PrintLine(1, FileContents)

        ' Blank Lines
        FileContents = ""
        FileSystem.PrintLine(1, FileContents)

        ' $DATA
        FileContents = "$DATA"
        FileSystem.PrintLine(1, FileContents)

        ' bin DATA from RAW4U.if
        FileContents = "bin, 65, C, 0, 1"
        FileSystem.PrintLine(1, FileContents)

        ' Blank Lines
        FileContents = ""
        FileSystem.PrintLine(1, FileContents)

        ' $CODE
        FileContents = "$CODE"
        FileSystem.PrintLine(1, FileContents)

        ' Doubled quotes inside a VB literal produce single quote characters, so the written line
        ' is t64tobin ("bin" "WARE").
        FileContents = "t64tobin (""bin"" ""WARE"")"
        FileSystem.PrintLine(1, FileContents)
        FileContents = "bin1 = bin[0 32]"
        FileSystem.PrintLine(1, FileContents)
        FileContents = "bin2 = bin[32]"
        FileSystem.PrintLine(1, FileContents)

        ' Close WARE.IF
        FileSystem.FileClose(1)

        ' Clears object in memory
        FileContents = Nothing

        ' Verify writing of WARE.IF
        If File.Exists(WorkingDirectory & "WARE.IF") = False Then
            ' File number 1 is closed before this call because GenerateErrorFile_FUNC opens the
            ' same number, and opening a number already in use raises an error. On success the
            ' function falls through End Function and returns 0.
            GenerateErrorFile_FUNC(WorkingDirectory, "Error in creating WARE.IF file.")
            Return 1
        End If

    End Function

    ' This will delete a file(s)
    Friend Shared Function DelFiles_FUNC(ByVal WorkingDirectory As String, ByVal Filenames As String) As Integer

        ' Local variables
        Dim LoopCtr As Integer = 1
        Dim FoundFile As String = Nothing
        Dim SearchFile As String
        Dim Result As Integer
        Dim MyEx As Exception

        ' Check Working Directory
        If VerifyWorkingDirectory_FUNC(WorkingDirectory) = Nothing Then
            Return 1
        End If
        WorkingDirectory = VerifyWorkingDirectory_FUNC(WorkingDirectory)

        ' Check Filename
        If Filenames = Nothing Then
            ' Unlike VerifyFileExistence_FUNC, an empty list returns 1 without writing to the
            ' error log.
            Return 1
        End If
        ' As in VerifyFileExistence_FUNC, the extra bar makes the last name get processed.
        Filenames = Filenames & "|"

        ' Looking for files
        Do While Mid(Filenames, LoopCtr, 1) <> ""
            If Mid(Filenames, LoopCtr, 1) <> "|" Then
                FoundFile = FoundFile & Mid(Filenames, LoopCtr, 1)
                LoopCtr = LoopCtr + 1
            Else
                ' File found
                SearchFile = WorkingDirectory & FoundFile
                ' Names that do not exist are skipped without error, so a file that is already
                ' gone still counts as success. An empty segment resolves to the directory path
                ' and is skipped the same way.
                If File.Exists(SearchFile) = True Then
                    Try
                        ' To delete file
                        File.Delete(SearchFile)
                    Catch MyEx
                        ' In case of error
                        GenerateErrorFile_FUNC(WorkingDirectory, MyEx.Message.ToString)
                        ' The first failed delete is logged, sets the result to 1 and leaves the
                        ' loop, so files later in the list are not deleted.
                        Result = 1
                        Exit Do
                    End Try
                End If
                FoundFile = Nothing
                LoopCtr = LoopCtr + 1
            End If
        Loop

        Return Result ' 0 - OK; 1 - Error found in deleting file
    End Function

    ' This will generate the status CSV file
    Friend Shared Function GenerateStatusCSVFile_FUNC(ByVal WorkingDirectory As String, ByVal OnlineDevices As String, ByVal OfflineDevices As String) As Integer

        ' Check working directory
        If VerifyWorkingDirectory_FUNC(WorkingDirectory) = Nothing Then
            Return 1
        End If
        WorkingDirectory = VerifyWorkingDirectory_FUNC(WorkingDirectory)

        ' Delete Status.csv
        If File.Exists(WorkingDirectory & "Status.csv") = True Then
            ' Removing the old file lets the Append open write a fresh file holding only the two
            ' lines below.
            File.Delete(WorkingDirectory & "Status.csv")
        End If

        ' Writing of .CSV file
        ' Open Status.csv
        FileSystem.FileOpen(1, WorkingDirectory & "Status.csv", OpenMode.Append, OpenAccess.ReadWrite, OpenShare.Shared)
        ' The two strings are written exactly as given, online list first and offline list second,
        ' each on its own line.
        FileSystem.PrintLine(1, OnlineDevices)
        FileSystem.PrintLine(1, OfflineDevices)
        FileSystem.FileClose(1)

        ' Verify writing of Status.csv
        If File.Exists(WorkingDirectory & "Status.csv") = False Then
            ' This only confirms the file exists. On success the function falls through and
            ' returns 0.
            GenerateErrorFile_FUNC(WorkingDirectory, "Error in writing list of online and offline devices.")
            Return 1
        End If

    End Function

    ' This will interpret the WARE into online or offline
    Friend Shared Function InterpretWare_FUNC(ByVal WorkingDirectory As String) As String

        ' Local variables
        Dim WareBaseline As String = Nothing
        Dim WareInterpreted As String = Nothing
        ' LoopCtr is set to 32 below and drops by one at every position, so position p maps to
        ' device number 33 - p: position 1 is 32 and position 32 is 1.
        Dim LoopCtr As Integer = 0
        Dim LoopCtr2 As Integer
        Dim NoDevice As String
        Dim WithDevice As String

        ' Set variables
        LoopCtr = 32
        ' "0" marks an empty list. The first number added replaces it, and a list that receives no
        ' number is returned as "0".
        NoDevice = "0"
        WithDevice = "0"

        ' Check working directory
        If VerifyWorkingDirectory_FUNC(WorkingDirectory) = Nothing Then
            ' Both this case and a missing WARE.txt return Nothing without a log entry.
            Return Nothing
        End If
        WorkingDirectory = VerifyWorkingDirectory_FUNC(WorkingDirectory)

        ' Check WARE
        If File.Exists(WorkingDirectory & "WARE.txt") = False Then
            Return Nothing
        End If

        ' Reads online and offline devices
        Dim WareReader As New StreamReader(WorkingDirectory & "WARE.txt")

        ' Reads string
        WareBaseline = WareReader.ReadLine()
        ' The first line is the baseline and the second the current state. Only the first 32
        ' characters of each are examined, and a shorter line yields "" at the missing positions,
        ' which does not equal "0".
        WareInterpreted = WareReader.ReadLine()
        WareReader.Close()

        For LoopCtr2 = 1 To 32
            ' A "0" in the baseline skips the position. LoopCtr still decrements, so numbering
            ' stays tied to the position.
            If Mid(WareBaseline, LoopCtr2, 1) = "0" Then LoopCtr = LoopCtr - 1 : GoTo Skip
            ' A "0" in the second line puts the number into WithDevice. Any other character,
            ' including "" from a short line, puts it into NoDevice.
            If Mid(WareInterpreted, LoopCtr2, 1) = "0" Then
                If WithDevice = "0" Then
                    WithDevice = Nothing
                    ' Each number is prepended while the numbers count down, which leaves every
                    ' list in ascending order.
                    WithDevice = LoopCtr & "," & WithDevice
                    LoopCtr = LoopCtr - 1
                Else
                    WithDevice = LoopCtr & "," & WithDevice
                    LoopCtr = LoopCtr - 1
                End If
            Else
                If NoDevice = "0" Then
                    NoDevice = Nothing
                    NoDevice = LoopCtr & "," & NoDevice
                    LoopCtr = LoopCtr - 1
                Else
                    NoDevice = LoopCtr & "," & NoDevice
                    LoopCtr = LoopCtr - 1
                End If
            End If
Skip:
        Next
        ' These two lines strip the trailing comma left by the last prepend. A list still at "0"
        ' has no comma to strip.
        If Right(WithDevice, 1) = "," Then WithDevice = WithDevice.Remove(WithDevice.Length - 1)
        If Right(NoDevice, 1) = "," Then NoDevice = NoDevice.Remove(NoDevice.Length - 1)

        ' For example, take a baseline of "11" followed by thirty "0" characters and a second line
        ' starting "01". Position 1 (number 32) goes to WithDevice and position 2 (number 31) goes
        ' to NoDevice, so the result is "31|32".
        Return NoDevice & "|" & WithDevice

    End Function

    ' This will verify working directory
    Friend Shared Function VerifyWorkingDirectory_FUNC(ByVal WorkingDirectory As String) As String

        ' Checking if WorkingDirectory is nothing
        If WorkingDirectory = Nothing Then
            ' This also catches an empty string, since = Nothing is true for "".
            Return Nothing
        End If

        ' Checking if WorkingDirectory ends in "\"
        If (Right(WorkingDirectory, 1) = "\") Then
            WorkingDirectory = WorkingDirectory
        Else
            ' The trailing backslash lets callers build file paths by plain concatenation.
            WorkingDirectory = WorkingDirectory & "\"
        End If

        ' Checking if WorkingDirectory is valid
        If Directory.Exists(WorkingDirectory) = False Then
            ' A missing folder is created and then still rejected. This call returns Nothing, but
            ' a later call finds the folder and succeeds.
            Try
                Directory.CreateDirectory(WorkingDirectory)
            Catch ex As Exception
                ' If creation fails, nothing is logged, because there is no folder to write the
                ' log into.
                Return Nothing
            End Try
            ' GenerateErrorFile_FUNC calls back into this function. The folder now exists, so that
            ' nested call returns the path, and the message goes into the new folder without
            ' further recursion.
            GenerateErrorFile_FUNC(WorkingDirectory, "Specified directory was invalid.")
            Return Nothing
        End If

        Return WorkingDirectory

    End Function

    ' This will verify the serial parameters
    Friend Shared Function VerifySerialParameters_FUNC(ByVal WorkingDirectory As String, ByVal COMPort As Integer, ByVal BaudRate As Integer, ByVal DataBits As Integer, ByVal StopBits As Single, ByVal Parity As Char, ByVal BlockCheck As Integer) As Integer

        ' Check working directory
        If VerifyWorkingDirectory_FUNC(WorkingDirectory) = Nothing Then
            Return 1
        End If
        WorkingDirectory = VerifyWorkingDirectory_FUNC(WorkingDirectory)

        ' Check COM Port
        If COMPort < 1 Or COMPort > 99 Then
            ' Numbers 1 through 99 pass. The check is on the number only, not on whether such a
            ' port is present.
            GenerateErrorFile_FUNC(WorkingDirectory, "Invalid COM Port.")
            Return 1
        End If

        ' Check Baud Rate
        If Array.IndexOf(BaudRates_MVAR, BaudRate) < 0 Then
            ' Array.IndexOf returns -1 when the rate is not one of the eight listed values, so
            ' 14400 is rejected.
            GenerateErrorFile_FUNC(WorkingDirectory, "Invalid Baud Rate.")
            Return 1
        End If

        ' Check Data Bits
        If DataBits > 9 Then
            ' Only an upper bound of 9 is checked, so any smaller value, including 0, passes.
            GenerateErrorFile_FUNC(WorkingDirectory, "Invalid Data Bits.")
            Return 1
        End If

        ' Check Stop Bits
        If Array.IndexOf(StopBits_MVAR, StopBits) < 0 Then
            GenerateErrorFile_FUNC(WorkingDirectory, "Invalid Stop Bits.")
            Return 1
        End If

        ' Check Parity
        Parity = Char.ToUpperInvariant(Parity)
        ' Parity was upper-cased just above, so "e" matches "E". It is ByVal, so the caller's
        ' value is unchanged.
        If Array.IndexOf(Parities_MVAR, Parity) < 0 Then
            GenerateErrorFile_FUNC(WorkingDirectory, "Invalid Parity.")
            Return 1
        End If

        ' Check Block Check
        If BlockCheck > 1 Then
            ' Any value of 1 or below passes, including 0 and negatives.
            GenerateErrorFile_FUNC(WorkingDirectory, "Invalid Block Check.")
            Return 1
        End If

        Return 0 ' Serial Parameters ok
    End Function

    ' This will verify the Ethernet parameters
    Friend Shared Function VerifyEthernetParameters_FUNC(ByVal WorkingDirectory As String, ByVal IPAddress As String, ByVal PortNo As Integer) As Integer

        ' Local variables
        Dim TestChar As String
        Dim LoopCtr, PeriodLoc_1, PeriodLoc_2, PeriodLoc_3, BlockSize As Long

        ' Check working directory
        If VerifyWorkingDirectory_FUNC(WorkingDirectory) = Nothing Then
            Return 1
        End If
        WorkingDirectory = VerifyWorkingDirectory_FUNC(WorkingDirectory)

        ' Check IP Address
        If IPAddress = Nothing Then
            GenerateErrorFile_FUNC(WorkingDirectory, "Invalid IP Address.")
            Return 1
        End If

        ' Validate IP Address block 1
        If Left(IPAddress, 1) = "." Then
            ' Without these two checks, ".1.2.3" or "1.2.3." would yield an empty first or last
            ' block, which Val reads as 0.
            GenerateErrorFile_FUNC(WorkingDirectory, "Invalid IP Address.")
            Return 1
        End If
        If Right(IPAddress, 1) = "." Then
            GenerateErrorFile_FUNC(WorkingDirectory, "Invalid IP Address.")
            Return 1
        End If

        ' Only digits and dots survive this scan, so a block can never be negative or contain
        ' spaces. "192.168.a.1" fails here.
        For LoopCtr = 1 To Len(IPAddress)
            TestChar = Mid(IPAddress, LoopCtr, 1)
            If TestChar <> "." Then
                ' Asc gives the character code, and codes 48 to 57 are the digits 0 to 9.
                If Asc(TestChar) > 57 Or Asc(TestChar) < 48 Then
                    GenerateErrorFile_FUNC(WorkingDirectory, "Invalid IP Address.")
                    Return 1
                End If
            End If
        Next

        ' InStr is 1-based and returns 0 when no dot is found. Each search starts just after the
        ' previous dot.
        PeriodLoc_1 = InStr(1, IPAddress, ".", CompareMethod.Text)
        PeriodLoc_2 = InStr(PeriodLoc_1 + 1, IPAddress, ".", CompareMethod.Text)
        PeriodLoc_3 = InStr(PeriodLoc_2 + 1, IPAddress, ".", CompareMethod.Text)

        ' Fewer than three dots or a fourth dot is rejected. With one dot or none PeriodLoc_2 is 0;
        ' with two, the search for PeriodLoc_3 starts over and the fourth-dot search finds a dot.
        If PeriodLoc_2 = 0 Or InStr(PeriodLoc_3 + 1, IPAddress, ".", CompareMethod.Text) <> 0 Then
            GenerateErrorFile_FUNC(WorkingDirectory, "Invalid IP Address.")
            Return 1
        End If

        BlockSize = Val(Microsoft.VisualBasic.Left(IPAddress, PeriodLoc_1 - 1))
        ' Each block must evaluate to 0 through 255, so "256" in any position fails.
        If BlockSize > 255 Or BlockSize < 0 Then
            GenerateErrorFile_FUNC(WorkingDirectory, "Invalid IP Address.")
            Return 1
        End If
        BlockSize = Val(Mid(IPAddress, PeriodLoc_1 + 1, PeriodLoc_2 - PeriodLoc_1 - 1))
        If BlockSize > 255 Or BlockSize < 0 Then
            GenerateErrorFile_FUNC(WorkingDirectory, "Invalid IP Address.")
            Return 1
        End If
        BlockSize = Val(Mid(IPAddress, PeriodLoc_2 + 1, PeriodLoc_3 - PeriodLoc_2 - 1))
        If BlockSize > 255 Or BlockSize < 0 Then
            GenerateErrorFile_FUNC(WorkingDirectory, "Invalid IP Address.")
            Return 1
        End If
        BlockSize = Val(Microsoft.VisualBasic.Right(IPAddress, Len(IPAddress) - PeriodLoc_3))
        If BlockSize > 255 Or BlockSize < 0 Then
            GenerateErrorFile_FUNC(WorkingDirectory, "Invalid IP Address.")
            Return 1
        End If

        ' Check Port No
        If PortNo < 1000 Then
            ' Together with the next test, this limits the port to 1000 through 9999, so 80 and
            ' 50000 are both rejected.
            GenerateErrorFile_FUNC(WorkingDirectory, "Invalid Port No.")
            Return 1
        End If
        If PortNo > 9999 Then
            GenerateErrorFile_FUNC(WorkingDirectory, "Invalid Port No.")
            Return 1
        End If

        Return 0 ' Ethernet Parameters are OK
    End Function

    ' This will verify the Modem parameters
    Friend Shared Function VerifyModemParameters_FUNC(ByVal WorkingDirectory As String, ByVal COMPort As Integer, ByVal BaudRate As Integer, ByVal DataBits As Integer, ByVal StopBits As Single, ByVal Parity As Char, ByVal BlockCheck As Integer, ByVal ModemNo As Integer) As Integer

        ' Check working directory
        If VerifyWorkingDirectory_FUNC(WorkingDirectory) = Nothing Then
            Return 1
        End If
        WorkingDirectory = VerifyWorkingDirectory_FUNC(WorkingDirectory)

        ' Check COM Port
        If COMPort < 1 Or COMPort > 99 Then
            ' The checks from here through Block Check repeat VerifySerialParameters_FUNC, with
            ' the same order and messages.
            GenerateErrorFile_FUNC(WorkingDirectory, "Invalid COM Port.")
            Return 1
        End If

        ' Check Baud Rate
        If Array.IndexOf(BaudRates_MVAR, BaudRate) < 0 Then
            GenerateErrorFile_FUNC(WorkingDirectory, "Invalid Baud Rate.")
            Return 1
        End If

        ' Check Data Bits
        If DataBits > 9 Then
            GenerateErrorFile_FUNC(WorkingDirectory, "Invalid Data Bits.")
            Return 1
        End If

        ' Check Stop Bits
        If Array.IndexOf(StopBits_MVAR, StopBits) < 0 Then
            GenerateErrorFile_FUNC(WorkingDirectory, "Invalid Stop Bits.")
            Return 1
        End If

        ' Check Parity
        Parity = Char.ToUpperInvariant(Parity)
        If Array.IndexOf(Parities_MVAR, Parity) < 0 Then
            GenerateErrorFile_FUNC(WorkingDirectory, "Invalid Parity.")
            Return 1
        End If

        ' Check Block Check
        If BlockCheck > 1 Then
            GenerateErrorFile_FUNC(WorkingDirectory, "Invalid Block Check.")
            Return 1
        End If

        ' Check Modem No
        If ModemNo = 0 Then
            ' Only zero is rejected, so any other value, negatives included, passes.
            GenerateErrorFile_FUNC(WorkingDirectory, "Invalid Modem No.")
            Return 1
        End If

        Return 0 ' Modem parameters OK
    End Function

    ' This will verify the FTP parameters
    Friend Shared Function VerifyFTPParameters_FUNC(ByVal WorkingDirectory As String, ByVal IPAddress As String, ByVal PortNo As Integer, ByVal Username As String) As Integer

        ' Local variables
        Dim TestChar As String
        Dim LoopCtr, PeriodLoc_1, PeriodLoc_2, PeriodLoc_3, BlockSize As Long

        ' Check working directory
        If VerifyWorkingDirectory_FUNC(WorkingDirectory) = Nothing Then
            Return 1
        End If
        WorkingDirectory = VerifyWorkingDirectory_FUNC(WorkingDirectory)

        ' Check IP Address
        If IPAddress = Nothing Then
            ' The IP address and port checks below match VerifyEthernetParameters_FUNC step for
            ' step. Only the username test at the end is added.
            GenerateErrorFile_FUNC(WorkingDirectory, "Invalid IP Address.")
            Return 1
        End If

        ' Validate IP Address block 1
        If Left(IPAddress, 1) = "." Then
            GenerateErrorFile_FUNC(WorkingDirectory, "Invalid IP Address.")
            Return 1
        End If
        If Right(IPAddress, 1) = "." Then
            GenerateErrorFile_FUNC(WorkingDirectory, "Invalid IP Address.")
            Return 1
        End If

        For LoopCtr = 1 To Len(IPAddress)
            TestChar = Mid(IPAddress, LoopCtr, 1)
            If TestChar <> "." Then
                If Asc(TestChar) > 57 Or Asc(TestChar) < 48 Then
                    GenerateErrorFile_FUNC(WorkingDirectory, "Invalid IP Address.")
                    Return 1
                End If
            End If
        Next

        PeriodLoc_1 = InStr(1, IPAddress, ".", CompareMethod.Text)
        PeriodLoc_2 = InStr(PeriodLoc_1 + 1, IPAddress, ".", CompareMethod.Text)
        PeriodLoc_3 = InStr(PeriodLoc_2 + 1, IPAddress, ".", CompareMethod.Text)

        ' Fewer than three dots or a fourth dot is rejected, as in VerifyEthernetParameters_FUNC.
        If PeriodLoc_2 = 0 Or InStr(PeriodLoc_3 + 1, IPAddress, ".", CompareMethod.Text) <> 0 Then
            GenerateErrorFile_FUNC(WorkingDirectory, "Invalid IP Address.")
            Return 1
        End If

        BlockSize = Val(Microsoft.VisualBasic.Left(IPAddress, PeriodLoc_1 - 1))
        If BlockSize > 255 Or BlockSize < 0 Then
            GenerateErrorFile_FUNC(WorkingDirectory, "Invalid IP Address.")
            Return 1
        End If
        BlockSize = Val(Mid(IPAddress, PeriodLoc_1 + 1, PeriodLoc_2 - PeriodLoc_1 - 1))
        If BlockSize > 255 Or BlockSize < 0 Then
            GenerateErrorFile_FUNC(WorkingDirectory, "Invalid IP Address.")
            Return 1
        End If
        BlockSize = Val(Mid(IPAddress, PeriodLoc_2 + 1, PeriodLoc_3 - PeriodLoc_2 - 1))
        If BlockSize > 255 Or BlockSize < 0 Then
            GenerateErrorFile_FUNC(WorkingDirectory, "Invalid IP Address.")
            Return 1
        End If
        BlockSize = Val(Microsoft.VisualBasic.Right(IPAddress, Len(IPAddress) - PeriodLoc_3))
        If BlockSize > 255 Or BlockSize < 0 Then
            GenerateErrorFile_FUNC(WorkingDirectory, "Invalid IP Address.")
            Return 1
        End If

        ' Check Port No
        If PortNo < 1000 Then
            GenerateErrorFile_FUNC(WorkingDirectory, "Invalid Port No.")
            Return 1
        End If
        If PortNo > 9999 Then
            GenerateErrorFile_FUNC(WorkingDirectory, "Invalid Port No.")
            Return 1
        End If

        ' Check Username
        If Username = Nothing Then
            ' An empty username is caught too, since = Nothing is true for "".
            GenerateErrorFile_FUNC(WorkingDirectory, "Invalid Username.")
            Return 1
        End If

        Return 0 ' FTP Parameters are OK
    End Function

    ' This will translate Sales IDs to Sales Data
    Friend Shared Function ConvertSalesIdToSalesData_FUNC(ByVal WorkingDirectory As String, ByVal SalesID As String) As String

        ' Local variable
        Dim SalesData As String = Nothing
        Dim Strings() As String = Nothing

        ' Check working directory
        If VerifyWorkingDirectory_FUNC(WorkingDirectory) = Nothing Then
            Return Nothing
        End If
        WorkingDirectory = VerifyWorkingDirectory_FUNC(WorkingDirectory)

        ' Check SalesID
        If SalesID = Nothing Then
            ' An empty ID string is rejected too, because = Nothing also matches "".
            GenerateErrorFile_FUNC(WorkingDirectory, "Invalid Sales ID.")
            Return Nothing
        End If

        ' Splits semicolon delimited data
        Strings = Split(SalesID, ";")

        ' Looping for generating data
        Dim i As Integer
        ' Entries are handled in input order, and duplicates produce repeated codes in the result.
        For i = 0 To UBound(Strings)
            ' Val reads leading digits and ignores what follows, so "3x" counts as 3, and a
            ' non-numeric entry becomes 0, which matches no branch. Numbers without a branch, such
            ' as 9, 11 to 14, or anything above 20, are dropped silently.
            If Val(Strings(i)) = 1 Then
                ' The first code added is written without a leading semicolon, and each later code
                ' is appended after one.
                If SalesData = Nothing Then
                    SalesData = "PLUM"
                Else
                    SalesData = SalesData & ";PLUM"
                End If
            ElseIf Val(Strings(i)) = 2 Then
                If SalesData = Nothing Then
                    SalesData = "WGUM"
                Else
                    SalesData = SalesData & ";WGUM"
                End If
            ElseIf Val(Strings(i)) = 3 Then
                If SalesData = Nothing Then
                    SalesData = "HWUM"
                Else
                    SalesData = SalesData & ";HWUM"
                End If
            ElseIf Val(Strings(i)) = 4 Then
                If SalesData = Nothing Then
                    SalesData = "MWUM"
                Else
                    SalesData = SalesData & ";MWUM"
                End If
            ElseIf Val(Strings(i)) = 5 Then
                If SalesData = Nothing Then
                    SalesData = "BEUM"
                Else
                    SalesData = SalesData & ";BEUM"
                End If
            ElseIf Val(Strings(i)) = 6 Then
                If SalesData = Nothing Then
                    SalesData = "TPUM"
                Else
                    SalesData = SalesData & ";TPUM"
                End If
            ElseIf Val(Strings(i)) = 7 Then
                If SalesData = Nothing Then
                    SalesData = "ABUM"
                Else
                    SalesData = SalesData & ";ABUM"
                End If
            ElseIf Val(Strings(i)) = 8 Then
                If SalesData = Nothing Then
                    SalesData = "HAUM"
                Else
                    SalesData = SalesData & ";HAUM"
                End If
            ElseIf Val(Strings(i)) = 10 Then
                If SalesData = Nothing Then
                    SalesData = "EAUM"
                Else
                    SalesData = SalesData & ";EAUM"
                End If
            ElseIf Val(Strings(i)) = 15 Then
                If SalesData = Nothing Then
                    SalesData = "KAUM"
                Else
                    SalesData = SalesData & ";KAUM"
                End If
            ElseIf Val(Strings(i)) = 16 Then
                If SalesData = Nothing Then
                    SalesData = "KSUM"
                Else
                    SalesData = SalesData & ";KSUM"
                End If
            ElseIf Val(Strings(i)) = 17 Then
                If SalesData = Nothing Then
                    SalesData = "GTOT"
                Else
                    SalesData = SalesData & ";GTOT"
                End If
            ElseIf Val(Strings(i)) = 18 Then
                If SalesData = Nothing Then
                    SalesData = "ZAUM"
                Else
                    SalesData = SalesData & ";ZAUM"
                End If
            ElseIf Val(Strings(i)) = 19 Then
                If SalesData = Nothing Then
                    SalesData = "KNUM"
                Else
                    SalesData = SalesData & ";KNUM"
                End If
            ElseIf Val(Strings(i)) = 20 Then
                If SalesData = Nothing Then
                    SalesData = "HKUM"
                Else
                    SalesData = SalesData & ";HKUM"
                End If
            End If
        Next

        ' For example, "1;9;17" gives "PLUM;GTOT". If no entry matches, Nothing is returned with
        ' no log entry.
        Return SalesData
    End Function

    ' This will verify SxName
    Friend Shared Function VerifySxNames_FUNC(ByVal WorkingDirectory As String, ByVal SxNames As String) As String

        ' Lists of registers
        Dim RegistersList() As String = {"ABST", "AKST", "ATST", "BEST", "COST", "DVST", "ETST", "ESST", "FEST", "FOST", "FUCN", "FUCO", "FUGL", "FWST", "HAST", "HKST", "HWST", "KASF", "KAST", "KFST", "KNST", "KNUD", "KUST", "LAST", "LOST", "LWST", "LZST", "MAST", "MDST", "MWST", "MPST", "NFST", "NTST", "PLSF", "PLSN", "PLSO", "PLST", "REST", "SCST", "STST", "TARA", "TREU", "TRST", "VAST", "WGST", "ZAHL", "ZAST", "AWST", "ABUM", "BEUM", "EAUM", "FBUM", "GTOT", "HAUM", "HWUM", "KAUM", "KNUM", "KSUM", "MWUM", "PLUM", "TPUM", "WGUM", "ZAUM", "BOKA", "ZEST", "ABUM", "BEUM", "EAUM", "FBUM", "GTOT", "HAUM", "HKUM", "HWUM", "KAUM", "KNUM", "KSUM", "MWUM", "PLUM", "TPUM", "WGUM", "ZAUM", "FILTER", "KATA", "KFLB", "KFLO", "KFTF", "KONF", "KFGL", "KFGB", "INBE", "LOGB", "DIAG", "PARA", "PLJE", "PLJA", "PROG", "TIME", "UHR", "WARE"}

        ' Some names appear twice in RegistersList. Array.IndexOf needs only one match, so the
        ' repeats do not change any result.
        Dim SxNames_STR() As String = Nothing
        Dim LoopCtr As Integer = 0
        Dim VerifiedSxNames As String = Nothing

        ' Check working directory
        If VerifyWorkingDirectory_FUNC(WorkingDirectory) = Nothing Then
            Return Nothing
        End If
        WorkingDirectory = VerifyWorkingDirectory_FUNC(WorkingDirectory)

        ' Check SxNames
        If SxNames = Nothing Then
            GenerateErrorFile_FUNC(WorkingDirectory, "Invalid Data.")
            Return Nothing
        End If

        ' Turn SxNames to upper case
        SxNames = UCase(SxNames)

        ' Get SxNames list
        SxNames_STR = Split(SxNames, ";")

        ' Verifies if SxName is part of register list
        For LoopCtr = 0 To UBound(SxNames_STR)
            ' Matching is exact against the upper-cased input with no trimming, so " PLUM" with a
            ' leading space does not match. Known names keep their input order and duplicates.
            If Array.IndexOf(RegistersList, SxNames_STR(LoopCtr)) > -1 Then
                If VerifiedSxNames = Nothing Then
                    VerifiedSxNames = SxNames_STR(LoopCtr)
                Else
                    VerifiedSxNames = VerifiedSxNames & ";" & SxNames_STR(LoopCtr)
                End If
            End If
        Next

        ' Checks if return string is "Nothing"
        If VerifiedSxNames = Nothing Then
            ' When no known name remains, the failure is logged and Nothing is still returned. For
            ' example, "plum;xyz;ware" gives "PLUM;WARE".
            GenerateErrorFile_FUNC(WorkingDirectory, "Invalid Data.")
        End If

        Return VerifiedSxNames
    End Function

    ' This will clean up the CU
    Friend Shared Function CleanUpAll_FUNC(ByVal WorkingDirectory As String) As Integer

        ' Local variables
        Dim MyEx As Exception

        ' Check working directory
        If VerifyWorkingDirectory_FUNC(WorkingDirectory) = Nothing Then
            Return 1
        End If
        WorkingDirectory = VerifyWorkingDirectory_FUNC(WorkingDirectory)

        ' Deleting Swc_ANW.anw
        If File.Exists(WorkingDirectory & "Swc_ANW.anw") = True Then
            ' Each fixed file is deleted only if present. A failed delete logs the exception
            ' message and returns 1 before the later deletions run.
            Try
                File.Delete(WorkingDirectory & "Swc_ANW.anw")
            Catch MyEx
                GenerateErrorFile_FUNC(WorkingDirectory, MyEx.Message.ToString)
                ' Assigning to the function name sets the value that Exit Function returns.
                CleanUpAll_FUNC = 1
                Exit Function
            End Try
        End If

        ' Deleting Swc_VOR.dat
        If File.Exists(WorkingDirectory & "Swc_VOR.dat") = True Then
            Try
                File.Delete(WorkingDirectory & "Swc_VOR.dat")
            Catch MyEx
                GenerateErrorFile_FUNC(WorkingDirectory, MyEx.Message.ToString)
                CleanUpAll_FUNC = 1
                Exit Function
            End Try
        End If

        ' Deleting all _P, _P.txt and _P.if in directory
        For Each foundFile As String In My.Computer.FileSystem.GetFiles(WorkingDirectory, FileIO.SearchOption.SearchTopLevelOnly, "*_P")
            ' These deletions sit outside any Try, so an exception here reaches the caller instead
            ' of the log. FileIO.FileSystem is what My.Computer.FileSystem hands on to; under Mono the
            ' latter deletes a directory of that name instead of the file.
            FileIO.FileSystem.DeleteFile(foundFile, Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.DeletePermanently)
        Next
        ' SearchTopLevelOnly limits each pattern to the folder itself, so subfolders are
        ' untouched. When all deletions succeed, the function falls through and returns 0.
        For Each foundFile As String In My.Computer.FileSystem.GetFiles(WorkingDirectory, FileIO.SearchOption.SearchTopLevelOnly, "*_P.txt")
            FileIO.FileSystem.DeleteFile(foundFile, Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.DeletePermanently)
        Next
        For Each foundFile As String In My.Computer.FileSystem.GetFiles(WorkingDirectory, FileIO.SearchOption.SearchTopLevelOnly, "*_P.if")
            FileIO.FileSystem.DeleteFile(foundFile, Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.DeletePermanently)
        Next

    End Function

    ' This will clean up the system
    Friend Shared Function CleanUpSystem_FUNC(ByVal WorkingDirectory As String) As Integer

        ' Local variables
        Dim MyEx As Exception
        Dim MyEx2 As Exception

        ' Check working directory
        If VerifyWorkingDirectory_FUNC(WorkingDirectory) = Nothing Then
            Return 1
        End If
        WorkingDirectory = VerifyWorkingDirectory_FUNC(WorkingDirectory)

        ' Deleting Swc_ANW.anw
        If File.Exists(WorkingDirectory & "Swc_ANW.anw") = True Then
            Try
                ' Only the two fixed files are deleted here. The *_P, *_P.txt and *_P.if files
                ' removed by CleanUpAll_FUNC are left in place.
                File.Delete(WorkingDirectory & "Swc_ANW.anw")
            Catch MyEx
                GenerateErrorFile_FUNC(WorkingDirectory, MyEx.Message.ToString)
                CleanUpSystem_FUNC = 1
                Exit Function
            End Try
        End If

        ' Deleting Swc_VOR.dat
        If File.Exists(WorkingDirectory & "Swc_VOR.dat") = True Then
            Try
                File.Delete(WorkingDirectory & "Swc_VOR.dat")
            Catch MyEx2
                GenerateErrorFile_FUNC(WorkingDirectory, MyEx2.Message.ToString)
                CleanUpSystem_FUNC = 1
                ' Exit Try leaves only the Try block. The function then reaches End Function and
                ' still returns the 1 assigned above.
                Exit Try
            End Try
        End If

    End Function

    ' This will check if the correct symbol is used instead
    Friend Shared Function CheckSlash_FUNC(ByVal WorkingDirectory As String) As String

        ' Unlike VerifyWorkingDirectory_FUNC, there is no existence check: "C:\Data" becomes
        ' "C:\Data\", and a path that already ends in a backslash is returned unchanged.
        If Right(WorkingDirectory, 1) <> "\" Then
            WorkingDirectory = WorkingDirectory & "\"
        End If

        Return WorkingDirectory
    End Function

    ' This will generate an error log file
    Friend Shared Function GenerateErrorFile_FUNC(ByVal WorkingDirectory As String, ByVal ErrorMessage As String) As Integer

        ' Check working directory
        If VerifyWorkingDirectory_FUNC(WorkingDirectory) = Nothing Then
            ' Returns 1 without logging when the folder cannot be used. For a missing folder,
            ' VerifyWorkingDirectory_FUNC creates it and writes its own entry, but this call's
            ' message is dropped.
            Return 1
        End If
        WorkingDirectory = VerifyWorkingDirectory_FUNC(WorkingDirectory)

        ' Check ErrorMessage
        If ErrorMessage Is Nothing Then
            ' Only Nothing is replaced. An empty string is logged as an empty message.
            ErrorMessage = "Unknown error."
        End If

        ' Each call appends one line to SxCOM_LIB.err: month.day.year hours:minutes:seconds, a
        ' bar, then the message, so the file grows across calls. A failure to open or write, for
        ' example when file number 1 is still open elsewhere, returns 1 instead of throwing.
        Try
            ' Open Log File
            FileSystem.FileOpen(1, WorkingDirectory & "SxCOM_LIB" & ".err", OpenMode.Append, OpenAccess.ReadWrite, OpenShare.Shared)
            ' Logging Date
            FileSystem.PrintLine(1, Format(Date.Now, "MM.dd.yyyy HH:mm:ss | ") & ErrorMessage)
            ' Close Log File
            FileSystem.FileClose(1)
            Return 0
        Catch MyEx As Exception
            Return 1
        End Try

    End Function

End Class
