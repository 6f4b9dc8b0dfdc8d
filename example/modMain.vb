''' <summary>
''' The example host: one form holding the control. It sets Rows and the colours, loads the
''' control once the form is shown, then feeds it the lines of standard input from a background
''' thread. Each event the control raises is written to standard output, one line each.
''' An optional first argument, Trade, Value or Volume, sets the measure.
''' </summary>
Module modMain
    ''' <summary>
    ''' WithEvents lets the Handles clauses below bind to the control's events; the field is read
    ''' from both the UI thread and the feed thread.
    ''' </summary>
    Private WithEvents m_Control As wcMostActiveByPeriod

    Public Sub Main(ByVal args As String())
        Dim oForm As Form = New Form

        oForm.Text = "wcMostActiveByPeriod"
        oForm.Size = New Size(1160, 700)
        m_Control = New wcMostActiveByPeriod

        With m_Control
            .Dock = DockStyle.Fill
            .Rows = 15
            .BgColor = Color.Black
            .GridColor = Color.DimGray
            .UpColor = Color.Lime
            .DownColor = Color.Red
            .NoChgColor = Color.Yellow
            .CeilingColor = Color.Cyan
            .FloorColor = Color.HotPink
            .ValueColor = Color.White
            .VolumeColor = Color.White
            .HeaderBgColor = Color.Navy
            .SubHeaderBgColor = Color.DarkSlateGray
            .FontHeaderColor = Color.White
            .SortHeaderBgColor = Color.DarkGreen

            If args.Length > 0 Then
                ' The parse ignores case, so "volume" also selects Volume; any other name throws
                ' here, before Application.Run starts.
                .MostActiveType = CType([Enum].Parse(GetType(MostActType), args(0), True), MostActType)
            End If
        End With

        oForm.Controls.Add(m_Control)
        ' LoadControl runs in Shown and the feed starts only after it, so no line reaches DataIn
        ' before the tables exist; fed earlier, DataIn reports SendErrorMsg instead.
        AddHandler oForm.Shown, AddressOf Form_Shown
        Application.Run(oForm)
    End Sub

    Private Sub Form_Shown(ByVal sender As Object, ByVal e As EventArgs)
        m_Control.LoadControl()

        Dim oFeed As System.Threading.Thread = New System.Threading.Thread(AddressOf ReadFeed)
        ' A background thread does not keep the process alive, so closing the form ends the
        ' program even while ReadLine is still blocked waiting for input.
        oFeed.IsBackground = True
        oFeed.Start()
    End Sub

    Private Sub ReadFeed()
        Dim strLine As String = Console.ReadLine()

        ' ReadLine returns Nothing only at the end of input, which ends the thread; an empty line
        ' is still passed to DataIn.
        Do While strLine IsNot Nothing
            m_Control.DataIn(strLine)
            strLine = Console.ReadLine()
        Loop
    End Sub

    Private Sub m_Control_Drag(ByVal strSymbol As String, ByVal Color As Color) Handles m_Control.Drag
        Console.WriteLine("Drag " & strSymbol & " " & Color.Name)
    End Sub

    Private Sub m_Control_DoubleClickColumn(ByVal Symbol As String, ByVal Row As Byte, ByVal Col As Byte) Handles m_Control.DoubleClickColumn
        Console.WriteLine("DoubleClickColumn " & Symbol & " " & Row & " " & Col)
    End Sub

    Private Sub m_Control_ItemChange(ByVal MostActiveByPeriod As String, ByVal Period1 As Single, ByVal Period2 As Single, ByVal Period3 As Single, ByVal Period4 As Single) Handles m_Control.ItemChange
        Console.WriteLine("ItemChange " & MostActiveByPeriod & " " & Period1 & " " & Period2 & " " & Period3 & " " & Period4)
    End Sub

    Private Sub m_Control_MouseOverColumn(ByVal strColumn As String) Handles m_Control.MouseOverColumn
        Console.WriteLine("MouseOverColumn " & strColumn)
    End Sub

    Private Sub m_Control_MouseLeaveColumn(ByVal bToolTipActive As Boolean) Handles m_Control.MouseLeaveColumn
        Console.WriteLine("MouseLeaveColumn " & bToolTipActive)
    End Sub

    Private Sub m_Control_Actived() Handles m_Control.Actived
        Console.WriteLine("Actived")
    End Sub

    Private Sub m_Control_SendErrorMsg(ByVal SubName As String, ByVal ErrorMsg As String) Handles m_Control.SendErrorMsg
        ' SubName and ErrorMsg are joined with no space between them.
        Console.WriteLine("SendErrorMsg " & SubName & ErrorMsg)
    End Sub
End Module
