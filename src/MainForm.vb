' Hosts the optimizer's working window: an editable item grid, a variant selector and capacity
' spinner, a result grid, a capacity bar drawing and a summary line. Each path that changes the
' data ends in Optimize. Optimize validates the grid through ReadItems, calls
' KnapsackSolver.Solve, and stores the items and the result as a pair in lastItems and current.
' DrawSolution paints only from that pair, so it shows the last successful run, or nothing after a
' failure. CSV export and import share a semicolon-separated, invariant-culture format whose
' quoting EscapeCsv and SplitCsv mirror.
Option Strict On
Option Explicit On
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Windows.Forms

Public Class MainForm

    ''' <summary>
    ''' Last successful solver result, paired with lastItems, whose indexes match its Counts array;
    ''' both are reset together on failure.
    ''' </summary>
    Private current As KnapsackResult
    Private lastItems As List(Of KnapsackItem)
    ''' <summary>
    ''' Captured once and used to read and display grid values, whereas CSV files always use the
    ''' invariant culture.
    ''' </summary>
    Private ReadOnly fmt As CultureInfo = CultureInfo.CurrentCulture

    Public Sub New()
        Text = "Knapsack Optimizer - Ricerca operativa"
        WindowState = FormWindowState.Maximized
        MinimumSize = New Size(900, 650)
        Font = New Font("Segoe UI", 10)
        BackColor = Color.FromArgb(244, 247, 251)
        ' The layout must exist before AddExamples, which fills the grid and runs a first
        ' optimization.
        BuildUI()
        AddExamples()
    End Sub

    ''' <summary>
    ''' Shared styling for the command-bar buttons; the click handler is wired here, so each caller
    ''' supplies only a caption and an action.
    ''' </summary>
    Private Function MakeButton(caption As String, action As EventHandler) As Button
        Dim b As New Button()
        b.Text = caption
        b.AutoSize = True
        b.MinimumSize = New Size(110, 36)
        b.Margin = New Padding(4)
        b.FlatStyle = FlatStyle.Flat
        b.BackColor = Color.FromArgb(31, 74, 130)
        b.ForeColor = Color.White
        b.FlatAppearance.BorderSize = 0
        AddHandler b.Click, action
        Return b
    End Function

    Private Sub BuildUI()
        Dim root As New TableLayoutPanel() With {
            .Dock = DockStyle.Fill,
            .ColumnCount = 1,
            .RowCount = 4,
            .Padding = New Padding(14)
        }
        ' Rows are a fixed title, a fixed command bar, the workspace taking all remaining height,
        ' and a fixed summary line.
        root.RowStyles.Add(New RowStyle(SizeType.Absolute, 55))
        root.RowStyles.Add(New RowStyle(SizeType.Absolute, 65))
        root.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        root.RowStyles.Add(New RowStyle(SizeType.Absolute, 55))
        Controls.Add(root)

        Dim title As New Label() With {
            .Text = "KNAPSACK OPTIMIZER  |  Problema dello zaino",
            .Dock = DockStyle.Fill,
            .Font = New Font("Segoe UI", 19, FontStyle.Bold),
            .ForeColor = Color.FromArgb(22, 53, 90),
            .TextAlign = ContentAlignment.MiddleLeft
        }
        root.Controls.Add(title, 0, 0)

        Dim command As New FlowLayoutPanel() With {.Dock = DockStyle.Fill}
        command.AutoScroll = True
        ' With wrapping off the commands stay on one line, and AutoScroll adds a horizontal
        ' scrollbar when the window is too narrow.
        command.WrapContents = False
        With command
            .Controls.Add(New Label() With {
                .Text = "Variante:", .AutoSize = True, .Margin = New Padding(5, 12, 3, 0)
            })
            mode.DropDownStyle = ComboBoxStyle.DropDownList
            ' Item order matters: Optimize casts SelectedIndex directly to KnapsackMode, so
            ' indexes 0, 1 and 2 map to the enum values in that order.
            mode.Items.AddRange(New Object() {"0/1 - un pezzo", "Limitato - quantità", "Illimitato"})
            mode.SelectedIndex = 0
            mode.Width = 185
            mode.Margin = New Padding(3, 7, 12, 0)
            .Controls.Add(mode)

            .Controls.Add(New Label() With {
                .Text = "Capacità:", .AutoSize = True, .Margin = New Padding(4, 12, 3, 0)
            })
            capacity.Minimum = 0
            ' The upper bound keeps Decimal.ToInt32 in Optimize within Integer range.
            capacity.Maximum = 200000
            capacity.Value = 8
            capacity.Width = 105
            capacity.Margin = New Padding(3, 7, 12, 0)
            .Controls.Add(capacity)
            .Controls.Add(MakeButton("Ottimizza", AddressOf Optimize))
            .Controls.Add(MakeButton("Aggiungi", AddressOf AddRow))
            .Controls.Add(MakeButton("Elimina", AddressOf DeleteRow))
            .Controls.Add(MakeButton("Importa CSV", AddressOf ImportCsv))
            .Controls.Add(MakeButton("Esporta CSV", AddressOf ExportCsv))
            .Controls.Add(MakeButton("Esempio", AddressOf ResetExample))
            .Controls.Add(MakeButton("Informazioni su", AddressOf ShowAbout))
        End With
        root.Controls.Add(command, 0, 1)

        Dim workspace As New SplitContainer() With {
            .Dock = DockStyle.Fill,
            .Orientation = Orientation.Vertical,
            .SplitterWidth = 8
        }
        ' Once the container is wider than 400 pixels, a splitter still under 100 pixels is moved
        ' to 52 percent (1000 pixels wide gives 520). A splitter at 100 or more is left alone.
        AddHandler workspace.SizeChanged, Sub()
                                              If (workspace.Width > 400 AndAlso workspace.SplitterDistance < 100) Then
                                                  workspace.SplitterDistance = CInt(workspace.Width * 0.52)
                                              End If
                                          End Sub
        root.Controls.Add(workspace, 0, 2)

        Dim itemsContainer As New TableLayoutPanel() With {
            .Dock = DockStyle.Fill,
            .RowCount = 2
        }
        itemsContainer.RowStyles.Add(New RowStyle(SizeType.Absolute, 36))
        itemsContainer.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        itemsContainer.Controls.Add(New Label() With {
            .Text = "OGGETTI DISPONIBILI", .Dock = DockStyle.Fill, .Font = New Font(Font, FontStyle.Bold)
        }, 0, 0)

        ConfigureGrid(data)
        data.AllowUserToAddRows = True
        ' ReadItems reads cells by position 0 to 3, so these columns must keep this order.
        data.Columns.Add("ItemName", "Oggetto")
        data.Columns.Add("Weight", "Peso (unità intere)")
        data.Columns.Add("Value", "Valore")
        data.Columns.Add("Quantity", "Quantità disponibile")
        itemsContainer.Controls.Add(data, 0, 1)
        workspace.Panel1.Controls.Add(itemsContainer)

        Dim resultContainer As New TableLayoutPanel() With {
            .Dock = DockStyle.Fill,
            .RowCount = 4
        }
        resultContainer.RowStyles.Add(New RowStyle(SizeType.Absolute, 36))
        ' The two percentage rows split the leftover height 48 to 52 between the result grid and
        ' the drawing.
        resultContainer.RowStyles.Add(New RowStyle(SizeType.Percent, 48))
        resultContainer.RowStyles.Add(New RowStyle(SizeType.Absolute, 34))
        resultContainer.RowStyles.Add(New RowStyle(SizeType.Percent, 52))

        resultContainer.Controls.Add(New Label() With {
            .Text = "SOLUZIONE OTTIMALE", .Dock = DockStyle.Fill, .Font = New Font(Font, FontStyle.Bold)
        }, 0, 0)
        ConfigureGrid(results)
        results.ReadOnly = True
        results.AllowUserToAddRows = False
        results.Columns.Add("SelectedName", "Oggetto")
        results.Columns.Add("SelectedCount", "Quantità")
        results.Columns.Add("SelectedWeight", "Peso totale")
        results.Columns.Add("SelectedValue", "Valore totale")
        resultContainer.Controls.Add(results, 0, 1)
        resultContainer.Controls.Add(New Label() With {
            .Text = "RAPPRESENTAZIONE DELLA CAPACITÀ", .Dock = DockStyle.Fill, .Font = New Font(Font, FontStyle.Bold)
        }, 0, 2)
        drawing.Dock = DockStyle.Fill
        drawing.BackColor = Color.White
        ' The drawing is repainted from current and lastItems whenever Optimize calls Invalidate.
        AddHandler drawing.Paint, AddressOf DrawSolution
        resultContainer.Controls.Add(drawing, 0, 3)
        workspace.Panel2.Controls.Add(resultContainer)

        summary.Dock = DockStyle.Fill
        summary.Font = New Font("Segoe UI", 12, FontStyle.Bold)
        summary.ForeColor = Color.FromArgb(22, 53, 90)
        summary.TextAlign = ContentAlignment.MiddleLeft
        summary.Text = "Inserisci gli oggetti e premi Ottimizza. I pesi e la capacità sono interi."
        root.Controls.Add(summary, 0, 3)
    End Sub
    Private Sub ShowAbout(ByVal sender As Object, ByVal e As EventArgs)
        ' Passing Me as owner lets the dialog's CenterParent position apply; Using disposes it
        ' once it closes.
        Using about As New AboutForm()
            about.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' Common look for the input and result grids: fill-sized columns, whole-row selection and no
    ''' row headers.
    ''' </summary>
    Private Sub ConfigureGrid(grid As DataGridView)
        grid.Dock = DockStyle.Fill
        grid.BackgroundColor = Color.White
        grid.BorderStyle = BorderStyle.None
        grid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        grid.RowHeadersVisible = False
        grid.AllowUserToResizeRows = False
        grid.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        grid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
    End Sub

    Private Sub AddExamples()
        data.Rows.Clear()
        ' Rows are name, weight, value and quantity. With capacity 8 in 0/1 mode, a hand check
        ' gives B plus D (weight 8, value 110) as the best pick.
        data.Rows.Add("A", 2, 30, 2)
        data.Rows.Add("B", 3, 40, 3)
        data.Rows.Add("C", 4, 50, 2)
        data.Rows.Add("D", 5, 70, 1)
        ' Runs the solver at once, so the example result and drawing are visible at startup.
        Optimize(Me, EventArgs.Empty)
    End Sub

    Private Sub ResetExample(sender As Object, e As EventArgs)
        ' Controls are reset before AddExamples because its Optimize call reads them.
        capacity.Value = 8
        mode.SelectedIndex = 0
        AddExamples()
    End Sub

    Private Sub AddRow(sender As Object, e As EventArgs)
        ' Defaults of 1 pass every ReadItems check, so a freshly added row never blocks
        ' optimization.
        data.Rows.Add("Nuovo", 1, 1, 1)
    End Sub

    Private Sub DeleteRow(sender As Object, e As EventArgs)
        ' The uncommitted new row is excluded because it cannot be removed. ToArray takes a
        ' snapshot, so the removals do not change the selection being enumerated. Rows are removed
        ' from the bottom up.
        For Each r As DataGridViewRow In data.SelectedRows.Cast(Of DataGridViewRow)().Where(Function(item) Not item.IsNewRow).OrderByDescending(Function(item) item.Index).ToArray()
            data.Rows.Remove(r)
        Next
    End Sub

    Private Function ReadItems() As List(Of KnapsackItem)
        ' Commits a cell still being edited, so its text is included in the read.
        data.EndEdit()
        Dim list As New List(Of KnapsackItem)()
        For Each r As DataGridViewRow In data.Rows
            If r.IsNewRow Then Continue For
            ' An empty or null name cell yields an empty string, which is accepted.
            Dim n As String = Convert.ToString(r.Cells(0).Value, fmt)
            Dim w As Integer
            ' Weight must be a positive integer. Any bad cell throws with a 1-based row number, so
            ' no partial list is ever returned.
            If Not Integer.TryParse(Convert.ToString(r.Cells(1).Value, fmt), w) OrElse w <= 0 Then
                Throw New ArgumentException($"Riga {r.Index + 1}: peso non valido (intero positivo).")
            End If
            Dim v As Decimal
            ' Parsed in the current culture with thousands separators allowed; negative values are
            ' rejected and zero is accepted.
            If Not Decimal.TryParse(Convert.ToString(r.Cells(2).Value, fmt), NumberStyles.Number, fmt, v) OrElse v < 0 Then
                Throw New ArgumentException($"Riga {r.Index + 1}: valore non valido.")
            End If
            Dim q As Integer
            ' Zero quantity is accepted; only negative or non-integer input fails.
            If Not Integer.TryParse(Convert.ToString(r.Cells(3).Value, fmt), q) OrElse q < 0 Then
                Throw New ArgumentException($"Riga {r.Index + 1}: quantità non valida.")
            End If
            list.Add(New KnapsackItem() With {.Name = n, .Weight = w, .Value = v, .Quantity = q})
        Next
        Return list
    End Function

    Private Sub Optimize(sender As Object, e As EventArgs)
        Try
            Dim items As List(Of KnapsackItem) = ReadItems()
            ' Counts in the result are indexed like items, which is why both are stored together
            ' below.
            Dim outcome As KnapsackResult = KnapsackSolver.Solve(items, Decimal.ToInt32(capacity.Value), CType(mode.SelectedIndex, KnapsackMode))
            ' State changes only after Solve returns, so a thrown exception goes to the Catch
            ' before anything is half-updated.
            lastItems = items
            current = outcome
            results.Rows.Clear()
            For i As Integer = 0 To items.Count - 1
                ' Only items chosen at least once are listed, with totals of count times the unit
                ' figure; A taken twice shows weight 4 and value 60.00.
                If outcome.Counts(i) > 0 Then results.Rows.Add(items(i).Name, outcome.Counts(i), items(i).Weight * outcome.Counts(i), (items(i).Value * outcome.Counts(i)).ToString("N2", fmt))
            Next
            ' Residuo is capacity minus used weight; capacity 8 fully used shows 0.
            summary.Text = $"Valore massimo: {outcome.TotalValue:N2}    |    Peso utilizzato: {outcome.TotalWeight} / {outcome.Capacity}    |    Residuo: {outcome.Capacity - outcome.TotalWeight}    |    Iterazioni: {outcome.Operations:N0}"
            drawing.Invalidate()
        Catch ex As Exception
            ' On any failure both result fields are cleared, so DrawSolution paints an empty area
            ' instead of a stale solution.
            current = Nothing
            lastItems = Nothing
            results.Rows.Clear()
            summary.Text = String.Empty
            drawing.Invalidate()
            MessageBox.Show(ex.Message, "Controllo dati", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub DrawSolution(sender As Object, e As PaintEventArgs)
        Dim g As Graphics = e.Graphics
        g.Clear(Color.White)
        If current Is Nothing OrElse lastItems Is Nothing Then Return
        ' The band is inset 22 pixels on each side but is never narrower than 10 pixels.
        Dim x As Integer = 22, y As Integer = 55, width As Integer = Math.Max(10, drawing.ClientSize.Width - 2 * x)
        Dim band As New Rectangle(x, y, width, 55)
        g.DrawString($"Capacità: {current.Capacity} | Utilizzata: {current.TotalWeight}", Font, Brushes.Black, x, 18)
        g.FillRectangle(Brushes.Gainsboro, band)
        ' A zero capacity skips the segments, which also avoids dividing by it.
        If current.Capacity > 0 Then
            Dim startX As Single = band.X
            Dim palette As Color() = {Color.SteelBlue, Color.SeaGreen, Color.IndianRed, Color.Goldenrod, Color.MediumPurple, Color.Teal}
            For i As Integer = 0 To lastItems.Count - 1
                Dim qty As Integer = current.Counts(i)
                If qty = 0 Then Continue For
                ' Computed as Long, so weight times quantity cannot overflow before scaling.
                Dim weight As Long = CLng(lastItems(i).Weight) * qty
                ' Each width is the item's share of capacity. With a 400-pixel band and capacity
                ' 8, weight 2 taken twice gives 200 pixels. Segments are laid left to right from
                ' startX.
                Dim segment As Single = CSng(CDbl(band.Width) * weight / current.Capacity)
                ' Colours repeat every six items, so item 6 reuses item 0's colour.
                Using br As New SolidBrush(palette(i Mod palette.Length))
                    g.FillRectangle(br, startX, band.Y, segment, band.Height)
                End Using
                ' Labels are drawn only on segments at least 45 pixels wide, where the text has
                ' room.
                If segment >= 45 Then
                    Using f As New Font(Font.FontFamily, 9, FontStyle.Bold)
                        g.DrawString(lastItems(i).Name & " ×" & qty, f, Brushes.White, startX + 4, band.Y + 17)
                    End Using
                End If
                startX += segment
            Next
        End If
        g.DrawRectangle(Pens.Gray, band)
        g.DrawString("Ogni segmento rappresenta il peso totale dell'oggetto selezionato.", Font, Brushes.DimGray, x, 130)
    End Sub

    Private Function EscapeCsv(ByVal s As String) As String
        ' Wraps the text in quotes and doubles inner quotes, which SplitCsv turns back into one:
        ' a"b becomes "a""b".
        Return """" & s.Replace("""", """""") & """"
    End Function

    Private Sub ExportCsv(sender As Object, e As EventArgs)
        Try
            ' Validates the grid before the dialog opens, so invalid data stops the export with
            ' the ReadItems message.
            Dim items As List(Of KnapsackItem) = ReadItems()
            Using dialog As New SaveFileDialog() With {
                .Filter = "CSV (*.csv)|*.csv",
                .FileName = "knapsack_oggetti.csv"
            }
                If dialog.ShowDialog() <> DialogResult.OK Then Return
                ' UTF-8 with a byte order mark; False overwrites any existing file.
                Using writer As New StreamWriter(dialog.FileName, False, New UTF8Encoding(True))
                    ' ImportCsv recognises this header by its first field.
                    writer.WriteLine("Oggetto;Peso;Valore;Quantita")
                    For Each item As KnapsackItem In items
                        writer.WriteLine(String.Join(";", {
                            EscapeCsv(item.Name),
                            item.Weight.ToString(CultureInfo.InvariantCulture),
                            item.Value.ToString(CultureInfo.InvariantCulture),
                            item.Quantity.ToString(CultureInfo.InvariantCulture)
                        }))
                    Next
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Esportazione")
        End Try
    End Sub

    ''' <summary>
    ''' Splits one line on semicolons outside quotes. A quote toggles quoting, and two quotes inside
    ''' a quoted field give one literal quote: "a;""b""" yields the single field a;"b". At least one
    ''' field is always returned, a trailing semicolon adds an empty field, and fields are not
    ''' trimmed.
    ''' </summary>
    Private Function SplitCsv(line As String) As List(Of String)
        Dim values As New List(Of String)()
        Dim current As New StringBuilder()
        Dim quoted As Boolean = False
        For i As Integer = 0 To line.Length - 1
            Dim ch As Char = line(i)
            If ch = """"c Then
                If quoted AndAlso i + 1 < line.Length AndAlso line(i + 1) = """"c Then
                    current.Append(""""c)
                    ' Skips the second quote of the pair; VB allows changing the For variable
                    ' inside the loop.
                    i += 1
                Else
                    quoted = Not quoted
                End If
            ElseIf ch = ";"c AndAlso Not quoted Then
                values.Add(current.ToString())
                current.Clear()
            Else
                current.Append(ch)
            End If
        Next
        ' An unterminated quote makes the whole line invalid.
        If quoted Then Throw New FormatException("Virgolette CSV non chiuse.")
        values.Add(current.ToString())
        Return values
    End Function

    Private Sub ImportCsv(sender As Object, e As EventArgs)
        Using dialog As New OpenFileDialog() With {.Filter = "CSV (*.csv)|*.csv"}
            If dialog.ShowDialog() <> DialogResult.OK Then Return
            Try
                Dim imported As New List(Of KnapsackItem)()
                Dim rows As String() = File.ReadAllLines(dialog.FileName, Encoding.UTF8)
                For i As Integer = 0 To rows.Length - 1
                    ' Blank lines are skipped but still counted, so error row numbers match the
                    ' file's physical lines.
                    If String.IsNullOrWhiteSpace(rows(i)) Then Continue For
                    Dim parts As List(Of String) = SplitCsv(rows(i))
                    ' A header is skipped only on the file's first line. A leading byte order mark
                    ' character is trimmed in case it remains on the first field.
                    If i = 0 AndAlso parts(0).Trim().TrimStart(ChrW(&HFEFF)).Equals("Oggetto", StringComparison.OrdinalIgnoreCase) Then Continue For
                    If parts.Count <> 4 Then Throw New FormatException($"Riga {i + 1}: sono richieste 4 colonne.")
                    Dim w As Integer, v As Decimal, q As Integer
                    ' Parsed in the invariant culture, as ExportCsv writes; no range checks are
                    ' made here.
                    If Not Integer.TryParse(parts(1), NumberStyles.Integer, CultureInfo.InvariantCulture, w) OrElse Not Decimal.TryParse(parts(2), NumberStyles.Number, CultureInfo.InvariantCulture, v) OrElse Not Integer.TryParse(parts(3), NumberStyles.Integer, CultureInfo.InvariantCulture, q) Then Throw New FormatException($"Riga {i + 1}: dati numerici non validi.")
                    imported.Add(New KnapsackItem() With {.Name = parts(0), .Weight = w, .Value = v, .Quantity = q})
                Next
                If imported.Count = 0 Then Throw New FormatException("Il file non contiene oggetti.")
                ' The result is discarded, and any exception this call raises skips the grid
                ' replacement, leaving the current rows untouched.
                KnapsackSolver.Solve(imported, 0, KnapsackMode.Bounded)
                ' The grid is replaced only after the whole file has parsed. Optimize then reruns
                ' with the current variant and capacity, revalidating through ReadItems.
                data.Rows.Clear()
                For Each item As KnapsackItem In imported
                    data.Rows.Add(item.Name, item.Weight, item.Value, item.Quantity)
                Next
                Optimize(Me, EventArgs.Empty)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Importazione CSV", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Using
    End Sub
End Class
