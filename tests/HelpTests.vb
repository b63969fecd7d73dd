''' <summary>
''' Checks that Getting Started on the finish form opens the help viewer at its section. A
''' peghelp.exe shell script placed first on PATH writes its first argument to a file, and the test
''' waits for that file and compares its text.
''' </summary>
Public Class HelpTests
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseAll()
    End Sub

    <Fact>
    Public Sub HelpStartsTheViewerOnItsSection()
        Dim viewer = Path.Combine(Path.GetTempPath(), "viewer")
        Directory.CreateDirectory(viewer)
        File.WriteAllText(Path.Combine(viewer, "peghelp.exe"), "#!/bin/sh" & vbLf & "echo ""$1"" > """ & viewer & "/asked""" & vbLf)
        Process.Start("chmod", "+x """ & viewer & "/peghelp.exe""").WaitForExit()
        File.Delete(viewer & "/asked")
        Dim oldPath = Environment.GetEnvironmentVariable("PATH")
        Environment.SetEnvironmentVariable("PATH", viewer & ":" & oldPath)
        Try
            Press(New FormFinish().mnuGetStart)
            ' The viewer runs as its own process, so the file is polled for up to five seconds (50
            ' × 100 ms).
            For i = 1 To 50
                If File.Exists(viewer & "/asked") Then Exit For
                Threading.Thread.Sleep(100)
            Next
        Finally
            Environment.SetEnvironmentVariable("PATH", oldPath)
        End Try
        Assert.Equal("The Survey System PDA.htm#Getting_Started", File.ReadAllText(viewer & "/asked").Trim())
    End Sub
End Class
