' Validates the on-screen answer to one survey question and, if it passes, stores it in a
' fixed-column data record. CheckQuesSpec picks a branch by the question's Kind and reads the
' controls held in the shared GlobalPDATSS state: radio buttons, check boxes, grid cells or text
' boxes. On the first broken rule it shows a message box and returns False. Otherwise it keeps the
' answer twice: as a comma-led string in Answer, and as padded text written with the Mid statement
' into DataString(DataNo) at the question's columns. Each write raises CurrentHighestCol to the
' end of the field, and answering the question numbered LastPage sets SurveyFinish.
Option Strict On

Module CheckAnswer
    ''' <summary>
    ''' QuestionNo indexes Question, QuestionOrig, Answer and every control array. If Kind matches
    ''' no Case, control leaves the Select and the function returns the Boolean default, False. In
    ''' the looped branches each row or field is stored before the next one is checked, so a False
    ''' return can follow partial writes.
    ''' </summary>
    Public Function CheckQuesSpec(ByVal QuestionNo As Integer) As Boolean
        ' strSRBtnAns builds the comma-led answer, and NumStrSRBtn is a counter that is reset
        ' before each of its uses.
        Dim strSRBtnAns As String, NumStrSRBtn As Integer, i As Integer, j As Integer
        Dim Number As Double

        Try
            ' Kinds 1 and 4 pick from a list of sub-questions, 3 is a grid of sub-question rows by
            ' shared columns, 5 is numeric input, 7 is free text, and 8 is only checked for the
            ' finish flag.
            Select Case GlobalPDATSS.Question(QuestionNo).Kind
                Case 1, 4
                    strSRBtnAns = ""
                    If GlobalPDATSS.Answer(QuestionNo, 1) IsNot Nothing Then GlobalPDATSS.Answer(QuestionNo, 1) = ""
                    NumStrSRBtn = 0
                    ' The first pass only counts the checked controls. NumberOfResponses = 1 means
                    ' radio buttons, and any other value means check boxes.
                    For i = 1 To GlobalPDATSS.Question(QuestionNo).NumberOfSubQuestions
                        If GlobalPDATSS.Question(QuestionNo).NumberOfResponses = 1 Then
                            If GlobalPDATSS.SubQRadioBtn(QuestionNo, i).Checked Then NumStrSRBtn += 1
                        Else
                            If GlobalPDATSS.SubQCheckBox(QuestionNo, i).Checked Then NumStrSRBtn += 1
                        End If

                    Next i
                    ' An empty selection is rejected only when AnswerRequired is exactly 1.
                    ' Otherwise it falls through and stores an all-blank field.
                    If NumStrSRBtn = 0 And GlobalPDATSS.Question(QuestionNo).AnswerRequired = 1 Then
                        MessageBox.Show("Please answer this question.")
                        Return False
                    End If
                    ' This limit only matters for check boxes, since radio buttons in one group
                    ' allow one choice. For example, with NumberOfResponses 2, three ticks are
                    ' rejected.
                    If GlobalPDATSS.Question(QuestionNo).NumberOfResponses < NumStrSRBtn Then
                        MessageBox.Show("You can only choose a maximum of " & GlobalPDATSS.Question(QuestionNo).NumberOfResponses & " answers.")
                        Return False
                    End If

                    NumStrSRBtn = 0
                    ' The second pass builds the answer in control order. Each checked control is
                    ' matched back to its sub-question by comparing trimmed captions with
                    ' SubQuestionText, so the captions must equal that text. Two sub-questions
                    ' with the same text would both add their SubID.
                    For i = 1 To GlobalPDATSS.Question(QuestionNo).NumberOfSubQuestions

                        If GlobalPDATSS.Question(QuestionNo).NumberOfResponses = 1 Then
                            If GlobalPDATSS.SubQRadioBtn(QuestionNo, i).Checked Then
                                For j = 1 To GlobalPDATSS.Question(QuestionNo).NumberOfSubQuestions
                                    If GlobalPDATSS.Question(QuestionNo).SubQuestion(j).SubQuestionText.Trim = GlobalPDATSS.SubQRadioBtn(QuestionNo, i).Text.Trim Then
                                        ' Each SubID is left-padded with spaces to NumberOfDigits,
                                        ' using the length GetLengthInt reports. For example, with
                                        ' NumberOfDigits 2, SubIDs 3 and 12 give ", 3,12" if the
                                        ' reported lengths are 1 and 2.
                                        strSRBtnAns = strSRBtnAns & "," & New String(" "c, (GlobalPDATSS.Question(QuestionNo).NumberOfDigits - MethoCollection.GetLengthInt(GlobalPDATSS.Question(QuestionNo).SubQuestion(j).SubID))) & GlobalPDATSS.Question(QuestionNo).SubQuestion(j).SubID
                                        NumStrSRBtn += 1
                                    End If
                                Next j
                            End If
                        Else
                            If GlobalPDATSS.SubQCheckBox(QuestionNo, i).Checked Then
                                For j = 1 To GlobalPDATSS.Question(QuestionNo).NumberOfSubQuestions
                                    If GlobalPDATSS.Question(QuestionNo).SubQuestion(j).SubQuestionText.Trim = GlobalPDATSS.SubQCheckBox(QuestionNo, i).Text.Trim Then
                                        strSRBtnAns = strSRBtnAns & "," & New String(" "c, (GlobalPDATSS.Question(QuestionNo).NumberOfDigits - MethoCollection.GetLengthInt(GlobalPDATSS.Question(QuestionNo).SubQuestion(j).SubID))) & GlobalPDATSS.Question(QuestionNo).SubQuestion(j).SubID
                                        NumStrSRBtn += 1
                                    End If
                                Next j
                            End If
                        End If
                    Next i

                    ' QuestionChanged is set to 999.99 only when CompareAnswer reports a
                    ' difference and the stored answer is non-empty.
                    If Not MethoCollection.CompareAnswer(strSRBtnAns, GlobalPDATSS.Answer(QuestionNo, 1)) Then
                        If GlobalPDATSS.Answer(QuestionNo, 1) <> "" Then GlobalPDATSS.Question(QuestionNo).QuestionChanged = 999.99
                    End If

                    GlobalPDATSS.Answer(QuestionNo, 1) = strSRBtnAns
                    'delete all the comma and came back with str value with len NumberOfDigits * number of digits scores(minus one value here)
                    Dim strSRBtnAnsModify As String = strSRBtnAns.Replace(",", "")
                    ' Removing the commas leaves the fixed-width pieces side by side. The text is
                    ' then right-padded to NumberOfDigits × NumberOfResponses: ", 3,12" becomes "
                    ' 312" and, with 3 responses, " 312  ". The Mid statement cannot lengthen a
                    ' string, so DataString must already reach this far.
                    Mid(GlobalPDATSS.DataString(GlobalPDATSS.DataNo), GlobalPDATSS.Question(QuestionNo).StartColumn) = strSRBtnAnsModify & New String(" "c, (GlobalPDATSS.Question(QuestionNo).NumberOfDigits * GlobalPDATSS.Question(QuestionNo).NumberOfResponses) - strSRBtnAnsModify.Length)
                    ' CurrentHighestCol keeps the largest end column written so far. For example,
                    ' StartColumn 10 with 3 responses of 2 digits gives 16.
                    If GlobalPDATSS.Question(QuestionNo).StartColumn + GlobalPDATSS.Question(QuestionNo).NumberOfResponses * GlobalPDATSS.Question(QuestionNo).NumberOfDigits > GlobalPDATSS.CurrentHighestCol Then GlobalPDATSS.CurrentHighestCol = GlobalPDATSS.Question(QuestionNo).StartColumn + GlobalPDATSS.Question(QuestionNo).NumberOfResponses * GlobalPDATSS.Question(QuestionNo).NumberOfDigits

                    ' The finish flag is only set on a successful save of the question numbered
                    ' LastPage.
                    If QuestionNo = GlobalPDATSS.LastPage Then GlobalPDATSS.SurveyFinish = True
                    Return True

                Case 3

                    ' A missing stored answer becomes "" for the comparison below. This uses
                    ' QuestionOrig's sub-question count, while the loops below use Question's.
                    For j = 1 To GlobalPDATSS.QuestionOrig(QuestionNo).NumberOfSubQuestions
                        If GlobalPDATSS.Answer(QuestionNo, j) Is Nothing Then GlobalPDATSS.Answer(QuestionNo, j) = ""
                    Next j
                    ' Each grid row i is validated and saved on its own. A failure on a later row
                    ' returns False after earlier rows were already written.
                    For i = 1 To GlobalPDATSS.Question(QuestionNo).NumberOfSubQuestions
                        strSRBtnAns = ""
                        NumStrSRBtn = 0
                        If GlobalPDATSS.Question(QuestionNo).NumberOfResponses = 1 Then
                            For j = 1 To GlobalPDATSS.Question(QuestionNo).NumberOfColumn
                                If GlobalPDATSS.AGCRadioBtn(QuestionNo, i, j).Checked Then
                                    NumStrSRBtn += 1
                                End If
                            Next j
                        Else
                            For j = 1 To GlobalPDATSS.Question(QuestionNo).NumberOfColumn
                                If GlobalPDATSS.AGCCheckBox(QuestionNo, i, j).Checked Then
                                    NumStrSRBtn += 1
                                End If
                            Next j
                        End If
                        ' The message asks for all parts because this check runs for every row.
                        If NumStrSRBtn = 0 And GlobalPDATSS.Question(QuestionNo).AnswerRequired = 1 Then
                            MessageBox.Show("Please answer all parts of this question.")
                            Return False
                        End If
                        If GlobalPDATSS.Question(QuestionNo).NumberOfResponses < NumStrSRBtn Then
                            MessageBox.Show("You can only choose a maximum of " & GlobalPDATSS.Question(QuestionNo).NumberOfResponses & " answers.")
                            Return False
                        End If

                        NumStrSRBtn = 0

                        ' A row's answer joins the ColumnValue of each checked column. Column
                        ' values are shared by all rows, padded to NumberOfDigits in the same way
                        ' as SubIDs above.
                        If GlobalPDATSS.Question(QuestionNo).NumberOfResponses = 1 Then
                            For j = 1 To GlobalPDATSS.Question(QuestionNo).NumberOfColumn
                                If GlobalPDATSS.AGCRadioBtn(QuestionNo, i, j).Checked Then
                                    strSRBtnAns = strSRBtnAns & "," & New String(" "c, (GlobalPDATSS.Question(QuestionNo).NumberOfDigits - MethoCollection.GetLengthInt(GlobalPDATSS.Column(j).ColumnValue))) & GlobalPDATSS.Column(j).ColumnValue
                                End If
                            Next j
                        Else
                            For j = 1 To GlobalPDATSS.Question(QuestionNo).NumberOfColumn
                                If GlobalPDATSS.AGCCheckBox(QuestionNo, i, j).Checked Then
                                    strSRBtnAns = strSRBtnAns & "," & New String(" "c, (GlobalPDATSS.Question(QuestionNo).NumberOfDigits - MethoCollection.GetLengthInt(GlobalPDATSS.Column(j).ColumnValue))) & GlobalPDATSS.Column(j).ColumnValue
                                End If
                            Next j
                        End If

                        ' As in the list branch, a differing, previously non-empty row answer sets
                        ' QuestionChanged.
                        If Not MethoCollection.CompareAnswer(strSRBtnAns, GlobalPDATSS.Answer(QuestionNo, i)) Then
                            If GlobalPDATSS.Answer(QuestionNo, i) <> "" Then GlobalPDATSS.Question(QuestionNo).QuestionChanged = 999.99
                        End If

                        GlobalPDATSS.Answer(QuestionNo, i) = strSRBtnAns
                        Dim strSRBtnAnsModify As String = strSRBtnAns.Replace(",", "")
                        ' Each row has its own field starting at SubQuestion(i).SubStartColumn,
                        ' NumberOfDigits × NumberOfResponses wide after right-padding.
                        Mid(GlobalPDATSS.DataString(GlobalPDATSS.DataNo), GlobalPDATSS.Question(QuestionNo).SubQuestion(i).SubStartColumn) = strSRBtnAnsModify & New String(" "c, (GlobalPDATSS.Question(QuestionNo).NumberOfDigits * GlobalPDATSS.Question(QuestionNo).NumberOfResponses) - strSRBtnAnsModify.Length)
                        If GlobalPDATSS.Question(QuestionNo).SubQuestion(i).SubStartColumn + GlobalPDATSS.Question(QuestionNo).NumberOfDigits > GlobalPDATSS.CurrentHighestCol Then GlobalPDATSS.CurrentHighestCol = GlobalPDATSS.Question(QuestionNo).SubQuestion(i).SubStartColumn + GlobalPDATSS.Question(QuestionNo).NumberOfDigits

                    Next i
                    If QuestionNo = GlobalPDATSS.LastPage Then GlobalPDATSS.SurveyFinish = True
                    Return True

                Case 5
                    ' With no sub-questions there is one numeric text box, AnswerText, stored at
                    ' SubQuestion(1).SubStartColumn.
                    If GlobalPDATSS.Question(QuestionNo).NumberOfSubQuestions = 0 Then
                        Dim strAns As String = ""
                        If GlobalPDATSS.Answer(QuestionNo, 1) IsNot Nothing Then GlobalPDATSS.Answer(QuestionNo, 1) = ""
                        ' Only an exactly empty box counts as blank here; spaces go on to CDbl.
                        If GlobalPDATSS.AnswerText(QuestionNo).Text = "" Then
                            If GlobalPDATSS.Question(QuestionNo).AnswerRequired = 1 Then
                                MessageBox.Show("Please answer all parts of this question.")
                                Return False
                            End If
                            strAns = GlobalPDATSS.AnswerText(QuestionNo).Text
                            ' I need to make sure that the entire field is blank when there is no answer.
                            Mid(GlobalPDATSS.DataString(GlobalPDATSS.DataNo), GlobalPDATSS.Question(QuestionNo).SubQuestion(1).SubStartColumn) = New String(" "c, (GlobalPDATSS.Question(QuestionNo).NumberOfDigits))
                            If GlobalPDATSS.Question(QuestionNo).SubQuestion(1).SubStartColumn + GlobalPDATSS.Question(QuestionNo).NumberOfDigits > GlobalPDATSS.CurrentHighestCol Then GlobalPDATSS.CurrentHighestCol = GlobalPDATSS.Question(QuestionNo).SubQuestion(1).SubStartColumn + GlobalPDATSS.Question(QuestionNo).NumberOfDigits
                            If QuestionNo = GlobalPDATSS.LastPage Then GlobalPDATSS.SurveyFinish = True

                        Else
                            ' CDbl throws InvalidCastException on text it cannot read as a number,
                            ' which reaches the numeric-answer message at the end.
                            Number = CDbl(GlobalPDATSS.AnswerText(QuestionNo).Text)
                            ' A MaxValue of 0 turns the upper-bound check off. Otherwise, for
                            ' example, 120 against MaxValue 100 is rejected.
                            If Number > GlobalPDATSS.Question(QuestionNo).SubQuestion(1).MaxValue And _
                                GlobalPDATSS.Question(QuestionNo).SubQuestion(1).MaxValue <> 0 Then
                                MessageBox.Show("The highest allowed answer is: " & GlobalPDATSS.Question(QuestionNo).SubQuestion(1).MaxValue & ".")
                                Return False
                            End If
                            ' The width is measured on CStr(Number), which is also what is stored, so
                            ' a minus sign or decimal point counts. For example, -1.5 takes 4
                            ' characters, and a typed 0025 is stored as 25.
                            If Len(CStr(Number)) > GlobalPDATSS.Question(QuestionNo).NumberOfDigits Then
                                MessageBox.Show("You can only input max " & GlobalPDATSS.Question(QuestionNo).NumberOfDigits & " digits.")
                                Return False
                            End If
                            ' The number is stored in its CStr form, not as typed.
                            strAns = CStr(Number)
                            Dim strSaveData As String = strAns.Trim
                            ' Numbers are right-aligned by left-padding to NumberOfDigits. For
                            ' example, 25 in a 4-digit field is written as "  25".
                            Do While strSaveData.Length < GlobalPDATSS.Question(QuestionNo).NumberOfDigits
                                strSaveData = " " & strSaveData
                            Loop
                            Mid(GlobalPDATSS.DataString(GlobalPDATSS.DataNo), GlobalPDATSS.Question(QuestionNo).SubQuestion(1).SubStartColumn) = strSaveData
                            If GlobalPDATSS.Question(QuestionNo).SubQuestion(1).SubStartColumn + GlobalPDATSS.Question(QuestionNo).NumberOfDigits > GlobalPDATSS.CurrentHighestCol Then GlobalPDATSS.CurrentHighestCol = GlobalPDATSS.Question(QuestionNo).SubQuestion(1).SubStartColumn + GlobalPDATSS.Question(QuestionNo).NumberOfDigits

                        End If
                        ' strAns is "" for a blank optional box and the CStr form otherwise, so
                        ' both paths reach this comparison.
                        If Not MethoCollection.CompareAnswer(strAns, GlobalPDATSS.Answer(QuestionNo, 1)) Then
                            If GlobalPDATSS.Answer(QuestionNo, 1) <> "" Then GlobalPDATSS.Question(QuestionNo).QuestionChanged = 999.99
                            GlobalPDATSS.Answer(QuestionNo, 1) = strAns
                        ElseIf GlobalPDATSS.Question(QuestionNo).QuestionChanged <> -9999.99 Then
                            ' Only this single-field numeric path resets QuestionChanged when the
                            ' answer is unchanged; a page marked for rebuilding keeps its mark.
                            GlobalPDATSS.Question(QuestionNo).QuestionChanged = Nothing
                        End If

                        ' Answer(QuestionNo, 1) ends up as strAns whichever branch of the
                        ' comparison ran.
                        GlobalPDATSS.Answer(QuestionNo, 1) = strAns
                        If QuestionNo = GlobalPDATSS.LastPage Then GlobalPDATSS.SurveyFinish = True
                    Else
                        'Reset previous answer space and answer string
                        Dim iSubQ As Integer = GlobalPDATSS.QuestionOrig(QuestionNo).NumberOfSubQuestions + CInt(GlobalPDATSS.QuestionOrig(QuestionNo).TotalInLast)
                        ' Blanks the whole original span, from the first field's start to the last
                        ' field's start plus NumberOfDigits, before rewriting. For example, a
                        ' first start of 20, a last start of 29 and 3 digits give 12 spaces. The
                        ' clearing uses QuestionOrig while the rewrite below uses Question.
                        Mid(GlobalPDATSS.DataString(GlobalPDATSS.DataNo), GlobalPDATSS.QuestionOrig(QuestionNo).SubQuestion(1).SubStartColumn) = New String(" "c, (GlobalPDATSS.QuestionOrig(QuestionNo).SubQuestion(iSubQ).SubStartColumn + GlobalPDATSS.QuestionOrig(QuestionNo).NumberOfDigits - GlobalPDATSS.QuestionOrig(QuestionNo).SubQuestion(1).SubStartColumn))
                        If GlobalPDATSS.QuestionOrig(QuestionNo).SubQuestion(1).SubStartColumn + GlobalPDATSS.QuestionOrig(QuestionNo).NumberOfDigits > GlobalPDATSS.CurrentHighestCol Then GlobalPDATSS.CurrentHighestCol = GlobalPDATSS.QuestionOrig(QuestionNo).SubQuestion(1).SubStartColumn + GlobalPDATSS.QuestionOrig(QuestionNo).NumberOfDigits
                        For j = 1 To GlobalPDATSS.QuestionOrig(QuestionNo).NumberOfSubQuestions
                            If GlobalPDATSS.Answer(QuestionNo, j) IsNot Nothing Then GlobalPDATSS.Answer(QuestionNo, j) = ""
                        Next j
                        ' The loop covers the same NumberOfSubQuestions + TotalInLast count, read
                        ' from Question, with one SubQAnswerText box per field.
                        For i = 1 To GlobalPDATSS.Question(QuestionNo).NumberOfSubQuestions + CInt(GlobalPDATSS.Question(QuestionNo).TotalInLast)
                            Dim strAns As String = ""
                            ' A blank optional field is written as NumberOfDigits spaces and
                            ' leaves strAns empty.
                            If GlobalPDATSS.SubQAnswerText(QuestionNo, i).Text = "" Then
                                If GlobalPDATSS.Question(QuestionNo).AnswerRequired = 1 Then
                                    MessageBox.Show("Please answer all parts of this question.")
                                    Return False
                                End If
                                Mid(GlobalPDATSS.DataString(GlobalPDATSS.DataNo), GlobalPDATSS.Question(QuestionNo).SubQuestion(i).SubStartColumn) = New String(" "c, (GlobalPDATSS.Question(QuestionNo).NumberOfDigits))
                                strAns = GlobalPDATSS.SubQAnswerText(QuestionNo, i).Text
                                If GlobalPDATSS.Question(QuestionNo).SubQuestion(i).SubStartColumn + GlobalPDATSS.Question(QuestionNo).NumberOfDigits > GlobalPDATSS.CurrentHighestCol Then GlobalPDATSS.CurrentHighestCol = GlobalPDATSS.Question(QuestionNo).SubQuestion(i).SubStartColumn + GlobalPDATSS.Question(QuestionNo).NumberOfDigits
                                ' In this looped branch the finish flag is set inside the loop
                                ' only on the last field, and again after the loop.
                                If QuestionNo = GlobalPDATSS.LastPage And i = GlobalPDATSS.Question(QuestionNo).NumberOfSubQuestions + CInt(GlobalPDATSS.Question(QuestionNo).TotalInLast) Then GlobalPDATSS.SurveyFinish = True

                            Else
                                ' Same numeric rules as the single-box path: CDbl parsing, the
                                ' MaxValue bound (skipped when it is 0), and the CStr width limit.
                                Number = CDbl(GlobalPDATSS.SubQAnswerText(QuestionNo, i).Text)
                                If Number > GlobalPDATSS.Question(QuestionNo).SubQuestion(i).MaxValue And _
                                    GlobalPDATSS.Question(QuestionNo).SubQuestion(i).MaxValue <> 0 Then
                                    MessageBox.Show("The highest allowed answer is: " & GlobalPDATSS.Question(QuestionNo).SubQuestion(i).MaxValue & ".")
                                    Return False
                                End If
                                If Len(CStr(Number)) > GlobalPDATSS.Question(QuestionNo).NumberOfDigits Then
                                    MessageBox.Show("You can only input max " & GlobalPDATSS.Question(QuestionNo).NumberOfDigits & " digits.")
                                    Return False
                                End If
                                strAns = CStr(Number)
                            End If

                            If Not MethoCollection.CompareAnswer(strAns, GlobalPDATSS.Answer(QuestionNo, i)) Then
                                If GlobalPDATSS.Answer(QuestionNo, i) <> "" Then GlobalPDATSS.Question(QuestionNo).QuestionChanged = 999.99
                            End If

                            ' The answer is stored under the field's SubID as the second index,
                            ' while the comparison above reads index i.
                            GlobalPDATSS.Answer(QuestionNo, GlobalPDATSS.Question(QuestionNo).SubQuestion(i).SubID) = strAns
                            'modified here due to the answer string might not less than 2, Len(strAns)<3 (or error will happen if (first question) QuestionNo = 1)
                            Dim strSaveData As String = strAns.Trim
                            ' Left-padding right-aligns the value in its NumberOfDigits field. A
                            ' blank answer becomes all spaces.
                            Do While strSaveData.Length < GlobalPDATSS.Question(QuestionNo).NumberOfDigits
                                strSaveData = " " & strSaveData
                            Loop
                            Mid(GlobalPDATSS.DataString(GlobalPDATSS.DataNo), GlobalPDATSS.Question(QuestionNo).SubQuestion(i).SubStartColumn) = strSaveData
                            If GlobalPDATSS.Question(QuestionNo).SubQuestion(i).SubStartColumn + GlobalPDATSS.Question(QuestionNo).NumberOfDigits > GlobalPDATSS.CurrentHighestCol Then GlobalPDATSS.CurrentHighestCol = GlobalPDATSS.Question(QuestionNo).SubQuestion(i).SubStartColumn + GlobalPDATSS.Question(QuestionNo).NumberOfDigits
                        Next i
                        If QuestionNo = GlobalPDATSS.LastPage Then GlobalPDATSS.SurveyFinish = True
                    End If
                    Return True

                Case 7
                    ' The length limit is applied to the raw text, before line breaks are
                    ' replaced. Replacements only shorten the text, so the padding count below
                    ' cannot go negative.
                    If Len(GlobalPDATSS.AnswerText(QuestionNo).Text) > GlobalPDATSS.Question(QuestionNo).NumberOfDigits Then
                        MessageBox.Show("You can only input max " & GlobalPDATSS.Question(QuestionNo).NumberOfDigits & " digits.")
                        Return False
                    End If
                    If GlobalPDATSS.AnswerText(QuestionNo).Text.Trim = "" Then
                        If GlobalPDATSS.Question(QuestionNo).AnswerRequired = 1 Then
                            MessageBox.Show("Please answer this question.")
                            Return False
                        End If
                        ' The length argument to Mid limits the write to exactly NumberOfDigits
                        ' characters from StartColumn.
                        Mid(GlobalPDATSS.DataString(GlobalPDATSS.DataNo), GlobalPDATSS.Question(QuestionNo).StartColumn, GlobalPDATSS.Question(QuestionNo).NumberOfDigits) = New String(" "c, (GlobalPDATSS.Question(QuestionNo).NumberOfDigits))
                        GlobalPDATSS.Answer(QuestionNo, 1) = ""
                        'Save data value modified here
                        If GlobalPDATSS.Question(QuestionNo).StartColumn + GlobalPDATSS.Question(QuestionNo).NumberOfDigits > GlobalPDATSS.CurrentHighestCol Then GlobalPDATSS.CurrentHighestCol = GlobalPDATSS.Question(QuestionNo).StartColumn + GlobalPDATSS.Question(QuestionNo).NumberOfDigits

                    Else
                        'take out the existing \r\n char because when it's being read when InfoPATH,
                        'showed two CR
                        Dim strSaveData As String = GlobalPDATSS.AnswerText(QuestionNo).Text.Replace(Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10) & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10), " ")
                        ' Any remaining CR LF and lone LF also become single spaces, so the field
                        ' stays on one line of the record.
                        strSaveData = strSaveData.Replace(Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10), " ").Replace(Microsoft.VisualBasic.ChrW(10), " ")
                        'add spaces at the end of the string and end up with the the length that's equals to
                        'number of digit
                        Mid(GlobalPDATSS.DataString(GlobalPDATSS.DataNo), GlobalPDATSS.Question(QuestionNo).StartColumn, GlobalPDATSS.Question(QuestionNo).NumberOfDigits) = strSaveData & New String(" "c, GlobalPDATSS.Question(QuestionNo).NumberOfDigits - strSaveData.Length)
                        ' The stored answer is the flattened text without padding, not the raw box
                        ' contents.
                        GlobalPDATSS.Answer(QuestionNo, 1) = strSaveData
                        If GlobalPDATSS.Question(QuestionNo).StartColumn + GlobalPDATSS.Question(QuestionNo).NumberOfDigits > GlobalPDATSS.CurrentHighestCol Then GlobalPDATSS.CurrentHighestCol = GlobalPDATSS.Question(QuestionNo).StartColumn + GlobalPDATSS.Question(QuestionNo).NumberOfDigits
                        If QuestionNo = GlobalPDATSS.LastPage Then GlobalPDATSS.SurveyFinish = True

                    End If
                    Return True

                Case 8
                    ' No input is read for this kind; it only counts toward finishing the survey.
                    If QuestionNo = GlobalPDATSS.LastPage Then GlobalPDATSS.SurveyFinish = True
                    Return True
            End Select

        Catch ex As InvalidCastException 'add on 10/15/2007
            ' Only the CDbl calls in the numeric branch raise this exception, so the message
            ' refers to numeric answers.
            MessageBox.Show("This question requires numeric answers")
            Return False
        Catch ex As Exception
            ' Any other exception is reported with its message through GlobalPDATSS.Msg, and the
            ' answer is treated as failed.
            GlobalPDATSS.Msg("Error when check answer!" & ex.Message, False, True)
            Return False
        End Try
    End Function

End Module
