' Forms run on one thread at a time, as in the program.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Reaches MainForm through its controls and answers modal dialogs as a user would.
''' </summary>
Module Ui

    Function OpenMain(culture As String) As MainForm
        Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo(culture)
        Dim form As New MainForm()
        form.Show()
        Return form
    End Function

    Function All(root As Control) As IEnumerable(Of Control)
        Return root.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(All(c)))
    End Function

    Sub Click(form As Form, caption As String)
        All(form).OfType(Of Button)().First(Function(b) b.Text = caption).PerformClick()
    End Sub

    Function Grid(form As Form, firstColumn As String) As DataGridView
        Return All(form).OfType(Of DataGridView)().First(Function(g) g.Columns(0).Name = firstColumn)
    End Function

    Function Cells(grid As DataGridView) As String()
        Return grid.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).
            Select(Function(r) String.Join(" ", r.Cells.Cast(Of DataGridViewCell)().Select(Function(c) Convert.ToString(c.Value, CultureInfo.InvariantCulture)))).ToArray()
    End Function

    ''' <summary>
    ''' Hands the first form titled title that opens to answer; the result tells whether one opened.
    ''' </summary>
    Function Answer(title As String, answerIt As Action(Of Form)) As Func(Of Boolean)
        Dim answered As Boolean = False
        Dim timer As New Timer() With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   Dim dialog = Application.OpenForms.Cast(Of Form)().ToArray().FirstOrDefault(Function(f) f.Text = title)
                                   If dialog Is Nothing Then Return
                                   timer.Stop()
                                   answered = True
                                   answerIt(dialog)
                               End Sub
        timer.Start()
        Return Function() answered
    End Function

    ''' <summary>
    ''' Types path into the file name box of Mono's file dialog and presses its button, "Open" or "Save".
    ''' </summary>
    Sub Choose(dialog As Form, path As String, button As String)
        All(dialog).OfType(Of ComboBox)().First(Function(c) c.DropDownStyle <> ComboBoxStyle.DropDownList).Text = path
        Click(dialog, button)
    End Sub

    ''' <summary>
    ''' The colours along one pixel row inside the capacity band, as DrawSolution paints it.
    ''' </summary>
    Function BandRow(form As Form) As Color()
        Dim panel = All(form).First(Function(c) c.GetType() Is GetType(Panel))
        Using picture As New Bitmap(panel.Width, panel.Height)
            panel.DrawToBitmap(picture, New Rectangle(0, 0, panel.Width, panel.Height))
            Return Enumerable.Range(23, panel.Width - 46).Select(Function(x) picture.GetPixel(x, 58)).ToArray()
        End Using
    End Function

    Function Width(row As Color(), colour As Color) As Integer
        Return row.Count(Function(c) c.ToArgb() = colour.ToArgb())
    End Function

End Module
