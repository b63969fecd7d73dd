''' <summary>
''' Runs whole interviews over generated questionnaires to check how logic records steer and reshape
''' them. Choice, Field and Logic build the question and logic XML, and Start writes both files
''' under a fresh name and opens the interview on them. Each test then sets controls, steps with
''' NextPage and the back menu, and asserts the question shown through ShowNo(ShowNoIndex), the
''' option texts through Texts, the stored record through DataString(DataNo) and the reported
''' Messages. xUnit calls Dispose after each test, and that runs CloseAll so the forms of one test
''' do not carry into the next.
''' </summary>
Public Class LogicTests
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseAll()
    End Sub

    ''' <summary>A kind 1, 4 or 8 question whose options start at one column, one digit each.</summary>
    Private Function Choice(ByVal id As Integer, ByVal kind As Integer, ByVal text As String, ByVal responses As Integer, ByVal ParamArray options() As String) As String
        ' StartColumn is id × 5, so question 3 starts at column 15, and options get SubIDs 1 to n
        ' in the order they are passed.
        Return "<Question><ID>" & id & "</ID><QuestionText>" & text & "</QuestionText><Kind>" & kind & "</Kind><AnswerRequired>0</AnswerRequired>" &
            "<NumberOfSubQuestions>" & options.Length & "</NumberOfSubQuestions><NumberOfResponses>" & responses & "</NumberOfResponses>" &
            "<NumberOfDigits>1</NumberOfDigits><StartColumn>" & (id * 5) & "</StartColumn>" &
            String.Concat(options.Select(Function(o, i) "<SubQuestion><SubID>" & (i + 1) & "</SubID><SubQuestionText>" & o & "</SubQuestionText></SubQuestion>")) & "</Question>"
    End Function

    ''' <summary>A kind 5 question with two-digit parts (none: one field), or a kind 7 text.</summary>
    Private Function Field(ByVal id As Integer, ByVal kind As Integer, ByVal text As String, ByVal ParamArray parts() As String) As String
        ' Kind 7 gets five digits and any other kind gets two. Parts sit two columns apart from id
        ' × 5, so question 2's parts start at 10, 12 and 14. With no parts, kind 5 still gets one
        ' sub-question at its own start column, while kind 7 gets none.
        Return "<Question><ID>" & id & "</ID><QuestionText>" & text & "</QuestionText><Kind>" & kind & "</Kind><AnswerRequired>0</AnswerRequired>" &
            "<NumberOfSubQuestions>" & parts.Length & "</NumberOfSubQuestions><NumberOfResponses>1</NumberOfResponses>" &
            "<NumberOfDigits>" & If(kind = 7, 5, 2) & "</NumberOfDigits><StartColumn>" & (id * 5) & "</StartColumn>" &
            If(parts.Length = 0, If(kind = 7, "", "<SubQuestion><SubID>1</SubID><SubQuestionText>0</SubQuestionText><SubStartColumn>" & (id * 5) & "</SubStartColumn></SubQuestion>"),
               String.Concat(parts.Select(Function(o, i) "<SubQuestion><SubID>" & (i + 1) & "</SubID><SubQuestionText>" & o & "</SubQuestionText><SubStartColumn>" & (id * 5 + i * 2) & "</SubStartColumn></SubQuestion>"))) & "</Question>"
    End Function

    ''' <summary>One logic record; fields are given as name, value pairs after tbl, LogicID and typ.</summary>
    Private Function Logic(ByVal tbl As Integer, ByVal id As Integer, ByVal typ As Integer, ByVal ParamArray fields() As String) As String
        Dim xml = "<Logic><tbl>" & tbl & "</tbl><LogicID>" & id & "</LogicID><typ>" & typ & "</typ>"
        ' Fields must come in name, value pairs. An odd count makes fields(i + 1) run past the end
        ' of the array.
        For i = 0 To fields.Length - 1 Step 2
            xml &= "<" & fields(i) & ">" & fields(i + 1) & "</" & fields(i) & ">"
        Next
        Return xml & "</Logic>"
    End Function

    ''' <summary>Writes the question and logic files and starts the interview on them.</summary>
    Private Sub Start(ByVal questions() As String, ByVal ParamArray logic() As String)
        ' DataLength allows five columns per question plus five, so four questions give 25, which
        ' matches the id × 5 start columns used by Choice and Field.
        Dim header = "<?xml version=""1.0""?>" & vbLf & "<Questionnaire>" & vbLf & "  <FileInfo>" & vbLf &
            "    <NoOfQuestions>" & questions.Length & "</NoOfQuestions>" & vbLf & "    <Language>European</Language>" & vbLf &
            "    <StudyName>Logic</StudyName>" & vbLf & "    <DataLength>" & (questions.Length * 5 + 5) & "</DataLength>" & vbLf &
            "    <RecordDate>0</RecordDate>" & vbLf & "    <AnswerDig>4</AnswerDig>" & vbLf & "    <AutoNext>0</AutoNext>" & vbLf &
            "    <QuestionSize>9</QuestionSize>" & vbLf & "    <AnswerSize>9</AnswerSize>" & vbLf & "  </FileInfo>" & vbLf
        ' Each interview gets files of its own.
        Dim name = "logic" & Guid.NewGuid().ToString("N")
        Save(name & "Qin.xml", "<?xml version=""1.0""?>", "<LogicFile>", String.Concat(logic), "</LogicFile>")
        StartInterview(Save(name & ".xml", header & String.Join(vbLf, questions) & vbLf & "</Questionnaire>"), Save(name & ".dap"))
        ' Clearing here drops whatever opening the interview reported, such as the evaluation-mode
        ' notice, so each test sees only its own messages.
        Messages.Clear()
    End Sub

    Private Function Texts(ByVal q As Integer) As String()
        ' Reads sub-questions 1 to NumberOfSubQuestions from the loaded question, so the result
        ' reflects any reordering or carry-forward the interview applied.
        Return Enumerable.Range(1, Question(q).NumberOfSubQuestions).Select(Function(i) Question(q).SubQuestion(i).SubQuestionText).ToArray()
    End Function

    <Fact>
    Public Sub SkipOnAnswersFollowsTheAndChain()
        ' Q1 offers a, b and c. Choosing a shows Q2 next, while choosing b skips ahead to Q4.
        Start({Choice(1, 4, "Q1", 3, "a", "b", "c"), Choice(2, 8, "Q2", 0), Choice(3, 8, "Q3", 0), Choice(4, 8, "Q4", 0)},
              Logic(1, 1, 2, "R1", "4", "v1", "1", "v2", "Y"), Logic(1, 2, 2, "R1", "4", "v1", "2", "v2", "N"))
        SubQCheckBox(1, 1).Checked = True
        NextPage()
        Assert.Equal(2, ShowNo(ShowNoIndex))
        Press(Page().mnuP)
        SubQCheckBox(1, 2).Checked = True
        NextPage()
        Assert.Equal(4, ShowNo(ShowNoIndex))
        ' Opening the logic file with FileShare.None throws if the interview still holds it open,
        ' so this asserts the file was released.
        Using New FileStream(FileQinName, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
        End Using
    End Sub

    <Fact>
    Public Sub SkipOnAFormulaEvaluatesItsComparison()
        ' The &lt; keeps the question file well-formed XML. An answer of 6 to Q1 lands on Q3,
        ' while 2 to Q1 and then 2 to Q2 lands on Q4.
        Start({Field(1, 5, "Q1"), Field(2, 5, "Q2"), Choice(3, 8, "Q3", 0), Choice(4, 8, "Q4", 0)},
              Logic(1, 1, 3, "R1", "3", "v1", "Q*2>10", "v2", "N"), Logic(2, 2, 3, "R1", "4", "v1", "Q+E&lt;5", "R2", "1", "R3", "1", "v2", "N"))
        AnswerText(1).Text = "6"
        NextPage()
        Assert.Equal(3, ShowNo(ShowNoIndex))
        Press(Page().mnuP)
        AnswerText(1).Text = "2"
        NextPage()
        AnswerText(2).Text = "2"
        NextPage()
        Assert.Equal(4, ShowNo(ShowNoIndex))
        ' The calls in between must leave nothing behind that changes a later result: 10-3 still
        ' gives 7 after four evaluations of 5.
        evaluate("10-3")
        For i = 1 To 4
            evaluate("5")
        Next
        Assert.Equal(7.0, evaluate("10-3"))
    End Sub

    <Fact>
    Public Sub AvoidPassesOverQuestionsAlongTheChain()
        ' Choosing a on Q1 shows Q2, while choosing b passes over Q2 and Q3 and lands on Q4.
        Start({Choice(1, 1, "Q1", 1, "a", "b"), Choice(2, 8, "Q2", 0), Choice(3, 8, "Q3", 0), Choice(4, 8, "Q4", 0)},
              Logic(2, 1, 7, "R1", "3", "R2", "1", "R3", "1", "v1", "2", "v2", "N"), Logic(3, 2, 7, "R1", "4", "R2", "1", "R3", "1", "v1", "2", "v2", "N"))
        SubQRadioBtn(1, 1).Checked = True
        NextPage()
        Assert.Equal(2, ShowNo(ShowNoIndex))
        Press(Page().mnuP)
        SubQRadioBtn(1, 2).Checked = True
        NextPage()
        Assert.Equal(4, ShowNo(ShowNoIndex))
    End Sub

    <Fact>
    Public Sub ARandomBlockShowsEachQuestionOnceAndKeepsItsOrderGoingBack()
        Start(Enumerable.Range(1, 7).Select(Function(q) Choice(q, 8, "Q" & q, 0)).ToArray(), Logic(2, 1, 6, "R1", "6", "R2", "2", "v2", "N"))
        Dim shown As New List(Of Integer)
        For i = 1 To 5
            NextPage()
            shown.Add(ShowNo(ShowNoIndex))
        Next
        ' The five pages after Q1 show each of Q2 to Q6 exactly once, in some order.
        Assert.Equal({2, 3, 4, 5, 6}, shown.OrderBy(Function(q) q))
        ' The shuffle keeps neighbours together in pairs with Q6 last, so an order such as 4, 5,
        ' 2, 3, 6 passes, while 3, 2, 4, 5, 6 fails.
        Assert.Equal({shown(0) + 1, shown(2) + 1, 6}, {shown(1), shown(3), shown(4)})
        ' Back from the fifth shown page returns to the fourth shown page rather than the question
        ' numbered one lower, and going forward replays the same order before Q7.
        Press(Page().mnuP)
        Assert.Equal(shown(3), ShowNo(ShowNoIndex))
        NextPage()
        Assert.Equal(shown(4), ShowNo(ShowNoIndex))
        NextPage()
        Assert.Equal(7, ShowNo(ShowNoIndex))
        For i = 1 To 6
            Press(Page().mnuP)
        Next
        ' Six presses of back from Q7 reach Q1. Once the interview is back before the block,
        ' RandomBegin and PageRandom(3) must both be false.
        Assert.Equal(1, ShowNo(ShowNoIndex))
        Assert.False(RandomBegin)
        Assert.False(PageRandom(3))
    End Sub

    <Fact>
    Public Sub OptionsComeInRandomOrderKeepingTheLastFixedAndCategoriesTogether()
        ' Q2 is rebuilt by text replacement into two categories: a1 and a2 with CategoryID 1, and
        ' b1 and b2 with CategoryID 2.
        Dim categories = Choice(2, 1, "Q2", 1, "a1", "a2", "b1", "b2").Replace("</StartColumn>", "</StartColumn><MCCategories>1</MCCategories><NumberOfCategories>2</NumberOfCategories>")
        For Each o In {"a1", "a2", "b1", "b2"}
            categories = categories.Replace(o & "</SubQuestionText>", o & "</SubQuestionText><CategoryID>" & If(o.StartsWith("a"), 1, 2) & "</CategoryID><CategoryLabel>" & o.Substring(0, 1) & "</CategoryLabel>")
        Next
        Start({Choice(1, 1, "Q1", 1, "a", "b", "c", "d", "e", "f", "none"), categories},
              Logic(1, 1, 5, "R1", "1", "v2", "N"), Logic(2, 2, 5, "R1", "0", "v2", "N"))
        Dim first = Texts(1)
        ' The first six options may come in any order, but none must stay seventh.
        Assert.Equal({"a", "b", "c", "d", "e", "f"}, first.Take(6).OrderBy(Function(t) t))
        Assert.Equal("none", first(6))
        ' The test picks c wherever it landed on screen. Column 5, which is Q1's start column,
        ' must then hold 3, c's position in the file and not its position on screen.
        SubQRadioBtn(1, Array.IndexOf(first, "c") + 1).Checked = True
        NextPage()
        Assert.Equal("3", Mid(DataString(DataNo), 5, 1))
        Dim second = String.Concat(Texts(2).Select(Function(t) t.Substring(0, 1)))
        ' Only the first letters are compared, so each category's options must stay adjacent,
        ' whichever category comes first.
        Assert.Contains(second, {"aabb", "bbaa"})
    End Sub

    <Fact>
    Public Sub CarryForwardTakesTheChosenOrUnchosenOptions()
        Start({Choice(1, 4, "Q1", 3, "a", "b", "c", "none"), Choice(2, 4, "Q2", 3, "a", "b", "c", "none"), Choice(3, 4, "Q3", 3, "a", "b", "c", "none"),
               Choice(4, 4, "Q4", 3, "a", "b", "c", "none", "dk"), Choice(5, 4, "Q5", 3, "a", "b", "c", "none", "dk", "na")},
              Logic(2, 1, 10, "R1", "1", "R2", "1", "v2", "N"), Logic(3, 2, 10, "R1", "1", "R2", "1", "v2", "Y"),
              Logic(4, 3, 10, "R1", "1", "R2", "2", "v2", "N"), Logic(5, 4, 10, "R1", "1", "R2", "2", "v2", "N"))
        ' Q1's picks are a, c and none, and b is left unchosen.
        SubQCheckBox(1, 1).Checked = True
        SubQCheckBox(1, 3).Checked = True
        SubQCheckBox(1, 4).Checked = True
        NextPage()
        Assert.Equal({"a", "c", "none"}, Texts(2))
        ' The second checkbox on Q2's page reads c, so the page itself is built from the carried
        ' options and not only the question data.
        Assert.Equal("c", Page().Panel.Controls.OfType(Of CheckBox)().ElementAt(1).Text)
        NextPage()
        ' Q3 takes the unchosen b, with none still last.
        Assert.Equal({"b", "none"}, Texts(3))
        NextPage()
        ' Q4's and Q5's own trailing options, dk and na, are kept after the carried a, c and none.
        Assert.Equal({"a", "c", "none", "dk"}, Texts(4))
        NextPage()
        Assert.Equal({"a", "c", "none", "dk", "na"}, Texts(5))
    End Sub

    <Fact>
    Public Sub PipingPutsAnEarlierAnswerInTheTextAgainWhenItChanges()
        ' Each && in Q4's text (escaped as &amp;&amp;) takes an earlier answer, and Q5's first
        ' option takes one too. Q1 is shown reversed by its typ 15 record, so its first button is
        ' blue.
        Start({Choice(1, 1, "Q1", 1, "red", "blue"), Field(2, 7, "Q2"), Field(3, 5, "Q3", "x", "y"),
               Field(4, 5, "You chose &amp;&amp;, said &amp;&amp;, counted &amp;&amp;."), Choice(5, 1, "Q5", 1, "&amp;&amp; again", "never"), Choice(6, 8, "Q6", 0)},
              Logic(1, 1, 15, "R1", "0", "v2", "N"), Logic(4, 2, 9, "R1", "1", "R3", "1", "v2", "N"), Logic(4, 3, 9, "R1", "2", "v2", "N"),
              Logic(4, 4, 9, "R1", "3", "R3", "2", "v2", "N"), Logic(5, 5, 9, "R1", "1", "R3", "1", "v2", "N"))
        SubQRadioBtn(1, 1).Checked = True
        NextPage()
        AnswerText(2).Text = "hi"
        NextPage()
        ' Only part y is answered, and its 7 is what the third placeholder shows.
        SubQAnswerText(3, 2).Text = "7"
        NextPage()
        Assert.Equal("You chose blue, said hi, counted 7.", Question(4).QuestionText)
        Assert.Equal("You chose blue, said hi, counted 7.", Page().QuestionLabel.Text)
        AnswerText(4).Text = "1"
        NextPage()
        Assert.Equal({"blue again", "never"}, Texts(5))
        SubQRadioBtn(5, 1).Checked = True
        NextPage()
        ' From Q6, four presses of back reach Q2. Changing Q2 to yo must refresh Q4's label when
        ' it is shown again, and Q5's earlier pick must still be checked.
        For i = 1 To 4
            Press(Page().mnuP)
        Next
        AnswerText(2).Text = "yo"
        For i = 1 To 2
            NextPage()
        Next
        Assert.Equal("You chose blue, said yo, counted 7.", Page().QuestionLabel.Text)
        NextPage()
        Assert.True(SubQRadioBtn(5, 1).Checked)
    End Sub

    <Fact>
    Public Sub InvertedOptionsKeepTheLastFixedAndTheirOrderInEveryVisit()
        Start({Choice(1, 1, "Q1", 1, "a", "b", "c", "none"), Field(2, 5, "Q2", "work", "sleep", "play"), Choice(3, 8, "Q3", 0)},
              Logic(1, 1, 15, "R1", "1", "v2", "N"), Logic(2, 2, 15, "R1", "0", "v2", "N"))
        ' Q1 comes reversed with none kept last, while Q2 reverses all three of its parts.
        Assert.Equal({"c", "b", "a", "none"}, Texts(1))
        NextPage()
        Assert.Equal({"play", "sleep", "work"}, Texts(2))
        ' The values go into the parts as displayed: play 3, sleep 8, work 9.
        SubQAnswerText(2, 1).Text = "3"
        SubQAnswerText(2, 2).Text = "8"
        SubQAnswerText(2, 3).Text = "9"
        NextPage()
        ' Going back two pages and forward again checks that the reversed order survives a revisit
        ' without moving the answers.
        Press(Page().mnuP)
        Press(Page().mnuP)
        NextPage()
        NextPage()
        ' Q2 starts at column 10 with two digits per part, stored in file order work, sleep, play.
        ' That gives " 9", " 8" and " 3".
        Assert.Equal(" 9 8 3", Mid(DataString(DataNo), 10, 6))
        NextPage()
        ' Continue opens the next interview. Q1 must still come reversed, and only one question
        ' form may be open.
        Press(FormF.btnContinue)
        Assert.Equal({"c", "b", "a", "none"}, Texts(1))
        Assert.Single(Application.OpenForms.OfType(Of FormQuesDisplay)())
    End Sub

    <Fact>
    Public Sub ATotalPartSumsTheOthersAndMustMeetItsTarget()
        Start({Field(1, 5, "Q1", "x", "y", "total"), Choice(2, 8, "Q2", 0)}, Logic(1, 1, 8, "R1", "10", "v1", "1", "v2", "Y"))
        Assert.True(Question(1).TotalInLast)
        ' A two-character answer fills the two-digit part, so with AutoNext on, focus moves to
        ' part 2.
        FileInfo.AutoNext = True
        Run(Sub() SubQAnswerText(1, 1).Text = "10")
        Assert.True(SubQAnswerText(1, 2).Focused)
        FileInfo.AutoNext = False
        ' After 3 and 4 are entered, the total part fills itself with 7 and cannot be edited.
        Run(Sub() SubQAnswerText(1, 1).Text = "3")
        Run(Sub() SubQAnswerText(1, 2).Text = "4")
        Assert.Equal("7", SubQAnswerText(1, 3).Text)
        Assert.True(SubQAnswerText(1, 3).ReadOnly)
        NextPage()
        ' 7 is not the target of 10, so the page is refused with this message. Changing y to 7
        ' makes 3 + 7 = 10, which passes.
        Assert.Equal({"Total must be equal to 10"}, Messages)
        Run(Sub() SubQAnswerText(1, 2).Text = "7")
        NextPage()
        Assert.Equal(2, ShowNo(ShowNoIndex))
        Dim results As New List(Of Boolean)
        ' Against the current total of 10, the v1 values 2 to 5 give False, True, False, True.
        ' Only the two False results add a message, which follows the earlier "equal to" one.
        For Each v1 In {"2", "3", "4", "5"}
            Dim record As New ClassLogic With {.typ = 8, .R1 = 10, .v1 = v1}
            Run(Sub() results.Add(LogicBoolean(record, 1)))
        Next
        Assert.Equal({False, True, False, True}, results)
        Assert.Equal({"Total must be equal to 10", "Total must be more than 10", "Total must be less than 10"}, Messages)
    End Sub

    <Fact>
    Public Sub EachPartMustDifferAndAnExclusiveOptionStandsAlone()
        ' Q3 becomes a kind 3 grid with rows tea and coffee at columns 15 and 16, and two columns
        ' valued 1 and 2.
        Dim grid = Choice(3, 3, "Q3", 1, "tea", "coffee").Replace("</StartColumn>", "</StartColumn><Heading>H</Heading><NumberOfColumn>2</NumberOfColumn>").
            Replace("tea</SubQuestionText>", "tea</SubQuestionText><SubStartColumn>15</SubStartColumn>").Replace("coffee</SubQuestionText>", "coffee</SubQuestionText><SubStartColumn>16</SubStartColumn>").
            Replace("</Question>", "<Column><ColumnID>1</ColumnID><ColumnText>1st</ColumnText><ColumnValue>1</ColumnValue></Column><Column><ColumnID>2</ColumnID><ColumnText>2nd</ColumnText><ColumnValue>2</ColumnValue></Column></Question>")
        Start({Field(1, 5, "Q1", "x", "y"), Choice(2, 4, "Q2", 3, "a", "b", "none"), grid, Choice(4, 8, "Q4", 0)},
              Logic(1, 1, 17, "v2", "N"), Logic(2, 2, 21, "R1", "3", "v2", "N"), Logic(3, 3, 17, "v2", "N"))
        ' Each page is first refused and then fixed. Equal parts 4 and 4 are refused, then 5
        ' passes. The picks a and none are refused, then none alone passes. Both grid rows in
        ' column 1 are refused, then row 2 in column 2 passes, ending on Q4.
        SubQAnswerText(1, 1).Text = "4"
        SubQAnswerText(1, 2).Text = "4"
        NextPage()
        SubQAnswerText(1, 2).Text = "5"
        NextPage()
        SubQCheckBox(2, 1).Checked = True
        SubQCheckBox(2, 3).Checked = True
        NextPage()
        SubQCheckBox(2, 1).Checked = False
        NextPage()
        AGCRadioBtn(3, 1, 1).Checked = True
        AGCRadioBtn(3, 2, 1).Checked = True
        NextPage()
        AGCRadioBtn(3, 2, 2).Checked = True
        NextPage()
        Assert.Equal({"Please give a different answer to each part.", "'none' can only be picked as the only choice.", "Please give a different answer to each part."}, Messages)
        Assert.Equal(4, ShowNo(ShowNoIndex))
    End Sub

    <Fact>
    Public Sub ACalculationFillsInItsTargetQuestionAgainWhenItChanges()
        ' An answer of 20 fills Q2 with 41. After going back and changing the answer to 10, Q2 is
        ' worked out again as 21 rather than keeping 41.
        Start({Field(1, 5, "Q1"), Field(2, 5, "Q2"), Choice(3, 8, "Q3", 0)}, Logic(1, 1, 11, "R3", "2", "R6", "1", "v1", "1-50", "v2", "Q*2+1"))
        AnswerText(1).Text = "20"
        NextPage()
        Assert.Equal("41", AnswerText(2).Text)
        NextPage()
        Press(Page().mnuP)
        Press(Page().mnuP)
        AnswerText(1).Text = "10"
        NextPage()
        Assert.Equal("21", AnswerText(2).Text)
    End Sub

    <Fact>
    Public Sub AJumpPastTheLastQuestionEndsTheInterview()
        ' The jump target of 99 lies past the two questions, so picking a ends the interview and
        ' shows the finish form.
        Start({Choice(1, 1, "Q1", 1, "a", "b"), Choice(2, 8, "Q2", 0)}, Logic(1, 1, 2, "R1", "99", "v1", "1", "v2", "N"))
        SubQRadioBtn(1, 1).Checked = True
        NextPage()
        Assert.True(FormF.Visible)
    End Sub

    <Fact>
    Public Sub ARandomBlockAtTheFirstQuestionStartsOnItsFirstShuffledQuestion()
        Dim shown As New List(Of String)
        For i = 1 To 4
            ' Four separate interviews are run because the shuffle can start on Q1 by chance. Each
            ' first page's number must match its label, and at least one run must start elsewhere.
            Start(Enumerable.Range(1, 4).Select(Function(q) Choice(q, 8, "Q" & q, 0)).ToArray(), Logic(1, 1, 6, "R1", "3", "R2", "1", "v2", "N"))
            shown.Add(ShowNo(ShowNoIndex) & ":" & Page().QuestionLabel.Text)
            ' The forms are closed between runs because each Start opens a new interview.
            CloseAll()
        Next
        Assert.All(shown, Sub(s) Assert.Matches("^(\d):Q\1$", s))
        Assert.Contains(shown, Function(s) Not s.StartsWith("1:"))
    End Sub
End Class
