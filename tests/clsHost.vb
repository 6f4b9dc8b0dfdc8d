<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Hosts the control the way a program does: a shown Form, Rows and the colours, then
''' LoadControl. It records the control's events and raises mouse events on its controls the way
''' Windows Forms does.
''' </summary>
Public Class clsHost
    Implements IDisposable

    Public WithEvents Ctl As wcMostActiveByPeriod
    Public oForm As Form = New Form
    Public lstEvents As List(Of String) = New List(Of String)

    Public Sub New(Optional ByVal iType As MostActType = MostActType.Value, Optional ByVal bLoad As Boolean = True)
        ' Placed off the screen, so the real pointer sends it no mouse events.
        Me.oForm.StartPosition = FormStartPosition.Manual
        Me.oForm.Bounds = New Rectangle(3000, 3000, 1160, 700)
        Me.Ctl = New wcMostActiveByPeriod

        With Me.Ctl
            .Dock = DockStyle.Fill
            .Rows = 5
            .MostActiveType = iType
            .BgColor = Color.Black
            .GridColor = Color.Gray
            .UpColor = Color.Lime
            .DownColor = Color.Red
            .NoChgColor = Color.Yellow
            .CeilingColor = Color.Cyan
            .FloorColor = Color.Magenta
            .ValueColor = Color.Gold
            .VolumeColor = Color.Wheat
            .HeaderBgColor = Color.Navy
            .SubHeaderBgColor = Color.DarkSlateGray
            .FontHeaderColor = Color.Orange
            .SortHeaderBgColor = Color.DarkGreen
        End With

        Me.oForm.Controls.Add(Me.Ctl)
        Me.oForm.Show()

        If bLoad Then
            Me.Ctl.LoadControl()
        End If

        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' An LE line in the feed's layout:
    ''' LE|symbol|last|previous close|change|trade volume|IPO price|-|board lot|-|ceiling|floor|-
    ''' </summary>
    Public Shared Function LE(ByVal strSymbol As String, ByVal dblLast As Double, Optional ByVal dblPrev As Double = 10, Optional ByVal dblChg As Double = 0, Optional ByVal dblVolume As Double = 100, Optional ByVal dblIPO As Double = 0, Optional ByVal dblCeiling As Double = 99, Optional ByVal dblFloor As Double = 1) As String
        Return String.Join("|", "LE", strSymbol, dblLast, dblPrev, dblChg, dblVolume, dblIPO, "-", 100, "-", dblCeiling, dblFloor, "-")
    End Function

    Public Sub Feed(ByVal ParamArray arrLines As String())
        For Each strLine As String In arrLines
            Me.Ctl.DataIn(strLine)
        Next
    End Sub

    Public Function Grid(ByVal k As Integer) As clsGridList.clsGridList
        Return Me.Ctl.oListsOfGridList.oGrids(k)
    End Function

    ''' <summary>
    ''' Column iCol of rows 2 and down of table k, down to the first empty row.
    ''' </summary>
    Public Function Column(ByVal k As Integer, ByVal iCol As Integer) As String
        Dim lstText As List(Of String) = New List(Of String)
        Dim iRow As Integer = 2

        Do While iRow <= Me.Grid(k).Rows AndAlso Me.Grid(k).TextMatrix(iRow, 1) <> ""
            lstText.Add(Me.Grid(k).TextMatrix(iRow, iCol))
            iRow += 1
        Loop

        Return String.Join(",", lstText)
    End Function

    Public Function Child(ByVal strName As String) As Control
        Return Me.Ctl.Controls(strName)
    End Function

    ''' <summary>
    ''' The middle of cell (iRow, iCol) of data grid k on the picture box.
    ''' </summary>
    Public Function CellPoint(ByVal k As Integer, ByVal iRow As Integer, ByVal iCol As Integer) As Point
        Dim oGrid As clsGridList.clsGridList = Me.Grid(k)
        Dim dblX As Double = oGrid.LeftPos + oGrid.ColumnWidth(iCol) / 2

        For i As Integer = 1 To iCol - 1
            dblX += oGrid.ColumnWidth(i)
        Next

        Return New Point(CInt(dblX), CInt(oGrid.TopPos + (iRow - 0.5) * oGrid.RowHeight))
    End Function

    ''' <summary>
    ''' Calls the protected OnMouse... method strEvent of oTarget, as Windows Forms does for a
    ''' mouse message.
    ''' </summary>
    Public Sub Mouse(ByVal oTarget As Control, ByVal strEvent As String, ByVal oPoint As Point)
        Dim oMethod As MethodInfo = GetType(Control).GetMethod(strEvent, BindingFlags.Instance Or BindingFlags.NonPublic)
        oMethod.Invoke(oTarget, New Object() {New MouseEventArgs(MouseButtons.Left, 1, oPoint.X, oPoint.Y, 0)})
    End Sub

    Public Sub MouseOnGrid(ByVal strEvent As String, ByVal k As Integer, ByVal iRow As Integer, ByVal iCol As Integer)
        Me.Mouse(Me.Ctl.PictureBox, strEvent, Me.CellPoint(k, iRow, iCol))
    End Sub

    ''' <summary>
    ''' Pumps messages until bDone holds or dblSeconds pass; returns bDone.
    ''' </summary>
    Public Function WaitFor(ByVal bDone As Func(Of Boolean), ByVal dblSeconds As Double) As Boolean
        Dim dtEnd As DateTime = Now.AddSeconds(dblSeconds)

        Do Until bDone() OrElse Now > dtEnd
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop

        Return bDone()
    End Function

    Private Sub Ctl_Drag(ByVal strSymbol As String, ByVal Color As Color) Handles Ctl.Drag
        Me.lstEvents.Add("Drag " & strSymbol & " " & Color.Name)
    End Sub

    Private Sub Ctl_DoubleClickColumn(ByVal Symbol As String, ByVal Row As Byte, ByVal Col As Byte) Handles Ctl.DoubleClickColumn
        Me.lstEvents.Add("DoubleClickColumn " & Symbol & " " & Row & " " & Col)
    End Sub

    Private Sub Ctl_ItemChange(ByVal MostActiveByPeriod As String, ByVal Period1 As Single, ByVal Period2 As Single, ByVal Period3 As Single, ByVal Period4 As Single) Handles Ctl.ItemChange
        Me.lstEvents.Add("ItemChange " & MostActiveByPeriod & " " & Period1 & " " & Period2 & " " & Period3 & " " & Period4)
    End Sub

    Private Sub Ctl_MouseOverColumn(ByVal strColumn As String) Handles Ctl.MouseOverColumn
        Me.lstEvents.Add("MouseOverColumn " & strColumn)
    End Sub

    Private Sub Ctl_MouseLeaveColumn(ByVal bToolTipActive As Boolean) Handles Ctl.MouseLeaveColumn
        Me.lstEvents.Add("MouseLeaveColumn")
    End Sub

    Private Sub Ctl_Actived() Handles Ctl.Actived
        Me.lstEvents.Add("Actived")
    End Sub

    Private Sub Ctl_SendErrorMsg(ByVal SubName As String, ByVal ErrorMsg As String) Handles Ctl.SendErrorMsg
        Me.lstEvents.Add("SendErrorMsg " & SubName)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Me.oForm.Dispose()
    End Sub
End Class
