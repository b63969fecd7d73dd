<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives the program's forms from a test: message boxes are closed and their texts kept, and
''' the forms' messages are pumped so pages lay themselves out.
''' </summary>
Module Ui
    Public Const Folder As String = "\My Documents\TSS\"
    Public Messages As New List(Of String)

    Sub Run(ByVal action As Action, Optional ByVal tick As Action = Nothing)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If f.GetType().Name = "MessageBoxForm" Then
                                           Messages.Add(CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)))
                                           f.Close()
                                       End If
                                   Next
                                   If tick IsNot Nothing Then tick()
                               End Sub
        timer.Start()
        action()
        Pump()
        timer.Stop()
    End Sub

    Sub Pump()
        For i As Integer = 1 To 30
            Application.DoEvents()
            Threading.Thread.Sleep(5)
        Next
    End Sub

    ''' <summary>Writes a file into the program's folder from lines of text.</summary>
    Function Save(ByVal name As String, ByVal ParamArray lines() As String) As String
        Directory.CreateDirectory(Folder)
        File.WriteAllLines(Folder & name, lines)
        Return Folder & name
    End Function

    ''' <summary>Starts an interview on the question and data files as the Start button does.</summary>
    Sub StartInterview(ByVal que As String, ByVal data As String, Optional ByVal id As String = "T1")
        Messages.Clear()
        QueName = que
        DataName = data
        DataNo = 0
        InterviewerID = id
        ReDim DataString(200)
        QuestionnaireStart = True
        Run(AddressOf StartQue)
    End Sub

    ''' <summary>The page on screen after it has laid itself out.</summary>
    Function Page() As FormQuesDisplay
        Pump()
        Return QuestionPage(ShowNo(ShowNoIndex))
    End Function

    Sub CloseAll()
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            f.Dispose()
        Next
        Messages.Clear()
    End Sub
End Module
