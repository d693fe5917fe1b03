''' <summary>
''' Filled by StatisticsCommand. FileCount is added to a row's file count (1 for a counted
''' file); the other *Count fields hold code element tallies by kind.
''' </summary>
Friend Class StatisticsCounts
    Friend FileCount As Integer
    Friend CodeLines As Integer
    Friend CommentLines As Integer
    Friend BlankLines As Integer
    Friend TotalLines As Integer
    Friend ClassCount As Integer
    Friend ModuleCount As Integer
    Friend MethodCount As Integer
    Friend PropertyCount As Integer
    Friend InterfaceCount As Integer
    Friend StructureCount As Integer
    Friend EnumCount As Integer
    Friend DelegateCount As Integer
End Class
