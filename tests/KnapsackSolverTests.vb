''' <summary>
''' The rules of KnapsackSolver that the Ottimizza jobs rest on.
''' </summary>
Public Class KnapsackSolverTests

    ''' <summary>
    ''' Builds an item with all four fields set, so each case below starts from a valid item and
    ''' changes one field at a time.
    ''' </summary>
    Private Shared Function Item(name As String, weight As Integer, value As Decimal, quantity As Integer) As KnapsackItem
        Return New KnapsackItem() With {.Name = name, .Weight = weight, .Value = value, .Quantity = quantity}
    End Function

    <Fact>
    Public Sub SolveRefusesBadArguments()
        Dim good = Item("A", 1, 1, 1)
        ' Each tuple holds the items, the capacity and the exact message expected; every case
        ' breaks one limit, with capacity 5 and item "A" valid otherwise.
        Dim cases = {
            (New List(Of KnapsackItem) From {good}, -1, "La capacità deve essere compresa tra 0 e 200000."),
            (New List(Of KnapsackItem) From {good}, 200001, "La capacità deve essere compresa tra 0 e 200000."),
            (New List(Of KnapsackItem)(), 5, "Inserire almeno un oggetto."),
            (Enumerable.Repeat(good, 501).ToList(), 5, "Massimo 500 tipi di oggetti."),
            (New List(Of KnapsackItem) From {Item(" ", 1, 1, 1)}, 5, "Ogni oggetto deve avere un nome."),
            (New List(Of KnapsackItem) From {Item("A", 0, 1, 1)}, 5, "I pesi devono essere interi positivi."),
            (New List(Of KnapsackItem) From {Item("A", 1, -1, 1)}, 5, "I valori non possono essere negativi."),
            (New List(Of KnapsackItem) From {Item("A", 1, 1, -1)}, 5, "Le quantità non possono essere negative.")
        }
        For Each c In cases
            ' The message text is compared exactly, so the wording thrown by Solve is part of what
            ' is checked; ZeroOne mode is used for every case.
            Assert.Equal(c.Item3, Assert.Throws(Of ArgumentException)(Function() KnapsackSolver.Solve(c.Item1, c.Item2, KnapsackMode.ZeroOne)).Message)
        Next
        ' Both upper limits together are accepted: 500 items of weight 1 fit under capacity
        ' 200000, so the total weight is 500.
        Assert.Equal(500, KnapsackSolver.Solve(Enumerable.Repeat(good, 500).ToList(), 200000, KnapsackMode.ZeroOne).TotalWeight)
    End Sub

    <Fact>
    Public Sub ZeroOneTakesOneCopyWhateverTheQuantity()
        ' A has quantity 4 and B quantity 0, yet ZeroOne counts one copy of each: weight 2 fits
        ' capacity 10 and the value is 5 + 1 = 6.
        Dim result = KnapsackSolver.Solve(New List(Of KnapsackItem) From {Item("A", 1, 5, 4), Item("B", 1, 1, 0)}, 10, KnapsackMode.ZeroOne)
        Assert.Equal({1, 1}, result.Counts)
        Assert.Equal(6D, result.TotalValue)
    End Sub

    <Fact>
    Public Sub BoundedTakesExactlyTheCopiesThatFitAndNoneOfQuantityZero()
        Dim items = New List(Of KnapsackItem) From {Item("A", 1, 5, 13), Item("B", 1, 9, 0)}
        Dim result = KnapsackSolver.Solve(items, 100, KnapsackMode.Bounded)
        ' Capacity 100 exceeds A's 13 copies of weight 1, so all 13 are taken, while B's quantity
        ' 0 keeps it out despite its higher value.
        Assert.Equal({13, 0}, result.Counts)
        ' Bundles of 1, 2, 4 and 6 copies run 100 + 99 + 97 + 95 iterations.
        Assert.Equal(391L, result.Operations)
        ' With capacity 6, only six of A's thirteen copies fit.
        Assert.Equal({6, 0}, KnapsackSolver.Solve(items, 6, KnapsackMode.Bounded).Counts)
    End Sub

    <Fact>
    Public Sub TiesGoToTheLighterLoad()
        Dim items = New List(Of KnapsackItem) From {Item("Heavy", 3, 10, 1), Item("Light", 2, 10, 1)}
        ' Heavy weighs 3 and Light 2, and together they weigh 5 > 4, so each alone gives value 10
        ' and the tie goes to the smaller weight.
        Dim result = KnapsackSolver.Solve(items, 4, KnapsackMode.ZeroOne)
        Assert.Equal({0, 1}, result.Counts)
        Assert.Equal(2, result.TotalWeight)
    End Sub

    <Fact>
    Public Sub ZeroCapacityTakesNothingWithoutIterations()
        Dim result = KnapsackSolver.Solve(New List(Of KnapsackItem) From {Item("A", 1, 5, 2)}, 0, KnapsackMode.Unbounded)
        Assert.Equal({0}, result.Counts)
        Assert.Equal(0D, result.TotalValue)
        ' Zero operations shows that capacity 0 runs no iterations at all, even in Unbounded mode.
        Assert.Equal(0L, result.Operations)
    End Sub

End Class
