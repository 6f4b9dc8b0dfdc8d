''' <summary>
''' The symbols of one period: Symbols in ranking order, dictSymbols by code.
''' </summary>
Public Class clsListOfSymbols
    Public Symbols As List(Of clsSymbol) = New List(Of clsSymbol)
    Public dictSymbols As Dictionary(Of String, clsSymbol) = New Dictionary(Of String, clsSymbol)

    Public Function CheckSymbolInList(ByVal strSymbol As String) As Boolean
        Return Me.dictSymbols.ContainsKey(strSymbol)
    End Function

    ''' <summary>
    ''' The symbol's current place in Symbols, which changes after every sort.
    ''' </summary>
    Public Function FindIndex(ByVal strSymbol As String) As Integer
        Return Me.Symbols.IndexOf(Me.dictSymbols(strSymbol))
    End Function
End Class
