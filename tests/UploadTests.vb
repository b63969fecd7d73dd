''' <summary>
''' Checks that a finished interview record is uploaded to a survey web server. Interview writes a
''' sample question file whose URL points at a loopback port, starts an interview and puts a known
''' value into the current record; then WriteToServer runs. One test serves that port with
''' SurveyServer on a background thread and checks that the record arrives and is also saved
''' locally. The other leaves the port closed and checks the message, the Connect flag and the local
''' copy.
''' </summary>
Public Class UploadTests
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseAll()
    End Sub

    ''' <summary>
    ''' Port 0 lets the system choose a free port, which is released at once, so it is only likely
    ''' to stay free.
    ''' </summary>
    Private Function FreePort() As Integer
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        FreePort = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        listener.Stop()
    End Function

    Private Function Interview(ByVal name As String, ByVal port As Integer) As String
        ' Inserts the URL element right after the Language element by text replacement.
        Dim saved = Sample(name, "<Language>European</Language>", "<Language>European</Language><URL>http://127.0.0.1:" & port & "/cgi-bin/ssweb9.exe?f=test+</URL>")
        StartInterview(saved & ".xml", saved & ".dap")
        Assert.True(Connect)
        ' Mid overwrites four characters from position 5, so the server should receive "    2 31"
        ' and the local file should begin "00012 31 ".
        Mid(DataString(DataNo), 5, 4) = "2 31"
        Return saved
    End Function

    <Fact>
    Public Sub WriteToServerSendsTheRecordAndSavesItLocally()
        Dim port = FreePort()
        Dim received = Path.Combine(Path.GetTempPath(), "received.dap")
        File.Delete(received)
        Dim server As New Threading.Thread(Sub() SurveyServer.SurveyServer.Main({port.ToString(), received})) With {.IsBackground = True}
        server.Start()
        ' Half a second gives the server thread time to start listening.
        Threading.Thread.Sleep(500)
        Dim saved = Interview("upload", port)
        Run(Sub() WriteToServer(3))
        Assert.Equal("    2 31", File.ReadAllText(received).TrimEnd())
        Assert.StartsWith("00012 31 ", File.ReadAllText(saved & ".dap"))
        Assert.True(Connect)
    End Sub

    <Fact>
    Public Sub AFailedUploadSaysSoAndStillSavesTheRecord()
        Dim saved = Interview("offline", FreePort())
        Run(Sub() WriteToServer(3))
        Assert.Equal("Cannot connect. Data file will be saved in your PDA.", Messages.Last())
        Assert.False(Connect)
        Assert.StartsWith("00012 31 ", File.ReadAllText(saved & ".dap"))
    End Sub
End Class
