' Shows one survey question page and reacts to input on it. The page is laid out once, on the
' first paint. When question 1 is shown with DataNo = 0, that step also measures the shared font
' metrics. It then sizes the question label, works out grid cell sizes for kind 3, calls
' PaintForm, and attaches input handlers that depend on the question kind. The handlers record the
' start time on the first interaction, check numeric entries, keep a running total, and call
' FindNext to move on when FileInfo.AutoNext is set. Menu handlers move forward or back, clear
' answers, finish, abandon or save, and open help. All state is shared module data indexed by the
' current question, ShowNo(ShowNoIndex).
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.XML
Imports Microsoft.WindowsCE.Forms

''' <summary>
''' Form that hosts the question page currently selected by ShowNo(ShowNoIndex); every handler reads
''' that same index, so changing ShowNoIndex retargets all of them.
''' </summary>
Public Class FormQuesDisplay

    ''' <summary>
    ''' Platform call into coredll.dll that starts another process; the help menu handlers use it to
    ''' open the help viewer with a page anchor.
    ''' </summary>
    <DllImport("coredll.dll", EntryPoint:="CreateProcess")> _
    Protected Shared Function CreateProcess(ByVal imageName As String, ByVal cmdLine As String, ByVal lpProcessAttributes As IntPtr, ByVal lpThreadAttribues As IntPtr, ByVal boolInheritHandles As Integer, ByVal dwCreationFlags As Integer, ByVal lpEnviroment As IntPtr, ByVal lpCurrentDir As IntPtr, ByVal si() As Byte, ByVal pi As ProcessInfo) As Integer
    End Function

    Public Sub New()
        MyBase.new()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
    End Sub

    ''' <summary>
    ''' Set on the first OnPaint and never cleared here, so the layout and handler attachment in
    ''' OnPaint happen once per form instance.
    ''' </summary>
    Private LaidOut As Boolean

    Private Sub FormQuesDisplay_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
    ''' <summary>
    ''' Layout runs on the first paint: the question label, the grid sizes for kind 3 questions, and the
    ''' input handlers.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' The page is laid out once; the controls it adds draw themselves after that.
        If LaidOut Then Exit Sub
        ' Set before any work inside the Try, so a failure during layout is reported once and the
        ' next paint does not retry it.
        LaidOut = True
        Dim ACellLeft(), ACell() As Integer
        Dim LabelWidth, MeansLeft, ColumnLine, TopAnswer As Integer
        Dim Meanwidth, i, j, a2, Shift, a, Number As Integer
        Dim Temp, FontName As String
        Dim FontSize As System.Drawing.Font
        Try
            ' Font metrics are measured only on question 1 with DataNo = 0; later pages reuse
            ' QFontHeight, Font7Height, AFontHeight, ACharPerLine and Font7PerLine as they were
            ' set here.
            If ShowNo(ShowNoIndex) = 1 And DataNo = 0 Then
                Temp = "Test Font Height"
                FontSize = FindFont(FileInfo.QuestionSize)
                ' Font Size of Question
                QFontHeight = Math.Ceiling(e.Graphics.MeasureString(Temp, FontSize).Height)
                '(Font time and Height) At least, we want to use 7 points font'
                If FileInfo.Language = "Thai" Then
                    ' The 7-point font is chosen from FileInfo.Language: "Thai" and "European" or
                    ' empty map to fixed fonts, and any other value is trimmed and used directly
                    ' as the font family name.
                    FontSize = New Font("Mod SSS", 7, FontStyle.Regular)
                ElseIf FileInfo.Language = "European" Or FileInfo.Language = "" Then
                    FontSize = New Font("Tahoma", 7, FontStyle.Regular)
                Else
                    FontName = FileInfo.Language.Trim
                    FontSize = New Font(FontName, 7, FontStyle.Regular)
                End If

                ' Measures the height of the sample text in the 7-point font; kind 3 grid cells
                ' later use this as their line height.
                Font7Height = Math.Ceiling(e.Graphics.MeasureString(Temp, FontSize).Height)
                'Answer Font Size'
                FontSize = FindFont(FileInfo.AnswerSize)
                AFontHeight = Math.Ceiling(e.Graphics.MeasureString(Temp, FontSize).Height)
                'Answer can have a maximun character per a line'
                Temp = "Wba"
                ' The average character width is the ceiling of the "Wba" width divided by 3, and
                ' 225 is divided by it. For example, a width of 20.4 becomes 21, giving 7 per
                ' character, and 225 / 7 is about 32 characters per line.
                ACharPerLine = 225 / (Math.Ceiling(e.Graphics.MeasureString(Temp, FontSize).Width) / 3)
                'Question can have  a maximum character per a line at (7 Font size)?'
                '(Font time and Width) At least, we want to use 7 points font'
                If FileInfo.Language = "Thai" Then
                    FontSize = New Font("Mod SSS", 7, FontStyle.Regular)
                ElseIf FileInfo.Language = "European" Or FileInfo.Language = "" Then
                    FontSize = New Font("Tahoma", 7, FontStyle.Regular)
                Else
                    FontName = FileInfo.Language.Trim
                    FontSize = New Font(FontName, 7, FontStyle.Regular)
                End If

                ' Same formula as ACharPerLine, applied to the 7-point font. Temp still holds
                ' "Wba" from above.
                Font7PerLine = 225 / (Math.Ceiling(e.Graphics.MeasureString(Temp, FontSize).Width) / 3)
            End If
            LabelWidth = 223
            Temp = Question(ShowNo(ShowNoIndex)).QuestionText.Trim
            If Temp <> "" Then
                If FileInfo.NoQNumbers Then ' Insert the number at the beginning of every question
                    ' When FileInfo.NoQNumbers is True, the question ID is put in front of the
                    ' text. For example, ID 4 and "Age?" give "4: Age?".
                    Temp = Question(ShowNo(ShowNoIndex)).ID.ToString.Trim + ": " + Temp
                End If
            Else
                ' Empty question text only triggers a message box. Layout continues with an empty
                ' label.
                MessageBox.Show("Problem when reading XML file")
            End If
            FontSize = FindFont(FileInfo.QuestionSize)
            QuestionPage(ShowNo(ShowNoIndex)).QuestionLabel.Font = FontSize
            ' The label height is recomputed when none is cached, when the page has never been
            ' shown, or when QuestionChanged differs from -9999.99. Otherwise the cached height is
            ' kept. For example, a QFontHeight of 14 and a CalLine result of 3 give 42.
            If QuestionlblHeight(ShowNo(ShowNoIndex)) = 0 Or ShowFlag(ShowNo(ShowNoIndex)) = PageStatus.Never Or Question(ShowNo(ShowNoIndex)).QuestionChanged <> -9999.99 Then
                QuestionlblHeight(ShowNo(ShowNoIndex)) = QFontHeight * CalLine(Temp, FontSize, LabelWidth, e)
            End If
            QuestionPage(ShowNo(ShowNoIndex)).QuestionLabel.Width = LabelWidth
            QuestionPage(ShowNo(ShowNoIndex)).QuestionLabel.Height = QuestionlblHeight(ShowNo(ShowNoIndex))
            QuestionPage(ShowNo(ShowNoIndex)).QuestionLabel.Left = 2
            QuestionPage(ShowNo(ShowNoIndex)).QuestionLabel.Top = 0
            QuestionPage(ShowNo(ShowNoIndex)).QuestionLabel.Text = Temp
            QuestionPage(ShowNo(ShowNoIndex)).QuestionLabel.Visible = True

            ' Both arrays get NumberOfColumn + 1 slots so that the 1-based column index j can be
            ' used directly; slot 0 is never filled.
            ReDim ACellLeft(Question(ShowNo(ShowNoIndex)).NumberOfColumn)
            ReDim ACell(Question(ShowNo(ShowNoIndex)).NumberOfColumn)
            ColumnLine = 1
            MeansLeft = 0
            If Question(ShowNo(ShowNoIndex)).Kind = 3 Then
                FontSize = FindFont(FileInfo.AnswerSize)
                ' Grid text is capped at 7 points. A larger answer size is replaced by
                ' FindFont(7).
                If FontSize.Size > 7 Then FontSize = FindFont(7)
                ColumnLine = 1
                Temp = Question(ShowNo(ShowNoIndex)).SubQuestion(1).SubQuestionText.Trim
                ' Meanwidth becomes the widest trimmed subquestion text plus 2. ColumnLine keeps
                ' the index of the row that set it, and ties keep the earlier row.
                Meanwidth = Math.Ceiling(e.Graphics.MeasureString(Temp, FontSize).Width) + 2
                For i = 2 To Question(ShowNo(ShowNoIndex)).NumberOfSubQuestions
                    Temp = Question(ShowNo(ShowNoIndex)).SubQuestion(i).SubQuestionText.Trim
                    a2 = Math.Ceiling(e.Graphics.MeasureString(Temp, FontSize).Width) + 2
                    If a2 > Meanwidth Then
                        ColumnLine = i
                        Meanwidth = a2
                    End If
                Next
                ' a ends as the index of the column whose trimmed header is longest. Empty headers
                ' never replace it, and ties keep the earlier column.
                a = 1
                For j = 1 To Question(ShowNo(ShowNoIndex)).NumberOfColumn
                    ' The column headers are reread for this question and trimmed in place,
                    ' overwriting whatever Column(j) held for the previous page.
                    Column(j) = ReadXMLFile.ReadColumn(QueName, ShowNo(ShowNoIndex), j)
                    Column(j).ColumnText = Column(j).ColumnText.Trim
                    If Column(j).ColumnText <> "" Then
                        If Len(Column(a).ColumnText) < Len(Column(j).ColumnText) Then a = j
                    End If
                Next
                ' The label column width is capped at 70. Narrower labels use their measured
                ' width.
                If Meanwidth > 70 Then
                    Shift = 70
                Else
                    Shift = Meanwidth
                End If
                For j = 1 To Question(ShowNo(ShowNoIndex)).NumberOfColumn
                    ' Each column gets an equal share of 229 minus the label width. For example,
                    ' Shift 70 with 3 columns gives 159 / 3 = 53, and ACell(j) is Font7Height
                    ' times the number of lines the header needs at that width.
                    TopAnswer = (229 - Shift) / Question(ShowNo(ShowNoIndex)).NumberOfColumn
                    ACell(j) = Font7Height * CalLine(Column(j).ColumnText, FontSize, TopAnswer, e)
                Next
                For j = 1 To Question(ShowNo(ShowNoIndex)).NumberOfColumn
                    ' The offsets below always use a label width of 70, whatever Meanwidth is. A
                    ' header that fits on one line gives 13, and one needing three lines gives 13
                    ' + 11 * 2 = 35.
                    Shift = 70
                    MeansLeft = (229 - Shift) / Question(ShowNo(ShowNoIndex)).NumberOfColumn
                    ACellLeft(j) = 13 + 11 * (CalLine(Column(j).ColumnText, FontSize, MeansLeft, e) - 1)
                Next
                ' After the loops, MeansLeft is reused to hold the measured width of the longest
                ' header (column a) plus 2, and that value is passed on.
                MeansLeft = Math.Ceiling(e.Graphics.MeasureString(Column(a).ColumnText, FontSize).Width) + 2
            End If

            ' Answer controls start 10 below the question label. The controls that the handlers
            ' below attach to are read from the same arrays after this call.
            PaintForm(ShowNo(ShowNoIndex), QuestionPage(ShowNo(ShowNoIndex)).QuestionLabel.Bottom + 10, Meanwidth, ACell, ACellLeft, MeansLeft)
            ' Once SurveyFinish is set, no input handlers are attached, so the page is drawn
            ' without auto-advance or numeric checks.
            If Not SurveyFinish Then
                Select Case Question(ShowNo(ShowNoIndex)).Kind
                    Case 1, 4
                        For Number = 1 To Question(ShowNo(ShowNoIndex)).NumberOfSubQuestions
                            ' NumberOfResponses = 1 selects the radio button arrays, and any other
                            ' value selects the check boxes. mnuC_Click and the click handlers
                            ' rely on the same split.
                            If Question(ShowNo(ShowNoIndex)).NumberOfResponses = 1 Then
                                AddHandler SubQRadioBtn(ShowNo(ShowNoIndex), Number).Click, AddressOf SubQRadioBtnClick
                            Else
                                AddHandler SubQCheckBox(ShowNo(ShowNoIndex), Number).Click, AddressOf SubQCheckBoxClick
                            End If
                        Next
                    Case 3
                        For Number = 1 To Question(ShowNo(ShowNoIndex)).NumberOfSubQuestions
                            For j = 1 To Question(ShowNo(ShowNoIndex)).NumberOfColumn
                                If Question(ShowNo(ShowNoIndex)).NumberOfResponses = 1 Then
                                    AddHandler AGCRadioBtn(ShowNo(ShowNoIndex), Number, j).Click, AddressOf AGCRadioBtnClick
                                Else
                                    AddHandler AGCCheckBox(ShowNo(ShowNoIndex), Number, j).Click, AddressOf AGCCheckBoxClick
                                End If
                            Next
                        Next
                    Case 5
                        If Question(ShowNo(ShowNoIndex)).NumberOfSubQuestions = 0 Then
                            ' Focus is given before the GotFocus handler is added, so this first
                            ' focus does not run AnswerTextGotFocus.
                            AnswerText(ShowNo(ShowNoIndex)).Focus()
                            AddHandler AnswerText(ShowNo(ShowNoIndex)).GotFocus, AddressOf AnswerTextGotFocus
                            AddHandler AnswerText(ShowNo(ShowNoIndex)).TextChanged, AddressOf AnswerTextChanged
                        Else
                            For j = 1 To Question(ShowNo(ShowNoIndex)).NumberOfSubQuestions
                                SubQAnswerText(ShowNo(ShowNoIndex), 1).Focus()
                                AddHandler SubQAnswerText(ShowNo(ShowNoIndex), j).GotFocus, AddressOf SubQAnswerTextGotFocus
                            Next
                            ' CInt(True) is -1 in Visual Basic, so with TotalInLast set the range
                            ' stops one short. For example, 4 subquestions give boxes 1 to 3, and
                            ' the total box, which is written in code, gets no TextChanged
                            ' handler.
                            For j = 1 To Question(ShowNo(ShowNoIndex)).NumberOfSubQuestions + CInt(Question(ShowNo(ShowNoIndex)).TotalInLast)
                                AddHandler SubQAnswerText(ShowNo(ShowNoIndex), j).TextChanged, AddressOf SubQAnswerTextChanged
                            Next
                        End If
                    ' Kind 7 is handled like a kind 5 question without subquestions, with one free
                    ' text box, but its text is not checked as a number.
                    Case 7
                        AnswerText(ShowNo(ShowNoIndex)).Focus()
                        AddHandler AnswerText(ShowNo(ShowNoIndex)).GotFocus, AddressOf AnswerTextGotFocus
                        AddHandler AnswerText(ShowNo(ShowNoIndex)).TextChanged, AddressOf AnswerTextChanged
                End Select
            End If
            QuestionPage(ShowNo(ShowNoIndex)).Refresh()
            ' Restores the default cursor once layout is done.
            Cursor.Current = Cursors.Default
        Catch ex As Exception
            ' Layout errors go through Msg; because LaidOut is already True, the page stays as far
            ' as it got.
            Msg("Error when OnPaint " + ex.Message, False, True)
        End Try
    End Sub
    ''' <summary>
    ''' This handler is only attached when NumberOfResponses is 1. Once one checked button is
    ''' counted, the counts match and FindNext(True) moves on.
    ''' </summary>
    Private Sub SubQRadioBtnClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Count, i As Integer
        Try
            ' The first interaction on any page sets timeStart, compared against the sentinel
            ' date. Later events leave it unchanged.
            If timeStart = #1/1/1900# Then timeStart = TimeOfDay
            If FileInfo.AutoNext Then
                If (Question(ShowNo(ShowNoIndex)).Kind = 1) Or (Question(ShowNo(ShowNoIndex)).Kind = 4) Then
                    Count = 0
                    For i = 1 To Question(ShowNo(ShowNoIndex)).NumberOfSubQuestions
                        If Not IsNothing(SubQRadioBtn(ShowNo(ShowNoIndex), i)) Then
                            If SubQRadioBtn(ShowNo(ShowNoIndex), i).Checked Then Count = Count + 1
                        End If
                    Next
                    If Question(ShowNo(ShowNoIndex)).NumberOfResponses = Count Then FindNext(True)
                End If
            End If
        Catch ex As Exception
            Msg("Error when SubQRadioBtnClick " + ex.Message, False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Advances when the number of checked boxes reaches NumberOfResponses. For example, with 3
    ''' allowed, checking the third box moves on, and unchecking and rechecking reaches the count
    ''' again.
    ''' </summary>
    Private Sub SubQCheckBoxClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Count, i As Integer
        Try
            If timeStart = #1/1/1900# Then timeStart = TimeOfDay
            If FileInfo.AutoNext Then
                If (Question(ShowNo(ShowNoIndex)).Kind = 1) Or (Question(ShowNo(ShowNoIndex)).Kind = 4) Then
                    Count = 0
                    For i = 1 To Question(ShowNo(ShowNoIndex)).NumberOfSubQuestions
                        If Not IsNothing(SubQCheckBox(ShowNo(ShowNoIndex), i)) Then
                            If SubQCheckBox(ShowNo(ShowNoIndex), i).Checked Then Count = Count + 1
                        End If
                    Next
                    If Question(ShowNo(ShowNoIndex)).NumberOfResponses = Count Then FindNext(True)
                End If
            End If
        Catch ex As Exception
            Msg("Error when SubQCheckBoxClick " + ex.Message, False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Only the last grid row, the one at index NumberOfSubQuestions, is examined. A checked cell
    ''' there that also has focus advances the page, so clicks in earlier rows never advance it.
    ''' </summary>
    Private Sub AGCRadioBtnClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Check As Boolean
        Dim i As Integer
        Try
            If timeStart = #1/1/1900# Then timeStart = TimeOfDay
            If FileInfo.AutoNext Then
                If (Question(ShowNo(ShowNoIndex)).Kind = 3) Then
                    Check = False
                    For i = 1 To Question(ShowNo(ShowNoIndex)).NumberOfColumn
                        If Not IsNothing(AGCRadioBtn(ShowNo(ShowNoIndex), Question(ShowNo(ShowNoIndex)).NumberOfSubQuestions, i)) Then
                            If AGCRadioBtn(ShowNo(ShowNoIndex), Question(ShowNo(ShowNoIndex)).NumberOfSubQuestions, i).Checked And AGCRadioBtn(ShowNo(ShowNoIndex), Question(ShowNo(ShowNoIndex)).NumberOfSubQuestions, i).Focused Then
                                Check = True
                                Exit For
                            End If
                        End If
                    Next
                    If Check Then FindNext(True)
                End If
            End If
        Catch ex As Exception
            Msg("Error when AGCRadioBtnClick " + ex.Message, False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Check box version of AGCRadioBtnClick, with the same last-row and focus rule.
    ''' </summary>
    Private Sub AGCCheckBoxClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Check As Boolean
        Dim i As Integer
        Try
            If timeStart = #1/1/1900# Then timeStart = TimeOfDay
            If FileInfo.AutoNext Then
                If (Question(ShowNo(ShowNoIndex)).Kind = 3) Then
                    Check = False
                    For i = 1 To Question(ShowNo(ShowNoIndex)).NumberOfColumn
                        If Not IsNothing(AGCCheckBox(ShowNo(ShowNoIndex), Question(ShowNo(ShowNoIndex)).NumberOfSubQuestions, i)) Then
                            If AGCCheckBox(ShowNo(ShowNoIndex), Question(ShowNo(ShowNoIndex)).NumberOfSubQuestions, i).Checked And AGCCheckBox(ShowNo(ShowNoIndex), Question(ShowNo(ShowNoIndex)).NumberOfSubQuestions, i).Focused Then
                                Check = True
                                Exit For
                            End If
                        End If
                    Next
                    If Check Then FindNext(True)
                End If
            End If
        Catch ex As Exception
            Msg("Error when AGCCheckBoxClick " + ex.Message, False, True)
        End Try
    End Sub
    ''' <summary>
    ''' Checks the numeric entry in one subquestion box, rebuilds the total when TotalInLast is set,
    ''' and handles auto-advance.
    ''' </summary>
    Private Sub SubQAnswerTextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim answer As Double
        Dim i, Number As Integer
        Dim SubQText As TextBox
        Dim TempD As Double
        Dim MaxSubQ As Integer
        SubQText = CType(sender, TextBox)
        ' The sender is matched to its index by comparing Bottom positions. If no box matches,
        ' Number stays 1.
        Number = 1
        Try
            If timeStart = #1/1/1900# Then timeStart = TimeOfDay
            If Question(ShowNo(ShowNoIndex)).Kind = 5 Then
                For i = 1 To Question(ShowNo(ShowNoIndex)).NumberOfSubQuestions + CInt(Question(ShowNo(ShowNoIndex)).TotalInLast)
                    If Not IsNothing(SubQAnswerText(ShowNo(ShowNoIndex), i)) Then
                        If SubQAnswerText(ShowNo(ShowNoIndex), i).Bottom = SubQText.Bottom Then
                            QuestionPage(ShowNo(ShowNoIndex)).Update()
                            Number = i
                            Exit For
                        End If
                    End If
                Next
                Try
                    ' "" and "." are skipped, so a user can type a leading decimal point. The
                    ' parse only serves as a check, and a failure refocuses the box and exits
                    ' before the total or advance steps.
                    If (Not IsNothing(SubQAnswerText(ShowNo(ShowNoIndex), Number))) AndAlso ((SubQAnswerText(ShowNo(ShowNoIndex), Number).Text <> "") And (SubQAnswerText(ShowNo(ShowNoIndex), Number).Text <> ".")) Then
                        answer = CDbl(SubQAnswerText(ShowNo(ShowNoIndex), Number).Text)
                    End If
                Catch ex As Exception
                    MessageBox.Show("This question requires numeric answers")
                    SubQAnswerText(ShowNo(ShowNoIndex), Number).Focus()
                    Exit Sub
                End Try
                ' The total is the sum of boxes 1 to N - 1, with "" and "." counting as 0. For
                ' example, 2, 3 and "" write "5" into box N, which is made read-only. A
                ' non-numeric entry in another box raises into the outer Catch.
                If Question(ShowNo(ShowNoIndex)).TotalInLast Then
                    TempD = 0.0#
                    For i = 1 To Question(ShowNo(ShowNoIndex)).NumberOfSubQuestions - 1
                        If Not IsNothing(SubQAnswerText(ShowNo(ShowNoIndex), i)) Then
                            If (SubQAnswerText(ShowNo(ShowNoIndex), i).Text <> "") And (SubQAnswerText(ShowNo(ShowNoIndex), i).Text <> ".") Then
                                TempD = TempD + CDbl(SubQAnswerText(ShowNo(ShowNoIndex), i).Text)
                            Else
                                TempD = TempD + 0
                            End If
                        End If
                    Next
                    SubQAnswerText(ShowNo(ShowNoIndex), Question(ShowNo(ShowNoIndex)).NumberOfSubQuestions).Text = CStr(TempD)
                    SubQAnswerText(ShowNo(ShowNoIndex), Question(ShowNo(ShowNoIndex)).NumberOfSubQuestions).ReadOnly = True
                End If
                If FileInfo.AutoNext Then
                    If (Not IsNothing(SubQAnswerText(ShowNo(ShowNoIndex), Number))) Then
                        ' A box filled to MaxLength moves focus to the next box, except from
                        ' the last one.
                        If SubQAnswerText(ShowNo(ShowNoIndex), Number).Text.Length() = SubQAnswerText(ShowNo(ShowNoIndex), Number).MaxLength And Number < Question(ShowNo(ShowNoIndex)).NumberOfSubQuestions + CInt(Question(ShowNo(ShowNoIndex)).TotalInLast) Then
                            If Not IsNothing(SubQAnswerText(ShowNo(ShowNoIndex), Number + 1)) Then
                                SubQAnswerText(ShowNo(ShowNoIndex), Number + 1).Focus()
                            End If
                        End If
                    End If
                    ' MaxSubQ is the last box the user types into. For example, 4 subquestions
                    ' with a total give 3, and filling that box to MaxLength calls FindNext(True).
                    If Question(ShowNo(ShowNoIndex)).TotalInLast Then
                        MaxSubQ = Question(ShowNo(ShowNoIndex)).NumberOfSubQuestions - 1
                    Else
                        MaxSubQ = Question(ShowNo(ShowNoIndex)).NumberOfSubQuestions
                    End If
                    If Number = MaxSubQ And SubQAnswerText(ShowNo(ShowNoIndex), Number).Text.Length() = SubQAnswerText(ShowNo(ShowNoIndex), Number).MaxLength Then
                        FindNext(True)
                    End If
                End If
            End If
        Catch ex As Exception
            Msg("Error when SubQAnswerTextChanged " + ex.Message, False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Single-box version of the kind 5 check. An entry that parses, or is "" or ".", moves on with
    ''' FindNext(True) once its length reaches MaxLength when AutoNext is set.
    ''' </summary>
    Public Sub AnswerTextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim answer As Double

        Try
            If timeStart = #1/1/1900# Then timeStart = TimeOfDay
            If Question(ShowNo(ShowNoIndex)).Kind = 5 Then
                Try
                    If (AnswerText(ShowNo(ShowNoIndex)).Text <> "") And (AnswerText(ShowNo(ShowNoIndex)).Text <> ".") Then
                        answer = CDbl(AnswerText(ShowNo(ShowNoIndex)).Text)
                    End If
                Catch ex As Exception
                    MessageBox.Show("This question requires numeric answers")
                    AnswerText(ShowNo(ShowNoIndex)).Focus()
                    Exit Sub
                End Try
                If FileInfo.AutoNext Then
                    If AnswerText(ShowNo(ShowNoIndex)).Text.Length() = AnswerText(ShowNo(ShowNoIndex)).MaxLength Then FindNext(True)
                End If
            End If
        Catch ex As Exception
            Msg("Error when AnswerTextChanged " + ex.Message, False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Only acts when QuestionnaireStart is True. It enables InputPanel2 and selects all text in
    ''' the focused box if that box is not blank, so typing replaces the old answer. A blank box
    ''' leaves Number at 0 and nothing is selected.
    ''' </summary>
    Private Sub SubQAnswerTextGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Number, i As Integer
        Try
            If timeStart = #1/1/1900# Then timeStart = TimeOfDay
            If QuestionnaireStart Then
                InputPanel2.Enabled = True
                Number = 0
                For i = 1 To Question(ShowNo(ShowNoIndex)).NumberOfSubQuestions + CInt(Question(ShowNo(ShowNoIndex)).TotalInLast)
                    If Not IsNothing(SubQAnswerText(ShowNo(ShowNoIndex), i)) Then
                        If (SubQAnswerText(ShowNo(ShowNoIndex), i).Text.Trim <> "") And (SubQAnswerText(ShowNo(ShowNoIndex), i).Focused) Then
                            Number = i
                            Exit For
                        End If
                    End If
                Next
                If Number <> 0 Then
                    SubQAnswerText(ShowNo(ShowNoIndex), Number).SelectAll()
                    QuestionPage(ShowNo(ShowNoIndex)).Update()
                End If
            End If
        Catch ex As Exception
            Msg("Error when SubQAnswerTextGotFocus " + ex.Message, False, True)
        End Try
    End Sub

    Private Sub AnswerTextGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Runs outside the Try, so the start time is recorded even if the steps below fail.
        If timeStart = #1/1/1900# Then timeStart = TimeOfDay

        Try
            If QuestionnaireStart Then
                InputPanel2.Enabled = True
                ' Selection only happens for kind 5 with non-blank text. Kind 7 boxes just get the
                ' input panel enabled.
                If Question(ShowNo(ShowNoIndex)).Kind = 5 Then
                    If Not IsNothing(AnswerText(ShowNo(ShowNoIndex))) Then
                        If AnswerText(ShowNo(ShowNoIndex)).Text.Trim <> "" Then
                            AnswerText(ShowNo(ShowNoIndex)).SelectAll()
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Msg("Error when AnswerTextGotFocus " + ex.Message, False, True)
        End Try
    End Sub

    Private Sub VScrollBar_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles VScrollBar.ValueChanged
        Try
            ' Scrolling moves Panel up by the scroll value and moves the bar down by the same
            ' amount. Values at or above Panel.Height minus PanelB.Height are ignored. For
            ' example, 500 and 260 allow values up to 239.
            If VScrollBar.Value < Panel.Height - PanelB.Height Then
                Panel.Top = -1 * VScrollBar.Value
                VScrollBar.Top = VScrollBar.Value
            End If
        Catch ex As Exception
            Msg("Error when VScrollBarPH_ValueChanged " + ex.Message, False, True)
        End Try
    End Sub

    Private Sub mnuN_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuN.Click

        Try
            ' Unlike the input handlers, this button sets the start time only on question 1.
            If ShowNo(ShowNoIndex) = 1 Then
                If timeStart = #1/1/1900# Then timeStart = TimeOfDay
            End If
            FindNext(True)

        Catch ex As Exception
            Msg("Error when Button1_Click " + ex.Message, False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Clears the answers on the current page by kind. For kind 5 with subquestions, all boxes 1 to
    ''' N are emptied, including the total box, and focus returns to the first box.
    ''' </summary>
    Private Sub mnuC_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuC.Click
        Dim Number, i, j, k, h As Integer

        Try
            Select Case Question(ShowNo(ShowNoIndex)).Kind
                Case 1, 4
                    For Number = 1 To Question(ShowNo(ShowNoIndex)).NumberOfSubQuestions
                        If Question(ShowNo(ShowNoIndex)).NumberOfResponses = 1 Then
                            SubQRadioBtn(ShowNo(ShowNoIndex), Number).Checked = False
                        Else
                            SubQCheckBox(ShowNo(ShowNoIndex), Number).Checked = False
                        End If
                    Next
                Case 3
                    For i = 1 To Question(ShowNo(ShowNoIndex)).NumberOfSubQuestions
                        If Question(ShowNo(ShowNoIndex)).NumberOfResponses = 1 Then
                            For k = 1 To Question(ShowNo(ShowNoIndex)).NumberOfColumn
                                AGCRadioBtn(ShowNo(ShowNoIndex), i, k).Checked = False
                            Next
                        Else
                            For j = 1 To Question(ShowNo(ShowNoIndex)).NumberOfColumn
                                AGCCheckBox(ShowNo(ShowNoIndex), i, j).Checked = False
                            Next
                        End If
                    Next
                Case 5
                    If Question(ShowNo(ShowNoIndex)).NumberOfSubQuestions = 0 Then
                        AnswerText(ShowNo(ShowNoIndex)).Text = ""
                        AnswerText(ShowNo(ShowNoIndex)).Focus()
                    Else
                        For h = 1 To Question(ShowNo(ShowNoIndex)).NumberOfSubQuestions
                            SubQAnswerText(ShowNo(ShowNoIndex), h).Text = ""
                        Next
                        SubQAnswerText(ShowNo(ShowNoIndex), 1).Focus()
                    End If
                Case 7
                    AnswerText(ShowNo(ShowNoIndex)).Text = ""
                    AnswerText(ShowNo(ShowNoIndex)).Focus()
            End Select
        Catch ex As Exception
            Msg("Error when ButtonClearClick " + ex.Message, False, True)
        End Try
    End Sub

    Private Sub mnuP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuP.Click
        Dim sh As Integer
        Try
            ' The index is moved back first, so every read below, including the random step
            ' handling, refers to the previous page.
            ShowNoIndex -= 1

            ' This part of code make the following questions is numbered correctly
            If PageRandom(ShowNo(ShowNoIndex)) Then
                ' Inside a randomized block that has already begun, stepping back lowers
                ' RandomStep by one, but never below 0.
                If (RandomBegin = True) And RandomStep > 0 Then RandomStep = RandomStep - 1
            End If
            If PageRandom(ShowNo(ShowNoIndex)) Then
                If RandomBegin = False Then
                    RandomBegin = True
                    ' Stepping back into a randomized block that has not begun starts it here,
                    ' seeding RandomStep from the page's offset from BeginRandom.
                    RandomStep = GetRandomStep(ShowNo(ShowNoIndex) - BeginRandom)
                End If
            End If
            ' Going back before BeginRandom resets all random state and clears PageRandom for
            ' every question from 1 to FileInfo.NoOfQuestions.
            If ShowNo(ShowNoIndex) < BeginRandom Then
                MaxRandom = 0
                RandomStep = 0
                RandomBegin = False
                For sh = 1 To FileInfo.NoOfQuestions
                    PageRandom(sh) = False
                Next
            End If
            ' A page whose ShowFlag is Exist goes to FindQue, and any other page goes to NextQue.
            If ShowFlag(ShowNo(ShowNoIndex)) = PageStatus.Exist Then
                FindQue(ShowNo(ShowNoIndex))
            Else
                NextQue(ShowNo(ShowNoIndex))
            End If
        Catch ex As Exception
            Msg("Error when Button2_Click " + ex.Message, False, True)
        End Try
    End Sub

    Public Sub mnuFinishQ_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFinishQ.Click

        Try
            ' SurveyFinish is set before FindNext(False), so any page painted afterwards is drawn
            ' without input handlers.
            SurveyFinish = True
            FindNext(False)

        Catch ex As Exception
            Msg("Erro when mnuFinish_Click " + ex.Message, False, True)
        End Try
    End Sub

    Public Sub mnuExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuExit.Click
        'write the data to server
        Try
            ' Records the finish time, then saves with code 3, either through WriteToServer when
            ' Connect is True or to the local data file otherwise.
            timeFinish = TimeOfDay
            If Connect Then
                WriteToServer(3)
            Else
                WriteDatafile(3)
            End If
        Catch ex As Exception
            Msg("Erro during mnuExit_Click " + ex.Message, False, True)
        End Try
    End Sub

    Public Sub mnuAbandonQ_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuAbandonQ.Click

        Try
            ' Both flags are set before FindNext(False) runs, so it sees the survey as finished
            ' and abandoned.
            SurveyFinish = True
            Abandon = True
            FindNext(False)

        Catch ex As Exception
            Msg("Erro during mnuExitNoSave_Click " + ex.Message, False, True)
        End Try
    End Sub

    Private Sub mnuContents_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuContents.Click

        Dim msg2 As Byte()
        ' Each help handler opens the same help file in the help viewer process, passing a zeroed
        ' 129-byte buffer and a new ProcessInfo. Only the anchor after "#" differs between
        ' handlers.
        Dim pInfo As New ProcessInfo

        ReDim msg2(128)
        CreateProcess("peghelp.exe", "The Survey System PDA.htm", IntPtr.Zero, IntPtr.Zero, 0, 0, IntPtr.Zero, IntPtr.Zero, msg2, pInfo)

    End Sub

    Private Sub mnuOverview_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuOverview.Click

        Dim msg2 As Byte()
        Dim pInfo As New ProcessInfo
        ReDim msg2(128)
        ' Same launch as mnuContents_Click, opened at the Overview anchor.
        CreateProcess("peghelp.exe", "The Survey System PDA.htm#Overview", IntPtr.Zero, IntPtr.Zero, 0, 0, IntPtr.Zero, IntPtr.Zero, msg2, pInfo)

    End Sub

    Private Sub mnuGetStartClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuGetStart.Click

        Dim msg2 As Byte()
        Dim pInfo As New ProcessInfo
        ReDim msg2(128)
        ' Same launch, opened at the Getting_Started anchor.
        CreateProcess("peghelp.exe", "The Survey System PDA.htm#Getting_Started", IntPtr.Zero, IntPtr.Zero, 0, 0, IntPtr.Zero, IntPtr.Zero, msg2, pInfo)

    End Sub

    Private Sub mnuAbout_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuAbout.Click

        Dim msg2 As Byte()
        Dim pInfo As New ProcessInfo
        ReDim msg2(128)
        ' Same launch, opened at the Contacting_Us anchor.
        CreateProcess("peghelp.exe", "The Survey System PDA.htm#Contacting_Us", IntPtr.Zero, IntPtr.Zero, 0, 0, IntPtr.Zero, IntPtr.Zero, msg2, pInfo)

    End Sub

    Private Sub mnuSystem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSystem.Click

    End Sub

    Private Sub Panel_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Panel.GotFocus

    End Sub
End Class
