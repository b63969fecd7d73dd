Option Strict Off
Option Explicit On 
Imports System.Windows.Forms
Imports System.Drawing
Imports System.DateTime

Module MethoCollection
    ''' <summary>
    ''' These module-level fields are scratch state shared by evaluate and its helpers, and i is
    ''' also shared with CalLine and FilterAnswer.
    ''' </summary>
    Dim Functn As Integer
    Dim Position As Integer
    Dim LeftSide, RightSide As String
    Dim termD, RtermD, LtermD As Double
    Dim term, RTerm, LTerm, DE, Digit, Incoming As String
    Dim l, Ticker, PstnMult, PstnDiv, PstnIDiv, Pstn1, Pstn2, Pstn3, QPLenIncoming, PstnMod, _
    Begin, Validp, Sign, LastDig, LastDigOld, QPlenRightSide, dp, PExp, MExp, MP, MM, p As Integer
    Dim i, PstnAdd, PstnSub, pp As Integer
    Dim Valid, Numeric As String
    Dim Substitute As Integer

    ''' <summary>
    ''' Counts the display lines text needs at maxLabelWidth. Each CR-separated line is wrapped word
    ''' by word, and the counts are summed.
    ''' </summary>
    Function CalLine(ByVal text As String, ByVal font As Font, ByVal maxLabelWidth As Integer, ByVal e As PaintEventArgs) As Integer
        'Find how many line 's needed
        Dim a As String
        Dim line As Integer = 0
        Dim n As Integer
        Dim newline As Integer
        Dim marginPerLine As Integer
        ' Fonts below 9 points get a slack of 4 pixels past maxLabelWidth before wrapping, and
        ' larger fonts get 5.
        If font.Size < 9 Then
            marginPerLine = 4
        Else
            marginPerLine = 5
        End If
        Dim textLines() As String

        Dim labels() As String
        Dim labelWidth() As Double
        Dim LableLen As Double
        Dim sText As String
        Dim label As String
        Dim labelLength, z As Integer
        Dim withTrailingSpace As New StringFormat(StringFormatFlags.MeasureTrailingSpaces)

        a = text

        textLines = a.Split(Chr(13))  'Split them into line array
        For n = 0 To textLines.GetLength(0) - 1 'for each line
            'Now find out the number of lines needed when the line is split into labels that fit the maximum width

            sText = textLines(n).Trim  'There is some label
            ' Repeated spaces give empty words. Each of them still adds the width of one space.
            labels = sText.Split(" ")
            labelLength = labels.Length
            ReDim labelWidth(labelLength - 1)
            newline = 0
            'Find the width of each label
            i = 0
            'Find each word width
            For Each label In labels

                ' Each word is measured with its trailing space and widened by 1%.
                labelWidth(i) = e.Graphics.MeasureString(label + " ", font, PointF.Empty, withTrailingSpace).Width * 1.01
                i = i + 1
            Next
            LableLen = 0
            For z = 0 To labelWidth.GetLength(0) - 1
                LableLen = LableLen + labelWidth(z)
                ' The first word never wraps, even when it is wider than the whole line.
                If LableLen > (maxLabelWidth + marginPerLine) And z <> 0 Then
                    newline = newline + 1
                    ' The new line starts with the word that overflowed, so its width opens the
                    ' new running total.
                    LableLen = labelWidth(z)
                End If
            Next
            ' Counts the last line. An empty source line still counts as 1.
            newline = newline + 1
            line = line + newline
        Next
        Return line
    End Function
    ''' <summary>
    ''' Only sizes 7 to 12 are handled, and any other size returns Nothing. Thai uses "Mod SSS".
    ''' European or empty uses Tahoma. Any other Language value is used as the font family name.
    ''' </summary>
    Function FindFont(ByVal fontSize As Integer) As System.Drawing.Font
        'Description:This function will find the system Font object depend on Type font
        ' parameter(s)       Type
        ' fontSize           Integer
        ' Return             Font means System Font Object
        Dim tempFont As System.Drawing.Font
        Dim ff As String
        Try
            If FileInfo.Language = "Thai" Then
                Select Case fontSize
                    Case 7
                        tempFont = New System.Drawing.Font("Mod SSS", 7, FontStyle.Regular)
                    Case 8
                        tempFont = New System.Drawing.Font("Mod SSS", 8, FontStyle.Regular)
                    Case 9
                        tempFont = New System.Drawing.Font("Mod SSS", 9, FontStyle.Regular)
                    Case 10
                        tempFont = New System.Drawing.Font("Mod SSS", 10, FontStyle.Regular)
                    Case 11
                        tempFont = New System.Drawing.Font("Mod SSS", 11, FontStyle.Regular)
                    Case 12
                        tempFont = New System.Drawing.Font("Mod SSS", 12, FontStyle.Regular)
                End Select

            ElseIf FileInfo.Language = "European" Or FileInfo.Language = "" Then
                Select Case fontSize
                    Case 7
                        tempFont = New System.Drawing.Font("Tahoma", 7, FontStyle.Regular)
                    Case 8
                        tempFont = New System.Drawing.Font("Tahoma", 8, FontStyle.Regular)
                    Case 9
                        tempFont = New System.Drawing.Font("Tahoma", 9, FontStyle.Regular)
                    Case 10
                        tempFont = New System.Drawing.Font("Tahoma", 10, FontStyle.Regular)
                    Case 11
                        tempFont = New System.Drawing.Font("Tahoma", 11, FontStyle.Regular)
                    Case 12
                        tempFont = New System.Drawing.Font("Tahoma", 12, FontStyle.Regular)
                End Select
            Else
                ff = FileInfo.Language.Trim
                Select Case fontSize
                    Case 7
                        tempFont = New System.Drawing.Font(ff, 7, FontStyle.Regular)
                    Case 8
                        tempFont = New System.Drawing.Font(ff, 8, FontStyle.Regular)
                    Case 9
                        tempFont = New System.Drawing.Font(ff, 9, FontStyle.Regular)
                    Case 10
                        tempFont = New System.Drawing.Font(ff, 10, FontStyle.Regular)
                    Case 11
                        tempFont = New System.Drawing.Font(ff, 11, FontStyle.Regular)
                    Case 12
                        tempFont = New System.Drawing.Font(ff, 12, FontStyle.Regular)
                End Select
                ' A created font whose name does not contain the requested family was substituted.
                ' FontNotFoundMsg makes the warning appear only once.
                If InStr(tempFont.Name.Trim, ff, CompareMethod.Text) = 0 And FontNotFoundMsg = False Then
                    FontNotFoundMsg = True
                    MessageBox.Show("Cannot find font: " & ff & ". Will use Tahoma instead.")
                End If
            End If
        Catch E As Exception
            Msg(" FindFont " & E.Message, False, True)
        End Try
        Return tempFont
    End Function
    ''' <summary>
    ''' Fixed characters per line for sizes 7 to 12. Any other size returns 0.
    ''' </summary>
    Function GetCharPerLineT(ByVal fontSize As Integer) As Integer
        'Description:This function will Integer value of Character per line depend on type of font Type
        ' parameter(s)    Type
        ' fontSize        Integer
        ' Return          Integer
        Dim CharPerLine As Integer
        Try
            Select Case fontSize
                Case 7
                    CharPerLine = 46
                Case 8
                    CharPerLine = 42
                Case 9
                    CharPerLine = 35
                Case 10
                    CharPerLine = 30
                Case 11
                    CharPerLine = 26
                Case 12
                    CharPerLine = 24
            End Select
            Return CharPerLine
        Catch E As Exception
            Msg("Error when GetCharPerLine " & E.Message, False, True)
        End Try
    End Function
    ''' <summary>
    ''' QuestionPage is used from 1 to TotalQuesNum, and slot 0 is never disposed.
    ''' </summary>
    Sub closeProgram()
        If QuestionPage IsNot Nothing Then
            For i As Integer = 1 To TotalQuesNum

                If QuestionPage(i) IsNot Nothing Then QuestionPage(i).Dispose()
            Next
        End If

        If InterviewerIDF IsNot Nothing Then InterviewerIDF.Dispose()
        If FormF IsNot Nothing Then FormF.Dispose()

    End Sub
    ''' <summary>
    ''' Fixed line heights in pixels for sizes 7 to 12. Any other size returns 0.
    ''' </summary>
    Function GetCharHeightT(ByVal fontSize As Integer) As Integer
        'Description:This function will the Character Height depend on Type font
        ' parameter(s)    Type
        ' fontSize        Integer
        ' Return          Integer
        Dim CharHeight As Integer

        Try
            Select Case fontSize
                Case 7
                    CharHeight = 15
                Case 8
                    CharHeight = 15
                Case 9
                    CharHeight = 16
                Case 10
                    CharHeight = 18
                Case 11
                    CharHeight = 20
                Case 12
                    CharHeight = 21
            End Select
            Return CharHeight
        Catch E As Exception
            Msg("Error when GetCharHeight " & E.Message, False, True)
        End Try
    End Function

    ''' <summary>
    ''' Color is packed as Red + Green*256 + Blue*65536. Example: 197121 gives red 1, green 2, blue
    ''' 3.
    ''' </summary>
    Function GetRed(ByVal Color As Integer) As Integer
        'Description: Using to find out value of Red Key
        'parameter(s)    Type
        'Color           Integer which using for type
        'Return          Integer
        Dim Red As Double
        Try
            Red = Color Mod 256
            Return Red
        Catch E As Exception
            Msg("Error when GetRed " & E.Message, False, True)
        End Try
    End Function
    Function GetGreen(ByVal Color As Integer) As Integer
        'Description: Using to find the value of Green color
        'parameter(s)    Type
        'Color           Integer
        'Return          Integer
        Dim Green As Double
        Try
            Green = (Color \ 256) Mod 256
            Return Green
        Catch E As Exception
            Msg("Error when GetGreen " & E.Message, False, True)
        End Try
    End Function
    Function GetBlue(ByVal Color As Integer) As Integer
        'Description: This function using to find out number of color type of BLUE
        ' parameter(s)    Type
        ' Color           Integer
        ' Return          Integer
        Dim Blue As Double
        Try
            Blue = (Color \ 65536) Mod 256
            Return Blue
        Catch E As Exception
            Msg("Error when GetBlue " & E.Message, False, True)
        End Try
    End Function
    ''' <summary>
    ''' Counts the characters of the number, so -42 gives 3.
    ''' </summary>
    Function GetLengthInt(ByVal aInteger As Integer) As Integer
        Dim aString As String
        Try
            aString = CStr(aInteger).Trim
            Return aString.Length
        Catch E As Exception
            Msg("Error in GetLength " & E.Message, False, True)
        End Try
    End Function
    ''' <summary>
    ''' Replaces every Q, E and S in the formula with the first number of the matching answer, or
    ''' with 0 when that answer is empty. Example: "Q*2" with answer "3,5" becomes "3*2".
    ''' </summary>
    Function FormulaPre(ByVal logicV As String, ByVal QuestionNo As Integer, ByVal subQue As Integer, ByVal eQue As Integer, ByVal eSubQue As Integer, ByVal eeQue As Integer, ByVal eeSubQue As Integer) As String
        Dim ArrInt(100) As Integer
        Dim tempString As String = logicV

        Try
            If InStr(logicV, "Q") <> 0 Then
                ' A missing answer is stored back as "", so this call also changes
                ' GlobalPDATSS.Answer.
                If GlobalPDATSS.Answer(QuestionNo, subQue) Is Nothing Then GlobalPDATSS.Answer(QuestionNo, subQue) = ""
                If GlobalPDATSS.Answer(QuestionNo, subQue).Trim <> "" Then
                    ArrInt = FilterAnswer(GlobalPDATSS.Answer(QuestionNo, subQue))
                    tempString = tempString.Replace("Q", CStr(ArrInt(0)))
                Else
                    tempString = tempString.Replace("Q", "0")
                End If
            End If
            If InStr(logicV, "E") <> 0 Then
                If GlobalPDATSS.Answer(eQue, eSubQue) Is Nothing Then GlobalPDATSS.Answer(eQue, eSubQue) = ""
                If GlobalPDATSS.Answer(eQue, eSubQue) <> "" Then
                    ArrInt = FilterAnswer(GlobalPDATSS.Answer(eQue, eSubQue))
                    tempString = tempString.Replace("E", CStr(ArrInt(0)))
                Else
                    tempString = tempString.Replace("E", "0")
                End If
            End If
            If InStr(logicV, "S") <> 0 Then
                If GlobalPDATSS.Answer(eeQue, eeSubQue) Is Nothing Then GlobalPDATSS.Answer(eeQue, eeSubQue) = ""
                If GlobalPDATSS.Answer(eeQue, eeSubQue) <> "" Then
                    ArrInt = FilterAnswer(GlobalPDATSS.Answer(eeQue, eeSubQue))
                    tempString = tempString.Replace("S", CStr(ArrInt(0)))
                Else
                    tempString = tempString.Replace("S", "0")
                End If
            End If
            Return tempString
        Catch E As Exception
            Msg("Error when FormulaPre " & E.Message, False, True)
        End Try
    End Function
    ''' <summary>
    ''' The result starts True. Only a mismatch inside the nested loop sets it False.
    ''' </summary>
    Function CompareAnswer(ByVal AnswerString As String, ByVal v1String As String) As Boolean
        'Description:Comparation string Answer and string v1
        'Parameter(s)    Type
        'AnswerString    String
        'v1String        String
        'Return          Boolean
        Dim tempAns, tempArgument As String
        Dim Ans(), Argument() As Integer
        Dim p As Integer
        Dim result As Boolean = True
        Try
            If v1String IsNot Nothing Then
                tempArgument = v1String
                tempArgument = tempArgument.Trim
                tempAns = AnswerString.Trim
            End If
            If (Not tempAns Is Nothing And Not tempArgument Is Nothing) Then
                If Not tempAns.Equals(tempArgument) Then
                    tempAns = tempAns.Trim
                    Ans = FilterAnswer(tempAns)
                    Argument = FilterTrigger(tempArgument)
                    For p = 0 To Argument.GetLength(0) - 1
                        For j As Integer = 0 To Ans.GetLength(0) - 1
                            ' Every answer value has to equal every trigger value. The first
                            ' difference ends the comparison.
                            If Ans(j) <> Argument(p) Then
                                result = False
                                Exit Try
                            End If
                        Next
                    Next
                End If
            End If
        Catch E As Exception
            Msg("Error when CompareAnswer " & E.Message, False, True)
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Returns True when any answer value is in the trigger list. A leading "N" or "n" flips this,
    ''' so the result is True only when no answer value is in the list. Example: answer "2,4" with
    ''' "1-3" gives True, and with "N1-3" gives False.
    ''' </summary>
    Function CheckFlag(ByVal AnswerString As String, ByVal v1String As String) As Boolean
        'Description:Comparation string Answer and string v1
        'Parameter(s)    Type
        'AnswerString    String
        'v1String        String
        'Return          Boolean
        Dim tempArgument, tempAns As String
        Dim Argument() As Integer
        Dim Ans() As Integer
        Dim p As Integer
        Dim result As Boolean = False
        Dim not_Ans As Boolean = False
        Try
            tempArgument = v1String
            tempArgument = tempArgument.Trim
            tempAns = AnswerString
            If (Not tempAns Is Nothing And Not tempArgument Is Nothing) Then
                tempAns = tempAns.Trim
                Ans = FilterAnswer(tempAns)
                ' An empty trigger throws in Substring, and the catch leaves the result False.
                If tempArgument.Substring(0, 1) = "N" Or tempArgument.Trim.Substring(0, 1) = "n" Then
                    not_Ans = True
                    tempArgument = tempArgument.Substring(1, Len(tempArgument) - 1)
                End If
                Argument = FilterTrigger(tempArgument)
                If not_Ans = True Then
                    result = True
                    For p = 0 To Argument.GetLength(0) - 1
                        For j As Integer = 0 To Ans.GetLength(0) - 1
                            If Argument(p) = Ans(j) Then
                                result = False
                            End If

                        Next
                    Next
                Else
                    result = False
                    For p = 0 To Argument.GetLength(0) - 1
                        For j As Integer = 0 To Ans.GetLength(0) - 1
                            If Argument(p) = Ans(j) Then
                                result = True
                            End If
                        Next
                    Next
                End If
            End If

        Catch E As Exception
            Msg("Error when CheckFlag " & E.Message, False, True)
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Turns a trigger list such as "1,3-5,8" into {1,3,4,5,8}. A range adds Rep+1 values counting
    ''' up from its first bound.
    ''' </summary>
    Function FilterTrigger(ByVal TriggerString As String) As Integer()
        'This function takes the string of answers (TriggerString)
        'and returns them as an integer array
        Dim FilterTemTriggerArr() As Integer
        Dim Rep, l, filled As Integer
        ' Fixed buffer of 100 slots, so one trigger can produce at most 100 values.
        Dim TemTriggerArr(99) As Double 'answer from object itself
        Dim TempSepArray(0) As String
        Dim TempSepArray2(0) As String
        Try

            l = 0
            Do
                ' No integer equals -9.09, so this marker cannot collide with a parsed value. It
                ' marks slots that were never filled.
                TemTriggerArr(l) = -9.09
                l = l + 1
            Loop While l <= 99
            If InStr(TriggerString, ",") <> 0 Then
                TempSepArray = Split(TriggerString, ",")
            Else
                TempSepArray(0) = TriggerString
            End If
            For i As Integer = 0 To TempSepArray.GetLength(0) + Rep - 1
                If InStr(TempSepArray(i), "-") <> 0 Then
                    TempSepArray2 = Split(TempSepArray(i), "-")
                    Rep = Math.Abs(CInt(TempSepArray2(0)) - CInt(TempSepArray2(1)))
                    For j As Integer = 0 To Rep
                        filled = filled + 1
                        TemTriggerArr(filled - 1) = CInt(TempSepArray2(0)) + j
                    Next
                ElseIf TempSepArray(i) <> "" Then
                    filled = filled + 1
                    TemTriggerArr(filled - 1) = CInt(TempSepArray(i))
                End If

            Next
            l = 0
            Dim k As Integer = 0
            For k = 0 To TemTriggerArr.GetLength(0) - 1
                If TemTriggerArr(k) <> -9.09 Then
                    l = l + 1
                End If
            Next
            ' An empty trigger fills no slot and gives an empty array.
            ReDim FilterTemTriggerArr(l - 1)
            l = 0
            For i As Integer = 0 To TemTriggerArr.GetLength(0) - 1
                If TemTriggerArr(i) <> -9.09 Then
                    FilterTemTriggerArr(l) = TemTriggerArr(i)
                    l = l + 1
                End If
            Next
        Catch Inv As InvalidCastException
            Msg("Please input a numeric answer ", True, False)
        Catch E As Exception
            Msg("Error when FilterTrigger " & E.Message, False, True)
        End Try
        ' A non-numeric item ends up here with the array never set, so Nothing is returned.
        Return FilterTemTriggerArr
    End Function

    ''' <summary>
    ''' Turns "1,,3" into {1,3}. Empty items are skipped, and an empty string gives an empty array.
    ''' </summary>
    Function FilterAnswer(ByVal AnswerString As String) As Integer()
        ' This function is got input value of Answer string(answerString) from filter
        'and out is interger value or FilterTempAns array
        Dim FilterTempAns() As Integer
        Dim l As Integer
        Dim TempSepArray() As String
        Try
            If InStr(AnswerString, ",") <> 0 Then
                TempSepArray = Split(AnswerString, ",")
            Else
                ReDim TempSepArray(0)
                TempSepArray(0) = AnswerString
            End If
            ' This loop uses the module-level i, so it overwrites the value evaluate and CalLine
            ' also use.
            For i = 0 To TempSepArray.GetLength(0) - 1
                If TempSepArray(i) <> "" Then
                    l = l + 1
                End If
            Next
            ReDim FilterTempAns(l - 1)
            l = 0
            For k As Integer = 0 To TempSepArray.GetLength(0) - 1
                If TempSepArray(k) <> "" Then
                    l = l + 1
                    FilterTempAns(l - 1) = CInt(TempSepArray(k))
                End If
            Next
        Catch Inv As InvalidCastException
            Msg("Please input a numeric answer.", True, False)
        Catch E As Exception
            Msg("Error when FilterAnswer" & E.Message, False, True)
        End Try
        ' After a non-numeric item the array is never set, so Nothing is returned.
        Return FilterTempAns
    End Function
    'Random one dimension array
    Function oRand(ByVal rmin As Integer, ByVal rmax As Integer, ByVal groupSize As Integer) As Integer()
        ' This function is generate number of group(groupSize) is random in all choice order(rmax).i.e rmax =1 or 2 or 3 groupsize=2
        'then choice 1,2 will be random or choice 3,4 will be random and between 1,2 and 3,4 can be follow original order 
        'groupSize size of group
        Dim rNo, b, temp, c, d As Integer
        Dim result() As Integer
        ' av has slots 1..12, so at most 12 groups can be shuffled.
        Dim av(12) As Integer
        Dim exist As Boolean
        Try
            ' The result has rmax-rmin+2 slots. Only the slots from the shifted rmin onward are
            ' filled, and the rest stay 0.
            ReDim result(rmax - rmin + 1)
            ' rmin moves up by one group, and the group count below uses this shifted value.
            rmin = rmin + 1 * groupSize
            d = 1
            For c = 1 To (rmax - rmin + 1) / groupSize
                av(d) = 0
                d = d + 1
            Next c

            b = 1
            temp = (rmax - rmin + 1) / groupSize
            Do While b <= Int((rmax - rmin + 1) / groupSize)
                exist = True
                rNo = Int((temp - 1 + 1) * Rnd() + 1)
                For d = 1 To b
                    If rNo = av(d) Then exist = False
                Next d
                If exist = True Then
                    av(b) = rNo
                    b = b + 1
                End If
            Loop
            b = rmin
            Do While b <= Int((rmax - rmin + 1) / groupSize) * groupSize + rmin - 1
                For c = 1 To (rmax - rmin + 1) / groupSize
                    For d = 1 To groupSize
                        ' Example: rmin 0, rmax 5, groupSize 2 gives 2 groups starting at 2. If
                        ' the group order comes out 2,1, slots 2..5 get 4,5,2,3. Each group keeps
                        ' its inner order.
                        result(b) = (av(c) - 1) * groupSize + rmin + (d - 1) ' make it 1 based
                        b = b + 1
                    Next d
                Next c
            Loop
        Catch E As Exception
            Msg("Error when oRand " & E.Message, False, True)
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Returns rmin..rmax in random order, each value exactly once.
    ''' </summary>
    Function RandomAnswers(ByVal rmin As Integer, ByVal rmax As Integer) As Integer()
        Dim rNo, b, i, rCount As Integer
        Dim result() As Integer
        Dim exist As Boolean
        Try
            ReDim result(rmax - rmin)
            b = 0
            rCount = Int(rmax - rmin + 1)
            While b <= Int((rmax - rmin))
                exist = True
                ' Draws 1..rCount and redraws any value already taken, then shifts by rmin-1
                ' below. Example: 3..5 with draws 2,3,1 gives 4,5,3.
                rNo = Int((rCount - 1 + 1) * Rnd() + 1)
                For i = 0 To b - 1
                    If rNo = result(i) Then exist = False
                Next
                If exist = True Then
                    result(b) = rNo
                    b = b + 1
                End If
            End While
            For b = 0 To result.GetLength(0) - 1
                result(b) = rmin - 1 + result(b)
            Next
        Catch E As Exception
            Msg("Error when RandomAnswers " & E.Message, False, True)
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Returns imax down to imin. 1..4 gives 4,3,2,1.
    ''' </summary>
    Function invertAnswers(ByVal imin As Integer, ByVal imax As Integer) As Integer()
        Dim iNo As Integer
        Dim result() As Integer
        Try
            ReDim result(imax - imin)
            For iNo = 0 To result.GetLength(0) - 1
                result(iNo) = imax - iNo
            Next
        Catch E As Exception
            Msg("Error when invertOrder " & E.Message, False, True)
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Collects the SubIDs of the sub-questions in catID, along with their smallest and largest
    ''' values. Slot 0 of SubQuestion is skipped.
    ''' </summary>
    Function OrgSubQbyCategory(ByVal catID As Integer, ByVal questionNO As Integer) As ClassCategory
        Dim tempCat As New ClassCategory
        Dim temp As Integer = 0
        Try
            'find number of sub
            For i As Integer = 1 To GlobalPDATSS.Question(questionNO).SubQuestion.GetLength(0) - 1
                If GlobalPDATSS.Question(questionNO).SubQuestion(i).CategoryID = catID Then
                    temp = temp + 1
                End If
            Next
            tempCat.numberOfSubQ = temp
            ' With no match the arrays are empty, and the min and max stay 0.
            Dim SubArray(temp - 1) As Integer
            tempCat.subQbyCat = New Integer(temp - 1) {}
            Dim j As Integer = 0
            Dim maxID, minID As Integer
            For i As Integer = 1 To GlobalPDATSS.Question(questionNO).SubQuestion.GetLength(0) - 1
                If GlobalPDATSS.Question(questionNO).SubQuestion(i).CategoryID = catID Then
                    If j = 0 Then
                        maxID = GlobalPDATSS.Question(questionNO).SubQuestion(i).SubID
                        minID = GlobalPDATSS.Question(questionNO).SubQuestion(i).SubID
                    Else
                        If maxID < GlobalPDATSS.Question(questionNO).SubQuestion(i).SubID Then
                            maxID = GlobalPDATSS.Question(questionNO).SubQuestion(i).SubID

                        End If
                        If minID > GlobalPDATSS.Question(questionNO).SubQuestion(i).SubID Then
                            minID = GlobalPDATSS.Question(questionNO).SubQuestion(i).SubID
                        End If
                    End If
                    SubArray(j) = GlobalPDATSS.Question(questionNO).SubQuestion(i).SubID
                    j = j + 1
                End If
            Next
            tempCat.maxSubQID = maxID
            tempCat.minSubQID = minID
            tempCat.subQbyCat = SubArray
            Return tempCat
        Catch e As Exception
            Msg("Error when OrgSubQbyCategory " & e.Message, False, True)
        End Try

    End Function
    ''' <summary>
    ''' Copies the listed fields. Sub-questions are rebuilt one by one, so the clone gets its own
    ''' SubQuestion objects.
    ''' </summary>
    Function CloneQuestion(ByVal aQuestion As ClassQuestion) As ClassQuestion
        Dim bQuestion As New ClassQuestion
        Dim i As Integer
        Try
            bQuestion.ID = aQuestion.ID
            bQuestion.QuestionText = aQuestion.QuestionText
            bQuestion.Kind = aQuestion.Kind
            bQuestion.AnswerRequired = aQuestion.AnswerRequired
            bQuestion.NumberOfSubQuestions = aQuestion.NumberOfSubQuestions
            bQuestion.NumberOfResponses = aQuestion.NumberOfResponses
            bQuestion.NumberOfDigits = aQuestion.NumberOfDigits
            bQuestion.NumberofCategories = aQuestion.NumberofCategories
            bQuestion.MCCategories = aQuestion.MCCategories
            bQuestion.StartColumn = aQuestion.StartColumn
            bQuestion.MaxValue = aQuestion.MaxValue
            bQuestion.Heading = aQuestion.Heading
            bQuestion.NumberOfColumn = aQuestion.NumberOfColumn

            ' Slot 0 of the new array stays Nothing, as the loop starts at 1.
            ReDim bQuestion.SubQuestion(aQuestion.SubQuestion.GetLength(0) - 1)
            For i = 1 To aQuestion.SubQuestion.GetLength(0) - 1
                bQuestion.SubQuestion(i) = CloneSubQuestion(aQuestion.SubQuestion(i))
            Next
            bQuestion.QuestionChanged = aQuestion.QuestionChanged
            bQuestion.NoOnlyPreviousAnswer = aQuestion.NoOnlyPreviousAnswer
            bQuestion.CalResult = aQuestion.CalResult
            bQuestion.TotalInLast = aQuestion.TotalInLast

            Return bQuestion
        Catch e As Exception
            Msg("Error when CloneQuestion " & e.Message, False, True)
        End Try

    End Function
    Function CloneSubQuestion(ByVal aSubQuestion As ClassSubQuestion) As ClassSubQuestion
        Dim bSubQuestion As New ClassSubQuestion
        Try
            bSubQuestion.ID = aSubQuestion.ID
            bSubQuestion.SubID = aSubQuestion.SubID
            bSubQuestion.SubQuestionText = aSubQuestion.SubQuestionText
            bSubQuestion.MaxValue = aSubQuestion.MaxValue
            bSubQuestion.SubStartColumn = aSubQuestion.SubStartColumn
            bSubQuestion.CategoryID = aSubQuestion.CategoryID
            bSubQuestion.CategoryLabel = aSubQuestion.CategoryLabel
            Return bSubQuestion
        Catch e As Exception
            Msg("Error when CloneSubQuestion " & e.Message, False, True)
        End Try

    End Function
    ''' <summary>
    ''' Returns the index of aShowIndex in RandomOrder. If it is not found, the result is 0, the
    ''' same as a match at index 0.
    ''' </summary>
    Function GetRandomStep(ByVal aShowIndex As Integer) As Integer
        Dim i As Integer
        Try
            i = 0
            For i = 0 To GlobalPDATSS.RandomOrder.GetLength(0) - 1
                If GlobalPDATSS.RandomOrder(i) = aShowIndex Then
                    Return i
                End If
            Next
        Catch e As Exception
            Msg("Error when GetRandomStep " & e.Message, False, True)
        End Try

    End Function
    ''' <summary>
    ''' Works out a formula such as "3+4*2&gt;10" in passes over the text. Spaces are removed and
    ''' sign pairs are collapsed first. Then *, /, \ and MOD are applied, then + and -, then =, &gt;
    ''' and &lt;. Each step swaps an operator and its two terms for the result, until only a number
    ''' is left. Example: "2+3*4" becomes "2+12" and then "14".
    ''' </summary>
    Function evaluate(ByVal Equation As String) As Double
        Try

            ' All working state lives in module-level fields, so two calls to evaluate running at
            ' the same time would overwrite each other's state.
            Incoming = Equation
            Ticker = 0
            i = InStr(Incoming, " ")
            While i > 0                                                        'Trim spaces
                Incoming = Mid(Incoming, 1, i - 1) & Mid(Incoming, i + 1)
                i = InStr(Incoming, " ")
            End While
            '''''reduce multiples of +-'''''
            DoubleSign()
            '----------------------------------------------------------------
            '############ MULTIPLICATION / DIVISION #########################
            'In each pass, find the position of the first */ operator in the 
            'expression and evaluate the terms it connects - repeat until 
            'none are found 
            Do
                QPLenIncoming = Len(Incoming)
                ' The string length stands for "not found". An operator that is the very last
                ' character therefore counts as absent.
                PstnMult = InStr(Incoming, "*") : If PstnMult = 0 Then PstnMult = QPLenIncoming
                PstnDiv = InStr(Incoming, "/") : If PstnDiv = 0 Then PstnDiv = QPLenIncoming
                PstnIDiv = InStr(Incoming, "\") : If PstnIDiv = 0 Then PstnIDiv = QPLenIncoming
                PstnMod = InStr(Incoming, "MOD") : If PstnMod = 0 Then PstnMod = QPLenIncoming
                '--------------------------------------------------------------
                Position = eMin(eMin(PstnMult, PstnMod), eMin(PstnDiv, PstnIDiv))
                If Position = QPLenIncoming Then Position = 0
                '--------------------------------------------------------------
                Select Case Position
                    Case 1        'First character is an operator
                        GoTo INVALID
                    Case Is > 1
                        'Left argument is anything to left of Position back
                        'to and including any previous +-/*()<>=
                        'or the beginning of the string
                        TermBlock()
                        'Right argument is from operator to the right to
                        'and including first following +-/*()=<> or end of the string
                        TermBlockR()
                        FinisTB()
                        '----------------------------------------------------------
                        'Do it
                        If Position = PstnMult Then
                            termD = LtermD * RtermD
                        ElseIf Position = PstnDiv Then
                            ' Dividing by zero goes to INVALID, and evaluate then returns 0.
                            If RtermD = 0 Then GoTo INVALID
                            termD = LtermD / RtermD
                        ElseIf Position = PstnIDiv Then
                            If RtermD = 0 Then GoTo INVALID
                            termD = LtermD \ RtermD
                        ElseIf Position = PstnMod Then
                            ' MOD is three characters long, so Position moves onto the "D" before
                            ' the right term is read again.
                            Position = Position + 2
                            TermBlockR()
                            FinisTB()
                            If RtermD = 0 Then GoTo INVALID
                            termD = LtermD Mod RtermD
                        End If
                        'The answer for this operation
                        term = LTrim(Str(termD))
                        Incoming = LeftSide & term & RightSide
                        'If string has reduced to a number then finished
                        If term = Incoming Then
                            LeftSide = ""
                            RightSide = ""
                            LtermD = 0
                            RtermD = 0
                            term = ""
                            termD = 0
                            GoTo EXITLABEL
                        End If
                    Case Else : Exit Do
                End Select
                '----------------------------------------------------------------------
            Loop
            '''''''''''''''''Addition and subtraction section'''''''''''''''''''''''''''''''''''''
            '''''''''''''''''Except unary minus at start of expression''''''''''''''''''''''''''''

            'First identify all pluses except ones immediatly after a D or an E
            'Then deal with those minuses which are not immediatly after a D or E
            '----------------------------------------------------------------------
            'Then finally do the equal, less than and greater than
            'Note that each has a unique set of leading characters so the first
            'eg charcter "=" will cause the truth of the equality being tested
            '----------------------------------------------------------------------
            'There is a "Goto" above to exit if the expression reduces to # by
            'MULTIPLY/DIVIDE or ADD/SUBTRACT, in which case it is a unary operator
            Do
                'Identify pluses
                PExp = 2                                       'assume Not 1 character string
                MExp = 1
                QPLenIncoming = Len(Incoming)
                Do
                    PstnAdd = InStr(PExp, Incoming, "+")
                    If PstnAdd = 0 Then GoTo PLUSDONE
                    ' A "+" straight after D or E is the sign of an exponent, as in "1E+20", so
                    ' the search goes on past it.
                    DE = Mid(Incoming, PstnAdd - 1, 1)               'ie it is a unary or binary
                    If DE = "D" Or DE = "E" Then                    'operator
                        PExp = PstnAdd + 1                              'part of an exponent
                    Else : Exit Do
                    End If
                Loop
                GoTo FINDMINUS
PLUSDONE:       PstnAdd = QPLenIncoming                                  'so it is treated as !found
                '----------------------------------------------------------------------
                'Now pick out a minus sign which is not immediatly after a D or an E
                'And has zero, one or more digits to the left
FINDMINUS:
                Do
                    'Here if found a minus sign but we know it is not the first
                    'character, or strings of minus signs reduce to 2 (+-)
                    Ticker = Ticker + 1
                    If Ticker = QPLenIncoming + 1 Then GoTo NEXT_LEVEL
                    PstnSub = InStr(MExp, Incoming, "-")
                    If PstnSub = 1 Then                                 'Only plus or minus
                        'If it reports first character is minus then leave anyway
                        If Len(Str(Val(Incoming))) = QPLenIncoming Then GoTo EXITLABEL
                        MExp = 2
                    ElseIf PstnSub = 0 Then                            'At end of the string
                        GoTo FINALCHAR
                    Else
                        DE = Mid(Incoming, PstnSub - 1, 1)              'This lets the bizzare
                        ' Only a minus straight after a digit is a subtraction. A minus after an
                        ' operator is the sign of the next term and is stepped over.
                        If DE >= "0" And DE <= "9" Then Exit Do 'right argument pass
                        MExp = PstnSub + 1
                    End If
                Loop                                            'Ignore binary minuses
                GoTo NOMINUS
                '----------------------------------------------------------------------
FINALCHAR:      PstnSub = QPLenIncoming
                '----------------------------------------------------------------------
NOMINUS:
                ' The leftmost of + and - goes first, so "10-3+2" becomes "7+2" and then 9.
                Position = eMin(PstnAdd, PstnSub)
                If Position = QPLenIncoming Then Position = 0
                '----------------------------------------------------------------------
                If Position Then
                    TermBlock()
                    TermBlockR()
                    FinisTB()
                    'Do it
                    If Position = PstnAdd Then
                        termD = LtermD + RtermD
                    ElseIf Position = PstnSub Then
                        termD = LtermD - RtermD
                    End If
                    Ticker = 0
                    term = LTrim(Str(termD))
                    Incoming = LeftSide & term & RightSide
                    'When string is reduced to a number - finished
                    If term = Incoming Or Incoming = "-1=-1" Then
                        LeftSide = ""
                        RightSide = ""
                        LtermD = 0
                        RtermD = 0
                        term = ""
                        termD = 0
                        DE = ""
                        GoTo EXITLABEL
                    End If
                Else
                    Exit Do
                End If
                '------------------------------------------------------------------------
            Loop
NEXT_LEVEL:
            '#######################################################################
            'Here the string has been reduced to an expression without brackets
            'containing just +-/* operators and the left most character is
            'not an operator
            'Firstly the equal, less than and greater than are evaluated
            'giving -1 for TRUE and 0 for FALSE
            'Note that each has a unique set of leading characters so the first
            'eg charcter "=" will cause the truth of the equality being tested
            Do
                QPLenIncoming = Len(Incoming)                                  'new length
                Pstn1 = InStr(Incoming, "=") : If Pstn1 = 0 Then Pstn1 = QPLenIncoming
                Pstn2 = InStr(Incoming, ">") : If Pstn2 = 0 Then Pstn2 = QPLenIncoming
                Pstn3 = InStr(Incoming, "<") : If Pstn3 = 0 Then Pstn3 = QPLenIncoming
                '----------------------------------------------------------------------
                Position = eMin(Pstn1, eMin(Pstn2, Pstn3))
                ' No =, > or < is left, so the string is already a plain number or sum.
                If Position = QPLenIncoming Then Exit Do
                If Position = 1 Then GoTo INVALID
                '----------------------------------------------------------------------
                If Position > 1 Then
                    TermBlock()
                    TermBlockR()
                    FinisTB()
                    'Do it
                    If Position = Pstn1 Then
                        ' CLng(True) is -1, so every comparison yields -1 for true and 0 for
                        ' false. "7>5" gives -1.
                        termD = CLng(LtermD = RtermD)
                    ElseIf Position = Pstn2 Then
                        termD = CLng(LtermD > RtermD)
                    ElseIf Position = Pstn3 Then
                        termD = CLng(LtermD < RtermD)
                    End If
                    '------------------------------------------------------------------
                    'result is transfered to new Incoming, loop until only number
                    term = LTrim(Str(termD))
                    Incoming = LeftSide & term & RightSide
                    If term = Incoming Then
                        LeftSide = ""
                        RightSide = ""
                        LtermD = 0
                        RtermD = 0
                        term = ""
                        termD = 0
                        Exit Do
                    End If
                Else
                    Exit Do
                End If
            Loop
            'This is the exit in the case of a successfull expression to
            'be evaluated
EXITLABEL:
            ' Val reads only the leading number of whatever text remains.
            evaluate = Val(Incoming)
            Exit Function
            '-----------------------------------------------------------------------
            'This is a place holder to simplify coding in the event of a failure
            '(1) A unary operator was found
INVALID:
            ' A result of 0 cannot tell an invalid expression from one that really comes to 0.
            evaluate = 0
            Equation = "%" & Equation
            Exit Function
        Catch E As Exception
            Msg("Error when evaluate " & E.Message, False, True)
        End Try

    End Function
    ''' <summary>
    ''' Walks left from the operator at Position over digits, "." and one sign to find the left
    ''' term. Whatever lies before it stays in LeftSide.
    ''' </summary>
    Sub TermBlock()
        'TermBlock L (Lefterm) and R (Rightterm) are Globals used by evaluate
        'This finds the contiguous string on the left of the position of the
        'operator *, /, +, - etc; NOT IF the "-" is a unary
        '''''''''''''''''''''''''''''''''''''''''''''''
        Try
            ' Characters 12 and 13 of Valid are "-" and "+", so p > 11 means a sign was met.
            Valid = "1234567890.-+"
            Begin = Position : Do
                Validp = 1              'start validity checker
                Begin = Begin - 1
                p = InStr(Valid, Mid(Incoming, Begin, 1))
                If p Then
                    If (p = 12 Or p = 13) And Sign = 0 And Begin > 1 Then
                        'starts with a "-" sign or "+" sign
                        'Check it is not exponent as in 3.2*10^-1
                        If InStr("1234567890.", Mid(Incoming, Begin - 1, 1)) Then
                            Validp = 0
                            Begin = Begin + 1
                        End If
                        Sign = -1
                    ElseIf p > 11 Then
                        Validp = 0  'next character is not number or
                        If Sign Then Begin = Begin + 1
                    End If
                Else                                        'the minus sign is unary
                    Validp = 0                              'stop passing valid characters
                    Begin = Begin + 1
                End If
            Loop While Validp = 1 And Begin > 1
            ' LeftSide keeps the text before the term so the result can be spliced back between
            ' LeftSide and RightSide.
            LeftSide = Mid(Incoming, 1, Begin - 1)
            LtermD = Val(Mid(Incoming, Begin, Position - Begin))
        Catch E As Exception
            Msg("Error when TermBlock " & E.Message, False, True)
        End Try

    End Sub
    ''' <summary>
    ''' Reads the right term after Position into RtermD. RightSide is then cut down to the text that
    ''' follows that term.
    ''' </summary>
    Sub TermBlockR()
        Try
            RightSide = Mid(Incoming, Position + 1)
            RtermD = Val(RightSide)
            'Need to handle the case where the right hand side ends with a digit
            If RightSide = LTrim(Str(RtermD)) Then
                RightSide = ""
                FinisTB()
            End If
            LastDig = 1
            LastDigOld = 0                     'identify the right term whether it is + or -
            dp = 0                             'decimal point detect
            QPlenRightSide = Len(RightSide)
            Do While LastDig <= QPlenRightSide
                Digit = Mid(RightSide, LastDig, 1)
                ' A leading sign belongs to the term only when it agrees with the sign Val found.
                If LastDig = 1 AndAlso InStr("+-", Digit) <> 0 Then
                    'First character is a sign
                    If Math.Sign(RtermD) = 1 And Digit = "+" Then
                        LastDig = LastDig + 1      'continue if sign is up ..
                    ElseIf Math.Sign(RtermD) = -1 And Digit = "-" Then
                        LastDig = LastDig + 1      'or if sign is down
                    Else
                        Exit Do
                    End If
                End If
                '''''''''''''''''''''''''''''''''''''''''''''''''
                If InStr("1234567890", Digit) Then              'for the rest number
                    LastDig = LastDig + 1
                ElseIf Digit = "." Then                         'find the decimal point.
                    If dp = 0 Then LastDig = LastDig + 1        'only one is allowed
                    dp = 1
                ElseIf InStr("+-", Digit) <> 0 And InStr("DE", Mid(RightSide, eMax(1, LastDig - 1), 1)) <> 0 Then
                    LastDig = LastDig + 1       'continue if it is + or - and also is exponent
                End If
                ' The scan stops at the first character that does not move LastDig forward, which
                ' is the next operator.
                If LastDig = LastDigOld Then Exit Do
                LastDigOld = LastDig
            Loop
            ' RightSide now starts at the operator after the right term, or is empty.
            RightSide = Mid(RightSide, LastDig)

        Catch E As Exception
            Msg("Error when TermBlockR " & E.Message, False, True)
        End Try
    End Sub
    ''' <summary>
    ''' Resets the scan fields. Sign must be 0 again before the next TermBlock, so this runs after
    ''' every TermBlock/TermBlockR pair.
    ''' </summary>
    Sub FinisTB()
        Try
            p = 0 : Begin = p : Sign = p : LastDig = p : LastDigOld = p : QPlenRightSide = p : dp = p : Valid = "" : Digit = ""
        Catch E As Exception
            Msg("Error when FinisTB " & E.Message, False, True)
        End Try
    End Sub
    ''' <summary>
    ''' Collapses sign pairs until none are left: "++" and "--" become "+", "-+" becomes "-".
    ''' Example: "3--2" becomes "3+2".
    ''' </summary>
    Sub DoubleSign()
        Try
            'pp and MP,mm  pluses++, pluses and minuses+-, minuses--
            pp = 0 : MP = 0 : MM = 0
            Do
                pp = InStr(Incoming, "++")
                If pp Then Incoming = Mid(Incoming, 1, pp - 1) & "+" & Mid(Incoming, pp + 2)
                MP = InStr(Incoming, "-+")
                If MP Then Incoming = Mid(Incoming, 1, MP - 1) & "-" & Mid(Incoming, MP + 2)
                MM = InStr(Incoming, "--")
                If MM Then Incoming = Mid(Incoming, 1, MM - 1) & "+" & Mid(Incoming, MM + 2)
            Loop While pp + MP + MM                               '<>0
        Catch E As Exception
            Msg("Error when DoubleSign " & E.Message, False, True)
        End Try
    End Sub
    Function eMin(ByVal a As Integer, ByVal b As Integer) As Integer
        Try
            If a < b Then
                eMin = a
            Else
                eMin = b
            End If
        Catch E As Exception
            Msg("Error when eMin " & E.Message, False, True)
        End Try
    End Function
    Function eMax(ByVal a As Integer, ByVal b As Integer) As Integer
        Try
            If a > b Then
                eMax = a
            Else
                eMax = b
            End If
        Catch E As Exception
            Msg("Error when eMax " & E.Message, False, True)
        End Try
    End Function
    'Find keymaster of the data file that send to PDA
    Function Checkkey(ByVal fileInfo As ClassFileInfo) As Boolean
        ' Checks that the file's Features value matches a checksum of its header fields.
        Dim numQ, qLength, dataL As Integer
        Dim randomQ As Integer
        Dim recD As Integer
        numQ = fileInfo.NoOfQuestions
        qLength = fileInfo.QuestionSize
        ' DataLength is reduced by 25 before it is weighted by 7.
        dataL = fileInfo.DataLength - 25
        If fileInfo.AutoNext Then randomQ = 1 Else randomQ = 0
        If fileInfo.RecordDate Then recD = 1 Else recD = 0
        ' Example: 10 questions, QuestionSize 2, DataLength 30, AutoNext on, RecordDate off gives
        ' 3+30+18+14+0+35 = 100. 100 Mod 11 = 1.
        dataL = randomQ * 3 + (numQ * 3) + (qLength * 9) + (qLength * 7) + (recD * 1) + dataL * 7
        dataL = dataL Mod 11
        If Len(fileInfo.StudyName) <> 0 Then
            ' Only the first character of StudyName counts. It is added after the Mod, so the key
            ' is not limited to 0..10. A name starting "A" turns 1 into 66.
            dataL = Asc(fileInfo.StudyName) + dataL
        End If
        If dataL <> fileInfo.Features Then
            Return False
        Else
            Return True
        End If
    End Function
End Module
