''' <summary>
''' One symbol in a period's list: its latest prices from the feed and the running measures.
''' </summary>
Public Class clsSymbol
    Public Property Symbol As String = ""
    Public Property Last As Double
    Public Property Prev As Double
    Public Property Chg As Double
    Public Property Ceiling As Double
    Public Property Floor As Double
    Public Property Volume As Double
    Public Property Value As Double
    Public Property BoardLot As Double
    Public Property IPO As Double
    ''' <summary>
    ''' Number of deals received since the list was last cleared.
    ''' </summary>
    Public Property Trade As Integer
    Public Property No As Integer
End Class
