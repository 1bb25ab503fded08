Option Strict On
Option Explicit On

''' <summary>
''' Rappresenta un oggetto che può essere inserito nello zaino (Knapsack).
''' </summary>
Public Class KnapsackItem
    ''' <summary>
    ''' Costruisce un nuovo elemento con nome vuoto e quantità impostata a 1.
    ''' </summary>
    Public Sub New()
        ' Name starts empty rather than Nothing. Positive weight is not enforced by this class;
        ' MainForm.ReadItems rejects zero or negative weights from the grid.
        Name = ""
        Quantity = 1
    End Sub
    ''' <summary>
    ''' Nome dell'oggetto.
    ''' </summary>
    Public Property Name As String
    ''' <summary>
    ''' Peso intero positivo
    ''' </summary>
    Public Property Weight As Integer
    ''' <summary>
    ''' Valore unitario dell'oggetto.
    ''' </summary>
    Public Property Value As Decimal
    ''' <summary>
    ''' Numero massimo di volte in cui l'oggetto può essere selezionato.
    ''' </summary>
    Public Property Quantity As Integer
End Class
