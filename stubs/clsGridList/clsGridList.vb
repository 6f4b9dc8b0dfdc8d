' Stand-in for the grid-drawing library that wcMostActiveByPeriod draws its tables with: a
' working replacement with only the members the control calls, written from its callers. It
' keeps the cells, draws them on the Graphics it is given and hit-tests the mouse. Rows and
' columns count from 1; row 0 holds the captions of AddColumn, drawn above row 1 only while
' ColumnHeaderVisible is True.
Public Class clsGridList
    Public Event MouseOver(ByVal Row As Long, ByVal Col As Long, ByVal x As Single, ByVal y As Single)
    Public Event MouseLeave(ByVal Row As Long, ByVal Col As Long)

    Private m_Widths As List(Of Long) = New List(Of Long)
    Private m_Rows As List(Of List(Of clsCell)) = New List(Of List(Of clsCell))
    Private m_OverRow As Integer = 0, m_OverCol As Integer = 0

    Public Sub New()
        ' Row 0, the captions.
        Me.m_Rows.Add(New List(Of clsCell))
    End Sub

    Public Property LeftPos As Long
    Public Property TopPos As Long
    Public Property RowSel As Long
    Public Property ColSel As Long
    Public Property ColumnHeaderVisible As Boolean = True
    Public Property BackColor As Color
    Public Property Border As Boolean
    Public Property BorderColor As Color
    Public Property FontName As String
    Public Property FontSize As Integer
    ''' <summary>
    ''' The Graphics the host hands in; drawing uses the one passed to each Draw call.
    ''' </summary>
    Public Property gDC As Graphics

    Public Sub AddColumn(ByVal Caption As String, ByVal Width As Single)
        Me.m_Widths.Add(CLng(Width))

        For Each oRow As List(Of clsCell) In Me.m_Rows
            oRow.Add(New clsCell)
        Next

        Me.m_Rows(0)(Me.m_Widths.Count - 1).Text = Caption
    End Sub

    Public Sub AddItem(ByVal Text As String)
        Dim oRow As List(Of clsCell) = New List(Of clsCell)

        For i As Integer = 1 To Me.m_Widths.Count
            oRow.Add(New clsCell)
        Next

        Me.m_Rows.Add(oRow)
        Me.TextMatrix(Me.Rows, 1) = Text
    End Sub

    Public ReadOnly Property Rows() As Integer
        Get
            Return Me.m_Rows.Count - 1
        End Get
    End Property

    Public Property ColumnWidth(ByVal Col As Integer) As Long
        Get
            Return Me.m_Widths(Col - 1)
        End Get
        Set(ByVal Value As Long)
            Me.m_Widths(Col - 1) = Value
        End Set
    End Property

    Public ReadOnly Property RowHeight() As Single
        Get
            Using oFont As Font = New Font(Me.FontName, Me.FontSize)
                Return oFont.Height + 4
            End Using
        End Get
    End Property

    Public ReadOnly Property Width() As Long
        Get
            Return Me.m_Widths.Sum()
        End Get
    End Property

    Public ReadOnly Property Height() As Single
        Get
            Return (Me.Rows + If(Me.ColumnHeaderVisible, 1, 0)) * Me.RowHeight
        End Get
    End Property

    Private Function Cell(ByVal Row As Integer, ByVal Col As Integer) As clsCell
        Return Me.m_Rows(Row)(Col - 1)
    End Function

    ''' <summary>
    ''' A read below the last row gives "": SetFontColor reads one row past a full grid.
    ''' </summary>
    Public Property TextMatrix(ByVal Row As Integer, ByVal Col As Integer) As String
        Get
            If Row > Me.Rows Then
                Return ""
            End If

            Return Me.Cell(Row, Col).Text
        End Get
        Set(ByVal Value As String)
            Me.Cell(Row, Col).Text = Value
        End Set
    End Property

    Public Property ForeColorMatrix(ByVal Row As Integer, ByVal Col As Integer) As Color
        Get
            Return Me.Cell(Row, Col).ForeColor
        End Get
        Set(ByVal Value As Color)
            Me.Cell(Row, Col).ForeColor = Value
        End Set
    End Property

    Public Property BackColorMatrix(ByVal Row As Integer, ByVal Col As Integer) As Color
        Get
            Return Me.Cell(Row, Col).BackColor
        End Get
        Set(ByVal Value As Color)
            Me.Cell(Row, Col).BackColor = Value
        End Set
    End Property

    Public WriteOnly Property FontBoldMatrix(ByVal Row As Integer, ByVal Col As Integer) As Boolean
        Set(ByVal Value As Boolean)
            Me.Cell(Row, Col).Bold = Value
        End Set
    End Property

    Public WriteOnly Property TextUnderlineMatrix(ByVal Row As Integer, ByVal Col As Integer) As Boolean
        Set(ByVal Value As Boolean)
            Me.Cell(Row, Col).Underline = Value
        End Set
    End Property

    Public WriteOnly Property TextAlignMatrix(ByVal Row As Integer, ByVal Col As Integer) As TextAlign
        Set(ByVal Value As TextAlign)
            Me.Cell(Row, Col).Align = Value
        End Set
    End Property

    Public WriteOnly Property MergeColumnMatrix(ByVal Row As Integer, ByVal Col As Integer) As Integer
        Set(ByVal Value As Integer)
            Me.Cell(Row, Col).Merge = Value
        End Set
    End Property

    Public Sub DrawColumns(ByVal g As Graphics)
        If Me.ColumnHeaderVisible Then
            Me.DrawRow(0, g)
        End If
    End Sub

    Public Sub DrawRows(ByVal g As Graphics)
        For iRow As Integer = 1 To Me.Rows
            Me.DrawRow(iRow, g)
        Next
    End Sub

    Private Sub DrawRow(ByVal Row As Integer, ByVal g As Graphics)
        Dim iCol As Integer = 1

        Do While iCol <= Me.m_Widths.Count
            Me.DrawCell(Row, iCol, g)
            iCol += Math.Max(1, Me.Cell(Row, iCol).Merge)
        Loop
    End Sub

    ''' <summary>
    ''' Paints one cell where it stands: background, border, then the text in its colour, bold,
    ''' underline and alignment. A merged cell spans the widths of the columns it covers.
    ''' </summary>
    Public Sub DrawCell(ByVal Row As Integer, ByVal Col As Integer, ByVal g As Graphics)
        Dim oCell As clsCell = Me.Cell(Row, Col)
        Dim sngLeft As Single = Me.LeftPos
        Dim sngWidth As Single = 0
        Dim sngHeight As Single = Me.RowHeight

        For i As Integer = 1 To Math.Min(Col + oCell.Merge - 1, Me.m_Widths.Count)
            If i < Col Then
                sngLeft += Me.m_Widths(i - 1)
            Else
                sngWidth += Me.m_Widths(i - 1)
            End If
        Next

        Dim oRect As RectangleF = New RectangleF(sngLeft, Me.TopPos + (Row - 1 + If(Me.ColumnHeaderVisible, 1, 0)) * sngHeight, sngWidth, sngHeight)
        Dim iStyle As FontStyle = If(oCell.Bold, FontStyle.Bold, FontStyle.Regular) Or If(oCell.Underline, FontStyle.Underline, FontStyle.Regular)

        Using oBack As Brush = New SolidBrush(If(oCell.BackColor.IsEmpty, Me.BackColor, oCell.BackColor)), _
              oFore As Brush = New SolidBrush(oCell.ForeColor), _
              oFont As Font = New Font(Me.FontName, Me.FontSize, iStyle), _
              oFormat As StringFormat = New StringFormat
            g.FillRectangle(oBack, oRect)

            If Me.Border Then
                Using oPen As Pen = New Pen(Me.BorderColor)
                    g.DrawRectangle(oPen, oRect.X, oRect.Y, oRect.Width - 1, oRect.Height - 1)
                End Using
            End If

            If oCell.Align = TextAlign.RightBottom Then
                oFormat.Alignment = StringAlignment.Far
                oFormat.LineAlignment = StringAlignment.Far
            End If

            oRect.Inflate(-2, -1)
            g.DrawString(oCell.Text, oFont, oFore, oRect, oFormat)
        End Using
    End Sub

    ''' <summary>
    ''' Finds the cell under a point; row 0 is the caption row while it is shown.
    ''' </summary>
    Private Function HitTest(ByVal x As Single, ByVal y As Single, ByRef Row As Integer, ByRef Col As Integer) As Boolean
        Dim iBand As Integer = CInt(Math.Floor((y - Me.TopPos) / Me.RowHeight))
        Dim sngRight As Single = Me.LeftPos

        Row = iBand + If(Me.ColumnHeaderVisible, 0, 1)

        If x < Me.LeftPos OrElse iBand < 0 OrElse Row > Me.Rows Then
            Return False
        End If

        For Col = 1 To Me.m_Widths.Count
            sngRight += Me.m_Widths(Col - 1)
            If x < sngRight Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Selects the cell under the point and returns True; a point on no cell clears the
    ''' selection and returns False.
    ''' </summary>
    Public Function OnMouseDown(ByVal x As Single, ByVal y As Single) As Boolean
        Dim iRow As Integer, iCol As Integer
        Dim bHit As Boolean = Me.HitTest(x, y, iRow, iCol)

        Me.RowSel = If(bHit, iRow, 0)
        Me.ColSel = If(bHit, iCol, 0)

        Return bHit
    End Function

    ''' <summary>
    ''' Raises MouseLeave for the cell the pointer has left, then MouseOver for the cell under it.
    ''' </summary>
    Public Sub OnMouseOver(ByVal x As Single, ByVal y As Single)
        Dim iRow As Integer, iCol As Integer
        Dim bHit As Boolean = Me.HitTest(x, y, iRow, iCol)

        If Me.m_OverCol <> 0 AndAlso Not (bHit AndAlso iRow = Me.m_OverRow AndAlso iCol = Me.m_OverCol) Then
            RaiseEvent MouseLeave(Me.m_OverRow, Me.m_OverCol)
        End If

        Me.m_OverRow = If(bHit, iRow, 0)
        Me.m_OverCol = If(bHit, iCol, 0)

        If bHit Then
            RaiseEvent MouseOver(iRow, iCol, x, y)
        End If
    End Sub
End Class
