''' <summary>
''' Writes a fixed text listing, Swc_VOR.dat, into a working directory that Utilities_LIB checks and
''' returns. GenerateSwcVor_FUNC follows one linear path: check the directory, delete any earlier
''' Swc_VOR.dat, open file number 1 in append mode, print every line in order, close it, then remove
''' a leftover SxCOM_LIB.err. Apart from the directory, no input affects the output, so every
''' successful call writes the same content. Failures in deleting the old file, opening it or
''' writing it are passed as exception messages to Utilities_LIB.GenerateErrorFile_FUNC and become
''' the return code 1, while a completed listing returns 0.
''' </summary>
Friend Class GenerateSwcVor_LIB

    ''' <summary>
    ''' Returns 0 on success and 1 when deleting the old file or writing the new one fails. When the
    ''' directory check yields Nothing, nothing is written and 1 is returned.
    ''' </summary>
    Friend Shared Function GenerateSwcVor_FUNC(ByVal WorkingDirectory As String) As Integer

        ' The check runs before any file access, so when it fails no file is deleted, created or
        ' reported through the error file. If the check returns a String, = Nothing is also true
        ' for an empty string, so "" takes this branch as well.
        If Utilities_LIB.VerifyWorkingDirectory_FUNC(WorkingDirectory) = Nothing Then
            Return (1)
        End If

        ' From here on the path is the value the check returns, not the caller's text. Each file
        ' name below is joined to it with plain &, so the returned string must already end in a
        ' path separator; otherwise, for C:\Work, the output would be C:\WorkSwc_VOR.dat beside
        ' the folder instead of inside it.
        WorkingDirectory = Utilities_LIB.VerifyWorkingDirectory_FUNC(WorkingDirectory)

        ' The old file is removed first because the open below uses OpenMode.Append; without this
        ' delete, a second call would add another full copy of the listing after the first one.
        If System.IO.File.Exists(WorkingDirectory & "Swc_VOR.dat") = True Then
            Try
                System.IO.File.Delete(WorkingDirectory & "Swc_VOR.dat")
            Catch ex As Exception
                ' If the old file cannot be deleted, for instance because it is locked or
                ' read-only, the message goes to the error file and 1 is returned before anything
                ' is opened, so the old Swc_VOR.dat stays exactly as it was.
                Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, ex.Message.ToString)
                Return (1)
            End Try
        End If

        ' One Try covers the open, every PrintLine and the close; an exception at any of them
        ' skips the remaining lines and the SxCOM_LIB.err cleanup and jumps straight to the outer
        ' Catch.
        Try
            ' File number 1 is fixed rather than taken from FreeFile. If that number is already
            ' open in this program, FileOpen throws, and the outer Catch closes it, reports it and
            ' returns 1.
            FileOpen(1, WorkingDirectory & "Swc_VOR.dat", OpenMode.Append, OpenAccess.ReadWrite, OpenShare.Shared)

            PrintLine(1, "/*   *** SWC_VOR.dat ***")
            PrintLine(1, "/*")
            PrintLine(1, "/* ##### BACKUP DATA")
            PrintLine(1, "/*")
            ' In the backup block the eight N entries come first, then the H entries, and each
            ' line's bracketed token repeats the letter and name that follow S. Padding shrinks as
            ' the name grows so that the token starts at the thirteenth character: four for S N
            ' plus four for INIT plus four spaces, or four plus three for UHR plus five spaces.
            PrintLine(1, "S N INIT    [N INIT]       /*")
            PrintLine(1, "S N PROG    [N PROG]       /* Program Version")
            PrintLine(1, "S N TIME    [N TIME]       /* Timer for HDLC-Protokoll")
            PrintLine(1, "S N WARE    [N WARE]       /* Reference list")
            PrintLine(1, "S N UHR     [N UHR]        /*")
            PrintLine(1, "S N PLJA    [N PLJA]       /*")
            PrintLine(1, "S N PLJE    [N PLJE]       /*")
            PrintLine(1, "S N EDVS    [N EDVS]       /* HDLC Statistics")
            PrintLine(1, "/*")
            PrintLine(1, "S H MPST    [H MPST]       /* Menu Adaptation")
            PrintLine(1, "S H KNST    [H KNST]       /* Customer data was KUST")
            PrintLine(1, "S H KNUD    [H KNUD]       /* Customer Points Table")
            PrintLine(1, "/*")
            PrintLine(1, "S H HKST    [H HKST]       /* Data of Origin")
            PrintLine(1, "/*")
            PrintLine(1, "S H AKST    [H AKST]       /* Special offer data Happy Hour")
            PrintLine(1, "S H DVST    [H DVST]       /* FTP user data")
            PrintLine(1, "S H ESST    [H ESST]       /* Label format to PLU allocation")
            PrintLine(1, "S H MDST    [H MDST]       /* Media allocation to PLU")
            PrintLine(1, "S H STST    [H STST]       /* Static Text")
            PrintLine(1, "S H LZST    [H LZST]       /* Report Clearing Counter")
            PrintLine(1, "/*")
            PrintLine(1, "S H ABST    [H ABST]       /* Department Data")
            PrintLine(1, "S H ATST    [H ATST]       /* General Texts")
            PrintLine(1, "S H BEST    [H BEST]       /* Vendor Data")
            PrintLine(1, "S H COST    [H COST]       /* Code Structures")
            PrintLine(1, "S H EAST    [H EAST]       /* Label Control file")
            PrintLine(1, "S H ETST    [H ETST]       /* Label Format file")
            PrintLine(1, "S H FEST    [H FEST]       /* Frequency Data")
            PrintLine(1, "S H FOST    [H FOST]       /* Label Format file")
            PrintLine(1, "S H FWST    [H FWST]       /* Foreign Currency")
            PrintLine(1, "S H FUCO    [H FUCO]       /* Hotshot Keys SW")
            PrintLine(1, "S H FUCU    [H FUCU]       /* Hotshot Keys CE")
            PrintLine(1, "S H FUCN    [H FUCN]       /* Hotshot Keys SW version 7+ / SC")
            PrintLine(1, "S H FTST    [H FTST]       /* Format Stings")
            PrintLine(1, "S H FUGL    [H FUGL]       /* Global Keyboard Keys")
            PrintLine(1, "S H HAST    [H HAST]       /* Main Department Data")
            PrintLine(1, "S H HWST    [H HWST]       /* Main Product Group Data")
            PrintLine(1, "S H KASF    [H KASF]       /* PLU Data - Scanning Graduated")
            PrintLine(1, "S H KAST    [H KAST]       /* PLU Data - Scanning Normal")
            PrintLine(1, "S H KATA    [H KATA]       /* Keyboard Layouts")
            PrintLine(1, "S H KFGL    [H KFGL]       /* Database Configuration")
            PrintLine(1, "S H KFLO    [H KFLO]       /* Configuration")
            PrintLine(1, "S H LDVT    [H LDVT]       /* BSD files")
            PrintLine(1, "S H INBE    [H INBE]       /* Database Configuration Fast")
            PrintLine(1, "S H KONF    [H KONF]       /* Configuration Fast")
            PrintLine(1, "S H KFGB    [H KFGB]       /* Database Configuration Bin file")
            PrintLine(1, "S H KFLB    [H KFLB]       /* Configuration Bin File")
            PrintLine(1, "S H KFST    [H KFST]       /* Head / Bottom Texts")
            PrintLine(1, "S H KFTF    [H KFTF]       /* Keyboard 5,3,1,2")
            PrintLine(1, "S H KUST    [H KUST]       /* Customer Data")
            PrintLine(1, "S H LAST    [H LAST]       /* Scroll Messages")
            PrintLine(1, "S H LOGB    [H LOGB]       /* Service Log")
            PrintLine(1, "S H LOST    [H LOST]       /* Logos")
            PrintLine(1, "S H LWST    [H LWST]       /* Domestic Currency")
            PrintLine(1, "S H MAST    [H MAST]       /* Function Keys")
            PrintLine(1, "S H MWST    [H MWST]       /* VAT")
            PrintLine(1, "S H NFST    [H NFST]       /* Nutrient Templates")
            PrintLine(1, "S H NTST    [H NTST]       /* Nutrient Texts")
            PrintLine(1, "S H PLSN    [H PLSN]       /* Nutrient Data")
            PrintLine(1, "S H PLSF    [H PLSF]       /* PLU - Graduated")
            PrintLine(1, "S H PLST    [H PLST]       /* PLU - Normal")
            PrintLine(1, "S H PLSO    [H PLSO]       /* PLU - Assortments")
            PrintLine(1, "S H REST    [H REST]       /* Label Format file")
            PrintLine(1, "S H SCST    [H SCST]       /* Scancode Data")
            PrintLine(1, "S H TARA    [H TARA]       /* Tares")
            PrintLine(1, "S H TREU    [H TREU]       /* Fidelity Points")
            PrintLine(1, "S H TRST    [H TRST]       /* Special Price Time Periods")
            PrintLine(1, "S H VAST    [H VAST]       /* Reports Menu for SC")
            PrintLine(1, "S H WGST    [H WGST]       /* Product Groups")
            PrintLine(1, "S H ZAHL    [H ZAHL]       /* Disbursement types")
            PrintLine(1, "S H ZAST    [H ZAST]       /* Markup / Deduction Data")
            PrintLine(1, "S H BIST    [H BIST]       /* Vendor Identification")
            PrintLine(1, "S H DEVT    [H DEVT]       /* Device Passport")
            PrintLine(1, "S H FUGU    [H FUGU]       /* Global Keyboard Functions")
            PrintLine(1, "S H HSST    [H HSST]       /* Scanning Data of Origin")
            PrintLine(1, "S H MASU    [H MASU]       /* Function Menu")
            PrintLine(1, "S H OBST    [H OBST]       /* Object Base")
            PrintLine(1, "S H RPTT    [H RPTT]       /* Tops and Flops for Touch Keyboards")
            PrintLine(1, "S H SBST    [H SBST]       /* Standard Order New")
            PrintLine(1, "S H UDCT    [H UDCT]       /* Self Designed Characters")
            PrintLine(1, "S H VPST    [H VPST]       /* Package Data")
            PrintLine(1, "S H VZST    [H VZST]       /* Video VZST")
            PrintLine(1, "S H VWST    [H VWST]       /* VWST")

            ' The database, device and master data sections use S as the second field, and every
            ' name in them also appears among the H lines of the backup block. Here the padding is
            ' one space shorter, so the bracketed token starts at the twelfth character, for
            ' example S S plus KFGL plus three spaces.
            PrintLine(1, "/*")
            PrintLine(1, "/* ##### DATABASE CONFIGURATION")
            PrintLine(1, "/*")
            PrintLine(1, "S S KFGL   [S KFGL]       /* Database Configuration")
            PrintLine(1, "S S INBE   [S INBE]       /* Database Configuration Fast")
            PrintLine(1, "S S KFGB   [S KFGB]       /* Database Configuration Bin file")
            PrintLine(1, "/*")
            PrintLine(1, "/* ##### DEVICE CONFIGURATION")
            PrintLine(1, "/*")
            PrintLine(1, "S S KFLO   [S KFLO]       /* Configuration")
            PrintLine(1, "S S KFTF   [S KFTF]       /* Keyboard 5,3,1,2")
            PrintLine(1, "S S KONF   [S KONF]       /* Configuration Fast")
            PrintLine(1, "S S KFLB   [S KFLB]       /* Configuration Bin file")
            PrintLine(1, "/*")
            PrintLine(1, "/* ##### MASTER DATA")
            PrintLine(1, "/*")
            PrintLine(1, "S S MPST   [S MPST]       /* Menu Adaptation")
            PrintLine(1, "S S KNST   [S KNST]       /* Customer data was KUST")
            PrintLine(1, "S S KNUD   [S KNUD]       /* Customer Points Table")
            PrintLine(1, "/*")
            PrintLine(1, "S S HKST   [S HKST]       /* Data of Origin")
            PrintLine(1, "/*")
            PrintLine(1, "S S AKST   [S AKST]       /* Special offer data Happy Hour")
            PrintLine(1, "S S DVST   [S DVST]       /* FTP user data")
            PrintLine(1, "S S ESST   [S ESST]       /* Label format to PLU allocation")
            PrintLine(1, "S S LZST   [S LZST]       /* Report Clearing Counter")
            PrintLine(1, "S S MDST   [S MDST]       /* Media allocation to PLU")
            PrintLine(1, "S S STST   [S STST]       /* Static Text")
            PrintLine(1, "/*")
            PrintLine(1, "S S ABST   [S ABST]       /* Department Data")
            PrintLine(1, "S S ATST   [S ATST]       /* General Texts")
            PrintLine(1, "S S BEST   [S BEST]       /* Vendor Data")
            PrintLine(1, "S S COST   [S COST]       /* Code Structures")
            PrintLine(1, "S S EAST   [S EAST]       /* Label Control Data")
            PrintLine(1, "S S ETST   [S ETST]       /* Label Format Data")
            PrintLine(1, "S S FEST   [S FEST]       /* Frequency Data")
            PrintLine(1, "S S FOST   [S FOST]       /* Label Format Data")
            PrintLine(1, "S S FUCO   [S FUCO]       /* Hotshot Keys SC")
            PrintLine(1, "S S FUCU   [S FUCU]       /* Hotshot Keys SC")
            PrintLine(1, "S S FUCN   [S FUCN]       /* Hotshot Keys SW version 7+ / SC")
            PrintLine(1, "S S FUGL   [S FUGL]       /* Global Keyboard keys")
            PrintLine(1, "S S FWST   [S FWST]       /* Foreign Currency")
            PrintLine(1, "S S FTST   [S FTST]       /* Format Strings")
            PrintLine(1, "S S HAST   [S HAST]       /* Main Department Data")
            PrintLine(1, "S S HWST   [S HWST]       /* Main Product Group Data")
            PrintLine(1, "S S KASF   [S KASF]       /* PLU Data - Scanning")
            PrintLine(1, "S S KAST   [S KAST]       /* PLU Data - Scanning Graduated")
            PrintLine(1, "S S KFST   [S KFST]       /* Head Bottom Texts")
            PrintLine(1, "S S KUST   [S KUST]       /* Customer Data")
            PrintLine(1, "S S LAST   [S LAST]       /* Scroll Messages")
            PrintLine(1, "S S LOST   [S LOST]       /* Logos")
            PrintLine(1, "S S LDVT   [S LDVT]       /* BSD Files")
            PrintLine(1, "S S LWST   [S LWST]       /* Domestic Currency")
            PrintLine(1, "S S MAST   [S MAST]       /* Function Keys")
            PrintLine(1, "S S MWST   [S MWST]       /* VAT Data")
            PrintLine(1, "S S NFST   [S NFST]       /* Nutrient Template")
            PrintLine(1, "S S NTST   [S NTST]       /* Nutrient Texts")
            PrintLine(1, "S S PLSN   [S PLSN]       /* Nutrient Data")
            PrintLine(1, "S S PLST   [S PLST]       /* PLU Data - Normal")
            PrintLine(1, "S S PLSO   [S PLSO]       /* PLU Data - Assortments")
            PrintLine(1, "S S PLSF   [S PLSF]       /* PLU Data - Graduated")
            PrintLine(1, "S S REST   [S REST]       /* Label Format Data")
            PrintLine(1, "S S SCST   [S SCST]       /* Scancode Data")
            PrintLine(1, "S S TARA   [S TARA]       /* Tares")
            PrintLine(1, "S S TREU   [S TREU]       /* Fidelity points")
            PrintLine(1, "S S TRST   [S TRST]       /* Special Price Time Periods")
            PrintLine(1, "S S VAST   [S VAST]       /* Reports Menu SC")
            PrintLine(1, "S S WGST   [S WGST]       /* Product Groups")
            PrintLine(1, "S S ZAHL   [S ZAHL]       /* Disbursement Types")
            PrintLine(1, "S S ZAST   [S ZAST]       /* Markup / Deduction Data")
            PrintLine(1, "S S BIST   [S BIST]       /* Vendor Identification")
            PrintLine(1, "S S DEVT   [S DEVT]       /* Device Passport")
            PrintLine(1, "S S FUGU   [S FUGU]       /* Global Keyboard Functions")
            PrintLine(1, "S S HSST   [S HSST]       /* Scanning Data of Origin")
            PrintLine(1, "S S MASU   [S MASU]       /* Function Menu")
            PrintLine(1, "S S OBST   [S OBST]       /* Object Base")
            PrintLine(1, "S S RPTT   [S RPTT]       /* Tops and Flops for Touch Keyboards")
            PrintLine(1, "S S SBST   [S SBST]       /* Standard Order New")
            PrintLine(1, "S S UDCT   [S UDCT]       /* Self Designed Characters")
            PrintLine(1, "S S VPST   [S VPST]       /* Package Data")
            PrintLine(1, "S S VZST   [S VZST]       /* Video VZST")
            PrintLine(1, "S S VWST   [S VWST]       /* VWST")
            PrintLine(1, "/*")
            PrintLine(1, "/* ##### MESSAGES")
            PrintLine(1, "/*")
            ' The message entries reuse the eight N names from the top of the backup block, with
            ' wider padding between the token and the trailing text.
            PrintLine(1, "S N INIT    [N INIT]             /* Test-Nachricht")
            PrintLine(1, "S N PROG    [N PROG]             /* Ger„te Programmstand anfordern")
            ' Character code &H81 is inserted with ChrW inside the text instead of being typed
            ' literally. The pieces joined by & form a single output line, and any change to that
            ' code changes the characters written to the file.
            PrintLine(1, "S N TIME    [N TIME]             /* Timer f" & ChrW(&H81) & "r HDLC-Protokoll und Men" & ChrW(&H81))
            PrintLine(1, "S N WARE    [N WARE]             /* Wagenrefernzliste anfordern")
            PrintLine(1, "S N UHR     [N UHR]              /* Systemzeit " & ChrW(&H81) & "bertragen */")
            PrintLine(1, "S N PLJA    [N PLJA]             /* Preisaenderungsjournal abschalten")
            PrintLine(1, "S N PLJE    [N PLJE]             /* Preisaenderungsjournal einschalten")
            PrintLine(1, "S N EDVS    [N EDVS]             /* HDLC Statistik der Waage rev. 3.19")
            PrintLine(1, "/*")
            PrintLine(1, "/* ##### DIAGNOSTIC DATA")
            PrintLine(1, "/*")
            ' Each diagnostic name appears twice: once as a plain entry with an [H ...] token, and
            ' once as an entry whose name ends in X with an [HX ...] token.
            PrintLine(1, "S H DIAG    [H DIAG]             /* Diagnosedaten der Waage rev. 4.40")
            PrintLine(1, "S H DIAGX   [HX DIAG]            /* Diagnosedaten der Waage rev. 4.40")
            PrintLine(1, "S H TABS    [H TABS]             /* Tabellenstatus der Waage rev. 4.60")
            PrintLine(1, "S H TABSX   [HX TABS]            /* Tabellenstatus der Waage rev. 4.60")
            PrintLine(1, "/*")
            PrintLine(1, "/* ##### PARAMETERS")
            PrintLine(1, "/*")
            ' These two entries use N, like the message block. The shorter padding after FILTER
            ' keeps its token in the same column as the token after PARA.
            PrintLine(1, "S N PARA    [N PARA]             /* Parameterstruktur")
            PrintLine(1, "S N FILTER  [N FILTER]           /* Datenfilter")
            PrintLine(1, "/*")
            PrintLine(1, "/* ##### TICKET DATA")
            PrintLine(1, "/*")
            ' From the ticket data section onward, entries carry two tokens: a [U ...] token
            ' followed by an [H ...] or [HX ...] token.
            PrintLine(1, "S H BOKA    [U BOKA] [H BOKA]    /* Bondaten")
            PrintLine(1, "S H BOKS    [U BOKA] [H BOKS]    /* Bondaten ohne Feldbeschreibung rev. 3.40")
            PrintLine(1, "/*")
            PrintLine(1, "/* ##### TICKET DATA (DELETE)")
            PrintLine(1, "/*")
            ' The delete variants add X to the entry name and use HX in the second token, while
            ' the U token stays the same as in the matching plain entry.
            PrintLine(1, "S H BOKAX   [U BOKA] [HX BOKA]   /* Bondaten")
            PrintLine(1, "S H BOKSX   [U BOKA] [HX BOKS]   /* Bondaten ohne Feldbeschreibung rev. 3.40")
            PrintLine(1, "/*")
            PrintLine(1, "/* ##### LOG BOOK")
            PrintLine(1, "/*")
            ' LOGB also appears as a plain H entry in the backup block; here the same name carries
            ' a U LOGB token in front of its H token.
            PrintLine(1, "S H LOGB    [U LOGB] [H LOGB]        /* Logbuch der Waage rev. 3.19")
            PrintLine(1, "/*")
            PrintLine(1, "/* ##### SALES DATA")
            PrintLine(1, "/*")
            PrintLine(1, "S H ABUM    [U ABUM] [H ABUM]        /* Abt.-Umsatz")
            PrintLine(1, "S H BEUM    [U BEUM] [H BEUM]        /* Bediener-Umsatz")
            PrintLine(1, "S H EAUM    [U EAUM] [H EAUM]        /* PLU-Umsatz Kassenartikel rev. 7.00")
            PrintLine(1, "S H FBUM    [U FBUM] [H FBUM]        /* Frequenzbericht-Umsatz")
            ' FBUM2 pairs a U token of its own with the same H token as FBUM, and the two brackets
            ' touch with no space between them. The delete entry FBUMX2 keeps the same layout.
            PrintLine(1, "S H FBUM2   [U FBUM2][H FBUM]        /* Frequenzbericht-Umsatz Periode 2")
            PrintLine(1, "S H GTOT    [U GTOT] [H GTOT]        /* Grand Total Umsatz")
            PrintLine(1, "S H HAUM    [U HAUM] [H HAUM]        /* Haupt.-Abt.-Umsatz")
            PrintLine(1, "S H HWUM    [U HWUM] [H HWUM]        /* HWG-Umsatz")
            PrintLine(1, "S H KAUM    [U KAUM] [H KAUM]        /* Kassierer-Umsatz")
            PrintLine(1, "S H KSUM    [U KSUM] [H KSUM]        /* Kassen-Umsatz")
            PrintLine(1, "S H MWUM    [U MWUM] [H MWUM]        /* Mehrwertst.-Umsatz")
            PrintLine(1, "S H PLUM    [U PLUM] [H PLUM]        /* PLU-Umsatz")
            PrintLine(1, "S H TRAI    [U TRAI] [H TRAI]        /* Trainings-Umsatz")
            PrintLine(1, "S H WGUM    [U WGUM] [H WGUM]        /* WG-Umsatz")
            PrintLine(1, "S H ZEST    [U ZEST] [H ZEST]        /* Zeiterfassung rev. 3.55")
            PrintLine(1, "/*")
            PrintLine(1, "/* ##### SALES DATA (DELETE)")
            PrintLine(1, "/*")
            PrintLine(1, "S H ABUMX   [U ABUM] [HX ABUM]       /* Abt.-Umsatz")
            PrintLine(1, "S H BEUMX   [U BEUM] [HX BEUM]       /* Bediener-Umsatz")
            PrintLine(1, "S H EAUMX   [U EAUM] [HX EAUM]       /* PLU-Umsatz Kassenartikel rev. 7.00")
            PrintLine(1, "S H FBUMX   [U FBUM] [HX FBUM]       /* Frequenzbericht-Umsatz")
            PrintLine(1, "S H FBUMX2  [U FBUM2][HX FBUM]       /* Frequenzbericht-Umsatz Periode 2")
            PrintLine(1, "S H GTOTX   [U GTOT] [HX GTOT]       /* Grand Total Umsatz")
            PrintLine(1, "S H HAUMX   [U HAUM] [HX HAUM]       /* Haupt.-Abt.-Umsatz")
            PrintLine(1, "S H HWUMX   [U HWUM] [HX HWUM]       /* HWG-Umsatz")
            PrintLine(1, "S H KAUMX   [U KAUM] [HX KAUM]       /* Kassierer-Umsatz")
            PrintLine(1, "S H KSUMX   [U KSUM] [HX KSUM]       /* Kassen-Umsatz")
            PrintLine(1, "S H MWUMX   [U MWUM] [HX MWUM]       /* Mehrwertst.-Umsatz")
            PrintLine(1, "S H PLUMX   [U PLUM] [HX PLUM]       /* PLU-Umsatz")
            PrintLine(1, "S H TRAIX   [U TRAI] [HX TRAI]       /* Trainings-Umsatz")
            PrintLine(1, "S H WGUMX   [U WGUM] [HX WGUM]       /* WG-Umsatz")
            PrintLine(1, "S H ZESTX   [U ZEST] [HX ZEST]       /* Zeiterfassung rev. 3.55")
            PrintLine(1, "/*")

            ' Closing here writes out the text and frees file number 1 before the error-file
            ' cleanup below, which may call GenerateErrorFile_FUNC.
            FileClose(1)

            ' Only a run that wrote and closed the whole listing reaches this point, so any
            ' SxCOM_LIB.err already in the directory is removed once the output has succeeded.
            If System.IO.File.Exists(WorkingDirectory & "SxCOM_LIB.err") = True Then
                Try
                    System.IO.File.Delete(WorkingDirectory & "SxCOM_LIB.err")
                Catch ex As Exception
                    ' A failed delete here is reported but does not change the result. The
                    ' function still returns 0 because Swc_VOR.dat is already complete and closed.
                    Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, ex.Message.ToString)
                End Try
            End If

            Return (0)

        Catch ex As Exception
            ' Any failure while opening or writing ends here. File number 1 is closed, so that the
            ' error file (which uses it too) and later calls can open it. Lines already written
            ' stay in Swc_VOR.dat, and the next call deletes that file before writing again.
            FileClose(1)
            ' Only the exception message text is passed on. The return value 1 is the same as for
            ' the other failures, so the code alone does not tell a caller which step failed.
            Utilities_LIB.GenerateErrorFile_FUNC(WorkingDirectory, ex.Message.ToString)
            Return (1)
        End Try

    End Function

End Class
