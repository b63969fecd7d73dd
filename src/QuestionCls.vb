''' <summary>
''' Plain data holders with public fields and no behaviour, describing a survey. ClassQuestion holds
''' its ClassSubQuestion items, ClassFileInfo holds survey-wide settings and display sizes, and
''' ClassQuestionLogic groups up to ten ClassLogic rules together with random and avoid options.
''' ClassCategory and ClassColumn hold lookup details. ProcessInfo receives the results of the
''' native CreateProcess call.
''' </summary>
Public Class ClassQuestion

    Public ID As Integer
    Public QuestionText As String
    Public Kind As Integer
    Public AnswerRequired As Integer
    Public NumberOfSubQuestions As Integer
    Public NumberOfResponses As Integer
    Public NumberOfDigits As Integer
    Public NumberofCategories As Integer
    Public MCCategories As Integer
    Public StartColumn As Integer
    Public MaxValue As Integer
    Public Heading As String
    Public NumberOfColumn As Integer
    ''' <summary>
    ''' Stays Nothing until it is sized with ReDim, so check it before indexing.
    ''' </summary>
    Public SubQuestion() As ClassSubQuestion
    Public QuestionChanged As Double = 0
    Public NoOnlyPreviousAnswer As Boolean = False
    ''' <summary>
    ''' Starts at -9999.99 rather than zero, with CalCheck false.
    ''' </summary>
    Public CalResult As Double = -9999.99
    Public CalCheck As Boolean = False
    Public TotalInLast As Boolean = False
    Public PanelHeight As Integer = 240

End Class

Public Class ClassSubQuestion

    Public ID As Integer
    Public SubID As Integer
    Public SubQuestionText As String
    Public MaxValue As Integer
    Public SubStartColumn As Integer
    Public CategoryID As Integer
    Public CategoryLabel As String
End Class

Public Class ClassFileInfo
    Public NoOfQuestions As Integer
    Public Language As String
    Public URL As String
    Public NoQNumbers As Boolean = False
    Public StudyName As String
    Public DataLength As Integer
    Public RecordDate As Boolean = False
    Public AnswerDig As Integer
    Public AutoNext As Boolean
    Public GridColor1 As Integer
    Public AnswerColor As Integer
    Public GridColor2 As Integer
    Public QuestionSize As Integer
    Public AnswerSize As Integer
    Public Features As Integer

End Class

Public Class ClassLogic

    Public LogicID As Integer

    Public tbl As Integer
    Public typ As Integer
    Public R1 As Integer
    Public R2 As Integer
    Public R3 As Integer
    Public R4 As Byte
    Public v1 As String
    Public v2 As String
    Public R5 As Integer
    Public R6 As Integer
    Public R7 As Integer

End Class

Public Class ClassQuestionLogic
    Public NumberOfLogic As Integer
    ''' <summary>
    ''' Declared with upper bound 9, so it has ten slots, indices 0 to 9, each Nothing until a
    ''' ClassLogic is assigned.
    ''' </summary>
    Public Logic(9) As ClassLogic

    Public RandomFlag As Boolean = False
    ''' <summary>
    ''' The -1 default goes with RandomFlag being False; AvoidNo below follows the same pattern.
    ''' </summary>
    Public RandomNo As Integer = -1

    Public AvoidFlag As Boolean = False
    Public AvoidNo As Integer = -1
End Class

Public Class ClassCategory
    Public numberOfSubQ As Integer
    Public maxSubQID As Integer
    Public minSubQID As Integer
    ''' <summary>
    ''' Unsized; it must be allocated before use.
    ''' </summary>
    Public subQbyCat() As Integer


End Class

Public Class ClassColumn
    Public ID As Integer
    Public ColumnID As Integer
    Public ColumnText As String
    Public ColumnValue As Integer

End Class

''' <summary>
''' Sequential layout keeps the fields in declared order, matching the native process information
''' structure: process handle, thread handle, process id, then thread id.
''' </summary>
<System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential)>
Public Class ProcessInfo
    Public hProcess As IntPtr
    Public hThread As IntPtr
    Public ProcessID As IntPtr
    Public ThreadID As IntPtr
End Class
