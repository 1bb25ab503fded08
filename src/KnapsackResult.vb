''' <summary>
''' Holds the solver output: chosen copies per input index, their totals, the capacity and the DP
''' step count.
''' </summary>
Public Class KnapsackResult

    Public Property Counts As Integer()

    Public Property TotalWeight As Integer

    Public Property TotalValue As Decimal

    Public Property Capacity As Integer

    Public Property Operations As Long

End Class
