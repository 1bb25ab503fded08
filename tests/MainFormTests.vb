''' <summary>
''' One test a job, driven through the controls of the program's own forms.
''' </summary>
Public Class MainFormTests

    Private Shared Sub SetCapacityAndMode(form As Form, capacity As Integer, mode As Integer)
        ' Single requires exactly one NumericUpDown and one ComboBox on the form; mode is the
        ' combo index, and the tests below use 0, 1 and 2 for the zero-one, bounded and unbounded
        ' runs their names describe.
        All(form).OfType(Of NumericUpDown)().Single().Value = capacity
        All(form).OfType(Of ComboBox)().Single().SelectedIndex = mode
    End Sub

    Private Shared Function Summary(form As Form) As String
        ' The summary label is found by its text prefix, so this fails unless exactly one label
        ' starts with "Valore massimo".
        Return All(form).OfType(Of Label)().Single(Function(l) l.Text.StartsWith("Valore massimo")).Text
    End Function

    <Fact>
    Public Sub StartShowsTheSplashThenTheSolvedExample()
        Using splash As New SplashForm()
            Dim clock = Diagnostics.Stopwatch.StartNew()
            splash.ShowDialog()
            ' Nobody clicks the first splash, so it must close by itself after about three
            ' seconds; the 6000 ms bound leaves room for a slow run.
            Assert.InRange(clock.ElapsedMilliseconds, 2900, 6000)
        End Using
        Using splash As New SplashForm()
            ' Answer finds the splash by its own title and raises the protected Control.OnClick
            ' through reflection, standing in for a user's click.
            Dim clicked = Answer(splash.Text, Sub(s) GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(s, {EventArgs.Empty}))
            Dim clock = Diagnostics.Stopwatch.StartNew()
            splash.ShowDialog()
            Assert.True(clicked())
            ' A click must close the splash well before it would close by itself.
            Assert.True(clock.ElapsedMilliseconds < 2000)
        End Using
        Using form = OpenMain("")
            ' With no action, the main form opens with the example already solved: one copy each
            ' of B and D, weights 3 + 5 = 8.
            Assert.Equal({"B 1 3 40.00", "D 1 5 70.00"}, Cells(Grid(form, "SelectedName")))
            Assert.StartsWith("Valore massimo: 110.00", Summary(form))
        End Using
    End Sub

    <Fact>
    Public Sub OptimizeZeroOneListsTheLoadAndDrawsOneSegmentPerItem()
        Using form = OpenMain("")
            SetCapacityAndMode(form, 10, 0)
            Click(form, "Ottimizza")
            ' Capacity 10 in mode 0 takes A, B and D: weights 2 + 3 + 5 = 10, values 30 + 40 + 70
            ' = 140.
            Assert.Equal({"A 1 2 30.00", "B 1 3 40.00", "D 1 5 70.00"}, Cells(Grid(form, "SelectedName")))
            ' Each item runs capacity − weight + 1 iterations: 9 + 8 + 7 + 6 = 30 for weights 2 to
            ' 5.
            Assert.Equal("Valore massimo: 140.00    |    Peso utilizzato: 10 / 10    |    Residuo: 0    |    Iterazioni: 30", Summary(form))
            Dim row = BandRow(form)
            ' The band spans capacity 10, so one unit of weight is (row.Length + 1) / 10 pixels;
            ' each segment's pixel count must match its weight times this unit within a pixel or
            ' two, and C, which is not taken, has none.
            Dim unit = (row.Length + 1) / 10.0
            Assert.InRange(Width(row, Color.SteelBlue), 2 * unit - 2, 2 * unit + 1)
            Assert.InRange(Width(row, Color.SeaGreen), 3 * unit - 1, 3 * unit + 1)
            Assert.Equal(0, Width(row, Color.IndianRed))
            Assert.InRange(Width(row, Color.Goldenrod), 5 * unit - 1, 5 * unit + 1)
        End Using
    End Sub

    <Fact>
    Public Sub OptimizeBoundedTakesNoMoreCopiesThanTheQuantity()
        Using form = OpenMain("")
            SetCapacityAndMode(form, 8, 1)
            Click(form, "Ottimizza")
            Assert.StartsWith("Valore massimo: 110.00", Summary(form))
            Assert.EndsWith("Iterazioni: 40", Summary(form))
            ' Maps each item name to its quantity in column 3, skipping the grid's new-row
            ' placeholder.
            Dim quantities = Grid(form, "ItemName").Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).ToDictionary(Function(r) CStr(r.Cells(0).Value), Function(r) CInt(r.Cells(3).Value))
            For Each r As DataGridViewRow In Grid(form, "SelectedName").Rows
                ' Each selected count in column 1 must be at least 1 and at most that item's
                ' quantity.
                Assert.InRange(CInt(r.Cells(1).Value), 1, quantities(CStr(r.Cells(0).Value)))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub OptimizeUnboundedTakesTheBestItemAsOftenAsItFits()
        Using form = OpenMain("")
            SetCapacityAndMode(form, 8, 2)
            Click(form, "Ottimizza")
            ' A has the best value per weight (15, against about 13.3, 12.5 and 14), so 8 / 2 = 4
            ' copies give 120.
            Assert.Equal({"A 4 8 120.00"}, Cells(Grid(form, "SelectedName")))
        End Using
    End Sub

    <Fact>
    Public Sub OptimizeWarnsOfBadDataAndClearsTheResult()
        Using form = OpenMain("")
            Dim data = Grid(form, "ItemName")
            ' Row 1 gets weight 0, then quantity −1; "Esempio" restores valid data before each bad
            ' edit.
            For Each bad In {New With {.Column = 1, .Value = 0}, New With {.Column = 3, .Value = -1}}
                Click(form, "Esempio")
                data.Rows(1).Cells(bad.Column).Value = bad.Value
                ' Answer is armed before the click, because the warning is modal and Click does
                ' not return until the timer closes it.
                Dim warned = Answer("Controllo dati", Sub(d) d.Close())
                Click(form, "Ottimizza")
                Assert.True(warned())
                Assert.Empty(Cells(Grid(form, "SelectedName")))
                ' Every pixel along the band row is white, so no segment is left drawn.
                Assert.All(BandRow(form), Sub(c) Assert.Equal(Color.White.ToArgb(), c.ToArgb()))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub AddAppendsANewRowAndDeleteRemovesTheSelectedOnes()
        Using form = OpenMain("")
            Dim data = Grid(form, "ItemName")
            Click(form, "Aggiungi")
            ' A new row gets the name "Nuovo" and 1 for weight, value and quantity.
            Assert.Equal("Nuovo 1 1 1", Cells(data).Last())
            data.SelectAll()
            Click(form, "Elimina")
            Assert.Empty(Cells(data))
            ' Once every item is deleted, only the placeholder new row remains.
            Assert.True(data.Rows(0).IsNewRow)
        End Using
    End Sub

    <Fact>
    Public Sub ExampleRestoresTheItemsCapacityAndMode()
        Using form = OpenMain("")
            ' Capacity, mode and items are all changed first, so each check below shows that
            ' "Esempio" restores it.
            SetCapacityAndMode(form, 3, 2)
            Grid(form, "ItemName").Rows.RemoveAt(0)
            Click(form, "Esempio")
            Assert.Equal({"A 2 30 2", "B 3 40 3", "C 4 50 2", "D 5 70 1"}, Cells(Grid(form, "ItemName")))
            Assert.Equal(8D, All(form).OfType(Of NumericUpDown)().Single().Value)
            Assert.Equal(0, All(form).OfType(Of ComboBox)().Single().SelectedIndex)
            Assert.Equal({"B 1 3 40.00", "D 1 5 70.00"}, Cells(Grid(form, "SelectedName")))
        End Using
    End Sub

    <Fact>
    Public Sub ImportReplacesTheItemsAndRefusesABadFile()
        Dim path = IO.Path.GetTempFileName()
        Using form = OpenMain("")
            Dim data = Grid(form, "ItemName")
            ' The second line has a quoted name holding a semicolon and doubled quotes, and the
            ' header line must be skipped.
            File.WriteAllLines(path, {"Oggetto;Peso;Valore;Quantita", """Sale; """"fino"""""";2;10.5;1", "Pepe;3;4;2"})
            Answer("Open", Sub(d) Choose(d, path, "Open"))
            Click(form, "Importa CSV")
            Assert.Equal({"Sale; ""fino"" 2 10.5 1", "Pepe 3 4 2"}, Cells(data))
            ' Capacity 8 holds both imported items (2 + 3), one copy each.
            Assert.Equal({"Sale; ""fino"" 1 2 10.50", "Pepe 1 3 4.00"}, Cells(Grid(form, "SelectedName")))
            ' One line has only three fields and the other leaves a quote open; each must raise a
            ' warning and leave the items imported before unchanged.
            For Each bad In {"Pepe;3;4", "Pepe;3;4;""2"}
                File.WriteAllLines(path, {bad})
                Answer("Open", Sub(d) Choose(d, path, "Open"))
                Dim warned = Answer("Importazione CSV", Sub(d) d.Close())
                Click(form, "Importa CSV")
                Assert.True(warned())
                Assert.Equal({"Sale; ""fino"" 2 10.5 1", "Pepe 3 4 2"}, Cells(data))
            Next
        End Using
        File.Delete(path)
    End Sub

    <Fact>
    Public Sub ExportWritesInvariantNumbersThatImportReadsBack()
        Dim path = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".csv")
        ' it-IT writes decimals with a comma, so "12.5" in the file shows that export ignores the
        ' current culture.
        Using form = OpenMain("it-IT")
            Dim data = Grid(form, "ItemName")
            data.Rows(0).Cells(0).Value = "A; ""uno"""
            data.Rows(0).Cells(2).Value = 12.5D
            Dim before = Cells(data)
            Answer("Save As", Sub(d) Choose(d, path, "Save"))
            Click(form, "Esporta CSV")
            ' Export writes the header first, quotes every name and doubles any quotes inside it.
            Assert.Equal({"Oggetto;Peso;Valore;Quantita", """A; """"uno"""""";2;12.5;2", """B"";3;40;3", """C"";4;50;2", """D"";5;70;1"}, File.ReadAllLines(path))
            data.Rows.Clear()
            Answer("Open", Sub(d) Choose(d, path, "Open"))
            Click(form, "Importa CSV")
            ' Importing the exported file must reproduce the exact cell text of the grid before
            ' export.
            Assert.Equal(before, Cells(data))
        End Using
        File.Delete(path)
    End Sub

    <Fact>
    Public Sub AboutOpensOverTheMainWindowAndCloses()
        Using form = OpenMain("")
            Dim owner As Form = Nothing
            Dim shown = Answer("Informazioni su Knapsack Optimizer", Sub(d)
                                                                          owner = d.Owner
                                                                          d.Close()
                                                                      End Sub)
            Click(form, "Informazioni su")
            Assert.True(shown())
            ' The about dialog must be owned by the main form.
            Assert.Same(form, owner)
        End Using
    End Sub

End Class
