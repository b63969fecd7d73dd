''' <summary>
''' Question kinds as numbered in the question file's Kind element.
''' </summary>
Public Class CalClass
    Public Enum QuestionKind
        SingleQMultiResponse = 1
        MultiQAsingleOrMResponses = 3
        MultiQResponses = 4
        MultiQSMResponses = 5
        TextQuestion = 7
    End Enum
End Class
