Option Strict On
Option Explicit On
Imports System.Windows.Forms

Partial Class MainForm
    Inherits Form

    Private ReadOnly data As New DataGridView()
    Private ReadOnly results As New DataGridView()
    Private ReadOnly mode As New ComboBox()
    Private ReadOnly capacity As New NumericUpDown()
    Private ReadOnly summary As New Label()
    Private ReadOnly drawing As New Panel()
End Class
