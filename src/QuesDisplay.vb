' Builds the page shown for each question and fills in any answer already stored for it. NextQue
' makes a fresh FormQuesDisplay and disposes the page four places back in ShowNo. PaintForm then
' runs the builder for the question's Kind, reads saved answers from the fixed-column record
' DataString(DataNo), and sizes the panel and scroll bar. FindQue shows an already built page
' again, using the same scroll rules. Builders hand back their result through the module-level
' PanelHeight, the bottom edge of the last control placed, so PaintForm reads it only after the
' builder returns. Controls are kept in shared arrays indexed by question number.
Option Strict Off
Option Explicit On 
Imports System
Imports System.Drawing
Imports System.Windows.Forms

Module QuesDisplay

    ''' <summary>
    ''' Bottom edge, in panel coordinates, of the last control a PaintFormCase builder placed; Kind
    ''' 8 sets it to queBottom directly. PaintForm reads it right after the builder to size the
    ''' content panel and the scroll range. Each build overwrites it, so it only holds the value for
    ''' the question most recently built.
    ''' </summary>
    Public PanelHeight As Integer

    ''' <summary>
    ''' Creates and shows a new, empty page for QuestionNo. It keeps a sliding window of pages: once
    ''' ShowNoIndex reaches 5, the page recorded four entries earlier in ShowNo is disposed and
    ''' flagged Del. PaintForm later uses that flag to reload the question's answers from DataString
    ''' if the page is built again. Example: with ShowNoIndex = 7, the page for ShowNo(3) is
    ''' released. Errors are reported through Msg rather than thrown.
    ''' </summary>
    Public Sub NextQue(ByVal QuestionNo As Integer)
        Try
            If ShowNoIndex >= 5 Then
                ' The flag is set before Dispose because disposing the form also disposes its
                ' controls and their checked state; Del is what tells PaintForm to restore the
                ' answers on a rebuild.
                ShowFlag(ShowNo(ShowNoIndex - 4)) = PageStatus.Del
                QuestionPage(ShowNo(ShowNoIndex - 4)).Dispose()
            End If
            ' A page rebuilt for a question closes the one it replaces.
            If Not QuestionPage(QuestionNo) Is Nothing Then
                QuestionPage(QuestionNo).Dispose()
            End If
            ' No question-specific controls are built here; PaintForm and its builders add the
            ' answer controls to this page.
            QuestionPage(QuestionNo) = New FormQuesDisplay
            QuestionPage(QuestionNo).Show()
        Catch ex As Exception
            Msg("Error when NextQue " & ex.Message, False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the page of questionNo with answer controls and sizes it. queBottom is the y at which
    ''' answer controls begin; the other arguments are only passed on to PaintFormCase3Step2 for
    ''' grid layout. First the panels and colours are reset, then the builder for the Kind runs, and
    ''' stored answers are restored when ShowFlag is Del or the question's column lies before
    ''' CurrentHighestCol. After that the panel height and scroll bar are derived from PanelHeight,
    ''' the input panel is enabled for Kinds 5 and 7, and the page is marked Exist.
    ''' </summary>
    Public Sub PaintForm(ByVal questionNo As Integer, ByVal queBottom As Integer, ByVal longestSubQAGLenS As Integer, ByVal colAGHeightS() As Integer, ByVal colAGHeightS70() As Integer, ByVal longestColumnLenS As Integer)

        Dim SubQNo As Integer                            'Subquestion No.
        Dim AnsnNo As Integer                            'Answer No.

        Dim SubQLineNolongestQ As Integer                     'Number of line part WIDE
        Dim AnswerAndSubQLine As Integer                 'All answer+subquetion line

        Dim SubAnswer As String
        Dim SubAnswerNo As Integer
        Dim CatNo As Integer
        Dim i As Integer                                 'Number of time of loop in WHILE
        Dim ScreenWidth As Integer
        Dim SubQThataRow As Integer                      'First subquestion that take a row
        Dim longestSubQANo As Integer                    'First subquestion that is longest

        Dim ExportStr As String
        Dim ExportNo As Integer
        Dim LongestRowStr As String
        Dim showDate As String

        Try
            ' These two lines address the page at ShowNo(ShowNoIndex), not questionNo. When no
            ' scroll bar is needed, PanelB keeps this 240x272 size; the checks below shrink it to
            ' 270 or 192 only when the content overflows.
            QuestionPage(ShowNo(ShowNoIndex)).PanelB.Width = 240
            QuestionPage(ShowNo(ShowNoIndex)).PanelB.Height = 272

            ' Every Kind starts with the input panel disabled. It is enabled again near the end
            ' only for Kinds 5 and 7, which take typed answers.
            QuestionPage(questionNo).InputPanel2.Enabled = False

            ' AnswerColor is split into its red, green and blue parts by GetRed, GetGreen and
            ' GetBlue and rebuilt as an opaque Color. Panel and PanelB get the same colour, so the
            ' content matches its viewport.
            QuestionPage(questionNo).Panel.BackColor = Color.FromArgb(GetRed(FileInfo.AnswerColor), GetGreen(FileInfo.AnswerColor), GetBlue(FileInfo.AnswerColor))
            QuestionPage(questionNo).PanelB.BackColor = Color.FromArgb(GetRed(FileInfo.AnswerColor), GetGreen(FileInfo.AnswerColor), GetBlue(FileInfo.AnswerColor))

            ' The scroll bar stays hidden until the height checks below find that the content
            ' overflows.
            QuestionPage(questionNo).VScrollBar.Visible = False

            Select Case Question(questionNo).Kind
                '1 = Multiple Choice,any numeric value 1-10,4 = Select all applicable option
                Case Is = 1, 4
                    ' Builds one RadioButton per option when a single response is allowed, and one
                    ' CheckBox per option otherwise.
                    Call PaintFormCase14(questionNo, queBottom)
                    ' Answers are restored only when the page was disposed earlier (Del) or the
                    ' question's start column is before CurrentHighestCol; otherwise the controls
                    ' stay unselected. Columns are 1-based, hence StartColumn - 1 for Substring,
                    ' and the field holds NumberOfDigits characters per allowed response. Example:
                    ' StartColumn 10 with 2 digits and 3 responses reads Substring(9, 6), such as
                    ' "0103" after trimming.
                    If ShowFlag(questionNo) = PageStatus.Del Or Question(questionNo).StartColumn < CurrentHighestCol Then
                        SubAnswer = DataString(DataNo).Substring(Question(questionNo).StartColumn - 1, Question(questionNo).NumberOfDigits * Question(questionNo).NumberOfResponses).Trim
                        If Question(questionNo).NumberOfResponses = 1 Then
                            If SubAnswer <> "" Then
                                ' With one response the whole trimmed field is a single code.
                                ' CType raises an exception for text that is not numeric, and the
                                ' Catch at the end of this method reports it through Msg.
                                SubAnswerNo = CType(SubAnswer, Integer)
                                For i = 1 To Question(questionNo).NumberOfSubQuestions
                                    ' The stored code is an option's SubID, so the right button is
                                    ' checked even if the list is reordered or its texts piped.
                                    If Question(questionNo).SubQuestion(i).SubID = SubAnswerNo Then
                                        ' This guards against an option slot that has no
                                        ' RadioButton; in that case a matching SubID leaves every
                                        ' option unchecked.
                                        If Not SubQRadioBtn(questionNo, i) Is Nothing Then
                                            SubQRadioBtn(questionNo, i).Checked = True
                                        End If
                                        Exit For
                                    End If
                                Next i
                            End If
                        Else
                            ' Multi-response fields hold fixed-width codes back to back. Each pass
                            ' takes the first NumberOfDigits characters as one code and removes
                            ' them, until the string is empty. Example: "0103" with 2 digits
                            ' checks the options whose SubID is 1 and 3. A code that matches no
                            ' SubID checks nothing.
                            Do While SubAnswer <> ""
                                SubAnswerNo = CType(SubAnswer.Substring(0, Question(questionNo).NumberOfDigits).Trim, Integer)
                                If SubAnswer.Length >= Question(questionNo).NumberOfDigits Then
                                    SubAnswer = SubAnswer.Remove(0, Question(questionNo).NumberOfDigits)
                                Else
                                    SubAnswer = ""
                                End If
                                For i = 1 To Question(questionNo).NumberOfSubQuestions
                                    If Question(questionNo).SubQuestion(i).SubID = SubAnswerNo Then
                                        ' The Nothing check skips an option whose CheckBox was
                                        ' never created. Exit For stops at the first option with
                                        ' the matching SubID, so a duplicate SubID later in the
                                        ' list is never checked.
                                        If Not SubQCheckBox(questionNo, i) Is Nothing Then
                                            SubQCheckBox(questionNo, i).Checked = True
                                        End If
                                        Exit For
                                    End If
                                Next i
                            Loop
                        End If
                    End If
                ' Grid questions are built in two steps. Step1 creates the heading, column labels,
                ' row labels and one button per cell, and puts each row into its PanelAGC panel.
                ' Step2 then sizes and places those same controls, so it depends on Step1 having
                ' run first. The usable width passed in is 235.
                Case 3
                    Call PaintFormCase3Step1(questionNo, queBottom)
                    Call PaintFormCase3Step2(questionNo, queBottom, longestSubQAGLenS, colAGHeightS, colAGHeightS70, 235, longestColumnLenS)
                    ' In a grid, each sub-question has its own field starting at its
                    ' SubStartColumn, while the restore test uses the first sub-question's column.
                    ' A stored code checks every column whose ColumnValue equals it, because the
                    ' column loop has no Exit For.
                    If ShowFlag(questionNo) = PageStatus.Del Or Question(questionNo).SubQuestion(1).SubStartColumn < CurrentHighestCol Then
                        For SubQNo = 1 To Question(questionNo).NumberOfSubQuestions
                            ' Example: SubStartColumn 21 with 1 digit and 1 response reads
                            ' Substring(20, 1); "3" checks, in this row, the cell of the column
                            ' whose ColumnValue is 3.
                            SubAnswer = DataString(DataNo).Substring(Question(questionNo).SubQuestion(SubQNo).SubStartColumn - 1, Question(questionNo).NumberOfDigits * Question(questionNo).NumberOfResponses).Trim
                            If Question(questionNo).NumberOfResponses = 1 Then
                                If SubAnswer <> "" Then
                                    SubAnswerNo = CType(SubAnswer, Integer)
                                    For AnsnNo = 1 To Question(questionNo).NumberOfColumn
                                        If Column(AnsnNo).ColumnValue = SubAnswerNo Then
                                            ' Column is indexed by column number only, not by
                                            ' question, so its entries must describe this
                                            ' question's columns when this runs.
                                            AGCRadioBtn(questionNo, SubQNo, AnsnNo).Checked = True
                                        End If
                                    Next AnsnNo
                                End If
                            Else
                                ' Uses the same fixed-width decoding as Kinds 1 and 4, but drops
                                ' each consumed code with Substring instead of Remove.
                                Do While SubAnswer <> ""
                                    SubAnswerNo = CType(SubAnswer.Substring(0, Question(questionNo).NumberOfDigits).Trim, Integer)
                                    SubAnswer = SubAnswer.Substring(Question(questionNo).NumberOfDigits)
                                    For AnsnNo = 1 To Question(questionNo).NumberOfColumn
                                        If Column(AnsnNo).ColumnValue = SubAnswerNo Then
                                            AGCCheckBox(questionNo, SubQNo, AnsnNo).Checked = True
                                        End If
                                    Next AnsnNo
                                Loop
                            End If
                        Next SubQNo
                    End If
                ' Typed entries: either one box for the whole question or one box per
                ' sub-question.
                Case 5
                    Call PaintFormCase5(questionNo, queBottom)
                    ' The restore test reads SubQuestion(1).SubStartColumn even when the value
                    ' itself comes from StartColumn, so SubQuestion(1) must exist for every Kind 5
                    ' question.
                    If ShowFlag(questionNo) = PageStatus.Del Or Question(questionNo).SubQuestion(1).SubStartColumn < CurrentHighestCol Then
                        If Question(questionNo).NumberOfSubQuestions = 0 Then
                            ' A StartColumn of 0 or less means the answer is read from
                            ' SubQuestion(1).SubStartColumn instead. A calculated result stays.
                            If Question(questionNo).StartColumn > 0 Then
                                SubAnswer = DataString(DataNo).Substring(Question(questionNo).StartColumn - 1, Question(questionNo).NumberOfDigits).Trim
                                ' -9999.99 serves as the marker for "no calculated result"; stored
                                ' text is copied in only when CalResult still holds that marker.
                                If SubAnswer <> "" And Question(questionNo).CalResult = -9999.99 Then
                                    AnswerText(questionNo).Text = SubAnswer
                                End If
                            Else
                                ' Example: SubStartColumn 5 with 3 digits reads Substring(4, 3).
                                SubAnswer = DataString(DataNo).Substring(Question(questionNo).SubQuestion(1).SubStartColumn - 1, Question(questionNo).NumberOfDigits).Trim
                                If SubAnswer <> "" And Question(questionNo).CalResult = -9999.99 Then
                                    AnswerText(questionNo).Text = SubAnswer
                                End If
                            End If
                        Else
                            ' Each sub-question box gets its own NumberOfDigits-wide field at its
                            ' SubStartColumn. A blank field leaves the box as it was built, and
                            ' the first box may already hold a calculated result.
                            For SubQNo = 1 To Question(questionNo).NumberOfSubQuestions
                                SubAnswer = DataString(DataNo).Substring(Question(questionNo).SubQuestion(SubQNo).SubStartColumn - 1, Question(questionNo).NumberOfDigits).Trim
                                If SubAnswer <> "" Then
                                    SubQAnswerText(questionNo, SubQNo).Text = SubAnswer
                                End If
                            Next SubQNo
                        End If
                    End If

                ' A single free-text box built by PaintFormCase7; restoring follows the same
                ' -9999.99 rule as Kind 5.
                Case 7
                    Call PaintFormCase7(questionNo, queBottom)
                    If ShowFlag(questionNo) = PageStatus.Del Or Question(questionNo).StartColumn < CurrentHighestCol Then
                        SubAnswer = DataString(DataNo).Substring(Question(questionNo).StartColumn - 1, Question(questionNo).NumberOfDigits).Trim
                        If SubAnswer <> "" And Question(questionNo).CalResult = -9999.99 Then
                            AnswerText(questionNo).Text = SubAnswer

                        End If
                    End If
                Case 8
                    ' Kind 8 builds no answer controls, so the content ends at queBottom.
                    PanelHeight = queBottom
            End Select

            QuestionPage(questionNo).Panel.Height = PanelHeight + 20 'extra space for like At least space - typically the last question in a section (for buttons etc)

            ' The content panel is never shorter than 270. Example: PanelHeight 120 gives 140,
            ' which is raised to 270; PanelHeight 400 gives 420.
            If QuestionPage(questionNo).Panel.Height < 270 Then
                QuestionPage(questionNo).Panel.Height = 270
            End If

            ' The height is stored on the question so FindQue can redo the scroll decision without
            ' rebuilding the page. The +15 matches the +15 in the thresholds below (207 = 192 + 15
            ' and 285 = 270 + 15), so a scroll bar appears exactly when the content bottom passes
            ' the viewport height.
            Question(questionNo).PanelHeight = PanelHeight + 15
            '-= questiontype =-
            If Question(questionNo).Kind = 5 Or Question(questionNo).Kind = 7 Then
                ' Kinds 5 and 7 use a 192-pixel viewport, 78 less than the 270 used otherwise.
                ' This matches the InputPanel2.Enabled * 78 term in FindQue.
                If Question(questionNo).PanelHeight > 207 Then
                    '--INPUT TEXTBOX
                    QuestionPage(questionNo).PanelB.Height = 192
                    QuestionPage(questionNo).VScrollBar.Top = 0
                    QuestionPage(questionNo).VScrollBar.Left = 225
                    QuestionPage(questionNo).VScrollBar.Height = QuestionPage(questionNo).PanelB.Height
                    ' Maximum adds 30, the LargeChange, because the user can only move a WinForms
                    ' scroll bar up to Maximum - LargeChange + 1. Example: a stored PanelHeight of
                    ' 300 with a 192 viewport gives Maximum 138, so the user can reach 109, which
                    ' is enough to bring a content bottom of 285 into view (285 - 192 = 93).
                    QuestionPage(questionNo).VScrollBar.Maximum = Question(questionNo).PanelHeight - QuestionPage(questionNo).PanelB.Height + 30
                    QuestionPage(questionNo).VScrollBar.Minimum = 0
                    ' The page step is 30 and the arrow step is 10, and Value starts at 0 so the
                    ' page opens at its top.
                    QuestionPage(questionNo).VScrollBar.LargeChange = 30
                    QuestionPage(questionNo).VScrollBar.SmallChange = 10
                    QuestionPage(questionNo).VScrollBar.Value = 0
                    QuestionPage(questionNo).VScrollBar.Visible = True
                End If
            Else
                ' Other Kinds have no input panel, so the viewport stays 270 high and scrolling
                ' starts once the stored height passes 285.
                If Question(questionNo).PanelHeight > 285 Then
                    '--INPUT TEXTBOX
                    QuestionPage(questionNo).PanelB.Height = 270
                    QuestionPage(questionNo).VScrollBar.Top = 0
                    QuestionPage(questionNo).VScrollBar.Left = 225
                    QuestionPage(questionNo).VScrollBar.Height = QuestionPage(questionNo).PanelB.Height
                    ' Example: a stored PanelHeight of 400 gives Maximum 400 - 270 + 30 = 160, of
                    ' which the user can reach 131, covering the 115 needed to show a content
                    ' bottom of 385.
                    QuestionPage(questionNo).VScrollBar.Maximum = Question(questionNo).PanelHeight - QuestionPage(questionNo).PanelB.Height + 30
                    QuestionPage(questionNo).VScrollBar.Minimum = 0
                    QuestionPage(questionNo).VScrollBar.LargeChange = 30
                    QuestionPage(questionNo).VScrollBar.SmallChange = 10
                    QuestionPage(questionNo).VScrollBar.Value = 0
                    QuestionPage(questionNo).VScrollBar.Visible = True
                End If
            End If

            If QuestionPage(questionNo).VScrollBar.Visible = True Then
            End If

            If Question(questionNo).Kind = 5 Or Question(questionNo).Kind = 7 Then
                ' The input panel is turned on only for Kinds 5 and 7, whose viewport height above
                ' already left room for it; FindQue applies the same rule when the page is shown
                ' again.
                QuestionPage(questionNo).InputPanel2.Enabled = True
            End If

            If questionNo = 1 Then
                QuestionPage(questionNo).mnuP.Enabled = False
            End If
            ' Marks the page as built. NextQue later switches it to Del when it falls out of the
            ' window, and that is what triggers answer restore on a rebuild.
            ShowFlag(questionNo) = PageStatus.Exist

        Catch ex As Exception
            ' A failure in any step jumps here, so all later steps are skipped, including setting
            ' the page to Exist.
            Msg("Error when PaintForm " & ex.Message, False, True)
        End Try
    End Sub


    ''' <summary>
    ''' Shows an already built page again without rebuilding it. It recomputes the viewport height
    ''' and scroll bar from the Question(QuestionNo).PanelHeight stored by PaintForm, returns the
    ''' content to the top, and brings the form to the front. A QuestionNo of 0 or less does
    ''' nothing. The page must already exist; otherwise the Catch reports the error through Msg.
    ''' </summary>
    Public Sub FindQue(ByVal QuestionNo As Integer)
        Try
            If QuestionNo > 0 Then
                '-= questiontype =-
                Select Case Question(QuestionNo).Kind
                    ' Kinds without typed answers disable the input panel; any Kind not listed
                    ' keeps whatever state the panel already had.
                    Case Is = 1, 3, 4, 8
                        QuestionPage(QuestionNo).InputPanel2.Enabled = False
                    Case Is = 5, 7
                        QuestionPage(QuestionNo).InputPanel2.Enabled = True
                End Select

                '--ENBLED SHOW INPUTPANEL
                If QuestionPage(QuestionNo).InputPanel2.Enabled = True Then
                    ' The viewport is 192, leaving 78 of the 270 pixels for the input panel.
                    QuestionPage(QuestionNo).PanelB.Height = 192
                End If

                '--IF NOT ENBLED NOT SHOW INPUTPANEL
                If QuestionPage(QuestionNo).InputPanel2.Enabled = False Then
                    QuestionPage(QuestionNo).PanelB.Height = 270
                End If

                ' With Option Strict Off, Enabled = True converts to -1 and False to 0, so the
                ' limit is 207 with the input panel and 285 without, the same thresholds PaintForm
                ' uses. Example: a stored height of 250 scrolls on a Kind 5 page (250 > 207) but
                ' not on a Kind 1 page.
                If Question(QuestionNo).PanelHeight > 270 + QuestionPage(QuestionNo).InputPanel2.Enabled * 78 + 15 Then
                    '--INPUT TEXTBOX
                    QuestionPage(QuestionNo).VScrollBar.Height = QuestionPage(QuestionNo).PanelB.Height
                    QuestionPage(QuestionNo).Panel.Top = 0
                    QuestionPage(QuestionNo).VScrollBar.Top = 0
                    QuestionPage(QuestionNo).VScrollBar.Left = 225
                    ' Uses the same range rule as PaintForm: the extra 30 equals LargeChange, so
                    ' the user can scroll far enough to reach the bottom of the content.
                    QuestionPage(QuestionNo).VScrollBar.Maximum = Question(QuestionNo).PanelHeight - QuestionPage(QuestionNo).PanelB.Height + 30
                    QuestionPage(QuestionNo).VScrollBar.Minimum = 0
                    QuestionPage(QuestionNo).VScrollBar.LargeChange = 30
                    QuestionPage(QuestionNo).VScrollBar.SmallChange = 10
                    QuestionPage(QuestionNo).VScrollBar.Value = 0
                    QuestionPage(QuestionNo).VScrollBar.Visible = True
                Else
                    QuestionPage(QuestionNo).Panel.Top = 0
                    QuestionPage(QuestionNo).VScrollBar.Visible = False
                End If

                ' Every path leaves the content at the top, and when scrolling is on, the scroll
                ' bar at 0, so a revisited page always opens at its start.
                QuestionPage(QuestionNo).Panel.Top = 0
                If QuestionPage(QuestionNo).VScrollBar.Visible = True Then
                    QuestionPage(QuestionNo).VScrollBar.Top = 0
                    QuestionPage(QuestionNo).VScrollBar.Value = 0
                End If

                ' Restores the default cursor before the page is shown.
                System.Windows.Forms.Cursor.Current = Cursors.Default
                QuestionPage(QuestionNo).Show()
                QuestionPage(QuestionNo).BringToFront()
            End If

        Catch ex As Exception
            Msg("Error when FindQue " & ex.Message, False, True)
        End Try
    End Sub
    ''' <summary>
    ''' Lays out the options of a choice question as a vertical list starting at queBottom, one row
    ''' of FontHeight pixels per option, and leaves the list's bottom in PanelHeight.
    ''' Single-response questions get RadioButtons and the others get CheckBoxes. When MCCategories
    ''' is 1, a Label heading is inserted each time CategoryID changes. Each heading takes a row of
    ''' its own, so later options move down by the number of headings placed so far.
    ''' </summary>
    Public Sub PaintFormCase14(ByVal questionNo As Integer, ByVal queBottom As Integer)
        Dim FontHeight As Integer
        Dim SubQNo As Integer
        Dim CatNo As Integer
        Dim SubAnswer As String
        Dim i As Integer
        Try

            ' Rows are at least 16 pixels high, even for smaller fonts.
            If AFontHeight < 16 Then
                FontHeight = 16
            Else
                FontHeight = AFontHeight
            End If

            If Question(questionNo).MCCategories <> 1 Then
                For SubQNo = 1 To Question(questionNo).NumberOfSubQuestions
                    SubAnswer = Question(questionNo).SubQuestion(SubQNo).SubQuestionText
                    ' An empty option text only raises the warning; the control is still created,
                    ' with empty text.
                    If SubAnswer <> "" Then
                        SubAnswer = SubAnswer.Trim
                    Else
                        MessageBox.Show("Problem when reading XML file")
                    End If
                    If Question(questionNo).NumberOfResponses = 1 Then
                        SubQRadioBtn(questionNo, SubQNo) = New RadioButton
                        SubQRadioBtn(questionNo, SubQNo).Size = New System.Drawing.Size(238, FontHeight) '236 = auto newline
                        ' Example: with FontHeight 16 and queBottom 40, option 3 sits at y = 5 +
                        ' 32 + 40 = 77, and PanelHeight becomes 93.
                        SubQRadioBtn(questionNo, SubQNo).Location = New System.Drawing.Point(5, 5 + FontHeight * (SubQNo - 1) + queBottom)
                        PanelHeight = SubQRadioBtn(questionNo, SubQNo).Height + SubQRadioBtn(questionNo, SubQNo).Location.Y
                        SubQRadioBtn(questionNo, SubQNo).Text = SubAnswer
                        ' Adding the control to the form and then to Panel leaves it in Panel
                        ' only, because a WinForms control has one parent and Controls.Add moves
                        ' it. All radio buttons in Panel form one group, so only one option can be
                        ' checked.
                        QuestionPage(questionNo).Controls.Add(SubQRadioBtn(questionNo, SubQNo))
                        QuestionPage(questionNo).Panel.Controls.Add(SubQRadioBtn(questionNo, SubQNo))
                        SubQRadioBtn(questionNo, SubQNo).Font = FindFont(FileInfo.AnswerSize)
                        SubQRadioBtn(questionNo, SubQNo).Visible = True
                    Else
                        SubQCheckBox(questionNo, SubQNo) = New CheckBox
                        SubQCheckBox(questionNo, SubQNo).Size = New System.Drawing.Size(238, FontHeight)
                        SubQCheckBox(questionNo, SubQNo).Location = New System.Drawing.Point(5, 5 + FontHeight * (SubQNo - 1) + queBottom)
                        PanelHeight = SubQCheckBox(questionNo, SubQNo).Location.Y + SubQCheckBox(questionNo, SubQNo).Height
                        SubQCheckBox(questionNo, SubQNo).Text = SubAnswer
                        QuestionPage(questionNo).Controls.Add(SubQCheckBox(questionNo, SubQNo))
                        QuestionPage(questionNo).Panel.Controls.Add(SubQCheckBox(questionNo, SubQNo))
                        SubQCheckBox(questionNo, SubQNo).Font = FindFont(FileInfo.AnswerSize)
                        SubQCheckBox(questionNo, SubQNo).Visible = True
                    End If
                Next SubQNo
            Else
                ' CatNo 0 means no category has been seen yet, so an option whose CategoryID is 0
                ' before any other category gets no heading. i counts the headings placed so far
                ' and also indexes SubQText for them.
                CatNo = 0
                i = 0
                For SubQNo = 1 To Question(questionNo).NumberOfSubQuestions

                    If Question(questionNo).SubQuestion(SubQNo).CategoryID <> CatNo Then
                        CatNo = Question(questionNo).SubQuestion(SubQNo).CategoryID
                        i = i + 1
                        SubQText(questionNo, i) = New Label
                        SubQText(questionNo, i).Size = New System.Drawing.Size(238, FontHeight) '236 = auto newline
                        ' A heading takes the row just above the option that opens its category.
                        ' Example with CategoryIDs 1, 1, 2: headings land on rows 0 and 3, and the
                        ' options on rows 1, 2 and 4.
                        SubQText(questionNo, i).Location = New System.Drawing.Point(5, 5 + FontHeight * (SubQNo + i - 1 - 1) + queBottom)
                        QuestionPage(questionNo).Controls.Add(SubQText(questionNo, i))
                        QuestionPage(questionNo).Panel.Controls.Add(SubQText(questionNo, i))
                        SubQText(questionNo, i).Text = Question(questionNo).SubQuestion(SubQNo).CategoryLabel
                        If SubQText(questionNo, i).Text <> "" Then SubQText(questionNo, i).Text = SubQText(questionNo, i).Text.Trim
                        SubQText(questionNo, i).Font = FindFont(FileInfo.AnswerSize)
                        SubQText(questionNo, i).Visible = True
                    End If

                    SubAnswer = Question(questionNo).SubQuestion(SubQNo).SubQuestionText
                    If SubAnswer <> "" Then
                        SubAnswer = SubAnswer.Trim
                    End If
                    If Question(questionNo).NumberOfResponses = 1 Then
                        SubQRadioBtn(questionNo, SubQNo) = New RadioButton
                        SubQRadioBtn(questionNo, SubQNo).Size = New System.Drawing.Size(235, FontHeight) '236 = auto newline
                        ' Each heading placed so far pushes the option down one row, hence SubQNo
                        ' + i - 1 rather than SubQNo - 1.
                        SubQRadioBtn(questionNo, SubQNo).Location = New System.Drawing.Point(5, 5 + FontHeight * (SubQNo + i - 1) + queBottom)
                        PanelHeight = SubQRadioBtn(questionNo, SubQNo).Height + SubQRadioBtn(questionNo, SubQNo).Location.Y
                        SubQRadioBtn(questionNo, SubQNo).Text = SubAnswer
                        QuestionPage(questionNo).Controls.Add(SubQRadioBtn(questionNo, SubQNo))
                        QuestionPage(questionNo).Panel.Controls.Add(SubQRadioBtn(questionNo, SubQNo))
                        SubQRadioBtn(questionNo, SubQNo).Font = FindFont(FileInfo.AnswerSize)
                        SubQRadioBtn(questionNo, SubQNo).Visible = True
                    Else
                        SubQCheckBox(questionNo, SubQNo) = New CheckBox
                        SubQCheckBox(questionNo, SubQNo).Size = New System.Drawing.Size(235, FontHeight)
                        SubQCheckBox(questionNo, SubQNo).Location = New System.Drawing.Point(5, 5 + FontHeight * (SubQNo + i - 1) + queBottom)
                        PanelHeight = SubQCheckBox(questionNo, SubQNo).Location.Y + SubQCheckBox(questionNo, SubQNo).Height
                        SubQCheckBox(questionNo, SubQNo).Text = SubAnswer
                        QuestionPage(questionNo).Controls.Add(SubQCheckBox(questionNo, SubQNo))
                        QuestionPage(questionNo).Panel.Controls.Add(SubQCheckBox(questionNo, SubQNo))
                        SubQCheckBox(questionNo, SubQNo).Font = FindFont(FileInfo.AnswerSize)
                        SubQCheckBox(questionNo, SubQNo).Visible = True
                    End If
                Next SubQNo
            End If

        Catch ex As Exception
            ' A failure stops the list partway, and PanelHeight keeps the bottom of the last
            ' control placed.
            Msg("PaintFormCase14 " & ex.Message, False, True)
        End Try
    End Sub
    ''' <summary>
    ''' Creates, without sizing or placing them, the controls of a grid question: an optional
    ''' heading in SubQText(questionNo, 0), one ColumnLabel per column, one row label per
    ''' sub-question, and one RadioButton or CheckBox with no text per cell. The label and cells of
    ''' row n go into PanelAGCn, with backgrounds alternating between GridColor1 and GridColor2.
    ''' PaintFormCase3Step2 must run afterwards to size and place them. There is no Try here, so
    ''' errors propagate to the caller.
    ''' </summary>
    Public Sub PaintFormCase3Step1(ByVal questionNo As Integer, ByVal queBottom As Integer)

        Dim SubQNo As Integer
        Dim AnswerNo As Integer
        Dim HeadingCreated As Integer = 0
        Dim SubAnswer As String

        Dim BackColor1 As Drawing.Color
        Dim BackColor2 As Drawing.Color
        Dim AGCColorLevel As Integer
        Dim PanelAGCFirstQ As Integer


        'heading
        SubAnswer = Question(questionNo).Heading
        ' The heading is only created when Question.Heading has text. Step2 repeats the same test
        ' before sizing SubQText(questionNo, 0), so the two tests must stay in agreement.
        If SubAnswer <> "" Then
            SubAnswer = SubAnswer.Trim
            HeadingCreated = 1
            SubQText(questionNo, 0) = New Label
            SubQText(questionNo, 0).TextAlign = ContentAlignment.TopCenter
            SubQText(questionNo, 0).Text = SubAnswer
            QuestionPage(questionNo).Controls.Add(SubQText(questionNo, 0))
            QuestionPage(questionNo).Panel.Controls.Add(SubQText(questionNo, 0))
            SubQText(questionNo, 0).Font = FindFont(FileInfo.AnswerSize)
        End If

        ' ColumnLabel is indexed by column only, not by question, so each grid build replaces the
        ' labels made for the previous grid.
        For AnswerNo = 1 To Question(questionNo).NumberOfColumn
            ColumnLabel(AnswerNo) = New Label
            ColumnLabel(AnswerNo).TextAlign = ContentAlignment.TopCenter
        Next AnswerNo

        For SubQNo = 1 To Question(questionNo).NumberOfSubQuestions
            'Subquestion text need to add first for preventing in case some rows just have subquestion but not answer at all
            SubQText(questionNo, SubQNo) = New Label
            SubQText(questionNo, SubQNo).Text = Question(questionNo).SubQuestion(SubQNo).SubQuestionText.Trim
            QuestionPage(questionNo).Controls.Add(SubQText(questionNo, SubQNo))
            SubQText(questionNo, SubQNo).Visible = True
        Next SubQNo

        For SubQNo = 1 To Question(questionNo).NumberOfSubQuestions
            For AnswerNo = 1 To Question(questionNo).NumberOfColumn
                If Question(questionNo).NumberOfResponses = 1 Then
                    AGCRadioBtn(questionNo, SubQNo, AnswerNo) = New RadioButton
                    ' Cells carry no text; the column label above each cell identifies the answer.
                    AGCRadioBtn(questionNo, SubQNo, AnswerNo).Text = ""
                    QuestionPage(questionNo).Controls.Add(AGCRadioBtn(questionNo, SubQNo, AnswerNo))
                    AGCRadioBtn(questionNo, SubQNo, AnswerNo).Visible = True
                Else
                    AGCCheckBox(questionNo, SubQNo, AnswerNo) = New CheckBox
                    AGCCheckBox(questionNo, SubQNo, AnswerNo).Text = ""
                    QuestionPage(questionNo).Controls.Add(AGCCheckBox(questionNo, SubQNo, AnswerNo))
                    AGCCheckBox(questionNo, SubQNo, AnswerNo).Visible = True
                End If
            Next AnswerNo

            ' Odd rows get GridColor1 and even rows GridColor2, which gives striped rows.
            BackColor1 = Color.FromArgb(GetRed(FileInfo.GridColor1), GetGreen(FileInfo.GridColor1), GetBlue(FileInfo.GridColor1))
            BackColor2 = Color.FromArgb(GetRed(FileInfo.GridColor2), GetGreen(FileInfo.GridColor2), GetBlue(FileInfo.GridColor2))

            'Choice Answer
            Select Case SubQNo
                ' Each row has its own panel, so the RadioButtons of one row form their own group
                ' and each sub-question keeps its own single choice. Only 15 row panels exist:
                ' sub-questions past 15 match no Case, and their controls stay directly on the
                ' form.
                Case 1
                    QuestionPage(questionNo).PanelAGC1.BackColor = BackColor1
                    QuestionPage(questionNo).PanelAGC1.Visible = True
                    ' Adding the label to the row panel moves it off the form, where it was added
                    ' earlier.
                    QuestionPage(questionNo).PanelAGC1.Controls.Add(SubQText(questionNo, SubQNo))

                    For AnswerNo = 1 To Question(questionNo).NumberOfColumn
                        If Question(questionNo).NumberOfResponses = 1 Then
                            QuestionPage(questionNo).PanelAGC1.Controls.Add(AGCRadioBtn(questionNo, SubQNo, AnswerNo))
                        Else
                            QuestionPage(questionNo).PanelAGC1.Controls.Add(AGCCheckBox(questionNo, SubQNo, AnswerNo))
                        End If
                    Next AnswerNo
                Case 2
                    QuestionPage(questionNo).PanelAGC2.BackColor = BackColor2
                    QuestionPage(questionNo).PanelAGC2.Visible = True
                    QuestionPage(questionNo).PanelAGC2.Controls.Add(SubQText(questionNo, SubQNo))
                    For AnswerNo = 1 To Question(questionNo).NumberOfColumn
                        If Question(questionNo).NumberOfResponses = 1 Then
                            QuestionPage(questionNo).PanelAGC2.Controls.Add(AGCRadioBtn(questionNo, SubQNo, AnswerNo))
                        Else
                            QuestionPage(questionNo).PanelAGC2.Controls.Add(AGCCheckBox(questionNo, SubQNo, AnswerNo))
                        End If
                    Next AnswerNo
                Case 3
                    QuestionPage(questionNo).PanelAGC3.BackColor = BackColor1
                    QuestionPage(questionNo).PanelAGC3.Visible = True
                    QuestionPage(questionNo).PanelAGC3.Controls.Add(SubQText(questionNo, SubQNo))
                    For AnswerNo = 1 To Question(questionNo).NumberOfColumn
                        If Question(questionNo).NumberOfResponses = 1 Then
                            QuestionPage(questionNo).PanelAGC3.Controls.Add(AGCRadioBtn(questionNo, SubQNo, AnswerNo))
                        Else
                            QuestionPage(questionNo).PanelAGC3.Controls.Add(AGCCheckBox(questionNo, SubQNo, AnswerNo))
                        End If
                    Next AnswerNo

                Case 4
                    QuestionPage(questionNo).PanelAGC4.BackColor = BackColor2
                    QuestionPage(questionNo).PanelAGC4.Visible = True
                    QuestionPage(questionNo).PanelAGC4.Controls.Add(SubQText(questionNo, SubQNo))
                    For AnswerNo = 1 To Question(questionNo).NumberOfColumn
                        If Question(questionNo).NumberOfResponses = 1 Then
                            QuestionPage(questionNo).PanelAGC4.Controls.Add(AGCRadioBtn(questionNo, SubQNo, AnswerNo))
                        Else
                            QuestionPage(questionNo).PanelAGC4.Controls.Add(AGCCheckBox(questionNo, SubQNo, AnswerNo))
                        End If
                    Next AnswerNo

                Case 5
                    QuestionPage(questionNo).PanelAGC5.BackColor = BackColor1
                    QuestionPage(questionNo).PanelAGC5.Visible = True
                    QuestionPage(questionNo).PanelAGC5.Controls.Add(SubQText(questionNo, SubQNo))
                    For AnswerNo = 1 To Question(questionNo).NumberOfColumn
                        If Question(questionNo).NumberOfResponses = 1 Then
                            QuestionPage(questionNo).PanelAGC5.Controls.Add(AGCRadioBtn(questionNo, SubQNo, AnswerNo))
                        Else
                            QuestionPage(questionNo).PanelAGC5.Controls.Add(AGCCheckBox(questionNo, SubQNo, AnswerNo))
                        End If
                    Next AnswerNo

                Case 6
                    QuestionPage(questionNo).PanelAGC6.BackColor = BackColor2
                    QuestionPage(questionNo).PanelAGC6.Visible = True
                    QuestionPage(questionNo).PanelAGC6.Controls.Add(SubQText(questionNo, SubQNo))
                    For AnswerNo = 1 To Question(questionNo).NumberOfColumn
                        If Question(questionNo).NumberOfResponses = 1 Then
                            QuestionPage(questionNo).PanelAGC6.Controls.Add(AGCRadioBtn(questionNo, SubQNo, AnswerNo))
                        Else
                            QuestionPage(questionNo).PanelAGC6.Controls.Add(AGCCheckBox(questionNo, SubQNo, AnswerNo))
                        End If
                    Next AnswerNo

                Case 7
                    QuestionPage(questionNo).PanelAGC7.BackColor = BackColor1
                    QuestionPage(questionNo).PanelAGC7.Visible = True
                    QuestionPage(questionNo).PanelAGC7.Controls.Add(SubQText(questionNo, SubQNo))
                    For AnswerNo = 1 To Question(questionNo).NumberOfColumn
                        If Question(questionNo).NumberOfResponses = 1 Then
                            QuestionPage(questionNo).PanelAGC7.Controls.Add(AGCRadioBtn(questionNo, SubQNo, AnswerNo))
                        Else
                            QuestionPage(questionNo).PanelAGC7.Controls.Add(AGCCheckBox(questionNo, SubQNo, AnswerNo))
                        End If
                    Next AnswerNo

                Case 8
                    QuestionPage(questionNo).PanelAGC8.BackColor = BackColor2
                    QuestionPage(questionNo).PanelAGC8.Visible = True
                    QuestionPage(questionNo).PanelAGC8.Controls.Add(SubQText(questionNo, SubQNo))
                    For AnswerNo = 1 To Question(questionNo).NumberOfColumn
                        If Question(questionNo).NumberOfResponses = 1 Then
                            QuestionPage(questionNo).PanelAGC8.Controls.Add(AGCRadioBtn(questionNo, SubQNo, AnswerNo))
                        Else
                            QuestionPage(questionNo).PanelAGC8.Controls.Add(AGCCheckBox(questionNo, SubQNo, AnswerNo))
                        End If
                    Next AnswerNo

                Case 9
                    QuestionPage(questionNo).PanelAGC9.BackColor = BackColor1
                    QuestionPage(questionNo).PanelAGC9.Visible = True
                    QuestionPage(questionNo).PanelAGC9.Controls.Add(SubQText(questionNo, SubQNo))
                    For AnswerNo = 1 To Question(questionNo).NumberOfColumn
                        If Question(questionNo).NumberOfResponses = 1 Then
                            QuestionPage(questionNo).PanelAGC9.Controls.Add(AGCRadioBtn(questionNo, SubQNo, AnswerNo))
                        Else
                            QuestionPage(questionNo).PanelAGC9.Controls.Add(AGCCheckBox(questionNo, SubQNo, AnswerNo))
                        End If
                    Next AnswerNo

                Case 10
                    QuestionPage(questionNo).PanelAGC10.BackColor = BackColor2
                    QuestionPage(questionNo).PanelAGC10.Visible = True
                    QuestionPage(questionNo).PanelAGC10.Controls.Add(SubQText(questionNo, SubQNo))
                    For AnswerNo = 1 To Question(questionNo).NumberOfColumn
                        If Question(questionNo).NumberOfResponses = 1 Then
                            QuestionPage(questionNo).PanelAGC10.Controls.Add(AGCRadioBtn(questionNo, SubQNo, AnswerNo))
                        Else
                            QuestionPage(questionNo).PanelAGC10.Controls.Add(AGCCheckBox(questionNo, SubQNo, AnswerNo))
                        End If
                    Next AnswerNo

                Case 11
                    QuestionPage(questionNo).PanelAGC11.BackColor = BackColor1
                    QuestionPage(questionNo).PanelAGC11.Visible = True
                    QuestionPage(questionNo).PanelAGC11.Controls.Add(SubQText(questionNo, SubQNo))
                    For AnswerNo = 1 To Question(questionNo).NumberOfColumn
                        If Question(questionNo).NumberOfResponses = 1 Then
                            QuestionPage(questionNo).PanelAGC11.Controls.Add(AGCRadioBtn(questionNo, SubQNo, AnswerNo))
                        Else
                            QuestionPage(questionNo).PanelAGC11.Controls.Add(AGCCheckBox(questionNo, SubQNo, AnswerNo))
                        End If
                    Next AnswerNo

                Case 12
                    QuestionPage(questionNo).PanelAGC12.BackColor = BackColor2
                    QuestionPage(questionNo).PanelAGC12.Visible = True
                    QuestionPage(questionNo).PanelAGC12.Controls.Add(SubQText(questionNo, SubQNo))
                    For AnswerNo = 1 To Question(questionNo).NumberOfColumn
                        If Question(questionNo).NumberOfResponses = 1 Then
                            QuestionPage(questionNo).PanelAGC12.Controls.Add(AGCRadioBtn(questionNo, SubQNo, AnswerNo))
                        Else
                            QuestionPage(questionNo).PanelAGC12.Controls.Add(AGCCheckBox(questionNo, SubQNo, AnswerNo))
                        End If
                    Next AnswerNo

                Case 13
                    QuestionPage(questionNo).PanelAGC13.BackColor = BackColor1
                    QuestionPage(questionNo).PanelAGC13.Visible = True
                    QuestionPage(questionNo).PanelAGC13.Controls.Add(SubQText(questionNo, SubQNo))
                    For AnswerNo = 1 To Question(questionNo).NumberOfColumn
                        If Question(questionNo).NumberOfResponses = 1 Then
                            QuestionPage(questionNo).PanelAGC13.Controls.Add(AGCRadioBtn(questionNo, SubQNo, AnswerNo))
                        Else
                            QuestionPage(questionNo).PanelAGC13.Controls.Add(AGCCheckBox(questionNo, SubQNo, AnswerNo))
                        End If
                    Next AnswerNo

                Case 14
                    QuestionPage(questionNo).PanelAGC14.BackColor = BackColor2
                    QuestionPage(questionNo).PanelAGC14.Visible = True
                    QuestionPage(questionNo).PanelAGC14.Controls.Add(SubQText(questionNo, SubQNo))
                    For AnswerNo = 1 To Question(questionNo).NumberOfColumn
                        If Question(questionNo).NumberOfResponses = 1 Then
                            QuestionPage(questionNo).PanelAGC14.Controls.Add(AGCRadioBtn(questionNo, SubQNo, AnswerNo))
                        Else
                            QuestionPage(questionNo).PanelAGC14.Controls.Add(AGCCheckBox(questionNo, SubQNo, AnswerNo))
                        End If
                    Next AnswerNo
                Case 15
                    QuestionPage(questionNo).PanelAGC15.BackColor = BackColor1
                    QuestionPage(questionNo).PanelAGC15.Visible = True
                    QuestionPage(questionNo).PanelAGC15.Controls.Add(SubQText(questionNo, SubQNo))
                    For AnswerNo = 1 To Question(questionNo).NumberOfColumn
                        If Question(questionNo).NumberOfResponses = 1 Then
                            QuestionPage(questionNo).PanelAGC15.Controls.Add(AGCRadioBtn(questionNo, SubQNo, AnswerNo))
                        Else
                            QuestionPage(questionNo).PanelAGC15.Controls.Add(AGCCheckBox(questionNo, SubQNo, AnswerNo))
                        End If
                    Next AnswerNo
            End Select
        Next SubQNo
    End Sub
    ''' <summary>
    ''' Sizes and places the grid controls made by Step1 within a width of ScreenWidth + 6. If the
    ''' widest column text times the column count, plus the longest row label, fits in that width,
    ''' row labels keep their natural width; otherwise they are cut to 70 and the rows grow to hold
    ''' wrapped text. Column labels sit side by side after the row-label area, aligned on their
    ''' bottoms. Row panels stack below the column label with the longest text, and PanelHeight ends
    ''' at the bottom of the last row.
    ''' </summary>
    Public Sub PaintFormCase3Step2(ByVal questionNo As Integer, ByVal queBottom As Integer, ByVal longestSubQAGLenS As Integer, ByVal colAGHeightS() As Integer, ByVal colAGHeightS70() As Integer, ByVal ScreenWidth As Integer, ByVal longestColumnLenS As Integer)

        Dim colAGHeight(Question(questionNo).NumberOfColumn) As Integer
        Dim SubQNo As Integer
        Dim AnswerNo As Integer
        Dim HeadingCreated As Integer = 0
        Dim longestColumn As Integer
        Dim SubAnswer As String
        Dim subQAGHeight(Question(questionNo).NumberOfSubQuestions) As Integer
        Dim ColumnWidth As Integer
        Dim LabelWidth As Integer
        Dim LongestRowStr As String

        Dim i As Integer
        Dim j As Integer
        Dim SubQFirstRow As Integer

        Dim longestSubQA As Integer
        Dim SubQAtRow As Integer
        Dim LenSubHead As Integer
        Dim LenSubNoHead As Integer

        ' Finds the column with the most text; on a tie, the first one wins. The height of its
        ' label sets where the rows begin.
        longestColumn = 1
        For i = 2 To Question(questionNo).NumberOfColumn
            If Len(Column(longestColumn).ColumnText) < Len(Column(i).ColumnText) Then longestColumn = i
        Next i

        ' The / operator gives a Double, which is rounded when assigned to the Integer. Example:
        ' ScreenWidth 235, a longest label of 61 and 4 columns give (241 - 61) / 4 = 45.
        ColumnWidth = (ScreenWidth + 6 - longestSubQAGLenS) / Question(ShowNo(ShowNoIndex)).NumberOfColumn
        i = longestColumnLenS * Question(questionNo).NumberOfColumn

        ' Example: 4 columns with a longest width of 40 need 160; with a 61-wide label that makes
        ' 221, which fits in 241, so labels stay 61 wide and every row is Font7Height tall.
        If i + longestSubQAGLenS <= ScreenWidth + 6 Then
            LabelWidth = longestSubQAGLenS
            For j = 1 To Question(ShowNo(ShowNoIndex)).NumberOfSubQuestions
                subQAGHeight(j) = Font7Height
            Next j

            For SubQNo = 1 To Question(ShowNo(ShowNoIndex)).NumberOfColumn
                colAGHeight(SubQNo) = colAGHeightS(SubQNo)
            Next SubQNo
        Else
            ' Falling back to a 70-wide label column leaves each of n columns (241 - 70) / n
            ' pixels.
            LabelWidth = 70

            For j = 1 To Question(ShowNo(ShowNoIndex)).NumberOfSubQuestions
                If longestSubQAGLenS > 70 Then
                    ' Estimates the wrapped lines as the text length scaled from a 240-wide line
                    ' to 70, divided by Font7PerLine characters per line, rounded up. Example: 30
                    ' characters with Font7PerLine 48 give 30 * 240 / 70 / 48 = 2.14, so 3 lines.
                    subQAGHeight(j) = Font7Height * System.Math.Ceiling(Len(Question(ShowNo(ShowNoIndex)).SubQuestion(j).SubQuestionText) * 240 / 70 / Font7PerLine)
                Else
                    subQAGHeight(j) = Font7Height
                End If
            Next j
            ColumnWidth = (ScreenWidth + 6 - 70) / Question(ShowNo(ShowNoIndex)).NumberOfColumn

            For SubQNo = 1 To Question(ShowNo(ShowNoIndex)).NumberOfColumn
                colAGHeight(SubQNo) = colAGHeightS70(SubQNo)
            Next SubQNo
        End If

        For SubQNo = 1 To Question(ShowNo(ShowNoIndex)).NumberOfSubQuestions
            ' Rows are at least 17 high, so the 15-pixel buttons always fit inside them.
            If subQAGHeight(SubQNo) < 17 Then
                subQAGHeight(SubQNo) = 17
            End If
        Next SubQNo

        HeadingCreated = 0
        SubAnswer = Question(questionNo).Heading
        If SubAnswer <> "" Then
            HeadingCreated = 1
            'If you want heading at coulmn A too, the heading text width = longestSubQAGLen + AGC ColumnWidth + 6
            SubQText(questionNo, 0).Size = New System.Drawing.Size(ScreenWidth - LabelWidth, AFontHeight)
            SubQText(questionNo, 0).Location = New Point(LabelWidth, 0 + queBottom)
        End If

        For AnswerNo = 1 To Question(questionNo).NumberOfColumn
            ColumnLabel(AnswerNo).Size = New System.Drawing.Size(ColumnWidth, colAGHeight(AnswerNo)) 'Column heading
            If AnswerNo = 1 Then
                If HeadingCreated = 1 Then
                    ' Shorter column labels are pushed down by their height difference from the
                    ' column with the longest text, so the label bottoms line up. Example: heights
                    ' of 30 and 15 put the shorter label 15 pixels lower. Column 1 starts 8 pixels
                    ' inside the row-label area, and each later column starts at the previous
                    ' label's Right.
                    ColumnLabel(AnswerNo).Location = New Point(LabelWidth - 8, SubQText(questionNo, 0).Bottom + (colAGHeight(longestColumn) - colAGHeight(AnswerNo)))
                Else
                    ColumnLabel(AnswerNo).Location = New Point(LabelWidth - 8, queBottom + (colAGHeight(longestColumn) - colAGHeight(AnswerNo)))
                End If
            Else
                If HeadingCreated = 1 Then
                    ColumnLabel(AnswerNo).Location = New Point(ColumnLabel(AnswerNo - 1).Right, SubQText(questionNo, 0).Bottom + (colAGHeight(longestColumn) - colAGHeight(AnswerNo)))
                Else
                    ColumnLabel(AnswerNo).Location = New Point(ColumnLabel(AnswerNo - 1).Right, queBottom + (colAGHeight(longestColumn) - colAGHeight(AnswerNo)))
                End If
            End If

            LongestRowStr = ""
            SubQFirstRow = ColumnLabel(AnswerNo).Bottom 'Initialize first row bottom
            QuestionPage(questionNo).Refresh()
            ' Column and row labels use FindFont(7) whatever the answer font size is, matching the
            ' Font7Height and Font7PerLine values the sizes were computed from.
            ColumnLabel(AnswerNo).Font = FindFont(7)
            ColumnLabel(AnswerNo).Text = Column(AnswerNo).ColumnText
            QuestionPage(questionNo).Controls.Add(ColumnLabel(AnswerNo))
            QuestionPage(questionNo).Panel.Controls.Add(ColumnLabel(AnswerNo))
            ColumnLabel(AnswerNo).Visible = True
        Next AnswerNo

        For SubQNo = 1 To Question(questionNo).NumberOfSubQuestions
            SubQText(questionNo, SubQNo).Font = FindFont(7)
            If SubQText(questionNo, SubQNo).Text <> "" Then SubQText(questionNo, SubQNo).Text = SubQText(questionNo, SubQNo).Text.Trim
            SubQText(questionNo, SubQNo).Size = New System.Drawing.Size(LabelWidth, subQAGHeight(SubQNo))
            ' This position is inside the row panel, 3 pixels below its top.
            SubQText(questionNo, SubQNo).Location = New Point(0, 3)
        Next SubQNo

        For SubQNo = 1 To Question(questionNo).NumberOfSubQuestions
            For AnswerNo = 1 To Question(questionNo).NumberOfColumn
                If Question(questionNo).NumberOfResponses = 1 Then
                    AGCRadioBtn(questionNo, SubQNo, AnswerNo).Size = New System.Drawing.Size(15, 15)
                    ' Cells are centred under their column label: x = label X + (label width - 15)
                    ' / 2, and y is the row's spare height halved and rounded up. Example: label X
                    ' 53, width 45 and a row 17 high give (68, 1). Row panels start at x 0, so the
                    ' label X values line up with the cell X values inside them.
                    AGCRadioBtn(questionNo, SubQNo, AnswerNo).Location = New Point(ColumnLabel(AnswerNo).Location.X + CInt((ColumnLabel(AnswerNo).Width - 15) / 2), CInt(System.Math.Ceiling((SubQText(questionNo, SubQNo).Height - 15) / 2)))
                Else
                    AGCCheckBox(questionNo, SubQNo, AnswerNo).Size = New System.Drawing.Size(15, 15)
                    AGCCheckBox(questionNo, SubQNo, AnswerNo).Location = New Point(ColumnLabel(AnswerNo).Location.X + CInt((ColumnLabel(AnswerNo).Width - 15) / 2), CInt(System.Math.Ceiling((SubQText(questionNo, SubQNo).Height - 15) / 2)))
                End If
            Next AnswerNo

            Select Case SubQNo
                Case 1
                    ' Row panels are 240 wide and as tall as their row label. The first starts at
                    ' the bottom of the column label with the longest text, each later one at the
                    ' previous row's bottom, and PanelHeight follows the last row.
                    QuestionPage(questionNo).PanelAGC1.Size = New System.Drawing.Size(240, SubQText(questionNo, SubQNo).Height)
                    QuestionPage(questionNo).PanelAGC1.Location = New Point(0, ColumnLabel(longestColumn).Bottom)
                    PanelHeight = QuestionPage(questionNo).PanelAGC1.Location.Y + QuestionPage(questionNo).PanelAGC1.Height
                Case 2
                    QuestionPage(questionNo).PanelAGC2.Size = New System.Drawing.Size(240, SubQText(questionNo, SubQNo).Height)
                    QuestionPage(questionNo).PanelAGC2.Location = New Point(0, QuestionPage(questionNo).PanelAGC1.Height + QuestionPage(questionNo).PanelAGC1.Location.Y)
                    PanelHeight = QuestionPage(questionNo).PanelAGC2.Location.Y + QuestionPage(questionNo).PanelAGC2.Height
                Case 3
                    QuestionPage(questionNo).PanelAGC3.Size = New System.Drawing.Size(240, SubQText(questionNo, SubQNo).Height)
                    QuestionPage(questionNo).PanelAGC3.Location = New Point(0, QuestionPage(questionNo).PanelAGC2.Height + QuestionPage(questionNo).PanelAGC2.Location.Y)
                    PanelHeight = QuestionPage(questionNo).PanelAGC3.Location.Y + QuestionPage(questionNo).PanelAGC3.Height

                Case 4
                    QuestionPage(questionNo).PanelAGC4.Size = New System.Drawing.Size(240, SubQText(questionNo, SubQNo).Height)
                    QuestionPage(questionNo).PanelAGC4.Location = New Point(0, QuestionPage(questionNo).PanelAGC3.Height + QuestionPage(questionNo).PanelAGC3.Location.Y)
                    PanelHeight = QuestionPage(questionNo).PanelAGC4.Location.Y + QuestionPage(questionNo).PanelAGC4.Height
                Case 5
                    QuestionPage(questionNo).PanelAGC5.Size = New System.Drawing.Size(240, SubQText(questionNo, SubQNo).Height)
                    QuestionPage(questionNo).PanelAGC5.Location = New Point(0, QuestionPage(questionNo).PanelAGC4.Height + QuestionPage(questionNo).PanelAGC4.Location.Y)
                    PanelHeight = QuestionPage(questionNo).PanelAGC5.Location.Y + QuestionPage(questionNo).PanelAGC5.Height
                Case 6
                    QuestionPage(questionNo).PanelAGC6.Size = New System.Drawing.Size(240, SubQText(questionNo, SubQNo).Height)
                    QuestionPage(questionNo).PanelAGC6.Location = New Point(0, QuestionPage(questionNo).PanelAGC5.Height + QuestionPage(questionNo).PanelAGC5.Location.Y)
                    PanelHeight = QuestionPage(questionNo).PanelAGC6.Location.Y + QuestionPage(questionNo).PanelAGC6.Height
                Case 7
                    QuestionPage(questionNo).PanelAGC7.Size = New System.Drawing.Size(240, SubQText(questionNo, SubQNo).Height)
                    QuestionPage(questionNo).PanelAGC7.Location = New Point(0, QuestionPage(questionNo).PanelAGC6.Height + QuestionPage(questionNo).PanelAGC6.Location.Y)
                    PanelHeight = QuestionPage(questionNo).PanelAGC7.Location.Y + QuestionPage(questionNo).PanelAGC7.Height
                Case 8
                    QuestionPage(questionNo).PanelAGC8.Size = New System.Drawing.Size(240, SubQText(questionNo, SubQNo).Height)
                    QuestionPage(questionNo).PanelAGC8.Location = New Point(0, QuestionPage(questionNo).PanelAGC7.Height + QuestionPage(questionNo).PanelAGC7.Location.Y)
                    PanelHeight = QuestionPage(questionNo).PanelAGC8.Location.Y + QuestionPage(questionNo).PanelAGC8.Height
                Case 9
                    QuestionPage(questionNo).PanelAGC9.Size = New System.Drawing.Size(240, SubQText(questionNo, SubQNo).Height)
                    QuestionPage(questionNo).PanelAGC9.Location = New Point(0, QuestionPage(questionNo).PanelAGC8.Height + QuestionPage(questionNo).PanelAGC8.Location.Y)
                    PanelHeight = QuestionPage(questionNo).PanelAGC9.Location.Y + QuestionPage(questionNo).PanelAGC9.Height
                Case 10
                    QuestionPage(questionNo).PanelAGC10.Size = New System.Drawing.Size(240, SubQText(questionNo, SubQNo).Height)
                    QuestionPage(questionNo).PanelAGC10.Location = New Point(0, QuestionPage(questionNo).PanelAGC9.Height + QuestionPage(questionNo).PanelAGC9.Location.Y)
                    PanelHeight = QuestionPage(questionNo).PanelAGC10.Location.Y + QuestionPage(questionNo).PanelAGC10.Height
                Case 11
                    QuestionPage(questionNo).PanelAGC11.Size = New System.Drawing.Size(240, SubQText(questionNo, SubQNo).Height)
                    QuestionPage(questionNo).PanelAGC11.Location = New Point(0, QuestionPage(questionNo).PanelAGC10.Height + QuestionPage(questionNo).PanelAGC10.Location.Y)
                    PanelHeight = QuestionPage(questionNo).PanelAGC11.Location.Y + QuestionPage(questionNo).PanelAGC11.Height
                Case 12
                    QuestionPage(questionNo).PanelAGC12.Size = New System.Drawing.Size(240, SubQText(questionNo, SubQNo).Height)
                    QuestionPage(questionNo).PanelAGC12.Location = New Point(0, QuestionPage(questionNo).PanelAGC11.Height + QuestionPage(questionNo).PanelAGC11.Location.Y)
                    PanelHeight = QuestionPage(questionNo).PanelAGC12.Location.Y + QuestionPage(questionNo).PanelAGC12.Height
                Case 13
                    QuestionPage(questionNo).PanelAGC13.Size = New System.Drawing.Size(240, SubQText(questionNo, SubQNo).Height)
                    QuestionPage(questionNo).PanelAGC13.Location = New Point(0, QuestionPage(questionNo).PanelAGC12.Height + QuestionPage(questionNo).PanelAGC12.Location.Y)
                    PanelHeight = QuestionPage(questionNo).PanelAGC13.Location.Y + QuestionPage(questionNo).PanelAGC13.Height
                Case 14
                    QuestionPage(questionNo).PanelAGC14.Size = New System.Drawing.Size(240, SubQText(questionNo, SubQNo).Height)
                    QuestionPage(questionNo).PanelAGC14.Location = New Point(0, QuestionPage(questionNo).PanelAGC13.Height + QuestionPage(questionNo).PanelAGC13.Location.Y)
                    PanelHeight = QuestionPage(questionNo).PanelAGC14.Location.Y + QuestionPage(questionNo).PanelAGC14.Height
                Case 15
                    QuestionPage(questionNo).PanelAGC15.Size = New System.Drawing.Size(240, SubQText(questionNo, SubQNo).Height)
                    QuestionPage(questionNo).PanelAGC15.Location = New Point(0, QuestionPage(questionNo).PanelAGC14.Height + QuestionPage(questionNo).PanelAGC14.Location.Y)
                    PanelHeight = QuestionPage(questionNo).PanelAGC15.Location.Y + QuestionPage(questionNo).PanelAGC15.Height
            End Select
            LongestRowStr = ""
        Next SubQNo
    End Sub
    ''' <summary>
    ''' Builds the typed-entry boxes of a question. With no sub-questions it makes a single TextBox;
    ''' otherwise it makes one right-aligned label and one TextBox per sub-question, stacked. Box
    ''' width is estimated from NumberOfDigits and ACharPerLine, at least 20, and MaxLength is
    ''' NumberOfDigits. A CalResult other than -9999.99 is written into the box as text. PanelHeight
    ''' ends at the bottom of the last box or label placed.
    ''' </summary>
    Public Sub PaintFormCase5(ByVal questionNo As Integer, ByVal queBottom As Integer)
        Dim SubAnswer As String
        Dim i As Integer
        Dim longestSubQuestion As Integer
        Dim SubQTextWidth As Double
        Dim AnswerTextWidth As Double
        Dim answerlen As Integer
        Dim LongestSubQAnswerLen As Integer

        If Question(questionNo).NumberOfSubQuestions = 0 Then
            ' The width scales the 240-pixel line by the share of a line the digits take, counting
            ' one character fewer per five digits, times 1.52. Example: 10 digits with
            ' ACharPerLine 40 give 240 * (8 / 40) * 1.52 = 72.96, which becomes 73 when set as
            ' Width.
            AnswerTextWidth = 240 * ((Question(questionNo).NumberOfDigits - Math.Floor(Question(questionNo).NumberOfDigits / 5)) / (ACharPerLine)) * 1.52
            If AnswerTextWidth < 20 Then
                AnswerTextWidth = 20
            End If
            AnswerText(questionNo) = New TextBox

            AnswerText(questionNo).Width = AnswerTextWidth
            AnswerText(questionNo).MaxLength = Question(questionNo).NumberOfDigits
            AnswerText(questionNo).Multiline = True
            AnswerText(questionNo).Location = New Point(1, 0 + queBottom)
            ' Height is 20 for fonts under 18, and the font height plus 2 otherwise.
            If AFontHeight < 18 Then
                AnswerText(questionNo).Height = 20
            Else
                AnswerText(questionNo).Height = AFontHeight + 2
            End If
            ' SubQuestion(1) must exist even with no sub-questions, because its text decides the
            ' label. No text leaves the box at Left 1 with no label, the text "0" puts the box at
            ' Left 2 with no label, and any other text gets a label in front of the box.
            If Question(questionNo).SubQuestion(1).SubQuestionText Is Nothing Then
            ElseIf Question(questionNo).SubQuestion(1).SubQuestionText.Trim = "0" Then
                AnswerText(questionNo).Left = 2
            Else
                SubQText(questionNo, 1) = New Label
                QuestionPage(questionNo).Controls.Add(SubQText(questionNo, 1))
                QuestionPage(questionNo).Panel.Controls.Add(SubQText(questionNo, 1))
                SubQText(questionNo, 1).Text = Question(questionNo).SubQuestion(1).SubQuestionText.Trim

                SubAnswer = SubQText(questionNo, 1).Text
                If SubAnswer <> "" Then
                    SubQText(questionNo, 1).Text = SubAnswer.Trim
                Else
                    MessageBox.Show("Problem when reading XML file")
                End If

                ' Label width estimates the text width at 225 / ACharPerLine pixels per character,
                ' capped so that the label plus the box fit in 225.
                SubQTextWidth = ((225 / ACharPerLine) * SubQText(questionNo, 1).Text.Length)

                If SubQTextWidth + AnswerTextWidth > 225 Then
                    SubQTextWidth = 225 - AnswerTextWidth
                End If
                SubQText(questionNo, 1).Width = SubQTextWidth
                ' Lines needed = estimated text width / label width, rounded up. Example: 60
                ' characters with ACharPerLine 40 and a 72.96 box give a width of 337.5, capped to
                ' 152.04, so Ceiling(337.5 / 152.04) = 3 lines of AFontHeight.
                SubQText(questionNo, 1).Height = AFontHeight * System.Math.Ceiling(225 / ACharPerLine * (SubAnswer.Trim.Length) / SubQTextWidth)

                SubQText(questionNo, 1).TextAlign = ContentAlignment.TopRight
                SubQText(questionNo, 1).Font = FindFont(FileInfo.AnswerSize)
                SubQText(questionNo, 1).Location = New Point(2, 0 + queBottom)
                ' The box starts 5 pixels to the right of the label.
                AnswerText(questionNo).Left = SubQText(questionNo, 1).Right + 5
                SubQText(questionNo, 1).Visible = True
            End If
            ' Top is set after Location, so the box sits 2 pixels below queBottom while a label
            ' sits at queBottom.
            AnswerText(questionNo).Top = 2 + queBottom
            QuestionPage(questionNo).Controls.Add(AnswerText(questionNo))
            QuestionPage(questionNo).Panel.Controls.Add(AnswerText(questionNo))
            PanelHeight = AnswerText(questionNo).Height + AnswerText(questionNo).Location.Y
            ' -9999.99 marks "no calculated result". Otherwise the result is shown here, and
            ' PaintForm does not overwrite it with stored text.
            If Question(questionNo).CalResult <> -9999.99 Then
                AnswerText(questionNo).Text = CType(Question(questionNo).CalResult, String)
            End If

            AnswerText(questionNo).Font = FindFont(FileInfo.AnswerSize)
            AnswerText(questionNo).Visible = True
        Else
            'Find out the longest SubQ text (not answer) and their longest row's hight using
            For i = 1 To Question(questionNo).NumberOfSubQuestions
                SubAnswer = Question(questionNo).SubQuestion(i).SubQuestionText.Trim
                If Len(Question(questionNo).SubQuestion(i).SubQuestionText) > longestSubQuestion Then
                    longestSubQuestion = Len(Question(questionNo).SubQuestion(i).SubQuestionText)
                End If
            Next i

            'Calculate the textbox width
            AnswerTextWidth = 240 * ((Question(questionNo).NumberOfDigits - Math.Floor(Question(questionNo).NumberOfDigits / 5)) / (ACharPerLine)) * 1.52
            If AnswerTextWidth < 20 Then
                AnswerTextWidth = 20
            End If

            ' All labels share one width, taken from the longest estimated text and capped at 225
            ' minus the box width, so the boxes form one aligned column.
            For i = 1 To Question(questionNo).NumberOfSubQuestions
                If LongestSubQAnswerLen < System.Math.Ceiling(225 / ACharPerLine * (Question(questionNo).SubQuestion(i).SubQuestionText.Trim.Length)) Then
                    ' Example: 12 characters with ACharPerLine 40 estimate Ceiling(67.5) = 68
                    ' pixels.
                    LongestSubQAnswerLen = System.Math.Ceiling(225 / ACharPerLine * (Question(questionNo).SubQuestion(i).SubQuestionText.Trim.Length))
                End If
            Next i
            SubQTextWidth = LongestSubQAnswerLen
            If SubQTextWidth + AnswerTextWidth > 225 Then
                SubQTextWidth = 225 - AnswerTextWidth
            End If
            For i = 1 To Question(questionNo).NumberOfSubQuestions
                SubQText(questionNo, i) = New Label
                QuestionPage(questionNo).Controls.Add(SubQText(questionNo, i))
                QuestionPage(questionNo).Panel.Controls.Add(SubQText(questionNo, i))
                SubAnswer = Question(questionNo).SubQuestion(i).SubQuestionText
                If SubAnswer <> "" Then
                    SubQText(questionNo, i).Text = SubAnswer.Trim
                Else
                    MessageBox.Show("Problem when reading XML file")
                End If
                SubQText(questionNo, i).Width = SubQTextWidth
                SubQText(questionNo, i).Height = AFontHeight * System.Math.Ceiling(225 / ACharPerLine * (SubAnswer.Trim.Length) / SubQTextWidth)

                SubQText(questionNo, i).TextAlign = ContentAlignment.TopRight
                If i = 1 Then
                    SubQText(questionNo, i).Location = New Point(1, 0 + queBottom)
                Else
                    ' Each later label starts 4 pixels below the previous label's bottom, and its
                    ' box takes the same Y.
                    SubQText(questionNo, i).Location = New Point(1, SubQText(questionNo, i - 1).Location.Y + SubQText(questionNo, i - 1).Height + 4)
                End If

                PanelHeight = SubQText(questionNo, i).Location.Y + SubQText(questionNo, i).Height
                SubQText(questionNo, i).Font = FindFont(FileInfo.AnswerSize)
                SubQText(questionNo, i).Visible = True
            Next i

            For i = 1 To Question(questionNo).NumberOfSubQuestions
                SubQAnswerText(questionNo, i) = New TextBox
                SubQAnswerText(questionNo, i).Multiline = True
                SubQAnswerText(questionNo, i).Width = AnswerTextWidth

                If AFontHeight < 18 Then
                    SubQAnswerText(questionNo, i).Height = 20
                Else
                    SubQAnswerText(questionNo, i).Height = AFontHeight + 2
                End If
                SubQAnswerText(questionNo, i).MaxLength = Question(questionNo).NumberOfDigits
                SubQAnswerText(questionNo, i).Location = New Point(SubQText(questionNo, i).Right + 5, SubQText(questionNo, i).Location.Y)
                QuestionPage(questionNo).Controls.Add(SubQAnswerText(questionNo, i))
                QuestionPage(questionNo).Panel.Controls.Add(SubQAnswerText(questionNo, i))

                ' A calculated result is written into the first sub-question's box, on every pass
                ' of this loop.
                If Question(questionNo).CalResult <> -9999.99 Then
                    SubAnswer = (CType(Question(questionNo).CalResult, String))
                    SubQAnswerText(questionNo, 1).Text = SubAnswer
                End If
                SubQAnswerText(questionNo, i).Font = FindFont(FileInfo.AnswerSize)
                SubQAnswerText(questionNo, i).Visible = True
            Next i

        End If
    End Sub
    ''' <summary>
    ''' Builds one free-text box for the question at queBottom + 2 and leaves its bottom in
    ''' PanelHeight. dbl is the number of lines beyond the first that NumberOfDigits characters need
    ''' at ACharPerLine per line. A one-line box is sized to its text; longer ones take the full 236
    ''' width and grow in height, capped at 100.
    ''' </summary>
    Public Sub PaintFormCase7(ByVal questionNo As Integer, ByVal queBottom As Integer)
        AnswerText(questionNo) = New TextBox
        AnswerText(questionNo).Multiline = True
        AnswerText(questionNo).MaxLength = Question(questionNo).NumberOfDigits
        ' Example: 100 characters at 40 per line need Ceiling(2.5) = 3 lines, so dbl = 2; 30
        ' characters give dbl = 0.
        Dim dbl As Integer = CType((Math.Ceiling(Question(questionNo).NumberOfDigits / ACharPerLine) - 1), Integer)
        If dbl = 0 Then
            ' Example: 10 characters at 40 per line give 240 * 0.25 * 1.2 = 72, which is then kept
            ' between 20 and 236.
            AnswerText(questionNo).Width = 240 * (Question(questionNo).NumberOfDigits / ACharPerLine) * 1.2
            If AnswerText(questionNo).Width < 20 Then
                AnswerText(questionNo).Width = 20
            ElseIf AnswerText(questionNo).Width > 236 Then
                AnswerText(questionNo).Width = 236
            End If
        Else
            AnswerText(questionNo).Width = 236
        End If

        ' Thai text gets 2 extra pixels per line, and 20 rather than 18 for a small one-line box.
        ' Example: AFontHeight 20 with dbl 2 gives 66 for Thai and 60 otherwise.
        If FileInfo.Language = "Thai" Then
            If AFontHeight < 18 And dbl = 0 Then
                AnswerText(questionNo).Height = 20
            Else
                AnswerText(questionNo).Height = (AFontHeight + 2) * (dbl + 1)
            End If
        Else
            If AFontHeight < 18 And dbl = 0 Then
                AnswerText(questionNo).Height = 18
            Else
                AnswerText(questionNo).Height = AFontHeight * (dbl + 1)
            End If
        End If
        ' Tall boxes stop at 100 pixels; MaxLength still allows all NumberOfDigits characters.
        If AnswerText(questionNo).Height > 100 Then
            AnswerText(questionNo).Height = 100
        End If

        AnswerText(questionNo).Location = New Point(2, 2 + queBottom)

        QuestionPage(questionNo).Controls.Add(AnswerText(questionNo))
        QuestionPage(questionNo).Panel.Controls.Add(AnswerText(questionNo))

        If Question(questionNo).CalResult <> -9999.99 Then
            AnswerText(questionNo).Text = CType(Question(ShowNo(ShowNoIndex)).CalResult, String)
        End If
        ' PanelHeight is the bottom of the box: queBottom + 2 + its height.
        PanelHeight = AnswerText(questionNo).Height + AnswerText(questionNo).Location.Y
        AnswerText(questionNo).Font = FindFont(FileInfo.AnswerSize)

        AnswerText(questionNo).Visible = True
    End Sub
End Module
