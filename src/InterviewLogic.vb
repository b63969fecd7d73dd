''' <summary>
''' Runs the survey's per-question logic. It loads each question's logic rows from the questionnaire
''' file, then uses them to decide which question is shown, how its subquestions are ordered,
''' filtered or filled in, whether its answers are accepted, and which question comes next.
''' ReadLogic fills GlobalPDATSS.LogicQuestion, and every other routine reads from it:
''' LogicBeforeIntSet may return a different question than the one requested, QuestionPrepareSet
''' rewrites the question in place, LogicBooleanSet validates its answers and LogicAfterIntSet picks
''' the next question. Random blocks live in shared GlobalPDATSS state: random sets up RandomOrder,
''' BeginRandom and MaxRandom, while avoid and LogicAfterIntSet advance RandomStep and clear
''' RandomBegin. Conditions chained with v2 'Y' are combined across consecutive rows through the two
''' module fields, and each routine catches its own errors, reports them through GlobalPDATSS.Msg
''' and returns a fallback value.
''' </summary>
Module InterviewLogic

#Region "Variables of Skip and Next Slash"


    ''' <summary>
    ''' Carries the state of a chain of skip conditions from one LogicAfterInt call to the next. A
    ''' 'Y' row sets CaseWait while the chain is true so far, or CaseFalse. The closing row turns
    ''' that into CaseTrue or back to NoCase, and CaseTrue triggers the jump and is reset to NoCase.
    ''' Only LogicAfterInt writes it.
    ''' </summary>
    Public SkipAndNextQ As GlobalPDATSS.AndNextQ

    ''' <summary>
    ''' Same chain state as SkipAndNextQ, kept separately for avoid rows so that skip and avoid
    ''' chains do not disturb each other; only avoid reads and writes it.
    ''' </summary>
    Public AvoidAndNextQ As GlobalPDATSS.AndNextQ

#End Region

#Region "Read Logic"
    ''' <summary>
    ''' Loads the logic rows of question QuestionNo into GlobalPDATSS.LogicQuestion. Rows are read
    ''' by consecutive IDs starting from the first row found for the question. Reading stops at the
    ''' first missing ID or the first row whose tbl differs, so one question's rows must have
    ''' contiguous IDs. An error is reported and can leave the entry partly filled, without
    ''' NumberOfLogic assigned.
    ''' </summary>
    Public Sub ReadLogic(ByVal QuestionNo As Integer)
        Try
            ''new logic reading from question table instead of question text
            Dim tmpLogic As ClassLogic
            Dim tmpLogicOut As ClassLogic
            Dim logicContinue As Boolean
            Dim logicNum As Integer
            Dim i As Integer

            ' The entry is replaced even if it was loaded before, so calling ReadLogic again
            ' always rereads the rows from file.
            GlobalPDATSS.LogicQuestion(QuestionNo) = New ClassQuestionLogic

            ' Finds the first logic row for this question; Nothing means the question has no logic
            ' and NumberOfLogic becomes 0.
            tmpLogic = ReadXMLFile.ReadLogicByTbl(GlobalPDATSS.FileQinName, QuestionNo)

            If Not tmpLogic Is Nothing Then  ''check logic exist

                logicContinue = True
                logicNum = 0
                ' Rereads that first row by its ID so the loop below treats it exactly like every
                ' following row.
                tmpLogicOut = ReadXMLFile.ReadLogicByID(GlobalPDATSS.FileQinName, tmpLogic.LogicID)

                While Not tmpLogicOut Is Nothing And logicContinue
                    ' The first row whose tbl differs from the first row's ends the list. Example:
                    ' first LogicID 40, with rows 40 and 41 sharing its tbl and row 42 not, gives
                    ' NumberOfLogic = 2.
                    If tmpLogicOut.tbl = tmpLogic.tbl Then
                        GlobalPDATSS.LogicQuestion(QuestionNo).Logic(logicNum) = tmpLogicOut
                        ' Type 7 is avoid. With several avoid rows only the index of the last one
                        ' stays in AvoidNo, while LogicBeforeIntSet still loops over all of them.
                        If tmpLogicOut.typ = 7 Then ''check if it is avoid
                            GlobalPDATSS.LogicQuestion(QuestionNo).AvoidFlag = True
                            GlobalPDATSS.LogicQuestion(QuestionNo).AvoidNo = logicNum
                        End If
                        ' Type 6 opens a random block running from this question to R1.
                        ' LogicBeforeIntSet and avoid later read the logic of every question in
                        ' that block, so those rows are loaded now.
                        If tmpLogicOut.typ = 6 Then ''check if it is random
                            GlobalPDATSS.LogicQuestion(QuestionNo).RandomFlag = True
                            GlobalPDATSS.LogicQuestion(QuestionNo).RandomNo = logicNum
                            For i = QuestionNo + 1 To GlobalPDATSS.LogicQuestion(QuestionNo).Logic(logicNum).R1
                                ' Questions already loaded are skipped, which keeps the recursion
                                ' from rereading a question; loading happens only when QinExists
                                ' is set.
                                If GlobalPDATSS.QinExists And GlobalPDATSS.LogicQuestion(i) Is Nothing Then
                                    GlobalPDATSS.LogicQuestion(i) = New ClassQuestionLogic
                                    ReadLogic(i)
                                End If

                            Next
                        End If
                        logicNum += 1
                        ' The next candidate is the row whose ID is logicNum past the first row's
                        ' ID.
                        tmpLogicOut = ReadXMLFile.ReadLogicByID(GlobalPDATSS.FileQinName, tmpLogic.LogicID + logicNum)
                    Else
                        logicContinue = False
                    End If
                End While
                GlobalPDATSS.LogicQuestion(QuestionNo).NumberOfLogic = logicNum
            Else
                GlobalPDATSS.LogicQuestion(QuestionNo).NumberOfLogic = 0
            End If

        Catch ex As Exception
            GlobalPDATSS.Msg("Error when ReadLogic " & ex.Message, False, True)
        End Try

    End Sub


#End Region

#Region " Logic Before Interview - Setting Current Question if there is Avoid and Random Logic "

    ''' <summary>
    ''' This function populates all the previous logic recorded and stores into an object variable which cab be used by the moving programs
    ''' </summary>
    ''' <param name="QuestionNo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function LogicBeforeIntSet(ByVal QuestionNo As Integer) As Integer
        Dim logicNum As Integer
        Dim changeBefore As Integer
        Dim changeFlag As Integer

        Try
            ' Returns the question to show when QuestionNo is requested; with no logic, or on
            ' error, it is QuestionNo itself. Random blocks are started here and avoid rows are
            ' applied. A changed result is fed back through this function, so chained avoid jumps
            ' are followed.
            changeBefore = QuestionNo

            If GlobalPDATSS.LogicQuestion(QuestionNo).NumberOfLogic > 0 Then ''if has logic in the question

                ' random sets PageRandom for every question of the block, so the order is drawn
                ' only the first time a block question with a random row is reached. Later visits
                ' keep the existing RandomOrder.
                If GlobalPDATSS.LogicQuestion(QuestionNo).RandomFlag And Not GlobalPDATSS.PageRandom(QuestionNo) Then
                    GlobalPDATSS.RandomOrder = random(GlobalPDATSS.LogicQuestion(QuestionNo).Logic(GlobalPDATSS.LogicQuestion(QuestionNo).RandomNo), QuestionNo)
                    GlobalPDATSS.RandomBegin = True
                    GlobalPDATSS.RandomStep = 0
                End If

                ' At the first step of a block, the question shown is the first one in the random
                ' order, not QuestionNo, so its avoid row is tested first. Only when it has none
                ' is QuestionNo's own avoid row used.
                If GlobalPDATSS.RandomStep = 0 And GlobalPDATSS.RandomBegin Then

                    If GlobalPDATSS.LogicQuestion(GlobalPDATSS.BeginRandom + GlobalPDATSS.RandomOrder(0)).AvoidFlag Then  ''the first item of random has avoid logic

                        changeBefore = avoid(GlobalPDATSS.LogicQuestion(GlobalPDATSS.BeginRandom + GlobalPDATSS.RandomOrder(0)).Logic(GlobalPDATSS.LogicQuestion(GlobalPDATSS.BeginRandom + GlobalPDATSS.RandomOrder(0)).AvoidNo), GlobalPDATSS.BeginRandom + GlobalPDATSS.RandomOrder(0))

                    ElseIf GlobalPDATSS.LogicQuestion(QuestionNo).AvoidFlag Then ''the first item of random has no avoid logic but the begin question has avoid logic

                        changeBefore = avoid(GlobalPDATSS.LogicQuestion(QuestionNo).Logic(GlobalPDATSS.LogicQuestion(QuestionNo).AvoidNo), QuestionNo)

                    End If


                Else

                    ' Outside the first random step, the question's avoid rows are tried in order
                    ' until one of them moves away from QuestionNo.
                    If GlobalPDATSS.LogicQuestion(QuestionNo).AvoidFlag Then
                        changeFlag = changeBefore
                        For logicNum = 0 To GlobalPDATSS.LogicQuestion(QuestionNo).NumberOfLogic - 1
                            If GlobalPDATSS.LogicQuestion(QuestionNo).Logic(logicNum).typ = 7 Then  'avoid
                                changeBefore = avoid(GlobalPDATSS.LogicQuestion(QuestionNo).Logic(logicNum), QuestionNo)
                                If GlobalPDATSS.LogicQuestion(QuestionNo).Logic(logicNum) Is Nothing Or changeBefore <> QuestionNo Then
                                    Exit For
                                End If
                            End If
                        Next
                        ' A move is followed recursively so that the target's own random and avoid
                        ' logic also applies, and its logic is loaded first if missing. Targets
                        ' past the last question are returned at once.
                        If changeFlag <> changeBefore Then
                            If changeBefore > GlobalPDATSS.FileInfo.NoOfQuestions Then Return changeBefore
                            If GlobalPDATSS.QinExists And GlobalPDATSS.LogicQuestion(changeBefore) Is Nothing Then
                                GlobalPDATSS.LogicQuestion(changeBefore) = New ClassQuestionLogic
                                ReadLogic(changeBefore)
                            End If
                            changeBefore = LogicBeforeIntSet(changeBefore)
                        End If
                    End If

                End If

                ' At the first random step, when the first block item has no avoid row, the result
                ' becomes that item. Example: BeginRandom 10 and RandomOrder(0) = 2 show question
                ' 12. This also replaces the result of QuestionNo's own avoid row from the ElseIf
                ' above.
                If GlobalPDATSS.RandomStep = 0 And GlobalPDATSS.RandomBegin Then
                    If Not GlobalPDATSS.LogicQuestion(GlobalPDATSS.BeginRandom + GlobalPDATSS.RandomOrder(0)).AvoidFlag Then
                        changeBefore = GlobalPDATSS.BeginRandom + GlobalPDATSS.RandomOrder(0)
                    End If
                End If

            End If


        Catch ex As Exception
            GlobalPDATSS.Msg("Error when LogicBeforeIntSet " & ex.Message, False, True)
            changeBefore = QuestionNo
        End Try

        Return changeBefore

    End Function

#End Region

#Region " Get Random Order for Avoid "
    ''' <summary>
    ''' Draws a fresh order for the block through random, which also resets BeginRandom, MaxRandom
    ''' and PageRandom and may move LastPage. It then gathers marks and avoid results for the
    ''' block's questions into num and returns num shuffled. Its calls to avoid advance
    ''' AvoidAndNextQ and, for R1 above 9000, RandomStep. On error the result is Nothing.
    ''' </summary>
    Public Function RandomAvoid(ByVal questionLogic As ClassLogic, ByVal questionNO As Integer) As Integer()


        ' Return empty With avoid logic of random block.

        Dim RandomBegin As Integer
        Dim i As Integer
        Dim before As Integer
        Dim s() As Integer
        Dim num() As Integer
        Dim RandomEnd() As Integer

        Try

            ReDim s(questionLogic.R1 - questionNO)

            s = random(GlobalPDATSS.LogicQuestion(questionNO).Logic(GlobalPDATSS.LogicQuestion(questionNO).RandomNo), questionNO)
            ' This local RandomBegin counts avoid questions found; it is separate from
            ' GlobalPDATSS.RandomBegin.
            RandomBegin = 0

            ReDim num(questionLogic.R1 - questionNO)

            ' Each position in the new order whose question has an avoid row puts a 1 into num,
            ' packed from index 0.
            For i = 0 To s.GetLength(0) - 1
                If GlobalPDATSS.LogicQuestion(GlobalPDATSS.BeginRandom + s(i)).AvoidFlag Then
                    before = avoid(GlobalPDATSS.LogicQuestion(GlobalPDATSS.BeginRandom + s(i)).Logic(GlobalPDATSS.LogicQuestion(GlobalPDATSS.BeginRandom + s(i)).AvoidNo), GlobalPDATSS.BeginRandom + s(i))
                    num(RandomBegin) = 1
                    RandomBegin += 1
                End If
            Next

            ' The avoid results of the block's questions, in question order, are written into s
            ' starting at the slot after those marks; s and num both have one slot per block
            ' question.
            For i = questionNO To questionLogic.R1
                If GlobalPDATSS.LogicQuestion(i).AvoidFlag Then
                    s(RandomBegin) = avoid(GlobalPDATSS.LogicQuestion(i).Logic(GlobalPDATSS.LogicQuestion(i).AvoidNo), i)
                    RandomBegin += 1
                End If
            Next

            ' Non-zero entries of s replace the matching entries of num, so num ends up holding
            ' both the marks and the avoid targets.
            For i = 0 To s.GetLength(0) - 1
                If Not s(i) = 0 Then
                    num(i) = s(i)
                End If
            Next

            Dim randp() As Integer
            ReDim randp(num.GetLength(0) - 1)

            ' randp values serve as 1-based positions into num, so RandomAnswers(1, n) must return
            ' each of 1 to n; numOrder is num reordered by them.
            randp = MethoCollection.RandomAnswers(1, num.GetLength(0))

            Dim numOrder() As Integer
            ReDim numOrder(num.GetLength(0) - 1)

            For i = 0 To numOrder.GetLength(0) - 1
                numOrder(i) = num(randp(i) - 1)
            Next

            RandomEnd = numOrder

        Catch ex As Exception

            GlobalPDATSS.Msg("Error when RandomAvoid " & ex.Message, False, True)

        End Try

        Return RandomEnd

    End Function

#End Region

#Region "Avoid"

    ''' <summary>
    ''' To check answers for Avoid Logic
    ''' </summary>
    ''' <param name="questionLogic">question logic</param>
    ''' <param name="questionNO">quesuion</param>
    ''' <returns>The part of page that should go next</returns>
    ''' <remarks></remarks>
    Public Function avoid(ByVal questionLogic As ClassLogic, ByVal questionNO As Integer) As Integer
        Dim f As Boolean
        Dim comNext As Integer

        Try

            ' f is true when the answer stored for question R2, part R3, meets v1 as judged by
            ' CheckFlag; the tested question need not be questionNO.
            f = MethoCollection.CheckFlag(GlobalPDATSS.Answer(questionLogic.R2, questionLogic.R3), questionLogic.v1)


            ' v2 'Y' marks a row that is ANDed with the following row. A true result waits as
            ' CaseWait. A false result stays CaseFalse through further 'Y' rows until a closing
            ' row arrives. No jump is made on a 'Y' row.
            If questionLogic.v2.Trim = "Y" Then

                If AvoidAndNextQ = GlobalPDATSS.AndNextQ.NoCase Or AvoidAndNextQ = GlobalPDATSS.AndNextQ.CaseWait Then
                    If f Then
                        AvoidAndNextQ = GlobalPDATSS.AndNextQ.CaseWait
                    Else
                        AvoidAndNextQ = GlobalPDATSS.AndNextQ.CaseFalse
                    End If
                End If

            Else

                ' A closing row gives CaseTrue when it is true and no chain is open, or when it
                ' completes a chain that is still true; a chain with a false member ends at
                ' NoCase. Example: A 'Y' true then B 'N' true give CaseWait then CaseTrue. A false
                ' then B true give CaseFalse then NoCase, so no jump.
                If AvoidAndNextQ = GlobalPDATSS.AndNextQ.NoCase Then
                    If f Then
                        AvoidAndNextQ = GlobalPDATSS.AndNextQ.CaseTrue
                    End If
                End If

                If AvoidAndNextQ = GlobalPDATSS.AndNextQ.CaseWait Then
                    If f Then
                        AvoidAndNextQ = GlobalPDATSS.AndNextQ.CaseTrue
                    Else
                        AvoidAndNextQ = GlobalPDATSS.AndNextQ.CaseFalse
                    End If
                End If

                If AvoidAndNextQ = GlobalPDATSS.AndNextQ.CaseFalse Then
                    AvoidAndNextQ = GlobalPDATSS.AndNextQ.NoCase
                End If

            End If

            ' R1 below 9000 is a question number to jump to. When the chain does not hold,
            ' questionNO itself is returned, and LogicBeforeIntSet reads that as no change.
            If questionLogic.R1 < 9000 Then ''avoid in normal question

                If AvoidAndNextQ = GlobalPDATSS.AndNextQ.CaseTrue Then
                    AvoidAndNextQ = GlobalPDATSS.AndNextQ.NoCase
                    comNext = questionLogic.R1
                Else
                    comNext = questionNO
                End If

                Return comNext

            ElseIf questionLogic.R1 > 9000 Then '' avoid while goes next part in random case

                ' R1 above 9000 moves forward inside the current random order by 10000 - R1 steps.
                ' Example: BeginRandom 10, RandomOrder {2, 0, 3, 1}, RandomStep 0 and R1 9998 move
                ' two steps to question 10 + 3 = 13 and set RandomStep to 2. R1 9996 would pass
                ' the last index 3, so the block is left at MaxRandom + 1 and RandomBegin is
                ' cleared.
                If AvoidAndNextQ = GlobalPDATSS.AndNextQ.CaseTrue Then
                    AvoidAndNextQ = GlobalPDATSS.AndNextQ.NoCase

                    If 10000 - questionLogic.R1 + GlobalPDATSS.RandomStep > GlobalPDATSS.RandomOrder.GetLength(0) - 1 Then '' avoid to go beyond the random block range
                        comNext = GlobalPDATSS.MaxRandom + 1
                        GlobalPDATSS.RandomBegin = False
                    Else
                        comNext = GlobalPDATSS.BeginRandom + GlobalPDATSS.RandomOrder(GlobalPDATSS.RandomStep + 10000 - questionLogic.R1)
                        GlobalPDATSS.RandomStep = GlobalPDATSS.RandomStep + (10000 - questionLogic.R1)
                    End If

                    ' A landing question with its own avoid row is tested at once, so chained
                    ' avoid jumps resolve in one call.
                    If Not comNext = questionNO And GlobalPDATSS.LogicQuestion(comNext).AvoidFlag Then '' this question has avoid logic
                        comNext = avoid(GlobalPDATSS.LogicQuestion(comNext).Logic(GlobalPDATSS.LogicQuestion(comNext).AvoidNo), comNext)
                    End If


                Else
                    ' With no jump, the question at the current random step is returned, which is
                    ' where the block already stands.
                    comNext = GlobalPDATSS.BeginRandom + GlobalPDATSS.RandomOrder(GlobalPDATSS.RandomStep)  '' avoid blocked
                End If
            End If

        Catch ex As Exception
            GlobalPDATSS.Msg("Error when avoid " & ex.Message, False, True)
        End Try

        Return comNext

    End Function

#End Region


#Region "Random"


    ''' <summary>
    ''' Get Random order
    ''' </summary>
    ''' <param name="questionLogic"></param>
    ''' <param name="questionNO"></param>
    ''' <returns>Random order</returns>
    ''' <remarks></remarks>
    Public Function random(ByVal questionLogic As ClassLogic, ByVal questionNO As Integer) As Integer()


        Dim numberOfPage As Integer
        Dim page As Integer
        Dim i As Integer
        Dim j As Integer
        Dim rand() As Integer

        Try
            ''set to 1 if any part in the random block is passed through

            For i = questionNO To questionLogic.R1
                ' Marks every question of the block so that LogicBeforeIntSet does not draw a new
                ' order when another question of the block is reached.
                GlobalPDATSS.PageRandom(i) = True
            Next

            ' BeginRandom and MaxRandom bound the block for avoid and LogicAfterIntSet, and each
            ' value in the returned array is an offset from BeginRandom. R2 is the page size and
            ' must be at least 1.
            GlobalPDATSS.BeginRandom = questionNO
            GlobalPDATSS.MaxRandom = questionLogic.R1

            ' Trailing questions that do not fill a whole page get no page and keep their own
            ' slots at the end of the block. For example, 7 questions with R2 = 2 give 3 pages.
            numberOfPage = Math.Floor((questionLogic.R1 - GlobalPDATSS.BeginRandom + 1) / questionLogic.R2)

            ' ranPage is read as a list of page numbers counted from 1, one per full page.
            Dim ranPage As Integer() = MethoCollection.RandomAnswers(1, numberOfPage)

            Dim pageOrder As Integer()
            ReDim pageOrder(questionLogic.R1 - questionNO)

            For page = 0 To ranPage.GetLength(0) - 1
                For j = 1 To questionLogic.R2
                    ' Mod binds tighter than + and -, so (j - 1) Mod R2 is just j - 1 and each
                    ' slot holds (ranPage(page) - 1) * R2 + j - 1. Pages therefore move as a whole
                    ' and keep their inner order. Example: questionNO 10, R1 16, R2 2 and ranPage
                    ' {3, 1, 2} give pageOrder {4, 5, 0, 1, 2, 3, 6}.
                    pageOrder(page * questionLogic.R2 + j - 1) = ranPage(page) * questionLogic.R2 - questionLogic.R2 + (j - 1) Mod questionLogic.R2
                Next

            Next

            For j = numberOfPage * questionLogic.R2 To questionLogic.R1 - questionNO
                pageOrder(j) = j
            Next

            ReDim rand(pageOrder.GetLength(0) - 1)
            Dim randF As Integer

            ' rand is the inverse of pageOrder, so rand(pageOrder(k)) = k. In the example rand is
            ' {2, 3, 4, 5, 0, 1, 6}, and the block is shown as questions 12, 13, 14, 15, 10, 11,
            ' 16.
            For randF = 0 To pageOrder.GetLength(0) - 1
                rand(pageOrder(randF)) = randF
            Next

            ' If LastPage lies inside the block, it is moved to the question shown at the last
            ' step of the new order, 16 in the example.
            If GlobalPDATSS.LastPage >= questionNO And GlobalPDATSS.LastPage <= questionLogic.R1 Then
                GlobalPDATSS.LastPage = GlobalPDATSS.BeginRandom + rand(pageOrder.GetLength(0) - 1)
            End If

        Catch ex As Exception
            GlobalPDATSS.Msg("Error when random" & ex.Message, False, True)
        End Try

        ' On an error before the ReDim, rand is Nothing.
        Return rand

    End Function
#End Region


#Region "Question Preparation"

    ''' <summary>
    ''' Passes every logic row of the question to QuestionPrepare in row order, except the rows
    ''' whose index equals AvoidNo or RandomNo. Each row changes GlobalPDATSS.Question(questionNO)
    ''' in place, so later rows act on the subquestions as earlier rows left them.
    ''' </summary>
    Public Sub QuestionPrepareSet(ByVal questionNO As Integer)
        '' prepare the question page, including random and pick subquestion for up''
        Dim Logicnum As Integer

        Try
            For Logicnum = 0 To GlobalPDATSS.LogicQuestion(questionNO).NumberOfLogic - 1
                If (Not (Logicnum = GlobalPDATSS.LogicQuestion(questionNO).AvoidNo) And Not (Logicnum = GlobalPDATSS.LogicQuestion(questionNO).RandomNo)) Then
                    QuestionPrepare(GlobalPDATSS.LogicQuestion(questionNO).Logic(Logicnum), questionNO)
                End If
            Next

        Catch ex As Exception
            GlobalPDATSS.Msg("Error when QuestionPrepareSet" & ex.Message, False, True)
        End Try

    End Sub

    ''' <summary>
    ''' Rewrites GlobalPDATSS.Question(questionNO) in place according to one logic row. Type 5
    ''' shuffles subquestions, 10 carries them forward from question R1, 9 pipes a previous answer
    ''' into the text, 15 reorders them by invertAnswers and 8 marks the last part as a total; other
    ''' types change nothing. QuestionChanged is set to -9999.99 by types 9, 10 and 15 and on error.
    ''' </summary>
    Public Sub QuestionPrepare(ByVal questionLogic As ClassLogic, ByVal questionNO As Integer)

        Dim ran() As Integer
        Dim ranOut As Boolean

        Try
            Dim answerNoFilter() As Integer
            Dim subType As String
            Dim ranToCheck() As Integer
            Dim i As Integer
            Dim j As Integer
            Dim k As Integer
            Dim k2 As Integer
            Dim key1 As Integer
            Dim key2 As Integer
            Dim aCat As ClassCategory
            Dim [SUB]() As ClassSubQuestion
            Dim ranCat() As Integer
            Dim ranCategory() As Integer

            Select Case questionLogic.typ '' make sub ID

                Case 5 ''to make category & pick up subQ for category

                    Dim ranCateg() As Integer
                    ' The last R1 subquestions are held out of the shuffle and stay in place, so
                    ' answerNoFilter lists the N - R1 positions that get new content. Example: six
                    ' subquestions and R1 = 1 shuffle the first five and leave the sixth last.
                    ReDim answerNoFilter(GlobalPDATSS.Question(questionNO).NumberOfSubQuestions - questionLogic.R1 - 1)
                    If GlobalPDATSS.Question(questionNO).MCCategories <> 1 Then
                        answerNoFilter = MethoCollection.RandomAnswers(1, GlobalPDATSS.Question(questionNO).NumberOfSubQuestions - questionLogic.R1)
                        ' "GlobalPDATSS.Question(questionNO).NumberOfSubQuestions - questionLogic.R1" is meaning that how
                        'many subQuestion are can be chose in flexible questions.
                    Else
                        ' With MCCategories = 1, the categories are shuffled, then each category's
                        ' subquestions are shuffled within it and appended in that order, so each
                        ' category's subquestions stay together.
                        ReDim ranCategory(GlobalPDATSS.Question(questionNO).NumberofCategories - 1)
                        ' For Pick one per category randomly.
                        ranCategory = MethoCollection.RandomAnswers(1, GlobalPDATSS.Question(questionNO).NumberofCategories)
                        'The selection pattern must be same each time(the selection copyed from the original page)
                        '================================================================
                        Dim kcat As Integer = 0
                        For j = 0 To ranCategory.GetLength(0) - 1
                            aCat = New ClassCategory

                            aCat = MethoCollection.OrgSubQbyCategory(ranCategory(j), questionNO)
                            'ranCateg is the originally question order
                            ReDim ranCateg(aCat.numberOfSubQ)
                            ranCateg = aCat.subQbyCat
                            'Set the size of selected category.
                            ReDim ranCat(ranCateg.GetLength(0) - 1)
                            'This is for the case when the category is the final one.
                            If ranCategory(j) = GlobalPDATSS.Question(questionNO).NumberofCategories Then
                                ' For the last category the range stops R1 short, leaving the R1
                                ' held-out positions at the end untouched.
                                ran = MethoCollection.RandomAnswers(aCat.minSubQID, aCat.maxSubQID - questionLogic.R1)
                            Else
                                ran = MethoCollection.RandomAnswers(aCat.minSubQID, aCat.maxSubQID)
                            End If
                            For questionOfCatSet As Integer = 0 To ran.GetLength(0) - 1
                                ' kcat runs across all categories, so the sizes of their ranges
                                ' together must fit the N - R1 slots of answerNoFilter.
                                answerNoFilter(kcat) = ran(questionOfCatSet)
                                kcat = kcat + 1
                            Next
                        Next
                        '================================================================

                    End If
                    ' SUB is a snapshot of the current list, with index 0 unused as in
                    ' SubQuestion, so the reassignment below reads the original entries while
                    ' SubQuestion is being overwritten.
                    ReDim [SUB](GlobalPDATSS.Question(questionNO).SubQuestion.GetLength(0) - 1)

                    For i = 1 To GlobalPDATSS.Question(questionNO).SubQuestion.GetLength(0) - 1
                        [SUB](i) = GlobalPDATSS.Question(questionNO).SubQuestion(i)
                    Next

                    For i = 1 To GlobalPDATSS.Question(questionNO).NumberOfSubQuestions - questionLogic.R1
                        GlobalPDATSS.Question(questionNO).SubQuestion(i) = [SUB](answerNoFilter(i - 1))
                    Next

                Case 10 ''carry forward form an other question

                    ' What is carried into this question depends on the kind of the source
                    ' question R1.
                    Select Case GlobalPDATSS.Question(questionLogic.R1).Kind

                        Case 1, 4 ''Standard MC / MR 

                            ' answerNoFilter gets the option numbers chosen in R1's answer, and v2
                            ' 'Y' turns that into the options not chosen. Example: five options
                            ' with 2 and 4 chosen carry {1, 3, 5}.
                            answerNoFilter = MethoCollection.FilterAnswer(GlobalPDATSS.Answer(questionLogic.R1, 1))
                            If questionLogic.v2.Trim = "Y" Then
                                ReDim ranToCheck(answerNoFilter.GetLength(0) - 1)
                                For i = 0 To answerNoFilter.GetLength(0) - 1
                                    ranToCheck(i) = answerNoFilter(i)
                                Next
                                ReDim answerNoFilter(GlobalPDATSS.Question(questionLogic.R1).NumberOfSubQuestions - answerNoFilter.GetLength(0) - 1)
                                j = 0
                                For i = 1 To GlobalPDATSS.Question(questionLogic.R1).NumberOfSubQuestions
                                    ranOut = True
                                    For k = 0 To ranToCheck.GetLength(0) - 1
                                        If i = ranToCheck(k) Then ranOut = False
                                    Next
                                    If ranOut Then
                                        answerNoFilter(j) = i
                                        j = j + 1
                                    End If
                                Next
                            End If

                        Case 3, 5 ''matrix textbox or matrix numeric
                            k = 0
                            ' For matrix sources each part of R1 is tested against v1 with
                            ' CheckFlag: v2 'N' keeps the matching parts and 'Y' keeps the rest.
                            ' The first pass counts them and the second fills an exactly sized
                            ' array, which is empty when nothing matches.
                            For i = 1 To GlobalPDATSS.QuestionOrig(questionLogic.R1).NumberOfSubQuestions
                                If questionLogic.v2.Trim = "N" AndAlso MethoCollection.CheckFlag(GlobalPDATSS.Answer(questionLogic.R1, i), questionLogic.v1) Then
                                    k = k + 1
                                End If
                                'If it is true, should be added into the temp list.
                                If questionLogic.v2.Trim = "Y" AndAlso Not MethoCollection.CheckFlag(GlobalPDATSS.Answer(questionLogic.R1, i), questionLogic.v1) Then
                                    k = k + 1
                                End If
                            Next

                            ReDim answerNoFilter(k - 1)

                            k = 0
                            For i = 1 To GlobalPDATSS.QuestionOrig(questionLogic.R1).NumberOfSubQuestions
                                If questionLogic.v2.Trim = "N" AndAlso MethoCollection.CheckFlag(GlobalPDATSS.Answer(questionLogic.R1, i), questionLogic.v1) Then
                                    answerNoFilter(k) = i
                                    k = k + 1
                                End If
                                'If it is true, should be added into the temp list.
                                If questionLogic.v2.Trim = "Y" AndAlso Not MethoCollection.CheckFlag(GlobalPDATSS.Answer(questionLogic.R1, i), questionLogic.v1) Then
                                    answerNoFilter(k) = i
                                    k = k + 1
                                End If
                            Next
                    End Select
                    ' The carried numbers index this question's own subquestion list, so both
                    ' questions must list their options in the same positions.
                    ReDim [SUB](GlobalPDATSS.Question(questionNO).SubQuestion.GetLength(0) - 1)
                    For i = 1 To GlobalPDATSS.Question(questionNO).SubQuestion.GetLength(0) - 1
                        [SUB](i) = GlobalPDATSS.Question(questionNO).SubQuestion(i)
                    Next

                    ' The last R2 subquestions of the target question are appended after the
                    ' carried ones, each unless one with the same text is already present. The
                    ' array is sized with room for them.
                    If GlobalPDATSS.Question(questionNO).NumberOfSubQuestions - GlobalPDATSS.Question(questionLogic.R1).NumberOfSubQuestions >= questionLogic.R2 Then
                        ' ReDim without Preserve clears SubQuestion, and it is refilled from the
                        ' SUB snapshot; slots that are not filled stay Nothing and are skipped by
                        ' the text check below.
                        ReDim GlobalPDATSS.Question(questionNO).SubQuestion(answerNoFilter.GetLength(0) + questionLogic.R2 + 1)
                    Else
                        ReDim GlobalPDATSS.Question(questionNO).SubQuestion(answerNoFilter.GetLength(0) + questionLogic.R2 + 1)
                    End If
                    j = 1
                    For i = 0 To answerNoFilter.GetLength(0) - 1
                        GlobalPDATSS.Question(questionNO).SubQuestion(j) = [SUB](answerNoFilter(i))
                        j = j + 1
                    Next
                    ranOut = True
                    If Not questionLogic.R2 = 0 Then
                        ' i runs from R2 down to 1, so SUB(length - i) visits the last R2 snapshot
                        ' entries in their original order. Example: snapshot indexes 1 to 6, R2 =
                        ' 1 and carried {1, 3} give SUB(1), SUB(3), then SUB(6) unless its text is
                        ' already present, so NumberOfSubQuestions is 3.
                        For i = questionLogic.R2 To 1 Step -1
                            ranOut = True
                            For k = 1 To GlobalPDATSS.Question(questionNO).SubQuestion.GetLength(0) - 1
                                If Not [SUB]([SUB].GetLength(0) - 1 - i + 1) Is Nothing And Not GlobalPDATSS.Question(questionNO).SubQuestion(k) Is Nothing Then
                                    If [SUB]([SUB].GetLength(0) - 1 - i + 1).SubQuestionText.Trim = GlobalPDATSS.Question(questionNO).SubQuestion(k).SubQuestionText.Trim Then
                                        ranOut = False
                                    End If
                                End If
                            Next
                            If ranOut Then
                                GlobalPDATSS.Question(questionNO).SubQuestion(j) = [SUB]([SUB].GetLength(0) - 1 - i + 1) ''add private response person on the last
                                j = j + 1
                            End If
                        Next
                    End If
                    GlobalPDATSS.Question(questionNO).NumberOfSubQuestions = j - 1

                    GlobalPDATSS.Question(questionNO).QuestionChanged = -9999.99
                    If GlobalPDATSS.Question(questionLogic.R1).QuestionChanged = 999.99 Then
                        GlobalPDATSS.Question(questionNO).QuestionChanged = -9999.99
                    End If
                    ' j still at 1 means nothing was carried and nothing was appended.
                    If j = 1 Then
                        GlobalPDATSS.Question(questionNO).NoOnlyPreviousAnswer = True
                    End If


                ' Piping replaces the first "&amp;&amp;" in the question text and in each
                ' subquestion text with a previous answer.
                Case 9 ''to display previous answer in the subquestion

                    GlobalPDATSS.Question(questionNO).QuestionChanged = -9999.99

                    Select Case GlobalPDATSS.Question(questionLogic.R1).Kind

                        Case 1, 4 ''standard MC/ MR

                            ' For an MC/MR source, the text of the R3-th chosen option replaces
                            ' the placeholder, counting from 1 among the chosen options. The text
                            ' comes from QuestionOrig, so it is the option as first loaded, not as
                            ' reordered. If fewer than R3 options were chosen, the placeholder is
                            ' removed and nothing is inserted. Example: chosen {2, 5} with R3 = 2
                            ' inserts option 5's text.
                            answerNoFilter = MethoCollection.FilterAnswer(GlobalPDATSS.Answer(questionLogic.R1, 1))

                            If InStr(GlobalPDATSS.Question(questionNO).QuestionText, "&amp;&amp;") <> 0 Then

                                key1 = GlobalPDATSS.Question(questionNO).QuestionText.IndexOf("&amp;&amp;")
                                ' 10 is the length of "&amp;&amp;". The answer text is
                                ' inserted at the position the placeholder held.
                                GlobalPDATSS.Question(questionNO).QuestionText = GlobalPDATSS.Question(questionNO).QuestionText.Remove(key1, 10)

                                For i = 0 To answerNoFilter.GetLength(0) - 1
                                    If i = questionLogic.R3 - 1 Then
                                        subType = GlobalPDATSS.QuestionOrig(questionLogic.R1).SubQuestion(answerNoFilter(i)).SubQuestionText.Trim
                                        GlobalPDATSS.Question(questionNO).QuestionText = GlobalPDATSS.Question(questionNO).QuestionText.Insert(key1, subType)
                                    End If
                                Next
                            End If

                            ' The same substitution is made in each subquestion text of this
                            ' question.
                            For k2 = 1 To GlobalPDATSS.Question(questionNO).NumberOfSubQuestions
                                If InStr(GlobalPDATSS.Question(questionNO).SubQuestion(k2).SubQuestionText, "&amp;&amp;") <> 0 Then

                                    key2 = GlobalPDATSS.Question(questionNO).SubQuestion(k2).SubQuestionText.IndexOf("&amp;&amp;")
                                    GlobalPDATSS.Question(questionNO).SubQuestion(k2).SubQuestionText = GlobalPDATSS.Question(questionNO).SubQuestion(k2).SubQuestionText.Remove(key2, 10)

                                    For i = 0 To answerNoFilter.GetLength(0) - 1
                                        If i = questionLogic.R3 - 1 Then
                                            subType = GlobalPDATSS.QuestionOrig(questionLogic.R1).SubQuestion(answerNoFilter(i)).SubQuestionText.Trim
                                            GlobalPDATSS.Question(questionNO).SubQuestion(k2).SubQuestionText = GlobalPDATSS.Question(questionNO).SubQuestion(k2).SubQuestionText.Insert(key2, subType)
                                        End If
                                    Next
                                End If
                            Next

                        Case 3, 5 ''matrix text box or matrix numeric

                            ' The change to R3 is written into the shared logic object, so it
                            ' persists for later calls with this row.
                            If questionLogic.R3 = 0 Then questionLogic.R3 = 1
                            'Fix for ticket 110
                            'Because singleText and singleNumeric Can Not use multi answers, so R3 can not be 0. Fix R3 value if it = 0

                            answerNoFilter = MethoCollection.FilterAnswer(GlobalPDATSS.Answer(questionLogic.R1, questionLogic.R3))


                            'If these strings need be replaced in the question text, they will be handled here
                            If InStr(GlobalPDATSS.Question(questionNO).QuestionText, "&amp;&amp;") <> 0 Then
                                key1 = GlobalPDATSS.Question(questionNO).QuestionText.IndexOf("&amp;&amp;")
                                GlobalPDATSS.Question(questionNO).QuestionText = GlobalPDATSS.Question(questionNO).QuestionText.Remove(key1, 10)
                                ' The numbers from the chosen part's answer are each inserted at
                                ' the placeholder's index, with no separator.
                                For j = 0 To answerNoFilter.GetLength(0) - 1
                                    subType = answerNoFilter(j).ToString.Trim
                                    GlobalPDATSS.Question(questionNO).QuestionText = GlobalPDATSS.Question(questionNO).QuestionText.Insert(key1, subType)
                                Next
                            End If


                            For k2 = 1 To GlobalPDATSS.Question(questionNO).NumberOfSubQuestions
                                'If these strings need to be replaced in the sub question text, they will be handled here
                                If InStr(GlobalPDATSS.Question(questionNO).SubQuestion(k2).SubQuestionText, "&amp;&amp;") <> 0 Then
                                    key2 = GlobalPDATSS.Question(questionNO).SubQuestion(k2).SubQuestionText.IndexOf("&amp;&amp;")
                                    GlobalPDATSS.Question(questionNO).SubQuestion(k2).SubQuestionText = GlobalPDATSS.Question(questionNO).SubQuestion(k2).SubQuestionText.Remove(key2, 10)
                                    For i = 0 To answerNoFilter.GetLength(0) - 1
                                        subType = answerNoFilter(i).ToString.Trim
                                        GlobalPDATSS.Question(questionNO).SubQuestion(k2).SubQuestionText = GlobalPDATSS.Question(questionNO).SubQuestion(k2).SubQuestionText.Insert(key2, subType)
                                    Next
                                End If
                            Next

                        Case 7  ''date

                            'Fix for ticket 563
                            If InStr(GlobalPDATSS.Question(questionNO).QuestionText, "&amp;&amp;") <> 0 Then
                                key1 = GlobalPDATSS.Question(questionNO).QuestionText.IndexOf("&amp;&amp;")
                                GlobalPDATSS.Question(questionNO).QuestionText = GlobalPDATSS.Question(questionNO).QuestionText.Remove(key1, 10)
                                ' For a date source the stored answer string is inserted as it is,
                                ' and only into the question text; subquestion texts are left
                                ' unchanged.
                                subType = GlobalPDATSS.Answer(questionLogic.R1, 1).Trim
                                GlobalPDATSS.Question(questionNO).QuestionText = GlobalPDATSS.Question(questionNO).QuestionText.Insert(key1, subType)
                            End If

                    End Select

                Case 15 ''invert
                    ReDim ranToCheck(GlobalPDATSS.Question(questionNO).NumberOfSubQuestions - questionLogic.R1)
                    ' Same rewrite as type 5, using the index list from invertAnswers instead of a
                    ' random one; the last R1 subquestions again stay in place.
                    ranToCheck = MethoCollection.invertAnswers(1, GlobalPDATSS.Question(questionNO).NumberOfSubQuestions - questionLogic.R1)

                    ReDim [SUB](GlobalPDATSS.Question(questionNO).SubQuestion.GetLength(0) - 1)

                    For i = 1 To GlobalPDATSS.Question(questionNO).SubQuestion.GetLength(0) - 1
                        [SUB](i) = GlobalPDATSS.Question(questionNO).SubQuestion(i)
                    Next

                    For i = 1 To GlobalPDATSS.Question(questionNO).NumberOfSubQuestions - questionLogic.R1
                        GlobalPDATSS.Question(questionNO).SubQuestion(i) = [SUB](ranToCheck(i - 1))
                    Next
                    GlobalPDATSS.Question(questionNO).QuestionChanged = -9999.99

                Case 8 ''total
                    ' Asc reads only the first character of the trimmed v2, so only that character
                    ' decides. A match sets TotalInLast, which makes LogicBoolean leave the last
                    ' part out of the sum.
                    If Asc(questionLogic.v2.Trim) = 89 Then
                        GlobalPDATSS.Question(questionNO).TotalInLast = True
                    End If

            End Select

        Catch ex As Exception
            GlobalPDATSS.Msg("Error when QuestionPrepare" & ex.Message, False, True)
            ' An error still marks the question as changed.
            GlobalPDATSS.Question(questionNO).QuestionChanged = -9999.99
        End Try

    End Sub
#End Region

#Region " Logic After Interview - Setting Next Question if there is Skip and Random Logic "
    ''' <summary>
    ''' Returns the question to go to after QuestionNo. Each logic row is passed to LogicAfterInt,
    ''' which returns QuestionNo + 1 or a skip target, and the largest value wins, so the furthest
    ''' skip applies. Rows are evaluated in order because skip chains carry their state from row to
    ''' row.
    ''' </summary>
    Public Function LogicAfterIntSet(ByVal QuestionNo As Integer) As Integer
        Dim SkipToQ As Integer
        Dim logicNum As Integer
        Dim changeTmp As Integer

        Try
            If GlobalPDATSS.LogicQuestion(QuestionNo).NumberOfLogic > 0 Then
                For logicNum = 0 To GlobalPDATSS.LogicQuestion(QuestionNo).NumberOfLogic - 1
                    changeTmp = LogicAfterInt(GlobalPDATSS.LogicQuestion(QuestionNo).Logic(logicNum), QuestionNo)

                    If changeTmp > SkipToQ Then
                        SkipToQ = changeTmp
                    End If
                Next

            Else
                SkipToQ = QuestionNo + 1
            End If

            ' Inside a random block, the next step of RandomOrder is used whatever the skip rows
            ' returned, and after the last step the block is left at MaxRandom + 1 and its state
            ' reset. Example: BeginRandom 10, RandomOrder {2, 0, 3, 1} and RandomStep 1 go to step
            ' 2, question 13. With RandomStep 3 the next question is MaxRandom + 1.
            If GlobalPDATSS.RandomBegin Then
                If GlobalPDATSS.RandomStep < GlobalPDATSS.RandomOrder.GetLength(0) - 1 Then
                    GlobalPDATSS.RandomStep = GlobalPDATSS.RandomStep + 1
                    SkipToQ = GlobalPDATSS.BeginRandom + GlobalPDATSS.RandomOrder(GlobalPDATSS.RandomStep)
                Else
                    SkipToQ = GlobalPDATSS.MaxRandom + 1
                    GlobalPDATSS.RandomBegin = False
                    GlobalPDATSS.RandomStep = 0
                End If
            End If

        Catch ex As Exception
            GlobalPDATSS.Msg("Error when LogicAfterIntSet" & ex.Message, False, True)
            SkipToQ = QuestionNo + 1
            ''avoid to end the interview if logic is error
        End Try

        Return SkipToQ

    End Function

#End Region

#Region "After Interview Logic"

#Region "Skip"

#Region " Skip Question "
    ''' <summary>
    ''' Evaluates one skip row for questionNO and returns questionNO + 1, or R1 when the row closes
    ''' a chain that holds. Only types 2 and 3 can skip; other types return questionNO + 1. On the
    ''' last question or beyond, it returns at once without evaluating the row or touching
    ''' SkipAndNextQ.
    ''' </summary>
    Public Function LogicAfterInt(ByVal questionLogic As ClassLogic, ByVal questionNO As Integer) As Integer
        Dim storedAnswer As String
        Dim f As Boolean
        Dim logicipart() As String
        Dim SkipToQ As Integer

        Try
            Dim k As Integer
            k = 0
            Dim c() As Integer = New Integer(100) {}
            ReDim logicipart(0)
            f = False
            Dim Acase As Boolean = False
            SkipToQ = questionNO + 1

            If questionNO >= GlobalPDATSS.FileInfo.NoOfQuestions Then
                Return SkipToQ
            End If

            Select Case questionLogic.typ

                Case 2  '' if answer for a question

                    ' Type 2 tests part 1 of this question's own answer against v1.
                    f = MethoCollection.CheckFlag(GlobalPDATSS.Answer(questionNO, 1), questionLogic.v1)

                Case 3  '' if formula for a question

                    storedAnswer = questionLogic.v1.Trim
                    ' Type 3 builds an expression from v1 with FormulaPre, passing R2 and R3. If
                    ' the result contains a comparison, the sides around the operator are
                    ' evaluated and compared.
                    storedAnswer = MethoCollection.FormulaPre(storedAnswer, questionNO, 1, questionLogic.R2, questionLogic.R3, 0, 0)

                    '' fix ticket 350
                    If InStr(storedAnswer, ">") <> 0 Or InStr(storedAnswer, "<") <> 0 Or InStr(storedAnswer, "=") <> 0 Then
                        ' Each operator found is tested separately and can only set f to True, so
                        ' the tests are ORed; only parts 0 and 1 of each Split are compared.
                        If InStr(storedAnswer, ">") <> 0 Then
                            logicipart = Split(storedAnswer, ">")
                            If MethoCollection.evaluate(logicipart(0)) > MethoCollection.evaluate(logicipart(1)) Then
                                f = True
                            End If
                        End If
                        If InStr(storedAnswer, "<") <> 0 Then
                            logicipart = Split(storedAnswer, "<")
                            If MethoCollection.evaluate(logicipart(0)) < MethoCollection.evaluate(logicipart(1)) Then
                                f = True
                            End If
                        End If

                        If InStr(storedAnswer, "=") <> 0 Then
                            logicipart = Split(storedAnswer, "=")
                            If MethoCollection.evaluate(logicipart(0)) = MethoCollection.evaluate(logicipart(1)) Then
                                f = True
                            End If
                        End If
                    Else
                        ' Without a comparison, the expression's value is used as a flag against
                        ' question R2's answer: part 1 for kinds 1 and 4, part R3 for matrix kinds
                        ' 3 and 5. Any other kind leaves f False.
                        If GlobalPDATSS.Question(questionLogic.R2).Kind = 1 Or GlobalPDATSS.Question(questionLogic.R2).Kind = 4 Then
                            f = MethoCollection.CheckFlag(GlobalPDATSS.Answer(questionLogic.R2, 1), MethoCollection.evaluate(storedAnswer))
                        End If
                        If GlobalPDATSS.Question(questionLogic.R2).Kind = 3 Or GlobalPDATSS.Question(questionLogic.R2).Kind = 5 Then ''logic for matrix question
                            f = MethoCollection.CheckFlag(GlobalPDATSS.Answer(questionLogic.R2, questionLogic.R3), MethoCollection.evaluate(storedAnswer))
                        End If

                    End If
            End Select

            ' Same AND chain as in avoid, but kept in SkipAndNextQ. Example: rows 'Y' true then
            ' 'N' false give CaseWait, then CaseFalse, which becomes NoCase, so no skip.
            If questionLogic.typ = 2 Or questionLogic.typ = 3 Then

                If questionLogic.v2.Trim = "Y" Then    ''Y is 'And next', N is 'Or next'

                    If SkipAndNextQ = GlobalPDATSS.AndNextQ.NoCase Or SkipAndNextQ = GlobalPDATSS.AndNextQ.CaseWait Then
                        'Set flag for Skip_And state: wait for next condition creates the Skip.
                        If f Then
                            SkipAndNextQ = GlobalPDATSS.AndNextQ.CaseWait
                        Else
                            SkipAndNextQ = GlobalPDATSS.AndNextQ.CaseFalse
                        End If
                    End If
                    'Set flag for another meet true's condition.
                Else
                    If SkipAndNextQ = GlobalPDATSS.AndNextQ.NoCase Then
                        If f Then
                            SkipAndNextQ = GlobalPDATSS.AndNextQ.CaseTrue  'End the Skip_And state when one of conditions 
                        End If
                    End If

                    If SkipAndNextQ = GlobalPDATSS.AndNextQ.CaseWait Then
                        If f Then
                            SkipAndNextQ = GlobalPDATSS.AndNextQ.CaseTrue
                        Else
                            SkipAndNextQ = GlobalPDATSS.AndNextQ.CaseFalse
                        End If
                    End If
                    'End the Skip_And state when two of conditions were return false.
                    If SkipAndNextQ = GlobalPDATSS.AndNextQ.CaseFalse Then
                        SkipAndNextQ = GlobalPDATSS.AndNextQ.NoCase
                    End If
                End If

                ' Only a completed true chain skips to R1, and the state is reset so the next
                ' chain starts fresh.
                If SkipAndNextQ = GlobalPDATSS.AndNextQ.CaseTrue Then
                    SkipAndNextQ = GlobalPDATSS.AndNextQ.NoCase
                    SkipToQ = questionLogic.R1
                End If
            End If

        Catch ex As Exception
            GlobalPDATSS.Msg("Error when LogicAfterIntSet" & ex.Message, False, True)
            SkipToQ = questionNO + 1
            ''avoid to skip to end survey by error
        End Try

        Return SkipToQ

    End Function

#End Region
#End Region

#End Region

#Region "Next Logic Evaluation"

#Region " Logic Before Interview "
    ''' <summary>
    ''' routine call from Interview
    ''' This will also handle for diff logic
    ''' </summary>
    ''' <param name="QuestionNo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function LogicBooleanSet(ByVal QuestionNo As Integer) As Boolean
        Dim logicNum As Integer
        ' Starts True, so a question without logic passes.
        Dim bolValue As Boolean = True

        Try
            If GlobalPDATSS.LogicQuestion(QuestionNo).NumberOfLogic > 0 Then
                ' Rows are checked in order and the loop stops at the first rejection. At most one
                ' failing row shows its messages, and the rows after it, including type 11
                ' calculations, are not run.
                For logicNum = 0 To GlobalPDATSS.LogicQuestion(QuestionNo).NumberOfLogic - 1
                    If bolValue Then
                        bolValue = LogicBoolean(GlobalPDATSS.LogicQuestion(QuestionNo).Logic(logicNum), QuestionNo)
                    Else
                        Exit For
                    End If
                Next
            End If

        Catch ex As Exception
            GlobalPDATSS.Msg("Error when LogicBooleanSet" & ex.Message, False, True)
        End Try

        Return bolValue

    End Function

    ''' <summary>
    ''' Applies one validation or calculation row to questionNO's answers and returns False to
    ''' reject them, showing a message box for each rejection. Only types 8, 17, 21 and 11 do any
    ''' work; the rest return True. An exception, such as CDbl on a non-numeric answer, is reported
    ''' and the value reached so far is returned.
    ''' </summary>
    Public Function LogicBoolean(ByVal questionLogic As ClassLogic, ByVal questionNO As Integer) As Boolean

        Dim bolValue As Boolean = True
        Dim tmpVal As Double
        Dim tmpVal1 As Double
        Dim isBlank As Boolean
        Dim tmpInt, tmpInt1, tmpInt2 As Integer
        Dim c() As Integer
        Dim tmpBool As Boolean
        Dim a1, a2, a3, a4 As Integer
        Dim txt1, txt2 As String
        Dim tmpDouble As Double

        Try

            tmpVal = 0.0
            tmpVal1 = 0.0

            Select Case questionLogic.typ

                Case 8 ' total logic
                    isBlank = True

                    ' R1 = -1 takes the target total from the answer at question R2, part R3, with
                    ' a blank answer counting as 0; any other R1 is the target itself.
                    If questionLogic.R1 = -1 Then
                        If Not GlobalPDATSS.Answer(questionLogic.R2, questionLogic.R3) = "" Then
                            tmpVal1 = CDbl(GlobalPDATSS.Answer(questionLogic.R2, questionLogic.R3))
                        Else
                            tmpVal1 = 0.0
                        End If

                    Else
                        tmpVal1 = questionLogic.R1
                    End If

                    ' TotalInLast, set by QuestionPrepare for type 8, leaves the last part out of
                    ' the sum.
                    If GlobalPDATSS.Question(questionNO).TotalInLast = False Then
                        For tmpInt = 1 To GlobalPDATSS.Question(questionNO).NumberOfSubQuestions
                            If Not GlobalPDATSS.Answer(questionNO, tmpInt) = "" Then
                                tmpVal = tmpVal + CDbl(GlobalPDATSS.Answer(questionNO, tmpInt))
                                isBlank = False
                            Else
                                tmpVal = tmpVal + 0
                            End If
                        Next
                    Else
                        For tmpInt = 1 To GlobalPDATSS.Question(questionNO).NumberOfSubQuestions - 1
                            If Not GlobalPDATSS.Answer(questionNO, tmpInt) = "" Then
                                tmpVal = tmpVal + CDbl(GlobalPDATSS.Answer(questionNO, tmpInt))
                                isBlank = False
                            Else
                                tmpVal = tmpVal + 0
                            End If
                        Next
                    End If

                    ' When every part is blank, nothing is checked. v1 chooses the test: 1 equal,
                    ' 2 more than, 3 at least, 4 less than, 5 at most. Example: parts 30, 50 and
                    ' blank with R1 = 100 and v1 = 1 sum to 80, so the message asks for 100 and
                    ' the row rejects.
                    If isBlank = False Then
                        If CInt(questionLogic.v1) = 1 Then
                            If Not tmpVal = tmpVal1 Then
                                System.Windows.Forms.MessageBox.Show("Total must be equal to " & tmpVal1)
                                bolValue = False
                            End If
                        End If

                        If CInt(questionLogic.v1) = 2 Then
                            If tmpVal < tmpVal1 Or tmpVal = tmpVal1 Then
                                System.Windows.Forms.MessageBox.Show("Total must be more than " & tmpVal1)
                                bolValue = False
                            End If
                        End If

                        If CInt(questionLogic.v1) = 4 Then
                            If tmpVal > tmpVal1 Or tmpVal = tmpVal1 Then
                                System.Windows.Forms.MessageBox.Show("Total must be less than " & tmpVal1)
                                bolValue = False
                            End If
                        End If

                        If CInt(questionLogic.v1) = 3 Then
                            If tmpVal < tmpVal1 Then
                                System.Windows.Forms.MessageBox.Show("Total must be more than or equal to " & tmpVal1)
                                bolValue = False
                            End If
                        End If

                        If CInt(questionLogic.v1) = 5 Then
                            If tmpVal > tmpVal1 Then
                                System.Windows.Forms.MessageBox.Show("Total must be less than or equal to " & tmpVal1)
                                bolValue = False
                            End If
                        End If
                    End If

                Case 4 ' end rank
                    ' do nothing -- 404
                Case 17 ''special logic
                    Select Case GlobalPDATSS.Question(questionNO).Kind

                        Case 3, 5 ''matrix text or matrix numeric

                            ' Every pair of parts is compared and blanks are ignored, and a
                            ' grid answer's leading comma is taken off. CInt rounds, so 2.4
                            ' and 2 count as equal. One message is shown for each equal pair.
                            For tmpInt1 = 1 To GlobalPDATSS.Question(questionNO).NumberOfSubQuestions
                                For tmpInt2 = tmpInt1 + 1 To GlobalPDATSS.Question(questionNO).NumberOfSubQuestions
                                    If Not GlobalPDATSS.Answer(questionNO, tmpInt1) = "" And Not GlobalPDATSS.Answer(questionNO, tmpInt2) = "" Then
                                        If CInt(GlobalPDATSS.Answer(questionNO, tmpInt1).TrimStart(","c)) = CInt(GlobalPDATSS.Answer(questionNO, tmpInt2).TrimStart(","c)) Then
                                            System.Windows.Forms.MessageBox.Show("Please give a different answer to each part.")
                                            bolValue = False
                                        End If
                                    End If
                                Next
                            Next

                    End Select

                Case 21 ''special logic 2
                    Select Case GlobalPDATSS.Question(questionNO).Kind

                        Case 1, 4 ''standard MC/MR

                            ' Type 21 makes option R1 exclusive: it is rejected whenever it is
                            ' among two or more chosen options. Example: R1 = 5 with choices {2,
                            ' 5} is rejected, while {5} alone passes.
                            c = MethoCollection.FilterAnswer(GlobalPDATSS.Answer(questionNO, 1))
                            For i As Integer = 0 To c.GetLength(0) - 1
                                If c(i) = questionLogic.R1 And c.GetLength(0) - 1 > 0 Then
                                    System.Windows.Forms.MessageBox.Show("'" & GlobalPDATSS.Question(questionNO).SubQuestion(questionLogic.R1).SubQuestionText.Trim & "' can only be picked as the only choice.")
                                    bolValue = False
                                End If
                            Next
                    End Select

                Case 11 ''calculation

                    ' For type 11, v1 is the condition on this question's part R6 and v2 is the
                    ' formula. R1, R4, R2 and R5 feed FormulaPre, and R3 is the question that
                    ' receives the result.
                    txt1 = questionLogic.v1.Trim
                    txt2 = questionLogic.v2.Trim
                    a1 = questionLogic.R1
                    a2 = questionLogic.R4
                    a3 = questionLogic.R2
                    a4 = questionLogic.R5
                    tmpBool = False

                    ' A negative R6 is made positive in the shared logic object, so the change
                    ' persists for later calls with this row.
                    If questionLogic.R6 < 0 Then questionLogic.R6 = 0 - questionLogic.R6

                    'The confirm condition be checked.
                    txt2 = MethoCollection.FormulaPre(txt2, questionNO, questionLogic.R6, a1, a2, a3, a4)

                    tmpBool = MethoCollection.CheckFlag(GlobalPDATSS.Answer(questionNO, questionLogic.R6), txt1)
                    ' When DataNo is 0 and question R3 has not been loaded yet, its logic and
                    ' question are read from file and a working copy is cloned, so the result
                    ' below has a question to land on.
                    If GlobalPDATSS.DataNo = 0 And GlobalPDATSS.QuestionOrig(questionLogic.R3).QuestionText Is Nothing Then
                        If GlobalPDATSS.QinExists Then
                            GlobalPDATSS.LogicQuestion(questionLogic.R3) = New ClassQuestionLogic
                            ReadLogic(questionLogic.R3)
                        End If

                        GlobalPDATSS.QuestionOrig(questionLogic.R3) = ReadXMLFile.ReadQuestion(GlobalPDATSS.QueName, questionLogic.R3)
                        GlobalPDATSS.Question(questionLogic.R3) = MethoCollection.CloneQuestion(GlobalPDATSS.QuestionOrig(questionLogic.R3))
                    End If

                    ' CalCheck marks that a calculation ran. CalResult gets the formula value when
                    ' the condition holds and -9999.99 when it does not.
                    GlobalPDATSS.Question(questionLogic.R3).CalCheck = True
                    If tmpBool = True Then
                        tmpDouble = MethoCollection.evaluate(txt2)  '' calculation the result
                        GlobalPDATSS.Question(questionLogic.R3).CalResult = tmpDouble
                    End If

                    If tmpBool = False Then
                        GlobalPDATSS.Question(questionLogic.R3).CalResult = -9999.99
                    End If

            End Select


        Catch ex As Exception
            GlobalPDATSS.Msg("Error when LogicBoolean" & ex.Message, False, True)

        End Try

        Return bolValue

    End Function

#End Region

#End Region

End Module
