' Runs the built program as a user does: as a process with arguments, under script(1), which gives
' it the terminal that Console.ReadKey needs, with keys sent on its input.
Public Class ProgramTests

    Private ReadOnly work As String = Directory.CreateTempSubdirectory().FullName

    Public Sub New()
        ' A 4 x 4 grid whose value at column x, row y is 10 * y + x.
        File.WriteAllText(Path.Combine(work, "grid.txt"), "0 1 2 3" & vbLf & "10 11 12 13" & vbLf & "20 21 22 23" & vbLf & "30 31 32 33" & vbLf)
    End Sub

    Private Function Run(args As String) As String
        Dim program = "dotnet " & Path.Combine(AppContext.BaseDirectory, "DEMextract.dll") & " " & args
        Dim info As New ProcessStartInfo("script", {"-qec", program, "/dev/null"}) With {
            .WorkingDirectory = work, .RedirectStandardInput = True, .RedirectStandardOutput = True}
        Using p = Process.Start(info)
            p.StandardInput.Write("kkk")
            p.StandardInput.Close()
            Dim printed = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return printed
        End Using
    End Function

    Private Function Written() As String
        Return File.ReadAllText(Path.Combine(work, "out.txt"))
    End Function

    <Fact>
    Sub ExtractsBlock()
        Dim printed = Run("-i grid.txt -o out.txt -c 4 -pos 1 2 -s 2")
        Assert.Equal("21 22 31 32 ", Written())
        Assert.Contains("Wrote 12 Characters to out.txt", printed)
    End Sub

    <Fact>
    Sub ReportsErrors()
        Assert.Contains("Invalid Input File or Location", Run("-i missing.txt -o out.txt"))
        For Each outside In {"-s 5", "-pos 3 0 -s 2", "-pos 0 -1 -s 2"}
            Assert.Contains("Dimensions out of range", Run("-i grid.txt -o out.txt -c 4 " & outside))
        Next
        Assert.False(File.Exists(Path.Combine(work, "out.txt")))
        Assert.Contains("Invalid Output File or Location", Run("-i grid.txt -o nodir/out.txt -c 4 -s 2"))
        ' An unknown argument is reported, and the extraction still runs.
        Assert.Contains("Argument: 0 -x", Run("-x -i grid.txt -o out.txt -c 4 -s 2"))
        Assert.Equal("0 1 10 11 ", Written())
    End Sub

End Class
