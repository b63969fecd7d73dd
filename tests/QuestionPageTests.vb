''' <summary>
''' Drives the question pages of sample questionnaires through whole interviews and checks the
''' record written for them. Sample and StartInterview open an interview, and each test sets
''' controls, moves with NextPage, the back and clear menus, and the finish form's buttons. It then
''' asserts the shown question, the record held in DataString(DataNo), the .dap file and the
''' Messages raised. Dispose runs CloseAll after each test so leftover forms cannot affect the next
''' one.
''' </summary>
Public Class QuestionPageTests
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseAll()
    End Sub

    <Fact>
    Public Sub FindNextReadsStoredAnswersBackAtTheKindsColumns()
        StartInterview(Save("readback.xml", File.ReadAllLines("sample.xml")), Save("readback.dap"))
        ' Answers are written straight into the record: "12 " at columns 6 to 8 for Q2, " 3 5" at
        ' 14 to 17 for Q5's two parts, and "hello" at 18 to 22 for Q6.
        Mid(DataString(DataNo), 6, 3) = "12 "
        Mid(DataString(DataNo), 14, 4) = " 3 5"
        Mid(DataString(DataNo), 18, 5) = "hello"
        CurrentHighestCol = 38
        Dim answers As New List(Of String)
        For Each q In {2, 5, 6}
            ' Setting the index one below q makes FindNext(False) move onto q and load its stored
            ' answer.
            ShowNo(ShowNoIndex) = q - 1
            Run(Sub() FindNext(False))
            answers.Add(Answer(q, 1) & "|" & Answer(q, 2))
        Next
        ' Text answers come back padded to their field width, 20 here, and single-field kinds
        ' leave part 2 empty.
        Assert.Equal({"12 |", " 3| 5", "hello               |"}, answers)
    End Sub

    <Fact>
    Public Sub EveryKindIsWrittenAtItsColumnsAndContinueStartsTheNextRecord()
        Dim name = Sample("kinds")
        StartInterview(name & ".xml", name & ".dap", "T1")
        SubQRadioBtn(1, 1).Checked = True
        NextPage()
        SubQCheckBox(2, 1).Checked = True
        SubQCheckBox(2, 3).Checked = True
        NextPage()
        AGCRadioBtn(3, 1, 1).Checked = True
        AGCRadioBtn(3, 2, 3).Checked = True
        NextPage()
        AnswerText(4).Text = "045"
        NextPage()
        SubQAnswerText(5, 1).Text = "03"
        SubQAnswerText(5, 2).Text = "2"
        NextPage()
        AnswerText(6).Text = "a" & vbLf & "b"
        NextPage()
        NextPage()
        Assert.True(FormF.Visible)
        Press(FormF.btnContinue)
        Dim record = File.ReadAllLines(name & ".dap").Single()
        ' The record reads: number 0001, Q1 1, Q2 "13 " for boxes 1 and 3, grid "13", "045" stored
        ' as " 45", parts " 3" and " 2", the text with its line break turned into a blank and
        ' padded to 20, and interviewer "T1" padded to 4. That makes 41 columns.
        Assert.Equal("00011" & "13 " & "13" & " 45" & " 3 2" & "a b".PadRight(20) & "T1  ", record.Substring(0, 41))
        ' After the answers come a date, a time and two numbers, 62 characters in all.
        Assert.Matches("^ \d\d/\d\d/\d\d  ?\d\d?:\d\d +\d+ *\d+$", record.Substring(41))
        Assert.Equal(62, record.Length)
        ' The question file must have been released, or opening it with FileShare.None throws.
        Using New FileStream(name & ".xml", FileMode.Open, FileAccess.ReadWrite, FileShare.None)
        End Using
        ' Continue starts record 0002 on question 1 with its page showing.
        Assert.Equal(1, ShowNo(ShowNoIndex))
        Assert.StartsWith("0002 ", DataString(DataNo))
        Assert.True(Page().Visible)
    End Sub

    <Fact>
    Public Sub CheckQuesSpecRefusesABadAnswerWithItsMessageAndKeepsThePage()
        ' Q1 is made to require an answer. Each refused page appends one message in order, and the
        ' page stays where it is.
        Dim name = Sample("checks", "<AnswerRequired>0</AnswerRequired>" & vbLf & "    <NumberOfSubQuestions>2</NumberOfSubQuestions>", "<AnswerRequired>1</AnswerRequired>" & vbLf & "    <NumberOfSubQuestions>2</NumberOfSubQuestions>")
        StartInterview(name & ".xml", name & ".dap")
        Messages.Clear()
        NextPage()
        SubQRadioBtn(1, 2).Checked = True
        NextPage()
        For i = 1 To 4
            SubQCheckBox(2, i).Checked = True
        Next
        NextPage()
        SubQCheckBox(2, 4).Checked = False
        NextPage()
        AGCRadioBtn(3, 1, 1).Checked = True
        NextPage()
        AGCRadioBtn(3, 2, 1).Checked = True
        NextPage()
        ' Of the four typed values, only 300 is accepted and stored at columns 11 to 13. The three
        ' before it produce messages four to seven.
        For Each typed In {"abc", "301", "4.25", "300"}
            Run(Sub() AnswerText(4).Text = typed)
            NextPage()
        Next
        NextPage()
        SubQAnswerText(5, 1).Text = "8"
        NextPage()
        Assert.Equal({"Please answer this question.", "You can only choose a maximum of 3 answers.", "Please answer all parts of this question.",
                      "This question requires numeric answers", "This question requires numeric answers", "The highest allowed answer is: 300.", "You can only input max 3 digits.",
                      "Please answer all parts of this question.", "The highest allowed answer is: 7."}, Messages)
        ' Q5 is still shown because 8 in part 1 is above its highest allowed answer.
        Assert.Equal(5, ShowNo(ShowNoIndex))
        Assert.Equal("300", Mid(DataString(DataNo), 11, 3))
    End Sub

    <Fact>
    Public Sub BackKeepsTheAnswersAndClearEmptiesThePage()
        Dim name = Sample("back")
        StartInterview(name & ".xml", name & ".dap")
        SubQRadioBtn(1, 2).Checked = True
        NextPage()
        SubQCheckBox(2, 4).Checked = True
        NextPage()
        ' Two presses of back return to Q1 with its choice still checked. Going forward again
        ' shows Q2's earlier pick restored.
        Press(Page().mnuP)
        Press(Page().mnuP)
        Assert.Equal(1, ShowNo(ShowNoIndex))
        Assert.True(SubQRadioBtn(1, 2).Checked)
        NextPage()
        Assert.True(SubQCheckBox(2, 4).Checked)
        ' The clear menu empties the page, so the next step is refused as unanswered.
        Press(Page().mnuC)
        Assert.False(SubQCheckBox(2, 4).Checked)
        NextPage()
        Assert.Equal("Please answer this question.", Messages.Last())
    End Sub

    <Fact>
    Public Sub AGridOfCheckBoxesIsStoredAndRestoredWhenItsPageIsRebuilt()
        ' The replacements make Q3 a grid of checkboxes with one row at column 9 and another at
        ' column 10.
        Dim name = Sample("grid", "<NumberOfSubQuestions>2</NumberOfSubQuestions>" & vbLf & "    <NumberOfResponses>1</NumberOfResponses>" & vbLf & "    <NumberOfDigits>1</NumberOfDigits>" & vbLf & "    <StartColumn>9</StartColumn>",
                          "<NumberOfSubQuestions>1</NumberOfSubQuestions>" & vbLf & "    <NumberOfResponses>2</NumberOfResponses>" & vbLf & "    <NumberOfDigits>1</NumberOfDigits>" & vbLf & "    <StartColumn>9</StartColumn>",
                          "<SubQuestion><SubID>2</SubID><SubQuestionText>Comfort</SubQuestionText><SubStartColumn>10</SubStartColumn></SubQuestion>", "")
        StartInterview(name & ".xml", name & ".dap")
        SubQRadioBtn(1, 1).Checked = True
        NextPage()
        SubQCheckBox(2, 2).Checked = True
        NextPage()
        AGCCheckBox(3, 1, 1).Checked = True
        AGCCheckBox(3, 1, 3).Checked = True
        NextPage()
        ' Checking columns 1 and 3 of row 1 stores "13" at columns 9 and 10.
        Assert.Equal("13", Mid(DataString(DataNo), 9, 2))
        AnswerText(4).Text = "5"
        For i = 1 To 4
            NextPage()
        Next
        ' After four more pages, Q3's flag is PageStatus.Del, so going back rebuilds its page. The
        ' checks must then come back from the record.
        Assert.Equal(PageStatus.Del, ShowFlag(3))
        For i = 1 To 4
            Press(Page().mnuP)
        Next
        Assert.Equal(3, ShowNo(ShowNoIndex))
        Assert.True(AGCCheckBox(3, 1, 1).Checked And AGCCheckBox(3, 1, 3).Checked And Not AGCCheckBox(3, 1, 2).Checked)
    End Sub

    <Fact>
    Public Sub AGridAnswerChangedOnReturnMarksTheQuestionChanged()
        Dim name = Sample("regrid")
        StartInterview(name & ".xml", name & ".dap")
        SubQRadioBtn(1, 1).Checked = True
        NextPage()
        SubQCheckBox(2, 1).Checked = True
        NextPage()
        AGCRadioBtn(3, 1, 1).Checked = True
        AGCRadioBtn(3, 2, 3).Checked = True
        NextPage()
        Press(Page().mnuP)
        Press(Page().mnuP)
        NextPage()
        ' Re-passing Q2 unchanged must not give it 999.99. Changing Q3's second row on return must
        ' give Q3 999.99.
        Assert.NotEqual(999.99, Question(2).QuestionChanged)
        AGCRadioBtn(3, 2, 2).Checked = True
        NextPage()
        Assert.Equal(999.99, Question(3).QuestionChanged)
        Assert.Equal(4, ShowNo(ShowNoIndex))
        ' Only the evaluation-mode notice appears, so none of these pages was refused.
        Assert.Equal({"You do not have a PDA Station license.  Entering Evaluation Mode."}, Messages)
    End Sub

    <Fact>
    Public Sub ATextAnswerBoxHasALineForEachLineOfItsText()
        ' Q6's text field is widened to 60 characters. Its box must be AFontHeight tall for each
        ' line needed: with 30 characters a line, that is two lines.
        Dim name = Sample("longtext", "<NumberOfDigits>20</NumberOfDigits>", "<NumberOfDigits>60</NumberOfDigits>")
        StartInterview(name & ".xml", name & ".dap")
        Page()
        ShowNo(ShowNoIndex) = 5
        Run(Sub() FindNext(False))
        Assert.Equal(6, ShowNo(ShowNoIndex))
        Page()
        Assert.Equal(AFontHeight * CInt(Math.Ceiling(60 / ACharPerLine)), AnswerText(6).Height)
    End Sub

    <Fact>
    Public Sub AQuestionLabelIsTallEnoughForItsWrappedText()
        Dim name = Sample("wrap", "Which of these do you use to get to work? Choose up to three.", "Which drinks do you like? Up to three.")
        StartInterview(name & ".xml", name & ".dap")
        SubQRadioBtn(1, 1).Checked = True
        NextPage()
        Dim label = Page().QuestionLabel
        Assert.Equal("2: Which drinks do you like? Up to three.", label.Text)
        Using g = label.CreateGraphics()
            ' The label's wrapped text, measured at the label's width, must fit within its height.
            Assert.InRange(g.MeasureString(label.Text, label.Font, label.Width).Height, 0, label.Height)
        End Using
    End Sub

    <Fact>
    Public Sub AutoNextMovesOnOnceTheAnswerIsComplete()
        Dim name = Sample("auto", "<AutoNext>0</AutoNext>", "<AutoNext>1</AutoNext>")
        StartInterview(name & ".xml", name & ".dap")
        ' With AutoNext on, picking a radio button moves on to Q2.
        Run(Sub() SubQRadioBtn(1, 3).PerformClick())
        Assert.Equal(2, ShowNo(ShowNoIndex))
        ' OnClick is invoked through reflection to click the checkbox like a user would. The box
        ' becomes checked, but the interview stays on Q2.
        Run(Sub() GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(SubQCheckBox(2, 1), {EventArgs.Empty}))
        Assert.True(SubQCheckBox(2, 1).Checked)
        Assert.Equal(2, ShowNo(ShowNoIndex))
    End Sub

    <Fact>
    Public Sub APageTallerThanTheScreenScrolls()
        Dim options = String.Concat(Enumerable.Range(5, 20).Select(Function(i) "<SubQuestion><SubID>" & i & "</SubID><SubQuestionText>Option " & i & "</SubQuestionText></SubQuestion>"))
        Dim name = Sample("tall", "<NumberOfSubQuestions>4</NumberOfSubQuestions>", "<NumberOfSubQuestions>24</NumberOfSubQuestions>",
                          "<SubQuestionText>Bicycle</SubQuestionText></SubQuestion>", "<SubQuestionText>Bicycle</SubQuestionText></SubQuestion>" & options)
        StartInterview(name & ".xml", name & ".dap")
        SubQRadioBtn(1, 1).Checked = True
        NextPage()
        Dim shown = Page()
        Assert.True(shown.VScrollBar.Visible)
        ' The page holds 24 options, so it needs a scroll bar. Scrolling to 40 moves the panel up
        ' by 40.
        shown.VScrollBar.Value = 40
        Assert.Equal(-40, shown.Panel.Top)
    End Sub

    <Fact>
    Public Sub FinishAbandonAndExitEndTheInterviewAsTheyShould()
        Dim name = Sample("system")
        StartInterview(name & ".xml", name & ".dap")
        SubQRadioBtn(1, 1).Checked = True
        ' Abandoning writes nothing to the file, while finishing writes record 0001 with answer 2.
        Press(Page().mnuAbandonQ)
        Assert.True(FormF.Visible)
        Press(FormF.btnContinue)
        Assert.Equal("", File.ReadAllText(name & ".dap"))
        SubQRadioBtn(1, 2).Checked = True
        NextPage()
        Press(Page().mnuFinishQ)
        Assert.True(FormF.Visible)
        Press(FormF.btnContinue)
        Assert.StartsWith("00012 ", File.ReadAllText(name & ".dap"))
        SubQRadioBtn(1, 2).Checked = True
        NextPage()
        Press(Page().mnuAbandonQ)
        Press(FormF.btnContinue)
        ' After an abandon, the next record keeps the number 0002 and has no answers.
        Assert.Equal("0002", DataString(DataNo).TrimEnd())
        FormStart = New formMain
        SubQRadioBtn(1, 3).Checked = True
        NextPage()
        ' With timeFinish cleared, exiting disposes the start form. It still writes the record,
        ' whose tail ends in blanks, 0 and a two-place number.
        timeFinish = Nothing
        Press(Page().mnuExit)
        Assert.True(FormStart.IsDisposed)
        Assert.StartsWith("0002", File.ReadAllLines(name & ".dap")(1))
        Assert.Matches("  0[ \d]\d$", File.ReadAllLines(name & ".dap")(1))
    End Sub

    <Fact>
    Public Sub ARecordIsSavedUnderADottedShortDate()
        Dim name = Sample("dotted")
        StartInterview(name & ".xml", name & ".dap")
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        ' German culture formats short dates with dots, but the record must still hold dd/MM/yy
        ' with slashes at offset 42.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Press(Page().mnuFinishQ)
            Press(FormF.btnContinue)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
        Assert.Equal(Today.ToString("dd/MM/yy", Globalization.CultureInfo.InvariantCulture), File.ReadAllText(name & ".dap").Substring(42, 8))
    End Sub

    <Fact>
    Public Sub ChangeToOtherFilesSavesTheRecordAndReturnsToTheStartScreen()
        Dim name = Sample("change")
        StartInterview(name & ".xml", name & ".dap")
        FormStart = New formMain
        Press(Page().mnuFinishQ)
        Press(FormF.btnChange)
        Assert.True(FormStart.Visible)
        Assert.StartsWith("0001 ", File.ReadAllText(name & ".dap"))
        ' Change writes the record and returns to the start form. With no answers, the record ends
        ' with its date, time, 0 and 0.
        Assert.Matches(" \d\d/\d\d/\d\d  ?\d\d?:\d\d +0 +0$", File.ReadAllText(name & ".dap").TrimEnd())
    End Sub

    <Fact>
    Public Sub TheInterviewerIdIsRequiredAndLandsInTheRecord()
        Dim name = Sample("id")
        ' Passing Nothing as the interviewer makes the ID form appear first. An empty ID is
        ' refused with this message, and Clear empties the box.
        StartInterview(name & ".xml", name & ".dap", Nothing)
        Assert.True(InterviewerIDF.Visible)
        Messages.Clear()
        Press(InterviewerIDF.btnOK)
        Assert.Equal({"Please enter your interviewee ID. "}, Messages)
        InterviewerIDF.txtID.Text = "XY"
        Press(InterviewerIDF.btnClear)
        Assert.Equal("", InterviewerIDF.txtID.Text)
        InterviewerIDF.txtID.Text = "AB7"
        Press(InterviewerIDF.btnOK)
        Assert.True(InterviewerIDF.IsDisposed)
        Press(Page().mnuFinishQ)
        Press(FormF.mnuExit)
        ' The ID is padded to four columns and lands at columns 38 to 41.
        Assert.Equal("AB7 ", File.ReadAllText(name & ".dap").Substring(37, 4))
    End Sub

    <Fact>
    Public Sub EvaluationModeRefusesMoreThanTenQuestionsOrRecords()
        ' With eleven questions, opening reports both the evaluation notice and the question
        ' limit.
        Dim name = Sample("eleven", "<NoOfQuestions>7</NoOfQuestions>", "<NoOfQuestions>11</NoOfQuestions>")
        StartInterview(name & ".xml", name & ".dap")
        Assert.Equal({"You do not have a PDA Station license.  Entering Evaluation Mode.", "This questionnaire has more than 10 questions,the maximum allowed in the Evaluation Edition. "}, Messages)
        name = Sample("full")
        ' A file that already holds ten records is refused. The same QuestionPage instance must
        ' remain, so no new interview was built.
        File.WriteAllLines(name & ".dap", Enumerable.Range(1, 10).Select(Function(i) i.ToString("0000")))
        Dim pages = QuestionPage
        StartInterview(name & ".xml", name & ".dap")
        Assert.Equal("This data file already has 10 questionnaires, the maximum allowed in the Evaluation Edition.", Messages.Last())
        Assert.Same(pages, QuestionPage)
    End Sub
End Class
