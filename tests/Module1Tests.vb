Public Class Module1Tests

    ''' <summary>
    ''' Starts the built program under Mono with the stand-in library, as the README's start
    ''' command does, reads what it prints before it starts spinning, then ends it by its id.
    ''' </summary>
    <Fact>
    Sub PrintsTheGroupsOfTheSampleRecord()
        Dim sRoot As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "../../../.."))
        Dim oStart As New ProcessStartInfo("mono", Path.Combine(sRoot, "src/bin/Debug/net48/ConsoleApplication1.exe"))
        oStart.RedirectStandardOutput = True
        oStart.Environment("LD_LIBRARY_PATH") = Path.Combine(sRoot, "stubs")
        Dim oProgram As Process = Process.Start(oStart)
        Dim sLines As New List(Of String)
        Dim sLine As String
        Do
            sLine = oProgram.StandardOutput.ReadLine()
            If sLine Is Nothing Then Exit Do
            sLines.Add(sLine)
        Loop Until sLine.StartsWith("sDllVersion")
        oProgram.Kill()

        Assert.Equal({"sRehabType = other", "sModel = 34", "Result after call RugCala", "sRugHier = PA1",
                      "sRugMax = PA1", "RugVersion = 08", "sDllVersion = stub"}, sLines)
    End Sub

End Class
