' Holds the shared state of a questionnaire-taking program and drives each interview from launch
' to saved record. Main finds the question and data files and opens the start form. It uses either
' a lock file that names the questionnaire or a config file that names both files. StartQue then
' resets the per-interview state, loads the file info and the first question, and stamps a blank
' fixed-width record with the next record number. FindNext moves from page to page, using the
' optional logic file for jumps and reading later questions the first time they are reached, until
' the question number passes the last one and the finish form appears. WriteToServer may upload
' the record first. WriteDatafile then stamps and saves the record and, depending on its choice
' argument, starts the next interview, returns to the start form or closes it.
Imports System.IO
Imports TSSPDA.CalClass
Imports TSSPDA.ClassFileInfo
Imports TSSPDA.ClassColumn

Module GlobalPDATSS
    Public TotalQuesNum As Integer
    ''' <summary>
    ''' Questions as read from the question file. Question holds working copies made by
    ''' CloneQuestion, and StartQue and FindNext reset a copy from here when its QuestionChanged
    ''' holds 999.99 or -9999.99. An entry whose QuestionText is Nothing is a placeholder not yet
    ''' read from the file.
    ''' </summary>
    Public QuestionOrig() As ClassQuestion
    Public Question() As ClassQuestion
    Public LogicQuestion() As ClassQuestionLogic
    ''' <summary>
    ''' Built page form per question number. StartQue reallocates this for each interview, and
    ''' WriteDatafile disposes every built entry after a save.
    ''' </summary>
    Public QuestionPage() As FormQuesDisplay
    ''' <summary>
    ''' History of shown question numbers; ShowNoIndex points at the current page. FindNext advances
    ''' the index only after validating a page, so a page skipped through the recursive
    ''' FindNext(False) call reuses the same slot.
    ''' </summary>
    Public ShowNo() As Integer
    Public ShowNoIndex As Integer
    Public PageRandom() As Boolean
    ''' <summary>
    ''' Page state per question. StartQue resets every entry to Never, and FindNext reuses a built
    ''' page only when its entry is Exist.
    ''' </summary>
    Public ShowFlag() As PageStatus
    Public QuestionlblHeight() As Integer
    ''' <summary>
    ''' Answer strings per question and response slot. FindNext refills them from DataString when a
    ''' question's columns lie before CurrentHighestCol.
    ''' </summary>
    Public Answer(,) As String
    Public AnswerText() As TextBox
    Public SubQCheckBox(,) As CheckBox
    Public SubQRadioBtn(,) As RadioButton
    Public SubQText(,) As Label
    Public SubQAnswerText(,) As TextBox
    Public AGCCheckBox(,,) As CheckBox
    Public AGCRadioBtn(,,) As RadioButton
    Public AGCPanel(,) As Panel
    Public QuestionStepAfter As Integer
    Public QuestionStepBefore As Integer
    Public LastPage As Integer
    Public DataNo As Integer
    Public DataFile As String
    ''' <summary>
    ''' Fixed-width records for this session, one per interview, indexed by DataNo. Each has
    ''' DataLength characters: the zero-padded record number in the first AnswerDig columns, and
    ''' interviewer, date, time and duration in the last 25.
    ''' </summary>
    Public DataString() As String
    Public FileName As String
    Public FileDir As String
    Public FileQinName As String
    Public QinExists As Boolean
    Public FormStart As formMain
    Public FormF As FormFinish
    Public InterviewerIDF As FormInterviewerID
    Public FileFormat As String
    Public MaxRandom As Integer
    Public BeginRandom As Integer
    Public RandomOrder() As Integer
    Public RandomStep As Integer
    ''' <summary>
    ''' When True, StartQue numbers records from 1 and WriteDatafile overwrites the data file
    ''' instead of appending. WriteDatafile clears it after choices 1 and 2.
    ''' </summary>
    Public NewDataF As Boolean
    Public NextAnswerNo As Integer
    Public SurveyFinish As Boolean
    ''' <summary>
    ''' StartQue sets a fixed sentinel value here, and WriteDatafile treats that value as an
    ''' interview whose start was never recorded.
    ''' </summary>
    Public timeStart As Date
    Public InterviewerID As String
    Public URLString As String
    Public timeFinish As Date
    ''' <summary>
    ''' Replaced by ReadFileInfo in StartQue. Its AnswerDig, DataLength and NoOfQuestions set the
    ''' layout of every record and the size of every per-question array.
    ''' </summary>
    Public FileInfo As New ClassFileInfo
    Public ColumnLabel(5) As Label
    Public Column(5) As ClassColumn
    ''' <summary>
    ''' Upper bound used when WriteDatafile reallocates DataString after the buffer fills; ReDim
    ''' with 200 gives slots 0 to 200.
    ''' </summary>
    Public MaxNoOfData As Integer = 200

    Public QueReady As Boolean = False
    Public DataReady As Boolean = False
    Public QueName As String = ""
    Public DataName As String = ""
    Public RandomBegin As Boolean = False
    Public QFontHeight As Integer = 20
    Public AFontHeight As Integer = 20
    Public Font7Height As Integer = 12
    Public ACharPerLine As Integer = 41
    Public Font7PerLine As Integer = 50

    Public QuestionnaireStart As Boolean = False
    Public AutoStart As Boolean = False
    Public PDAdemo As Boolean = False
    Public Abandon As Boolean = False

    Public CurrentHighestCol As Integer = 0
    Public Connect As Boolean = True
    Public FontNotFoundMsg As Boolean = False
    'It can record the sample which currently contains the highest answer column, to compare with the current one'
    'if the coming one is higher, then the column could be updated to the current one'


    Sub Main()
        Dim sr As StreamReader = Nothing
        ' Seeds the VB random number generator once for the whole run.
        Randomize()
        Try
            ' Sample files are moved, not copied, from the install folder into the documents
            ' folder, and only when the target is absent, so an existing copy there is never
            ' overwritten.
            If Not Directory.Exists("\My Documents\TSS") Then
                Directory.CreateDirectory("\My Documents\TSS")
            End If
            If Not File.Exists("\My Documents\TSS\sample.xml") And File.Exists("\Program Files\The Survey System PDA\sample.xml") Then
                File.Move("\Program Files\The Survey System PDA\sample.xml", "\My Documents\TSS\sample.xml")
            End If

            If Not File.Exists("\My Documents\TSS\sampleQin.xml") And File.Exists("\Program Files\The Survey System PDA\sampleQin.xml") Then
                File.Move("\Program Files\The Survey System PDA\sampleQin.xml", "\My Documents\TSS\sampleQin.xml")
            End If

            If Not File.Exists("\My Documents\TSS\sample.dap") And File.Exists("\Program Files\The Survey System PDA\sample.dap") Then
                File.Move("\Program Files\The Survey System PDA\sample.dap", "\My Documents\TSS\sample.dap")
            End If
            '======================================"

            FormStart = New formMain

            ' A lock file switches on autostart mode. Folders are tried in a fixed order, first
            ' the documents folder and then three storage card names, and only the first lock file
            ' found is read. Its first line names the questionnaire file without a folder.
            If File.Exists("\My Documents\TSS\TSSPDALOK.txt") Then
                AutoStart = True
                sr = New StreamReader("\My Documents\TSS\TSSPDALOK.txt")
                QueName = sr.ReadLine()
                sr.Close()
            ElseIf File.Exists("\Storage Card\TSS\TSSPDALOK.txt") Then
                AutoStart = True
                sr = New StreamReader("\storage Card\TSS\TSSPDALOK.txt")
                QueName = sr.ReadLine()
                sr.Close()
            ElseIf File.Exists("\sg card\TSS\TSSPDALOK.txt") Then
                AutoStart = True
                sr = New StreamReader("\sg card\TSS\TSSPDALOK.txt")
                QueName = sr.ReadLine()
                sr.Close()
            ElseIf File.Exists("\sd card\TSS\TSSPDALOK.txt") Then
                AutoStart = True
                sr = New StreamReader("\sd card\TSS\TSSPDALOK.txt")
                QueName = sr.ReadLine()
                sr.Close()
            End If

            Dim queFound As Boolean = False

            ' The questionnaire is searched for in the same four folders in the same order, and
            ' QueName becomes the full path of the first match. That folder need not be the one
            ' holding the lock file.
            If AutoStart = True AndAlso QueName <> "" Then
                If File.Exists("\My Documents\TSS\" & QueName) Then
                    QueName = "\My Documents\TSS\" + QueName
                    queFound = True

                ElseIf File.Exists("\Storage Card\TSS\" & QueName) Then
                    QueName = "\Storage Card\TSS\" + QueName
                    queFound = True

                ElseIf File.Exists("\sg card\TSS\" & QueName) Then
                    QueName = "\sg card\TSS\" + QueName
                    queFound = True

                ElseIf File.Exists("\sd card\TSS\" & QueName) Then
                    QueName = "\sd card\TSS\" + QueName
                    queFound = True
                End If
            End If

            ' An empty first line in the lock file also ends here, because the search above is
            ' skipped and queFound stays False.
            If AutoStart = True And queFound = False Then
                Msg("The Survey System can not find the Question File: " + QueName + ". Please check your TSSPDALOK.txt.", True)
                Exit Sub

            ElseIf AutoStart = True And queFound = True Then
                ' Everything from the last dot onward is stripped. A name with no dot gives -1, so
                ' Remove throws and control passes to the Catch below.
                Dim PosAt As Integer = QueName.LastIndexOf(".")
                Dim newque As String = QueName.Remove(PosAt, QueName.Length - PosAt)

                ' Labels show at most 30 characters plus an ellipsis. newque still carries the
                ' folder, so with the 18-character documents folder prefix, any base name of 12 or
                ' more characters is cut off.
                If Len(newque) >= 30 Then
                    FormStart.lblQue.Text = "Question: " + newque.Substring(0, 30) + "..."

                Else
                    FormStart.lblQue.Text = "Question: " + newque
                End If
                QueReady = True

                If Len(newque) >= 30 Then
                    FormStart.lblData.Text = "Data: " + newque.Substring(0, 30) + "..."
                Else
                    FormStart.lblData.Text = "Data: " + newque
                End If
                ' In autostart mode the data file is the questionnaire path with its extension
                ' replaced by .dap, so both files share a folder and base name.
                DataName = newque + ".dap"
                DataReady = True
                FormStart.ShowDialog()
            End If

            ' Without a lock file, the config file supplies a question file path on its first line
            ' and a data file path on its second. Each path is marked ready only if that file
            ' still exists, and the start form opens even when there is no config file.
            If AutoStart = False Then
                If File.Exists("\My Documents\TSS\TSSPDACFG.txt") Then
                    sr = New StreamReader("\My Documents\TSS\TSSPDACFG.txt")
                    QueName = sr.ReadLine()
                    DataName = sr.ReadLine()

                    If QueName <> "" Then
                        Dim PosAt As Integer = QueName.LastIndexOf(".")
                        Dim newque As String = QueName.Remove(PosAt, QueName.Length - PosAt)

                        If File.Exists(QueName) Then
                            If Len(newque) >= 30 Then
                                FormStart.lblQue.Text = "Question: " + newque.Substring(0, 30) + "..."
                            Else
                                FormStart.lblQue.Text = "Question: " + newque
                            End If
                            QueReady = True
                        End If
                    End If

                    If DataName <> "" Then
                        Dim PosAt As Integer = DataName.LastIndexOf(".")
                        Dim newdata As String = DataName.Remove(PosAt, DataName.Length - PosAt)

                        If File.Exists(DataName) Then

                            If Len(newdata) >= 30 Then
                                FormStart.lblData.Text = "Data: " + newdata.Substring(0, 30) + "..."
                            Else
                                FormStart.lblData.Text = "Data: " + newdata
                            End If
                            DataReady = True
                        End If
                    End If

                    sr.Close()

                End If

                FormStart.ShowDialog()
            End If

        Catch ex As Exception
            ' Cleanup disposes the question pages up to TotalQuesNum, then the interviewer ID,
            ' finish and start forms, each only if it was created.
            Msg("Error starting the questionnaire. Check or recreate the Question File in The Survey System and start this program again.", True, True)
            If Not sr Is Nothing Then
                sr.Close()
            End If
            If Not QuestionPage Is Nothing Then
                Dim indexofTSS As Integer

                For indexofTSS = 1 To TotalQuesNum
                    If Not QuestionPage(indexofTSS) Is Nothing Then
                        QuestionPage(indexofTSS).Dispose()
                    End If
                Next
            End If

            If Not InterviewerIDF Is Nothing Then
                InterviewerIDF.Dispose()
            End If
            If Not FormF Is Nothing Then
                FormF.Dispose()
            End If
            If Not FormStart Is Nothing Then
                FormStart.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Prepares and shows the first page of a new interview. The session setup runs only when
    ''' DataNo is 0, that is, for the first interview of a session or after the record buffer
    ''' wrapped. That setup covers file info, the license check, record numbering and the question
    ''' arrays. Later interviews keep it and rebuild only the per-page arrays and the blank record.
    ''' </summary>
    Public Sub StartQue()
        MaxRandom = 0
        RandomStep = 0
        CurrentHighestCol = 0
        RandomBegin = False
        SurveyFinish = False
        Dim sr As StreamReader = Nothing
        Try
            Abandon = False

            ' The logic file name replaces a four-character extension with Qin.xml, so survey.xml
            ' gives surveyQin.xml. Whether that file exists decides every call into InterviewLogic
            ' made from this module.
            FileQinName = QueName.Remove(QueName.LastIndexOf("."), 4) & "Qin.xml"

            If File.Exists(FileQinName) Then
                QinExists = True
            Else
                QinExists = False
            End If

            If (DataNo = 0) Then

                FontNotFoundMsg = False
                NextAnswerNo = 1
                FileInfo = ReadXMLFile.ReadFileInfo(QueName)
                ' ReadFileInfo has already shown its message and closed the forms.
                If FileInfo Is Nothing Then Exit Sub

                ' A questionnaire without a URL turns uploading off. Otherwise the trimmed URL
                ' becomes the prefix that WriteToServer appends the record to.
                If FileInfo.URL Is Nothing Then
                    Connect = False
                Else
                    Connect = True
                    URLString = FileInfo.URL.Trim
                End If

                ' Without a valid key the program runs in evaluation mode. That mode allows at
                ' most 10 questions here, and at most 10 records in the data file, which is
                ' checked below on every start.
                PDAdemo = Not MethoCollection.Checkkey(FileInfo)

                If PDAdemo Then
                    MessageBox.Show("You do not have a PDA Station license.  Entering Evaluation Mode.")
                End If

                If PDAdemo And FileInfo.NoOfQuestions > 10 Then
                    MessageBox.Show("This questionnaire has more than 10 questions,the maximum allowed in the Evaluation Edition. ")
                    Cursor.Current = Cursors.Default
                    Exit Sub
                End If

                ' The next record number is one more than the number at the start of the data
                ' file's last line that parses; lines too short or not numeric are skipped by the
                ' empty Catch. With AnswerDig 4 and a last line beginning 0012, NextAnswerNo
                ' becomes 13.
                If (File.Exists(DataName) = False) Or NewDataF Then
                    NextAnswerNo = 1
                Else

                    sr = New StreamReader(DataName)
                    Dim row As String
                    Dim col As String

                    While sr.Peek() >= 0
                        row = sr.ReadLine()
                        Try
                            col = row.Substring(0, FileInfo.AnswerDig)
                            col = col.Trim()
                            NextAnswerNo = CInt(col) + 1
                        Catch ex As Exception

                        End Try
                    End While
                    sr.Close()
                End If

                ' WriteDatafile stamps the trailer into columns DataLength - 24 through
                ' DataLength, so a record must be longer than those 25 columns.
                If FileInfo.DataLength <= 25 Then
                    Msg("Please check the DataLength in the .xml file", True)
                    Exit Sub

                End If

                DataString(DataNo) = New String(" "c, FileInfo.DataLength)

                ' Arrays get NoOfQuestions + 1 slots so that question numbers index them directly.
                ' Every question starts as an empty placeholder.
                ReDim QuestionOrig(FileInfo.NoOfQuestions), Question(FileInfo.NoOfQuestions), LogicQuestion(FileInfo.NoOfQuestions)
                ReDim QuestionlblHeight(FileInfo.NoOfQuestions)
                Dim index As Integer
                For index = 1 To FileInfo.NoOfQuestions
                    QuestionlblHeight(index) = 0
                Next
                For index = 1 To FileInfo.NoOfQuestions
                    QuestionOrig(index) = New ClassQuestion
                    Question(index) = New ClassQuestion
                Next
                ' Logic for question 1 is read now; FindNext reads logic for other questions when
                ' it first reaches them.
                If QinExists Then
                    LogicQuestion(1) = New ClassQuestionLogic
                    InterviewLogic.ReadLogic(1)
                End If
                ' Only question 1 is read from the file here. FindNext reads each other question
                ' the first time its QuestionText is Nothing.
                QuestionOrig(1) = ReadXMLFile.ReadQuestion(QueName, 1)
                Question(1) = MethoCollection.CloneQuestion(QuestionOrig(1))
            End If

            ' Evaluation limit on the data file: NextAnswerNo 11 means the file already ends with
            ' record 10.
            If PDAdemo And NextAnswerNo > 10 Then
                MessageBox.Show("This data file already has 10 questionnaires, the maximum allowed in the Evaluation Edition.")
                Cursor.Current = Cursors.Default
                Exit Sub
            End If
            ' These per-page arrays are rebuilt for every interview, dropping the previous
            ' interview's controls. ReDim bounds are inclusive, so each question gets subquestion
            ' rows 0 to 15, response slots 0 to 99, and groups 0 to 15 of 0 to 5 controls.
            ReDim QuestionPage(FileInfo.NoOfQuestions)
            ReDim ShowNo(FileInfo.NoOfQuestions)
            ReDim ShowFlag(FileInfo.NoOfQuestions)
            ReDim PageRandom(FileInfo.NoOfQuestions)

            ReDim SubQAnswerText(FileInfo.NoOfQuestions, 15)
            ReDim SubQText(FileInfo.NoOfQuestions, 15)
            ReDim AnswerText(FileInfo.NoOfQuestions)
            ReDim SubQCheckBox(FileInfo.NoOfQuestions, 99)
            ReDim SubQRadioBtn(FileInfo.NoOfQuestions, 99)
            ReDim Answer(FileInfo.NoOfQuestions, 99)

            ReDim AGCPanel(FileInfo.NoOfQuestions, 15) '15 groups'
            ReDim AGCRadioBtn(FileInfo.NoOfQuestions, 15, 5) '5 subquestion'
            ReDim AGCCheckBox(FileInfo.NoOfQuestions, 15, 5)

            ' Each interview starts on a blank record, also in the slot an abandoned one left.
            DataString(DataNo) = New String(" "c, FileInfo.DataLength)
            ' The record number is right-aligned so it ends at column AnswerDig, and the loop
            ' below fills the columns before it with zeros. With AnswerDig 4, record 37 becomes
            ' 0037.
            Mid(DataString(DataNo), FileInfo.AnswerDig - MethoCollection.GetLengthInt(NextAnswerNo) + 1) = NextAnswerNo

            Dim index1 As Integer
            For index1 = 1 To FileInfo.AnswerDig - MethoCollection.GetLengthInt(NextAnswerNo)
                Mid(DataString(DataNo), index1) = "0"
            Next

            Dim indexShowFlag As Integer
            ' No page has been built yet for this interview, and none is marked for random order.
            For indexShowFlag = 1 To FileInfo.NoOfQuestions
                ShowFlag(indexShowFlag) = PageStatus.Never
                PageRandom(indexShowFlag) = False
            Next

            LastPage = FileInfo.NoOfQuestions
            RandomStep = 0
            ShowNoIndex = 1
            ' The history starts with question 1 in slot 1, and the step values start as if no
            ' jump had happened.
            ShowNo(ShowNoIndex) = 1

            QuestionStepAfter = 1
            QuestionStepBefore = 0
            ' If the real start time is never recorded, WriteDatafile stores a duration of zero.
            timeStart = New Date(1900, 01, 01, 0, 0, 0)

            ' Before-logic may replace question 1 with another starting question.
            ' QuestionPrepareSet then runs on whichever question will actually be shown.
            If QinExists = True Then
                QuestionStepBefore = InterviewLogic.LogicBeforeIntSet(ShowNo(ShowNoIndex))
                ShowNo(ShowNoIndex) = QuestionStepBefore
                ' As in FindNext, a later question is read in before its page is built.
                If QuestionOrig(ShowNo(ShowNoIndex)).QuestionText Is Nothing Then
                    QuestionOrig(ShowNo(ShowNoIndex)) = ReadXMLFile.ReadQuestion(QueName, ShowNo(ShowNoIndex))
                    Question(ShowNo(ShowNoIndex)) = MethoCollection.CloneQuestion(QuestionOrig(ShowNo(ShowNoIndex)))
                End If
                ' A working copy holding either marker value in QuestionChanged is reset from the
                ' original before display.
                If Question(ShowNo(ShowNoIndex)).QuestionChanged = 999.99 Or Question(ShowNo(ShowNoIndex)).QuestionChanged = -9999.99 Then
                    Question(ShowNo(ShowNoIndex)) = MethoCollection.CloneQuestion(QuestionOrig(ShowNo(ShowNoIndex)))
                End If
                InterviewLogic.QuestionPrepareSet(ShowNo(ShowNoIndex))
            End If

            ' Only the first interview of a session can stop at the interviewer ID form, and only
            ' when no ID is held yet and either date recording or uploading is on. In every other
            ' case the first page is built directly with NextQue.
            If DataNo = 0 Then
                If InterviewerID Is Nothing Then
                    If FileInfo.RecordDate = True Or Connect Then
                        InterviewerIDF = New FormInterviewerID
                        Cursor.Current = Cursors.Default
                        InterviewerIDF.Show()
                    Else
                        Cursor.Current = Cursors.Default
                        QuesDisplay.NextQue(ShowNo(ShowNoIndex))
                    End If

                Else
                    Cursor.Current = Cursors.Default
                    QuesDisplay.NextQue(ShowNo(ShowNoIndex))
                End If

            Else
                QuesDisplay.NextQue(ShowNo(ShowNoIndex))
            End If
        Catch ex As Exception
            Msg("Error displaying the first page. Check or recreate the Question File in The Survey System and start this program again.", True, True)
            If Not sr Is Nothing Then
                sr.Close()
            End If
            ' After a failure the program is closed and the start form disposed, so the interview
            ' cannot continue in a half-built state.
            closeProgram()

            If Not FormStart Is Nothing Then
                FormStart.Dispose()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Moves from the current page to the next one. With CheckNeeded, the current answers are
    ''' validated first and the next question is pushed onto the ShowNo history. Without it, the
    ''' current history slot is overwritten, which is how a page that should not appear gets
    ''' skipped.
    ''' </summary>
    Sub FindNext(ByVal CheckNeeded As Boolean)
        Try
            Cursor.Current = Cursors.WaitCursor
            Dim a As Boolean = True
            Dim Ai As Integer
            If CheckNeeded = True Then
                a = CheckAnswer.CheckQuesSpec(ShowNo(ShowNoIndex))
                If a And QinExists Then
                    a = InterviewLogic.LogicBooleanSet(ShowNo(ShowNoIndex))
                End If
            End If
            If a Then
                If SurveyFinish = True Then
                    QuestionnaireStart = False
                    FormF = New FormFinish
                    Cursor.Current = Cursors.Default
                    FormF.Show()
                Else
                    If QinExists Then
                        ' Without a logic file, questions follow in numeric order.
                        QuestionStepAfter = InterviewLogic.LogicAfterIntSet(ShowNo(ShowNoIndex))
                    Else
                        QuestionStepAfter = ShowNo(ShowNoIndex) + 1
                    End If

                    ' A question number past the last one ends the interview and opens the finish
                    ' form. This applies to the after-jump here and the before-jump below.
                    If QuestionStepAfter > FileInfo.NoOfQuestions Then
                        SurveyFinish = True
                        QuestionnaireStart = False
                        FormF = New FormFinish
                        Cursor.Current = Cursors.Default
                        FormF.Show()
                    Else
                        If CheckNeeded = True Then
                            ShowNoIndex = ShowNoIndex + 1
                        End If
                        ShowNo(ShowNoIndex) = QuestionStepAfter

                        ' Logic for a question is read once, the first time its slot is Nothing.
                        If QinExists And LogicQuestion(ShowNo(ShowNoIndex)) Is Nothing Then
                            LogicQuestion(ShowNo(ShowNoIndex)) = New ClassQuestionLogic
                            InterviewLogic.ReadLogic(ShowNo(ShowNoIndex))

                        End If

                        If QuestionOrig(ShowNo(ShowNoIndex)).QuestionText Is Nothing Then
                            QuestionOrig(ShowNo(ShowNoIndex)) = ReadXMLFile.ReadQuestion(QueName, ShowNo(ShowNoIndex))
                            Question(ShowNo(ShowNoIndex)) = MethoCollection.CloneQuestion(QuestionOrig(ShowNo(ShowNoIndex)))
                        End If

                        ' When the question's first column lies before CurrentHighestCol, its part
                        ' of the record already holds data, so the answers are reloaded from
                        ' DataString into Answer. With StartColumn 30, 3 responses and 2 digits,
                        ' the slice is columns 30 to 35.
                        Select Case Question(ShowNo(ShowNoIndex)).Kind
                            Case QuestionKind.SingleQMultiResponse, QuestionKind.MultiQResponses
                                If Question(ShowNo(ShowNoIndex)).StartColumn < CurrentHighestCol Then
                                    Answer(ShowNo(ShowNoIndex), 1) = Mid(DataString(DataNo), Question(ShowNo(ShowNoIndex)).StartColumn, Question(ShowNo(ShowNoIndex)).NumberOfResponses * Question(ShowNo(ShowNoIndex)).NumberOfDigits)
                                End If

                            Case QuestionKind.MultiQAsingleOrMResponses, QuestionKind.MultiQSMResponses
                                ' Grouped questions read one NumberOfDigits field per subquestion,
                                ' laid back to back from the first subquestion's start column.
                                ' SubStartColumn 40 with 1 digit and 3 subquestions reads columns
                                ' 40, 41 and 42.
                                If Question(ShowNo(ShowNoIndex)).SubQuestion(1).SubStartColumn < CurrentHighestCol Then
                                    If Question(ShowNo(ShowNoIndex)).Kind = QuestionKind.MultiQSMResponses _
                                            And Question(ShowNo(ShowNoIndex)).NumberOfSubQuestions = 0 Then
                                        ' With no subquestions, the single field read is the one
                                        ' right after the field at SubStartColumn.
                                        Answer(ShowNo(ShowNoIndex), 1) = Mid(DataString(DataNo), Question(ShowNo(ShowNoIndex)).SubQuestion(1).SubStartColumn + Question(ShowNo(ShowNoIndex)).NumberOfDigits, Question(ShowNo(ShowNoIndex)).NumberOfDigits)
                                    Else
                                        For Ai = 1 To Question(ShowNo(ShowNoIndex)).NumberOfSubQuestions
                                            Answer(ShowNo(ShowNoIndex), Ai) = Mid(DataString(DataNo), Question(ShowNo(ShowNoIndex)).SubQuestion(1).SubStartColumn _
                                            + (Ai - 1) * Question(ShowNo(ShowNoIndex)).NumberOfDigits, Question(ShowNo(ShowNoIndex)).NumberOfDigits)
                                        Next
                                    End If
                                End If
                            Case QuestionKind.TextQuestion
                                If Question(ShowNo(ShowNoIndex)).StartColumn < CurrentHighestCol Then
                                    ' A text answer is read as one NumberOfDigits-wide field from
                                    ' StartColumn.
                                    Answer(ShowNo(ShowNoIndex), 1) = Mid(DataString(DataNo), Question(ShowNo(ShowNoIndex)).StartColumn, Question(ShowNo(ShowNoIndex)).NumberOfDigits)
                                End If
                        End Select

                        If Question(ShowNo(ShowNoIndex)).QuestionChanged = 999.99 Or Question(ShowNo(ShowNoIndex)).QuestionChanged = -9999.99 Then
                            'in each calculating question(include the calculations in the branch), after displaying the questions have been operated without any branch jump,
                            ' if back the calculating question again, the value will change back'
                            Question(ShowNo(ShowNoIndex)) = MethoCollection.CloneQuestion(QuestionOrig(ShowNo(ShowNoIndex)))
                        End If

                        ' StartQue handles slot 1, so here before-logic applies only past it. A
                        ' redirect can land on a question not yet loaded, so logic reading,
                        ' loading and the marker reset are repeated below for the new target.
                        If ShowNoIndex > 1 Then 'the Interview logic only effective with types of No-display and Do options.
                            If QinExists Then
                                QuestionStepBefore = InterviewLogic.LogicBeforeIntSet(ShowNo(ShowNoIndex))
                                If QuestionStepBefore > FileInfo.NoOfQuestions Then
                                    SurveyFinish = True
                                    QuestionnaireStart = False
                                    FormF = New FormFinish
                                    Cursor.Current = Cursors.Default
                                    FormF.Show()
                                    Exit Sub
                                Else
                                    ShowNo(ShowNoIndex) = QuestionStepBefore
                                End If
                            End If
                        End If
                        If QinExists And LogicQuestion(ShowNo(ShowNoIndex)) Is Nothing Then
                            LogicQuestion(ShowNo(ShowNoIndex)) = New ClassQuestionLogic
                            InterviewLogic.ReadLogic(ShowNo(ShowNoIndex))
                        End If


                        If QuestionOrig(ShowNo(ShowNoIndex)).QuestionText Is Nothing Then
                            QuestionOrig(ShowNo(ShowNoIndex)) = ReadXMLFile.ReadQuestion(QueName, ShowNo(ShowNoIndex))
                            Question(ShowNo(ShowNoIndex)) = MethoCollection.CloneQuestion(QuestionOrig(ShowNo(ShowNoIndex)))
                        End If


                        If Question(ShowNo(ShowNoIndex)).QuestionChanged = 999.99 Or Question(ShowNo(ShowNoIndex)).QuestionChanged = -9999.99 Then
                            'in each calculating question(include the calculations in the branch), after displaying the questions have been operated without any branch jump,
                            ' if back the calculating question again, the value will change back'
                            Question(ShowNo(ShowNoIndex)) = MethoCollection.CloneQuestion(QuestionOrig(ShowNo(ShowNoIndex)))
                        End If

                        If QinExists Then
                            InterviewLogic.QuestionPrepareSet(ShowNo(ShowNoIndex))

                        End If

                        ' A question flagged NoOnlyPreviousAnswer whose QuestionChanged is
                        ' -9999.99 is skipped. The recursive call finds the following question
                        ' without validating and overwrites this history slot.
                        If Question(ShowNo(ShowNoIndex)).NoOnlyPreviousAnswer And Question(ShowNo(ShowNoIndex)).QuestionChanged = -9999.99 Then
                            FindNext(False)

                        ElseIf ShowFlag(ShowNo(ShowNoIndex)) = PageStatus.Exist Then

                            If Question(ShowNo(ShowNoIndex)).QuestionChanged <> -9999.99 And Question(ShowNo(ShowNoIndex)).CalCheck = False Then
                                QuesDisplay.FindQue(ShowNo(ShowNoIndex))
                            Else
                                QuesDisplay.NextQue(ShowNo(ShowNoIndex))
                            End If
                        Else
                            ' A page never built goes straight to NextQue.
                            QuesDisplay.NextQue(ShowNo(ShowNoIndex))
                        End If
                    End If
                End If
            Else
                ' A failed check keeps the interview on the current page.
                QuesDisplay.FindQue(ShowNo(ShowNoIndex))
            End If
        Catch ex As Exception
            Msg("Error finding next question to be displayed " + ex.Message, True, True)
        End Try
    End Sub

    ''' <summary>
    ''' Uploads the current record as one HTTP request, unless the interview was abandoned, then
    ''' saves locally with the same ChoiceInt. Only ChoiceInt 1, 2 or 3 leads to a save. A failure
    ''' while uploading shows a message, turns Connect off and still saves locally.
    ''' </summary>
    Sub WriteToServer(ByVal ChoiceInt As Integer)
        Try
            If Abandon = False Then
                Dim Qnumber As String
                Dim Qdata As String
                Dim Qlength As String
                Dim Qstring As String

                ' Spaces become asterisks so blank answer columns keep their positions in the URL.
                ' The record number is not sent; the first data column, AnswerDig + 1, is sent
                ' instead. With AnswerDig 4 and the trimmed record 00121 3, the URL ends in
                ' 5+3+1*3.
                Qstring = DataString(DataNo).Trim()
                Qstring = Qstring.Replace(" ", "*")

                Qdata = Qstring.Substring(FileInfo.AnswerDig, Len(Qstring) - FileInfo.AnswerDig)
                Qnumber = FileInfo.AnswerDig + 1
                Qlength = Len(Qstring) - FileInfo.AnswerDig

                Dim uri As New Uri(URLString + Qnumber + "+" + Qlength + "+" + Qdata)

                Dim request As Net.WebRequest = Net.WebRequest.Create(uri)
                ' The server gets 60 seconds. The response body is never read, and a timeout or an
                ' error status throws into the Catch.
                request.Timeout = 60000
                Dim response As Net.WebResponse = request.GetResponse
                response.Close()
            End If

            Select Case ChoiceInt
                Case 1
                    WriteDatafile(1)
                Case 2
                    WriteDatafile(2)
                Case 3
                    WriteDatafile(3)
            End Select

        Catch ex As Exception

            MessageBox.Show("Cannot connect. Data file will be saved in your PDA.")
            Connect = False

            Select Case ChoiceInt
                Case 1
                    WriteDatafile(1)
                Case 2
                    WriteDatafile(2)
                Case 3
                    WriteDatafile(3)
            End Select

        End Try

    End Sub

    ''' <summary>
    ''' Finishes the record and saves it. Unless the interview was abandoned, it stamps the trailer
    ''' columns, writes the record, and moves DataNo on. Abandoned or not, it then disposes the
    ''' pages and the finish form and acts on ChoiceInt: 1 starts the next interview, 2 shows the
    ''' start form again, and 3 disposes the start form.
    ''' </summary>
    Sub WriteDatafile(ByVal ChoiceInt As Integer)
        Dim swdata As StreamWriter = Nothing
        Dim iIndex As Integer
        Try
            If Abandon = False Then
                Dim monthA() As String
                Dim MNewday As Date = Today
                Dim Mtoday As String
                Dim Mnumber As Integer
                ' The short date is taken apart on "/", "-" or ".".
                Mtoday = MNewday.ToString("d")

                ' The separator checks run in order and a later match replaces an earlier split,
                ' so a short date containing several of these characters is split on the last one
                ' checked.
                If Mtoday.IndexOf("/") >= 0 Then
                    monthA = Mtoday.Trim.Split("/")
                End If

                If Mtoday.IndexOf("-") >= 0 Then
                    monthA = Mtoday.Trim.Split("-")
                End If

                If Mtoday.IndexOf(".") >= 0 Then
                    monthA = Mtoday.Trim.Split(".")
                End If
                ' Every part but the last is zero-padded to two characters. A last part of four or
                ' more characters loses its first two, so parts 3, 7 and a four-digit year give
                ' 03, 07 and the year's last two digits, which fit the 8 columns below.
                For iIndex = 0 To monthA.GetLength(0) - 2
                    If Len(monthA(iIndex)) < 2 Then
                        monthA(iIndex) = "0" + monthA(iIndex)
                    End If
                Next

                If Len(monthA(monthA.GetLength(0) - 1)) >= 4 Then
                    monthA(monthA.GetLength(0) - 1) = monthA(monthA.GetLength(0) - 1).Remove(0, 2)
                End If

                ' Parts are rejoined with slashes in the culture's own order, and the trailing
                ' slash is removed.
                Mtoday = ""
                For iIndex = 0 To monthA.GetLength(0) - 1
                    Mtoday = Mtoday + monthA(iIndex) + "/"
                Next

                Mnumber = Mtoday.LastIndexOf("/")
                Mtoday = Mtoday.Remove(Mnumber, 1)

                ' The date occupies columns DataLength - 19 to DataLength - 12.
                Mid(DataString(DataNo), FileInfo.DataLength - 19, 8) = Mtoday

                Dim Mtime As String
                Mtime = timeFinish.ToString("t")

                ' The short time is placed so its colon always falls at column DataLength - 8, so
                ' a two-digit hour starts one column earlier than a one-digit hour. Five
                ' characters are copied in either case.
                If Mtime.IndexOf(":") = 2 Then
                    Mid(DataString(DataNo), FileInfo.DataLength - 9 - 1, 5) = Mtime
                Else
                    Mid(DataString(DataNo), FileInfo.DataLength - 9, 5) = Mtime
                End If

                ' Duration is split into minutes and seconds: 754 seconds is stored as 12 and 34.
                ' Each is right-aligned so it ends at DataLength - 2 and DataLength. An interview
                ' whose start was never recorded lasted no time.
                If timeStart = #1/1/1900# Then timeStart = timeFinish
                Dim Mseconds As Long = DateDiff(DateInterval.Second, timeStart, timeFinish, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                Dim iSeconds As Long = Mseconds Mod 60

                ' A one-digit seconds value goes into column DataLength alone; a two-digit value
                ' fills the last two columns.
                Mid(DataString(DataNo), FileInfo.DataLength - 1 + (2 - GetLengthInt(iSeconds)), GetLengthInt(iSeconds)) = iSeconds.ToString
                Dim iMinutes As Long = Mseconds \ 60

                ' Mid copies only as many characters as the value has. So 12 minutes fills columns
                ' DataLength - 3 and DataLength - 2, and the stated length of 3 never spills past
                ' the seconds.
                Mid(DataString(DataNo), FileInfo.DataLength - 4 + (3 - GetLengthInt(iMinutes)), 3) = iMinutes.ToString

                ' The interviewer ID fills columns DataLength - 24 to DataLength - 21, and those
                ' columns are blanked when dates are not recorded.
                If FileInfo.RecordDate = True Then
                    Mid(DataString(DataNo), FileInfo.DataLength - 24, 4) = InterviewerID
                Else
                    Mid(DataString(DataNo), FileInfo.DataLength - 24, 4) = New String(" "c, 4)
                End If

                ' NextAnswerNo advances before the write, so the next StartQue numbers its record
                ' one higher without rereading the file.
                NextAnswerNo = NextAnswerNo + 1
                If NewDataF Then
                    swdata = New StreamWriter(DataName)
                Else
                    swdata = New StreamWriter(DataName, True)
                End If

                swdata.WriteLine(DataString(DataNo))
                swdata.Close()

                ' DataNo moves to the next buffer slot, which gets a fresh blank record. Once the
                ' last slot is used, the buffer is reallocated and DataNo returns to 0. The next
                ' StartQue then redoes the session setup, rereading the file info and the last
                ' record number.
                If DataNo < DataString.GetLength(0) - 1 Then
                    DataNo = DataNo + 1
                    DataString(DataNo) = New String(" ", FileInfo.DataLength)
                Else

                    Msg("You have finished 200 questionnaires", True)
                    DataNo = 0
                    ReDim DataString(MaxNoOfData)
                End If
            End If
            ' Pages are disposed after every save, because StartQue reallocates QuestionPage for
            ' the next interview.
            For iIndex = 1 To FileInfo.NoOfQuestions
                If Not QuestionPage(iIndex) Is Nothing Then
                    QuestionPage(iIndex).Dispose()
                End If
            Next
            If Not FormF Is Nothing Then
                FormF.Dispose()
            End If

            Select Case ChoiceInt
                Case 1
                    NewDataF = False
                    QuestionnaireStart = True
                    StartQue()
                Case 2
                    NewDataF = False
                    Cursor.Current = Cursors.Default
                    FormStart.Show()
                Case 3
                    ' Disposing the start form closes it, which ends its ShowDialog call in Main.
                    If Not FormStart Is Nothing Then
                        FormStart.Dispose()
                    End If
            End Select
        Catch ex As Exception
            Msg("Error writing data file" + ex.Message, True, True)

            If Not swdata Is Nothing Then
                swdata.Close()
            End If
            FormF.Dispose()

            ' The Catch repeats the ChoiceInt handling so the program still moves on after a
            ' failed save; choices 2 and 3 also dispose the pages here.
            Select Case ChoiceInt
                Case 1
                    NewDataF = False
                    QuestionnaireStart = True
                    StartQue()
                Case 2
                    For iIndex = 1 To FileInfo.NoOfQuestions
                        If Not QuestionPage(iIndex) Is Nothing Then
                            QuestionPage(iIndex).Dispose()
                        End If
                    Next
                    NewDataF = False
                    Cursor.Current = Cursors.Default
                    FormStart.Show()
                Case 3
                    For iIndex = 1 To FileInfo.NoOfQuestions
                        If Not QuestionPage(iIndex) Is Nothing Then
                            QuestionPage(iIndex).Dispose()
                        End If
                    Next
                    If Not FormStart Is Nothing Then
                        FormStart.Dispose()

                    End If
            End Select

        End Try

    End Sub
    ''' <summary>
    ''' Shows a message, logs it, or both. Logged lines are appended to the error file in the
    ''' documents folder, followed by the current short date and short time. If logging itself
    ''' fails, that error is shown with logging turned off, so the handler does not try to log
    ''' again.
    ''' </summary>
    Sub Msg(ByVal txt As String, Optional ByVal show As Boolean = False, Optional ByVal log As Boolean = False)
        Try
            If show Then
                MessageBox.Show(txt)
            End If
            If log Then
                Dim errors As StreamWriter
                If Not File.Exists("\My Documents\TSS\TSSPDAERROR.txt") Then
                    errors = New StreamWriter("\My Documents\TSS\TSSPDAERROR.txt")
                Else
                    errors = New StreamWriter("\My Documents\TSS\TSSPDAERROR.txt", True)
                End If
                Dim today As Date = Date.Today
                Dim date1 As String = today.ToString("d")
                Dim timeNow As Date = TimeOfDay
                Dim time As String = timeNow.ToString("t")
                errors.WriteLine(txt + " " + date1 + " " + time)

                errors.Close()
            End If

        Catch ex As Exception
            Msg("Error writing error log " + ex.Message, True, False)
        End Try

    End Sub

    ''' <summary>
    ''' Build state of a question's page, kept in ShowFlag. A page is Never until it is built, and
    ''' FindNext may reuse it through FindQue once it is Exist.
    ''' </summary>
    Public Enum PageStatus
        Never
        Exist
        Del
    End Enum

    Public Enum AndNextQ
        NoCase
        CaseWait
        CaseTrue
        CaseFalse
    End Enum
End Module
