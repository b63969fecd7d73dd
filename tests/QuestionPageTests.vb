Public Class QuestionPageTests
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseAll()
    End Sub

    <Fact>
    Public Sub FindNextReadsStoredAnswersBackAtTheKindsColumns()
        StartInterview(Save("readback.xml", File.ReadAllLines("sample.xml")), Save("readback.dap"))
        Mid(DataString(DataNo), 6, 3) = "12 "
        Mid(DataString(DataNo), 14, 4) = " 3 5"
        Mid(DataString(DataNo), 18, 5) = "hello"
        CurrentHighestCol = 38
        Dim answers As New List(Of String)
        For Each q In {2, 5, 6}
            ShowNo(ShowNoIndex) = q - 1
            Run(Sub() FindNext(False))
            answers.Add(Answer(q, 1) & "|" & Answer(q, 2))
        Next
        Assert.Equal({"12 |", " 3| 5", "hello               |"}, answers)
    End Sub
End Class
