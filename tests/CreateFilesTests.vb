''' <summary>Creating a prefix's files from HD.dat, AM.dat, EN.dat and the zip files.</summary>
Public Class CreateFilesTests

    <Fact>
    Public Sub WritesEachActiveKRecordOnceIntoTheFileOfEachDigitInItsCall()
        ' Only keys 1, 2 and 4 have status A in HD.dat. Key 5 has no HD record at all, and W2XYZ
        ' is not a K call.
        Lay({"HD.dat", HD(1, "A"), HD(2, "A"), HD(3, "E"), HD(4, "A")},
            {"AM.dat", AM(1, "E"), AM(2, "T"), AM(3, "G"), AM(4, "G"), AM(5, "G")},
            {"EN.dat", EN(1, "K4ZZ1"), EN(2, "KC1AB"), EN(3, "K2OLD"), EN(4, "W2XYZ"), EN(5, "K3NOHD")},
            ZipCoord, ZipCounty)
        Run("N", "N", "K")

        Dim written = {"K4ZZ1,NAME 1,CITY, ST,42.3576,-71.0684,E,Suffolk",
                       "KC1AB,NAME 2,CITY, ST,42.3576,-71.0684,T,Suffolk"}
        For digit = 0 To 9
            Dim digitText = digit.ToString
            ' A row goes into the file of each digit in its call, so K4ZZ1 lands in both K1 and
            ' K4, and K1 holds both rows in key order. Rows reads every file from K0 to K9, so
            ' each must exist even when it is empty.
            Assert.Equal(written.Where(Function(row) row.Split(","c)(0).Contains(digitText)), Rows("K" & digitText))
        Next
    End Sub

    <Fact>
    Public Sub ReportsTheDateOfEachOutputFileThatExists()
        Lay({"HD.dat", HD(1, "A")}, {"AM.dat", AM(1, "E")}, {"EN.dat", EN(1, "K1AB")}, ZipCoord, ZipCounty)
        ' The first run writes the K files, so the second run's report has a date for K0. Lay
        ' removed every FCCDATABASE file, so no A file exists.
        Run("N", "N", "K")

        Dim report = Run("N", "N", "K")
        Assert.Matches("Parsed file FCCDATABASEK0.csv FILE DATE/TIME: \d", report)
        Assert.Contains("Parsed file FCCDATABASEA0.csv DOES NOT EXIST", report)
    End Sub

    <Fact>
    Public Sub AllKeepsEachPrefixInItsOwnFiles()
        Lay({"HD.dat", HD(1, "A"), HD(2, "A"), HD(3, "A"), HD(4, "A")},
            {"AM.dat", AM(1, "E"), AM(2, "E"), AM(3, "E"), AM(4, "E")},
            {"EN.dat", EN(1, "A1AA"), EN(2, "K1KK"), EN(3, "N1NN"), EN(4, "W1WW")},
            ZipCoord, ZipCounty)
        Run("N", "N", "ALL")

        For Each prefix In {"A", "K", "N", "W"}
            ' With ALL, each call sign lands only in its own prefix's file; for example, A1AA goes
            ' only to FCCDATABASEA1.csv.
            Assert.Equal({prefix & "1" & prefix & prefix}, Rows(prefix & "1").Select(Function(row) row.Split(","c)(0)))
        Next
    End Sub

    <Fact>
    Public Sub ZipMissingFromZipCoordOrShortOrCountyOrClassMissingLeavesItsColumnsEmpty()
        Lay({"HD.dat", HD(1, "A"), HD(2, "A"), HD(3, "A"), HD(4, "A")},
            {"AM.dat", AM(1, "E"), AM(2, "E"), AM(4, "E")},
            {"EN.dat", EN(1, "K1AB", "99999"), EN(2, "K1CD", ""), EN(3, "K1EF", "021"), EN(4, "K1GH", "10001")},
            ZipCoord, ZipCounty)
        Run("N", "N", "K")

        ' 99999 has a county but no coordinates, and it loses both. The empty and three-digit zips
        ' get neither. Key 3 has no AM record, so it has no class. 10001 gets coordinates only.
        Assert.Equal({"K1AB,NAME 1,CITY, ST,,,E,", "K1CD,NAME 2,CITY, ST,,,E,", "K1EF,NAME 3,CITY, ST,,,,", "K1GH,NAME 4,CITY, ST,40.7506,-73.9972,E,"}, Rows("K1"))
    End Sub

    <Fact>
    Public Sub RunWithoutTheZipFilesStopsNamingTheFileAndKeepsTheEarlierFiles()
        Lay({"FCCDATABASEK1.csv", "earlier"}, {"HD.dat", HD(1, "A")}, {"AM.dat", AM(1, "E")}, {"EN.dat", EN(1, "K1AB")})
        Dim output = Run("N", "N", "K")

        ' Run prints the stopping exception's message, and that message must name ZIP_COORD.csv
        ' somewhere after the Reading Zips line.
        Assert.Contains("ZIP_COORD.csv", output.Substring(output.IndexOf("Reading Zips")))
        Assert.Equal({"earlier"}, File.ReadAllLines(Folder & "FCCDATABASEK1.csv"))
    End Sub
End Class
