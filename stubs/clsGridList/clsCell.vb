' Part of the stand-in for the grid-drawing library (see clsGridList.vb): what one cell holds.
' An empty BackColor means the grid's BackColor; Merge is the number of columns the cell spans.
Friend Class clsCell
    Public Text As String = ""
    Public ForeColor As Color = Color.Black
    Public BackColor As Color = Color.Empty
    Public Bold As Boolean
    Public Underline As Boolean
    Public Align As TextAlign = TextAlign.LeftTop
    Public Merge As Integer = 1
End Class
