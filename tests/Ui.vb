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

    ''' <summary>
    ''' Copies the sample question file to name.xml with each pair of texts replaced, beside an
    ''' empty name.dap and no logic file, and returns the path without extension.
    ''' </summary>
    Function Sample(ByVal name As String, ByVal ParamArray replace() As String) As String
        Dim text As String = File.ReadAllText("sample.xml")
        For i As Integer = 0 To replace.Length - 1 Step 2
            text = text.Replace(replace(i), replace(i + 1))
        Next
        Directory.CreateDirectory(Folder)
        File.WriteAllText(Folder & name & ".xml", text)
        File.WriteAllText(Folder & name & ".dap", "")
        File.Delete(Folder & name & "Qin.xml")
        Return Folder & name
    End Function

    ''' <summary>Presses a menu item or button as a user does, closing any message it shows.</summary>
    Sub Press(ByVal item As Object)
        Run(Sub() item.PerformClick())
    End Sub

    ''' <summary>Presses -> on the page on screen.</summary>
    Sub NextPage()
        Press(Page().mnuN)
    End Sub

    ''' <summary>Types a path into an open file dialog and presses its Open or Save button.</summary>
    Sub Pick(ByVal dialog As FileDialog, ByVal path As String)
        Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        Dim form = CType(GetType(CommonDialog).GetField("form", flags).GetValue(dialog), Form)
        If form Is Nothing OrElse Not form.Visible Then Return
        CType(GetType(FileDialog).GetField("fileNameComboBox", flags).GetValue(dialog), ComboBox).Text = path
        CType(GetType(FileDialog).GetField("openSaveButton", flags).GetValue(dialog), Button).PerformClick()
    End Sub

    ''' <summary>Starts an interview on the question and data files as the Start button does.</summary>
    Sub StartInterview(ByVal que As String, ByVal data As String, Optional ByVal id As String = "T1")
        Messages.Clear()
        QueName = que
        DataName = data
        DataNo = 0
        InterviewerID = id
        ReDim DataString(MaxNoOfData)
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
        FormStart = Nothing
        FormF = Nothing
        InterviewerIDF = Nothing
    End Sub
End Module
