' Stand-in for the survey web server that takes each record as a GET request of the question
' file's URL followed by "start column+length+data" (blanks sent as '*'). It listens on 127.0.0.1
' at the port given first, turns each request back into the record (the data at its start
' column, '*' back to blanks) and appends it to the file given second, answering 200; a request
' it cannot read gets 400. Usage: mono SurveyServer.exe PORT FILE
Public Module SurveyServer
    Public Sub Main(ByVal args() As String)
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://127.0.0.1:" & args(0) & "/")
        listener.Start()
        Console.WriteLine("Listening on http://127.0.0.1:" & args(0) & "/, records go to " & args(1))
        Do
            Dim context As HttpListenerContext = listener.GetContext()
            context.Response.StatusCode = Store(context.Request.RawUrl, args(1))
            context.Response.Close()
        Loop
    End Sub

    ''' <summary>
    ''' Finds "start+length+" followed by exactly length characters of data at the end of the
    ''' request and appends the record it stands for. Returns the HTTP status.
    ''' </summary>
    Public Function Store(ByVal rawUrl As String, ByVal file As String) As Integer
        Dim request As String = Uri.UnescapeDataString(rawUrl)
        For Each m As Match In Regex.Matches(request, "(?=(\d+)\+(\d+)\+)")
            Dim start As Integer = CInt(m.Groups(1).Value)
            Dim length As Integer = CInt(m.Groups(2).Value)
            Dim data As String = request.Substring(m.Index + m.Groups(1).Length + m.Groups(2).Length + 2)
            If start > 0 AndAlso data.Length = length Then
                IO.File.AppendAllText(file, New String(" "c, start - 1) & data.Replace("*", " ") & Environment.NewLine)
                Return 200
            End If
        Next
        Return 400
    End Function
End Module
