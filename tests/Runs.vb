' The tests share the program's folder, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts Module1.Main as the program runs: in its own folder, the tests' output folder, with
''' the console answers given, and reads back what it prints and writes.
''' </summary>
Friend Module Runs
    ' Under Mono, xunit's test domain has no closing separator on its base directory. A started
    ' program's has one, and the program joins file names to it, so Main runs in a domain of its
    ' own based on this folder.
    Friend ReadOnly Folder As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c, "\"c) & Path.DirectorySeparatorChar

    ''' <summary>Removes what an earlier run left, then writes each file as name, lines...</summary>
    Friend Sub Lay(ParamArray files As String()())
        For Each pattern In {"FCCDATABASE*.csv", "*.dat", "ZIP_*.csv", "l_amat.zip"}
            For Each path In Directory.GetFiles(Folder, pattern)
                File.Delete(path)
            Next
        Next
        For Each lines In files
            File.WriteAllLines(Folder & lines(0), lines.Skip(1))
        Next
    End Sub

    ''' <summary>The zip files: 02108 has both, 10001 coordinates only, 99999 a county only.</summary>
    Friend ReadOnly ZipCoord As String() = {"ZIP_COORD.csv", "02108,42.3576,-71.0684", "10001,40.7506,-73.9972"}
    Friend ReadOnly ZipCounty As String() = {"ZIP_COUNTY.csv", "MA,25,025,02108,Suffolk", "XX,99,999,99999,Nowhere"}

    Friend Function HD(key As Integer, status As String) As String
        Return "HD|" & key & "|||CALL|" & status & "|HA"
    End Function

    Friend Function AM(key As Integer, operatorClass As String) As String
        Return "AM|" & key & "|||CALL|" & operatorClass & "|D"
    End Function

    Friend Function EN(key As Integer, callSign As String, Optional zip As String = "02108") As String
        Return "EN|" & key & "|||" & callSign & "|L|L" & key & "|NAME " & key & "|||||||||CITY|ST|" & zip & "||||"
    End Function

    ''' <summary>Answers the three questions and waits for Main to end; returns what it printed, and why it stopped.</summary>
    Friend Function Run(ParamArray answers As String()) As String
        Dim setup As New AppDomainSetup With {.ApplicationBase = Folder, .ConfigurationFile = AppDomain.CurrentDomain.SetupInformation.ConfigurationFile}
        Dim program = AppDomain.CreateDomain("ParseCallsigns", Nothing, setup)
        program.SetData("answers", String.Join(vbLf, answers) & vbLf)
        Dim main = Task.Run(Sub() program.DoCallBack(AddressOf RunMain))
        Assert.True(main.Wait(TimeSpan.FromMinutes(1)), "Main did not end")
        Dim output = CStr(program.GetData("output"))
        AppDomain.Unload(program)
        Return output
    End Function

    Private Sub RunMain()
        Dim output As New StringWriter
        Console.SetIn(New StringReader(CStr(AppDomain.CurrentDomain.GetData("answers"))))
        Console.SetOut(output)
        Try
            ParseCallsigns.Module1.Main()
        Catch stopped As Exception
            ' A started program prints why it stopped; the tests read it with the rest.
            output.WriteLine(stopped.Message)
        End Try
        AppDomain.CurrentDomain.SetData("output", output.ToString)
    End Sub

    ''' <summary>The rows of FCCDATABASE&lt;name&gt;.csv; each row starts with a carriage return.</summary>
    Friend Function Rows(name As String) As String()
        Return File.ReadAllText(Folder & "FCCDATABASE" & name & ".csv").Split({ControlChars.Cr}, StringSplitOptions.RemoveEmptyEntries)
    End Function
End Module
