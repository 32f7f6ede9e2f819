' Turns the parameter blocks named in a semicolon-separated list into files for Sxascii.exe,
' converting one block at a time. It first writes the shared description file PAR_P.if. Then, for
' each list entry whose raw file "<entry>_P" exists in the working directory, it writes a one-line
' input file "<entry>_P.txt" and runs Sxascii.exe on it with PAR_P.if and /o naming "<entry>_P".
' It returns 1 only when setup fails. Failures for a single entry go to the error file and the
' loop continues, so the function returns 0 once the loop finishes.
Imports System.IO
Imports SxCOM_LIB.SxCOM.Utilities_LIB

Friend Class ConvertSxParameters_LIB

    Friend Shared Function ConvertSxParameters_FUNC(WorkingDirectory As String, SalesData As String, DeleteSalesFlag As Boolean) As Integer


        Dim SxPluToUpdate As Integer

        Dim CD As String = CurDir()
        Dim SalesDatas() As String = Nothing
        Dim SalesDatasLoopIndex As Integer

        ' The verified directory is used as a plain prefix and joined directly to file names
        ' below. A Nothing result ends the call with 1, and no error file is written here.
        If VerifyWorkingDirectory_FUNC(WorkingDirectory) = Nothing Then Return 1
        WorkingDirectory = VerifyWorkingDirectory_FUNC(WorkingDirectory)

        If SalesData = Nothing Then GenerateErrorFile_FUNC(WorkingDirectory, "Invalid Sales Data.") : Return 1

        If File.Exists(WorkingDirectory & "Sxascii.exe") = False Then GenerateErrorFile_FUNC(WorkingDirectory, "Sxascii.exe does not exist.") : Return 1

        Try

            ' Deleting first means the Append open below starts an empty file, so PAR_P.if holds
            ' only the lines written in this call.
            If File.Exists(WorkingDirectory & "PAR_P.if") Then File.Delete(WorkingDirectory & "PAR_P.if")
            FileOpen(1, WorkingDirectory & "PAR_P.if", OpenMode.Append, OpenAccess.ReadWrite, OpenShare.Shared)
            PrintLine(1, "$QUELLE")
            PrintLine(1, "STAB,  2, N, 0, 1")
            PrintLine(1, "WALO,  1, N, 0, 1")
            PrintLine(1, "cr,    1, H, 0, 1, 13")
            PrintLine(1, "eol,   1, H, 0, 1, 10")
            PrintLine(1, "")
            PrintLine(1, "$SWZ")
            PrintLine(1, "")
            PrintLine(1, "$CODE")
            PrintLine(1, "VANR=1")
            PrintLine(1, "VONU=1")
            PrintLine(1, "SWAA=0")
            PrintLine(1, "SORT=0")
            FileClose(1)

        Catch ex As Exception
            GenerateErrorFile_FUNC(WorkingDirectory, ex.Message.ToString)
            Return 1
        End Try

        SalesDatas = Split(SalesData, ";")

        For SalesDatasLoopIndex = 0 To UBound(SalesDatas)

            ' Maps the entry name to the code written into the .txt file; for example KAUM gives
            ' 15. An entry that matches none of these names keeps the code of the previous entry,
            ' or 0 if it is the first entry.
            If SalesDatas(SalesDatasLoopIndex) = "PLUM" Then
                SxPluToUpdate = 1
            ElseIf SalesDatas(SalesDatasLoopIndex) = "WGUM" Then
                SxPluToUpdate = 2
            ElseIf SalesDatas(SalesDatasLoopIndex) = "HWUM" Then
                SxPluToUpdate = 3
            ElseIf SalesDatas(SalesDatasLoopIndex) = "MWUM" Then
                SxPluToUpdate = 4
            ElseIf SalesDatas(SalesDatasLoopIndex) = "BEUM" Then
                SxPluToUpdate = 5
            ElseIf SalesDatas(SalesDatasLoopIndex) = "TPUM" Then
                SxPluToUpdate = 6
            ElseIf SalesDatas(SalesDatasLoopIndex) = "ABUM" Then
                SxPluToUpdate = 7
            ElseIf SalesDatas(SalesDatasLoopIndex) = "HAUM" Then
                SxPluToUpdate = 8
            ElseIf SalesDatas(SalesDatasLoopIndex) = "EAUM" Then
                SxPluToUpdate = 10
            ElseIf SalesDatas(SalesDatasLoopIndex) = "KAUM" Then
                SxPluToUpdate = 15
            ElseIf SalesDatas(SalesDatasLoopIndex) = "KSUM" Then
                SxPluToUpdate = 16
            ElseIf SalesDatas(SalesDatasLoopIndex) = "GTOT" Then
                SxPluToUpdate = 17
            ElseIf SalesDatas(SalesDatasLoopIndex) = "ZAUM" Then
                SxPluToUpdate = 18
            ElseIf SalesDatas(SalesDatasLoopIndex) = "KNUM" Then
                SxPluToUpdate = 19
            ElseIf SalesDatas(SalesDatasLoopIndex) = "HKUM" Then
                SxPluToUpdate = 20
            End If

            ' Entries that have no raw "_P" file in the working directory get no .txt file and no
            ' Sxascii.exe run.
            If File.Exists(WorkingDirectory & SalesDatas(SalesDatasLoopIndex) & "_P") Then

                Try

                    If File.Exists(WorkingDirectory & "" & SalesDatas(SalesDatasLoopIndex) & "_P.txt") Then File.Delete(WorkingDirectory & "" & SalesDatas(SalesDatasLoopIndex) & "_P.txt")
                    FileOpen(1, WorkingDirectory & "" & SalesDatas(SalesDatasLoopIndex) & "_P.txt", OpenMode.Append, OpenAccess.ReadWrite, OpenShare.Shared)
                    ' Writes one line: the code formatted to two digits (15 becomes "15", 1
                    ' becomes "01"), followed by the delete flag as a number.
                    PrintLine(1, Format(SxPluToUpdate, "00") & (-Val(DeleteSalesFlag)))
                    FileClose(1)

                Catch ex As Exception
                    GenerateErrorFile_FUNC(WorkingDirectory, ex.Message.ToString)
                End Try

                ' Sxascii.exe and its file arguments are relative names, so they resolve against
                ' the current directory set here.
                Directory.SetCurrentDirectory(WorkingDirectory)

                Try
                    Dim SxasciiProcess As Process = Process.Start("Sxascii.exe", "/i" & SalesDatas(SalesDatasLoopIndex) & "_P.txt /o" & SalesDatas(SalesDatasLoopIndex) & "_P PAR_P.if")
                    SxasciiProcess.WaitForExit()
                    SxasciiProcess.Close()
                Catch ex As Exception
                    GenerateErrorFile_FUNC(WorkingDirectory, ex.Message.ToString)
                End Try

                ' This line runs even when starting Sxascii.exe failed, because the Catch above
                ' does not leave the loop.
                Directory.SetCurrentDirectory(CD)

            End If

        Next

        Return 0

    End Function

End Class
