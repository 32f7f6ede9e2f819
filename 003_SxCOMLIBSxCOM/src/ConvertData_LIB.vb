''' <summary>
''' Convert Data Library
''' Private Functions Library to handle Convert Data SxCOM API
''' </summary>
Friend Class ConvertData_LIB

    ''' <summary>
    ''' ConvertData Function
    ''' </summary>
    ''' <returns>0 if succeeded, 1 if error occured</returns>
    Friend Shared Function ConvertData_FUNC(ByVal WorkingDirectory As String, ByVal Inputfile As String, ByVal Outputfile As String, ByVal Formulafile As String) As Integer
        ' Runs sxascii.exe in the working folder. Input and formula files from other folders are
        ' copied in first and removed afterwards, and the output is moved out to its requested
        ' folder.
        If WorkingDirectory = "" Then
            MsgBox("Missing Parameter: Working Directory")
            Return 1
        End If

        'Check if Working Directory is valid. If not, create it
        WorkingDirectory = Utilities_LIB.CheckSlash_FUNC(WorkingDirectory)
        If Not System.IO.Directory.Exists(System.IO.Path.GetFullPath(WorkingDirectory)) Then
            Try
                System.IO.Directory.CreateDirectory(System.IO.Path.GetFullPath(WorkingDirectory))
            Catch
                'No Action Directory already exists
            End Try
        End If

        'Check if sxascii.exe is in working directory
        If Not System.IO.File.Exists(WorkingDirectory & "sxascii.exe") Then
            MsgBox("sxascii.exe does not exist in " & System.IO.Path.GetFullPath(WorkingDirectory))
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "sxascii.exe not found in " & System.IO.Path.GetFullPath(WorkingDirectory))
            Return 1
        End If

        'Check if there are parameters missing
        If Inputfile = "" Or Outputfile = "" Or Formulafile = "" Then
            MsgBox("Missing Parameter/s")
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Missing Parameter/s in call to ConvertData")
            Return 1
        End If

        'Check if Inputfile exists in working directory
        Dim SameInputDir As Boolean = True
        ' A bare name such as "in.txt" has no folder part, so it is taken from the current
        ' directory, not from the working folder.
        If System.IO.Path.GetDirectoryName(Inputfile) = "" Then Inputfile = Utilities_LIB.CheckSlash_FUNC(CurDir()) & Inputfile
        If Not System.IO.File.Exists(Inputfile) Then
            MsgBox("Input file does not exist.")
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Input File " & System.IO.Path.GetFullPath(Inputfile) & " does not exist")
            Return 1
        End If
        ' sxascii.exe receives only file names, so an input from another folder is copied into the
        ' working folder. An old copy is deleted first because File.Copy does not overwrite. A
        ' failed copy is only logged, and the run goes on.
        If Utilities_LIB.CheckSlash_FUNC(System.IO.Path.GetFullPath(System.IO.Path.GetDirectoryName(Inputfile))) <> Utilities_LIB.CheckSlash_FUNC(System.IO.Path.GetFullPath(WorkingDirectory)) Then
            SameInputDir = False
            Try
                If System.IO.File.Exists(WorkingDirectory & System.IO.Path.GetFileName(Inputfile)) Then
                    System.IO.File.Delete(WorkingDirectory & System.IO.Path.GetFileName(Inputfile))
                End If
                System.IO.File.Copy(Inputfile, WorkingDirectory & System.IO.Path.GetFileName(Inputfile))
            Catch
                Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Error writing input file in current directory")
            End Try
        End If

        'Check if Output directory exists.  If not, create the output directory else overwrite outputfile
        If System.IO.Path.GetDirectoryName(Outputfile) = "" Then Outputfile = Utilities_LIB.CheckSlash_FUNC(CurDir()) & Outputfile
        ' The full path is kept now because the current directory changes before the result is
        ' copied back.
        Dim ini_outputfile As String = System.IO.Path.GetFullPath(Outputfile)
        If Not System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(Outputfile)) Then
            System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(Outputfile))
        End If
        ' An existing output file is removed only when its name has an extension.
        If System.IO.Path.HasExtension(Outputfile) Then
            If System.IO.File.Exists(Outputfile) Then
                System.IO.File.Delete(Outputfile)
            End If
        End If
        Dim SameOutputDir As Boolean = True
        ' When the folders differ, the tool writes into the working folder and the result is moved
        ' afterwards.
        If Utilities_LIB.CheckSlash_FUNC(System.IO.Path.GetFullPath(System.IO.Path.GetDirectoryName(Outputfile))) <> Utilities_LIB.CheckSlash_FUNC(System.IO.Path.GetFullPath(WorkingDirectory)) Then
            SameOutputDir = False
        End If


        'Check if Formula file exists in working directory
        Dim SameFormulafileDir As Boolean = True
        If System.IO.Path.GetDirectoryName(Formulafile) = "" Then Formulafile = Utilities_LIB.CheckSlash_FUNC(CurDir()) & Formulafile
        If Not System.IO.File.Exists(Formulafile) Then
            MsgBox("Formula file does not exist")
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Formula File " & System.IO.Path.GetFullPath(Formulafile) & " does not exist")
            Return 1
        End If
        If Utilities_LIB.CheckSlash_FUNC(System.IO.Path.GetFullPath(System.IO.Path.GetDirectoryName(Formulafile))) <> Utilities_LIB.CheckSlash_FUNC(System.IO.Path.GetFullPath(WorkingDirectory)) Then
            Try
                If System.IO.File.Exists(WorkingDirectory & System.IO.Path.GetFileName(Formulafile)) Then
                    System.IO.File.Delete(WorkingDirectory & System.IO.Path.GetFileName(Formulafile))
                End If
                ' Same copy as for the input file. Without it the tool would run with a missing or
                ' stale formula, so a failure ends the call.
                System.IO.File.Copy(Formulafile, WorkingDirectory & System.IO.Path.GetFileName(Formulafile))
            Catch
                Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Error writing formula file in current directory")
                Return 1
            End Try
            SameFormulafileDir = False
        End If

        Dim sCurDir As String = CurDir()
        Dim Result As Integer = 0

        ' A log left by an earlier failed run would mark this run as failed too.
        If System.IO.File.Exists(WorkingDirectory & "swc_err.log") Then
            System.IO.File.Delete(WorkingDirectory & "swc_err.log")
        End If

        'change directory to the working directory
        System.IO.Directory.SetCurrentDirectory(WorkingDirectory)

        'Execute sxascii
        Try
            Dim p As Process
            ' The switches are joined to the names with no space, and each argument is quoted so
            ' that a name with spaces stays whole. For example, in.txt, out.txt and f.frm give
            ' "/in1in.txt" "/out1out.txt" "f.frm".
            p = Process.Start("sxascii.exe", """/in1" & System.IO.Path.GetFileName(Inputfile) & """ ""/out1" & System.IO.Path.GetFileName(Outputfile) & """ """ & System.IO.Path.GetFileName(Formulafile) & """")
            p.WaitForExit()
            p.Close()
            ' sxascii.exe is judged by the same swc_err.log check as the transfer tool. A failure
            ' still removes the copies and restores the current directory below.
            If System.IO.File.Exists(Utilities_LIB.CheckSlash_FUNC(CurDir()) & "swc_err.log") Then
                Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, "Error Executing swc_bat.exe")
                Result = 1
            End If
        Catch ex As Exception
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, ex.Message.ToString)
            Result = 1
        End Try

        'Delete Input file and formula file from working directory
        If SameInputDir = False Then
            Try
                ' Bare names resolve against the working folder here, so only the copies are
                ' removed, never the caller's originals.
                System.IO.File.Delete(System.IO.Path.GetFileName(Inputfile))
            Catch
            End Try
        End If
        If SameFormulafileDir = False Then
            Try
                System.IO.File.Delete(System.IO.Path.GetFileName(Formulafile))
            Catch
            End Try
        End If
        If SameOutputDir = False Then
            Try
                If System.IO.File.Exists(ini_outputfile) Then System.IO.File.Delete(ini_outputfile)
                ' Moves the tool's output from the working folder to the full path resolved before
                ' the directory change.
                System.IO.File.Copy(Utilities_LIB.CheckSlash_FUNC(CurDir()) & System.IO.Path.GetFileName(Outputfile), ini_outputfile)
                System.IO.File.Delete(Utilities_LIB.CheckSlash_FUNC(CurDir()) & System.IO.Path.GetFileName(Outputfile))

            Catch ex As Exception
                Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, ex.Message.ToString)
                Result = 1
            End Try
        End If

        System.IO.Directory.SetCurrentDirectory(sCurDir)

        Return Result
    End Function
End Class
