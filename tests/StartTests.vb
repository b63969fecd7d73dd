''' <summary>
''' Drives the program's start screen through real forms: each test writes files into the program
''' folder with Save or Sample, sets shared program globals, then clicks menu items or buttons
''' through Run, which closes any message box and keeps its text in Messages. StartScreen runs Main
''' while a timer tick reads the start screen, then disposes it. Choose opens a file dialog from a
''' menu item and types paths into it. Dispose deletes the lock file and closes every open form, so
''' the next test does not inherit forms or messages.
''' </summary>
Public Class StartTests
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(Folder & "TSSPDALOK.txt")
        CloseAll()
    End Sub

    ''' <summary>Runs Main until the start screen shows, reads it, and closes it.</summary>
    Private Function StartScreen() As String
        ' seen stays Nothing unless the start screen became visible during a tick, so Nothing
        ' means Main never showed it, as the missing-lock case expects.
        Dim seen As String = Nothing
        Run(AddressOf GlobalPDATSS.Main, Sub()
                                             ' The Nothing check keeps the first reading, and
                                             ' after disposal FormStart is no longer visible, so
                                             ' later ticks skip it.
                                             If seen Is Nothing AndAlso FormStart IsNot Nothing AndAlso FormStart.Visible Then
                                                 ' Joins the question label, data label, Start button
                                                 ' visibility and Open menu state with "|", e.g.
                                                 ' "Question: ...|Data: ...|True|True".
                                                 seen = FormStart.lblQue.Text & "|" & FormStart.lblData.Text & "|" & FormStart.btnStart.Visible & "|" & FormStart.mnuOpen.Enabled
                                                 FormStart.Dispose()
                                             End If
                                         End Sub)
        Return seen
    End Function

    ''' <summary>Opens the start screen and picks each path in turn through the menu item's dialog.</summary>
    Private Sub Choose(ByVal item As MenuItem, ByVal dialog As Func(Of FileDialog), ByVal ParamArray paths() As String)
        ' Shows the form only when it is hidden, so a form a test already showed is reused.
        If Not FormStart.Visible Then FormStart.Show()
        For Each path In paths
            ' Each path gets its own Run: the click opens the dialog and the tick types the path;
            ' Pick does nothing until the dialog is visible, so a later tick retries.
            Run(Sub() item.PerformClick(), Sub() Pick(dialog(), path))
        Next
    End Sub

    <Fact>
    Public Sub StartScreenShowsTheRememberedFilesAndSeedsRandomOrders()
        ' Save returns full paths, and the config file lists the question path, then the data
        ' path, one per line.
        Dim que = Save("remembered.xml", File.ReadAllLines("sample.xml"))
        Dim data = Save("remembered.dap")
        Save("TSSPDACFG.txt", que, data)
        ' Rnd(-1) restarts a repeatable sequence, so unseeded is its next value; after the same
        ' restart, a different value shows that Main reseeded the generator.
        Rnd(-1)
        Dim unseeded = Rnd()
        Rnd(-1)
        Assert.Equal("Question: \My Documents\TSS\remembered|Data: \My Documents\TSS\remembered|True|True", StartScreen())
        Assert.NotEqual(unseeded, Rnd())
    End Sub

    <Fact>
    Public Sub OpenQuestionFileTakesAnXmlOrItsLogicFile()
        ' Sample deletes any logic file, so the Qin.xml written next is the only one beside the
        ' question file.
        Sample("a question file with a long name")
        Save("a question file with a long nameQin.xml", "<LogicFile/>")
        Save("loneQin.xml", "<LogicFile/>")
        Save("notes.txt", "")
        FormStart = New formMain
        FormStart.Show()
        ' Picking the logic file must select its question .xml; the long path is cut short in the
        ' label and ends in "...".
        Choose(FormStart.mnuOpenQue, Function() FormStart.OpenFileDialog1, "/My Documents/TSS/a question file with a long nameQin.xml")
        Assert.Equal("\My Documents\TSS\a question file with a long name.xml", QueName)
        Assert.Equal("Question: \My Documents\TSS\a question f...", FormStart.lblQue.Text)
        Dim listed As String() = {}
        Run(Sub() FormStart.mnuOpenQue.PerformClick(), Sub()
                                                           ' Reads the dialog's private file list on the first
                                                           ' tick only, to check which files it offers.
                                                           Dim view = CType(GetType(FileDialog).GetField("mwfFileView", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(FormStart.OpenFileDialog1), ListView)
                                                           If listed.Length = 0 Then listed = view.Items.Cast(Of ListViewItem)().Select(Function(item) item.Text).ToArray()
                                                           ' loneQin.xml has no question file beside it, which
                                                           ' gives the first expected message.
                                                           Pick(FormStart.OpenFileDialog1, "/My Documents/TSS/loneQin.xml")
                                                       End Sub)
        Assert.Contains("a question file with a long name.xml", listed)
        ' A .txt is refused with the second message, and QueName keeps the earlier choice.
        Choose(FormStart.mnuOpenQue, Function() FormStart.OpenFileDialog1, "/My Documents/TSS/notes.txt")
        Assert.Equal({"You have selected a interview logic XML file, but the question text XML file is missing. See Help for more informaiton.",
                      "notes.txt is not a valid Question File."}, Messages)
        Assert.Equal("\My Documents\TSS\a question file with a long name.xml", QueName)
    End Sub

    <Fact>
    Public Sub OpenDataFileTakesADapFileOnly()
        Save("open.dap")
        Save("open.txt")
        FormStart = New formMain
        ' Both paths are picked in turn: the .dap is taken, and the .txt is refused without
        ' changing DataName.
        Choose(FormStart.mnuOpenData, Function() FormStart.OpenFileDialog1, "/My Documents/TSS/open.dap", "/My Documents/TSS/open.txt")
        Assert.Equal("\My Documents\TSS\open.dap", DataName)
        Assert.Equal("Data: \My Documents\TSS\open", FormStart.lblData.Text)
        Assert.Equal({"open.txt is not a valid Data File."}, Messages)
    End Sub

    <Fact>
    Public Sub NewDataFileGetsTheDapExtension()
        QueName = ""
        ' Deleting fresh.dap first means the save dialog names a file that does not exist.
        File.Delete(Folder & "fresh.dap")
        FormStart = New formMain
        ' The name is typed without an extension, and ".dap" is expected to be added.
        Choose(FormStart.mnuNewData, Function() FormStart.SaveFileDialog1, "/My Documents/TSS/fresh")
        Assert.Equal("\My Documents\TSS\fresh.dap", DataName)
        Assert.Equal("Data: \My Documents\TSS\fresh", FormStart.lblData.Text)
        Assert.True(NewDataF)
        Choose(FormStart.mnuNewData, Function() FormStart.SaveFileDialog1, "/My Documents/TSS/fresh.txt")
        Assert.Equal({"The Data File must in format .dap"}, Messages)
        Assert.Equal("\My Documents\TSS\fresh.dap", DataName)
    End Sub

    <Fact>
    Public Sub StartRemembersTheFilesAndStartsTheInterview()
        Dim name = Sample("start")
        QueName = name & ".xml"
        DataName = name & ".dap"
        InterviewerID = "S1"
        ' The globals are set directly rather than through the dialogs.
        QueReady = True
        DataReady = True
        FormStart = New formMain
        FormStart.Show()
        Assert.True(FormStart.btnStart.Visible)
        Press(FormStart.btnStart)
        ' Pressing Start writes the same config format that the first test seeds.
        Assert.Equal({QueName, DataName}, File.ReadAllLines(Folder & "TSSPDACFG.txt"))
        Assert.True(Page().Visible)
        Assert.Equal(1, ShowNo(ShowNoIndex))
    End Sub

    <Fact>
    Public Sub ALockFileStartsItsQuestionFileWithTheFileMenusOff()
        Sample("locked")
        ' The lock file gives only a file name; locked.dap is found beside it, and the last field
        ' False means the Open menu is off.
        Save("TSSPDALOK.txt", "locked.xml")
        Assert.Equal("Question: \My Documents\TSS\locked|Data: \My Documents\TSS\locked|True|False", StartScreen())
        Assert.Equal("\My Documents\TSS\locked.dap", DataName)
        Save("TSSPDALOK.txt", "missing.xml")
        ' Clearing FormStart means StartScreen sees only a form that this run of Main creates.
        FormStart = Nothing
        Assert.Null(StartScreen())
        Assert.Equal({"The Survey System can not find the Question File: missing.xml. Please check your TSSPDALOK.txt."}, Messages)
        ' AutoStart is set back to False so later tests start normally.
        AutoStart = False
    End Sub

    <Fact>
    Public Sub ExitEndsTheProgram()
        FormStart = New formMain
        FormStart.Show()
        Press(FormStart.mnuExit)
        Assert.True(FormStart.IsDisposed)
    End Sub

    <Fact>
    Public Sub AnErrorIsLoggedWithDateAndTime()
        File.Delete(Folder & "TSSPDAERROR.txt")
        ' Absent files make reading fail; the log line must match "Error ReadFileInfo: <text>
        ' <date> <time>".
        StartInterview(Folder & "absent.xml", Folder & "absent.dap")
        Assert.Matches("^Error ReadFileInfo: .+ \S+ \S+", File.ReadAllLines(Folder & "TSSPDAERROR.txt")(0))
        Assert.Equal({"Error Reading the File Infomation. Check or recreate the Question File in The Survey System and start this program again."}, Messages)
        File.Delete(Folder & "TSSPDAERROR.txt")
        ' A directory with the log's name makes the log write fail, so Msg reports that failure;
        ' Finally removes the directory even if Run throws.
        Directory.CreateDirectory(Folder & "TSSPDAERROR.txt")
        Try
            Run(Sub() Msg("Unwritable", False, True))
        Finally
            Directory.Delete(Folder & "TSSPDAERROR.txt")
        End Try
        Assert.StartsWith("Error writing error log ", Messages.Last())
    End Sub
End Class
