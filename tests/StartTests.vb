Public Class StartTests
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseAll()
    End Sub

    <Fact>
    Public Sub StartScreenShowsTheRememberedFiles()
        Dim que = Save("remembered.xml", File.ReadAllLines("sample.xml"))
        Dim data = Save("remembered.dap")
        Save("TSSPDACFG.txt", que, data)
        Dim labels As String = ""
        Run(AddressOf GlobalPDATSS.Main, Sub()
                                             If FormStart IsNot Nothing AndAlso FormStart.Visible Then
                                                 labels = FormStart.lblQue.Text & "|" & FormStart.lblData.Text & "|" & FormStart.btnStart.Visible
                                                 FormStart.Dispose()
                                             End If
                                         End Sub)
        Assert.Equal("Question: \My Documents\TSS\remembered|Data: \My Documents\TSS\remembered|True", labels)
    End Sub
End Class
