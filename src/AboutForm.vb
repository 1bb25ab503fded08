' Builds a fixed-size information dialog whose dark client area is filled by one centred label
' with the product description and credits. It has no behaviour of its own: the caller shows it
' modally and disposes it.
Option Strict On
Option Explicit On
Imports System.Drawing
Imports System.Windows.Forms

Public Class AboutForm

    Public Sub New()
        Text = "Informazioni su Knapsack Optimizer"
        ' CenterParent takes effect when the dialog is shown with an owner, as MainForm.ShowAbout
        ' does.
        StartPosition = FormStartPosition.CenterParent
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(510, 285)
        BackColor = Color.FromArgb(16, 36, 59)

        ' Docked to fill the fixed 510 by 285 area, so the text stays centred both ways.
        Dim label As New Label With {
            .Dock = DockStyle.Fill,
            .ForeColor = Color.FromArgb(230, 187, 100),
            .Font = New Font("Segoe UI", 12),
            .TextAlign = ContentAlignment.MiddleCenter,
            .Text = "KNAPSACK OPTIMIZER 1.0" & Environment.NewLine &
                    "Algoritmo dello zaino: 0/1, limitato e illimitato" & Environment.NewLine & Environment.NewLine &
                    "Progettato e sviluppato da" & Environment.NewLine &
                    "Ing. Mario Rossi" & Environment.NewLine & Environment.NewLine &
                    "© 2026 Mario Rossi" & Environment.NewLine &
                    "www.mariorossi.example"
        }
        Controls.Add(label)
    End Sub
End Class
