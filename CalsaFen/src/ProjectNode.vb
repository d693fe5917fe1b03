' Wraps a StatisticsCommand as a CommandBase2 with normal activation and the statistics command
' kind.
Option Explicit On
Option Strict On

Friend NotInheritable Class ProjectNode
Inherits CommandBase2

Friend Sub New(ByVal command As StatisticsCommand)
    MyBase.New(command, AddInSupport.ActivationState.Normal, Definitions.CommandKind.Statistics)
End Sub

End Class
