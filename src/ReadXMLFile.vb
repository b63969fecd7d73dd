' Reads a survey question file, an XML document, through forward-only XmlTextReader passes.
' ReadFileInfo fills a ClassFileInfo from the file-level settings, ReadQuestion fills one
' ClassQuestion and its sub-questions by ID, ReadColumn finds one grid column by question ID and
' column ID, and the two logic readers find one Logic entry by its tbl or LogicID value. Each call
' opens the file again and scans from the start until its target is complete, so every lookup
' costs one file pass. ReadFileInfo also sets the shared TotalQuesNum, which the error paths of
' ReadFileInfo and ReadQuestion use as the upper bound when disposing QuestionPage forms. On a
' read or conversion error each function reports through Msg, disposes open forms and returns
' Nothing.
Imports System.Xml

Module ReadXMLFile

    ''' <summary>
    ''' Scans the file-level elements in document order and returns a filled ClassFileInfo. Reading
    ''' ends once AnswerSize has been handled, so settings placed after AnswerSize in the file are
    ''' not read. When any read or CInt conversion throws, the result is never assigned and the
    ''' caller gets Nothing.
    ''' </summary>
    Public Function ReadFileInfo(ByVal fileName As String) As ClassFileInfo
        Dim Reader As XmlTextReader = Nothing
        Dim Value As String
        Dim QuesFileInfo As New ClassFileInfo
        ' Set when AnswerSize is read, and the loop condition then ends the scan.
        Dim GetAnsSizeLastReading As Boolean = False
        Try
            Reader = New XmlTextReader(fileName)
            ' The first node of the file is read here and never tested by name, so the loop starts
            ' testing at the second node.
            Reader.Read()
            ' And evaluates both sides, so Read runs once more after the flag is set before the
            ' loop exits. Whitespace handling is left at its default, so an indented file yields
            ' whitespace nodes between elements. After a ReadInnerXml the reader usually rests on
            ' such a node, which this Read steps over.
            While Reader.Read() And GetAnsSizeLastReading = False
                If Reader.Name = "NoOfQuestions" Then
                    ' ReadInnerXml returns the element's inner markup, so entity references such
                    ' as &amp; stay escaped. It also leaves the reader after the end tag.
                    Value = Reader.ReadInnerXml
                    ' The text is converted to the property's type on assignment.
                    QuesFileInfo.NoOfQuestions = Value
                    ' TotalQuesNum is set here too because the error cleanup in this module loops
                    ' over QuestionPage up to this value.
                    TotalQuesNum = Value
                End If
                If Reader.Name = "Language" Then
                    ' Language, URL and StudyName are trimmed of surrounding whitespace. The
                    ' numeric and color values below are taken as read.
                    QuesFileInfo.Language = Reader.ReadInnerXml.Trim
                End If
                If Reader.Name = "URL" Then
                    QuesFileInfo.URL = Reader.ReadInnerXml.Trim
                End If
                If Reader.Name = "NoQNumbers" Then
                    Value = Reader.ReadInnerXml
                    ' CInt throws on non-numeric text, which lands in the Catch. Only 0 maps to
                    ' True, so 0 gives True and 2 gives False.
                    If CInt(Value) = 0 Then
                        QuesFileInfo.NoQNumbers = True
                    Else
                        QuesFileInfo.NoQNumbers = False
                    End If
                End If
                If Reader.Name = "StudyName" Then
                    QuesFileInfo.StudyName = Reader.ReadInnerXml.Trim
                End If
                If Reader.Name = "DataLength" Then
                    Value = Reader.ReadInnerXml
                    ' Stored as the element's value plus 25, so a DataLength of 80 gives 105.
                    QuesFileInfo.DataLength = CInt(Value) + 25
                End If
                If Reader.Name = "RecordDate" Then
                    Value = Reader.ReadInnerXml
                    ' Only 1 gives True here, the reverse of NoQNumbers: 0, 2 or any other number
                    ' gives False.
                    If CInt(Value) = 1 Then
                        QuesFileInfo.RecordDate = True
                    Else
                        QuesFileInfo.RecordDate = False
                    End If
                End If
                If Reader.Name = "AnswerDig" Then
                    Value = Reader.ReadInnerXml
                    QuesFileInfo.AnswerDig = Value
                End If
                If Reader.Name = "AutoNext" Then
                    Value = Reader.ReadInnerXml
                    ' Same 1-means-True mapping as RecordDate.
                    If CInt(Value) = 1 Then
                        QuesFileInfo.AutoNext = True
                    Else
                        QuesFileInfo.AutoNext = False
                    End If
                End If

                ' Colors and sizes are stored as the raw inner text, and any conversion happens on
                ' assignment to the ClassFileInfo properties.
                If Reader.Name = "GridColor1" Then
                    Value = Reader.ReadInnerXml
                    QuesFileInfo.GridColor1 = Value
                End If
                If Reader.Name = "AnswerColor" Then
                    Value = Reader.ReadInnerXml
                    QuesFileInfo.AnswerColor = Value
                End If
                If Reader.Name = "GridColor2" Then
                    Value = Reader.ReadInnerXml
                    QuesFileInfo.GridColor2 = Value
                End If

                If Reader.Name = "QuestionSize" Then
                    Value = Reader.ReadInnerXml
                    QuesFileInfo.QuestionSize = Value
                End If

                If Reader.Name = "AnswerSize" Then
                    Value = Reader.ReadInnerXml
                    QuesFileInfo.AnswerSize = Value
                    ' After this the loop condition ends reading, so Features below is taken only
                    ' when the reader reaches it before AnswerSize.
                    GetAnsSizeLastReading = True
                End If
                If Reader.Name = "Features" Then
                    Value = Reader.ReadInnerXml
                    QuesFileInfo.Features = Value
                End If
            End While
            Reader.Close()
            ' The result is assigned only on this success path.
            ReadFileInfo = QuesFileInfo
        Catch ex As Exception
            Reader.Close()
            ' The failure is reported twice, once as guidance and once with the exception text.
            ' Then each QuestionPage up to TotalQuesNum, InterviewerIDF, FormF and FormStart that
            ' is not Nothing is disposed.
            Msg("Error Reading the File Infomation. Check or recreate the Question File in The Survey System and start this program again.", True, False)
            Msg("Error ReadFileInfo: " & ex.Message, False, True)
            If Not QuestionPage Is Nothing Then
                ' QuestionPage is indexed from 1, and slots never created are skipped by the
                ' Nothing test.
                For i As Integer = 1 To TotalQuesNum
                    If Not QuestionPage(i) Is Nothing Then
                        QuestionPage(i).Dispose()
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
    End Function

    ''' <summary>
    ''' Returns question i. The whole file is scanned from the start, and fields are taken only
    ''' between the ID element whose value equals i and the next ID element, where the scan stops.
    ''' When no ID matches, the returned object keeps its defaults. When an exception is thrown, the
    ''' result is Nothing.
    ''' </summary>
    Public Function ReadQuestion(ByVal fileName As String, ByVal i As Integer) As ClassQuestion
        Dim Value As String
        Dim A As New ClassQuestion
        Dim Reader As XmlTextReader = Nothing
        Dim QID As Integer
        ' CheckLastQNum is True while the reader is inside the matching question. StopReading ends
        ' the loop once a different ID follows it.
        Dim CheckLastQNum As Boolean = False
        Dim StopReading As Boolean = False
        ' SubQCount counts the SubID elements seen inside the question. It picks the SubQuestion
        ' slot that the following sub-question fields go to.
        Dim SubQCount, j, idx As Integer
        Try
            Reader = New XmlTextReader(fileName)
            ' Significant handling drops indentation whitespace, so after each ReadInnerXml the
            ' reader sits directly on the next element. The If tests below, run in order, can then
            ' consume several consecutive elements in one pass. The Read at the loop head moves
            ' past whatever node the pass ended on.
            Reader.WhitespaceHandling = WhitespaceHandling.Significant

            ' And evaluates Read even after StopReading is set, and the flag then ends the loop.
            ' If question i is the last one, the scan runs to the end of the file.
            While Reader.Read And StopReading = False
                If Reader.Name = "ID" Then
                    Value = Reader.ReadInnerXml
                    ' CInt throws for a non-numeric ID. With i = 3, IDs 1 and 2 leave
                    ' CheckLastQNum False, ID 3 sets it, and ID 4 stops reading.
                    If i = CInt(Value) Then
                        A.ID = i
                        CheckLastQNum = True
                    Else
                        If CheckLastQNum = True Then
                            StopReading = True
                            CheckLastQNum = False
                        End If
                    End If
                End If
                ' Every field test below applies only inside the matched question.
                If CheckLastQNum = True Then
                    If Reader.Name = "QuestionText" Then
                        A.QuestionText = Reader.ReadInnerXml.Trim
                    End If
                    If Reader.Name = "Kind" Then
                        Value = Reader.ReadInnerXml
                        A.Kind = Value
                    End If
                    If Reader.Name = "AnswerRequired" Then
                        Value = Reader.ReadInnerXml
                        A.AnswerRequired = Value
                    End If
                    If Reader.Name = "NumberOfSubQuestions" Then
                        Value = Reader.ReadInnerXml
                        A.NumberOfSubQuestions = Value
                        ' Kind 5 with zero sub-questions still gets one slot at index 1. Otherwise
                        ' the array is sized N + 1 and slots 1 to N are filled, while index 0
                        ' stays Nothing. ReDim without Preserve discards any sub-question data
                        ' read before this element.
                        If A.Kind = 5 And A.NumberOfSubQuestions = 0 Then
                            ReDim A.SubQuestion(1)
                            A.SubQuestion(1) = New ClassSubQuestion
                        Else
                            ReDim A.SubQuestion(A.NumberOfSubQuestions)
                            For j = 1 To A.NumberOfSubQuestions
                                A.SubQuestion(j) = New ClassSubQuestion
                            Next
                        End If
                    End If
                    If Reader.Name = "NumberOfResponses" Then
                        Value = Reader.ReadInnerXml
                        A.NumberOfResponses = Value
                    End If
                    If Reader.Name = "NumberOfDigits" Then
                        Value = Reader.ReadInnerXml
                        A.NumberOfDigits = Value
                    End If
                    If Reader.Name = "StartColumn" Then
                        Value = Reader.ReadInnerXml
                        A.StartColumn = Value
                    End If
                    If Reader.Name = "MCCategories" Then
                        Value = Reader.ReadInnerXml
                        A.MCCategories = Value
                    End If
                    If Reader.Name = "NumberOfCategories" Then
                        Value = Reader.ReadInnerXml
                        A.NumberofCategories = Value
                    End If
                    ' A MaxValue met here is stored on the question itself, for example one at the
                    ' top of a pass.
                    If Reader.Name = "MaxValue" Then
                        Value = Reader.ReadInnerXml
                        A.MaxValue = Value
                    End If
                    If Reader.Name = "Heading" Then
                        A.Heading = Reader.ReadInnerXml.Trim
                    End If
                    If Reader.Name = "NumberOfColumn" Then
                        Value = Reader.ReadInnerXml
                        A.NumberOfColumn = Value
                    End If
                    ' Each SubID advances SubQCount, so the first sub-question goes to slot 1. The
                    ' implicit conversion to QID throws on non-numeric text. More SubID elements
                    ' than allocated slots raise an index error, which lands in the Catch.
                    If Reader.Name = "SubID" Then
                        QID = Reader.ReadInnerXml
                        SubQCount += 1
                        A.SubQuestion(SubQCount).SubID = QID
                    End If
                    ' Sub-question fields go to the slot of the latest SubID. One that appears
                    ' before any SubID addresses slot 0, which holds Nothing, and the resulting
                    ' exception is caught below.
                    If Reader.Name = "SubQuestionText" Then
                        A.SubQuestion(SubQCount).SubQuestionText = Reader.ReadInnerXml
                    End If
                    ' A MaxValue reached here follows elements consumed earlier in the same pass,
                    ' so it is stored on the current sub-question. For example, SubID, then
                    ' SubQuestionText, then MaxValue are read in one run, and the MaxValue lands
                    ' on that sub-question rather than on the question.
                    If Reader.Name = "MaxValue" Then
                        A.SubQuestion(SubQCount).MaxValue = Reader.ReadInnerXml
                    End If
                    ' SubStartColumn, CategoryID and CategoryLabel continue the same run when they
                    ' follow in this order.
                    If Reader.Name = "SubStartColumn" Then
                        A.SubQuestion(SubQCount).SubStartColumn = Reader.ReadInnerXml
                    End If
                    If Reader.Name = "CategoryID" Then
                        A.SubQuestion(SubQCount).CategoryID = Reader.ReadInnerXml
                    End If
                    If Reader.Name = "CategoryLabel" Then
                        A.SubQuestion(SubQCount).CategoryLabel = Reader.ReadInnerXml
                    End If
                End If
            End While
            Reader.Close()
            ReadQuestion = A
        Catch ex As Exception
            ' Same reporting and form teardown as ReadFileInfo, with the question number in the
            ' message. The result stays Nothing.
            Msg("Error Reading Question" & i & ". Check or recreate the Question File in The Survey System and start this program again.", True, False)
            Msg("Error ReadQuestion: " & ex.Message, False, True)
            Reader.Close()
            If Not QuestionPage Is Nothing Then
                For idx = 1 To TotalQuesNum
                    If Not QuestionPage(idx) Is Nothing Then
                        QuestionPage(idx).Dispose()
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
    End Function

    ''' <summary>
    ''' Returns the grid column whose ColumnID text equals ii within the question whose ID text
    ''' equals i, built from its ColumnText and ColumnValue text nodes. It works on node types
    ''' rather than ReadInnerXml: an element start raises a flag, and the next text node fills the
    ''' flagged field. Returns Nothing when no such column closes before the end of the file or when
    ''' an exception is thrown.
    ''' </summary>
    Public Function ReadColumn(ByVal fileName As String, ByVal i As Integer, ByVal ii As Integer) As ClassColumn
        Dim Reader As XmlTextReader = Nothing
        Dim A As New ClassColumn
        Dim PointerToID, PointerToColumnID As Boolean
        Dim PointerToText, PointerToValue, PointerToEndColElement As Boolean
        ' WritingThisColumn turns True when a ColumnID equal to ii follows a matching ID, and it
        ' gates every field write.
        Dim WritingThisColumn As Boolean = False
        ' RightIDCol turns True once an ID text equals i.
        Dim RightIDCol As Boolean = False
        Try
            Reader = New XmlTextReader(fileName)
            Reader.WhitespaceHandling = WhitespaceHandling.Significant
            While Reader.Read
                ' Element starts raise flags, end tags detect the closing Column, and text nodes
                ' hand their value to the raised flag and clear it.
                Select Case Reader.NodeType
                    Case XmlNodeType.Element
                        ' A text node belongs to the element just opened, so an empty
                        ' ColumnText or ColumnValue takes no later text.
                        PointerToText = False
                        PointerToValue = False
                        Select Case Reader.Name
                            Case "ID"
                                ' The ID and ColumnID flags stay raised until a text node arrives.
                                PointerToID = True
                            Case "ColumnID"
                                PointerToColumnID = True
                            Case "ColumnText"
                                PointerToText = True
                            Case "ColumnValue"
                                PointerToValue = True
                        End Select
                    Case XmlNodeType.EndElement
                        ' Only the Column end tag of the column being written completes the
                        ' result.
                        If Reader.Name = "Column" And WritingThisColumn = True Then
                            PointerToEndColElement = True
                        End If
                    Case XmlNodeType.Text
                        If PointerToID = True Then
                            PointerToID = False
                            ' CInt throws on non-numeric ID text. With i = 3 and ii = 2, ID 3 then
                            ' ColumnID 2 starts writing. The ColumnText and ColumnValue texts
                            ' after it are then stored until the Column end tag.
                            If CInt(Reader.Value) = i Then
                                A.ID = Reader.Value
                                RightIDCol = True
                            End If
                        End If
                        If PointerToColumnID = True Then
                            PointerToColumnID = False
                            ' A matching ColumnID counts only after a matching ID, so in the file
                            ' ID must come before ColumnID.
                            If RightIDCol = True And CInt(Reader.Value) = ii Then
                                A.ColumnID = Reader.Value
                                WritingThisColumn = True
                            End If
                        End If
                        If PointerToText Then
                            PointerToText = False
                            If WritingThisColumn = True Then
                                A.ColumnText = Reader.Value
                            End If
                        End If
                        If PointerToValue Then
                            PointerToValue = False
                            If WritingThisColumn = True Then
                                A.ColumnValue = Reader.Value
                            End If
                        End If
                End Select
                ' Checked after every node, so the function returns as soon as the written
                ' column's end tag is read, without scanning the rest of the file.
                If WritingThisColumn = True And PointerToEndColElement = True Then
                    Reader.Close()
                    Return A
                End If
            End While
            ' Reached only when the file ends without completing a matching column. The function
            ' then returns Nothing.
            Reader.Close()
        Catch ex As Exception
            Msg("Error reading the Grid Column. Check or recreate the Question File in The Survey System and start this program again.", True, False)
            Msg("Error ReadSubQuestion: " & ex.Message, False, True)
            Reader.Close()
            ' Errors here go through MethoCollection.closeProgram before FormStart is disposed,
            ' rather than disposing QuestionPage and the other forms directly.
            MethoCollection.closeProgram()
            If Not FormStart Is Nothing Then
                FormStart.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns the first Logic entry whose tbl text equals i, filling its fields from text nodes
    ''' until that entry's Logic end tag. tbl is stored from every entry, but other fields only
    ''' after the match. For them to be captured, tbl must precede LogicID, typ, R1 to R7, v1 and v2
    ''' within a Logic element. Returns Nothing when no entry matches or an exception is thrown.
    ''' </summary>
    Public Function ReadLogicByTbl(ByVal fileName As String, ByVal i As Integer) As ClassLogic
        Dim Reader As XmlTextReader = Nothing
        Dim A As New ClassLogic
        Dim PointerToTblID, PointerToLogicID As Boolean
        Dim PointerToTyp, PointerToR1, PointerToR2, PointerToR3, PointerToR4 As Boolean
        Dim PointerToV1, PointerToV2, PointerToEndLogicElement, WritingThisLogic As Boolean
        Dim PointerToR5, PointerToR6, PointerToR7 As Boolean
        PointerToTblID = False
        PointerToLogicID = False
        PointerToTyp = False
        PointerToR1 = False
        PointerToR2 = False
        PointerToR3 = False
        PointerToR4 = False
        PointerToV1 = False
        PointerToV2 = False
        PointerToR5 = False
        PointerToR6 = False
        PointerToR7 = False
        WritingThisLogic = False
        PointerToEndLogicElement = False

        Try
            Reader = New XmlTextReader(fileName)
            Reader.WhitespaceHandling = WhitespaceHandling.Significant
            While Reader.Read
                Select Case Reader.NodeType
                    Case XmlNodeType.Element
                        ' Each recognized element raises its flag. Unlike in ReadColumn, no flag
                        ' is cleared at an element start, only by the text node that consumes it.
                        Select Case Reader.Name
                            Case "tbl"
                                PointerToTblID = True
                            Case "LogicID"
                                PointerToLogicID = True
                            Case "typ"
                                PointerToTyp = True
                            Case "R1"
                                PointerToR1 = True
                            Case "R2"
                                PointerToR2 = True
                            Case "R3"
                                PointerToR3 = True
                            Case "R4"
                                PointerToR4 = True
                            Case "v1"
                                PointerToV1 = True
                            Case "v2"
                                PointerToV2 = True
                            Case "R5"
                                PointerToR5 = True
                            Case "R6"
                                PointerToR6 = True
                            Case "R7"
                                PointerToR7 = True
                        End Select
                    Case XmlNodeType.EndElement
                        If Reader.Name = "Logic" And WritingThisLogic = True Then
                            PointerToEndLogicElement = True
                        End If
                    Case XmlNodeType.Text
                        If PointerToTblID = True Then
                            ' A.tbl takes each tbl value seen, and the comparison converts it.
                            ' With i = 4, writing starts at the first tbl whose text is 4.
                            A.tbl = Reader.Value
                            PointerToTblID = False
                            If A.tbl = i Then
                                WritingThisLogic = True
                            End If
                        End If
                        If PointerToLogicID = True Then
                            PointerToLogicID = False
                            If WritingThisLogic = True Then
                                A.LogicID = Reader.Value
                            End If
                        End If
                        If PointerToTyp = True Then
                            PointerToTyp = False
                            If WritingThisLogic = True Then
                                A.typ = Reader.Value
                            End If
                        End If
                        If PointerToR1 Then
                            PointerToR1 = False
                            If WritingThisLogic = True Then
                                A.R1 = Reader.Value
                            End If
                        End If
                        If PointerToR2 Then
                            PointerToR2 = False
                            If WritingThisLogic = True Then
                                A.R2 = Reader.Value
                            End If
                        End If
                        If PointerToR3 Then
                            PointerToR3 = False
                            If WritingThisLogic = True Then
                                A.R3 = Reader.Value
                            End If
                        End If
                        If PointerToR4 Then
                            PointerToR4 = False
                            If WritingThisLogic = True Then
                                A.R4 = Reader.Value
                            End If
                        End If
                        If PointerToV1 Then
                            PointerToV1 = False
                            If WritingThisLogic Then
                                A.v1 = Reader.Value
                            End If
                        End If
                        If PointerToV2 Then
                            PointerToV2 = False
                            If WritingThisLogic Then
                                A.v2 = Reader.Value
                            End If
                        End If
                        If PointerToR5 Then
                            PointerToR5 = False
                            If WritingThisLogic Then
                                A.R5 = Reader.Value
                            End If
                        End If
                        If PointerToR6 Then
                            PointerToR6 = False
                            If WritingThisLogic Then
                                A.R6 = Reader.Value
                            End If
                        End If
                        If PointerToR7 Then
                            PointerToR7 = False
                            If WritingThisLogic Then
                                A.R7 = Reader.Value
                            End If
                        End If
                End Select
                ' Returns at the first matching entry's end tag, so later entries with the same
                ' tbl are never read.
                If WritingThisLogic = True And PointerToEndLogicElement = True Then
                    Reader.Close()
                    Return A
                End If
            End While
            ' Reached when no tbl equals i. The function returns Nothing.
            Reader.Close()
        Catch ex As Exception
            Msg("Error Reading in the Logic. Check or recreate the Question File in The Survey System and start this program again.", True, False)
            Msg("Error ReadLogicByTbl: " & ex.Message, False, True)
            Reader.Close()
            MethoCollection.closeProgram()
            If Not FormStart Is Nothing Then
                FormStart.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same scan as ReadLogicByTbl but keyed on LogicID: returns the first Logic entry whose
    ''' LogicID text equals i, capturing the fields after LogicID within it. tbl is taken from every
    ''' entry, so the result holds the matched entry's tbl when that entry has one, and otherwise
    ''' the last one read before the match.
    ''' </summary>
    Public Function ReadLogicByID(ByVal fileName As String, ByVal i As Integer) As ClassLogic
        Dim Reader As XmlTextReader = Nothing
        Dim A As New ClassLogic
        Dim PointerToTblID, PointerToLogicID As Boolean
        Dim PointerToTyp, PointerToR1, PointerToR2, PointerToR3, PointerToR4 As Boolean
        Dim PointerToV1, PointerToV2, PointerToEndLogicElement, WritingThisLogic As Boolean
        Dim PointerToR5, PointerToR6, PointerToR7 As Boolean
        PointerToTblID = False
        PointerToLogicID = False
        PointerToTyp = False
        PointerToR1 = False
        PointerToR2 = False
        PointerToR3 = False
        PointerToR4 = False
        PointerToV1 = False
        PointerToV2 = False
        PointerToR5 = False
        PointerToR6 = False
        PointerToR7 = False
        WritingThisLogic = False
        PointerToEndLogicElement = False

        Try
            Reader = New XmlTextReader(fileName)
            Reader.WhitespaceHandling = WhitespaceHandling.Significant
            While Reader.Read
                Select Case Reader.NodeType
                    Case XmlNodeType.Element
                        Select Case Reader.Name
                            Case "tbl"
                                PointerToTblID = True
                            Case "LogicID"
                                PointerToLogicID = True
                            Case "typ"
                                PointerToTyp = True
                            Case "R1"
                                PointerToR1 = True
                            Case "R2"
                                PointerToR2 = True
                            Case "R3"
                                PointerToR3 = True
                            Case "R4"
                                PointerToR4 = True
                            Case "v1"
                                PointerToV1 = True
                            Case "v2"
                                PointerToV2 = True
                            Case "R5"
                                PointerToR5 = True
                            Case "R6"
                                PointerToR6 = True
                            Case "R7"
                                PointerToR7 = True
                        End Select
                    Case XmlNodeType.EndElement
                        If Reader.Name = "Logic" And WritingThisLogic = True Then
                            PointerToEndLogicElement = True
                        End If
                    Case XmlNodeType.Text
                        If PointerToTblID = True Then
                            ' Stored without checking for a match, so each entry overwrites it.
                            A.tbl = Reader.Value
                            PointerToTblID = False
                        End If
                        If PointerToLogicID = True Then
                            PointerToLogicID = False
                            A.LogicID = Reader.Value
                            ' With i = 2, entries with LogicID 1 are passed over. The entry with
                            ' LogicID 2 starts writing, and its remaining fields are stored until
                            ' its Logic end tag.
                            If A.LogicID = i Then
                                WritingThisLogic = True
                            End If
                        End If
                        If PointerToTyp = True Then
                            PointerToTyp = False
                            If WritingThisLogic = True Then
                                A.typ = Reader.Value
                            End If
                        End If
                        If PointerToR1 Then
                            PointerToR1 = False
                            If WritingThisLogic = True Then
                                A.R1 = Reader.Value
                            End If
                        End If
                        If PointerToR2 Then
                            PointerToR2 = False
                            If WritingThisLogic = True Then
                                A.R2 = Reader.Value
                            End If
                        End If
                        If PointerToR3 Then
                            PointerToR3 = False
                            If WritingThisLogic = True Then
                                A.R3 = Reader.Value
                            End If
                        End If
                        If PointerToR4 Then
                            PointerToR4 = False
                            If WritingThisLogic = True Then
                                A.R4 = Reader.Value
                            End If
                        End If
                        If PointerToV1 Then
                            PointerToV1 = False
                            If WritingThisLogic Then
                                A.v1 = Reader.Value
                            End If
                        End If
                        If PointerToV2 Then
                            PointerToV2 = False
                            If WritingThisLogic Then
                                A.v2 = Reader.Value
                            End If
                        End If
                        If PointerToR5 Then
                            PointerToR5 = False
                            If WritingThisLogic Then
                                A.R5 = Reader.Value
                            End If
                        End If
                        If PointerToR6 Then
                            PointerToR6 = False
                            If WritingThisLogic Then
                                A.R6 = Reader.Value
                            End If
                        End If
                        If PointerToR7 Then
                            PointerToR7 = False
                            If WritingThisLogic Then
                                A.R7 = Reader.Value
                            End If
                        End If
                End Select
                ' Returns at the matched entry's end tag, so any later entry with the same LogicID
                ' is not read.
                If WritingThisLogic = True And PointerToEndLogicElement = True Then
                    Reader.Close()
                    Return A
                End If
            End While
            ' Reached when no LogicID equals i. The function returns Nothing.
            Reader.Close()
        Catch ex As Exception
            Msg("Error Reading in the Logic. Check or recreate the Question File in The Survey System and start this program again.", True, False)
            Msg("Error ReadLogicByID: " & ex.Message, False, True)
            Reader.Close()
            ' Same teardown as ReadLogicByTbl: closeProgram first, then FormStart is disposed if
            ' it exists.
            MethoCollection.closeProgram()
            If Not FormStart Is Nothing Then
                FormStart.Dispose()
            End If
        End Try
    End Function
End Module
