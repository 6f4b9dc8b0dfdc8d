''' <summary>
''' The data grid and the head grid of each of the four tables, by table index.
''' </summary>
Public Class clsGridListsCollection
    Public oGrids As List(Of clsGridList.clsGridList) = New List(Of clsGridList.clsGridList)
    Public oHeads As List(Of clsGridList.clsGridList) = New List(Of clsGridList.clsGridList)
End Class
