''' <summary>
''' Builds per-area CSV files of licensed amateur call signs from the FCC bulk license data, after
''' optionally downloading and unzipping it. Main reads HD.dat and AM.dat into parallel arrays keyed
''' by column 1, and joins ZIP_COORD.csv with ZIP_COUNTY.csv into zip, latitude, longitude and
''' county arrays. It then streams EN.dat and keeps each row whose call sign starts with the chosen
''' prefix and whose first matching HD entry has status "A". Each kept row is joined with its zip
''' coordinates, county and AM class, and stored in that prefix's arrays. Finally, every stored call
''' is written to one of ten files per prefix, chosen by the digits the call contains.
''' </summary>
Module Module1

    Sub Main()
        Console.WriteLine("AMATEUR RADIO FCC CALL SIGN DATABASE PARSING PROGRAM")
        Console.WriteLine("(C)2022 Jane Sample N0CALL jsample@radio.example")
        Console.WriteLine("")
        Console.WriteLine("Please Read: ")
        Console.WriteLine("This program creates 40 .csv files from data in the FCC Amateur Radio database.")
        Console.WriteLine("10 files per call sign prefix: A, K, N, W.")
        Console.WriteLine("Each call sign prefix is separated into different files by the numeric call area 0-9")
        Console.WriteLine("This makes it faster to perform a data query using these files.")
        Console.WriteLine("")
        Console.WriteLine("This program will download FCC files from:")
        Console.WriteLine("https://data.fcc.gov/download/pub/uls/complete/l_amat.zip")
        Console.WriteLine("")
        Console.WriteLine("The program must be run SEPARATELY for each call prefix: A, K, N, W.")
        Console.WriteLine("Only DOWNLOAD and UNZIP the FCC file ONCE per set of files generated, otherwise you will waste your time!")
        Console.WriteLine("")
        Console.WriteLine("This program must be in the same directory as the ZIP_COUNTY.csv and ZIP_COORD.csv files...")
        Console.WriteLine("These files are used to add GPS coordinates and County by call sign zip code.")
        Console.WriteLine("")
        ' Counters are Long, and each array below is filled from index 1, because every reader
        ' increments its counter before storing. Slot 0 is never written.
        Dim i As Long
        Dim ACount As Long
        Dim KCount As Long
        Dim NCount As Long
        Dim WCount As Long
        Dim Calls_Count As Long
        Dim line As String
        Dim lineCount As Long

        ' The zip lookup tables have 100,001 slots, so ZIP_COORD.csv can fill at most 100,000 rows
        ' before an index throws. ZCounty(i) belongs to ZCode(i).
        Dim ZCode(100000) As String
        Dim ZLat(100000) As String
        Dim ZLong(100000) As String
        Dim ZCounty(100000) As String
        ' These are parallel per-prefix result arrays sharing the index ACount: call, name,
        ' address, class, latitude, longitude and county. More than 500,000 kept A calls would
        ' throw IndexOutOfRangeException.
        Dim ACall(500000) As String
        Dim AName(500000) As String
        Dim AAdd(500000) As String
        Dim AClass(500000) As String
        Dim ALat(500000) As String
        Dim ALon(500000) As String
        Dim ALC(500000) As String
        ' The K arrays are twice the size of the A, N and W arrays, allowing up to 1,000,000 kept
        ' K calls.
        Dim KCall(1000000) As String
        Dim KName(1000000) As String
        Dim KAdd(1000000) As String
        Dim KClass(1000000) As String
        Dim KLat(1000000) As String
        Dim KLon(1000000) As String
        Dim KLC(1000000) As String
        Dim NCall(500000) As String
        Dim NName(500000) As String
        Dim NAdd(500000) As String
        Dim NClass(500000) As String
        Dim NLat(500000) As String
        Dim NLon(500000) As String
        Dim NLC(500000) As String
        Dim WCall(500000) As String
        Dim WName(500000) As String
        Dim WAdd(500000) As String
        Dim WClass(500000) As String
        Dim WLat(500000) As String
        Dim WLon(500000) As String
        Dim WLC(500000) As String
        ' Active and ActiveC hold HD.dat columns 1 and 5, and ClassH and ClassC hold AM.dat
        ' columns 1 and 5, all aligned by file row number. The readers stop at 1,800,000 rows,
        ' within the 2,000,001 slots.
        Dim Active(2000000) As String
        Dim ActiveC(2000000) As String
        Dim ClassC(2000000) As String
        Dim ClassH(2000000) As String

        Console.WriteLine("")
        Console.WriteLine("File Date Status (for information only):")
        ' windowStart is the first Active and ClassH index searched for the current EN.dat row. It
        ' slides forward as EN.dat is read, so that later rows skip the earliest entries.
        Dim windowStart As Long
        Dim zipIndex As Long
        Dim classIndex As Long
        Dim bdate As DateTime

        ' These checks only report file creation times, not modification times, and never stop the
        ' run. A missing zip or EN.dat prints nothing at all.
        If System.IO.File.Exists(AppDomain.CurrentDomain.BaseDirectory & "l_amat.zip") = True Then
            bdate = System.IO.File.GetCreationTime(AppDomain.CurrentDomain.BaseDirectory & "l_amat.zip")
            Console.Write("FCC DATABASE Zip FILE l_amat.zip DATE/TIME: ")
            Console.WriteLine(bdate)
        End If

        If System.IO.File.Exists(AppDomain.CurrentDomain.BaseDirectory & "EN.dat") = True Then
            bdate = System.IO.File.GetCreationTime(AppDomain.CurrentDomain.BaseDirectory & "EN.dat")
            Console.Write("FCC DATABASE Unzip FILE ED.dat DATE/TIME: ")
            Console.WriteLine(bdate)
        End If

        If System.IO.File.Exists(AppDomain.CurrentDomain.BaseDirectory & "ZIP_COUNTY.csv") = True Then
            bdate = System.IO.File.GetCreationTime(AppDomain.CurrentDomain.BaseDirectory & "ZIP_COUNTY.csv")
            Console.Write("Zip Code data file ZIP_COUNTY.csv DATE/TIME: ")
            Console.WriteLine(bdate)
        Else
            Console.WriteLine("Zip Code data file ZIP_COUNTY.csv DOES NOT EXIST")
        End If

        If System.IO.File.Exists(AppDomain.CurrentDomain.BaseDirectory & "ZIP_COORD.csv") = True Then
            bdate = System.IO.File.GetCreationTime(AppDomain.CurrentDomain.BaseDirectory & "ZIP_COORD.csv")
            Console.Write("Zip Code GPS Coord file ZIP_COORD.csv DATE/TIME: ")
            Console.WriteLine(bdate)
        Else
            Console.WriteLine("Zip Code coordinate file ZIP_COORD.csv DOES NOT EXIST")
        End If

        ' Only the area-0 output file of each prefix is checked, as a sign that the prefix has
        ' been generated before.
        If System.IO.File.Exists(AppDomain.CurrentDomain.BaseDirectory & "FCCDATABASEA0.csv") = True Then
            bdate = System.IO.File.GetCreationTime(AppDomain.CurrentDomain.BaseDirectory & "FCCDATABASEA0.csv")
            Console.Write("Parsed file FCCDATABASEA0.csv FILE DATE/TIME: ")
            Console.WriteLine(bdate)
        Else
            Console.WriteLine("Parsed file FCCDATABASEA0.csv DOES NOT EXIST")
        End If

        If System.IO.File.Exists(AppDomain.CurrentDomain.BaseDirectory & "FCCDATABASEK0.csv") = True Then
            bdate = System.IO.File.GetCreationTime(AppDomain.CurrentDomain.BaseDirectory & "FCCDATABASEK0.csv")
            Console.Write("Parsed file FCCDATABASEK0.csv FILE DATE/TIME: ")
            Console.WriteLine(bdate)
        Else
            Console.WriteLine("Parsed file FCCDATABASEK0.csv DOES NOT EXIST")
        End If

        If System.IO.File.Exists(AppDomain.CurrentDomain.BaseDirectory & "FCCDATABASEN0.csv") = True Then
            bdate = System.IO.File.GetCreationTime(AppDomain.CurrentDomain.BaseDirectory & "FCCDATABASEN0.csv")
            Console.Write("Parsed file FCCDATABASEN0.csv FILE DATE/TIME: ")
            Console.WriteLine(bdate)
        Else
            Console.WriteLine("Parsed file FCCDATABASEN0.csv DOES NOT EXIST")
        End If

        If System.IO.File.Exists(AppDomain.CurrentDomain.BaseDirectory & "FCCDATABASEW0.csv") = True Then
            bdate = System.IO.File.GetCreationTime(AppDomain.CurrentDomain.BaseDirectory & "FCCDATABASEW0.csv")
            Console.Write("Parsed file FCCDATABASEW0.csv FILE DATE/TIME: ")
            Console.WriteLine(bdate)
        Else
            Console.WriteLine("Parsed file FCCDATABASEW0.csv DOES NOT EXIST")
        End If

        Console.WriteLine("")
        Console.WriteLine("")
        Console.Write("Download files from FCC website now? (Y/N):")
        Dim ldata As String = Console.ReadLine()
        ' Only "y" or "Y" downloads. Any other answer keeps whatever l_amat.zip is already beside
        ' the program.
        If ldata.ToUpper = "Y" Then
            If System.IO.File.Exists(AppDomain.CurrentDomain.BaseDirectory & "l_amat.zip") Then
                System.IO.File.Delete(AppDomain.CurrentDomain.BaseDirectory & "l_amat.zip")
                Console.WriteLine(AppDomain.CurrentDomain.BaseDirectory & "l_amat.zipFile Deleted")
            End If
            ' The download address is read from the FCCURL application setting, not from the text
            ' printed above. The old zip is deleted first, so a failed download leaves no zip
            ' behind.
            Dim FCCURL As String = System.Configuration.ConfigurationManager.AppSettings("FCCURL")
            Console.WriteLine("Downloading from " & FCCURL)
            Console.WriteLine("This is a BIG file - it might take several minutes")
            My.Computer.Network.DownloadFile(FCCURL,
                                        System.AppDomain.CurrentDomain.BaseDirectory & "l_amat.zip")
            Console.WriteLine("Download from FCC website complete")
        Else
            Console.WriteLine("Note: This program must be run from same directory as files extracted from FCC .zip")
        End If

        Console.WriteLine("")
        Console.WriteLine("")
        Console.Write("Unzip FCC database file now? (Y/N):")
        Dim unzip As String = Console.ReadLine()
        If unzip.ToUpper = "Y" Then
            ' On .NET Framework, ExtractToDirectory fails when a file it would write already
            ' exists, so each listed name is removed first. An archive entry whose name is still
            ' on disk stops the extraction, and the run, at that entry.
            If System.IO.File.Exists(AppDomain.CurrentDomain.BaseDirectory & "AM.dat") Then
                System.IO.File.Delete(AppDomain.CurrentDomain.BaseDirectory & "AM.dat")
                Console.WriteLine(AppDomain.CurrentDomain.BaseDirectory & "AM.datFile Deleted")
            End If
            If System.IO.File.Exists(AppDomain.CurrentDomain.BaseDirectory & "CO.dat") Then
                System.IO.File.Delete(AppDomain.CurrentDomain.BaseDirectory & "CO.dat")
                Console.WriteLine(AppDomain.CurrentDomain.BaseDirectory & "CO.datFile Deleted")
            End If
            If System.IO.File.Exists(AppDomain.CurrentDomain.BaseDirectory & "EN.dat") Then
                System.IO.File.Delete(AppDomain.CurrentDomain.BaseDirectory & "EN.dat")
                Console.WriteLine(AppDomain.CurrentDomain.BaseDirectory & "EN.datFile Deleted")
            End If
            If System.IO.File.Exists(AppDomain.CurrentDomain.BaseDirectory & "counts") Then
                System.IO.File.Delete(AppDomain.CurrentDomain.BaseDirectory & "counts")
                Console.WriteLine(AppDomain.CurrentDomain.BaseDirectory & "countsFile Deleted")
            End If
            If System.IO.File.Exists(AppDomain.CurrentDomain.BaseDirectory & "HD.dat") Then
                System.IO.File.Delete(AppDomain.CurrentDomain.BaseDirectory & "HD.dat")
                Console.WriteLine(AppDomain.CurrentDomain.BaseDirectory & "HD.datFile Deleted")
            End If
            If System.IO.File.Exists(AppDomain.CurrentDomain.BaseDirectory & "HS.dat") Then
                System.IO.File.Delete(AppDomain.CurrentDomain.BaseDirectory & "HS.dat")
                Console.WriteLine(AppDomain.CurrentDomain.BaseDirectory & "HS.datFile Deleted")
            End If
            If System.IO.File.Exists(AppDomain.CurrentDomain.BaseDirectory & "LA.dat") Then
                System.IO.File.Delete(AppDomain.CurrentDomain.BaseDirectory & "LA.dat")
                Console.WriteLine(AppDomain.CurrentDomain.BaseDirectory & "LA.datFile Deleted")
            End If
            Console.WriteLine("Unzipping FCC database file now")
            ' The archive is extracted into the program's own directory, which is where every
            ' later read expects HD.dat, AM.dat and EN.dat.
            System.IO.Compression.ZipFile.ExtractToDirectory(System.AppDomain.CurrentDomain.BaseDirectory & "l_amat.zip",
                                          System.AppDomain.CurrentDomain.BaseDirectory)
            Console.WriteLine("FCC database unzip complete")
        Else
            Console.WriteLine("Note: This program must be run from same directory as files extracted from FCC .zip")
        End If

        Console.WriteLine("")
        Console.WriteLine("")
        Console.WriteLine("This program must be run separately to create each set of files by call prefix.")
        Console.WriteLine("The process to create each set of files is not quick...each might take several minutes.")
        Console.Write("Enter call prefix (first letter) to create that set of files (A/K/N/W):")
        ' The prefix is compared case-sensitively below. "A", "K", "N", "W" and the unprompted
        ' "ALL" select work, while "k" or any other input collects nothing and writes no files.
        Dim CALLSIGN As String = Console.ReadLine()
        Console.WriteLine("License Status HD file")
        Dim fileName As String = AppDomain.CurrentDomain.BaseDirectory & "HD.dat"
        ' HD.dat is pipe-delimited, and every row must have at least 6 fields or parse(5) throws.
        ' Row n of the file lands in slot n.
        Dim sr As System.IO.StreamReader = System.IO.File.OpenText(fileName)
        While sr.Peek <> -1 And Calls_Count < 1800000
            line = sr.ReadLine
            Dim parse As String() = line.Split("|"c)
            Calls_Count += 1
            Active(Calls_Count) = parse(1)
            ActiveC(Calls_Count) = parse(5)
            ' Progress is overwritten in place every 100 rows by moving the cursor back to column
            ' 0 without a newline.
            If Calls_Count Mod 100 = 0 Then
                Console.Write("Active Licenses found: " & Calls_Count.ToString)
                Console.SetCursorPosition(0, Console.CursorTop)
            End If
        End While
        Console.WriteLine("Active Licenses found: " & Calls_Count.ToString)
        sr.Close()
        ' Calls_Count is reused as the row counter for each input file, so it is reset before
        ' every reader.
        Calls_Count = 0
        Console.WriteLine("reading license classes")
        fileName = AppDomain.CurrentDomain.BaseDirectory & "AM.dat"
        Dim sr1 As System.IO.StreamReader = System.IO.File.OpenText(fileName)
        ' AM.dat is stored the same way as HD.dat. ClassH(n) and ClassC(n) come from AM row n,
        ' independent of the HD row order.
        While sr1.Peek <> -1 And Calls_Count < 1800000
            Calls_Count += 1
            line = sr1.ReadLine
            Dim parse As String() = line.Split("|"c)
            ClassH(Calls_Count) = parse(1)
            ClassC(Calls_Count) = parse(5)
            If Calls_Count Mod 100 = 0 Then
                Console.Write("License classes found and matched: " & Calls_Count.ToString)
                Console.SetCursorPosition(0, Console.CursorTop)
            End If
        End While
        sr1.Close()
        Console.WriteLine("License classes found and matched: " & Calls_Count.ToString)
        Calls_Count = 0
        Console.WriteLine("Reading Zips")
        fileName = AppDomain.CurrentDomain.BaseDirectory & "ZIP_COORD.csv"
        Dim sr2 As System.IO.StreamReader = System.IO.File.OpenText(fileName)
        ' ZIP_COORD.csv is comma-split with no quoting: column 0 is the zip, column 1 the latitude
        ' and column 2 the longitude. Values are kept as text and are not trimmed, unlike the
        ' county fields.
        While sr2.Peek <> -1 And Calls_Count < 1800000
            line = sr2.ReadLine
            Calls_Count += 1
            Dim parse As String() = line.Split(","c)
            ZCode(Calls_Count) = parse(0)
            ZLat(Calls_Count) = parse(1)
            ZLong(Calls_Count) = parse(2)
            If Calls_Count Mod 100 = 0 Then
                Console.Write("Zip Codes Read: " & Calls_Count.ToString)
                Console.SetCursorPosition(0, Console.CursorTop)
            End If
        End While
        sr2.Close()
        Console.WriteLine("Zip Codes Read: " & Calls_Count.ToString)
        Calls_Count = 0
        Console.WriteLine("Reading County File")
        fileName = AppDomain.CurrentDomain.BaseDirectory & "ZIP_COUNTY.csv"
        Dim sr3 As System.IO.StreamReader = System.IO.File.OpenText(fileName)
        ' The county file must be read after ZIP_COORD.csv, because it only attaches counties to
        ' zips already in ZCode.
        While sr3.Peek <> -1
            line = sr3.ReadLine
            Calls_Count += 1
            Dim parse As String() = line.Split(","c)
            ' For each county row, this finds the first ZCode equal to the trimmed zip in column 3
            ' and stores column 4 beside it. County rows whose zip is not in ZIP_COORD.csv are
            ' dropped, and for a duplicated zip only the first slot gets a county. Each row may
            ' scan all 100,000 slots from 1, so the worst case is rows × 100,000 comparisons.
            For i = 1 To ZCode.Length - 1
                If ZCode(i) = parse(3).Trim Then
                    ZCounty(i) = parse(4).Trim
                    i = ZCode.Length + 1
                End If
            Next
            If Calls_Count Mod 100 = 0 Then
                Console.Write("County Read: " & Calls_Count.ToString)
                Console.SetCursorPosition(0, Console.CursorTop)
            End If
        End While
        sr3.Close()
        Console.WriteLine("County Read: " & Calls_Count.ToString)
        Calls_Count = 0
        Console.WriteLine("Reading All call data")
        fileName = System.AppDomain.CurrentDomain.BaseDirectory & "EN.dat"
        Dim sr4 As System.IO.StreamReader = System.IO.File.OpenText(fileName)
        Console.WriteLine("Reading FCC database file:" & fileName)

        ' This is the main pass, run once per EN.dat row. At most one of the four prefix blocks
        ' can run for a row, since they test different first letters of column 4, and an empty
        ' column 4 makes Substring throw.
        While sr4.Peek <> -1
            lineCount += 1
            ' For example, at EN row 25,000 windowStart is 6,000. An HD or AM entry for that row's
            ' key sitting before index 6,000 is not found, and the row is skipped or left without
            ' a class.
            If lineCount > 20000 Then
                windowStart = lineCount - 19000
            Else
                windowStart = 1
            End If
            line = sr4.ReadLine
            Calls_Count += 1
            Dim parse As String() = line.Split("|"c)
            ' The A block is the template for the K, N and W blocks below. Each looks up status,
            ' address data, coordinates and class for one EN row.
            If parse(4).Substring(0, 1) = "A" And (CALLSIGN = "A" Or CALLSIGN = "ALL") Then

                ' This is a linear scan of Active from windowStart up to slot 2,000,000, including
                ' the unfilled Nothing slots past the end of the data.
                For i = windowStart To Active.Length - 1
                    If parse(1) = Active(i) Then
                        ' The status comparison ignores case. A key found with any other status is
                        ' dropped without being counted.
                        If ActiveC(i).ToUpper = "A" Then
                            ' The count grows before the column check, so a kept row with 17 or
                            ' fewer fields is counted in the totals but leaves a Nothing call
                            ' sign. The writer never outputs such a row.
                            ACount += 1
                            ' Fields 16 and 17 are joined with ", " into a single address value.
                            ' Field 18 supplies the zip.
                            If parse.Length > 17 Then
                                ACall(ACount) = parse(4)
                                AName(ACount) = parse(7)
                                AAdd(ACount) = (parse(16) & ", " & parse(17))
                                ' Only the first five characters of field 18 are compared; for
                                ' example "12345-6789" looks up "12345". With no matching zip,
                                ' latitude, longitude and county stay Nothing and are written as
                                ' empty fields.
                                For zipIndex = 1 To ZCode.Length - 1
                                    If ZCode(zipIndex) IsNot Nothing AndAlso ZCode(zipIndex) = Left(parse(18), 5) Then
                                        ALat(ACount) = ZLat(zipIndex)
                                        ALon(ACount) = ZLong(zipIndex)
                                        ALC(ACount) = ZCounty(zipIndex)
                                        zipIndex = ZCode.Length + 1
                                    End If
                                Next
                            End If
                            ' The class search starts at the same windowStart as the status
                            ' search. The first ClassH entry equal to the key wins, and no match
                            ' leaves the class empty.
                            For classIndex = windowStart To ClassH.Length - 1
                                If parse(1) = ClassH(classIndex) Then
                                    AClass(ACount) = ClassC(classIndex).ToString
                                    classIndex = ClassH.Length + 1
                                End If
                            Next

                        End If
                        ' This ends the Active scan at the first key match, whatever its status,
                        ' so later HD entries with the same key are never consulted.
                        i = Active.Length + 1
                    End If

                Next

            End If
            ' This is the same lookup as the A block, storing into the K arrays and KCount.
            If parse(4).Substring(0, 1) = "K" And (CALLSIGN = "K" Or CALLSIGN = "ALL") Then

                For i = windowStart To Active.Length - 1
                    If parse(1) = Active(i) Then
                        If ActiveC(i).ToUpper = "A" Then
                            KCount += 1
                            If parse.Length > 17 Then
                                KCall(KCount) = parse(4)
                                KName(KCount) = parse(7)
                                KAdd(KCount) = (parse(16) & ", " & parse(17))
                                For zipIndex = 1 To ZCode.Length - 1
                                    If ZCode(zipIndex) IsNot Nothing AndAlso ZCode(zipIndex) = Left(parse(18), 5) Then
                                        KLat(KCount) = ZLat(zipIndex)
                                        KLon(KCount) = ZLong(zipIndex)
                                        KLC(KCount) = ZCounty(zipIndex)
                                        zipIndex = ZCode.Length + 1
                                    End If
                                Next
                            End If
                            For classIndex = windowStart To ClassH.Length - 1
                                If parse(1) = ClassH(classIndex) Then
                                    KClass(KCount) = ClassC(classIndex).ToString
                                    classIndex = ClassH.Length + 1
                                End If
                            Next
                        End If
                        i = Active.Length + 1
                    End If

                Next

            End If

            ' This is the same lookup as the A block, storing into the N arrays and NCount.
            If parse(4).Substring(0, 1) = "N" And (CALLSIGN = "N" Or CALLSIGN = "ALL") Then

                For i = windowStart To Active.Length - 1
                    If parse(1) = Active(i) Then
                        If ActiveC(i).ToUpper = "A" Then
                            NCount += 1
                            If parse.Length > 17 Then
                                NCall(NCount) = parse(4)
                                NName(NCount) = parse(7)
                                NAdd(NCount) = (parse(16) & ", " & parse(17))
                                For zipIndex = 1 To ZCode.Length - 1
                                    If ZCode(zipIndex) IsNot Nothing AndAlso ZCode(zipIndex) = Left(parse(18), 5) Then
                                        NLat(NCount) = ZLat(zipIndex)
                                        NLon(NCount) = ZLong(zipIndex)
                                        NLC(NCount) = ZCounty(zipIndex)
                                        zipIndex = ZCode.Length + 1
                                    End If
                                Next
                            End If
                            For classIndex = windowStart To ClassH.Length - 1
                                If parse(1) = ClassH(classIndex) Then
                                    NClass(NCount) = ClassC(classIndex).ToString
                                    classIndex = ClassH.Length + 1
                                End If
                            Next
                        End If
                        i = Active.Length + 1
                    End If
                Next
            End If
            ' This is the same lookup as the A block, storing into the W arrays and WCount.
            If parse(4).Substring(0, 1) = "W" And (CALLSIGN = "W" Or CALLSIGN = "ALL") Then
                For i = windowStart To Active.Length - 1
                    If parse(1) = Active(i) Then
                        If ActiveC(i).ToUpper = "A" Then
                            WCount += 1
                            If parse.Length > 17 Then
                                WCall(WCount) = parse(4)
                                WName(WCount) = parse(7)
                                WAdd(WCount) = (parse(16) & ", " & parse(17))

                                For zipIndex = 1 To ZCode.Length - 1
                                    If ZCode(zipIndex) IsNot Nothing AndAlso ZCode(zipIndex) = Left(parse(18), 5) Then
                                        WLat(WCount) = ZLat(zipIndex)
                                        WLon(WCount) = ZLong(zipIndex)
                                        WLC(WCount) = ZCounty(zipIndex)
                                        zipIndex = ZCode.Length + 1
                                    End If
                                Next
                            End If
                            For classIndex = windowStart To ClassH.Length - 1
                                If parse(1) = ClassH(classIndex) Then
                                    WClass(WCount) = ClassC(classIndex).ToString
                                    classIndex = ClassH.Length + 1
                                End If
                            Next
                        End If
                        i = Active.Length + 1
                    End If
                Next
            End If
            ' The EN.dat row number is redrawn in place every 1,000 rows.
            If lineCount Mod 1000 = 0 Then
                Console.Write(lineCount)
                Console.SetCursorPosition(0, Console.CursorTop)

            End If
        End While

        Console.WriteLine("Readling complete FCC database file: " & fileName)


        i = 0
        Dim msg As String = ""
        ' For each selected prefix, ten files are written, named by prefix and digit 0–9. Every
        ' call stored for that prefix is scanned once per file.
        If CALLSIGN = "A" Or CALLSIGN = "ALL" Then
            For count = 0 To 9
                Dim FCCFILE = AppDomain.CurrentDomain.BaseDirectory & "FCCDATABASEA" & count.ToString & ".csv"
                Console.WriteLine("Writing file: " & FCCFILE)
                ' Any previous output is removed, so each file holds only this run's rows.
                If System.IO.File.Exists(FCCFILE) Then
                    System.IO.File.Delete(FCCFILE)
                End If
                ' Because the file was just deleted, this check normally finds it absent and the
                ' Else branch creates the file anew. Both branches write identical rows.
                If System.IO.File.Exists(FCCFILE) = True Then

                    Dim sw As New System.IO.StreamWriter(FCCFILE, True)
                    ' The loop starts at slot 0, which is always Nothing. InStr returns 0 for a
                    ' Nothing string, so that slot and any uncolumned rows are skipped.
                    For i = 0 To ACount
                        ' A call goes to file d when digit d appears anywhere in it. "AB1CD" lands
                        ' only in file 1, while a call containing both 2 and 0 is written to both
                        ' file 0 and file 2.
                        If InStr(ACall(i), count.ToString) > 0 Then
                            ' The seven values are joined without quoting, so a comma inside a
                            ' name or address adds extra columns for that row. The column order is
                            ' call, name, address, latitude, longitude, class, county.
                            msg = ACall(i) & "," &
                                AName(i) & "," &
                                AAdd(i) & "," &
                                ALat(i) & "," &
                                ALon(i) & "," &
                                AClass(i) & "," &
                                ALC(i)
                            ' Each record is preceded by a bare carriage return rather than
                            ' followed by a line ending. The file therefore begins with CR, and
                            ' records are separated by CR alone.
                            sw.Write(ControlChars.Cr & msg)
                        End If
                    Next
                    sw.Close()
                Else
                    Dim sw As New System.IO.StreamWriter(FCCFILE, False)
                    For i = 0 To ACount
                        If InStr(ACall(i), count.ToString) > 0 Then
                            msg = ACall(i) & "," &
                                AName(i) & "," &
                                AAdd(i) & "," &
                                ALat(i) & "," &
                                ALon(i) & "," &
                                AClass(i) & "," &
                                ALC(i)
                            sw.Write(ControlChars.Cr & msg)
                        End If
                    Next
                    sw.Close()

                End If
            Next

        End If
        ' This writes the K files the same way, from KCall through KLC up to KCount.
        If CALLSIGN = "K" Or CALLSIGN = "ALL" Then
            For count = 0 To 9
                Dim FCCFILE = AppDomain.CurrentDomain.BaseDirectory & "FCCDATABASEK" & count.ToString & ".csv"
                Console.WriteLine("Writing file: " & FCCFILE)
                If System.IO.File.Exists(FCCFILE) Then
                    System.IO.File.Delete(FCCFILE)
                End If
                If System.IO.File.Exists(FCCFILE) = True Then
                    Dim sw As New System.IO.StreamWriter(FCCFILE, True)
                    For i = 0 To KCount
                        If InStr(KCall(i), count.ToString) > 0 Then
                            msg = KCall(i) & "," &
                                KName(i) & "," &
                                KAdd(i) & "," &
                                KLat(i) & "," &
                                KLon(i) & "," &
                                KClass(i) & "," &
                                KLC(i)
                            sw.Write(ControlChars.Cr & msg)
                        End If
                    Next
                    sw.Close()
                Else
                    Dim sw As New System.IO.StreamWriter(FCCFILE, False)

                    For i = 0 To KCount
                        If InStr(KCall(i), count.ToString) > 0 Then
                            msg = KCall(i) & "," &
                               KName(i) & "," &
                               KAdd(i) & "," &
                               KLat(i) & "," &
                               KLon(i) & "," &
                               KClass(i) & "," &
                               KLC(i)
                            sw.Write(ControlChars.Cr & msg)
                        End If
                    Next

                    sw.Close()

                End If
            Next
        End If
        ' This writes the N files the same way, from the N arrays up to NCount.
        If CALLSIGN = "N" Or CALLSIGN = "ALL" Then
            For count = 0 To 9
                Dim FCCFILE = AppDomain.CurrentDomain.BaseDirectory & "FCCDATABASEN" & count.ToString & ".csv"
                Console.WriteLine("Writing file: " & FCCFILE)
                If System.IO.File.Exists(FCCFILE) Then
                    System.IO.File.Delete(FCCFILE)
                End If
                If System.IO.File.Exists(FCCFILE) = True Then

                    Dim sw As New System.IO.StreamWriter(FCCFILE, True)
                    For i = 0 To NCount
                        If InStr(NCall(i), count.ToString) > 0 Then
                            msg = NCall(i) & "," &
                                NName(i) & "," &
                                NAdd(i) & "," &
                                NLat(i) & "," &
                                NLon(i) & "," &
                                NClass(i) & "," &
                                NLC(i)
                            sw.Write(ControlChars.Cr & msg)
                        End If
                    Next
                    sw.Close()
                Else
                    Dim sw As New System.IO.StreamWriter(FCCFILE, False)

                    For i = 0 To NCount
                        If InStr(NCall(i), count.ToString) > 0 Then
                            msg = NCall(i) & "," &
                                NName(i) & "," &
                                NAdd(i) & "," &
                                NLat(i) & "," &
                                NLon(i) & "," &
                                NClass(i) & "," &
                                NLC(i)
                            sw.Write(ControlChars.Cr & msg)
                        End If
                    Next

                    sw.Close()

                End If
            Next
        End If
        ' This writes the W files the same way, from the W arrays up to WCount.
        If CALLSIGN = "W" Or CALLSIGN = "ALL" Then
            For count = 0 To 9
                Dim FCCFILE = AppDomain.CurrentDomain.BaseDirectory & "FCCDATABASEW" & count.ToString & ".csv"
                Console.WriteLine("Writing file: " & FCCFILE)
                If System.IO.File.Exists(FCCFILE) Then
                    System.IO.File.Delete(FCCFILE)
                End If
                If System.IO.File.Exists(FCCFILE) = True Then
                    Dim sw As New System.IO.StreamWriter(FCCFILE, True)
                    For i = 0 To WCount
                        If InStr(WCall(i), count.ToString) > 0 Then
                            msg = WCall(i) & "," &
                            WName(i) & "," &
                            WAdd(i) & "," &
                            WLat(i) & "," &
                            WLon(i) & "," &
                            WClass(i) & "," &
                            WLC(i)
                            sw.Write(ControlChars.Cr & msg)
                        End If
                    Next
                    sw.Close()
                Else
                    Dim sw As New System.IO.StreamWriter(FCCFILE, False)
                    For i = 0 To WCount
                        If InStr(WCall(i), count.ToString) > 0 Then
                            msg = WCall(i) & "," &
                            WName(i) & "," &
                            WAdd(i) & "," &
                            WLat(i) & "," &
                            WLon(i) & "," &
                            WClass(i) & "," &
                            WLC(i)
                            sw.Write(ControlChars.Cr & msg)
                        End If
                    Next

                    sw.Close()

                End If
            Next
        End If

        ' EN.dat stays open through the whole writing phase and is closed only here.
        sr4.Close()


        ' The totals count every EN row kept with active status, including rows too short to be
        ' stored. Prefixes not selected stay 0.
        Console.WriteLine("A Callsigns: " & ACount.ToString)
        Console.WriteLine("K Callsigns: " & KCount.ToString)
        Console.WriteLine("N Callsigns: " & NCount.ToString)
        Console.WriteLine("W Callsigns: " & WCount.ToString)

        Console.WriteLine("Application Complete")
        Console.WriteLine("")
        Console.WriteLine("Press any key to end")
        ' The console waits for a key so that the totals remain visible before the window closes.
        Console.ReadKey()


    End Sub

End Module
