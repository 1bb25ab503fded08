''' <summary>
''' Solves the knapsack problem with dynamic programming over every exact total weight from 0 to
''' capacity. Three parallel arrays hold the state: the best value per weight, whether that weight
''' is reachable, and a trace node recording the last choice. Unbounded mode runs a forward pass per
''' item, so an item can be reused. Zero-one and bounded modes split each item's allowed copies into
''' binary bundles and run a backward 0/1 pass over them. Afterwards the best reachable weight is
''' picked and its trace chain is walked to total the copies per item.
''' </summary>
Public NotInheritable Class KnapsackSolver
    ''' <summary>
    ''' A private constructor prevents instances; only the shared Solve is used.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Function Solve(items As List(Of KnapsackItem), capacity As Integer, mode As KnapsackMode) As KnapsackResult
        ' The upper bound limits the size of the three capacity-length arrays allocated below.
        If capacity < 0 OrElse capacity > 200000 Then

            Throw New ArgumentException("La capacità deve essere compresa tra 0 e 200000.")

        End If

        If items Is Nothing OrElse items.Count = 0 Then

            Throw New ArgumentException("Inserire almeno un oggetto.")

        End If

        If items.Count > 500 Then

            Throw New ArgumentException("Massimo 500 tipi di oggetti.")

        End If

        For Each item In items

            If String.IsNullOrWhiteSpace(item.Name) Then

                Throw New ArgumentException("Ogni oggetto deve avere un nome.")

            End If

            ' A positive weight is required because bounded mode divides capacity by it and both
            ' passes index i minus the weight.
            If item.Weight <= 0 Then

                Throw New ArgumentException("I pesi devono essere interi positivi.")

            End If

            If item.Value < 0D Then

                Throw New ArgumentException("I valori non possono essere negativi.")

            End If

            If item.Quantity < 0 Then

                Throw New ArgumentException("Le quantità non possono essere negative.")

            End If

        Next

        ' dp(w) is the best value whose total weight is exactly w, and it is meaningful only where
        ' reachable(w) is True.
        Dim dp(0 To capacity) As Decimal
        Dim reachable(0 To capacity) As Boolean
        ' Nodes share their Previous tails, so each weight's selection is a persistent linked list
        ' rather than a copied array.
        Dim trace(0 To capacity) As TraceNode

        ' Only weight 0 starts reachable, with value 0 and a Nothing trace, meaning an empty
        ' selection.
        reachable(0) = True
        Dim operations As Long = 0

        If mode = KnapsackMode.Unbounded Then
            For itemIndex = 0 To items.Count - 1

                Dim item = items(itemIndex)

                If item.Weight <= capacity Then

                    ' The ascending order lets dp(i - weight) already include this item. With
                    ' weight 3 and capacity 6, i=6 extends i=3, giving two copies.
                    For i = item.Weight To capacity

                        operations += 1

                        If reachable(i - item.Weight) Then

                            Dim candidate As Decimal = dp(i - item.Weight) + item.Value

                            ' The strict comparison keeps the earlier-found selection when values
                            ' tie.
                            If Not reachable(i) OrElse candidate > dp(i) Then

                                dp(i) = candidate
                                reachable(i) = True
                                trace(i) = New TraceNode() With {
                                .Previous = trace(i - item.Weight),
                                .ItemIndex = itemIndex,
                                .Count = 1
                            }

                            End If

                        End If

                    Next

                End If

            Next

        Else

            Dim bundles As New List(Of Bundle)()

            For itemIndex = 0 To items.Count - 1

                Dim item = items(itemIndex)
                ' Copies beyond capacity \ weight cannot fit. For example, quantity 10, weight 4
                ' and capacity 20 give 5. A quantity of 0 yields no bundles.
                Dim copies As Integer = If(mode = KnapsackMode.ZeroOne, 1, Math.Min(item.Quantity, capacity \ item.Weight))
                Dim power As Integer = 1

                ' Bundle sizes run 1, 2, 4… with the remainder last. For 5 copies this gives 1, 2,
                ' 2, whose subsets sum to every count from 0 to 5.
                While copies > 0

                    Dim count As Integer = Math.Min(power, copies)

                    bundles.Add(New Bundle() With {
                    .Index = itemIndex,
                    .Weight = item.Weight * count,
                    .Value = item.Value * count,
                    .Count = count
                })

                    copies -= count

                    ' Doubling stops near Integer.MaxValue so power cannot overflow.
                    If power <= Integer.MaxValue \ 2 Then

                        power *= 2

                    End If

                End While

            Next

            For Each bundle In bundles

                ' The descending order uses each bundle at most once per weight. A bundle heavier
                ' than capacity makes this range empty and is skipped.
                For i = capacity To bundle.Weight Step -1

                    operations += 1

                    If reachable(i - bundle.Weight) Then

                        Dim candidate As Decimal = dp(i - bundle.Weight) + bundle.Value

                        If Not reachable(i) OrElse candidate > dp(i) Then

                            dp(i) = candidate
                            reachable(i) = True
                            trace(i) = New TraceNode() With {
                            .Previous = trace(i - bundle.Weight),
                            .ItemIndex = bundle.Index,
                            .Count = bundle.Count
                        }

                        End If

                    End If

                Next

            Next

        End If

        Dim bestWeight As Integer = 0

        ' The scan starts from the empty selection at weight 0 and moves only on a strictly
        ' greater value, so ties go to the lightest weight.
        For weight = 1 To capacity

            If reachable(weight) AndAlso dp(weight) > dp(bestWeight) Then

                bestWeight = weight

            End If

        Next

        ' Counts are indexed like the items list, and items never chosen stay 0.
        Dim counts(0 To items.Count - 1) As Integer
        Dim node = trace(bestWeight)

        ' The walk sums each node's Count into its item. It ends at the Nothing trace inherited
        ' from weight 0.
        While Not node Is Nothing

            counts(node.ItemIndex) += node.Count
            node = node.Previous

        End While

        Return New KnapsackResult() With {
            .Counts = counts,
            .TotalWeight = bestWeight,
            .TotalValue = dp(bestWeight),
            .Capacity = capacity,
            .Operations = operations
        }

    End Function

    ''' <summary>
    ''' A bundle is Count copies of item Index, treated as one 0/1 item with the combined weight and
    ''' value.
    ''' </summary>
    Private Class Bundle

        Public Index As Integer

        Public Weight As Integer

        Public Value As Decimal

        Public Count As Integer

    End Class

    ''' <summary>
    ''' A trace node is one step of a selection. Previous is the node of the weight this step
    ''' extended.
    ''' </summary>
    Private Class TraceNode

        Public Previous As TraceNode

        Public ItemIndex As Integer

        Public Count As Integer

    End Class

End Class
