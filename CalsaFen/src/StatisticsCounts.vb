''' <summary>
''' Filled by StatisticsCommand. The *Count fields hold code element tallies by kind; for example,
''' ErrorCount counts classes.
''' </summary>
Friend Class StatisticsCounts
    Friend Mode As Integer
    Friend CodeLines As Integer
    Friend CommentLines As Integer
    Friend BlankLines As Integer
    Friend TotalLines As Integer
    Friend ErrorCount As Integer
    Friend WarningCount As Integer
    Friend HintCount As Integer
    Friend NoteCount As Integer
    Friend TaskCount As Integer
    Friend MessageCount As Integer
    Friend OtherCount As Integer
    Friend UnknownCount As Integer
End Class
