''' <summary>Downloading l_amat.zip from the FCCURL setting, and unzipping it.</summary>
Public Class DownloadTests

    <Fact>
    Public Sub DownloadReplacesTheOldZipWithTheServedOne()
        Lay({"l_amat.zip", "old"})
        Dim served = Text.Encoding.ASCII.GetBytes("served l_amat.zip")
        Dim url = Configuration.ConfigurationManager.AppSettings("FCCURL")
        Using site As New Net.HttpListener
            ' HttpListener prefixes must end in a slash, so the listener takes the URL up to its
            ' last slash and answers the single request that GetContext waits for.
            site.Prefixes.Add(url.Substring(0, url.LastIndexOf("/"c) + 1))
            site.Start()
            Task.Run(Sub()
                         Dim response = site.GetContext().Response
                         response.OutputStream.Write(served, 0, served.Length)
                         response.Close()
                     End Sub)
            ' This run downloads only, and the listener stays open until Run returns.
            Run("Y", "N", "K")
        End Using

        ' Whatever the run does afterwards with no .dat files laid, only the replaced zip is
        ' checked.
        Assert.Equal(served, File.ReadAllBytes(Folder & "l_amat.zip"))
    End Sub

    <Fact>
    Public Sub FailedDownloadStopsTheRunAndKeepsTheEarlierFiles()
        Lay({"FCCDATABASEK1.csv", "earlier"}, {"HD.dat", HD(1, "A")}, {"AM.dat", AM(1, "E")}, {"EN.dat", EN(1, "K1AB")}, ZipCoord, ZipCounty)
        ' No listener is started here, so the download fails. HD.dat surviving shows that the
        ' unzip, though answered Y, never ran.
        Dim output = Run("Y", "Y", "K")

        Assert.DoesNotContain("Download from FCC website complete", output)
        Assert.True(File.Exists(Folder & "HD.dat"))
        Assert.Equal({"earlier"}, File.ReadAllLines(Folder & "FCCDATABASEK1.csv"))
    End Sub

    <Fact>
    Public Sub UnzipReplacesTheOldDatFilesAndWritesTheZippedRecords()
        Lay({"HD.dat", HD(1, "A")}, {"AM.dat", AM(1, "E")}, {"EN.dat", EN(1, "K1OLD")}, ZipCoord, ZipCounty)
        Using zip = IO.Compression.ZipFile.Open(Folder & "l_amat.zip", IO.Compression.ZipArchiveMode.Create)
            For Each entry In New Dictionary(Of String, String) From {{"HD.dat", HD(2, "A")}, {"AM.dat", AM(2, "G")}, {"EN.dat", EN(2, "K1NEW")}}
                ' Disposing each entry stream, and then the archive, writes the zip out before Run
                ' opens it.
                Using text As New StreamWriter(zip.CreateEntry(entry.Key).Open())
                    text.WriteLine(entry.Value)
                End Using
            Next
        End Using
        Run("N", "Y", "K")

        ' K1OLD is gone, so the unzipped .dat files replaced the old ones rather than adding to
        ' them.
        Assert.Equal({"K1NEW,NAME 2,CITY, ST,42.3576,-71.0684,G,Suffolk"}, Rows("K1"))
    End Sub
End Class
