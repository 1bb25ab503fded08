' Shows a borderless, topmost, centred splash window that closes itself three seconds after it
' first appears, or at once on a click. The constructor sets the window properties and wires the
' timer, Shown and Click events. OnPaint draws the frame, text and divider with GDI+ on each
' repaint.
Imports System.Drawing.Drawing2D

Public Class SplashForm

    ''' <summary>
    ''' The 3000 ms interval is counted from Shown, not from construction, because the timer is
    ''' started only there.
    ''' </summary>
    Private ReadOnly closeTimer As New Timer() With {
        .Interval = 3000
    }

    Public Sub New()

        Text = "Knapsack Optimizer - Avvio"
        FormBorderStyle = FormBorderStyle.None
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(650, 360)
        BackColor = Color.FromArgb(16, 36, 59)
        ShowInTaskbar = False
        TopMost = True
        DoubleBuffered = True

        AddHandler closeTimer.Tick, AddressOf OnTimerTick
        ' Starting the timer on Shown means loading time does not shorten the visible period.
        AddHandler Me.Shown, Sub(sender, e) closeTimer.Start()
        AddHandler Me.Click, Sub(sender, e) Me.Close()

    End Sub

    Private Sub OnTimerTick(sender As Object, e As EventArgs)

        ' The timer is stopped first so no further Tick fires while the form is closing.
        closeTimer.Stop()
        Close()

    End Sub

    ''' <summary>
    ''' All content is painted here instead of with controls, and DoubleBuffered keeps repaints from
    ''' flickering.
    ''' </summary>
    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)

        Dim graphics = e.Graphics
        graphics.SmoothingMode = SmoothingMode.AntiAlias

        Dim titleColor = Color.FromArgb(230, 187, 100)

        Using titleBrush As New SolidBrush(titleColor)
            Using bodyBrush As New SolidBrush(Color.White)
                Using footerBrush As New SolidBrush(Color.FromArgb(201, 211, 223))
                    Using borderPen As New Pen(titleColor, 2)
                        ' The frame is inset 12 px. With width 650, 650-25=625 puts its right edge
                        ' at 637, leaving the 2 px pen inside the client area.
                        graphics.DrawRectangle(borderPen, 12, 12, ClientSize.Width - 25, ClientSize.Height - 25)

                        Using titleFont As New Font("Segoe UI", 27, FontStyle.Bold)
                            Using subtitleFont As New Font("Segoe UI", 13, FontStyle.Regular)
                                Using authorFont As New Font("Segoe UI", 18, FontStyle.Bold)
                                    Using footerFont As New Font("Segoe UI", 10, FontStyle.Regular)
                                        Using format As New StringFormat() With {
                                        .Alignment = StringAlignment.Center,
                                        .LineAlignment = StringAlignment.Center
                                    }

                                        ' The text rectangles span x 20 to 630 and are tied to the
                                        ' fixed 650×360 client size, so changing ClientSize means
                                        ' changing these too.
                                        graphics.DrawString("KNAPSACK OPTIMIZER", titleFont, titleBrush, New RectangleF(20, 47, 610, 58), format)
                                        graphics.DrawString("Algoritmo dello zaino - Ricerca Operativa", subtitleFont, bodyBrush, New RectangleF(20, 107, 610, 32), format)
                                        ' The divider reuses the border pen, so it has the same
                                        ' colour and width.
                                        graphics.DrawLine(borderPen, 120, 155, 530, 155)
                                        graphics.DrawString("Progettato e sviluppato da", subtitleFont, bodyBrush, New RectangleF(20, 177, 610, 30), format)
                                        graphics.DrawString("Ing. Paolo Bianchi", authorFont, titleBrush, New RectangleF(20, 211, 610, 42), format)
                                        graphics.DrawString("© 2026 Paolo Bianchi - Tutti i diritti riservati", footerFont, footerBrush, New RectangleF(20, 273, 610, 24), format)
                                        graphics.DrawString("www.paolobianchi.example", footerFont, footerBrush, New RectangleF(20, 298, 610, 24), format)
                                        End Using

                                    End Using
                                End Using
                            End Using
                        End Using
                    End Using
                End Using
            End Using
        End Using

    End Sub

End Class
