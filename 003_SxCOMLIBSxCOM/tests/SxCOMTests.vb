Imports System.IO
Imports SxCOM_LIB.SxCOM
Imports Xunit

''' <summary>
''' The library's public classes, as a COM client calls them, on a working directory that holds the
''' stand-in tools of stubs/SxTools and stand-in scales: scales/127.0.0.1 for Ethernet and FTP,
''' scales/COM1 for Serial, scales/COM2 for Modem. One class, so that the tests run one after another:
''' the library's state is Shared and it changes the process's current directory.
''' </summary>
Public Class SxCOMTests

    ''' <summary>
    ''' xUnit creates a new instance of the class for each test, so every test gets its own empty
    ''' directory under the temp path. Files left by one test never reach another.
    ''' </summary>
    Private ReadOnly WorkingDirectory As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName

    Public Sub New()
        ' The tool folder is found by climbing five levels up from the test binary's base
        ' directory. A change to the build output depth or to the project location breaks the
        ' copy. File.Copy does not overwrite, which is fine here because the target directory is
        ' always new.
        For Each Tool As String In Directory.GetFiles(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "stubs", "SxTools", "bin"))
            File.Copy(Tool, WorkingFile(Path.GetFileName(Tool)))
        Next
    End Sub

    ''' <summary>
    ''' Builds the path of a file at the top of the working directory, where the library reads its
    ''' inputs and leaves Status.csv and SxCOM_LIB.err.
    ''' </summary>
    Private Function WorkingFile(FileName As String) As String
        Return Path.Combine(WorkingDirectory, FileName)
    End Function

    ''' <summary>
    ''' Builds the path of a file in the folder scales/&lt;Scale&gt;, where Scale is an IP address
    ''' or a COM port name.
    ''' </summary>
    Private Function ScaleFile(Scale As String, FileName As String) As String
        Return Path.Combine(WorkingDirectory, "scales", Scale, FileName)
    End Function

    ' Puts the file on every stand-in scale.
    Private Sub OnScales(FileName As String, Contents As String)
        For Each Scale As String In {"127.0.0.1", "COM1", "COM2"}
            ' File.WriteAllText does not create missing folders, so the scale folder is made
            ' first. CreateDirectory does nothing when the folder already exists.
            Directory.CreateDirectory(Path.GetDirectoryName(ScaleFile(Scale, FileName)))
            File.WriteAllText(ScaleFile(Scale, FileName), Contents)
        Next
    End Sub

    <Fact>
    Public Sub TestConnectListsOnlineAndOfflineDevices()
        ' Writes the same two CRLF-ended lines of 32 characters as WARE on each scale, so every
        ' transport below must return the same online and offline string.
        OnScales("WARE", "1111" & New String("0"c, 28) & vbCrLf & "0101" & New String("0"c, 28) & vbCrLf)
        Dim Scales As New TestConnect()

        Assert.Equal("ON:29,31|OFF:30,32", Scales.Serial(WorkingDirectory, 1, 9600, 8, "1", "N", 0))
        Assert.Equal("ON:29,31|OFF:30,32", Scales.Ethernet(WorkingDirectory, "127.0.0.1", 3001))
        Assert.Equal("ON:29,31|OFF:30,32", Scales.Modem(WorkingDirectory, 2, 9600, 8, "1", "N", 0, 1))
        Assert.Equal("ON:29,31|OFF:30,32", Scales.FTP(WorkingDirectory, "127.0.0.1", 3001, "user", "secret"))
        ' Status.csv keeps the last result, with the ON list on its first line and the OFF list on
        ' its second.
        Assert.Equal({"29,31", "30,32"}, File.ReadAllLines(WorkingFile("Status.csv")))
    End Sub

    <Fact>
    Public Sub TestConnectFailures()
        OnScales("WARE", "1111" & New String("0"c, 28) & vbCrLf & "0101" & New String("0"c, 28) & vbCrLf)
        Dim Scales As New TestConnect()

        Assert.Equal("ON:29,31|OFF:30,32", Scales.Ethernet(WorkingDirectory, "127.0.0.1", 3001))
        ' An address with no scale folder is not an error. It gives "ON:0|OFF:0", rewrites
        ' Status.csv to 0 and 0, and leaves no WARE or WARE.IF behind from the earlier successful
        ' call.
        Assert.Equal("ON:0|OFF:0", Scales.Ethernet(WorkingDirectory, "127.0.0.8", 3001))
        Assert.Equal({"0", "0"}, File.ReadAllLines(WorkingFile("Status.csv")))
        Assert.False(File.Exists(WorkingFile("WARE")) OrElse File.Exists(WorkingFile("WARE.IF")))

        ' Malformed addresses, such as an octet of 256, a bare number or the two-part "127.1",
        ' return Nothing instead of a status string. The last line of the error file names the
        ' cause. FTP checks addresses the same way as Ethernet.
        Assert.Null(Scales.Ethernet(WorkingDirectory, "127.0.0.256", 3001))
        Assert.EndsWith("| Invalid IP Address.", File.ReadAllText(WorkingFile("SxCOM_LIB.err")).TrimEnd())
        Assert.Null(Scales.Ethernet(WorkingDirectory, "1234", 3001))
        Assert.Null(Scales.FTP(WorkingDirectory, "127.1", 3001, "user", "secret"))
        Assert.EndsWith("| Invalid IP Address.", File.ReadAllText(WorkingFile("SxCOM_LIB.err")).TrimEnd())

        ' COM port 0 is refused with its own message.
        Assert.Null(Scales.Serial(WorkingDirectory, 0, 9600, 8, "1", "N", 0))
        Assert.EndsWith("| Invalid COM Port.", File.ReadAllText(WorkingFile("SxCOM_LIB.err")).TrimEnd())
    End Sub

    <Fact>
    Public Sub TRxDataRunsTheTransferCommands()
        ' The scales start with "old" and the working copy holds "new". Reading each scale after
        ' all three calls shows that "S PLST" carried the working copy over every transport.
        OnScales("PLST", "old")
        File.WriteAllText(WorkingFile("PLST"), "new")
        Dim Transfer As New TRxData()

        Assert.Equal(0, Transfer.Serial(WorkingDirectory, 1, 9600, 8, "1", "N", 0, "S PLST"))
        Assert.Equal(0, Transfer.Ethernet(WorkingDirectory, "127.0.0.1", 3001, "S PLST"))
        Assert.Equal(0, Transfer.Modem(WorkingDirectory, 2, 9600, 8, "1", "N", 0, 1, "S PLST"))
        For Each Scale As String In {"127.0.0.1", "COM1", "COM2"}
            Assert.Equal("new", File.ReadAllText(ScaleFile(Scale, "PLST")))
        Next
        File.Delete(ScaleFile("127.0.0.1", "PLST"))
        Assert.Equal(0, Transfer.FTP(WorkingDirectory, "127.0.0.1", 3001, "user", "secret", "S PLST"))
        Assert.Equal("new", File.ReadAllText(ScaleFile("127.0.0.1", "PLST")))
    End Sub

    <Fact>
    Public Sub TransferFailures()
        File.WriteAllText(WorkingFile("PLST"), "new")
        ' No scale folders exist yet, so the send fails with 1 and logs the error. The current
        ' directory the library changes must be restored even on failure.
        Dim Current As String = Directory.GetCurrentDirectory()

        Assert.Equal(1, New TRxData().Ethernet(WorkingDirectory, "127.0.0.1", 3001, "S PLST"))
        ' The tool name's casing in the message differs between TRxData and GetSales, and the
        ' EndsWith check is case-sensitive.
        Assert.EndsWith("| Error Executing swc_bat.exe", File.ReadAllText(WorkingFile("SxCOM_LIB.err")).TrimEnd())
        Assert.Equal(Current, Directory.GetCurrentDirectory())

        OnScales("XYZ_P", "")
        ' A missing block among the ';'-separated names makes the call return 1. XYZ_P, though
        ' present on the scale, is then not left in the working directory.
        Assert.Equal(1, New GetSxParameters().Ethernet(WorkingDirectory, "127.0.0.1", 3001, "xyz;abc"))
        Assert.False(File.Exists(WorkingFile("XYZ_P")))
        ' An unknown scale address and an empty working directory both return 1.
        Assert.Equal(1, New GetSxParameters().Ethernet(WorkingDirectory, "127.0.0.8", 3001, "plst"))
        Assert.Equal(1, New GetSxParameters().Ethernet("", "127.0.0.1", 3001, "plst"))

        ' The sales parameters are on the scale, the sales register is not.
        OnScales("PLUM_P", "plu sales parameters")
        Assert.Equal(1, New GetSales().Ethernet(WorkingDirectory, "127.0.0.1", 3001, "1", False))
        Assert.EndsWith("| Error Executing Swc_Bat.exe", File.ReadAllText(WorkingFile("SxCOM_LIB.err")).TrimEnd())
        Assert.Equal(1, New GetSales().Ethernet("", "127.0.0.1", 3001, "1", False))
    End Sub

    <Fact>
    Public Sub GetSxParametersFetchesNamedBlocks()
        ' Names are passed in lower case, and each name n arrives as upper-case n_P. For example,
        ' "plst;tara" yields PLST_P and TARA_P. Deleting PLST_P between calls makes each later
        ' File.Exists check prove a fresh fetch.
        OnScales("PLST_P", "plu parameters")
        OnScales("TARA_P", "tare parameters")
        Dim Parameters As New GetSxParameters()

        Assert.Equal(0, Parameters.Serial(WorkingDirectory, 1, 9600, 8, "1", "N", 0, "plst;tara"))
        Assert.Equal("plu parameters", File.ReadAllText(WorkingFile("PLST_P")))
        Assert.Equal("tare parameters", File.ReadAllText(WorkingFile("TARA_P")))
        File.Delete(WorkingFile("PLST_P"))
        Assert.Equal(0, Parameters.Ethernet(WorkingDirectory, "127.0.0.1", 3001, "plst"))
        Assert.True(File.Exists(WorkingFile("PLST_P")))
        File.Delete(WorkingFile("PLST_P"))
        Assert.Equal(0, Parameters.Modem(WorkingDirectory, 2, 9600, 8, "1", "N", 0, 1, "plst"))
        Assert.True(File.Exists(WorkingFile("PLST_P")))
    End Sub

    <Fact>
    Public Sub GetSalesFetchesRegistersAndDeletesThemOnlyWhenAsked()
        ' Here "1" brings the register PLUM and "2" brings WGUM. With True as the last argument,
        ' the registers are removed from the scale, and False leaves them. The PLUM_P parameters
        ' needed on the way are not left in the working directory.
        OnScales("PLUM_P", "plu sales parameters")
        OnScales("WGUM_P", "group sales parameters")
        OnScales("PLUM", "plu sales")
        OnScales("WGUM", "group sales")
        Dim Sales As New GetSales()

        Assert.Equal(0, Sales.Serial(WorkingDirectory, 1, 9600, 8, "1", "N", 0, "1;2", True))
        Assert.Equal("plu sales", File.ReadAllText(WorkingFile("PLUM")))
        Assert.Equal("group sales", File.ReadAllText(WorkingFile("WGUM")))
        Assert.False(File.Exists(ScaleFile("COM1", "PLUM")))
        Assert.False(File.Exists(ScaleFile("COM1", "WGUM")))
        Assert.False(File.Exists(WorkingFile("PLUM_P")))

        Assert.Equal(0, Sales.Modem(WorkingDirectory, 2, 9600, 8, "1", "N", 0, 1, "1", True))
        Assert.False(File.Exists(ScaleFile("COM2", "PLUM")))

        Assert.Equal(0, Sales.Ethernet(WorkingDirectory, "127.0.0.1", 3001, "1;2", False))
        Assert.True(File.Exists(ScaleFile("127.0.0.1", "PLUM")))
        Assert.True(File.Exists(ScaleFile("127.0.0.1", "WGUM")))
    End Sub

    <Fact>
    Public Sub ConvertSxParametersWritesAndConvertsEachCodesParameters()
        File.WriteAllText(WorkingFile("PLUM_P"), "from the scale")

        ' Only PLUM_P is present, yet "PLUM;WGUM" still returns 0. The call writes PAR_P.if
        ' starting with $QUELLE, then PLUM_P.txt, and replaces PLUM_P with the same converted
        ' "011". WGUM, having no input, gets no .txt.
        Assert.Equal(0, New ConvertSxParameters().Convert(WorkingDirectory, "PLUM;WGUM", True))

        Assert.Equal("$QUELLE", File.ReadAllLines(WorkingFile("PAR_P.if"))(0))
        Assert.Equal({"011"}, File.ReadAllLines(WorkingFile("PLUM_P.txt")))
        Assert.Equal({"011"}, File.ReadAllLines(WorkingFile("PLUM_P")))
        Assert.False(File.Exists(WorkingFile("WGUM_P.txt")))
    End Sub

    <Fact>
    Public Sub ConvertDataConvertsThroughTheWorkingFolder()
        ' Input, formula and output sit outside the working directory and have spaces in their
        ' names. The conversion passes through the working directory but leaves no copies there,
        ' and it creates the missing out folder.
        Dim Other As String = Directory.CreateDirectory(WorkingFile("other")).FullName
        File.WriteAllText(Path.Combine(Other, "in data.txt"), "data")
        File.WriteAllText(Path.Combine(Other, "formula file.if"), "$CODE")

        Assert.Equal(0, New ConvertData().Convert(WorkingDirectory, Path.Combine(Other, "in data.txt"), Path.Combine(Other, "out", "out.txt"), Path.Combine(Other, "formula file.if")))

        Assert.Equal("data", File.ReadAllText(Path.Combine(Other, "out", "out.txt")))
        Assert.False(File.Exists(WorkingFile("in data.txt")))
        Assert.False(File.Exists(WorkingFile("formula file.if")))
        Assert.False(File.Exists(WorkingFile("out.txt")))

        ' A log left by an earlier failed run does not fail the next one.
        File.WriteAllText(WorkingFile("swc_err.log"), "earlier failure")
        Assert.Equal(0, New ConvertData().Convert(WorkingDirectory, Path.Combine(Other, "in data.txt"), Path.Combine(Other, "out", "out.txt"), Path.Combine(Other, "formula file.if")))
    End Sub

    <Fact>
    Public Sub GenerateSwcVorWritesTheControlFile()
        ' Generate writes Swc_VOR.dat into the working directory, checked by its header and one
        ' exact entry line. An empty working directory makes it return 1.
        Assert.Equal(0, New GenerateSwcVor().Generate(WorkingDirectory))

        Dim Lines As String() = File.ReadAllLines(WorkingFile("Swc_VOR.dat"))
        Assert.Equal("/*   *** SWC_VOR.dat ***", Lines(0))
        Assert.Contains("S H ZESTX   [U ZEST] [HX ZEST]       /* Zeiterfassung rev. 3.55", Lines)
        Assert.Equal(1, New GenerateSwcVor().Generate(""))
    End Sub

End Class
