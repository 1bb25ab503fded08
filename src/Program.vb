' Starts the application: enables visual styles, shows the splash screen as a blocking modal
' dialog, then runs MainForm's message loop. An exception escaping either stage is shown with its
' full details.
Option Strict On
Option Explicit On
Imports System.Windows.Forms

Module Program
    <STAThread>
    Sub Main()
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)
        Try
            ' La schermata iniziale viene eseguita qui, all'interno del metodo Main.
            Using splash As New SplashForm()
                splash.ShowDialog()
            End Using
            Application.Run(New MainForm())
        Catch ex As Exception
            MessageBox.Show(ex.ToString(), "Errore di avvio - Knapsack Optimizer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
End Module
